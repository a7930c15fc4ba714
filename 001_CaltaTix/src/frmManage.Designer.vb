<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmManage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmManage))
        Me.txtIdxKeywords = New System.Windows.Forms.TextBox
        Me.Label41 = New System.Windows.Forms.Label
        Me.txtIdxImage = New System.Windows.Forms.TextBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.txtIdxDescription = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.txtIdxTitle = New System.Windows.Forms.TextBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.txtIdxPage = New System.Windows.Forms.TextBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.picIdxImage = New System.Windows.Forms.PictureBox
        Me.cmdIdxImage = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtSrvManPwd = New System.Windows.Forms.TextBox
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label48 = New System.Windows.Forms.Label
        Me.cmdSrvManView = New System.Windows.Forms.Button
        Me.Label45 = New System.Windows.Forms.Label
        Me.cmdSrvManTest = New System.Windows.Forms.Button
        Me.txtSrvManUrl = New System.Windows.Forms.TextBox
        Me.Label44 = New System.Windows.Forms.Label
        Me.chkSrvManEnabled = New System.Windows.Forms.CheckBox
        Me.Label53 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdOk = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.txtSrvManMaxConn = New CaltaTix.NumericTextBox
        CType(Me.picIdxImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtIdxKeywords
        '
        Me.txtIdxKeywords.BackColor = System.Drawing.Color.Beige
        Me.txtIdxKeywords.Location = New System.Drawing.Point(285, 151)
        Me.txtIdxKeywords.Multiline = True
        Me.txtIdxKeywords.Name = "txtIdxKeywords"
        Me.txtIdxKeywords.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtIdxKeywords.Size = New System.Drawing.Size(152, 60)
        Me.txtIdxKeywords.TabIndex = 10
        '
        'Label41
        '
        Me.Label41.Location = New System.Drawing.Point(203, 154)
        Me.Label41.Name = "Label41"
        Me.Label41.Size = New System.Drawing.Size(76, 16)
        Me.Label41.TabIndex = 9
        Me.Label41.Text = "Keywords:"
        Me.Label41.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtIdxImage
        '
        Me.txtIdxImage.BackColor = System.Drawing.Color.Beige
        Me.txtIdxImage.Location = New System.Drawing.Point(81, 127)
        Me.txtIdxImage.Name = "txtIdxImage"
        Me.txtIdxImage.Size = New System.Drawing.Size(328, 20)
        Me.txtIdxImage.TabIndex = 7
        '
        'Label40
        '
        Me.Label40.Location = New System.Drawing.Point(5, 131)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(76, 16)
        Me.Label40.TabIndex = 6
        Me.Label40.Text = "Image:"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtIdxDescription
        '
        Me.txtIdxDescription.BackColor = System.Drawing.Color.Beige
        Me.txtIdxDescription.Location = New System.Drawing.Point(81, 67)
        Me.txtIdxDescription.Multiline = True
        Me.txtIdxDescription.Name = "txtIdxDescription"
        Me.txtIdxDescription.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtIdxDescription.Size = New System.Drawing.Size(472, 56)
        Me.txtIdxDescription.TabIndex = 5
        '
        'Label39
        '
        Me.Label39.Location = New System.Drawing.Point(5, 71)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(76, 16)
        Me.Label39.TabIndex = 4
        Me.Label39.Text = "Description:"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtIdxTitle
        '
        Me.txtIdxTitle.BackColor = System.Drawing.Color.Beige
        Me.txtIdxTitle.Location = New System.Drawing.Point(81, 43)
        Me.txtIdxTitle.MaxLength = 255
        Me.txtIdxTitle.Name = "txtIdxTitle"
        Me.txtIdxTitle.Size = New System.Drawing.Size(472, 20)
        Me.txtIdxTitle.TabIndex = 3
        '
        'Label38
        '
        Me.Label38.Location = New System.Drawing.Point(49, 47)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(32, 16)
        Me.Label38.TabIndex = 2
        Me.Label38.Text = "Title:"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtIdxPage
        '
        Me.txtIdxPage.BackColor = System.Drawing.Color.Beige
        Me.txtIdxPage.Location = New System.Drawing.Point(81, 19)
        Me.txtIdxPage.Name = "txtIdxPage"
        Me.txtIdxPage.Size = New System.Drawing.Size(136, 20)
        Me.txtIdxPage.TabIndex = 1
        '
        'Label37
        '
        Me.Label37.Location = New System.Drawing.Point(18, 23)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(63, 16)
        Me.Label37.TabIndex = 0
        Me.Label37.Text = "File name:"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'picIdxImage
        '
        Me.picIdxImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picIdxImage.Location = New System.Drawing.Point(441, 127)
        Me.picIdxImage.Name = "picIdxImage"
        Me.picIdxImage.Size = New System.Drawing.Size(112, 84)
        Me.picIdxImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picIdxImage.TabIndex = 108
        Me.picIdxImage.TabStop = False
        '
        'cmdIdxImage
        '
        Me.cmdIdxImage.BackColor = System.Drawing.Color.Beige
        Me.cmdIdxImage.Image = CType(resources.GetObject("cmdIdxImage.Image"), System.Drawing.Image)
        Me.cmdIdxImage.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdIdxImage.Location = New System.Drawing.Point(413, 127)
        Me.cmdIdxImage.Name = "cmdIdxImage"
        Me.cmdIdxImage.Size = New System.Drawing.Size(24, 22)
        Me.cmdIdxImage.TabIndex = 8
        Me.cmdIdxImage.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdIdxImage.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtSrvManPwd)
        Me.GroupBox1.Controls.Add(Me.Label49)
        Me.GroupBox1.Controls.Add(Me.Label48)
        Me.GroupBox1.Controls.Add(Me.txtSrvManMaxConn)
        Me.GroupBox1.Controls.Add(Me.cmdSrvManView)
        Me.GroupBox1.Controls.Add(Me.Label45)
        Me.GroupBox1.Controls.Add(Me.cmdSrvManTest)
        Me.GroupBox1.Controls.Add(Me.txtSrvManUrl)
        Me.GroupBox1.Controls.Add(Me.Label44)
        Me.GroupBox1.Controls.Add(Me.chkSrvManEnabled)
        Me.GroupBox1.Controls.Add(Me.Label53)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 229)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(563, 130)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Server Management"
        '
        'txtSrvManPwd
        '
        Me.txtSrvManPwd.BackColor = System.Drawing.Color.Beige
        Me.txtSrvManPwd.Location = New System.Drawing.Point(136, 69)
        Me.txtSrvManPwd.Name = "txtSrvManPwd"
        Me.txtSrvManPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSrvManPwd.Size = New System.Drawing.Size(140, 20)
        Me.txtSrvManPwd.TabIndex = 7
        '
        'Label49
        '
        Me.Label49.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label49.Location = New System.Drawing.Point(52, 73)
        Me.Label49.Name = "Label49"
        Me.Label49.Size = New System.Drawing.Size(80, 16)
        Me.Label49.TabIndex = 6
        Me.Label49.Text = "Password:"
        Me.Label49.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label48
        '
        Me.Label48.Location = New System.Drawing.Point(390, 99)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(91, 16)
        Me.Label48.TabIndex = 10
        Me.Label48.Text = "Connections log:"
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdSrvManView
        '
        Me.cmdSrvManView.BackColor = System.Drawing.Color.Beige
        Me.cmdSrvManView.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdSrvManView.Location = New System.Drawing.Point(485, 95)
        Me.cmdSrvManView.Name = "cmdSrvManView"
        Me.cmdSrvManView.Size = New System.Drawing.Size(68, 22)
        Me.cmdSrvManView.TabIndex = 11
        Me.cmdSrvManView.Text = "&View"
        Me.cmdSrvManView.UseVisualStyleBackColor = False
        '
        'Label45
        '
        Me.Label45.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label45.Location = New System.Drawing.Point(24, 101)
        Me.Label45.Name = "Label45"
        Me.Label45.Size = New System.Drawing.Size(108, 16)
        Me.Label45.TabIndex = 8
        Me.Label45.Text = "Maximum players:"
        Me.Label45.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdSrvManTest
        '
        Me.cmdSrvManTest.BackColor = System.Drawing.Color.Beige
        Me.cmdSrvManTest.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSrvManTest.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdSrvManTest.Location = New System.Drawing.Point(485, 41)
        Me.cmdSrvManTest.Name = "cmdSrvManTest"
        Me.cmdSrvManTest.Size = New System.Drawing.Size(68, 22)
        Me.cmdSrvManTest.TabIndex = 5
        Me.cmdSrvManTest.Text = "&Test"
        Me.cmdSrvManTest.UseVisualStyleBackColor = False
        '
        'txtSrvManUrl
        '
        Me.txtSrvManUrl.BackColor = System.Drawing.Color.Beige
        Me.txtSrvManUrl.Location = New System.Drawing.Point(136, 41)
        Me.txtSrvManUrl.Name = "txtSrvManUrl"
        Me.txtSrvManUrl.Size = New System.Drawing.Size(343, 20)
        Me.txtSrvManUrl.TabIndex = 4
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(27, 45)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(105, 16)
        Me.Label44.TabIndex = 3
        Me.Label44.Text = "Management URL:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkSrvManEnabled
        '
        Me.chkSrvManEnabled.BackColor = System.Drawing.SystemColors.Control
        Me.chkSrvManEnabled.Location = New System.Drawing.Point(136, 19)
        Me.chkSrvManEnabled.Name = "chkSrvManEnabled"
        Me.chkSrvManEnabled.Size = New System.Drawing.Size(16, 16)
        Me.chkSrvManEnabled.TabIndex = 1
        Me.chkSrvManEnabled.UseVisualStyleBackColor = False
        '
        'Label53
        '
        Me.Label53.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label53.Location = New System.Drawing.Point(81, 19)
        Me.Label53.Name = "Label53"
        Me.Label53.Size = New System.Drawing.Size(55, 16)
        Me.Label53.TabIndex = 0
        Me.Label53.Text = "Enabled:"
        Me.Label53.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.txtIdxPage)
        Me.GroupBox2.Controls.Add(Me.Label37)
        Me.GroupBox2.Controls.Add(Me.Label38)
        Me.GroupBox2.Controls.Add(Me.txtIdxTitle)
        Me.GroupBox2.Controls.Add(Me.txtIdxKeywords)
        Me.GroupBox2.Controls.Add(Me.Label39)
        Me.GroupBox2.Controls.Add(Me.Label41)
        Me.GroupBox2.Controls.Add(Me.txtIdxDescription)
        Me.GroupBox2.Controls.Add(Me.picIdxImage)
        Me.GroupBox2.Controls.Add(Me.Label40)
        Me.GroupBox2.Controls.Add(Me.txtIdxImage)
        Me.GroupBox2.Controls.Add(Me.cmdIdxImage)
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(563, 220)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Home page"
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(572, 9)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(68, 22)
        Me.cmdOk.TabIndex = 0
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCancel.Location = New System.Drawing.Point(572, 37)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(68, 22)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'txtSrvManMaxConn
        '
        Me.txtSrvManMaxConn.BackColor = System.Drawing.Color.Beige
        Me.txtSrvManMaxConn.Decimals = 0
        Me.txtSrvManMaxConn.Hexadecimal = False
        Me.txtSrvManMaxConn.Location = New System.Drawing.Point(136, 97)
        Me.txtSrvManMaxConn.MaxLength = 5
        Me.txtSrvManMaxConn.MaxValue = 9999
        Me.txtSrvManMaxConn.MaxValueEnabled = True
        Me.txtSrvManMaxConn.MinValue = 1
        Me.txtSrvManMaxConn.MinValueEnabled = True
        Me.txtSrvManMaxConn.Name = "txtSrvManMaxConn"
        Me.txtSrvManMaxConn.Size = New System.Drawing.Size(36, 20)
        Me.txtSrvManMaxConn.TabIndex = 9
        '
        'frmManage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(643, 362)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmManage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Server Management"
        CType(Me.picIdxImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtIdxKeywords As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents picIdxImage As System.Windows.Forms.PictureBox
    Friend WithEvents txtIdxImage As System.Windows.Forms.TextBox
    Friend WithEvents cmdIdxImage As System.Windows.Forms.Button
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtIdxDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents txtIdxTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents txtIdxPage As System.Windows.Forms.TextBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtSrvManPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents txtSrvManMaxConn As CaltaTix.NumericTextBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents cmdSrvManTest As System.Windows.Forms.Button
    Friend WithEvents txtSrvManUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents chkSrvManEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label53 As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents cmdSrvManView As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
