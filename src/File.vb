''' <summary>
''' Load and save methods act on the photo captured at construction. Convert methods work from path
''' to path. JPEG quality and TIFF compression are read at the time of each call.
''' </summary>
Public NotInheritable Class File
	Friend m_Photo As PhotoEx = Nothing

#Region " Constructor "

	Public Sub New(ByRef Photo As Photo)
		' Takes the photo's inner object as it is at construction.
		Me.m_Photo = Photo.m_Photo
	End Sub

#End Region ' Constructor

#Region " Properties "

	''' <summary>
	'''    Compresses TIFFs.
	''' </summary>
	Friend m_TiffCompression As Boolean = True
	Public Property TiffCompression() As Boolean
		Get
			Return m_TiffCompression
		End Get
		Set(ByVal Value As Boolean)
			m_TiffCompression = Value
		End Set
	End Property
	''' <summary>
	'''    Quality of JPEGs.
	''' </summary>
	Friend m_JpegQuality As Integer = 75
	Public Property JpegQuality() As Integer
		Get
			Return m_JpegQuality
		End Get
		Set(ByVal Value As Integer)
			' Values are clamped to 0 to 100. For example, 150 becomes 100 and -5 becomes 0.
			m_JpegQuality = Math.Min(Math.Max(0, Value), 100)
		End Set
	End Property

#End Region ' Properties

#Region " Format to Format "

	Public Function ConvertToBmp(ByVal Source As String, ByVal Destination As String) As Boolean
		Return m_Photo.ConvertToBmp(Source, Destination)
	End Function
	Public Function ConvertToJpeg(ByVal Source As String, ByVal Destination As String) As Boolean
		Return m_Photo.ConvertToJpeg(Source, Destination, m_JpegQuality)
	End Function
	Public Function ConvertToGif(ByVal Source As String, ByVal Destination As String) As Boolean
		Return m_Photo.ConvertToGif(Source, Destination)
	End Function
	Public Function ConvertToPng(ByVal Source As String, ByVal Destination As String) As Boolean
		Return m_Photo.ConvertToPng(Source, Destination)
	End Function
	Public Function ConvertToTiff(ByVal Source As String, ByVal Destination As String) As Boolean
		Return m_Photo.ConvertToTiff(Source, Destination, m_TiffCompression)
	End Function
	Public Function ConvertToExif(ByVal Source As String, ByVal Destination As String) As Boolean
		Return m_Photo.ConvertToExif(Source, Destination)
	End Function

#End Region ' Format to Format

#Region " File to Photo "

	''' <summary>
	'''   Loads photo from disk.
	''' </summary>
	Public Function LoadFrom(ByVal Path As String) As Boolean
		' Success is reported through the return value, as PhotoEx gives it.
		Return m_Photo.Load(Path)
	End Function

#End Region ' File to Photo

#Region " Photo to File "

	''' <summary>
	'''    Saves photo to bitmap.
	''' </summary>
	Public Function SaveAsBmp(ByVal Path As String) As Boolean
		Return m_Photo.SaveBmp(Path)
	End Function
	''' <summary>
	'''    Saves photo to JPEG.
	''' </summary>
	Public Function SaveAsJpeg(ByVal Path As String) As Boolean
		Return m_Photo.SaveJpeg(Path, m_JpegQuality)
	End Function
	''' <summary>
	'''    Saves photo to GIF.
	''' </summary>
	Public Function SaveAsGif(ByVal Path As String) As Boolean
		Return m_Photo.SaveGif(Path)
	End Function
	''' <summary>
	'''    Saves photo to PNG.
	''' </summary>
	Public Function SaveAsPng(ByVal Path As String) As Boolean
		Return m_Photo.SavePng(Path)
	End Function
	''' <summary>
	'''    Saves photo to TIFF.
	''' </summary>
	Public Function SaveAsTiff(ByVal Path As String) As Boolean
		Return m_Photo.SaveTiff(Path, m_TiffCompression)
	End Function
	''' <summary>
	'''    Saves photo to EXIF.
	''' </summary>
	Public Function SaveAsExif(ByVal Path As String) As Boolean
		Return m_Photo.SaveExif(Path)
	End Function

#End Region ' Photo to File

End Class
