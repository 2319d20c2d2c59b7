Imports QuataZo

''' <summary>
''' Checks the files the menus write: the picture, named settings, and G-code coordinates traced
''' through SaveGCode.
''' </summary>
Public Class OutputTests
    Inherits QuataZoTest

    <Fact>
    Public Sub SaveImage_WritesTheVectorsInTheFormatOfTheExtension()
        ' The two greys split the 30 columns at x = 15: black on the left, white on the right.
        Dim f As Form1 = StartWith(MakeImage("Picture.png", 30, 20, 0, 255))
        For Each format As KeyValuePair(Of String, Byte()) In {
                New KeyValuePair(Of String, Byte())("png", {&H89, &H50}),
                New KeyValuePair(Of String, Byte())("jpg", {&HFF, &HD8}),
                New KeyValuePair(Of String, Byte())("bmp", {&H42, &H4D})}
            ' Saved over an older file of the same name
            Dim file As String = IO.Path.Combine(Here, "Saved." & format.Key)
            ' The old content proves that the save replaces the file rather than leaving it.
            IO.File.WriteAllText(file, "old")
            FileDialogUser.Choose(file)
            f.menu_SaveImage.PerformClick()
            ' Compares the first two bytes with the ones expected for that extension.
            Assert.Equal(format.Value, IO.File.ReadAllBytes(file).Take(2))
            Using saved As New Bitmap(file)
                ' A quarter of the way across lies in the black half, three quarters in the white
                ' half.
                Assert.True(saved.GetPixel(saved.Width \ 4, saved.Height \ 2).GetBrightness < 0.5)
                Assert.True(saved.GetPixel(saved.Width * 3 \ 4, saved.Height \ 2).GetBrightness > 0.9)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub NamedSettings_ComeBackAndLeaveTheWindowAlone()
        Dim f As Form1 = StartWith(MakeImage("Named.png", 30, 20, 0, 255))
        Dim file As String = IO.Path.Combine(Here, "Named.txt")
        IO.File.Delete(file)
        f.txt_RowsNumber.Text = "12"
        f.txt_Feed.Text = "1234"
        f.txt_ToolSize.Text = "0.8"
        f.chk_CenterOnPaper.Checked = True
        FileDialogUser.Choose(file)
        f.menu_SaveSettings.PerformClick()
        Assert.DoesNotContain(IO.File.ReadAllLines(file), Function(l) l.StartsWith("Form1_"))
        ' A file that takes no writes: after the overwrite question, a message says so.
        Dim full As String = IO.Path.Combine(Here, "Full.txt")
        ' Links the name to /dev/full, where every write fails.
        Diagnostics.Process.Start("ln", "-sf /dev/full """ & full & """").WaitForExit()
        FileDialogUser.Choose(full)
        f.menu_SaveSettings.PerformClick()
        Assert.Equal(2, FileDialogUser.Answered)

        f.txt_RowsNumber.Text = "40"
        f.txt_Feed.Text = "99"
        f.txt_ToolSize.Text = "2"
        f.chk_CenterOnPaper.Checked = False
        ' Values changed after saving, so the load has to bring back each saved one, and a window
        ' position it must not touch.
        f.Bounds = New Rectangle(50, 40, 700, 500)
        ' The settings' image is now found nowhere: the loaded one is vectorized with them.
        IO.File.Delete(IO.Path.Combine(Here, "Named.png"))
        FileDialogUser.Choose(file)
        f.menu_LoadSettings.PerformClick()
        Assert.Equal(12, f.txt_RowsNumber.NumericValueInteger)
        ' Only horizontal rows, with the black half in each row, give one vector per row: 12 rows,
        ' 12 vectors.
        Assert.Equal(12, VecList.vectors.Count)
        Assert.Equal(1234, f.txt_Feed.NumericValueInteger)
        Assert.Equal(0.8F, f.txt_ToolSize.NumericValue)
        Assert.True(f.chk_CenterOnPaper.Checked)
        Assert.Equal(New Rectangle(50, 40, 700, 500), f.Bounds)
    End Sub

    ' Two rows of four points on black: (0, -0.5) (0.25, 0.5) (0.5, -0.5) (0.75, 0.5), then back.
    Private Function GCode(ByVal image As String, ByVal settings As Action(Of Form1)) As String()
        ' Two rows of two waves give four points a row, drawn on 100 x 50 mm.
        Dim f As Form1 = StartWith(image)
        f.txt_RowsNumber.Text = "2"
        f.txt_WavesCount.Text = "2"
        f.txt_Width.Text = "100"
        f.txt_Height.Text = "50"
        f.txt_Up.Text = "5"
        f.txt_Down.Text = "-1.5"
        f.txt_Feed.Text = "1000"
        f.txt_Rapids.Text = "3000"
        f.txt_Acceleration.Text = "500"
        f.txt_ToolSize.Text = "0.4"
        settings(f)
        Dim file As String = IO.Path.Combine(Here, "Out.gcode")
        ' Deleted so that the lines read come from this save.
        IO.File.Delete(file)
        FileDialogUser.Choose(file)
        f.menu_SaveGCode.PerformClick()
        Return IO.File.ReadAllLines(file)
    End Function

    <Fact>
    Public Sub GCode_MovesThroughTheVectorsWithTheSettings()
        ' No extra settings; lines.Skip(1) drops the title line written by AppTitleAndVersion.
        Dim lines() As String = GCode(MakeImage("Black.png", 10, 10, 0), Sub(f) Return)
        ' The point (0, -0.5) becomes X = 0 * 100 = 0 and Y = (1 - (-0.5)) * 50 = 75, as Y is
        ' flipped to point up.
        Assert.Equal({"(Tool size 0.4 mm)", "G21", "G90", "M204 S500",
                      "G0 Z5", "G0 X0 Y75 F3000", "G1 Z-1.5 F1000", "G1 X25 Y25", "G1 X50 Y75", "G1 X75 Y25", "G0 Z5",
                      "G0 Z5", "G0 X75 Y0 F3000", "G1 Z-1.5 F1000", "G1 X50 Y50", "G1 X25 Y0", "G1 X0 Y50", "G0 Z5"}, lines.Skip(1))
    End Sub

    ' An image twice as wide as high: Height follows Width.
    <Fact>
    Public Sub GCode_UseImageAspect()
        ' The height becomes 100 * 10 / 20 = 50, the same as the typed one, so the coordinates
        ' match the plain case; lines(6) is the first rapid move and lines(10) the fourth point of
        ' the first row.
        Dim lines() As String = GCode(MakeImage("Wide.png", 20, 10, 0), Sub(f) f.chk_UseImageAspect.Checked = True)
        Assert.Equal("G0 X0 Y75 F3000", lines(6))
        Assert.Equal("G1 X75 Y25", lines(10))
    End Sub

    ' Sized.png: 20 x 10 black pixels at 25.4 dots per inch (its pHYs chunk) are 20 x 10 mm.
    <Fact>
    Public Sub GCode_UseImageSize()
        Dim lines() As String = GCode(IO.Path.Combine(Here, "Sized.png"), Sub(f) f.chk_UseImageSize.Checked = True)
        ' 20 and 10 mm replace 100 and 50: the point (0, -0.5) gives Y = 1.5 * 10 = 15, and (0.75,
        ' 0.5) gives X = 15, Y = 5.
        Assert.Equal("G0 X0 Y15 F3000", lines(6))
        Assert.Equal("G1 X15 Y5", lines(10))
    End Sub

    ' 100 x 50 mm on a 300 x 200 mm paper start at (100, 75).
    <Fact>
    Public Sub GCode_CenterOnPaper()
        Dim lines() As String = GCode(MakeImage("Centred.png", 10, 10, 0),
            Sub(f)
                f.txt_PaperWidth.Text = "300"
                f.txt_PaperHeight.Text = "200"
                f.chk_CenterOnPaper.Checked = True
            End Sub)
        ' x0 = (300 - 100) / 2 = 100 and y0 = (200 - 50) / 2 = 75, so Y = 75 + 1.5 * 50 = 150, and
        ' (0.75, 0.5) gives X = 175, Y = 100.
        Assert.Equal("G0 X100 Y150 F3000", lines(6))
        Assert.Equal("G1 X175 Y100", lines(10))
    End Sub

End Class
