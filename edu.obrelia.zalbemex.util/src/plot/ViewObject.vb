Namespace plot
'this is the superclass for all objects that plot functions may add to a plot
'it involves lists of commands for drawing all objects and text for a plot
Public Class ViewObject
    Implements Drawable2D, Viewable

#Region "variables"
    'the most current mouse event
    Protected mouseEvent As System.Windows.Forms.MouseEventArgs
    'list of graphic elements that need to be drawn
    Protected mDrawList As List(Of ShapeElement)
    'a list of objects (some may be things other than ViewObjects) which are selectable by the user
    Protected selectables As Collection = New Collection
    'value which gets set when a user clicks on a selectable in a plot to note the state which must be changed
    Protected indexOfChangedSelectable As Integer
    'name of ViewObject
    Protected mName As String
    'font used to draw in the object
    Protected mGraphFont As System.Drawing.FontFamily = System.Drawing.FontFamily.GenericSansSerif
    'title and axis labels
    Private mTitle As String
    Private mXaxisName As String
    Private mYaxisName As String
#End Region

#Region "accessors"
    '-------High level accessors and setters this may be expanded--

    Public Property title() As String Implements Drawable2D.title
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    Public Property XAxisName() As String Implements Drawable2D.XAxisName
        Get
            Return mXaxisName
        End Get
        Set(ByVal value As String)
            mXaxisName = value
        End Set
    End Property

    Public Property YAxisName() As String Implements Drawable2D.YAxisName
        Get
            Return mYaxisName
        End Get
        Set(ByVal value As String)
            mYaxisName = value
        End Set
    End Property

    Public Function getXAxisName() As String Implements Drawable2D.getXAxisName
        Return mXaxisName
    End Function

    Public Function getYAxisName() As String Implements Drawable2D.getYAxisName
        Return mYaxisName
    End Function

    '---------Low level accessors- these really shouldn't be used----------

    Public Function getName() As String
        Return mName
    End Function

#End Region

#Region "Drawing and sizing"

    ''' <summary>
    ''' By default this draws the fixed sample path from defineInitShape, rebuilt on every call.
    ''' Subclasses override it to draw their own shapes.
    ''' </summary>
    Public Overridable Function getDrawList() As System.Collections.Generic.List(Of ShapeElement) Implements Drawable2D.getDrawList
        'return an example list for test purposes only
        Return Me.defineInitShape()
    End Function

    ''' <summary>
    ''' mDrawList stays Nothing until this runs.
    ''' </summary>
    Public Overridable Sub makeDrawSets() Implements Drawable2D.makeDrawSets
        'currently this returns an example list (which will eventually be updated
        'based on properties of this ViewObject)
        Me.mDrawList = Me.getDrawList()
    End Sub

    Public Sub display() Implements Viewable.display
    End Sub

    Public Overridable Sub init() Implements Viewable.init

    End Sub

    ''' <summary>
    ''' Returns a new empty panel on each call; this object keeps no reference to it.
    ''' </summary>
    Public Function makePanel() As Windows.Forms.Panel Implements Viewable.makePanel
        Return New Windows.Forms.Panel
    End Function

    Public Sub setPanel(ByRef inPanel As System.Windows.Forms.Panel) Implements Viewable.setPanel

    End Sub

    ''' <summary>
    ''' A fixed sample figure. CloseFigure joins the last point back to the first.
    ''' </summary>
    Private Function defineInitShape() As List(Of ShapeElement)
        Dim path1 As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath
        Dim pts1 As System.Drawing.Point() = {New Point(40, 60), New Point(50, 70), New Point(30, 90)}
        path1.StartFigure()
        path1.AddArc(175, 50, 50, 50, 0.0F, -180.0F)
        path1.AddLine(100, 0, 250, 20)
        path1.AddArc(175, 50, 50, 50, 0.0F, -180.0F)
        path1.AddLine(100, 0, 250, 20)
        path1.AddLine(50, 20, 5, 90)
        path1.AddCurve(pts1, 3.0F) 'not correct - uses 3 not 5 points and is a fragment of curve
        path1.AddLine(50, 150, 150, 180)
        path1.CloseFigure()

        'create the list of shape elements 
        Dim temp As List(Of ShapeElement) = New List(Of ShapeElement)
        'add the shape element defined by pat1 to the list
        'define initial shape here
        Dim sh As New ShapeElement(path1)
        temp.Add(sh)
        Return temp
    End Function

    Public Overridable Function getStringList() As System.Collections.Generic.LinkedList(Of String) Implements Drawable2D.getStringList
        Return New LinkedList(Of String)
    End Function

    Public Function getPosition() As PointF Implements Drawable2D.getPosition
        Dim P2D As PointF
        Return P2D
    End Function

    Public Sub setPosition(ByVal Point2D As System.Drawing.PointF) Implements Drawable2D.setPosition

    End Sub

#End Region

#Region "for user interaction with plots"
    ''' <summary>
    ''' Returns the live collection, not a copy, so changes made by callers alter this object's
    ''' selectables.
    ''' </summary>
    Public Overridable Function giveSelectables() As Microsoft.VisualBasic.Collection Implements Drawable2D.giveSelectables
        'default is that there are no selectables
        Return selectables
    End Function

    'this function removes an object from the list of selectables
    'the parameter is the object to be removed
    Public Sub removeSelectable(ByVal obj As Object)
        ' Collection positions start at 1, so index is raised before each comparison to match
        ' Remove(Integer).
        Dim index As Integer = 0
        Me.indexOfChangedSelectable = -1
        For Each item As Object In selectables
            index += 1
            If item.Equals(obj) Then
                Me.indexOfChangedSelectable = index
                ' Only the first equal item is removed. The loop exits before Remove, so the
                ' collection is not changed while it is being enumerated.
                Exit For
            End If
        Next
        If indexOfChangedSelectable <> -1 Then
            selectables.Remove(Me.indexOfChangedSelectable)
        End If
        ' Reset so the field does not keep the removed position.
        Me.indexOfChangedSelectable = -1
    End Sub

    'this function adds an object to the list of selectables
    'the parameter is the object to be added
    Public Sub addSelectable(ByVal obj As Object)
        ' Duplicates are allowed; removeSelectable drops only one per call.
        selectables.Add(obj)
    End Sub

    Public Overridable Sub clear() Implements Drawable2D.clear

    End Sub

    Public Sub setGraphFont(ByVal ff As System.Drawing.FontFamily) Implements Drawable2D.setGraphFont
        mGraphFont = ff
    End Sub

    Public Function getGraphFont() As System.Drawing.FontFamily Implements Drawable2D.getGraphFont
        Return Me.mGraphFont
    End Function

    ''' <summary>
    ''' Overridable; the default axis colour is black.
    ''' </summary>
    Public Overridable Function getAxisColor() As Color Implements Drawable2D.getAxisColor
        Return Color.Black
    End Function

#End Region

End Class
End Namespace
