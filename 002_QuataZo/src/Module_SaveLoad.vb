''' <summary>
''' Saves and restores the program's settings as a text file of Name=Value lines, keeps the main
''' form on screen, writes images to disk and finds image files under the program's Media folder.
''' Save_INI reads Form1's controls and writes one line per setting through TabString. Load_INI
''' reads the same file back, splits each line with ExtractParamName, converts the value with the
''' Val_ helpers and pushes it into the matching control, then calls LimitFormPosition. Both sides
''' must use the same key names. The default file sits next to the executable, and only that file
''' carries the main window's position and state.
''' </summary>
Module Module_SaveLoad

#Region " Events "

    Friend EventsAreEnabled As Boolean

#End Region

#Region " Shared data "

    ''' <summary>
    ''' Path of the current image. Load_INI sets it from the settings file, Save_INI writes it back,
    ''' and EnsureFileInAppFolders may replace it with a path under the Media folder.
    ''' </summary>
    Friend ImageFile As String
    ''' <summary>
    ''' Culture passed to Double.ToString by TabString, so every saved decimal number is formatted
    ''' with it.
    ''' </summary>
    Friend GCI As System.Globalization.CultureInfo

#End Region

#Region " AppTitleAndVersion "

    Friend Function AppTitleAndVersion(Optional ByVal Title As String = "") As String
        If Title = "" Then Title = Replace(My.Application.Info.AssemblyName, "_", " ")
        Dim s() As String = Split(My.Application.Info.Version.ToString, ".")
        Return Title & " - V" & s(0) & "." & s(1)
    End Function

#End Region

#Region " LimitFormPosition   ---   GetFormRectangle "

    ''' <summary>
    ''' Only a form in the Normal state is moved, because a maximized or minimized form is placed by
    ''' the system. The bounds of all screens are gathered first, since EnsureFormVisible clamps
    ''' against them.
    ''' </summary>
    Friend Sub LimitFormPosition(ByVal f As Form)
        If f.WindowState <> FormWindowState.Normal Then Return
        GetMaxScreenBounds()
        EnsureFormVisible(f)
    End Sub

    ''' <summary>
    ''' Union of the screens' working areas. It is not reset between calls, so each call only widens
    ''' it.
    ''' </summary>
    Private SB As Rectangle
    Private Sub GetMaxScreenBounds()
        For Each s As Screen In System.Windows.Forms.Screen.AllScreens
            SB = Rectangle.Union(SB, s.WorkingArea)
        Next
    End Sub

    ''' <summary>
    ''' Shrinks the form to fit within SB, then clamps its position so part of it stays reachable.
    ''' For example, with SB = (0,0,1920,1040) and a form at Left 2500 with Width 800, Left becomes
    ''' Min(2500, 1870) = 1870, and Max(1870, 100 - 800) keeps it at 1870. A Top of 1200 becomes
    ''' Min(1200, 940) = 940.
    ''' </summary>
    Private Sub EnsureFormVisible(ByVal frm As Form)
        With frm
            ' LEAVENING SOME WIDTH VISIBLE
            ' IF WE TRY TO LOAD A FILE STORED WHEN MORE MONITORS WERE AVAILABLE
            ' WE DON'T WANT TO SEND THE FORM TOO FAR OFF SCREEN

            ' WIDTH NO MORE THAN SB WIDTH
            .Width = Math.Min(.Width, SB.Width)
            ' HEIGHT NO MORE THAN SB HEIGHT
            .Height = Math.Min(.Height, SB.Height)
            ' in any case not less than 32
            .Width = Math.Max(.Width, 32)
            ' in any case not less than 24
            .Height = Math.Max(.Height, 24)


            ' IF 2 MONITORSL -first wider than second, STORED AT SECOND MONITOR
            ' AND NOW USER REMOVE SECOND MONITOR, AND FIRST IS NOT WIDE ENOUGH
            ' THEN LEFT CAN BE NEGATIVE -VERY BAD

            ' LEFT SIDE MUST leave enough width to fit forms into
            .Left = Math.Min(.Left, SB.Right - 50)
            ' TOP MUST leave enough width to fit forms into
            .Top = Math.Min(.Top, SB.Bottom - 100)
            ' RIGHT SIDE MUST at least 100 pixels past visible screen .BOUNDS.left
            .Left = Math.Max(.Left, SB.Left + 100 - .Width)
            ' BOTTOM MUST be below  visible screen .BOUNDS.Top
            .Top = Math.Max(.Top, SB.Top - 10)

        End With
    End Sub

    ''' <summary>
    ''' RestoreBounds gives the normal-state size and position when the form is maximized or
    ''' minimized. Saving it means Load_INI sets the restored size first and applies the saved
    ''' WindowState afterwards, because that line comes later in the file.
    ''' </summary>
    Friend Function GetFormRectangle(ByVal frm As Form) As Rectangle
        If frm.WindowState = FormWindowState.Normal Then
            Return frm.Bounds
        Else
            Return frm.RestoreBounds
        End If
    End Function

#End Region

#Region " TabString  (in String)"

    ''' <summary>
    ''' Pads so that values line up in a column 22 characters after the name. For example, "Feed"
    ''' with 1200 gives "Feed=", then 18 spaces, then "1200". Integer arguments also land here,
    ''' formatted with an empty format string. With no value, the name alone is returned, which is
    ''' how header and blank lines are written.
    ''' </summary>
    Private Function TabString(ByVal Name As String, _
                               Optional ByVal Value As Double = Double.NaN, _
                               Optional ByVal fmt As String = "") As String

        ' 1 - Calculate the length of NAME
        ' 2 - Set the spaces needed to add , so, to have a TAB  (TabLen = 22)
        '       NumberSpaces = TabLen - Length of "Name"

        Dim NumberOfSpaces As Integer = Math.Max(0, 22 - Name.Length)

        ' If the value has NOT been specified
        If Double.IsNaN(Value) Then Return (Name)

        ' If value specified
        ' Returns NAME and VALUE added with the NUMBER of SPACES needed for the TAB
        Return (Name & "=" & StrDup(NumberOfSpaces, " ") & Value.ToString(fmt, GCI))

    End Function

    ''' <summary>
    ''' Writes "True" or "False". Load_INI treats only the exact text "True" as checked.
    ''' </summary>
    Private Function TabString(ByVal Name As String, ByVal Value As Boolean) As String
        Dim NumberOfSpaces As Integer = Math.Max(0, 22 - Name.Length)
        Return (Name & "=" & StrDup(NumberOfSpaces, " ") & Value.ToString)
    End Function

    ''' <summary>
    ''' Writes the text unchanged, so a path such as ImageFile keeps its spaces and backslashes.
    ''' </summary>
    Private Function TabString(ByVal Name As String, ByVal Value As String) As String
        Dim NumberOfSpaces As Integer = Math.Max(0, 22 - Name.Length)
        Return (Name & "=" & StrDup(NumberOfSpaces, " ") & Value)
    End Function

#End Region

#Region " Val_Single, _Double, _Int  (from SINGLE)"

    ''' <summary>
    ''' Val reads only a dot as the decimal mark and stops at the first character it cannot use, so
    ''' commas are turned into dots first. For example, "1,5" becomes 1.5, and "abc" gives 0.
    ''' </summary>
    Private Function Val_Single(ByVal l As String) As Single
        Return CSng(Val(l.Replace(",", ".")))
    End Function
    Private Function Val_Double(ByVal l As String) As Double
        Return Val(l.Replace(",", "."))
    End Function
    ''' <summary>
    ''' No comma replacement is done here, so "1,5" reads as 1. Integer settings are saved without
    ''' decimals, though.
    ''' </summary>
    Private Function Val_Int(ByVal l As String) As Integer
        Return CInt(Val(l))
    End Function

#End Region

#Region " ExtractParamName  (in String)"

    ''' <summary>
    ''' Returns the trimmed text before the first "=" and leaves the trimmed remainder in s through
    ''' ByRef. For example, "Feed=   1200" returns "Feed" and leaves "1200". A line without "=",
    ''' such as a header, returns the whole trimmed line and empties s, so it matches no key in
    ''' Load_INI.
    ''' </summary>
    Private Function ExtractParamName(ByRef s As String) As String
        Dim n As Integer
        n = InStr(s, "=")
        If n > 0 Then
            ExtractParamName = Trim(Microsoft.VisualBasic.Left(s, n - 1))
            s = Trim(Mid(s, n + 1))
        Else
            ExtractParamName = Trim(s)
            s = ""
        End If
    End Function

#End Region

#Region " AssemblyName  (used as file name)"

    ''' <summary>
    ''' Gives the name of the running assembly, used to build the default settings file name next to
    ''' the executable.
    ''' </summary>
    Private Function AssemblyName() As String
        Return System.Reflection.Assembly.GetExecutingAssembly().GetName.Name
    End Function

#End Region

#Region " SAVE INI "

    '================================================================================
    '   INI SAVE & LOAD
    '================================================================================
    '   USE ONLY DOT --CULTURE INVARIANT--   NO -CULTURE WILL USE COMMAS FOR DOTS
    'If the decimal separator is the dot, program works, else it doesn't
    'Float numbers are invariant for German is 1.000,79  while ok is 1,000.79
    '   A)
    '   add -imports System.Globalization- then INVARIANTLY convert any with .ToString(format, GCI)
    'B) use only Integers and US/UK style floats.
    '================================================================================

    Friend Sub Save_INI(Optional ByVal iniFileName As String = "")
        ' CreateText overwrites any existing file, so every save rewrites the whole list.
        Dim f As System.IO.StreamWriter
        Dim IsProgramIniFile As Boolean = False

        ' An empty name selects the program's own settings file. Only that file gets the Form1
        ' window block below, so a named file holds just the processing settings.
        If iniFileName = "" Then
            iniFileName = System.Windows.Forms.Application.StartupPath & "\" _
              & AssemblyName() & "_INI.txt"
            IsProgramIniFile = True
        End If

        f = Nothing
        Try
            f = System.IO.File.CreateText(iniFileName)

            ' ==============================================================
            '   GENERAL
            ' ==============================================================
            If IsProgramIniFile Then
                f.WriteLine("")
                f.WriteLine("===========================================")
                f.WriteLine(" Program Params")
                f.WriteLine("===========================================")
                ' Uses restore bounds when the form is not in the Normal state, so a maximized
                ' window saves the size it will return to.
                With GetFormRectangle(Form1)
                    f.WriteLine(TabString("Form1_Top", .Top))
                    f.WriteLine(TabString("Form1_Left", .Left))
                    f.WriteLine(TabString("Form1_Width", .Width))
                    f.WriteLine(TabString("Form1_Height", .Height))
                End With
                ' The state is stored as its integer value, which Load_INI casts back to
                ' FormWindowState.
                f.WriteLine(TabString("Form1_WindowState", CInt(Form1.WindowState)))
                f.WriteLine(TabString("")) ' void line 

                f.WriteLine("===========================================")
                f.WriteLine(TabString(" Vectorization and GCode"))
                f.WriteLine("===========================================")
            End If

            ' From here on, every key must match a Case in Load_INI exactly, or the value is
            ' written but never read back.
            f.WriteLine(TabString("GroupBox1_Height", Form1.GroupBox1.Height))
            f.WriteLine(TabString("GroupBox2_Height", Form1.GroupBox2.Height))
            f.WriteLine(TabString("GroupBox3_Height", Form1.GroupBox3.Height))
            f.WriteLine(TabString("GroupBox4_Height", Form1.GroupBox4.Height))
            f.WriteLine(TabString("GroupBox5_Height", Form1.GroupBox5.Height))
            f.WriteLine(TabString("ImageFile", ImageFile))
            f.WriteLine(TabString("ViewVectorized", Form1.btn_ViewVectorized.Checked))
            f.WriteLine(TabString("RowsNumber", Form1.txt_RowsNumber.NumericValueInteger))
            f.WriteLine(TabString("WavesCount", Form1.txt_WavesCount.NumericValueInteger))
            f.WriteLine(TabString("WavesSize", Form1.txt_WavesSize.NumericValueInteger))
            f.WriteLine(TabString("WhiteLevel", Form1.txt_WhiteLevel.NumericValueInteger))
            f.WriteLine(TabString("MidLevel", Form1.txt_MidLevel.NumericValueInteger))
            f.WriteLine(TabString("BlackLevel", Form1.txt_BlackLevel.NumericValueInteger))
            f.WriteLine(TabString("HorizontalRows", Form1.chk_HorizontalRows.Checked))
            f.WriteLine(TabString("VerticalRows", Form1.chk_VerticalRows.Checked))
            f.WriteLine(TabString("Width", Form1.txt_Width.NumericValueInteger))
            f.WriteLine(TabString("Height", Form1.txt_Height.NumericValueInteger))
            f.WriteLine(TabString("UseImageAspect", Form1.chk_UseImageAspect.Checked))
            f.WriteLine(TabString("UseImageSize", Form1.chk_UseImageSize.Checked))
            f.WriteLine(TabString("PaperWidth", Form1.txt_PaperWidth.NumericValueInteger))
            f.WriteLine(TabString("PaperHeight", Form1.txt_PaperHeight.NumericValueInteger))
            f.WriteLine(TabString("CenterOnPaper", Form1.chk_CenterOnPaper.Checked))
            ' These three go through the Double overload and may carry decimals, which Load_INI
            ' reads with Val_Single.
            f.WriteLine(TabString("Up", Form1.txt_Up.NumericValue))
            f.WriteLine(TabString("Down", Form1.txt_Down.NumericValue))
            f.WriteLine(TabString("ToolSize", Form1.txt_ToolSize.NumericValue))
            f.WriteLine(TabString("Feed", Form1.txt_Feed.NumericValueInteger))
            f.WriteLine(TabString("Rapids", Form1.txt_Rapids.NumericValueInteger))
            f.WriteLine(TabString("Acceleration", Form1.txt_Acceleration.NumericValueInteger))
            ' A write that fails shows here rather than at Close
            f.Flush()

        Catch
            MsgBox("Settings save error", MsgBoxStyle.Exclamation)
        End Try
        ' f is still Nothing if CreateText failed, and Close fails again after a failed write;
        ' both were told above, so the exception is swallowed here.
        Try
            f.Close()
        Catch
        End Try
    End Sub

#End Region

#Region " LOAD INI "

    Friend Sub Load_INI(Optional ByVal iniFileName As String = "")
        ' With Resume Next, a line whose value cannot be converted or assigned is skipped and
        ' reading continues with the next line. Keys that are unknown or repeated are ignored, or
        ' the last one wins.
        On Error Resume Next                                       ' maybe missing file
        Dim TextLine As String
        Dim IsProgramIniFile As Boolean = False

        ' Same default file as Save_INI. The Form1 keys below are applied only when reading that
        ' file, so a named settings file cannot move the window.
        If iniFileName = "" Then
            iniFileName = System.Windows.Forms.Application.StartupPath & "\" _
              & AssemblyName() & "_INI.txt"
            IsProgramIniFile = True
        End If

        ' When the file is missing, nothing is loaded, but the form position is still clamped
        ' below.
        If My.Computer.FileSystem.FileExists(iniFileName) Then
            With System.IO.File.OpenText(iniFileName)
                Do While Not .EndOfStream
                    TextLine = .ReadLine
                    ' ExtractParamName strips the key from TextLine, so each Case sees only the
                    ' value text.
                    Select Case ExtractParamName(TextLine)
                        Case "Form1_Top" : If IsProgramIniFile Then Form1.Top = Val_Int(TextLine)
                        Case "Form1_Left" : If IsProgramIniFile Then Form1.Left = Val_Int(TextLine)
                        Case "Form1_Width" : If IsProgramIniFile Then Form1.Width = Val_Int(TextLine)
                        Case "Form1_Height" : If IsProgramIniFile Then Form1.Height = Val_Int(TextLine)
                        ' Val returns a Double, which is converted to the enumeration. This runs
                        ' after the bounds lines, because Save_INI writes it last in the window
                        ' block.
                        Case "Form1_WindowState" : If IsProgramIniFile Then Form1.WindowState = Val(TextLine)

                        Case "GroupBox1_Height" : Form1.GroupBox1.Height = Val_Int(TextLine)
                        Case "GroupBox2_Height" : Form1.GroupBox2.Height = Val_Int(TextLine)
                        Case "GroupBox3_Height" : Form1.GroupBox3.Height = Val_Int(TextLine)
                        Case "GroupBox4_Height" : Form1.GroupBox4.Height = Val_Int(TextLine)
                        Case "GroupBox5_Height" : Form1.GroupBox5.Height = Val_Int(TextLine)
                        ' The path is taken as stored. EnsureFileInAppFolders can later replace it
                        ' when the file is gone.
                        Case "ImageFile" : ImageFile = TextLine
                        Case "ViewVectorized" : Form1.btn_ViewVectorized.Checked = (TextLine = "True")
                        Case "RowsNumber" : Form1.txt_RowsNumber.NumericValueInteger = Val_Int(TextLine)
                        Case "WavesCount" : Form1.txt_WavesCount.NumericValueInteger = Val_Int(TextLine)
                        Case "WavesSize" : Form1.txt_WavesSize.NumericValueInteger = Val_Int(TextLine)
                        Case "WhiteLevel" : Form1.txt_WhiteLevel.NumericValueInteger = Val_Int(TextLine)
                        Case "MidLevel" : Form1.txt_MidLevel.NumericValueInteger = Val_Int(TextLine)
                        Case "BlackLevel" : Form1.txt_BlackLevel.NumericValueInteger = Val_Int(TextLine)
                        Case "HorizontalRows" : Form1.chk_HorizontalRows.Checked = (TextLine = "True")
                        Case "VerticalRows" : Form1.chk_VerticalRows.Checked = (TextLine = "True")
                        Case "Width" : Form1.txt_Width.NumericValueInteger = Val_Int(TextLine)
                        Case "Height" : Form1.txt_Height.NumericValueInteger = Val_Int(TextLine)
                        Case "UseImageAspect" : Form1.chk_UseImageAspect.Checked = (TextLine = "True")
                        Case "UseImageSize" : Form1.chk_UseImageSize.Checked = (TextLine = "True")
                        Case "PaperWidth" : Form1.txt_PaperWidth.NumericValueInteger = Val_Int(TextLine)
                        Case "PaperHeight" : Form1.txt_PaperHeight.NumericValueInteger = Val_Int(TextLine)
                        Case "CenterOnPaper" : Form1.chk_CenterOnPaper.Checked = (TextLine = "True")
                        Case "Up" : Form1.txt_Up.NumericValue = Val_Single(TextLine)
                        Case "Down" : Form1.txt_Down.NumericValue = Val_Single(TextLine)
                        Case "ToolSize" : Form1.txt_ToolSize.NumericValue = Val_Single(TextLine)
                        Case "Feed" : Form1.txt_Feed.NumericValueInteger = Val_Int(TextLine)
                        Case "Rapids" : Form1.txt_Rapids.NumericValueInteger = Val_Int(TextLine)
                        Case "Acceleration" : Form1.txt_Acceleration.NumericValueInteger = Val_Int(TextLine)

                    End Select
                Loop
                .Close()
            End With
        End If
        ' Runs after all values are applied, so a position saved on a monitor that is now absent
        ' is pulled back on screen.
        LimitFormPosition(Form1)
    End Sub

#End Region

#Region " Save and Load of an image "

    ''' <summary>
    ''' The extension passed in replaces any extension in the file name. For example, "C:\a\pic.png"
    ''' with "JPG" saves to "C:\a\pic.jpg".
    ''' </summary>
    Public Sub SaveImage(ByVal img As Image, _
                         ByVal filename As String, _
                         ByVal extension As String, _
                         ByVal Quality As Integer)
        Dim myImageCodecInfo() As System.Drawing.Imaging.ImageCodecInfo
        Dim myEncoder As System.Drawing.Imaging.Encoder
        Dim myEncoderParameter As System.Drawing.Imaging.EncoderParameter
        Dim myEncoderParameters As System.Drawing.Imaging.EncoderParameters

        extension = LCase(extension)
        filename = RemoveExtension(filename)
        filename = filename & "." & extension

        ' A missing image returns before anything on disk is touched, so an existing file is kept.
        If img Is Nothing Then Exit Sub

        Try
            ' kill the file because in a folder that is changed it BackColor
            ' became darker and darker for every save
            ' Read Only flag is not resetted by OpenFileDialog
            ' so File.SetAttributes(filename, FileAttributes.Normal) didn't work
            File_Kill(filename)
            ' For jpg, the second installed encoder is used with a single Quality parameter.
            ' Quality is passed as a Long because that is the type this EncoderParameter
            ' constructor takes.
            If extension = "jpg" Then
                myImageCodecInfo = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
                myEncoder = System.Drawing.Imaging.Encoder.Quality
                myEncoderParameters = New System.Drawing.Imaging.EncoderParameters(1)
                myEncoderParameter = New System.Drawing.Imaging.EncoderParameter(myEncoder, CLng(Quality))
                myEncoderParameters.Param(0) = myEncoderParameter
                img.Save(filename, myImageCodecInfo(1), myEncoderParameters)
            Else
                ' Other extensions are saved with the format chosen from the extension, with
                ' default encoder settings.
                img.Save(filename, ImageFormatFromFileExtension(extension))
            End If
        Catch
            MsgBox("Image save error", MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Unlisted extensions fall back to JPEG. For example, "tif" or "jpeg" give Jpeg, while "tiff"
    ''' gives Tiff.
    ''' </summary>
    Private Function ImageFormatFromFileExtension(ByVal extension As String) As System.Drawing.Imaging.ImageFormat
        Select Case LCase(extension)
            Case "jpg" : Return System.Drawing.Imaging.ImageFormat.Jpeg
            Case "png" : Return System.Drawing.Imaging.ImageFormat.Png
            Case "tiff" : Return System.Drawing.Imaging.ImageFormat.Tiff
            Case "exif" : Return System.Drawing.Imaging.ImageFormat.Exif
            Case "emf" : Return System.Drawing.Imaging.ImageFormat.Emf
            Case "wmf" : Return System.Drawing.Imaging.ImageFormat.Wmf
            Case "gif" : Return System.Drawing.Imaging.ImageFormat.Gif
            Case "bmp" : Return System.Drawing.Imaging.ImageFormat.Bmp
            Case Else : Return System.Drawing.Imaging.ImageFormat.Jpeg
        End Select
    End Function

    ''' <summary>
    ''' Deletes permanently rather than to the Recycle Bin, and only shows a dialog if the delete
    ''' fails.
    ''' </summary>
    Friend Sub File_Kill(ByVal filename As String)
        If My.Computer.FileSystem.FileExists(filename) Then _
            FileIO.FileSystem.DeleteFile(filename, _
                                         FileIO.UIOption.OnlyErrorDialogs, _
                                         FileIO.RecycleOption.DeletePermanently)
    End Sub

    Friend Function RemoveExtension(ByVal str As String) As String
        ' Path.GetDirectoryName returns an empty string for a bare name, so "pic.png" gives "pic".
        On Error Resume Next
        ' Example: "C:\a\pic.png" gives "C:\a\pic".
        ' Path.Combine puts the platform's separator: Image.Save hands the name on as it is.
        Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(str), System.IO.Path.GetFileNameWithoutExtension(str))
    End Function

    ''' <summary>
    ''' Resolves the image path when the file does not exist or the path starts with "\\". Either
    ''' way, ImageFile is replaced with what FindFileInAppFolders returns.
    ''' </summary>
    Friend Sub EnsureFileInAppFolders()
        If Not My.Computer.FileSystem.FileExists(ImageFile) _
            Or ImageFile.StartsWith("\\") Then
            ImageFile = FindFileInAppFolders(ImageFile)
        End If
    End Sub

    ''' <summary>
    ''' Searches Media and all its subfolders for the listed image types and returns the first path
    ''' ending with the file name. When nothing matches, or the name is empty, it returns the Media
    ''' folder path itself, so callers can get a folder instead of a file.
    ''' </summary>
    Private Function FindFileInAppFolders(ByVal PathAndName As String) As String
        Dim FileName As String = System.IO.Path.GetFileName(PathAndName)
        Dim PathIni As String = Application.StartupPath & "\Media\"
        If FileName = "" Then Return PathIni

        Dim Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim Media() As String = New String() {"*.bmp", "*.jpg", "*.png", _
                                              "*.gif", "*.emf", "*.wmf", _
                                              "*.tiff"}
        Files = My.Computer.FileSystem.GetFiles(PathIni, _
                                                FileIO.SearchOption.SearchAllSubDirectories, _
                                                Media)
        For Each FoundFile As String In Files
            If FoundFile.EndsWith(FileName) Then Return FoundFile
        Next
        Return PathIni
    End Function

#End Region

End Module
