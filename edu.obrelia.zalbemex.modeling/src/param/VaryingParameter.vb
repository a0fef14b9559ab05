' Base for parameters that vary around an ordinary Parameter: it keeps the base parameter, a
' current numeric value and a validity flag, and subclasses must supply ValidateRange. The
' constructor that takes a base parameter names the instance after it with a fixed suffix.
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace param
<Serializable()> Public MustInherit Class VaryingParameter
    Inherits AbstractParameter

    Protected mParam As Parameter
    Protected mCurrentUnitIndex As Integer
    Private mValid As Boolean
    Protected mCurrentValue As Double
    ''' <summary>
    ''' Shared suffix, so a base named "Temp" yields a varying parameter named "Temp(V)".
    ''' </summary>
    Protected Shared postfix As String = "(V)"

    Public Property Vaild() As Boolean
        Get
            Return mValid
        End Get
        Set(ByVal value As Boolean)
            mValid = value
        End Set
    End Property

    Public Sub New(ByRef user As AbstractModel, ByVal name As String)
        MyBase.New(user, name)
    End Sub

    Public Sub New(ByRef user As AbstractModel, ByVal para As Parameter)
        MyBase.New(user, para.ParamName & VaryingParameter.postfix)
        Me.mParam = para
    End Sub

    Public Overrides Function getTagName() As String
        Return "VaryingParameter"
    End Function

    Public ReadOnly Property BaseParam() As Parameter
        Get
            Return mParam
        End Get
    End Property

    ''' <summary>
    ''' Marks the owning model modified before notifying, so mUser must be set; the value is stored
    ''' without a range check.
    ''' </summary>
    Public Sub setCurrent(ByVal current As Double)
        mCurrentValue = current
        mUser.setModified(True)
        notifyListeners("")
    End Sub

    Public Function getCurrentValue() As Double
        Return mCurrentValue
    End Function

    Public Function getParameter() As Parameter
        Return mParam
    End Function

    Public Sub setParameter(ByVal base As Parameter)
        mParam = base
    End Sub

    Public MustOverride Sub ValidateRange()

    Public Overridable Function getValues() As Double()
        Return Nothing
    End Function

End Class
End Namespace
