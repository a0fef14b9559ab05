' Supplies the residual whose root BUBoundary takes as the critical inclination, searching [0,
' π/2]. Fluid properties come from the GasLiquidFlow given to the constructor; the parameterless
' constructor leaves nothing to read.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math
Public Class CriticalAngleforBU
    Implements Solvable

    Protected mGasLiquidModel As GasLiquidFlow

    Public Sub New()
    End Sub
    Public Sub New(ByVal glf As GasLiquidFlow)
        Me.New()
        mGasLiquidModel = glf
    End Sub

    Public Function getFunctionValue(x As Double, p() As Double, inputName As String) As Double Implements Solvable.getFunctionValue
        ' x is theta (inclination angle)

        Dim K As Double = 1.3 ' Model constant
        Dim C_S2 As Double = 0.8 ' Model constant
        Dim C_fL As Double = 0.007 'Model constant

        Dim VRing, theta, sigma, rho_l, rho_g As Double
        rho_l = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        rho_g = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        sigma = mGasLiquidModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        VRing = 1.53 * (((rho_l - rho_g) * GRAVACCELERATION * sigma / rho_l ^ 2) ^ 0.25)

        ' On [0, π/2], cos x falls while sin²x rises, so cos x − A·sin²x goes from 1 down to −A
        ' and has exactly one root when A > 0.
        Return Cos(x) - 0.75 * Cos(PI / 4) * (VRing ^ 2 / GRAVACCELERATION) * (C_S2 * K ^ 2 / C_fL) * Sin(x) ^ 2
    End Function

End Class
