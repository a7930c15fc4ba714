Imports System.IO

Public Class frmManage

    Private mManager_obj As CManage

    Private Sub frmManage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.txtIdxPage.Text = mManager_obj.IdxPage
        Me.txtIdxTitle.Text = mManager_obj.IdxTitle
        Me.txtIdxDescription.Text = mManager_obj.IdxDescription
        Me.txtIdxImage.Text = mManager_obj.IdxImage
        Me.txtIdxKeywords.Text = mManager_obj.IdxKeywords

        Me.chkSrvManEnabled.Checked = mManager_obj.Enabled
        Me.txtSrvManUrl.Text = mManager_obj.SrvManUrl
        Me.txtSrvManPwd.Text = mManager_obj.SrvManPasswd
        Me.txtSrvManMaxConn.Text = mManager_obj.MaxConnections
        Me.chkSrvManEnabled.Checked = False
        Me.txtSrvManUrl.Text = "http://www.vendor.example/manager/"
        Me.txtSrvManPwd.Text = ""
        Me.txtSrvManMaxConn.Text = mManager_obj.MaxConnections
        Me.txtSrvManMaxConn.MaxValue = mManager_obj.MaxConnections

        ShowResizedImage(Me.picIdxImage, Trim(Me.txtIdxImage.Text))

        set_UI_Input_SrvMan()

    End Sub

    Property ServerManager() As CManage
        Get
            Return mManager_obj
        End Get
        Set(ByVal value As CManage)
            mManager_obj = value
        End Set
    End Property

    Private Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOk.Click

        mManager_obj.IdxPage = Trim(Me.txtIdxPage.Text)
        mManager_obj.IdxTitle = Trim(Me.txtIdxTitle.Text)
        mManager_obj.IdxDescription = Trim(Me.txtIdxDescription.Text)
        mManager_obj.IdxImage = Trim(Me.txtIdxImage.Text)
        mManager_obj.IdxKeywords = Trim(Me.txtIdxKeywords.Text)

        mManager_obj.Enabled = Me.chkSrvManEnabled.Checked
        mManager_obj.SrvManUrl = Trim(Me.txtSrvManUrl.Text)
        mManager_obj.SrvManPasswd = Trim(Me.txtSrvManPwd.Text)
        mManager_obj.MaxConnections = CInt(Val(Me.txtSrvManMaxConn.Text))

        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Me.Close()

    End Sub

    Private Sub cmdIdxImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdIdxImage.Click

        Dim dlg As New OpenFileDialog()
        Dim this_folder As String = ""
        Dim filename As String = Trim(Me.txtIdxImage.Text)

        If Len(filename) <> 0 Then
            this_folder = Path.GetDirectoryName(filename)
        End If
        With dlg
            If Len(this_folder) = 0 Then
                this_folder = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
                If Len(this_folder) = 0 Then
                    this_folder = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                End If
            End If
            .InitialDirectory = this_folder
            .Filter = "Image Files(*.JPG;*.PNG;*.GIF;*.BMP|*.JPG;*.PNG;*.GIF;*.BMP"
            .FilterIndex = 1
            .RestoreDirectory = True
            If Len(filename) > 0 Then
                .FileName = filename
            End If
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                filename = .FileName
            End If
        End With
        dlg.Dispose()

        Me.txtIdxImage.Text = filename
        If Not ShowResizedImage(Me.picIdxImage, filename) Then
            MsgBox("index tab: invalid image file " + Path.GetFileName(filename))
        End If

    End Sub

    Private Sub chkSrvManEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSrvManEnabled.CheckedChanged

        set_UI_Input_SrvMan()

    End Sub

    Private Sub cmdSrvManTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSrvManTest.Click

        Dim msg As String = Nothing, url As String = Nothing

        If mManager_obj.GetInfo(CManage.MANAGER_SCRIPTS.SCRIPT_TEST, url, msg) Then

            Dim err_msg As String = Nothing
            If mManager_obj.Test(My.Settings.InstallCode, "YOUR_PRODUCT_KEY", url, msg, err_msg) Then
                MsgBox("Test success.", MsgBoxStyle.Information, "Test management server")
            Else
                MsgBox("Test failure: " & err_msg, MsgBoxStyle.Exclamation, "Test management server")
            End If

        Else
            MsgBox("Test failure: Missing management server URL or password", MsgBoxStyle.Exclamation, "Test management server")
        End If

    End Sub

    Private Sub cmdSrvManView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSrvManView.Click

        Dim url As String = Nothing

        If mManager_obj.GetInfo(CManage.MANAGER_SCRIPTS.SCRIPT_DATA, url, "") Then
            Diagnostics.Process.Start(url & "?" & CManage.SERVER_MANAGEMENT_REQUESTFIELD_Filter & "=1" & "&" & CManage.SERVER_MANAGEMENT_REQUESTFIELD_ServerInstallationCode & "=" & My.Settings.InstallCode)
        End If

    End Sub

    Private Sub set_UI_Input_SrvMan()

        Me.chkSrvManEnabled.Enabled = False
        Me.txtSrvManUrl.Enabled = False
        Me.txtSrvManPwd.Enabled = False
        Me.txtSrvManMaxConn.Enabled = False

        Me.cmdSrvManTest.Enabled = False
        Me.cmdSrvManView.Enabled = False

    End Sub

End Class
