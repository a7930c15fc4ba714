Option Explicit On
Option Strict On

Friend Class CRc4
	Public Const MAX_KEY_LENGTH As Integer = 256

	'------- Rc4 ----------------------------------------------------------------
	Public Shared Sub Rc4(ByVal SrcData_byt() As Byte, ByVal SrcOffset_int As Integer, ByVal SrcLength_int As Integer, _
		ByVal TrgData_byt() As Byte, ByVal key_str As String)

		' Copies the slice to the start of the target, which must hold at least SrcLength_int
		' bytes, then transforms the copy in place. The source array is left unchanged.
		Array.Copy(SrcData_byt, SrcOffset_int, TrgData_byt, 0, SrcLength_int)
		compute_rc4(TrgData_byt, 0, SrcLength_int, key_str)

	End Sub

	Public Shared Sub Rc4(ByVal Data_byt() As Byte, ByVal Offset_int As Integer, ByVal Length_int As Integer, ByVal key_str As String)
		compute_rc4(Data_byt, Offset_int, Length_int, key_str)
	End Sub

	Public Shared Sub Rc4(ByVal Data_byt() As Byte, ByVal key_str As String)
		compute_rc4(Data_byt, 0, Data_byt.Length, key_str)
	End Sub

	'------- compute_rc4 --------------------------------------------------------
	Private Shared Sub compute_rc4(ByVal Data_byt() As Byte, ByVal Offset_int As Integer, ByVal Length_int As Integer, _
		ByVal key_str As String)

		Dim keyBytes_byt() As Byte
		Dim rc4_byt(0 To MAX_KEY_LENGTH - 1) As Byte
		Dim keyLength_int, startIdx_int, endIdx_int As Integer
		Dim i, j, k As Integer
		Dim temp_byt As Byte

		' The key is cut to 256 characters before UTF-8 encoding, so it can still yield more than
		' 256 bytes. The shuffle loop below reads at most the first 256 of them.
		keyBytes_byt = System.Text.Encoding.UTF8.GetBytes(CStr(IIf(Len(key_str) <= MAX_KEY_LENGTH, key_str, Left(key_str, MAX_KEY_LENGTH))))
		startIdx_int = Offset_int
		endIdx_int = Offset_int + Length_int - 1
		keyLength_int = keyBytes_byt.Length

		' The table is rebuilt on every call. Processing a buffer in two calls therefore gives
		' different bytes than one call over the whole buffer.
		For i = 0 To MAX_KEY_LENGTH - 1
			rc4_byt(i) = CByte(i)
		Next 'i

		' When the key yields no bytes, the shuffle is skipped and the table keeps its identity
		' order.
		If keyLength_int > 0 Then
			For i = 0 To MAX_KEY_LENGTH - 1
				j = (j + rc4_byt(i) + keyBytes_byt(i Mod keyLength_int)) Mod MAX_KEY_LENGTH
				temp_byt = rc4_byt(j)
				rc4_byt(j) = rc4_byt(i)
				rc4_byt(i) = temp_byt
			Next i
		End If 'If keyLength_int

		' j starts from the value left by the shuffle loop, and k starts at 0. Each byte is XORed
		' with a keystream byte, so a second call with the same key and range restores the
		' original data.
		For i = startIdx_int To endIdx_int
			k = (k + 1) Mod MAX_KEY_LENGTH
			j = (j + rc4_byt(k)) Mod MAX_KEY_LENGTH
			temp_byt = rc4_byt(j)
			rc4_byt(j) = rc4_byt(k)
			rc4_byt(k) = temp_byt
			Data_byt(i) = CByte(Data_byt(i) Xor rc4_byt((CInt(rc4_byt(k)) + rc4_byt(j)) Mod MAX_KEY_LENGTH))
		Next i

	End Sub

End Class
