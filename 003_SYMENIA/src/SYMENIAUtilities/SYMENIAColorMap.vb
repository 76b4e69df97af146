Option Strict On

Imports SYMENIA.SVSFEModels

Namespace SYMENIAUtilities
    ''' <summary>
    ''' The colour table of a contour setting: nColors RGB entries built from the 6 pivot colours of a
    ''' COLOR_SCHEME (blended, or as solid bands), spread over the contour levels ColorLevels.
    ''' Colours are returned as new 3-byte arrays (R, G, B).
    ''' </summary>
    <Serializable()>
    Public Class SYMENIAColorMap
        Implements ICloneable

        Public threshold1 As Double = 1.0
        Public threshold2 As Double = 1.3
        Public threshold3 As Double = 1.5
        Public Digits As Integer = 2
        Public NumRanges As Integer = 1

        Private _colorScheme As GeneralDEF.COLOR_SCHEME
        Private _reverse As Boolean = False
        Private _colors(,) As Byte
        Private _colorLevels As Double() = New Double() {0, 1}

        Public Sub New(scheme As GeneralDEF.COLOR_SCHEME, nColors As Integer)
            ReDim _colors(nColors - 1, 2)
            ColorScheme = scheme
        End Sub

        ''' <summary>
        ''' The 6 pivot colours (6 x 3 bytes) of a scheme, lowest level first.
        ''' </summary>
        Public Shared Function GetPivotPoints(scheme As GeneralDEF.COLOR_SCHEME) As Byte(,)
            Dim p As Integer()
            Select Case scheme
                Case GeneralDEF.COLOR_SCHEME.GREY : p = {0, 0, 0, 51, 51, 51, 102, 102, 102, 153, 153, 153, 204, 204, 204, 255, 255, 255}
                Case GeneralDEF.COLOR_SCHEME.AUTUMN : p = {255, 0, 0, 255, 51, 0, 255, 102, 0, 255, 153, 0, 255, 204, 0, 255, 255, 0}
                Case GeneralDEF.COLOR_SCHEME.PASTELS : p = {179, 205, 227, 204, 235, 197, 222, 203, 228, 254, 217, 166, 255, 255, 204, 251, 180, 174}
                Case GeneralDEF.COLOR_SCHEME.BLUE_BROWN : p = {8, 48, 107, 66, 146, 198, 198, 219, 239, 246, 232, 195, 191, 129, 45, 84, 48, 5}
                Case GeneralDEF.COLOR_SCHEME.GREEN_BROWN : p = {0, 68, 27, 65, 171, 93, 199, 233, 192, 246, 232, 195, 191, 129, 45, 84, 48, 5}
                Case GeneralDEF.COLOR_SCHEME.BLUE_GREEN : p = {8, 48, 107, 33, 113, 181, 107, 174, 214, 161, 217, 155, 65, 171, 93, 0, 68, 27}
                Case GeneralDEF.COLOR_SCHEME.TEMPERATURE, GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE, GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE_IMPERIAL
                    p = {49, 54, 149, 116, 173, 209, 224, 243, 248, 254, 224, 144, 244, 109, 67, 165, 0, 38}
                Case GeneralDEF.COLOR_SCHEME.RED : p = {255, 245, 240, 252, 187, 161, 252, 106, 74, 239, 59, 44, 203, 24, 29, 103, 0, 13}
                Case GeneralDEF.COLOR_SCHEME.SLOPE_FOS, GeneralDEF.COLOR_SCHEME.SLOPE_CUSTOM_FOS
                    p = {255, 0, 0, 255, 128, 0, 255, 255, 0, 128, 255, 0, 0, 255, 0, 0, 128, 255}
                Case GeneralDEF.COLOR_SCHEME.CIVIDIS : p = {0, 34, 78, 61, 77, 110, 124, 123, 120, 166, 157, 117, 215, 195, 107, 254, 232, 56}
                Case GeneralDEF.COLOR_SCHEME.INFERNO : p = {0, 0, 4, 87, 16, 110, 188, 55, 84, 249, 142, 9, 245, 219, 76, 252, 255, 164}
                Case GeneralDEF.COLOR_SCHEME.MAGMA : p = {0, 0, 4, 80, 18, 123, 182, 54, 121, 251, 136, 97, 254, 206, 145, 252, 253, 191}
                Case GeneralDEF.COLOR_SCHEME.PLASMA : p = {13, 8, 135, 126, 3, 168, 204, 71, 120, 248, 149, 64, 240, 249, 33, 240, 249, 33}
                Case GeneralDEF.COLOR_SCHEME.VIRIDIS : p = {68, 1, 84, 65, 68, 135, 42, 120, 142, 34, 168, 132, 122, 209, 81, 253, 231, 37}
                Case GeneralDEF.COLOR_SCHEME.BILINEAR : p = {0, 0, 255, 127, 127, 255, 255, 255, 255, 255, 255, 255, 255, 127, 127, 255, 0, 0}
                Case Else : p = {0, 0, 255, 0, 255, 255, 0, 255, 0, 255, 255, 0, 255, 128, 0, 255, 0, 0}
            End Select
            Dim pivots(5, 2) As Byte
            For i As Integer = 0 To 17
                pivots(i \ 3, i Mod 3) = CByte(p(i))
            Next
            Return pivots
        End Function

        Public Property ColorScheme As GeneralDEF.COLOR_SCHEME
            Get
                Return _colorScheme
            End Get
            Set(value As GeneralDEF.COLOR_SCHEME)
                _colorScheme = value
                NumRanges = 1
                AddPivotPointColorMap(0, GetPivotPoints(value), True)
            End Set
        End Property

        Public Property ReverseColorMap As Boolean
            Get
                Return _reverse
            End Get
            Set(value As Boolean)
                _reverse = value
            End Set
        End Property

        Public Property ColorLevels As Double()
            Get
                Return _colorLevels
            End Get
            Set(value As Double())
                _colorLevels = value
            End Set
        End Property

        ''' <summary>
        ''' Number of entries that spread numLevels levels evenly over the colour table, so that the
        ''' same number of steps lies between each pair of levels: (numLevels - 1) * step + 1.
        ''' </summary>
        Default Public ReadOnly Property Item(numLevels As Integer) As Integer
            Get
                If numLevels < 2 Then Return numLevels
                Dim stepCount As Integer = Math.Max(1, (_colors.GetLength(0) - 1) \ (numLevels - 1))
                Return (numLevels - 1) * stepCount + 1
            End Get
        End Property

        ''' <summary>
        ''' Fills range rangeIndex of the NumRanges equal parts of the table from the pivot colours
        ''' (rows of R, G, B): blended in straight lines between pivots, or one solid band per pivot.
        ''' </summary>
        Public Sub AddPivotPointColorMap(rangeIndex As Integer, pivots As Byte(,), blended As Boolean)
            If pivots Is Nothing Then Return
            Dim n As Integer = _colors.GetLength(0)
            Dim ranges As Integer = Math.Max(1, NumRanges)
            Dim first As Integer = rangeIndex * n \ ranges
            Dim last As Integer = (rangeIndex + 1) * n \ ranges - 1
            Dim np As Integer = pivots.GetLength(0)
            For i As Integer = first To last
                Dim t As Double = If(last > first, (i - first) / (last - first), 0)
                If blended AndAlso np > 1 Then
                    Dim pos As Double = t * (np - 1)
                    Dim k As Integer = Math.Min(CInt(Math.Floor(pos)), np - 2)
                    Dim f As Double = pos - k
                    For c As Integer = 0 To 2
                        _colors(i, c) = CByte(Math.Round(pivots(k, c) + f * (CInt(pivots(k + 1, c)) - pivots(k, c))))
                    Next
                Else
                    Dim k As Integer = Math.Min(CInt(Math.Floor(t * np)), np - 1)
                    For c As Integer = 0 To 2
                        _colors(i, c) = pivots(k, c)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' The band of a value: i with ColorLevels(i) &lt;= value &lt; ColorLevels(i + 1), held to
        ''' 0 .. Length - 2.
        ''' </summary>
        Public Function ContourIndex(value As Double) As Integer
            Dim last As Integer = _colorLevels.Length - 2
            For i As Integer = 0 To last
                If value < _colorLevels(i + 1) Then Return i
            Next
            Return Math.Max(0, last)
        End Function

        Public Function TheLevelFromIndex(index As Integer) As Double
            Return _colorLevels(Math.Max(0, Math.Min(index, _colorLevels.Length - 1)))
        End Function

        ''' <summary>
        ''' The colour of level index (0 = first colour, Length - 1 = last).
        ''' </summary>
        Public Function TheColorFromIndex(index As Integer) As Byte()
            Dim last As Integer = Math.Max(1, _colorLevels.Length - 1)
            Return ColorAt(Math.Max(0, Math.Min(index, last)) / last)
        End Function

        ''' <summary>
        ''' The colour of a value, interpolated between the colours of the levels around it; values
        ''' beyond the first or last level take the end colours.
        ''' </summary>
        Public Function ContourColor(value As Double) As Byte()
            Dim n As Integer = _colorLevels.Length
            If n < 2 OrElse Double.IsNaN(value) Then Return ColorAt(0)
            Dim i As Integer = ContourIndex(value)
            Dim width As Double = _colorLevels(i + 1) - _colorLevels(i)
            Dim f As Double = If(width <> 0, (value - _colorLevels(i)) / width, 0)
            f = Math.Max(0, Math.Min(1, f))
            Return ColorAt((i + f) / (n - 1))
        End Function

        ''' <summary>
        ''' One colour for the whole band holding the value: the colour of its lower level.
        ''' </summary>
        Public Function AverageColor(value As Double) As Byte()
            Return TheColorFromIndex(ContourIndex(value))
        End Function

        Public Function ContourOutOfRange(value As Double) As Boolean
            Return value < _colorLevels(0) OrElse value > _colorLevels(_colorLevels.Length - 1)
        End Function

        Private Function ColorAt(fraction As Double) As Byte()
            If _reverse Then fraction = 1 - fraction
            Dim n As Integer = _colors.GetLength(0)
            Dim i As Integer = CInt(Math.Round(Math.Max(0, Math.Min(1, fraction)) * (n - 1)))
            Return New Byte() {_colors(i, 0), _colors(i, 1), _colors(i, 2)}
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim cm As SYMENIAColorMap = DirectCast(Me.MemberwiseClone(), SYMENIAColorMap)
            cm._colors = DirectCast(_colors.Clone(), Byte(,))
            cm._colorLevels = DirectCast(_colorLevels.Clone(), Double())
            Return cm
        End Function
    End Class
End Namespace
