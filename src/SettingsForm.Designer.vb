<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        btnSave = New Button()
        btnCancel = New Button()
        tc_settings = New TabControl()
        tc_accounts = New TabPage()
        pnlAccounts = New Panel()
        btnExportAccounts = New Button()
        btnImportAccounts = New Button()
        tc_zoom_language = New TabPage()
        GroupBox6 = New GroupBox()
        lblCurrentUrl = New Label()
        lbllanguage = New Label()
        cmbLanguage = New ComboBox()
        GroupBox5 = New GroupBox()
        TrackBar1 = New TrackBar()
        lblprozent = New Label()
        lblvalue = New Label()
        tc_Update_Key = New TabPage()
        GroupBox8 = New GroupBox()
        txtLizKey = New Label()
        txtLizMail = New Label()
        txtLizValid = New Label()
        txtLizstatus = New Label()
        lblKey = New Label()
        lblMail = New Label()
        Label12 = New Label()
        Label11 = New Label()
        btnLicenseInfo = New Button()
        Label10 = New Label()
        GroupBox7 = New GroupBox()
        Label9 = New Label()
        chkAutoUpdate = New CheckBox()
        btntakeover = New Button()
        tc_settings.SuspendLayout()
        tc_accounts.SuspendLayout()
        tc_zoom_language.SuspendLayout()
        GroupBox6.SuspendLayout()
        GroupBox5.SuspendLayout()
        CType(TrackBar1, ComponentModel.ISupportInitialize).BeginInit()
        tc_Update_Key.SuspendLayout()
        GroupBox8.SuspendLayout()
        GroupBox7.SuspendLayout()
        SuspendLayout()
        ' 
        ' btnSave
        ' 
        btnSave.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnSave.Location = New Point(673, 528)
        btnSave.Name = "btnSave"
        btnSave.Size = New Size(75, 23)
        btnSave.TabIndex = 10
        btnSave.Text = "Save"
        btnSave.UseVisualStyleBackColor = True
        ' 
        ' btnCancel
        ' 
        btnCancel.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnCancel.Location = New Point(511, 528)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New Size(75, 23)
        btnCancel.TabIndex = 9
        btnCancel.Text = "Cancel"
        btnCancel.UseVisualStyleBackColor = True
        ' 
        ' tc_settings
        ' 
        tc_settings.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        tc_settings.Controls.Add(tc_accounts)
        tc_settings.Controls.Add(tc_zoom_language)
        tc_settings.Controls.Add(tc_Update_Key)
        tc_settings.Location = New Point(12, 12)
        tc_settings.Name = "tc_settings"
        tc_settings.SelectedIndex = 0
        tc_settings.Size = New Size(740, 500)
        tc_settings.TabIndex = 11
        ' 
        ' tc_accounts
        ' 
        tc_accounts.Controls.Add(pnlAccounts)
        tc_accounts.Controls.Add(btnExportAccounts)
        tc_accounts.Controls.Add(btnImportAccounts)
        tc_accounts.Location = New Point(4, 24)
        tc_accounts.Name = "tc_accounts"
        tc_accounts.Padding = New Padding(3)
        tc_accounts.Size = New Size(732, 472)
        tc_accounts.TabIndex = 0
        tc_accounts.Text = "Accounts"
        tc_accounts.UseVisualStyleBackColor = True
        ' 
        ' pnlAccounts
        ' 
        pnlAccounts.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        pnlAccounts.AutoScroll = True
        pnlAccounts.Location = New Point(6, 6)
        pnlAccounts.Name = "pnlAccounts"
        pnlAccounts.Size = New Size(720, 425)
        pnlAccounts.TabIndex = 0
        ' 
        ' btnExportAccounts
        ' 
        btnExportAccounts.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnExportAccounts.Location = New Point(619, 440)
        btnExportAccounts.Name = "btnExportAccounts"
        btnExportAccounts.Size = New Size(107, 23)
        btnExportAccounts.TabIndex = 14
        btnExportAccounts.Text = "Export Accounts"
        btnExportAccounts.UseVisualStyleBackColor = True
        ' 
        ' btnImportAccounts
        ' 
        btnImportAccounts.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btnImportAccounts.Location = New Point(514, 440)
        btnImportAccounts.Name = "btnImportAccounts"
        btnImportAccounts.Size = New Size(99, 23)
        btnImportAccounts.TabIndex = 13
        btnImportAccounts.Text = "Import Accounts"
        btnImportAccounts.UseVisualStyleBackColor = True
        ' 
        ' tc_zoom_language
        ' 
        tc_zoom_language.Controls.Add(GroupBox6)
        tc_zoom_language.Controls.Add(GroupBox5)
        tc_zoom_language.Location = New Point(4, 24)
        tc_zoom_language.Name = "tc_zoom_language"
        tc_zoom_language.Padding = New Padding(3)
        tc_zoom_language.Size = New Size(732, 472)
        tc_zoom_language.TabIndex = 1
        tc_zoom_language.Text = "Zoom & Language"
        tc_zoom_language.UseVisualStyleBackColor = True
        ' 
        ' GroupBox6
        ' 
        GroupBox6.Controls.Add(lblCurrentUrl)
        GroupBox6.Controls.Add(lbllanguage)
        GroupBox6.Controls.Add(cmbLanguage)
        GroupBox6.Location = New Point(348, 6)
        GroupBox6.Name = "GroupBox6"
        GroupBox6.Size = New Size(378, 229)
        GroupBox6.TabIndex = 1
        GroupBox6.TabStop = False
        GroupBox6.Text = "Language "
        ' 
        ' lblCurrentUrl
        ' 
        lblCurrentUrl.AutoSize = True
        lblCurrentUrl.Location = New Point(62, 107)
        lblCurrentUrl.Name = "lblCurrentUrl"
        lblCurrentUrl.Size = New Size(25, 15)
        lblCurrentUrl.TabIndex = 4
        lblCurrentUrl.Text = "......"
        ' 
        ' lbllanguage
        ' 
        lbllanguage.AutoSize = True
        lbllanguage.Location = New Point(62, 52)
        lbllanguage.Name = "lbllanguage"
        lbllanguage.Size = New Size(120, 15)
        lbllanguage.TabIndex = 3
        lbllanguage.Text = "Select your language."
        ' 
        ' cmbLanguage
        ' 
        cmbLanguage.FormattingEnabled = True
        cmbLanguage.ItemHeight = 15
        cmbLanguage.Location = New Point(62, 74)
        cmbLanguage.Name = "cmbLanguage"
        cmbLanguage.Size = New Size(175, 23)
        cmbLanguage.TabIndex = 0
        ' 
        ' GroupBox5
        ' 
        GroupBox5.Controls.Add(TrackBar1)
        GroupBox5.Controls.Add(lblprozent)
        GroupBox5.Controls.Add(lblvalue)
        GroupBox5.Location = New Point(6, 6)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Size = New Size(336, 229)
        GroupBox5.TabIndex = 0
        GroupBox5.TabStop = False
        GroupBox5.Text = "Zoom"
        ' 
        ' TrackBar1
        ' 
        TrackBar1.Location = New Point(83, 52)
        TrackBar1.Maximum = 300
        TrackBar1.Minimum = 50
        TrackBar1.Name = "TrackBar1"
        TrackBar1.Size = New Size(104, 45)
        TrackBar1.TabIndex = 12
        TrackBar1.Value = 100
        ' 
        ' lblprozent
        ' 
        lblprozent.AutoSize = True
        lblprozent.Location = New Point(170, 107)
        lblprozent.Name = "lblprozent"
        lblprozent.Size = New Size(17, 15)
        lblprozent.TabIndex = 1
        lblprozent.Text = "%"
        ' 
        ' lblvalue
        ' 
        lblvalue.AutoSize = True
        lblvalue.Location = New Point(83, 107)
        lblvalue.Name = "lblvalue"
        lblvalue.Size = New Size(13, 15)
        lblvalue.TabIndex = 0
        lblvalue.Text = "0"
        ' 
        ' tc_Update_Key
        ' 
        tc_Update_Key.Controls.Add(GroupBox8)
        tc_Update_Key.Controls.Add(GroupBox7)
        tc_Update_Key.Location = New Point(4, 24)
        tc_Update_Key.Name = "tc_Update_Key"
        tc_Update_Key.Padding = New Padding(3)
        tc_Update_Key.Size = New Size(732, 472)
        tc_Update_Key.TabIndex = 2
        tc_Update_Key.Text = "Update & My Key"
        tc_Update_Key.UseVisualStyleBackColor = True
        ' 
        ' GroupBox8
        ' 
        GroupBox8.Controls.Add(txtLizKey)
        GroupBox8.Controls.Add(txtLizMail)
        GroupBox8.Controls.Add(txtLizValid)
        GroupBox8.Controls.Add(txtLizstatus)
        GroupBox8.Controls.Add(lblKey)
        GroupBox8.Controls.Add(lblMail)
        GroupBox8.Controls.Add(Label12)
        GroupBox8.Controls.Add(Label11)
        GroupBox8.Controls.Add(btnLicenseInfo)
        GroupBox8.Controls.Add(Label10)
        GroupBox8.Location = New Point(352, 6)
        GroupBox8.Name = "GroupBox8"
        GroupBox8.Size = New Size(374, 261)
        GroupBox8.TabIndex = 3
        GroupBox8.TabStop = False
        ' 
        ' txtLizKey
        ' 
        txtLizKey.AutoSize = True
        txtLizKey.Location = New Point(116, 135)
        txtLizKey.Name = "txtLizKey"
        txtLizKey.Size = New Size(43, 15)
        txtLizKey.TabIndex = 23
        txtLizKey.Text = "............"
        ' 
        ' txtLizMail
        ' 
        txtLizMail.AutoSize = True
        txtLizMail.Location = New Point(116, 114)
        txtLizMail.Name = "txtLizMail"
        txtLizMail.Size = New Size(43, 15)
        txtLizMail.TabIndex = 22
        txtLizMail.Text = "............"
        ' 
        ' txtLizValid
        ' 
        txtLizValid.AutoSize = True
        txtLizValid.Location = New Point(116, 92)
        txtLizValid.Name = "txtLizValid"
        txtLizValid.Size = New Size(43, 15)
        txtLizValid.TabIndex = 21
        txtLizValid.Text = "............"
        ' 
        ' txtLizstatus
        ' 
        txtLizstatus.AutoSize = True
        txtLizstatus.Location = New Point(116, 71)
        txtLizstatus.Name = "txtLizstatus"
        txtLizstatus.Size = New Size(43, 15)
        txtLizstatus.TabIndex = 20
        txtLizstatus.Text = "............"
        ' 
        ' lblKey
        ' 
        lblKey.AutoSize = True
        lblKey.Location = New Point(31, 135)
        lblKey.Name = "lblKey"
        lblKey.Size = New Size(28, 15)
        lblKey.TabIndex = 19
        lblKey.Text = "key:"
        ' 
        ' lblMail
        ' 
        lblMail.AutoSize = True
        lblMail.Location = New Point(31, 114)
        lblMail.Name = "lblMail"
        lblMail.Size = New Size(33, 15)
        lblMail.TabIndex = 18
        lblMail.Text = "Mail:"
        ' 
        ' Label12
        ' 
        Label12.AutoSize = True
        Label12.Location = New Point(31, 93)
        Label12.Name = "Label12"
        Label12.Size = New Size(35, 15)
        Label12.TabIndex = 17
        Label12.Text = "Valid:"
        ' 
        ' Label11
        ' 
        Label11.AutoSize = True
        Label11.Location = New Point(31, 71)
        Label11.Name = "Label11"
        Label11.Size = New Size(42, 15)
        Label11.TabIndex = 16
        Label11.Text = "Status:"
        ' 
        ' btnLicenseInfo
        ' 
        btnLicenseInfo.Location = New Point(31, 176)
        btnLicenseInfo.Name = "btnLicenseInfo"
        btnLicenseInfo.Size = New Size(88, 23)
        btnLicenseInfo.TabIndex = 14
        btnLicenseInfo.Text = "Activate"
        btnLicenseInfo.UseVisualStyleBackColor = True
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Location = New Point(31, 35)
        Label10.Name = "Label10"
        Label10.Size = New Size(152, 15)
        Label10.TabIndex = 1
        Label10.Text = "Current license information"
        ' 
        ' GroupBox7
        ' 
        GroupBox7.Controls.Add(Label9)
        GroupBox7.Controls.Add(chkAutoUpdate)
        GroupBox7.Location = New Point(6, 6)
        GroupBox7.Name = "GroupBox7"
        GroupBox7.Size = New Size(340, 261)
        GroupBox7.TabIndex = 2
        GroupBox7.TabStop = False
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Location = New Point(31, 35)
        Label9.Name = "Label9"
        Label9.Size = New Size(176, 15)
        Label9.TabIndex = 1
        Label9.Text = "Activate Software Automatically"
        ' 
        ' chkAutoUpdate
        ' 
        chkAutoUpdate.AutoSize = True
        chkAutoUpdate.Location = New Point(40, 91)
        chkAutoUpdate.Name = "chkAutoUpdate"
        chkAutoUpdate.Size = New Size(69, 19)
        chkAutoUpdate.TabIndex = 0
        chkAutoUpdate.Text = "Activate"
        chkAutoUpdate.UseVisualStyleBackColor = True
        ' 
        ' btntakeover
        ' 
        btntakeover.Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
        btntakeover.Location = New Point(592, 528)
        btntakeover.Name = "btntakeover"
        btntakeover.Size = New Size(75, 23)
        btntakeover.TabIndex = 12
        btntakeover.Text = "Take Over"
        btntakeover.UseVisualStyleBackColor = True
        ' 
        ' SettingsForm
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(763, 560)
        Controls.Add(btntakeover)
        Controls.Add(tc_settings)
        Controls.Add(btnCancel)
        Controls.Add(btnSave)
        MaximizeBox = False
        Name = "SettingsForm"
        Text = "User Settings"
        tc_settings.ResumeLayout(False)
        tc_accounts.ResumeLayout(False)
        tc_zoom_language.ResumeLayout(False)
        GroupBox6.ResumeLayout(False)
        GroupBox6.PerformLayout()
        GroupBox5.ResumeLayout(False)
        GroupBox5.PerformLayout()
        CType(TrackBar1, ComponentModel.ISupportInitialize).EndInit()
        tc_Update_Key.ResumeLayout(False)
        GroupBox8.ResumeLayout(False)
        GroupBox8.PerformLayout()
        GroupBox7.ResumeLayout(False)
        GroupBox7.PerformLayout()
        ResumeLayout(False)
    End Sub

    Friend WithEvents btnSave As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents tc_settings As TabControl
    Friend WithEvents tc_accounts As TabPage
    Friend WithEvents pnlAccounts As Panel
    Friend WithEvents tc_zoom_language As TabPage
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents lblprozent As Label
    Friend WithEvents lblvalue As Label
    Friend WithEvents lbllanguage As Label
    Friend WithEvents cmbLanguage As ComboBox
    Friend WithEvents btntakeover As Button
    Friend WithEvents lblCurrentUrl As Label
    Friend WithEvents tc_Update_Key As TabPage
    Friend WithEvents Label9 As Label
    Friend WithEvents chkAutoUpdate As CheckBox
    Friend WithEvents btnExportAccounts As Button
    Friend WithEvents btnImportAccounts As Button
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents Label10 As Label
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents btnLicenseInfo As Button
    Friend WithEvents Label11 As Label
    Friend WithEvents lblKey As Label
    Friend WithEvents lblMail As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents txtLizKey As Label
    Friend WithEvents txtLizMail As Label
    Friend WithEvents txtLizValid As Label
    Friend WithEvents txtLizstatus As Label
End Class
