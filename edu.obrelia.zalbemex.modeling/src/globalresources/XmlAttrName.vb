' Gathers the spellings of XML tag and attribute names for models, notes, parameter groups,
' parameters, varying parameters and parameter tables in one place. The attribute names are Const,
' so they can be used in constant expressions and Select Case labels. The tag names and the table
' and range attribute names are Public Shared fields instead, and can be reassigned at run time.
Namespace globalresources
Public Class XmlAttrName

    Public Const xml_attr_name As String = "name"
    ''' <summary>
    ''' Tag names are Shared fields, not Const, so they cannot be used as Select Case constants the
    ''' way the Const attribute names can.
    ''' </summary>
    Public Shared xml_tagName_Model As String = "Model"
    Public Shared xml_tagName_Note As String = "Note"
    Public Shared xml_tagName_paramGroup As String = "ParamGroup"
    Public Const xml_attr_assembly As String = "assembly"
    Public Const xml_attr_className As String = "className"
    Public Const xml_attr_displayName As String = "displayName"
    Public Const xml_attr_ribbonTabName As String = "ribbonTabName"
    Public Const xml_attr_processNodeName As String = "processNodeName"
    Public Const xml_attr_helpName As String = "helpName"
    Public Const xml_attr_language As String = "language"
    Public Const xml_attr_version As String = "version"

    Public Const xml_attr_isParametric As String = "isParametric"
    Public Const xml_attr_showInTable As String = "showInTable"
    Public Const xml_attr_saveResult As String = "saveResult"
    Public Const xml_attr_significantDigits As String = "significantDigits"
    Public Const xml_attr_toolTips As String = "toolTips"
    Public Const xml_attr_isVisible As String = "isVisible"
    Public Const xml_attr_flotoolsReport As String = "flotoolsReport"
    Public Const xml_attr_displayOrder As String = "displayOrder"
    Public Const xml_attr_flowDirection As String = "flowDirection"
    ''' <summary>
    ''' The field name and the XML text differ; documents carry isTitleVisible.
    ''' </summary>
    Public Const xml_attr_titleVisible As String = "isTitleVisible"
    Public Const xml_attr_currentSelection As String = "currentSelection"
    Public Const xml_attr_defaultSelection As String = "defaultSelection"
    Public Const xml_attr_options As String = "options"
    Public Const xml_attr_isVarying As String = "isVarying"
    Public Const xml_attr_skipInstance As String = "skipInstance"
    Public Const xml_attr_unitIndex As String = "unitIndex"
    Public Const xml_attr_currentValue As String = "currentValue"
    Public Const xml_attr_displayUnit As String = "displayUnit"
    Public Const xml_attr_softLimit As String = "softLimit"
    Public Const xml_attr_hardLimit As String = "hardLimit"
    Public Const xml_attr_defaultValue As String = "defaultValue"
    Public Const xml_attr_unitType As String = "unitType"
    Public Const xml_attr_units As String = "units"
    Public Const xml_attr_isOutput As String = "isOutput"
    Public Const xml_attr_enabled As String = "enabled"
    Public Const xml_attr_hasResult As String = "hasResult"
    Public Const xml_attr_value As String = "value"
    Public Const xml_attr_softLimitCheckParams As String = "softLimitCheckParams"
    ''' <summary>
    ''' The field is named for the check state, but the attribute written in XML is isChecked.
    ''' </summary>
    Public Const xml_attr_currentCheckState As String = "isChecked"

    ''' <summary>
    ''' The parameter and varying parameter tags follow the same Shared pattern as the model tags
    ''' above.
    ''' </summary>
    Public Shared xml_tagName_parameter As String = "Parameter"
    Public Shared xml_tagName_varyingparameter As String = "VaryingParameter"

    Public Shared xml_tagName_paramTable As String = "ParamTable"
    Public Shared xml_tagName_paramRow As String = "ParamRow"
    Public Shared xml_tagName_paramRowDef As String = "ParamRowDef"
    ''' <summary>
    ''' From here on, the attribute names are also Shared rather than Const. The field name differs
    ''' from its text, rowTemplateName.
    ''' </summary>
    Public Shared xml_attr_paramRowTemplate As String = "rowTemplateName"
    ''' <summary>
    ''' The short field names stand for the full attribute spellings backgroundColor and
    ''' foregroundColor.
    ''' </summary>
    Public Shared xml_attr_bgColor As String = "backgroundColor"
    Public Shared xml_attr_fgColor As String = "foregroundColor"
    ''' <summary>
    ''' These four attribute names describe a range: start, end, interval and a step counter.
    ''' </summary>
    Public Shared xml_attr_startValue As String = "startValue"
    Public Shared xml_attr_endValue As String = "endValue"
    Public Shared xml_attr_intervalValue As String = "intervalValue"
    Public Shared xml_attr_stepCounter As String = "stepCounter"

End Class
End Namespace
