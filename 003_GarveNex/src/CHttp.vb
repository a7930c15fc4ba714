Option Strict On
Imports System.Net
Imports System.IO
Imports System.Web

''' <summary>
''' Static helpers for HTTP GET and POST that report failures through out parameters and a zero
''' return value rather than by throwing.
''' </summary>
Friend Class CHttp
    '-------------------------------------
    ' Class for HTTP requests
    ' Public:
    '       GetData
    '       PostData
    '-------------------------------------

    Public Shared Trace_obj As New TraceSwitch("CHttp", "CHttp")

    ''' <summary>
    ''' Returns the number of bytes stored in out_buffer_byt, never more than its length, and leaves
    ''' any further body bytes unread. On any failure it returns 0 with out_error_str set, and the
    ''' buffer may still hold part of the data.
    ''' </summary>
    Public Shared Function GetData(url_str As String, timeout_int As Integer, out_buffer_byt() As Byte, ByRef out_error_str As String, ByRef out_http_error_int As HttpStatusCode, Optional credential_usr_str As String = "", Optional credential_passwd_str As String = "") As Integer
        '------------------------------------------------------------------------
        ' Performs HTTP GET with authentication and returns received bytes
        ' Parameters: url_str:          URL
        '             timeout_int:      connection time out
        '             out_buffer_byt:   out. received data
        '             out_error_str:    out. error message
        '             out_http_error_int: out. HTTP status code
        '             credential_usr_str:    user name for basic authentication (optional)
        '             credential_passwd_str: password for basic authentication (optional)
        ' Returns:    Data length
        '             0 = error, out error message
        '----------------------------------


        Dim http_resp As HttpWebResponse = Nothing
        Dim http_str As Stream
        Dim ret_int As Integer
        Dim len_int, tot_int, req_int As Integer

        ' Outputs are reset first so a caller never sees values from an earlier call. The status
        ' stays OK unless a WebException changes it.
        GetData = 0
        out_error_str = ""
        out_http_error_int = HttpStatusCode.OK
        Try

            Dim http_req As HttpWebRequest


            http_req = CType(WebRequest.Create(url_str), HttpWebRequest)
            With http_req
                'basic authentication
                If Len(credential_usr_str) > 0 Then
                    .Credentials = New System.Net.NetworkCredential(credential_usr_str, credential_passwd_str)
                End If
                .KeepAlive = True
                .Pipelined = True
                .Timeout = timeout_int ' time-out in milliseconds

                http_resp = CType(.GetResponse, HttpWebResponse)

                http_str = http_resp.GetResponseStream
                tot_int = 0
                len_int = out_buffer_byt.Length
                ' A Read returning 0 marks the end of the body. The loop also stops once the
                ' buffer is full.
                Do
                    ' Asks for at most 1024 bytes and never past the buffer end. With a 2500-byte
                    ' buffer the reads are 1024, 1024 and 452. A zero-length buffer asks for 0,
                    ' gets 0 and ends as "no data".
                    req_int = CInt(IIf((tot_int + 1024) <= len_int, 1024, len_int - tot_int))
                    ret_int = http_str.Read(out_buffer_byt, tot_int, req_int)
                    tot_int += ret_int
                Loop While ret_int > 0 And tot_int < len_int

                If tot_int > 0 Then
                    GetData = tot_int
                Else
                    out_error_str = "no data: " & url_str
                End If

            End With

        Catch e As WebException
            out_error_str = e.Message & " at " & url_str
            ' extract the status code
            If e.Response IsNot Nothing Then
                ' A WebException that carries a response is an HTTP error status such as 404.
                ' Without a response (timeout, name resolution, refused connection) there is no
                ' status, and Unused marks that. The response is closed below like any other.
                out_http_error_int = CType(e.Response, HttpWebResponse).StatusCode
                http_resp = CType(e.Response, HttpWebResponse)
            Else
                out_http_error_int = HttpStatusCode.Unused
            End If
        Catch e As Exception
            ' Other exceptions leave out_http_error_int at OK, so callers must test the return
            ' value, not only the status.
            out_error_str = e.Message & " at " & url_str
        End Try

        ' Runs on every path. Closing the response also releases its stream, and any failure while
        ' closing is ignored.
        If http_resp IsNot Nothing Then Try : http_resp.Close() : Catch : End Try

    End Function

    ''' <summary>
    ''' posted_fields_str is indexed as (row, 0) = name and (row, 1) = value. Buffer, return and
    ''' status rules are the same as in GetData.
    ''' </summary>
    Public Shared Function PostData(url_str As String, timeout_int As Integer, posted_fields_str(,) As String, out_buffer_byt() As Byte, ByRef out_error_str As String, ByRef out_http_error_int As HttpStatusCode, Optional credential_usr_str As String = "", Optional credential_passwd_str As String = "") As Integer
        '------------------------------------------------------------------------
        ' Performs HTTP POST with authentication and returns received bytes
        ' Parameters: url_str:          URL
        '             timeout_int:      connection time out
        '             posted_fields_str:array of name, value pairs
        '             out_buffer_byt    out. received data
        '             out_error_str:    out. error message
        '             out_http_error_int: out. HTTP status code
        '             credential_usr_str   :user name for basic authentication (optional)
        '             credential_passwd_str:password for basic authentication (optional)
        ' Returns:    Data length,
        '             0 = error, out error message
        '----------------------------------


        Dim outstream As Stream
        Dim http_resp As HttpWebResponse = Nothing, http_str As Stream
        Dim out_data_str As String, arr() As Byte
        Dim ret_int, len_int, tot_int, req_int As Integer
        Dim idx_int As Integer

        PostData = 0
        out_error_str = ""
        out_http_error_int = HttpStatusCode.OK
        ' build posted data string
        out_data_str = ""
        ' Rows whose name is Nothing or empty are skipped. An array with no rows gives UBound -1
        ' and no iterations. Example: {{"a","1"},{"b","x y"}} builds "a=1&b=x+y&".
        For idx_int = 0 To UBound(posted_fields_str, 1)
            If posted_fields_str(idx_int, 0) IsNot Nothing AndAlso posted_fields_str(idx_int, 0).Length > 0 Then
                out_data_str &= HttpUtility.UrlEncode(posted_fields_str(idx_int, 0)) & "=" & HttpUtility.UrlEncode(posted_fields_str(idx_int, 1)) & "&"
            End If
        Next
        ' With no usable field no request is sent, and Unused marks that no HTTP exchange took
        ' place.
        If Len(out_data_str) = 0 Then
            out_http_error_int = HttpStatusCode.Unused
            out_error_str = "no form fields"
        Else
            http_resp = Nothing
            ' Drops the trailing "&" that every appended pair leaves behind.
            out_data_str = Left$(out_data_str, Len(out_data_str) - 1)
            ' ASCII is sufficient because UrlEncode output contains only ASCII characters.
            arr = System.Text.Encoding.ASCII.GetBytes(out_data_str)
            Try
                Dim http_req As HttpWebRequest
                http_req = CType(WebRequest.Create(url_str), HttpWebRequest)
                With http_req
                    'basic authentication
                    If Len(credential_usr_str) > 0 Then
                        .Credentials = New System.Net.NetworkCredential(credential_usr_str, credential_passwd_str)
                    End If

                    .KeepAlive = False
                    .Pipelined = False
                    .Timeout = timeout_int ' time-out in milliseconds
                    .Method = "POST"
                    'set the content type
                    .ContentType = "application/x-www-form-urlencoded"
                    'get the stream
                    .ContentLength = arr.Length
                    ' ContentLength must be set before the request stream is opened and must equal
                    ' the number of bytes written.
                    outstream = .GetRequestStream
                    'write the data
                    outstream.Write(arr, 0, arr.Length)
                    ' The body stream must be closed before GetResponse so the request is
                    ' complete.
                    outstream.Close()

                    http_resp = CType(.GetResponse, HttpWebResponse)
                    http_str = http_resp.GetResponseStream
                    tot_int = 0
                    len_int = out_buffer_byt.Length
                    Do
                        req_int = CInt(IIf((tot_int + 1024) <= len_int, 1024, len_int - tot_int))
                        ret_int = http_str.Read(out_buffer_byt, tot_int, req_int)
                        tot_int += ret_int
                    Loop While ret_int > 0 And tot_int < len_int

                    If tot_int > 0 Then
                        PostData = tot_int
                    Else
                        out_error_str = "no data: " & url_str
                    End If

                End With


            Catch e As WebException
                out_error_str = e.Message & " at " & url_str
                ' extract the status code

                If e.Response IsNot Nothing Then
                    out_http_error_int = CType(e.Response, HttpWebResponse).StatusCode
                    http_resp = CType(e.Response, HttpWebResponse)
                Else
                    out_http_error_int = HttpStatusCode.Unused
                End If
            Catch e As Exception
                out_error_str = e.Message & " at " & url_str
            End Try

            If http_resp IsNot Nothing Then Try : http_resp.Close() : Catch : End Try
        End If
    End Function

End Class
