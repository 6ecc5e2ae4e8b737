Public Class SecretMenuTests
    Inherits Launcher

    <Fact>
    Sub MiddleClickOnTheIcon_TogglesTheLockWithoutAKey()
        Registry(".hidden.txt", "shown.txt")
        Start()
        Assert.Equal({"shown"}, OpenLaunchMenu())
        Form.ctxLaunchMenu.Close()

        ClickTray(MouseButtons.Middle)
        Assert.False(Form.tsmSecretMenuShow.Enabled)
        Assert.Equal({".hidden", "shown"}, OpenLaunchMenu())
        Form.ctxLaunchMenu.Close()
        ClickTray(MouseButtons.Middle)

        Assert.Equal({"shown"}, OpenLaunchMenu())
        Assert.Empty(Dialogs.Texts)
    End Sub

    ''' <summary>
    ''' Types into the key dialog as the keyboard would.
    ''' </summary>
    Private Shared Sub Type(dialog As Form, ParamArray keys() As Keys)
        For Each key As Keys In keys
            dialog.GetType.GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(dialog, {New KeyEventArgs(key)})
        Next
    End Sub

    <Fact>
    Sub KeyDialog_UnlocksOnlyForTheRegisteredKey()
        Registry(".hidden.txt", "shown.txt")
        IO.File.WriteAllText(Setting.Manager.keySettingsFileName, "<KeyParameter><Inputs><Input>A</Input><Input>B</Input></Inputs></KeyParameter>")
        Try
            Start()
            Dim message As String = Nothing
            Dialogs.Answer = Sub(dialog)
                                 Type(dialog, Keys.A, Keys.C, Keys.Enter)
                                 message = String.Join("|", DialogAnswerer.Descendants(dialog).Select(Function(control) control.Text))
                                 Type(dialog, Keys.Escape)
                             End Sub
            Form.tsmSecretMenuShow.PerformClick()
            Assert.Contains("鍵が違います。最初から入力し直してください。", message)
            Assert.Equal({"shown"}, OpenLaunchMenu())
            Form.ctxLaunchMenu.Close()

            Dialogs.Answer = Sub(dialog) Type(dialog, Keys.A, Keys.C, Keys.Back, Keys.B, Keys.Enter)
            Form.tsmSecretMenuShow.PerformClick()

            Assert.Equal({".hidden", "shown"}, OpenLaunchMenu())
            Assert.Equal({"LaunchTime - 鍵の入力", "LaunchTime - 鍵の入力"}, Dialogs.Texts)
        Finally
            IO.File.Delete(Setting.Manager.keySettingsFileName)
        End Try
    End Sub

End Class
