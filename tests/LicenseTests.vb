''' <summary>
''' Checks licence activation and checking against the licence server that the test setup starts,
''' and how the licence dialog handles an empty or refused key. A refused activation must leave no
''' key stored. A check without a stored key reports neither a licence nor a trial. One test points
''' the server variable at a port where nothing listens, then restores it in Finally so later tests
''' reach the server again.
''' </summary>
Public Class LicenseTests
    Inherits AppTest

    <Test>
    Public Sub ActivationRefusedByTheServerStoresNoKey()
        Dim manager As New LicenseManager()
        Dim status = manager.ActivateLicense("ABC-123")
        Assert.That(status.IsValid, [Is].False)
        Assert.That(status.Message, [Is].EqualTo("License key unknown: ABC-123"))
        Assert.That(manager.GetStoredLicenseKey(), [Is].Empty)
    End Sub

    <Test>
    Public Sub CheckRefusedByTheServerGivesNoLicence()
        Dim status = New LicenseManager().CheckLicense()
        Assert.That({status.IsValid, status.IsTrialMode}, [Is].EqualTo({False, False}))
        Assert.That(status.Message, [Is].EqualTo("No license key given"))
    End Sub

    <Test>
    Public Sub CheckWithTheServerUnreachableAndNoTrialGivesNoLicence()
        ' Ten ports above the server's own, where no connection can be made.
        Environment.SetEnvironmentVariable("TBMLOG_LICENSE_SERVER", $"http://127.0.0.1:{LicensePort + 10}/api")
        Try
            Dim status = New LicenseManager().CheckLicense()
            Assert.That({status.IsValid, status.IsTrialMode}, [Is].EqualTo({False, False}))
            Assert.That(status.Message, Does.StartWith("Lizenzprüfung fehlgeschlagen: "))
        Finally
            Environment.SetEnvironmentVariable("TBMLOG_LICENSE_SERVER", $"http://127.0.0.1:{LicensePort}/api")
        End Try
    End Sub

    <Test>
    Public Sub LicenceDialogRefusesAnEmptyKeyAndShowsTheServersRefusal()
        Using dialogs As New Dialogs(), licenseForm As New LicenseForm()
            ' Both the empty key and the refused key are tried inside the dialog's modal loop.
            WithDialog(Of LicenseForm)(Sub() licenseForm.ShowDialog(),
                Sub(form)
                    Find(Of Button)(form, "btnActivate").PerformClick()
                    Assert.That(dialogs.Messages, [Is].EqualTo({"Error: Please enter a license key!"}))

                    Dim key = Find(Of TextBox)(form, "txtLicenseKey")
                    key.Text = "ABC-123"
                    ' Enter in the key box, as the text box raises it.
                    GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                        Invoke(key, {New KeyPressEventArgs(ChrW(13))})
                    ' The empty-key warning stays at index 0, so the server's refusal, with the
                    ' key echoed, is the second message.
                    Assert.That(dialogs.Messages(1), [Is].EqualTo("Error: Activation failed" & vbCrLf & vbCrLf & "License key unknown: ABC-123"))
                    Assert.That(Find(Of Label)(form, "lblStatus").Text, [Is].EqualTo("✗ License key unknown: ABC-123"))
                    ' A refused key leaves the dialog open for another try.
                    Assert.That(form.Visible)
                End Sub)
        End Using
    End Sub
End Class
