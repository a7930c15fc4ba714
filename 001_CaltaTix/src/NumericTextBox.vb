' A TextBox that blocks keystrokes other than digits, backspace, and either hex letters or a
' decimal point, then normalizes its text when focus leaves. On leave, hex text is cut at its
' first invalid character, while decimal text is parsed with Val and re-formatted. Extra decimals
' are then truncated, and non-hex values are clamped to any enabled bounds. The Decimals and
' Hexadecimal setters keep the two modes mutually exclusive.
#Region " Class Definition "
Friend Class NumericTextBox : Inherits TextBox

#Region " Public Properties "

    Public Property Decimals() As Integer
        Get
            Return mDecimals_int
        End Get
        Set(ByVal Value As Integer)
            mDecimals_int = Value
            ' Positive decimals switch hex off, because is_valid_char admits either hex letters or
            ' a point, never both.
            If mDecimals_int > 0 Then mHexadecimal_bool = False
        End Set
    End Property
    Private mDecimals_int As Integer = 0

    Public Property Hexadecimal() As Boolean
        Get
            Return mHexadecimal_bool
        End Get
        Set(ByVal Value As Boolean)
            mHexadecimal_bool = Value
            ' Turning hex on zeroes Decimals, and turning it off again does not restore the old
            ' count.
            If Value = True Then mDecimals_int = 0
        End Set
    End Property
    Private mHexadecimal_bool As Boolean = False

    Public Property MinValueEnabled() As Boolean
        Get
            Return mMinValueEnabled_bool
        End Get
        Set(ByVal Value As Boolean)
            mMinValueEnabled_bool = Value
        End Set
    End Property
    Private mMinValueEnabled_bool As Boolean = False

    Public Property MinValue() As Double
        Get
            Return mMinValue_dbl
        End Get
        Set(ByVal Value As Double)
            mMinValue_dbl = Value
        End Set
    End Property
    Private mMinValue_dbl As Double = 0

    Public Property MaxValueEnabled() As Boolean
        Get
            Return mMaxValueEnabled_bool
        End Get
        Set(ByVal Value As Boolean)
            mMaxValueEnabled_bool = Value
        End Set
    End Property
    Private mMaxValueEnabled_bool As Boolean = False

    Public Property MaxValue() As Double
        Get
            Return mMaxValue_dbl
        End Get
        Set(ByVal Value As Double)
            mMaxValue_dbl = Value
        End Set
    End Property
    Private mMaxValue_dbl As Double = 0

#End Region

#Region " Protected Methods "

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Me.is_valid_char(e.KeyChar) Then
            ' Marking the key handled drops it before it reaches the box; pasted text raises no
            ' KeyPress, which is why OnLeave filters again.
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As System.EventArgs)
        Dim value_str As String = Trim(Text)
        Dim current_position_int As Integer

        If mHexadecimal_bool Then
            ' Keeps only the prefix before the first invalid character, so "1FzA" becomes "1F".
            For current_position_int = 1 To Len(value_str)
                If Not is_valid_char(Mid(value_str, current_position_int, 1)) Then
                    If current_position_int = 1 Then
                        value_str = ""
                    Else
                        value_str = value_str.Substring(0, current_position_int - 1)
                    End If
                    Exit For
                End If
            Next
        Else
            'Remove all unwanted characters, leaving numbers and decimal points only.
            value_str = Trim(Str(Val(value_str)))
        End If

        'Remove too many decimals
        Dim decimal_point_pos_int As Integer = InStr(value_str, ".")
        ' Truncates rather than rounds: "3.14159" with Decimals 2 has its point at 2 and length 7,
        ' so 5 > 2 and Substring(0, 4) gives "3.14". With Decimals 0 it gives "3".
        If decimal_point_pos_int > 0 Then
            If (Len(value_str) - decimal_point_pos_int) > mDecimals_int Then
                If mDecimals_int > 0 Then
                    value_str = value_str.Substring(0, decimal_point_pos_int + mDecimals_int)
                Else
                    value_str = value_str.Substring(0, decimal_point_pos_int - 1)
                End If
            End If
        End If

        If Not mHexadecimal_bool Then
            If mMinValueEnabled_bool Then
                ' Val turns empty or non-numeric text into 0, so clamping still applies. Min is
                ' checked before max, so max wins if the bounds cross.
                If Val(value_str) < mMinValue_dbl Then value_str = Trim(Str(mMinValue_dbl))
            End If

            If mMaxValueEnabled_bool Then
                If Val(value_str) > mMaxValue_dbl Then value_str = Trim(Str(mMaxValue_dbl))
            End If
        End If

        ' Text is set before the base call, so Leave handlers see the normalized value.
        Text = value_str
        MyBase.OnLeave(e)
    End Sub

#End Region

#Region " Private Methods "

    Private Function is_valid_char(ByVal char_str As String) As Boolean
        Dim valid_chars_str As String = "0123456789" & ControlChars.Back

        If mHexadecimal_bool Then
            valid_chars_str += "ABCDEFabcdef"
        ElseIf mDecimals_int > 0 Then
            valid_chars_str += "."
        End If

        is_valid_char = (InStr(valid_chars_str, char_str) <> 0)
    End Function

#End Region

End Class
#End Region
