Imports System.IO
Imports System.Drawing
Imports System.Text

 
''' Common functions across the project.
Friend Module Common


    'segment types
    Public Enum Seg_types
        ''' <summary>
        ''' Values run contiguously from 1 to 5; IsValidSegType depends on NULLSEG staying first and
        ''' LASTDATASEG staying last.
        ''' </summary>
        NULLSEG = 1
        SINGLEDATASEG
        FIRSTDATASEG
        MIDDLESEG
        LASTDATASEG
    End Enum

    'audio buffers
    Public Const AUDIO_CHANNELS As Integer = 2
    Public Const BYTES_PER_SAMPLE As Integer = 2
    Public Const EIGHT_BITS As Integer = 8
    ''' <summary>
    ''' 2 bytes * 8 = 16. HexDump also uses this value as the number of bytes per dump line, so
    ''' changing it changes the dump layout.
    ''' </summary>
    Public Const BITS_PER_SAMPLE As Integer = BYTES_PER_SAMPLE * EIGHT_BITS
    Public Const MAX_STREAMS As Integer = 2

    ''' <summary>
    ''' Accepts only 1 to 5 inclusive. A new segment type must be added before LASTDATASEG, or this
    ''' range check must change.
    ''' </summary>
    Public Function IsValidSegType(ByVal seg_type_int As Integer) As Boolean
        Return (seg_type_int >= Seg_types.NULLSEG And _
                seg_type_int <= Seg_types.LASTDATASEG)
    End Function

    'mime types
    Public Const JPG_MEDIA_TYPE As String = "image/jpeg"
    Public Const VORBIS_MEDIA_TYPE As String = "audio/vorbis"


    ''' <summary>
    ''' Nothing for a Date is Date.MinValue. Iso8601dateTime returns the same value when parsing
    ''' fails, so callers can compare against this constant.
    ''' </summary>
    Public Const NULL_DATE As Date = Nothing


    '=================================================================
    'bytestream helper functions

    'number of bytes specified in the bytestream functions
    Public Const sizeof_streams_count As Integer = 4
    Public Const sizeof_segments_count As Integer = 4
    Public Const sizeof_seg_type As Integer = 1
    Public Const sizeof_seg_data_length As Integer = 4
    Public Const sizeof_stream_descriptor As Integer = 4
    ''' <summary>
    ''' The segment descriptor is sizeof_seg_type (1) plus sizeof_seg_data_length (4), which gives
    ''' 5.
    ''' </summary>
    Public Const sizeof_seg_descriptor As Integer = 5


    'returns the number of seconds needed to transmit data
    'assumes "speed_sng" as the number of Kbit/s
    '
    Function Transmission_seconds(ByVal bytes_int As Integer, _
                                  ByVal speed_sng As Single) As Single

        'number of seconds of "speed_sng" kbit/second
        '    needed to transmit data
        Dim seconds_sng As Single

        ' Multiplying by 1024 and dividing by 8 is the same as multiplying by 128. For example,
        ' 16384 bytes at 128 kbit/s is 16384 / 16384 = 1 second.
        Try
            'to convert bytes into bits, multiply by 8
            'to convert the kbits/second into bits multiply by 1024
            seconds_sng = CType(bytes_int / (128 * speed_sng), Single)
        Catch
            'division by 0 or overflow
            seconds_sng = 0
        End Try
        Return seconds_sng

    End Function

    ''' <summary>
    ''' The same formula scaled to milliseconds: 16384 bytes at 128 kbit/s gives 1000. With a zero
    ''' speed the quotient is infinite or NaN, its conversion to Integer overflows, and 0 is
    ''' returned.
    ''' </summary>
    Function Transmission_milliseconds(ByVal bytes_int As Integer, _
                                       ByVal speed_sng As Single) As Integer
        Dim milliseconds_int As Integer
        Try
            'to convert bytes into bits, multiply by 8
            'to convert the kbits/second into bits multiply by 1024
            milliseconds_int = Int(1000 * bytes_int / (128 * speed_sng))
        Catch
            'division by 0 or overflow
            milliseconds_int = 0
        End Try
        Return milliseconds_int

    End Function

    '
    Function BytesTransfered_milliseconds(ByVal duration_int As Integer, _
                                           ByVal speed_sng As Single) As Integer

        'to convert bytes into bits, multiply by 8
        'to convert the kbits/second into bits multiply by 1024
        Return Int(speed_sng * 128 * (duration_int / 1000))

    End Function


    '=================================================================
    'general purpose functions

    Public Function dateTimeIso8601(ByVal vb_date As Date) As String
        ' The output has no time zone or offset; the value is written as it is held. HH gives a
        ' 24-hour clock.
        Return Format(vb_date, "yyyy-MM-ddTHH:mm:ss")
    End Function
    Public Function Iso8601dateTime(ByVal iso_date As String) As Date
        Try
            ' The string is parsed with the current culture's rules. An unparsable string yields
            ' Date.MinValue, the same value as NULL_DATE.
            Return CType(iso_date, Date)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' offset_int is 0-based; the loop works with 1-based indexes. An invalid range returns a
    ''' message string instead of throwing.
    ''' </summary>
    Function HexDump(ByVal buff_byt() As Byte, ByVal offset_int As Integer, _
                      ByVal length_int As Integer) As String

        Dim result_str As New StringBuilder
        Dim line_hex As New StringBuilder
        Dim line_ascii As New StringBuilder
        Dim value_int, total_int, index_int, end_index_int As Integer
        Dim hex_str As String
        Dim ascii_chr As Char

        total_int = buff_byt.Length
        index_int = offset_int + 1
        end_index_int = offset_int + length_int
        ' Requires offset >= 0, length >= 1 and offset + length <= buffer length. A zero length
        ' takes the error branch.
        If _
            index_int >= 1 And index_int <= end_index_int And end_index_int <= total_int _
        Then
            For index_int = index_int To end_index_int
                value_int = buff_byt(index_int - 1)
                hex_str = Right("0" & Hex(value_int), 2)
                'ascii variable contains the printable char if it exists, 
                'a dot otherwise
                If value_int < 32 Or value_int > 126 Then
                    ascii_chr = "."c
                Else
                    ascii_chr = Chr(value_int)
                End If
                ' The column comes from the absolute 1-based index, so lines align to multiples of
                ' 16 in the buffer, not to the offset. With offset 0, bytes 1-16 form the first
                ' line, with a "-" after the 8th.
                Select Case index_int Mod BITS_PER_SAMPLE
                    Case 1
                        line_hex.Append(hex_str + " ")
                        line_ascii.Append(ascii_chr)
                        'end of line: append it and reset line buffers
                    Case 0
                        line_hex.Append(hex_str)
                        line_ascii.Append(ascii_chr)
                        result_str.Append(line_hex.ToString() + " " + _
                                        line_ascii.ToString() + vbCrLf)
                        line_hex.Remove(0, line_hex.Length)
                        line_ascii.Remove(0, line_ascii.Length)
                        'a "-" after 8 bytes
                    Case EIGHT_BITS
                        line_hex.Append(hex_str + "-")
                        line_ascii.Append(ascii_chr)
                        'a " " elsewhere
                    Case Else
                        line_hex.Append(hex_str + " ")
                        line_ascii.Append(ascii_chr)
                End Select
            Next index_int
            'the dump line is not complete,
            'a line break is needed
            If end_index_int Mod BITS_PER_SAMPLE <> 0 Then
                'fill the hex section of the line up with spaces
                Dim sb As New StringBuilder()
                sb.Insert(0, " ", 3 * (BITS_PER_SAMPLE - end_index_int Mod BITS_PER_SAMPLE))
                line_hex.Append(sb.ToString())
                'append the incomplete line
                result_str.Append(line_hex.ToString() + line_ascii.ToString() + vbCrLf)
            End If
            Return result_str.ToString()
        Else
            Return "HexDump() failed, index out of range"
        End If

    End Function


    '=================================================================


    Function ReadAllFile(ByVal path_str As String) As Byte()
        'binary access to the file
        Dim stream_obj As BinaryReader
        'last part of file read
        Dim part_byt() As Byte
        Dim part_size_int As Integer
        'data area
        Dim file_byt() As Byte
        'data array offset
        Dim offset_int As Integer

        ' The array is sized from the file length before reading. An empty file gives an empty
        ' array.
        ReDim file_byt(CInt(FileLen(path_str) - 1))
        offset_int = 0
        ReDim part_byt(1023)
        'read the entire file by chunks of 1024 bytes
        stream_obj = _
            New BinaryReader(File.Open(path_str, FileMode.Open, FileAccess.Read, FileShare.Read))
        ' ReadBytes returns an empty array at end of file; that last pass copies nothing and ends
        ' the loop.
        Do
            part_byt = stream_obj.ReadBytes(1024)
            part_size_int = part_byt.Length
            Array.Copy(part_byt, 0, file_byt, offset_int, part_size_int)
            'the file is read until the end
            offset_int += part_size_int
        Loop While part_size_int <> 0
        stream_obj.Close()

        Return file_byt

    End Function


    '=================================================================


    'resizes an image, keeping the aspect ratio
    Function Resize(ByVal ori_bitmap_obj As Image, _
                    ByVal max_width_pix As Integer, ByVal max_height_pix As Integer, _
                            ByVal enlarge_bool As Boolean) As Bitmap

        'image original area
        Dim ori_width_pix, ori_height_pix As Integer
        'resized image new area
        Dim new_width_pix, new_height_pix As Integer
        'image object transformed
        Dim new_image As Bitmap

        ori_width_pix = ori_bitmap_obj.Width
        ori_height_pix = ori_bitmap_obj.Height

        ' If any original dimension or limit is zero or negative, the function returns Nothing.
        If _
            ori_width_pix > 0 _
        And _
            ori_height_pix > 0 _
        And _
            max_width_pix > 0 _
        And _
            max_height_pix > 0 _
            Then
            ' enlarge_bool forces the scaling even when the image already fits, so small images
            ' grow to touch a limit.
            If ori_width_pix > max_width_pix _
            Or _
               ori_height_pix > max_height_pix _
            Or _
               enlarge_bool _
               Then
                'resizing the image is required
                '
                Dim aspect_ratio_sng As Single

                aspect_ratio_sng = CType(ori_width_pix / ori_height_pix, Single)
                ' Example for a wide image: 800x600 into 400x400 gives ratio 1.333 > 1, so the
                ' width is 400 and the height is Int(400 / 1.333) = 300. A tall 600x800 image gets
                ' height 400 and width 300.
                If aspect_ratio_sng > max_width_pix / max_height_pix Then
                    'the image is "wider" than the limits
                    '    its width must be adjusted
                    new_width_pix = max_width_pix
                    new_height_pix = CType(Int(new_width_pix / aspect_ratio_sng), Integer)
                Else
                    'the image is "taller" than the limits
                    '    its height must be adjusted
                    new_height_pix = max_height_pix
                    new_width_pix = CType(new_height_pix * aspect_ratio_sng, Integer)
                End If
            Else
                'the image is contained entirely in the limits
                '    it must not be enlarged, therefore
                '    the original dimensions can be kept
                new_width_pix = ori_width_pix
                new_height_pix = ori_height_pix
            End If
            ' This is a new Bitmap owned by the caller. ori_bitmap_obj is left as it was.
            new_image = New Bitmap(ori_bitmap_obj, new_width_pix, new_height_pix)

        Else
            'invalid original area or resize limits: return a null Bitmap
            new_image = Nothing
        End If
        If _
            new_image Is Nothing _
            Then
            'null bitmap: empty area
            new_width_pix = 0
            new_height_pix = 0
        End If
        Return new_image

    End Function


    '=================================================================


    Function GetFolderContents(ByVal folder_path_str As String, _
                              ByVal patterns_list_str As String, _
                              ByVal recursive_bool As Boolean, _
                              ByVal out_files_obj As Collection, _
                              ByRef out_err_description_str As String) _
                        As Boolean


        'patterns array
        Dim patterns_str() As String
        'single pattern
        Dim pattern_str As String
        'files found in folder
        Dim files_str() As String
        Dim files_count_int As Integer
        'subfolders found in folder
        Dim folders_str() As String
        Dim folders_count_int As Integer
        Dim i_int As Integer

        ' The result is False only when this folder is missing or one of its pattern searches
        ' throws.
        GetFolderContents = True
        out_err_description_str = ""

        If Directory.Exists(folder_path_str) Then

            ' Patterns are separated by "|", for example "*.jpg|*.png". Each pattern is searched
            ' on its own, so a file matching two patterns is added twice.
            patterns_str = Split(patterns_list_str, "|")

            For Each pattern_str In patterns_str
                Try
                    ' Under .NET wildcard rules a pattern with a three-letter extension also
                    ' matches longer extensions that begin with those letters.
                    files_str = Directory.GetFiles(folder_path_str, pattern_str)
                    files_count_int = files_str.Length
                    If files_count_int > 0 Then
                        'sort the files names array
                        Array.Sort(files_str)
                        'put the file names into the collection
                        For i_int = 0 To files_count_int - 1
                            out_files_obj.Add(files_str(i_int))
                        Next
                    End If
                Catch ex As Exception
                    out_err_description_str = "unreadable folder " + folder_path_str
                    GetFolderContents = False
                    ' Remaining patterns are skipped, and so is the recursion below.
                    Exit For
                End Try
            Next

            ' A folder's own files, sorted, come before the files of its sorted subfolders.
            If recursive_bool AndAlso GetFolderContents Then
                'recurse into all folder's subfolders
                folders_str = Directory.GetDirectories(folder_path_str)
                folders_count_int = folders_str.Length
                If folders_count_int > 0 Then
                    'sort the folder names array
                    Array.Sort(folders_str)
                    For i_int = 0 To folders_count_int - 1
                        ' The return value of the recursive call is not used. Each call first
                        ' clears out_err_description_str, so afterwards it holds whatever the last
                        ' subfolder left there.
                        GetFolderContents(folders_str(i_int), patterns_list_str, True, _
                            out_files_obj, out_err_description_str)
                    Next
                End If
            End If
        Else

            out_err_description_str = "folder not found " + folder_path_str
            GetFolderContents = False

        End If

    End Function


End Module
