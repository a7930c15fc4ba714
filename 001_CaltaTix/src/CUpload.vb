' Streams numbered pages to an FTP server as a fixed ring of files, and keeps rewriting an index
' file that tells readers which ring file the current stream starts at. Connect logs in with
' retries, creates the target directory if needed and sizes the ring. Queue numbers each page,
' chains it to the next file name and starts a single background thread running send_pages. That
' thread peeks a page, uploads it with send_page, paces itself toward the configured speed in
' wait_after_page, updates the index through send_index, and only then dequeues, reconnecting on
' failure. Quit either queues an end page or sets the cancel flags, then polls until the thread
' clears mAuxThreadRunning_bool; Close logs out, and UploadChangedFiles separately mirrors a file
' set using MD5 hashes.
Imports System.IO
Imports System.Threading
Imports System.Text

Friend Class CUpload

 ''' <summary>
 ''' Raised synchronously on the thread that calls raise_upload_event, so SENDING_FILE, READY,
 ''' CONNECTION_LOST and the reconnect events arrive on the auxiliary thread, not on the caller's
 ''' thread.
 ''' </summary>
 Public Event UploadEvent(ByVal id_event_int As UploadEvents, _
                          ByVal text_str As String)

 Private Const AUX_THREAD_SLEEPING_TIME = 2 * 1000 ' 2 seconds [ms]
 Private Const CONNECTION_KEEP_ALIVE_TIME = 5 * 1000 ' 5 seconds [ms]
 Private Const RECONNECTION_SLEEP_TIME = 1 * 1000 ' 1 second [ms]
 Private Const DEFAULT_UPLOAD_SPEED As Single = 16 ' [kbps]
 Private Const DEFAULT_DATA_SIZE = 65536 ' 64 kilobytes
 ''' <summary>
 ''' compute_server_files_count divides this by the transmission time of one file, so the ring holds
 ''' enough files for about this many seconds of stream.
 ''' </summary>
 Private Const SERVER_FILES_DURATION = 10 * 32 ' 10 files with the 16 [kbps] default speed and 64 kilobytes data size
 ''' <summary>
 ''' Lower bound for the ring size; 16 already satisfies the rule that the count minus one divides
 ''' by 3.
 ''' </summary>
 Private Const SERVER_FILE_MIN = 16

 Public Enum ConnectionStatus
   NOT_CONNECTED
   CONNECTING
   CONNECTED
 End Enum

 Public Enum UploadEvents
  CONNECTING
  CONNECTED
  CONNECTION_LOST
  QUEUE ' x : pagenum
  READY
  SENDING_FILE ' x : pagenum and file name
  DISCONNECTED
 End Enum

 Public Const MAX_QUEUED_PAGES = 5

 Public Shared Trace_obj As New TraceSwitch("CUpload", "CUpload")

 Private mDirectory_str As String
 ''' <summary>
 ''' The connect loops run while attempts &lt;= limit, so 0 allows one attempt and -1, the lowest
 ''' accepted value, allows none.
 ''' </summary>
 Private mMaxConnectRetries_int, mMaxReconnectRetries_int As Integer
 Private mEncryptionKey_str As String
 Private mStreams_obj As Collection

 Private mPingUrl_str As String
 Private mCompCode_str As String

 Private mTitle_str As String
 Private mUploadSpeed_sng As Single
 Private mDataSize_int As Integer
 ''' <summary>
 ''' 0 means no error; set_error stores -1 unless another code is passed.
 ''' </summary>
 Private mError_int As Integer
 Private mError_str As String
 ''' <summary>
 ''' Ring size: page numbers wrap onto this many remote files. Fixed by Connect for the whole
 ''' connection.
 ''' </summary>
 Private mServerFilesCount_int As Integer
 ''' <summary>
 ''' Quitting and cancel-pending both set together stop the send loop and the connect and reconnect
 ''' retry loops.
 ''' </summary>
 Private mConnecting_bool, mConnected_bool, mQuitting_bool, mCancel_pending_transfers_bool As Boolean
 Private mAuxThreadRunning_bool As Boolean
 ''' <summary>
 ''' Last page number handed out, filler pages included, so real pages are numbered after the
 ''' fillers.
 ''' </summary>
 Private mQueuedPagesCount_int As Integer
 Private mStatsTotalTransfered_lng As Long
 Private mStatsTotalUnpacked_lng As Long
 Private mStatsAverageSpeed_obj As New CMovingAverage
 Private mQueuedPages_obj As New Queue
 Private mFtp_obj As New CFtp

 Public Sub New()
  reset_global_state()
  mMaxConnectRetries_int = 0
  mMaxReconnectRetries_int = 0
  mUploadSpeed_sng = DEFAULT_UPLOAD_SPEED
  mDataSize_int = DEFAULT_DATA_SIZE
  mDirectory_str = ""
  mEncryptionKey_str = ""
  mTitle_str = ""
  mPingUrl_str = ""
  mCompCode_str = ""
  mError_str = ""
 End Sub

 ''' <summary>
 ''' Because mQueuedPagesCount_int returns to 0, the next Queue call after a Connect queues filler
 ''' pages again and numbering restarts at 1.
 ''' </summary>
 Private Sub reset_global_state()
  mFtp_obj.Host = Nothing
  mFtp_obj.Passive = False
  mFtp_obj.Timeout = 0
  mDirectory_str = "/"
  mServerFilesCount_int = 0
  mError_int = 0
  mError_str = ""
  mAuxThreadRunning_bool = False
  mQueuedPagesCount_int = 0
  mStatsTotalUnpacked_lng = 0
  mStatsTotalTransfered_lng = 0
  mStatsAverageSpeed_obj.Clear()
  SyncLock mQueuedPages_obj
   mQueuedPages_obj.Clear()
  End SyncLock
  reset_connection_state()
 End Sub

 Private Sub reset_connection_state()
  mConnected_bool = False
  mQuitting_bool = False
  mCancel_pending_transfers_bool = False
 End Sub

 Public ReadOnly Property ErrorCode() As Integer
  Get
   Return mError_int
  End Get
 End Property

 Public ReadOnly Property ErrorStr() As String
  Get
   ' Returns an empty string whenever the code is 0, even if a message was stored.
   Return IIf(mError_int <> 0, mError_str, "")
  End Get
 End Property

 Public Property MaxConnectRetries() As Integer
  Get
   Return mMaxConnectRetries_int
  End Get
  Set(ByVal retries_int As Integer)
   ' Values below -1 are clamped to -1.
   mMaxConnectRetries_int = IIf(retries_int >= -1, retries_int, -1)
  End Set
 End Property
 Public Property MaxReconnectRetries() As Integer
  Get
   Return mMaxReconnectRetries_int
  End Get
  Set(ByVal retries_int As Integer)
   mMaxReconnectRetries_int = IIf(retries_int >= -1, retries_int, -1)
  End Set
 End Property

 Public Property Title() As String
  Get
   Return mTitle_str
  End Get
  Set(ByVal str As String)
   mTitle_str = str
  End Set
 End Property
 Public Property UploadSpeed() As Single
  Get
   Return mUploadSpeed_sng
  End Get
  Set(ByVal speed_sng As Single)
   ' Out-of-range speeds fall back to 32, not DEFAULT_UPLOAD_SPEED. The data size follows the
   ' accepted speed, so set this before Connect, which sizes the ring from both, and before
   ' queueing, since queue_page rejects data pages larger than mDataSize_int.
   mUploadSpeed_sng = IIf(speed_sng >= 1 And speed_sng <= 9999, speed_sng, 32)
   mDataSize_int = CStreamPage.MaxDataLength(mUploadSpeed_sng)
  End Set
 End Property
 Public ReadOnly Property DataSize() As Integer
  Get
   Return mDataSize_int
  End Get
 End Property
 Public Property EncryptionKey() As String
  Get
   Return mEncryptionKey_str
  End Get
  Set(ByVal str As String)
   ' The key is trimmed and cut to its maximum length. An empty key marks the index as unencrypted.
   str = str.Trim
   If Len(str) > CStreamPage.MAX_KEY_LENGTH Then
    str = Left(str, CStreamPage.MAX_KEY_LENGTH)
   End If
   mEncryptionKey_str = str
  End Set
 End Property
 Public Property Streams() As Collection
  Get
   Return mStreams_obj
  End Get
  Set(ByVal obj As Collection)
   mStreams_obj = obj
  End Set
 End Property
 Public Property PingUrl() As String
  Get
   Return mPingUrl_str
  End Get
  Set(ByVal str As String)
   mPingUrl_str = str
  End Set
 End Property
 Public Property CompCode() As String
  Get
   Return mCompCode_str
  End Get
  Set(ByVal str As String)
   mCompCode_str = str
  End Set
 End Property
 Public ReadOnly Property QueueCount() As Integer
  Get
   Return mQueuedPages_obj.Count
  End Get
 End Property

 Public ReadOnly Property StatsTotalTransfered_lng() As Long
  Get
   ' Bytes to kilobytes.
   Return mStatsTotalTransfered_lng / 1024
  End Get
 End Property
 Public ReadOnly Property StatsAverageSpeed() As Single
  Get
   Return average_speed(0)
  End Get
 End Property
 Private ReadOnly Property average_speed(ByVal count_int As Integer) As Single
  Get
   Dim averageSpeed_sng As Single = 0

   ' Returns 0 until at least half the window is filled, for example 8 of 16 samples. Samples are
   ' unpacked bytes per second, and * 8 / 1024 converts them to kbps, the unit of UploadSpeed.
   If mStatsAverageSpeed_obj.Count >= mStatsAverageSpeed_obj.MovingAverageCount / 2 Then
    averageSpeed_sng = Math.Round(mStatsAverageSpeed_obj.MovingAverage(count_int) * 8 / 1024, 2)
   End If

   Return averageSpeed_sng
  End Get
 End Property

 Public ReadOnly Property Status() As ConnectionStatus
  Get
   ' CONNECTING takes precedence, and reconnect sets it too while it works.
   Return IIf(mConnecting_bool, ConnectionStatus.CONNECTING, IIf(mConnected_bool, ConnectionStatus.CONNECTED, ConnectionStatus.NOT_CONNECTED))
  End Get
 End Property

 Public Function Connect(ByVal host_struct As CFtp.HostInfo, _
                         ByVal passive_bool As Boolean, _
                         ByVal timeout_int As Integer, _
                         ByVal dir_str As String) As Boolean

  Dim result_bool As Boolean = False
  Dim attempt_count_int As Integer = 0

  ' Raised before the error is cleared and state is reset.
  raise_upload_event(UploadEvents.CONNECTING, host_struct.hostname_str)
  clear_error()
  reset_global_state()

  mFtp_obj.Host = host_struct
  mFtp_obj.Passive = passive_bool
  mFtp_obj.Timeout = timeout_int
  mDirectory_str = dir_str

  ' The moving-average window is as long as the ring.
  mServerFilesCount_int = compute_server_files_count(mDataSize_int, mUploadSpeed_sng)
  mStatsAverageSpeed_obj.MovingAverageCount = mServerFilesCount_int

  mConnecting_bool = True

  ' Stops on success, when the retry limit is passed, or when a cancelling Quit is in progress.
  While Not result_bool And attempt_count_int <= mMaxConnectRetries_int And Not (mQuitting_bool And mCancel_pending_transfers_bool)
   result_bool = mFtp_obj.ftp_connect
   attempt_count_int += 1
   If Not result_bool Then
    Thread.Sleep(RECONNECTION_SLEEP_TIME)
    ' Keeps the calling thread's message loop running during the retry wait.
    Application.DoEvents()
   End If
  End While

  If result_bool Then
   result_bool = mFtp_obj.ftp_cwd(mDirectory_str)
   If Not result_bool Then ' directory doesn't exist
    result_bool = mFtp_obj.ftp_mkdir(mDirectory_str)
    If result_bool Then
     result_bool = mFtp_obj.ftp_cwd(mDirectory_str)
    End If
   End If

   If result_bool Then
    ' The end index with LAST_PAGE_TOKEN must upload (size > 0). This first call also builds
    ' send_index's index object from the current title, streams, key and ring size.
    result_bool = send_index(-1) > 0

    If result_bool Then
     mFtp_obj.ftp_del(CStreamIndex.INDEX_FILE_NAME) ' do not check for errors with ftp_del() because the file could not exist
    End If
   End If

   If result_bool Then
    result_bool = mFtp_obj.ftp_transfermode(EnterpriseDT.Net.Ftp.FTPTransferType.BINARY)
   End If

   If Not result_bool Then
    ' The error is saved and restored around ftp_quit, so the reported error stays the one that
    ' made the connection fail.
    Dim errorStr_str As String = mError_str
    Dim errorInt_int As Integer = mError_int
    mFtp_obj.ftp_quit()
    mError_str = errorStr_str
    mError_int = errorInt_int
   End If
  End If

  mConnecting_bool = False
  mConnected_bool = result_bool

  ' On failure DISCONNECTED carries the error text.
  raise_upload_event(IIf(result_bool, UploadEvents.CONNECTED, UploadEvents.DISCONNECTED), mError_str)
  Return result_bool
 End Function
 ''' <summary>
 ''' Always returns True. Without cancelling, pending pages and a final ENDPAGE are sent before the
 ''' thread ends; with cancelling, the thread leaves before the next page. The FTP session stays
 ''' open until Close.
 ''' </summary>
 Public Function Quit(ByVal cancel_pending_transfers_bool As Boolean) As Boolean
  Dim result_bool As Boolean = False

  clear_error()

  ' if we are not running a random server transfer and there are pending files
  If Not cancel_pending_transfers_bool Then

   ' queue a page with the END marker
   Dim pageU_obj As New CStreamPage
   pageU_obj.PageType = CStreamPage.PageTypes.ENDPAGE
   ' ENDPAGE is accepted only with zero packed length and gets the next page number like any other
   ' page.
   queue_page(pageU_obj)
  End If

  ' wait until all pending data pages have been transfered
  ' note : the auxiliary thread queues the server index once all the random server transfers have been completed
  If mAuxThreadRunning_bool Then
   ' send_pages checks these flags. Without cancel it leaves only once the queue is empty.
   mQuitting_bool = True
   mCancel_pending_transfers_bool = cancel_pending_transfers_bool

   While mAuxThreadRunning_bool ' for all the pending file to be transfered
    Thread.Sleep(AUX_THREAD_SLEEPING_TIME)
    Application.DoEvents()
   End While

  End If

  mConnected_bool = False
  result_bool = True

  Return result_bool
 End Function
 Public Sub Close()
  mFtp_obj.ftp_quit()
  raise_upload_event(UploadEvents.DISCONNECTED, "")
 End Sub
 Public Function Queue(ByVal page_obj As CStreamPage) As Boolean
  Dim result_bool As Boolean = True
  Dim i_int, index_count_int As Integer

  clear_error()

  If mConnecting_bool Or mConnected_bool Then
   ' if the queue is empty
   If mQueuedPagesCount_int = 0 Then

    ' queue filler pages
    index_count_int = Int((mServerFilesCount_int - 1) * 2 / 3)
    For i_int = 1 To index_count_int
     Dim pageU_obj As New CStreamPage
     pageU_obj.PageType = CStreamPage.PageTypes.BEGINPAGE
     result_bool = queue_page(pageU_obj)
     If Not result_bool Then
      Exit For
     End If
    Next
   End If

   ' queue page
   If result_bool Then
    result_bool = queue_page(page_obj)
    ' Raised on the caller's thread.
    raise_upload_event(UploadEvents.QUEUE, page_obj.Pagenum)
   End If
  Else
   set_error("Queue", "not connected")
   result_bool = False
  End If

  If result_bool Then
   If Not mAuxThreadRunning_bool Then
    Dim auxiliary_state_obj As New Thread(AddressOf send_pages)
    auxiliary_state_obj.Name = "CUpload.Auxiliary"
    ' The flag is set before Start, so a second Queue call made before the thread runs does not
    ' start another thread.
    mAuxThreadRunning_bool = True
    auxiliary_state_obj.Start()
   End If
  End If

  Return result_bool
 End Function

 ''' <summary>
 ''' Column 0 of each row holds a local path and column 1 the remote name under trg_dir_str. Column
 ''' 1 also serves as the key in the hash settings, which are uploaded as init.dat so the next call
 ''' can skip unchanged files.
 ''' </summary>
 Public Function UploadChangedFiles(ByVal src_files_str(,) As String, _
                                    ByVal trg_dir_str As String) As Boolean

  Dim files_to_upload_count_int As Integer = 0
  Dim remote_settings_obj, local_settings_obj As CSettings
  Dim result_bool As Boolean = True
  Dim i, j As Integer
  Dim local_path_str, key_str, md5_str As String
  ' One extra row is reserved at the end for init.dat.
  Dim final_files_str(,) As String = New String(UBound(src_files_str, 1) + 1, UBound(src_files_str, 2)) {}

  clear_error()

  For i = 0 To UBound(src_files_str, 1)
   For j = 0 To UBound(src_files_str, 2)
    final_files_str(i, j) = src_files_str(i, j)
   Next
  Next

  ' create, fill and save the SETTINGS object with the hashes of the local files that will be transfered
  local_settings_obj = New CSettings(False)

  result_bool = True

  For i = 0 To UBound(src_files_str, 1)
   local_path_str = src_files_str(i, 0)
   ' Rows with an empty local path are skipped and not counted.
   If Len(local_path_str) <> 0 Then
    md5_str = get_md5_hash(local_path_str)
    If Len(md5_str) <> 0 Then
     files_to_upload_count_int += 1
     key_str = src_files_str(i, 1)
     local_settings_obj.Add(key_str, md5_str)
    Else
     ' A single unreadable file aborts the whole upload, leaving get_md5_hash's error.
     result_bool = False
     Exit For
    End If
   End If
  Next

  If result_bool Then

   Dim remote_path_str As String = Path.GetTempFileName()
   ' If init.dat cannot be fetched (size 0 or less), no file is skipped and every non-empty row is
   ' uploaded.
   Dim size_lng As Long = mFtp_obj.ftp_fget(trg_dir_str & "/init.dat", remote_path_str)
   If size_lng > 0 Then ' file download succeeded
    remote_settings_obj = New CSettings(False)
    remote_settings_obj.Path = remote_path_str
    If remote_settings_obj.Load() Then

     ' for every local file, if there exists a remote file with the same path and the md5 is the same and the size is the same
     ' then do not upload the local file
     For i = 0 To UBound(src_files_str, 1)
      local_path_str = src_files_str(i, 0)
      If Len(local_path_str) <> 0 Then
       key_str = src_files_str(i, 1)
       ' A file is skipped only when both its hash and its remote size match.
       If local_settings_obj(key_str) = remote_settings_obj(key_str) Then ' same md5
        Dim remote_path_file_str As String = trg_dir_str & "/" & src_files_str(i, 1)
        If mFtp_obj.ftp_size(remote_path_file_str) = FileLen(local_path_str) Then ' same size
         ' Blanking the path in the copy marks the row as skipped; src_files_str is left
         ' untouched.
         final_files_str(i, 0) = "" ' do not upload
         files_to_upload_count_int -= 1
        End If
       End If
      End If
     Next
    End If
   End If

   ' init.dat is rewritten only when at least one file changed. Otherwise the call succeeds
   ' without sending anything.
   If files_to_upload_count_int > 0 Then ' there is at least one file to upload
    ' upload the init.dat file too
    local_settings_obj.Path = Path.GetTempFileName()
    result_bool = local_settings_obj.Save()
    If result_bool Then

     final_files_str(UBound(final_files_str, 1), 0) = local_settings_obj.Path
     final_files_str(UBound(final_files_str, 1), 1) = "init.dat"
     files_to_upload_count_int += 1

     result_bool = mFtp_obj.ftp_mput(final_files_str, trg_dir_str)
    Else
     set_error("UploadChangedFiles", "failed to write the local hashes temp file " & local_settings_obj.Path)
    End If
    Try
     Kill(local_settings_obj.Path)
    Catch exc_obj As Exception
     set_error("UploadChangedFiles", "failed to delete the local hashes temp file " & local_settings_obj.Path & " : " & exc_obj.Message)
    End Try

   Else
    result_bool = True
   End If

   Try
    Kill(remote_path_str)
   Catch exc_obj As Exception
    set_error("UploadChangedFiles", "failed to delete the remote hashes temp file " & remote_path_str & " : " & exc_obj.Message)
   End Try

  End If

  Return result_bool
 End Function

 Private Sub clear_error()
  mError_int = 0 : mError_str = ""
 End Sub
 Private Sub set_error(ByVal origin_str As String, _
                       ByVal error_str As String, _
                       Optional ByVal error_int As Integer = -1)
  ' Callers pass no code, so every error here is -1.
  mError_int = error_int
  mError_str = "CUpload." & origin_str & ": " & error_str
 End Sub
 ''' <summary>
 ''' Computes Int(320 / seconds) + 1, raises it to at least 16, then rounds it up so that count - 1
 ''' divides by 3. A 32-second file gives 11, raised to 16, which stays; 17 becomes (Int(16 / 3) +
 ''' 1) * 3 + 1 = 19. Queue's filler count and send_index's index step depend on this divisibility.
 ''' </summary>
 Private Function compute_server_files_count(ByVal data_size_int As Integer, _
                                             ByVal upload_speed_sng As Single) As Integer

  Dim count_int As Integer

  Dim seconds_dbl As Double = Transmission_seconds(data_size_int, upload_speed_sng)
  Dim server_files_count_int As Integer = Int(SERVER_FILES_DURATION / seconds_dbl) + 1

  If server_files_count_int < SERVER_FILE_MIN Then
   server_files_count_int = SERVER_FILE_MIN
  End If

  count_int = server_files_count_int - 1
  If count_int Mod 3 <> 0 Then
   server_files_count_int = (Int((server_files_count_int - 1) / 3) + 1) * 3 + 1
  End If

  Return server_files_count_int
 End Function
 Private Sub raise_upload_event(ByVal id_event_int As UploadEvents, _
                                ByVal text_str As String)
  RaiseEvent UploadEvent(id_event_int, text_str)
 End Sub
 Private Function queue_page(ByVal page_obj As CStreamPage) As Boolean
  Dim result_bool As Boolean = False

  ' accept just full pages with starting marker
  ' and ending or filler pages
  If page_obj.PageType = CStreamPage.PageTypes.DATAPAGE AndAlso page_obj.PackedDataLength > 0 AndAlso page_obj.PackedDataLength <= mDataSize_int OrElse _
    (page_obj.PageType = CStreamPage.PageTypes.BEGINPAGE Or page_obj.PageType = CStreamPage.PageTypes.ENDPAGE) And page_obj.PackedDataLength = 0 Then

   mQueuedPagesCount_int += 1
   With page_obj
    .EncryptionKey = mEncryptionKey_str
    .Pagenum = mQueuedPagesCount_int
    ' Each page names the file of the page after it, so a reader can follow the chain. On a
    ' 16-file ring, page 16 points to 00000001.
    .NextFile = remote_file_name(mQueuedPagesCount_int + 1)
   End With
   SyncLock mQueuedPages_obj
    mQueuedPages_obj.Enqueue(page_obj)
   End SyncLock
   result_bool = True
  Else
   set_error("queue_page", "invalid page length")
  End If

  Return result_bool
 End Function
 ''' <summary>
 ''' Runs on the auxiliary thread until the queue drains during a Quit, a cancel arrives or
 ''' reconnection fails.
 ''' </summary>
 Private Sub send_pages()
  Dim send_index_bool As Boolean = True
  Dim connection_lost_bool As Boolean

  While send_index_bool
   If mQueuedPages_obj.Count > 0 Then

    ' if it is me that originally quit the connection and I am killing the pending transfers
    ' then avoid effectively queueing and sending the next stream page
    If mQuitting_bool And mCancel_pending_transfers_bool Then
     Exit While
    End If

    ' 0 means upload failure, index failure or cancel; in each case the page stays at the head of
    ' the queue.
    Dim data_size_int As Integer = send_page()
    send_index_bool = data_size_int > 0
    If Not send_index_bool Then

     ' if it is me that originally quit the connection and I am killing the pending transfers
     ' then avoid trying to restore the connection even though the sending failed and
     ' thus leave the auxiliary thread gracefully
     If mQuitting_bool And mCancel_pending_transfers_bool Then
      Exit While
     End If

     send_index_bool = reconnect()
     If Not send_index_bool Then
      connection_lost_bool = True
      raise_upload_event(UploadEvents.CONNECTION_LOST, mError_str) ' we give up and leave the auxiliary thread gracefully
      Exit While
     End If

     ' After a successful reconnect the same page is retried, because it was never dequeued.
     send_index_bool = True
    End If

   Else ' queue is empty

    If mQuitting_bool Then
     Exit While
    Else
     Thread.Sleep(AUX_THREAD_SLEEPING_TIME)
     Application.DoEvents()

     ' While idle, the session is kept alive; a failed keep-alive is treated like a lost
     ' connection.
     If Not mFtp_obj.KeepAlive(CONNECTION_KEEP_ALIVE_TIME) Then
      send_index_bool = reconnect()
      If send_index_bool Then
       Continue While
      Else
       connection_lost_bool = True
       raise_upload_event(UploadEvents.CONNECTION_LOST, mError_str) ' we give up and leave the auxiliary thread gracefully
       Exit While
      End If
     End If
    End If

   End If
  End While

  ' Also runs after a cancel, marking the stream as ended; skipped only after a lost connection.
  If Not connection_lost_bool Then
   send_index(-1)
  End If

  ' Releases Quit's polling loop.
  mAuxThreadRunning_bool = False

 End Sub

 Private Function send_page() As Integer
  Dim data_size_int As Integer = 0
  ' Static locals in an instance method persist per instance. This holds the time the previous
  ' page finished.
  Static now_dat As Date
  Dim page_obj As CStreamPage

  SyncLock mQueuedPages_obj
   page_obj = mQueuedPages_obj.Peek
  End SyncLock

  ' Page 1 means numbering restarted after a Connect, so the statistics start again.
  If page_obj.Pagenum = 1 Then
   mStatsTotalUnpacked_lng = 0
   mStatsTotalTransfered_lng = 0
   mStatsAverageSpeed_obj.Clear()
   now_dat = Nothing
  End If

  ' if it is me that originally quit the connection and I do not want to
  ' finish the transfer of the pending files then tell the caller that the
  ' sending failed in order to leave the auxiliary thread gracefully
  If Not (mQuitting_bool And mCancel_pending_transfers_bool) Then

   Dim remote_file_str As String = remote_file_name(page_obj.Pagenum)

   raise_upload_event(UploadEvents.SENDING_FILE, page_obj.Pagenum & ": " & remote_file_str)

   data_size_int = mFtp_obj.ftp_put(page_obj.Buffer, remote_file_str)
   If data_size_int > 0 Then
    ' An index failure turns a successful page upload into 0, so the page is sent again after
    ' reconnecting.
    If send_index(page_obj.Pagenum) = -1 Then
     data_size_int = 0
    End If
   End If

   If data_size_int > 0 Then
    SyncLock mQueuedPages_obj
     mQueuedPages_obj.Dequeue()
    End SyncLock

    mStatsTotalTransfered_lng = mStatsTotalTransfered_lng + data_size_int
    ' Unpacked bytes count only from page mServerFilesCount_int onward.
    If page_obj.Pagenum >= mServerFilesCount_int Then
     mStatsTotalUnpacked_lng = mStatsTotalUnpacked_lng + page_obj.UnpackedDataLength
    End If

    ' Only data pages are paced and sampled; filler and end pages are not delayed.
    If page_obj.PageType = CStreamPage.PageTypes.DATAPAGE Then
     wait_after_page(page_obj, now_dat)

     Dim transfer_seconds_dbl As Double = Now.Subtract(now_dat).TotalSeconds
     ' The interval runs from the previous page's finish and includes the wait, giving bytes per
     ' second.
     Dim speed_sng As Single = page_obj.UnpackedDataLength / transfer_seconds_dbl

     mStatsAverageSpeed_obj.Add(speed_sng)
     Dim stats_speed_sng As Single = Me.StatsAverageSpeed
     If stats_speed_sng > 0 Then
      Dim speed_error_pct_dbl As Double = Math.Abs((mUploadSpeed_sng - stats_speed_sng) / mUploadSpeed_sng)
      ' Within 0.5 percent of the target, for example 16.05 against 16 kbps (about 0.003), Flatten
      ' is called.
      If speed_error_pct_dbl < 0.005 Then
       mStatsAverageSpeed_obj.Flatten()
      End If
     End If
    End If

    ' Every successful page restarts the interval.
    now_dat = Now
   End If
  Else
   data_size_int = 0
  End If

  Return data_size_int
 End Function

 Private Sub wait_after_page(ByRef page_obj As CStreamPage, _
                             ByVal last_time_dat As Date)

  Dim transfer_seconds_dbl As Double = Now.Subtract(last_time_dat).TotalSeconds
  ' Sampled before the current page is added, so the count below excludes this page.
  Dim average_speed_sng As Single = Me.average_speed(0)
  Dim wait_seconds_dbl As Double = 0
  If average_speed_sng > 0 Then
   Dim sum_stats_speed_int As Integer = mStatsAverageSpeed_obj.Count
   ' The speed this page needs for the average over count + 1 samples to equal the target. Target
   ' 16, 4 samples averaging 18 gives 16 * 5 - 18 * 4 = 8 kbps.
   Dim min_speed_sng As Double = mUploadSpeed_sng * (sum_stats_speed_int + 1) - (average_speed_sng * sum_stats_speed_int)
   If min_speed_sng > 0 Then
    Dim minimum_seconds_dbl As Double = Transmission_seconds(page_obj.UnpackedDataLength, min_speed_sng)
    If transfer_seconds_dbl < minimum_seconds_dbl Then
     wait_seconds_dbl = minimum_seconds_dbl - transfer_seconds_dbl
     If wait_seconds_dbl > 2 * 8 Then
      ' The wait is capped at 16 seconds.
      wait_seconds_dbl = 2 * 8
     End If
    Else
     wait_seconds_dbl = 4 ' leave at least 4 seconds between each file
    End If
   Else
    ' A non-positive minimum means the average is far above target, so the maximum wait is used.
    wait_seconds_dbl = 2 * 8
   End If
  Else
   Dim seconds_dbl As Double = Transmission_seconds(page_obj.UnpackedDataLength, mUploadSpeed_sng)
   ' Before the average is usable, the wait pads the interval to the nominal transmission time; if
   ' the interval was already longer, there is no wait.
   wait_seconds_dbl = seconds_dbl - transfer_seconds_dbl
  End If

  If wait_seconds_dbl > 0 Then
   Thread.Sleep(wait_seconds_dbl * 1000)
  End If
 End Sub

 ''' <summary>
 ''' Returns -1 when the index upload failed, 0 when no upload was due, and otherwise the bytes
 ''' sent.
 ''' </summary>
 Private Function send_index(ByVal pagenum_int As Integer) As Integer
  Static index_created_bool As Boolean
  Static index_obj As CStreamIndex = Nothing
  Static ready_bool As Boolean = False
  Dim data_size_int As Integer = 0
  Dim upload_index_bool As Boolean = False

  ' The index object is built once and reused until page 1 marks it for rebuilding on the next
  ' call.
  If Not index_created_bool Then
   index_obj = New CStreamIndex

   With index_obj
    .Encryption = mEncryptionKey_str.Length > 0
    .Title = mTitle_str
    .Speed = mUploadSpeed_sng
    .DataSize = mDataSize_int
    .ServerFilesCount = mServerFilesCount_int
    .Streams = mStreams_obj
    .PingUrl = mPingUrl_str
    .CompCode = mCompCode_str
   End With

   index_created_bool = True
  End If

  ' -1 publishes the end marker, both at Connect and when the thread finishes.
  If pagenum_int = -1 Then
   index_obj.FirstPage = CStreamIndex.LAST_PAGE_TOKEN
   index_obj.FirstPageNumber = 0
   upload_index_bool = True
  ElseIf pagenum_int = 1 Then ' at the beginning of a new upload
   If Not index_obj.IsEmpty Then
    index_created_bool = False
   End If
   ready_bool = False
  ElseIf pagenum_int >= mServerFilesCount_int Then ' start uploading the last valid serverfiles index since the upload
   ' On a 16-file ring the step is 5: page 16 publishes FirstPageNumber 16 - 5 = 11, the first
   ' real page, then page 21 publishes 16.
   If ((pagenum_int - 1) Mod Int((mServerFilesCount_int - 1) / 3)) = 0 Then ' upload the index only once for every detected stream start
    index_obj.FirstPageNumber = Int(pagenum_int - (mServerFilesCount_int - 1) / 3)
    index_obj.FirstPage = remote_file_name(index_obj.FirstPageNumber)
    upload_index_bool = True
   End If
  End If

  If upload_index_bool Then
   data_size_int = mFtp_obj.ftp_put(Encoding.UTF8.GetBytes(index_obj.Xml), CStreamIndex.INDEX_FILE_NAME)
   If data_size_int > 0 Then
    ' READY is raised once, the first time a mid-stream index is uploaded.
    If Not ready_bool AndAlso pagenum_int >= mServerFilesCount_int Then
     raise_upload_event(UploadEvents.READY, "")
     ready_bool = True
    End If
   Else
    data_size_int = -1
   End If
  End If

  Return data_size_int

 End Function
 Private Function remote_file_name(ByVal pagenum_int As Integer) As String
  ' On a 16-file ring, page 16 maps to 00000016 and page 17 to 00000001.
  Dim number_int As Integer = pagenum_int Mod mServerFilesCount_int
  If number_int = 0 Then
   number_int = mServerFilesCount_int
  End If
  Dim file_str As String = Format(number_int, "00000000") & "." & CStreamPage.PAGE_EXTENSION
  Return file_str
 End Function
 ''' <summary>
 ''' Unlike Connect, it neither creates the directory nor uploads an index.
 ''' </summary>
 Private Function reconnect() As Boolean
  Dim result_bool As Boolean = False
  Dim attempt_count_int As Integer = 0

  raise_upload_event(UploadEvents.CONNECTING, "connection was lost")
  clear_error()

  mConnecting_bool = True

  ' Drops the broken session before logging in again.
  mFtp_obj.ftp_quit()
  ' A quit requested meanwhile stays set, so the send loop still ends once the queue is empty.
  mConnected_bool = False

  While Not result_bool And attempt_count_int <= mMaxReconnectRetries_int And Not (mQuitting_bool And mCancel_pending_transfers_bool)
   result_bool = mFtp_obj.ftp_connect
   attempt_count_int += 1
   If Not result_bool Then
    Thread.Sleep(RECONNECTION_SLEEP_TIME)
    Application.DoEvents()
   End If
  End While

  If result_bool Then
   result_bool = mFtp_obj.ftp_cwd(mDirectory_str)
   If result_bool Then
    result_bool = mFtp_obj.ftp_transfermode(EnterpriseDT.Net.Ftp.FTPTransferType.BINARY)
   End If

   If Not result_bool Then
    Dim errorStr_str As String = mError_str
    Dim errorInt_int As Integer = mError_int
    mFtp_obj.ftp_quit()
    mError_str = errorStr_str
    mError_int = errorInt_int
   End If
  End If

  mConnecting_bool = False
  mConnected_bool = result_bool

  raise_upload_event(IIf(result_bool, UploadEvents.CONNECTED, UploadEvents.DISCONNECTED), mError_str)
  Return result_bool
 End Function

 ''' <summary>
 ''' Returns an empty string and sets the error when the file cannot be opened or read.
 ''' </summary>
 Private Function get_md5_hash(ByVal path_str As String) As String
  Dim md5_str As String = ""
  Dim i_int As Integer

  clear_error()

  Try
   Dim file_obj As New FileStream(path_str, FileMode.Open, FileAccess.Read, FileShare.Read)
   Dim cspmd5_obj As New Security.Cryptography.MD5CryptoServiceProvider
   Dim hash_bytes() As Byte = cspmd5_obj.ComputeHash(file_obj)
   file_obj.Close()
   For i_int = 0 To UBound(hash_bytes)
    ' Hex gives uppercase digits, and padding to two digits per byte makes 32 characters for the
    ' 16-byte hash.
    md5_str &= Right("0" & Hex(hash_bytes(i_int)), 2)
   Next
  Catch exc_obj As Exception
   set_error("get_md5_hash", exc_obj.Message)
   md5_str = ""
  End Try

  Return md5_str
 End Function

End Class
