' Finds a reinforcement's support properties by ID and computes the end points of single bolts or
' piles and of evenly spaced groups of them in a 2D slope model. A pattern entry point sets the
' spacing and then calls the line generator. The generator walks stations along a reference line
' and asks the single-line routine for each line's start and end point. When asked to, the
' single-line routine uses a private trimmer to clip a line to the soil regions' polygon edges and
' circles and to get the boundary angle there. Results are written into the support's LinesList as
' consecutive start/end pairs, or returned through ByRef coordinates.
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports Shapefile

Namespace SVSFEModels.EvneRa.Common
Public Class Reinforcement
    ''' <summary>
    ''' Linear search over an untyped list for the first entry whose supportPropertyID equals
    ''' PropertyID; later duplicates are never reached. Each item is converted to
    ''' SUPPORT_PROPERTIES, so the list must hold only that type.
    ''' </summary>
    Public Shared Function GetReinforcementProperty(ByVal PropertyID As Integer, ByVal ReinforcementPropertyList As ArrayList, ByRef blnMessage As Boolean) As Slope_DEF.SUPPORT_PROPERTIES
        Dim nReinforcmentPropertys As Integer
        Dim iReinforcmentPropertys As Integer
        Dim oneReinfPropertys As Slope_DEF.SUPPORT_PROPERTIES

        'get slope reinforcement proeprty
        nReinforcmentPropertys = ReinforcementPropertyList.Count - 1
        ' The loop bound is Count - 1, so an empty list skips the loop and goes straight to the
        ' not-found path.
        For iReinforcmentPropertys = 0 To nReinforcmentPropertys
            oneReinfPropertys = ReinforcementPropertyList.Item(iReinforcmentPropertys)
            If oneReinfPropertys.supportPropertyID = PropertyID Then
                Return oneReinfPropertys
            End If
        Next

        'no such reinforcment poperty
        If blnMessage = True Then
            ' The error dialog is shown only while the caller's flag is True.
            Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("ReinforcementProperty{param1}HasNotBeDefined", CStr(PropertyID)), GlobalSettings.Language.Translate("ErrorInReinforcement"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The flag is ByRef, so clearing it here means a caller that reuses one flag across
            ' many lookups sees at most one error dialog for the whole batch.
            blnMessage = False
        End If

        ' On a miss the caller gets the type's default value, which it must be ready to handle.
        Return Nothing
    End Function
    ''' <summary>
    ''' Same first-match search and one-shot error dialog as the ArrayList overload, but for a typed
    ''' list, so no per-item conversion is needed.
    ''' </summary>
    Public Shared Function GetReinforcementProperty(ByVal PropertyID As Integer, ByVal ReinforcementPropertyList As List(Of Slope_DEF.SUPPORT_PROPERTIES), ByRef blnMessage As Boolean) As Slope_DEF.SUPPORT_PROPERTIES
        Dim nReinforcmentPropertys As Integer
        Dim iReinforcmentPropertys As Integer
        Dim oneReinfPropertys As Slope_DEF.SUPPORT_PROPERTIES

        'get slope reinforcement proeprty
        nReinforcmentPropertys = ReinforcementPropertyList.Count - 1
        For iReinforcmentPropertys = 0 To nReinforcmentPropertys
            oneReinfPropertys = ReinforcementPropertyList.Item(iReinforcmentPropertys)
            If oneReinfPropertys.supportPropertyID = PropertyID Then
                Return oneReinfPropertys
            End If
        Next

        'no such reinforcment poperty
        If blnMessage = True Then
            Windows.Forms.MessageBox.Show(GlobalSettings.Language.Translate("ReinforcementProperty{param1}HasNotBeDefined", CStr(PropertyID)), GlobalSettings.Language.Translate("ErrorInReinforcement"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            blnMessage = False
        End If

        Return Nothing
    End Function
    ''' <summary>
    ''' Silent variant of the lookup: a Nothing list is allowed, no dialog is ever shown, and a miss
    ''' yields a freshly constructed SUPPORT_PROPERTIES instead of the default value.
    ''' </summary>
    Public Shared Function GetSlopeReinforcementProperty(ByVal supportPropertyList As List(Of Slope_DEF.SUPPORT_PROPERTIES), ByVal propertyID As Integer) As Slope_DEF.SUPPORT_PROPERTIES
        If Not (supportPropertyList Is Nothing) Then
            For ipro As Integer = 0 To supportPropertyList.Count - 1
                Dim slopeReinforcement As Slope_DEF.SUPPORT_PROPERTIES
                slopeReinforcement = supportPropertyList.Item(ipro)
                If slopeReinforcement.supportPropertyID = propertyID Then
                    Return slopeReinforcement
                End If
            Next
        End If
        Return New Slope_DEF.SUPPORT_PROPERTIES 'new reinf properties with no material
    End Function
    ''' <summary>
    ''' Clips the first segment of CurrentReinforcement to the soil regions by replacing entries of
    ''' its LinesList in place. Only the segment's inside/outside status decides whether anything
    ''' changes.
    ''' </summary>
    Public Shared Sub GenerateSlopeReinforcementPoints(ByVal svFEModelDataSource As SYMENIAFrontEndModelSource, ByVal CurrentReinforcement As Slope_DEF.SUPPORT)
        Dim reinforcementList As New ArrayList
        Dim p0, p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D
        Dim regionInfoList As ArrayList
        Dim systemType As GeneralDEF.SYSTEM_TYPE

        ' LinesList must hold at least two points; only the first pair is examined and rewritten.
        p0 = CurrentReinforcement.LinesList(0)
        p1 = CurrentReinforcement.LinesList(1)

        systemType = svFEModelDataSource.SystemType
        regionInfoList = svFEModelDataSource.RegionInfoList
        ' Each end point is tested against all regions of the model for the current system type;
        ' the result decides which branch below runs.
        Dim pOnPolygon1 As Boolean = SYMENIAUtilities.Geometry.PointInsideRegions(systemType, regionInfoList, p0.X, p0.Y, 0, 0, False, False)
        Dim pOnPolygon2 As Boolean = SYMENIAUtilities.Geometry.PointInsideRegions(svFEModelDataSource.SystemType, svFEModelDataSource.RegionInfoList, p1.X, p1.Y, 0, 0, False, False)
        ' When p0 is outside and p1 inside, the outside start point is replaced by the crossing
        ' point, so the kept part runs from the boundary to p1.
        If pOnPolygon1 = False AndAlso pOnPolygon2 = True Then
            'p0 outside, p1 inside
            CurrentReinforcement.LinesList(0) = SYMENIAUtilities.Geometry.LinePolygonIntersection_EvneRa(svFEModelDataSource, p0, p1, pOnPolygon1, pOnPolygon2)
        ElseIf pOnPolygon1 = True AndAlso pOnPolygon2 = True Then
            'both inside
        ElseIf (pOnPolygon1 = True AndAlso pOnPolygon2 = False) Then
            'p0 inside, p1 outside
            CurrentReinforcement.LinesList(0) = SYMENIAUtilities.Geometry.LinePolygonIntersection_EvneRa(svFEModelDataSource, p0, p1, pOnPolygon1, pOnPolygon2)
            ' In this branch LinesList(0) becomes the crossing point and LinesList(1) becomes the
            ' original inside point p0. The stored line then runs from the boundary to p0, and p1
            ' is dropped.
            CurrentReinforcement.LinesList(1) = p0
        ElseIf pOnPolygon1 = False AndAlso pOnPolygon2 = False Then
            'both outside
        End If
    End Sub
    ''' <summary>
    ''' Computes the part of segment p0–p1 that lies in the soil and the boundary angle where it
    ''' crosses. Results go out through xs/ys (start), xe/ye (end), bAngle and regionIndex. If
    ''' neither end point lies in any region, only the default start/end values below are written,
    ''' and bAngle and regionIndex keep their incoming values.
    ''' </summary>
    Private Shared Sub GenerateSlopeReinforcementPoints(ByVal svFEModelDataSource As SYMENIAFrontEndModelSource, ByVal p0 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D _
                                                        , ByRef xs As Double, ByRef ys As Double, ByRef xe As Double, ByRef ye As Double, ByRef bAngle As Double, ByRef regionIndex As Integer)
        Dim si As Integer
        Dim li As Integer
        Dim pi As Integer
        Dim cx, cy As Double
        Dim inter_x3, inter_y3 As Double
        Dim point_distance As Double
        ' Squared distance of the best crossing so far; it starts at Double.MaxValue so the first
        ' crossing found always wins.
        Dim min_distance As Double = Double.MaxValue

        ' Defaults: with no qualifying crossing, the outputs are the untrimmed input segment.
        xs = p0.X
        ys = p0.Y
        xe = p1.X
        ye = p1.Y

        Dim p0_intersect As Boolean = False
        Dim regionIndex0, regionIndex1 As Integer
        Dim p0_Insidepolygon1 As Boolean = SYMENIAUtilities.Geometry.PointInsideRegions(svFEModelDataSource.SystemType, svFEModelDataSource.RegionInfoList, p0.X, p0.Y, regionIndex0, 0, p0_intersect, False)
        Dim p1_intersect As Boolean = False
        Dim p1_Insidepolygon1 As Boolean = SYMENIAUtilities.Geometry.PointInsideRegions(svFEModelDataSource.SystemType, svFEModelDataSource.RegionInfoList, p1.X, p1.Y, regionIndex1, 0, p1_intersect, False)
        If p0_Insidepolygon1 OrElse p1_Insidepolygon1 Then
            ' Regions and their polygons are scanned from last to first. A later qualifying
            ' crossing overwrites regionIndex and bAngle, so the value that survives comes from
            ' the last qualifying match in this scan order.
            For si = svFEModelDataSource.RegionInfoList.Count - 1 To 0 Step -1
                Dim soilRegion As OneRegion = svFEModelDataSource.RegionInfoList.Item(si)
                For pi = soilRegion.PolygonList.Count - 1 To 0 Step -1
                    Dim pPolygon As OneRegionPolygon = soilRegion.PolygonList.Item(pi)
                    For li = 0 To pPolygon.nVertex - 1
                        Dim pLine As OneRegionPoint = pPolygon.pVertex(li)
                        cx = pLine.X
                        cy = pLine.Y
                        ' The Mod wraps the last vertex back to vertex 0, so the closing edge of
                        ' each polygon is also tested.
                        Dim pNextLine As OneRegionPoint = pPolygon.pVertex((li + 1) Mod (pPolygon.nVertex))
                        inter_x3 = pNextLine.X
                        inter_y3 = pNextLine.Y
                        ' Side effect: every vertex visited has its LineSelected flag cleared,
                        ' whether or not its edge intersects.
                        pNextLine.LineSelected = False
                        ' inter_x3/inter_y3 hold the edge end vertex on input and are also passed
                        ' as the last two arguments, which per the comment below leave them
                        ' holding the crossing point.
                        Dim blnIntersected As Boolean = SYMENIAUtilities.Geometry.LineLine2DIntersected(p0.X, p0.Y, p1.X, p1.Y, cx, cy, inter_x3, inter_y3, inter_x3, inter_y3)
                        If blnIntersected = True Then
                            Dim blnFind As Boolean = False
                            'reinforcement intersect to soil boundary
                            'the inter_x3, inter_y3 is the intercept point
                            If p0_Insidepolygon1 AndAlso Not p1_Insidepolygon1 Then
                                ' A squared distance of 0.001 or less (about 0.0316 units) counts
                                ' as the crossing being the start point itself, so the segment is
                                ' not shortened.
                                If (p0.X - inter_x3) * (p0.X - inter_x3) + (p0.Y - inter_y3) * (p0.Y - inter_y3) <= 0.001 Then
                                    'inter point is the start point
                                    blnFind = True
                                    regionIndex = si
                                Else
                                    'intermidate point in p0, p1
                                    point_distance = (p1.X - inter_x3) * (p1.X - inter_x3) + (p1.Y - inter_y3) * (p1.Y - inter_y3)
                                    ' With p0 inside and p1 outside, the crossing closest to p1
                                    ' wins. For example, p0=(0,0), p1=(10,0) and crossings at x=4
                                    ' and x=7 give squared distances 36 and 9, so the end becomes
                                    ' (7,0).
                                    If point_distance < min_distance Then
                                        xs = p0.X
                                        ys = p0.Y
                                        xe = inter_x3 : ye = inter_y3
                                        min_distance = point_distance
                                        blnFind = True
                                        regionIndex = si
                                    End If
                                End If
                            End If
                            ' Mirror case with p1 inside: the crossing nearest the outside start
                            ' p0 becomes the new start, and p1 stays the end.
                            If p1_Insidepolygon1 AndAlso Not p0_Insidepolygon1 Then
                                If (p1.X - inter_x3) * (p1.X - inter_x3) + (p1.Y - inter_y3) * (p1.Y - inter_y3) <= 0.001 Then
                                    'inter point is the end point
                                    blnFind = True
                                    regionIndex = si
                                Else
                                    'intermidate point in p0, p1
                                    point_distance = (p0.X - inter_x3) * (p0.X - inter_x3) + (p0.Y - inter_y3) * (p0.Y - inter_y3)
                                    If point_distance < min_distance Then
                                        xs = inter_x3 : ys = inter_y3
                                        xe = p1.X : ye = p1.Y
                                        min_distance = point_distance
                                        blnFind = True
                                        regionIndex = si
                                    End If
                                End If
                            End If
                            ' With both ends inside, the segment is never shortened. A crossing
                            ' only counts here when it sits on an end point, which marks that end
                            ' as lying on a boundary edge.
                            If p0_Insidepolygon1 AndAlso p1_Insidepolygon1 Then
                                point_distance = (p1.X - inter_x3) * (p1.X - inter_x3) + (p1.Y - inter_y3) * (p1.Y - inter_y3)
                                If point_distance < 0.001 Then
                                    xs = p0.X : ys = p0.Y
                                    xe = p1.X : ye = p1.Y
                                    min_distance = point_distance
                                    blnFind = True
                                    regionIndex = si
                                End If
                                point_distance = (p0.X - inter_x3) * (p0.X - inter_x3) + (p0.Y - inter_y3) * (p0.Y - inter_y3)
                                If point_distance < 0.001 Then
                                    xs = p0.X : ys = p0.Y
                                    xe = p1.X : ye = p1.Y
                                    min_distance = point_distance
                                    blnFind = True
                                    regionIndex = si
                                End If
                            End If
                            ' Only a qualifying crossing updates the boundary angle.
                            If blnFind = True Then
                                Dim point_Start, point_END As Integer
                                ' A pointsDirection of 0 means the polygon's winding has not been
                                ' tested yet. The result is stored on the polygon so later calls
                                ' reuse it.
                                If pPolygon.pointsDirection = 0 Then
                                    pPolygon.pointsDirection = SYMENIAUtilities.Geometry.TestPolygonCCWorCW(pPolygon.nVertex, pPolygon.pVertex)
                                End If
                                ' The edge direction is taken from li to li+1 for clockwise
                                ' polygons and reversed otherwise, so bAngle follows the same
                                ' sense along the boundary whatever the polygon's stored vertex
                                ' order.
                                If pPolygon.pointsDirection = SYMENIAUtilities.Geometry.POINTS_DIRECTION.CW Then
                                    point_Start = li
                                    point_END = (li + 1) Mod (pPolygon.nVertex)
                                Else
                                    point_Start = (li + 1) Mod (pPolygon.nVertex)
                                    point_END = li
                                End If
                                bAngle = S2D.Geometry.LineSegment_Angle(pPolygon.pVertex(point_Start).X, pPolygon.pVertex(point_Start).Y, pPolygon.pVertex(point_END).X, pPolygon.pVertex(point_END).Y)
                            End If
                        End If
                    Next li
                Next pi

                ' Circles are tested against the segment as already trimmed by the polygon edges,
                ' since pmj/pmj1 are built from the current xs..ye values.
                For ci = soilRegion.CircleList.Count - 1 To 0 Step -1
                    Dim pmj As New OneRegionPoint
                    Dim pmj1 As New OneRegionPoint
                    ' The nearest-crossing search restarts for each circle, so a circle crossing
                    ' is not compared against earlier polygon distances.
                    min_distance = Double.MaxValue
                    pmj.X = xs : pmj.Y = ys
                    pmj1.X = xe : pmj1.Y = ye
                    Dim pCircle As OneRegionCircle = soilRegion.CircleList.Item(ci)
                    Dim blnStart_InCircle As Boolean = SYMENIAUtilities.Geometry.PointInsideCircle(pCircle.point0.X, pCircle.point0.Y, pCircle.radius, pmj.X, pmj.Y) OrElse SYMENIAUtilities.Geometry.IsPointOnCircle(New SVCommon.Geometry.Vector2d(pmj.X, pmj.Y), New SVCommon.Geometry.Vector2d(pCircle.point0.X, pCircle.point0.Y), pCircle.radius)
                    Dim blnEnd_InCircle As Boolean = SYMENIAUtilities.Geometry.PointInsideCircle(pCircle.point0.X, pCircle.point0.Y, pCircle.radius, pmj1.X, pmj1.Y) OrElse SYMENIAUtilities.Geometry.IsPointOnCircle(New SVCommon.Geometry.Vector2d(pmj1.X, pmj1.Y), New SVCommon.Geometry.Vector2d(pCircle.point0.X, pCircle.point0.Y), pCircle.radius)
                    Dim cInterpoints As List(Of OneRegionPoint) = SYMENIAUtilities.Geometry.LineWithCircleGeometryIntersection(pCircle, pmj, pmj1)
                    Dim pIntersection As OneRegionPoint = Nothing
                    For Each pPoint As OneRegionPoint In cInterpoints
                        ' A crossing counts as on the segment when its distances to both ends add
                        ' up to the segment length within 0.001. If several qualify, the last one
                        ' in the returned list is kept.
                        Dim dstr As Double = Math.Sqrt((pmj1.X - pmj.X) * (pmj1.X - pmj.X) + (pmj1.Y - pmj.Y) * (pmj1.Y - pmj.Y))
                        Dim dt1 As Double = Math.Sqrt((pPoint.X - pmj.X) * (pPoint.X - pmj.X) + (pPoint.Y - pmj.Y) * (pPoint.Y - pmj.Y))
                        Dim dt2 As Double = Math.Sqrt((pmj1.X - pPoint.X) * (pmj1.X - pPoint.X) + (pmj1.Y - pPoint.Y) * (pmj1.Y - pPoint.Y))
                        If Math.Abs(dstr - (dt1 + dt2)) <= 0.001 Then
                            pIntersection = New OneRegionPoint
                            pIntersection.X = pPoint.X : pIntersection.Y = pPoint.Y
                        End If
                    Next
                    ' The same start/end trimming rules as for polygon edges are applied, with
                    ' inside-or-on-circle replacing the region test.
                    If Not (pIntersection Is Nothing) Then
                        'reinforcment intersect to soil boundary
                        'the pIntersection.X, pIntersection.Y is the intercept point
                        Dim blnFind As Boolean = False
                        If blnStart_InCircle AndAlso Not blnEnd_InCircle Then 'first point inside circle, end point outside
                            If (pmj.X - pIntersection.X) * (pmj.X - pIntersection.X) + (pmj.Y - pIntersection.Y) * (pmj.Y - pIntersection.Y) <= 0.001 Then
                                'inter point is the start point
                                blnFind = True
                                regionIndex = si
                            Else  'the first point is not on polygon point, choose the closest point on circle
                                point_distance = (pmj1.X - pIntersection.X) * (pmj1.X - pIntersection.X) + (pmj1.Y - pIntersection.Y) * (pmj1.Y - pIntersection.Y)
                                If point_distance < min_distance Then
                                    xs = pmj.X : ys = pmj.Y
                                    xe = pIntersection.X : ye = pIntersection.Y
                                    min_distance = point_distance
                                    blnFind = True
                                    regionIndex = si
                                End If
                            End If
                        End If
                        If blnEnd_InCircle AndAlso Not blnStart_InCircle Then
                            If (pmj1.X - pIntersection.X) * (pmj1.X - pIntersection.X) + (pmj1.Y - pIntersection.Y) * (pmj1.Y - pIntersection.Y) <= 0.001 Then
                                'inter point is the end point
                                blnFind = True
                                regionIndex = si
                            Else
                                'intermidate point in p0, p1
                                point_distance = (pmj.X - pIntersection.X) * (pmj.X - pIntersection.X) + (pmj.Y - pIntersection.Y) * (pmj.Y - pIntersection.Y)
                                If point_distance < min_distance Then
                                    xs = pIntersection.X : ys = pIntersection.Y
                                    xe = pmj1.X : ye = pmj1.Y
                                    min_distance = point_distance
                                    blnFind = True
                                    regionIndex = si
                                End If
                            End If
                        End If
                        If blnStart_InCircle AndAlso blnEnd_InCircle Then
                            point_distance = (pmj1.X - pIntersection.X) * (pmj1.X - pIntersection.X) + (pmj1.Y - pIntersection.Y) * (pmj1.Y - pIntersection.Y)
                            If point_distance < 0.001 Then
                                xs = pmj.X : ys = pmj.Y
                                xe = pmj1.X : ye = pmj1.Y
                                min_distance = point_distance
                                blnFind = True
                                regionIndex = si
                            End If
                            point_distance = (pmj.X - pIntersection.X) * (pmj.X - pIntersection.X) + (pmj.Y - pIntersection.Y) * (pmj.Y - pIntersection.Y)
                            If point_distance < 0.001 Then
                                xs = pmj.X : ys = pmj.Y
                                xe = pmj1.X : ye = pmj1.Y
                                min_distance = point_distance
                                blnFind = True
                                regionIndex = si
                            End If
                        End If
                        If blnFind = True Then
                            ' The circle's boundary angle is the angle from the crossing point to
                            ' the centre plus 90 degrees, wrapped into 0 to under 360. For
                            ' example, a raw 300 becomes 390 and then 30.
                            Dim bAngleTemp As Double = S2D.Geometry.LineSegment_Angle(pIntersection.X, pIntersection.Y, pCircle.point0.X, pCircle.point0.Y)
                            bAngle = bAngleTemp + 90
                            If bAngle >= 360 Then bAngle = bAngle - 360
                            If bAngle < 0 Then bAngle = bAngle + 360
                        End If
                    Else 'outside
                        ' With no crossing on this circle, bAngle is set to the direction of the
                        ' current segment itself. This replaces any edge angle found earlier for
                        ' every circle that the segment misses.
                        bAngle = S2D.Geometry.LineSegment_Angle(pmj.X, pmj.Y, pmj1.X, pmj1.Y)
                    End If
                Next ci
            Next si
        End If
    End Sub

    ''' <summary>
    ''' Sets up a bolt/pile group along reference line ps–pe and fills supportPattern.LinesList
    ''' through the line generator. It returns early, leaving the list untouched, when the measured
    ''' length is zero or the count or spacing is invalid.
    ''' </summary>
    Public Shared Sub GetReinforcementPatternLineEndPoints(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal supportPattern As Slope_DEF.SUPPORT, ByVal ps As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal pe As SVCommon.Geometry.SIMPLE_2D_POINT_D)
        'generate each line end points of the bolt/pile group from the start point and end point of the refernece line and the distance
        'reference line ps, pe are in the slope boundary
        Dim referenceLineLen As Double

        Select Case supportPattern.SpaceIndex
            Case Slope_DEF.REINFORCEMENT_SPACE.BOUNDARY
                ' BOUNDARY spacing is measured along the line itself, HORIZONTAL along X only and
                ' VERTICAL along Y only. The CSng conversion rounds the boundary length to single
                ' precision. Any other SpaceIndex leaves the length at 0 and exits below.
                referenceLineLen = CSng(Math.Sqrt((pe.X - ps.X) * (pe.X - ps.X) + (pe.Y - ps.Y) * (pe.Y - ps.Y)))
            Case Slope_DEF.REINFORCEMENT_SPACE.HORIZONTAL
                referenceLineLen = Math.Abs(pe.X - ps.X)
            Case Slope_DEF.REINFORCEMENT_SPACE.VERTICAL
                referenceLineLen = Math.Abs(pe.Y - ps.Y)
        End Select

        If referenceLineLen = 0 Then Exit Sub

        'generate bolt/pile end points
        If supportPattern.blnDistance = False Then
            ' When the count is given, the spacing is derived so both ends get a line. For
            ' example, length 10 and 5 lines give spacing 2.5 and stations at 0, 2.5, 5, 7.5 and
            ' 10.
            If supportPattern.NumberofRF > 1 Then
                supportPattern.Distance = referenceLineLen / (supportPattern.NumberofRF - 1)
            Else
                MessageBox.Show("Support Pattern's number of lines should be greater than 1!", "Support", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If
        ' Covers both a distance entered directly and one derived above; spacing below 0.001 would
        ' make the stepping loops run nearly forever.
        If supportPattern.Distance < 0.001 Then
            MessageBox.Show("Support Pattern distance between supports should be greater than 0!", "Support Pattern", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'generate bolt/pile end points
        GenereateSupportPatternLines(svDataSource, supportPattern, referenceLineLen, ps, pe)
        If supportPattern.blnDistance = True Then
            ' When the spacing was given, the count is recomputed from the generated list, which
            ' holds two points per line. For example, length 10 and spacing 3 give stations 0, 3,
            ' 6 and 9, which is 8 points and 4 lines.
            supportPattern.NumberofRF = CInt(supportPattern.LinesList.Count / 2)
        End If
    End Sub
    ''' <summary>
    ''' Computes one bolt/pile line from start p0, using the chosen orientation, with length len or,
    ''' when len is -1, the p0–p1 distance. bAngle is an input for the boundary-based orientations.
    ''' With blnNewEndPoints set, the line is trimmed to the soil both before and after the end
    ''' point is computed.
    ''' </summary>
    Public Shared Sub GetReinforcementSingleLineEndPoints(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal blnNewEndPoints As Boolean, ByVal lineOrientation As LOAD_ORIENTATION, ByVal angleFrom As Double, ByVal p0 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D _
                                                          , ByRef xs As Double, ByRef ys As Double, ByRef xe As Double, ByRef ye As Double, ByRef bAngle As Double, ByRef regionIndex As Integer, Optional ByVal len As Double = -1)
        'generate each bolt/pile line end points from the start point and end point of the bolt/pile line
        Dim dx1, dy1 As Double
        Dim dirc As Integer = 1

        ' The first trim writes through p0.X/p0.Y and p1.X/p1.Y into this routine's own copies of
        ' the points, so the start and the default length below already reflect the clipped
        ' segment. It also refreshes bAngle and regionIndex.
        If blnNewEndPoints = True Then GenerateSlopeReinforcementPoints(svDataSource, p0, p1, p0.X, p0.Y, p1.X, p1.Y, bAngle, regionIndex)

        xs = p0.X : ys = p0.Y  'starting point

        ' For EVNERA with slip direction left to right, horizontal supports point toward negative
        ' X; for example p0.X 5 and len 3 give xe 2.
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SLOPE_DIRECTION.Left_To_Right Then
            dirc = -1
        End If

        ' The -1 sentinel means no explicit length; the distance is taken after any trimming
        ' above.
        If len = -1 Then len = Math.Sqrt((p1.X - p0.X) * (p1.X - p0.X) + (p1.Y - p0.Y) * (p1.Y - p0.Y)) 'length of the bolt/pile
        Select Case lineOrientation
            ' NONE keeps p1 as the end, so a caller that passes the same point twice gets a
            ' zero-length line.
            Case SVSFEModels.EvneRa.Common.Constant.LOAD_ORIENTATION.NONE 'end node is free
                xe = p1.X : ye = p1.Y
            Case LOAD_ORIENTATION.Horizontal
                xe = p0.X + len * dirc : ye = p0.Y
            Case LOAD_ORIENTATION.Vertical
                ' VERTICAL always points downward by len; the EVNERA direction flip applies to
                ' HORIZONTAL only.
                xe = p0.X : ye = p0.Y - len
            Case LOAD_ORIENTATION.Normal_to_Boundary
                ' Every branch of this case yields the offset (len·sin bAngle, −len·cos bAngle).
                ' Angles within 0.001 of 0, 90, 180 or 270 are handled exactly: 0 points down, 90
                ' to +X, 180 up and 270 to −X.
                If Math.Abs(bAngle - 0) < 0.001 Then
                    xe = p0.X : ye = p0.Y - len
                ElseIf Math.Abs(bAngle - 180) < 0.001 Then
                    xe = p0.X : ye = p0.Y + len
                ElseIf Math.Abs(bAngle - 90) < 0.001 Then
                    xe = p0.X + len : ye = p0.Y
                ElseIf Math.Abs(bAngle - 270) < 0.001 Then
                    xe = p0.X - len : ye = p0.Y
                ElseIf bAngle < 90 Then
                    ' For example, bAngle 30 and len 2 give dm1 = 1.732, dy1 = 1 and dx1 = 1.732,
                    ' so the end is 1 right of and 1.732 below p0.
                    Dim dm1 As Double = 1 / Math.Tan(bAngle / 180 * Math.PI)
                    dy1 = len / Math.Sqrt(dm1 * dm1 + 1)
                    dx1 = dm1 * dy1
                    xe = p0.X + dy1 : ye = p0.Y - dx1
                ElseIf bAngle > 90 AndAlso bAngle < 180 Then
                    Dim dm1 As Double = 1 / Math.Tan((180 - bAngle) / 180 * Math.PI)
                    dy1 = len / Math.Sqrt(dm1 * dm1 + 1)
                    dx1 = dm1 * dy1
                    xe = p0.X + dy1 : ye = p0.Y + dx1
                ElseIf bAngle > 180 AndAlso bAngle < 270 Then
                    Dim dm1 As Double = 1 / Math.Tan((bAngle - 180) / 180 * Math.PI)
                    dy1 = len / Math.Sqrt(dm1 * dm1 + 1)
                    dx1 = dm1 * dy1
                    xe = p0.X - dy1 : ye = p0.Y + dx1
                ElseIf bAngle > 270 Then
                    Dim dm1 As Double = 1 / Math.Tan((360 - bAngle) / 180 * Math.PI)
                    dy1 = len / Math.Sqrt(dm1 * dm1 + 1)
                    dx1 = dm1 * dy1
                    xe = p0.X - dy1 : ye = p0.Y - dx1
                End If
            Case LOAD_ORIENTATION.Angle_from_Boundary
                ' The sum a = angleFrom + bAngle is measured from +X, and every branch yields the
                ' offset (len·cos a, len·sin a). Exact multiples of 90, within 0.001, avoid
                ' trigonometric rounding.
                If Math.Abs(angleFrom + bAngle - 0) < 0.001 Then
                    xe = p0.X + len : ye = p0.Y
                ElseIf Math.Abs(angleFrom + bAngle - 180) < 0.001 OrElse Math.Abs(angleFrom + bAngle + 180) < 0.001 Then
                    xe = p0.X - len : ye = p0.Y
                ElseIf Math.Abs(angleFrom + bAngle - 90) < 0.001 Then
                    xe = p0.X : ye = p0.Y + len
                ElseIf Math.Abs(angleFrom + bAngle + 90) < 0.001 Then
                    xe = p0.X : ye = p0.Y - len
                ElseIf angleFrom + bAngle > 0 AndAlso angleFrom + bAngle < 90 Then
                    ' For example, angleFrom 20, bAngle 40 and len 10 give a = 60 and an end 5
                    ' right of and 8.66 above p0.
                    dx1 = len * Math.Cos((angleFrom + bAngle) / 180 * Math.PI)
                    xe = p0.X + dx1
                    dx1 = len * Math.Sin((angleFrom + bAngle) / 180 * Math.PI)
                    ye = p0.Y + dx1
                ElseIf angleFrom + bAngle < 0 AndAlso angleFrom + bAngle > -90 Then
                    dx1 = len * Math.Cos(-(angleFrom + bAngle) / 180 * Math.PI)
                    xe = p0.X + dx1
                    dx1 = len * Math.Sin(-(angleFrom + bAngle) / 180 * Math.PI)
                    ye = p0.Y - dx1
                ElseIf angleFrom + bAngle > 90 Then
                    dx1 = len * Math.Sin((angleFrom + bAngle - 90) / 180 * Math.PI)
                    xe = p0.X - dx1
                    dx1 = len * Math.Cos((angleFrom + bAngle - 90) / 180 * Math.PI)
                    ye = p0.Y + dx1
                ElseIf angleFrom + bAngle < -90 Then
                    dx1 = len * Math.Cos((angleFrom + bAngle + 180) / 180 * Math.PI)
                    xe = p0.X - dx1
                    dx1 = len * Math.Sin((angleFrom + bAngle + 180) / 180 * Math.PI)
                    ye = p0.Y - dx1
                End If
            Case LOAD_ORIENTATION.Angle_from_Horizontal
                ' Same scheme as above but with angleFrom alone, independent of the boundary
                ' angle.
                If Math.Abs(angleFrom - 0) < 0.001 Then
                    xe = p0.X + len : ye = p0.Y
                ElseIf Math.Abs(angleFrom - 180) < 0.001 OrElse Math.Abs(angleFrom + 180) < 0.001 Then
                    xe = p0.X - len : ye = p0.Y
                ElseIf Math.Abs(angleFrom - 90) < 0.001 Then
                    xe = p0.X : ye = p0.Y + len
                ElseIf Math.Abs(angleFrom + 90) < 0.001 Then
                    xe = p0.X : ye = p0.Y - len
                ElseIf angleFrom > 0 AndAlso angleFrom < 90 Then
                    dx1 = len * Math.Cos((angleFrom) / 180 * Math.PI)
                    xe = p0.X + dx1
                    dx1 = len * Math.Sin((angleFrom) / 180 * Math.PI)
                    ye = p0.Y + dx1
                ElseIf angleFrom < 0 AndAlso angleFrom > -90 Then
                    ' For example, angleFrom −30 and len 4 give an end 3.464 right of and 2 below
                    ' p0.
                    dx1 = len * Math.Cos(-(angleFrom) / 180 * Math.PI)
                    xe = p0.X + dx1
                    dx1 = len * Math.Sin(-angleFrom / 180 * Math.PI)
                    ye = p0.Y - dx1
                ElseIf angleFrom > 90 Then
                    dx1 = len * Math.Sin((angleFrom - 90) / 180 * Math.PI)
                    xe = p0.X - dx1
                    dx1 = len * Math.Cos((angleFrom - 90) / 180 * Math.PI)
                    ye = p0.Y + dx1
                ElseIf angleFrom < -90 Then
                    dx1 = len * Math.Cos((angleFrom + 180) / 180 * Math.PI)
                    xe = p0.X - dx1
                    dx1 = len * Math.Sin((angleFrom + 180) / 180 * Math.PI)
                    ye = p0.Y - dx1
                End If
        End Select
        ' The second trim clips the finished line to the soil and overwrites xs..ye, bAngle and
        ' regionIndex with the clipped result.
        If blnNewEndPoints = True Then
            p0.X = xs : p0.Y = ys
            p1.X = xe : p1.Y = ye
            GenerateSlopeReinforcementPoints(svDataSource, p0, p1, xs, ys, xe, ye, bAngle, regionIndex)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds CurrentReinforcement.LinesList from scratch: one station every Distance along
    ''' p0–p1, each turned into a start/end pair by the single-line routine. The stored Length and
    ''' AngleBoundary are used, and no trimming is done.
    ''' </summary>
    Private Shared Sub GenereateSupportPatternLines(ByVal svFEModelDataSource As SYMENIAFrontEndModelSource, ByVal CurrentReinforcement As Slope_DEF.SUPPORT, ByVal len As Double, ByVal p0 As SVCommon.Geometry.SIMPLE_2D_POINT_D, ByVal p1 As SVCommon.Geometry.SIMPLE_2D_POINT_D)
        Dim xs, ys As Double
        Dim regionIndex As Integer
        Dim d, d1 As Double
        Dim p2, p3, p4 As SVCommon.Geometry.SIMPLE_2D_POINT_D

        CurrentReinforcement.LinesList.Clear()
        ' A tolerance of one ten-thousandth of the spacing lets a station that falls exactly on
        ' the far end survive floating-point rounding in the stepping loop.
        d1 = CurrentReinforcement.Distance / 10000
        Select Case CurrentReinforcement.SpaceIndex
            Case Slope_DEF.REINFORCEMENT_SPACE.BOUNDARY
                ' Stations are placed by distance along the segment from p0, through the utility
                ' that returns the point at distance d.
                For d = 0 To len + d1 Step CurrentReinforcement.Distance
                    SYMENIAUtilities.Geometry.GetSlopeOnePoint_distance(p0, p1, d, xs, ys)
                    p2.X = xs : p2.Y = ys
                    ' p2 is passed as both ends and trimming is off, so the end depends only on
                    ' orientation, Length and AngleBoundary. AngleBoundary is passed ByRef but is
                    ' not changed, because the trimming path is skipped. p3/p4 are value copies,
                    ' so reusing them on the next station does not alter pairs already added.
                    GetReinforcementSingleLineEndPoints(svFEModelDataSource, False, CurrentReinforcement.Orientation, CurrentReinforcement.AngleFrom, p2, p2, p3.X, p3.Y, p4.X, p4.Y, CurrentReinforcement.AngleBoundary, regionIndex, CurrentReinforcement.Length)
                    CurrentReinforcement.LinesList.Add(p3)
                    CurrentReinforcement.LinesList.Add(p4)
                Next
            Case Slope_DEF.REINFORCEMENT_SPACE.HORIZONTAL
                ' Stepping runs from p0 toward p1 in either X direction. Equal X values produce no
                ' stations, though a zero horizontal length has already caused an exit earlier.
                If p0.X < p1.X Then
                    For xs = p0.X To p1.X + d1 Step CurrentReinforcement.Distance
                        ' Y is linearly interpolated on p0–p1. For example, p0=(0,0), p1=(6,3) and
                        ' spacing 2 give stations (0,0), (2,1), (4,2) and (6,3).
                        ys = p1.Y - (p1.X - xs) / (p1.X - p0.X) * (p1.Y - p0.Y)
                        p2.X = xs : p2.Y = ys
                        GetReinforcementSingleLineEndPoints(svFEModelDataSource, False, CurrentReinforcement.Orientation, CurrentReinforcement.AngleFrom, p2, p2, p3.X, p3.Y, p4.X, p4.Y, CurrentReinforcement.AngleBoundary, regionIndex, CurrentReinforcement.Length)
                        CurrentReinforcement.LinesList.Add(p3)
                        CurrentReinforcement.LinesList.Add(p4)
                    Next
                ElseIf p0.X > p1.X Then
                    ' With p0 to the right, the step is negative and the tolerance is subtracted,
                    ' so the far end is still reached.
                    For xs = p0.X To p1.X - d1 Step -CurrentReinforcement.Distance
                        ys = p1.Y - (p1.X - xs) / (p1.X - p0.X) * (p1.Y - p0.Y)
                        p2.X = xs : p2.Y = ys
                        GetReinforcementSingleLineEndPoints(svFEModelDataSource, False, CurrentReinforcement.Orientation, CurrentReinforcement.AngleFrom, p2, p2, p3.X, p3.Y, p4.X, p4.Y, CurrentReinforcement.AngleBoundary, regionIndex, CurrentReinforcement.Length)
                        CurrentReinforcement.LinesList.Add(p3)
                        CurrentReinforcement.LinesList.Add(p4)
                    Next
                End If
            Case Slope_DEF.REINFORCEMENT_SPACE.VERTICAL
                If p0.Y < p1.Y Then
                    ' Same as the horizontal case with the roles of X and Y swapped: stepping in Y
                    ' and interpolating X on p0–p1.
                    For ys = p0.Y To p1.Y + d1 Step CurrentReinforcement.Distance
                        xs = p1.X - (p1.Y - ys) / (p1.Y - p0.Y) * (p1.X - p0.X)
                        p2.X = xs : p2.Y = ys
                        GetReinforcementSingleLineEndPoints(svFEModelDataSource, False, CurrentReinforcement.Orientation, CurrentReinforcement.AngleFrom, p2, p2, p3.X, p3.Y, p4.X, p4.Y, CurrentReinforcement.AngleBoundary, regionIndex, CurrentReinforcement.Length)
                        CurrentReinforcement.LinesList.Add(p3)
                        CurrentReinforcement.LinesList.Add(p4)
                    Next
                ElseIf p0.Y > p1.Y Then
                    For ys = p0.Y To p1.Y - d1 Step -CurrentReinforcement.Distance
                        xs = p1.X - (p1.Y - ys) / (p1.Y - p0.Y) * (p1.X - p0.X)
                        p2.X = xs : p2.Y = ys
                        GetReinforcementSingleLineEndPoints(svFEModelDataSource, False, CurrentReinforcement.Orientation, CurrentReinforcement.AngleFrom, p2, p2, p3.X, p3.Y, p4.X, p4.Y, CurrentReinforcement.AngleBoundary, regionIndex, CurrentReinforcement.Length)
                        CurrentReinforcement.LinesList.Add(p3)
                        CurrentReinforcement.LinesList.Add(p4)
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns the index of the first support flagged Selected. With none selected it falls back to
    ''' the last support, and it returns -1 for a Nothing or empty list.
    ''' </summary>
    Public Shared Function GetSelectedReinforcement(ByVal ReinforcementList As System.Collections.Generic.List(Of Slope_DEF.SUPPORT)) As Integer
        If ReinforcementList Is Nothing Then Return -1
        Dim iReinfor As Integer
        For iReinfor = 0 To ReinforcementList.Count - 1
            If ReinforcementList.Item(iReinfor).Selected = True Then
                Return iReinfor
            End If
        Next
        If ReinforcementList.Count > 0 Then
            Return ReinforcementList.Count - 1
        Else
            Return -1
        End If
    End Function

End Class
End Namespace
