' Applies colour filters, blurs and geometric warps in place to m_Pixels, which stores m_Width ×
' m_Height pixels row by row with m_Channels bytes each; the filters compute only the first three
' bytes of each pixel. Each method first rejects out-of-range arguments, then must win
' UpdateState(ControlState.BusyPixels) before touching pixels, and sets m_State back to
' NormalPixels when it is done. Tone changes on one channel go through a 256-entry lookup table.
' Neighbourhood and warp filters read from a snapshot or scratch array Temp, so their writes
' cannot feed back into the same pass. Halftones runs Intensity, GaussianBlur and Autocontrast
' before making its own claim. Relief and Reproduce build a second PhotoEx from Me and filter or
' resize that copy before reading from it.
Option Strict On
Imports System.Math

Partial Friend NotInheritable Class PhotoEx

    'управление изображением

    Friend Sub GaussianBlur(ByVal Amount As Integer)
        If Amount < 1 Or Amount > 255 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        ' Temp holds the vertical result of each pass in the same layout as m_Pixels; bytes past
        ' channel 2 are never read back from it.
        Dim Temp() As Byte
        Dim i, j, L As Integer
        Dim Pos1, Pos2, Samples As Integer
        Dim R, G, B As Integer

        Samples = 2 * Amount + 1
        ReDim Temp(m_Channels * m_Width * m_Height - 1)

        ' Each pass is a vertical box average into Temp, then a horizontal one back into m_Pixels;
        ' the pair runs twice. Amount 3 gives 7 samples and a divisor of 7.
        For pass = 0 To 1
            Pos1 = 0
            For y = 0 To m_Height - 1
                For x = 0 To m_Width - 1
                    R = 0 : G = 0 : B = 0

                    For L = -Amount To Amount
                        j = L + y
                        ' Rows past the edge are clamped to the edge row, so edge pixels count
                        ' several times and the divisor stays Samples.
                        If j < 0 Then j = 0
                        If j >= m_Height Then j = m_Height - 1
                        ' The byte offset of pixel (x, j) is m_Channels times its row-major index.
                        Pos2 = m_Channels * (x + j * m_Width)
                        R += m_Pixels(Pos2 + 0)
                        G += m_Pixels(Pos2 + 1)
                        B += m_Pixels(Pos2 + 2)
                    Next L

                    ' Each sum is at most 255 × Samples, so the average fits a byte; CByte on a
                    ' Double rounds to the nearest even value, so a sum of 10 over 7 samples gives
                    ' 1.43 and becomes 1.
                    Temp(Pos1 + 0) = CByte(R / Samples)
                    Temp(Pos1 + 1) = CByte(G / Samples)
                    Temp(Pos1 + 2) = CByte(B / Samples)
                    Pos1 += m_Channels
                Next x
            Next y

            Pos1 = 0
            For y = 0 To m_Height - 1
                ' i is the byte offset where row y starts, so i + j addresses column j of that row
                ' after j is scaled to bytes.
                i = m_Channels * y * m_Width
                For x = 0 To m_Width - 1
                    R = 0 : G = 0 : B = 0

                    For L = -Amount To Amount
                        j = L + x
                        If j < 0 Then j = 0
                        If j >= m_Width Then j = m_Width - 1
                        j *= m_Channels
                        R += Temp(i + j + 0)
                        G += Temp(i + j + 1)
                        B += Temp(i + j + 2)
                    Next L

                    m_Pixels(Pos1 + 0) = CByte(R / Samples)
                    m_Pixels(Pos1 + 1) = CByte(G / Samples)
                    m_Pixels(Pos1 + 2) = CByte(B / Samples)
                    Pos1 += m_Channels
                Next x
            Next y
        Next pass
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Green(ByVal Level As Integer)
        If Level = 0 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim L As Integer
        ' Size counts bytes, not pixels; the loop below steps one whole pixel at a time.
        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim Temp(255) As Byte
        For L = 0 To 255
            ' The table is built once for all 256 byte values, so each pixel then needs only one
            ' lookup; only channel 1 is remapped.
            Temp(L) = ToByte(L + Level)
        Next L

        For pos = 0 To Size - 1 Step m_Channels
            m_Pixels(pos + 1) = Temp(m_Pixels(pos + 1))
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Halftones(ByVal Size As Integer, ByVal Level As Double)
        ' Size 0 and 256 pass this check, but GaussianBlur returns at once for them, so those
        ' sizes skip the blur.
        If Size < 0 Or Size > 256 Then Exit Sub

        ' Each of these three calls claims and releases the busy state itself, so this method
        ' makes its own claim only after they return. After Intensity the three channels are
        ' equal, and the same offset is added to each, so they stay equal.
        Intensity()
        GaussianBlur(Size)
        Autocontrast()
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim i, j, k As Integer
        Dim Pos As Integer
        Dim R, G, B As Double

        ' k is the period of the pattern in pixels: Size 2 gives 2 × 5 = 10. The array is declared
        ' with upper bound k, so row and column k exist but stay zero and are never read.
        k = 2 * (2 * Size + 1)
        Dim Halftone(k, k) As Double
        For i = 0 To k - 1
            For j = 0 To k - 1
                Dim X = Sin(PI * 2 * i / k)
                Dim Y = Sin(PI * 2 * j / k)
                ' The product of two sines makes alternating positive and negative bumps with a
                ' peak of 55 × Level; the sign changes every k / 2 pixels along each axis.
                Halftone(j, i) = 55 * Level * X * Y
            Next
        Next

        Pos = 0
        For y = 0 To m_Height - 1
            For x = 0 To m_Width - 1
                ' Taking x and y Mod k tiles the k × k pattern across the whole image; i indexes
                ' rows and j columns, matching the fill loop above.
                i = y Mod k
                j = x Mod k
                R = m_Pixels(Pos + 0) + Halftone(j, i)
                G = m_Pixels(Pos + 1) + Halftone(j, i)
                B = m_Pixels(Pos + 2) + Halftone(j, i)
                R = ToByte(R)
                G = ToByte(G)
                B = ToByte(B)
                ' After the offset, contrast is scaled around mid-grey by Level: with Level 2, a
                ' value of 150 becomes 127.5 + 22.5 × 2 = 172.5, which ToByte then turns back into
                ' a byte.
                m_Pixels(Pos + 0) = ToByte(127.5 + (R - 127.5) * Level)
                m_Pixels(Pos + 1) = ToByte(127.5 + (G - 127.5) * Level)
                m_Pixels(Pos + 2) = ToByte(127.5 + (B - 127.5) * Level)
                Pos += m_Channels
            Next
        Next

        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Hue(ByVal Hue As Double)
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim H, L, S As Double

        For pos = 0 To Size - 1 Step m_Channels
            Dim R As Double = m_Pixels(pos + 0) / 255.0
            Dim G As Double = m_Pixels(pos + 1) / 255.0
            Dim B As Double = m_Pixels(pos + 2) / 255.0
            GetHLS(R, G, B, H, L, S)
            ' One wrap handles a shift of up to one turn: H 350 plus 30 gives 380, which wraps to
            ' 20; the clamp below catches anything still outside 0 to 360.
            H += Hue
            If H < 0 Then H += 360.0
            If H > 360 Then H -= 360.0
            H = Min(Max(0, H), 360)
            GetRGB(H, L, S, R, G, B)

            ' GetRGB returns channels on a 0 to 1 scale, which are scaled back to bytes with
            ' rounding.
            m_Pixels(pos + 0) = CByte(255.0 * R)
            m_Pixels(pos + 1) = CByte(255.0 * G)
            m_Pixels(pos + 2) = CByte(255.0 * B)
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Intensity()
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim L As Integer
        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim i As Byte
        For pos = 0 To Size - 1 Step m_Channels
            ' Channels are scaled to 0 to 1 for GetIntensity and the result is scaled back to a
            ' byte, which then replaces all three channels, so the pixel becomes grey.
            i = CByte(255.0 * GetIntensity(m_Pixels(pos + 0) / 255.0, _
                                           m_Pixels(pos + 1) / 255.0, _
                                           m_Pixels(pos + 2) / 255.0))
            m_Pixels(pos + 0) = i
            m_Pixels(pos + 1) = i
            m_Pixels(pos + 2) = i
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Invert()
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim L As Integer
        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim Temp(255) As Byte
        For L = 0 To 255
            ' Each byte maps to its complement: 200 becomes 55 and 0 becomes 255.
            Temp(L) = CByte(255 - L)
        Next L

        For pos = 0 To Size - 1 Step m_Channels
            m_Pixels(pos + 0) = Temp(m_Pixels(pos + 0))
            m_Pixels(pos + 1) = Temp(m_Pixels(pos + 1))
            m_Pixels(pos + 2) = Temp(m_Pixels(pos + 2))
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Lightness(ByVal Lightness As Double)
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim H, L, S As Double

        For pos = 0 To Size - 1 Step m_Channels
            Dim R As Double = m_Pixels(pos + 0) / 255.0
            Dim G As Double = m_Pixels(pos + 1) / 255.0
            Dim B As Double = m_Pixels(pos + 2) / 255.0
            GetHLS(R, G, B, H, L, S)
            ' The lightness is kept within 0 to 1; hue and saturation go back to GetRGB unchanged.
            L += Lightness
            L = Min(Max(0, L), 1)
            GetRGB(H, L, S, R, G, B)

            m_Pixels(pos + 0) = CByte(255.0 * R)
            m_Pixels(pos + 1) = CByte(255.0 * G)
            m_Pixels(pos + 2) = CByte(255.0 * B)
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Mosaic(ByVal Size As Integer, ByVal Simple As Boolean)
        If Size < 1 Or Size > 255 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Pos As Integer
        Dim R, G, B As Integer

        ' Tiles start at multiples of Size, and the last row or column of tiles is cut by the Min
        ' calls: width 10 with Size 4 gives nX 3 and columns 0–3, 4–7 and 8–9.
        Dim nX = CInt(Ceiling(m_Width / Size))
        Dim nY = CInt(Ceiling(m_Height / Size))
        For i = 0 To nY - 1
            Dim y1 = i * Size
            Dim y2 = y1 + Size - 1
            y2 = Min(y2, m_Height - 1)
            For j = 0 To nX - 1
                Dim x1 = j * Size
                Dim x2 = x1 + Size - 1
                x2 = Min(x2, m_Width - 1)
                ' Simple takes the colour of each tile's top-left pixel. Otherwise the colour is
                ' the rounded mean over every pixel of the tile, which has at least one pixel
                ' because x1 and y1 are always inside the image.
                If Simple Then
                    Pos = m_Channels * (x1 + y1 * m_Width)
                    R = m_Pixels(Pos + 0)
                    G = m_Pixels(Pos + 1)
                    B = m_Pixels(Pos + 2)
                Else
                    R = 0 : G = 0 : B = 0
                    Dim Count = 0
                    For y = y1 To y2
                        Pos = m_Channels * (x1 + y * m_Width)
                        For x = x1 To x2
                            R += m_Pixels(Pos + 0)
                            G += m_Pixels(Pos + 1)
                            B += m_Pixels(Pos + 2)
                            Count += 1
                            Pos += m_Channels
                        Next x
                    Next y
                    R = CInt(R / Max(1, Count))
                    G = CInt(G / Max(1, Count))
                    B = CInt(B / Max(1, Count))
                End If
                ' The chosen colour is written over every pixel of the tile, including the one it
                ' was taken from.
                For y = y1 To y2
                    Pos = m_Channels * (x1 + y * m_Width)
                    For x = x1 To x2
                        m_Pixels(Pos + 0) = CByte(R)
                        m_Pixels(Pos + 1) = CByte(G)
                        m_Pixels(Pos + 2) = CByte(B)
                        Pos += m_Channels
                    Next x
                Next y
            Next j
        Next i
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub MotionBlur(ByVal Angle As Double, ByVal Amount As Integer)
        If Amount < 1 Or Amount > 255 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Temp() As Byte
        Dim i, Pos1, Pos2 As Integer
        Dim R, G, B As Integer
        ReDim Temp(m_Channels * m_Width * m_Height - 1)
        ' Temp is an unchanged snapshot, so each sample reads original pixels even after earlier
        ' pixels have been overwritten.
        m_Pixels.CopyTo(Temp, 0)

        Dim x, y, xoff, yoff As Integer
        Dim dx(Amount - 1) As Integer
        Dim dy(Amount - 1) As Integer
        For i = 0 To Amount - 1
            ' Offsets run from 0 to Amount − 1 along one direction only, so the streak trails on
            ' one side: Angle 0 with Amount 3 averages the pixel and the two pixels to its right.
            ' Positive angles move toward higher row numbers.
            dx(i) = CInt(i * Cos(PI * Angle / 180.0#))
            dy(i) = CInt(i * Sin(PI * Angle / 180.0#))
        Next i

        Pos1 = 0
        For y = 0 To m_Height - 1
            For x = 0 To m_Width - 1
                R = 0 : G = 0 : B = 0

                ' Samples past an edge are clamped to the edge pixel, so the divisor stays Amount.
                For i = 0 To Amount - 1
                    xoff = x + dx(i)
                    yoff = y + dy(i)

                    If xoff < 0 Then xoff = 0
                    If xoff >= m_Width Then xoff = m_Width - 1
                    If yoff < 0 Then yoff = 0
                    If yoff > m_Height - 1 Then yoff = m_Height - 1

                    Pos2 = m_Channels * (xoff + yoff * m_Width)
                    R += Temp(Pos2 + 0)
                    G += Temp(Pos2 + 1)
                    B += Temp(Pos2 + 2)
                Next i

                m_Pixels(Pos1 + 0) = CByte(R / Amount)
                m_Pixels(Pos1 + 1) = CByte(G / Amount)
                m_Pixels(Pos1 + 2) = CByte(B / Amount)
                Pos1 += m_Channels
            Next x
        Next y
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Perspective(ByVal Vertical As Boolean, ByVal Angle As Double)
        If Abs(Angle) < 0.0001 Or Angle < -90 Or Angle > 90 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        ' The output is forward-mapped from the snapshot onto a cleared buffer; target pixels that
        ' no source pixel lands on keep the fill value.
        Dim Temp() As Byte = New Byte(m_Channels * m_Width * m_Height - 1) {}
        m_Pixels.CopyTo(Temp, 0)
        FillByteArray(m_Pixels, 0)

        Dim Pos1, Pos2, a, b, c, d, e, f, g, h As Integer
        Dim x, y, x1, x2, y1, y2, yo, xo As Integer

        If Vertical Then
            ' a and b are the column range the image is squeezed into. With width 101 and Angle
            ' 45, a is CInt(25.25), which is 25, and b is 75; at Angle 90, a is 50, b is 50, and
            ' the clamps turn b into 51.
            a = CInt(0.5 * m_Width * Abs(Angle) / 90.0)
            b = m_Width - 1 - a
            c = CInt(0.25 * m_Height * Abs(Angle) / 90.0)
            d = m_Height - 1 - c

            ' The clamps keep a < b and c < d inside the image, so the squeezed range never
            ' collapses to a single column or row.
            a = Min(Max(a, 0), m_Width - 2)
            b = Min(Max(b, a + 1), m_Width - 1)
            c = Min(Max(c, 0), m_Height - 2)
            d = Min(Max(d, c + 1), m_Height - 1)

            For x = 0 To m_Width - 1
                ' Source column x is spread linearly from a to b: with a 25, b 75 and width 101,
                ' column 100 lands on 75.
                x1 = CInt(a + ((b - a) * x / (m_Width - 1)))
                If Angle < 0 Then
                    ' For positive angles y1 is c at the left column and 0 at the right, so the
                    ' left side is squeezed most; negative angles mirror this. y2 mirrors y1
                    ' around the middle.
                    y1 = CInt(c * x / (m_Width - 1))
                    y2 = m_Height - 1 - y1
                Else
                    y1 = CInt(c * (m_Width - 1 - x) / (m_Width - 1))
                    y2 = m_Height - 1 - y1
                End If

                For y = 0 To m_Height - 1
                    ' The target row yo is spread between y1 and y2.
                    yo = CInt(y1 + ((y2 - y1) * y / (m_Height - 1)))
                    Pos1 = m_Channels * (x + y * m_Width)
                    Pos2 = m_Channels * (x1 + yo * m_Width)

                    m_Pixels(Pos2 + 0) = Temp(Pos1 + 0)
                    m_Pixels(Pos2 + 1) = Temp(Pos1 + 1)
                    m_Pixels(Pos2 + 2) = Temp(Pos1 + 2)
                Next y

            Next x
        Else
            ' The horizontal case swaps the roles: rows are spread between g and h, and each row's
            ' horizontal span narrows toward the top for positive angles and toward the bottom for
            ' negative ones.
            e = CInt(0.25 * m_Width * Abs(Angle) / 90.0)
            f = m_Width - 1 - e
            g = CInt(0.5 * m_Height * Abs(Angle) / 90.0)
            h = m_Height - 1 - g

            e = Min(Max(e, 0), m_Width - 2)
            f = Min(Max(f, e + 1), m_Width - 1)
            g = Min(Max(g, 0), m_Height - 2)
            h = Min(Max(h, g + 1), m_Height - 1)

            ' The loops visit source pixels in row-major order, so Pos1 just advances one pixel at
            ' a time.
            Pos1 = 0
            For y = 0 To m_Height - 1
                y1 = CInt(g + ((h - g) * y / (m_Height - 1)))
                If Angle < 0 Then
                    x1 = CInt(e * y / (m_Height - 1))
                    x2 = m_Width - 1 - x1
                Else
                    x1 = CInt(e * (m_Height - 1 - y) / (m_Height - 1))
                    x2 = m_Width - 1 - x1
                End If

                For x = 0 To m_Width - 1
                    xo = CInt(x1 + ((x2 - x1) * x / (m_Width - 1)))
                    Pos2 = m_Channels * (xo + y1 * m_Width)
                    m_Pixels(Pos2 + 0) = Temp(Pos1 + 0)
                    m_Pixels(Pos2 + 1) = Temp(Pos1 + 1)
                    m_Pixels(Pos2 + 2) = Temp(Pos1 + 2)
                    Pos1 += m_Channels
                Next x
            Next y
        End If

        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Posterize(ByVal Levels As Integer)
        If Levels < 1 Or Levels > 254 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim L As Integer
        ' Band is the current band number, 1 to Levels, and Thresh is that band's upper edge.
        Dim Band As Integer = 1
        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim Temp() As Byte

        ' Bands are 255 / Levels wide. Levels 3 gives edges at 85 and 170, so 0–85 maps to 0,
        ' 86–170 to CByte(127.5), which is 128, and 171–255 to 255. With Levels 1 every byte stays
        ' in band 1 and maps to 0.
        Dim Thresh As Double = 255.0 / Levels
        ReDim Temp(255)
        For L = 0 To 255
            If L > Thresh Then
                Band += 1
                Thresh += 255.0 / Levels
            End If
            ' The first and last bands map to pure 0 and 255; the middle bands map to the centre
            ' of their band.
            If Band = 1 Then
                Temp(L) = 0
            ElseIf Band = Levels Then
                Temp(L) = 255
            Else
                Temp(L) = CByte(((Band - 0.5) * 255.0) / Levels)
            End If
        Next L

        For pos = 0 To Size - 1 Step m_Channels
            m_Pixels(pos + 0) = Temp(m_Pixels(pos + 0))
            m_Pixels(pos + 1) = Temp(m_Pixels(pos + 1))
            m_Pixels(pos + 2) = Temp(m_Pixels(pos + 2))
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub RadialBlur(ByVal Angle As Double, ByVal Quality As Integer)
        If Abs(Angle) < 0.0001 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Temp() As Byte = New Byte(m_Channels * m_Width * m_Height - 1) {}
        ' Temp is the unchanged source for every sample, so rotated reads never see pixels already
        ' blurred.
        m_Pixels.CopyTo(Temp, 0)

        Dim zoomx, zoomy, Distance As Double
        Dim cx = 0.5 * m_Width
        Dim cy = 0.5 * m_Height
        Dim CosAngle(), SinAngle() As Double
        Dim i, x, y, j, Pos, Block, Stride As Integer
        Dim Count, Red, Green, Blue As Integer
        Dim Samples, dMax As Integer

        Dim DeltaRadians = PI * Angle / 180.0
        ' RampMax is the distance from the centre to a corner, the largest distance any pixel can
        ' have.
        Dim RampMax = Sqrt(cx * cx + cy * cy)
        dMax = Max(1, Min(100, Quality))
        ' Samples is the number of angle samples, spread evenly from -Angle to +Angle degrees:
        ' Angle 10 with Quality 3 gives 30 samples. CInt rounds Abs(Angle) first, and with fewer
        ' than two samples every pixel keeps its value.
        Samples = dMax * CInt(Abs(Angle))
        If Samples < 2 Then m_State = ControlState.NormalPixels : Exit Sub
        ' CInt rounds halves to even, so Block is 1 only when dMax is 1; Quality 2 gives
        ' CInt(0.5), which is 0, and then Stride is always 1, so every angle sample is used.
        Block = CInt(1.0 / dMax)
        Stride = 1

        ReDim CosAngle(Samples), SinAngle(Samples)
        For i = 0 To Samples - 1
            CosAngle(i) = Cos(-DeltaRadians + (2 * DeltaRadians * i) / (Samples - 1))
            SinAngle(i) = Sin(-DeltaRadians + (2 * DeltaRadians * i) / (Samples - 1))
        Next i

        Pos = 0
        For y = 0 To m_Height - 1
            For x = 0 To m_Width - 1
                zoomx = x - cx
                zoomy = y - cy
                ' Distance is at least 1, so the centre pixel does not divide by zero below.
                Distance = Max(1, Sqrt(zoomx * zoomx + zoomy * zoomy))
                ' With Block 1 the step grows as pixels get closer to the centre, where rotation
                ' moves them less; the step stays between 1 and Samples - 1.
                Stride = Min(Samples - 1, Max(1, CInt(Block * RampMax / Distance)))

                Red = 0 : Green = 0 : Blue = 0 : Count = 0
                For i = 0 To Samples - 1 Step Stride
                    ' The pixel's offset from the centre is rotated by sample angle i and rounded
                    ' to the nearest source pixel.
                    Dim xx = CInt(cx + zoomx * CosAngle(i) - zoomy * SinAngle(i))
                    Dim yy = CInt(cy + zoomx * SinAngle(i) + zoomy * CosAngle(i))
                    ' Rotated positions outside the image are skipped rather than clamped, so
                    ' Count can be less than the number of samples.
                    If xx >= 0 And xx < m_Width And yy >= 0 And yy < m_Height Then
                        j = m_Channels * (xx + yy * m_Width)
                        Red += Temp(j + 0)
                        Green += Temp(j + 1)
                        Blue += Temp(j + 2)
                        Count += 1
                    End If
                Next i
                ' A pixel with no sample inside the image keeps its current value.
                If Count > 0 Then
                    m_Pixels(Pos + 0) = CByte(Red / Count)
                    m_Pixels(Pos + 1) = CByte(Green / Count)
                    m_Pixels(Pos + 2) = CByte(Blue / Count)
                End If
                Pos += m_Channels
            Next
        Next

        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Red(ByVal Level As Integer)
        If Level = 0 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim L As Integer
        Dim Size As Integer = m_Channels * m_Width * m_Height
        Dim Temp(255) As Byte
        For L = 0 To 255
            ' As in Green, but only channel 0 is remapped.
            Temp(L) = ToByte(L + Level)
        Next L

        For pos = 0 To Size - 1 Step m_Channels
            m_Pixels(pos + 0) = Temp(m_Pixels(pos + 0))
        Next pos
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Relief(ByVal Angle As Double, ByVal Amount As Double, ByVal Smooth As Double)
        If Abs(Amount) < 0.0001 Or Smooth < 0 Or Smooth > 100 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim ht As Integer
        Dim dX, dY As Double
        ' Smooth 50 gives Radius 8. A Smooth below about 3.2 gives Radius 0, for which
        ' GaussianBlur returns at once, so the height map is then left unblurred.
        Dim Radius As Integer = CInt(16.0 * Smooth / 100)
        ' m_State is NormalPixels while the copy is built from Me, then BusyPixels again for the
        ' rest of the method.
        m_State = ControlState.NormalPixels

        Dim Blurred As New PhotoEx(Me)
        Blurred.m_Registered = True
        m_State = ControlState.BusyPixels
        ' The copy becomes a grey, contrast-stretched and blurred height map; only its channel 0
        ' is read below, which is enough because Intensity made all channels equal.
        Blurred.Intensity()
        Blurred.Autocontrast()
        Blurred.GaussianBlur(Radius)
        ' (dX, dY) is the unit step along Angle, so the second sample lies one pixel away in that
        ' direction.
        dX = Cos(PI * Angle / 180.0)
        dY = Sin(PI * Angle / 180.0)

        Dim Pos As Integer = 0
        For y = 0 To m_Height - 1
            For x = 0 To m_Width - 1
                Dim sx = x + dX
                Dim sy = y + dY

                If sx >= 0 And sx < m_Width And sy >= 0 And sy < m_Height Then
                    Dim Bilinear = CInt(Blurred.GetPixelBilinear(sx, sy, 0))
                    Dim Nearest = CInt(Blurred.GetPixelNearest(x, y, 0))
                    ' ht is the height here minus the height one step along the angle, a
                    ' directional slope; positive slopes brighten and negative ones darken by
                    ' Amount × ht.
                    ht = Nearest - Bilinear
                    ' The 0.5 is added before ToByte is applied to each channel.
                    m_Pixels(Pos + 0) = ToByte(0.5 + m_Pixels(Pos + 0) + Amount * ht)
                    m_Pixels(Pos + 1) = ToByte(0.5 + m_Pixels(Pos + 1) + Amount * ht)
                    m_Pixels(Pos + 2) = ToByte(0.5 + m_Pixels(Pos + 2) + Amount * ht)
                End If
                Pos = Pos + m_Channels
            Next x
        Next y

        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Reproduce(ByVal Times As Integer, ByVal Smooth As Boolean)
        If Times < 2 Or Times > 32 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Pos As Integer
        ' Max(2, …) keeps the tile at least 2 × 2, which is the least Resize accepts; 100 × 60
        ' with Times 3 gives CInt(33.33), or 33, by 20.
        Dim w As Integer = CInt(Max(2, m_Width / Times))
        Dim h As Integer = CInt(Max(2, m_Height / Times))
        m_State = ControlState.NormalPixels

        Dim Small As New PhotoEx(Me)
        Small.m_Registered = True
        m_State = ControlState.BusyPixels
        ' Small now holds w × h pixels, so its buffer is indexed with row width w below.
        Small.Resize(w, h, Smooth)
        Pos = 0
        For y = 0 To m_Height - 1
            ' The Mod wraps every pixel into one tile, repeating the reduced copy; with width 100
            ' and w 33, column 99 maps back to tile column 0, which gives a partial tile at the
            ' right and bottom.
            Dim yy = y Mod h
            For x = 0 To m_Width - 1
                Dim xx = x Mod w
                Dim ptr As Integer = m_Channels * (xx + yy * w)
                m_Pixels(Pos + 0) = Small.m_Pixels(ptr + 0)
                m_Pixels(Pos + 1) = Small.m_Pixels(ptr + 1)
                m_Pixels(Pos + 2) = Small.m_Pixels(ptr + 2)
                Pos += m_Channels
            Next x
        Next y
        m_State = ControlState.NormalPixels
    End Sub

    Friend Sub Resize(ByVal NewWidth As Integer, ByVal NewHeight As Integer, ByVal Smooth As Boolean)
        ' Sizes below 2 are refused because the scale factors below divide by NewWidth − 1 and
        ' NewHeight − 1.
        If NewWidth < 2 Or NewHeight < 2 Then Exit Sub
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub

        Dim Pos As Integer
        Dim Temp(m_Channels * NewWidth * NewHeight - 1) As Byte
        Dim xn, yn As Double
        ' The scales map the first and last target pixels onto the first and last source pixels:
        ' old width 5 and new width 9 give xs 0.5, so target column 8 reads source column 4.
        Dim xs As Double = (m_Width - 1) / (NewWidth - 1)
        Dim ys As Double = (m_Height - 1) / (NewHeight - 1)

        Pos = 0
        For y As Integer = 0 To NewHeight - 1
            For x As Integer = 0 To NewWidth - 1
                xn = x * xs
                yn = y * ys
                If Not Smooth Then
                    ' GetPixelNearest and GetPixelBilinear read the current m_Pixels with its
                    ' current size, so the resampled image is built in Temp first.
                    Temp(Pos + 0) = GetPixelNearest(xn, yn, 0)
                    Temp(Pos + 1) = GetPixelNearest(xn, yn, 1)
                    Temp(Pos + 2) = GetPixelNearest(xn, yn, 2)
                Else
                    Temp(Pos + 0) = GetPixelBilinear(xn, yn, 0)
                    Temp(Pos + 1) = GetPixelBilinear(xn, yn, 1)
                    Temp(Pos + 2) = GetPixelBilinear(xn, yn, 2)
                End If
                Pos += m_Channels
            Next x
        Next y

        ' Only after sampling are the dimensions changed and m_Pixels reallocated at the new size,
        ' and Temp copied into it whole; bytes past channel 2 are copied from Temp, which never
        ' set them.
        m_Width = NewWidth
        m_Height = NewHeight
        ReDim m_Pixels(m_Channels * m_Width * m_Height - 1)
        Temp.CopyTo(m_Pixels, 0)
        m_State = ControlState.NormalPixels
    End Sub

End Class
