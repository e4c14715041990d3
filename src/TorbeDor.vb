' Exposes image operations through six sealed front classes (Adjust, Effect, Filter, Transform,
' Draw and Print). Each is built from a Photo, keeps the PhotoEx found in that Photo's m_Photo,
' and forwards every method call to it. Most arguments pass through unchanged; the few that are
' altered or fixed (Temperature, Mosaic, the Double Threshold, both Crop paths) are marked where
' they occur. Filter, Transform and Draw declare enums whose values go straight to PhotoEx as
' selectors. Draw and Print also hold settings that are read when each call runs, so those
' settings must be assigned before the calls they should affect.
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

''' <summary>
''' Holds no state beyond the PhotoEx and checks none of its arguments, so any limits on Level, Hue
''' and the rest are left to PhotoEx. Temperature is the only method here that adds an argument of
''' its own.
''' </summary>
Public NotInheritable Class Adjust

    Friend m_Photo As PhotoEx = Nothing

    ''' <summary>
    ''' Reads the PhotoEx out of the given Photo once; Photo is never reassigned, so ByRef has no
    ''' visible effect, and later calls use the value read here.
    ''' </summary>
    Public Sub New(ByRef Photo As Photo)
        m_Photo = Photo.m_Photo
    End Sub

    Public Sub Autocontrast()
        m_Photo.Autocontrast()
    End Sub

    Public Sub Autolevels()
        m_Photo.Autolevels()
    End Sub

    Public Sub BalanceHLS(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double)
        m_Photo.BalanceHLS(Hue, Lightness, Saturation)
    End Sub

    Public Sub Blue(ByVal Level As Integer)
        m_Photo.Blue(Level)
    End Sub

    Public Sub Brightness(ByVal Level As Integer)
        m_Photo.Brightness(Level)
    End Sub

    Public Sub Colorize(ByVal Red As Byte, ByVal Green As Byte, ByVal Blue As Byte)
        m_Photo.Colorize(Red, Green, Blue)
    End Sub

    Public Sub Contrast(ByVal Level As Double)
        m_Photo.Contrast(Level)
    End Sub

    Public Sub Desaturate()
        m_Photo.Desaturate()
    End Sub

    Public Sub Equalize(ByVal Level As Double)
        m_Photo.Equalize(Level)
    End Sub

    Public Sub Gamma(ByVal Level As Double)
        m_Photo.Gamma(Level)
    End Sub

    Public Sub Green(ByVal Level As Integer)
        m_Photo.Green(Level)
    End Sub

    Public Sub Hue(ByVal Hue As Double)
        m_Photo.Hue(Hue)
    End Sub

    Public Sub Intensity()
        m_Photo.Intensity()
    End Sub

    Public Sub Invert()
        m_Photo.Invert()
    End Sub

    Public Sub Lightness(ByVal Lightness As Double)
        m_Photo.Lightness(Lightness)
    End Sub

    Public Sub Red(ByVal Level As Integer)
        m_Photo.Red(Level)
    End Sub

    Public Sub Saturation(ByVal Saturation As Double)
        m_Photo.Saturation(Saturation)
    End Sub

    ''' <summary>
    ''' The second argument to PhotoEx.Temperature is fixed to False, so callers of this class
    ''' cannot reach the other setting.
    ''' </summary>
    Public Sub Temperature(ByVal Level As Double)
        m_Photo.Temperature(Level, False)
    End Sub

End Class

''' <summary>
''' Same pass-through pattern as Adjust; only Mosaic and the Double overload of Threshold change
''' their arguments before forwarding.
''' </summary>
Public NotInheritable Class Effect

    Friend m_Photo As PhotoEx = Nothing

    Public Sub New(ByRef Photo As Photo)
        m_Photo = Photo.m_Photo
    End Sub

    Public Sub AddNoise(ByVal Level As Integer, ByVal Grayscale As Boolean)
        m_Photo.AddNoise(Level, Grayscale)
    End Sub

    Public Sub Diffuse(ByVal Distance As Integer, ByVal Penetration As Double)
        m_Photo.Diffuse(Distance, Penetration)
    End Sub

    Public Sub Dilation(ByVal Value As Integer, ByVal Square As Boolean)
        m_Photo.Dilation(Value, Square)
    End Sub

    Public Sub Emboss(ByVal Angle As Double, ByVal Distance As Integer, ByVal Amount As Double)
        m_Photo.Emboss(Angle, Distance, Amount)
    End Sub

    Public Sub Erosion(ByVal Value As Integer, ByVal Square As Boolean)
        m_Photo.Erosion(Value, Square)
    End Sub

    Public Sub GaussianBlur(ByVal Amount As Integer)
        m_Photo.GaussianBlur(Amount)
    End Sub

    Public Sub Halftones(ByVal Size As Integer, ByVal Level As Double)
        m_Photo.Halftones(Size, Level)
    End Sub

    ''' <summary>
    ''' The flag is inverted on the way through: Realistic = True reaches PhotoEx.Mosaic as False,
    ''' and False arrives as True. Keep this inversion in mind if either side changes.
    ''' </summary>
    Public Sub Mosaic(ByVal Size As Integer, ByVal Realistic As Boolean)
        m_Photo.Mosaic(Size, Not Realistic)
    End Sub

    Public Sub MotionBlur(ByVal Angle As Double, ByVal Amount As Integer)
        m_Photo.MotionBlur(Angle, Amount)
    End Sub

    Public Sub Posterize(ByVal Levels As Integer)
        m_Photo.Posterize(Levels)
    End Sub

    Public Sub RadialBlur(ByVal Angle As Double, ByVal Quality As Integer)
        m_Photo.RadialBlur(Angle, Quality)
    End Sub

    Public Sub Relief(ByVal Angle As Double, ByVal Amount As Double, ByVal Smooth As Double)
        m_Photo.Relief(Angle, Amount, Smooth)
    End Sub

    ''' <summary>
    ''' CInt rounds to the nearest Integer with halves going to the even neighbour, so 127.5 becomes
    ''' 128 and 126.5 becomes 126. A value outside the Integer range raises OverflowException before
    ''' PhotoEx is reached.
    ''' </summary>
    Public Sub Threshold(ByVal Center As Double)
        m_Photo.Threshold(CInt(Center))
    End Sub

    ''' <summary>
    ''' Passes both bounds as given to the two-argument PhotoEx.Threshold, while the Double overload
    ''' sends one rounded value to the one-argument form.
    ''' </summary>
    Public Sub Threshold(ByVal LeftWhite As Integer, ByVal RightWhite As Integer)
        m_Photo.Threshold(LeftWhite, RightWhite)
    End Sub

    Public Sub TraceContours(ByVal Level As Integer, ByVal Threshold As Integer, ByVal Grayscale As Boolean)
        m_Photo.TraceContours(Level, Threshold, Grayscale)
    End Sub

    Public Sub ZoomBlur(ByVal Amount As Double)
        m_Photo.ZoomBlur(Amount)
    End Sub

End Class

''' <summary>
''' Each method maps to the PhotoEx member of the same name with a Filter prefix. The enums below
''' are the only extra content here, and their values are forwarded unchanged.
''' </summary>
Public NotInheritable Class Filter

    Friend m_Photo As PhotoEx = Nothing

    ''' <summary>
    ''' Members step around the compass from North, turning counterclockwise (North, NorthWest, West
    ''' and so on). ReliefType uses the same names with the same numbers, so a value means the same
    ''' direction in both.
    ''' </summary>
    Public Enum DifferenceType As Integer
        North = 0
        NorthWest = 1
        West = 2
        SouthWest = 3
        South = 4
        SouthEast = 5
        East = 6
        NorthEast = 7
    End Enum

    Public Enum HighPassType As Integer
        Low = 0
        Medium = 1
        High = 2
    End Enum

    Public Enum IsotropicType As Integer
        Vertical = 0
        Horizontal = 1
    End Enum

    Public Enum LaplasType As Integer
        Low = 0
        High = 1
    End Enum

    Public Enum LineDetectionType As Integer
        Vertical = 0
        Horizontal = 1
        Diagonal1 = 2
        Diagonal2 = 3
    End Enum

    Public Enum LowPassType As Integer
        Low = 0
        Medium = 1
        High = 2
    End Enum

    ''' <summary>
    ''' None is 0, and the other eight members form three groups: HighPass 1–3, LowPass 4–6 and
    ''' Median 7–8. Positional takes one of these for each of its two slots.
    ''' </summary>
    Public Enum PositionalType As Integer
        None = 0
        HighPassLow = 1
        HighPassMedium = 2
        HighPassHigh = 3
        LowPassLow = 4
        LowPassMedium = 5
        LowPassHigh = 6
        MedianLow = 7
        MedianHigh = 8
    End Enum

    Public Enum PrewittType As Integer
        Vertical = 0
        Horizontal = 1
    End Enum

    Public Enum ReliefType As Integer
        North = 0
        NorthWest = 1
        West = 2
        SouthWest = 3
        South = 4
        SouthEast = 5
        East = 6
        NorthEast = 7
    End Enum

    Public Enum RobertsType As Integer
        Diagonal1 = 0
        Diagonal2 = 1
    End Enum

    Public Enum SobelType As Integer
        Vertical = 0
        Horizontal = 1
    End Enum

    Public Sub New(ByRef Photo As Photo)
        m_Photo = Photo.m_Photo
    End Sub

    Public Sub Average(ByVal Size As Integer)
        m_Photo.FilterAverage(Size)
    End Sub

    Public Sub Blur(ByVal Level As Double)
        m_Photo.FilterBlur(Level)
    End Sub

    Public Sub Difference(ByVal Type As DifferenceType)
        m_Photo.FilterDifference(Type)
    End Sub

    Public Sub HighPass(ByVal Type As HighPassType)
        m_Photo.FilterHighPass(Type)
    End Sub

    Public Sub Isotropic(ByVal Type As IsotropicType)
        m_Photo.FilterIsotropic(Type)
    End Sub

    Public Sub Laplas(ByVal Type As LaplasType)
        m_Photo.FilterLaplas(Type)
    End Sub

    Public Sub LineDetection(ByVal Type As LineDetectionType)
        m_Photo.FilterLineDetection(Type)
    End Sub

    Public Sub LowPass(ByVal Type As LowPassType)
        m_Photo.FilterLowPass(Type)
    End Sub

    Public Sub Maximal(ByVal Size As Integer)
        m_Photo.FilterMaximal(Size)
    End Sub

    Public Sub Median(ByVal Size As Integer)
        m_Photo.FilterMedian(Size)
    End Sub

    Public Sub Minimal(ByVal Size As Integer)
        m_Photo.FilterMinimal(Size)
    End Sub

    Public Sub MostMedian(ByVal Size As Integer)
        m_Photo.FilterMostMedian(Size)
    End Sub

    ''' <summary>
    ''' FilterLess and FilterGreater are independent and may be equal or None; both are forwarded
    ''' with Level without any check.
    ''' </summary>
    Public Sub Positional(ByVal Level As Double, ByVal FilterLess As PositionalType, ByVal FilterGreater As PositionalType)
        m_Photo.FilterPositional(Level, FilterLess, FilterGreater)
    End Sub

    Public Sub Prewitt(ByVal Type As PrewittType)
        m_Photo.FilterPrewitt(Type)
    End Sub

    Public Sub Relief(ByVal Type As ReliefType)
        m_Photo.FilterRelief(Type)
    End Sub

    Public Sub Roberts(ByVal Type As RobertsType)
        m_Photo.FilterRoberts(Type)
    End Sub

    Public Sub Sobel(ByVal Type As SobelType)
        m_Photo.FilterSobel(Type)
    End Sub

    Public Sub Sharpen(ByVal Level As Double)
        m_Photo.FilterSharpen(Level)
    End Sub

End Class

Public NotInheritable Class Transform

    Friend m_Photo As PhotoEx = Nothing

    ''' <summary>
    ''' The numbers are not angles: Clockwise90 is 0, Clockwise180 is 1 and Clockwise270 is 2, so
    ''' any conversion to degrees has to map each value, not multiply it.
    ''' </summary>
    Public Enum RotationType As Integer
        Clockwise90 = 0
        Clockwise180 = 1
        Clockwise270 = 2
    End Enum

    Public Sub New(ByRef Photo As Photo)
        m_Photo = Photo.m_Photo
    End Sub

    Public Sub Autocrop(ByVal Tolerance As Byte)
        m_Photo.Autocrop(Tolerance)
    End Sub

    ''' <summary>
    ''' Forwards the four edges and the fill colour, with the final Crop argument fixed to False.
    ''' Draw.Borders(Size, ...) calls the same Crop but lets the caller choose that flag.
    ''' </summary>
    Public Sub Crop(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer, ByVal Color As System.Drawing.Color)
        m_Photo.Crop(Left, Top, Right, Bottom, Color, False)
    End Sub

    Public Sub Flip(ByVal Vertical As Boolean)
        m_Photo.Flip(Vertical)
    End Sub

    Public Sub Perspective(ByVal Vertical As Boolean, ByVal Angle As Double)
        m_Photo.Perspective(Vertical, Angle)
    End Sub

    Public Sub Reproduce(ByVal Times As Integer, ByVal Smooth As Boolean)
        m_Photo.Reproduce(Times, Smooth)
    End Sub

    Public Sub Rotate(ByVal Type As RotationType)
        m_Photo.Rotate(Type)
    End Sub

    ''' <summary>
    ''' VB picks between the two Rotate overloads by argument type. A plain Integer such as 1 widens
    ''' to Double and selects this angle overload, not Clockwise180, so pass the enum member to get
    ''' a fixed rotation.
    ''' </summary>
    Public Sub Rotate(ByVal Angle As Double)
        m_Photo.Rotate(Angle)
    End Sub

    Public Sub Resize(ByVal NewWidth As Integer, ByVal NewHeight As Integer, ByVal Smooth As Boolean)
        m_Photo.Resize(NewWidth, NewHeight, Smooth)
    End Sub

    Public Sub Shift(ByVal OffsetX As Integer, ByVal OffsetY As Integer)
        m_Photo.Shift(OffsetX, OffsetY)
    End Sub

    Public Sub Skew(ByVal Vertical As Boolean, ByVal Angle As Double)
        m_Photo.Skew(Vertical, Angle)
    End Sub

    Public Sub Twirl(ByVal Angle As Double, ByVal Smooth As Boolean)
        m_Photo.Twirl(Angle, Smooth)
    End Sub

End Class

''' <summary>
''' Keeps the current pen, brush, font and two rendering modes, and passes them to PhotoEx on every
''' call. Changing any of them affects only the calls made afterwards.
''' </summary>
Public NotInheritable Class Draw

    Friend m_Photo As PhotoEx = Nothing

    ''' <summary>
    ''' The defaults are the shared Pens.Black and Brushes.White objects, which GDI+ will not let
    ''' you modify (setting Width on Pens.Black throws). To change them, assign a new Pen or Brush
    ''' through the properties.
    ''' </summary>
    Friend m_Pen As Pen = Pens.Black
    Friend m_Brush As Brush = Brushes.White
    ''' <summary>
    ''' A fresh Arial 8 is created for each Draw instance. The Font setter stores the new reference
    ''' and does nothing with the previous font.
    ''' </summary>
    Friend m_Font As New Font("Arial", 8)
    ''' <summary>
    ''' SmoothMode goes to every shape, image and photo call, whereas TextMode goes only to Text and
    ''' Annotation.
    ''' </summary>
    Friend m_SmoothMode As SmoothingMode = SmoothingMode.None
    Friend m_TextMode As TextRenderingHint = TextRenderingHint.SingleBitPerPixelGridFit

    ''' <summary>
    ''' Twelve placements in two runs: Vertical positions take values 0–5 and Horizontal positions
    ''' take 6–11. DrawAnnotation receives them unchanged.
    ''' </summary>
    Public Enum AlignType As Integer
        VerticalLeftBottom = 0
        VerticalLeft = 1
        VerticalLeftTop = 2
        VerticalRightTop = 3
        VerticalRight = 4
        VerticalRightBottom = 5
        HorizontalLeftTop = 6
        HorizontalTop = 7
        HorizontalRightTop = 8
        HorizontalRightBottom = 9
        HorizontalBottom = 10
        HorizontalLeftBottom = 11
    End Enum

    ''' <summary>
    ''' Eighteen presets, one for each pairing of six styles with three widths. Value mod 3 gives
    ''' the width (0 Thin, 1 Medium, 2 Wide) and value \ 3 gives the style. For example, BlueMedium
    ''' = 13 gives 13 mod 3 = 1 (Medium) and 13 \ 3 = 4 (Blue).
    ''' </summary>
    Public Enum BorderType As Integer
        SimpleThin = 0
        SimpleMedium = 1
        SimpleWide = 2
        EmbossThin = 3
        EmbossMedium = 4
        EmbossWide = 5
        FlatThin = 6
        FlatMedium = 7
        FlatWide = 8
        BrownThin = 9
        BrownMedium = 10
        BrownWide = 11
        BlueThin = 12
        BlueMedium = 13
        BlueWide = 14
        GrayscaleThin = 15
        GrayscaleMedium = 16
        GrayscaleWide = 17
    End Enum

    Public Property SmoothMode() As SmoothingMode
        Get
            Return m_SmoothMode
        End Get
        Set(ByVal value As SmoothingMode)
            m_SmoothMode = value
        End Set
    End Property

    Public Property TextMode() As TextRenderingHint
        Get
            Return m_TextMode
        End Get
        Set(ByVal value As TextRenderingHint)
            m_TextMode = value
        End Set
    End Property

    ''' <summary>
    ''' Stores whatever reference it is given, including Nothing, without a check; the next drawing
    ''' call receives it as is.
    ''' </summary>
    Public Property Pen() As Pen
        Get
            Return m_Pen
        End Get
        Set(ByVal value As Pen)
            m_Pen = value
        End Set
    End Property

    Public Property Brush() As Brush
        Get
            Return m_Brush
        End Get
        Set(ByVal value As Brush)
            m_Brush = value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return m_Font
        End Get
        Set(ByVal value As Font)
            m_Font = value
        End Set
    End Property

    Public Sub New(ByRef Photo As Photo)
        m_Photo = Photo.m_Photo
    End Sub

    ''' <summary>
    ''' Arc, Bezier, Line, Polyline and Spline receive only m_Pen. Ellipse, Path, Polygon, Rectangle
    ''' and ClosedSpline receive m_Brush as well.
    ''' </summary>
    Public Sub Arc(ByVal Rectangle As Rectangle, ByVal StartAngle As Single, ByVal SweepAngle As Single)
        m_Photo.DrawArc(m_Pen, Rectangle, StartAngle, SweepAngle, m_SmoothMode)
    End Sub

    Public Sub Bezier(ByVal Point1 As Point, ByVal Point2 As Point, ByVal Point3 As Point, ByVal Point4 As Point)
        m_Photo.DrawBezier(m_Pen, Point1, Point2, Point3, Point4, m_SmoothMode)
    End Sub

    Public Sub Ellipse(ByVal Rectangle As System.Drawing.Rectangle)
        m_Photo.DrawEllipse(m_Pen, m_Brush, Rectangle, m_SmoothMode)
    End Sub

    ''' <summary>
    ''' Image and Photo take no pen or brush, only the smoothing mode.
    ''' </summary>
    Public Sub Image(ByVal Image As System.Drawing.Image, ByVal Rectangle As System.Drawing.Rectangle)
        m_Photo.DrawImage(Image, Rectangle, m_SmoothMode)
    End Sub

    ''' <summary>
    ''' Uses another Photo's PhotoEx as the source drawn into this one; that Photo is not
    ''' reassigned.
    ''' </summary>
    Public Sub Photo(ByRef Photo As Photo, ByVal Rectangle As Rectangle)
        m_Photo.DrawPhoto(Photo.m_Photo, Rectangle, m_SmoothMode)
    End Sub

    Public Sub Line(ByVal Point1 As System.Drawing.Point, ByVal Point2 As System.Drawing.Point)
        m_Photo.DrawLine(m_Pen, Point1, Point2, m_SmoothMode)
    End Sub

    Public Sub Path(ByRef Path As GraphicsPath)
        m_Photo.DrawPath(m_Pen, m_Brush, Path, m_SmoothMode)
    End Sub

    Public Sub Polygon(ByVal Points() As Point)
        m_Photo.DrawPolygon(m_Pen, m_Brush, Points, m_SmoothMode)
    End Sub

    Public Sub Polyline(ByVal Points() As Point)
        m_Photo.DrawPolyline(m_Pen, Points, m_SmoothMode)
    End Sub

    Public Sub Rectangle(ByVal Rectangle As System.Drawing.Rectangle)
        m_Photo.DrawRectangle(m_Pen, m_Brush, Rectangle, m_SmoothMode)
    End Sub

    Public Sub ClosedSpline(ByVal Points() As Point)
        m_Photo.DrawSplineClosed(m_Pen, m_Brush, Points, m_SmoothMode)
    End Sub

    Public Sub Spline(ByVal Points() As Point)
        m_Photo.DrawSpline(m_Pen, Points, m_SmoothMode)
    End Sub

    ''' <summary>
    ''' Text and Annotation draw with m_Brush (white by default) and m_Font rather than the pen, so
    ''' text colour is set through the Brush property.
    ''' </summary>
    Public Sub Text(ByVal Text As String, ByVal Point As System.Drawing.Point)
        m_Photo.DrawText(Text, Point, m_Font, m_Brush, m_TextMode)
    End Sub

    Public Sub Annotation(ByVal Text As String, ByVal Position As AlignType)
        m_Photo.DrawAnnotation(Text, Position, m_Font, m_Brush, m_TextMode)
    End Sub

    Public Sub Borders(ByVal Type As BorderType)
        m_Photo.DrawBorders(Type)
    End Sub

    ''' <summary>
    ''' Reuses Crop with every edge set to -Size, so Size 10 sends (-10, -10, -10, -10). Color and
    ''' Advanced pass through as the last two arguments, whereas Transform.Crop always sends False.
    ''' </summary>
    Public Sub Borders(ByVal Size As Integer, ByVal Color As System.Drawing.Color, ByVal Advanced As Boolean)
        m_Photo.Crop(-Size, -Size, -Size, -Size, Color, Advanced)
    End Sub

End Class

Public NotInheritable Class Print

    Friend m_Photo As PhotoEx = Nothing
    ''' <summary>
    ''' Remains Nothing until PrintDocument is assigned. Start forwards it without checking, so the
    ''' property must be set before printing.
    ''' </summary>
    Friend m_Document As PrintDocument = Nothing
    ''' <summary>
    ''' Starts at 96 and changes only through the Resolution property.
    ''' </summary>
    Friend m_Resolution As Integer = 96

    Public Property Resolution() As Integer
        Get
            Return m_Resolution
        End Get
        Set(ByVal value As Integer)
            ' Math.Min caps the value at 1440 but sets no lower bound. For example, 2400 is stored
            ' as 1440, while 0 or -5 are stored unchanged.
            m_Resolution = Math.Min(1440, value)
        End Set
    End Property

    Public Property PrintDocument() As PrintDocument
        Get
            Return m_Document
        End Get
        Set(ByVal value As PrintDocument)
            m_Document = value
        End Set
    End Property

    Public Sub New(ByRef Photo As Photo)
        m_Photo = Photo.m_Photo
    End Sub

    ''' <summary>
    ''' Reads m_Document and m_Resolution when it runs, so any property changes made before this
    ''' call take effect for this print.
    ''' </summary>
    Public Sub Start()
        m_Photo.PrintImage(m_Document, m_Resolution)
    End Sub

End Class
