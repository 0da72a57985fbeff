''' <summary>
''' Dialog whose progress bar and status label can be updated from any thread; calls made off the UI
''' thread are marshalled through Invoke.
''' </summary>
Public Class ProgressDialog

    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub SetProgress(value As Integer)
        If progressBar.InvokeRequired Then
            progressBar.Invoke(Sub() progressBar.Value = Math.Min(value, 100))
        Else
            progressBar.Value = Math.Min(value, 100)
        End If
    End Sub
    Public Sub SetStatus(status As String)
        If lblStatus.InvokeRequired Then
            lblStatus.Invoke(Sub() lblStatus.Text = status)
        Else
            lblStatus.Text = status
        End If
    End Sub
End Class
