 
''' <summary>
''' Registers a server with a management server over HTTP and keeps that registration refreshed on a
''' timer. Ping resets the period and posts one request synchronously through ping_server. If the
''' reply accepts the connection, Ping starts a System.Threading.Timer whose callback is ping_server
''' itself, repeating at the period the server returned. Each request posts the status and
''' installation codes, and while Status is CONNECTION_REQUEST it also posts the title, encryption,
''' speed and stream descriptions. The reply is a ';'-separated list parsed by get_response_fields,
''' and every run, including timer runs, overwrites ErrorCode, ErrorStr and ConnectionAccepted.
''' </summary>
Friend Class CPing

    '=================================================================

    'global values
    Public Shared Trace_obj As New TraceSwitch("CPing", "CPing")

    'value separator
    Private Const FIELD_SEP As String = ";"

    'ping versioning
    Public Const PING_VERSION As String = "1.0"
    ''' <summary>
    ''' Seconds allowed for a request while no refresh period is known, that is while the period is
    ''' 0.
    ''' </summary>
    Private Const FIRSTPING_TIMEOUT As Integer = 20

    'request fields
    Private Const REQUESTFIELD_ClientPingVersion As String = "cp"
    Private Const REQUESTFIELD_ClientInstallationCode As String = "ci"
    Private Const REQUESTFIELD_ServerInstallationCode As String = "si"
    Private Const REQUESTFIELD_ClientStatus As String = "cs"
    Private Const REQUESTFIELD_ServerURL As String = "su"
    Private Const REQUESTFIELD_ServerTitle As String = "st"
    Private Const REQUESTFIELD_ServerCrypted As String = "sc"
    Private Const REQUESTFIELD_ServerSpeed As String = "ss"
    Private Const REQUESTFIELD_ServerStreams As String = "st"

    'response field positions
    Private Const RESPONSEFIELD_PROTOCOL As Integer = 0
    Private Const RESPONSEFIELD_ACCEPTED As Integer = 1
    Private Const RESPONSEFIELD_PERIOD As Integer = 2
    Private Const RESPONSEFIELD_REDIRECT As Integer = 3
    ''' <summary>
    ''' Minimum number of fields a valid reply must carry; ping_server reads positions 0 to 3 from
    ''' it.
    ''' </summary>
    Private Const RESPONSEFIELDS As Integer = 4


    'error capturing
    '    public members
    Private mError_int As Integer
    Private mError_str As String

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property
    Public ReadOnly Property ErrorStr() As String
        Get
            ' Stays empty while ErrorCode is 0, so callers can test either property.
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property


    '=================================================================

    'class variable mapping

    Private mPingURL_str As String = ""
    Private mServerInstallationCode_str As String
    Private mServerURL_str As String
    Private mServerTitle_str As String
    Private mServerCrypted_bool As Boolean
    Private mServerSpeed_sng As Single
    ''' <summary>
    ''' Holds the CStreamIndex.StreamInfo items posted on a connection request, indexed from 1 as a
    ''' VB Collection; ping_server reads its Count, so it must be set before a ping made in
    ''' CONNECTION_REQUEST status.
    ''' </summary>
    Private mServerStreams_obj As Collection = Nothing
    Private mClientInstallationCode_str As String

    Public Property ClientInstallationCode() As String
        Get
            Return mClientInstallationCode_str
        End Get
        Set(ByVal Value As String)
            mClientInstallationCode_str = Value
        End Set
    End Property

    Public Property ServerURL() As String
        Get
            Return mServerURL_str
        End Get
        Set(ByVal Value As String)
            mServerURL_str = Value
        End Set
    End Property

    Public Property PingURL() As String
        Get
            Return mPingURL_str
        End Get
        Set(ByVal Value As String)
            ' Takes effect on the next request; ping_server also sets it when an accepted reply
            ' carries a redirect.
            mPingURL_str = Value
        End Set
    End Property

    Public Property ServerInstallationCode() As String
        Get
            Return mServerInstallationCode_str
        End Get
        Set(ByVal Value As String)
            mServerInstallationCode_str = Value
        End Set
    End Property

    Public Property ServerTitle() As String
        Get
            Return mServerTitle_str
        End Get
        Set(ByVal Value As String)
            mServerTitle_str = Value
        End Set
    End Property

    Public Property ServerCrypted() As Boolean
        Get
            Return mServerCrypted_bool
        End Get
        Set(ByVal Value As Boolean)
            mServerCrypted_bool = Value
        End Set
    End Property

    Public Property ServerSpeed() As Single
        Get
            Return mServerSpeed_sng
        End Get
        Set(ByVal Value As Single)
            mServerSpeed_sng = Value
        End Set
    End Property

    Public Property ServerStreams() As Collection
        Get
            Return mServerStreams_obj
        End Get
        Set(ByVal Value As Collection)
            mServerStreams_obj = Value
        End Set
    End Property

    '=================================================================
    'current connection status
    Public Enum PING_STATUS
        CONNECTION_FAILED = 0
        CONNECTION_REFUSED = 1
        CONNECTION_REQUEST = 2
        CONNECTED = 3
    End Enum

    ''' <summary>
    ''' Sent as its numeric value in the cs field; only CONNECTION_REQUEST adds the server
    ''' description fields.
    ''' </summary>
    Private mStatus_int As PING_STATUS

    Public Property Status() As PING_STATUS
        Get
            Return mStatus_int
        End Get
        Set(ByVal Value As PING_STATUS)
            mStatus_int = Value
        End Set
    End Property

    '=================================================================
    'server answer

    Private mDueTime_int As Integer
    ''' <summary>
    ''' Refresh period in seconds from the last accepted reply; 0 means none yet, which selects the
    ''' first-ping timeout.
    ''' </summary>
    Private mPeriod_int As Integer = 0
    ''' <summary>
    ''' Set from the accepted field of each valid reply, and cleared when the server answers 404,
    ''' 403 or 401.
    ''' </summary>
    Private mConnectionAccepted_bool As Boolean

    Public ReadOnly Property ConnectionAccepted() As Boolean
        Get
            Return mConnectionAccepted_bool
        End Get
    End Property


    '=================================================================
    'ping loop flags

    Private mQuitting_bool As Boolean = False


    '=================================================================
    'timer used for ping timing
    Private mTimer_obj As New System.Threading.Timer( _
                                        New System.Threading.TimerCallback( _
                                                            AddressOf ping_server), _
                                        Nothing, Threading.Timeout.Infinite, _
                                                 Threading.Timeout.Infinite)
    ''' <summary>
    ''' Tracks whether the timer is running, so timer_enabled calls Change only on a real on/off
    ''' transition.
    ''' </summary>
    Private mTimerEnabled_bool As Boolean = False


    ''' <summary>
    ''' Runs on the caller's thread; later refreshes run in the timer's thread pool callback and
    ''' overwrite the same error and acceptance fields.
    ''' </summary>
    Public Function Ping() As Boolean
        'sends the ping request to the server
        'returns True if successful
        '
        'if the server accepts the connection, the ping is
        '    repeated at the refresh period (seconds) it returned

        timer_enabled = False
        ' Resetting the period makes this request use the first-ping timeout and lets the reply
        ' set a fresh period.
        mPeriod_int = 0
        ping_server(Nothing)
        If mConnectionAccepted_bool Then
            ' The first tick waits one full period because a request was just made; the timer was
            ' turned off above, so enabling it here applies the new period, e.g. period 60 gives
            ' Change(60000, 60000).
            mDueTime_int = mPeriod_int
            timer_enabled = True
        End If
        ' Reflects only the last request made, which after a redirect is the one sent to the new
        ' URL.
        Return mError_int = 0
    End Function
    '=================================================================

    Public Sub StopPing()
        '
        timer_enabled = False
    End Sub
    '=================================================================


    Private Sub ping_server(ByVal state As Object)

        'posts the ping request to the management server,
        '    reads the server's response and parses it

        Dim error_str As String
        Dim status_code As Net.HttpStatusCode
        ' Rows are name/value pairs: rows 0 to 7 hold the fixed fields and rows 8 to 7+MAX_STREAMS
        ' hold one stream each (10 rows with MAX_STREAMS 2); unfilled rows stay Nothing when
        ' Status is not CONNECTION_REQUEST.
        Dim post_fields_str(,) As String
        ' 256-byte buffer (0 to 255) handed to CHttp.PostData; the reply is read back from it.
        Dim temp_byt(255) As Byte
        Dim response_length_int As Integer 'http response length (bytes)
        Dim response_fields_count_int As Integer 'fields found in the response
        Dim response_str() As String 'response fields array
        ' Milliseconds: 20000 on the first request, otherwise the period less 10 seconds, e.g.
        ' period 60 gives 50000; because Period is at least 30, later timeouts are at least 20000.
        Dim timeout_int As Integer 'timeout value (msecs)
        Dim index_int As Integer
        Dim redirect_url_str As String


        ' Each run starts clean, so the error fields describe this request only.
        clear_error()

        error_str = vbNullString

        'timeout: first connection is 20 seconds, then refresh period less 10
        timeout_int = CType(IIf(mPeriod_int = 0, FIRSTPING_TIMEOUT, mPeriod_int - 10), Integer) * 1000

        'post values
        ReDim post_fields_str(7 + MAX_STREAMS, 1)
        'ping version
        post_fields_str(0, 0) = REQUESTFIELD_ClientPingVersion
        post_fields_str(0, 1) = PING_VERSION
        'client installation id
        post_fields_str(1, 0) = REQUESTFIELD_ClientInstallationCode
        post_fields_str(1, 1) = mClientInstallationCode_str
        'server machine installation code
        post_fields_str(2, 0) = REQUESTFIELD_ServerInstallationCode
        post_fields_str(2, 1) = mServerInstallationCode_str
        'server machine URL
        post_fields_str(3, 0) = REQUESTFIELD_ServerURL
        post_fields_str(3, 1) = mServerURL_str
        'client status
        post_fields_str(4, 0) = REQUESTFIELD_ClientStatus
        ' CStr of the enum gives its number, e.g. CONNECTION_REQUEST is sent as 2.
        post_fields_str(4, 1) = CStr(mStatus_int)
        'server fields are sent only for a first-try connection
        If mStatus_int = PING_STATUS.CONNECTION_REQUEST Then
            'server announced title
            post_fields_str(5, 0) = REQUESTFIELD_ServerTitle
            post_fields_str(5, 1) = mServerTitle_str
            'server announced is encrypted
            post_fields_str(6, 0) = REQUESTFIELD_ServerCrypted
            ' Encryption is sent as 1 or 0.
            post_fields_str(6, 1) = CStr(IIf(mServerCrypted_bool, 1, 0))
            'server machine max outbound speed
            post_fields_str(7, 0) = REQUESTFIELD_ServerSpeed
            ' Speed is scaled by 1024 and truncated, e.g. 1.5 is posted as 1536.
            post_fields_str(7, 1) = CStr(Int(mServerSpeed_sng * 1024))
            ' Streams occupy rows 8 onward, so the collection must hold at most MAX_STREAMS items
            ' to fit the array.
            For index_int = 1 To mServerStreams_obj.Count
                'stream information
                post_fields_str(7 + index_int, 0) = REQUESTFIELD_ServerStreams + "(" + CStr(index_int) + ")"
                post_fields_str(7 + index_int, 1) = serialize_streaminfo(mServerStreams_obj.Item(index_int))
            Next index_int
        End If

        'post the server ping request
        response_length_int = CHttp.PostData(mPingURL_str, timeout_int, _
                post_fields_str, temp_byt, error_str, status_code, "", "")

        ' A positive length means a reply body arrived; zero or less is handled in the Else branch
        ' as a failed post.
        If response_length_int > 0 Then

            response_fields_count_int = _
                get_response_fields(temp_byt, response_length_int, response_str)
            ' All four fields must be there: protocol, accepted, period and redirect.
            If response_fields_count_int >= RESPONSEFIELDS Then
                ' Versions are compared as text, so a reply declaring 1.0 or 0.9 passes, while 2.0
                ' fails.
                If response_str(RESPONSEFIELD_PROTOCOL) <= PING_VERSION Then
                    'the connection has been accepted?
                    mConnectionAccepted_bool = Val(response_str(RESPONSEFIELD_ACCEPTED)) = 1
                    If mConnectionAccepted_bool Then
                        redirect_url_str = response_str(RESPONSEFIELD_REDIRECT)
                        ' A redirect is followed only when it names a different URL, which ends
                        ' the recursion once the server returns the current URL or nothing; the
                        ' nested call's reply then sets the period.
                        If Len(redirect_url_str) > 0 And redirect_url_str <> mPingURL_str Then
                            'replace the ping url
                            PingURL = redirect_url_str
                            'perform a ping again immediately
                            ping_server(Nothing)
                        Else
                            'refresh period is expressed in seconds
                            Period = Val(response_str(RESPONSEFIELD_PERIOD))
                        End If
                    Else
                        ' A valid reply that refuses the connection is recorded with code 503.
                        set_error("CHttp.PostData", _
                                  "server has reached the maximum number of connections", 503)
                    End If
                Else
                    set_error("CPing.ping_server()", _
                          "this stream requires a newer version of the program", -1)
                End If
            Else
                set_error("CPing.ping_server()", _
                          "invalid response received from management server", -1)
            End If
        Else
            ' A failed post whose status is still OK is recorded as -1; otherwise the HTTP status
            ' number becomes ErrorCode.
            set_error("CHttp.PostData", error_str, _
                        CType(IIf(status_code <> Net.HttpStatusCode.OK, status_code, -1), Integer))
            'stop pinging
            If status_code = Net.HttpStatusCode.NotFound _
            Or status_code = Net.HttpStatusCode.Forbidden _
            Or status_code = Net.HttpStatusCode.Unauthorized Then
                ' These statuses end the refresh cycle; other failures leave the timer running, so
                ' the next tick retries.
                mConnectionAccepted_bool = False
                timer_enabled = False
            End If
        End If

    End Sub

    '=================================================================

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    '-----------------------------------------------------------------

    Private Sub set_error(ByVal origin_str As String, _
                          ByVal error_str As String, _
                          Optional ByVal error_int As Integer = -1)
        ' The origin is built into the message, giving text such as CPing.CHttp.PostData: followed
        ' by the detail.
        mError_int = error_int
        mError_str = "CPing." + origin_str + ": " + error_str
    End Sub

    '-----------------------------------------------------------------

    Private Property Period() As Integer
        Get
            Return mPeriod_int
        End Get
        Set(ByVal Value As Integer)
            'refresh period is expressed in seconds; the minimum value is 30
            If Value > 0 And Value < 30 Then Value = 30 Else If Value < 0 Then Value = 0
            ' Values from 1 to 29 are raised to 30 and negatives become 0, so 0 still means no
            ' period and a reply of 10 yields 30.
            mPeriod_int = Value
        End Set
    End Property
    '-----------------------------------------------------------------

    Private Property timer_enabled() As Boolean
        Get
            Return mTimerEnabled_bool
        End Get
        Set(ByVal Value As Boolean)
            'duration is expressed in milliseconds, input variable in seconds
            If Value Then
                If Not mTimerEnabled_bool Then
                    ' Change takes milliseconds, while the due time and period are stored in
                    ' seconds.
                    mTimer_obj.Change(mDueTime_int * 1000, mPeriod_int * 1000)
                    mTimerEnabled_bool = True
                End If
            Else
                If mTimerEnabled_bool Then
                    ' An infinite due time and period stop further callbacks; a callback already
                    ' running is not interrupted.
                    mTimer_obj.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
                    mTimerEnabled_bool = False
                End If
            End If
        End Set
    End Property

    '=================================================================

    Private Function get_response_fields(ByVal response_byt() As Byte, _
                                         ByVal response_length_int As Integer, _
                          ByRef out_response_fields_str() As String) _
                                            As Integer

        'splits the response string into its fields
        'fields are separated by FIELD_SEP; an escaped separator is kept

        Dim fields_count_int As Integer = 0
        Dim field_position_int As Integer
        Dim response_str As String

        ' Decodes as ASCII only the bytes actually received.
        response_str = System.Text.Encoding.ASCII.GetString( _
                            response_byt, 0, response_length_int)

        field_position_int = 1
        ' Tabs already in the reply become spaces, so every Tab left afterwards marks a field
        ' boundary.
        response_str = response_str.Replace(vbTab, " ")
        Do
            field_position_int = InStr(field_position_int, response_str, FIELD_SEP)
            If field_position_int > 0 Then
                ' A separator at position 1, or one preceded by a backslash, is not treated as a
                ' boundary, so \; stays inside a field.
                If _
                    field_position_int > 1 _
                    AndAlso _
                    Mid(response_str, field_position_int - 1, 1) <> "\" _
                Then
                    'field character sep found: replace it with a Tab
                    Mid(response_str, field_position_int, 1) = vbTab
                    'count the field number
                    fields_count_int += 1
                End If
                ' The search resumes after the separator just examined; InStr returning 0 ends the
                ' loop.
                field_position_int += 1
            End If
        Loop While field_position_int > 0

        If fields_count_int > 0 Then
            'if any field has been found
            response_str = response_str.Replace("\" & FIELD_SEP, FIELD_SEP)
            ' The fields number one more than the separators, e.g. 1.0;1;60; gives four fields
            ' with an empty redirect, while 1.0;1;60 gives three and ping_server rejects it.
            out_response_fields_str = Split(response_str, vbTab)
            fields_count_int = out_response_fields_str.Length
        Else
            ' With no separator the result is 0 and a one-element array, which ping_server treats
            ' as invalid.
            ReDim out_response_fields_str(0)
        End If

        Return fields_count_int

    End Function


    ''' <summary>
    ''' Joins the media type and the bandwidth times 1024, truncated, with the field separator, e.g.
    ''' audio/vorbis at 128 gives audio/vorbis;131072.
    ''' </summary>
    Private Function serialize_streaminfo(ByVal stream_struct As CStreamIndex.StreamInfo) As String

        'converts a stream info struct into a string

        Return stream_struct.media_type_str + FIELD_SEP + CStr(Int(stream_struct.bandwidth_sng * 1024))

    End Function

End Class
