' Persists LoginSettings as JSON encrypted per Windows user in the roaming application data
' folder. Save normalizes the accounts, serializes, encrypts with DPAPI and writes the file;
' LoadOrDefault decrypts, deserializes, repairs an empty language and normalizes again. Both rely
' on NormalizeAccounts to pad the list to ten entries and to replace Nothing account fields with
' empty strings.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json

Public Module SettingsStorage
    Private ReadOnly AppDir As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
        "VALLAVIO_TotalBattle")
    Private ReadOnly FilePath As String = Path.Combine(AppDir, "settings.bin")

    ''' <summary>
    ''' Mutates the passed settings before serializing, so the caller's object is padded too; errors
    ''' are logged and then rethrown, so callers must handle them.
    ''' </summary>
    Public Sub Save(settings As LoginSettings)
        Try
            ' WICHTIG: Alle Accounts normalisieren vor dem Speichern
            NormalizeAccounts(settings)

            Dim json As String = JsonSerializer.Serialize(settings)
            ' CurrentUser scope means only the same Windows user can decrypt the file; no extra
            ' entropy is mixed in.
            Dim protectedBytes As Byte() =
        ProtectedData.Protect(
            Encoding.UTF8.GetBytes(json),
            Nothing,
            DataProtectionScope.CurrentUser)

            If Not Directory.Exists(AppDir) Then Directory.CreateDirectory(AppDir)
            File.WriteAllBytes(FilePath, protectedBytes)

            Console.WriteLine($"Settings erfolgreich gespeichert ({settings.Accounts.Count} Accounts)")
        Catch ex As Exception
            Console.WriteLine($"Fehler beim Speichern der Settings: {ex.Message}")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A missing file yields fresh defaults silently. Undecryptable bytes or bad JSON also end in
    ''' defaults, after a console message.
    ''' </summary>
    Public Function LoadOrDefault() As LoginSettings
        Try
            If File.Exists(FilePath) Then
                Dim protectedBytes As Byte() = File.ReadAllBytes(FilePath)
                Dim jsonBytes As Byte() =
            ProtectedData.Unprotect(
                protectedBytes, Nothing, DataProtectionScope.CurrentUser)
                Dim json As String = Encoding.UTF8.GetString(jsonBytes)

                Dim settings As LoginSettings =
            JsonSerializer.Deserialize(Of LoginSettings)(json)

                ' Only an empty label is repaired; a non-empty label missing from LanguageHelper
                ' passes through unchanged.
                If String.IsNullOrEmpty(settings.SelectedLanguage) Then
                    settings.SelectedLanguage = "🇺🇸 English"
                    settings.SelectedLanguageUrl = "https://totalbattle.com/en/"
                End If

                ' Accounts normalisieren
                NormalizeAccounts(settings)

                Console.WriteLine($"Settings geladen: Sprache = {settings.SelectedLanguage}, Accounts = {settings.Accounts.Count}")

                Return settings
            End If
        Catch ex As Exception
            Console.WriteLine($"Fehler beim Laden der Settings: {ex.Message}")
        End Try

        Return New LoginSettings()
    End Function

    ''' <summary>
    ''' Example: a list of 3 accounts gains 7 blank ones, while a list of 12 stays at 12. Nothing
    ''' entries are left in place.
    ''' </summary>
    Public Sub NormalizeAccounts(settings As LoginSettings)
        If settings Is Nothing Then Return

        ' Stelle sicher, dass die Accounts-Liste initialisiert ist
        If settings.Accounts Is Nothing Then
            ' Fresh default accounts already have empty fields, so the remaining steps can be
            ' skipped.
            settings.Accounts = LoginSettings.CreateDefaultAccounts()
            Return
        End If

        ' Stelle sicher, dass mindestens 10 Accounts vorhanden sind
        While settings.Accounts.Count < 10
            settings.Accounts.Add(New Account())
        End While

        ' Stelle sicher, dass alle Account-Properties initialisiert sind
        For Each account In settings.Accounts
            If account IsNot Nothing Then
                If account.Name Is Nothing Then account.Name = ""
                If account.Email Is Nothing Then account.Email = ""
                If account.Password Is Nothing Then account.Password = ""
            End If
        Next
    End Sub
End Module
