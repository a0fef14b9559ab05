' Parses one row of named text values into two lookups. The first three entries, and any later
' entry that fails to parse as a number, stay as strings. The rest become Doubles that can be
' paired into plot points.
Imports System.Globalization
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.plot

Namespace postprocessing

    <Serializable()> _
    Public Class PointResult

        Private graphData As Hashtable

        Private nonGraphData As Hashtable

        ''' <remarks>Makes the array of data names and values as a param name with key and value as value of the hashmap.
        ''' here the  param name is the name of the graphdata and nonGraphData indipendently.</remarks>
        Public Sub New(ByVal parameterNames As String(), ByVal curDataStr As String(), ByRef culture As CultureInfo)
            Dim i As Integer

            graphData = New Hashtable
            nonGraphData = New Hashtable

            ' The first three values are stored as text under untrimmed names, while every later
            ' name is trimmed. parameterNames needs at least three entries and curDataStr at least
            ' as many as parameterNames. A repeated name makes Hashtable.Add throw
            ' ArgumentException.
            For i = 0 To 2
                nonGraphData.Add(parameterNames(i), curDataStr(i))
            Next i
            For i = 3 To parameterNames.Length - 1
                Try
                    graphData.Add(parameterNames(i).Trim(), Double.Parse(curDataStr(i), culture.NumberFormat))
                Catch e As System.FormatException
                    nonGraphData.Add(parameterNames(i).Trim(), curDataStr(i))
                End Try
            Next i
        End Sub

        Public Function getFlowPattern() As String
            Return nonGraphData(NameList.FLOW_PATTERN)
        End Function

        Public Function getGraphData() As Hashtable
            Return graphData
        End Function

        Public Function getValue(ByVal paramName As String) As Double
            ' A name missing from graphData gives Nothing, which converts to 0.0 here instead of
            ' raising an error.
            Return graphData(paramName)
        End Function

        Public Function getNonGraphvalue(ByVal paramName As String) As String
            Return nonGraphData(paramName)
        End Function

        Public Function getPoint(ByVal xName As String, ByVal yName As String) As Point2D
            Return New Point2D(getValue(xName), getValue(yName))
        End Function

    End Class
End Namespace
