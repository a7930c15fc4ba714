''' <summary>
''' Wraps an EnterpriseDT FTPClient so that each FTP operation becomes a function that returns a
''' success flag or a count instead of throwing. Host, Passive and Timeout are read by ftp_connect,
''' which creates the client, logs in and then applies the connect mode, timeout and ASCII transfer
''' type. The other commands use that client until ftp_quit drops it. Each command first clears the
''' stored error, and on failure records the method name, message and Err number. Most commands then
''' stamp mLastFtpCommand_dat so KeepAlive can tell how long the link has been idle.
''' </summary>
Public Class CFtp

  Public Structure HostInfo
    Dim hostname_str As String
    Dim usr_str As String
    Dim pwd_str As String
  End Structure ' HostInfo

  Public Shared Trace_obj As New TraceSwitch("CFtp", "CFtp")

  ''' <summary>
  ''' Private copy of the connection settings; ftp_connect reads the hostname, user and password
  ''' from it.
  ''' </summary>
  Private mCurrentHost_struct As HostInfo
  Private mError_int As Integer
  Private mError_str As String
  Private WithEvents mFtp_obj As EnterpriseDT.Net.Ftp.FTPClient
  Private mPassive_bool As Boolean
  Private mTimeout_int As Integer
  ''' <summary>
  ''' Time of the last command, whether it succeeded or failed; KeepAlive measures idle time against
  ''' it.
  ''' </summary>
  Private mLastFtpCommand_dat As Date

  Public Property Host() As HostInfo
    Get
      Host = mCurrentHost_struct
    End Get
    Set(ByVal value As HostInfo)
      copy_HostInfo(value, mCurrentHost_struct) 'NOTE: always copy structures to avoid one class messing with the structure of another 
    End Set
  End Property ' Host()

  Public Property Passive() As Boolean
    Get
      Passive = mPassive_bool
    End Get
    Set(ByVal value As Boolean)
      mPassive_bool = value
    End Set
  End Property ' Passive()

  Public Property Timeout() As Integer
    Get
      Timeout = mTimeout_int
    End Get
    Set(ByVal value As Integer)
      mTimeout_int = value
    End Set
  End Property ' Timeout()

  ''' <summary>
  ''' Sends PWD only when the link has been idle longer than timeout_int milliseconds, so a recently
  ''' used link costs no round trip. For example, a last command 90 s ago gives 90000 ms: with
  ''' timeout_int 60000 a PWD is sent and its failure makes the result False, while with 120000 the
  ''' result is True without contacting the server.
  ''' </summary>
  Public Function KeepAlive(ByVal timeout_int As Integer) As Boolean

    Dim elapsed_time_sng As Single

    '----- Check that the server is there by issuing a command
    KeepAlive = True
    elapsed_time_sng = CSng(Now.Subtract(mLastFtpCommand_dat).TotalSeconds) * 1000

    If elapsed_time_sng > timeout_int Then
      ' ftp_pwd also restamps mLastFtpCommand_dat, so the next check measures idle time from now.
      If Not ftp_pwd() Then KeepAlive = False
    End If

  End Function

  Public Function ftp_connect() As Boolean

    Const METHOD_STR As String = "ftp_connect"

    Dim error_obj As Exception

    ftp_connect = False
    clear_error()
    Try
      ' A new client is created on every connect, so Host, Passive and Timeout changes made since
      ' the last connect take effect here.
      mFtp_obj = New EnterpriseDT.Net.Ftp.FTPClient()
      With mFtp_obj
        .RemoteHost = mCurrentHost_struct.hostname_str
        .Connect()
        .Login(mCurrentHost_struct.usr_str, mCurrentHost_struct.pwd_str)
        ' Mode, timeout and transfer type are set after login, so they govern the later data
        ' transfers of this session.
        .ConnectMode = IIf(mPassive_bool, EnterpriseDT.Net.Ftp.FTPConnectMode.PASV, EnterpriseDT.Net.Ftp.FTPConnectMode.ACTIVE)
        .Timeout = mTimeout_int
        .TransferType = EnterpriseDT.Net.Ftp.FTPTransferType.ASCII 'default for later file transfers
      End With
      ftp_connect = True
    Catch error_obj
      set_error(METHOD_STR, error_obj.Message, Err.Number)
    End Try
    ' Stamped even when connecting failed.
    mLastFtpCommand_dat = Now

  End Function ' ftp_connect()

  Public Function ftp_quit() As Boolean

    Const METHOD_STR As String = "ftp_quit"

    Dim error_obj As Exception

    ftp_quit = False
    clear_error()

    Try
      ' A polite QUIT is tried first; if that raises, the connection is dropped without waiting
      ' for the server.
      mFtp_obj.Quit()
      ftp_quit = True
    Catch error_obj
      Try
        mFtp_obj.QuitImmediately()
        ftp_quit = True
      Catch error_obj
        set_error(METHOD_STR, error_obj.Message, Err.Number)
      End Try
    End Try
    ' The client is released whatever happened, so ftp_connect must run again before any other
    ' command.
    mFtp_obj = Nothing
    mLastFtpCommand_dat = Now

  End Function ' ftp_quit()

  Public Function ftp_cwd(ByVal directory_str As String) As Boolean

    Const METHOD_STR As String = "ftp_cwd"

    Dim error_obj As Exception

    ftp_cwd = False
    clear_error()
    Try
      mFtp_obj.ChDir(directory_str)
      ftp_cwd = True
    Catch error_obj
      set_error(METHOD_STR, directory_str & ": " & error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_cwd()

  Public Function ftp_mkdir(ByRef directory_str As String) As Boolean


    Const METHOD_STR As String = "ftp_mkdir"

    Dim error_obj As Exception

    ftp_mkdir = False
    clear_error()
    Try
      mFtp_obj.MkDir(directory_str)
      ftp_mkdir = True
    Catch error_obj
      set_error(METHOD_STR, directory_str & ": " & error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_mkdir()

  ''' <summary>
  ''' The optional ByRef argument lets KeepAlive call this purely as a liveness probe and ignore the
  ''' directory.
  ''' </summary>
  Public Function ftp_pwd(Optional ByRef out_directory_str As String = "") As Boolean

    Const METHOD_STR As String = "ftp_pwd"

    Dim error_obj As Exception

    ftp_pwd = False
    clear_error()
    Try
      out_directory_str = mFtp_obj.Pwd()
      ftp_pwd = True
    Catch error_obj
      set_error(METHOD_STR, error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_pwd()

  Public Function ftp_transfermode(ByVal mode_int As EnterpriseDT.Net.Ftp.FTPTransferType) As Boolean

    Const METHOD_STR As String = "ftp_transfermode"

    Dim error_obj As Exception

    ftp_transfermode = False
    clear_error()
    Try
      mFtp_obj.TransferType = mode_int
      ftp_transfermode = True
    Catch error_obj
      set_error(METHOD_STR, error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_transfermode()

  Public Function ftp_size(ByVal path_str As String) As Long

    Const METHOD_STR As String = "ftp_size"

    Dim error_obj As Exception

    clear_error()
    Try
      ftp_size = mFtp_obj.Size(path_str)
    Catch error_obj
      set_error(METHOD_STR, error_obj.Message, Err.Number)
      ' -1 separates a failed query from a real zero-byte file.
      ftp_size = -1 ' Error condition
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_size()


  ''' <summary>
  ''' Downloads to local_path_str and returns the local file's length in bytes, or 0 on failure; an
  ''' empty remote file also yields 0.
  ''' </summary>
  Public Function ftp_fget(ByVal remote_path_str As String, ByVal local_path_str As String) As Long

    Const METHOD_STR As String = "ftp_fget"

    Dim error_obj As Exception

    ftp_fget = 0
    clear_error()
    Try
      mFtp_obj.Get(local_path_str, remote_path_str)
      ftp_fget = FileLen(local_path_str)
    Catch error_obj
      set_error(METHOD_STR, "could not get " & remote_path_str & " from server, " & error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_fget()

  ''' <summary>
  ''' Uploads an in-memory buffer and reports its length as the byte count, or 0 when the transfer
  ''' raised.
  ''' </summary>
  Public Function ftp_put(ByVal data_byt() As Byte, ByVal remote_path_str As String) As Integer

    Const METHOD_STR As String = "ftp_put"

    Dim error_obj As Exception

    ftp_put = 0
    clear_error()
    Try
      mFtp_obj.Put(data_byt, remote_path_str)
      ftp_put = data_byt.Length
    Catch error_obj
      set_error(METHOD_STR, "could not put " & remote_path_str & " to server, " & error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_put()

  ''' <summary>
  ''' Each row of src_files_str holds a local path in column 0 and a remote file name in column 1,
  ''' which is joined to trg_dir_str with "/". For example, row ("C:\a.txt", "b.txt") with
  ''' trg_dir_str "/up" goes to "/up/b.txt". Rows with an empty local path are skipped. The first
  ''' failed upload stops the loop and keeps its error, leaving the earlier files on the server.
  ''' </summary>
  Public Function ftp_mput(ByVal src_files_str(,) As String, ByVal trg_dir_str As String) As Boolean

    Const METHOD_STR As String = "ftp_mput"

    Dim error_obj As Exception
    Dim fr_int As Integer ' File row index
    Dim src_file_str As String
    Dim trg_file_str As String

    ftp_mput = True
    clear_error()
    For fr_int = 0 To UBound(src_files_str, 1)
      src_file_str = src_files_str(fr_int, 0)
      If Len(src_file_str) Then

        trg_file_str = trg_dir_str & "/" & src_files_str(fr_int, 1)
        Try
          mFtp_obj.Put(src_file_str, trg_file_str)
        Catch error_obj
          set_error(METHOD_STR, "could not upload " & trg_file_str & " to server, " & error_obj.Message, Err.Number)
          ftp_mput = False
          Exit For
        End Try
      End If
    Next fr_int

  End Function ' ftp_mput()

  Public Function ftp_del(ByVal trgfile_str As String) As Boolean

    Const METHOD_STR As String = "ftp_del"

    Dim error_obj As Exception

    ftp_del = False
    clear_error()
    Try
      mFtp_obj.Delete(trgfile_str)
      ftp_del = True
    Catch error_obj
      set_error(METHOD_STR, "could not delete " & trgfile_str & " from server, " & error_obj.Message, Err.Number)
    End Try
    mLastFtpCommand_dat = Now

  End Function ' ftp_del()

  Private Sub clear_error()

    mError_int = 0
    mError_str = ""

  End Sub ' clear_error()


  ''' <summary>
  ''' error_int defaults to -1 when no Err number is given; the message is prefixed with the class
  ''' and method, e.g. "CFtp.ftp_cwd: /x: ...".
  ''' </summary>
  Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)

    mError_int = error_int
    mError_str = "CFtp." & origin_str & ": " & error_str

  End Sub ' set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)

  ''' <summary>
  ''' Fills the caller's variable field by field through ByRef, which is how the Host setter updates
  ''' mCurrentHost_struct.
  ''' </summary>
  Private Sub copy_HostInfo(ByVal src_struct As HostInfo, ByRef out_trg_struct As HostInfo)

    out_trg_struct.hostname_str = src_struct.hostname_str
    out_trg_struct.usr_str = src_struct.usr_str
    out_trg_struct.pwd_str = src_struct.pwd_str

  End Sub ' copy_HostInfo(ByVal src_struct As HostInfo, ByRef out_trg_struct As HostInfo)

End Class ' CFTP
