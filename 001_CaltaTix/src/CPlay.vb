''' <summary>
''' Queues PCM bytes pushed in through Input and plays them through an output stream opened on the
''' shared Audio_obj. Audio_obj pulls data through the read_playback_data callback. Playback starts
''' in a buffering state that returns zero-filled silence until about two seconds of audio are
''' queued. After that the callback drains the queue, and if the queue runs empty it returns to
''' buffering. StopPlayer makes the callback return 0 until the next StartPlayer. Each public
''' operation clears the error first, so ErrorCode and ErrorStr describe only the most recent call.
''' </summary>
Public Class CPlay

    Public Shared Trace_obj As New TraceSwitch("CPlay", "CPlay")

    ' --------------- Output Parameters ------------
    Private mError_int As Integer
    Private mError_str As String

    ''' <summary>
    ''' This rate is passed to OpenOutputStream and also sets the buffering threshold. The stream is
    ''' opened only while mPlaybackStream_int is 0, so a change after the first StartPlayer affects
    ''' only the threshold.
    ''' </summary>
    Private mSamplingRate_int As Integer = 44100

    ' --------------- Output control parameters ----------------
    Private mPlaybackVolume_int As Integer = 0
    Private mPlaying_bool As Boolean = False
    Private mPlaybackPaused_bool As Boolean = False
    Private mStopping_bool As Boolean = False
    ''' <summary>
    ''' While True, the callback returns silence instead of draining the queue. It is set when
    ''' playback starts and again whenever the queue runs dry.
    ''' </summary>
    Private mBuffering_bool As Boolean = False

    ''' <summary>
    ''' Holds the handle from OpenOutputStream, where 0 means not opened. StopPlayer keeps it, so
    ''' later calls to StartPlayer reuse the same stream.
    ''' </summary>
    Private mPlaybackStream_int As Integer = 0
    '------------------- Data Buffers ----------------------------
    Private mPlaybackBuffer_obj As New CStreamBuffer

    ' --------------- Output Parameters ------------
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            Return IIf(Not mError_int = 0, mError_str, "")
        End Get
    End Property

    Public Property SamplingRate() As Integer
        Get
            Return mSamplingRate_int
        End Get
        Set(ByVal Value As Integer)
            mSamplingRate_int = Value
        End Set
    End Property

    Public Property PlaybackVolume() As Integer
        Get
            Return mPlaybackVolume_int
        End Get
        Set(ByVal Value As Integer)
            clear_error()
            mPlaybackVolume_int = Value
            ' The field keeps the new value even when the device rejects it, and StartPlayer
            ' applies it again on the next start.
            If Not Audio_obj.SetOutputVolume(Value) Then set_error("PlaybackVolume", Audio_obj.ErrorStr)
        End Set
    End Property

    Public ReadOnly Property BufferedLength() As Integer
        Get
            Return mPlaybackBuffer_obj.Length
        End Get
    End Property

    Public Property PlaybackPaused() As Boolean
        Get
            Return mPlaybackPaused_bool
        End Get
        Set(ByVal bValue As Boolean)
            clear_error()

            If bValue Then
                ' start pausing...

                If mPlaying_bool And Not mPlaybackPaused_bool Then
                    ' Pausing applies only to a running stream that is not already paused.
                    ' Otherwise the request is ignored and no error is set.
                    If Audio_obj.PauseOutputStream(mPlaybackStream_int) Then
                        mPlaybackPaused_bool = True
                    Else : set_error("CPlayer.Set PlaybackPaused().PauseOutputStream", Audio_obj.ErrorStr)
                    End If
                End If
            Else
                ' stop pausing...
                If mPlaybackPaused_bool Then
                    If Audio_obj.PlayOutputStream(mPlaybackStream_int) Then
                        mPlaybackPaused_bool = False
                    Else : set_error("CPlayer.Set PlaybackPaused().PlayOutputStream", Audio_obj.ErrorStr)
                    End If
                End If
            End If
        End Set
    End Property
    ' --------------- Output control parameters ----------------

    Public Function StartPlayer() As Boolean

        clear_error()

        If Not mPlaying_bool Then
            ' Every flag is reset here, including mStopping_bool left over from StopPlayer, which
            ' would otherwise keep the callback returning 0.
            mStopping_bool = False
            mPlaying_bool = False
            mBuffering_bool = False
            mPlaybackPaused_bool = False

            If mPlaybackStream_int = 0 Then
                mPlaybackStream_int = Audio_obj.OpenOutputStream(mSamplingRate_int, AUDIO_CHANNELS, New CAudio.ReadMore(AddressOf read_playback_data))
                If mPlaybackStream_int = 0 Then set_error("StartPlayer.OpenOutputStream", Audio_obj.ErrorStr)
            End If
            If mPlaybackStream_int Then
                ' The result is not checked, so a volume failure neither blocks playback nor sets
                ' an error.
                Audio_obj.SetOutputVolume(mPlaybackVolume_int)
                If Audio_obj.PlayOutputStream(mPlaybackStream_int) Then
                    mPlaying_bool = True
                    ' Playback begins in buffering mode, so silence plays until enough_input_data
                    ' becomes True.
                    mBuffering_bool = True
                Else : set_error("StartPlayer.PlayOutputStream", Audio_obj.ErrorStr)
                End If
            End If
        End If

        Return mError_int = 0
    End Function

    Public Function StopPlayer() As Boolean

        clear_error()

        If mPlaying_bool And Not mStopping_bool Then
            ' Once this is set, read_playback_data returns 0. It stays set until the next
            ' StartPlayer. The paused flag is left as it is.
            mStopping_bool = True

            mPlaying_bool = False
            If Not Audio_obj.StopOutputStream(mPlaybackStream_int) Then set_error("StopPlayer.StopOutputStream", Audio_obj.ErrorStr)

            mPlaybackBuffer_obj.Clear()
        End If

        Return mError_int = 0
    End Function

    Public Function Input(ByVal pcm_data_byt() As Byte, Optional ByVal bytes_int As Integer = -1) As Boolean
        clear_error()
        ' A failure inside the queue shows only in the return value, and ErrorCode stays 0.
        Return mPlaybackBuffer_obj.Input(pcm_data_byt, bytes_int)
    End Function

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CPlay." & origin_str & ": " & error_str
    End Sub

    Private Function read_playback_data(ByVal count_int As Integer, ByRef data_byt() As Byte) As Integer
        read_playback_data = 0

        If Not mStopping_bool Then
            ' A fresh array of count_int bytes is zero-filled, and the buffering branches return
            ' it unchanged as silence.
            ReDim data_byt(count_int - 1)

            If mBuffering_bool Then
                read_playback_data = data_byt.Length
                ' The whole silent block is returned. Buffering ends on the first call after
                ' enough input has been queued.
                mBuffering_bool = Not enough_input_data
            Else
                read_playback_data = mPlaybackBuffer_obj.Output(count_int, data_byt)

                If read_playback_data < count_int Then
                    ' With an empty queue, a full block of silence is returned and buffering
                    ' restarts. The callback therefore returns 0 only while stopping.
                    If read_playback_data = 0 Then
                        read_playback_data = data_byt.Length
                        mBuffering_bool = True
                    Else
                        ' For a partial read, for example 4096 bytes requested with 1000 queued,
                        ' the array is shrunk to 1000 bytes and 1000 is returned.
                        ReDim Preserve data_byt(read_playback_data - 1)
                    End If
                End If
            End If
        End If
    End Function

    Private ReadOnly Property enough_input_data() As Boolean
        Get
            ' At 44100 Hz this is 44100 × 2 channels × 2 bytes × 2000 / 1000 = 352800 bytes, which
            ' is two seconds of audio.
            Dim bytes_int As Integer = mSamplingRate_int * AUDIO_CHANNELS * BYTES_PER_SAMPLE * 2000 / 1000
            Return (mPlaybackBuffer_obj.Length >= bytes_int)
        End Get
    End Property
End Class
