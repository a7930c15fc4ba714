' Holds server-management settings and posts individual settings to a remote manager over HTTP.
' GetInfo resolves a manager script name against the configured base URL and returns it with the
' stored password, and callers pass both into UpdateSetting or Test. UpdateSetting sends the
' installation code, license key hash, password and one named setting as a form post through
' CHttp.PostData. It treats a reply that reads as the number 1 as success. The Idx properties and
' MaxConnections only store values for other code.
Imports System.Net

Public Class CManage

    Public Const DEFAULT_MANAGER_URL As String = "http://manager-host.example/manager/"
    Private Const SERVER_MANAGEMENT_TIMEOUT = 10000
    ''' <summary>
    ''' These short field names are the form keys in the request body.
    ''' </summary>
    Public Const SERVER_MANAGEMENT_REQUESTFIELD_ServerInstallationCode As String = "si"
    Private Const SERVER_MANAGEMENT_REQUESTFIELD_ServerLicenseKeyMd5 As String = "sl"
    Private Const SERVER_MANAGEMENT_REQUESTFIELD_ServerPassword As String = "sp"
    Public Const SERVER_MANAGEMENT_REQUESTFIELD_MaxConnections As String = "mc"
    Private Const SERVER_MANAGEMENT_REQUESTFIELD_Test As String = "te"
    Public Const SERVER_MANAGEMENT_REQUESTFIELD_Filter As String = "fi"
    Private Const MANAGER_PING As String = "ping.php"
    Private Const MANAGER_SET As String = "set.php"
    ''' <summary>
    ''' Test requests go to the same script as set requests; the te field set to 1 tells them apart.
    ''' </summary>
    Public Const MANAGER_TEST As String = "set.php"
    Public Const MANAGER_LIST As String = "list.php"
    Public Enum MANAGER_SCRIPTS
        SCRIPT_PING
        SCRIPT_SET
        SCRIPT_TEST
        SCRIPT_LIST
        ''' <summary>
        ''' SCRIPT_DATA is served by the same list script as SCRIPT_LIST.
        ''' </summary>
        SCRIPT_DATA
    End Enum

    Private mServerManagementFeaturesEnabled_bool As Boolean
    Private mMaxConnections_int As Integer
    Private mSrvManUrl_str As String
    Private mSrvManPasswd_str As String
    Private mIdxTitle_str As String
    Private mIdxPage_str As String
    Private mIdxDescription_str As String
    Private mIdxKeywords_str As String
    Private mIdxImage_str As String

    Public Property SrvManUrl() As String
        Get
            SrvManUrl = mSrvManUrl_str
        End Get
        Set(ByVal url_str As String)
            ' Trims the value and falls back to the default manager URL when nothing is left; a
            ' Nothing argument raises NullReferenceException, as in every setter here that calls
            ' Trim.
            mSrvManUrl_str = url_str.Trim()
            If Len(mSrvManUrl_str) = 0 Then
                mSrvManUrl_str = DEFAULT_MANAGER_URL
            End If
        End Set
    End Property

    Public Property SrvManPasswd() As String
        Get
            SrvManPasswd = mSrvManPasswd_str
        End Get
        Set(ByVal Passwd_str As String)
            mSrvManPasswd_str = Passwd_str.Trim()
        End Set
    End Property

    Public Property MaxConnections() As Integer
        Get
            MaxConnections = mMaxConnections_int
        End Get
        Set(ByVal value_int As Integer)
            mMaxConnections_int = value_int
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Dim ReturnValue As Boolean = False
            Enabled = mServerManagementFeaturesEnabled_bool And ReturnValue
        End Get
        Set(ByVal value_bool As Boolean)
            mServerManagementFeaturesEnabled_bool = value_bool
        End Set
    End Property

    Public Property IdxTitle() As String
        Get
            IdxTitle = mIdxTitle_str
        End Get
        Set(ByVal value_str As String)
            mIdxTitle_str = value_str.Trim()
        End Set
    End Property

    Public Property IdxPage() As String
        Get
            IdxPage = mIdxPage_str
        End Get
        Set(ByVal value_str As String)
            mIdxPage_str = value_str.Trim()
        End Set
    End Property

    Public Property IdxDescription() As String
        Get
            IdxDescription = mIdxDescription_str
        End Get
        Set(ByVal value_str As String)
            mIdxDescription_str = value_str.Trim()
        End Set
    End Property

    Public Property IdxKeywords() As String
        Get
            IdxKeywords = mIdxKeywords_str
        End Get
        Set(ByVal value_str As String)
            mIdxKeywords_str = value_str.Trim()
        End Set
    End Property

    Public Property IdxImage() As String
        Get
            IdxImage = mIdxImage_str
        End Get
        Set(ByVal value_str As String)
            mIdxImage_str = value_str.Trim()
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns False when no base URL has been set, leaving out_script_url_str empty or Nothing;
    ''' the password is returned either way.
    ''' </summary>
    Public Function GetInfo(ByVal script_int As MANAGER_SCRIPTS, ByRef out_script_url_str As String, ByRef out_passwd_str As String) As Boolean
        Dim ReturnValue As Boolean = False
        Dim ScriptFile_str As String

        Select Case script_int
            ' An enum value not listed here leaves ScriptFile_str as Nothing, and appending
            ' Nothing adds no text, so the result is only the base URL with its slash.
            Case CManage.MANAGER_SCRIPTS.SCRIPT_LIST, CManage.MANAGER_SCRIPTS.SCRIPT_DATA
                ScriptFile_str = CManage.MANAGER_LIST
            Case CManage.MANAGER_SCRIPTS.SCRIPT_PING
                ScriptFile_str = MANAGER_PING
            Case CManage.MANAGER_SCRIPTS.SCRIPT_SET
                ScriptFile_str = MANAGER_SET
            Case CManage.MANAGER_SCRIPTS.SCRIPT_TEST
                ScriptFile_str = MANAGER_TEST
        End Select
        out_passwd_str = mSrvManPasswd_str
        out_script_url_str = mSrvManUrl_str
        If Len(out_script_url_str) > 0 Then
            ' A slash is added only when missing, e.g. base 'manager' becomes 'manager/ping.php',
            ' while 'manager/' is used as it is.
            If Not out_script_url_str.EndsWith("/") Then
                out_script_url_str = out_script_url_str + "/"
            End If
            out_script_url_str = out_script_url_str + ScriptFile_str
            ReturnValue = True
        End If

        GetInfo = ReturnValue
    End Function

    Public Function Test(ByVal compcode_str As String, _
                         ByVal license_key_md5_str As String, _
                         ByVal script_url_str As String, _
                         ByVal passwd_str As String, _
                         ByRef out_error_str As String) As Boolean
        ' A test is an ordinary setting update whose setting is the te field with value 1.
        Test = UpdateSetting(compcode_str, license_key_md5_str, _
                             script_url_str, passwd_str, _
                             SERVER_MANAGEMENT_REQUESTFIELD_Test, "1", _
                             out_error_str)
    End Function

    Public Function UpdateSetting(ByVal compcode_str As String, _
                                  ByVal license_key_md5_str As String, _
                                  ByVal script_url_str As String, _
                                  ByVal passwd_str As String, _
                                  ByVal setting_id_str As String, _
                                  ByVal setting_value_str As String, _
                                  ByRef out_error_str As String) As Boolean
        Dim ReturnValue As Boolean = False
        ' The reply is read into this 256-byte buffer, so only a short answer is taken in.
        Dim responseArray(255) As Byte
        ' Four rows of name/value pairs: installation code, license hash, password, then the
        ' setting being changed.
        Dim requestParams(3, 1) As String
        Dim responseCode As System.Net.HttpStatusCode
        Dim bytes_read_int As Integer
        Dim responseContent_str As String

        requestParams(0, 0) = SERVER_MANAGEMENT_REQUESTFIELD_ServerInstallationCode
        requestParams(0, 1) = compcode_str
        requestParams(1, 0) = SERVER_MANAGEMENT_REQUESTFIELD_ServerLicenseKeyMd5
        requestParams(1, 1) = license_key_md5_str
        requestParams(2, 0) = SERVER_MANAGEMENT_REQUESTFIELD_ServerPassword
        requestParams(2, 1) = passwd_str
        requestParams(3, 0) = setting_id_str
        requestParams(3, 1) = setting_value_str

        ' Cleared first so no stale text remains; PostData receives it by reference.
        out_error_str = ""
        bytes_read_int = CHttp.PostData( _
                    script_url_str, _
                    SERVER_MANAGEMENT_TIMEOUT, _
                    requestParams, _
                    responseArray, _
                    out_error_str, _
                    responseCode, _
                    "", _
                    "")
        If bytes_read_int > 0 Then
            responseContent_str = System.Text.Encoding.Ascii.GetString(responseArray, 0, bytes_read_int)
            ' Val reads the leading number, so '1' or '1 ok' count as success, while '0', 'error'
            ' or an empty reply count as failure.
            ReturnValue = Val(responseContent_str) = 1
        End If

        UpdateSetting = ReturnValue
    End Function
End Class
