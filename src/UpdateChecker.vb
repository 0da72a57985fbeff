' Checks a remote JSON manifest for a newer version, downloads the installer it points to,
' verifies its SHA-256 checksum and launches it. CheckForUpdateAsync yields an UpdateInfo that
' DownloadUpdateAsync consumes, and the temp path it returns is then passed to InstallUpdate,
' which closes the application. All requests share one HttpClient with a 10-second timeout.
' Failures in each step are rethrown as new exceptions that carry a translated prefix plus the
' original message.
Imports System.Net.Http
Imports System.Text.Json
Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography

Public Class UpdateChecker
    ''' <summary>
    ''' When the environment variable is set, it replaces only the base address; the manifest path
    ''' is appended in either case.
    ''' </summary>
    Private Shared ReadOnly UPDATE_URL As String = If(Environment.GetEnvironmentVariable("TBMLOG_UPDATE_SERVER"), "https://updates.example") & "/Update/version.json"
    Private Const DOWNLOAD_URL As String = "https://updates.example/Update/TBMlog.exe"
    Private Shared ReadOnly CURRENT_VERSION As New Version("1.0.0.0")
    Private Shared ReadOnly HttpClient As New HttpClient() With {.Timeout = TimeSpan.FromSeconds(10)}

    Public Structure UpdateInfo
        Property Version As String
        Property DownloadUrl As String
        Property ReleaseNotes As String
        Property IsCritical As Boolean
        Property FileSize As Long
        Property Checksum As String
    End Structure

    ''' <summary>
    ''' Returns Nothing when no newer version exists; any network, parse or version-format failure
    ''' is thrown as "Update check failed: ...".
    ''' </summary>
    Public Shared Async Function CheckForUpdateAsync() As Task(Of UpdateInfo?)
        Try
            Dim response As String = Await HttpClient.GetStringAsync(UPDATE_URL)
            Dim info As UpdateInfo = JsonSerializer.Deserialize(Of UpdateInfo)(response)

            ' Throws on a malformed version string; the catch below turns that into the
            ' update-failed exception.
            Dim remoteVersion As New Version(info.Version)
            Dim currentVersion As Version = GetCurrentVersion()

            If remoteVersion > currentVersion Then
                Return info
            End If

            Return Nothing
        Catch ex As Exception
            Throw New Exception($"{Translations.T("msg_update_failed", Nothing)}: {ex.Message}")
        End Try
    End Function

    Private Shared Function GetCurrentVersion() As Version
        Try
            Return Assembly.GetExecutingAssembly().GetName().Version
        Catch
            ' Used only if reflection throws; otherwise the assembly's own version takes
            ' precedence over this constant.
            Return CURRENT_VERSION
        End Try
    End Function

    Public Shared Async Function DownloadUpdateAsync(updateInfo As UpdateInfo, progressCallback As Action(Of Integer)) As Task(Of String)
        Try
            Dim setupPath As String = Path.Combine(Path.GetTempPath(), "TotalBattle_Update.exe")

            If File.Exists(setupPath) Then
                File.Delete(setupPath)
            End If

            Using response As HttpResponseMessage = Await HttpClient.GetAsync(updateInfo.DownloadUrl, HttpCompletionOption.ResponseHeadersRead)
                response.EnsureSuccessStatusCode()

                ' This is zero when the server sends no Content-Length, which turns off the
                ' progress reports below.
                Dim totalBytes As Long = response.Content.Headers.ContentLength.GetValueOrDefault()

                Using contentStream As Stream = Await response.Content.ReadAsStreamAsync(),
                      fileStream As New FileStream(setupPath, FileMode.Create)

                    Dim buffer(8192) As Byte
                    Dim totalRead As Long = 0
                    Dim bytesRead As Integer

                    Do
                        bytesRead = Await contentStream.ReadAsync(buffer, 0, buffer.Length)
                        If bytesRead > 0 Then
                            Await fileStream.WriteAsync(buffer, 0, bytesRead)
                            totalRead += bytesRead

                            If totalBytes > 0 Then
                                ' The division yields a Double that CInt rounds: 512 of 1000 bytes
                                ' gives 51.2, which is reported as 51.
                                Dim progress As Integer = CInt((totalRead * 100) / totalBytes)
                                progressCallback?.Invoke(progress)
                            End If
                        End If
                    Loop While bytesRead > 0
                End Using
            End Using

            ' A missing checksum is treated like a mismatch, so an unverified file is deleted and
            ' never returned; the manifest value may use either hex case and may have surrounding
            ' spaces.
            If String.IsNullOrWhiteSpace(updateInfo.Checksum) OrElse
               Not String.Equals(CalculateChecksum(setupPath), updateInfo.Checksum.Trim(), StringComparison.OrdinalIgnoreCase) Then
                File.Delete(setupPath)
                Throw New Exception("Checksum error!")
            End If

            Return setupPath
        Catch ex As Exception
            ' This also catches the checksum exception above, so callers see it with the
            ' translated prefix.
            Throw New Exception($"{Translations.T("msg_update_failed", Nothing)}: {ex.Message}")
        End Try
    End Function

    Private Shared Function CalculateChecksum(filePath As String) As String
        Using sha256 As SHA256 = SHA256.Create()
            Using stream As FileStream = File.OpenRead(filePath)
                Dim hash As Byte() = sha256.ComputeHash(stream)
                ' Produces 64 lowercase hex characters, with the dashes from BitConverter removed.
                Return BitConverter.ToString(hash).Replace("-", "").ToLowerInvariant()
            End Using
        End Using
    End Function

    Public Shared Sub InstallUpdate(setupPath As String)
        Try
            Dim processInfo As New ProcessStartInfo With {
                .FileName = setupPath,
                .Arguments = "/SILENT /CLOSEAPPLICATIONS /RESTARTAPPLICATIONS",
                .UseShellExecute = True
            }
            Process.Start(processInfo)
            ' Closes the application right after starting the installer, which runs as a separate
            ' process with the silent switches above.
            Application.Exit()
        Catch ex As Exception
            Throw New Exception($"{Translations.T("title_error", Nothing)}: {ex.Message}")
        End Try
    End Sub
End Class
