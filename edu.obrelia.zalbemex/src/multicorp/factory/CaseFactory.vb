' Builds corrosion case models and loads saved cases from XML input, upgrading older input layouts
' before the model reads them. One shared factory instance is handed out. createModel takes the
' corrosion case prototype, registers it with DataController and sets default option availability
' and selections. Loading a named case first builds such a default model, then reads the case
' file, deep-copies it and passes both trees to convertfile. convertfile reads the file version
' from a top-level comment and runs, in ascending order, each upgrade step whose threshold the
' version is below. The upgraded tree is kept in InputXML and read into the model, which is then
' marked as existing.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace multicorp.factory

    Public Class CaseFactory
        Inherits AbstractModelFactory

        ''' <summary>
        ''' Created on the first getCaseFactory call and returned by every later call.
        ''' </summary>
        Private Shared factoryInstance As CaseFactory
        ''' <summary>
        ''' Holds the converted input of the most recently loaded case, so each load overwrites it.
        ''' </summary>
        Private mcinput As XDocument

        Public Property InputXML() As XDocument
            Get
                Return mcinput
            End Get
            Set(ByVal value As XDocument)
                mcinput = value
            End Set
        End Property

        ''' <summary>
        ''' Lazy creation: the first call builds the instance and later calls reuse it, so InputXML
        ''' is shared by all callers.
        ''' </summary>
        Public Shared Function getCaseFactory() As CaseFactory
            If factoryInstance Is Nothing Then factoryInstance = New CaseFactory
            Return factoryInstance
        End Function

        Public Overrides Function createModel() As AbstractModel
            ' The prototype is fetched by name, and the result is used as an AbstractCase
            ' throughout the method.
            Dim model As AbstractCase = ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_CORROSION_CASE)

            'Replace with the real copy of the prototypes
            DataController.setCorrosionCase(model)


            ' Post-initialisation runs before any option is touched, and CASE_ACTION marks the
            ' model as a new case; the loading overload later changes it to Existing.
            model.performPostInitializationTasks()
            model.CASE_ACTION = AggregateModel.CaseAction.[New]

            'temporarily setting: Corrosion Type (for testing fc-corrosion only)
            CType(model.getParameter(NameList.CORROSION_TYPE), OptionParameter).setOptionEnabled(3, False)
            CType(model.getParameter(NameList.CORROSION_TYPE), OptionParameter).setOptionEnabled(4, False)
            CType(model.getParameter(NameList.CORROSION_TYPE), OptionParameter).setOptionEnabled(2, True)

            'temporarily setting: Flow Type: To allow pure water flow runs
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(5, False)
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(6, False)
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(7, False)
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(9, False)
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(10, False)
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(8, False)
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOptionEnabled(11, False)

            'assume single point corrosion for now
            CType(model.getParameter(NameList.SIMU_TYPE), OptionParameter).setOptionEnabled(0, False)
            CType(model.getParameter(NameList.SIMU_TYPE), OptionParameter).setOptionEnabled(1, False)
            CType(model.getParameter(NameList.SIMU_TYPE), OptionParameter).setOptionEnabled(2, False)
            CType(model.getParameter(NameList.SIMU_TYPE), OptionParameter).setOptionEnabled(3, False)

            ' Each selection is followed by its change handler, in this order: corrosion type,
            ' flow type, simulation engine, simulation type. This lets each handler see the
            ' selections made before it.
            CType(model.getParameter(NameList.CORROSION_TYPE), OptionParameter).setOption(1)
            model.onCorrosionTypeChanged()
            CType(model.getParameter(NameList.FLOW_TYPE), OptionParameter).setOption(1)
            model.onFlowTypeChanged()
            CType(model.getParameter(NameList.SIMULATION_ENGINE), OptionParameter).setOption(2)
            model.onSimulationEngineChanged()
            CType(model.getParameter(NameList.SIMU_TYPE), OptionParameter).setOption(0)
            model.onSimulationTypeChanged()

            ' Corrosion type is set to 1 again after all handlers have run, so it ends at option 1
            ' whatever those handlers changed.
            CType(model.getParameter(NameList.CORROSION_TYPE), OptionParameter).CurrentOption = 1

            Return model
        End Function

        ''' <summary>
        ''' Always starts from the default model of createModel, so any value the file does not
        ''' supply keeps the default set there.
        ''' </summary>
        Public Overloads Function createModel(ByVal caseName As String, ByVal casePath As String) As AbstractCase
            Trace.WriteLine("Loading case: " & caseName, TraceEventType.Information.ToString)
            Dim casemodel As AbstractCase = createModel()
            casemodel.fileManager.setFileStructure(caseName, casePath)
            ' The DataController entry switches to this case's ID before its input is read.
            DataController.changeCaseEntry(casemodel.fileManager.CaseID)
            Dim temp As XDocument = New XDocument
            temp = casemodel.fileManager.getInputStream()
            ' The XDocument copy constructor deep-copies temp, so convertfile can read the
            ' original layout from temp while it edits newXml.
            Dim newXml As XDocument = New XDocument(temp)
            convertfile(temp, newXml)
            Me.InputXML = newXml
            casemodel.readInputValue(newXml)
            ' State is identified only after all values are read. The case is then marked
            ' Existing, replacing the New set by createModel.
            casemodel.identifyState()

            casemodel.CASE_ACTION = AggregateModel.CaseAction.Existing
            Trace.WriteLine("Loaded case file successfully", TraceEventType.Information.ToString)
            Return casemodel
        End Function


        ''' <summary>
        ''' Only top-level nodes are scanned, so the version comment must sit directly under the
        ''' document. Comments whose text does not parse as a Version are skipped. Example: version
        ''' 5.2.0 skips the 5.1.204 step and runs the 5.2.104, 5.3.3 and 5.5.2 steps in that order.
        ''' </summary>
        Public Sub convertfile(ByVal oldXML As XDocument, ByVal newXML As XDocument)
            For Each e As XNode In oldXML.Nodes
                If TypeOf e Is XComment Then
                    Dim cmt As XComment = e
                    Dim versionParsed As Boolean = False
                    Try
                        Dim casevertemp As Version = New Version(cmt.Value.Replace("Multicorp Xml Input File", "").Trim)
                        versionParsed = True
                        Dim versionToCompare As Version = New Version("5.1.204")
                        If casevertemp < versionToCompare Then
                            convertfile_5_1_204(oldXML, newXML)
                        End If
                        versionToCompare = New Version("5.2.104")
                        If casevertemp < versionToCompare Then
                            convertfile_5_2_104(oldXML, newXML)
                        End If
                        versionToCompare = New Version("5.3.3")
                        If casevertemp < versionToCompare Then
                            convertfile_5_3_003(oldXML, newXML)
                        End If
                        versionToCompare = New Version("5.5.2")
                        If casevertemp < versionToCompare Then
                            convertfile_5_5_001(oldXML, newXML)
                        End If
                    Catch ex As Exception
                        ' A parse failure is swallowed only before versionParsed is set. Any
                        ' exception raised by a conversion step is rethrown to the caller.
                        If versionParsed Then Throw
                    End Try

                End If
            Next
        End Sub

        ''' <summary>
        ''' The old pipeline model is removed from newXML. Its sections are reshaped inside oldXML
        ''' and then placed in a freshly built pipeline model. Because those sections still have a
        ''' parent in oldXML, LINQ to XML adds copies of them to newXML.
        ''' </summary>
        Public Sub convertfile_5_1_204(ByVal oldXML As XDocument, ByVal newXML As XDocument)

            'remove the pipeline control panel

            Dim pcp As XElement = (From model In newXML.Descendants(XName.Get("Model", "")) Where model.@className = "edu.obrelia.zalbemex.multicorp.linetopography.PipeLineModel").FirstOrDefault
            If (Not pcp Is Nothing) Then
                pcp.Remove()
            End If


            'transform old 4 sections into 1. 
            Dim tempSections As List(Of XElement) = New List(Of XElement)
            ' Each PipeSection group becomes a ParamRow and keeps its className, which the 5.2.104
            ' step relies on when it renumbers rows.
            For Each el As XElement In From element In oldXML.Descendants(XName.Get("ParamGroup", "")) Where element.@className = "edu.obrelia.zalbemex.multicorp.linetopography.PipeSection"
                el.Name = "ParamRow"
                ' Columns shift up from the highest first, col3 to col4 and then col2 to col3.
                ' This keeps the col3 lookup from finding a group that was just renamed from col2.
                Dim s3 As XElement = (From s In el.Descendants(XName.Get("ParamGroup", "")) Where s.@name = "PipeSection_col3").FirstOrDefault
                If (Not s3 Is Nothing) Then
                    s3.Attribute(XName.Get("name", "")).SetValue("PipeSection_col4")
                    s3.Attribute(XName.Get("displayOrder", "")).SetValue("4")
                End If
                Dim s1 As XElement = (From s In el.Descendants(XName.Get("ParamGroup", "")) Where s.@name = "PipeSection_col2").FirstOrDefault
                If (Not s1 Is Nothing) Then
                    s1.Attribute(XName.Get("name", "")).SetValue("PipeSection_col3")
                    s1.Attribute(XName.Get("displayOrder", "")).SetValue("3")
                End If
                Dim s0 As XElement = (From s In el.Descendants(XName.Get("ParamGroup", "")) Where s.@name = "PipeSection_col1").FirstOrDefault
                If (Not s0 Is Nothing) Then
                    ' col1 is detached, but it keeps its children. The new col1 is built from
                    ' copies of its geometry parameters, and a fixed Section Input Type option
                    ' with selection 0 is added.
                    s0.Remove()
                    'Put section name 0
                    el.Add(<ParamGroup className="edu.obrelia.zalbemex.multicorp.basemodel.ParamGroup" displayName="" name="PipeSection_col1" displayOrder="1">
                               <ParamGroup className="edu.obrelia.zalbemex.multicorp.basemodel.ParamGroup" displayName="" name="Pipe Section Design" displayOrder="1">
                                   <ParamGroup className="edu.obrelia.zalbemex.multicorp.basemodel.ParamGroup" displayName="" name="Length and Inclination" displayOrder="1">
                                       <%= getParameter(s0, "Section Inclination") %>
                                       <%= getParameter(s0, "Section Length") %>
                                       <Parameter className="edu.obrelia.zalbemex.multicorp.param.OptionParameter" name="Section Input Type" paramTemplateName="" currentSelection="0"/>
                                   </ParamGroup>
                                   <ParamGroup className="edu.obrelia.zalbemex.multicorp.basemodel.ParamGroup" displayName="" name="Start Point" displayOrder="2">
                                       <%= getParameter(s0, "Start X") %>
                                       <%= getParameter(s0, "Start Y") %>
                                   </ParamGroup>
                                   <ParamGroup className="edu.obrelia.zalbemex.multicorp.basemodel.ParamGroup" displayName="" name="End Point" displayOrder="2">
                                       <%= getParameter(s0, "End Y") %>
                                       <%= getParameter(s0, "End X") %>
                                   </ParamGroup>
                               </ParamGroup>
                           </ParamGroup>)
                End If
                ' Pipe Properties is read from the detached col1. Inclination and length are
                ' removed from it before it is wrapped as the new col2, because they already moved
                ' into the new col1.
                Dim pprop As XElement = (From pp In s0.Descendants(XName.Get("ParamGroup", "")) Where pp.@name = "Pipe Properties").FirstOrDefault
                If (Not pprop Is Nothing) Then
                    getParameter(pprop, "Section Inclination").Remove()
                    getParameter(pprop, "Section Length").Remove()
                    el.Add(<ParamGroup className="edu.obrelia.zalbemex.multicorp.basemodel.ParamGroup" displayName="" name="PipeSection_col2" displayOrder="2">
                               <%= pprop %>
                           </ParamGroup>)
                End If
                tempSections.Add(el)
            Next

            ' All reshaped sections go into one ParamTable, in the order they were found in
            ' oldXML.
            Dim pipelinemodel As XElement = <Model className="edu.obrelia.zalbemex.multicorp.linetopography.PipeLineModel" name="PipeLine" displayName="">
                                                <ParamTable className="edu.obrelia.zalbemex.multicorp.basemodel.ParamTable" displayName="" name="Pipeline Control Panel" displayOrder="1"><%= tempSections.ToArray() %>
                                                </ParamTable>
                                            </Model>
            Dim aftermodel As XElement() = {pipelinemodel,
                                            <Model className="edu.obrelia.zalbemex.multicorp.postprocessing.LineModelResult" name="Corrosion Result" displayName="Post Processing">
                                                <Note>Enter Note here...</Note>
                                            </Model>}
            ' The pipeline and result models are inserted after the CondensationModel if one
            ' exists. Otherwise they go after the first FlowModel. If neither exists, they are not
            ' inserted.
            Dim currentModel As XElement = (From model In newXML.Descendants(XName.Get("Model", "")) Where model.@className = "edu.obrelia.zalbemex.multicorp.condensation.CondensationModel").FirstOrDefault
            If (Not currentModel Is Nothing) Then
                currentModel.AddAfterSelf(aftermodel)
            Else
                Dim fmnames As IEnumerable(Of XElement) = From model In newXML.Descendants(XName.Get("Model", "")) Where model.@name = "FlowModel"
                If fmnames.Count > 0 Then
                    fmnames.FirstOrDefault.AddAfterSelf(aftermodel)
                End If
            End If

            'Temporary to solve comparing case from 5.0 to convert to 5.5
            If (From model In newXML.Descendants(XName.Get("Note", "")) Select model).Count = 0 Then
                ' Runs only when no Note exists anywhere. If the result model was inserted above,
                ' its Note already counts, so the loop runs only when neither anchor model was
                ' found.
                For Each m As XElement In newXML.Descendants(XName.Get("Model", ""))
                    m.Add(<Note>Enter Note here...</Note>)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Moves ParamTable and ParamRow class names from the multicorp basemodel namespace to the
        ''' modeling one. Rows with any other className, such as PipeSection rows, keep it.
        ''' </summary>
        Private Sub convertfile_5_2_104(ByVal oldXML As XDocument, ByVal newXML As XDocument)
            For Each model As XElement In newXML.Descendants(XName.Get("ParamTable", ""))
                If model.@className = "edu.obrelia.zalbemex.multicorp.basemodel.ParamTable" Then
                    model.@className = "edu.obrelia.zalbemex.modeling.basemodel.ParamTable"
                End If
            Next
            For Each model As XElement In newXML.Descendants(XName.Get("ParamRow", ""))
                If model.@className = "edu.obrelia.zalbemex.multicorp.basemodel.ParamRow" Then
                    model.@className = "edu.obrelia.zalbemex.modeling.basemodel.ParamRow"
                End If
            Next

            For Each model As XElement In newXML.Descendants(XName.Get("ParamRow", ""))
                ' Only the last character of the name is compared, so "Section 12" is checked as
                ' 2. Example: a PipeSection row named "Section 3" with displayOrder 2 is renamed
                ' "Section 1".
                Dim nametext As String = model.@name.Chars(model.@name.Length - 1)
                Dim displayorder As Integer = model.@displayOrder
                If CType(nametext, Integer) <> displayorder Then
                    If model.@className = "edu.obrelia.zalbemex.multicorp.linetopography.PipeSection" Then
                        model.@name = "Section " & (CType(model.@displayOrder, Integer) - 1)
                    End If
                End If
            Next
        End Sub

        Private Sub convertfile_5_3_003(ByVal oldXML As XDocument, ByVal newXML As XDocument)

            ' Applies only when pH Calculation has selection "1". The HCO3- value is read from the
            ' unconverted oldXML, while Alkalinity is updated in newXML.
            Dim model As XElement = (From mod1 In newXML.Descendants(XName.Get("Parameter", "")) Where mod1.@name = "pH Calculation").FirstOrDefault

            If Not model Is Nothing Then
                If model.@currentSelection = "1" Then
                    Dim mes As XElement = (From mod2 In oldXML.Descendants(XName.Get("Parameter", "")) Where mod2.@name = "HCO3-").FirstOrDefault
                    If mes IsNot Nothing Then
                        Dim nvn As XElement = (From mod3 In newXML.Descendants(XName.Get("Parameter", "")) Where mod3.@name = "Alkalinity").FirstOrDefault
                        ' The molecular weight for the HCO3- species is set before the unit
                        ' conversion call that follows it.
                        MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(mes.@name)
                        ' The HCO3- value is converted from the unit chosen by its unitIndex to
                        ' mol per liter. Alkalinity becomes the larger of that result and its
                        ' current value, so it never decreases. For example, a converted 0.002
                        ' against an existing 0.005 leaves 0.005.
                        nvn.@currentValue = Math.Max(Unit.MOL_PER_LITER.convertFrom(Double.Parse(mes.@currentValue), Unit.water_spec_concentration(Integer.Parse(mes.@unitIndex)), False), Double.Parse(nvn.@currentValue))
                    End If
                End If
            End If

            'convert simulation to specialized models

            Dim flovert As XElement = (From mod4 In newXML.Descendants(XName.Get("Model", "")) Where mod4.@name = "FlowModel").FirstOrDefault
            ' The flow model is renamed according to its class. A class not listed here keeps the
            ' name FlowModel.
            If (Not flovert Is Nothing) Then
                If flovert.@className = "edu.obrelia.zalbemex.multicorp.flow.SinglePhaseFlow" Then
                    flovert.@name = "SinglePhaseFlow"
                    flovert.@displayName = "Water Flow"
                ElseIf flovert.@className = "edu.obrelia.zalbemex.multicorp.flow.GasLiquidFlow" Then
                    flovert.@name = "GasLiquidFlow"
                    flovert.@displayName = "Gas-Water Flow"
                ElseIf flovert.@className = "edu.obrelia.zalbemex.multicorp.flow.LiquidLiquidFlow" Then
                    flovert.@name = "LiquidLiquidFlow"
                    flovert.@displayName = "Oil-Water Flow"
                ElseIf flovert.@className = "edu.obrelia.zalbemex.multicorp.flow.OilWaterWWFlow" Then
                    flovert.@name = "OilWaterWWFlow"
                    flovert.@displayName = "Oil-Water Flow"
                ElseIf flovert.@className = "edu.obrelia.zalbemex.multicorp.flow.ThreePhaseFlow" Then
                    flovert.@name = "ThreePhaseFlow"
                    flovert.@displayName = "Oil-Gas-Water Flow"
                End If
            End If

            ' The corrosion model is found by the generic model name and renamed, with its display
            ' name, to the NameList constants for its specific class.
            Dim corrosionmodel As XElement = (From model3 In newXML.Descendants(XName.Get("Model", "")) Where (model3.@name = NameList.MODEL_NAME_CORROSION_MODEL)).FirstOrDefault
            If (Not corrosionmodel Is Nothing) Then
                If corrosionmodel.@className = "edu.obrelia.zalbemex.multicorp.corrosion.point.MultiCorpModel" Then
                    corrosionmodel.@name = NameList.MODEL_NAME_MULTICORP
                    corrosionmodel.@displayName = NameList.MODEL_NAME_MULTICORP_DISP
                ElseIf corrosionmodel.@className = "edu.obrelia.zalbemex.multicorp.corrosion.multiplex.BatchModel" Then
                    corrosionmodel.@name = NameList.MODEL_NAME_BATCH_MODEL
                    corrosionmodel.@displayName = NameList.DISPLAY_NAME_BATCH_MODEL
                ElseIf corrosionmodel.@className = "edu.obrelia.zalbemex.multicorp.corrosion.multiplex.LineModel" Then
                    corrosionmodel.@name = NameList.MODEL_NAME_LINE_MODEL
                    corrosionmodel.@displayName = NameList.MODEL_NAME_LINE_MODEL_DISP
                End If
            End If

        End Sub

        Private Sub convertfile_5_5_000(ByVal oldXML As XDocument, ByVal newXML As XDocument)
            'change multiplex gas to multiplex liquid
            Dim corrtype As XElement = (From ct In newXML.Descendants(XName.Get("Parameter", "")) Where ct.@name = "Corrosion Type").FirstOrDefault
            If (Not corrtype Is Nothing) Then
                If Integer.Parse(corrtype.@currentSelection) = 0 Then
                    corrtype.@currentSelection = Integer.Parse(corrtype.@currentSelection) + 1
                End If
            End If
        End Sub

        ''' <summary>
        ''' Runs for files older than 5.5.2, according to the check in convertfile.
        ''' </summary>
        Private Sub convertfile_5_5_001(ByVal oldXML As XDocument, ByVal newXML As XDocument)

            'add the new run multiflash checkbox for branching batch to line
            Dim multiflash As XElement = (From ct In newXML.Descendants(XName.Get("Parameter", "")) Where ct.@name = "Run Multiflash").FirstOrDefault
            If (Not multiflash Is Nothing) Then
                ' The stored selection goes up by one, for example from 0 to 1. If no Run
                ' Multiflash parameter exists, nothing changes.
                multiflash.@currentSelection = Integer.Parse(multiflash.@currentSelection) + 1
            End If
        End Sub

        ''' <summary>
        ''' Searches all descendants of ps, not only its direct children, and returns the first
        ''' Parameter with a matching name attribute, or Nothing when there is no match.
        ''' </summary>
        Public Function getParameter(ByVal ps As XElement, ByVal name As String) As XElement
            Return (From pc As XElement In ps.Descendants(XName.Get("Parameter", "")) Where pc.@name = name).FirstOrDefault
        End Function
    End Class
End Namespace
