''' <summary>
''' Starts FormMain as the program does, over a registry folder of the test's own, and reaches
''' into it as the tray and the menus would. Each test gets a new instance; Dispose ends the
''' program.
''' </summary>
Public MustInherit Class Launcher
    Implements IDisposable

    Protected Shared ReadOnly ProgramDirectory As String = IO.Path.GetDirectoryName(Setting.Manager.SystemSettingsFileName)
    Protected Shared ReadOnly RegistryPath As String = IO.Path.Combine(ProgramDirectory, "LaunchMenu")
    ''' <summary>
    ''' Each test script adds a line here: its name and arguments.
    ''' </summary>
    Protected Shared ReadOnly RanFile As String = IO.Path.Combine(ProgramDirectory, "ran.txt")

    Private Const Flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    Protected Form As FormMain
    ''' <summary>
    ''' Answers OK to every dialog unless the test says otherwise.
    ''' </summary>
    Protected ReadOnly Dialogs As New DialogAnswerer(DialogResult.OK)

    ''' <summary>
    ''' Lays the registry folder anew: a name ending in "/" is a folder, a name ending in ".sh" a
    ''' script that records its run, any other name a text file.
    ''' </summary>
    Protected Shared Sub Registry(ParamArray entries() As String)
        If IO.Directory.Exists(RegistryPath) Then IO.Directory.Delete(RegistryPath, True)
        IO.Directory.CreateDirectory(RegistryPath)
        IO.File.Delete(RanFile)
        For Each entry As String In entries
            Dim path As String = IO.Path.Combine(RegistryPath, entry)
            If entry.EndsWith("/") Then
                IO.Directory.CreateDirectory(path)
            ElseIf entry.EndsWith(".sh") Then
                IO.File.WriteAllText(path, "#!/bin/sh" & vbLf & "echo ""$(basename ""$0"") $*"" >> '" & RanFile & "'" & vbLf)
                Process.Start("chmod", "+x """ & path & """").WaitForExit()
            Else
                IO.File.WriteAllText(path, entry)
            End If
        Next
    End Sub

    Protected Shared Function Ran() As String
        Return If(IO.File.Exists(RanFile), IO.File.ReadAllText(RanFile), "")
    End Function

    ''' <summary>
    ''' Copies a text as a user does in another program: xclip, not this process, owns the clipboard.
    ''' </summary>
    Protected Shared Sub Copy(text As String)
        Dim xclip As Process = Process.Start(New ProcessStartInfo("xclip", "-selection clipboard") With {.UseShellExecute = False, .RedirectStandardInput = True})
        xclip.StandardInput.Write(text)
        xclip.StandardInput.Close()
        xclip.WaitForExit()
        WaitFor(Function() Clipboard.GetText = text)
    End Sub

    ''' <summary>
    ''' Writes the system settings file (defaults changed by configure, or the text given), or
    ''' deletes it, then starts the program as LaunchTime.exe does and waits until it has shown
    ''' itself.
    ''' </summary>
    Protected Function Start(Optional configure As Action(Of Setting.SystemParameter) = Nothing, Optional settingsText As String = Nothing, Optional waitShown As Boolean = True) As FormMain
        Setting.Manager.SystemSettings = New Setting.SystemParameter
        Setting.Manager.KeySettings = New Setting.KeyParameter
        IO.File.Delete(Setting.Manager.SystemSettingsFileName)
        If configure IsNot Nothing Then
            Dim settings As New Setting.SystemParameter
            configure(settings)
            WriteSettings(settings)
        End If
        If settingsText IsNot Nothing Then IO.File.WriteAllText(Setting.Manager.SystemSettingsFileName, settingsText)
        Form = New FormMain
        Form.Show()
        If waitShown Then WaitFor(Function() Form.ntfTrayIcon.Visible)
        Return Form
    End Function

    Protected Shared Sub WriteSettings(settings As Setting.SystemParameter)
        Using stream As New IO.FileStream(Setting.Manager.SystemSettingsFileName, IO.FileMode.Create)
            Call New Xml.Serialization.XmlSerializer(GetType(Setting.SystemParameter)).Serialize(stream, settings)
        End Using
    End Sub

    ''' <summary>
    ''' Runs the message loop until the condition holds, and fails the test if it never does.
    ''' </summary>
    Protected Shared Sub WaitFor(condition As Func(Of Boolean), Optional milliseconds As Integer = 5000)
        Dim watch As Stopwatch = Stopwatch.StartNew
        Do Until condition() OrElse watch.ElapsedMilliseconds > milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Assert.True(condition(), "the condition did not come true in time")
    End Sub

    ''' <summary>
    ''' Calls a member of FormMain that the program reaches through events.
    ''' </summary>
    Protected Function Run(name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(FormMain).GetMethod(name, Flags).Invoke(Form, args)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Protected Function Member(Of T)(name As String) As T
        Dim field As Reflection.FieldInfo = GetType(FormMain).GetField(name, Flags)
        Return CType(If(field IsNot Nothing, field.GetValue(Form), GetType(FormMain).GetProperty(name, Flags).GetValue(Form)), T)
    End Function

    ''' <summary>
    ''' Clicks the tray icon with this button, as the notification area does.
    ''' </summary>
    Protected Sub ClickTray(button As MouseButtons)
        Run("ntfTrayIcon_MouseUp", Form.ntfTrayIcon, New MouseEventArgs(button, 1, 0, 0, 0))
    End Sub

    ''' <summary>
    ''' Opens the launch menu by a left click and returns the texts of its entries.
    ''' </summary>
    Protected Function OpenLaunchMenu() As String()
        ClickTray(MouseButtons.Left)
        WaitFor(Function() Form.ctxLaunchMenu.Visible)
        Return Entries(Form.ctxLaunchMenu)
    End Function

    ''' <summary>
    ''' The texts of a layer's visible registry entries: folders and files, without the close,
    ''' batch and open items.
    ''' </summary>
    Protected Shared Function Entries(strip As ToolStrip) As String()
        Return strip.Items.OfType(Of ToolStripMenuItem).Where(Function(item) item.Available AndAlso item.ShortcutKeys = Keys.None AndAlso Not item.Text.EndsWith("(&C)")).Select(Function(item) item.Text).ToArray
    End Function

    Protected Function Item(strip As ToolStrip, text As String) As ToolStripMenuItem
        Return strip.Items.OfType(Of ToolStripMenuItem).First(Function(entry) entry.Text.StartsWith(text))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dialogs.Dispose()
        If Form IsNot Nothing AndAlso Not Form.IsDisposed Then Form.Close()
        Application.DoEvents()
    End Sub

End Class

''' <summary>
''' Answers each modal dialog that the program opens (a message box, InputBox, the key dialog)
''' from a timer on the UI thread, and records its text.
''' </summary>
Public Class DialogAnswerer
    Implements IDisposable

    Private WithEvents Clock As New Timer With {.Interval = 50}
    Public Answer As Action(Of Form)
    Private ReadOnly Seen As New List(Of Form)
    Public ReadOnly Texts As New List(Of String)

    Sub New(result As DialogResult)
        AnswerWith(result)
        Clock.Start()
    End Sub

    ''' <summary>
    ''' Answers by the button of that result, as a user's click would.
    ''' </summary>
    Public Sub AnswerWith(result As DialogResult)
        Answer = Sub(dialog) Press(dialog, result)
    End Sub

    Public Shared Sub Press(dialog As Form, result As DialogResult)
        Dim button As Button = Descendants(dialog).OfType(Of Button).FirstOrDefault(Function(b) b.DialogResult = result)
        If button IsNot Nothing Then button.PerformClick() Else dialog.DialogResult = result
    End Sub

    Public Shared Function Descendants(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(child) {child}.Concat(Descendants(child)))
    End Function

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not Seen.Contains(f)).ToArray
            Seen.Add(dialog)
            Dim message As Reflection.FieldInfo = dialog.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Texts.Add(If(message IsNot Nothing, CStr(message.GetValue(dialog)), dialog.Text))
            Answer(dialog)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Dispose()
    End Sub

End Class
