' Streams PCM audio through a looping DirectSound secondary buffer that holds two seconds of
' sound, refilled by a background thread. A caller opens a wave file with OpenInputFile, reads
' StreamInfo for its format, then calls OpenOutputDevice with that format and a ReadMore callback,
' which may wrap ReadInputFile. BeginPlayback, PausePlayback and EndPlayback then drive playback.
' The fill thread waits on one AutoResetEvent, which is signalled at the buffer's middle and end,
' and asks the callback for bytes up to the play cursor. Status is shared by the caller and that
' thread: EndPlayback sets STOPPING and waits until the thread sets STOPPED.
Imports Microsoft.DirectX

Public Class CPlayback

    ''' <summary>
    ''' Pulls sample bytes for playback: it fills data_byt with up to count_int bytes and returns
    ''' how many it gave. A return of zero ends the fill loop in fill_buffer.
    ''' </summary>
    Public Delegate Function ReadMore(ByVal count_int As Integer, ByRef data_byt() As Byte) As Integer

    Public Structure Stream_Info
        Public channels_int As Integer
        Public bits_per_sample_int As Integer
        Public sampling_rate_int As Integer
    End Structure

    Public Enum Stream_Status
        UNDEF = -1
        STOPPED
        PLAYING
        STALLED
        PAUSED
        STOPPING
    End Enum

    Public Shared Trace_obj As New TraceSwitch("CPlayback", "CPlayback")

    Private mError_int As Integer
    Private mError_str As String

    Private mWaveReader_obj As CWaveReader
    Private mSoundDevice_obj As DirectSound.Device = Nothing
    Private mBuffer_obj As DirectSound.SecondaryBuffer = Nothing
    Private mBufferLength_int As Integer = 0
    ''' <summary>
    ''' Byte offset in the circular buffer where the next write_buffer call lands; write_buffer
    ''' wraps it back by the buffer length once it reaches the end.
    ''' </summary>
    Private mBufferWritePos_int As Integer = 0
    ''' <summary>
    ''' Signalled by DirectSound at the two notify positions and by EndPlayback; fill_buffer blocks
    ''' on it.
    ''' </summary>
    Private mAutoEvent_obj As Threading.AutoResetEvent = Nothing
    Private mNotify_obj As DirectSound.Notify = Nothing
    Private mPlayback_Status_int As Stream_Status = Stream_Status.STOPPED
    Private mInfo_struct As Stream_Info
    Private mReadMore_del As ReadMore

    Public Event StatusChanged(ByVal new_status_int As Stream_Status)

    Public Sub New(ByVal frmMain_obj As System.Windows.Forms.Form)

        Try
            mSoundDevice_obj = New DirectSound.Device
            mSoundDevice_obj.SetCooperativeLevel(frmMain_obj, DirectSound.CooperativeLevel.Priority)
        Catch ex As Exception
            Throw ex
        End Try

        ' Goes through the property so StatusChanged is raised, though no handler can be attached
        ' yet while the constructor runs.
        Status = Stream_Status.STOPPED
    End Sub

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ' The message is reported only while an error code is set; set_error's default code of
            ' -1 counts as set.
            Return IIf(mError_int = 0, "", mError_str)
        End Get
    End Property

    Public Property Status() As Stream_Status
        Set(ByVal new_status_int As Stream_Status)
            mPlayback_Status_int = new_status_int
            ' Raised on whichever thread sets the status, so handlers can run on the fill thread,
            ' for example when it sets STOPPED.
            RaiseEvent StatusChanged(new_status_int)
        End Set
        Get
            Return mPlayback_Status_int
        End Get
    End Property

    Public ReadOnly Property StreamInfo() As Stream_Info
        Get
            Return mInfo_struct
        End Get
    End Property


    Public Function OpenInputFile(ByVal path_str As String) As Boolean

        Const ORIGIN_str As String = "OpenInputFile"

        ' Returns False with ErrorStr set on failure; StreamInfo is zeroed first so a failed open
        ' does not keep the previous file's format.
        OpenInputFile = False
        clear_error()

        mInfo_struct.channels_int = 0
        mInfo_struct.sampling_rate_int = 0
        mInfo_struct.bits_per_sample_int = 0

        Try
            mWaveReader_obj = New CWaveReader(path_str)
            mInfo_struct.channels_int = mWaveReader_obj.NumChannels
            mInfo_struct.sampling_rate_int = mWaveReader_obj.SampleRate
            mInfo_struct.bits_per_sample_int = mWaveReader_obj.BitsPerSample
            OpenInputFile = True
        Catch ex As Exception
            set_error(ORIGIN_str, ex.Message)
        End Try

    End Function

    Public Function ReadInputFile(ByVal bytes_int As Integer, ByRef out_samples_byt() As Byte) As Integer
        ' Valid only after a successful OpenInputFile; the reader returns 0 once its data is used
        ' up.
        Return mWaveReader_obj.Read(bytes_int, out_samples_byt)
    End Function

    Public Sub CloseInputFile()
        If Not mWaveReader_obj Is Nothing Then mWaveReader_obj.Close()
    End Sub

    Public Function OpenOutputDevice(ByVal sampling_rate_int As Integer, ByVal bits_per_sample_int As Integer, ByVal audio_channels_int As Integer, ByVal readMore_del As ReadMore) As Boolean
        Const ORIGIN_str As String = "OpenOutputDevice"
        Dim oWaveFormat As DirectSound.WaveFormat
        Dim oBufferDesc As DirectSound.BufferDescription
        Dim oWriteNotify_arr() As DirectSound.BufferPositionNotify

        OpenOutputDevice = False

        mReadMore_del = readMore_del

        oWaveFormat = New DirectSound.WaveFormat
        oWaveFormat.FormatTag = DirectSound.WaveFormatTag.Pcm
        oWaveFormat.BitsPerSample = bits_per_sample_int
        oWaveFormat.Channels = audio_channels_int
        oWaveFormat.SamplesPerSecond = sampling_rate_int
        ' Bytes per frame: for 2 channels at 16 bits, (2 * 16) / 8 = 4, and at 44100 Hz that gives
        ' 4 * 44100 = 176400 bytes per second.
        oWaveFormat.BlockAlign = (oWaveFormat.Channels * oWaveFormat.BitsPerSample) / 8
        oWaveFormat.AverageBytesPerSecond = oWaveFormat.BlockAlign * oWaveFormat.SamplesPerSecond

        oBufferDesc = New DirectSound.BufferDescription(oWaveFormat)
        With oBufferDesc
            ' Two seconds of audio, for example 2 * 176400 = 352800 bytes, so each half holds one
            ' second.
            .BufferBytes = 2 * oWaveFormat.AverageBytesPerSecond
            .ControlVolume = True
            .Format = oWaveFormat
            .GlobalFocus = True
            .LocateInSoftware = True
            .CanGetCurrentPosition = True
            .ControlPositionNotify = True
            .StaticBuffer = True
        End With

        ' Reopening replaces the old buffer, so its DirectSound resources are released first.
        If Not mBuffer_obj Is Nothing Then
            mBuffer_obj.Dispose()
            mBuffer_obj = Nothing
        End If

        mBuffer_obj = New DirectSound.SecondaryBuffer(oBufferDesc, mSoundDevice_obj)

        ' save the length of the buffer in bytes
        mBufferLength_int = oBufferDesc.BufferBytes

        ' create a new auto event object
        mAutoEvent_obj = New Threading.AutoResetEvent(False)

        ' create notification points at the middle and at the end of the circular buffer
        ReDim oWriteNotify_arr(1)
        ' Halfway (176400 in the example) and the last byte (352799); each time the cursor crosses
        ' one of them the event wakes fill_buffer to write up to the cursor.
        oWriteNotify_arr(0).Offset = oBufferDesc.BufferBytes / 2
        oWriteNotify_arr(0).EventNotifyHandle = mAutoEvent_obj.Handle
        oWriteNotify_arr(1).Offset = oBufferDesc.BufferBytes - 1
        oWriteNotify_arr(1).EventNotifyHandle = mAutoEvent_obj.Handle

        ' create a new notification object
        If Not mNotify_obj Is Nothing Then
            mNotify_obj.Dispose()
            mNotify_obj = Nothing
        End If
        mNotify_obj = New DirectSound.Notify(mBuffer_obj)
        mNotify_obj.SetNotificationPositions(oWriteNotify_arr)

        OpenOutputDevice = True
    End Function

    Public Function SetOutputVolume(ByVal level_int As Integer) As Boolean
        SetOutputVolume = False
        If Not mBuffer_obj Is Nothing Then
            ' Maps a 0 to 100 level to DirectSound volume in hundredths of a decibel: 100 gives 0,
            ' 20 gives -(80) * 25 = -2000, 10 gives -(10) * 200 - 2000 = -4000 and 0 gives -6000.
            ' Below 20 it falls 200 per step instead of 25. Returns False before OpenOutputDevice.
            If level_int >= 20 Then
                mBuffer_obj.Volume = -(100 - level_int) * 25
            Else
                mBuffer_obj.Volume = -(20 - level_int) * 200 - 2000
            End If
            SetOutputVolume = True
        End If
    End Function

    Public Function BeginPlayback() As Boolean
        Dim oThread As Threading.Thread
        Dim bufferInitialData() As Byte

        BeginPlayback = False

        ' A PLAYING stream is left alone and the call returns False. From PAUSED only Play runs,
        ' because the fill thread is still waiting and the buffer keeps its contents.
        If Status <> Stream_Status.PLAYING Then
            If Status = Stream_Status.STOPPED Then
                ' Silence first, so a stream shorter than the buffer is followed by zeros rather
                ' than old contents.
                clear_buffer()
                mReadMore_del(mBufferLength_int, bufferInitialData)
                ' write_buffer starts at 0. A full 352800 bytes wraps the position back to 0,
                ' while a shorter read leaves it at the byte count.
                mBufferWritePos_int = 0
                write_buffer(bufferInitialData)
                ' A buffer stopped part way keeps its cursor; the new data starts at offset 0.
                mBuffer_obj.SetCurrentPosition(0)

                ' start the thread that passes data to the buffers
                oThread = New Threading.Thread(AddressOf fill_buffer)
                ' No reference is kept. The thread ends on its own when the data runs out or
                ' EndPlayback asks it to, and in both cases it sets STOPPED.
                oThread.Start()
                oThread = Nothing
            End If

            Status = Stream_Status.PLAYING
            ' Looping makes the cursor wrap from the end to 0, which the circular write position
            ' follows.
            mBuffer_obj.Play(0, DirectSound.BufferPlayFlags.Looping)
            BeginPlayback = True
        End If
    End Function

    Public Function PausePlayback() As Boolean
        PausePlayback = False

        If Status = Stream_Status.PLAYING Then
            ' Stop keeps the play cursor, so BeginPlayback resumes from the same spot; no
            ' notifications fire, so the fill thread stays blocked.
            mBuffer_obj.Stop()
            Status = Stream_Status.PAUSED
            PausePlayback = True
        End If

    End Function

    Public Function EndPlayback() As Boolean
        EndPlayback = False

        If Status = Stream_Status.PAUSED Or Status = Stream_Status.PLAYING Then
            ' STOPPING must be set before the event is signalled so the woken thread skips
            ' reading and leaves its loop. Under the lock that fill_buffer takes to set STOPPED, it
            ' does not hide a STOPPED that the thread has set since the check.
            SyncLock Me
                If Status <> Stream_Status.STOPPED Then Status = Stream_Status.STOPPING
            End SyncLock
            mBuffer_obj.Stop()
            ' Wakes the fill thread even when paused, since a stopped buffer fires no
            ' notifications.
            mAutoEvent_obj.Set()
            ' Polls because no thread reference is kept. A STOPPED set by the thread after the
            ' data ran out also ends this wait.
            Do Until Status = Stream_Status.STOPPED
                Threading.Thread.Sleep(100)
            Loop
            EndPlayback = True
        End If

    End Function

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        ' Gives messages such as "CPlayback.OpenInputFile: " followed by the exception text.
        mError_str = GetType(CPlayback).Name & "." & origin_str & ": " & error_str
    End Sub

    Private Sub clear_buffer()
        Dim data_byt() As Byte

        ' One zero byte per buffer byte; zero is silence for 16-bit PCM.
        ReDim data_byt(mBufferLength_int - 1)

        ' fill buffer with silence
        mBuffer_obj.Write(0, data_byt, DirectSound.LockFlag.None)
    End Sub

    Private Sub fill_buffer()
        Dim ibytesRead_cnt As Integer
        Dim iPlayPos_int As Integer
        Dim bufferData_byt() As Byte

        ' Each pass writes up to the cursor. The loop ends when the callback returns 0 or when
        ' EndPlayback has set STOPPING.
        Do
            mAutoEvent_obj.WaitOne(-1, True)

            ' get the current playposition and arrange to fill the half of the buffer that isn't playing
            iPlayPos_int = mBuffer_obj.PlayPosition

            If Status <> Stream_Status.STOPPING Then
                ' if the play position is ahead of our write position fill to it, otherwise fill to the end of the buffer
                If mBufferWritePos_int < iPlayPos_int Then
                    ibytesRead_cnt = mReadMore_del(iPlayPos_int - mBufferWritePos_int, bufferData_byt)

                    If ibytesRead_cnt > 0 Then
                        write_buffer(bufferData_byt)
                    End If
                Else
                    ' At the end signal the cursor has wrapped, say to 20, with the write position
                    ' at 176410: this asks for 352800 - 176410 = 176390 bytes to reach the end,
                    ' then 20 more from 0.
                    ibytesRead_cnt = mReadMore_del(mBufferLength_int - mBufferWritePos_int, bufferData_byt)
                    If ibytesRead_cnt > 0 Then
                        write_buffer(bufferData_byt)

                        ' A nonzero cursor has moved past 0, so the span from 0 up to it is filled
                        ' too.
                        If iPlayPos_int Then
                            ' play ahead to the start of the buffer since the end is not needed, and set the write position to 0
                            ibytesRead_cnt = mReadMore_del(iPlayPos_int, bufferData_byt)

                            If ibytesRead_cnt > 0 Then
                                mBufferWritePos_int = 0
                                write_buffer(bufferData_byt)
                            End If
                        End If
                    End If
                End If
            End If

        Loop While ibytesRead_cnt <> 0 AndAlso Status <> Stream_Status.STOPPING

        ' At the end of the data, the bytes already written play out: the wait ends once the
        ' cursor passes the write position, or on EndPlayback.
        Dim pending_int As Integer = mBufferLength_int
        Dim left_int As Integer
        Do While Status <> Stream_Status.STOPPING
            ' Unplayed bytes ahead of the cursor: with write 1000 and play 352000, (1000 - 352000
            ' + 352800) Mod 352800 = 1800. The count shrinks as playback runs. Once the cursor
            ' passes the write position it jumps close to the full length, above pending_int, and
            ' the wait ends.
            left_int = (mBufferWritePos_int - mBuffer_obj.PlayPosition + mBufferLength_int) Mod mBufferLength_int
            If left_int > pending_int Then Exit Do
            pending_int = left_int
            Threading.Thread.Sleep(20)
        Loop

        ' make sure we are stopped
        mBuffer_obj.Stop()
        ' Pairs with the lock in EndPlayback.
        SyncLock Me
            Status = Stream_Status.STOPPED
        End SyncLock
    End Sub

    Private Sub write_buffer(ByVal data_byt() As Byte)
        ' The data must end at or before the buffer end. Each caller asks for at most the bytes up
        ' to the end or up to the cursor.
        mBuffer_obj.Write(mBufferWritePos_int, data_byt, DirectSound.LockFlag.None)

        mBufferWritePos_int += data_byt.Length
        ' Wraps when a write ends exactly at the buffer end, for example 176400 + 176400 = 352800,
        ' which becomes 0.
        If mBufferWritePos_int >= mBufferLength_int Then
            mBufferWritePos_int -= mBufferLength_int
        End If
    End Sub

End Class
