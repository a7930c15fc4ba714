' Stand-in for the edtFTPnet FTP client library (EnterpriseDT.Net.Ftp), which is not served here.
' FTPClient keeps its calls and hands each on to FluentFTP's FtpClient.
Imports FluentFTP
Imports FluentFTP.Exceptions

Public Enum FTPConnectMode
    ACTIVE
    PASV
End Enum

Public Enum FTPTransferType
    ASCII
    BINARY
End Enum

Public Class FTPClient

    Private mClient_obj As Global.FluentFTP.FtpClient
    Private mRemoteHost_str As String
    Private mConnectMode_int As FTPConnectMode = FTPConnectMode.PASV
    Private mTimeout_int As Integer
    Private mTransferType_int As FTPTransferType = FTPTransferType.ASCII

    ''' <summary>host or host:port.</summary>
    Public Property RemoteHost As String
        Get
            Return mRemoteHost_str
        End Get
        Set(ByVal value As String)
            mRemoteHost_str = value
        End Set
    End Property

    Public Property ConnectMode As FTPConnectMode
        Get
            Return mConnectMode_int
        End Get
        Set(ByVal value As FTPConnectMode)
            mConnectMode_int = value
            apply_config()
        End Set
    End Property

    ''' <summary>Milliseconds; 0 keeps FluentFTP's own.</summary>
    Public Property Timeout As Integer
        Get
            Return mTimeout_int
        End Get
        Set(ByVal value As Integer)
            mTimeout_int = value
            apply_config()
        End Set
    End Property

    Public Property TransferType As FTPTransferType
        Get
            Return mTransferType_int
        End Get
        Set(ByVal value As FTPTransferType)
            mTransferType_int = value
            apply_config()
        End Set
    End Property

    ''' <summary>
    ''' Makes the client for RemoteHost; FluentFTP opens the control connection at Login, where
    ''' it has the credentials.
    ''' </summary>
    Public Sub Connect()
        Dim host_str As String = mRemoteHost_str
        Dim port_int As Integer = 21
        Dim colon_int As Integer = host_str.LastIndexOf(":"c)
        If colon_int > 0 Then
            port_int = Integer.Parse(host_str.Substring(colon_int + 1))
            host_str = host_str.Substring(0, colon_int)
        End If
        mClient_obj = New Global.FluentFTP.FtpClient(host_str, port_int)
        apply_config()
    End Sub

    Public Sub Login(ByVal user_str As String, ByVal password_str As String)
        mClient_obj.Credentials = New System.Net.NetworkCredential(user_str, password_str)
        mClient_obj.Connect()
    End Sub

    Private Sub apply_config()
        If mClient_obj Is Nothing Then Return
        With mClient_obj.Config
            .DataConnectionType = If(mConnectMode_int = FTPConnectMode.PASV, FtpDataConnectionType.PASV, FtpDataConnectionType.PORT)
            If mTimeout_int > 0 Then
                .ConnectTimeout = mTimeout_int
                .ReadTimeout = mTimeout_int
                .DataConnectionConnectTimeout = mTimeout_int
                .DataConnectionReadTimeout = mTimeout_int
            End If
            Dim type_int As FtpDataType = If(mTransferType_int = FTPTransferType.BINARY, FtpDataType.Binary, FtpDataType.ASCII)
            .UploadDataType = type_int
            .DownloadDataType = type_int
        End With
    End Sub

    ''' <summary>Throws when the folder does not exist.</summary>
    Public Sub ChDir(ByVal directory_str As String)
        mClient_obj.SetWorkingDirectory(directory_str)
    End Sub

    Public Sub MkDir(ByVal directory_str As String)
        mClient_obj.CreateDirectory(directory_str)
    End Sub

    Public Function Pwd() As String
        Return mClient_obj.GetWorkingDirectory()
    End Function

    ''' <summary>The size of a remote file; throws when it is not there.</summary>
    Public Function Size(ByVal remote_path_str As String) As Long
        Dim size_lng As Long = mClient_obj.GetFileSize(remote_path_str, -1)
        If size_lng < 0 Then Throw New FtpException("no size for " & remote_path_str)
        Return size_lng
    End Function

    Public Sub [Get](ByVal local_path_str As String, ByVal remote_path_str As String)
        check(mClient_obj.DownloadFile(local_path_str, remote_path_str, FtpLocalExists.Overwrite), remote_path_str)
    End Sub

    Public Sub Put(ByVal data_byt() As Byte, ByVal remote_path_str As String)
        check(mClient_obj.UploadBytes(data_byt, remote_path_str, FtpRemoteExists.Overwrite), remote_path_str)
    End Sub

    Public Sub Put(ByVal local_path_str As String, ByVal remote_path_str As String)
        check(mClient_obj.UploadFile(local_path_str, remote_path_str, FtpRemoteExists.Overwrite), remote_path_str)
    End Sub

    Private Shared Sub check(ByVal status As FtpStatus, ByVal remote_path_str As String)
        If status = FtpStatus.Failed Then Throw New FtpException("transfer of " & remote_path_str & " failed")
    End Sub

    Public Sub Delete(ByVal remote_path_str As String)
        mClient_obj.DeleteFile(remote_path_str)
    End Sub

    Public Sub Quit()
        mClient_obj.Disconnect()
        mClient_obj.Dispose()
    End Sub

    Public Sub QuitImmediately()
        mClient_obj.Dispose()
    End Sub

End Class
