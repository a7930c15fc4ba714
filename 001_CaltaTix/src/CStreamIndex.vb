' Holds a stream's index as a small XML document built from a fixed template, with typed
' properties that read and write its child elements. Getters clear the last error first. On an
' exception they record it through set_error and return an empty or zero value instead of
' throwing, and ErrorCode and ErrorStr expose that record. The Xml setter loads a whole document
' and falls back to the empty template if it fails to parse or to pass validate_index. The Xml
' getter stamps the creation time and returns the text, while Streams converts between stream
' elements and StreamInfo values.
Option Strict On

Imports System.Xml

Friend Class CStreamIndex


    ''' <summary>
    ''' Describes one stream. The Streams property maps each field to a short attribute on a stream
    ''' element, for example bandwidth_sng to bw and bitrate_int to br.
    ''' </summary>
    Structure StreamInfo

        Dim id_int As Integer
        Dim media_type_str As String
        Dim bandwidth_sng As Single
        Dim quality_sng As Single
        Dim width_int As Integer
        Dim height_int As Integer
        Dim sampling_rate_int As Integer
        Dim bitrate_int As Integer
    End Structure


    Public Const INDEX_FILE_NAME As String = "index.xml"
    Public Const INDEX_VERSION As String = "1.1"

    ''' <summary>
    ''' Every element starts empty, so a fresh index has no first page (IsEmpty is True) and fails
    ''' validate_index because speed, size and files read as 0.
    ''' </summary>
    Private Const INDEX_TEMPLATE_V1_0 As String = _
        "<?xml version='1.0'?>" & _
        "<index version='1.1'>" & _
            "<title/>" & _
            "<time/>" & _
            "<speed/>" & _
            "<size/>" & _
            "<page/>" & _
            "<pagenum/>" & _
            "<files/>" & _
            "<crypt/>" & _
            "<streams/>" & _
            "<stat/>" & _
            "<comp/>" & _
        "</index>"

    ''' <summary>
    ''' FirstPage holds this token for the last page, and the page number must then be 0; any other
    ''' page needs a number above 0.
    ''' </summary>
    Public Const LAST_PAGE_TOKEN As String = "END"
    Public Const MAX_TITLE_LENGTH As Integer = 255
    Public Const MAX_INDEX_FILE_LENGTH As Integer = 1279

    Private mError_int As Integer   ' last error number
    Private mError_str As String    ' last error message

    Private mDoc_obj As New XmlDocument()
    Public Shared Trace_obj As New TraceSwitch("CStreamIndex", "CStreamIndex")    ' trace switch for this class

    ' ---------------------------------------
    '   constructors
    ' ---------------------------------------
    Public Sub New()

        ' LoadXml will not resolve external resources such as DTDs when it parses incoming text.
        mDoc_obj.XmlResolver = Nothing

        init_index()

        mError_str = ""

    End Sub

    Private Sub init_index()

        mDoc_obj.LoadXml(INDEX_TEMPLATE_V1_0)

    End Sub


    ' ---------------------------------------
    '   public properties
    ' ---------------------------------------
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ' The message is returned only while an error code is set; set_error defaults the code
            ' to -1, so validation failures also count.
            Return CStr(IIf(mError_int <> 0, mError_str, ""))
        End Get
    End Property


    Public ReadOnly Property Version() As String
        Get
            clear_error()

            Try
                Return mDoc_obj.SelectSingleNode("/index/@version").Value
            Catch ex As Exception
                set_error("", ex.Message, Err.Number)
                Return ""
            End Try

        End Get
    End Property

    Public Property Encryption() As Boolean
        Get
            clear_error()

            Try
                ' Only the exact text "1" means encrypted; empty or any other text reads as False.
                Return (mDoc_obj.SelectSingleNode("/index/crypt").InnerText = "1")
            Catch ex As Exception
                set_error("Encryption", ex.Message, Err.Number)
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)

            mDoc_obj.SelectSingleNode("/index/crypt").InnerText = CStr(IIf(Value, "1", "0"))

        End Set
    End Property

    Public Property Speed() As Single
        Get
            clear_error()

            Try
                ' Val parses the leading number with a dot as decimal separator and gives 0 for
                ' empty text, so a new index reads 0.
                Return CSng(Val(mDoc_obj.SelectSingleNode("/index/speed").InnerText))
            Catch ex As Exception
                set_error("Speed", ex.Message, Err.Number)
                Return 0.0F
            End Try
        End Get
        Set(ByVal Value As Single)
            ' Str writes a leading space for non-negative numbers and always uses a dot, so 1.5
            ' becomes " 1.5" and Trim stores "1.5".
            mDoc_obj.SelectSingleNode("/index/speed").InnerText = Trim(Str(Value))
        End Set
    End Property


    Public Property DataSize() As Integer
        Get
            clear_error()

            Try
                Return CInt(Val(mDoc_obj.SelectSingleNode("/index/size").InnerText))
            Catch ex As Exception
                set_error("DataSize", ex.Message, Err.Number)
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/size").InnerText = CStr(Value)

        End Set
    End Property


    Public Property ServerFilesCount() As Integer
        Get
            clear_error()

            Try
                Return CInt(Val(mDoc_obj.SelectSingleNode("/index/files").InnerText))
            Catch ex As Exception
                set_error("ServerFilesCount", ex.Message, Err.Number)
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/files").InnerText = CStr(Value)

        End Set
    End Property


    Public Property CreationTime() As DateTime
        Get
            clear_error()

            Try
                Return Iso8601dateTime(mDoc_obj.SelectSingleNode("/index/time").InnerText)
            Catch ex As Exception
                set_error("CreationTime", ex.Message, Err.Number)
                ' Nothing here is DateTime.MinValue, which validate_index treats as a missing
                ' time.
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As DateTime)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/time").InnerText = dateTimeIso8601(Value)

        End Set
    End Property


    Public Property FirstPage() As String
        Get
            clear_error()

            Try
                Return mDoc_obj.SelectSingleNode("/index/page").InnerText.Trim
            Catch ex As Exception
                set_error("FirstPage", ex.Message, Err.Number)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/page").InnerText = Value

            ' Setting the last-page token also zeroes the page number, which keeps the pair valid
            ' for validate_index.
            If Value = LAST_PAGE_TOKEN Then Me.FirstPageNumber = 0

        End Set
    End Property

    Public Property FirstPageNumber() As Integer
        Get
            clear_error()

            Try
                Return CInt(Val(mDoc_obj.SelectSingleNode("/index/pagenum").InnerText))
            Catch ex As Exception
                set_error("FirstPageNumber", ex.Message, Err.Number)
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/pagenum").InnerText = CStr(Value)

        End Set
    End Property


    ''' <summary>
    ''' Get builds a Collection keyed by media type, so two streams with the same t attribute make
    ''' Add throw. That, or an empty numeric attribute failing CInt, returns Nothing with the error
    ''' recorded.
    ''' </summary>
    Public Property Streams() As Collection
        Get
            Dim streams_coll As New Collection

            clear_error()

            Try

                Dim nodes_coll As XmlNodeList = mDoc_obj.SelectNodes("/index/streams/*")

                Dim node_elm As XmlElement
                Dim si As StreamInfo

                For Each node_elm In nodes_coll

                    si = New StreamInfo

                    si.id_int = CInt(node_elm.GetAttribute("id"))

                    si.media_type_str = node_elm.GetAttribute("t")
                    si.bandwidth_sng = CSng(Val(node_elm.GetAttribute("bw")))
                    si.quality_sng = CSng(Val(node_elm.GetAttribute("q")))
                    si.width_int = CInt(node_elm.GetAttribute("w"))
                    si.height_int = CInt(node_elm.GetAttribute("h"))
                    si.sampling_rate_int = CInt(node_elm.GetAttribute("sr"))
                    si.bitrate_int = CInt(node_elm.GetAttribute("br"))

                    streams_coll.Add(si, si.media_type_str, Nothing, Nothing)

                Next

                Return streams_coll

            Catch ex As Exception

                set_error("Streams", ex.Message, Err.Number)
                Return Nothing

            End Try

        End Get

        Set(ByVal Value As Collection)

            clear_error()

            If Value IsNot Nothing Then

                Dim container_elm As XmlElement = CType(mDoc_obj.SelectSingleNode("/index/streams"), XmlElement)
                Dim info_elm As XmlElement
                Dim si As StreamInfo
                Dim i As Integer

                ' The Collection is 1-based while ids are written from 0, so the first item
                ' becomes id "0"; each item is appended as a new stream element.
                For i = 1 To Value.Count

                    si = CType(Value(i), StreamInfo)

                    info_elm = mDoc_obj.CreateElement("stream")

                    info_elm.SetAttribute("id", CStr(i - 1))

                    info_elm.SetAttribute("t", si.media_type_str)
                    info_elm.SetAttribute("bw", Trim(Str(si.bandwidth_sng)))
                    ' q is written without Trim, so it keeps the leading space from Str; Val skips
                    ' that space when Get reads it back.
                    info_elm.SetAttribute("q", Str(si.quality_sng))
                    info_elm.SetAttribute("w", CStr(si.width_int))
                    info_elm.SetAttribute("h", CStr(si.height_int))
                    info_elm.SetAttribute("sr", CStr(si.sampling_rate_int))
                    info_elm.SetAttribute("br", CStr(si.bitrate_int))

                    container_elm.AppendChild(info_elm)

                Next

            End If

        End Set
    End Property


    Public Property Title() As String
        Get
            clear_error()

            Try
                Return mDoc_obj.SelectSingleNode("/index/title").InnerText.Trim
            Catch ex As Exception
                set_error("Title", ex.Message, Err.Number)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)

            clear_error()

            ' Titles longer than 255 characters are cut to their first 255.
            If Len(Value) > MAX_TITLE_LENGTH Then

                Value = Left(Value, MAX_TITLE_LENGTH)

            End If

            mDoc_obj.SelectSingleNode("/index/title").InnerText = Value

        End Set
    End Property


    Public Property PingUrl() As String
        Get
            clear_error()

            Try
                Return mDoc_obj.SelectSingleNode("/index/stat").InnerText.Trim
            Catch ex As Exception
                set_error("PingUrl", ex.Message, Err.Number)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/stat").InnerText = Value

        End Set
    End Property

    Public Property CompCode() As String
        Get
            clear_error()

            Try
                Return mDoc_obj.SelectSingleNode("/index/comp").InnerText.Trim
            Catch ex As Exception
                set_error("CompCode", ex.Message, Err.Number)
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)

            clear_error()

            mDoc_obj.SelectSingleNode("/index/comp").InnerText = Value

        End Set
    End Property


    Public Property Xml() As String
        Get

            clear_error()

            ' Reading the XML has a side effect: the creation time is overwritten with the current
            ' UTC time before serialization.
            CreationTime = DateTime.UtcNow

            Return mDoc_obj.OuterXml

        End Get
        Set(ByVal Value As String)

            clear_error()

            Try

                ' LoadXml replaces the document. On a parse error or a failed validation the
                ' template is reloaded, so afterwards the document is either a validated index or
                ' the empty template.
                mDoc_obj.LoadXml(Value)

                If Not validate_index(mDoc_obj) Then

                    ' validate_index has already recorded why the index was rejected, and
                    ' reloading the template does not clear it, so ErrorStr still explains the
                    ' failure.
                    init_index()

                End If

            Catch ex As Exception

                init_index()

                set_error("set Xml", ex.Message, Err.Number)

            End Try

        End Set
    End Property


    Public ReadOnly Property IsEmpty() As Boolean
        Get
            clear_error()

            ' An index counts as empty when it has no first page, as with the fresh template.
            Return FirstPage.Length = 0
        End Get
    End Property


    ' ---------------------------------------
    '   private methods
    ' ---------------------------------------
    Private Sub clear_error()

        mError_int = 0
        mError_str = ""

    End Sub

    Private Sub set_error(ByVal origin_str As String, _
                            ByVal error_str As String, _
                            Optional ByVal error_int As Integer = -1)

        ' Callers pass Err.Number from their Catch; calls without a code store -1, so ErrorStr
        ' still returns the message.
        mError_int = error_int
        mError_str = "CStreamIndex." & origin_str & ": " & error_str

    End Sub

    Private Function validate_index(ByVal doc_obj As XmlDocument) As Boolean

        Dim valid As Boolean = False
        Dim v_str As String = Version

        If Len(v_str) > 0 Then  ' missing version

            ' Versions are compared as strings, character by character. "1.0" and "1.1" pass,
            ' "1.2" is rejected as needing a newer program, and "1.10" is rejected too because it
            ' sorts after "1.1".
            If v_str <= INDEX_VERSION Then  ' requires newer version

                ' And evaluates every check even after one fails. Each getter clears the error
                ' first, so when the result is False only the message set just below remains.
                valid = ( _
                            Speed > 0 And _
                            DataSize > 0 And _
                            ServerFilesCount > 0 And _
                            CreationTime <> Nothing And _
                            FirstPage.Length > 0 And _
                            ((FirstPage <> LAST_PAGE_TOKEN And FirstPageNumber > 0) OrElse _
                                (FirstPage = LAST_PAGE_TOKEN And FirstPageNumber = 0)))

                If Not valid Then set_error("validate_index", "this stream is unreadable: invalid index")

            Else
                set_error("validate_index", "this stream requires a newer version of the program")
            End If

        Else
            set_error("validate_index", "this stream is unreadable: missing version info")
        End If

        Return valid

    End Function

End Class
