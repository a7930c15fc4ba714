Option Strict On
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Threading
Imports GarveNex.CDemux

''' <summary>
''' Queues picture packets and shows one per Output call, pacing the DATA_AVAILABLE events by each
''' packet's duration_int.
''' </summary>
Friend Class CodecJpg
    '#############################################################################
    ' Class to handle media stream jpg data displaying images and captions
    ' Public:
    '       StartCodec()
    '       StopCodec()
    '       Input(packet_struct as packet) as boolean
    '       Output() as packet
    '############################################################################
    Implements ICodec

    '------------------------------------------------
    ' Properties
    '------------------------------------------------

    Public Shared Trace_obj As New TraceSwitch("CodecJpg", "CodecJpg")

    Dim mError_int As Integer
    Dim mError_str As String

    Dim mPlaybackPaused_bool As Boolean = False
    Dim mPackets_obj As Queue = New Queue
    Dim mPictureBox_obj As PictureBox = Nothing
    Dim mCaptionLabel_obj As Label = Nothing
    Dim mQuality_int As Integer
    Dim mWidth_int As Integer
    Dim mHeight_int As Integer

    Dim mQuitting_bool As Boolean = False
    ''' <summary>
    ''' Created disabled, since a due time and period of -1 mean the callback never runs until
    ''' Output arms it. The callback runs on a thread-pool thread.
    ''' </summary>
    Dim mTimer_obj As System.Threading.Timer = New System.Threading.Timer(AddressOf wake_up, Nothing, -1, -1)
    ''' <summary>
    ''' While True, Input queues packets silently, and the timer callback decides when the next
    ''' DATA_AVAILABLE is raised.
    ''' </summary>
    Dim mSleeping_bool As Boolean = False

    Private Event ICodec_CodecEvent As ICodec.CodecEventEventHandler Implements ICodec.CodecEvent

    ReadOnly Property ErrorCode() As Integer Implements ICodec.ErrorCode
        '--------------------------
        ' Last error code (0 = OK)
        ' ErrorCode() as integer
        '-------------------
        Get
            Return mError_int
        End Get
    End Property

    ReadOnly Property ErrorStr As String Implements ICodec.ErrorStr
        '--------------------------
        ' Error code to string
        ' ErrorStr() as string
        '-------------------
        Get
            Return CStr(IIf(mError_int <> 0, mError_str, ""))
        End Get
    End Property

    ReadOnly Property QueueCount() As Integer Implements ICodec.QueueCount
        '--------------------------
        ' Number of packets in playback buffer
        '--------------------
        Get
            Return mPackets_obj.Count
        End Get
    End Property

    ReadOnly Property PlaybackBufferLevel() As Single Implements ICodec.PlaybackBufferLevel
        '--------------------------
        ' ratio between the actual player buffer length and its capacity
        '--------------------
        Get
            ' Always 1 because this codec keeps no player buffer.
            Return 1
        End Get
    End Property

    Property PlaybackPaused() As Boolean Implements ICodec.PlaybackPaused
        '--------------------------
        ' StandBy mode activation
        ' Withdraw all data before activating it to
        ' clear up delay (if player active)
        '--------------------
        Get
            Return mPlaybackPaused_bool
        End Get
        Set(value As Boolean)
            mPlaybackPaused_bool = value
            ' Pausing also silences DATA_AVAILABLE from Input. Unpausing clears the flag without
            ' raising an event, so display resumes with the next Input.
            mSleeping_bool = value
        End Set
    End Property

    Property Display() As PictureBox
        '--------------------------
        ' Display output to
        '--------------------------
        Get
            Return mPictureBox_obj
        End Get
        Set(value As PictureBox)
            mPictureBox_obj = value
        End Set
    End Property

    Public Property Caption() As Label
        '--------------------------
        ' Caption output to
        Get
            Return mCaptionLabel_obj
        End Get
        Set(value As Label)
            mCaptionLabel_obj = value
        End Set
    End Property

    Property Quality() As Integer
        '------------------------
        ' Jpeg Image quality 0-100%
        '-----------------------------
        Get
            Return mQuality_int
        End Get
        Set(value As Integer)
            mQuality_int = value
        End Set
    End Property

    Property Width() As Integer
        '------------------------
        ' Image width
        '-----------------------------
        Get
            Return mWidth_int
        End Get
        Set(value As Integer)
            mWidth_int = value
        End Set
    End Property

    Property Height() As Integer
        '------------------------
        ' Image height
        '-----------------------------
        Get
            Return mHeight_int
        End Get
        Set(value As Integer)
            mHeight_int = value
        End Set
    End Property

    Public Sub New()
        '----------------------
        ' Constructor
        ' New() as object
        '----------------
    End Sub


    Sub StartCodec() Implements ICodec.StartCodec
        '----------------------------
        ' Start the codec
        ' StartCodec()
        '----------------------------

        clear_error()
        mQuitting_bool = False
        ' The codec starts paused, so Output does nothing until PlaybackPaused is set to False.
        mPlaybackPaused_bool = True
        ' A restart after StopCodec needs a new timer.
        If mTimer_obj Is Nothing Then mTimer_obj = New System.Threading.Timer(AddressOf wake_up, Nothing, -1, -1)


    End Sub

    Sub StopCodec() Implements ICodec.StopCodec
        '-------------------------------
        ' Stop the codec
        ' no error if called while stopped
        ' StopCodec() 
        '----------------
        clear_error()
        ' Disarms the timer before disposing it, under the lock that a late timer callback takes.
        ' A second call finds no timer; StartCodec makes a new one.
        SyncLock mPackets_obj
            If mTimer_obj IsNot Nothing Then
                mTimer_obj.Change(-1, -1)
                mTimer_obj.Dispose()
            End If
            mTimer_obj = Nothing
        End SyncLock
        mPictureBox_obj = Nothing
        ' From here on Input discards packets.
        mQuitting_bool = True
        mPlaybackPaused_bool = False

    End Sub

    Function Input(ByVal packet_struct As CDemux.Packet) As Boolean Implements ICodec.Input
        '-------------------------------------
        ' Input packet into jpg object queue
        ' and signal available data if not
        ' in standby status
        ' Input(packet) as boolean
        '-------------------------------

        clear_error()
        If Not mQuitting_bool Then
            SyncLock mPackets_obj
                mPackets_obj.Enqueue(packet_struct)
            End SyncLock
            If Not mSleeping_bool Then RaiseCodecEvent(CDemux.CodecEvents.DATA_AVAILABLE, "")
        End If

        Return True

    End Function


    ''' <summary>
    ''' When not paused, at least one packet must be queued, since Queue.Dequeue throws on an empty
    ''' queue. While paused the default packet is returned and the queue is untouched.
    ''' </summary>
    Function Output() As CDemux.Packet Implements ICodec.Output
        '-------------------------------------
        ' Dequeue packet from jpg object and display it
        ' Output()
        '-------------------------------
        Dim packet_struct As Packet = Nothing
        Dim start_dat As DateTime
        Dim delay_int As Integer
        Dim kf_float As Single

        ' A stopped codec outputs nothing.
        If Not mPlaybackPaused_bool And Not mQuitting_bool Then

            start_dat = Now
            ' hold back codec events
            mSleeping_bool = True
            clear_error()
            SyncLock mPackets_obj
                packet_struct = CType(mPackets_obj.Dequeue, Packet)
            End SyncLock

            ' Caption must be assigned whenever Display is, because display_caption uses it
            ' without a check.
            If (packet_struct.length_int > 0 AndAlso mPictureBox_obj IsNot Nothing) Then
                display_image(packet_struct.data_byt, mPictureBox_obj)
                display_caption(packet_struct.data_byt, mCaptionLabel_obj)
            End If

            ' The display time is subtracted so each picture stays up for its duration. Example: a
            ' 1000 ms duration with 120 ms spent decoding gives an 880 ms delay.
            delay_int = packet_struct.duration_int - CInt(Now.Subtract(start_dat).TotalMilliseconds)
            ' the timer in order to work needs a delay parameter greater than 0
            If delay_int <= 0 Then delay_int = 1
            ' Buffer overrun, accelerate
            If mPackets_obj.Count > 40 And delay_int > 1 Then
                ' Shortens the wait by 1% for each packet above 40. Example: with 50 queued the
                ' factor is 0.9, so 880 ms becomes 792 ms.
                kf_float = CSng(1 - (mPackets_obj.Count - 40) * 0.01)
                delay_int = CInt(delay_int * kf_float)
                ' the timer in order to work needs a delay parameter greater than 0; above 140
                ' queued packets the factor is negative
                If delay_int <= 0 Then delay_int = 1
            End If
            ' re-enable data available events, unless a StopCodec on the demux thread has
            ' released the timer meanwhile
            SyncLock mPackets_obj
                If mTimer_obj IsNot Nothing Then mTimer_obj.Change(delay_int, -1)
            End SyncLock

        End If
        Return packet_struct
    End Function

    Private Sub wake_up(state As Object)
        '------------------------
        ' Timer trigger callback handler
        '----------------------
        ' StopCodec may have released the timer while this callback was queued.
        SyncLock mPackets_obj
            If mTimer_obj Is Nothing Then Return
            mTimer_obj.Change(-1, -1)
        End SyncLock
        ' With packets waiting, the event is raised while mSleeping_bool stays True, so Input adds
        ' no extra events. With an empty queue the flag is cleared and the next Input raises the
        ' event.
        If mPackets_obj.Count > 0 Then
            RaiseCodecEvent(CDemux.CodecEvents.DATA_AVAILABLE, "")
        Else
            mSleeping_bool = False
        End If

    End Sub


    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub
    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CodecJpg." & origin_str & ": " & error_str
    End Sub

    Private Sub RaiseCodecEvent(id_event_int As CDemux.CodecEvents, text_str As String)
        '--------------------------------------
        ' Raise codec Event to player
        ' RaiseCodecEvent(id_event_int as CodecEvents, text_str as string)
        '-------------------------
        RaiseEvent ICodec_CodecEvent(id_event_int, text_str)
    End Sub

    Private Function save_packet(ByVal packet_struct As CDemux.Packet, ByVal folder_str As String) As String
        '----------------------------------------------
        ' save jpeg packet into jpg file
        '----------------------------------------------
        Dim file_str = folder_str & "\" & Format(Now, "yyyyMMdd_HH-mm-ss.fff") & ".jpg"
        ' CreateNew throws if a file with the same millisecond timestamp already exists.
        Dim stream_obj As New System.IO.FileStream(file_str, FileMode.CreateNew)
        Dim bin_tw = New BinaryWriter(stream_obj)

        bin_tw.Write(packet_struct.data_byt)
        bin_tw.Close()
        stream_obj.Close()
        save_packet = file_str
    End Function

    Private Function display_image(ByVal data_byt() As Byte, pic_obj As PictureBox) As Boolean
        '-------------------------------------------
        ' Convert jpeg data into a bitmap image
        ' and display it resized into the picture box
        ' display_image(data_byt() as byte, pic_obj as PictureBox) as boolean
        ' Returns: true on success
        '-------------------------------------------
        Dim stream_obj As New MemoryStream(data_byt)
        Dim status_bool As Boolean
        Dim bitm_obj As Bitmap = Nothing

        clear_error()
        Try
            ' A decoded image that is not a Bitmap makes the cast fail, which is reported like a
            ' decode error.
            bitm_obj = CType(Image.FromStream(stream_obj), Bitmap)
            status_bool = True
        Catch ex As Exception
            set_error("display_image", ex.Message)
            status_bool = False
        End Try
        If status_bool Then
            'bitmap is the image and we assign it to a picturebox
            pic_obj.Image = Common.Resize(bitm_obj, pic_obj.Width, pic_obj.Height, True)
            ' Only the resized copy is kept in the picture box, and the decoded bitmap is released
            ' here.
            bitm_obj.Dispose()
            bitm_obj = Nothing
        End If
        ' The decoded bitmap reads from the stream until it is resized, so the stream closes last.
        stream_obj.Close()

        display_image = status_bool
    End Function

    ''' <summary>
    ''' Returns True when a caption is shown or when none follows the image. Because it clears
    ''' errors first, ErrorCode afterwards reflects only this call, not display_image.
    ''' </summary>
    Private Function display_caption(ByVal data_byt() As Byte, label_caption_obj As Label) As Boolean
        '----------------------------------------------------
        ' displays caption metadata if any
        ' Data structure
        ' jpeg data ... FFD9 <metainfo> ... </metainfo>
        '------------------------------------------
        Dim first_idx_int, ff_idx_int, last_idx_int As Integer
        Dim status_bool As Boolean = False

        clear_error()
        ' Cleared first so a picture without a caption never shows the previous title.
        label_caption_obj.Text = ""
        ' Search for XML sequence after the jpeg end marker
        first_idx_int = -1
        last_idx_int = data_byt.Length - 1
        Dim last_str_idx_int As Integer = last_idx_int
        ' Scans backwards for the last FF byte followed by D9, the JPEG end marker, and treats
        ' everything after it as the caption XML. UTF-8 text never contains the byte FF, so a
        ' UTF-8 caption cannot hide a false marker. An FF in the final byte is skipped because no
        ' byte follows it.
        Do While last_str_idx_int > 1
            ff_idx_int = Array.LastIndexOf(data_byt, CByte(255), last_str_idx_int)
            ' jpeg end marker FFD9
            If ff_idx_int < last_idx_int Then
                If data_byt(ff_idx_int + 1) = 217 Then
                    first_idx_int = ff_idx_int + 1
                    Exit Do
                ElseIf ff_idx_int < 0 Then
                    Exit Do
                End If
            End If
            last_str_idx_int = ff_idx_int - 1
        Loop

        If first_idx_int >= 0 Then
            ' Example: in a 100-byte packet with FF at 80 and D9 at 81, bytes 82 to 99 are
            ' decoded, a length of 99 - 81 = 18. A D9 in the final byte means there is no caption,
            ' which counts as success.
            If first_idx_int < last_idx_int Then
                Dim metainfo_obj As CMetaInfo
                metainfo_obj = New CMetaInfo
                ' decode binary 
                metainfo_obj.Xml = System.Text.Encoding.UTF8.GetString(data_byt, first_idx_int + 1, last_idx_int - first_idx_int)

                If metainfo_obj.ErrorCode = 0 Then
                    With label_caption_obj
                        .Text = metainfo_obj.Title
                        .Anchor = AnchorStyles.None
                        If mPictureBox_obj.Width > .Width Then
                            ' Centres the label under the picture. Example: a picture with Left 10
                            ' and Width 320 and a label with Width 120 gives Left 110. CInt rounds
                            ' halves to even.
                            .Left = mPictureBox_obj.Left + CInt((mPictureBox_obj.Width - .Width) / 2)
                        Else
                            .Left = mPictureBox_obj.Left
                        End If

                        ' Places the label 5 pixels below the picture.
                        .Top = mPictureBox_obj.Top + mPictureBox_obj.Height + 5
                        .Anchor = AnchorStyles.Bottom
                    End With
                    status_bool = True
                Else
                    set_error("display_caption", metainfo_obj.ErrorStr)
                End If
            Else
                status_bool = True
            End If
        Else
            ' No end marker was found, so the caption stays empty and False is returned.
            set_error("display_caption", "invalid JPG file")
        End If
        Return status_bool
    End Function

End Class
