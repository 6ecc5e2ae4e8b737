''' <summary>
''' Tests the lock that keeps dot-prefixed registry entries out of the launch menu until it is
''' opened. A middle click on the tray icon toggles the lock with no dialog; the Show item opens a
''' key dialog whose expected inputs come from the key settings file that RegisterKey writes. Each
''' dialog is driven from Dialogs.Answer, which runs while the dialog is open, and Type sends keys
''' by invoking the dialog's protected OnKeyDown through reflection. Tests that write the key file
''' delete it in Finally so no later test starts with a registered key.
''' </summary>
Public Class SecretMenuTests
    Inherits Launcher

    <Fact>
    Sub MiddleClickOnTheIcon_TogglesTheLockWithoutAKey()
        ' ".hidden.txt" is listed only while unlocked; the menu shows names without their
        ' extension.
        Registry(".hidden.txt", "shown.txt")
        Start()
        Assert.Equal({"shown"}, OpenLaunchMenu())
        Form.ctxLaunchMenu.Close()

        ' The first middle click unlocks, so the Show item is disabled because there is nothing
        ' left to open.
        ClickTray(MouseButtons.Middle)
        Assert.False(Form.tsmSecretMenuShow.Enabled)
        Assert.Equal({".hidden", "shown"}, OpenLaunchMenu())
        Form.ctxLaunchMenu.Close()
        ' The second middle click locks again.
        ClickTray(MouseButtons.Middle)

        Assert.Equal({"shown"}, OpenLaunchMenu())
        ' No dialog was recorded, so the middle click never asks for a key.
        Assert.Empty(Dialogs.Texts)
    End Sub

    ''' <summary>
    ''' Types into the key dialog as the keyboard would.
    ''' </summary>
    Private Shared Sub Type(dialog As Form, ParamArray keys() As Keys)
        For Each key As Keys In keys
            ' GetType finds the method on the dialog's runtime class; Instance and NonPublic are
            ' needed because OnKeyDown is protected. Calling it directly does not depend on which
            ' control has focus.
            dialog.GetType.GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(dialog, {New KeyEventArgs(key)})
        Next
    End Sub

    Private Sub RegisterKey(ParamArray inputs() As String)
        ' RegisterKey("A", "B") writes <Inputs><Input>A</Input><Input>B</Input></Inputs>; with no
        ' inputs, Join yields "", so one empty Input element is written.
        IO.File.WriteAllText(Setting.Manager.keySettingsFileName, "<KeyParameter><Inputs><Input>" & String.Join("</Input><Input>", inputs) & "</Input></Inputs></KeyParameter>")
    End Sub

    <Theory>
    <InlineData(True, True)>
    <InlineData(False, False)>
    Sub KeyDialog_CountsWheelNotchesOnlyWhereTheSettingAllowsThem(mouseWheel As Boolean, unlocked As Boolean)
        Registry()
        RegisterKey("WheelUp")
        Try
            Start(Sub(settings) settings.SecretMenu.MouseWheel = mouseWheel)
            Dialogs.Answer = Sub(dialog)
                                 ' A delta of 120 is one upward notch, matching the registered
                                 ' "WheelUp".
                                 dialog.GetType.GetMethod("OnMouseWheel", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(dialog, {New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120)})
                                 Type(dialog, Keys.Enter)
                                 ' If Enter did not close the dialog, Escape closes it so
                                 ' PerformClick can return.
                                 If dialog.DialogResult = DialogResult.None Then Type(dialog, Keys.Escape)
                             End Sub

            Form.tsmSecretMenuShow.PerformClick()

            ' An enabled Hide item means the menu was unlocked.
            Assert.Equal(unlocked, Form.tsmSecretMenuHide.Enabled)
        Finally
            IO.File.Delete(Setting.Manager.keySettingsFileName)
        End Try
    End Sub

    <Fact>
    Sub KeyDialog_UnlocksOnlyForTheRegisteredKey()
        Registry(".hidden.txt", "shown.txt")
        RegisterKey("A", "B")
        Try
            Start()
            Dim message As String = Nothing
            Dialogs.Answer = Sub(dialog)
                                 ' A then C does not match the registered A then B, so Enter keeps
                                 ' the dialog open and its controls now hold the error text.
                                 Type(dialog, Keys.A, Keys.C, Keys.Enter)
                                 message = String.Join("|", DialogAnswerer.Descendants(dialog).Select(Function(control) control.Text))
                                 Type(dialog, Keys.Escape)
                             End Sub
            Form.tsmSecretMenuShow.PerformClick()
            Assert.Contains("鍵が違います。最初から入力し直してください。", message)
            Assert.Equal({"shown"}, OpenLaunchMenu())
            Form.ctxLaunchMenu.Close()

            ' Back removes the C, which leaves A then B, so Enter accepts the key and closes the
            ' dialog.
            Dialogs.Answer = Sub(dialog) Type(dialog, Keys.A, Keys.C, Keys.Back, Keys.B, Keys.Enter)
            Form.tsmSecretMenuShow.PerformClick()

            Assert.Equal({".hidden", "shown"}, OpenLaunchMenu())
            ' Exactly two captions, both for the key dialog, show that the wrong-key text appeared
            ' inside that dialog and not in a separate message box.
            Assert.Equal({"LaunchTime - 鍵の入力", "LaunchTime - 鍵の入力"}, Dialogs.Texts)
        Finally
            IO.File.Delete(Setting.Manager.keySettingsFileName)
        End Try
    End Sub

End Class
