''' <summary>
''' Startup and UI helpers for the program. Main shows frmMain as a modal dialog. The module also
''' holds the registration state and the Audio_obj instance that CPlay uses for every output-stream
''' call. ShowResizedImage loads an image file scaled to fit a PictureBox. GetResFile copies an
''' embedded byte resource out to a temporary file.
''' </summary>
Module CommonServer
    Public Const FORM_TITLE As String = "BS-Server Free Edition"
    Public Const CODE_EDITION As String = "RF"
    Public Const SRVMAN_ENABLED As Boolean = False
    Public Const SECURITY_ENABLED As Boolean = False

    Public Const SRVMAN_URL_ENABLED As Boolean = False
    Public Const SRVMAN_PASSWD_ENABLED As Boolean = False
    Public Const MANAGER_MAXCONN As Integer = 99999
    Public Enum Registration_State As Integer
        UNKNOWN = 0
        INVALID = 1
        REGISTERED = 2
    End Enum


    Public RegState_int As Registration_State
    Public Audio_obj As CAudio

    Public Sub Main(ByVal cmdArgs() As String)
        Dim window_obj As New frmMain
        window_obj.ShowDialog()
    End Sub

    Public Function ShowResizedImage(ByVal picbox_obj As PictureBox, ByVal path_str As String) As Boolean
        Dim err_obj As Exception
        ShowResizedImage = True
        If picbox_obj.Image IsNot Nothing Then
            ' The previous image is disposed before loading. An empty path, or a load that fails,
            ' therefore leaves the box blank.
            picbox_obj.Image.Dispose()
            picbox_obj.Image = Nothing
        End If
        ' An empty or Nothing path skips loading and still returns True.
        If Len(path_str) Then
            Try
                ' Shrinks to the PictureBox size but never enlarges; the file's own image is released.
                Using original_obj As Image = Image.FromFile(path_str)
                    picbox_obj.Image = Resize(original_obj, picbox_obj.Width, picbox_obj.Height, False)
                End Using
            Catch err_obj
                ShowResizedImage = False
            End Try
        End If
    End Function
    Public Const REG_KEY_MD5 As String = "CF7700FB3585ADF8636481E1AB762A0F"

    Public Function GetResFile(ByVal resource_id_str As String, Optional ByVal file_name_str As String = Nothing) As String
        Dim data_byt() As Byte
        Dim full_path_str As String
        ' Without a name, GetTempFileName supplies a fresh unique file. With a name,
        ' FileMode.Create overwrites any file of that name in the temp folder.
        If file_name_str = Nothing Then
            full_path_str = IO.Path.GetTempFileName
        Else
            full_path_str = IO.Path.Combine(IO.Path.GetTempPath, file_name_str)
        End If
        Dim fileStream_obj As New System.IO.FileStream(full_path_str, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None)
        Dim writer_obj As New System.IO.BinaryWriter(fileStream_obj)

        data_byt = CType(My.Resources.ResourceManager.GetObject(resource_id_str), Byte())
        writer_obj.Write(data_byt, 0, data_byt.Length)

        writer_obj.Close()
        fileStream_obj.Close()

        ' The file is left on disk, and only its path is returned.
        Return full_path_str

    End Function
End Module
