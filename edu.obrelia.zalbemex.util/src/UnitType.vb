' Defines the catalogue of measurement kinds as shared UnitType instances, plus one shared
' Hashtable that maps each Unit to a UnitFactor holding numeric factors paired with operation
' strings. Every instance is built with no base unit. populateBases later assigns the bases and
' setFactorList fills the table, so both must run before getBaseUnit or getFactor give useful
' results. Conversion is left to subclasses such as Pressure, Velocity, Percent and PPMVUnit,
' which override the convertFrom/convertTo overloads; the overloads here only throw. getFactor
' serves every type from the same table, whichever instance it is called on.
#Region "Imports"


#End Region

''' <remarks>The UnitType class implements a means for creating units and performing unit conversions. It is implemented with the singleton pattern. If a new unit or type needs to be defined or type needs to be added, modify setFactorList, populateBases, getFactor methods.</remarks>

Namespace units

    ''' <summary>
    ''' Used directly for kinds that need no conversion code, and as the base of the conversion
    ''' subclasses; calling a conversion overload on a plain UnitType instance throws.
    ''' </summary>
    Public Class UnitType

#Region "Member Variables"

        'LIST OF KNOWN UNITS
        Public Shared factorList As New Hashtable
        ''' <summary>
        ''' Shared fields initialize in declaration order on first use of the class, so factorList
        ''' exists before any instance is built. Each instance starts with a Nothing base until
        ''' populateBases runs.
        ''' </summary>
        Public Shared LENGTH As New UnitType("length", Nothing)
        Public Shared CONTROL_LENGTH As UnitType = New UnitType("control_length", Nothing)
        Public Shared TEMPERATURE As UnitType = New UnitType("temperature", Nothing)
        Public Shared TIME As UnitType = New UnitType("time", Nothing)
        Public Shared NULLTYPE As UnitType = New UnitType("", Nothing)
        Public Shared ANGLE As UnitType = New UnitType("angle", Nothing)
        Public Shared PRESSURE As UnitType = New Pressure("pressure", Nothing)
        ''' <summary>
        ''' STRESS is a separate Pressure instance with the same name as PRESSURE, so getName alone
        ''' cannot tell the two apart.
        ''' </summary>
        Public Shared STRESS As UnitType = New Pressure("pressure", Nothing)
        Public Shared PRESSURE_GRAD As UnitType = New UnitType("pressure_grad", Nothing)
        Public Shared VELOCITY As UnitType = New Velocity("velocity", Nothing)
        Public Shared ROTATIONAL_VELOCITY As UnitType = New Rotationalvelocity("rotationalvelocity", Nothing)
        Public Shared GAS_FLOW_RATE As UnitType = New UnitType("gas flow rate", Nothing)
        Public Shared LIQUID_FLOW_RATE As UnitType = New UnitType("liquid flow rate", Nothing)
        ''' <summary>
        ''' Only this type passes a third constructor argument. Percent stores the 100; its
        ''' conversions take the percent units' factors from the factor list.
        ''' </summary>
        Public Shared PERCENT As UnitType = New Percent("percent", Nothing, 100)
        Public Shared PPMVUNIT As UnitType = New PPMVUnit("ppm(v)", Nothing)
        Public Shared WATER_CONCENTRATION As UnitType = New UnitType("watervaporconcentration", Nothing)
        Public Shared GAS_CONCENTRATION As UnitType = New UnitType("gasconcentration", Nothing)
        Public Shared CONCENTRATION As UnitType = New UnitType("concentration", Nothing)
        ''' <summary>
        ''' ALKALINITY_TYPE also carries the name "concentration", like CONCENTRATION; the two
        ''' differ as instances and by the base unit populateBases gives them.
        ''' </summary>
        Public Shared ALKALINITY_TYPE As UnitType = New UnitType("concentration", Nothing)
        Public Shared FLUX As UnitType = New UnitType("flux", Nothing)
        Public Shared PH As UnitType = New UnitType("ph", Nothing)
        Public Shared VISCOSITY As UnitType = New UnitType("viscosity", Nothing)
        Public Shared HEAT_CAPACITY As UnitType = New UnitType("heatcapacity", Nothing)
        Public Shared CONDUCTIVITY As UnitType = New UnitType("conductivity", Nothing)
        Public Shared DENSITY As UnitType = New UnitType("density", Nothing)
        Public Shared TENSION As UnitType = New UnitType("tension", Nothing)
        Public Shared FREQUENCY As UnitType = New UnitType("frequency", Nothing)
        Public Shared CORROSION_RATE As UnitType = New UnitType("corrosion_rate", Nothing)
        Public Shared INTERVAL_AS_LOOPS As UnitType = New UnitType("simulation_as_loops", Nothing)
        Public Shared INTERVAL_AS_POINTS As UnitType = New UnitType("interval_as_points", Nothing)
        Public Shared INTERVAL_AS_MILLISECONDS As UnitType = New UnitType("interval_as_milliseconds", Nothing)
        Public Shared POTENTIAL As UnitType = New UnitType("potential", Nothing)
        Public Shared CONDENSATION_RATE As UnitType = New UnitType("condensation_rate", Nothing)
        ''' <summary>
        ''' Stays Nothing for the shared instances until populateBases sets it; read through
        ''' getBaseUnit.
        ''' </summary>
        Private baseUnit As Unit
        Private mName As String

#End Region

        ''' <summary>
        ''' Populates the list of factors relative to the base unit in the hashtable. Every unit defined in unit.vb must be in this list.
        ''' </summary>

#Region "setFactorList()"
        ''' <summary>
        ''' Each factor reads as the amount of the unit in one base unit of its type, e.g. 1 m =
        ''' 1000 mm. It runs at every start and for every SimulationController; once the list is
        ''' filled, later calls leave it as it is.
        ''' </summary>
        Public Shared Sub setFactorList()
            ' Hashtable.Add throws ArgumentException on a key already present, so without this
            ' check a second call would fail on the first unit. Any non-empty table counts as
            ' complete here, so entries added elsewhere first would stop this fill.
            If factorList.Count > 0 Then Return

            'LENGTH
            factorList.Add(Unit.MILLIMETER, New UnitFactor(New Double() {1000}, New String() {"*"}))
            factorList.Add(Unit.CENTIMETER, New UnitFactor(New Double() {100}, New String() {"*"}))
            factorList.Add(Unit.METER, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.KILOMETER, New UnitFactor(New Double() {0.001}, New String() {"*"}))
            ' Against the METER base: 1 m / 0.0254 m per inch = 39.3700787... inches.
            factorList.Add(Unit.INCH, New UnitFactor(New Double() {39.37007874015748}, New String() {"*"}))
            ' PIXEL is the CONTROL_LENGTH base, so it gets factor 1, like METER.
            factorList.Add(Unit.PIXEL, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.CONTROL_CENTIMETER, New UnitFactor(New Double() {0.026458526260087312}, New String() {"*"}))
            ' 1/96 = 0.0104166... inch per pixel, that is 96 pixels to the inch.
            factorList.Add(Unit.CONTROL_INCH, New UnitFactor(New Double() {0.010416666666666666}, New String() {"*"}))
            factorList.Add(Unit.MICROMETER, New UnitFactor(New Double() {1000000}, New String() {"*"}))

            'TEMPERATURE
            factorList.Add(Unit.CELSIUS, New UnitFactor(New Double() {1}, New String() {"*"}))
            ' Two factors are paired by index with two operations: 1.8 with "*" and 32 with "+".
            ' Read in array order, 100 °C gives 100*1.8+32 = 212 °F.
            factorList.Add(Unit.FAHRENHEIT, New UnitFactor(New Double() {1.8, 32}, New String() {"*", "+"}))
            ' An offset only, with the single operation "+": 25 °C sits at 25+273.15 = 298.15 K.
            factorList.Add(Unit.KELVIN, New UnitFactor(New Double() {273.15}, New String() {"+"}))

            'PRESSURE
            factorList.Add(Unit.BAR, New UnitFactor(New Double() {1}, New String() {"*"}))
            ' Against the BAR base: 1 bar is about 14.5 psi, 100000 Pa and 100 kPa.
            factorList.Add(Unit.PSI, New UnitFactor(New Double() {14.5}, New String() {"*"}))
            factorList.Add(Unit.PA, New UnitFactor(New Double() {100000}, New String() {"*"}))
            factorList.Add(Unit.KPA, New UnitFactor(New Double() {100}, New String() {"*"}))

            'PRESSURE_GRAD
            factorList.Add(Unit.PASCAL_PER_METER, New UnitFactor(New Double() {1.0}, New String() {"*"}))
            factorList.Add(Unit.KILOPASCAL_PER_METER, New UnitFactor(New Double() {0.001}, New String() {"*"}))

            'PERCENT
            factorList.Add(Unit.PERCENTAGE, New UnitFactor(New Double() {100}, New String() {"*"}))
            ' PERCENT's base is FRACTION, so a fraction of 0.25 is 25 in either percent unit.
            factorList.Add(Unit.MOL_PERCENTAGE, New UnitFactor(New Double() {100}, New String() {"*"}))
            factorList.Add(Unit.FRACTION, New UnitFactor(New Double() {1}, New String() {"*"}))

            'VELOCITY
            factorList.Add(Unit.FEET_PER_SECOND, New UnitFactor(New Double() {3.28084}, New String() {"*"}))
            factorList.Add(Unit.METER_PER_SECOND, New UnitFactor(New Double() {1}, New String() {"*"}))

            'ROTATIONAL_VELOCITY
            factorList.Add(Unit.RevolutionsperMinute, New UnitFactor(New Double() {1}, New String() {"*"}))
            ' Against the RevolutionsperMinute base: 1 rpm = 1/60 rev/s.
            factorList.Add(Unit.RevolutionsperSecond, New UnitFactor(New Double() {0.016666666666666666}, New String() {"*"}))

            'FLOW RATE
            factorList.Add(Unit.METER_3_PER_SECOND, New UnitFactor(New Double() {1.1574074074074073E-05}, New String() {"*"}))
            factorList.Add(Unit.STANDARD_METER_3_PER_SECOND, New UnitFactor(New Double() {1.1574074074074073E-05}, New String() {"*"}))
            factorList.Add(Unit.STANDARD_METER_3_PER_DAY, New UnitFactor(New Double() {1}, New String() {"*"}))

            ' About 35.3147 ft³ per m³, divided by 86400 s, gives 0.000408734 ft³/s per m³/day.
            factorList.Add(Unit.FEET_3_PER_SECOND, New UnitFactor(New Double() {0.000408734562650463}, New String() {"*"}))
            ' The same 35.3147 ft³ per m³, scaled by 1e-6 for millions of standard cubic feet.
            factorList.Add(Unit.MM_SCF_PER_DAY, New UnitFactor(New Double() {0.000035314666213}, New String() {"*"}))

            factorList.Add(Unit.METER_3_PER_DAY, New UnitFactor(New Double() {1}, New String() {"*"}))
            ' About 6.2898 barrels in one cubic metre.
            factorList.Add(Unit.BBL_PER_DAY, New UnitFactor(New Double() {6.2898}, New String() {"*"}))

            'TIME
            factorList.Add(Unit.SECOND, New UnitFactor(New Double() {3600}, New String() {"*"}))
            ' TIME's base is HOUR, so seconds get 3600 and minutes 60.
            factorList.Add(Unit.MINUTE, New UnitFactor(New Double() {60}, New String() {"*"}))
            factorList.Add(Unit.HOUR, New UnitFactor(New Double() {1}, New String() {"*"}))
            ' 1/24 of a day per hour.
            factorList.Add(Unit.DAY, New UnitFactor(New Double() {0.041666666666666664}, New String() {"*"}))
            factorList.Add(Unit.MONTH, New UnitFactor(New Double() {0.0013697129081744464}, New String() {"*"}))
            ' 1/8760 = 0.000114155..., a 365-day year of 8760 hours.
            factorList.Add(Unit.YEAR, New UnitFactor(New Double() {0.00011415525114155251}, New String() {"*"}))


            'GENERAL UNITS VALID IN ALL TYPES
            factorList.Add(Unit.NULL, New UnitFactor(New Double() {1}, New String() {"*"}))

            'CONCENTRATION
            factorList.Add(Unit.PPMG, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.PPMV, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.PPMW, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.PPBW, New UnitFactor(New Double() {1000}, New String() {"*"}))
            ' Against the PPMW base: 1 ppm = 1000 ppb = 0.0001 percent by weight.
            factorList.Add(Unit.PERCENT_W, New UnitFactor(New Double() {0.0001}, New String() {"*"}))
            factorList.Add(Unit.KMOL_M2_S, New UnitFactor(New Double() {1}, New String() {"*"}))

            'ALKALINITY
            factorList.Add(Unit.ALKALINITY_UNIT, New UnitFactor(New Double() {1}, New String() {"*"}))

            'VISCOSITY
            factorList.Add(Unit.PAS, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.CP, New UnitFactor(New Double() {1000}, New String() {"*"}))

            'TENSION
            factorList.Add(Unit.NEWTON_PER_METER, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.DYNE_PER_CENTIMETER, New UnitFactor(New Double() {1000}, New String() {"*"}))

            'DENSITY
            factorList.Add(Unit.KG_PER_CUBIC_METER, New UnitFactor(New Double() {1}, New String() {"*"}))
            factorList.Add(Unit.LB_PER_CUBIC_FEET, New UnitFactor(New Double() {0.0624279610000000}, New String() {"*"}))
            ' API gravity is not a scale of density, so it pairs 141500 with "/" and -131.5 with
            ' "+". Read as 141500 divided by the kg/m³ value, then -131.5 added, 1000 kg/m³ gives
            ' 141.5 - 131.5 = 10.
            factorList.Add(Unit.API_GRAVITY, New UnitFactor(New Double() {141500.0, -131.5}, New String() {"/", "+"}))

            'FREQUENCY
            factorList.Add(Unit.TIMES_PER_MINUTE, New UnitFactor(New Double() {1}, New String() {"*"}))

            ' HEAT_CAPACITY
            factorList.Add(Unit.J_KG_K, New UnitFactor(New Double() {1}, New String() {"*"}))

            ' ANGLE
            factorList.Add(Unit.DEGREE, New UnitFactor(New Double() {1}, New String() {"*"}))
            ' Against the DEGREE base: pi/180 ≈ 0.01745 radian per degree.
            factorList.Add(Unit.RADIAN, New UnitFactor(New Double() {Math.PI / 180}, New String() {"*"}))

            ' CONDUCTIVITY
            factorList.Add(Unit.W_M_K, New UnitFactor(New Double() {1}, New String() {"*"}))

            'CORROSION RATE
            factorList.Add(Unit.MM_PER_YEAR, New UnitFactor(New Double() {1.0}, New String() {"*"}))
            ' One millimetre is 39.37 mil (thousandths of an inch), so mm/year maps to mil/year by
            ' this factor.
            factorList.Add(Unit.MIL_PER_YEAR, New UnitFactor(New Double() {39.3700787401575}, New String() {"*"}))

            'CONDENSATION RATE
            factorList.Add(Unit.ML_MSQUARE_S, New UnitFactor(New Double() {1.0}, New String() {"*"}))

            'INTERVAL_AS_LOOPS
            factorList.Add(Unit.MILLISECONDS, New UnitFactor(New Double() {1.0}, New String() {"*"}))
            factorList.Add(Unit.LOOPS, New UnitFactor(New Double() {1.0}, New String() {"*"}))

            'INTERVAL_AS_POINTS
            factorList.Add(Unit.POINTS, New UnitFactor(New Double() {1.0}, New String() {"*"}))

            'POTENTIAL
            factorList.Add(Unit.VOLT, New UnitFactor(New Double() {1.0}, New String() {"*"}))
            ' Against the VOLT base: 1 V = 1000 mV.
            factorList.Add(Unit.MILLIVOLT, New UnitFactor(New Double() {1000.0}, New String() {"*"}))


        End Sub

#End Region

        ''' <summary>
        ''' populates base units
        ''' </summary>

#Region "populateBases()"
        ''' <summary>
        ''' The constructor calls above all pass Nothing, so getBaseUnit returns Nothing for a type
        ''' until this runs. WATER_CONCENTRATION is not assigned here and keeps Nothing. There is no
        ''' guard, so repeated calls just reassign the same units.
        ''' </summary>
        Public Shared Sub populateBases()
            UnitType.LENGTH.baseUnit = Unit.METER
            UnitType.CONTROL_LENGTH.baseUnit = Unit.PIXEL
            UnitType.TEMPERATURE.baseUnit = Unit.CELSIUS
            UnitType.PRESSURE.baseUnit = Unit.BAR
            UnitType.VELOCITY.baseUnit = Unit.METER_PER_SECOND
            ' The base is FRACTION (factor 1), not PERCENTAGE (factor 100).
            UnitType.PERCENT.baseUnit = Unit.FRACTION
            UnitType.ROTATIONAL_VELOCITY.baseUnit = Unit.RevolutionsperMinute
            UnitType.TIME.baseUnit = Unit.HOUR
            UnitType.NULLTYPE.baseUnit = Unit.NULL
            UnitType.GAS_CONCENTRATION.baseUnit = Unit.PPMG
            UnitType.CONCENTRATION.baseUnit = Unit.PPMW
            UnitType.ALKALINITY_TYPE.baseUnit = Unit.ALKALINITY_UNIT
            UnitType.VISCOSITY.baseUnit = Unit.PAS
            ' Gas and liquid flow share one factor scale but get separate bases, standard m³/day
            ' and m³/day, each with factor 1.
            UnitType.GAS_FLOW_RATE.baseUnit = Unit.STANDARD_METER_3_PER_DAY
            UnitType.LIQUID_FLOW_RATE.baseUnit = Unit.METER_3_PER_DAY
            UnitType.DENSITY.baseUnit = Unit.KG_PER_CUBIC_METER
            UnitType.TENSION.baseUnit = Unit.NEWTON_PER_METER
            UnitType.PRESSURE_GRAD.baseUnit = Unit.PASCAL_PER_METER
            UnitType.FREQUENCY.baseUnit = Unit.TIMES_PER_MINUTE
            UnitType.ANGLE.baseUnit = Unit.DEGREE
            UnitType.HEAT_CAPACITY.baseUnit = Unit.J_KG_K
            UnitType.CONDUCTIVITY.baseUnit = Unit.W_M_K
            UnitType.CORROSION_RATE.baseUnit = Unit.MM_PER_YEAR
            UnitType.CONDENSATION_RATE.baseUnit = Unit.ML_MSQUARE_S
            UnitType.FLUX.baseUnit = Unit.KMOL_M2_S
            UnitType.INTERVAL_AS_LOOPS.baseUnit = Unit.LOOPS
            UnitType.INTERVAL_AS_MILLISECONDS.baseUnit = Unit.MILLISECONDS
            UnitType.INTERVAL_AS_POINTS.baseUnit = Unit.POINTS
            UnitType.PPMVUNIT.baseUnit = Unit.PPMV
            ' STRESS has the same class and name as PRESSURE but gets PA, not BAR, as its base.
            UnitType.STRESS.baseUnit = Unit.PA
            UnitType.POTENTIAL.baseUnit = Unit.VOLT

        End Sub

#End Region

#Region "Constructors"
        ''' <summary>
        ''' base is Nothing for every shared instance declared above; populateBases fills it in
        ''' afterwards.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal base As Unit)
            mName = name
            baseUnit = base
        End Sub

#End Region

#Region "Accessors"

        ''' <summary>
        ''' Pass-through accessor on unit type
        ''' </summary>
        ''' <returns>the base unit for the type</returns>

        Public Function getBaseUnit() As Unit
            ' Nothing until populateBases has assigned this instance's base.
            Return baseUnit
        End Function

        ''' <summary>
        ''' Accessor on unit type
        ''' </summary>
        ''' <returns>the name of the type</returns>

        Public Function getName() As String
            Return mName
        End Function

        ''' <summary>
        ''' Converts a unit type to its factor and operation.
        ''' </summary>
        ''' <param name="u">A unit that should be convert to its factor</param>
        ''' <returns>Unit factor class which has an array of modifying factors and an array of operations</returns>

        Public Function getFactor(ByVal u As Unit) As UnitFactor
            ' Hashtable.Item returns Nothing for an absent key rather than throwing, which makes
            ' the check below work. A Nothing u makes the lookup itself throw
            ' ArgumentNullException. The table is shared, so the result ignores which type this is
            ' called on.
            Dim converted As UnitFactor = CType(factorList.Item(u), UnitFactor)
            If converted IsNot Nothing Then
                Return converted
            Else
                ' A missing unit is only written to the console; the caller still gets a default
                ' UnitFactor and no exception.
                Console.WriteLine("Unit does not exist, please specify factor for unit " + u.getName())
                Return New UnitFactor
            End If
        End Function

        ''' <summary>
        ''' Converts a value of a specific unit to the base unit of the same type. 
        ''' </summary>
        ''' <param name="value">The value to be converted</param>
        ''' <param name="fromUnit">Unit converted from.</param>
        ''' <param name="toUnit">Unit converted to.</param>
        ''' <param name="parameter">Due to the complexity of certain unit types, an additional parameter is needed to complete each unit as described in the table below.</param>
        ''' <returns>Double that is converted as described based on the type of value converted.</returns>

        Public Overridable Function convertFrom(ByVal value As Double, ByRef fromUnit As Unit, ByRef toUnit As Unit, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
            ' All four base overloads throw, and each subclass overrides only the overloads it
            ' supports. Velocity, for one, overrides only convertFrom(value, type, parameter), so
            ' its other three overloads still throw.
            Throw New Exception("ERROR: Method convertFrom(v,f,t,p,i) should be implemented in " & getName)
        End Function
        Public Overridable Function convertFrom(ByVal value As Double, ByVal uType As UnitType, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
            Throw New Exception("ERROR: Method convertFrom(v,t,p,i) should be implemented in " & getName)
        End Function
        Public Overridable Function convertTo(ByVal value As Double, ByVal uType As UnitType, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
            Throw New Exception("ERROR: Method convertTo(v,t,p,i) should be implemented in " & getName)
        End Function

        Public Overridable Function convertTo(ByVal value As Double, ByRef fromUnit As Unit, ByRef toUnit As Unit, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
            Throw New Exception("ERROR: Method convertTo(v,f,t,p,i) should be implemented in " & getName)
        End Function

#End Region


        Public Shared Function getAssemblyName() As String
            ' Type.GetType with a name that is not assembly-qualified searches only the calling
            ' assembly and mscorlib, and returns Nothing when the name doesn't match. The string
            ' must therefore equal the type's full name, root namespace included.
            Return Type.GetType("edu.obrelia.zalbemex.util.units.UnitType").AssemblyQualifiedName
        End Function
    End Class

End Namespace
