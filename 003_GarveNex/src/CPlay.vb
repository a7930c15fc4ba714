 
''' <summary>
''' PCM data is queued through Input and pulled by Audio_obj through the read_playback_data
''' callback, with 2 seconds of buffering before sound starts.
''' </summary>
Public Class CPlay

    'values for audio log messages
    Public Shared Trace_obj As New TraceSwitch("CPlay", "CPlay")

    '=================================================================

    'error capturing
    '    public members
    Private mError_int As Integer
    Private mError_str As String

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property
    Public ReadOnly Property ErrorStr() As String
        Get
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property

    '=================================================================

    Private mSamplingRate_int As Integer = 44100
    Public Property SamplingRate() As Integer
        Get
            Return mSamplingRate_int
        End Get
        Set(ByVal Value As Integer)
            mSamplingRate_int = Value
        End Set
    End Property


    '=================================================================
    'playback
    Private mPlaybackVolume_int As Integer = 0
    Private mPlaying_bool As Boolean = False
    Private mPlaybackPaused_bool As Boolean = False
    Private mStopping_bool As Boolean = False
    Private mBuffering_bool As Boolean = False
    Private mPlaybackStream_int As Integer = 0

    Public Property PlaybackVolume() As Integer
        Get
            Return mPlaybackVolume_int
        End Get
        Set(ByVal Value As Integer)
            clear_error()
            mPlaybackVolume_int = Value
            ' The value is kept even if the device rejects it, and StartPlayer applies it again.
            If Not Audio_obj.SetOutputVolume(Value) Then
                set_error("PlaybackVolume", _
                    Audio_obj.ErrorStr, -1)
            End If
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
        Set(ByVal Value As Boolean)
            'pauses or resumes playback
            '
            clear_error()
            ' Pausing while stopped, or resuming while not paused, changes nothing.
            If Value Then
                'pause playback if it is active
                If mPlaying_bool And Not mPlaybackPaused_bool Then
                    'pause playback
                    If Audio_obj.PauseOutputStream(mPlaybackStream_int) Then
                        mPlaybackPaused_bool = True
                    Else
                        set_error("CPlayer.Set PlaybackPaused().PauseOutputStream", _
                            Audio_obj.ErrorStr, -1)
                    End If
                End If
            Else
                'restart playback
                If mPlaybackPaused_bool Then
                    'resume playback
                    If Audio_obj.PlayOutputStream(mPlaybackStream_int) Then
                        mPlaybackPaused_bool = False
                    Else
                        set_error("CPlayer.Set PlaybackPaused().PlayOutputStream", _
                            Audio_obj.ErrorStr, -1)
                    End If
                End If
            End If
        End Set
    End Property

    Public Function StartPlayer() As Boolean
        'starts playback, writing the decoded sound data, in pcm format
        '    to the default audio output device
        '
        clear_error()
        If Not mPlaying_bool Then
            mStopping_bool = False
            mPlaying_bool = False
            mBuffering_bool = False
            mPlaybackPaused_bool = False
            ' The output stream is opened once and reused across stop and start; 0 means it is not
            ' open yet.
            If mPlaybackStream_int = 0 Then
                'opens the audio output stream and leaves it waiting for the data
                mPlaybackStream_int = _
                        Audio_obj.OpenOutputStream(mSamplingRate_int, AUDIO_CHANNELS, _
                                                    New CAudio.ReadMore(AddressOf read_playback_data))
                If mPlaybackStream_int = 0 Then
                    set_error("StartPlayer.OpenOutputStream", Audio_obj.ErrorStr, -1)
                End If
            End If
            If mPlaybackStream_int <> 0 Then
                'set volume
                Audio_obj.SetOutputVolume(mPlaybackVolume_int)
                'starts the playback of the output stream
                If Audio_obj.PlayOutputStream(mPlaybackStream_int) Then
                    ' Buffering starts as True, so the callback sends silence until enough data is
                    ' cached.
                    mPlaying_bool = True
                    mBuffering_bool = True
                Else
                    set_error("StartPlayer.PlayOutputStream", Audio_obj.ErrorStr, -1)
                End If
            End If
        End If
        Return mError_int = 0
    End Function


    Public Function StopPlayer() As Boolean
        'stops the playback
        '
        clear_error()
        If mPlaying_bool And Not mStopping_bool Then
            ' While this flag is True the callback returns 0 bytes; only StartPlayer clears it.
            mStopping_bool = True
            mPlaying_bool = False
            'stop the audio output stream
            If Not Audio_obj.StopOutputStream(mPlaybackStream_int) Then
                set_error("StopPlayer.StopOutputStream", Audio_obj.ErrorStr, -1)
            End If
            'delete buffered data
            mPlaybackBuffer_obj.Clear()
        End If
        Return mError_int = 0
    End Function


    Private mPlaybackBuffer_obj As New CStreamBuffer
    Public Function Input(ByVal pcm_data_byt() As Byte, _
                          Optional ByVal bytes_int As Integer = -1) _
                                                    As Boolean
        'playback data in pcm format, stored in the playback buffer

        clear_error()
        Input = mPlaybackBuffer_obj.Input(pcm_data_byt, bytes_int)

    End Function


    '=================================================================

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    '-----------------------------------------------------------------

    Private Sub set_error(ByVal origin_str As String, _
                          ByVal error_str As String, _
                          Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CPlay." + origin_str + ": " + error_str
    End Sub

    '=================================================================

    Private Function read_playback_data(ByVal count_int As Integer, ByRef data_byt() As Byte) _
                                                    As Integer
        'sends to the channel the pcm data from the input buffer
        '
        'while buffering, silence is sent until enough data are cached
        'if the buffer is empty, buffering starts again
        '
        'returns the number of bytes actually read

        Dim bytes_count_int As Integer = 0

        If Not mStopping_bool Then

            ' A new array is zero-filled, and zeros are silence in 16-bit PCM.
            ReDim data_byt(count_int - 1)

            If mBuffering_bool Then
                'buffering: send silence until enough data are cached
                bytes_count_int = data_byt.Length
                ' Even when the cache is now sufficient, this call still returns silence; real
                ' data starts with the next call.
                mBuffering_bool = Not enough_input_data
            Else
                'read data and update buffer
                bytes_count_int = mPlaybackBuffer_obj.Output(count_int, data_byt)
                ' On a short read the array is trimmed to the bytes actually read.
                If bytes_count_int < count_int Then
                    If bytes_count_int = 0 Then
                        'empty buffer: mute the channel until new data are cached
                        bytes_count_int = data_byt.Length
                        ' On an underrun, playback resumes only after 2 seconds are cached again.
                        mBuffering_bool = True
                    Else
                        ReDim Preserve data_byt(bytes_count_int - 1)
                    End If
                End If
            End If
        End If

        Return bytes_count_int

    End Function

    '-----------------------------------------------------------------

    Private ReadOnly Property enough_input_data() As Boolean
        Get
            'returns True if there are enough data in the playback buffer
            '
            '
            Dim bytes_int As Integer

            'builds a 2 seconds buffer
            bytes_int = CType( _
                            mSamplingRate_int * BYTES_PER_SAMPLE * _
                            AUDIO_CHANNELS * 2 * 1000 / _
                            1000, Integer)
            ' At 44100 Hz: 44100 * 2 bytes * 2 channels * 2 seconds = 352800 bytes.
            Return (mPlaybackBuffer_obj.Length >= bytes_int)
        End Get
    End Property


End Class
