Namespace KeyInputBox
''' <summary>
''' 鍵の入力ダイアログ
''' </summary>
Public Class FormKey
    Inherits Form

    ''' <summary>
    ''' The expected sequence; Enter compares the entered list against its Inputs.
    ''' </summary>
    Private ReadOnly Key As Setting.KeyParameter
    Private ReadOnly WheelEnabled As Boolean
    Private ReadOnly Echo As Boolean
    ''' <summary>
    ''' 入力中の並び（KeyParameter.Inputs と同じ書式）
    ''' </summary>
    Private ReadOnly Inputs As New List(Of String)

    Private ReadOnly lblMessage As New Label With {.Dock = DockStyle.Top, .Height = 40, .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly lblInput As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    ''' <param name="mouseWheel"><c>True</c>...ホイールの1ノッチも1入力とする</param>
    ''' <param name="message">入力欄の上に出す案内。"" なら既定の案内</param>
    ''' <param name="echo"><c>True</c>...入力をキー名で表示、<c>False</c>...1入力につき●1つ</param>
    Sub New(keySettings As Setting.KeyParameter, mouseWheel As Boolean, message As String, echo As Boolean)
        Key = keySettings
        WheelEnabled = mouseWheel
        Me.Echo = echo

        Text = " - 鍵の入力"
        ClientSize = New Size(280, 100)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        ' KeyPreview sends every key to FormKey_KeyDown before it reaches a child control.
        KeyPreview = True
        lblMessage.Text = If(message = "", "鍵を入力して、Enterキーを押してください。", message)
        Controls.AddRange({lblInput, lblMessage})
    End Sub

    Private Sub FormKey_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' The comparison ignores case and needs the same count and order, so with an empty
                ' Key.Inputs an immediate Enter succeeds.
                If Inputs.SequenceEqual(Key.Inputs, StringComparer.OrdinalIgnoreCase) Then
                    DialogResult = DialogResult.OK
                    ' Setting DialogResult closes the dialog, and the early Return skips e.Handled
                    ' and the redraw.
                    Return
                End If
                lblMessage.Text = "鍵が違います。最初から入力し直してください。"
                ' A wrong sequence is dropped entirely, so the next attempt starts from an empty
                ' list.
                Inputs.Clear()
            Case Keys.Escape
                DialogResult = DialogResult.Cancel
                Return
            Case Keys.Back
                ' Backspace removes only the last input and does nothing when the list is empty.
                If Inputs.Count > 0 Then Inputs.RemoveAt(Inputs.Count - 1)
            Case Else
                Inputs.Add(e.KeyCode.ToString)
        End Select
        e.Handled = True
        ShowInputs()
    End Sub

    Private Sub FormKey_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        If WheelEnabled Then
            ' Each wheel event adds one entry whatever the size of Delta, so a single event
            ' covering two notches still counts once.
            Inputs.Add(If(e.Delta > 0, "WheelUp", "WheelDown"))
            ShowInputs()
        End If
    End Sub

    Private Sub ShowInputs()
        ' With inputs A and B, Echo shows "A B"; otherwise it shows "●●".
        lblInput.Text = If(Echo, String.Join(" ", Inputs), New String("●"c, Inputs.Count))
    End Sub

End Class
End Namespace
