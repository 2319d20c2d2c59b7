Option Strict On
Option Explicit On

Module Module_GCode

    ' The G-code is made from VecList, with the settings of Form1.
    ' Its points run from 0 to 1 on both axes; here they become millimetres, with Y pointing up.

    Friend Sub SaveGCode(ByVal FileName As String)
        ' The size of the drawing
        Dim w As Single = Form1.txt_Width.NumericValueInteger
        Dim h As Single = Form1.txt_Height.NumericValueInteger
        If Form1.chk_UseImageAspect.Checked Then h = w * GrayBitmap.Height / GrayBitmap.Width
        If Form1.chk_UseImageSize.Checked Then
            ' Pixels at the image's resolution (dots per inch), in millimetres
            w = GrayBitmap.Width / GrayBitmap.HorizontalResolution * 25.4F
            h = GrayBitmap.Height / GrayBitmap.VerticalResolution * 25.4F
        End If

        ' Where the drawing starts on the paper
        Dim x0 As Single = 0
        Dim y0 As Single = 0
        If Form1.chk_CenterOnPaper.Checked Then
            x0 = (Form1.txt_PaperWidth.NumericValueInteger - w) / 2
            y0 = (Form1.txt_PaperHeight.NumericValueInteger - h) / 2
        End If

        Dim ToolUp As String = "G0 Z" & Num(Form1.txt_Up.NumericValue)
        Dim ToolDown As String = "G1 Z" & Num(Form1.txt_Down.NumericValue) & " F" & Form1.txt_Feed.NumericValueInteger

        Using f As IO.StreamWriter = IO.File.CreateText(FileName)
            f.WriteLine("(" & AppTitleAndVersion() & ")")
            f.WriteLine("(Tool size " & Num(Form1.txt_ToolSize.NumericValue) & " mm)")
            f.WriteLine("G21")
            f.WriteLine("G90")
            f.WriteLine("M204 S" & Form1.txt_Acceleration.NumericValueInteger)
            For Each v As Vector In VecList.vectors
                Dim p As PointF = v.points(0)
                f.WriteLine(ToolUp)
                f.WriteLine("G0 X" & Num(x0 + p.X * w) & " Y" & Num(y0 + (1 - p.Y) * h) & " F" & Form1.txt_Rapids.NumericValueInteger)
                f.WriteLine(ToolDown)
                For i As Integer = 1 To v.points.Count - 1
                    p = v.points(i)
                    f.WriteLine("G1 X" & Num(x0 + p.X * w) & " Y" & Num(y0 + (1 - p.Y) * h))
                Next
                f.WriteLine(ToolUp)
            Next
        End Using
    End Sub

    Private Function Num(ByVal v As Single) As String
        Return v.ToString("0.###", GCI)
    End Function

End Module
