Imports System
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Http
Imports System.Text.Json
Imports Microsoft.Win32
Imports System.Management

''' <summary>
''' Manages license validation, activation, and offline mode
''' </summary>
Public Class LicenseManager

    Private ReadOnly API_CHECK As String = If(Environment.GetEnvironmentVariable("TBMLOG_LICENSE_SERVER"), "https://licensing.example/api") & "/check_license.php"
    Private ReadOnly API_ACTIVATE As String = If(Environment.GetEnvironmentVariable("TBMLOG_LICENSE_SERVER"), "https://licensing.example/api") & "/activate_license.php"
    Private Const REG_KEY As String = "SOFTWARE\TotalBattle_ML"
    Private Const REG_LAST_CHECK As String = "last_online_check"

    ' Local paths
    Private ReadOnly _appDataPath As String
    Private ReadOnly _licensePath As String
    Private ReadOnly _trialPath As String

    ' Default limits
    Public Const DEFAULT_MAX_ACCOUNTS As Integer = 4

    ''' <summary>
    ''' Account status from server response (for logging)
    ''' </summary>
    Public Structure LicenseStatus
        Public Property IsValid As Boolean
        Public Property IsTrialMode As Boolean
        Public Property Message As String
        Public Property ExpiresAt As Date
        Public Property DaysRemaining As Integer
        Public Property KeyType As String
        Public Property Email As String
        Public Property MaxAccounts As Integer
    End Structure

    ''' <summary>
    ''' API Response structure for JSON deserialization
    ''' </summary>
    Private Class ApiResponse
        Public Property status As String
        Public Property message As String
        Public Property days_remaining As Integer
        Public Property expires_at As String
        Public Property key_type As String
        Public Property email As String
        Public Property max_accounts As Integer
    End Class

    Public Sub New()
        _appDataPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TotalBattle_MultiLogin")
        _licensePath = Path.Combine(_appDataPath, "license.dat")
        _trialPath = Path.Combine(_appDataPath, "trial.dat")
    End Sub

    ''' <summary>
    ''' Check license status - online interactively
    ''' </summary>
    ''' <returns>LicenseStatus with validation result</returns>
    Public Function CheckLicense() As LicenseStatus
        Dim status As New LicenseStatus() With {
            .IsValid = False,
            .IsTrialMode = False,
            .Message = "Checking license...",
            .ExpiresAt = Nothing,
            .DaysRemaining = 0,
            .KeyType = "",
            .Email = "",
            .MaxAccounts = DEFAULT_MAX_ACCOUNTS
        }

        Try
            ' Hardware HWID berechnen
            Dim hwid = GetHardwareID()

            ' Versuche gespeicherten License Key zu laden
            Dim storedKey = GetStoredLicenseKey()

            ' Prüfe Server (interaktiv)
            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)

                Dim postData As New Dictionary(Of String, String) From {
                    {"hwid", hwid},
                    {"license_key", If(String.IsNullOrEmpty(storedKey), "", storedKey)}
                }

                Dim content = New FormUrlEncodedContent(postData)
                Dim response = client.PostAsync(API_CHECK, content).Result

                If response.IsSuccessStatusCode Then
                    Dim json = response.Content.ReadAsStringAsync().Result
                    Dim apiResponse = JsonSerializer.Deserialize(Of ApiResponse)(json)

                    If apiResponse IsNot Nothing Then
                        status.IsValid = apiResponse.status = "valid"
                        status.IsTrialMode = apiResponse.status = "trial"
                        status.Message = apiResponse.message
                        status.DaysRemaining = apiResponse.days_remaining
                        status.KeyType = If(String.IsNullOrEmpty(apiResponse.key_type), "", apiResponse.key_type)
                        status.Email = If(String.IsNullOrEmpty(apiResponse.email), "", apiResponse.email)
                        ' 0 = unlimited, positive = limit
                        status.MaxAccounts = If(apiResponse.max_accounts > 0, apiResponse.max_accounts, DEFAULT_MAX_ACCOUNTS)

                        If Not String.IsNullOrEmpty(apiResponse.expires_at) Then
                            Date.TryParse(apiResponse.expires_at, status.ExpiresAt)
                        End If

                        ' SECURITY: Validate trial integrity to prevent replay attacks
                        ' An attacker could save an expired trial response and replay it
                        ' to gain unlimited trial time
                        If status.IsTrialMode Then
                            If Not ValidateTrialIntegrity(status.ExpiresAt) Then
                                ' Trial data tampered - reject
                                status.IsValid = False
                                status.IsTrialMode = False
                                status.Message = "Trial validation failed. Please contact support."
                                status.DaysRemaining = 0
                                Return status
                            End If
                        End If

                        ' Speichere Last Online Check
                        SaveLastOnlineCheck()

                        Return status
                    End If
                End If
            End Using

            ' Server nicht erreichbar - Offline Mode?
            If CanUseOfflineMode() Then
                Dim offlineStatus = GetOfflineTrialStatus()
                If offlineStatus.IsTrialMode Then
                    Return offlineStatus
                End If
            End If

            ' Offline mode failed
            status.Message = "Server nicht erreichbar. Bitte Internetverbindung prüfen."
            Return status

        Catch ex As Exception
            ' Fallback: Versuche Offline Mode
            If CanUseOfflineMode() Then
                Dim offlineStatus = GetOfflineTrialStatus()
                If offlineStatus.IsTrialMode Then
                    Return offlineStatus
                End If
            End If

            status.Message = $"Lizenzprüfung fehlgeschlagen: {ex.Message}"
            Return status
        End Try
    End Function
    ''' <summary>
    ''' Activate a license key - ONLINE ONLY
    ''' </summary>
    ''' <param name="licenseKey">The license key to activate</param>
    ''' <returns>LicenseStatus with activation result</returns>
    Public Function ActivateLicense(licenseKey As String) As LicenseStatus
        Dim status As New LicenseStatus() With {
            .IsValid = False,
            .IsTrialMode = False,
            .Message = "Activating...",
            .ExpiresAt = Nothing,
            .DaysRemaining = 0,
            .KeyType = "",
            .Email = "",
            .MaxAccounts = DEFAULT_MAX_ACCOUNTS
        }

        Try
            Dim hwid = GetHardwareID()

            Using client As New HttpClient()
                client.Timeout = TimeSpan.FromSeconds(10)

                Dim postData As New Dictionary(Of String, String) From {
                    {"hwid", hwid},
                    {"license_key", licenseKey}
                }

                Dim content = New FormUrlEncodedContent(postData)
                Dim response = client.PostAsync(API_ACTIVATE, content).Result

                If response.IsSuccessStatusCode Then
                    Dim json = response.Content.ReadAsStringAsync().Result
                    Dim apiResponse = JsonSerializer.Deserialize(Of ApiResponse)(json)

                    If apiResponse IsNot Nothing Then
                        If apiResponse.status = "valid" Then
                            ' License key sichern
                            SaveLicenseKey(licenseKey)

                            ' Trial-Datei löschen (falls vorhanden)
                            Try
                                If File.Exists(_trialPath) Then
                                    File.Delete(_trialPath)
                                End If
                            Catch

                            End Try

                            ' Status setzen
                            status.IsValid = True
                            status.Message = apiResponse.message
                            status.DaysRemaining = apiResponse.days_remaining
                            status.KeyType = If(String.IsNullOrEmpty(apiResponse.key_type), "", apiResponse.key_type)
                            status.Email = If(String.IsNullOrEmpty(apiResponse.email), "", apiResponse.email)
                            ' 0 = unlimited, positive = limit
                            status.MaxAccounts = If(apiResponse.max_accounts > 0, apiResponse.max_accounts, DEFAULT_MAX_ACCOUNTS)

                            If Not String.IsNullOrEmpty(apiResponse.expires_at) Then
                                Date.TryParse(apiResponse.expires_at, status.ExpiresAt)
                            End If

                            ' Speichere Last Online Check
                            SaveLastOnlineCheck()
                        Else
                            status.Message = apiResponse.message
                        End If

                        Return status
                    End If
                End If

                status.Message = "Server nicht erreichbar"
                Return status

            End Using

        Catch ex As Exception
            status.Message = $"Aktivierung fehlgeschlagen: {ex.Message}"
            Return status
        End Try
    End Function

    ''' <summary>
    ''' Check if offline mode can be used (within 24h grace period)
    ''' </summary>
    Private Function CanUseOfflineMode() As Boolean
        Try
            Using key = Registry.CurrentUser.OpenSubKey(REG_KEY)
                If key IsNot Nothing Then
                    Dim lastCheckStr = key.GetValue(REG_LAST_CHECK)?.ToString()
                    If Not String.IsNullOrEmpty(lastCheckStr) Then
                        Dim lastCheck As Date
                        If Date.TryParse(lastCheckStr, lastCheck) Then
                            Dim hoursSinceCheck = (Date.Now - lastCheck).TotalHours
                            Return hoursSinceCheck < 24
                        End If
                    End If
                End If
            End Using
        Catch

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Save last online check timestamp to registry
    ''' </summary>
    Private Sub SaveLastOnlineCheck()
        Try
            Using key = Registry.CurrentUser.CreateSubKey(REG_KEY)
                If key IsNot Nothing Then
                    key.SetValue(REG_LAST_CHECK, Date.Now.ToString("o"))
                End If
            End Using
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Validate trial data integrity by cross-checking with local storage
    ''' Prevents replay attacks where an attacker saves an expired trial response
    ''' </summary>
    Private Function ValidateTrialIntegrity(serverExpiresAt As Date) As Boolean
        Try
            ' Get local trial start from encrypted trial file
            Dim localTrialStart = GetLocalTrialStart()

            ' If no local trial data exists, this is the first trial activation
            If localTrialStart = Nothing Then
                ' First trial activation - save local data
                SaveLocalTrialStart(serverExpiresAt.AddDays(-30)) ' Trial started 30 days before expiry
                Return True
            End If

            ' Calculate expected trial expiry from local data
            ' Trial period is 30 days from first activation
            Dim expectedExpiry = localTrialStart.AddDays(30)

            ' Allow 2-day tolerance for server/client clock differences
            Dim difference = Math.Abs((serverExpiresAt - expectedExpiry).TotalDays)

            If difference > 2 Then
                ' Server response doesn't match local trial timeline - possible replay attack
                Return False
            End If

            Return True
        Catch
            ' If we can't validate, allow it (fail-open for usability)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Get local trial start date from encrypted storage
    ''' </summary>
    Private Function GetLocalTrialStart() As Date
        Try
            If File.Exists(_trialPath) Then
                Dim encrypted = File.ReadAllBytes(_trialPath)
                Dim decrypted = ProtectedData.Unprotect(encrypted, Nothing, DataProtectionScope.CurrentUser)
                Dim trialStart As Date
                If Date.TryParse(Encoding.UTF8.GetString(decrypted), trialStart) Then
                    Return trialStart
                End If
            End If
        Catch

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Save local trial start date to encrypted storage
    ''' </summary>
    Private Sub SaveLocalTrialStart(trialStart As Date)
        Try
            If Not Directory.Exists(_appDataPath) Then
                Directory.CreateDirectory(_appDataPath)
            End If

            Dim startStr = trialStart.ToString("o")
            Dim encrypted = ProtectedData.Protect(Encoding.UTF8.GetBytes(startStr), Nothing, DataProtectionScope.CurrentUser)
            File.WriteAllBytes(_trialPath, encrypted)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Get offline trial status for logging
    ''' </summary>
    Private Function GetOfflineTrialStatus() As LicenseStatus
        Dim status As New LicenseStatus()

        Dim trialStart = GetLocalTrialStart()

        If trialStart <> Nothing Then
            Dim daysSinceStart = (Date.Now - trialStart).Days
            Dim daysRemaining = Math.Max(0, 30 - daysSinceStart)

            status.IsTrialMode = daysRemaining > 0
            status.IsValid = False
            status.Message = "Offline mode (Trial)"
            status.DaysRemaining = daysRemaining
            status.ExpiresAt = trialStart.AddDays(30)
            status.MaxAccounts = 10

            Return status
        Else
            status.IsValid = False
            status.IsTrialMode = False
            status.Message = "No license found"
            Return status
        End If
    End Function

    ''' <summary>
    ''' Get the stored license key from secure storage
    ''' </summary>
    ''' <returns>License key or empty string if not found</returns>
    Public Function GetStoredLicenseKey() As String
        Try
            If File.Exists(_licensePath) Then
                Dim encrypted = File.ReadAllBytes(_licensePath)
                Dim decrypted = ProtectedData.Unprotect(encrypted, Nothing, DataProtectionScope.CurrentUser)
                Return Encoding.UTF8.GetString(decrypted)
            End If
        Catch

        End Try

        Return ""
    End Function

    ''' <summary>
    ''' Save license key to secure storage
    ''' </summary>
    Private Sub SaveLicenseKey(licenseKey As String)
        Try
            If Not Directory.Exists(_appDataPath) Then
                Directory.CreateDirectory(_appDataPath)
            End If

            Dim encrypted = ProtectedData.Protect(Encoding.UTF8.GetBytes(licenseKey), Nothing, DataProtectionScope.CurrentUser)
            File.WriteAllBytes(_licensePath, encrypted)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Calculate hardware ID for license binding
    ''' </summary>
    Private Function GetHardwareID() As String
        Try
            Dim hwid As String = ""

            ' CPU ID
            Using searcher As New ManagementObjectSearcher("SELECT ProcessorId FROM Win32_Processor")
                For Each obj As ManagementBaseObject In searcher.Get()
                    hwid &= obj("ProcessorId").ToString()
                Next
            End Using

            ' Motherboard Serial
            Using searcher As New ManagementObjectSearcher("SELECT SerialNumber FROM Win32_BaseBoard")
                For Each obj As ManagementBaseObject In searcher.Get()
                    hwid &= obj("SerialNumber").ToString()
                Next
            End Using

            ' Windows Product ID
            Using rk As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
                If rk IsNot Nothing Then
                    hwid &= rk.GetValue("ProductId").ToString()
                End If
            End Using

            Using sha256 As SHA256 = SHA256.Create()
                Dim hash = sha256.ComputeHash(Encoding.UTF8.GetBytes(hwid))
                Return BitConverter.ToString(hash).Replace("-", "")
            End Using

        Catch ex As Exception
            ' Fallback auf Computer Name wenn Hardware-Daten nicht verfügbar
            Return $"{Environment.MachineName}_{Environment.UserName}"
        End Try
    End Function

End Class
