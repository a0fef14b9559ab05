' Models one straight pipeline section as a segment in the X-Y plane, and derives the values that
' later calculations read from it. calculating sets the start point from the previous section's
' end point, or from the origin for the first section. It then derives the end point from length
' and inclination, or length and inclination from the end point, and splits the section into steps
' whose length stays within the hard limit. A cursor (currentPoint, moveToNext, isSimulated) walks
' the step points. Helper functions turn the section's parameters into area, burial depth,
' insulation terms and a friction factor.
Imports edu.obrelia.zalbemex.modeling
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.util.units

Namespace linetopography
''' <summary>
''' A sub-row of the pipeline's parameter table, so the section is kept in the pipeline's section
''' list that calculating searches by display name.
''' </summary>
<Serializable()> _
Public Class PipeSection
    Inherits ParamRow


    ''' <summary>
    ''' The section is shown as a sub-row in tables and starts with its own empty parameter
    ''' hashtable.
    ''' </summary>
    Public Sub New(ByRef parent As AbstractModel, ByVal displayName As String)
        MyBase.New(parent, displayName)
        mParent = parent
        mTemplateName = NameList.MODEL_TYPE_PIPESECTION
        mModelName = displayName
        MyBase.showInTable = ShowInTableOptions.IS_SUB_ROW
        mParamHashTable = New Hashtable()
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: set the start point, complete the geometry for the chosen
    ''' input mode, derive the step length, then mark the model finished.
    ''' </summary>
    Public Overrides Sub calculating()

        Dim pipeline As PipeLine = DataController.getCorrosionCase().getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim sectList() As ParamGroup = pipeline.getAllSections()
        ' The counter starts at -1 so that the first section gets index 0. The loop stops at the
        ' first name match, so duplicate display names resolve to the earliest section.
        Dim sectID As Integer = -1
        For Each sect As PipeSection In sectList
            sectID = sectID + 1
            If sect.DisplayName.Equals(Me.DisplayName) Then
                Exit For
            End If
        Next
        If (sectID = -1) Then Throw New MulticorpException("Line section " & Me.DisplayName & " not found for calculation!")

        ' Only the first section is pinned to the origin; every later section is chained to its
        ' predecessor.
        If sectID = 0 Then
            pipeline.getSection(sectID). _
                getParameter("Start Point", NameList.START_X_PARAMETER). _
                setValue(0, True, True, False)
            pipeline.getSection(sectID). _
                getParameter("Start Point", NameList.START_Y_PARAMETER). _
                setValue(0, True, True, False)
        Else
            ' This reads the previous section's stored end point without recalculating it. Earlier
            ' sections must therefore already be calculated, or this start point picks up a stale
            ' end point.
            pipeline.getSection(sectID). _
                       getParameter("Start Point", NameList.START_X_PARAMETER). _
                       setValue(pipeline.getSection(sectID - 1). _
                                getParameter("End Point", NameList.END_X_PARAMETER). _
                                getDoubleValue(), True, True, False)
            pipeline.getSection(sectID). _
                       getParameter("Start Point", NameList.START_Y_PARAMETER). _
                       setValue(pipeline.getSection(sectID - 1). _
                                getParameter("End Point", NameList.END_Y_PARAMETER). _
                                getDoubleValue(), True, True, False)
        End If

        ' In length-and-inclination mode the end point is derived; in every other mode the entered
        ' end point is kept and length and inclination are derived from it.
        If Me.getParameter(NameList.SECTION_INPUT_TYPE).getStringValue.Equals(NameList.LENGTH_AND_INCLINATION) Then
            calculateEndPoint()
        Else
            calculateLenAndIncl()
        End If

        ' This must follow the geometry step, because it reads SECTION_LENGTH, which
        ' calculateLenAndIncl may just have rewritten.
        Call calculateStepLength()
        setCalcDone()
    End Sub

    ''' <summary>
    ''' Step length is section length divided by the number of steps. If the hard limit of
    ''' STEP_LENGTH rejects that value, the step count is raised to the smallest count that fits,
    ''' and the step length is computed again. With a step count of zero the division yields
    ''' infinity for a positive length, and so falls into the limit path.
    ''' </summary>
    Private Sub calculateStepLength()
        'get total section length
        Dim secLen As Double = Me.getParameter(NameList.SECTION_LENGTH).getDoubleValue()
        'get number of step
        Dim numOfStep As Double = Me.getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue()
        'calculate step length
        Dim stepLen As Double = secLen / numOfStep
        'set the value to Step Length parameter
        Try
            Me.getParameter(NameList.STEP_LENGTH).setValue(stepLen, True, True, False)
        Catch e As OutOfHardLimitsException
            ' The user's step count is overwritten here, so after calculation the stored step
            ' count can be higher than the value that was entered.
            Me.getParameter(NameList.PIPESECTION_NUMBER_STEP).setValue(getMinStepPossible(), True, True, False)
            calculateStepLength()
        End Try
    End Sub

    ''' <summary>
    ''' The smallest step count whose step length does not exceed the hard upper limit. For example,
    ''' a length of 1000 with an upper limit of 30 gives Ceiling(33.33) = 34 steps of about 29.41
    ''' each.
    ''' </summary>
    Private Function getMinStepPossible() As Integer
        'get total section length
        Dim secLen As Double = Me.getParameter(NameList.SECTION_LENGTH).getDoubleValue()
        'get the highest limit of the step length parameter
        Dim upperLimit As Double = DirectCast(Me.getParameter(NameList.STEP_LENGTH), Parameter).getHardUpperLimit()
        'calculate step length
        Dim minNumOfStep As Integer = Math.Ceiling(secLen / upperLimit)

        Return minNumOfStep
    End Function

    ''' <summary>
    ''' The input mode controls which pair is editable: length and inclination, or the end point.
    ''' The other pair becomes an output, matching what calculating derives.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        If Me.getParameter(NameList.SECTION_INPUT_TYPE).getStringValue.Equals(NameList.LENGTH_AND_INCLINATION) Then
            Me.getParameter(NameList.SECTION_LENGTH).setAsInput()
            Me.getParameter(NameList.SECTION_INCLINATION).setAsInput()
            Me.getParameter(NameList.END_X_PARAMETER).setAsOutput(True)
            Me.getParameter(NameList.END_Y_PARAMETER).setAsOutput(True)
        Else
            Me.getParameter(NameList.SECTION_LENGTH).setAsOutput(True)
            Me.getParameter(NameList.SECTION_INCLINATION).setAsOutput(True)
            Me.getParameter(NameList.END_X_PARAMETER).setAsInput()
            Me.getParameter(NameList.END_Y_PARAMETER).setAsInput()
        End If

        ' The start coordinates are always results, because calculating overwrites them from the
        ' previous section or the origin.
        Me.getParameter(NameList.START_X_PARAMETER).HasResult = True
        Me.getParameter(NameList.START_Y_PARAMETER).HasResult = True
    End Sub

    Protected Overrides Function getTagName() As String
        Return NameList.PARAMETER_ROW
    End Function

    ''' <summary>
    ''' For docType 2 every section shares the type constant as its id; any other doc type uses the
    ''' section's own model name.
    ''' </summary>
    Public Overrides Function getXMLId(ByVal docType As Integer) As String
        Dim IDVal As String
        Select Case docType
            Case 2
                IDVal = NameList.MODEL_TYPE_PIPESECTION
            Case Else
                IDVal = Me.mModelName
        End Select
        Return IDVal
    End Function

    Public Overrides Function getXPathForNode(ByVal docType As Integer, ByVal nodeId As String) As String
        Return MyBase.getXPathForNode(docType, nodeId)
    End Function

    ''' <summary>
    ''' The property is typed Double, but the backing field is Integer. An assigned value is
    ''' therefore rounded to a whole point index (VB rounds halves to even), and reads return that
    ''' integer.
    ''' </summary>
    Public Property currentPoint As Double
        Set(ByVal value As Double)
            mCurrentPoint = value
        End Set
        Get
            Return mCurrentPoint
        End Get
    End Property

    Private mCurrentPoint As Integer

    Public Sub init()
    End Sub

    ''' <summary>
    ''' Advances the cursor by one step point; init does not reset it.
    ''' </summary>
    Public Sub moveToNext()
        mCurrentPoint += 1
    End Sub

    ''' <summary>
    ''' Points 0 through N inclusive count as unsimulated. For N = 10 steps that is 11 points, and
    ''' the check turns true only at point 11.
    ''' </summary>
    Public Function isSimulated() As Boolean
        Dim ret = False
        If mCurrentPoint > Me.getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue Then ret = True
        Return ret
    End Function

    'current length measure from start point.
    Public Function getCurrentLength() As Double
        ' The distance from the start is the point index times the step length. getStepLength also
        ' rewrites the STEP_LENGTH parameter on every call.
        Return mCurrentPoint * getStepLength()
    End Function

    Public Sub setCalcDone()
        Me.mIsCalculationDone = True
        Me.mState = ModelState.FINISHED
    End Sub

    ''' <summary>
    ''' The step length here comes from the distance between the stored start and end points, not
    ''' from SECTION_LENGTH. The result is written back to STEP_LENGTH before it is returned, so
    ''' this overrides the value set in calculateStepLength.
    ''' </summary>
    Public Function getStepLength() As Double
        getParameter(NameList.STEP_LENGTH).setValue(calcLength() / getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue(), True, True, False)
        Return calcLength() / getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue()
    End Function

    ''' <summary>
    ''' The X increment per step is (endX - startX) / N. getStepY is the same for Y, so the points
    ''' fall evenly on the straight segment.
    ''' </summary>
    Public Function getStepX() As Double
        Dim startX As Double = getParameter("Start Point", NameList.START_X_PARAMETER).getDoubleValue()
        Return (getParameter("End Point", NameList.END_X_PARAMETER).getDoubleValue() - startX) / getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue()
    End Function

    Public Function getStepY() As Double
        Dim startY As Double = getParameter("Start Point", NameList.START_Y_PARAMETER).getDoubleValue()
        Return (getParameter("End Point", NameList.END_Y_PARAMETER).getDoubleValue() - startY) / getParameter(NameList.PIPESECTION_NUMBER_STEP).getDoubleValue()
    End Function

    Public Function getLength() As Double
        Return getParameter(NameList.SECTION_LENGTH).getDoubleValue
    End Function

    Public Function getInclination() As Double
        Dim incl As Double
        incl = getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        Return incl
    End Function

    ''' <summary>
    ''' The distance uses the stored coordinates only. It agrees with SECTION_LENGTH only after
    ''' calculateEndPoint or calculateLenAndIncl has run.
    ''' </summary>
    Public Function calcLength() As Double
        ' Returns the distance from one point to another point 
        '
        Dim startX As Double = getParameter("Start Point", NameList.START_X_PARAMETER).getDoubleValue()
        Dim startY As Double = getParameter("Start Point", NameList.START_Y_PARAMETER).getDoubleValue()
        Dim endX As Double = getParameter("End Point", NameList.END_X_PARAMETER).getDoubleValue()
        Dim endY As Double = getParameter("End Point", NameList.END_Y_PARAMETER).getDoubleValue()

        Return Math.Sqrt(Math.Pow((endX - startX), 2) + Math.Pow((endY - startY), 2))
    End Function

    ''' <summary>
    ''' First the direction angle is found in degrees, from -180 to 180. It is then folded into -90
    ''' to 90, so the result keeps only the rise or fall, with upward positive. For example, from
    ''' (0,0) to (-1,1) acos gives 135, which folds to 45. From (0,0) to (-1,-1) it gives -135,
    ''' which folds to -45.
    ''' </summary>
    Public Function calcInclination() As Double
        ' Returns the angle of the triangle with the base with the end point on the 
        ' same line as the start point and the opposite one with the end point with
        ' no change on the X coordinate in comparison to the start point

        Dim startX As Double = getParameter("Start Point", NameList.START_X_PARAMETER).getDoubleValue()
        Dim startY As Double = getParameter("Start Point", NameList.START_Y_PARAMETER).getDoubleValue()
        Dim endX As Double = getParameter("End Point", NameList.END_X_PARAMETER).getDoubleValue()
        Dim endY As Double = getParameter("End Point", NameList.END_Y_PARAMETER).getDoubleValue()

        Dim incl As Double  'in Degree
        Dim angle As Double

        ' The axis-aligned cases skip acos. Coincident start and end points fall into the first
        ' case and give 0, which avoids a division by a zero length.
        If endY = startY And endX >= startX Then
            incl = 0
        ElseIf endY = startY And endX < startX Then
            incl = 180
        ElseIf endX = startX And endY < startY Then
            incl = -90
        ElseIf endX = startX And endY > startY Then
            incl = 90
        Else
            If startY < endY Then
                incl = Math.Acos((endX - startX) / Math.Sqrt(Math.Pow((endX - startX), 2) + Math.Pow((endY - startY), 2))) * 180 / Math.PI
            Else
                incl = -Math.Acos((endX - startX) / Math.Sqrt(Math.Pow((endX - startX), 2) + Math.Pow((endY - startY), 2))) * 180 / Math.PI
            End If
        End If

        ' This fold is why a section that runs toward negative X reports the same inclination as
        ' its mirror image toward positive X.
        If incl > 90 Then
            angle = 180 - incl
        ElseIf incl < -90 Then
            angle = -(180 + incl)
        Else
            angle = incl
        End If

        Return angle
    End Function

    ''' <summary>
    ''' The position along the section is the start plus the point index times the per-step
    ''' increment. At point N it reaches the end point exactly.
    ''' </summary>
    Public Function getCurrentX() As Double
        Dim startX As Double = getParameter("Start Point", NameList.START_X_PARAMETER).getDoubleValue()
        Return startX + currentPoint * getStepX()
    End Function

    Public Function getCurrentY() As Double
        Dim startY As Double = getParameter("Start Point", NameList.START_Y_PARAMETER).getDoubleValue()
        Return startY + currentPoint * getStepY()
    End Function

    Public Sub calculateLenAndIncl()
        'calculate length
        Me.getParameter(NameList.SECTION_LENGTH).setValue(calcLength(), True, True, False)
        'calculate inclination
        Me.getParameter(NameList.SECTION_INCLINATION).setValue(calcInclination(), True, True, False)
    End Sub

    ''' <summary>
    ''' The inclination is read in radians through the model-unit conversion, so any entered angle
    ''' unit works. A positive inclination raises Y. Because the inclination lies between -90 and 90
    ''' degrees, the cosine is never negative, and the computed end point never lies at a lower X
    ''' than the start.
    ''' </summary>
    Public Sub calculateEndPoint()
        'read length
        Dim len As Double = getParameter(NameList.SECTION_LENGTH).getDoubleValue
        Dim incl As Double = getParameter(NameList.SECTION_INCLINATION).getModelValue(Unit.RADIAN, False)
        Dim endX As Double = getParameter("Start Point", NameList.START_X_PARAMETER).getDoubleValue + len * Math.Cos(incl)
        Dim endY As Double = getParameter("Start Point", NameList.START_Y_PARAMETER).getDoubleValue + len * Math.Sin(incl)

        'set value End Point param
        getParameter("End Point", NameList.END_X_PARAMETER).setValue(endX, True, True, False)
        getParameter("End Point", NameList.END_Y_PARAMETER).setValue(endY, True, True, False)
    End Sub

    Public Function getBurialRatio() As Double
        Return getParameter(NameList.BURIAL_RATIO).getDoubleValue
    End Function

    Public Overrides Function getDiameter() As Double
        Dim diameter As Double
        diameter = getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Return diameter
    End Function

    Public Function getPipeRoughness() As Double
        Dim roughness As Double
        roughness = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        Return roughness
    End Function

    ''' <summary>
    ''' The area of a full circle of the section diameter, that is pi times D squared over 4.
    ''' </summary>
    Public Function calculateArea() As Double
        Dim area As Double
        area = (getDiameter() ^ 2) * Math.PI / 4
        Return area
    End Function

    ''' <summary>
    ''' For a ratio below 1 the depth follows a cosine curve from 0 at ratio 0, through D/2 at 0.5,
    ''' toward D near 1. For example, D = 0.5 and ratio 0.25 give 0.25 × (1 − cos 45°) ≈ 0.073. The
    ''' two branches give the same value, because cos(pi(1 − r)) equals −cos(pi·r). A ratio of 1 or
    ''' more returns the soil thickness parameter.
    ''' </summary>
    Public Function getBurialDepth() As Double
        Dim depth As Double
        Dim ratio As Double = getBurialRatio()
        If ratio < 1 Then
            If ratio <= 0.5 Then
                depth = getDiameter() / 2 * (1 - Math.Cos(Math.PI * ratio))
            Else
                depth = getDiameter() / 2 * (1 + Math.Cos(Math.PI * (1 - ratio)))
            End If
        Else
            depth = getParameter(NameList.SOIL_THICKNESS).getDoubleValue
        End If
        Return depth
    End Function

    ''' <summary>
    ''' The sum of all insulation layer thicknesses plus the pipe wall thickness, and the soil
    ''' thickness only when the burial ratio is exactly 1. An empty insulation table contributes 0.
    ''' </summary>
    Public Function equivalentThickness() As Double
        Dim EquivThickness As Double = 0

        Dim insulationTab As ParamTable = DirectCast(Me.getParamGroup(NameList.INSULATION), ParamTable)
        For i = 0 To (insulationTab.getNumberOfRow() - 1)
            EquivThickness = EquivThickness + insulationTab.getColumnAt(NameList.INSULATION_THICKNESS, i)
        Next
        If (getBurialRatio() = 1) Then
            EquivThickness = EquivThickness + getParameter(NameList.SOIL_THICKNESS).getDoubleValue
        End If
        EquivThickness = EquivThickness + getParameter(NameList.PIPE_THICKNESS).getDoubleValue()
        Return EquivThickness
    End Function

    ''' <summary>
    ''' Air and water share the constant 0.58. Soil is linear in the outside temperature in kelvin;
    ''' for example, 293.15 K gives 7e-5 × 293.15 + 0.0245 ≈ 0.0450. Any other environment value
    ''' throws.
    ''' </summary>
    Public Function calcKc() As Double
        Dim Kc As Double
        Dim envType As OptionParameter = Me.getParameter(NameList.ENVIRONMENT_TYPE)

        Select Case envType.getStringValue()
            Case NameList.ENV_AIR
                Kc = 0.58
            Case NameList.ENV_WATER
                Kc = 0.58
            Case NameList.ENV_SOIL
                Dim tempOutside As Parameter = Me.getParameter(NameList.OUTSIDE_TEMPERATURE)
                Kc = 7.000000000000001E-05 * tempOutside.getModelValue(Unit.KELVIN, False) + 0.0245
            Case Else
                Throw New System.Exception("Incorrect value for Environment Type")
        End Select
        Return Kc
    End Function

    ''' <summary>
    ''' Each insulation layer adds thickness over conductivity, so the layers add like resistances
    ''' in series. The soil adds its own term only when the burial ratio is exactly 1. With no
    ''' layers and no soil term the result is 0.
    ''' </summary>
    Public Function temperatureCondTerm() As Double ' sum all the insulation layers 
        Dim condTerm As Double = 0

        Dim t As ParamTable = DirectCast(getParamGroup(NameList.INSULATION), ParamTable)
        For i = 0 To (t.getNumberOfRow() - 1)
            condTerm = condTerm + _
                       t.getColumnAt(NameList.INSULATION_THICKNESS, i) / _
                       t.getColumnAt(NameList.INSULATION_CONDUCTIVITY, i)
        Next

        If getParameter(NameList.BURIAL_RATIO).getDoubleValue() = 1 Then
            condTerm = condTerm + _
                   getParameter(NameList.SOIL_THICKNESS).getDoubleValue() / _
                               getParameter(NameList.SOIL_CONDUCTIVITY).getDoubleValue()
        End If
        Return condTerm
    End Function

    'return both turbulent, laminar friction factor
    '   according to the Reynold number
    '   based on the Moody diagram
    Public Function calcFrictionFactor(ByVal Re As Double, ByVal eps As Double) As Double
        ' The result is a Fanning friction factor: 16/Re when laminar, and a quarter of the Darcy
        ' value from the explicit Colebrook-type expression. Roughness is divided by the diameter,
        ' so eps must be in the same length unit. Re = 0 makes 16/Re infinite.
        Dim ffturb As Double
        Dim fflam As Double
        Dim diam As Double = getDiameter()

        fflam = 16 / Re
        If Re > 2000 Then
            If eps > 0 Then
                ' Colebrook formula with 1% error to solve implicit equation
                '   single valued expression forthe Colebrook friction factor
                ffturb = 1 / (4 * (-2 * Math.Log10(eps / diam / 3.7 - _
                                               4.518 / Re * Math.Log10((eps / diam / 3.7) ^ 1.11 + 6.9 / Re))) ^ 2)
            Else
                ' use Nikuradse's formula
                '   showing the excellency of Colebrook formula
                ffturb = 0.046 / Re ^ 0.2
            End If
            ' Between Re 2000 and 2500 the larger of the two factors is kept. For example, a
            ' smooth pipe at Re = 2200 gives max(0.00727, 0.046/2200^0.2 ≈ 0.00987) = 0.00987.
            ' From 2500 up, only the turbulent value is used.
            If Re < 2500 Then ' for the transition
                fflam = Math.Max(fflam, ffturb)
            Else
                fflam = ffturb
            End If
        End If
        Return fflam
    End Function

    ''' <summary>
    ''' The new layer is named from the current row count, so an empty table gets "Layer0" and then
    ''' "Layer1". Any exception is only traced, and callers get no failure signal. Listeners are
    ''' notified before the model is reset.
    ''' </summary>
    Public Sub addInsulationLayer()
        Try
            Dim layerName As String = "Layer" & DirectCast(getParamGroup(NameList.INSULATION), ParamTable).getNumberOfRow
            DirectCast(getParamGroup(NameList.INSULATION), ParamTable).addNewRow(layerName)
            Me.setModified(True)
            Trace.WriteLine("Pipe insulation layer was added.", TraceEventType.Information.ToString)
            notifyListenerOnInsulationLayerAdded()
            Me.resetModel()
        Catch e As Exception
            Trace.WriteLine("ERROR: Failed to add a new insulation layer!", TraceEventType.Error.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Always removes the last layer. Failures are traced and swallowed in the same way as in
    ''' addInsulationLayer.
    ''' </summary>
    Public Sub removeInsulationLayer()
        Try
            DirectCast(getParamGroup(NameList.INSULATION), ParamTable).deleteLastRow()
            Me.setModified(True)
            Trace.WriteLine("Pipe insulation layer was removed.", TraceEventType.Information.ToString)
            notifyListenerOnInsulationLayerDeleted()
            Me.resetModel()
        Catch e As Exception
            Trace.WriteLine("ERROR: Failed to remove an insulation layer!", TraceEventType.Error.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only listeners that implement InsulationLayerListener are called; other listener types in
    ''' the list are skipped. A missing listener list is ignored.
    ''' </summary>
    Public Sub notifyListenerOnInsulationLayerAdded()
        If mModelListener IsNot Nothing Then
            For Each item As observer.IListener In mModelListener
                If (TypeOf item Is observer.InsulationLayerListener) Then
                    DirectCast(item, observer.InsulationLayerListener).onInsulationLayerAdded()
                End If
            Next
        End If
    End Sub

    Public Sub notifyListenerOnInsulationLayerDeleted()
        If mModelListener IsNot Nothing Then
            For Each item As observer.IListener In mModelListener
                If (TypeOf item Is observer.InsulationLayerListener) Then
                    DirectCast(item, observer.InsulationLayerListener).onInsulationLayerDeleted()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The clone is built only through the constructor, from the given parent and this section's
    ''' model name.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        newClone = New PipeSection(parent, mModelName)
    End Function

End Class 'PipeSection
End Namespace
