' Keeps contour settings for each surface of an elevation view: a default max/min, a row of
' elevation contour levels and a digit count, plus a parallel row set for the thickness between a
' surface and the one before it. Initialize scans each surface's data for its range, builds evenly
' spaced levels through CalculateContourData, then pushes the selected row to the inherited color
' map. SurfaceID and ShowThickness choose which row ContourLevels, ContourDigits and the color map
' reflect. Level rows share one width, and unused trailing slots hold NaN. The XML properties
' store the arrays as strings, and legacy max/min plus level-count pairs become level rows once
' both halves of a pair have been read.
Imports SYMENIA.SYMENIABaseClass
Imports SYMENIA.CalroTec.Algorithms.Miscellaneous
Imports SYMENIA.CalroTec.Utilities.Conversion
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.View

Namespace SVSFEModels
  <Serializable()> Partial Public Class ElevationContourSettings
    Inherits SYMENIAContourSettings

    ''' <summary>
    ''' Chooses whether the thickness rows or the elevation rows drive ContourLevels, ContourDigits
    ''' and the color map.
    ''' </summary>
    Private _blnShowThickness As Boolean = False
    ''' <summary>
    ''' One-based surface index, while the arrays are zero-based, so every lookup uses _surfaceID -
    ''' 1.
    ''' </summary>
    Private _surfaceID As Integer = 1
    ' For the following arrays:
    '   1st index: for each surface
    '   2nd index for both _defaultMaxMin and _contourLevelValues: 0 is max, 1 is min
    '   2nd index for _thicknessLevelValues: the thickness between two surface
    Private _defaultMaxMin(,) As Double
    ''' <summary>
    ''' All rows share one width. Initialize starts it at 10, and ApplyLevelValueCount can grow or
    ''' shrink it. Slots past a row's last level are NaN.
    ''' </summary>
    Private _contourLevelValues(,) As Double
    ''' <summary>
    ''' Set to -1 by Initialize until CalculateContourData stores the digit count for that surface.
    ''' </summary>
    Private _contourDigits() As Integer

    ''' <summary>
    ''' Row n holds levels for the thickness from surface n-1 to surface n. Row 0 has no surface
    ''' before it, so Initialize gives it the range 0 to 0.
    ''' </summary>
    Private _thicknessLevelValues(,) As Double
    Private _thicknessDigits() As Integer

    ' These are for reading in legacy project files:
    Private _oldContourMaxMin(,) As Double = Nothing
    ''' <summary>
    ''' Each legacy max/min array waits here until its matching level-count array is also read, and
    ''' then ApplyLegacyData turns the pair into level rows.
    ''' </summary>
    Private _oldContourNumLevels() As Integer = Nothing
    Private _oldThicknessContourMaxMin(,) As Double = Nothing
    Private _oldThicknessContourNumLevels() As Integer = Nothing

    ''' <summary>
    ''' True when no default range has been loaded or saved, or when the number of elevation rows
    ''' differs from the current surface count.
    ''' </summary>
    Public Function InitializeNeeded(surfaceCount As Integer) As Boolean
      If String.IsNullOrEmpty(XMLDefaultMaxMin) Then Return True
      If _contourLevelValues.GetLength(0) <> surfaceCount Then Return True
      Return False
    End Function

    ''' <summary>
    ''' Rebuilds every array from scratch for the given surfaces, so any loaded or edited levels are
    ''' discarded. With an empty list the arrays become empty and the color map is not touched.
    ''' </summary>
    Public Sub Initialize(nofRegions As Integer, surfaceList As List(Of OneSurface), contourTemplate As ContourTemplate)
      Dim nofSurfs = surfaceList.Count
      ' Stores the last zero-based surface index, which sets the first dimension of every array
      ' below.
      XMLm = nofSurfs - 1

      ReDim _defaultMaxMin(XMLm, 1)
      ReDim _contourLevelValues(XMLm, 9)
      ReDim _contourDigits(XMLm)

      ReDim _thicknessLevelValues(XMLm, 9)
      ReDim _thicknessDigits(XMLm)

      Dim numCols As Integer, numRows As Integer
      Dim n As Integer, i As Integer, j As Integer
      Dim zVal As GeneralDEF.GRID_Z
      Dim defMaxMin As Double
      Dim aSurface As OneSurface

      ' Totally reinitialize the _defaultMaxMin

      ' Initialize to max/min values of the data:
      For n = 0 To XMLm
        ' Sentinels: max starts at the most negative Single and min at the largest, so the first
        ' set grid point replaces both. A data surface with no set points keeps these values, and
        ' the range filter below skips them.
        _defaultMaxMin(n, 0) = Single.MinValue
        _defaultMaxMin(n, 1) = Single.MaxValue
        ' Totally reinitialize the rest of the _contourLevelValues
        For i = 0 To _contourLevelValues.GetLength(1) - 1
          _contourLevelValues(n, i) = 0
        Next i
        _contourDigits(n) = -1
        For i = 0 To _thicknessLevelValues.GetLength(1) - 1
          _thicknessLevelValues(n, i) = 0
        Next i
        _thicknessDigits(n) = -1
      Next n
      For n = 0 To XMLm
        aSurface = surfaceList(n)
        ' Grid heights are read row by row at index j * numCols + i, and only points with isSet =
        ' 1 count toward the range.
        If aSurface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
          numCols = aSurface.GridXs.Count
          numRows = aSurface.GridYs.Count
          '
          ' Get the maximum and minimum constant values
          '
          For i = 0 To numCols - 1
            For j = 0 To numRows - 1
              zVal = aSurface.GridZs(j * numCols + i)
              If zVal.isSet = 1 Then
                If zVal.Z > _defaultMaxMin(n, 0) Then
                  _defaultMaxMin(n, 0) = zVal.Z
                End If
                If zVal.Z < _defaultMaxMin(n, 1) Then
                  _defaultMaxMin(n, 1) = zVal.Z
                End If
              End If
            Next j
          Next i
        ElseIf aSurface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
          ' this is a constant surface
          If (Not Double.IsNaN(aSurface.SurfaceConstant)) AndAlso (Not Double.IsInfinity(aSurface.SurfaceConstant)) AndAlso aSurface.SurfaceConstant > -Double.MaxValue / 2.0# AndAlso aSurface.SurfaceConstant < Double.MaxValue / 2.0# Then
            ' A usable constant collapses the surface's range to that one value.
            _defaultMaxMin(n, 0) = aSurface.SurfaceConstant
            _defaultMaxMin(n, 1) = aSurface.SurfaceConstant
          Else
            ' A NaN, infinite or out-of-range constant takes the range of the previous surface, or
            ' 0 to 0 for the first surface.
            If n > 0 Then
              _defaultMaxMin(n, 0) = _defaultMaxMin(n - 1, 0)
              _defaultMaxMin(n, 1) = _defaultMaxMin(n - 1, 1)
            Else
              _defaultMaxMin(n, 0) = 0.0#
              _defaultMaxMin(n, 1) = 0.0#
            End If
          End If
        ElseIf aSurface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
          ' A mesh surface uses the z extent of its nodes' bounding box, narrowed to Single.
          Dim bbox As New BoundingBox3d(DirectCast(aSurface.MeshNodes, IList(Of Vector3d)))
          _defaultMaxMin(n, 0) = CSng(bbox.MaxZ)
          _defaultMaxMin(n, 1) = CSng(bbox.MinZ)
        End If
      Next n
      ' Global range over all surfaces, ignoring values beyond half the Single range, which drops
      ' untouched sentinels. Example: ranges (10, 2) and (25, 5) give gmaxV 25 and gminV 2.
      Dim gminV As Double = Single.MaxValue, gmaxV As Double = -Single.MaxValue
      For n = 0 To XMLm
        defMaxMin = _defaultMaxMin(n, 0)
        If defMaxMin > -Single.MaxValue / 2 AndAlso defMaxMin < Single.MaxValue / 2 AndAlso defMaxMin > gmaxV Then gmaxV = defMaxMin
        defMaxMin = _defaultMaxMin(n, 1)
        If defMaxMin > -Single.MaxValue / 2 AndAlso defMaxMin < Single.MaxValue / 2 AndAlso defMaxMin < gminV Then gminV = defMaxMin
        ' The first surface has no surface below it, so its thickness maximum is 0.
        If n = 0 Then
          _thicknessLevelValues(n, 0) = 0.0#
        Else
          ' The thickness span runs from the previous surface's minimum to this surface's maximum.
          ' With the example above, row 1 gets 25 - 2 = 23.
          _thicknessLevelValues(n, 0) = _defaultMaxMin(n, 0) - _defaultMaxMin(n - 1, 1)
        End If
        _thicknessLevelValues(n, 1) = 0.0#
        ' Slots 0 and 1 only carry the max and min into the call, which then overwrites the whole
        ' row with the computed levels.
        CalculateContourData(n + 1, True, _thicknessLevelValues(n, 1), _thicknessLevelValues(n, 0), 10)
      Next n
      ' Keeps the span above zero when every surface has one identical value, for example all
      ' constant 5.
      If gmaxV = gminV Then gmaxV = gminV + 0.001F
      For n = 0 To XMLm
        ' Every elevation row uses the same global range, so contour values line up across
        ' surfaces.
        CalculateContourData(n + 1, False, gminV, gmaxV, 10)
      Next n

      ' Keeps the selection within 1..nofSurfs, because the surface count may have changed since
      ' the ID was saved or set.
      If _surfaceID < 1 Then _surfaceID = 1
      If _surfaceID > nofSurfs Then _surfaceID = nofSurfs

      If nofSurfs > 0 Then
        ' The reverse flag is copied before the levels are pushed and the template is
        ' synchronized.
        GetColorMap.ReverseColorMap = contourTemplate.ReverseColorMap

        SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
        SynchronizeFromTemplate(contourTemplate)
      End If

    End Sub

    ''' <summary>
    ''' Takes a one-based surfaceID. Uses the min, max, level count and digits that
    ''' MakeNiceContourSettings leaves in its variables. ApplyLevelValueCount must run before
    ''' UpdateContourValues so the shared row width can hold lvl values.
    ''' </summary>
    Public Sub CalculateContourData(ByVal surfaceID As Integer, ByVal showThickness As Boolean, ByVal min As Double, ByVal max As Double, ByVal lvl As Integer)
      Dim minVal As Double = min, maxVal As Double = max, numDigits As Integer = -1
      MakeNiceContourSettings(minVal, maxVal, lvl, minVal, maxVal, lvl, numDigits)
      ApplyLevelValueCount(surfaceID, showThickness, lvl)
      UpdateContourValues(surfaceID, showThickness, minVal, maxVal, lvl)
      If showThickness Then
        _thicknessDigits(surfaceID - 1) = numDigits
      Else
        _contourDigits(surfaceID - 1) = numDigits
      End If
    End Sub

    ''' <summary>
    ''' Builds a new instance and fills it through MemberCopy, so the copy gets its own arrays.
    ''' </summary>
    Public Overrides Function Clone() As Object
      Dim newES As New ElevationContourSettings
      newES.MemberCopy(Me)
      Return newES
    End Function

    ''' <summary>
    ''' obj must be an ElevationContourSettings, or DirectCast throws. Each array is rebuilt element
    ''' by element with the source's dimensions, so the two instances never share storage. A source
    ''' array that is Nothing leaves Nothing. Legacy fields are not copied.
    ''' </summary>
    Public Overrides Sub MemberCopy(ByVal obj As Object)
      If Not (ReferenceEquals(Me, obj)) Then
        MyBase.MemberCopy(obj)

        Dim objES As ElevationContourSettings = DirectCast(obj, ElevationContourSettings)
        _blnShowThickness = objES._blnShowThickness
        _surfaceID = objES._surfaceID

        _defaultMaxMin = Nothing
        If objES._defaultMaxMin IsNot Nothing Then
          ReDim _defaultMaxMin(objES._defaultMaxMin.GetLength(0) - 1, objES._defaultMaxMin.GetLength(1) - 1)
          For i As Integer = 0 To objES._defaultMaxMin.GetLength(0) - 1
            For j As Integer = 0 To objES._defaultMaxMin.GetLength(1) - 1
              _defaultMaxMin(i, j) = objES._defaultMaxMin(i, j)
            Next j
          Next i
        End If

        _contourLevelValues = Nothing
        If objES._contourLevelValues IsNot Nothing Then
          ReDim _contourLevelValues(objES._contourLevelValues.GetLength(0) - 1, objES._contourLevelValues.GetLength(1) - 1)
          For i As Integer = 0 To objES._contourLevelValues.GetLength(0) - 1
            For j As Integer = 0 To objES._contourLevelValues.GetLength(1) - 1
              _contourLevelValues(i, j) = objES._contourLevelValues(i, j)
            Next j
          Next i
        End If

        _thicknessLevelValues = Nothing
        If objES._thicknessLevelValues IsNot Nothing Then
          ReDim _thicknessLevelValues(objES._thicknessLevelValues.GetLength(0) - 1, objES._thicknessLevelValues.GetLength(1) - 1)
          For i As Integer = 0 To objES._thicknessLevelValues.GetLength(0) - 1
            For j As Integer = 0 To objES._thicknessLevelValues.GetLength(1) - 1
              _thicknessLevelValues(i, j) = objES._thicknessLevelValues(i, j)
            Next j
          Next i
        End If

        _contourDigits = Nothing
        If objES._contourDigits IsNot Nothing Then
          ReDim _contourDigits(objES._contourDigits.Length - 1)
          For i As Integer = 0 To objES._contourDigits.Length - 1
            _contourDigits(i) = objES._contourDigits(i)
          Next i
        End If

        _thicknessDigits = Nothing
        If objES._thicknessDigits IsNot Nothing Then
          ReDim _thicknessDigits(objES._thicknessDigits.Length - 1)
          For i As Integer = 0 To objES._thicknessDigits.Length - 1
            _thicknessDigits(i) = objES._thicknessDigits(i)
          Next i
        End If

        ' Copies the last surface index so the copy keeps the same surface count as the source.
        XMLm = objES.XMLm
      End If
    End Sub

    ''' <summary>
    ''' Stores the value, then, if the active row set exists, resets an out-of-range ID to 1 and
    ''' refreshes the color map levels and digits. Example: with 3 surfaces, setting 5 leaves
    ''' SurfaceID at 1.
    ''' </summary>
    Public Property SurfaceID() As Integer
      Get
        Return _surfaceID
      End Get
      Set(ByVal value As Integer)
        _surfaceID = value
        If _blnShowThickness Then
          If _thicknessLevelValues IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > _thicknessLevelValues.GetLength(0)) Then _surfaceID = 1
            SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
          End If

          If _thicknessDigits IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > UBound(_thicknessDigits) + 1) Then _surfaceID = 1
            GetColorMap.Digits = _thicknessDigits(SurfaceID - 1)
          End If
        Else
          If _contourLevelValues IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > _contourLevelValues.GetLength(0)) Then _surfaceID = 1
            SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
          End If

          If _contourDigits IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > UBound(_contourDigits) + 1) Then _surfaceID = 1
            GetColorMap.Digits = _contourDigits(SurfaceID - 1)
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' Switching modes refreshes the color map from the other row set and resets the surface ID to
    ''' 1 if it does not fit that set.
    ''' </summary>
    Public Property ShowThickness() As Boolean
      Get
        Return _blnShowThickness
      End Get
      Set(ByVal value As Boolean)
        _blnShowThickness = value
        If _blnShowThickness Then
          If _thicknessLevelValues IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > _thicknessLevelValues.GetLength(0)) Then _surfaceID = 1
            SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
          End If

          If _thicknessDigits IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > UBound(_thicknessDigits) + 1) Then _surfaceID = 1
            GetColorMap.Digits = _thicknessDigits(SurfaceID - 1)
          End If
        Else
          If _contourLevelValues IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > _contourLevelValues.GetLength(0)) Then _surfaceID = 1
            SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
          End If

          If _contourDigits IsNot Nothing Then
            If (_surfaceID < 1) OrElse (_surfaceID > UBound(_contourDigits) + 1) Then _surfaceID = 1
            GetColorMap.Digits = _contourDigits(SurfaceID - 1)
          End If
        End If
      End Set
    End Property

    ''' <summary>
    ''' Returns a fresh array holding the row's first GetActualLevelValueCount values, so trailing
    ''' NaN slots are left out.
    ''' </summary>
    Private Function GetContourLevels(ByVal surfaceID As Integer, showThickness As Boolean) As Double()
      Dim levels(GetActualLevelValueCount(surfaceID, showThickness) - 1) As Double
      For i1 As Integer = 0 To levels.Length - 1
        If showThickness Then
          levels(i1) = _thicknessLevelValues(surfaceID - 1, i1)
        Else
          levels(i1) = _contourLevelValues(surfaceID - 1, i1)
        End If
      Next i1
      Return levels
    End Function

    ''' <summary>
    ''' Each level goes through Single and is rounded to 6 significant digits. SurfaceID and
    ''' ShowThickness are set first so the ContourLevels setter writes into the newly selected row.
    ''' </summary>
    Public Sub SetSurfaceIDShowThicknessAndContourLevels(ByVal newSurfaceID As Integer, newShowThickness As Boolean, ByVal contourLevels As List(Of Double))
      Dim levels(contourLevels.Count - 1) As Double
      For i As Integer = 0 To levels.Length - 1
        levels(i) = RoundSignificantDigits(CSng(contourLevels(i)), 6)
      Next
      SurfaceID = newSurfaceID
      ShowThickness = newShowThickness
      Me.ContourLevels = levels
    End Sub

    ''' <summary>
    ''' Same row selection as GetContourLevels, but each value is rounded to 6 significant digits as
    ''' it is added.
    ''' </summary>
    Public Function GetContourLevelsAsList(ByVal surfaceID As Integer, showThickness As Boolean) As List(Of Double)
      Dim lvlCount As Integer = GetActualLevelValueCount(surfaceID, showThickness)
      Dim list As New List(Of Double)(lvlCount - 1)
      For i As Integer = 0 To lvlCount - 1
        If showThickness Then
          list.Add(RoundSignificantDigits(_thicknessLevelValues(surfaceID - 1, i), 6))
        Else
          list.Add(RoundSignificantDigits(_contourLevelValues(surfaceID - 1, i), 6))
        End If
      Next
      Return list
    End Function

    ''' <summary>
    ''' The getter reads the row chosen by SurfaceID and ShowThickness.
    ''' </summary>
    <XmlIgnore()> Public Overrides Property ContourLevels() As Double()
      Get
        Return GetContourLevels(SurfaceID, ShowThickness)
      End Get
      Set(ByVal value As Double())
        ' The setter resizes the shared width before writing. Example: width 10, the widest other
        ' row has 7 levels, 5 values are set: the width becomes 7 and this row holds 5 values and
        ' then 2 NaN slots.
        ApplyLevelValueCount(SurfaceID, ShowThickness, value.Length)
        For i As Integer = 0 To value.Length - 1
          If ShowThickness Then
            _thicknessLevelValues(SurfaceID - 1, i) = value(i)
          Else
            _contourLevelValues(SurfaceID - 1, i) = value(i)
          End If
        Next

        If ShowThickness Then
          For i As Integer = value.Length To _thicknessLevelValues.GetLength(1) - 1
            _thicknessLevelValues(SurfaceID - 1, i) = Double.NaN
          Next
        Else
          For i As Integer = value.Length To _contourLevelValues.GetLength(1) - 1
            _contourLevelValues(SurfaceID - 1, i) = Double.NaN
          Next
        End If

        ' The base setter receives the unpadded array.
        MyBase.ContourLevels = value
      End Set
    End Property

    ''' <summary>
    ''' Per-row digit count, falling back to the color map's digits when the active array is
    ''' Nothing. The setter always updates the color map as well.
    ''' </summary>
    <XmlIgnore()> Public Property ContourDigits() As Integer
      Get
        If _blnShowThickness Then
          If _thicknessDigits IsNot Nothing Then Return _thicknessDigits(SurfaceID - 1)
        Else
          If _contourDigits IsNot Nothing Then Return _contourDigits(SurfaceID - 1)
        End If
        Return GetColorMap.Digits
      End Get
      Set(ByVal value As Integer)
        If _blnShowThickness Then
          If _thicknessDigits IsNot Nothing Then _thicknessDigits(SurfaceID - 1) = value
        Else
          If _contourDigits IsNot Nothing Then _contourDigits(SurfaceID - 1) = value
        End If
        GetColorMap.Digits = value
      End Set
    End Property

    ''' <summary>
    ''' Returns max at index 0 and min at index 1. In thickness mode it gives 0 to 0 for the first
    ''' surface, and for later ones this surface's max minus the previous surface's min down to 0,
    ''' matching Initialize.
    ''' </summary>
    Public ReadOnly Property GetDefaultMaxMin() As Double()
      Get
        Dim maxMin(1) As Double
        If _blnShowThickness AndAlso SurfaceID = 1 Then
          maxMin(0) = 0.0#
          maxMin(1) = 0.0#
        ElseIf _blnShowThickness Then
          maxMin(0) = _defaultMaxMin(SurfaceID - 1, 0) - _defaultMaxMin(SurfaceID - 2, 1)
          maxMin(1) = 0.0#
        Else
          maxMin(0) = _defaultMaxMin(SurfaceID - 1, 0)
          maxMin(1) = _defaultMaxMin(SurfaceID - 1, 1)
        End If
        Return maxMin
      End Get
    End Property

    ''' <summary>
    ''' Serialized as a string. InitializeNeeded treats an empty value as not yet initialized.
    ''' </summary>
    <XmlElement("Default_MaxMin_List")> Public Property XMLDefaultMaxMin() As String
      Get
        Return Array2DToString(_defaultMaxMin, -1)
      End Get
      Set(ByVal value As String)
        _defaultMaxMin = StringToArray2D_Double(value)
      End Set
    End Property

    ''' <summary>
    ''' The getter returns Nothing, so this legacy element is read on load but is not written back.
    ''' The setter stores half of a pair and calls ApplyLegacyData, which waits until the other half
    ''' has arrived, so element order does not matter.
    ''' </summary>
    <XmlElement("Level_Value_List")> Public Property XMLLevelMaxMin() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        _oldContourMaxMin = StringToArray2D_Double(value)
        ApplyLegacyData()
      End Set
    End Property

    <XmlElement("Level_Values_List")> Public Property XMLLevelValues() As String
      Get
        Return Array2DToString(_contourLevelValues, -1)
      End Get
      Set(ByVal value As String)
        ' The color map is refreshed only when elevation levels are the active set.
        _contourLevelValues = StringToArray2D_Double(value)
        If (_blnShowThickness = False) AndAlso (_contourLevelValues IsNot Nothing) Then
          SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Legacy per-surface level count, paired with the legacy max/min list.
    ''' </summary>
    <XmlElement("Num_Levels_List")> Public Property XMLNumLevels() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        _oldContourNumLevels = StringToArray1D_Integer(value)
        ApplyLegacyData()
      End Set
    End Property

    <XmlElement("Num_Digits_List")> Public Property XMLDigits() As String
      Get
        Return Array1DToString(_contourDigits, -1)
      End Get
      Set(ByVal value As String)
        ' The array is replaced as read, with no check against the surface count.
        _contourDigits = StringToArray1D_Integer(value)
      End Set
    End Property

    <XmlElement("Level_Thickness_List")> Public Property XMLLevelThicknessMaxMin() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        ' Legacy thickness max/min, converted once the thickness level counts are also present.
        _oldThicknessContourMaxMin = StringToArray2D_Double(value)
        ApplyLegacyData()
      End Set
    End Property

    <XmlElement("Level_Thickness_Values_List")> Public Property XMLLevelThicknessValues() As String
      Get
        Return Array2DToString(_thicknessLevelValues, -1)
      End Get
      Set(ByVal value As String)
        ' The color map is refreshed only when thickness levels are the active set.
        _thicknessLevelValues = StringToArray2D_Double(value)
        If (_blnShowThickness) AndAlso (_thicknessLevelValues IsNot Nothing) Then
          SetColorMapContourLevelsHelper(SurfaceID, _blnShowThickness)
        End If
      End Set
    End Property

    <XmlElement("Num_Level_Thicknesses_List")> Public Property XMLNumThicknessLevels() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        ' Legacy thickness level counts, the other half of the thickness pair.
        _oldThicknessContourNumLevels = StringToArray1D_Integer(value)
        ApplyLegacyData()
      End Set
    End Property

    <XmlElement("Digits_Thickness_List")> Public Property XMLThicknessDigits() As String
      Get
        Return Array1DToString(_thicknessDigits, -1)
      End Get
      Set(ByVal value As String)
        _thicknessDigits = StringToArray1D_Integer(value)
      End Set
    End Property

    ' Returns the number of levels up to the last level that isn't NaN
    Private Function GetActualLevelValueCount(ByVal surfaceID As Integer, showThickness As Boolean) As Integer
      ' Index 0 is never tested, and the scan stops at the first non-NaN slot from the end.
      ' Example: row [0, 5, 10, NaN, NaN] gives 3.
      Dim levelArray(,) As Double = _contourLevelValues
      If showThickness Then levelArray = _thicknessLevelValues
      Dim lvlCount As Integer = levelArray.GetLength(1)
      For idxLvl As Integer = lvlCount - 1 To 1 Step -1
        If Not Double.IsNaN(levelArray(surfaceID - 1, idxLvl)) Then
          lvlCount = idxLvl + 1
          Exit For
        End If
      Next
      Return lvlCount
    End Function

    ''' <summary>
    ''' The width shared by all rows becomes the larger of numLevelValues and the real level count
    ''' of each other row. This can shrink the width, but no other row loses a level. ReDim Preserve
    ''' only resizes the last dimension, and new slots in every row start as NaN.
    ''' </summary>
    Private Sub ApplyLevelValueCount(ByVal surfaceID As Integer, showThickness As Boolean, ByVal numLevelValues As Integer)
      Dim newSize As Integer = numLevelValues
      If showThickness Then
        ' Check to see if there are other rows that have more values than our new size
        For idxSurface As Integer = 0 To _thicknessLevelValues.GetLength(0) - 1
          If idxSurface <> (surfaceID - 1) Then
            newSize = Math.Max(newSize, GetActualLevelValueCount(idxSurface + 1, showThickness))
          End If
        Next
        Dim oldSize As Integer = _thicknessLevelValues.GetLength(1)
        ReDim Preserve _thicknessLevelValues(_thicknessLevelValues.GetLength(0) - 1, newSize - 1)
        For i As Integer = 0 To _thicknessLevelValues.GetLength(0) - 1
          ' Set the unused values to NaN
          For j As Integer = oldSize To _thicknessLevelValues.GetLength(1) - 1
            _thicknessLevelValues(i, j) = Double.NaN
          Next
        Next
      Else
        For idxSurface As Integer = 0 To _contourLevelValues.GetLength(0) - 1
          If idxSurface <> (surfaceID - 1) Then
            newSize = Math.Max(newSize, GetActualLevelValueCount(idxSurface + 1, showThickness))
          End If
        Next
        Dim oldSize As Integer = _contourLevelValues.GetLength(1)
        ReDim Preserve _contourLevelValues(_contourLevelValues.GetLength(0) - 1, newSize - 1)
        For i As Integer = 0 To _contourLevelValues.GetLength(0) - 1
          For j As Integer = oldSize To _contourLevelValues.GetLength(1) - 1
            _contourLevelValues(i, j) = Double.NaN
          Next
        Next
      End If
    End Sub

    ''' <summary>
    ''' Runs from each legacy setter and acts only when both arrays of a pair are present. Each
    ''' surface's row is then refilled with evenly spaced levels. Legacy max/min keeps max at index
    ''' 0, so index 1 is passed as the minimum. The legacy fields are cleared so the conversion runs
    ''' once.
    ''' </summary>
    Private Sub ApplyLegacyData()
      ' If we have the old style legacy data in the XML, then apply them
      If _oldContourMaxMin IsNot Nothing AndAlso _oldContourNumLevels IsNot Nothing Then
        ' The digit arrays are reallocated here but not filled, so they hold zeros.
        ReDim _contourLevelValues(_oldContourNumLevels.Length - 1, 9)
        ReDim _contourDigits(_oldContourNumLevels.Length - 1)
        For idxSurface As Integer = 0 To _oldContourNumLevels.Length - 1
          ApplyLevelValueCount(idxSurface + 1, False, _oldContourNumLevels(idxSurface))
          UpdateContourValues(idxSurface + 1, False, _oldContourMaxMin(idxSurface, 1), _oldContourMaxMin(idxSurface, 0), _oldContourNumLevels(idxSurface))
        Next
        If (_blnShowThickness = False) AndAlso (_contourLevelValues IsNot Nothing) Then
          SetColorMapContourLevelsHelper(SurfaceID, ShowThickness)
        End If
        _oldContourMaxMin = Nothing
        _oldContourNumLevels = Nothing
      End If

      If _oldThicknessContourMaxMin IsNot Nothing AndAlso _oldThicknessContourNumLevels IsNot Nothing Then
        ReDim _thicknessLevelValues(_oldThicknessContourNumLevels.Length - 1, 9)
        ReDim _thicknessDigits(_oldThicknessContourNumLevels.Length - 1)
        For idxSurface As Integer = 0 To _oldThicknessContourNumLevels.Length - 1
          ApplyLevelValueCount(idxSurface + 1, True, _oldThicknessContourNumLevels(idxSurface))
          UpdateContourValues(idxSurface + 1, True, _oldThicknessContourMaxMin(idxSurface, 1), _oldThicknessContourMaxMin(idxSurface, 0), _oldThicknessContourNumLevels(idxSurface))
        Next
        If (_blnShowThickness) AndAlso (_thicknessLevelValues IsNot Nothing) Then
          SetColorMapContourLevelsHelper(SurfaceID, ShowThickness)
        End If
        _oldThicknessContourMaxMin = Nothing
        _oldThicknessContourNumLevels = Nothing
      End If
    End Sub

    ''' <summary>
    ''' Spaces lvl levels evenly from min to max and sets the remaining slots to NaN. Example: min
    ''' 0, max 100, lvl 5 gives 0, 25, 50, 75, 100. With lvl 1 only min is written. Callers run
    ''' ApplyLevelValueCount first so the width can hold lvl values.
    ''' </summary>
    Private Sub UpdateContourValues(ByVal surfaceID As Integer, showThickness As Boolean, ByVal min As Double, ByVal max As Double, ByVal lvl As Integer)
      For i As Integer = 0 To lvl - 1
        Dim val As Double = min
        If lvl > 1 Then
          val = min + i * (max - min) / (lvl - 1)
        End If
        If showThickness Then
          _thicknessLevelValues(surfaceID - 1, i) = val
        Else
          _contourLevelValues(surfaceID - 1, i) = val
        End If
      Next
      If showThickness Then
        For i As Integer = lvl To _thicknessLevelValues.GetLength(1) - 1
          _thicknessLevelValues(surfaceID - 1, i) = Double.NaN
        Next
      Else
        For i As Integer = lvl To _contourLevelValues.GetLength(1) - 1
          _contourLevelValues(surfaceID - 1, i) = Double.NaN
        Next
      End If
    End Sub

    ''' <summary>
    ''' Pushes the selected row, without its NaN padding, to the inherited color map.
    ''' </summary>
    Private Sub SetColorMapContourLevelsHelper(ByVal surfaceID As Integer, showThickness As Boolean)
      SetColorMapContourLevels(GetContourLevels(surfaceID, showThickness))
    End Sub

    ''' <summary>
    ''' Last zero-based surface index. As a public field it is also written and read by the XML
    ''' serializer.
    ''' </summary>
    Public XMLm As Integer
  End Class
End Namespace
