''' <summary>
''' Holds one stream's queue of segments and the codec that consumes them, with the codec class
''' chosen from the media type at construction. CDemux pushes segments in list order through Input,
''' which refuses middle or last pieces that do not follow a first or middle piece. It then calls
''' Output, which under the queue lock repeatedly takes the run up to the next terminating segment,
''' joins it into one Packet and passes it to the codec. Stream settings live in a StreamInfo and
''' are forwarded to the codec only when its media type matches.
''' </summary>
Friend Class CDemuxOutput

    Public Shared Trace_obj As New TraceSwitch("CDemuxOutput", "CDemuxOutput")


    ''' <summary>
    ''' 1-based Collection used as a FIFO of CDemux.Segment; Input and Output both lock on it.
    ''' </summary>
    Private mSegments_obj As Collection
    Private mCodec_obj As ICodec

    Private mInfo_struct As CStreamIndex.StreamInfo


    Public Sub New(ByVal stream_id_int As Integer, _
            ByVal bandwidth_sng As Single, ByVal media_type_str As String)

        mInfo_struct = New CStreamIndex.StreamInfo()

        With mInfo_struct
            .id_int = stream_id_int
            .media_type_str = media_type_str
            .bandwidth_sng = bandwidth_sng
        End With

        mSegments_obj = New Collection()

        ' JPG_MEDIA_TYPE gets CodecJpg; any other string, not only VORBIS_MEDIA_TYPE, gets
        ' CodecVorbis.
        Select Case media_type_str
            Case JPG_MEDIA_TYPE
                mCodec_obj = New CodecJpg()

            Case Else 'default
                mCodec_obj = New CodecVorbis()
        End Select
    End Sub

    Public ReadOnly Property Codec() As ICodec
        Get
            Return mCodec_obj
        End Get
    End Property

    Public ReadOnly Property Bandwidth() As Single
        Get
            Return mInfo_struct.bandwidth_sng
        End Get
    End Property

    Public ReadOnly Property MediaType() As String
        Get
            Return mInfo_struct.media_type_str
        End Get
    End Property

    Public ReadOnly Property PlaybackBufferLevel() As Single
        Get
            Return mCodec_obj.PlaybackBufferLevel
        End Get
    End Property

    Public Property PlaybackPaused() As Boolean
        Get
            Return mCodec_obj.PlaybackPaused
        End Get
        Set(ByVal value As Boolean)
            mCodec_obj.PlaybackPaused = value
        End Set
    End Property

    Public Property Quality() As Single
        Get
            Return mInfo_struct.quality_sng
        End Get
        Set(ByVal value As Single)
            Dim codec_obj As CodecJpg

            ' The value is always stored but is forwarded only for a JPG stream, whose codec is
            ' then a CodecJpg; CInt rounds to the nearest integer, halves to even.
            mInfo_struct.quality_sng = value

            If mInfo_struct.media_type_str = JPG_MEDIA_TYPE Then
                codec_obj = CType(mCodec_obj, CodecJpg)
                codec_obj.Quality = CInt(value)
            End If
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return mInfo_struct.width_int
        End Get
        Set(ByVal value As Integer)
            Dim codec_obj As CodecJpg

            mInfo_struct.width_int = value

            If mInfo_struct.media_type_str = JPG_MEDIA_TYPE Then
                codec_obj = CType(mCodec_obj, CodecJpg)
                codec_obj.Width = value
            End If
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return mInfo_struct.height_int
        End Get
        Set(ByVal value As Integer)
            Dim codec_obj As CodecJpg

            mInfo_struct.height_int = value

            If mInfo_struct.media_type_str = JPG_MEDIA_TYPE Then
                codec_obj = CType(mCodec_obj, CodecJpg)
                codec_obj.Height = value
            End If
        End Set
    End Property

    Public Property SamplingRate() As Integer
        Get
            Return mInfo_struct.sampling_rate_int
        End Get
        Set(ByVal value As Integer)
            Dim codec_obj As CodecVorbis

            mInfo_struct.sampling_rate_int = value

            ' Tests VORBIS_MEDIA_TYPE rather than "not JPG", so for another media type the rate is
            ' stored but its Vorbis codec does not receive it.
            If mInfo_struct.media_type_str = VORBIS_MEDIA_TYPE Then
                codec_obj = CType(mCodec_obj, CodecVorbis)
                codec_obj.SamplingRate = value
            End If
        End Set
    End Property

    Public Property Bitrate() As Integer
        Get
            Return mInfo_struct.bitrate_int
        End Get
        Set(ByVal value As Integer)
            Dim codec_obj As CodecVorbis

            mInfo_struct.bitrate_int = value

            If mInfo_struct.media_type_str = VORBIS_MEDIA_TYPE Then
                codec_obj = CType(mCodec_obj, CodecVorbis)
                codec_obj.Bitrate = value
            End If
        End Set
    End Property


    Public Function Input(ByVal segment_struct As CDemux.Segment) As Boolean
        ' Static local, kept per instance: the type of the last accepted segment, starting as
        ' NULLSEG so that an initial MIDDLESEG or LASTDATASEG is refused.
        Static last_type_int As Seg_types = Seg_types.NULLSEG
        Dim ok_bool As Boolean

        ok_bool = True

        ' For example, FIRST, MIDDLE, LAST is accepted in full, but a MIDDLE after a SINGLE
        ' returns False and is dropped; CDemux does not check the result.
        If segment_struct.type_int = Seg_types.NULLSEG OrElse _
                segment_struct.type_int = Seg_types.SINGLEDATASEG OrElse _
                segment_struct.type_int = Seg_types.FIRSTDATASEG OrElse _
                ((segment_struct.type_int = Seg_types.MIDDLESEG Or _
                segment_struct.type_int = Seg_types.LASTDATASEG) And _
                (last_type_int = Seg_types.FIRSTDATASEG Or _
                last_type_int = Seg_types.MIDDLESEG)) Then

            SyncLock mSegments_obj
                mSegments_obj.Add(segment_struct)
            End SyncLock

            ' Refused segments leave last_type_int unchanged.
            last_type_int = segment_struct.type_int
        Else
            ok_bool = False
        End If

        Return ok_bool
    End Function

    Public Sub Output()
        Dim ok_bool As Boolean

        ' The queue is read under the lock that Input takes.
        SyncLock mSegments_obj
            Do
                ' count_segments gives the length of the next complete run, and output_next_packet
                ' returns False only when that is 0, so the loop drains every complete packet and
                ' leaves an unfinished run queued.
                ok_bool = Me.output_next_packet(Me.count_segments())

            Loop While ok_bool
        End SyncLock
    End Sub


    '''<summary>Gets a single packet from the segment list and send it to the codec.</summary>
    Private Function output_next_packet(ByVal segments_int As Integer) As Boolean
        Dim ok_bool As Boolean
        Dim i As Integer
        Dim packet_struct As CDemux.Packet, segment_struct As CDemux.Segment
        Dim total_length_int As Integer
        Dim last_found_bool As Boolean = True

        ok_bool = False

        If segments_int > 0 Then

            packet_struct = New CDemux.Packet()

            ' A lone terminating segment: NULLSEG gives an empty packet that still carries its
            ' duration, SINGLEDATASEG passes its own array rather than a copy, and any other type
            ' is dropped.
            If segments_int = 1 Then
                segment_struct = CType(mSegments_obj.Item(1), CDemux.Segment)
                packet_struct.duration_int = Transmission_milliseconds( _
                    segment_struct.length_int, mInfo_struct.bandwidth_sng)

                If segment_struct.type_int = Seg_types.NULLSEG Then
                    packet_struct.length_int = 0
                ElseIf segment_struct.type_int = Seg_types.SINGLEDATASEG Then
                    packet_struct.length_int = segment_struct.length_int
                    packet_struct.data_byt = segment_struct.data_byt
                Else
                    last_found_bool = False
                End If

                mSegments_obj.Remove(1)

            Else 'multiple segments (1.."segments_int")

                total_length_int = 0
                For i = 1 To segments_int
                    segment_struct = CType(mSegments_obj.Item(i), CDemux.Segment)

                    ' Every piece must be a data piece and the last must be LASTDATASEG; otherwise
                    ' last_found_bool stays False and the run is removed without reaching the
                    ' codec.
                    If segment_struct.type_int = Seg_types.FIRSTDATASEG Or _
                            segment_struct.type_int = Seg_types.MIDDLESEG Or _
                            segment_struct.type_int = Seg_types.LASTDATASEG Then
                        total_length_int = total_length_int + segment_struct.length_int
                    Else
                        last_found_bool = False
                    End If
                Next i
                If last_found_bool Then
                    last_found_bool = (segment_struct.type_int = Seg_types.LASTDATASEG)
                End If

                ReDim packet_struct.data_byt(total_length_int - 1)
                packet_struct.duration_int = 0
                packet_struct.length_int = 0
                For i = 1 To segments_int
                    If last_found_bool Then
                        ' Item(1) is the head on each pass because the previous pass removed it,
                        ' so the run is copied in order.
                        segment_struct = CType(mSegments_obj.Item(1), CDemux.Segment)

                        packet_struct.duration_int = packet_struct.duration_int + _
                            Transmission_milliseconds(segment_struct.length_int, _
                            mInfo_struct.bandwidth_sng)

                        Array.Copy(segment_struct.data_byt, 0, _
                            packet_struct.data_byt, packet_struct.length_int, _
                            segment_struct.length_int)
                        packet_struct.length_int = packet_struct.length_int + _
                            segment_struct.length_int
                    End If

                    mSegments_obj.Remove(1)
                Next i
            End If

            If last_found_bool And mCodec_obj IsNot Nothing Then
                mCodec_obj.Input(packet_struct)
            End If

            ' Returns True even when the run was dropped, so Output moves on to the next run.
            ok_bool = True
        Else
            ok_bool = False
        End If

        Return ok_bool
    End Function

    ''' <summary>
    ''' Returns the 1-based index of the first NULLSEG, SINGLEDATASEG or LASTDATASEG in the queue,
    ''' which is the length of the next run; 0 means no run is complete yet.
    ''' </summary>
    Private Function count_segments() As Integer
        Dim i As Integer, type_int As Seg_types, last_index_int As Integer

        last_index_int = 0
        For i = 1 To mSegments_obj.Count
            type_int = CType(mSegments_obj(i), CDemux.Segment).type_int

            If type_int = Seg_types.NULLSEG OrElse _
                    type_int = Seg_types.SINGLEDATASEG OrElse _
                    type_int = Seg_types.LASTDATASEG Then
                last_index_int = i
                Exit For
            End If
        Next i

        Return last_index_int
    End Function
End Class
