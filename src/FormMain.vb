' Keeps a tray icon whose click or hover pops up a launch menu that mirrors the files and
' subfolders of a configured registry folder, and starts the chosen item with Process.Start. Setup
' loads the settings, points the FileSystemWatcher and the root strip at that folder, then flags a
' full rebuild. LaunchMenuRootBuild fills the root on the next popup, and deeper layers are built
' lazily when they open, starting from a "!Unbuilded!" marker item. Three BooleanWithEvent flags
' (rebuild pending, building, unlocked) and two TimeKeepers (hover-to-open, auto-close) all feed
' ChangeTaskTrayIcon, which redraws the icon with their state. The form itself stays hidden and
' only appears as an about box from the system menu.
Option Explicit On

Imports System.Text.RegularExpressions

Public Class FormMain
    ''' <summary>
    ''' The shortcut lives in the user's Startup folder and is named after the executable, so an
    ''' executable named Foo.exe gets Foo.lnk. The existence of this file alone decides the
    ''' auto-boot check mark, and StartupRegistry and StartupDelete create or remove it.
    ''' </summary>
    Private ReadOnly StartupShortCutPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Startup), IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".lnk")

    ''' <summary>
    ''' True while a menu layer is being built or a popup is pending. While it is set, tray clicks,
    ''' the system menu and lazy layer builds are refused, and each change repaints the tray icon.
    ''' </summary>
    Private WithEvents LaunchMenuBuilding As New BooleanWithEvent(False)
    ''' <summary>
    ''' True means the whole launch menu must be rebuilt on the next popup. While it is set, the
    ''' watcher is off and LaunchMenuModify ignores file events, because the tree will be recreated
    ''' anyway.
    ''' </summary>
    Private WithEvents LaunchMenuAllNew As New BooleanWithEvent(False)
    ''' <summary>
    ''' Lock state of the secret menu. NewDirectoryItem and NewFileItem read it, so that hidden
    ''' entries only appear while it is True.
    ''' </summary>
    Private WithEvents UnLocked As New BooleanWithEvent(True)

    ''' <summary>
    ''' Frame selector for the lock animation overlay in ChangeTaskTrayIcon: 0 draws no overlay, 1
    ''' or -1 draws the hide item's image, and 2 or -2 draws the show item's image.
    ''' </summary>
    Private OpenCloseAnimation As Integer
    ''' <summary>
    ''' Index 0 holds the last write time of the system settings file and index 1 that of the key
    ''' settings file, both captured at the end of Setup for SettingFileModifiedChecker.
    ''' </summary>
    Private ReadOnly SettingFileTimeStamp() As Date = {Nothing, Nothing}
    ''' <summary>
    ''' Set by the /clone argument; each tray icon render is then also copied onto the close item of
    ''' the launch menu.
    ''' </summary>
    Private IconClone As Boolean = False

    '----------------------------------------------------------------------------------------------------

    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' Mono raises Load again whenever ShowInTaskbar recreates the window, so this runs once.
        Static Loaded As Boolean = False
        If Loaded Then Return
        Loaded = True

        '作者並びにプログラム情報を表示
        With My.Application.Info
            ' Needs a title of at least three space-separated words, because the split array must
            ' have an index 3. For "A B C" the pieces are "A", "B", "C" and the newline, so the
            ' label reads "A B", then a new line, then "C". Any words past the third are dropped.
            lblTitle.Text = String.Format("{0} {1}{3}{2}", String.Format("{0} {1}", .Title, Environment.NewLine).Split(" "c))
            btnVersion.Text = "Version " & .Version.ToString
            lnkCopyright.Text = .Copyright & Environment.NewLine & .CompanyName
            ' Only the company name part of the label is a link, and its data is the path of
            ' Readme.txt in the application folder, which lnkCompany_LinkClicked opens.
            lnkCopyright.Links.Add(lnkCopyright.Text.IndexOf(.CompanyName), .CompanyName.Length, IO.Path.Combine(.DirectoryPath, "Readme.txt"))
            ttpLink.SetToolTip(lnkCopyright, CStr(lnkCopyright.Links(0).LinkData))
        End With

        ' Reports process and OS bitness separately, so a 32-bit process on 64-bit Windows shows
        ' "Process : x86 (OS : x64)".
        lblArchitecture.Text = String.Format("Process : {0} (OS : {1})", If(Environment.Is64BitProcess, "x64", "x86"), If(Environment.Is64BitOperatingSystem, "x64", "x86"))

        'ランチメニュー更新用
        With fswRegistryItemWatcher
            ' The watcher stays off until LaunchMenuRootBuild succeeds. Setup assigns its Path
            ' later.
            .EnableRaisingEvents = False
            ' Attributes are watched too, because toggling the hidden or system flag changes which
            ' items NewDirectoryItem and NewFileItem show.
            .NotifyFilter = IO.NotifyFilters.DirectoryName Or IO.NotifyFilters.FileName Or IO.NotifyFilters.Attributes
            ' Subfolders are included because each menu layer mirrors one subfolder of the
            ' registry folder.
            .IncludeSubdirectories = True
        End With

        'コマンドライン引数
        For Each arg As String In My.Application.CommandLineArgs
            ' Only "/clone" is recognised, in any letter case; other arguments are ignored.
            Select Case arg.ToLower
                Case "/clone" : IconClone = True
            End Select
        Next

        ' Setup may end the application through tsmExit when the settings are unusable.
        Setup()

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub FormMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown

        ' The form is only a carrier for the tray icon and menus; it appears later only through
        ' tsmVersion.
        Visible = False

        ' An optional eager build at startup, so that the first popup does not have to build the
        ' root menu.
        If Setting.Manager.SystemSettings.LaunchMenu.MenuBuild.StartUpBuild Then
            LaunchMenuRootBuild()
        End If

        'すべての設定が済んでから姿を現す
        ntfTrayIcon.Visible = True
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing the visible about box with its close button only hides it through btnClose, so
        ' the application stays in the tray. Other close reasons, or a close while the form is
        ' hidden, go ahead.
        If e.CloseReason = CloseReason.UserClosing AndAlso Visible AndAlso ntfTrayIcon.Visible Then
            e.Cancel = True
            btnClose.PerformClick()
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub FormMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed

        ' The timers and the watcher are stopped so that no tick or file event handler runs once
        ' the form has closed.
        HoverTime.Stop()
        CloseTime.Stop()

        tmrPopupChecker.Stop()

        fswRegistryItemWatcher.EnableRaisingEvents = False

        ' Hiding the icon removes it from the notification area before the process ends.
        ntfTrayIcon.Visible = False

    End Sub

    '====================================================================================================
    'システムメニュー処理

    Private Sub tsmExit_Click(sender As Object, e As EventArgs) Handles tsmExit.Click
        ' Goes through FormMain_FormClosing, which lets the close proceed while the form is
        ' hidden.
        Close()
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tsmVersion_Click(sender As Object, e As EventArgs) Handles tsmVersion.Click
        ' Turns the hidden tray form into a visible about box. A second request only brings the
        ' existing window forward.
        If Visible Then
            Activate()
        Else
            ' The secret menu stays disabled while the about box is shown, and btnClose_Click
            ' enables it again.
            tsmSecretMenu.Enabled = False

            ShowInTaskbar = True
            Opacity = 1
            Visible = True
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tsmQuickManual_Click(sender As Object, e As EventArgs) Handles tsmQuickManual.Click
        DocumentOpen(IO.Path.Combine(My.Application.Info.DirectoryPath, "QuickManual.txt"))
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tsmSetting_Click(sender As Object, e As EventArgs) Handles tsmSetting.Click
        ' Starts SettingConsole.exe from the application folder. The arguments are the short
        ' nickname as the title, "-modified" when a settings file changed since the last load, and
        ' "/lockbreak" when Ctrl is held.
        Dim SettingProcess As New Process
        With SettingProcess.StartInfo
            .FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "SettingConsole.exe")
            .Arguments = String.Format("-title ""{0}""", NickName(True)) &
                         If(SettingFileModifiedChecker(), " -modified", "") &
                         If((Control.ModifierKeys And Keys.Control) = Keys.Control, " /lockbreak", "")
        End With
        ' With the form as SynchronizingObject, Exited is raised on the UI thread, so
        ' SettingConsole_Exited may touch controls and call Setup.
        SettingProcess.SynchronizingObject = Me
        ' Without EnableRaisingEvents the Exited event is never raised.
        SettingProcess.EnableRaisingEvents = True
        AddHandler SettingProcess.Exited, AddressOf SettingConsole_Exited
        Try
            SettingProcess.Start()
            ' Disabled only after a successful start; SettingConsole_Exited enables it again.
            tsmSecretMenu.Enabled = False
        Catch ex As Exception
            MessageBox.Show("設定コンソール（外部アプリケーション）を実行できませんでした。" & Environment.NewLine & Environment.NewLine & ex.Message & Environment.NewLine & Environment.NewLine & SettingProcess.StartInfo.FileName, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        SettingProcess = Nothing
    End Sub

    ''' <summary>
    ''' Exit codes 1 and 2 reload all settings through Setup; any other code keeps the settings
    ''' already loaded.
    ''' </summary>
    Private Sub SettingConsole_Exited(sender As Object, e As EventArgs)
        Dim process As Process = CType(sender, Process)
        Select Case process.ExitCode
            Case 1, 2 : Setup()
        End Select

        tsmSecretMenu.Enabled = True

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tsmAutoBoot_Click(sender As Object, e As EventArgs) Handles tsmAutoBoot.Click
        ' Checked was set from the shortcut's existence when the system menu opened, so a checked
        ' item offers removal and an unchecked one offers creation, each after an OK/Cancel
        ' confirmation.
        If CType(sender, ToolStripMenuItem).Checked Then
            If MessageBox.Show("Windowsのスタートアップに登録したショートカットアイコンを削除します。" & Environment.NewLine() & "次回から、手動で起動しなければならなくなります。" & Environment.NewLine & Environment.NewLine & "対象：" & IO.Path.GetFileName(StartupShortCutPath), My.Application.Info.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK Then
                StartupDelete()
            End If
        Else
            If MessageBox.Show("Windowsのスタートアップにショートカットアイコンを登録します。" & Environment.NewLine() & "Windowsと共に、自動的に起動するようにします。" & Environment.NewLine & Environment.NewLine & "対象：" & IO.Path.GetFileName(StartupShortCutPath), My.Application.Info.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.OK Then
                StartupRegistry()
            End If
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tsmReBuild_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmRebuild.Click
        ' Only raises the flag; LaunchMenuAllNew_Changed closes the open menu and repaints the
        ' icon, and the rebuild itself happens on the next PopupLaunchMenu.
        LaunchMenuAllNew.Value = True
    End Sub

    '----------------------------------------------------------------------------------------------------
    '隠しメニュー処理

    Private Sub tsmSecretMenuShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmSecretMenuShow.Click

        ' The static field keeps at most one key dialog. A click while the dialog is open only
        ' activates it.
        Static SecretMenuForm As KeyInputBox.FormKey = Nothing
        If SecretMenuForm Is Nothing OrElse SecretMenuForm.IsDisposed Then

            ' Version and Setting are disabled while the key dialog exists, and are enabled again
            ' after it is disposed.
            tsmVersion.Enabled = False
            tsmSetting.Enabled = False

            ' The dialog is centred on the cursor, and its title is prefixed with the short
            ' nickname.
            SecretMenuForm = New KeyInputBox.FormKey(Setting.Manager.KeySettings, Setting.Manager.SystemSettings.SecretMenu.MouseWheel, "", False) With {
                .Text = NickName(True) & .Text,
                .Icon = Icon,
                .Location = Cursor.Position - New Size(.Width \ 2, .Height \ 2)
            }
            With SecretMenuForm
                ' Keys exist, so the dialog is clamped to the primary work area and shown modally.
                ' With a work area 1920 wide and a dialog 300 wide, limit.Width is 1620, so a Left
                ' of 1700 becomes 1620 and a Left of -40 becomes 0.
                If Setting.Manager.KeySettings.Exists Then

                    Dim limit As New Size(Screen.PrimaryScreen.WorkingArea.Width - .Width,
                                          Screen.PrimaryScreen.WorkingArea.Height - .Height)
                    If .Left < 0 Then
                        .Left = 0
                    ElseIf limit.Width < .Left Then
                        .Left = limit.Width
                    End If

                    If .Top < 0 Then
                        .Top = 0
                    ElseIf limit.Height < .Top Then
                        .Top = limit.Height
                    End If

                    .ShowDialog(Me)
                Else
                    .DialogResult = DialogResult.OK     '鍵が登録されていない(空)場合、成功とする。
                End If
            End With

            ' On success the unlock animation draws frame 1, then frame 2, then clears the
            ' overlay. Each step blocks the UI thread for its wait, 750 ms in total.
            If SecretMenuForm.DialogResult = Windows.Forms.DialogResult.OK Then
                SecretMenuAnimation(1, 250)
                SecretMenuAnimation(2, 500)
                SecretMenuAnimation(0, 0)

                ' UnLocked_Changed swaps the lock menu items and flags a full rebuild, so hidden
                ' entries appear on the next popup.
                UnLocked.Value = True

            End If

            ' Disposing and clearing the static field makes the next click create a fresh dialog.
            SecretMenuForm.Dispose()
            SecretMenuForm = Nothing

            tsmVersion.Enabled = True
            tsmSetting.Enabled = True

        Else
            SecretMenuForm.Activate()
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tsmSecretMenuHide_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmSecretMenuHide.Click
        ' The lock animation plays the unlock frames in reverse order (-2, then -1) before the
        ' overlay is cleared.
        SecretMenuAnimation(-2, 250)
        SecretMenuAnimation(-1, 500)
        SecretMenuAnimation(0, 0)

        UnLocked.Value = False

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub SecretMenuAnimation(ByVal count As Integer, ByVal wait As Integer)
        ' The frame is redrawn at once, and DoEvents inside ChangeTaskTrayIcon pushes it to the
        ' tray before Thread.Sleep blocks the UI thread for wait milliseconds.
        OpenCloseAnimation = count
        ChangeTaskTrayIcon()
        Threading.Thread.Sleep(wait)
    End Sub
    '----------------------------------------------------------------------------------------------------

    Private Sub picIcon_Paint(sender As Object, e As PaintEventArgs) Handles picIcon.Paint
        ' Shows every icon form side by side: the form icon at full size, a 16x16 copy at (7,36),
        ' the image of the configured tray icon type at (7,56), and a resource image 16 pixels
        ' above the bottom.
        With e.Graphics
            .DrawIcon(Icon, 0, 0)
            Using SmallIcon As New Icon(Icon, 16, 16)
                .DrawIcon(SmallIcon, 7, 36)
            End Using
            .DrawImage(Setting.SystemParameter.TaskTrayParameter.IconParameter.GetImage(Setting.Manager.SystemSettings.TaskTray.Icon.Type), 7, 56)
            .DrawImage(My.Resources.DWs, 7, picIcon.ClientRectangle.Bottom - 16)
        End With
    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Hides instead of closing. Toggling ShowInTaskbar recreates the window, which is why
        ' FormMain_Load guards against a second run.
        Opacity = 0
        ShowInTaskbar = False
        Visible = False

        tsmSecretMenu.Enabled = True

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub lnkCompany_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCopyright.LinkClicked
        With e.Link
            ' The link is marked visited only when DocumentOpen succeeded.
            .Visited = DocumentOpen(CStr(.LinkData))
        End With
    End Sub

    '----------------------------------------------------------------------------------------------------
    ' あちらこちらのバージョン情報に関するオマケ的処理

    Private Sub btnAllVersion_Click(sender As Object, e As EventArgs) Handles btnVersion.Click
        ' Each file adds "/name<tab>Ver.x//comments///". The "//" pairs become newlines, and
        ' across item boundaries "///" plus the next "/" becomes two newlines. For files A and B
        ' the result is A's line, A's comments, a blank line, B's line, and B's comments.
        Dim VersionMess As String = ""
        Dim AppDirInfo As New IO.DirectoryInfo(My.Application.Info.DirectoryPath)

        ' EXE files come first, then DLL files, each group in the order GetFiles returns them.
        For Each item As IO.FileInfo In Enumerable.Concat(AppDirInfo.GetFiles("*.exe"), AppDirInfo.GetFiles("*.dll"))
            Dim FileInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(item.FullName)
            ' {1,-32} pads the quoted file name to 32 characters, left-aligned, before the tab and
            ' version.
            VersionMess &= String.Format("/{1,-32}{0}Ver.{2}//{3}///", vbTab, String.Format("""{0}""", item.Name), FileInfo.FileVersion, FileInfo.Comments)
        Next

        VersionMess = VersionMess.Replace("//", Environment.NewLine).Replace("/", "")

        ' Two carriage returns separate the heading from the list.
        MessageBox.Show($"本作のフォルダには、以下のEXE,DLLファイルが同居しています。{New String(vbCr, 2)}{VersionMess}", Text, MessageBoxButtons.OK)

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub fswRegistryItemWatcher_Changed(ByVal sender As Object, ByVal e As IO.FileSystemEventArgs) Handles fswRegistryItemWatcher.Created, fswRegistryItemWatcher.Changed, fswRegistryItemWatcher.Deleted
        ' Created, Changed and Deleted all pass the affected path to LaunchMenuModify, which works
        ' from the folder that contains it.
        LaunchMenuModify(e.FullPath)
    End Sub

    Private Sub fswRegistryItemWatcher_Renamed(ByVal sender As Object, ByVal e As IO.RenamedEventArgs) Handles fswRegistryItemWatcher.Renamed
        ' For a rename only the new path is used; its folder is the same as that of the old path.
        LaunchMenuModify(e.FullPath)
    End Sub

    ''' <summary>
    ''' 初期状態の処理
    ''' </summary>
    Private Sub ctxSysMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxSystemMenu.Opening

        ' The system menu is refused while a layer is being built. Otherwise the auto-boot check
        ' mark is refreshed from the shortcut's existence just before the menu shows.
        If LaunchMenuBuilding.Value Then
            e.Cancel = True
        Else
            tsmAutoBoot.Checked = IO.File.Exists(StartupShortCutPath)
        End If

    End Sub

    Private Sub ctxSystemMenu_Opened(ByVal sender As Object, ByVal e As EventArgs) Handles ctxSystemMenu.Opened
        ' Stops a running hover countdown so the launch menu does not pop up over the open system
        ' menu.
        HoverTime.Stop()
    End Sub

    ''' <summary>
    ''' A pending rebuild closes any open launch menu, since its items are about to become stale.
    ''' </summary>
    Private Sub LaunchMenuAllNew_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles LaunchMenuAllNew.Changed
        With CType(sender, BooleanWithEvent)
            If .Value AndAlso ctxLaunchMenu.Visible Then
                ctxLaunchMenu.Close()
            End If

            ' The renewal argument follows the flag, so the cached tray image and progress brushes
            ' are reloaded only when the flag is set. Setup sets it, which gives
            ' ChangeTaskTrayIcon its first IconImage.
            ChangeTaskTrayIcon(.Value)
            If .Value Then
                ' The watcher is switched off until LaunchMenuRootBuild enables it again after a
                ' successful build.
                fswRegistryItemWatcher.EnableRaisingEvents = False
            End If
        End With
    End Sub

    Private Sub LaunchMenuBuilding_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles LaunchMenuBuilding.Changed
        ' Adds or removes the building tile on the tray icon.
        ChangeTaskTrayIcon()
    End Sub

    Private Sub UnLocked_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles UnLocked.Changed
        ' Menu image and item states swap with the lock state, so that only the applicable one of
        ' Show and Hide is enabled.
        tsmSecretMenu.Image = If(UnLocked.Value, My.Resources.Open, My.Resources.Close)
        tsmSecretMenuShow.Enabled = Not UnLocked.Value
        tsmSecretMenuHide.Enabled = UnLocked.Value

        ' The set of visible hidden items depends on UnLocked, so the whole menu must be rebuilt.
        LaunchMenuAllNew.Value = True

    End Sub

    ''' <summary>
    ''' Frees the native icon handles that Bitmap.GetHicon creates for each render.
    ''' </summary>
    <Runtime.InteropServices.DllImport("user32.dll")>
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Composes the tray icon from a cached base image plus overlays for rebuild, building, timer
    ''' progress and lock animation. The static fields persist between calls and are refreshed only
    ''' when renewal is True, so the first call must be a renewal.
    ''' </summary>
    Private Sub ChangeTaskTrayIcon(Optional ByVal renewal As Boolean = False)

        ' Index 0 paints hover progress and index 1 paints auto-close progress, in the colours
        ' from the settings.
        Static ProgressBrush(1) As SolidBrush

        Static IconImage As Bitmap
        Static TrayIconHandle As IntPtr
        Static RelocationRectangle As Rectangle
        Static BuildingRectangle, HoverRectangle As Rectangle

        If renewal Then
            With Setting.Manager.SystemSettings.TaskTray

                IconImage = Setting.SystemParameter.TaskTrayParameter.IconParameter.GetImage(.Icon.Type)
                ' For a 16x16 base image, BuildingRectangle becomes the 8x8 bottom-right corner
                ' (8,8,8,8), and HoverRectangle grows by 8 on each side to (-8,-8,32,32), so the
                ' clipped pie shows as a sweep across the whole icon.
                RelocationRectangle = Rectangle.Truncate(IconImage.GetBounds(GraphicsUnit.Pixel))
                BuildingRectangle = New Rectangle(0, 0, 8, 8)
                BuildingRectangle.Offset(RelocationRectangle.Right - BuildingRectangle.Width, RelocationRectangle.Bottom - BuildingRectangle.Height)
                HoverRectangle = RelocationRectangle
                HoverRectangle.Inflate(8, 8)

                ProgressBrush(0) = New SolidBrush(.HoverPopupper.ActiveColor.Color)
                ProgressBrush(1) = New SolidBrush(.AutoCloser.ActiveColor.Color)

            End With
        End If

        ' Drawing on a clone keeps the cached IconImage free of overlays from earlier calls.
        Using TrayImage As Bitmap = CType(IconImage.Clone, Bitmap)
            Using g As Graphics = Graphics.FromImage(TrayImage)
                ' The corner tile marks a pending rebuild, and the full tile marks a build in
                ' progress.
                If LaunchMenuAllNew.Value Then
                    g.FillRectangle(Assets.TileBrush.Unbuilded, BuildingRectangle)
                End If
                If LaunchMenuBuilding.Value Then
                    g.FillRectangle(Assets.TileBrush.Building, RelocationRectangle)
                End If

                Dim brush As SolidBrush
                Dim angle As Single
                ' Hover progress grows clockwise from the top, and close progress shrinks. With a
                ' Time of 1000 and 250 ms elapsed, the hover angle is 90 and the close angle is
                ' 270. Hover wins when both timers run.
                If HoverTime.IsRunning Then
                    brush = ProgressBrush(0)
                    angle = CSng(HoverTime.ElapsedMilliseconds / Setting.Manager.SystemSettings.TaskTray.HoverPopupper.Time * 360)
                ElseIf CloseTime.IsRunning Then
                    brush = ProgressBrush(1)
                    angle = CSng(360 - (CloseTime.ElapsedMilliseconds / Setting.Manager.SystemSettings.TaskTray.AutoCloser.Time * 360))
                Else
                    brush = Nothing
                End If
                If brush IsNot Nothing Then
                    g.FillPie(brush, HoverRectangle, -90, angle)
                End If

                ' During the lock animation, a half-transparent white veil dims the icon and the
                ' menu item image is drawn over it.
                If OpenCloseAnimation <> 0 Then
                    Using Veil As New SolidBrush(Color.FromArgb(128, Color.White))
                        g.FillRectangle(Veil, RelocationRectangle)
                    End Using
                    g.DrawImage(If(Math.Abs(OpenCloseAnimation) = 1, tsmSecretMenuHide, tsmSecretMenuShow).Image, RelocationRectangle)
                End If

            End Using
            ' Icon.FromHandle does not own the handle, so the one it replaces is destroyed here.
            Dim OldHandle As IntPtr = TrayIconHandle
            TrayIconHandle = TrayImage.GetHicon
            ntfTrayIcon.Icon = Icon.FromHandle(TrayIconHandle)
            ' The old handle is destroyed only after the tray icon has been switched to the new
            ' one.
            If OldHandle <> IntPtr.Zero Then DestroyIcon(OldHandle)
            ' Pumps messages so the new icon appears even when the caller then blocks, as
            ' SecretMenuAnimation does.
            My.Application.DoEvents()
            ' A clone is needed because TrayImage is disposed when the Using block ends.
            If IconClone Then PeculiarlyItem(0).Image = CType(TrayImage.Clone, Image)
        End Using

    End Sub

    ''' <returns>Bool存在チェック</returns>
    Public Function LaunchMenuExistenceCheck(directoryPath As String) As Boolean

        ' The result is True when the folder exists or could be created, and False only when
        ' creating it threw.
        Dim result As Boolean = True

        If Not IO.Directory.Exists(directoryPath) Then

            ' Here "NewLine" is two carriage returns, used as a blank line in the messages.
            Dim NewLine As String = New String(vbCr, 2)

            Try
                IO.Directory.CreateDirectory(directoryPath)

                Dim message As String = $"ランチメニュー登録フォルダ作成しました。{NewLine}{directoryPath}"

                ' Once the tray icon is showing, a balloon tip announces the new folder; before
                ' that, a message box is used.
                If ntfTrayIcon.Visible Then
                    ntfTrayIcon.ShowBalloonTip(10000, My.Application.Info.Title, message, ToolTipIcon.Info)
                Else
                    MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If


            Catch ex As Exception
                MessageBox.Show($"ランチメニュー登録フォルダの作成に、失敗しました。{NewLine}『{ex.Message}』{NewLine}{directoryPath}", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End Try

        End If

        Return result

    End Function

    Private Function SettingFileModifiedChecker() As Boolean
        ' True when either settings file has a different last write time from the one Setup
        ' recorded, which tells the setting console that the files changed.
        Return (SettingFileTimeStamp(0) <> IO.File.GetLastWriteTime(Setting.Manager.SystemSettingsFileName)) OrElse
               (SettingFileTimeStamp(1) <> IO.File.GetLastWriteTime(Setting.Manager.keySettingsFileName))
    End Function

    ''' <summary>
    ''' 設定の読込み
    ''' </summary>
    Private Sub Setup()

        '設定読み込み
        Dim Message As String = ""
        Try
            ' A non-empty returned message means the system settings are unusable and the program
            ' stops. An exception only warns and continues, because Message stays empty.
            Message = Setting.Manager.SettingsLoad(Setting.Manager.SystemSettingsFileName, Setting.Manager.SystemSettings)
        Catch ex As Exception
            MessageBox.Show($"設定の読み込み・復元中に例外が発生しました。{vbCrLf}規定値を使用して実行を継続するので、設定をやり直してください。{vbCrLf}{vbCrLf}{ex.Message}", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        If Message <> "" Then
            MessageBox.Show($"システム設定ファイルの記述に致命的な不整合があるため、起動を中止します。{Environment.NewLine()}下記の項目に関する設定値を、書き直してください。{Environment.NewLine}{Environment.NewLine()}{Message}", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' tsmExit closes the form, and Return skips the rest of the setup.
            tsmExit.PerformClick()
            Return
        End If

        ' The registry path is validated before any folder, watcher or menu uses it.
        Message = Setting.SystemParameter.LaunchMenuParameter.JustifyPathCheck(Setting.Manager.SystemSettings.LaunchMenu.RegistryPath)
        If Not String.IsNullOrEmpty(Message) Then
            MessageBox.Show(Me, $"{Message}{New String(vbCr, 2)}起動を中止します。", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            tsmExit.PerformClick()
            Return
        End If

        '設定読込み
        Try
            ' A failure to load the key settings is reported, but Setup continues.
            Setting.Manager.SettingsLoad(Setting.Manager.keySettingsFileName, Setting.Manager.KeySettings)
        Catch ex As Exception
            MessageBox.Show($"鍵の読み込み・復元中に例外が発生しました。{vbCrLf}解除された状態になるので、早急に設定をやり直してください。{vbCrLf}{vbCrLf}{ex.Message}", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        '上書き検出の為のタイムスタンプ
        SettingFileTimeStamp(0) = IO.File.GetLastWriteTime(Setting.Manager.SystemSettingsFileName)
        SettingFileTimeStamp(1) = IO.File.GetLastWriteTime(Setting.Manager.keySettingsFileName)

        With Setting.Manager.SystemSettings
            With .TaskTray
                ' The TimeKeeper intervals come from the AdjustStep settings.
                HoverTime.Interval = .HoverPopupper.AdjustStep
                CloseTime.Interval = .AutoCloser.AdjustStep
            End With

            With .LaunchMenu
                ' Creates the registry folder if it is missing. The result is not used here,
                ' because LaunchMenuRootBuild checks the folder again.
                LaunchMenuExistenceCheck(.RegistryPath)

                ' The path in the system menu's Tag is read through Owner.Tag by
                ' OpenRegistryDirectory_Click when tsmRegistryFolder is chosen.
                ctxSystemMenu.Tag = .RegistryPath
                ' LaunchMenuModify strips this prefix from event paths to find the menu layer.
                fswRegistryItemWatcher.Path = .RegistryPath

                ' The watchdog interval for a popup that never opens; see tmrPopupChecker_Tick.
                tmrPopupChecker.Interval = .Popup.PopupCheckTime
                With .Classify
                    If .ColorCoded Then
                        ' Index 0 colours directory items and index 1 colours file items; without
                        ' colour coding both use the menu colour.
                        ItemBackColor(0) = .DirectoryItemColor.Color
                        ItemBackColor(1) = .FileItemColor.Color
                    Else
                        ItemBackColor(0) = SystemColors.Menu
                        ItemBackColor(1) = SystemColors.Menu
                    End If
                End With
            End With

            ' Showing the secret menu item is a setting, independent of the lock state.
            tsmSecretMenu.Visible = .SecretMenu.MenuItemVisible
        End With

        With Setting.Manager.SystemSettings.LaunchMenu
            ' Reuses the existing launch menu strip and only sets its icon scale and its Tag, the
            ' root path.
            NewMenuStrip(.RegistryPath, ctxLaunchMenu)
        End With

        ' The tray tooltip uses the long nickname.
        ntfTrayIcon.Text = Me.NickName()

        'シンボルチェック
        LaunchMenuAllNew.Value = True   'LaunchMenuAllNew_Change発生
        UnLocked.Value = False        '状況チェック(UnLocked_Change発生)

    End Sub

    ''' <summary>
    ''' A non-blank configured title is returned as it is. An empty or null title derives the name
    ''' from the application title, and a whitespace-only title uses the icon type's name with a
    ''' fixed suffix.
    ''' </summary>
    Private Function NickName(Optional [short] As Boolean = False) As String

        With Setting.Manager.SystemSettings.TaskTray.Icon

            ' IsNullOrWhiteSpace catches null, empty and blank titles, and the IsNullOrEmpty test
            ' inside it separates a whitespace-only title, such as a single space, which takes the
            ' banner branch.
            If String.IsNullOrWhiteSpace(.Title) Then

                ' The pattern matches only the text between 『 and 』, without the brackets. For
                ' "X『Y』Z" the short name is "Y", and Replace swaps "Y" for the banner while
                ' keeping the brackets.
                Dim r As New Regex("(?<=『).*?(?=』)")

                If String.IsNullOrEmpty(.Title) Then
                    Return If([short],
                              r.Match(My.Application.Info.Title).Value,
                              lblTitle.Text)

                Else
                    Dim banner As String = Setting.SystemParameter.TaskTrayParameter.IconParameter.GetName(.Type) & "饂飩"

                    Return If([short],
                              banner,
                              r.Replace(lblTitle.Text, banner))

                End If

            Else
                Return .Title

            End If
        End With

    End Function


    ''' <summary>
    ''' Maps a file event to the menu and marks the deepest affected directory item as unbuilt, so
    ''' that it rebuilds when next opened. With root C:\R and event C:\R\A\B\x.txt, the segments are
    ''' A and B. A change directly in the root has no segments and forces a silent full rebuild, and
    ''' a segment with no menu item forces a full rebuild with an error.
    ''' </summary>
    Private Sub LaunchMenuModify(ByVal path As String)

        ' The menu is closed first, since items in it may be replaced.
        If ctxLaunchMenu.Visible Then ctxLaunchMenu.Close()
        ' A full rebuild is already pending, so a partial update is pointless.
        If LaunchMenuAllNew.Value Then Return

        Dim NotFound As Boolean = False
        Dim target As ContextMenuStripEx = ctxLaunchMenu
        Dim targetItem As ToolStripMenuItem = Nothing

        '…本来であれば最後のてっぺんから順に見るのが良いが実行タイミングの兼ね合い上後半は実用上省略可。
        For Each element As String In IO.Path.GetDirectoryName(path).Replace(fswRegistryItemWatcher.Path, "").Split({IO.Path.DirectorySeparatorChar}, StringSplitOptions.RemoveEmptyEntries)
            ' Finds the item by key; directory items use the folder name as Name, and a missing
            ' key gives Nothing.
            targetItem = CType(target.Items(element), ToolStripMenuItem)
            If targetItem Is Nothing Then NotFound = True : Exit For

            target = CType(targetItem.DropDown, ContextMenuStripEx)
            ' The walk stops in a layer that was never built, because building it later will read
            ' the folder as it is then.
            If target.Items(0).Tag = "!Unbuilded!" Then Exit Sub

        Next

        If targetItem Is Nothing Then
            LaunchMenuAllNew.Value = True
            If NotFound Then MessageBox.Show($"変更箇所をランチメニューから検出できませんでした。{Environment.NewLine()}ランチメニュー登録フォルダとランチメニューの構成に齟齬がないか確認してください。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            ' Only the marker is added; the stale items stay until
            ' MenuDirectoryItem_DropDownOpening sees the marker and LaunchMenuLayerBuild clears
            ' the layer.
            SetUnreachedTag(targetItem)
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub StartupRegistry()

        ' Stops early when the Startup folder is missing or the shortcut already exists.
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(StartupShortCutPath)) Then
            MessageBox.Show($"スタートアップのフォルダがありません。{Environment.NewLine()}設定をやり直してみるか、Windowsの設定を見直してください。{Environment.NewLine}{Environment.NewLine()}{IO.Path.GetDirectoryName(StartupShortCutPath)}", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return

        ElseIf IO.File.Exists(StartupShortCutPath) Then
            MessageBox.Show("既にスタートアップに存在しています。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        End If

        Try
            ' The shortcut is created through the late-bound WScript.Shell COM object; Save writes
            ' the .lnk file.
            With CreateObject("WScript.Shell").CreateShortcut(StartupShortCutPath)
                .TargetPath = Application.ExecutablePath
                .WorkingDirectory = Application.StartupPath
                .Description = My.Application.Info.Description
                .Save()
            End With

        Catch ex As Exception
            MessageBox.Show("スタートアップへの登録に失敗しました。" & Environment.NewLine() & Environment.NewLine & ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub StartupDelete()

        If Not IO.File.Exists(StartupShortCutPath) Then
            MessageBox.Show("既にスタートアップに存在していません。", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            Try
                ' The shortcut is deleted permanently rather than moved to the recycle bin, and
                ' only error dialogs are shown.
                My.Computer.FileSystem.DeleteFile(StartupShortCutPath, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.DeletePermanently)

            Catch ex As Exception
                MessageBox.Show("スタートアップからの削除に失敗しました。" & Environment.NewLine() & Environment.NewLine & ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Function DocumentOpen(ByVal name As String) As Boolean
        Try
            ' Opens the path through the shell. The result marks the link visited, and failure
            ' shows the path and the error.
            Process.Start(name)

            Return True

        Catch ex As Exception
            Dim separator As String = Environment.NewLine & Environment.NewLine
            MessageBox.Show("指定先の展開に失敗しました。" & separator & name & separator & ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return False

        End Try

    End Function

    '----------------------------------------------------------------------------------------------------

    Private Sub LaunchMenuRootBuild()

        ' Clearing the flag first lets LaunchMenuAllNew_Changed repaint the icon without the
        ' pending-rebuild corner.
        LaunchMenuAllNew.Value = False

        With Me.ctxLaunchMenu
            ' Clear removes everything, and the persistent close item and separator are added back
            ' at the top.
            .Items.Clear()

#Disable Warning IDE0002 ' メンバー アクセスは単純化できます
            ' Drops the tray image that IconClone may have copied onto the close item.
            PeculiarlyItem(0).Image = Nothing
#Enable Warning IDE0002 ' メンバー アクセスは単純化できます
            ' The close item and its separator are shown only with the HandClose setting.
            PeculiarlyItem(0).Visible = Setting.Manager.SystemSettings.LaunchMenu.HandClose
            PeculiarlyItem(1).Visible = PeculiarlyItem(0).Visible
            .Items.AddRange(PeculiarlyItem)

            ' Tag holds the root path set by NewMenuStrip in Setup. On success the items and the
            ' operation entries are added, and the watcher is enabled; otherwise a single error
            ' item opens the setting console.
            If Me.LaunchMenuExistenceCheck(CStr(.Tag)) Then
                'ランチメニュー項目の追加
                LaunchMenuItemAppend(.Items, CStr(.Tag), 0)

                OperationItemAppend(.Items, True)
                ' The watcher is enabled only after a complete build, which keeps it off whenever
                ' LaunchMenuAllNew is set.
                fswRegistryItemWatcher.EnableRaisingEvents = True
            Else
                My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Exclamation)
                .Items.Add(New ToolStripMenuItem("（ランチメニュー登録フォルダ所在不明）", GetJustIconImage(SystemIcons.Error), AddressOf tsmSetting_Click) With {
                           .ToolTipText = "設定を見直してください。"
                })
            End If
        End With
    End Sub

    ''' <summary>
    ''' ランチメニューアイテムを生成
    ''' </summary>
    ''' <param name="parentItem">附着先の親メニューアイテム</param>
    Private Sub LaunchMenuLayerBuild(ByVal parentItem As ToolStripMenuItem, ByVal depthCounter As Integer)

        ' Builds one layer below parentItem. Called with depth 0 from
        ' MenuDirectoryItem_DropDownOpening, so eager depth counts again from the opened layer.
        With parentItem.DropDown

            .Items.Clear()
            ' Resets the italic marker style before the rebuild.
            parentItem.Font = New Font(parentItem.Font, FontStyle.Regular)

            ' The layer's Tag is the folder path set by NewMenuStrip. Clear also removes the
            ' marker, and the italic unbuilt style goes with it.
            If IO.Directory.Exists(CStr(.Tag)) Then
                LaunchMenuItemAppend(.Items, CStr(.Tag), depthCounter)
                OperationItemAppend(.Items, False)

            Else
                My.Computer.Audio.PlaySystemSound(Media.SystemSounds.Exclamation)
                ' A vanished folder strikes out its parent item, and the only entry in the layer
                ' flags a full rebuild.
                parentItem.Font = New Font(parentItem.Font, FontStyle.Strikeout)
                .Items.Add(New ToolStripMenuItem("（登録フォルダ消失）", GetJustIconImage(SystemIcons.Error), AddressOf tsmReBuild_Click) With {
                           .ToolTipText = $"登録フォルダの状態を確認後、{Environment.NewLine}ランチメニューを再構築してください。"
                })
            End If

        End With
    End Sub

    ''' <summary>
    ''' In this template, {0} is the newline and {1} is the exception message.
    ''' </summary>
    Private Const BUILDING_ERROR_MESSAGE As String = "ランチメニューの構築中に例外が発生したため、中断しました。{0}原因に対処後、システムメニューの[再構築]を選択後、ランチメニューを開き直してください。{0}※構築中は、ランチメニュー登録フォルダを操作しないでください。{0}{0}『{1}』"

    ''' <summary>
    ''' Index 0 is for directories and index 1 for files; Setup fills both.
    ''' </summary>
    Private ReadOnly ItemBackColor(1) As Color
    ''' <summary>
    ''' A single 1x1 bitmap shared by every directory item as its image.
    ''' </summary>
    Private ReadOnly DirectoryImage As New Bitmap(1, 1)
    ''' <summary>
    ''' The close item and its separator are created once and re-added on each root rebuild. When
    ''' IconClone is set, ChangeTaskTrayIcon gives the close item the tray image.
    ''' </summary>
    Private ReadOnly PeculiarlyItem() As ToolStripItem = {
        New ToolStripMenuItem(String.Format("{0}(&C)", My.Resources.CloseItem)) With {
            .ToolTipText = "ランチメニューを閉じます。"
        },
        New ToolStripSeparator
    }
    ''' <summary>
    ''' The button last pressed on a file item, read by MenuFileItem_Click, since Click carries no
    ''' button.
    ''' </summary>
    Private PushedButton As MouseButtons = MouseButtons.None

    ''' <summary>
    ''' ランチメニュー（サブフォルダ、ファイルアイコン）をセット
    ''' </summary>
    ''' <param name="target">附着先のメニュー</param>
    ''' <param name="path">対象フォルダフルパス</param>
    Private Sub LaunchMenuItemAppend(ByVal target As ToolStripItemCollection, ByVal path As String, ByVal depthCounter As Integer)

        ' Any exception aborts the rest of the layer with a message; items already added stay.
        Try
            With GetContents(path)
                ' The count is taken before hidden and system filtering, so a folder whose entries
                ' are all filtered out yields no items rather than the empty marker. A truly empty
                ' folder gets an item that opens the folder.
                If .Item1.Length + .Item2.Length > 0 Then
                    For Each dir As IO.DirectoryInfo In .Item1
                        Dim item As ToolStripMenuItem = NewDirectoryItem(dir)
                        If item Is Nothing Then Continue For

                        target.Add(item)
                        ' Eager recursion stops at the Depth setting. With Depth 1, the root's
                        ' subfolder layers are built at depth 1, and their own subfolders keep the
                        ' unbuilt marker.
                        If depthCounter < Setting.Manager.SystemSettings.LaunchMenu.MenuBuild.Depth Then
                            LaunchMenuLayerBuild(item, depthCounter + 1)
                        End If
                    Next

                    ' Files always follow directories in a layer.
                    For Each file As IO.FileInfo In .Item2
                        Dim item As ToolStripMenuItem = NewFileItem(file)
                        If item Is Nothing Then Continue For

                        target.Add(item)
                    Next

                Else
                    target.Add(New ToolStripMenuItem("（空）", GetJustIconImage(SystemIcons.Information), AddressOf OpenRegistryDirectory_Click) With {
                               .ToolTipText = "何も登録されていません。"
                    })
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(String.Format(BUILDING_ERROR_MESSAGE, Environment.NewLine, ex.Message), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Lists one folder and sorts directories and files separately with the comparer chosen by
    ''' Sort.Order; unknown orders fall back to DictionaryComparer, and Reverse flips both arrays.
    ''' </summary>
    Private Function GetContents(ByVal path As String) As (IO.DirectoryInfo(), IO.FileInfo())

        Dim info As New IO.DirectoryInfo(path)
        Dim dirList() As IO.DirectoryInfo = info.GetDirectories
        Dim fileList() As IO.FileInfo = info.GetFiles

        '並替え分類
        Select Case Setting.Manager.SystemSettings.LaunchMenu.Sort.Order
            Case Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes.Natural
                Array.Sort(Of IO.DirectoryInfo)(dirList, New LaunchTime.SortComparers.NaturalComparer)
                Array.Sort(Of IO.FileInfo)(fileList, New LaunchTime.SortComparers.NaturalComparer)

            Case Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes.CreationTime
                Array.Sort(Of IO.DirectoryInfo)(dirList, New LaunchTime.SortComparers.CreationTimeComparer)
                Array.Sort(Of IO.FileInfo)(fileList, New LaunchTime.SortComparers.CreationTimeComparer)

            Case Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes.LastWriteTime
                Array.Sort(Of IO.DirectoryInfo)(dirList, New LaunchTime.SortComparers.LastWriteTimeComparer)
                Array.Sort(Of IO.FileInfo)(fileList, New LaunchTime.SortComparers.LastWriteTimeComparer)

            Case Else
                Array.Sort(Of IO.DirectoryInfo)(dirList, New LaunchTime.SortComparers.DictionaryComparer)
                Array.Sort(Of IO.FileInfo)(fileList, New LaunchTime.SortComparers.DictionaryComparer)

        End Select

        '並替え方向
        If Setting.Manager.SystemSettings.LaunchMenu.Sort.Direction = Setting.SystemParameter.LaunchMenuParameter.SortParameter.Directions.Reverse Then
            Array.Reverse(dirList)
            Array.Reverse(fileList)
        End If

        Return (dirList, fileList)

    End Function

    ''' <summary>
    ''' ランチメニュー操作アイテムをセット
    ''' </summary>
    ''' <param name="target">附着先のメニュー</param>
    ''' <param name="root"><c>True</c>...ルートメニューである</param>
    Private Sub OperationItemAppend(ByVal target As ToolStripItemCollection, ByVal root As Boolean)
        ' Adds the batch run (F5) and open-folder (F4) entries after a separator that shows only
        ' when either entry is enabled. Both handlers act on their Owner strip, so each layer runs
        ' or opens its own folder.
        target.AddRange(New ToolStripItem() {
                            New ToolStripSeparator With {.Visible = Setting.Manager.SystemSettings.LaunchMenu.SubDirectoryOpener OrElse
                                                         Setting.Manager.SystemSettings.LaunchMenu.BatchRun
                            },
                            New ToolStripMenuItem(String.Format("{0}(&B)", My.Resources.BatchRunItem), Nothing, AddressOf BatchRun_Click) With {
                                .Visible = Setting.Manager.SystemSettings.LaunchMenu.BatchRun,
                                .ToolTipText = "この層に登録されている実行アイテムを全て実行します。",
                                .ShortcutKeys = Keys.F5
                            },
                            New ToolStripMenuItem(String.Format("{0}(&O)", My.Resources.OpenRegistryDirectoryItem), Nothing, AddressOf OpenRegistryDirectory_Click) With {
                                .Visible = Setting.Manager.SystemSettings.LaunchMenu.SubDirectoryOpener,
                                .ToolTipText = If(root, "ランチメニュー", "この層に対応する") & "登録フォルダを開きます。",
                                .ShortcutKeys = Keys.F4
                            }
                            }
                       )

    End Sub

    ''' <summary>
    ''' The Tag carries the folder path that LaunchMenuLayerBuild, LaunchMenuRootBuild and
    ''' OpenRegistryDirectory_Click read. A new strip is created only when none is passed.
    ''' </summary>
    Private Function NewMenuStrip(ByVal directory As String, Optional ByVal strip As ContextMenuStripEx = Nothing) As ContextMenuStripEx

        If strip Is Nothing Then
            strip = New ContextMenuStripEx
        End If

        strip.ImageScalingSize = New Size(Setting.Manager.SystemSettings.LaunchMenu.IconImageScale, Setting.Manager.SystemSettings.LaunchMenu.IconImageScale)
        strip.Tag = directory

        Return strip

    End Function

    '----------------------------------------------------------------------------------------------------

    Private Function NewDirectoryItem(ByVal item As IO.DirectoryInfo) As ToolStripMenuItem

        Dim DirItem As ToolStripMenuItem = Nothing

        ' An entry that is hidden but not system shows only while unlocked. Hidden-and-system
        ' entries never show, and non-hidden entries always show.
        If ((item.Attributes And IO.FileAttributes.System) <> IO.FileAttributes.System AndAlso UnLocked.Value) OrElse
           (item.Attributes And IO.FileAttributes.Hidden) <> IO.FileAttributes.Hidden Then

            ' Name is the lookup key for LaunchMenuModify, and the drop-down strip carries the
            ' subfolder path.
            DirItem = New ToolStripMenuItem(item.Name, DirectoryImage) With {
                .Name = item.Name,
                .BackColor = ItemBackColor(0),
                .DropDown = NewMenuStrip(item.FullName)
                }
            ' Every new directory item starts unbuilt, so its layer is built when first opened
            ' unless eager recursion builds it earlier.
            SetUnreachedTag(DirItem)

            ' These handlers stop auto-close on key presses, push and pop the layer's bounds for
            ' the close checker, and trigger the lazy build.
            AddHandler DirItem.DropDown.PreviewKeyDown, AddressOf ctxLaunchMenu_PreviewKeyDown
            AddHandler DirItem.DropDown.Opened, AddressOf MenuDirectoryItem_Opened
            AddHandler DirItem.DropDown.Closed, AddressOf MenuDirectoryItem_Closed
            AddHandler DirItem.DropDownOpening, AddressOf MenuDirectoryItem_DropDownOpening
            AddHandler DirItem.DropDownOpened, AddressOf MenuDirectoryItem_DropDownOpened

        End If

        Return DirItem

    End Function

    Private Function NewFileItem(ByVal item As IO.FileInfo) As ToolStripMenuItem

        Dim FileItem As ToolStripMenuItem = Nothing

        If ((item.Attributes And IO.FileAttributes.System) <> IO.FileAttributes.System AndAlso UnLocked.Value) OrElse
           (item.Attributes And IO.FileAttributes.Hidden) <> IO.FileAttributes.Hidden Then

            ' The extension is hidden unless ShowExtension is set; the Tag keeps the full path
            ' either way.
            Dim ItemName As String = If(Setting.Manager.SystemSettings.LaunchMenu.ShowExtension, item.Name, IO.Path.GetFileNameWithoutExtension(item.Name))
            Dim FileIcon As Bitmap
            ' The extracted icon is disposed as soon as it has been copied into a bitmap of the
            ' menu's size.
            Using AssociatedIcon As Icon = Icon.ExtractAssociatedIcon(item.FullName)
                FileIcon = GetJustIconImage(AssociatedIcon)
            End Using

            FileItem = New ToolStripMenuItem(ItemName, FileIcon, AddressOf MenuFileItem_Click) With {
                .Tag = item.FullName,
                .BackColor = ItemBackColor(1)
            }
            ' MouseDown records the button for MenuFileItem_Click, and MouseUp turns middle and
            ' X-button releases into clicks.
            AddHandler FileItem.MouseDown, AddressOf MenuItem_MouseDown
            AddHandler FileItem.MouseUp, AddressOf MenuItem_MouseUp

        End If

        Return FileItem

    End Function

    ''' <summary>
    ''' Returns the icon at the menu scale. A matching size or the Default interpolation keeps
    ''' ToBitmap as it is; otherwise the icon is redrawn with the configured interpolation, so a
    ''' 32x32 icon at scale 16 becomes a 16x16 bitmap.
    ''' </summary>
    Private Function GetJustIconImage(ByVal source As Icon) As Bitmap

        Dim result As Bitmap
        Dim scale As Byte = Setting.Manager.SystemSettings.LaunchMenu.IconImageScale

        If (source.Height = scale AndAlso source.Width = scale) OrElse
            Setting.Manager.SystemSettings.LaunchMenu.InterpolationMode = Drawing2D.InterpolationMode.Default Then

            result = source.ToBitmap

        Else
            Dim image As New Bitmap(scale, scale)
            Using g As Graphics = Graphics.FromImage(image)
                g.InterpolationMode = Setting.Manager.SystemSettings.LaunchMenu.InterpolationMode
                g.DrawIcon(source, New Rectangle(0, 0, scale, scale))
            End Using

            result = image
        End If

        Return result

    End Function

    ''' <summary>
    ''' Italic text plus a disabled first item tagged "!Unbuilded!" marks a layer to be built on
    ''' opening; MenuDirectoryItem_DropDownOpening and LaunchMenuModify test that tag.
    ''' </summary>
    Private Sub SetUnreachedTag(ByVal dirItem As ToolStripMenuItem)
        dirItem.Font = New Font(dirItem.Font, FontStyle.Italic)

        dirItem.DropDown.Items.Insert(0, New ToolStripMenuItem("（未構築）", SystemIcons.Warning.ToBitmap) With {
                                       .Enabled = False,
                                       .Tag = "!Unbuilded!",
                                       .ToolTipText = "他を構築していませんか？" & Environment.NewLine & "終了を待って、選択し直してください。"
                                   })
    End Sub

    '====================================================================================================
    'ドロップダウン表示動作

    ''' <summary>
    ''' ホバリングモードの経過時間を司る
    ''' <para>自身が停止すると、作動目安</para>
    ''' </summary>
    Private WithEvents HoverTime As New TimeKeeper

    ''' <summary>
    ''' 自動的に閉じるための経過時間計測を司る
    ''' <para>自身が動作すると、作動中</para>
    ''' </summary>
    Private WithEvents CloseTime As New TimeKeeper

    '----------------------------------------------------------------------------------------------------

    Private Sub ntfTrayIcon_MouseUp(sender As Object, e As MouseEventArgs) Handles ntfTrayIcon.MouseUp
        ' Clicks are ignored while a layer is being built.
        If LaunchMenuBuilding.Value Then Return
        Dim mb As MouseButtons = e.Button

        ' Ctrl with the left button is treated as the middle button, the lock toggle.
        If (Control.ModifierKeys And Keys.Control) AndAlso mb = MouseButtons.Left Then mb = MouseButtons.Middle

        Select Case mb
            Case MouseButtons.Left  'Click
                ' The left button opens the launch menu in the click popup way; the right button
                ' shows whichever ContextMenuStrip the NotifyIcon currently holds.
                PopupLaunchMenu(False, Setting.Manager.SystemSettings.LaunchMenu.Popup.Click)

            Case MouseButtons.Middle
                ' Stops any hover countdown so that the menu does not open during the lock
                ' animation.
                HoverTime.Stop() '効果的かどうかは分からないけど治癒。

                If UnLocked.Value Then
                    tsmSecretMenuHide.PerformClick()
                Else
                    tsmSecretMenuShow.PerformClick()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' The last screen position seen over the tray icon, and the anchor for popups. Point.Empty
    ''' means no move has been seen yet.
    ''' </summary>
    Private HoveringPoint As Point = Nothing

    '----------------------------------------------------------------------------------------------------

    Private Sub ntfTrayIcon_MouseMove(sender As Object, e As MouseEventArgs) Handles ntfTrayIcon.MouseMove
        'e.X,e.Yが最初のホバリングを検出しないのかマウスポインターの座標
        '狙ったのは、タスクトレイアイコンの上にいるとき

        If HoveringPoint <> Control.MousePosition Then
            ' With FirstEventIgnore, the first move after startup, while HoveringPoint is still
            ' empty, only records the position.
            Dim Ignore As Boolean = (Setting.Manager.SystemSettings.TaskTray.FirstEventIgnore AndAlso HoveringPoint = Point.Empty)

            HoveringPoint = Control.MousePosition
            ' A hover countdown starts only when no menu is open, nothing is building, and hover
            ' popup is enabled; a countdown already running is left going.
            If Not (LaunchMenuBuilding.Value OrElse
                    ctxLaunchMenu.Visible OrElse
                    ctxSystemMenu.Visible OrElse
                    Ignore) Then
                'ホバーで開く
                If Setting.Manager.SystemSettings.TaskTray.HoverPopupper.Enabled = False Then Return

                If Not HoverTime.IsRunning Then
                    HoverTime.Start()
                End If

            End If

        End If

    End Sub

    Private Sub HoveringTime_Periodically(sender As Object, e As EventArgs) Handles HoverTime.Periodically
#Disable Warning IDE0002 ' メンバー アクセスは単純化できます
        ' The tray icon raises MouseMove only while the cursor is over it, so a position differing
        ' from HoveringPoint means the cursor left, and the countdown stops.
        If HoveringPoint = Cursor.Position Then
            ' A pressed button cancels the hover. Otherwise the progress pie is redrawn, and the
            ' menu opens once the configured time has elapsed.
            If Control.MouseButtons = MouseButtons.None Then
                ChangeTaskTrayIcon()

                If HoverTime.ElapsedMilliseconds >= Setting.Manager.SystemSettings.TaskTray.HoverPopupper.Time Then
                    PopupLaunchMenu(True, Setting.Manager.SystemSettings.LaunchMenu.Popup.Hover)
                End If

            Else
                HoverTime.Stop()

            End If
        Else
            HoverTime.Stop()
        End If
#Enable Warning IDE0002 ' メンバー アクセスは単純化できます

    End Sub

    Private Sub CloseTime_Periodically(sender As Object, e As EventArgs) Handles CloseTime.Periodically
        ' Redraws the shrinking close pie, and closes the launch menu once AutoCloser.Time has
        ' elapsed.
        ChangeTaskTrayIcon()

        If CloseTime.ElapsedMilliseconds >= Setting.Manager.SystemSettings.TaskTray.AutoCloser.Time Then
            Me.ctxLaunchMenu.Close()
        End If

    End Sub

    Private Sub TimeKeeper_ActuationChanged(ByVal sender As Object) Handles HoverTime.ActuationChanged, CloseTime.ActuationChanged
        ' Adds or removes the progress pie whenever either timer starts or stops.
        ChangeTaskTrayIcon()
    End Sub

    '====================================================================================================

    Private Sub tmrPopupChecker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrPopupChecker.Tick

        ' Watchdog started by PopupLaunchMenu and stopped by ctxLaunchMenu_Opened. A tick means
        ' the menu never opened, so the building flag and the system menu are restored before a
        ' retry is offered.
        tmrPopupChecker.Stop()
        LaunchMenuBuilding.Value = False
        ntfTrayIcon.ContextMenuStrip = Me.ctxSystemMenu

        If MessageBox.Show("ランチメニューの展開が、何らかの要因により阻害された可能性があります。", My.Application.Info.Title, MessageBoxButtons.RetryCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Retry Then
            PopupLaunchMenu(False, Setting.Manager.SystemSettings.LaunchMenu.Popup.Retry)
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub tmrCloserChecker_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrCloserChecker.Tick

        ' Tests the cursor against the recorded layer bounds, newest first, and stops at the first
        ' hit.
        Dim InMouseCursor As Boolean = False
#Disable Warning IDE0002 ' メンバー アクセスは単純化できます
        For i As Integer = MenuBounds.Count - 1 To 0 Step -1
            InMouseCursor = MenuBounds(i).Contains(Cursor.Position)
            If InMouseCursor Then Exit For
        Next
#Enable Warning IDE0002 ' メンバー アクセスは単純化できます

        ' The timer is toggled only when its state disagrees with the cursor: a running countdown
        ' stops when the cursor is inside, and a stopped one starts when it is outside.
        If CloseTime.IsRunning = InMouseCursor Then
            If CloseTime.IsRunning Then
                CloseTime.Stop()
            Else
                CloseTime.Start()
            End If

        End If

    End Sub

    Private Sub ctxLaunchMenu_Opened(ByVal sender As Object, ByVal e As EventArgs) Handles ctxLaunchMenu.Opened
        ' The menu did open, so the watchdog and the building flag are cleared.
        tmrPopupChecker.Stop()
        LaunchMenuBuilding.Value = False
        ' Auto-close applies only to menus opened by hover, and only when enabled; the root
        ' strip's bounds go first into MenuBounds.
        If Setting.Manager.SystemSettings.TaskTray.AutoCloser.Enabled AndAlso HoverPopup Then
            GetMenuBounds(CType(sender, ContextMenuStrip))
            tmrCloserChecker.Start()
        End If

    End Sub

    '----------------------------------------------------------------------------------------------------

    Private Sub ctxLaunchMenu_Closed(sender As Object, e As ToolStripDropDownClosedEventArgs) Handles ctxLaunchMenu.Closed
        ' Closing ends auto-close and empties the bounds stack, and right clicks show the system
        ' menu again.
        StopAutoCloser()
        MenuBounds.Clear()

        ntfTrayIcon.ContextMenuStrip = Me.ctxSystemMenu

    End Sub

    Private Sub ctxLaunchMenu_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles ctxLaunchMenu.PreviewKeyDown
        ' Any key press in a layer stops auto-close, so keyboard navigation keeps the menu open.
        StopAutoCloser()

    End Sub

    Private Sub MenuDirectoryItem_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs)
        ' Only one layer builds at a time.
        If LaunchMenuBuilding.Value Then Return

        Dim dirItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        Dim tagItem As ToolStripItem = dirItem.DropDown.Items(0)
        ' Retagging to "!Building!" keeps a second opening from rebuilding the same layer. The
        ' building flag puts a tile on the tray icon, and Invalidate with DoEvents repaints before
        ' the synchronous build.
        If tagItem.Tag = "!Unbuilded!" Then
            tagItem.Tag = "!Building!"
            LaunchMenuBuilding.Value = True
            dirItem.Invalidate()
            My.Application.DoEvents()
            LaunchMenuLayerBuild(dirItem, 0)
        End If

    End Sub

    Private Sub MenuDirectoryItem_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs)
        ' Only an opening that started a build clears the flag and restores the regular font.
        If LaunchMenuBuilding.Value Then
            Dim dirItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            LaunchMenuBuilding.Value = False
            dirItem.Font = New Font(dirItem.Font, FontStyle.Regular)
        End If
    End Sub

    Private Sub MenuDirectoryItem_Opened(sender As Object, e As EventArgs)
        ' MenuBounds is a stack, pushed when a nested layer opens and popped when it closes, which
        ' assumes layers close in reverse order; it is kept only while the close checker runs.
        If tmrCloserChecker.Enabled Then
            GetMenuBounds(DirectCast(sender, ContextMenuStrip))
        End If
    End Sub

    Private Sub MenuDirectoryItem_Closed(sender As Object, e As EventArgs)
        If tmrCloserChecker.Enabled Then
            MenuBounds.RemoveAt(MenuBounds.Count - 1)
        End If
    End Sub

    Private Sub PopupLaunchMenu(ByVal cause As Boolean, ByVal way As Setting.SystemParameter.LaunchMenuParameter.PopupParameter.WayType)

        ' cause is True for a hover popup; it is stored in HoverPopup to decide on auto-close.
        HoverTime.Stop()

        ' A vanished registry folder forces a full rebuild, which then shows the missing-folder
        ' item.
        If Not IO.Directory.Exists(Setting.Manager.SystemSettings.LaunchMenu.RegistryPath) Then LaunchMenuAllNew.Value = True

        If LaunchMenuAllNew.Value Then
            LaunchMenuBuilding.Value = True
            LaunchMenuRootBuild()
        End If

        ' The launch menu becomes the NotifyIcon's strip, so that both the System and Simulate
        ' ways open it; ctxLaunchMenu_Closed restores the system menu.
        ntfTrayIcon.ContextMenuStrip = ctxLaunchMenu

        HoverPopup = cause

        ' The watchdog must be running before the show request so that a popup which fails to open
        ' is caught.
        tmrPopupChecker.Start()
        Select Case way
            Case Setting.SystemParameter.LaunchMenuParameter.PopupParameter.WayType.System
                ' Invokes the NotifyIcon's non-public ShowContextMenu through reflection, showing
                ' the assigned strip as a right click would.
                ntfTrayIcon.GetType().GetMethod("ShowContextMenu", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ntfTrayIcon, New Object() {})

            Case Setting.SystemParameter.LaunchMenuParameter.PopupParameter.WayType.Simulate
                ' The offset from the current cursor back to HoveringPoint: a hover at (1800,1050)
                ' with the cursor now at (1790,1040) gives (10,10).
                Dim movement As Point = HoveringPoint - CType(Cursor.Position, Size)
                SendInputter.Send({SendInputter.MakeInputSet(SendInputter.MouseEvents.CursolMove, movement.X, movement.Y, 0),
                               SendInputter.MakeInputSet(SendInputter.MouseEvents.ButtonRightDown, 0, 0, 0),
                               SendInputter.MakeInputSet(SendInputter.MouseEvents.ButtonRightUp, 0, 0, 0)
                              })

            Case Else
                ' Otherwise the strip is shown directly at the last hover position.
                ctxLaunchMenu.Show(HoveringPoint)

        End Select

    End Sub

    '----------------------------------------------------------------------------------------------------
    ' 自動で閉じるシステム
    '

    ''' <summary>
    ''' 自動的に閉じるシステムの発動状況
    ''' </summary>
    Private HoverPopup As Boolean = False

    ''' <summary>
    ''' 自動的に閉じるためのマウスカーソル範囲を司る
    ''' </summary>
    Private ReadOnly MenuBounds As New List(Of Rectangle)

    '----------------------------------------------------------------------------------------------------

    Private Sub GetMenuBounds(ByVal target As ContextMenuStrip)
        ' Records the layer's client area in screen coordinates, the same space as
        ' Cursor.Position.
        MenuBounds.Add(target.RectangleToScreen(target.ClientRectangle))
    End Sub

    Private Sub StopAutoCloser()
        ' Stops both the cursor checker and the countdown.
        tmrCloserChecker.Stop()
        CloseTime.Stop()
    End Sub

    '====================================================================================================
    '実行アイテム処理

    Private Sub MenuItem_MouseDown(sender As Object, e As MouseEventArgs)
        ' Saved for MenuFileItem_Click, since Click carries no button information.
        PushedButton = e.Button
    End Sub

    Private Sub MenuItem_MouseUp(sender As Object, e As MouseEventArgs)
        ' The MouseButtons values above Right are Middle, XButton1 and XButton2; their releases
        ' are turned into clicks here.
        If e.Button > MouseButtons.Right Then
            CType(sender, ToolStripMenuItem).PerformClick()
        End If
    End Sub

    Private Sub MenuFileItem_Click(sender As Object, e As EventArgs)
        Dim FileName As String = CStr(CType(sender, ToolStripMenuItem).Tag)
        Dim OptionLevel As Integer = 0
        Dim Arguments As String = ""

        ' The option level comes from the keys first: Ctrl gives 2 and Shift gives 1. Only with
        ' ExCommandLineOption does the pushed button decide, right giving 1 and middle giving 2; a
        ' plain left click gives 0.
        If My.Computer.Keyboard.CtrlKeyDown Then
            OptionLevel = 2
        ElseIf My.Computer.Keyboard.ShiftKeyDown Then
            OptionLevel = 1
        ElseIf Setting.Manager.SystemSettings.LaunchMenu.ExCommandLineOption Then
            Select Case PushedButton
                Case MouseButtons.Right : OptionLevel = 1
                Case MouseButtons.Middle : OptionLevel = 2
            End Select
        End If

        If OptionLevel >= 1 Then
            ' Level 1 or more takes the arguments from the clipboard. A file list becomes quoted
            ' names joined by spaces, so C:\a.txt and C:\b c.txt give "C:\a.txt" "C:\b c.txt";
            ' otherwise any text is used as it is.
            If Clipboard.ContainsFileDropList AndAlso Clipboard.GetFileDropList IsNot Nothing Then
                Dim separator As String = " "
                Arguments = String.Join(separator, Clipboard.GetFileDropList.Cast(Of Object).Select(Function(name) CStr(name)).Select(Function(name) String.Format("""{0}""", name)))
            ElseIf Clipboard.ContainsText Then
                Arguments = Clipboard.GetText
            End If
        End If

        If OptionLevel >= 2 Then
            ' Level 2 lets the user edit the arguments in an InputBox, with the item path broken
            ' after its last separator for display.
            Arguments = InputBox(String.Format("コマンドライン引数を編集してください。{0}{0}実行アイテム：{0}{1}", Environment.NewLine, FileName.Insert(FileName.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1, Environment.NewLine)), My.Application.Info.Title & " - [オプション編集]", Arguments)
            If Arguments Is Environ(255) Then Return
        End If

        ' Level 0 runs the item without arguments.
        ItemRun(FileName, Arguments)

    End Sub

    Private Sub OpenRegistryDirectory_Click(sender As Object, e As EventArgs) Handles tsmRegistryFolder.Click
        ' The array fills the format placeholders: {0} is the folder from the owner strip's Tag,
        ' {1} a newline, {2} the subject, and {3} the exception message, filled only when opening
        ' fails.
        Dim Messages() As String = {CStr(CType(sender, ToolStripMenuItem).Owner.Tag), Environment.NewLine, "ランチメニュー登録フォルダが", ""}

        If IO.Directory.Exists(Messages(0)) Then
            Try
                Process.Start(Messages(0))
            Catch ex As Exception
                Messages(3) = ex.Message
                MessageBox.Show(String.Format("{2}開けませんでした。{1}『{3}』{1}{1}●場所{1}{0}", Messages), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            MessageBox.Show(String.Format("{2}見つかりませんでした。{1}設定や登録内容を見直してください。{1}{1}●場所{1}{0}", Messages), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A missing folder means the menu is out of date, so a full rebuild is flagged.
            LaunchMenuAllNew.Value = True
        End If

    End Sub

    Private Sub BatchRun_Click(sender As Object, e As EventArgs)
        ' Runs every item in the same layer that has a Tag, which here means file items, in menu
        ' order with no arguments, and pumps messages between launches.
        For Each item As ToolStripItem In CType(sender, ToolStripMenuItem).Owner.Items
            If item.Tag IsNot Nothing Then
                ItemRun(CStr(item.Tag), "")
                My.Application.DoEvents()
            End If
        Next
    End Sub

    Private Sub ItemRun(ByVal FileName As String, Optional ByVal Arguments As String = "")
        Try
            Process.Start(FileName, Arguments)
        Catch ex As IO.FileNotFoundException
            MessageBox.Show(String.Format("当該ファイルが、存在しません。{0}{0}●場所{0}{1}", vbCrLf, FileName), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            LaunchMenuAllNew.Value = True
        Catch ex As Exception
            MessageBox.Show(String.Format("実行アイテムの実行に失敗しました。{0}{0}『{1}』{0}{0}●場所{0}{2}{0}{0}●コマンドライン引数{0}{3}", vbCrLf, ex.Message, FileName, Arguments), My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
