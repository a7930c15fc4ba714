' Stand-in for Microsoft.DirectX.DirectSound, the sound device, which cannot be had here. Buffers
' keep their bytes in memory; their cursors move in real time from a Stopwatch, and a short timer
' signals the notification positions that the cursors pass. Captured bytes come from the PCM WAV
' file named by DSOUND_CAPTURE_WAV (looped), else a sine tone of DSOUND_CAPTURE_TONE Hz, else
' silence. Played bytes are consumed and go nowhere.
Imports System.Threading
Imports Microsoft.Win32.SafeHandles

Public Enum WaveFormatTag
    Pcm = 1
End Enum

Public Enum LockFlag
    None = 0
End Enum

Public Enum BufferPlayFlags
    [Default] = 0
    Looping = 1
End Enum

Public Enum CooperativeLevel
    Normal = 1
    Priority = 2
End Enum

Public Class WaveFormat
    Public Property FormatTag As WaveFormatTag
    Public Property BitsPerSample As Short
    Public Property Channels As Short
    Public Property SamplesPerSecond As Integer
    Public Property BlockAlign As Short
    Public Property AverageBytesPerSecond As Integer
End Class

Public Structure BufferPositionNotify
    Public Offset As Integer
    Public EventNotifyHandle As IntPtr
End Structure

''' <summary>The stand-in device captures 11, 22, 44 and 48 kHz; it has no 96 kHz formats.</summary>
Public Class CaptureCaps
    Public ReadOnly Property Format11KhzMono8Bit As Boolean = True
    Public ReadOnly Property Format11KhzMono16Bit As Boolean = True
    Public ReadOnly Property Format11KhzStereo8Bit As Boolean = True
    Public ReadOnly Property Format11KhzStereo16Bit As Boolean = True
    Public ReadOnly Property Format22KhzMono8Bit As Boolean = True
    Public ReadOnly Property Format22KhzMono16Bit As Boolean = True
    Public ReadOnly Property Format22KhzStereo8Bit As Boolean = True
    Public ReadOnly Property Format22KhzStereo16Bit As Boolean = True
    Public ReadOnly Property Format44KhzMono8Bit As Boolean = True
    Public ReadOnly Property Format44KhzMono16Bit As Boolean = True
    Public ReadOnly Property Format44KhzStereo8Bit As Boolean = True
    Public ReadOnly Property Format44KhzStereo16Bit As Boolean = True
    Public ReadOnly Property Format48KhzMono8Bit As Boolean = True
    Public ReadOnly Property Format48KhzMono16Bit As Boolean = True
    Public ReadOnly Property Format48KhzStereo8Bit As Boolean = True
    Public ReadOnly Property Format48KhzStereo16Bit As Boolean = True
    Public ReadOnly Property Format96KhzMono8Bit As Boolean = False
    Public ReadOnly Property Format96KhzMono16Bit As Boolean = False
    Public ReadOnly Property Format96KhzStereo8Bit As Boolean = False
    Public ReadOnly Property Format96KhzStereo16Bit As Boolean = False
End Class

Public Class Capture
    Public ReadOnly Property Caps As New CaptureCaps
End Class

Public Class CaptureBufferDescription
    Public Property BufferBytes As Integer
    Public Property Format As WaveFormat
    Public Property WaveMapped As Boolean
End Class

Public Class BufferDescription
    Public Property BufferBytes As Integer
    Public Property Format As WaveFormat
    Public Property ControlVolume As Boolean
    Public Property GlobalFocus As Boolean
    Public Property LocateInSoftware As Boolean
    Public Property CanGetCurrentPosition As Boolean
    Public Property ControlPositionNotify As Boolean
    Public Property StaticBuffer As Boolean

    Public Sub New()
    End Sub

    Public Sub New(ByVal format As WaveFormat)
        Me.Format = format
    End Sub
End Class

Public Class Device
    Public Sub SetCooperativeLevel(ByVal owner As System.Windows.Forms.Control, ByVal level As CooperativeLevel)
    End Sub
End Class


''' <summary>
''' A looping byte buffer with a cursor that advances at the format's byte rate while running.
''' </summary>
Public MustInherit Class CursorBuffer
    Implements IDisposable

    Protected mData_byt() As Byte
    Private mFormat_obj As WaveFormat
    Private mClock_obj As New Stopwatch
    Private mStart_lng As Long
    Private mLast_lng As Long
    Private mLooping_bool As Boolean
    Private mTimer_obj As Timer
    Private mNotify_arr() As BufferPositionNotify = {}
    Private mHandles_arr() As EventWaitHandle = {}
    Protected ReadOnly mLock_obj As New Object

    Protected Sub New(ByVal bytes_int As Integer, ByVal format As WaveFormat)
        ReDim mData_byt(bytes_int - 1)
        mFormat_obj = format
    End Sub

    Protected ReadOnly Property Format As WaveFormat
        Get
            Return mFormat_obj
        End Get
    End Property

    ''' <summary>Bytes the cursor has moved since offset 0, not wrapped, on whole frames.</summary>
    Private Function absolute_position() As Long
        Dim bytes_lng As Long = mStart_lng + CLng(Math.Floor(mClock_obj.Elapsed.TotalSeconds * mFormat_obj.AverageBytesPerSecond))
        bytes_lng -= bytes_lng Mod Math.Max(1, CInt(mFormat_obj.BlockAlign))
        If Not mLooping_bool AndAlso bytes_lng > mData_byt.Length - 1 Then bytes_lng = mData_byt.Length - 1
        Return bytes_lng
    End Function

    Protected ReadOnly Property Position As Integer
        Get
            SyncLock mLock_obj
                Return CInt(absolute_position() Mod mData_byt.Length)
            End SyncLock
        End Get
    End Property

    Protected Sub StartCursor(ByVal looping_bool As Boolean)
        SyncLock mLock_obj
            If mClock_obj.IsRunning Then Return
            mLooping_bool = looping_bool
            mClock_obj.Start()
            mTimer_obj = New Timer(AddressOf tick, Nothing, 5, 5)
        End SyncLock
    End Sub

    Public Sub [Stop]()
        SyncLock mLock_obj
            If mTimer_obj IsNot Nothing Then mTimer_obj.Dispose()
            mTimer_obj = Nothing
            mStart_lng = absolute_position() Mod mData_byt.Length
            mLast_lng = mStart_lng
            mClock_obj.Reset()
        End SyncLock
    End Sub

    ''' <summary>Moves the cursor to a byte offset in the buffer; no notification is passed.</summary>
    Public Sub SetCurrentPosition(ByVal position_int As Integer)
        SyncLock mLock_obj
            mStart_lng += position_int - absolute_position() Mod mData_byt.Length
            mLast_lng = absolute_position()
        End SyncLock
    End Sub

    Friend Sub SetNotifications(ByVal positions_arr() As BufferPositionNotify)
        SyncLock mLock_obj
            mNotify_arr = If(positions_arr, New BufferPositionNotify() {})
            ReDim mHandles_arr(mNotify_arr.Length - 1)
            For i As Integer = 0 To mNotify_arr.Length - 1
                mHandles_arr(i) = New EventWaitHandle(False, EventResetMode.AutoReset)
                mHandles_arr(i).SafeWaitHandle = New SafeWaitHandle(mNotify_arr(i).EventNotifyHandle, False)
            Next
        End SyncLock
    End Sub

    ''' <summary>Called as the cursor moves from one absolute position to the next.</summary>
    Protected Overridable Sub Advance(ByVal from_lng As Long, ByVal to_lng As Long)
    End Sub

    Private Sub tick(ByVal state As Object)
        Dim signal_list As New List(Of EventWaitHandle)
        SyncLock mLock_obj
            If mTimer_obj Is Nothing Then Return
            Dim now_lng As Long = absolute_position()
            If now_lng <= mLast_lng Then Return
            Advance(mLast_lng, now_lng)
            Dim length_dbl As Double = mData_byt.Length
            For i As Integer = 0 To mNotify_arr.Length - 1
                ' The position is passed when a whole ring turn puts it in (last, now].
                Dim offset_lng As Long = mNotify_arr(i).Offset
                If Math.Floor((now_lng - offset_lng) / length_dbl) > Math.Floor((mLast_lng - offset_lng) / length_dbl) Then
                    signal_list.Add(mHandles_arr(i))
                End If
            Next
            mLast_lng = now_lng
        End SyncLock
        For Each handle_obj As EventWaitHandle In signal_list
            handle_obj.Set()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

End Class


Public Class Notify
    Implements IDisposable

    Private mBuffer_obj As CursorBuffer

    Public Sub New(ByVal buffer As CursorBuffer)
        mBuffer_obj = buffer
    End Sub

    Public Sub SetNotificationPositions(ByVal positions_arr() As BufferPositionNotify)
        mBuffer_obj.SetNotifications(positions_arr)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mBuffer_obj.SetNotifications(Nothing)
    End Sub

End Class


Public Class SecondaryBuffer
    Inherits CursorBuffer

    ''' <summary>Hundredths of a decibel, 0 (full) down to -10000.</summary>
    Public Property Volume As Integer

    Public Sub New(ByVal description As BufferDescription, ByVal device As Device)
        MyBase.New(description.BufferBytes, description.Format)
    End Sub

    Public Sub Play(ByVal priority_int As Integer, ByVal flags As BufferPlayFlags)
        StartCursor(flags = BufferPlayFlags.Looping)
    End Sub

    Public ReadOnly Property PlayPosition As Integer
        Get
            Return Position
        End Get
    End Property

    Public Sub Write(ByVal start_int As Integer, ByVal data_arr As Array, ByVal flag As LockFlag)
        SyncLock mLock_obj
            Dim data_byt() As Byte = CType(data_arr, Byte())
            For i As Integer = 0 To data_byt.Length - 1
                mData_byt((start_int + i) Mod mData_byt.Length) = data_byt(i)
            Next
        End SyncLock
    End Sub

End Class


Public Class CaptureBuffer
    Inherits CursorBuffer

    Private mWave_byt() As Byte
    Private mWavePos_int As Integer
    Private mTone_dbl As Double

    Public Sub New(ByVal description As CaptureBufferDescription, ByVal capture As Capture)
        MyBase.New(description.BufferBytes, description.Format)
        Dim wav_str As String = Environment.GetEnvironmentVariable("DSOUND_CAPTURE_WAV")
        If Not String.IsNullOrEmpty(wav_str) Then
            mWave_byt = wave_data(IO.File.ReadAllBytes(wav_str))
        Else
            Double.TryParse(Environment.GetEnvironmentVariable("DSOUND_CAPTURE_TONE"), mTone_dbl)
        End If
    End Sub

    ''' <summary>The bytes of the data chunk of a RIFF WAVE file.</summary>
    Private Shared Function wave_data(ByVal file_byt() As Byte) As Byte()
        Dim pos_int As Integer = 12
        Do While pos_int + 8 <= file_byt.Length
            Dim size_int As Integer = BitConverter.ToInt32(file_byt, pos_int + 4)
            If Text.Encoding.ASCII.GetString(file_byt, pos_int, 4) = "data" Then
                size_int = Math.Min(size_int, file_byt.Length - pos_int - 8)
                Dim data_byt(size_int - 1) As Byte
                Array.Copy(file_byt, pos_int + 8, data_byt, 0, size_int)
                Return data_byt
            End If
            pos_int += 8 + size_int + (size_int And 1)
        Loop
        Throw New IO.InvalidDataException("no data chunk")
    End Function

    ''' <summary>Fills the bytes the capture cursor has passed from the capture source.</summary>
    Protected Overrides Sub Advance(ByVal from_lng As Long, ByVal to_lng As Long)
        Dim length_int As Integer = mData_byt.Length
        For pos_lng As Long = from_lng To to_lng - 1
            mData_byt(CInt(pos_lng Mod length_int)) = next_byte(pos_lng)
        Next
    End Sub

    Private Function next_byte(ByVal pos_lng As Long) As Byte
        If mWave_byt IsNot Nothing AndAlso mWave_byt.Length > 0 Then
            Dim value_byt As Byte = mWave_byt(mWavePos_int)
            mWavePos_int = (mWavePos_int + 1) Mod mWave_byt.Length
            Return value_byt
        ElseIf mTone_dbl > 0 AndAlso Format.BitsPerSample = 16 Then
            Dim frame_lng As Long = pos_lng \ Format.BlockAlign
            Dim sample_int As Short = CShort(Math.Round(8000 * Math.Sin(2 * Math.PI * mTone_dbl * frame_lng / Format.SamplesPerSecond)))
            Return BitConverter.GetBytes(sample_int)(CInt(pos_lng Mod 2))
        End If
        Return If(Format.BitsPerSample = 8, CByte(128), CByte(0))
    End Function

    Public Sub Start(ByVal looping_bool As Boolean)
        StartCursor(looping_bool)
    End Sub

    Public Sub GetCurrentPosition(ByRef capture_position_int As Integer, ByRef read_position_int As Integer)
        capture_position_int = Position
        read_position_int = capture_position_int
    End Sub

    Public Function Read(ByVal start_int As Integer, ByVal return_type As Type, ByVal flag As LockFlag, ByVal ParamArray ranks_arr() As Integer) As Array
        SyncLock mLock_obj
            Dim data_byt(ranks_arr(0) - 1) As Byte
            For i As Integer = 0 To data_byt.Length - 1
                data_byt(i) = mData_byt((start_int + i) Mod mData_byt.Length)
            Next
            Return data_byt
        End SyncLock
    End Function

End Class
