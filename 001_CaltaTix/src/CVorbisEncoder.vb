' Wraps a native Vorbis encoding library. StartEncoder opens it, either Input overload feeds PCM
' as bytes or as floats, Output collects the next encoded packet, and StopEncoder closes it. No
' call passes a handle, so the encoder state lives inside the library. A quitting flag, set by
' StopEncoder and cleared by StartEncoder, turns Input and Output into no-ops between a stop and
' the next start.
Imports System.Runtime.InteropServices

Class CVorbisEncoder
#Region " Verbose "
    Public Shared Trace_obj As New TraceSwitch("CVorbisEncoder", "CVorbisEncoder")
#End Region
#Region " Member Varaibles "
    Private mError_int As Integer
    Private mError_str As String
    Private mQuitting_bool As Boolean = False
#End Region
#Region " Construction "
    Private Declare Function Open Lib "libvorbenc.dll" Alias "vorbenc_Open" (ByVal stereo_int As Integer, ByVal source_sampling_rate_int As Integer, _
            ByVal target_nominal_bitrate_int As Integer) As Integer
    Private Declare Sub GetInfo Lib "libvorbenc.dll" Alias "vorbenc_Get_info" (ByVal parameters_int() As Integer)
    Private Declare Sub Close Lib "libvorbenc.dll" Alias "vorbenc_Close" ()
    Private Declare Sub InputPCM Lib "libvorbenc.dll" Alias "vorbenc_Input" (ByVal pcm_samples_byt() As Byte, ByVal bytes_int As Integer)
    Private Declare Sub InputPCMFloat Lib "libvorbenc.dll" Alias "vorbenc_Input_Float" (ByVal pcm_samples_sng() As Single, ByVal samples_int As Integer)
    Private Declare Function GetPacketLength Lib "libvorbenc.dll" Alias "vorbenc_Get_packet_length" () As Integer
    Private Declare Sub GetPacketData Lib "libvorbenc.dll" Alias "vorbenc_Get_packet_data" (ByVal data_byt() As Byte)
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
    Function StartEncoder(ByVal channels_int As Integer, ByVal src_samplerate_int As Integer, ByVal trg_bitrate_int As Integer) As Boolean
        ' The channel count becomes the library's stereo flag, so 2 becomes 1 and 1 becomes 0. A
        ' native result of 0 means the encoder opened.
        StartEncoder = Open(channels_int - 1, src_samplerate_int, trg_bitrate_int) = 0
        mQuitting_bool = False
    End Function
    Function GetEncoderInfo() As Integer()
        ' ReDim with upper bound 8 gives nine slots, and the library fills them in place.
        ReDim GetEncoderInfo(8)
        GetInfo(GetEncoderInfo)
    End Function
    Function StopEncoder() As Boolean
        StopEncoder = True
        mQuitting_bool = True
        Close()
    End Function
    Function Input(ByVal data_byt() As Byte, ByVal length_int As Integer) As Boolean
        ' The native call returns nothing, so this overload reports True whether or not the
        ' samples were taken, including after StopEncoder.
        Input = True
        If Not mQuitting_bool Then
            InputPCM(data_byt, length_int)
        End If
    End Function
    Function Input(ByVal data_sng() As Single, ByVal length_int As Integer) As Boolean
        Input = True
        If Not mQuitting_bool Then
            ' Any exception from the float call is swallowed, and True is still returned.
            Try
                InputPCMFloat(data_sng, length_int)
            Catch
            End Try
        End If
    End Function
    Function Output(ByRef out_data_byt() As Byte) As Integer
        ' Returns the byte length of the next packet. It returns 0 when stopped, when no packet is
        ' ready, or when the length query throws.
        Output = 0
        If Not mQuitting_bool Then
            '' Is data available?
            Try
                Output = GetPacketLength()
                If Output > 0 Then
                    ' GetPacketData receives no length, so the array must first be sized to the
                    ' reported packet length.
                    ReDim out_data_byt(Output - 1)
                    GetPacketData(out_data_byt)
                End If
            Catch
            End Try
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
        mError_str = "CVorbisEncoder." & origin_str & ": " & error_str
    End Sub
#End Region
End Class
