' Wraps a native Vorbis decoding library. StartDecoder opens it, Input pushes compressed bytes
' into it, Output pulls any decoded PCM that is ready, and StopDecoder closes it. No call passes a
' handle, so the decoder state is held inside the library. A quitting flag, cleared on start and
' set on stop, makes Input and Output do nothing between a stop and the next start.
Imports System.Runtime.InteropServices

Class CVorbisDecoder
#Region " Verbose "
    Public Shared Trace_obj As New TraceSwitch("CVorbisDecoder", "CVorbisDecoder")
#End Region
#Region " Member Variables "
    Private mError_int As Integer
    Private mError_str As String
    Private mQuitting_bool As Boolean = False
#End Region
#Region " Construction "
    Private Declare Function Open Lib "libvorbdec.dll" Alias "vorbdec_Open" (ByVal stereo As Integer, ByVal source_sampling_rate As Integer, ByVal target_nominal_bitrate As Integer) As Integer
    Private Declare Function DebugPrintInfo Lib "libvorbdec.dll" Alias "vorbdec_Debug_print_info" () As String
    Private Declare Sub Close Lib "libvorbdec.dll" Alias "vorbdec_Close" ()
    Private Declare Function InputVorbis Lib "libvorbdec.dll" Alias "vorbdec_Input" (ByVal data_byt() As Byte, ByVal bytes_int As Integer) As Integer
    Private Declare Function GetPcmLength Lib "libvorbdec.dll" Alias "vorbdec_Get_pcm_length" () As Integer
    Private Declare Sub GetPcmData Lib "libvorbdec.dll" Alias "vorbdec_Get_pcm_data" (ByVal data_byt() As Byte, ByVal bytes_int As Integer)
#End Region

#Region " Properties "
    ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property
    ReadOnly Property ErrorStr() As String
        Get
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property
#End Region
#Region " Methods "
    Function StartDecoder(ByVal channels_int As Integer, ByVal src_samplerate_int As Integer, ByVal trg_bitrate_int As Integer) As Boolean
        ' The library takes a stereo flag, not a channel count, so 2 channels becomes 1 and 1
        ' channel becomes 0. A native result of 0 counts as success.
        StartDecoder = Open(channels_int - 1, src_samplerate_int, trg_bitrate_int) = 0
        mQuitting_bool = False
    End Function
    Function StopDecoder() As Boolean
        StopDecoder = True
        mQuitting_bool = True
        Close()
    End Function
    Function Input(ByVal data_byt() As Byte, ByVal length_int As Integer) As Boolean
        ' After StopDecoder the bytes are dropped and True is still returned. Otherwise the result
        ' is whether the library returned 0 for the data.
        Input = True
        If Not mQuitting_bool Then
            Return InputVorbis(data_byt, length_int) = 0
        End If
    End Function
    Function Output(ByRef out_data_byt() As Byte) As Integer
        Output = 0
        ' Returns the number of PCM bytes copied. It returns 0 when stopped or when nothing is
        ' ready, and in that case out_data_byt is left untouched.
        If Not mQuitting_bool Then
            '' Is data available?
            Output = GetPcmLength()
            If Output > 0 Then
                ' The array is sized to exactly the reported length before the library fills it.
                ReDim out_data_byt(Output - 1)
                GetPcmData(out_data_byt, Output)
            End If
        End If
    End Function
#End Region

#Region " Error Handling "
    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CVorbisDecoder." & origin_str & ": " & error_str
    End Sub
#End Region
End Class
