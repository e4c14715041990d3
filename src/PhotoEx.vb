' Holds one image in one of two forms, a GDI+ Bitmap or a flat byte buffer with four bytes per
' pixel, and switches between them on demand through UpdateState. Accessors first ask UpdateState
' for the busy state of the form they need, work on that form, then set the matching normal state
' themselves, so a busy state blocks re-entry. The buffer stores red, green and blue at offsets 0,
' 1 and 2 of each pixel, row by row, and feeds the edge-finding, sampling, filtering and sub-image
' helpers. While not registered, GetBitmap, GetPixelArray and GetPixel return black on diagonals
' where X + Y is a multiple of 64.
Partial Friend NotInheritable Class PhotoEx
	Friend m_Bitmap As Bitmap
	''' <summary>
	''' Row-major pixels, m_Channels bytes each, in red, green, blue, fourth-byte order; only
	''' current in the pixel states, and UpdateState sets it to Nothing when it converts to a
	''' bitmap.
	''' </summary>
	Friend m_Pixels As Byte()
	''' <summary>
	''' Pixel-buffer dimensions; in the bitmap states GetWidth and GetHeight read the bitmap
	''' instead, because these can be stale.
	''' </summary>
	Friend m_Width As Integer
	Friend m_Height As Integer
	Friend m_Channels As Integer
	''' <summary>
	''' Tells which form is current; while it is BusyBitmap or BusyPixels, UpdateState refuses every
	''' request.
	''' </summary>
	Friend m_State As ControlState
	''' <summary>
	''' When False, the export paths overwrite every pixel whose X + Y is a multiple of 64 with
	''' black.
	''' </summary>
	Friend m_Registered As Boolean
	Friend m_Resources As Resources

#Region " Private declarations "
	'################################################################################
	'# Supporting functions
	'################################################################################

	Friend Function ToByte(ByVal Value As Double) As Byte
		'################################################################################
		'# Ensure the specify value is between 0 and 255
		'################################################################################

		If Value < 0 Then Return 0
		' CByte rounds half to even, so 254.6 gives 255 and 2.5 gives 2; out-of-range values are
		' clamped before they can overflow.
		If Value > 255 Then Return 255
		Return CByte(Value)
	End Function

	Friend Function MaximalFrom3(ByVal dValue1 As Double, ByVal dValue2 As Double, ByVal dValue3 As Double) As Double

		'################################################################################
		'# Returns Maximal Value
		'################################################################################

		If dValue1 > dValue2 Then
			If dValue1 > dValue3 Then
				MaximalFrom3 = dValue1
			Else
				MaximalFrom3 = dValue3
			End If
		Else
			If dValue2 > dValue3 Then
				MaximalFrom3 = dValue2
			Else
				MaximalFrom3 = dValue3
			End If
		End If
	End Function

	Friend Sub FillIntArray(ByRef Array As Integer(), ByVal Value As Integer)

		'################################################################################
		'# Fill Array with specified Value
		'################################################################################

		Dim X As Integer
		For X = 0 To Array.Length - 1
			Array(X) = Value
		Next X
	End Sub

	Friend Sub FillByteArray(ByRef Array As Byte(), ByVal Value As Byte)

		'################################################################################
		'# Fill Array with specified value
		'################################################################################

		Dim X As Integer
		For X = 0 To Array.Length - 1
			Array(X) = Value
		Next X
	End Sub

	Friend Sub Delete()
		' The reference is dropped without Dispose; the 2x2 buffer sizes itself from m_Channels,
		' which callers must set first.
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		ReDim m_Pixels((m_Channels * m_Width * m_Height) - 1)
		FillByteArray(m_Pixels, 0)
		m_State = ControlState.NormalPixels
	End Sub

	Friend Function GetCodecInfo(ByVal Type As String) As Imaging.ImageCodecInfo

		'################################################################################
		'# Returns ImageCodecInfo with specified type. If not found, returns Nothing
		'################################################################################

		Dim Codecs() As Imaging.ImageCodecInfo = Nothing
		Dim X As Integer
		GetCodecInfo = Nothing

		Codecs = Imaging.ImageCodecInfo.GetImageEncoders()
		For X = 0 To Codecs.Length - 1
			' Only an exact match of the MIME type, such as "image/jpeg", selects an encoder; with
			' no match the function keeps its initial Nothing.
			If StrComp(Codecs(X).MimeType, Type) = 0 Then
				Return Codecs(X)
			End If
		Next X
	End Function

	''' <summary>
	''' Scans columns left to right and returns the first column holding a pixel whose red, green or
	''' blue differs from the top-left pixel by more than Tolerance. With reference red 200 and
	''' Tolerance 10, a red of 190 is still background because 10 &lt; 10 is False. It reads
	''' m_Pixels directly, so the pixel form must be current.
	''' </summary>
	Friend Function GetLeftSide(ByVal Tolerance As Integer) As Integer
		Dim Pixel As Integer
		Dim Red As Integer
		Dim Green As Integer
		Dim Blue As Integer
		Dim X As Integer
		Dim Y As Integer

		Red = m_Pixels(0)
		Green = m_Pixels(1)
		Blue = m_Pixels(2)
		For X = 0 To m_Width - 1
			For Y = 0 To m_Height - 1
				Pixel = m_Channels * ((X) + ((Y) * m_Width))
				If Tolerance < Math.Abs(Red - m_Pixels(Pixel + 0)) Or _
				   Tolerance < Math.Abs(Green - m_Pixels(Pixel + 1)) Or _
				   Tolerance < Math.Abs(Blue - m_Pixels(Pixel + 2)) Then
					Return X
				End If
			Next Y
		Next X
		Return m_Width - 1
	End Function

	''' <summary>
	''' Mirror of GetLeftSide: it uses the bottom-right pixel as the reference, scans columns right
	''' to left, and returns 0 when no column differs.
	''' </summary>
	Friend Function GetRightSide(ByVal Tolerance As Integer) As Integer
		Dim Pixel As Integer
		Dim Red As Integer
		Dim Green As Integer
		Dim Blue As Integer
		Dim X As Integer
		Dim Y As Integer

		Red = m_Pixels(m_Channels * ((m_Width * (m_Height - 1)) + (m_Width - 1)) + 0)
		Green = m_Pixels(m_Channels * ((m_Width * (m_Height - 1)) + (m_Width - 1)) + 1)
		Blue = m_Pixels(m_Channels * ((m_Width * (m_Height - 1)) + (m_Width - 1)) + 2)
		For X = m_Width - 1 To 0 Step -1
			For Y = 0 To m_Height - 1
				Pixel = m_Channels * ((X) + ((Y) * m_Width))
				If Tolerance < Math.Abs(Red - m_Pixels(Pixel + 0)) Or _
				   Tolerance < Math.Abs(Green - m_Pixels(Pixel + 1)) Or _
				   Tolerance < Math.Abs(Blue - m_Pixels(Pixel + 2)) Then
					Return X
				End If
			Next Y
		Next X
		Return 0
	End Function

	''' <summary>
	''' Same test as GetLeftSide, but row by row from the top, against the top-left pixel; a uniform
	''' image gives m_Height - 1.
	''' </summary>
	Friend Function GetTopSide(ByVal Tolerance As Integer) As Integer
		Dim Pixel As Integer
		Dim Red As Integer
		Dim Green As Integer
		Dim Blue As Integer
		Dim X As Integer
		Dim Y As Integer

		Red = m_Pixels(0)
		Green = m_Pixels(1)
		Blue = m_Pixels(2)
		For Y = 0 To m_Height - 1
			For X = 0 To m_Width - 1
				Pixel = m_Channels * ((X) + ((Y) * m_Width))
				If Tolerance < Math.Abs(Red - m_Pixels(Pixel + 0)) Or _
				   Tolerance < Math.Abs(Green - m_Pixels(Pixel + 1)) Or _
				   Tolerance < Math.Abs(Blue - m_Pixels(Pixel + 2)) Then
					Return Y
				End If
			Next X
		Next Y
		Return m_Height - 1
	End Function

	''' <summary>
	''' Scans rows from the bottom against the bottom-right pixel; a uniform image gives 0.
	''' </summary>
	Friend Function GetBottomSide(ByVal Tolerance As Integer) As Integer
		Dim Pixel As Integer
		Dim Red As Integer
		Dim Green As Integer
		Dim Blue As Integer
		Dim X As Integer
		Dim Y As Integer

		Red = m_Pixels(m_Channels * ((m_Width * (m_Height - 1)) + (m_Width - 1)) + 0)
		Green = m_Pixels(m_Channels * ((m_Width * (m_Height - 1)) + (m_Width - 1)) + 1)
		Blue = m_Pixels(m_Channels * ((m_Width * (m_Height - 1)) + (m_Width - 1)) + 2)
		For Y = m_Height - 1 To 0 Step -1
			For X = 0 To m_Width - 1
				Pixel = m_Channels * ((X) + ((Y) * m_Width))
				If Tolerance < Math.Abs(Red - m_Pixels(Pixel + 0)) Or _
				   Tolerance < Math.Abs(Green - m_Pixels(Pixel + 1)) Or _
				   Tolerance < Math.Abs(Blue - m_Pixels(Pixel + 2)) Then
					Return Y
				End If
			Next X
		Next Y
		Return 0
	End Function

	''' <summary>
	''' Gives 255 at Level and falls off linearly to 0 at Level ± Threshold. With Level 100,
	''' Threshold 10 and Value 105, it computes 255 - 255*5/10 = 127.5, which CByte rounds to 128. A
	''' Threshold below 1 makes it an exact match test.
	''' </summary>
	Friend Function GetTraceValue(ByVal Value As Integer, ByVal Level As Integer, ByVal Threshold As Integer) As Byte
		If Threshold < 1 Then
			If Value = Level Then
				Return 255
			Else
				Return 0
			End If
		Else
			If Value >= Level - Threshold And Value <= Level + Threshold Then
				Return CByte(Math.Max(0, 255 - ((255 * Math.Abs(Value - Level)) / Threshold)))
			Else
				Return 0
			End If
		End If
	End Function


	''' <summary>
	''' Matrix(Channel, S) holds the 3x3 neighbourhood of one channel in row-major order, so index 4
	''' is the centre pixel. The kernel branches weight each cell by the matching entry, scale by
	''' the kernel's factor, and ToByte clamps the sum.
	''' </summary>
	Friend Function GetFilteredValue(ByVal Matrix(,) As Byte, ByVal Channel As Integer, ByVal FilterType As Filter.PositionalType) As Byte
		Dim Koef As Double
		Dim X As Integer
		Dim Y As Integer
		Dim S As Integer

		S = 9 * Channel
		Koef = 0
		If FilterType = Filter.PositionalType.None Then
			'################################################################################
			'# Without Filter
			'################################################################################

			Koef = Matrix(Channel, 4)

		ElseIf FilterType = Filter.PositionalType.LowPassHigh Then
			'################################################################################
			'# LowPassHigh
			'################################################################################

			S = 0
			For Y = 0 To 2
				For X = 0 To 2
					Koef += PhotoEx.Matrix.LowPass.High.GetValue(X, Y) * Matrix(Channel, S)
					S += 1
				Next X
			Next Y
			Koef *= PhotoEx.Matrix.LowPass.High.GetKoef()
		ElseIf FilterType = Filter.PositionalType.LowPassLow Then
			'################################################################################
			'# LowPassLow
			'################################################################################

			S = 0
			For Y = 0 To 2
				For X = 0 To 2
					Koef += PhotoEx.Matrix.LowPass.Low.GetValue(X, Y) * Matrix(Channel, S)
					S += 1
				Next X
			Next Y
			Koef *= PhotoEx.Matrix.LowPass.Low.GetKoef()
		ElseIf FilterType = Filter.PositionalType.LowPassMedium Then
			'################################################################################
			'# LowPassMedium
			'################################################################################

			S = 0
			For Y = 0 To 2
				For X = 0 To 2
					Koef += PhotoEx.Matrix.LowPass.Medium.GetValue(X, Y) * Matrix(Channel, S)
					S += 1
				Next X
			Next Y
			Koef *= PhotoEx.Matrix.LowPass.Medium.GetKoef()
		ElseIf FilterType = Filter.PositionalType.HighPassMedium Then
			'################################################################################
			'# HighPassMedium
			'################################################################################

			S = 0
			For Y = 0 To 2
				For X = 0 To 2
					Koef += PhotoEx.Matrix.HighPass.Medium.GetValue(X, Y) * Matrix(Channel, S)
					S += 1
				Next X
			Next Y
			Koef *= PhotoEx.Matrix.HighPass.Medium.GetKoef()
		ElseIf FilterType = Filter.PositionalType.HighPassHigh Then
			'################################################################################
			'# HighPassHigh
			'################################################################################

			S = 0
			For Y = 0 To 2
				For X = 0 To 2
					Koef += PhotoEx.Matrix.HighPass.High.GetValue(X, Y) * Matrix(Channel, S)
					S += 1
				Next X
			Next Y
			Koef *= PhotoEx.Matrix.HighPass.High.GetKoef()
		ElseIf FilterType = Filter.PositionalType.HighPassLow Then
			'################################################################################
			'# HighPassLow
			'################################################################################

			S = 0
			For Y = 0 To 2
				For X = 0 To 2
					Koef += PhotoEx.Matrix.HighPass.Low.GetValue(X, Y) * Matrix(Channel, S)
					S += 1
				Next X
			Next Y
			Koef *= PhotoEx.Matrix.HighPass.Low.GetKoef()
		ElseIf FilterType = Filter.PositionalType.MedianLow Then
			' Uses the cross of up, left, centre, right and down (indices 1, 3, 4, 5, 7). For
			' example, 10, 200, 50, 60, 70 sort to 10, 50, 60, 70, 200, and index 2 gives 60.
			Dim MedianLow(4) As Byte

			MedianLow(0) = Matrix(Channel, 1)
			MedianLow(1) = Matrix(Channel, 3)
			MedianLow(2) = Matrix(Channel, 4)
			MedianLow(3) = Matrix(Channel, 5)
			MedianLow(4) = Matrix(Channel, 7)
			System.Array.Sort(MedianLow)
			Koef = MedianLow(2)
		ElseIf FilterType = Filter.PositionalType.MedianHigh Then
			' Full 3x3 median: the fifth of nine sorted values.
			Dim MedianHigh(8) As Byte

			MedianHigh(0) = Matrix(Channel, 0)
			MedianHigh(1) = Matrix(Channel, 1)
			MedianHigh(2) = Matrix(Channel, 2)
			MedianHigh(3) = Matrix(Channel, 3)
			MedianHigh(4) = Matrix(Channel, 4)
			MedianHigh(5) = Matrix(Channel, 5)
			MedianHigh(6) = Matrix(Channel, 6)
			MedianHigh(7) = Matrix(Channel, 7)
			MedianHigh(8) = Matrix(Channel, 8)
			System.Array.Sort(MedianHigh)
			Koef = MedianHigh(4)
		End If

		GetFilteredValue = ToByte(Koef)
	End Function

	Friend Function GetPixelNearest(ByVal X As Double, ByVal Y As Double, ByVal Channel As Integer) As Byte
		Dim iX As Integer
		Dim iY As Integer

		'################################################################################
		'# No buffering
		'################################################################################

		iX = CInt(Math.Floor(X))
		' Floor, not rounding, so 2.9 samples column 2; coordinates outside the image read as 0.
		iY = CInt(Math.Floor(Y))
		If iX < 0 Or iY < 0 Or iX >= m_Width Or iY >= m_Height Then
			Return 0
		Else
			Return m_Pixels((m_Channels * (iX + (iY * m_Width))) + Channel)
		End If
	End Function

	Friend Function GetPixelBilinear(ByVal X As Double, ByVal Y As Double, ByVal Channel As Integer) As Byte
		Dim iX As Integer
		Dim iY As Integer
		Dim dX As Double
		Dim dY As Double
		Dim Pixel As Integer
		Dim TopLeft As Byte
		Dim TopRight As Byte
		Dim BottomRight As Byte
		Dim BottomLeft As Byte

		'################################################################################
		'# No buffering
		'################################################################################

		iX = CInt(Math.Floor(X))
		iY = CInt(Math.Floor(Y))
		' iX + 1 > m_Width is the same as iX >= m_Width, so X may go up to m_Width - 1 inclusive;
		' the last column is then handled below.
		If iX < 0 Or iY < 0 Or iX + 1 > m_Width Or iY + 1 > m_Height Then
			Return 0
		End If
		dX = X - iX
		dY = Y - iY
		' On the last column or row, steps back one pixel and sets the fraction to 1, so the
		' right and lower neighbours stay inside the buffer and the last pixel is the one read.
		' Needs at least 2 columns and 2 rows.
		If iX = m_Width - 1 Then
			iX -= 1
			dX = 1
		End If
		If iY = m_Height - 1 Then
			iY -= 1
			dY = 1
		End If
		Pixel = Channel + (m_Channels * (iX + (iY * m_Width)))
		TopLeft = m_Pixels(Pixel)
		TopRight = m_Pixels(Pixel + m_Channels)
		BottomRight = m_Pixels(Pixel + m_Channels + (m_Channels * m_Width))
		BottomLeft = m_Pixels(Pixel + (m_Channels * m_Width))
		' Weights the four neighbours by their distances. At dX 0.25 and dY 0.5, the top-left and
		' bottom-left pixels get 0.375 each and the top-right and bottom-right pixels get 0.125
		' each; the weights always sum to 1, so the result stays within 0..255.
		Return CByte((1 - dX) * (1 - dY) * TopLeft + dX * (1 - dY) * TopRight + dX * dY * BottomRight + (1 - dX) * dY * BottomLeft)
	End Function

	Friend Sub GetRadiusAndAngle(ByVal X As Double, ByVal Y As Double, ByVal CX As Double, ByVal CY As Double, ByRef Radius As Double, ByRef Angle As Double)
		Dim dX As Double
		Dim dY As Double

		'################################################################################
		'# Calculates for X and Y Radius and Angle of the circle with center in CX and CY
		'################################################################################

		dX = (X - CX)
		dY = (Y - CY)
		Radius = Math.Sqrt(dX * dX + dY * dY)
		' The angle is undefined at the centre, so it is fixed at 0 there.
		If Radius = 0 Then
			Angle = 0
		ElseIf dY > 0 Then
			Angle = Math.Acos(dX / Radius)
		Else
			' For dY <= 0 the angle is negated, giving a range of [-π, π). A point at (-1, 0) from
			' the centre yields -π, and a point straight above (dY = -3) yields -π/2.
			Angle = -Math.Acos(dX / Radius)
		End If
	End Sub
#End Region


	Friend Function CheckPassword(ByVal User As String, ByVal Password As String) As Boolean
		Dim LReg As New LRegistrator

		' The result comes wholly from LRegistrator.Verify; the caller stores it through Register.
		Return LReg.Verify(User, Password)
	End Function

	Friend Function UpdateState(ByVal NewState As ControlState) As Boolean
		Dim BitmapData As Imaging.BitmapData
		Dim Pixel As Integer
		Dim Value As Byte
		Dim BitmapRectangle As Rectangle
		Dim Pixels As Integer

		' The checks run in this order, so a busy object fails even when the requested state is
		' the one it already has.
		If Not IsValid() Then
			Return False
		ElseIf m_State = ControlState.BusyBitmap Or m_State = ControlState.BusyPixels Then
			Return False
		ElseIf m_State = NewState Then
			Return True
		ElseIf (m_State = ControlState.NormalBitmap And NewState = ControlState.BusyBitmap) Or _
		 (m_State = ControlState.NormalPixels And NewState = ControlState.BusyPixels) Then
			m_State = NewState
			Return True
		ElseIf m_State = ControlState.NormalBitmap And (NewState = ControlState.NormalPixels Or NewState = ControlState.BusyPixels) Then
			' The object is marked busy before any work, so nested calls made during the
			' conversion are refused.
			m_State = ControlState.BusyPixels
			' m_Width and m_Height are set first because GetWidth and GetHeight read them once the
			' state is BusyPixels.
			m_Width = m_Bitmap.Width
			m_Height = m_Bitmap.Height
			ReDim m_Pixels((m_Channels * m_Bitmap.Width * m_Bitmap.Height) - 1)
			BitmapRectangle = New Rectangle(0, 0, GetWidth(), GetHeight())
			BitmapData = m_Bitmap.LockBits(BitmapRectangle, Imaging.ImageLockMode.ReadOnly, Imaging.PixelFormat.Format32bppArgb)
			' At 32 bits per pixel the stride is exactly Width*4, so one contiguous copy covers
			' every row.
			System.Runtime.InteropServices.Marshal.Copy(BitmapData.Scan0, m_Pixels, 0, m_Channels * m_Bitmap.Width * m_Bitmap.Height)
			m_Bitmap.UnlockBits(BitmapData)
			m_Bitmap.Dispose()
			m_Bitmap = Nothing
			' GDI+ stores 32bpp pixels as blue, green, red, alpha, so swapping bytes 0 and 2
			' leaves the buffer in red, green, blue order. The fourth byte keeps the bitmap's
			' alpha.
			For Pixels = 0 To m_Pixels.Length - 1 Step m_Channels
				Value = m_Pixels(Pixels + 0)
				m_Pixels(Pixels + 0) = m_Pixels(Pixels + 2)
				m_Pixels(Pixels + 2) = Value
			Next Pixels
			m_State = NewState
			Return True
		ElseIf m_State = ControlState.NormalPixels And (NewState = ControlState.NormalBitmap Or NewState = ControlState.BusyBitmap) Then
			m_State = ControlState.BusyBitmap
			' Swaps back to the blue-first layout GDI+ expects; this happens in place, just before
			' the buffer is released.
			For Pixel = 0 To m_Pixels.Length - 1 Step m_Channels
				Value = m_Pixels(Pixel + 0)
				m_Pixels(Pixel + 0) = m_Pixels(Pixel + 2)
				m_Pixels(Pixel + 2) = Value
			Next Pixel
			' Format32bppRgb ignores the fourth byte, which buffers built anew leave at 0, so it is
			' not read as transparency.
			m_Bitmap = New Bitmap(m_Width, m_Height, Imaging.PixelFormat.Format32bppRgb)
			BitmapRectangle = New Rectangle(0, 0, GetWidth(), GetHeight())
			BitmapData = m_Bitmap.LockBits(BitmapRectangle, Imaging.ImageLockMode.WriteOnly, Imaging.PixelFormat.Format32bppRgb)
			System.Runtime.InteropServices.Marshal.Copy(m_Pixels, 0, BitmapData.Scan0, m_Channels * m_Bitmap.Width * m_Bitmap.Height)
			m_Bitmap.UnlockBits(BitmapData)
			m_Pixels = Nothing
			m_State = NewState
			Return True
		Else
			Return False
		End If
	End Function

	Friend Sub UpdateRegBitmap(ByRef Bitmap As Bitmap)
		Dim X As Integer
		Dim Y As Integer

		' Only runs inside the BusyBitmap window that GetBitmap opens.
		If m_State <> ControlState.BusyBitmap Then
			Exit Sub
		End If
		' Hands out a copy, so the caller can dispose or change it without touching m_Bitmap; only
		' the copy gets the watermark.
		Bitmap = New Bitmap(m_Bitmap)
		For Y = 0 To Bitmap.Height - 1
			For X = 0 To Bitmap.Width - 1
				If Not m_Registered And ((X + Y) Mod 64) = 0 Then
					Bitmap.SetPixel(X, Y, System.Drawing.Color.Black)
				End If
			Next X
		Next Y
	End Sub

	Friend Function GetWidth() As Integer
		If m_State = ControlState.NormalBitmap Or m_State = ControlState.BusyBitmap Then
			' In the bitmap states m_Width and m_Height may describe an old buffer, so the bitmap
			' is asked directly.
			Return m_Bitmap.Width
		Else
			Return m_Width
		End If
	End Function

	Friend Function GetHeight() As Integer
		If m_State = ControlState.NormalBitmap Or m_State = ControlState.BusyBitmap Then
			Return m_Bitmap.Height
		Else
			Return m_Height
		End If
	End Function

	Friend Function GetBitmap() As Bitmap
		' The function name is passed ByRef, so UpdateRegBitmap's new copy becomes the return
		' value; a failed state change returns Nothing.
		If UpdateState(ControlState.BusyBitmap) = False Then Return Nothing
		UpdateRegBitmap(GetBitmap)
		' Releases the busy state directly, because UpdateState refuses every request while the
		' state is busy.
		m_State = ControlState.NormalBitmap
	End Function

	Friend Function GetPixelArray() As Byte(,,)
		Dim PixelArray(,,) As Byte
		Dim X As Integer
		Dim Y As Integer
		Dim Pixel As Integer

		If Not UpdateState(ControlState.BusyPixels) Then Return Nothing
		' Laid out as (channel, X, Y) with red, green and blue only; the fourth byte is dropped.
		' CreatePixels reads the same layout.
		ReDim PixelArray(2, m_Width - 1, m_Height - 1)
		Pixel = 0
		For Y = 0 To m_Height - 1
			For X = 0 To m_Width - 1
				' Pixel advances even on watermarked pixels, so it stays aligned with X and Y.
				If Not m_Registered And ((X + Y) Mod 64) = 0 Then
					PixelArray(0, X, Y) = 0
					PixelArray(1, X, Y) = 0
					PixelArray(2, X, Y) = 0
				Else
					PixelArray(0, X, Y) = m_Pixels(Pixel + 0)
					PixelArray(1, X, Y) = m_Pixels(Pixel + 1)
					PixelArray(2, X, Y) = m_Pixels(Pixel + 2)
				End If
				Pixel += m_Channels
			Next X
		Next Y
		m_State = ControlState.NormalPixels
		Return PixelArray
	End Function

	Friend Function GetPixel(ByVal X As Integer, ByVal Y As Integer) As System.Drawing.Color
		Dim Pixel As Integer

		If m_State = ControlState.NormalBitmap Then
			If X < 0 Or Y < 0 Or X >= m_Bitmap.Width Or Y >= m_Bitmap.Height Then
				' Nothing for a structure yields the default Color, which is also what is returned
				' in the busy states.
				Return Nothing
			ElseIf Not m_Registered And ((X + Y) Mod 64) = 0 Then
				Return System.Drawing.Color.Black
			Else
				Return m_Bitmap.GetPixel(X, Y)
			End If
		ElseIf m_State = ControlState.NormalPixels Then
			If X < 0 Or Y < 0 Or X >= m_Width Or Y >= m_Height Then
				Return Nothing
			ElseIf Not m_Registered And ((X + Y) Mod 64) = 0 Then
				Return System.Drawing.Color.Black
			Else
				Pixel = m_Channels * ((X) + ((Y) * m_Width))
				' FromArgb with three arguments gives an opaque colour; the stored fourth byte is
				' ignored.
				Return System.Drawing.Color.FromArgb(m_Pixels(Pixel + 0), m_Pixels(Pixel + 1), m_Pixels(Pixel + 2))
			End If
		Else
			Return Nothing
		End If
	End Function

	Friend Sub SetPixel(ByVal X As Integer, ByVal Y As Integer, ByVal Color As System.Drawing.Color)
		Dim Pixel As Integer

		If m_State = ControlState.NormalBitmap Then
			' A write is bracketed by the busy state, and every exit path restores NormalBitmap.
			' Calls made while busy are ignored.
			If Not UpdateState(ControlState.BusyBitmap) Then
				Exit Sub
			ElseIf X < 0 Or Y < 0 Or X >= m_Bitmap.Width Or Y >= m_Bitmap.Height Then
				m_State = ControlState.NormalBitmap
				Exit Sub
			Else
				m_Bitmap.SetPixel(X, Y, Color)
				m_State = ControlState.NormalBitmap
			End If
		ElseIf m_State = ControlState.NormalPixels Then
			If Not UpdateState(ControlState.BusyPixels) Then
				Exit Sub
			ElseIf X < 0 Or Y < 0 Or X >= m_Width Or Y >= m_Height Then
				m_State = ControlState.NormalPixels
				Exit Sub
			Else
				Pixel = m_Channels * ((X) + ((Y) * m_Width))
				' Color.A is not stored, so alpha written through this path keeps its old byte.
				m_Pixels(Pixel + 0) = Color.R
				m_Pixels(Pixel + 1) = Color.G
				m_Pixels(Pixel + 2) = Color.B
				m_State = ControlState.NormalPixels
			End If
		End If
	End Sub

	''' <summary>
	''' Right and Bottom are exclusive: the copy is Right - Left by Bottom - Top pixels, and source
	''' cells outside the image come out black. With Left = -2 and Right = 3 it is 5 wide, and its
	''' first two columns are black. Sizes below 2 return Nothing.
	''' </summary>
	Friend Function GetSubImage(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer) As PhotoEx
		Dim NewPhoto As PhotoEx
		Dim PixelY As Integer
		Dim PixelX As Integer
		Dim SourceX As Integer
		Dim SourceY As Integer
		Dim Pixel As Integer
		Dim Pixels As Integer

		If Not UpdateState(ControlState.BusyPixels) Then Return Nothing
		NewPhoto = New PhotoEx
		NewPhoto.m_Registered = m_Registered
		NewPhoto.m_Width = Right - Left
		NewPhoto.m_Height = Bottom - Top
		NewPhoto.m_State = ControlState.NormalPixels
		' The new object's constructor already left a valid 2x2 buffer, but it is discarded, and
		' only this object's state needs restoring.
		If NewPhoto.m_Width < 2 Or NewPhoto.m_Height < 2 Then
			m_State = ControlState.NormalPixels
			Return Nothing
		End If
		ReDim NewPhoto.m_Pixels(m_Channels * NewPhoto.m_Width * NewPhoto.m_Height - 1)
		Pixels = 0
		For PixelY = 0 To NewPhoto.m_Height - 1
			For PixelX = 0 To NewPhoto.m_Width - 1
				SourceX = PixelX + (Left)
				SourceY = PixelY + (Top)
				If SourceX < 0 Or SourceY < 0 Or SourceX >= m_Width Or SourceY >= m_Height Then
					NewPhoto.m_Pixels(Pixels + 0) = 0
					NewPhoto.m_Pixels(Pixels + 1) = 0
					NewPhoto.m_Pixels(Pixels + 2) = 0
				Else
					Pixel = m_Channels * ((SourceX) + ((SourceY) * m_Width))
					NewPhoto.m_Pixels(Pixels + 0) = m_Pixels(Pixel + 0)
					NewPhoto.m_Pixels(Pixels + 1) = m_Pixels(Pixel + 1)
					NewPhoto.m_Pixels(Pixels + 2) = m_Pixels(Pixel + 2)
				End If
				Pixels = Pixels + m_Channels
			Next PixelX
		Next PixelY
		m_State = ControlState.NormalPixels
		Return NewPhoto
	End Function

	''' <summary>
	''' Right and Bottom are inclusive here, and the source is scaled to fit by nearest neighbour.
	''' Both objects are held busy for the copy; if the second lock fails, the first is released.
	''' Passing this object as PhotoEx fails that second lock, so nothing is copied.
	''' </summary>
	Friend Sub SetSubImage(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer, ByRef PhotoEx As PhotoEx)
		Dim DestinationPixel As Integer
		Dim SourcePixel As Integer
		Dim SourceX As Integer
		Dim SourceY As Integer
		Dim X As Integer
		Dim Y As Integer

		If Not PhotoEx.IsValid() Then
			Exit Sub
		ElseIf Right - Left < 1 Or Bottom - Top < 1 Then
			Exit Sub
		ElseIf Not UpdateState(ControlState.BusyPixels) Then
			Exit Sub
		ElseIf Not PhotoEx.UpdateState(ControlState.BusyPixels) Then
			m_State = ControlState.NormalPixels
			Exit Sub
		End If
		For Y = Top To Bottom
			If Y >= 0 And Y < m_Height Then
				For X = Left To Right
					If X >= 0 And X < m_Width Then
						' Maps Left to column 0 and Right to the last source column. With a 5-wide
						' source and Left 10, Right 14, X = 12 gives CInt(4*2/4) = 2.
						SourceX = CInt(((PhotoEx.m_Width - 1) * (X - Left)) / (Right - Left))
						SourceY = CInt(((PhotoEx.m_Height - 1) * (Y - Top)) / (Bottom - Top))
						SourcePixel = m_Channels * ((SourceX) + ((SourceY) * PhotoEx.m_Width))
						DestinationPixel = m_Channels * ((X) + ((Y) * m_Width))
						m_Pixels(DestinationPixel + 0) = PhotoEx.m_Pixels(SourcePixel + 0)
						m_Pixels(DestinationPixel + 1) = PhotoEx.m_Pixels(SourcePixel + 1)
						m_Pixels(DestinationPixel + 2) = PhotoEx.m_Pixels(SourcePixel + 2)
					End If
				Next X
			End If
		Next Y
		m_State = ControlState.NormalPixels
		PhotoEx.m_State = ControlState.NormalPixels
	End Sub

	Friend Function IsValid() As Boolean
		' Either form counts; m_Pixels and m_Bitmap are not both checked against the state.
		If Not m_Bitmap Is Nothing Then
			If m_Bitmap.Width > 0 And m_Bitmap.Height > 0 Then
				Return True
			End If
		End If
		If Not m_Pixels Is Nothing Then
			If m_Width > 0 And m_Height > 0 Then
				Return True
			End If
		End If
		Return False
	End Function

	Friend Function Register(ByVal User As String, ByVal Password As String) As Boolean
		m_Registered = CheckPassword(User, Password)
		Return m_Registered
	End Function

#Region " Public declarations "
	'################################################################################
	'# Class Constructors
	'################################################################################

	Friend Sub New()
		' Defaults are set before Delete because it sizes its 2x2 black buffer from m_Channels.
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		Delete()
	End Sub

	Friend Sub New(ByVal Width As Integer, ByVal Height As Integer, ByVal Color As System.Drawing.Color)
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		' If CreateEmpty rejects the size, no buffer is allocated and m_Pixels stays Nothing, so
		' IsValid reports False.
		CreateEmpty(Width, Height, Color)
	End Sub

	Friend Sub New(ByVal Path As String)
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		' CreateFile falls back to the 2x2 black image when loading fails.
		CreateFile(Path)
	End Sub

	Friend Sub New(ByRef Bitmap As Bitmap)
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		' A Nothing or undersized bitmap leaves m_Pixels unallocated, so IsValid reports False.
		CreateBitmap(Bitmap)
	End Sub

	Friend Sub New(ByRef Pixels(,,) As Byte)
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		CreatePixels(Pixels)
	End Sub

	Friend Sub New(ByRef PhotoEx As PhotoEx)
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		CreatePhoto(PhotoEx)
	End Sub

	Friend Sub New(ByVal Type As Photo.PageType, ByVal Dpi As Integer, ByVal Portrait As Boolean)
		MyBase.New()
		m_Bitmap = Nothing
		m_Width = 2
		m_Height = 2
		m_Channels = 4
		m_State = ControlState.NormalPixels
		m_Registered = False
		m_Resources = New Resources
		CreatePage(Type, Dpi, Portrait)
	End Sub
#End Region

	Friend Sub CreateEmpty(ByVal Width As Integer, ByVal Height As Integer, ByVal Color As System.Drawing.Color)
		Dim Red As Integer
		Dim Green As Integer
		Dim Blue As Integer
		Dim Pixel As Integer
		Dim Pixels As Integer

		' The 2-pixel minimum keeps bilinear sampling and the sub-image rules working; a smaller
		' request leaves the object unchanged.
		If Width < 2 Or Height < 2 Then
			Exit Sub
		End If
		Delete()
		m_State = ControlState.BusyPixels
		m_Width = Width
		m_Height = Height
		ReDim m_Pixels((m_Channels * m_Width * m_Height) - 1)
		Pixel = 0
		Pixels = m_Channels * m_Width * m_Height
		Red = Color.R
		Green = Color.G
		Blue = Color.B
		' Only red, green and blue are filled; the fourth byte stays at the 0 that ReDim left.
		For Pixel = 0 To Pixels - 1 Step m_Channels
			m_Pixels(Pixel + 0) = CByte(Red)
			m_Pixels(Pixel + 1) = CByte(Green)
			m_Pixels(Pixel + 2) = CByte(Blue)
		Next Pixel
		m_State = ControlState.NormalPixels
	End Sub

	Friend Sub CreateFile(ByVal Path As String)
		Try
			Delete()
			m_State = ControlState.BusyBitmap
			m_Bitmap = New Bitmap(Path)
			m_State = ControlState.NormalBitmap
		Catch ex As Exception
			' Any failure, from a missing file to an unreadable format, resets to the 2x2 black
			' pixel image in NormalPixels.
			Delete()
		End Try
	End Sub

	Friend Sub CreateBitmap(ByRef Bitmap As Bitmap)
		If Bitmap Is Nothing OrElse Bitmap.Width < 2 OrElse Bitmap.Height < 2 Then
			Exit Sub
		End If
		Delete()
		m_State = ControlState.BusyBitmap
		' Copies the bitmap, so the caller's object is neither kept nor disposed here.
		m_Bitmap = New Bitmap(Bitmap)
		m_State = ControlState.NormalBitmap
	End Sub

	Friend Sub CreatePixels(ByRef Pixels(,,) As Byte)
		Dim Pixel As Integer
		Dim X As Integer
		Dim Y As Integer

		If Pixels Is Nothing Then
			Exit Sub
		End If
		Delete()
		m_State = ControlState.BusyPixels
		' Dimension 1 is X and dimension 2 is Y, matching the (channel, X, Y) layout GetPixelArray
		' produces; channels 0 to 2 must exist.
		m_Width = 1 + Pixels.GetUpperBound(1) - Pixels.GetLowerBound(1)
		m_Height = 1 + Pixels.GetUpperBound(2) - Pixels.GetLowerBound(2)
		ReDim m_Pixels((m_Channels * m_Width * m_Height) - 1)
		Pixel = 0
		For Y = 0 To m_Height - 1
			For X = 0 To m_Width - 1
				m_Pixels(Pixel + 0) = Pixels(0, X, Y)
				m_Pixels(Pixel + 1) = Pixels(1, X, Y)
				m_Pixels(Pixel + 2) = Pixels(2, X, Y)
				Pixel += m_Channels
			Next X
		Next Y
		m_State = ControlState.NormalPixels
	End Sub

End Class
