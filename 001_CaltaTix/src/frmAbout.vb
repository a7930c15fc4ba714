''' <summary>
''' Shows the application's About box. On load it fills the labels from assembly metadata and from
''' the FormTitle and CodeEdition properties, shows the stored installation code, and builds the
''' home link's target. Set FormTitle and CodeEdition before the form is shown, because Load reads
''' them once; if they are not set, "undef" is shown.
''' </summary>
Public Class frmAbout
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim _assembly_info As New CAssemblyInfo
        ' For example, assembly version 1.2 with edition Pro gives the text 1.2 ProR.
        Dim _version As String = _assembly_info.Version & " " & mCodeEdition_str
        _version &= "R"

        lblTitle.Text = mFormTitle_str
        lblVersion.Text = _version
        lblCopyright.Text = _assembly_info.Copyright
        lblDescription.Text = _assembly_info.Description

        picAboutLogo.Image = My.Resources.IBStudio
        txtAboutInstallationCode.Text = My.Settings.InstallCode

        ' The link target is the label's own text plus /index.htm, with the title, version and
        ' installation code added as query values.
        lnkHome.Links(0).LinkData = lnkHome.Text & "/index.htm?t=" & _assembly_info.Title & "&v=" & _assembly_info.Version & "&i=" & My.Settings.InstallCode
    End Sub

#Region " Properties "
    Dim mCodeEdition_str As String = "undef"
    Property CodeEdition() As String
        Get
            Return mCodeEdition_str
        End Get
        Set(ByVal value As String)
            mCodeEdition_str = value
        End Set
    End Property
    Dim mFormTitle_str As String = "undef"
    Property FormTitle() As String
        Get
            Return mFormTitle_str
        End Get
        Set(ByVal value As String)
            mFormTitle_str = value
        End Set
    End Property
#End Region

    ' Closes the window by pressing escape
    Private Sub frmAbout_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub cmdAboutCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAboutCopy.Click
        Clipboard.SetDataObject(txtAboutInstallationCode.Text)
    End Sub

    Private Sub lnkHome_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHome.LinkClicked
        ' The stored link data string is handed to Process.Start, which opens it with the system's
        ' default handler.
        e.Link.Visited = True
        ' Navigate to a URL
        System.Diagnostics.Process.Start(CStr(e.Link.LinkData))
    End Sub
End Class
