' Abstract base for audio input sources. Subclasses supply PCM blocks through GetMoreData, report
' their format through ChannelInfo and release resources in Close, while this class keeps the
' shared sampling rate, error state and event.
Option Strict On
Option Explicit On 

MustInherit Class CInputSource

    Public Shared Trace_obj As New TraceSwitch("CInputSource", "CInputSource")

    Private mError_int As Integer
    Private mError_str As String
    Private mSamplingRate_int As Integer
    Public Enum InputSourceEvents
        NEW_FILE
        LIVE_AUDIO
        SYNTH_AUDIO
        STATUS_MESSAGE
    End Enum
    Public Event InputSourceEvent(ByVal id_event_int As InputSourceEvents, ByVal text_str As String)

    Public MustOverride ReadOnly Property ChannelInfo() As CAudio.Channel_Info
    Public MustOverride Function GetMoreData(ByRef out_samples_int As Integer, ByRef out_meta_obj As CMetaInfo) As Byte()
    Public MustOverride Sub Close()

    Public Property ErrorCode() As Integer
        Get
            ErrorCode = mError_int
        End Get
        Set(ByVal value_int As Integer)
            mError_int = value_int
        End Set
    End Property

    Public Property ErrorStr() As String
        Get
            ' Error text is visible only while the code is non-zero, so setting ErrorStr alone has
            ' no visible effect.
            ErrorStr = CStr(IIf(mError_int <> 0, mError_str, ""))
        End Get
        Set(ByVal value_str As String)
            mError_str = value_str
        End Set
    End Property

    ''' <summary>
    ''' Both subclasses compute block sizes from this value on each GetMoreData call.
    ''' </summary>
    Public Property SamplingRate() As Integer
        Get
            SamplingRate = mSamplingRate_int
        End Get
        Set(ByVal value_int As Integer)
            mSamplingRate_int = value_int
        End Set
    End Property

    ''' <summary>
    ''' Visual Basic does not let derived classes raise a base-class event directly, so they call
    ''' this helper instead.
    ''' </summary>
    Protected Sub RaiseInputSourceEvent(ByVal id_event_int As InputSourceEvents, ByVal text_str As String)
        RaiseEvent InputSourceEvent(id_event_int, text_str)
    End Sub

    Public Sub New()
    End Sub

End Class
