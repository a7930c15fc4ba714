''' <summary>
''' Shared helpers for the rest of the program. It holds audio format constants, the sizes and type
''' codes of a segmented binary layout, and transfer-time arithmetic at a given speed. It also has
''' date formatting, a hex dump, whole-file reading, aspect-preserving image scaling and sorted file
''' listing. The functions are independent and keep no state of their own.
''' </summary>
Module Common
    Public Const AUDIO_CHANNELS As Integer = 2
    Public Const BYTES_PER_SAMPLE As Integer = 2

    Public Const EIGHT_BITS As Integer = 8
    ''' <summary>
    ''' Besides sample width, HexDump uses this value of 16 as the number of bytes per dump line.
    ''' </summary>
    Public Const BITS_PER_SAMPLE As Integer = 16
    Public Const MAX_STREAMS As Integer = 2

    Public Const JPG_MEDIA_TYPE As String = "image/jpeg"
    Public Const VORBIS_MEDIA_TYPE As String = "audio/vorbis"

    Enum Seg_types As Integer
        NULLSEG = 1
        SINGLEDATASEG = 2
        FIRSTDATASEG = 3
        MIDDLESEG = 4
        LASTDATASEG = 5
    End Enum

    Public Const sizeof_streams_count As Integer = 4
    Public Const sizeof_segments_count As Integer = 4
    Public Const sizeof_seg_type As Integer = 1
    Public Const sizeof_seg_data_length As Integer = 4
    Public Const sizeof_stream_descriptor As Integer = 4
    ''' <summary>
    ''' This equals sizeof_seg_type plus sizeof_seg_data_length, that is 1 + 4.
    ''' </summary>
    Public Const sizeof_seg_descriptor As Integer = 5

    Public Function IsValidSegType(ByVal seg_type_int As Integer) As Boolean
        ' This accepts exactly the range of the Seg_types values, 1 through 5.
        Return seg_type_int >= 1 And seg_type_int <= 5
    End Function

    Public Function Transmission_seconds(ByVal bytes_int As Integer, ByVal speed_sng As Single) As Single
        Try
            ' The speed is multiplied by 128 to get bytes per second. For example, 16000 bytes at
            ' 64 gives 16000 / 8192 ≈ 1.95 seconds.
            Return bytes_int / (128 * speed_sng)
        Catch
            Return 0
        End Try
    End Function

    Public Function Transmission_milliseconds(ByVal bytes_int As Integer, ByVal speed_sng As Single) As Integer
        Try
            ' 1000.0 makes the product a Double, so large byte counts do not overflow.
            Return Int(1000.0 * bytes_int / (128 * speed_sng))
        Catch
            ' This branch is reached when the result cannot become an Integer, such as the
            ' infinite quotient at speed 0.
            Return 0
        End Try
    End Function

    Public Function BytesTransfered_milliseconds(ByVal duration_int As Integer, ByVal speed_sng As Single) As Integer
        ' This is the inverse of Transmission_milliseconds. For example, speed 64 for 1000 ms
        ' gives 64 × 128 × 1 = 8192 bytes.
        Return Int(speed_sng * 128 * (duration_int / 1000))
    End Function

    Public Const NULL_DATE As Date = #12:00:00 AM#

    Public Function dateTimeIso8601(ByVal vb_date As Date) As String
        ' The T is copied literally. The result has seconds precision and no time zone.
        Return Format(vb_date, "yyyy-MM-ddTHH:mm:ss")
    End Function

    Public Function Iso8601dateTime(ByVal iso_date As String) As Date
        Try
            Return CDate(iso_date)
        Catch
            ' Nothing for a Date is its default value, which equals NULL_DATE, so an unparsable
            ' string comes back as NULL_DATE.
            Return Nothing
        End Try
    End Function


    Public Function HexDump(ByVal buff_byt() As Byte, ByVal offset_int As Integer, ByVal length_int As Integer) As String
        Dim byte_int, i, length_buff_int As Integer
        Dim hexa_str As String
        Dim c_chr As Char
        Dim result As New System.Text.StringBuilder, lineHexa As New System.Text.StringBuilder, lineC As New System.Text.StringBuilder
        length_buff_int = buff_byt.Length

        ' Positions are 1-based from here on. The range must lie entirely inside the buffer, and
        ' length_int must be at least 1.
        Dim start_int As Integer = offset_int + 1
        Dim end_int As Integer = offset_int + length_int


        If (start_int >= 1) And (start_int <= end_int) And (end_int <= length_buff_int) Then
            For i = start_int To end_int
                byte_int = buff_byt(i - 1)
                hexa_str = Right("0" & Hex(byte_int), 2)

                If (byte_int < 32) Or (byte_int > 126) Then c_chr = "." Else c_chr = Chr(byte_int)

                ' Line breaks follow absolute buffer positions, not the offset. A byte at a
                ' position that is a multiple of 16 ends a line, and the 8th byte of each line
                ' gets a dash after it. For offset 0 and length 20, one full line is written at
                ' byte 16, and bytes 17–20 are left over.
                Select Case i Mod BITS_PER_SAMPLE
                    Case 1
                        lineHexa.Append(hexa_str & " ")
                        lineC.Append(c_chr)
                    Case 0
                        lineHexa.Append(hexa_str)
                        lineC.Append(c_chr)
                        result.Append(lineHexa.ToString & " " & lineC.ToString & vbCrLf)
                        lineHexa.Remove(0, lineHexa.Length)
                        lineC.Remove(0, lineC.Length)
                    Case BITS_PER_SAMPLE \ 2
                        lineHexa.Append(hexa_str & "-")
                        lineC.Append(c_chr)
                    Case Else
                        lineHexa.Append(hexa_str & " ")
                        lineC.Append(c_chr)
                End Select
            Next
            If end_int Mod BITS_PER_SAMPLE <> 0 Then
                Dim complement As New System.Text.StringBuilder
                ' The padding fills the hex columns of the missing bytes, 3 characters each. In
                ' the 20-byte example, 16 − 4 = 12 bytes are missing, so 36 spaces are added
                ' before the character column.
                complement.Insert(0, " ", 3 * (BITS_PER_SAMPLE - end_int Mod BITS_PER_SAMPLE))
                lineHexa.Append(complement.ToString)

                result.Append(lineHexa.ToString & lineC.ToString & vbCrLf)
            End If

            Return result.ToString
        Else
            Return "HexDump() failed, index out of range"
        End If
    End Function

    Public Function ReadAllFile(ByVal path_str As String) As Byte()
        Dim br As IO.BinaryReader
        ' The target is sized from the file length before opening, so an empty file yields an
        ' empty array.
        Dim byt(CInt(FileLen(path_str) - 1)) As Byte
        Dim block_byt(1023) As Byte
        Dim start_int As Integer = 0
        Dim bytesread_int As Integer

        br = New IO.BinaryReader(IO.File.Open(path_str, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read))

        Try
            Do
                ' ReadBytes returns an empty array at end of file, which ends the loop.
                block_byt = br.ReadBytes(1024)
                bytesread_int = block_byt.Length
                Array.Copy(block_byt, 0, byt, start_int, bytesread_int)
                start_int += bytesread_int
            Loop While bytesread_int <> 0
        Finally
            br.Close()
        End Try

        Return byt
    End Function

    Public Function Resize(ByVal ori_bitmap_obj As Image, ByVal max_width_pix As Integer, ByVal max_height_pix As Integer, ByVal enlarge_bool As Boolean) As Bitmap
        Dim width_int, height_int As Integer
        Dim ori_width_int As Integer = ori_bitmap_obj.Width
        Dim ori_height_int As Integer = ori_bitmap_obj.Height

        If (ori_width_int > 0) And (ori_height_int > 0) And (max_width_pix > 0) And (max_height_pix > 0) Then
            ' Scaling happens when the image exceeds either limit, or always when enlarge_bool is
            ' True. Otherwise a same-size copy is made.
            If (ori_width_int > max_width_pix) Or (ori_height_int > max_height_pix) Or enlarge_bool Then
                Dim aspect_ratio_sng As Single = ori_width_int / ori_height_int
                ' The side that limits the fit is chosen by comparing aspect ratios. For example,
                ' 800×600 into 400×400 has a ratio of 1.33, which is greater than 1, so the width
                ' becomes 400 and the height Int(400 / 1.333) = 300.
                If aspect_ratio_sng > max_width_pix / max_height_pix Then
                    width_int = max_width_pix
                    height_int = CInt(Int(width_int / aspect_ratio_sng))
                Else
                    height_int = max_height_pix
                    width_int = CInt(height_int * aspect_ratio_sng)
                End If
            Else
                width_int = ori_width_int
                height_int = ori_height_int
            End If

            Resize = New Bitmap(ori_bitmap_obj, width_int, height_int)
        Else
            ' A zero or negative dimension, on the image or on either limit, yields Nothing.
            Resize = Nothing
        End If
        If Resize Is Nothing Then
            width_int = 0
            height_int = 0
        End If
    End Function

    Public Function GetFolderContents(ByVal folder_path_str As String, ByVal patterns_list_str As String, ByVal recursive_bool As Boolean, ByVal out_files_obj As Collection, ByRef out_err_description_str As String) As Boolean
        Dim folder_content_str() As String, i, count_int As Integer
        GetFolderContents = True
        out_err_description_str = ""

        If IO.Directory.Exists(folder_path_str) Then
            Dim pattern_str As String
            ' Patterns are separated by "|". Each pattern's matches are sorted separately and
            ' appended in pattern order, so a file matched by two patterns is added twice.
            For Each pattern_str In Split(patterns_list_str, "|")
                Try
                    folder_content_str = IO.Directory.GetFiles(folder_path_str, pattern_str)
                    count_int = folder_content_str.Length
                    If count_int > 0 Then
                        Array.Sort(folder_content_str)
                        For i = 0 To count_int - 1
                            out_files_obj.Add(folder_content_str(i))
                        Next
                    End If
                Catch ex As Exception
                    out_err_description_str = "unreadable folder " & folder_path_str
                    GetFolderContents = False
                    Exit For
                End Try
            Next
            ' An unreadable folder is not searched for subfolders either.
            If recursive_bool AndAlso GetFolderContents Then
                folder_content_str = IO.Directory.GetDirectories(folder_path_str)
                count_int = folder_content_str.Length
                If count_int > 0 Then
                    Array.Sort(folder_content_str)
                    For i = 0 To count_int - 1
                        ' Each nested call first resets out_err_description_str, so a later
                        ' readable subfolder erases an earlier error text. The return value
                        ' reflects this folder only.
                        GetFolderContents(folder_content_str(i), patterns_list_str, True, out_files_obj, out_err_description_str)
                    Next
                End If
            End If
        Else
            out_err_description_str = "folder not found " & folder_path_str
            GetFolderContents = False
        End If
    End Function
End Module
