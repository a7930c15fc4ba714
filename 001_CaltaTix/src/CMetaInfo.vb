' Keeps a track's name and title in a small XML document and exposes them as properties. The
' document starts from a fixed version-1.0 template, can be replaced as a whole through Xml, and
' is queried by XPath on each access. Getters catch failures, record them in ErrorCode and
' ErrorStr and return an empty string, while setters do not catch.
Option Strict On
Option Explicit On 

Class CMetaInfo

    Public Shared Trace_obj As New TraceSwitch("CMetaInfo", "CMetaInfo")

    Public Const METAINFO_VERSION = "1.0"
    Private Const METAINFO_TEMPLATE_V1_0 = "<?xml version='1.0'?><metainfo version='1.0'><name/><title/></metainfo>"
    Public Const VORBIS_METAINFO_SIGNATURE As Int64 = 334262205086188804

    Private mError_int As Integer
    Private mError_str As String
    Private mDoc_obj As New System.Xml.XmlDocument()

    Public Sub New()
        ' With no resolver, LoadXml does not fetch external DTDs or entities referenced by
        ' incoming XML.
        mDoc_obj.XmlResolver = Nothing
        init_metainfo()
        mError_str = ""
    End Sub

    Private Sub init_metainfo()
        mDoc_obj.LoadXml(METAINFO_TEMPLATE_V1_0)
    End Sub

    Public ReadOnly Property ErrorCode() As Integer
        Get
            ErrorCode = mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ErrorStr = CStr(IIf(mError_int <> 0, mError_str, ""))
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Dim ReturnValue As String

            clear_error()
            Try
                ReturnValue = mDoc_obj.SelectSingleNode("/metainfo/@version").Value
            Catch ex As Exception
                ' Err.Number holds the number mapped from the caught exception and becomes
                ' ErrorCode.
                set_error("", ex.Message, Err.Number)
                ReturnValue = ""
            End Try

            Version = ReturnValue
        End Get
    End Property

    Public Property Name() As String
        Get
            Dim ReturnValue As String

            clear_error()
            Try
                ReturnValue = mDoc_obj.SelectSingleNode("/metainfo/name").InnerText.Trim()
            Catch ex As Exception
                set_error("Name", ex.Message, Err.Number)
                ReturnValue = ""
            End Try

            Name = ReturnValue
        End Get
        Set(ByVal value_str As String)
            clear_error()
            ' Raises NullReferenceException if a document loaded through Xml has no name element,
            ' because SelectSingleNode then returns Nothing.
            mDoc_obj.SelectSingleNode("/metainfo/name").InnerText = value_str
        End Set
    End Property

    Public Property Title() As String
        Get
            Dim ReturnValue As String

            clear_error()
            Try
                ReturnValue = mDoc_obj.SelectSingleNode("/metainfo/title").InnerText.Trim()
            Catch ex As Exception
                set_error("Title", ex.Message, Err.Number)
                ReturnValue = ""
            End Try

            Title = ReturnValue
        End Get
        Set(ByVal value_str As String)
            clear_error()
            mDoc_obj.SelectSingleNode("/metainfo/title").InnerText = value_str
        End Set
    End Property

    Public Property Xml() As String
        Get
            clear_error()
            ' Serializes the whole document, including any extra elements that a loaded document
            ' carried.
            Xml = mDoc_obj.OuterXml
        End Get
        Set(ByVal value_str As String)
            clear_error()
            Try
                mDoc_obj.LoadXml(value_str)
            Catch ex As Exception
                ' A document that fails to parse is replaced by the empty template, so Name and
                ' Title keep working after bad input.
                init_metainfo()
                set_error("set Xml", ex.Message, Err.Number)
            End Try
        End Set
    End Property

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = GetType(CMetaInfo).Name() + "." + origin_str + ": " + error_str
    End Sub

End Class
