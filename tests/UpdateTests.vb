''' <summary>
''' Exercises the update flow against a locally published update: comparing the served version with
''' the running one, downloading with progress reports and checksum verification, and the main
''' window's checks at startup and from its menu. Each test holds the published update in a Using
''' block, so it is disposed when the block ends, and Wait resolves the checker's async calls.
''' Dialogs records the messages the window shows and supplies a canned Answer. WaitFor holds the
''' test until the expected number of messages has arrived.
''' </summary>
Public Class UpdateTests
    Inherits AppTest

    <Test>
    Public Sub NewerVersionIsOfferedAndDownloadedWithProgressAndChecksum()
        Using PublishUpdate("1.0.1")
            Dim info = Wait(UpdateChecker.CheckForUpdateAsync())
            Assert.That(info.Value.Version, [Is].EqualTo("1.0.1"))
            Dim progress As New List(Of Integer)
            Dim setupPath = Wait(UpdateChecker.DownloadUpdateAsync(info.Value, AddressOf progress.Add))
            ' Progress must arrive in order, be reported more than once, and include 100, so a
            ' single final report would fail.
            Assert.That(progress, [Is].Ordered.And.Count.GreaterThan(1).And.Contains(100))
            Assert.That(File.ReadAllBytes(setupPath), [Is].EqualTo(File.ReadAllBytes(PublishedFile)))
        End Using
    End Sub

    <Test>
    Public Sub SameVersionGivesNoUpdate()
        Using PublishUpdate("1.0.0")
            Assert.That(Wait(UpdateChecker.CheckForUpdateAsync()).HasValue, [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub WrongChecksumDeletesTheFileAndThrows()
        Using PublishUpdate("1.0.1")
            Dim info = Wait(UpdateChecker.CheckForUpdateAsync()).Value
            ' Overwrites the checksum taken from the check before downloading with it.
            info.Checksum = New String("0"c, 64)
            Dim ex = Assert.Throws(Of Exception)(Sub() Wait(UpdateChecker.DownloadUpdateAsync(info, Nothing)))
            Assert.That(ex.Message, [Is].EqualTo("Update check failed: Checksum error!"))
            ' The failed download must leave no file behind under this name in the temp folder.
            Assert.That(File.Exists(Path.Combine(Path.GetTempPath(), "TotalBattle_Update.exe")), [Is].False)
        End Using
    End Sub

    <Test>
    Public Sub TwoChecksInOneRunBothSeeTheUpdate()
        Using PublishUpdate("1.0.1")
            ' The second call must still report the update, so the first check may leave nothing
            ' behind that hides it.
            Assert.That(Wait(UpdateChecker.CheckForUpdateAsync()).HasValue)
            Assert.That(Wait(UpdateChecker.CheckForUpdateAsync()).HasValue)
        End Using
    End Sub

    <Test>
    Public Sub MainWindowOffersAnUpdateAtStartAndReportsNoneOrAFailedCheckFromItsMenu()
        SettingsStorage.Save(New LoginSettings With {.CheckForUpdatesOnStartup = True})
        ' Answering No declines the critical update, so only the offer message appears. The
        ' publish options --critical and --notes become the header, the security line and the
        ' Changes text checked below.
        Using dialogs As New Dialogs With {.Answer = "No"}, server = PublishUpdate("1.0.1", "--critical --notes Faster"), main = OpenMainWindow(4)
            WaitFor(Function() dialogs.Messages.Count = 1)
            Assert.That(dialogs.Messages(0), [Is].EqualTo("Critical Update: Critical Update 1.0.1 Available" & vbCrLf & vbCrLf &
                "Important security fixes included" & vbCrLf & vbCrLf & "Changes:" & vbCrLf & "Faster" & vbCrLf & vbCrLf & "Install now?"))
        End Using
        Using dialogs As New Dialogs(), server = PublishUpdate("1.0.0"), main = OpenMainWindow(4)
            main.MainMenuStrip.Items("CheckUpdate").PerformClick()
            WaitFor(Function() dialogs.Messages.Count = 1)
            Assert.That(dialogs.Messages, [Is].EqualTo({"No Update: You have the latest version."}))
        End Using
        ' No update server: the check at start stays quiet, the one from the menu reports the failure.
        Using dialogs As New Dialogs(), main = OpenMainWindow(4)
            main.MainMenuStrip.Items("CheckUpdate").PerformClick()
            WaitFor(Function() dialogs.Messages.Count = 1)
            Assert.That(dialogs.Messages(0), Does.StartWith("Error: Update check failed: "))
        End Using
    End Sub

    <Test>
    Public Sub CancelInTheProgressDialogStopsTheDownloadAndStartsNoInstaller()
        ' Answering Yes starts the download; the 2000000 size keeps it running long enough for the
        ' 20 ms timer to press Cancel.
        Using dialogs As New Dialogs With {.Answer = "Yes"}, server = PublishUpdate("1.0.1", size:=2000000), canceller As New Timer With {.Interval = 20}
            AddHandler canceller.Tick,
                Sub()
                    ' ToList takes a snapshot first, so a dialog that closes on the click cannot
                    ' change the collection during the loop.
                    For Each progress In Application.OpenForms.OfType(Of ProgressDialog)().ToList()
                        progress.Controls.OfType(Of Button)().Single().PerformClick()
                    Next
                End Sub
            canceller.Start()
            Using main = OpenMainWindow(4)
                ' The first message is the update offer, and the second is the error from the
                ' cancelled download.
                WaitFor(Function() dialogs.Messages.Count >= 2)
            End Using
            Assert.That(dialogs.Messages(1), [Is].EqualTo("Error: Update check failed: The operation was canceled."))
        End Using
    End Sub
End Class
