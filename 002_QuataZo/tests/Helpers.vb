Imports QuataZo

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts Form1, the default instance that the modules use, with no settings file and on an
''' image of the test's own.
''' </summary>
Public MustInherit Class QuataZoTest
    Implements IDisposable

    Protected ReadOnly Here As String = Application.StartupPath
    Protected ReadOnly IniFile As String = IO.Path.Combine(Here, "QuataZo_INI.txt")

    Protected Sub New()
        IO.File.Delete(IniFile)
        ImageFile = Nothing
        GrayBitmap = Nothing
    End Sub

    Private Shown As Form1

    Protected Function Show() As Form1
        Shown = Global.QuataZo.My.MyProject.Forms.Form1
        Shown.Show()
        Application.DoEvents()
        Return Shown
    End Function

    ''' <summary>
    ''' An image of width x height, in the greys that the columns are given: column c of n has
    ''' grey greys(c).
    ''' </summary>
    Protected Function MakeImage(ByVal name As String, ByVal width As Integer, ByVal height As Integer, ByVal ParamArray greys() As Integer) As String
        Dim file As String = IO.Path.Combine(Here, name)
        Using bmp As New Bitmap(width, height)
            For x As Integer = 0 To width - 1
                Dim g As Integer = greys(x * greys.Length \ width)
                For y As Integer = 0 To height - 1
                    bmp.SetPixel(x, y, Color.FromArgb(g, g, g))
                Next
            Next
            bmp.Save(file, If(name.EndsWith(".bmp"), Imaging.ImageFormat.Bmp, Imaging.ImageFormat.Png))
        End Using
        Return file
    End Function

    Protected Function StartWith(ByVal image As String) As Form1
        ImageFile = image
        Return Show()
    End Function

    Protected Sub CloseForm()
        Shown.Close()
    End Sub

    Protected Function AllPoints() As List(Of PointF)
        Return VecList.vectors.SelectMany(Function(v) v.points).ToList
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseForm()
    End Sub

End Class
