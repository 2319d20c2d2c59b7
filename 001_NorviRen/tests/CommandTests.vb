Imports NorviRen

''' <summary>
''' Drives Form1's Edit and Go commands through their menu items' PerformClick on a freshly started
''' file, then checks RTB's lines, its selection and the clipboard. Keyboard and mouse input reaches
''' the control in one of two ways: Raise calls its protected On... methods, and Send passes window
''' messages straight to its WndProc. Each start text joins its lines with vbLf, a single character,
''' so an index into RTB counts each line break once.
''' </summary>
Public Class CommandTests
    Inherits EditorTest

    ''' <summary>
    ''' Windows message numbers for Send. For WM_MOUSEWHEEL the wheel delta goes in the high word of
    ''' wParam, so 120 * 65536 is one notch up, and key flags go in the low word, where MK_CONTROL
    ''' means Ctrl is held.
    ''' </summary>
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_MOUSEWHEEL As Integer = &H20A
    Private Const MK_CONTROL As Integer = &H8

    <Fact>
    Public Sub UndoAndRedo_GoBackAndForthThroughTheControlsSnapshots()
        Dim f As Form1 = Start("Beep" & vbLf & "Wait 1")
        Assert.False(f.RTB.Editor_CanUndo)
        SelectText(f, 0, 0, 4)
        f.menu_Delete.PerformClick()
        Assert.Equal("", f.RTB.Lines(0))
        Assert.True(f.RTB.Editor_CanUndo)
        ' Ctrl+Z from the keyboard: Ctrl goes down first, which is no edit.
        Raise(f.RTB, "OnKeyDown", New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        ' One undo brings back both lines, so the delete was a single step.
        f.menu_Undo.PerformClick()
        Assert.Equal({"Beep", "Wait 1"}, f.RTB.Lines.Take(2))
        Assert.True(f.RTB.Editor_CanRedo)
        f.menu_Redo.PerformClick()
        Assert.Equal("", f.RTB.Lines(0))
        Assert.False(f.RTB.Editor_CanRedo)
    End Sub

    <Fact>
    Public Sub History_GoesBackAndForward()
        Dim f As Form1 = Start("Wait 1" & vbLf & "Beep" & vbLf & "Wait 2")
        SelectText(f, 0, 1)
        f.menu_NextOccurrence.PerformClick()
        Dim found As Integer = f.RTB.SelectionStart
        Assert.True(f.RTB.Editor_CanHistoryBack)
        ' Alt+Left from the keyboard: Alt goes down first and comes up last, and is no edit.
        Raise(f.RTB, "OnKeyDown", New KeyEventArgs(Keys.Menu Or Keys.Alt))
        f.menu_HistoryBack.PerformClick()
        Raise(f.RTB, "OnKeyUp", New KeyEventArgs(Keys.Menu))
        Assert.Equal(0, f.RTB.SelectionStart)
        Assert.True(f.RTB.Editor_CanHistoryForward)
        f.menu_HistoryForward.PerformClick()
        ' Forward returns to exactly where the jump landed.
        Assert.Equal(found, f.RTB.SelectionStart)
    End Sub

    <Fact>
    Public Sub CutCopyPasteAndDelete_ChangeTheText()
        Dim f As Form1 = Start("Beep" & vbLf & "Wait 1" & vbLf & "Wait 2")
        SelectText(f, 0, 0, 4)
        f.menu_Cut.PerformClick()
        Assert.Equal("Beep", Clipboard.GetText)
        Assert.Equal("", f.RTB.Lines(0))
        SelectText(f, 1, 0, 4)
        f.menu_Copy.PerformClick()
        Assert.Equal("Wait", Clipboard.GetText)
        SelectText(f, 0, 0)
        f.menu_Paste.PerformClick()
        Assert.Equal("Wait", f.RTB.Lines(0))
        SelectText(f, 2, 4, 2)
        f.menu_Delete.PerformClick()
        Assert.Equal("Wait", f.RTB.Lines(2))
    End Sub

    <Fact>
    Public Sub IndentAndOutdent_TheSelectedLines()
        Dim f As Form1 = Start("Beep" & vbLf & "Wait 1" & vbLf & "Wait 2")
        SelectText(f, 0, 1, 7)
        f.menu_Indent.PerformClick()
        Assert.Equal({vbTab & "Beep", vbTab & "Wait 1", "Wait 2"}, f.RTB.Lines.Take(3))
        f.menu_Outdent.PerformClick()
        Assert.Equal({"Beep", "Wait 1", "Wait 2"}, f.RTB.Lines.Take(3))
    End Sub

    <Fact>
    Public Sub CommentAndUncomment_TheSelectedLines()
        Dim f As Form1 = Start(vbTab & "Beep" & vbLf & vbTab & "Wait 1" & vbLf & "Wait 2")
        SelectText(f, 0, 1, 7)
        f.menu_Comment.PerformClick()
        ' The mark goes after the leading tab, not at column 0.
        Assert.Equal({vbTab & "'Beep", vbTab & "'Wait 1", "Wait 2"}, f.RTB.Lines.Take(3))
        f.menu_Uncomment.PerformClick()
        Assert.Equal({vbTab & "Beep", vbTab & "Wait 1", "Wait 2"}, f.RTB.Lines.Take(3))
    End Sub

    <Fact>
    Public Sub TabsToSpacesAndBack()
        Dim f As Form1 = Start(vbTab & "Beep" & vbLf & vbTab & vbTab & "Wait 1")
        f.menu_TabsToSpaces.PerformClick()
        ' Each tab becomes four spaces, and each run of four spaces turns back into a tab.
        Assert.Equal({"    Beep", "        Wait 1"}, f.RTB.Lines.Take(2))
        f.menu_SpacesToTabs.PerformClick()
        Assert.Equal({vbTab & "Beep", vbTab & vbTab & "Wait 1"}, f.RTB.Lines.Take(2))
    End Sub

    ' The word at the caret is looked for from the next line on, the last line too, and the
    ' search goes round to the top.
    <Fact>
    Public Sub NextOccurrence_FindsTheWordAtTheCaret()
        Dim f As Form1 = Start("Wait 1" & vbLf & "Beep" & vbLf & "Wait 2")
        SelectText(f, 0, 2)
        f.menu_NextOccurrence.PerformClick()
        Assert.Equal(f.RTB.GetFirstCharIndexFromLine(2), f.RTB.SelectionStart)
        Assert.Equal("Wait", f.RTB.SelectedText)
        SelectText(f, 2, 0)
        f.menu_NextOccurrence.PerformClick()
        Assert.Equal(0, f.RTB.SelectionStart)
    End Sub

    ' A declaration is the word standing whole, outside comments: "ax" and a comment do not count.
    <Fact>
    Public Sub Declaration_IsTheWordStandingWhole()
        Dim f As Form1 = Start("Print x" & vbLf & "ax 1" & vbLf & "Beep ' x" & vbLf & "SetName x 2")
        SelectText(f, 0, 6)
        f.menu_Declaration.PerformClick()
        ' In "SetName x 2", "SetName " takes 8 characters, so the x stands at column 8.
        Assert.Equal(f.RTB.GetFirstCharIndexFromLine(3) + 8, f.RTB.SelectionStart)
    End Sub

    ' Insert changes the caret's shape through user32 on Windows; here the editor goes on.
    <Fact>
    Public Sub InsertKey_LeavesTheEditorWorking()
        Dim f As Form1 = Start("Beep")
        Raise(f.RTB, "OnKeyDown", New KeyEventArgs(Keys.Insert))
        Raise(f.RTB, "OnKeyUp", New KeyEventArgs(Keys.Insert))
        Raise(f.RTB, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.True(f.RTB.Visible)
    End Sub

    ' Up reaches exactly the end of the line above; typing goes on at the caret, there and below.
    <Fact>
    Public Sub UpAndDown_MoveTheCaret_AndTypingGoesOnThere()
        Dim f As Form1 = Start("Wait 3" & vbLf & "Wait 3")
        SelectText(f, 1, 6)
        Send(f.RTB, WM_KEYDOWN, Keys.Up)
        Send(f.RTB, WM_CHAR, AscW("x"c))
        Send(f.RTB, WM_KEYDOWN, Keys.Down)
        Send(f.RTB, WM_CHAR, AscW("y"c))
        Assert.Equal({"Wait 3x", "Wait 3y"}, f.RTB.Lines.Take(2))
    End Sub

    ' Ctrl+wheel steps the zoom bar, and stops at its ends.
    <Fact>
    Public Sub ZoomAndTransparency_FollowTheirTrackBars()
        Dim f As Form1 = Start("Beep")
        f.tkbar_Zoom.Value = 40
        ' At 40, the bar's upper end, one notch up leaves it there; one notch down steps to 39.
        Send(f.RTB, WM_MOUSEWHEEL, 120 * 65536 + MK_CONTROL)
        Assert.Equal(40, f.tkbar_Zoom.Value)
        Send(f.RTB, WM_MOUSEWHEEL, -120 * 65536 + MK_CONTROL)
        Assert.Equal(39, f.tkbar_Zoom.Value)
        f.tkbar_Zoom.Value = 20
        Assert.Equal(2.0F, f.RTB.ZoomFactor)
        f.tkbar_Transparency.Value = 50
        ' 50 percent gives 0.5, compared to two decimal places.
        Assert.Equal(0.5, f.Opacity, 2)
    End Sub

End Class
