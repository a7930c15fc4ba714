Option Explicit On
Option Strict On

Friend Class CQcode
  
  ' Code configuration

  Public Enum CipherCodes As Integer
    NETWORK_2_WAY = 1
  End Enum

  ''' <summary>
  ''' Each table holds 64 characters, one per 6-bit index. Decode finds a character's index with
  ''' IndexOf, so each character must appear only once for the index to be recovered.
  ''' </summary>
  Private Const QUICK_CYPHER_CHARSET As String = "9n8Jb7v6c5x4w3Vm2WlK1k0+CNjBhAgZfEdRsTqYpUoGiFuDyStQHrPeOzIa/XML"
  Private Const QUICK_ALTERNATE_CHARSET As String = "GiFuXWDyStQk0+CN8Jb7v6jBhAgZfL9nHrc5x4EK1dMw3Vm2RsTqYpPeOzIa/lUo"

  '------- Encode -----------------------------------------------------------
  Public Shared Function Encode(ByVal text_str As String, Optional ByVal charset_int As Integer = 0) As String

    Dim loworder_byt As Byte
    Dim binary_byt() As Byte
		Dim encoded_str As String
		Dim count_int, i, outputlen_int As Integer

    encoded_str = ""
    ' The text becomes UTF-8 bytes, and each byte turns into two characters, low nibble first. The
    ' output is therefore twice the byte count, and empty text gives an empty result.
    binary_byt = System.Text.Encoding.UTF8.GetBytes(text_str)
    outputlen_int = UBound(binary_byt)

    ' Set Charset
    Dim charset_str As String
    charset_str = Nothing
    Select Case charset_int
      Case 0
        charset_str = QUICK_CYPHER_CHARSET
      Case 1
        charset_str = QUICK_ALTERNATE_CHARSET
    End Select

    For i = 0 To outputlen_int
      For count_int = 0 To 1  'low bits, then high bits
        If count_int = 0 Then
          loworder_byt = CByte(binary_byt(i) And &HF) 'low order bits
        Else
          ' The masked value is a multiple of 16, so this floating division is exact.
          loworder_byt = CByte((binary_byt(i) And &HF0) / 16) ' high order bits
        End If 'If count_int

        ' add in two high order random bits
        loworder_byt = loworder_byt Or CByte(CInt(Int(256 * Rnd())) And &H30)
        ' Bits 4 and 5 of the index come from Rnd, so the same text encodes differently each time.
        ' Mid is one-based, hence the + 1. For example, nibble 10 with random bits 32 gives index
        ' 42 and character 43.
        encoded_str = encoded_str & Mid(charset_str, loworder_byt + 1, 1)

      Next count_int

    Next i

    Return encoded_str

  End Function 'Encode

  '------- Decode -----------------------------------------------------------
  Public Shared Function Decode(ByVal text_str As String, Optional ByVal charset_int As Integer = 0) As String

		Dim decoded_str As String = ""
		Dim byt, loworder_byt As Byte
		Dim number_byt() As Byte
		Dim count_int, i, codedtextlen_int, length_int As Integer

    codedtextlen_int = Len(text_str)

    'Set Charset
    Dim charset_str As String
    charset_str = Nothing
    Select Case charset_int
      Case 0
        charset_str = QUICK_CYPHER_CHARSET
      Case 1
        charset_str = QUICK_ALTERNATE_CHARSET
    End Select

    ' An odd length is padded so the last pair is complete. The padding character goes through the
    ' same lookup as every other character.
    If codedtextlen_int Mod 2 = 1 Then
      text_str = text_str & "0"
      codedtextlen_int += 1
    End If
    ReDim number_byt(codedtextlen_int - 1)
    length_int = 0

    For i = 1 To codedtextlen_int Step 2
      byt = 0
      For count_int = 0 To 1
        ' IndexOf gives -1 for a character missing from the table, which makes the value 0 and
        ' ends the pair with only what was already added. The And &HF drops the random bits from
        ' Encode: index 42 becomes 43 here, then 42, then 10.
        loworder_byt = CByte(1 + charset_str.IndexOf(Mid(text_str, i + count_int, 1)))
        If loworder_byt <= 0 Then Exit For
        loworder_byt = CByte((loworder_byt - 1) And &HF)
        byt = CByte(byt + CByte(IIf(count_int = 0, loworder_byt, 16 * loworder_byt)))
      Next count_int
      number_byt(length_int) = byt
      length_int += 1
    Next i

    ' Only length_int bytes, half the padded length, were filled, so only those are converted.
    decoded_str = System.Text.Encoding.UTF8.GetString(number_byt, 0, length_int)
    Return decoded_str

  End Function 'Decode

End Class 'CQcode
