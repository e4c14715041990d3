''' <summary>
''' Color (channels are fractions from 0 to 1, hue in degrees) and Histogram.
''' </summary>
Public Class ColorTests

	<Fact>
	Public Sub ConvertsBetweenRgbAndHls()
		' One Color object is reused below, and each CreateFrom or Convert call sets its values
		' again, so each group of asserts checks only the call just before it.
		Dim Model As New Color(New Photo())
		Model.CreateFromRGB(1, 0, 0)
		Assert.Equal(0, Model.Hue, 6)
		Assert.Equal(0.5, Model.Lightness, 6)
		Assert.Equal(1, Model.Saturation, 6)
		Assert.Equal(1, Model.Brightness, 6)
		' For pure red the intensity is 0.3 * 1 + 0.59 * 0 + 0.11 * 0 = 0.3, the same weights the
		' histogram test below uses on 0 to 255 values.
		Assert.Equal(0.3, Model.Intensity, 6)

		Model.CreateFromHLS(120, 0.5, 1)
		' The values are compared as a string, so they must be exact: hue 120 at lightness 0.5 and
		' saturation 1 gives 0, 1 and 0.
		Assert.Equal("0 1 0", Model.Red & " " & Model.Green & " " & Model.Blue)

		' 0 to 255 inputs are scaled to fractions.
		Model.CreateFromColor(System.Drawing.Color.FromArgb(255, 0, 0))
		Assert.Equal(1, Model.Red, 6)
		Assert.Equal(0.5, Model.Lightness, 6)
		Assert.Equal(1, Model.Saturation, 6)
		Model.CreateFromKnownColor(KnownColor.Blue)
		Assert.Equal(1, Model.Blue, 6)
		Assert.Equal(240, Model.Hue, 6)

		Dim Hue, Lightness, Saturation, Red, Green, Blue As Double
		' Worked: max 0.8 and min 0.2 give lightness 0.5, saturation 0.6 / 1.0 = 0.6, and hue 240
		' + 60 * (0.2 - 0.4) / 0.6 = 220 because blue is the largest channel.
		Color.ConvertToHLS(0.2, 0.4, 0.8, Hue, Lightness, Saturation)
		Assert.Equal(220, Hue, 6)
		Assert.Equal(0.5, Lightness, 6)
		Assert.Equal(0.6, Saturation, 6)
		Color.ConvertToRGB(Hue, Lightness, Saturation, Red, Green, Blue)
		Assert.Equal(0.2, Red, 6)
		Assert.Equal(0.4, Green, 6)
		Assert.Equal(0.8, Blue, 6)

		' A lighter colour takes the other saturation branch.
		Color.ConvertToHLS(0.9, 0.6, 0.7, Hue, Lightness, Saturation)
		' Max 0.9 and min 0.6 give lightness 0.75, above 0.5, so saturation is 0.3 / (2 - 1.5) =
		' 0.6.
		Assert.Equal(0.75, Lightness, 6)
		Assert.Equal(0.6, Saturation, 6)
		Color.ConvertToRGB(Hue, Lightness, Saturation, Red, Green, Blue)
		Assert.Equal(0.6, Green, 6)
	End Sub

	<Fact>
	Public Sub HistogramsCountEveryPixel()
		Dim Picture As Photo = MakePhoto(4, 3, Rgb(200, 100, 40))
		For Y As Integer = 0 To 2
			Picture.SetPixel(3, Y, Rgb(10, 20, 30))
		Next
		Dim Counts As New Histogram(Picture)

		' Column 3 of the 4 x 3 picture is overwritten, which leaves 9 pixels of 200, 100, 40 and
		' 3 of 10, 20, 30.
		Assert.Equal(9, Counts.Red()(200))
		Assert.Equal(3, Counts.Red()(10))
		Assert.Equal(9, Counts.Green()(100))
		Assert.Equal(3, Counts.Blue()(30))
		' Intensity 0.3 * 200 + 0.59 * 100 + 0.11 * 40 = 123.4; lightness (200 + 40) / 2 = 120.
		Assert.Equal(9, Counts.Intensity()(123))
		Assert.Equal(9, Counts.Lightness()(120))
		For Each Levels As Integer() In {Counts.Red(), Counts.Green(), Counts.Blue(), Counts.Intensity(), Counts.Lightness()}
			Assert.Equal(12, Levels.Sum())
		Next
		' Levels pools all three channels, so 12 pixels give 36 counts; level 40 comes from 9 blue
		' samples and level 20 from 3 green ones.
		Assert.Equal(36, Counts.Levels().Sum())
		Assert.Equal(9, Counts.Levels()(40))
		Assert.Equal(3, Counts.Levels()(20))
	End Sub

End Class
