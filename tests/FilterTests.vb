''' <summary>
''' Filter: each call on a 5 x 4 grey picture whose columns 0 and 1 are 100 and columns 2 to 4 are
''' 150, with one 250 pixel at (4, 3). A 3 x 3 kernel at (1, 1) gives Koef * (100 * sum of all
''' weights + 50 * sum of the right column), Koef being 1 / sum, or 1 where the sum is 0.
''' </summary>
Public Class FilterTests

	''' <summary>
	''' Each row gives a call, the pixel read after it and the grey expected on all three channels.
	''' Minimal at (2, 1) reaches the 100 of column 1, and Maximal at (1, 1) reaches the 150 of
	''' column 2.
	''' </summary>
	<Theory>
	<InlineData("Average", 1, 1, 117)>
	<InlineData("Blur", 1, 1, 115)>
	<InlineData("Difference", 1, 1, 50)>
	<InlineData("HighPass", 1, 1, 50)>
	<InlineData("Isotropic", 1, 1, 171)>
	<InlineData("Laplas", 1, 1, 50)>
	<InlineData("LineDetection", 2, 1, 150)>
	<InlineData("LowPass", 1, 1, 115)>
	<InlineData("Maximal", 1, 1, 150)>
	<InlineData("Median", 4, 3, 150)>
	<InlineData("Minimal", 2, 1, 100)>
	<InlineData("MostMedian", 4, 3, 150)>
	<InlineData("Positional", 1, 1, 117)>
	<InlineData("Prewitt", 1, 1, 150)>
	<InlineData("Relief", 1, 1, 200)>
	<InlineData("Roberts", 1, 1, 50)>
	<InlineData("Sharpen", 1, 1, 94)>
	<InlineData("Sobel", 1, 1, 200)>
	Public Sub ChangesPixelsAsItsCodeSays(ByVal Name As String, ByVal X As Integer, ByVal Y As Integer, ByVal Grey As Integer)
		' Grey pixels carry the same value in each channel, so one number per case is enough to
		' check all three channels.
		Dim Picture As Photo = MakePhoto(5, 4, Rgb(150, 150, 150))
		For Row As Integer = 0 To 3
			Picture.SetPixel(0, Row, Rgb(100, 100, 100))
			Picture.SetPixel(1, Row, Rgb(100, 100, 100))
		Next
		' With clamped edges, the median window at corner (4, 3) repeats its samples. It holds
		' four 250s and five 150s, so Median gives 150.
		Picture.SetPixel(4, 3, Rgb(250, 250, 250))
		Dim Filter As New Filter(Picture)
		Select Case Name
			Case "Average" : Filter.Average(1)                                      ' 1050 / 9
			Case "Blur" : Filter.Blur(0)                                            ' centre 2
			Case "Difference" : Filter.Difference(Filter.DifferenceType.North)
			Case "HighPass" : Filter.HighPass(Filter.HighPassType.Medium)
			Case "Isotropic" : Filter.Isotropic(Filter.IsotropicType.Vertical)      ' 50 * 3.414
			Case "Laplas" : Filter.Laplas(Filter.LaplasType.High)
			Case "LineDetection" : Filter.LineDetection(Filter.LineDetectionType.Vertical)
			Case "LowPass" : Filter.LowPass(Filter.LowPassType.Medium)
			Case "Maximal" : Filter.Maximal(1)
			Case "Median" : Filter.Median(1)                                        ' edges clamped
			Case "Minimal" : Filter.Minimal(1)
			Case "MostMedian" : Filter.MostMedian(1)
			Case "Positional" : Filter.Positional(50, Filter.PositionalType.LowPassHigh, Filter.PositionalType.None)
			Case "Prewitt" : Filter.Prewitt(Filter.PrewittType.Vertical)
			Case "Relief" : Filter.Relief(Filter.ReliefType.West)
			Case "Roberts" : Filter.Roberts(Filter.RobertsType.Diagonal1)
			Case "Sharpen" : Filter.Sharpen(0)                                      ' (2400 - 150) / 24
			Case "Sobel" : Filter.Sobel(Filter.SobelType.Vertical)
		End Select
		' (1, 1), (2, 1) and (4, 3) all have X + Y off a multiple of 64, so the licence grid does
		' not hide the filter's result.
		AssertPixel(Picture, X, Y, Grey, Grey, Grey)
	End Sub

End Class
