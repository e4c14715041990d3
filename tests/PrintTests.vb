Imports System.Drawing.Printing

''' <summary>
''' Print, on the default queue (a CUPS queue made by cups-pdf) through a PreviewPrintController, so
''' the page comes back as a picture.
''' </summary>
Public Class PrintTests

	<Fact>
	Public Sub PrintsThePhotoScaledToFitAndCentred()
		Dim Picture As Photo = MakePhoto(100, 50, Rgb(200, 100, 50))
		Dim Controller As New PreviewPrintController()
		Dim Document As New PrintDocument()
		Document.PrintController = Controller
		Dim Printer As New Print(Picture)
		Printer.PrintDocument = Document
		Printer.Resolution = 2000
		Assert.Equal(1440, Printer.Resolution)
		Printer.Resolution = 96
		Printer.Start()

		Dim Pages As PreviewPageInfo() = Controller.GetPreviewPageInfo()
		Assert.Single(Pages)
		Dim Page As New Bitmap(Pages(0).Image)
		' The photo is twice as wide as high, so it spans the page's width and half of it in height,
		' centred from a quarter to three quarters of the width down.
		Dim Middle As Integer = Page.Height \ 2
		Dim Half As Integer = Page.Width \ 4
		For Each Point As Point In {New Point(Page.Width \ 2, Middle), New Point(10, Middle), New Point(Page.Width - 10, Middle),
									New Point(Page.Width \ 2, Middle - Half + 10), New Point(Page.Width \ 2, Middle + Half - 10)}
			Assert.Equal("200,100,50", Text(Page.GetPixel(Point.X, Point.Y)))
		Next
		For Each Point As Point In {New Point(Page.Width \ 2, Middle - Half - 10), New Point(Page.Width \ 2, Middle + Half + 10)}
			Assert.Equal("255,255,255", Text(Page.GetPixel(Point.X, Point.Y)))
		Next
	End Sub

End Class
