' Runs a two-dimensional cellular-automaton picture of localized attack on a steel specimen on a
' background thread, and turns it into corrosion-rate, penetration-rate and pitting-ratio values
' for listeners. When the uniform corrosion model reports SUCCESS, onSimulationStateChange takes
' the scaling tendency and corrosion rate from its result, and isCorrosionPossible allows a run
' only after identifyState has recorded that success and the chemistry has no H2S. startSimulation
' starts simulate on a new thread, which runs SimulateMulticorpV3Model and then classifies the
' largest pitting ratio. The loop shares the grid arrays and the outer-cell list exx/exy with its
' count n, changing them through AddUpdateCell and RemoveCell, and reports through
' NotifyToUpdatePlot and the drawing notifiers. Pause, continue and stop act on the running loop
' by changing mSimuState or aborting the thread.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel.AbstractModel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports System.Drawing
Imports System.Threading
Imports System.Globalization

Namespace point

    Partial Public Class LocalizedCorrosionModel
        Inherits CorrosionModel
        Implements SimulationStateListener


#Region " Variables "
        ''' <summary>
        ''' Maximum pitting ratio
        ''' </summary>
        ''' <remarks></remarks>
        Private _MaxPittingRatio As Double

        ''' <summary>
        ''' Simulation status flag
        ''' </summary>
        ''' <remarks></remarks>
        Private _SimulationRunning As Boolean
        ''' <summary>
        ''' Old corrosion rate from uniform corrosion
        ''' </summary>
        ''' <remarks></remarks>
        Private _Default_Corroded_Speed As Object
        ''' <summary>
        ''' New corrosion rate
        ''' </summary>
        ''' <remarks></remarks>
        Private CorrodedSpeed As Double

#Region " Variable declarations "
        ''' <summary>
        ''' Entries live in slots 1..n and slot 0 is never filled; the time loop stops once n drops
        ''' below 2.
        ''' </summary>
        Private n As Long  'No. of outer cell
        ''' <summary>
        ''' Each run sizes these to 50001 slots. AddUpdateCell appends at n+1 and RemoveCell shifts
        ''' later entries down to keep their order, while the island sweep moves the last entry into
        ''' the gap.
        ''' </summary>
        Private exx() As Long  'exx is storing the x-coordinates of 'outer cells' and the 'outer cells' is the area waiting to be corroded
        Private exy() As Long  'exy is storing the y-coordinates of the 'outer cells'
        ''' <summary>
        ''' Each cell starts at Speed_Up_Rep (10) and loses 4 per exposed side on each pick; a cell
        ''' counts as spent at 0 or below, but the neighbour test only treats strictly negative
        ''' cells as open.
        ''' </summary>
        Private iron(,) As Long  'It is the weight of the matrix, it measures the number of iron left in the specimen and it's the difference in weight between the original specimen and the specimen after corrosion 
        ''' <summary>
        ''' Row 1 starts at 1. AddUpdateCell adds one per newly opened face and the scale walk takes
        ''' one away per face it covers, so a covered cell can reach 0 and stop corroding.
        ''' </summary>
        Private sides(,) As Long   'sides keep the number of iron grains which have 'already deleted' previously
        Private feco3(,) As Long  'It will measure the concentration of the iron carbonate layer synthizized and it will always be on top of specimen
        ''' <summary>
        ''' Face markers set when a neighbour is removed: the cell below gets TopSide, the one above
        ''' BottomSide, the left one RightSide and the right one LeftSide. The scale walk lowers
        ''' sides only while the facing flag is set and then clears it, so one face is never
        ''' subtracted twice.
        ''' </summary>
        Private RightSide(,) As Boolean
        Private LeftSide(,) As Boolean
        Private TopSide(,) As Boolean
        Private BottomSide(,) As Boolean
#End Region 'declaration

        ''' <summary>
        ''' Cleared at the start of each run and handed out by the two series properties.
        ''' </summary>
        Private mPR As ArrayList
        Private mCR As ArrayList
        ''' <summary>
        ''' Grid size in cells and also the drawing size; the arrays are sized 0..CInt(value) and
        ''' the loops index from 1.
        ''' </summary>
        Private _DefaultAnimationWidth As Double
        Private _DefaultAnimationHeight As Double

#End Region 'variables

        ''' <summary>
        ''' Looked up from the case on every access; the run reads the simulation duration from it.
        ''' </summary>
        Private ReadOnly Property _mModel As AbstractModel
            Get
                Return Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_CORROSION_MODEL)
            End Get
        End Property

        ''' <summary>
        ''' Scaling tendency
        ''' </summary>
        Public Property ScalingTendency As Double
            Get
                ' Read from the SCALING_TENDENCY parameter on every access, including each use
                ' inside the time loop; onSimulationStateChange fills it with a value capped at 1.
                Return getParameter(NameList.SCALING_TENDENCY).getDoubleValue()
            End Get
            Set(ByVal value As Double)
                getParameter(NameList.SCALING_TENDENCY).setValue(value, True, True, False)
            End Set
        End Property

#Region " Getter/Setters "
        ''' <summary>
        ''' Renturns penetration rate series to update GUI
        ''' </summary>
        Public ReadOnly Property PenetrationRateSeries As ArrayList
            Get
                Return mPR
            End Get
        End Property

        ''' <summary>
        ''' Returns corrosion rate series to update GUI
        ''' </summary>
        Public ReadOnly Property CorrosionRateSeries As ArrayList
            Get
                Return mCR
            End Get
        End Property

        ''' <summary>
        ''' Returns maximum pitting ratio to update GUI
        ''' </summary>
        Public ReadOnly Property MaxPittingRatio As Double
            Get
                Return _MaxPittingRatio
            End Get
        End Property

        ''' <summary>
        ''' Animation width for BMP
        ''' </summary>
        Public Property DefaultAnimationWidth As Double
            Get
                Return _DefaultAnimationWidth
            End Get
            Set(value As Double)
                _DefaultAnimationWidth = value
            End Set
        End Property

        ''' <summary>
        ''' Animation height for BMP
        ''' </summary>
        Public Property DefaultAnimationHeight As Double
            Get
                Return _DefaultAnimationHeight
            End Get
            Set(value As Double)
                _DefaultAnimationHeight = value
            End Set
        End Property

#End Region 'getter/setters

        Public Sub New()
            Me.New(Nothing, NameList.MODEL_NAME_LOCALIZED_CORROSION)
        End Sub

        Public Sub New(ByRef cc As AbstractCase)
            Me.New(cc, NameList.MODEL_NAME_LOCALIZED_CORROSION)
        End Sub

#Region " Simulation core "
        ''' <summary>
        ''' Runs the automaton in passes. Pass rep steps Time from 1 to Speed_Up·2^rep, where
        ''' Speed_Up is 200 times the duration. Each step may strip detached rows, grows carbonate
        ''' on one random outer cell, then corrodes another random outer cell and updates exposure.
        ''' Every 1000 steps it records Corr_Rate from removed cells and Pen_Rate from the deepest
        ''' row reached, and after step 2000 it plots them. Passes repeat with a doubled end until
        ''' the sample just before the end falls below the grid height or fewer than two outer cells
        ''' remain.
        ''' </summary>
        Private Sub SimulateMulticorpV3Model()
            Dim timee As Double
            Dim Temp_Frame_Per_Sec As Integer
            Dim time_out As Integer
            Dim Side_Ch_Cnt As Integer

            mPR.Clear()
            mCR.Clear()

            ' ReDim wipes every array, so each run starts from an intact specimen even after an
            ' earlier run.
            ReDim exx(0 To 50000)
            ReDim exy(0 To 50000)
            ReDim iron(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))
            ReDim sides(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))
            ReDim feco3(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))
            ReDim RightSide(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))
            ReDim LeftSide(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))
            ReDim TopSide(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))
            ReDim BottomSide(0 To CInt(DefaultAnimationWidth), 0 To CInt(DefaultAnimationHeight))

            Dim Grad As Random       'represents the extremely randomness to select the outer cells to be corrode

            ' The sample windows shift slots 1 to 400 whatever the grid size.
            Dim Prev_Time(0 To 400), Prev_Num_of_Corroded_Grain(0 To 400) As Long, Prev_Depth(0 To 400) As Integer
            ' Corr_Rate and Pen_Rate are indexed by Time \ 1000, one slot per sample.
            Dim Count As Integer, Corr_Rate(3500000) As Double, Pen_Rate(3500000) As Double
            Dim Num_Corroded_Gr, Np, Nm, Grains_To_Be_Corroded, Num_Unexposed_Cl_Rem, wsheet_Num As Long
            Dim X1, Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co As Long

            Dim Height As Double = 1
            Dim Cnt As Long = 0
            Dim t0 As Long = 0
            Dim Time As Long
            ' Samples taken while Time/1000 is below this value are lifted to at least
            ' Initial_Corr_Rate.
            Dim Curve_Cosmetic_Factor As Integer = 10
            Dim mDrawLeft As Long = 0
            Dim mDrawTop As Long = 0
            ' Speed_Up_Mult scales the iron lost per exposed side. Speed_Up_Rep is the starting
            ' iron per cell and also the carbonate level that several tests treat as full
            ' coverage.
            Dim Speed_Up_Mult As Integer = 4
            Dim Speed_Up_Rep As Integer = 10
            Dim Sid_Part1 As Integer = 1
            Dim SimulationTime As Double = _mModel.getParameter(NameList.SIMU_DURATION).getDoubleValue
            ' Example: a duration of 30 gives Speed_Up 6000, so pass 0 ends at step 6000, pass 1
            ' at 12000 and pass 2 at 24000.
            Dim Speed_Up As Long = CLng(200 * SimulationTime)
            ' With both speeds equal, as onSimulationStateChange leaves them, this is 260, the
            ' floor for early samples.
            Dim Initial_Corr_Rate As Double = 260 * CorrodedSpeed / _Default_Corroded_Speed
            notifyToClearChart() 'Intial notify to the Localized GUI to clear the chart/table of data from prev runs.
            Dim rep As Long = 0

            Try
                NotifyToRefreshAnimation()
                _SimulationRunning = True

                'Printing to Screen/GUI
                UpdateStatus("Simulation running...")

                ' Row 1 of every column is the first exposed surface and fills outer slots
                ' 1..width in column order.
                n = DefaultAnimationWidth
                ' Columns run 1..DefaultAnimationWidth and the outer list 1..n, as the picks and
                ' the edge tests below use them.
                For Count = 1 To DefaultAnimationWidth
                    exx(Count) = Count
                    exy(Count) = 1
                Next

                Dim i As Double
                For i = 1 To DefaultAnimationWidth
                    Dim j As Integer
                    For j = 1 To (DefaultAnimationHeight)
                        iron(i, j) = Speed_Up_Rep
                        sides(i, j) = 0
                        LeftSide(i, j) = False
                        RightSide(i, j) = False
                        TopSide(i, j) = False
                        BottomSide(i, j) = False
                        feco3(i, j) = 0
                    Next j
                Next i

                ' Only the top face of row 1 is open at the start, so its cells lose 4 per pick
                ' until more faces open.
                For i = 1 To DefaultAnimationWidth
                    sides(i, 1) = 1
                Next i

                For Count = 0 To 399
                    Prev_Time(Count) = 0
                    Prev_Num_of_Corroded_Grain(Count) = 0
                    Prev_Depth(Count) = 0
                Next Count

                ' The label sits at a third of the width and 85% of the height.
                NotifyAnimationToDrawString("Steel Specimen", New System.Drawing.Point(DefaultAnimationWidth * 0.33, DefaultAnimationHeight * 0.85))
                Grad = New Random()

                ' t0 is set on the first pass and never changed, so every pass restarts Time at 1
                ' with a doubled end, while the grid, the outer list, Cnt and Height carry over.
                Do
                    If rep = 0 Then
                        t0 = 1
                    End If

                    For Time = t0 To CLng(Speed_Up * Math.Pow(2, rep))
                        ' Polls once a second; pauseSimulation and continueSimulation on another
                        ' thread switch this by setting mSimuState, and stopSimulation aborts the
                        ' thread.
                        While mSimuState = SIMULATION_STATE.PAUSE
                            System.Threading.Thread.Sleep(1000)
                        End While

                        If Time Mod 1000 = 0 Then
                            ' timee here still holds the fraction from the previous sample,
                            ' because this step's sample is taken further down.
                            ShowProgress(timee)
                        End If

                        If Not _SimulationRunning Then Exit Sub

                        'performing the check for floating islands every 50 iterations
                        If Time Mod 50 = 0 Then

                            ' Island sweep. Sid_Part1 is the deepest row already stripped. The
                            ' scan walks down column 1 from just below it to the first row where
                            ' that cell and the one beneath still hold iron, steps back three rows
                            ' toward the surface, and then tries to cross candidate rows from
                            ' column 1 to the last column through corroded cells.
                            Dim Floating_Island_Found As Boolean
                            Dim ch As Integer
                            Dim Top_In_Wider_Segments As Integer
                            Dim ch1 As Integer
                            Floating_Island_Found = False

                            Top_In_Wider_Segments = Sid_Part1 + 1

                            'Start scanning from the segment where the highest element was found for the last time.
                            'Set a bottom limit of the segment to start the search at (Always strictly less than top) : High1
                            If Top_In_Wider_Segments > DefaultAnimationHeight Then
                                Top_In_Wider_Segments = DefaultAnimationHeight
                            End If

                            'Find the top where the two consecutive elements above exists : High
                            While iron(1, Top_In_Wider_Segments) <= 0 Or iron(1, Top_In_Wider_Segments + 1) <= 0
                                Top_In_Wider_Segments = Top_In_Wider_Segments + 1
                            End While

                            'Find the actual bottom, 3 rows below the last existing element in top segment: High1
                            Top_In_Wider_Segments = Top_In_Wider_Segments - 3
                            ' Each try moves ch1 along the row. Empty cells are passed. An iron
                            ' cell is passed and zeroed only when (a) the cells below and right
                            ' are empty, (b) below, below-right and two to the right are empty,
                            ' zeroing two cells, or (c) two below, right, below-right and
                            ' below-left are empty, zeroing it and the cell beneath. Any other
                            ' iron cell ends the try.
                            Do
                                If Top_In_Wider_Segments > Sid_Part1 Then
                                    ch1 = 1
                                    Do
                                        If iron(ch1, Top_In_Wider_Segments) <= 0 Then
                                            ch1 = ch1 + 1
                                        Else
                                            ' Keeps every index used by the three patterns inside
                                            ' the grid; near an edge the try ends.
                                            If Top_In_Wider_Segments + 2 < DefaultAnimationHeight And ch1 + 2 < DefaultAnimationWidth And ch1 - 1 > 0 And Top_In_Wider_Segments - 1 > 0 Then
                                                If iron(ch1, Top_In_Wider_Segments + 1) <= 0 And iron(ch1 + 1, Top_In_Wider_Segments) <= 0 Then
                                                    iron(ch1, Top_In_Wider_Segments) = 0
                                                    ch1 = ch1 + 1
                                                ElseIf iron(ch1, Top_In_Wider_Segments + 1) <= 0 And iron(ch1 + 1, Top_In_Wider_Segments + 1) <= 0 And iron(ch1 + 2, Top_In_Wider_Segments) <= 0 Then
                                                    iron(ch1, Top_In_Wider_Segments) = 0
                                                    iron(ch1 + 1, Top_In_Wider_Segments) = 0
                                                    ch1 = ch1 + 2
                                                ElseIf iron(ch1, Top_In_Wider_Segments + 2) <= 0 And iron(ch1 + 1, Top_In_Wider_Segments) <= 0 And iron(ch1 + 1, Top_In_Wider_Segments + 1) <= 0 And iron(ch1 - 1, Top_In_Wider_Segments + 1) <= 0 Then
                                                    iron(ch1, Top_In_Wider_Segments) = 0
                                                    iron(ch1, Top_In_Wider_Segments + 1) = 0
                                                    ch1 = ch1 + 1
                                                Else
                                                    Exit Do
                                                End If
                                            Else
                                                Exit Do
                                            End If
                                        End If
                                        If ch1 = DefaultAnimationWidth Then
                                            Exit Do
                                        End If
                                    Loop
                                    ' A crossed row detaches rows Sid_Part1 through T. Their cells
                                    ' with iron at 0 or more, and those with carbonate at
                                    ' Speed_Up_Rep or more, are painted aqua and dropped from the
                                    ' outer list, each drop adding one to Cnt. Their iron values
                                    ' stay as they are.
                                    If ch1 = DefaultAnimationWidth Then
                                        For ch = Sid_Part1 To Top_In_Wider_Segments
                                            For i = 1 To DefaultAnimationWidth
                                                If iron(i, ch) >= 0 Then
                                                    NotifyAnimationToDraw(Brushes.Aqua, New Rectangle(CInt(mDrawLeft + i), CInt(mDrawTop + ch), 2, 1))
                                                    For Temp_Frame_Per_Sec = 1 To n
                                                        If exx(Temp_Frame_Per_Sec) = i And exy(Temp_Frame_Per_Sec) = ch Then
                                                            exx(Temp_Frame_Per_Sec) = exx(n)
                                                            exy(Temp_Frame_Per_Sec) = exy(n)
                                                            n = n - 1
                                                            Cnt = Cnt + 1
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                                If feco3(i, ch) >= Speed_Up_Rep Then
                                                    NotifyAnimationToDraw(Brushes.Aqua, New Rectangle(CInt(mDrawLeft + i), CInt(mDrawTop + ch), 2, 1))
                                                    For Temp_Frame_Per_Sec = 1 To n
                                                        If exx(Temp_Frame_Per_Sec) = i And exy(Temp_Frame_Per_Sec) = ch Then
                                                            exx(Temp_Frame_Per_Sec) = exx(n)
                                                            exy(Temp_Frame_Per_Sec) = exy(n)
                                                            n = n - 1
                                                            Cnt = Cnt + 1
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            Next i
                                        Next ch
                                        ' Later sweeps start just below this row.
                                        Sid_Part1 = Top_In_Wider_Segments
                                        Floating_Island_Found = True
                                    Else
                                        ' A try blocked by iron is retried two rows nearer the
                                        ' surface while still below Sid_Part1; otherwise the sweep
                                        ' ends.
                                        If iron(ch1, Top_In_Wider_Segments) > 0 Then
                                            Top_In_Wider_Segments = Top_In_Wider_Segments - 2
                                        Else
                                            Floating_Island_Found = True
                                        End If
                                    End If
                                Else
                                    Floating_Island_Found = True
                                End If

                                If Floating_Island_Found Then
                                    Exit Do
                                End If

                            Loop

                        End If

                        ' Carbonate growth on a random outer cell; here the 4 only serves as a
                        ' factor in the growth formula.
                        Num_Corroded_Gr = 4
                        ' NextDouble·n is rounded to the nearest whole number and 0 is raised to
                        ' 1, so slot 1 takes draws below 1.5 and slot n only draws from n−0.5 up.
                        Grains_To_Be_Corroded = CLng(Grad.NextDouble() * n)

                        If Grains_To_Be_Corroded < 1 Then
                            Grains_To_Be_Corroded = 1
                        End If

                        Num_Unexposed_Cl_Rem = exx(Grains_To_Be_Corroded)
                        wsheet_Num = exy(Grains_To_Be_Corroded)

                        'Checking and simulating the process of iron carbonate synthesis
                        If (Time) > (60000 / ((1 + ScalingTendency + 0.25) ^ 3)) Then
                            feco3(Num_Unexposed_Cl_Rem, wsheet_Num) = feco3(Num_Unexposed_Cl_Rem, wsheet_Num) + 2 * (ScalingTendency + 0.25) * Num_Corroded_Gr
                        Else
                            feco3(Num_Unexposed_Cl_Rem, wsheet_Num) = feco3(Num_Unexposed_Cl_Rem, wsheet_Num) + 2 * (ScalingTendency + 0.25) * Num_Corroded_Gr * (Time ^ 2) / ((30000 / ((1 + ScalingTendency + 0.25) ^ 3)) ^ 2)
                        End If

                        ' Scale walk from the picked cell toward the surface: cg counts empty
                        ' cells reached and cg1 iron cells passed over. Each empty cell is painted
                        ' red, set to carbonate 10 unless it is the starting cell, and covers
                        ' every adjacent face that still holds iron and is marked open, lowering
                        ' that neighbour's sides.
                        If feco3(Num_Unexposed_Cl_Rem, wsheet_Num) >= 10 Then
                            Dim cg As Integer
                            Dim cg1 As Integer
                            cg = 0
                            cg1 = 0
                            ' Ends at row 0, after ten empty cells, or once
                            ' (cg+1)·10·1.2^(cg(1−S)) exceeds the starting carbonate. Example with
                            ' S = 0 and carbonate 25: after one empty cell the bound is 24, not
                            ' above 25; after the second it is 43.2, so two cells get covered.
                            Do
                                If wsheet_Num - cg - cg1 <= (0) Then
                                    Exit Do
                                End If
                                If iron(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1) <= 0 Then
                                    NotifyAnimationToDraw(Brushes.Red, New Rectangle(CInt(Num_Unexposed_Cl_Rem + mDrawLeft), CInt(wsheet_Num - cg - cg1 + mDrawTop), 2, 1))
                                    If (cg <> 0) Or (cg1 <> 0) Then
                                        feco3(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1) = 10
                                    End If
                                    If Num_Unexposed_Cl_Rem - 1 > 0 Then
                                        If iron(Num_Unexposed_Cl_Rem - 1, wsheet_Num - cg - cg1) > 0 Then
                                            If RightSide(Num_Unexposed_Cl_Rem - 1, wsheet_Num - cg - cg1) Then
                                                RightSide(Num_Unexposed_Cl_Rem - 1, wsheet_Num - cg - cg1) = False
                                                sides(Num_Unexposed_Cl_Rem - 1, wsheet_Num - cg - cg1) = sides(Num_Unexposed_Cl_Rem - 1, wsheet_Num - cg - cg1) - 1
                                            End If
                                        End If
                                    End If
                                    If Num_Unexposed_Cl_Rem + 1 <= DefaultAnimationWidth Then
                                        If iron(Num_Unexposed_Cl_Rem + 1, wsheet_Num - cg - cg1) > 0 Then
                                            If LeftSide(Num_Unexposed_Cl_Rem + 1, wsheet_Num - cg - cg1) Then
                                                LeftSide(Num_Unexposed_Cl_Rem + 1, wsheet_Num - cg - cg1) = False
                                                sides(Num_Unexposed_Cl_Rem + 1, wsheet_Num - cg - cg1) = sides(Num_Unexposed_Cl_Rem + 1, wsheet_Num - cg - cg1) - 1
                                            End If
                                        End If
                                    End If
                                    If wsheet_Num - cg - cg1 - 1 > 0 Then
                                        If iron(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 - 1) > 0 Then
                                            If BottomSide(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 - 1) Then
                                                BottomSide(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 - 1) = False
                                                sides(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 - 1) = sides(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 - 1) - 1
                                            End If
                                        End If
                                    End If
                                    If wsheet_Num - cg - cg1 + 1 <= DefaultAnimationHeight Then
                                        If iron(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 + 1) > 0 Then
                                            If TopSide(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 + 1) Then
                                                TopSide(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 + 1) = False
                                                sides(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 + 1) = sides(Num_Unexposed_Cl_Rem, wsheet_Num - cg - cg1 + 1) - 1
                                            End If
                                        End If
                                    End If
                                    cg = cg + 1
                                    If cg > time_out Then
                                        time_out = cg
                                    End If
                                Else
                                    cg1 = cg1 + 1
                                    If cg1 > Side_Ch_Cnt Then
                                        Side_Ch_Cnt = cg1
                                    End If
                                End If
                            Loop Until (cg + 1) * 10 * (1.2 ^ (cg * (1 - (ScalingTendency)))) > feco3(Num_Unexposed_Cl_Rem, wsheet_Num) Or cg = 10

                        End If

                        ' Corrosion step, on a second, independent pick.
                        Grains_To_Be_Corroded = CLng(Grad.NextDouble() * n)

                        If Grains_To_Be_Corroded < 1 Then
                            Grains_To_Be_Corroded = 1
                        End If

                        Num_Ex_Cl_Pr_Co = exx(Grains_To_Be_Corroded)
                        Num_Unex_Cl_Pr_Co = exy(Grains_To_Be_Corroded)

                        ' Loss is 4 per open face. Example: a fresh row-1 cell (iron 10, one face,
                        ' no carbonate) drops to 6, and because 6 is below 10 it loses another
                        ' 4·(10−0)/10 = 4, ending at 2; the next pick takes it to −6. With
                        ' carbonate 10 the second cut is 0, and a cell with sides 0 loses nothing.
                        Num_Corroded_Gr = Speed_Up_Mult * sides(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co)
                        iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) = iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) - Num_Corroded_Gr

                        If iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) < Speed_Up_Rep Then
                            iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) = iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) - Num_Corroded_Gr * (10 - feco3(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co)) / 10
                        End If

                        ' Height is the deepest row of any picked cell so far and drives Pen_Rate.
                        If Num_Unex_Cl_Pr_Co > Height Then
                            Height = Num_Unex_Cl_Pr_Co
                        End If

                        Nm = Num_Unex_Cl_Pr_Co + 1
                        Dim Nm1 As Long
                        Nm1 = Num_Unex_Cl_Pr_Co - 1

                        Np = Num_Ex_Cl_Pr_Co + 1
                        Dim Np1 As Long
                        Np1 = Num_Ex_Cl_Pr_Co - 1

                        ' X1 and Y1 are one less than the cell's column and row, the position used
                        ' when drawing this cell.
                        X1 = mDrawLeft + Np1
                        Dim Y1 As Long
                        Y1 = mDrawTop + Nm1

                        ' Each flag is True when its neighbour (above, below, left, right in that
                        ' order) lies outside the grid or holds strictly negative iron. The below
                        ' test has no outside case, so a cell on the last row never passes all
                        ' four.
                        Dim IF0 As Boolean, IF1 As Boolean, IF2 As Boolean, IF3 As Boolean
                        IF0 = False
                        IF1 = False
                        IF2 = False
                        IF3 = False

                        If Nm1 = 0 Then IF0 = True
                        If Nm1 > 0 Then
                            If iron(Num_Ex_Cl_Pr_Co, Nm1) < 0 Then
                                IF0 = True
                            End If
                        End If

                        If Nm < DefaultAnimationHeight + 1 Then
                            If iron(Num_Ex_Cl_Pr_Co, Nm) < 0 Then
                                IF1 = True
                            End If
                        End If

                        If Np1 = 0 Then IF2 = True
                        If Np1 > 0 Then
                            If iron(Np1, Num_Unex_Cl_Pr_Co) < 0 Then
                                IF2 = True
                            End If
                        End If

                        If Np = DefaultAnimationWidth + 1 Then IF3 = True
                        If Np < DefaultAnimationWidth + 1 Then
                            If iron(Np, Num_Unex_Cl_Pr_Co) < 0 Then
                                IF3 = True
                            End If
                        End If

                        ' A cell enclosed this way on all four sides leaves the outer list and
                        ' counts as removed, whatever its own iron.
                        If IF0 = True And IF1 = True And IF2 = True And IF3 = True Then

                            RemoveCell(Grains_To_Be_Corroded, CInt(X1), CInt(Y1))
                            Cnt = Cnt + 1
                            ' On every 1000th step the 400-slot history shifts, then Corr_Rate =
                            ' Cnt·600/Time and Pen_Rate = Height·500000/Time. Example: Time 8000,
                            ' Cnt 400 and Height 50 give 30 and 3125; since 8 is below
                            ' Curve_Cosmetic_Factor the 30 is lifted to 260, and Pen_Rate stays
                            ' 3125 because it is already higher.
                            If Time Mod 1000 = 0 Then

                                For Count = 400 To 2 Step -1
                                    Prev_Time(Count) = Prev_Time((Count - 1))
                                    Prev_Num_of_Corroded_Grain(Count) = Prev_Num_of_Corroded_Grain((Count - 1))
                                    Prev_Depth(Count) = Prev_Depth((Count - 1))
                                Next Count
                                Prev_Time(1) = Time
                                Prev_Num_of_Corroded_Grain(1) = Cnt
                                Prev_Depth(1) = CInt(Height)

                                Corr_Rate(Time \ 1000) = (Prev_Num_of_Corroded_Grain(1) * 600) / (Prev_Time(1))
                                Pen_Rate(Time \ 1000) = (Prev_Depth(1) * 500000) / (Prev_Time(1))
                                ' Fraction of the current pass; multiplied by the duration it
                                ' becomes the plot time.
                                timee = (Time - 1) / (Speed_Up * 2 ^ rep)
                                If Corr_Rate(Time \ 1000) < Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                    Corr_Rate(Time \ 1000) = Initial_Corr_Rate
                                End If
                                ' With Pen_Rate floored at Corr_Rate, the plotted ratio pr/cr is
                                ' at least 1 whenever Corr_Rate is positive.
                                If Pen_Rate(Time \ 1000) < Corr_Rate(Time \ 1000) Then
                                    Pen_Rate(Time \ 1000) = Corr_Rate(Time \ 1000)
                                End If
                            End If

                        Else
                            ' The cell still holds iron, so only the sample is taken. This branch
                            ' and the two below apply the same early floor as above, written as an
                            ' empty If with the test in its Else.
                            If iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) > 0 Then
                                If Time Mod 1000 = 0 Then
                                    For Count = 400 To 2 Step -1
                                        Prev_Time(Count) = Prev_Time((Count - 1))
                                        Prev_Num_of_Corroded_Grain(Count) = Prev_Num_of_Corroded_Grain((Count - 1))
                                        Prev_Depth(Count) = Prev_Depth((Count - 1))
                                    Next
                                    Prev_Time(1) = Time
                                    Prev_Num_of_Corroded_Grain(1) = Cnt
                                    Prev_Depth(1) = CInt(Height)
                                    Corr_Rate(Time \ 1000) = (Prev_Num_of_Corroded_Grain(1) * 600) / (Prev_Time(1))
                                    Pen_Rate(Time \ 1000) = (Prev_Depth(1) * 500000) / (Prev_Time(1))
                                    timee = (Time - 1) / (Speed_Up * 2 ^ rep)
                                    If Time / 1000 > Curve_Cosmetic_Factor Or Corr_Rate(Time \ 1000) > Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                    Else
                                        If Corr_Rate(Time \ 1000) < Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                            Corr_Rate(Time \ 1000) = Initial_Corr_Rate
                                        End If
                                    End If
                                    If Pen_Rate(Time \ 1000) < Corr_Rate(Time \ 1000) Then
                                        Pen_Rate(Time \ 1000) = Corr_Rate(Time \ 1000)
                                    End If
                                End If

                            ElseIf iron(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) <= 0 Then

                                If Num_Unex_Cl_Pr_Co > Height Then
                                    Height = Num_Unex_Cl_Pr_Co
                                End If

                                ' Spent but scale-covered: painted red, kept in the outer list and
                                ' not counted.
                                If feco3(Num_Ex_Cl_Pr_Co, Num_Unex_Cl_Pr_Co) >= Speed_Up_Rep Then

                                    NotifyAnimationToDraw(Brushes.Red, New Rectangle(CInt(X1), CInt(Y1), 1, 1))
                                    If Time Mod 1000 = 0 Then
                                        For Count = 400 To 2 Step -1
                                            Prev_Time(Count) = Prev_Time((Count - 1))
                                            Prev_Num_of_Corroded_Grain(Count) = Prev_Num_of_Corroded_Grain((Count - 1))
                                            Prev_Depth(Count) = Prev_Depth((Count - 1))
                                        Next Count
                                        Prev_Time(1) = Time
                                        Prev_Num_of_Corroded_Grain(1) = Cnt
                                        Prev_Depth(1) = CInt(Height)
                                        Corr_Rate(Time \ 1000) = (Prev_Num_of_Corroded_Grain(1) * 600) / (Prev_Time(1))
                                        Pen_Rate(Time \ 1000) = (Prev_Depth(1) * 500000) / (Prev_Time(1))
                                        timee = (Time - 1) / (Speed_Up * 2 ^ rep)
                                        If Time / 1000 > Curve_Cosmetic_Factor Or Corr_Rate(Time \ 1000) > Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                        Else
                                            If Corr_Rate(Time \ 1000) < Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                                Corr_Rate(Time \ 1000) = Initial_Corr_Rate
                                            End If
                                        End If
                                        If Pen_Rate(Time \ 1000) < Corr_Rate(Time \ 1000) Then
                                            Pen_Rate(Time \ 1000) = Corr_Rate(Time \ 1000)
                                        End If
                                    End If
                                Else

                                    ' Spent, uncovered cell: counted in Cnt. On a sample step only
                                    ' the sample is taken and the cell stays listed. On other
                                    ' steps it leaves the list; AddUpdateCell then opens each
                                    ' in-grid neighbour that still holds iron, and that
                                    ' neighbour's facing flag is set.
                                    Cnt = Cnt + 1
                                    If Time Mod 1000 = 0 Then
                                        For Count = 400 To 2 Step -1
                                            Prev_Time(Count) = Prev_Time((Count - 1))
                                            Prev_Num_of_Corroded_Grain(Count) = Prev_Num_of_Corroded_Grain((Count - 1))
                                            Prev_Depth(Count) = Prev_Depth((Count - 1))
                                        Next Count
                                        Prev_Time(1) = Time
                                        Prev_Num_of_Corroded_Grain(1) = Cnt
                                        Prev_Depth(1) = CInt(Height)
                                        Corr_Rate(Time \ 1000) = (Prev_Num_of_Corroded_Grain(1) * 600) / (Prev_Time(1))
                                        Pen_Rate(Time \ 1000) = (Prev_Depth(1) * 500000) / (Prev_Time(1))
                                        timee = (Time - 1) / (Speed_Up * 2 ^ rep)
                                        If Time / 1000 > Curve_Cosmetic_Factor Or Corr_Rate(Time \ 1000) > Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                        Else
                                            If Corr_Rate(Time \ 1000) < Initial_Corr_Rate And Time / 1000 < Curve_Cosmetic_Factor Then
                                                Corr_Rate(Time \ 1000) = Initial_Corr_Rate
                                            End If
                                        End If
                                        If Pen_Rate(Time \ 1000) < Corr_Rate(Time \ 1000) Then
                                            Pen_Rate(Time \ 1000) = Corr_Rate(Time \ 1000)
                                        End If
                                    Else
                                        RemoveCell(Grains_To_Be_Corroded, CInt(X1), CInt(Y1))

                                        If Nm <= DefaultAnimationHeight Then
                                            AddUpdateCell(Num_Ex_Cl_Pr_Co, Nm)
                                            TopSide(Num_Ex_Cl_Pr_Co, Nm) = True
                                        End If

                                        If Nm1 >= 1 Then
                                            AddUpdateCell(Num_Ex_Cl_Pr_Co, Nm1)
                                            BottomSide(Num_Ex_Cl_Pr_Co, Nm1) = True
                                        End If

                                        If Np1 >= 1 Then
                                            AddUpdateCell(Np1, Num_Unex_Cl_Pr_Co)
                                            RightSide(Np1, Num_Unex_Cl_Pr_Co) = True
                                        End If

                                        If Np <= DefaultAnimationWidth Then
                                            AddUpdateCell(Np, Num_Unex_Cl_Pr_Co)
                                            LeftSide(Np, Num_Unex_Cl_Pr_Co) = True
                                        End If
                                    End If
                                End If

                            End If
                        End If

                        Temp_Frame_Per_Sec = 100
                        ' Plotting starts after step 2000 and uses the sample just written; both
                        ' values are divided by the same factor, which cancels in the pitting
                        ' ratio.
                        If Time > 2000 Then
                            If Time Mod 1000 = 0 Then
                                NotifyToUpdatePlot(Corr_Rate(Time \ 1000) / (260 / _Default_Corroded_Speed), Pen_Rate(Time \ 1000) / (260 / _Default_Corroded_Speed), timee * SimulationTime)
                            End If
                        End If 'Time>2000

                        ' Fewer than two outer cells ends the pass early, and the test after the
                        ' label then ends the run.
                        If n < 2 Then GoTo end_time_loops
                    Next Time

end_time_loops:

                    ' And binds tighter than OrElse. Example: Speed_Up 6000 leaves Time at 6001
                    ' after pass 0, so Corr_Rate(5) from step 5000 is compared with the grid
                    ' height.
                    If (Time > 5000) And (Corr_Rate(CInt(Time / 1000 - 1)) < DefaultAnimationHeight) OrElse n < 2 Then
                        Exit Do
                    Else
                        rep = rep + 1
                    End If
                Loop Until Corr_Rate(CInt(Time / 1000 - 1)) < DefaultAnimationHeight

                _SimulationRunning = False
                UpdateStatus("Simulation finished", 5)

            Catch ex As Exception
                _SimulationRunning = False
                ' stopSimulation's Thread.Abort arrives here as ThreadAbortException and is
                ' reported as an abort, not a failure. Both paths reset the state to IDLE, which
                ' simulate checks before reporting success.
                If TypeOf ex Is System.Threading.ThreadAbortException Then
                    UpdateStatus("Simulation is aborted")
                Else
                    UpdateStatus("Simulation failed! Error: " + ex.Message, 5)
                End If
                mSimuState = SIMULATION_STATE.IDLE
                notifyLocalizedSimulationStateListeners()
            Finally
                ' Runs on every exit, including the early Exit Sub inside the step loop, and sets
                ' progress to 1.
                ShowProgress(1)
            End Try

        End Sub
#End Region 'simulate

        ''' <summary>
        ''' Every Length steps it shifts Size history slots and derives CR and PR from the oldest
        ''' slot (Size) against the newest (1). Both differences are older minus newer, so the signs
        ''' cancel. Example: 300 grains at step 5000 and 500 at step 9000 give
        ''' (300−500)·600/(5000−9000) = 30. A PR not strictly between 1 and 300 is replaced by
        ''' Initial_Corr_rate. Every 1000th step the values are plotted without scaling, and time is
        ''' returned through its ByRef parameter.
        ''' </summary>
        Private Sub UpdateData(ByRef count As Integer, ByRef Prev_time() As Long, ByRef Prev_Num_of_Corroded_Grain() As Long, ByRef Prev_depth() As Integer, ByRef Length As Integer, ByRef i As Integer, ByRef Num_Corroded_Grain As Long, ByRef Circle_Time As Long, ByRef Size As Integer, ByRef Initial_Corr_rate As Double, ByRef PR() As Double, ByRef CR() As Double, ByRef ymax As Double, ByRef time As Double, ByRef j As Long, ByRef Curve_Cosmetic_Factor As Integer, ByRef SimulationTime As Double)

            If i Mod Length = 0 Then
                count = Size
                While (count > 1)
                    Prev_time(count) = Prev_time(count - 1)
                    Prev_Num_of_Corroded_Grain(count) = Prev_Num_of_Corroded_Grain(count - 1)
                    Prev_depth(count) = Prev_depth(count - 1)
                    count = count - 1
                End While

                Prev_time(1) = i
                Prev_Num_of_Corroded_Grain(1) = Num_Corroded_Grain
                Prev_depth(1) = CInt(ymax)
                CR((i) / Length) = ((Prev_Num_of_Corroded_Grain(Size) - Prev_Num_of_Corroded_Grain(1)) * 600) / (Prev_time(Size) - Prev_time(1))
                PR((i) / Length) = ((Prev_depth(Size) - Prev_depth(1)) * 300000) / (Prev_time(Size) - Prev_time(1))
                time = (i - 1) / (Circle_Time * (2 ^ j))  'The unit of this time value is in number of time steps
                If i / Length > Curve_Cosmetic_Factor Or CR((i) / Length) > Initial_Corr_rate And i / Length < Curve_Cosmetic_Factor Then
                Else
                    If CR((i) / Length) < Initial_Corr_rate And i / Length < Curve_Cosmetic_Factor Then
                        CR((i) / Length) = Initial_Corr_rate
                    End If
                End If
                If PR((i) / Length) <= 1 Or PR((i) / Length) >= 300 Then
                    PR((i) / Length) = Initial_Corr_rate
                End If
            End If 'i mod Length
            If i Mod 1000 = 0 Then
                NotifyToUpdatePlot(CR((i) / Length), PR((i) / Length), time * SimulationTime)
            End If

        End Sub 'UpdateData

        ''' <summary>
        ''' Only cells that still hold iron change. The first opened face appends the cell at n+1,
        ''' and each call raises its side count, so a cell opened on two faces loses 8 per pick.
        ''' </summary>
        Private Sub AddUpdateCell(ByVal x As Integer, ByVal y As Integer)

            If iron(x, y) > 0 Then
                If sides(x, y) = 0 Then
                    n += 1
                    exx(n) = x
                    exy(n) = y
                End If
                sides(x, y) = sides(x, y) + 1
            End If

        End Sub 'AddUpdateCell

        ''' <summary>
        ''' Deletes slot m by moving later entries down one place, which keeps their order, and
        ''' paints the 1×1 cell at (x, y) aqua. Callers pass the drawing position, one less than the
        ''' grid position.
        ''' </summary>
        Private Sub RemoveCell(ByVal m As Long, ByVal x As Integer, ByVal y As Integer)
            Dim ch As Long
            For ch = m To n - 1
                exx(ch) = exx(ch + 1)
                exy(ch) = exy(ch + 1)
            Next ch
            n -= 1
            NotifyAnimationToDraw(Brushes.Aqua, New Rectangle(x, y, 1, 1))
        End Sub 'RemoveCell

        ''' <summary>
        ''' Reports value against a maximum of 1, so callers pass fractions.
        ''' </summary>
        Private Sub ShowProgress(ByVal value As Double)
            notifySimuProgressListenerToUpdate(value, 1)
        End Sub

        ''' <summary>
        ''' Writes to the trace and to status listeners; a timeout of 0 is used when none is given.
        ''' </summary>
        Private Sub UpdateStatus(ByVal msg As String, Optional ByVal timeout As Integer = 0)
            Trace.WriteLine(msg)
            notifySimuStatusListenerToShow(msg, timeout)
        End Sub

#Region " Listeners "
        ''' <summary>
        ''' Reacts to state changes of the uniform corrosion model; only SUCCESS does any work.
        ''' </summary>
        Public Sub onSimulationStateChange() Implements SimulationStateListener.onSimulationStateChange
            Select Case DirectCast(CType(getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL), CorrosionModel).SimulationState, CorrosionModel.SIMULATION_STATE)
                Case CorrosionModel.SIMULATION_STATE.SUCCESS
                    Dim DepthOfDamage As Double = 5
                    ScalingTendency = DirectCast(DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_RESULT), SinglePointModelResult).getScalingTendency(DepthOfDamage)
                    ' Example: a raw value of 100 gives 0.033·100^0.6 ≈ 0.52, while raw values
                    ' above about 294 give more than 1 and are capped.
                    ScalingTendency = 0.033 * ScalingTendency ^ 0.6
                    If ScalingTendency > 1 Then
                        Trace.WriteLine("Scaling tendency is greater than 1.", TraceEventType.Warning.ToString)
                        ScalingTendency = 1
                        Trace.WriteLine("Scaling tendency set to 1.", TraceEventType.Information.ToString)
                    End If
                    ' Both values are read at damage depth 5. The corrosion rate becomes
                    ' CorrodedSpeed, the numerator of Initial_Corr_Rate, and the uniform rate that
                    ' the automaton's baseline rate of 260 stands for.
                    CorrodedSpeed = DirectCast(DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_RESULT), SinglePointModelResult).getCorrosionRate(DepthOfDamage)
                    _Default_Corroded_Speed = CorrodedSpeed
                    Me.getParameter(NameList.CORROSION_RATE).setValue(CorrodedSpeed, True, True, False)
                    clearData()
                Case CorrosionModel.SIMULATION_STATE.DEPARTED, CorrosionModel.SIMULATION_STATE.PAUSE, CorrosionModel.SIMULATION_STATE.RUNNING, CorrosionModel.SIMULATION_STATE.IDLE
            End Select
        End Sub
#End Region 'listeners


#Region " Abstract super class methods "

        ''' <summary>
        ''' mState 1 records that the uniform model succeeded; isCorrosionPossible reads it.
        ''' </summary>
        Public Overrides Sub identifyState()
            If CType(getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL), CorrosionModel).SimulationState = SIMULATION_STATE.SUCCESS Then
                mState = 1
            Else
                mState = 0
            End If
        End Sub

#Region " Validation "
        ''' <summary>
        ''' The H2S test comes first, so H2S blocks the run even when mState is 1.
        ''' </summary>
        Public Overrides Function isCorrosionPossible(Optional ByVal showError As Boolean = True) As Boolean
            If mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue > 0 Then
                Trace.WriteLine("Unable to run simulation because H2S gas content is greater than zero. Localized corrosion simulation is not possible when H2S is present!", TraceEventType.Error.ToString)
                Return False
            End If
            If mState = 1 Then Return True
            Trace.WriteLine("Unable to run localized corrosion simulation. Simulation is locked. Run uniform simulation again to unlock localized corrosion simulation", TraceEventType.Information.ToString)
            Return False
        End Function
#End Region 'validation

        ''' <summary>
        ''' Decimal.Zero becomes 0.0; the pitting text is emptied so that finishing or stopping
        ''' fills it anew.
        ''' </summary>
        Public Overrides Sub clearData()
            'Clear all data and chart.
            _MaxPittingRatio = Decimal.Zero
            getParameter(NameList.PITTING_CONDITION).setValue("", True, True, False)
            notifyToClearChart()
            notifyToRefreshAnimation()
        End Sub

        Public Overrides Function isReadyForSimulation(Optional ByVal showMessage As Boolean = True) As Boolean
            Return True
        End Function


#Region " Simulate "

        ''' <summary>
        ''' Thread entry for startSimulation. The list separator follows the culture named by the
        ''' language setting. The model loop runs once for each LocalizedCorrosionListener, so two
        ''' such listeners give two runs in a row; with none the loop body never runs and
        ''' simulationfinished still follows.
        ''' </summary>
        Public Overrides Sub simulate()
            Trace.WriteLine(DisplayName & " is running ...", TraceEventType.Information.ToString)
            mSimuState = SIMULATION_STATE.RUNNING
            notifyLocalizedSimulationStateListeners()
            Dim lang As Integer = DataController.getSettingValueByName(NameList.LANGUAGE)
            Dim language As String = NameList.LANGUAGE_OPTIONS(lang)
            listSeparator = CultureInfo.CreateSpecificCulture(language).TextInfo.ListSeparator
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedCorrosionListener Then
                    Me.SimulateMulticorpV3Model()
                End If
            Next
            ' A failed run has set the state back to IDLE and reported the failure.
            If mSimuState = SIMULATION_STATE.IDLE Then Return
            simulationfinished()
            Trace.WriteLine(DisplayName & " completed successfully.", TraceEventType.Information.ToString)
        End Sub

        Public Overrides Function prepareSimulation() As Boolean
            Me.clearData()
            Dim readyForSimulation As Boolean
            Return readyForSimulation
        End Function

        ''' <summary>
        ''' simulate runs on a new thread, kept in thdRunSimu for stopSimulation. This Catch only
        ''' sees failures to create or start the thread; errors during the run are handled inside
        ''' SimulateMulticorpV3Model.
        ''' </summary>
        Public Overrides Sub startSimulation()
            Try
                clearData()
                Trace.WriteLine("Localized Corrosion Simulation is started.", TraceEventType.Start.ToString)
                thdRunSimu = New Threading.Thread(AddressOf simulate)
                thdRunSimu.Start()
            Catch ex As Exception
                mSimuState = SIMULATION_STATE.IDLE
                notifyLocalizedSimulationStateListeners()
                Trace.WriteLine("Error occurs when starting simulation because of " + ex.Message + vbNewLine + ex.Source)
                Trace.WriteLine(ex.StackTrace)
            End Try
        End Sub

        ''' <summary>
        ''' continueSimulation and pauseSimulation only set mSimuState and notify; the time loop
        ''' polls it on every step.
        ''' </summary>
        Public Overrides Sub continueSimulation()
            mSimuState = SIMULATION_STATE.RUNNING
            notifyLocalizedSimulationStateListeners()
        End Sub

        Public Overrides Sub pauseSimulation()
            mSimuState = SIMULATION_STATE.PAUSE
            notifyLocalizedSimulationStateListeners()
        End Sub

        ''' <summary>
        ''' Aborts the run thread, which the loop reports as an abort, then classifies the largest
        ''' pitting ratio reached so far in the same way as simulationfinished, but leaves the state
        ''' IDLE.
        ''' </summary>
        Public Overrides Sub stopSimulation()
            Trace.WriteLine("Simulation is aborted.", TraceEventType.Warning.ToString)
            thdRunSimu.Abort()
            mSimuState = SIMULATION_STATE.IDLE
            notifyLocalizedSimulationStateListeners()
            If _MaxPittingRatio < 3 Then
                getParameter(NameList.PITTING_CONDITION).setValue("No Pitting Expected", True, True, False)
            ElseIf 3 <= _MaxPittingRatio AndAlso _MaxPittingRatio <= 5 Then
                getParameter(NameList.PITTING_CONDITION).setValue("Pitting Possible", True, True, False)
            ElseIf _MaxPittingRatio > 5 Then
                getParameter(NameList.PITTING_CONDITION).setValue("Pitting Probable", True, True, False)
            End If

        End Sub

        Public Overrides Sub simulationfinished()
            ' Bands: below 3 means no pitting, 3 to 5 inclusive possible, above 5 probable; a
            ' maximum of 4.2 reads "Pitting Possible". A NaN maximum matches no band and the text
            ' stays as clearData left it.
            If _MaxPittingRatio < 3 Then
                getParameter(NameList.PITTING_CONDITION).setValue("No Pitting Expected", True, True, False)
            ElseIf 3 <= _MaxPittingRatio AndAlso _MaxPittingRatio <= 5 Then
                getParameter(NameList.PITTING_CONDITION).setValue("Pitting Possible", True, True, False)
            ElseIf _MaxPittingRatio > 5 Then
                getParameter(NameList.PITTING_CONDITION).setValue("Pitting Probable", True, True, False)
            End If
            ' SUCCESS is set only after the pitting text, so listeners notified here already see
            ' the final text.
            mSimuState = SIMULATION_STATE.SUCCESS
            notifyLocalizedSimulationStateListeners()
        End Sub

        ''' <summary>
        ''' Does nothing when there is no listener list.
        ''' </summary>
        Private Sub notifyLocalizedSimulationStateListeners()
            If mModelListener Is Nothing Then Exit Sub
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedSimulationStateListener Then
                    DirectCast(listener, LocalizedSimulationStateListener).onLocalizedSimulationStateChange()
                End If
            Next
        End Sub

        Public Sub notifyLocalizedSimuProgressListenerToUpdate(ByVal current As Double, ByVal max As Double)
            For Each listener As IListener In mModelListener
                If TypeOf listener Is SimulationProgressListener Then
                    DirectCast(listener, SimulationProgressListener).updateOnProgressChange(current, max)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes the rate and the ratio pr/cr to parameters, keeps the running maximum and sends
        ''' the ratio, not cr or pr, with time t to each LocalizedCorrosionListener. Example: cr 20
        ''' and pr 90 give 4.5, which becomes the new maximum if the old one was lower.
        ''' </summary>
        Private Sub NotifyToUpdatePlot(ByVal cr As Double, ByVal pr As Double, ByVal t As Double)
            ' Add the new point to the graph, updating the table of data
            getParameter(NameList.CORROSION_RATE).setValue(cr, True, True, False)
            Dim pittingRatio As Double = pr / cr
            getParameter(NameList.PITTING_RATIO).setValue(pittingRatio, True, True, False)
            _MaxPittingRatio = Math.Max(_MaxPittingRatio, pittingRatio)
            getParameter(NameList.MAX_PITTING_RATIO).setValue(MaxPittingRatio, True, True, False)
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedCorrosionListener Then
                    DirectCast(listener, LocalizedCorrosionListener).UpdatePlot(pittingRatio, t)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Font and brush default to Nothing and are passed on as they are.
        ''' </summary>
        Private Sub NotifyAnimationToDrawString(ByVal s As String, ByVal p As System.Drawing.Point, Optional ByVal f As Font = Nothing, Optional ByVal b As Brush = Nothing)
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedCorrosionListener Then
                    DirectCast(listener, LocalizedCorrosionListener).DrawString(s, p, f, b)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Called once for each painted cell, so a long run sends many small rectangles to each
        ''' listener.
        ''' </summary>
        Private Sub NotifyAnimationToDraw(ByVal b As Brush, ByVal r As Rectangle)
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedCorrosionListener Then
                    DirectCast(listener, LocalizedCorrosionListener).Draw(b, r)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Does nothing when there is no listener list.
        ''' </summary>
        Private Sub notifyToRefreshAnimation()
            If mModelListener Is Nothing Then Exit Sub
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedCorrosionListener Then
                    DirectCast(listener, LocalizedCorrosionListener).RefreshAnimation()
                End If
            Next
        End Sub

        Private Sub notifyToClearChart()
            If mModelListener Is Nothing Then Exit Sub
            For Each listener As IListener In mModelListener
                If TypeOf listener Is LocalizedCorrosionListener Then
                    DirectCast(listener, LocalizedCorrosionListener).clearChart()
                End If
            Next
        End Sub
#End Region 'simulation

#Region " Display name and others"
        ''' <summary>
        ''' Get display name of the localized corrosion model
        ''' </summary>
        ''' <returns>Display name of the localized corrosion model</returns>
        ''' <remarks>Use language specific display name</remarks>
        Public Overrides Function getDescId() As String
            Return NameList.SIMULATION_LOCALIZEDCORROSION_DESC
        End Function

        ''' <summary>
        ''' Create a new instance of LocalizedCorrosionModel
        ''' </summary>
        ''' <param name="parent">The parent AbstractCase</param>
        ''' <returns>A new LocalizedCorrosionModel</returns>
        ''' <remarks></remarks>
        Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
            ' Builds a fresh instance through the parameterless constructor, which passes no case;
            ' parent is not read.
            Dim clone As LocalizedCorrosionModel = New LocalizedCorrosionModel()
            Return clone
        End Function
#End Region 'displayname and others

#Region " State "
        Public Overrides Function makeOptionState() As ModelState
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

        Public Overrides Sub makeOutputOptionList()
        End Sub

        Public Overrides Function makeParameterState() As ModelState
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
        End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#End Region 'state

#Region " UI "
        ''' <summary>
        ''' All four UI hooks here return False.
        ''' </summary>
        Public Overrides Function useCreateCaseButton() As Boolean
            Return False
        End Function

        Public Overrides Function useOutputButton() As Boolean
            Return False
        End Function

        Public Overrides Function useSelectParamButton() As Boolean
            Return False
        End Function

        Public Overrides Function wasSimulationSuccess() As Boolean
            Return False
        End Function

#End Region 'UI
#End Region 'abstract super class methods

    End Class

End Namespace
