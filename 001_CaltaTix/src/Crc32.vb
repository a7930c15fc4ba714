Option Explicit On
Option Strict On

Imports System.IO

Friend Class Crc32

	Const BUFFER_SIZE As Integer = 1024
#Region " Private variables "
  Private crc32Table() As Integer
#End Region

#Region " Constructor "
  'Build crc table
  Sub New()

  Dim x As Integer
  Const RPOLYNOMIAL As Integer = -306674912   'Reversed CRC-32 polynomial (&HEDB88320)

  Dim i, j As Integer
  ' ReDim gives 257 slots, but only indexes 0-255 are filled and read, because every lookup index
  ' comes from an And 255.
  ReDim crc32Table(256)

  i = 0
  Do
    x = i
    j = 8
    Do
      If (x And 1) = 1 Then
        ' Clearing bit 0 makes the division by 2 exact. Masking the sign bit then turns it into an
        ' unsigned right shift, which signed Integer division would not give for negative values.
        x = CInt((x And &HFFFFFFFE) \ 2L) And &H7FFFFFFF
        x = x Xor RPOLYNOMIAL
      Else
        x = CInt((x And &HFFFFFFFE) \ 2L) And &H7FFFFFFF
      End If
      j = j - 1
    Loop While j >= 1
    crc32Table(i) = x
    i = i + 1
  Loop While i <= 255
  End Sub 'New
#End Region

#Region " Public methods "
  'GetCrc32Checksum
  'Input : buffer, datalen (datalen = 0 : default to 'all the buffer')
  '         
  'Output: CRC checksum
  '-----------------------------------------------------------------------------
  Function GetCrc32(ByVal buffer() As Byte, Optional ByVal count As Integer = 0) As Integer
    ' &HFFFFFFFF is the Integer -1, with all 32 bits set, the usual CRC-32 starting value.
    Dim crc32_int As Integer = &HFFFFFFFF
    Dim nPos As Integer
    Dim nPtr As Integer
    Dim tabInd As Integer
    Dim chData As Byte

    ' A count of 0 means the whole buffer. A count larger than the buffer raises
    ' IndexOutOfRangeException.
    If (count = 0) Then count = buffer.Length
    nPtr = 0

    For nPos = 0 To count - 1
      chData = CByte(buffer(nPtr))
      tabInd = (crc32_int And 255) Xor chData
      ' This is an unsigned right shift by 8. Clearing the low byte makes the division exact, and
      ' the mask removes the sign-extended top byte.
      crc32_int = ((crc32_int And &HFFFFFF00) \ 256) And &HFFFFFF
      crc32_int = crc32_int Xor crc32Table(tabInd)
      nPtr += 1
    Next nPos

    ' The final inversion gives the checksum as a signed Integer, so values above &H7FFFFFFF come
    ' back negative.
    Return Not (crc32_int)

  End Function 'GetCrc32

  'GetFileCrc32
  'Input : stream (read until its end)
  'Output: CRC checksum
  '-----------------------------------------------------------------------------
  Function GetFileCrc32(ByRef stream As Stream) As Integer
    Dim crc32_int As Integer = &HFFFFFFFF
    Dim nPos As Integer
    Dim tabInd As Integer
    Dim chData As Byte
    Dim Buffer(1024) As Byte
    Dim BytesRead As Integer

    ' Reads from the stream's current position until Read returns 0, leaving the stream at its
    ' end. The update step is the same as in GetCrc32, so the same bytes give the same checksum.
    BytesRead = stream.Read(Buffer, 0, BUFFER_SIZE)
    While BytesRead > 0
      For nPos = 0 To BytesRead - 1
        chData = CByte(Buffer(nPos))
        tabInd = (crc32_int And 255) Xor chData
        crc32_int = ((crc32_int And &HFFFFFF00) \ 256) And &HFFFFFF
        crc32_int = crc32_int Xor crc32Table(tabInd)
      Next nPos
      BytesRead = stream.Read(Buffer, 0, BUFFER_SIZE)
    End While

    Return Not (crc32_int)

  End Function 'GetFileCrc32

#End Region

End Class 'Crc32
