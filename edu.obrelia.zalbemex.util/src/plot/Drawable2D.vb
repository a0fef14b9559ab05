#Region " Imports "

Imports System.Drawing

#End Region

Namespace plot
''' <summary>
''' Text comes back as a LinkedList and shapes as a List, so only the shape list supports indexing.
''' setPosition moves the object's center.
''' </summary>
Public Interface Drawable2D

#Region "Interface"

#Region "public void makeDrawSets()"
    ''' <summary>
    ''' Method that generates the list of shapeElements to draw
    ''' </summary>
    Sub makeDrawSets()
#End Region

#Region "public LinkedList<Shape> getDrawList();"
    ''' <summary>
    ''' Method that returns the list of shape elements to draw.
    ''' </summary>
    ''' <returns></returns>
    Function getDrawList() As List(Of ShapeElement)
#End Region

#Region "public LinkedList<string> getStringList();"
    ''' <summary>
    ''' Method that returns a list of text to display up to five text for 
    ''' each object that is drawable in 2D
    ''' </summary>
    Function getStringList() As LinkedList(Of String)
#End Region

#Region "public Point2D getPosition()"
    ''' <summary>
    ''' Position of object
    ''' </summary>
    Function getPosition() As PointF

#End Region

#Region "public void setPosition(Point2D Point2D)"
    ''' <summary>
    ''' Sets the center of the object to new position
    ''' </summary>
    ''' <param name="Point2D">New position of the object</param>
    Sub setPosition(ByVal Point2D As PointF)
#End Region

#Region "public Collection giveSelectables"
    ''' <summary>
    ''' Collection here is the Visual Basic collection, which is indexed from 1 rather than 0.
    ''' </summary>
    Function giveSelectables() As Collection
#End Region

#Region " public void clear()"

    ''' <summary>
    ''' Calls the clear() method of attributes (Since C# does
    ''' not have references this gets rid of switch statements)
    ''' </summary>
    Sub clear()

#End Region

#Region " public void setGraphFont(ByVal ff As FontFamily)"
    ''' <summary>
    ''' Change the font to draw all the labels
    ''' </summary>
    ''' <param name="ff">font to set for drawing</param>
    Sub setGraphFont(ByVal ff As FontFamily)
#End Region

#Region "public FontFamily getGraphFont()"
    ''' <summary>
    ''' Accessor for the graphing font
    ''' </summary>
    Function getGraphFont() As FontFamily
#End Region

#Region "title and axis names"
    Property title() As String
    Property XAxisName() As String
    Property YAxisName() As String
    Function getXAxisName() As String
    Function getYAxisName() As String
#End Region

#Region "public Color getAxisColor()"
    ''' <summary>
    ''' Accessor for the axis color
    ''' </summary>
    Function getAxisColor() As Color

#End Region

#End Region

End Interface
End Namespace
