Imports NorviRen

''' <summary>
''' Checks which file Form1 opens at start: a FileName set beforehand, or else the one the settings
''' file names. Also checks how it copes with a missing path or file, the Open command, and that
''' window bounds, zoom, opacity, save options and selection come back on the next start.
''' </summary>
Public Class StartAndSettingsTests
    Inherits EditorTest

    <Fact>
    Public Sub Start_LoadsTheNamedFile_ElseTheOneTheSettingsName()
        Dim other As String = IO.Path.Combine(Here, "Other.txt")
        IO.File.WriteAllText(other, "Beep")
        IO.File.WriteAllLines(IniFile, {"FileName=" & other})
        ' Start sets FileName first, so it wins over the settings file's entry.
        Dim f As Form1 = Start("Wait 1")
        Assert.Equal(AppTitleAndVersion(), f.Text)
        Assert.Equal("Wait 1", f.RTB.Text)
        CloseForm()

        IO.File.WriteAllLines(IniFile, {"FileName=" & other})
        ' With no name set, the settings file's entry is used.
        FileName = ""
        f = Show()
        Assert.Equal("Beep", f.RTB.Text)
        Assert.True(f.RTB.Visible)
    End Sub

    <Fact>
    Public Sub Start_FindsAFileWhosePathIsGoneInSequences()
        ' This folder does not exist; the file is then found under Sequences in Here.
        FileName = "/gone/Example.txt"
        Dim f As Form1 = Show()
        Assert.Equal(IO.Path.Combine(Here, "Sequences", "Example.txt"), Pribevel.PlatformAdjustedFileName(FileName, ""))
        Assert.StartsWith("' An example sequence", f.RTB.Text)
    End Sub

    ' The test plays the user in the file dialog: it types the file's name and presses Open.
    ' The dialog starts at the current file, whose braces are no keys to type.
    <Fact>
    Public Sub OpenCommand_LoadsTheChosenFile()
        Dim f As Form1 = Start("Beep")
        FileName = IO.Path.Combine(Here, "Test {2}.txt")
        Dim chosen As String = IO.Path.Combine(Here, "Chosen.txt")
        IO.File.WriteAllText(chosen, "Wait 7")
        FileDialogUser.Choose(chosen)
        f.menu_Open.PerformClick()
        Assert.Equal(chosen, FileName)
        Assert.Equal("Wait 7", f.RTB.Text)
    End Sub

    <Fact>
    Public Sub Start_WithNoFile_HidesTheTextAndItsCommands()
        FileName = IO.Path.Combine(Here, "Missing.txt")
        Dim f As Form1 = Show()
        Assert.False(f.RTB.Visible)
        Assert.False(f.menu_Edit.Enabled)
    End Sub

    <Fact>
    Public Sub Settings_ComeBackAtTheNextStart()
        Dim f As Form1 = Start("Beep" & vbLf & "Wait 1" & vbLf & "Wait 2")
        ' Normal state, so the bounds set next are the ones stored.
        f.WindowState = FormWindowState.Normal
        f.Bounds = New Rectangle(40, 30, 700, 500)
        f.tkbar_Zoom.Value = 15
        f.tkbar_Transparency.Value = 70
        Options.cb_SaveMethod1.Checked = True
        Options.cb_SaveMethod5.Checked = False
        Options.SetSaveMethod()
        SelectText(f, 1, 1, 3)
        CloseForm()
        ' Cleared so the next start uses a new Form_Options, not the one set here.
        Global.NorviRen.My.MyProject.Forms.Form_Options = Nothing

        FileName = ""
        f = Show()
        Assert.Equal(SequenceFile, FileName)
        Assert.Equal(New Rectangle(40, 30, 700, 500), f.Bounds)
        Assert.Equal(15, f.tkbar_Zoom.Value)
        Assert.Equal(1.5F, f.RTB.ZoomFactor)
        Assert.Equal(0.7, f.Opacity, 2)
        Assert.True(f.Save_EachChange)
        Assert.False(f.Save_ClosingApp)
        Assert.Equal("ait", f.RTB.SelectedText)
        Assert.StartsWith("Ln: 2  Col: 2", f.Label_Lines.Text)
    End Sub

End Class
