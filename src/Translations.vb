' Translations.vb
' Zentrale Lokalisierungs-Datei für TBMlog
' Alle UI-Übersetzungen in einer Datei verwalten

Public Module Translations

    ' ═══════════════════════════════════════════════════════════════════
    ' AKTUELLE SPRACHE (wird aus Settings geladen)
    ' ═══════════════════════════════════════════════════════════════════
    Private CurrentLanguageCode As String = "en"

    ' ═══════════════════════════════════════════════════════════════════
    ' ÜBERSETZUNGSWÖRTERBUCH
    ' ═══════════════════════════════════════════════════════════════════

    Private ReadOnly TranslationDict As New Dictionary(Of String, Dictionary(Of String, String))

    ''' <summary>
    ''' Runs once as the module's shared constructor, before any member is first used, and fills
    ''' TranslationDict. A key repeated inside one From block makes the initializer throw, so the
    ''' module fails to initialise and no lookup works. Keys must therefore be unique within each
    ''' language block.
    ''' </summary>
    Sub New()
        ' ================== ENGLISH ==================
        Dim en = New Dictionary(Of String, String) From {
            {"menu_settings", "Settings"},
            {"menu_autofill_all", "AutoFill All"},
            {"menu_update", "Check for Updates"},
            {"menu_help", "Help"},
            {"btn_save", "Save"},
            {"btn_cancel", "Cancel"},
            {"btn_takeover", "Apply"},
            {"btn_activate", "Activate"},
            {"title_settings", "Settings"},
            {"title_warning", "Warning"},
            {"title_error", "Error"},
            {"title_info", "Info"},
            {"title_about", "About"},
            {"title_license", "License"},
            {"title_success", "Success"},
            {"label_account", "Account"},
            {"trial_version", "TRIAL VERSION"},
            {"days", "days"},
            {"version", "Version"},
            {"msg_enter_license_key", "Please enter a license key!"},
            {"msg_checking_license", "Checking license..."},
            {"msg_license_valid", "✓ License valid!"},
            {"msg_license_activated", "License successfully activated!"},
            {"msg_license_type", "Type"},
            {"msg_valid_for_days", "Valid for: {0} days"},
            {"msg_activation_failed", "Activation failed"},
            {"msg_trial_expires_soon", "Your trial version expires in {0} days." & vbCrLf & vbCrLf & "Please activate a license via:" & vbCrLf & "Menu → License → Activate License"},
            {"msg_trial_expired", "Trial version expired - Please enter license"},
            {"msg_dev_license_expires", "Developer license expires in {0} days." & vbCrLf & vbCrLf & "Contact administrator for license reset." & vbCrLf & "Developer licenses can be reset to +30 days in admin panel."},
            {"msg_customer_license_expires", "Your license expires in {0} days." & vbCrLf & vbCrLf & "Please renew your license in time."},
            {"msg_license_activation_failed", "License activation failed." & vbCrLf & "Please check your license key."},
            {"msg_license_required", "A valid license is required." & vbCrLf & "The application will close."},
            {"msg_developer_license", "Developer License"},
            {"msg_customer_license", "Customer License"},
            {"msg_settings_saved", "Settings saved and applied."},
            {"msg_configure_accounts_first", "Please configure login data in settings first!"},
            {"msg_no_update", "You have the latest version."},
            {"msg_update_failed", "Update check failed"},
            {"msg_critical_update", "Critical Update {0} Available"},
            {"msg_security_fixes", "Important security fixes included"},
            {"msg_install_now", "Install now?"},
            {"msg_update_available", "Update {0} Available"},
            {"msg_update_now", "Update now?"},
            {"msg_download_complete", "Download complete. Program will close and update will be installed."},
            {"msg_close_browsers", "All browsers will be closed."},
            {"title_downloading", "Downloading..."},
            {"title_install_ready", "Installation Ready"},
            {"title_update", "Update"},
            {"title_critical_update", "Critical Update"},
            {"title_no_update", "No Update"},
            {"downloaded", "Downloaded"},
            {"changes", "Changes"},
            {"export_accounts", "Export Accounts"},
            {"export_success", "Export successful!"},
            {"import_accounts", "Import Accounts"},
            {"import_overwrite_warning", "The current entries will be overwritten. Continue?"},
            {"import_success", "Import successful!"},
            {"help_trial_info", "Trial version: {0} days remaining" & vbCrLf & vbCrLf & "Activate a license via:" & vbCrLf & "Menu → License → Activate License"},
            {"help_dev_info", "Developer License: {0} days remaining" & vbCrLf & vbCrLf & "Developer licenses can be reset" & vbCrLf & "to +30 days by administrator in admin panel."},
            {"help_customer_info", "Customer License: {0} days remaining" & vbCrLf & vbCrLf & "Contact support when expired" & vbCrLf & "for renewal."},
            {"help_shortcuts_title", "Keyboard Shortcuts:"},
            {"help_ctrl_e", "Ctrl+E = Settings"},
            {"help_ctrl_s", "Ctrl+S = Start All Browsers"},
            {"help_ctrl_f", "Ctrl+F = AutoFill All"},
            {"help_ctrl_plus", "Ctrl++ = Zoom In"},
            {"help_ctrl_minus", "Ctrl+- = Zoom Out"},
            {"help_ctrl_0", "Ctrl+0 = Reset Zoom"},
            {"close", "Close"},
            {"help_title", "Help"}
        }
        ' "en" must stay registered because T falls back to it whenever the active language lacks
        ' a key.
        TranslationDict.Add("en", en)

        ' ================== DEUTSCH ==================
        Dim de = New Dictionary(Of String, String) From {
            {"menu_settings", "Einstellungen"},
            {"menu_autofill_all", "AutoFill Alle"},
            {"menu_update", "Nach Updates suchen"},
            {"menu_help", "Hilfe"},
            {"btn_save", "Speichern"},
            {"btn_cancel", "Abbrechen"},
            {"btn_takeover", "Übernehmen"},
            {"btn_activate", "Aktivieren"},
            {"title_settings", "Einstellungen"},
            {"title_warning", "Warnung"},
            {"title_error", "Fehler"},
            {"title_info", "Info"},
            {"title_about", "Über"},
            {"title_license", "Lizenz"},
            {"title_success", "Erfolg"},
            {"label_account", "Account"},
            {"trial_version", "TESTVERSION"},
            {"days", "Tage"},
            {"version", "Version"},
            {"msg_enter_license_key", "Bitte geben Sie einen Lizenzschlüssel ein!"},
            {"msg_checking_license", "Prüfe Lizenz..."},
            {"msg_license_valid", "✓ Lizenz gültig!"},
            {"msg_license_activated", "Lizenz erfolgreich aktiviert!"},
            {"msg_license_type", "Typ"},
            {"msg_valid_for_days", "Gültig für: {0} Tage"},
            {"msg_activation_failed", "Aktivierung fehlgeschlagen"},
            {"msg_trial_expires_soon", "Ihre Trial-Version läuft in {0} Tagen ab." & vbCrLf & vbCrLf & "Bitte aktivieren Sie eine Lizenz über:" & vbCrLf & "Menü → Lizenz → Lizenz aktivieren"},
            {"msg_trial_expired", "Trial-Version abgelaufen - Bitte Lizenz eingeben"},
            {"msg_dev_license_expires", "Developer-Lizenz läuft in {0} Tagen ab." & vbCrLf & vbCrLf & "Kontaktieren Sie den Administrator für einen License-Reset." & vbCrLf & "Developer-Lizenzen können im Admin-Panel auf +30 Tage zurückgesetzt werden."},
            {"msg_customer_license_expires", "Ihre Lizenz läuft in {0} Tagen ab." & vbCrLf & vbCrLf & "Bitte verlängern Sie Ihre Lizenz rechtzeitig."},
            {"msg_license_activation_failed", "Lizenz-Aktivierung fehlgeschlagen." & vbCrLf & "Bitte überprüfen Sie Ihren Lizenzschlüssel."},
            {"msg_license_required", "Eine gültige Lizenz wird benötigt." & vbCrLf & "Die Anwendung wird beendet."},
            {"msg_developer_license", "Developer License"},
            {"msg_customer_license", "Customer License"},
            {"msg_settings_saved", "Einstellungen gespeichert und angewendet."},
            {"msg_configure_accounts_first", "Bitte konfigurieren Sie zuerst die Login-Daten in den Einstellungen!"},
            {"msg_no_update", "Sie haben die neueste Version."},
            {"msg_update_failed", "Update-Prüfung fehlgeschlagen"},
            {"msg_critical_update", "Kritisches Update {0} verfügbar"},
            {"msg_security_fixes", "Wichtige Sicherheitskorrekturen enthalten"},
            {"msg_install_now", "Jetzt installieren?"},
            {"msg_update_available", "Update {0} verfügbar"},
            {"msg_update_now", "Jetzt aktualisieren?"},
            {"msg_download_complete", "Download abgeschlossen. Programm wird beendet und Update installiert."},
            {"msg_close_browsers", "Alle Browser werden geschlossen."},
            {"title_downloading", "Download läuft..."},
            {"title_install_ready", "Installation bereit"},
            {"title_update", "Update"},
            {"title_critical_update", "Kritisches Update"},
            {"title_no_update", "Kein Update"},
            {"downloaded", "Heruntergeladen"},
            {"changes", "Änderungen"},
            {"export_accounts", "Accounts exportieren"},
            {"export_success", "Export erfolgreich!"},
            {"import_accounts", "Accounts importieren"},
            {"import_overwrite_warning", "Die aktuellen Einträge werden überschrieben. Fortfahren?"},
            {"import_success", "Import erfolgreich!"},
            {"help_trial_info", "Trial-Version: {0} Tage verbleibend" & vbCrLf & vbCrLf & "Aktivieren Sie eine Lizenz über:" & vbCrLf & "Menü → Lizenz → Lizenz aktivieren"},
            {"help_dev_info", "Developer License: {0} Tage verbleibend" & vbCrLf & vbCrLf & "Developer-Lizenzen können vom Administrator" & vbCrLf & "im Admin-Panel auf +30 Tage zurückgesetzt werden."},
            {"help_customer_info", "Customer License: {0} Tage verbleibend" & vbCrLf & vbCrLf & "Bei Ablauf kontaktieren Sie den Support" & vbCrLf & "für eine Verlängerung."},
            {"help_shortcuts_title", "Tastenkombinationen:"},
            {"help_ctrl_e", "Strg+E = Einstellungen"},
            {"help_ctrl_s", "Strg+S = Start Alle Browser"},
            {"help_ctrl_f", "Strg+F = AutoFill Alle"},
            {"help_ctrl_plus", "Strg++ = Zoom vergrößern"},
            {"help_ctrl_minus", "Strg+- = Zoom verkleinern"},
            {"help_ctrl_0", "Strg+0 = Zoom zurücksetzen"},
            {"close", "Schließen"},
            {"help_title", "Hilfe"}
        }
        ' The German table uses the same key set as English, so every "de" lookup is answered from
        ' this table and not from the English fallback.
        TranslationDict.Add("de", de)

        ' ================== FRANZÖSISCH (nutzt Englisch) ==================
        TranslationDict.Add("fr", New Dictionary(Of String, String)(en))

        ' ================== SPANISCH (nutzt Englisch) ==================
        TranslationDict.Add("es", New Dictionary(Of String, String)(en))

        ' ================== ITALIENISCH (nutzt Englisch) ==================
        TranslationDict.Add("it", New Dictionary(Of String, String)(en))

        ' ================== RUSSISCH (nutzt Englisch) ==================
        TranslationDict.Add("ru", New Dictionary(Of String, String)(en))

        ' ================== POLNISCH (nutzt Englisch) ==================
        TranslationDict.Add("pl", New Dictionary(Of String, String)(en))

    End Sub

    ' ═══════════════════════════════════════════════════════════════════
    ' HILFSFUNKTIONEN
    ' ═══════════════════════════════════════════════════════════════════

    ''' <summary>
    ''' Konvertiert Sprach-String aus Settings in Code (z.B. "Deutsch (DE)" → "de")
    ''' </summary>
    Function GetLanguageCode(selectedLanguage As String) As String
        ' Nothing or "" maps to English, so SetLanguage always produces a code that has a table.
        If String.IsNullOrEmpty(selectedLanguage) Then Return "en"

        ' The checks use a case-sensitive substring test, and the first match wins. For example,
        ' "Deutsch (DE)" passes the English test, matches here, and yields "de", while "deutsch"
        ' matches nothing and ends at the "en" default.
        If selectedLanguage.Contains("English") Then Return "en"
        If selectedLanguage.Contains("Deutsch") Then Return "de"
        If selectedLanguage.Contains("Français") Then Return "fr"
        If selectedLanguage.Contains("Español") Then Return "es"
        If selectedLanguage.Contains("Italiano") Then Return "it"
        If selectedLanguage.Contains("Русский") Then Return "ru"
        If selectedLanguage.Contains("Polski") Then Return "pl"

        ' Any label not recognised above falls back to English, so every code returned here is one
        ' of the seven keys added in Sub New.
        Return "en"
    End Function

    ''' <summary>
    ''' Setzt die aktuelle Sprache
    ''' </summary>
    Sub SetLanguage(languageString As String)
        ' Only later T calls see the new code. Texts already set on controls keep the old language
        ' until TranslateForm runs again on that form.
        CurrentLanguageCode = GetLanguageCode(languageString)
    End Sub

    ''' <summary>
    ''' Holt Übersetzung für Key (mit optionalen Parametern)
    ''' </summary>
    Function T(key As String, Optional params As Object() = Nothing) As String
        ' Lookup order is the active language, then English, then the raw key, so a caller always
        ' gets a non-empty string back for a non-empty key.
        Try
            ' Because GetLanguageCode only returns registered codes, the first test passes
            ' whenever the language was set through SetLanguage. A missing key is what normally
            ' sends control to the English branch.
            If TranslationDict.ContainsKey(CurrentLanguageCode) AndAlso
               TranslationDict(CurrentLanguageCode).ContainsKey(key) Then

                Dim text = TranslationDict(CurrentLanguageCode)(key)

                ' Formatting runs only when arguments are supplied. Calling
                ' T("msg_valid_for_days") without params returns the template with "{0}" left in
                ' place.
                If params IsNot Nothing AndAlso params.Length > 0 Then
                    ' With "de" active, T("msg_valid_for_days", {30}) yields "Gültig für: 30
                    ' Tage". If a template has more placeholders than arguments, String.Format
                    ' throws. The Catch then returns the key itself without trying the English
                    ' text.
                    Return String.Format(text, params)
                Else
                    Return text
                End If
            End If

            ' Fallback auf Englisch
            If TranslationDict.ContainsKey("en") AndAlso TranslationDict("en").ContainsKey(key) Then
                ' This branch only runs when the key is missing from the active language. It uses
                ' the same formatting rules as above.
                Dim text = TranslationDict("en")(key)
                If params IsNot Nothing AndAlso params.Length > 0 Then
                    Return String.Format(text, params)
                Else
                    Return text
                End If
            End If

        Catch
            ' Ignorieren
        End Try

        ' Fallback: Key zurückgeben
        Return key
    End Function

    ''' <summary>
    ''' Übersetzt Form automatisch (für Controls mit bekannten Namen)
    ''' </summary>
    Sub TranslateForm(frm As Form)
        ' The whole pass is wrapped so a failure stops silently. Controls handled before the error
        ' keep their new text, and later ones keep their old text.
        Try
            ' MenuStrip
            For Each ctl As Control In frm.Controls
                If TypeOf ctl Is MenuStrip Then
                    TranslateMenuStrip(CType(ctl, MenuStrip))
                End If
            Next

            ' Alle anderen Controls (rekursiv)
            TranslateControls(frm.Controls)

        Catch
            ' Ignorieren
        End Try
    End Sub

    ''' <summary>
    ''' Only the strip's top-level entries are visited here. Deeper levels are reached through
    ''' TranslateMenuItem's own recursion.
    ''' </summary>
    Private Sub TranslateMenuStrip(ms As MenuStrip)
        For Each item As ToolStripItem In ms.Items
            ' Separators, text boxes and other non-menu items are skipped, along with anything
            ' nested under them.
            If TypeOf item Is ToolStripMenuItem Then
                TranslateMenuItem(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each item is matched by its Name, not its current Text, so the mapping still works after the
    ''' text has already been translated. Items with any other name keep their text, but their
    ''' submenus are still walked.
    ''' </summary>
    Private Sub TranslateMenuItem(mi As ToolStripMenuItem)
        ' Übersetze basierend auf Name
        Select Case mi.Name
            ' Renaming one of these menu items in the designer silently stops its translation,
            ' because no error is raised for an unmatched name.
            Case "miEinstellungen" : mi.Text = T("menu_settings")
            Case "miAutoFillAlle" : mi.Text = T("menu_autofill_all")
            Case "CheckUpdate" : mi.Text = T("menu_update")
            Case "miInfo" : mi.Text = T("menu_help")
        End Select

        ' Rekursiv für SubItems
        For Each subItem As ToolStripItem In mi.DropDownItems
            ' Only ToolStripMenuItem children are recursed into, which mirrors the filter used for
            ' the strip's top level.
            If TypeOf subItem Is ToolStripMenuItem Then
                TranslateMenuItem(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' This walks the whole control tree depth-first and changes only Button controls whose Name
    ''' matches exactly.
    ''' </summary>
    Private Sub TranslateControls(controls As Control.ControlCollection)
        For Each ctl As Control In controls
            ' Buttons
            If TypeOf ctl Is Button Then
                Select Case ctl.Name
                    Case "btnSave" : ctl.Text = T("btn_save")
                    Case "btnCancel" : ctl.Text = T("btn_cancel")
                    ' The lower-case "t" in "btntakeover" is part of the matched name, so the
                    ' button must carry exactly this Name for its text to change.
                    Case "btntakeover" : ctl.Text = T("btn_takeover")
                    Case "btnActivate" : ctl.Text = T("btn_activate")
                End Select
            End If

            ' Rekursiv für Container
            If ctl.HasChildren Then
                TranslateControls(ctl.Controls)
            End If
        Next
    End Sub

End Module
