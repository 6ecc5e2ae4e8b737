''' <summary>
''' Holds a Boolean whose Value setter raises Changed only when the new value differs, so assigning
''' the same value twice fires one event at most; the constructor sets it silently.
''' </summary>
Public Class BooleanWithEvent

    Private _Value As Boolean

    Sub New(Initialize As Boolean)
        _Value = Initialize
    End Sub

    Property Value As Boolean
        Get
            Return Me._Value
        End Get
        Set(Value As Boolean)
            If Me._Value <> Value Then
                Me._Value = Value
                RaiseEvent Changed(Me, New EventArgs)
            End If
        End Set
    End Property

    Event Changed(sender As Object, e As EventArgs)

End Class
