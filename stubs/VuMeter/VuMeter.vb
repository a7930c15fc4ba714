' Stand-in for the KA.Audio.VuMeter control, which cannot be had here. It draws Level against
' LevelMax as a needle on a plain dial (AnalogMeter) or as a bar of LEDs in the three LED colours.
Imports System.Drawing
Imports System.Windows.Forms

Public Enum MeterScale
    Log10
    Lineair
End Enum

Public Class VuMeter
    Inherits Control

    Private mLevel_int As Integer
    Private mLevelMax_int As Integer = 100

    Public Property AnalogMeter As Boolean
    Public Property DialBackground As Color
    Public Property DialTextNegative As Color
    Public Property DialTextPositive As Color
    Public Property DialTextZero As Color
    Public Property Led1ColorOff As Color = Color.DimGray
    Public Property Led1ColorOn As Color = Color.Chartreuse
    Public Property Led1Count As Integer = 6
    Public Property Led2ColorOff As Color = Color.DimGray
    Public Property Led2ColorOn As Color = Color.Orange
    Public Property Led2Count As Integer = 1
    Public Property Led3ColorOff As Color = Color.DimGray
    Public Property Led3ColorOn As Color = Color.Red
    Public Property Led3Count As Integer = 1
    Public Property LedSize As Size = New Size(8, 20)
    Public Property LedSpace As Integer = 3
    Public Property MeterScale As MeterScale = MeterScale.Lineair
    Public Property NeedleColor As Color
    Public Property PeakHold As Boolean
    Public Property Peakms As Integer
    Public Property PeakNeedleColor As Color
    Public Property ShowDialOnly As Boolean
    Public Property ShowLedPeak As Boolean
    Public Property ShowTextInDial As Boolean
    Public Property TextInDial As String()
    Public Property UseLedLight As Boolean
    Public Property VerticalBar As Boolean
    Public Property VuText As String

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    End Sub

    Public Property Level As Integer
        Get
            Return mLevel_int
        End Get
        Set(ByVal value As Integer)
            mLevel_int = Math.Max(0, Math.Min(value, mLevelMax_int))
            Invalidate()
        End Set
    End Property

    Public Property LevelMax As Integer
        Get
            Return mLevelMax_int
        End Get
        Set(ByVal value As Integer)
            mLevelMax_int = Math.Max(1, value)
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If AnalogMeter Then
            ' the needle sweeps from 135 to 45 degrees, pivoting below the middle of the bottom edge
            Dim angle_dbl As Double = Math.PI * (0.75 - 0.5 * mLevel_int / mLevelMax_int)
            Dim pivot As New PointF(Width / 2.0F, Height * 1.1F)
            Dim length_sng As Single = Height * 0.95F
            e.Graphics.Clear(DialBackground)
            Using pen As New Pen(NeedleColor, 2)
                e.Graphics.DrawLine(pen, pivot, New PointF(pivot.X + length_sng * CSng(Math.Cos(angle_dbl)), pivot.Y - length_sng * CSng(Math.Sin(angle_dbl))))
            End Using
            Return
        End If
        Dim count_int As Integer = Led1Count + Led2Count + Led3Count
        If count_int <= 0 Then Return
        ' LEDs lit: the share of Level in LevelMax, rounded up so that any level lights one
        Dim lit_int As Integer = CInt(Math.Ceiling(count_int * mLevel_int / mLevelMax_int))
        For i As Integer = 0 To count_int - 1
            Dim on_color, off_color As Color
            If i < Led1Count Then
                on_color = Led1ColorOn : off_color = Led1ColorOff
            ElseIf i < Led1Count + Led2Count Then
                on_color = Led2ColorOn : off_color = Led2ColorOff
            Else
                on_color = Led3ColorOn : off_color = Led3ColorOff
            End If
            Dim step_int As Integer = If(VerticalBar, LedSize.Height, LedSize.Width) + LedSpace
            Dim rect As Rectangle = If(VerticalBar,
                New Rectangle(1, Height - 1 - (i + 1) * step_int, LedSize.Width, LedSize.Height),
                New Rectangle(1 + i * step_int, 1, LedSize.Width, LedSize.Height))
            Using brush As New SolidBrush(If(i < lit_int, on_color, off_color))
                e.Graphics.FillRectangle(brush, rect)
            End Using
        Next
    End Sub

End Class
