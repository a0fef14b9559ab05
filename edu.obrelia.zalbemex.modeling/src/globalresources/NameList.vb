' Holds the shared text the rest of the program reads for labels, option lists, model and tag
' names, file extensions, dialog filters and folder paths, all as Shared members of NameList so
' every caller sees one copy. Nearly every value is a writable Shared field. Their initializers
' run once, in declaration order, the first time NameList is touched, and composite values such as
' option arrays, filters and paths copy the text of earlier fields at that moment. After the
' initializers, the shared constructor fills LANGUAGE_OPTIONS from the cultures the runtime
' reports. A few members are Const and fixed at compile time, and the nested classes keep their
' own shared text.
Imports System.Globalization

Namespace globalresources

    ''' <summary>
    ''' Every member is Shared, so no instance is needed. Because the fields are Public and not
    ''' ReadOnly, any code can replace a value. Later readers see the replacement, but arrays, paths
    ''' and filters already built from the old text keep it. Field order matters: an initializer
    ''' that reads a field declared further down gets Nothing, because that field has not been
    ''' initialized yet.
    ''' </summary>
    Public Class NameList

        ''' <summary>
        ''' These key strings all carry the same Desc_ prefix. Variants such as WATER_FLOW_DESC and
        ''' WATER_FLOW_DESC_FLOWONLY differ only by a suffix, so code choosing between them has to
        ''' pick the field; the shared part of the text cannot tell them apart.
        ''' </summary>
        Public Shared GENERAL_DESC As String = "Desc_GeneralInput"
        Public Shared COMPOSITION_DESC As String = "Desc_Composition"
        Public Shared FREE_COMPOSITION_DESC As String = "Desc_FreeComposition"
        Public Shared FREE_STEADYSTATE_DESC As String = "Desc_SteadyState"
        Public Shared WATER_FLOW_DESC As String = "Desc_WaterFlow"
        Public Shared FREE_FLOW_DESC As String = "Desc_FreeFlow"
        Public Shared WATER_FLOW_DESC_FLOWONLY As String = "Desc_WaterFlow_FlowOnly"
        Public Shared OIL_WATER_FLOW_DESC As String = "Desc_OilWaterFlow"
        Public Shared OIL_WATER_FLOW_DESC_FLOWONLY As String = "Desc_OilWaterFlow_FlowOnly"
        ''' <summary>
        ''' This PRCI variant and the FLOWONLY variant above share the OIL_WATER_FLOW_DESC stem but
        ''' are separate fields, so changing one leaves the other two untouched.
        ''' </summary>
        Public Shared OIL_WATER_FLOW_DESC_PRCI As String = "Desc_OilWaterFlow_PRCI"
        Public Shared GAS_LIQUID_FLOW_DESC As String = "Desc_GasLiquidFlow"
        Public Shared THREE_PHASE_FLOW_DESC As String = "Desc_ThreePhaseFlow"
        Public Shared SIMULATION_POINT_MODEL_DESC As String = "Desc_SimulationPointModel"
        Public Shared SIMULATION_LOCALIZEDCORROSION_DESC As String = "Desc_LocalizedCorrosion"
        Public Shared SIMULATION_PARAMETRIC_MODEL_DESC As String = "Desc_ParametricModel"
        Public Shared POST_PROCESSING_PARAMETRIC_MODEL_DESC As String = "Desc_PostProcessingParametricModel"
        Public Shared POST_PROCESSING_LINE_MODEL_DESC As String = "Desc_PostProcessingLineModel"
        Public Shared SINGLE_POINT_MODEL_RESULT_DESC As String = "Desc_PostProcessingPointModel"
        Public Shared STEADY_STATE_MODEL_RESULT_DESC As String = "Desc_PostProcessingSteadyStateModel"
        Public Shared FREECORP_MODEL_RESULT_DESC As String = "Desc_PostProcessingFreecorpModel"
        Public Shared PIPELINE_LINE_RUN_DESC As String = "Desc_PipelineModel"
        Public Shared DESC_CONDENSATION_MODEL As String = "Desc_CondensationModel"
        Public Shared DESC_LINE_MODEL As String = "Desc_LineModel"
        Public Shared DESC_MULTICORP_MODEL As String = "Desc_MulticorpModel"
        Public Shared DESC_FREECORP_MODEL As String = "Desc_FreecorpModel"
        Public Shared DESC_SUPERCORPCHEMISTRY As String = "Desc_SupercorpChemistry"
        Public Shared DESC_CO2CONDENSATIONMODEL As String = "Desc_CO2Condensation"
        Public Shared DESC_WETCO2FLOW As String = "Desc_WetCO2Flow"
        ''' <summary>
        ''' The three DESC_GENERALINPUT_ variants sit next to GENERAL_DESC at the top of the class.
        ''' Each is a separate key string, not derived from GENERAL_DESC, so renaming the base key
        ''' does not carry over to them.
        ''' </summary>
        Public Shared DESC_GENERALINPUT_SUPERCORP As String = "Desc_GeneralInput_SuperCorp"
        Public Shared DESC_GENERALINPUT_FLOWONLY As String = "Desc_GeneralInput_FlowOnly"
        Public Shared DESC_GENERALINPUT_PRCI As String = "Desc_GeneralInput_PRCI"
        Public Shared DESC_MULTICORPMODEL_SUPERCORP As String = "Desc_MulticorpModel_Supercorp"
        Public Shared DESC_LINEMODEL_SUPERCORP As String = "Desc_LineModel_SuperCorp"


        '######################################
        '##### All global string constants ####
        '######################################
        Public Shared CULTURE_NAME_EN_US As String = "en-US"
        ''' <summary>
        ''' These culture names, with CULTURE_NAME_EN_US above, use the language-region form that
        ''' CultureInfo.Name reports for specific cultures. That is the same kind of text
        ''' setCultureOptions writes into LANGUAGE_OPTIONS, so these constants can be compared
        ''' directly with its entries.
        ''' </summary>
        Public Shared CULTURE_NAME_ITALIAN As String = "it-IT"
        Public Shared CULTURE_NAME_CHINESE As String = "zh-CN"
        Public Shared CULTURE_NAME_FRENCH As String = "fr-FR"
        ''' <summary>
        ''' This name carries a script part between the language and the region. Code that splits a
        ''' culture name on the hyphen therefore gets three parts here and two for the other
        ''' CULTURE_NAME_ fields.
        ''' </summary>
        Public Shared CULTURE_NAME_SERBIAN As String = "sr-Cyrl-BA"
        Public Shared LANGUAGE_OPTION As String = "Language Option"
        ''' <summary>
        ''' There is no initializer, so this is Nothing while the field initializers in this class
        ''' run. The shared constructor fills it afterwards through setCultureOptions, with one
        ''' entry per specific culture the runtime reports. Any initializer that tried to read it
        ''' would see Nothing rather than the list.
        ''' </summary>
        Public Shared LANGUAGE_OPTIONS() As String
        Public Shared SETTINGS As String = "Settings"
        Public Shared SETTING_SIMULATION As String = "Simulation"
        Public Shared SETTING_ADVANCED As String = "Advanced"
        Public Shared LANGUAGE As String = "Language"
        Public Shared PARAMETER_LABEL_WIDTH As String = "Label Width"
        Public Shared PARAMETER_VALUE_WIDTH As String = "Value Width"
        Public Shared PARAMETER_UNIT_WIDTH As String = "Unit Width"
        Public Shared OPTIONS_WIDTH As String = "Options Width"
        ''' <summary>
        ''' Like the width, interval and graph entries around them, these hold only the names of
        ''' settings. They carry no colour, size or number themselves.
        ''' </summary>
        Public Shared TRACE_BG_CLR As String = "Trace BG Color"
        Public Shared TRACE_FG_CLR As String = "Trace FG Color"
        Public Shared INPUT_PARAM_BG_CLR As String = "Input BG Color"
        Public Shared INPUT_PARAM_FG_CLR As String = "Input FG Color"
        Public Shared INPUT_PARAM_NOVALUE_CLR As String = "No Input BG Color"
        Public Shared OUTPUT_PARAM_BG_CLR As String = "Output BG Color"
        Public Shared OUTPUT_PARAM_FG_CLR As String = "Output FG Color"
        Public Shared DATA_RETRIVE_INTERVAL As String = "Data Retrive Interval"
        Public Shared CURVE_UPDATE_INTERVAL As String = "Curve Refresh Interval"
        Public Shared DATA_OUTPUT_INTERVAL As String = "Data Output Interval"
        Public Shared NUMBER_OF_TICKS_ON_X As String = "Ticks On X"
        Public Shared NUMBER_OF_TICKS_ON_Y As String = "Ticks On Y"
        Public Shared AXIS_X_TO_BOTTOM As String = "Axis-X to Bottom"
        Public Shared AXIS_Y_TO_LEFT As String = "Axis-Y to Left"
        Public Shared GRAPH_LINE_THICKNESS As String = "Line Thickness"
        Public Shared ZOOM_SCALE As String = "Zoom Scale"
        Public Shared SHIFT_FACTOR As String = "Shift Factor"
        Public Shared POINT_RADIUS As String = "Point Radius"
        Public Shared GUI_UPDATE As String = "GUI Update"
        Public Shared EVERY_POINT As String = "Every Point"
        Public Shared EVERY_SECTION As String = "Every Section"
        Public Shared END_POINT_ONLY As String = "End Point Only"
        ''' <summary>
        ''' Copies the three texts above when NameList initializes, in the order every point, every
        ''' section, end point only, at indexes 0, 1 and 2. Reassigning EVERY_POINT afterwards does
        ''' not change element 0, which still holds the old string.
        ''' </summary>
        Public Shared GUI_UPDATE_OPTIONS_LINE() As String = _
            {EVERY_POINT, EVERY_SECTION, END_POINT_ONLY}
        Public Shared UPDATE As String = "Update"
        Public Shared DONT_UPDATE As String = "Don't Update"
        ''' <summary>
        ''' Two entries: index 0 is UPDATE and index 1 is DONT_UPDATE. Both are copied when NameList
        ''' initializes, and it has no TO_SELECT placeholder.
        ''' </summary>
        Public Shared GUI_UPDATE_OPTIONS_PARAMETRIC() As String = _
            {UPDATE, DONT_UPDATE}
        Public Shared SAVE_POINT As String = "Save Point Models"
        ''' <summary>
        ''' Joins the per-user roaming application-data folder returned by Environment.GetFolderPath
        ''' with a fixed subfolder name and a trailing backslash. The trailing separator is what
        ''' lets the temp, settings, recent-file and workspace paths below be built by plain
        ''' concatenation. For a base folder B, APP_TEMP_FOLDER_PATH becomes B, then the subfolder
        ''' name, then "temp\".
        ''' </summary>
        Public Shared APP_FOLDER_PATH As String = _
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Freecorp\"
        ''' <summary>
        ''' Uses the local, non-roaming application-data folder rather than the roaming one used by
        ''' APP_FOLDER_PATH, plus a fixed relative path to an executable. Only the string is built
        ''' here, and nothing in this class checks that the file exists.
        ''' </summary>
        Public Shared FLOTOOLS_EXECUTABLE As String = _
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\evoleap\flotools_multicorp\bin\flotools_multicorp.exe"
        ''' <summary>
        ''' This and the next three paths copy APP_FOLDER_PATH once, at initialization. Reassigning
        ''' APP_FOLDER_PATH later leaves all four pointing under the old folder. The temp, settings
        ''' and workspace values end in a backslash, but APP_RECENTLY_OPENED_PATH names a single
        ''' file.
        ''' </summary>
        Public Shared APP_TEMP_FOLDER_PATH As String = APP_FOLDER_PATH & "temp\"
        Public Shared APP_SETTINGS_FOLDER_PATH As String = APP_FOLDER_PATH & "settings\"
        Public Shared APP_RECENTLY_OPENED_PATH As String = APP_FOLDER_PATH & "recent.xml"
        Public Shared APP_FLOTOOLS_WORKSPACE As String = APP_FOLDER_PATH & "flotools\"
        Public Shared NOT_AVAILIBLE As String = "N/A"
        ''' <summary>
        ''' Placeholder placed at index 0 of FLOW_TYPE_OPTIONS, CORROSION_TYPE_OPTIONS,
        ''' SIMU_ENGINE_OPTIONS and SIMU_TYPE_OPTIONS, so the real choices in those arrays start at
        ''' index 1. It must stay declared above those arrays; otherwise their first element would
        ''' be initialized from Nothing.
        ''' </summary>
        Public Shared TO_SELECT As String = "[Select]"
        Public Shared DATA As String = "Show Data"

        ''' <summary>
        ''' CAL_COMPOSITION_PANEL, CHEM_CALCUALTION_PANEL, CAL_FLOW_PANEL, CAL_FLOW_BTN_TXT and
        ''' CALCULATE further down all hold the same text. An equality test on the text cannot tell
        ''' which of these fields it came from.
        ''' </summary>
        Public Shared CAL_COMPOSITION_PANEL As String = "Calculate"
        Public Shared CAL_THERMOCORP_PANEL As String = "Calculate Thermocorp"
        Public Shared CHEM_CALCUALTION_PANEL As String = "Calculate"
        Public Shared EQUILIBRIA_BTN_TXT As String = "Equilibria"
        Public Shared CAL_FLOW_PANEL As String = "Calculate"
        Public Shared CAL_FLOW_BTN_TXT As String = "Calculate"
        Public Shared SHOW_FLOW_MAP_BTN_TXT As String = "Flow Map"
        Public Shared STOP_FLOWMAP_CALC As String = "Stop Calculation"
        Public Shared ORB_MENU_EXIT As String = "Exit"
        Public Shared BTN_RESET As String = "Reset"
        Public Shared BTN_SAVE As String = "Save"
        Public Shared BTN_SAVE_AS As String = "Save As"
        Public Shared BTN_ABOUT As String = "About"
        Public Shared BTN_REGISTER As String = "Register"
        Public Shared MENU_FILE As String = "File"
        Public Shared MENU_SAVE As String = "Save"
        Public Shared MENU_INFO As String = "Information"
        Public Shared PANEL_INPUT As String = "Case Input"
        Public Shared BTN_NEW As String = "New"
        Public Shared BTN_OPEN As String = "Open"

        Public Shared BTN_USE_DEFAULT_VALUES As String = "Use Default Values"
        ''' <summary>
        ''' The BTN_PH_TYPE_ captions hold the same texts as the OPT_ fields in the composition
        ''' section. They are separate fields, though, so changing a button caption does not change
        ''' the matching pH option, and the other way round.
        ''' </summary>
        Public Shared PANLE_PH As String = "pH Option"
        Public Shared BTN_PH_TYPE_KNOWN_PH As String = "Known pH"
        Public Shared BTN_PH_TYPE_KNOWN_BICARB As String = "Known Bicarbonate"
        Public Shared BTN_PH_TYPE_CONDENSED_WATER As String = "Condensed Water"
        Public Shared BTN_PH_TYPE_KNOWN_ALKALINITY As String = "Known Alkalinity"
        Public Shared PANEL_CHEM As String = "Chemistry"
        Public Shared BTN_BRINE As String = "Brine"
        Public Shared BTN_CONDENSED_WATER As String = "Condensed Water"
        Public Shared PANEL_EFFECTS As String = "Effects"
        Public Shared BTN_GLYCOL As String = "Glycol"
        Public Shared BTN_DROPLET As String = "Droplet"
        Public Shared BTN_INHIBITOR As String = "Inhibitor"
        Public Shared BTN_THERMOCORP As String = "Launch ThermoCorp"
        Public Shared TOPOGRAPHY As String = "Topography"
        ''' <summary>
        ''' Built from TOPOGRAPHY, which is declared on the line above and therefore already set,
        ''' giving "Show Topography". Moving this line above TOPOGRAPHY would leave the text as
        ''' "Show " followed by nothing.
        ''' </summary>
        Public Shared BTN_LINE_TOPOGRAPHY As String = "Show " & TOPOGRAPHY
        Public Shared BTN_LINE_IMPORT As String = "Import"
        Public Shared BTN_LINE_TEMPLATE As String = "Template"
        ''' <summary>
        ''' Uses the same concatenation and yields "Import Line Topography". It takes the value
        ''' TOPOGRAPHY has at initialization; a later change to TOPOGRAPHY does not reach it.
        ''' </summary>
        Public Shared PANEL_LINE_IMPORT As String = "Import Line " & TOPOGRAPHY

        '######################
        '##### Model Names ####
        '######################
        Public Shared MODEL_TYPE_CORROSION_CASE As String = "CorrosionCase"
        ''' <summary>
        ''' Several MODEL_TYPE_ and MODEL_NAME_ pairs hold identical text, as this CorrosionCase
        ''' pair does. Others differ: MODEL_TYPE_PIPELINE is "Line" while MODEL_NAME_PIPELINE is
        ''' "PipeLine". The two families are therefore not interchangeable in general.
        ''' </summary>
        Public Shared MODEL_NAME_CORROSION_CASE As String = "CorrosionCase"
        Public Shared MODEL_TYPE_CHEMISTRY_MODEL As String = "ChemistryModel"
        Public Shared MODEL_NAME_COMPOSITION As String = "Composition"
        Public Shared MODEL_NAME_MICCOMPOSITION As String = "MICComposition"
        Public Shared MODEL_NAME_FREE_COMPOSITION As String = "FreeComposition"
        Public Shared MODEL_NAME_SUPERCORPCHEMISTRY As String = "SupercorpChemistry"
        Public Shared MODEL_TYPE_FLOW_MODEL As String = "FlowModel"
        Public Shared MODEL_NAME_FLOW_MODEL As String = "FlowModel"

        ''' <summary>
        ''' The _DISP fields are texts with spaces, shown to users. The internal names further down
        ''' have no spaces: MODEL_NAME_GAS_LIQUID_MODEL_DISP reads "Gas Water Flow", while
        ''' MODEL_NAME_GAS_LIQUID_MODEL reads "GasLiquidFlow". Mapping between the two needs the
        ''' field pairs, not text manipulation.
        ''' </summary>
        Public Shared MODEL_NAME_SINGLE_PHASE_FLOW_DISP As String = "Water Flow"
        Public Shared MODEL_NAME_GAS_LIQUID_MODEL_DISP As String = "Gas Water Flow"
        Public Shared MODEL_NAME_LIQUID_LIQUID_MODEL_DISP As String = "Oil Water Flow"
        Public Shared MODEL_NAME_THREE_PHASE_FLOW_DISP As String = "Gas Oil Water Flow"
        Public Shared MODEL_NAME_SHELL_WW_FLOW_DISP As String = "Gas Oil Water WW (Shell)"
        Public Shared MODEL_NAME_THREE_PHASE_WW_FLOW_DISP As String = "Gas Oil Water WW Flow"
        Public Shared MODEL_NAME_THREE_PHASE_SHALE_FLOW_DISP As String = "Gas Oil Water Shale Flow"
        Public Shared MODEL_NAME_OIL_WATER_WW_FLOW_DISP As String = "Oil Water WW Flow"
        Public Shared MODEL_NAME_OIL_WATER_WW_PRCI_DISP As String = "Oil Water Flow (PRCI)"
        Public Shared MODEL_NAME_FREE_FLOW_MODEL_DISP As String = "Free Flow"
        Public Shared MODEL_NAME_MULTICORP_DISP As String = "Single Point Corrosion Simulation"
        Public Shared MODEL_NAME_LINE_MODEL_DISP As String = "Corrosion Simulation along Line"
        Public Shared MODEL_NAME_WET_CO2_FLOW_DISP As String = "Wet CO2 Flow"

        ''' <summary>
        ''' These internal names are single words without spaces. TAG_NAME_SINGLE_PHASE_FLOW and the
        ''' other TAG_NAME_ fields near the end of the class copy some of them.
        ''' </summary>
        Public Shared MODEL_NAME_WET_CO2_FLOW As String = "WetCO2Flow"
        Public Shared MODEL_NAME_SINGLE_PHASE_FLOW As String = "SinglePhaseFlow"
        Public Shared MODEL_NAME_FREE_FLOW_MODEL As String = "FreeFlowModel"
        Public Shared MODEL_NAME_GAS_LIQUID_MODEL As String = "GasLiquidFlow"
        Public Shared MODEL_NAME_LIQUID_LIQUID_MODEL As String = "LiquidLiquidFlow"
        Public Shared MODEL_NAME_THREE_PHASE_FLOW As String = "ThreePhaseFlow"
        Public Shared MODEL_NAME_THREE_PHASE_WW_FLOW As String = "ThreePhaseWWFlow"
        Public Shared MODEL_NAME_THREE_PHASE_WW_SHELL_FLOW As String = "ThreePhaseWWShellFlow"
        Public Shared MODEL_NAME_THREE_PHASE_SHALE_FLOW As String = "ThreePhaseShaleFlow"
        Public Shared MODEL_NAME_OIL_WATER_WW_FLOW As String = "OilWaterWWFlow"
        Public Shared MODEL_NAME_OIL_WATER_WW_PRCI As String = "OilWaterWWPRCI"
        Public Shared MODEL_TYPE_CONDENSATION As String = "CondensationModel"
        Public Shared MODEL_NAME_CONDENSATION As String = "CondensationModel"
        Public Shared MODEL_NAME_CO2CONDENSATION As String = "CO2CondensationModel"
        Public Shared MODEL_TYPE_PIPELINE As String = "Line"
        Public Shared MODEL_NAME_PIPELINE As String = "PipeLine"
        Public Shared MODEL_TYPE_PIPESECTION As String = "PipeSection"
        Public Shared MODEL_NAME_PIPESECTION As String = "PipeSection"
        Public Shared MODEL_TYPE_CORROSION_MODEL As String = "CorrosionModel"
        Public Shared MODEL_NAME_CORROSION_MODEL As String = "CorrosionModel"
        Public Shared MODEL_NAME_POINT_MODEL As String = "PointModel"
        Public Shared MODEL_NAME_MULTICORP As String = "MulticorpModel"
        Public Shared MODEL_NAME_FREECORP As String = "FreecorpModel"
        ''' <summary>
        ''' This display text equals TRANSIENT_ANALYSIS, and MODEL_NAME_FREECORP_STEADY_STATE_DISP
        ''' equals STEADY_STATE_ANALYSIS. The two model display names and two entries of
        ''' SIMU_TYPE_OPTIONS therefore compare equal as text while living in separate fields.
        ''' </summary>
        Public Shared MODEL_NAME_FREECORP_DISP As String = "Transient Model"
        Public Shared MODEL_NAME_FREECORP_STEADY_STATE As String = "SteadyStateModel"
        Public Shared MODEL_NAME_FREECORP_STEADY_STATE_DISP As String = "Steady State Model"
        Public Shared MODEL_NAME_LOCALIZED_CORROSION As String = "LocalizedCorrosionModel"
        Public Shared MODEL_NAME_TOPCORP As String = "TopcorpModel"
        Public Shared MODEL_NAME_CO2CORP As String = "CO2CorpModel"
        Public Shared MODEL_NAME_MULTIPLEX_MODEL As String = "MultiplexModel"
        Public Shared MODEL_NAME_LINE_MODEL As String = "LineModel"
        Public Shared MODEL_NAME_BATCH_MODEL As String = "BatchModel"
        Public Shared DISPLAY_NAME_BATCH_MODEL As String = "Parametric Model"
        ''' <summary>
        ''' Unlike most model names, this pair and the result names below contain spaces. They are
        ''' also equal to each other.
        ''' </summary>
        Public Shared MODEL_TYPE_CORROSION_RESULT As String = "Corrosion Result"
        Public Shared MODEL_NAME_CORROSION_RESULT As String = "Corrosion Result"
        Public Shared MODEL_NAME_SINGLE_POINT_MODEL_RESULT As String = "Single Point Model Result"
        Public Shared MODEL_NAME_FREECORP_MODEL_RESULT As String = "FreecorpModelResult"
        Public Shared MODEL_NAME_MULTIPLEX_MODEL_RESULT As String = "Multiplex Model Result"
        Public Shared MODEL_NAME_STEADYSTATE_MODEL_RESULT As String = "SteadyState Model Result"
        Public Shared MODEL_TYPE_POURBAIX_MODEL As String = "PourbaixModel"
        Public Shared MODEL_TYPE_SLICE_MODEL As String = "SliceModel"
        Public Shared MODEL_TYPE_THERMOCORP_MODEL As String = "ThermocorpModel"
        Public Shared MODEL_NAME_THERMOCORP_MODEL As String = "ThermocorpModel"
        Public Shared MODEL_NAME_POURBAIX_MODEL As String = "PourbaixModel"
        Public Shared MODEL_NAME_SLICE_MODEL As String = "SliceModel"



        '######################
        '##### Flow type    ####
        '######################
        Public Shared FLOW_TYPE As String = "Flow Type"
        ''' <summary>
        ''' Twelve entries. Index 0 is TO_SELECT and indexes 1 to 11 are flow display names, in an
        ''' order that differs from their declaration order: index 2 is the oil-water flow and index
        ''' 3 the gas-water flow. Code that works by position depends on this order. The glass-cell
        ''' display name is declared further down and is not in this list.
        ''' </summary>
        Public Shared FLOW_TYPE_OPTIONS() As String = {TO_SELECT, MODEL_NAME_SINGLE_PHASE_FLOW_DISP, _
                                                        MODEL_NAME_LIQUID_LIQUID_MODEL_DISP, _
                                                        MODEL_NAME_GAS_LIQUID_MODEL_DISP, _
                                                        MODEL_NAME_THREE_PHASE_FLOW_DISP, _
                                                        MODEL_NAME_OIL_WATER_WW_FLOW_DISP, _
                                                        MODEL_NAME_THREE_PHASE_WW_FLOW_DISP, _
                                                        MODEL_NAME_WET_CO2_FLOW_DISP, _
                                                        MODEL_NAME_FREE_FLOW_MODEL_DISP, _
                                                        MODEL_NAME_SHELL_WW_FLOW_DISP, _
                                                        MODEL_NAME_OIL_WATER_WW_PRCI_DISP, _
                                                        MODEL_NAME_THREE_PHASE_SHALE_FLOW_DISP _
                                                        }

        '########################################################################################
        '#################### Process names, including the active processes #####################
        '########################################################################################
        ' These Improcess refer to the process panel in main form for Freecorp 2.3
        ' Set Composition, Set Flow Model, Set Line, and Set Condensation are active, which allow user to enter input value and run the corresponding models
        ' Simulation summarizes the simulation type, input models, running mode, and output options
        ' Post processing is presenting simulation results in a graph, in which user could select to output different data to different y-axis and x-axis, 
        ' as well as different display format such as line and scatter. User is able to add, remove, and unselect data for plotting
        Public Const PROCESS_SET_GENERAL_INPUT As String = "Set General Input"
        ''' <summary>
        ''' These seven are Const, unlike the Shared fields around them. They cannot be reassigned
        ''' and can serve as Select Case labels or attribute arguments. Another assembly compiled
        ''' against them embeds the value, so changing one requires recompiling such callers.
        ''' </summary>
        Public Const PROCESS_SET_COMPOSITION As String = "Set Composition"
        Public Const PROCESS_SET_FLOW_MODEL As String = "Set Flow Model"
        Public Const PROCESS_SET_PIPELINE_MODEL As String = "Set Line"
        Public Const PROCESS_SET_CONDENSATION As String = "Set Condensation"
        Public Const PROCESS_SIMULATION As String = "Set Simulation"
        Public Const PROCESS_POST_PROCESSING As String = "Post Processing"

        '##############################
        '######### Tab names #############
        ' This part make the design can be easily replaced by other design style in future
        '##############################
        Public Shared TABNAME_FILE As String = "File"
        ''' <summary>
        ''' TABNAME_MAIN copies TABNAME_FILE, which is already set on the line above, so both read
        ''' "File". Reassigning TABNAME_FILE later leaves TABNAME_MAIN with the old text.
        ''' </summary>
        Public Shared TABNAME_START As String = "Home"
        Public Shared TABNAME_MAIN As String = TABNAME_FILE
        Public Shared TABNAME_CORROSIONCASE As String = "General Input"
        ''' <summary>
        ''' The composition tab title is copied from MODEL_NAME_COMPOSITION, so the tab shows the
        ''' internal model name rather than a separate display text.
        ''' </summary>
        Public Shared TABNAME_COMPOSITION As String = MODEL_NAME_COMPOSITION
        Public Shared TABNAME_FLOW_MODEL As String = "Flow"
        Public Shared TABNAME_FLOW_MAP As String = "Flow Map"
        Public Shared TABNAME_CONDENSATION As String = "Condensation"
        Public Shared TABNAME_PIPELINE As String = "Line"
        Public Shared TABNAME_SIMULATION As String = "Simulation"
        Public Shared TABNAME_LOCALIZED_CORROSION_SIMULATION As String = "Localized Corrosion Simulation"
        Public Shared TABNAME_POURBAIX As String = "Pourbaix"
        Public Shared TABNAME_SLICE As String = "Slice"

        '######################################
        '##### Corrosion Case ####
        '######################################
        Public Shared TEMPERATURE As String = "Temperature"
        Public Shared TOTAL_PRESSURE As String = "Total Pressure"
        Public Shared CORROSION_TYPE As String = "Corrosion Type"
        Public Shared SELECT_CORROSION_TYPE As String = "[Select Corrosion Type]"
        Public Shared BLC_CORROSION As String = "BLC"
        Public Shared TLC_CORROSION As String = "TLC"
        Public Shared CO2_CORROSION As String = "Dense Phase CO2"
        Public Shared MIC_CORROSION As String = "MIC"
        Public Shared CASE_LANGUAGE As String = "Language"
        Public Shared SIMULATION_ENGINE As String = "Simulation Engine"
        ''' <summary>
        ''' Five entries: index 0 is the TO_SELECT placeholder, and indexes 1 to 4 are BLC, TLC, the
        ''' dense-phase CO2 type and MIC. SELECT_CORROSION_TYPE above is a different placeholder
        ''' text and is not part of this array.
        ''' </summary>
        Public Shared CORROSION_TYPE_OPTIONS() As String = _
            {TO_SELECT, BLC_CORROSION, TLC_CORROSION, CO2_CORROSION, MIC_CORROSION}

        Public Shared STEEL_TYPE As String = "Steel Type"
        ''' <summary>
        ''' Four entries written inline rather than through named fields. The first two include
        ''' trailing spaces, which are part of the values, so an exact comparison against them must
        ''' include those spaces.
        ''' </summary>
        Public Shared STEEL_TYPE_OPTIONS() As String = _
            {"T-M low carbon steel  ", "T-M low carbon steel with 3% Ni ", "F-P carbon steel", "F-P carbon steel with 1% Cz"}
        Public Shared SINGLE_RUN As String = "Point Model"
        Public Shared BATCH_RUN As String = "Parametric Run"
        Public Shared LINE_RUN As String = "Line Run"
        Public Shared RANDOM_RUN As String = "Random Run"
        Public Shared CBR_RUN As String = "CBR Run"
        ''' <summary>
        ''' Both product labels end with a trademark sign, which is part of the string. A comparison
        ''' against the text without that sign does not match. FREECORP also feeds Application.Name
        ''' and the start of FORM_ABOUT_DESCRIPTION.
        ''' </summary>
        Public Shared FREECORP As String = "FREECORP™"
        Public Shared MULTICORP As String = "MULTICORP™"
        Public Shared STEADY_STATE_ANALYSIS As String = "Steady State Model"
        Public Shared TRANSIENT_ANALYSIS As String = "Transient Model"
        ''' <summary>
        ''' Three entries: index 0 is TO_SELECT, index 1 is MULTICORP and index 2 is FREECORP. Both
        ''' names are copied with their trademark sign.
        ''' </summary>
        Public Shared SIMU_ENGINE_OPTIONS() As String = {TO_SELECT, MULTICORP, FREECORP}
        ''' <summary>
        ''' Six entries, starting with TO_SELECT. RANDOM_RUN and CBR_RUN are declared above but are
        ''' not part of this list. STEADY_STATE_ANALYSIS and TRANSIENT_ANALYSIS share their text
        ''' with the FREECORP steady-state and transient display names.
        ''' </summary>
        Public Shared SIMU_TYPE_OPTIONS() As String = {TO_SELECT, SINGLE_RUN, BATCH_RUN, LINE_RUN, STEADY_STATE_ANALYSIS, TRANSIENT_ANALYSIS}

        '####################################
        '#####  Corrosion Case -> Flow Model ####
        '####################################
        Public Shared PIPE_DIAMETER As String = "Pipe Diameter"
        Public Shared PIPE_INCLINATION As String = "Pipe Inclination"
        Public Shared SUPERFICIAL_VELOCITY As String = "Superficial Velocity"
        Public Shared SUPERFICIAL_GAS_VELOCITY As String = "Superficial Gas Velocity"
        Public Shared SUPERFICIAL_WATER_VELOCITY As String = "Superficial Water Velocity"
        Public Shared SUPERFICIAL_OIL_VELOCITY As String = "Superficial Oil Velocity"
        Public Shared OIL_FLOW_RATE As String = "Oil Flow Rate"
        Public Shared VELOCITY_INPUT_TYPE As String = "Velocity Input Type"
        ''' <summary>
        ''' These small option arrays have no TO_SELECT entry, so index 0 is already a real choice.
        ''' WATER_PROPERTIES_INPUT_OPTIONS and GAS_PROPERTIES_INPUT_OPTIONS hold equal texts but are
        ''' separate arrays, so editing an element of one leaves the other unchanged.
        ''' </summary>
        Public Shared VELOCITY_INPUT_TYPE_OPTIONS() As String = {"Oil-Water Input", "Mixture Input"}
        Public Shared WATER_PROPERTIES_INPUT As String = "Water Properties Input"
        Public Shared WATER_PROPERTIES_INPUT_OPTIONS() As String = {"Input", "Calculate"}
        Public Shared INPUT_TYPE As String = "Input Type"
        Public Shared INPUT_TYPE_OPTIONS() As String = {"Velocity", "Flow Rate"}
        Public Shared GAS_PROPERTIES_INPUT As String = "Gas Properties Input"
        Public Shared GAS_PROPERTIES_INPUT_OPTIONS() As String = {"Input", "Calculate"}
        Public Shared MIXTURE_VELOCITY As String = "Mixture Velocity"
        Public Shared MIXTURE_FLOW_RATE As String = "Mixture Flow Rate"
        Public Shared WATER_CUT As String = "Water Cut"

        Public Shared FLOW_PROPERTIES As String = "Flow Properties"
        ''' <summary>
        ''' These property group names are Const, while FLOW_PROPERTIES just above is a writable
        ''' Shared field. They cannot be reassigned at run time and can serve as Select Case labels.
        ''' </summary>
        Public Const WATER_PROPERTIES As String = "Water Properties"
        Public Const OIL_PROPERTIES As String = "Oil Properties"
        Public Const GAS_PROPERTIES As String = "Gas Properties"
        Public Const MIXTURE_PROPERTIES As String = "Mixture Properties"
        Public Const INVERSION_INPUT As String = "Inversion Point Input"

        Public Shared OIL_WATER_OUTPUT As String = "Oil Water Output"
        Public Shared THREE_PHASE_OUTPUT As String = "Three Phase Output"
        Public Shared GAS_LIQUID_OUTPUT As String = "Gas Water Output"
        Public Shared FLOW_OUTPUT As String = "Flow Output"
        Public Shared ADVANCED_FLOW_OUTPUT As String = "Advanced Flow Output"

        Public Shared PIPE_DATA As String = "Pipe data"
        Public Shared PARAMETER_GROUP As String = "ParamGroup"
        Public Shared PARAMETER_TABLE As String = "ParamTable"
        Public Shared PARAMETER_ROW As String = "ParamRow"
        Public Shared PARAMETER_GROUP_REF As String = "ParamGroupRef"
        Public Shared LIQUID_TYPE As String = "Liquid Type"
        Public Shared LIQUID_TYPE_OPTIONS() As String = {"Generic", "Type2"}
        Public Shared WATER_DENSITY As String = "Water Density"
        Public Shared WETTING_FACTOR As String = "Wetting Factor"
        Public Shared WATER_FLOW_RATE As String = "Water Flow Rate"
        Public Shared WATER_VISCOSITY As String = "Water Viscosity"

        Public Shared OIL_TYPE As String = "Oil Type"
        Public Shared OIL_TYPE_OPTIONS() As String = {"Crude Oil", "Condensate", "Refined Oil"}
        Public Shared OIL_DENSITY As String = "Oil Density"
        Public Shared OIL_VISCOSITY As String = "Oil Viscosity"
        Public Shared OIL_HEAT_CAPACITY As String = "Oil Heat Capacity"
        Public Shared CONTACT_ANGLE As String = "Contact Angle"
        Public Shared WETTABILITY_INPUT_OPTIONS() As String = {"Hydrophilic", "Hydrophobic"}


        Public Shared MIXTURE_DENSITY As String = "Mixture Density"
        Public Shared MIXTURE_VISCOSITY As String = "Mixture Viscosity"
        Public Shared GAS_DENSITY As String = "Gas Density"
        Public Shared GAS_FLOW_RATE As String = "Gas Flow Rate"
        Public Shared GAS_VISCOSITY As String = "Gas Viscosity"
        Public Shared GAS_LIQUID_SURFACE_TENSION As String = "Gas-Liquid Surface Tension"
        Public Shared GAS_OIL_SURFACE_TENSION As String = "Gas Oil Surface Tension"
        Public Shared OIL_WATER_INTERFACIAL_TENSION As String = "Oil Water Interfacial Tension"
        Public Shared OIL_WATER_INVERSION_POINT As String = "Oil Water Inversion Point"
        Public Shared EMULSION_VISCOSITY_CALCULATION As String = "Emulsion Viscosity Calculation"
        Public Shared PRESSURE_DROPRISE_UPSTREAM As String = "Pressure Drop/Rise Upstream the Line"
        ''' <summary>
        ''' Declared with "As String()" after the name, which gives the same array type as the "()"
        ''' placed on the name elsewhere in this class. The two entries sit at indexes 0 and 1.
        ''' </summary>
        Public Shared PRESSURE_DROPRISE_OPTIONS As String() = {"Dissmiss", "Input"}
        Public Shared PRESSURE_DROPRISE_VALUE As String = "Pressure Drop/Rise"

        Public Shared PRESSURE_GRADIENT As String = "Pressure Gradient"
        Public Shared RELATIVE_LIQUID_LAYER_HEIGHT As String = "Relative Liquid Layer Height"
        Public Shared LIQUID_WETTED_PERIMETER As String = "Liquid Wetted Perimeter"
        Public Shared INTERFACIAL_SHEAR_STRESS As String = "Interfacial Gas-Liquid Shear Stress"
        Public Shared INTERFACIAL_PERIMETER As String = "Interfacial Gas-Liquid Perimeter"
        Public Shared LIQUID_FILM_HOLDUP As String = "Liquid Film Holdup"
        Public Shared RELATIVE_LIQUID_FILM_HEIGHT As String = "Relative Liquid Film Height"
        Public Shared WSS_IN_LIQUID_FILM As String = "Wall Shear Stress in Liquid Film"
        Public Shared WSS_IN_SLUG_CYLINDER As String = "Wall Shear Stress in Slug Cylinder"
        Public Shared TOTAL_DISSOLVED_SOLIDS As String = "Total Dissolved Solids"

        Public Shared SINGLE_WALL_SHEAR As String = "Wall Shear Stress"
        Public Shared LIQUID_FILM_THICKNESS As String = "Liquid Film Thickness"
        Public Shared LIQUID_FILM_VELOCITY As String = "In-Situ Liquid Film Velocity"
        Public Shared LIQUID_SLUG_VELOCITY As String = "In-Situ Liquid Slug Cylinder Velocity"
        Public Shared LIQUID_SLUG_HOLDUP As String = "Liquid Slug Cylinder Holdup"

        Public Shared WSS_IN_WATER_LAYER As String = "Wall-shear Stress in Water layer"
        Public Shared WATER_LAYER_THICKNESS As String = "Water Layer Thickness"
        Public Shared LIQUID_HOLDUP As String = "Liquid Holdup"
        Public Shared WATER_HOLDUP As String = "Water Holdup"
        Public Shared CRITICAL_MIXTURE_VELOCITY As String = "Critical Mixture Velocity"
        Public Shared CRITICAL_MIXTURE_FLOW_RATE As String = "Critical Mixture Flow Rate"
        Public Shared FLOW_PATTERN As String = "Flow Pattern"
        Public Shared WETTING_PHASE As String = "Wetting Phase"
        Public Shared PHASE_WETTING_MECHANISM As String = "Phase Wetting Mechanism"
        Public Shared ENTRAINMENT_FACTOR As String = "Entrainment Factor"
        Public Shared PRESSURE_DROP As String = "Pressure Drop"
        Public Shared WATER_LAYER_VELOCITY As String = "In-Situ Water Layer Velocity"
        Public Shared MIXTURE_LAYER_VELOCITY As String = "In-Situ Mixture Layer Velocity"
        Public Shared OIL_LAYER_VELOCITY As String = "In-Situ Oil Layer Velocity"
        Public Shared GAS_LAYER_VELOCITY As String = "In-Situ Gas Velocity"
        Public Shared MIXTURE_LAYER_THICKNESS As String = "Mixture Layer Thickness"

        Public Shared SLUG_FREQUENCY As String = "Slug Frequency"
        Public Shared ENTRAINMENT_FRACTION As String = "Entrainment Fraction"
        Public Shared HYDRAULIC_LIQUID_DIAMETER As String = "Hydraulic Liquid Layer Diameter"
        Public Shared RELATIVE_SLUG_LENGTH As String = "Relative Slug Length"

        Public Shared DROPLET_FACTOR As String = "Droplet Factor"
        Public Shared DROPLET_CALCULATION_TYPE As String = "Droplet Calculation Type"
        ''' <summary>
        ''' Two entries at indexes 0 and 1. Like the other option arrays without TO_SELECT, it has
        ''' no placeholder.
        ''' </summary>
        Public Shared DROPLET_CALCULATION_OPTIONS As String() = {"Hinze", "ZALBEMEX WWIII"}

        ''' <summary>
        ''' KEYWORD_STRATIFIED occurs inside FLOW_PATTERN_STRATIFIED,
        ''' FLOW_PATTERN_STRATIFIED_SMOOTH, FLOW_PATTERN_STRATIFIED_WAVY and T1, so a Contains test
        ''' with it matches all of them. KEYWORD_WATER likewise occurs inside many water-related
        ''' labels.
        ''' </summary>
        Public Shared KEYWORD_STRATIFIED As String = "Stratified"
        Public Shared KEYWORD_WATER As String = "Water"

        Public Shared FLOW_PATTERN_SINGLE_PHASE As String = "Single Phase Flow"
        Public Shared FLOW_PATTERN_STRATIFIED As String = "Stratified Flow"
        Public Shared FLOW_PATTERN_DISPERSED As String = "Dispersed Flow"
        Public Shared FLOW_PATTERN_SLUG As String = "Slug/Intermittent Flow"
        Public Shared FLOW_PATTERN_ANNULAR As String = "Annular Flow"
        Public Shared FLOW_PATTERN_WATER_IN_OIL_DISPERSED As String = "Water-in-Oil Dispersed Flow"
        Public Shared FLOW_PATTERN_WATER_IN_OIL_SEMI_DISPERSED As String = "Water-in-Oil Semi-Dispersed Flow"
        Public Shared FLOW_PATTERN_WATER_IN_OIL_CHURN As String = "Water-in-Oil Churn Flow"
        Public Shared FLOW_PATTERN_OIL_IN_WATER_DISPERSED As String = "Oil-in-Water Dispersed Flow"
        Public Shared FLOW_PATTERN_OIL_IN_WATER_SEMI_DISPERSED As String = "Oil-in-Water Semi-Dispersed Flow"
        Public Shared FLOW_PATTERN_OIL_IN_WATER_CHURN As String = "Oil-in-Water Churn Flow"
        Public Shared FLOW_PATTERN_DISPERSED_BUBBLE As String = "Dispersed Bubble Flow"
        Public Shared FLOW_PATTERN_STRATIFIED_SMOOTH As String = "Stratified-Smooth Flow"
        Public Shared FLOW_PATTERN_STRATIFIED_WAVY As String = "Stratified-Wavy Flow"
        Public Shared FLOW_PATTERN_ANNULAR_MIST As String = "Annular-Mist Flow"
        Public Shared FLOW_PATTERN_BUBBLE As String = "Bubble Flow"
        Public Shared FLOW_PATTERN_INTERMITTENT As String = "Intermittent/Slug Flow"

        Public Shared WATER_ACCUMULATION As String = "Water Accumulation at Low Points"

        ''' <summary>
        ''' Six of the flow pattern texts above, in this order. The stratified patterns come first
        ''' and bubble comes last. Single-phase, plain stratified, dispersed, slug, annular and the
        ''' oil/water dispersion patterns are declared but not included.
        ''' </summary>
        Public Shared FLOW_PATTERN_OPTIONS() As String = _
            {FLOW_PATTERN_STRATIFIED_SMOOTH, _
             FLOW_PATTERN_STRATIFIED_WAVY, _
             FLOW_PATTERN_INTERMITTENT, _
             FLOW_PATTERN_ANNULAR_MIST, _
             FLOW_PATTERN_DISPERSED_BUBBLE, _
             FLOW_PATTERN_BUBBLE}

        Public Shared WATER_SPEC_NACL As String = "NaCl"
        Public Shared WATER_SPEC_O2 As String = "O2"

        Public Shared PHASE_WETTING_WATERWETTING As String = "Water Wetting"
        Public Shared PHASE_WETTING_OILWETTING As String = "Oil Wetting"
        Public Shared PHASE_WETTING_MODERATE_WATERWETTING As String = "Moderate Water Wetting"
        Public Shared PW_MECHANISM_WATER_CONTINUOUS As String = "Water as Continuous Phase"
        Public Shared PW_MECHANISM_WATER_ACCUMULATION As String = "Water Accumulates at Low Spots"
        Public Shared PW_MECHANISM_DROPLET_SCALE As String = "Water droplets are excessively large"
        Public Shared PW_MECHANISM_LAMINAR_FLOW As String = "Liquid Flow is not Turbulent"
        Public Shared PW_MECHANISM_FILM_THINNING As String = "Liquid Film Too Thin for Dispersed Droplets"
        Public Shared PW_MECHANISM_BOTTOM_COALESCENCE As String = "Droplet Coalescence at the Pipe Bottom"
        Public Shared PW_MECHANISM_DROPLET_DEPOSITION As String = "Droplet Deposition"
        Public Shared PW_MECHANISM_DROPLET_ENTRAINMENT As String = "Droplet Entrainment"
        Public Shared PW_MECHANISM_DROPLET_REENTRAINMENT As String = "Droplet Re-entrainment"

        Public Shared MATERIAL_TYPE As String = "Surface Roughness"
        Public Shared MATERIAL_TYPE_SMOOTH As String = "Smooth"
        Public Shared MATERIAL_TYPE_PVC_ARYLIC As String = "PVC/Acrylic (e=1.5µm)"
        Public Shared MATERIAL_TYPE_STEEL_NEW As String = "Steel New (e=45µm)"
        Public Shared MATERIAL_TYPE_STEEL_LIGHT_RUST As String = "Steel Light Rust (e=300µm)"
        Public Shared MATERIAL_TYPE_STEEL_RUSTY As String = "Steel Rusty (e=2mm)"
        ''' <summary>
        ''' Five entries, from MATERIAL_TYPE_SMOOTH at index 0 through MATERIAL_TYPE_STEEL_RUSTY at
        ''' index 4. The roughness figures inside the texts are only part of the labels; no number
        ''' is kept separately here.
        ''' </summary>
        Public Shared MATERIAL_TYPE_OPTIONS() As String = _
            {MATERIAL_TYPE_SMOOTH, MATERIAL_TYPE_PVC_ARYLIC, _
             MATERIAL_TYPE_STEEL_NEW, MATERIAL_TYPE_STEEL_LIGHT_RUST, _
             MATERIAL_TYPE_STEEL_RUSTY}

        Public Shared LIQUID_LAYER_VELOCITY As String = "In-Situ Liquid Layer Velocity"
        Public Shared WSS_IN_LIQUID_LAYER As String = "Wall Shear Stress in Liquid Layer"
        Public Shared DROPLET_DEPOSITION_RATE As String = "Rate of Droplet Deposition"
        Public Shared WATER_CONCENTRATION_BOTTOM As String = "Water Concentration at Pipe Bottom"
        Public Shared MAXIMUM_DROPLET_SIZE As String = "Maximum Droplet Size"
        Public Shared CRITICAL_DROPLET_SIZE As String = "Critical Droplet Size"
        Public Shared DEFORMATION_DROPLET_SIZE As String = "Deformation Droplet Size"
        Public Shared LIFT_DROPLET_SIZE As String = "Re-entrainment Droplet Size"
        Public Shared CRITICAL_MIXTURE_VELOCITY_DROPLET_ENTRAINMENT As String = "Critical Mixture Velocity Droplet Entrainment"
        Public Shared CRITICAL_MIXTURE_VELOCITY_DROPLET_DEFORMATION As String = "Critical Mixture Velocity Droplet Deformation"
        Public Shared CRITICAL_MIXTURE_VELOCITY_DROPLET_REENTRAINMENT As String = "Critical Mixture Velocity Droplet Re-entrainment"
        Public Shared CRITICAL_MIXTURE_VELOCITY_DROPLET_CONCENTRATION As String = "Critical Mixture Velocity Droplet Concentration"


        '################################
        '#####  Corrosion Case -> Composition ####
        '###############################
        Public Shared EMPTY_SPECS_LIST() As String = {}
        Public Shared PH_TYPE As String = "pH Calculation"
        Public Shared OPT_PH_KNOWN As String = "Known pH"
        Public Shared OPT_BICARB_KNOWN As String = "Known Bicarbonate"
        Public Shared OPT_ALKALINITY_KNOWN As String = "Known Alkalinity"
        Public Shared OPT_CONDENSED_WATER As String = "Condensed Water"
        ''' <summary>
        ''' Holds three of the four OPT_ texts, in the order known pH, known alkalinity, condensed
        ''' water. OPT_BICARB_KNOWN is declared above but is not in this array.
        ''' </summary>
        Public Shared PH_TYPE_OPTIONS() As String = {OPT_PH_KNOWN, OPT_ALKALINITY_KNOWN, OPT_CONDENSED_WATER}
        ''' <summary>
        ''' Three entries, from index 0 for the lowest level to index 2 for the highest.
        ''' </summary>
        Public Shared AGGRESSION_LEVEL_OPTIONS() As String = {"Low", "Medium", "High"}

        Public Shared SHOW_LESS As String = "Show Less"
        Public Shared H2S_GAS_CONTENT As String = "H2S Gas Content"
        Public Shared CO2_GAS_CONTENT As String = "CO2 Gas Content"
        Public Shared N2_GAS_CONTENT As String = "N2 Gas Content"
        Public Shared PH As String = "pH"
        Public Shared H2O_GAS_CONTENT As String = "H2O Gas Content"
        Public Shared HAC_GAS_CONTENT As String = "HAc Gas Content"
        Public Shared CH4_GAS_CONTENT As String = "CH4 Gas Content"
        Public Shared C2H6_GAS_CONTENT As String = "C2H6 Gas Content"
        Public Shared C3H8_GAS_CONTENT As String = "C3H8 Gas Content"
        Public Shared C4H10_GAS_CONTENT As String = "C4H10 Gas Content"
        Public Shared C5H12_GAS_CONTENT As String = "C5H12 Gas Content"
        Public Shared C6H14_GAS_CONTENT As String = "C6H14 Gas Content"
        Public Shared C7H16_GAS_CONTENT As String = "C7H16 Gas Content"
        Public Shared C8H18_GAS_CONTENT As String = "C8H18 Gas Content"
        Public Shared MEG_GAS_CONTENT As String = "MEG Gas Content"
        Public Shared IONIC_STRENGTH As String = "Ionic Strength"
        Public Shared ALKALINITY As String = "Alkalinity"

        Public Shared WATER_SPEC_H As String = "H+"
        Public Shared WATER_SPEC_OH As String = "OH-"
        Public Shared WATER_SPEC_CO2 As String = "CO2"
        Public Shared WATER_SPEC_H2CO3 As String = "H2CO3"
        Public Shared WATER_SPEC_HCO3 As String = "HCO3-"
        Public Shared WATER_SPEC_CO3 As String = "CO32-"
        Public Shared WATER_SPEC_FE2 As String = "Fe2+"
        Public Shared WATER_SPEC_HAC As String = "HAc"
        Public Shared WATER_SPEC_AC As String = "Ac-"
        Public Shared WATER_SPEC_H2S As String = "H2S"
        Public Shared WATER_SPEC_HS As String = "HS-"
        Public Shared WATER_SPEC_S2 As String = "S2-"
        Public Shared WATER_SPEC_NA As String = "Na+"
        Public Shared WATER_SPEC_Cl As String = "Cl-"
        Public Shared WATER_SPEC_CA2 As String = "Ca2+"
        Public Shared WATER_SPEC_BA As String = "Ba2+"
        Public Shared WATER_SPEC_K As String = "K+"
        Public Shared WATER_SPEC_SO4 As String = "SO42-"
        Public Shared WATER_SPEC_Mg As String = "Mg2+"
        Public Shared WATER_SPEC_SR As String = "Sr2+"
        Public Shared WATER_SPEC_HAC_AC As String = "Total HAc+Ac"
        Public Shared WATER_SPEC_H2S_HS_S As String = "H2S+HS+S"
        Public Shared WATER_SPEC_H2O As String = "H2O"
        Public Shared WATER_SPEC_X As String = "Species X"

        Public Shared WATER_SPECS As String = "WaterSpecies"
        ''' <summary>
        ''' Twenty species, copied from the WATER_SPEC_ fields above at initialization.
        ''' WATER_SPEC_NACL, WATER_SPEC_O2, the two totals WATER_SPEC_HAC_AC and
        ''' WATER_SPEC_H2S_HS_S, WATER_SPEC_H2O and WATER_SPEC_X are declared but not in the list.
        ''' </summary>
        Public Shared WATER_SPECS_LIST() As String = {WATER_SPEC_H, WATER_SPEC_OH, _
                                                     WATER_SPEC_CO2, WATER_SPEC_H2CO3, _
                                                     WATER_SPEC_HCO3, WATER_SPEC_CO3, _
                                                     WATER_SPEC_FE2, WATER_SPEC_HAC, _
                                                     WATER_SPEC_AC, WATER_SPEC_H2S, WATER_SPEC_HS, WATER_SPEC_S2, _
                                                     WATER_SPEC_NA, WATER_SPEC_Cl, WATER_SPEC_CA2, _
                                                     WATER_SPEC_BA, WATER_SPEC_K, WATER_SPEC_SO4, WATER_SPEC_Mg, WATER_SPEC_SR}
        ''' <summary>
        ''' Also a zero-length array, not Nothing, so its Length is 0.
        ''' </summary>
        Public Shared WATER_LIQUID_EQUILIBRIUM() As String = {}


        Public Shared GROUP_WATER_SPECIES As String = "Aqueous Species"
        Public Shared GROUP_WATER_PROPERTIES As String = "Water properties"
        Public Shared GROUP_PH As String = "pH"
        Public Shared GROUP_HAc As String = "HAc Species"
        Public Shared GROUP_H2S As String = "H2S Species"
        Public Shared GROUP_CO2S_PEC As String = "CO2 Species"
        Public Shared GROUP_OTHER_BRINE As String = "Other Brine Species"

        Public Shared FECO3_SATURATION_LEVEL As String = "FeCO3 Saturation Level"
        Public Shared CACO3_SATURATION_LEVEL As String = "CaCO3 Saturation Level"
        Public Shared CASO4_SATURATION_LEVEL As String = "CaSO4 Saturation Level"
        Public Shared FES_SATURATION_LEVEL As String = "FeS Saturation Level"
        Public Shared AGGRESSION_LEVEL As String = "Aggression Level"
        Public Shared CO2_GAS_CONTENT_THERMOCORP As String = "CO2 Gas Content(Thermocorp)"
        Public Shared H2S_GAS_CONTENT_THERMOCORP As String = "H2S Gas Content(Thermocorp)"
        ''' <summary>
        ''' FE2PLUS holds the same text as WATER_SPEC_FE2 but is a separate field. SLICE_PARAMETERS
        ''' copies this one.
        ''' </summary>
        Public Shared FE2PLUS As String = "Fe2+"
        Public Shared FE3PLUS As String = "Fe3+"
        Public Shared MAX_POTENTIAL As String = "Maximum Potential"
        Public Shared MIN_POTENTIAL As String = "Minimum Potential"
        Public Shared POTENTIAL As String = "Potential"
        Public Shared MAX_PH As String = "Maximum pH"
        Public Shared MIN_PH As String = "Minimum pH"
        Public Shared PH_THERMOCORP As String = "pH(Thermocorp)"
        Public Shared PYRRHOTITE As String = "Pyrrhotite"
        Public Shared GREIGITE As String = "Greigite"
        Public Shared PYRITE As String = "Pyrite"

        Public Shared Y_AXIS_PARAMETER As String = "Y Axis Parameter"
        Public Shared X_AXIS_PARAMETER As String = "X Axis Parameter"
        ''' <summary>
        ''' These four limit labels begin with a space, which is part of the value. Likewise
        ''' SECTION_NAME below differs from PIPESECTION_NAME only by a leading space, so the two do
        ''' not compare equal.
        ''' </summary>
        Public Shared Y_AXIS_UPPER_LIMIT As String = " Y Upper Limit"
        Public Shared Y_AXIS_LOWER_LIMIT As String = " Y Lower Limit"
        Public Shared X_AXIS_UPPER_LIMIT As String = " X Upper Limit"
        Public Shared X_AXIS_LOWER_LIMIT As String = " X Lower Limit"
        ''' <summary>
        ''' Seven labels copied from fields declared above, so each element is set at
        ''' initialization. Reassigning TEMPERATURE or POTENTIAL later does not change this array.
        ''' </summary>
        Public Shared SLICE_PARAMETERS() As String = {TEMPERATURE, FE2PLUS, FE3PLUS, CO2_GAS_CONTENT, H2S_GAS_CONTENT, PH, POTENTIAL}

        '######################################################
        '##### Corrosion Case -> Corrosion Rate -> Topography ####
        '######################################################
        Public Shared ENVIRONMENT_TYPE As String = "Environment Type"
        ''' <summary>
        ''' Three entries. ENV_WATER, ENV_SOIL and ENV_AIR take their text by position, so the array
        ''' needs at least three elements; with fewer, NameList initialization fails with an index
        ''' error. Editing a label here also changes the matching ENV_ field, and reordering the
        ''' array changes which text each one gets.
        ''' </summary>
        Public Shared ENVIRONMENT_TYPE_OPTIONS() As String = {"Sea", "River", "Air"}
        ' The surroundings by option position, as HeatLossModel reads the option (0 water, 1 soil, 2 air).
        Public Shared ENV_WATER As String = ENVIRONMENT_TYPE_OPTIONS(0)
        Public Shared ENV_SOIL As String = ENVIRONMENT_TYPE_OPTIONS(1)
        Public Shared ENV_AIR As String = ENVIRONMENT_TYPE_OPTIONS(2)
        Public Shared MEG_DEG As String = "MEG at bottom of line"
        Public Shared OUTSIDE_TEMPERATURE As String = "Outside Temperature"
        Public Shared CURRENT_WIND_VELOCITY As String = "Current/Wind Velocity"
        Public Shared BURIAL_RATIO As String = "Burial ratio"
        Public Shared SOIL_THICKNESS As String = "Soil Thickness"
        Public Shared SOIL_CONDUCTIVITY As String = "Soil Conductivity"
        Public Shared SECTION_DIAMETER As String = "Section Diameter"
        ''' <summary>
        ''' The leading space is part of this value, so it does not equal PIPESECTION_NAME in an
        ''' exact comparison.
        ''' </summary>
        Public Shared SECTION_NAME As String = " Section Name"
        Public Shared SECTION_POINT As String = " Section Point"
        Public Shared PIPE_CONDUCTIVITY As String = "Pipe Conductivity"
        Public Shared PIPE_THICKNESS As String = "Pipe Thickness"
        Public Shared PIPE_ROUGHNESS As String = "Pipe Roughness"
        Public Shared INSULATION As String = "Insulation"
        Public Shared INSULATION_LAYER As String = "Insulation Layer"
        Public Shared INSULATION_TYPE As String = "Insulation Type"
        Public Shared INSULATION_TYPE_OPTIONS() As String = {"Coating", "Concrete"}
        Public Shared INSULATION_CONDUCTIVITY As String = "Insulation Conductivity"
        Public Shared INSULATION_THICKNESS As String = "Insulation Thickness"

        ''' <summary>
        ''' These PIPESECTION_ labels describe a section by its start and end points and a step
        ''' count, alongside the length-and-inclination labels in the Line section.
        ''' SECTION_INPUT_TYPES lists both forms.
        ''' </summary>
        Public Shared PIPESECTION_NAME As String = "Section Name"
        Public Shared PIPESECTION_STARTINGPOINT_X As String = "Starting Point - X"
        Public Shared PIPESECTION_STARTINGPOINT_Y As String = "Starting Point - ElevationY"
        Public Shared PIPESECTION_ENDINGPOINT_X As String = "Ending Point - X"
        Public Shared PIPESECTION_ENDINGPOINT_Y As String = "Ending Point - ElevationY"
        Public Shared PIPESECTION_NUMBER_STEP As String = "Number of steps"
        Public Shared PIPESECTION_CURRENT_NAME As String = "Current Section"


        '############################################################
        '##### Corrosion Case -> Flow Model -> Mixture model ####
        '############################################################
        ' NOT TOUCH


        '########################################
        '##### Corrosion Case -> Condensation ####
        '#########################################
        Public Shared CONDENSATION_OUTPUT As String = "Condensation Output"
        Public Shared INTERFACE_TEMPERATURE As String = "Interface Temperature"
        Public Shared CONDENSATION_RATE As String = "Water Condensation Rate"
        Public Shared TOTAL_HYDROCARBON_CONDENSATION_RATE As String = "Total hydrocarbon Condensation Rate"
        Public Shared MEG_CONDENSATION_RATE As String = "MEG Condensation Rate"
        Public Shared MEG_CONTENT_TOP As String = "MEG at top of line"
        Public Shared MAX_DROPLET As String = "Maximum Radius of Droplet"
        Public Shared CONDENSATION_REGIME As String = "Condensation Regime"
        Public Shared SAT_H2O_VAPOR_CONTENT As String = "Saturated H2O Vapor Content"
        Public Shared INPUT_H2O_VAPOR_CONTENT As String = "Input H2O Vapor Content"
        Public Shared CONDENSATION_REGIME_OPTIONS() As String = {"Stagnant droplet", "Sliding droplet"}
        Public Shared WATER_CONCENTRATION As String = "Water Vapor Concentration"


        '######################################
        '##### Corrosion Case -> Line ####
        '######################################
        Public Shared LINE_TOPOGRAPHY_IMPORT_FILTER = "Excel Workbook|*.xls|Comma Separated Values|*.csv"
        ''' <summary>
        ''' Same text as OIL_HEAT_CAPACITY in the flow section, kept as a separate field.
        ''' </summary>
        Public Shared LINE_OIL_HEAT_CAPACITY As String = "Oil Heat Capacity"
        Public Shared STEP_LENGTH As String = "Step Length"
        Public Shared LENGTH As String = "Length"
        Public Shared INCLINATION As String = "Inclination"
        Public Shared SECTION_LENGTH As String = "Section Length"
        Public Shared SECTION_INCLINATION As String = "Section Inclination"
        Public Shared PIPELINE_CONTROL_PANEL As String = "Pipeline Control Panel"
        Public Shared SECTION_INPUT_TYPE As String = "Section Input Type"
        Public Shared LENGTH_AND_INCLINATION As String = "Length and Inclination"
        Public Shared Coordinates As String = "Coordinates"
        ''' <summary>
        ''' Two entries: LENGTH_AND_INCLINATION at index 0 and Coordinates at index 1, both copied
        ''' from the fields just above.
        ''' </summary>
        Public Shared SECTION_INPUT_TYPES() As String = {LENGTH_AND_INCLINATION, Coordinates}
        ' Name List for PipeSection object.
        Public Shared PIPESECTION_DISPLAY_PARAMETERS = "PipeSection Display Parameters"

        '######################################
        '##### POST ANALYZER ####
        '######################################
        Public Shared TABNAME_POST_PROCESSING As String = "Post-Processing"
        ''' <summary>
        ''' TABNAME_POST_PROCESSING and POST_PROCESSING hold the same hyphenated text.
        ''' PROCESS_POST_PROCESSING has a space instead of the hyphen, so those two do not compare
        ''' equal.
        ''' </summary>
        Public Shared POST_PROCESSING As String = "Post-Processing"
        Public Shared LOAD_OUTPUT_DATA As String = "Load Output"
        Public Shared OUTPUT_OPTION As String = "Output Option"
        Public Shared CURRENT_OUTPUT As String = "Current"
        Public Shared SELECT_OUTPUT As String = "Select"
        Public Shared DATA_HISTORY As String = "History"
        Public Shared DATA_PROFILE As String = "Profile"
        Public Shared DATA_DYNAMIC As String = "Dynamic"
        Public Shared GENERATE_REPORT As String = "Generate Report"
        Public Shared FLOTOOLS_REPORT As String = "flotools Report"
        Public Shared DISTANCE As String = "Distance"
        Public Shared TIME As String = "Time"
        Public Shared SELECT_DATA As String = "Select data"
        Public Shared DATA_GRAPH As String = "Data graph"
        Public Shared PRIMARY_AXIS As String = "Primary Axis"
        Public Shared SECONDARY_AXIS As String = "Secondary Axis"
        Public Shared X_AXIS As String = "X-Axis"
        Public Shared PRIMARY_YAXIS As String = "Primary Y-Axis"
        Public Shared SECONDARY_YAXIS As String = "Secondary Y-Axis"
        Public Shared UNSELECT As String = "Unselect"

        '##########################################
        '##########################################
        '##### PARAMETERS Referred to Core modules
        '##########################################
        '##########################################
        Public Shared PH_FROM_SIMULATION As String = "Surface pH"
        ''' <summary>
        ''' This field and the STEADYSTATE_OPTION_NODE_ fields below have no As clause, so they are
        ''' typed Object. Assigning one to a String variable relies on an implicit conversion.
        ''' </summary>
        Public Shared SUPER_SATURATION = "Super Saturation"
        Public Shared SUPER_SATURATION_FeCO3 = "Super Saturation for FeCO3"
        Public Shared SUPER_SATURATION_FES = "Super Saturation for FeS"
        Public Shared PRECIPITATION_RATE = "Precipitation Rate"
        Public Shared STEADYSTATE_OPTION_NODE_IRON_DISSOLUTION = "Iron Dissolution"
        Public Shared STEADYSTATE_OPTION_NODE_HPLUS_REDUCTION = "H+ Reduction"
        Public Shared STEADYSTATE_OPTION_NODE_H2O_REDUCTION = "H2O Reduction"
        Public Shared STEADYSTATE_OPTION_NODE_H2S_REDUCTION = "H2S Reduction"
        Public Shared STEADYSTATE_OPTION_NODE_O2_REDUCTION = "O2 Reduction"
        Public Shared STEADYSTATE_OPTION_NODE_H2CO3_REDUCTION = "H2CO3 Reduction"
        Public Shared STEADYSTATE_OPTION_NODE_HAC_REDUCTION = "HAc Recuction"
        Public Shared STEADYSTATE_OPTION_NODE_NET_ANODIC_CURVE = "Net Anodic Curve"
        Public Shared STEADYSTATE_OPTION_NODE_NET_CATHODIC_CURVE = "Net Cathodic Curve"
        Public Shared STEADYSTATE_OPTION_NODE_SWEEP_CURVE = "Sweep Curve"

        '################
        '##### RUNNING ####
        '################
        Public Shared POROSITY As String = "Porosity"
        Public Shared CONCENTRATION As String = "Concentration"
        Public Shared SCALE_SURFACE_CONCENTRATION As String = "Scale Surface Concentrations"
        Public Shared STEEL_SURFACE_CONCENTRATION As String = "Steel Surface Concentrations"
        Public Shared BULK_CONCENTRATION As String = "Bulk Concentrations"
        Public Shared FLUX As String = "Flux"
        Public Shared START_X_PARAMETER As String = "Start X"
        Public Shared START_Y_PARAMETER As String = "Start Y"
        Public Shared END_X_PARAMETER As String = "End X"
        Public Shared END_Y_PARAMETER As String = "End Y"
        Public Shared X_PARAMETER As String = "X"
        Public Shared Y_PARAMETER As String = "Y"
        Public Shared POLARIZATION_PLOT As String = "Evans Diagram"


        '################
        '##### RUNNING ####
        '################
        Public Shared SimulationRunning As String = "Simulation is running"
        ''' <summary>
        ''' Status texts for a running simulation, one per state, each held as a separate field.
        ''' </summary>
        Public Shared SimulationAborted As String = "Simulation was aborted"
        Public Shared SimulationFailed As String = "Simulation has failed!"
        Public Shared SimulationFinished As String = "Simulation has finished"
        Public Shared SimulationPaused As String = "Simulation paused"

        ''''''''''''''''''''''''''''''''''''
        ''''''''' intermediate outputs '''''''
        ''''''''''''''''''''''''''''''''''''
        Public Shared MAX_PENETRATION_RATE As String = "Maximum Penetration Rate"
        Public Shared MAX_PITTING_RATIO As String = "Maximum Pitting Ratio"
        Public Shared PITTING_RATIO As String = "Pitting Ratio"
        Public Shared PITTING_CONDITION As String = "Pitting Condition"
        Public Shared SCALING_TENDENCY As String = "Scaling Tendency"
        Public Shared LOCALIZED_CORROSION As String = "Localized Corrosion"
        Public Shared UNIFORM_CORROSION As String = "Uniform Corrosion"


        '######################################
        '##### Uncertainty Distribution ####
        '######################################
        Public Shared LOGNORMAL_DIST As String = "Log Normal"
        Public Shared NORMAL_DIST As String = "Normal"
        Public Shared TRIANGULAR_DIST As String = "Triangular"
        Public Shared UNIFORM_DIST As String = "Uniform"
        Public Shared WEIBULL_DIST As String = "Weibull"

        ''' <summary>
        ''' Five entries, in the same order as the five distribution fields above, from index 0 (log
        ''' normal) to index 4 (Weibull).
        ''' </summary>
        Public Shared DIST_OPS() As String = _
            {LOGNORMAL_DIST, NORMAL_DIST, TRIANGULAR_DIST, UNIFORM_DIST, WEIBULL_DIST}

        '######################################
        '##### OTHER COMMON STRINGS IN FORMS ####
        '######################################
        Public Shared CASE_CREATE_TITLE As String = "Create a New Case"
        Public Shared REPORT_CREATE_TITLE As String = "Create a New Report"
        Public Shared FLOTOOLS_REPORT_CREATE_TITLE As String = "Save flotools Report"
        Public Shared BTN_CANCEL As String = "Cancel"

        Public Shared CASE_OPEN_TITLE As String = "Open an Existing Case"
        Public Shared SAVE_AS_TITLE As String = "Save the current case as"
        ''' <summary>
        ''' vbNewLine is a carriage return plus line feed, so the two in a row leave a blank line
        ''' between the two sentences of the prompt.
        ''' </summary>
        Public Shared CASE_EXPORT_PROMPT As String = "Changes have been made to your current case." & _
                vbNewLine & vbNewLine & "Would you like to save your current case before exporting it?"
        Public Shared CASE_EXPORT_PROMPT_TITLE As String = "Save Current Case"

        '############################
        '##### MULTICORP Related panels ####
        '############################
        Public Shared PANEL_GLOBLA_PARAMETERS_TITLE As String = "Global Parameters"
        Public Shared PANEL_WATER_CHEMISTRY_TITLE As String = "Water Chemistry"
        Public Shared PANEL_FLOW_MODEL_TITLE As String = "Flow Model"
        Public Shared PANEL_WATER_SPECIFICATION_TITLE As String = "Water Specification"
        Public Shared PANEL_BATCH_PROCESSING_TITLE As String = "Batch Processing"
        Public Shared TOPCORP As String = "TOPCORP"
        Public Shared GEN_CASE_FILE As String = "Generate Case File"
        Public Shared SIMU_START As String = "Start"
        Public Shared SIMU_STOP As String = "Stop"
        Public Shared SIMU_PAUSE As String = "Pause"
        Public Shared SIMU_CONTINUE As String = "Continue"
        Public Shared SIMU_TYPE As String = "Simulation Type"

        '############################
        '##### CASE FILE FORMAT ####
        '############################
        Public Shared ROW_IINDEX As String = "Index"
        ''' <summary>
        ''' Both are one-character strings. Every comma separates values in a case file line, and
        ''' the comment marker is a single "#".
        ''' </summary>
        Public Shared CASE_FILE_DATA_SEPARATOR As String = ","
        Public Shared CASE_FILE_COMMENTS_STARTER As String = "#"
        Public Shared CASE_DATA As String = "Case Data"
        Public Shared BTN_LOAD_TEXT As String = "Load"

        'Flow Regime Map (Harmathy)
        Public Shared BTN_SHOW_WATERCHEMISTRY As String = "Water Chemistry"
        Public Shared FLOW_REGIME_MAP As String = "Flow Regime Map"
        Public Shared FLOW_REGIME As String = "Flow Regime"
        Public Shared LABEL_PHASE_WETTING As String = "Phase wetting"

        ' Names the flow models use (oil-water phase wetting, glass cell, solids transport).
        Public Shared OIL_PROPERTIES_INPUT As String = "Oil Properties Input"
        Public Shared OIL_WATER_REYNOLDS_NUMBER As String = "Oil-Water Reynolds Number"
        Public Shared OIL_WATER_FROUDE_NUMBER As String = "Oil-Water Froude Number"
        Public Shared PHASE_WETTING_MAP As String = "Phase Wetting Map"
        Public Shared WATER_TO_MODERATE_OIL_WETTING As String = "Water to Moderate Oil Wetting"
        Public Shared MODERATE_OIL_TO_OIL_WETTING As String = "Moderate Oil to Oil Wetting"
        Public Shared WATER_TO_OIL_WETTING As String = "Water to Oil Wetting"
        Public Shared CONTROL_POINT As String = "Control Point"
        Public Shared FLOW_MAP_READY_MESSAGE As String = "Flow map is ready."
        ''' <summary>
        ''' Declared after FLOW_TYPE_OPTIONS, so this display name could not be placed in that array
        ''' without moving one of the two lines.
        ''' </summary>
        Public Shared MODEL_NAME_GLASSCELL_FLOW As String = "GlassCellFlow"
        Public Shared MODEL_NAME_GLASSCELL_FLOW_DISP As String = "Glass Cell Flow"
        Public Shared MODEL_NAME_OIL_WATER_SOLID_WW_TALVAVIK As String = "OilWaterSolidWWPRCI"
        Public Shared OIL_WATER_FLOW_DESC_TALVAVIK As String = "Desc_OilWaterSolidFlow"
        ''' <summary>
        ''' Same text as PANEL_FLOW_MODEL_TITLE in the panels section, though the two are separate
        ''' fields.
        ''' </summary>
        Public Shared TALVAVIK_FLOW_MODEL As String = "Flow Model"
        Public Shared SOLID_TRANSPORT_MAP As String = "Solid Transport Map"
        Public Shared SOLIDS_DENSITY As String = "Solids Density"
        Public Shared SOLIDS_SIZE As String = "Solids Size"
        Public Shared SOLIDS_CONCENTRATION As String = "Solids Concentration"
        Public Shared SOLIDS_TRANSPORT As String = "Solids Transport"
        Public Shared SOLIDS_DEPOSITION As String = "Solids Deposition"
        Public Shared SOLIDS_ENTRAINMENT As String = "Solids Entrainment"
        Public Shared SOLIDS_MIXTURE As String = "Solids Mixture"
        Public Shared SOLIDS_CARRIER_FLUID As String = "Solids Carrier Fluid"
        Public Shared PIPE_TYPE As String = "Pipe Type"
        Public Shared BEND_ANGLE As String = "Bend Angle"
        Public Shared CRITICAL_VELOCITY_RATIO_WATERWETTING As String = "Critical Velocity Ratio (Water Wetting)"
        Public Shared CRITICAL_VELOCITY_RATIO_SOLIDS As String = "Critical Velocity Ratio (Solids)"

        '########################################
        '##### SIMULATION RELATED STRINGS #######
        '########################################
        Public Shared SIMU_COUNT_TOTAL As String = "Total Simulation Count"
        Public Shared SIMU_COUNT_CURRENT As String = "Current Simulation Number"
        Public Shared SIMULATION_MODE As String = "Simulation Mode"
        ''' <summary>
        ''' Two entries: flow only at index 0, then corrosion rate with flow at index 1.
        ''' YES_NO_OPTIONS has "Yes" at index 0 and "No" at index 1.
        ''' </summary>
        Public Shared SIMULATION_MODE_OPTIONS As String() = {"Flow Calculation Only", "Corrosion Rate and Flow Calculation"}
        Public Shared YES_NO_OPTIONS As String() = {"Yes", "No"}

        Public Shared SIMU_DURATION As String = "Simulation Duration"
        Public Shared SIMU_TIME As String = "Current Simulation Time"
        Public Shared CORROSION_RATE As String = "Corrosion Rate"
        ''' <summary>
        ''' Same text as PH_FROM_SIMULATION, which is typed String, unlike its Object-typed
        ''' neighbours.
        ''' </summary>
        Public Shared SURFACE_PH As String = "Surface pH"
        Public Shared POROSITY_FECO3 As String = "Surface Porosity FeCO3"
        Public Shared POROSITY_FES As String = "Surface Porosity FeS"
        Public Shared SURFACE_POROSITY As String = "Surface Porosity"
        Public Shared PRECIPITATION_RATE_FECO3 As String = "Precipitation Rate FeCO3"
        Public Shared PRECIPITATION_RATE_FES As String = "Precipitation Rate FeS"
        Public Shared INHIBITED_CORROSION_RATE As String = "Inhibited Corrosion Rate"
        Public Shared TIME_INHIBITOR_IS_ADDED As String = "Time Inhibitor is Added"
        Public Shared LIFE_TIME_OF_LINE As String = "Life Time of Line"
        Public Shared INHIBITOR_AVAILABILITY As String = "Inhibitor Availability"
        Public Shared CORROSION_ALLOWANCE As String = "Corrosion Allowance"
        Public Shared OVERALL_CORROSION_RATE As String = "Overall Corrosion Rate"
        Public Shared FINAL_CORROSION_RATE As String = "Final Corrosion Rate"
        Public Shared SIMULATION_CURVE As String = "History Curve of Simulation"
        Public Shared OUTPUT_OPTIONS As String = "Output Options"
        Public Shared OUTPUT_CHOICE_LIST As String = "Output Choice List"
        Public Shared PARAMETERS As String = "Parameters"
        Public Shared SELECT_ALL As String = "Select All"
        Public Shared REMOVE_ALL As String = "Remove All"
        Public Shared MESSAGE_CENTER As String = "Message Center"
        Public Shared TRACE As String = "Trace"
        Public Shared TRACE_CLEAR As String = "clear"
        Public Shared TRACE_SAVE As String = "save"
        Public Shared PROCESS As String = "Process"
        Public Shared BTN_HELP As String = "Help"
        Public Shared INSTRUCTION As String = "Instruction"
        Public Shared NOTES As String = "Notes"
        Public Shared TOOLTIP_EMPTY As String = "ToolTip not Set!"
        Public Shared BTN_OK As String = "Ok"
        Public Shared APPLY As String = "Apply"
        Public Shared CALCULATE As String = "Calculate"
        Public Shared CALCULATION As String = "Calculation"
        Public Shared ADD As String = "Add"
        Public Shared DELETE As String = "Delete"
        Public Shared COPYSECTION As String = "Copy"
        Public Shared DELETE_ALL As String = "Delete All"
        Public Shared RESET As String = "Reset"
        Public Shared UNUSED_OLD_PARAMETERS As String = "Unused Old Parameters"
        Public Shared POURBAIX_DIAGRAM As String = "Pourbaix Diagram"
        Public Shared SLICE_DIAGRAM As String = "Slice Diagram"
        Public Shared CORROSION_SCENARIO As String = "Corrosion Scenario"
        Public Shared ENABLE_MIC As String = "Enable MIC"

        ''' <summary>
        ''' The extensions include the leading dot, so they can be appended to a base name directly
        ''' or compared with the results of Path.GetExtension, which also include the dot. The last
        ''' three have no As clause and are typed Object.
        ''' </summary>
        Public Shared MULTICORP_INPUT_FILE_EXT As String = ".mcinput"
        Public Shared MULTICORP_ARCHIVE_FILE_EXT As String = ".fcorp"
        Public Shared MULTICORP_OUTPUT_FILE_EXT As String = ".output"
        Public Shared MULTICORP_CASE_FILE_EXT As String = ".mccase"
        Public Shared TEXT_FILE_EXT As String = ".txt"
        Public Shared MULTICORP_TRACE_FILE_EXT = ".log"
        Public Shared EXCEL_FILE_EXT = ".xlsx"
        Public Shared FLOTOOLS_FILE_EXT = ".mflo"

        ''' <summary>
        ''' These filter names have no As clause and are typed Object. Joining them with &amp; in
        ''' the FILTER_ fields below still produces String values.
        ''' </summary>
        Public Shared MULTICORP_INPUT_FILE_FILTER_NAME = "Multicorp Input File"
        Public Shared MULTICORP_ARCHIVE_FILE_FILTER_NAME = "Multicorp Archive File"
        Public Shared MULTICORP_OUTPUT_FILE_FILTER_NAME = "Multicorp Output File"
        Public Shared MULTICORP_CASE_FILE_FILTER_NAME = "Multicorp Case File"
        Public Shared TEXT_FILE_FILTER_NAME = "Text File"
        Public Shared EXCEL_FILE_FILTER_NAME = "MS Excel File"
        Public Shared FLOTOOLS_FILE_NAME = "flotools Interface File"

        ''' <summary>
        ''' Begins with "|", so appending it to a description-and-pattern pair adds a third and
        ''' fourth segment. The result is a two-entry filter list in file-dialog form.
        ''' </summary>
        Public Shared FILTER_ALL_FILES As String = "|All Files (*.*)|*.*"

        ''' <summary>
        ''' Each FILTER_ value is built the same way. For example, FILTER_TEXT_OUTPUT becomes "Text
        ''' File (*.txt) | *.txt|All Files (*.*)|*.*", which is the description, pattern, all-files
        ''' description and all-files pattern.
        ''' </summary>
        Public Shared FILTER_MULTICORP_INPUT As String = MULTICORP_INPUT_FILE_FILTER_NAME & " (*" & _
                MULTICORP_INPUT_FILE_EXT & ") | *" & MULTICORP_INPUT_FILE_EXT & FILTER_ALL_FILES
        ''' <summary>
        ''' Appends "|" and the whole of FILTER_MULTICORP_INPUT, so the result lists three entries:
        ''' archive files, input files and all files. This works only because FILTER_MULTICORP_INPUT
        ''' is declared and initialized just above.
        ''' </summary>
        Public Shared FILTER_MULTICORP_ARCHIVE As String = MULTICORP_ARCHIVE_FILE_FILTER_NAME & " (*" & _
                MULTICORP_ARCHIVE_FILE_EXT & ") | *" & MULTICORP_ARCHIVE_FILE_EXT & "|" & FILTER_MULTICORP_INPUT
        Public Shared FILTER_MULTICORP_OUTPUT As String = MULTICORP_OUTPUT_FILE_FILTER_NAME & " (*" & _
                MULTICORP_OUTPUT_FILE_EXT & ") | *" & MULTICORP_OUTPUT_FILE_EXT & FILTER_ALL_FILES
        Public Shared FILTER_TEXT_OUTPUT As String = TEXT_FILE_FILTER_NAME & " (*" & _
                TEXT_FILE_EXT & ") | *" & TEXT_FILE_EXT & FILTER_ALL_FILES
        Public Shared FILTER_MULTICORP_CASE As String = MULTICORP_CASE_FILE_FILTER_NAME & " (*" & _
                MULTICORP_CASE_FILE_EXT & ") | *" & MULTICORP_CASE_FILE_EXT & FILTER_ALL_FILES
        Public Shared FILTER_EXCEL As String = EXCEL_FILE_FILTER_NAME & " (*" & _
                EXCEL_FILE_EXT & ") | *" & EXCEL_FILE_EXT & FILTER_ALL_FILES
        Public Shared FILTER_FLOTOOLS As String = FLOTOOLS_FILE_NAME & " (*" & _
                FLOTOOLS_FILE_EXT & ") | *" & FLOTOOLS_FILE_EXT & FILTER_ALL_FILES

        ''' <summary>
        ''' The year comes from DateTime.Now when NameList initializes. It reflects the local clock
        ''' at first use and stays fixed for the rest of the process, even if it runs past the end
        ''' of the year.
        ''' </summary>
        Public Shared FORM_ABOUT_COPYRIGHT As String = "Example Labs © " & _
                        System.DateTime.Now.Year.ToString() & ". All Rights Reserved."

        Public Shared FORM_ABOUT_AUTHOR As String = "Created by" & vbNewLine & _
            "Sample Research Group" & vbNewLine & _
            "at Example Labs"

        ''' <summary>
        ''' Starts with FREECORP, the same text NameList.Application.Name begins as. The text is built
        ''' once at initialization, so reassigning either field later does not change it.
        ''' </summary>
        Public Shared FORM_ABOUT_DESCRIPTION As String = _
        FREECORP & " is a corrosion prediction engine that enables the simulation of corrosion under various" & _
                " conditions and in various environments.This software was produced under collaborative joint agreement between" & _
                " the Sample Research Group (ZALBEMEX) and its industrial partners under Sample Partner Consortium" & _
                " (SPC).The owner of the software is the ZALBEMEX and it gives the license to" & _
                " use software to its SPC members under specification in SPC contract that each industrial partner has signed." & _
                "For more information please visit us online at www.samplelab.example or email us at support@samplelab.example"

        Public Shared FORM_ABOUT_CONTACT_EMAIL As String = "support@samplelab.example"

        Public Shared FORM_ABOUT_CONTACT = _
             "Example Labs Campus" & vbNewLine & _
                "100 Sample Avenue" & vbNewLine & _
                "Springfield, ST 00000" & vbNewLine & _
                "T: +1.555.010.0000" & vbNewLine

        ''' <summary>
        ''' Short time-unit labels for axes, held as separate fields.
        ''' </summary>
        Public Shared AXIS_TIME_MIN As String = "min"
        Public Shared AXIS_TIME_HR As String = "hr"
        Public Shared AXIS_TIME_DAY As String = "day"

        ''' <summary>
        ''' There is no As clause, so this instruction text is typed Object.
        ''' </summary>
        Public Shared DEFAULT_INSTRUCTION = "Click new to create a new case. Click open to load case from an existing fcorp file. The current case can be saved in a fcorp file, which saves values for calculated and input parameters."

        Public Shared EMPTY_STRING As String = ""

        Public Shared UNSELECTED As String = "Unselected"
        ''' <summary>
        ''' I1 and I2 hold the same text, as do T1 and T2, and W_IN_O and W_IN_O_SD. A lookup by
        ''' text cannot tell the members of each pair apart, and changing one leaves the other
        ''' unchanged.
        ''' </summary>
        Public Shared I1 As String = "Annular / Slug (Intermittent)"
        Public Shared I2 As String = "Annular / Slug (Intermittent)"
        Public Shared T1 As String = "Stratified / Non Stratified"
        Public Shared T2 As String = "Stratified / Non Stratified"
        Public Shared T3 As String = "Smooth / Wavy Stratified"
        Public Shared DT As String = "Onset of Droplet Deposition"
        ''' <summary>
        ''' From here on, several boundary labels have no As clause and are typed Object, while the
        ''' ones above are typed String.
        ''' </summary>
        Public Shared DB1_DB2 = "Slug / Dispersed-Bubble"
        Public Shared BU = "Bubble / Slug (Intermittent)"
        Public Shared DB = "Dispersed-Bubble"
        Public Shared OPERATING_CONDITION = "Operating Condition"
        Public Shared O_IN_W_W_IN_O = "Oil-Water Inversion Line"
        Public Shared W_IN_O = "Stratifed / W-in-O Dispersed"
        Public Shared W_IN_O_SD = "Stratifed / W-in-O Dispersed"
        Public Shared W_IN_O_SDD = "W-in-O Semi-Dispersed / W-in-O Dispersed"
        Public Shared W_IN_O_SSD = "Stratifed / W-in-O Semi-Dispersed"
        Public Shared W_IN_O_CD = "W-in-O Churn / W-in-O Dispersed"
        Public Shared W_IN_O_CSD = "W-in-O Churn / W-in-O Semi-Dispersed"
        Public Shared O_IN_W = "Stratified / O-in-W Dispersed"
        Public Shared O_IN_W_C = "O-in-W Churn / O-in-W Dispersed"

        ''' <summary>
        ''' These unit labels include their parentheses, so they can be appended to a label without
        ''' adding brackets. Both are typed Object.
        ''' </summary>
        Public Shared MICEO_METER = "(um)"
        Public Shared KMOL_PER_METER_SECOND = "(kmol/m^2s)"

        '###########################################################
        '###########################################################
        '###########################################################
        '##### WHEN YOU UPDATE THE CODE, NOTE THE FOLLOWING NOTES
        '###########################################################
        '###########################################################
        '###########################################################
        ' 1. The parameters in different classes should have different name. OK?
        ' 2. The parameters taken from multicorp should share the same name as defined here.
        ' 3. When you change the name of parameters the title to display notifies access these strings.

        Public Shared XML_NEW_LINE_CHAR As String = "\n"
        ''' <summary>
        ''' There is no initializer, so this holds Nothing until some code assigns a Hashtable to
        ''' it.
        ''' </summary>
        Public Shared Tag_Name_Dict As Hashtable

        ''' <summary>
        ''' Apart from TAG_NAME_MULTICORP_INPUT, these tag names copy the matching MODEL_NAME_ text
        ''' at initialization. Each tag therefore equals its model name unless one of the two fields
        ''' is reassigned later.
        ''' </summary>
        Public Shared TAG_NAME_MULTICORP_INPUT As String = "MulticorpInput"
        Public Shared TAG_NAME_CORROSION_CASE As String = MODEL_NAME_CORROSION_CASE
        Public Shared TAG_NAME_COMPOSITION As String = MODEL_NAME_COMPOSITION
        Public Shared TAG_NAME_CONDENSATION As String = MODEL_NAME_CONDENSATION
        Public Shared TAG_NAME_FLOW_MODEL As String = MODEL_NAME_FLOW_MODEL
        Public Shared TAG_NAME_SINGLE_PHASE_FLOW As String = MODEL_NAME_SINGLE_PHASE_FLOW
        Public Shared TAG_NAME_GAS_LIQUID_FLOW As String = MODEL_NAME_GAS_LIQUID_MODEL
        Public Shared TAG_NAME_LIQUID_LIQUID_FLOW As String = MODEL_NAME_LIQUID_LIQUID_MODEL

        ''' <summary>
        ''' Application is a separate type with its own shared initialization. Name is set from
        ''' NameList.FREECORP when that initialization runs, which also runs NameList's
        ''' initialization first if needed. From then on, Application.Name and FREECORP are separate
        ''' fields.
        ''' </summary>
        Class Application
            Public Shared Name As String = NameList.FREECORP
            Public Shared Description As String = ""

            ''' <summary>
            ''' Plain tokens without spaces, reached as NameList.Application.Modules followed by the
            ''' field name. Topcorp and TopcorpOnly differ only by the Only suffix.
            ''' </summary>
            Class Modules
                Public Shared Topcorp As String = "Topcorp"
                Public Shared TopcorpOnly As String = "TopcorpOnly"

                Public Shared WaterWetting As String = "WW"
                Public Shared Supercorp As String = "Supercorp"
                Public Shared Freecorp As String = "Freecorp"

                Public Shared FlowOnly As String = "FlowOnly"
            End Class
        End Class

        ''' <summary>
        ''' The prompt uses two vbNewLine breaks to leave a blank line before the question. All
        ''' three fields initialize with UpdateInfo itself, separately from NameList.
        ''' </summary>
        Class UpdateInfo
            Public Shared Title As String = "New Multicorp Available for Download"
            Public Shared Prompt As String = "There is a new version of Multicorp available!" & vbNewLine & vbNewLine & _
                                             "Would you like to go online and download it now?"
            Public Shared Url As String = "https://www.samplelab.example/web/software"
        End Class

        ''' <summary>
        ''' Type.GetType with a namespace-qualified name and no assembly part searches the calling
        ''' assembly and the core library. The text must therefore match this class's full name,
        ''' project root namespace included. When it matches, the result has the form full type
        ''' name, assembly name, version, culture and public key token; when it does not, GetType
        ''' returns Nothing and reading AssemblyQualifiedName throws.
        ''' </summary>
        Public Shared Function getAssemblyName() As String
            Return Type.GetType("edu.obrelia.zalbemex.modeling.globalresources.NameList").AssemblyQualifiedName
        End Function

        ''' <summary>
        ''' Friend, so only code in this assembly can see it. It has no initializer and holds
        ''' Nothing until assigned.
        ''' </summary>
        Friend Shared COPY As String

        Public Shared SIM_DATA_PREFIX As String = "SIM DATA"

        ''' <summary>
        ''' Runs once, the first time NameList is used, and only after every Shared field
        ''' initializer above has run in declaration order. LANGUAGE_OPTIONS is therefore filled
        ''' before any outside code can read a member. If this throws, NameList stays unusable for
        ''' the rest of the process.
        ''' </summary>
        Shared Sub New()
            setCultureOptions()
        End Sub

        ''' <summary>
        ''' Public, so it can be called again. Each call replaces LANGUAGE_OPTIONS with a new array,
        ''' and any code still holding the previous array keeps its old contents. Entries follow the
        ''' order in which CultureInfo.GetCultures returns the cultures, with no sorting here.
        ''' </summary>
        Public Shared Sub setCultureOptions()
            Dim availableCultures() As CultureInfo
            ' SpecificCultures leaves out neutral, language-only cultures and the invariant
            ' culture. Every name collected therefore carries a region part, like the
            ' CULTURE_NAME_ constants.
            availableCultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures)

            ' ReDim without Preserve creates a fresh array whose upper bound is one less than the
            ' culture count. With 3 cultures, ReDim gets 2 and the array has slots 0 to 2. With
            ' none, the bound is -1, the array is empty and the loop does not run.
            ReDim LANGUAGE_OPTIONS(availableCultures.Length - 1)
            For i = 0 To availableCultures.Length - 1
                ' Stores only the culture's name text, such as the language-region form of
                ' CULTURE_NAME_EN_US. No CultureInfo object is kept.
                LANGUAGE_OPTIONS(i) = availableCultures(i).Name
            Next
        End Sub
    End Class
End Namespace
