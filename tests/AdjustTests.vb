''' <summary>
''' Adjust: each call on a 4 x 4 picture whose column 0 is 10, 20, 30, columns 1 and 2 are
''' 200, 100, 40 and column 3 is 240, 240, 240; pixel (1, 1) is checked.
''' </summary>
Public Class AdjustTests

	Private Shared Function Sample() As Photo
		Dim Picture As Photo = MakePhoto(4, 4, Rgb(200, 100, 40))
		For Y As Integer = 0 To 3
			Picture.SetPixel(0, Y, Rgb(10, 20, 30))
			Picture.SetPixel(3, Y, Rgb(240, 240, 240))
		Next
		Return Picture
	End Function

	<Theory>
	<InlineData("Autocontrast", 211, 100, 32)>
	<InlineData("Autolevels", 211, 92, 11)>
	<InlineData("BalanceHLS", 255, 150, 87)>
	<InlineData("Blue", 200, 100, 50)>
	<InlineData("Brightness", 210, 110, 50)>
	<InlineData("Colorize", 100, 100, 0)>
	<InlineData("Contrast", 255, 78, 0)>
	<InlineData("Desaturate", 120, 120, 120)>
	<InlineData("Equalize", 255, 78, 13)>
	<InlineData("Gamma", 226, 160, 101)>
	<InlineData("Green", 200, 110, 40)>
	<InlineData("Hue", 40, 200, 100)>
	<InlineData("Intensity", 123, 123, 123)>
	<InlineData("Invert", 55, 155, 215)>
	<InlineData("Lightness", 227, 157, 115)>
	<InlineData("Red", 210, 100, 40)>
	<InlineData("Saturation", 240, 90, 0)>
	<InlineData("Temperature", 230, 105, 20)>
	Public Sub ChangesPixelsAsItsCodeSays(ByVal Name As String, ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer)
		Dim Picture As Photo = Sample()
		Dim Adjust As New Adjust(Picture)
		Select Case Name
			Case "Autocontrast" : Adjust.Autocontrast()     ' stretches 11 .. 239 over all channels
			Case "Autolevels" : Adjust.Autolevels()         ' stretches each channel on its own
			Case "BalanceHLS" : Adjust.BalanceHLS(0, 0.2, 0.5)
			Case "Blue" : Adjust.Blue(10)
			Case "Brightness" : Adjust.Brightness(10)
			Case "Colorize" : Adjust.Colorize(128, 255, 0)
			Case "Contrast" : Adjust.Contrast(2)            ' around the mean 5840 / 48
			Case "Desaturate" : Adjust.Desaturate()
			Case "Equalize" : Adjust.Equalize(1)
			Case "Gamma" : Adjust.Gamma(2)
			Case "Green" : Adjust.Green(10)
			Case "Hue" : Adjust.Hue(120)
			Case "Intensity" : Adjust.Intensity()
			Case "Invert" : Adjust.Invert()
			Case "Lightness" : Adjust.Lightness(0.2)
			Case "Red" : Adjust.Red(10)
			Case "Saturation" : Adjust.Saturation(0.5)
			Case "Temperature" : Adjust.Temperature(100)
		End Select
		AssertPixel(Picture, 1, 1, Red, Green, Blue)
	End Sub

	''' <summary>
	''' Autocontrast ignores 5 percent of the samples (three a pixel) at each end: 6 black pixels of
	''' 100 give 18 of 300 samples, more than 15, so black stays the low end and 128 becomes white.
	''' </summary>
	<Fact>
	Public Sub AutocontrastTrimsFivePercentOfTheSamples()
		Dim Picture As Photo = MakePhoto(10, 10, Rgb(128, 128, 128))
		For X As Integer = 1 To 6
			Picture.SetPixel(X, 0, Rgb(0, 0, 0))
		Next
		Dim Adjust As New Adjust(Picture)
		Adjust.Autocontrast()
		AssertPixel(Picture, 5, 5, 255, 255, 255)
		AssertPixel(Picture, 2, 0, 0, 0, 0)
	End Sub

End Class
