''' <summary>
''' Tests the tray's system menu items: opening the registry folder, the folder watcher's marking
''' and rebuilding, manual rebuild, the about window, the quick manual, reloading after the settings
''' console exits, auto boot and exit. Run invokes private handlers by name, and Member reads
''' private fields.
''' </summary>
Public Class SystemMenuTests
    Inherits Launcher

    ' Debian's Mono 6.8 never hands a document or a folder on to xdg-open (its shell execute gives
    ' up after the first try), so here the program's own message names what it was asked to open.

    <Fact>
    Sub OpenRegistryFolder_OpensTheFolderFromTheSystemMenuAndAnEmptyLayer()
        Registry("empty/")
        Start()
        Form.tsmRegistryFolder.PerformClick()
        OpenLaunchMenu()

        ' An empty folder's layer holds only the "（空）" placeholder; clicking it opens that folder.
        Item(Item(Form.ctxLaunchMenu, "empty").DropDown, "（空）").PerformClick()

        ' The first message is for the registry folder item and the second for the empty
        ' subfolder.
        Assert.Equal(2, Dialogs.Texts.Count)
        Assert.Contains(RegistryPath, Dialogs.Texts(0))
        Assert.Contains(IO.Path.Combine(RegistryPath, "empty"), Dialogs.Texts(1))
    End Sub

    <Fact>
    Sub FolderWatcher_MarksTheChangedLayerAndRebuildsForTheRoot()
        Registry("sub/", ".hidden/")
        Start()
        Dim layer As ToolStripDropDown = Item(Form.ctxLaunchMenu, "sub").DropDown
        Dim allNew As BooleanWithEvent = Member(Of BooleanWithEvent)("LaunchMenuAllNew")

        IO.File.WriteAllText(IO.Path.Combine(RegistryPath, "sub", "new.txt"), "")
        ' Watcher events arrive asynchronously; the changed layer is marked by tagging its first
        ' item "!Unbuilded!", so it can be rebuilt later instead of rebuilding the whole menu.
        WaitFor(Function() "!Unbuilded!".Equals(layer.Items(0).Tag))
        ' Only the one layer was marked, so the full-rebuild flag stays false.
        Assert.False(allNew.Value)
        ' A change in a folder that the locked menu does not show is reported, and rebuilds.
        IO.File.WriteAllText(IO.Path.Combine(RegistryPath, ".hidden", "new.txt"), "")
        ' The locked menu has no layer for ".hidden", so the change falls back to the full-rebuild
        ' flag along with a notice.
        WaitFor(Function() allNew.Value)

        Assert.Contains("変更箇所をランチメニューから検出できませんでした。", Dialogs.Texts.Single)
    End Sub

    <Fact>
    Sub Rebuild_ListsWhatTheFolderHoldsNow()
        Registry("a.txt")
        Start()
        ' Turning the watcher off ensures that "b" can reach the menu only through Rebuild.
        Form.fswRegistryItemWatcher.EnableRaisingEvents = False
        IO.File.WriteAllText(IO.Path.Combine(RegistryPath, "b.txt"), "")

        Form.tsmRebuild.PerformClick()

        Assert.Equal({"a", "b"}, OpenLaunchMenu())
    End Sub

    <Fact>
    Sub AboutWindow_ShowsTheProgramListsItsFilesOpensReadmeAndHides()
        Registry()
        Start()

        ' Showing the about window disables the secret menu item until the window is closed.
        Form.tsmVersion.PerformClick()
        Assert.True(Form.Visible)
        Assert.False(Form.tsmSecretMenu.Enabled)
        Assert.Equal("Launch Menu" & Environment.NewLine & "『LaunchTime』", Form.lblTitle.Text)
        Assert.Equal("Version 1.0.0.0", Form.btnVersion.Text)
        Assert.Matches("^Process : x(64|86) \(OS : x(64|86)\)$", Form.lblArchitecture.Text)
        Form.btnVersion.PerformClick()
        ' The version button's message names the program file in quotes.
        Assert.Contains("""LaunchTime.exe""", Dialogs.Texts(0))
        Run("lnkCompany_LinkClicked", Form.lnkCopyright, New LinkLabelLinkClickedEventArgs(Form.lnkCopyright.Links(0)))
        Assert.Contains(IO.Path.Combine(ProgramDirectory, "Readme.txt"), Dialogs.Texts(1))
        Form.btnClose.PerformClick()

        Assert.False(Form.Visible)
        ' Visible turns false before the X server unmaps the window, so the test polls xwininfo
        ' until it reports IsUnMapped before checking that the item is enabled again.
        WaitFor(Function() Process.Start(New ProcessStartInfo("xwininfo", "-id " & Form.Handle.ToString) With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd.Contains("IsUnMapped"))
        Assert.True(Form.tsmSecretMenu.Enabled)
    End Sub

    <Fact>
    Sub QuickManual_OpensTheTextBesideTheProgram()
        Registry()
        Start()

        Form.tsmQuickManual.PerformClick()

        Assert.Contains(IO.Path.Combine(ProgramDirectory, "QuickManual.txt"), Dialogs.Texts.Single)
    End Sub

    ''' <summary>
    ''' A process that has ended with this exit code, as the settings console does.
    ''' </summary>
    Private Shared Function EndedProcess(exitCode As Integer) As Process
        ' sh exits with the given code, and waiting lets ExitCode be read before the process is
        ' handed to the handler.
        Dim ended As Process = Process.Start("sh", "-c ""exit " & exitCode & """")
        ended.WaitForExit()
        Return ended
    End Function

    <Fact>
    Sub SettingConsole_ExitCodeOneReloadsTheSettingsAndZeroDoesNot()
        Registry("file1", "file2")
        Start()
        ' The reversed sort is only on disk and takes effect only if the settings are reloaded.
        WriteSettings(New Setting.SystemParameter With {.LaunchMenu = New Setting.SystemParameter.LaunchMenuParameter With {
                          .Sort = New Setting.SystemParameter.LaunchMenuParameter.SortParameter With {.Direction = Setting.SystemParameter.LaunchMenuParameter.SortParameter.Directions.Reverse}}})

        ' Exit code 0 leaves the running settings alone, so the order is still file1, file2.
        Run("SettingConsole_Exited", EndedProcess(0), EventArgs.Empty)
        Assert.Equal({"file1", "file2"}, OpenLaunchMenu())
        Form.ctxLaunchMenu.Close()
        ' Exit code 1 reloads the settings, so the menu becomes file2, file1.
        Run("SettingConsole_Exited", EndedProcess(1), EventArgs.Empty)

        Assert.Equal({"file2", "file1"}, OpenLaunchMenu())
        Assert.True(Form.tsmSecretMenu.Enabled)
    End Sub

    <Fact>
    Sub AutoBoot_EndsInItsOwnMessageWhereThereIsNoStartupFolder()
        Registry()
        Start()

        Form.tsmAutoBoot.PerformClick()

        ' Auto boot first announces the shortcut registration and then reports that there is no
        ' startup folder.
        Assert.Contains("スタートアップにショートカットアイコンを登録します。", Dialogs.Texts(0))
        Assert.Contains("スタートアップのフォルダがありません。", Dialogs.Texts(1))
    End Sub

    <Fact>
    Sub Exit_EndsTheProgramAndTakesTheIconAway()
        Registry()
        Start()

        Form.tsmExit.PerformClick()

        Assert.True(Form.IsDisposed)
        Assert.False(Form.ntfTrayIcon.Visible)
    End Sub

End Class
