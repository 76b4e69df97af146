' Extends a 2D vector with the cached geometry of the segment that starts at this point, or of the
' circle it centres. It also links the point to the boundary conditions and boundary names that
' the model source keeps under its Key. The Mid, End, Prev, Delta, Slope, Length and LineAngle
' accessors return NaN until RecalculateAsPolygon or RecalculateAsCircle runs or the values are
' copied from another point. ResetDefaultBCs and UpdateBoundaryName strip or name the point in the
' model's condition lists and mesh settings. IsInternalRegionPoint classifies the point against
' every region's polygons and circles by summing the interior angles that meet at it.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels

    <Serializable, Xml.Serialization.XmlRoot("Point")>
    Public Class OneRegionPoint
        Inherits Vector2d

        Public Sub New()
        End Sub
        Public Sub New(ByVal p As OneRegionPoint)
            ' Takes everything MemberCopy copies from p. Unlike the next constructor, it draws no
            ' new Key.
            MemberCopy(p)
        End Sub

        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByVal p As OneRegionPoint = Nothing)

            If Not p Is Nothing Then
                MemberCopy(p)
            End If
            ' The Key is drawn after the copy, so a point built from another gets its own Key
            ' rather than one the copy brought along.
            MyBase.Key = svDataSource.GetUniqueIndexID()
        End Sub

        ' EdgeIndex is key within a polygon ONLY!
        <Xml.Serialization.XmlIgnore> Public EdgeIndex As Integer = -1

#Region "CoreData"

        Private Const Tolerance As Double = 0.0011

#End Region

#Region "Calculations"

#Region "Properties"

        ''' <summary>
        ''' If not circle, it is polygon.  Standard in river shapefile
        ''' </summary>
        ''' <returns>TRUE if it is a polygon.  FALSE if it is a circle.</returns>
        Public Function IsPolygon() As Boolean
            ' The flag defaults to True, so a point that has never been recalculated reports
            ' itself as a polygon vertex.
            Return _isPolygonNotCircle
        End Function
        Public Function IsCircle() As Boolean
            Return Not _isPolygonNotCircle
        End Function
        ''' <summary>
        ''' X value of the "centre" of the line segment this point defines
        ''' </summary>
        Public Function MidX() As Double
            Return _midX
        End Function
        ''' <summary>
        ''' Y value of the "centre" of the line segment this point defines
        ''' </summary>
        Public Function MidY() As Double
            Return _midY
        End Function
        ''' <summary>
        ''' X value of the end of the line segment this point defines
        ''' </summary>
        Public Function EndX() As Double
            Return _endX
        End Function
        ''' <summary>
        ''' Y value of the end of the line segment this point defines
        ''' </summary>
        Public Function EndY() As Double
            Return _endY
        End Function
        ''' <summary>
        ''' X value of the previous line segment
        ''' </summary>
        Public Function PrevX() As Double
            Return _prevX
        End Function
        ''' <summary>
        ''' Y value of the previous line segment
        ''' </summary>
        Public Function PrevY() As Double
            Return _prevY
        End Function
        ''' <summary>
        ''' Just End-This.X, Distance in X dircetion of the end of this line segment
        ''' </summary>
        Public Function DeltaX() As Double
            Return _deltaX
        End Function
        ''' <summary>
        ''' Just End-This.Y, Distance in Y dircetion of the end of this line segment
        ''' </summary>
        Public Function DeltaY() As Double
            Return _deltaY
        End Function
        ''' <summary>
        ''' The slope of this line segment
        ''' </summary>
        Public Function Slope() As Double
            ' Comes from a plain Double division, so it is infinite for a vertical segment and NaN
            ' for a zero-length segment or a circle.
            Return _slope
        End Function
        ''' <summary>
        ''' The length of this line
        ''' </summary>
        Public Function Length() As Double
            Return _length
        End Function
        ''' <summary>
        ''' The angle of this line
        ''' </summary>
        Public Function LineAngle() As Double
            ' Folded into -90 to 90 degrees, so segments running in opposite directions share an
            ' angle. It is NaN for circles.
            Return _lineAngle
        End Function

#End Region
#Region "Geometry"

        ''' <summary>
        ''' Caches the segment from this vertex to the next one, wrapping at the ends. It needs
        ''' nVertex &gt; 0, myIndex between 0 and nVertex - 1, and myPolygon holding at least
        ''' nVertex points.
        ''' </summary>
        Public Sub RecalculateAsPolygon(ByVal myPolygon() As OneRegionPoint, ByVal nVertex As Integer, ByVal myIndex As Integer)
            _isPolygonNotCircle = True

            ' With nVertex = 4, index 3 ends at vertex (3 + 1) Mod 4 = 0, and index 0 has previous
            ' vertex (0 + 3) Mod 4 = 3. Adding nVertex keeps the left side of Mod non-negative,
            ' since VB Mod takes the sign of the left side.
            With myPolygon((myIndex + 1) Mod nVertex)
                _endX = .X
                _endY = .Y
            End With
            With myPolygon((myIndex + nVertex - 1) Mod nVertex)
                _prevX = .X
                _prevY = .Y
            End With
            _deltaX = _endX - X
            _deltaY = _endY - Y
            _lineAngle = Math.Atan2(_deltaY, _deltaX) * 180.0 / Math.PI
            ' Folds the direction into -90 to 90 degrees. A segment heading left, delta (-1, 0),
            ' gives 180 and becomes 0, while delta (-1, -1) gives -135 and becomes 45.
            If _lineAngle > 90.0 Then
                _lineAngle -= 180.0
            End If
            If _lineAngle < -90.0 Then
                _lineAngle += 180.0
            End If
            ' No exception is raised here: a vertical segment yields positive or negative
            ' infinity, and a zero-length one yields NaN.
            _slope = _deltaY / _deltaX
            _length = Math.Sqrt((X - _endX) ^ 2 + (Y - _endY) ^ 2)
            _midX = (_endX + X) / 2.0
            _midY = (_endY + Y) / 2.0
        End Sub

        ''' <summary>
        ''' Stores the circle as if it were a segment. End is the leftmost point on the circle,
        ''' previous is the rightmost, delta is (-radius, 0) and length is the circumference, while
        ''' slope and angle are NaN.
        ''' </summary>
        Public Sub RecalculateAsCircle(ByVal radius As Double)
            _isPolygonNotCircle = False

            _endX = X - radius
            _endY = Y
            _prevX = X + radius
            _prevY = Y
            _deltaX = _endX - X
            _deltaY = _endY - Y
            _slope = Double.NaN
            ' For example, radius 2 gives 4π, about 12.566.
            _length = radius * 2.0 * Math.PI
            _lineAngle = Double.NaN
            _midX = X
            _midY = Y
        End Sub

        ''' <summary>
        ''' Returns True as soon as any point condition found under this Key for flux, chemistry,
        ''' heat or air flow has a type other than Continue. Solid and seismic conditions are not
        ''' consulted, and no conditions at all gives False.
        ''' </summary>
        Public Function IsBoundaryNameRequired(svDataSource As SYMENIAFrontEndModelSource) As Boolean
            For Each SYMENIA_SOFTWARE As GlobalSettings.SYMENIA_SOFTWARE In New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
                For Each bc In svDataSource.FindAllPointBCs(SYMENIA_SOFTWARE, Me.Key)
                    If bc(SYMENIA_SOFTWARE) <> SVSBCSettings.USER_BC_TYPE.Continue Then
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>
        ''' Keeps an existing name and assigns a unique one only when the name is empty. It clears
        ''' the name when no condition needs one, so repeated calls do not rename the point.
        ''' </summary>
        Public Sub UpdateBoundaryName(svDataSource As SYMENIAFrontEndModelSource)
            If IsBoundaryNameRequired(svDataSource) Then
                If String.IsNullOrEmpty(svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName) Then
                    svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName = svDataSource.GetUniqueBoundaryName()
                End If
            Else
                svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName = ""
            End If
        End Sub

        ''' <summary>
        ''' Detaches this point from the boundary conditions of each process the model runs, then
        ''' settles its boundary name. A surfaceIndex of -1 matches any surface or layer; otherwise
        ''' only entries on that surface or layer are removed.
        ''' </summary>
        Public Sub ResetDefaultBCs(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal index As Integer, Optional surfaceIndex As Integer = -1, Optional blnFixSides As Boolean = False)

            Dim blnModified As Boolean = False

            ' Shared by the flux, chemistry, heat and air-flow lists. Segment entries for this Key
            ' are removed regardless of surfaceIndex, while sidewall entries are filtered by
            ' layer.
            Dim redimFixBCSingleOwner =
        Sub(bcList As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
            For Each bc In bcList
                ' Walks backwards so that RemoveAt never shifts an entry that has not yet been
                ' checked.
                For i As Integer = bc.AppliedSegmentIDs.Count - 1 To 0 Step -1
                    If bc.AppliedSegmentIDs.Item(i) = Me.Key Then
                        bc.AppliedSegmentIDs.RemoveAt(i)
                    End If
                Next
                For i As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                    If bc.AppliedSidewallSegmentIDs.Item(i) = Me.Key Then
                        ' The segment and layer lists are parallel, so both lose the same position
                        ' and stay aligned.
                        If bc.AppliedSidewallLayerIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                            bc.AppliedSidewallSegmentIDs.RemoveAt(i)
                            bc.AppliedSidewallLayerIDs.RemoveAt(i)
                        End If
                    End If
                Next
            Next

        End Sub

            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
                redimFixBCSingleOwner(svDataSource.SVFLUX_BCs)
                ' Set whenever the process is present, whether or not anything was removed, so the
                ' naming step below runs for any model with one of these processes.
                blnModified = True
            End If

            If svDataSource.HasChemFlux() Then
                redimFixBCSingleOwner(svDataSource.SVCHEM_BCs)
                blnModified = True
            End If

            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
                redimFixBCSingleOwner(svDataSource.SVHEAT_BCs)
                blnModified = True
            End If
            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) Then
                redimFixBCSingleOwner(svDataSource.SVAIR_BCs)
                blnModified = True
            End If

            ' Solid conditions also hold point entries and segment entries, each paired with a
            ' surface ID. All three pairs of lists are filtered the same way.
            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then

                For Each bc In svDataSource.SVSOLID_BCs

                    For i As Integer = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                        If bc.AppliedPointPointIDs.Item(i) = Me.Key Then
                            If bc.AppliedPointSurfaceIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                                bc.AppliedPointPointIDs.RemoveAt(i)
                                bc.AppliedPointSurfaceIDs.RemoveAt(i)
                            End If
                        End If
                    Next
                    For i As Integer = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                        If bc.AppliedSegmentSegmentIDs.Item(i) = Me.Key Then
                            If bc.AppliedSegmentSurfaceIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                                bc.AppliedSegmentSegmentIDs.RemoveAt(i)
                                bc.AppliedSegmentSurfaceIDs.RemoveAt(i)
                            End If
                        End If
                    Next
                    For i As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                        If bc.AppliedSidewallSegmentIDs.Item(i) = Me.Key Then
                            If bc.AppliedSidewallLayerIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                                bc.AppliedSidewallSegmentIDs.RemoveAt(i)
                                bc.AppliedSidewallLayerIDs.RemoveAt(i)
                            End If
                        End If
                    Next
                Next
                blnModified = True
            End If
            If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC) Then
                ' Seismic conditions are cleaned exactly like the solid ones above.
                For Each bc In svDataSource.SVSEISMIC_BCs
                    For i As Integer = bc.AppliedPointPointIDs.Count - 1 To 0 Step -1
                        If bc.AppliedPointPointIDs.Item(i) = Me.Key Then
                            If bc.AppliedPointSurfaceIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                                bc.AppliedPointPointIDs.RemoveAt(i)
                                bc.AppliedPointSurfaceIDs.RemoveAt(i)
                            End If
                        End If
                    Next
                    For i As Integer = bc.AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                        If bc.AppliedSegmentSegmentIDs.Item(i) = Me.Key Then
                            If bc.AppliedSegmentSurfaceIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                                bc.AppliedSegmentSegmentIDs.RemoveAt(i)
                                bc.AppliedSegmentSurfaceIDs.RemoveAt(i)
                            End If
                        End If
                    Next
                    For i As Integer = bc.AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                        If bc.AppliedSidewallSegmentIDs.Item(i) = Me.Key Then
                            If bc.AppliedSidewallLayerIDs.Item(i) = surfaceIndex OrElse surfaceIndex = -1 Then
                                bc.AppliedSidewallSegmentIDs.RemoveAt(i)
                                bc.AppliedSidewallLayerIDs.RemoveAt(i)
                            End If
                        End If
                    Next
                Next
                blnModified = True
            End If
            ' Also runs when the point has no name yet, so a model with none of these processes
            ' still gets index 0 named.
            If blnModified OrElse svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName = "" Then
                ' Only index 0, or one-dimension V and H systems, keep a name. Any other point
                ' loses it, even one it already had.
                If index = 0 OrElse svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    ' An existing name is kept; only an empty one is replaced with a unique one.
                    If svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName = "" Then
                        svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName = svDataSource.GetUniqueBoundaryName()
                    End If
                Else
                    svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(Me.Key).BoundaryName = ""
                End If
            End If

        End Sub
        ''' <summary>
        ''' Returns True only for a point that sits on some polygon vertex or edge yet fails the
        ''' internal test. A point that is internal, or that touches no region at all, gives False.
        ''' </summary>
        Public Function IsExternalRegionPoint(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByRef isRegionPoint As Boolean = False) As Boolean
            If IsInternalRegionPoint(svDataSource, isRegionPoint) Then
                Return False
            Else
                If isRegionPoint Then
                    Return True
                Else
                    Return False
                End If
            End If
        End Function
        ''' <summary>
        ''' Returns True at once for a point strictly inside any polygon or inside any circle.
        ''' Otherwise it decides from the interior angles of every polygon corner or edge the point
        ''' touches, and isRegionPoint reports whether it touched any.
        ''' </summary>
        Public Function IsInternalRegionPoint(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByRef isRegionPoint As Boolean = False) As Boolean

            Dim i As Integer
            Dim TotalAngle As Double = 0.0
            ' A single bounding box grows over the vertices of all polygons in all regions, not
            ' one box per polygon. The final test therefore compares the point against the extent
            ' of all polygons together.
            Dim BoundBoxLeft As Double = Double.MaxValue, BoundBoxBottom As Double = Double.MaxValue, BoundBoxRight As Double = Double.MinValue, BoundBoxTop As Double = Double.MinValue
            isRegionPoint = False
            For iRegion As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                With svDataSource.RegionInfoList.Item(iRegion)

                    For iPolygon As Integer = 0 To .PolygonList.Count - 1
                        With .PolygonList.Item(iPolygon)
                            Dim blnOnVertex As Boolean = False
                            Dim blnOnSegment As Boolean = False
                            Dim nVertexIndex As Integer = -1
                            'Check internal point first because inside boundary and vertex have to be internal region point
                            If SYMENIAUtilities.Geometry.IsPointInPolygon(.pVertex, .nVertex, X, Y, blnOnVertex, blnOnSegment, nVertexIndex) Then
                                ' IsPointInPolygon also reports a hit on a vertex or an edge. Only
                                ' a strictly inside hit returns at once; boundary hits fall
                                ' through to the angle sum.
                                If Not blnOnVertex AndAlso Not blnOnSegment Then
                                    Return True
                                End If
                            End If
                            'Then check boundary and vertex
                            Dim ptsDirection As SYMENIAUtilities.Geometry.POINTS_DIRECTION = SYMENIAUtilities.Geometry.TestPolygonCCWorCW(.nVertex, .pVertex)
                            ' The previous index wraps so that i = 0 uses nVertex - 1, and the
                            ' next index wraps through Mod nVertex.
                            For i = 0 To .nVertex - 1
                                Dim prevIndex As Integer = i - 1
                                Dim nextIndex As Integer = (i + 1) Mod .nVertex
                                If prevIndex < 0 Then prevIndex = .nVertex - 1

                                With .pVertex
                                    Dim PointPrev As OneRegionPoint = .Item(prevIndex)
                                    Dim PointThis As OneRegionPoint = .Item(i)
                                    Dim PointNext As OneRegionPoint = .Item(nextIndex)

                                    ' get box bounds
                                    If BoundBoxLeft > PointThis.X Then BoundBoxLeft = PointThis.X
                                    If BoundBoxBottom > PointThis.Y Then BoundBoxBottom = PointThis.Y
                                    If BoundBoxRight < PointThis.X Then BoundBoxRight = PointThis.X
                                    If BoundBoxTop < PointThis.Y Then BoundBoxTop = PointThis.Y

                                    ' For counter-clockwise polygons the neighbours are swapped,
                                    ' so the angle from the previous to the next edge is the
                                    ' interior angle whichever way the vertices run.
                                    If ptsDirection = SYMENIAUtilities.Geometry.POINTS_DIRECTION.CCW Then
                                        PointPrev = .Item(nextIndex)
                                        PointNext = .Item(prevIndex)
                                    End If

                                    ' When the point sits on this vertex, the interior angle there
                                    ' is added. In the clockwise square (0,0),(0,1),(1,1),(1,0),
                                    ' corner (0,0) has vector (1,0) to its previous vertex and
                                    ' (0,1) to its next, giving Atan2(1, 0) = 90 degrees.
                                    If PointThis.EquivalentTo(Me, 9) Then
                                        isRegionPoint = True
                                        Dim v1X As Double = PointPrev.X - PointThis.X, v1Y As Double = PointPrev.Y - PointThis.Y
                                        Dim v2X As Double = PointNext.X - PointThis.X, v2Y As Double = PointNext.Y - PointThis.Y
                                        ' Atan2 of the cross and dot products gives the signed
                                        ' turn from v1 to v2, between -180 and 180. Adding 360 to
                                        ' negative values maps it into 0 to 360, so a reflex
                                        ' corner counts as, say, 270.
                                        Dim dAngle As Double = Math.Atan2(v1X * v2Y - v1Y * v2X, v1X * v2X + v1Y * v2Y) * 180.0 / Math.PI
                                        If dAngle < 0 Then
                                            dAngle += 360.0
                                        End If
                                        TotalAngle += Math.Abs(dAngle)
                                    ElseIf Not blnOnVertex Then
                                        ' The point lies inside the edge from this vertex to the
                                        ' next. The two vectors then point roughly opposite ways,
                                        ' so the angle added is about 180 degrees, the half-plane
                                        ' this polygon covers there.
                                        If blnOnSegment AndAlso i = nVertexIndex Then 'Point is on this segment
                                            isRegionPoint = True
                                            Dim v1X As Double = PointThis.X - X, v1Y As Double = PointThis.Y - Y
                                            Dim v2X As Double = PointNext.X - X, v2Y As Double = PointNext.Y - Y
                                            If ptsDirection = SYMENIAUtilities.Geometry.POINTS_DIRECTION.CCW Then
                                                v2X = PointPrev.X - X : v2Y = PointPrev.Y - Y
                                            End If
                                            Dim dAngle As Double = Math.Atan2(v1X * v2Y - v1Y * v2X, v1X * v2X + v1Y * v2Y) * 180.0 / Math.PI
                                            If dAngle < 0 Then
                                                dAngle += 360.0
                                            End If
                                            TotalAngle += Math.Abs(dAngle)
                                        End If
                                    End If
                                End With
                            Next
                        End With
                    Next iPolygon
                    For iCircle As Integer = 0 To .CircleList.Count - 1
                        With .CircleList.Item(iCircle)
                            ' A point inside any circle of any region counts as internal at once.
                            ' Circles never add to the angle sum or the bounding box.
                            If SYMENIAUtilities.Geometry.PointInsideCircle(.point0.X, .point0.Y, .radius, X, Y) Then
                                Return True
                            End If
                        End With
                    Next
                End With
            Next
            ' There are three ways to be internal, and all need isRegionPoint. The angles meeting
            ' at the point either close a full turn of about 360 or sum to about zero. Or the
            ' point lies within 0.001 of a bounding-box side and the angles reach 180. Or it lies
            ' at a box corner and the angles reach 90. For example, four squares sharing a vertex
            ' give 360, an edge shared by two polygons gives 180 + 180 = 360, and the outer corner
            ' of a single square gives 90.
            If ((TotalAngle > 359.99 OrElse TotalAngle < -359.99 OrElse Math.Abs(TotalAngle) < 0.01) AndAlso isRegionPoint) OrElse
                            ((Math.Abs(X - BoundBoxLeft) < 0.001 OrElse Math.Abs(X - BoundBoxRight) < 0.001 OrElse
                              Math.Abs(Y - BoundBoxBottom) < 0.001 OrElse Math.Abs(Y - BoundBoxTop) < 0.001) AndAlso
                             ((TotalAngle > 179.99 OrElse TotalAngle < -179.99) AndAlso isRegionPoint)) OrElse
                            (((Math.Abs(X - BoundBoxLeft) < 0.001 OrElse Math.Abs(X - BoundBoxRight) < 0.001) AndAlso (Math.Abs(Y - BoundBoxBottom) < 0.001 OrElse Math.Abs(Y - BoundBoxTop) < 0.001)) AndAlso
                             ((TotalAngle > 89.99 OrElse TotalAngle < -89.99) AndAlso isRegionPoint)) Then Return True
            Return False
        End Function

        ' these properties are only used to keep copy information
        ' do not use them in the solution model it is only to pass information

        Private _isPolygonNotCircle As Boolean = True
        Private _midX As Double = Double.NaN
        Private _midY As Double = Double.NaN
        Private _endX As Double = Double.NaN
        Private _endY As Double = Double.NaN
        Private _prevX As Double = Double.NaN
        Private _prevY As Double = Double.NaN
        Private _deltaX As Double = Double.NaN
        Private _deltaY As Double = Double.NaN
        Private _slope As Double = Double.NaN
        Private _length As Double = Double.NaN
        Private _lineAngle As Double = Double.NaN

        Private _showSlopeTriangle As Boolean = False
        ''' <summary>
        ''' Has no XmlIgnore, so XmlSerializer writes it, and MemberCopy carries it to copies; the
        ''' same holds for ShowBoundaryName.
        ''' </summary>
        Public Property ShowSlopeTriangle() As Boolean
            Get
                Return _showSlopeTriangle
            End Get
            Set(ByVal Value As Boolean)
                _showSlopeTriangle = Value
            End Set
        End Property

        Private _showBoundaryName As Boolean = False
        Public Property ShowBoundaryName() As Boolean
            Get
                Return _showBoundaryName
            End Get
            Set(ByVal Value As Boolean)
                _showBoundaryName = Value
            End Set
        End Property

#End Region

#End Region

#Region "Data"

        ''' <summary>
        ''' Starts as True, so a new or deserialized point needs saving until MarkAsSaved runs.
        ''' MemberCopy does not copy it.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private blnLineSelected As Boolean = False
        Private blnSideWallSelected As Boolean = False
        Private blnStuck As Boolean = False
        Private tmpZ As Double = Double.NaN
        ''' <summary>
        ''' The selection, stuck and TempZ state is kept out of XML. MemberCopy copies the
        ''' line-selected and stuck flags but not the sidewall flag or TempZ.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public Property SideWallSelected() As Boolean
            Get
                Return blnSideWallSelected
            End Get
            Set(ByVal Value As Boolean)
                blnSideWallSelected = Value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()> Public Property LineSelected() As Boolean
            Get
                Return blnLineSelected
            End Get
            Set(ByVal Value As Boolean)
                blnLineSelected = Value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()> Public Property Stuck() As Boolean
            Get
                Return blnStuck
            End Get
            Set(ByVal Value As Boolean)
                blnStuck = Value
            End Set
        End Property
        <Xml.Serialization.XmlIgnore()> Public Property TempZ() As Double
            Get
                Return tmpZ
            End Get
            Set(ByVal Value As Double)
                tmpZ = Value
            End Set
        End Property
#End Region

#Region "Overrides"

        Public Overrides Function Clone() As Object
            ' Copies through the copy constructor, so the clone draws no new Key and keeps
            ' whatever the base MemberCopy carries.
            Return New OneRegionPoint(Me)
        End Function

        Public Overrides Function NeedsSaving() As Boolean
            ' Either the base vector state or this point's own flag can make the point need
            ' saving.
            If MyBase.NeedsSaving() Then Return True
            Return _notSaved
        End Function

        Public Overrides Sub MarkAsSaved()
            MyBase.MarkAsSaved()
            ' Clears the base state first and then this level, so both halves report saved
            ' afterwards.
            _notSaved = False
        End Sub

        Public Overrides Sub MemberCopy(ByVal obj As Object)
            ' Copying a point onto itself returns at once, before any field is overwritten.
            If ReferenceEquals(Me, obj) Then Return

            MyBase.MemberCopy(obj)

            ' CType throws InvalidCastException when obj is not a OneRegionPoint, and by then the
            ' base copy has already run.
            Dim p As OneRegionPoint = CType(obj, OneRegionPoint)
            blnLineSelected = p.blnLineSelected
            blnStuck = p.blnStuck

            ' The cached geometry comes along, so a copy reports the same segment or circle values
            ' without being recalculated.
            _isPolygonNotCircle = p._isPolygonNotCircle
            _midX = p._midX
            _midY = p._midY
            _endX = p._endX
            _endY = p._endY
            _prevX = p._prevX
            _prevY = p._prevY
            _deltaX = p._deltaX
            _deltaY = p._deltaY
            _slope = p._slope
            _length = p._length
            _lineAngle = p._lineAngle

            _showSlopeTriangle = p._showSlopeTriangle
            _showBoundaryName = p._showBoundaryName

        End Sub

        Public Overrides Sub Validate()
            MyBase.Validate()
        End Sub

#End Region

    End Class

End Namespace
