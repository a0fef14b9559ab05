' Defines named units of measure, each tied to a UnitType, plus a name-keyed registry that each
' constructor fills. Conversion within one type passes through the type's base unit: convertFrom
' calls convertTo to bring the source to the base, then applies this unit's factor chain forwards.
' Across types the plain convertFrom gives NaN, and the overload taking a depended parameter hands
' off to the type's own convertFrom. Shared fields initialize in textual order, so the hashtable
' and each unit exist before any array that refers to them.
Namespace units
Public Class Unit
    ''' <summary>
    ''' The type supplies the base unit and each unit's UnitFactor; conversions compare types with
    ''' Equals and give NaN on a mismatch.
    ''' </summary>
    Protected mType As UnitType
    ''' <summary>
    ''' Key in the registry and the text that ToString returns.
    ''' </summary>
    Protected name As String
    Protected abbreviation As String

    ''' <summary>
    ''' stores units by their name
    ''' </summary>
    Private Shared unitHashTable As New Hashtable

    'mc_corr_and_velocity in meter
    Public Shared METER As Unit = New Unit("m", UnitType.LENGTH)
    ''' <summary>
    ''' Units of one type convert to each other through the base unit, so CENTIMETER and INCH need
    ''' no direct factor between them.
    ''' </summary>
    Public Shared CENTIMETER As Unit = New Unit("cm", UnitType.LENGTH)
    Public Shared MILLIMETER As Unit = New Unit("mm", UnitType.LENGTH)
    Public Shared KILOMETER As Unit = New Unit("km", UnitType.LENGTH)
    Public Shared INCH As Unit = New Unit("inch", UnitType.LENGTH)
    ''' <summary>
    ''' These arrays hold references to units declared above them; an entry naming a unit declared
    ''' further down would still be Nothing when the array is built.
    ''' </summary>
    Public Shared length_units As Unit() = {METER, INCH, CENTIMETER, MILLIMETER}

    'mc_control units
    Public Shared PIXEL As Unit = New Unit("pixel", UnitType.CONTROL_LENGTH)
    'Roll over the names of these are c_inch, c_cm
    Public Shared CONTROL_INCH As Unit = New Unit("inch (c)", UnitType.CONTROL_LENGTH)
    ''' <summary>
    ''' The "(c)" suffix keeps these names apart from "inch" and "cm", so both sets register.
    ''' </summary>
    Public Shared CONTROL_CENTIMETER As Unit = New Unit("cm (c)", UnitType.CONTROL_LENGTH)
    Public Shared control_length_units As Unit() = {Unit.PIXEL, Unit.CONTROL_CENTIMETER, Unit.CONTROL_INCH}

    'angle
    Public Shared DEGREE As Unit = New Unit("deg", UnitType.ANGLE)
    Public Shared RADIAN As Unit = New Unit("rad", UnitType.ANGLE)
    Public Shared inclination_units As Unit() = {Unit.DEGREE}

    'temperature
    Public Shared CELSIUS As Unit = New Unit("°C", UnitType.TEMPERATURE)
    Public Shared FAHRENHEIT As Unit = New Unit("°F", UnitType.TEMPERATURE)
    Public Shared KELVIN As Unit = New Unit("K", UnitType.TEMPERATURE)
    Public Shared temperature_units As Unit() = {Unit.CELSIUS, Unit.FAHRENHEIT, Unit.KELVIN}

    'pressure
    Public Shared BAR As Unit = New Unit("bar", UnitType.PRESSURE)
    Public Shared PSI As Unit = New Unit("psi", UnitType.PRESSURE)
    ''' <summary>
    ''' PPMV has its own type, so turning bar into ppm(v) needs the overload with a depended
    ''' parameter, since the plain convertFrom returns NaN across types.
    ''' </summary>
    Public Shared PPMV As Unit = New Unit("ppm(v)", UnitType.PPMVUNIT)
    ''' <summary>
    ''' PA and KPA are PRESSURE units, so they convert to and from BAR and PSI directly. STRESS
    ''' takes PA as its base unit.
    ''' </summary>
    Public Shared PA As Unit = New Unit("Pa", UnitType.PRESSURE)
    Public Shared KPA As Unit = New Unit("kPa", UnitType.PRESSURE)
    Public Shared stress_units As Unit() = {Unit.PA, Unit.KPA}

    'percent related
    Public Shared MOL_PERCENTAGE As Unit = New Unit("%Mol", UnitType.PERCENT)
    Public Shared PERCENTAGE As Unit = New Unit("%", UnitType.PERCENT)
    Public Shared FRACTION As Unit = New Unit("frac.", UnitType.PERCENT)
    Public Shared percentage_units As Unit() = {Unit.PERCENTAGE, Unit.FRACTION}

    'waterchem parameters 
    'in ppm 
    'For gases
    Public Shared PPMG As Unit = New Unit("ppm(g)", UnitType.GAS_CONCENTRATION)

    'For water
    '1 ppm(w) = 1 mg/kg; 1000 mg = 1 g; 1 kg = 1000 g; 
    Public Shared PPMW As Unit = New Unit("ppm(w)", UnitType.CONCENTRATION)
    'in ppb
    Public Shared PPBW As Unit = New Unit("ppb(w)", UnitType.CONCENTRATION)

    Public Shared PERCENT_W As Unit = New Unit("%w", UnitType.CONCENTRATION)
    ''' <summary>
    ''' As a MolPerLiter, this unit uses that class's convertFrom and the TypeOf branch in
    ''' convertTo, so its conversions depend on the shared molecular_weight.
    ''' </summary>
    Public Shared MOL_PER_LITER As Unit = New MolPerLiter("M", UnitType.CONCENTRATION)
    ''' <summary>
    ''' The name "M" is already registered by MOL_PER_LITER, so the constructor only traces a
    ''' warning and getUnit("M") keeps returning MOL_PER_LITER.
    ''' </summary>
    Public Shared ALKALINITY_UNIT As Unit = New Unit("M", UnitType.ALKALINITY_TYPE)
    Public Shared KMOL_M2_S As Unit = New Unit("kmol/(m^2-s)", UnitType.FLUX)
    Public Shared VOLT As Unit = New Unit("V", UnitType.POTENTIAL)
    Public Shared MILLIVOLT As Unit = New Unit("mV", UnitType.POTENTIAL)
    ''' <summary>
    ''' BAR and PSI sit both here and in gas_concentration_units; both arrays refer to the same
    ''' instances.
    ''' </summary>
    Public Shared pressure_units As Unit() = {Unit.BAR, Unit.PSI}
    ''' <summary>
    ''' Mixes a PERCENT unit with PRESSURE units, so moving between them needs the
    ''' depended-parameter overload of convertFrom.
    ''' </summary>
    Public Shared gas_concentration_units As Unit() = {Unit.MOL_PERCENTAGE, Unit.BAR, Unit.PSI}
    Public Shared water_spec_concentration As Unit() = {Unit.PPMW, Unit.PERCENT_W, Unit.MOL_PER_LITER}
    Public Shared alkalinity_units As Unit() = {Unit.ALKALINITY_UNIT}
    Public Shared water_vapor_units As Unit() = {Unit.PPMV}
    Public Shared ionic_strength_units As Unit() = {Unit.MOL_PER_LITER}
    Public Shared potential_units As Unit() = {Unit.VOLT, Unit.MILLIVOLT}
    'pressure  gradient
    Public Shared PASCAL_PER_METER As Unit = New Unit("Pa/m", UnitType.PRESSURE_GRAD)
    Public Shared KILOPASCAL_PER_METER As Unit = New Unit("kPa/m", UnitType.PRESSURE_GRAD)
    Public Shared pressure_grad_units As Unit() = {Unit.PASCAL_PER_METER, Unit.KILOPASCAL_PER_METER}


    'flow_velocity
    Public Shared METER_PER_SECOND As Unit = New Unit("m/s", UnitType.VELOCITY)
    Public Shared FEET_PER_SECOND As Unit = New Unit("ft/s", UnitType.VELOCITY)
    Public Shared velocity_units As Unit() = {Unit.METER_PER_SECOND, Unit.FEET_PER_SECOND}


    'flow rate
    'gas
    Public Shared STANDARD_METER_3_PER_SECOND As Unit = New Unit("Sm^3/s", UnitType.GAS_FLOW_RATE)
    Public Shared STANDARD_METER_3_PER_DAY As Unit = New Unit("Sm^3/day", UnitType.GAS_FLOW_RATE)
    Public Shared FEET_3_PER_SECOND As Unit = New Unit("ft^3/s", UnitType.GAS_FLOW_RATE)
    Public Shared MM_SCF_PER_DAY As Unit = New Unit("MMscf/day", UnitType.GAS_FLOW_RATE)
    Public Shared gas_flow_rate_units As Unit() = {Unit.STANDARD_METER_3_PER_DAY, Unit.MM_SCF_PER_DAY}

    'liquid flow
    Public Shared METER_3_PER_DAY As Unit = New Unit("m^3/day", UnitType.LIQUID_FLOW_RATE)
    Public Shared BBL_PER_DAY As Unit = New Unit("bbl/day", UnitType.LIQUID_FLOW_RATE)
    Public Shared METER_3_PER_SECOND As Unit = New Unit("m^3/s", UnitType.LIQUID_FLOW_RATE)
    Public Shared liquid_flow_rate_units As Unit() = {Unit.METER_3_PER_DAY, Unit.BBL_PER_DAY}


    'frequency
    Public Shared TIMES_PER_MINUTE As Unit = New Unit("/min", UnitType.FREQUENCY)
    Public Shared freq_units As Unit() = {Unit.TIMES_PER_MINUTE}

    'Type Rotational_velocity
    Public Shared RevolutionsperMinute As Unit = New Unit("rpm", UnitType.ROTATIONAL_VELOCITY)
    ''' <summary>
    ''' Named "/sec", which differs from SECOND's "sec", so both register.
    ''' </summary>
    Public Shared RevolutionsperSecond As Unit = New Unit("/sec", UnitType.ROTATIONAL_VELOCITY)

    'time
    Public Shared MINUTE As Unit = New Unit("minute", UnitType.TIME)
    Public Shared HOUR As Unit = New Unit("hour", UnitType.TIME)
    Public Shared DAY As Unit = New Unit("day", UnitType.TIME)
    Public Shared MONTH As Unit = New Unit("month", UnitType.TIME)
    Public Shared YEAR As Unit = New Unit("year", UnitType.TIME)
    Public Shared SECOND As Unit = New Unit("sec", UnitType.TIME)
    Public Shared time_units As Unit() = {Unit.MINUTE, Unit.HOUR, Unit.DAY, Unit.MONTH, Unit.YEAR}

    'mc_construction
    Public Shared inhibition_time_units As Unit() = {Unit.DAY, Unit.MONTH, Unit.YEAR}

    'null
    Public Shared NULL As Unit = New Unit("", UnitType.NULLTYPE)
    Public Shared ph_units As Unit() = {Unit.NULL}
    Public Shared no_units As Unit() = {Unit.NULL}

    'viscosity
    Public Shared PAS As Unit = New Unit("Pa.s", UnitType.VISCOSITY)
    Public Shared CP As Unit = New Unit("cP", UnitType.VISCOSITY)
    Public Shared viscosity_units As Unit() = {Unit.PAS, Unit.CP}

    'density
    Public Shared KG_PER_CUBIC_METER As Unit = New Unit("kg/m^3", UnitType.DENSITY)
    'tricky, not vailid now!!
    Public Shared LB_PER_CUBIC_FEET As Unit = New Unit("lb/ft^3", UnitType.DENSITY)
    'oil: 141.5/sg-131.5
    Public Shared API_GRAVITY As Unit = New Unit("°API", UnitType.DENSITY)
    Public Shared density_units As Unit() = {Unit.KG_PER_CUBIC_METER, Unit.LB_PER_CUBIC_FEET}
    Public Shared oil_density_units As Unit() = {Unit.KG_PER_CUBIC_METER, Unit.LB_PER_CUBIC_FEET, Unit.API_GRAVITY}

    'vapor_tension
    Public Shared NEWTON_PER_METER As Unit = New Unit("N/m", UnitType.TENSION)
    Public Shared DYNE_PER_CENTIMETER As Unit = New Unit("dyne/cm", UnitType.TENSION)
    Public Shared tension_units As Unit() = {Unit.NEWTON_PER_METER, Unit.DYNE_PER_CENTIMETER}

    'heat capacity
    Public Shared J_KG_K As Unit = New Unit("J/Kg/K", UnitType.HEAT_CAPACITY)
    Public Shared heatcapacity_units As Unit() = {Unit.J_KG_K}

    'pipe_roughness
    Public Shared MICROMETER As Unit = New Unit("µm", UnitType.LENGTH)
    Public Shared roughness_units As Unit() = {Unit.MICROMETER}

    'conductivity
    Public Shared W_M_K As Unit = New Unit("W/(m*K)", UnitType.CONDUCTIVITY)
    Public Shared conductivity_units As Unit() = {Unit.W_M_K}

    'corrosion rate
    Public Shared MM_PER_YEAR As Unit = New Unit("mm/year", UnitType.CORROSION_RATE)
    Public Shared MIL_PER_YEAR As Unit = New Unit("mpy", UnitType.CORROSION_RATE)
    Public Shared corrosion_rate_units As Unit() = {Unit.MM_PER_YEAR, Unit.MIL_PER_YEAR}

    'condensation rate
    Public Shared ML_MSQUARE_S As Unit = New Unit("ml/m^2/s", UnitType.CONDENSATION_RATE)
    Public Shared condensation_rate_units As Unit() = {Unit.ML_MSQUARE_S}

    'interval types
    Public Shared LOOPS As Unit = New Unit("loops", UnitType.INTERVAL_AS_LOOPS)
    Public Shared loops_interval_units As Unit() = {Unit.LOOPS}
    Public Shared MILLISECONDS As Unit = New Unit("ms", UnitType.INTERVAL_AS_MILLISECONDS)
    Public Shared milliseconds_interval_units As Unit() = {Unit.MILLISECONDS}
    Public Shared POINTS As Unit = New Unit("points", UnitType.INTERVAL_AS_POINTS)
    Public Shared points_interval_units As Unit() = {Unit.POINTS}

    ''' <summary>
    ''' The first unit built with a given name keeps the registry slot; see ALKALINITY_UNIT.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal type As UnitType)
        Me.name = name
        mType = type
        If Not unitHashTable.ContainsKey(name) Then
            unitHashTable.Add(name, Me)
        Else
            Trace.WriteLine("WARNING: Unit " & name & " is already in unit Table and can not be added. It will not be accessible by name", TraceEventType.Warning.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Lookup is by exact, case-sensitive name; an unknown name gives Nothing, which DirectCast
    ''' passes through, so callers must check for it.
    ''' </summary>
    Public Shared Function getUnit(ByVal name As String) As Unit
        Return DirectCast(unitHashTable(name), Unit)
    End Function

    Public ReadOnly Property myUnitType() As UnitType
        Get
            Return mType
        End Get
    End Property
    ''' <summary>
    ''' example: for a pipe, value: 100 cm, unit: INCH. For this pipe, convert 100cm to inch
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="unit"></param>
    Public Overloads Overridable Function convertFrom(ByVal value As Double, ByRef unit As Unit, Optional ByVal isIntervalValue As Boolean = False) As Double
        ' Brings value, given in unit, into this unit. For INCH.convertFrom(100, CENTIMETER) where
        ' cm is not the base, convertTo runs cm's chain backwards to the base, then the recursive
        ' call applies inch's chain forwards; that call receives the base unit as its source, so
        ' it does not recurse again.
        Dim result As Double
        Dim f As New UnitFactor()
        If mType.Equals(unit.mType) Then
            If unit.Equals(mType.getBaseUnit) Then
                ' getFactor(Me) picks this unit's chain, and isIntervalValue lets the chain skip
                ' offset steps for differences.
                result = mType.getFactor(Me).getNewvalueFrom(value, isIntervalValue)
            Else
                result = Me.convertFrom(convertTo(value, unit, isIntervalValue), mType.getBaseUnit(), isIntervalValue)
            End If
        Else
            result = Double.NaN
        End If
        Return result
    End Function

    ''' <summary>
    ''' Same-type pairs take the plain path; any other pair goes to this unit's type, which receives
    ''' the source, the target and dependPara and decides the result.
    ''' </summary>
    Public Overloads Function convertFrom(ByVal value As Double, ByVal currentUnit As Unit, ByVal dependPara As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim result As Double
        If mType.Equals(currentUnit.mType) Then
            result = convertFrom(value, currentUnit, isIntervalValue)
        Else
            result = mType.convertFrom(value, currentUnit, Me, dependPara, isIntervalValue)
        End If
        Return result
    End Function


    ''' <summary>
    ''' example: for a pipe, value: 100 cm, unit: INCH. For this pipe, convert 100inch to cm
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="unit"></param>
    Protected Overridable Function convertTo(ByVal value As Double, ByVal unit As Unit, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim result As Double
        Dim f As UnitFactor = New UnitFactor()

        ' Source to base unit: the base unit passes through unchanged, a mol/L source uses its
        ' molecular weight, and other units run their factor chain backwards.
        If unit.Equals(mType.getBaseUnit()) Then
            result = value
        ElseIf TypeOf unit Is MolPerLiter Then
            ' MolPerLiter.convertTo with the base unit multiplies by 1000 times molecular_weight,
            ' so 0.1 M at 58.44 becomes 5844 in the base unit.
            result = DirectCast(unit, MolPerLiter).convertTo(value, mType.getBaseUnit())
        Else
            ' The source unit's own chain, run in reverse, carries the value from unit to the
            ' base.
            result = mType.getFactor(unit).getNewvalueTo(value, isIntervalValue)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Gives the same text as getName, so a unit shows its name wherever it is turned into a
    ''' string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return name
    End Function

    Public Function getName() As String
        Return Me.name
    End Function


    Public Function getUnitType() As UnitType
        Return Me.mType
    End Function


    ''' <summary>
    ''' Resolves this class by its namespace-qualified name and returns the assembly-qualified form,
    ''' which Type.GetType accepts from any assembly.
    ''' </summary>
    Public Shared Function getAssemblyName() As String
        Return Type.GetType("edu.obrelia.zalbemex.util.units.Unit").AssemblyQualifiedName
    End Function
End Class
End Namespace
