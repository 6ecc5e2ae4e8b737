Namespace Assets
''' <summary>
''' タスクトレイアイコンに重ねる共用ブラシ
''' </summary>
Public Class TileBrush

    ''' <summary>
    ''' ランチメニューが未構築（再構築待ち）であることを示す印
    ''' </summary>
    Public Shared ReadOnly Unbuilded As Brush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, Color.Red, Color.Yellow)

    ''' <summary>
    ''' 層の構築中に、アイコン全体へ重ねる網掛け
    ''' </summary>
    Public Shared ReadOnly Building As Brush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent50, Color.FromArgb(160, Color.Gray), Color.Transparent)

End Class
End Namespace
