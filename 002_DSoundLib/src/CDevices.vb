Imports MixerLib
Imports MixerLib.AudioMixer

''' <summary>
''' Lists the recording lines of every mixer, selects one as the capture input and sets its level.
''' The selected line is kept in mCaptureDevice_obj.
''' </summary>
Public Class CDevices

    '-declarations--------------------------------------------------------------------

    Private mMixers_obj As Mixers
    Private mCaptureDevice_obj As CCaptureDevice


    '-class initialisation------------------------------------------------------------

    Public Sub New()

        mMixers_obj = New Mixers(True)
        mCaptureDevice_obj = Nothing

    End Sub

    '-properties----------------------------------------------------------------------

    Public ReadOnly Property SelectedInput() As CCaptureDevice
        Get
            Return mCaptureDevice_obj
        End Get
    End Property


    '-methods-------------------------------------------------------------------------

    Public Function GetCaptureDevices() As ArrayList

        '-declarations--------------------------------------------------------------

        Dim devices_arr As ArrayList = Nothing
        ' Returns Nothing when there is no recording mixer or no lines, never an empty list. It
        ' leaves Recording.DeviceId set to the last mixer enumerated.
        Dim index_int As Integer
        Dim line_index_int As Integer
        Dim mixer_obj As MixerDetail
        Dim capture_dev_obj As CCaptureDevice

        Dim lines_col As MixerLines
        Dim line_obj As MixerLine


        '-code----------------------------------------------------------------------

        'check for valid mixer object
        If Not mMixers_obj.Recording Is Nothing Then

            'create devices array
            devices_arr = New ArrayList

            'interrogate mixer for recording line information
            For index_int = 0 To mMixers_obj.Recording.Devices.Count - 1

                'get current mixer device
                mixer_obj = mMixers_obj.Recording.Devices(index_int)

                'set current device
                mMixers_obj.Recording.DeviceId = mixer_obj.DeviceId

                'get lines from current device
                lines_col = mMixers_obj.Recording.UserLines
                ' UserLines reflects the current DeviceId, which is why the device is set before
                ' the lines are read.
                For line_index_int = 0 To lines_col.Count - 1

                    'get current line
                    line_obj = lines_col(line_index_int)

                    'create line object and add to collection
                    capture_dev_obj = New CCaptureDevice(line_obj.Name & " / " & mixer_obj.MixerName, _
                                                         mixer_obj.DeviceId, _
                                                         line_obj.Id)
                    ' The description is "line / mixer", so lines with the same name on different
                    ' mixers stay distinct.
                    devices_arr.Add(capture_dev_obj)

                Next
            Next

            'if there are no elements in devices array, return Nothing
            If devices_arr.Count = 0 Then
                devices_arr = Nothing
            End If

        End If

        Return devices_arr

    End Function


    ''' <summary>
    ''' Selects the requested line and clears every other line on that mixer. On any exception the
    ''' stored selection is cleared and False is returned.
    ''' </summary>
    Public Function SelectInput(ByVal capture_device_obj As CCaptureDevice) As Boolean

        '-declarations--------------------------------------------------------------

        Dim success_bool As Boolean = False
        Dim index_int As Integer

        Dim mixer_obj As MixerDetail
        Dim lines_col As MixerLines
        Dim line_obj As MixerLine


        '-code----------------------------------------------------------------------

        Try
            'get relevant mixer object
            mixer_obj = mMixers_obj.Recording.Devices.GetMixerByDeviceId(capture_device_obj.DeviceNumber)

            'set current device
            mMixers_obj.Recording.DeviceId = mixer_obj.DeviceId

            'get lines
            lines_col = mMixers_obj.Recording.UserLines

            'get requested line and select it
            line_obj = lines_col.GetMixerLineByLineId(capture_device_obj.InputNumber)
            line_obj.Selected = True

            'unselect all other lines
            For index_int = 0 To lines_col.Count - 1
                line_obj = lines_col(index_int)
                If line_obj.Id <> capture_device_obj.InputNumber Then
                    line_obj.Selected = False
                End If
            Next

            'store device object
            mCaptureDevice_obj = capture_device_obj

            'operation successful
            success_bool = True
        Catch ex As Exception
            'error selecting input
            mCaptureDevice_obj = Nothing
            success_bool = False
        End Try

        Return success_bool

    End Function

    ''' <summary>
    ''' The level is a percentage. For example, 50 * 655.35 = 32767.5, which becomes 32768, and 100
    ''' gives 65535. Values outside 0 to 100 are clamped. It needs a successful SelectInput;
    ''' otherwise the lookup throws and False is returned.
    ''' </summary>
    Public Function SetInputVolume(ByVal level_int As Integer) As Boolean

        '-declarations--------------------------------------------------------------

        Dim success_bool As Boolean


        '-code----------------------------------------------------------------------

        Try
            Dim vol_int As Integer
            Dim line_obj As MixerLine
            ' The lines come from the mixer set in Recording.DeviceId, which GetCaptureDevices
            ' also changes, so the selected line's mixer is set again first.
            mMixers_obj.Recording.DeviceId = mCaptureDevice_obj.DeviceNumber
            Dim lines_col As MixerLines = mMixers_obj.Recording.UserLines

            'get relevant mixer line
            line_obj = lines_col.GetMixerLineByLineId(mCaptureDevice_obj.InputNumber)

            'calculate and set mixer volume
            vol_int = level_int * 655.35
            If vol_int < 0 Then
                vol_int = 0
            ElseIf vol_int > 65535 Then
                vol_int = 65535
            End If
            line_obj.Channel = 0 'mono
            line_obj.Volume = vol_int

            'operation successful
            success_bool = True
        Catch ex As Exception
            'error setting volume
            success_bool = False
        End Try

        Return success_bool

    End Function


End Class
