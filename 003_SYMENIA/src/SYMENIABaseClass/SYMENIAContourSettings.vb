' Holds the settings for one contour display: the contour level values, a color map built from
' them, the out-of-range and override colors, and up to three label slots per contour line, each
' with visibility, position, region and 3D origin. Most changes go through property setters or
' SetColorMapContourLevels. These keep the label arrays sized to the level count, push the levels
' into the color map, and raise two dirty flags that callers read through NeedToRecalculate and
' NeedToRecalculateLabels. Clone and MemberCopy make deep copies. String-typed XML properties
' carry the 2D arrays and the override color through XmlSerializer.
#Region " Imports "

Option Strict On

Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels

#End Region

Namespace SYMENIABaseClass

  ''' <summary>
  ''' Serializable settings object. The label arrays are indexed (slot, contour), while the public
  ''' label properties take (contour, slot).
  ''' </summary>
  <Serializable()> _
  Public Class SYMENIAContourSettings
      Implements ICloneable

#Region " Constants "

    ''' <summary>
    ''' DefaultContours sets the initial contour count of every level and label array.
    ''' MaxLabelsPerContourLine fixes their first dimension, which SetColorMapContourLevels keeps at
    ''' upper bound 2.
    ''' </summary>
    Public Const DefaultContours As Integer = 10
    Public Const DefaultLabelOffset3D As Integer = 10
    Public Const MaxLabelsPerContourLine As Integer = 3

#End Region

#Region " Declarations "

  ''' <summary>
  ''' Copied into the color map only when ApplyContourLevelsToColorMap finds the level list changed,
  ''' so editing a threshold alone does not reach the map.
  ''' </summary>
  Public threshold1 As Double = 1.0
  Public threshold2 As Double = 1.3
  Public threshold3 As Double = 1.5

    Private _contourTemplateKey As Integer = 400

    Private _blnRainbow As Boolean = True
    ''' <summary>
    ''' Starts as DefaultContours zeros and is replaced by reference in SetColorMapContourLevels.
    ''' </summary>
    Private _contourLevels(DefaultContours - 1) As Double
    ''' <summary>
    ''' Dirty flags: _recalculate for contour geometry and colors, _recalculateLabels for label
    ''' layout. Most setters that change drawing raise both.
    ''' </summary>
    Private _recalculate As Boolean = True
    Private _recalculateLabels As Boolean = True
    Private _isFOSContour As Boolean = False
    Private _customMinBoundingColor As Boolean = False
    Private _customMaxBoundingColor As Boolean = False

    Private _blnShowContourLabel As Boolean = False
    Private _blnShowContourLabelBox As Boolean = False
#Disable Warning IDE0044 ' Add read-only modifier
    Private _labelOffset3D As Integer = DefaultLabelOffset3D
#Enable Warning IDE0044 ' Add read-only modifier
    ''' <summary>
    ''' Number of leading label slots that SetDefaultLabel turns on per contour line.
    ''' </summary>
    Private _defaultLabelCount As Integer = 3

    'this array decides whether the labels are drawn, not whether they are visible
    Private _labelShow(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Byte
    'this is the position of the label, between 0 and 100 percent of the length of the line
    Private _labelPosition(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Single
    'is there an overlap between a contour line which has higher priority (coming before in the list)
    Private _labelOverlapped(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Boolean
    'in which region is this contour line stretching
    Private _labelRegion(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Integer
    ''' <summary>
    ''' The origin coordinates, like _labelRegion, can be set without raising _recalculateLabels.
    ''' </summary>
    Private _labelOriginX(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Single
    Private _labelOriginY(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Single
    Private _labelOriginZ(MaxLabelsPerContourLine - 1, DefaultContours - 1) As Single

    ''' <summary>
    ''' Pivot table handed to the color map. It is held by reference when set through
    ''' SetCustom...ColorPivot.
    ''' </summary>
    Private _customColorPivot(,) As Byte

        Private _useColorbands As Boolean = True

    Private _overrideContourLineColor As Boolean = False
    Private _overrideContourNumber As Integer = 0
    ''' <summary>
    ''' Used with _overrideContourLineColor and _overrideContourNumber. This class only stores and
    ''' copies them.
    ''' </summary>
    Private _overrideColor As Color = Color.Yellow

    ''' <summary>
    ''' Owned per instance: MemberCopy clones it, so copies never share one map.
    ''' </summary>
    Private _theColorMap As SYMENIAColorMap


    ''' <summary>
    ''' Plain public flag. Apart from MemberCopy, this class never reads it.
    ''' </summary>
    Public SkipLineSorting As Boolean = False

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Order matters here. The color map must exist before the CustomColorPivot setter runs,
    ''' because that setter calls AddPivotPointColorMap on it. SetDefaultLabels then relies on
    ''' _defaultLabelCount already being 3.
    ''' </summary>
    Public Sub New()
      _theColorMap = New SYMENIAColorMap(GeneralDEF.COLOR_SCHEME.DEFAULT, 256)
      CustomColorPivot = SYMENIAColorMap.GetPivotPoints(GeneralDEF.COLOR_SCHEME.DEFAULT)
      SetDefaultLabels()
      DefaultLabelCount = 3
    End Sub

#End Region

#Region " Label "

    ''' <summary>
    ''' Changing the count only raises the label flag. Existing positions stay as they are until
    ''' SetDefaultLabel or SetDefaultLabels runs again.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property DefaultLabelCount As Integer
      Get
        Return _defaultLabelCount
      End Get
      Set(value As Integer)
        If _defaultLabelCount <> value Then
          _defaultLabelCount = value
          _recalculateLabels = True
          'label visibility and position are invalidated
        End If
      End Set
    End Property
    ''' <summary>
    ''' Hides all three slots of every contour through the default LabelShow indexer, so each write
    ''' also raises _recalculateLabels.
    ''' </summary>
    Public Sub ResetLabelVisibility()
      For index As Integer = 0 To _labelShow.GetLength(1) - 1
        LabelShow(index, 0) = False
        LabelShow(index, 1) = False
        LabelShow(index, 2) = False
      Next
    End Sub

    ''' <summary>
    ''' Applies SetDefaultLabel to every contour column currently allocated.
    ''' </summary>
    Public Sub SetDefaultLabels()
      For index As Integer = 0 To _labelPosition.GetLength(1) - 1
        SetDefaultLabel(index)
      Next
    End Sub

    ''' <summary>
    ''' Spreads the first _defaultLabelCount slots evenly along the line and parks the rest hidden
    ''' at 50 percent. With a count of 3 the positions are 25, 50 and 75. With a count of 2 they are
    ''' 33.3 and 66.7, and slot 3 is hidden. With a count of 0 every slot is hidden at 50.
    ''' </summary>
    Public Sub SetDefaultLabel(index As Integer)
      If index < 0 OrElse index >= _labelPosition.GetLength(1) Then
        Throw New IndexOutOfRangeException("Invalid label index " & index)
      End If
      For nn As Integer = 0 To _labelPosition.GetLength(0) - 1
        If nn < _defaultLabelCount Then
          ' The fraction is converted to Single before scaling, so nn = 0 with a count of 3 gives
          ' CSng(0.25) * 100 = 25.
          _labelPosition(nn, index) = CSng((nn + 1) / (_defaultLabelCount + 1)) * 100
          _labelShow(nn, index) = 1
        Else
          _labelPosition(nn, index) = 50
          _labelShow(nn, index) = 0
        End If
      Next
      _recalculateLabels = True
    End Sub
#End Region

#Region " Properties "

    Public Property ContourTemplateKey() As Integer
      Get
        Return _contourTemplateKey
      End Get
      Set(Value As Integer)
        ' Equal values are ignored, so re-assigning the same key leaves the dirty flags alone.
        If _contourTemplateKey <> Value Then
          _contourTemplateKey = Value
          _recalculate = True
          _recalculateLabels = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' The setter always re-applies levels to the color map, even when the value is unchanged. That
    ''' call only raises the dirty flags if the resulting color levels differ from the map's.
    ''' </summary>
    Public Property UseColorBands() As Boolean
      Get
        Return _useColorbands
      End Get
      Set(Value As Boolean)
        If _useColorbands <> Value Then
          _useColorbands = Value
          _recalculate = True
          _recalculateLabels = True
        End If
        ApplyContourLevelsToColorMap()
      End Set
    End Property


#End Region

#Region " ICloneable "

    ''' <summary>
    ''' Builds through the parameterless constructor and then copies, so the clone keeps both dirty
    ''' flags at their initial True.
    ''' </summary>
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
      Dim cs As New SYMENIAContourSettings()
      cs.MemberCopy(Me)
      Return cs
    End Function

    ''' <summary>
    ''' obj must be an SYMENIAContourSettings or DirectCast throws. Copying onto itself is skipped.
    ''' The recalculation flags are not copied.
    ''' </summary>
    Public Overridable Sub MemberCopy(obj As Object)
      If Not Object.ReferenceEquals(Me, obj) Then
        Dim cs As SYMENIAContourSettings = DirectCast(obj, SYMENIAContourSettings)

        Me.SkipLineSorting = cs.SkipLineSorting

        Me._blnRainbow = cs._blnRainbow
        ' Levels are copied element by element into a new array, so later edits to the source's
        ' array do not affect this copy.
        ReDim _contourLevels(cs._contourLevels.Length - 1)
        For i As Integer = 0 To _contourLevels.Length - 1
          Me._contourLevels(i) = cs._contourLevels(i)
        Next
        Me._isFOSContour = cs._isFOSContour
        Me._customMinBoundingColor = cs._customMinBoundingColor
        Me._customMaxBoundingColor = cs._customMaxBoundingColor

        Me._blnShowContourLabel = cs._blnShowContourLabel
        Me._blnShowContourLabelBox = cs._blnShowContourLabelBox
        Me._labelOffset3D = cs._labelOffset3D
        Me._defaultLabelCount = cs._defaultLabelCount


        ' Each label array is re-dimensioned to the source's shape before copying, so copies
        ' between instances with different contour counts keep matching sizes.
        ReDim _labelShow(cs._labelShow.GetLength(0) - 1, cs._labelShow.GetLength(1) - 1)
        For i As Integer = 0 To _labelShow.GetLength(0) - 1
          For j As Integer = 0 To _labelShow.GetLength(1) - 1
            Me._labelShow(i, j) = cs._labelShow(i, j)
          Next
        Next

        ReDim _labelPosition(cs._labelPosition.GetLength(0) - 1, cs._labelPosition.GetLength(1) - 1)
        For i As Integer = 0 To _labelPosition.GetLength(0) - 1
          For j As Integer = 0 To _labelPosition.GetLength(1) - 1
            Me._labelPosition(i, j) = cs._labelPosition(i, j)
          Next
        Next

        ReDim _labelOverlapped(cs._labelOverlapped.GetLength(0) - 1, cs._labelOverlapped.GetLength(1) - 1)
        For i As Integer = 0 To _labelOverlapped.GetLength(0) - 1
          For j As Integer = 0 To _labelOverlapped.GetLength(1) - 1
            Me._labelOverlapped(i, j) = cs._labelOverlapped(i, j)
          Next
        Next

        ReDim _labelRegion(cs._labelRegion.GetLength(0) - 1, cs._labelRegion.GetLength(1) - 1)
        For i As Integer = 0 To _labelRegion.GetLength(0) - 1
          For j As Integer = 0 To _labelRegion.GetLength(1) - 1
            Me._labelRegion(i, j) = cs._labelRegion(i, j)
          Next
        Next

        ReDim _labelOriginX(cs._labelOriginX.GetLength(0) - 1, cs._labelOriginX.GetLength(1) - 1)
        For i As Integer = 0 To _labelOriginX.GetLength(0) - 1
          For j As Integer = 0 To _labelOriginX.GetLength(1) - 1
            Me._labelOriginX(i, j) = cs._labelOriginX(i, j)
          Next
        Next

        ReDim _labelOriginY(cs._labelOriginY.GetLength(0) - 1, cs._labelOriginY.GetLength(1) - 1)
        For i As Integer = 0 To _labelOriginY.GetLength(0) - 1
          For j As Integer = 0 To _labelOriginY.GetLength(1) - 1
            Me._labelOriginY(i, j) = cs._labelOriginY(i, j)
          Next
        Next

        ReDim _labelOriginZ(cs._labelOriginZ.GetLength(0) - 1, cs._labelOriginZ.GetLength(1) - 1)
        For i As Integer = 0 To _labelOriginZ.GetLength(0) - 1
          For j As Integer = 0 To _labelOriginZ.GetLength(1) - 1
            Me._labelOriginZ(i, j) = cs._labelOriginZ(i, j)
          Next
        Next

        ' Cleared first so that a source without a pivot table leaves this instance without one
        ' too. The color map clone below still carries whatever pivots the source applied.
        Me._customColorPivot = Nothing
        If cs._customColorPivot IsNot Nothing Then
          ' Copies the table at the source's size.
          Me._customColorPivot = New Byte(cs._customColorPivot.GetLength(0) - 1, cs._customColorPivot.GetLength(1) - 1) {}
          For i As Integer = 0 To cs._customColorPivot.GetLength(0) - 1

            For j As Integer = 0 To cs._customColorPivot.GetLength(1) - 1
              Me._customColorPivot(i, j) = cs._customColorPivot(i, j)
            Next
          Next
        End If

        Me._useColorbands = cs._useColorbands
        ' Cloning assumes the source map is not Nothing. The constructor always creates one.
        Me._theColorMap = DirectCast(cs._theColorMap.Clone(), SYMENIAColorMap)

        Me.threshold1 = cs.threshold1
        Me.threshold2 = cs.threshold2
        Me.threshold3 = cs.threshold3

        Me._contourTemplateKey = cs._contourTemplateKey

        Me._overrideColor = cs._overrideColor
        Me._overrideContourLineColor = cs._overrideContourLineColor
        Me._overrideContourNumber = cs._overrideContourNumber

      End If
    End Sub

#End Region

#Region " Contour Levels "

    ''' <summary>
    ''' The three public checks select solid and/or translucent content. The base implementation
    ''' answers False for every combination, so only an override in a derived class can report
    ''' content.
    ''' </summary>
    Public Function HasSomethingToDraw() As Boolean
      Return HasSomethingToDraw(True, True)
    End Function

    Public Function HasSomethingSolidToDraw() As Boolean
      Return HasSomethingToDraw(True, False)
    End Function

    Public Function HasSomethingTranslucentToDraw() As Boolean
      Return HasSomethingToDraw(False, True)
    End Function

    Protected Overridable Function HasSomethingToDraw(allowSolid As Boolean, allowTranslucent As Boolean) As Boolean
      Return False
    End Function

    Public Function GetColorMap() As SYMENIAColorMap
      Return _theColorMap
    End Function

    Public Property RainbowShow() As Boolean
      Get
        Return _blnRainbow
      End Get
      Set(Value As Boolean)
        _blnRainbow = Value
      End Set
    End Property

    ''' <summary>
    ''' The setter writes both flags. Setting False therefore also clears a pending label
    ''' recalculation, and setting True forces both.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property NeedToRecalculate() As Boolean
      Get
        Return _recalculate
      End Get
      Set(Value As Boolean)
        _recalculate = Value
        _recalculateLabels = Value
      End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property NeedToRecalculateLabels() As Boolean
      Get
        Return _recalculateLabels
      End Get
      Set(value As Boolean)
        _recalculateLabels = value
      End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property IsFOSContour() As Boolean
      Get
        Return _isFOSContour
      End Get
      Set(value As Boolean)
        _isFOSContour = value
      End Set
    End Property

    ''' <summary>
    ''' Toggling either out-of-range color option invalidates geometry and labels, because the
    ''' colors at the range ends change.
    ''' </summary>
    Public Overridable Property CustomMinBoundingColor As Boolean
      Get
        Return _customMinBoundingColor
      End Get
      Set(value As Boolean)
        If _customMinBoundingColor <> value Then
          _customMinBoundingColor = value
          _recalculate = True
          _recalculateLabels = True
        End If
      End Set
    End Property

    Public Overridable Property CustomMaxBoundingColor As Boolean
      Get
        Return _customMaxBoundingColor
      End Get
      Set(value As Boolean)
        If _customMaxBoundingColor <> value Then
          _customMaxBoundingColor = value
          _recalculate = True
          _recalculateLabels = True
        End If
      End Set
    End Property

#End Region

#Region " Label "

    Public Property ShowContourLabel() As Boolean
      Get
        Return _blnShowContourLabel
      End Get
      Set(Value As Boolean)
        _blnShowContourLabel = Value
      End Set
    End Property

    Public Property ShowContourLabelBox() As Boolean
      Get
        Return _blnShowContourLabelBox
      End Get
      Set(Value As Boolean)
        _blnShowContourLabelBox = Value
      End Set
    End Property

 
    Public Property LabelOffset3D() As Integer
      Get
        Return _labelOffset3D
      End Get
      Set(Value As Integer)
        _labelOffset3D = Value
      End Set
    End Property

    ''' <summary>
    ''' Default indexer, so settings(contour, slot) reads a visibility. Storage is a Byte, where any
    ''' nonzero value means shown. Writing raises the label flag even when the value is the same.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Default Public Property LabelShow(index As Integer, n As Integer) As Boolean
      Get
        If index < 0 OrElse index >= _labelShow.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelShow.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        ' Index bounds come from the live array, which SetColorMapContourLevels may have resized
        ' away from DefaultContours.
        Return _labelShow(n, index) <> 0
      End Get
      Set(value As Boolean)
        If index < 0 OrElse index >= _labelShow.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelShow.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        _labelShow(n, index) = CByte(IIf(value, 1, 0))
        _recalculateLabels = True
      End Set
    End Property

    ''' <summary>
    ''' When labels are switched off, the getter returns Nothing, and XmlSerializer then writes no
    ''' element. On load, an absent element leaves the constructor defaults in place. Unlike the
    ''' indexer, the setter replaces the whole array, with whatever shape the string describes.
    ''' </summary>
    <Xml.Serialization.XmlElement("LabelShow")>
    Public Property XMLLabelShow As String
      Get
        If _blnShowContourLabel = False Then Return Nothing
        Return SVCommon.Utilities.Conversion.Array2DToString(_labelShow, -1)
      End Get
      Set(value As String)
        _labelShow = SVCommon.Utilities.Conversion.StringToArray2D_Byte(value)
        _recalculateLabels = True
      End Set
    End Property

    Public Property LabelPosition(index As Integer, n As Integer) As Single
      Get
        If index < 0 OrElse index >= _labelPosition.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelPosition.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        Return _labelPosition(n, index)
      End Get
      Set(Value As Single)
        If index < 0 OrElse index >= _labelPosition.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelPosition.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        _labelPosition(n, index) = Value
        _recalculateLabels = True
      End Set
    End Property

    ''' <summary>
    ''' Same pattern as XMLLabelShow. Positions are written only while labels are shown.
    ''' </summary>
    <Xml.Serialization.XmlElement("LabelPosition")>
    Public Property XMLLabelPosition As String
      Get
        If _blnShowContourLabel = False Then Return Nothing
        Return SVCommon.Utilities.Conversion.Array2DToString(_labelPosition, -1)
      End Get
      Set(value As String)
        _labelPosition = SVCommon.Utilities.Conversion.StringToArray2D_Single(value)
        _recalculateLabels = True
      End Set
    End Property

    ''' <summary>
    ''' Region and origin writes do not touch _recalculateLabels, unlike visibility and position
    ''' writes.
    ''' </summary>
    Public Property LabelRegion(index As Integer, n As Integer) As Integer
      Get
        If index < 0 OrElse index >= _labelRegion.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelRegion.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        Return _labelRegion(n, index)
      End Get
      Set(Value As Integer)
        If index < 0 OrElse index >= _labelRegion.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelRegion.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        _labelRegion(n, index) = Value
      End Set
    End Property

    Public Property LabelOriginX(index As Integer, n As Integer) As Single
      Get
        If index < 0 OrElse index >= _labelOriginX.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelOriginX.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        Return _labelOriginX(n, index)
      End Get
      Set(Value As Single)
        If index < 0 OrElse index >= _labelOriginX.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelOriginX.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        _labelOriginX(n, index) = Value
      End Set
    End Property

    Public Property LabelOriginY(index As Integer, n As Integer) As Single
      Get
        If index < 0 OrElse index >= _labelOriginY.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelOriginY.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        Return _labelOriginY(n, index)
      End Get
      Set(Value As Single)
        If index < 0 OrElse index >= _labelOriginY.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelOriginY.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        _labelOriginY(n, index) = Value
      End Set
    End Property

    Public Property LabelOriginZ(index As Integer, n As Integer) As Single
      Get
        If index < 0 OrElse index >= _labelOriginZ.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelOriginZ.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        Return _labelOriginZ(n, index)
      End Get
      Set(Value As Single)
        If index < 0 OrElse index >= _labelOriginZ.GetLength(1) Then
          Throw New IndexOutOfRangeException("Invalid label index " & index)
        End If
        If n < 0 OrElse n >= _labelOriginZ.GetLength(0) Then
          Throw New IndexOutOfRangeException("Invalid label number " & n)
        End If
        _labelOriginZ(n, index) = Value
      End Set
    End Property

#End Region

#Region " Color and Levels Highs and Lows "

    ''' <summary>
    ''' Keeps every per-contour label array as wide as the new level list. ReDim Preserve may change
    ''' only the last dimension, so the slot dimension stays at 3. A wider list gets default labels
    ''' for the added contours. A narrower one drops trailing columns. levels must not be Nothing.
    ''' </summary>
    Protected Sub SetColorMapContourLevels(levels As Double())
      If _labelShow.GetLength(1) <> levels.Length Then
        Dim nOld As Integer = _labelShow.GetLength(1)
        ReDim Preserve _labelShow(2, levels.Length - 1)
        ReDim Preserve _labelPosition(2, levels.Length - 1)
        If nOld < levels.Length Then
          'By default label will be created for n times
          For ii As Integer = nOld To levels.Length - 1
            SetDefaultLabel(ii)
          Next
        End If
      End If

      ' Checked separately from _labelShow, because XMLLabelShow can replace that array without
      ' touching these five.
      If _labelOverlapped.GetLength(1) <> levels.Length Then
        ReDim Preserve _labelOverlapped(2, levels.Length - 1)
        ReDim Preserve _labelRegion(2, levels.Length - 1)
        ReDim Preserve _labelOriginX(2, levels.Length - 1)
        ReDim Preserve _labelOriginY(2, levels.Length - 1)
        ReDim Preserve _labelOriginZ(2, levels.Length - 1)
      End If

      ' The caller's array is kept by reference, not copied. Changing its contents afterwards
      ' bypasses the color map update and the dirty flags.
      _contourLevels = levels

      ApplyContourLevelsToColorMap()
    End Sub

    ''' <summary>
    ''' Banded mode hands the contour levels to the map as they are. Otherwise a finer list is built
    ''' with evenly spaced values between neighbours. In both branches the map's thresholds and
    ''' levels are replaced, and both flags raised, only when the length or some element differs.
    ''' </summary>
    Private Sub ApplyContourLevelsToColorMap()
      If _useColorbands = True Then
        Dim recalcLabels As Boolean = (_contourLevels.Length <> _theColorMap.ColorLevels.Length)
        If recalcLabels = False Then
          For idx As Integer = 0 To _contourLevels.Length - 1
            If _contourLevels(idx) <> _theColorMap.ColorLevels(idx) Then
              recalcLabels = True
              Exit For
            End If
          Next
        End If
        If recalcLabels = True Then
          _theColorMap.threshold1 = threshold1
          _theColorMap.threshold2 = threshold2
          _theColorMap.threshold3 = threshold3
          _theColorMap.ColorLevels = _contourLevels
          _recalculate = True
          _recalculateLabels = True
        End If
      Else
        ' The list size comes from the color map's default indexer for this level count. The step
        ' spreads the extra entries over the L - 1 gaps. With L = 10 and a size of 19, step1 = 1 +
        ' 9 \ 9 = 2.
        Dim theNewlist(_theColorMap(_contourLevels.Length) - 1) As Double
        ' Needs at least two levels, since L - 1 is the integer divisor.
        Dim step1 As Integer = 1 + ((theNewlist.Length - _contourLevels.Length) \ (_contourLevels.Length - 1))
        For I As Integer = 0 To _contourLevels.Length - 1
          ' Each original level lands every step1 entries. Between levels 0 and 10 with step1 = 2,
          ' index 1 receives 0 + 1 * 10 / 2 = 5.
          theNewlist(I * step1) = _contourLevels(I)
          ' Stops after placing the last level, because the interpolation below reads
          ' _contourLevels(I + 1).
          If I >= _contourLevels.Length - 1 Then Exit For
          For J As Integer = 1 To step1 - 1
            theNewlist(I * step1 + J) = _contourLevels(I) + J * (_contourLevels(I + 1) - _contourLevels(I)) / step1
          Next
        Next
        Dim recalcLabels As Boolean = (theNewlist.Length <> _theColorMap.ColorLevels.Length)
        If recalcLabels = False Then
          For idx As Integer = 0 To theNewlist.Length - 1
            If theNewlist(idx) <> _theColorMap.ColorLevels(idx) Then
              recalcLabels = True
              Exit For
            End If
          Next
        End If
        If recalcLabels = True Then
          _theColorMap.threshold1 = threshold1
          _theColorMap.threshold2 = threshold2
          _theColorMap.threshold3 = threshold3
          _theColorMap.ColorLevels = theNewlist
          _recalculate = True
          _recalculateLabels = True
        End If
      End If
    End Sub


    ''' <summary>
    ''' Excluded from XML. Assigning runs the full resize-and-apply path, not a plain field store.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Overridable Property ContourLevels() As Double()
      Get
        Return _contourLevels
      End Get
      Set(value As Double())
        SetColorMapContourLevels(value)
      End Set
    End Property

    ''' <summary>
    ''' Asks loose_label for rounded bounds, step and decimal count, then builds evenly spaced
    ''' levels from min to max. Invalid or reversed input returns without touching the ByRef
    ''' outputs.
    ''' </summary>
    Protected Sub MakeNiceContourSettings(minValue As Double, maxValue As Double, numContourLevels As Integer, ByRef contourLevels As Double(), ByRef numDigits As Integer)
      If minValue > maxValue Then Return
      ' The bounds are half of Double.MaxValue, which keeps max - min finite.
      If minValue < -8.988465674311579E+307 Then Return
      If minValue > 8.988465674311579E+307 Then Return
      If maxValue < -8.988465674311579E+307 Then Return
      If maxValue > 8.988465674311579E+307 Then Return
      Dim min As Double
      Dim max As Double
      Dim step1 As Double
      Dim numDec As Integer
      SYMENIAUtilities.Algorithms.loose_label(minValue, maxValue, numContourLevels, min, max, step1, numDec, False)
      ' CInt rounds to the nearest count. For example, min 0, max 100 and step 20 give 6 levels.
      Dim nnn As Integer = CInt((max - min) / step1 + 1)
      ReDim contourLevels(nnn - 1)
      For n As Integer = 0 To nnn - 1
        ' Levels come from dividing the span by nnn - 1 rather than adding the step repeatedly,
        ' and are rounded to 6 significant digits. For 0..100 with 6 levels: 0, 20, 40, 60, 80,
        ' 100.
        contourLevels(n) = SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(min + n * (max - min) / (nnn - 1), 6)
      Next
      numDigits = numDec
    End Sub

    ''' <summary>
    ''' Same rounding as the other overload, but it returns only the bounds and the level count,
    ''' with no level array.
    ''' </summary>
    Protected Sub MakeNiceContourSettings(minValue As Double, maxValue As Double, numContourLevels As Integer, ByRef gmin As Double, ByRef gmax As Double, ByRef lvl As Integer, ByRef numDigits As Integer)
      If minValue > maxValue Then Return
      If minValue < -8.988465674311579E+307 Then Return
      If minValue > 8.988465674311579E+307 Then Return
      If maxValue < -8.988465674311579E+307 Then Return
      If maxValue > 8.988465674311579E+307 Then Return
      Dim increm As Double
      Dim numDec As Integer
      SYMENIAUtilities.Algorithms.loose_label(minValue, maxValue, numContourLevels, gmin, gmax, increm, numDec, False)
      lvl = CInt((gmax - gmin) / increm + 1)
      numDigits = numDec
    End Sub


    ''' <summary>
    ''' Stores the table by reference, resets the map to a single range built from it, and
    ''' invalidates both geometry and labels. The solid variant differs only in the False flag
    ''' passed to AddPivotPointColorMap.
    ''' </summary>
    Public Sub SetCustomBlendedColorPivot(data As Byte(,))
      _customColorPivot = data
      _theColorMap.NumRanges = 1
      _theColorMap.AddPivotPointColorMap(0, _customColorPivot, True)
      _recalculate = True
      _recalculateLabels = True
    End Sub

    Public Sub SetCustomSolidColorPivot(data As Byte(,))
      _customColorPivot = data
      _theColorMap.NumRanges = 1
      _theColorMap.AddPivotPointColorMap(0, _customColorPivot, False)
      _recalculate = True
      _recalculateLabels = True
    End Sub

    ''' <summary>
    ''' Assigning always uses the blended variant. Code that needs solid pivots must call
    ''' SetCustomSolidColorPivot.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property CustomColorPivot() As Byte(,)
      Get
        Return _customColorPivot
      End Get
      Set(Value As Byte(,))
        SetCustomBlendedColorPivot(Value)
      End Set
    End Property

    ''' <summary>
    ''' The setter only stores the array. It does not rebuild the color map or raise the flags, so
    ''' the map keeps its current pivots until a SetCustom...ColorPivot call applies the table.
    ''' </summary>
    <Xml.Serialization.XmlElement("ColorPivot_List")>
    Public Property XMLCustomColorPivot() As String
      Get
        Return SVCommon.Utilities.Conversion.Array2DToString(_customColorPivot, -1)
      End Get
      Set(Value As String)
        _customColorPivot = SVCommon.Utilities.Conversion.StringToArray2D_Byte(Value)
      End Set
    End Property

#End Region

#Region " Override Contour Line Color "

    Public Property OverrideContourLineColor() As Boolean
      Get
        Return _overrideContourLineColor
      End Get
      Set(Value As Boolean)
        _overrideContourLineColor = Value
      End Set
    End Property

    Public Property OverrideContourNumber() As Integer
      Get
        Return _overrideContourNumber
      End Get
      Set(Value As Integer)
        _overrideContourNumber = Value
      End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property OverrideColor() As Color
      Get
        Return _overrideColor
      End Get
      Set(Value As Color)
        _overrideColor = Value
      End Set
    End Property

    ''' <summary>
    ''' OverrideColor is excluded from XML. The color travels as a string through the helper
    ''' instead.
    ''' </summary>
    <Xml.Serialization.XmlElement("OverrideColor")>
    Public Property XmlOverrideColor() As String
      Get
        Return SVSXMLHelper.SerializeColor(_overrideColor)
      End Get
      Set(Value As String)
        _overrideColor = SVSXMLHelper.DeserializeColor(Value)
      End Set
    End Property

#End Region

#Region " Support "

    ''' <summary>
    ''' Copies template options through the public setters, so the band and bounding-color changes
    ''' raise the dirty flags only when a value actually differs. The band setter also re-applies
    ''' levels. Direction and scheme are compared first, so an unchanged template leaves the flags
    ''' alone.
    ''' </summary>
    Public Sub SynchronizeFromTemplate(contourTemplate As SYMENIA.View.ContourTemplate)
      Dim cm As SYMENIAUtilities.SYMENIAColorMap = GetColorMap()
      Me.RainbowShow = contourTemplate.RainbowLines
      Me.UseColorBands = contourTemplate.UseColorBands
      Me.CustomMaxBoundingColor = contourTemplate.UseMaximumOutOfRangeColor
      Me.CustomMinBoundingColor = contourTemplate.UseMinimumOutOfRangeColor
      If cm.ReverseColorMap <> contourTemplate.ReverseColorMap Then
        cm.ReverseColorMap = contourTemplate.ReverseColorMap
        NeedToRecalculate = True
      End If
      If cm.ColorScheme <> contourTemplate.ColorScheme Then
        cm.ColorScheme = contourTemplate.ColorScheme
        NeedToRecalculate = True
      End If

      ' Clears only the local reference. The instance keeps its color map.
      cm = Nothing

    End Sub

#End Region


  End Class

End Namespace
