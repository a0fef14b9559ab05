Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms.DataVisualization.Charting
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.multicorp.thermocorp

''' <summary>
''' The program's plain view of a Pourbaix or slice diagram. It listens to a PourbaixModel (or a
''' SliceModel) and draws the model's series, each point in its marker colour, with the model's
''' axis labels and limits and the legend of the species found, into a PNG file. Progress goes to
''' the console through a second listener (ConsoleProgress): PourbaixModel.calculating takes one
''' listener as SimulationProgressListener or else as ThermocorpChartListener, never both.
''' </summary>
Public Class ThermocorpChartView
    Implements ThermocorpChartListener

    Private Const PLOT_LEFT As Integer = 90
    Private Const PLOT_TOP As Integer = 50
    Private Const PLOT_SIZE As Integer = 500
    Private Const LEGEND_WIDTH As Integer = 190

    Private ReadOnly mModel As PourbaixModel
    Private mBitmap As Bitmap
    Private ReadOnly mFont As New Font(FontFamily.GenericSansSerif, 10)

    ''' <summary>The PNG file written by switchToPicture.</summary>
    Public ReadOnly Property ImagePath As String

    ''' <summary>The listener that writes the calculation's progress to the console.</summary>
    Public ReadOnly Property Progress As New ConsoleProgress()

    ''' <summary>
    ''' Registers this view and its progress listener with the model; the model's doCalculation
    ''' then draws the diagram into imagePath.
    ''' </summary>
    Public Sub New(ByVal model As PourbaixModel, ByVal imagePath As String)
        mModel = model
        Me.ImagePath = imagePath
        model.registerListener(Progress)
        model.registerListener(Me)
    End Sub

    Public Sub clearChart() Implements ThermocorpChartListener.clearChart
        mBitmap = New Bitmap(PLOT_LEFT + PLOT_SIZE + 20 + LEGEND_WIDTH, PLOT_TOP + PLOT_SIZE + 60)
        Using g As Graphics = Graphics.FromImage(mBitmap)
            g.Clear(Color.White)
        End Using
    End Sub

    ''' <summary>Draws the title and the frame of the plot area.</summary>
    Public Sub updateChart() Implements ThermocorpChartListener.updateChart
        Using g As Graphics = Graphics.FromImage(mBitmap)
            g.DrawString(mModel.getPlotName(), New Font(mFont, FontStyle.Bold), Brushes.Black, PLOT_LEFT, 15)
            g.DrawRectangle(Pens.Black, PLOT_LEFT, PLOT_TOP, PLOT_SIZE, PLOT_SIZE)
        End Using
    End Sub

    ''' <summary>
    ''' Draws every point of the model's series as a cell in its marker colour, placed by the
    ''' model's axis limits.
    ''' </summary>
    Public Sub addSeries() Implements ThermocorpChartListener.addSeries
        Dim xMin As Double = mModel.getXAxisMin(), xMax As Double = mModel.getXAxisMax()
        Dim yMin As Double = mModel.getYAxisMin(), yMax As Double = mModel.getYAxisMax()
        Dim rows As Integer = mModel.mSeriesList.Count
        Using g As Graphics = Graphics.FromImage(mBitmap)
            g.SetClip(New Rectangle(PLOT_LEFT, PLOT_TOP, PLOT_SIZE, PLOT_SIZE))
            For Each s As Series In mModel.mSeriesList
                Dim cellW As Single = CSng(PLOT_SIZE / Math.Max(1, s.Points.Count - 1)) + 1
                Dim cellH As Single = CSng(PLOT_SIZE / Math.Max(1, rows - 1)) + 1
                For Each p As DataPoint In s.Points
                    Dim px As Single = CSng(PLOT_LEFT + (p.XValue - xMin) / (xMax - xMin) * PLOT_SIZE)
                    Dim py As Single = CSng(PLOT_TOP + (yMax - p.YValues(0)) / (yMax - yMin) * PLOT_SIZE)
                    Using b As New SolidBrush(p.MarkerColor)
                        g.FillRectangle(b, px - cellW / 2, py - cellH / 2, cellW, cellH)
                    End Using
                Next
            Next
            g.ResetClip()
            g.DrawRectangle(Pens.Black, PLOT_LEFT, PLOT_TOP, PLOT_SIZE, PLOT_SIZE)
        End Using
    End Sub

    ''' <summary>Draws the axis label and five ticks from the lower to the upper limit.</summary>
    Public Sub updateAxis(ByVal isXAxis As Boolean) Implements ThermocorpChartListener.updateAxis
        Using g As Graphics = Graphics.FromImage(mBitmap)
            Dim min As Double = If(isXAxis, mModel.getXAxisMin(), mModel.getYAxisMin())
            Dim max As Double = If(isXAxis, mModel.getXAxisMax(), mModel.getYAxisMax())
            For i As Integer = 0 To 4
                Dim text As String = (min + (max - min) * i / 4).ToString("G4")
                Dim size As SizeF = g.MeasureString(text, mFont)
                Dim pos As Single = CSng(PLOT_SIZE * i / 4)
                If isXAxis Then
                    g.DrawLine(Pens.Black, PLOT_LEFT + pos, PLOT_TOP + PLOT_SIZE, PLOT_LEFT + pos, PLOT_TOP + PLOT_SIZE + 5)
                    g.DrawString(text, mFont, Brushes.Black, PLOT_LEFT + pos - size.Width / 2, PLOT_TOP + PLOT_SIZE + 7)
                Else
                    g.DrawLine(Pens.Black, PLOT_LEFT - 5, PLOT_TOP + PLOT_SIZE - pos, PLOT_LEFT, PLOT_TOP + PLOT_SIZE - pos)
                    g.DrawString(text, mFont, Brushes.Black, PLOT_LEFT - 7 - size.Width, PLOT_TOP + PLOT_SIZE - pos - size.Height / 2)
                End If
            Next
            If isXAxis Then
                Dim label As String = mModel.getXAxisLabel()
                g.DrawString(label, mFont, Brushes.Black, PLOT_LEFT + (PLOT_SIZE - g.MeasureString(label, mFont).Width) / 2, PLOT_TOP + PLOT_SIZE + 30)
            Else
                Dim label As String = mModel.getYAxisLabel()
                Dim state As GraphicsState = g.Save()
                g.TranslateTransform(15, PLOT_TOP + (PLOT_SIZE + g.MeasureString(label, mFont).Width) / 2)
                g.RotateTransform(-90)
                g.DrawString(label, mFont, Brushes.Black, 0, 0)
                g.Restore(state)
            End If
        End Using
    End Sub

    ''' <summary>Draws the legend of the species present and writes the image file.</summary>
    Public Sub switchToPicture() Implements ThermocorpChartListener.switchToPicture
        Using g As Graphics = Graphics.FromImage(mBitmap)
            Dim y As Integer = PLOT_TOP
            For Each species As ThermocorpSpecies In mModel.getLegends()
                Using b As New SolidBrush(species.SpeciesColor)
                    g.FillRectangle(b, PLOT_LEFT + PLOT_SIZE + 20, y, 16, 16)
                End Using
                g.DrawRectangle(Pens.Black, PLOT_LEFT + PLOT_SIZE + 20, y, 16, 16)
                g.DrawString(species.SpeciesName, mFont, Brushes.Black, PLOT_LEFT + PLOT_SIZE + 42, y)
                y += 24
            Next
        End Using
        Dim folder As String = IO.Path.GetDirectoryName(IO.Path.GetFullPath(ImagePath))
        IO.Directory.CreateDirectory(folder)
        mBitmap.Save(ImagePath, ImageFormat.Png)
        Console.WriteLine(mModel.getPlotName() & " written to " & ImagePath)
    End Sub

    ''' <summary>Writes the calculation's progress to the console in steps of ten percent.</summary>
    Public Class ConsoleProgress
        Implements SimulationProgressListener

        Private mLastStep As Integer = -1

        Public Sub updateOnProgressChange(ByVal value As Double, ByVal max As Double) Implements SimulationProgressListener.updateOnProgressChange
            Dim stepDone As Integer = CInt(Math.Floor(value / max * 10))
            If stepDone <> mLastStep Then
                mLastStep = stepDone
                Console.WriteLine("Calculating: " & (stepDone * 10).ToString() & "%")
            End If
        End Sub
    End Class
End Class
