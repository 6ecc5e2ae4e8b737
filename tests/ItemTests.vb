''' <summary>
''' Drives the launch menu's file items through Launcher. Each test lays a registry of scripts,
''' starts FormMain, opens the menu and clicks items, then waits on the ran file, where each script
''' appends its name and arguments. ClickItem replays a click as MouseDown, then Click, then
''' MouseUp, so the program's handlers see which button was used. The tests cover a left click, a
''' right click that passes the clipboard text, a middle click that first opens an argument dialog,
''' and the batch item.
''' </summary>
Public Class ItemTests
    Inherits Launcher

    ''' <summary>
    ''' Clicks a file item with this mouse button, as the open launch menu does.
    ''' </summary>
    Private Sub ClickItem(text As String, button As MouseButtons)
        Dim target As ToolStripMenuItem = Item(Form.ctxLaunchMenu, text)
        Dim e As New MouseEventArgs(button, 1, 0, 0, 0)
        Run("MenuItem_MouseDown", target, e)
        ' MouseButtons.Left and Right are the two lowest button flags, so only those buttons raise
        ' Click; Middle and the X buttons get only MouseDown and MouseUp.
        If button <= MouseButtons.Right Then target.PerformClick()
        Run("MenuItem_MouseUp", target, e)
    End Sub

    <Fact>
    Sub ClickingAnItem_RunsItAndRightButtonPassesTheClipboard()
        Registry("run.sh")
        Start()
        OpenLaunchMenu()
        Copy("from clipboard")

        ClickItem("run", MouseButtons.Left)
        ' With no arguments the script still echoes a space after its name, so a plain run records
        ' "run.sh " followed by a line feed.
        WaitFor(Function() Ran() = "run.sh " & vbLf)
        ClickItem("run", MouseButtons.Right)

        WaitFor(Function() Ran() = "run.sh " & vbLf & "run.sh from clipboard" & vbLf)
    End Sub

    <Fact>
    Sub MiddleButton_EditsTheArgumentsFirstAndCancelRunsNothing()
        Registry("run.sh")
        Start()
        OpenLaunchMenu()
        Copy("edited")
        ' The first middle click is cancelled and runs nothing, so only the second click's run,
        ' with the dialog's text "edited", appears in the ran file.
        Dialogs.AnswerWith(DialogResult.Cancel)

        ClickItem("run", MouseButtons.Middle)
        Dialogs.AnswerWith(DialogResult.OK)
        ClickItem("run", MouseButtons.Middle)

        Assert.Equal(2, Dialogs.Texts.Count)
        Assert.EndsWith("[オプション編集]", Dialogs.Texts(0))
        WaitFor(Function() Ran() = "run.sh edited" & vbLf)
    End Sub

    <Fact>
    Sub BatchRun_RunsEveryFileItemOfTheLayer()
        Registry("one.sh", "two.sh", "sub/")
        Start()
        OpenLaunchMenu()

        Item(Form.ctxLaunchMenu, My.Resources.BatchRunItem).PerformClick()

        ' The folder sub/ runs nothing, and the lines are sorted because the two scripts may
        ' finish in either order.
        WaitFor(Function() Ran().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(line) line).SequenceEqual({"one.sh ", "two.sh "}))
    End Sub

End Class
