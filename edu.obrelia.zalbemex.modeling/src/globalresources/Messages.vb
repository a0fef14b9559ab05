' Holds the application's shared message templates as public shared strings, most prefixed with a
' code such as "ERROR-0005", "TRACE-0002", "WARNING-0001" or "INFO-0001" followed by " : " and
' English text with {0}-style placeholders. getTranslatedMsgDesc uses that code prefix as the key
' into Translator.lookupDict, so a template's text can be swapped for a translation while its code
' stays visible.
Imports edu.obrelia.zalbemex.modeling.globalization

Namespace globalresources
    ''' <summary>
    ''' Messages will be saved in temporary case file to make hlep documentation generation application
    ''' easier and more flexible, especially for error and waring messages.
    ''' </summary>
    Public Class Messages

        ''' <summary>
        ''' Numbered codes are what translation keys on: the text before the first space must stay a
        ''' single code token, or the lookup uses whatever word comes first.
        ''' </summary>
        Public Shared ERR_CREATING_PARAM_XNODE As String = "ERROR-0001 : Error occurs when creating node for parameter {0}."
        Public Shared ERR_CREATE_INPUT_FILE As String = "ERROR-0002 : Error occurs when creating input file for new case."
        Public Shared ERR_READING_PARAM_XNODE As String = "ERROR-0003 : Error occurs when reading parameter {0} from the input file."
        Public Shared ERR_FAILED_TO_CREATE_CORROSIONCASE As String = "ERROR-0004 : Failed to create corrosion case"
        Public Shared ERR_OUT_OF_HARD_LIMITS As String = "ERROR-0005 : The value of {0} ({1}) is out of hard limits ( {2} {3} ~ {4} {5}) and will not be taken."
        Public Shared ERR_MODIFYING_PARAM_XNODE As String = "ERROR-0006 : Error occurs when modifying node for parameter {0}."
        Public Shared ERR_CHANGE_FLOW_TYPE As String = "ERROR-0007 : Failed to change flow type to {0}."
        Public Shared ERR_WATER_CHEMISTRY_CAL As String = "ERROR-0008 : Failed to calculate water chemistry."
        Public Shared ERR_TLC_WATER_CHEMISTRY_CAL As String = "ERROR-0009 : Failed to calculate top of the line water chemistry."
        Public Shared ERR_LESS_SPECIES As String = "ERROR-0010 : The number of species is less than 7."
        Public Shared ERR_SPECIE_MISSING As String = "ERROR-0011 : The [{0}] doesn't exist. "
        Public Shared ERR_SPECIE_INVALID As String = "ERROR-0012 : Water species is invalid for simulation. "
        Public Shared ERR_FAILED_TO_COLLECT_DATA As String = "ERROR-0013 : Failed to collect data of pre-calculation."
        Public Shared ERR_FAILED_TO_START_SIMULATION As String = "ERROR-0014 : Failed to start simulation."
        Public Shared ERR_CREATING_VARYING_PARAM_XNODE As String = "ERROR-0015 : Error occurs when creating node for varying parameter {0}."
        ''' <summary>
        ''' No space before the colon here, so the first token used for lookup is "ERROR-0016:" with
        ''' the colon attached, unlike the other codes.
        ''' </summary>
        Public Shared ERR_MODEL_INVALID As String = "ERROR-0016: {0} calculation is invalid"
        Public Shared ERR_METHOD_SHOULD_BE_IN_SUBCLASS As String = "ERROR-0017 : Error occurs in model {0}, the method should be implemented in subclasses."

        ''' <summary>
        ''' These two templates carry no code prefix, so their first token is the word "Calculation"
        ''' or "The". Lookup is done on that word. Note that {0} appears twice in the next template.
        ''' </summary>
        Public Shared ERR_INVALID_CALCULATION_INTERVAL As String = "Calculation interval is too large for heat loss calculation. Reduce the calculation interval in section ""{0}"" to less than {1}"
        Public Shared ERR_INVALID_PRESSURE_DROP As String = "The line pressure has dropped below 1 bar in section ""{0}"", therefore the flow has ceased. Please increase total pressure or reduce section {0}'s length."


        Public Shared TRACE_PARAM_CREATED As String = "TRACE-0001 : Parameter {0} was created."
        Public Shared TRACE_PARAM_CHANGED As String = "TRACE-0002 : Parameter {0} was changed to {1}."
        Public Shared TRACE_CREATED_MODEL As String = "TRACE-0003 : Model {0} was created."

        ''' <summary>
        ''' Uncoded templates; the first token looked up is "Current" or a placeholder such as
        ''' "{0}".
        ''' </summary>
        Public Shared TRACE_CULTURE_INFO As String = "Current language is {0}."
        Public Shared TRACE_MODEL_CALCULATION_STARTED As String = "{0} started calculation."
        Public Shared TRACE_MODEL_CALCULATION_DONE As String = "{0} calculation is done."

        Public Shared TRACE_TRY_TO_SHOW_COMPONENTS As String = "TRACE-0007 : To build show corrosion related tabs and panels."
        Public Shared TRACE_BLD_TAB As String = "TRACE-0008 : To build tab for {0}."
        Public Shared TRACE_BLD_PANEL As String = "TRACE-0009 : To build panel for {0}."

        ''' <summary>
        ''' Soft-limit warnings take six or seven arguments, ordered as name, value, optional
        ''' related item, then low value, unit, high value, unit.
        ''' </summary>
        Public Shared WARNING_OUT_OF_SOFT_LIMITS As String = "WARNING-0001 : the value of {0} ({1}) is out of soft limits ( {2} {3} ~ {4} {5})"
        Public Shared WARNING_OUT_OF_SOFT_LIMITS_RELATED_PARAMS As String = "WARNING-0002 : the value of {0} ({1}) is out of soft limits for {2} ( {3} {4} ~ {5} {6})"
        Public Shared LIMIT_CHECK_SUPPRESSED As String = "WARNING-0003 : The value of {0} ({1}) is out of hard limits ( {2} {3} ~ {4} {5}) but ignored to proceed in calculation"


        Public Shared LEAVE_MESSAGE As String = "INFO-0001 : Your current case has been modified. " & vbCrLf & vbCrLf & "Would you like to save your current case before exiting?"
        Public Shared CLEAR_TRACE As String = "INFO-0002 : Clear trace information"
        Public Shared SAVE_TRACE As String = "INFO-0003 : Save trace information to file"

        Public Shared WARNING_ON_SIMULATION As String = "Application cannot be closed while simulation is running!" + _
        vbCrLf + vbCrLf + "Please either stop the simulation or wait till it is finished."

        Public Shared msgTables As New Hashtable()

        Public Sub New()

        End Sub

        Public Shared Sub init()

        End Sub

        Public Function getDescription(ByVal msgName As String) As String
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns a translated description for a full message string. A Nothing message throws on
        ''' Split.
        ''' </summary>
        Public Shared Function getTranslatedMsgDesc(ByVal mesg As String) As String
            ' Everything up to the first space is the code. "ERROR-0010 : The number of species is
            ' less than 7." gives "ERROR-0010". A message with no space yields the whole string.
            Dim msgCode As String = mesg.Split(Char.Parse(" "))(0)

            Dim translatedCode As String = Translator.lookupDict(msgCode)
            ' Lookup returning the code unchanged means no translation, so the original English
            ' message is returned intact. Otherwise the result is the code, " : ", then the
            ' translated text. The original English text and any filled-in arguments are dropped.
            If Not translatedCode.Equals(msgCode) Then
                Return msgCode & " : " & translatedCode
            Else
                Return mesg
            End If

        End Function
    End Class

End Namespace
