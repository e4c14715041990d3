' Geometric transforms, color adjustments and 3×3 or box filters that rewrite the interleaved
' pixel buffer m_Pixels in place. They read m_Width, m_Height and m_Channels to find pixel X,Y at
' m_Channels*(X + Y*m_Width), and they touch only the first three bytes of each pixel. Every
' operation first rejects no-op arguments, then calls UpdateState(ControlState.BusyPixels) and
' gives up if it returns False, and finally sets m_State back to NormalPixels, so a rejected call
' leaves the state untouched. Operations that move pixels or look at neighbours work through a
' scratch buffer, so their reads never see values written earlier in the same pass. The
' FilterBlur, FilterDifference, FilterHighPass, FilterIsotropic and FilterLaplas wrappers only
' choose a Matrix kernel and hand it to Filter3, which does the convolution and the state
' handling.
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Friend NotInheritable Class PhotoEx
#Region " PROPERTIES AND FIELDS "
#End Region ' PROPERTIES AND FIELDS

#Region " GENERAL FUNCTIONS "
    ''' <summary>
    ''' Rotates by any angle in degrees around the image centre and keeps the canvas size. It finds
    ''' the bounding box of the four rotated corners and derives a Zoom factor from it. Each output
    ''' pixel is then filled by bilinear sampling of the source at the rotated, zoom-scaled
    ''' position.
    ''' </summary>
    Friend Sub Rotate(ByVal Angle As Double)
        ' Angles within 0.0001 of 0, 360 or -360 count as no rotation and return before the busy
        ' state is taken.
        If Abs(Angle) < 0.0001 _
    Or Abs(Angle + 360) < 0.0001 Or Abs(Angle - 360) < 0.0001 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        ' The scratch buffer starts at zero, so any byte not written below, such as a fourth
        ' channel when m_Channels is 4, is 0 after the copy back.
        Dim TempBuffer(m_Channels * m_Width * m_Height - 1) As Byte
        FillByteArray(TempBuffer, 0)

        Dim Radian As Double = PI * Angle / 180
        Dim CenterX As Double = 0.5 * m_Width
        Dim CenterY As Double = 0.5 * m_Height
        Dim Radius As Double, Theta As Double
        ' Each corner is turned into a radius and angle around the centre with GetRadiusAndAngle,
        ' then advanced by Radian; the min and max of the four results give the rotated bounding
        ' box.
        GetRadiusAndAngle(0, 0, CenterX, CenterY, Radius, Theta)
        Dim OrigX As Double = CenterX + Radius * Cos(Radian + Theta)
        Dim OrigY As Double = CenterY + Radius * Sin(Radian + Theta)
        GetRadiusAndAngle(m_Width - 1, 0, CenterX, CenterY, Radius, Theta)
        Dim OrigX_1 As Double = CenterX + Radius * Cos(Radian + Theta)
        Dim OrigY_1 As Double = CenterY + Radius * Sin(Radian + Theta)
        GetRadiusAndAngle(m_Width - 1, m_Height - 1, CenterX, CenterY, Radius, Theta)
        Dim OrigX_2 As Double = CenterX + Radius * Cos(Radian + Theta)
        Dim OrigY_2 As Double = CenterY + Radius * Sin(Radian + Theta)
        GetRadiusAndAngle(0, m_Height - 1, CenterX, CenterY, Radius, Theta)
        Dim OrigX_3 As Double = CenterX + Radius * Cos(Radian + Theta)
        Dim OrigY_3 As Double = CenterY + Radius * Sin(Radian + Theta)
        Dim OrigLeft As Double = Min(Min(OrigX, OrigX_1), Min(OrigX_2, OrigX_3))
        Dim OrigRight As Double = Max(Max(OrigX, OrigX_1), Max(OrigX_2, OrigX_3))
        Dim OrigTop As Double = Min(Min(OrigY, OrigY_1), Min(OrigY_2, OrigY_3))
        Dim OrigBottom As Double = Max(Max(OrigY, OrigY_1), Max(OrigY_2, OrigY_3))

        Dim Sx As Double, Sy As Double
        ' The Double differences are converted to Integer on assignment. Example: a 100×100 image
        ' rotated 45° has corners about 70.7 from the centre, so the box is about 141 wide and
        ' Zoom is about 1.41; at 90° the box is again 100×100 and Zoom is 1.
        Dim NewWidth As Integer = OrigRight - OrigLeft
        Dim NewHeight As Integer = OrigBottom - OrigTop
        ' Taking the larger ratio pushes the sampling positions outward, so the output shows a
        ' wider area of the source and the rotated picture shrinks instead of losing its corners.
        Dim Zoom As Double = Max(NewWidth / m_Width, NewHeight / m_Height)
        Dim Index As Integer = 0
        For Y As Integer = 0 To m_Height - 1
            For X As Integer = 0 To m_Width - 1
                ' The mapping runs from destination to source, so every output pixel gets a
                ' computed value and no holes appear.
                GetRadiusAndAngle(X, Y, CenterX, CenterY, Radius, Theta)
                Sx = CenterX + Zoom * Radius * Cos(Radian + Theta)
                Sy = CenterY + Zoom * Radius * Sin(Radian + Theta)
                TempBuffer(Index + 0) = GetPixelBilinear(Sx, Sy, 0)
                TempBuffer(Index + 1) = GetPixelBilinear(Sx, Sy, 1)
                TempBuffer(Index + 2) = GetPixelBilinear(Sx, Sy, 2)
                Index += m_Channels
            Next X
        Next Y

        ' m_Pixels is replaced only after the whole pass, since the sampling must keep reading the
        ' unrotated pixels.
        TempBuffer.CopyTo(m_Pixels, 0)
        m_State = ControlState.NormalPixels
    End Sub ' Rotate

    ''' <summary>
    ''' Rotates by a multiple of 90° by copying each source pixel to its new place in a scratch
    ''' buffer, then swaps m_Width and m_Height for the quarter turns. The buffer length is the same
    ''' either way because W*H equals H*W.
    ''' </summary>
    Friend Sub Rotate(ByVal Type As Transform.RotationType)
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim TempBuffer(m_Channels * m_Height * m_Width - 1) As Byte
        Dim NewWidth As Integer, NewHeight As Integer
        If Type = Transform.RotationType.Clockwise90 _
        Or Type = Transform.RotationType.Clockwise270 Then
            NewWidth = m_Height
            NewHeight = m_Width
        Else
            NewWidth = m_Width
            NewHeight = m_Height
        End If
        Dim Index As Integer = 0
        Dim X_out As Integer
        Dim Y_out As Integer
        Dim TempIndex As Integer
        For Y As Integer = 0 To m_Height - 1
            For X As Integer = 0 To m_Width - 1
                ' For Clockwise90, source (X,Y) goes to (NewWidth-1-Y, X). Example with a 4×2
                ' image: NewWidth is 2, so the top-left pixel (0,0) lands at (1,0), the top-right
                ' of the 2×4 result.
                If Type = Transform.RotationType.Clockwise90 Then
                    X_out = NewWidth - 1 - Y
                    Y_out = X
                ElseIf Type = Transform.RotationType.Clockwise270 Then
                    X_out = Y
                    Y_out = NewHeight - 1 - X
                ElseIf Type = Transform.RotationType.Clockwise180 Then
                    X_out = NewWidth - 1 - X
                    Y_out = NewHeight - 1 - Y
                End If
                ' The row stride here is NewWidth, because output rows have the rotated width.
                TempIndex = m_Channels * (X_out + Y_out * NewWidth)
                TempBuffer(TempIndex + 0) = m_Pixels(Index + 0)
                TempBuffer(TempIndex + 1) = m_Pixels(Index + 1)
                TempBuffer(TempIndex + 2) = m_Pixels(Index + 2)
                Index += m_Channels
            Next X
        Next Y
        ' Width and height change only after the loop, whose bounds and source order depend on the
        ' old dimensions.
        m_Width = NewWidth
        m_Height = NewHeight

        TempBuffer.CopyTo(m_Pixels, 0)
        m_State = ControlState.NormalPixels
    End Sub ' Rotate

    ''' <summary>
    ''' Adjusts saturation through the HLS model. Each pixel's channels are scaled to 0–1 and
    ''' converted with GetHLS, the saturation is multiplied by 1 + Saturation and clamped to 0–1,
    ''' and the pixel is converted back with GetRGB and rescaled to bytes.
    ''' </summary>
    Friend Sub Saturation(ByVal Saturation As Double)
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim Length As Integer = m_Channels * m_Width * m_Height

        Dim R As Double
        Dim G As Double
        Dim B As Double

        Dim Hue As Double
        Dim Lightness As Double
        Dim RealSaturation As Double

        Dim Index As Integer
        For Index = 0 To Length - 1 Step m_Channels
            R = m_Pixels(Index + 0) / 255
            G = m_Pixels(Index + 1) / 255
            B = m_Pixels(Index + 2) / 255

            GetHLS(R, G, B, Hue, Lightness, RealSaturation)
            ' Example: Saturation -1 multiplies by 0 and leaves a grey pixel with the same hue and
            ' lightness; 0.5 raises a saturation of 0.4 to 0.6; any result above 1 is clipped to
            ' 1.
            RealSaturation *= 1.0 + Saturation
            RealSaturation = Min(Max(0, RealSaturation), 1)
            GetRGB(Hue, Lightness, RealSaturation, R, G, B)

            ' CByte rounds to the nearest integer rather than truncating.
            m_Pixels(Index + 0) = CByte(255.0 * R)
            m_Pixels(Index + 1) = CByte(255.0 * G)
            m_Pixels(Index + 2) = CByte(255.0 * B)
        Next Index
        m_State = ControlState.NormalPixels
    End Sub ' Saturation

    ''' <summary>
    ''' Moves the picture by OffsetX, OffsetY in place and fills the uncovered area with black. Each
    ''' destination (X,Y) copies from (X-OffsetX, Y-OffsetY). The four branches differ only in loop
    ''' direction, chosen so every source pixel is read before the loop overwrites it.
    ''' </summary>
    Friend Sub Shift(ByVal OffsetX As Integer, ByVal OffsetY As Integer)
        ' A zero offset on both axes returns before the busy state is taken.
        If OffsetX = 0 And OffsetY = 0 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim OrigIndex As Integer
        Dim NewIndex As Integer
        Dim X As Integer, Y As Integer
        Dim X_t As Integer, Y_t As Integer
        If OffsetX >= 0 And OffsetY >= 0 Then
            ' With both offsets positive the source lies up and to the left of its destination, so
            ' the scan starts at the bottom-right. Example: with OffsetX 2, X=5 copies from X=3,
            ' and the descending loop overwrites X=3 only later.
            For Y = m_Height - 1 To 0 Step -1
                Y_t = Y - OffsetY
                For X = m_Width - 1 To 0 Step -1
                    X_t = X - OffsetX
                    NewIndex = m_Channels * (X + Y * m_Width)
                    If X_t >= 0 And X_t < m_Width And Y_t >= 0 And Y_t < m_Height Then
                        OrigIndex = m_Channels * (X_t + Y_t * m_Width)
                        m_Pixels(NewIndex + 0) = m_Pixels(OrigIndex + 0)
                        m_Pixels(NewIndex + 1) = m_Pixels(OrigIndex + 1)
                        m_Pixels(NewIndex + 2) = m_Pixels(OrigIndex + 2)
                    Else
                        m_Pixels(NewIndex + 0) = 0
                        m_Pixels(NewIndex + 1) = 0
                        m_Pixels(NewIndex + 2) = 0
                    End If
                Next X
            Next Y
        ElseIf OffsetX < 0 And OffsetY >= 0 Then
            ' A negative OffsetX puts the source to the right, so X runs upward while Y still runs
            ' downward.
            For Y = m_Height - 1 To 0 Step -1
                Y_t = Y - OffsetY
                For X = 0 To m_Width - 1
                    X_t = X - OffsetX
                    NewIndex = m_Channels * (X + Y * m_Width)
                    If X_t >= 0 And X_t < m_Width And Y_t >= 0 And Y_t < m_Height Then
                        OrigIndex = m_Channels * (X_t + Y_t * m_Width)
                        m_Pixels(NewIndex + 0) = m_Pixels(OrigIndex + 0)
                        m_Pixels(NewIndex + 1) = m_Pixels(OrigIndex + 1)
                        m_Pixels(NewIndex + 2) = m_Pixels(OrigIndex + 2)
                    Else
                        m_Pixels(NewIndex + 0) = 0
                        m_Pixels(NewIndex + 1) = 0
                        m_Pixels(NewIndex + 2) = 0
                    End If
                Next X
            Next Y
        ElseIf OffsetX >= 0 And OffsetY < 0 Then
            ' A negative OffsetY puts the source below, so rows run from the top.
            For Y = 0 To m_Height - 1
                Y_t = Y - OffsetY
                For X = m_Width - 1 To 0 Step -1
                    X_t = X - OffsetX
                    NewIndex = m_Channels * (X + Y * m_Width)
                    If X_t >= 0 And X_t < m_Width And Y_t >= 0 And Y_t < m_Height Then
                        OrigIndex = m_Channels * (X_t + Y_t * m_Width)
                        m_Pixels(NewIndex + 0) = m_Pixels(OrigIndex + 0)
                        m_Pixels(NewIndex + 1) = m_Pixels(OrigIndex + 1)
                        m_Pixels(NewIndex + 2) = m_Pixels(OrigIndex + 2)
                    Else
                        m_Pixels(NewIndex + 0) = 0
                        m_Pixels(NewIndex + 1) = 0
                        m_Pixels(NewIndex + 2) = 0
                    End If
                Next X
            Next Y
        ElseIf OffsetX < 0 And OffsetY < 0 Then
            For Y = 0 To m_Height - 1
                Y_t = Y - OffsetY
                For X = 0 To m_Width - 1
                    X_t = X - OffsetX
                    NewIndex = m_Channels * (X + Y * m_Width)
                    If X_t >= 0 And X_t < m_Width And Y_t >= 0 And Y_t < m_Height Then
                        OrigIndex = m_Channels * (X_t + Y_t * m_Width)
                        m_Pixels(NewIndex + 0) = m_Pixels(OrigIndex + 0)
                        m_Pixels(NewIndex + 1) = m_Pixels(OrigIndex + 1)
                        m_Pixels(NewIndex + 2) = m_Pixels(OrigIndex + 2)
                    Else
                        m_Pixels(NewIndex + 0) = 0
                        m_Pixels(NewIndex + 1) = 0
                        m_Pixels(NewIndex + 2) = 0
                    End If
                Next X
            Next Y
        End If ' Shift type
        m_State = ControlState.NormalPixels
    End Sub ' Shift

    ''' <summary>
    ''' Skews the image into a slanted band by mapping each source pixel forward to a computed
    ''' destination. m_Pixels is cleared first and the original is read from the copy, so
    ''' destinations that no source pixel reaches stay black. Vertical chooses whether columns or
    ''' rows are slid.
    ''' </summary>
    Friend Sub Skew(ByVal Vertical As Boolean, ByVal Angle As Double)
        ' Angles within 0.0001 of zero or beyond ±90 return early, so the offsets below never
        ' exceed half the image.
        If Abs(Angle) < 0.0001 Or Angle < -90 Or Angle > 90 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim TempBuffer(m_Channels * m_Width * m_Height - 1) As Byte
        m_Pixels.CopyTo(TempBuffer, 0)
        FillByteArray(m_Pixels, 0)

        Dim OrigIndex As Integer
        Dim NewIndex As Integer

        Dim X_1 As Integer, X_2 As Integer, X_11 As Integer, X_22 As Integer
        Dim Y_1 As Integer, Y_2 As Integer, Y_11 As Integer, Y_22 As Integer

        Dim X1 As Integer, Y1 As Integer, X2 As Integer, Y2 As Integer
        Dim NewX As Integer, NewY As Integer
        Dim X As Integer, Y As Integer
        If Vertical = True Then
            ' The offsets grow linearly from 0 at 0° to half the size at 90°. Example: width 100
            ' and Angle 45 give X_1 = 25 and X_2 = 74, so the columns are squeezed into 25..74.
            X_1 = CInt(0.5 * m_Width * Abs(Angle) / 90)
            X_2 = m_Width - 1 - X_1
            Y_1 = CInt(0.5 * m_Height * Abs(Angle) / 90)
            Y_2 = m_Height - 1 - Y_1
            ' Clamping keeps X_1 below X_2 and Y_1 below Y_2, so each target range has at least
            ' two positions.
            X_1 = Min(Max(X_1, 0), m_Width - 2)
            X_2 = Min(Max(X_2, X_1 + 1), m_Width - 1)
            Y_1 = Min(Max(Y_1, 0), m_Height - 2)
            Y_2 = Min(Max(Y_2, Y_1 + 1), m_Height - 1)
            For X = 0 To m_Width - 1
                ' Assigning these Double quotients to Integer rounds them. With the 100×100, 45°
                ' example and a positive angle, column 0 maps to column 25 spanning rows 25..99,
                ' and column 99 maps to column 74 spanning rows 0..74; a negative angle mirrors
                ' which end is raised.
                X1 = X_1 + ((X_2 - X_1) * X) / (m_Width - 1)
                If Angle < 0 Then
                    Y1 = (Y_1 * X) / (m_Width - 1)
                    Y2 = m_Height - 1 - ((Y_1 * (m_Width - 1 - X)) / (m_Width - 1))
                Else
                    Y1 = (Y_1 * (m_Width - 1 - X)) / (m_Width - 1)
                    Y2 = m_Height - 1 - ((Y_1 * X) / (m_Width - 1))
                End If
                For Y = 0 To m_Height - 1
                    ' Each source row is spread linearly over Y1..Y2, a span of Height-1-Y_1.
                    ' Because that span is shorter than the image, several source rows can land on
                    ' one destination, and the last one written wins.
                    NewY = Y1 + ((Y2 - Y1) * Y) / (m_Height - 1)
                    OrigIndex = m_Channels * (X + Y * m_Width)
                    NewIndex = m_Channels * (X1 + NewY * m_Width)
                    m_Pixels(NewIndex + 0) = TempBuffer(OrigIndex + 0)
                    m_Pixels(NewIndex + 1) = TempBuffer(OrigIndex + 1)
                    m_Pixels(NewIndex + 2) = TempBuffer(OrigIndex + 2)
                Next Y
            Next X
        Else
            X_11 = CInt(0.5 * m_Width * Abs(Angle) / 90)
            X_22 = m_Width - 1 - X_11
            Y_11 = CInt(0.5 * m_Height * Abs(Angle) / 90)
            Y_22 = m_Height - 1 - Y_11
            X_11 = Min(Max(X_11, 0), m_Width - 2)
            X_22 = Min(Max(X_22, X_11 + 1), m_Width - 1)
            Y_11 = Min(Max(Y_11, 0), m_Height - 2)
            Y_22 = Min(Max(Y_22, Y_11 + 1), m_Height - 1)
            ' The horizontal branch reads the source in storage order, so OrigIndex just advances
            ' by m_Channels; X and Y swap roles compared with the vertical branch.
            OrigIndex = 0
            For Y = 0 To m_Height - 1
                Y1 = Y_11 + ((Y_22 - Y_11) * Y) / (m_Height - 1)
                If Angle < 0 Then
                    X1 = (X_11 * Y) / (m_Height - 1)
                    X2 = m_Width - 1 - ((X_11 * (m_Height - 1 - Y)) / (m_Height - 1))
                Else
                    X1 = (X_11 * (m_Height - 1 - Y)) / (m_Height - 1)
                    X2 = m_Width - 1 - ((X_11 * Y) / (m_Height - 1))
                End If
                For X = 0 To m_Width - 1
                    NewX = X1 + ((X2 - X1) * X) / (m_Width - 1)
                    NewIndex = m_Channels * (NewX + Y1 * m_Width)
                    m_Pixels(NewIndex + 0) = TempBuffer(OrigIndex + 0)
                    m_Pixels(NewIndex + 1) = TempBuffer(OrigIndex + 1)
                    m_Pixels(NewIndex + 2) = TempBuffer(OrigIndex + 2)
                    OrigIndex += m_Channels
                Next X
            Next Y
        End If
        m_State = ControlState.NormalPixels
    End Sub ' Skew

    ''' <summary>
    ''' Warms or cools the image by adding Level times a per-channel factor to each channel. The
    ''' shifts go through a 256-entry table per channel, built once and then applied to every pixel.
    ''' Example: Level 100 adds 30 to channel 0 and 5 to channel 1 and subtracts 20 from channel 2;
    ''' a negative Level reverses each shift.
    ''' </summary>
    Friend Sub Temperature(ByVal Level As Double, ByVal Soft As Boolean)
        ' A Level within 0.0001 of zero returns early.
        If Abs(Level) < 0.0001 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim Length As Integer = m_Channels * m_Width * m_Height
        Dim ListOfBytes(2, 255) As Byte

        Dim PowerR As Double
        Dim PowerG As Double
        Dim PowerB As Double
        If Level >= 0 Then
            PowerR = 0.3
            PowerG = 0.05
            PowerB = -0.2
        Else
            PowerR = 0.3
            PowerG = 0.05
            PowerB = -0.2
        End If

        ' Squaring weakens each factor sharply, e.g. 0.3 becomes 0.09; the blue factor keeps its
        ' sign, so -0.2 becomes -0.04.
        If Soft Then
            PowerR *= PowerR
            PowerG *= PowerG
            PowerB *= Abs(PowerB)
        End If

        ' Row c of ListOfBytes is the table for channel c, indexed by the original byte value and
        ' converted back with ToByte.
        For Index As Integer = 0 To 255
            ListOfBytes(0, Index) = ToByte(Index + Level * PowerR)
            ListOfBytes(1, Index) = ToByte(Index + Level * PowerG)
            ListOfBytes(2, Index) = ToByte(Index + Level * PowerB)
        Next Index

        For Index As Integer = 0 To Length - 1 Step m_Channels
            ' Each channel byte is replaced by the table entry it indexes, so each pixel costs
            ' three lookups.
            m_Pixels(Index + 0) = ListOfBytes(0, m_Pixels(Index + 0))
            m_Pixels(Index + 1) = ListOfBytes(1, m_Pixels(Index + 1))
            m_Pixels(Index + 2) = ListOfBytes(2, m_Pixels(Index + 2))
        Next Index
        m_State = ControlState.NormalPixels
    End Sub ' Temperature

    ''' <summary>
    ''' Twirls the image around its centre. Each destination pixel samples the source at the same
    ''' radius but at an angle increased in proportion to that radius. Sampling is
    ''' nearest-neighbour, or bilinear when Smooth is True.
    ''' </summary>
    Friend Sub Twirl(ByVal Angle As Double, ByVal Smooth As Boolean)
        If Abs(Angle) < 0.0001 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim TempBuffer(m_Channels * m_Width * m_Height - 1) As Byte
        FillByteArray(TempBuffer, 0)

        Dim Radian As Double = PI * Angle / 180
        Dim CenterX As Double = 0.5 * m_Width
        Dim CenterY As Double = 0.5 * m_Height
        Dim Radius As Double, Theta As Double
        ' Zoom is the extra turn per pixel of radius, divided by the diagonal so the effect does
        ' not depend on image size. At the corners, half a diagonal out, the extra turn is 2.5
        ' times Angle: Angle 10 turns the corners by 25° while the centre stays put.
        Dim Zoom As Double = 5 * PI * Angle / (180 * Sqrt(m_Width * m_Width + m_Height * m_Height))
        Dim Index As Integer = 0
        Dim Sx As Double
        Dim Sy As Double
        For Y As Integer = 0 To m_Height - 1
            For X As Integer = 0 To m_Width - 1
                GetRadiusAndAngle(X, Y, CenterX, CenterY, Radius, Theta)
                ' Only the angle grows with the radius; the distance from the centre is kept, so
                ' the image is swirled, not scaled.
                Sx = CenterX + Radius * Cos(Radius * Zoom + Theta)
                Sy = CenterY + Radius * Sin(Radius * Zoom + Theta)
                If Smooth = False Then
                    TempBuffer(Index + 0) = GetPixelNearest(Sx, Sy, 0)
                    TempBuffer(Index + 1) = GetPixelNearest(Sx, Sy, 1)
                    TempBuffer(Index + 2) = GetPixelNearest(Sx, Sy, 2)
                Else
                    TempBuffer(Index + 0) = GetPixelBilinear(Sx, Sy, 0)
                    TempBuffer(Index + 1) = GetPixelBilinear(Sx, Sy, 1)
                    TempBuffer(Index + 2) = GetPixelBilinear(Sx, Sy, 2)
                End If
                Index += m_Channels
            Next X
        Next Y

        ' The copy back comes after the loop because the sampling must read the untwirled image.
        TempBuffer.CopyTo(m_Pixels, 0)
        m_State = ControlState.NormalPixels
    End Sub ' Twirl

    ''' <summary>
    ''' Sets each channel on its own to 0 below Center and to 255 at or above it, using a 256-entry
    ''' table. A Center of 0 or less makes every channel 255; a Center above 255 makes every channel
    ''' 0.
    ''' </summary>
    Friend Sub Threshold(ByVal Center As Integer)
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim Length As Integer = m_Channels * m_Width * m_Height

        Dim ListOfBytes(255) As Byte
        Dim Index As Integer
        For Index = 0 To 255
            If Index < Center Then
                ListOfBytes(Index) = 0
            Else
                ListOfBytes(Index) = 255
            End If
        Next Index

        For Index = 0 To Length - 1 Step m_Channels
            m_Pixels(Index + 0) = ListOfBytes(m_Pixels(Index + 0))
            m_Pixels(Index + 1) = ListOfBytes(m_Pixels(Index + 1))
            m_Pixels(Index + 2) = ListOfBytes(m_Pixels(Index + 2))
        Next Index
        m_State = ControlState.NormalPixels
    End Sub ' Threshold

    ''' <summary>
    ''' Band threshold per channel: values from LeftWhite to RightWhite inclusive become 255, all
    ''' others 0. Example: with 100 and 150, a value of 120 becomes 255 while 99 and 151 become 0.
    ''' If LeftWhite exceeds RightWhite, no value qualifies and the image turns black.
    ''' </summary>
    Friend Sub Threshold(ByVal LeftWhite As Integer, ByVal RightWhite As Integer)
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim Length As Integer = m_Channels * m_Width * m_Height

        Dim ListOfBytes(255) As Byte
        Dim Index As Integer
        For Index = 0 To 255
            If Index >= LeftWhite And Index <= RightWhite Then
                ListOfBytes(Index) = 255
            Else
                ListOfBytes(Index) = 0
            End If
        Next Index

        For Index = 0 To Length - 1 Step m_Channels
            m_Pixels(Index + 0) = ListOfBytes(m_Pixels(Index + 0))
            m_Pixels(Index + 1) = ListOfBytes(m_Pixels(Index + 1))
            m_Pixels(Index + 2) = ListOfBytes(m_Pixels(Index + 2))
        Next Index
        m_State = ControlState.NormalPixels
    End Sub ' Threshold

    ''' <summary>
    ''' Applies GetTraceValue with Level and Threshold either to each channel on its own or, when
    ''' Grayscale is True, to one intensity value per pixel that is written into all three channels.
    ''' </summary>
    Friend Sub TraceContours(ByVal Level As Integer, ByVal Threshold As Integer, ByVal Grayscale As Boolean)
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim Index As Integer
        Dim V As Byte
        Dim Length As Integer = m_Channels * m_Width * m_Height
        For Index = 0 To Length - 1 Step m_Channels
            If Grayscale = True Then
                ' Channels are scaled to 0–1 for GetIntensity, and the result is scaled back to a
                ' byte before tracing.
                V = CByte(255.0 * GetIntensity(m_Pixels(Index + 0) / 255, m_Pixels(Index + 1) / 255, m_Pixels(Index + 2) / 255))
                Dim TraceValue As Byte = GetTraceValue(V, Level, Threshold)
                m_Pixels(Index + 0) = TraceValue
                m_Pixels(Index + 1) = TraceValue
                m_Pixels(Index + 2) = TraceValue
            Else
                m_Pixels(Index + 0) = GetTraceValue(m_Pixels(Index + 0), Level, Threshold)
                m_Pixels(Index + 1) = GetTraceValue(m_Pixels(Index + 1), Level, Threshold)
                m_Pixels(Index + 2) = GetTraceValue(m_Pixels(Index + 2), Level, Threshold)
            End If
        Next Index
        m_State = ControlState.NormalPixels
    End Sub ' TraceContours

    ''' <summary>
    ''' Radial blur around the centre: each pixel averages samples along the line through it and the
    ''' image centre. The sample span grows with the pixel's distance from the centre and with
    ''' Amount. Samples come from a copy, so already blurred pixels do not feed later ones.
    ''' </summary>
    Friend Sub ZoomBlur(ByVal Amount As Double)
        ' An Amount within 0.0001 of zero returns early.
        If Abs(Amount) < 0.0001 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim TempBuffer(m_Channels * m_Width * m_Height - 1) As Byte
        m_Pixels.CopyTo(TempBuffer, 0)

        Dim CenterX As Double = 0.5 * m_Width
        Dim CenterY As Double = 0.5 * m_Height
        Dim Radius As Double = Sqrt(CenterX * CenterX + CenterY * CenterY)

        Dim OrigIndex As Integer
        Dim NewIndex As Integer = 0
        Dim X As Integer, Y As Integer
        Dim Xf As Double, Yf As Double
        Dim SampleX As Double, SampleY As Double
        Dim NewX As Integer, NewY As Integer
        Dim j As Integer
        Dim NumPixels As Integer
        Dim Blue As Integer, Green As Integer, Red As Integer
        Dim NewRadius As Double
        Dim RadiusIncr As Integer
        For Y = 0 To m_Height - 1
            For X = 0 To m_Width - 1
                ' Init
                NumPixels = 0
                Blue = 0
                Green = 0
                Red = 0
                Xf = X - CenterX
                Yf = Y - CenterY
                ' The floor of 1 avoids dividing by zero at the centre pixel; after the division
                ' Xf and Yf form the unit direction away from the centre.
                NewRadius = Max(1.0, Sqrt(Xf * Xf + Yf * Yf))
                Xf /= NewRadius
                Yf /= NewRadius
                ' Example: a pixel 200 pixels from the centre with Amount 10 gets RadiusIncr 20,
                ' giving 41 samples from 20 pixels inward to 20 outward. The minimum of 1 means at
                ' least three samples, which is also what any negative Amount yields.
                RadiusIncr = Max(1, CInt(NewRadius * Amount / 100))
                SampleX = X - RadiusIncr * Xf
                SampleY = Y - RadiusIncr * Yf

                ' Accumulate samples along the radial direction
                For j = -RadiusIncr To RadiusIncr
                    ' Sample positions are rounded to the nearest pixel, and samples outside the
                    ' image are skipped rather than counted.
                    NewX = CInt(SampleX)
                    NewY = CInt(SampleY)
                    ' If this sample is within bounds, fetch it and accumulate
                    If NewX >= 0 And NewX < m_Width And NewY >= 0 And NewY < m_Height Then
                        OrigIndex = m_Channels * (NewX + NewY * m_Width)
                        Red += TempBuffer(OrigIndex + 0)
                        Green += TempBuffer(OrigIndex + 1)
                        Blue += TempBuffer(OrigIndex + 2)
                        NumPixels += 1
                    End If
                    SampleX += Xf
                    SampleY += Yf
                Next j
                ' Average the values and stuff 'em back in the input buffer
                If NumPixels > 0 Then
                    m_Pixels(NewIndex + 0) = CByte(Red / NumPixels)
                    m_Pixels(NewIndex + 1) = CByte(Green / NumPixels)
                    m_Pixels(NewIndex + 2) = CByte(Blue / NumPixels)
                End If
                NewIndex += m_Channels
            Next X
        Next Y
        m_State = ControlState.NormalPixels
    End Sub ' ZoomBlur
#End Region ' GENERAL FUNCTIONS

#Region " FILTERS PROC "
    ''' <summary>
    ''' Convolves the image with a 3×3 kernel. Each output channel is the sum of the nine neighbours
    ''' weighted by Type.GetValue(i, j), multiplied by Type.GetKoef and converted with ToByte. Reads
    ''' come from a copy, so new values never feed neighbouring sums.
    ''' </summary>
    Friend Sub Filter3(ByVal Type As Matrix)
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim TempBuffer(m_Channels * m_Width * m_Height - 1) As Byte
        m_Pixels.CopyTo(TempBuffer, 0)
        Dim Red As Double, Green As Double, Blue As Double
        Dim Index As Integer = 0
        For y As Integer = 0 To m_Height - 1
            For x As Integer = 0 To m_Width - 1
                Red = 0 : Green = 0 : Blue = 0
                Dim i As Integer, j As Integer
                ' i walks the kernel columns and j its rows, each offset by -1, so (1,1) is the
                ' pixel itself.
                For j = 0 To 2
                    For i = 0 To 2
                        Dim TempX As Integer = x + i - 1
                        Dim TempY As Integer = y + j - 1
                        ' Neighbour coordinates outside the image are clamped to the nearest edge,
                        ' so border pixels repeat. Example: at x = 0, kernel column i = 0 reads x
                        ' = 0 again.
                        If TempX < 0 Then TempX = 0
                        If TempX > m_Width - 1 Then TempX = m_Width - 1
                        If TempY < 0 Then TempY = 0
                        If TempY > m_Height - 1 Then TempY = m_Height - 1
                        Dim pos As Integer = m_Channels * (TempX + TempY * m_Width)
                        Red += Type.GetValue(i, j) * TempBuffer(pos + 0)
                        Green += Type.GetValue(i, j) * TempBuffer(pos + 1)
                        Blue += Type.GetValue(i, j) * TempBuffer(pos + 2)
                    Next i
                Next j
                m_Pixels(Index + 0) = ToByte(Red * Type.GetKoef)
                m_Pixels(Index + 1) = ToByte(Green * Type.GetKoef)
                m_Pixels(Index + 2) = ToByte(Blue * Type.GetKoef)

                Index += m_Channels
            Next x
        Next y

        m_State = ControlState.NormalPixels
    End Sub ' Filter3

    ''' <summary>
    ''' Box blur: each channel becomes the mean of the (2*Size+1)² neighbourhood taken from a copy,
    ''' counting only neighbours inside the image. Example: Size 1 at a corner averages 4 pixels
    ''' instead of 9. Sizes outside 1..256 return early.
    ''' </summary>
    Friend Sub FilterAverage(ByVal Size As Integer)
        If Size < 1 Or Size > 256 Then Exit Sub
        If UpdateState(ControlState.BusyPixels) = False Then Exit Sub

        Dim TempBuffer(m_Channels * m_Width * m_Height - 1) As Byte
        m_Pixels.CopyTo(TempBuffer, 0)

        Dim NewIndex As Integer = 0
        Dim X As Integer, Y As Integer, I As Integer, J As Integer, Pos As Integer
        Dim Red As Double, Green As Double, Blue As Double, Value As Double
        For Y = 0 To m_Height - 1
            For X = 0 To m_Width - 1
                Red = 0
                Green = 0
                Blue = 0
                Value = 0
                For J = -Size To Size
                    For I = -Size To Size
                        Dim NewX As Integer = X + I
                        Dim NewY As Integer = Y + J
                        If NewX >= 0 And NewX < m_Width And NewY >= 0 And NewY < m_Height Then
                            Pos = m_Channels * (NewX + NewY * m_Width)
                            Red += TempBuffer(Pos + 0)
                            Green += TempBuffer(Pos + 1)
                            Blue += TempBuffer(Pos + 2)
                            Value += 1
                        End If
                    Next I
                Next J
                ' The centre pixel is always inside the image, so Value is at least 1 here.
                If Value > 0 Then
                    m_Pixels(NewIndex + 0) = CByte(Red / Value)
                    m_Pixels(NewIndex + 1) = CByte(Green / Value)
                    m_Pixels(NewIndex + 2) = CByte(Blue / Value)
                End If
                NewIndex += m_Channels
            Next X
        Next Y
        m_State = ControlState.NormalPixels
    End Sub ' FilterAverage

    ''' <summary>
    ''' Builds a 3×3 kernel of ones with a centre weight Koef and runs it through Filter3. Level 100
    ''' gives Koef 1, so all nine weights are equal; Level 0 gives 2, which favours the centre.
    ''' Levels outside 0..100 return early.
    ''' </summary>
    Friend Sub FilterBlur(ByVal Level As Double)
        If Level < 0 Or Level > 100 Then Exit Sub
        Dim Koef As Double = 1 + (100 - Level) / 100
        Dim Filter As New Matrix(1, New Double() {1, 1, 1, 1, Koef, 1, 1, 1, 1})
        Filter3(Filter)
    End Sub ' FilterBlur

    ''' <summary>
    ''' Maps each direction value to its Matrix.Difference kernel and leaves the work, including the
    ''' busy-state check, to Filter3; a value that matches no branch changes nothing.
    ''' </summary>
    Friend Sub FilterDifference(ByVal Type As Filter.DifferenceType)
        If Type = Filter.DifferenceType.North Then
            Filter3(Matrix.Difference.North)
        ElseIf Type = Filter.DifferenceType.NorthWest Then
            Filter3(Matrix.Difference.NorthWest)
        ElseIf Type = Filter.DifferenceType.West Then
            Filter3(Matrix.Difference.West)
        ElseIf Type = Filter.DifferenceType.SouthWest Then
            Filter3(Matrix.Difference.SouthWest)
        ElseIf Type = Filter.DifferenceType.South Then
            Filter3(Matrix.Difference.South)
        ElseIf Type = Filter.DifferenceType.SouthEast Then
            Filter3(Matrix.Difference.SouthEast)
        ElseIf Type = Filter.DifferenceType.East Then
            Filter3(Matrix.Difference.East)
        ElseIf Type = Filter.DifferenceType.NorthEast Then
            Filter3(Matrix.Difference.NorthEast)
        End If
    End Sub ' FilterDifference

    ''' <summary>
    ''' Same dispatch as FilterDifference for the three Matrix.HighPass kernels; any other value
    ''' does nothing.
    ''' </summary>
    Friend Sub FilterHighPass(ByVal Type As Filter.HighPassType)
        If Type = Filter.HighPassType.Low Then
            Filter3(Matrix.HighPass.Low)
        ElseIf Type = Filter.HighPassType.Medium Then
            Filter3(Matrix.HighPass.Medium)
        ElseIf Type = Filter.HighPassType.High Then
            Filter3(Matrix.HighPass.High)
        End If
    End Sub ' FilterHighPass

    ''' <summary>
    ''' Sends the vertical or horizontal Matrix.Isotropic kernel to Filter3; any other value does
    ''' nothing.
    ''' </summary>
    Friend Sub FilterIsotropic(ByVal Type As Filter.IsotropicType)
        If Type = Filter.IsotropicType.Vertical Then
            Filter3(Matrix.Isotropic.Vertical)
        ElseIf Type = Filter.IsotropicType.Horizontal Then
            Filter3(Matrix.Isotropic.Horizontal)
        End If
    End Sub ' FilterIsotropic

    ''' <summary>
    ''' Sends the low or high Matrix.Laplas kernel to Filter3; any other value does nothing.
    ''' </summary>
    Friend Sub FilterLaplas(ByVal Type As Filter.LaplasType)
        If Type = Filter.LaplasType.Low Then
            Filter3(Matrix.Laplas.Low)
        ElseIf Type = Filter.LaplasType.High Then
            Filter3(Matrix.Laplas.High)
        End If
    End Sub ' FilterLaplas
#End Region ' FILTERS PROC
End Class ' PhotoEx
