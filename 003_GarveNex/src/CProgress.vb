' Draws a flat progress bar as a Windows Forms control: the filled part of the client area is as
' wide as Value's share of the Minimum to Maximum range. The range setters keep Minimum no greater
' than Maximum and pull Value back inside the range, then repaint everything. The Value setter
' also clamps, but repaints only the strip between the old and new bar ends. OnPaint fills the bar
' with ProgressBarColor and, when Border is set, adds a sunken 3D edge through Draw3DBorder.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

 
Friend Class CProgress

    Private mMinimum_int As Integer = 0
    Private mMaximum_int As Integer = 100
    Private mValue_int As Integer = mMinimum_int
    Private mBarColor_obj As System.Drawing.Color = Color.Blue
    ''' <summary>
    ''' Affects only OnPaint; changing it does not invalidate, so the change shows at the next
    ''' repaint.
    ''' </summary>
    Private mBorder_bool As Boolean = True


    Public Sub New()
        ' This call is required by Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub


    Public Property Border() As Boolean
        Get
            Return mBorder_bool
        End Get
        Set(ByVal Value As Boolean)
            mBorder_bool = Value
        End Set
    End Property

    Public Property ProgressBarColor() As System.Drawing.Color
        Get
            Return mBarColor_obj
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' Repaints only when the color actually changes.
            If Not mBarColor_obj.Equals(Value) Then
                mBarColor_obj = Value
                Invalidate()
            End If
        End Set
    End Property

    Public Property Minimum() As Integer
        Get
            Return mMinimum_int
        End Get
        Set(ByVal Value As Integer)
            ' Negative values or values above Maximum are ignored without error; Value is raised
            ' if it fell below the new Minimum.
            If Value >= 0 And Value <= mMaximum_int Then
                mMinimum_int = Value
                If mValue_int < mMinimum_int Then
                    mValue_int = mMinimum_int
                End If
                Invalidate()
            End If
        End Set
    End Property


    Public Property Maximum() As Integer
        Get
            Return mMaximum_int
        End Get
        Set(ByVal Value As Integer)
            ' Maximum must be non-negative and not below Minimum; Value is lowered to fit, e.g.
            ' Value 80 with a new Maximum of 50 becomes 50.
            If Value >= 0 And Value >= mMinimum_int Then
                mMaximum_int = Value
                If mValue_int > mMaximum_int Then
                    mValue_int = mMaximum_int
                End If
                Invalidate()
            End If
        End Set
    End Property

    Public Property Value() As Integer
        Get
            Return mValue_int
        End Get
        Set(ByVal Value As Integer)
            'stores the new bar current percentage
            '
            Dim new_area_rect, old_area_rect As Rectangle
            Dim ori_value_int As Integer
            Dim percent_sng As Single

            ' Setting the current value again does nothing; values out of range are clamped, e.g.
            ' 150 with Maximum 100 stores 100.
            If Value <> mValue_int Then
                ori_value_int = mValue_int
                If Value < mMinimum_int Then
                    mValue_int = mMinimum_int
                ElseIf Value > mMaximum_int Then
                    mValue_int = mMaximum_int
                Else
                    mValue_int = Value
                End If
                'calculate the old and new area
                new_area_rect = ClientRectangle
                old_area_rect = ClientRectangle
                'new area width according to current value
                percent_sng = CType((mValue_int - mMinimum_int) / (mMaximum_int - mMinimum_int), Single)
                ' An empty range (Minimum = Maximum) gives 0/0; the bar is then empty.
                If Single.IsNaN(percent_sng) Then percent_sng = 0
                ' With a 200-pixel client width and a range of 0 to 100, Value 30 gives a 60-pixel
                ' bar.
                new_area_rect.Width = _
                    CType(new_area_rect.Width * percent_sng, Integer)
                'old area width according to previous value
                percent_sng = CType((ori_value_int - mMinimum_int) / _
                            (mMaximum_int - mMinimum_int), Single)
                If Single.IsNaN(percent_sng) Then percent_sng = 0
                old_area_rect.Width = _
                    CType(old_area_rect.Width * percent_sng, Integer)

                'add the difference between old and new size
                Dim dirty_rect As New Rectangle
                ' Only the strip between the two bar ends is invalidated: moving between 10 and 30
                ' on that 200-pixel control repaints X 20 to 60, in either direction.
                If new_area_rect.Width > old_area_rect.Width Then
                    dirty_rect.X = old_area_rect.Size.Width
                    dirty_rect.Width = new_area_rect.Width - old_area_rect.Width
                Else
                    dirty_rect.X = new_area_rect.Size.Width
                    dirty_rect.Width = old_area_rect.Width - new_area_rect.Width
                End If
                ' The strip covers the full control height.
                dirty_rect.Height = Height
                Invalidate(dirty_rect)
            End If
        End Set
    End Property


    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' Bar width scales with the client width, so any resize needs a full repaint.
        Invalidate()
    End Sub


    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        'paint background, new value color and redraw the 3D borders
        Dim g As Graphics = e.Graphics
        Dim mySolidBrush As New SolidBrush(mBarColor_obj)
        Dim percent_sng As Single = CType((mValue_int - mMinimum_int) / (mMaximum_int - mMinimum_int), Single)
        Dim myRectangle As Rectangle = ClientRectangle
        If Single.IsNaN(percent_sng) Then percent_sng = 0

        myRectangle.Width = _
            CType(myRectangle.Width * percent_sng, Integer)
        ' Only the filled part is painted here; the rest shows the control background.
        g.FillRectangle(mySolidBrush, myRectangle)
        If mBorder_bool Then
            'paint borders
            Draw3DBorder(g)
        End If
        ' The Graphics belongs to the paint event, so only the brush is released.
        mySolidBrush.Dispose()

    End Sub


    ''' <summary>
    ''' Dark gray on the top and left and white on the bottom and right make the control look
    ''' sunken; the lines are inset by the pen width so the bottom and right edges stay inside the
    ''' client area.
    ''' </summary>
    Private Sub Draw3DBorder(ByVal g As Graphics)
        'draw 3D borders
        Dim PenWidth As Integer = CType(Pens.White.Width, Integer)
        'Draw the dark gray border on the top and left side.
        g.DrawLine(Pens.DarkGray, ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Width - PenWidth, ClientRectangle.Top)
        g.DrawLine(Pens.DarkGray, ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Left, ClientRectangle.Height - PenWidth)

        'Draw the white border on the bottom and right side.
        g.DrawLine(Pens.White, ClientRectangle.Left, ClientRectangle.Height - PenWidth, ClientRectangle.Width - PenWidth, ClientRectangle.Height - PenWidth)
        g.DrawLine(Pens.White, ClientRectangle.Width - PenWidth, ClientRectangle.Top, ClientRectangle.Width - PenWidth, ClientRectangle.Height - PenWidth)

    End Sub

End Class
