''' <summary>
''' Holds every persisted setting, starting with ten blank accounts and the English label as the
''' selected language.
''' </summary>
Public Class LoginSettings
    Public Property Accounts As List(Of Account) = CreateDefaultAccounts()
    Public Property SelectedLanguage As String = "🇺🇸 English"
    ''' <summary>
    ''' Stored separately from SelectedLanguage, so nothing here keeps the two in step; the default
    ''' matches LanguageHelper's English entry.
    ''' </summary>
    Public Property SelectedLanguageUrl As String = "https://totalbattle.com/en/"
    Public Property AutoLoginDelay As Integer = 2000
    Public Property DefaultZoomLevel As Double = 1.0
    Public Property UseJavaScriptAutoFill As Boolean = True
    Public Property CheckForUpdatesOnStartup As Boolean = True
    Public Property LastUpdateCheck As DateTime = DateTime.MinValue

    Public Shared Function CreateDefaultAccounts() As List(Of Account)
        Dim list As New List(Of Account)
        For i = 1 To 10
            list.Add(New Account())
        Next
        Return list
    End Function
End Class
