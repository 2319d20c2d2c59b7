''' <summary>
''' Main editor window: it loads the file FileName names into RTB, shows the text and its Save, Edit
''' and Go menus only when that file exists, and writes the text back on the events the Save_ flags
''' switch on. Start-up reads the settings, sets the save method, loads the file and restores the
''' view, and only then sets EventsAreEnabled, so text put in while loading neither saves nor marks
''' a change. MistyRose marks an unsaved edit, Cornsilk a saved text.
''' </summary>
Public Class Form1

    ' Set by Form_Options.SetSaveMethod: the events that save the text.
    Friend Save_EachChange As Boolean
    Friend Save_ChangingLine As Boolean
    Friend Save_LoosingFocus As Boolean
    Friend Save_CTRL_S As Boolean
    ''' <summary>
    ''' Read in the handlers below: Save_EachChange in RTB_TextChanged, Save_LoosingFocus in
    ''' RTB_LostFocus, Save_CTRL_S in Form1_KeyDown and Save_ClosingApp in Form1_FormClosing.
    ''' </summary>
    Friend Save_ClosingApp As Boolean

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GCI = Globalization.CultureInfo.InvariantCulture
        Me.Text = AppTitleAndVersion()
        ' Load_INI runs before SetSaveMethod and LoadFile so both see the stored settings; the
        ' selection is restored only after the loaded text is in RTB.
        Load_INI()
        Form_Options.SetSaveMethod()
        LoadFile()
        ShowHideTextAndTools()
        RTB.RestoreSelectionAndScroll(OldScrollData)
        RTB.ShowLinesCount()
        ' Comes after LoadFile, since new text can leave the shown zoom out of step with the track
        ' bar.
        ApplyEditorProps(True)
        EventsAreEnabled = True
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Save_INI runs even when the text is not saved, so the window's settings are kept either
        ' way.
        If Save_ClosingApp Then SaveRTBText_IfChanged()
        Save_INI()
    End Sub

    ' =================================================================================================
    ' EDITOR STATE
    ' =================================================================================================
    ''' <summary>
    ''' Puts the editor's settings back after its text was replaced. After a new RTF the control may
    ''' show another zoom than ZoomFactor reports, and setting the same value does nothing, so
    ''' ForceZoom passes through 1 first.
    ''' </summary>
    Friend Sub ApplyEditorProps(ByVal ForceZoom As Boolean)
        If ForceZoom Then RTB.ZoomFactor = 1
        ' The bar counts tenths: 15 gives 1.5, 20 gives 2.0.
        RTB.ZoomFactor = tkbar_Zoom.Value / 10.0F
    End Sub

    ''' <summary>
    ''' The text and the commands that work on it are shown only while a file is loaded.
    ''' </summary>
    Friend Sub ShowHideTextAndTools()
        ' An empty or missing name hides RTB and disables Save, Edit and Go, while Open stays
        ' usable.
        Dim loaded As Boolean = FileExists(FileName)
        RTB.Visible = loaded
        menu_Save.Enabled = loaded
        menu_Edit.Enabled = loaded
        menu_Go.Enabled = loaded
    End Sub

    Friend Sub SetBackColor_Saved()
        RTB.BackColor = Color.Cornsilk
    End Sub

    Friend Sub SaveRTBText_IfChanged()
        ' With nothing changed, no trigger rewrites the file. The flag is cleared and the colour
        ' set only after the write returns, so a failing write leaves the text marked unsaved.
        If Not RTB.TextModified Then Return
        IO.File.WriteAllLines(FileName, RTB.Lines)
        RTB.TextModified = False
        SetBackColor_Saved()
    End Sub

    Private Sub RTB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTB.TextChanged
        ' Off during the start and while menu_Open loads a file, so text the program puts in is
        ' not taken as an edit.
        If Not EventsAreEnabled Then Return
        ' Every edit is written at once here, so the MistyRose of the other branch never shows.
        If Save_EachChange Then
            SaveRTBText_IfChanged()
        Else
            RTB.BackColor = Color.MistyRose        ' modified, not saved
        End If
    End Sub

    Private Sub RTB_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles RTB.LostFocus
        If Save_LoosingFocus Then SaveRTBText_IfChanged()
    End Sub

    ' =================================================================================================
    ' KEYS
    ' =================================================================================================
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Every key going down passes here, also those that a menu shortcut takes.
        If Not KeysDown.Contains(keyData And Keys.KeyCode) Then KeysDown.Add(keyData And Keys.KeyCode)
        ' Base processing still runs, so menu shortcuts keep working. The key recorded above is
        ' masked with Keys.KeyCode, so Ctrl+Z stores Z alone, and the Contains check keeps a held,
        ' repeating key from being added twice.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub Form1_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        KeysDown.Remove(e.KeyCode)
    End Sub

    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Only exactly Ctrl+S matches, not Ctrl+Shift+S; the key press is suppressed even with
        ' Save_CTRL_S off.
        If e.KeyData = (Keys.Control Or Keys.S) Then
            If Save_CTRL_S Then SaveRTBText_IfChanged()
            e.SuppressKeyPress = True
        End If
    End Sub

    ' =================================================================================================
    ' MENU
    ' =================================================================================================
    Private Sub menu_Open_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Open.Click
        Dim OldFileName As String = FileName
        LoadFileDialog()
        ' Choosing the file already open also counts as a cancel, so nothing is reloaded.
        If FileName = OldFileName Then Return   ' cancelled
        EventsAreEnabled = False
        LoadFile()
        ShowHideTextAndTools()
        ApplyEditorProps(True)
        EventsAreEnabled = True
    End Sub
    Private Sub menu_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Save.Click
        SaveRTBText_IfChanged()
    End Sub
    Private Sub menu_Options_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Options.Click
        Form_Options.Show()
    End Sub
    Private Sub menu_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Exit.Click
        Me.Close()
    End Sub

    Private Sub EditAndGo_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Edit.DropDownOpening, menu_Go.DropDownOpening
        ' While a menu is open, its items show whether each command can run at that moment.
        menu_Undo.Enabled = RTB.Editor_CanUndo
        menu_Redo.Enabled = RTB.Editor_CanRedo
        menu_HistoryBack.Enabled = RTB.Editor_CanHistoryBack
        menu_HistoryForward.Enabled = RTB.Editor_CanHistoryForward
    End Sub
    Private Sub EditAndGo_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Edit.DropDownClosed, menu_Go.DropDownClosed
        ' The shortcut keys stay on: each command checks for itself whether it can run.
        menu_Undo.Enabled = True
        menu_Redo.Enabled = True
        menu_HistoryBack.Enabled = True
        menu_HistoryForward.Enabled = True
    End Sub

    Private Sub menu_Undo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Undo.Click
        RTB.ExecUndo()
    End Sub
    Private Sub menu_Redo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Redo.Click
        RTB.ExecRedo()
    End Sub
    Private Sub menu_HistoryBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_HistoryBack.Click
        RTB.History_Back()
    End Sub
    Private Sub menu_HistoryForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_HistoryForward.Click
        RTB.History_Forward()
    End Sub
    Private Sub menu_Cut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Cut.Click
        RTB.ExecCut()
    End Sub
    Private Sub menu_Copy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Copy.Click
        RTB.ExecCopy()
    End Sub
    Private Sub menu_Paste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Paste.Click
        RTB.ExecPaste()
    End Sub
    Private Sub menu_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Delete.Click
        RTB.ExecDelete()
    End Sub
    Private Sub menu_Indent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Indent.Click
        ' 1 adds one tab to each selected line, -1 removes one.
        RTB.IndentSelectedLines(1)
    End Sub
    Private Sub menu_Outdent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Outdent.Click
        RTB.IndentSelectedLines(-1)
    End Sub
    Private Sub menu_Comment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Comment.Click
        RTB.CommentSelectedLines(True)
    End Sub
    Private Sub menu_Uncomment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Uncomment.Click
        RTB.CommentSelectedLines(False)
    End Sub
    Private Sub menu_TabsToSpaces_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_TabsToSpaces.Click
        RTB.ExecReplaceTabsWithSpaces()
    End Sub
    Private Sub menu_SpacesToTabs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_SpacesToTabs.Click
        RTB.ExecReplaceSpacesWithTabs()
    End Sub
    Private Sub menu_NextOccurrence_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_NextOccurrence.Click
        RTB.GoToNextOccurrence()
    End Sub
    Private Sub menu_Declaration_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Declaration.Click
        RTB.GoToDeclaration()
    End Sub

    ' =================================================================================================
    ' ZOOM AND TRANSPARENCY
    ' =================================================================================================
    Private Sub tkbar_Zoom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tkbar_Zoom.ValueChanged
        ' False: only the bar moved, so the zoom is set without passing through 1.
        ApplyEditorProps(False)
    End Sub
    Private Sub tkbar_Transparency_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tkbar_Transparency.ValueChanged
        ' The bar is a percentage: 70 gives 0.7; / divides in floating point, so the result is not
        ' cut to 0.
        Me.Opacity = tkbar_Transparency.Value / 100
    End Sub

End Class
