Imports System.Drawing
Imports System.IO
Imports System.Text
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.GeneralDEF



Namespace CalroTec.Utilities
''' <summary>
''' Static helpers that turn colors, fonts, names and numeric arrays, lists and polygons into
''' strings and back. The array formats share one large static byte buffer. Each ...ToString writer
''' fills it and hands it to Encode. Each tagged StringTo... reader decodes into it through an
''' enumerator, which then reads its values from that same buffer. One conversion therefore has to
''' finish reading before another starts.
''' </summary>
<Serializable()> Public Class Conversion
    ''' <summary>
    ''' Prefix of every encoded block. The character right after it tells Decode the payload kind:
    ''' 'c' means LZ4-compressed bytes and a space means raw bytes. The StringTo... readers test
    ''' StartsWith on it to choose between the binary enumerators and the plain-text parser.
    ''' </summary>
    Private Const ENCODE_TAG As String = "SYMENIA"
    Private Const BYTE_CAPACITY As Integer = 200000000
    ''' <summary>
    ''' Encode starts a new line once the running line length passes this many characters, with the
    ''' header counted on the first line. Base64 goes out in 4-character groups, so after a break a
    ''' full line holds 26 groups, 104 characters (100 is not yet past the limit).
    ''' </summary>
    Private Const LINE_LENGTH As Integer = 100
    ''' <summary>
    ''' Encode builds text in a StringBuilder when its estimated length is below this value. At or
    ''' above it, Encode streams the text through a temporary file and reads the whole file back as
    ''' one string.
    ''' </summary>
    Private Const STRING_BUILDER_LIMIT As Integer = 80000
    ''' <summary>
    ''' High bit of a byte. It carries the sign of a fixed-point coordinate cut down to five bytes:
    ''' PolygonToString copies it into byte 4, and the GIS enumerator sign-extends from it.
    ''' </summary>
    Private Const BIT128 As Byte = &H80
    ''' <summary>
    ''' No code in this class locks on this object. Every array conversion reads and writes the
    ''' shared buffer below, so conversions running on several threads at once would interleave
    ''' their bytes. Callers can take this lock around a whole encode or decode-and-read sequence to
    ''' keep them apart.
    ''' </summary>
    Public Shared ConversionLock As New Object
    ''' <summary>
    ''' Scratch buffer of 200,000,001 bytes shared by every writer and reader. Writers pack elements
    ''' into it from offset 0 and pass it to Encode. Decode fills it with the recovered payload, and
    ''' the enumerators read their items from it after construction. Its size caps how much one
    ''' conversion can hold, and its contents are only meaningful until the next conversion starts.
    ''' </summary>
    Private Shared _myBytesArray(200000000) As Byte
    ''' <summary>
    ''' Number of meaningful bytes in the shared buffer. While encoding it is the packed length;
    ''' after Decode it is the decoded and, if needed, decompressed length. The GIS enumerator
    ''' checks vertex counts against it.
    ''' </summary>
    Private Shared _myBytesArrayLength As Integer = 0

    ''' <summary>
    ''' Serializable snapshot of a Font held in plain public fields: family name, unit, size and
    ''' style. ToFont builds a new Font from those four values, so nothing else a Font carries
    ''' survives the round trip.
    ''' </summary>
    <Serializable()> Public Structure XMLFont
        ''' <summary>
        ''' Copies the four properties out of f. A null f fails on the first member access.
        ''' </summary>
        Public Sub New(ByVal f As Font)
            FontFamily = f.FontFamily.Name
            GraphicsUnit = f.Unit
            Size = f.Size
            Style = f.Style
        End Sub
        ''' <summary>
        ''' Builds a fresh Font on every call. The caller owns the returned object and is
        ''' responsible for disposing it.
        ''' </summary>
        Public Function ToFont() As Font
            Return New Font(FontFamily, Size, Style, GraphicsUnit)
        End Function
        ''' <summary>
        ''' The family is kept by name only. ToFont passes that name back to the Font constructor.
        ''' </summary>
        Public FontFamily As String
        Public GraphicsUnit As GraphicsUnit
        Public Size As Single
        Public Style As FontStyle
    End Structure
    ''' <summary>
    ''' Names written as the first field of ColorToString's output. StringToColor matches them as
    ''' text, alongside the short forms 'a' and 'b'.
    ''' </summary>
    Protected Enum ColorFormat
        NamedColor
        ARGBColor
    End Enum

    ''' <summary>
    ''' Returns True when each character is a space, an underscore or something Char.IsLetterOrDigit
    ''' accepts, so non-ASCII letters and digits pass too. An empty string returns True, and Nothing
    ''' fails on text.Length. Example: 'ab_1 2' gives True and 'a-b' gives False.
    ''' </summary>
    Public Shared Function StringIsOnlyLettersDigitsSpaces(ByVal text As String) As Boolean
        For i As Integer = 0 To text.Length - 1
            ' Returns on the first character outside the allowed set; no later character is
            ' examined.
            If Not text(i) = " " AndAlso Not text(i) = "_" AndAlso Not Char.IsLetterOrDigit(text(i)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Same test as the method above with '-' also allowed. Example: 'a-b_1' gives True and 'a.b'
    ''' gives False.
    ''' </summary>
    Public Shared Function StringIsOnlyLettersDigitsSpacesDashes(ByVal text As String) As Boolean
        For i As Integer = 0 To text.Length - 1
            If Not text(i) = " " AndAlso Not text(i) = "_" AndAlso Not text(i) = "-" AndAlso Not Char.IsLetterOrDigit(text(i)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Rewrites text so that only ASCII letters, digits and underscores remain. Spaces become '_'.
    ''' Any other character is replaced, everywhere it occurs, by the capital letter Chr(65 + code
    ''' Mod 26). Example: 'a b-c' gives 'a_bTc', because '-' is 45 and 45 Mod 26 = 19 maps to 'T'.
    ''' </summary>
    Public Shared Function NameNonLetterDigitReplace(ByVal text As String) As String
        Dim newText As String = text
        ' 65 is the code of 'A' and 26 the number of capital letters, so for non-negative codes
        ' every replacement falls in 'A'..'Z'.
        Dim StartingRamdomCharacter As Integer = 65
        Dim NumberOfRamdomCharacter As Integer = 26

        ' The loop walks the original text but applies each Replace to newText. A character that
        ' occurs several times is therefore replaced on its first visit, and later visits find
        ' nothing left to change.
        For i As Integer = 0 To text.Length - 1
            Dim letter As Integer = Asc(text(i))
            ' A space is handled first so that it becomes '_' rather than a letter. The range test
            ' below also matches code 32, but by then newText holds no spaces, so that Replace
            ' changes nothing.
            If letter = 32 Then
                newText = newText.Replace(text(i).ToString(), "_")
            End If
            ' Out-of-range codes are: below '0' (48), between '9' and 'A' (58-64), between 'Z' and
            ' 'a' except '_' (91-96 without 95), and above 'z' (122).
            If (letter < 48 OrElse (letter > 57 AndAlso letter < 65) OrElse (letter > 90 AndAlso letter <> 95 _
                                                                                AndAlso letter < 97) OrElse letter > 122) Then
                newText = newText.Replace(text(i).ToString(), Chr(StartingRamdomCharacter + letter Mod NumberOfRamdomCharacter))
            End If
        Next

        Return newText
    End Function

    ''' <summary>
    ''' Replaces each of the nine characters / \ : * ? " &lt; &gt; | with '_'. Every other
    ''' character, control characters included, passes through unchanged. Example: 'a/b:c' becomes
    ''' 'a_b_c'.
    ''' </summary>
    Public Shared Function MakeFileNameValid(ByVal fileName As String) As String
        Return fileName.Replace("/", "_").Replace("\", "_").Replace(":", "_").Replace("*", "_").Replace("?", "_").Replace(Chr(34), "_").Replace("<", "_").Replace(">", "_").Replace("|", "_")
    End Function

    ''' <summary>
    ''' Thin wrappers that convert between Font and XMLFont.
    ''' </summary>
    Public Shared Function FontToXMLFont(ByVal f As Font) As XMLFont
        Return New XMLFont(f)
    End Function

    Public Shared Function XMLFontToFont(ByVal f As XMLFont) As Font
        Return f.ToFont
    End Function

    ''' <summary>
    ''' Named colors, meaning known colors or colors made from a name, become 'NamedColor:Name',
    ''' such as 'NamedColor:Red'. Every other color becomes 'ARGBColor:A:R:G:B', such as
    ''' 'ARGBColor:255:10:20:30'. A color built with FromArgb takes the ARGB form even when its
    ''' value equals a named color.
    ''' </summary>
    Public Shared Function ColorToString(ByVal theColor As Color) As String
        If theColor.IsNamedColor Then
            ' Formatting the enum member writes its name, which is the text StringToColor compares
            ' against.
            Return String.Format("{0}:{1}", ColorFormat.NamedColor, theColor.Name)
        Else
            Return String.Format("{0}:{1}:{2}:{3}:{4}", ColorFormat.ARGBColor, theColor.A, theColor.R, theColor.G, theColor.B)
        End If
    End Function

    ''' <summary>
    ''' Splits on ':' and picks the branch from the first field, accepting the single letters 'a'
    ''' and 'b' as well as the enum names. Any other prefix returns Color.Empty. Too few fields
    ''' raise IndexOutOfRangeException, and a component outside 0-255 makes Byte.Parse throw.
    ''' </summary>
    Public Shared Function StringToColor(ByVal strColor As String) As Color
        Dim split As String() = strColor.Split(":"c)
        Select Case split(0)
            Case "NamedColor", "a"
                ' The name is passed to Color.FromName exactly as written; any fields after it are
                ' ignored.
                Return Color.FromName(split(1))
            Case "ARGBColor", "b"
                Dim A As Byte = Byte.Parse(split(1))
                Dim R As Byte = Byte.Parse(split(2))
                Dim G As Byte = Byte.Parse(split(3))
                Dim B As Byte = Byte.Parse(split(4))
                Return Color.FromArgb(A, R, G, B)
            Case Else
                Return Color.Empty
        End Select
    End Function

    ''' <summary>
    ''' Packs a 1-D Boolean, Byte, Int32, Single or Double array, an ArrayList, or a List(Of T) of
    ''' those into the shared buffer in index order, and returns Encode's text. Nothing returns
    ''' Nothing, and any other type throws InvalidDataException. When digits is 0 or more, Single
    ''' and Double values are rounded to that many decimals before packing. Integers are packed in
    ''' the fewest bytes their range allows.
    ''' </summary>
    Public Shared Function Array1DToString(ByVal theObject As Object, Optional ByVal digits As Integer = -1) As String
        If (theObject Is Nothing) Then Return Nothing

        ' Exactly one of these typed references ends up non-null. The packing loop tests them in
        ' the same order to choose the element writer.
        Dim my_bool As Boolean() = Nothing
        Dim my_byte As Byte() = Nothing
        Dim my_int As Int32() = Nothing
        Dim my_float As Single() = Nothing
        Dim my_double As Double() = Nothing
        Dim my_arraylist As ArrayList = Nothing
        Dim my_1d_bool As List(Of Boolean) = Nothing
        Dim my_1d_byte As List(Of Byte) = Nothing
        Dim my_1d_int As List(Of Int32) = Nothing
        Dim my_1d_single As List(Of Single) = Nothing
        Dim my_1d_double As List(Of Double) = Nothing

        ' upperBound0 stays -1 for an empty collection, so the packing loop runs zero times.
        ' elementSize is the byte width written per element and is also recorded in the header.
        Dim upperBound0 As Integer = -1
        Dim elementSize As Integer = -1

        ' Types are matched exactly with GetType Is. A class derived from List(Of T) or ArrayList,
        ' or an array of a different rank, falls through to the final exception.
        If theObject.GetType Is GetType(Boolean()) Then
            my_bool = DirectCast(theObject, Boolean())
            upperBound0 = my_bool.GetUpperBound(0)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Byte()) Then
            my_byte = DirectCast(theObject, Byte())
            upperBound0 = my_byte.GetUpperBound(0)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Int32()) Then
            my_int = DirectCast(theObject, Int32())
            upperBound0 = my_int.GetUpperBound(0)
            ' Integers get the narrowest width that fits every value: 1, 2 or 3 bytes when all
            ' values are non-negative and below 256, 65,536 or 16,777,216 respectively, and 4
            ' bytes otherwise.
            elementSize = GetIntegerElementSize(my_int)
        ElseIf theObject.GetType Is GetType(Single()) Then
            my_float = DirectCast(theObject, Single())
            upperBound0 = my_float.GetUpperBound(0)
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Double()) Then
            my_double = DirectCast(theObject, Double())
            upperBound0 = my_double.GetUpperBound(0)
            elementSize = 8
        ElseIf theObject.GetType Is GetType(ArrayList) Then
            my_arraylist = CType(theObject, ArrayList)
            upperBound0 = my_arraylist.Count - 1
            ' An empty ArrayList skips this block and leaves elementSize at -1. The header then
            ' carries -1, and Decode throws InvalidDataException when such a block is read back.
            If upperBound0 >= 0 Then
                If my_arraylist(0).GetType Is GetType(Boolean) Then
                    elementSize = 1
                ElseIf my_arraylist(0).GetType Is GetType(Byte) Then
                    elementSize = 1
                ElseIf my_arraylist(0).GetType Is GetType(Int32) Then
                    elementSize = GetIntegerElementSize(my_arraylist)
                ElseIf my_arraylist(0).GetType Is GetType(Single) Then
                    elementSize = 4
                ElseIf my_arraylist(0).GetType Is GetType(Double) Then
                    elementSize = 8
                Else
                    Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
                End If
            End If
        ElseIf theObject.GetType Is GetType(List(Of Boolean)) Then
            my_1d_bool = CType(theObject, List(Of Boolean))
            upperBound0 = my_1d_bool.Count - 1
            elementSize = 1
        ElseIf theObject.GetType Is GetType(List(Of Byte)) Then
            my_1d_byte = CType(theObject, List(Of Byte))
            upperBound0 = my_1d_byte.Count - 1
            elementSize = 1
        ElseIf theObject.GetType Is GetType(List(Of Int32)) Then
            my_1d_int = CType(theObject, List(Of Int32))
            upperBound0 = my_1d_int.Count - 1
            elementSize = GetIntegerElementSize(my_1d_int)
        ElseIf theObject.GetType Is GetType(List(Of Single)) Then
            my_1d_single = CType(theObject, List(Of Single))
            upperBound0 = my_1d_single.Count - 1
            elementSize = 4
        ElseIf theObject.GetType Is GetType(List(Of Double)) Then
            my_1d_double = CType(theObject, List(Of Double))
            upperBound0 = my_1d_double.Count - 1
            elementSize = 8
        Else
            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
        End If

        Dim i As Integer
        ' Packing restarts at offset 0 of the shared buffer, overwriting whatever the previous
        ' conversion left there.
        _myBytesArrayLength = 0
        For i = 0 To upperBound0
            If Not my_bool Is Nothing Then
                ' CByte turns False into 0 and True into a nonzero byte. The reader turns any
                ' nonzero byte back into True.
                _myBytesArray(_myBytesArrayLength) = CByte(my_bool(i))
            ElseIf Not my_byte Is Nothing Then
                _myBytesArray(_myBytesArrayLength) = my_byte(i)
            ElseIf Not my_int Is Nothing Then
                ' BitConverter gives the machine's byte order, little-endian on the usual .NET
                ' platforms, so copying the first elementSize bytes keeps the low-order bytes. For
                ' example, 1317 at width 2 packs as 0x25 0x05.
                Array.Copy(BitConverter.GetBytes(my_int(i)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
            ElseIf Not my_float Is Nothing Then
                ' Rounding goes through Double and Math.Round, then back to Single. Math.Round
                ' rounds halves to even by default. With digits 4, 4.3F stays 4.3F. The default
                ' digits of -1 stores the raw bits.
                If digits > -1 Then
                    Array.Copy(BitConverter.GetBytes(CSng(Math.Round(CDbl(my_float(i)), digits))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                Else
                    Array.Copy(BitConverter.GetBytes(my_float(i)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                End If
            ElseIf Not my_double Is Nothing Then
                If digits > -1 Then
                    Array.Copy(BitConverter.GetBytes(Math.Round(CDbl(my_double(i)), digits)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                Else
                    Array.Copy(BitConverter.GetBytes(my_double(i)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                End If
            ElseIf Not my_arraylist Is Nothing Then
                ' Each element is converted according to its own runtime type, but the width stays
                ' the one chosen from the first element.
                If my_arraylist(i).GetType Is GetType(Boolean) Then
                    _myBytesArray(_myBytesArrayLength) = CByte(my_arraylist(i))
                ElseIf my_arraylist(i).GetType Is GetType(Byte) Then
                    _myBytesArray(_myBytesArrayLength) = CByte(my_arraylist(i))
                ElseIf my_arraylist(i).GetType Is GetType(Int32) Then
                    Array.Copy(BitConverter.GetBytes(CInt(my_arraylist(i))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                ElseIf my_arraylist(i).GetType Is GetType(Single) Then
                    If digits > -1 Then
                        Array.Copy(BitConverter.GetBytes(CSng(Math.Round(CDbl(CSng(my_arraylist(i))), digits))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    Else
                        Array.Copy(BitConverter.GetBytes(CSng(my_arraylist(i))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    End If
                ElseIf my_arraylist(i).GetType Is GetType(Double) Then
                    If digits > -1 Then
                        Array.Copy(BitConverter.GetBytes(Math.Round(CDbl(my_arraylist(i)), digits)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    Else
                        Array.Copy(BitConverter.GetBytes(CDbl(my_arraylist(i))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    End If
                End If
            ElseIf Not my_1d_bool Is Nothing Then
                _myBytesArray(_myBytesArrayLength) = CByte(my_1d_bool(i))
            ElseIf Not my_1d_byte Is Nothing Then
                _myBytesArray(_myBytesArrayLength) = my_1d_byte(i)
            ElseIf Not my_1d_int Is Nothing Then
                Array.Copy(BitConverter.GetBytes(my_1d_int(i)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
            ElseIf Not my_1d_single Is Nothing Then
                If digits > -1 Then
                    Array.Copy(BitConverter.GetBytes(CSng(Math.Round(CDbl(my_1d_single(i)), digits))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                Else
                    Array.Copy(BitConverter.GetBytes(my_1d_single(i)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                End If
            ElseIf Not my_1d_double Is Nothing Then
                If digits > -1 Then
                    Array.Copy(BitConverter.GetBytes(Math.Round(CDbl(my_1d_double(i)), digits)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                Else
                    Array.Copy(BitConverter.GetBytes(my_1d_double(i)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                End If
            Else
                Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
            End If
            ' The offset always advances by elementSize, so element i starts at byte i *
            ' elementSize. That is the stride the enumerators read with.
            _myBytesArrayLength += elementSize
        Next

        ' The first dimension passed is the element count, not the byte length. The other
        ' dimensions default to -1, which marks a one-dimensional block.
        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, upperBound0 + 1)
    End Function

    ''' <summary>
    ''' Same packing as the 1-D writer, for rectangular 2-D arrays of Boolean, Byte, Int32, Single
    ''' or Double. Elements are written row by row with the second index varying fastest, which is
    ''' the order the StringToArray2D readers refill them in. Both dimension lengths go into the
    ''' header.
    ''' </summary>
    Public Shared Function Array2DToString(ByVal theObject As Object, Optional ByVal digits As Integer = -1) As String
        If (theObject Is Nothing) Then Return Nothing

        Dim my_bool As Boolean(,) = Nothing
        Dim my_byte As Byte(,) = Nothing
        Dim my_int As Int32(,) = Nothing
        Dim my_float As Single(,) = Nothing
        Dim my_double As Double(,) = Nothing

        Dim upperBound0 As Integer = -1
        Dim upperBound1 As Integer = -1
        Dim elementSize As Integer = -1

        ' Only true 2-D arrays of these five element types are accepted; jagged arrays and lists
        ' throw InvalidDataException.
        If theObject.GetType Is GetType(Boolean(,)) Then
            my_bool = DirectCast(theObject, Boolean(,))
            upperBound0 = my_bool.GetUpperBound(0)
            upperBound1 = my_bool.GetUpperBound(1)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Byte(,)) Then
            my_byte = DirectCast(theObject, Byte(,))
            upperBound0 = my_byte.GetUpperBound(0)
            upperBound1 = my_byte.GetUpperBound(1)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Int32(,)) Then
            my_int = DirectCast(theObject, Int32(,))
            upperBound0 = my_int.GetUpperBound(0)
            upperBound1 = my_int.GetUpperBound(1)
            ' The integer width is chosen over every element of the matrix. For example,
            ' {{3,17,4},{2,6,1}} packs at 1 byte per element.
            elementSize = GetIntegerElementSize(my_int)
        ElseIf theObject.GetType Is GetType(Single(,)) Then
            my_float = DirectCast(theObject, Single(,))
            upperBound0 = my_float.GetUpperBound(0)
            upperBound1 = my_float.GetUpperBound(1)
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Double(,)) Then
            my_double = DirectCast(theObject, Double(,))
            upperBound0 = my_double.GetUpperBound(0)
            upperBound1 = my_double.GetUpperBound(1)
            elementSize = 8
        Else
            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
        End If

        Dim i As Integer
        _myBytesArrayLength = 0
        ' An array with 0 rows or 0 columns leaves one loop empty. Nothing is packed, and the
        ' header still records the zero length.
        For i = 0 To upperBound0
            Dim j As Integer
            For j = 0 To upperBound1
                If Not my_bool Is Nothing Then
                    _myBytesArray(_myBytesArrayLength) = CByte(my_bool(i, j))
                ElseIf Not my_byte Is Nothing Then
                    _myBytesArray(_myBytesArrayLength) = my_byte(i, j)
                ElseIf Not my_int Is Nothing Then
                    Array.Copy(BitConverter.GetBytes(my_int(i, j)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                ElseIf Not my_float Is Nothing Then
                    If digits > -1 Then
                        Array.Copy(BitConverter.GetBytes(CSng(Math.Round(CDbl(my_float(i, j)), digits))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    Else
                        Array.Copy(BitConverter.GetBytes(my_float(i, j)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    End If
                ElseIf Not my_double Is Nothing Then
                    If digits > -1 Then
                        Array.Copy(BitConverter.GetBytes(Math.Round(CDbl(my_double(i, j)), digits)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    Else
                        Array.Copy(BitConverter.GetBytes(my_double(i, j)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    End If
                Else
                    Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
                End If
                ' The stride is the same for every element, so element (i, j) sits at byte (i * n1
                ' + j) * elementSize, where n1 is the number of columns.
                _myBytesArrayLength += elementSize
            Next
        Next

        ' Each length is its upper bound plus 1, so for a 2 x 3 array the header's dimension
        ' fields read '2 3 -1 -1'.
        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, upperBound0 + 1, upperBound1 + 1)
    End Function

    ''' <summary>
    ''' 3-D counterpart of the 2-D writer. The last index varies fastest, all three lengths go into
    ''' the header, and other ranks or element types throw InvalidDataException.
    ''' </summary>
    Public Shared Function Array3DToString(ByVal theObject As Object, Optional ByVal digits As Integer = -1) As String
        If (theObject Is Nothing) Then Return Nothing

        Dim my_bool As Boolean(,,) = Nothing
        Dim my_byte As Byte(,,) = Nothing
        Dim my_int As Int32(,,) = Nothing
        Dim my_float As Single(,,) = Nothing
        Dim my_double As Double(,,) = Nothing

        Dim upperBound0 As Integer = -1
        Dim upperBound1 As Integer = -1
        Dim upperBound2 As Integer = -1
        Dim elementSize As Integer = -1

        If theObject.GetType Is GetType(Boolean(,,)) Then
            my_bool = DirectCast(theObject, Boolean(,,))
            upperBound0 = my_bool.GetUpperBound(0)
            upperBound1 = my_bool.GetUpperBound(1)
            upperBound2 = my_bool.GetUpperBound(2)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Byte(,,)) Then
            my_byte = DirectCast(theObject, Byte(,,))
            upperBound0 = my_byte.GetUpperBound(0)
            upperBound1 = my_byte.GetUpperBound(1)
            upperBound2 = my_byte.GetUpperBound(2)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Int32(,,)) Then
            my_int = DirectCast(theObject, Int32(,,))
            upperBound0 = my_int.GetUpperBound(0)
            upperBound1 = my_int.GetUpperBound(1)
            upperBound2 = my_int.GetUpperBound(2)
            ' The 3-D overload scans every element to pick the integer width.
            elementSize = GetIntegerElementSize(my_int)
        ElseIf theObject.GetType Is GetType(Single(,,)) Then
            my_float = DirectCast(theObject, Single(,,))
            upperBound0 = my_float.GetUpperBound(0)
            upperBound1 = my_float.GetUpperBound(1)
            upperBound2 = my_float.GetUpperBound(2)
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Double(,,)) Then
            my_double = DirectCast(theObject, Double(,,))
            upperBound0 = my_double.GetUpperBound(0)
            upperBound1 = my_double.GetUpperBound(1)
            upperBound2 = my_double.GetUpperBound(2)
            elementSize = 8
        Else
            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
        End If

        ' Element (i, j, k) lands at byte ((i * n1 + j) * n2 + k) * elementSize, where n1 and n2
        ' are the lengths of the second and third dimensions.
        Dim i As Integer
        _myBytesArrayLength = 0
        For i = 0 To upperBound0
            Dim j As Integer
            For j = 0 To upperBound1
                Dim k As Integer
                For k = 0 To upperBound2
                    If Not my_bool Is Nothing Then
                        _myBytesArray(_myBytesArrayLength) = CByte(my_bool(i, j, k))
                    ElseIf Not my_byte Is Nothing Then
                        _myBytesArray(_myBytesArrayLength) = my_byte(i, j, k)
                    ElseIf Not my_int Is Nothing Then
                        Array.Copy(BitConverter.GetBytes(my_int(i, j, k)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    ElseIf Not my_float Is Nothing Then
                        If digits > -1 Then
                            Array.Copy(BitConverter.GetBytes(CSng(Math.Round(CDbl(my_float(i, j, k)), digits))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                        Else
                            Array.Copy(BitConverter.GetBytes(my_float(i, j, k)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                        End If
                    ElseIf Not my_double Is Nothing Then
                        If digits > -1 Then
                            Array.Copy(BitConverter.GetBytes(Math.Round(CDbl(my_double(i, j, k)), digits)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                        Else
                            Array.Copy(BitConverter.GetBytes(my_double(i, j, k)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                        End If
                    Else
                        Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
                    End If
                    _myBytesArrayLength += elementSize
                Next
            Next
        Next

        ' The header holds all three lengths, and the fourth dimension stays -1.
        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, upperBound0 + 1, upperBound1 + 1, upperBound2 + 1)
    End Function

    ''' <summary>
    ''' 4-D counterpart with the same rules. The fourth index varies fastest, and all four lengths
    ''' are recorded.
    ''' </summary>
    Public Shared Function Array4DToString(ByVal theObject As Object, Optional ByVal digits As Integer = -1) As String
        If (theObject Is Nothing) Then Return Nothing

        Dim my_bool As Boolean(,,,) = Nothing
        Dim my_byte As Byte(,,,) = Nothing
        Dim my_int As Int32(,,,) = Nothing
        Dim my_float As Single(,,,) = Nothing
        Dim my_double As Double(,,,) = Nothing

        Dim upperBound0 As Integer = -1
        Dim upperBound1 As Integer = -1
        Dim upperBound2 As Integer = -1
        Dim upperBound3 As Integer = -1
        Dim elementSize As Integer = -1

        If theObject.GetType Is GetType(Boolean(,,,)) Then
            my_bool = DirectCast(theObject, Boolean(,,,))
            upperBound0 = my_bool.GetUpperBound(0)
            upperBound1 = my_bool.GetUpperBound(1)
            upperBound2 = my_bool.GetUpperBound(2)
            upperBound3 = my_bool.GetUpperBound(3)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Byte(,,,)) Then
            my_byte = DirectCast(theObject, Byte(,,,))
            upperBound0 = my_byte.GetUpperBound(0)
            upperBound1 = my_byte.GetUpperBound(1)
            upperBound2 = my_byte.GetUpperBound(2)
            upperBound3 = my_byte.GetUpperBound(3)
            elementSize = 1
        ElseIf theObject.GetType Is GetType(Int32(,,,)) Then
            my_int = DirectCast(theObject, Int32(,,,))
            upperBound0 = my_int.GetUpperBound(0)
            upperBound1 = my_int.GetUpperBound(1)
            upperBound2 = my_int.GetUpperBound(2)
            upperBound3 = my_int.GetUpperBound(3)
            elementSize = GetIntegerElementSize(my_int)
        ElseIf theObject.GetType Is GetType(Single(,,,)) Then
            my_float = DirectCast(theObject, Single(,,,))
            upperBound0 = my_float.GetUpperBound(0)
            upperBound1 = my_float.GetUpperBound(1)
            upperBound2 = my_float.GetUpperBound(2)
            upperBound3 = my_float.GetUpperBound(3)
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Double(,,,)) Then
            my_double = DirectCast(theObject, Double(,,,))
            upperBound0 = my_double.GetUpperBound(0)
            upperBound1 = my_double.GetUpperBound(1)
            upperBound2 = my_double.GetUpperBound(2)
            upperBound3 = my_double.GetUpperBound(3)
            elementSize = 8
        Else
            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
        End If

        ' The offset of (i, j, k, l) is (((i * n1 + j) * n2 + k) * n3 + l) * elementSize. For
        ' example, in a 2 x 2 x 2 x 3 Byte array, element (1, 0, 1, 2) is at ((1*2+0)*2+1)*3+2 =
        ' 17.
        Dim i As Integer
        _myBytesArrayLength = 0
        For i = 0 To upperBound0
            Dim j As Integer
            For j = 0 To upperBound1
                Dim k As Integer
                For k = 0 To upperBound2
                    Dim l As Integer
                    For l = 0 To upperBound3
                        If Not my_bool Is Nothing Then
                            _myBytesArray(_myBytesArrayLength) = CByte(my_bool(i, j, k, l))
                        ElseIf Not my_byte Is Nothing Then
                            _myBytesArray(_myBytesArrayLength) = my_byte(i, j, k, l)
                        ElseIf Not my_int Is Nothing Then
                            Array.Copy(BitConverter.GetBytes(my_int(i, j, k, l)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                        ElseIf Not my_float Is Nothing Then
                            If digits > -1 Then
                                Array.Copy(BitConverter.GetBytes(CSng(Math.Round(CDbl(my_float(i, j, k, l)), digits))), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                            Else
                                Array.Copy(BitConverter.GetBytes(my_float(i, j, k, l)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                            End If
                        ElseIf Not my_double Is Nothing Then
                            If digits > -1 Then
                                Array.Copy(BitConverter.GetBytes(Math.Round(CDbl(my_double(i, j, k, l)), digits)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                            Else
                                Array.Copy(BitConverter.GetBytes(my_double(i, j, k, l)), 0, _myBytesArray, _myBytesArrayLength, elementSize)
                            End If
                        Else
                            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
                        End If
                        _myBytesArrayLength += elementSize
                    Next
                Next
            Next
        Next

        ' The header holds four lengths here, so Decode multiplies all of them when it checks that
        ' the decoded bytes are enough.
        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, upperBound0 + 1, upperBound1 + 1, upperBound2 + 1, upperBound3 + 1)
    End Function

    ''' <summary>
    ''' Packs a List(Of SIMPLE_3D_POINT_F) as a count x 3 block of 4-byte singles, taken from the
    ''' first three values of each point's Flatten(). Any other non-null object throws
    ''' InvalidDataException. There is no rounding option here.
    ''' </summary>
    Public Shared Function PointListToString(ByVal listObj As Object) As String
        Dim data As List(Of SIMPLE_3D_POINT_F) = TryCast(listObj, List(Of SIMPLE_3D_POINT_F))
        If data Is Nothing Then Throw New InvalidDataException(String.Format("Cannot serialize {0} as a PointList.", listObj.GetType.ToString))

        Dim elementSize As Integer = 4
        _myBytesArrayLength = 0
        For i As Integer = 0 To data.Count - 1
            Dim flattened As Single() = data(i).Flatten()
            ' Each of the three components goes out as the 4 bytes BitConverter produces for a
            ' Single, so both branches below copy 4 bytes.
            For j As Integer = 0 To 2
                Dim myarr As Byte() = BitConverter.GetBytes(flattened(j))
                If j >= 2 Then
                    Array.Copy(myarr, 0, _myBytesArray, _myBytesArrayLength, myarr.Length)
                    _myBytesArrayLength += myarr.Length
                Else
                    Array.Copy(myarr, 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    _myBytesArrayLength += elementSize
                End If
            Next
        Next

        ' The block is recorded as two dimensions, point count and 3, with width 4.
        ' StringToPointList reads that layout back through the 2-D Single enumerator.
        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, data.Count, 3)
    End Function

    ''' <summary>
    ''' Packs a polygon with 2, 3 or 4 components per vertex, in single or double precision, or a
    ''' List(Of Vector3d), as a vertex-count x component block. Single polygons store 4-byte
    ''' singles. Double data stores each component as an 8-byte double rounded to 9 decimals. When
    ''' digits is not -1 and at most 3, X and Y are instead stored as 5-byte fixed-point
    ''' thousandths, while Z and W stay 8-byte doubles. Nothing returns Nothing and other types
    ''' throw.
    ''' </summary>
    Public Shared Function PolygonToString(ByVal theObject As Object, Optional ByVal digits As Integer = -1) As String
        If (theObject Is Nothing) Then Return Nothing

        Dim my_p2f As Polygon2f = Nothing
        Dim my_p2d As Polygon2d = Nothing
        Dim my_p3f As Polygon3f = Nothing
        Dim my_p3d As Polygon3d = Nothing
        Dim my_p4f As Polygon4f = Nothing
        Dim my_p4d As Polygon4d = Nothing
        Dim my_z2_list As List(Of Vector3d) = Nothing

        Dim upperBound0 As Integer = -1
        Dim upperBound1 As Integer = -1
        Dim elementSize As Integer = -1

        ' upperBound1 is the last component index: 1 for X and Y, 2 adds Z, and 3 adds W.
        If theObject.GetType Is GetType(Polygon2f) Then
            my_p2f = DirectCast(theObject, Polygon2f)
            upperBound0 = my_p2f.Count - 1
            upperBound1 = 1
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Polygon2d) Then
            my_p2d = DirectCast(theObject, Polygon2d)
            upperBound0 = my_p2d.Count - 1
            upperBound1 = 1
            ' Width 8 keeps full doubles and width 5 selects fixed-point X and Y. digits -1 gives
            ' 8; any other value up to 3, negatives included, gives 5; 4 or more gives 8. The
            ' value of digits never sets the precision itself: fixed point always keeps
            ' thousandths and doubles keep 9 decimals.
            elementSize = If(digits = -1, 8, If(digits <= 3, 5, 8))
        ElseIf theObject.GetType Is GetType(Polygon3f) Then
            my_p3f = DirectCast(theObject, Polygon3f)
            upperBound0 = my_p3f.Count - 1
            upperBound1 = 2
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Polygon3d) Then
            my_p3d = DirectCast(theObject, Polygon3d)
            upperBound0 = my_p3d.Count - 1
            upperBound1 = 2
            elementSize = If(digits = -1, 8, If(digits <= 3, 5, 8))
        ElseIf theObject.GetType Is GetType(Polygon4f) Then
            my_p4f = DirectCast(theObject, Polygon4f)
            upperBound0 = my_p4f.Count - 1
            upperBound1 = 3
            elementSize = 4
        ElseIf theObject.GetType Is GetType(Polygon4d) Then
            my_p4d = DirectCast(theObject, Polygon4d)
            upperBound0 = my_p4d.Count - 1
            upperBound1 = 3
            elementSize = If(digits = -1, 8, If(digits <= 3, 5, 8))
        ElseIf theObject.GetType Is GetType(List(Of Vector3d)) Then
            my_z2_list = DirectCast(theObject, List(Of Vector3d))
            upperBound0 = my_z2_list.Count - 1
            upperBound1 = 2
            elementSize = If(digits = -1, 8, If(digits <= 3, 5, 8))
        Else
            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
        End If

        Dim i As Integer
        ' Packing restarts at offset 0 of the shared buffer.
        _myBytesArrayLength = 0
        For i = 0 To upperBound0
            Dim j As Integer
            For j = 0 To upperBound1
                Dim myarr As Byte()
                If Not my_p2f Is Nothing Then
                    ' Flatten() is evaluated once per component and indexed by j to pick the
                    ' component.
                    myarr = BitConverter.GetBytes(my_p2f(i).Flatten()(j))
                ElseIf Not my_p2d Is Nothing Then
                    If elementSize = 8 Then
                        ' Full-width path: the component is rounded to 9 decimals and all 8 bytes
                        ' of the double are kept.
                        myarr = BitConverter.GetBytes(Math.Round(my_p2d(i).Flatten()(j), 9))
                    Else
                        ' Fixed-point path: EncodeDoubleAsLong scales to thousandths, so 1.23456
                        ' becomes 1235 and -2.5 becomes -2500. Only the low 5 bytes are copied
                        ' further down.
                        myarr = BitConverter.GetBytes(EncodeDoubleAsLong(my_p2d(i).Flatten()(j)))
                        ' Copies the sign bit of the Long's top byte into byte 4, so the 5-byte
                        ' value keeps its sign. Within ±500,000,000 the scaled magnitude is at
                        ' most 5e11, below 2^39 (549,755,813,888). For such values byte 4 already
                        ' holds that bit, and the reader sign-extends from it. For example, -2500
                        ' has low bytes 3C F6 FF FF FF, which read back as -2500.
                        myarr(4) = CByte(myarr(4) Or (myarr(7) And BIT128))
                    End If
                ElseIf Not my_p3f Is Nothing Then
                    myarr = BitConverter.GetBytes(my_p3f(i).Flatten()(j))
                ElseIf Not my_p3d Is Nothing Then
                    ' For a Polygon3d, Z (j = 2) is always written as a full 8-byte double, even
                    ' when X and Y use 5-byte fixed point.
                    If j >= 2 OrElse elementSize = 8 Then
                        myarr = BitConverter.GetBytes(Math.Round(my_p3d(i).Flatten()(j), 9))
                    Else
                        myarr = BitConverter.GetBytes(EncodeDoubleAsLong(my_p3d(i).Flatten()(j)))
                        myarr(4) = CByte(myarr(4) Or (myarr(7) And BIT128))
                    End If
                ElseIf Not my_z2_list Is Nothing Then
                    ' X and Y of a List(Of Vector3d) always go through EncodeDoubleAsLong. At
                    ' width 8 all eight bytes of the scaled Long are copied; at width 5, five are.
                    If j >= 2 Then
                        myarr = BitConverter.GetBytes(Math.Round(my_z2_list(i).Flatten()(j), 9))
                    Else
                        myarr = BitConverter.GetBytes(EncodeDoubleAsLong(my_z2_list(i).Flatten()(j)))
                        myarr(4) = CByte(myarr(4) Or (myarr(7) And BIT128))
                    End If
                ElseIf Not my_p4f Is Nothing Then
                    myarr = BitConverter.GetBytes(my_p4f(i).Flatten()(j))
                ElseIf Not my_p4d Is Nothing Then
                    ' Z and W (j >= 2) stay 8-byte doubles, while X and Y follow the chosen width.
                    If j >= 2 OrElse elementSize = 8 Then
                        myarr = BitConverter.GetBytes(Math.Round(my_p4d(i).Flatten()(j), 9))
                    Else
                        myarr = BitConverter.GetBytes(EncodeDoubleAsLong(my_p4d(i).Flatten()(j)))
                        myarr(4) = CByte(myarr(4) Or (myarr(7) And BIT128))
                    End If
                Else
                    Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
                End If
                ' From Z onward the whole byte array is copied: 8 bytes for doubles, 4 for
                ' singles. X and Y copy elementSize bytes. A fixed-point Polygon3d vertex
                ' therefore takes 5 + 5 + 8 = 18 bytes, and a Polygon4d vertex takes 26.
                If j >= 2 Then
                    Array.Copy(myarr, 0, _myBytesArray, _myBytesArrayLength, myarr.Length)
                    _myBytesArrayLength += myarr.Length
                Else
                    Array.Copy(myarr, 0, _myBytesArray, _myBytesArrayLength, elementSize)
                    _myBytesArrayLength += elementSize
                End If
            Next
        Next

        ' The header records width 5 or 8 plus vertex count and component count. Readers rebuild
        ' the mixed per-vertex layout from those numbers alone.
        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, upperBound0 + 1, upperBound1 + 1)
    End Function

    ''' <summary>
    ''' Packs a List(Of GRID_Z) as records 9 bytes apart. Each record holds the bytes BitConverter
    ''' gives for Z, followed immediately by the isSet byte. Nothing returns Nothing, and any other
    ''' type throws InvalidDataException.
    ''' </summary>
    Public Shared Function GridZToString(ByVal theObject As Object, Optional ByVal digits As Integer = -1) As String
        If theObject Is Nothing Then Return Nothing

        Dim z2_list As List(Of GRID_Z) = Nothing
        Dim upperBound0 As Integer = -1
        Dim elementSize As Integer = -1

        If theObject.GetType Is GetType(List(Of GRID_Z)) Then
            z2_list = DirectCast(theObject, List(Of GRID_Z))
            upperBound0 = z2_list.Count - 1
            ' Width 9 is written to the header. The GridZ reader treats any width other than 5 as
            ' an 8-byte Z followed by the flag.
            elementSize = 9
        Else
            Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
        End If

        Dim i As Integer
        _myBytesArrayLength = 0
        For i = 0 To upperBound0
            Dim myarr As Byte()
            If Not z2_list Is Nothing Then
                myarr = BitConverter.GetBytes(z2_list(i).Z)
            Else
                Throw New InvalidDataException(String.Format("Unrecognized object type {0}", theObject.GetType.ToString))
            End If
            Array.Copy(myarr, 0, _myBytesArray, _myBytesArrayLength, myarr.Length)
            ' isSet is written at the offset directly after Z's bytes.
            Array.Copy(New Byte() {z2_list(i).isSet}, 0, _myBytesArray, _myBytesArrayLength + myarr.Length, 1)
            ' The offset advances by the fixed record size of 9 rather than by the number of bytes
            ' just copied.
            _myBytesArrayLength += elementSize
        Next

        Return Encode(_myBytesArray, _myBytesArrayLength, elementSize, upperBound0 + 1)
    End Function

    ''' <summary>
    ''' Converts a coordinate to a Long count of thousandths for the fixed-point polygon format.
    ''' CLng rounds to the nearest integer with ties to even, so 1.23456 becomes 1235. NaN, values
    ''' at or beyond ±500,000,000 and the infinities map to three reserved codes just below
    ''' Long.MaxValue, which DecodeLongAsDouble recognises.
    ''' </summary>
    Private Shared Function EncodeDoubleAsLong(ByVal d As Double) As Long
        If Double.IsNaN(d) Then
            Return Long.MaxValue - 1
        ElseIf Double.IsNegativeInfinity(d) OrElse d < -500000000 Then
            ' Negative infinity and anything below -500,000,000 share one code, so the exact value
            ' of such an outlier is not kept.
            Return Long.MaxValue - 2
        ElseIf Double.IsPositiveInfinity(d) OrElse d > 500000000 Then
            Return Long.MaxValue - 3
        Else
            Return CLng(d * 1000)
        End If
    End Function

    ''' <summary>
    ''' Inverse of EncodeDoubleAsLong. The three reserved codes give NaN, negative infinity and
    ''' positive infinity. Any other Long is divided by 1000, so 1235 gives 1.235. The GIS reader
    ''' rounds the quotient to 3 decimals.
    ''' </summary>
    Private Shared Function DecodeLongAsDouble(ByVal l As Long) As Double
        If l = Long.MaxValue - 1 Then
            Return Double.NaN
        ElseIf l = Long.MaxValue - 2 Then
            Return Double.NegativeInfinity
        ElseIf l = Long.MaxValue - 3 Then
            Return Double.PositiveInfinity
        Else
            Return l / 1000
        End If
    End Function

    ''' <summary>
    ''' Scans for the minimum and maximum and returns the narrowest width that stores every value as
    ''' an unsigned little-endian integer: 1 below 256, 2 below 65,536, 3 below 16,777,216, else 4.
    ''' Any negative value forces 4, because the reader zero-fills the missing high bytes. Examples:
    ''' {3,17,4} gives 1, {3,1317,4} gives 2, {3,171317,4} gives 3 and {3,612171317,4} gives 4.
    ''' </summary>
    Private Shared Function GetIntegerElementSize(ByVal data As ArrayList) As Integer
        Dim minValue As Integer = Integer.MaxValue
        Dim maxValue As Integer = Integer.MinValue

        ' For Each converts every element to Integer. The packer only calls this when the first
        ' element is an Int32.
        For Each i As Integer In data
            If minValue > i Then minValue = i
            If maxValue < i Then maxValue = i
        Next

        ' An empty input keeps min at Integer.MaxValue and max at Integer.MinValue, which passes
        ' this first test and returns 1.
        If minValue >= 0 AndAlso maxValue < &H100 Then Return 1
        If minValue >= 0 AndAlso maxValue < &H10000 Then Return 2
        If minValue >= 0 AndAlso maxValue < &H1000000 Then Return 3
        Return 4
    End Function
    ''' <summary>
    ''' Same width rule over an Int32 array.
    ''' </summary>
    Private Shared Function GetIntegerElementSize(ByVal data As Int32()) As Integer
        Dim minValue As Integer = Integer.MaxValue
        Dim maxValue As Integer = Integer.MinValue

        For Each i As Integer In data
            If minValue > i Then minValue = i
            If maxValue < i Then maxValue = i
        Next

        If minValue >= 0 AndAlso maxValue < &H100 Then Return 1
        If minValue >= 0 AndAlso maxValue < &H10000 Then Return 2
        If minValue >= 0 AndAlso maxValue < &H1000000 Then Return 3
        Return 4
    End Function
    ''' <summary>
    ''' Same width rule over a List(Of Int32).
    ''' </summary>
    Private Shared Function GetIntegerElementSize(ByVal data As List(Of Int32)) As Integer
        Dim minValue As Integer = Integer.MaxValue
        Dim maxValue As Integer = Integer.MinValue

        For Each i As Integer In data
            If minValue > i Then minValue = i
            If maxValue < i Then maxValue = i
        Next

        If minValue >= 0 AndAlso maxValue < &H100 Then Return 1
        If minValue >= 0 AndAlso maxValue < &H10000 Then Return 2
        If minValue >= 0 AndAlso maxValue < &H1000000 Then Return 3
        Return 4
    End Function
    ''' <summary>
    ''' Same width rule for a 2-D array. The non-generic enumerator visits every element whatever
    ''' the rank, and each element is unboxed with CInt.
    ''' </summary>
    Private Shared Function GetIntegerElementSize(ByVal data As Int32(,)) As Integer
        Dim minValue As Integer = Integer.MaxValue
        Dim maxValue As Integer = Integer.MinValue

        Dim enumerator As IEnumerator = data.GetEnumerator
        While enumerator.MoveNext
            Dim i As Integer = CInt(enumerator.Current)
            If minValue > i Then minValue = i
            If maxValue < i Then maxValue = i
        End While

        If minValue >= 0 AndAlso maxValue < &H100 Then Return 1
        If minValue >= 0 AndAlso maxValue < &H10000 Then Return 2
        If minValue >= 0 AndAlso maxValue < &H1000000 Then Return 3
        Return 4
    End Function
    ''' <summary>
    ''' Same width rule for a 3-D array, walked through its non-generic enumerator.
    ''' </summary>
    Private Shared Function GetIntegerElementSize(ByVal data As Int32(,,)) As Integer
        Dim minValue As Integer = Integer.MaxValue
        Dim maxValue As Integer = Integer.MinValue

        Dim enumerator As IEnumerator = data.GetEnumerator
        While enumerator.MoveNext
            Dim i As Integer = CInt(enumerator.Current)
            If minValue > i Then minValue = i
            If maxValue < i Then maxValue = i
        End While

        If minValue >= 0 AndAlso maxValue < &H100 Then Return 1
        If minValue >= 0 AndAlso maxValue < &H10000 Then Return 2
        If minValue >= 0 AndAlso maxValue < &H1000000 Then Return 3
        Return 4
    End Function
    ''' <summary>
    ''' Same width rule for a 4-D array, walked through its non-generic enumerator.
    ''' </summary>
    Private Shared Function GetIntegerElementSize(ByVal data As Int32(,,,)) As Integer
        Dim minValue As Integer = Integer.MaxValue
        Dim maxValue As Integer = Integer.MinValue

        Dim enumerator As IEnumerator = data.GetEnumerator
        While enumerator.MoveNext
            Dim i As Integer = CInt(enumerator.Current)
            If minValue > i Then minValue = i
            If maxValue < i Then maxValue = i
        End While

        If minValue >= 0 AndAlso maxValue < &H100 Then Return 1
        If minValue >= 0 AndAlso maxValue < &H10000 Then Return 2
        If minValue >= 0 AndAlso maxValue < &H1000000 Then Return 3
        Return 4
    End Function

    ''' <summary>
    ''' Turns length bytes of source into text. The text is a header 'SYMENIA[c] n0 n1 n2 n3 size '
    ''' followed by Base64 of the bytes, wrapped into lines. Absent dimensions are written as -1.
    ''' For example, three 1-byte integers 3, 17, 4 give 'SYMENIA 3 -1 -1 -1 1 AxEE'.
    ''' </summary>
    Private Shared Function Encode(ByVal source As Byte(), ByVal length As Integer, ByVal eleSize As Integer, ByVal length0 As Integer, _
                                   Optional ByVal length1 As Integer = -1, Optional ByVal length2 As Integer = -1, Optional ByVal length3 As Integer = -1) As String
        ' The 512-byte threshold applies to the raw packed length. The header dimensions always
        ' describe the uncompressed data.
        Dim useLZ4 As Boolean = length >= 512
        Dim tag As String = If(useLZ4, ENCODE_TAG & "c", ENCODE_TAG)
        Dim header As String = tag & " " & length0.ToString & " " & length1.ToString & " " & length2.ToString & " " & length3.ToString & " " & eleSize.ToString & " "
        If useLZ4 Then
            ' From here on, source and length refer to the LZ4Codec.Wrap output, and the shared
            ' buffer is no longer read.
            source = LZ4.LZ4Codec.Wrap(source, 0, length)
            length = source.Length
        End If

        ' stringLength estimates the final size: 4/3 of the byte count, plus two characters per
        ' line break with three spare, plus the header. For the 3-byte example above that is 4 + 2
        ' * (3 + 0) + 21 = 31. It sizes the StringBuilder and decides between memory and a
        ' temporary file.
        Dim textLength As Integer = (length * 4) \ 3
        Dim stringLength As Integer = textLength + 2 * (3 + (textLength \ LINE_LENGTH)) + header.Length
        Dim tempFile As String = ""
        Dim b As StringBuilder = Nothing
        Dim fs As StreamWriter = Nothing
        Try
            ' Below the limit the text is built in memory. Otherwise it is written to a fresh
            ' temporary file and read back as one string at the end.
            If stringLength < STRING_BUILDER_LIMIT Then
                b = New StringBuilder(stringLength)
                b.Append(header)
            Else
                tempFile = IO.Path.GetTempFileName
                fs = New StreamWriter(tempFile)
                fs.Write(header)
            End If
            ' The header counts toward the length of the first line.
            Dim lineLength As Integer = header.Length
            Dim i As Integer = 0
            ' Emits Base64 in 3-byte groups, each becoming exactly 4 characters. Only the final
            ' group can hold fewer than 3 bytes, and then it carries '=' padding. Decode relies on
            ' this because it decodes every 4 characters on their own.
            While i < length
                Dim len As Integer = Math.Min(length - i, 3)
                Dim s As String = Convert.ToBase64String(source, i, len)
                If stringLength < STRING_BUILDER_LIMIT Then
                    b.Append(s)
                Else
                    fs.Write(s)
                End If
                lineLength += s.Length
                i += len
                ' A break is added only when more data follows, so the text never ends with a line
                ' break.
                If lineLength > LINE_LENGTH AndAlso i < length Then
                    If stringLength < STRING_BUILDER_LIMIT Then
                        b.AppendLine()
                    Else
                        fs.WriteLine()
                    End If
                    lineLength = 0
                End If
            End While

            If stringLength < STRING_BUILDER_LIMIT Then
                Return b.ToString
            Else
                ' The writer is closed and cleared before reading, so the file is flushed and the
                ' Finally block does not close it a second time.
                fs.Close()
                fs = Nothing
                Dim sr As New StreamReader(tempFile)
                Try
                    Return sr.ReadToEnd
                Finally
                    sr.Close()
                End Try
            End If

        Finally
            ' Runs on success and on exceptions alike. It closes a writer that is still open and
            ' deletes the temporary file, so no temporary file remains after the call.
            If Not fs Is Nothing Then fs.Close()
            If Not String.IsNullOrEmpty(tempFile) AndAlso IO.File.Exists(tempFile) Then
                IO.File.Delete(tempFile)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reverses Encode. It parses the tag and the five header numbers, Base64-decodes the rest into
    ''' output, LZ4-unwraps it when the tag ends in 'c', and sets outputLength to the recovered byte
    ''' count. It then checks the header against those bytes, throwing InvalidDataException for a
    ''' missing header field, a width of 0 or less, a negative first length or too few bytes.
    ''' Optional ByRef lengths that a caller omits receive temporaries, and the checks still use
    ''' them.
    ''' </summary>
    Private Shared Sub Decode(ByVal source As String, ByVal output As Byte(), ByRef outputLength As Integer, _
                              ByRef eleSize As Integer, ByRef length0 As Integer, _
                              Optional ByRef length1 As Integer = -1, _
                              Optional ByRef length2 As Integer = -1, _
                              Optional ByRef length3 As Integer = -1)
        ' The five header numbers in the order they are written: length0, length1, length2,
        ' length3, element width.
        Dim nums(4) As Integer
        Dim offset As Integer = ENCODE_TAG.Length + 1
        ' The tag's own characters are skipped by position. The character right after them tells
        ' compressed ('c') from raw (a space), and the offset then points past the separator.
        Dim useLZ4 As Boolean = source(ENCODE_TAG.Length) = "c"c
        If useLZ4 Then offset += 1
        ' Each field ends at the next space. The loop leaves offset just past the fifth number,
        ' where the Base64 text begins.
        For i As Integer = 0 To nums.Length - 1
            Dim nextSpace As Integer = source.IndexOf(" ", offset)
            If nextSpace = -1 Then Throw New InvalidDataException("Invalid or corrupted data block")
            ' A non-numeric field makes Integer.Parse throw FormatException. A missing space
            ' raises the InvalidDataException above instead.
            nums(i) = Integer.Parse(source.Substring(offset, nextSpace - offset))
            offset = nextSpace + 1
        Next
        length0 = nums(0)
        length1 = nums(1)
        length2 = nums(2)
        length3 = nums(3)
        eleSize = nums(4)

        ' c is the absolute character position, used to skip the header. s collects one
        ' 4-character Base64 group, and count is its fill level.
        Dim c As Integer = 0
        Dim s(3) As Char
        Dim count As Integer = 0
        outputLength = 0

        ' Walks every character, ignoring the header, spaces, CR and LF, and decodes each complete
        ' group of 4. Fewer than 4 characters left at the end are dropped.
        For Each ch As Char In source
            If c >= offset AndAlso ch <> " "c AndAlso ch <> ControlChars.Cr AndAlso ch <> ControlChars.Lf Then
                s(count) = ch
                count += 1
                If count = 4 Then
                    Dim n() As Byte = Convert.FromBase64CharArray(s, 0, 4)
                    ' Each group yields 1 to 3 bytes, appended at outputLength in the caller's
                    ' buffer.
                    Array.Copy(n, 0, output, outputLength, n.Length)
                    outputLength += n.Length
                    count = 0
                End If
            End If
            c += 1
        Next

        If useLZ4 Then
            ' Unwrap reads the compressed bytes from the start of output and returns a new array.
            ' That array is copied back over output, so readers always find the raw data at offset
            ' 0.
            Dim b As Byte() = LZ4.LZ4Codec.Unwrap(output, 0)
            Array.Copy(b, output, b.Length)
            outputLength = b.Length
        End If

        ' The header is checked only after decoding, against the bytes actually recovered.
        If eleSize <= 0 OrElse length0 < 0 Then Throw New InvalidDataException("Invalid or corrupted data block")
        ' Counts are multiplied in a Long and compared with outputLength after each step, so a
        ' corrupted header with huge dimensions is caught before the product can overflow. A -1
        ' dimension means absent and ends the multiplication. For example, header '2 3 -1 -1 4'
        ' needs 2 * 3 * 4 = 24 bytes, and with only 20 decoded it throws.
        Dim elementCount As Long = length0
        If length1 >= 0 Then
            elementCount *= length1
            If elementCount > outputLength Then Throw New InvalidDataException("Invalid or corrupted data block")
            If length2 >= 0 Then
                elementCount *= length2
                If elementCount > outputLength Then Throw New InvalidDataException("Invalid or corrupted data block")
                If length3 >= 0 Then elementCount *= length3
            End If
        End If
        ' The OrElse evaluates the byte product only when the count alone fits, which keeps that
        ' multiplication in range.
        If elementCount > outputLength OrElse elementCount * eleSize > outputLength Then
            Throw New InvalidDataException("Invalid or corrupted data block")
        End If
    End Sub

    ''' <summary>
    ''' Reads a Boolean array back. A string that starts with the tag is decoded by the 1-D Boolean
    ''' enumerator, where any nonzero byte is True. Anything else is read as space-separated words
    ''' converted with CBool, such as 'True False 1'. Nothing or an empty string returns Nothing.
    ''' </summary>
    Public Shared Function StringToArray1D_Boolean(ByVal theString As String) As Boolean()
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Boolean()
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Boolean = New StringToArrayEnumerator1D_Boolean(theString)
            ' ReDim to Count - 1 produces an empty array when Count is 0.
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            ' For Each asks the enumerator for GetEnumerator, which returns the enumerator itself,
            ' so it is walked once. The values come from the shared buffer filled when the
            ' enumerator was constructed.
            For Each b As Boolean In enumerator
                ret(i) = b
                i += 1
            Next
        Else
            ' The text tokenizer counts words before the loop, so the array can be sized first.
            Dim enumerator As New StringToArrayEnumerator(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each val As String In enumerator
                ret(i) = CBool(val)
                i += 1
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Byte counterpart. Binary blocks yield one byte per element, and text words go through CByte,
    ''' which rejects values outside 0-255.
    ''' </summary>
    Public Shared Function StringToArray1D_Byte(ByVal theString As String) As Byte()
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Byte()
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Byte = New StringToArrayEnumerator1D_Byte(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each b As Byte In enumerator
                ret(i) = b
                i += 1
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each val As String In enumerator
                ret(i) = CByte(val)
                i += 1
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Integer counterpart. Binary elements are 1 to 4 bytes wide according to the header and are
    ''' zero-extended to 32 bits; the writer only picks narrow widths for non-negative data. Text
    ''' words go through CInt.
    ''' </summary>
    Public Shared Function StringToArray1D_Integer(ByVal theString As String) As Int32()
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Int32()
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Integer = New StringToArrayEnumerator1D_Integer(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each j As Integer In enumerator
                ret(i) = j
                i += 1
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each val As String In enumerator
                ret(i) = CInt(val)
                i += 1
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Single counterpart. Binary elements are read as 4-byte singles at stride ElementSize. Text
    ''' words go through CSng.
    ''' </summary>
    Public Shared Function StringToArray1D_Single(ByVal theString As String) As Single()
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Single()
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Single = New StringToArrayEnumerator1D_Single(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each n As Single In enumerator
                ret(i) = n
                i += 1
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each val As String In enumerator
                ' The word 'NaN' is matched literally before conversion, so it always becomes
                ' Single.NaN.
                If val = "NaN" Then
                    ret(i) = Single.NaN
                Else
                    ret(i) = CSng(val)
                End If
                i += 1
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Double counterpart. A block written from Single data (width 4) is decoded again as singles,
    ''' and each value is widened and rounded to 3 decimals, so 1.1F comes back as 1.1 rather than
    ''' 1.10000002384186. A width-8 block is read as doubles.
    ''' </summary>
    Public Shared Function StringToArray1D_Double(ByVal theString As String) As Double()
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Double()
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Double = New StringToArrayEnumerator1D_Double(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            ' Here the enumerator only supplies Count and ElementSize. StringToArray1D_Single
            ' decodes the same string again, overwriting the shared buffer with the same bytes.
            If enumerator.ElementSize = 4 Then
                Dim arr As Single() = StringToArray1D_Single(theString)
                For v As Integer = 0 To arr.Length - 1
                    ret(v) = Math.Round(CDbl(arr(v)), 3)
                Next
            Else
                For Each d As Double In enumerator
                    ret(i) = d
                    i += 1
                Next
            End If
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ReDim ret(enumerator.Count - 1)

            Dim i As Integer = 0
            For Each val As String In enumerator
                ' Literal 'NaN' words become Double.NaN without going through CDbl.
                If val = "NaN" Then
                    ret(i) = Double.NaN
                Else
                    ret(i) = CDbl(val)
                End If
                i += 1
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Same decoding as StringToArray1D_Boolean, but the result is an ArrayList of boxed Booleans
    ''' with its capacity preset to the element count.
    ''' </summary>
    Public Shared Function StringToArrayList1D_Boolean(ByVal theString As String) As ArrayList
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As ArrayList = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Boolean = New StringToArrayEnumerator1D_Boolean(theString)
            ret = New ArrayList(enumerator.Count)
            For Each b As Boolean In enumerator
                ret.Add(b)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New ArrayList(enumerator.Count)
            For Each val As String In enumerator
                ret.Add(CBool(val))
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Byte variant returning an ArrayList of boxed Bytes. Text words must convert with CByte.
    ''' </summary>
    Public Shared Function StringToArrayList1D_Byte(ByVal theString As String) As ArrayList
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As ArrayList = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Byte = New StringToArrayEnumerator1D_Byte(theString)
            ret = New ArrayList(enumerator.Count)
            For Each b As Byte In enumerator
                ret.Add(b)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New ArrayList(enumerator.Count)
            For Each val As String In enumerator
                ret.Add(CByte(val))
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Integer variant returning an ArrayList of boxed Int32 values. Binary widths 1 to 4 are
    ''' widened by the enumerator.
    ''' </summary>
    Public Shared Function StringToArrayList1D_Integer(ByVal theString As String) As ArrayList
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As ArrayList = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Integer = New StringToArrayEnumerator1D_Integer(theString)
            ret = New ArrayList(enumerator.Count)
            For Each j As Integer In enumerator
                ret.Add(j)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New ArrayList(enumerator.Count)
            For Each val As String In enumerator
                ret.Add(CInt(val))
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Single variant returning an ArrayList. The word 'NaN' is special-cased in text input.
    ''' </summary>
    Public Shared Function StringToArrayList1D_Single(ByVal theString As String) As ArrayList
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As ArrayList = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Single = New StringToArrayEnumerator1D_Single(theString)
            ret = New ArrayList(enumerator.Count)
            For Each n As Single In enumerator
                ret.Add(n)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New ArrayList(enumerator.Count)
            For Each val As String In enumerator
                If val = "NaN" Then
                    ret.Add(Single.NaN)
                Else
                    ret.Add(CSng(val))
                End If
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Double variant returning an ArrayList. Binary elements are read as 8-byte doubles at stride
    ''' ElementSize.
    ''' </summary>
    Public Shared Function StringToArrayList1D_Double(ByVal theString As String) As ArrayList
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As ArrayList = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Double = New StringToArrayEnumerator1D_Double(theString)
            ret = New ArrayList(enumerator.Count)
            For Each d As Double In enumerator
                ret.Add(d)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New ArrayList(enumerator.Count)
            For Each val As String In enumerator
                If val = "NaN" Then
                    ret.Add(Double.NaN)
                Else
                    ret.Add(CDbl(val))
                End If
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Same decoding as StringToArray1D_Boolean, returned as a List(Of Boolean) presized to the
    ''' element count.
    ''' </summary>
    Public Shared Function StringToList1D_Boolean(ByVal theString As String) As List(Of Boolean)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As List(Of Boolean) = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Boolean = New StringToArrayEnumerator1D_Boolean(theString)
            ret = New List(Of Boolean)(enumerator.Count)
            For Each b As Boolean In enumerator
                ret.Add(b)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New List(Of Boolean)(enumerator.Count)
            For Each val As String In enumerator
                ret.Add(CBool(val))
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Byte variant returning a List(Of Byte).
    ''' </summary>
    Public Shared Function StringToList1D_Byte(ByVal theString As String) As List(Of Byte)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As List(Of Byte) = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Byte = New StringToArrayEnumerator1D_Byte(theString)
            ret = New List(Of Byte)(enumerator.Count)
            ' Each Byte from the enumerator is converted to its decimal string by the String loop
            ' variable and parsed back by CByte, so values pass through unchanged.
            For Each s As String In enumerator
                ret.Add(CByte(s))
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New List(Of Byte)(enumerator.Count)
            For Each val As String In enumerator
                ret.Add(CByte(val))
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Integer variant returning a List(Of Int32).
    ''' </summary>
    Public Shared Function StringToList1D_Integer(ByVal theString As String) As List(Of Int32)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As List(Of Int32) = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Integer = New StringToArrayEnumerator1D_Integer(theString)
            ret = New List(Of Int32)(enumerator.Count)
            For Each n As Integer In enumerator
                ret.Add(n)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New List(Of Int32)(enumerator.Count)
            For Each val As String In enumerator
                ret.Add(CInt(val))
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Single variant returning a List(Of Single). A block of width 8 is decoded as doubles by
    ''' StringToList1D_Double and narrowed with CSng.
    ''' </summary>
    Public Shared Function StringToList1D_Single(ByVal theString As String) As List(Of Single)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As List(Of Single) = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Single = New StringToArrayEnumerator1D_Single(theString)
            ' The two List readers call each other only for the width the other reads directly: 8
            ' here and 4 in StringToList1D_Double. The call therefore goes at most one level deep.
            If enumerator.ElementSize = 8 Then
                Dim arr As List(Of Double) = StringToList1D_Double(theString)
                Return arr.Select(Function(v) CSng(v)).ToList
            End If
            ret = New List(Of Single)(enumerator.Count)
            For Each n As Single In enumerator
                ret.Add(n)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New List(Of Single)(enumerator.Count)
            For Each val As String In enumerator
                If val = "NaN" Then
                    ret.Add(Single.NaN)
                Else
                    ret.Add(CSng(val))
                End If
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Double variant returning a List(Of Double). A block of width 4 is read as singles and each
    ''' widened value is rounded to 3 decimals, so 2.7F becomes 2.7.
    ''' </summary>
    Public Shared Function StringToList1D_Double(ByVal theString As String) As List(Of Double)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As List(Of Double) = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_Double = New StringToArrayEnumerator1D_Double(theString)
            If enumerator.ElementSize = 4 Then
                Dim arr As List(Of Single) = StringToList1D_Single(theString)
                Return arr.Select(Function(v) Math.Round(CDbl(v), 3)).ToList
            End If
            ret = New List(Of Double)(enumerator.Count)
            For Each d As Double In enumerator
                ret.Add(d)
            Next
        Else
            Dim enumerator As New StringToArrayEnumerator(theString)
            ret = New List(Of Double)(enumerator.Count)
            For Each val As String In enumerator
                If val = "NaN" Then
                    ret.Add(Double.NaN)
                Else
                    ret.Add(CDbl(val))
                End If
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Rebuilds a 2-D Boolean array. Binary blocks give both lengths in the header, and elements
    ''' arrive row by row: j runs across a row and wraps into the next i. Text input is values in
    ''' row-major order, followed by the second upper bound and then the first.
    ''' </summary>
    Public Shared Function StringToArray2D_Boolean(ByVal theString As String) As Boolean(,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Boolean(,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator2D_Boolean = New StringToArrayEnumerator2D_Boolean(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            ' Bounds are the header lengths minus 1, so a 2 x 3 block is allocated as (1, 2).
            ReDim ret(upperBound0, upperBound1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            For Each b As Boolean In enumerator
                ret(i, j) = b
                j += 1
                If j > upperBound1 Then
                    j = 0
                    i += 1
                End If
            Next
        Else
            ' Text layout: the values, then upperBound1, then upperBound0 as the last word. The
            ' trailing numbers are upper bounds, not lengths. For example, '1 0 1 0 1 1 2 1' gives
            ' a 2 x 3 array whose element (1, 0) is word 1 * 3 + 0 = 3, which is '0'.
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            ReDim ret(upperBound0, upperBound1)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    ret(i, j) = CBool(words(i * (upperBound1 + 1) + j))
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Byte counterpart of the 2-D reader, with the same fill order and the same text layout.
    ''' </summary>
    Public Shared Function StringToArray2D_Byte(ByVal theString As String) As Byte(,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Byte(,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator2D_Byte = New StringToArrayEnumerator2D_Byte(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            ReDim ret(upperBound0, upperBound1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            For Each b As Byte In enumerator
                ret(i, j) = b
                j += 1
                If j > upperBound1 Then
                    j = 0
                    i += 1
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            ReDim ret(upperBound0, upperBound1)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    ret(i, j) = CByte(words(i * (upperBound1 + 1) + j))
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Integer counterpart of the 2-D reader. Binary elements are widened from the header width.
    ''' </summary>
    Public Shared Function StringToArray2D_Integer(ByVal theString As String) As Int32(,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Int32(,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator2D_Integer = New StringToArrayEnumerator2D_Integer(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            ReDim ret(upperBound0, upperBound1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            For Each n As Integer In enumerator
                ret(i, j) = n
                j += 1
                If j > upperBound1 Then
                    j = 0
                    i += 1
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            ReDim ret(upperBound0, upperBound1)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    ret(i, j) = CInt(words(i * (upperBound1 + 1) + j))
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Single counterpart of the 2-D reader. The text word 'NaN' is special-cased.
    ''' </summary>
    Public Shared Function StringToArray2D_Single(ByVal theString As String) As Single(,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Single(,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator2D_Single = New StringToArrayEnumerator2D_Single(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            ReDim ret(upperBound0, upperBound1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            For Each n As Single In enumerator
                ret(i, j) = n
                j += 1
                If j > upperBound1 Then
                    j = 0
                    i += 1
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            ReDim ret(upperBound0, upperBound1)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    If words(i * (upperBound1 + 1) + j) = "NaN" Then
                        ret(i, j) = Single.NaN
                    Else
                        ret(i, j) = CSng(words(i * (upperBound1 + 1) + j))
                    End If
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Double counterpart of the 2-D reader, with the same handling of width-4 Single data as the
    ''' 1-D version.
    ''' </summary>
    Public Shared Function StringToArray2D_Double(ByVal theString As String) As Double(,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Double(,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator2D_Double = New StringToArrayEnumerator2D_Double(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            ReDim ret(upperBound0, upperBound1)
            ' Width-4 blocks are decoded again as a Single matrix, and each value is widened and
            ' rounded to 3 decimals. ret was already sized from the header, which the Single
            ' reader sees unchanged.
            If enumerator.ElementSize = 4 Then
                Dim arr As Single(,) = StringToArray2D_Single(theString)
                For v0 As Integer = 0 To arr.GetLength(0) - 1
                    For v1 As Integer = 0 To arr.GetLength(1) - 1
                        ret(v0, v1) = Math.Round(CDbl(arr(v0, v1)), 3)
                    Next
                Next
            Else
                Dim i As Integer = 0
                Dim j As Integer = 0
                For Each d As Double In enumerator
                    ret(i, j) = d
                    j += 1
                    If j > upperBound1 Then
                        j = 0
                        i += 1
                    End If
                Next
            End If
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            ReDim ret(upperBound0, upperBound1)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    If words(i * (upperBound1 + 1) + j) = "NaN" Then
                        ret(i, j) = Double.NaN
                    Else
                        ret(i, j) = CDbl(words(i * (upperBound1 + 1) + j))
                    End If
                Next
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Reads a binary block as singles, grouping n values per vertex where n is the second header
    ''' length, and builds a Vector2f from each full group. Only the binary format is read here.
    ''' </summary>
    Public Shared Function StringToPolygon2F(ByVal theString As String) As Polygon2f
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim enumerator As StringToArrayEnumerator2D_Single = New StringToArrayEnumerator2D_Single(theString)
        Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
        Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

        Dim p2f As Polygon2f = New Polygon2f
        ' Capacity is raised to the vertex count from the header, never lowered.
        p2f.Capacity = Math.Max(p2f.Capacity, upperBound0 + 1)
        Dim i As Integer = 0
        Dim j As Integer = 0
        ' d collects one vertex's components. When the last one arrives, the vertex is added and j
        ' restarts at 0.
        Dim d(upperBound1) As Single
        For Each n As Single In enumerator
            d(j) = n
            j += 1
            If j > upperBound1 Then
                p2f.Add(New Vector2f(d))
                j = 0
                i += 1
            End If
        Next

        Return p2f
    End Function
    ''' <summary>
    ''' Chooses the reader from the width stored in the header. Width 4 means the block came from a
    ''' Polygon2f and is converted with ToPolygon2d. Width 8 means plain doubles. Any other width, 5
    ''' from PolygonToString, means fixed-point X and Y decoded by the GIS enumerator. Building the
    ''' GIS enumerator decodes the string once; the width-4 and width-8 paths decode it again.
    ''' </summary>
    Public Shared Function StringToPolygon2D(ByVal theString As String) As Polygon2d
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        ' Passing 2 tells the GIS enumerator there are two components per vertex, which gives a
        ' 10-byte record at width 5.
        Dim gis As StringToArrayEnumerator2D_GIS = New StringToArrayEnumerator2D_GIS(theString, 2)
        If gis.ElementSize = 4 Then
            Return StringToPolygon2F(theString).ToPolygon2d
        ElseIf gis.ElementSize = 8 Then
            Dim enumerator As StringToArrayEnumerator2D_Double = New StringToArrayEnumerator2D_Double(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            Dim p2d As Polygon2d = New Polygon2d
            p2d.Capacity = Math.Max(p2d.Capacity, upperBound0 + 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim d(upperBound1) As Double
            For Each n As Double In enumerator
                d(j) = n
                j += 1
                If j > upperBound1 Then
                    p2d.Add(New Vector2d(d))
                    j = 0
                    i += 1
                End If
            Next
            Return p2d
        Else
            Dim upperBound0 As Integer = gis.ElementCount0 - 1
            Dim upperBound1 As Integer = gis.ElementCount1 - 1

            Dim p2d As Polygon2d = New Polygon2d
            p2d.Capacity = Math.Max(p2d.Capacity, upperBound0 + 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim d(upperBound1) As Double
            ' Values from the GIS enumerator have already been divided back from thousandths and
            ' rounded to 3 decimals.
            For Each n As Double In gis
                d(j) = n
                j += 1
                If j > upperBound1 Then
                    p2d.Add(New Vector2d(d))
                    j = 0
                    i += 1
                End If
            Next
            Return p2d
        End If
    End Function

    ''' <summary>
    ''' Single-precision 3-component reader. It groups singles by the second header length and
    ''' builds a Vector3f from each group.
    ''' </summary>
    Public Shared Function StringToPolygon3F(ByVal theString As String) As Polygon3f
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim enumerator As StringToArrayEnumerator2D_Single = New StringToArrayEnumerator2D_Single(theString)
        Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
        Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

        Dim p3f As Polygon3f = New Polygon3f
        p3f.Capacity = Math.Max(p3f.Capacity, upperBound0 + 1)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim d(upperBound1) As Single
        For Each n As Single In enumerator
            d(j) = n
            j += 1
            If j > upperBound1 Then
                p3f.Add(New Vector3f(d))
                j = 0
                i += 1
            End If
        Next
        Return p3f
    End Function

    ''' <summary>
    ''' Inverse of PointListToString. It groups the decoded singles by the second header length,
    ''' which is 3 when PointListToString wrote the block, and passes each group to the
    ''' SIMPLE_3D_POINT_F constructor.
    ''' </summary>
    Public Shared Function StringToPointList(ByVal str As String) As List(Of SIMPLE_3D_POINT_F)
        If str Is Nothing OrElse str = "" Then Return Nothing

        Dim enumerator As StringToArrayEnumerator2D_Single = New StringToArrayEnumerator2D_Single(str)
        Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
        Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

        Dim p3f As List(Of SIMPLE_3D_POINT_F) = New List(Of SIMPLE_3D_POINT_F)
        p3f.Capacity = Math.Max(p3f.Capacity, upperBound0 + 1)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim d(upperBound1) As Single
        For Each n As Single In enumerator
            d(j) = n
            j += 1
            If j > upperBound1 Then
                p3f.Add(New SIMPLE_3D_POINT_F(d))
                j = 0
                i += 1
            End If
        Next
        Return p3f
    End Function

    ''' <summary>
    ''' Same three-way choice as StringToPolygon2D, for three components per vertex. Width-5 blocks
    ''' hold 18-byte vertices: fixed-point X and Y followed by Z as a full double.
    ''' </summary>
    Public Shared Function StringToPolygon3D(ByVal theString As String) As Polygon3d
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        ' Length 3 makes the GIS record 5 + 5 + 8 = 18 bytes, and Z is read as a plain double from
        ' offset 10 of each record.
        Dim gis As StringToArrayEnumerator2D_GIS = New StringToArrayEnumerator2D_GIS(theString, 3)
        If gis.ElementSize = 4 Then
            Return StringToPolygon3F(theString).ToPolygon3d
        ElseIf gis.ElementSize = 8 Then
            Dim enumerator As StringToArrayEnumerator2D_Double = New StringToArrayEnumerator2D_Double(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            Dim p3d As Polygon3d = New Polygon3d
            p3d.Capacity = Math.Max(p3d.Capacity, upperBound0 + 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim d(upperBound1) As Double
            For Each n As Double In enumerator
                d(j) = n
                j += 1
                If j > upperBound1 Then
                    p3d.Add(New Vector3d(d))
                    j = 0
                    i += 1
                End If
            Next
            Return p3d
        Else
            Dim upperBound0 As Integer = gis.ElementCount0 - 1
            Dim upperBound1 As Integer = gis.ElementCount1 - 1

            Dim p3d As Polygon3d = New Polygon3d
            p3d.Capacity = Math.Max(p3d.Capacity, upperBound0 + 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim d(upperBound1) As Double
            For Each n As Double In gis
                d(j) = n
                j += 1
                If j > upperBound1 Then
                    p3d.Add(New Vector3d(d))
                    j = 0
                    i += 1
                End If
            Next
            Return p3d
        End If
    End Function

    ''' <summary>
    ''' Single-precision 4-component reader. It groups singles by the second header length and
    ''' builds a Vector4f from each group.
    ''' </summary>
    Public Shared Function StringToPolygon4F(ByVal theString As String) As Polygon4f
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim enumerator As StringToArrayEnumerator2D_Single = New StringToArrayEnumerator2D_Single(theString)
        Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
        Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

        Dim p4f As Polygon4f = New Polygon4f
        p4f.Capacity = Math.Max(p4f.Capacity, upperBound0 + 1)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim d(upperBound1) As Single
        For Each n As Single In enumerator
            d(j) = n
            j += 1
            If j > upperBound1 Then
                p4f.Add(New Vector4f(d))
                j = 0
                i += 1
            End If
        Next
        Return p4f
    End Function
    ''' <summary>
    ''' Four-component version of the same choice. Width-5 blocks hold 26-byte vertices: 5-byte X
    ''' and Y, then 8-byte Z and W.
    ''' </summary>
    Public Shared Function StringToPolygon4D(ByVal theString As String) As Polygon4d
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim gis As StringToArrayEnumerator2D_GIS = New StringToArrayEnumerator2D_GIS(theString, 4)
        If gis.ElementSize = 4 Then
            Return StringToPolygon4F(theString).ToPolygon4d
        ElseIf gis.ElementSize = 8 Then
            Dim enumerator As StringToArrayEnumerator2D_Double = New StringToArrayEnumerator2D_Double(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1

            Dim p4d As Polygon4d = New Polygon4d
            p4d.Capacity = Math.Max(p4d.Capacity, upperBound0 + 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim d(upperBound1) As Double
            For Each n As Double In enumerator
                d(j) = n
                j += 1
                If j > upperBound1 Then
                    p4d.Add(New Vector4d(d))
                    j = 0
                    i += 1
                End If
            Next
            Return p4d
        Else
            Dim upperBound0 As Integer = gis.ElementCount0 - 1
            Dim upperBound1 As Integer = gis.ElementCount1 - 1

            Dim p4d As Polygon4d = New Polygon4d
            p4d.Capacity = Math.Max(p4d.Capacity, upperBound0 + 1)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim d(upperBound1) As Double
            For Each n As Double In gis
                d(j) = n
                j += 1
                If j > upperBound1 Then
                    p4d.Add(New Vector4d(d))
                    j = 0
                    i += 1
                End If
            Next
            Return p4d
        End If
    End Function

    ''' <summary>
    ''' Binary blocks come back through the GridZ enumerator. Text input is read line by line as
    ''' pairs 'Z isSet', so '1.2 1 1.7 1' yields two entries. Lines holding a single word are
    ''' skipped.
    ''' </summary>
    Public Shared Function StringToGridZ(ByVal theString As String) As List(Of GRID_Z)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As List(Of GRID_Z) = Nothing
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator1D_GridZ = New StringToArrayEnumerator1D_GridZ(theString)
            ret = New List(Of GRID_Z)(enumerator.Count)
            For Each z2 As GRID_Z In enumerator
                ret.Add(z2)
            Next
        Else
            ret = New List(Of GRID_Z)
            ' Only LF splits the lines. A CR left at a line end is removed by the per-line Trim
            ' before the words are split.
            Dim lines() As String = Trim(theString).Split(CChar(vbLf))
            For i As Integer = 0 To UBound(lines)
                If lines(i).Length > 0 Then
                    Dim words() As String = lines(i).Trim.Split(" "c)
                    Dim cU As Integer = UBound(words)
                    If cU > 0 Then
                        Dim z As GRID_Z
                        ' Steps two words at a time: word j is Z, converted with CSng, and word j
                        ' + 1 is the isSet flag, converted with CByte.
                        For j As Integer = 0 To cU Step 2
                            z.Z = CSng(words(j))
                            z.isSet = CByte(words(j + 1))
                            ret.Add(z)
                        Next
                    End If
                End If
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' 3-D counterpart of the readers above. k runs fastest and wraps into j and then i, matching
    ''' Array3DToString's write order. Text input ends with upperBound2, upperBound1 and finally
    ''' upperBound0.
    ''' </summary>
    Public Shared Function StringToArray3D_Boolean(ByVal theString As String) As Boolean(,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Boolean(,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator3D_Boolean = New StringToArrayEnumerator3D_Boolean(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            For Each b As Boolean In enumerator
                ret(i, j, k) = b
                k += 1
                If k > upperBound2 Then
                    k = 0
                    j += 1
                    If j > upperBound1 Then
                        j = 0
                        i += 1
                    End If
                End If
            Next
        Else
            ' In text form element (i, j, k) is word (i * n1 + j) * n2 + k, with n1 = upperBound1
            ' + 1 and n2 = upperBound2 + 1. The index below is that product written out.
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            ReDim ret(upperBound0, upperBound1, upperBound2)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        ret(i, j, k) = CBool(words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k))
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Byte version of the 3-D reader, with the same index order and text layout.
    ''' </summary>
    Public Shared Function StringToArray3D_Byte(ByVal theString As String) As Byte(,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Byte(,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator3D_Byte = New StringToArrayEnumerator3D_Byte(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            For Each b As Byte In enumerator
                ret(i, j, k) = b
                k += 1
                If k > upperBound2 Then
                    k = 0
                    j += 1
                    If j > upperBound1 Then
                        j = 0
                        i += 1
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            ReDim ret(upperBound0, upperBound1, upperBound2)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        ret(i, j, k) = CByte(words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k))
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Integer version of the 3-D reader. Binary elements are widened from the header width.
    ''' </summary>
    Public Shared Function StringToArray3D_Integer(ByVal theString As String) As Int32(,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Int32(,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator3D_Integer = New StringToArrayEnumerator3D_Integer(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            For Each n As Integer In enumerator
                ret(i, j, k) = n
                k += 1
                If k > upperBound2 Then
                    k = 0
                    j += 1
                    If j > upperBound1 Then
                        j = 0
                        i += 1
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            ReDim ret(upperBound0, upperBound1, upperBound2)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        ret(i, j, k) = CInt(words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k))
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Single version of the 3-D reader. The text word 'NaN' is special-cased.
    ''' </summary>
    Public Shared Function StringToArray3D_Single(ByVal theString As String) As Single(,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Single(,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator3D_Single = New StringToArrayEnumerator3D_Single(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            For Each n As Single In enumerator
                ret(i, j, k) = n
                k += 1
                If k > upperBound2 Then
                    k = 0
                    j += 1
                    If j > upperBound1 Then
                        j = 0
                        i += 1
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            ReDim ret(upperBound0, upperBound1, upperBound2)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        If words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k) = "NaN" Then
                            ret(i, j, k) = Single.NaN
                        Else
                            ret(i, j, k) = CSng(words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k))
                        End If
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Double version of the 3-D reader.
    ''' </summary>
    Public Shared Function StringToArray3D_Double(ByVal theString As String) As Double(,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Double(,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator3D_Double = New StringToArrayEnumerator3D_Double(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2)
            ' Width-4 blocks hold Single data. They are decoded again as a Single cube, and each
            ' value is rounded to 3 decimals after widening.
            If enumerator.ElementSize = 4 Then
                Dim arr As Single(,,) = StringToArray3D_Single(theString)
                For v0 As Integer = 0 To arr.GetLength(0) - 1
                    For v1 As Integer = 0 To arr.GetLength(1) - 1
                        For v2 As Integer = 0 To arr.GetLength(2) - 1
                            ret(v0, v1, v2) = Math.Round(CDbl(arr(v0, v1, v2)), 3)
                        Next
                    Next
                Next
            Else
                Dim i As Integer = 0
                Dim j As Integer = 0
                Dim k As Integer = 0
                For Each d As Double In enumerator
                    ret(i, j, k) = d
                    k += 1
                    If k > upperBound2 Then
                        k = 0
                        j += 1
                        If j > upperBound1 Then
                            j = 0
                            i += 1
                        End If
                    End If
                Next
            End If
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            ReDim ret(upperBound0, upperBound1, upperBound2)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        If words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k) = "NaN" Then
                            ret(i, j, k) = Double.NaN
                        Else
                            ret(i, j, k) = CDbl(words(i * (upperBound1 + 1) * (upperBound2 + 1) + j * (upperBound2 + 1) + k))
                        End If
                    Next
                Next
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' 4-D counterpart: l runs fastest and wraps into k, j and then i, matching Array4DToString's
    ''' order.
    ''' </summary>
    Public Shared Function StringToArray4D_Boolean(ByVal theString As String) As Boolean(,,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Boolean(,,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator4D_Boolean = New StringToArrayEnumerator4D_Boolean(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1
            Dim upperBound3 As Integer = enumerator.ElementCount3 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim l As Integer = 0
            For Each b As Boolean In enumerator
                ret(i, j, k, l) = b
                l += 1
                If l > upperBound3 Then
                    l = 0
                    k += 1
                    If k > upperBound2 Then
                        k = 0
                        j += 1
                        If j > upperBound1 Then
                            j = 0
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            ' Text form ends with upperBound3, upperBound2, upperBound1 and then upperBound0. For
            ' example, a 1 x 1 x 1 x 2 array is written 'v0 v1 1 0 0 0'.
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            Dim upperBound3 As Integer = CInt(words(words.Length - 4))
            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        For l As Integer = 0 To upperBound3
                            ret(i, j, k, l) = CBool(words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l))
                        Next
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Byte version of the 4-D reader.
    ''' </summary>
    Public Shared Function StringToArray4D_Byte(ByVal theString As String) As Byte(,,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Byte(,,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator4D_Byte = New StringToArrayEnumerator4D_Byte(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1
            Dim upperBound3 As Integer = enumerator.ElementCount3 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim l As Integer = 0
            For Each b As Byte In enumerator
                ret(i, j, k, l) = b
                l += 1
                If l > upperBound3 Then
                    l = 0
                    k += 1
                    If k > upperBound2 Then
                        k = 0
                        j += 1
                        If j > upperBound1 Then
                            j = 0
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            Dim upperBound3 As Integer = CInt(words(words.Length - 4))
            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        For l As Integer = 0 To upperBound3
                            ret(i, j, k, l) = CByte(words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l))
                        Next
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Integer version of the 4-D reader. Binary elements are widened from the header width.
    ''' </summary>
    Public Shared Function StringToArray4D_Integer(ByVal theString As String) As Int32(,,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Int32(,,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator4D_Integer = New StringToArrayEnumerator4D_Integer(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1
            Dim upperBound3 As Integer = enumerator.ElementCount3 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim l As Integer = 0
            For Each n As Integer In enumerator
                ret(i, j, k, l) = n
                l += 1
                If l > upperBound3 Then
                    l = 0
                    k += 1
                    If k > upperBound2 Then
                        k = 0
                        j += 1
                        If j > upperBound1 Then
                            j = 0
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            Dim upperBound3 As Integer = CInt(words(words.Length - 4))
            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        For l As Integer = 0 To upperBound3
                            ret(i, j, k, l) = CInt(words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l))
                        Next
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Single version of the 4-D reader. The text word 'NaN' is special-cased.
    ''' </summary>
    Public Shared Function StringToArray4D_Single(ByVal theString As String) As Single(,,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Single(,,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator4D_Single = New StringToArrayEnumerator4D_Single(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1
            Dim upperBound3 As Integer = enumerator.ElementCount3 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim l As Integer = 0
            For Each n As Single In enumerator
                ret(i, j, k, l) = n
                l += 1
                If l > upperBound3 Then
                    l = 0
                    k += 1
                    If k > upperBound2 Then
                        k = 0
                        j += 1
                        If j > upperBound1 Then
                            j = 0
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            Dim upperBound3 As Integer = CInt(words(words.Length - 4))
            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        For l As Integer = 0 To upperBound3
                            If words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l) = "NaN" Then
                                ret(i, j, k, l) = Single.NaN
                            Else
                                ret(i, j, k, l) = CSng(words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l))
                            End If
                        Next
                    Next
                Next
            Next
        End If
        Return ret
    End Function
    ''' <summary>
    ''' Double version of the 4-D reader. Binary elements are read as 8-byte doubles at stride
    ''' ElementSize.
    ''' </summary>
    Public Shared Function StringToArray4D_Double(ByVal theString As String) As Double(,,,)
        If theString Is Nothing OrElse theString = "" Then Return Nothing

        Dim ret As Double(,,,)
        If theString.StartsWith(ENCODE_TAG) Then
            Dim enumerator As StringToArrayEnumerator4D_Double = New StringToArrayEnumerator4D_Double(theString)
            Dim upperBound0 As Integer = enumerator.ElementCount0 - 1
            Dim upperBound1 As Integer = enumerator.ElementCount1 - 1
            Dim upperBound2 As Integer = enumerator.ElementCount2 - 1
            Dim upperBound3 As Integer = enumerator.ElementCount3 - 1

            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim l As Integer = 0
            For Each n As Double In enumerator
                ret(i, j, k, l) = n
                l += 1
                If l > upperBound3 Then
                    l = 0
                    k += 1
                    If k > upperBound2 Then
                        k = 0
                        j += 1
                        If j > upperBound1 Then
                            j = 0
                            i += 1
                        End If
                    End If
                End If
            Next
        Else
            Dim words As String() = theString.Trim.Split(" "c)
            Dim upperBound0 As Integer = CInt(words(words.Length - 1))
            Dim upperBound1 As Integer = CInt(words(words.Length - 2))
            Dim upperBound2 As Integer = CInt(words(words.Length - 3))
            Dim upperBound3 As Integer = CInt(words(words.Length - 4))
            ReDim ret(upperBound0, upperBound1, upperBound2, upperBound3)

            For i As Integer = 0 To upperBound0
                For j As Integer = 0 To upperBound1
                    For k As Integer = 0 To upperBound2
                        For l As Integer = 0 To upperBound3
                            If words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l) = "NaN" Then
                                ret(i, j, k, l) = Double.NaN
                            Else
                                ret(i, j, k, l) = CDbl(words(i * (upperBound1 + 1) * (upperBound2 + 1) * (upperBound3 + 1) + j * (upperBound2 + 1) * (upperBound3 + 1) + k * (upperBound3 + 1) + l))
                            End If
                        Next
                    Next
                Next
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Round-trips sample data of every supported shape through its writer and the matching reader,
    ''' and throws an Exception on a length or value mismatch.
    ''' </summary>
    Public Shared Sub UnitTests()
        Dim og_bool_1d As Boolean() = New Boolean() {True, False, True}
        Dim og_byte_1d As Byte() = New Byte() {7, 3, 1}
        Dim og_int_1d As Int32() = New Int32() {3, 17, 4}
        ' The integer samples cover each packed width: 17 fits in 1 byte, 1317 needs 2, 171317
        ' needs 3 and 612171317 needs 4.
        Dim og_int_2b As Int32() = New Int32() {3, 1317, 4}
        Dim og_int_3b As Int32() = New Int32() {3, 171317, 4}
        Dim og_int_4b As Int32() = New Int32() {3, 612171317, 4}
        Dim og_single_1d As Single() = New Single() {1.1F, 4.3F, 2.7F}
        Dim og_double_1d As Double() = New Double() {3.14, 2.78, 6.66}

        Dim og_bool_2d As Boolean(,) = New Boolean(,) {{True, False, True}, {False, True, True}}
        Dim og_byte_2d As Byte(,) = New Byte(,) {{7, 3, 1}, {5, 4, 9}}
        Dim og_int_2d As Int32(,) = New Int32(,) {{3, 17, 4}, {2, 6, 1}}
        Dim og_single_2d As Single(,) = New Single(,) {{1.1F, 4.3F, 2.7F, 6.8F, -2.5F, .4F}, {6.1F, 7.2F, 8.5F, 1.9F, 4.3F, -5.8F}}
        Dim og_double_2d As Double(,) = New Double(,) {{3.14, 2.78, 6.66, 5.15, -7.81, 4.62}, {5.49, 6.49, 7.49, 4.62, 1.23, -3.38}}

        Dim og_2f As Polygon2f = New Polygon2f(og_single_2d)
        Dim og_2d As Polygon2d = New Polygon2d(og_double_2d)

        Dim og_bool_3d As Boolean(,,) = New Boolean(,,) {{{True, False, True}, {False, True, True}}, {{True, False, True}, _
                                                                                                       {False, False, True}}}
        Dim og_byte_3d As Byte(,,) = New Byte(,,) {{{7, 3, 1}, {5, 4, 9}}, {{6, 4, 1}, {5, 2, 8}}}
        Dim og_int_3d As Int32(,,) = New Int32(,,) {{{3, 17, 4}, {2, 6, 1}}, {{12, 1, 99}, {58, 62, 14}}}
        Dim og_single_3d As Single(,,) = New Single(,,) {{{1.1F, 4.3F, 2.7F}, {6.1F, 7.2F, 8.5F}}, {{1.2F, 4.4F, 2.8F}, _
                                                                                                      {6.2F, 7.3F, 8.6F}}}
        Dim og_double_3d As Double(,,) = New Double(,,) {{{3.14, 2.78, 6.66}, {5.49, 6.49, 7.49}}, {{3.24, 2.88, 6.76}, _
                                                                                                    {5.59, 6.59, 7.59}}}

        Dim og_3f As Polygon3f = New Polygon3f(og_2f)
        og_3f(0).Z = 0.7F
        og_3f(1).Z = 0.8F
        og_3f(2).Z = 0.9F
        Dim og_3d As Polygon3d = New Polygon3d(og_2d)
        og_3d(0).Z = 0.21
        og_3d(1).Z = 0.31
        og_3d(2).Z = 0.41

        Dim og_bool_4d As Boolean(,,,) = New Boolean(,,,) {{{{True, False, True}, {False, True, True}}, {{True, False, True}, {False, False, True}}}, _
                                                           {{{True, False, True}, {False, True, True}}, {{True, False, True}, {False, False, True}}}}
        Dim og_byte_4d As Byte(,,,) = New Byte(,,,) {{{{7, 3, 1}, {5, 4, 9}}, {{6, 4, 1}, {5, 2, 8}}}, _
                                                     {{{7, 3, 1}, {5, 4, 9}}, {{6, 4, 1}, {5, 2, 8}}}}
        Dim og_int_4d As Int32(,,,) = New Int32(,,,) {{{{3, 17, 4}, {2, 6, 1}}, {{12, 1, 99}, {58, 62, 14}}}, _
                                                      {{{3, 17, 4}, {2, 6, 1}}, {{12, 1, 99}, {58, 62, 14}}}}
        Dim og_single_4d As Single(,,,) = New Single(,,,) {{{{1.1F, 4.3F, 2.7F}, {6.1F, 7.2F, 8.5F}}, {{1.2F, 4.4F, 2.8F}, {6.2F, 7.3F, 8.6F}}}, _
                                                           {{{1.1F, 4.3F, 2.7F}, {6.1F, 7.2F, 8.5F}}, {{1.2F, 4.4F, 2.8F}, {6.2F, 7.3F, 8.6F}}}}
        Dim og_double_4d As Double(,,,) = New Double(,,,) {{{{3.14, 2.78, 6.66}, {5.49, 6.49, 7.49}}, {{3.24, 2.88, 6.76}, {5.59, 6.59, 7.59}}}, _
                                                           {{{3.14, 2.78, 6.66}, {5.49, 6.49, 7.49}}, {{3.24, 2.88, 6.76}, {5.59, 6.59, 7.59}}}}

        Dim og_4f As New Polygon4f(og_3f)
        og_4f(0).W = 0.113F
        og_4f(1).W = 0.145F
        og_4f(2).W = 0.199F
        Dim og_4d As New Polygon4d(og_3d)
        og_4d(0).W = 0.211
        og_4d(1).W = 0.256
        og_4d(2).W = 0.291

        ' The GRID_Z samples mix set and unset flags, so both Z and isSet have to survive the
        ' round trip.
        Dim og_z2 As List(Of GRID_Z) = New List(Of GRID_Z)
        Dim z2 As GRID_Z
        z2.Z = 1.2
        z2.isSet = 1
        og_z2.Add(z2)
        z2.Z = 1.7
        z2.isSet = 1
        og_z2.Add(z2)
        z2.Z = 2.2
        z2.isSet = 0
        og_z2.Add(z2)
        z2.Z = 2.7
        z2.isSet = 1
        og_z2.Add(z2)

        ' Each check encodes the sample, decodes it with the matching reader, and then compares
        ' lengths and elements.
        Dim bool_1d As Boolean() = StringToArray1D_Boolean(Array1DToString(og_bool_1d))
        If (bool_1d.Length <> og_bool_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To bool_1d.Length - 1
            If bool_1d(i) <> og_bool_1d(i) Then Throw New Exception("Unit test failure")
        Next

        Dim byte_1d As Byte() = StringToArray1D_Byte(Array1DToString(og_byte_1d))
        If (byte_1d.Length <> og_byte_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To byte_1d.Length - 1
            If byte_1d(i) <> og_byte_1d(i) Then Throw New Exception("Unit test failure")
        Next

        Dim int_1d As Int32() = StringToArray1D_Integer(Array1DToString(og_int_1d))
        If (int_1d.Length <> og_int_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_1d.Length - 1
            If int_1d(i) <> og_int_1d(i) Then Throw New Exception("Unit test failure")
        Next
        Dim int_2b As Int32() = StringToArray1D_Integer(Array1DToString(og_int_2b))
        If (int_2b.Length <> og_int_2b.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_2b.Length - 1
            If int_2b(i) <> og_int_2b(i) Then Throw New Exception("Unit test failure")
        Next
        Dim int_3b As Int32() = StringToArray1D_Integer(Array1DToString(og_int_3b))
        If (int_3b.Length <> og_int_3b.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_3b.Length - 1
            If int_3b(i) <> og_int_3b(i) Then Throw New Exception("Unit test failure")
        Next
        Dim int_4b As Int32() = StringToArray1D_Integer(Array1DToString(og_int_4b))
        If (int_4b.Length <> og_int_4b.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_4b.Length - 1
            If int_4b(i) <> og_int_4b(i) Then Throw New Exception("Unit test failure")
        Next

        Dim float_1d As Single() = StringToArray1D_Single(Array1DToString(og_single_1d))
        If (float_1d.Length <> og_single_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To float_1d.Length - 1
            If float_1d(i) <> og_single_1d(i) Then Throw New Exception("Unit test failure")
        Next
        ' With digits 4 the rounding leaves these one-decimal values unchanged, so exact equality
        ' still holds after the round trip.
        float_1d = StringToArray1D_Single(Array1DToString(og_single_1d, 4))
        If (float_1d.Length <> og_single_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To float_1d.Length - 1
            If float_1d(i) <> og_single_1d(i) Then Throw New Exception("Unit test failure")
        Next

        Dim dbl_1d As Double() = StringToArray1D_Double(Array1DToString(og_double_1d))
        If (dbl_1d.Length <> og_double_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To dbl_1d.Length - 1
            If dbl_1d(i) <> og_double_1d(i) Then Throw New Exception("Unit test failure")
        Next
        dbl_1d = StringToArray1D_Double(Array1DToString(og_double_1d, 4))
        If (dbl_1d.Length <> og_double_1d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To dbl_1d.Length - 1
            If dbl_1d(i) <> og_double_1d(i) Then Throw New Exception("Unit test failure")
        Next

        Dim bool_2d As Boolean(,) = StringToArray2D_Boolean(Array2DToString(og_bool_2d))
        If (bool_2d.Length <> og_bool_2d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To bool_2d.GetUpperBound(0) - 1
            For j As Integer = 0 To bool_2d.GetUpperBound(1) - 1
                If bool_2d(i, j) <> og_bool_2d(i, j) Then Throw New Exception("Unit test failure")
            Next
        Next
        Dim byte_2d As Byte(,) = StringToArray2D_Byte(Array2DToString(og_byte_2d))
        If (byte_2d.Length <> og_byte_2d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To byte_2d.GetUpperBound(0) - 1
            For j As Integer = 0 To byte_2d.GetUpperBound(1) - 1
                If byte_2d(i, j) <> og_byte_2d(i, j) Then Throw New Exception("Unit test failure")
            Next
        Next
        Dim int_2d As Int32(,) = StringToArray2D_Integer(Array2DToString(og_int_2d))
        If (int_2d.Length <> og_int_2d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_2d.GetUpperBound(0) - 1
            For j As Integer = 0 To int_2d.GetUpperBound(1) - 1
                If int_2d(i, j) <> og_int_2d(i, j) Then Throw New Exception("Unit test failure")
            Next
        Next
        Dim flt_2d As Single(,) = StringToArray2D_Single(Array2DToString(og_single_2d))
        If (flt_2d.Length <> og_single_2d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To flt_2d.GetUpperBound(0) - 1
            For j As Integer = 0 To flt_2d.GetUpperBound(1) - 1
                If flt_2d(i, j) <> og_single_2d(i, j) Then Throw New Exception("Unit test failure")
            Next
        Next
        Dim dbl_2d As Double(,) = StringToArray2D_Double(Array2DToString(og_double_2d))
        If (dbl_2d.Length <> og_double_2d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To dbl_2d.GetUpperBound(0) - 1
            For j As Integer = 0 To dbl_2d.GetUpperBound(1) - 1
                If dbl_2d(i, j) <> og_double_2d(i, j) Then Throw New Exception("Unit test failure")
            Next
        Next

        ' The polygon checks compare the vertex count and then X and Y of each vertex.
        Dim z_2f As Polygon2f = StringToPolygon2F(PolygonToString(og_2f))
        If (z_2f.Count <> og_2f.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z_2f.Count - 1
            If z_2f(i).X <> og_2f(i).X OrElse z_2f(i).Y <> og_2f(i).Y Then Throw New Exception("Unit test failure")
        Next
        ' No digits argument is passed, so the width is 8 and the values are plain doubles rounded
        ' to 9 decimals; 3.14 survives exactly.
        Dim z_2d As Polygon2d = StringToPolygon2D(PolygonToString(og_2d))
        If (z_2d.Count <> og_2d.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z_2d.Count - 1
            If z_2d(i).X <> og_2d(i).X OrElse z_2d(i).Y <> og_2d(i).Y Then Throw New Exception("Unit test failure")
        Next

        Dim bool_3d As Boolean(,,) = StringToArray3D_Boolean(Array3DToString(og_bool_3d))
        If (bool_3d.Length <> og_bool_3d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To bool_3d.GetUpperBound(0) - 1
            For j As Integer = 0 To bool_3d.GetUpperBound(1) - 1
                For k As Integer = 0 To bool_3d.GetUpperBound(2) - 1
                    If bool_3d(i, j, k) <> og_bool_3d(i, j, k) Then Throw New Exception("Unit test failure")
                Next
            Next
        Next
        Dim byte_3d As Byte(,,) = StringToArray3D_Byte(Array3DToString(og_byte_3d))
        If (byte_3d.Length <> og_byte_3d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To byte_3d.GetUpperBound(0) - 1
            For j As Integer = 0 To byte_3d.GetUpperBound(1) - 1
                For k As Integer = 0 To byte_3d.GetUpperBound(2) - 1
                    If byte_3d(i, j, k) <> og_byte_3d(i, j, k) Then Throw New Exception("Unit test failure")
                Next
            Next
        Next
        Dim int_3d As Int32(,,) = StringToArray3D_Integer(Array3DToString(og_int_3d))
        If (int_3d.Length <> og_int_3d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_3d.GetUpperBound(0) - 1
            For j As Integer = 0 To int_3d.GetUpperBound(1) - 1
                For k As Integer = 0 To int_3d.GetUpperBound(2) - 1
                    If int_3d(i, j, k) <> og_int_3d(i, j, k) Then Throw New Exception("Unit test failure")
                Next
            Next
        Next
        Dim float_3d As Single(,,) = StringToArray3D_Single(Array3DToString(og_single_3d))
        If (float_3d.Length <> og_single_3d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To float_3d.GetUpperBound(0) - 1
            For j As Integer = 0 To float_3d.GetUpperBound(1) - 1
                For k As Integer = 0 To float_3d.GetUpperBound(2) - 1
                    If float_3d(i, j, k) <> og_single_3d(i, j, k) Then Throw New Exception("Unit test failure")
                Next
            Next
        Next
        Dim dbl_3d As Double(,,) = StringToArray3D_Double(Array3DToString(og_double_3d))
        If (dbl_3d.Length <> og_double_3d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To dbl_3d.GetUpperBound(0) - 1
            For j As Integer = 0 To dbl_3d.GetUpperBound(1) - 1
                For k As Integer = 0 To dbl_3d.GetUpperBound(2) - 1
                    If dbl_3d(i, j, k) <> og_double_3d(i, j, k) Then Throw New Exception("Unit test failure")
                Next
            Next
        Next

        Dim z_3f As Polygon3f = StringToPolygon3F(PolygonToString(og_3f))
        If (z_3f.Count <> og_3f.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z_3f.Count - 1
            If z_3f(i).X <> og_3f(i).X OrElse z_3f(i).Y <> og_3f(i).Y Then Throw New Exception("Unit test failure")
        Next
        ' Without digits the Polygon3d is stored at width 8, so the reader takes the plain-double
        ' path rather than the GIS one.
        Dim z_3d As Polygon3d = StringToPolygon3D(PolygonToString(og_3d))
        If (z_3d.Count <> og_3d.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z_3d.Count - 1
            If z_3d(i).X <> og_3d(i).X OrElse z_3d(i).Y <> og_3d(i).Y Then Throw New Exception("Unit test failure")
        Next

        Dim bool_4d As Boolean(,,,) = StringToArray4D_Boolean(Array4DToString(og_bool_4d))
        If (bool_4d.Length <> og_bool_4d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To bool_4d.GetUpperBound(0) - 1
            For j As Integer = 0 To bool_4d.GetUpperBound(1) - 1
                For k As Integer = 0 To bool_4d.GetUpperBound(2) - 1
                    For l As Integer = 0 To bool_4d.GetUpperBound(3) - 1
                        If bool_4d(i, j, k, l) <> og_bool_4d(i, j, k, l) Then Throw New Exception("Unit test failure")
                    Next
                Next
            Next
        Next
        Dim byte_4d As Byte(,,,) = StringToArray4D_Byte(Array4DToString(og_byte_4d))
        If (byte_4d.Length <> og_byte_4d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To byte_4d.GetUpperBound(0) - 1
            For j As Integer = 0 To byte_4d.GetUpperBound(1) - 1
                For k As Integer = 0 To byte_4d.GetUpperBound(2) - 1
                    For l As Integer = 0 To byte_4d.GetUpperBound(3) - 1
                        If byte_4d(i, j, k, l) <> og_byte_4d(i, j, k, l) Then Throw New Exception("Unit test failure")
                    Next
                Next
            Next
        Next
        Dim int_4d As Int32(,,,) = StringToArray4D_Integer(Array4DToString(og_int_4d))
        If (int_4d.Length <> og_int_4d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To int_4d.GetUpperBound(0) - 1
            For j As Integer = 0 To int_4d.GetUpperBound(1) - 1
                For k As Integer = 0 To int_4d.GetUpperBound(2) - 1
                    For l As Integer = 0 To int_4d.GetUpperBound(3) - 1
                        If int_4d(i, j, k, l) <> og_int_4d(i, j, k, l) Then Throw New Exception("Unit test failure")
                    Next
                Next
            Next
        Next
        Dim float_4d As Single(,,,) = StringToArray4D_Single(Array4DToString(og_single_4d))
        If (float_4d.Length <> og_single_4d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To float_4d.GetUpperBound(0) - 1
            For j As Integer = 0 To float_4d.GetUpperBound(1) - 1
                For k As Integer = 0 To float_4d.GetUpperBound(2) - 1
                    For l As Integer = 0 To float_4d.GetUpperBound(3) - 1
                        If float_4d(i, j, k, l) <> og_single_4d(i, j, k, l) Then Throw New Exception("Unit test failure")
                    Next
                Next
            Next
        Next
        Dim dbl_4d As Double(,,,) = StringToArray4D_Double(Array4DToString(og_double_4d))
        If (dbl_4d.Length <> og_double_4d.Length) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To dbl_4d.GetUpperBound(0) - 1
            For j As Integer = 0 To dbl_4d.GetUpperBound(1) - 1
                For k As Integer = 0 To dbl_4d.GetUpperBound(2) - 1
                    For l As Integer = 0 To dbl_4d.GetUpperBound(3) - 1
                        If dbl_4d(i, j, k, l) <> og_double_4d(i, j, k, l) Then Throw New Exception("Unit test failure")
                    Next
                Next
            Next
        Next

        Dim z_4f As Polygon4f = StringToPolygon4F(PolygonToString(og_4f))
        If (z_4f.Count <> og_4f.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z_4f.Count - 1
            If z_4f(i).X <> og_4f(i).X OrElse z_4f(i).Y <> og_4f(i).Y Then Throw New Exception("Unit test failure")
        Next
        Dim z_4d As Polygon4d = StringToPolygon4D(PolygonToString(og_4d))
        If (z_4d.Count <> og_4d.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z_4d.Count - 1
            If z_4d(i).X <> og_4d(i).X OrElse z_4d(i).Y <> og_4d(i).Y Then Throw New Exception("Unit test failure")
        Next

        ' The GridZ block is written at width 9 and read back through the 8-byte branch of the
        ' GridZ enumerator.
        Dim z2_list As List(Of GRID_Z) = StringToGridZ(GridZToString(og_z2))
        If (z2_list.Count <> og_z2.Count) Then Throw New Exception("Unit test failure")
        For i As Integer = 0 To z2_list.Count - 1
            If z2_list(i).Z <> og_z2(i).Z OrElse z2_list(i).isSet <> og_z2(i).isSet Then Throw New Exception("Unit test failure")
        Next

        ' Runs the fixed-point path (digits 3, width 5) for a Polygon4d. The result is not
        ' compared, so this only checks that encoding and decoding complete without throwing. X
        ' values come back at 3 decimals, for example 1.23456 as 1.235.
        StringToPolygon4D(PolygonToString(New Polygon4d() From {New Vector4d(1.23456, 3.456789, 2.228228, 0.56789),
                                               New Vector4d(11.1122334455, 3.44556677, 2.22923, 0.12345)}, 3))
    End Sub

    ''' <summary>
    ''' Common reader for tagged blocks. The constructor decodes the string into the shared buffer
    ''' through the subclass's Initialize, which reports the header's lengths and width. Each
    ''' subclass's Iterate then reads one element per MoveNext from that buffer, tracking its
    ''' position in CurrentIndex. The object is its own enumerator, so For Each walks it once, and
    ''' no other conversion may run before the walk ends.
    ''' </summary>
    Private MustInherit Class StringToArrayEnumeratorBase
        Implements IEnumerator
        Implements IEnumerable

        Private _elementSize As Integer = 0
        ''' <summary>
        ''' Dimension lengths from the header. -1 marks an absent dimension, which is how Count
        ''' tells the rank.
        ''' </summary>
        Private _elementCount0 As Integer = -1
        Private _elementCount1 As Integer = -1
        Private _elementCount2 As Integer = -1
        Private _elementCount3 As Integer = -1
        ''' <summary>
        ''' Index of the next element to read, counted in elements, not bytes.
        ''' </summary>
        Private _currentIndex As Integer = 0
        Private _currentItem As Object = Nothing

        Protected MustOverride Sub Iterate()
        Protected MustOverride Sub Initialize(ByVal s As String, _
                                              ByRef elementCount0 As Integer, _
                                              ByRef elementCount1 As Integer, _
                                              ByRef elementCount2 As Integer, _
                                              ByRef elementCount3 As Integer, _
                                              ByRef elementSize As Integer)

        ''' <summary>
        ''' Initialize runs from the base constructor, before a subclass's field initializers and
        ''' constructor body, so an override must not rely on subclass fields.
        ''' StringToArrayEnumerator2D_GIS sets its own fields only after this returns.
        ''' </summary>
        Public Sub New(ByVal s As String)
            Initialize(s, _elementCount0, _elementCount1, _elementCount2, _elementCount3, _elementSize)
            Reset()
        End Sub

        ''' <summary>
        ''' Product of the dimensions present. For example, lengths 2, 3, -1, -1 give 6. Dimensions
        ''' after the first -1 are ignored.
        ''' </summary>
        Public Function Count() As Integer
            If _elementCount1 < 0 Then
                Return _elementCount0
            ElseIf _elementCount2 < 0 Then
                Return _elementCount0 * _elementCount1
            ElseIf _elementCount3 < 0 Then
                Return _elementCount0 * _elementCount1 * _elementCount2
            Else
                Return _elementCount0 * _elementCount1 * _elementCount2 * _elementCount3
            End If
        End Function
        Public ReadOnly Property ElementCount0 As Integer
            Get
                Return _elementCount0
            End Get
        End Property
        Public ReadOnly Property ElementCount1 As Integer
            Get
                Return _elementCount1
            End Get
        End Property
        Public ReadOnly Property ElementCount2 As Integer
            Get
                Return _elementCount2
            End Get
        End Property
        Public ReadOnly Property ElementCount3 As Integer
            Get
                Return _elementCount3
            End Get
        End Property

        ''' <summary>
        ''' Returns Me rather than a fresh enumerator, so a second For Each over the same instance
        ''' continues from where the first stopped.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me
        End Function

        ''' <summary>
        ''' Iterate reads the element at CurrentIndex and advances it, and the validity test then
        ''' runs on the advanced index. With Count 3, the first three calls return True and the
        ''' fourth returns False.
        ''' </summary>
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Iterate()
            Return ValidItem()
        End Function

        ''' <summary>
        ''' Resets the position only. Nothing is decoded again, so this relies on the shared buffer
        ''' still holding this block.
        ''' </summary>
        Public Sub Reset() Implements IEnumerator.Reset
            _currentIndex = 0
        End Sub

        ''' <summary>
        ''' Throws once the index has moved past Count. Otherwise it returns the item the last
        ''' Iterate stored.
        ''' </summary>
        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                If Not ValidItem() Then
                    Throw New InvalidOperationException("No items left to read!")
                End If
                Return _currentItem
            End Get
        End Property

        ''' <summary>
        ''' Accepts indices from 0 up to and including Count.
        ''' </summary>
        Protected Function ValidItem() As Boolean
            Return _currentIndex >= 0 AndAlso
                   _currentIndex <= Count()
        End Function

        ''' <summary>
        ''' Iterate implementations store each decoded value here for Current, and store Nothing
        ''' once the end is reached.
        ''' </summary>
        Protected Sub SetCurrentItem(ByVal value As Object)
            _currentItem = value
            Return
        End Sub

        ''' <summary>
        ''' Bytes per element from the header: 1 for Booleans and Bytes, 1 to 4 for integers, 4 or 8
        ''' for floats, 5 for fixed-point polygons, 9 for GridZ records.
        ''' </summary>
        Public ReadOnly Property ElementSize As Integer
            Get
                Return _elementSize
            End Get
        End Property

        Protected Property CurrentIndex As Integer
            Get
                Return _currentIndex
            End Get
            Set(ByVal value As Integer)
                _currentIndex = value
            End Set
        End Property

        ''' <summary>
        ''' The Boolean and Byte readers index the buffer by element index directly, which matches
        ''' their width of 1.
        ''' </summary>
        Protected Sub Iterate_Boolean()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                ' CBool of a byte is True for any nonzero value.
                SetCurrentItem(CBool(_myBytesArray(CurrentIndex)))
                CurrentIndex += 1
            End If
        End Sub
        Protected Sub Iterate_Byte()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                SetCurrentItem(CByte(_myBytesArray(CurrentIndex)))
                CurrentIndex += 1
            End If
        End Sub
        ''' <summary>
        ''' Reads ElementSize bytes at CurrentIndex * ElementSize. Narrower widths are first copied
        ''' into a zeroed 4-byte array, which zero-extends them: bytes 0x25 0x05 become 0x25 0x05
        ''' 0x00 0x00, which is 1317.
        ''' </summary>
        Protected Sub Iterate_Integer()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                If ElementSize < 4 Then
                    Dim arr(3) As Byte
                    Array.Copy(_myBytesArray, CurrentIndex * ElementSize, arr, 0, ElementSize)
                    SetCurrentItem(BitConverter.ToInt32(arr, 0))
                Else
                    SetCurrentItem(BitConverter.ToInt32(_myBytesArray, CurrentIndex * ElementSize))
                End If
                CurrentIndex += 1
            End If
        End Sub
        ''' <summary>
        ''' Reads a 4-byte single at stride ElementSize.
        ''' </summary>
        Protected Sub Iterate_Single()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                SetCurrentItem(BitConverter.ToSingle(_myBytesArray, CurrentIndex * ElementSize))
                CurrentIndex += 1
            End If
        End Sub
        ''' <summary>
        ''' Reads an 8-byte double at stride ElementSize.
        ''' </summary>
        Protected Sub Iterate_Double()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                SetCurrentItem(BitConverter.ToDouble(_myBytesArray, CurrentIndex * ElementSize))
                CurrentIndex += 1
            End If
        End Sub

        ''' <summary>
        ''' Decodes s into the shared buffer and its length, and keeps only the first header length.
        ''' The other three are forced to -1, so Count equals length0 even when the header names
        ''' more dimensions. Decode still validates against the full header.
        ''' </summary>
        Protected Sub Initialize_1D(ByVal s As String, _
                                    ByRef elementCount0 As Integer, _
                                    ByRef elementCount1 As Integer, _
                                    ByRef elementCount2 As Integer, _
                                    ByRef elementCount3 As Integer, _
                                    ByRef elementSize As Integer)
            Decode(s, _myBytesArray, _myBytesArrayLength, elementSize, elementCount0)
            elementCount1 = -1
            elementCount2 = -1
            elementCount3 = -1
        End Sub
        ''' <summary>
        ''' Keeps the first two header lengths, so Count is length0 * length1, and sets the other
        ''' two to -1.
        ''' </summary>
        Protected Sub Initialize_2D(ByVal s As String, _
                                    ByRef elementCount0 As Integer, _
                                    ByRef elementCount1 As Integer, _
                                    ByRef elementCount2 As Integer, _
                                    ByRef elementCount3 As Integer, _
                                    ByRef elementSize As Integer)
            Decode(s, _myBytesArray, _myBytesArrayLength, elementSize, elementCount0, elementCount1)
            elementCount2 = -1
            elementCount3 = -1
        End Sub
        ''' <summary>
        ''' Keeps three header lengths and sets the fourth to -1.
        ''' </summary>
        Protected Sub Initialize_3D(ByVal s As String, _
                                    ByRef elementCount0 As Integer, _
                                    ByRef elementCount1 As Integer, _
                                    ByRef elementCount2 As Integer, _
                                    ByRef elementCount3 As Integer, _
                                    ByRef elementSize As Integer)
            Decode(s, _myBytesArray, _myBytesArrayLength, elementSize, elementCount0, elementCount1, elementCount2)
            elementCount3 = -1
        End Sub
        ''' <summary>
        ''' Keeps all four header lengths.
        ''' </summary>
        Protected Sub Initialize_4D(ByVal s As String, _
                                    ByRef elementCount0 As Integer, _
                                    ByRef elementCount1 As Integer, _
                                    ByRef elementCount2 As Integer, _
                                    ByRef elementCount3 As Integer, _
                                    ByRef elementSize As Integer)
            Decode(s, _myBytesArray, _myBytesArrayLength, elementSize, elementCount0, elementCount1, elementCount2, elementCount3)
        End Sub
    End Class
    ''' <summary>
    ''' Tokenizer for the plain-text format. It splits on spaces, treats runs of spaces as one
    ''' separator and skips leading spaces, yielding each word as a String. Initialize counts the
    ''' words up front so callers can size their arrays, and Iterate then walks the string again,
    ''' one word per MoveNext.
    ''' </summary>
    Private Class StringToArrayEnumerator
        Implements IEnumerator
        Implements IEnumerable

        Private _s As String = ""
        Private _elementCount As Integer = 0
        ''' <summary>
        ''' Number of spaces at the very start of the string; Reset begins reading after them.
        ''' </summary>
        Private _leadingSpaces As Integer = 0
        Private _currentIndex As Integer = 0
        Private _currentItem As String = ""

        Public Sub New(ByVal s As String)
            _s = s
            Initialize()
            Reset()
        End Sub
        Public Function Count() As Integer
            Return _elementCount
        End Function
        Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me
        End Function

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            Iterate()
            Return ValidItem()
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            _currentIndex = _leadingSpaces
        End Sub

        Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                If Not ValidItem() Then
                    Throw New InvalidOperationException("No items left to read!")
                Else
                    Return _currentItem
                End If
            End Get
        End Property

        ''' <summary>
        ''' An empty current word marks the end, so the walk stops at the first position where no
        ''' word remains.
        ''' </summary>
        Private Function ValidItem() As Boolean
            Return _currentItem <> ""
        End Function

        ''' <summary>
        ''' Skips spaces at _currentIndex, then takes the text up to the next space, or the rest of
        ''' the string when no space is left. After the last word _currentIndex becomes -1, so the
        ''' next call reports the end. For example, '3 17  4' yields '3', '17', '4' and then an
        ''' empty item.
        ''' </summary>
        Private Sub Iterate()
            If String.IsNullOrEmpty(_s) OrElse _currentIndex < 0 OrElse _currentIndex >= _s.Length Then
                _currentItem = ""
                Return
            Else
                Dim idx As Integer = _s.IndexOf(" ", _currentIndex)
                While idx = _currentIndex AndAlso idx <> -1
                    _currentIndex += 1
                    idx = _s.IndexOf(" ", _currentIndex)
                End While
                If idx = -1 AndAlso _
                   _currentIndex < _s.Length Then
                    _currentItem = _s.Substring(_currentIndex).Trim
                ElseIf idx - _currentIndex > 0 Then
                    _currentItem = _s.Substring(_currentIndex, idx - _currentIndex).Trim
                Else
                    _currentItem = ""
                End If
                _currentIndex = idx + 1
                If idx = -1 Then _currentIndex = -1
                Return
            End If
        End Sub

        ''' <summary>
        ''' Counts words. Leading spaces go into _leadingSpaces, each space that ends a non-empty
        ''' word adds one, and a non-blank tail adds one more. Gaps between consecutive spaces add
        ''' nothing, so '  1  2' counts 2 words with 2 leading spaces.
        ''' </summary>
        Private Sub Initialize()
            _elementCount = 0
            _leadingSpaces = 0
            If Not String.IsNullOrEmpty(_s) Then
                Dim idx As Integer = 0
                While idx >= 0 AndAlso _
                      idx < _s.Length
                    Dim nextIdx As Integer = _s.IndexOf(" ", idx)
                    If nextIdx = -1 Then
                        If Not String.IsNullOrEmpty(_s.Substring(idx).Trim) Then
                            _elementCount += 1
                        End If
                        idx = nextIdx
                    ElseIf nextIdx = _leadingSpaces Then
                        _leadingSpaces += 1
                        idx = nextIdx + 1
                    ElseIf nextIdx > idx Then
                        _elementCount += 1
                        idx = nextIdx + 1
                    Else
                        idx = nextIdx + 1
                    End If
                End While
            End If
        End Sub
    End Class

    ''' <summary>
    ''' 1-D Boolean reader. The header's first length gives Count, and each element is one byte.
    ''' </summary>
    Private Class StringToArrayEnumerator1D_Boolean
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Boolean()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_1D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 1-D Byte reader, one byte per element read straight from the shared buffer.
    ''' </summary>
    Private Class StringToArrayEnumerator1D_Byte
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Byte()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_1D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 1-D Int32 reader. Elements are 1 to 4 bytes wide, as the header says.
    ''' </summary>
    Private Class StringToArrayEnumerator1D_Integer
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Integer()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_1D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 1-D Single reader, 4-byte elements at stride ElementSize.
    ''' </summary>
    Private Class StringToArrayEnumerator1D_Single
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Single()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_1D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 1-D Double reader. StringToArray1D_Double and StringToList1D_Double check its ElementSize to
    ''' catch blocks written from Single data.
    ''' </summary>
    Private Class StringToArrayEnumerator1D_Double
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Double()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_1D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 1-D reader of GRID_Z records. Width 5 is read as a 4-byte single Z with the flag at byte 4.
    ''' Any other width is read as an 8-byte double Z with the flag at byte 8, so GridZToString's
    ''' 9-byte records take the second branch.
    ''' </summary>
    Private Class StringToArrayEnumerator1D_GridZ
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                Dim z As New GRID_Z()
                If ElementSize = 5 Then
                    z.Z = BitConverter.ToSingle(_myBytesArray, CurrentIndex * ElementSize)
                    z.isSet = _myBytesArray(CurrentIndex * ElementSize + 4)
                Else
                    z.Z = BitConverter.ToDouble(_myBytesArray, CurrentIndex * ElementSize)
                    z.isSet = _myBytesArray(CurrentIndex * ElementSize + 8)
                End If
                SetCurrentItem(z)
                CurrentIndex += 1
            End If
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_1D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class

    ''' <summary>
    ''' 2-D Boolean reader, one byte per element, with Count equal to rows times columns.
    ''' </summary>
    Private Class StringToArrayEnumerator2D_Boolean
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Boolean()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_2D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 2-D Byte reader.
    ''' </summary>
    Private Class StringToArrayEnumerator2D_Byte
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Byte()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_2D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 2-D Int32 reader. The width comes from the header.
    ''' </summary>
    Private Class StringToArrayEnumerator2D_Integer
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Integer()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_2D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 2-D Single reader, also used for single-precision polygons and point lists.
    ''' </summary>
    Private Class StringToArrayEnumerator2D_Single
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Single()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_2D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 2-D Double reader, used for width-8 double polygons.
    ''' </summary>
    Private Class StringToArrayEnumerator2D_Double
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Double()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_2D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 2-D reader for PolygonToString's mixed fixed-point layout, given the number of components
    ''' per vertex. At width w, a vertex takes 2w bytes for X and Y plus 8 bytes for each further
    ''' component, for example 5 + 5 + 8 + 8 = 26 for four components. The constructor rejects a
    ''' block whose bytes cannot hold that many vertices, except at width 4, which its callers pass
    ''' on to the Single readers.
    ''' </summary>
    Private Class StringToArrayEnumerator2D_GIS
        Inherits StringToArrayEnumeratorBase
        Private _length As Integer = 0
        Private _elementSizeGIS As Integer = 0
        Public Sub New(ByVal s As String, length As Integer)
            MyBase.New(s)
            _length = length
            ' _elementSizeGIS is the byte length of one vertex record.
            _elementSizeGIS = ElementSize * 2
            If _length > 2 Then _elementSizeGIS += (_length - 2) * 8
            ' Count counts components, so both sides are scaled by _length and the test amounts to
            ' vertices * record size > decoded bytes. For example, two 3-component vertices at
            ' width 5 give Count 6 * 18 = 108 against 36 * 3 = 108, which passes.
            If ElementSize <> 4 AndAlso CLng(Count()) * _elementSizeGIS > CLng(_myBytesArrayLength) * _length Then
                Throw New InvalidDataException("Invalid or corrupted data block")
            End If
        End Sub
        Protected Overrides Sub Iterate()
            If Not ValidItem() Then
                SetCurrentItem(Nothing)
            Else
                ' Locates component (CurrentIndex Mod _length) of vertex (CurrentIndex \ _length):
                ' the record start plus component index * ElementSize. That is exact for X and Y.
                Dim idx As Integer = (CurrentIndex \ _length) * _elementSizeGIS + (CurrentIndex Mod _length) * ElementSize
                ' From W on, the earlier 8-byte Z slot is 3 bytes wider than ElementSize assumes
                ' at width 5, so 3 bytes are added per extra slot. W of a 4-component record
                ' therefore sits at 3 * 5 + 3 = 18, right after Z at 10.
                If CurrentIndex Mod _length > 2 Then
                    idx += (CurrentIndex Mod _length - 2) * 3
                End If
                ' Z and W are read as plain doubles.
                If CurrentIndex Mod _length >= 2 Then
                    SetCurrentItem(BitConverter.ToDouble(_myBytesArray, idx))
                Else
                    ' X and Y are fixed point. The ElementSize bytes go into a zeroed 8-byte
                    ' array, and when byte 4 has the sign bit, bytes 5 to 7 are set to 0xFF to
                    ' sign-extend the value to a 64-bit Long. For example, 3C F6 FF FF FF becomes
                    ' -2500, returned as -2.5.
                    Dim arr(7) As Byte
                    Array.Copy(_myBytesArray, idx, arr, 0, ElementSize)
                    If (arr(4) And BIT128) = BIT128 Then
                        arr(5) = &HFF : arr(6) = &HFF : arr(7) = &HFF
                    End If
                    SetCurrentItem(Math.Round(DecodeLongAsDouble(BitConverter.ToInt64(arr, 0)), 3))
                End If
                CurrentIndex += 1
            End If
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_2D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class

    ''' <summary>
    ''' 3-D Boolean reader; Count is the product of the three header lengths.
    ''' </summary>
    Private Class StringToArrayEnumerator3D_Boolean
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Boolean()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_3D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 3-D Byte reader.
    ''' </summary>
    Private Class StringToArrayEnumerator3D_Byte
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Byte()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_3D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 3-D Int32 reader. The width comes from the header.
    ''' </summary>
    Private Class StringToArrayEnumerator3D_Integer
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Integer()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_3D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 3-D Single reader.
    ''' </summary>
    Private Class StringToArrayEnumerator3D_Single
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Single()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_3D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 3-D Double reader.
    ''' </summary>
    Private Class StringToArrayEnumerator3D_Double
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Double()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_3D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class

    ''' <summary>
    ''' 4-D Boolean reader; Count is the product of all four header lengths.
    ''' </summary>
    Private Class StringToArrayEnumerator4D_Boolean
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Boolean()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_4D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 4-D Byte reader.
    ''' </summary>
    Private Class StringToArrayEnumerator4D_Byte
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Byte()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_4D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 4-D Int32 reader. The width comes from the header.
    ''' </summary>
    Private Class StringToArrayEnumerator4D_Integer
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Integer()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_4D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 4-D Single reader.
    ''' </summary>
    Private Class StringToArrayEnumerator4D_Single
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Single()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_4D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class
    ''' <summary>
    ''' 4-D Double reader.
    ''' </summary>
    Private Class StringToArrayEnumerator4D_Double
        Inherits StringToArrayEnumeratorBase
        Public Sub New(ByVal s As String)
            MyBase.New(s)
        End Sub
        Protected Overrides Sub Iterate()
            Iterate_Double()
        End Sub
        Protected Overrides Sub Initialize(ByVal s As String, _
                                           ByRef elementCount0 As Integer, _
                                           ByRef elementCount1 As Integer, _
                                           ByRef elementCount2 As Integer, _
                                           ByRef elementCount3 As Integer, _
                                           ByRef elementSize As Integer)
            Initialize_4D(s, elementCount0, elementCount1, elementCount2, elementCount3, elementSize)
        End Sub
    End Class

End Class
End Namespace
