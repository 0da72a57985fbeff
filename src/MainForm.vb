''' <summary>
''' Shows one tab per licensed account slot, names the tabs from the current settings, opens the
''' settings dialog from its menu and runs the update check. The constructor adds the tabs before
''' naming and translating them, so both steps see the final set of tabs. `_settings` is replaced
''' only when the settings dialog returns OK. The licence status stays fixed and caps the tab count.
''' `RunUpdateCheckAsync` serves both the silent check at start and the menu command, which reports
''' every outcome.
''' </summary>
Public Class MainForm
    Private _settings As LoginSettings
    ''' <summary>
    ''' Set once in the constructor; its `MaxAccounts` limits the tabs here and is handed to the
    ''' settings dialog each time it opens.
    ''' </summary>
    Private ReadOnly _licenseStatus As LicenseManager.LicenseStatus

    ''' <summary>
    ''' One tab is built per account slot the licence allows, ten at most, as SettingsForm builds
    ''' ten slots.
    ''' </summary>
    Public Sub New(settings As LoginSettings, licenseStatus As LicenseManager.LicenseStatus)
        InitializeComponent()
        _settings = settings
        _licenseStatus = licenseStatus

        ' With `MaxAccounts` 3 this adds three tabs, with 25 it stops at ten, and zero or less
        ' adds none.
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
            ' Needs an account entry for every tab. The index is zero-based while the fallback
            ' label counts from one, so the second tab reads Browser 2.
            Dim name As String = _settings.Accounts(index).Name
            tcBrowsers.TabPages(index).Text = If(String.IsNullOrEmpty(name), $"Browser {index + 1}", name)
        Next
    End Sub

    Private Sub miEinstellungen_Click(sender As Object, e As EventArgs) Handles miEinstellungen.Click
        Using settingsForm As New SettingsForm()
            settingsForm.LoadSettings(_settings)
            settingsForm.MaxAccounts = _licenseStatus.MaxAccounts
            If settingsForm.ShowDialog(Me) = DialogResult.OK Then
                ' Cancel keeps the previous settings object.
                _settings = settingsForm.GetSettings()
            End If
        End Using
    End Sub

    Private Async Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If _settings.CheckForUpdatesOnStartup Then
            ' False keeps a failed check or a missing update silent at start.
            Await RunUpdateCheckAsync(False)
        End If
    End Sub

    Private Async Sub CheckUpdate_Click(sender As Object, e As EventArgs) Handles CheckUpdate.Click
        Await RunUpdateCheckAsync(True)
    End Sub

    ''' <summary>
    ''' Offers a newer version and, on Yes, downloads it with a progress dialog and starts its
    ''' installer; Cancel or closing the progress dialog stops the download. "No update" and a
    ''' failed check are reported only when asked for, so the check at start stays quiet.
    ''' </summary>
    Private Async Function RunUpdateCheckAsync(reportNoUpdate As Boolean) As Task
        Dim info As UpdateChecker.UpdateInfo?
        Try
            info = Await UpdateChecker.CheckForUpdateAsync()
        Catch ex As Exception
            If reportNoUpdate Then
                MessageBox.Show(Me, ex.Message, Translations.T("title_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            ' A failed check ends here in both modes, but only the menu command shows the error.
            Return
        End Try
        If Not info.HasValue Then
            If reportNoUpdate Then
                MessageBox.Show(Me, Translations.T("msg_no_update"), Translations.T("title_no_update"),
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return
        End If

        Dim update As UpdateChecker.UpdateInfo = info.Value
        Dim changes As String = Translations.T("changes") & ":" & vbCrLf & update.ReleaseNotes & vbCrLf & vbCrLf
        Dim question As String
        If update.IsCritical Then
            question = Translations.T("msg_critical_update", {update.Version}) & vbCrLf & vbCrLf &
                       Translations.T("msg_security_fixes") & vbCrLf & vbCrLf & changes & Translations.T("msg_install_now")
        Else
            question = Translations.T("msg_update_available", {update.Version}) & vbCrLf & vbCrLf &
                       changes & Translations.T("msg_update_now")
        End If

        ' Any answer but Yes ends here without downloading.
        If MessageBox.Show(Me, question,
                           Translations.T(If(update.IsCritical, "title_critical_update", "title_update")),
                           MessageBoxButtons.YesNo,
                           If(update.IsCritical, MessageBoxIcon.Warning, MessageBoxIcon.Information)) <> DialogResult.Yes Then
            Return
        End If

        Try
            Dim setupPath As String
            ' Shown modeless so this method can keep awaiting the download; End Using closes it
            ' before the completion message.
            Using progressDialog As New ProgressDialog()
                progressDialog.Show(Me)
                setupPath = Await UpdateChecker.DownloadUpdateAsync(update,
                    Sub(percent)
                        ' Cancel or a closed dialog is noticed only when the next progress report
                        ' arrives.
                        If progressDialog.DialogResult = DialogResult.Cancel OrElse progressDialog.IsDisposed Then Throw New OperationCanceledException()
                        progressDialog.SetProgress(percent)
                        ' For example, a report of 42 moves the bar to 42 and sets the status to
                        ' the translated label followed by ": 42 %".
                        progressDialog.SetStatus($"{Translations.T("downloaded")}: {percent} %")
                    End Sub)
            End Using

            MessageBox.Show(Me, Translations.T("msg_download_complete"), Translations.T("title_install_ready"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            UpdateChecker.InstallUpdate(setupPath)
        Catch ex As Exception
            ' Download and install errors are shown in both modes, unlike failed checks.
            MessageBox.Show(Me, ex.Message, Translations.T("title_error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function
End Class
