Imports System.Xml
Imports System.Xml.Linq
Imports System.IO
Imports System.Windows.Forms

Namespace globalresources

    ''' <summary>
    ''' Deal with path and input file related tasks
    ''' </summary>
    Public Class InputFileManager
        ''' <summary>
        ''' Name of case
        ''' </summary>
        Public mCaseName As String

        ''' <summary>
        ''' Directory of case
        ''' </summary>
        Public mCaseDir As String

        ''' <summary>
        ''' Location of temporary directory to open input file and store other case related files
        ''' </summary>
        Public mtempFolderPath As String

        ''' <summary>
        ''' Identification of temporary files, which is also used for XML file root element
        ''' </summary>
        Public mCaseID As String

        ''' <summary>
        ''' Output file
        ''' </summary>
        Public mCurrentOutputFileName As String

        ''' <summary>
        ''' Name of the report file of Multicorp
        ''' </summary>
        Public mReportFileName As String

        ''' <summary>
        ''' Path, where excel report or other files will be going to create
        ''' </summary>
        Public mReportFilePath As String

        ''' <summary>
        ''' Excel workbook for report
        ''' </summary>
        Private mBook As Microsoft.Office.Interop.Excel.Workbook

        ''' <summary>
        ''' Name of the report file
        ''' </summary>
        Public Property ReportFileName() As String
            Get
                Return mReportFileName
            End Get
            Set(ByVal value As String)
                mReportFileName = value
            End Set
        End Property

        ''' <summary>
        ''' Path for report file
        ''' </summary>
        Public Property ReportFilePath() As String
            Get
                Return mReportFilePath
            End Get
            Set(ByVal value As String)
                mReportFilePath = value
            End Set
        End Property


        ''' <summary>
        ''' Get/Set case name
        ''' </summary>
        ''' <value>New case name</value>
        ''' <returns>Current case nanme</returns>
        Public Property CaseName() As String
            Get
                Return mCaseName
            End Get
            Set(ByVal value As String)
                mCaseName = value
            End Set
        End Property

        ''' <summary>
        ''' Get/Set case directory
        ''' </summary>
        ''' <value>New case directory</value>
        ''' <returns>Current case directory</returns>
        Public Property CaseDir() As String
            Get
                Return mCaseDir
            End Get
            Set(ByVal value As String)
                mCaseDir = value
            End Set
        End Property

        ''' <summary>
        ''' Get path of input file
        ''' </summary>
        Public ReadOnly Property InputFilePath() As String
            Get
                ' Nothing when either part is unset. saveMCORP uses this to decide whether to ask
                ' for a path.
                If (CaseDir IsNot Nothing And CaseName IsNot Nothing) Then
                    ' Contains is a substring test, and no separator is inserted, so CaseDir must
                    ' already end with one (saveFileDialog appends "\").
                    If (mCaseName.Contains(".mcinput") Or mCaseName.Contains(NameList.MULTICORP_ARCHIVE_FILE_EXT)) Then
                        Return mCaseDir & mCaseName
                    Else
                        Return mCaseDir & mCaseName & NameList.MULTICORP_ARCHIVE_FILE_EXT
                    End If
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Get/Set case ID
        ''' </summary>
        ''' <value>New case ID</value>
        ''' <returns>Current case ID</returns>
        Public Property CaseID() As String
            Get
                Return mCaseID
            End Get
            Set(ByVal value As String)
                mCaseID = value
            End Set
        End Property

        ''' <summary>
        ''' Get/Set ouput file name without extension
        ''' </summary>
        ''' <value>New output filename</value>
        ''' <returns>Current output filename</returns>
        Property currentOutputFilename() As String
            Get
                Return mCurrentOutputFileName
            End Get
            Set(ByVal value As String)
                mCurrentOutputFileName = value
            End Set
        End Property

        ''' <summary>
        ''' Get/Set Excel workbook for report
        ''' </summary>
        Public Property ExcelBook() As Microsoft.Office.Interop.Excel.Workbook
            Get
                Return mBook
            End Get
            Set(ByVal value As Microsoft.Office.Interop.Excel.Workbook)
                mBook = value
            End Set
        End Property

        ''' <summary>
        ''' Generate output file name from case name
        ''' </summary>
        ''' <returns>Generated output file name</returns>
        Public Function generateOutputFileName() As String
            Dim filename As String
            If (CaseName IsNot Nothing) Then
                ' "hh" is the 12-hour clock without an AM/PM marker. The result has the form
                ' MMddyy_hhmmss_vb_<case>.output, using CaseID when no case name is set.
                filename = Now.ToString("MMddyy_hhmmss") & "_" & "vb" & "_" & CaseName & ".output"
            Else
                filename = Now.ToString("MMddyy_hhmmss") & "_" & "vb" & "_" & CaseID & ".output"
            End If
            ' Stored so getLatestOutputFile can pick this run's file out of the temporary folder.
            mCurrentOutputFileName = filename
            Return filename
        End Function

        ''' <summary>
        ''' Get flotool file path
        ''' </summary>
        ''' <returns>Path of flotool file</returns>
        Public Function getFlotoolsFile() As String
            ' mtempFolderPath must end with a separator, since every temporary path is built by
            ' plain concatenation.
            Return mtempFolderPath & "floreport.mflo"
        End Function

        ''' <summary>
        ''' Get latest output file location
        ''' </summary>
        ''' <returns>Location of latest output file</returns>
        Public Function getLatestOutputFile() As String
            Dim files() As String = getTempFilePathByType("*.output")

            If (Not mCurrentOutputFileName Is Nothing AndAlso files IsNot Nothing) Then
                For Each fileAddr In files
                    ' Substring match; the first matching path in the listing is returned.
                    If (fileAddr.Contains(mCurrentOutputFileName)) Then
                        Return fileAddr
                    End If
                Next
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Get path of input file
        ''' </summary>
        Public Function getInputFilePath() As String
            Return InputFilePath
        End Function

        ''' <summary>
        ''' Get caseFullFilepath of Multicorp case file (.mccase)
        ''' </summary>
        Public Function getCaseFileFullPath() As String
            ' CaseDir must be set and non-empty, because its last character is read before any
            ' check.
            If (CaseDir(CaseDir.Length - 1) <> "\") Then
                Return CaseDir & "\" & CaseName & ".mccase"
            Else
                Return CaseDir & CaseName & ".mccase"
            End If
        End Function


        ''' <summary>
        ''' Set input file name and directory
        ''' </summary>
        ''' <param name="caseName">Case name</param>
        ''' <param name="caseDir">Case directory</param>
        ''' <returns>True if set file structure without doubt</returns>
        Public Function setFileStructure(ByVal caseName As String, ByVal caseDir As String) As Boolean
            ' Always returns True.
            Me.CaseName = caseName
            Me.CaseDir = caseDir
            Return True
        End Function

        ''' <summary>
        ''' Create case directory
        ''' </summary>
        Public Sub createDirectory()
            If (Not System.IO.Directory.Exists(CaseDir)) Then
                System.IO.Directory.CreateDirectory(CaseDir)
            End If
        End Sub


        ''' <summary>
        ''' Set case name
        ''' </summary>
        ''' <param name="caseName">New case name</param>
        Public Sub setCaseName(ByVal caseName As String)
            mCaseName = caseName

        End Sub

        ''' <summary>
        ''' Set case directory
        ''' </summary>
        ''' <param name="caseDir">New case directory</param>
        Public Sub setCaseDir(ByVal caseDir As String)
            mCaseDir = caseDir
        End Sub

        ''' <summary>
        ''' Generate a base XML input file with only root element. 
        ''' </summary>
        ''' <returns>XDocument of input file</returns>
        Public Function generateInputFile() As XDocument
            Dim xDoc As New XDocument(New XDeclaration("1.0", "utf-8", "yes"))
            Try
                xDoc.Add(New XComment(vbCrLf & "Multicorp Xml Input File" & vbCrLf & _
                                        New basemodel.ModelingVersion().BuildVersion & vbCrLf))
                ' A document type may only be added before the root element, so this order must
                ' stay: declaration, comment, document type, root. The name attributes are
                ' declared as ID type, so their values must be unique across the document for it
                ' to be valid.
                xDoc.Add(New XDocumentType(NameList.TAG_NAME_MULTICORP_INPUT, Nothing, Nothing, _
                                           "<!ELEMENT MulticorpInput ANY>" & vbCrLf & _
                                           "<!ELEMENT CorrosionCase ANY>" & vbCrLf & _
                                           "<!ELEMENT Model ANY>" & vbCrLf & _
                                           "<!ELEMENT ParamGroup ANY>" & vbCrLf & _
                                           "<!ELEMENT ParamGroupRef ANY>" & vbCrLf & _
                                           "<!ELEMENT ParamTable ANY>" & vbCrLf & _
                                           "<!ELEMENT ParamRow ANY>" & vbCrLf & _
                                           "<!ELEMENT Composition ANY>" & vbCrLf & _
                                           "<!ELEMENT FlowModel ANY>" & vbCrLf & _
                                           "<!ELEMENT Parameter ANY>" & vbCrLf & _
                                           "<!ELEMENT VaryingParameter ANY>" & vbCrLf & _
                                           "<!ATTLIST Model name ID #REQUIRED>" & vbCrLf & _
                                           "<!ATTLIST ParamGroup name ID #REQUIRED>" & vbCrLf & _
                                           "<!ATTLIST VaryingParameter name ID #REQUIRED>" & vbCrLf & _
                                           "<!ATTLIST ParamGroupDef name ID #REQUIRED>" & vbCrLf & _
                                           "<!ATTLIST ParamTable name ID #REQUIRED>" & vbCrLf & _
                                           "<!ATTLIST ParamRow name ID #REQUIRED>" & vbCrLf & _
                                           "<!ATTLIST Parameter name ID #REQUIRED>"))
                xDoc.Add(New XElement(NameList.TAG_NAME_MULTICORP_INPUT))

                Return xDoc
            Catch ex As Exception
                ' Failure is traced and Nothing is returned, so callers must check the result.
                Trace.WriteLine("Error when creating xml input file. " & ex.Message, TraceEventType.Error.ToString)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Get XML tree from XML input file
        ''' </summary>
        ''' <returns>Input file XDocument</returns>
        Public Function getInputStream() As XDocument
            Dim xDoc As XDocument = Nothing

            If (InputFilePath.Contains(".mcinput")) Then
                ' Stripping ".mcinput" makes InputFilePath fall back to directory & name & archive
                ' extension. The next line therefore removes that extension and appends ".mcinput"
                ' again. For CaseName "pipe.mcinput" the source is CaseDir & "pipe.mcinput" and
                ' the copy is mtempFolderPath & CaseID & ".mcinput".
                CaseName = CaseName.Replace(".mcinput", "")
                Dim path As String = mtempFolderPath & CaseID & ".mcinput"
                ' File.Copy without overwrite throws if the temporary copy already exists. This
                ' sits outside the Try, so the exception reaches the caller.
                File.Copy(InputFilePath.Replace(NameList.MULTICORP_ARCHIVE_FILE_EXT, "") & ".mcinput", path)
                ' With CaseDir cleared, InputFilePath returns Nothing, so the next saveMCORP asks
                ' for a target through the dialog instead of writing to the source folder.
                CaseDir = Nothing

            ElseIf (InputFilePath.Contains(NameList.MULTICORP_ARCHIVE_FILE_EXT)) Then
                Using archive As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(InputFilePath)
                    archive.ExtractAll(mtempFolderPath)
                End Using
                Dim path As String() = getTempFilePathByType("*.mcinput")
                ' Later reads and saveXMLTemp expect the input file as CaseID & ".mcinput". Only
                ' the first extracted .mcinput is renamed, and the rename throws if that name is
                ' already taken.
                My.Computer.FileSystem.RenameFile(path(0), CaseID & ".mcinput")
            End If
            Try
                Dim settings As New XmlReaderSettings()
                ' The file carries the DOCTYPE written by generateInputFile, so DTD parsing must
                ' be allowed or loading fails. With no resolver, no external resource is fetched.
                settings.DtdProcessing = DtdProcessing.Parse
                settings.XmlResolver = Nothing
                settings.IgnoreWhitespace = True
                Using reader As XmlReader = XmlReader.Create(getTempFilePathByType("*.mcinput")(0), settings)
                    xDoc = XDocument.Load(reader)
                End Using

                Dim paths = getTempFilePathByType("*.output")

                If paths.Length <> 0 Then
                    ' Only '/' splits the path and the last extension is dropped, so the kept piece
                    ' still holds the directory: "C:\t\x_vb_pipe.output" gives "C:\t\x_vb_pipe",
                    ' which getLatestOutputFile then finds by substring.
                    Dim names As String() = paths(paths.Length - 1).Trim.Split("/"c)
                    mCurrentOutputFileName = names(names.Length - 1).Substring(0, names(names.Length - 1).LastIndexOf("."c))
                End If

            Catch e As Exception
                ' Failures here are only written to the error console. The caller gets Nothing
                ' when loading failed, or the loaded document when only the output name lookup
                ' failed.
                Console.Error.WriteLine("exception: {0}", e.ToString())
            End Try


            Return xDoc

        End Function

        ''' <summary>
        ''' save as. .mcorp then zip mcinput file and output file
        ''' </summary>
        Public Function saveMCORP() As Boolean
            If (InputFilePath Is Nothing) Then
                ' Cancelling the dialog returns False and nothing is written.
                If Not saveFileDialog() Then
                    Return False
                End If
            End If
            Try
                ' The trace collection is written first so its trace file is in the temporary
                ' folder before the archive is built.
                If Not controller.DataController.TraceManager Is Nothing Then
                    controller.DataController.TraceManager.SaveCollection()
                End If
                Using zip As New Ionic.Zip.ZipFile()

                    Dim inputFiles As String() = getTempFilePathByType("*.mcinput")

                    If inputFiles.Length > 0 Then
                        For Each fileName In inputFiles
                            If (fileName.Contains("$dup$")) Then
                            End If
                        Next
                    End If
                    ' An empty archive directory puts every file at the archive root, which is the
                    ' flat layout getInputStream extracts into the temporary folder.
                    zip.AddFile(inputFiles(0), "")
                    Dim outputFile = getLatestOutputFile()
                    If outputFile IsNot Nothing Then
                        zip.AddFile(outputFile, "")
                    End If

                    Dim flotoolFiles = getTempFilePathByType("*.mflo")
                    If (flotoolFiles IsNot Nothing) Then
                        For Each file In flotoolFiles
                            zip.AddFile(file, "")
                        Next
                    End If

                    Dim traceFiles = getTempFilePathByType("*" + NameList.MULTICORP_TRACE_FILE_EXT)

                    If (traceFiles IsNot Nothing) Then
                        ' Only the first trace file is packed.
                        zip.AddFile(traceFiles(0), "")
                    End If

                    ' Overwrites any archive at this path. Any failure above is traced and
                    ' reported as False.
                    zip.Save(InputFilePath)

                End Using
                Return True
            Catch saveException As Exception
                Trace.WriteLine("Error while saving mcorp file at " & InputFilePath & vbCrLf & _
                                saveException.Message, TraceEventType.Error.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Ask user to select which file to take as the source of current case.
        ''' </summary>
        Public Function saveFileDialog() As Boolean

            Dim save As New SaveFileDialog
            With save
                .FilterIndex = 0
                .RestoreDirectory = True
                .CheckFileExists = False
                .CheckPathExists = True
                .OverwritePrompt = True
                .Title = NameList.SAVE_AS_TITLE
                .Filter = NameList.FILTER_MULTICORP_ARCHIVE

                If (.ShowDialog() = DialogResult.OK) Then
                    Dim fi As New FileInfo(.FileName)
                    ' Replace removes every occurrence of the extension text, not only the final
                    ' one.
                    Dim name As String = fi.Name.Replace(fi.Extension, "")
                    ' A trailing "\" is appended because InputFilePath joins directory and name
                    ' directly.
                    setFileStructure(name, fi.DirectoryName & "\")
                    Return True
                Else
                    Return False
                End If
            End With
        End Function

        ''' <summary>
        ''' Get file path by filetype
        ''' </summary>
        ''' <param name="fileType">Type of file eg. *.* *.mcinput</param>
        ''' <returns>String array of filenames</returns>
        Public Function getTempFilePathByType(ByVal fileType As String) As String()
            Dim files() As String = Directory.GetFiles(mtempFolderPath, fileType, SearchOption.TopDirectoryOnly)
            If (files.Length) <> 0 Then
                Return files

            Else
                ' Returns Nothing rather than an empty array when no file matches, so callers must
                ' check for Nothing before indexing.
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Save XML (input ml) file to temporary folder
        ''' </summary>
        ''' <param name="xDoc">XDocument to save</param>
        Public Sub saveXMLTemp(ByVal xDoc As XDocument, Optional ByVal newFileName As String = "")
            Dim path As String = mtempFolderPath & CaseID & ".mcinput"
            ' A non-empty newFileName is a full path that replaces the default temporary location.
            If (newFileName.Length > 0) Then path = newFileName
            ' Locking the document keeps two threads from serializing the same tree at once. Save
            ' errors are only traced, not thrown.
            SyncLock xDoc
                Try
                    xDoc.Save(path)
                Catch ex As Exception
                    Trace.WriteLine("Error occurs when saving input XML document" & vbCrLf & _
                                  "Path: '" & path & "'" & vbCrLf & _
                                  "Details: " & ex.Message & vbCrLf & _
                                  "StackTrace: " & ex.StackTrace, _
                    TraceEventType.Error.ToString)
                End Try
            End SyncLock

        End Sub

        Public Sub SaveBinary(ByVal cCase As basemodel.AggregateModel)
            Dim stream1 As Stream = New _
                     FileStream(mtempFolderPath + Me.CaseID + ".dat", FileMode.Create)
            Dim BFormatter As _
                 New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' BinaryFormatter needs AggregateModel and everything it references to be
            ' serializable. FileMode.Create replaces an earlier .dat file.
            Try
                BFormatter.Serialize(stream1, cCase)
            Finally
                stream1.Close()
            End Try
        End Sub

        ''' <summary>
        ''' Show report workbook to the user
        ''' </summary>
        ''' <param name="filePath">Path to save report</param>
        Public Sub saveReport(ByVal filePath As String)
            mBook.Application.Visible = True
            ' Hands the visible Excel instance to the user so it stays open after this program
            ' releases it.
            mBook.Application.UserControl = True
        End Sub


        Public Function clone() As InputFileManager
            ' Only case name and directory are copied. Temporary folder, case ID, output name and
            ' workbook start empty.
            Dim ifm As New InputFileManager()
            ifm.setCaseName(CaseName)
            ifm.setCaseDir(CaseDir)
            Return ifm
        End Function

    End Class

End Namespace
