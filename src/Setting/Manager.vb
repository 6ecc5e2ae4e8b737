Namespace Setting
''' <summary>
''' 設定の保持と、設定ファイルの読込み
''' </summary>
Public Class Manager

    ''' <summary>
    ''' These fields are shared, so every part of the program reads the same instances; SettingsLoad
    ''' replaces them through its ByRef argument.
    ''' </summary>
    Public Shared SystemSettings As New SystemParameter

    Public Shared KeySettings As New KeyParameter

    Public Shared ReadOnly SystemSettingsFileName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "SystemSettings.xml")

    Public Shared ReadOnly keySettingsFileName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "KeySettings.xml")

    ''' <summary>
    ''' 設定ファイル（XML）を読込み、読めたときだけ settings を置き換える。
    ''' ファイルが無ければ settings はそのまま。読めないファイルは例外になる。
    ''' </summary>
    ''' <returns>実行できない値を持つ項目名（1行に1項目）。問題が無ければ ""</returns>
    Public Shared Function SettingsLoad(Of T)(fileName As String, ByRef settings As T) As String

        ' A missing file keeps the current values and reports no problem.
        If Not IO.File.Exists(fileName) Then Return ""

        Using stream As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read)
            ' settings is replaced before the checks below, so the caller gets the loaded values
            ' even when some of them are reported.
            settings = CType(New Xml.Serialization.XmlSerializer(GetType(T)).Deserialize(stream), T)
        End Using

        Dim loaded As SystemParameter = TryCast(settings, SystemParameter)
        ' Only a SystemParameter is checked; any other T, such as KeyParameter, returns "".
        If loaded Is Nothing Then Return ""

        ' 0以下では動作できない時間・間隔・大きさ
        With loaded
            Dim items = {("TaskTray.HoverPopupper.Time", .TaskTray.HoverPopupper.Time),
                         ("TaskTray.HoverPopupper.AdjustStep", .TaskTray.HoverPopupper.AdjustStep),
                         ("TaskTray.AutoCloser.Time", .TaskTray.AutoCloser.Time),
                         ("TaskTray.AutoCloser.AdjustStep", .TaskTray.AutoCloser.AdjustStep),
                         ("LaunchMenu.Popup.PopupCheckTime", .LaunchMenu.Popup.PopupCheckTime),
                         ("LaunchMenu.IconImageScale", CInt(.LaunchMenu.IconImageScale))}
            ' For example, HoverPopupper.Time 0 and AutoCloser.AdjustStep -5 give both names
            ' joined by a newline; IconImageScale is a Byte, so only 0 can fail.
            Return String.Join(Environment.NewLine, items.Where(Function(item) item.Item2 <= 0).Select(Function(item) item.Item1))
        End With

    End Function

End Class
End Namespace
