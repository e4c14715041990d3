' Applies in-place colour, tone and geometry transforms to the image in m_Pixels, an interleaved
' byte buffer of m_Width by m_Height pixels with m_Channels bytes each, of which only the first
' three bytes per pixel are processed. Every transform that passes its argument checks first
' claims the buffer through UpdateState(ControlState.BusyPixels), does nothing if that is refused,
' and ends by setting m_State back to ControlState.NormalPixels. Tone transforms build a 256-entry
' lookup table and then remap every byte through it. Dilation, Erosion and Emboss read neighbours
' from a snapshot copy so that their output does not feed back into the same pass, while Diffuse
' and Flip work directly on the buffer. Crop alone changes m_Width and m_Height and replaces
' m_Pixels with a new array.
Partial Friend NotInheritable Class PhotoEx

#Region "Fields"

#End Region

#Region "Transforms"
	''' <summary>
	''' Приводит гистограмму картинки к форме максимально равномерной.
	''' </summary>
	Friend Sub Autolevels()
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim Limit As Integer

		Dim i As Integer
		Dim Histogram(,) As Integer = New Integer(2, 255) {}
		Dim Lows(), Highs(), Nums() As Integer
		Dim Pix(,) As Byte = New Byte(2, 255) {}

		'Create histograms.
		Array.Clear(Histogram, 0, Histogram.Length)

		' Counts one value per pixel for each of the first three bytes; the m_Channels stride
		' skips any further bytes in a pixel.
		For i = 0 To Total - 1 Step m_Channels
			Histogram(0, m_Pixels(i + 0)) += 1
			Histogram(1, m_Pixels(i + 1)) += 1
			Histogram(2, m_Pixels(i + 2)) += 1
		Next

		'Define the lowest & highest color values.
		Limit = Total / m_Channels * 5 / 100
		' Limit, computed just above, is 5% of the pixel count, because VB's / is floating
		' division and the result is rounded into the Integer; a 100x100 image gives 10000 pixels
		' and a Limit of 500.
		Nums = New Integer(2) {}
		Lows = New Integer(2) {}
		Highs = New Integer(2) {}

		FillIntArray(Nums, 0)
		FillIntArray(Lows, 0)
		For i = 0 To 255
			' Each test runs before bin i is added, so Lows(c) becomes the first level whose count
			' of strictly darker values reaches Limit. Zero doubles as the "not found yet" marker,
			' and a real find can't produce it while Limit > 0, because Nums is still 0 at i = 0.
			If Lows(0) = 0 And Nums(0) >= Limit Then Lows(0) = i
			If Lows(1) = 0 And Nums(1) >= Limit Then Lows(1) = i
			If Lows(2) = 0 And Nums(2) >= Limit Then Lows(2) = i
			Nums(0) += Histogram(0, i)
			Nums(1) += Histogram(1, i)
			Nums(2) += Histogram(2, i)
		Next

		FillIntArray(Nums, 0)
		FillIntArray(Highs, 255)
		For i = 255 To 0 Step -1
			' This is the mirror of the low scan, working down from 255: Highs(c) becomes the
			' first level whose count of strictly brighter values reaches Limit, with 255 as the
			' "not found yet" marker.
			If Highs(0) = 255 And Nums(0) >= Limit Then Highs(0) = i
			If Highs(1) = 255 And Nums(1) >= Limit Then Highs(1) = i
			If Highs(2) = 255 And Nums(2) >= Limit Then Highs(2) = i
			Nums(0) += Histogram(0, i)
			Nums(1) += Histogram(1, i)
			Nums(2) += Histogram(2, i)
		Next

		' Clamping keeps Lows at 254 or below and Highs at least one above it, so each Dist is at
		' least 1 and the stretch never divides by zero, even for a flat single-colour channel.
		Lows(0) = Math.Min(Lows(0), 254)
		Lows(1) = Math.Min(Lows(1), 254)
		Lows(2) = Math.Min(Lows(2), 254)
		Highs(0) = Math.Max(Highs(0), Lows(0) + 1)
		Highs(1) = Math.Max(Highs(1), Lows(1) + 1)
		Highs(2) = Math.Max(Highs(2), Lows(2) + 1)

		'Set up auto-level lookup values.
		Dim Dist() As Integer = New Integer(2) {}
		Dist(0) = Highs(0) - Lows(0)
		Dist(1) = Highs(1) - Lows(1)
		Dist(2) = Highs(2) - Lows(2)

		For i = 0 To 255
			' This is a linear stretch that maps Lows to 0 and Highs to 255. For example, with
			' Lows 20, Highs 230 and Dist 210, level 125 gives 255*105/210 = 127.5. Levels below
			' Lows give negative results and levels above Highs exceed 255; both are left to
			' ToByte.
			Pix(0, i) = ToByte(255.0 * (i - Lows(0)) / Dist(0))
			Pix(1, i) = ToByte(255.0 * (i - Lows(1)) / Dist(1))
			Pix(2, i) = ToByte(255.0 * (i - Lows(2)) / Dist(2))
		Next

		'Adjust the pixel values.
		For i = 0 To Total - 1 Step m_Channels
			' Each channel goes through its own table, so the channels are stretched independently
			' of one another.
			m_Pixels(i + 0) = Pix(0, m_Pixels(i + 0))
			m_Pixels(i + 1) = Pix(1, m_Pixels(i + 1))
			m_Pixels(i + 2) = Pix(2, m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Корректирует луминесценцию, насыщенность и оттенок.
	''' </summary>
	''' <param name="Hue">[0; +360]</param>
	''' <param name="Lightness">Яркость [-1; +1]</param>
	''' <param name="Saturation">Колорита [-1; +1]</param>
	Friend Sub BalanceHLS(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer

		Dim Red, Green, Blue As Double
		Dim Hu, Li, Sa As Double

		For i = 0 To Total - 1 Step m_Channels
			Red = m_Pixels(i + 0) / 255.0
			Green = m_Pixels(i + 1) / 255.0
			Blue = m_Pixels(i + 2) / 255.0

			' GetHLS fills Hu, Li and Sa from the 0..1 channel values. Saturation is then scaled
			' by 1+Saturation, so -1 removes it entirely and +1 doubles it before the clamp.
			GetHLS(Red, Green, Blue, Hu, Li, Sa)
			Hu += Hue
			Li += Lightness
			Sa *= (1.0 + Saturation)
			' A single wrap step brings a shifted hue back into range, for example 350 + 20 = 370
			' becomes 10; the clamp that follows catches anything one step leaves outside [0,
			' 360].
			If Hu < 0 Then Hu += 360
			If Hu > 360 Then Hu -= 360
			Hu = Math.Min(Math.Max(0, Hu), 360)
			Li = Math.Min(Math.Max(0, Li), 1)
			Sa = Math.Min(Math.Max(0, Sa), 1)
			GetRGB(Hu, Li, Sa, Red, Green, Blue)

			' CByte rounds to nearest with ties to even and raises an overflow error outside
			' 0..255, so these stores depend on GetRGB returning channels within 0..1.
			m_Pixels(i + 0) = CByte(255.0 * Red)
			m_Pixels(i + 1) = CByte(255.0 * Green)
			m_Pixels(i + 2) = CByte(255.0 * Blue)
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Производит осветление/затемнение изображения.
	''' </summary>
	''' <param name="Level">Отклонение яркости [-255; 255]</param>
	Friend Sub Brightness(ByVal Level As Integer)
		' A zero offset returns before the busy state is claimed, so m_State is untouched and the
		' pixels are not scanned.
		If Level = 0 Then Return
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer
		Dim Column(255) As Byte

		For i = 0 To 255
			' The table covers all 256 levels once, so each byte is a lookup instead of a
			' recomputation. For example, Level 40 maps 100 to 140 and sends 230 + 40 = 270 to
			' ToByte.
			Column(i) = ToByte(i + Level)
		Next

		For i = 0 To Total - 1 Step m_Channels
			m_Pixels(i + 0) = Column(m_Pixels(i + 0))
			m_Pixels(i + 1) = Column(m_Pixels(i + 1))
			m_Pixels(i + 2) = Column(m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Производит затемнение/осветление синего канала.
	''' </summary>
	''' <param name="Level">Яркость [-255; +255]</param>
	Friend Sub Blue(ByVal Level As Integer)
		If Level = 0 Then Return
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer
		Dim Column(255) As Byte

		For i = 0 To 255
			Column(i) = ToByte(i + Level)
		Next

		For i = 0 To Total - 1 Step m_Channels
			' Only the third byte of each pixel changes; this is the slot that Crop fills from
			' Color.B and that Flip handles as b.
			m_Pixels(i + 2) = Column(m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Производит тонирование с использованием пользовательского цвета.
	''' </summary>
	''' <param name="Red">Уровень красного</param>
	''' <param name="Green">Уровень зеленого</param>
	''' <param name="Blue">Уровень синего</param>
	Friend Sub Colorize(ByVal Red As Byte, ByVal Green As Byte, ByVal Blue As Byte)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer
		Dim Columns(,) As Byte = New Byte(2, 255) {}

		For i = 0 To 255
			' Each channel is scaled by its tint component over 255, so white becomes the tint
			' colour and black stays black. For example, Red 128 at level 200 gives 128*200/255 ≈
			' 100.4.
			Columns(0, i) = ToByte(Red * i / 255.0)
			Columns(1, i) = ToByte(Green * i / 255.0)
			Columns(2, i) = ToByte(Blue * i / 255.0)
		Next

		For i = 0 To Total - 1 Step m_Channels
			m_Pixels(i + 0) = Columns(0, m_Pixels(i + 0))
			m_Pixels(i + 1) = Columns(1, m_Pixels(i + 1))
			m_Pixels(i + 2) = Columns(2, m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Производит увеличение/снижение контрастности.
	''' </summary>
	''' <param name="Level">Контрастность [0.0; +Inf]</param>
	''' <remarks>
	''' Уровень контрастности единица практически не отличается от оригинала, даже если присутствуют
	''' погрешности округления. Рекомендуется при уровне контрастности направленном к единице, пропускать
	''' обработку для повышения производительности.
	''' </remarks>
	Friend Sub Contrast(ByVal Level As Double)
		' This skip happens before the busy state is claimed, so m_State is left as it was.
		If Math.Abs(Level - 1.0) < 0.00001 Then Return
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer
		Dim Column(255) As Byte
		Dim Avg As Double

		' The mean of the three colour bytes of every pixel.
		Avg = 0
		For i = 0 To Total - 1 Step m_Channels
			Avg += m_Pixels(i + 0)
			Avg += m_Pixels(i + 1)
			Avg += m_Pixels(i + 2)
		Next
		' The sum covers three bytes per pixel, so dividing by 3*width*height gives one mean over
		' all three channels together, not one mean per channel.
		Avg /= 3 * m_Width * m_Height

		For i = 0 To 255
			' The mean stays fixed while levels move away from it when Level > 1 and toward it
			' when Level < 1. For example, with Avg 100 and Level 1.5, 200 becomes 250 and 20
			' becomes -20, which goes to ToByte; Level 0 turns every byte into Avg.
			Column(i) = ToByte(Avg + (i - Avg) * Level)
		Next

		For i = 0 To Total - 1 Step m_Channels
			m_Pixels(i + 0) = Column(m_Pixels(i + 0))
			m_Pixels(i + 1) = Column(m_Pixels(i + 1))
			m_Pixels(i + 2) = Column(m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Обрезает картинку и добавляет края в случае отрицательных величин.
	''' </summary>
	''' <param name="Left">Сдвиг от левого края</param>
	''' <param name="Top">Сдвиг от верхнего края</param>
	''' <param name="Right">Сдвиг от правого края</param>
	''' <param name="Bottom">Сдвиг от нижнего края</param>
	''' <param name="Color">Цвет добавляемых полей</param>
	''' <param name="Advanced">Создавать тёмную рамку по краям</param>
	''' <remarks>Размер полученной картинки должен быть 2 пикселя или больше</remarks>
	Friend Sub Crop(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer, ByVal Color As System.Drawing.Color, ByVal Advanced As Boolean)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		' Positive margins cut the image and negative margins extend it. For example, width 100
		' with Left -10 and Right 20 gives Wid 90, and output column i reads source column i - 10,
		' so the first 10 columns fall outside the source and receive Color.
		Dim Wid As Integer = m_Width - Left - Right
		Dim Hei As Integer = m_Height - Top - Bottom
		Dim Dark As System.Drawing.Color

		' The busy state has already been claimed at this point, so this early exit has to release
		' it itself.
		If (Wid < 2) Or (Hei < 2) Then
			m_State = ControlState.NormalPixels
			Return
		End If

		' The new buffer is filled while m_Width still describes the old image, because the source
		' offsets depend on the old row length. Only three bytes per pixel are written, so any
		' further channel bytes stay zero in the new array.
		Dim Pix((m_Channels * Wid * Hei) - 1) As Byte
		Dim Index As Integer = 0
		Dim i, j, x, y, Offset As Integer

		Dark = ControlPaint.Dark(Color)

		For j = 0 To Hei - 1
			For i = 0 To Wid - 1
				x = i + Left
				y = j + Top

				' When Advanced is set, the outermost ring of the result takes the darkened
				' colour, and this is tested first so it overrides both source pixels and fill.
				If Advanced And ((j = 0) Or (j = Hei - 1) Or (i = 0) Or (i = Wid - 1)) Then
					Pix(Index + 0) = Dark.R
					Pix(Index + 1) = Dark.G
					Pix(Index + 2) = Dark.B
				ElseIf (x < 0) Or (y < 0) Or (x >= m_Width) Or (y >= m_Height) Then
					Pix(Index + 0) = Color.R
					Pix(Index + 1) = Color.G
					Pix(Index + 2) = Color.B
				Else
					Offset = m_Channels * (x + y * m_Width)
					Pix(Index + 0) = m_Pixels(Offset + 0)
					Pix(Index + 1) = m_Pixels(Offset + 1)
					Pix(Index + 2) = m_Pixels(Offset + 2)
				End If

				Index += m_Channels
			Next
		Next

		' The dimensions change only after the copy loop has finished; the buffer is then resized
		' to the new size and overwritten in full.
		m_Width = Wid
		m_Height = Hei
		ReDim m_Pixels(m_Channels * m_Width * m_Height - 1)
		Pix.CopyTo(m_Pixels, 0)

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Снижает насыщенность до нуля.
	''' </summary>
	Friend Sub Desaturate()
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i, Value As Integer

		For i = 0 To Total - 1 Step m_Channels
			' All three bytes of the pixel become one grey level: GetLightness of the 0..1 channel
			' values, scaled back by 255 and rounded by CByte.
			Value = CByte(255.0 * GetLightness(m_Pixels(i + 0) / 255.0, m_Pixels(i + 1) / 255.0, m_Pixels(i + 2) / 255.0))
			m_Pixels(i + 0) = Value
			m_Pixels(i + 1) = Value
			m_Pixels(i + 2) = Value
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Добавляет шумовой эффект диффузии.
	''' </summary>
	''' <param name="Distance">Диапазон перемешивания пикселов</param>
	''' <param name="Penetration">Интенсивность наложения и обмена [0; +100]</param>
	Friend Sub Diffuse(ByVal Distance As Integer, ByVal Penetration As Double)
		' Out-of-range arguments return before the busy state is claimed.
		If (Penetration < 0) Or (Penetration > 100) Then Return
		If Distance < 1 Then Return
		If Not UpdateState(ControlState.BusyPixels) Then Return

		' A new Random is created on every call, so repeated calls scatter differently.
		Dim RandomNum As New Random

		Dim ThisRed, ThisGreen, ThisBlue As Double
		Dim OtherRed, OtherGreen, OtherBlue As Double
		Dim Index, PosY, Pos As Integer
		Dim i, j As Integer

		' The two weights sum to 1. Penetration 0 leaves both pixels unchanged, 50 sets both to
		' their average, and 100 swaps them; at 25, values 200 and 100 become 175 and 125.
		Dim Control As Double = 1.0 - (Penetration / 100.0)
		Dim Overlay As Double = (Penetration / 100.0)

		Index = 0
		For j = 0 To m_Height - 1
			For i = 0 To m_Width - 1
				' Random.Next excludes its upper bound, so offsets cover -Distance..Distance
				' inclusive on both axes. Targets that land outside the image are skipped, not
				' clamped.
				Pos = i + RandomNum.Next(0 - Distance, Distance + 1)
				PosY = j + RandomNum.Next(0 - Distance, Distance + 1)

				If (Pos >= 0) And (Pos < m_Width) And _
				  (PosY >= 0) And (PosY < m_Height) Then
					Pos = m_Channels * (Pos + PosY * m_Width)

					' The blend works in place with no snapshot, so a pixel blended earlier in the
					' scan can be blended again as a later target, and an offset of 0,0 mixes a
					' pixel with itself.
					ThisRed = Control * m_Pixels(Index + 0) + Overlay * m_Pixels(Pos + 0)
					ThisGreen = Control * m_Pixels(Index + 1) + Overlay * m_Pixels(Pos + 1)
					ThisBlue = Control * m_Pixels(Index + 2) + Overlay * m_Pixels(Pos + 2)

					OtherRed = Control * m_Pixels(Pos + 0) + Overlay * m_Pixels(Index + 0)
					OtherGreen = Control * m_Pixels(Pos + 1) + Overlay * m_Pixels(Index + 1)
					OtherBlue = Control * m_Pixels(Pos + 2) + Overlay * m_Pixels(Index + 2)

					' The Double results reach Byte slots through implicit conversion, which
					' rounds; weighted averages of bytes always stay within 0..255.
					m_Pixels(Index + 0) = ThisRed
					m_Pixels(Index + 1) = ThisGreen
					m_Pixels(Index + 2) = ThisBlue
					m_Pixels(Pos + 0) = OtherRed
					m_Pixels(Pos + 1) = OtherGreen
					m_Pixels(Pos + 2) = OtherBlue
				End If

				Index += m_Channels
			Next
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Произодит добавление доступных пикселов вокруг указанного.
	''' </summary>
	''' <param name="Value">Указанный пиксел</param>
	''' <param name="Square">Использовать квадратную матрицу расширения</param>
	Friend Sub Dilation(ByVal Value As Integer, ByVal Square As Boolean)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		' StrideX is the byte length of one row, so adding or subtracting it moves to the same
		' column in the next or previous row.
		Dim StrideX As Integer = m_Channels * m_Width
		Dim Copy() As Byte = New Byte(m_Channels * m_Width * m_Height - 1) {}
		' Neighbours are read from this snapshot rather than from m_Pixels, so a byte set to Value
		' in this pass does not spread further; each call grows regions by at most one pixel.
		m_Pixels.CopyTo(Copy, 0)

		Dim Index As Integer = 0
		Dim i, x, y As Integer
		Dim Stay As Boolean

		For y = 0 To m_Height - 1
			For x = 0 To m_Width - 1
				For i = 0 To m_Channels - 1
					' Each channel is handled on its own: a byte that differs from Value becomes
					' Value when a neighbouring byte in the same channel equals it. Because Value
					' is an Integer, a value outside 0..255 never matches, and nothing changes.
					If Copy(Index + i) <> Value Then
						'Отметка.
						Stay = False

						' Square mode checks all eight neighbours and the other mode checks only
						' the four that share an edge; each x and y guard keeps reads inside the
						' image at its borders.
						If Square Then
							'Сверху.
							If (y - 1) >= 0 Then
								If (x - 1 >= 0) AndAlso (Copy(i + Index - StrideX - m_Channels) = Value) Then Stay = True
								If (Copy(i + Index - StrideX) = Value) Then Stay = True
								If (x + 1 < m_Width) AndAlso (Copy(i + Index - StrideX + m_Channels) = Value) Then Stay = True
							End If

							'Посередине.
							If (x - 1 >= 0) AndAlso (Copy(i + Index - m_Channels) = Value) Then Stay = True
							If (x + 1 < m_Width) AndAlso (Copy(i + Index + m_Channels) = Value) Then Stay = True

							'Снизу.
							If (y + 1) < m_Height Then
								If (x - 1 >= 0) AndAlso (Copy(i + Index + StrideX - m_Channels) = Value) Then Stay = True
								If (Copy(i + Index + StrideX) = Value) Then Stay = True
								If (x + 1 < m_Width) AndAlso (Copy(i + Index + StrideX + m_Channels) = Value) Then Stay = True
							End If
						Else
							'Сверху, посередине и снизу.
							If ((y - 1 >= 0) AndAlso (Copy(i + Index - StrideX) = Value)) Then Stay = True
							If ((x - 1 >= 0) AndAlso (Copy(i + Index - m_Channels) = Value)) Then Stay = True
							If ((x + 1 < m_Width) AndAlso (Copy(i + Index + m_Channels) = Value)) Then Stay = True
							If ((y + 1 < m_Height) AndAlso (Copy(i + Index + StrideX) = Value)) Then Stay = True
						End If

						If Stay Then m_Pixels(Index + i) = Value
					End If
				Next

				Index += m_Channels
			Next
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Наносит эффект тиснения.
	''' </summary>
	''' <param name="Angle">Угол тиснения</param>
	''' <param name="Distance">Дистанция смещения [0; +4]</param>
	''' <param name="Amount">Количество тиснения (сила изменения) [0; +100]</param>
	Friend Sub Emboss(ByVal Angle As Double, ByVal Distance As Integer, ByVal Amount As Double)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		' Samples come from this snapshot, so pixels already rewritten earlier in the scan are
		' never sampled.
		Dim Copy(m_Channels * m_Width * m_Height - 1) As Byte
		m_Pixels.CopyTo(Copy, 0)

		Dim i, j, k As Integer
		Dim index As Integer

		Dim SampleX(1), SampleY(1), Offset(1) As Integer
		Dim Red(1), Green(1), Blue(1) As Integer

		' The offsets point along the angle in degrees. For example, Angle 0 with Distance 2 gives
		' Dx 2 and Dy 0, which samples two pixels to the right and two to the left.
		Dim Dx As Double = Distance * Math.Cos(Math.PI * Angle / 180.0)
		Dim Dy As Double = Distance * Math.Sin(Math.PI * Angle / 180.0)
		Dim Value As Double = Amount / 100.0

		index = 0
		For j = 0 To m_Height - 1
			For i = 0 To m_Width - 1
				' Assigning Doubles to Integers rounds them to nearest with ties to even, and the
				' loop below then clamps each sample to the image edge.
				SampleX(0) = i + Dx
				SampleY(0) = j + Dy
				SampleX(1) = i - Dx
				SampleY(1) = j - Dy

				For k = 0 To 1
					If SampleX(k) < 0 Then SampleX(k) = 0
					If SampleX(k) >= m_Width Then SampleX(k) = m_Width - 1
					If SampleY(k) < 0 Then SampleY(k) = 0
					If SampleY(k) >= m_Height Then SampleY(k) = m_Height - 1

					Offset(k) = m_Channels * (SampleX(k) + SampleY(k) * m_Width)
					Red(k) = Copy(Offset(k) + 0)
					Green(k) = Copy(Offset(k) + 1)
					Blue(k) = Copy(Offset(k) + 2)
				Next

				' Averaging one sample with the inverse of the other gives 127.5 where the two
				' match, which rounds to 128 when stored in the Integer. Only differences along
				' the angle move a result away from that value.
				Red(0) = (Red(0) + (255 - Red(1))) / 2.0
				Green(0) = (Green(0) + (255 - Green(1))) / 2.0
				Blue(0) = (Blue(0) + (255 - Blue(1))) / 2.0

				' Amount scales the departure from mid-grey: Amount 0 makes every byte 127, and
				' Amount 100 keeps the full difference.
				m_Pixels(index + 0) = ToByte(127.0 + (Red(0) - 127) * Value)
				m_Pixels(index + 1) = ToByte(127.0 + (Green(0) - 127) * Value)
				m_Pixels(index + 2) = ToByte(127.0 + (Blue(0) - 127) * Value)

				index += m_Channels
			Next
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Выравнивает картинку, отчего она становится ярче.
	''' </summary>
	''' <param name="Level">Эмпирическая величина [0; +255]</param>
	Friend Sub Equalize(ByVal Level As Double)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer
		Dim Column(255) As Byte
		' Level is floored at 0.0001, and the table is the quadratic i*i*Level/127.5. For example,
		' Level 0.5 maps 128 to about 64.3 and 255 to 255, while Level 1 sends 255 to 510, which
		' goes to ToByte.
		Dim MaxPix As Double = Math.Max(0.0001, Level) / 127.5

		For i = 0 To 255
			Column(i) = ToByte(MaxPix * i * i)
		Next

		For i = 0 To Total - 1 Step m_Channels
			m_Pixels(i + 0) = Column(m_Pixels(i + 0))
			m_Pixels(i + 1) = Column(m_Pixels(i + 1))
			m_Pixels(i + 2) = Column(m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Уменьшает/убирает указанные цвета и делает их доступными другим фильтрам.
	''' </summary> 
	''' <param name="Value">Указанный пиксел</param>
	''' <param name="Square">Использовать квадратную матрицу сжатия</param>
	Friend Sub Erosion(ByVal Value As Integer, ByVal Square As Boolean)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim StrideX As Integer = m_Channels * m_Width
		Dim Copy() As Byte = New Byte(m_Channels * m_Width * m_Height - 1) {}
		m_Pixels.CopyTo(Copy, 0)

		Dim Index As Integer = 0
		Dim i, x, y, Total, Sum As Integer

		For y = 0 To m_Height - 1
			For x = 0 To m_Width - 1
				For i = 0 To m_Channels - 1
					' Only bytes equal to Value change. Each becomes the mean of the same-channel
					' neighbours in the snapshot that differ from Value; for example, neighbours
					' 10 and 21 give 15.5, which is stored as 16 through implicit rounding. With
					' no such neighbour, Total stays 0 and the byte keeps Value.
					If Copy(Index + i) = Value Then
						'Сброс значений.
						Total = 0
						Sum = 0

						If Square Then
							'Сверху.
							If (y - 1) >= 0 Then
								If (x - 1 >= 0) AndAlso (Copy(i + Index - StrideX - m_Channels) <> Value) Then
									Sum += Copy(i + Index - StrideX - m_Channels)
									Total += 1
								End If

								If (Copy(i + Index - StrideX) <> Value) Then
									Sum += Copy(i + Index - StrideX)
									Total += 1
								End If

								If (x + 1 < m_Width) AndAlso (Copy(i + Index - StrideX + m_Channels) <> Value) Then
									Sum += Copy(i + Index - StrideX + m_Channels)
									Total += 1
								End If
							End If

							'Посередине.
							If (x - 1 >= 0) AndAlso (Copy(i + Index - m_Channels) <> Value) Then
								Sum += Copy(i + Index - m_Channels)
								Total += 1
							End If

							If (x + 1 < m_Width) AndAlso (Copy(i + Index + m_Channels) <> Value) Then
								Sum += Copy(i + Index + m_Channels)
								Total += 1
							End If

							'Снизу.
							If (y + 1) < m_Height Then
								If (x - 1 >= 0) AndAlso (Copy(i + Index + StrideX - m_Channels) <> Value) Then
									Sum += Copy(i + Index + StrideX - m_Channels)
									Total += 1
								End If

								If (Copy(i + Index + StrideX) <> Value) Then
									Sum += Copy(i + Index + StrideX)
									Total += 1
								End If

								If (x + 1 < m_Width) AndAlso (Copy(i + Index + StrideX + m_Channels) <> Value) Then
									Sum += Copy(i + Index + StrideX + m_Channels)
									Total += 1
								End If
							End If
						Else
							'Сверху, посередине и снизу.
							If (y - 1 >= 0) AndAlso (Copy(i + Index - StrideX) <> Value) Then
								Sum += Copy(i + Index - StrideX)
								Total += 1
							End If

							If (x - 1 >= 0) AndAlso (Copy(i + Index - m_Channels) <> Value) Then
								Sum += Copy(i + Index - m_Channels)
								Total += 1
							End If

							If (x + 1 < m_Width) AndAlso (Copy(i + Index + m_Channels) <> Value) Then
								Sum += Copy(i + Index + m_Channels)
								Total += 1
							End If

							If (y + 1 < m_Height) AndAlso (Copy(i + Index + StrideX) <> Value) Then
								Sum += Copy(i + Index + StrideX)
								Total += 1
							End If
						End If

						'Обновление значения пиксела.
						If Total > 0 Then m_Pixels(Index + i) = Sum / Total
					End If
				Next

				Index += m_Channels
			Next
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Выполняет горизонтальное или вертикальное зеркаливание картинки.
	''' </summary>
	''' <param name="Vertical">Если параметр равняется true, 
	''' производится зеркаливание по вертикали; увначе по горизонтали.</param>
	Friend Sub Flip(ByVal Vertical As Boolean)
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim r, g, b, tempOffset, curOffset As Integer
		' Halving with Floor means the middle row or column of an odd dimension is never visited,
		' so it stays in place while every other row or column pair is swapped exactly once.
		Dim HalfH As Integer = Math.Floor(m_Height / 2)
		Dim HalfW As Integer = Math.Floor(m_Width / 2)
		Dim i, j As Integer

		If Vertical Then
			'ВЕРТИКАЛЬНОЕ ЗЕРКАЛИВАНИЕ
			For j = 0 To HalfH - 1
				For i = 0 To m_Width - 1
					tempOffset = m_Channels * (i + j * m_Width)
					curOffset = m_Channels * (i + (m_Height - 1 - j) * m_Width)

					' Only the first three bytes of each pixel are swapped; any further channel
					' bytes keep their positions.
					b = m_Pixels(tempOffset + 2)
					g = m_Pixels(tempOffset + 1)
					r = m_Pixels(tempOffset + 0)
					m_Pixels(tempOffset + 2) = m_Pixels(curOffset + 2)
					m_Pixels(tempOffset + 1) = m_Pixels(curOffset + 1)
					m_Pixels(tempOffset + 0) = m_Pixels(curOffset + 0)
					m_Pixels(curOffset + 2) = CByte(b)
					m_Pixels(curOffset + 1) = CByte(g)
					m_Pixels(curOffset + 0) = CByte(r)
				Next
			Next
		Else
			'ГОРИЗОНТАЛЬНОЕ ЗЕРКАЛИВАНИЕ
			For j = 0 To m_Height - 1
				For i = 0 To HalfW - 1
					tempOffset = m_Channels * (i + j * m_Width)
					curOffset = m_Channels * (m_Width - 1 - i + j * m_Width)

					b = m_Pixels(tempOffset + 2)
					g = m_Pixels(tempOffset + 1)
					r = m_Pixels(tempOffset + 0)
					m_Pixels(tempOffset + 2) = m_Pixels(curOffset + 2)
					m_Pixels(tempOffset + 1) = m_Pixels(curOffset + 1)
					m_Pixels(tempOffset + 0) = m_Pixels(curOffset + 0)
					m_Pixels(curOffset + 2) = CByte(b)
					m_Pixels(curOffset + 1) = CByte(g)
					m_Pixels(curOffset + 0) = CByte(r)
				Next
			Next
		End If

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

	''' <summary>
	''' Производит гамма-коррекцию картинки.
	''' </summary>
	''' <param name="Level">Уровень коррекции [0.0; +Inf]</param>
	Friend Sub Gamma(ByVal Level As Double)
		If Math.Abs(Level - 1.0) < 0.00001 Then Return
		If Not UpdateState(ControlState.BusyPixels) Then Return

		Dim Total As Integer = m_Channels * m_Width * m_Height
		Dim i As Integer
		Dim GammaCorrect As Double
		Dim GammaVal As Double
		Dim Column(255) As Byte

		' The exponent is 1/Level, with Level floored at 0.0001, and GammaVal scales the curve so
		' that 0 stays 0 and 255 stays 255. For example, Level 2 maps 64 to 255*sqrt(64/255) ≈
		' 127.8, which lightens the midtones, while Level < 1 darkens them.
		GammaCorrect = 1.0 / Math.Max(0.0001, Level)
		GammaVal = 255.0 / Math.Pow(255.0, GammaCorrect)

		For i = 0 To 255
			Column(i) = ToByte(GammaVal * Math.Pow(i, GammaCorrect))
		Next

		For i = 0 To Total - 1 Step m_Channels
			m_Pixels(i + 0) = Column(m_Pixels(i + 0))
			m_Pixels(i + 1) = Column(m_Pixels(i + 1))
			m_Pixels(i + 2) = Column(m_Pixels(i + 2))
		Next

		'Release the busy state.
		m_State = ControlState.NormalPixels
	End Sub

#End Region

End Class
