' Abstract base for heat-loss models that computes parts of the heat flux from a flow's properties
' and a pipe section, and leaves the total to the subclass's heatLoss. The constructor stores the
' flow and pipe that heatLossLiquid reads. The convection helpers instead read the corrosion
' case's current section, so both must describe the same pipe for the results to agree.
' heatLossLiquid puts an inside film coefficient in series with an outer resistance chain, whose
' last term comes from convectiveTerm, to get a wall temperature and a flux. Condensation heat
' loss is handed to the case's condensation model.
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.chemistry
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param

<Serializable()>
Public MustInherit Class HeatLossModel

  Protected mFlow As FlowCharacteristics
  Protected condModel As AbstractCondensationModel

  Protected mPipe As PipeSection

  Public MustOverride Function heatLoss() As Double


  Sub New(ByRef flow As FlowCharacteristics, ByRef pipe As PipeSection)
    mFlow = flow
    mPipe = pipe
  End Sub

  ''' <summary>
  ''' True only when a ≤ b ≤ c. Both comparisons are evaluated, because And does not short-circuit.
  ''' </summary>
  Public Function isOrder(ByVal a As Double, ByVal b As Double, ByVal c As Double) As Boolean
    If (a <= b) And (b <= c) Then
      isOrder = True
    Else
      isOrder = False
    End If
  End Function

  Public Function condensationHeatLoss(Optional ByVal PartialBurialFlag As Integer = 0) As Double
    ' Writes a trace message on every call, then looks up the condensation model of the flow's
    ' corrosion case each time and returns its heat loss for the given burial flag.
    Trace.Write("condensationHeatLoss implemented in HeatLossModel! ")
    With mFlow.flowModel
      Dim corr As AbstractCase = .getCorrosionCase
      Dim condModel As AbstractCondensationModel = corr.getModel(NameList.MODEL_TYPE_CONDENSATION)
      Return condModel.calculateHeatLoss(PartialBurialFlag)
    End With
  End Function

  ''' <summary>
  ''' Returns arccos(m), where m is the liquid line height scaled to [-1, 1] about the pipe centre.
  ''' A line at the centre gives m = 0 and π/2. An empty pipe (0) gives π and a full pipe (the
  ''' diameter) gives 0, because ±1/0 becomes ±infinity before Atan. Heights outside 0..diameter
  ''' make the square root NaN.
  ''' </summary>
  Public Function calcArc(ByVal liquidLine As Double) As Double
    Dim h As Double = mPipe.getDiameter / 2
    Dim m As Double = liquidLine / h - 1
    calcArc = Math.Atan(-m / Sqrt(1 - m ^ 2)) + Math.PI / 2
  End Function

  ''' <summary>
  ''' Multiplies the specific heat flux by the outer surface π·D·L of one pipe step, then by factor.
  ''' </summary>
  Public Function areaHeatLoss(ByVal specificHeat As Double, ByVal factor As Double)
    areaHeatLoss = specificHeat * PI * mPipe.getDiameter * mPipe.getStepLength * factor
  End Function

  ''' <summary>
  ''' Heat flux from the liquid to the surroundings: an inside film coefficient h and an outer
  ''' conductance act in series through the wall temperature. Partial_Soil_Thickness adds a soil
  ''' layer both to the thickness sum and to the resistance chain.
  ''' </summary>
  Protected Function heatLossLiquid(Optional ByVal Partial_Soil_Thickness As Double = 0) As Double
    Dim dPipeConductivity As Double
    With mFlow.flowModel
      Dim param As edu.obrelia.zalbemex.modeling.param.Parameter = .getCorrosionCase.getParameter(edu.obrelia.zalbemex.modeling.globalresources.NameList.TEMPERATURE)
      Dim dTemp As Double = param.getModelValue(Unit.KELVIN)
      param = mPipe.getParameter(edu.obrelia.zalbemex.modeling.globalresources.NameList.OUTSIDE_TEMPERATURE)
      Dim dOutTemp As Double = param.getModelValue(Unit.KELVIN)

      Dim pipeThickness As Double
      Dim thermalCond As Double
      ' The constant 0.14 is blended with the phase conductivity by water cut k as 0.14·(1−k) +
      ' kc·k, so k = 0 uses 0.14 and k = 1 uses the phase value.
      pipeThickness = 0.14
      thermalCond = .getKcPhase()
      Dim k As Double = .getWaterCut
      Dim fiilmThermalCond As Double = pipeThickness * (1 - k) + thermalCond * k
      Dim dCpPhase As Double = .getCpPhase                                    'The average on the film also ok
      ' Heat capacity uses the same water-cut weighting, with the oil heat capacity in place of
      ' 0.14.
      Dim cp As Double = .getParameter(NameList.OIL_HEAT_CAPACITY).getDoubleValue * (1 - k) + dCpPhase * k 'Cp value use the cp times the film
      'thermal coduncitivity.
      Dim dReynoldNumber As Double
      Dim dPrandtNumber As Double
      ' Uses the full pipe diameter, total density and viscosity, and the water-layer velocity.
      dReynoldNumber = mPipe.getDiameter * .calcTotalDensity * .getWaterLayerVelocityParam.getDoubleValue / .calcTotalMul 'Renold number is based on the liquidoil phase with full section.
      dPrandtNumber = .calcTotalMul * cp / fiilmThermalCond
      Dim dNusseltNumber As Double
      ' The Dittus–Boelter form 0.023·Re^0.8·Pr^0.4 times k/D. The result is a film coefficient
      ' per kelvin of temperature difference, not a dimensionless number.
      dNusseltNumber = fiilmThermalCond / mPipe.getDiameter * 0.023 * dReynoldNumber ^ 0.8 * dPrandtNumber ^ 0.4
      Dim deltaTopgraphy As Double
      ' The kc/convectiveTerm ratio turns the outer film into an equivalent thickness.
      ' convectiveTerm reads the case's current section.
      deltaTopgraphy = mPipe.equivalentThickness + Partial_Soil_Thickness + mPipe.calcKc / Me.convectiveTerm
      Dim fractionResistance As Double
      If deltaTopgraphy = 0 Then
        fractionResistance = 0
      Else
        ' Dividing the thickness sum by the sum of wall, soil, temperature and outer-film
        ' resistances makes fractionResistance/deltaTopgraphy equal 1/R, the overall outer
        ' conductance.
        fractionResistance = (deltaTopgraphy) / ((mPipe.getParameter(NameList.PIPE_THICKNESS).getDoubleValue / mPipe.getParameter(NameList.PIPE_CONDUCTIVITY).getDoubleValue) _
                + (Partial_Soil_Thickness / mPipe.getParameter(NameList.SOIL_CONDUCTIVITY).getDoubleValue) _
                + mPipe.temperatureCondTerm + 1 / convectiveTerm)
      End If
      Dim Twall As Double
      ' The wall temperature is the mean of outside and fluid temperatures weighted by 1/R and h,
      ' which balances h·(T − Twall) against (Twall − Tout)/R. Example: h = 100, 1/R = 50, T = 350
      ' K and Tout = 290 K give Twall = (14500 + 35000)/150 = 330 K and a flux of 100·20 = 2000.
      Twall = (dOutTemp * fractionResistance / deltaTopgraphy + dNusseltNumber * dTemp) / (dNusseltNumber + (fractionResistance / deltaTopgraphy))
      heatLossLiquid = dNusseltNumber * (dTemp - Twall)
      heatLossLiquid = heatLossLiquid
    End With

  End Function

  Public Function getSection() As PipeSection
    With mFlow.flowModel
      ' Returns the corrosion case's current section, which is not necessarily the mPipe given to
      ' the constructor.
      Dim sec As PipeSection = .getCorrosionCase.getCurrentSection
      getSection = sec
    End With
  End Function

  Public Function getOutsideTempParam() As Parameter
    Dim sec As PipeSection = getSection()
    Dim paramOutsideTemp As Parameter
    paramOutsideTemp = sec.getParameter(NameList.OUTSIDE_TEMPERATURE)
    Return paramOutsideTemp
  End Function

  ''' <summary>
  ''' Outer convective coefficient for the environment of the current section. The surrounding
  ''' medium's properties come from the outside temperature and feed calcHeatConvectForced together
  ''' with the wind velocity.
  ''' </summary>
  Public Function convectiveTerm() As Double
    Dim dForceTemplate As Boolean = True
    Dim dReturn As Double = Double.NaN

    Dim param As Parameter = getOutsideTempParam()
    Dim dCelsiusTemper As Double = param.getDoubleValue
    Dim dKelvinTemp As Double = param.getModelValue(edu.obrelia.zalbemex.util.units.Unit.KELVIN)
    Dim pipesection As PipeSection = getSection()
    Dim envronment As Integer = pipesection.getParameter(NameList.ENVIRONMENT_TYPE).getIntegerValue
    Dim dAirThermCond As Double = Double.NaN
    Dim dCp As Double
    Dim dMu As Double
    Dim dDensity As Double

    If dForceTemplate Then
      Dim dWindVelocity As Double = pipesection.getParameter(NameList.CURRENT_WIND_VELOCITY).getDoubleValue
      ' Code 2 uses air properties. Codes 0 and 1 both use liquid-water properties, with
      ' conductivity 0.58 and density from the Celsius value. Any other code leaves conductivity
      ' NaN and the other properties 0, so the coefficient comes out NaN.
      Select Case envronment
        Case 2      ' air
          ' Linear in Kelvin: for example, at 300 K this gives 0.021 + 0.0245 = 0.0455.
          dAirThermCond = 0.00007 * dKelvinTemp + 0.0245 ' W/m/K
          dCp = ChemCalc.calcCpAir(dKelvinTemp)
          dMu = ChemCalc.calcMuAir(dKelvinTemp)
          dDensity = ChemCalc.calcAirDensity(dKelvinTemp)

        Case 0      ' water
          dAirThermCond = 0.58
          dCp = ChemCalc.getCpWaterliq
          dMu = ChemCalc.calcMuWater(dKelvinTemp)
          dDensity = ChemCalc.calcWaterDensity(dCelsiusTemper)

        Case 1      ' soil
          dAirThermCond = 0.58
          dCp = ChemCalc.getCpWaterliq
          dMu = ChemCalc.calcMuWater(dKelvinTemp)
          dDensity = ChemCalc.calcWaterDensity(dCelsiusTemper)

        Case Else

      End Select
      dReturn = calcHeatConvectForced(dAirThermCond, dCp, dMu, dDensity, dWindVelocity)
    Else
      Select Case envronment
        Case 2      ' air
          dAirThermCond = 0.00007 * dKelvinTemp + 0.0245 ' W/m/K
          dCp = ChemCalc.calcCpAir(dKelvinTemp)
          dMu = ChemCalc.calcMuAir(dKelvinTemp)
          dDensity = ChemCalc.calcAirDensity(dKelvinTemp)
          dReturn = calcHeatConvectFree(dAirThermCond, dCp, dMu, dDensity, envronment)
        Case 0      ' water
          dAirThermCond = 0.58
          dCp = ChemCalc.getCpWaterliq
          dMu = ChemCalc.calcMuWater(dKelvinTemp)
          dDensity = ChemCalc.calcWaterDensity(dCelsiusTemper)
          dReturn = calcHeatConvectFree(dAirThermCond, dCp, dMu, dDensity, envronment)
        Case 1      ' soil
          dAirThermCond = 0.58
          dCp = ChemCalc.getCpWaterliq
          dMu = ChemCalc.calcMuWater(dKelvinTemp)
          dDensity = ChemCalc.calcWaterDensity(dCelsiusTemper)
          dReturn = calcHeatConvectForced(dAirThermCond, dCp, dMu, dDensity, 5)
        Case Else
          dReturn = Double.NaN
      End Select
    End If
    Return dReturn
  End Function

  ''' <summary>
  ''' Computes Pr = μ·cp/k and Re = D·ρ·v/μ on the current section's diameter, then
  ''' k/D·0.023·Re^0.8·Pr^0.4. A velocity of 0 gives Re = 0 and a zero coefficient.
  ''' </summary>
  Private Function calcHeatConvectForced(ByVal kc As Double, ByVal cp As Double, ByVal mu As Double, ByVal density As Double, ByVal velocity As Double) As Double
    Dim diameter As Double
    Dim prandt As Double
    Dim renold As Double
    Dim ret As Double

    With mFlow.flowModel.getCorrosionCase.getCurrentSection
      diameter = .getDiameter()
    End With

    prandt = mu * cp / kc
    renold = diameter * density * velocity / mu

    ret = kc / diameter * 0.023 * renold ^ 0.8 * prandt ^ 0.4

    Return ret
  End Function

  ''' <summary>
  ''' Free-convection coefficient k/D·0.53·(Gr·Pr)^0.25. Gr scales with the absolute difference
  ''' between the case temperature and the outside temperature in Kelvin.
  ''' </summary>
  Private Function calcHeatConvectFree(ByVal kc As Double, ByVal cp As Double, ByVal mu As Double, ByVal density As Double, ByVal env As Integer) As Double
    Dim diameter As Double
    Dim prandt As Double
    Dim grashof As Double
    Dim insideCaseTemp As Double
    Dim surrounding As Double
    Dim ret As Double

    With mFlow.flowModel.getCorrosionCase.getCurrentSection
      diameter = .getDiameter()
    End With

    With mFlow.flowModel.getCorrosionCase()
      insideCaseTemp = .getParameter(NameList.TEMPERATURE).getDoubleValue

      Dim paramSurrTemp As Parameter = getOutsideTempParam()
      Dim dCelsiusTemp As Double = paramSurrTemp.getDoubleValue
      surrounding = paramSurrTemp.getModelValue(Unit.KELVIN)
      Dim tempd As Double = Abs(insideCaseTemp - surrounding)

      prandt = mu * cp / kc
      ' For air, the ideal-gas factor 1/T of the surrounding temperature multiplies the
      ' temperature difference. For water, an absolute quadratic in the Celsius outside
      ' temperature takes its place.
      If env = 2 Then ' air
        '=(Dia_ID^3)*(Fld_Rho^2)*9.81*(1/Fld_AbsTmpr)*(tempd/Fld_MuL^2)
        grashof = (diameter ^ 3) * (density ^ 2) * GRAVACCELERATION * 1 / surrounding * tempd / (mu ^ 2) '' version 2

      ElseIf env = 0 Then     ' water
        grashof = (diameter ^ 3) * (density ^ 2) * GRAVACCELERATION * Abs(-0.0000002 * (dCelsiusTemp ^ 2) + 0.00004 * dCelsiusTemp - 0.0001) * tempd / (mu ^ 2)
      Else ' soil
        ' NaN carries through the power and the product, so the returned coefficient is also NaN.
        grashof = Double.NaN 'do not know
      End If

      ret = kc / diameter * 0.53 * (grashof * prandt) ^ (0.25)

    End With

    Return ret

  End Function
End Class
