#Region " Imports "

Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace plot
''' <summary>
''' setPanel takes its panel ByRef, so an implementation that assigns to inPanel also replaces the
''' caller's variable.
''' </summary>
Public Interface Viewable

#Region "Interface"

#Region "public void init()"
    ''' <summary>
    ''' Initializes the viewer
    ''' </summary>
    Sub init()
#End Region

#Region "public void display()"
    ''' <summary>
    ''' Throws a window containing the object
    ''' </summary>
    Sub display()
#End Region

#Region "public void setPanel(ref Panel inPanel)"
    ''' <summary>
    ''' Sets a panel for a window to display
    ''' </summary>
    ''' <param name="inPanel"></param>
    Sub setPanel(ByRef inPanel As Panel)
#End Region

#Region "public Panel makePanel()"
    ''' <summary>
    ''' makes a panel to display
    ''' </summary>
    Function makePanel() As Panel
#End Region

#End Region

End Interface
End Namespace
