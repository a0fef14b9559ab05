Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.plot

Namespace basemodel

    ''' <summary>
    ''' A corrosion model that simulates one point of the line: the single-point, top-of-line,
    ''' steady-state and transient models. A multiplex run drives one of these per combination.
    ''' </summary>
    <Serializable()> Public MustInherit Class PointModel
        Inherits CorrosionModel

        ''' <summary>The plot of the last run.</summary>
        Protected mSimulationPlot As ScatterPlot

        ''' <summary>Corrosion rate against time, one point per recorded step.</summary>
        Protected mCorrosionRateDiscretePoints As New List(Of Point2D)

        ''' <summary>Minutes per unit of the time axis: 1 (min), 60 (h) or 1440 (day).</summary>
        Protected timeUnitFactor As Double = 1.0

        Public Sub New()
            mModelType = NameList.MODEL_TYPE_CORROSION_MODEL
        End Sub

        Public Sub New(ByRef cc As AbstractCase)
            MyBase.New(cc)
            mModelType = NameList.MODEL_TYPE_CORROSION_MODEL
        End Sub

        Public Sub New(ByVal cc As AbstractCase, ByVal name As String)
            MyBase.New(cc, name)
            mModelType = NameList.MODEL_TYPE_CORROSION_MODEL
        End Sub

        ''' <summary>The composition the corrosion run takes its water chemistry from.</summary>
        Public Overridable Function collectCompositionModel() As ChemistryModel
            Return CType(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL), ChemistryModel)
        End Function

        ''' <summary>The temperature the corrosion run takes, in the case's temperature unit.</summary>
        Public Overridable Function collectTemperature() As Double
            Return mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue()
        End Function

        ''' <summary>
        ''' Chooses the unit of the time axis for a time in minutes: minutes up to two hours, hours up
        ''' to two days, days beyond.
        ''' </summary>
        Protected Sub findProperUnitForTime(ByVal timeInMinutes As Double)
            If timeInMinutes <= 120 Then
                timeUnitFactor = 1.0
            ElseIf timeInMinutes <= 2880 Then
                timeUnitFactor = 60.0
            Else
                timeUnitFactor = 1440.0
            End If
        End Sub

        ''' <summary>A point run of a multiplex model lasts as long as the multiplex model says.</summary>
        Public Sub copySimDuration(ByVal multiplex As MultiPlexModel)
            getParameter(NameList.SIMU_DURATION).setValue(multiplex.getParameter(NameList.SIMU_DURATION).getDoubleValue(), True, True, False)
        End Sub

        ''' <summary>Holds the run without changing the simulation state the listeners see.</summary>
        Public Sub pauseSimulationWithoutState()
            mIsResume = False
        End Sub

        Public Sub continueSimulationWithoutState()
            mIsResume = True
        End Sub

#Region "Corrosion engine"
        ' The point runs go through a native corrosion engine; stubs/engine holds its stand-in.

        ''' <summary>Output records at or before this time are left out when the output is read.</summary>
        Public Shared ReadOnly Property SimCutOffTime As Double
            Get
                Return CorrosionEngine.SimCutOffTime
            End Get
        End Property

        ''' <summary>Hands the top-of-line data to the engine: condensation rate, regime, maximum droplet.</summary>
        Public Shared Sub setTLCData_F(ByRef condensationRate As Double, ByRef regime As Integer, ByRef maxDroplet As Double)
            CorrosionEngine.setTLCData(condensationRate, regime, maxDroplet)
        End Sub

        ''' <summary>Hands "temp folder,case name" and its length to the engine.</summary>
        Public Shared Sub setCaseDirAndName_F(ByVal caseDirAndName As String, ByVal length As Integer)
            CorrosionEngine.setCaseDirAndName(caseDirAndName, length)
        End Sub
#End Region

    End Class
End Namespace
