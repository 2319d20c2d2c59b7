' Handles the editor's startup and shutdown state, and a few shared helpers. Save_INI writes the
' window geometry, options, current file name and selection into a text file named after the
' executable, and Load_INI reads it back by name. LoadKeywords fills three matching arrays from
' Keywords.txt. LoadFile reloads those keywords, reads the chosen file into Form1.RTB and runs the
' editor's reset calls in a fixed order. The form position helpers share the SB rectangle:
' GetMaxScreenBounds fills it, and the Ensure routines then clamp a form to it.
Option Explicit On
Option Strict Off

Module Module_SaveLoad

#Region "Global vars and consts"
    Friend EventsAreEnabled As Boolean
    ''' <summary>
    ''' Culture passed to Value.ToString in the numeric TabString overload when writing settings.
    ''' </summary>
    Friend GCI As Globalization.CultureInfo
    ''' <summary>
    ''' Union of all screens' working areas, grown by GetMaxScreenBounds and read by the two Ensure
    ''' routines.
    ''' </summary>
    Private SB As Rectangle
    ''' <summary>
    ''' Selection and scroll state that Save_INI refreshes from Form1.RTB before writing, and that
    ''' Load_INI fills field by field.
    ''' </summary>
    Friend OldScrollData As SyntaxRichTextBox.ScrollData
    ''' <summary>
    ''' Kept index-aligned with Keywords and KeywordsLcase: entry i holds the parameter words that
    ''' followed keyword i.
    ''' </summary>
    Friend Params() As ParamsEntry
    Friend Keywords() As String
    Friend KeywordsLcase() As String
    Friend FileName As String
    ''' <summary>
    ''' Snapshot of Form1.RTB.Lines taken right after LoadFile puts the text in.
    ''' </summary>
    Friend RTB_Lines() As String
    ''' <summary>
    ''' The keys that are down now: Form1 adds each as it goes down and removes it as it comes up.
    ''' </summary>
    Friend KeysDown As New List(Of Keys)

    ''' <summary>
    ''' Regex alternation used by LoadFile to delete one block range of code points and seven single
    ''' direction-control characters from each line.
    ''' </summary>
    Private Const InvalidUnicodes As String = "[\u0590-\u097F]|" & _
                                              "\u200E|\u200F|\u202A|\u202B|\u202C|\u202D|\u202E"
#End Region

#Region "AppTitleAndVersion"
    Friend Function AppTitleAndVersion( _
                                     Optional ByVal RemovePribevelPrefix As Boolean = False _
                                     ) As String
        Dim AppFileName As String = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
        ' An executable named My_App gives the title "My App - V" followed by the version.
        Dim title As String = Replace(AppFileName, "_", " ")

        If RemovePribevelPrefix Then
            title = Replace(title, "Pribevel ", "")
        End If

        AppTitleAndVersion = title & " - V" & GetVersionString()
    End Function

    Friend Function GetVersionString() As String
        Dim v() As String = Split(My.Application.Info.Version.ToString, ".")
        GetVersionString = v(0) & "." & v(1)
        If v(2) <> "0" Then
            GetVersionString = GetVersionString & "." & v(2)
            If v(3) <> "0" Then
                GetVersionString = GetVersionString & "." & v(3)
            End If
        End If
    End Function
#End Region

#Region "Common Utilities"
    Friend Function ReplaceMultipleSpacesAndTabAndTrim(ByVal s As String) As String
        ' Tabs become spaces first so they fall into the collapse loop below. Each pass halves
        ' runs of spaces, and the loop repeats until no double space is left, so "a\t\t b" ends as
        ' "a b".
        s = s.Replace(vbTab, " ")
        While s.Contains("  ")
            s = s.Replace("  ", " ")
        End While
        Return s.Trim
    End Function

    Public Function GetExtension(ByVal str As String) As String
        ' If GetExtension throws, Resume Next skips the Return and the function gives Nothing.
        On Error Resume Next
        Return LCase(System.IO.Path.GetExtension(str))
    End Function
    Public Function RemoveExtension(ByVal str As String) As String
        On Error Resume Next
        ' The directory, a backslash and the bare name are joined first, so "C:\a\b.txt" becomes
        ' "C:\a\b" before the platform adjustment.
        Return Pribevel.PlatformAdjustedFileName(IO.Path.GetDirectoryName(str) & "\" & System.IO.Path.GetFileNameWithoutExtension(str), "")
    End Function
    Public Function FileExists(ByVal fileName As String) As Boolean
        FileExists = My.Computer.FileSystem.FileExists(fileName)
    End Function
    Public Function FolderExists(ByVal FolderName As String) As Boolean
        ' Empty and one-character names are rejected before any disk access.
        If FolderName.Length < 2 Then Return False

        'Speed up special cases
        If Pribevel.OperatingSystemIsWindows Then
            ' On Windows the name is lowercased, and drive roots a:\ to k:\ return True without
            ' asking the file system.
            FolderName = LCase(FolderName)
            Select Case FolderName
                Case "a:\", "b:\", "c:\", "d:\", "e:\", "f:\", "g:\", "h:\", "i:\", "j:\", "k:\"
                    Return True
            End Select
        End If
        Return My.Computer.FileSystem.DirectoryExists(FolderName)
    End Function
    ''' <summary>
    ''' Opens the file in the text editor and returns when the editor is closed.
    ''' </summary>
    Friend Sub NotepadProcess_StartAndWait(ByVal fileName As String)
        ' The name is wrapped in quotes so paths with spaces reach the editor as one argument.
        Dim p As Process = Process.Start("notepad.exe", """" & Pribevel.PlatformAdjustedFileName(fileName, "") & """")
        p.WaitForExit()
    End Sub
    ''' <summary>
    ''' Returns once the key is up, so that holding it does not repeat the command.
    ''' </summary>
    Friend Sub WaitKeyOff(ByVal key As Keys)
        ' Messages must keep being pumped: Form1's key-up handler is what takes the key out of
        ' KeysDown, and without DoEvents this loop would never end. The 10 ms sleep keeps it from
        ' spinning.
        Do While KeysDown.Contains(key)
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
#End Region

#Region "Form Limit Position"
    ''' <summary>
    ''' Keeps at least a grab area of a normal-state form on screen. Maximized and minimized forms
    ''' are left alone.
    ''' </summary>
    Friend Sub LimitFormPosition(ByVal f As Form)
        'avoid maximized forms
        If f.WindowState <> FormWindowState.Normal Then Exit Sub

        GetMaxScreenBounds()
        EnsureFormVisible(f)
    End Sub
    ''' <summary>
    ''' Like LimitFormPosition, but pulls the whole normal-state form inside the screens' working
    ''' area.
    ''' </summary>
    Friend Sub LimitFormPosition_CompletelyVisible(ByVal f As Form)
        'avoid maximized forms
        If f.WindowState <> FormWindowState.Normal Then Exit Sub

        GetMaxScreenBounds()
        EnsureFormCompletelyVisible(f)
    End Sub
    Private Sub GetMaxScreenBounds()
        ' SB is only ever widened here, so each call can grow it but never shrinks it.
        For Each s As Screen In Screen.AllScreens
            SB = Rectangle.Union(SB, s.WorkingArea)
        Next
    End Sub

    Private Sub EnsureFormCompletelyVisible(ByVal frm As Form)
        With frm
            ' Size is clamped before position so the position limits use the final size. The size
            ' is capped at SB, with a 32x24 floor. For SB of 0,0,1920x1040 and a form 2000 wide at
            ' Left 100, Width becomes 1920 and Left becomes min(100, 0) = 0.
            .Width = Math.Min(.Width, SB.Width)
            .Height = Math.Min(.Height, SB.Height)
            .Width = Math.Max(.Width, 32)
            .Height = Math.Max(.Height, 24)
            .Left = Math.Min(.Left, SB.Right - .Width)
            .Top = Math.Min(.Top, SB.Bottom - .Height)
            .Left = Math.Max(.Left, SB.Left)
            .Top = Math.Max(.Top, SB.Top)
        End With
    End Sub
    Private Sub EnsureFormVisible(ByVal frm As Form)
        With frm
            .Width = Math.Min(.Width, SB.Width)
            .Height = Math.Min(.Height, SB.Height)
            .Width = Math.Max(.Width, 32)
            .Height = Math.Max(.Height, 24)
            ' Leaves at least 50 px of the form's left part inside the right edge and 100 px above
            ' the bottom edge. The next line keeps at least 150 px of its right part inside the
            ' left edge. For SB from 0 to 1920 and Width 800, Left ends up between -650 and 1870.
            .Left = Math.Min(.Left, SB.Right - 50)
            .Top = Math.Min(.Top, SB.Bottom - 100)
            .Left = Math.Max(.Left, SB.Left + 150 - .Width)
            .Top = Math.Max(.Top, SB.Top)
        End With
    End Sub

    ''' <summary>
    ''' Gives the normal-state bounds even when the form is maximized or minimized, so saved
    ''' geometry is never the maximized size.
    ''' </summary>
    Friend Function GetFormRectangle(ByVal frm As Form) As Rectangle
        If frm.WindowState = FormWindowState.Normal Then
            Return frm.Bounds
        Else
            Return frm.RestoreBounds
        End If
    End Function
#End Region

#Region "Load Save INI"
    ' ----------------------------------------------------------------------------
    '                             Write INI
    ' ----------------------------------------------------------------------------

    Private Function TabString(ByVal Name As String, _
            Optional ByVal Value As Double = Double.NaN, _
            Optional ByVal fmt As String = "") As String
        ' Pads so values line up 22 characters after the name plus "=". "Zoom" gets 18 spaces, and
        ' names of 22 or more characters get none. ExtractParamName trims the padding back off on
        ' load.
        Dim xtb As Integer = Math.Max(0, 22 - Name.Length)
        ' NaN, the default, writes the bare name with no "=". Integer and enum arguments such as
        ' the zoom value and WindowState arrive here as Double, and an empty fmt gives their plain
        ' digits.
        If Double.IsNaN(Value) Then
            Return Name
        Else
            Return Name & "=" & StrDup(xtb, " ") & Value.ToString(fmt, GCI)
        End If
    End Function
    Private Function TabString(ByVal Name As String, ByVal Value As Boolean) As String
        Dim xtb As Integer = Math.Max(0, 22 - Name.Length)
        ' Booleans are written as "True" or "False", which Load_INI compares against exactly.
        Return Name & "=" & StrDup(xtb, " ") & Value.ToString
    End Function
    Private Function TabString(ByVal Name As String, ByVal Value As String) As String
        Dim xtb As Integer = Math.Max(0, 22 - Name.Length)
        Return Name & "=" & StrDup(xtb, " ") & Value
    End Function

    ' ----------------------------------------------------------------------------
    '                             Read INI
    ' ----------------------------------------------------------------------------
    Private Function Val_Single(ByVal l As String) As Single
        ' Val only accepts "." as the decimal point, so a comma written by some cultures is
        ' changed first.
        Return Val(l.Replace(",", "."))
    End Function
    Private Function Val_Double(ByVal l As String) As Double
        Return Val(l.Replace(",", "."))
    End Function
    Private Function Val_Int(ByVal l As String) As Integer
        ' Val stops at the first character it cannot read, so "12abc" gives 12 and "" gives 0. The
        ' Double is then converted to Integer on return.
        Return Val(l)
    End Function

    Friend Function ExtractParamName(ByRef s As String) As String
        ' "Zoom=   3" returns "Zoom" and leaves s as "3". A line with no "=", such as a section
        ' header, returns the whole trimmed line and leaves s empty, so it matches no setting.
        Dim i As Integer = InStr(s, "=")
        If i > 0 Then
            ExtractParamName = Trim(Left(s, i - 1))
            s = Trim(Mid(s, i + 1))
        Else
            ExtractParamName = Trim(s)
            s = ""
        End If
    End Function

    Friend Function AssemblyName() As String
        AssemblyName = Reflection.Assembly.GetExecutingAssembly.GetName.Name
    End Function
    Friend Sub Save_INI()
        ' Refreshes OldScrollData first so the selection values written at the end are current.
        Form1.RTB.SaveSelectionAndScroll(OldScrollData)
        '
        ' ----------------------------------------------------------------------------
        '                             Write INI
        ' ----------------------------------------------------------------------------

        Dim ini_path As String = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
        ' Load_INI builds the same path, so the two must stay in step.
        Dim thisfile As String = Application.StartupPath & "\" & ini_path & "_INI.txt"

        Dim tf As IO.StreamWriter = Nothing
        Try
            tf = IO.File.CreateText(thisfile)
            ' --------------------------------------------------
            '           Properties
            ' --------------------------------------------------
            tf.WriteLine("")
            tf.WriteLine("==============================================")
            tf.WriteLine(" Properties")
            tf.WriteLine("==============================================")

            ' GetFormRectangle is used instead of the form's own bounds so that a maximized window
            ' stores its restore size.
            With GetFormRectangle(Form1)
                tf.WriteLine(TabString("Form1_Top", .Top))
                tf.WriteLine(TabString("Form1_Left", .Left))
                tf.WriteLine(TabString("Form1_Width", .Width))
                tf.WriteLine(TabString("Form1_Height", .Height))
            End With
            tf.WriteLine(TabString("Form1_WindowState", Form1.WindowState))

            ' --------------------------------------------------
            '           Options
            ' --------------------------------------------------
            tf.WriteLine("")
            tf.WriteLine("==============================================")
            tf.WriteLine(" Options")
            tf.WriteLine("==============================================")

            tf.WriteLine(TabString("Zoom", Form1.tkbar_Zoom.Value))
            tf.WriteLine(TabString("Transparency", Form1.tkbar_Transparency.Value))

            tf.WriteLine(TabString("FileName", FileName))

            ' --------------------------------------------------
            '           Form Options
            ' --------------------------------------------------
            tf.WriteLine("")
            tf.WriteLine("==============================================")
            tf.WriteLine(" Form Options")
            tf.WriteLine("==============================================")
            tf.WriteLine(TabString("RadioButton_SaveMethod1", Form_Options.cb_SaveMethod1.Checked))
            tf.WriteLine(TabString("RadioButton_SaveMethod2", Form_Options.cb_SaveMethod2.Checked))
            tf.WriteLine(TabString("RadioButton_SaveMethod3", Form_Options.cb_SaveMethod3.Checked))
            tf.WriteLine(TabString("RadioButton_SaveMethod4", Form_Options.cb_SaveMethod4.Checked))
            tf.WriteLine(TabString("RadioButton_SaveMethod5", Form_Options.cb_SaveMethod5.Checked))

            tf.WriteLine(TabString("OldSelectionFirstChar", OldScrollData.OldSelectionFirstChar))
            tf.WriteLine(TabString("OldSelectionLastChar", OldScrollData.OldSelectionLastChar))
            tf.WriteLine(TabString("OldSelectionLength", OldScrollData.OldSelectionLength))
            tf.WriteLine(TabString("OldSelectionStart", OldScrollData.OldSelectionStart))
            ' A write that fails shows here rather than at Close
            tf.Flush()

        Catch
            MsgBox("Settings save error", MsgBoxStyle.Exclamation)
        End Try
        ' Close has its own Try because tf is still Nothing if CreateText failed.
        Try
            tf.Close()
        Catch
        End Try
    End Sub

    Friend Sub Load_INI()
        ' Resume Next makes a bad value or a failing assignment skip just that step, and reading
        ' goes on with the next step.
        On Error Resume Next
        '
        ' ----------------------------------------------------------------------------
        '                             Read INI
        ' ----------------------------------------------------------------------------
        '
        Dim ini_path As String = System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath)
        Dim thisfile As String = Application.StartupPath & "\" & ini_path & "_INI.txt"

        If My.Computer.FileSystem.FileExists(thisfile) Then
            Dim T As IO.StreamReader
            Dim l As String
            T = IO.File.OpenText(thisfile)
            Do While Not T.EndOfStream
                l = T.ReadLine
                ' Matching is exact and case-sensitive on the trimmed name. Unknown names and
                ' header lines fall through with no effect.
                Select Case ExtractParamName(l)

                    Case "Form1_Top" : Form1.Top = Val_Int(l)
                    Case "Form1_Left" : Form1.Left = Val_Int(l)
                    Case "Form1_Width" : Form1.Width = Val_Int(l)
                    Case "Form1_Height" : Form1.Height = Val_Int(l)
                    ' The stored value is the enum's number, as written by the Double TabString
                    ' overload.
                    Case "Form1_WindowState" : Form1.WindowState = Val(l) : Form1.Refresh()

                    Case "Zoom" : Form1.tkbar_Zoom.Value = Val_Int(l)
                    Case "Transparency" : Form1.tkbar_Transparency.Value = Val_Int(l)
                    ' A file name already set before loading wins over the saved one.
                    Case "FileName" : If FileName = "" Then FileName = l

                    ' The second "=" is a comparison, so only the exact text "True" checks the
                    ' box.
                    Case "RadioButton_SaveMethod1" : Form_Options.cb_SaveMethod1.Checked = l = "True"
                    Case "RadioButton_SaveMethod2" : Form_Options.cb_SaveMethod2.Checked = l = "True"
                    Case "RadioButton_SaveMethod3" : Form_Options.cb_SaveMethod3.Checked = l = "True"
                    Case "RadioButton_SaveMethod4" : Form_Options.cb_SaveMethod4.Checked = l = "True"
                    Case "RadioButton_SaveMethod5" : Form_Options.cb_SaveMethod5.Checked = l = "True"

                    Case "OldSelectionFirstChar" : OldScrollData.OldSelectionFirstChar = Val_Int(l)
                    Case "OldSelectionLastChar" : OldScrollData.OldSelectionLastChar = Val_Int(l)
                    Case "OldSelectionLength" : OldScrollData.OldSelectionLength = Val_Int(l)
                    Case "OldSelectionStart" : OldScrollData.OldSelectionStart = Val_Int(l)
                End Select
            Loop
            T.Close()
        End If
        '
        LimitFormPosition(Form1)
    End Sub
#End Region

    Friend Sub LoadKeywords()

        ' The arrays are reset to empty, not Nothing, so Length is 0 when Keywords.txt is missing.
        ReDim Params(-1)
        ReDim Keywords(-1)
        ReDim KeywordsLcase(-1)

        Dim path As String = Application.StartupPath & "\" & "Keywords.txt"
        If IO.File.Exists(path) Then
            Dim lines() As String = IO.File.ReadAllLines(path)
            For i As Integer = 0 To lines.Length - 1
                Dim s As String = lines(i).Trim
                Form1.RTB.RemoveComments(s)
                s = ReplaceMultipleSpacesAndTabAndTrim(s)
                If s <> "" Then
                    ' The first word is the keyword and the rest are its parameters. "MOVE x y"
                    ' adds "MOVE", "move" and {"x", "y"} at the same index.
                    Dim ss() As String = s.Split(" ")
                    If ss.Length >= 1 Then
                        ReDim Preserve Keywords(Keywords.Length)
                        Keywords(Keywords.Length - 1) = ss(0)
                        '
                        ReDim Preserve KeywordsLcase(KeywordsLcase.Length)
                        KeywordsLcase(KeywordsLcase.Length - 1) = ss(0).ToLower
                        '
                        ReDim Preserve Params(Params.Length)
                        ' A keyword with no parameters gets ReDim ParamsArray(-1), an empty array
                        ' rather than Nothing.
                        ReDim Params(Keywords.Length - 1).ParamsArray(ss.Length - 2)

                        For j As Integer = 0 To ss.Length - 2
                            Params(Keywords.Length - 1).ParamsArray(j) = ss(j + 1)
                        Next
                    End If
                End If
            Next
        End If
    End Sub

    Friend Sub LoadFileDialog()

        Dim ofd As OpenFileDialog
        ofd = New OpenFileDialog
        ofd.InitialDirectory = GetPath(FileName)
        ofd.FileName = System.IO.Path.GetFileName(FileName)
        ofd.AutoUpgradeEnabled = True
        ofd.Title = "Load file"
        ofd.ValidateNames = False
        ofd.Multiselect = True
        ofd.Filter = "All files (*.*)|*.*"
        ofd.DefaultExt = ".txt"

        ' The keystrokes must be queued before ShowDialog, because ShowDialog blocks until the
        ' dialog closes. Characters that SendKeys reads as keys go in braces. Mono's SendKeys
        ' takes no braced characters, and its keys leave Mono's name box empty: only Windows sends.
        If Pribevel.OperatingSystemIsWindows Then
            ' The regex wraps each SendKeys special character in braces, so "a+b.txt" is sent as
            ' "a{+}b.txt".
            SendKeys.Send("+{TAB}+{TAB}" & System.Text.RegularExpressions.Regex.Replace(ofd.FileName, "[+^%~(){}[\]]", "{$0}") & "{TAB}{TAB}")
            SendKeys.Send("{HOME}{END}")
        End If
        If ofd.ShowDialog = DialogResult.OK Then
            ' FileName changes only on OK. Cancel keeps the previous name.
            FileName = ofd.FileName
        End If
        ofd.Dispose()
    End Sub

    ' ----------------------------------------------------------------------------
    '                           Get Path without file name
    ' ----------------------------------------------------------------------------
    '
    Friend Function GetPath(ByVal str As String) As String
        ' "C:\d\f.txt" gives "C:\d\". If GetDirectoryName throws, the input is returned unchanged.
        Try : Return System.IO.Path.GetDirectoryName(str) & "\" : Catch : Return str : End Try
    End Function
    Friend Sub LoadFile()
        ' Keywords are reloaded before the text goes into the editor, so the later calls see the
        ' current list.
        LoadKeywords()
        If Not IO.File.Exists(FileName) Then
            ' A missing path falls back to the same file name in the Sequences folder under the
            ' startup directory.
            FileName = System.IO.Path.GetFileName(FileName)
            FileName = Application.StartupPath & "\" & "Sequences" & "\" & FileName
        End If
        If FileExists(FileName) Then
            Dim lines() As String = IO.File.ReadAllLines(FileName)
            For i As Integer = 0 To lines.Length - 1
                'trim right
                lines(i) = lines(i).TrimEnd
                'remove invalid unicodes
                lines(i) = System.Text.RegularExpressions.Regex.Replace(lines(i), InvalidUnicodes, "")
            Next
            Form1.RTB.Lines = lines

            ' The snapshot is taken right after the lines are set and before the reset calls that
            ' follow.
            RTB_Lines = Form1.RTB.Lines
            Form1.RTB.InitProps()
            Form1.RTB.ColorAllLines()
            Form1.RTB.Undo_Clear()
            Form1.RTB.History_Clear()
            Form1.RTB.ShowLinesCount()
            Form1.ShowHideTextAndTools()
            Form1.SetBackColor_Saved()
        End If
    End Sub

    ''' <summary>
    ''' Wraps a string array so that Params can be an array of arrays whose inner sizes are set one
    ''' at a time with ReDim.
    ''' </summary>
    Friend Structure ParamsEntry
        Dim ParamsArray() As String
    End Structure

End Module
