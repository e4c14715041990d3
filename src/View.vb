' Displays a bitmap taken from a Photo at an adjustable zoom and center, and lets the user draw
' shapes over it with the mouse. The mouse handlers collect screen points in m_TrackPoints,
' UpdatePreview paints the bitmap and a rubber-band outline of those points, and when a shape is
' finished GetTrackPoints maps the points into bitmap coordinates and empties the list before an
' OnTrack event is raised. Painting and mapping clamp the visible width and height to between 2
' and 32000 bitmap pixels, and Zoom, ZoomIn and ZoomOut refuse zooms outside that range. Repaints
' go through InvalidateEx so Autorefresh can hold them back.
Imports System.Drawing.Drawing2D


Public NotInheritable Class View : Inherits Control

#Region " Members "

	''' <summary>
	'''   Bitmap.
	''' </summary>
	Private m_Bitmap As System.Drawing.Bitmap = Nothing

	''' <summary>
	'''   Zoom factor.
	''' </summary>
	Private m_Zoom As Double = 1.0
	''' <summary>
	'''   Center X coordinate.
	''' </summary>
	Private m_CenterX As Double = 0.0
	''' <summary>
	'''   Center Y coordinate.
	''' </summary>
	Private m_CenterY As Double = 0.0

	''' <summary>
	'''   Control automatically repainted when dirty.
	''' </summary>
	Private m_Autorefresh As Boolean = True

	'''<summary>
	'''  Track mode.
	'''</summary>
	Public Enum TrackType
		''' <summary>
		''' Point fires on the press; Line, Ellipse and Rectangle finish on release; Polyline,
		''' Polygon, Spline and ClosedSpline gain a vertex on each press that is not a right press
		''' and finish on a right press.
		''' </summary>
		None = 0
		Point = 1
		Line = 2
		Ellipse = 3
		Rectangle = 4
		Polyline = 5
		Polygon = 6
		Spline = 7
		ClosedSpline = 8
	End Enum
	''' <summary>
	'''  Track mode.
	'''</summary>
	Private m_Track As TrackType = TrackType.None

	''' <summary>
	'''  Track point history.
	'''</summary>
	Private m_TrackPoints As New System.Collections.ArrayList()

#End Region ' Members

#Region " Constructor "

	Public Sub New()

		' Setup control.
		Name = "View"
		' The styles below paint everything in the paint handler into a back buffer, so the rubber
		' band, which is redrawn on every mouse move, does not flicker; ResizeRedraw is needed
		' because the visible area depends on Width and Height.
		Size = New Size(200, 200)
		' Setup painting styles.
		SetStyle(ControlStyles.AllPaintingInWmPaint, True)
		SetStyle(ControlStyles.DoubleBuffer, True)
		SetStyle(ControlStyles.UserPaint, True)
		SetStyle(ControlStyles.ResizeRedraw, True)

	End Sub

#End Region ' Constructor

#Region " Refresh "

	Private Sub InvalidateEx(Optional ByVal Update As Boolean = False)
		' Without Update the repaint is skipped while Autorefresh is off; none of this class's
		' calls pass True.
		If ((Not m_Autorefresh) And (Not Update)) Then Return
		Invalidate()
	End Sub

#End Region ' Refresh

#Region " Preview "

	Private Sub UpdatePreview(ByVal Graphics As Graphics)

		' Create resources for drawing.
		Dim Brush As New SolidBrush(Me.BackColor)
		Dim Pen As New Pen(Me.ForeColor)

		' Clear background.
		Graphics.FillRectangle(Brush, 0, 0, Width, Height)

		' Draw image.
		If (IsValid()) Then

			' Compute view.
			Dim ViewWidth As Double = Width / Math.Max(0.0001, Me.m_Zoom)
			Dim ViewHeight As Double = Height / Math.Max(0.0001, Me.m_Zoom)
			' Bounds match those enforced by the zoom setters, so a control resized after zooming
			' still yields a usable source rectangle.
			If (ViewWidth < 2.0) Then ViewWidth = 2.0
			If (ViewHeight < 2.0) Then ViewHeight = 2.0
			If (ViewWidth > 32000.0) Then ViewWidth = 32000.0
			If (ViewHeight > 32000.0) Then ViewHeight = 32000.0
			' The visible bitmap area is centered on CenterX and CenterY. Example: Width 400, Zoom
			' 2 and CenterX 100 give ViewWidth 200, left 0 and right 200, so each bitmap pixel
			' covers two screen pixels.
			Dim ViewLeft As Double = Me.m_CenterX - (0.5 * ViewWidth)
			Dim ViewTop As Double = Me.m_CenterY - (0.5 * ViewHeight)
			Dim ViewRight As Double = Me.m_CenterX + (0.5 * ViewWidth)
			Dim ViewBottom As Double = Me.m_CenterY + (0.5 * ViewHeight)
			Dim SrcRectangle As RectangleF = New RectangleF(ViewLeft, ViewTop, ViewRight - ViewLeft, ViewBottom - ViewTop)
			Dim DestRectangle As RectangleF = New RectangleF(0, 0, Me.Width, Me.Height)
			Graphics.DrawImage(m_Bitmap, DestRectangle, SrcRectangle, GraphicsUnit.Pixel)

		End If

		' Track points are still in screen coordinates here, so the outline is drawn directly over
		' the control without mapping.
		If ((m_Track = TrackType.Ellipse) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoint1 As Point = CType(m_TrackPoints(0), Point)
			Dim TrackPoint2 As Point = CType(m_TrackPoints(1), Point)
			Dim Left As Integer = Math.Min(TrackPoint1.X, TrackPoint2.X)
			Dim Top As Integer = Math.Min(TrackPoint1.Y, TrackPoint2.Y)
			Dim Right As Integer = Math.Max(TrackPoint1.X, TrackPoint2.X)
			Dim Bottom As Integer = Math.Max(TrackPoint1.Y, TrackPoint2.Y)

			Graphics.DrawEllipse(Pen, Left, Top, Right - Left, Bottom - Top)

		ElseIf ((m_Track = TrackType.Line) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoint1 As Point = CType(m_TrackPoints(0), Point)
			Dim TrackPoint2 As Point = CType(m_TrackPoints(1), Point)

			Graphics.DrawLine(Pen, TrackPoint1, TrackPoint2)

		ElseIf ((m_Track = TrackType.Polygon) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoints(m_TrackPoints.Count - 1) As Point
			m_TrackPoints.CopyTo(TrackPoints)

			' DrawPolygon needs at least three points, so two points are drawn as an open segment.
			If (m_TrackPoints.Count < 3) Then
				Graphics.DrawLines(Pen, TrackPoints)
			Else
				Graphics.DrawPolygon(Pen, TrackPoints)
			End If

		ElseIf ((m_Track = TrackType.Polyline) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoints(m_TrackPoints.Count - 1) As Point
			m_TrackPoints.CopyTo(TrackPoints)

			Graphics.DrawLines(Pen, TrackPoints)

		ElseIf ((m_Track = TrackType.Rectangle) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoint1 As Point = CType(m_TrackPoints(0), Point)
			Dim TrackPoint2 As Point = CType(m_TrackPoints(1), Point)
			Dim Left As Integer = Math.Min(TrackPoint1.X, TrackPoint2.X)
			Dim Top As Integer = Math.Min(TrackPoint1.Y, TrackPoint2.Y)
			Dim Right As Integer = Math.Max(TrackPoint1.X, TrackPoint2.X)
			Dim Bottom As Integer = Math.Max(TrackPoint1.Y, TrackPoint2.Y)

			Graphics.DrawRectangle(Pen, Left, Top, Right - Left, Bottom - Top)

		ElseIf ((m_Track = TrackType.Spline) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoints(m_TrackPoints.Count - 1) As Point
			m_TrackPoints.CopyTo(TrackPoints)

			Graphics.DrawCurve(Pen, TrackPoints)

		ElseIf ((m_Track = TrackType.ClosedSpline) And (m_TrackPoints.Count > 1)) Then

			Dim TrackPoints(m_TrackPoints.Count - 1) As Point
			m_TrackPoints.CopyTo(TrackPoints)

			' DrawClosedCurve likewise needs three points; two are drawn as an open curve.
			If (m_TrackPoints.Count < 3) Then
				Graphics.DrawCurve(Pen, TrackPoints)
			Else
				Graphics.DrawClosedCurve(Pen, TrackPoints)
			End If

		End If

		' The brush and pen are created on each paint and released here.
		Brush.Dispose()
		Pen.Dispose()

	End Sub

#End Region ' Preview

#Region " Paint "

	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		MyBase.OnPaint(e)
		Me.UpdatePreview(e.Graphics)
	End Sub

#End Region ' Paint

#Region " Tracking "

	Public Event OnTrackPolygon(ByVal Points() As Point)
	Public Event OnTrackClosedSpline(ByVal Points() As Point)
	Public Event OnTrackSpline(ByVal Points() As Point)
	Public Event OnTrackRectangle(ByVal Rectangle As Rectangle)
	Public Event OnTrackPolyline(ByVal Points() As Point)
	Public Event OnTrackPoint(ByVal Point As Point)
	Public Event OnTrackLine(ByVal Point1 As Point, ByVal Point2 As Point)
	Public Event OnTrackEllipse(ByVal Rectangle As Rectangle)

	''' <summary>
	''' Maps the collected screen points to bitmap coordinates using the same clamped view rectangle
	''' as UpdatePreview, then clears the list, so each finished shape starts the next one empty.
	''' </summary>
	Private Function GetTrackPoints() As Point()

		Dim TrackPoints(m_TrackPoints.Count - 1) As Point

		Dim ViewWidth As Double = Width / Math.Max(0.0001, Me.m_Zoom)
		Dim ViewHeight As Double = Height / Math.Max(0.0001, Me.m_Zoom)
		If (ViewWidth < 2.0) Then ViewWidth = 2.0
		If (ViewHeight < 2.0) Then ViewHeight = 2.0
		If (ViewWidth > 32000.0) Then ViewWidth = 32000.0
		If (ViewHeight > 32000.0) Then ViewHeight = 32000.0
		Dim ViewLeft As Double = Me.m_CenterX - (0.5 * ViewWidth)
		Dim ViewTop As Double = Me.m_CenterY - (0.5 * ViewHeight)
		Dim ViewRight As Double = Me.m_CenterX + (0.5 * ViewWidth)
		Dim ViewBottom As Double = Me.m_CenterY + (0.5 * ViewHeight)

		For Count As Integer = 0 To TrackPoints.Length - 1
			Dim x As Integer
			Dim y As Integer
			If Me.IsValid Then
				' Example: Width 400, Zoom 2, CenterX 100 give ViewLeft 0 and ViewRight 200; a
				' mouse X of 300 maps to 0 + 200 * 300 / 400 = 150. CInt rounds halves to the even
				' integer.
				x = CInt(ViewLeft + ((ViewRight - ViewLeft) * CType(m_TrackPoints(Count), Point).X / Width))
				y = CInt(ViewTop + ((ViewBottom - ViewTop) * CType(m_TrackPoints(Count), Point).Y / Height))
			Else
				' Without a bitmap there is no view to map through, so screen coordinates are
				' passed on as they are.
				x = CType(m_TrackPoints(Count), Point).X
				y = CType(m_TrackPoints(Count), Point).Y
			End If

			TrackPoints(Count) = New Point(x, y)
		Next Count

		m_TrackPoints.Clear()
		Return TrackPoints

	End Function

	Private Sub TrackPoint()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		' Index 0 always exists here because the first press stores the point twice.
		RaiseEvent OnTrackPoint(TrackPoints(0))
	End Sub

	Private Sub TrackEllipse()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		' Corners are normalized so the rectangle has non-negative size whichever direction the
		' user dragged.
		Dim Left As Integer = Math.Min(TrackPoints(0).X, TrackPoints(1).X)
		Dim Top As Integer = Math.Min(TrackPoints(0).Y, TrackPoints(1).Y)
		Dim Right As Integer = Math.Max(TrackPoints(0).X, TrackPoints(1).X)
		Dim Bottom As Integer = Math.Max(TrackPoints(0).Y, TrackPoints(1).Y)
		RaiseEvent OnTrackEllipse(New Rectangle(Left, Top, Right - Left, Bottom - Top))
	End Sub

	Private Sub TrackLine()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		RaiseEvent OnTrackLine(TrackPoints(0), TrackPoints(1))
	End Sub

	Private Sub TrackPolygon()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		RaiseEvent OnTrackPolygon(TrackPoints)
	End Sub

	Private Sub TrackPolyline()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		RaiseEvent OnTrackPolyline(TrackPoints)
	End Sub

	Private Sub TrackRectangle()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		Dim Left As Integer = Math.Min(TrackPoints(0).X, TrackPoints(1).X)
		Dim Top As Integer = Math.Min(TrackPoints(0).Y, TrackPoints(1).Y)
		Dim Right As Integer = Math.Max(TrackPoints(0).X, TrackPoints(1).X)
		Dim Bottom As Integer = Math.Max(TrackPoints(0).Y, TrackPoints(1).Y)
		RaiseEvent OnTrackRectangle(New Rectangle(Left, Top, Right - Left, Bottom - Top))
	End Sub

	Private Sub TrackSpline()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		RaiseEvent OnTrackSpline(TrackPoints)
	End Sub

	Private Sub TrackClosedSpline()
		Dim TrackPoints() As Point = Me.GetTrackPoints()
		RaiseEvent OnTrackClosedSpline(TrackPoints)
	End Sub

	Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
		If Me.IsValid() = False Then Return
		If Me.m_Track = TrackType.None Then Return

		' Add first track point.
		Dim CurrentPoint As New Point(e.X, e.Y)
		' The first press stores the point twice: index 0 is the fixed anchor and the last entry
		' is the moving end that OnMouseMove updates. Point mode reports at once and
		' GetTrackPoints empties the list.
		If (m_TrackPoints.Count < 1) Then
			m_TrackPoints.Add(CurrentPoint)
			m_TrackPoints.Add(CurrentPoint)
			If (m_Track = TrackType.Point) Then TrackPoint()
		ElseIf ((m_Track = TrackType.Polygon) And (e.Button = MouseButtons.Right)) Then
			' A right press finishes a multi-point shape; the moving end, already placed by
			' OnMouseMove, is included as the last vertex.
			TrackPolygon()
		ElseIf ((m_Track = TrackType.Polyline) And (e.Button = MouseButtons.Right)) Then
			TrackPolyline()
		ElseIf ((m_Track = TrackType.Spline) And (e.Button = MouseButtons.Right)) Then
			TrackSpline()
		ElseIf ((m_Track = TrackType.ClosedSpline) And (e.Button = MouseButtons.Right)) Then
			TrackClosedSpline()
		Else
			' Any other press fixes the moving end at the press position and appends a new moving
			' end. Example for Polygon: press at A gives [A, A], move to B gives [A, B], press at
			' B gives [A, B, B].
			m_TrackPoints(m_TrackPoints.Count - 1) = CurrentPoint
			m_TrackPoints.Add(CurrentPoint)
		End If

		InvalidateEx()

	End Sub

	Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
		If Me.IsValid() = False Then Return
		' Moves only matter once a shape has been started by a press.
		If ((Me.m_Track = TrackType.None) Or (m_TrackPoints.Count < 1)) Then Return

		' Update last track point.
		Dim TrackPoint As New Point(e.X, e.Y)
		m_TrackPoints(m_TrackPoints.Count - 1) = TrackPoint

		InvalidateEx()

	End Sub

	Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
		If Me.IsValid() = False Then Return
		If Me.m_Track = TrackType.None Then Return

		' Only two-point shapes finish on release; multi-point shapes keep their points, and in
		' Point mode the list is already empty.
		If (m_TrackPoints.Count > 1) Then
			If (m_Track = TrackType.Ellipse) Then
				TrackEllipse()
			ElseIf (m_Track = TrackType.Line) Then
				TrackLine()
			ElseIf (m_Track = TrackType.Rectangle) Then
				TrackRectangle()
			End If
		End If

		InvalidateEx()

	End Sub

#End Region ' Tracking

#Region " Properties "

	Public Property Zoom() As Double
		Get
			Return m_Zoom
		End Get
		Set(ByVal Value As Double)
			' A zoom whose view would fall outside 2 to 32000 bitmap pixels is ignored rather than
			' clamped. Example: Width 400 and Value 300 give 1.33, so the old zoom stays. The
			' check uses the current control size only.
			Dim ViewWidth As Double = Width / Math.Max(0.0001, Value)
			Dim ViewHeight As Double = Height / Math.Max(0.0001, Value)
			If ((ViewWidth >= 2.0) And (ViewHeight >= 2.0) And (ViewWidth <= 32000.0) And (ViewHeight <= 32000.0)) Then
				m_Zoom = Value
				InvalidateEx()
			End If
		End Set
	End Property

	Public Property CenterX() As Double
		Get
			Return m_CenterX
		End Get
		Set(ByVal Value As Double)
			m_CenterX = Value
			InvalidateEx()
		End Set
	End Property

	Public Property CenterY() As Double
		Get
			Return m_CenterY
		End Get
		Set(ByVal Value As Double)
			m_CenterY = Value
			InvalidateEx()
		End Set
	End Property

	''' <summary>
	''' Changing the mode drops the points collected so far, so the next press starts a new shape.
	''' </summary>
	Public Property Tracking() As TrackType
		Get
			Return m_Track
		End Get
		Set(ByVal Value As TrackType)
			' No repaint is requested here, so an outline in progress stays on screen until the
			' next paint.
			m_Track = Value
			m_TrackPoints.Clear()
		End Set
	End Property

	Public Property Autorefresh() As Boolean
		Get
			Return m_Autorefresh
		End Get
		Set(ByVal Value As Boolean)
			m_Autorefresh = Value
			' Turning Autorefresh on repaints at once; turning it off makes this call do nothing.
			InvalidateEx()
		End Set
	End Property

#End Region ' Properties

#Region " Methods "

	''' <summary>
	'''    Sets photo.
	''' </summary>
	''' <param name="Photo">New photo.</param>
	Public Sub SetPhoto(ByRef Photo As Photo)
		' An invalid photo leaves the previous bitmap in place. Zoom and center are not reset, so
		' ZoomToFit or ShrinkToFit is needed to frame a new photo.
		If (Photo.IsValid() = False) Then Return
		m_Bitmap = Photo.GetBitmap()
		InvalidateEx()
	End Sub

	''' <summary>
	'''	   Returns whether bitmap is valid.
	''' </summary>
	Public Function IsValid() As Boolean
		If (Not m_Bitmap Is Nothing) Then
			' A bitmap with zero width or height counts as invalid, so painting and tracking treat
			' it like no bitmap at all.
			If ((m_Bitmap.Width > 0) And (m_Bitmap.Height > 0)) Then Return True
		End If
		Return False
	End Function

	''' <summary>
	'''   Zooms in.
	''' </summary>
	Public Sub ZoomIn()
		If (Me.IsValid() = False) Then Return
		' Each step multiplies the zoom by 1.5, and ZoomOut multiplies by 2/3, so one of each
		' returns to the starting zoom; a step that would leave the 2 to 32000 range is dropped.
		Dim Factor As Double = 3.0 / 2.0
		Dim ViewWidth As Double = Width / Math.Max(0.0001, m_Zoom * Factor)
		Dim ViewHeight As Double = Height / Math.Max(0.0001, m_Zoom * Factor)
		If ((ViewWidth >= 2.0) And (ViewHeight >= 2.0) And (ViewWidth <= 32000.0) And (ViewHeight <= 32000.0)) Then
			m_Zoom *= Factor
			InvalidateEx()
		End If
	End Sub

	''' <summary>
	'''   Zooms out.
	''' </summary>
	Public Sub ZoomOut()
		If (Me.IsValid() = False) Then Return
		Dim Factor As Double = 2.0 / 3.0
		Dim ViewWidth As Double = Width / Math.Max(0.0001, m_Zoom * Factor)
		Dim ViewHeight As Double = Height / Math.Max(0.0001, m_Zoom * Factor)
		If ((ViewWidth >= 2.0) And (ViewHeight >= 2.0) And (ViewWidth <= 32000.0) And (ViewHeight <= 32000.0)) Then
			m_Zoom *= Factor
			InvalidateEx()
		End If
		' A repaint is requested even when the zoom was not changed.
		InvalidateEx()
	End Sub

	''' <summary>
	'''    Zooms to fit.
	''' </summary>
	Public Sub ZoomToFit()
		If (Me.IsValid() = False) Then Return
		' Picks the larger zoom at which the whole bitmap still fits. Example: a 400x300 control
		' and an 800x400 bitmap give Min(0.5, 0.75) = 0.5, centered at (400, 200). This path does
		' not apply the range check used by Zoom.
		m_Zoom = Math.Min(Me.Width / m_Bitmap.Width, Me.Height / m_Bitmap.Height)
		m_CenterX = 0.5 * (m_Bitmap.Width)
		m_CenterY = 0.5 * (m_Bitmap.Height)
		InvalidateEx()
	End Sub

	Public Sub ZoomToRect(ByVal Rectangle As Rectangle)
		If (Me.IsValid() = False) Then Return
		' The rectangle is in bitmap coordinates, as produced by OnTrackRectangle, and must be 2
		' to 32000 pixels on each side.
		If ((Rectangle.Width < 2) Or (Rectangle.Height < 2) Or (Rectangle.Width > 32000) Or (Rectangle.Height > 32000)) Then Return
		' Example: a 200x100 rectangle at (100, 50) on a 400x300 control gives Min(2, 3) = 2,
		' centered at (200, 100).
		m_Zoom = Math.Min(Me.Width / Rectangle.Width, Me.Height / Rectangle.Height)
		m_CenterX = 0.5 * (Rectangle.Left + Rectangle.Right)
		m_CenterY = 0.5 * (Rectangle.Top + Rectangle.Bottom)
		InvalidateEx()
	End Sub

	''' <summary>
	'''    Shrinks to fit.
	''' </summary>
	Public Sub ShrinkToFit()
		If (Me.IsValid() = False) Then Return
		m_Zoom = Math.Min(Me.Width / m_Bitmap.Width, Me.Height / m_Bitmap.Height)
		' Same as ZoomToFit, but a small bitmap is shown at 1.0 and is never enlarged.
		m_Zoom = Math.Min(1.0, m_Zoom)
		m_CenterX = 0.5 * (m_Bitmap.Width)
		m_CenterY = 0.5 * (m_Bitmap.Height)
		InvalidateEx()
	End Sub

#End Region ' Methods

End Class
