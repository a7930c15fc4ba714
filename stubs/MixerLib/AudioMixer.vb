' Stand-in for MixerLib, the sound card's mixer library, which cannot be had here. It offers one
' recording mixer with a few input lines whose selection and volume are kept in memory, shared
' by every Mixers object of the process as a sound card's mixer is.
Namespace AudioMixer

    Public Class Mixers

        Private Shared ReadOnly mRecording_obj As New Mixer

        Public Sub New(ByVal initialise_bool As Boolean)
        End Sub

        Public ReadOnly Property Recording() As Mixer
            Get
                Return mRecording_obj
            End Get
        End Property

    End Class


    Public Class Mixer

        Private mDevices_obj As New MixerDetails
        Private mLines_obj As New Dictionary(Of Integer, MixerLines)
        Private mDeviceId_int As Integer

        Public Sub New()
            Dim detail_obj As New MixerDetail(0, "Stand-in Recording Mixer")
            Dim lines_obj As New MixerLines

            mDevices_obj.Add(detail_obj)
            lines_obj.Add(New MixerLine("Microphone", 1UI, True))
            lines_obj.Add(New MixerLine("Line In", 2UI, False))
            lines_obj.Add(New MixerLine("Stereo Mix", 3UI, False))
            mLines_obj.Add(detail_obj.DeviceId, lines_obj)
            mDeviceId_int = detail_obj.DeviceId
        End Sub

        Public ReadOnly Property Devices() As MixerDetails
            Get
                Return mDevices_obj
            End Get
        End Property

        Public Property DeviceId() As Integer
            Get
                Return mDeviceId_int
            End Get
            Set(ByVal value As Integer)
                mDeviceId_int = value
            End Set
        End Property

        ''' <summary>The lines of the mixer that DeviceId names.</summary>
        Public ReadOnly Property UserLines() As MixerLines
            Get
                Return mLines_obj(mDeviceId_int)
            End Get
        End Property

    End Class


    Public Class MixerDetail

        Private mDeviceId_int As Integer
        Private mMixerName_str As String

        Public Sub New(ByVal device_id_int As Integer, ByVal mixer_name_str As String)
            mDeviceId_int = device_id_int
            mMixerName_str = mixer_name_str
        End Sub

        Public ReadOnly Property DeviceId() As Integer
            Get
                Return mDeviceId_int
            End Get
        End Property

        Public ReadOnly Property MixerName() As String
            Get
                Return mMixerName_str
            End Get
        End Property

    End Class


    Public Class MixerDetails
        Inherits List(Of MixerDetail)

        Public Function GetMixerByDeviceId(ByVal device_id_int As Integer) As MixerDetail
            Return Find(Function(m) m.DeviceId = device_id_int)
        End Function

    End Class


    Public Class MixerLines
        Inherits List(Of MixerLine)

        Public Function GetMixerLineByLineId(ByVal line_id_int As UInteger) As MixerLine
            Return Find(Function(l) l.Id = line_id_int)
        End Function

    End Class


    Public Class MixerLine

        Private mName_str As String
        Private mId_int As UInteger

        Public Property Selected As Boolean
        Public Property Channel As Integer
        ''' <summary>0 to 65535.</summary>
        Public Property Volume As Integer = 32768

        Public Sub New(ByVal name_str As String, ByVal id_int As UInteger, ByVal selected_bool As Boolean)
            mName_str = name_str
            mId_int = id_int
            Selected = selected_bool
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return mName_str
            End Get
        End Property

        Public ReadOnly Property Id() As UInteger
            Get
                Return mId_int
            End Get
        End Property

    End Class

End Namespace
