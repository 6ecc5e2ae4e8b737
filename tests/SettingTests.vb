''' <summary>
''' Checks that JustifyPathCheck returns "" for a usable absolute path and otherwise a message
''' naming the fault: empty, relative, or holding a NUL character.
''' </summary>
Public Class SettingTests

    <Theory>
    <InlineData("", "指定されていません")>
    <InlineData("relative/LaunchMenu", "フルパスではありません")>
    <InlineData("/tmp/a" & ChrW(0) & "b", "使用できない文字")>
    <InlineData("/tmp/LaunchMenu", "")>
    Sub JustifyPathCheck_TellsWhatIsWrongWithTheRegistryPath(path As String, expected As String)
        Dim message As String = Setting.SystemParameter.LaunchMenuParameter.JustifyPathCheck(path)

        ' An empty expectation needs an exact match, because Contains("") would pass for any
        ' message.
        If expected = "" Then
            Assert.Equal("", message)
        Else
            Assert.Contains(expected, message)
        End If
    End Sub

End Class
