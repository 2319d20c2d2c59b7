Imports QuataZo

''' <summary>
''' Tests loading, vectorizing, viewing and remembering settings through the form's own controls.
''' </summary>
Public Class VectorizeTests
    Inherits QuataZoTest

    <Fact>
    Public Sub Start_LoadsTheImageTheSettingsName_FromMediaWhenItsPathIsGone()
        ' The settings name a folder that does not exist; the file's name alone must lead to the
        ' Media copy.
        IO.File.WriteAllLines(IniFile, {"ImageFile=/gone/Sample.png"})
        Dim f As Form1 = Show()
        Assert.True(IO.File.Exists(ImageFile))
        Assert.Equal("Sample.png", IO.Path.GetFileName(ImageFile))
        Assert.Equal(New Size(120, 90), GrayBitmap.Size)
        Assert.NotEmpty(VecList.vectors)
        Assert.NotNull(f.PictureBox1.Image)
        Assert.True(EventsAreEnabled)
        Assert.Same(Globalization.CultureInfo.InvariantCulture, GCI)
        Assert.Equal(AppTitleAndVersion(), f.Text)
    End Sub

    <Fact>
    Public Sub OpenImage_ThroughADialog_IsVectorizedAndShown()
        Dim f As Form1 = Show()
        ' A BMP, whose resolution reads as 0 here
        Dim image As String = MakeImage("Open.bmp", 40, 30, 0)
        FileDialogUser.Choose(image)
        f.menu_OpenImage.PerformClick()
        Assert.Equal(image, ImageFile)
        Assert.Equal(New Size(40, 30), GrayBitmap.Size)
        ' No settings file exists, so the count follows from the form's starting values.
        Assert.Equal(100, VecList.vectors.Count)
        Assert.NotNull(f.PictureBox1.Image)
    End Sub

    ' Black, a grey of 200, and white, in three columns.
    <Fact>
    Public Sub Vectorize_FollowsTheSettings()
        ' Each grey takes 30 of the 90 columns: black 0 to 29, grey 30 to 59, white 60 to 89.
        Dim f As Form1 = StartWith(MakeImage("Levels.png", 90, 90, 0, 200, 255))
        f.txt_RowsNumber.Text = "10"
        f.txt_WavesCount.Text = "15"
        f.txt_WavesSize.Text = "100"
        f.txt_WhiteLevel.Text = "240"
        f.txt_MidLevel.Text = "160"
        f.txt_BlackLevel.Text = "40"
        ' A row of 30 points, 10 on black: 10 rows of black, zigzag of a whole row pitch.
        Dim black As List(Of PointF) = AllPoints().Where(Function(p) p.X < 1 / 3.0F).ToList
        ' A third of the 30 points in each row falls in the black column: 10 in each of the 10
        ' rows.
        Assert.Equal(10 * 10, black.Count)
        ' With 10 rows the pitch is 0.1, and a size of 100 swings the first row, at 0, by that
        ' whole pitch.
        Assert.Equal({-0.1F, 0.1F}, VecList.vectors(0).points.Take(2).Select(Function(p) p.Y))
        ' The grey lies between mid and white: points on the row, no zigzag; nothing on white.
        Assert.All(AllPoints().Where(Function(p) p.X >= 1 / 3.0F), Sub(p) Assert.Equal(0, p.Y * 10 - Math.Round(p.Y * 10), 4))
        Assert.DoesNotContain(AllPoints(), Function(p) p.X >= 2 / 3.0F)

        f.txt_WavesSize.Text = "50"
        ' The last row is at 0.9; half the size gives a swing of 0.05.
        Assert.Equal(0.05F, AllPoints().Max(Function(p) p.Y) - 0.9F, 4)
        ' Below the mid level the grey zigzags by (mid - 200) / (mid - black) of the full size.
        f.txt_WavesSize.Text = "100"
        f.txt_MidLevel.Text = "210"
        f.txt_BlackLevel.Text = "150"
        Dim grey As PointF = AllPoints().First(Function(p) p.X >= 1 / 3.0F)
        ' 200 is 10 below a mid of 210 on a range of 60 down to 150, so the swing is 0.1 * 10 /
        ' 60.
        Assert.Equal(0.1F * 10 / 60, Math.Abs(grey.Y), 4)
        f.txt_WhiteLevel.Text = "190"
        f.txt_MidLevel.Text = "160"
        ' With white at 190, the grey of 200 counts as white and draws nothing.
        Assert.DoesNotContain(AllPoints(), Function(p) p.X >= 1 / 3.0F)
    End Sub

    <Fact>
    Public Sub Directions_ChooseTheVectorizers()
        Dim f As Form1 = StartWith(MakeImage("Half.png", 60, 60, 0, 255))
        f.txt_RowsNumber.Text = "10"
        Dim horizontal As Integer = VecList.vectors.Count
        ' 10 rows, each crossing the black half once, give 10 vectors.
        Assert.Equal(10, horizontal)
        Dim shown As Image = f.PictureBox1.Image
        f.chk_VerticalRows.Checked = True
        ' The check box handler vectorized again, so a new picture replaced the old one.
        Assert.NotSame(shown, f.PictureBox1.Image)
        Dim both As Integer = VecList.vectors.Count
        f.chk_HorizontalRows.Checked = False
        ' Without horizontal rows, only the vertical ones are left.
        Assert.Equal(both - horizontal, VecList.vectors.Count)
        ' Vertical vectors run down the columns: each keeps its column's X, give or take the zigzag.
        Assert.All(VecList.vectors, Sub(v) Assert.True(v.points.Max(Function(p) p.Y) - v.points.Min(Function(p) p.Y) > 0.5))
    End Sub

    <Fact>
    Public Sub ViewVectorized_ShowsTheVectorsOrTheGreyImage()
        Dim f As Form1 = StartWith(MakeImage("View.png", 30, 20, 0, 255))
        f.btn_ViewVectorized.Checked = False
        ' With the view off, the grey image itself is shown, not a copy.
        Assert.Same(GrayBitmap, f.PictureBox1.Image)
        f.btn_ViewVectorized.Checked = True
        Dim shown As Bitmap = CType(f.PictureBox1.Image, Bitmap)
        Assert.NotSame(GrayBitmap, shown)
        ' Drawn in the image's aspect, with black on the left and nothing on the right
        Assert.Equal(1.5, shown.Width / shown.Height, 1)
        ' The right half is white in the image, so nothing is drawn there.
        Assert.Equal(Color.White.ToArgb, shown.GetPixel(shown.Width * 3 \ 4, shown.Height \ 2).ToArgb)
    End Sub

    <Fact>
    Public Sub Settings_ComeBackAtTheNextStart()
        Dim f As Form1 = StartWith(MakeImage("Settings.png", 30, 20, 0))
        f.Bounds = New Rectangle(30, 20, 800, 600)
        f.GroupBox2.Height = 170
        f.btn_ViewVectorized.Checked = False
        Dim boxes() As NumericTextBox = {f.txt_RowsNumber, f.txt_WavesCount, f.txt_WavesSize, f.txt_WhiteLevel, f.txt_MidLevel,
            f.txt_BlackLevel, f.txt_Width, f.txt_Height, f.txt_PaperWidth, f.txt_PaperHeight, f.txt_Feed, f.txt_Rapids, f.txt_Acceleration}
        For i As Integer = 0 To boxes.Length - 1
            ' Values 11 to 23 differ from one box to the next, so a value coming back in the wrong
            ' box would be caught.
            boxes(i).NumericValueInteger = 11 + i
        Next
        f.txt_Up.NumericValue = 2.5
        f.txt_Down.NumericValue = -0.75
        f.txt_ToolSize.NumericValue = 0.3
        Dim checks() As CheckBox = {f.chk_HorizontalRows, f.chk_VerticalRows, f.chk_UseImageAspect, f.chk_UseImageSize, f.chk_CenterOnPaper}
        For Each c As CheckBox In checks
            c.Checked = Not c.Checked
        Next
        Dim image As String = ImageFile
        ' Closing runs FormClosing, which saves the settings file.
        CloseForm()

        ' Cleared, so the value compared below can only come from the settings file.
        ImageFile = Nothing
        ' The closed default instance is replaced by a new Form1, which loads the saved settings.
        f = Show()
        Assert.Equal(image, ImageFile)
        Assert.Equal(New Rectangle(30, 20, 800, 600), f.Bounds)
        Assert.Equal(170, f.GroupBox2.Height)
        Assert.False(f.btn_ViewVectorized.Checked)
        Assert.Equal({2.5F, -0.75F, 0.3F}, {f.txt_Up.NumericValue, f.txt_Down.NumericValue, f.txt_ToolSize.NumericValue})
        Assert.Equal({11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23}, {f.txt_RowsNumber, f.txt_WavesCount, f.txt_WavesSize, f.txt_WhiteLevel, f.txt_MidLevel,
            f.txt_BlackLevel, f.txt_Width, f.txt_Height, f.txt_PaperWidth, f.txt_PaperHeight, f.txt_Feed, f.txt_Rapids, f.txt_Acceleration}.Select(Function(b) b.NumericValueInteger))
        ' Each check box was flipped before closing, so these are the reverse of the starting
        ' states.
        Assert.Equal({False, True, True, True, True}, {f.chk_HorizontalRows, f.chk_VerticalRows, f.chk_UseImageAspect, f.chk_UseImageSize, f.chk_CenterOnPaper}.Select(Function(c) c.Checked))
    End Sub

End Class
