''' <summary>
''' Maps language display labels to site URLs and answers lookups from them. An unknown label falls
''' back to the first entry instead of failing.
''' </summary>
Public Module LanguageHelper
    ''' <summary>
    ''' Keys are the exact labels shown to users, flag emoji included, and matching is exact, so
    ''' "Deutsch" without its flag finds nothing.
    ''' </summary>
    Public ReadOnly CountryUrls As New Dictionary(Of String, String) From {
        {"🇺🇸 English", "https://totalbattle.com/en/"},
        {"🇩🇪 Deutsch", "https://totalbattle.com/de/"},
        {"🇫🇷 Français", "https://totalbattle.com/fr/"},
        {"🇪🇸 Español", "https://totalbattle.com/es/"},
        {"🇮🇹 Italiano", "https://totalbattle.com/it/"},
        {"🇷🇺 Русский", "https://totalbattle.com/ru/"},
        {"🇵🇱 Polski", "https://totalbattle.com/pl/"},
        {"🇳🇱 Nederlands", "https://totalbattle.com/nl/"},
        {"🇵🇹 Português", "https://totalbattle.com/pt/"},
        {"🇹🇷 Türkçe", "https://totalbattle.com/tr/"},
        {"🇸🇪 Svenska", "https://totalbattle.com/sv/"},
        {"🇳🇴 Norsk", "https://totalbattle.com/no/"},
        {"🇩🇰 Dansk", "https://totalbattle.com/da/"},
        {"🇫🇮 Suomi", "https://totalbattle.com/fi/"},
        {"🇨🇿 Čeština", "https://totalbattle.com/cs/"},
        {"🇭🇺 Magyar", "https://totalbattle.com/hu/"},
        {"🇷🇴 Română", "https://totalbattle.com/ro/"},
        {"🇧🇬 Български", "https://totalbattle.com/bg/"},
        {"🇬🇷 Ελληνικά", "https://totalbattle.com/el/"},
        {"🇯🇵 日本語", "https://totalbattle.com/ja/"},
        {"🇰🇷 한국어", "https://totalbattle.com/ko/"},
        {"🇨🇳 中文", "https://totalbattle.com/zh/"},
        {"🇧🇷 Português (BR)", "https://totalbattle.com/pt-br/"}
    }

    ''' <summary>
    ''' An unknown label such as "Klingon" returns whichever URL the dictionary enumerates first; a
    ''' Nothing argument makes ContainsKey throw.
    ''' </summary>
    Public Function GetUrlForLanguage(language As String) As String
        If Not CountryUrls.ContainsKey(language) Then
            Return CountryUrls.Values.First()
        End If
        Return CountryUrls(language)
    End Function

    ''' <summary>
    ''' Returns an array copy of the labels, so callers can bind or sort it without touching the
    ''' dictionary.
    ''' </summary>
    Public Function GetAllLanguages() As String()
        Return CountryUrls.Keys.ToArray()
    End Function
End Module
