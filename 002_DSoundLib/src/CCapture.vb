Imports Microsoft.DirectX.DirectSound
Imports System.Threading

''' <summary>
''' Wraps one DirectSound capture device. Captured audio goes into a looping buffer split into
''' NOTIFICATIONS_COUNT equal pieces, and a worker thread passes each finished piece to the
''' WriteMore delegate.
''' </summary>
Public Class CCapture


#Region "Declarations"


    '-public constants-----------------------------------------------------------

    Public Const NOTIFICATIONS_COUNT As Integer = 16


    '-private variables----------------------------------------------------------

    Private mCapture_Status_int As Stream_Status

    Private mWaveWriter_obj As CWaveWriter

    Private mSoundCapture_obj As Capture
    Private mBuffer_obj As CaptureBuffer
    Private mBufferLength_int As Integer
    Private mAutoEvent_obj As AutoResetEvent
    Private mNotify_obj As Notify

    Private mNotifySize_int As Integer

    Private mInfo_struct As Stream_Info

    ''' <summary>
    ''' Called on the worker thread with each block of captured bytes. Returning False ends the
    ''' capture loop, and the status then goes to STOPPED.
    ''' </summary>
    Private mWriteMore_del As WriteMore


    '-events--------------------------------------------------------------------

    Event StatusChanged(ByVal new_status_int As Stream_Status)


    '-enumeration----------------------------------------------------------------

    Enum Stream_Status
        UNDEF = -1
        STOPPED
        CAPTURING
        STALLED
        STOPPING
    End Enum


    '-structure------------------------------------------------------------------

    Structure Stream_Info

        Dim channels_int As Integer
        Dim bits_per_sample_int As Integer
        Dim sampling_rate_int As Integer

    End Structure


    '-delegate------------------------------------------------------------------

    Delegate Function WriteMore(ByVal count_int As Integer, ByRef data_byt() As Byte) As Boolean


#End Region


#Region "Constructor"


    Public Sub New()

        mCapture_Status_int = Stream_Status.STOPPED

        mBuffer_obj = Nothing
        mBufferLength_int = 0

        mAutoEvent_obj = Nothing

        mNotify_obj = Nothing

        mSoundCapture_obj = New Capture

        Status = Stream_Status.STOPPED

    End Sub


#End Region


#Region "Properties"


    ''' <summary>
    ''' The setter raises StatusChanged on every assignment, even if the value is unchanged. The
    ''' worker thread sets STOPPED, so handlers can run on that thread rather than the caller's.
    ''' </summary>
    Public Property Status() As Stream_Status
        Get
            Return mCapture_Status_int
        End Get
        Set(ByVal value As Stream_Status)
            mCapture_Status_int = value
            RaiseEvent StatusChanged(value)
        End Set
    End Property


    Public ReadOnly Property StreamInfo() As Stream_Info
        Get
            Return mInfo_struct
        End Get
    End Property


#End Region


#Region "Custom methods - main"


    ''' <summary>
    ''' Must be called before BeginCapture, because BeginCapture and the worker use the buffer and
    ''' event created here. Calling it again replaces the previous buffer and notify object. It
    ''' always returns True; failures come out as exceptions.
    ''' </summary>
    Public Function OpenInputDevice(ByVal sampling_rate_int As Integer, _
                                 ByVal bits_per_sample_int As Integer, _
                                 ByVal audio_channels_int As Integer, _
                                 ByVal writeMore_del As WriteMore) _
                                 As Boolean


        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean = False

        Dim buffer_descript As CaptureBufferDescription
        Dim index_int As Integer

        Dim pos_notify_arr() As BufferPositionNotify

        Dim wave_format As WaveFormat

        Const MINIMUM_NOTIFICATION_SIZE_INT As Integer = 1024


        '-code------------------------------------------------------------------

        'store write more delegate
        mWriteMore_del = writeMore_del

        'store new capture information
        mInfo_struct.channels_int = audio_channels_int
        mInfo_struct.sampling_rate_int = sampling_rate_int
        mInfo_struct.bits_per_sample_int = bits_per_sample_int

        'set capture format
        wave_format = New WaveFormat
        wave_format.FormatTag = WaveFormatTag.Pcm
        wave_format.BitsPerSample = bits_per_sample_int
        wave_format.Channels = audio_channels_int
        wave_format.SamplesPerSecond = sampling_rate_int
        ' Bytes per frame of all channels, for example 2 channels * 16 bits / 8 = 4, which gives 4
        ' * 44100 = 176400 bytes per second.
        wave_format.BlockAlign = (wave_format.Channels * wave_format.BitsPerSample) / 8
        wave_format.AverageBytesPerSecond = wave_format.BlockAlign * wave_format.SamplesPerSecond

        'setting notify offset
        'buffer will be split into NOTIFICATIONS_COUNT pieces
        'no point in trying to capture less than MINIMUM_NOTIFICATION_SIZE_INT bytes
        mNotifySize_int = IIf(wave_format.AverageBytesPerSecond / 8 < MINIMUM_NOTIFICATION_SIZE_INT, _
                              MINIMUM_NOTIFICATION_SIZE_INT, _
                              wave_format.AverageBytesPerSecond / 8)
        'make sure that NotifySize corresponds to a sample boundary
        mNotifySize_int -= (mNotifySize_int Mod wave_format.BlockAlign)

        'set buffer description
        buffer_descript = New CaptureBufferDescription
        ' The piece size is an eighth of a second of audio, at least 1024 bytes, rounded down to
        ' whole frames. For example, 176400 / 8 = 22050, and 22050 - (22050 mod 4) = 22048, so the
        ' buffer holds 16 * 22048 = 352768 bytes. At 8000 Hz mono 8 bit, 1000 is raised to 1024.
        buffer_descript.BufferBytes = mNotifySize_int * NOTIFICATIONS_COUNT
        buffer_descript.Format = wave_format
        buffer_descript.WaveMapped = True

        'set capture buffer
        If Not mBuffer_obj Is Nothing Then
            ' The old buffer is disposed before a new one is created, so reopening never leaves
            ' two capture buffers on the device.
            mBuffer_obj.Dispose()
            mBuffer_obj = Nothing
        End If
        mBuffer_obj = New CaptureBuffer(buffer_descript, mSoundCapture_obj)
        mBufferLength_int = buffer_descript.BufferBytes

        'create auto event
        mAutoEvent_obj = New AutoResetEvent(False)

        'specify capture buffer to notify at the end of each piece
        ReDim pos_notify_arr(NOTIFICATIONS_COUNT - 1)
        For index_int = 0 To UBound(pos_notify_arr)
            ' Each piece signals at its last byte: piece 0 at 22047, piece 1 at 44095, and so on.
            ' The event fires once for each filled piece.
            pos_notify_arr(index_int).Offset = mNotifySize_int * index_int + mNotifySize_int - 1
            ' Every position shares one event handle, so the worker cannot tell which piece fired.
            ' It reads the buffer positions instead.
            pos_notify_arr(index_int).EventNotifyHandle = mAutoEvent_obj.Handle
        Next

        'create Notify object
        If Not mNotify_obj Is Nothing Then
            mNotify_obj.Dispose()
            mNotify_obj = Nothing
        End If
        mNotify_obj = New Notify(mBuffer_obj)
        mNotify_obj.SetNotificationPositions(pos_notify_arr)

        'operation successful
        success_bool = True

        Return success_bool

    End Function

    ''' <summary>
    ''' Returns False if already capturing. A worker thread is started only when the status is
    ''' STOPPED. It blocks on the event until the buffer signals, so starting it before the buffer
    ''' is harmless.
    ''' </summary>
    Public Function BeginCapture() As Boolean

        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean = False


        '-code------------------------------------------------------------------

        If Status <> Stream_Status.CAPTURING Then

            'start new thread to write captured data to file
            If Status = Stream_Status.STOPPED Then
                With New Thread(AddressOf writeout_buffer)
                    .Start()
                End With
            End If

            'begin capture
            Status = Stream_Status.CAPTURING
            ' True makes the buffer loop, so capture wraps back to offset 0 after the last piece.
            mBuffer_obj.Start(True)

            success_bool = True
        End If

        Return success_bool

    End Function

    ''' <summary>
    ''' Blocks the caller until the worker sets STOPPED. Set wakes the worker even when no piece is
    ''' pending, so it sees STOPPING. Returns False if the status is not CAPTURING, for example
    ''' after the delegate has already ended the loop.
    ''' </summary>
    Public Function EndCapture() As Boolean

        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean = False


        '-code------------------------------------------------------------------

        If Status = Stream_Status.CAPTURING Then

            'set to stopping, unless the worker has set STOPPED since the check
            SyncLock Me
                If Status <> Stream_Status.STOPPED Then Status = Stream_Status.STOPPING
            End SyncLock

            'stop capture buffer
            mBuffer_obj.Stop()

            'signal event to allow last buffer to be processed
            mAutoEvent_obj.Set()

            'wait for stopped status
            Do Until Status = Stream_Status.STOPPED
                ' Polls every 100 ms. Calling this from a StatusChanged handler on the worker
                ' thread would wait on itself.
                Thread.Sleep(100)
            Loop

            'success
            success_bool = True

        End If

        Return success_bool

    End Function


    ''' <summary>
    ''' Uses the format from the last OpenInputDevice. Before that call all three values are zero.
    ''' </summary>
    Public Function OpenOutputFile(ByVal path_str As String) As Boolean

        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean = False


        '-code------------------------------------------------------------------

        success_bool = OpenOutputFile(path_str, _
                                      mInfo_struct.sampling_rate_int, _
                                      mInfo_struct.bits_per_sample_int, _
                                      mInfo_struct.channels_int)

        Return success_bool

    End Function

    Public Function OpenOutputFile(ByVal path_str As String, _
                                   ByVal sampling_rate_int As Integer, _
                                   ByVal bits_per_sample_int As Integer, _
                                   ByVal audio_channels_int As Integer) _
                                   As Boolean

        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean = False


        '-code------------------------------------------------------------------

        Try
            ' Any exception from the writer gives False, and the field keeps its previous writer.
            mWaveWriter_obj = New CWaveWriter(path_str, _
                                              audio_channels_int, _
                                              sampling_rate_int, _
                                              bits_per_sample_int, _
                                              True)
            success_bool = True
        Catch
            'do nothing
        End Try

        Return success_bool

    End Function

    ''' <summary>
    ''' Its signature matches WriteMore, so it can be passed as the capture delegate. OpenOutputFile
    ''' must have succeeded first.
    ''' </summary>
    Public Function WriteOutputFile(ByVal bytes_int As Integer, _
                                    ByRef samples_byt() As Byte) _
                                    As Boolean

        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean


        '-code------------------------------------------------------------------

        success_bool = mWaveWriter_obj.Write(bytes_int, samples_byt)

        Return success_bool

    End Function

    Public Sub CloseOutputFile()

        '-code------------------------------------------------------------------

        mWaveWriter_obj.Close()

    End Sub


    ''' <summary>
    ''' The rate is truncated to whole kHz: 44100 gives 44, 11025 gives 11, 22050 gives 22. Rates
    ''' such as 8000 (8) match no case and return False. Any channel count other than 1 is treated
    ''' as stereo, and any sample size other than 8 as 16 bit.
    ''' </summary>
    Public Function IsFormatSupported(ByVal sampling_rate_hz As Integer, _
                                      ByVal channels_int As Integer, _
                                      ByVal sample_size_int As Integer) _
                                      As Boolean

        '-declarations----------------------------------------------------------

        Dim success_bool As Boolean = False
        Dim freq_int As Integer

        Dim caps As CaptureCaps


        '-code------------------------------------------------------------------

        freq_int = Int(sampling_rate_hz / 1000)

        caps = mSoundCapture_obj.Caps
        Select Case freq_int
            Case 11  'eleven
                If channels_int = 1 Then 'mono
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format11KhzMono8Bit
                    Else  '16 bit
                        success_bool = caps.Format11KhzMono16Bit
                    End If
                Else 'stereo
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format11KhzStereo8Bit
                    Else  '16 bit
                        success_bool = caps.Format11KhzStereo16Bit
                    End If
                End If

            Case 22  'twenty two
                If channels_int = 1 Then 'mono
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format22KhzMono8Bit
                    Else  '16 bit
                        success_bool = caps.Format22KhzMono16Bit
                    End If
                Else 'stereo
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format22KhzStereo8Bit
                    Else  '16 bit
                        success_bool = caps.Format22KhzStereo16Bit
                    End If
                End If

            Case 44  'forty four
                If channels_int = 1 Then 'mono
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format44KhzMono8Bit
                    Else  '16 bit
                        success_bool = caps.Format44KhzMono16Bit
                    End If
                Else 'stereo
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format44KhzStereo8Bit
                    Else  '16 bit
                        success_bool = caps.Format44KhzStereo16Bit
                    End If
                End If

            Case 48  'forty eight
                If channels_int = 1 Then 'mono
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format48KhzMono8Bit
                    Else  '16 bit
                        success_bool = caps.Format48KhzMono16Bit
                    End If
                Else 'stereo
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format48KhzStereo8Bit
                    Else  '16 bit
                        success_bool = caps.Format48KhzStereo16Bit
                    End If
                End If

            Case 96  'ninety six
                If channels_int = 1 Then 'mono
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format96KhzMono8Bit
                    Else  '16 bit
                        success_bool = caps.Format96KhzMono16Bit
                    End If
                Else 'stereo
                    If sample_size_int = 8 Then '8 bit
                        success_bool = caps.Format96KhzStereo8Bit
                    Else  '16 bit
                        success_bool = caps.Format96KhzStereo16Bit
                    End If
                End If
        End Select

        Return success_bool

    End Function


#End Region


#Region "Custom methods - internal"


    ''' <summary>
    ''' Worker loop. After each signal it hands on every whole piece between the last read offset
    ''' and the read position. It ends on STOPPING or when the delegate fails, then stops the
    ''' buffer again and sets STOPPED, which releases EndCapture.
    ''' </summary>
    Private Sub writeout_buffer()

        '-declarations----------------------------------------------------------

        Dim capture_position_int As Integer
        Dim data_start_int As Integer = 0
        Dim read_position_int As Integer
        Dim write_failed_bool As Boolean = False


        '-code------------------------------------------------------------------

        'loop while capturing
        Do
            'wait for start signal
            mAutoEvent_obj.WaitOne(-1, True)

            ' The position is read before the status check. When the status is STOPPING, nothing
            ' more is read from the buffer.
            mBuffer_obj.GetCurrentPosition(capture_position_int, read_position_int)

            'check to see if stop has been signalled
            If Status <> Stream_Status.STOPPING Then

                'declare variables
                Dim data_byt() As Byte
                Dim byte_count_int As Integer
                ' Read takes its length as an array of sizes, so the byte count is held in a
                ' one-element array.
                Dim read_bytes_arr() As Integer = {read_position_int - data_start_int}

                'check for negative amount to capture (loop figure)
                If read_bytes_arr(0) < 0 Then
                    ' The read position has wrapped past the end. For example, a start of
                    ' 330720 and a read position of 5000 give -325720 + 352768 = 27048.
                    read_bytes_arr(0) += mBufferLength_int
                End If
                ' Only whole pieces are taken: 27048 becomes 22048. The remaining part of a piece
                ' stays for the next signal.
                read_bytes_arr(0) -= read_bytes_arr(0) Mod mNotifySize_int

                'check to see if data available
                If read_bytes_arr(0) > 0 Then

                    'redim array to allocate room for new data
                    ReDim data_byt(read_bytes_arr(0) - 1)

                    'get audio from buffer
                    data_byt = mBuffer_obj.Read(data_start_int, _
                                                GetType(Byte), _
                                                LockFlag.None, _
                                                read_bytes_arr)

                    byte_count_int = data_byt.Length

                    'write to file
                    If mWriteMore_del.Invoke(byte_count_int, data_byt) Then
                        ' The read offset advances only after a successful write, wrapping modulo
                        ' the buffer length: (330720 + 22048) mod 352768 = 0.
                        data_start_int = (data_start_int + byte_count_int) Mod mBufferLength_int
                    Else
                        'error writing to file - terminate
                        write_failed_bool = True
                    End If

                End If

            End If

            'continue until requested to stop or been told to stop
        Loop Until write_failed_bool OrElse Status = Stream_Status.STOPPING


        'stop the sound buffer
        mBuffer_obj.Stop()

        'change to stopped status
        SyncLock Me
            Status = Stream_Status.STOPPED
        End SyncLock

    End Sub


#End Region


End Class
