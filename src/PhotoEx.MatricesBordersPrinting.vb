' Supplies 3x3 convolution kernels, each carrying a normalising factor recomputed from its
' entries, along with grouped sets of fixed kernels, and implements framing, compositing and
' printing of the photo. Framing rebuilds the pixel buffer at a larger size, copying the photo
' into its centre and filling the margin from a border artwork cut into a three-by-three grid.
' Printing either sends the current bitmap straight to the page, centred and scaled to fit, or
' first resamples the photo into a new instance at a requested dots per inch and prints that. Each
' operation first claims a busy value of m_State through UpdateState and returns at once if that
' fails. When done, it sets the matching normal value: pixel work uses the Pixels pair and bitmap
' work the Bitmap pair. The resampled print path runs PrintImage, DrawPhoto, PrintImage again with
' -1, then the PrintPage handler and ComputePrintableRectangle.
Option Explicit On 

Imports System.Drawing.Drawing2D

Partial Friend NotInheritable Class PhotoEx

#Region " Public Enumerations "

    ''' <summary>
    ''' Specifies Photo internal state.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum ControlState
        ''' <summary>
        ''' Busy values are held while an operation owns the pixel buffer or bitmap; DrawBorders
        ''' goes from BusyPixels back to NormalPixels, and the drawing and printing methods go from
        ''' BusyBitmap back to NormalBitmap.
        ''' </summary>
        NormalPixels = 0
        NormalBitmap = 1
        BusyPixels = 2
        BusyBitmap = 3
    End Enum

    ''' <summary>
    ''' Specifies Texture identifier (Type).
    ''' </summary>
    ''' <remarks></remarks>
    Friend Enum Texture
        Noise = 0
        NoiseSoft = 1
        NoiseDense = 2
        NoiseWaves = 3
        NoiseWavesSoft = 4
        NoiseWavesDense = 5
    End Enum

#End Region

#Region " Public Fields "

#End Region

#Region " Friend Class Matrix "

    ''' <summary>
    ''' Represents a matrix used by convolution operation. 
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class Matrix

#Region " Public Fields "

        ''' <summary>
        ''' Id 0 marks a matrix as unusable: IsValid needs a positive Id, and the constructor taking
        ''' values leaves Id at 0 unless it gets exactly nine.
        ''' </summary>
        Private Id As Integer = 0
        ''' <summary>
        ''' Indexed as Array(x, y), column first, each index from 0 to 2.
        ''' </summary>
        Private Array(,) As Double
        ''' <summary>
        ''' Reciprocal of the sum of all nine entries, or 1 when that sum is near zero; kept current
        ''' by Update after every change.
        ''' </summary>
        Private Koef As Double

        ''' <summary>
        ''' Nine ones with Id 0: Koef becomes 1/9 but IsValid returns False, so this value can stand
        ''' for no kernel.
        ''' </summary>
        Friend Shared None As New Matrix(0, New Double() {1, 1, 1, 1, 1, 1, 1, 1, 1})

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Starts as the box of ones with Koef 1/9, the same value Update would compute, so no
        ''' Update call is needed.
        ''' </summary>
        Sub New(ByVal NewId As Integer)

            Array = New Double(2, 2) {{1, 1, 1}, {1, 1, 1}, {1, 1, 1}}
            Koef = 1 / 9
            Id = NewId

        End Sub

        ''' <summary>
        ''' Values are read row by row: the first three fill y = 0 from x = 0 to 2, so Values(5)
        ''' lands in Array(2, 1). With any count other than nine the box of ones, Koef 1/9 and Id 0
        ''' remain.
        ''' </summary>
        Sub New(ByVal NewId As Integer, ByVal Values() As Double)

            Array = New Double(2, 2) {{1, 1, 1}, {1, 1, 1}, {1, 1, 1}}
            Koef = 1 / 9
            If Values.Length <> 9 Then Exit Sub

            Id = NewId
            Dim index As Integer = 0
            For y As Integer = 0 To 2
                For x As Integer = 0 To 2
                    Array(x, y) = Values(index)
                    index += 1
                Next
            Next
            ' Koef must follow the new entries; for example LowPass.Low sums to 16, giving 1/16.
            Update()

        End Sub

        ''' <summary>
        ''' Sums the entries and inverts the sum. Sums closer to zero than 0.0001 are replaced by 1
        ''' first, so zero-sum kernels such as Sobel, Prewitt or LineDetection get Koef 1 instead of
        ''' an infinite factor.
        ''' </summary>
        Public Sub Update()

            Koef = 0
            For y As Integer = 0 To 2
                For x As Integer = 0 To 2
                    Koef += Array(x, y)
                Next
            Next
            If Math.Abs(Koef) < 0.0001 Then Koef = 1
            Koef = 1 / Koef

        End Sub

        ''' <summary>
        ''' Coordinates outside 0 to 2 are ignored silently. An accepted write recomputes Koef, so
        ''' changing an entry of one of the shared kernels below changes it, and its factor, for
        ''' every user.
        ''' </summary>
        Friend Sub SetValue(ByVal X As Integer, ByVal Y As Integer, ByVal Value As Double)

            If X < 0 Or X > 2 Or Y < 0 Or Y > 2 Then Exit Sub
            Array(X, Y) = Value
            Update()

        End Sub

        ''' <summary>
        ''' Returns 0 for coordinates outside 0 to 2 rather than throwing, so a caller cannot tell
        ''' an out-of-range read from a zero entry.
        ''' </summary>
        Friend Function GetValue(ByVal X As Integer, ByVal Y As Integer) As Double

            If X < 0 Or X > 2 Or Y < 0 Or Y > 2 Then Return 0
            Return Array(X, Y)

        End Function

        Friend Function GetKoef() As Double

            Return Koef

        End Function

        ''' <summary>
        ''' True whenever Id is positive, which holds for every kernel in the nested sets below;
        ''' False for None and for a matrix whose value array had the wrong length.
        ''' </summary>
        Friend Function IsValid() As Boolean

            Return Id > 0

        End Function

#End Region

#Region " Internal Constant Matrices "

        ''' <summary>
        ''' Represents a collection of 8 matrices used by detecting slanted difference techniques.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Difference

            ''' <summary>
            ''' All eight share -2 at the centre with six other entries summing to +2, so each sums
            ''' to zero and Update gives Koef 1.
            ''' </summary>
            Friend Shared North, NorthWest, West, SouthWest, South, SouthEast, East, NorthEast As Matrix

            ''' <summary>
            ''' Runs once, the first time any member of this nested class is used; the other sets
            ''' below are built the same way.
            ''' </summary>
            Shared Sub New()

                North = New Matrix(10, New Double() {1, 1, 1, 1, -2, 1, -1, -1, -1})
                NorthWest = New Matrix(11, New Double() {1, 1, 1, -1, -2, 1, -1, -1, 1})
                West = New Matrix(12, New Double() {-1, 1, 1, -1, -2, 1, -1, 1, 1})
                SouthWest = New Matrix(13, New Double() {-1, -1, 1, -1, -2, 1, 1, 1, 1})
                South = New Matrix(14, New Double() {-1, -1, -1, 1, -2, 1, 1, 1, 1})
                SouthEast = New Matrix(15, New Double() {1, -1, -1, 1, -2, -1, 1, 1, 1})
                East = New Matrix(16, New Double() {1, 1, -1, 1, -2, -1, 1, 1, -1})
                NorthEast = New Matrix(17, New Double() {1, 1, 1, 1, -2, -1, 1, -1, -1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 3 matrices used by reinforced oscillation techniques.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class HighPass

            ''' <summary>
            ''' Sums are 1 for all three (Low: 0 + 1 + 0 by rows; High: -8 + 9), so Koef is 1 and
            ''' results are not rescaled.
            ''' </summary>
            Friend Shared Low, Medium, High As Matrix

            Shared Sub New()

                Low = New Matrix(20, New Double() {1, -2, 1, -2, 5, -2, 1, -2, 1})
                Medium = New Matrix(21, New Double() {0, -1, 0, -1, 5, -1, 0, -1, 0})
                High = New Matrix(22, New Double() {-1, -1, -1, -1, 9, -1, -1, -1, -1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 3 matrices used by smoothing techniques.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class LowPass

            ''' <summary>
            ''' Sums 16, 10 and 9 give Koef 1/16, 1/10 and 1/9, so the weights applied sum to one
            ''' and a flat area keeps its value.
            ''' </summary>
            Friend Shared Low, Medium, High As Matrix

            Shared Sub New()

                Low = New Matrix(30, New Double() {1, 2, 1, 2, 4, 2, 1, 2, 1})
                Medium = New Matrix(31, New Double() {1, 1, 1, 1, 2, 1, 1, 1, 1})
                High = New Matrix(32, New Double() {1, 1, 1, 1, 1, 1, 1, 1, 1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 2 matrices used by Laplas Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Laplas

            ''' <summary>
            ''' Both sum to zero (Low rows 1 - 2 + 1, -2 + 4 - 2, 1 - 2 + 1; High 1 + 1 + 1 + 1 -
            ''' 4), so Koef is 1.
            ''' </summary>
            Friend Shared Low, High As Matrix

            Shared Sub New()

                Low = New Matrix(40, New Double() {1, -2, 1, -2, 4, -2, 1, -2, 1})
                High = New Matrix(41, New Double() {0, 1, 0, 1, -4, 1, 0, 1, 0})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 2 matrices used by Sobel Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Sobel

            ''' <summary>
            ''' With column-first storage, Vertical responds to change along x and Horizontal to
            ''' change along y; both sum to zero, so Koef is 1.
            ''' </summary>
            Friend Shared Vertical, Horizontal As Matrix

            Shared Sub New()

                Vertical = New Matrix(50, New Double() {-1, 0, 1, -2, 0, 2, -1, 0, 1})
                Horizontal = New Matrix(51, New Double() {-1, -2, -1, 0, 0, 0, 1, 2, 1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 2 matrices used by Prewitt Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Prewitt

            ''' <summary>
            ''' Same layout as Sobel with equal weights along each edge; Koef is again 1.
            ''' </summary>
            Friend Shared Vertical, Horizontal As Matrix

            Shared Sub New()

                Vertical = New Matrix(60, New Double() {-1, 0, 1, -1, 0, 1, -1, 0, 1})
                Horizontal = New Matrix(61, New Double() {-1, -1, -1, 0, 0, 0, 1, 1, 1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 2 matrices used by Roberts Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Roberts

            ''' <summary>
            ''' Only a 2x2 corner is non-zero: Diagonal1 has 1 at (2, 1) and -1 at (1, 2), Diagonal2
            ''' has 1 at the centre and -1 at (2, 2); both sum to zero.
            ''' </summary>
            Friend Shared Diagonal1, Diagonal2 As Matrix

            Shared Sub New()

                Diagonal1 = New Matrix(70, New Double() {0, 0, 0, 0, 0, 1, 0, -1, 0})
                Diagonal2 = New Matrix(71, New Double() {0, 0, 0, 0, 1, 0, 0, 0, -1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 2 matrices used by Isotropic Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Isotropic

            ''' <summary>
            ''' Uses 1.4142135, the square root of two, where Sobel uses 2; the sum stays zero and
            ''' Koef 1.
            ''' </summary>
            Friend Shared Vertical, Horizontal As Matrix

            Shared Sub New()

                Vertical = New Matrix(80, New Double() {-1, 0, 1, -1.4142135, 0, 1.4142135, -1, 0, 1})
                Horizontal = New Matrix(81, New Double() {-1, -1.4142135, -1, 0, 0, 0, 1, 1.4142135, 1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 4 matrices used by Line Detector Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class LineDetection

            ''' <summary>
            ''' Each kernel weights one line of three cells by 2 and the other six by -1, summing to
            ''' zero, so Koef is 1.
            ''' </summary>
            Friend Shared Vertical, Horizontal, Diagonal1, Diagonal2 As Matrix

            Shared Sub New()

                Vertical = New Matrix(90, New Double() {-1, 2, -1, -1, 2, -1, -1, 2, -1})
                Horizontal = New Matrix(91, New Double() {-1, -1, -1, 2, 2, 2, -1, -1, -1})
                Diagonal1 = New Matrix(92, New Double() {2, -1, -1, -1, 2, -1, -1, -1, 2})
                Diagonal2 = New Matrix(93, New Double() {-1, -1, 2, -1, 2, -1, 2, -1, -1})

            End Sub

        End Class

        ''' <summary>
        ''' Represents a collection of 8 matrices used by Relief Filter.
        ''' </summary>
        ''' <remarks></remarks>
        Friend Class Relief

            ''' <summary>
            ''' Each pairs a 2 with a -1 on the opposite side of the outer ring, centre 0; the sum
            ''' is 1, so Koef is 1.
            ''' </summary>
            Friend Shared North, NorthWest, West, SouthWest, South, SouthEast, East, NorthEast As Matrix

            Shared Sub New()

                North = New Matrix(110, New Double() {0, 2, 0, 0, 0, 0, 0, -1, 0})
                NorthWest = New Matrix(111, New Double() {0, 0, 2, 0, 0, 0, -1, 0, 0})
                West = New Matrix(112, New Double() {0, 0, 0, -1, 0, 2, 0, 0, 0})
                SouthWest = New Matrix(113, New Double() {-1, 0, 0, 0, 0, 0, 0, 0, 2})
                South = New Matrix(114, New Double() {0, -1, 0, 0, 0, 0, 0, 2, 0})
                SouthEast = New Matrix(115, New Double() {0, 0, -1, 0, 0, 0, 2, 0, 0})
                East = New Matrix(116, New Double() {0, 0, 0, 2, 0, -1, 0, 0, 0})
                NorthEast = New Matrix(117, New Double() {2, 0, 0, 0, 0, 0, 0, 0, -1})

            End Sub

        End Class

#End Region

    End Class

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Pads the image with a frame taken from a resource artwork, growing m_Width and m_Height by
    ''' twice the border cell size.
    ''' </summary>
    Friend Sub DrawBorders(ByVal Type As Draw.BorderType)

        ' Returns without changing m_State when UpdateState refuses; every later path resets it to
        ' NormalPixels.
        If Not UpdateState(ControlState.BusyPixels) Then Exit Sub
        Dim BorderImage As Resources.Item.Image = Nothing

        ' Index stays -1 for a Type with no matching path, and the method then only restores the
        ' state.
        Dim Index As Integer = -1
        If Type = Draw.BorderType.SimpleThin Then Index = m_Resources.IndexOf("Images\Borders\Simple\Thin")
        If Type = Draw.BorderType.SimpleMedium Then Index = m_Resources.IndexOf("Images\Borders\Simple\Medium")
        If Type = Draw.BorderType.SimpleWide Then Index = m_Resources.IndexOf("Images\Borders\Simple\Wide")
        If Type = Draw.BorderType.EmbossThin Then Index = m_Resources.IndexOf("Images\Borders\Emboss\Thin")
        If Type = Draw.BorderType.EmbossMedium Then Index = m_Resources.IndexOf("Images\Borders\Emboss\Medium")
        If Type = Draw.BorderType.EmbossWide Then Index = m_Resources.IndexOf("Images\Borders\Emboss\Wide")
        If Type = Draw.BorderType.FlatThin Then Index = m_Resources.IndexOf("Images\Borders\Flat\Thin")
        If Type = Draw.BorderType.FlatMedium Then Index = m_Resources.IndexOf("Images\Borders\Flat\Medium")
        If Type = Draw.BorderType.FlatWide Then Index = m_Resources.IndexOf("Images\Borders\Flat\Wide")
        If Type = Draw.BorderType.BrownThin Then Index = m_Resources.IndexOf("Images\Borders\Brown\Thin")
        If Type = Draw.BorderType.BrownMedium Then Index = m_Resources.IndexOf("Images\Borders\Brown\Medium")
        If Type = Draw.BorderType.BrownWide Then Index = m_Resources.IndexOf("Images\Borders\Brown\Wide")
        If Type = Draw.BorderType.BlueThin Then Index = m_Resources.IndexOf("Images\Borders\Blue\Thin")
        If Type = Draw.BorderType.BlueMedium Then Index = m_Resources.IndexOf("Images\Borders\Blue\Medium")
        If Type = Draw.BorderType.BlueWide Then Index = m_Resources.IndexOf("Images\Borders\Blue\Wide")
        If Type = Draw.BorderType.GrayscaleThin Then Index = m_Resources.IndexOf("Images\Borders\Grayscale\Thin")
        If Type = Draw.BorderType.GrayscaleMedium Then Index = m_Resources.IndexOf("Images\Borders\Grayscale\Medium")
        If Type = Draw.BorderType.GrayscaleWide Then Index = m_Resources.IndexOf("Images\Borders\Grayscale\Wide")

        ' A negative Index leaves BorderImage Nothing, so the pixel buffer and size stay as they
        ' were.
        If Index >= 0 Then BorderImage = DirectCast(m_Resources.GetAt(Index), Resources.Item.Image)
        If Not BorderImage Is Nothing Then

            Dim left, top, BorderWidth, BorderHeight, topleft, bottomleft, bottomright, topright, newWidth, newHeight, x, y, pixelIndex, X1, Y1, X2, Y2 As Integer
            Dim newPixels() As Byte
            ' The artwork is a 3x3 grid of cells: corners go to frame corners, middle-edge cells
            ' are tiled along the sides. CInt rounds to nearest, so a 100-pixel-wide artwork gives
            ' 33 and a 50-pixel one 17.
            BorderWidth = CInt(BorderImage.Width / 3)
            BorderHeight = CInt(BorderImage.Height / 3)

            ' Example: a 640x480 photo with a 30x30 artwork (10x10 cells) becomes 660x500.
            newWidth = m_Width + 2 * BorderWidth
            newHeight = m_Height + 2 * BorderHeight
            ReDim newPixels(m_Channels * newWidth * newHeight - 1)

            pixelIndex = 0
            ' Copies the old buffer into the centre, offset by the cell size; only the first three
            ' bytes of each pixel are written here and in the frame loops, while pixelIndex
            ' advances by m_Channels.
            For y = 0 To m_Height - 1
                For x = 0 To m_Width - 1
                    left = x + BorderWidth : top = y + BorderHeight
                    topleft = m_Channels * (left + (top * newWidth))
                    newPixels(topleft + 0) = m_Pixels(pixelIndex + 0)
                    newPixels(topleft + 1) = m_Pixels(pixelIndex + 1)
                    newPixels(topleft + 2) = m_Pixels(pixelIndex + 2)
                    pixelIndex += m_Channels
                Next
            Next

            ' Each artwork corner lands in the matching frame corner unmirrored, because the
            ' offset from the image edge is kept on both sides.
            For y = 0 To BorderHeight - 1
                For x = 0 To BorderWidth - 1
                    X1 = x : Y1 = y
                    topleft = m_Channels * (X1 + Y1 * newWidth)
                    newPixels(topleft + 0) = BorderImage.GetRed(x, y)
                    newPixels(topleft + 1) = BorderImage.GetGreen(x, y)
                    newPixels(topleft + 2) = BorderImage.GetBlue(x, y)
                    X1 = newWidth - 1 - x : Y1 = y
                    topright = m_Channels * (X1 + Y1 * newWidth)
                    newPixels(topright + 0) = BorderImage.GetRed(BorderImage.Width - 1 - x, y)
                    newPixels(topright + 1) = BorderImage.GetGreen(BorderImage.Width - 1 - x, y)
                    newPixels(topright + 2) = BorderImage.GetBlue(BorderImage.Width - 1 - x, y)
                    X1 = newWidth - 1 - x : Y1 = newHeight - 1 - y
                    bottomright = m_Channels * (X1 + Y1 * newWidth)
                    newPixels(bottomright + 0) = BorderImage.GetRed(BorderImage.Width - 1 - x, BorderImage.Height - 1 - y)
                    newPixels(bottomright + 1) = BorderImage.GetGreen(BorderImage.Width - 1 - x, BorderImage.Height - 1 - y)
                    newPixels(bottomright + 2) = BorderImage.GetBlue(BorderImage.Width - 1 - x, BorderImage.Height - 1 - y)
                    X1 = x : Y1 = newHeight - 1 - y
                    bottomleft = m_Channels * (X1 + Y1 * newWidth)
                    newPixels(bottomleft + 0) = BorderImage.GetRed(x, BorderImage.Height - 1 - y)
                    newPixels(bottomleft + 1) = BorderImage.GetGreen(x, BorderImage.Height - 1 - y)
                    newPixels(bottomleft + 2) = BorderImage.GetBlue(x, BorderImage.Height - 1 - y)
                Next
            Next

            ' Left and right columns between the corners tile the artwork's middle row band. Mod
            ' binds tighter than +, so Y2 = BorderHeight + (y Mod BorderHeight): with BorderHeight
            ' 10, y = 10, the first row here, reads row 10 and y = 25 reads row 15.
            For x = 0 To BorderWidth - 1
                For y = BorderHeight To newHeight - 1 - BorderHeight
                    X1 = x : Y1 = y
                    topleft = m_Channels * (X1 + Y1 * newWidth)
                    Y2 = BorderHeight + y Mod BorderHeight
                    newPixels(topleft + 0) = BorderImage.GetRed(x, Y2)
                    newPixels(topleft + 1) = BorderImage.GetGreen(x, Y2)
                    newPixels(topleft + 2) = BorderImage.GetBlue(x, Y2)
                    X1 = newWidth - 1 - x : Y1 = y
                    topright = m_Channels * (X1 + Y1 * newWidth)
                    ' newWidth - 1 - x and BorderImage.Width - 1 - x both count from the right
                    ' edge, so the outermost artwork column lands on the outermost frame column.
                    newPixels(topright + 0) = BorderImage.GetRed(BorderImage.Width - 1 - x, Y2)
                    newPixels(topright + 1) = BorderImage.GetGreen(BorderImage.Width - 1 - x, Y2)
                    newPixels(topright + 2) = BorderImage.GetBlue(BorderImage.Width - 1 - x, Y2)
                Next
            Next

            ' Top and bottom rows between the corners tile the middle column band with X2 =
            ' BorderWidth + (x Mod BorderWidth); the bottom row reads the artwork from its last
            ' row upward.
            For y = 0 To BorderHeight - 1
                For x = BorderWidth To newWidth - BorderWidth - 1
                    X1 = x : Y1 = y
                    topleft = m_Channels * (X1 + Y1 * newWidth)
                    X2 = BorderWidth + x Mod BorderWidth
                    newPixels(topleft + 0) = BorderImage.GetRed(X2, y)
                    newPixels(topleft + 1) = BorderImage.GetGreen(X2, y)
                    newPixels(topleft + 2) = BorderImage.GetBlue(X2, y)
                    X1 = x : Y1 = newHeight - 1 - y
                    bottomleft = m_Channels * (X1 + Y1 * newWidth)
                    newPixels(bottomleft + 0) = BorderImage.GetRed(X2, BorderImage.Height - 1 - y)
                    newPixels(bottomleft + 1) = BorderImage.GetGreen(X2, BorderImage.Height - 1 - y)
                    newPixels(bottomleft + 2) = BorderImage.GetBlue(X2, BorderImage.Height - 1 - y)
                Next
            Next

            ' The size fields change only after the new buffer is complete, so the loops above use
            ' the old m_Width and m_Height throughout.
            m_Width = newWidth
            m_Height = newHeight
            ReDim m_Pixels(m_Channels * m_Width * m_Height - 1)
            newPixels.CopyTo(m_Pixels, 0)

        End If
        ' Reached both after framing and when no artwork was found.
        m_State = ControlState.NormalPixels

    End Sub

    ''' <summary>
    ''' Draws the argument's bitmap, scaled into Rectangle, onto this instance's bitmap.
    ''' </summary>
    Friend Sub DrawPhoto(ByRef PhotoEx As PhotoEx, ByVal Rectangle As Rectangle, ByVal SmoothingMode As SmoothingMode)

        If Not PhotoEx.IsValid() Then Exit Sub
        ' The argument is locked before this instance; if this instance cannot be locked, the
        ' argument is set back to NormalBitmap rather than left busy.
        If Not PhotoEx.UpdateState(ControlState.BusyBitmap) Then Exit Sub
        If Not UpdateState(ControlState.BusyBitmap) Then
            PhotoEx.m_State = ControlState.NormalBitmap
            Exit Sub
        End If

        ' The Graphics draws into m_Bitmap itself, so the result stays in the bitmap after
        ' Dispose.
        Dim gr As Graphics = Graphics.FromImage(Me.m_Bitmap)
        gr.SmoothingMode = SmoothingMode
        ' SmoothingMode does not reach DrawImage, so None scales by nearest neighbour here.
        If SmoothingMode = SmoothingMode.None Then gr.InterpolationMode = InterpolationMode.NearestNeighbor
        gr.DrawImage(PhotoEx.m_Bitmap, Rectangle)
        gr.Dispose()

        ' Both states are released only after drawing completes.
        PhotoEx.m_State = ControlState.NormalBitmap
        m_State = ControlState.NormalBitmap

    End Sub

    ''' <summary>
    ''' Fits the photo inside ClipRectangle with its aspect ratio kept, centres it, and returns the
    ''' result through the ByRef argument.
    ''' </summary>
    Friend Sub ComputePrintableRectangle(ByVal ClipRectangle As RectangleF, ByRef PrintableRectangle As RectangleF)

        Dim left, top, right, bottom, scale, newWidth, newHeight, centerX, centerY As Double
        ' compute rectangle scale to fit the printable rectangle into PageBounds 
        scale = Math.Min(CDbl(ClipRectangle.Width) / GetWidth(), CDbl(ClipRectangle.Height) / GetHeight())
        ' The smaller ratio makes the limiting side fill the clip. Example: clip 0, 0, 800, 600
        ' and a 400x200 photo give scale min(2, 3) = 2, size 800x400, centre (400, 300), so the
        ' rectangle starts at (0, 100).
        centerX = (ClipRectangle.Left + ClipRectangle.Right) / 2
        centerY = (ClipRectangle.Top + ClipRectangle.Bottom) / 2
        ' The 0.0001 scale floor and the 2 to 32000 limits below act on each side separately, so a
        ' clamped side can change the aspect ratio.
        newWidth = GetWidth() * Math.Max(0.0001, scale)
        newHeight = GetHeight() * Math.Max(0.0001, scale)

        If newWidth < 2 Then newWidth = 2
        If newHeight < 2 Then newHeight = 2
        If newWidth > 32000 Then newWidth = 32000
        If newHeight > 32000 Then newHeight = 32000

        left = centerX - newWidth / 2
        top = centerY - newHeight / 2
        right = centerX + newWidth / 2
        bottom = centerY + newHeight / 2
        PrintableRectangle = New RectangleF(left, top, right - left, bottom - top)

    End Sub

    ''' <summary>
    ''' PrintPage handler attached only around one Print call in PrintImage; it draws a single page,
    ''' and since HasMorePages stays False the job ends after it.
    ''' </summary>
    Friend Sub OnPrintPhoto(ByVal sender As Object, ByVal ev As System.Drawing.Printing.PrintPageEventArgs)

        ' When the busy state cannot be taken the handler returns without drawing, so the page
        ' comes out empty and m_State is untouched.
        If Not UpdateState(ControlState.BusyBitmap) Then Exit Sub

        Dim Bitmap As Bitmap = Nothing
        ' UpdateRegBitmap receives an empty variable, and what it leaves there is what gets
        ' printed.
        UpdateRegBitmap(Bitmap)

        Dim PrintableRectangle As RectangleF
        ComputePrintableRectangle(ev.Graphics.VisibleClipBounds, PrintableRectangle)

        ' No smoothing and nearest-neighbour sampling keep pixel edges sharp when the bitmap is
        ' stretched onto the page.
        ev.Graphics.SmoothingMode = SmoothingMode.None
        ev.Graphics.InterpolationMode = InterpolationMode.NearestNeighbor
        ev.Graphics.DrawImage(Bitmap, PrintableRectangle)
        m_State = ControlState.NormalBitmap

    End Sub

    ''' <summary>
    ''' Dpi from 1 to 10000 means resample first; any other value prints the current bitmap as it
    ''' is.
    ''' </summary>
    Friend Sub PrintImage(ByRef PrintDocument As Printing.PrintDocument, ByVal Dpi As Integer)

        If Dpi < 1 Or Dpi > 10000 Then
            ' The handler is attached only for this Print call and removed afterwards, even when
            ' Print throws, and the error then reaches the caller. This way repeated calls do not
            ' stack handlers.
            AddHandler PrintDocument.PrintPage, AddressOf OnPrintPhoto
            Try
                PrintDocument.Print()
            Finally
                RemoveHandler PrintDocument.PrintPage, AddressOf OnPrintPhoto
            End Try
        Else
            ' The photo is taken as 96 pixels per inch: at Dpi 300 a 960x480 photo becomes
            ' 3000x1500.
            Dim width As Integer = CInt(Dpi * GetWidth() / 96)
            Dim height As Integer = CInt(Dpi * GetHeight() / 96)
            ' The temporary copy starts white, and m_Registered is copied so it prints with the
            ' same setting as this instance.
            Dim PhotoEx As New PhotoEx(width, height, System.Drawing.Color.White)
            PhotoEx.m_Registered = m_Registered
            ' Me is the source here; SmoothingMode.None makes DrawPhoto scale by nearest
            ' neighbour.
            PhotoEx.DrawPhoto(Me, New Rectangle(0, 0, width, height), SmoothingMode.None)
            ' Passing -1 takes the direct branch, so the recursion stops after one level.
            PhotoEx.PrintImage(PrintDocument, -1)
        End If

    End Sub

#End Region

End Class
