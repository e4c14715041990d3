''' <summary>
''' Loads the picture named by the first argument, brightens it, frames it and saves it as a JPEG
''' to the second argument.
''' </summary>
Module Program

	Function Main(ByVal Args() As String) As Integer
		If Args.Length < 2 Then
			Console.WriteLine("usage: Example.exe input output.jpg")
			Return 2
		End If

		Dim Photo As New TorbeDor.Photo()
		Dim File As New TorbeDor.File(Photo)
		If Not File.LoadFrom(Args(0)) Then
			Console.WriteLine("cannot load " & Args(0))
			Return 1
		End If

		Dim Adjust As New TorbeDor.Adjust(Photo)
		Adjust.Brightness(30)
		Dim Draw As New TorbeDor.Draw(Photo)
		Draw.Borders(TorbeDor.Draw.BorderType.BrownMedium)

		If Not File.SaveAsJpeg(Args(1)) Then
			Console.WriteLine("cannot save " & Args(1))
			Return 1
		End If
		Console.WriteLine(Photo.Width & " x " & Photo.Height)
		Return 0
	End Function

End Module
