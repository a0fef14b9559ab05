Imports System.Data

Namespace globalresources
''' <summary>
''' Moves a DataSet to and from storage through one path string, even when Write produces several
''' files.
''' </summary>
Public Interface IDataConnect
    ''' <summary>
    ''' define the behavios of reading data into this dataset from the specified path
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Sub Read(ByVal ds As DataSet, ByVal path As String)
    ''' <summary>
    ''' define how the data in the dataset are written to the files, it may be multiple files, thus multiple file paths should be provided
    ''' </summary>
    ''' <param name="ds"></param>
    ''' <param name="path"></param>
    ''' <remarks></remarks>
    Sub Write(ByVal ds As DataSet, ByVal path As String)
    ''' <summary>
    ''' Modify takes neither a DataSet nor a path, unlike Read and Write.
    ''' </summary>
    Sub Modify()
End Interface
End Namespace
