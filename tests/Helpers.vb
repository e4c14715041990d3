''' <summary>
''' Small pictures and pixel checks shared by the tests. Every test runs unregistered, so pixels
''' where X + Y is a multiple of 64 read black and are left out of the checks.
''' </summary>
Friend Module Helpers

	Friend Function Rgb(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer) As System.Drawing.Color
		Return System.Drawing.Color.FromArgb(Red, Green, Blue)
	End Function

	Friend Function MakePhoto(ByVal Width As Integer, ByVal Height As Integer, ByVal Fill As System.Drawing.Color) As Photo
		Dim Photo As New Photo()
		Photo.CreateEmpty(Width, Height, Fill)
		Return Photo
	End Function

	Friend Function Text(ByVal Color As System.Drawing.Color) As String
		Return Color.R & "," & Color.G & "," & Color.B
	End Function

	Friend Sub AssertPixel(ByVal Photo As Photo, ByVal X As Integer, ByVal Y As Integer, ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer)
		Assert.Equal(Red & "," & Green & "," & Blue, Text(Photo.GetPixel(X, Y)))
	End Sub

	''' <summary>
	''' Counts the pixels in Area whose colour passes Test, leaving out the licence grid.
	''' </summary>
	Friend Function Count(ByVal Photo As Photo, ByVal Area As Rectangle, ByVal Test As Func(Of System.Drawing.Color, Boolean)) As Integer
		Dim Found As Integer = 0
		For Y As Integer = Area.Top To Area.Bottom - 1
			For X As Integer = Area.Left To Area.Right - 1
				If (X + Y) Mod 64 <> 0 AndAlso Test(Photo.GetPixel(X, Y)) Then Found += 1
			Next
		Next
		Return Found
	End Function

	Friend Function TempFile(ByVal Name As String) As String
		Dim Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "torbedor-tests-" & Name)
		If IO.File.Exists(Path) Then IO.File.Delete(Path)
		Return Path
	End Function

End Module
