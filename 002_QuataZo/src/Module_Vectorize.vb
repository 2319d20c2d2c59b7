Option Strict On
Option Explicit On

Module Module_Vectorize

	' To create the Gcode we create first the vectors
	' The core of the vectorization are these two functions (H and V)
	' They are equal, only the dimensions, steps, and directions are changed
	' To simplify comments we consider only  CreateVectors_H() 
	' which analyzes the image line by line in horizontal direction


	Friend VecList As VectorList

#Region " Internal Variables "

	' We keep the frequently used resolutions in these variables
	Private sizeX As Integer
	Private sizeY As Integer

	' We keep a copy of all pixels in this Byte matrix. 
	' Range is from 0 to 255. White=255, Black=0
	Private PixArray(,) As Byte = New Byte(-1, -1) {}

	' We keep the more used resolutions in these variables
	Friend RowsNumber As Integer = 100
	Friend PointsNumber As Integer = 500

	' ZigZagPercentual ranges from 0 (no zigzag) to 100 (full zigzag)
	Friend ZigZagPercentual As Integer = 100

	' We use three levels of grey to control the vectors.
	' Assigning values to these three variables, we tell the vectorizer...
	'  -the white level (lighter pixels create no points)
	'  -the mid level   (darker pixels create the zigzag)
	'  -the black level (darker pixels are treated as this level)
	Friend WhiteLevel As Integer
	Friend MidLevel As Integer
	Friend BlackLevel As Integer
#End Region

#Region " Gray bitmap:  the loaded image in grey "

	' The loaded image in grey: R, G and B of each pixel hold the same value.
	' It keeps the resolution of the loaded image, so its size in millimetres is known.
	Friend GrayBitmap As Bitmap

	Friend Sub GrayBitmap_FromImage(img As Image)
		' Transparent parts count as white paper
		GrayBitmap = New Bitmap(img.Width, img.Height, Imaging.PixelFormat.Format32bppArgb)
		' A resolution that the file does not tell reads as 0: the default then stays
		If img.HorizontalResolution > 0 And img.VerticalResolution > 0 Then
			GrayBitmap.SetResolution(img.HorizontalResolution, img.VerticalResolution)
		End If
		Using g As Graphics = Graphics.FromImage(GrayBitmap)
			g.Clear(Color.White)
			g.DrawImage(img, 0, 0, img.Width, img.Height)
		End Using
		Dim bmpData As Imaging.BitmapData = LockAll(GrayBitmap)
		Dim bytes(bmpData.Stride * bmpData.Height - 1) As Byte
		Runtime.InteropServices.Marshal.Copy(bmpData.Scan0, bytes, 0, bytes.Length)
		' Bytes are in the order B, G, R, A; the grey is the luminance
		For i As Integer = 0 To bytes.Length - 4 Step 4
			Dim gray As Byte = CByte((bytes(i) * 114 + bytes(i + 1) * 587 + bytes(i + 2) * 299) \ 1000)
			bytes(i) = gray : bytes(i + 1) = gray : bytes(i + 2) = gray
		Next
		Runtime.InteropServices.Marshal.Copy(bytes, 0, bmpData.Scan0, bytes.Length)
		GrayBitmap.UnlockBits(bmpData)
	End Sub

	' Copies the grey of every pixel into PixArray(x, y), through LockBits in one go
	Friend Sub GrayBitmap_to_ByteArray(bmp As Bitmap, ByRef PixArray(,) As Byte)
		Dim bmpData As Imaging.BitmapData = LockAll(bmp)
		Dim bytes(bmpData.Stride * bmpData.Height - 1) As Byte
		Runtime.InteropServices.Marshal.Copy(bmpData.Scan0, bytes, 0, bytes.Length)
		bmp.UnlockBits(bmpData)
		PixArray = New Byte(bmp.Width - 1, bmp.Height - 1) {}
		For y As Integer = 0 To bmp.Height - 1
			For x As Integer = 0 To bmp.Width - 1
				PixArray(x, y) = bytes(y * bmpData.Stride + x * 4)
			Next
		Next
	End Sub

	Private Function LockAll(bmp As Bitmap) As Imaging.BitmapData
		Return bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), _
							Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
	End Function

#End Region

#Region " Vector classes:  a vector is a collection of PointsF "

	' A vector is essentially a list o points
	' Points normally are orderer somehow: left-right, zigzag, clockwise or other.
	Friend Class Vector
		Friend points As New List(Of PointF)
	End Class

	' A VectorList instance contains all the vectors created for an image
	' At the end of the vectorization, the object PixArray is not anymore used, 
	' so VecList contains all what is needed to process the image
	Friend Class VectorList
		Friend vectors As New List(Of Vector)
	End Class

#End Region

#Region "Vectorizer"


	Friend Function VectorsToImage(w As Integer, h As Integer) As Bitmap
		' A zero or negative size returns Nothing, while a missing VecList still returns a blank
		' white bitmap.
		If w < 1 Or h < 1 Then Return Nothing
		Dim bmp As New Bitmap(w, h)
		Dim g As Graphics = Graphics.FromImage(bmp)
		g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
		g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
		g.Clear(Color.White)
		If VecList Is Nothing Then g.Dispose() : Return bmp

		For Each v As Vector In VecList.vectors
			' The start at -999 means the first point of each vector only moves the pen; the zigzag
			' may take later points below 0. A vector with a single point draws nothing.
			Dim x1 As Single = -999
			Dim y1 As Single
			For Each p As PointF In v.points
				Dim xf As Single = p.X * w
				Dim yf As Single = p.Y * h
				If x1 <> -999 Then g.DrawLine(Pens.Black, x1, y1, xf, yf)
				x1 = xf : y1 = yf
			Next
		Next
		g.Dispose()
		Return bmp
	End Function


	' This Subroutine extracts horizontal vectors line by line
	' as easy as possible and with a threshold to minimize artifacts
	Friend Sub CreateVectors_H()
		' VecList must already exist, and new vectors are appended to whatever it holds.
		If GrayBitmap Is Nothing Then Exit Sub

		' We keep maximum sizes here to reduce multiple calls to the Bitmap get properties
		sizeX = GrayBitmap.Width
		sizeY = GrayBitmap.Height

		' -----------------------------------------------------------------------------
		' Create a matrix of bytes (PixArray) with the contents of the Bitmap
		' copying pixel by pixel it would take too much time
		' for this reason we use LockBits and copy directly in the bmpData of the PixArray
		' -----------------------------------------------------------------------------
		' PixArray is overwritten and indexed as (x, y), so every lookup below passes the column
		' first.
		GrayBitmap_to_ByteArray(GrayBitmap, PixArray)

		Dim zigzagrad As Single = ZigZagPercentual / 100.0F / RowsNumber
		' At 100% a pixel at BlackLevel is moved by one full row pitch, e.g. 100 rows give 0.01.
		' MidLevel must be above BlackLevel.
		zigzagrad /= (MidLevel - BlackLevel)   ' This can be toyed with, but more blacklevel means more resolution for gray zone

		Dim yp As Integer					' YPosition of current Pixel
		Dim xp As Integer					' XPosition of current Pixel
		Dim pg As Single					' Pixel Gray, the value of the current Pixel
		Dim zm As Single					' Zig Magnitude, relative darkness of a grey pixel
		Dim zz As Single					' Actual ZigZag effect applied to the pixel

		' Assignments for the decision to start a new line
		Dim pre As Single							' Accumulator that decides when to break a vector in the grey zone


		' Create a vector, and put its first point
		' Then we add points, one by one
		' When we find a ray of light in the image we close the vector and we start anoother one
		Dim v As Vector
		' -----------------------------------------------------------------------------

		For ylp = 0 To RowsNumber - 1
			' Floor keeps yp below sizeY. For example, sizeY 400 with 100 rows makes row 37 read
			' pixel y 148.
			yp = CInt(Math.Floor(ylp * sizeY / RowsNumber))
			v = New Vector
			Dim xFirst As Integer
			Dim xLast As Integer
			Dim xDelta As Integer
			' Even rows run left to right and odd rows right to left, so the tool never travels
			' back across the picture.
			If ylp Mod 2 = 0 Then
				xFirst = 0
				xLast = PointsNumber - 1
				xDelta = 1
			Else
				xFirst = PointsNumber - 1
				xLast = 0
				xDelta = -1
			End If

			For xlp = xFirst To xLast Step xDelta
				xp = CInt(Math.Floor(xlp * sizeX / PointsNumber))
				pg = PixArray(xp, yp)

				' Coordinates are normalised to 0..1 on both axes, and VectorsToImage stretches
				' them to the output size.
				Dim xm As Single = CSng(xlp / PointsNumber)
				Dim ym As Single = CSng(ylp / RowsNumber)

				' if the pixel is dark add a point displaced by the zigzag
				' the displacement grows with the darkness of the pixel
				If pg < MidLevel Then
					' Pixels darker than BlackLevel all get the maximum displacement.
					If pg < BlackLevel Then pg = BlackLevel
					zz = zigzagrad * (MidLevel - pg)
					' The sign follows the sample index, not the travel direction, so both kinds
					' of row keep the same zigzag phase.
					If xlp Mod 2 = 0 Then zz = -zz
					v.points.Add(New PointF(xm, ym + zz))

				ElseIf pg < WhiteLevel And WhiteLevel <> MidLevel Then
					' Every point gets added first, then the line may close
					v.points.Add(New PointF(xm, ym))
					' zm runs from near 0 at WhiteLevel up to 1 at MidLevel, so darker greys give
					' longer dashes.
					zm = (WhiteLevel - pg) / (WhiteLevel - MidLevel)

					' The pre accumulator breaks the lines in the grey zone
					' lighter pixels break them more often
					If pre < zm Then
						pre += 0.2!
					Else
						' reset the pre to 0 
						pre = 0!
						' if there is an active line close it here
						If v.points.Count > 0 Then
							' The closing point was already added, so this vector ends on this
							' pixel and the next one starts empty.
							VecList.vectors.Add(v)
							v = New Vector
						End If

					End If

				Else
					' A light pixel adds no point, so the pen lifts here.
					If v.points.Count > 0 Then
						VecList.vectors.Add(v)
						v = New Vector
					End If
				End If


			Next			' xlp
			' If there is an active line close it for the end of the row
			' Odd rows run from the end to the start
			If v.points.Count > 0 Then
				VecList.vectors.Add(v)
				v = New Vector
			End If
		Next				'ylp

	End Sub


	' This Subroutine extracts vertical vector  line by line
	' and with a threshold to minimize artifacts
	Friend Sub CreateVectors_V()

		If GrayBitmap Is Nothing Then Exit Sub

		' We keep maximum sizes here to reduce multiple calls to the Bitmap get properties
		sizeX = GrayBitmap.Width
		sizeY = GrayBitmap.Height

		' -----------------------------------------------------------------------------
		' Create a matrix of bytes (PixArray) with the contents of the Bitmap
		' copying pixel by pixel it would take too much time
		' for this reason we use LockBits and copy directly in the bmpData of the PixArray
		' -----------------------------------------------------------------------------
		Dim ScaleY As Single = CSng(sizeY / sizeX)
		' The column count and points per column follow the aspect ratio. An 800x400 image with
		' 100 rows and 500 points gives 200 columns of 1000 points.
		Dim PointsYCentered As Integer = CInt(PointsNumber / ScaleY)
		Dim RowsXCentered As Integer = CInt(RowsNumber / ScaleY)

		GrayBitmap_to_ByteArray(GrayBitmap, PixArray)

		' Here the displacement is relative to the column pitch, not the row pitch.
		Dim zigzagrad As Single = ZigZagPercentual / 100.0F / RowsXCentered
		zigzagrad /= (MidLevel - BlackLevel)	' This can be toyed with, but more blacklevel means more resolution for gray zone

		Dim xp As Integer				' XPosition of current Pixel
		Dim yp As Integer				' YPosition of current Pixel
		Dim pg As Single				' Pixel Gray, the value of the current Pixel
		Dim zm As Single				' Zig Magnitude, relative darkness of a grey pixel
		Dim zz As Single				' Actual ZigZag effect applied to the pixel

		Dim pre As Single				' Accumulator that decides when to break a vector in the grey zone

		' Create a vector, and put its first point
		' Then we add points, one by one
		' When we find a ray of light in the image we close the vector and we start anoother one
		Dim v As Vector
		' -----------------------------------------------------------------------------

		For xlp = 0 To RowsXCentered - 1
			xp = CInt(Math.Floor(xlp * sizeX / RowsXCentered))
			v = New Vector
			Dim yFirst As Integer		' YPos of the first dot of the column
			Dim yLast As Integer		' YPos of the last dot of the column
			Dim yDelta As Integer
			If xlp Mod 2 = 0 Then
				yFirst = 0
				yLast = PointsYCentered - 1
				yDelta = 1
			Else
				yFirst = PointsYCentered - 1
				yLast = 0
				yDelta = -1
			End If

			For ylp = yFirst To yLast Step yDelta
				yp = CInt(Math.Floor(ylp * sizeY / PointsYCentered))
				pg = PixArray(xp, yp)

				Dim ym As Single = CSng(ylp / PointsYCentered)
				Dim xm As Single = CSng(xlp / RowsXCentered)

				' if the pixel is dark add a point displaced by the zigzag
				' the displacement grows with the darkness of the pixel
				If pg < MidLevel Then
					If pg < BlackLevel Then pg = BlackLevel
					zz = zigzagrad * (MidLevel - pg)
					' The sign follows ylp, so the zigzag phase matches in both column directions.
					If ylp Mod 2 = 0 Then zz = -zz
					v.points.Add(New PointF(xm + zz, ym))

				ElseIf pg < WhiteLevel And WhiteLevel <> MidLevel Then
					' Every point gets added first, then the line may close
					v.points.Add(New PointF(xm, ym))
					zm = (WhiteLevel - pg) / (WhiteLevel - MidLevel)

					' The pre accumulator breaks the lines in the grey zone
					' lighter pixels break them more often
					If pre < zm Then
						pre += 0.2!
					Else
						' reset the pre to 0 
						pre = 0!
						' if there is an active line close it here
						If v.points.Count > 0 Then
							VecList.vectors.Add(v)
							v = New Vector
						End If

					End If

				Else
					If v.points.Count > 0 Then
						VecList.vectors.Add(v)
						v = New Vector
					End If
				End If


			Next			' ylp
			' If there is an active line close it for the end of the column
			' Odd columns run from the end to the start
			If v.points.Count > 0 Then
				VecList.vectors.Add(v)
				v = New Vector
			End If
		Next				' xlp

	End Sub


#End Region

End Module
