' Captures live PCM audio into a buffer and hands it out in one-second blocks. The first
' GetMoreData call runs begin_capture. That opens a live input stream on CommonServer.Audio_obj
' with store_more_live_pcm_samples as its callback, raises LIVE_AUDIO and starts capture. From
' then on the callback appends incoming bytes to mRecordingBuffer_obj, and GetMoreData and GetData
' drain it. Close ends capture, releases the buffer and closes the stream, and errors from the
' audio layer are copied into ErrorCode and ErrorStr through set_error.
Option Explicit On 
Option Strict On

Class CInputLive
    Inherits CInputSource

    '#Var
    Private mDevice_int As Integer = 0
    Private mInput_int As Integer = -1
    Private mRecording_bool As Boolean = False
    ''' <summary>
    ''' Handle of the open live stream; 0 means no stream is open, which Close and begin_capture
    ''' both test for.
    ''' </summary>
    Private mSrcStream_int As Integer = 0

    Private mBlockCount_int As Integer = 0
    ''' <summary>
    ''' The audio callback fills this buffer and GetData empties it, so producer and consumer meet
    ''' here.
    ''' </summary>
    Private mRecordingBuffer_obj As New CStreamBuffer()
    Private mFilling_bool As Boolean = False
    Private Const MIN_BUFFER_DURATION As Integer = 2

    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property ChannelInfo() As CAudio.Channel_Info
        Get
            ' Asks the audio layer about the stream held in mSrcStream_int, which stays 0 until
            ' capture has begun.
            ChannelInfo = CommonServer.Audio_obj.ChannelInfo(mSrcStream_int)
        End Get
    End Property

    Public Function SetInputVolume(ByVal level_int As Integer) As Boolean
        Dim ReturnValue As Boolean = False

        clear_error()
        ReturnValue = CommonServer.Audio_obj.SetInputVolume(level_int)
        If Not ReturnValue Then
            set_error("SetInputVolume", CommonServer.Audio_obj.ErrorStr)
        End If
        SetInputVolume = ReturnValue
    End Function

    Public Function EndCapture() As Boolean
        If mRecording_bool Then
            If Not CommonServer.Audio_obj Is Nothing Then
                CommonServer.Audio_obj.EndCapture()
            End If
            mRecording_bool = False
        End If
    End Function

    Public Overrides Sub Close()
        If Not (mSrcStream_int = 0) Then
            If mRecording_bool Then
                EndCapture()
            End If
            mRecordingBuffer_obj.Clear()
            mRecordingBuffer_obj = Nothing
            CommonServer.Audio_obj.CloseStream(mSrcStream_int)
            mSrcStream_int = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing with zero samples while less than one second of audio is buffered or capture
    ''' could not start; out_meta_obj is set only on the call that starts capture.
    ''' </summary>
    Public Overrides Function GetMoreData(ByRef out_samples_int As Integer, ByRef out_meta_obj As CMetaInfo) As Byte()
        Dim min_buffer_bytes_int As Integer

        out_samples_int = 0
        out_meta_obj = Nothing
        clear_error()
        If Not mRecording_bool Then
            mRecording_bool = begin_capture(out_meta_obj)
        End If
        If mRecording_bool Then
            ' One second of audio in bytes, e.g. 22050 Hz, 2 channels and 2 bytes per sample give
            ' 88200 bytes.
            min_buffer_bytes_int = SamplingRate * AUDIO_CHANNELS * BYTES_PER_SAMPLE
            If mRecordingBuffer_obj.Length >= min_buffer_bytes_int Then
                GetMoreData = GetData(1000, out_samples_int)
            Else
                out_samples_int = 0
            End If
            ' Counts every call made while recording, including those that return no data;
            ' begin_capture resets it to 0.
            mBlockCount_int += 1
        End If
    End Function

    ''' <summary>
    ''' Takes up to ms_int milliseconds of audio from the buffer, or whatever is there if that is
    ''' less; an empty buffer returns Nothing and zero samples.
    ''' </summary>
    Public Function GetData(ByVal ms_int As Integer, ByRef out_samples_int As Integer) As Byte()
        Dim length_int As Integer = mRecordingBuffer_obj.Length

        out_samples_int = 0
        clear_error()
        If length_int > 0 Then
            ' Example: 1000 ms at 22050 Hz, 2 channels and 2 bytes gives 88200 bytes; with only
            ' 50000 bytes buffered, the request shrinks to 50000.
            Dim length_bytes_int As Integer = CInt(SamplingRate * AUDIO_CHANNELS * BYTES_PER_SAMPLE * ms_int / 1000)
            If length_int < length_bytes_int Then
                length_bytes_int = length_int
            End If
            ReDim GetData(length_bytes_int - 1)
            ' The sample count is the byte count reported by Output divided by BYTES_PER_SAMPLE,
            ' so each channel's sample is counted separately.
            out_samples_int = CInt(mRecordingBuffer_obj.Output(length_bytes_int, GetData) / BYTES_PER_SAMPLE)
        End If
    End Function

    Private Sub clear_error()
        ErrorCode = 0
        ErrorStr = ""
    End Sub

    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        ErrorCode = error_int
        ErrorStr = Me.GetType().Name() + "." + origin_str + ": " + error_str
    End Sub

    Private Function begin_capture(ByRef out_meta_obj As CMetaInfo) As Boolean
        Dim ReturnValue As Boolean = False

        out_meta_obj = Nothing
        mFilling_bool = True
        ' The audio layer calls back into this object, and each delivered block is appended to the
        ' recording buffer.
        mSrcStream_int = CommonServer.Audio_obj.OpenInputLiveStream(SamplingRate, AddressOf store_more_live_pcm_samples)
        If mSrcStream_int <> 0 Then
            out_meta_obj = New CMetaInfo()
            out_meta_obj.Name = "LIVE"
            out_meta_obj.Title = "LIVE"
            ' The event fires as soon as the stream opens, before BeginCapture reports success or
            ' failure.
            RaiseInputSourceEvent(InputSourceEvents.LIVE_AUDIO, Nothing)
            ReturnValue = CommonServer.Audio_obj.BeginCapture()
        End If
        mBlockCount_int = 0
        If Not ReturnValue Then
            set_error("begin_capture", CommonServer.Audio_obj.ErrorStr)
            ' A stream that opened but did not start is closed, so the next attempt opens it anew.
            If mSrcStream_int <> 0 Then CommonServer.Audio_obj.CloseStream(mSrcStream_int)
            mSrcStream_int = 0
        End If
        begin_capture = ReturnValue
    End Function

    Private Function store_more_live_pcm_samples(ByVal bytes_int As Integer, ByRef data_byt() As Byte) As Boolean
        Dim ReturnValue As Boolean = False

        ' The result, whether the buffer accepted the block, goes back to the audio layer as the
        ' callback's return value.
        ReturnValue = mRecordingBuffer_obj.Input(data_byt, -1)
        store_more_live_pcm_samples = ReturnValue
    End Function

End Class
