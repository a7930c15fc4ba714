Imports System.Net
Imports System.IO
Imports System.Web

''' <summary>
''' Each request reads the response into a buffer supplied by the caller and returns the byte count.
''' The result is 0 on any failure, with the reason in out_error_str.
''' </summary>
Friend Class CHttp

  Public Shared Trace_obj As New TraceSwitch("CHttp", "CHttp")

  ''' <summary>
  ''' The buffer length caps the read, and any response beyond it is not read. out_http_error_int
  ''' stays OK unless a WebException occurs.
  ''' </summary>
  Public Shared Function GetData(ByVal url_str As String,
                                 ByVal timeout_int As Integer,
                                 ByVal out_buffer_byt() As Byte,
                                 ByRef out_error_str As String,
                                 ByRef out_http_error_int As HttpStatusCode,
                                 Optional ByVal credential_usr_str As String = "",
                                 Optional ByVal credential_passwd_str As String = "") As Integer

    Dim bytes_read_int As Integer
    Dim error_obj As Exception
    Dim http_req_obj As HttpWebRequest
    Dim requested_data_int As Integer
    Dim result_int As Integer
    Dim req_resp_obj As HttpWebResponse = Nothing
    Dim resp_str_obj As Stream
    Dim total_bytes_read_int As Integer
    Dim web_error_obj As WebException

    '----- Return codes et al.
    result_int = 0
    req_resp_obj = Nothing
    out_error_str = ""
    ' OK remains set for non-web exceptions and for empty replies, so a 0 result with OK status
    ' means out_error_str holds the cause.
    out_http_error_int = System.Net.HttpStatusCode.OK

    '----- Retrieve the data and copy it in the caller's buffer
    Try

      'Open a connection
      http_req_obj = HttpWebRequest.Create(url_str)

      'Security credentials (if any)
      With http_req_obj
        If Len(credential_usr_str) > 0 Then
          .Credentials = New NetworkCredential(credential_usr_str, _
                                               credential_passwd_str)
        End If

        .KeepAlive = True
        .Pipelined = True
        ' The timeout is in milliseconds.
        .Timeout = timeout_int
      End With ' http_req_obj

      'Ask for data
      req_resp_obj = http_req_obj.GetResponse()

      'Read the replied chunk in the input buffer, keep the socket opened for KEEP_ALIVE timeout
      resp_str_obj = req_resp_obj.GetResponseStream()
      total_bytes_read_int = 0
      requested_data_int = out_buffer_byt.Length

      ' The read moves in steps of at most 1024 bytes. A 2500-byte buffer is filled by reads of
      ' 1024, 1024 and 452. The loop stops at end of stream or when the buffer is full.
      Do
        'Don't ask for more data than the reader can hold in one chunk
        bytes_read_int = resp_str_obj.Read(out_buffer_byt, _
                                           total_bytes_read_int, _
                                           IIf(total_bytes_read_int + 1024 <= requested_data_int, 1024, requested_data_int - total_bytes_read_int))
        total_bytes_read_int += bytes_read_int
      Loop While (bytes_read_int > 0 And total_bytes_read_int < requested_data_int)

      If total_bytes_read_int > 0 Then
        result_int = total_bytes_read_int
      Else

        'Empty string response: connectivity is OK, but source web app choked
        out_error_str = "no data: " & url_str
      End If

    Catch web_error_obj
      out_error_str = web_error_obj.Message & " at " & url_str
      ' Unused marks failures with no HTTP reply, such as a timeout or a name lookup error.
      If Not web_error_obj.Response Is Nothing Then out_http_error_int = CType(web_error_obj.Response, HttpWebResponse).StatusCode _
      Else out_http_error_int = HttpStatusCode.Unused
      ' An error status comes with its response, which is closed below like any other.
      req_resp_obj = web_error_obj.Response
    Catch error_obj
      out_error_str = error_obj.Message & " at " & url_str
    End Try

    ' The response is closed on both success and failure so the connection is released. Errors
    ' during close are ignored.
    If Not req_resp_obj Is Nothing Then
      Try
        req_resp_obj.Close()
      Catch

      End Try
    End If ' Not req_resp_obj Is Nothing

    GetData = result_int

  End Function ' GetData()

  Public Shared Function PostData(ByVal url_str As String,
                                  ByVal timeout_int As Integer,
                                  ByVal posted_fields_str(,) As String,
                                  ByVal out_buffer_byt() As Byte,
                                  ByRef out_error_str As String,
                                  ByRef out_http_error_int As HttpStatusCode,
                                  Optional ByVal credential_usr_str As String = "",
                                  Optional ByVal credential_passwd_str As String = "") As Integer
    '----- Post a series of form <field_str, value_str> and returns a result buffer

    Dim bytes_read_int As Integer
    Dim error_obj As Exception
    Dim fld_str As String
    Dim fr_int As Integer
    Dim http_req_obj As HttpWebRequest
    Dim posted_data_byt() As Byte
    Dim requested_data_int As Integer
    Dim result_int As Integer
    Dim req_resp_obj As HttpWebResponse = Nothing
    Dim req_strm_obj As Stream
    Dim resp_strm_obj As Stream
    Dim total_bytes_read_int As Integer
    Dim web_error_obj As WebException

    '----- Reset return codes
    result_int = 0
    out_error_str = ""
    out_http_error_int = System.Net.HttpStatusCode.OK
    req_resp_obj = Nothing

    '----- Set the posted form data string
    fld_str = ""
    For fr_int = 0 To UBound(posted_fields_str, 1)
      ' Rows with a Nothing or empty field name are skipped, and their values are not sent.
      If Not posted_fields_str(fr_int, 0) Is Nothing AndAlso _
         posted_fields_str(fr_int, 0).Length Then

        fld_str &= HttpUtility.UrlEncode(posted_fields_str(fr_int, 0)) & _
                   "=" & _
                   HttpUtility.UrlEncode(posted_fields_str(fr_int, 1)) & "&"
      End If
    Next fr_int

    ' No request is sent. The function returns 0 with status Unused.
    If Len(fld_str) = 0 Then
      out_http_error_int = HttpStatusCode.Unused
      out_error_str = "no form fields"
      Exit Function
    End If
    ' Example: "a=1&b=2&" becomes "a=1&b=2".
    fld_str = Left(fld_str, Len(fld_str) - 1) ' Remove the last "&"
    ' ASCII is enough here because UrlEncode output contains only ASCII characters.
    posted_data_byt = System.Text.ASCIIEncoding.ASCII.GetBytes(fld_str) ' String to bytes array

    Try

      'Open a connection
      http_req_obj = HttpWebRequest.Create(url_str)

      'Security credentials (if any)
      With http_req_obj
        If Len(credential_usr_str) > 0 Then .Credentials = New NetworkCredential(credential_usr_str,
                                                                                 credential_passwd_str)

        ' Don't use KEEP_ALIVE: Random frequent disconnection of client on server 
        ' http:'itknowledgeexchange.techtarget.com/itanswers/keep-alive-unusually-dropping-from-webserver-db-server/ 
        .KeepAlive = False
        .Pipelined = False
        .Timeout = timeout_int
        .Method = "POST"
        .ContentType = "application/x-www-form-urlencoded"
        ' ContentLength must equal the number of bytes written below.
        .ContentLength = posted_data_byt.Length

        ' Write the data in the request's body
        req_strm_obj = .GetRequestStream()
        req_strm_obj.Write(posted_data_byt, 0, posted_data_byt.Length)
        ' The body is complete only once this stream is closed, which must happen before
        ' GetResponse.
        req_strm_obj.Close() ' Mandatory

        ' Ask for data
        req_resp_obj = .GetResponse()

      End With ' http_req_obj

      'Read the replied chunk in the input buffer
      resp_strm_obj = req_resp_obj.GetResponseStream()
      total_bytes_read_int = 0
      requested_data_int = out_buffer_byt.Length

      Do
        'Don't ask for more data than the reader can hold in one chunk
        bytes_read_int = resp_strm_obj.Read(out_buffer_byt, _
                                            total_bytes_read_int, _
                                            IIf(total_bytes_read_int + 1024 <= requested_data_int, 1024, requested_data_int - total_bytes_read_int))
        total_bytes_read_int += bytes_read_int
      Loop While (bytes_read_int > 0 And total_bytes_read_int < requested_data_int)

      If total_bytes_read_int > 0 Then
        result_int = total_bytes_read_int
      Else

        'Empty string response: connectivity is OK, but source web app choked
        out_error_str = "no data: " & url_str
      End If

    Catch web_error_obj
      out_error_str = web_error_obj.Message & " at " & url_str
      If Not web_error_obj.Response Is Nothing Then out_http_error_int = CType(web_error_obj.Response, HttpWebResponse).StatusCode _
      Else out_http_error_int = HttpStatusCode.Unused
      ' An error status comes with its response, which is closed below like any other.
      req_resp_obj = web_error_obj.Response
    Catch error_obj
      out_error_str = error_obj.Message & " at " & url_str
    End Try

    If Not req_resp_obj Is Nothing Then
      Try
        req_resp_obj.Close()
      Catch

      End Try
    End If ' Not req_resp_obj Is Nothing

    PostData = result_int

  End Function ' PostData()

End Class ' CHttp
