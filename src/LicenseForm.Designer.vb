<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class LicenseForm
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
        Label1 = New Label()
        Label2 = New Label()
        txtLicenseKey = New TextBox()
        txtEmail = New TextBox()
        btnActivate = New Button()
        btnCancel = New Button()
        lblStatus = New Label()
        SuspendLayout()
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(36, 39)
        Label1.Name = "Label1"
        Label1.Size = New Size(97, 15)
        Label1.TabIndex = 0
        Label1.Text = "Enter license key:"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(36, 110)
        Label2.Name = "Label2"
        Label2.Size = New Size(94, 15)
        Label2.TabIndex = 6
        Label2.Text = "Email address:"
        ' 
        ' txtLicenseKey
        ' 
        txtLicenseKey.Location = New Point(36, 72)
        txtLicenseKey.Name = "txtLicenseKey"
        txtLicenseKey.Size = New Size(301, 23)
        txtLicenseKey.TabIndex = 0
        ' 
        ' txtEmail
        ' 
        txtEmail.Location = New Point(36, 133)
        txtEmail.Name = "txtEmail"
        txtEmail.Size = New Size(301, 23)
        txtEmail.TabIndex = 1
        ' 
        ' btnActivate
        ' 
        btnActivate.Location = New Point(181, 175)
        btnActivate.Name = "btnActivate"
        btnActivate.Size = New Size(75, 23)
        btnActivate.TabIndex = 2
        btnActivate.Text = "Activate"
        btnActivate.UseVisualStyleBackColor = True
        ' 
        ' btnCancel
        ' 
        btnCancel.Location = New Point(262, 175)
        btnCancel.Name = "btnCancel"
        btnCancel.Size = New Size(75, 23)
        btnCancel.TabIndex = 3
        btnCancel.Text = "Cancel"
        btnCancel.UseVisualStyleBackColor = True
        ' 
        ' lblStatus
        ' 
        lblStatus.AutoSize = True
        lblStatus.Location = New Point(36, 54)
        lblStatus.Name = "lblStatus"
        lblStatus.Size = New Size(73, 15)
        lblStatus.TabIndex = 5
        lblStatus.Text = "......................"
        ' 
        ' LicenseForm
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(386, 220)
        Controls.Add(Label2)
        Controls.Add(txtEmail)
        Controls.Add(lblStatus)
        Controls.Add(btnCancel)
        Controls.Add(btnActivate)
        Controls.Add(txtLicenseKey)
        Controls.Add(Label1)
        MaximizeBox = False
        Name = "LicenseForm"
        Text = "LicenseForm"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents txtLicenseKey As TextBox
    Friend WithEvents txtEmail As TextBox
    Friend WithEvents btnActivate As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lblStatus As Label
End Class
