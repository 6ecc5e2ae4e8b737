''' <summary>
''' Covers startup: the tray icon and first menu build, creation of a missing registry folder,
''' refusal of unusable settings, and fallback to defaults when the settings file cannot be parsed.
''' Registry creates entries under RegistryPath, and a trailing slash makes a folder. Start launches
''' the form, and Dialogs records every dialog it shows.
''' </summary>
Public Class StartTests
    Inherits Launcher

    <Fact>
    Sub Start_ShowsTrayIconWithNickNameAndBuildsMenu()
        ' The expected order {"sub", "a"} puts the folder before the file even though "a" sorts
        ' first alphabetically.
        Registry("sub/", "sub/inner.txt", "a.txt")
        Start()

        Assert.Equal("Launch Menu" & Environment.NewLine & "『LaunchTime』", Form.ntfTrayIcon.Text)
        Assert.NotNull(Form.ntfTrayIcon.Icon)
        Assert.Equal({"sub", "a"}, Entries(Form.ctxLaunchMenu))
        ' Depth 1: the subfolder's layer is built ahead.
        Assert.Equal({"inner"}, Entries(Item(Form.ctxLaunchMenu, "sub").DropDown))
    End Sub

End Class

Public Class StartRefusalTests
    Inherits Launcher

    <Fact>
    Sub Start_CreatesMissingRegistryFolderWithNotice()
        ' The folder is removed so Start finds it missing.
        If IO.Directory.Exists(RegistryPath) Then IO.Directory.Delete(RegistryPath, True)
        Start()

        Assert.True(IO.Directory.Exists(RegistryPath))
        Assert.Contains("ランチメニュー登録フォルダ作成しました。", Dialogs.Texts.Single)
    End Sub

    <Theory>
    <InlineData("PopupCheckTime", "LaunchMenu.Popup.PopupCheckTime")>
    <InlineData("RegistryPath", "フルパスではありません")>
    Sub Start_RefusesUnusableSettings(item As String, expected As String)
        Registry()
        Start(Sub(settings)
                  ' A check time of 0 is refused, and the message names the setting by its full
                  ' path.
                  If item = "PopupCheckTime" Then settings.LaunchMenu.Popup.PopupCheckTime = 0
                  If item = "RegistryPath" Then settings.LaunchMenu.RegistryPath = "LaunchMenu"
              End Sub, waitShown:=False)
        WaitFor(Function() Form.IsDisposed)

        Assert.Contains(expected, Dialogs.Texts.First)
        Assert.Contains("起動を中止します", Dialogs.Texts.First)
    End Sub

    <Fact>
    Sub Start_GoesOnWithDefaultsWhenTheSettingsFileCannotBeRead()
        Registry("a.txt")
        ' The XML is cut off and cannot be parsed, yet startup continues: one exception notice is
        ' shown and the menu is still built with default settings.
        Start(settingsText:="<SystemParameter><LaunchMenu>")

        Assert.Contains("設定の読み込み・復元中に例外が発生しました", Dialogs.Texts.Single)
        Assert.Equal({"a"}, Entries(Form.ctxLaunchMenu))
    End Sub

End Class
