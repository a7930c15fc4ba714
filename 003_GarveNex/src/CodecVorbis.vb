' Decodes Vorbis audio packets handed to Input and plays the result. Each packet goes to
' CVorbisDecoder, and every chunk of PCM it yields is pushed straight into CPlay, so Output has
' nothing to return. Packets that start with the metainfo signature are not decoded. Their XML is
' queued with a due time of now plus the audio already buffered, and on a later Input the title is
' raised as a DATA_AVAILABLE event once that time has passed. SamplingRate and Bitrate must be set
' before StartCodec, which leaves the player paused; after Dispose, StartCodec only records an
' error.
Option Strict On
Imports System.IO
Imports GarveNex.CDemux

Friend Class CodecVorbis
    '#############################################################################
    ' Class to handle media stream vorbis decoding
    ' Public:
    '       Dispose()
    '       StartCodec()
    '       StopCodec()
    '       Input(packet_struct as packet) as boolean
    '       Output() as packet
    '############################################################################
    Implements ICodec

    '------------------------------------------------
    ' Properties
    '------------------------------------------------

    Public Const TraceBassLib As Boolean = False

    Public Shared Trace_obj As New TraceSwitch("CodecVorbis", "CodecVorbis")

    Private Event ICodec_CodecEvent As ICodec.CodecEventEventHandler Implements ICodec.CodecEvent
    Dim mError_int As Integer
    Dim mError_str As String

    ''' <summary>
    ''' Set by StopCodec and cleared by StartCodec. While it is set, Input ignores packets and the
    ''' decoder drain loop ends early.
    ''' </summary>
    Dim mQuitting_bool As Boolean
    ''' <summary>
    ''' Set by Dispose. StartCodec checks it before it touches the decoder.
    ''' </summary>
    Dim mReleased_bool As Boolean = False

    Dim mSamplingRate_int As Integer
    Dim mBitRate_int As Integer

    Dim mMute_bool As Boolean = False
    ''' <summary>
    ''' Remembered volume. While muted, only this value changes, and unmuting restores it to the
    ''' player.
    ''' </summary>
    Dim mPlaybackVolume_int As Integer

    Dim mPlayer_obj As CPlay
    Dim mVorbisDecoder_obj As CVorbisDecoder

    ''' <summary>
    ''' Pending captions in arrival order. Input looks only at the head, and removes at most one per
    ''' call.
    ''' </summary>
    Private mMetaInfoQueue_obj As Queue
    Private Structure MetaInfoQueueItem
        Public play_dat As Date
        Public xml_str As String
    End Structure

    ''' <summary>
    ''' Bytes per 16-bit PCM sample, used with AUDIO_CHANNELS to turn buffered byte counts into
    ''' time.
    ''' </summary>
    Const SIZEOF_SHORT As Integer = 2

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
        ' Number of bytes in playback buffer
        '--------------------
        Get
            Return mPlayer_obj.BufferedLength
        End Get
    End Property

    ReadOnly Property PlaybackBufferLevel() As Single Implements ICodec.PlaybackBufferLevel
        '--------------------------
        ' ratio between the actual player buffer length and a 15 seconds buffer
        '--------------------
        Get
            ' Bytes that 15 seconds of audio take up. At 44100 Hz with 2 channels that is
            ' 44100*2*2*15 = 2,646,000, so 1,323,000 buffered bytes gives 0.5. A zero sampling
            ' rate makes the floating division yield infinity or NaN instead of throwing.
            Dim buffer_int As Integer = mSamplingRate_int * SIZEOF_SHORT * AUDIO_CHANNELS * 15

            Return CSng(mPlayer_obj.BufferedLength / buffer_int)
        End Get
    End Property

    Property PlaybackPaused() As Boolean Implements ICodec.PlaybackPaused
        '--------------------------
        ' StandBy mode activation
        ' Withdraw all data before activating it to
        ' clear up delay (if player active)
        '--------------------
        Get
            Return mPlayer_obj.PlaybackPaused
        End Get
        Set(value As Boolean)
            ' Delegated to the player. StartCodec sets it to True, so playback waits until a
            ' caller clears it.
            mPlayer_obj.PlaybackPaused = value
        End Set
    End Property

    Property SamplingRate() As Integer
        '--------------------------
        ' Sampling rate
        '--------------------
        Get
            Return mSamplingRate_int
        End Get
        Set(value As Integer)
            mSamplingRate_int = value
        End Set
    End Property

    Property Bitrate() As Integer
        '--------------------------
        ' Bit rate
        '--------------------
        Get
            Return mBitRate_int
        End Get
        Set(value As Integer)
            mBitRate_int = value
        End Set
    End Property


    Property PlaybackVolume() As Integer
        '------------------------
        ' Playback volume 0-10000
        '-----------------------------
        Get
            Return mPlaybackVolume_int
        End Get
        Set(value As Integer)
            mPlaybackVolume_int = value
            ' While muted, the player stays at zero and only the stored value changes.
            If Not mMute_bool Then mPlayer_obj.PlaybackVolume = value
        End Set
    End Property

    Property Mute() As Boolean
        '------------------------
        ' Mute 
        '-----------------------------
        Get
            Return mMute_bool
        End Get
        Set(value As Boolean)
            If value Then
                ' Muting zeroes the player volume but keeps mPlaybackVolume_int for the unmute.
                mPlayer_obj.PlaybackVolume = 0
            Else
                mPlayer_obj.PlaybackVolume = mPlaybackVolume_int
            End If
            mMute_bool = value
        End Set
    End Property

    Public Sub New()
        '----------------------
        ' Constructor
        ' New() as object
        '----------------
        mVorbisDecoder_obj = New CVorbisDecoder
        mPlayer_obj = New CPlay
        mMetaInfoQueue_obj = New Queue
        mQuitting_bool = False
    End Sub

    ''' <summary>
    ''' Drops the decoder and the player and marks the codec released; StartCodec afterwards records
    ''' an error instead of restarting.
    ''' </summary>
    Public Sub Dispose()
        '------------------------------
        ' Release instances initialized by this class
        ' if they stem from the  same DLL and the DLL
        ' is released as well
        ' Dispose()
        '--------------------
        mVorbisDecoder_obj = Nothing
        mPlayer_obj = Nothing
        mReleased_bool = True
    End Sub

    Sub StartCodec() Implements ICodec.StartCodec
        '----------------------------
        ' Start the codec
        ' StartCodec()
        '----------------------------
        clear_error()
        mQuitting_bool = False
        If Not mReleased_bool Then
            ' The player is configured and started only when the decoder accepts the channel
            ' count, sampling rate and bit rate.
            If mVorbisDecoder_obj.StartDecoder(AUDIO_CHANNELS, mSamplingRate_int, mBitRate_int) Then
                mPlayer_obj.SamplingRate = mSamplingRate_int
                mPlayer_obj.StartPlayer()
                mPlayer_obj.PlaybackPaused = True
            Else
                set_error("StartCodec", "Decoder failed to start")
            End If
        Else
            set_error("StartCodec", "Encoder released, cannot be restarted")
        End If

    End Sub

    Sub StopCodec() Implements ICodec.StopCodec
        '-------------------------------
        ' Stop the codec
        ' no error if called while stopped
        ' StopCodec() 
        '----------------
        clear_error()
        ' The player is stopped before the decoder. A decoder failure is reported, but
        ' mQuitting_bool is still set.
        mPlayer_obj.StopPlayer()
        If Not mVorbisDecoder_obj.StopDecoder Then
            set_error("StopCodec", "Decoder failed to stop")
        End If
        mQuitting_bool = True
    End Sub

    Function Input(ByVal packet_struct As CDemux.Packet) As Boolean Implements ICodec.Input
        '-------------------------------------
        ' Input packet into vorbis object
        ' Input(packet) as boolean
        '-------------------------------
        Dim out_arr() As Byte

        clear_error()
        Dim metainfo_bool As Boolean = False
        ' Catch metainfo packets
        If Not mQuitting_bool AndAlso packet_struct.length_int > 0 Then
            ' More than eight bytes means at least one byte of XML follows the signature; shorter
            ' packets go to the decoder.
            If packet_struct.length_int > 8 Then
                Dim header_lng As Long
                ' BitConverter reads the first eight bytes in the machine's byte order.
                header_lng = BitConverter.ToInt64(packet_struct.data_byt, 0)
                If header_lng = CMetaInfo.VORBIS_METAINFO_SIGNATURE Then
                    Dim item_struct As MetaInfoQueueItem
                    Dim buffered_seconds_int As Integer
                    ' Seconds of audio queued ahead. For example, 441000 bytes / (2*2) = 110250
                    ' samples, and 110250 / 44100 Hz = 2.5, which CInt rounds to 2. The title then
                    ' falls due two seconds from now, roughly when the audio now buffered has
                    ' played.
                    buffered_seconds_int = CInt((mPlayer_obj.BufferedLength / (SIZEOF_SHORT * AUDIO_CHANNELS)) / mPlayer_obj.SamplingRate)
                    item_struct.play_dat = Now.AddSeconds(buffered_seconds_int)
                    ' The bytes after the signature, up to length_int, are taken as UTF-8 metainfo
                    ' XML.
                    item_struct.xml_str = System.Text.Encoding.UTF8.GetString(packet_struct.data_byt, 8, packet_struct.length_int - 8)
                    mMetaInfoQueue_obj.Enqueue(item_struct)
                    metainfo_bool = True
                End If
            End If
            ' Runs on every accepted packet, including the one just queued, so a due caption
            ' appears only when some packet arrives after its time.
            If mMetaInfoQueue_obj.Count > 0 Then
                Dim item_struct As MetaInfoQueueItem
                item_struct = CType(mMetaInfoQueue_obj.Peek, MetaInfoQueueItem)
                If item_struct.play_dat.CompareTo(Now) < 0 Then
                    mMetaInfoQueue_obj.Dequeue()
                    Dim metainfo_obj As New CMetaInfo
                    metainfo_obj.Xml = item_struct.xml_str
                    If metainfo_obj.ErrorCode = 0 Then
                        ' For this codec, DATA_AVAILABLE carries the caption title as its text.
                        RaiseCodecEvent(CDemux.CodecEvents.DATA_AVAILABLE, metainfo_obj.Title)
                    Else
                        set_error("ICodec_Input", metainfo_obj.ErrorStr)
                    End If
                End If
            End If
            ' Metainfo packets never reach the decoder.
            If Not metainfo_bool Then
                Dim out_int As Integer
                If Trace_obj.TraceVerbose Then
                    Debug.WriteLine("Input " & packet_struct.length_int & " bytes")
                End If
                ' A rejected packet sets the error, but the loop below still drains whatever the
                ' decoder holds.
                If Not mVorbisDecoder_obj.Input(packet_struct.data_byt, packet_struct.length_int) Then
                    set_error("ICodec_Input", "decoder rejected invalid input")
                End If
                ' Output reports how many PCM bytes it placed in out_arr. Each chunk is forwarded
                ' to the player until none are left or StopCodec has run.
                Do
                    out_int = mVorbisDecoder_obj.Output(out_arr)
                    If out_int > 0 Then mPlayer_obj.Input(out_arr, out_int)
                Loop Until out_int = 0 Or mQuitting_bool
            End If
        End If

        ' Always True; failures are reported only through ErrorCode and ErrorStr.
        Return True

    End Function

    ''' <summary>
    ''' Always returns Nothing, since Input has already sent the decoded audio to the player.
    ''' </summary>
    Function Output() As Packet Implements ICodec.Output
        '------------------------------------
        ' Decoders all output asynchronously 
        '------------------------------------
        Return Nothing
    End Function

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub
    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CodecVorbis." & origin_str & ": " & error_str
    End Sub

    ''' <summary>
    ''' Writes the whole data array to a file named after the current time to the millisecond.
    ''' FileMode.CreateNew throws if that name already exists.
    ''' </summary>
    Private Function save_packet(ByVal packet_struct As CDemux.Packet, ByVal folder_str As String) As String
        '----------------------------------------------
        ' save packet into file
        '----------------------------------------------
        Dim file_str = folder_str & "\" & Format(Now, "yyyyMMdd_HH-mm-ss.fff") & ".jpg"
        Dim stream_obj As New System.IO.FileStream(file_str, FileMode.CreateNew)
        Dim bin_tw = New BinaryWriter(stream_obj)

        bin_tw.Write(packet_struct.data_byt)
        bin_tw.Close()
        stream_obj.Close()
        save_packet = file_str
    End Function

    Private Sub RaiseCodecEvent(ByVal id_event_int As CDemux.CodecEvents, ByVal text_str As String)
        '--------------------------------------
        ' Raise codec Event to player
        ' RaiseCodecEvent(id_event_int as CodecEvents, text_str as string)
        '-------------------------
        RaiseEvent ICodec_CodecEvent(id_event_int, text_str)
    End Sub


End Class
