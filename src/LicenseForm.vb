''' <summary>
''' Dialog that takes a license key, hands it to a LicenseManager for activation and shows the
''' result. On load it sets fixed-dialog chrome and translated texts, with the status starting as
''' trial expired. Activate, or Enter in the key box, trims the key and rejects it if empty. On
''' success it shows the license type and days remaining, then closes with OK. On failure the form
''' stays open for another try, and Cancel closes with Cancel, so the caller can check DialogResult.
''' </summary>
Public Class LicenseForm
    Private _licenseManager As New LicenseManager()

    Private Sub LicenseForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Traduções
        Me.Text = Translations.T("title_license")
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen

        ' Status inicial
        lblStatus.Text = Translations.T("msg_trial_expired")
        lblStatus.ForeColor = Color.Red

        ' Botões
        btnActivate.Text = Translations.T("btn_activate")
        btnCancel.Text = Translations.T("btn_cancel")
    End Sub

    Private Sub btnActivate_Click(sender As Object, e As EventArgs) Handles btnActivate.Click
        Dim licenseKey As String = txtLicenseKey.Text.Trim()

        If String.IsNullOrEmpty(licenseKey) Then
            MessageBox.Show(Me, Translations.T("msg_enter_license_key"),
                          Translations.T("title_error"),
                          MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        lblStatus.Text = Translations.T("msg_checking_license")
        lblStatus.ForeColor = Color.Blue
        ' Lets the blue "checking" status repaint before ActivateLicense runs on the UI thread and
        ' holds it until it returns.
        Application.DoEvents()

        Dim status As LicenseManager.LicenseStatus = _licenseManager.ActivateLicense(licenseKey)

        If status.IsValid Then
            lblStatus.Text = Translations.T("msg_license_valid")
            lblStatus.ForeColor = Color.Green

            ' This is an exact string match, so any KeyType other than "developer", including a
            ' different casing, is shown as a customer license.
            Dim licenseTypeText As String = If(status.KeyType = "developer",
                Translations.T("msg_developer_license"),
                Translations.T("msg_customer_license"))

            MessageBox.Show(Me, Translations.T("msg_license_activated") & vbCrLf & vbCrLf &
                          Translations.T("msg_license_type") & ": " & licenseTypeText & vbCrLf &
                          Translations.T("msg_valid_for_days", New Object() {status.DaysRemaining}),
                          Translations.T("title_success"),
                          MessageBoxButtons.OK, MessageBoxIcon.Information)

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            ' The failure text is status.Message as given, not a translation key.
            lblStatus.Text = "✗ " & status.Message
            lblStatus.ForeColor = Color.Red

            MessageBox.Show(Me, Translations.T("msg_activation_failed") & vbCrLf & vbCrLf & status.Message,
                          Translations.T("title_error"),
                          MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtLicenseKey_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtLicenseKey.KeyPress
        If e.KeyChar = Chr(13) Then
            ' Both arguments are Nothing, which the click handler never reads.
            btnActivate_Click(Nothing, Nothing)
            ' Marks the Enter key as handled so the text box does not process it further.
            e.Handled = True
        End If
    End Sub
End Class
