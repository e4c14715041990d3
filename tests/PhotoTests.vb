''' <summary>
''' Photo: making pictures, pixels, parts, the licence grid and the busy-state lock.
''' </summary>
Public Class PhotoTests

	<Fact>
	Public Sub CreatesPhotosOfTheGivenSizeAndColours()
		Dim Empty As Photo = MakePhoto(5, 4, Rgb(200, 100, 40))
		Assert.True(Empty.IsValid())
		Assert.Equal(5, Empty.Width)
		Assert.Equal(4, Empty.Height)
		AssertPixel(Empty, 1, 1, 200, 100, 40)

		' The array is indexed (channel, x, y). Bounds of 2, 2, 1 give 3 channels, 3 columns and 2
		' rows, so the photo built from it is 3 x 2.
		Dim Pixels(2, 2, 1) As Byte
		Pixels(0, 1, 1) = 10 : Pixels(1, 1, 1) = 20 : Pixels(2, 1, 1) = 30
		Dim FromPixels As New Photo()
		FromPixels.CreateFromPixelArray(Pixels)
		Assert.Equal(3, FromPixels.Width)
		Assert.Equal(2, FromPixels.Height)
		AssertPixel(FromPixels, 1, 1, 10, 20, 30)

		' A new Bitmap starts transparent, and only pixel (2, 1) is given a colour.
		Dim Source As New Bitmap(6, 3)
		Source.SetPixel(2, 1, Rgb(1, 2, 3))
		Dim FromBitmap As New Photo()
		FromBitmap.CreateFromBitmap(Source)
		Assert.Equal(6, FromBitmap.Width)
		AssertPixel(FromBitmap, 2, 1, 1, 2, 3)
		' A Nothing bitmap is ignored, so the photo keeps the width of 6 from its earlier content.
		FromBitmap.CreateFromBitmap(Nothing)
		Assert.Equal(6, FromBitmap.Width)

		Dim Path As String = TempFile("create.png")
		Source.Save(Path, Imaging.ImageFormat.Png)
		Dim FromFile As New Photo()
		FromFile.CreateFromFile(Path)
		Assert.Equal(3, FromFile.Height)
		AssertPixel(FromFile, 2, 1, 1, 2, 3)

		Dim FromPhoto As New Photo()
		' CreateFromPhoto takes on the source's size and pixels.
		FromPhoto.CreateFromPhoto(Empty)
		Assert.Equal(5, FromPhoto.Width)
		AssertPixel(FromPhoto, 2, 3, 200, 100, 40)
	End Sub

	''' <summary>
	''' Millimetres become pixels at 25.4 mm to the inch: A4 (210 x 297) at 100 dpi is 827 x 1169.
	''' </summary>
	<Theory>
	<InlineData(Photo.PageType.A4, 100, True, 827, 1169)>
	<InlineData(Photo.PageType.A4, 100, False, 1169, 827)>
	<InlineData(Photo.PageType.RA3, 127, True, 1525, 2150)>
	<InlineData(Photo.PageType.RA4, 127, True, 1075, 1525)>
	Public Sub CreatesPagesAtTheGivenResolution(ByVal Page As Photo.PageType, ByVal Dpi As Integer, ByVal Portrait As Boolean, ByVal Width As Integer, ByVal Height As Integer)
		Dim Sheet As New Photo()
		' 127 dpi is exactly 5 pixels per millimetre, so RA3 (305 x 430 mm) becomes 1525 x 2150
		' and RA4 (215 x 305 mm) becomes 1075 x 1525. A new page is white.
		Sheet.CreateFromPage(Page, Dpi, Portrait)
		Assert.Equal(Width & " x " & Height, Sheet.Width & " x " & Sheet.Height)
		AssertPixel(Sheet, 10, 10, 255, 255, 255)
	End Sub

	<Fact>
	Public Sub PixelsRoundTripAndOutOfRangePointsAreIgnored()
		Dim Picture As Photo = MakePhoto(4, 3, Rgb(1, 1, 1))
		Picture.SetPixel(2, 1, Rgb(10, 20, 30))
		' Both points are outside the 4 x 3 picture and are dropped without error. Reading a point
		' outside the picture gives Color.Empty rather than black.
		Picture.SetPixel(-1, 0, Rgb(99, 99, 99))
		Picture.SetPixel(4, 0, Rgb(99, 99, 99))
		AssertPixel(Picture, 2, 1, 10, 20, 30)
		Assert.Equal(System.Drawing.Color.Empty, Picture.GetPixel(4, 0))

		Dim Array(,,) As Byte = Picture.GetPixelArray()
		Assert.Equal("10,20,30", Array(0, 2, 1) & "," & Array(1, 2, 1) & "," & Array(2, 2, 1))
		' GetLength(2) is the y dimension, so it equals the height of 3.
		Assert.Equal(3, Array.GetLength(2))

		Dim Bitmap As Bitmap = Picture.GetBitmap()
		Assert.Equal("10,20,30", Text(Bitmap.GetPixel(2, 1)))

		' Now in the bitmap state: the same rules hold there.
		Picture.SetPixel(3, 2, Rgb(40, 50, 60))
		' (9, 9) is also outside the picture in the bitmap state and is ignored. The pixel written
		' before GetBitmap still reads back afterwards.
		Picture.SetPixel(9, 9, Rgb(99, 99, 99))
		AssertPixel(Picture, 3, 2, 40, 50, 60)
		AssertPixel(Picture, 2, 1, 10, 20, 30)
	End Sub

	<Fact>
	Public Sub CopiesPartsAndScalesThemIntoTheTargetBox()
		Dim Source As Photo = MakePhoto(4, 4, Rgb(0, 0, 0))
		Source.SetPixel(1, 1, Rgb(10, 0, 0))
		Source.SetPixel(2, 1, Rgb(20, 0, 0))
		Source.SetPixel(1, 2, Rgb(30, 0, 0))
		Source.SetPixel(2, 2, Rgb(40, 0, 0))

		' Here Right and Bottom are exclusive: 3 - 1 gives a 2 x 2 part. Part pixel (1, 0) comes
		' from source pixel (2, 1).
		Dim Part As Photo = Source.GetSubImage(1, 1, 3, 3)
		Assert.Equal(2, Part.Width)
		Assert.Equal(2, Part.Height)
		AssertPixel(Part, 1, 0, 20, 0, 0)
		AssertPixel(Part, 1, 1, 40, 0, 0)

		' Right and Bottom are inclusive: the 2 x 2 part fills the 4 x 4 box from (0, 0) to (3, 3).
		Dim Target As Photo = MakePhoto(6, 6, Rgb(255, 255, 255))
		' The 4-pixel box holds the 2-pixel part at scale 2. Part pixel (0, 0) covers target
		' pixels 0 to 1 and part pixel (1, 1) covers 2 to 3, while (4, 4) lies outside the box and
		' stays white.
		Target.SetSubImage(0, 0, 3, 3, Part)
		AssertPixel(Target, 1, 1, 10, 0, 0)
		AssertPixel(Target, 2, 1, 20, 0, 0)
		AssertPixel(Target, 1, 2, 30, 0, 0)
		AssertPixel(Target, 3, 3, 40, 0, 0)
		AssertPixel(Target, 4, 4, 255, 255, 255)
	End Sub

	<Fact>
	Public Sub UnregisteredPicturesCarryTheBlackGrid()
		' A width of 70 lets X + Y reach 64. Both a made-up key and empty strings fail to
		' register.
		Dim Picture As Photo = MakePhoto(70, 3, Rgb(255, 255, 255))
		Assert.False(Picture.Register("someone", "ABCDEFGHIJKL"))
		Assert.False(Picture.Register("", ""))

		' Each listed point has X + Y equal to 0 or 64, while (65, 0) sums to 65 and stays white.
		For Each Point As Point In {New Point(0, 0), New Point(64, 0), New Point(63, 1), New Point(62, 2)}
			AssertPixel(Picture, Point.X, Point.Y, 0, 0, 0)
		Next
		AssertPixel(Picture, 65, 0, 255, 255, 255)

		Dim Array(,,) As Byte = Picture.GetPixelArray()
		' Array(1, 64, 0) is the green channel of pixel (64, 0), so the grid shows in the array as
		' well.
		Assert.Equal(0, CInt(Array(1, 64, 0)))
		Assert.Equal(255, CInt(Array(1, 65, 0)))

		Dim Path As String = TempFile("grid.png")
		Assert.True(New File(Picture).SaveAsPng(Path))
		Using Saved As New Bitmap(Path)
			Assert.Equal("0,0,0", Text(Saved.GetPixel(63, 1)))
			Assert.Equal("255,255,255", Text(Saved.GetPixel(63, 2)))
		End Using
		Assert.Equal("0,0,0", Text(Picture.GetBitmap().GetPixel(64, 0)))
		' The grid is applied to the copies only; the picture itself is unchanged.
		Picture.CreateFromPhoto(Picture.GetSubImage(60, 0, 70, 3))
		AssertPixel(Picture, 4, 0, 255, 255, 255)
	End Sub

	''' <summary>
	''' Pictures whose pixel buffer the code builds anew keep their colours in bitmaps and files.
	''' </summary>
	<Fact>
	Public Sub BuiltPicturesKeepTheirColoursInBitmapsAndFiles()
		Dim Picture As Photo = MakePhoto(100, 80, Rgb(200, 100, 50))
		Dim Bitmap As Bitmap = Picture.GetBitmap()
		' The colour is compared with an alpha of 255, so the bitmap must be opaque as well as
		' carry the right red, green and blue.
		Assert.Equal(System.Drawing.Color.FromArgb(255, 200, 100, 50), Bitmap.GetPixel(5, 5))

		Dim Jpeg As String = TempFile("built.jpg")
		Assert.True(New File(Picture).SaveAsJpeg(Jpeg))
		Using Saved As New Bitmap(Jpeg)
			Dim Pixel As System.Drawing.Color = Saved.GetPixel(30, 20)
			' A tolerance of 8 on each channel allows for JPEG's losses on a flat colour.
			Assert.InRange(CInt(Pixel.R), 192, 208)
			Assert.InRange(CInt(Pixel.G), 92, 108)
			Assert.InRange(CInt(Pixel.B), 42, 58)
		End Using

		Dim Transform As New Transform(Picture)
		' Resizing to 50 x 40 and cropping 5 from every side leaves 40 x 30. Pixel (20, 15) then
		' lies well inside the thin border.
		Transform.Resize(50, 40, True)
		Transform.Crop(5, 5, 5, 5, Rgb(0, 0, 0))
		Dim Draw As New Draw(Picture)
		Draw.Borders(Draw.BorderType.SimpleThin)
		Dim Png As String = TempFile("built.png")
		Assert.True(New File(Picture).SaveAsPng(Png))
		Using Saved As New Bitmap(Png)
			Assert.Equal(System.Drawing.Color.FromArgb(255, 200, 100, 50), Saved.GetPixel(20, 15))
		End Using
		Assert.Equal("200,100,50", Text(Picture.GetBitmap().GetPixel(20, 15)))
	End Sub

	''' <summary>
	''' Each early exit after the busy state was taken releases it, so the next call still works.
	''' </summary>
	<Fact>
	Public Sub EarlyExitsReleaseTheBusyState()
		Dim Picture As Photo = MakePhoto(4, 4, Rgb(200, 100, 40))
		Dim Adjust As New Adjust(Picture)

		Dim Transform As New Transform(Picture)
		' Margins of 2 and 1 leave a single pixel across, so the crop is refused and the picture
		' stays 4 x 4. Invert still runs afterwards: 255 - 200, 255 - 100 and 255 - 40 give 55,
		' 155, 215.
		Transform.Crop(2, 2, 1, 1, Rgb(0, 0, 0))
		Assert.Equal(4, Picture.Width)
		Adjust.Invert()
		AssertPixel(Picture, 1, 1, 55, 155, 215)

		' A part under 2 pixels is ignored: the new photo keeps its 2 x 2 default size.
		Dim Tiny As Photo = Picture.GetSubImage(1, 1, 2, 2)
		Assert.Equal(2, Tiny.Width)
		' A second Invert restores the original colour, so the refused sub-image also released the
		' busy state.
		Adjust.Invert()
		AssertPixel(Picture, 1, 1, 200, 100, 40)

		' An out-of-range SetPixel is followed by one in range, to show that the in-range write
		' still takes effect.
		Picture.SetPixel(7, 7, Rgb(0, 0, 0))
		Picture.SetPixel(1, 2, Rgb(1, 2, 3))
		AssertPixel(Picture, 1, 2, 1, 2, 3)
	End Sub

End Class
