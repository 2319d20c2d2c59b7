Imports NorviRen

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts Form1, the default instance that the modules use, on a sequence file of the test's own,
''' in the runner's folder, which is Application.StartupPath.
''' </summary>
Public MustInherit Class EditorTest
    Implements IDisposable

    Protected ReadOnly Here As String = Application.StartupPath
    Protected ReadOnly SequenceFile As String = IO.Path.Combine(Here, "Test.txt")
    Protected ReadOnly IniFile As String = IO.Path.Combine(Here, "xunit.console_INI.txt")
    Protected Shared ReadOnly KeywordColor As Color = Color.FromArgb(100, 0, 0)
    Protected Shared ReadOnly TextColor As Color = Color.FromArgb(0, 0, 220)
    Protected Shared ReadOnly CommentColor As Color = Color.FromArgb(0, 50, 50)

    Protected Sub New()
        IO.File.Delete(IniFile)
        Global.NorviRen.My.MyProject.Forms.Form_Options = Nothing
    End Sub

    Protected ReadOnly Property Options As Form_Options
        Get
            Return Global.NorviRen.My.MyProject.Forms.Form_Options
        End Get
    End Property

    Protected Function Start(ByVal text As String) As Form1
        IO.File.WriteAllText(SequenceFile, text)
        FileName = SequenceFile
        Return Show()
    End Function

    Private Shown As Form1

    ' Each start begins with events off, as the program's own start does.
    Protected Function Show() As Form1
        EventsAreEnabled = False
        Shown = Global.NorviRen.My.MyProject.Forms.Form1
        Shown.Show()
        Application.DoEvents()
        Return Shown
    End Function

    Protected Sub CloseForm()
        Shown.Close()
    End Sub

    Protected Function ColorAt(ByVal f As Form1, ByVal line As Integer, Optional ByVal column As Integer = 0) As Color
        f.RTB.Select(f.RTB.GetFirstCharIndexFromLine(line) + column, 1)
        Return f.RTB.SelectionColor
    End Function

    Protected Sub SelectText(ByVal f As Form1, ByVal line As Integer, ByVal column As Integer, Optional ByVal length As Integer = 0)
        f.RTB.Select(f.RTB.GetFirstCharIndexFromLine(line) + column, length)
    End Sub

    ''' <summary>
    ''' Raises an event the way the control itself does, through its protected On... method.
    ''' </summary>
    Protected Shared Sub Raise(ByVal c As Control, ByVal onEvent As String, ByVal e As EventArgs)
        Dim m As Reflection.MethodInfo = c.GetType.GetMethod(onEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {e.GetType}, Nothing)
        m.Invoke(c, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Sends a window message to the control, as the keyboard or the mouse does.
    ''' </summary>
    Protected Shared Sub Send(ByVal c As Control, ByVal msg As Integer, ByVal wParam As Integer)
        Dim m As Message = Message.Create(c.Handle, msg, New IntPtr(wParam), IntPtr.Zero)
        c.GetType.GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(c, {m})
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseForm()
        Global.NorviRen.My.MyProject.Forms.Form_Options = Nothing
    End Sub

End Class
