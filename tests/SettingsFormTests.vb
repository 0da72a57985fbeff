Imports System.Text.Json

Public Class SettingsFormTests
    Inherits AppTest

    <Test>
    Public Sub AccountBoxesPastTheLimitAreDisabledAndAPasswordCanBeShown()
        ' A licence for four accounts, so only four of the ten account boxes may be edited.
        Using main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    Assert.That(Enumerable.Range(1, 10).Select(Function(i) Find(Of GroupBox)(dialog, $"grpAccount{i}").Enabled),
                                [Is].EqualTo({True, True, True, True, False, False, False, False, False, False}))
                    Dim password = Find(Of TextBox)(dialog, "txtPass1")
                    Dim toggle = Find(Of Button)(dialog, "btnShowPass1")
                    toggle.PerformClick()
                    ' ChrW(0) turns masking off so the password shows in clear, and a second click
                    ' brings the asterisk back.
                    Assert.That(password.PasswordChar, [Is].EqualTo(ChrW(0)))
                    toggle.PerformClick()
                    Assert.That(password.PasswordChar, [Is].EqualTo("*"c))
                End Sub)
        End Using
    End Sub

    <Test>
    Public Sub SaveWritesAnEncryptedFileRenamesTheTabsAndReturnsOk()
        ' Taken inside the script, while the dialog still exists, and checked after WithDialog
        ' returns.
        Dim result As DialogResult
        Using dialogs As New Dialogs(), main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    ' Spaces around the name are trimmed in the summary, the tab and the stored
                    ' file.
                    Find(Of TextBox)(dialog, "txtaccountname2").Text = " Anna "
                    Find(Of TextBox)(dialog, "txtEmail2").Text = "anna@example.org"
                    Find(Of TextBox)(dialog, "txtPass2").Text = "secret"
                    ' Account 3 has only an email, so the summary names it by that email.
                    Find(Of TextBox)(dialog, "txtEmail3").Text = "bert@example.org"
                    Find(Of Button)(dialog, "btnSave").PerformClick()
                    result = dialog.DialogResult
                End Sub)
            Assert.That(result, [Is].EqualTo(DialogResult.OK))
            ' Accounts 1 and 4 to 10 hold no data and are left out of the summary.
            Assert.That(dialogs.Messages, [Is].EqualTo({"Settings: Settings saved and applied." & vbNewLine & vbNewLine &
                "Account 2: 'Anna'" & vbCrLf & "Account 3: 'bert@example.org'" & vbCrLf}))
            ' Saving renames the second tab in the main window that is already open.
            Assert.That(Find(Of TabControl)(main, "tcBrowsers").TabPages(1).Text, [Is].EqualTo("Anna"))
        End Using
        ' The name must not appear as plain UTF-8, since the file is stored encrypted.
        Assert.That(Text.Encoding.UTF8.GetString(File.ReadAllBytes(SettingsFile)), Does.Not.Contain("Anna"))
        Dim account = SettingsStorage.LoadOrDefault().Accounts(1)
        ' Loading back gives every field, with the name already trimmed.
        Assert.That({account.Name, account.Email, account.Password}, [Is].EqualTo({"Anna", "anna@example.org", "secret"}))
    End Sub

    <Test>
    Public Sub TakeOverSavesAndStaysOpenAndCancelChangesNothingOnDisk()
        Using dialogs As New Dialogs(), main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    Dim name = Find(Of TextBox)(dialog, "txtaccountname1")
                    name.Text = "Carl"
                    ' Take-over writes the file and renames the tab but keeps the dialog open.
                    Find(Of Button)(dialog, "btntakeover").PerformClick()
                    Assert.That(dialog.Visible)
                    Assert.That(Find(Of TabControl)(main, "tcBrowsers").TabPages(0).Text, [Is].EqualTo("Carl"))
                    ' File contents after take-over, kept to show that Cancel writes nothing.
                    Dim saved As Byte() = File.ReadAllBytes(SettingsFile)
                    name.Text = "Dora"
                    ' The box now reads Dora, yet after Cancel the disk must still hold Carl.
                    Find(Of Button)(dialog, "btnCancel").PerformClick()
                    Assert.That(dialog.DialogResult, [Is].EqualTo(DialogResult.Cancel))
                    Assert.That(File.ReadAllBytes(SettingsFile), [Is].EqualTo(saved))
                End Sub)
            ' Neither take-over nor Cancel shows a message box.
            Assert.That(dialogs.Messages, [Is].Empty)
        End Using
        Assert.That(SettingsStorage.LoadOrDefault().Accounts(0).Name, [Is].EqualTo("Carl"))
    End Sub

    <Test>
    Public Sub ExportWritesTheValuesOnScreenToJson()
        ' Dialogs types this path into the save dialog that the export opens.
        Dim backup As String = Path.Combine(TestFolder, "backup.json")
        Using dialogs As New Dialogs With {.FileName = backup}, main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    Find(Of TextBox)(dialog, "txtaccountname3").Text = "Emil"
                    ' The slider works in percent, so 150 is exported as zoom 1.5.
                    Find(Of TrackBar)(dialog, "TrackBar1").Value = 150
                    Find(Of Button)(dialog, "btnExportAccounts").PerformClick()
                End Sub)
            ' One named account out of ten, Emil, and the zoom given in percent.
            Assert.That(dialogs.Messages.Single(), Does.StartWith("Export Accounts: Export successful!").And.Contains("Accounts (1/10):" & vbNewLine & "  • Emil").And.Contains("Zoom: 150%"))
        End Using
        Dim exported = JsonSerializer.Deserialize(Of LoginSettings)(File.ReadAllText(backup))
        ' Export takes the unsaved values on screen, so the name and zoom come through without
        ' Save.
        Assert.That({exported.Accounts(2).Name, exported.DefaultZoomLevel.ToString()}, [Is].EqualTo({"Emil", "1.5"}))
    End Sub

    <Test>
    Public Sub ImportReadsBothFormatsFillsOnYesLeavesOnNoAndRefusesNull()
        Dim full As String = Path.Combine(TestFolder, "full.json")
        Dim list As String = Path.Combine(TestFolder, "list.json")
        Dim nothingFile As String = Path.Combine(TestFolder, "null.json")
        ' One account, German, zoom 5 and updates at start turned off.
        File.WriteAllText(full, JsonSerializer.Serialize(New LoginSettings With {
            .Accounts = New List(Of Account) From {New Account With {.Name = "Fritz"}},
            .SelectedLanguage = "🇩🇪 Deutsch", .DefaultZoomLevel = 5, .CheckForUpdatesOnStartup = False}))
        ' The second format, a bare array of accounts.
        File.WriteAllText(list, "[{""Name"":""Gina"",""Email"":""gina@example.org"",""Password"":""pw""}]")
        File.WriteAllText(nothingFile, "null")
        ' The first answer is No, so the first import must stop at its confirmation question.
        Using dialogs As New Dialogs With {.Answer = "No", .FileName = full}, main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    Dim import = Find(Of Button)(dialog, "btnImportAccounts")
                    Dim name = Find(Of TextBox)(dialog, "txtaccountname1")
                    import.PerformClick()
                    Assert.That(dialogs.Messages(0), Does.StartWith("Import Accounts: The current entries will be overwritten. Continue?").And.Contains("Accounts: 1" & vbNewLine & "  • Fritz"))
                    ' Declining leaves the fields as they were.
                    Assert.That(name.Text, [Is].Empty)

                    dialogs.Answer = "Yes"
                    import.PerformClick()
                    Assert.That(name.Text, [Is].EqualTo("Fritz"))
                    Assert.That(Find(Of ComboBox)(dialog, "cmbLanguage").SelectedItem, [Is].EqualTo("🇩🇪 Deutsch"))
                    ' Zoom 5, that is 500 percent, shows as 300, and the label follows the slider.
                    Assert.That({Find(Of TrackBar)(dialog, "TrackBar1").Value.ToString(), Find(Of Label)(dialog, "lblvalue").Text}, [Is].EqualTo({"300", "300 %"}))
                    Assert.That(Find(Of CheckBox)(dialog, "chkAutoUpdate").Checked, [Is].False)

                    dialogs.FileName = list
                    ' Answer is still Yes, and a bare list fills the first account's name, email
                    ' and password.
                    import.PerformClick()
                    Assert.That({name.Text, Find(Of TextBox)(dialog, "txtEmail1").Text, Find(Of TextBox)(dialog, "txtPass1").Text},
                                [Is].EqualTo({"Gina", "gina@example.org", "pw"}))

                    dialogs.FileName = nothingFile
                    import.PerformClick()
                    ' JSON null is refused with an error message, and the fields keep Gina.
                    Assert.That(dialogs.Messages.Last(), Does.StartWith("Error: Error: Konnte Settings nicht laden!"))
                    Assert.That(name.Text, [Is].EqualTo("Gina"))
                End Sub)
        End Using
    End Sub

    <Test>
    Public Sub DeutschTranslatesTheDialogAndMainWindowAndIsSavedWithItsUrl()
        Using dialogs As New Dialogs(), main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    Dim languages = Find(Of ComboBox)(dialog, "cmbLanguage")
                    ' Exactly the languages LanguageHelper offers, in its order.
                    Assert.That(languages.Items, [Is].EqualTo(LanguageHelper.GetAllLanguages()))
                    ' Selecting translates at once, before Save, both the dialog's buttons and the
                    ' main window's menu.
                    languages.SelectedItem = "🇩🇪 Deutsch"
                    Assert.That({"btnSave", "btntakeover", "btnCancel"}.Select(Function(button) Find(Of Button)(dialog, button).Text),
                                [Is].EqualTo({"Speichern", "Übernehmen", "Abbrechen"}))
                    Assert.That(main.MainMenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(item) item.Text),
                                [Is].EqualTo({"Einstellungen", "Nach Updates suchen"}))
                    ' The URL label follows the selection too.
                    Assert.That(Find(Of Label)(dialog, "lblCurrentUrl").Text, [Is].EqualTo("https://totalbattle.com/de/"))
                    Find(Of Button)(dialog, "btnSave").PerformClick()
                End Sub)
        End Using
        Dim saved = SettingsStorage.LoadOrDefault()
        ' Save stores the language together with its matching URL.
        Assert.That({saved.SelectedLanguage, saved.SelectedLanguageUrl}, [Is].EqualTo({"🇩🇪 Deutsch", "https://totalbattle.com/de/"}))
    End Sub

    <Test>
    Public Sub ZoomIsClampedOnLoadAndItsLabelFollowsTheSlider()
        ' 0.2 lies below the lowest zoom the slider allows.
        SettingsStorage.Save(New LoginSettings With {.DefaultZoomLevel = 0.2, .CheckForUpdatesOnStartup = False})
        Using main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    Dim slider = Find(Of TrackBar)(dialog, "TrackBar1")
                    Dim label = Find(Of Label)(dialog, "lblvalue")
                    Dim autoUpdate = Find(Of CheckBox)(dialog, "chkAutoUpdate")
                    ' 0.2 is raised to 50 percent, and the box shows the stored False.
                    Assert.That({slider.Value.ToString(), label.Text}, [Is].EqualTo({"50", "50 %"}))
                    Assert.That(autoUpdate.Checked, [Is].False)
                    ' Moving the slider updates the label at once.
                    slider.Value = 175
                    Assert.That(label.Text, [Is].EqualTo("175 %"))
                    autoUpdate.Checked = True
                    Find(Of Button)(dialog, "btntakeover").PerformClick()
                End Sub)
        End Using
        Dim saved = SettingsStorage.LoadOrDefault()
        ' 175 percent is stored as 1.75; the Boolean is mapped to 1 so both values compare in one
        ' array.
        Assert.That({saved.DefaultZoomLevel, If(saved.CheckForUpdatesOnStartup, 1, 0)}, [Is].EqualTo({1.75, 1}))
    End Sub

    <Test>
    Public Sub LicenceTabShowsNoLicenceAndActivateOpensTheLicenceDialog()
        Using main = OpenMainWindow(4)
            WithSettingsDialog(main,
                Sub(dialog)
                    ' Index 2 is the licence tab.
                    Find(Of TabControl)(dialog, "tc_settings").SelectedIndex = 2
                    ' With no key stored, every label shows its no-licence text.
                    Assert.That({"txtLizstatus", "txtLizValid", "txtLizMail", "txtLizKey"}.Select(Function(label) Find(Of Label)(dialog, label).Text),
                                [Is].EqualTo({"No License", "Not activated", "-", "No key stored"}))
                    ' The button opens the licence dialog modally on top of the settings dialog.
                    WithDialog(Of LicenseForm)(Sub() Find(Of Button)(dialog, "btnLicenseInfo").PerformClick(),
                                               Sub(licenseForm) Assert.That(licenseForm.Text, [Is].EqualTo("License")))
                End Sub)
        End Using
    End Sub
End Class
