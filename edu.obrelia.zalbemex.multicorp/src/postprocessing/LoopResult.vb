' Holds one serializable set of simulation outputs. The scalars include time, corrosion rate,
' supersaturation, precipitation rates, allowance, scaling tendency and potential. There are also
' arrays for porosity and pH, and jagged arrays for species concentration and flux. Each value
' sits in a private field exposed by a get/set property with no checks or side effects. The full
' constructor fills seven fields and the parameterless one fills none; the rest keep 0 or Nothing
' until their setters run.
Namespace postprocessing

    ''' <summary>
    ''' Serialization carries every field, arrays included, with an instance, so any new field must
    ''' itself be of a serializable type.
    ''' </summary>
    <Serializable()> _
    Public Class LoopResult

        Private simulationTime As Double

        Private corrosionRate As Double

        Private timeStep As Double

        Private superSaturation As Double

        Private superSaturation_FeCO3_FeS() As Double

        Private superSaturation_FeCO3 As Double

        Private superSaturation_FeS As Double

        Private precipitationRate As Double

        Private precipitationRate_FeCO3 As Double

        Private precipitationRate_FeS As Double

        Private mPorosity() As Double

        'overal values of DOE simulation
        Private mCorrosionAllowance As Double

        Private mOverallCR As Double

        Private scalingTendency As Double

        ''' <summary>
        ''' Jagged array: each inner array may have its own length, and nothing here checks that
        ''' they match.
        ''' </summary>
        Private specsConcentration()() As Double

        Private specsFlux()() As Double

        Private corrosionPotential As Double
        Private pH() As Double

        ''' <summary>
        ''' Stores the passed array references as they are, so later changes the caller makes to
        ''' porosity, pH, specConc or specFlux show through the properties. Time step, the FeCO3 and
        ''' FeS values, the precipitation rates, allowance, overall rate, scaling tendency and
        ''' potential stay at 0.
        ''' </summary>
        Public Sub New(ByVal simuTime As Double, ByVal corrosionRate As Double, ByVal superSaturation As Double, ByVal porosity As Double(), ByVal pH() As Double, ByVal specConc As Double()(), ByVal specFlux As Double()())
            simulationTime = simuTime
            Me.corrosionRate = corrosionRate
            Me.superSaturation = superSaturation
            mPorosity = porosity
            Me.pH = pH
            specsConcentration = specConc
            specsFlux = specFlux

        End Sub

        ''' <summary>
        ''' Leaves every Double at 0 and every array Nothing, so Porosity, PHValue and the species
        ''' properties return Nothing until set.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Property Simulation_Time() As Double
            Get
                Return simulationTime
            End Get
            Set(ByVal value As Double)
                simulationTime = value
            End Set
        End Property

        Public Property Corrosion_Rate() As Double
            Get
                Return corrosionRate
            End Get
            Set(ByVal value As Double)
                corrosionRate = value
            End Set
        End Property

        Public Property Super_Saturation() As Double
            Get
                Return superSaturation
            End Get
            Set(ByVal value As Double)
                superSaturation = value
            End Set
        End Property

        ''' <summary>
        ''' The FeCO3 and FeS values are separate fields from Super_Saturation; setting one leaves
        ''' the others unchanged.
        ''' </summary>
        Public Property Super_Saturation_FeCO3() As Double
            Get
                Return superSaturation_FeCO3
            End Get
            Set(ByVal value As Double)
                superSaturation_FeCO3 = value
            End Set
        End Property

        Public Property Super_Saturation_FeS() As Double
            Get
                Return superSaturation_FeS
            End Get
            Set(ByVal value As Double)
                superSaturation_FeS = value
            End Set
        End Property

        Public Property Precipitation_Rate() As Double
            Get
                Return precipitationRate
            End Get
            Set(ByVal value As Double)
                precipitationRate = value
            End Set
        End Property

        Public Property Precipitation_Rate_FeCO3() As Double
            Get
                Return precipitationRate_FeCO3
            End Get
            Set(ByVal value As Double)
                precipitationRate_FeCO3 = value
            End Set
        End Property

        Public Property Precipitation_Rate_FeS() As Double
            Get
                Return precipitationRate_FeS
            End Get
            Set(ByVal value As Double)
                precipitationRate_FeS = value
            End Set
        End Property

        Public Property Time_Step() As Double
            Get
                Return timeStep
            End Get
            Set(ByVal value As Double)
                timeStep = value
            End Set
        End Property

        ''' <summary>
        ''' The getter and setter hand over the array reference itself, so writing into the returned
        ''' array changes this result.
        ''' </summary>
        Public Property Porosity() As Double()
            Get
                Return mPorosity
            End Get
            Set(ByVal value As Double())
                mPorosity = value
            End Set
        End Property

        Public Property PHValue() As Double()
            Get
                Return pH
            End Get
            Set(ByVal value As Double())
                pH = value
            End Set
        End Property

        ''' <summary>
        ''' The same reference sharing as Porosity applies at both levels of the jagged array.
        ''' </summary>
        Public Property Species_Concentration() As Double()()
            Get
                Return specsConcentration
            End Get
            Set(ByVal value As Double()())
                specsConcentration = value
            End Set
        End Property

        Public Property Species_Flux() As Double()()
            Get
                Return specsFlux
            End Get
            Set(ByVal value As Double()())
                specsFlux = value
            End Set
        End Property

        ''' <summary>
        ''' Corrosion_Allowance and Overall_CorrosionRate are filled only through their setters,
        ''' never by either constructor.
        ''' </summary>
        Public Property Corrosion_Allowance() As Double
            Get
                Return mCorrosionAllowance
            End Get
            Set(ByVal value As Double)
                mCorrosionAllowance = value
            End Set
        End Property

        Public Property Overall_CorrosionRate() As Double
            Get
                Return mOverallCR
            End Get
            Set(ByVal value As Double)
                mOverallCR = value
            End Set
        End Property

        Public Property Scaling_Tendency() As Double
            Get
                Return scalingTendency
            End Get
            Set(ByVal value As Double)
                scalingTendency = value
            End Set
        End Property

        Public Property Corrosion_Potential() As Double
            Get
                Return corrosionPotential
            End Get
            Set(ByVal value As Double)
                corrosionPotential = value
            End Set
        End Property
    End Class
End Namespace
