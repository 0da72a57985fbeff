Public Class MainForm
    Private _settings As LoginSettings
    Private ReadOnly _licenseStatus As LicenseManager.LicenseStatus

    ''' <summary>
    ''' One tab is built per account slot the licence allows, ten at most, as SettingsForm builds
    ''' ten slots.
    ''' </summary>
    Public Sub New(settings As LoginSettings, licenseStatus As LicenseManager.LicenseStatus)
        InitializeComponent()
        _settings = settings
        _licenseStatus = licenseStatus

        For index As Integer = 1 To Math.Min(licenseStatus.MaxAccounts, 10)
            tcBrowsers.TabPages.Add(New TabPage())
        Next

        UpdateTabNames()
        Translations.TranslateForm(Me)
    End Sub

    ''' <summary>
    ''' Names each tab after its account, or "Browser N" while the name is empty, as SettingsForm
    ''' labels the slots.
    ''' </summary>
    Public Sub UpdateTabNames()
        For index As Integer = 0 To tcBrowsers.TabPages.Count - 1
            Dim name As String = _settings.Accounts(index).Name
            tcBrowsers.TabPages(index).Text = If(String.IsNullOrEmpty(name), $"Browser {index + 1}", name)
        Next
    End Sub

    Private Sub miEinstellungen_Click(sender As Object, e As EventArgs) Handles miEinstellungen.Click
        Using settingsForm As New SettingsForm()
            settingsForm.LoadSettings(_settings)
            settingsForm.MaxAccounts = _licenseStatus.MaxAccounts
            If settingsForm.ShowDialog(Me) = DialogResult.OK Then
                _settings = settingsForm.GetSettings()
            End If
        End Using
    End Sub
End Class
