' Models water-only flow: the water properties and wall shear stress are derived from the case
' temperature and the superficial water velocity. calculating reads the temperature from the
' corrosion case, then works out density, viscosity, flow rate, Reynolds number and wall shear
' stress in that order, each step feeding the next. Each result is written into this model's
' parameters. identifyState sets a fixed state without checking inputs. As a parameter listener, a
' checkbox change shows or hides the parameters and the oil and gas groups. A numeric parameter
' change resets the case's corrosion model, if there is one, and then reruns calculating.
Imports System.Math
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.util.units


''' <summary>
''' This class is to include slug flow corrosion model
''' initial version is based on an excel model.
''' so most property and equation is consider as internal variable
''' otherwise normally each equation should be calculated inside a model.
''' </summary>
''' <remarks></remarks>
''' 
Public Class FreeFlowModel
  Inherits multicorp.basemodel.FlowModel
  Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener

  Public Sub New()
    ModelName = edu.obrelia.zalbemex.modeling.globalresources.NameList.MODEL_NAME_FREE_FLOW_MODEL
    DisplayName = edu.obrelia.zalbemex.modeling.globalresources.NameList.MODEL_NAME_FREE_FLOW_MODEL_DISP
  End Sub

  Public Overrides Function calcPressureDrop() As Double
    Throw New NotImplementedException
  End Function

  Public Overrides Function IsLogScale() As Boolean
    Throw New NotImplementedException()
  End Function

  ''' <summary>
  ''' The clone is tied to the given parent, or to this model's own corrosion case when no parent is
  ''' given.
  ''' </summary>
  Public Overrides Function newClone(ByRef parent As modeling.basemodel.AbstractModel) As modeling.basemodel.AbstractModel
    Dim m As FreeFlowModel = New FreeFlowModel()
    If parent Is Nothing Then
      m.setCorrosionCase(getCorrosionCase)
    Else
      m.setCorrosionCase(parent)
    End If
    Return m
  End Function

  Public Overrides Sub calculating()

    Dim temp As Double = getCorrosionCase.getParameter(modeling.globalresources.NameList.TEMPERATURE).getDoubleValue
    ' The temperature is taken as Celsius and the fit is linear in kelvin: at 20 °C it gives
    ' 1152.3 − 0.5116·293.15 ≈ 1002.3.
    Dim waterDensity As Double = 1152.3 - 0.5116 * (temp + 273.15)
    ' At 20 °C the exponent is zero, so the result is 1.002 / 1000 = 0.001002; other temperatures
    ' scale this by a power of ten.
    Dim waterViscosity As Double = 1.002 * Pow(10, ((1.3272 * (20 - temp) - 0.001053 * Pow(temp - 20, 2)) / (temp + 105))) / 1000

    ' The hard-limit check is switched off first, so computed values outside the parameter's
    ' limits are still stored; the same pattern is repeated for every output.
    getParameter(modeling.globalresources.NameList.WATER_DENSITY).CheckHardLimit = False
    getParameter(modeling.globalresources.NameList.WATER_DENSITY).setValue(waterDensity, True, True)

    getParameter(modeling.globalresources.NameList.WATER_VISCOSITY).CheckHardLimit = False
    getParameter(modeling.globalresources.NameList.WATER_VISCOSITY).setValue(waterViscosity, True, True)

    Dim internalDiameter As Double = getParameter(modeling.globalresources.NameList.SECTION_DIAMETER).getModelValue(Unit.METER)
    ' With a diameter of 0.1 m the area is 0.007854 m², and a superficial velocity of 1 gives
    ' 0.007854 m³/s, which is stored as about 678.6 m³/day.
    Dim intersectionArea As Double = PI * Pow(internalDiameter, 2) / 4
    Dim waterFlowVolume As Double = getParameter(modeling.globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue * intersectionArea

    getParameter(modeling.globalresources.NameList.WATER_FLOW_RATE).CheckHardLimit = False
    getParameter(modeling.globalresources.NameList.WATER_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(waterFlowVolume, Unit.METER_3_PER_SECOND), True, True)

    ' Re uses the superficial velocity with the computed density and viscosity; for example
    ' 1002.3·0.1·1/0.001002 ≈ 100030.
    Dim reynoldsNumber As Double = waterDensity * internalDiameter * getParameter(modeling.globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / waterViscosity
    ' Blasius-type smooth-pipe friction factor. Re = 100000 gives 0.046 * 0.1 = 0.0046. Zero
    ' velocity gives Re = 0 and an infinite factor; the stress is then taken as zero.
    Dim waterFricionFactor As Double = 0.046 * Pow(reynoldsNumber, -0.2)
    ' The stress is 0.5·ρ·f·v²; with ρ ≈ 1002.3, f ≈ 0.0046 and v = 1 it is about 2.31.
    Dim waterPhaseWSS As Double = If(reynoldsNumber = 0, 0, 0.5 * waterDensity * waterFricionFactor * Pow(getParameter(modeling.globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue, 2))

    getParameter(modeling.globalresources.NameList.WSS_IN_WATER_LAYER).CheckHardLimit = False
    getParameter(modeling.globalresources.NameList.WSS_IN_WATER_LAYER).setValue(waterPhaseWSS, True, True)

  End Sub

  Public Overrides Sub identifyState()

    ' The state is always 2 for this model, and the calculation is marked done however the inputs
    ' stand.
    mState = 2
    IsCalculationDone = True

  End Sub

  Protected Overrides Function calcFeFluxFactor() As Double
    Throw New NotImplementedException
  End Function

  Public Overrides Function getDescId() As String
    Return modeling.globalresources.NameList.FREE_FLOW_DESC
  End Function

  Public Sub markOutOfSoftLimits(resultOfCheck As String) Implements modeling.observer.ParameterValueChangeListener.markOutOfSoftLimits

  End Sub

  Public Overrides Function getFlowType() As Integer

  End Function

  Public Sub onParamValueChanged(ByRef sender As modeling.param.AbstractParameter) Implements modeling.observer.ParameterValueChangeListener.onParamValueChanged
    If TypeOf (sender) Is modeling.param.CheckBoxParameter Then
      Dim cbp As modeling.param.CheckBoxParameter = sender
      If cbp.getValue = 1 Then
        ' only total and water layer is involved. the remaining parameters are no longer used.
        ' no concept of slug or film condition for water phase to simulate corrosion.
        For Each pm As modeling.param.AbstractParameter In getAllParameters()
          ' Only parameters not flagged as used are hidden, while the other branch makes every
          ' parameter visible again.
          If Not pm.IsUsed Then pm.setVisibility(False)
        Next
        getParamGroup("Oil Properties").setVisibility(0)
        getParamGroup("Gas Properties").setVisibility(0)

      Else

        For Each pm As modeling.param.AbstractParameter In getAllParameters()
          pm.setVisibility(True)
        Next

        getParamGroup("Oil Properties").setVisibility(1)
        getParamGroup("Gas Properties").setVisibility(1)

      End If
    ElseIf TypeOf (sender) Is modeling.param.Parameter Then

      Dim param As modeling.param.Parameter = sender
      ' Any other parameter change clears the case's corrosion model and then recomputes the water
      ' values; a case without a corrosion model is only recomputed.
      Dim cm As multicorp.basemodel.CorrosionModel = getCorrosionCase.getModel(modeling.globalresources.NameList.MODEL_TYPE_CORROSION_MODEL)
      If Not cm Is Nothing Then
        cm.resetModel()
      End If

      calculating()
    End If

  End Sub
End Class
