''' <summary>
''' Effect: each call on a small picture made for it, with a value worked out from its code.
''' </summary>
Public Class EffectTests

	''' <summary>
	''' A black Size x Size picture with one white pixel at (X, Y).
	''' </summary>
	Private Shared Function Dot(ByVal Size As Integer, ByVal X As Integer, ByVal Y As Integer) As Photo
		Dim Picture As Photo = MakePhoto(Size, Size, Rgb(0, 0, 0))
		Picture.SetPixel(X, Y, Rgb(255, 255, 255))
		Return Picture
	End Function

	<Theory>
	<InlineData("AddNoise")>
	<InlineData("Diffuse")>
	<InlineData("Dilation")>
	<InlineData("Emboss")>
	<InlineData("Erosion")>
	<InlineData("GaussianBlur")>
	<InlineData("Halftones")>
	<InlineData("Mosaic")>
	<InlineData("MotionBlur")>
	<InlineData("Posterize")>
	<InlineData("RadialBlur")>
	<InlineData("Relief")>
	<InlineData("Threshold")>
	<InlineData("ThresholdBand")>
	<InlineData("TraceContours")>
	<InlineData("ZoomBlur")>
	Public Sub ChangesPixelsAsItsCodeSays(ByVal Name As String)
		Dim Picture As Photo = MakePhoto(8, 8, Rgb(200, 100, 40))
		Dim Effect As New Effect(Picture)
		Select Case Name
			Case "AddNoise"
				' One offset from -10 to 10 a pixel, the same on all three channels.
				Picture = MakePhoto(8, 8, Rgb(100, 100, 100))
				Effect = New Effect(Picture)
				Effect.AddNoise(10, True)
				Dim Grey As Func(Of System.Drawing.Color, Boolean) = Function(C) C.R = C.G And C.G = C.B And Math.Abs(C.R - 100) <= 10
				Assert.Equal(63, Count(Picture, New Rectangle(0, 0, 8, 8), Grey))
				Assert.True(Count(Picture, New Rectangle(0, 0, 8, 8), Function(C) C.R <> 100) > 0)
			Case "Diffuse"
				' At penetration 100 pixels swap places, so the colours are only moved about.
				For X As Integer = 0 To 7 Step 2
					For Y As Integer = 0 To 7
						Picture.SetPixel(X, Y, Rgb(0, 0, 200))
					Next
				Next
				Dim Before(,,) As Byte = Picture.GetPixelArray()
				Effect.Diffuse(1, 100)
				Assert.Equal(32, New Histogram(Picture).Red()(200))
				Assert.Equal(32, New Histogram(Picture).Blue()(200))
				Dim After(,,) As Byte = Picture.GetPixelArray()
				Assert.False(Before.Cast(Of Byte)().SequenceEqual(After.Cast(Of Byte)()))
			Case "Dilation"
				' Bytes next to a byte of the value take it: the four direct neighbours of a white dot.
				Picture = Dot(5, 2, 2)
				Effect = New Effect(Picture)
				Effect.Dilation(255, False)
				AssertPixel(Picture, 2, 1, 255, 255, 255)
				AssertPixel(Picture, 1, 1, 0, 0, 0)
				Effect.Dilation(255, True)
				AssertPixel(Picture, 1, 1, 255, 255, 255)
			Case "Emboss"
				' A flat area mixes each pixel with the inverse of its neighbour: 127.5, then 128.
				Effect.Emboss(45, 1, 100)
				AssertPixel(Picture, 1, 1, 128, 128, 128)
			Case "Erosion"
				' Bytes of the value take the mean of their neighbours that differ from it.
				Picture = MakePhoto(5, 5, Rgb(100, 100, 100))
				Picture.SetPixel(2, 2, Rgb(255, 255, 255))
				Effect = New Effect(Picture)
				Effect.Erosion(100, False)
				AssertPixel(Picture, 2, 1, 255, 255, 255)
				AssertPixel(Picture, 1, 1, 100, 100, 100)
			Case "GaussianBlur"
				' Two passes of 3-sample box averages: 255 / 3 = 85, 85 / 3 = 28, then 28 stays.
				Picture = MakePhoto(7, 7, Rgb(0, 0, 0))
				Picture.SetPixel(3, 3, Rgb(255, 0, 0))
				Effect = New Effect(Picture)
				Effect.GaussianBlur(1)
				AssertPixel(Picture, 3, 3, 28, 0, 0)
				AssertPixel(Picture, 3, 1, 9, 0, 0)
			Case "Halftones"
				' A flat picture goes black, then takes 55 * sin(60) * sin(60) = 41.25 at (1, 1).
				Picture = MakePhoto(8, 8, Rgb(100, 100, 100))
				Effect = New Effect(Picture)
				Effect.Halftones(1, 1)
				AssertPixel(Picture, 1, 1, 41, 41, 41)
				AssertPixel(Picture, 1, 4, 0, 0, 0)
			Case "Mosaic"
				Picture = MakePhoto(4, 4, Rgb(0, 0, 0))
				Picture.SetPixel(1, 1, Rgb(200, 100, 40))
				Effect = New Effect(Picture)
				Effect.Mosaic(2, True)
				AssertPixel(Picture, 1, 0, 50, 25, 10)
				AssertPixel(Picture, 2, 1, 0, 0, 0)
			Case "MotionBlur"
				' The samples at angle 0 are x and x + 1, clamped: (0 + 255) / 2 next to the white column.
				Picture = MakePhoto(4, 4, Rgb(0, 0, 0))
				For Y As Integer = 0 To 3
					Picture.SetPixel(3, Y, Rgb(255, 255, 255))
				Next
				Effect = New Effect(Picture)
				Effect.MotionBlur(0, 2)
				AssertPixel(Picture, 2, 1, 128, 128, 128)
				AssertPixel(Picture, 1, 1, 0, 0, 0)
				AssertPixel(Picture, 3, 1, 255, 255, 255)
			Case "Posterize"
				' Four bands: 0, 96, 159, 255.
				Effect.Posterize(4)
				AssertPixel(Picture, 1, 1, 255, 96, 0)
			Case "RadialBlur"
				' (4, 7) averages 45 samples on a half circle of radius 3; three of them meet the
				' white pixel at (7, 4).
				Picture = Dot(8, 7, 4)
				Effect = New Effect(Picture)
				Effect.RadialBlur(90, 1)
				AssertPixel(Picture, 4, 7, 17, 17, 17)
			Case "Relief"
				' The grey copy is 255 left of the edge and 0 right of it: 100 + 0.1 * 255 + 0.5.
				Picture = MakePhoto(4, 4, Rgb(0, 0, 0))
				For Y As Integer = 0 To 3
					Picture.SetPixel(0, Y, Rgb(100, 100, 100))
					Picture.SetPixel(1, Y, Rgb(100, 100, 100))
				Next
				Effect = New Effect(Picture)
				Effect.Relief(0, 0.1, 0)
				AssertPixel(Picture, 1, 1, 126, 126, 126)
				AssertPixel(Picture, 0, 1, 100, 100, 100)
			Case "Threshold"
				Effect.Threshold(128.0)
				AssertPixel(Picture, 1, 1, 255, 0, 0)
			Case "ThresholdBand"
				Effect.Threshold(50, 150)
				AssertPixel(Picture, 1, 1, 0, 255, 0)
			Case "TraceContours"
				' 255 at the level, falling to 0 at 20 away: 100 is half way from 90.
				Effect.TraceContours(90, 20, False)
				AssertPixel(Picture, 1, 1, 0, 128, 0)
			Case "ZoomBlur"
				' (7, 4) averages columns 4 to 10 of row 4, of which 4 to 7 lie in the picture.
				Picture = MakePhoto(8, 8, Rgb(0, 0, 0))
				For Y As Integer = 0 To 7
					Picture.SetPixel(4, Y, Rgb(255, 0, 0))
				Next
				Effect = New Effect(Picture)
				Effect.ZoomBlur(100)
				AssertPixel(Picture, 7, 4, 64, 0, 0)
		End Select
	End Sub

	''' <summary>
	''' Arguments out of range return before any change, leaving the picture usable.
	''' </summary>
	<Fact>
	Public Sub OutOfRangeArgumentsChangeNothing()
		Dim Picture As Photo = MakePhoto(4, 4, Rgb(200, 100, 40))
		Picture.SetPixel(2, 2, Rgb(0, 0, 0))
		Dim Effect As New Effect(Picture)
		Effect.GaussianBlur(0)
		Effect.Mosaic(0, True)
		Effect.Posterize(255)
		Effect.MotionBlur(0, 0)
		AssertPixel(Picture, 1, 1, 200, 100, 40)
		AssertPixel(Picture, 2, 2, 0, 0, 0)
		Dim Adjust As New Adjust(Picture)
		Adjust.Invert()
		AssertPixel(Picture, 1, 1, 55, 155, 215)
	End Sub

	''' <summary>
	''' Samples spread from -Angle to +Angle, here from 90 down to -90 degrees, two of which meet
	''' the white pixel; with fewer than two samples every pixel keeps its value.
	''' </summary>
	<Fact>
	Public Sub RadialBlurTakesNegativeAndSmallAngles()
		Dim Picture As Photo = Dot(8, 7, 4)
		Dim Effect As New Effect(Picture)
		Effect.RadialBlur(-90, 1)
		AssertPixel(Picture, 4, 7, 11, 11, 11)

		Picture = Dot(8, 5, 5)
		Effect = New Effect(Picture)
		Effect.RadialBlur(0.3, 2)
		Effect.RadialBlur(1, 1)
		AssertPixel(Picture, 5, 5, 255, 255, 255)
		AssertPixel(Picture, 4, 5, 0, 0, 0)

		' From 10 down to -10 degrees in 20 samples, the last of which meets (7, 4).
		Picture = Dot(8, 7, 4)
		Effect = New Effect(Picture)
		Effect.RadialBlur(-10, 2)
		AssertPixel(Picture, 7, 5, 13, 13, 13)
	End Sub

End Class
