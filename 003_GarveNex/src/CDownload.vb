Imports System.Net
Imports System.Threading

''' <summary>
''' Reads a broadcast from a web site, the reading counterpart of the broadcaster's CUpload.
''' Connect reads index.xml; a background reader then follows the ring of page files from the
''' index's page, by the next file name in each page header, and hands each data page on through
''' PAGE_RECEIVED and GetPage. It ends with DISCONNECTED at an END page, an END index, a failure,
''' or Quit.
''' </summary>
Friend Class CDownload

    Public Structure HostInfo
        Dim hostname_str As String
        Dim usr_str As String
        Dim pwd_str As String
        Dim index_url_str As String
    End Structure

    Public Enum DownloadEvents
        CONNECTING
        CONNECTED
        DISCONNECTED
        RECEIVING_DATA
        CONNECTION_TIMEOUT
        PAGE_RECEIVED
    End Enum

    Public Event DownloadEvent(ByVal id_event_int As DownloadEvents, ByVal text_str As String)

    Public Shared Trace_obj As New TraceSwitch("CDownload", "CDownload")

    Private Const POLL_TIME As Integer = 500          ' [ms] before a slot or the index is read again
    Private Const INDEX_CHECK_POLLS As Integer = 8    ' polls of a slot between two index reads

    Private mHost_struct As HostInfo
    Private mTimeout_int As Integer
    Private mMaxDownloadRetries_int As Integer = 0
    Private mEncryptionKey_str As String = ""
    Private mIndex_obj As New CStreamIndex
    Private mPage_obj As CStreamPage
    Private mQuitting_bool As Boolean
    Private mEnded_int As Integer                     ' 1 once DISCONNECTED has been raised
    Private mStatsTotalTransfered_lng As Long
    Private mStatsAverageSpeed_obj As New CMovingAverage

    Public Property MaxDownloadRetries() As Integer
        Get
            Return mMaxDownloadRetries_int
        End Get
        Set(ByVal value As Integer)
            mMaxDownloadRetries_int = value
        End Set
    End Property

    Public Property EncryptionKey() As String
        Get
            Return mEncryptionKey_str
        End Get
        Set(ByVal value As String)
            mEncryptionKey_str = Trim(value)
        End Set
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return mIndex_obj.Title
        End Get
    End Property

    Public ReadOnly Property PingUrl() As String
        Get
            Return mIndex_obj.PingUrl
        End Get
    End Property

    Public ReadOnly Property ServerInstallationCode() As String
        Get
            Return mIndex_obj.CompCode
        End Get
    End Property

    ''' <summary>The broadcast's speed in kbps, from the index.</summary>
    Public ReadOnly Property DownloadSpeed() As Single
        Get
            Return mIndex_obj.Speed
        End Get
    End Property

    Public ReadOnly Property Encryption() As Boolean
        Get
            Return mIndex_obj.Encryption
        End Get
    End Property

    ''' <summary>The stream infos of the index, keyed by media type.</summary>
    Public ReadOnly Property Streams() As Collection
        Get
            Return mIndex_obj.Streams
        End Get
    End Property

    ''' <summary>Kilobytes of pages received, counted as CUpload counts the bytes it sends.</summary>
    Public ReadOnly Property StatsTotalTransfered_lng() As Long
        Get
            Return mStatsTotalTransfered_lng / 1024
        End Get
    End Property

    ''' <summary>
    ''' kbps over the last ring of data pages that the reader waited for, as CUpload averages
    ''' them; 0 until half of that window has been received.
    ''' </summary>
    Public ReadOnly Property StatsAverageSpeed() As Single
        Get
            If mStatsAverageSpeed_obj.Count >= mStatsAverageSpeed_obj.MovingAverageCount / 2 Then
                Return Math.Round(mStatsAverageSpeed_obj.MovingAverage(0) * 8 / 1024, 2)
            End If
            Return 0
        End Get
    End Property

    ''' <summary>The data page that the last PAGE_RECEIVED announced.</summary>
    Public Function GetPage() As CStreamPage
        Return mPage_obj
    End Function

    ''' <summary>
    ''' Reads and checks index.xml, trying MaxDownloadRetries more times while the broadcast is
    ''' not up yet, then starts the reader. False, with DISCONNECTED and its reason, when no
    ''' stream is there.
    ''' </summary>
    Public Function Connect(ByVal host_struct As HostInfo, ByVal timeout_int As Integer) As Boolean
        Dim error_str As String = ""
        Dim attempt_int As Integer

        mHost_struct = host_struct
        mTimeout_int = timeout_int
        mQuitting_bool = False
        mEnded_int = 0
        mStatsTotalTransfered_lng = 0
        mStatsAverageSpeed_obj.Clear()
        RaiseEvent DownloadEvent(DownloadEvents.CONNECTING, host_struct.hostname_str)

        For attempt_int = 0 To mMaxDownloadRetries_int
            If attempt_int > 0 Then Thread.Sleep(2 * POLL_TIME)
            If read_index(error_str) Then
                If mIndex_obj.FirstPage = CStreamIndex.LAST_PAGE_TOKEN Then
                    error_str = "the broadcast has ended"
                Else
                    mStatsAverageSpeed_obj.MovingAverageCount = mIndex_obj.ServerFilesCount
                    RaiseEvent DownloadEvent(DownloadEvents.CONNECTED, "")
                    With New Thread(AddressOf read_pages)
                        .IsBackground = True
                        .Name = "CDownload.Reader"
                        .Start()
                    End With
                    Return True
                End If
            End If
        Next

        end_download(error_str)
        Return False
    End Function

    ''' <summary>Stops the reader without waiting for it and raises DISCONNECTED.</summary>
    Public Sub Quit()
        mQuitting_bool = True
        end_download("")
    End Sub

    Private Sub end_download(ByVal reason_str As String)
        ' Only the first of Quit and the reader reports the end.
        If Interlocked.Exchange(mEnded_int, 1) = 0 Then
            RaiseEvent DownloadEvent(DownloadEvents.DISCONNECTED, reason_str)
        End If
    End Sub

    Private Function get_file(ByVal url_str As String, ByVal size_int As Integer, ByRef out_data_byt() As Byte, ByRef out_error_str As String) As Boolean
        Dim buffer_byt(size_int - 1) As Byte
        Dim http_status As HttpStatusCode
        Dim length_int As Integer

        length_int = CHttp.GetData(url_str, mTimeout_int, buffer_byt, out_error_str, http_status, mHost_struct.usr_str, mHost_struct.pwd_str)
        If length_int > 0 Then
            ReDim Preserve buffer_byt(length_int - 1)
            out_data_byt = buffer_byt
        End If
        Return length_int > 0
    End Function

    Private Function read_index(ByRef out_error_str As String) As Boolean
        Dim data_byt() As Byte = Nothing
        Dim index_obj As New CStreamIndex

        If get_file(mHost_struct.index_url_str, CStreamIndex.MAX_INDEX_FILE_LENGTH, data_byt, out_error_str) Then
            index_obj.Xml = Text.Encoding.UTF8.GetString(data_byt)
            If index_obj.ErrorCode = 0 Then
                mIndex_obj = index_obj
                Return True
            End If
            out_error_str = "invalid index: " & index_obj.ErrorStr
        End If
        Return False
    End Function

    ''' <summary>
    ''' The reader. A slot that still holds an older page is read again until the broadcaster
    ''' has written it; a newer page means the ring has overrun the reader, which then starts
    ''' again from a fresh index.
    ''' </summary>
    Private Sub read_pages()
        Dim base_url_str As String = Left(mHost_struct.index_url_str, InStrRev(mHost_struct.index_url_str, "/"))
        Dim file_str As String = mIndex_obj.FirstPage
        Dim pagenum_int As Integer = mIndex_obj.FirstPageNumber
        Dim page_size_int As Integer = CStreamPage.PageLength(mIndex_obj.DataSize)
        Dim failures_int As Integer = 0
        Dim polls_int As Integer = 0
        Dim last_page_dat As Date                         ' the last data page that the reader waited for
        Dim error_str As String = ""

        Do Until mQuitting_bool
            Dim data_byt() As Byte = Nothing
            Dim page_obj As New CStreamPage With {.EncryptionKey = mEncryptionKey_str}
            Dim wait_bool As Boolean = False

            If Not get_file(base_url_str & file_str, page_size_int, data_byt, error_str) Then
                wait_bool = True
            Else
                page_obj.Buffer = data_byt
                If page_obj.ErrorCode <> 0 Then
                    ' a page being written, or a page under another session key
                    error_str = "invalid page " & file_str & ": " & page_obj.ErrorStr
                    wait_bool = True
                ElseIf page_obj.PageType = CStreamPage.PageTypes.ENDPAGE Then
                    ' an END page carries no page number
                    error_str = "end of broadcast"
                    Exit Do
                ElseIf page_obj.Pagenum < pagenum_int Then
                    error_str = ""
                    failures_int = 0
                    wait_bool = True
                ElseIf page_obj.Pagenum > pagenum_int Then
                    RaiseEvent DownloadEvent(DownloadEvents.CONNECTION_TIMEOUT, "page " & pagenum_int & " overwritten")
                    ' a failed index read is tried again with the overwritten page, after the pause
                    error_str = ""
                    If read_index(error_str) Then
                        If mIndex_obj.FirstPage = CStreamIndex.LAST_PAGE_TOKEN Then
                            error_str = "end of broadcast"
                            Exit Do
                        End If
                        failures_int = 0
                        last_page_dat = Nothing                   ' the pages behind the new index are a backlog
                        file_str = mIndex_obj.FirstPage
                        pagenum_int = mIndex_obj.FirstPageNumber
                    End If
                    wait_bool = True
                Else
                    failures_int = 0
                    mStatsTotalTransfered_lng += data_byt.Length
                    If page_obj.PageType = CStreamPage.PageTypes.DATAPAGE Then
                        ' Pages come at the broadcast's pace only once the reader waits for them: the
                        ' backlog behind the index comes at once and is left out of the speed.
                        If polls_int > 0 AndAlso last_page_dat <> Nothing Then mStatsAverageSpeed_obj.Add(page_obj.UnpackedDataLength / Math.Max(0.001, Now.Subtract(last_page_dat).TotalSeconds))
                        last_page_dat = If(polls_int > 0, Now, Nothing)
                        mPage_obj = page_obj
                        RaiseEvent DownloadEvent(DownloadEvents.PAGE_RECEIVED, CStr(pagenum_int))
                        RaiseEvent DownloadEvent(DownloadEvents.RECEIVING_DATA, CStr(pagenum_int))
                    End If
                    file_str = Trim(page_obj.NextFile)
                    pagenum_int += 1
                    polls_int = 0
                End If
            End If

            If wait_bool Then
                If Len(error_str) > 0 Then
                    failures_int += 1
                    If failures_int > mMaxDownloadRetries_int Then Exit Do
                End If
                ' while the reader waits, the index tells whether the broadcast has ended
                polls_int += 1
                If polls_int Mod INDEX_CHECK_POLLS = 0 Then
                    Dim index_error_str As String = ""
                    If read_index(index_error_str) AndAlso mIndex_obj.FirstPage = CStreamIndex.LAST_PAGE_TOKEN Then
                        error_str = "end of broadcast"
                        Exit Do
                    End If
                End If
                Thread.Sleep(POLL_TIME)
            End If
        Loop

        If Not mQuitting_bool Then end_download(error_str)
    End Sub

End Class
