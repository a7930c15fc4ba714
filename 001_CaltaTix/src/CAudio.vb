' Wraps a playback object, a capture object and a device object behind plain integer stream
' handles (INPUT_FILE, INPUT_DEVICE, OUTPUT_FILE, OUTPUT_DEVICE) and one shared last-error slot.
' Most calls clear that slot first and fill it on failure, so ErrorCode and ErrorStr describe only
' the latest call. The caller's ReadMore and WriteMore delegates are stored in fields, and the
' inner objects are given the private forwarding functions instead, so a delegate must be supplied
' to the open call before any data flows. A stream is used in order: open it (0 means failure),
' then play or capture, then stop or close it.
Imports DSoundLib

Public Class CAudio
    'audio stream definitions
    Public Const INPUT_FILE As Integer = 1
    Public Const INPUT_DEVICE As Integer = 2
    Public Const OUTPUT_FILE As Integer = 3
    Public Const OUTPUT_DEVICE As Integer = 4

    ''' <summary>
    ''' Common status reported by StreamStatus for both playback and capture; UNDEF is returned only
    ''' for a handle StreamStatus does not know.
    ''' </summary>
    Public Enum Stream_Status As Integer
        UNDEF = -1
        STOPPED = 0
        PLAYING = 1
        STALLED = 2
        PAUSED = 3
    End Enum

    ''' <summary>
    ''' The playback object calls this through read_playback_data with the count it wants; the
    ''' callee fills data_byt, and its integer result is passed back unchanged.
    ''' </summary>
    Public Delegate Function ReadMore(ByVal count_int As Integer, ByRef data_byt As Byte()) As Integer
    Public Delegate Function WriteMore(ByVal count_int As Integer, ByRef data_byt As Byte()) As Boolean

    Public Enum ErrorCodes As Integer
        NO_ERROR = 0
    End Enum

    Public Structure Channel_Info
        Dim channels_int As Integer
        Dim sampling_rate_int As Integer
    End Structure

    Public Shared Trace_obj As New System.Diagnostics.TraceSwitch("CAudio", "CAudio")

    Private mPlayback_obj As CPlayback
    Private mCapture_obj As CCapture
    Private mDevices_obj As CDevices
    ''' <summary>
    ''' 0 means no error; set_error stores -1 unless told otherwise, so any recorded failure makes
    ''' ErrorCode non-zero.
    ''' </summary>
    Private mError_int As Integer
    Private mError_str As String

    'playbak upcalls
    Private mReadMore_del As ReadMore
    Private mWriteMore_del As WriteMore

    ''' <summary>
    ''' The three objects are built in order inside one Try, so if CCapture fails, mPlayback_obj
    ''' exists but mCapture_obj and mDevices_obj stay Nothing; the exception is swallowed and only
    ''' ErrorCode reports it.
    ''' </summary>
    Sub New(ByVal frmMain_obj As Form)
        Try
            clear_error()
            mPlayback_obj = New CPlayback(frmMain_obj)
            mCapture_obj = New CCapture
            mDevices_obj = New CDevices
        Catch ex As Exception
            set_error("New", "Unable to access sound device")
        End Try
    End Sub

    ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    ReadOnly Property ErrorStr() As String
        Get
            ' Text is returned only while the code is non-zero, so old text left in mError_str is
            ' never shown.
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property

    'get playback/capture channel info for attached stream
    Default ReadOnly Property ChannelInfo(ByVal stream_int As Integer) As Channel_Info
        Get
            Dim play_info As CPlayback.Stream_Info
            Dim capt_info As CCapture.Stream_Info
            Dim info_rec As Channel_Info


            clear_error()
            If stream_int = INPUT_FILE Then
                play_info = mPlayback_obj.StreamInfo
                info_rec.channels_int = play_info.channels_int
                info_rec.sampling_rate_int = play_info.sampling_rate_int
            ElseIf stream_int = INPUT_DEVICE Then
                capt_info = mCapture_obj.StreamInfo
                info_rec.channels_int = capt_info.channels_int
                info_rec.sampling_rate_int = capt_info.sampling_rate_int
            Else
                ' Any other handle yields 0 channels and a sampling rate left at its default of 0,
                ' with the error set.
                info_rec.channels_int = 0
                set_error("ChannelInfo", "invalid stream number " & CType(stream_int, String))
            End If

            Return info_rec
        End Get
    End Property

    ReadOnly Property StreamStatus(ByVal stream_int As Integer) As Stream_Status
        Get
            ' Starts as 0 (STOPPED), which is what is returned if the inner status matches no Case
            ' below.
            Dim stream_sts As Stream_Status

            clear_error()
            If stream_int = INPUT_FILE Then
                Select Case mPlayback_obj.Status
                    Case CPlayback.Stream_Status.PAUSED
                        stream_sts = Stream_Status.PAUSED
                    Case CPlayback.Stream_Status.PLAYING
                        stream_sts = Stream_Status.PLAYING
                    Case CPlayback.Stream_Status.STALLED
                        stream_sts = Stream_Status.STALLED
                    Case CPlayback.Stream_Status.UNDEF, CPlayback.Stream_Status.STOPPED
                        stream_sts = Stream_Status.STOPPED
                End Select
            ElseIf stream_int = INPUT_DEVICE Then
                ' Capture has no paused state; CAPTURING is reported as PLAYING so callers can
                ' test both streams the same way.
                Select Case mCapture_obj.Status
                    Case CCapture.Stream_Status.CAPTURING
                        stream_sts = Stream_Status.PLAYING
                    Case CCapture.Stream_Status.STALLED
                        stream_sts = Stream_Status.STALLED
                    Case CCapture.Stream_Status.UNDEF, CCapture.Stream_Status.STOPPED
                        stream_sts = Stream_Status.STOPPED
                End Select
            Else
                stream_sts = Stream_Status.UNDEF
                set_error("StreamStatus", "invalid stream number")
            End If

            Return stream_sts
        End Get
    End Property

    'close recording/playback stream
    Sub CloseStream(ByVal stream_int As Integer)
        clear_error()
        ' Device streams are ended only while active, file streams are closed unconditionally, and
        ' an unknown handle is ignored without setting an error.
        If stream_int = INPUT_DEVICE Then
            If Not mCapture_obj Is Nothing Then
                If mCapture_obj.Status = CCapture.Stream_Status.CAPTURING Then
                    mCapture_obj.EndCapture()
                End If
            End If
        ElseIf stream_int = OUTPUT_DEVICE Then
            If Not mPlayback_obj Is Nothing Then
                If mPlayback_obj.Status = CPlayback.Stream_Status.PLAYING Then
                    mPlayback_obj.EndPlayback()
                End If
            End If
        ElseIf stream_int = INPUT_FILE Then
            mPlayback_obj.CloseInputFile()
        ElseIf stream_int = OUTPUT_FILE Then
            mCapture_obj.CloseOutputFile()
        End If
    End Sub


#Region "Input device"

    'get input devices
    Function GetInputDevices() As ArrayList
        Dim input_devices_list As ArrayList

        clear_error()
        input_devices_list = mDevices_obj.GetCaptureDevices()
        If input_devices_list Is Nothing Then
            set_error("GetInputDevices", "input device not found")
        End If

        Return input_devices_list
    End Function

    'set input device
    Function SetInputDevice(ByVal device_int As Integer, ByVal input_int As UInteger) As Boolean
        ' Holds the last device examined; it is used below only when ok_bln is True, that is, when
        ' it is the matching device.
        Dim capture_device_obj As CCaptureDevice = Nothing
        Dim input_devices_list As ArrayList
        Dim devices_int As Integer
        Dim ok_bln As Boolean

        ok_bln = False
        clear_error()
        input_devices_list = mDevices_obj.GetCaptureDevices()
        If Not input_devices_list Is Nothing Then
            devices_int = 0
            ' Linear search that stops at the first device whose DeviceNumber and InputNumber both
            ' match the arguments.
            While devices_int < input_devices_list.Count And Not ok_bln
                capture_device_obj = CType(input_devices_list(devices_int), CCaptureDevice)
                ok_bln = (capture_device_obj.DeviceNumber = device_int) And (capture_device_obj.InputNumber = input_int)
                devices_int += 1
            End While
        End If

        If ok_bln Then
            ' A device that exists but cannot be selected gets its own message, separate from
            ' "device not found".
            If mDevices_obj.SelectInput(capture_device_obj) Then
                ok_bln = True
            Else
                set_error("SetInputDevice", "device not selected")
                ok_bln = False
            End If
        Else
            set_error("SetInputDevice", "device not found")
        End If

        Return ok_bln
    End Function

    'set input volume
    Function SetInputVolume(ByVal level_int As Integer) As Boolean
        Dim ok_bln As Boolean

        clear_error()
        ok_bln = False
        ok_bln = mDevices_obj.SetInputVolume(level_int)
        If Not ok_bln Then
            set_error("SetInputVolume", "input volume not set")
        End If

        Return ok_bln
    End Function

    'open input file recording
    Function OpenInputFileStream(ByVal path_str As String) As Integer
        Dim stream_int As Integer

        ' 0 is the failure value; the error text is copied from the playback object's ErrorStr.
        stream_int = 0
        clear_error()
        If mPlayback_obj.OpenInputFile(path_str) Then
            stream_int = INPUT_FILE
        Else
            set_error("OpenInputFileStream", mPlayback_obj.ErrorStr)
        End If

        Return stream_int
    End Function

    'open input live recording
    Function OpenInputLiveStream(ByVal sampling_rate_int As Integer, ByVal writeMore_del As WriteMore) As Integer
        Dim stream_int As Integer

        stream_int = 0
        clear_error()
        ' Stored before the device is opened so write_captured_data can forward data as soon as
        ' the capture object delivers it. Only the rate is chosen here; bit depth and channel
        ' count come from the fixed BITS_PER_SAMPLE and AUDIO_CHANNELS.
        mWriteMore_del = writeMore_del
        If mCapture_obj.OpenInputDevice(sampling_rate_int, BITS_PER_SAMPLE, AUDIO_CHANNELS, AddressOf write_captured_data) Then
            stream_int = CAudio.INPUT_DEVICE
        Else
            set_error("OpenInputLiveStream", "device not available")
        End If

        Return stream_int
    End Function

    'begin device capture
    Function BeginCapture() As Boolean
        Dim ok_bln As Boolean

        ok_bln = False
        ' Neither this nor EndCapture clears or sets the error slot; False comes back when no
        ' capture object exists.
        If Not mCapture_obj Is Nothing Then
            ok_bln = mCapture_obj.BeginCapture()
        End If

        Return ok_bln
    End Function

    'end device capture
    Function EndCapture() As Boolean
        Dim ok_bln As Boolean

        ok_bln = False
        If Not mCapture_obj Is Nothing Then
            ok_bln = mCapture_obj.EndCapture()
        End If

        Return ok_bln
    End Function

    'read input file stream
    Function ReadInputStream(ByVal stream_int As Integer, ByVal requested_samples_int As Integer, ByRef out_samples_byt As Byte()) As Integer
        Dim samples_int As Integer

        clear_error()
        If stream_int = INPUT_FILE Then
            ' The request is in samples but the file is read in bytes, so it is scaled by
            ' BYTES_PER_SAMPLE going in and divided coming out; 0 or negative results pass through
            ' unscaled. CInt rounds halves to even, so if BYTES_PER_SAMPLE were 2 and 7 bytes came
            ' back, 3.5 would become 4.
            samples_int = mPlayback_obj.ReadInputFile(BYTES_PER_SAMPLE * requested_samples_int, out_samples_byt)
            If samples_int > 0 Then
                samples_int = CInt(samples_int / BYTES_PER_SAMPLE)
            End If
        Else
            set_error("ReadInputStream", "invalid stream number")
            ' -1 tells an invalid handle apart from 0 samples read.
            samples_int = -1
        End If

        Return samples_int
    End Function

#End Region

#Region "Output device"

    'open output stream
    Function OpenOutputStream(ByVal sampling_rate_int As Integer, _
                          ByVal audio_channels_int As Integer, _
                          ByVal readMore_del As ReadMore) As Integer
        Dim stream_int As Integer

        clear_error()
        ' Unlike capture, the caller chooses the channel count here; the delegate is stored first
        ' for the same reason as in OpenInputLiveStream.
        mReadMore_del = readMore_del
        If mPlayback_obj.OpenOutputDevice(sampling_rate_int, BITS_PER_SAMPLE, audio_channels_int, AddressOf read_playback_data) Then
            stream_int = OUTPUT_DEVICE
        Else
            set_error("OpenOutputStream", "device not available")
            stream_int = 0
        End If

        Return stream_int
    End Function

    'set output device volume
    Function SetOutputVolume(ByVal level_int As Integer) As Boolean
        Dim ok_bln As Boolean

        clear_error()
        If Not mPlayback_obj Is Nothing Then
            ok_bln = mPlayback_obj.SetOutputVolume(level_int)
        Else
            ok_bln = False
        End If

        If Not ok_bln Then
            set_error("SetOutputVolume", "CPlayback.SetOutputVolume(" & CType(level_int, String) & ") failed")
        End If

        Return ok_bln
    End Function

#End Region

#Region "Output device playback"

    'begin device playback
    Function PlayOutputStream(ByVal stream_int As Integer) As Boolean
        Dim ok_bln As Boolean

        clear_error()
        If stream_int = OUTPUT_DEVICE Then
            ' Only the OUTPUT_DEVICE handle returned by OpenOutputStream is accepted here and in
            ' the pause and stop functions below.
            ok_bln = mPlayback_obj.BeginPlayback()
            If Not ok_bln Then set_error("PlayOutputStream", "CPlayback.BeginPlayback() failed")
        Else
            set_error("PlayOutputStream", "invalid stream number")
            ok_bln = False
        End If

        Return ok_bln
    End Function

    'pause playback
    Function PauseOutputStream(ByVal stream_int As Integer) As Boolean
        Dim ok_bln As Boolean

        clear_error()
        If stream_int = OUTPUT_DEVICE Then
            ok_bln = mPlayback_obj.PausePlayback()
            If Not ok_bln Then set_error("PlayOutputStream", "CPlayback.PausePlayback() failed")
        Else
            set_error("PlayOutputStream", "invalid stream number")
            ok_bln = False
        End If

        Return ok_bln
    End Function

    'end playback
    Function StopOutputStream(ByVal stream_int As Integer) As Boolean
        Dim ok_bln As Boolean

        clear_error()
        If stream_int = OUTPUT_DEVICE Then
            ok_bln = mPlayback_obj.EndPlayback()
            If Not ok_bln Then set_error("PlayOutputStream", "CPlayback.EndPlayback() failed")
        Else
            set_error("PlayOutputStream", "invalid stream number")
            ok_bln = False
        End If

        Return ok_bln
    End Function

#End Region

#Region "Output file recorrding"

    'open file for recording
    Function OpenOutputFile(ByVal path_str As String, ByVal sampling_rate_int As Integer) As Boolean
        Dim ok_bln As Boolean

        ok_bln = False
        clear_error()
        ' Recorded wav files are written through the capture object, in the same fixed format as
        ' live capture.
        ok_bln = mCapture_obj.OpenOutputFile(path_str, sampling_rate_int, BITS_PER_SAMPLE, AUDIO_CHANNELS)
        If Not ok_bln Then
            set_error("OpenOutputFile", "could not create wav file " + path_str)
        End If

        Return ok_bln
    End Function

    'write samples to wav file
    Function WriteOutputFile(ByVal bytes_int As Integer, ByRef samples_byt As Byte()) As Boolean
        Dim ok_bln As Boolean

        clear_error()
        ok_bln = mCapture_obj.WriteOutputFile(bytes_int, samples_byt)
        If Not ok_bln Then
            set_error("WriteOutputFile", "could not write " & CType(bytes_int, String) & " bytes to wav file")
        End If

        Return ok_bln
    End Function

    'close wav file
    Sub CloseOutputFile()
        ' Does not clear the error slot, so ErrorStr still shows the previous call's outcome.
        Call mCapture_obj.CloseOutputFile()
    End Sub

#End Region

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    'set error
    Private Sub set_error(ByVal origin_str As String, _
                          ByVal error_str As String, _
                          Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        ' Messages read "CAudio.<origin>: <text>", for example "CAudio.SetInputDevice: device not
        ' found".
        mError_str = "CAudio." + origin_str + ": " + error_str
    End Sub

    'playback read call back
    Private Function read_playback_data(ByVal count_int As Integer, ByRef data_byt As Byte()) As Integer
        Dim ok_int As Integer

        ' Calls the delegate given to OpenOutputStream; it must not be Nothing once playback asks
        ' for data.
        ok_int = mReadMore_del(count_int, data_byt)

        Return ok_int
    End Function

    'capture write
    Private Function write_captured_data(ByVal count_int As Integer, ByRef data_byt As Byte()) As Boolean
        Dim ok_bln As Boolean

        ' Calls the delegate given to OpenInputLiveStream; its Boolean result goes straight back
        ' to the capture object.
        ok_bln = (mWriteMore_del(count_int, data_byt))

        Return ok_bln
    End Function

End Class
