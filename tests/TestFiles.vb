Imports System.IO

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Input files made by the tests: PCM WAV files of a sine tone, and their bytes.</summary>
Public Module TestFiles

    Public Sub Main()
    End Sub

    ''' <summary>
    ''' The runner's test domain has no entry assembly, which the programs name their settings
    ''' file after, and a base folder without the closing separator that a program's own domain
    ''' has. Running this assembly's empty Main makes it the entry assembly.
    ''' </summary>
    Public Sub UseAsEntryAssembly()
        If Reflection.Assembly.GetEntryAssembly() Is Nothing Then
            AppDomain.CurrentDomain.ExecuteAssembly(GetType(TestFiles).Assembly.Location)
            ' the test itself holds a pool thread that a program's window thread would not
            Threading.ThreadPool.SetMinThreads(16, 16)
            Dim setup As AppDomainSetup = GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain)
            setup.ApplicationBase = Path.GetDirectoryName(GetType(TestFiles).Assembly.Location) & Path.DirectorySeparatorChar
        End If
    End Sub

    Public Function NewFolder() As String
        Dim path_str As String = Path.Combine(Path.GetTempPath(), "bs_tests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(path_str)
        Return path_str
    End Function

    ''' <summary>16-bit PCM samples of a sine tone, interleaved over the channels.</summary>
    Public Function Tone(ByVal rate_int As Integer, ByVal channels_int As Integer, ByVal seconds_dbl As Double, Optional ByVal hz_dbl As Double = 440) As Byte()
        Dim frames_int As Integer = CInt(rate_int * seconds_dbl)
        Dim data_byt(frames_int * channels_int * 2 - 1) As Byte
        For i As Integer = 0 To frames_int - 1
            Dim sample_byt() As Byte = BitConverter.GetBytes(CShort(Math.Round(10000 * Math.Sin(2 * Math.PI * hz_dbl * i / rate_int))))
            For c As Integer = 0 To channels_int - 1
                Array.Copy(sample_byt, 0, data_byt, (i * channels_int + c) * 2, 2)
            Next
        Next
        Return data_byt
    End Function

    Public Sub WriteWave(ByVal path_str As String, ByVal rate_int As Integer, ByVal channels_int As Integer, ByVal data_byt() As Byte)
        Using w As New BinaryWriter(File.Create(path_str))
            w.Write("RIFF".ToCharArray) : w.Write(36 + data_byt.Length) : w.Write("WAVEfmt ".ToCharArray)
            w.Write(16) : w.Write(CShort(1)) : w.Write(CShort(channels_int)) : w.Write(rate_int)
            w.Write(rate_int * channels_int * 2) : w.Write(CShort(channels_int * 2)) : w.Write(CShort(16))
            w.Write("data".ToCharArray) : w.Write(data_byt.Length) : w.Write(data_byt)
        End Using
    End Sub

    Public Function WaitFor(ByVal condition As Func(Of Boolean), ByVal timeout_ms As Integer) As Boolean
        Dim clock As Stopwatch = Stopwatch.StartNew()
        Do Until condition()
            If clock.ElapsedMilliseconds > timeout_ms Then Return False
            Windows.Forms.Application.DoEvents()    ' the window's thread takes the events
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ''' <summary>Whether a server takes connections on 127.0.0.1 at the port.</summary>
    Public Function Listening(ByVal port_int As Integer) As Boolean
        Try
            Using client As New Net.Sockets.TcpClient("127.0.0.1", port_int)
                Return True
            End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    ''' <summary>A program (or server) in its own process, its output read and dropped.</summary>
    Public Function StartProcess(ByVal file_str As String, ByVal args_str As String) As Process
        Dim process_obj As Process = Process.Start(New ProcessStartInfo(file_str, args_str) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
        process_obj.BeginOutputReadLine()
        process_obj.BeginErrorReadLine()
        Return process_obj
    End Function

    Private Function OpenWindow(Of T As {Windows.Forms.Form, New})() As T
        UseAsEntryAssembly()
        Dim form As New T
        form.Show()
        Windows.Forms.Application.DoEvents()
        Return form
    End Function

    Public Function OpenGarveNex() As GarveNex.frmMain
        Return OpenWindow(Of GarveNex.frmMain)()
    End Function

    Public Function OpenCaltaTix() As CaltaTix.frmMain
        Return OpenWindow(Of CaltaTix.frmMain)()
    End Function

End Module

''' <summary>Calls the private members of a form, as its own event handlers do.</summary>
Public Module Privates

    Public Function CallPrivate(ByVal target As Object, ByVal name_str As String, ByVal ParamArray args() As Object) As Object
        Dim method As Reflection.MethodInfo = target.GetType().GetMethod(name_str, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Return method.Invoke(target, args)
    End Function

    Public Function GetPrivate(ByVal target As Object, ByVal name_str As String) As Object
        Return target.GetType().GetField(name_str, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(target)
    End Function

End Module
