<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.Label54 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.txtAboutInstallationCode = New System.Windows.Forms.TextBox
        Me.Label36 = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.cmdAboutCopy = New System.Windows.Forms.Button
        Me.picAboutLogo = New System.Windows.Forms.PictureBox
        Me.lnkHome = New System.Windows.Forms.LinkLabel
        CType(Me.picAboutLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label54
        '
        Me.Label54.Location = New System.Drawing.Point(3, 37)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(44, 16)
        Me.Label54.TabIndex = 1
        Me.Label54.Text = "Version"
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(-5, 189)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(68, 16)
        Me.Label31.TabIndex = 6
        Me.Label31.Text = "CompCode:"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtAboutInstallationCode
        '
        Me.txtAboutInstallationCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAboutInstallationCode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAboutInstallationCode.Location = New System.Drawing.Point(67, 189)
        Me.txtAboutInstallationCode.Name = "txtAboutInstallationCode"
        Me.txtAboutInstallationCode.ReadOnly = True
        Me.txtAboutInstallationCode.Size = New System.Drawing.Size(214, 13)
        Me.txtAboutInstallationCode.TabIndex = 7
        '
        'Label36
        '
        Me.Label36.Location = New System.Drawing.Point(3, 117)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(360, 68)
        Me.Label36.TabIndex = 5
        Me.Label36.Text = resources.GetString("Label36.Text")
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCopyright.Location = New System.Drawing.Point(3, 57)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(360, 20)
        Me.lblCopyright.TabIndex = 3
        Me.lblCopyright.Text = "Application Copyright"
        '
        'lblDescription
        '
        Me.lblDescription.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDescription.Location = New System.Drawing.Point(3, 81)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(360, 32)
        Me.lblDescription.TabIndex = 4
        Me.lblDescription.Text = "Application Description"
        '
        'lblVersion
        '
        Me.lblVersion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblVersion.Location = New System.Drawing.Point(47, 37)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(316, 16)
        Me.lblVersion.TabIndex = 2
        Me.lblVersion.Text = "Application Version"
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblTitle.Location = New System.Drawing.Point(3, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(360, 23)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Application Title"
        '
        'cmdAboutCopy
        '
        Me.cmdAboutCopy.Image = CType(resources.GetObject("cmdAboutCopy.Image"), System.Drawing.Image)
        Me.cmdAboutCopy.Location = New System.Drawing.Point(287, 185)
        Me.cmdAboutCopy.Name = "cmdAboutCopy"
        Me.cmdAboutCopy.Size = New System.Drawing.Size(22, 22)
        Me.cmdAboutCopy.TabIndex = 8
        '
        'picAboutLogo
        '
        Me.picAboutLogo.Location = New System.Drawing.Point(371, 13)
        Me.picAboutLogo.Name = "picAboutLogo"
        Me.picAboutLogo.Size = New System.Drawing.Size(170, 170)
        Me.picAboutLogo.TabIndex = 24
        Me.picAboutLogo.TabStop = False
        '
        'lnkHome
        '
        Me.lnkHome.AutoSize = True
        Me.lnkHome.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkHome.Location = New System.Drawing.Point(346, 189)
        Me.lnkHome.Name = "lnkHome"
        Me.lnkHome.Size = New System.Drawing.Size(195, 13)
        Me.lnkHome.TabIndex = 25
        Me.lnkHome.TabStop = True
        Me.lnkHome.Text = "http://www.vendor.example"
        Me.lnkHome.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(548, 215)
        Me.Controls.Add(Me.lnkHome)
        Me.Controls.Add(Me.Label54)
        Me.Controls.Add(Me.cmdAboutCopy)
        Me.Controls.Add(Me.Label31)
        Me.Controls.Add(Me.txtAboutInstallationCode)
        Me.Controls.Add(Me.Label36)
        Me.Controls.Add(Me.picAboutLogo)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmAbout"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmAbout"
        CType(Me.picAboutLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents cmdAboutCopy As System.Windows.Forms.Button
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents txtAboutInstallationCode As System.Windows.Forms.TextBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents picAboutLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lnkHome As System.Windows.Forms.LinkLabel
End Class
