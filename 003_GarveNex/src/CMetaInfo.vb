' Keeps a small metainfo XML document that holds a name and a title, and exposes them as string
' properties. A new instance is filled from the version 1.0 template. The Xml setter replaces the
' whole document and falls back to the template when the text cannot be parsed. Each public member
' clears the last error first, so ErrorCode and ErrorStr describe only the most recent call;
' callers parse caption XML through the Xml setter and read Title only after checking ErrorCode.
Option Strict On
Imports System
Imports System.IO
Imports System.Xml


Friend Class CMetaInfo
    '#############################################################################
    ' Class to format metainfo related to given media file
    ' Public:
    '       Name() as String
    '       Title() as String
    '       Xml() as String
    '############################################################################
    Public Shared Trace_obj As New TraceSwitch("CMetaInfo", "CMetaInfo")
    Public Const METAINFO_VERSION As String = "1.0"
    ''' <summary>
    ''' The name and title elements are empty, so a fresh instance returns empty strings from Name
    ''' and Title and "1.0" from Version.
    ''' </summary>
    Const METAINFO_TEMPLATE_V1_0 As String = "<?xml version='1.0'?>" & _
        "<metainfo version='1.0'><name/><title/></metainfo>"

    ''' <summary>
    ''' Compared against the first eight bytes of an incoming audio packet, read as an Int64, to
    ''' tell metainfo packets apart from audio data.
    ''' </summary>
    Public Const VORBIS_METAINFO_SIGNATURE As Long = 334262205086188804L
    Dim mError_int As Integer
    Dim mError_str As String
    Dim mDoc_obj As XmlDocument


    Public Sub New()
        '----------------------
        ' Constructor
        ' New() 
        '----------------
        mDoc_obj = New XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities that the text
        ' references.
        mDoc_obj.XmlResolver = Nothing
        init_metainfo()
        mError_str = ""
    End Sub

    Private Sub init_metainfo()
        mDoc_obj.LoadXml(METAINFO_TEMPLATE_V1_0)
    End Sub

    Public ReadOnly Property ErrorCode() As Integer
        '--------------------------
        ' Last error code (0 = OK)
        ' ErrorCode() as integer
        '-------------------
        Get
            Return mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr As String
        '--------------------------
        ' Error code to string
        ' ErrorStr() as string
        '-------------------
        Get
            ' The message is returned only while the code is nonzero, so a message left over after
            ' clear_error is never exposed.
            Return CStr(IIf(mError_int <> 0, mError_str, ""))
        End Get
    End Property

    Public ReadOnly Property Version() As String
        '--------------------------
        ' Metainfo version
        ' Version() as string
        '-------------------
        Get
            Dim ret_str As String

            clear_error()
            Try
                ' Reads the version attribute of whatever document is loaded, so after an Xml set
                ' it reflects that document rather than the constant.
                ret_str = mDoc_obj.SelectSingleNode("/metainfo/@version").Value
            Catch ex As Exception
                set_error("", ex.Message, Err.Number)
                ret_str = ""
            End Try

            Return ret_str
        End Get
    End Property

    Public Property Name() As String
        '--------------------------------------------------
        ' Name of media file, w/o extension and path
        ' Name() as string
        '-------------------------------------------------
        Get
            Dim ret_str As String

            clear_error()
            Try
                ' Surrounding whitespace is trimmed. If the loaded XML has no name element, the
                ' lookup throws and the getter returns an empty string with the error recorded.
                ret_str = mDoc_obj.SelectSingleNode("/metainfo/name").InnerText.Trim
            Catch ex As Exception
                set_error("Name", ex.Message, Err.Number)
                ret_str = ""
            End Try

            Return ret_str
        End Get

        Set(ByVal Value As String)
            clear_error()
            ' Replaces the element's content with a text node, so markup characters in the value
            ' are escaped when the document is serialised.
            mDoc_obj.SelectSingleNode("/metainfo/name").InnerText = Value
        End Set
    End Property

    Public Property Title() As String
        '--------------------------------------------------
        ' Title to display
        ' Title() as string
        '-------------------------------------------------
        Get
            Dim ret_str As String

            clear_error()
            Try
                ret_str = mDoc_obj.SelectSingleNode("/metainfo/title").InnerText.Trim
            Catch ex As Exception
                set_error("Title", ex.Message, Err.Number)
                ret_str = ""
            End Try

            Return ret_str
        End Get

        Set(ByVal Value As String)
            clear_error()
            mDoc_obj.SelectSingleNode("/metainfo/title").InnerText = Value
        End Set
    End Property

    Public Property Xml() As String
        '-------------------------------------------
        ' XML form
        ' XML() as string
        '---------------------------------
        Get
            clear_error()
            Return mDoc_obj.OuterXml
        End Get
        Set(ByVal Value As String)
            clear_error()
            Try
                mDoc_obj.LoadXml(Value)
            Catch ex As Exception
                ' After a failed load the template is in place again, so later reads see empty
                ' fields rather than the previous document.
                init_metainfo()
                set_error("set Xml", ex.Message, Err.Number)
            End Try
        End Set
    End Property

    ' Helper procedures

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub
    ''' <summary>
    ''' The default code -1 keeps ErrorCode nonzero when no number is passed. The message is
    ''' prefixed with the class and origin, for example "CMetaInfo.Title: ...".
    ''' </summary>
    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CMetaInfo." & origin_str & ": " & error_str
    End Sub

End Class
