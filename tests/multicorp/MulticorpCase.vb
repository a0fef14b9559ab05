Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.units

''' <summary>
''' A corrosion case built from the default input, as 009's CorrosionCase (not in the build yet)
''' builds it: its own parameters first, then those of its models. The water density the flow
''' model would supply is a parameter of the case here.
''' </summary>
Friend Class MulticorpCase
    Inherits AbstractCase

    Public Sub New(Optional ByVal waterDensity As Double = 997.0)
        UnitType.setFactorList()
        UnitType.populateBases()
        readDefaultValue()
        Dim rho As New Parameter(Me, NameList.WATER_DENSITY, Unit.KG_PER_CUBIC_METER, Unit.density_units)
        rho.setValue(waterDensity, False)
    End Sub

    Public Overrides Function getParameter(ByVal name As String) As AbstractParameter
        Dim p As AbstractParameter = MyBase.getParameter(name)
        If p IsNot Nothing Then Return p
        For Each m As AbstractModel In getModels()
            p = m.getParameter(name)
            If p IsNot Nothing Then Return p
        Next
        Return Nothing
    End Function

    Public Overrides Function getCurrentSection() As ParamRow
        Return mCurrentSection
    End Function
    Public Overrides Function getCurrentPoint() As Integer
        Return mCurrentPoint
    End Function
    Public Overrides Sub setCurrentSection(ByRef section As ParamRow)
        mCurrentSection = section
    End Sub
    Public Overrides Sub setCurrentPoint(ByRef point As Integer)
        mCurrentPoint = point
    End Sub
    Public Overrides Sub selectFlowType(ByVal flowType As Integer, ByVal useEmptyModel As Boolean)
        getParameter(NameList.FLOW_TYPE).setValue(flowType, False)
    End Sub
End Class
