Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography

Namespace basemodel

    ''' <summary>
    ''' The hydraulics of one flow pattern in one pipe section: layer thickness, holdup, in-situ
    ''' velocities, shear stresses, pressure drop and the heat lost through the wall. Each pattern
    ''' computes what it has; a quantity a pattern does not have (slugs in stratified flow, a film in
    ''' bubbly flow) is 0.
    ''' </summary>
    <Serializable()> Public MustInherit Class FlowCharacteristics
        Implements Solvable

        Protected mFlowModel As FlowModel
        Protected mPipeSection As PipeSection

        Public Sub New(ByVal flow As FlowModel, ByRef section As PipeSection)
            mFlowModel = flow
            mPipeSection = section
        End Sub

        Public Property flowModel As FlowModel
            Get
                Return mFlowModel
            End Get
            Set(ByVal value As FlowModel)
                mFlowModel = value
            End Set
        End Property

        Public Sub setPipeSection(ByRef section As PipeSection)
            mPipeSection = section
        End Sub

        ''' <summary>Solves the pattern's hydraulics for the flow model's inputs.</summary>
        Public MustOverride Sub calculate()

        ''' <summary>Heat lost through the pipe wall over the section.</summary>
        Public MustOverride Function heatLoss() As Double

        ''' <summary>Wetted half-angle of the wall (rad); the liquid wets the whole wall by default.</summary>
        Public Overridable Function calcWettingFactor() As Double
            Return Math.PI
        End Function

        ''' <summary>Residual of the pattern's equation, for the root finder; none by default.</summary>
        Public Overridable Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue
            Return Double.NaN
        End Function

        Public Overridable Function getLiquidLayerThickness() As Double
            Return 0
        End Function
        Public Overridable Function getTotalPressureDrop() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidHoldUp() As Double
            Return 0
        End Function
        Public Overridable Function getWallLiquidShearStress() As Double
            Return 0
        End Function
        Public Overridable Function getInSituLiquidLayerVelocity() As Double
            Return 0
        End Function
        Public Overridable Function getInSituLiquidVelocity() As Double
            Return 0
        End Function
        Public Overridable Function getInSituGasVelocity() As Double
            Return 0
        End Function
        Public Overridable Function getHydraulicLiqDiameter() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidLayerThicknessK() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidLayerAreaK() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidLayerPerimeter() As Double
            Return 0
        End Function
        Public Overridable Function getInterfacialPerimeter() As Double
            Return 0
        End Function
        Public Overridable Function getInterfacialShearStress() As Double
            Return 0
        End Function
        Public Overridable Function getEntrainmentFraction() As Double
            Return 0
        End Function
        Public Overridable Function getSlugFrequency() As Double
            Return 0
        End Function
        Public Overridable Function getRelativeSlugLength() As Double
            Return 0
        End Function
        Public Overridable Function getSlugCylinderVelocity() As Double
            Return 0
        End Function
        Public Overridable Function getInSituLiquidFilmVelocity() As Double
            Return 0
        End Function
        Public Overridable Function getInSituLiquidVelocitySlugFront() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidFilmThickness() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidFilmArea() As Double
            Return 0
        End Function
        Public Overridable Function getLiquidHoldUpSlug() As Double
            Return 0
        End Function
        Public Overridable Function getWallLiquidShearStressFilm() As Double
            Return 0
        End Function
        Public Overridable Function getWallLiquidShearStressSlugFront() As Double
            Return 0
        End Function
        Public Overridable Function getWaterAndOilLayerThickness() As Double
            Return 0
        End Function

    End Class
End Namespace
