Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' View, a 200 x 160 control showing a 100 x 80 photo whose left half is red and right half blue.
''' </summary>
Public Class ViewTests

	''' <summary>
	''' The control is exactly twice the photo's size in each direction. The red rectangle, bounded
	''' by 49 and 79, covers the left half.
	''' </summary>
	Private Shared Function MakeView() As View
		Dim Picture As Photo = MakePhoto(100, 80, Rgb(0, 0, 255))
		Dim Draw As New Draw(Picture)
		Draw.Brush = Brushes.Red
		Draw.Pen = Pens.Red
		Draw.Rectangle(New Rectangle(0, 0, 49, 79))
		Dim Control As New View()
		Control.Size = New Size(200, 160)
		Control.SetPhoto(Picture)
		Return Control
	End Function

	''' <summary>
	''' Each call renders the control into a new bitmap of the control's size and reads a single
	''' pixel from it.
	''' </summary>
	Private Shared Function Shown(ByVal Control As View, ByVal X As Integer, ByVal Y As Integer) As String
		Dim Bitmap As New Bitmap(Control.Width, Control.Height)
		Control.DrawToBitmap(Bitmap, New Rectangle(0, 0, Control.Width, Control.Height))
		Return Text(Bitmap.GetPixel(X, Y))
	End Function

	<Fact>
	Public Sub ShowsAndZoomsThePhoto()
		Dim Control As View = MakeView()
		' 200 / 100 and 160 / 80 are both 2, and the centre is the photo's middle. Control x 40
		' shows bitmap x 20, which is red; control x 160 shows bitmap x 80, which is blue.
		Control.ZoomToFit()
		Assert.Equal(2, Control.Zoom, 6)
		Assert.Equal(50, Control.CenterX, 6)
		Assert.Equal(40, Control.CenterY, 6)
		Assert.Equal("255,0,0", Shown(Control, 40, 80))
		Assert.Equal("0,0,255", Shown(Control, 160, 80))

		' Bitmap rectangle (60, 20, 20, 20): zoom min(200 / 20, 160 / 20) = 8, centre (70, 30).
		Control.ZoomToRect(New Rectangle(60, 20, 20, 20))
		Assert.Equal(8, Control.Zoom, 6)
		Assert.Equal(70, Control.CenterX, 6)
		' At zoom 8 around x 70 the view spans bitmap x 57.5 to 82.5. Control x 10 falls at about
		' 58.75, which is blue.
		Assert.Equal("0,0,255", Shown(Control, 10, 80))

		Control.CenterX = 50
		' Centred at 50, the view spans 37.5 to 62.5, so control x 10 is near 38.75 (red) and
		' control x 190 is near 61.25 (blue).
		Assert.Equal("255,0,0", Shown(Control, 10, 80))
		Assert.Equal("0,0,255", Shown(Control, 190, 80))

		' The photo already fits at 1:1, so zoom becomes 1. ZoomIn steps it to 1.5, and ZoomOut
		' steps it back.
		Control.ShrinkToFit()
		Assert.Equal(1, Control.Zoom, 6)
		Control.ZoomIn()
		Assert.Equal(1.5, Control.Zoom, 6)
		Control.ZoomOut()
		Assert.Equal(1, Control.Zoom, 6)
		' Setting Zoom while Autorefresh is off leaves Autorefresh off.
		Control.Autorefresh = False
		Control.Zoom = 4
		Assert.False(Control.Autorefresh)
		Assert.Equal(4, Control.Zoom, 6)
	End Sub

	''' <summary>
	''' A zoom that would show fewer than 2 or more than 32000 bitmap pixels across is ignored, and
	''' so are steps past those limits.
	''' </summary>
	<Fact>
	Public Sub ZoomStaysWithinTheViewLimits()
		Dim Control As View = MakeView()
		' 160 / 80 = 2 pixels high is the least; 200 / 0.007 = 28571 wide is within 32000.
		Control.Zoom = 80
		' 160 / 81 is under 2 bitmap pixels high, so this zoom is ignored.
		Control.Zoom = 81
		Assert.Equal(80, Control.Zoom, 6)
		Control.ZoomIn()
		Assert.Equal(80, Control.Zoom, 6)
		Control.Zoom = 0.007
		' 200 / 0.006 is about 33333 pixels wide, above 32000, so this zoom is ignored.
		Control.Zoom = 0.006
		Assert.Equal(0.007, Control.Zoom, 6)
		Control.ZoomOut()
		Assert.Equal(0.007, Control.Zoom, 6)
		' The 1-pixel width is under the least of 2, so the rectangle is ignored and zoom stays
		' 0.007.
		Control.ZoomToRect(New Rectangle(0, 0, 1, 50))
		Assert.Equal(0.007, Control.Zoom, 6)
	End Sub

	Private Shared Sub Mouse(ByVal Control As View, ByVal Method As String, ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
		' Reflection calls the control's non-public mouse handlers directly, with one click and no
		' wheel delta, so no window or message loop is needed.
		GetType(Control).GetMethod(Method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Control, {New MouseEventArgs(Button, 1, X, Y, 0)})
	End Sub

	''' <summary>
	''' After ZoomToFit (zoom 2, view from 0, 0) control points map to half their coordinates.
	''' Two-point shapes end on release; multi-point shapes end on a right-button press.
	''' </summary>
	<Theory>
	<InlineData(View.TrackType.Point, "Point 20,30")>
	<InlineData(View.TrackType.Line, "Line 20,30 50,60")>
	<InlineData(View.TrackType.Ellipse, "Ellipse 20,30 30x30")>
	<InlineData(View.TrackType.Rectangle, "Rectangle 20,30 30x30")>
	<InlineData(View.TrackType.Polyline, "Polyline 20,30 50,60 5,10")>
	<InlineData(View.TrackType.Polygon, "Polygon 20,30 50,60 5,10")>
	<InlineData(View.TrackType.Spline, "Spline 20,30 50,60 5,10")>
	<InlineData(View.TrackType.ClosedSpline, "ClosedSpline 20,30 50,60 5,10")>
	Public Sub ReportsTrackedShapesInBitmapCoordinates(ByVal Track As View.TrackType, ByVal Expected As String)
		' At zoom 2, control points (40, 60), (100, 120) and (10, 20) become bitmap points (20,
		' 30), (50, 60) and (5, 10). The ellipse and rectangle sizes are 50 - 20 and 60 - 30.
		Dim Control As View = MakeView()
		Control.ZoomToFit()
		Control.Tracking = Track
		Dim Reported As String = ""
		Dim Points As Func(Of Point(), String) = Function(List) String.Join(" ", List.Select(Function(P) P.X & "," & P.Y))
		AddHandler Control.OnTrackPoint, Sub(P) Reported = "Point " & P.X & "," & P.Y
		AddHandler Control.OnTrackLine, Sub(P1, P2) Reported = "Line " & P1.X & "," & P1.Y & " " & P2.X & "," & P2.Y
		AddHandler Control.OnTrackEllipse, Sub(R) Reported = "Ellipse " & R.X & "," & R.Y & " " & R.Width & "x" & R.Height
		AddHandler Control.OnTrackRectangle, Sub(R) Reported = "Rectangle " & R.X & "," & R.Y & " " & R.Width & "x" & R.Height
		AddHandler Control.OnTrackPolyline, Sub(List) Reported = "Polyline " & Points(List)
		AddHandler Control.OnTrackPolygon, Sub(List) Reported = "Polygon " & Points(List)
		AddHandler Control.OnTrackSpline, Sub(List) Reported = "Spline " & Points(List)
		AddHandler Control.OnTrackClosedSpline, Sub(List) Reported = "ClosedSpline " & Points(List)

		Mouse(Control, "OnMouseDown", MouseButtons.Left, 40, 60)
		Mouse(Control, "OnMouseMove", MouseButtons.Left, 100, 120)
		' The comparison relies on Polygon, Spline and ClosedSpline coming after Polyline in
		' View.TrackType.
		If Track >= View.TrackType.Polyline Then
			Mouse(Control, "OnMouseDown", MouseButtons.Left, 100, 120)
			' A move with no button pressed, then a right press at the same point, ends the shape
			' with (5, 10) as its last point.
			Mouse(Control, "OnMouseMove", MouseButtons.None, 10, 20)
			Mouse(Control, "OnMouseDown", MouseButtons.Right, 10, 20)
		Else
			Mouse(Control, "OnMouseUp", MouseButtons.Left, 100, 120)
		End If
		Assert.Equal(Expected, Reported)
	End Sub

	''' <summary>
	''' Points of an unfinished polyline are dropped when the mode changes, so a press in Point
	''' mode reports at once.
	''' </summary>
	<Fact>
	Public Sub ChangingTheModeStartsANewShape()
		Dim Control As View = MakeView()
		Control.ZoomToFit()
		Dim Reported As String = ""
		AddHandler Control.OnTrackPoint, Sub(P) Reported = P.X & "," & P.Y
		Control.Tracking = View.TrackType.Polyline
		Mouse(Control, "OnMouseDown", MouseButtons.Left, 40, 60)
		' Switching to Point mode drops the polyline point taken at (40, 60). The press at control
		' (100, 120) then reports bitmap point (50, 60) at once.
		Control.Tracking = View.TrackType.Point
		Mouse(Control, "OnMouseDown", MouseButtons.Left, 100, 120)
		Assert.Equal("50,60", Reported)
	End Sub

End Class
