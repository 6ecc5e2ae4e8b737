Public Class StartTests
    Inherits Launcher

    <Fact>
    Sub Start_ShowsTrayIconWithNickNameAndBuildsMenu()
        Registry("sub/", "sub/inner.txt", "a.txt")
        Start()

        Assert.Equal("Launch Menu" & Environment.NewLine & "『LaunchTime』", Form.ntfTrayIcon.Text)
        Assert.NotNull(Form.ntfTrayIcon.Icon)
        Assert.Equal({"sub", "a"}, Entries(Form.ctxLaunchMenu))
        ' Depth 1: the subfolder's layer is built ahead.
        Assert.Equal({"inner"}, Entries(Item(Form.ctxLaunchMenu, "sub").DropDown))
    End Sub

End Class
