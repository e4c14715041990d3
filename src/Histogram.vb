''' <summary>
''' Exposes the photo's histograms as Integer arrays. The constructor takes the engine behind a
''' Photo, and each method forwards to the matching histogram routine on that engine and returns its
''' array unchanged.
''' </summary>
Public NotInheritable Class Histogram
	Friend m_Photo As PhotoEx = Nothing

#Region " Constructor "

	Public Sub New(ByRef Photo As Photo)
		Me.m_Photo = Photo.m_Photo
	End Sub

#End Region ' Constructor

	Public Function Blue() As Integer()
		Return m_Photo.HistogramBlue()
	End Function
	Public Function Green() As Integer()
		Return m_Photo.HistogramGreen()
	End Function
	Public Function Intensity() As Integer()
		Return m_Photo.HistogramIntensity()
	End Function
	Public Function Levels() As Integer()
		Return m_Photo.HistogramLevels()
	End Function
	Public Function Lightness() As Integer()
		Return m_Photo.HistogramLightness()
	End Function
	Public Function Red() As Integer()
		Return m_Photo.HistogramRed()
	End Function

End Class
