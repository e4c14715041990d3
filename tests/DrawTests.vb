Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Draw: shapes with a red pen and blue brush on grey, pictures, text and borders.
''' </summary>
Public Class DrawTests

	''' <summary>
	''' The bounds are loose so that partly covered edge pixels still count as red; Dark tests only
	''' the red channel, which is enough for black text on white.
	''' </summary>
	Private Shared ReadOnly Red As Func(Of System.Drawing.Color, Boolean) = Function(C) C.R > 200 And C.G < 60 And C.B < 60
	Private Shared ReadOnly Dark As Func(Of System.Drawing.Color, Boolean) = Function(C) C.R < 128

	<Theory>
	<InlineData("Arc")>
	<InlineData("Bezier")>
	<InlineData("Ellipse")>
	<InlineData("Line")>
	<InlineData("Path")>
	<InlineData("Polygon")>
	<InlineData("Polyline")>
	<InlineData("Rectangle")>
	<InlineData("ClosedSpline")>
	<InlineData("Spline")>
	Public Sub DrawsTheShapeIntoThePhoto(ByVal Name As String)
		' The background is grey, so the final check that (19, 1) is still grey shows that no
		' shape spilled into that corner.
		Dim Picture As Photo = MakePhoto(20, 20, Rgb(128, 128, 128))
		Dim Draw As New Draw(Picture)
		Draw.Pen = New Pen(System.Drawing.Color.Red)
		Draw.Brush = New SolidBrush(System.Drawing.Color.Blue)
		' Where the outline must pass, and a point the fill must cover (or Nothing).
		Dim Outline As Rectangle
		' Outline is a 3 x 3 window that the stroke must cross; Inside stays Nothing for open
		' shapes, which have no point to fill.
		Dim Inside As Point? = Nothing
		Select Case Name
			Case "Arc"
				' From 0 to 90 degrees: the lower right quarter only.
				Draw.Arc(New Rectangle(2, 2, 16, 16), 0, 90)
				Outline = New Rectangle(14, 14, 3, 3)
				Assert.Equal(0, Count(Picture, New Rectangle(0, 0, 20, 9), Red))
			Case "Bezier"
				' All four control points lie on y = 10, so the curve is a straight line through
				' the window at 9 to 11.
				Draw.Bezier(New Point(2, 10), New Point(6, 10), New Point(14, 10), New Point(18, 10))
				Outline = New Rectangle(9, 9, 3, 3)
			Case "Ellipse"
				' Only this case turns on antialiasing; the window at x 17 to 19 straddles the
				' right edge of the ellipse at x 18.
				Draw.SmoothMode = SmoothingMode.AntiAlias
				Draw.Ellipse(New Rectangle(2, 2, 16, 16))
				Outline = New Rectangle(17, 9, 3, 3)
				Inside = New Point(10, 10)
			Case "Line"
				Draw.Line(New Point(2, 5), New Point(18, 5))
				Outline = New Rectangle(9, 4, 3, 3)
			Case "Path"
				Dim Path As New GraphicsPath()
				Path.AddRectangle(New Rectangle(4, 4, 12, 12))
				Draw.Path(Path)
				Outline = New Rectangle(3, 9, 3, 3)
				Inside = New Point(10, 10)
			Case "Polygon"
				Draw.Polygon({New Point(2, 2), New Point(18, 2), New Point(10, 18)})
				Outline = New Rectangle(9, 1, 3, 3)
				' At y = 8 the triangle's sides lie at x 5 and x 15, so (10, 8) is well inside the
				' fill.
				Inside = New Point(10, 8)
			Case "Polyline"
				Draw.Polyline({New Point(2, 5), New Point(10, 5), New Point(10, 15)})
				Outline = New Rectangle(9, 11, 3, 3)
				' The second segment runs down x = 10 from y 5 to 15; the lower right block lies
				' off both segments.
				Assert.Equal(0, Count(Picture, New Rectangle(14, 10, 6, 10), Red))
			Case "Rectangle"
				Draw.Rectangle(New Rectangle(4, 4, 12, 12))
				Outline = New Rectangle(3, 9, 3, 3)
				Inside = New Point(10, 10)
			Case "ClosedSpline"
				Draw.ClosedSpline({New Point(2, 10), New Point(10, 2), New Point(18, 10), New Point(10, 18)})
				Outline = New Rectangle(9, 1, 3, 3)
				Inside = New Point(10, 10)
			Case "Spline"
				Draw.Spline({New Point(2, 10), New Point(10, 10), New Point(18, 10)})
				Outline = New Rectangle(9, 9, 3, 3)
		End Select
		Assert.True(Count(Picture, Outline, Red) > 0, Name & " leaves no red where its outline runs")
		' A pure blue Inside pixel shows that closed shapes are filled with the brush as well as
		' outlined.
		If Inside.HasValue Then AssertPixel(Picture, Inside.Value.X, Inside.Value.Y, 0, 0, 255)
		AssertPixel(Picture, 19, 1, 128, 128, 128)
	End Sub

	<Fact>
	Public Sub DrawsPicturesScaledIntoTheRectangle()
		Dim Picture As Photo = MakePhoto(20, 20, Rgb(128, 128, 128))
		Dim Draw As New Draw(Picture)
		Dim Image As New Bitmap(2, 2)
		For Each Point As Point In {New Point(0, 0), New Point(1, 0), New Point(0, 1), New Point(1, 1)}
			Image.SetPixel(Point.X, Point.Y, System.Drawing.Color.Red)
		Next
		' The 2 x 2 red bitmap is stretched over x 2 to 9, so (6, 6) is red and (12, 6) lies
		' outside it.
		Draw.Image(Image, New Rectangle(2, 2, 8, 8))
		AssertPixel(Picture, 6, 6, 255, 0, 0)
		AssertPixel(Picture, 12, 6, 128, 128, 128)

		' The blue photo covers 10 to 17 on both axes; (14, 6) lies above it and stays grey.
		Draw.Photo(MakePhoto(4, 4, Rgb(0, 0, 255)), New Rectangle(10, 10, 8, 8))
		AssertPixel(Picture, 14, 14, 0, 0, 255)
		AssertPixel(Picture, 14, 6, 128, 128, 128)
	End Sub

	<Fact>
	Public Sub DrawsTextAtThePointOrAlignedEdge()
		Dim Picture As Photo = MakePhoto(60, 40, Rgb(255, 255, 255))
		Dim Draw As New Draw(Picture)
		Draw.Brush = Brushes.Black
		Draw.Font = New Font(FontFamily.GenericSansSerif, 12, GraphicsUnit.Pixel)
		Draw.Text("W", New Point(30, 2))
		Assert.True(Count(Picture, New Rectangle(30, 2, 20, 16), Dark) > 0)
		Assert.Equal(0, Count(Picture, New Rectangle(0, 0, 30, 40), Dark))
		Assert.Equal(0, Count(Picture, New Rectangle(30, 20, 30, 20), Dark))

		Picture = MakePhoto(60, 40, Rgb(255, 255, 255))
		Draw = New Draw(Picture)
		Draw.Brush = Brushes.Black
		Draw.TextMode = System.Drawing.Text.TextRenderingHint.AntiAlias
		' The right-bottom alignment should leave ink only in the lower right 20 x 15 block, with
		' the left 40 columns and the upper right block still white.
		Draw.Annotation("W", Draw.AlignType.HorizontalRightBottom)
		Assert.True(Count(Picture, New Rectangle(40, 25, 20, 15), Dark) > 0)
		Assert.Equal(0, Count(Picture, New Rectangle(0, 0, 40, 40), Dark))
		Assert.Equal(0, Count(Picture, New Rectangle(40, 0, 20, 20), Dark))
	End Sub

	''' <summary>
	''' The 12 x 12 grayscale artwork adds 12 / 3 = 4 pixels a side; its corner cells go to the
	''' frame corners and its middle cells repeat along the edges.
	''' </summary>
	<Fact>
	Public Sub BordersGrowThePhotoByTheFrame()
		Dim Picture As Photo = MakePhoto(10, 10, Rgb(128, 128, 128))
		Dim Draw As New Draw(Picture)
		Draw.Borders(Draw.BorderType.GrayscaleMedium)
		' Worked: 10 + 2 * 4 = 18, and the old (0, 0) now sits at (4, 4).
		Assert.Equal("18 x 18", Picture.Width & " x " & Picture.Height)
		AssertPixel(Picture, 17, 0, 255, 255, 255)
		AssertPixel(Picture, 1, 0, 192, 192, 192)
		AssertPixel(Picture, 17, 17, 255, 255, 255)
		AssertPixel(Picture, 0, 17, 255, 255, 255)
		AssertPixel(Picture, 0, 5, 0, 0, 0)
		AssertPixel(Picture, 4, 4, 128, 128, 128)

		' Two pixels a side give 18 + 4 = 22; the old white frame corner (17, 0) moves to (19, 2).
		Draw.Borders(2, System.Drawing.Color.Blue, False)
		Assert.Equal("22 x 22", Picture.Width & " x " & Picture.Height)
		AssertPixel(Picture, 1, 9, 0, 0, 255)
		AssertPixel(Picture, 19, 2, 255, 255, 255)
		Draw.Borders(1, System.Drawing.Color.Blue, True)
		AssertPixel(Picture, 1, 9, 0, 0, 255)
		' The True form is expected to darken the outermost column to ControlPaint.Dark of blue;
		' the colours are compared through Text because Color.Equals also compares how a colour
		' was made.
		Assert.Equal(Text(ControlPaint.Dark(System.Drawing.Color.Blue)), Text(Picture.GetPixel(0, 9)))
	End Sub

End Class
