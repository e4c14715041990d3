''' <summary>
''' Holds one color as three Double channels that start at 1.0 each, and derives hue, lightness,
''' saturation, brightness and intensity on every read by passing the current channels to shared
''' PhotoEx routines. Nothing derived is stored, so a read after any Create call reflects the new
''' channels. The Create methods overwrite the channels in place: from HLS through PhotoEx.GetRGB,
''' from raw Doubles as given, or from System.Drawing colors scaled from 0 to 255 down to 0 to 1.
''' The shared Convert methods do the same conversions without touching any instance.
''' </summary>
Public NotInheritable Class Color
	Friend m_Photo As PhotoEx = Nothing

#Region " Constructor "

	Public Sub New(ByRef Photo As Photo)
		Me.m_Photo = Photo.m_Photo
	End Sub

#End Region ' Constructor

#Region " RGB "

	Friend m_Red As Double = 1.0
	Public ReadOnly Property Red() As Double
		Get
			Return Me.m_Red
		End Get
	End Property

	Friend m_Green As Double = 1.0
	Public ReadOnly Property Green() As Double
		Get
			Return Me.m_Green
		End Get
	End Property

	Friend m_Blue As Double = 1.0
	Public ReadOnly Property Blue() As Double
		Get
			Return Me.m_Blue
		End Get
	End Property

#End Region ' RGB

#Region " HLS "

	Public ReadOnly Property Hue() As Double
		Get
			Return PhotoEx.GetHue(Me.m_Red, Me.m_Green, Me.m_Blue)
		End Get
	End Property

	Public ReadOnly Property Lightness() As Double
		Get
			Return PhotoEx.GetLightness(Me.m_Red, Me.m_Green, Me.m_Blue)
		End Get
	End Property

	Public ReadOnly Property Saturation() As Double
		Get
			Return PhotoEx.GetSaturation(Me.m_Red, Me.m_Green, Me.m_Blue)
		End Get
	End Property

#End Region ' HLS

#Region " Other Color Spaces "

	Public ReadOnly Property Brightness() As Double
		Get
			Return PhotoEx.GetBrightness(Me.m_Red, Me.m_Green, Me.m_Blue)
		End Get
	End Property

	Public ReadOnly Property Intensity() As Double
		Get
			Return PhotoEx.GetIntensity(Me.m_Red, Me.m_Green, Me.m_Blue)
		End Get
	End Property

#End Region ' Other Color Spaces

#Region " Create "

	Public Sub CreateFromHLS(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double)
		' GetRGB writes its results straight into the three fields through its ByRef arguments, so
		' the previous channels are replaced with no intermediate copy.
		PhotoEx.GetRGB(Hue, Lightness, Saturation, Me.m_Red, Me.m_Green, Me.m_Blue)
	End Sub
	Public Sub CreateFromRGB(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double)
		' Values are stored without clamping, so channels outside 0 to 1 pass unchanged into the
		' derived properties.
		Me.m_Red = Red
		Me.m_Green = Green
		Me.m_Blue = Blue
	End Sub
	Public Sub CreateFromColor(ByVal Color As System.Drawing.Color)
		' Channels are scaled from 0 to 255 down to 0 to 1, and alpha is dropped.
		Me.m_Red = Color.R / 255
		Me.m_Green = Color.G / 255
		Me.m_Blue = Color.B / 255
	End Sub
	Public Sub CreateFromKnownColor(ByVal KnownColor As System.Drawing.KnownColor)
		Dim RGB As System.Drawing.Color = System.Drawing.Color.FromKnownColor(KnownColor)
		' VB's / operator divides as Double, so a channel of 128 becomes about 0.502 rather than
		' 0, and 255 becomes exactly 1.0.
		Me.m_Red = RGB.R / 255
		Me.m_Green = RGB.G / 255
		Me.m_Blue = RGB.B / 255
	End Sub

#End Region ' Create

#Region " Convert "

	''' <summary>
	''' Shared and stateless: the results come back only through the ByRef arguments.
	''' </summary>
	Public Shared Sub ConvertToHLS(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double, ByRef Hue As Double, ByRef Lightness As Double, ByRef Saturation As Double)
		PhotoEx.GetHLS(Red, Green, Blue, Hue, Lightness, Saturation)
	End Sub
	Public Shared Sub ConvertToRGB(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double, ByRef Red As Double, ByRef Green As Double, ByRef Blue As Double)
		PhotoEx.GetRGB(Hue, Lightness, Saturation, Red, Green, Blue)
	End Sub

#End Region ' Convert

End Class
