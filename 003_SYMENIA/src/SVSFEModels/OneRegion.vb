' Holds one region of a model: its outline (one polygon plus any circles), its material per region
' in 1D/2D or per layer in 3D, its mesh spacing, its initial conditions per layer and process, and
' its settings per layer and stage, all written to XML under the element Region. Geometry enters
' through AddOnePolygon and AddOneCircle, which use the model's data source to set default
' boundary conditions, and the Get1D functions derive extents by scanning the polygons. Until
' ReallocateLayerStageSettings has run, the stage queries give their out-of-range answers; that
' method sizes LayerStageSettings to the data source's layer and stage counts and fills new
' entries with defaults. StageExists works out which stages a layer is present in, and the soil
' checks build on it. Material edits go either to RegionSoilIndex/RegionLayerSoilIndex or to the
' per-stage soilIndex, depending on the current solver and software.
Option Explicit On
Imports System.Xml
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.SYMENIAInitialConditions
Imports SYMENIA.GlobalSettings
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels
''' <summary>
''' Serialized with XmlSerializer under the root element Region, which writes public read/write
''' fields and properties not marked XmlIgnore; that is why LayerStageSettings reaches the file only
''' through the string property XMLRegionStageSettings.
''' </summary>
<Serializable(), XmlRoot("Region")>
Public Class OneRegion
    Implements ICloneable

    ''' <summary>
    ''' With these defaults (CONSTANT, and Mesh_Spacing starting at -1), IsRegionMeshSpacingSet
    ''' reports False until a spacing is assigned.
    ''' </summary>
    Public MeshSpacingOption As MESH_SPACING_OPTION = MESH_SPACING_OPTION.CONSTANT
    Public MeshStartingValue As Double = 0.001
    Public MeshSpacingFactor As Double = -1
    ''' <summary>
    ''' Consulted by IsRegionMeshSpacingSet only when MeshSpacingOption is not CONSTANT; any
    ''' non-empty string counts as a spacing being set.
    ''' </summary>
    Public MeshEquationString As String = ""

    ''' <summary>
    ''' One Double per layer in an untyped ArrayList, read back with CDbl; an entry of -1 means that
    ''' layer has no spacing, and these entries are only checked when RegionMeshSpacingPerLayer is
    ''' on.
    ''' </summary>
    <XmlArray("Mesh_3D")>
    <XmlArrayItem("MeshID", GetType(Double))>
    Public RegionLayerMeshSpacing As ArrayList = New ArrayList

    ''' <summary>
    ''' Material index per 3D layer, indexed by zero-based layer; -1 means no material. Writes here
    ''' skip the 0-to--1 mapping that the RegionSoilIndex setter applies.
    ''' </summary>
    <XmlArray("SoilIDs_3D")>
    <XmlArrayItem("SoilID", GetType(Integer))>
    Public RegionLayerSoilIndex As List(Of Integer) = New List(Of Integer)

    ''' <summary>
    ''' Per-layer flags read by StageExists in 3D, where a layer whose flag is False reports every
    ''' stage as absent. There is no initializer, so the field stays Nothing until it is assigned or
    ''' deserialized.
    ''' </summary>
    <XmlArray("LimitedLayers_3D")>
    <XmlArrayItem("LimitedLayers", GetType(Boolean))>
    Public LimitedLayers As List(Of Boolean)

    <XmlArray("Visibility_3D")>
    Public LayerVisibility As List(Of Boolean)

    <XmlArray("Transparency_3D")>
    Public LayerTransparency As List(Of Byte)

    ''' <summary>
    ''' Initial conditions per layer: ICList(layerNumber - 1) holds the entries for every process on
    ''' that layer. The accessors below pad it with empty lists up to the requested layer, and
    ''' MarkInitialConditionActive deactivates the other entries of the same process.
    ''' </summary>
    Public ICList As New List(Of List(Of INITIAL_CONDITIONS))

    <XmlArray("By_Region_Info_List")>
    <XmlArrayItem("Info", GetType(BY_REGION_INFO))>
    Public ByRegionICInfoList As New ArrayList

    Public SinkSourceList_SVFlux As New List(Of OneSinkSource)
    Public SinkSourceList_SVAirFlow As New List(Of OneSinkSource)
    Public SinkSourceList_SVHeat As New List(Of OneSinkSource)

    ''' <summary>
    ''' Untyped list that is cast to OneRegionPolygon wherever it is read. AddOnePolygon replaces
    ''' rather than appends, so after that call the list holds exactly one polygon.
    ''' </summary>
    <XmlArray("Region_Polygons")>
    <XmlArrayItem("Polygon", GetType(OneRegionPolygon))>
    Public PolygonList As New ArrayList()

    ''' <summary>
    ''' AddOneCircle appends, so a region can hold several circles alongside its polygon.
    ''' </summary>
    <XmlArray("Region_Circles")>
    <XmlArrayItem("Circle", GetType(OneRegionCircle))>
    Public CircleList As New ArrayList()

    ''' <summary>
    ''' Set together with WaterPiezoNumber through SetWaterPiezoType;
    ''' AddOneDefaultRegionStageSettings uses the pair to choose a stage's default water table or
    ''' piezoline number.
    ''' </summary>
    Public WaterPiezoType As PIEZOLINE_TYPE = PIEZOLINE_TYPE.NONE
    Public WaterPiezoNumber As Integer

    Public RegionLayer_WaterPiezoType As List(Of PIEZOLINE_TYPE)
    Public RegionLayer_WaterPiezoNumber As List(Of Integer)

    <XmlIgnore>
    Public OriginalRegionID As Integer = 0     'when first created or imported for back reference when mesh points are imported
    <XmlIgnore>
    Public OriginalLayerID As Integer = 0      'when first created or imported for back reference when mesh points are imported, used to import slope stability entities
    Public distribuatedLoadIndex As Integer = -1
    ''' <summary>
    ''' Indexed as LayerStageSettings(layerIndex)(stageIndex), both zero-based.
    ''' ReallocateLayerStageSettings sizes it to SurfaceInfoList.Count - 1 layers in 3D and to one
    ''' layer otherwise.
    ''' </summary>
    <XmlIgnore>
    Public LayerStageSettings As List(Of List(Of REGION_STAGE_SETTINGS))

    Public RegionArea As Double = -1
    Public RegionLayerVolumes As New List(Of Double)

    Public meshLayout As Byte = 0 '0 = NOT MESHED, 1= CONSTRUCTED, 2 = EXCAVATED
    Public totalNodes As Integer = 0

    Public NonConstructive As Boolean = False
    Public FillInPlanView As Boolean = True

    ''' <summary>
    ''' Only the geometry lists are emptied; materials, initial conditions and stage settings keep
    ''' their values.
    ''' </summary>
    Public Sub clear()
        PolygonList.Clear()
        CircleList.Clear()
    End Sub

    Public Function GetPolygonCount() As Integer
        If (Not (PolygonList Is Nothing)) Then
            Return PolygonList.Count
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Callers must pass an index below GetPolygonCount, because the index itself is not
    ''' range-checked; a missing or empty list gives Nothing.
    ''' </summary>
    Public Function GetOnePolygon(index As Integer) As OneRegionPolygon
        If (Not (PolygonList Is Nothing)) AndAlso (PolygonList.Count > 0) Then
            Return CType(PolygonList.Item(index), OneRegionPolygon)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Converts the geometry polygon into the 2 x n array the main overload expects, with row 0
    ''' holding X and row 1 holding Y, each rounded to 9 decimals.
    ''' </summary>
    Public Function AddOnePolygon(dataSrc As SYMENIAFrontEndModelSource, poly As Polygon2d) As OneRegionPolygon
        Dim i As Integer = 0
        Dim points(1, poly.Count - 1) As Double

        For k = 0 To poly.Count - 1
            points(0, i) = Math.Round(poly(k).X, 9)
            points(1, i) = Math.Round(poly(k).Y, 9)
            i += 1
        Next

        Return AddOnePolygon(dataSrc, poly.Count, points)
    End Function

    ''' <summary>
    ''' Builds a new polygon from points(0, i) = X and points(1, i) = Y for i below n, and makes it
    ''' the region's outline in place of any earlier one.
    ''' </summary>
    Public Function AddOnePolygon(svFEModelDataSource As SYMENIAFrontEndModelSource, n As Integer, points(,) As Double) As OneRegionPolygon
        Dim poly As OneRegionPolygon

        ' The first polygon is built with the data source. A replacement instead copies shapeIndex
        ' from the current first polygon, so GetShapeType lookups by that index still find a
        ' polygon, and then the list is emptied.
        If (PolygonList Is Nothing) OrElse (PolygonList.Count = 0) Then
            poly = New OneRegionPolygon(svFEModelDataSource)
        Else
            poly = New OneRegionPolygon()
            'getting the shape attributes from the existing polygon
            poly.shapeIndex = CType(PolygonList(0), OneRegionPolygon).shapeIndex

            PolygonList.Clear()
        End If

        poly.nVertex = n

        Dim ar(poly.nVertex - 1) As OneRegionPoint
        For i As Integer = 0 To n - 1
            Dim p As OneRegionPoint
            p = New OneRegionPoint(svFEModelDataSource, Nothing)
            p.X = Math.Round(points(0, i), 9)
            p.Y = Math.Round(points(1, i), 9)
            ar(i) = p
        Next
        poly.pVertex = ar
        poly.Selected = True

        ' The surface index -1 passed here is the same default that the region-level
        ' ResetDefaultBCs uses.
        poly.ResetDefaultBCs(svFEModelDataSource, -1, False)

        ' In one-dimensional systems the vertices are sorted with QuickSort_1DModel, whose last
        ' argument is True for ONE_DIMENSION_H and False for ONE_DIMENSION_V. The sort has to come
        ' before the direction test because it changes the vertex order.
        If (svFEModelDataSource.SystemType = SYSTEM_TYPE.ONE_DIMENSION_H) Then
            SYMENIA.SYMENIAUtilities.Algorithms.QuickSort_1DModel(poly.pVertex, 0, poly.nVertex / 2 - 1, poly.nVertex, True)
        ElseIf (svFEModelDataSource.SystemType = SYSTEM_TYPE.ONE_DIMENSION_V) Then
            SYMENIA.SYMENIAUtilities.Algorithms.QuickSort_1DModel(poly.pVertex, 0, poly.nVertex / 2 - 1, poly.nVertex, False)
        End If

        ' Computed on the final, possibly sorted order, so the direction matches what pVertex
        ' holds.
        poly.pointsDirection = SYMENIA.SYMENIAUtilities.Geometry.TestPolygonCCWorCW(n, poly.pVertex)

        PolygonList.Add(poly)
        Return poly
    End Function

    Public Function AddOnePolygon(objSYMENIAModel As SYMENIA.Model.LanroRenModel, n As Integer, points(,) As Double) As OneRegionPolygon
        Return AddOnePolygon(objSYMENIAModel.svFEModelDataSource, n, points)
    End Function

    ''' <summary>
    ''' Appends a circle centred at (x0, y0) with radius r. Only the centre is rounded to 9
    ''' decimals; the radius is stored as given, and the centre point's boundary conditions are
    ''' reset before it is attached.
    ''' </summary>
    Public Function AddOneCircle(objSYMENIAModel As SYMENIA.Model.LanroRenModel, x0 As Double, y0 As Double, r As Double) As OneRegionCircle
        Dim circle As OneRegionCircle
        circle = New OneRegionCircle(objSYMENIAModel.svFEModelDataSource)

        Dim point As OneRegionPoint
        point = New OneRegionPoint(objSYMENIAModel.svFEModelDataSource, Nothing)
        Dim rnd As New Random()
        point.X = Math.Round(x0, 9)
        point.Y = Math.Round(y0, 9)
        point.ResetDefaultBCs(objSYMENIAModel.svFEModelDataSource, 0, -1, False)
        circle.point0 = point
        circle.radius = r

        circle.Selected = True

        CircleList.Add(circle)

        Return circle
    End Function

    ''' <summary>
    ''' WATER_TABLE forces the number to 1 whatever is passed, PIEZO_LINE keeps the caller's number,
    ''' and every other type stores 0. For example, SetWaterPiezoType(WATER_TABLE, 3) stores 1.
    ''' </summary>
    Public Sub SetWaterPiezoType(waterPiezoType As PIEZOLINE_TYPE, Optional ByVal waterPiezoNumber As Integer = 0)
        Me.WaterPiezoType = waterPiezoType
        Select Case Me.WaterPiezoType
            Case PIEZOLINE_TYPE.WATER_TABLE
                Me.WaterPiezoNumber = 1
            Case PIEZOLINE_TYPE.PIEZO_LINE
                Me.WaterPiezoNumber = waterPiezoNumber
            Case Else
                Me.WaterPiezoNumber = 0
        End Select

    End Sub

    ''' <summary>
    ''' Moves every polygon and circle by the same offset; each shape shifts itself, and a list that
    ''' is Nothing is skipped.
    ''' </summary>
    Public Sub Shift(offsetX As Double, offsetY As Double)
        If (Not (PolygonList Is Nothing)) Then
            Dim i As Integer
            For i = 0 To PolygonList.Count - 1
                CType(PolygonList(i), OneRegionPolygon).Shift(offsetX, offsetY)
            Next
        End If

        If (Not (CircleList Is Nothing)) Then
            Dim i As Integer
            For i = 0 To CircleList.Count - 1
                CType(CircleList(i), OneRegionCircle).Shift(offsetX, offsetY)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Polygons with nVertex = 0 are skipped, while every circle is recalculated.
    ''' </summary>
    Public Sub RecalculateGeometry()
        Dim poly As OneRegionPolygon
        Dim circle As OneRegionCircle

        Dim i As Integer
        For i = 0 To PolygonList.Count - 1
            poly = PolygonList(i)
            If poly.nVertex <> 0 Then
                poly.RecalculateGeometry()
            End If
        Next
        For i = 0 To CircleList.Count - 1
            circle = CircleList(i)
            circle.RecalculateGeometry()
        Next
    End Sub

    ''' <summary>
    ''' Circles are reset before polygons, and an omitted surfaceIndex is passed on as -1.
    ''' </summary>
    Public Sub ResetDefaultBCs(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional surfaceIndex As Integer = -1)
        Dim i As Integer

        For i = 0 To CircleList.Count - 1
            CType(CircleList.Item(i), OneRegionCircle).ResetDefaultBCs(svDataSource, surfaceIndex, False)
        Next i

        For i = 0 To PolygonList.Count - 1
            CType(PolygonList.Item(i), OneRegionPolygon).ResetDefaultBCs(svDataSource, surfaceIndex, False)
        Next i
    End Sub

    ''' <summary>
    ''' Searches polygons first and then circles for the given shapeIndex. If no shape has it, a
    ''' region holding only polygons answers POLYGON and one holding only circles answers CIRCLE,
    ''' while a mixed or empty region gives UNKNOWN. For example, two circles, no polygon and an
    ''' unmatched index give CIRCLE.
    ''' </summary>
    Public Function GetShapeType(shapeIndex As Integer) As SHAPE_TYPE
        For i = 0 To PolygonList.Count - 1
            If CType(PolygonList(i), OneRegionPolygon).shapeIndex = shapeIndex Then
                Return SHAPE_TYPE.POLYGON
            End If
        Next

        For i = 0 To CircleList.Count - 1
            If CType(CircleList(i), OneRegionCircle).shapeIndex = shapeIndex Then
                Return SHAPE_TYPE.CIRCLE
            End If
        Next

        If (PolygonList.Count > 0) AndAlso (CircleList.Count <= 0) Then
            Return SHAPE_TYPE.POLYGON
        ElseIf (CircleList.Count > 0) AndAlso (PolygonList.Count <= 0) Then
            Return SHAPE_TYPE.CIRCLE
        End If

        Return SHAPE_TYPE.UNKNOWN
    End Function

    ''' <summary>
    ''' The copy is produced by the CloneObject utility and returned as Object, as ICloneable
    ''' requires.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CType(SYMENIA.SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OneRegion)
    End Function

    ''' <summary>
    ''' Clears every reference to one material by setting it to -1 in RegionSoilIndex and in each
    ''' RegionLayerSoilIndex entry; the soil indices in LayerStageSettings are not scanned here.
    ''' </summary>
    Public Sub RemoveMaterialIndexReference(materialIndex As Integer)
        If Me.RegionSoilIndex = materialIndex Then
            Me.RegionSoilIndex = -1
        End If
        If Me.RegionLayerSoilIndex IsNot Nothing Then
            For i As Integer = 0 To Me.RegionLayerSoilIndex.Count - 1
                If Me.RegionLayerSoilIndex(i) = materialIndex Then
                    Me.RegionLayerSoilIndex(i) = -1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the smallest X reported by any polygon's GetMinXPoint, or Nothing when none reports
    ''' one; Double.MaxValue marks that nothing has been found yet. theTopPoint receives a Clone of
    ''' theMinXPoint as it stands after the call that set the new minimum. Because ties use &lt;=, a
    ''' later polygon with the same X replaces the earlier one's point.
    ''' </summary>
    Public Function Get1DMinX(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
        Dim theMaxX As Double = Double.MaxValue
        Dim theMinXPoint As OneRegionPoint = Nothing
        For i As Integer = 0 To Me.PolygonList.Count - 1
            Dim thePoly As OneRegionPolygon = CType(Me.PolygonList.Item(i), OneRegionPolygon)
            If Not (thePoly Is Nothing) Then
                Dim minX As Double? = thePoly.GetMinXPoint(theMinXPoint)
                If (minX.HasValue) AndAlso (minX.Value <= theMaxX) Then
                    theMaxX = minX.Value
                    theTopPoint = CType(theMinXPoint.Clone(), OneRegionPoint)
                End If
            End If
        Next

        If (theMaxX <> Double.MaxValue) Then
            Return theMaxX
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Mirror of Get1DMinX for the largest X, with Double.MinValue as the not-found marker; ties
    ''' again let the later polygon supply theTopPoint.
    ''' </summary>
    Public Function Get1DMaxX(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
        Dim theMinX As Double = Double.MinValue
        Dim theMaxXPoint As OneRegionPoint = Nothing
        For i As Integer = 0 To Me.PolygonList.Count - 1
            Dim thePoly As OneRegionPolygon = CType(Me.PolygonList.Item(i), OneRegionPolygon)
            If Not (thePoly Is Nothing) Then
                Dim maxX As Double? = thePoly.GetMaxXPoint(theMaxXPoint)
                If (maxX.HasValue) AndAlso (maxX.Value >= theMinX) Then
                    theMinX = maxX.Value
                    theTopPoint = CType(theMaxXPoint.Clone(), OneRegionPoint)
                End If
            End If
        Next

        If (theMinX <> Double.MinValue) Then
            Return theMinX
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Largest Y over the polygons, with its point cloned into theTopPoint. The comparison is
    ''' strict, so on a tie the first polygon's point is kept.
    ''' </summary>
    Public Function Get1DTopY(Optional ByRef theTopPoint As OneRegionPoint = Nothing) As Double?
        Dim theMinY As Double = Double.MinValue
        Dim theMaxYPoint As OneRegionPoint = Nothing
        For i As Integer = 0 To Me.PolygonList.Count - 1
            Dim thePoly As OneRegionPolygon = CType(Me.PolygonList.Item(i), OneRegionPolygon)
            If Not (thePoly Is Nothing) Then
                Dim maxY As Double? = thePoly.GetMaxYPoint(theMaxYPoint)
                If (maxY.HasValue) AndAlso (maxY.Value > theMinY) Then
                    theMinY = maxY.Value
                    theTopPoint = CType(theMaxYPoint.Clone(), OneRegionPoint)
                End If
            End If
        Next

        If (theMinY <> Double.MinValue) Then
            Return theMinY
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Smallest Y from GetMinYPoint over all polygons, or Nothing when none gives a value; no point
    ''' is returned.
    ''' </summary>
    Public Function Get1DBottomY() As Double?
        Dim theMaxY As Double = Double.MaxValue
        For i As Integer = 0 To Me.PolygonList.Count - 1
            Dim thePoly As OneRegionPolygon = CType(Me.PolygonList.Item(i), OneRegionPolygon)
            If Not (thePoly Is Nothing) Then
                Dim minY As Double? = thePoly.GetMinYPoint()
                If (minY.HasValue) AndAlso (minY.Value <= theMaxY) Then
                    theMaxY = minY.Value
                End If
            End If
        Next
        If (theMaxY <> Double.MaxValue) Then
            Return theMaxY
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Uses GetLeftPoint rather than GetMinXPoint and returns no point; the result is Nothing when
    ''' no polygon gives a value.
    ''' </summary>
    Public Function Get1DLeftX() As Double?
        Dim theMaxX As Double = Double.MaxValue
        For i As Integer = 0 To Me.PolygonList.Count - 1
            Dim thePoly As OneRegionPolygon = CType(Me.PolygonList.Item(i), OneRegionPolygon)
            If Not (thePoly Is Nothing) Then
                Dim minX As Double? = thePoly.GetLeftPoint()
                If (minX.HasValue) AndAlso (minX.Value <= theMaxX) Then
                    theMaxX = minX.Value
                End If
            End If
        Next

        If (theMaxX <> Double.MaxValue) Then
            Return theMaxX
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Largest value from GetRightPoint over the polygons, with a strict comparison; the result is
    ''' Nothing when no polygon gives a value.
    ''' </summary>
    Public Function Get1DRightX() As Double?
        Dim theMinX As Double = Double.MinValue
        For i As Integer = 0 To Me.PolygonList.Count - 1
            Dim thePoly As OneRegionPolygon = CType(Me.PolygonList.Item(i), OneRegionPolygon)
            If Not (thePoly Is Nothing) Then
                Dim minX As Double? = thePoly.GetRightPoint()
                If (minX.HasValue) AndAlso (minX.Value > theMinX) Then
                    theMinX = minX.Value
                End If
            End If
        Next

        If (theMinX <> Double.MinValue) Then
            Return theMinX
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Top minus bottom, or Nothing unless both exist; each extent is computed twice, once for the
    ''' check and once for the value. For example, a top of 12.5 and a bottom of -2.5 give 15.
    ''' </summary>
    Public Function Get1DThickness() As Double?
        Dim theTopPoint As OneRegionPoint = Nothing
        If (Not IsNothing(Me.Get1DTopY(theTopPoint))) AndAlso (Not IsNothing(Me.Get1DBottomY())) Then
            theTopPoint = Nothing
            Return (Me.Get1DTopY(theTopPoint).Value - Me.Get1DBottomY().Value)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Right minus left, so extents from 0 to 4 give 4; the result is Nothing when either side is
    ''' missing.
    ''' </summary>
    Public Function Get1DWidth() As Double?
        If (Not IsNothing(Me.Get1DLeftX())) AndAlso (Not IsNothing(Me.Get1DRightX())) Then
            Return (Me.Get1DRightX().Value - Me.Get1DLeftX().Value)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The region counts as having geometry when either list holds at least one shape, even a
    ''' polygon that has no vertices.
    ''' </summary>
    Public Function HasGeometry() As Boolean
        If (Not (IsNothing(PolygonList))) AndAlso (PolygonList.Count > 0) Then
            Return True
        ElseIf (Not (IsNothing(CircleList))) AndAlso (CircleList.Count > 0) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' In per-layer mode the result is True when any layer entry differs from -1, so an empty list
    ''' gives False; entries (-1, 0.5), for example, give True. Otherwise the CONSTANT option needs
    ''' a Mesh_Spacing other than -1, and any other option needs a non-empty MeshEquationString.
    ''' </summary>
    Public Function IsRegionMeshSpacingSet() As Boolean

        If (Me.RegionMeshSpacingPerLayer) Then
            For j = 0 To Me.RegionLayerMeshSpacing.Count - 1
                If CDbl(Me.RegionLayerMeshSpacing.Item(j)) <> -1 Then
                    Return True
                End If
            Next
        Else
            If (Me.MeshSpacingOption = MESH_SPACING_OPTION.CONSTANT) Then
                If (Mesh_Spacing = -1) Then
                    Return False
                Else
                    Return True
                End If
            Else
                If (Me.MeshEquationString <> "") Then
                    Return True
                End If
            End If
        End If


        Return False
    End Function

    <XmlAttribute("ID")>
    Public Property RegionID As Integer
        Get
            Return _RegionID
        End Get
        Set(ByVal Value As Integer)
            _RegionID = Value
        End Set
    End Property

    Public Property TemplateKey As Integer
        Get
            Return _templateKey
        End Get
        Set(ByVal Value As Integer)
            _templateKey = Value
        End Set
    End Property

    Public Property RegionName As String
        Get
            Return _RegionName
        End Get
        Set(ByVal Value As String)
            _RegionName = Value
        End Set
    End Property

    Public Property Show As Boolean
        Get
            Return _ShowRegion
        End Get
        Set(ByVal Value As Boolean)
            _ShowRegion = Value
        End Set
    End Property

    Public Property ShowBoundary As Boolean
        Get
            Return blnShowBoundary
        End Get
        Set(ByVal Value As Boolean)
            blnShowBoundary = Value
        End Set
    End Property

    <XmlIgnore>
    Public Property OverlapIndex As Integer
        Get
            Return _overlapIndex
        End Get
        Set(ByVal Value As Integer)
            _overlapIndex = Value
        End Set
    End Property

    Public Property FillRegion As Boolean
        Get
            Return _FillRegion
        End Get
        Set(ByVal Value As Boolean)
            _FillRegion = Value
        End Set
    End Property

    Public Property Mesh_Spacing As Double
        Get
            Return _MeshSpacing
        End Get
        Set(ByVal Value As Double)
            _MeshSpacing = Value
        End Set
    End Property

    Public Property RegionMeshSpacingPerLayer As Boolean
        Get
            Return _RegionMeshSpacingPerLayer
        End Get
        Set(ByVal Value As Boolean)
            _RegionMeshSpacingPerLayer = Value
        End Set
    End Property

    <XmlElement("SoilID_2D")>
    Public Property RegionSoilIndex As Integer
        Get
            Return _RegionSoilIndex
        End Get
        Set(ByVal Value As Integer)
            ' 0 is stored as -1, so both mean no material; this agrees with the stage checks
            ' below, which treat any soilIndex of 0 or less as unset.
            If Value = 0 Then
                _RegionSoilIndex = -1
            Else
                _RegionSoilIndex = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes theICList in place whenever it has to activate or create an entry, so the list the
    ''' caller passes decides where that change ends up.
    ''' </summary>
    Private Function InitialCondition(ByVal icProcess As IC_VARIABLE_TYPE,
                                      theICList As List(Of INITIAL_CONDITIONS),
                                      theSolver As GlobalSettings.SOLVER,
                                      blnTransient As Boolean,
                                      blnConsolidation As Boolean,
                                      blnSatLSC As Boolean) As INITIAL_CONDITIONS
        Dim theIC As INITIAL_CONDITIONS
        If (theICList.Count > 0) Then
            For i As Integer = 0 To theICList.Count - 1
                theIC = theICList.Item(i)
                If (theIC.ICProcess = icProcess) Then
                    If (theIC.Active = True) Then
                        Return theIC
                    End If
                End If
            Next

            'there are initial conditions saved for this process, but no one is active
            'make the first one active and return it
            For i As Integer = 0 To theICList.Count - 1
                theIC = theICList.Item(i)
                If (theIC.ICProcess = icProcess) Then
                    theIC.Active = True
                    Return theIC
                End If
            Next
        End If

        'there is no initial condition saved, create one
        theIC = New INITIAL_CONDITIONS
        theIC.ICProcess = icProcess
        theIC.ICScope = IC_SCOPE.PER_REGION
        ' The variable default depends on the process and the consolidation and saturated flags,
        ' the type default on the solver and the transient flag, and the constant on the variable
        ' chosen here, so this assignment must precede the constant.
        theIC.ICVariable = Get_ICProcess_DefaultICVariable(theIC.ICProcess, blnConsolidation, blnSatLSC)
        theIC.ICType = Get_ICVariableType_DefaultICType(theIC.ICProcess, theSolver, blnTransient, blnConsolidation)
        theIC.ICConstant = Get_ICVariable_DefaultICConstant(theIC.ICVariable)
        theIC.Active = True
        theICList.Add(theIC)

        Return theIC
    End Function

    ''' <summary>
    ''' Read-only lookup of one layer's initial condition for a process, where layerNumber counts
    ''' from 1.
    ''' </summary>
    <XmlIgnore>
    Public ReadOnly Property InitialCondition3D(ICProcess As IC_VARIABLE_TYPE, layerNumber As Integer,
                                       theSolver As GlobalSettings.SOLVER, blnTransient As Boolean,
                                       blnConsolidation As Boolean, blnSatLSC As Boolean) As INITIAL_CONDITIONS
        Get
            Dim theIC As INITIAL_CONDITIONS = Nothing
            ' Pads ICList with empty lists so that ICList(layerNumber - 1) exists. With
            ' layerNumber 0 and an empty ICList nothing is added and Nothing is returned, while
            ' layerNumber 0 with a non-empty ICList reads index -1.
            If Me.ICList.Count < layerNumber Then
                For i = 0 To layerNumber - Me.ICList.Count - 1
                    Me.ICList.Add(New List(Of INITIAL_CONDITIONS))
                Next
            End If
            If Me.ICList.Count > 0 Then
                ' The lookup runs on the list that DeepClone returns rather than on
                ' ICList(layerNumber - 1), so a default that InitialCondition adds goes into that
                ' returned list.
                Dim theICList As List(Of INITIAL_CONDITIONS) = CloneExtensions.DeepClone(Me.ICList(layerNumber - 1), True)
                theIC = Me.InitialCondition(ICProcess, theICList, theSolver, blnTransient, blnConsolidation, blnSatLSC)
            End If
            Return theIC
        End Get
    End Property

    ''' <summary>
    ''' The region's initial condition for a process on one layer (1-based), read from the stored
    ''' layer list itself, so a default it creates and values callers write into it are kept.
    ''' </summary>
    <XmlIgnore>
    Default Public ReadOnly Property LayerInitialCondition(ICProcess As IC_VARIABLE_TYPE, layerNumber As Integer,
                                       theSolver As GlobalSettings.SOLVER, blnTransient As Boolean,
                                       blnConsolidation As Boolean, blnSatLSC As Boolean) As INITIAL_CONDITIONS
        Get
            ' Grows ICList one empty list at a time until layer layerNumber exists; layerNumber
            ' must be at least 1, because ICList(layerNumber - 1) is then read unconditionally.
            While Me.ICList.Count < layerNumber
                Me.ICList.Add(New List(Of INITIAL_CONDITIONS))
            End While
            Return Me.InitialCondition(ICProcess, Me.ICList(layerNumber - 1), theSolver, blnTransient, blnConsolidation, blnSatLSC)
        End Get
    End Property

    ''' <summary>
    ''' Makes the entry that matches all four of process, scope, variable and type the active one:
    ''' every matching entry is activated, other entries of the same process are deactivated, and
    ''' entries of other processes are left alone.
    ''' </summary>
    Private Sub MarkInitialConditionActive(ByVal icProcess As IC_VARIABLE_TYPE,
                                           ICScope As IC_SCOPE,
                                           ICVariable As IC_VARIABLE,
                                           icType As INITIAL_CONDITION_TYPES,
                                           ByRef theICList As List(Of INITIAL_CONDITIONS))
        Dim found As Boolean = False
        Dim theIC As INITIAL_CONDITIONS

        If (theICList.Count > 0) Then
            For i As Integer = 0 To theICList.Count - 1
                theIC = theICList.Item(i)
                If (theIC.ICProcess = icProcess) AndAlso (theIC.ICScope = ICScope) AndAlso (theIC.ICVariable = ICVariable) AndAlso (theIC.ICType = icType) Then
                    theIC.Active = True
                    found = True
                Else
                    If (theIC.ICProcess = icProcess) Then
                        theIC.Active = False
                    End If
                End If
            Next
        End If

        ' When nothing matched, a new entry with the default constant for its variable is appended
        ' already active; the loop above has deactivated the earlier entries for this process.
        If (found = False) Then
            theIC = New INITIAL_CONDITIONS
            theIC.ICProcess = icProcess
            theIC.ICScope = ICScope
            theIC.ICVariable = ICVariable
            theIC.ICType = icType
            theIC.ICConstant = Get_ICVariable_DefaultICConstant(theIC.ICVariable)
            ' Only the two discrete-point types get a new DiscretePoints container.
            If (theIC.ICType = INITIAL_CONDITION_TYPES.DISCRETE_POINTS) OrElse (theIC.ICType = INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS) Then
                theIC.DiscretePoints = New Slope_DEF.DiscretePoints
            End If
            theIC.Active = True
            theICList.Add(theIC)
        End If
    End Sub

    ''' <summary>
    ''' Unlike LayerInitialCondition, this does not pad ICList: nothing happens when ICList is
    ''' empty, and layerNumber, counting from 1, must not exceed ICList.Count.
    ''' </summary>
    Public Sub MarkInitialCondition3DActive(ByVal icProcess As IC_VARIABLE_TYPE, ICScope As IC_SCOPE, ICVariable As IC_VARIABLE, icType As INITIAL_CONDITION_TYPES, layerNumber As Integer)
        If (Me.ICList.Count > 0) Then
            Dim theICList As List(Of INITIAL_CONDITIONS) = Me.ICList(layerNumber - 1)
            Me.MarkInitialConditionActive(icProcess, ICScope, ICVariable, icType, theICList)
        End If
    End Sub

#Region "Region Stage Settings Properties"

    ''' <summary>
    ''' String form of LayerStageSettings for XML: the stages of each non-empty layer in order, each
    ''' converted with WriteIntoString and joined with ';', followed by the number of layers
    ''' written. Two layers of three stages, for example, give six stage strings and then 2.
    ''' </summary>
    Public Property XMLRegionStageSettings As String
        Get
            ' Nothing is produced unless layer 0 has at least one stage; later layers that are
            ' Nothing or empty are skipped and not counted.
            If Not (Me.LayerStageSettings Is Nothing) AndAlso (Me.LayerStageSettings.Count > 0) AndAlso
               (Not (Me.LayerStageSettings(0) Is Nothing)) AndAlso (Me.LayerStageSettings(0).Count > 0) Then
                'space holder for total layer
                Dim theList As New ArrayList
                ' Counts the layers that contributed stage strings; the setter reads this final
                ' value as the layer count and divides by it.
                Dim totalStageCount = 0
                For layerIndex As Integer = 0 To Me.LayerStageSettings.Count - 1
                    If Not (Me.LayerStageSettings(layerIndex) Is Nothing) AndAlso (Me.LayerStageSettings(layerIndex).Count > 0) Then
                        For stageIndex As Integer = 0 To Me.LayerStageSettings(layerIndex).Count - 1
                            theList.Add(Me.LayerStageSettings(layerIndex)(stageIndex).WriteIntoString)
                        Next
                        'update the counter for the total number of layers
                        totalStageCount += 1
                    End If
                Next

                'add the total layer number to last
                theList.Add(totalStageCount)

                Return SYMENIA.SYMENIAUtilities.Miscelllaneous.Array1DToString(theList, False, ";")
            End If
            Return Nothing
        End Get
        Set(ByVal value As String)
            ' Parses the ';'-separated items produced by the getter back into LayerStageSettings.
            Dim valueString As List(Of String) = SYMENIA.SYMENIAUtilities.Miscelllaneous.StringToList1D_String(value, ";"c)

            Dim totalStageCount As Integer = 0
            If Not (valueString Is Nothing) AndAlso (valueString.Count > 0) Then
                ' Blank items are dropped first, so the last remaining item is the layer count,
                ' which CInt converts.
                For i As Integer = valueString.Count - 1 To 0 Step -1
                    If Trim(valueString(i)) = "" Then
                        valueString.RemoveAt(i)
                    End If
                Next

                If valueString.Count > 0 Then
                    totalStageCount = CInt(valueString(valueString.Count - 1))
                End If
            End If

            ' A missing or zero count leaves LayerStageSettings as it was; otherwise the list is
            ' rebuilt from scratch.
            If totalStageCount <> 0 Then
                Me.LayerStageSettings = New List(Of List(Of REGION_STAGE_SETTINGS))
                ' Stages per layer equal (items - 1) / layer count, the -1 removing the trailing
                ' count. For example, seven items ending in 2 give a stride of 3, so layer 1 stage
                ' 0 is item 3.
                Dim stride As Integer = (valueString.Count - 1) / totalStageCount
                For layerIndex = 0 To totalStageCount - 1
                    Me.LayerStageSettings.Add(New List(Of REGION_STAGE_SETTINGS))

                    For stageIndex As Integer = 0 To stride - 1 '-1 = value is where the total surface num was stored
                        Dim theRegionStageSettings As New REGION_STAGE_SETTINGS
                        theRegionStageSettings.ConvertStringIntoData(valueString(layerIndex * stride + stageIndex))

                        Me.LayerStageSettings(layerIndex).Add(theRegionStageSettings)
                    Next
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recomputes blnExists for every stage of the layer, stores the results back into
    ''' LayerStageSettings and then returns the flag for stageIndex, so each call changes stored
    ''' data. When the settings are Nothing or either index is out of range it returns True,
    ''' treating an unstaged region as present.
    ''' </summary>
    Public Function StageExists(ByVal bln3D As Boolean, ByVal layerIndex As Integer, ByVal stageIndex As Integer) As Boolean
        If (Not (Me.LayerStageSettings Is Nothing)) AndAlso (Me.LayerStageSettings.Count > layerIndex) AndAlso
           (Not Me.LayerStageSettings(layerIndex) Is Nothing) AndAlso (Me.LayerStageSettings(layerIndex).Count > stageIndex) Then
            Dim theList As List(Of REGION_STAGE_SETTINGS) = Me.LayerStageSettings(layerIndex)

            Dim breakSearch As Boolean
            Dim theStageSetting As REGION_STAGE_SETTINGS
            ' Each stage starts as present. A constructed stage marks earlier stages absent,
            ' walking back until it has also cleared the most recent excavated stage. An excavated
            ' stage marks itself and the following stages absent up to the next constructed stage,
            ' which stays present. Example with five stages, construction at 1 and excavation at
            ' 3: stage 0 becomes absent, stages 1 and 2 stay present, and stage 4 becomes absent.
            For i As Integer = 0 To theList.Count - 1
                theStageSetting = theList.Item(i)
                theStageSetting.blnExists = True
                breakSearch = False
                If (theStageSetting.blnConstructed) Then
                    For j As Integer = i - 1 To 0 Step -1
                        Dim theOtherStageSetting As REGION_STAGE_SETTINGS = theList(j)
                        theOtherStageSetting.blnExists = False
                        theList(j) = theOtherStageSetting

                        If (theOtherStageSetting.blnExcavated) Then
                            Exit For
                        End If
                    Next
                ElseIf (theStageSetting.blnExcavated) Then
                    theStageSetting.blnExists = False

                    For j As Integer = i + 1 To theList.Count - 1
                        Dim theOtherStageSetting As REGION_STAGE_SETTINGS = theList(j)
                        theOtherStageSetting.blnExists = False

                        If (theOtherStageSetting.blnConstructed) Then
                            theOtherStageSetting.blnExists = True
                        End If
                        theList(j) = theOtherStageSetting

                        ' The forward search also stops at the last stage. Setting i = j makes the
                        ' outer loop resume after the stage just handled, so a constructed stage
                        ' found here does not clear earlier stages again.
                        If (theOtherStageSetting.blnConstructed) OrElse (j = theList.Count - 1) Then
                            breakSearch = True
                            i = j
                            Exit For
                        End If
                    Next
                End If

                ' Skipped after a forward search, because i then points at a stage already written
                ' by the inner loop.
                If Not (breakSearch) Then
                    theList(i) = theStageSetting
                End If
            Next

            'By region needs to take care of soil index in merged stage surface
            If (bln3D) Then
                ' The layer index is brought into range of LimitedLayers for this lookup only: a
                ' negative index becomes 0, and an index at or past the end moves back by one.
                ' theList still refers to the layer chosen above.
                If (layerIndex < 0) Then
                    layerIndex = 0
                End If
                If (layerIndex >= Me.LimitedLayers.Count) Then
                    layerIndex -= 1
                End If
                ' A layer not flagged in LimitedLayers has every stage marked absent, so the
                ' result is False for any stageIndex.
                If Not (Me.LimitedLayers(layerIndex)) Then
                    For i = 0 To theList.Count - 1
                        theStageSetting = theList.Item(i)
                        theStageSetting.blnExists = False
                        theList(i) = theStageSetting
                    Next
                End If
            End If

            Return theList(stageIndex).blnExists
        End If

        ' Unstaged or out-of-range requests count as present.
        Return True
    End Function
    ''' <summary>
    ''' Returns the stored blnConstructed flag directly, without the existence pass that StageExists
    ''' makes; out-of-range indices give False.
    ''' </summary>
    Public Function RegionNewlyAddedAtThisStage(layerIndex As Integer, stageIndex As Integer) As Boolean
        If (Not (Me.LayerStageSettings Is Nothing) AndAlso
            (Me.LayerStageSettings.Count > layerIndex) AndAlso
            (Me.LayerStageSettings(layerIndex).Count > stageIndex)) Then
            Return Me.LayerStageSettings(layerIndex)(stageIndex).blnConstructed
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns the stored blnExcavated flag for one layer and stage, or False when either index is
    ''' out of range.
    ''' </summary>
    Public Function RegionLayerExcavatedAtThisStage(layerIndex As Integer, stageIndex As Integer) As Boolean
        If (Not (Me.LayerStageSettings Is Nothing) AndAlso
            (Me.LayerStageSettings.Count > layerIndex) AndAlso
            (Me.LayerStageSettings(layerIndex).Count > stageIndex)) Then
            Return Me.LayerStageSettings(layerIndex)(stageIndex).blnExcavated
        End If
        Return False
    End Function

    ''' <summary>
    ''' Soil index stored for one layer and stage, or -1 when that entry is absent.
    ''' </summary>
    Public Function Get_RegionSoil_In_Stage(layerIndex As Integer, stageIndex As Integer) As Integer
        If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > layerIndex) AndAlso
            (Me.LayerStageSettings(layerIndex).Count > stageIndex) Then
            Return Me.LayerStageSettings(layerIndex)(stageIndex).soilIndex
        End If

        Return -1
    End Function

    ''' <summary>
    ''' True when some stage of layer 0 that StageExists reports as present has a soilIndex above 0;
    ''' otherwise the answer depends on whether RegionSoilIndex holds a material, meaning anything
    ''' other than -1. AndAlso short-circuits, so StageExists runs only once the cheaper checks
    ''' pass.
    ''' </summary>
    Public Function RegionSoil_Set_InAny_Stage_2D(totalStages As Integer) As Boolean
        For stageIndex As Integer = 0 To totalStages - 1
            '1D region could have staged settings, if still in construction stage for surface-1
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > 0) AndAlso
                (Me.LayerStageSettings(0) IsNot Nothing) AndAlso
                (Me.LayerStageSettings(0).Count > stageIndex) AndAlso (Me.LayerStageSettings(0)(stageIndex).soilIndex > 0) AndAlso
                Me.StageExists(False, 0, stageIndex) Then
                Return True
            End If
        Next

        If Me.RegionSoilIndex = -1 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Like the 2D check but for 3D layer s, and without looking at soilIndex: any present stage is
    ''' enough. The fallback reads RegionLayerSoilIndex(s), so s must be below its Count when no
    ''' stage is present.
    ''' </summary>
    Public Function RegionLayerSoil_Exists_InAny_Stage_3D(totalStages As Integer, s As Integer) As Boolean
        For stageIndex As Integer = 0 To totalStages - 1
            '3D region will have same stage settings for all layers before stageIndex=0 (surface-2), else will be based on the staged surface
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > s) AndAlso
               (Me.LayerStageSettings(s) IsNot Nothing) AndAlso (Me.LayerStageSettings(s).Count > stageIndex) AndAlso
               Me.StageExists(True, s, stageIndex) Then
                Return True
            End If
        Next

        If Me.RegionLayerSoilIndex(s) = -1 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Same as RegionLayerSoil_Exists_InAny_Stage_3D, except that a present stage counts only when
    ''' its soilIndex is above 0.
    ''' </summary>
    Public Function RegionLayerSoil_Set_InAny_Stage_3D(totalStages As Integer, s As Integer) As Boolean
        For stageIndex As Integer = 0 To totalStages - 1
            '3D region will have same stage settings for all layers before stageIndex=0 (surface-2), else will be based on the staged surface
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > s) AndAlso
               (Me.LayerStageSettings(s) IsNot Nothing) AndAlso (Me.LayerStageSettings(s).Count > stageIndex) AndAlso ((Me.LayerStageSettings(s)(stageIndex).soilIndex > 0) AndAlso Me.StageExists(True, s, stageIndex)) Then
                Return True
            End If
        Next

        If Me.RegionLayerSoilIndex(s) = -1 Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False as soon as a present stage of layer 0 has no material (a soilIndex of 0 or
    ''' less); with no stage settings or no present stages the answer is True.
    ''' </summary>
    Public Function RegionSoil_Set_InALL_Stage_2D(totalStages As Integer) As Boolean
        For stageIndex As Integer = 0 To totalStages - 1
            '1D region could have staged settings, if still in construction stage for surface-1
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > 0) AndAlso
                (Me.LayerStageSettings(0) IsNot Nothing) AndAlso (Me.LayerStageSettings(0).Count > stageIndex) AndAlso
               Me.StageExists(False, 0, stageIndex) AndAlso (Me.LayerStageSettings(0)(stageIndex).soilIndex <= 0) Then
                Return False
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' 3D version of RegionSoil_Set_InALL_Stage_2D for layer s. RegionLayerSoilIndex is not
    ''' consulted, so a layer without stage settings also gives True.
    ''' </summary>
    Public Function RegionLayerSoil_Set_InALL_Stage_3D(totalStages As Integer, s As Integer) As Boolean
        For stageIndex As Integer = 0 To totalStages - 1
            '3D region will have same stage settings for all layers before stageIndex=0 (surface-2), else will be based on the staged surface
            If (Me.LayerStageSettings IsNot Nothing) AndAlso
                (Me.LayerStageSettings.Count > s) AndAlso
                (Me.LayerStageSettings(s) IsNot Nothing) AndAlso (Me.LayerStageSettings(s).Count > stageIndex) AndAlso
               Me.StageExists(True, s, stageIndex) AndAlso (Me.LayerStageSettings(s)(stageIndex).soilIndex <= 0) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Brings LayerStageSettings to totalLayerNumber layers of totalStages entries each, padding
    ''' with defaults and trimming surplus from the end. For example, a 3D model with 4 surfaces and
    ''' 2 stages that holds one layer of 3 stages ends with layer 0 trimmed to 2 stages and two new
    ''' layers holding 2 default stages each.
    ''' </summary>
    Public Sub ReallocateLayerStageSettings(svDataSource As SYMENIAFrontEndModelSource, setDefaultSoilIndex As Boolean)
        Dim totalLayerNumber As Integer = If(svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION,
                                                            svDataSource.SurfaceInfoList.Count - 1, 1)

        Dim totalStages As Integer = If(svDataSource.GlobalModelSettings IsNot Nothing AndAlso
                                                        svDataSource.GlobalModelSettings.StageInfoList IsNot Nothing,
                                                      svDataSource.GlobalModelSettings.StageInfoList.Count, 1)

        If Me.LayerStageSettings Is Nothing Then
            Me.LayerStageSettings = New List(Of List(Of REGION_STAGE_SETTINGS))
        End If

        If Me.LayerStageSettings.Count < totalLayerNumber Then
            For i = 0 To totalLayerNumber - Me.LayerStageSettings.Count - 1
                Me.LayerStageSettings.Add(New List(Of REGION_STAGE_SETTINGS))
            Next
        ElseIf Me.LayerStageSettings.Count > totalLayerNumber Then
            Me.LayerStageSettings.RemoveRange(totalLayerNumber, Me.LayerStageSettings.Count - totalLayerNumber)
        End If

        For layerIndex As Integer = 0 To Me.LayerStageSettings.Count - 1
            If Me.LayerStageSettings(layerIndex).Count < totalStages Then
                ' The loop bound is fixed when the loop starts, so it adds exactly the shortfall
                ' even though each call lengthens the list.
                For stageIndex As Integer = 0 To totalStages - Me.LayerStageSettings(layerIndex).Count - 1
                    Me.AddOneDefaultRegionStageSettings(svDataSource, layerIndex, setDefaultSoilIndex)
                Next
            ElseIf Me.LayerStageSettings(layerIndex).Count > totalStages Then
                'This scenario will happen if the previous stage is deleted
                Me.LayerStageSettings(layerIndex).RemoveRange(totalStages, Me.LayerStageSettings(layerIndex).Count - totalStages)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds one default stage entry and appends it to LayerStageSettings(layerIndex), which must
    ''' already exist; ReallocateLayerStageSettings relies on this append.
    ''' </summary>
    Private Function AddOneDefaultRegionStageSettings(svDataSource As SYMENIAFrontEndModelSource, layerIndex As Integer, setDefaultSoilIndex As Boolean) As REGION_STAGE_SETTINGS
        Dim theMaterialNumber As Integer
        Dim stageSetting As REGION_STAGE_SETTINGS = New REGION_STAGE_SETTINGS

        ' In 3D the default material is the layer's entry, or 0 when RegionLayerSoilIndex has no
        ' such layer because theMaterialNumber is then never assigned; otherwise it is the
        ' region's index.
        If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            '3D System
            If Me.RegionLayerSoilIndex.Count > layerIndex Then
                theMaterialNumber = Me.RegionLayerSoilIndex(layerIndex)
            End If
        Else
            theMaterialNumber = Me.RegionSoilIndex
        End If
        ' setDefaultSoilIndex False forces -1 whatever was found above.
        If Not (setDefaultSoilIndex) Then
            theMaterialNumber = -1
        End If
        ' A material that was found is also written back to the layer or region index.
        If (theMaterialNumber <> -1) Then
            stageSetting.soilIndex = theMaterialNumber
            If svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION Then
                '3D System
                If Me.RegionLayerSoilIndex.Count > layerIndex Then
                    Me.RegionLayerSoilIndex(layerIndex) = theMaterialNumber
                End If
            Else
                Me.RegionSoilIndex = theMaterialNumber
            End If
        End If
        stageSetting.soilIndex = theMaterialNumber

        'If no active water surfaces in the project then keep waterTableNum = 0 for this stage
        Dim turnWaterSetOff As Boolean = True
        ' For SVFLUX and SVSOLID, water table numbers are assigned only when the data source's
        ' head initial condition is of type WATER_SURFACES; for other software they are assigned
        ' whenever water tables exist.
        If (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.SVFLUX) OrElse
                    (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.SVSOLID) Then
            Dim theIC As INITIAL_CONDITIONS
            theIC = svDataSource.InitialCondition(IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
            If (theIC.ICType <> INITIAL_CONDITION_TYPES.WATER_SURFACES) Then
                turnWaterSetOff = False
            End If
        End If
        Dim waterTableNum As Integer = 0
        ' The default water table is 1 when the matching 2D or 3D list has any entry; a region set
        ' to WATER_TABLE whose number fits the list uses that number instead. For example, three
        ' water tables and WaterPiezoNumber 2 give 2, while 5 keeps 1.
        If (turnWaterSetOff) Then
            If svDataSource.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION AndAlso
            Not (svDataSource.WaterTable2DInfoList Is Nothing) AndAlso
            (svDataSource.WaterTable2DInfoList.Count >= 1) Then
                'set up first water surface as default
                waterTableNum = 1
                'If the region piezo value is defined by WaterTable, get its value from Me.waterPiezoNumber
                If (Me.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE) AndAlso
                    (Me.WaterPiezoNumber <= svDataSource.WaterTable2DInfoList.Count) Then
                    waterTableNum = Me.WaterPiezoNumber
                End If

            ElseIf (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION AndAlso
            Not (svDataSource.WaterTable3DInfoList Is Nothing) AndAlso
            (svDataSource.WaterTable3DInfoList.Count >= 1)) Then
                'set up first water surface as default
                waterTableNum = 1
                'If the region piezo value is defined by WaterTable, get its value from Me.waterPiezoNumber
                If (Me.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE) AndAlso
                    (Me.WaterPiezoNumber <= svDataSource.WaterTable3DInfoList.Count) Then
                    waterTableNum = Me.WaterPiezoNumber
                End If

            End If
        End If
        stageSetting.waterTableNum = waterTableNum

        Dim piezoTableNum As Integer = 0
        If Not (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) AndAlso
                    Not (svDataSource.Piezoline2DInfoList Is Nothing) AndAlso
                    (svDataSource.Piezoline2DInfoList.Count >= 1) Then
            ' A piezoline number is chosen only when no water table was, so waterTableNum and
            ' piezoTableNum are not both non-zero; the default is 1, and a fitting PIEZO_LINE
            ' number overrides it.
            If (stageSetting.waterTableNum = 0) Then
                piezoTableNum = 1
                'If the region piezo value is defined by Piezoline, get its value from Me.waterPiezoNumber
                If (Me.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE) AndAlso
                    (Me.WaterPiezoNumber <= svDataSource.Piezoline2DInfoList.Count) Then
                    piezoTableNum = Me.WaterPiezoNumber
                End If
            End If
        ElseIf (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
            'set up first water surface as default...when import from a 2D model, no piezoTableNum will be set up
            If Not (svDataSource.Piezometric3DInfoList Is Nothing) AndAlso
                (svDataSource.Piezometric3DInfoList.Count >= 1) Then
                ' 3D applies the same rule using Piezometric3DInfoList.
                If stageSetting.waterTableNum = 0 Then
                    piezoTableNum = 1
                    'If the region piezo value is defined by Piezoline, get its value from Me.waterPiezoNumber
                    If (Me.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE) AndAlso
                        (Me.WaterPiezoNumber <= svDataSource.Piezometric3DInfoList.Count) Then
                        piezoTableNum = Me.WaterPiezoNumber
                    End If
                End If
            End If
        End If
        stageSetting.piezoTableNum = piezoTableNum

        ' The entry is added at the end of the layer's list, so it becomes the next stage index of
        ' that layer.
        Me.LayerStageSettings(layerIndex).Add(stageSetting)

        Return stageSetting
    End Function
    Public Sub ApplyMaterialToOneLayerOnOneStage(svDataSource As SYMENIAFrontEndModelSource, newSoilIndex As Integer, layerIndex As Integer, stageIndex As Integer)
        ' With a solver other than GP, or with EVNERA, materials are held per region (2D) or per
        ' layer (3D), and the stage index is ignored. Otherwise each stage of each layer has its
        ' own soilIndex in LayerStageSettings.
        If (svDataSource.CurrentSolver <> SOLVER.GP) OrElse (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
                If (Me.RegionLayerSoilIndex.Count > layerIndex) Then
                    Me.RegionLayerSoilIndex(layerIndex) = newSoilIndex
                End If
            Else
                Me.RegionSoilIndex = newSoilIndex
            End If
        Else
            ' In staged mode only an existing layer and stage entry is updated, and out-of-range
            ' indices change nothing; in per-region mode a missing 3D layer is likewise ignored.
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > layerIndex) AndAlso
               (Me.LayerStageSettings(layerIndex).Count > stageIndex) Then
                Me.LayerStageSettings(layerIndex)(stageIndex).soilIndex = newSoilIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' In per-region mode a 3D model walks RegionLayerSoilIndex, and a 2D model sets the single
    ''' region index through layer 0; in staged mode every layer in LayerStageSettings is updated at
    ''' the given stage.
    ''' </summary>
    Public Sub ApplyMaterialToAllLayersOnOneStage(svDataSource As SYMENIAFrontEndModelSource, newSoilIndex As Integer, stageIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP) OrElse (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
                For i As Integer = 0 To Me.RegionLayerSoilIndex.Count - 1
                    Me.ApplyMaterialToOneLayerOnOneStage(svDataSource, newSoilIndex, i, stageIndex)
                Next
            Else
                Me.ApplyMaterialToOneLayerOnOneStage(svDataSource, newSoilIndex, 0, stageIndex)
            End If
        Else
            If (Me.LayerStageSettings IsNot Nothing) Then
                For layerIndex As Integer = 0 To Me.LayerStageSettings.Count - 1
                    Me.ApplyMaterialToOneLayerOnOneStage(svDataSource, newSoilIndex, layerIndex, stageIndex)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' In per-region mode the stage plays no part, so a single call with stage -1 covers all
    ''' stages; in staged mode each stored stage of the layer is set.
    ''' </summary>
    Public Sub ApplyMaterialToOneLayerOnAllStages(svDataSource As SYMENIAFrontEndModelSource, newSoilIndex As Integer, layerIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP) OrElse (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            Me.ApplyMaterialToOneLayerOnOneStage(svDataSource, newSoilIndex, layerIndex, -1)
        Else
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > layerIndex) Then
                For stageIndex As Integer = 0 To Me.LayerStageSettings(layerIndex).Count - 1
                    Me.ApplyMaterialToOneLayerOnOneStage(svDataSource, newSoilIndex, layerIndex, stageIndex)
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' In per-region 2D mode the region index is set once; otherwise each layer goes through
    ''' ApplyMaterialToOneLayerOnAllStages.
    ''' </summary>
    Public Sub ApplyMaterialToAllLayersOnAllStages(svDataSource As SYMENIAFrontEndModelSource, newSoilIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP) OrElse (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
                For i As Integer = 0 To Me.RegionLayerSoilIndex.Count - 1
                    Me.ApplyMaterialToOneLayerOnAllStages(svDataSource, newSoilIndex, i)
                Next
            Else
                Me.ApplyMaterialToOneLayerOnOneStage(svDataSource, newSoilIndex, 0, -1)
            End If
        Else
            If (Me.LayerStageSettings IsNot Nothing) Then
                For layerIndex As Integer = 0 To Me.LayerStageSettings.Count - 1
                    Me.ApplyMaterialToOneLayerOnAllStages(svDataSource, newSoilIndex, layerIndex)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces oldSoilIndex with newSoilIndex only where the current value equals oldSoilIndex, in
    ''' the same place ApplyMaterialToOneLayerOnOneStage would write. For example, with old 3 and
    ''' new 5, a layer holding 4 keeps 4.
    ''' </summary>
    Public Sub ChangeMaterialForOneLayerOnOneStage(svDataSource As SYMENIAFrontEndModelSource, oldSoilIndex As Integer, newSoilIndex As Integer, layerIndex As Integer, stageIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP OrElse GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
                If (Me.RegionLayerSoilIndex.Count > layerIndex) AndAlso (Me.RegionLayerSoilIndex(layerIndex) = oldSoilIndex) Then
                    Me.RegionLayerSoilIndex(layerIndex) = newSoilIndex
                End If
            Else
                If (Me.RegionSoilIndex = oldSoilIndex) Then
                    Me.RegionSoilIndex = newSoilIndex
                End If
            End If
        Else
            If (Not (Me.LayerStageSettings Is Nothing)) AndAlso (Me.LayerStageSettings.Count > layerIndex) AndAlso
               (Me.LayerStageSettings(layerIndex).Count > stageIndex) Then
                Dim theStageSetting As REGION_STAGE_SETTINGS = Me.LayerStageSettings(layerIndex)(stageIndex)
                If (theStageSetting.soilIndex = oldSoilIndex) Then
                    theStageSetting.soilIndex = newSoilIndex
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The -1 layer passed in 2D is never used as an index, because the 2D branch touches only
    ''' RegionSoilIndex.
    ''' </summary>
    Public Sub ChangeMaterialForAllLayersOnOneStage(svDataSource As SYMENIAFrontEndModelSource, oldSoilIndex As Integer, newSoilIndex As Integer, stageIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP) OrElse (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
                For i As Integer = 0 To Me.RegionLayerSoilIndex.Count - 1
                    Me.ChangeMaterialForOneLayerOnOneStage(svDataSource, oldSoilIndex, newSoilIndex, i, stageIndex)
                Next
            Else
                Me.ChangeMaterialForOneLayerOnOneStage(svDataSource, oldSoilIndex, newSoilIndex, -1, stageIndex)
            End If
        Else
            If (Me.LayerStageSettings IsNot Nothing) Then
                For layerIndex As Integer = 0 To Me.LayerStageSettings.Count - 1
                    Me.ChangeMaterialForOneLayerOnOneStage(svDataSource, oldSoilIndex, newSoilIndex, layerIndex, stageIndex)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' The per-region branch ignores the stage, so -1 stands for every stage; the staged branch
    ''' visits each stored stage of the layer.
    ''' </summary>
    Public Sub ChangeMaterialForOneLayerOnAllStages(svDataSource As SYMENIAFrontEndModelSource, oldSoilIndex As Integer, newSoilIndex As Integer, layerIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP OrElse GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            Me.ChangeMaterialForOneLayerOnOneStage(svDataSource, oldSoilIndex, newSoilIndex, layerIndex, -1)
        Else
            If (Me.LayerStageSettings IsNot Nothing) AndAlso (Me.LayerStageSettings.Count > layerIndex) Then
                For stageIndex As Integer = 0 To Me.LayerStageSettings(layerIndex).Count - 1
                    Me.ChangeMaterialForOneLayerOnOneStage(svDataSource, oldSoilIndex, newSoilIndex, layerIndex, stageIndex)
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Visits every layer, or in per-region 2D mode the single region index, applying the same
    ''' old-to-new swap.
    ''' </summary>
    Public Sub ChangeMaterialForAllLayersOnAllStages(svDataSource As SYMENIAFrontEndModelSource, oldSoilIndex As Integer, newSoilIndex As Integer)
        If (svDataSource.CurrentSolver <> SOLVER.GP) OrElse (GlobalSettings.SoftwareID = SYMENIA_SOFTWARE.EVNERA) Then
            If (svDataSource.SystemType = SYSTEM_TYPE.THREE_DIMMENSION) Then
                For i As Integer = 0 To Me.RegionLayerSoilIndex.Count - 1
                    Me.ChangeMaterialForOneLayerOnAllStages(svDataSource, oldSoilIndex, newSoilIndex, i)
                Next
            Else
                Me.ChangeMaterialForOneLayerOnOneStage(svDataSource, oldSoilIndex, newSoilIndex, -1, -1)
            End If
        Else
            If (Me.LayerStageSettings IsNot Nothing) Then
                For layerIndex As Integer = 0 To Me.LayerStageSettings.Count - 1
                    Me.ChangeMaterialForOneLayerOnAllStages(svDataSource, oldSoilIndex, newSoilIndex, layerIndex)
                Next
            End If
        End If
    End Sub
#End Region

    Private _RegionID As Integer
    Private _templateKey As Integer = 179
    Private _RegionName As String
    Private _ShowRegion As Boolean = True
    Private _RegionSoilIndex As Integer = -1
    Private _MeshSpacing As Double = -1
    Private _FillRegion As Boolean = True
    Private blnShowBoundary As Boolean = True
    Private _overlapIndex As Integer = 0
    ''' <summary>
    ''' False keeps the region on the single spacing chosen by MeshSpacingOption instead of
    ''' RegionLayerMeshSpacing.
    ''' </summary>
    Private _RegionMeshSpacingPerLayer As Boolean = False

End Class
End Namespace
