' Image filters and GDI+ drawing operations for PhotoEx. Each filter reads a snapshot copy of
' m_Pixels and writes results back into m_Pixels, with m_Channels bytes per pixel in row-major
' order, where offsets 0, 1 and 2 within a pixel are red, green and blue. The fixed-kernel filters
' only choose a PhotoEx.Matrix and pass it to Filter3. The drawing methods render straight onto
' m_Bitmap through a short-lived Graphics object. Every operation first asks UpdateState for a
' busy state: BusyPixels for filters and BusyBitmap for drawing. It returns without doing anything
' if UpdateState refuses, and otherwise sets m_State back to the matching normal state when it
' finishes.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices

Partial Friend NotInheritable Class PhotoEx

#Region " Declarations "

    ' Main.

#End Region

#Region " Methods: Filter "

    ''' <summary>
    ''' Chooses one of the four line-detection kernels and hands it to Filter3. An enum value that
    ''' matches none of the branches does nothing, and no state is touched here.
    ''' </summary>
    Friend Sub FilterLineDetection(ByVal Type As Filter.LineDetectionType)
        If Type = Filter.LineDetectionType.Vertical Then
            Call Filter3(PhotoEx.Matrix.LineDetection.Vertical)
        ElseIf Type = Filter.LineDetectionType.Horizontal Then
            Call Filter3(PhotoEx.Matrix.LineDetection.Horizontal)
        ElseIf Type = Filter.LineDetectionType.Diagonal1 Then
            Call Filter3(PhotoEx.Matrix.LineDetection.Diagonal1)
        ElseIf Type = Filter.LineDetectionType.Diagonal2 Then
            Call Filter3(PhotoEx.Matrix.LineDetection.Diagonal2)
        End If
    End Sub

    ''' <summary>
    ''' Chooses the Low, Medium or High low-pass kernel for Filter3. Any other value does nothing.
    ''' </summary>
    Friend Sub FilterLowPass(ByVal Type As Filter.LowPassType)
        If Type = Filter.LowPassType.Low Then
            Call Filter3(PhotoEx.Matrix.LowPass.Low)
        ElseIf Type = Filter.LowPassType.Medium Then
            Call Filter3(PhotoEx.Matrix.LowPass.Medium)
        ElseIf Type = Filter.LowPassType.High Then
            Call Filter3(PhotoEx.Matrix.LowPass.High)
        End If
    End Sub

    ''' <summary>
    ''' Replaces each pixel's red, green and blue with the largest value of that channel inside a
    ''' (2·Size+1)-square window centred on the pixel. Size must be between 1 and 256. Neighbours
    ''' outside the image are skipped rather than clamped, so windows shrink at the edges. With Size
    ''' 1, a corner pixel looks at only 4 pixels instead of 9.
    ''' </summary>
    Friend Sub FilterMaximal(ByVal Size As Int32)
        ' Validate control state.
        If Size < 1 Or Size > 256 Then Return
        ' If UpdateState refuses BusyPixels, the pixels are left unchanged. Once it accepts,
        ' m_State is reset to NormalPixels at the end.
        If Not Me.UpdateState(ControlState.BusyPixels) Then Return

        Dim Line, Column, TempX, RowIndex, OffsetX, OffsetY As Int32
        Dim Temp() As Byte

        With Me

            ' Make a temporary filter array.
            ReDim Temp(.m_Channels * .m_Width * .m_Height - 1)
            ' The window reads from this snapshot, never from m_Pixels. If it read m_Pixels,
            ' pixels already maximised earlier in this pass would spread further to the right and
            ' downward than the window allows.
            .m_Pixels.CopyTo(Temp, 0)

            Dim Index, RedMaxValue, GreenMaxValue, BlueMaxValue As Int32

            ' Process all pixels.
            RowIndex = 0
            ' The loops run in the same row-major order as the buffer, so RowIndex can advance by
            ' m_Channels per pixel instead of being recomputed from Line and Column.
            For Line = 0 To .m_Height - 1
                For Column = 0 To .m_Width - 1
                    ' Starting at 0, the lowest byte value, is enough because the centre pixel is
                    ' always inside the image and is always compared. The stored maximum is
                    ' therefore a real value from the window.
                    RedMaxValue = 0
                    GreenMaxValue = 0
                    BlueMaxValue = 0

                    ' Process all points.
                    For OffsetY = -Size To Size
                        For OffsetX = -Size To Size
                            ' Calculate offsets with respecting image borders.
                            TempX = Column + OffsetX
                            ' Continue For drops a neighbour whose column falls outside the image.
                            ' The same applies on the next check for rows.
                            If TempX < 0 Or TempX >= .m_Width Then Continue For
                            ' Index briefly holds the neighbour's row number here, and is then
                            ' turned into the neighbour's byte offset on the next statement.
                            Index = Line + OffsetY
                            If Index < 0 Or Index >= .m_Height Then Continue For

                            ' Calculate RGB and alpha component.
                            Index = .m_Channels * (TempX + Index * .m_Width)

                            ' Filter the point.
                            RedMaxValue = Max(RedMaxValue, CInt(Temp(Index)))
                            GreenMaxValue = Max(GreenMaxValue, CInt(Temp(Index + 1)))
                            BlueMaxValue = Max(BlueMaxValue, CInt(Temp(Index + 2)))
                        Next
                    Next

                    ' Store.
                    .m_Pixels(RowIndex) = RedMaxValue
                    ' Only channels 0 to 2 are written. When m_Channels is larger than 3, the
                    ' remaining bytes of each pixel keep their current values.
                    .m_Pixels(RowIndex + 1) = GreenMaxValue
                    .m_Pixels(RowIndex + 2) = BlueMaxValue

                    ' Move next pixel.
                    RowIndex += .m_Channels
                Next
            Next
        End With

        Me.m_State = ControlState.NormalPixels
    End Sub

    ''' <summary>
    ''' Replaces every channel of every pixel, including any channel past blue, with the median of
    ''' that channel over a (2·Size+1)-square window. Size must be between 1 and 256. Unlike the
    ''' maximal and minimal filters, border neighbours are clamped to the nearest edge pixel, so
    ''' every window is always full.
    ''' </summary>
    Friend Sub FilterMedian(ByVal Size As Int32)
        ' Validate control state.
        If Size < 1 Or Size > 256 Then Return
        If Not Me.UpdateState(ControlState.BusyPixels) Then Return

        ' The cache holds one channel's window. Size 1 gives 9 slots and Size 2 gives 25. The
        ' count is always odd, so a single middle element exists.
        Dim CacheArray((2 * Size + 1) * (2 * Size + 1) - 1) As Int32
        Dim Line, Column, Channel, Index, RowIndex, TempX, TempY, Offset, OffsetX, OffsetY As Int32
        Dim Temp() As Byte

        ' Make copy of original pixels.
        ReDim Temp(Me.m_Channels * Me.m_Width * Me.m_Height - 1)
        ' The median must be taken from the original values. Reading m_Pixels would mix in pixels
        ' already filtered earlier in this pass.
        Me.m_Pixels.CopyTo(Temp, 0)

        RowIndex = 0
        For Line = 0 To Me.m_Height - 1
            For Column = 0 To Me.m_Width - 1

                ' Channel mode.
                For Channel = 0 To Me.m_Channels - 1
                    ' Index restarts at 0 for each channel, so the whole cache is overwritten
                    ' before each sort.
                    Index = 0

                    ' Y = -Size ... + Size
                    For OffsetY = -Size To Size
                        For OffsetX = -Size To Size
                            ' Calculate offsets with respecting image border.
                            TempX = Column + OffsetX
                            TempY = Line + OffsetY
                            ' Clamping repeats edge pixels. For a corner pixel with Size 1, the
                            ' corner value fills 4 of the 9 slots, which pulls the median towards
                            ' it.
                            If TempX < 0 Then TempX = 0
                            If TempX >= Me.m_Width Then TempX = Me.m_Width - 1
                            If TempY < 0 Then TempY = 0
                            If TempY >= Me.m_Height Then TempY = Me.m_Height - 1

                            ' Calculate RGB and alpha component.
                            Offset = Me.m_Channels * (TempX + TempY * Me.m_Width)

                            ' Filter the point.
                            CacheArray(Index) = Temp(Offset + Channel)
                            Index += 1
                        Next
                    Next

                    ' After sorting, Length \ 2 is the middle slot. With Size 1 that is index 4,
                    ' the 5th smallest of 9 values. The sort runs once per channel per pixel,
                    ' which is the main cost for large Size.
                    Array.Sort(CacheArray)
                    Me.m_Pixels(RowIndex + Channel) = CacheArray(CacheArray.Length \ 2)
                Next

                ' Move next pixel.
                RowIndex += Me.m_Channels
            Next
        Next

        ' Filtering is done, so the pixel buffer is released to NormalPixels.
        Me.m_State = ControlState.NormalPixels
    End Sub

    ''' <summary>
    ''' Mirror of FilterMaximal. Each pixel's red, green and blue take the smallest value of that
    ''' channel in the window. Neighbours outside the image are skipped, and Size must be between 1
    ''' and 256.
    ''' </summary>
    Friend Sub FilterMinimal(ByVal Size As Int32)
        ' Validate control state.
        If Size < 1 Or Size > 256 Then Return
        If Not Me.UpdateState(ControlState.BusyPixels) Then Return

        Dim Line, Column, TempX, RowIndex, OffsetX, OffsetY As Int32
        Dim Temp() As Byte

        With Me

            ' Make a temporary filter array.
            ReDim Temp(.m_Channels * .m_Width * .m_Height - 1)
            .m_Pixels.CopyTo(Temp, 0)

            Dim Index, RedMinValue, GreenMinValue, BlueMinValue As Int32

            ' Process all pixels.
            RowIndex = 0
            For Line = 0 To .m_Height - 1
                For Column = 0 To .m_Width - 1
                    ' Starting at 255, the highest byte value, is safe because the centre pixel is
                    ' always included. The result is therefore a value actually present in the
                    ' window.
                    RedMinValue = 255
                    GreenMinValue = 255
                    BlueMinValue = 255

                    ' Process all points.
                    For OffsetY = -Size To Size
                        For OffsetX = -Size To Size
                            ' Calculate offsets with respecting image borders.
                            TempX = Column + OffsetX
                            ' Out-of-range neighbours are skipped, not clamped, so edge windows
                            ' contain fewer pixels.
                            If TempX < 0 Or TempX >= .m_Width Then Continue For
                            Index = Line + OffsetY
                            If Index < 0 Or Index >= .m_Height Then Continue For

                            ' Calculate RGB and alpha component.
                            Index = .m_Channels * (TempX + Index * .m_Width)

                            ' Filter the point.
                            RedMinValue = Min(RedMinValue, CInt(Temp(Index)))
                            GreenMinValue = Min(GreenMinValue, CInt(Temp(Index + 1)))
                            BlueMinValue = Min(BlueMinValue, CInt(Temp(Index + 2)))
                        Next
                    Next

                    ' Store.
                    .m_Pixels(RowIndex) = RedMinValue
                    ' Channels past blue are left unchanged, as in FilterMaximal.
                    .m_Pixels(RowIndex + 1) = GreenMinValue
                    .m_Pixels(RowIndex + 2) = BlueMinValue

                    ' Move next pixel.
                    RowIndex += .m_Channels
                Next
            Next
        End With

        ' Back to NormalPixels after the last row.
        Me.m_State = ControlState.NormalPixels
    End Sub

    ''' <summary>
    ''' Sets each pixel's red, green and blue to the most frequent value of that channel in a
    ''' (2·Size+1)-square window with clamped borders. It builds one 256-bin histogram per channel
    ''' and tracks the leading value while counting.
    ''' </summary>
    Friend Sub FilterMostMedian(ByVal Size As Int32)
        ' Validate control state.
        If Size < 1 Or Size > 256 Then Return
        If Not Me.UpdateState(ControlState.BusyPixels) Then Return

        Dim Temp() As Byte
        Dim Line, Column, OffsetX, OffsetY, TempX, TempY, Offset, RowIndex,
            RedValue, GreenValue, BlueValue, RedMode, RedIndex,
            GreenMode, GreenIndex, BlueMode, BlueIndex As Int32
        ' Each bin is indexed directly by a byte value from 0 to 255, so no range check is needed.
        Dim RedArray(255), GreenArray(255), BlueArray(255) As Int32

        ' Make copy of original pixels.
        ReDim Temp(Me.m_Channels * Me.m_Width * Me.m_Height - 1)
        Me.m_Pixels.CopyTo(Temp, 0)

        RowIndex = 0
        For Line = 0 To Me.m_Height - 1
            For Column = 0 To Me.m_Width - 1
                ' Reset arrays.
                FillIntArray(RedArray, 0)
                FillIntArray(GreenArray, 0)
                FillIntArray(BlueArray, 0)
                ' A Mode variable holds the count of the value in the matching Index variable.
                ' Both start at 0, which agrees with the empty bin for value 0.
                RedMode = 0
                RedIndex = 0
                GreenMode = 0
                GreenIndex = 0
                BlueMode = 0
                BlueIndex = 0

                ' Y = -Size ... + Size
                For OffsetY = -Size To Size
                    For OffsetX = -Size To Size
                        ' Calculate offsets with respecting image border.
                        TempX = Column + OffsetX
                        TempY = Line + OffsetY
                        ' Clamping counts edge pixels more than once. With Size 1, a corner
                        ' pixel's own value is counted 4 times in its 9-sample window.
                        If TempX < 0 Then TempX = 0
                        If TempX >= Me.m_Width Then TempX = Me.m_Width - 1
                        If TempY < 0 Then TempY = 0
                        If TempY >= Me.m_Height Then TempY = Me.m_Height - 1

                        ' Calculate RGB and alpha component.
                        Offset = Me.m_Channels * (TempX + TempY * Me.m_Width)

                        ' Filter the points.
                        RedValue = Temp(Offset)
                        GreenValue = Temp(Offset + 1)
                        BlueValue = Temp(Offset + 2)
                        RedArray(RedValue) += 1
                        GreenArray(GreenValue) += 1
                        BlueArray(BlueValue) += 1

                        ' Red component filter.
                        If RedValue = RedIndex Then
                            RedMode += 1
                        ElseIf RedArray(RedValue) > RedMode Then
                            RedMode = RedArray(RedValue)
                            RedIndex = RedValue
                        End If

                        ' Green component filter.
                        If GreenValue = GreenIndex Then
                            GreenMode += 1
                        ElseIf GreenArray(GreenValue) > GreenMode Then
                            GreenMode = GreenArray(GreenValue)
                            GreenIndex = GreenValue
                        End If

                        ' Blue component filter.
                        If BlueValue = BlueIndex Then
                            BlueMode += 1
                        ElseIf BlueArray(BlueValue) > BlueMode Then
                            BlueMode = BlueArray(BlueValue)
                            BlueIndex = BlueValue
                        End If
                    Next
                Next

                ' Store.
                Me.m_Pixels(RowIndex) = RedIndex
                Me.m_Pixels(RowIndex + 1) = GreenIndex
                Me.m_Pixels(RowIndex + 2) = BlueIndex

                ' Move next pixel.
                RowIndex += Me.m_Channels
            Next
        Next

        Me.m_State = ControlState.NormalPixels
    End Sub

    ''' <summary>
    ''' Measures how much the pixel's 3×3 neighbourhood differs from its centre. Below Level percent
    ''' it applies FilterLess to the neighbourhood, otherwise FilterGreater. GetFilteredValue turns
    ''' the nine samples of one channel into the output byte.
    ''' </summary>
    Friend Sub FilterPositional(ByVal Level As Double,
                                ByVal FilterLess As Filter.PositionalType,
                                ByVal FilterGreater As Filter.PositionalType)
        ' Validate control state.
        If Level < 0 Or Level > 100 Then Return
        Dim Temp() As Byte, dVal, LevelPercent As Double
        Dim Line, Column, TempX, TempY, Index As Int32
        Dim WorkingArea(,) As Byte

        ' Make a temporary filter array.
        LevelPercent = Level / 100
        ' When both filter types are None there is nothing to do. This return happens before
        ' UpdateState, so m_State is not changed.
        If FilterLess = Filter.PositionalType.None And
           FilterGreater = Filter.PositionalType.None Then Return
        ' Beyond this point the pixel buffer is marked busy, and it is reset to NormalPixels after
        ' the loops.
        If Not Me.UpdateState(ControlState.BusyPixels) Then Return
        ReDim Temp(Me.m_Channels * Me.m_Width * Me.m_Height - 1)
        Me.m_Pixels.CopyTo(Temp, 0)

        ' Working array.
        ' R - 0, G - 1, B - 2.
        ReDim WorkingArea(2, 9)

        ' Initialize index.
        Index = 0
        ' WorkingArea's first index is the channel (0 red, 1 green, 2 blue). Its second index is
        ' the neighbour slot 0 to 8 in reading order: the top row is 0 to 2, the centre row is 3
        ' to 5 and the bottom row is 6 to 8, with slot 4 being the pixel itself.
        For Line = 0 To Me.m_Height - 1
            For Column = 0 To Me.m_Width - 1

                ' Check pixels in 3x3 array.
                TempY = Max(Line - 1, 0)
                TempX = Max(Column - 1, 0)

                ' Red.
                WorkingArea(0, 0) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 0) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 0) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempX = Column
                WorkingArea(0, 1) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 1) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 1) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempX = Min(Column + 1, Me.m_Width - 1)
                WorkingArea(0, 2) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 2) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 2) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempY = Line
                ' The middle row of the neighbourhood: slots 3, 4 and 5.
                TempX = Max(Column - 1, 0)
                WorkingArea(0, 3) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 3) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 3) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempX = Column
                WorkingArea(0, 4) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 4) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 4) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempX = Min(Column + 1, Me.m_Width - 1)
                WorkingArea(0, 5) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 5) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 5) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempY = Min(Line + 1, Me.m_Height - 1)
                ' The bottom row, clamped to the last image row: slots 6, 7 and 8.
                TempX = Max(Column - 1, 0)
                WorkingArea(0, 6) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 6) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 6) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempX = Column
                WorkingArea(0, 7) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 7) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 7) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' Red.
                TempX = Min(Column + 1, Me.m_Width - 1)
                WorkingArea(0, 8) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 0)
                ' Green.
                WorkingArea(1, 8) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 1)
                ' Blue.
                WorkingArea(2, 8) = Temp(Me.m_Channels * (TempX + TempY *
                                                          Me.m_Width) + 2)

                ' dVal becomes the largest absolute channel difference between any neighbour and
                ' the centre. Slot 4 compares the centre with itself and adds 0.
                dVal = 0
                For TempY = 0 To 8
                    dVal = Max(dVal, MaximalFrom3(Math.Abs(CDbl(WorkingArea(0, TempY)) -
                               CDbl(WorkingArea(0, 4))), Math.Abs(CDbl(WorkingArea(1, TempY)) -
                                   CDbl(WorkingArea(1, 4))), Math.Abs(CDbl(WorkingArea(2, TempY)) -
                                                CDbl(WorkingArea(2, 4)))))
                Next
                ' Dividing by 255 maps the difference to 0 to 1 so it can be compared with
                ' Level/100. With Level 10 the threshold is 0.1. A largest difference of 20 gives
                ' about 0.078, so FilterLess is used.
                dVal = dVal / 255

                ' The test is strict. With Level 0 every pixel takes FilterGreater. With Level 100
                ' only pixels with a neighbour differing by a full 255 in some channel take
                ' FilterGreater.
                If dVal < LevelPercent Then
                    Me.m_Pixels(Index + 0) = GetFilteredValue(WorkingArea,
                                                              0, FilterLess)
                    Me.m_Pixels(Index + 1) = GetFilteredValue(WorkingArea,
                                                              1, FilterLess)
                    Me.m_Pixels(Index + 2) = GetFilteredValue(WorkingArea,
                                                              2, FilterLess)
                Else
                    Me.m_Pixels(Index + 0) = GetFilteredValue(WorkingArea,
                                                              0, FilterGreater)
                    Me.m_Pixels(Index + 1) = GetFilteredValue(WorkingArea,
                                                              1, FilterGreater)
                    Me.m_Pixels(Index + 2) = GetFilteredValue(WorkingArea,
                                                              2, FilterGreater)
                End If

                ' Next pixel.
                Index = Index + Me.m_Channels
            Next Column
        Next Line

        Me.m_State = ControlState.NormalPixels
    End Sub

    ''' <summary>
    ''' Vertical or horizontal Prewitt kernel for Filter3. Other values do nothing.
    ''' </summary>
    Friend Sub FilterPrewitt(ByVal Type As Filter.PrewittType)
        If Type = Filter.PrewittType.Vertical Then
            Call Filter3(PhotoEx.Matrix.Prewitt.Vertical)
        ElseIf Type = Filter.PrewittType.Horizontal Then
            Call Filter3(PhotoEx.Matrix.Prewitt.Horizontal)
        End If
    End Sub

    ''' <summary>
    ''' Maps each of the eight compass directions to its relief kernel. A value outside these eight
    ''' leaves the image and state untouched.
    ''' </summary>
    Friend Sub FilterRelief(ByVal Type As Filter.ReliefType)
        If Type = Filter.ReliefType.North Then
            Call Filter3(PhotoEx.Matrix.Relief.North)
        ElseIf Type = Filter.ReliefType.NorthWest Then
            Call Filter3(PhotoEx.Matrix.Relief.NorthWest)
        ElseIf Type = Filter.ReliefType.West Then
            Call Filter3(PhotoEx.Matrix.Relief.West)
        ElseIf Type = Filter.ReliefType.SouthWest Then
            Call Filter3(PhotoEx.Matrix.Relief.SouthWest)
        ElseIf Type = Filter.ReliefType.South Then
            Call Filter3(PhotoEx.Matrix.Relief.South)
        ElseIf Type = Filter.ReliefType.SouthEast Then
            Call Filter3(PhotoEx.Matrix.Relief.SouthEast)
        ElseIf Type = Filter.ReliefType.East Then
            Call Filter3(PhotoEx.Matrix.Relief.East)
        ElseIf Type = Filter.ReliefType.NorthEast Then
            Call Filter3(PhotoEx.Matrix.Relief.NorthEast)
        End If
    End Sub

    ''' <summary>
    ''' Roberts kernel for one of the two diagonals. Other values do nothing.
    ''' </summary>
    Friend Sub FilterRoberts(ByVal Type As Filter.RobertsType)
        If Type = Filter.RobertsType.Diagonal1 Then
            Call Filter3(PhotoEx.Matrix.Roberts.Diagonal1)
        ElseIf Type = Filter.RobertsType.Diagonal2 Then
            Call Filter3(PhotoEx.Matrix.Roberts.Diagonal2)
        End If
    End Sub

    ''' <summary>
    ''' Builds a 3×3 sharpening kernel whose centre weight depends on Level, from 0 to 100. Values
    ''' outside that range return without changes, and Filter3 does the actual filtering.
    ''' </summary>
    Friend Sub FilterSharpen(ByVal Level As Double)
        ' Validate control state.
        If Level < 0 Or Level > 100 Then Return

        Dim CenterValue As Double
        Dim Id As Int32
        Dim Values() As Double

        ' The centre weight falls linearly as Level rises. Level 100 gives 9, Level 50 gives 20.5
        ' and Level 0 gives 32.
        CenterValue = 9 + 23 * (100 - Level) / 100
        Id = 1
        ReDim Values(8)
        ' The nine weights are in reading order with the centre at index 4. The sum is CenterValue
        ' − 8, which is 1 at Level 100 and 24 at Level 0.
        Values(0) = -1
        Values(1) = -1
        Values(2) = -1
        Values(3) = -1
        Values(4) = CenterValue
        Values(5) = -1
        Values(6) = -1
        Values(7) = -1
        Values(8) = -1

        ' Matrix is built from Id and the nine weights, and Filter3 applies it to the image.
        Call Filter3(New PhotoEx.Matrix(Id, Values))
    End Sub

    ''' <summary>
    ''' Vertical or horizontal Sobel kernel for Filter3. Other values do nothing.
    ''' </summary>
    Friend Sub FilterSobel(ByVal Type As Filter.SobelType)
        If Type = Filter.SobelType.Vertical Then
            Call Filter3(PhotoEx.Matrix.Sobel.Vertical)
        ElseIf Type = Filter.SobelType.Horizontal Then
            Call Filter3(PhotoEx.Matrix.Sobel.Horizontal)
        End If
    End Sub

#End Region

#Region " Methods: Draw "

    ''' <summary>
    ''' Draws an arc of the ellipse bounded by Rectangle, with angles in degrees as GDI+ uses them.
    ''' The Graphics object is created for this call only and disposed before m_State returns to
    ''' NormalBitmap. All the other drawing methods here use the same pattern.
    ''' </summary>
    Friend Sub DrawArc(ByVal Pen As Pen, ByVal Rectangle As Rectangle,
                       ByVal StartAngle As Single, ByVal SweepAngle As Single,
                       ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        ' Graphics.FromImage draws straight into m_Bitmap, so the result is visible as soon as
        ' this call ends.
        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        Temp.DrawArc(Pen, Rectangle, StartAngle, SweepAngle)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Draws one cubic Bézier curve from Point1 to Point4, with Point2 and Point3 as control
    ''' points.
    ''' </summary>
    Friend Sub DrawBezier(ByVal Pen As Pen, ByVal Point1 As Point, ByVal Point2 As Point,
                          ByVal Point3 As Point, ByVal Point4 As Point,
                          ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        Temp.DrawBezier(Pen, Point1, Point2, Point3, Point4)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Fills and/or outlines an ellipse inside Rectangle.
    ''' </summary>
    Friend Sub DrawEllipse(ByVal Pen As Pen, ByVal Brush As Brush, ByVal Rectangle As Rectangle,
                           ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        ' These are reference tests against the shared Transparent objects. Passing exactly
        ' Brushes.Transparent or Pens.Transparent skips that step, while any other brush or pen is
        ' used even if it is see-through. The fill comes first so the outline stays on top.
        If Brush IsNot Brushes.Transparent Then Temp.FillEllipse(Brush, Rectangle)
        If Pen IsNot Pens.Transparent Then Temp.DrawEllipse(Pen, Rectangle)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Scales Image into Rectangle on m_Bitmap. Image is passed ByRef but is not reassigned here.
    ''' </summary>
    Friend Sub DrawImage(ByRef Image As Image, ByVal Rectangle As Rectangle,
                         ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Nothing and images smaller than 2 pixels in either direction are ignored before the
        ' bitmap is marked busy.
        If Image Is Nothing Then Return
        If Image.Width < 2 Or Image.Height < 2 Then Return
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        ' SmoothingMode does not reach DrawImage, so None scales by nearest neighbour here.
        If SmoothingMode = Drawing2D.SmoothingMode.None Then Temp.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
        ' The whole source image is stretched or shrunk to fit Rectangle.
        Temp.DrawImage(Image, Rectangle)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Draws a single straight segment between the two points.
    ''' </summary>
    Friend Sub DrawLine(ByVal Pen As Pen, ByVal Point1 As Point, ByVal Point2 As Point,
                        ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        Temp.DrawLine(Pen, Point1, Point2)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Fills and/or outlines Path, using the same Transparent reference tests as DrawEllipse. Path
    ''' is passed ByRef but only read.
    ''' </summary>
    Friend Sub DrawPath(ByVal Pen As Pen, ByVal Brush As Brush,
                        ByRef Path As Drawing2D.GraphicsPath,
                        ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        If Brush IsNot Brushes.Transparent Then Temp.FillPath(Brush, Path)
        If Pen IsNot Pens.Transparent Then Temp.DrawPath(Pen, Path)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Needs at least two points. The polygon is closed back to the first point, and the fill goes
    ''' under the outline.
    ''' </summary>
    Friend Sub DrawPolygon(ByVal Pen As Pen, ByVal Brush As Brush, ByVal Points As Point(),
                           ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Points.Length < 2 Then Return
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        If Not Brush Is Brushes.Transparent Then Temp.FillPolygon(Brush, Points)
        If Not Pen Is Pens.Transparent Then Temp.DrawPolygon(Pen, Points)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Open polyline. DrawLines joins each point to the next, and at least two points are required.
    ''' </summary>
    Friend Sub DrawPolyline(ByVal Pen As Pen, ByVal Points As Point(),
                            ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Points.Length < 2 Then Return
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        Temp.DrawLines(Pen, Points)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    Friend Sub DrawRectangle(ByVal Pen As Pen, ByVal Brush As Brush, ByVal Rectangle As Rectangle,
                             ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        If Brush IsNot Brushes.Transparent Then Temp.FillRectangle(Brush, Rectangle)
        If Pen IsNot Pens.Transparent Then Temp.DrawRectangle(Pen, Rectangle)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' DrawCurve draws a smooth open curve through every point. At least two points are required.
    ''' </summary>
    Friend Sub DrawSpline(ByVal Pen As Pen, ByVal Points As Point(),
                          ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Points.Length < 2 Then Return
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        Temp.DrawCurve(Pen, Points)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Closed, optionally filled curve through the points. It needs at least three points to
    ''' enclose an area.
    ''' </summary>
    Friend Sub DrawSplineClosed(ByVal Pen As Pen, ByVal Brush As Brush, ByVal Points As Point(),
                                ByVal SmoothingMode As Drawing2D.SmoothingMode)
        ' Validate control state.
        If Points.Length < 3 Then Return
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.SmoothingMode = SmoothingMode
        If Not Brush Is Brushes.Transparent Then Temp.FillClosedCurve(Brush, Points)
        If Not Pen Is Pens.Transparent Then Temp.DrawClosedCurve(Pen, Points)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Draws Text with Point as its top-left origin and the default string layout. Only the text
    ''' rendering hint is set, not a smoothing mode. Empty text returns before the state changes.
    ''' </summary>
    Friend Sub DrawText(ByVal Text As String, ByVal Point As Point, ByVal Font As Font,
                        ByVal Brush As Brush, ByVal TextMode As System.Drawing.Text.TextRenderingHint)
        ' Validate control state.
        If Text.Length < 1 Then Return
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Temp.TextRenderingHint = TextMode
        Temp.DrawString(Text, Font, Brush, Point.X, Point.Y)
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

    ''' <summary>
    ''' Draws Text anchored to a corner, edge middle or side of m_Bitmap as chosen by Align. X and
    ''' Y give the anchor point, and the StringFormat places the text around it: Near starts at the
    ''' point, Center centres on it and Far ends at it.
    ''' </summary>
    Friend Sub DrawAnnotation(ByVal Text As String, ByVal Align As Draw.AlignType,
                              ByVal Font As Font, ByVal Brush As Brush,
                              ByVal TextMode As System.Drawing.Text.TextRenderingHint)
        ' Validate control state.
        If Text.Length < 1 Then Return
        ' Empty text leaves the bitmap and state alone.
        If Not Me.UpdateState(ControlState.BusyBitmap) Then Return
        Dim Temp As Graphics
        ' If Align matches none of the cases, X and Y stay 0 and the default format applies, so
        ' the text starts at the top-left corner.
        Dim X, Y As Single
        Dim Format As StringFormat

        Temp = Graphics.FromImage(Me.m_Bitmap)
        Format = New StringFormat
        ' Alignment.
        If Align = Draw.AlignType.VerticalLeftBottom Then
            ' With DirectionVertical, Alignment works along the vertical axis and LineAlignment
            ' along the horizontal. Here Far ends the text at the bottom row and Near keeps it on
            ' the left edge.
            X = 0
            Y = Me.m_Bitmap.Height - 1
            ' Vertical alignment. Reads from bottom to top.
            Format.FormatFlags = StringFormatFlags.DirectionVertical
            Format.Alignment = StringAlignment.Far
            Format.LineAlignment = StringAlignment.Near
        ElseIf Align = Draw.AlignType.VerticalLeft Then
            X = 0
            ' For an odd height such as 481, the anchor is 240.5. Center alignment then spreads
            ' the text evenly above and below it.
            Y = Me.m_Bitmap.Height / 2
            ' Vertical alignment. Reads from bottom to top.
            Format.FormatFlags = StringFormatFlags.DirectionVertical
            Format.Alignment = StringAlignment.Center
            Format.LineAlignment = StringAlignment.Near
        ElseIf Align = Draw.AlignType.VerticalLeftTop Then
            X = 0
            Y = 0
            ' Vertical alignment. Reads from bottom to top.
            Format.FormatFlags = StringFormatFlags.DirectionVertical
            Format.Alignment = StringAlignment.Near
            Format.LineAlignment = StringAlignment.Near
        ElseIf Align = Draw.AlignType.VerticalRightBottom Then
            ' Width − 1 is the last column. LineAlignment Far places the text's columns to the
            ' left of X, so it stays inside the bitmap.
            X = Me.m_Bitmap.Width - 1
            Y = Me.m_Bitmap.Height - 1
            ' Vertical alignment. Reads from bottom to top.
            Format.FormatFlags = StringFormatFlags.DirectionVertical
            Format.Alignment = StringAlignment.Far
            Format.LineAlignment = StringAlignment.Far
        ElseIf Align = Draw.AlignType.VerticalRight Then
            X = Me.m_Bitmap.Width - 1
            Y = Me.m_Bitmap.Height / 2
            ' Vertical alignment. Reads from bottom to top.
            Format.FormatFlags = StringFormatFlags.DirectionVertical
            Format.Alignment = StringAlignment.Center
            Format.LineAlignment = StringAlignment.Far
        ElseIf Align = Draw.AlignType.VerticalRightTop Then
            X = Me.m_Bitmap.Width - 1
            Y = 0
            ' Vertical alignment. Reads from bottom to top.
            Format.FormatFlags = StringFormatFlags.DirectionVertical
            Format.Alignment = StringAlignment.Near
            Format.LineAlignment = StringAlignment.Far
        ElseIf Align = Draw.AlignType.HorizontalLeftTop Then
            X = 0
            Y = 0
            ' Horizontal alignment.
            Format.Alignment = StringAlignment.Near
            Format.LineAlignment = StringAlignment.Near
        ElseIf Align = Draw.AlignType.HorizontalTop Then
            ' On a 640×480 bitmap the anchor is (320, 0), and the text is centred horizontally
            ' with its top on row 0.
            X = Me.m_Bitmap.Width / 2
            Y = 0
            ' Horizontal alignment.
            Format.Alignment = StringAlignment.Center
            Format.LineAlignment = StringAlignment.Near
        ElseIf Align = Draw.AlignType.HorizontalRightTop Then
            X = Me.m_Bitmap.Width - 1
            Y = 0
            ' Horizontal alignment.
            Format.Alignment = StringAlignment.Far
            Format.LineAlignment = StringAlignment.Near
        ElseIf Align = Draw.AlignType.HorizontalLeftBottom Then
            X = 0
            Y = Me.m_Bitmap.Height - 1
            ' Horizontal alignment.
            Format.Alignment = StringAlignment.Near
            Format.LineAlignment = StringAlignment.Far
        ElseIf Align = Draw.AlignType.HorizontalBottom Then
            X = Me.m_Bitmap.Width / 2
            Y = Me.m_Bitmap.Height - 1
            ' Horizontal alignment.
            Format.Alignment = StringAlignment.Center
            Format.LineAlignment = StringAlignment.Far
        ElseIf Align = Draw.AlignType.HorizontalRightBottom Then
            X = Me.m_Bitmap.Width - 1
            Y = Me.m_Bitmap.Height - 1
            ' On a 640×480 bitmap the anchor is (639, 479), and Far on both axes makes the text
            ' end at that corner.
            Format.Alignment = StringAlignment.Far
            Format.LineAlignment = StringAlignment.Far
        End If

        Temp.TextRenderingHint = TextMode
        Temp.DrawString(Text, Font, Brush, X, Y, Format)
        ' The StringFormat and the Graphics are both released once the string is drawn, before the
        ' state goes back to NormalBitmap.
        Format.Dispose()
        Temp.Dispose()

        ' Update control state.
        Me.m_State = ControlState.NormalBitmap
    End Sub

#End Region

End Class
