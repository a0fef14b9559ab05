Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.IO

Namespace basemodel

    ''' <summary>
    ''' The run side of a multiplex (parametric, line) model: the varying parameters, the point
    ''' model running now, and the steps a subclass fills in to schedule the runs.
    ''' </summary>
    Partial Public MustInherit Class MultiPlexModel

        ''' <summary>The range parameters chosen to vary.</summary>
        Protected mVaryingParams As List(Of VaryingParameter)
        ''' <summary>The groups of range parameters the user may choose from.</summary>
        Protected mDoubleParamGroupList As New List(Of ParamGroup)
        ''' <summary>Names of the case parameters wrapped as range parameters.</summary>
        Protected mNamesOfParamToWrap As List(Of String)
        ''' <summary>The point model of the run in progress.</summary>
        Protected mCurSinglePModel As PointModel

        Public Sub New(ByRef cc As AbstractCase, ByVal name As String)
            MyBase.New(cc, name)
            outputWriter = Nothing
            mModelType = NameList.MODEL_TYPE_CORROSION_MODEL
            mVaryingParams = New List(Of VaryingParameter)
        End Sub

        ''' <summary>True while runs remain; the base schedules none.</summary>
        Protected Overridable Function hasNextSimulation() As Boolean
            Return False
        End Function

        ''' <summary>Writes the result of the run just finished as a row of the output file.</summary>
        Protected Overridable Sub saveCurrentSimuResult(ByVal fs As StreamWriter, ByVal rate As Double)
            fs.WriteLine(rate.ToString(System.Globalization.CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>Makes the point model of the next run; the base has none.</summary>
        Protected Overridable Function scheduleNextSimulation() As PointModel
            Return Nothing
        End Function

    End Class

    ''' <summary>
    ''' One combination of values of the varying parameters, with the total pressure it runs at.
    ''' Adding a value gives a new combination, so one combination can branch into several.
    ''' </summary>
    <Serializable()> Public Class ACombination

        Private mValues As New Dictionary(Of LinearRangeParameter, Double)
        Private mTotalPressure As Double

        Public Sub New(ByVal totalPressure As Double)
            mTotalPressure = totalPressure
        End Sub

        Public Function addValue(ByVal param As LinearRangeParameter, ByVal value As Double) As ACombination
            Dim comb As New ACombination(mTotalPressure)
            For Each kv As KeyValuePair(Of LinearRangeParameter, Double) In mValues
                comb.mValues.Add(kv.Key, kv.Value)
            Next
            comb.mValues(param) = value
            Return comb
        End Function

        Public Sub setTotalPressure(ByVal totalPressure As Double)
            mTotalPressure = totalPressure
        End Sub

        ''' <summary>The value this combination gives the parameter (BatchModel runs and rows).</summary>
        Public Function getValue(ByVal param As LinearRangeParameter) As Double
            Return mValues(param)
        End Function

    End Class
End Namespace
