''' <summary>
''' Exercises how FormMain builds, orders, opens and closes the launch menu. Each test lays a
''' registry folder and starts the program with changed settings, then drives tray events by
''' reflection and waits on visible results. Sorting is checked by entry text, colouring by back
''' colour, lazy building by placeholder items, and closing by which strip the tray icon holds. One
''' test reads glibc's heap figures around many tray icon redraws.
''' </summary>
Public Class MenuTests
    Inherits Launcher

    <Fact>
    Sub LeftClick_OpensLaunchMenuWithColoursExtensionsAndEmptyFolders()
        Registry("b.txt", "a.txt", "empty/", "sub/")
        Start(Sub(settings)
                  settings.LaunchMenu.ShowExtension = True
                  settings.LaunchMenu.Classify.ColorCoded = True
              End Sub)

        ' Folders come before files, and each group is ordered by name, so b.txt follows a.txt;
        ' ShowExtension keeps ".txt" in the texts.
        Assert.Equal({"empty", "sub", "a.txt", "b.txt"}, OpenLaunchMenu())
        Assert.Equal(Color.LightYellow.ToArgb, Item(Form.ctxLaunchMenu, "sub").BackColor.ToArgb)
        Assert.Equal(Color.Honeydew.ToArgb, Item(Form.ctxLaunchMenu, "a.txt").BackColor.ToArgb)
        Assert.NotNull(Item(Form.ctxLaunchMenu, "a.txt").Image)
        ' An empty folder's drop-down holds a single placeholder entry.
        Assert.Equal({"（空）"}, Entries(Item(Form.ctxLaunchMenu, "empty").DropDown))
    End Sub

    <Fact>
    Sub OpeningAFolder_BuildsTheLayerThatDepthLeftUnbuilt()
        Registry("sub/", "sub/inner.txt")
        ' With Depth 0 no subfolder layer is built at start, so the folder's drop-down holds only
        ' the placeholder until it is opened.
        Start(Sub(settings) settings.LaunchMenu.MenuBuild.Depth = 0)
        OpenLaunchMenu()
        Dim folder As ToolStripMenuItem = Item(Form.ctxLaunchMenu, "sub")
        Assert.Equal("（未構築）", folder.DropDown.Items(0).Text)

        folder.ShowDropDown()

        WaitFor(Function() Entries(folder.DropDown).SequenceEqual({"inner"}))
    End Sub

    <Theory>
    <InlineData(Setting.SystemParameter.LaunchMenuParameter.SortParameter.Directions.Forward, "file1 File2 file10")>
    <InlineData(Setting.SystemParameter.LaunchMenuParameter.SortParameter.Directions.Reverse, "file10 File2 file1")>
    Sub NaturalOrder_ComparesDigitRunsAsNumbersIgnoringCase(direction As Setting.SystemParameter.LaunchMenuParameter.SortParameter.Directions, expected As String)
        ' Natural order compares digit runs as numbers and ignores case, giving file1, File2,
        ' file10; Reverse flips the whole list.
        Registry("file10", "File2", "file1")
        Start(Sub(settings)
                  settings.LaunchMenu.Sort.Order = Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes.Natural
                  settings.LaunchMenu.Sort.Direction = direction
              End Sub)

        Assert.Equal(expected, String.Join(" ", OpenLaunchMenu()))
    End Sub

    <Theory>
    <InlineData(Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes.CreationTime)>
    <InlineData(Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes.LastWriteTime)>
    Sub TimeOrders_ListTheOldestFirst(order As Setting.SystemParameter.LaunchMenuParameter.SortParameter.OrderTypes)
        Registry("a", "b", "c")
        ' Creation and write times are both set, so either order lists b, then c, then a, oldest
        ' first.
        For Each entry In {("a", 2003), ("b", 2001), ("c", 2002)}
            Dim path As String = IO.Path.Combine(RegistryPath, entry.Item1)
            IO.File.SetCreationTime(path, New Date(entry.Item2, 1, 1))
            IO.File.SetLastWriteTime(path, New Date(entry.Item2, 1, 1))
        Next
        Start(Sub(settings) settings.LaunchMenu.Sort.Order = order)

        Assert.Equal({"b", "c", "a"}, OpenLaunchMenu())
    End Sub

    <Fact>
    Sub Hover_OpensTheMenuAndAutoCloserClosesItWhenThePointerStaysAway()
        Registry("a.txt")
        Start(Sub(settings)
                  settings.TaskTray.HoverPopupper.Time = 200
                  settings.TaskTray.AutoCloser.Time = 300
              End Sub)
        Cursor.Position = New Point(400, 400)

        Run("ntfTrayIcon_MouseMove", Form.ntfTrayIcon, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
        WaitFor(Function() Form.ctxLaunchMenu.Visible)
        ' Moving the pointer far from both the menu and the icon lets AutoCloser close the menu
        ' after 300 ms, after which the tray icon holds the system menu again.
        Cursor.Position = New Point(5, 700)

        WaitFor(Function() Not Form.ctxLaunchMenu.Visible)
        Assert.Same(Form.ctxSystemMenu, Form.ntfTrayIcon.ContextMenuStrip)
    End Sub

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential)>
    Private Structure MallocInfo
        ''' <summary>
        ''' The fields are in the order and at the width of glibc's mallinfo2 structure, as
        ''' LayoutKind.Sequential requires.
        ''' </summary>
        Public Arena, Ordblks, Smblks, Hblks, Hblkhd, Usmblks, Fsmblks, Uordblks, Fordblks, Keepcost As Long
    End Structure

    ''' <summary>
    ''' glibc's figures of its heap, where the images behind icons live: Uordblks is the memory in use.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libc.so.6")>
    Private Shared Function mallinfo2() As MallocInfo
    End Function

    ''' <summary>
    ''' Runs the message loop until the tray icon has been redrawn this many times, then returns
    ''' the native memory in use.
    ''' </summary>
    Private Function MemoryAfterRedraws(count As Integer) As Long
        Dim shown As Icon = Form.ntfTrayIcon.Icon
        WaitFor(Function()
                    ' A redraw is counted each time the tray icon's Icon reference changes, and
                    ' the wait allows up to 30 seconds.
                    If Form.ntfTrayIcon.Icon IsNot shown Then shown = Form.ntfTrayIcon.Icon : count -= 1
                    Return count <= 0
                End Function, 30000)
        ' Collecting and finalizing first lets icons that are no longer referenced free their
        ' native images before the heap is read.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Return mallinfo2().Uordblks
    End Function

    <Fact>
    Sub HoverPie_ReleasesTheIconThatEachRedrawReplaces()
        Registry("a.txt")
        Start(Sub(settings)
                  ' The hover time is far too long to complete, and a step of 1 ms redraws the
                  ' progress as fast as the timer allows.
                  settings.TaskTray.HoverPopupper.Time = 600000
                  settings.TaskTray.HoverPopupper.AdjustStep = 1
              End Sub)
        Cursor.Position = New Point(400, 400)
        Run("ntfTrayIcon_MouseMove", Form.ntfTrayIcon, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
        ' The first 20 redraws serve as warm-up, and their memory figure is the baseline for the
        ' next 100.
        Dim before As Long = MemoryAfterRedraws(20)

        ' A replaced icon left alive holds at least the 1 KiB of its 16x16 image.
        Assert.InRange(MemoryAfterRedraws(100) - before, Long.MinValue, 100 * 1024 \ 2)
    End Sub

    <Fact>
    Sub SimulateWay_MovesThePointerBackToTheHoverPointAndRightClicks()
        Registry("a.txt")
        ' With hovering disabled, the mouse move only records the point at which the pointer
        ' hovered.
        Start(Sub(settings) settings.TaskTray.HoverPopupper.Enabled = False)
        Cursor.Position = New Point(300, 300)
        Run("ntfTrayIcon_MouseMove", Form.ntfTrayIcon, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
        Cursor.Position = New Point(350, 340)

        ' The Simulate way returns the pointer to the recorded hover point, (300, 300), not to
        ' where it was moved afterwards.
        Run("PopupLaunchMenu", False, Setting.SystemParameter.LaunchMenuParameter.PopupParameter.WayType.Simulate)

        WaitFor(Function() Cursor.Position = New Point(300, 300))
        Assert.Same(Form.ctxLaunchMenu, Form.ntfTrayIcon.ContextMenuStrip)
    End Sub

    <Fact>
    Sub PopupChecker_OffersARetryWhenTheSystemWayOpensNothing()
        Registry("a.txt")
        Start(Sub(settings) settings.LaunchMenu.Popup.PopupCheckTime = 200)
        ' Answering Retry makes the checker open the menu again, by the Retry way, which defaults
        ' to Normal.
        Dialogs.AnswerWith(DialogResult.Retry)

        ' Mono's NotifyIcon has no ShowContextMenu, so the System way opens nothing here.
        Assert.Throws(Of NullReferenceException)(Sub() Run("PopupLaunchMenu", False, Setting.SystemParameter.LaunchMenuParameter.PopupParameter.WayType.System))

        ' After PopupCheckTime (200) the checker finds the menu closed, shows its message once,
        ' and the Retry answer then opens the menu.
        WaitFor(Function() Form.ctxLaunchMenu.Visible)
        Assert.Contains("ランチメニューの展開が、何らかの要因により阻害された可能性があります。", Dialogs.Texts.Single)
    End Sub

End Class
