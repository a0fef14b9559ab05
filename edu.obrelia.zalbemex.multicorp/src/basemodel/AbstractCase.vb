' Holds the base corrosion case, which keeps its sub-models in a map keyed by model type, checks
' its option parameters against each other, and writes or saves the case through its input file
' manager. It also holds two placeholder sub-models and the base type for pipelines. Sub-models
' are registered with setModel and found with getModel; resetModel, preCalculate and
' readyForLineModel reach them only by those keys. The many empty overridable hooks leave the
' reaction to type, flow and engine changes to subclasses. Instance counters shared with
' AbstractModel are raised in the case constructor.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports System.IO
Imports edu.obrelia.zalbemex.modeling.controller
Imports System.Windows.Forms
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.util
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace basemodel
	<Serializable()> Public MustInherit Class AbstractCase
		Inherits AggregateModel

		''' <summary>
		''' Sets MODEL_ACTION to -1 the first time the type is used, so it holds -1 until some code
		''' records a user action.
		''' </summary>
		Shared Sub New()
			MODEL_ACTION = -1
		End Sub

		''' <summary>What the user did last to the case's models (1: changed a type option).</summary>
		Public Shared MODEL_ACTION As Integer
		''' <summary>The case's models by model type.</summary>
		Protected modelMap As Dictionary(Of String, AbstractModel)
		''' <summary>
		''' Set to True in the constructor; no other code here reads or changes it.
		''' </summary>
		Protected useDefaultValues As Boolean
		''' <summary>The pipe section and the point on it the single-point models work at.</summary>
		Protected mCurrentSection As linetopography.PipeSection
		Protected mCurrentPoint As Integer
		Protected simuTypeOptions As String()

		''' <summary>Corrosion types in NameList.CORROSION_TYPE_OPTIONS order.</summary>
		Public Enum CorrosionType
			FREE_CORPv1 = 1
			FREE_CORPv2 = 2
			TLC = 2
			TOP_CORP = 3
			MIC_CORP = 4
		End Enum

		''' <summary>Flow types in NameList.FLOW_TYPE_OPTIONS order.</summary>
		Public Enum FlowTypeEnum
			NONE = 0
			Free_Flow = 1
			Liquid_Liquid_flow = 2
			Gas_Liquid_Flow = 3
			Three_Phase_Water_Flow = 4
			OilWaterWWflow = 5
			ThreePhaseWWflow = 6
			WetCO2flow = 7
			WallWettingFmg = 8
			ThreePhase_Wall_Wetting = 9
			OilWaterWWflowPRCI = 10
			SaturatedProppantPackFlow = 11
		End Enum

		''' <summary>Simulation types in NameList.SIMU_TYPE_OPTIONS order.</summary>
		Public Shadows Enum ModelType
			NONE = 0
			POINT = 1
			BATCH = 2
			LINE = 3
			FREE_CORP_STEADY_STEADY = 4
			FREE_CORP = 5
		End Enum

		''' <summary>
		''' Wraps the counter shared by every AbstractModel, so `+= 1` on it reads and then writes
		''' that one shared value.
		''' </summary>
		Private Property setInstancesCurrentCount() As Integer
			Get
				Return AbstractModel.mInstancesCurrentCount
			End Get
			Set(ByVal value As Integer)
				AbstractModel.mInstancesCurrentCount = value
			End Set
		End Property

		''' <summary>
		''' True only when the corrosion type string is not the TLC option and the simulation type
		''' string is the single-run option; either check alone can return False.
		''' </summary>
		Public Function isLocalizedCorrosionPossible() As Boolean
			If getParameter(NameList.CORROSION_TYPE).getStringValue.Equals(NameList.TLC_CORROSION) Then
				Return False
			End If
			If Not getParameter(NameList.SIMU_TYPE).getStringValue.Equals(NameList.SINGLE_RUN) Then
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Reads three option indices and fails on either of two rules. For example, corrosion 2
		''' with flow 1 fails the first rule. Corrosion 1 with flow 1 and an engine other than
		''' MULTICORP passes both and returns True. Corrosion 1 with flow 3 fails the second rule.
		''' </summary>
		Public Overrides Function areOptionsConsistent() As Boolean
			Dim corrosionType As Integer = getParameter(NameList.CORROSION_TYPE).getIntegerValue()
			Dim flowType As Integer = getParameter(NameList.FLOW_TYPE).getIntegerValue()
			Dim simuType As Integer = getParameter(NameList.SIMU_TYPE).getIntegerValue()
			Dim bIsConsist As Boolean = True
			If corrosionType = 2 And flowType <> 0 And Not flowType = 3 And Not flowType = 4 Then
				bIsConsist = False
			End If
			Dim p_simulation_engine As OptionParameter = getParameter(NameList.SIMULATION_ENGINE)
			If corrosionType = 2 Or flowType = 2 Or flowType = 3 Or flowType = 4 Or p_simulation_engine.getStringValue.Equals(NameList.MULTICORP) Then
				bIsConsist = False
			End If
			Return bIsConsist
		End Function


		''' <summary>
		''' The index is first zeroed and then replaced by the raised absolute count. If two models
		''' were counted before, the count goes from 2 to 3 and this case gets index 3. The current
		''' count is raised too.
		''' </summary>
		Public Sub New()
			isInstanceDisposed = False
			modelMap = New Dictionary(Of String, AbstractModel)()
			useDefaultValues = True
			mInstanceIndex = 0
			Trace.WriteLine(MyBase.getClassName())
			mModelName = getModelType()

			mFileManager = New InputFileManager()
			AbstractModel.mInstancesAbsoluteCount += 1
			mInstanceIndex = AbstractModel.mInstancesAbsoluteCount
			setInstancesCurrentCount += 1
		End Sub

		Public Overrides Function getModelType() As String
			Return NameList.MODEL_TYPE_CORROSION_CASE
		End Function

		''' <summary>
		''' Create a corrosion_type with selected corrosion mechanism.<p></p>
		''' </summary>
		Public Overrides Sub selectCorrosionType(ByVal corrosionType As Integer)
			' Only indices 0, 1 and 2 pass; 3 or -1 throws before the parameter is touched.
			If corrosionType < 0 Or corrosionType > 2 Then
				Throw New System.Exception("Corrosion type must be within [0,2]")
			End If
			' The parameter is set before onCorrosionTypeChanged runs, so overriding hooks see the
			' new value.
			getParameter(NameList.CORROSION_TYPE).setValue(corrosionType, True, True, False)
			onCorrosionTypeChanged()
		End Sub


		''' <summary>
		''' Clears the CorrosionResult results through its shared clear call; the case's own models
		''' and parameters are left untouched.
		''' </summary>
		Public Sub clear()
			edu.obrelia.zalbemex.multicorp.postprocessing.CorrosionResult.clear()
		End Sub

		''' <summary>
		''' Generates a Input File in .xml format that contains all information of the current
		''' Corrosion_Case, including all sub-models and other parameters
		''' Information includes: Technical parameters, Parameter values, Units selected by the user ...
		''' </summary>
		Public Overrides Sub generateCaseFile()
			' Any failure, from the dialog, the file open or the writing, is caught and traced as
			' an error. Nothing is rethrown, so callers get no sign of failure.
			Try
				Dim caseFileWriteWindow As New SaveFileDialog
				Dim CaseFileStream As FileStream = Nothing
				Dim caseFileStreamWriter As StreamWriter = Nothing

				caseFileWriteWindow.Filter = NameList.FILTER_MULTICORP_CASE
				caseFileWriteWindow.FilterIndex = 0
				caseFileWriteWindow.RestoreDirectory = True
				caseFileWriteWindow.CheckFileExists = False
				caseFileWriteWindow.CheckPathExists = True
				caseFileWriteWindow.OverwritePrompt = True
				caseFileWriteWindow.Title = NameList.CASE_CREATE_TITLE

				' Get a valid path to create the case file
				If caseFileWriteWindow.ShowDialog = Windows.Forms.DialogResult.OK Then

					' FileMode.Create truncates an existing file. Overwriting has already been
					' confirmed by the dialog's OverwritePrompt.
					CaseFileStream = File.Open(caseFileWriteWindow.FileName, FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
					' The Finally closes the writer and the stream even when writing throws, so
					' the chosen file is not left open.
					Try
						caseFileStreamWriter = New StreamWriter(CaseFileStream)
						caseFileStreamWriter.AutoFlush = True

						' Writes through getCorrosionCase, which in this class returns Me, so a
						' subclass's writeCaseFile override decides the content.
						getCorrosionCase().writeCaseFile(caseFileStreamWriter)
					Finally
						If caseFileStreamWriter IsNot Nothing Then
							caseFileStreamWriter.Close()
						End If
						CaseFileStream.Close()
					End Try
					Trace.WriteLine("Case file was generated successfully and saved at " & caseFileWriteWindow.FileName, TraceEventType.Information.ToString())
				End If
			Catch ex As Exception
				Trace.WriteLine("Failed to generate a case fileDetails: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString())
			End Try
		End Sub

		''' <summary>The format of this case file is identical to that of XML explained in <c>generateXMLFile</c></summary>
		Public Overrides Sub writeCaseFile(ByRef caseFileStream As StreamWriter)
			' As implemented here, the case file gets only the comment header and a blank line.
			writeCaseFileHeader(caseFileStream)
		End Sub

		Public Overrides Sub save(ByVal inTemp As Boolean, ByVal saveAs As Boolean, ByVal saveFloReport As Boolean, Optional ByVal newFileName As String = "")
			' Saving is skipped when nothing is modified. In that case only a note is traced that
			' the case is already saved.
			If isModified() Then
				Dim langIndex As Integer = DataController.getSettingValueByName(NameList.LANGUAGE)

				' The language from the settings is overwritten at once by the case's own language
				' parameter. That value indexes LANGUAGE_OPTIONS, so it must be a valid index into
				' that array.
				langIndex = getParameter(NameList.CASE_LANGUAGE).getValue()
				language = NameList.LANGUAGE_OPTIONS(langIndex)

				' The input document is built and handed to saveXMLTemp with an empty name; the
				' modified flag is cleared only after that call returns.
				MyBase.fileManager.saveXMLTemp(Me.generateInputXMLDoc(), "")
				Me.setModified(False)
				Trace.WriteLine("Saved " + MyBase.ModelName + " successfully to file " + MyBase.fileManager.CaseName + NameList.MULTICORP_ARCHIVE_FILE_EXT, TraceEventType.Information.ToString())
			Else

				Trace.WriteLine("The " + MyBase.ModelName + " has already been saved to file " + MyBase.fileManager.CaseName + NameList.MULTICORP_ARCHIVE_FILE_EXT, TraceEventType.Information.ToString())
			End If
		End Sub


		''' <summary>
		''' Standard header of a MULTICORP case file that is invariant among releases
		''' </summary>
		Public Sub writeCaseFileHeader(ByVal caseFileStream As StreamWriter)
			' Each header line starts with "#"; the blank line ends the header before any content
			' a subclass writes.
			caseFileStream.WriteLine("# MULTICORP " + New MulticorpVersion().MinorVersion)
			caseFileStream.WriteLine("# Case File format of MULTICORP 5: " + MyBase.fileManager.CaseName)
			caseFileStream.WriteLine("# Input file name: " + MyBase.fileManager.InputFilePath)
			caseFileStream.WriteLine("# Author: " + Environment.UserName)
			' Writes the local time and the local time zone, so the same case written on another
			' machine gets a different header.
			caseFileStream.WriteLine("# Date and time: " + DateTime.Now.ToLocalTime.ToString + ", " + TimeZoneInfo.Local.ToString)
			caseFileStream.WriteLine("")
		End Sub

		Public Overridable Sub useCompositionModel(ByVal useEmptyModel As Boolean)
		End Sub

		''' <summary>The input document of the case as it stands.</summary>
		Public Overridable Function generateInputXMLDoc() As XDocument
			' Built fresh by the file manager on each call rather than cached, so it reflects the
			' parameters at call time.
			Return mFileManager.generateInputFile()
		End Function

		Public Overridable Function getOutputXMLPath() As String
			Return mFileManager.getInputFilePath()
		End Function

		''' <summary>The point model a multiplex run uses for each of its runs; none by default.</summary>
		Public Overridable Function makeNewPointModel() As PointModel
			Return Nothing
		End Function

		Public Overridable Sub performPreInitializationTasks()
		End Sub

		Public Overridable Sub performPostInitializationTasks()
		End Sub

		Public Overridable Sub useCondensation(ByVal corrosionType As Integer, ByVal useEmptyModel As Boolean)
		End Sub

		Public Overridable Sub selectSimulationType(ByVal simulationType As Integer, ByVal useEmptyModel As Boolean)
		End Sub

		Public Overridable Sub onCorrosionTypeChanged()
		End Sub

		Public Overridable Sub onFlowTypeChanged()
		End Sub

		Public Overridable Sub onSimulationEngineChanged()
		End Sub

		Public Overridable Sub onSimulationTypeChanged()
		End Sub

		''' <summary>
		''' Returns Nothing for an unregistered key instead of throwing, so callers must test the
		''' result.
		''' </summary>
		Public Overrides Function getModel(ByVal modelName As String) As AbstractModel
			If modelMap.ContainsKey(modelName) Then
				Return modelMap.Item(modelName)
			Else
				Return Nothing
			End If
		End Function

		''' <summary>
		''' Copies the map's values into a new array. Changing the array does not change the
		''' registered models.
		''' </summary>
		Public Function getModels() As AbstractModel()
			Dim models As New List(Of AbstractModel)
			For Each model As AbstractModel In modelMap.Values
				models.Add(model)
			Next
			Return models.ToArray
		End Function

		''' <summary>
		''' Removing a key that is not registered does nothing.
		''' </summary>
		Public Overrides Sub clearModel(ByVal modelName As String)
			If modelMap.ContainsKey(modelName) Then
				modelMap.Remove(modelName)
			End If
		End Sub

		''' <summary>
		''' The first model registered under a key is kept, and a later call with the same key is
		''' silently ignored. To replace a model, call clearModel first.
		''' </summary>
		Public Overrides Sub setModel(ByVal modelType As String, ByVal model As AbstractModel)
			If Not modelMap.ContainsKey(modelType) Then
				modelMap.Add(modelType, model)
			End If
		End Sub

		Public Overrides Function getCorrosionCase() As AggregateModel
			Return Me
		End Function

		Public Function getCorrosionType() As Integer
			Return CType(getParameter(NameList.CORROSION_TYPE), OptionParameter).getIntegerValue()
		End Function

		''' <summary>
		''' Only corrosion type 1 can be ready: its chemistry and flow models and the pipeline must
		''' all pass isPrereqDone. Type 0 and every other value return False at once. `And`
		''' evaluates all checks, so every isPrereqDone call runs even after one fails.
		''' </summary>
		Public Overrides Function readyForLineModel() As Boolean
			Dim bReady As Boolean = False
			Select Case getParameter(NameList.CORROSION_TYPE).getIntegerValue
				Case 0
					Return False
				Case 1
					bReady = isPrereqDone(getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)) And isPrereqDone(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
				Case Else
					Return False
			End Select

			bReady = bReady And isPrereqDone(getModel(NameList.MODEL_TYPE_PIPELINE))
			Return bReady
		End Function

		''' <summary>Inform all CorrosionTypeListener s</summary>
		Private Sub notifyCorrosionTypeListeners()
			' With no listener collection nothing happens. Otherwise only listeners that implement
			' CorrosionTypeListener are called, in collection order.
			If MyBase.mModelListener IsNot Nothing Then
				For Each Listener As IListener In MyBase.mModelListener
					If TypeOf Listener Is CorrosionTypeListener Then
						CType(Listener, CorrosionTypeListener).onCorrosionTypeChanged()
					End If
				Next
			End If
		End Sub

		''' <summary>Inform all SimulationTypeListener s</summary>
		Private Sub notifySimulationTypeListeners()
			' Same filtering as for corrosion-type listeners, applied to SimulationTypeListener.
			If MyBase.mModelListener IsNot Nothing Then
				For Each Listener As IListener In MyBase.mModelListener
					If TypeOf Listener Is SimulationTypeListener Then
						CType(Listener, SimulationTypeListener).onSimulationTypeChanged()
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Expects chemistry, flow and corrosion models to be registered, since getModel returns
		''' Nothing for a missing key and these calls do not test for it.
		''' </summary>
		Public Overrides Sub resetModel()
			getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).resetModel()
			getModel(NameList.MODEL_TYPE_FLOW_MODEL).resetModel()
			getModel(NameList.MODEL_TYPE_CORROSION_MODEL).resetModel()
		End Sub

		''' <summary>
		'''     Performs the first calculation on all other combined models, but not coupled models
		'''     Should be the first method called in this Class when doing calculation on a single point
		''' </summary>
		Public Overridable Sub preCalculate()
			' Runs chemistry, then flow, then condensation when that model is registered;
			' chemistry and flow must be registered.
			Trace.Write("Start calculation of combined models.", TraceEventType.Start.ToString())

			getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).doCalculation()

			getModel(NameList.MODEL_TYPE_FLOW_MODEL).doCalculation()

			If getModel(NameList.MODEL_TYPE_CONDENSATION) IsNot Nothing Then
				getModel(NameList.MODEL_TYPE_CONDENSATION).doCalculation()
			End If
			Trace.Write("Finish calculation of combined models.", TraceEventType.Stop.ToString())
		End Sub

		''' <summary>
		'''     Collects ranges [start, end] for all varying <c>DoubleParameters</c>
		'''     and creates a <c>ParamGroup</c> for each parameter.
		''' </summary>
		''' <param name="mDoubleParamGroupList"> The list of varying parameter ranges</param>
		Public Sub collectVaryingParameters(ByVal mDoubleParamGroupList As List(Of ParamGroup))
		End Sub


		''' <summary>
		''' Tests the raw option index 2 instead of comparing option strings as
		''' isLocalizedCorrosionPossible does.
		''' </summary>
		Public Function isTLCSelected() As Boolean
			Return CType(getParameter(NameList.CORROSION_TYPE), OptionParameter).CurrentOption = 2
		End Function

		''' <summary>
		''' Tests option index 3; selectCorrosionType accepts only 0 to 2, so this is True only if
		''' the parameter was set some other way.
		''' </summary>
		Public Function isCO2Selected() As Boolean
			Return CType(getParameter(NameList.CORROSION_TYPE), OptionParameter).CurrentOption = 3
		End Function

		''' <summary>Checks whether a condensation model is available</summary>
		''' <returns> True if a condensation model is available, otherwise false</returns>
		Public Function hasCondensationModel() As Boolean
			Return getModel(NameList.MODEL_TYPE_CONDENSATION) IsNot Nothing
		End Function

		''' <summary>
		''' Copies inclination and diameter from mCurrentSection into the case's parameters;
		''' mCurrentSection must be set before the call.
		''' </summary>
		Public Sub updateSection()
			getParameter(NameList.SECTION_INCLINATION).setValue(mCurrentSection.getInclination(), True, True, False)
			getParameter(NameList.SECTION_DIAMETER).setValue(mCurrentSection.getDiameter(), True, True, False)
		End Sub

		Private Sub doAutoCalculate(ByRef model As AbstractModel)
			' `And` does not short-circuit, so areSubProcsDone is called even when model is
			' Nothing; the calculation runs only when both hold.
			If Not model Is Nothing And areSubProcsDone() Then
				model.autoCalculate()
			End If
		End Sub
	End Class

	Partial Public Class EmptyComposition
		Inherits ChemistryModel

		Public Sub New(ByRef cc As AggregateModel)
			MyBase.New(cc)
		End Sub

		Public Overrides Sub setupParamsDependency()
			' Marks both gas contents as dependent on total pressure.
			CType(getParameter(NameList.CO2_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
			CType(getParameter(NameList.H2S_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
		End Sub


		''' <summary>
		''' NaN marks the constant as not available from this placeholder; arithmetic with NaN
		''' yields NaN.
		''' </summary>
		Public Overrides Function getK_CO2_ca() As Double
			Return Double.NaN
		End Function

		''' <summary>
		''' The parent argument is ignored; the clone is attached to the same case as this model.
		''' </summary>
		Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
			Return New EmptyComposition(getCorrosionCase())
		End Function
	End Class

	Partial Public Class EmptyGasLiquidFlow
		Inherits FlowModel

		Public Sub New(ByRef cc As AggregateModel)
			MyBase.New(cc)
		End Sub
		Public Overrides Function getFlowType() As Integer
			' Returns 99, a value outside FlowTypeEnum's 0 to 11.
			Return 99
		End Function

		Public Overrides Function IsLogScale() As Boolean
			Return True
		End Function

		''' <summary>
		''' NaN rather than zero, so a pressure drop from this placeholder cannot pass for a real
		''' result.
		''' </summary>
		Public Overrides Function calcPressureDrop() As Double
			Return Double.NaN
		End Function

		Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
			Return New EmptyGasLiquidFlow((getCorrosionCase()))
		End Function
	End Class

	''' <summary>This is either a <em>Flow Line</em> or a <em>Heat-Transfer Line</em></summary>
	<Serializable> _
	Public MustInherit Class AbstractPipeline
		Inherits AbstractModel

		''' <summary>
		''' Passes the case and the model-type string to AbstractModel unchanged.
		''' </summary>
		Protected Sub New(ByVal cc As AggregateModel, ByVal MODEL_TYPE_PIPELINE As String)
			MyBase.New(cc, MODEL_TYPE_PIPELINE)

		End Sub

		''' <summary>
		''' Sets only the model type to the pipeline type; no case is attached here.
		''' </summary>
		Protected Sub New()
			mModelType = NameList.MODEL_TYPE_PIPELINE
		End Sub

		''' <summary>
		''' Each plot accessor returns Nothing unless a subclass overrides it, so callers must
		''' handle a missing axis, parameter or title.
		''' </summary>
		Public Overridable Function getPlotXAxisName() As String
			Return Nothing
		End Function

		Public Overridable Function getPlotYAxisName() As String
			Return Nothing
		End Function

		Public Overridable Function getPlotXAxisParam() As AbstractParameter
			Return Nothing
		End Function

		Public Overridable Function getPlotYAxisParam() As AbstractParameter
			Return Nothing
		End Function

		Public Overridable Function getPlotTitle() As String
			Return Nothing
		End Function

		' The sections of the line, in display order, and the walk along them during a line run.
		Public MustOverride Function getSectionTable() As Hashtable
		Public MustOverride Function getAllSections() As ParamGroup()
		Public MustOverride Function getSection(ByVal index As Integer) As linetopography.PipeSection
		Public MustOverride Function getPipeSection(ByVal secName As String) As ParamGroup
		Public MustOverride Function genSectionName() As String
		Public MustOverride Sub changeSectionName(ByVal modelName As String, ByVal displayName As String)
		Public MustOverride Sub copySection(ByVal selectedSec As linetopography.PipeSection)
		Public MustOverride Sub removeSection(ByVal p As linetopography.PipeSection, Optional ByVal notify As Boolean = True)
		Public MustOverride Sub removeAllSections()
		Public MustOverride Sub setSelectedPipeSection(ByVal secName As String)
		Public MustOverride Function getSelectionPipeSection() As linetopography.PipeSection
		Public MustOverride Sub addInsulationLayer()
		Public MustOverride Sub removeInsulationLayer()
		Public MustOverride Sub updateState()
		Public MustOverride Function getPlotSeries() As ArrayList
		Public MustOverride Function getTotalPointCount() As Double
		Public MustOverride Function getCurrentLength() As Double
		Public MustOverride Sub resetPipeLine()
		''' <summary>
		''' getNextSection and isLastSection take the section ByRef, so an implementation may
		''' replace the caller's variable while stepping along the line.
		''' </summary>
		Public MustOverride Function getNextSection(ByRef section As linetopography.PipeSection) As linetopography.PipeSection
		Public MustOverride Function isLastSection(ByRef section As linetopography.PipeSection) As Boolean

	End Class
End Namespace
