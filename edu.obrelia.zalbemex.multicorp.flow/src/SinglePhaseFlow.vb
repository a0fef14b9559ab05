Imports System.Math
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.thermophysical
Imports Parameter = edu.obrelia.zalbemex.modeling.param.Parameter

''' <summary>
''' Single Phase Flow model, hydraulic
''' </summary>
''' <remarks>Needed by <see cref="SinglePhaseHeatLossModel">Heat Loss Model</see></remarks>
<Serializable()>
Public Class SinglePhaseCharacteristics
    Inherits FlowCharacteristics
    ''' <summary>
    ''' This class holds no hydraulic state; calculate is empty, and pressure gradient and wall
    ''' shear live as parameters on SinglePhaseFlow.
    ''' </summary>
    Sub New(flow As FlowModel, ByRef section As linetopography.PipeSection)
        MyBase.New(flow, section)
        calculate()
    End Sub
    Public Overrides Sub calculate()
    End Sub

    Public Overrides Function heatLoss() As Double
        Dim heatLossModel As HeatLossModel
        heatLossModel = New SinglePhaseHeatLossModel(Me, mPipeSection)
        Return heatLossModel.heatLoss
    End Function
    Public Overrides Function calcWettingFactor() As Double
        ' Liquid fills the pipe, so the wetted half-angle is pi, as in the annular case of
        ' slug flow.
        Return Math.PI
    End Function
End Class

''' <summary>
''' Class for outputting variables for a single phase liquid flow
''' </summary>
''' <remarks>Therefore water velocity is assumed to be the same as superficial water velocity and water density is mixture density. None of these would be true if gas phase were occurring.</remarks>
<Serializable()>
Public Class SinglePhaseFlow

    Inherits AbstractLiquidFlowModel

    ''' <summary>
    ''' constructs SinglePhaseFlow model with its case and Parent pipe section
    ''' </summary>
    ''' <param name="cc">case to which the flow model belongs</param>
    ''' <remarks></remarks>
    Public Sub New(cc As AbstractCase)
        MyBase.New(cc)
        mModelName = NameList.MODEL_NAME_SINGLE_PHASE_FLOW
    End Sub

    ''' <summary>
    ''' Creates with default corrosion case (created automatically)
    ''' </summary>
    ''' <remarks>Default constructor required for save\load</remarks>
    Public Sub New()
        MyBase.New()
        mModelName = NameList.MODEL_NAME_SINGLE_PHASE_FLOW
    End Sub

    Public Overrides Function getFlowType() As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Single Phase Flow model is applicable for one-phase flow only.
    ''' </summary>
    ''' <returns>1 or 1.0 is returned</returns>
    Public Overrides Function getWaterCut() As Double
        Return 1.0
    End Function

    ''' <summary>
    ''' Returns mass rate of gas. Obviously 0.0.
    ''' </summary>
    Public Overrides Function calcGasMassRate() As Double
        Return 0.0
    End Function

    Public Overrides Function calcOilMassRate() As Double
        Return 0.0
    End Function

    Protected Overrides Function calcFeFluxFactor() As Double
        Return Math.PI
    End Function


    Public Overrides Function getSuperficialOilVelocity() As Double
        Return 0.0
    End Function

    ''' <summary>
    ''' Mixture density is also the density of water as no oil phase is present
    ''' </summary>
    ''' <returns>mixture density, kg/m^3</returns>
    Public Overrides Function getMixtureDensity() As Double
        Return getParameter(NameList.WATER_DENSITY).getDoubleValue
    End Function

    Public Overrides Function getWaterLayerVelocityParam() As Parameter
        Return getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)
    End Function

    ''' <summary>
    ''' Water layers velocity is the same as superficial water velocity
    ''' </summary>
    ''' <returns>water layer velocity</returns>
    Public Overrides Function getSuperficialWaterVelocity() As Double
        Return getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
    End Function

    Public Overrides Function getWallShearStress() As Double
        Return getParameter(NameList.SINGLE_WALL_SHEAR).getDoubleValue
    End Function

    ''' <summary>
    ''' <para>calculates pressure drop and sets pressure drop param</para>
    ''' <para>calculates pressure gradient and sets pressure gradient param</para>
    ''' </summary>
    Private Sub CalPressureGrad()
        Dim DPgravity, DPfriction, DPtotal As Double
        Dim Den_Water, beta, vsw, Dm, Vis_Water, NReWater, Fw As Double

        Den_Water = Me.getParamValue(NameList.WATER_DENSITY)
        beta = Me.getParamValue(NameList.SECTION_INCLINATION)
        vsw = getSuperficialWaterVelocity
        Dm = Me.getParamValue(NameList.SECTION_DIAMETER)
        Vis_Water = Me.getParamValue(NameList.WATER_VISCOSITY)
        ' e.g. 1000 kg/m^3, 1 m/s, 0.1 m and 0.001 Pa s give 100000.
        NReWater = Den_Water * vsw * Dm / Vis_Water
        Fw = calcFrictionFactor(NReWater)
        ' Inclination is in degrees. Upward flow gives a negative gradient; e.g. 10 degrees
        ' gives about -1703 Pa/m for water.
        DPgravity = -Den_Water * GRAVACCELERATION * Sin(beta * PI / 180)
        ' This equals -4 tau / D with the tau set in CalSingleWallShear; e.g. f = 0.005, 1000
        ' kg/m^3, 1 m/s and 0.1 m give -100 Pa/m.
        DPfriction = If(NReWater = 0, 0, -2 * Fw * Den_Water * vsw ^ 2 / Dm)
        DPtotal = DPgravity + DPfriction
        ' Both parameters receive the same per-length value.
        getParameter(NameList.PRESSURE_DROP).setValue(DPtotal, True, True, False, False)
        getParameter(NameList.PRESSURE_GRADIENT).setValue(DPtotal, True, True, False, False)
    End Sub

    ''' <summary>
    ''' Calculates single wall sharestress and sets single wall shear param
    ''' </summary>
    Private Sub CalSingleWallShear()
        Dim Den_Water, vsw, Dm, Vis_Water, NReWater, fwater As Double
        Den_Water = Me.getParamValue(NameList.WATER_DENSITY)

        vsw = getSuperficialWaterVelocity()
        Dm = Me.getParamValue(NameList.SECTION_DIAMETER)
        Vis_Water = Me.getParamValue(NameList.WATER_VISCOSITY)
        NReWater = Den_Water * vsw * Dm / Vis_Water
        fwater = calcFrictionFactor(NReWater)
        ' e.g. f = 0.005, 1000 kg/m^3 and 1 m/s give 2.5 Pa.
        getParameter(NameList.SINGLE_WALL_SHEAR).setValue(If(NReWater = 0, 0, fwater * Den_Water * vsw ^ 2 / 2), True, True, False, False)
    End Sub


    Public Overrides Sub calculating()
        MyBase.calculating()
        Trace.WriteLine("Calculation of single-phase flow started.", TraceEventType.Start.ToString)
        ' getWallShearStress reads SINGLE_WALL_SHEAR, which is set only by CalSingleWallShear,
        ' and afterCalculation runs after both values are set.
        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_SINGLE_PHASE, True, True, False, False)
        mFlowCharacteristics = New SinglePhaseCharacteristics(Me, CType(mCorrosionCase.getCurrentSection, linetopography.PipeSection))
        CalPressureGrad()
        CalSingleWallShear()
        afterCalculation()
        Dim sMsg As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        Trace.WriteLine(sMsg, TraceEventType.Stop.ToString)
        Trace.WriteLine(sMsg, TraceEventType.Information.ToString)
    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
    End Sub

    ''' <summary>
    ''' Single phase flow model contains no subprocedures for computation,
    ''' so this reports whether the calculation is done
    ''' </summary>
    Public Overrides Function areSubProcsDone() As Boolean
        Return mIsCalculationDone
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.OIL_WATER_FLOW_DESC
    End Function

    ''' <summary>
    ''' Creates clone of this model with the new case as its parent if provided or with
    ''' default case otherwise
    ''' </summary>
    ''' <param name="parent">new parent for the clone.
    ''' If passed as Nothing the parent is set to default case</param>
    ''' <returns>copy of this model</returns>
    ''' <remarks></remarks>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' Only the case is set here; this method copies no parameter values from this
        ' instance. A parent of Nothing falls back to this model's own case.
        Dim sp As New SinglePhaseFlow
        If parent Is Nothing Then
            sp.setCorrosionCase(getCorrosionCase)
        Else
            sp.setCorrosionCase(parent)
        End If
        Return sp
    End Function
End Class

<Serializable()>
Public Class SinglePhaseHeatLossModel : Inherits HeatLossModel


    Public Sub New(ByRef flow As FlowCharacteristics, ByRef pipe As linetopography.PipeSection)
        MyBase.New(flow, pipe)
    End Sub

    '''<summary>
    ''' Single Phase Heat Loss Model
    ''' Computes heat loss for single phase liquid based on input burialRatio in PipeSection object
    ''' </summary>
    ''' <remarks><see cref="HeatLossModel">HeatLossModel</see></remarks>
    Public Overrides Function heatLoss() As Double
        Dim burialRatio, d2, burialDepth, za, hL, knownArea, totalHeatLoss As Double
        burialRatio = mPipe.getBurialRatio()
        d2 = mPipe.getDiameter() / 2
        burialDepth = mPipe.getBurialDepth()

        ' The comparison is exact, so a ratio just below 1 takes the split branch. Full burial
        ' uses one term at burialDepth plus a quarter diameter, with za 0.5.
        If burialRatio = 1.0 Then
            za = 0.5
            hL = heatLossLiquid(d2 / 2 + burialDepth)
            totalHeatLoss = (areaHeatLoss(hL, za))
        ElseIf burialRatio <= 0.5 Then
            za = 1 - burialRatio
            hL = heatLossLiquid(0.0)
            totalHeatLoss = (areaHeatLoss(hL, za))
        Else
            ' Between 0.5 and 1, exposed and buried terms are summed; e.g. ratio 0.8 gives za
            ' 0.2 exposed and 0.3 buried.
            za = 1 - burialRatio
            hL = heatLossLiquid(0.0)
            knownArea = areaHeatLoss(hL, za)
            za = burialRatio - 0.5
            Dim z = (burialDepth - d2) / 2
            Dim hLBuried As Double = heatLossLiquid(z)
            totalHeatLoss = knownArea + (areaHeatLoss(hLBuried, za))
        End If
        Return totalHeatLoss
    End Function

End Class
