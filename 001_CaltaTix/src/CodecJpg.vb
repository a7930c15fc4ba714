' Streams images from a folder to a CMuxInput adapter as JPEG data packets on a background thread.
' SetSourceFolder builds the shared file list under a lock. StartCodec then launches
' process_packets, which pulls the next file through get_more_data and convert_to_jpeg whenever
' the adapter's queue holds fewer than 16 packets, and pads each period with a null packet. Each
' frame carries an XML metadata block appended after the JPEG bytes, and NEW_FILE and PACKET_SIZE
' events report progress from the background thread. Adapter and a successful SetSourceFolder must
' be in place before StartCodec, and StopCodec blocks until the loop has exited.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Friend Class CodecJpg
    '---------------------------------------------------------------------------
    'events
    '---------------------------------------------------------------------------
    Public Event CodecEvent(ByVal id_event_int As CodecEvents, ByVal text_str As String)

    '---------------------------------------------------------------------------
    'constants
    '---------------------------------------------------------------------------
    Public Const INFO_FIELD_SEPARATOR = "|"

    '---------------------------------------------------------------------------
    'variables
    '---------------------------------------------------------------------------
    Public Shared Trace_obj As TraceSwitch = _
        New TraceSwitch("CodecJpg", "CodecJpg")
    ''' <summary>
    ''' Lowercase extensions without dots; SetSourceFolder turns them into a search pattern and
    ''' IsSupported compares lowercased extensions against them, so entries must stay lowercase.
    ''' </summary>
    Public SUPPORTED_FORMATS() As String = _
        New String() {"bmp", "emf", "exif", "gif", "jpg", "jpeg", "png", "tiff", "wmf"}
    ''' <summary>
    ''' One error slot shared by the caller-facing methods and the background thread; each public
    ''' method and each get_more_data call resets it, so ErrorCode reflects only the most recent
    ''' operation on either side.
    ''' </summary>
    Private mError_int As Integer
    Private mError_str As String
    ''' <summary>
    ''' Length of one transmission period, taken from StartCodec; process_packets treats it as
    ''' milliseconds when subtracting the data's transmission time.
    ''' </summary>
    Private mPeriod_int As Integer

    '---------------------------------------------------------------------------
    'auxiliary thread
    '---------------------------------------------------------------------------
    Private mAuxThreadRunning_bool As Boolean = False
    ''' <summary>
    ''' Handshake with process_packets: StopCodec sets mQuitting_bool and waits until the thread
    ''' clears mAuxThreadRunning_bool as its last step.
    ''' </summary>
    Private mQuitting_bool As Boolean = False

    '---------------------------------------------------------------------------
    'state
    '---------------------------------------------------------------------------
    Private mSourceFolder_str As String = ""
    ''' <summary>
    ''' Stays Nothing until SetSourceFolder finds at least one file; get_more_data and
    ''' SourceFilesCount dereference it, so it must be set before StartCodec or before reading the
    ''' count.
    ''' </summary>
    Private mSourceFiles_obj As Collection = Nothing
    ''' <summary>
    ''' Guards the swap of folder and file list in SetSourceFolder against the index check and
    ''' lookup in get_more_data.
    ''' </summary>
    Private mSrcFilesLocked_obj As New Object

    '---------------------------------------------------------------------------
    'controls
    '---------------------------------------------------------------------------
    Private mAdapter_obj As CMuxInput = Nothing

    '---------------------------------------------------------------------------
    'constants
    '---------------------------------------------------------------------------
    Private Const ERR_LOGO_FILE_NOT_FOUND = -10001

    '---------------------------------------------------------------------------
    'properties
    '---------------------------------------------------------------------------
    Private mLogoPath_str As String 'path to logo image

    '---------------------------------------------------------------------------
    'constants
    '---------------------------------------------------------------------------
    Private Const TIMING_RESOLUTION = 100

    '---------------------------------------------------------------------------
    'methods
    '---------------------------------------------------------------------------

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ' Returns an empty string whenever no error is recorded, so callers can test either
            ' property.
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property

    '---------------------------------------------------------------------------
    'Adapter -  the audio or video adapter whose format to use for conversion
    '---------------------------------------------------------------------------
    Public Property Adapter() As CMuxInput
        Get
            Return mAdapter_obj
        End Get
        Set(ByVal value As CMuxInput)
            mAdapter_obj = value
        End Set
    End Property

    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Public ReadOnly Property SourceFolder() As String
        Get
            Return mSourceFolder_str
        End Get
    End Property

    '---------------------------------------------------------------------------
    'SetSourceFolder -  set the folder to take the source images from
    '---------------------------------------------------------------------------
    Public Function SetSourceFolder(ByVal Value As String, _
        ByVal recursive_bool As Boolean) As Boolean
        'variables
        Dim files_obj As New Collection
        Dim error_str As String = Nothing

        clear_error()

        ' The pattern joins the extensions into "*.bmp|*.emf|...|*.wmf", one wildcard per
        ' supported format, so only image files are collected.
        If Not Common.GetFolderContents(Value, "*." & Join(SUPPORTED_FORMATS, "|*."), _
            recursive_bool, files_obj, error_str) Then
            ' On failure the previous folder and list stay in place, so a running codec keeps
            ' cycling the old images.
            set_error("GetFolderContents", error_str, -1)
            Return False
        End If
        ' An empty folder is treated as an error rather than installing an empty list, since
        ' get_more_data needs at least one item to index.
        If files_obj.Count > 0 Then
            ' Both fields swap together under the lock; get_more_data resets its index if the new
            ' list is shorter.
            SyncLock mSrcFilesLocked_obj
                mSourceFolder_str = Value
                mSourceFiles_obj = files_obj
            End SyncLock
        Else
            set_error("SourceFolder", "no images in folder " & Value, -1)
            Return False
        End If

        Return True
    End Function


    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Public ReadOnly Property SourceFilesCount() As Integer
        Get
            ' Throws if called before a successful SetSourceFolder, because the collection is
            ' still Nothing.
            Return mSourceFiles_obj.Count
        End Get
    End Property

    '---------------------------------------------------------------------------
    'StartCodec -  start the codec
    '---------------------------------------------------------------------------
    Public Sub StartCodec(ByVal period_int As Integer)
        clear_error()
        ' The period is updated even when the thread is already running, so a second call changes
        ' the pacing of the live loop without starting another thread.
        mPeriod_int = period_int
        If Not mAuxThreadRunning_bool Then 'start aux thread
            Dim proc_thread As New System.Threading.Thread( _
                New System.Threading.ThreadStart(AddressOf process_packets))
            proc_thread.Name = "CodecJpg.Auxiliary"
            ' The running flag is raised before Start so a later StartCodec call does not launch a
            ' second thread, and mQuitting_bool is cleared so a thread started after StopCodec
            ' does not exit at once.
            mAuxThreadRunning_bool = True
            mQuitting_bool = False
            proc_thread.Start()
        End If
    End Sub

    '---------------------------------------------------------------------------
    'StopCodec_sub -  stop the codec
    '---------------------------------------------------------------------------
    Public Sub StopCodec()
        clear_error()
        ' The loop checks this flag only between passes, so StopCodec may wait for up to one full
        ' pass, including an image encode.
        mQuitting_bool = True 'stop aux thread
        ' Polls every TIMING_RESOLUTION (100 ms) and pumps window messages meanwhile, so the
        ' calling UI thread keeps processing messages while the background thread finishes; if the
        ' thread was never started the flag is already False and this returns at once.
        Do While mAuxThreadRunning_bool
            System.Threading.Thread.Sleep(TIMING_RESOLUTION)
            System.Windows.Forms.Application.DoEvents()
        Loop
    End Sub

    '---------------------------------------------------------------------------
    'IsSupported -  tells whether the given file's format is supported
    '---------------------------------------------------------------------------
    Public Function IsSupported(ByVal path_str As String) As Boolean
        'variables
        Dim ext_str As String
        Dim found_bool As Boolean = False
        Dim iter_int As Integer

        clear_error()

        ' Mid from position 2 drops the leading dot and LCase makes the match case-insensitive:
        ' "C:\a\Photo.JPG" gives "jpg".
        ext_str = LCase(Mid(Path.GetExtension(path_str), 2))
        ' A file without an extension yields an empty string, which Len reports as 0, so the
        ' search is skipped and the result is False.
        If Len(ext_str) Then
            For iter_int = 0 To UBound(SUPPORTED_FORMATS)
                If SUPPORTED_FORMATS(iter_int) = ext_str Then
                    found_bool = True
                    Exit For
                End If
            Next iter_int
        End If
        Return found_bool

    End Function

    '---------------------------------------------------------------------------
    '---------------------------------------------------------------------------
    Public Property LogoPath() As String
        Get
            Return mLogoPath_str
        End Get
        Set(ByVal value As String)
            mLogoPath_str = value
        End Set
    End Property

    '---------------------------------------------------------------------------
    'clear_error() - clear last error
    '---------------------------------------------------------------------------
    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    '---------------------------------------------------------------------------
    'set_error() - set last error
    '---------------------------------------------------------------------------
    Private Sub set_error(ByVal origin_str As String, _
        ByVal error_str As String, Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        ' Messages are prefixed with the class and origin, e.g. "CodecJpg.SourceFolder: no images
        ' in folder ...".
        mError_str = "CodecJpg." & origin_str & ": " & error_str
    End Sub

    '---------------------------------------------------------------------------
    'RaiseCodecEvent_sub - raise a codec event
    '---------------------------------------------------------------------------
    Private Sub RaiseCodecEvent(ByVal id_event_int As CodecEvents, _
        ByVal text_str As String)
        ' Raised on the calling thread; from process_packets and get_more_data that is the
        ' background thread, so handlers run there rather than on the UI thread.
        RaiseEvent CodecEvent(id_event_int, text_str)
    End Sub

    '---------------------------------------------------------------------------
    'process_packets() - background thread
    '---------------------------------------------------------------------------
    Private Sub process_packets()
        Dim queue_count_int As Integer
        Dim new_data_byt() As Byte
        Dim new_data_length_int As Integer
        Dim nulls_length_int As Integer

        clear_error()
        ' Each pass emits at most one data packet and at most one null packet, which together fill
        ' one period.
        Do While Not mQuitting_bool
            queue_count_int = mAdapter_obj.QueueCount
            ' Fresh data is produced only while fewer than 16 packets wait in the adapter queue,
            ' which bounds what is buffered there and paces the loop to the adapter's consumption.
            If queue_count_int < 16 Then
                'there is room in the queue
                new_data_byt = get_more_data(new_data_length_int)
                ' A zero length, from a failed load or encode, sends no data packet; the whole
                ' period is then filled with nulls below.
                If new_data_length_int > 0 Then
                    'send new data
                    Dim packet As CMuxInput.Packet
                    packet.type_int = CMuxInput.Packet_types.DATA_PACKET
                    packet.data_byt = new_data_byt
                    packet.length_int = new_data_length_int
                    If Not mAdapter_obj.Input(packet) Then
                        set_error("process_data", "adapter rejected invalid packet")
                    End If
                End If
                'send nulls to fill the period
                nulls_length_int = mPeriod_int _
                    - Common.Transmission_milliseconds(new_data_length_int, _
                        mAdapter_obj.Bandwidth)
                ' Example: with a 1000 ms period and data that takes 400 ms at the adapter's
                ' Bandwidth, 600 ms of nulls are converted to a byte count and sent; when the data
                ' fills the whole period or more, nothing is padded.
                If nulls_length_int > 0 Then
                    Dim packet As CMuxInput.Packet
                    packet.type_int = CMuxInput.Packet_types.NULL_PACKET
                    packet.data_byt = Nothing
                    packet.length_int = Common.BytesTransfered_milliseconds( _
                        nulls_length_int, mAdapter_obj.Bandwidth)
                    If Not mAdapter_obj.Input(packet) Then
                        set_error("process_data", "adapter rejected invalid packet")
                    End If
                End If
                'raise packet size event
                Dim packet_size_dbl As Double = _
                    new_data_length_int / Common.BytesTransfered_milliseconds( _
                        mPeriod_int, mAdapter_obj.Bandwidth)
                ' The value is the data's share of one period's byte capacity: 12000 bytes against
                ' a 48000-byte period gives 0.25, which is then formatted as text by Str.
                RaiseCodecEvent(CodecEvents.PACKET_SIZE, Str(packet_size_dbl))
            Else
                'nope, wait and try again
                System.Threading.Thread.Sleep(TIMING_RESOLUTION)
                System.Windows.Forms.Application.DoEvents()
            End If
        Loop
        ' Clearing this last releases the StopCodec wait loop.
        mAuxThreadRunning_bool = False
    End Sub

    '---------------------------------------------------------------------------
    'debug_get_more_data() - generate some sample non-audio data
    '---------------------------------------------------------------------------
    Private Function debug_get_more_data(ByRef out_length_int As Integer) As Byte()
        'out_length_int - the amount of bytes generated
        'constants
        'variables
        Static term_int As Integer
        Dim data_byt() As Byte

        ' Produces a 24 KB block (24576 bytes) of one repeated byte value.
        Const SOME_DATA = 1024 * 24
        ReDim data_byt(SOME_DATA - 1)
        Dim iter_int As Integer
        For iter_int = 0 To SOME_DATA - 1
            ' term_int is Static, so successive calls fill with 48, 49, ... 57 and then start over
            ' at 48.
            data_byt(iter_int) = 48 + term_int
        Next iter_int
        If term_int = 9 Then
            term_int = 0
        Else
            term_int = term_int + 1
        End If
        out_length_int = SOME_DATA
        Return data_byt

    End Function

    '---------------------------------------------------------------------------
    'get_more_data() - get some more media data
    '---------------------------------------------------------------------------
    Private Function get_more_data(ByRef out_length_int As Integer) As Byte()
        '*****************************************************************
        'out_length_int -  out boundary integer (value) set to number of bytes returned
        '*****************************************************************
        'variables
        Static source_int As Integer
        Dim out_data_byt() As Byte
        Dim file_path_str As String
        ' Fixed at False here, so the title goes into the NEW_FILE text and the XML block is
        ' always appended.
        Dim exclude_meta_info_bool As Boolean = False

        clear_error()

        'advance the source index and make sure it doesn't overflow; SetSourceFolder may swap the list
        SyncLock mSrcFilesLocked_obj
            ' The index is 1-based because Collection items start at 1; resetting when it reaches
            ' or passes Count also recovers when SetSourceFolder has swapped in a shorter list,
            ' e.g. index 5 against a new 2-item list restarts at item 1.
            If source_int >= mSourceFiles_obj.Count Then source_int = 0
            source_int += 1
            file_path_str = mSourceFiles_obj.Item(source_int)
        End SyncLock

        ' Zeroed before the Try so a failure while loading or resizing reports no data to send.
        out_length_int = 0
        Try
            'load the thumb
            Dim image_obj As New Bitmap(file_path_str)

            'resize if needed
            Dim dst_image_obj As Bitmap = Common.Resize(image_obj, _
                mAdapter_obj.Width, _
                mAdapter_obj.Height, _
                False)

            'read meta info
            Dim info_obj As New CMetaInfo
            info_obj.Name = Path.GetFileName(file_path_str)
            info_obj.Title = Path.GetFileNameWithoutExtension(file_path_str)
            ' The XML is encoded now so its byte length is known before the JPEG buffer is sized.
            Dim info_xml_byt() As Byte = _
                Encoding.UTF8.GetBytes(info_obj.Xml)

            'declare new file
            Dim event_text_str = file_path_str & INFO_FIELD_SEPARATOR
            If Not exclude_meta_info_bool Then
                event_text_str &= info_obj.Title
            End If
            ' Event text is the full path, the separator, then the title, e.g.
            ' "C:\pics\cat.png|cat"; it is raised before encoding, so the file is announced even
            ' if encoding then fails.
            RaiseCodecEvent(CodecEvents.NEW_FILE, event_text_str)

            'convert the image to JPEG format
            Dim extra_length_int As Integer = 0
            ' convert_to_jpeg reserves this many zeroed bytes after the JPEG data, so the XML can
            ' be copied in without resizing the array.
            If Not exclude_meta_info_bool Then extra_length_int = info_xml_byt.Length
            If convert_to_jpeg(dst_image_obj, _
                Adapter.Quality, extra_length_int, out_data_byt) Then
                out_length_int = out_data_byt.Length
            Else
                set_error("get_more_data", "missing JPEG codec")
            End If

            ' Example: a 5000-byte JPEG and a 200-byte XML block give a 5200-byte array and an
            ' out_length_int of 5200, so the XML lands at offset 5000, right after the JPEG data.
            If Not exclude_meta_info_bool Then
                'append info at the end so it is easier to skip
                Array.Copy(info_xml_byt, 0, _
                    out_data_byt, out_length_int - info_xml_byt.Length, _
                    info_xml_byt.Length)
            End If

            'release resources
            image_obj.Dispose()
            ' Both bitmaps are disposed explicitly because each call loads a new image, and a
            ' file-backed Bitmap keeps its source file open while it lives.
            image_obj = Nothing
            dst_image_obj.Dispose()
            dst_image_obj = Nothing

        Catch exc_obj As Exception
            ' Errors are recorded and swallowed so the background loop moves on to the next file
            ' on its following pass.
            set_error("get_more_data", exc_obj.Message)
        End Try

        'make sure the source index isn't corrupted
        If source_int = mSourceFiles_obj.Count Then source_int = 0

        ' After the last item the index wraps back to 0, so with three files the order runs 1, 2,
        ' 3, 1, ...; a failed file is skipped rather than retried.
        Return out_data_byt


    End Function

    '---------------------------------------------------------------------------
    'convert_to_jpeg() - convert given bitmap to JPEG
    '---------------------------------------------------------------------------
    Private Function convert_to_jpeg(ByVal image_obj As Bitmap, _
        ByVal quality_int As Integer, _
        ByVal extra_length_int As Integer, _
        ByRef out_data_byt() As Byte) As Boolean
        'variables
        Static jpeg_info_obj As ImageCodecInfo = Nothing
        Dim found_bool As Boolean = False

        'get the class for converting to JPEG
        If jpeg_info_obj Is Nothing Then
            ' The encoder is looked up by MIME type on first use and kept in a Static local for
            ' later calls; while no match is found, the search repeats on each call.
            Dim encoders_obj() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders()
            Dim iter_int As Integer
            For iter_int = 0 To encoders_obj.Length - 1
                If encoders_obj(iter_int).MimeType = JPG_MEDIA_TYPE Then
                    jpeg_info_obj = encoders_obj(iter_int)
                    Exit For
                End If
            Next iter_int
        End If
        If Not jpeg_info_obj Is Nothing Then
            'prepare the encoding
            Dim memory_stream_obj As New MemoryStream
            Dim encoder_params_obj As New EncoderParameters(1)
            ' Quality is passed as the encoder's Quality parameter, so Adapter.Quality controls
            ' the compression of every frame.
            encoder_params_obj.Param(0) = New EncoderParameter( _
                System.Drawing.Imaging.Encoder.Quality, _
                quality_int)
            'convert
            image_obj.Save(memory_stream_obj, jpeg_info_obj, encoder_params_obj)
            Dim data_length_int As Integer = memory_stream_obj.Length
            ' The array is sized for the JPEG bytes plus extra_length_int trailing bytes, which
            ' stay zero for the caller to fill; with no extra, the array holds exactly the JPEG.
            ReDim out_data_byt(data_length_int + extra_length_int - 1)
            ' ToArray copies only the bytes written, which matches data_length_int.
            Array.Copy(memory_stream_obj.ToArray, out_data_byt, data_length_int)
            memory_stream_obj.Close()
            'remember converted image
            found_bool = True
        Else
            ' Callers see Nothing together with False when no JPEG encoder exists.
            out_data_byt = Nothing
        End If
        Return found_bool

    End Function

    '---------------------------------------------------------------------------
    'codec events
    '---------------------------------------------------------------------------
    Public Enum CodecEvents As Integer
        ''' <summary>
        ''' PACKET_SIZE carries the data-to-period ratio as text; NEW_FILE carries the path and
        ''' title joined by INFO_FIELD_SEPARATOR.
        ''' </summary>
        PACKET_SIZE = 0
        NEW_FILE = 1
    End Enum

End Class
