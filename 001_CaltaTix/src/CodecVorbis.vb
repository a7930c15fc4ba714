' Pulls PCM audio from the selected file, live or synth source and converts it to the adapter's
' sampling rate in stereo. It can also play the audio and write it to a WAV file, then
' Vorbis-encodes it and pushes the encoded and metadata packets into the CMuxInput adapter.
' StartCodec starts the decoder and encoder and launches a worker thread running process_packets;
' StopCodec stops both, raises the quit flag and polls until the worker has closed the source and
' switched off playback and recording. The worker and the UI thread share plain fields: the
' converted buffer and its flags are read by GetLevels, and the player reference is swapped by
' Playback. Adapter must be assigned before Playback, Record or StartCodec, since each reads its
' SamplingRate. The shared helpers map a stream bandwidth to a bitrate and sampling rate by
' piecewise-linear interpolation over a fixed table.
Option Explicit On

Imports System.IO

Friend Class CodecVorbis

  ''' <summary>
  ''' Only its Verbose level is checked, in set_data_packet, to trace each encoded packet length.
  ''' </summary>
  Public Shared Trace_obj As New System.Diagnostics.TraceSwitch("CodecVorbis", "CodecVorbis")

  Public Enum VorbisError
    Ok = 0
    EncoderOpen = 1
    EncoderInput = 2
  End Enum

  Public Enum AudioSources
    FILE = 1
    LIVE = 2
    SYNTH = 3
  End Enum

  Public Enum CodecEvents
    AUDIO_RECORD_ON = 0
    AUDIO_RECORD_OFF = 1
  End Enum

  Public Enum CodecStatus
    IDLE = 0
    RUNNING = 1
    STOPPED = 2
    ABORTED = 3
  End Enum

  ''' <summary>
  ''' GetLevels consumes one window of this length from the latest buffer on each call.
  ''' </summary>
  Public Const LEVEL_SAMPLING_INTERVAL As Integer = 50 'ms

  Private mError_int As Integer
  Private mError_str As String
  Private mPeriod_int As Integer
  Private mAuxThreadRunning_bool As Boolean = False
  Private mQuitting_bool As Boolean = False
  ''' <summary>
  ''' Set when switching away from LIVE so the worker drains audio already captured; the worker
  ''' clears it once the live queue returns no samples.
  ''' </summary>
  Private mFlushLiveQueue_bool As Boolean = False
  Private mPlayback_bool As Boolean = False
  Private mPlaybackVolume_int As Integer = 0
  Private mInputVolume_int As Integer = 0
  ''' <summary>
  ''' Set by Dispose; StartCodec then refuses to run.
  ''' </summary>
  Private mReleased_bool As Boolean = False

  Private mAdapter_obj As CMuxInput = Nothing
  Private mPlayer_obj As CPlay = Nothing
  Private mAudioSource_int As AudioSources
  Private mInputFile_obj As CInputFile
  Private mInputLive_obj As CInputLive
  Private mInputSynth_obj As CInputSynth
  ''' <summary>
  ''' WithEvents means reassigning this field moves the InputSourceEvent handler to the newly
  ''' selected source.
  ''' </summary>
  Private WithEvents mInputSource_obj As CInputSource

  Private mRecord_bool As Boolean
  Private mRecordFolder_str As String

  Private mVorbisEncoder_obj As CVorbisEncoder
  Private mVorbisDecoder_obj As CVorbisDecoder
  ''' <summary>
  ''' Written by the worker in resample_pcm and read by GetLevels on another thread; the two flags
  ''' below tell the reader when a fresh buffer is complete and when to restart its read position.
  ''' </summary>
  Private mResampled_data_byt() As Byte
  Private mResampled_bytes_int As Integer
  Private mResampled_data_reset_bool As Boolean = False
  Private mResampled_data_ready_bool As Boolean = False

  ''' <summary>
  ''' Used both as the worker's idle sleep and as the live GetData timeout.
  ''' </summary>
  Private Const TIMING_RESOLUTION As Integer = 1000 'ms thread loops counter granularity

  Public Event CodecEvent(ByVal id_event_int As CodecEvents, ByVal text_str As String)
  Public Event SourceEvent(ByVal id_event_int As CInputSource.InputSourceEvents, ByVal text_str As String)

  Public Sub New()

    MyBase.New()

    Me.clear_error()

    'create the objects
    mPlayer_obj = New CPlay
    mVorbisEncoder_obj = New CVorbisEncoder
    mVorbisDecoder_obj = New CVorbisDecoder

    'create the input source objects
    Me.mAudioSource_int = AudioSources.FILE
    mInputFile_obj = New CInputFile
    mInputLive_obj = New CInputLive
    mInputSynth_obj = New CInputSynth
    ' The file source is the default until AudioSource is changed.
    Me.mInputSource_obj = Me.mInputFile_obj

    Me.mRecord_bool = False
  End Sub

  ''' <summary>
  ''' Drops the codec objects, closes all three input sources and marks the instance released so it
  ''' cannot be started again.
  ''' </summary>
  Public Sub Dispose()

    mVorbisEncoder_obj = Nothing
    mVorbisDecoder_obj = Nothing

    'input source
    If Not Me.mInputFile_obj Is Nothing Then
      Me.mInputFile_obj.Close()
      Me.mInputFile_obj = Nothing
    End If

    If Not Me.mInputLive_obj Is Nothing Then
      Me.mInputLive_obj.Close()
      Me.mInputLive_obj = Nothing
    End If

    If Not Me.mInputSynth_obj Is Nothing Then
      Me.mInputSynth_obj.Close()
      Me.mInputSynth_obj = Nothing
    End If

    Me.mAdapter_obj = Nothing
    Me.mPlayer_obj = Nothing

    Me.mReleased_bool = True
  End Sub

  Private Sub mInputSource_obj_InputSourceEvent(ByVal id_event_int As CInputSource.InputSourceEvents, ByVal text_str As String) Handles mInputSource_obj.InputSourceEvent

    RaiseEvent SourceEvent(id_event_int, text_str)
  End Sub

#Region "properties"

#Region "error"
  Public ReadOnly Property ErrorCode() As Integer
    Get
      Return Me.mError_int
    End Get
  End Property

  Public ReadOnly Property ErrorStr() As String
    Get
      ' Hides stale text whenever the code is zero.
      Return CStr(IIf(Me.mError_int <> 0, Me.mError_str, ""))
    End Get
  End Property
#End Region

  Public Property Adapter() As CMuxInput
    Get
      Return (Me.mAdapter_obj)
    End Get
    Set(ByVal Value As CMuxInput)
      Me.mAdapter_obj = Value
    End Set
  End Property

  Public Property AudioSource() As AudioSources
    Get
      Return (Me.mAudioSource_int)
    End Get
    Set(ByVal Value As AudioSources)

      ' Assigning the current source again is ignored, so capture or synthesis is only ended on a
      ' real change.
      If Value <> Me.mAudioSource_int Then 'changing audio source
        'remove old audio source
        Select Case Me.mAudioSource_int
          Case AudioSources.FILE
          Case AudioSources.LIVE
            Me.mInputLive_obj.EndCapture()
            Me.mFlushLiveQueue_bool = True
          Case AudioSources.SYNTH
            Me.mInputSynth_obj.EndSynth()
        End Select

        'set new audio source
        Select Case Value
          Case AudioSources.FILE : Me.mInputSource_obj = Me.mInputFile_obj
          Case AudioSources.LIVE : Me.mInputSource_obj = Me.mInputLive_obj
          Case AudioSources.SYNTH : Me.mInputSource_obj = Me.mInputSynth_obj
        End Select
        Me.mAudioSource_int = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Each switch-on builds a new player at the adapter's rate with the last stored volume;
  ''' switching off stops and drops it, and the worker tolerates the reference disappearing.
  ''' </summary>
  Public Property Playback() As Boolean
    'returns whether the playback is on/off
    Get
      Return (Me.mPlayback_bool)
    End Get
    Set(ByVal Value As Boolean)
      Me.clear_error()

      If Not Me.mPlayback_bool = Value Then
        Me.mPlayback_bool = Value

        If Me.mPlayback_bool Then
          'start player
          Me.mPlayer_obj = New CPlay
          Me.mPlayer_obj.SamplingRate = Me.mAdapter_obj.SamplingRate
          Me.mPlayer_obj.PlaybackVolume = Me.mPlaybackVolume_int
          Me.mPlayer_obj.StartPlayer()

        Else
          'stop player
          If Not Me.mPlayer_obj Is Nothing Then Me.mPlayer_obj.StopPlayer()
          Me.mPlayer_obj = Nothing
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' The level is always stored for the next player, but the result is True only when playback is
  ''' on and the player accepted it without error.
  ''' </summary>
  Public Function SetPlaybackVolume(ByVal level_int As Integer) As Boolean
    Dim out_bool As Boolean = False

    Me.clear_error()
    Me.mPlaybackVolume_int = level_int
    If Me.mPlayback_bool Then
      Me.mPlayer_obj.PlaybackVolume = level_int
      out_bool = (Me.mPlayer_obj.ErrorCode = 0)
      If Not out_bool Then
        Me.set_error("SetPlaybackVolume", Me.mPlayer_obj.ErrorStr)
      End If
    End If

    Return (out_bool) 'success
  End Function

  Public Property RecordFolder() As String
    Get
      Return (Me.mRecordFolder_str)
    End Get
    Set(ByVal Value As String)
      Me.mRecordFolder_str = Value
    End Set
  End Property

  ''' <summary>
  ''' Stopping closes the output file and raises AUDIO_RECORD_OFF; starting raises AUDIO_RECORD_ON
  ''' on success, or records the error and raises AUDIO_RECORD_OFF so listeners see that recording
  ''' is not active.
  ''' </summary>
  Public Property Record() As Boolean
    Get
      Return (Me.mRecord_bool)
    End Get
    Set(ByVal Value As Boolean)
      If Value <> Me.mRecord_bool Then 'event change
        If Not Value Then 'stopping
          CommonServer.Audio_obj.CloseOutputFile()
          Me.mRecord_bool = False
          RaiseEvent CodecEvent(CodecEvents.AUDIO_RECORD_OFF, "stop recording")
        Else 'starting
          Me.clear_error()

          ' The file name uses local time to the second. With no valid folder yet, nothing opens.
          Me.mRecord_bool = Me.mRecordFolder_str IsNot Nothing AndAlso CommonServer.Audio_obj.OpenOutputFile( _
            Path.Combine(Me.mRecordFolder_str, "ibs_" & Format(Now(), "yyyy-MM-dd_HH-mm-ss") & ".wav"), Me.mAdapter_obj.SamplingRate)
          ' The file is written at the adapter's sampling rate, matching the converted PCM the
          ' worker produces.
          If Me.mRecord_bool Then
            RaiseEvent CodecEvent(CodecEvents.AUDIO_RECORD_ON, "start recording")
          Else
            Me.set_error("Record", CommonServer.Audio_obj.ErrorStr)
            RaiseEvent CodecEvent(CodecEvents.AUDIO_RECORD_OFF, "stop recording")
          End If
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only the live source applies the level; for file or synth the value is stored and False is
  ''' returned.
  ''' </summary>
  Public Function SetInputVolume(ByVal level_int As Integer) As Boolean
    Dim out_bool As Boolean = False

    Me.clear_error()
    Me.mInputVolume_int = level_int
    If Me.mAudioSource_int = AudioSources.LIVE Then
      Me.mInputLive_obj.SetInputVolume(level_int)
      out_bool = (Me.mInputLive_obj.ErrorCode = 0)
      If Not out_bool Then
        Me.set_error("SetInputVolume", Me.mInputLive_obj.ErrorStr)
      End If
    End If

    Return (out_bool) 'success
  End Function

  Public ReadOnly Property SourceFolder() As String
    Get
      Return (Me.mInputFile_obj.SourceFolder)
    End Get
  End Property

  ''' <summary>
  ''' Delegates to the file input and copies its error text on failure.
  ''' </summary>
  Public Function SetSourceFolder(ByVal Value As String, ByVal recursive_bool As Boolean) As Boolean
    Dim out_bool As Boolean = Me.mInputFile_obj.SetSourceFolder(Value, recursive_bool)
    If Not out_bool Then
      Me.set_error("SetSourceFolder", Me.mInputFile_obj.ErrorStr)
    End If

    Return (out_bool)
  End Function

  Public ReadOnly Property SourceFilesCount() As Integer
    Get
      Return (Me.mInputFile_obj.SourceFilesCount)
    End Get
  End Property

#End Region

  ''' <summary>
  ''' silence_delay_int is the number of milliseconds of silence the worker inserts when the file
  ''' source yields no samples.
  ''' </summary>
  Public Sub StartCodec(ByVal silence_delay_int As Integer)
    Dim aux_thread_obj As Threading.Thread

    Me.clear_error()

    Me.mPeriod_int = silence_delay_int
    Me.mQuitting_bool = False
    Me.mFlushLiveQueue_bool = False

    If Not Me.mReleased_bool Then
      If Me.ErrorCode = 0 Then
        'initialize packet sources with adapter settings
        Me.mInputFile_obj.SamplingRate = Me.mAdapter_obj.SamplingRate
        Me.mInputLive_obj.SamplingRate = Me.mAdapter_obj.SamplingRate
        Me.mInputSynth_obj.SamplingRate = Me.mAdapter_obj.SamplingRate

        'start workers (stereo)
        If Me.mVorbisDecoder_obj.StartDecoder(AUDIO_CHANNELS, Me.mAdapter_obj.SamplingRate, _
            Me.mAdapter_obj.Bitrate) Then
          If Me.mVorbisEncoder_obj.StartEncoder(AUDIO_CHANNELS, Me.mAdapter_obj.SamplingRate, _
              Me.mAdapter_obj.Bitrate) Then
            ' A second StartCodec while the worker still runs restarts decoder and encoder but
            ' does not spawn another thread.
            If Not Me.mAuxThreadRunning_bool Then
              'start auxiliary thread
              aux_thread_obj = New Threading.Thread(AddressOf process_packets)
              aux_thread_obj.Name = "CodecVorbis.Auxiliary"
              Me.mAuxThreadRunning_bool = True
              aux_thread_obj.Start()
            End If
          Else
            Me.set_error("StartCodec", "Encoder failed to start")
          End If
        Else
          Me.set_error("StartCodec", "Decoder failed to start")
        End If
      End If
    Else
      Me.set_error("StartCodec", "Encoder released, cannot be restarted")
    End If
  End Sub

  ''' <summary>
  ''' Encoder and decoder are stopped first; then the quit flag is raised and the loop waits,
  ''' pumping window messages each second, until the worker has finished its cleanup and cleared the
  ''' running flag.
  ''' </summary>
  Public Sub StopCodec()

    Me.clear_error()

    If Not Me.mVorbisEncoder_obj.StopEncoder() Then
      Me.set_error("StopCodec", "Encoder failed to stop")
    End If

    If Not Me.mVorbisDecoder_obj.StopDecoder() Then
      Me.set_error("StopCodec", "Decoder failed to stop")
    End If

    Me.mQuitting_bool = True
    Do While Me.mAuxThreadRunning_bool
      Threading.Thread.Sleep(TIMING_RESOLUTION)
      Windows.Forms.Application.DoEvents()
    Loop
  End Sub

  ''' <summary>
  ''' Only the file input is consulted.
  ''' </summary>
  Public Function IsSupported(ByVal path_str As String) As Boolean

    'the file input is the only one supported
    Dim supported_bool As Boolean = Me.mInputFile_obj.IsSupported(path_str)

    Return (supported_bool)
  End Function

  ''' <summary>
  ''' Each row pairs a bandwidth scaled by 1024 (column 0) with its bitrate (column 1); column 0
  ''' ascends, which the search in ComputeBitRate relies on.
  ''' </summary>
  Private Shared mRefPoints_int(,) As Integer = { _
    {18432, 16688}, {24576, 22804}, {32768, 30976}, {48128, 46280}, {49152, 48500}, _
    {64512, 63124}, {65536, 63999}, {81920, 80103}, {98304, 96300}, {131072, 129320}, _
    {147456, 145650}, {163840, 161950}, {180224, 178350}, {196608, 194820}}

  'This function computes the bitrate of the stream given the desired stream bandwidth.
  'This code assumes stereo transmission (2 channel)
  Public Shared Function ComputeBitRate(ByVal bandwidth_sng As Single) As Integer
    ' Zero marks "no exact match found yet"; no table bitrate is zero.
    Dim result_int As Integer = 0

    'look for the least index where bandwidth_i is greater than a reference point
    Dim upper_bw As Integer = UBound(mRefPoints_int, 1)
    ' Example: bandwidth 40 gives 40960; bandwidth 64 gives 65536, which equals row 6 exactly and
    ' returns 63999.
    Dim bandwidth_i As Integer = bandwidth_sng * 1024
    Dim i As Integer, last_i As Integer = 0
    ' Scans rows 12 down to 1 for the highest row whose bandwidth is below the input. With no such
    ' row, last_i stays 0, and inputs under row 0 are extrapolated from rows 0 and 1. Row 13 is
    ' only reached as the upper end of the last segment, so inputs above 196608 extrapolate along
    ' rows 12 and 13.
    For i = upper_bw - 1 To 1 Step -1
      If bandwidth_i > mRefPoints_int(i, 0) Then
        last_i = i
        Exit For
      ElseIf bandwidth_i = mRefPoints_int(i, 0) Then
        result_int = mRefPoints_int(i, 1)
        Exit For
      End If
    Next

    'fit a linear function to the points with indices last_i and last_i + 1
    Dim coef_a_dbl As Double, coef_b_dbl As Double
    If result_int = 0 Then
      If bandwidth_i <> mRefPoints_int(0, 0) Then
        compute_linear_coefficients(mRefPoints_int(last_i, 0), mRefPoints_int(last_i, 1), _
          mRefPoints_int(last_i + 1, 0), mRefPoints_int(last_i + 1, 1), coef_a_dbl, coef_b_dbl)

        ' For 40960, last_i is 2: 30976 + (40960 − 32768) × 15304 / 15360 ≈ 39138.13, which is
        ' stored as 39138.
        result_int = coef_a_dbl * bandwidth_i + coef_b_dbl 'interpolated result
      Else
        result_int = mRefPoints_int(0, 1)
      End If
    End If

    Return (result_int)
  End Function

  ''' <summary>
  ''' The thresholds are the bitrates of rows 2, 4 and 6: 30976, 48500 and 63999. Bandwidth 40 gives
  ''' bitrate 39138 and therefore 22050 Hz; bandwidth 64 gives 63999 and therefore 44100 Hz.
  ''' </summary>
  Public Shared Function ComputeSamplingRate(ByVal bandwidth_sng As Single) As Integer
    Dim bitrate_22k_i As Integer = mRefPoints_int(2, 1)
    Dim bitrate_32k_i As Integer = mRefPoints_int(4, 1)
    Dim bitrate_44k_i As Integer = mRefPoints_int(6, 1)

    Dim bitrate_i As Integer = ComputeBitRate(bandwidth_sng)
    Dim sampling_rate_i As Integer
    If bitrate_i >= bitrate_44k_i Then
      'this bitrate is high enough to allow 44k sampling
      sampling_rate_i = 44100
    ElseIf bitrate_i >= bitrate_32k_i Then
      sampling_rate_i = 32000
    ElseIf bitrate_i >= bitrate_22k_i Then
      sampling_rate_i = 22050
    Else
      sampling_rate_i = 11025
    End If

    Return (sampling_rate_i)
  End Function

  'Computes the peak levels of the left and right channel
  Public Function GetLevels(ByRef out_left_level_sng As Single, ByRef out_right_level_sng As Single) As Boolean
    Dim success_bool As Boolean = False

    ' Static locals in an instance method persist per instance between calls: the read position
    ' inside the current buffer and the last reported levels.
    Static level_index_int As Integer = 0
    Static levels_sng() As Single = New Single(1) {}

    'compute the how many bytes to skip for downsampling; a stop on the mux thread may dispose the codec meanwhile
    Dim adapter_obj As CMuxInput = Me.mAdapter_obj
    If adapter_obj Is Nothing Then Return False
    ' Example at 44100 Hz: 44100 × 2 × 50 / 1000 = 4410, already even, doubled to 8820 bytes,
    ' which is 2205 stereo frames or 50 ms. At 22050 Hz, 2205 is odd and becomes 2204, then 4408.
    ' Keeping the value even makes the doubled step a multiple of four, so windows stay
    ' frame-aligned.
    Dim total_bytes_to_skip_int As Integer = adapter_obj.SamplingRate * _
      2 * LEVEL_SAMPLING_INTERVAL / 1000
    If total_bytes_to_skip_int Mod 2 = 1 Then
      total_bytes_to_skip_int = total_bytes_to_skip_int - 1
    End If
    total_bytes_to_skip_int = total_bytes_to_skip_int * 2 'levels are computed from the left and right channel

    'return the last available level
    out_left_level_sng = levels_sng(0)
    out_right_level_sng = levels_sng(1)
    'Now process the last VU buffer; the encoding thread may swap the buffer meanwhile
    Dim data_byt() As Byte = Me.mResampled_data_byt
    If Me.mResampled_data_ready_bool Then
      ' A new buffer from resample_pcm restarts the scan at its beginning.
      If Me.mResampled_data_reset_bool Then
        Me.mResampled_data_reset_bool = False
        level_index_int = 0
      End If

      If level_index_int < Me.mResampled_bytes_int - 4 Then

        Dim i_int As Integer
        Dim maxLevel As Integer = 0
        Dim ch_int As Integer

        'Process left channel
        Dim bytes_to_read_int As Integer = level_index_int + total_bytes_to_skip_int - 1
        ' Subtracting 4 after clamping keeps the last ToInt16 read inside the array near the
        ' buffer end.
        If bytes_to_read_int > UBound(data_byt) Then bytes_to_read_int = UBound(data_byt)
        'align to beginning of sample
        bytes_to_read_int = bytes_to_read_int - 4
        ' Left samples sit at byte offsets 0 mod 4 in each stereo frame, right samples at offset
        ' 2. The peak absolute value divided by 32768 gives 0 to 1, and −32768 yields exactly 1.
        For i_int = level_index_int To bytes_to_read_int Step 4
          ch_int = BitConverter.ToInt16(data_byt, i_int)
          ch_int = Math.Abs(ch_int)
          If ch_int > maxLevel Then maxLevel = ch_int
        Next
        out_left_level_sng = maxLevel / 32768.0

        '       Process right channel
        maxLevel = 0
        bytes_to_read_int = level_index_int + total_bytes_to_skip_int + 2 - 1
        If bytes_to_read_int > UBound(data_byt) Then bytes_to_read_int = UBound(data_byt)
        'align to beginning of sample
        bytes_to_read_int = bytes_to_read_int - 4
        For i_int = level_index_int + 2 To bytes_to_read_int Step 4
          ch_int = BitConverter.ToInt16(data_byt, i_int)
          ch_int = Math.Abs(ch_int)
          If ch_int > maxLevel Then maxLevel = ch_int
        Next
        out_right_level_sng = maxLevel / 32768.0

        'save the last level
        levels_sng(0) = out_left_level_sng
        levels_sng(1) = out_right_level_sng

        ' Each call advances one window, so repeated calls walk through the buffer in 50 ms steps
        ' until fewer than four bytes remain.
        level_index_int = level_index_int + total_bytes_to_skip_int
        success_bool = True
      End If
    End If

    Return (success_bool)
  End Function

  Private Sub clear_error()

    Me.mError_int = 0
    Me.mError_str = ""
  End Sub

  ''' <summary>
  ''' Errors set here carry code −1 unless a code is passed.
  ''' </summary>
  Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, _
      Optional ByVal error_int As Integer = -1)

    Me.mError_int = error_int
    Me.mError_str = "CodecVorbis." & origin_str & ": " & error_str
  End Sub

  Private Sub process_packets()

    Me.clear_error()

    ' The loop runs until StopCodec raises the quit flag, or ends early on a live-source error.
    Do Until Me.mQuitting_bool

      ' When the adapter already queues 90 or more entries, reading pauses for a second so the
      ' queue can drain.
      If mAdapter_obj.QueueCount >= 90 Then
        'skip processing while the queue is fully occupied
        System.Threading.Thread.Sleep(TIMING_RESOLUTION)
        Windows.Forms.Application.DoEvents()
      Else
        'fetch new data and latest channel info
        Dim channel_info_obj As CAudio.Channel_Info
        Dim pcm_samples_int As Integer = 0
        Dim meta_obj As CMetaInfo = Nothing
        Dim pcm_data_byt() As Byte

        ' Leftover live audio takes priority over the new source; the flag stays on while GetData
        ' keeps returning samples.
        If Me.mFlushLiveQueue_bool Then 'pick up any leftover of the live queue
          pcm_data_byt = Me.mInputLive_obj.GetData(TIMING_RESOLUTION, pcm_samples_int)
          Me.mFlushLiveQueue_bool = (pcm_samples_int > 0)
          channel_info_obj = Me.mInputLive_obj.ChannelInfo
        End If

        If pcm_samples_int = 0 Then
          ' The file source may also return a metadata object along with its samples.
          pcm_data_byt = Me.mInputSource_obj.GetMoreData(pcm_samples_int, meta_obj)
          If pcm_samples_int > 0 Then channel_info_obj = Me.mInputSource_obj.ChannelInfo
        End If

        If pcm_samples_int > 0 Then

          If Not meta_obj Is Nothing Then
            'send out a meta information packet
            Me.set_meta_info(meta_obj) 'non fatal error
          End If

          Me.resample_pcm(channel_info_obj, pcm_data_byt, pcm_samples_int)
        Else 'pcm_samples_int = 0
          'either error, end of file or silence interval
          If Me.mInputSource_obj.ErrorCode <> 0 Then
            Me.set_error("process_packets", Me.mInputSource_obj.ErrorStr)
            If Me.mAudioSource_int = AudioSources.LIVE Then
              'inform the listeners
              RaiseEvent SourceEvent(CInputSource.InputSourceEvents.STATUS_MESSAGE, Me.ErrorStr)
              Exit Do
            End If
          End If

          ' For the file source, a zero-filled buffer of mPeriod_int milliseconds is encoded as
          ' silence; a delay of zero gives an empty buffer. The level flags are not touched here.
          If Me.mAudioSource_int = AudioSources.FILE Then
            'insert a period of silence
            Dim silence_ms_sng As Single = mPeriod_int
            Me.mResampled_bytes_int = CInt(Int(silence_ms_sng / 1000 * _
              Me.mAdapter_obj.SamplingRate * AUDIO_CHANNELS * BYTES_PER_SAMPLE))
            ReDim Me.mResampled_data_byt(Me.mResampled_bytes_int - 1)
          Else
            'sleep for thread adaptation for inactive live
            System.Threading.Thread.Sleep(TIMING_RESOLUTION)
            Windows.Forms.Application.DoEvents()
            Continue Do
          End If
        End If

        'copy pcm data to playback; the UI may switch the player meanwhile
        Dim player_obj As CPlay = Me.mPlayer_obj
        If Me.mPlayback_bool AndAlso player_obj IsNot Nothing Then
          player_obj.Input(Me.mResampled_data_byt, Me.mResampled_bytes_int)
        End If

        If Me.mRecord_bool Then
          'write pcm data to file
          If Not CommonServer.Audio_obj.WriteOutputFile(Me.mResampled_bytes_int, Me.mResampled_data_byt) Then
            Me.set_error("process_packets", CommonServer.Audio_obj.ErrorStr)
          End If
        End If

        'send current audio packets to encoder
        If Not Me.mVorbisEncoder_obj.Input(Me.mResampled_data_byt, Me.mResampled_bytes_int) Then
          Me.set_error("process_packets", "encoder rejected invalid input")
        End If

        'output vorbis packets
        Dim total_sent_lng As Long = 0
        Dim vorbis_length_int As Integer
        Dim vorbis_data_byt() As Byte
        ' Drains every packet the encoder has ready, stopping at a zero length or when quitting.
        Do
          vorbis_length_int = Me.mVorbisEncoder_obj.Output(vorbis_data_byt)
          If vorbis_length_int > 0 Then
            If Me.set_data_packet(vorbis_data_byt, vorbis_length_int) Then
              total_sent_lng = total_sent_lng + vorbis_length_int
            End If
          End If
        Loop Until vorbis_length_int = 0 Or Me.mQuitting_bool
      End If
    Loop

    ' Cleanup runs on the worker thread through the property setters, so recording raises its stop
    ' event. The running flag is cleared last, which keeps StopCodec waiting until all of this is
    ' done.
    Me.mInputSource_obj.Close()

    If Me.mPlayback_bool Then Me.Playback = False
    If Me.mRecord_bool Then Me.Record = False

    Me.mAuxThreadRunning_bool = False
  End Sub

  ''' <summary>
  ''' Builds a packet of 8 header bytes taken from BitConverter.GetBytes of
  ''' VORBIS_METAINFO_SIGNATURE, followed by the UTF-8 XML. An empty XML string gives an 8-byte
  ''' packet holding only the header.
  ''' </summary>
  Private Function set_meta_info(ByVal meta_obj As CMetaInfo) As Boolean

    Dim success_bool As Boolean = True

    Dim xml_data_byt() As Byte = System.Text.Encoding.UTF8.GetBytes(meta_obj.Xml)
    Dim data_byt(8 + UBound(xml_data_byt)) As Byte
    Array.Copy(BitConverter.GetBytes(CMetaInfo.VORBIS_METAINFO_SIGNATURE), data_byt, 8)
    'copy the xml data after the header
    Array.Copy(xml_data_byt, 0, data_byt, 8, xml_data_byt.Length)

    Dim packet_obj As CMuxInput.Packet
    packet_obj.type_int = CMuxInput.Packet_types.DATA_PACKET
    packet_obj.data_byt = data_byt
    packet_obj.length_int = data_byt.Length

    If Not Me.mAdapter_obj.Input(packet_obj) Then
      'some packets can be discarded if silence has no skip
      Me.set_error("set_meta_info", "adapter rejected invalid meta information packet")
      success_bool = False
    End If

    Return (success_bool)
  End Function

  ''' <summary>
  ''' Converts one chunk into interleaved 16-bit stereo at the adapter rate and publishes it as the
  ''' shared buffer. pcm_data_byt is ByRef, so trimming it below also changes the caller's array.
  ''' </summary>
  Private Sub resample_pcm(ByVal channel_info_obj As CAudio.Channel_Info, _
      ByRef pcm_data_byt() As Byte, ByVal pcm_samples_int As Integer)

    'always work out in stereo 16bps
    Dim channels_int As Integer = 0
    Dim sampling_rate_int As Integer = 0
    If Me.mAudioSource_int = AudioSources.FILE Then
      'resample pcm samples if needed
      If channel_info_obj.channels_int > 0 Then
        channels_int = channel_info_obj.channels_int
        sampling_rate_int = channel_info_obj.sampling_rate_int
      Else
        Me.set_error("process_packets", "source sampling rate not found")
        channels_int = AUDIO_CHANNELS
        sampling_rate_int = 44100
      End If
      channel_info_obj = Nothing 'free
    Else
      'CInputLive or CInputSynth
      sampling_rate_int = Me.mAdapter_obj.SamplingRate
      channels_int = AUDIO_CHANNELS
    End If

    'reset at every start
    Me.mResampled_data_ready_bool = False
    ' Fast path: the source array itself becomes the shared buffer, with no copy.
    If sampling_rate_int = Me.mAdapter_obj.SamplingRate And channels_int = AUDIO_CHANNELS Then
      Me.mResampled_data_byt = pcm_data_byt
      Me.mResampled_bytes_int = pcm_samples_int * BYTES_PER_SAMPLE
    Else
      'resample samples,
      'make sure we work with a properly long buffer. it can gets shorter on the last read
      Dim resampled_sample_ar() As Short
      ' The last read of a file can leave the array longer than its valid samples; trimming stops
      ' stale tail bytes from being converted.
      If pcm_data_byt.Length <> pcm_samples_int * BYTES_PER_SAMPLE Then
        ReDim Preserve pcm_data_byt(pcm_samples_int * BYTES_PER_SAMPLE - 1)
      End If

      Dim pcm_sample_ar() As Short = CResample.DeserializeShortArray(pcm_data_byt)
      pcm_samples_int = pcm_sample_ar.Length
      resampled_sample_ar = pcm_sample_ar
      Dim resampled_samples_int As Integer = pcm_samples_int
      If sampling_rate_int <> Me.mAdapter_obj.SamplingRate Then
        CResample.Resample(pcm_sample_ar, pcm_samples_int, channels_int, sampling_rate_int, _
          Me.mAdapter_obj.SamplingRate, resampled_sample_ar, resampled_samples_int)
      End If
      ' Only mono input is duplicated to stereo; other channel counts pass on as resampled.
      If channels_int = 1 Then
        Dim stereo_data_ar() As Short
        Dim stereo_samples_int As Integer
        CResample.ToStereo(resampled_sample_ar, resampled_samples_int, AUDIO_CHANNELS, stereo_data_ar, stereo_samples_int)
        resampled_sample_ar = stereo_data_ar
        resampled_samples_int = stereo_samples_int
      End If
      Me.mResampled_data_byt = CResample.SerializeShortArray(resampled_sample_ar)
      Me.mResampled_bytes_int = Me.mResampled_data_byt.Length
    End If

    'reset every new iteration
    Me.mResampled_data_reset_bool = True

    'mark as ready
    Me.mResampled_data_ready_bool = True
  End Sub

  ''' <summary>
  ''' The explicit length is sent with the array because the encoder's buffer may hold more bytes
  ''' than the packet. A rejected packet is recorded as an error but does not stop the loop.
  ''' </summary>
  Private Function set_data_packet(ByRef vorbis_data_byt() As Byte, ByVal vorbis_length_int As Integer) As Boolean
    Dim success_bool As Boolean = True

    If Trace_obj.TraceVerbose Then Trace.WriteLine("set_data_packet " & vorbis_length_int)

    Dim packet_obj As CMuxInput.Packet
    packet_obj.type_int = CMuxInput.Packet_types.DATA_PACKET
    packet_obj.data_byt = vorbis_data_byt
    packet_obj.length_int = vorbis_length_int
    If Not Me.mAdapter_obj.Input(packet_obj) Then
      'some packets can be discarded if silence has no skip
      Me.set_error("set_data_packet", "adapter rejected invalid packet")
      success_bool = False
    End If

    Return (success_bool)
  End Function

  ''' <summary>
  ''' Returns the slope and intercept of the line through two points. Callers pass consecutive table
  ''' rows, whose x values always differ.
  ''' </summary>
  Private Shared Sub compute_linear_coefficients(ByVal x1 As Double, ByVal y1 As Double, _
      ByVal x2 As Double, ByVal y2 As Double, ByRef out_coef_a As Double, ByRef out_coef_b As Double)

    out_coef_a = (y2 - y1) / (x2 - x1)
    out_coef_b = y1 - out_coef_a * x1
  End Sub

End Class
