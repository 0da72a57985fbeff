Imports System.Security.Cryptography

Public Class RulesTests
    Inherits AppTest

    <Test>
    Public Sub NormalizeAccountsPadsToTenAndNeverTrims()
        ' One account with a Nothing name: padding adds nine entries and turns the name into an
        ' empty string.
        Dim settings As New LoginSettings With {.Accounts = New List(Of Account) From {New Account With {.Name = Nothing}}}
        SettingsStorage.NormalizeAccounts(settings)
        Assert.That(settings.Accounts.Count, [Is].EqualTo(10))
        Assert.That(settings.Accounts(0).Name, [Is].Empty)

        ' Twelve entries are more than ten, and normalising keeps all twelve.
        settings.Accounts = Enumerable.Range(0, 12).Select(Function(i) New Account()).ToList()
        SettingsStorage.NormalizeAccounts(settings)
        Assert.That(settings.Accounts.Count, [Is].EqualTo(12))

        ' A Nothing list becomes ten fresh accounts.
        settings.Accounts = Nothing
        SettingsStorage.NormalizeAccounts(settings)
        Assert.That(settings.Accounts.Count, [Is].EqualTo(10))
    End Sub

    <Test>
    Public Sub LoadOrDefaultGivesDefaultsForAMissingUndecryptableOrNullFile()
        ' Setup removed the settings folder, so defaults apply and zoom is 1.0.
        Assert.That(SettingsStorage.LoadOrDefault().DefaultZoomLevel, [Is].EqualTo(1.0))

        ' An empty language is filled on load with English and its URL, replacing the stored "x",
        ' while zoom 2 survives.
        SettingsStorage.Save(New LoginSettings With {.SelectedLanguage = "", .SelectedLanguageUrl = "x", .DefaultZoomLevel = 2})
        Dim loaded = SettingsStorage.LoadOrDefault()
        Assert.That({loaded.SelectedLanguage, loaded.SelectedLanguageUrl, loaded.DefaultZoomLevel.ToString()},
                    [Is].EqualTo({"🇺🇸 English", "https://totalbattle.com/en/", "2"}))

        ' Plain JSON without per-user protection cannot be decrypted, so loading falls back to
        ' defaults instead of reading zoom 2.
        File.WriteAllBytes(SettingsFile, Text.Encoding.UTF8.GetBytes("{""DefaultZoomLevel"":2}"))
        Assert.That(SettingsStorage.LoadOrDefault().DefaultZoomLevel, [Is].EqualTo(1.0))

        ' Protected correctly but deserialising to Nothing, which still gives defaults with ten
        ' accounts.
        File.WriteAllBytes(SettingsFile, ProtectedData.Protect(Text.Encoding.UTF8.GetBytes("null"), Nothing, DataProtectionScope.CurrentUser))
        loaded = SettingsStorage.LoadOrDefault()
        Assert.That({loaded.DefaultZoomLevel, loaded.Accounts.Count}, [Is].EqualTo({1.0, 10}))
    End Sub

    <Test>
    Public Sub TranslationWithAndWithoutArgumentsFallbackAndUnknownKey()
        Assert.That(Translations.T("msg_valid_for_days", {30}), [Is].EqualTo("Valid for: 30 days"))
        ' Without arguments the placeholder stays in the text.
        Assert.That(Translations.T("msg_valid_for_days"), [Is].EqualTo("Valid for: {0} days"))
        Translations.SetLanguage("🇩🇪 Deutsch")
        Assert.That(Translations.T("btn_save"), [Is].EqualTo("Speichern"))
        ' For this language the key comes back in English, and an unknown key returns itself.
        Translations.SetLanguage("🇯🇵 日本語")
        Assert.That(Translations.T("btn_save"), [Is].EqualTo("Save"))
        Assert.That(Translations.T("no_such_key"), [Is].EqualTo("no_such_key"))
    End Sub

    <Test>
    Public Sub LanguageCodesAndUrls()
        ' Only a full display name maps to its code; a bare name or Nothing gives en.
        Assert.That({"🇷🇺 Русский", "deutsch", Nothing}.Select(AddressOf Translations.GetLanguageCode), [Is].EqualTo({"ru", "en", "en"}))
        Assert.That(LanguageHelper.GetUrlForLanguage("🇵🇱 Polski"), [Is].EqualTo("https://totalbattle.com/pl/"))
        Assert.That(LanguageHelper.GetUrlForLanguage("Klingon"), [Is].EqualTo("https://totalbattle.com/en/"))
    End Sub
End Class
