' Generates a continuous sine tone as PCM, one block of about a second per GetMoreData call, for
' use as an input source. The first call after construction or EndSynth returns SYNTH metadata and
' raises SYNTH_AUDIO. Every call rebuilds a 64-step sine table and repeats it across the whole
' block.
Option Explicit On 
Option Strict On

Class CInputSynth
    Inherits CInputSource

    Private mPlaying_bool As Boolean = False
    Private mBlockCount_int As Integer = 0

    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ChannelInfo() As CAudio.Channel_Info
        Get
            ChannelInfo.channels_int = AUDIO_CHANNELS
            ChannelInfo.sampling_rate_int = SamplingRate
        End Get
    End Property

    Public Overrides Sub Close()
        EndSynth()
    End Sub

    Public Overrides Function GetMoreData(ByRef out_samples_int As Integer, ByRef out_meta_obj As CMetaInfo) As Byte()
        Const SAMPLES_PER_CYCLE As Integer = 64

        out_samples_int = 0
        out_meta_obj = Nothing
        clear_error()
        If Not mPlaying_bool Then
            out_meta_obj = New CMetaInfo()
            out_meta_obj.Name = "SYNTH"
            out_meta_obj.Title = "SYNTH"
            RaiseInputSourceEvent(InputSourceEvents.SYNTH_AUDIO, Nothing)
            mPlaying_bool = True
        End If

        Dim idx_int As Integer
        Dim frame_bytes_int As Integer
        Dim last_frame_pos_int As Integer

        Dim sine_data_sht(SAMPLES_PER_CYCLE - 1) As Int16
        Dim sine_data_byt(BYTES_PER_SAMPLE * SAMPLES_PER_CYCLE - 1) As Byte
        Dim pcm_data_byt() As Byte
        Dim x As Double
        ' Peak value is about 90% of the Int16 maximum of 32767, so CShort never overflows.
        Dim Amplitude_int As Integer = 29490

        x = 2 * System.Math.PI / SAMPLES_PER_CYCLE
        For idx_int = 0 To UBound(sine_data_sht)
            sine_data_sht(idx_int) = CShort(System.Math.Sin(idx_int * x) * Amplitude_int)
        Next
        sine_data_byt = CResample.SerializeShortArray(sine_data_sht)

        ' Rounds the sample count to whole 64-sample cycles, e.g. 44100 Hz with 2 channels gives
        ' 88200 / 64 = 1378.125, rounded to 1378 cycles, so 88192 samples.
        out_samples_int = SAMPLES_PER_CYCLE * CInt(SamplingRate * AUDIO_CHANNELS / SAMPLES_PER_CYCLE)
        ReDim pcm_data_byt(BYTES_PER_SAMPLE * out_samples_int - 1)

        idx_int = 0

        frame_bytes_int = AUDIO_CHANNELS * BYTES_PER_SAMPLE
        ' Start of the last full frame, so the write at pcm_pos_int + 3 stays in bounds.
        last_frame_pos_int = UBound(pcm_data_byt) - frame_bytes_int + 1

        Dim pcm_pos_int As Integer
        For pcm_pos_int = 0 To last_frame_pos_int Step frame_bytes_int
            ' Each frame writes the same two-byte sample into both halves, and the table index
            ' advances one Int16 per frame, so one cycle spans 64 frames.
            pcm_data_byt(pcm_pos_int) = sine_data_byt(idx_int)
            pcm_data_byt(pcm_pos_int + 1) = sine_data_byt(idx_int + 1)
            pcm_data_byt(pcm_pos_int + 2) = sine_data_byt(idx_int)
            pcm_data_byt(pcm_pos_int + 3) = sine_data_byt(idx_int + 1)
            idx_int += 2

            ' Wrapping to the table start keeps the waveform continuous within a block.
            If idx_int > UBound(sine_data_byt) Then
                idx_int = 0
            End If
        Next

        mBlockCount_int += 1

        GetMoreData = pcm_data_byt
    End Function

    Public Function EndSynth() As Boolean
        ' Clearing the flag makes the next GetMoreData send metadata and the event again.
        mPlaying_bool = False
        EndSynth = True
    End Function

    Private Sub clear_error()
        ErrorCode = 0
        ErrorStr = ""
    End Sub

    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        ErrorCode = error_int
        ErrorStr = Me.GetType().Name() + "." + origin_str + ": " + error_str
    End Sub

End Class
