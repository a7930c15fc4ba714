' Decodes a compressed audio file to another file by running a decoder program from the
' application directory and polling it until it exits or times out. Each Decode clears the shared
' error code and message, sets them if the decoder fails, raises Decoded with the outcome and
' returns the target path. DecodeAsync runs the same Decode on a below-normal-priority thread
' through call_Decode. ErrorCode and ErrorStr then report only the most recent Decode.
Imports System.IO

Public Class CCompressedReader


    '-declarations-------------------------------------------------------------------

    Public Const COMPRESSED_TYPES As String = "mp3;ogg"

    ''' <summary>
    ''' Milliseconds, counted in 1000 ms polling steps, so the decoder gets at most 120 checks
    ''' before it is killed.
    ''' </summary>
    Private Const DECODING_TIMEOUT As Integer = 120000  '2min
    Private Const DECODER_NAME As String = "lame.exe"

    Private Const QUOTE As String = ControlChars.Quote


    '-class-variables----------------------------------------------------------------

    Private mError_int As Integer
    Private mError_str As String


    '-events-------------------------------------------------------------------------

    Public Event Decoded(ByVal src_path_str As String, ByVal trg_path_str As String, ByVal done_bool As Boolean)


    '-properties---------------------------------------------------------------------

    Public Shared ReadOnly Property Supported(ByVal path_str As String) As Boolean
        Get
            ' The extension without its dot is searched for as a whole entry of COMPRESSED_TYPES,
            ' ignoring case, so ".MP3" gives "MP3", which is found, and no extension is not.
            Return InStr(";" & COMPRESSED_TYPES & ";", ";" & Mid(Path.GetExtension(path_str), 2) & ";", CompareMethod.Text) > 0
        End Get
    End Property


    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property


    Public ReadOnly Property ErrorStr() As String
        Get
            ' A nonzero code is needed to show the message, so any text left after clear_error
            ' reads as empty.
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property


    '-methods------------------------------------------------------------------------

    Public Sub DecodeAsync(ByVal src_path_str As String, Optional ByVal trg_path_str As String = "")

        '-declarations----------------------------------------------------------------

        Dim params_arr() As String = {src_path_str, trg_path_str}
        Dim thread As Threading.Thread


        '-code------------------------------------------------------------------------

        thread = New Threading.Thread(AddressOf call_Decode)
        thread.Priority = Threading.ThreadPriority.BelowNormal
        ' The thread start takes one Object, so both paths travel as a two-element array that
        ' call_Decode unpacks.
        thread.Start(params_arr)

    End Sub


    Private Sub call_Decode(ByVal params_obj As Object)

        '-declarations----------------------------------------------------------------

        Dim params_arr() As String


        '-code------------------------------------------------------------------------

        params_arr = params_obj
        ' The returned path is dropped here, so an asynchronous caller learns the result only
        ' through the Decoded event.
        Decode(params_arr(0), params_arr(1))

    End Sub


    Public Function Decode(ByVal src_path_str As String, _
                           Optional ByVal trg_path_str As String = "") _
                           As String

        '-declarations----------------------------------------------------------------

        Dim decoded_path_str As String
        Dim startInfo As System.Diagnostics.ProcessStartInfo

        Dim process As System.Diagnostics.Process
        Dim time_int As Integer

        Dim open_ex, close_ex As Exception


        '-code------------------------------------------------------------------------

        'clear any previous errors
        clear_error()

        'check to see if target was specified
        If Len(trg_path_str) = 0 Then
            'if not, make new temp file
            decoded_path_str = Path.GetTempFileName()
            ' GetTempFileName has already created an empty file at this path, which the decoder
            ' then writes over.
            File.SetAttributes(decoded_path_str, FileAttributes.NotContentIndexed)
        Else
            'else use target provided
            decoded_path_str = trg_path_str
        End If

        'specify process start information
        startInfo = New ProcessStartInfo
        With startInfo
            .FileName = Path.Combine(My.Application.Info.DirectoryPath, DECODER_NAME)
            ' Both paths are quoted, so paths with spaces reach the decoder as single arguments.
            .Arguments = "--decode " & QUOTE & src_path_str & QUOTE & " " & QUOTE & decoded_path_str & QUOTE
            .UseShellExecute = False
            .CreateNoWindow = True
        End With

        'open lame
        Try
            time_int = 0
            ' The error is set before Start, so if Start throws, the catch block keeps this
            ' message because the code is already nonzero.
            set_error("Decode", "cannot start lame.exe", -1)
            process = System.Diagnostics.Process.Start(startInfo)
            clear_error()

            'wait for decoding to finish
            Do While (Not process.HasExited) And (time_int < DECODING_TIMEOUT)
                ' The counter adds one second per sleep. For example, a decoder that ends after
                ' 3.5 s is seen on the fourth check, with the counter at 4000.
                Threading.Thread.Sleep(1000)
                time_int += 1000
            Loop

            'check for timeout
            If time_int >= DECODING_TIMEOUT Then
                'yes - kill process and record error
                Try
                    ' The process may exit between the last check and Kill, so an exception here
                    ' is ignored.
                    process.Kill()
                Catch close_ex
                    'ignore
                End Try
                set_error("Decode", "lame.exe timeout", -1)
            ElseIf process.ExitCode <> 0 Then
                ' ExitCode is read only on this branch, where the loop ended because the process
                ' had exited.
                set_error("Decode", "lame.exe failed with exit code " & process.ExitCode, -1)
            End If
            ' Close runs on the timeout, failure and success paths alike and releases the process
            ' handle.
            process.Close()

        Catch open_ex
            ' An earlier, more specific message such as the start failure takes priority over the
            ' exception text.
            If mError_int = 0 Then
                set_error("Decode", open_ex.Message, -1)
            End If
        End Try

        'finished - raise event and then return path of decoded file
        RaiseEvent Decoded(src_path_str, decoded_path_str, mError_int = 0)
        ' The path is returned even on failure, so callers must check ErrorCode before they use
        ' the file.
        Return decoded_path_str

    End Function


    '-internal methods---------------------------------------------------------------

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    ''' <summary>
    ''' Every call here passes -1, so any error leaves the code at -1.
    ''' </summary>
    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CCompressedReader." & origin_str & ": " & error_str
    End Sub


End Class
