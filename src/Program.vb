Public Module Program
    ''' <summary>
    ''' Nothing opens the main window until the licence is valid or a trial runs. Cancel in the
    ''' licence dialog ends the program.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Dim settings As LoginSettings = SettingsStorage.LoadOrDefault()
        Translations.SetLanguage(settings.SelectedLanguage)

        Dim licenseManager As New LicenseManager()
        Dim status As LicenseManager.LicenseStatus = licenseManager.CheckLicense()

        Do While Not status.IsValid AndAlso Not status.IsTrialMode
            Using licenseForm As New LicenseForm()
                If licenseForm.ShowDialog() <> DialogResult.OK Then
                    MessageBox.Show(Translations.T("msg_license_required"), Translations.T("title_license"),
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
            End Using
            status = licenseManager.CheckLicense()
        Loop

        Application.Run(New MainForm(settings, status))
    End Sub
End Module
