Public Class CAssemblyInfo
    ' frmMain is arbitrary placed so the AssemblyInfo object
    ' knows which Assembly we want info for
    Private myType As Type = GetType(frmMain)

    Public Sub New()
    End Sub

    ReadOnly Property AsmName() As String
        Get
            Return myType.Assembly.GetName().Name.ToString()
        End Get
    End Property
    ReadOnly Property AsmFQName() As String
        Get
            Return myType.Assembly.GetName().FullName.ToString()
        End Get
    End Property
    ReadOnly Property CodeBase() As String
        Get
            Return myType.Assembly.CodeBase
        End Get
    End Property
    ReadOnly Property Copyright() As String
        Get
            Dim myAttributes() As Object
            myAttributes = myType.Assembly.GetCustomAttributes( _
               GetType(System.Reflection.AssemblyCopyrightAttribute), False)
            Dim copyrightAttr As System.Reflection.AssemblyCopyrightAttribute = _
               CType(myAttributes(0), System.Reflection.AssemblyCopyrightAttribute)
            Return copyrightAttr.Copyright
        End Get
    End Property
    ReadOnly Property Company() As String
        Get
            Dim myAttributes() As Object
            myAttributes = myType.Assembly.GetCustomAttributes( _
               GetType(System.Reflection.AssemblyCompanyAttribute), False)
            Dim companyAttr As System.Reflection.AssemblyCompanyAttribute = _
               CType(myAttributes(0), System.Reflection.AssemblyCompanyAttribute)
            Return companyAttr.Company
        End Get
    End Property
    ReadOnly Property Description() As String
        Get
            Dim myAttributes() As Object
            myAttributes = myType.Assembly.GetCustomAttributes( _
               GetType(System.Reflection.AssemblyDescriptionAttribute), False)
            Dim descriptionAttr As System.Reflection.AssemblyDescriptionAttribute = _
               CType(myAttributes(0), System.Reflection.AssemblyDescriptionAttribute)
            Return descriptionAttr.Description
        End Get
    End Property
    ReadOnly Property Product() As String
        Get
            Dim myAttributes() As Object
            myAttributes = myType.Assembly.GetCustomAttributes( _
               GetType(System.Reflection.AssemblyProductAttribute), False)
            Dim productAttr As System.Reflection.AssemblyProductAttribute = _
               CType(myAttributes(0), System.Reflection.AssemblyProductAttribute)
            Return productAttr.Product
        End Get
    End Property
    ReadOnly Property Title() As String
        Get
            Dim myAttributes() As Object
            myAttributes = myType.Assembly.GetCustomAttributes( _
               GetType(System.Reflection.AssemblyTitleAttribute), False)
            Dim titleAttr As System.Reflection.AssemblyTitleAttribute = _
               CType(myAttributes(0), System.Reflection.AssemblyTitleAttribute)
            Return titleAttr.Title
        End Get
    End Property

    ReadOnly Property Version() As String
        Get
            Return myType.Assembly.GetName().Version.ToString()
        End Get
    End Property

End Class

'Command line arguments dectionary
Public Class CArgs
    Inherits Specialized.StringDictionary

    Sub New(ByVal cmd_line_str As String)
        If Len(cmd_line_str) > 0 Then
            Dim arg_match As Text.RegularExpressions.Match
            Dim arg_regex As Text.RegularExpressions.Regex
            Dim token_ar As String()
            Dim token_str As String
            Dim key_str As String
            Dim trim_ar As Char()

            key_str = Nothing
            trim_ar = {Chr(34), Chr(39)}
            arg_regex = New Text.RegularExpressions.Regex("^([/-]|--){1}(?<name>\w+)([:=])?(?<value>.+)?$")
            token_ar = split_words(cmd_line_str)
            For Each token_str In token_ar
                If Len(token_str) > 0 Then
                    arg_match = arg_regex.Match(token_str)
                    If arg_match.Success Then
                        key_str = arg_match.Groups("name").Value()
                        Item(key_str) = arg_match.Groups("value").Value().Trim(trim_ar)
                    ElseIf Not key_str Is Nothing Then
                        Item(key_str) = token_str.Trim(trim_ar)
                    End If
                End If
            Next
        End If
    End Sub

    Private Function split_words(ByVal line_str As String) As String()
        Dim tokens_ar As String()
        Dim all_len_int As Integer
        Dim quoted As Boolean
        Dim sub_str As String
        Dim sub_ar As String()
        Dim c As String
        Dim i As Integer
        Dim ch_str As String

        all_len_int = Len(line_str)
        quoted = False
        ch_str = Chr(255)

        For i = 1 To all_len_int
            c = Mid(line_str, i, 1)
            If c = """" Then quoted = Not quoted
            If c = " " Then
                If quoted Then Mid(line_str, i, 1) = ch_str
            End If
        Next

        sub_ar = line_str.Split((" " & vbTab).ToCharArray())

        i = 0
        For Each sub_str In sub_ar
            If Len(sub_str) > 0 Then i += 1
        Next

        ReDim tokens_ar(i - 1)
        i = 0
        For Each sub_str In sub_ar
            If Len(sub_str) > 0 Then
                tokens_ar(i) = Replace(sub_str, ch_str, " ")
                i += 1
            End If
        Next

        Return tokens_ar
    End Function

End Class
