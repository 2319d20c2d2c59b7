''' <summary>
''' Keeps a grey copy of an image, turns it into zigzag vectors with the settings in the text boxes
''' and check boxes, and shows the vectors or the grey copy. GrayBitmap, ImageFile, VecList and
''' EventsAreEnabled are shared with the other modules: LoadImage fills GrayBitmap, Vectorize
''' rebuilds VecList from it, and ShowImage, the image menu and the G-code menu read both. Each
''' settings change runs Vectorize again, but only while EventsAreEnabled is True, so loading a
''' batch of settings first clears that flag and then vectorizes once.
''' </summary>
Public Class Form1

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before anything else, as Num in the G-code module formats numbers with GCI, so
        ' decimals always use a dot.
        GCI = Globalization.CultureInfo.InvariantCulture
        Me.Text = AppTitleAndVersion()
        Load_INI()
        ' Comes after Load_INI because LoadImage reads the ImageFile that the settings name.
        LoadImage()
        ' Turned on last; the handlers below check this flag and do nothing while it is False.
        EventsAreEnabled = True
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Stores the settings for the next start; menu_Exit also ends up here through Close.
        Save_INI()
    End Sub

    ' =================================================================================================
    ' IMAGE AND VECTORS
    ' =================================================================================================
    ''' <summary>
    ''' Loads ImageFile in grey, or when its path is gone the file of the same name in Media, and
    ''' vectorizes it. An image found nowhere leaves the loaded one, vectorized again.
    ''' </summary>
    Private Sub LoadImage()
        ' In VB, Nothing compares equal to "", so an ImageFile of Nothing also skips the search in
        ' the app folders.
        If ImageFile <> "" Then EnsureFileInAppFolders()
        ' Still missing: Vectorize works on the GrayBitmap already held, or does nothing if there
        ' is none.
        If Not IO.File.Exists(ImageFile) Then Vectorize() : Return
        ' Through a stream, which takes the same paths as the other file calls
        Using fs As IO.Stream = IO.File.OpenRead(ImageFile), img As Image = Image.FromStream(fs)
            GrayBitmap_FromImage(img)
        End Using
        Vectorize()
    End Sub

    Private Sub Vectorize()
        If GrayBitmap Is Nothing Then Return
        RowsNumber = txt_RowsNumber.NumericValueInteger
        ' Two points, one up and one down, make a wave
        PointsNumber = txt_WavesCount.NumericValueInteger * 2
        ZigZagPercentual = txt_WavesSize.NumericValueInteger
        WhiteLevel = txt_WhiteLevel.NumericValueInteger
        MidLevel = txt_MidLevel.NumericValueInteger
        BlackLevel = txt_BlackLevel.NumericValueInteger
        ' A new list on each run, so turning on both directions adds the vertical vectors after
        ' the horizontal ones in the same list.
        VecList = New VectorList
        If chk_HorizontalRows.Checked Then CreateVectors_H()
        If chk_VerticalRows.Checked Then CreateVectors_V()
        ShowImage()
    End Sub

    Private Sub ShowImage()
        If GrayBitmap Is Nothing Then Return
        If btn_ViewVectorized.Checked Then
            PictureBox1.Image = VectorsPicture()
        Else
            PictureBox1.Image = GrayBitmap
        End If
    End Sub

    ' The vectors are drawn in the image's aspect, at least as large as the picture box shows them
    Private Function VectorsPicture() As Bitmap
        ' k is the smaller of the two box-to-image ratios, at least 1: a 30 x 20 image in a 600 x
        ' 400 box gives k = 20, so 600 x 400; a 3000 x 2000 image gives 0.2, raised to 1, so full
        ' size.
        Dim k As Double = Math.Max(1, Math.Min(PictureBox1.Width / GrayBitmap.Width, PictureBox1.Height / GrayBitmap.Height))
        Return VectorsToImage(CInt(GrayBitmap.Width * k), CInt(GrayBitmap.Height * k))
    End Function

    Private Sub VectorizeSettings_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            txt_RowsNumber.TextChanged, txt_WavesCount.TextChanged, txt_WavesSize.TextChanged,
            txt_WhiteLevel.TextChanged, txt_MidLevel.TextChanged, txt_BlackLevel.TextChanged,
            chk_HorizontalRows.CheckedChanged, chk_VerticalRows.CheckedChanged
        If EventsAreEnabled Then Vectorize()
    End Sub

    Private Sub btn_ViewVectorized_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_ViewVectorized.CheckedChanged
        ' Only switches what is shown; the vectors are not rebuilt.
        If EventsAreEnabled Then ShowImage()
    End Sub

    ' =================================================================================================
    ' MENU
    ' =================================================================================================
    Private Sub menu_OpenImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_OpenImage.Click
        Dim ofd As New OpenFileDialog
        ofd.Title = "Open image"
        ofd.Filter = "Images|*.bmp;*.jpg;*.png;*.gif;*.emf;*.wmf;*.tiff|All files (*.*)|*.*"
        If ofd.ShowDialog() <> DialogResult.OK Then Return
        ImageFile = ofd.FileName
        LoadImage()
    End Sub

    Private Sub menu_SaveImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_SaveImage.Click
        If GrayBitmap Is Nothing Then Return
        Dim sfd As New SaveFileDialog
        sfd.Title = "Save image"
        sfd.Filter = "PNG|*.png|JPEG|*.jpg|BMP|*.bmp|GIF|*.gif|TIFF|*.tiff"
        If sfd.ShowDialog() <> DialogResult.OK Then Return
        ' Always saves the vectors, whatever the view shows; the format name is the extension
        ' without its dot, so "Saved.jpg" gives "jpg".
        SaveImage(VectorsPicture(), sfd.FileName, _
                  IO.Path.GetExtension(sfd.FileName).TrimStart("."c), 90)
    End Sub

    Private Sub menu_SaveSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_SaveSettings.Click
        Dim sfd As New SaveFileDialog
        sfd.Title = "Save settings"
        sfd.Filter = "Settings|*.txt"
        If sfd.ShowDialog() = DialogResult.OK Then Save_INI(sfd.FileName)
    End Sub

    Private Sub menu_LoadSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_LoadSettings.Click
        Dim ofd As New OpenFileDialog
        ofd.Title = "Load settings"
        ofd.Filter = "Settings|*.txt"
        If ofd.ShowDialog() <> DialogResult.OK Then Return
        ' One vectorization for all the values, not one for each
        EventsAreEnabled = False
        Load_INI(ofd.FileName)
        EventsAreEnabled = True
        ' Vectorizes once with all the new values, even when the image they name cannot be found.
        LoadImage()
    End Sub

    Private Sub menu_SaveGCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_SaveGCode.Click
        If GrayBitmap Is Nothing Then Return
        Dim sfd As New SaveFileDialog
        sfd.Title = "Save G-code"
        sfd.Filter = "G-code|*.gcode;*.nc|All files (*.*)|*.*"
        If sfd.ShowDialog() = DialogResult.OK Then SaveGCode(sfd.FileName)
    End Sub

    Private Sub menu_Exit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menu_Exit.Click
        Me.Close()
    End Sub

End Class
