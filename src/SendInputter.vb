Imports System.Runtime.InteropServices

''' <summary>
''' 擬似的なマウス入力の送出
''' </summary>
Public Class SendInputter

    Public Enum MouseEvents As Integer
        CursolMove = &H1        'MOUSEEVENTF_MOVE
        ButtonRightDown = &H8   'MOUSEEVENTF_RIGHTDOWN
        ButtonRightUp = &H10    'MOUSEEVENTF_RIGHTUP
    End Enum

    ''' <summary>
    ''' Sequential layout keeps the fields in their declared order, the order in which SendInput
    ''' reads them.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure MOUSEINPUT
        Public dx As Integer
        Public dy As Integer
        Public mouseData As Integer
        Public dwFlags As Integer
        Public time As Integer
        Public dwExtraInfo As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure INPUT
        Public type As Integer  'INPUT_MOUSE = 0
        Public mi As MOUSEINPUT
    End Structure

    <DllImport("user32.dll")>
    Private Shared Function SendInput(nInputs As Integer, pInputs() As INPUT, cbSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' Only the mouse form of INPUT is built: type 0, with the flags, movement and data copied into
    ''' mi, while time and dwExtraInfo keep their zero defaults.
    ''' </summary>
    Public Shared Function MakeInputSet(mouseEvent As MouseEvents, dx As Integer, dy As Integer, data As Integer) As INPUT
        Return New INPUT With {.type = 0, .mi = New MOUSEINPUT With {.dx = dx, .dy = dy, .mouseData = data, .dwFlags = mouseEvent}}
    End Function

    ''' <returns>送出できた入力の数</returns>
    Public Shared Function Send(inputs() As INPUT) As Integer
        ' cbSize is the marshaled size of one INPUT, which SendInput uses to step through the
        ' array; a result smaller than inputs.Length means some events were not inserted.
        Return SendInput(inputs.Length, inputs, Marshal.SizeOf(GetType(INPUT)))
    End Function

End Class
