''' <summary>
''' Holds one capture input as a description, a mixer device number and a line number, all fixed by
''' the constructor and exposed read-only. In CDevices, GetCaptureDevices builds one per mixer line
''' as "line / mixer", and SelectInput and SetInputVolume use the two numbers to find that line
''' again. ToString returns the description, so a list shows the object as that text.
''' </summary>
Public Class CCaptureDevice

    '-declarations-----------------------------------------------------------------------

    Private mDescription_str As String
    Private mDeviceNumber_int As Integer
    Private mInputNumber_int As UInteger


    '-initialisation--------------------------------------------------------------------

    Public Sub New(ByVal description_str As String, _
                   ByVal device_number_int As Integer, _
                   ByVal input_number_int As UInteger)

        mDescription_str = description_str
        mDeviceNumber_int = device_number_int
        mInputNumber_int = input_number_int

    End Sub


    '-properties-------------------------------------------------------------------------

    Public ReadOnly Property Description() As String
        Get
            Return mDescription_str
        End Get
    End Property


    Public ReadOnly Property DeviceNumber() As Integer
        Get
            Return mDeviceNumber_int
        End Get
    End Property


    Public ReadOnly Property InputNumber() As UInteger
        Get
            Return mInputNumber_int
        End Get
    End Property


    '-overriding------------------------------------------------------------------------

    Public Overrides Function ToString() As String
        Return mDescription_str
    End Function


End Class
