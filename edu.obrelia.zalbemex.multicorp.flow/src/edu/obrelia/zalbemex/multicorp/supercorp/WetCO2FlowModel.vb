Imports edu.obrelia.zalbemex.multicorp.flow
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.supercorp.corrosioncase

Namespace Global.edu.obrelia.zalbemex.multicorp.supercorp
''' <summary>
''' Class of single phase flow model
''' the output from this class should be the single phase velocity
''' </summary>
''' <remarks></remarks>
''' 

Public Class WetCO2FlowModel
    Inherits AbstractGasFlowModel


    Sub New()
        MyBase.New()
        mModelName = NameList.MODEL_NAME_WET_CO2_FLOW
    End Sub


    Public overrides Function newClone(ByRef corrCase As modeling.basemodel.AbstractModel) As AbstractModel
        Dim x As New WetCO2FlowModel()
        ' With no case given, the clone shares this model's corrosion case.
        If corrCase Is Nothing Then
            x.setCorrosionCase(getCorrosionCase())
        Else
            ' A non-Nothing argument must be an AggregateModel, or the cast throws; the result is
            ' written back through ByRef.
            Dim aggregate As AggregateModel = CType(corrCase, AggregateModel)
            x.setCorrosionCase(aggregate)
            corrCase = aggregate

        End If
        Return x
    End Function

    ''' <summary>
    ''' in single phase flow, the liquid and gas phase concentration of H2S is 0
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Overrides Function getH2SForCorrsim() As Double
        Return 0
    End Function

    ''' <summary>
    ''' In single calculation in single phase flow, 
    ''' becuase only one flow characteristics (flow_regime = single phase)
    ''' is calculated, both calculation are done in same Sub
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Public Overrides Sub calculating()
        Dim message As String
        ' Any failure is traced and passed on to the caller, so the done message is not logged
        ' and no earlier PRESSURE_DROP value is taken as this section's result.
        Try

            Call MyBase.calculating()
            mFlowCharacteristics = New SinglePhaseCharacteristics(Me, CType(mCorrosionCase.getCurrentSection(),  _
                                                                            PipeSection))


            ' 判断 流型图 选择单相流型
            getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_SINGLE_PHASE)


            MyBase.afterCalculation()

            calPressureGrad()

        Catch ex As Exception
            Me.TraceError("CO2 wet flow calculation was aborted. Reason is " & ex.Message _
                          & vbNewLine & ex.StackTrace)
            Throw

        End Try

        message = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        Me.TraceEvent(message, TraceEventType.Stop)
        Me.TraceEvent(message)

    End Sub


    Public overrides Function getDescId() As String
        Return NameList.DESC_WETCO2FLOW
    End Function

    Protected Overrides Function calcFeFluxFactor() As Double
        Dim feFluxFactor As Double
        feFluxFactor = feFluxFactor
        Return feFluxFactor
    End Function

    ''' <summary>
    ''' calculate pressure drop using DW equation
    ''' dp = (dP/dL * stepLength) / 100,000
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function calcPressureDrop() As Double
        Dim currentSection As PipeSection
        Dim pressure_drop, stepLength, pressureDrop_prime As Double

        currentSection = CType(mCorrosionCase.getCurrentSection(), PipeSection)

        stepLength = currentSection.getStepLength
        pressure_drop = getParameter(NameList.PRESSURE_DROP).getDoubleValue
        ' The gradient stored by calPressureGrad, times the step length, gives the drop over one
        ' step.
        pressureDrop_prime = pressure_drop * stepLength

        ' Pa to bar when the gradient is in Pa/m: -2,000 Pa/m over a 50 m step gives -100,000 Pa,
        ' which is -1 bar.
        Return pressureDrop_prime / 100000

    End Function

    ''' <summary>
    ''' water cut =1 for single phase flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Overrides Function getWaterCut() As Double
        Return 1

    End Function
    Private Sub calPressureGrad()
        Dim pressure_grad, grav, fric As Double
        Dim waterDen, sectionInclinationAngle, superficialVelocity As Double
        Dim fricFactor As Double
        Dim reynoldsNumber, pipeDiameter As Double


        ''retrieving the parameters for pressure gradient calc
        waterDen = CType(getParamValue(NameList.WATER_DENSITY), Double)
        sectionInclinationAngle = CType(getParamValue(NameList.SECTION_INCLINATION), Double)
        superficialVelocity = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        pipeDiameter = CType(getParamValue(NameList.SECTION_DIAMETER), Double)

        ''calc the Reynolds number

        Dim viscosity = CType(getParamValue(NameList.WATER_VISCOSITY), Double)
        ' Water fills the pipe, so superficial velocity is the actual velocity: 1000 × 1 × 0.1 /
        ' 0.001 gives 100,000.
        reynoldsNumber = waterDen * superficialVelocity * pipeDiameter / viscosity


        ''calc friction factor
        fricFactor = MyBase.calcFrictionFactor(reynoldsNumber)

        ''calc fric and grav pressure drop
        grav = -waterDen * GRAVACCELERATION * Math.Sin(sectionInclinationAngle * Math.PI / 180)
        ' This is the Fanning form, so the friction factor here has to be a Fanning factor, not
        ' Darcy.
        fric = -2 * fricFactor * waterDen * (superficialVelocity ^ 2) / pipeDiameter
        pressure_grad = grav + fric

        ' calcPressureDrop reads this value, so it exists only after calculating has run.
        getParameter(NameList.PRESSURE_DROP).setValue(pressure_grad)

    End Sub

    Public Overrides Function getFlowType() As Integer
        Return FlowType.SinglePhase
    End Function

    Private Sub TraceError(ByVal message As String)
        Trace.WriteLine(message, TraceEventType.Error.ToString)
    End Sub

    Private Sub TraceEvent(ByVal message As String, Optional ByVal eventType As TraceEventType = TraceEventType.Information)
        Trace.WriteLine(message, eventType.ToString)
    End Sub

End Class
End Namespace
