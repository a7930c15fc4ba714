' A display control that shows a running time as HH:mm:ss. The shown value is the start value set
' by ChangeTime plus the time elapsed since that call. Nothing here schedules updates, so the
' owner must call ShowTime repeatedly for the label to advance.
Option Explicit On 
Option Strict On

Public Class Clock

    Private mCounting_bool As Boolean = False
    Private mInitValue_dat As Date
    Private mInitTime_dat As Date

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        reset()

    End Sub

    Public ReadOnly Property Counting() As Boolean
        Get
            Counting = mCounting_bool
        End Get
    End Property

    Public ReadOnly Property Value() As Date
        Get
            ' Parses the label text back, so the result has only whole-second precision.
            Value = CDate(lblDisplay.Text)
        End Get
    End Property

    Public Sub Reset()
        changeTime(System.DateTime.MinValue)
        ' Reset shows zero time but stops counting, because ChangeTime has just switched counting
        ' on.
        mCounting_bool = False
    End Sub

    Public Sub ChangeTime(ByVal time_dat As Date)
        mInitValue_dat = time_dat
        mInitTime_dat = Now
        show_time()
        mCounting_bool = True
    End Sub

    Public Sub StopWatchStart()
        ' The base time is not moved, so after a stop and restart the display jumps ahead by the
        ' time that passed meanwhile.
        mCounting_bool = True
        show_time()
    End Sub

    Public Sub StopWatchStop()
        mCounting_bool = False
    End Sub

    Public Sub ShowTime()
        If mCounting_bool Then
            show_time()
        End If
    End Sub

    Private Sub show_time()
        Dim CurrValue_dat As Date

        CurrValue_dat = mInitValue_dat + (Now - mInitTime_dat)
        lblDisplay.Text = Format(CurrValue_dat, "HH:mm:ss")
    End Sub

End Class
