''' <summary>
''' Checks start-up and the main window's tabs. The first test runs Main itself: with no key stored
''' the licence check fails and the licence dialog is cancelled. Main must then show one message and
''' return before any main window opens, while a timer closes any main window that does appear. The
''' second test builds main windows directly from a licence status.
''' </summary>
Public Class StartTests
    Inherits AppTest

    <Test>
    Public Sub RefusedLicenceAndCancelledDialogEndTheProgramWithoutMainWindow()
        Dim mainWindowOpened As Boolean = False
        Using dialogs As New Dialogs(), watcher As New Timer With {.Interval = 50}
            AddHandler watcher.Tick,
                Sub()
                    For Each window In Application.OpenForms.OfType(Of MainForm)().ToList()
                        mainWindowOpened = True
                        window.Close()
                    Next
                End Sub
            watcher.Start()
            ' Main keeps reopening the licence dialog, and Cancel is its only way out without a
            ' valid licence.
            WithDialog(Of LicenseForm)(AddressOf Program.Main, Sub(licenseForm) Find(Of Button)(licenseForm, "btnCancel").PerformClick())
            Assert.That(dialogs.Messages, [Is].EqualTo({"License: " & Translations.T("msg_license_required")}))
        End Using
        Assert.That(mainWindowOpened, [Is].False)
    End Sub

    <Test>
    Public Sub MainWindowHasOneTabPerLicensedSlotNamedAfterItsAccount()
        Dim settings As New LoginSettings()
        ' A new LoginSettings already holds account entries, so index 1 exists without
        ' normalising.
        settings.Accounts(1).Name = "Anna"
        Using main As New MainForm(settings, New LicenseManager.LicenseStatus With {.MaxAccounts = 3})
            Dim tabs = Find(Of TabControl)(main, "tcBrowsers")
            Assert.That(tabs.TabPages.Cast(Of TabPage)().Select(Function(page) page.Text), [Is].EqualTo({"Browser 1", "Anna", "Browser 3"}))
            settings.Accounts(0).Name = "Bert"
            ' Tabs pick up changed names only when UpdateTabNames runs again.
            main.UpdateTabNames()
            Assert.That(tabs.TabPages(0).Text, [Is].EqualTo("Bert"))
        End Using
        ' 25 licensed slots still give ten tabs.
        Using main As New MainForm(settings, New LicenseManager.LicenseStatus With {.MaxAccounts = 25})
            Assert.That(Find(Of TabControl)(main, "tcBrowsers").TabCount, [Is].EqualTo(10))
        End Using
    End Sub
End Class
