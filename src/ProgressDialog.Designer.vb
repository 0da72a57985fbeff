Partial Class ProgressDialog
    Inherits Form

    Private lblStatus As Label
    Private progressBar As ProgressBar
    Private btnCancel As Button

    Private Sub InitializeComponent()
        Me.Text = Translations.T("title_downloading", Nothing)
        Me.Size = New Size(400, 150)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        lblStatus = New Label With {
            .Text = Translations.T("title_downloading", Nothing),
            .Location = New Point(12, 20),
            .Size = New Size(360, 20),
            .AutoSize = False
        }

        progressBar = New ProgressBar With {
            .Location = New Point(12, 50),
            .Size = New Size(360, 30),
            .Style = ProgressBarStyle.Continuous
        }

        btnCancel = New Button With {
            .Text = Translations.T("btn_cancel", Nothing),
            .Location = New Point(297, 85),
            .Size = New Size(75, 23),
            .DialogResult = DialogResult.Cancel
        }

        Me.Controls.AddRange({lblStatus, progressBar, btnCancel})
    End Sub
End Class
