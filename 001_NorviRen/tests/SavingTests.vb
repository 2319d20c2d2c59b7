Imports NorviRen

''' <summary>
''' Checks when Form1 writes its text to the sequence file. Each save option is set by clicking its
''' box in Form_Options, a known edit is made, and the file is read back before and after the event
''' that option names. It also checks the Options window, and that editing the keywords file checks
''' the text again.
''' </summary>
Public Class SavingTests
    Inherits EditorTest

    Private Function Saved() As String
        Return IO.File.ReadAllText(SequenceFile).TrimEnd()
    End Function

    ' Each option box, clicked as a user would, reaches Form1 through SetSaveMethod.
    Private Sub SetOption(ByVal box As CheckBox, ByVal value As Boolean)
        ' A click toggles the box, so it is sent only when the box differs from the wanted value.
        If box.Checked <> value Then Raise(box, "OnClick", EventArgs.Empty)
    End Sub

    Private Sub Edit(ByVal f As Form1)
        ' Column 4 is the end of "Beep", so each Edit appends one "x".
        SelectText(f, 0, 4)
        f.RTB.SelectedText = "x"
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub SaveCommand_WritesTheModifiedText()
        Dim f As Form1 = Start("Beep")
        SetOption(Options.cb_SaveMethod5, False)
        Edit(f)
        Assert.Equal(Color.MistyRose, f.RTB.BackColor)
        Assert.Equal("Beep", Saved())
        f.menu_Save.PerformClick()
        Assert.Equal("Beepx", Saved())
        Assert.Equal(Color.Cornsilk, f.RTB.BackColor)
    End Sub

    <Fact>
    Public Sub EachOption_SavesOnItsEventOnly()
        Dim f As Form1 = Start("Beep")
        SetOption(Options.cb_SaveMethod5, False)
        ' events(i) pairs with boxes(i): an edit, Enter released, focus lost, Ctrl+S.
        Dim events() As Action = {
            Sub() Edit(f),
            Sub() Raise(f.RTB, "OnKeyUp", New KeyEventArgs(Keys.Enter)),
            Sub() Raise(f.RTB, "OnLostFocus", EventArgs.Empty),
            Sub() Raise(f, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.S))}
        Dim boxes() As CheckBox = {Options.cb_SaveMethod1, Options.cb_SaveMethod2, Options.cb_SaveMethod3, Options.cb_SaveMethod4}
        For i As Integer = 0 To 3
            Edit(f)
            Dim before As String = Saved()
            events(i)()
            ' With the option off, the event must leave the file unchanged.
            Assert.Equal(before, Saved())
            SetOption(boxes(i), True)
            Edit(f)
            events(i)()
            Assert.Equal(f.RTB.Text.TrimEnd(), Saved())
            ' Switched off again so the next round tests only its own option.
            SetOption(boxes(i), False)
        Next
        Dim last As String = Saved()
        Edit(f)
        CloseForm()
        ' With the four options and saving on close all off, closing keeps the last saved text.
        Assert.Equal(last, Saved())

        f = Start("Beep")
        SetOption(Options.cb_SaveMethod5, True)
        Edit(f)
        CloseForm()
        Assert.Equal("Beepx", Saved())
    End Sub

    <Fact>
    Public Sub OptionsCommand_ShowsTheOptionsWindow()
        Dim f As Form1 = Start("Beep")
        f.menu_Options.PerformClick()
        Assert.True(Options.Visible)
        Assert.Equal(1.0, Options.Opacity)
        Assert.NotNull(Options.chk_EditKeywordsFile.Image)
        Assert.NotNull(Options.Icon)
    End Sub

    ' The test plays the user: while the editor is open, it adds a keyword to the file and
    ' closes the editor; the line that used it then is good.
    <Fact>
    Public Sub EditKeywordsFile_ReloadsTheKeywordsAndRecolours()
        Dim keywords As String = IO.Path.Combine(Here, "Keywords.txt")
        Dim original As String = IO.File.ReadAllText(keywords)
        Dim f As Form1 = Start("jump 5")
        Try
            Dim user As New Threading.Thread(
                Sub()
                    Dim editor As Process = Nothing
                    Do While editor Is Nothing
                        Threading.Thread.Sleep(100)
                        ' Polls the process list, reading each command line from /proc, until one
                        ' holding notepad.exe shows up; it then adds a keyword and kills that
                        ' process.
                        editor = Process.GetProcesses().FirstOrDefault(Function(p) CommandLine(p.Id).Contains("notepad.exe"))
                    Loop
                    IO.File.AppendAllText(keywords, vbLf & "Jump number" & vbLf)
                    editor.Kill()
                End Sub)
            user.Start()
            Raise(Options.chk_EditKeywordsFile, "OnClick", EventArgs.Empty)
            Assert.Equal("Jump 5", f.RTB.Lines(0))
        Finally
            ' Restores the keywords file even when an assertion fails, so later tests see it
            ' unchanged.
            IO.File.WriteAllText(keywords, original)
        End Try
    End Sub

    Private Shared Function CommandLine(ByVal pid As Integer) As String
        Try
            Return IO.File.ReadAllText("/proc/" & pid & "/cmdline")
        Catch
            ' A process that is gone or unreadable gives "", so the polling simply goes on.
            Return ""
        End Try
    End Function

End Class
