' Holds keys and values in the inherited Hashtable and copies a template file to a target file,
' replacing each "${key}" in it with its value. Keys must be added before Substitute is called.
' Substitute opens both files, passes each line through substitute_line, and records the first
' failure in a last-error slot read through ErrorCode and ErrorStr.
Imports System.IO

Class CEditor
    Inherits Hashtable
    Public Shared Trace_obj As New System.Diagnostics.TraceSwitch("CEditor", "CEditor")

    'default error
    Private mError_int As Integer
    Private mError_str As String

    Sub New()
    End Sub

    ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    ReadOnly Property ErrorStr() As String
        Get
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property

    Function Substitute(ByVal template_path_str As String, _
            ByVal trg_path_str As String) As Boolean
        Dim fs_src As StreamReader
        Dim fs_dst As StreamWriter


        ' The result first means "both files opened"; if the target cannot be opened, the template
        ' is closed at once because the copy block below is skipped.
        Substitute = False
        clear_error()
        fs_src = Nothing
        fs_dst = Nothing

        Try
            fs_src = New StreamReader(template_path_str)

            Try
                fs_dst = New StreamWriter(trg_path_str)
                Substitute = True
            Catch ex As Exception
                set_error("Substitute", "could not open target file " & ex.Message)
                fs_src.Close()
            End Try
        Catch ex As Exception
            set_error("Substitute", "could not open template file " & ex.Message)
        End Try

        If Substitute Then
            Dim line_str As String

            line_str = Nothing
            Substitute = True
            ' Ends at the end of the template, when ReadLine returns Nothing, or at the first
            ' failed read or write.
            Do
                Try
                    line_str = fs_src.ReadLine
                    If Not line_str Is Nothing Then
                        fs_dst.WriteLine(substitute_line(line_str))
                    End If
                Catch ex As Exception
                    set_error("Substitute", "could not access file " & ex.Message)
                    Substitute = False
                End Try
            Loop While line_str IsNot Nothing And Substitute

            ' Reached even after a failed line. The target's close writes what is still buffered, so
            ' its failure is reported; the template is closed either way.
            Try
                fs_dst.Close()
            Catch ex As Exception
                set_error("Substitute", "could not write target file " & ex.Message)
                Substitute = False
            Finally
                fs_src.Close()
            End Try
        End If

    End Function


    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    'set error
    Private Sub set_error(ByVal origin_str As String, _
                          ByVal error_str As String, _
                          Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CEditor." + origin_str + ": " + error_str
    End Sub

    'substitute_line
    Private Function substitute_line(ByVal src_line_str As String) As String
        Dim start_int As Integer
        Dim field_str As String
        Dim stop_int As Integer
        Dim key_str As String
        Dim res_str As String

        res_str = src_line_str

        ' Unknown keys become an empty string, and a "${" without a later "}" is left as it is.
        start_int = InStr(res_str, "${")
        If start_int > 0 Then
            ' The added "[" shifts every position by one, hence start_int += 1, and 727 strips
            ' both brackets. For "a${x}b" with x = "42": "[a${x}b]", start 3, stop 6, key "x",
            ' "[a42b]", then no further "${" is found, so "a42b" is returned.
            res_str = "[" & src_line_str & "]"
            start_int += 1
            While start_int > 0
                stop_int = InStr(start_int + 1, res_str, "}")
                If Not stop_int > 0 Then Exit While

                key_str = Mid(res_str, start_int + 2, stop_int - start_int - 2)
                If ContainsKey(key_str) Then
                    field_str = CType(Item(key_str), String)
                Else
                    field_str = ""
                End If

                res_str = Left(res_str, start_int - 1) & field_str & Mid(res_str, stop_int + 1)
                ' The search goes on after the inserted value, so a value is never scanned again.
                start_int = InStr(start_int + Len(field_str), res_str, "${")
            End While
            res_str = Mid(res_str, 2, Len(res_str) - 2)
        End If

        Return res_str
    End Function

End Class
