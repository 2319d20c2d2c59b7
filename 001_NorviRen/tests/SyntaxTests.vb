Imports NorviRen

Public Class SyntaxTests
    Inherits EditorTest

    ' Only a line without errors gets its keywords recased and coloured; the back colour that marks
    ' an error is not kept per character by Mono's RichTextBox, so the keywords show the result.
    ' A "wait" after a date or a constant is recased only when the line is good.
    <Fact>
    Public Sub EveryLine_IsCheckedAsKeywordsTxtSays()
        Dim f As Form1 = Start(String.Join(vbLf, {
            "MoveTo 10 20",           ' 0 good
            "MoveTo 10",              ' 1 too few parameters
            "wait two",               ' 2 not a number
            "speed .5",               ' 3 ".5" is a number
            "print any text at all",  ' 4 a lone string takes anything
            "jump 5",                 ' 5 unknown
            "2026/12/16 3 wait",      ' 6 a date is checked as Date
            "2026/12/16 wait",        ' 7 a date without its number
            "' all comment",          ' 8
            "Beep   ' beep once",     ' 9 comment after the code
            "abcd_ef_gh wait",        ' 10 constant
            "abcdefghij wait"}))      ' 11 not a constant
        Dim lines() As String = f.RTB.Lines
        Assert.Equal(KeywordColor, ColorAt(f, 0))
        Assert.Equal(TextColor, ColorAt(f, 1))
        Assert.Equal("wait two", lines(2))
        Assert.Equal("Speed .5", lines(3))
        Assert.Equal("Print any text at all", lines(4))
        Assert.Equal(TextColor, ColorAt(f, 5))
        Assert.Equal(CommentColor, ColorAt(f, 8))
        Assert.Equal(KeywordColor, ColorAt(f, 9))
        Assert.Equal(CommentColor, ColorAt(f, 9, 7))
        Assert.Equal("2026/12/16 3 Wait", lines(6))
        Assert.Equal("2026/12/16 wait", lines(7))
        Assert.Equal("abcd_ef_gh Wait", lines(10))
        Assert.Equal("abcdefghij wait", lines(11))
    End Sub

    <Fact>
    Public Sub StatusLine_ShowsLineColumnAndCount()
        Dim f As Form1 = Start("Beep" & vbLf & vbTab & "Wait 1" & vbLf & "Wait 2")
        SelectText(f, 1, 2)
        Assert.Equal("Ln: 2  Col: 6   Lines: 3", f.Label_Lines.Text)
    End Sub

End Class
