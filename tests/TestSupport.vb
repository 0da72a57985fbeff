Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.ExceptionServices

<Assembly: Apartment(Threading.ApartmentState.STA)>

''' <summary>
''' Helpers of the tests: the stand-in servers from stubs/, a pumped wait, and the dialogs in a
''' test's path answered as a user would answer them.
''' </summary>
Public Module TestSupport
    Public Const LicensePort As Integer = 18765
    Public Const UpdatePort As Integer = 18766
    ''' <summary>A folder of the temporary HOME for a test's own files, emptied before each test.</summary>
    Public ReadOnly TestFolder As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "test files")
    Public ReadOnly PublishedFile As String = Path.Combine(TestFolder, "published_setup.exe")
    Public ReadOnly SettingsFile As String = Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VALLAVIO_TotalBattle", "settings.bin")

    ''' <summary>Starts a script from stubs/ on a port and waits until it accepts connections.</summary>
    Public Function StartStub(script As String, port As Integer, Optional arguments As String = "") As StubServer
        Dim stubs As String = Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "stubs")
        Dim server As New StubServer(Process.Start(New ProcessStartInfo("python3",
            $"""{Path.Combine(stubs, script)}"" --port {port} {arguments}") With {.UseShellExecute = False}))
        WaitFor(Function()
                    Try
                        Using client As New TcpClient("127.0.0.1", port)
                            Return True
                        End Using
                    Catch
                        Return False
                    End Try
                End Function)
        Return server
    End Function

    ''' <summary>Publishes a new file of size bytes as the given version.</summary>
    Public Function PublishUpdate(version As String, Optional arguments As String = "", Optional size As Integer = 100000) As StubServer
        File.WriteAllBytes(PublishedFile, Enumerable.Range(0, size).Select(Function(i) CByte(i Mod 251)).ToArray())
        Return StartStub("update_server.py", UpdatePort, $"--version {version} --file ""{PublishedFile}"" {arguments}")
    End Function

    ''' <summary>Pumps the message loop until the condition holds; fails after 20 seconds.</summary>
    Public Sub WaitFor(condition As Func(Of Boolean))
        Dim deadline As Date = Date.Now.AddSeconds(20)
        Do Until condition()
            If Date.Now > deadline Then Assert.Fail("Timed out")
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Public Function Wait(Of TResult)(task As Task(Of TResult)) As TResult
        WaitFor(Function() task.IsCompleted)
        Return task.GetAwaiter().GetResult()
    End Function

    Public Function Find(Of TControl As Control)(parent As Control, name As String) As TControl
        Return DirectCast(parent.Controls.Find(name, True).Single(), TControl)
    End Function

    ''' <summary>
    ''' Runs open, which shows a TForm modally, and runs script on that form inside its modal loop.
    ''' The form is closed afterwards if the script left it open.
    ''' </summary>
    Public Sub WithDialog(Of TForm As Form)(open As Action, script As Action(Of TForm))
        Dim ran As Boolean = False
        Dim failure As Exception = Nothing
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick,
                Sub()
                    Dim dialog As TForm = Application.OpenForms.OfType(Of TForm)().FirstOrDefault(Function(f) f.Visible)
                    If dialog Is Nothing Then Return
                    timer.Stop()
                    ran = True
                    Try
                        script(dialog)
                    Catch ex As Exception
                        failure = ex
                    End Try
                    If dialog.Visible Then dialog.Close()
                End Sub
            timer.Start()
            open()
        End Using
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
        Assert.That(ran, $"{GetType(TForm).Name} did not open")
    End Sub
End Module

''' <summary>A stub started by StartStub; Dispose stops it.</summary>
Public Class StubServer
    Implements IDisposable
    Private ReadOnly _process As Process

    Public Sub New(process As Process)
        _process = process
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _process.Kill()
        _process.WaitForExit()
    End Sub
End Class

''' <summary>
''' Answers each message box and file dialog that opens while it lives: a message box with the
''' button captioned Answer (else its first button), a file dialog by typing FileName and pressing
''' Save or Open. Messages keeps each message box as "caption: text".
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Public ReadOnly Messages As New List(Of String)
    Public Property Answer As String = "OK"
    Public Property FileName As String
    Private ReadOnly _timer As New Timer With {.Interval = 50}
    Private ReadOnly _answered As New HashSet(Of Form)

    Public Sub New()
        AddHandler _timer.Tick, AddressOf AnswerOpenDialogs
        _timer.Start()
    End Sub

    Private Sub AnswerOpenDialogs(sender As Object, e As EventArgs)
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not _answered.Contains(f)).ToList()
            Dim buttons = dialog.Controls.OfType(Of Button)().ToList()
            Select Case dialog.GetType().Name
                Case "MessageBoxForm"
                    _answered.Add(dialog)
                    Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)
                    Messages.Add($"{dialog.Text}: {text}")
                    Dim button As Button = If(buttons.FirstOrDefault(Function(b) b.Text = Answer), buttons.First())
                    dialog.BeginInvoke(New Action(AddressOf button.PerformClick))
                Case "DialogForm"
                    _answered.Add(dialog)
                    Dim label = dialog.Controls.OfType(Of Label)().First(Function(l) l.Text = "File name:")
                    dialog.Controls.OfType(Of ComboBox)().Where(Function(c) c.GetType() Is GetType(ComboBox)).
                        OrderBy(Function(c) Math.Abs(c.Top - label.Top)).First().Text = FileName
                    dialog.BeginInvoke(New Action(AddressOf buttons.First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick))
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
    End Sub
End Class

''' <summary>
''' Sets the stand-ins' addresses before any code reads them and keeps the licence stand-in
''' running for all tests.
''' </summary>
<SetUpFixture>
Public Class StubServers
    Private _licenseServer As StubServer

    <OneTimeSetUp>
    Public Sub StartLicenseServer()
        If Not Environment.GetEnvironmentVariable("HOME").StartsWith(Path.GetTempPath()) Then
            Throw New InvalidOperationException("Run the tests with tests/run, which keeps HOME in a temporary folder.")
        End If
        Environment.SetEnvironmentVariable("TBMLOG_LICENSE_SERVER", $"http://127.0.0.1:{LicensePort}/api")
        Environment.SetEnvironmentVariable("TBMLOG_UPDATE_SERVER", $"http://127.0.0.1:{UpdatePort}")
        _licenseServer = StartStub("license_server.py", LicensePort)
    End Sub

    <OneTimeTearDown>
    Public Sub StopLicenseServer()
        _licenseServer.Dispose()
    End Sub
End Class

''' <summary>
''' Each test starts in English with no settings, licence or registry data in the temporary HOME,
''' and leaves no window open.
''' </summary>
Public MustInherit Class AppTest
    <SetUp>
    Public Sub ClearStoredState()
        For Each folder In {Path.GetDirectoryName(SettingsFile),
                            Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TotalBattle_MultiLogin"),
                            Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".mono", "registry"),
                            TestFolder}
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Next
        Directory.CreateDirectory(TestFolder)
        Translations.SetLanguage("🇺🇸 English")
    End Sub

    <TearDown>
    Public Sub CloseWindows()
        For Each openForm In Application.OpenForms.Cast(Of Form)().ToList()
            openForm.Close()
        Next
    End Sub

    ''' <summary>Shows the main window with the stored settings and a licence for maxAccounts.</summary>
    Protected Function OpenMainWindow(maxAccounts As Integer) As MainForm
        Dim main As New MainForm(SettingsStorage.LoadOrDefault(), New LicenseManager.LicenseStatus With {.MaxAccounts = maxAccounts})
        main.Show()
        Return main
    End Function

    ''' <summary>Opens the settings dialog from the main window's menu, as a user does.</summary>
    Protected Sub WithSettingsDialog(main As MainForm, script As Action(Of SettingsForm))
        WithDialog(Sub() main.MainMenuStrip.Items("miEinstellungen").PerformClick(), script)
    End Sub
End Class
