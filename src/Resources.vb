Option Strict On
Option Explicit On 

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Namespace Global

''' <summary>
''' This class holds a list of named Text and Image items. The constructor fills it with eighteen
''' border images, which can be reached by name through IndexOf or by position through GetAt.
''' </summary>
Friend Class Resources
    ''' <summary>
    ''' The single store behind IndexOf, GetAt and GetCount. ArrayList holds its elements as Object,
    ''' so each read in this class goes through CType to Item before Name or Type can be used. In
    ''' this class only the constructor adds to the list and nothing removes from it. The positions
    ''' that the Add order fixes therefore stay the same for as long as the Resources object exists.
    ''' </summary>
    Private m_Items As New ArrayList

    ''' <summary>
    ''' This is the base for every stored entry. Text and Image are nested inside Item, which lets
    ''' their constructors assign the private m_Type and m_Name fields directly. A subclass declared
    ''' outside Item could not do that, and its Type would stay None.
    ''' </summary>
    Friend MustInherit Class Item
        ''' <summary>
        ''' Backing field for Name, shared by both subclasses, which write it directly from their
        ''' constructors. The empty-string start holds only for the parameterless constructors. The
        ''' named constructors store the argument exactly as given, so an item built with a Nothing
        ''' name keeps Nothing here. IndexOf then throws NullReferenceException when its scan
        ''' reaches that item.
        ''' </summary>
        Private m_Name As String = ""
        ''' <summary>
        ''' None remains the value only when no subclass constructor has set a kind.
        ''' </summary>
        Private m_Type As Types = Types.None

        ''' <summary>
        ''' Name stays writable after the item is in the list, so renaming changes what IndexOf
        ''' finds. Nothing here rejects duplicate names.
        ''' </summary>
        Friend Property Name() As String
            Get
                ' Returns the field itself, so it can be Nothing when a constructor or the setter
                ' stored Nothing. The empty string appears only when no name was ever given.
                Return m_Name
            End Get
            Set(ByVal Value As String)
                ' The new value is not checked. Assigning Nothing does not fail at this point; the
                ' failure comes later, in IndexOf, which calls ToUpper on the name of each item it
                ' visits before it finds a match.
                m_Name = Value
            End Set
        End Property
        ''' <summary>
        ''' The kind is fixed at construction. Test it before casting an item from GetAt to Text or
        ''' Image, because a CType to the wrong subclass throws InvalidCastException.
        ''' </summary>
        Friend ReadOnly Property Type() As Types
            Get
                ' For objects built through Text or Image this is never None, because each of
                ' their four constructors assigns m_Type before returning.
                Return m_Type
            End Get
        End Property

        ''' <summary>
        ''' The kinds a stored entry can have. Comparing Item.Type with these members picks the cast
        ''' target: Text for Item.Text and Image for Item.Image. The enum is nested in Item, so code
        ''' outside refers to it as Item.Types.
        ''' </summary>
        Friend Enum Types
            ''' <summary>
            ''' The explicit 0 makes None the enum's default value. That is also the value an enum
            ''' field holds before anything assigns it, so the field initializer and the default
            ''' agree.
            ''' </summary>
            None = 0
            ''' <summary>
            ''' With no explicit value, Text takes the next integer after None, so it is 1.
            ''' </summary>
            Text
            ''' <summary>
            ''' Image follows Text and so has the value 2. Inserting a member above it would
            ''' renumber it, which matters only to code that stores or compares the numbers rather
            ''' than the member names.
            ''' </summary>
            Image
        End Enum

        ''' <summary>
        ''' A name and string value pair. None of the eighteen entries the Resources constructor
        ''' adds is a Text, so on a freshly built Resources every GetAt result reports Type Image.
        ''' </summary>
        Friend Class Text
            Inherits Item

            ''' <summary>
            ''' Starts as the empty string, so the parameterless constructor yields a Value that can
            ''' be used without a null check. The two-argument constructor overwrites it, with
            ''' Nothing if that is what it receives.
            ''' </summary>
            Private m_Value As String = ""

            ''' <summary>
            ''' Read-write with no validation, unlike Type, which is fixed. Changing Value does not
            ''' move the item or change how IndexOf finds it, because lookup compares Name only.
            ''' </summary>
            Friend Property Value() As String
                Get
                    ' Returns whatever was last stored, Nothing included.
                    Return m_Value
                End Get
                Set(ByVal Value As String)
                    ' Inside this setter the name Value means the setter's parameter, not the
                    ' property. This line therefore copies the incoming string into the field
                    ' rather than reading the property back.
                    m_Value = Value
                End Set
            End Property

            ''' <summary>
            ''' This leaves Name and Value as empty strings, not Nothing.
            ''' </summary>
            Friend Sub New()
                ' Without this assignment the item would report Types.None, and code that tests
                ' Type before casting would not treat it as a Text.
                m_Type = Types.Text
            End Sub
            ''' <summary>
            ''' Both strings are stored exactly as given, including Nothing.
            ''' </summary>
            Friend Sub New(ByVal Name As String, ByVal Value As String)
                ' The kind is recorded first. The order of the three assignments does not matter,
                ' since none of them reads another field.
                m_Type = Types.Text
                ' The parameter Name hides the inherited property inside this constructor, so the
                ' field is written directly. That is allowed only because Text is nested in Item,
                ' which owns the private field.
                m_Name = Name
                ' The same shadowing applies: Value here is the parameter, and the field receives
                ' it unchanged, with no conversion of Nothing to an empty string.
                m_Value = Value
            End Sub
        End Class
        ''' <summary>
        ''' A fixed-size RGB bitmap. After construction nothing in the class changes its size or
        ''' pixels: Width and Height are read-only, and m_Pixels is written only by the constructor
        ''' loop. Reads go through the GetRed, GetGreen and GetBlue overloads. The coordinate
        ''' overloads turn X and Y into a byte offset and pass it to the offset overloads.
        ''' </summary>
        Friend Class Image
            Inherits Item

            ''' <summary>
            ''' Packed RGB bytes, three per pixel, in the order the constructor read the input
            ''' entries. After the full constructor its length is 3 * Width * Height + 1. For the 16
            ''' by 16 Wide images that is 769 bytes, indices 0 to 768. After the parameterless
            ''' constructor it stays Nothing.
            ''' </summary>
            Private m_Pixels() As Byte
            ''' <summary>
            ''' Row stride for the coordinate getters: each step in Y moves the byte offset by 3 *
            ''' m_Width.
            ''' </summary>
            Private m_Width As Integer
            ''' <summary>
            ''' Stored and exposed through Height, but no getter reads it. Reads are bounded only by
            ''' the array length.
            ''' </summary>
            Private m_Height As Integer

            ''' <summary>
            ''' Pixel columns per row, as passed to the constructor. It is 0 for an instance made
            ''' with the parameterless constructor.
            ''' </summary>
            Friend ReadOnly Property Width() As Integer
                Get
                    Return m_Width
                End Get
            End Property
            ''' <summary>
            ''' Pixel rows, as passed to the constructor. Together with Width it gives the number of
            ''' pixels a caller can walk, Width * Height. For example, the 12 by 12 Medium entries
            ''' of the Brown, Blue and Grayscale families have 144 pixels.
            ''' </summary>
            Friend ReadOnly Property Height() As Integer
                Get
                    Return m_Height
                End Get
            End Property

            ''' <summary>
            ''' This leaves Width and Height at 0 and the pixel buffer as Nothing. Any GetRed,
            ''' GetGreen or GetBlue call on such an instance throws NullReferenceException.
            ''' </summary>
            Friend Sub New()
                ' Sets only the kind. Name keeps its empty-string default and both size fields
                ' stay 0, so a caller loop bounded by Width * Height reads nothing from the
                ' missing buffer.
                m_Type = Types.Image
            End Sub
            ''' <summary>
            ''' Width and Height describe the pixel grid. Pixels holds one ARGB Integer per pixel,
            ''' as produced by Color.ToArgb, listed left to right and then top to bottom.
            ''' </summary>
            Friend Sub New(ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Pixels() As Integer)
                ' Index into the caller's Pixels array, one step per pixel.
                Dim i As Integer
                ' The current pixel decoded from its packed Integer, so its R, G and B bytes can
                ' be read by name.
                Dim C As Color
                ' Write offset into m_Pixels. It starts at 0 and grows by 3 per pixel, so at the
                ' top of each pass it equals 3 * i. For i = 4 it is 12.
                Dim P As Integer = 0

                ' Recorded first, as in the other constructors; none of the later steps reads it.
                m_Type = Types.Image
                ' Stored as given. A Nothing name is kept here and causes trouble only later, when
                ' IndexOf reaches this item.
                m_Name = Name
                ' Width and Height must be stored before the ReDim below, because the buffer size
                ' is computed from these fields and not from the parameters. Moving the ReDim
                ' above these two lines would size the buffer from zeros.
                m_Width = Width
                ' For a 9 by 9 image these two fields give the ReDim an upper bound of 3 * 9 * 9 =
                ' 243, so the buffer holds 244 bytes.
                m_Height = Height
                ' ReDim takes an upper bound, not a length. A 3 by 3 image therefore gets byte
                ' indices 0 to 27. Each pixel fills three consecutive bytes, red then green then
                ' blue, in the order the Pixels array lists them.
                ReDim m_Pixels(3 * m_Width * m_Height)

                ' The loop runs over Pixels.Length, not Width * Height, so the caller must pass
                ' exactly Width * Height entries, row by row from the top. A shorter array leaves
                ' the later pixels as zero bytes, which read back as black. An array even one
                ' entry longer writes past the buffer and throws IndexOutOfRangeException partway
                ' through. A Nothing array throws NullReferenceException.
                For i = 0 To Pixels.Length - 1
                    ' Only R, G and B are kept from the ARGB value. Alpha is dropped, so any
                    ' transparency in a source color is lost.
                    C = Color.FromArgb(Pixels(i))
                    ' Red goes at offset P. Take the second entry of the Brown Thin grid,
                    ' FromArgb(204, 153, 153): there i = 1 and P = 3, so byte 3 gets 204.
                    m_Pixels(P + 0) = C.R
                    ' Green goes one byte after red. In the same example byte 4 gets 153.
                    m_Pixels(P + 1) = C.G
                    ' Blue goes two bytes after red. Byte 5 gets 153, which completes pixel 1.
                    m_Pixels(P + 2) = C.B
                    ' Advancing by exactly 3 keeps the layout the getters assume, where pixel i
                    ' starts at byte 3 * i. Changing the stride here without changing the getters
                    ' would make every lookup land on the wrong channel or pixel.
                    P += 3
                Next
            End Sub

            ''' <summary>
            ''' Index is a byte offset into the RGB buffer, not a pixel number. Pass 3 * (X + Y *
            ''' Width), or use the X, Y overload. An offset that is not a multiple of three reads a
            ''' channel of a neighbouring pixel.
            ''' </summary>
            Friend Function GetRed(ByVal Index As Integer) As Byte
                ' Reads red straight from the buffer, with no check of its own. An Index below 0
                ' or past the end throws IndexOutOfRangeException from the array access. Index 0
                ' is the red of the top-left pixel.
                Return m_Pixels(Index + 0)
            End Function
            ''' <summary>
            ''' Green is the byte after red, so the caller passes the same Index it gives GetRed,
            ''' not Index + 1.
            ''' </summary>
            Friend Function GetGreen(ByVal Index As Integer) As Byte
                ' For Index 24 in a 6-wide image this reads byte 25, the green of the pixel at X =
                ' 2, Y = 1.
                Return m_Pixels(Index + 1)
            End Function
            ''' <summary>
            ''' Blue is the byte two past red. Again the caller passes the pixel's red offset.
            ''' </summary>
            Friend Function GetBlue(ByVal Index As Integer) As Byte
                ' The largest Index that names a real pixel is 3 * (Width * Height - 1). For a 3
                ' by 3 image that is 24, which reads blue at byte 26.
                Return m_Pixels(Index + 2)
            End Function
            ''' <summary>
            ''' The layout is row-major, three bytes per pixel. In a 6-wide image, X = 2, Y = 1
            ''' gives 3 * (2 + 6) = 24, so red is byte 24, green 25 and blue 26. X is not checked
            ''' against Width, so X = 6, Y = 0 reads the same bytes as X = 0, Y = 1.
            ''' </summary>
            Friend Function GetRed(ByVal X As Integer, ByVal Y As Integer) As Byte
                ' Converts the coordinates to the pixel's red offset and reuses the offset
                ' overload. For the 12 by 12 Medium images, X = 11, Y = 11 gives 3 * (11 + 132) =
                ' 429, the red of the last pixel.
                Return GetRed(3 * (X + Y * m_Width))
            End Function
            ''' <summary>
            ''' Uses the same offset formula as GetRed, so all three channel getters agree on which
            ''' pixel X, Y names.
            ''' </summary>
            Friend Function GetGreen(ByVal X As Integer, ByVal Y As Integer) As Byte
                ' Reaches green at offset + 1 through the offset overload. In the 429 example that
                ' is byte 430.
                Return GetGreen(3 * (X + Y * m_Width))
            End Function
            ''' <summary>
            ''' Completes the set of three. Reading a whole pixel computes the offset three times,
            ''' once per channel.
            ''' </summary>
            Friend Function GetBlue(ByVal X As Integer, ByVal Y As Integer) As Byte
                ' In the 429 example, blue is byte 431.
                Return GetBlue(3 * (X + Y * m_Width))
            End Function
        End Class
    End Class

    ''' <summary>
    ''' This is a linear scan of the list on every call.
    ''' </summary>
    Friend Function IndexOf(ByVal Name As String) As Integer
        ' Position in m_Items, which is also the value returned on a match.
        Dim i As Integer

        ' On a freshly built Resources, Count is 18, so a miss costs 18 comparisons. Both sides
        ' are upper-cased on every pass, so the caller's name is converted once for each item
        ' visited. For example, "images\borders\flat\medium" matches "Images\Borders\Flat\Medium"
        ' at position 7 once both are upper-cased.
        For i = 0 To m_Items.Count - 1
            ' ToUpper uses the current culture, so which names count as equal follows that
            ' culture's casing rules. The whole path-like string must match, for example
            ' "Images\Borders\Simple\Thin"; there is no match on a single segment. If two items
            ' share a name, the first one in list order wins. A Nothing Name throws
            ' NullReferenceException.
            If Name.ToUpper = CType(m_Items.Item(i), Item).Name.ToUpper Then Return i
        Next

        ' -1 means no match, which is also the result for an empty list.
        Return -1
    End Function
    ''' <summary>
    ''' Returns the stored object itself, not a copy, because Item is a class. The declared type is
    ''' the base Item, so only Name and Type can be used without a cast. Value, Width, Height and
    ''' the pixel getters need CType to the subclass that Type names.
    ''' </summary>
    Friend Function GetAt(ByVal Index As Integer) As Item
        ' ArrayList throws ArgumentOutOfRangeException for an index below 0 or at or above
        ' GetCount. Check for the -1 from IndexOf before passing its result here.
        Return CType(m_Items.Item(Index), Item)
    End Function
    ''' <summary>
    ''' Valid GetAt positions run from 0 to GetCount() - 1, which after construction is 0 to 17.
    ''' </summary>
    Friend Function GetCount() As Integer
        ' Read from the list on each call rather than cached.
        Return m_Items.Count
    End Function

    ''' <summary>
    ''' The order of the Add calls below fixes the positions GetAt returns. Positions 0 to 2 are
    ''' Simple, 3 to 5 Emboss, 6 to 8 Flat, 9 to 11 Brown, 12 to 14 Blue and 15 to 17 Grayscale,
    ''' each in Thin, Medium, Wide order. Inserting or reordering an item shifts every later index.
    ''' </summary>
    Friend Sub New()
        ' Each literal row below is one pixel row. The entry count must equal width times height,
        ' so this 3 by 3 grid needs 9 entries: a black ring around a single white center.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Simple\Thin", 3, 3, _
               New Integer() { _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb}))

        ' The 6 by 6 grid needs 36 entries: a one-pixel black ring around a 4 by 4 white block.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Simple\Medium", 6, 6, _
               New Integer() { _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb _
               }))

        ' The 9 by 9 grid needs 81 entries: a one-pixel black ring around a 7 by 7 white block.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Simple\Wide", 9, 9, _
               New Integer() { _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb _
               }))

        ' The top edge is white, the left edge silver, the right edge gray and the bottom edge
        ' black. The three Emboss sizes grow these bands in step with the grid: 3, 6 and 9 pixels
        ' square.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Emboss\Thin", 3, 3, _
               New Integer() { _
               Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb _
               }))

        ' 36 entries. The light and dark bands are two pixels deep here, and the right column and
        ' bottom row carry the corner colors.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Emboss\Medium", 6, 6, _
               New Integer() { _
               Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb _
               }))

        ' 81 entries. The bands are three pixels deep. The diagonal steps where the bands meet
        ' keep the same corner ownership as the smaller sizes.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Emboss\Wide", 9, 9, _
               New Integer() { _
               Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Gray.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb _
               }))

        ' The left and top edges are gray, the right and bottom edges silver, and the center
        ' white. Flat uses the same 3, 6 and 9 sizes as Simple and Emboss.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Flat\Thin", 3, 3, _
               New Integer() { _
               Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb _
               }))

        ' 36 entries: a gray top row and left column, a silver right column and bottom row, and a
        ' 4 by 4 white interior.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Flat\Medium", 6, 6, _
               New Integer() { _
               Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb _
               }))

        ' 81 entries with the same edge colors around a 7 by 7 white interior.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Flat\Wide", 9, 9, _
               New Integer() { _
               Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Gray.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, _
               Color.Gray.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb _
               }))

        ' The Brown, Blue and Grayscale families use 9, 12 and 16 pixel grids, not the 3, 6 and 9
        ' of the first three families. Their Thin size is as large as the Wide size above. Each
        ' grid uses three colors, a light, a middle and a dark one, and is symmetric about both
        ' axes and both diagonals.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Brown\Thin", 9, 9, _
               New Integer() { _
               Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, _
               Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, _
               Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb _
               }))

        ' 144 entries for 12 by 12. The cell layout matches Blue Medium and Grayscale Medium, with
        ' only the three colors swapped.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Brown\Medium", 12, 12, _
               New Integer() { _
               Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, _
               Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, _
               Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, _
               Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb _
               }))

        ' 256 entries for 16 by 16. The cell layout matches Blue Wide and Grayscale Wide, so a
        ' shape change here alone leaves the families out of step.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Brown\Wide", 16, 16, _
               New Integer() { _
               Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, _
               Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, _
               Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, _
               Color.FromArgb(239, 214, 198).ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.Maroon.ToArgb, Color.FromArgb(204, 153, 153).ToArgb, Color.FromArgb(239, 214, 198).ToArgb _
               }))

        ' This grid has the same cell layout as Brown Thin. The Brown light, middle and dark
        ' colors are replaced by (204, 236, 255), (166, 202, 240) and (51, 0, 102). FromArgb with
        ' three arguments gives full alpha, and the Image constructor drops alpha anyway.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Blue\Thin", 9, 9, _
               New Integer() { _
               Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, _
               Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, _
               Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb _
               }))

        ' 144 entries for 12 by 12, laid out cell for cell like Brown Medium.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Blue\Medium", 12, 12, _
               New Integer() { _
               Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, _
               Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, _
               Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb _
               }))

        ' 256 entries for 16 by 16, laid out cell for cell like Brown Wide.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Blue\Wide", 16, 16, _
               New Integer() { _
               Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, _
               Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, _
               Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, _
               Color.FromArgb(204, 236, 255).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(51, 0, 102).ToArgb, Color.FromArgb(166, 202, 240).ToArgb, Color.FromArgb(204, 236, 255).ToArgb _
               }))

        ' This grid has the same cell layout as Brown Thin, using White, Silver and Black as the
        ' light, middle and dark colors.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Grayscale\Thin", 9, 9, _
               New Integer() { _
               Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, _
               Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb _
               }))

        ' 144 entries for 12 by 12, laid out cell for cell like Brown Medium.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Grayscale\Medium", 12, 12, _
               New Integer() { _
               Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, _
               Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb _
               }))

        ' 256 entries for 16 by 16, laid out cell for cell like Brown Wide.
        m_Items.Add(New Resources.Item.Image("Images\Borders\Grayscale\Wide", 16, 16, _
               New Integer() { _
               Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, _
               Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, _
               Color.White.ToArgb, Color.Silver.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Black.ToArgb, Color.Silver.ToArgb, Color.White.ToArgb _
               }))
    End Sub
End Class

End Namespace
