''' <summary>
''' ランチメニュー（各層）のコンテキストメニュー
''' </summary>
Public Class ContextMenuStripEx
    Inherits ContextMenuStrip

End Class
