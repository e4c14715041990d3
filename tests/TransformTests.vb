''' <summary>
''' Transform: each call on a small white picture with a marked red pixel, following where the
''' code sends it.
''' </summary>
Public Class TransformTests

	Private Shared Function Marked(ByVal Width As Integer, ByVal Height As Integer, ByVal X As Integer, ByVal Y As Integer) As Photo
		Dim Picture As Photo = MakePhoto(Width, Height, Rgb(255, 255, 255))
		Picture.SetPixel(X, Y, Rgb(255, 0, 0))
		Return Picture
	End Function

	<Theory>
	<InlineData("Autocrop")>
	<InlineData("Crop")>
	<InlineData("Flip")>
	<InlineData("Perspective")>
	<InlineData("Reproduce")>
	<InlineData("RotateType")>
	<InlineData("RotateAngle")>
	<InlineData("Resize")>
	<InlineData("Shift")>
	<InlineData("Skew")>
	<InlineData("Twirl")>
	Public Sub MovesPixelsAsItsCodeSays(ByVal Name As String)
		Dim Picture As Photo
		Select Case Name
			Case "Autocrop"
				Picture = Marked(6, 5, 2, 1)
				Picture.SetPixel(3, 1, Rgb(255, 0, 0))
				Picture.SetPixel(2, 2, Rgb(255, 0, 0))
				Picture.SetPixel(3, 2, Rgb(0, 0, 255))
				Call New Transform(Picture).Autocrop(10)
				Assert.Equal("2 x 2", Picture.Width & " x " & Picture.Height)
				AssertPixel(Picture, 1, 1, 0, 0, 255)
			Case "Crop"
				Picture = Marked(6, 5, 2, 2)
				Dim Transform As New Transform(Picture)
				Transform.Crop(1, 1, 1, 1, Rgb(0, 0, 255))
				Assert.Equal("4 x 3", Picture.Width & " x " & Picture.Height)
				AssertPixel(Picture, 1, 1, 255, 0, 0)
				' Negative margins add the colour.
				Transform.Crop(-1, 0, 0, -2, Rgb(0, 0, 255))
				Assert.Equal("5 x 5", Picture.Width & " x " & Picture.Height)
				AssertPixel(Picture, 0, 1, 0, 0, 255)
				AssertPixel(Picture, 2, 4, 0, 0, 255)
				AssertPixel(Picture, 2, 1, 255, 0, 0)
			Case "Flip"
				Picture = Marked(4, 3, 1, 0)
				Dim Transform As New Transform(Picture)
				Transform.Flip(True)
				AssertPixel(Picture, 1, 2, 255, 0, 0)
				Transform.Flip(False)
				AssertPixel(Picture, 2, 2, 255, 0, 0)
				AssertPixel(Picture, 1, 2, 255, 255, 255)
			Case "Perspective"
				' Rows squeeze into 2 .. 5, row 1 last onto row 2, into columns 1 .. 6; the rest is black.
				Picture = Marked(8, 8, 0, 1)
				Call New Transform(Picture).Perspective(False, 45)
				AssertPixel(Picture, 1, 2, 255, 0, 0)
				AssertPixel(Picture, 3, 0, 0, 0, 0)
			Case "Reproduce"
				' The left half red: the 4 x 4 copy is red, red, blue, blue, tiled twice.
				Picture = MakePhoto(8, 8, Rgb(0, 0, 255))
				For X As Integer = 0 To 3
					For Y As Integer = 0 To 7
						Picture.SetPixel(X, Y, Rgb(255, 0, 0))
					Next
				Next
				Call New Transform(Picture).Reproduce(2, False)
				AssertPixel(Picture, 2, 1, 0, 0, 255)
				AssertPixel(Picture, 4, 1, 255, 0, 0)
			Case "RotateType"
				Picture = Marked(4, 2, 0, 0)
				Call New Transform(Picture).Rotate(Transform.RotationType.Clockwise90)
				Assert.Equal("2 x 4", Picture.Width & " x " & Picture.Height)
				AssertPixel(Picture, 1, 0, 255, 0, 0)
			Case "RotateAngle"
				' Zoom 7 / 8 keeps the turned picture in the frame: (6, 4) samples (4, 4 + 1.75), a
				' quarter of white row 5 and three quarters of the red row 6.
				Picture = Marked(8, 8, 4, 6)
				Call New Transform(Picture).Rotate(90.0)
				Assert.Equal("8 x 8", Picture.Width & " x " & Picture.Height)
				AssertPixel(Picture, 6, 4, 255, 64, 64)
				AssertPixel(Picture, 2, 4, 255, 255, 255)
			Case "Resize"
				' New column 1 maps to 7 / 3, the old column 2.
				Picture = Marked(8, 8, 2, 2)
				Call New Transform(Picture).Resize(4, 4, False)
				Assert.Equal("4 x 4", Picture.Width & " x " & Picture.Height)
				AssertPixel(Picture, 1, 1, 255, 0, 0)
				AssertPixel(Picture, 2, 1, 255, 255, 255)
			Case "Shift"
				Picture = Marked(4, 4, 1, 1)
				Call New Transform(Picture).Shift(1, 2)
				AssertPixel(Picture, 2, 3, 255, 0, 0)
				AssertPixel(Picture, 0, 1, 0, 0, 0)
			Case "Skew"
				' Columns squeeze into 2 .. 5, column 1 last onto column 2, spanning rows 2 to 7.
				Picture = Marked(8, 8, 1, 0)
				Call New Transform(Picture).Skew(True, 45)
				AssertPixel(Picture, 2, 2, 255, 0, 0)
				AssertPixel(Picture, 0, 3, 0, 0, 0)
			Case "Twirl"
				' At radius 2 the twist is 2 * 5 pi / sqrt(128) radians, about 159 degrees.
				Picture = Marked(8, 8, 2, 4)
				Call New Transform(Picture).Twirl(180, False)
				AssertPixel(Picture, 6, 4, 255, 0, 0)
				AssertPixel(Picture, 4, 4, 255, 255, 255)
		End Select
	End Sub

	''' <summary>
	''' Smooth resizing maps the last new column onto the last old one, as nearest resizing does.
	''' </summary>
	<Fact>
	Public Sub SmoothResizeKeepsTheLastRowAndColumn()
		Dim Picture As Photo = MakePhoto(4, 4, Rgb(255, 255, 255))
		For I As Integer = 0 To 3
			Picture.SetPixel(3, I, Rgb(255, 0, 0))
			Picture.SetPixel(I, 3, Rgb(0, 0, 255))
		Next
		Call New Transform(Picture).Resize(7, 7, True)
		AssertPixel(Picture, 6, 2, 255, 0, 0)
		AssertPixel(Picture, 2, 6, 0, 0, 255)
		AssertPixel(Picture, 3, 2, 255, 255, 255)
	End Sub

End Class
