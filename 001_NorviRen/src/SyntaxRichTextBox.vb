' Extends RichTextBox into a line-oriented script editor. Each line is checked against a keyword
' table and given background colours for active, comment and error lines, keywords are recoloured
' and rewritten in their table spelling, and a one-second timer recolours the visible lines after
' typing stops. Editing commands (indent, comment, cut, paste, delete, tab/space conversion) run
' with PaintEventEnabled cleared, which stops WM_PAINT and OnTextChanged here. They then recolour
' the touched lines, push an RTF snapshot onto the undo list and push a caret position onto the
' history list. The line-indexing methods read the RTB_Lines array, which is refreshed from Lines
' after text changes, and ScrollData carries view and selection positions across edits.
Option Explicit On
Option Strict On
Option Infer Off

Public Class SyntaxRichTextBox
    Inherits RichTextBox
    ''' <summary>
    ''' CreateCaret and ShowCaret set the caret shape on Windows: a 1-pixel bar for insert mode and
    ''' a wide block for overwrite mode.
    ''' </summary>
    Private Declare Function CreateCaret Lib "user32" (ByVal hWnd As IntPtr, ByVal hBitmap As IntPtr, ByVal nWidth As Int32, ByVal nHeight As Int32) As Integer
    Private Declare Function ShowCaret Lib "user32" (ByVal hWnd As IntPtr) As Integer

    ''' <summary>
    ''' Text colours and line backgrounds. The error, not-found and warning backgrounds keep red
    ''' above green by more than 10, which IsErrorOrWarningColor tests for; the active and comment
    ''' backgrounds do not.
    ''' </summary>
    Private Color_Text As Color = Color.FromArgb(0, 0, 220)
    Private Color_KeywordText As Color = Color.FromArgb(100, 0, 0)
    Private Color_CommentText As Color = Color.FromArgb(0, 50, 50)
    Private Color_CommentBack As Color = Color.FromArgb(200, 250, 180)
    Private Color_ActiveBack As Color = Color.FromArgb(255, 255, 160)
    Private Color_WarningBack As Color = Color.FromArgb(255, 220, 120)
    Private Color_NotFoundBack As Color = Color.FromArgb(255, 200, 170)
    Private Color_ErrorBack As Color = Color.FromArgb(255, 180, 150)

    ''' <summary>
    ''' Set by MarkErrorLine and cleared at the start of each checked line; while True, keyword
    ''' rewriting for that line is skipped.
    ''' </summary>
    Private LineWithErrors As Boolean

    Private OverwriteMode As Boolean
    Private LastClipboardOperationWasControlC As Boolean

    ''' <summary>
    ''' Undo list of RTF snapshots. Undo_Index counts the entries up to and including the current
    ''' state, so UndoBuffer(Undo_Index - 1) matches the text shown and entries from Undo_Index on
    ''' are redo states.
    ''' </summary>
    Private UndoBuffer As New List(Of UndoEntry)
    Private Undo_Index As Integer
    Private Structure UndoEntry
        Public ActionName As String
        Public RTF_Text As String
        Public FirstVisibleChar As Integer
        Public SelectionStart As Integer
        Public SelectionLength As Integer
    End Structure

    ''' <summary>
    ''' Navigation list of scroll and caret positions, indexed like the undo list but holding no
    ''' text.
    ''' </summary>
    Private HistoryBuffer As New List(Of HistoryEntry)
    Private History_Index As Integer
    Private Structure HistoryEntry
        Public ActionName As String
        Public FirstVisibleChar As Integer
        Public SelectionStart As Integer
        Public SelectionLength As Integer
    End Structure

    Private Const MK_CONTROL As Int32 = &H8
    Private Const WM_MOUSEWHEEL As Int32 = &H20A
    Private Const WM_PAINT As Int32 = &HF

    ''' <summary>
    ''' While False, WM_PAINT is swallowed, OnTextChanged does nothing and no undo or history entry
    ''' is recorded, so bulk edits neither flicker nor create intermediate snapshots.
    ''' </summary>
    Friend PaintEventEnabled As Boolean = True
    Private LastKeyPressed As Keys

    ''' <summary>
    ''' Set by KeyDown for any key that may have changed text and cleared once
    ''' UndoAndHistory_AddEntry records the state; it marks typing not yet recorded.
    ''' </summary>
    Private UndoAndHistoryTextReady As Boolean

    Friend TextChangedFlag As Boolean = False
    Friend TextMustBeIndented As Boolean = False
    Friend TextModified As Boolean = False
    ''' <summary>
    ''' Line where KeyUp last recorded an undo entry; -1 until then.
    ''' </summary>
    Private LastEditedLine As Integer = -1

    ''' <summary>
    ''' Debounce timer: every accepted text change restarts it, and it fires 1 second after the last
    ''' one.
    ''' </summary>
    Private WithEvents UpdateTimer As New Timer
    Private OldCursorLine As Integer = -1

    Friend Sub InitProps()
        ' AcceptsTab keeps the Tab key in the control, so KeyDown can indent a selection instead
        ' of focus moving on; WordWrap off keeps each text line on one row.
        AcceptsTab = True
        DetectUrls = False
        WordWrap = False
        HideSelection = False
        Font = New Font("Lucida Console", 15, FontStyle.Regular)
        AutoWordSelection = True
        AutoWordSelection = False
        ZoomFactor = 0.8F
        BackColor = Color.Cornsilk
    End Sub
    '============
    '===== Line_Column Count
    '============
    Private Function GetColumnFromCharIndex(charindex As Integer) As Integer
        ' Walks the characters of the line before charindex, jumping to the next multiple of 4 at
        ' each tab. For the line tab, x, tab, y at the index before y: tab gives 4, x gives 5, tab
        ' gives 5 + 3 = 8, so the column is 8, shown as 9. RTB_Lines must be current.
        Dim LineNum As Integer = GetLineFromCharIndex(charindex)
        Dim CharColumn As Integer = 0
        Dim CharByte As Integer = charindex - GetFirstCharIndexFromLine(LineNum)
        For n As Integer = 0 To CharByte - 1
            If RTB_Lines(LineNum)(n) = ControlChars.Tab Then
                CharColumn += 4 - CharColumn Mod 4 ' If tabsize=8 then 8 - CurrentColumn Mod 8
            Else
                CharColumn += 1
            End If
        Next

        Return CharColumn
    End Function

    ''' <summary>
    ''' Refreshes RTB_Lines first, then writes the caret's 1-based line, its tab-expanded column and
    ''' the line count to Form1.Label_Lines.
    ''' </summary>
    Friend Sub ShowLinesCount()
        RTB_Lines = Lines
        Dim LineNum As Integer = GetLineFromCharIndex(SelectionStart)
        Dim CharColumn As Integer = GetColumnFromCharIndex(SelectionStart)
        Form1.Label_Lines.Text = "Ln: " + (LineNum + 1).ToString + "  Col: " + (CharColumn + 1).ToString + "   Lines: " + RTB_Lines.Length.ToString
    End Sub

    '============
    '=====  COLORS
    '============
    Friend Function IsErrorOrWarningColor(c As Color) As Boolean
        ' Compares red with green plus 10: the error background (255, 180) gives True, while the
        ' active (255, 255) and comment (200, 250) backgrounds give False.
        If c.R > c.G + 10 Then
            Return True
        Else
            Return False
        End If
    End Function

    Friend Function Tokenize(l As String) As String()
        ' The line goes through ReplaceMultipleSpacesAndTabAndTrim and is lowercased, then split
        ' on single spaces; Tokens(0) is the first word.
        l = ReplaceMultipleSpacesAndTabAndTrim(l).ToLower
        Return l.Split(" "c)
    End Function

    Friend Sub ColorAllLines()
        ' Saves both flags, disables events, painting and the control, then checks and colours
        ' every line and restores the selection, the scroll and the saved flags. No WM_PAINT is
        ' processed until the pass ends.
        Dim ev_IsEnabled As Boolean = EventsAreEnabled
        Dim Pa_IsEnabled As Boolean = PaintEventEnabled
        Cursor.Current = Cursors.WaitCursor

        EventsAreEnabled = False
        PaintEventEnabled = False
        Me.Enabled = False

        RTB_Lines = Lines
        Dim SD As ScrollData
        SaveSelectionAndScroll(SD)
        For i As Integer = 0 To RTB_Lines.Length - 1

            ColorSingleLine_AndReplaceKeywords(i)
        Next
        RestoreSelectionAndScroll(SD)
        EventsAreEnabled = ev_IsEnabled
        PaintEventEnabled = Pa_IsEnabled
        Me.Enabled = True

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub ColorLines(startline As Integer, endline As Integer)
        ' Unlike ColorAllLines, it saves no flags and disables nothing itself: callers switch
        ' painting off first, and each ColorSingleLine puts back whatever flags it found.
        Cursor.Current = Cursors.WaitCursor

        RTB_Lines = Lines
        For i As Integer = startline To endline

            ColorSingleLine(i)
        Next

        Cursor.Current = Cursors.Default
    End Sub

    Friend Sub ColorSelectedLine()
        RTB_Lines = Lines
        ColorSingleLine(GetLineFromCharIndex(SelectionStart))
    End Sub

    Private Sub ColorSingleLine(i As Integer)
        ' Resets the line to the base text colour and active background and runs the syntax check
        ' on it. It then returns the caret to its old start with nothing selected, so any
        ' selection is collapsed.
        Dim Pa_IsEnabled As Boolean = PaintEventEnabled
        Dim ev_IsEnabled As Boolean = EventsAreEnabled
        EventsAreEnabled = False
        PaintEventEnabled = False
        Dim start As Integer = SelectionStart

        SelectLine(i)
        SelectionColor = Color_Text
        SelectionBackColor = Color_ActiveBack
        ColorSingleLine_AndReplaceKeywords(i)

        SelectionStart = start
        SelectionLength = 0

        EventsAreEnabled = ev_IsEnabled
        PaintEventEnabled = Pa_IsEnabled
        Me.Enabled = True
    End Sub

    Private Sub ColorSingleLine_AndReplaceKeywords(nline As Integer)
        ' Out-of-range and empty lines are left untouched; the index refers to RTB_Lines, so it
        ' must be current.
        If nline < 0 Or nline > RTB_Lines.Length - 1 Then Return
        Dim L As String = RTB_Lines(nline)
        If L = "" Then Exit Sub

        ' Every non-empty line is first reset to the base colours, so marks from an earlier check
        ' vanish before this one adds new ones.
        SelectLine(nline)
        SelectionColor = Color_Text
        SelectionBackColor = Color_ActiveBack
        ' A line of indentation alone holds no command, so it is no error either.
        If L.Trim = "" Then Exit Sub

        ' RemoveComments cuts L at the first apostrophe: c = -1 means no comment and 0 means a
        ' full comment line. Three spaces followed by 'note gives c = 3 with L emptied, so that
        ' line is painted as a comment from column 3.
        Dim c As Integer = RemoveComments(L)
        If c = 0 Or L = "" Then
            MarkCommentLine(nline, c)
        Else
            LineWithErrors = False


            Dim p As Integer
            Dim Tokens As String() = Tokenize(L.Trim.ToLowerInvariant)

            ' A first word in yyyy/MM/dd form is looked up as the keyword "date".
            If IsDate(Tokens(0)) Then Tokens(0) = "date"

            '===================================================================================
            '=====   check COMMANDS
            '===================================================================================
            p = Array.IndexOf(KeywordsLcase, Tokens(0))
            ' Syntax rule: a parameter list that is just "string" accepts any tail. Otherwise the
            ' token count must equal the parameters plus 1, each "number" slot must pass
            ' IsNumericField, and any other type marks the line. For a list {"number"}, a tail of
            ' ".5" passes, while no tail or two values fails.
            If p >= 0 Then       'is a Keyword
                Dim pa As String() = Params(p).ParamsArray
                'check syntax
                If pa.Length = 1 AndAlso pa(0) = "string" Then
                    'ok accept anything
                ElseIf Tokens.Length = pa.Length + 1 Then
                    For np As Integer = 0 To pa.Length - 1
                        Select Case pa(np)
                            Case "number" : If Not IsNumericField(Tokens(np + 1)) Then MarkErrorLine(nline)
                            Case "string" 'ok accept anything
                            Case Else : MarkErrorLine(nline)
                        End Select
                    Next
                Else
                    MarkErrorLine(nline)
                End If

                '===================================================================================
                '=====   check CONSTANTS
                '===================================================================================
            ElseIf Tokens(0).Length = 10 Then
                ' A 10-character first word that is no keyword must have underscores at positions
                ' 4 and 7 (0-based), as in abcd_ef_gh; abcdefghij is marked as an error.
                If Tokens(0)(4) <> "_"c Or Tokens(0)(7) <> "_"c Then MarkErrorLine(nline)

                '===================================================================================
                '=====   check synonyms
                '===================================================================================
            Else
                ' Any other first word is an error.
                MarkErrorLine(nline)
            End If


            '===================================================================================


            If c > -1 Then MarkCommentLine(nline, c)

            ' Comment colours go on after any error mark, so a trailing comment keeps its own
            ' colours. Keywords are rewritten only on lines without errors, and only before
            ' position c of the full line.
            If Not LineWithErrors Then ReplaceKeywords(nline, RTB_Lines(nline), c)

        End If
    End Sub
    ''' <summary>
    ''' Requires exactly yyyy/MM/dd. With Nothing as the provider the current culture is used, and
    ''' '/' in the format stands for that culture's date separator.
    ''' </summary>
    Private Function IsDate(s As String) As Boolean
        Dim d As DateTime
        Return DateTime.TryParseExact(s, "yyyy/MM/dd", Nothing, Globalization.DateTimeStyles.None, d)
    End Function

    ''' <summary>
    ''' A leading dot and a trailing percent sign are allowed: ".5" becomes "0.5" and "50%" becomes
    ''' "50" before IsNumeric.
    ''' </summary>
    Private Function IsNumericField(ByVal s As String) As Boolean
        If s.StartsWith(".") Then s = "0" + s
        If s.EndsWith("%") Then s = s.Substring(0, s.Length - 1)
        Return IsNumeric(s)
    End Function
    Private Function ValidSlotNumbers(ByVal s1 As String, Optional ByVal s2 As String = "999") As Boolean
        If s1.Length > 3 Then Return False
        If s2.Length > 3 Then Return False
        Dim n1 As Integer = CInt(Val(s1))
        Dim n2 As Integer = CInt(Val(s2))
        If n1 < 1 Then Return False
        If n1 > 999 Then Return False
        If n2 < 1 Then Return False
        If n2 > 999 Then Return False
        If n1 >= n2 Then Return False
        Return True
    End Function

    Private Sub MarkErrorLine(i As Integer)
        ' Paints the whole line with the error background and sets LineWithErrors, which stops
        ' keyword rewriting for that line.
        SelectLine(i)
        SelectionBackColor = Color_ErrorBack
        LineWithErrors = True
    End Sub
    Private Sub MarkNotFoundLine(i As Integer)
        SelectLine(i)
        SelectionBackColor = Color_NotFoundBack
    End Sub
    Private Sub MarkWarningLine(i As Integer)
        SelectLine(i)
        SelectionBackColor = Color_WarningBack
    End Sub
    Private Sub MarkCommentLine(i As Integer, Optional FirstCommentedChar As Integer = -1)
        ' With FirstCommentedChar > 0 the selection is narrowed to start at that column, so code
        ' before the apostrophe keeps its colours; for "move 3 'x" and 7, only "'x" is painted.
        SelectLine(i)
        If FirstCommentedChar > 0 Then
            SelectionLength -= FirstCommentedChar
            SelectionStart += FirstCommentedChar
        End If
        SelectionColor = Color_CommentText
        SelectionBackColor = Color_CommentBack
    End Sub

    Friend Sub ReplaceKeywords(lineNumber As Integer, ByRef line As String, commentPosition As Integer)
        ' A line starting with beep is matched only against "Beep", so no other keyword in it is
        ' rewritten. lineStart is computed only for a real line; a negative lineNumber means the
        ' string itself is rewritten instead of the control.
        Dim lineStart As Integer
        If lineNumber >= 0 Then
            lineStart = GetFirstCharIndexFromLine(lineNumber)
        End If
        Dim l As String = line.Trim.ToLower
        If l.StartsWith("beep") Then
            ReplaceKeywords({"Beep"}, lineNumber, lineStart, line, commentPosition)
        Else
            ReplaceKeywords(Keywords, lineNumber, lineStart, line, commentPosition)
        End If
    End Sub
    Private Sub ReplaceKeywords(Keywords As String(), lineNumber As Integer, lineStart As Integer, ByRef line As String, commentPosition As Integer, Optional UseTextColor As Boolean = False)
        ' A negative comment position becomes 9999, so matches anywhere in the line are accepted.
        If commentPosition < 0 Then commentPosition = 9999
        For Each keyword As String In Keywords
            Dim index As Integer = 0
            Do
                ' Finds each case-insensitive occurrence from index on; after a hit, index moves
                ' past it, and IndexOf returning -1 ends the loop.
                index = line.IndexOf(keyword, index, StringComparison.InvariantCultureIgnoreCase)
                If index >= 0 Then
                    ' A hit counts only if it is a whole word, lies before the comment and is
                    ' outside double quotes; in "BEEP 'beep" with the comment at 5, only the first
                    ' is rewritten.
                    If IsCompleteWord(line, index, keyword.Length) And index < commentPosition Then
                        If Not InsideQuotes(index, line) Then
                            If lineNumber >= 0 Then
                                ' Colours the keyword, then replaces its text with the table
                                ' spelling only when the casing differs, so words already spelled
                                ' that way cause no text edit.
                                Me.Select(lineStart + index, keyword.Length)
                                SelectionColor = If(UseTextColor, Color_Text, Color_KeywordText)
                                Me.Select(lineStart + index, keyword.Length)
                                If keyword <> SelectedText Then SelectedText = keyword
                            Else
                                ' The Mid$ statement overwrites characters in place without
                                ' changing the string's length.
                                Mid$(line, index + 1, keyword.Length) = keyword
                            End If
                        End If
                    End If
                    index += keyword.Length
                End If
            Loop Until index < 0
        Next keyword
    End Sub
    Private Function IsCompleteWord(l As String, position As Integer, length As Integer) As Boolean
        ' The characters just before and after the range must not be ASCII letters, digits or
        ' underscore: "beep" in "beeper" fails on the following 'e', while in "(beep)" it passes.
        If position > 0 Then
            If IsLetterOrSpaceOrNumber(l(position - 1)) Then Return False
        End If
        If position + length < l.Length Then
            If IsLetterOrSpaceOrNumber(l(position + length)) Then Return False
        End If
        Return True
    End Function
    Private Function IsLetterOrSpaceOrNumber(c As Char) As Boolean
        If (c >= "a" And c <= "z") _
        OrElse (c >= "A" And c <= "Z") _
        OrElse (c >= "0" And c <= "9") _
        OrElse c = "_" Then Return True
        Return False
    End Function
    Private Function InsideQuotes(index As Integer, text As String) As Boolean
        ' Counts double quotes before index, and an odd count means inside a string: in say
        ' "beep", the word at index 5 has one quote before it. An index at or past the end returns
        ' False.
        Dim Quotes As Boolean = False
        If index >= text.Length Then Return False
        For i As Integer = 0 To index - 1
            If text(i) = """"c Then Quotes = Not Quotes
        Next
        Return Quotes
    End Function
    Friend Sub DeleteFinalEmptyLines()
        ' Drops whitespace-only lines from the end by shrinking the array and stops at the first
        ' line with text. It then writes the lines back and appends one CRLF, so the text ends
        ' with a single line break.
        RTB_Lines = Lines
        For i As Integer = RTB_Lines.Length - 1 To 0 Step -1
            If RTB_Lines(i).Trim = "" Then
                ReDim Preserve RTB_Lines(RTB_Lines.Length - 2)
            Else
                Exit For
            End If
        Next
        Lines = RTB_Lines
        Text += vbCrLf
    End Sub
    Friend Function RemoveComments(ByRef s As String) As Integer
        ' Returns the index of the first apostrophe: -1 leaves s as it is, 0 empties it, and a
        ' positive index cuts s there and trims trailing whitespace; "move 3 'x" becomes "move 3",
        ' with 7 returned.
        Dim p As Integer
        p = s.IndexOf("'") ' find first command
        If p > 0 Then s = s.Remove(p).TrimEnd ' command not first, remove comment and spaces before comment
        If p = 0 Then s = "" ' command is first, command all comment
        Return p
    End Function
    Friend Sub SelectLine(line As Integer)
        ' Selects the line's text without its line break. An index outside RTB_Lines collapses the
        ' selection to the start, so the colour setters that follow change no existing text.
        If line >= 0 AndAlso line < RTB_Lines.Length AndAlso RTB_Lines.Length > 0 Then
            Dim start As Integer = GetFirstCharIndexFromLine(line)
            Dim length As Integer = RTB_Lines(line).Length
            Me.Select(start, length)
        Else
            Me.Select(0, 0)
        End If
    End Sub
    Friend Sub SelectLines(FirstLine As Integer, LastLine As Integer)
        Dim FirstChar As Integer = GetFirstCharIndexFromLine(FirstLine)
        Dim LastChar As Integer = GetFirstCharIndexFromLine(LastLine) + RTB_Lines(LastLine).Length - 1
        ' An empty last line gives -1, which Mono's Select refuses.
        Me.Select(FirstChar, Math.Max(0, LastChar - FirstChar))
    End Sub

    Friend Function GetFirstSelectedLine() As Integer
        Return GetLineFromCharIndex(SelectionStart)
    End Function
    Friend Function GetLastSelectedLine() As Integer
        ' Uses the selection's end, so a selection ending just after a line break reports the
        ' following line.
        Return GetLineFromCharIndex(SelectionStart + SelectionLength)
    End Function
    Friend Function GetFirstVisibleLine() As Integer
        ' Line under the client point (1, 1), the top-left corner.
        Return GetLineFromCharIndex(GetCharIndexFromPosition(New Point(1, 1)))
    End Function
    Friend Function GetLastVisibleLine() As Integer
        ' Line under the bottom-left client point.
        Return GetLineFromCharIndex(GetCharIndexFromPosition(New Point(1, ClientSize.Height)))
    End Function
    Private Function CountInitialChars(s As String) As Integer
        ' Counts leading tabs and spaces together, giving the indentation length in characters.
        Dim i As Integer = 0
        For n As Integer = 0 To s.Length - 1
            Select Case s.Substring(n, 1)
                Case vbTab : i += 1
                Case " " : i += 1
                Case Else
                    Exit For
            End Select
        Next
        Return i
    End Function
    Friend Function GetLastCharIndexFromLine(nline As Integer) As Integer
        ' Index just past the line's last character, where its line break begins; RTB_Lines must
        ' be current.
        Return GetFirstCharIndexFromLine(nline) + RTB_Lines(nline).Length
    End Function
    Private Sub TrimRightSpacesFromLine(i As Integer)
        ' A whitespace-only line loses only trailing spaces, so indentation tabs stay; other lines
        ' lose all trailing whitespace. The shortening p1 - p2 is then deleted in the control:
        ' "move 3" followed by two spaces gives p1 - p2 = 2.
        If RTB_Lines Is Nothing Then Return
        If i < 0 Or i >= RTB_Lines.Length Then Exit Sub
        Dim p1 As Integer = GetFirstCharIndexFromLine(i) + RTB_Lines(i).Length
        ' delete final spaces
        If RTB_Lines(i).Trim = "" Then
            While RTB_Lines(i).EndsWith(" ")
                RTB_Lines(i) = RTB_Lines(i).Remove(RTB_Lines(i).Length - 1, 1)
            End While
        Else
            RTB_Lines(i) = RTB_Lines(i).TrimEnd()
        End If
        Dim p2 As Integer = GetFirstCharIndexFromLine(i) + RTB_Lines(i).Length
        If p1 > p2 Then
            Me.Select(p2, p1 - p2)
            SelectedText = ""
            ' update lines (excluding events)
            RTB_Lines = Lines
        End If
    End Sub

    '============
    '===== Selection and scroll save/restore
    '============
    Friend Structure ScrollData
        ''' <summary>
        ''' Holds the selection, the characters at the top-left and bottom-left of the view, and the
        ''' selected line range, as captured by SaveSelectionAndScroll.
        ''' </summary>
        Dim OldSelectionStart As Integer
        Dim OldSelectionLength As Integer
        Dim OldSelectionFirstChar As Integer
        Dim OldSelectionLastChar As Integer
        Dim OldSelectionFirstLine As Integer
        Dim OldSelectionLastLine As Integer
    End Structure
    Friend Sub SaveSelectionAndScroll(ByRef sd As ScrollData)
        sd.OldSelectionStart = SelectionStart
        sd.OldSelectionLength = SelectionLength
        sd.OldSelectionFirstChar = GetCharIndexFromPosition(New Point(1, 1))
        sd.OldSelectionLastChar = GetCharIndexFromPosition(New Point(1, ClientSize.Height))
        sd.OldSelectionFirstLine = GetFirstSelectedLine()
        sd.OldSelectionLastLine = GetLastSelectedLine()
    End Sub
    Friend Sub RestoreSelectionAndScroll(ByRef sd As ScrollData)
        ' Selecting the old top character and scrolling to it brings the view back. The old
        ' selection is then reapplied only if it starts at or after that character; otherwise the
        ' caret stays there.
        Me.Select(sd.OldSelectionFirstChar, 0)
        ScrollToCaret()
        If sd.OldSelectionStart >= sd.OldSelectionFirstChar Then
            Me.Select(sd.OldSelectionStart, sd.OldSelectionLength)
        End If
    End Sub
    Friend Sub RestoreScroll(ByRef sd As ScrollData)
        ' Performs the same scroll step without restoring the selection, for callers that replaced
        ' the whole text.
        Me.Select(sd.OldSelectionFirstChar, 0)
        ScrollToCaret()
    End Sub
    Friend Sub RestoreSelectedLinesAndScroll(ByRef sd As ScrollData)
        ' Reselects whole lines by number rather than by saved character offsets, so it still
        ' covers the same lines after an edit changed their lengths, as the tab and space
        ' conversions do.
        Me.Select(sd.OldSelectionFirstChar, 0)
        ScrollToCaret()
        If sd.OldSelectionLastLine >= sd.OldSelectionFirstLine Then
            Dim start As Integer = GetFirstCharIndexFromLine(sd.OldSelectionFirstLine)
            Dim length As Integer = GetLastCharIndexFromLine(sd.OldSelectionLastLine) - start
            Me.Select(start, length)
        End If
    End Sub
    '============
    '===== Scroll to line
    '============
    Friend Sub ScrollToCenterLine(line As Integer)
        ' Scrolls to the line half a screen below the target, then to the line half a screen above
        ' it, so the target ends near the middle; with 20 visible lines Visible2 is 9, giving
        ' lines line + 9 and then line - 9.
        Dim Visible As Integer = GetLastVisibleLine() - GetFirstVisibleLine()
        Dim enabled As Boolean = EventsAreEnabled
        EventsAreEnabled = False
        PaintEventEnabled = False
        Me.Enabled = False
        Dim Visible2 As Integer = Visible \ 2 - 1
        ScrollToLine(line + Visible2)
        ScrollToLine(line - Visible2)
        Me.Enabled = True
        PaintEventEnabled = True
        EventsAreEnabled = enabled
    End Sub
    '============
    '===== Double klick
    '============
    Friend Sub SelectCompleteWord_Short()
        ' Selects the word around the caret, with the punctuation-aware separators of
        ' FindWordPointers_ShortWords.
        Dim start As Integer
        Dim lenght As Integer
        FindWordPointers_ShortWords(Text, SelectionStart, start, lenght)
        SelectionStart = start
        SelectionLength = lenght
    End Sub
    Friend Sub SelectCompleteWord_Long()
        ' Treats only spaces, tabs and line breaks as word separators.
        Dim start As Integer
        Dim lenght As Integer
        FindWordPointers(Text, SelectionStart, start, lenght)
        SelectionStart = start
        SelectionLength = lenght
    End Sub
    Friend Sub FindWordPointers(text As String, selectionIndex As Integer, ByRef start As Integer, ByRef lenght As Integer)
        ' Scans left from selectionIndex until the character before is a space, tab, CR or LF,
        ' then right until such a character; InStr gives 0 for characters outside that list. In
        ' "move 12" at index 6 this gives start 5 and length 2.
        Dim i As Integer
        For i = selectionIndex To 1 Step -1
            If InStr(" " + vbCrLf + vbTab, text(i - 1)) > 0 Then Exit For
        Next i
        Dim f As Integer
        For f = selectionIndex To text.Length - 1
            If InStr(" " + vbCrLf + vbTab, text(f)) > 0 Then Exit For
        Next f
        start = i
        lenght = f - i
    End Sub
    Friend Sub FindWordPointers_ShortWords(text As String, selectionIndex As Integer, ByRef start As Integer, ByRef lenght As Integer)
        ' Runs the same scan, but quotes, semicolons, colons, commas, slashes, backslashes, pipes,
        ' parentheses and apostrophes also end a word, so in "(12)" at index 2 only 12 is found.
        Dim i As Integer
        For i = selectionIndex To 1 Step -1
            If InStr(" " + """" + ";" + ":" + "," + "/" + "\" + "|" + "(" + ")" + "'" + vbCrLf + vbTab, text(i - 1)) > 0 Then Exit For
        Next i
        Dim f As Integer
        For f = selectionIndex To text.Length - 1
            If InStr(" " + """" + ";" + ":" + "," + "/" + "\" + "|" + "(" + ")" + "'" + vbCrLf + vbTab, text(f)) > 0 Then Exit For
        Next f
        start = i
        lenght = f - i
    End Sub
    Private Function GetCompleteWord_Short(text As String, selectionIndex As Integer) As String
        Dim start As Integer
        Dim lenght As Integer
        FindWordPointers_ShortWords(text, selectionIndex, start, lenght)
        Return text.Substring(start, lenght)
    End Function
    Private Function IsWholeWord(text As String, index As Integer, word As String) As Boolean
        Return IsCompleteWord(text, index, word.Length)
    End Function
    '============
    '===== MISC
    '============
    Friend Sub ScrollToLine(nline As Integer)
        ' Clamps the line into range and scrolls by selecting its first character, which also
        ' moves the caret and selection.
        If RTB_Lines.Length = 0 Then Exit Sub
        If nline < 0 Then nline = 0
        If nline > RTB_Lines.Length - 1 Then nline = RTB_Lines.Length - 1
        Me.Select(GetFirstCharIndexFromLine(nline), 1)
        ScrollToCaret()
    End Sub
    Friend Sub RichTextBox_SuppressSounds(ByRef e As KeyEventArgs)
        '===== Suppress Beep on useless key pressure
        If (GetLineFromCharIndex(SelectionStart) = 0 AndAlso (e.KeyData = Keys.Up Or e.KeyData = Keys.PageUp)) _
        OrElse (GetLineFromCharIndex(SelectionStart) = GetLineFromCharIndex(TextLength) AndAlso (e.KeyData = Keys.Down Or e.KeyData = Keys.PageDown)) _
        OrElse (SelectionStart = TextLength AndAlso e.KeyData = Keys.Right) _
        OrElse (SelectionStart = 0 AndAlso (e.KeyData = Keys.Left Or (e.KeyData = Keys.Back And SelectionLength = 0))) _
        Then e.Handled = True
    End Sub
    '============
    '===== Overvide Mode
    '============
    Friend Sub OverwriteMode_Toggle()
        ' Flips the flag and, on leaving overwrite mode, restores a 1-pixel caret as tall as the
        ' zoomed font; with a font height of 20 and zoom 0.8 that is CInt(19 * 0.8) = 15 pixels.
        OverwriteMode = Not OverwriteMode
        ' The caret shapes come from user32, which only Windows has.
        If Not Pribevel.OperatingSystemIsWindows Then Return
        If Not OverwriteMode Then
            CreateCaret(Handle, IntPtr.Zero, 1, CInt((Font.Height - 1) * ZoomFactor))
            ShowCaret(Handle)
        End If
    End Sub
    Friend Sub OverwriteMode_ShowCaret(ByRef rtb As SyntaxRichTextBox)
        ' Called after key-up and mouse-down; while overwrite mode is on, it re-creates the block
        ' caret, 12 pixels wide scaled by zoom.
        If Not Pribevel.OperatingSystemIsWindows Then Return
        If OverwriteMode Then
            CreateCaret(rtb.Handle, IntPtr.Zero, CInt(12 * rtb.ZoomFactor), CInt((rtb.Font.Height - 1) * rtb.ZoomFactor))
            ShowCaret(rtb.Handle)
        End If
    End Sub
    '============
    '===== GO TO  
    '============
    Friend Sub GoToNextOccurrence()
        Dim s1 As String
        Dim s2 As String = SelectedText
        If s2 = "" Then s2 = GetCompleteWord_Short(Text, SelectionStart)
        s2 = s2.ToLower.Replace("""", "").Replace("'", "")
        If s2 = "" Then Exit Sub

        Dim lineWithCursor As Integer = GetLineFromCharIndex(SelectionStart)
        For i As Integer = lineWithCursor + 1 To 99999999
            If i > RTB_Lines.Length - 1 Then
                Beep() : i = 0
            End If
            If i = lineWithCursor Then Exit For
            s1 = RTB_Lines(i).ToLower.Trim.Replace("""", "")
            s1 = s1.TrimEnd()
            If s1.Contains(s2) Then
                ScrollToCenterLine(i)
                Dim pos As Integer = RTB_Lines(i).ToLower.IndexOf(s2)
                Me.Select(GetFirstCharIndexFromLine(i) + pos, s2.Length)
                History_AddEntry()
                Focus()
                Exit For
            End If
        Next
    End Sub
    Friend Sub GoToDeclaration()
        ' Runs the same wrapping search, but each line's comment part is cut off and the first
        ' occurrence in the rest must be a whole word, so "go" inside "goto" does not count.
        Dim s1 As String
        Dim s2 As String = SelectedText
        If s2 = "" Then s2 = GetCompleteWord_Short(Text, SelectionStart)
        s2 = s2.ToLower.Replace("""", "").Replace("'", "")
        If s2 = "" Then Exit Sub

        Dim lineWithCursor As Integer = GetLineFromCharIndex(SelectionStart)
        For i As Integer = lineWithCursor + 1 To 99999999
            If i > RTB_Lines.Length - 1 Then
                Beep() : i = 0
            End If
            If i = lineWithCursor Then Exit For
            s1 = RTB_Lines(i).ToLower.Trim.Replace("""", "")
            s1 = s1.TrimEnd()
            RemoveComments(s1)
            If s1.Contains(s2) AndAlso IsWholeWord(s1, s1.IndexOf(s2), s2) Then
                ScrollToCenterLine(i)
                Dim pos As Integer = RTB_Lines(i).ToLower.IndexOf(s2)
                Me.Select(GetFirstCharIndexFromLine(i) + pos, s2.Length)
                History_AddEntry()
                Focus()
                Exit For
            End If
        Next
    End Sub
    '============
    '===== INDENT and COMMENT  
    '============
    Friend Sub IndentSelectedLines(increment As Integer)
        ' Records a pending edit first so undo can return to it, then rewrites each selected
        ' line's leading whitespace. With tabs only, the indentation becomes the old tab count
        ' plus increment, so two tabs and +1 give three. A leading space yields -9999, so that
        ' line's indentation is stripped instead.
        RTB_Lines = Lines
        If RTB_Lines.Length > 0 Then
            If UndoAndHistoryTextReady Then UndoAndHistory_AddEntry()
            PaintEventEnabled = False
            Me.Enabled = False
            '===== Indent all lines
            Dim L1 As Integer = GetFirstSelectedLine()
            Dim L2 As Integer = GetLastSelectedLine()
            For i As Integer = L1 To L2
                Dim s As String = RTB_Lines(i)
                Dim tabs As Integer = CountInitialTabs_NotAllowingSpaces(s, 4) + increment

                If tabs >= 0 Then
                    Dim start As Integer = GetFirstCharIndexFromLine(i)
                    Me.Select(start, CountInitialChars(s))
                    SelectedText = StrDup(tabs, vbTab)
                Else
                    Dim start As Integer = GetFirstCharIndexFromLine(i)
                    Me.Select(start, s.Length)
                    SelectedText = s.TrimStart()
                End If
            Next
            SelectLines(L1, L2)
            Me.Enabled = True
            PaintEventEnabled = True
            ' Painting is re-enabled first because UndoAndHistory_AddEntry records nothing while
            ' it is off.
            UndoAndHistory_AddEntry()
        End If
        Focus()
    End Sub
    Friend Sub CommentSelectedLines(comment As Boolean)
        ' The first line's indentation fixes the column c where every line gets its apostrophe
        ' when commenting. Uncommenting removes an apostrophe only where it sits right after each
        ' line's own indentation. With a first line of one tab, a line of two tabs gets its
        ' apostrophe after the first tab.
        RTB_Lines = Lines
        If RTB_Lines.Length > 0 Then
            If UndoAndHistoryTextReady Then UndoAndHistory_AddEntry()
            PaintEventEnabled = False
            Me.Enabled = False
            '===== Comment all lines
            Dim c As Integer = -1
            Dim L1 As Integer = GetFirstSelectedLine()
            Dim L2 As Integer = GetLastSelectedLine()
            For i As Integer = L1 To L2
                Dim s As String = RTB_Lines(i)
                Dim chars As Integer = CountInitialChars(s)

                If chars >= 0 Then
                    If c < 0 Then c = chars
                    Dim start As Integer = GetFirstCharIndexFromLine(i)
                    If comment Then
                        Me.Select(start + c, 0)
                        SelectedText = "'"
                    Else
                        Me.Select(start + chars, 1)
                        If SelectedText = "'" Then SelectedText = ""
                    End If
                End If
            Next
            ' Recolours while painting is still off, so the new comment colours appear together.
            ColorLines(L1, L2)
            Me.Enabled = True
            PaintEventEnabled = True
            UndoAndHistory_AddEntry()
            SelectLines(L1, L2)
        End If
        Focus()
    End Sub

    Private Function CountInitialTabs(s As String, TabSize As Integer) As Integer
        Dim countTAB As Integer = 0
        For n As Integer = 0 To s.Length - 1
            Select Case s.Substring(n, 1)
                Case vbTab : countTAB += 1
                Case Else
                    Exit For
            End Select
        Next
        Return countTAB
    End Function
    Private Function CountInitialTabs_NotAllowingSpaces(s As String, TabSize As Integer) As Integer
        ' Returns a negative marker on any space among the leading tabs, which sends
        ' IndentSelectedLines to the strip branch whatever the increment.
        Dim countTAB As Integer = 0
        For n As Integer = 0 To s.Length - 1
            Select Case s.Substring(n, 1)
                Case vbTab : countTAB += 1
                Case " "
                    Return -9999
                Case Else
                    Exit For
            End Select
        Next
        Return countTAB
    End Function
    '============
    '===== CUT, COPY and PASTE
    '============
    Friend Sub ExecCut()
        ' Copies the selection to the clipboard, then deletes it through ExecDelete, which handles
        ' recolouring and undo.
        If SelectionLength <= 0 Then Exit Sub
        LastClipboardOperationWasControlC = False
        SendTextToClipboard()
        ExecDelete()
    End Sub
    Friend Sub ExecCopy()
        If SelectionLength <= 0 Then Exit Sub
        LastClipboardOperationWasControlC = True
        SendTextToClipboard()
    End Sub
    Private Sub SendTextToClipboard()
        ' Line breaks in SelectedText become CRLF and one trailing break is removed, so two whole
        ' selected lines a and b copy as "a" CRLF "b". The True argument keeps the data on the
        ' clipboard after the program exits.
        Dim s As String = SelectedText.Replace(vbLf, vbCrLf)
        If s.EndsWith(vbCrLf) Then
            s = s.Remove(s.Length - 2)
        End If
        Dim d As IDataObject = New DataObject(DataFormats.Text, s)
        Clipboard.SetDataObject(d, True)
    End Sub

    Friend Sub ExecPaste()
        ' Does nothing unless the clipboard holds text; the background is tinted while the paste
        ' runs and restored at the end.
        If Not Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Then Exit Sub


        Dim SD As ScrollData
        SaveSelectionAndScroll(SD)

        Dim c1 As Color = BackColor

        BackColor = Color.FromArgb(255, 230, 190)
        Refresh()
        Cursor.Current = Cursors.WaitCursor
        '========================================================================
        Refresh()
        Application.DoEvents()
        WaitKeyOff(Keys.V)
        '========================================================================
        Dim p1 As Integer
        Dim newtext As String
        Dim lineStart As Integer


        LastClipboardOperationWasControlC = False

        Dim ev_IsEnabled As Boolean = EventsAreEnabled
        Dim Pa_IsEnabled As Boolean = PaintEventEnabled


        PaintEventEnabled = False
        EventsAreEnabled = False

        '========================================================================
        newtext = Clipboard.GetText.Replace(vbCrLf, vbLf)
        ' Pasted CRLF becomes LF before insertion. The first line is taken before inserting and
        ' the last from the caret afterwards, and that range is recoloured.
        lineStart = GetLineFromCharIndex(SelectionStart) ' <--------- Primo rigo
        SelectedText = newtext
        ' update lines (excluding events)
        RTB_Lines = Lines
        p1 = GetLineFromCharIndex(SelectionStart + SelectionLength) ' <--------- ultimo rigo

        PaintEventEnabled = False
        EventsAreEnabled = False
        PaintEventEnabled = False
        Me.Enabled = False

        ColorLines(lineStart, p1)
        RTB_Lines = Lines
        ShowLinesCount()

        ' Flags are restored before UndoAndHistory_AddEntry, so the paste is recorded only if
        ' painting was on when it started.
        PaintEventEnabled = True
        PaintEventEnabled = Pa_IsEnabled
        EventsAreEnabled = ev_IsEnabled
        '========================================================================
        UndoAndHistory_AddEntry()
        Focus()
        '========================================================================
        Cursor.Current = Cursors.Default

        BackColor = c1
        Refresh()
        '========================================================================

    End Sub
    Friend Sub ExecDelete()
        ' Removes the selection with painting and the control disabled and recolours from the line
        ' where it started. It then updates the status label, leaves the caret at the old start
        ' and records an undo entry once the saved flags are back.
        If SelectionLength <= 0 Then Exit Sub
        '===================================================================
        Dim start As Integer = SelectionStart
        '========================================================================
        Dim PaintEventEnabledSaved As Boolean = PaintEventEnabled
        Dim enabledSaved As Boolean = Me.Enabled
        PaintEventEnabled = False
        Me.Enabled = False
        '========================================================================
        Dim p1 As Integer = GetLineFromCharIndex(SelectionStart)
        '========================================================================
        SelectedText = ""
        ' update lines (excluding events)
        RTB_Lines = Lines
        '========================================================================
        Dim p2 As Integer = GetLineFromCharIndex(SelectionStart + SelectionLength)
        '========================================================================
        ColorLines(p1, p2)

        ' update info
        ShowLinesCount()


        SelectLines(p1, p2)
        SelectionStart = start
        SelectionLength = 0
        PaintEventEnabled = PaintEventEnabledSaved
        Me.Enabled = enabledSaved
        UndoAndHistory_AddEntry()
        Focus()
    End Sub
    '============
    '===== Replace Tabs With Spaces
    '============
    Friend Sub ExecReplaceTabsWithSpaces()
        ' Each tab becomes four spaces, not padding to the next tab stop. With no selection the
        ' whole text is replaced and recoloured and the scroll restored; with a selection only it
        ' changes, and its lines are recoloured and reselected. Entries are recorded before and
        ' after the change.
        If RTB_Lines.Length > 0 Then
            Cursor.Current = Cursors.WaitCursor
            Dim SD As ScrollData
            Form1.RTB.SaveSelectionAndScroll(SD)
            UndoAndHistory_AddEntry()
            PaintEventEnabled = False
            Me.Enabled = False
            Dim p1 As Integer = GetFirstSelectedLine()
            Dim p2 As Integer = GetLastSelectedLine()

            If SelectedText.Length = 0 Then
                Text = Text.Replace(vbTab, "    ")
                SelectionLength = 0
                ColorAllLines()
                Form1.RTB.RestoreScroll(SD)
            Else
                SelectedText = SelectedText.Replace(vbTab, "    ")
                SelectLines(p1, p2)
                ColorLines(p1, p2)
                RestoreSelectedLinesAndScroll(SD)
            End If
            Me.Enabled = True
            PaintEventEnabled = True
            UndoAndHistory_AddEntry()
            Cursor.Current = Cursors.Default
        End If
        Focus()
    End Sub
    Friend Sub ExecReplaceSpacesWithTabs()
        ' Every run of four spaces becomes one tab wherever it occurs, so "a    b" becomes a, tab,
        ' b; otherwise this follows ExecReplaceTabsWithSpaces.
        If RTB_Lines.Length > 0 Then
            Cursor.Current = Cursors.WaitCursor
            Dim SD As ScrollData
            Form1.RTB.SaveSelectionAndScroll(SD)
            UndoAndHistory_AddEntry()
            PaintEventEnabled = False
            Me.Enabled = False
            Dim p1 As Integer = GetFirstSelectedLine()
            Dim p2 As Integer = GetLastSelectedLine()

            If SelectedText.Length = 0 Then
                Text = Text.Replace("    ", vbTab)
                SelectionLength = 0
                ColorAllLines()
                Form1.RTB.RestoreScroll(SD)
            Else
                SelectedText = SelectedText.Replace("    ", vbTab)
                SelectLines(p1, p2)
                ColorLines(p1, p2)
                Form1.RTB.RestoreSelectedLinesAndScroll(SD)
            End If
            Me.Enabled = True
            PaintEventEnabled = True
            UndoAndHistory_AddEntry()
            Cursor.Current = Cursors.Default
        End If
        Focus()
    End Sub


    '============
    '=====   UNDO 
    '============
    Friend Sub UndoAndHistory_AddEntry()
        ' Records nothing while painting is off, so bulk operations record once after re-enabling
        ' it; afterwards the pending-edit flag is cleared.
        If Not PaintEventEnabled Then Exit Sub
        Undo_AddEntry()
        History_AddEntry()
        UndoAndHistoryTextReady = False
    End Sub

    Friend Sub Undo_Clear()
        ' Starts a fresh list whose single entry is the current text as a baseline, so Undo_Index
        ' is 1 and undo stays unavailable until another entry exists.
        UndoBuffer.Clear()
        Undo_Index = 0
        Undo_AddEntry()
        TextModified = False
    End Sub
    Private Sub Undo_AddEntry()
        ' Drops every redo entry from Undo_Index on, then appends the current RTF, view top and
        ' selection; with entries A, B, C and Undo_Index 2, adding D leaves A, B, D and Undo_Index
        ' 3.
        Dim ue As UndoEntry
        ue.FirstVisibleChar = GetCharIndexFromPosition(New Point(1, 1))
        ue.SelectionStart = SelectionStart
        ue.SelectionLength = SelectionLength
        ue.ActionName = ""
        ue.RTF_Text = Me.Rtf
        While UndoBuffer.Count > Undo_Index
            UndoBuffer.RemoveAt(UndoBuffer.Count - 1)
        End While
        UndoBuffer.Add(ue)
        Undo_Index += 1
        TextModified = True
        TextMustBeIndented = True
    End Sub

    Friend Sub ExecUndo()
        ' Steps Undo_Index back and loads the text of the entry before it, while scroll and caret
        ' come from the entry being undone, so the caret returns to where that edit was. With A,
        ' B, C and index 3, B's text is shown with C's caret and the index becomes 2.
        If Undo_Index < 2 Then Exit Sub
        PaintEventEnabled = False
        Me.Enabled = False

        Undo_Index -= 1
        If Undo_Index < 1 Then Undo_Index = 1
        Dim ue As UndoEntry = UndoBuffer(Undo_Index - 1)
        Me.Rtf = ue.RTF_Text
        Form1.ApplyEditorProps(True)

        ue = UndoBuffer(Undo_Index)
        Me.Select(ue.FirstVisibleChar, 0)
        ScrollToCaret()

        Me.Select(ue.SelectionStart, ue.SelectionLength)
        Focus()
        Me.Enabled = True
        PaintEventEnabled = True
        TextModified = True
        TextMustBeIndented = True
        ' Back at the baseline entry, the text counts as unmodified.
        If Undo_Index < 2 Then TextModified = False

        ' update lines (excluding events)
        RTB_Lines = Lines

        ShowLinesCount()
        Me.Refresh()

        ' If typing is still pending, the restored state is recorded as a new entry.
        If UndoAndHistoryTextReady Then UndoAndHistory_AddEntry()
    End Sub

    Friend Sub ExecRedo()
        ' Loads the entry at Undo_Index and advances past it; with A, B, C and index 2, C is
        ' restored and the index becomes 3. The caret goes to that entry's selection start with
        ' nothing selected.
        If Undo_Index > UndoBuffer.Count - 1 Then Return
        PaintEventEnabled = False
        Me.Enabled = False
        If Undo_Index > UndoBuffer.Count - 1 Then Undo_Index = UndoBuffer.Count - 1
        Dim ue As UndoEntry = UndoBuffer(Undo_Index)
        Me.Rtf = ue.RTF_Text

        Undo_Index += 1

        Form1.ApplyEditorProps(True)

        Me.Select(ue.FirstVisibleChar, 0)
        ScrollToCaret()
        Me.Select(ue.SelectionStart, 0)

        Me.Enabled = True
        PaintEventEnabled = True
        TextModified = True
        TextMustBeIndented = True

        ' update lines (excluding events)
        RTB_Lines = Lines

        ShowLinesCount()

        If UndoAndHistoryTextReady Then UndoAndHistory_AddEntry()
    End Sub
    Friend Function Editor_CanUndo() As Boolean
        ' Undo needs an entry before the current one, and redo needs one after it.
        Return Undo_Index >= 2
    End Function
    Friend Function Editor_CanRedo() As Boolean
        Return Undo_Index <= UndoBuffer.Count - 1
    End Function

    '============
    '===== History  
    '============
    Friend Sub History_Clear()
        ' Clears the list and records the current position as its first entry.
        HistoryBuffer.Clear()
        History_Index = 0
        History_AddEntry()
    End Sub
    Friend Sub History_AddEntry()
        ' Appends without dropping any entries, unlike the undo list; nothing is recorded while
        ' painting is off.
        If Not PaintEventEnabled Then Exit Sub
        Dim he As HistoryEntry
        he.FirstVisibleChar = GetCharIndexFromPosition(New Point(1, 1))
        he.SelectionStart = SelectionStart
        he.SelectionLength = SelectionLength
        he.ActionName = ""
        HistoryBuffer.Add(he)
        History_Index += 1
    End Sub
    Friend Sub History_Back()
        ' Moves History_Index back, never below 1, and shows entry History_Index - 1: with three
        ' entries and index 3, entry 1 is shown and the index becomes 2.
        PaintEventEnabled = False
        Me.Enabled = False
        History_Index -= 1
        If History_Index < 1 Then History_Index = 1
        Dim he As HistoryEntry = HistoryBuffer(History_Index - 1)
        Form1.ApplyEditorProps(True)
        Me.Select(he.FirstVisibleChar, 0)
        ScrollToCaret()
        Me.Select(he.SelectionStart, he.SelectionLength)
        Me.Enabled = True
        PaintEventEnabled = True
        ShowLinesCount()
    End Sub
    Friend Sub History_Forward()
        ' Shows the entry at History_Index, clamped to the last one, then advances; from index 2
        ' of three entries it shows entry 2 and the index becomes 3.
        PaintEventEnabled = False
        Me.Enabled = False
        If History_Index > HistoryBuffer.Count - 1 Then History_Index = HistoryBuffer.Count - 1
        Dim he As HistoryEntry = HistoryBuffer(History_Index)
        History_Index += 1
        Form1.ApplyEditorProps(True)
        Me.Select(he.FirstVisibleChar, 0)
        ScrollToCaret()
        Me.Select(he.SelectionStart, he.SelectionLength)
        Me.Enabled = True
        PaintEventEnabled = True
        ShowLinesCount()
    End Sub
    Friend Function Editor_CanHistoryBack() As Boolean
        Return History_Index >= 2
    End Function
    Friend Function Editor_CanHistoryForward() As Boolean
        Return History_Index <= HistoryBuffer.Count - 1
    End Function

    '============
    '===== WndProc   to suppress flickers
    '============
    <DebuggerStepThrough()> Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' While PaintEventEnabled is False, paint messages are answered without drawing, so bulk
        ' colouring is not shown step by step.
        If (m.Msg = WM_PAINT) Then
            If PaintEventEnabled Then
                MyBase.WndProc(m)
            Else
                m.Result = IntPtr.Zero
            End If
        ElseIf m.Msg = WM_MOUSEWHEEL Then
            ' MK_CONTROL in the low word of wParam means Ctrl is held, and the wheel delta is the
            ' signed high word, so a backward turn such as 0xFF880008 makes the whole value
            ' negative. The message is not passed on, so the control's own zoom does not run; the
            ' zoom bar is stepped instead.
            If (m.WParam.ToInt32() And MK_CONTROL) = MK_CONTROL Then
                'Wheel with CTRL
                SetZoomByMouseWheel(m.WParam.ToInt32())
                m.WParam = IntPtr.Zero
                m.Result = IntPtr.Zero
            Else
                'Normal wheel
                MyBase.WndProc(m)
            End If
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    Private Sub SetZoomByMouseWheel(Delta As Integer)
        ' Moves the zoom bar one step per message in the wheel's direction, clamped to its range.
        With Form1.tkbar_Zoom
            .Value = Math.Max(.Minimum, Math.Min(.Maximum, .Value + If(Delta < 0, -1, 1)))
        End With
    End Sub

    '============
    '===== EVENTS 
    '============
    Private Sub SyntaxRichTextBox_LostFocus(sender As Object, e As EventArgs) Handles MyClass.LostFocus
        ' Records typing still pending when focus leaves the editor.
        If UndoAndHistoryTextReady Then UndoAndHistory_AddEntry()
    End Sub

    Private Sub SyntaxRichTextBox_KeyDown(sender As Object, e As KeyEventArgs) Handles MyClass.KeyDown
        Select Case e.KeyCode
            ' Navigation keys and modifier keys alone leave no pending edit; any other key marks
            ' one to be recorded in undo and history.
            Case Keys.PageUp, Keys.PageDown, Keys.End, Keys.Home
            Case Keys.Left, Keys.Right
            Case Keys.Up, Keys.Down
            Case Keys.ShiftKey, Keys.ControlKey, Keys.Menu
            Case Else
                UndoAndHistoryTextReady = True
        End Select
        ' Tab with a selection indents (Shift outdents) and is consumed, so no tab character
        ' replaces the selection; Delete and Backspace mark the text for indentation.
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Cancel
            Case Keys.Delete, Keys.Back
                TextMustBeIndented = True
            Case Keys.Tab
                If SelectedText.Length > 0 Then
                    IndentSelectedLines(If(e.Shift, -1, 1))
                    e.Handled = True
                    e.SuppressKeyPress = True
                End If
            Case Keys.Insert
                OverwriteMode_Toggle()
        End Select

        ' Runs before the control handles the key, so trailing spaces are trimmed from the line
        ' the caret is leaving.
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Up, Keys.Down
                TrimRightSpacesFromLine(GetLineFromCharIndex(SelectionStart))
        End Select
        ' Mono's RichTextBox puts the caret past the end of a line whose line break has a colour
        ' run of its own when Up or Down reaches exactly that line's end, and typing there ends the
        ' program; so outside Windows the caret goes to the same column, or the line's end, here.
        If (e.KeyData = Keys.Up Or e.KeyData = Keys.Down) AndAlso Not Pribevel.OperatingSystemIsWindows Then
            Dim FromLine As Integer = GetLineFromCharIndex(SelectionStart)
            Dim ToLine As Integer = FromLine + If(e.KeyData = Keys.Up, -1, 1)
            If ToLine >= 0 AndAlso ToLine < Lines.Length Then
                ' The column is the offset from the line start, clamped to the target line's
                ' length: from column 8 into a 5-character line, the caret lands at 5.
                Me.Select(GetFirstCharIndexFromLine(ToLine) + Math.Min(SelectionStart - GetFirstCharIndexFromLine(FromLine), Lines(ToLine).Length), 0)
            End If
            e.Handled = True
        End If


        LastKeyPressed = e.KeyCode
        RTB_Lines = Lines
        RichTextBox_SuppressSounds(e)
    End Sub

    Private Sub SyntaxRichTextBox_KeyUp(sender As Object, e As KeyEventArgs) Handles MyClass.KeyUp
        If e.KeyCode = Keys.Enter AndAlso Form1.Save_ChangingLine Then
            '===== If press enter there may be a change line
            Form1.SaveRTBText_IfChanged()
        End If
        If e.KeyCode = Keys.ShiftKey Then Exit Sub
        RTB_Lines = Lines
        Me.Select()
        OverwriteMode_ShowCaret(Me)
        Dim LineNumber As Integer = GetLineFromCharIndex(SelectionStart)
        ' Undo entries for typing are grouped by line: a pending edit is recorded when the caret
        ' is on a different line than at the last recording. While LastEditedLine is 0 or -1,
        ' every key-up records.
        If LineNumber <> LastEditedLine Or LastEditedLine <= 0 Then
            LastEditedLine = LineNumber
            If UndoAndHistoryTextReady Then UndoAndHistory_AddEntry()
        End If
    End Sub
    Protected Overrides Sub OnTextChanged(e As EventArgs)
        ' Changes made while painting is off are ignored entirely, including the base event, so
        ' subscribers see only changes made with painting on; otherwise the flags are set and the
        ' recolour timer restarts.
        If Not PaintEventEnabled Then Exit Sub
        SetUpdateTimer()
        TextChangedFlag = True
        TextModified = True
        TextMustBeIndented = True
        MyBase.OnTextChanged(Nothing)
    End Sub
    Private Sub SetUpdateTimer()
        ' Stop followed by Start restarts the countdown, so continuous typing postpones
        ' recolouring until 1 second after the last change.
        UpdateTimer.Interval = 1000  ' 1 second
        UpdateTimer.Stop()
        UpdateTimer.Start()
    End Sub
    Private Sub UpdateTimer_Tick(sender As Object, e As EventArgs) Handles UpdateTimer.Tick
        UpdateTimer.Stop()
        RecolorVisibleLines()
    End Sub
    Friend Sub RecolorVisibleLines()
        ' Recolours from the first visible line to the line before the last visible one, then
        ' turns events and painting on whatever their earlier state.
        EventsAreEnabled = False
        PaintEventEnabled = False

        Me.Enabled = False
        ColorLines(GetFirstVisibleLine(), GetLastVisibleLine() - 1)
        Me.Enabled = True

        EventsAreEnabled = True
        PaintEventEnabled = True
        Me.Focus()
    End Sub


    ''' <summary>
    ''' Character under the last mouse press, used by DoubleClick to pick the word.
    ''' </summary>
    Private MouseDownSelectionIndex As Integer
    Private Sub SyntaxRichTextBox_DoubleClick(sender As Object, e As EventArgs) Handles MyClass.DoubleClick
        ' Reselects the word at the pressed point with the short-word separators, so a double
        ' click on "(12)" selects just 12.
        Dim start As Integer
        Dim lenght As Integer
        FindWordPointers_ShortWords(Text, MouseDownSelectionIndex, start, lenght)
        SelectionStart = start
        SelectionLength = lenght
    End Sub
    Private Sub SyntaxRichTextBox_SelectionChanged(sender As Object, e As EventArgs) Handles MyClass.SelectionChanged
        ' Status updates are skipped during bulk operations, which turn events off or disable the
        ' control.
        If Not EventsAreEnabled Then Exit Sub
        If Not Me.Enabled Then Exit Sub
        ShowLinesCount()
    End Sub

    Private Sub SyntaxRichTextBox_MouseDown(sender As Object, e As MouseEventArgs) Handles MyClass.MouseDown
        ' A right click with nothing selected moves the caret to the click point; an existing
        ' selection is kept.
        MouseDownSelectionIndex = GetCharIndexFromPosition(e.Location)
        If e.Button = MouseButtons.Right And SelectionLength = 0 Then
            Me.Select(MouseDownSelectionIndex, 0)
        End If
        OverwriteMode_ShowCaret(Me)
        LastKeyPressed = Keys.None
    End Sub

End Class
