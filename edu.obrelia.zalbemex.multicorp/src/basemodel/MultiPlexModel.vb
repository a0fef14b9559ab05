' Abstract corrosion model that varies a chosen set of linear-range parameters and runs point
' simulations over their value combinations. A selection change goes through
' onVaryingParamsSelectionChanged, which rebuilds mVaryingParams from the visible, valid
' parameters of mDoubleParamGroupList, refreshes group visibility and then notifies selection
' listeners. genValuesMatrix gathers each varying parameter's values, and genCombinations expands
' them into every combination, seeded with the case's total pressure. simulate opens outputWriter,
' writes a header, prepares the run and hands the case folder and name to PointModel.
' stopSimulation is the step that closes that writer. Pause and continue go to the current point
' model before the base class.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util
Imports System.IO
Imports System.Threading
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports System.Math
Imports System.Xml.Linq


Namespace basemodel

    <Serializable()> Partial Public MustInherit Class MultiPlexModel

        Inherits CorrosionModel

        ''' <summary>
        ''' Starts with no output writer and an empty varying-parameter list, so list operations
        ''' work before any selection is made.
        ''' </summary>
        Public Sub New()
            outputWriter = Nothing
            mModelType = NameList.MODEL_TYPE_CORROSION_MODEL
            mVaryingParams = New List(Of VaryingParameter)
        End Sub


        ''' <summary>
        ''' Delegates to the two-argument constructor with the fixed multiplex model name.
        ''' </summary>
        Public Sub New(ByRef cc As AbstractCase)
            MyClass.New(cc, NameList.MODEL_NAME_MULTIPLEX_MODEL)

        End Sub


        ''' <summary>
        ''' READONLY takes priority; otherwise any selected varying parameter makes the state
        ''' EDITABLE, and none makes it VALID. Example: not read-only with 2 varying parameters
        ''' gives EDITABLE.
        ''' </summary>
        Public Overrides Function makeParameterState() As AbstractModel.ModelState
            Dim temp As AbstractModel.ModelState
            If (mState = AbstractModel.ModelState.READONLY) Then
                temp = AbstractModel.ModelState.READONLY
            ElseIf (mVaryingParams.Count > 0) Then
                temp = AbstractModel.ModelState.EDITABLE
            Else
                temp = AbstractModel.ModelState.VALID
            End If
            Return temp
        End Function

        Public Overrides Function makeOptionState() As AbstractModel.ModelState
            Return AbstractModel.ModelState.OPTIONAL
        End Function


        Public Overridable Sub collectDoubleParameters()

        End Sub

        ''' <summary>
        ''' Hides every visible parameter in the double groups and passes them as the removed list,
        ''' so the varying list and group visibility are rebuilt with nothing selected. Any
        ''' exception ends the work silently, without the listener notification.
        ''' </summary>
        Public Sub unSelectParameters()
            Try

                Dim paraList As New List(Of LinearRangeParameter)

                For Each G As ParamGroup In mDoubleParamGroupList

                    For Each P As AbstractParameter In G.getAllParameters
                        If P.IsVisible = True Then
                            paraList.Add(P)
                            P.IsVisible = False
                        End If

                    Next
                Next

                onVaryingParamsSelectionChanged(New List(Of LinearRangeParameter), paraList)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Re-points each linear-range parameter at the case's current parameter that has the same
        ''' base name. The try sits inside the loop, so one failing parameter does not stop the
        ''' others.
        ''' </summary>
        Public Sub updateBaseParams()
            Dim list As ArrayList = getAllParameters()
            If list Is Nothing Then Exit Sub

            For Each P As Object In list
                Try
                    If TypeOf P Is LinearRangeParameter Then
                        DirectCast(DirectCast(P, LinearRangeParameter), VaryingParameter).setParameter( _
                            getCorrosionCase.getParameter( _
                            DirectCast(DirectCast(P, LinearRangeParameter), VaryingParameter).BaseParam.ParamName))
                    End If
                Catch ex As Exception

                End Try
            Next
        End Sub
        ''' <summary>
        ''' Plain cast, so passing a varying parameter that is not a LinearRangeParameter raises
        ''' InvalidCastException.
        ''' </summary>
        Public Shared Function VaryingToLinearParameter(ByVal p As VaryingParameter) As LinearRangeParameter
            Return DirectCast(p, LinearRangeParameter)
        End Function

        Public Function getRequiredDoubleParametersInGroup() As List(Of ParamGroup)
            ' For the BLC corrosion type, a new list without the "Pipe Properties(V)" group is
            ' returned. Otherwise the model's own list is returned, and changes made by the caller
            ' reach the model.
            If getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getStringValue.Equals(NameList.BLC_CORROSION) Then
                Dim newList As New List(Of ParamGroup)
                For Each G As ParamGroup In mDoubleParamGroupList
                    If Not G.DisplayName.Equals("Pipe Properties(V)") Then
                        newList.Add(G)
                    End If
                Next
                Return newList
            Else
                Return mDoubleParamGroupList
            End If

        End Function

        ''' <summary>
        ''' paramAdded and paramRemoved are matched by name against each parameter's base name, and
        ''' parameters in neither list keep their current visibility.
        ''' </summary>
        Public Sub onVaryingParamsSelectionChanged(ByVal paramAdded As List(Of LinearRangeParameter), ByVal paramRemoved As List(Of LinearRangeParameter))
            Dim InnerParamList As ArrayList
            'update mVaryingParams
            Dim outerParamList As New List(Of AbstractParameter)
            ' Only parameters flagged valid are candidates. Every entry of these groups is
            ' enumerated as a LinearRangeParameter.
            For Each G As ParamGroup In mDoubleParamGroupList
                InnerParamList = G.getAllParameters
                For Each P As LinearRangeParameter In InnerParamList
                    If (P.Vaild) Then outerParamList.Add(P)
                Next
            Next

            If mVaryingParams Is Nothing Then
                mVaryingParams = New List(Of VaryingParameter)
            Else
                ' Cleared in place rather than replaced, so holders of the list returned by
                ' getVaryingParameters see the rebuilt contents.
                mVaryingParams.Clear()
            End If

            Dim varP As LinearRangeParameter
            For Each P As AbstractParameter In outerParamList
                varP = TryCast(P, LinearRangeParameter)

                If varP IsNot Nothing Then
                    For Each paraA As LinearRangeParameter In paramAdded
                        If DirectCast(varP, VaryingParameter).BaseParam.ParamName = paraA.ParamName Then
                            P.IsVisible = True
                        End If
                    Next

                    ' Removals are applied after additions, so a name that appears in both lists
                    ' ends up hidden.
                    For Each paraR As LinearRangeParameter In paramRemoved
                        If DirectCast(varP, VaryingParameter).BaseParam.ParamName = paraR.ParamName Then
                            P.IsVisible = False
                        End If
                    Next

                    ' The rebuilt varying list is exactly the valid parameters left visible after
                    ' both passes.
                    If P.IsVisible Then addVaryingParameter(P)

                End If

            Next

            'update isVisible of Group after changing isVisible of parameters
            For Each G As ParamGroup In getParamGroups()
                ' A group is shown only if at least one of its parameters is visible. This covers
                ' every group from getParamGroups, not only the double groups.
                G.isVisible = False
                For Each P As AbstractParameter In G.getAllParameters
                    If P.IsVisible Then
                        G.isVisible = True
                        Exit For
                    End If
                Next
            Next

            ' Runs last so listeners see the final varying list and visibility.
            notifyParameterSelectionListener()
        End Sub

        Public Overrides Function useCreateCaseButton() As Boolean
            Return False
        End Function

        Public Sub notifyParameterSelectionListener()
            ' Only listeners that implement VaryingParameterSelectionListener are called; other
            ' listeners are skipped.
            For Each L As IListener In mModelListener
                If TypeOf L Is VaryingParameterSelectionListener Then
                    DirectCast(L, VaryingParameterSelectionListener).onVaryingParameterSelectionChanged()
                End If
            Next
        End Sub

        Public Overridable Sub declareParamsToWrap()
            ' Creates the name list lazily; overriding models are expected to add their names
            ' after this base call.
            If mNamesOfParamToWrap Is Nothing Then
                mNamesOfParamToWrap = New List(Of String)
            End If
        End Sub

        Public Sub addVaryingParameter(ByVal P As VaryingParameter)
            mVaryingParams.Add(P)
        End Sub

        Public Overridable Function getAll_DOUBLE_ParamsInList() As List(Of Parameter)

        End Function
        Public Overrides Function getParameterArray() As edu.obrelia.zalbemex.modeling.param.AbstractParameter()
            Return MyBase.getParameterArray()
        End Function

        ''' <summary>
        ''' Returns the live list, not a copy.
        ''' </summary>
        Public Function getVaryingParameters() As List(Of VaryingParameter)
            Return mVaryingParams
        End Function

        Protected Sub designCases()

        End Sub

        Public Overridable Sub setVaryingParameter(ByVal VPs As List(Of VaryingParameter))
        End Sub


        Public Function lastParameterRun() As AbstractParameter
            Return Nothing
        End Function

        Public Overrides Sub readParamNode(ByVal xInputDoc As XDocument, ByVal nodeName As String)
            MyBase.readParamNode(xInputDoc, nodeName)

        End Sub

        Public Overrides Sub generateParamsOfModel(ByVal xNode As XElement, ByVal isOverwriting As Boolean)
            ' When an existing case gets a new model, the node's parameters are generated first
            ' and the base generation then runs on top of them.
            If (DataController.getCorrosionCase.CASE_ACTION = AggregateModel.CaseAction.OldCase_NewModel) Then
                generateParamsOfNode(xNode)
            End If
            MyBase.generateParamsOfModel(xNode, isOverwriting)
        End Sub

        Public Overrides Sub readModelAttributes(ByVal isOverwriting As Boolean)
            MyBase.readModelAttributes(isOverwriting)
            ' Hook that runs after the base attributes are read, so current-value fields can be
            ' built from loaded values.
            finishConstructCurrentValueFields()
        End Sub

        Public Overrides Sub writeCaseFile(ByRef caseFileStream As StreamWriter)
        End Sub

        ''' <summary>
        ''' Check if all the runs were successful 
        ''' </summary>
        Public Overrides Function wasSimulationSuccess() As Boolean
            Dim iCur As Integer = getParameter(NameList.SIMU_COUNT_CURRENT).getIntegerValue
            Dim iTotal As Integer = getParameter(NameList.SIMU_COUNT_TOTAL).getIntegerValue
            ' Success means both counters are nonzero and equal. Example: 5 of 5 gives True, 4 of
            ' 5 gives False, 0 of 0 gives False.
            If iTotal = 0 Or iCur = 0 Then
                Return False
            Else
                Return iCur = iTotal
            End If


        End Function
        Public Overrides Sub modifyContent(ByVal xDoc As XDocument, ByVal xDocType As Integer, ByVal xDocPath As String)
            MyBase.modifyContent(xDoc, xDocType, xDocPath)


        End Sub

        Public Overrides Sub resetModel()

        End Sub

        ''' <summary>
        '''  Make a new Point Model for the case
        ''' </summary>
        Public Function makeNewPointModel(ByRef corrCase As AbstractCase) As PointModel
            ' Defaults are read before the simulation duration is copied from this model, so the
            ' copied duration is not overwritten by a default.
            Dim temp As PointModel = corrCase.makeNewPointModel()
            temp.readDefaultValue()
            temp.copySimDuration(Me)
            Return temp
        End Function

        ''' <summary>
        ''' Opened in simulate and closed in stopSimulation; it is Nothing until simulate runs.
        ''' </summary>
        Protected outputWriter As StreamWriter

        Public Overrides Sub simulate()
            MyBase.simulate()

            ' The path is the temp folder and the generated file name joined by plain
            ' concatenation, with no separator added.
            outputWriter = New StreamWriter(DataController.getCorrosionCase(DataController.currentCaseID).fileManager.mtempFolderPath & DataController.getCorrosionCase(DataController.currentCaseID).fileManager.generateOutputFileName)
            ' AutoFlush writes each row to disk as soon as it is written, so the file stays
            ' current during a long run.
            outputWriter.AutoFlush = True
            createHeaderForOutputFile(outputWriter)
            prepareSimulation()

            ' Folder and case name are joined with a comma into one string, which is passed to
            ' PointModel together with its length.
            Dim caseDirAndName As String = DataController.getCorrosionCase(DataController.currentCaseID).fileManager.mtempFolderPath & "," & _
                                                     DataController.getCorrosionCase(DataController.currentCaseID).fileManager.CaseName
            PointModel.setCaseDirAndName_F(caseDirAndName, caseDirAndName.Length)

        End Sub
        Public Overrides Sub startSimulation()
            'multi point models run one by one within one cluster

            If isReadyForSimulation(True) Then
                ' simulate runs on a background thread held in thdRunSimu, so the caller returns
                ' at once. Nothing starts if the readiness check fails.
                thdRunSimu = New Thread(AddressOf Me.simulate)
                thdRunSimu.Start()

            End If

        End Sub

        Public Function genValuesMatrix() As Dictionary(Of LinearRangeParameter, Double())
            ' Maps each varying parameter to its value array. Dictionary.Add throws if the same
            ' parameter appears twice in mVaryingParams.
            Dim matrix As New Dictionary(Of LinearRangeParameter, Double())
            For Each P As VaryingParameter In mVaryingParams
                matrix.Add(P, P.getValues)
            Next
            Return matrix
        End Function


        Public Function genCombinations(ByVal l As Dictionary(Of LinearRangeParameter, Double())) As List(Of ACombination)
            Dim combList As New List(Of ACombination)
            Dim tempCombList As New List(Of ACombination)

            If combList.Count = 0 Then
                ' Seed combination built from the case's total pressure. With no varying
                ' parameters, this single combination is the result.
                combList.Add(New ACombination(getCorrosionCase().getParameter(NameList.TOTAL_PRESSURE).getDoubleValue))
            End If

            ' Each parameter multiplies the combination count by its number of values. Example: 3
            ' and 2 values give 1, then 3, then 6 combinations. A parameter with no values leaves
            ' none.
            For Each KVPair As KeyValuePair(Of LinearRangeParameter, Double()) In l
                For Each comb As ACombination In combList
                    For Each v As Double In KVPair.Value
                        Dim newComb As ACombination = comb.addValue(KVPair.Key, v)
                        ' When total pressure itself varies, the combination's total pressure
                        ' follows the varied value instead of the case seed.
                        If DirectCast(KVPair.Key, VaryingParameter).BaseParam.ParamName = NameList.TOTAL_PRESSURE Then
                            newComb.setTotalPressure(v)
                        End If
                        tempCombList.Add(newComb)

                    Next
                Next

                ' Replaces the working list with this round's expansion before the next parameter
                ' is processed.
                combList.Clear()
                combList.AddRange(tempCombList)
                tempCombList.Clear()
            Next

            Return combList

        End Function
        Public Shared Sub genCombinations(ByVal valueMatrix As List(Of Double()), ByVal indexParam As Integer, ByVal aCombin As Double(), ByVal allCombins As List(Of Double()))


        End Sub

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Protected functions
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Protected Overridable Sub createHeaderForOutputFile(ByVal fs As StreamWriter)

        End Sub

        Protected Overridable Sub finishConstructCurrentValueFields()

        End Sub

        Protected Overridable Sub updateCurrentValueFields()

        End Sub

        Public Overrides Sub pauseSimulation()
            Try
                ' The current point model is paused before the base state changes. Errors are
                ' traced, not thrown.
                mCurSinglePModel.pauseSimulationWithoutState()
                MyBase.pauseSimulation()
                Trace.WriteLine("Simulation is paused.", System.Diagnostics.TraceEventType.Suspend.ToString())

            Catch ex As Exception
                Trace.WriteLine("Failed to pause " & ex.Message, TraceEventType.Error.ToString)
            End Try
        End Sub

        Public Overrides Sub continueSimulation()
            Try
                ' Resumes the current point model first, then updates the base state.
                mCurSinglePModel.continueSimulationWithoutState()
                MyBase.continueSimulation()
                Trace.WriteLine("Simulation continues...", System.Diagnostics.TraceEventType.Start.ToString)
            Catch ex As Exception
                Trace.WriteLine("Failed to continue simulation.", System.Diagnostics.TraceEventType.Error.ToString)
            End Try

        End Sub


        Public Overrides Sub stopSimulation()
            Try
                MyBase.stopSimulation()
                ' Closes the writer opened by simulate after the base stop. A failure here is
                ' traced rather than thrown.
                outputWriter.Close()

            Catch ex As Exception
                Trace.WriteLine("Failed to stop simulation.", System.Diagnostics.TraceEventType.Error.ToString)
            End Try
        End Sub

    End Class

End Namespace
