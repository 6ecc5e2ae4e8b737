Namespace Setting
''' <summary>
''' システム設定
''' </summary>
Public Class SystemParameter

    Public LaunchMenu As New LaunchMenuParameter

    Public TaskTray As New TaskTrayParameter

    Public SecretMenu As New SecretMenuParameter

    ''' <summary>
    ''' 色の設定。ファイルには文字列（色名または #RRGGBB）で書く。
    ''' </summary>
    Public Class ColorParameter
        ''' <summary>
        ''' The Color structure itself is not serialized; the Text property carries it as the
        ''' element's text.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Color As Color

        <Xml.Serialization.XmlText>
        Public Property Text As String
            Get
                ' A named colour such as LightYellow is written by its name, and any other colour
                ' as #RRGGBB, without alpha.
                Return ColorTranslator.ToHtml(Color)
            End Get
            Set(value As String)
                ' FromHtml throws on text it cannot parse, so one bad colour fails the whole
                ' deserialization in Manager.SettingsLoad.
                Color = ColorTranslator.FromHtml(value)
            End Set
        End Property
    End Class

    Public Class LaunchMenuParameter

        ''' <summary>
        ''' By default the registry folder lies beside the executable, the same folder that holds
        ''' the settings files.
        ''' </summary>
        Public RegistryPath As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "LaunchMenu")
        Public MenuBuild As New MenuBuildParameter
        Public Popup As New PopupParameter
        Public Classify As New ClassifyParameter
        Public HandClose As Boolean = True
        Public Sort As New SortParameter
        Public SubDirectoryOpener As Boolean = True
        Public BatchRun As Boolean = True
        ''' <summary>
        ''' As a Byte this is limited to 0 to 255, and Manager.SettingsLoad reports 0 as unusable.
        ''' </summary>
        Public IconImageScale As Byte = 16
        Public ShowExtension As Boolean = False
        Public InterpolationMode As Drawing2D.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
        Public ExCommandLineOption As Boolean = True

        Public Class MenuBuildParameter
            Public StartUpBuild As Boolean = True
            ''' <summary>
            ''' 事前に構築する階層の深さ
            ''' </summary>
            Public Depth As Integer = 1
        End Class

        Public Class PopupParameter
            Public Enum WayType
                ''' <summary>
                ''' マウスポインターの位置に表示
                ''' </summary>
                Normal
                System
                Simulate
            End Enum

            ''' <summary>
            ''' Manager.SettingsLoad reports a value of 0 or less here as unusable.
            ''' </summary>
            Public PopupCheckTime As Integer = 3000
            Public Click As WayType = WayType.Normal
            Public Hover As WayType = WayType.Normal
            Public Retry As WayType = WayType.Normal
        End Class

        Public Class ClassifyParameter
            Public ColorCoded As Boolean = False
            Public DirectoryItemColor As New ColorParameter With {.Color = Color.LightYellow}
            Public FileItemColor As New ColorParameter With {.Color = Color.Honeydew}
        End Class

        Public Class SortParameter
            Public Enum OrderTypes
                Dictionary
                Natural
                CreationTime
                LastWriteTime
            End Enum

            Public Enum Directions
                Forward
                Reverse
            End Enum

            Public Order As OrderTypes = OrderTypes.Dictionary
            Public Direction As Directions = Directions.Forward
        End Class

        ''' <returns>使用できるパスなら ""、そうでなければその理由</returns>
        Public Shared Function JustifyPathCheck(path As String) As String
            ' The checks run in order and only the first failure is returned; for example
            ' "LaunchMenu" passes the first two checks and fails as not a full path.
            If String.IsNullOrEmpty(path) Then
                Return "ランチメニュー登録フォルダが、指定されていません。"
            ElseIf path.IndexOfAny(IO.Path.GetInvalidPathChars) >= 0 Then
                Return $"ランチメニュー登録フォルダに、パスに使用できない文字が含まれています。{Environment.NewLine}{path}"
            ElseIf Not IO.Path.IsPathRooted(path) Then
                Return $"ランチメニュー登録フォルダが、フルパスではありません。{Environment.NewLine}{path}"
            End If
            Return ""
        End Function

    End Class

    Public Class TaskTrayParameter

        ''' <summary>
        ''' Each instance sets its own Time and colour but keeps the class default AdjustStep of 50.
        ''' </summary>
        Public HoverPopupper As New ActionParameter With {.Time = 1000, .ActiveColor = New ColorParameter With {.Color = Color.DodgerBlue}}
        Public AutoCloser As New ActionParameter With {.Time = 2000, .ActiveColor = New ColorParameter With {.Color = Color.Orange}}
        Public Icon As New IconParameter
        ''' <summary>
        ''' 起動後、最初のマウス移動をホバーとみなさない
        ''' </summary>
        Public FirstEventIgnore As Boolean = False

        ''' <summary>
        ''' ホバーで開く・自動的に閉じる動作
        ''' </summary>
        Public Class ActionParameter
            Public Enabled As Boolean = True
            ''' <summary>
            ''' 動作までの時間（ミリ秒）
            ''' </summary>
            Public Time As Integer
            ''' <summary>
            ''' 経過を確かめる間隔（ミリ秒）
            ''' </summary>
            Public AdjustStep As Integer = 50
            Public ActiveColor As New ColorParameter
        End Class

        Public Class IconParameter
            Public Enum IconTypes
                Standard
            End Enum

            Public Type As IconTypes = IconTypes.Standard
            ''' <summary>
            ''' "" ならアプリケーションのタイトル、空白だけならアイコンの名前から
            ''' </summary>
            Public Title As String = ""

            Public Shared Function GetImage(type As IconTypes) As Bitmap
                Return My.Resources.TrayIcon
            End Function

            Public Shared Function GetName(type As IconTypes) As String
                Return "標準"
            End Function
        End Class

    End Class

    Public Class SecretMenuParameter
        ''' <summary>
        ''' 鍵の入力にマウスホイールを使えるか
        ''' </summary>
        Public MouseWheel As Boolean = True
        Public MenuItemVisible As Boolean = True
    End Class

End Class
End Namespace
