 
''' <summary>
''' Starts the program by showing the main form modally, and holds the shared audio object.
''' </summary>
Friend Module CommonTuner

    Public Audio_obj As CAudio


    Sub Main(ByVal cmdArgs() As String)
        Dim frmLauncher As New frmMain()
        frmLauncher.ShowDialog()
    End Sub

End Module
