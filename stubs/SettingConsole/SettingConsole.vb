''' <summary>
''' Stand-in for the settings console (SettingConsole.exe), a separate program that this
''' repository does not hold. It shows the system settings file as XML text to edit: saving
''' exits with 1 (LaunchTime then reloads the settings), closing without saving exits with 0.
''' Arguments as LaunchTime hands them: -title "name", -modified, /lockbreak.
''' </summary>
Public Class SettingConsole
    Inherits Form

    Private ReadOnly txtSettings As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Private ReadOnly btnSave As New Button With {.Text = "保存して閉じる", .Dock = DockStyle.Bottom}
    Private ReadOnly lblNotice As New Label With {.Text = "設定ファイルは、読み込まれた後に変更されています。", .Dock = DockStyle.Top, .Visible = False}

    Shared Function Main(args() As String) As Integer
        Dim console As New SettingConsole
        For i As Integer = 0 To args.Length - 1
            Select Case args(i).ToLower
                Case "-title" : If i + 1 < args.Length Then console.Text = args(i + 1) & " - 設定"
                Case "-modified" : console.lblNotice.Visible = True
            End Select
        Next
        Application.Run(console)
        Return If(console.DialogResult = DialogResult.OK, 1, 0)
    End Function

    Sub New()
        Text = "設定"
        ClientSize = New Size(640, 480)
        Controls.AddRange({txtSettings, lblNotice, btnSave})

        If IO.File.Exists(Setting.Manager.SystemSettingsFileName) Then
            txtSettings.Text = IO.File.ReadAllText(Setting.Manager.SystemSettingsFileName)
        Else
            ' 既定値（本体の設定クラスのもの）から始める
            Using stream As New IO.MemoryStream
                Dim serializer As New Xml.Serialization.XmlSerializer(GetType(Setting.SystemParameter))
                serializer.Serialize(stream, New Setting.SystemParameter)
                stream.Position = 0
                txtSettings.Text = New IO.StreamReader(stream).ReadToEnd
            End Using
        End If
        AddHandler btnSave.Click, AddressOf btnSave_Click
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs)
        IO.File.WriteAllText(Setting.Manager.SystemSettingsFileName, txtSettings.Text)
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
