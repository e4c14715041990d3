''' <summary>
''' File: loading, saving and converting. Files are written or read back through System.Drawing's
''' own codecs, not through the library.
''' </summary>
Public Class FileTests

	''' <summary>
	''' Maps a test extension to the System.Drawing format used to write the sample file; any name
	''' not listed, including "tif", falls through to TIFF.
	''' </summary>
	Private Shared Function Format(ByVal Name As String) As Imaging.ImageFormat
		Select Case Name
			Case "png" : Return Imaging.ImageFormat.Png
			Case "jpg" : Return Imaging.ImageFormat.Jpeg
			Case "bmp" : Return Imaging.ImageFormat.Bmp
			Case "gif" : Return Imaging.ImageFormat.Gif
			Case Else : Return Imaging.ImageFormat.Tiff
		End Select
	End Function

	''' <summary>
	''' A 32 x 16 picture, 200, 100, 40 on the left half and blue on the right half, so that JPEG's
	''' 16-pixel blocks keep each colour to itself.
	''' </summary>
	Private Shared Function Sample() As Bitmap
		' Each half is 16 pixels wide, and every pixel of the left half gets the one colour and
		' every pixel of the right half gets blue.
		Dim Bitmap As New Bitmap(32, 16)
		For Y As Integer = 0 To 15
			For X As Integer = 0 To 31
				Bitmap.SetPixel(X, Y, If(X < 16, Rgb(200, 100, 40), Rgb(0, 0, 255)))
			Next
		Next
		Return Bitmap
	End Function

	Private Shared Sub AssertNear(ByVal Expected As System.Drawing.Color, ByVal Actual As System.Drawing.Color, ByVal Tolerance As Integer)
		' Converting the expected channel to Integer makes each subtraction Integer arithmetic, so
		' a smaller expected value gives a negative difference that Math.Abs can fold, rather than
		' a Byte result.
		Assert.True(Math.Abs(CInt(Expected.R) - Actual.R) <= Tolerance And Math.Abs(CInt(Expected.G) - Actual.G) <= Tolerance And Math.Abs(CInt(Expected.B) - Actual.B) <= Tolerance,
			"expected about " & Text(Expected) & ", got " & Text(Actual))
	End Sub

	''' <summary>
	''' PNG, BMP and TIFF must match exactly. JPEG is lossy and allows 40 per channel. GIF stores
	''' palette entries and allows 24.
	''' </summary>
	<Theory>
	<InlineData("png", 0)>
	<InlineData("jpg", 40)>
	<InlineData("bmp", 0)>
	<InlineData("gif", 24)>
	<InlineData("tif", 0)>
	Public Sub LoadsEachFormatWithItsPixels(ByVal Extension As String, ByVal Tolerance As Integer)
		' TempFile deletes any file left by an earlier run, so a stale file cannot make LoadFrom
		' pass.
		Dim Path As String = TempFile("load." & Extension)
		Sample().Save(Path, Format(Extension))
		Dim Picture As New Photo()
		' LoadFrom reports success and fills the Photo that was handed to the File constructor, so
		' the checks below read that Photo.
		Assert.True(New File(Picture).LoadFrom(Path))
		Assert.Equal(32, Picture.Width)
		Assert.Equal(16, Picture.Height)
		' Both sample points lie well inside their halves, and neither (5, 8) nor (27, 8) has X +
		' Y that is a multiple of 64, so the licence grid cannot turn them black.
		AssertNear(Rgb(200, 100, 40), Picture.GetPixel(5, 8), Tolerance)
		AssertNear(Rgb(0, 0, 255), Picture.GetPixel(27, 8), Tolerance)
	End Sub

	''' <summary>
	''' The file is read back with System.Drawing's Bitmap, so each format is checked by a reader
	''' other than the one that wrote it.
	''' </summary>
	<Theory>
	<InlineData("bmp", 0)>
	<InlineData("jpg", 40)>
	<InlineData("gif", 24)>
	<InlineData("png", 0)>
	<InlineData("tif", 0)>
	<InlineData("exif", 0)>
	Public Sub SavesFilesThatOpenElsewhereWithThePhotosColours(ByVal Extension As String, ByVal Tolerance As Integer)
		Dim Picture As New Photo()
		Picture.CreateFromBitmap(Sample())
		Dim Files As New File(Picture)
		Dim Path As String = TempFile("save." & Extension)
		Dim Saved As Boolean
		' There is no Case Else, so an unlisted extension leaves Saved False and the assertion
		' fails.
		Select Case Extension
			Case "bmp" : Saved = Files.SaveAsBmp(Path)
			Case "jpg" : Saved = Files.SaveAsJpeg(Path)
			Case "gif" : Saved = Files.SaveAsGif(Path)
			Case "png" : Saved = Files.SaveAsPng(Path)
			Case "tif" : Saved = Files.SaveAsTiff(Path)
			Case "exif" : Saved = Files.SaveAsExif(Path)
		End Select
		Assert.True(Saved)
		' Using disposes the Bitmap, which releases the file that the Bitmap was opened from.
		Using Bitmap As New Bitmap(Path)
			Assert.Equal(32, Bitmap.Width)
			Assert.Equal(16, Bitmap.Height)
			AssertNear(Rgb(200, 100, 40), Bitmap.GetPixel(5, 8), Tolerance)
			AssertNear(Rgb(0, 0, 255), Bitmap.GetPixel(27, 8), Tolerance)
		End Using
	End Sub

	<Fact>
	Public Sub JpegQualityAndTiffCompressionAreUsedWhenSaving()
		' The noise gives the picture detail, so the JPEG file size depends on the quality; a flat
		' black picture would compress to almost the same size at any quality.
		Dim Picture As Photo = MakePhoto(64, 48, Rgb(0, 0, 0))
		Dim Effect As New Effect(Picture)
		Effect.AddNoise(100, False)
		Dim Files As New File(Picture)

		' JpegQuality is held to 0..100: 150 reads back as 100, and -5 reads back as 0.
		Files.JpegQuality = 150
		Assert.Equal(100, Files.JpegQuality)
		Dim Best As String = TempFile("best.jpg")
		Files.SaveAsJpeg(Best)
		Files.JpegQuality = -5
		Assert.Equal(0, Files.JpegQuality)
		Dim Worst As String = TempFile("worst.jpg")
		Files.SaveAsJpeg(Worst)
		Assert.True(New IO.FileInfo(Worst).Length < New IO.FileInfo(Best).Length)

		' Both TIFF settings must keep pixel (10, 7) exactly. Its X + Y is 17, so it is off the
		' grid. Compressed is joined as text, giving "compressed-True.tif" and
		' "compressed-False.tif".
		For Each Compressed As Boolean In {True, False}
			Files.TiffCompression = Compressed
			Dim Path As String = TempFile("compressed-" & Compressed & ".tif")
			Assert.True(Files.SaveAsTiff(Path))
			Using Bitmap As New Bitmap(Path)
				Assert.Equal(Text(Picture.GetPixel(10, 7)), Text(Bitmap.GetPixel(10, 7)))
			End Using
		Next
	End Sub

	<Theory>
	<InlineData("bmp")>
	<InlineData("jpg")>
	<InlineData("gif")>
	<InlineData("png")>
	<InlineData("tif")>
	<InlineData("exif")>
	Public Sub ConvertsFileToFile(ByVal Extension As String)
		Dim Source As String = TempFile("source.png")
		' The File object holds a fresh Photo; the conversion reads from the source path and
		' writes to the destination path.
		Sample().Save(Source, Imaging.ImageFormat.Png)
		Dim Files As New File(New Photo())
		Dim Destination As String = TempFile("converted." & Extension)
		Dim Converted As Boolean
		Select Case Extension
			Case "bmp" : Converted = Files.ConvertToBmp(Source, Destination)
			Case "jpg" : Converted = Files.ConvertToJpeg(Source, Destination)
			Case "gif" : Converted = Files.ConvertToGif(Source, Destination)
			Case "png" : Converted = Files.ConvertToPng(Source, Destination)
			Case "tif" : Converted = Files.ConvertToTiff(Source, Destination)
			Case "exif" : Converted = Files.ConvertToExif(Source, Destination)
		End Select
		Assert.True(Converted)
		Using Bitmap As New Bitmap(Destination)
			Assert.Equal(32, Bitmap.Width)
			' Only the blue half is checked, with a tolerance of 40, which covers both the JPEG
			' and the GIF losses.
			AssertNear(Rgb(0, 0, 255), Bitmap.GetPixel(27, 8), 40)
		End Using
	End Sub

	''' <summary>
	''' A file that does not load reports False and leaves the usable 2 x 2 default; a conversion
	''' from it writes nothing.
	''' </summary>
	<Fact>
	Public Sub MissingOrBrokenFilesDoNotLoad()
		Dim Picture As Photo = MakePhoto(5, 5, Rgb(1, 2, 3))
		Dim Files As New File(Picture)
		Assert.False(Files.LoadFrom(TempFile("missing.png")))
		Assert.True(Picture.IsValid())
		' The picture was 5 x 5 before the failed load, so its width of 2 shows the earlier
		' content was not kept.
		Assert.Equal(2, Picture.Width)

		Dim Broken As String = TempFile("broken.png")
		' A text file with a .png name tests a file that exists but cannot be decoded, as opposed
		' to a missing path.
		IO.File.WriteAllText(Broken, "not a picture")
		Assert.False(Files.LoadFrom(Broken))

		Dim Destination As String = TempFile("never.png")
		Assert.False(Files.ConvertToPng(TempFile("missing.png"), Destination))
		' TempFile deleted any earlier "never.png", so a missing file here means the failed
		' conversion wrote nothing.
		Assert.False(IO.File.Exists(Destination))
	End Sub

End Class
