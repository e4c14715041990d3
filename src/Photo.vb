''' <summary>
''' Every member forwards to m_Photo. File, Color and Histogram read this field when they are
''' constructed.
''' </summary>
Public NotInheritable Class Photo

#Region " Constructor "

	Public Sub New()

	End Sub

#End Region ' Constructor

#Region " Members "

	''' <summary>
	''' This field is Friend so that File, Color, Histogram and other Photo instances can reach it.
	''' </summary>
	Friend m_Photo As New PhotoEx

#End Region ' Members

#Region " Enumerations "

	''' <summary>
	'''   Page sizes.
	''' </summary>
	Public Enum PageType
		''' <summary>
		''' Values are implicit and numbered from 0 in this order, so inserting a member renumbers
		''' every member after it.
		''' </summary>
		Folio
		Foolscape
		IndexCard5x8
		Letter
		Legal
		Photo4x6
		Quarto
		Statement
		Halfletter
		Executive
		Ledger
		Tabloid
		A0
		A1
		A2
		A3
		A4
		A5
		A6
		A7
		A8
		A9
		A10
		B0
		B1
		B2
		B3
		B4
		B5
		B6
		B7
		B8
		B9
		B10
		C0
		C1
		C2
		C3
		C4
		C5
		C6
		C67
		C7
		DL
		SRA0
		SRA1
		SRA2
		SRA3
		SRA4
		RA0
		RA1
		RA2
		RA3
		RA4
		A3extra
		A4extra
	End Enum

#End Region ' Enumerations

#Region " Properties "

	''' <summary>
	'''    Gets photo width.
	''' </summary>
	Public ReadOnly Property Width() As Integer
		Get
			Return m_Photo.GetWidth()
		End Get
	End Property

	''' <summary>
	'''    Gets photo height.
	''' </summary>
	Public ReadOnly Property Height() As Integer
		Get
			Return m_Photo.GetHeight()
		End Get
	End Property

#End Region ' Properties

#Region " Create "

	''' <summary>
	'''    Creates empty photo.
	''' </summary>
	''' <param name="Width">Photo width.</param>
	''' <param name="Height">Photo height.</param>
	''' <param name="Color">Photo color.</param>
	Public Sub CreateEmpty(ByVal Width As Integer, ByVal Height As Integer, ByVal Color As System.Drawing.Color)
		m_Photo.CreateEmpty(Width, Height, Color)
	End Sub

	''' <summary>
	'''    Creates photo from file.
	''' </summary>
	''' <param name="Path">Photo file.</param>
	Public Sub CreateFromFile(ByVal Path As String)
		m_Photo.CreateFile(Path)
	End Sub

	''' <summary>
	'''    Creates photo from bitmap.
	''' </summary>
	''' <param name="Bitmap">Bitmap.</param>
	Public Sub CreateFromBitmap(ByRef Bitmap As System.Drawing.Bitmap)
		m_Photo.CreateBitmap(Bitmap)
	End Sub

	''' <summary>
	'''    Creates photo from pixel array.
	''' </summary>
	''' <param name="Pixels">Pixel array.</param>
	Public Sub CreateFromPixelArray(ByRef Pixels(,,) As Byte)
		m_Photo.CreatePixels(Pixels)
	End Sub

	''' <summary>
	'''    Creates photo from photo.
	''' </summary>
	''' <param name="Photo">Photo.</param>
	Public Sub CreateFromPhoto(ByRef Photo As Photo)
		' Passes the other photo's inner object, not the wrapper.
		m_Photo.CreatePhoto(Photo.m_Photo)
	End Sub

	''' <summary>
	'''     Creates photo from page.
	''' </summary>
	''' <param name="PageType">Page type.</param>
	''' <param name="Dpi">Resolution in dots per inch.</param>
	''' <param name="Portrait">Portrait mode.</param>
	Public Sub CreateFromPage(ByVal PageType As PageType, ByVal Dpi As Integer, ByVal Portrait As Boolean)
		m_Photo.CreatePage(PageType, Dpi, Portrait)
	End Sub

#End Region ' Create

#Region " Methods "

	''' <summary>
	'''    Returns whether this photo is valid.
	''' </summary>
	Public Function IsValid() As Boolean
		Return m_Photo.IsValid()
	End Function

	''' <summary>
	'''	   Registers your license.
	''' </summary>
	''' <param name="User">User.</param>
	''' <param name="Password">Password.</param>
	''' <returns>True if registration is successful. False otherwise.</returns>
	Public Function Register(ByVal User As String, ByVal Password As String) As Boolean
		Return m_Photo.Register(User, Password)
	End Function

	''' <summary>
	'''    Returns photo as bitmap.
	''' </summary>
	Public Function GetBitmap() As Drawing.Bitmap
		Return m_Photo.GetBitmap()
	End Function

	''' <summary>
	'''    Returns photo as pixel array.
	''' </summary>
	Public Function GetPixelArray() As Byte(,,)
		Return m_Photo.GetPixelArray()
	End Function

	''' <summary>
	'''    Returns pixel color.
	''' </summary>
	''' <param name="X">X coord.</param>
	''' <param name="Y">Y coord.</param>
	Public Function GetPixel(ByVal X As Integer, ByVal Y As Integer) As System.Drawing.Color
		Return m_Photo.GetPixel(X, Y)
	End Function

	''' <summary>
	'''    Sets pixel color.
	''' </summary>
	''' <param name="X">X coord.</param>
	''' <param name="Y">Y coord.</param>
	''' <param name="Color">Pixel color.</param>
	Public Sub SetPixel(ByVal X As Integer, ByVal Y As Integer, ByVal Color As System.Drawing.Color)
		m_Photo.SetPixel(X, Y, Color)
	End Sub

	''' <summary>
	'''    Gets child photo.
	''' </summary>
	''' <param name="Left">Photo left.</param>
	''' <param name="Top">Photo top.</param>
	''' <param name="Right">Photo right.</param>
	''' <param name="Bottom">Photo bottom.</param>
	Public Function GetSubImage(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer) As Photo
		' The inner object from the initializer is replaced by one built from the extracted
		' region.
		Dim Photo As New Photo() With {.m_Photo = New PhotoEx(m_Photo.GetSubImage(Left, Top, Right, Bottom))}
		Return Photo
	End Function

	''' <summary>
	''' Passes the other photo's inner object, together with the target bounds in this photo.
	''' </summary>
	Public Sub SetSubImage(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer, ByRef Photo As Photo)
		m_Photo.SetSubImage(Left, Top, Right, Bottom, Photo.m_Photo)
	End Sub

#End Region ' Methods

End Class
