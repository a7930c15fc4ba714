Option Strict On
Option Explicit On

Friend Class CStreamPage

  ''' <summary>
  ''' One shared switch serves all instances; its display name and description are both the class
  ''' name, so tracing is configured per class rather than per page.
  ''' </summary>
  Public Shared Trace_obj As New TraceSwitch("CStreamPage", "CStreamPage")

  Public Sub New()

    'initialize members
    init()

  End Sub

  ''' <summary>
  ''' Builds a data page from raw bytes. PageType must be set to DATAPAGE before SetData runs,
  ''' because SetData only accepts a nonzero length on a data page. For example, packed length 100
  ''' gives a 137-byte buffer with the data starting at offset 37.
  ''' </summary>
  Public Sub New(ByVal page_byt As Byte(), ByVal packed_length_int As Integer, ByVal unpacked_length_int As Integer)

    'initialize members
    init()

    Me.PageType = PageTypes.DATAPAGE
    Me.PackedDataLength = packed_length_int
    Me.UnpackedDataLength = unpacked_length_int
    Me.SetData(page_byt, packed_length_int)

  End Sub

  'variables
  Private mEncryptionKey_str As String

  ''' <summary>
  ''' The header fields below are written into the first 37 bytes of mBuffer_byt by write_header and
  ''' parsed back out by read_header.
  ''' </summary>
  Private mPageType_int As PageTypes
  Private mPackedLength_int As Integer
  Private mUnpackedLength_int As Integer
  Private mPagenum_int As Integer
  Private mNextFile_str As String

  ''' <summary>
  ''' Always holds at least the header. For a data page it holds the header followed by
  ''' mPackedLength_int bytes of payload.
  ''' </summary>
  Private mBuffer_byt As Byte()

  ' local error handling
  Private mError_int As Integer
  Private mError_str As String
  ''' <summary>
  ''' Starts at 1, so an ErrorCode of 0 always means no error. set_error defaults to -1 when no code
  ''' is given.
  ''' </summary>
  Enum LocalErrors
    INVALID_HEADER_CONTENTS = 1
    INVALID_HEADER_LENGTH
    INVALID_PAGE_LENGTH
    INVALID_PAGE_TYPE
    INVALID_PAGE_CONTENTS
    INVALID_BUFFER_SIZE
    INVALID_DATA_LENGTH
  End Enum

  '--------------------------------------
  Private Sub init()

    ' A new page starts as a begin page with a header-only buffer, no data, and an empty key.
    mPageType_int = PageTypes.BEGINPAGE
    mPackedLength_int = 0
    mUnpackedLength_int = 0
    mPagenum_int = 0
    mError_int = 0
    mEncryptionKey_str = ""
    mNextFile_str = ""
    mError_str = ""
    ReDim mBuffer_byt(PAGE_HEADER_LENGTH - 1)

  End Sub

  'error handling------------------------------------------------
  ReadOnly Property ErrorCode() As Integer
    Get
      Return Me.mError_int
    End Get
  End Property
  ReadOnly Property ErrorStr() As String
    Get
      ' Returns an empty string when the code is 0, even if an older message is still stored.
      Return CStr(IIf(Me.mError_int <> 0, Me.mError_str, ""))
    End Get
  End Property

  ' variable properties-------------------------------------------
  Property PageType() As CStreamPage.PageTypes
    Get
      ' Most property accessors clear the error state, so ErrorCode must be read right after the
      ' failing call and before touching any other property.
      clear_error()

      Return Me.mPageType_int
    End Get
    Set(ByVal Value As CStreamPage.PageTypes)
      clear_error()

      Me.mPageType_int = Value
      ' Setting ENDPAGE also wipes the page number and next-file name, but setting BEGINPAGE keeps
      ' them. Setting DATAPAGE leaves the buffer and lengths unchanged.
      Select Case mPageType_int
        Case PageTypes.BEGINPAGE
          Me.mPackedLength_int = 0
          Me.mUnpackedLength_int = 0

          ReDim Me.mBuffer_byt(PAGE_HEADER_LENGTH - 1)

        Case PageTypes.ENDPAGE
          Me.mPackedLength_int = 0
          Me.mUnpackedLength_int = 0
          Me.mPagenum_int = 0
          Me.mNextFile_str = ""

          ReDim Me.mBuffer_byt(PAGE_HEADER_LENGTH - 1)

        Case Else
          'do nothing

      End Select

    End Set
  End Property

  Property PackedDataLength() As Integer
    Get
      clear_error()

      Return Me.mPackedLength_int
    End Get
    Set(ByVal Value As Integer)
      clear_error()

      ' An end page always carries zero lengths. Assign PageType before the other fields, because
      ' switching to ENDPAGE later resets them anyway.
      If Me.mPageType_int <> PageTypes.ENDPAGE Then
        Me.mPackedLength_int = Value
      Else
        Me.mPackedLength_int = 0
      End If

    End Set
  End Property
  Property UnpackedDataLength() As Integer
    Get
      clear_error()

      Return Me.mUnpackedLength_int
    End Get
    Set(ByVal Value As Integer)
      clear_error()

      If Me.mPageType_int <> PageTypes.ENDPAGE Then
        Me.mUnpackedLength_int = Value
      Else
        Me.mUnpackedLength_int = 0
      End If

    End Set
  End Property

  Property EncryptionKey() As String
    Get
      Return Me.mEncryptionKey_str
    End Get
    Set(ByVal Value As String)

      ' The key is trimmed before it is cut to 100 characters, so surrounding blanks do not count
      ' toward the limit.
      Value = Value.Trim
      If Len(Value) > MAX_KEY_LENGTH Then
        Value = Left(Value, MAX_KEY_LENGTH)
      End If
      Me.mEncryptionKey_str = Value

    End Set
  End Property

  Property Pagenum() As Integer
    Get
      clear_error()

      Return Me.mPagenum_int
    End Get
    Set(ByVal Value As Integer)
      clear_error()

      If Me.mPageType_int <> PageTypes.ENDPAGE Then
        Me.mPagenum_int = Value
      Else
        Me.mPagenum_int = 0
      End If

    End Set
  End Property

  Property NextFile() As String
    Get
      clear_error()

      Return Me.mNextFile_str
    End Get
    Set(ByVal Value As String)

      clear_error()

      If Me.mPageType_int <> PageTypes.ENDPAGE Then
        Me.mNextFile_str = Value
      Else
        Me.mNextFile_str = ""
      End If

      ' On an end page the stored name becomes 12 blanks, not an empty string. read_header trims
      ' it back to empty, which is what validate_buffer expects for an end page.
      Me.mNextFile_str = Me.mNextFile_str.PadRight(12)

    End Set
  End Property

  '------------------------------------------------------------------------------
  Property Buffer() As Byte()
    Get
      Dim result_byt As Byte()

      clear_error()

      ' The header bytes are rebuilt from the current fields on every read, so any field changes
      ' are reflected in the returned bytes.
      write_header()

      ' With a key, only a copy is passed to CRc4.Rc4 (the header region only), so mBuffer_byt
      ' keeps its plain header. Without a key, the member array itself is returned rather than a
      ' copy.
      If mEncryptionKey_str.Length > 0 Then
        ReDim result_byt(Me.my_length - 1)
        Array.Copy(Me.mBuffer_byt, result_byt, Me.my_length)
        CRc4.Rc4(result_byt, 0, PAGE_HEADER_LENGTH, mEncryptionKey_str)
      Else
        result_byt = mBuffer_byt
      End If

      Return result_byt

    End Get
    Set(ByVal page_byt As Byte())

      Dim result_bol As Boolean
      Dim length_int As Integer

      result_bol = False

      length_int = page_byt.Length
      clear_error()

      ' Anything shorter than the 37-byte header is rejected, and the current buffer is left
      ' untouched.
      If length_int >= PAGE_HEADER_LENGTH Then
        ReDim mBuffer_byt(length_int - 1)
        Array.Copy(page_byt, 0, mBuffer_byt, 0, length_int)

        ' The header is passed through CRc4.Rc4 with the key before parsing, mirroring the getter.
        ' The same key must therefore be set before assigning incoming bytes.
        If mEncryptionKey_str.Length > 0 Then
          CRc4.Rc4(Me.mBuffer_byt, 0, PAGE_HEADER_LENGTH, mEncryptionKey_str)
        End If

        ' Validation runs only if the header parsed. Any failure stays readable through ErrorCode
        ' until another clearing call.
        result_bol = read_header()
        If result_bol Then
          result_bol = validate_buffer()
        End If

      Else
        set_error("set Buffer", "invalid page length", LocalErrors.INVALID_PAGE_LENGTH)

      End If

    End Set
  End Property


  '------------------------------------------------------------------------------
  Shared Function MaxDataLength(ByVal speed_sng As Single) As Integer

    ' PAGE_DURATION (8000 ms) and the given speed are passed to Common, so the result sizes a page
    ' to that duration.
    Return Common.BytesTransfered_milliseconds(CStreamPage.PAGE_DURATION, speed_sng)

  End Function

  Shared Function PageLength(ByVal data_size_int As Integer) As Integer

    ' For example, 10 data bytes give a page length of 37 + 10 = 47.
    Return PAGE_HEADER_LENGTH + data_size_int

  End Function
  Function PageLength() As Integer

    Return PageLength(Me.mPackedLength_int)

  End Function
  Function DataLength() As Integer
    Return Me.mPackedLength_int
  End Function

  '------------------------------------------------------------------------------
  Function GetData(ByVal out_page_byt As Byte()) As Integer

    Dim result_int As Integer

    clear_error()

    Select Case mPageType_int
      Case PageTypes.BEGINPAGE, PageTypes.ENDPAGE
        result_int = 0

      Case PageTypes.DATAPAGE
        If mPackedLength_int > 0 Then
          If out_page_byt.Length >= mPackedLength_int Then
            Array.Copy(Me.mBuffer_byt, PAGE_HEADER_LENGTH, out_page_byt, 0, Me.mPackedLength_int)
            result_int = mPackedLength_int
          Else
            set_error("GetData", "invalid buffer size", LocalErrors.INVALID_BUFFER_SIZE)
            result_int = -1
          End If
        Else
          set_error("GetData", "null data length", LocalErrors.INVALID_DATA_LENGTH)
          result_int = -1
        End If

      Case Else
        set_error("GetData", "invalid page type", LocalErrors.INVALID_PAGE_TYPE)
        result_int = -1

    End Select

    Return result_int

  End Function
  Function SetData(ByVal page_byt As Byte(), _
                   ByVal length_int As Integer) As Boolean

    Dim result_bol As Boolean

    result_bol = False

    clear_error()

    ' A data page needs a positive length, and its buffer is reallocated to header plus data,
    ' which discards the old header bytes. A non-data page accepts only length 0 and is reset to a
    ' header-only buffer; any other length is an error.
    If Me.mPageType_int = PageTypes.DATAPAGE Then
      If length_int > 0 Then
        mPackedLength_int = length_int

        ReDim mBuffer_byt(Me.my_length - 1)
        Array.Copy(page_byt, 0, mBuffer_byt, PAGE_HEADER_LENGTH, length_int)

        result_bol = True
      End If
    ElseIf length_int = 0 Then
      mPackedLength_int = 0
      mUnpackedLength_int = 0

      ReDim mBuffer_byt(PAGE_HEADER_LENGTH - 1)

      result_bol = True

    End If

    If result_bol = False Then
      set_error("SetData", "invalid data length", LocalErrors.INVALID_DATA_LENGTH)
    End If

    Return result_bol

  End Function

  '------------------------------------------------------------------------------
  Private Sub clear_error()

    mError_int = 0
    mError_str = ""

  End Sub

  Private Sub set_error(ByVal origin_str As String, _
                        ByVal error_str As String, _
                        Optional ByVal error_int As Integer = -1)

    Me.mError_int = error_int
    mError_str = "CStreamPage." & origin_str & ": " & error_str

  End Sub

  ''' <summary>
  ''' This also clears the error state, so calling it in the middle of an operation erases any
  ''' earlier error.
  ''' </summary>
  Private Function my_length() As Integer

    clear_error()

    Return PAGE_HEADER_LENGTH + mPackedLength_int

  End Function

  ''' <summary>
  ''' Layout: 8-byte token, 1 type byte, then four Int32 values in host byte order (header length,
  ''' packed length, unpacked length, page number), then a 12-byte ASCII name. That adds up to
  ''' 8+1+4+4+4+4+12 = 37 bytes.
  ''' </summary>
  Private Sub write_header()

    Dim result_byt() As Byte
    Dim buffer_int, length_int As Integer

    buffer_int = 0

    ReDim result_byt(PAGE_HEADER_LENGTH - 1)

    'write the file id
    length_int = 8
    Array.Copy(System.Text.Encoding.ASCII.GetBytes(PAGE_FILE_TOKEN), 0, _
               result_byt, buffer_int, length_int)
    buffer_int += length_int

    'write the page type
    length_int = 1
    result_byt(buffer_int) = CByte(Me.mPageType_int)
    buffer_int += length_int

    'write the header length
    length_int = 4
    Array.Copy(BitConverter.GetBytes(PAGE_HEADER_LENGTH), 0, _
               result_byt, buffer_int, length_int)
    buffer_int += length_int

    'write the packed data length
    length_int = 4
    Array.Copy(BitConverter.GetBytes(Me.mPackedLength_int), 0, _
               result_byt, buffer_int, length_int)
    buffer_int += length_int

    'write the unpacked data length
    length_int = 4
    Array.Copy(BitConverter.GetBytes(Me.mUnpackedLength_int), 0, _
               result_byt, buffer_int, length_int)
    buffer_int += length_int

    'write the pagenum
    length_int = 4
    Array.Copy(BitConverter.GetBytes(Me.mPagenum_int), 0, _
               result_byt, buffer_int, length_int)
    buffer_int += length_int

    'write the next file name
    length_int = 12
    ' Only the first 12 bytes are copied, so a longer name is cut off, and a shorter one is padded
    ' with blanks.
    Array.Copy(System.Text.Encoding.ASCII.GetBytes(mNextFile_str.PadRight(length_int)), 0, _
               result_byt, buffer_int, length_int)

    Array.Copy(result_byt, 0, Me.mBuffer_byt, 0, PAGE_HEADER_LENGTH)

  End Sub
  Private Function read_header() As Boolean

    Dim result_bol As Boolean
    Dim buffer_int, length_int As Integer

    result_bol = False

    buffer_int = 0

    'read the file id
    length_int = 8
    ' The stored header length must equal 37, which lets a header with a different layout be
    ' rejected before its fields are read.
    If System.Text.Encoding.ASCII.GetString(mBuffer_byt, buffer_int, length_int) = PAGE_FILE_TOKEN Then
      buffer_int += length_int

      'read the page type
      length_int = 1
      ' The type byte is converted without range checking. An unknown value is rejected later by
      ' validate_buffer's Case Else.
      mPageType_int = CType(mBuffer_byt(buffer_int), PageTypes)
      buffer_int += length_int

      'read the header length
      length_int = 4
      If BitConverter.ToInt32(mBuffer_byt, buffer_int) = PAGE_HEADER_LENGTH Then
        buffer_int += length_int

        'read the packed data length
        length_int = 4
        mPackedLength_int = BitConverter.ToInt32(mBuffer_byt, buffer_int)
        buffer_int += length_int

        'read the unpacked data length
        length_int = 4
        mUnpackedLength_int = BitConverter.ToInt32(mBuffer_byt, buffer_int)
        buffer_int += length_int

        'read the pagenum
        length_int = 4
        mPagenum_int = BitConverter.ToInt32(mBuffer_byt, buffer_int)
        buffer_int += length_int

        'read the next file name
        length_int = 12
        mNextFile_str = System.Text.Encoding.ASCII.GetString(mBuffer_byt, _
                                                             buffer_int, _
                                                             length_int).Trim

        result_bol = True

      Else
        set_error("read_header", "invalid header length", LocalErrors.INVALID_HEADER_LENGTH)
      End If

    Else
      set_error("read_header", "invalid header contents", LocalErrors.INVALID_HEADER_CONTENTS)
    End If

    Return result_bol

  End Function
  Private Function validate_buffer() As Boolean

    Dim result_bol As Boolean

    ' First checks that the buffer really contains the declared payload. Then begin and data pages
    ' must name a next file, only data pages may carry data, and end pages must have neither.
    result_bol = (mBuffer_byt.Length >= (PAGE_HEADER_LENGTH + mPackedLength_int))

    If result_bol Then
      Select Case Me.mPageType_int

        Case PageTypes.BEGINPAGE
          result_bol = (mPackedLength_int = 0) And (mNextFile_str.Length > 0)

        Case PageTypes.DATAPAGE
          result_bol = (mPackedLength_int > 0) And (mNextFile_str.Length > 0)

        Case PageTypes.ENDPAGE
          result_bol = (mPackedLength_int = 0) And (mNextFile_str.Length = 0)

        Case Else
          result_bol = False

      End Select
    End If

    If Not result_bol Then
      set_error("validate_buffer", "invalid page contents", LocalErrors.INVALID_PAGE_CONTENTS)
    End If

    Return result_bol

  End Function

  Public Const PAGE_DURATION As Integer = 8000 'milliseconds
  ''' <summary>
  ''' Equals the sum of the field widths written by write_header. Changing any field width means
  ''' changing this value too.
  ''' </summary>
  Private Const PAGE_HEADER_LENGTH As Integer = 37
  Private Const PAGE_FILE_TOKEN As String = "noAc&5d-"
  Public Const PAGE_EXTENSION As String = "DAT"
  Public Const MAX_KEY_LENGTH As Integer = 100

  Enum PageTypes
    BEGINPAGE = 1
    DATAPAGE = 2
    ENDPAGE = 3
  End Enum

End Class

Friend Class CStreamSegment

  Public Shared Trace_obj As New TraceSwitch("CStreamSegment", "CStreamSegment")

  Public Sub New()


  End Sub

  ' member variables
  Private mSegmentType_byt As Byte
  ''' <summary>
  ''' As UInt16, the value can only range from 0 to 65535.
  ''' </summary>
  Private mDataLength_int As UInt16
  Private mStream_byt As Byte

  Private mBuffer_byt As Byte()

  ' local error handling
  Private mError_int As Integer
  Private mError_str As String

  ''' <summary>
  ''' Fixed header size in bytes for a segment.
  ''' </summary>
  Const SEGMENT_HEADER_LENGTH As Integer = 4

  ''' <summary>
  ''' NULLSEG is 0. The other values distinguish data held in a single segment from data split into
  ''' first, middle and last segments.
  ''' </summary>
  Enum SegTypes
    NULLSEG = 0
    SINGLEDATASEG = 1
    FIRSTDATASEG = 2
    DATASEG = 3
    LASTDATASEG = 4
  End Enum

End Class
