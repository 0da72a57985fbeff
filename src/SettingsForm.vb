' Lets the user edit ten browser login slots (name, mail, password), the language, the default
' zoom and the auto-update flag, all held in one LoginSettings object. A caller passes settings in
' through LoadSettings before the form is shown. On Load the form builds the account controls in
' code, fills the language list and then copies the settings into the controls. Save, apply,
' export and import all read the same parallel control arrays by index 0–9, so
' BuildAccountControls must have filled them before any of those handlers run. License details
' come from LicenseManager and are shown on their own tab.
Imports System.IO
Imports System.Text.Json
Public Class SettingsForm

    ''' <summary>
    ''' Working copy that the form edits. LoadSettings sets it, ApplyControlsToSettings replaces it
    ''' with a new instance if it is still Nothing, and GetSettings returns it.
    ''' </summary>
    Private _settings As LoginSettings
    ''' <summary>
    ''' VB array bounds are inclusive, so (9) gives ten slots with indices 0–9. The five arrays are
    ''' parallel: slot i holds the controls of account i, and every loop in the form runs over
    ''' exactly these ten slots.
    ''' </summary>
    Private txtNames(9) As TextBox
    Private txtEmails(9) As TextBox
    Private txtPasswords(9) As TextBox
    Private btnShowPasswords(9) As Button
    Private grpAccounts(9) As GroupBox
    ''' <summary>
    ''' Pixel sizes of each account group box and the gaps between neighbouring boxes;
    ''' BuildAccountControls uses them to compute grid positions.
    ''' </summary>
    Private Const BOX_WIDTH As Integer = 340
    Private Const BOX_HEIGHT As Integer = 109
    Private Const BOX_GAP_X As Integer = 10
    Private Const BOX_GAP_Y As Integer = 8
    ''' <summary>
    ''' With two columns, indices 0 and 1 share row 0, indices 2 and 3 share row 1, and so on, which
    ''' gives five rows for the ten boxes.
    ''' </summary>
    Private Const BOX_COLUMNS As Integer = 2
    ''' <summary>
    ''' Boxes whose index is at or above this value are built disabled and grey. It is read only
    ''' inside BuildAccountControls, so a new value takes effect only if it is set before the form
    ''' loads.
    ''' </summary>
    Public Property MaxAccounts As Integer = 10


    ''' <summary>
    ''' Call this before showing the form, because the Load handler copies _settings into the
    ''' controls. Passing Nothing starts from a fresh default LoginSettings.
    ''' </summary>
    Public Sub LoadSettings(settings As LoginSettings)
        _settings = If(settings, New LoginSettings())
        ' Listen normalisieren, falls alte Settings da sind
        SettingsStorage.NormalizeAccounts(_settings)
    End Sub

    ''' <summary>
    ''' Returns the instance the form works on. It carries the values from the controls only after
    ''' Save or apply has run ApplyControlsToSettings.
    ''' </summary>
    Public Function GetSettings() As LoginSettings
        Return _settings
    End Function


    ''' <summary>
    ''' The combo box has to be filled before LoadValuesIntoControls, because that method looks up
    ''' the saved language in its Items. Setting the selection there also raises
    ''' cmbLanguage_SelectedIndexChanged, which applies a language and translates the form.
    ''' </summary>
    Private Sub SettingsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        BuildAccountControls()          ' zuerst Controls erzeugen
        InitializeLanguageComboBox()
        LoadValuesIntoControls()        ' dann Daten hineinlegen


        ' This runs after the combo selection, so the stored language name overrides whatever the
        ' selection event set. That includes the case where the name was not in the list and the
        ' box fell back to its first item.
        If _settings IsNot Nothing Then
            Translations.SetLanguage(_settings.SelectedLanguage)
        End If


        ' Translation runs only after the controls are created and filled, so those steps do not
        ' overwrite the translated texts afterwards.
        Translations.TranslateForm(Me)


        ' Fills the license fields once on load. They are read again whenever the tab at index 2
        ' is selected.
        LoadLicenseInfo()

    End Sub

    ''' <summary>
    ''' Creates ten group boxes in a two-column grid, each with name, mail and password boxes and a
    ''' show-password button, and stores them in the parallel arrays. If an exception occurs, a
    ''' message box appears and the arrays are filled only up to the failing index.
    ''' </summary>
    Private Sub BuildAccountControls()
        Try
            ' Layout is suspended while the boxes are added and resumed once after the loop, so
            ' the panel is not re-laid out for every added control.
            pnlAccounts.SuspendLayout()
            ' Clearing first means the panel holds only the boxes created in this loop.
            pnlAccounts.Controls.Clear()

            For index As Integer = 0 To 9
                ' Worked example for index 5: col = 5 Mod 2 = 1 and row = 5 \ 2 = 2. The location
                ' is then x = 6 + 1·(340+10) = 356 and y = 6 + 2·(109+8) = 240.
                Dim col As Integer = index Mod BOX_COLUMNS
                Dim row As Integer = index \ BOX_COLUMNS
                ' With MaxAccounts = 3, indices 0–2 are enabled and 3–9 are disabled. All ten
                ' boxes are still created, so the arrays always get ten entries and the fixed 0–9
                ' loops elsewhere keep working.
                Dim isLicensed As Boolean = index < MaxAccounts


                ' Disabled boxes keep their text boxes, so save and export still read and write
                ' their values.
                Dim grpAccount As New GroupBox() With
            {
            .Name = $"grpAccount{index + 1}",
            .Text = If(isLicensed, $"Browser {index + 1}", $"Browser {index + 1} - nicht in Ihrer Lizenz enthalten"),
            .Location = New Point(6 + (col * (BOX_WIDTH + BOX_GAP_X)), 6 + (row * (BOX_HEIGHT + BOX_GAP_Y))),
            .Size = New Size(BOX_WIDTH, BOX_HEIGHT),
            .Enabled = isLicensed,
            .ForeColor = If(isLicensed, SystemColors.ControlText, Color.Gray)
        }


                grpAccount.Controls.Add(New Label() With {.Text = "Name", .Location = New Point(12, 24), .AutoSize = True})

                ' TabIndex is scoped to the parent container, so inside each group box the Tab
                ' order is name, then mail, then password. For index 4 the values are 12, 13 and
                ' 14.
                Dim txtName As New TextBox() With
            {
             .Name = $"txtaccountname{index + 1}",
             .Location = New Point(80, 21),
             .Size = New Size(245, 23),
             .TabIndex = index * 3
            }
                grpAccount.Controls.Add(txtName)


                grpAccount.Controls.Add(New Label() With {.Text = "Mail", .Location = New Point(12, 53), .AutoSize = True})

                Dim txtEmail As New TextBox() With
            {
            .Name = $"txtEmail{index + 1}",
            .Location = New Point(80, 50),
            .Size = New Size(245, 23),
             .TabIndex = index * 3 + 1
            }
                grpAccount.Controls.Add(txtEmail)


                grpAccount.Controls.Add(New Label() With {.Text = "Password", .Location = New Point(12, 82), .AutoSize = True})

                ' This box is narrower (210 wide from x 80, ending at 290) to leave room for the
                ' toggle button placed at x 296.
                Dim txtPassword As New TextBox() With
            {
            .Name = $"txtPass{index + 1}",
            .Location = New Point(80, 79),
            .Size = New Size(210, 23),
            .PasswordChar = "*"c,
            .TabIndex = index * 3 + 2
            }
                grpAccount.Controls.Add(txtPassword)

                ' Tag carries the zero-based account index, so one shared click handler can find
                ' the matching password box. TabStop is False, which keeps the button out of
                ' keyboard Tab navigation.
                Dim btnToggle As New Button() With
            {
            .Name = $"btnShowPass{index + 1}",
            .Text = "👁",
            .Location = New Point(296, 78),
            .Size = New Size(29, 25),
            .FlatStyle = FlatStyle.Flat,
            .Cursor = Cursors.Hand,
            .Tag = index,
            .TabStop = False
            }
                With btnToggle
                    .FlatAppearance.BorderSize = 0
                    ' All ten buttons share this handler; the handler reads the Tag to tell them
                    ' apart.
                    AddHandler .Click, AddressOf PasswordToggle_Click
                End With
                grpAccount.Controls.Add(btnToggle)


                ' The group box is added to the panel first. The references saved next are what
                ' the rest of the form uses; controls are never looked up by name.
                pnlAccounts.Controls.Add(grpAccount)

                ' Referenzen merken
                grpAccounts(index) = grpAccount
                txtNames(index) = txtName
                txtEmails(index) = txtEmail
                txtPasswords(index) = txtPassword
                btnShowPasswords(index) = btnToggle
            Next

            pnlAccounts.ResumeLayout()
            ' grpAccounts.Length is the fixed array size, 10. It is not the number of boxes
            ' actually created.
            Console.WriteLine($"Account-Controls erzeugt: {grpAccounts.Length}")

        Catch ex As Exception
            ' The error is shown and the loop stops at the failing index. Later slots stay Nothing
            ' in the arrays.
            MessageBox.Show($"Fehler beim Aufbau der Account-Felder: {ex.Message}", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Switches masking on the password box that belongs to the clicked button and swaps the button
    ''' glyph to match the new state.
    ''' </summary>
    Private Sub PasswordToggle_Click(sender As Object, e As EventArgs)
        Try
            Dim btn As Button = DirectCast(sender, Button)
            ' Tag was set to an Integer in BuildAccountControls, so CInt unboxes it back to the
            ' account index.
            Dim index As Integer = CInt(btn.Tag)

            ' Index-Check: falls aus irgendeinem Grund etwas schief geht
            If index < 0 OrElse index > 9 Then
                Return
            End If

            ' Hole das zugehörige Passwort-Textfeld aus dem Array
            Dim txtPassword As TextBox = txtPasswords(index)
            ' A slot can be Nothing if building the controls stopped early; the handler then does
            ' nothing.
            If txtPassword Is Nothing Then
                Return
            End If

            ' Passwort ein-/ausblenden
            If txtPassword.PasswordChar = "*"c Then
                ' Assigning Nothing gives the Char its default value NUL, which a TextBox treats
                ' as no masking, so the password becomes readable.
                txtPassword.PasswordChar = Nothing
                btn.Text = "🙈"
            Else
                txtPassword.PasswordChar = "*"c
                btn.Text = "👁"
            End If

        Catch ex As Exception
            ' Stille Behandlung, um Störmeldungen beim Aufrufen zu vermeiden
            Console.WriteLine($"Toggle-Fehler: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Export builds a fresh LoginSettings from the current control values instead of using
    ''' _settings. It therefore writes unsaved edits and leaves _settings unchanged. Passwords are
    ''' written as typed.
    ''' </summary>
    Private Sub btnExportAccounts_Click(sender As Object, e As EventArgs) Handles btnExportAccounts.Click
        Try
            Using sfd As New SaveFileDialog()
                sfd.Filter = "JSON Datei (*.json)|*.json|Alle Dateien (*.*)|*.*"
                ' Suggested file name only; the user can pick any path in the dialog.
                sfd.FileName = "TBMlog_Complete_Backup.json"
                sfd.Title = Translations.T("export_accounts", Nothing)

                If sfd.ShowDialog() = DialogResult.OK Then
                    ' A new object is used, so Accounts is cleared and refilled with exactly ten
                    ' entries in slot order, which keeps the indices stable for a later import.
                    Dim settings As New LoginSettings()

                    ' Accounts übertragen
                    settings.Accounts.Clear()
                    For i As Integer = 0 To 9
                        settings.Accounts.Add(New Account() With {
                        .Name = txtNames(i).Text.Trim(),
                        .Email = txtEmails(i).Text.Trim(),
                        .Password = txtPasswords(i).Text
                        })
                    Next

                    ' Sprache übertragen
                    If cmbLanguage IsNot Nothing AndAlso cmbLanguage.SelectedItem IsNot Nothing Then
                        ' DropDownList style limits SelectedItem to a listed language, and the URL
                        ' is derived from that name.
                        settings.SelectedLanguage = cmbLanguage.SelectedItem.ToString()
                        settings.SelectedLanguageUrl = LanguageHelper.GetUrlForLanguage(settings.SelectedLanguage)
                    End If

                    ' Zoom übertragen
                    settings.DefaultZoomLevel = TrackBar1.Value / 100.0

                    ' AutoUpdate-Einstellung übertragen
                    Try
                        ' If chkAutoUpdate is missing, the flag keeps the default of a new
                        ' LoginSettings.
                        settings.CheckForUpdatesOnStartup = chkAutoUpdate.Checked

                    Catch
                        ' Falls CheckBox nicht existiert, Standardwert beibehalten
                    End Try

                    ' Als JSON speichern
                    Dim options As New JsonSerializerOptions With {
                    .WriteIndented = True
                }

                    ' Indented JSON of the whole settings object. File.WriteAllText creates the
                    ' file or overwrites an existing one.
                    Dim json As String = JsonSerializer.Serialize(settings, options)
                    File.WriteAllText(sfd.FileName, json)

                    ' Zähle nur Accounts mit Inhalt
                    Dim accountsWithData = settings.Accounts.Select(Function(a, idx) New With {.Idx = idx, .Acc = a}).
                                          Where(Function(x) Not String.IsNullOrEmpty(x.Acc.Name) OrElse Not String.IsNullOrEmpty(x.Acc.Email)).
                                          ToList()

                    ' Erstelle Liste der Accounts mit Inhalt
                    Dim accountListText As String = ""
                    ' A slot counts as filled if it has a name or a mail; a password alone does
                    ' not count. The Idx kept from Select is the original slot position, not the
                    ' position in the filtered list.
                    For Each item In accountsWithData
                        ' An unnamed slot is listed by its 1-based number: slot index 3 with only
                        ' a mail shows as "Account 4".
                        Dim displayText As String = If(String.IsNullOrEmpty(item.Acc.Name),
                                                  $"Account {item.Idx + 1}",
                                                  item.Acc.Name)
                        accountListText &= $"  • {displayText}" & vbNewLine
                    Next

                    ' If no slot is filled, the list shows "(keine)" instead of an empty block.
                    If accountListText = "" Then
                        accountListText = "  (keine)" & vbNewLine
                    End If

                    ' The count shows filled slots out of the total, for example "3/10". Zoom is
                    ' shown as a whole percent, so 1.25 appears as 125%.
                    MessageBox.Show(Translations.T("export_success", Nothing) & vbNewLine & vbNewLine &
                          $"📁 Accounts ({accountsWithData.Count}/{settings.Accounts.Count}):" & vbNewLine &
                          accountListText & vbNewLine &
                          $"🌍 Sprache: {settings.SelectedLanguage}" & vbNewLine &
                          $"🔍 Zoom: {CInt(settings.DefaultZoomLevel * 100)}%" & vbNewLine &
                          $"🔄 Auto-Update: {If(settings.CheckForUpdatesOnStartup, "Ja", "Nein")}",
                          Translations.T("export_accounts", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End Using
        Catch ex As Exception
            ' Any failure in the dialog, serialization or writing ends here, and the message shows
            ' both the error text and the stack trace.
            MessageBox.Show($"{Translations.T("title_error", Nothing)}: {ex.Message}" & vbNewLine & vbNewLine &
                  $"StackTrace: {ex.StackTrace}",
                  Translations.T("title_error", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reads a JSON file in one of two formats, shows a preview and asks for confirmation. Only on
    ''' Yes does it write the values into the controls; _settings and storage change only on a later
    ''' Save or apply.
    ''' </summary>
    Private Sub btnImportAccounts_Click(sender As Object, e As EventArgs) Handles btnImportAccounts.Click
        Try
            Using ofd As New OpenFileDialog()
                ofd.Filter = "JSON Datei (*.json)|*.json|Alle Dateien (*.*)|*.*"
                ofd.Title = Translations.T("import_accounts", Nothing)

                If ofd.ShowDialog() = DialogResult.OK Then
                    Dim json As String = File.ReadAllText(ofd.FileName)

                    ' JSON deserialisieren
                    Dim importedSettings As LoginSettings = Nothing

                    ' If parsing as LoginSettings throws, for example because the JSON root is an
                    ' array, the file is read again as a plain list of accounts. If that second
                    ' parse also throws, the outer Catch reports the error.
                    Try
                        ' Versuche als LoginSettings (neues Format)
                        importedSettings = JsonSerializer.Deserialize(Of LoginSettings)(json)
                    Catch
                        ' Fallback für altes Format (nur List(Of Account))
                        Console.WriteLine("Altes Format erkannt, konvertiere...")
                        Dim importedAccounts As List(Of Account) = JsonSerializer.Deserialize(Of List(Of Account))(json)
                        importedSettings = New LoginSettings()
                        importedSettings.Accounts.Clear()
                        For Each acc In importedAccounts
                            importedSettings.Accounts.Add(acc)
                        Next
                    End Try

                    ' Deserializing the JSON literal null returns Nothing instead of throwing, so
                    ' this check catches that case.
                    If importedSettings Is Nothing Then
                        Throw New Exception("Konnte Settings nicht laden!")
                    End If

                    ' Normalisieren
                    SettingsStorage.NormalizeAccounts(importedSettings)

                    ' Zähle Accounts mit Inhalt
                    Dim accountCount As Integer = importedSettings.Accounts.Where(Function(a) Not String.IsNullOrEmpty(a.Name) OrElse
                                                                             Not String.IsNullOrEmpty(a.Email)).Count()

                    ' Erstelle Vorschau
                    Dim previewText As String = Translations.T("import_overwrite_warning", Nothing) & vbNewLine & vbNewLine &
                                            $"📁 Accounts: {accountCount}" & vbNewLine

                    ' Liste Accounts
                    For i As Integer = 0 To 9
                        ' Indexes 0–9 directly, so it depends on NormalizeAccounts having filled
                        ' Accounts with at least ten entries.
                        Dim acc = importedSettings.Accounts(i)
                        If Not String.IsNullOrEmpty(acc.Name) OrElse Not String.IsNullOrEmpty(acc.Email) Then
                            previewText &= $"  • {If(String.IsNullOrEmpty(acc.Name), $"Account {i + 1}", acc.Name)}" & vbNewLine
                        End If
                    Next

                    previewText &= vbNewLine &
                               $"🌍 Sprache: {importedSettings.SelectedLanguage}" & vbNewLine &
                               $"🔍 Zoom: {CInt(importedSettings.DefaultZoomLevel * 100)}%" & vbNewLine &
                               $"🔄 Auto-Update: {If(importedSettings.CheckForUpdatesOnStartup, "Ja", "Nein")}"

                    ' Warnung anzeigen
                    Dim result = MessageBox.Show(previewText,
                                         Translations.T("import_accounts", Nothing),
                                         MessageBoxButtons.YesNo,
                                         MessageBoxIcon.Question)

                    ' Answering No leaves every control unchanged.
                    If result = DialogResult.Yes Then
                        ' Alle Daten in UI-Controls übertragen
                        ' 1. Accounts in Controls laden
                        For i As Integer = 0 To 9
                            Dim acc = importedSettings.Accounts(i)
                            ' If(x, "") turns a missing Name, Email or Password in the file into
                            ' an empty string before it is assigned to the text box.
                            txtNames(i).Text = If(acc.Name, "")
                            txtEmails(i).Text = If(acc.Email, "")
                            txtPasswords(i).Text = If(acc.Password, "")
                        Next

                        ' 2. Sprache in ComboBox laden
                        If cmbLanguage IsNot Nothing AndAlso Not String.IsNullOrEmpty(importedSettings.SelectedLanguage) Then
                            ' The language is applied only if the exact name is in the list;
                            ' otherwise the current selection stays. Changing SelectedIndex also
                            ' triggers the live translation handler.
                            Dim idx As Integer = cmbLanguage.Items.IndexOf(importedSettings.SelectedLanguage)
                            If idx >= 0 Then
                                cmbLanguage.SelectedIndex = idx
                            End If
                        End If

                        ' 3. Zoom übertragen
                        Dim zoomPercent As Integer = CInt(importedSettings.DefaultZoomLevel * 100)
                        ' Clamps to the bar's own range before assigning, because TrackBar.Value
                        ' throws for values outside Minimum..Maximum. Example: a zoom of 1.25
                        ' becomes 125 first.
                        If zoomPercent < TrackBar1.Minimum Then zoomPercent = TrackBar1.Minimum
                        If zoomPercent > TrackBar1.Maximum Then zoomPercent = TrackBar1.Maximum
                        TrackBar1.Value = zoomPercent
                        ' The label is set directly because ValueChanged fires only when the value
                        ' actually changes.
                        lblvalue.Text = $"{zoomPercent} %"

                        ' 4. AutoUpdate-Einstellung übertragen
                        Try
                            chkAutoUpdate.Checked = importedSettings.CheckForUpdatesOnStartup
                        Catch
                            ' Falls CheckBox nicht existiert, ignorieren
                        End Try

                        ' Erfolgsmeldung
                        MessageBox.Show(Translations.T("import_success", Nothing) & vbNewLine & vbNewLine &
                              "✅ Alle Einstellungen wurden importiert!" & vbNewLine & vbNewLine &
                              $"📁 Accounts: {accountCount}" & vbNewLine &
                              $"🌍 Sprache: {importedSettings.SelectedLanguage}" & vbNewLine &
                              $"🔍 Zoom: {zoomPercent}%" & vbNewLine &
                              $"🔄 Auto-Update: {If(importedSettings.CheckForUpdatesOnStartup, "Ja", "Nein")}",
                              Translations.T("import_accounts", Nothing),
                              MessageBoxButtons.OK,
                              MessageBoxIcon.Information)
                    End If
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show($"{Translations.T("title_error", Nothing)}: {ex.Message}" & vbNewLine & vbNewLine &
                  $"StackTrace: {ex.StackTrace}",
                  Translations.T("title_error", Nothing),
                  MessageBoxButtons.OK,
                  MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Fills the list from LanguageHelper. DropDownList style stops the user from typing a language
    ''' that is not in the list.
    ''' </summary>
    Private Sub InitializeLanguageComboBox()
        Try
            If cmbLanguage Is Nothing Then Return

            cmbLanguage.Items.Clear()
            cmbLanguage.DropDownStyle = ComboBoxStyle.DropDownList

            Dim sprachen As String() = LanguageHelper.GetAllLanguages()

            For Each sprache In sprachen
                cmbLanguage.Items.Add(sprache)
            Next


        Catch ex As Exception
            Console.WriteLine($"Fehler: {ex.Message}")
        End Try

    End Sub

    ''' <summary>
    ''' Copies _settings into the controls; the reverse is ApplyControlsToSettings. If _settings is
    ''' Nothing, the method does nothing.
    ''' </summary>
    Private Sub LoadValuesIntoControls()
        Try
            If _settings Is Nothing Then Return

            SettingsStorage.NormalizeAccounts(_settings)

            For index As Integer = 0 To 9
                ' Stops early if fewer than ten accounts exist, so only the available entries are
                ' copied.
                If _settings.Accounts.Count <= index Then Exit For
                Dim acc As Account = _settings.Accounts(index)
                txtNames(index).Text = If(acc.Name, "")
                txtEmails(index).Text = If(acc.Email, "")
                txtPasswords(index).Text = If(acc.Password, "")
                ' Masks every password again, even one left unmasked by the toggle button.
                txtPasswords(index).PasswordChar = "*"c
            Next

            If cmbLanguage IsNot Nothing Then
                If Not String.IsNullOrEmpty(_settings.SelectedLanguage) Then
                    Dim index As Integer = cmbLanguage.Items.IndexOf(_settings.SelectedLanguage)
                    ' An unknown stored language selects the first item. If the list is empty,
                    ' setting index 0 throws, and the outer Catch then skips the checkbox and zoom
                    ' steps.
                    cmbLanguage.SelectedIndex = If(index >= 0, index, 0)
                Else
                    cmbLanguage.SelectedIndex = 0
                End If
            End If

            Try
                chkAutoUpdate.Checked = _settings.CheckForUpdatesOnStartup
            Catch ex As Exception
                Console.WriteLine($"CheckBox chkAutoUpdate nicht gefunden: {ex.Message}")
            End Try
            LoadZoomSettings()

        Catch ex As Exception
            Console.WriteLine($"Fehler beim Laden: {ex.Message}")
            Console.WriteLine($"StackTrace: {ex.StackTrace}")
        End Try
    End Sub


    ''' <summary>
    ''' Converts the stored zoom factor to a percent and clamps it to the bar's range, because
    ''' TrackBar.Value throws for an out-of-range value. Example: 1.25 becomes 125.
    ''' </summary>
    Private Sub LoadZoomSettings()
        Try
            Dim zoomPercent As Integer = CInt(_settings.DefaultZoomLevel * 100)

            If zoomPercent < TrackBar1.Minimum Then zoomPercent = TrackBar1.Minimum
            If zoomPercent > TrackBar1.Maximum Then zoomPercent = TrackBar1.Maximum

            TrackBar1.Value = zoomPercent
            lblvalue.Text = $"{zoomPercent} %"
        Catch ex As Exception
            Console.WriteLine($"Fehler beim Zoom laden: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Writes every control value back into _settings. Names and mails are trimmed; passwords are
    ''' kept exactly as typed.
    ''' </summary>
    Private Sub ApplyControlsToSettings()
        If _settings Is Nothing Then _settings = New LoginSettings()
        ' NormalizeAccounts runs before the loop because the loop indexes Accounts(0) to
        ' Accounts(9) directly.
        SettingsStorage.NormalizeAccounts(_settings)

        For index As Integer = 0 To 9
            _settings.Accounts(index).Name = txtNames(index).Text.Trim()
            _settings.Accounts(index).Email = txtEmails(index).Text.Trim()
            _settings.Accounts(index).Password = txtPasswords(index).Text
        Next


        If cmbLanguage IsNot Nothing AndAlso cmbLanguage.SelectedItem IsNot Nothing Then
            _settings.SelectedLanguage = cmbLanguage.SelectedItem.ToString()
            _settings.SelectedLanguageUrl = LanguageHelper.GetUrlForLanguage(_settings.SelectedLanguage)
            ' Sets the language globally, so the TranslateForm calls made afterwards by Save and
            ' apply use the chosen language.
            Translations.SetLanguage(_settings.SelectedLanguage)
        End If

        Try
            _settings.CheckForUpdatesOnStartup = chkAutoUpdate.Checked
        Catch
          'nichts machen falls Fehlt
        End Try

        ' Zoom is stored as a factor: a bar value of 150 becomes 1.5.
        SaveZoomSettings()
    End Sub


    ''' <summary>
    ''' Applies the controls to _settings, saves them, shows a summary, retranslates an open
    ''' MainForm and closes with OK. On an exception the form stays open.
    ''' </summary>
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        Try
            ApplyControlsToSettings()
            SettingsStorage.Save(_settings)
            Dim accountInfo As String = ""
            Dim accountCount As Integer = 0

            For accountIndex As Integer = 0 To 9
                Dim acc = _settings.Accounts(accountIndex)
                If Not String.IsNullOrEmpty(acc.Name) OrElse Not String.IsNullOrEmpty(acc.Email) Then
                    accountCount += 1
                    ' Each filled slot is listed with its 1-based number and its name, or its mail
                    ' if the name is empty.
                    accountInfo &= $"{Translations.T("label_account", Nothing)} {accountIndex + 1}: '{If(String.IsNullOrEmpty(acc.Name), acc.Email, acc.Name)}'" & vbCrLf
                End If
            Next


            If accountCount = 0 Then
                accountInfo = "(keine Accounts konfiguriert)"
            End If


            MessageBox.Show(Translations.T("msg_settings_saved", Nothing) & vbNewLine & vbNewLine & accountInfo,
                    Translations.T("title_settings", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Information)


            ' Takes the first open MainForm, if there is one, so its texts and tab names follow
            ' the new language and account names.
            Dim mainForm As MainForm = Application.OpenForms.OfType(Of MainForm).FirstOrDefault()
            If mainForm IsNot Nothing Then
                Translations.TranslateForm(mainForm)
                mainForm.UpdateTabNames()
            End If

            ' Setting DialogResult marks how the dialog ended, and Close then ends it.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MessageBox.Show(Translations.T("title_error", Nothing) & vbNewLine & vbNewLine &
                       "Message: " & ex.Message & vbNewLine & vbNewLine &
                       "StackTrace: " & ex.StackTrace,
                       Translations.T("title_error", Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)


        End Try
    End Sub

    ''' <summary>
    ''' Cancel does not run ApplyControlsToSettings. Changes already saved through the apply button,
    ''' and a live language switch, still remain.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Same save path as btnSave but the dialog stays open: it applies, saves and retranslates both
    ''' this form and an open MainForm.
    ''' </summary>
    Private Sub btntakeover_Click(sender As Object, e As EventArgs) Handles btntakeover.Click
        Try

            ApplyControlsToSettings()
            SettingsStorage.Save(_settings)

            Translations.TranslateForm(Me)


            Dim mainForm As MainForm = Application.OpenForms.OfType(Of MainForm).FirstOrDefault()
            If mainForm IsNot Nothing Then
                Translations.TranslateForm(mainForm)
                mainForm.UpdateTabNames()
            End If


        Catch ex As Exception
            MessageBox.Show($"{Translations.T("title_error", Nothing)}: {ex.Message}", Translations.T("title_error", Nothing),
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the bar value as a factor: 85 becomes 0.85. If reading the bar fails, the previous
    ''' zoom value stays.
    ''' </summary>
    Private Sub SaveZoomSettings()
        Try
            _settings.DefaultZoomLevel = TrackBar1.Value / 100.0
        Catch ex As Exception
            Console.WriteLine($"Fehler beim Zoom speichern: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the percent label in step with the bar while the user drags it.
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(sender As Object, e As EventArgs) Handles TrackBar1.ValueChanged
        Try
            lblvalue.Text = $"{TrackBar1.Value} %"
        Catch ex As Exception
            Console.WriteLine($"TrackBar Update Fehler: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Switches the global language immediately, before Save, and retranslates this form and an
    ''' open MainForm. Cancel does not switch it back.
    ''' </summary>
    Private Sub cmbLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLanguage.SelectedIndexChanged
        Try

            If cmbLanguage.SelectedItem IsNot Nothing Then
                Translations.SetLanguage(cmbLanguage.SelectedItem.ToString())
                Translations.TranslateForm(Me)
                If lblCurrentUrl IsNot Nothing Then
                    lblCurrentUrl.Text = LanguageHelper.GetUrlForLanguage(cmbLanguage.SelectedItem.ToString())
                End If


                Dim mainForm As MainForm = Application.OpenForms.OfType(Of MainForm).FirstOrDefault()
                If mainForm IsNot Nothing Then
                    Translations.TranslateForm(mainForm)
                End If
            End If
        Catch ex As Exception
            Console.WriteLine($"Fehler bei Live-Sprachaenderung: {ex.Message}")
        End Try


    End Sub

    ''' <summary>
    ''' Shows license status, expiry, mail and stored key. Trial is checked first, so a trial shows
    ''' as "Trial Version" whatever IsValid says.
    ''' </summary>
    Private Sub LoadLicenseInfo()
        Try
            Dim licManager As New LicenseManager()
            Dim status = licManager.CheckLicense()
            ' Trial Mode prüfen
            If status.IsTrialMode Then
                txtLizstatus.Text = "Trial Version"
                txtLizstatus.ForeColor = Color.Orange
            ElseIf status.IsValid Then
                If status.KeyType = "developer" Then
                    txtLizstatus.Text = "Developer License"
                    txtLizstatus.ForeColor = Color.Purple
                Else
                    txtLizstatus.Text = "Customer License"
                    txtLizstatus.ForeColor = Color.Green
                End If
            Else
                txtLizstatus.Text = "No License"
                txtLizstatus.ForeColor = Color.Red
            End If

            ' Date.MinValue marks a status without an expiry date; in that case "Not activated" is
            ' shown.
            If status.ExpiresAt <> Date.MinValue Then
                ' Shows the expiry as day.month.year followed by the remaining days from the
                ' status.
                txtLizValid.Text = $"{status.ExpiresAt:dd.MM.yyyy} ({status.DaysRemaining} days)"
            Else
                txtLizValid.Text = "Not activated"
            End If


            If Not String.IsNullOrEmpty(status.Email) Then
                txtLizMail.Text = status.Email
            Else
                txtLizMail.Text = "-"
            End If

            ' The stored key is shown as it is returned.
            Dim storedKey As String = licManager.GetStoredLicenseKey()
            If Not String.IsNullOrEmpty(storedKey) Then
                txtLizKey.Text = storedKey
            Else
                txtLizKey.Text = "No key stored"
            End If

        Catch ex As Exception
            ' On failure only the status field changes; the other license fields keep their
            ' earlier text.
            txtLizstatus.Text = "Error loading license info"
            txtLizstatus.ForeColor = Color.Red
        End Try

    End Sub

    ''' <summary>
    ''' License fields are refreshed, and success is reported, only when the license dialog returns
    ''' OK.
    ''' </summary>
    Private Sub btnLicenseInfo_Click(sender As Object, e As EventArgs) Handles btnLicenseInfo.Click
        Using licenseForm As New LicenseForm()
            If licenseForm.ShowDialog() = DialogResult.OK Then
                LoadLicenseInfo()
                MessageBox.Show("License updated successfully!", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Using
    End Sub

    Private Sub tc_settings_SelectedIndexChanged(sender As Object, e As EventArgs) Handles tc_settings.SelectedIndexChanged
        ' Selecting the tab at index 2 reloads the license fields every time that tab is shown.
        If tc_settings.SelectedIndex = 2 Then
            LoadLicenseInfo()
        End If
    End Sub
End Class
