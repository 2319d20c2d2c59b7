' An options window that stays on top and is hidden instead of destroyed when closed, so its
' checkbox states are kept for the next time it is shown. Each click on one of the five
' save-method checkboxes copies all of them into Form1's save flags. Editing the keywords file
' hides both windows, reloads the keywords after Notepad returns, then recolours Form1's editor
' and restores its selection and scroll position.
Imports System.Windows.Forms

Public Class Form_Options

    Private Sub Form_Options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = AppTitleAndVersion(False) & " - Options"

        Me.DoubleBuffered = False
        Me.TopMost = True
        Me.Opacity = 1
    End Sub

    Private Sub Form_OptionsFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Instead of closing hide the form
        Me.Hide()                'Hide the form when the user closes it.
        ' Cancelling keeps the instance alive for reuse; a Windows shutdown is let through so the
        ' session can end.
        If e.CloseReason <> CloseReason.WindowsShutDown Then e.Cancel = True
    End Sub

    Private Sub Form_Options_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' Position clamping is skipped while EventsAreEnabled is False.
        If EventsAreEnabled = False Then Return
        LimitFormPosition_CompletelyVisible(Me)
    End Sub

    Private Sub SaveMethods_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_SaveMethod1.Click, cb_SaveMethod2.Click, cb_SaveMethod3.Click, cb_SaveMethod4.Click, cb_SaveMethod5.Click
        SetSaveMethod()
    End Sub
    Friend Sub SetSaveMethod()
        ' Checkbox 1 maps to Save_EachChange through checkbox 5 to Save_ClosingApp, so the
        ' checkbox order matters.
        Form1.Save_EachChange = cb_SaveMethod1.Checked
        Form1.Save_ChangingLine = cb_SaveMethod2.Checked
        Form1.Save_LoosingFocus = cb_SaveMethod3.Checked
        Form1.Save_CTRL_S = cb_SaveMethod4.Checked
        Form1.Save_ClosingApp = cb_SaveMethod5.Checked
    End Sub


    ' =================================================================================================
    ' OPEN KEYWORD FILE
    ' =================================================================================================
    Private Sub chk_EditKeywordsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_EditKeywordsFile.Click
        Form1.WindowState = FormWindowState.Minimized                          ' minimize the Form
        Me.Visible = False

        NotepadProcess_StartAndWait(Application.StartupPath & "\Keywords.txt") ' open Keywords.txt
        LoadKeywords()                                                         ' reload the keywords colors

        ' Events stay off while the whole text is recoloured and the scrollbars are reset, so
        ' handlers ignore these programmatic changes.
        EventsAreEnabled = False
        Dim d As SyntaxRichTextBox.ScrollData
        Form1.RTB.SaveSelectionAndScroll(d)

        Form1.RTB.ColorAllLines()

        Form1.RTB.ScrollBars = RichTextBoxScrollBars.None
        Form1.RTB.ScrollBars = RichTextBoxScrollBars.Both
        Form1.ApplyEditorProps(True)
        EventsAreEnabled = True

        Form1.WindowState = FormWindowState.Normal                             ' return the Form to Normal state
        Me.Visible = True                                                      ' show Me (form) again

        ' This uses the state saved before recolouring and runs only after Form1 is back in Normal
        ' state.
        Form1.RTB.RestoreSelectionAndScroll(d)
        Me.Refresh()
    End Sub

End Class
