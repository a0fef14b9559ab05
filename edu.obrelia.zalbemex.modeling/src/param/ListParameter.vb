' Models a parameter whose value is a set of named choices, each with enabled and selected flags.
' The value string is the comma-separated names of the items that are both enabled and selected.
' Loading from the model XML ("defaultValue", only when overwriting) or from the input node
' ("currentValue") replaces the whole list through LoadRange. Saving writes the same value string
' back as "currentValue". Add, Remove, Selected and Enabled find items by exact name, while
' Contains ignores case.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller

Namespace param
<Serializable()> Public Class ListParameter
    Inherits AbstractParameter

    Public Property Items As List(Of ListParameterItem)

    Public Sub New(ByVal user As AbstractModel, ByVal name As String)
        MyBase.New(user, name)
        Items = New List(Of ListParameterItem)
    End Sub

    Public Overrides Sub readParamAttributes(ByVal isOverwriting As Boolean)
        MyBase.readParamAttributes(isOverwriting)
        If isOverwriting Then
            If mXMLNode.Attribute("defaultValue") IsNot Nothing Then
                If mXMLNode.Attribute("defaultValue").Value.Length > 0 Then
                    ' Entries are split on commas and trimmed, so "a, b ,c" loads items a, b and
                    ' c. Without overwriting, or with an empty attribute, the existing items are
                    ' kept.
                    Dim ss As String() = mXMLNode.Attribute("defaultValue").Value.Split(",")
                    For i As Integer = 0 To ss.Length - 1
                        ss(i) = Trim(ss(i))
                    Next
                    LoadRange(ss)
                End If
            End If
        End If
    End Sub

    Sub LoadRange(ByVal arr As String())
        ' Any previous items and their flags are discarded, and every loaded item starts enabled
        ' and selected.
        Items.Clear()
        For Each ss As String In arr
            Items.Add(New ListParameterItem(ss, True, True))
        Next
    End Sub

    Public Overrides Sub readParamInputAttributes()
        MyBase.readParamInputAttributes()
        If Me.mParamInputNode.Attribute("currentValue") IsNot Nothing Then
            Dim currentValue As String = Me.mParamInputNode.Attribute("currentValue").Value
            If Trim(currentValue) <> "" Then
                ' Unlike the model-XML path, entries are not trimmed here, so "a, b" yields an
                ' item named " b".
                Dim values As String() = currentValue.Split(",")
                LoadRange(values)
            End If
        End If
    End Sub

    Function Contains(ByVal name As String) As Boolean
        For Each ln As ListParameterItem In Items
            ' This comparison ignores case, whereas Add, Remove, Selected and Enabled match names
            ' exactly.
            If ln.Name.ToLower = name.ToLower Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Overrides Sub createParameterAttributes()
        MyBase.createParameterAttributes()
        paramAttributes.Add(New XAttribute("currentValue", Me.getStringValue))
    End Sub

    Sub Add(ByVal itemName As String, Optional ByVal itemEnabled As Boolean = True, Optional ByVal itemSelected As Boolean = True)
        If Items Is Nothing Then
            Items = New List(Of ListParameterItem)
        End If
        ' An existing item of the same name has its flags updated instead of getting a duplicate
        ' entry.
        Dim obj As ListParameterItem = Items.Find(Function(x) x.Name = itemName)
        If obj Is Nothing Then
            Items.Add(New ListParameterItem(itemName, itemEnabled, itemSelected))
        Else
            obj.Enabled = itemEnabled
            obj.Selected = itemSelected
        End If
    End Sub

    Sub Remove(ByVal itemName As String)
        If Items IsNot Nothing Then
            Dim obj As ListParameterItem = Items.Find(Function(x) x.Name = itemName)
            If obj IsNot Nothing Then
                Items.Remove(obj)
            End If
        End If
    End Sub


    Sub Selected(ByVal itemName As String, ByVal b As Boolean)
        Dim obj As ListParameterItem = Items.Find(Function(x) x.Name = itemName)
        If obj IsNot Nothing Then
            obj.Selected = b
        End If
    End Sub

    Sub Enabled(ByVal itemName As String, ByVal b As Boolean)
        Dim obj As ListParameterItem = Items.Find(Function(x) x.Name = itemName)
        If obj IsNot Nothing Then
            obj.Enabled = b
        End If
    End Sub

    Function ToArray() As String()
        Dim strList As New List(Of String)
        For Each ln As ListParameterItem In Items
            strList.Add(ln.Name)
        Next
        Return strList.ToArray
    End Function

    Function Count() As Integer
        Dim n As Integer = 0
        For Each ln As ListParameterItem In Items
            ' Only items that are both enabled and selected are counted, while ToArray returns
            ' every name regardless of flags.
            If ln.Enabled And ln.Selected Then n += 1
        Next
        Return n
    End Function

    Overrides Function getStringValue() As String
        Return getCsvString(Items)
    End Function

    Private Function getCsvString(ByVal list As List(Of ListParameterItem)) As String
        If list Is Nothing Then Return ""
        If list.Count = 0 Then Return ""
        Dim s As String = ""
        For Each i As ListParameterItem In list
            ' For example, items a (enabled, selected), b (disabled) and c (selected) build "a,c,"
            ' before the trailing comma is cut.
            If i.Enabled And i.Selected Then
                s += i.Name & ","
            End If
        Next
        ' With no qualifying item the string stays empty, and returning early avoids removing a
        ' character from an empty string.
        If s.Length = 0 Then Return ""
        Return s.Remove(s.Length - 1)
    End Function

    Public Overrides Function toCaseFileString() As String
        Return getStringValue()
    End Function

    Public Overrides Function getValue() As Object
        Return getStringValue()
    End Function

    Public Overrides Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
        sheet.Cells(row, column).value = mParamName
        sheet.Cells(row, column + 1).value = getStringValue()
    End Sub

    Public Overrides Function Clone(ByVal user As basemodel.AbstractModel) As AbstractParameter
        Dim ap As New ListParameter(user, mParamName)
        ap.mDisplayName = mDisplayName
        ap.mVisible = mVisible
        ap.mIsOutput = mIsOutput
        ap.mHasResult = mHasResult
        ap.mEnabled = mEnabled
        ap.mIsParametric = mIsParametric
        ap.sFlag = sFlag
        ap.mHasUseInput = mHasUseInput
        ap.mCloneSample = Me
        ap.mShowInTable = mShowInTable
        ' The clone gets its own copies of the items, so item changes on one do not appear on the other.
        ap.Items = If(Items Is Nothing, Nothing, Items.ConvertAll(Function(x) New ListParameterItem(x.Name, x.Enabled, x.Selected)))
        ' The input node is shared by reference rather than copied.
        ap.mParamInputNode = mParamInputNode
        Return ap
    End Function
End Class

''' <summary>
''' Name is the key for lookups, and Enabled and Selected must both be True for the item to appear
''' in the owning parameter's value string.
''' </summary>
Public Class ListParameterItem
    Public Property Name As String
    Public Property Enabled As Boolean
    Public Property Selected As Boolean

    Public Sub New(ByVal itemName As String, Optional ByVal itemEnabled As Boolean = True, Optional ByVal itemSelected As Boolean = True)
        Me.Name = itemName
        Me.Enabled = itemEnabled
        Me.Selected = itemSelected
    End Sub
End Class

End Namespace
