' Gives PhotoEx a set of operations: picture creation from another PhotoEx or from a page size,
' loading, saving and converting to several image formats, RGB and HLS colour conversion, 256-bin
' histograms, and in-place pixel edits (noise, autocontrast, autocrop). The object holds either a
' Bitmap or a flat byte buffer m_Pixels, tracked by m_State. Every pixel operation first calls
' UpdateState to switch to the state it needs (BusyPixels or BusyBitmap) and gives up if that
' fails. It sets the matching Normal state again before it returns, so a path that skips that
' reset would leave the object busy. The shared colour helpers take channels scaled to 0..1, and
' the histogram methods feed them bytes divided by 255.
Partial Friend NotInheritable Class PhotoEx
  Friend Sub CreatePhoto(ByRef PhotoEx As PhotoEx)
    ' Nothing or a source smaller than 2 x 2 is ignored and this object keeps its picture, because
    ' Delete only runs after this check.
    If PhotoEx Is Nothing OrElse PhotoEx.GetWidth < 2 OrElse PhotoEx.GetHeight < 2 Then Return

    Delete()

    ' Only a source in NormalBitmap or NormalPixels state passes on its picture; in any other
    ' state this object is left emptied by Delete and only the flag below is copied.
    If PhotoEx.m_State = ControlState.NormalBitmap Then
      CreateBitmap(PhotoEx.m_Bitmap)
    ElseIf PhotoEx.m_State = ControlState.NormalPixels Then
      ' BusyPixels marks the buffer as being rebuilt. The buffer is sized from this object's
      ' m_Channels and the source's dimensions, and then the source's bytes are copied in from
      ' index 0.
      m_State = ControlState.BusyPixels
      m_Width = PhotoEx.m_Width
      m_Height = PhotoEx.m_Height
      ReDim m_Pixels(m_Channels * m_Width * m_Height - 1)
      PhotoEx.m_Pixels.CopyTo(m_Pixels, 0)
      m_State = ControlState.NormalPixels
    End If

    ' m_Registered follows the source in every branch, so it later affects UpdateRegBitmap when
    ' this copy is saved.
    m_Registered = PhotoEx.m_Registered
  End Sub
  ''' <summary>
  ''' Builds a blank picture of a standard paper size at the given resolution. Each entry below
  ''' gives the portrait size in millimetres, narrow side first.
  ''' </summary>
  Friend Sub CreatePage(ByVal Type As Photo.PageType, ByVal Dpi As Integer, ByVal Portrait As Boolean)
    Dim Width As Double = 0
    Dim Height As Double = 0

    ' A Type not matched by any branch leaves both sizes at 0, which become 0 pixels and hit the
    ' size check below, so the current picture survives.
    If Type = Photo.PageType.Folio Then
      Width = 210 : Height = 330
    ElseIf Type = Photo.PageType.Foolscape Then
      Width = 203 : Height = 330
    ElseIf Type = Photo.PageType.IndexCard5x8 Then
      Width = 127 : Height = 203
    ElseIf Type = Photo.PageType.Letter Then
      Width = 216 : Height = 279
    ElseIf Type = Photo.PageType.Legal Then
      Width = 216 : Height = 356
    ElseIf Type = Photo.PageType.Photo4x6 Then
      Width = 102 : Height = 152
    ElseIf Type = Photo.PageType.Quarto Then
      Width = 216 : Height = 275
    ElseIf Type = Photo.PageType.Statement Then
      Width = 140 : Height = 216
    ElseIf Type = Photo.PageType.Halfletter Then
      Width = 140 : Height = 216
    ElseIf Type = Photo.PageType.Executive Then
      Width = 184 : Height = 267
    ElseIf Type = Photo.PageType.Ledger Then
      Width = 279 : Height = 432
    ElseIf Type = Photo.PageType.Tabloid Then
      Width = 279 : Height = 432
    ElseIf Type = Photo.PageType.A0 Then
      Width = 841 : Height = 1189
    ElseIf Type = Photo.PageType.A1 Then
      Width = 594 : Height = 841
    ElseIf Type = Photo.PageType.A2 Then
      Width = 420 : Height = 594
    ElseIf Type = Photo.PageType.A3 Then
      Width = 297 : Height = 420
    ElseIf Type = Photo.PageType.A4 Then
      Width = 210 : Height = 297
    ElseIf Type = Photo.PageType.A5 Then
      Width = 148 : Height = 210
    ElseIf Type = Photo.PageType.A6 Then
      Width = 105 : Height = 148
    ElseIf Type = Photo.PageType.A7 Then
      Width = 74 : Height = 105
    ElseIf Type = Photo.PageType.A8 Then
      Width = 52 : Height = 74
    ElseIf Type = Photo.PageType.A9 Then
      Width = 37 : Height = 52
    ElseIf Type = Photo.PageType.A10 Then
      Width = 26 : Height = 37
    ElseIf Type = Photo.PageType.B0 Then
      Width = 1000 : Height = 1414
    ElseIf Type = Photo.PageType.B1 Then
      Width = 707 : Height = 1000
    ElseIf Type = Photo.PageType.B2 Then
      Width = 500 : Height = 707
    ElseIf Type = Photo.PageType.B3 Then
      Width = 353 : Height = 500
    ElseIf Type = Photo.PageType.B4 Then
      Width = 250 : Height = 353
    ElseIf Type = Photo.PageType.B5 Then
      Width = 176 : Height = 250
    ElseIf Type = Photo.PageType.B6 Then
      Width = 125 : Height = 176
    ElseIf Type = Photo.PageType.B7 Then
      Width = 88 : Height = 125
    ElseIf Type = Photo.PageType.B8 Then
      Width = 62 : Height = 88
    ElseIf Type = Photo.PageType.B9 Then
      Width = 44 : Height = 62
    ElseIf Type = Photo.PageType.B10 Then
      Width = 31 : Height = 44
    ElseIf Type = Photo.PageType.C0 Then
      Width = 917 : Height = 1297
    ElseIf Type = Photo.PageType.C1 Then
      Width = 648 : Height = 917
    ElseIf Type = Photo.PageType.C2 Then
      Width = 458 : Height = 648
    ElseIf Type = Photo.PageType.C3 Then
      Width = 324 : Height = 458
    ElseIf Type = Photo.PageType.C4 Then
      Width = 229 : Height = 324
    ElseIf Type = Photo.PageType.C5 Then
      Width = 162 : Height = 229
    ElseIf Type = Photo.PageType.C6 Then
      Width = 114 : Height = 162
    ElseIf Type = Photo.PageType.C67 Then
      Width = 81 : Height = 162
    ElseIf Type = Photo.PageType.C7 Then
      Width = 81 : Height = 114
    ElseIf Type = Photo.PageType.DL Then
      Width = 110 : Height = 220
    ElseIf Type = Photo.PageType.SRA0 Then
      Width = 900 : Height = 1280
    ElseIf Type = Photo.PageType.SRA1 Then
      Width = 640 : Height = 900
    ElseIf Type = Photo.PageType.SRA2 Then
      Width = 450 : Height = 640
    ElseIf Type = Photo.PageType.SRA3 Then
      Width = 320 : Height = 450
    ElseIf Type = Photo.PageType.SRA4 Then
      Width = 225 : Height = 320
    ElseIf Type = Photo.PageType.RA0 Then
      Width = 860 : Height = 1220
    ElseIf Type = Photo.PageType.RA1 Then
      Width = 610 : Height = 860
    ElseIf Type = Photo.PageType.RA2 Then
      Width = 430 : Height = 610
    ElseIf Type = Photo.PageType.RA3 Then
      Width = 305 : Height = 430
    ElseIf Type = Photo.PageType.RA4 Then
      Width = 215 : Height = 305
    ElseIf Type = Photo.PageType.A3extra Then
      Width = 322.44 : Height = 445.2
    ElseIf Type = Photo.PageType.A4extra Then
      Width = 235.3 : Height = 322.44
    End If

    ' Sizes are in millimetres and become pixels at the given Dpi, and CInt rounds to the nearest
    ' whole number, with ties going to even. For A4 at 300 dpi, 210 * 300 / 25.4 = 2480.31 gives
    ' 2480 pixels wide, and 297 gives 3508 high.
    Width = CInt(Width * Dpi / 25.4)
    Height = CInt(Height * Dpi / 25.4)

    ' The swap happens after rounding, so landscape only exchanges the two pixel counts. A4 at 300
    ' dpi becomes 3508 wide by 2480 high.
    If Portrait = False Then
      Dim Temp As Double = Width
      Width = Height
      Height = Temp
    End If

    ' At very low Dpi small pages fall under 2 pixels: A10 at 1 dpi gives CInt(26 / 25.4) = 1, so
    ' the call returns before Delete and changes nothing.
    If Width < 2 Or Height < 2 Then Return

    Delete()

    m_State = ControlState.BusyPixels
    m_Width = CInt(Width)
    m_Height = CInt(Height)
    ' The new buffer is filled through FillByteArray with 255 in every byte, channel by channel.
    ReDim m_Pixels(m_Channels * m_Width * m_Height - 1)
    FillByteArray(m_Pixels, 255)
    m_State = ControlState.NormalPixels
  End Sub
  ''' <summary>
  ''' The file is read by CreateFile. Success is judged only by whether a Bitmap exists afterwards.
  ''' </summary>
  Friend Function Load(ByVal Path As String) As Boolean
    CreateFile(Path)

    ' A failed load leaves the 2 x 2 default in the pixel state, with no bitmap.
    Return Not m_Bitmap Is Nothing
  End Function
  Friend Function SaveBmp(ByVal Path As String) As Boolean
    ' Each Save method follows the same steps. It switches to the bitmap state, takes the Bitmap
    ' produced by UpdateRegBitmap and marks the state Normal before writing. A failed write
    ' therefore still leaves the object usable.
    If UpdateState(ControlState.BusyBitmap) = False Then Return False

    Dim Bitmap As Bitmap
    UpdateRegBitmap(Bitmap)
    m_State = ControlState.NormalBitmap

    Try
      Bitmap.Save(Path, Imaging.ImageFormat.Bmp)

      Return True
    Catch
    End Try

    Return False
  End Function
  ''' <summary>
  ''' Quality is handed to the JPEG encoder as a Long. The GDI+ encoder expects 0 to 100, with
  ''' higher values meaning better quality and larger files.
  ''' </summary>
  Friend Function SaveJpeg(ByVal Path As String, ByVal Quality As Integer) As Boolean
    If UpdateState(ControlState.BusyBitmap) = False Then Return False

    Dim Bitmap As Bitmap
    UpdateRegBitmap(Bitmap)
    m_State = ControlState.NormalBitmap

    Try
      ' When no JPEG codec is found, the plain ImageFormat overload is used and the Quality
      ' argument is ignored.
      Dim Codec As Imaging.ImageCodecInfo = GetCodecInfo("image/jpeg")
      If Codec Is Nothing = False Then
        Dim Parameter As New Imaging.EncoderParameter(Imaging.Encoder.Quality, CLng(Quality))
        Dim Parameters As New Imaging.EncoderParameters(1)
        Parameters.Param(0) = Parameter
        Bitmap.Save(Path, Codec, Parameters)
      Else
        Bitmap.Save(Path, Imaging.ImageFormat.Jpeg)
      End If

      Return True
    Catch
    End Try

    Return False
  End Function
  Friend Function SaveGif(ByVal Path As String) As Boolean
    If UpdateState(ControlState.BusyBitmap) = False Then Return False

    Dim Bitmap As Bitmap
    UpdateRegBitmap(Bitmap)
    m_State = ControlState.NormalBitmap

    Try
      Bitmap.Save(Path, Imaging.ImageFormat.Gif)

      Return True
    Catch
    End Try

    Return False
  End Function
  Friend Function SavePng(ByVal Path As String) As Boolean
    If UpdateState(ControlState.BusyBitmap) = False Then Return False

    Dim Bitmap As Bitmap
    UpdateRegBitmap(Bitmap)
    m_State = ControlState.NormalBitmap

    Try
      Bitmap.Save(Path, Imaging.ImageFormat.Png)

      Return True
    Catch
    End Try

    Return False
  End Function
  Friend Function SaveExif(ByVal Path As String) As Boolean
    If UpdateState(ControlState.BusyBitmap) = False Then Return False

    Dim Bitmap As Bitmap
    UpdateRegBitmap(Bitmap)
    m_State = ControlState.NormalBitmap

    Try
      Bitmap.Save(Path, Imaging.ImageFormat.Exif)

      Return True
    Catch
    End Try

    Return False
  End Function
  Friend Function SaveTiff(ByVal Path As String, ByVal Compressed As Boolean) As Boolean
    If UpdateState(ControlState.BusyBitmap) = False Then Return False

    Dim Bitmap As Bitmap
    UpdateRegBitmap(Bitmap)
    m_State = ControlState.NormalBitmap

    Try
      ' Uncompressed output uses the default TIFF encoder settings.
      If Compressed = False Then
        Bitmap.Save(Path, Imaging.ImageFormat.Tiff)

        Return True
      Else
        Dim Codec As Imaging.ImageCodecInfo = GetCodecInfo("image/tiff")
        If Codec Is Nothing = False Then
          ' The compressed path asks for 24 bits per pixel and LZW compression; both parameters go
          ' in one EncoderParameters of size 2.
          Dim Parameter0 As New Imaging.EncoderParameter(Imaging.Encoder.ColorDepth, 24L)
          Dim Parameter1 As New Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(Imaging.EncoderValue.CompressionNone))
          If Compressed = True Then
            Parameter1 = New Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(Imaging.EncoderValue.CompressionLZW))
          End If
          Dim Parameters As New Imaging.EncoderParameters(2)
          Parameters.Param(0) = Parameter0
          Parameters.Param(1) = Parameter1
          Bitmap.Save(Path, Codec, Parameters)
        Else
          Bitmap.Save(Path, Imaging.ImageFormat.Tiff)
        End If

        Return True
      End If
    Catch
    End Try

    Return False
  End Function
  ''' <summary>
  ''' Each Convert method works on a new PhotoEx, so the picture held by this object is never
  ''' touched. Only m_Registered is carried over, which makes the saved file follow this object's
  ''' setting. False means either the load or the save failed; the method does not say which.
  ''' </summary>
  Friend Function ConvertToBmp(ByVal Source As String, ByVal Destination As String) As Boolean
    Dim PhotoEx As New PhotoEx
    PhotoEx.m_Registered = m_Registered
    If PhotoEx.Load(Source) = False Then Return False
    If PhotoEx.SaveBmp(Destination) = False Then Return False

    Return True
  End Function
  Friend Function ConvertToJpeg(ByVal Source As String, ByVal Destination As String, ByVal Quality As Integer) As Boolean
    Dim PhotoEx As New PhotoEx
    PhotoEx.m_Registered = m_Registered
    If PhotoEx.Load(Source) = False Then Return False
    If PhotoEx.SaveJpeg(Destination, Quality) = False Then Return False

    Return True
  End Function
  Friend Function ConvertToGif(ByVal Source As String, ByVal Destination As String) As Boolean
    Dim PhotoEx As New PhotoEx
    PhotoEx.m_Registered = m_Registered
    If PhotoEx.Load(Source) = False Then Return False
    If PhotoEx.SaveGif(Destination) = False Then Return False

    Return True
  End Function
  Friend Function ConvertToPng(ByVal Source As String, ByVal Destination As String) As Boolean
    Dim PhotoEx As New PhotoEx
    PhotoEx.m_Registered = m_Registered
    If PhotoEx.Load(Source) = False Then Return False
    If PhotoEx.SavePng(Destination) = False Then Return False

    Return True
  End Function
  Friend Function ConvertToExif(ByVal Source As String, ByVal Destination As String) As Boolean
    Dim PhotoEx As New PhotoEx
    PhotoEx.m_Registered = m_Registered
    If PhotoEx.Load(Source) = False Then Return False
    If PhotoEx.SaveExif(Destination) = False Then Return False

    Return True
  End Function
  Friend Function ConvertToTiff(ByVal Source As String, ByVal Destination As String, ByVal Compressed As Boolean) As Boolean
    Dim PhotoEx As New PhotoEx
    PhotoEx.m_Registered = m_Registered
    If PhotoEx.Load(Source) = False Then Return False
    If PhotoEx.SaveTiff(Destination, Compressed) = False Then Return False

    Return True
  End Function
  ''' <summary>
  ''' Takes one channel of an HLS to RGB conversion. Value1 and Value2 are the low and high bounds
  ''' from GetRGB, and Hue is the channel's shifted angle. A single wrap is enough because GetRGB
  ''' passes Hue + 120 or Hue - 120 with Hue in 0..360. The result ramps up over 0..60, stays at
  ''' Value2 until 180, ramps down until 240 and stays at Value1 after that.
  ''' </summary>
  Friend Shared Function GetHLSValue(ByVal Value1 As Double, ByVal Value2 As Double, ByVal Hue As Double) As Double
    If Hue < 0 Then Hue += 360
    If Hue > 360 Then Hue -= 360

    If Hue < 60 Then
      Return Value1 + (Value2 - Value1) * (Hue / 60)
    ElseIf Hue < 180 Then
      Return Value2
    ElseIf Hue < 240 Then
      Return Value1 + (Value2 - Value1) * (240 - Hue) / 60
    Else
      Return Value1
    End If
  End Function
  ''' <summary>
  ''' Converts RGB channels in 0..1 to Hue in degrees (0..360) and Lightness and Saturation in 0..1.
  ''' MaxColor records which channel is largest (0 red, 1 green, 2 blue), and that choice decides
  ''' the hue sector. Example: (1, 0.5, 0) gives Lightness 0.5 and Saturation 1 / (2 - 1) = 1. Hue
  ''' is (0.5 - 0) / 1 * 60 = 30.
  ''' </summary>
  Friend Shared Sub GetHLS(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double, ByRef Hue As Double, ByRef Lightness As Double, ByRef Saturation As Double)
    Dim Biggest As Double, Smallest As Double, Difference As Double
    Dim MaxColor As Integer = 0

    ' Equal channels fall to the Else branch. For (1, 1, 0) green becomes the maximum, and Hue is
    ' (2 + (0 - 1) / 1) * 60 = 60, which is yellow as expected.
    If Red > Green Then
      If Red > Blue Then Biggest = Red : MaxColor = 0 Else Biggest = Blue : MaxColor = 2
      Smallest = Blue
      If Green < Blue Then Smallest = Green
    Else
      If Green > Blue Then Biggest = Green : MaxColor = 1 Else Biggest = Blue : MaxColor = 2
      Smallest = Blue
      If Red < Blue Then Smallest = Red
    End If

    Lightness = (Biggest + Smallest) * 0.5
    Difference = Biggest - Smallest

    ' Grey input gives a zero range, so hue and saturation are set to 0 instead of dividing by a
    ' near-zero Difference.
    If Math.Abs(Difference) < 0.00001 Then
      Saturation = 0
      Hue = 0
    Else
      If Lightness < 0.5 Then
        Saturation = Difference / (Biggest + Smallest)
      Else
        Saturation = Difference / (2 - Biggest - Smallest)
      End If

      If MaxColor = 0 Then
        Hue = (Green - Blue) / Difference
      ElseIf MaxColor = 1 Then
        Hue = 2 + (Blue - Red) / Difference
      Else
        Hue = 4 + (Red - Green) / Difference
      End If

      Hue = Hue * 60
      If Hue < 0 Then Hue += 360
      If Hue > 360 Then Hue -= 360
    End If
  End Sub
  ''' <summary>
  ''' Does the inverse of GetHLS. Temp2 is the largest channel value and Temp1 = 2L - Temp2 the
  ''' smallest, and each channel reads GetHLSValue at a hue 120 degrees apart. Example: Hue 30, L
  ''' 0.5, S 1 gives Temp2 1 and Temp1 0. Red reads hue 150 and gets 1, Green reads 30 and gets 0.5,
  ''' and Blue reads -90 (wrapped to 270) and gets 0, so the GetHLS example comes back unchanged.
  ''' </summary>
  Friend Shared Sub GetRGB(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double, ByRef Red As Double, ByRef Green As Double, ByRef Blue As Double)
    If Math.Abs(Saturation) < 0.00001 Then
      Red = Lightness : Green = Lightness : Blue = Lightness
    Else
      Dim Temp2 As Double, Temp1 As Double

      If Lightness < 0.5 Then
        Temp2 = Lightness * (1 + Saturation)
      Else
        Temp2 = Lightness + Saturation - (Lightness * Saturation)
      End If
      Temp1 = 2 * Lightness - Temp2

      Red = GetHLSValue(Temp1, Temp2, Hue + 120)
      Green = GetHLSValue(Temp1, Temp2, Hue)
      Blue = GetHLSValue(Temp1, Temp2, Hue - 120)
    End If
  End Sub
  ''' <summary>
  ''' Luma-style weighting. The weights add up to 1, so white (1, 1, 1) gives exactly 1 and the
  ''' histogram below cannot go past 255.
  ''' </summary>
  Friend Shared Function GetIntensity(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double) As Double
    Return 0.3 * Red + 0.59 * Green + 0.11 * Blue
  End Function
  ''' <summary>
  ''' Returns the largest channel, the HSV value, unlike GetLightness, which averages the largest
  ''' and smallest.
  ''' </summary>
  Friend Shared Function GetBrightness(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double) As Double
    Return Math.Max(Math.Max(Red, Green), Blue)
  End Function
  Friend Shared Function GetHue(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double) As Double
    Dim Hue As Double, Lightness As Double, Saturation As Double

    GetHLS(Red, Green, Blue, Hue, Lightness, Saturation)

    Return Hue
  End Function
  ''' <summary>
  ''' Uses the same max/min selection as GetHLS but skips the hue and saturation work when only
  ''' lightness is needed.
  ''' </summary>
  Friend Shared Function GetLightness(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double) As Double
    Dim Biggest As Double, Smallest As Double

    If Red > Green Then
      Biggest = Blue
      If Red > Blue Then Biggest = Red
      Smallest = Blue
      If Green < Blue Then Smallest = Green
    Else
      Biggest = Blue
      If Green > Blue Then Biggest = Green
      Smallest = Blue
      If Red < Blue Then Smallest = Red
    End If
    Return (Biggest + Smallest) * 0.5
  End Function
  Friend Shared Function GetSaturation(ByVal Red As Double, ByVal Green As Double, ByVal Blue As Double) As Double
    Dim Hue As Double, Lightness As Double, Saturation As Double
    GetHLS(Red, Green, Blue, Hue, Lightness, Saturation)
    Return Saturation
  End Function
  Friend Shared Function GetRed(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double) As Double
    Dim Red As Double, Green As Double, Blue As Double
    GetRGB(Hue, Lightness, Saturation, Red, Green, Blue)
    Return Red
  End Function
  Friend Shared Function GetGreen(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double) As Double
    Dim Red As Double, Green As Double, Blue As Double
    GetRGB(Hue, Lightness, Saturation, Red, Green, Blue)
    Return Green
  End Function
  Friend Shared Function GetBlue(ByVal Hue As Double, ByVal Lightness As Double, ByVal Saturation As Double) As Double
    Dim Red As Double, Green As Double, Blue As Double
    GetRGB(Hue, Lightness, Saturation, Red, Green, Blue)
    Return Blue
  End Function
  ''' <summary>
  ''' Each pixel's intensity is scaled back to 0..255 and counted in one of 256 bins. CByte rounds
  ''' to nearest with ties to even, so the pixel bytes (255, 128, 0) give 0.596 * 255 = 152.02 and
  ''' land in bin 152.
  ''' </summary>
  Friend Function HistogramIntensity() As Integer()
    If UpdateState(ControlState.BusyPixels) = False Then Return Nothing

    Dim Counts(255) As Integer : FillIntArray(Counts, 0)
    Dim Value As Byte, Index As Integer = 0

    ' Index steps by m_Channels, so only the first three bytes of each pixel are read and any
    ' extra channel is skipped.
    For Y As Integer = 0 To m_Height - 1
      For X As Integer = 0 To m_Width - 1
        Value = CByte(255 * GetIntensity(m_Pixels(Index + 0) / 255, m_Pixels(Index + 1) / 255, m_Pixels(Index + 2) / 255))
        Counts(Value) += 1
        Index += m_Channels
      Next X
    Next Y

    m_State = ControlState.NormalPixels

    Return Counts
  End Function
  Friend Function HistogramLightness() As Integer()
    If UpdateState(ControlState.BusyPixels) = False Then Return Nothing

    Dim Counts(255) As Integer : FillIntArray(Counts, 0)
    Dim Value As Byte, Index As Integer = 0

    For Y As Integer = 0 To m_Height - 1
      For X As Integer = 0 To m_Width - 1
        Value = CByte(255 * GetLightness(m_Pixels(Index + 0) / 255, m_Pixels(Index + 1) / 255, m_Pixels(Index + 2) / 255))
        Counts(Value) += 1
        Index += m_Channels
      Next X
    Next Y

    m_State = ControlState.NormalPixels

    Return Counts
  End Function
  ''' <summary>
  ''' The bytes are used directly as bin numbers; the Red, Green and Blue histograms differ only in
  ''' the offset read (0, 1 or 2). Each one sums to Width * Height.
  ''' </summary>
  Friend Function HistogramRed() As Integer()
    If UpdateState(ControlState.BusyPixels) = False Then Return Nothing

    Dim Counts(255) As Integer : FillIntArray(Counts, 0)
    Dim Value As Integer, Index As Integer = 0

    For Y As Integer = 0 To m_Height - 1
      For X As Integer = 0 To m_Width - 1
        Value = m_Pixels(Index + 0)
        Counts(Value) += 1
        Index += m_Channels
      Next X
    Next Y

    m_State = ControlState.NormalPixels

    Return Counts
  End Function
  Friend Function HistogramGreen() As Integer()
    If UpdateState(ControlState.BusyPixels) = False Then Return Nothing

    Dim Counts(255) As Integer : FillIntArray(Counts, 0)
    Dim Value As Integer, Index As Integer = 0

    For Y As Integer = 0 To m_Height - 1
      For X As Integer = 0 To m_Width - 1
        Value = m_Pixels(Index + 1)
        Counts(Value) += 1
        Index += m_Channels
      Next X
    Next Y

    m_State = ControlState.NormalPixels

    Return Counts
  End Function
  Friend Function HistogramBlue() As Integer()
    If UpdateState(ControlState.BusyPixels) = False Then Return Nothing

    Dim Counts(255) As Integer : FillIntArray(Counts, 0)
    Dim Value As Integer, Index As Integer = 0

    For Y As Integer = 0 To m_Height - 1
      For X As Integer = 0 To m_Width - 1
        Value = m_Pixels(Index + 2)
        Counts(Value) += 1
        Index += m_Channels
      Next X
    Next Y

    m_State = ControlState.NormalPixels

    Return Counts
  End Function
  ''' <summary>
  ''' All three channel bytes of each pixel go into the same bins, so the counts sum to 3 * Width *
  ''' Height.
  ''' </summary>
  Friend Function HistogramLevels() As Integer()
    If UpdateState(ControlState.BusyPixels) = False Then Return Nothing

    Dim Counts(255) As Integer : FillIntArray(Counts, 0)
    Dim Index As Integer = 0

    For Y As Integer = 0 To m_Height - 1
      For X As Integer = 0 To m_Width - 1
        Counts(m_Pixels(Index + 0)) += 1
        Counts(m_Pixels(Index + 1)) += 1
        Counts(m_Pixels(Index + 2)) += 1
        Index += m_Channels
      Next X
    Next Y

    m_State = ControlState.NormalPixels

    Return Counts
  End Function
  ''' <summary>
  ''' Adds random offsets in the range -Level to +Level to each of the first three channels. A Level
  ''' of zero or less returns before the state changes.
  ''' </summary>
  Friend Sub AddNoise(ByVal Level As Integer, ByVal Mono As Boolean)
    If Level < 1 Then Return
    If UpdateState(ControlState.BusyPixels) = False Then Return

    Dim Red As Integer, Green As Integer, Blue As Integer, MonoNoise As Integer
    Dim Random As New Random(), Length As Integer = m_Channels * m_Width * m_Height

    For i As Integer = 0 To Length - 1 Step m_Channels
      Red = m_Pixels(i + 0)
      Green = m_Pixels(i + 1)
      Blue = m_Pixels(i + 2)
      If Mono = True Then
        ' With Level 10 and NextDouble 0.9, the offset is CInt(10 * 2 * 0.4) = 8. Mono applies one
        ' offset to all three channels, which changes brightness without tinting. The other branch
        ' draws a separate offset for each channel.
        MonoNoise = CInt(Level * 2 * (Random.NextDouble() - 0.5))
        Red += MonoNoise
        Green += MonoNoise
        Blue += MonoNoise
      Else
        Red += CInt(Level * 2 * (Random.NextDouble() - 0.5))
        Green += CInt(Level * 2 * (Random.NextDouble() - 0.5))
        Blue += CInt(Level * 2 * (Random.NextDouble() - 0.5))
      End If
      ' The sums are Integers and can fall outside 0..255 before ToByte turns them back into
      ' bytes.
      m_Pixels(i + 0) = ToByte(Red)
      m_Pixels(i + 1) = ToByte(Green)
      m_Pixels(i + 2) = ToByte(Blue)
    Next i

    m_State = ControlState.NormalPixels
  End Sub
  ''' <summary>
  ''' Stretches the tone range so that about 5 percent of the channel samples at each end are pushed
  ''' to 0 and 255. One 256-entry map is built and then applied to every channel byte.
  ''' </summary>
  Friend Sub Autocontrast()
    If UpdateState(ControlState.BusyPixels) = False Then Return

    Const Ignore As Integer = 5

    Dim Length As Integer = m_Channels * m_Width * m_Height
    Dim Tones(255) As Integer, Map(255) As Byte

    Array.Clear(Tones, 0, Tones.Length)
    For i As Integer = 0 To Length - 1 Step m_Channels
      Tones(m_Pixels(i + 0)) += 1
      Tones(m_Pixels(i + 1)) += 1
      Tones(m_Pixels(i + 2)) += 1
    Next i

    ' Tones holds three samples per pixel, so a 100 x 100 picture gives 30000 samples and Count
    ' 1500, and 5 percent is trimmed at each end.
    Dim Count As Integer = CInt(3 * m_Width * m_Height * Ignore / 100)

    Dim High As Integer = 255, TmpHigh As Integer = 0, Low As Integer = 0, TmpLow As Integer = 0, Difference As Integer
    TmpLow = 0
    ' The running total is tested before the current bin is added, so Low is the first tone whose
    ' darker bins already hold Count samples. With Count 1500, bins 0..8 holding 1400 and bin 9
    ' holding 200, the total passes 1500 at bin 9 and Low becomes 10. If the total never gets
    ' there, Low stays 0.
    For i As Integer = 0 To 255
      If TmpLow >= Count Then
        Low = i
        Exit For
      End If
      TmpLow += Tones(i)
    Next i

    TmpHigh = 0
    ' Mirrors the Low search from the bright end; if the total never reaches Count, High stays
    ' 255.
    For i As Integer = 255 To 0 Step -1
      If TmpHigh >= Count Then
        High = i
        Exit For
      End If
      TmpHigh += Tones(i)
    Next i

    ' These clamps keep Difference at 1 or more, so the map never divides by zero even when all
    ' samples share one tone.
    Low = (Math.Min(Low, 254))
    High = (Math.Max(High, Low + 1))

    Difference = High - Low
    ' The division is done in floating point. With Low 10 and High 245, tone 128 maps to 255 * 118
    ' / 235 = 128.04. Tones below Low give negative values and tones above High give values over
    ' 255, and ToByte receives them.
    For i As Integer = 0 To 255
      Map(i) = ToByte(255 * (i - Low) / Difference)
    Next i

    For i As Integer = 0 To Length - 1 Step m_Channels
      m_Pixels(i + 0) = Map(m_Pixels(i + 0))
      m_Pixels(i + 1) = Map(m_Pixels(i + 1))
      m_Pixels(i + 2) = Map(m_Pixels(i + 2))
    Next i

    m_State = ControlState.NormalPixels
  End Sub
  ''' <summary>
  ''' Crops to the rectangle whose edges come from GetLeftSide, GetTopSide, GetRightSide and
  ''' GetBottomSide with the given Tolerance. The edges are inclusive, so Left 10 and Right 19 give
  ''' a Width of 10.
  ''' </summary>
  Friend Sub Autocrop(ByVal Tolerance As Byte)
    If UpdateState(ControlState.BusyPixels) = False Then Return

    Dim Left As Integer = GetLeftSide(Tolerance)
    Dim Top As Integer = GetTopSide(Tolerance)
    Dim Right As Integer = GetRightSide(Tolerance)
    Dim Bottom As Integer = GetBottomSide(Tolerance)
    Dim Width As Integer = Right - Left + 1
    Dim Height As Integer = Bottom - Top + 1

    ' A result under 2 x 2 keeps the picture unchanged. The state is reset before returning,
    ' because the object would otherwise stay in BusyPixels.
    If Width < 2 Or Height < 2 Then m_State = ControlState.NormalPixels : Return

    Dim LastIndex As Integer = m_Channels * Width * Height - 1
    Dim Aux() As Byte : ReDim Aux(LastIndex)
    Dim I As Integer = 0, X0 As Integer, Y0 As Integer, IndexOrg As Integer

    ' The rectangle is copied row by row into Aux. Each source offset is m_Channels * (X0 + Y0 *
    ' m_Width), using the old width. Only bytes 0 to 2 of each pixel are copied.
    For Y As Integer = 0 To Height - 1
      For X As Integer = 0 To Width - 1
        X0 = Left + X
        Y0 = Top + Y
        IndexOrg = m_Channels * (X0 + Y0 * m_Width)
        Aux(I + 0) = m_Pixels(IndexOrg + 0)
        Aux(I + 1) = m_Pixels(IndexOrg + 1)
        Aux(I + 2) = m_Pixels(IndexOrg + 2)
        I += m_Channels
      Next X
    Next Y

    ' Width and height are replaced only after the copy, because the loop above still needs the
    ' old m_Width for its source offsets.
    m_Width = Width
    m_Height = Height
    ReDim m_Pixels(m_Channels * m_Width * m_Height - 1)
    Aux.CopyTo(m_Pixels, 0)

    m_State = ControlState.NormalPixels
  End Sub
End Class
