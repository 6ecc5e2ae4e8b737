Namespace Setting
''' <summary>
''' 裏メニューの鍵（入力の並び）
''' </summary>
Public Class KeyParameter

    ''' <summary>
    ''' 1入力ずつ、キーボードのキー名（Keys の名前）、またはホイールの WheelUp / WheelDown
    ''' </summary>
    <Xml.Serialization.XmlArrayItem("Input")>
    Public Inputs As New List(Of String)

    Public ReadOnly Property Exists As Boolean
        Get
            Return Inputs.Count > 0
        End Get
    End Property

End Class
End Namespace
