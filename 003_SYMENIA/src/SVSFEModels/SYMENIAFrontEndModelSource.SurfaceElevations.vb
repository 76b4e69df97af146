' Computes the model's extent and samples the elevations of its stacked surfaces for the front-end
' model source. The bounding-box routine builds one box from several sources: entity collections,
' site photos, the initial region, region polygons and circles, surface Z ranges and grid extents,
' and slope search geometry. A single includeInvisible switch chooses geometric over visible
' extents at every stage. Point queries read each surface through GetInterpolatedElevation on
' SurfaceEntities and treat NaN as outside that surface. Loops sized by SurfaceInfoList index
' SurfaceEntities with the same index, so both lists must list the surfaces in the same order.
' GetElevationsForOnePoint raises any surface that dips below the one beneath it, and its result
' feeds both the grid builder and PointOnSurface.
Option Strict Off
Option Explicit On

Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.CalroTec.SVGLBusiness.GeneralDEF
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.SVGLBusiness.GeologyMaterials
Imports SYMENIA.SVSBEMesh
Imports System.Math
Imports System.IO

Imports PlxDotNETAPI
Imports PlxDotNETAPI.Logging

Imports NLog

Namespace SVSFEModels
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

#Region "Model Settings Properties"
        ' <XmlElement("Model_Configurations")>
        ' Public GlobalModelSettings As SVSFEModelSettings

#End Region
#Region "Region Variables Properties"
        ''' <summary>
        ''' XmlArrayItem gives XmlSerializer the element type of the untyped ArrayList. Items of any
        ''' other type would not serialize.
        ''' </summary>
        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList
        ' <XmlArray("Surfaces")>
        ' <XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As Generic.List(Of OneSurface)
#End Region

#Region "Used in front end to define materials in back end"
        'XmlIgnore keeps this list out of the input file,
        'as the properties sections already supply that info
        ' <XmlIgnore>
        ' Public BEDataSource As SYMENIAAcuMeshDataSource
#End Region

#Region "Slope Analysis Variables"
        'Information for slope analysis
        ' Public slpSlope2D As EvneRa.S2D.Model.Slope2D

#End Region

        ''' <summary>
        ''' Builds the model extent in stages on one BoundingBox3d, and each Combine widens it. When
        ''' includeInvisible is True, each collection contributes Item1 of CalcBoundingBoxes and
        ''' hidden regions, surfaces and slope items count. When False, Item2 is used and only shown
        ''' items count. Later stages can overwrite Z outright, so the order of the stages decides
        ''' the final Z range.
        ''' </summary>
        Private Function GetModelGeometricBoundingBox(ByVal includeInvisible As Boolean) As BoundingBox3d
            ' Each collection recalculates its box before the Nothing checks below read its
            ' GeometricBoundingBox or VisibilityBoundingBox.
            UserEntities.RecalculateBoundingBox()
            InternalEntities.RecalculateBoundingBox()
            ExternalUserEntities1.RecalculateBoundingBox()
            ExternalUserEntities2.RecalculateBoundingBox()
            ' Stays Nothing when there are no site photos, which skips the photo step further
            ' down.
            Dim bbSitePhotos As BoundingBox3d = Nothing
            If Not (SitePhotos Is Nothing) Then
                bbSitePhotos = SitePhotos.GeometricBoundingBox
            End If
            Dim bb2D As BoundingBox2d
            Dim bb3D As New BoundingBox3d

            ' A collection whose cached box is Nothing adds nothing to the extent.
            If includeInvisible Then
                If (Not UserEntities.GeometricBoundingBox Is Nothing) Then bb3D.Combine(UserEntities.CalcBoundingBoxes(True).Item1)
                If (Not ExternalUserEntities1.GeometricBoundingBox Is Nothing) Then bb3D.Combine(ExternalUserEntities1.CalcBoundingBoxes(True).Item1)
                If (Not ExternalUserEntities2.GeometricBoundingBox Is Nothing) Then
                    Dim bb As BoundingBox3d = ExternalUserEntities2.CalcBoundingBoxes(True).Item1
                    If (bb Is Nothing = False) Then bb3D.Combine(bb)
                End If
            Else
                If (Not UserEntities.VisibilityBoundingBox Is Nothing) Then bb3D.Combine(UserEntities.CalcBoundingBoxes(True).Item2)
                If (Not ExternalUserEntities1.VisibilityBoundingBox Is Nothing) Then bb3D.Combine(ExternalUserEntities1.CalcBoundingBoxes(True).Item2)
                If (Not ExternalUserEntities2.VisibilityBoundingBox Is Nothing) Then bb3D.Combine(ExternalUserEntities2.CalcBoundingBoxes(True).Item2)
            End If

            If Not bbSitePhotos Is Nothing Then
                bb3D.Combine(bbSitePhotos)
                ' Outside 3D systems the Z range is reset to an inverted empty range (MinZ above
                ' MaxZ), which discards all Z gathered so far, photos included. For such models
                ' the surface stage then falls to its else branch, which sets Z to 0..1 unless
                ' DesZoom_Server is defined.
                If Me.SystemType <> SYSTEM_TYPE.THREE_DIMMENSION Then
                    bb3D.MinZ = Double.MaxValue
                    bb3D.MaxZ = Double.MinValue
                End If
            End If
            ' The default initial region's box is combined whether or not anything is shown.
            If Not DefaultInitialRegion Is Nothing Then
                bb3D.Combine(DefaultInitialRegion.BoundingBox)
            End If

            'region entities
            Dim hasRegionVisible As Boolean = False
            ' Regions are gathered in a separate 2D box. hasRegionVisible records whether any
            ' region contributed a point, and that later decides whether surface XY extents are
            ' added. A circle adds its bounding square: centre (10, 5) with radius 2 combines (8,
            ' 3) and (12, 7).
            bb2D = New BoundingBox2d
            For i As Integer = 0 To RegionInfoList.Count - 1
                Dim region As OneRegion = CType(RegionInfoList(i), OneRegion)
                For j As Integer = 0 To region.PolygonList.Count - 1
                    Dim reg_pol As OneRegionPolygon = CType(region.PolygonList(j), OneRegionPolygon)
                    For k As Integer = 0 To reg_pol.nVertex - 1
                        ' Show is tested per vertex, so a hidden region adds nothing unless
                        ' includeInvisible is set.
                        If includeInvisible OrElse region.Show Then
                            bb2D.Combine(CType(reg_pol.pVertex(k), Vector2d))
                            hasRegionVisible = True
                        End If
                    Next
                Next
                For j As Integer = 0 To region.CircleList.Count - 1
                    Dim reg_circle As OneRegionCircle = CType(region.CircleList(j), OneRegionCircle)
                    If includeInvisible OrElse region.Show Then
                        bb2D.Combine((reg_circle.point0.X - reg_circle.radius), (reg_circle.point0.Y - reg_circle.radius))
                        bb2D.Combine((reg_circle.point0.X + reg_circle.radius), (reg_circle.point0.Y + reg_circle.radius))
                        hasRegionVisible = True
                    End If
                Next
            Next
            ' A hidden-inclusive box always takes the region extent. Otherwise the region extent
            ' counts only in the front end, or in a back end whose data source is flagged
            ' SlopeBackEnd.
            If includeInvisible Then
                bb3D.Combine(bb2D)
            Else
                If GlobalSettings.IsFrontEnd _
                    OrElse (GlobalSettings.IsBackEnd AndAlso Not Me.BEDataSource Is Nothing AndAlso Me.BEDataSource.SlopeBackEnd) Then

                    bb3D.Combine(bb2D)
                End If
            End If

            'Surface
            If (includeInvisible OrElse GlobalSettings.IsFrontEnd _
                OrElse (GlobalSettings.IsBackEnd AndAlso Not Me.BEDataSource Is Nothing AndAlso Me.BEDataSource.SlopeBackEnd)) _
                AndAlso Me.SystemType = SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not Me.SurfaceInfoList Is Nothing Then
                ' This stage runs only for 3D models with a surface list. minZ and maxZ start
                ' inverted, so the first real value sets both. If nothing contributes, they stay
                ' at the extremes and the comparisons below leave bb3D unchanged.
                Dim minZ As Double = Double.MaxValue
                Dim maxZ As Double = Double.MinValue
                ' A model volume with data supplies the Z range directly. Otherwise each surface
                ' widens minZ and maxZ through GetOneRelativeSurfaceElevationMinMax, with hidden
                ' surfaces included only when includeInvisible is set.
                If Not Me.ModelVolumeCurrent Is Nothing AndAlso Me.ModelVolumeCurrent.Data.Count > 0 Then
                    minZ = Me.ModelVolume.BoundingBox.MinZ
                    maxZ = Me.ModelVolume.BoundingBox.MaxZ
                Else
                    For i As Integer = 0 To SurfaceInfoList.Count - 1
                        If includeInvisible OrElse SurfaceInfoList(i).ShowSurface Then
                            GetOneRelativeSurfaceElevationMinMax(Me.SurfaceInfoList, Nothing, i,
                        minZ, maxZ, 0)
                        End If
                    Next
                End If

                If bb3D.MinZ > minZ Then
                    bb3D.MinZ = minZ
                End If
                If bb3D.MaxZ < maxZ Then
                    bb3D.MaxZ = maxZ
                End If
                ' A surface is flagged void when AllRegionLayersAreVoid is true for its index.
                ' Surface XY extents are merged only when no region contributed or at least one
                ' layer is void, so visible solid regions alone otherwise define the plan extent.
                ' Void-layer surfaces are included even when hidden.
                Dim bCurrentLayerisVoid(Me.SurfaceInfoList.Count - 1) As Boolean
                Dim blnAnyVoidLayer As Boolean = False
                For i As Integer = 0 To SurfaceInfoList.Count - 1
                    bCurrentLayerisVoid(i) = Me.AllRegionLayersAreVoid(i)
                    blnAnyVoidLayer = blnAnyVoidLayer Or bCurrentLayerisVoid(i)
                Next
                If Not (hasRegionVisible AndAlso Not blnAnyVoidLayer) Then
                    For i As Integer = 0 To SurfaceInfoList.Count - 1
                        Dim oneSurfaceInfo As OneSurface = SurfaceInfoList(i)
                        If includeInvisible OrElse oneSurfaceInfo.ShowSurface OrElse bCurrentLayerisVoid(i) Then
                            Select Case oneSurfaceInfo.SurfaceOption
                                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                                    ' Empty grids are skipped. The first and last grid coordinates
                                    ' are taken as minimum and maximum, so GridXs and GridYs are
                                    ' expected in ascending order. Only X and Y are widened here
                                    ' because Z was set above.
                                    If oneSurfaceInfo.GridXs.Count <= 0 OrElse oneSurfaceInfo.GridYs.Count <= 0 Then
                                        Continue For
                                    End If
                                    If bb3D.MinX > oneSurfaceInfo.GridXs(0) Then bb3D.MinX = oneSurfaceInfo.GridXs(0)
                                    If bb3D.MaxX < oneSurfaceInfo.GridXs(oneSurfaceInfo.GridXs.Count - 1) Then
                                        bb3D.MaxX = oneSurfaceInfo.GridXs(oneSurfaceInfo.GridXs.Count - 1)
                                    End If
                                    If bb3D.MinY > oneSurfaceInfo.GridYs(0) Then bb3D.MinY = oneSurfaceInfo.GridYs(0)
                                    If bb3D.MaxY < oneSurfaceInfo.GridYs(oneSurfaceInfo.GridYs.Count - 1) Then
                                        bb3D.MaxY = oneSurfaceInfo.GridYs(oneSurfaceInfo.GridYs.Count - 1)
                                    End If
                                ' Mesh surfaces contribute all their nodes in X, Y and Z.
                                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                                    bb3D.Combine(oneSurfaceInfo.MeshNodes)
                            End Select
                        End If
                    Next
                End If
            Else
#If Not DesZoom_Server Then
                ' Without a surface stage, Z is forced to 0..1, overwriting any Z gathered
                ' earlier, unless DesZoom_Server is defined at compile time.
                bb3D.MinZ = 0
                bb3D.MaxZ = 1
#End If
            End If

            'Slip Grid 
            If (GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA OrElse
            (GlobalSettings.IsBackEnd AndAlso Not Me.BEDataSource Is Nothing AndAlso Me.BEDataSource.SlopeBackEnd)) Then
                ' 2D slope search geometry counts only for the EVNERA software or a slope back
                ' end, and it needs the slope model and its analysis settings. The configured
                ' search method picks which geometry is read, and all of it goes into its own 2D
                ' box before merging.
                If Not Me.slpSlope2D Is Nothing AndAlso
                    Not Me.GlobalModelSettings Is Nothing AndAlso
                    Not Me.GlobalModelSettings.SlopeAnalysisSettings Is Nothing Then
                    Dim bbSlope As New BoundingBox2d
                    Select Case Me.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod
                        ' The grid-based methods add all four corners of the centre grid, so a
                        ' rotated or skewed grid is still fully enclosed.
                        Case EvneRa.Common.Constant.SEARCH_METHOD.GridRadius, EvneRa.Common.Constant.SEARCH_METHOD.GridandPoint, EvneRa.Common.Constant.SEARCH_METHOD.GridandLine
                            If Not Me.slpSlope2D.CenterRadiusGrid Is Nothing _
                            AndAlso Not Me.slpSlope2D.CenterRadiusGrid.CenterGrid Is Nothing Then
                                Dim grid As EvneRa.Common.Slope_DEF.Grid = Me.slpSlope2D.CenterRadiusGrid.CenterGrid
                                If includeInvisible OrElse grid.Show Then
                                    bbSlope.Combine(grid.BottomLeft.X, grid.BottomLeft.Y)
                                    bbSlope.Combine(grid.BottomRight.X, grid.BottomRight.Y)
                                    bbSlope.Combine(grid.TopRight.X, grid.TopRight.Y)
                                    bbSlope.Combine(grid.TopLeft.X, grid.TopLeft.Y)
                                End If
                                grid = Nothing
                            End If
                        ' Specified surfaces skip any centre or vertex at exactly (0, 0), so a
                        ' point at the origin never widens the box.
                        Case EvneRa.Common.Constant.SEARCH_METHOD.FullySpecified
                            If Not Me.slpSlope2D.CenterAndRadiusSlipSurfaceList Is Nothing _
                            AndAlso Me.slpSlope2D.CenterAndRadiusSlipSurfaceList.Count > 0 Then
                                For Each circleSurface As EvneRa.Common.Slope_DEF.Circular_Surface In Me.slpSlope2D.CenterAndRadiusSlipSurfaceList
                                    If includeInvisible OrElse circleSurface.Show Then
                                        If circleSurface.CenterPoint.X <> 0 OrElse circleSurface.CenterPoint.Y <> 0 Then _
                                    bbSlope.Combine(circleSurface.CenterPoint.X, circleSurface.CenterPoint.Y)
                                    End If
                                Next
                            End If
                            If Not Me.slpSlope2D.ThreePointsSlipSurfaceList Is Nothing _
                            AndAlso Me.slpSlope2D.ThreePointsSlipSurfaceList.Count > 0 Then
                                For Each circleSurface As EvneRa.Common.Slope_DEF.Circular_Surface In Me.slpSlope2D.ThreePointsSlipSurfaceList
                                    If includeInvisible OrElse circleSurface.Show Then
                                        ' Three-point surfaces contribute each of their nVertex
                                        ' points rather than a centre.
                                        For j As Integer = 0 To circleSurface.nVertex - 1
                                            If circleSurface.pVertex(j).X <> 0 OrElse circleSurface.pVertex(j).Y <> 0 Then _
                                       bbSlope.Combine(circleSurface.pVertex(j).X, circleSurface.pVertex(j).Y)
                                        Next
                                    End If
                                Next
                            End If
                    End Select
                    bb3D.Combine(bbSlope)
                End If
                ' 3D slope geometry is gathered into its own box and merged only in the EVNERA
                ' front end. In any back end nothing from slpSlope3D is combined.
                If Not Me.slpSlope3D Is Nothing AndAlso
                    Not Me.GlobalModelSettings Is Nothing AndAlso
                    Not Me.GlobalModelSettings.SlopeAnalysisSettings Is Nothing Then
                    Dim bbSlope As New BoundingBox3d
                    ' The 3D slope search box is added only in the EVNERA front end.
                    If Not GlobalSettings.IsBackEnd AndAlso GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                        Select Case Me.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod
                            Case EvneRa.Common.Constant.SEARCH_METHOD.GridAndTangent
                                If Not Me.slpSlope3D.Centergrid Is Nothing Then
                                    Dim grid As EvneRa.Common.Slope_DEF.Grid_3D = Me.slpSlope3D.Centergrid
                                    If includeInvisible OrElse grid.Show Then
                                        ' Grids are left out when minY or maxY is at or below
                                        ' -Single.MaxValue, or when all six limits are zero
                                        ' (Nothing for a Double).
                                        If Not (grid.minY <= -System.Single.MaxValue OrElse grid.maxY <= -System.Single.MaxValue) Then
                                            If Not (grid.minX = Nothing AndAlso grid.maxX = Nothing AndAlso grid.minY = Nothing AndAlso grid.maxY = Nothing AndAlso grid.minZ = Nothing AndAlso grid.maxZ = Nothing) Then
                                                ' Only the min and max corners are turned about Z,
                                                ' by the negative of the configured rotation angle
                                                ' around the rotation origin. The box then spans
                                                ' those two rotated points.
                                                Dim vecmin As New Vector3d(grid.minX, grid.minY, grid.minZ)
                                                vecmin.RotateZ(Me.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin, -Me.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
                                                Dim vecmax As New Vector3d(grid.maxX, grid.maxY, grid.maxZ)
                                                vecmax.RotateZ(Me.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin, -Me.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
                                                Call bbSlope.Combine(vecmin)
                                                Call bbSlope.Combine(vecmax)
                                            End If
                                        End If
                                    End If
                                    grid = Nothing
                                End If
                            Case EvneRa.Common.Constant.SEARCH_METHOD.FullySpecified3D
                                ' Ellipsoids count only when the ellipsoid option is checked, and
                                ' each adds just its rotated centre (x0, y0, z0), not its axes.
                                If Me.GlobalModelSettings.SlopeAnalysisSettings.blnChecked_Ellipsoid _
                            AndAlso (Not Me.slpSlope3D.Specified_EllipsoidList Is Nothing AndAlso Me.slpSlope3D.Specified_EllipsoidList.Count > 0) Then
                                    For Each ellipsoidSlope As EvneRa.Common.Slope_DEF.Ellipsoid In Me.slpSlope3D.Specified_EllipsoidList
                                        If Not ellipsoidSlope Is Nothing Then
                                            If includeInvisible OrElse ellipsoidSlope.Show Then
                                                Dim vector3d As New Vector3d(ellipsoidSlope.x0, ellipsoidSlope.y0, ellipsoidSlope.z0)
                                                vector3d.RotateZ(Me.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin, -Me.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
                                                Call bbSlope.Combine(vector3d)
                                            End If
                                        End If
                                    Next
                                End If
                        End Select
                        bb3D.Combine(bbSlope)
                    End If
                End If
            End If

            Return bb3D
        End Function

#Region "Calculate All Z Grids"
        ''' <summary>
        ''' Resamples every surface on one shared grid: the union of all X and Y coordinates from
        ''' DATA surfaces, deduplicated by exact equality and sorted. The four lists are
        ''' caller-owned outputs and are cleared or trimmed here, holding one inner Z list per
        ''' surface. Each inner list holds nx*ny points at index nx*j + i, with X varying fastest.
        ''' With 3 Xs and 2 Ys, point (i=1, j=1) sits at index 4. Without DATA surfaces the grid is
        ''' empty and the inner lists stay empty.
        ''' </summary>
        Public Sub CalculateZValuesForAllSurfaceGrids(ByVal allGridXs As Generic.List(Of Double),
                                                      ByVal allGridYs As Generic.List(Of Double),
                                                      ByVal allGridOriginalZs As Generic.List(Of Generic.List(Of GRID_Z)),
                                                      ByVal allGridFinalZs As Generic.List(Of Generic.List(Of GRID_Z)),
                                                      ByVal eliminateOverlaps As Boolean)
            allGridXs.Clear()
            allGridYs.Clear()
            ' Surplus inner lists from an earlier call are dropped so the outer lists match the
            ' current surface count. allGridFinalZs is trimmed by the same count, which assumes it
            ' had the same length.
            If allGridOriginalZs.Count > SurfaceInfoList.Count Then
                allGridOriginalZs.RemoveRange(SurfaceInfoList.Count, allGridOriginalZs.Count - SurfaceInfoList.Count)
                allGridFinalZs.RemoveRange(SurfaceInfoList.Count, allGridFinalZs.Count - SurfaceInfoList.Count)
            End If
            For i As Integer = 0 To SurfaceInfoList.Count - 1
                Dim surfaceInfo As OneSurface = SurfaceInfoList(i)
                If surfaceInfo.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    For Each dataX As Double In surfaceInfo.GridXs
                        If Not allGridXs.Contains(dataX) Then allGridXs.Add(dataX)
                    Next
                    For Each dataY As Double In surfaceInfo.GridYs
                        If Not allGridYs.Contains(dataY) Then allGridYs.Add(dataY)
                    Next
                End If
                ' Existing inner lists are cleared and reused, and missing ones are appended, so
                ' list index stays equal to surface index.
                If allGridOriginalZs.Count <= i Then
                    allGridOriginalZs.Add(New Generic.List(Of GeneralDEF.GRID_Z))
                    allGridFinalZs.Add(New Generic.List(Of GeneralDEF.GRID_Z))
                Else
                    allGridOriginalZs(i).Clear()
                    allGridFinalZs(i).Clear()
                End If
            Next
            allGridXs.Sort()
            allGridYs.Sort()
            ' Every inner list is first filled with default GRID_Z entries, so the indexed writes
            ' below have a slot for each grid point.
            For i As Integer = 0 To allGridXs.Count - 1
                For j As Integer = 0 To allGridYs.Count - 1
                    For Each allGridZs As Generic.List(Of GeneralDEF.GRID_Z) In allGridOriginalZs
                        Dim emptyGridZ As New GeneralDEF.GRID_Z
                        allGridZs.Add(emptyGridZ)
                    Next
                    For Each allGridZs As Generic.List(Of GeneralDEF.GRID_Z) In allGridFinalZs
                        Dim emptyGridZ As New GeneralDEF.GRID_Z
                        allGridZs.Add(emptyGridZ)
                    Next
                Next
            Next
            For i As Integer = 0 To allGridXs.Count - 1
                For j As Integer = 0 To allGridYs.Count - 1
                    Dim layerZs As GeneralDEF.GRID_Z()
                    ' With eliminateOverlaps, GetElevationsForOnePoint raises each surface that
                    ' falls below the one under it. Otherwise each surface is sampled on its own.
                    ' Both paths index SurfaceEntities by the SurfaceInfoList index.
                    If eliminateOverlaps Then
                        layerZs = GetElevationsForOnePoint(allGridXs(i), allGridYs(j))
                    Else
                        ReDim layerZs(SurfaceInfoList.Count - 1)
                        For k As Integer = 0 To SurfaceInfoList.Count - 1
                            layerZs(k) = GetElevationForOnePointAtOneSurface(k, allGridXs(i), allGridYs(j))
                        Next
                    End If
                    For l As Integer = 0 To SurfaceInfoList.Count - 1
                        allGridOriginalZs(l)(allGridXs.Count * j + i) = layerZs(l)
                        allGridFinalZs(l)(allGridXs.Count * j + i) = layerZs(l)
                        ' In the final lists, a point left unset on any surface above the first
                        ' copies the final entry of the surface below. A gap therefore inherits
                        ' from the nearest set surface beneath: set, unset, unset at one point
                        ' gives all three the first surface's entry. The original lists keep the
                        ' raw values.
                        If l > 0 Then
                            If allGridFinalZs(l)(allGridXs.Count * j + i).isSet = 0 Then
                                allGridFinalZs(l)(allGridXs.Count * j + i) = allGridFinalZs(l - 1)(allGridXs.Count * j + i)
                            End If
                        End If
                    Next
                Next
            Next
        End Sub
#End Region

#Region "Get Relative Surface Elevation MinMax"
        ''' <summary>
        ''' Widens the ByRef minZ and maxZ with one surface's elevations and returns True only if
        ''' either was changed. The surface comes from the first list when that list is not Nothing,
        ''' otherwise from the second. An empty list or an out-of-range index returns False with
        ''' both limits untouched. Callers seed minZ high and maxZ low, as the bounding-box routine
        ''' does with Double.MaxValue and Double.MinValue.
        ''' </summary>
        Private Function GetOneRelativeSurfaceElevationMinMax(ByVal surfaceInfoArrayList As Generic.List(Of OneSurface),
                                                             ByVal surfaceInfoTypedList As Generic.List(Of OneSurface),
                                                             ByVal surfaceIndex As Integer,
                                                             ByRef minZ As Double, ByRef maxZ As Double, ByVal sngRelative As Double) As Boolean
            Dim Surface As OneSurface = Nothing
            If Not surfaceInfoArrayList Is Nothing Then
                If surfaceInfoArrayList.Count <= 0 OrElse surfaceIndex < 0 OrElse surfaceIndex >= surfaceInfoArrayList.Count Then Return False
                Surface = surfaceInfoArrayList(surfaceIndex)
            ElseIf Not surfaceInfoTypedList Is Nothing Then
                If surfaceInfoTypedList.Count <= 0 OrElse surfaceIndex < 0 OrElse surfaceIndex >= surfaceInfoTypedList.Count Then Return False
                Surface = surfaceInfoTypedList(surfaceIndex)
            End If
            Dim blnReset As Boolean = False
            Select Case Surface.SurfaceOption
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                    ' A constant counts only if it is finite and lies within half of
                    ' Double.MaxValue either side of zero, so NaN, infinity and extreme values
                    ' never enter the range.
                    If Not Double.IsNaN(Surface.SurfaceConstant) AndAlso
                        Not Double.IsInfinity(Surface.SurfaceConstant) AndAlso
                        Surface.SurfaceConstant > -System.Double.MaxValue / 2 AndAlso
                        Surface.SurfaceConstant < System.Double.MaxValue / 2 Then
                        If minZ > Surface.SurfaceConstant Then
                            minZ = Surface.SurfaceConstant
                            blnReset = True
                        End If
                        If maxZ < Surface.SurfaceConstant Then
                            maxZ = Surface.SurfaceConstant
                            blnReset = True
                        End If
                    End If
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                    ' DATA grids store Z row by row with X fastest, at nGridXs*j + i, and only
                    ' points with isSet 1 count. With 4 Xs, point (i=2, j=1) reads GridZs(6).
                    Dim nGridXs As Integer = Surface.GridXs.Count
                    Dim nGridYs As Integer = Surface.GridYs.Count
                    For i As Integer = 0 To nGridXs - 1
                        For j As Integer = 0 To nGridYs - 1
                            Dim zGrid As GeneralDEF.GRID_Z = Surface.GridZs(nGridXs * j + i)
                            If zGrid.isSet = 1 Then
                                If minZ > zGrid.Z Then
                                    minZ = zGrid.Z
                                    blnReset = True
                                End If
                                If maxZ < zGrid.Z Then
                                    maxZ = zGrid.Z
                                    blnReset = True
                                End If
                            End If
                        Next
                    Next
                ' Mesh surfaces contribute every node's Z. A mesh with no node list leaves the
                ' range unchanged, and the function returns False.
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                    If Not Surface.MeshNodes Is Nothing Then
                        For i As Integer = 0 To Surface.MeshNodes.Count - 1
                            If minZ > Surface.MeshNodes(i).Z Then
                                minZ = Surface.MeshNodes(i).Z
                                blnReset = True
                            End If
                            If maxZ < Surface.MeshNodes(i).Z Then
                                maxZ = Surface.MeshNodes(i).Z
                                blnReset = True
                            End If
                        Next
                    End If

                ' Any other surface option shows a translated error dialog and returns False
                ' without touching the range.
                Case Else
                    MessageBox.Show(GlobalSettings.Language.Translate("theSurfaceTypeHasNotBeenHandledYet", Nothing, Nothing, Nothing, Nothing, Nothing),
                                    GlobalSettings.Language.Translate("GrowBoundingBox", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
            End Select

            Return blnReset
        End Function
#End Region

#Region "Surface Related Functions"

        ''' <summary>
        ''' Returns the highest interpolated elevation at (x, y) among SurfaceEntities, ignoring
        ''' surfaces that give NaN there. surfaceIndex is written only when a value is found. If no
        ''' surface covers the point, the result is NaN and surfaceIndex keeps the caller's value.
        ''' Ties keep the lower index because the comparison is strict.
        ''' </summary>
        Public Function GetTopElevationFromSurfaces(ByVal x As Double, ByVal y As Double,
                                                    Optional ByRef surfaceIndex As Integer = 0) As Double
            Dim maxZ As Double = System.Double.NaN
            For i As Integer = 0 To SurfaceEntities.Count - 1
                Dim z As Double = CType(SurfaceEntities(i), SYMENIA.SYMENIAEntities.GeometryNode).GetInterpolatedElevation(x, y, False)
                If Not Double.IsNaN(z) Then
                    If Double.IsNaN(maxZ) OrElse z > maxZ Then
                        maxZ = z
                        surfaceIndex = i
                    End If
                End If
            Next
            Return maxZ
        End Function


        ''' <summary>
        ''' Searches SurfaceEntities from the last entry down and returns the first non-NaN
        ''' interpolated elevation. The answer is therefore the topmost covering surface in list
        ''' order, not necessarily the highest Z, and NaN when none covers the point.
        ''' blnInsideBoundary holds that elevation here.
        ''' </summary>
        Public Function GetElevationAtTopDefinedSurface(ByVal x As Double, ByVal y As Double) As Double
            Dim theSurfaceEntity As SYMENIA.SYMENIAEntities.GeometryNode
            Dim blnInsideBoundary As Double = 0
            For i As Integer = Me.SurfaceEntities.Count - 1 To 0 Step -1
                theSurfaceEntity = CType(Me.SurfaceEntities(i), SYMENIA.SYMENIAEntities.GeometryNode)
                blnInsideBoundary = theSurfaceEntity.GetInterpolatedElevation(x, y, False)
                If Not Double.IsNaN(blnInsideBoundary) Then
                    Return blnInsideBoundary
                End If
            Next
            Return Double.NaN
        End Function

        ''' <summary>
        ''' Returns the entity that GetTopElevationFromSurfaces found highest, with its elevation in
        ''' z. surfaceIndex starts at 0, so when no surface covers the point, z is NaN and the first
        ''' entity is returned.
        ''' </summary>
        Public Function GetTopSurfaceAtPoint(ByVal x As Double, ByVal y As Double,
                                             Optional ByRef z As Double = 0) As GeometryNode
            Dim surfaceIndex As Integer
            z = GetTopElevationFromSurfaces(x, y, surfaceIndex)
            Return CType(Me.SurfaceEntities(surfaceIndex), SYMENIA.SYMENIAEntities.GeometryNode)
        End Function

        ''' <summary>
        ''' Samples every surface at (x0, y0), then makes the stack non-decreasing from the bottom
        ''' up. Where a surface lies at or below the one beneath it (within 1e-5) and the lower
        ''' point is set, the upper Z is raised to match. The pass runs upward, so raises carry on:
        ''' Zs 10, 8, 9 become 10, 10, 10. A raised point keeps its own isSet, and an unset lower
        ''' point (Z 0) never raises anything.
        ''' </summary>
        Public Function GetElevationsForOnePoint(x0 As Double, y0 As Double) As GeneralDEF.GRID_Z()
            Dim gridZs(Me.SurfaceInfoList.Count - 1) As GeneralDEF.GRID_Z
            For interfaceIndex As Integer = 0 To Me.SurfaceInfoList.Count - 1
                gridZs(interfaceIndex) = GetElevationForOnePointAtOneSurface(interfaceIndex,
                                                                              x0, y0)
            Next
            For i As Integer = 0 To Me.SurfaceInfoList.Count - 2
                If Math.Abs(gridZs(i).Z - gridZs(i + 1).Z) < 0.00001 OrElse gridZs(i).Z > gridZs(i + 1).Z Then
                    If gridZs(i).isSet = 1 Then _
                        gridZs(i + 1).Z = gridZs(i).Z
                End If
            Next

            Return gridZs
        End Function

        ''' <summary>
        ''' Samples the last entry of SurfaceEntities as the top surface and adds dblRelative to any
        ''' value found.
        ''' </summary>
        Public Function GetElevationForOnePointAtTopSurface(x0 As Double, y0 As Double,
                                               Optional ByVal dblRelative As Double = 0,
                                               Optional ByRef blnInsideBoundary As Boolean = False) As GeneralDEF.GRID_Z

            Return GetElevationForOnePointAtOneSurface(CType(Me.SurfaceEntities(Me.SurfaceEntities.Count - 1),
                                                               SYMENIA.SYMENIAEntities.GeometryNode), 0, x0, y0,
                                                        dblRelative, blnInsideBoundary)
        End Function

        ''' <summary>
        ''' Index form of the overload below. The constant is passed as 0, and it matters only if
        ''' the entity at surfaceIndex is Nothing.
        ''' </summary>
        Public Function GetElevationForOnePointAtOneSurface(ByVal surfaceIndex As Integer,
                                                             ByVal x0 As Double, ByVal y0 As Double,
                                                             Optional ByVal dblRelative As Double = 0,
                                                             Optional ByRef blnInsideBoundary As Boolean = False) As GeneralDEF.GRID_Z
            Return GetElevationForOnePointAtOneSurface(CType(Me.SurfaceEntities(surfaceIndex),
                                                             SYMENIA.SYMENIAEntities.GeometryNode), 0, x0, y0,
                                                       dblRelative, blnInsideBoundary)

        End Function

        ''' <summary>
        ''' With no geometry node, the result is always set, at constant + dblRelative. Otherwise
        ''' the node is interpolated at (x0, y0), and a NaN result means the point lies outside the
        ''' surface. In that case Z is stored as 0, isSet stays at its default and dblRelative is
        ''' not applied. blnInsideBoundary mirrors isSet on return. Example: an interpolated 12.5
        ''' with dblRelative 2 returns Z 14.5 with isSet 1.
        ''' </summary>
        Public Function GetElevationForOnePointAtOneSurface(geometryNode As SYMENIA.SYMENIAEntities.GeometryNode, constant As Double,
                                                             ByVal x0 As Double, ByVal y0 As Double,
                                                             ByVal dblRelative As Double,
                                                             Optional ByRef blnInsideBoundary As Boolean = False) As GeneralDEF.GRID_Z
            Dim zGrid As GeneralDEF.GRID_Z
            If geometryNode Is Nothing Then
                zGrid.isSet = 1
                zGrid.Z = constant + dblRelative
            Else
                zGrid.Z = geometryNode.GetInterpolatedElevation(x0, y0, False)
                If Not Double.IsNaN(zGrid.Z) Then
                    zGrid.isSet = 1
                    zGrid.Z += dblRelative
                Else
                    zGrid.Z = 0
                End If
            End If
            blnInsideBoundary = (zGrid.isSet = 1)
            Return zGrid
        End Function

        ''' <summary>
        ''' Returns the elevations bounding layer surfaceIndex: that surface as min and the next one
        ''' up as max. The check leaves room for surfaceIndex + 1, so the last surface has no layer
        ''' and yields False with min and max untouched. Values are raw samples, so a point outside
        ''' a surface reads 0, and min is not checked to lie below max.
        ''' </summary>
        Public Function GetElevationForOnePointAtOneLayer(ByVal surfaceIndex As Integer, ByVal x0 As Double, ByVal y0 As Double,
                                                           ByRef min As Double, ByRef max As Double) As Boolean
            If surfaceIndex < 0 OrElse surfaceIndex >= Me.SurfaceEntities.Count - 1 Then Return False
            min = Me.GetElevationForOnePointAtOneSurface(surfaceIndex,
                                                          x0, y0).Z
            max = Me.GetElevationForOnePointAtOneSurface(surfaceIndex + 1,
                                                          x0, y0).Z

            Return True
        End Function

        ''' <summary>
        ''' Tells whether z0 lies on one of the surfaces at (x0, y0), using the overlap-adjusted
        ''' elevations from GetElevationsForOnePoint. A point below the lowest surface or above the
        ''' highest counts as on it and returns True with index 0 or the last index. A point between
        ''' two surfaces returns False with surfaceIndex set to the lower one. With fewer than two
        ''' surfaces the loop never runs, and the result is False with surfaceIndex unchanged.
        ''' </summary>
        Public Function PointOnSurface(ByVal x0 As Double, ByVal y0 As Double, ByVal z0 As Double,
                                ByRef surfaceIndex As Integer) As Boolean
            ' The match tolerance is 0.00099, tightened to 1e-9 when the model box is under 1 unit
            ' in any direction, where 0.00099 would be a sizeable share of the model.
            Dim Tolerance As Double = 0.00099
            If (Me.BoundingBox.DeltaX < 1.0# OrElse Me.BoundingBox.DeltaY < 1.0# OrElse
                Me.BoundingBox.DeltaZ < 1.0#) Then
                Tolerance = 1E-09
            End If
            Dim gridZs As GeneralDEF.GRID_Z()
            gridZs = Me.GetElevationsForOnePoint(x0, y0)
            For i As Integer = 0 To Me.SurfaceInfoList.Count - 2
                If z0 < gridZs(0).Z Then
                    surfaceIndex = 0
                    Return True
                ElseIf z0 > gridZs(Me.SurfaceInfoList.Count - 1).Z Then
                    surfaceIndex = Me.SurfaceInfoList.Count - 1
                    Return True
                End If
                ' Surfaces are tested from the bottom, so a point within tolerance of both i and
                ' i+1 reports i. Example: elevations 0, 5, 10 with z0 = 7 returns False with index
                ' 1.
                If Math.Abs(z0 - gridZs(i).Z) < Tolerance Then
                    surfaceIndex = i
                    Return True
                ElseIf Math.Abs(z0 - gridZs(i + 1).Z) < Tolerance Then
                    surfaceIndex = i + 1
                    Return True
                ElseIf z0 > gridZs(i).Z AndAlso z0 < gridZs(i + 1).Z Then
                    surfaceIndex = i
                    Return False
                End If
            Next
            Return False

        End Function

        ''' <summary>
        ''' Returns the twelve edges of the model extents box, each as six values (x1, y1, z1, x2,
        ''' y2, z2). Entries 0–3 run along X, 4–7 along Y and 8–11 along Z. The extents come from
        ''' GetModelExtents, not from GetModelGeometricBoundingBox.
        ''' </summary>
        Public Function GetBoundaryBoxLines() As Double()()
            Dim line(11)() As Double
            Dim boxPointX(5) As Double
            Dim xmin, ymin, zmin, xmax, ymax, zmax As Double

            Dim extent As SVCommon.Geometry.BoundingBox3d = GetModelExtents()

            xmin = extent.MinX
            xmax = extent.MaxX
            ymin = extent.MinY
            ymax = extent.MaxY
            zmin = extent.MinZ
            zmax = extent.MaxZ
            ' line 1
            boxPointX(0) = xmin
            boxPointX(1) = ymax
            boxPointX(2) = zmin
            boxPointX(3) = xmax
            boxPointX(4) = ymax
            boxPointX(5) = zmin
            ' boxPointX is reused for every edge, so each entry stores a clone. Storing the array
            ' itself would leave all twelve entries pointing at the values of the last edge.
            line(0) = CType(boxPointX.Clone, Double())
            ' line 2
            boxPointX(0) = xmin
            boxPointX(1) = ymax
            boxPointX(2) = zmax
            boxPointX(3) = xmax
            boxPointX(4) = ymax
            boxPointX(5) = zmax
            line(1) = CType(boxPointX.Clone, Double())
            ' line 3
            boxPointX(0) = xmin
            boxPointX(1) = ymin
            boxPointX(2) = zmax
            boxPointX(3) = xmax
            boxPointX(4) = ymin
            boxPointX(5) = zmax
            line(2) = CType(boxPointX.Clone, Double())
            ' line 4
            boxPointX(0) = xmin
            boxPointX(1) = ymin
            boxPointX(2) = zmin
            boxPointX(3) = xmax
            boxPointX(4) = ymin
            boxPointX(5) = zmin
            line(3) = CType(boxPointX.Clone, Double())
            ' line 5
            boxPointX(0) = xmax
            boxPointX(1) = ymin
            boxPointX(2) = zmin
            boxPointX(3) = xmax
            boxPointX(4) = ymax
            boxPointX(5) = zmin
            line(4) = CType(boxPointX.Clone, Double())
            ' line 6
            boxPointX(0) = xmax
            boxPointX(1) = ymin
            boxPointX(2) = zmax
            boxPointX(3) = xmax
            boxPointX(4) = ymax
            boxPointX(5) = zmax
            line(5) = CType(boxPointX.Clone, Double())
            ' line 7
            boxPointX(0) = xmin
            boxPointX(1) = ymin
            boxPointX(2) = zmax
            boxPointX(3) = xmin
            boxPointX(4) = ymax
            boxPointX(5) = zmax
            line(6) = CType(boxPointX.Clone, Double())
            ' line 8
            boxPointX(0) = xmin
            boxPointX(1) = ymin
            boxPointX(2) = zmin
            boxPointX(3) = xmin
            boxPointX(4) = ymax
            boxPointX(5) = zmin
            line(7) = CType(boxPointX.Clone, Double())

            ' line 9
            boxPointX(0) = xmax
            boxPointX(1) = ymax
            boxPointX(2) = zmin
            boxPointX(3) = xmax
            boxPointX(4) = ymax
            boxPointX(5) = zmax
            line(8) = CType(boxPointX.Clone, Double())
            ' line 10
            boxPointX(0) = xmax
            boxPointX(1) = ymin
            boxPointX(2) = zmin
            boxPointX(3) = xmax
            boxPointX(4) = ymin
            boxPointX(5) = zmax
            line(9) = CType(boxPointX.Clone, Double())
            ' line 11
            boxPointX(0) = xmin
            boxPointX(1) = ymin
            boxPointX(2) = zmin
            boxPointX(3) = xmin
            boxPointX(4) = ymin
            boxPointX(5) = zmax
            line(10) = CType(boxPointX.Clone, Double())
            ' line 12
            boxPointX(0) = xmin
            boxPointX(1) = ymax
            boxPointX(2) = zmin
            boxPointX(3) = xmin
            boxPointX(4) = ymax
            boxPointX(5) = zmax
            line(11) = CType(boxPointX.Clone, Double())

            Return line
        End Function


#End Region
    End Class
End Namespace
