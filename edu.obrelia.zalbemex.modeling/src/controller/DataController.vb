' Holds application-wide state in shared members: resolved file paths, the loaded settings model,
' a table of parameters to persist, a cached default input document, and a registry of open cases
' keyed by generated IDs. The shared constructor fixes every path from the assembly folder and the
' roaming application-data folder before any other member is used. initialize must run before
' settings are read. It builds the unit tables, installs the language resources, then loads
' settings through a provider and sets the language option. Cases enter through setCorrosionCase,
' which assigns an ID and a temp folder and makes the case current. Configuration parameters are
' saved to a user file and their unit choice is read back from it.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.simulation
Imports edu.obrelia.zalbemex.modeling.tracer
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.globalresources.settings
Imports System.Collections
Imports System.Reflection
Imports System.Diagnostics
Imports System.Globalization
Imports System.Resources
Imports System.Windows.Forms

Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param
Imports System.Xml.Linq
Imports edu.obrelia.zalbemex.util.units

Namespace controller
Public Class DataController

    ''' <summary>
    ''' Registry of open cases keyed by generated case ID, with AggregateModel values. Hashtable.Add
    ''' rejects a duplicate key, so each ID must be new.
    ''' </summary>
    Private Shared caseList As New Hashtable()
    ''' <summary>
    ''' Key of the active case in caseList. It is Nothing until setCorrosionCase runs, and the
    ''' no-argument getCorrosionCase reads it.
    ''' </summary>
    Public Shared currentCaseID As String
    ''' <summary>
    ''' Loaded lazily by getDefaultXDoc and reused by every later call.
    ''' </summary>
    Private Shared mDefaultInputXDoc As XDocument = Nothing
    Public Shared PROJ_DIR
    Public Shared USER_DIR

    Private Shared mSettingsFilePath As String
    Private Shared mDefaultInputFilePath As String
    Private Shared mSettingsFileXDoc As XDocument

        Public Shared CASE_FILE_DIR As String

        Public Shared DEFAULT_CULTURE As CultureInfo
        Public Shared DEFAULT_SETTINGS_PATH As String
        Public Shared DEAULT_KEY_PATH As String
        Public Shared USER_SETTINGS_PATH As String
        Public Shared USER_KEY_PATH As String
        Public Shared USER_CONFIGURATION_PATH As String
        Public Shared USER_REGISTRATION_STATE_PATH As String
        Public Shared TAG_NAME_MULTICORP_PROPERTIES As String
        ''' <summary>
        ''' Numeric document kinds fixed by the shared constructor: 1 for input, 2 for default.
        ''' </summary>
        Public Shared Doc_Type_Input As Integer
        Public Shared Doc_Type_Default As Integer

    Private Shared mSettingUpdatables As List(Of ISettingUpdatable)
        Private Shared mSettings As AbstractSetting
        Public Shared settingsManager As SettingsProvider
        ''' <summary>
        ''' Cache of the user configuration file for applyConfiguration. It stays Nothing until the
        ''' file is first read or saved.
        ''' </summary>
        Private Shared configDocument As XDocument


        ''' <summary>
        ''' Parameters to persist, keyed by ParamName, so each name holds at most one parameter.
        ''' </summary>
        Private Shared configurationTable As Dictionary(Of String, AbstractParameter) = New Dictionary(Of String, AbstractParameter)
    Private Shared fileClickedToOpen As String
    Public Shared ReadOnly Property Configuration() As Dictionary(Of String, AbstractParameter)
        Get
            Return configurationTable
        End Get
    End Property

    ''' <summary>
    ''' Get and set Case File the user chosen to be opened
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property FileOpened() As String
        Get
            Return fileClickedToOpen
        End Get
        Set(ByVal value As String)
            fileClickedToOpen = value
        End Set
    End Property

    Private Shared _TraceManager As TraceManager

    ''' <summary>
    ''' Created on first access and kept afterwards; every later read returns the same instance.
    ''' </summary>
    Public Shared ReadOnly Property TraceManager() As TraceManager
        Get
            If _TraceManager Is Nothing Then
                _TraceManager = New TraceManager()
            End If
            Return _TraceManager
        End Get
    End Property

    ''' <summary>
    ''' Runs once, before the first use of any shared member, so every path field below is set
    ''' before initialize or any file helper reads it. PROJ_DIR is the folder holding the executing
    ''' assembly, and USER_DIR sits under the user's roaming application-data folder. Paths are
    ''' joined with backslashes.
    ''' </summary>
    Shared Sub New()

        AbstractModel.writeInFile("SettingsManager: Assigning values")
        PROJ_DIR = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        AbstractModel.writeInFile("SettingsManager: Assigned PROJ_DIR: " + PROJ_DIR)
        USER_DIR = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\Freecorp"
        AbstractModel.writeInFile("SettingsManager: Assigned USER_DIR: " + USER_DIR)
        mSettingsFilePath = USER_DIR & "\Settings\FreecorpProperties.xml"
        AbstractModel.writeInFile("SettingsManager: Assigned mSettingsFilePath")
        mDefaultInputFilePath = PROJ_DIR & "\freecorp_default_input.xml"
        AbstractModel.writeInFile("SettingsManager: Assigned mDefaultInputFilePath")

        CASE_FILE_DIR = ".\"
        AbstractModel.writeInFile("SettingsManager: Assigned mDefaultInputFilePath")

        DEFAULT_CULTURE = New CultureInfo("en-US")
        AbstractModel.writeInFile("SettingsManager: Assigned mDefaultInputFilePath")

        AbstractModel.writeInFile("SettingsManager: Assigned MULTICORP_PROPERTY_FILE_PATH")
        DEFAULT_SETTINGS_PATH = PROJ_DIR + "\FreecorpProperties.xml"
        AbstractModel.writeInFile("SettingsManager: Assigned USER_PROPERTY_FILE_PATH")
        ' User-side files all live under NameList.APP_SETTINGS_FOLDER_PATH, which
        ' createSettingsFolder creates on demand. The default files they are copied from sit next
        ' to the assembly.
        USER_SETTINGS_PATH = NameList.APP_SETTINGS_FOLDER_PATH + "FreecorpProperties.xml"
        USER_CONFIGURATION_PATH = NameList.APP_SETTINGS_FOLDER_PATH + "FreecorpConfiguration.mcinput"
        USER_KEY_PATH = NameList.APP_SETTINGS_FOLDER_PATH + "public.key"
        DEAULT_KEY_PATH = PROJ_DIR + "\public.key"
        USER_REGISTRATION_STATE_PATH = NameList.APP_SETTINGS_FOLDER_PATH & "r-rel.state"
        TAG_NAME_MULTICORP_PROPERTIES = "MulticorpProperties"
        Doc_Type_Input = 1
        Doc_Type_Default = 2
        AbstractModel.writeInFile("SettingsManager: Assigning values complete")
    End Sub

    Public Shared ReadOnly Property DefaultInputFile() As String
        Get
            Return mDefaultInputFilePath
        End Get
    End Property

        Public Shared ReadOnly Property AllSettings() As AbstractSetting
            Get
                Return mSettings
            End Get
        End Property

    Public Shared Property SettingsXDoc() As XDocument
        Get
            Return mSettingsFileXDoc
        End Get
        Set(ByVal value As XDocument)
            mSettingsFileXDoc = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters: unit tables come first. Language resources are then installed with
    ''' isApplySetting False, because Translator.onApplySettings reads AllSettings, which stays
    ''' Nothing until loadSettings fills mSettings.
    ''' </summary>
    Public Shared Sub initialize()
        setupUnitSystem()
        loadLanguageResources(New System.Resources.ResourceManager("edu.obrelia.zalbemex.multicorpWindowShell", System.Reflection.Assembly.GetExecutingAssembly()), False)
        loadSettings()
    End Sub


    Public Shared Sub setupUnitSystem()
        UnitType.setFactorList()
        UnitType.populateBases()
    End Sub

    ''' <summary>
    ''' Passing no connection falls back to XmlDataConnect. The settings folder is prepared first,
    ''' along with a copy of the default settings file when the user copy is missing. The provider
    ''' is then built over the connection, and the settings model reads its values from the
    ''' provider's data.
    ''' </summary>
    Public Shared Sub loadSettings(Optional ByVal connection As IDataConnect = Nothing)
        createSettingsFolder()
        If connection Is Nothing Then
            connection = New XmlDataConnect()
        End If
        settingsManager = New SettingsProvider(connection)


        mSettings = New AbstractSetting(NameList.SETTINGS)
        mSettings.readDefaultValue_Settings(settingsManager.Data)

        ' The language option is set from the current thread culture, which replaces the stored
        ' value. A culture not in LANGUAGE_OPTIONS (the invariant culture of LANG=C is named "")
        ' falls back to DEFAULT_CULTURE.
        Dim languageIndex As Integer = Array.FindIndex(NameList.LANGUAGE_OPTIONS, Function(s) s = CultureInfo.CurrentCulture.Name)
        If languageIndex < 0 Then languageIndex = Array.IndexOf(NameList.LANGUAGE_OPTIONS, DEFAULT_CULTURE.Name)
        ' The language parameter is treated as an OptionParameter whose selected option is an
        ' index into LANGUAGE_OPTIONS.
        CType(mSettings.getParameter(NameList.LANGUAGE), OptionParameter).setOption(languageIndex)
    End Sub
    Public Shared Function loadConfiguration() As XDocument
        Return XDocument.Load(USER_CONFIGURATION_PATH)
    End Function

    ''' <summary>
    ''' Replaces any parameter already stored under the same ParamName, so the latest call wins.
    ''' Removing first avoids the exception Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Public Shared Sub addParamToConfig(ByVal param As AbstractParameter)
        If configurationTable.ContainsKey(param.ParamName) Then
            configurationTable.Remove(param.ParamName)
        End If
        configurationTable.Add(param.ParamName, param)
    End Sub

    ''' <summary>
    ''' Appends one element per stored parameter to root, in the dictionary's enumeration order. An
    ''' empty table adds nothing.
    ''' </summary>
    Public Shared Sub createConfiguration(ByVal root As XElement)
        For Each p As AbstractParameter In Configuration.Values
            root.Add(p.createXElement)
        Next
    End Sub


    Public Shared Sub saveConfiguration(ByVal configDoc As XDocument)
        configDoc.Save(USER_CONFIGURATION_PATH)
        ' The saved document replaces the cached one, so it is what applyConfiguration reads next.
        configDocument = configDoc

    End Sub


    Public Shared Sub applyConfiguration(ByRef param As AbstractParameter)

        ' Does nothing when no configuration file exists. The file is loaded once and cached
        ' (saveConfiguration replaces the cache), so other changes on disk are not reread.
        If IO.File.Exists(USER_CONFIGURATION_PATH) Then
            If configDocument Is Nothing Then
                configDocument = XDocument.Load(USER_CONFIGURATION_PATH)
            End If
            Dim paramName As String = param.ParamName
            ' Takes the first Parameter element anywhere in the document whose name attribute
            ' equals the parameter's name; later duplicates are ignored.
            Dim paramNode As XElement = (From s3 In configDocument.Descendants("Parameter") Where s3.@name = paramName).FirstOrDefault
            ' Only Parameter instances get a unit index, and other AbstractParameter kinds are
            ' left unchanged. A matched node must carry a unitIndex attribute holding an integer
            ' string for Integer.Parse; for example unitIndex="2" sets CurrentUnitIndex to 2.
            If paramNode IsNot Nothing AndAlso TypeOf param Is Parameter Then
                Dim unitIndexStr As String = paramNode.Attribute("unitIndex").Value
                CType(param, Parameter).CurrentUnitIndex = Integer.Parse(unitIndexStr)
            End If
        End If

    End Sub

    ''' <summary>
    '''  this method will add new listener object to settings model. Settings model will notify all its registered listeners when it
    '''  changes
    ''' </summary>
    ''' <param name="i">listener interface</param>
    ''' <remarks></remarks>
    Public Shared Sub addUpdatables(ByVal i As ISettingUpdatable)
            ' Requires loadSettings to have run, since the listener is registered on mSettings.
            ' After a save, AbstractSetting.notifyListeners calls each listener that implements
            ' ISettingUpdatable.
            mSettings.registerListener(i)
    End Sub

    Public Shared Function getAllSettings() As AbstractSetting
        Return DataController.mSettings
    End Function

    ''' <summary>
    ''' This method fetches the value of settings parameter by reading name of the parameter from setting object
    ''' </summary>
    ''' <param name="name">setting parameter's name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getSettingValueByName(ByVal name As String) As Object
        ' Any exception, such as an unknown name or settings not yet loaded, is traced with its
        ' stack trace and turned into Nothing. Callers must therefore handle a Nothing result.
        Try
            Return DataController.mSettings.getParameter(name).getValue()
        Catch ex As Exception
            Trace.WriteLine("ERROR: exception in settings" & ex.StackTrace, TraceEventType.Error.ToString)
            Return Nothing
        End Try
        
    End Function
    ''' <summary>
    ''' Same as the one-name overload, but looks the parameter up inside the named group.
    ''' </summary>
    Public Shared Function getSettingValueByName(ByVal paramGroup As String, ByVal name As String) As Object
        Try
            Return DataController.mSettings.getParameter(paramGroup, name).getValue()
        Catch ex As Exception
            Trace.WriteLine("ERROR: exception in settings" & ex.StackTrace, TraceEventType.Error.ToString)
            Return Nothing
        End Try

    End Function

    Public Shared Function getCultureInfo() As CultureInfo
        ' The language setting's value is used as an index into LANGUAGE_OPTIONS; index 0, for
        ' example, picks the first culture name listed there.
        Dim indexOfLanguage As Integer = getSettingValueByName(NameList.LANGUAGE)
        Dim language As String = NameList.LANGUAGE_OPTIONS(indexOfLanguage)
        Return New CultureInfo(language)
    End Function


    ''' <summary>
    ''' A Nothing resource manager is turned into an exception and shown in a message box by the
    ''' local handler. Any failure in Translator.onApplySettings is handled the same way, so no
    ''' error leaves this method.
    ''' </summary>
    Public Shared Sub loadLanguageResources(ByVal locRm As ResourceManager, ByVal isApplySetting As Boolean)
        Try
            If locRm IsNot Nothing Then
                Translator.TranslationResourceManager = locRm
                If isApplySetting Then
                    Translator.onApplySettings()
                End If
            Else
                Throw New Exception("WARNING: No language resources were found!")
            End If
        Catch ex As Exception
            MessageBox.Show("Message: " + ex.Message + " StackTrace: " + ex.StackTrace, TraceEventType.Error.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Will open input file and cache it in memory
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getDefaultXDoc() As XDocument
        ' Loads DefaultInputFile on the first call only. Every caller then shares the same
        ' XDocument, so edits made through one caller are seen by the rest.
        If mDefaultInputXDoc Is Nothing Then
            mDefaultInputXDoc = New XDocument
            mDefaultInputXDoc = XDocument.Load(DefaultInputFile)
        End If
        Return mDefaultInputXDoc
    End Function

    ''' <summary>
    ''' used in MSession Class to create new case
    ''' </summary>
    ''' <param name="cc">case model</param>
    ''' <remarks>the same function as addCase in MSession</remarks>
    Public Shared Sub setCorrosionCase(ByVal cc As AggregateModel)
        ' Order: the case is stored under its new ID, then its temp folder is made. The folder
        ' path and ID are then written to the case's file manager, and the case becomes current.
        Dim caseID As String = generateCaseID(cc.fileManager.CaseName)
        caseList.Add(caseID, cc)
        cc.fileManager.mtempFolderPath = createTempFolder(caseID)
        cc.fileManager.CaseID = caseID
        setCurrentCaseID(caseID)
    End Sub

    Public Shared Sub setCurrentCaseID(ByVal caseID As String)
        currentCaseID = caseID
    End Sub


    ''' <summary>
    ''' Generates a unique case ID.
    ''' </summary>
    ''' <param name="caseName">Defined in <see cref="IMFileManager" /></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function generateCaseID(ByVal caseName As String) As String
        Dim caseID As String
        ' The ID is a timestamp in MMddyy_hhmmss form (12-hour clock, no AM/PM) joined by an
        ' underscore to a fresh GUID. The GUID keeps IDs distinct when two cases are made in the
        ' same second.
        caseID = Now.ToString("MMddyy_hhmmss") & "_" & Guid.NewGuid.ToString
        Return caseID

    End Function

    ''' <summary>
    ''' This method return the case model by its unique case ID
    ''' </summary>
    ''' <returns>corrosionCase</returns>
    ''' <remarks>this method is to find by ID because case id is unique</remarks>
    Public Shared Function getCorrosionCase() As AggregateModel
        ' With no current case this returns Nothing instead of looking up a Nothing key.
        If currentCaseID IsNot Nothing Then
            Return getCorrosionCase(currentCaseID)
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' This method return the object by its unique case ID
    ''' </summary>
    ''' <returns>corrosionCase</returns>
    ''' <remarks></remarks>
    Public Shared Function getCorrosionCase(ByVal caseId As String) As AggregateModel

        If caseList.ContainsKey(caseId) Then
            Return caseList(caseId)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Moves a registered case to a fresh ID. DeleteTempFolder runs before the Remove because it
    ''' finds the folder through getCorrosionCase. setCorrosionCase then gives the case a new ID and
    ''' temp folder and makes it current. An unknown caseID does nothing.
    ''' </summary>
    Public Shared Sub changeCaseEntry(ByVal caseID As String)
        Dim corrosionCase As AggregateModel = getCorrosionCase(caseID)
        If Not corrosionCase Is Nothing Then
            DeleteTempFolder(caseID)
            caseList.Remove(caseID)
            setCorrosionCase(corrosionCase)
        End If

    End Sub

    ''' <summary>
    ''' Ensures the shared temp root exists, then a subfolder named after the case ID. It returns
    ''' that subfolder's path with a trailing backslash.
    ''' </summary>
    Private Shared Function createTempFolder(ByVal caseID As String) As String

        If Not IO.Directory.Exists(NameList.APP_TEMP_FOLDER_PATH) Then
            Dim result As IO.DirectoryInfo = IO.Directory.CreateDirectory(NameList.APP_TEMP_FOLDER_PATH)
        End If

        Dim tempFolder As String = NameList.APP_TEMP_FOLDER_PATH & caseID & "\"
        If Not IO.Directory.Exists(tempFolder) Then
            Dim tempFolderResult As IO.DirectoryInfo = IO.Directory.CreateDirectory(tempFolder)
        End If

        Return tempFolder
    End Function

    Private Shared Sub createSettingsFolder()
        If Not IO.Directory.Exists(NameList.APP_SETTINGS_FOLDER_PATH) Then
            Dim result As IO.DirectoryInfo = IO.Directory.CreateDirectory(NameList.APP_SETTINGS_FOLDER_PATH)
        End If
        createSettingsFile()

    End Sub

    Public Shared Sub createSettingsFile()

        ' An existing user settings file is never overwritten. When it is missing, the default
        ' copy next to the assembly is used; if that is also missing, only an error trace is
        ' written.
        If Not IO.File.Exists(USER_SETTINGS_PATH) Then
            If IO.File.Exists(DEFAULT_SETTINGS_PATH) Then
                IO.File.Copy(DEFAULT_SETTINGS_PATH, USER_SETTINGS_PATH)
                Return
            End If
            Trace.WriteLine("Failed to find default application settings!", TraceEventType.Error.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Applies the same copy-if-missing rule as createSettingsFile to the public key file, after
    ''' making sure the settings folder exists.
    ''' </summary>
    Public Shared Sub createPublicKeyFile()
        createSettingsFolder()
        If Not IO.File.Exists(USER_KEY_PATH) Then
            If IO.File.Exists(DEAULT_KEY_PATH) Then
                IO.File.Copy(DEAULT_KEY_PATH, USER_KEY_PATH)
                Return
            End If
            Trace.WriteLine("Failed to find default application settings!", TraceEventType.Error.ToString)
        End If

    End Sub

    Public Shared Sub DeleteSettingsFile()
        If IO.File.Exists(USER_SETTINGS_PATH) Then
            IO.File.Delete(USER_SETTINGS_PATH)
        End If
    End Sub

    ''' <summary>
    ''' caseID must be registered, since the folder path is read from that case's file manager.
    ''' </summary>
    Public Shared Sub DeleteTempFolder(ByVal caseID As String)
        Dim tempFolder As String = getCorrosionCase(caseID).fileManager.mtempFolderPath
        If IO.Directory.Exists(tempFolder) Then
            DeleteDirectory(tempFolder)
        End If
    End Sub
    ''' <summary>
    ''' Deletes depth-first: files, then each subdirectory recursively, then the directory itself.
    ''' This order is needed because Directory.Delete without the recursive flag fails on a
    ''' non-empty directory.
    ''' </summary>
    Private Shared Sub DeleteDirectory(ByVal path As String)
        If IO.Directory.Exists(path) Then
            'Delete all files from the Directory
            For Each filename As String In IO.Directory.GetFiles(path)
                IO.File.Delete(filename)
            Next
            'Delete all child Directories
            For Each dir As String In IO.Directory.GetDirectories(path)
                DeleteDirectory(dir)
            Next
            'Delete Directory
            IO.Directory.Delete(path)
        End If

    End Sub

    Public Shared Function getParameter(ByVal paramName As String) As AbstractParameter
        Return Nothing
    End Function
End Class
End Namespace
