Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.globalresources.settings

Namespace globalization
<Serializable()> _
Public Class Translator

    Private Shared mLangResourceManager As System.Resources.ResourceManager
    Private Shared mCultureInfo As System.Globalization.CultureInfo

    ''' <summary>
    ''' Set and get the <see cref="System.Resources.ResourceManager">System.Resources.ResourceManager</see> that manages the language resources for all translations.
    ''' </summary>
    Public Shared Property TranslationResourceManager() As System.Resources.ResourceManager
        Get
            Return mLangResourceManager
        End Get
        Set(ByVal value As System.Resources.ResourceManager)
            mLangResourceManager = value
        End Set
    End Property

    ''' <summary>
    ''' True once a resource manager is assigned; before that every lookup ends in the nested catch
    ''' and returns the key itself.
    ''' </summary>
    Public Overloads Shared Function isReady() As Boolean
        Return (mLangResourceManager IsNot Nothing)
    End Function

    ''' <summary>
    ''' The culture used for translations. Falls back to the system culture if none has been set.
    ''' </summary>
    Public Shared ReadOnly Property CurrentCulture() As System.Globalization.CultureInfo
        Get
            ' The installed UI culture is stored on first read, so later reads keep it until
            ' onApplySettings or setCultureInfo replaces it.
            If mCultureInfo Is Nothing Then
                mCultureInfo = SystemCulture
            End If
            Return mCultureInfo
        End Get
    End Property

    ''' <summary>
    ''' The default language is American English, i.e. en-US.
    ''' </summary>
    Public Shared Readonly Property DefaultCulture() As System.Globalization.CultureInfo
        Get
            ' A new CultureInfo is built on every read.
            Return New System.Globalization.CultureInfo(NameList.CULTURE_NAME_EN_US)
        End Get
    End Property
    
    Public Shared ReadOnly Property SystemCulture() As System.Globalization.CultureInfo
        Get
            Return System.Globalization.CultureInfo.InstalledUICulture
        End Get
    End Property

    ''' <summary>
    ''' If applying the stored language throws, for example on a name that is not a culture, en-US
    ''' is used instead.
    ''' </summary>
    Public Shared Sub setCultureInfo()
        Try
            onApplySettings()
        Catch ex As Exception
            mCultureInfo = DefaultCulture
        End Try
        System.Diagnostics.Trace.WriteLine(String.Format(Messages.TRACE_CULTURE_INFO, mCultureInfo.Name), System.Diagnostics.TraceEventType.Information.ToString)
    End Sub

    ''' <summary>
    ''' This method is used to fetch a value from language resource file
    ''' </summary>
    ''' <param name="Id">Unique string to identify key value</param>
    ''' <returns>A string either from language resource or Id itself</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function lookupDict(ByVal Id As String) As String
        ' When no string exists, Id itself is returned, so callers always get text they can
        ' display.
        Dim strTranslation As String = getTranslationFromLangResc(Id)

        If strTranslation Is Nothing Then
            System.Diagnostics.Trace.WriteLine("Failed to find lookup translation for: " & Id, System.Diagnostics.TraceEventType.Error.ToString)
            Return Id
        End If
        Return strTranslation
    End Function

    Private Overloads Shared Function getTranslationFromLangResc(ByVal strRescName As String) As String
        Try
            ' A missing key gives Nothing rather than an exception; only failures such as an
            ' unassigned manager reach the en-US attempt below.
            Return mLangResourceManager.GetString(strRescName, CurrentCulture)
        Catch ex As Exception
            Try
                Return mLangResourceManager.GetString(strRescName, DefaultCulture)
            Catch ex2 As Exception
                Return strRescName
            End Try
        End Try
    End Function
    
    ''' <summary>
    ''' This method must be called during start up of any GUI window. It will read from settings and decide which language to use. Or it will use system default.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub onApplySettings()
       
        ' Without loaded settings, the culture stays as it is, or becomes the installed UI culture
        ' if none was set yet.
        If DataController.AllSettings IsNot Nothing Then
            ' The CultureInfo constructor throws if the stored value is not a recognized culture
            ' name; setCultureInfo relies on this to fall back.
            mCultureInfo = New System.Globalization.CultureInfo(DataController.AllSettings.getParameter(NameList.LANGUAGE).getStringValue())
        Else
            mCultureInfo = CurrentCulture
        End If
    

    End Sub
    
End Class
End Namespace
