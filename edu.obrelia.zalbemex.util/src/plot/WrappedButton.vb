' A flat-styled, auto-sizing Button whose tooltip is attached separately through setTooltip.
Imports System.Windows.Forms

Namespace plot
Public Class WrappedButton
    Inherits Button

    Private mToolTip As ToolTip

    Public Sub New()
        'do nothing
    End Sub

    Public Sub New(ByVal txt As String, Optional ByVal toolTipText As String = "ToolTip")
        Text = txt
        FlatStyle = System.Windows.Forms.FlatStyle.Flat
        AutoSize = True
        AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
    End Sub

    Public Sub New(ByVal txt As String, ByVal w As Integer, ByVal h As Integer, Optional ByVal toolTipText As String = "ToolTip is not set.")

        Me.New(txt, "ToolTip")
        Width = w
        Height = h
    End Sub

    ''' <summary>
    ''' Creates a new ToolTip component on each call and binds the given text to this button.
    ''' </summary>
    Public Sub setTooltip(ByVal tt As String)

        mToolTip = New ToolTip()
        mToolTip.SetToolTip(Me, tt)
    End Sub

End Class
End Namespace
