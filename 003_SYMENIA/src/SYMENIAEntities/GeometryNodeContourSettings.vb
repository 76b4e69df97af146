' Keeps contour levels for three ranges (elevation, thickness, custom) as rows of one 2D array
' `_levelValues`, with NaN in trailing columns marking unused slots, plus a digit count per range
' in `_numDigits`. The `Range` property picks the row that `ContourLevels`, `Digits`, `Minimum`
' and `Maximum` read and write. The Update*Range methods push a row's used levels into the base
' color map and set `NeedToRecalculate` when digits or color reversal change.
' `CalculateContourData` fills a row with evenly spaced levels. In XML, `LevelValues` and `Digits`
' round-trip as strings, while `MinMaxValues` and `NumLevels` are only read and, once both are
' present, rebuild every row.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec


Namespace SYMENIAEntities

    ''' <summary>
    ''' Settings for contouring/colormapping objects.  Has three settings levels:
    ''' 1) automatic (based on min/max values)
    ''' 2) automatic (based on limits set when node geometry was sampled)
    ''' 3) user-set
    ''' This also holds stuff like legend type, contour vs flooded, etc.
    ''' </summary>
    <Serializable()> _
    Public Class GeometryNodeContourSettings
        Inherits SYMENIAContourSettings

        Private _showContours As Boolean = False

        ''' <summary>
        ''' Members 0 to 2 index rows of `_levelValues` and `_numDigits`; `NUM_RANGES` is only a
        ''' count and is skipped by every loop over the enum.
        ''' </summary>
        <Serializable()> _
        Public Enum LEVEL_RANGE
            ELEVATION
            THICKNESS
            CUSTOM
            NUM_RANGES
        End Enum

        Private _range As LEVEL_RANGE = LEVEL_RANGE.ELEVATION
        Private _thicknessKey As Integer
        Private _thicknessNode As GeometryNode = Nothing

        ' old settings, for legacy 'n' stuff
        Private _oldMinMaxValues As Double() = Nothing
        ''' <summary>
        ''' Legacy arrays stay here until both have been read, then `ApplyLegacyData` turns them
        ''' into level rows and clears them.
        ''' </summary>
        Private _oldLevelValues As Integer() = Nothing

        ''' <summary>
        ''' Row = LEVEL_RANGE, column = level index in order; a range's used count ends at its last
        ''' non-NaN column.
        ''' </summary>
        Private _levelValues As Double(,)
        ''' <summary>
        ''' One digit count per range; -1 is the starting value.
        ''' </summary>
        Private _numDigits As Integer()

        Private _includeOutOfRangeData As Boolean = True

        Public Sub New()
            MyBase.New()
            RainbowShow = False
            ShowContourLabelBox = True
            ' 3 rows by 10 columns, filled with zero rather than NaN, so
            ' `GetActualLevelValueCount` reports all 10 columns for every row until a row is
            ' written.
            ReDim _levelValues(2, 9)
            ReDim _numDigits(2)
            For i = 0 To 2
                For j = 0 To _levelValues.GetLength(1) - 1
                    _levelValues(i, j) = 0
                Next
                _numDigits(i) = -1
            Next
        End Sub

        ''' <summary>
        ''' A Nothing argument copies the defaults of a freshly built instance instead.
        ''' </summary>
        Public Sub New(ByVal gncs As GeometryNodeContourSettings)

            If gncs Is Nothing Then gncs = New GeometryNodeContourSettings()
            MemberCopy(gncs)

        End Sub

        ''' <summary>
        ''' Pushes the elevation row to the color map whatever `Range` currently is;
        ''' `NeedToRecalculate` is set only when the color map's digits or reversal actually change.
        ''' </summary>
        Public Sub UpdateElevationRange(ByVal reverseColorMap As Boolean)
            SetColorMapContourLevelsHelper(LEVEL_RANGE.ELEVATION)
            If GetColorMap.Digits <> _numDigits(LEVEL_RANGE.ELEVATION) Then
                GetColorMap.Digits = _numDigits(LEVEL_RANGE.ELEVATION)
                NeedToRecalculate = True
            End If
            If GetColorMap.ReverseColorMap <> reverseColorMap Then
                GetColorMap.ReverseColorMap = reverseColorMap
                NeedToRecalculate = True
            End If
        End Sub

        ''' <summary>
        ''' Same steps as `UpdateElevationRange`, for the thickness row.
        ''' </summary>
        Public Sub UpdateThicknessRange(ByVal reverseColorMap As Boolean)
            SetColorMapContourLevelsHelper(LEVEL_RANGE.THICKNESS)
            If GetColorMap.Digits <> _numDigits(LEVEL_RANGE.THICKNESS) Then
                GetColorMap.Digits = _numDigits(LEVEL_RANGE.THICKNESS)
                NeedToRecalculate = True
            End If
            If GetColorMap.ReverseColorMap <> reverseColorMap Then
                GetColorMap.ReverseColorMap = reverseColorMap
                NeedToRecalculate = True
            End If
        End Sub

        ''' <summary>
        ''' Same steps as `UpdateElevationRange`, for the custom row.
        ''' </summary>
        Public Sub UpdateCustomRange(ByVal reverseColorMap As Boolean)
            SetColorMapContourLevelsHelper(LEVEL_RANGE.CUSTOM)
            If GetColorMap.Digits <> _numDigits(LEVEL_RANGE.CUSTOM) Then
                GetColorMap.Digits = _numDigits(LEVEL_RANGE.CUSTOM)
                NeedToRecalculate = True
            End If
            If GetColorMap.ReverseColorMap <> reverseColorMap Then
                GetColorMap.ReverseColorMap = reverseColorMap
                NeedToRecalculate = True
            End If
        End Sub

        ''' <summary>
        ''' Runs the inputs through `MakeNiceContourSettings`, then writes `lvl` evenly spaced
        ''' levels into the given row and stores that row's digit count.
        ''' </summary>
        Public Sub CalculateContourData(ByVal range As LEVEL_RANGE, ByVal min As Double, ByVal max As Double, ByVal lvl As Integer)

            Dim minimumIn As Double = min
            Dim maximumIn As Double = max
            Dim digitsIn As Integer = -1

            MakeNiceContourSettings(minimumIn, maximumIn, lvl, minimumIn, maximumIn, lvl, digitsIn)
            ' The array must be widened before `UpdateContourValues` writes up to column lvl-1, or
            ' the write could go past the last column.
            ApplyLevelValueCount(range, lvl)
            UpdateContourValues(range, minimumIn, maximumIn, lvl)
            _numDigits(range) = digitsIn

        End Sub

        ''' <summary>
        ''' Builds a default instance, then overwrites every field through `MemberCopy`.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim _new As New GeometryNodeContourSettings
            _new.MemberCopy(Me)
            Return _new
        End Function

        ''' <summary>
        ''' Arrays are copied element by element, so later resizing or edits on one instance leave
        ''' the other untouched; `_thicknessNode` stays a shared reference.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                Dim gncs As GeometryNodeContourSettings = DirectCast(obj, GeometryNodeContourSettings)
                Me._showContours = gncs._showContours
                Me._range = gncs._range
                Me._thicknessKey = gncs._thicknessKey
                Me._thicknessNode = gncs._thicknessNode

                Me._levelValues = Nothing
                If gncs._levelValues IsNot Nothing Then
                    ' The copy always has 3 rows and the source's column count.
                    ReDim Me._levelValues(2, gncs._levelValues.GetLength(1) - 1)
                    For i = 0 To gncs._levelValues.GetLength(0) - 1
                        For j = 0 To gncs._levelValues.GetLength(1) - 1
                            Me._levelValues(i, j) = gncs._levelValues(i, j)
                        Next
                    Next
                End If
                Me._numDigits = Nothing
                If gncs._numDigits IsNot Nothing Then
                    ReDim Me._numDigits(gncs._numDigits.Length - 1)
                    For i = 0 To gncs._numDigits.Length - 1
                        Me._numDigits(i) = gncs._numDigits(i)
                    Next
                End If

                Me._includeOutOfRangeData = gncs._includeOutOfRangeData
            End If

        End Sub

        ''' <summary>
        ''' Option in the editor to turn on and off contour display.
        ''' </summary>
        Public Property ShowContours As Boolean
            Get
                Return _showContours
            End Get
            Set(ByVal value As Boolean)
                _showContours = value
            End Set
        End Property

        ''' <summary>
        ''' Changing the range only switches which row is used and flags recalculation; the color
        ''' map keeps its levels until an Update*Range method runs.
        ''' </summary>
        Public Property Range As LEVEL_RANGE
            Get
                Return _range
            End Get
            Set(ByVal value As LEVEL_RANGE)
                If _range <> value Then
                    _range = value
                    NeedToRecalculate = True
                End If
            End Set
        End Property

        Public Property ThicknessKey As Integer
            Get
                Return _thicknessKey
            End Get
            Set(ByVal value As Integer)
                If _thicknessKey <> value Then
                    _thicknessKey = value
                    NeedToRecalculate = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Not serialized and does not flag recalculation.
        ''' </summary>
        <XmlIgnore()> Public Property ThicknessNode As GeometryNode
            Get
                Return _thicknessNode
            End Get
            Set(ByVal value As GeometryNode)
                _thicknessNode = value
            End Set
        End Property


        ''' <summary>
        ''' First level of the current row, floored to 6 significant digits through the default
        ''' indexer.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property Minimum As Double
            Get
                Return Miscellaneous.FloorSignificantDigits(Me(_range), 6)
            End Get
        End Property

        ''' <summary>
        ''' Column 0 of the given row, with no check for NaN.
        ''' </summary>
        <XmlIgnore()> Default Public ReadOnly Property GetMinimum(ByVal range As LEVEL_RANGE) As Double
            Get
                Return _levelValues(range, 0)
            End Get
        End Property

        ''' <summary>
        ''' Last non-NaN level of the current row (see `GetMaximum`), raised to 6 significant
        ''' digits.
        ''' </summary>
        <XmlIgnore()> Public ReadOnly Property Maximum As Double
            Get
                Return Miscellaneous.CeilingSignificantDigits(GetMaximum(_range), 6)
            End Get
        End Property

        ''' <summary>
        ''' gets the highest maximum or min minoflevel value by range
        ''' </summary>
        Public ReadOnly Property GetMaximum(ByVal range As LEVEL_RANGE) As Double
            Get
                ' Scans from the last column down to column 1 and returns the first value that is
                ' not NaN. If all of those are NaN, it returns column 0.
                For i = _levelValues.GetLength(1) - 1 To 1 Step -1
                    Dim temp As Double = _levelValues(range, i)
                    If Not Double.IsNaN(temp) Then
                        Return temp
                    End If
                Next
                'no levels defined so far, so just return lowest level
                Return _levelValues(range, 0)
            End Get
        End Property

        ''' <summary>
        ''' Copies columns 0 to used count minus 1. For example, row [0, 5, 10, NaN, ...] gives [0,
        ''' 5, 10]. A NaN before the last used column is copied as well.
        ''' </summary>
        Private Function GetContourLevels(ByVal range As LEVEL_RANGE) As Double()
            Dim contourLevels(GetActualLevelValueCount(range) - 1) As Double
            For i = 0 To contourLevels.Length - 1
                contourLevels(i) = _levelValues(range, i)
            Next
            Return contourLevels
        End Function

        ''' <summary>
        ''' Each level is cast to Single and then rounded to 6 significant digits before it is
        ''' stored.
        ''' </summary>
        Public Sub SetRangeAndContourLevels(ByVal range As LEVEL_RANGE, ByVal contourLevels As List(Of Double))

            Dim roundedContourLevels(contourLevels.Count - 1) As Double
            For i = 0 To roundedContourLevels.Length - 1
                roundedContourLevels(i) = Miscellaneous.RoundSignificantDigits(CSng(contourLevels(i)), 6)
            Next

            ' `Range` must be set first because the `ContourLevels` setter writes into the row of
            ' the current range.
            Me.Range = range
            Me.ContourLevels = roundedContourLevels
        End Sub

        ''' <summary>
        ''' Same used columns as `GetContourLevels`, each rounded to 6 significant digits. `Range`
        ''' and the stored values are unchanged.
        ''' </summary>
        Public Function GetContourLevelsAsList(ByVal range As LEVEL_RANGE) As List(Of Double)
            Dim levelCount As Integer = GetActualLevelValueCount(range)
            Dim _new As New List(Of Double)(levelCount)
            For i = 0 To levelCount - 1
                _new.Add(Miscellaneous.RoundSignificantDigits(_levelValues(range, i), 6))
            Next
            Return _new
        End Function

        ''' <summary>
        ''' The setter widens the array to hold the new levels without cutting other rows. It writes
        ''' the values, NaN-fills the rest of this row, then hands the values to the base class.
        ''' Example: 4 values in a 10-column array leave columns 4 to 9 as NaN.
        ''' </summary>
        <XmlIgnore()> Public Overrides Property ContourLevels As Double()
            Get
                Return GetContourLevels(_range)
            End Get
            Set(ByVal value As Double())
                ApplyLevelValueCount(_range, value.Length)
                For i = 0 To value.Length - 1
                    _levelValues(_range, i) = value(i)
                Next
                For i = value.Length To _levelValues.GetLength(1) - 1
                    _levelValues(_range, i) = Double.NaN
                Next
                MyBase.ContourLevels = value
            End Set
        End Property

        ''' <summary>
        ''' Per-range digit count. The setter updates the color map and flags recalculation only
        ''' when that changes its digits.
        ''' </summary>
        <XmlIgnore()> Public Property Digits As Integer
            Get
                Return _numDigits(_range)
            End Get
            Set(ByVal value As Integer)
                _numDigits(_range) = value
                If GetColorMap.Digits <> _numDigits(_range) Then
                    GetColorMap.Digits = _numDigits(_range)
                    NeedToRecalculate = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing, so this element is not written back. On load, the values are
        ''' read as min/max pairs per range: min at range*2, max at range*2+1.
        ''' </summary>
        <XmlElement("MinMaxValues")> Public Property XMLMinMaxValues As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                _oldMinMaxValues = Utilities.Conversion.StringToArray1D_Double(value)
                ApplyLegacyData()
            End Set
        End Property

        ''' <summary>
        ''' Loading replaces the whole array and pushes the row of whatever `_range` holds at that
        ''' moment to the color map.
        ''' </summary>
        <XmlElement("LevelValues")> Public Property XMLLevelValues As String
            Get
                Return Utilities.Conversion.Array2DToString(_levelValues, -1)
            End Get
            Set(ByVal value As String)
                _levelValues = Utilities.Conversion.StringToArray2D_Double(value)
                If _levelValues IsNot Nothing Then
                    SetColorMapContourLevelsHelper(_range)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Level count per range, indexed by LEVEL_RANGE; only read on load.
        ''' </summary>
        <XmlElement("NumLevels")> Public Property XMLNumLevels As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                _oldLevelValues = Utilities.Conversion.StringToArray1D_Integer(value)
                ApplyLegacyData()
            End Set
        End Property

        ''' <summary>
        ''' Loading pushes the current range's digits to the color map without flagging
        ''' recalculation.
        ''' </summary>
        <XmlElement("Digits")> Public Property XMLDigits As String
            Get
                Return Utilities.Conversion.Array1DToString(_numDigits, -1)
            End Get
            Set(ByVal value As String)
                _numDigits = Utilities.Conversion.StringToArray1D_Integer(value)
                If _numDigits IsNot Nothing Then
                    GetColorMap.Digits = _numDigits(_range)
                End If
            End Set
        End Property

        <XmlIgnore()> Public Property IncludeOutOfRangeData As Boolean
            Get
                Return _includeOutOfRangeData
            End Get
            Set(ByVal value As Boolean)
                If _includeOutOfRangeData <> value Then
                    _includeOutOfRangeData = value
                    NeedToRecalculate = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the index of the last non-NaN column plus one, e.g. [0, 5, 10, NaN, NaN] gives
        ''' 3. A row that is all NaN returns the full column count, not 0.
        ''' </summary>
        Private Function GetActualLevelValueCount(ByVal range As LEVEL_RANGE) As Integer
            Dim length As Integer = _levelValues.GetLength(1)
            For i = length - 1 To 0 Step -1
                If Not Double.IsNaN(_levelValues(range, i)) Then
                    Return i + 1
                End If
            Next
            Return length
        End Function

        ''' <summary>
        ''' Sets the column count to the largest of the requested count and every other range's used
        ''' count, so one range never truncates another. Example: a request for 4 while elevation
        ''' uses 7 and custom uses 5 gives 7 columns. New columns are NaN in all rows. Old columns
        ''' past the request in this row are left for the caller to clear.
        ''' </summary>
        Private Sub ApplyLevelValueCount(ByVal range As LEVEL_RANGE, ByVal numLevelValues As Integer)

            Dim maxNumLevelValues As Integer = numLevelValues
            For Each otherRange As LEVEL_RANGE In [Enum].GetValues(GetType(LEVEL_RANGE))
                If otherRange <> range AndAlso otherRange <> LEVEL_RANGE.NUM_RANGES Then
                    maxNumLevelValues = Math.Max(maxNumLevelValues, GetActualLevelValueCount(otherRange))
                End If
            Next

            Dim lengthOrig As Integer = _levelValues.GetLength(1)
            ReDim Preserve _levelValues(2, maxNumLevelValues - 1)
            For i = 0 To 2
                For j = lengthOrig To _levelValues.GetLength(1) - 1
                    _levelValues(i, j) = Double.NaN
                Next
            Next

        End Sub

        ''' <summary>
        ''' Does nothing until both legacy arrays are loaded, in either order. Then it rebuilds each
        ''' row from its min, max and count, updates the color map, and clears both arrays so the
        ''' rebuild runs once.
        ''' </summary>
        Private Sub ApplyLegacyData()
            If _oldMinMaxValues IsNot Nothing AndAlso _oldLevelValues IsNot Nothing Then
                For Each range As LEVEL_RANGE In [Enum].GetValues(GetType(LEVEL_RANGE))
                    If range <> LEVEL_RANGE.NUM_RANGES Then
                        ApplyLevelValueCount(range, _oldLevelValues(range))
                        UpdateContourValues(range, _oldMinMaxValues(range * 2), _oldMinMaxValues(range * 2 + 1), _oldLevelValues(range))
                    End If
                Next
                If _levelValues IsNot Nothing Then
                    SetColorMapContourLevelsHelper(_range)
                End If
                _oldMinMaxValues = Nothing
                _oldLevelValues = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Evenly spaced from min to max inclusive, e.g. min 0, max 10, lvl 3 gives 0, 5, 10;
        ''' columns from lvl onward become NaN.
        ''' </summary>
        Private Sub UpdateContourValues(ByVal range As LEVEL_RANGE, ByVal min As Double, ByVal max As Double, ByVal lvl As Integer)
            For i = 0 To lvl - 1
                _levelValues(range, i) = min + i * (max - min) / (lvl - 1)
            Next
            For i = lvl To _levelValues.GetLength(1) - 1
                _levelValues(range, i) = Double.NaN
            Next
        End Sub

        ''' <summary>
        ''' Sends only the row's used levels to the base color map.
        ''' </summary>
        Private Sub SetColorMapContourLevelsHelper(ByVal range As LEVEL_RANGE)
            SetColorMapContourLevels(GetContourLevels(range))
        End Sub

    End Class

End Namespace
