Imports System.Drawing.Drawing2D

Namespace plot
''' <summary>
''' One axis of a Coordinate: a line at linePos (pixels across the axis) that runs along the axis
''' inside the coordinate's 70-pixel margins, with NumberOfTicks evenly spaced labelled ticks.
''' min and max are the values at the two ends of the whole length (start to start + length, the
''' canvas edges the view range is read at), so each label is the value under its tick,
''' interpolated in log10 of the value on a log axis. A vertical axis grows upward.
''' </summary>
Public Class Axis
    Private Const MARGIN As Double = 70
    Private Const TICK_SIZE As Double = 8
    Private mLinePos, mStart, mLength, mMin, mMax As Double
    Private mIsVertical, mIsLog As Boolean
    Private mIsSecondary As Boolean = False
    Private mFont As FontFamily = FontFamily.GenericSansSerif
    Private g As GraphicsPath = New GraphicsPath()

    Public Property NumberOfTicks As Integer = 6

    Sub New(ByVal linePos As Double, ByVal start As Double, ByVal length As Double, ByVal min As Double, ByVal max As Double,
            ByVal isVertical As Boolean, ByVal isLog As Boolean)
        mLinePos = linePos
        mStart = start
        mLength = length
        mIsVertical = isVertical
        mIsLog = isLog
        setValueRange(min, max)
    End Sub

    Sub setAxisFont(ByVal ff As FontFamily)
        mFont = ff
    End Sub

    Sub setSecondary(ByVal isSecondary As Boolean)
        mIsSecondary = isSecondary
    End Sub

    Sub setValueRange(ByVal min As Double, ByVal max As Double)
        mMin = min
        mMax = max
    End Sub

    Sub setLength(ByVal length As Double)
        mLength = length
    End Sub

    ''' <summary>
    ''' The axis line and its ticks in pixels. The same path is cleared and returned on every call.
    ''' </summary>
    Function getDrawList() As GraphicsPath
        g.Reset()
        Dim first As Double = mStart + MARGIN
        Dim last As Double = mStart + mLength - MARGIN
        If mIsVertical Then
            g.AddLine(CSng(mLinePos), CSng(last), CSng(mLinePos), CSng(first))
        Else
            g.AddLine(CSng(first), CSng(mLinePos), CSng(last), CSng(mLinePos))
        End If
        If NumberOfTicks < 2 Then Return g
        For i As Integer = 0 To NumberOfTicks - 1
            Dim frac As Double = i / (NumberOfTicks - 1)
            Dim pos As Double = If(mIsVertical, last - frac * (last - first), first + frac * (last - first))
            Dim valueFrac As Double = If(mIsVertical, mStart + mLength - pos, pos - mStart) / mLength
            Dim value As Double
            If mIsLog Then
                value = 10 ^ (Math.Log10(mMin) + valueFrac * (Math.Log10(mMax) - Math.Log10(mMin)))
            Else
                value = mMin + valueFrac * (mMax - mMin)
            End If
            ' A tick on a horizontal axis is a vertical mark, and the other way round.
            Dim t As New Tick(mLinePos, TICK_SIZE, Not mIsVertical)
            t.setSecondary(mIsSecondary)
            t.setTickFont(mFont)
            t.setTickValue(Double.Parse(value.ToString("G4")))
            t.setTickDist(pos)
            g.AddPath(t.getDrawList(), False)
        Next
        Return g
    End Function

End Class
End Namespace
