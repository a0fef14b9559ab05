' Holds a table of ParamRow models keyed by model name in the inherited group hashtable, plus a
' prototype row and an ordered list of column names. generateParamsOfNode builds the prototype
' from the XML node and its defaults and fixes the column names. addNewRow then clones that
' prototype for each new row and numbers its display order after the existing rows. getAllRows
' returns rows sorted by display order, and getRow, getLastRow, deleteLastRow and writeInExcel all
' rely on that order. readParamNode loads saved rows from the input node, sending pipe-section
' rows to the pipeline model and plain rows through addNewRow.
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Linq
Imports System.Reflection
Imports System.Xml.Linq
Imports edu.obrelia.zalbemex.modeling.controller

Namespace basemodel
<Serializable()> Public Class ParamTable : Inherits ParamGroup
    ''' <summary>
    ''' Parameter names in display order, as produced by readParamNames; ColCount and ColNames read
    ''' this array directly.
    ''' </summary>
    Protected mColNames() As String
    Private mProtoRow As ParamRow

    Public Property ProtoRow() As ParamRow
        Get
            ' Hands out the result of mProtoRow.Clone rather than the stored template, and Nothing
            ' when no template has been set.
            If mProtoRow IsNot Nothing Then
                Return mProtoRow.Clone
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal aRow As ParamRow)
            ' Stores the given row itself without cloning it; cloneProperties relies on this to
            ' give a cloned table the same template object.
            mProtoRow = aRow
        End Set
    End Property


    Public Sub New(ByVal parent As AbstractModel, ByVal name As String)
        MyBase.New(parent, name)
    End Sub

    Protected Overrides Function getTagName() As String
        Return NameList.PARAMETER_TABLE
    End Function

    Public ReadOnly Property ColCount() As Integer
        Get
            Return mColNames.Count
        End Get
    End Property
    Public ReadOnly Property RowCount() As Integer
        Get
            ' Counts only rows added to mParamGroupsHashTable; the prototype is not counted.
            Return mParamGroupsHashTable.Values.Count
        End Get
    End Property
    Public ReadOnly Property ColNames() As String()
        Get
            Return mColNames
        End Get
    End Property

    ''' <summary>
    ''' Create and add a new row of points to the existing (last) line
    ''' </summary>
    ''' <param name="rowDisplayName">The user specified name of the new point</param>
    ''' <remarks>rowDisplayName must be greater than zero</remarks>
    Public Function addNewRow(ByVal rowDisplayName As String) As ParamRow
        ' Read through the property, so this is a Clone of the template; Nothing means no template
        ' was supplied yet by generateParamsOfNode or the setter.
        Dim row As ParamRow = ProtoRow

        If row IsNot Nothing Then
            Dim count As Integer = mParamGroupsHashTable.Count
            'No exceptions will result from createNewRow().  The null condition case
            'will be handled in this method and will trigger an exception handler
            row.DisplayOrder = count + 1
            row.DisplayName = rowDisplayName
            ' The display name becomes the hashtable key, so two rows with the same display name
            ' collide in appendRow.
            row.ModelName = row.DisplayName
            appendRow(row)
        Else
            Throw New Exception("No prototype for the row is found")
        End If

        ' The row is returned even when appendRow skipped it as a duplicate.
        Return row
    End Function
    Public Sub appendRow(ByVal newLyr As ParamRow)
        ' Keys are model names; a second row with an existing name is only traced, and the first
        ' row stays in place.
        If Not mParamGroupsHashTable.Contains(newLyr.ModelName) Then
            mParamGroupsHashTable.Add(newLyr.ModelName, newLyr)
        Else
            Trace.WriteLine(String.Format("{0} already exists in {1} and is not added again", newLyr.ModelName, ModelName), TraceEventType.Information.ToString)
        End If
    End Sub
    Public Function getRow(ByVal indx As Integer) As ParamRow
        ' With 3 rows, indexes 0 to 2 return a row and 3 or more return Nothing; the index counts
        ' in display order because getAllRows sorts.
        If indx + 1 <= mParamGroupsHashTable.Values.Count Then
            Return getAllRows()(indx)
        Else
            Return Nothing
        End If

    End Function
    Public Function getColumnAt(ByVal propName As String, ByVal index As Integer) As Double
        ' Indexes getParamGroups rather than the sorted getAllRows, and reads the named parameter
        ' as a Double.
        Return getParamGroups()(index).getParameter(propName).getDoubleValue()
    End Function

    ''' <summary>
    ''' Create a new ParamRow defined by rowName
    ''' Caller MUST specify a qualified rowName
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <param name="rowName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' If rowName exists, a DuplicateNameException will be thrown
    ''' No other exception will be thrown from this method.
    ''' </remarks>
    Public Function createNewRow(ByVal parent As ParamTable, ByVal rowName As String, ByVal className As String) As ParamRow
        ' create objects ; use the class name for now
        Dim objAsm As Assembly
        ' The class name picks the assembly to search: pipe sections come from a separately loaded
        ' assembly, plain rows from this one.
        If className = "edu.obrelia.zalbemex.multicorp.linetopography.PipeSection" Then
            objAsm = System.Reflection.Assembly.Load("mc-base, Version=5.1.206.0, Culture=neutral, PublicKeyToken=null")
        ElseIf className = "edu.obrelia.zalbemex.modeling.basemodel.ParamRow" Then
            objAsm = [Assembly].GetExecutingAssembly
        End If
        Dim cInfo As ConstructorInfo()
        ' Every public constructor is tried in turn with (parent, rowName); one with another
        ' signature throws and is caught below.
        cInfo = objAsm.GetType(className).GetConstructors
        Dim i As Integer = 0
        For i = 0 To cInfo.Length - 1
            Try
                Dim subModel As ParamRow = DirectCast(cInfo(i). _
                              Invoke(BindingFlags.CreateInstance, Nothing, _
                              New Object() {parent, rowName}, Nothing), ParamRow)
                ' Ok, got one ; dig in case we need to...
                subModel.ModelName = rowName
                ' RowTemplateName is what ParamRow.getXMLId returns for docType 2, which ties the
                ' row to the template named by rowName.
                subModel.RowTemplateName = rowName
                Return subModel
            Catch e As Exception
                ' A failing constructor is only traced, so the loop can go on to the next one.
                Trace.WriteLine("ERROR: Failed to build constructor '" & i.ToString & _
                                "' for paramrow '" & rowName & "'" & vbCrLf & _
                                "Details: " & e.Message & vbCrLf & _
                                "StackTrace: " & e.StackTrace, TraceEventType.Error.ToString)
            End Try
        Next i

        Trace.WriteLine("ERROR: Failed to create new row", TraceEventType.Error.ToString)
        ' Reached only when no constructor produced a row, so callers get Nothing rather than an
        ' exception.
        Return Nothing
    End Function

    Public Function getCol(ByVal propName As String) As Double()
        'Used for sorting
        If RowCount = 0 Then
            ' An empty table gives Nothing, not an empty array.
            Return Nothing
        Else
            Dim col(RowCount - 1) As Double
            ' Values follow getParamGroups order, one per row, each read as a Double from the
            ' named parameter.
            Dim lyrs As ParamGroup() = getParamGroups()

            For idx As Integer = 0 To col.Count - 1
                col(idx) = lyrs(idx).getParameter(propName).getDoubleValue()
            Next
            Return col
        End If
    End Function

    Public Function getAllRows() As ParamRow()
        ' Sized from the count, so an empty table yields a zero-length array.
        Dim rows(mParamGroupsHashTable.Count - 1) As ParamRow
        mParamGroupsHashTable.Values.CopyTo(rows, 0)
        ' Hashtable order is unspecified, so sorting with ParameterGroupDisplayOrderComparer gives
        ' callers a repeatable row order.
        Array.Sort(rows, New ParameterGroupDisplayOrderComparer)
        Return rows
    End Function
    Public Function getLastRow() As ParamRow
        Dim rows() As ParamRow = getAllRows()
        ' Needs at least one row and returns the final element of the display-ordered array.
        Return rows(rows.Count - 1)
    End Function
    Public Sub deleteRow(ByVal idx As Integer)

    End Sub
    Public Sub deleteLastRow()
        ' Removes the row by its model name, which is its hashtable key.
        Me.mParamGroupsHashTable.Remove(getLastRow.ModelName)
    End Sub
    Public Function getNumberOfRow() As Integer
        Return mParamGroupsHashTable.Values.Count
    End Function

    Enum Placement
        Before
        After
        Last
        Supplied
    End Enum

    ''' <summary>
    ''' Read input file and collecting all needed data into a hash table
    ''' </summary>
    ''' <param name="xInputDoc"></param>
    ''' <remarks>
    ''' ParamRow node should be read
    ''' </remarks>
    Public Overrides Sub readParamNode(ByVal xInputDoc As XDocument, ByVal nodeName As String)
        Try
            ' Without an input node there is nothing to load, so the method returns quietly.
            If mInputXmlNode Is Nothing Then Exit Sub

            Dim lyrsOfInputFile As IEnumerable(Of XElement) = mInputXmlNode.Elements("ParamRow")
            If lyrsOfInputFile IsNot Nothing Then
                If mInputParamGroupsHashTable Is Nothing Then
                    mInputParamGroupsHashTable = New Hashtable
                End If
                Dim lyrName, displayName As String
                For Each nd As XElement In lyrsOfInputFile
                    'Read name of the ParamRow
                    mInputParamGroupsHashTable.Add(nd.Attribute("name").Value, nd)
                    lyrName = nd.Attribute("name").Value
                    ' The name, displayName and className attributes must all be present, or
                    ' .Value fails on Nothing.
                    displayName = nd.Attribute("displayName").Value
                    'Create ParamGroup for each ParamRow
                    If mParamGroupsHashTable Is Nothing Then
                        mParamGroupsHashTable = New Hashtable
                    End If
                    Dim className As String = nd.Attribute("className").Value
                    ' Pipe-section rows are not added to this table; they go to the corrosion
                    ' case's pipeline model through addSection.
                    If className = "edu.obrelia.zalbemex.multicorp.linetopography.PipeSection" Then
                        DataController.getCorrosionCase().getModel(NameList.MODEL_TYPE_PIPELINE).addSection(lyrName, displayName)
                    ElseIf className = "edu.obrelia.zalbemex.modeling.basemodel.ParamRow" Then
                        ' Plain rows are cloned from the prototype under lyrName, so a prototype
                        ' must already exist or addNewRow throws; displayName is unused here.
                        Me.addNewRow(lyrName)
                    End If
                Next
            End If
        Catch e As Exception
            ' The error is logged with its stack trace and then passed on to the caller.
            Trace.WriteLine(e.Message + " " + e.StackTrace.ToString, TraceEventType.Error.ToString)
            Throw e
        End Try
    End Sub

    Public Overrides Function getCurrentNode(ByVal xmlDoc As XContainer) As XElement
        ' Searches ParamTable elements at any depth for the one named like this model; the first
        ' match wins, and no match gives Nothing.
        Dim qNodes As IEnumerable(Of XElement) = xmlDoc...<ParamTable>
        Dim node As XElement
        Dim nodes = From e In qNodes _
                    Where e.@name = mModelName
        Dim count As Integer = nodes.Count

        If count <= 0 Then
            node = Nothing
        Else
            node = nodes.FirstOrDefault
        End If

        Return node
    End Function

    Protected Overrides Sub generateParamsOfNode(ByVal xNode As XElement)
        Try
            'Add rows
            If mXMLNode Is Nothing Then Exit Sub
            'Retrieve ParamRow element of the node
            Dim tableRowElements As IEnumerable(Of XElement) = _
                    mXMLNode.Elements(XmlAttrName.xml_tagName_paramRow)
            ' Each ParamRow element rebuilds the template and the column names, so when several
            ' are present the last one decides them.
            For Each lEle As XElement In tableRowElements
                Dim rowName As String = lEle.Attribute("name").Value
                Dim rowClassName As String = lEle.Attribute("className").Value

                If mParamGroupsHashTable Is Nothing Then
                    mParamGroupsHashTable = New Hashtable
                End If
                'Read param names and use it for ParamRow instances
                Dim aRow As ParamRow = createNewRow(Me, rowName, rowClassName)
                ' Defaults from the controller's default document give the template its starting
                ' values before readParamNames reads it.
                aRow.readDefaultValue(DataController.getDefaultXDoc, True)
                mColNames = readParamNames(aRow)
                ' Only the template is kept; no row enters mParamGroupsHashTable here, because
                ' rows come later from addNewRow.
                mProtoRow = aRow
            Next
        Catch e As Exception
            Trace.WriteLine(e.Message)
            Trace.WriteLine(e.StackTrace)
            Throw e
        End Try
    End Sub

    Public Overrides Sub readModelAttributes(ByVal isOverwriting As Boolean)
        MyBase.readModelAttributes(isOverwriting)

        ' Sets column names from a stored row only when rows exist and none are set yet, taking
        ' whichever row the Hashtable yields first.
        If mParamGroupsHashTable.Count > 0 And mColNames Is Nothing Then
            mColNames = readParamNames(CType(mParamGroupsHashTable.Values(0), ParamRow))
        End If
    End Sub

    Public Function readParamNames(ByVal row As ParamRow) As String()
        ' Only the row's table parameters become columns, sorted with
        ' ParameterDisplayOrderComparer; a row without them gives an empty array.
        Dim params() As AbstractParameter = CType(row.getTableParameters.ToArray(GetType(AbstractParameter)), AbstractParameter())
        Array.Sort(params, New ParameterDisplayOrderComparer)
        Dim nameCollection(params.Count - 1) As String

        For idx As Integer = 0 To params.Count - 1
            nameCollection(idx) = params(idx).ParamName
        Next

        Return nameCollection
    End Function
    ''' <summary>
    ''' Read row of this table; therefore, write the name of table and read name of param and from the line, which are 
    ''' different set of value
    ''' </summary>
    ''' <param name="sheet"></param>
    ''' <param name="row"></param>
    ''' <param name="column"></param>
    ''' <returns></returns>
    ''' <remarks>return incremental row and column to write on the next line</remarks>
    Public Overrides Function writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
        Dim position(1) As Integer
        position(0) = row
        position(1) = column

        ' With no rows nothing is written, and the starting position comes back unchanged.
        If getAllRows.Count > 0 Then
            sheet.Cells(position(0), position(1)).value = ModelName
            sheet.Cells(position(0), position(1)).style = "Heading 4"
            ' Rows are indented one column right of the table name; col remembers that column so
            ' each row starts there.
            position(1) += 1
            Dim col As Short = position(1)

            'A series of ParamRow objects
            For Each lyr As ParamRow In getAllRows()
                position(0) += 1
                ' Each row writes one line lower and returns where it stopped. From (5,1) with two
                ' rows that return their own start, rows go to (6,2) and (7,2), and (7,2) is
                ' returned.
                position = lyr.writeInExcel(sheet, position(0), position(1))
                position(1) = col
            Next
        End If

        Return position
    End Function

    Public Overrides Overloads Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Return New ParamTable(parent, mModelName)
    End Function
    Public Overrides Function getModelTag() As String
        Return XmlAttrName.xml_tagName_paramTable
    End Function

    Public Overrides Sub cloneProperties(ByVal cloneObject As AbstractModel, ByVal cloneForDisplay As Boolean)
        MyBase.cloneProperties(cloneObject, cloneForDisplay)
        ' Arrays are reference types, so the clone shares this column-name array, and the ProtoRow
        ' setter makes it share the same prototype object too.
        CType(cloneObject, ParamTable).mColNames = mColNames
        CType(cloneObject, ParamTable).ProtoRow = mProtoRow
    End Sub

End Class
End Namespace
