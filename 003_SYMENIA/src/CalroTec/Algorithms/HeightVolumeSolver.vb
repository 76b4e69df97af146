' Solves for the fill elevation at which the volume between a lower surface and an upper level,
' inside a boundary polygon, matches a target, and builds the resulting top surfaces as meshes.
' Every constructor runs InitializeColumnRefinement, which picks the column counts by comparing a
' column-sum volume with reference volumes and then caches lower-surface elevations. All later
' calls read _numXColumns, _numYColumns, _boundaryCache and _lowerSurfaceElevations from that
' step. SolveElevation bisects and then takes finite-difference Newton steps on the column sum.
' When deposition points are set, the upper grid is instead grown outward along a slope from those
' points, after they are moved onto the lower surface's contour at the trial height.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports System.Threading

Namespace CalroTec.Algorithms


    ''' <summary>
    ''' Members share mutable caches. Most methods recompute grid spacing from the boundary's
    ''' bounding box and the current column counts, so changing _boundary, the counts or the cached
    ''' arrays between calls changes what every other method reads. Nothing in the class
    ''' synchronises access to these fields.
    ''' </summary>
    Public Class HeightVolumeSolver

#Region "Class Variables"

        Private _lowerSurface As GeometryNode               'can be either grid or mesh
        ''' <summary>
        ''' The mining constructors set this to a flat rectangle over the boundary's bounding box.
        ''' InitializeColumnRefinement then overwrites it with a flat rectangle at the last fill
        ''' depth it tried.
        ''' </summary>
        Private _upperSurface As GeometryNode               'can be either grid or mesh
        ''' <summary>
        ''' Filled by BuildBoundaryCache with one flag per cell centre, sized _numXColumns by
        ''' _numYColumns as they were when it ran. FindVolumeFromCache and BuildVolumeCache skip
        ''' cells whose flag is false, and the node-based deposition builders reuse the flag with
        ''' the same index.
        ''' </summary>
        Private _boundaryCache As Boolean(,)  'corresponding array indicating whether the boundary contains the column center
        ''' <summary>
        ''' Sized (_numXColumns + 1) by (_numYColumns + 1) by BuildBoundaryCacheCorners. It is read
        ''' by the corner-based volume and deposition routines, which index one past each cell.
        ''' </summary>
        Private _boundaryCacheCorners As Boolean(,)  'corresponding array indicating whether the boundary contains the column corners
        ''' <summary>
        ''' Filled at cell centres by BuildVolumeCache. Cells outside the boundary stay at 0.0
        ''' because ReDim zero-fills the new array. InterpolateElevation reads the same array as a
        ''' node grid.
        ''' </summary>
        Private _lowerSurfaceElevations As Double(,)        'interpolated elevations of the lower surface at column centers
        Private _upperSurfaceElevations As Double(,)        'interpolated elevations of the upper surface at column centers
        ''' <summary>
        ''' When set, grid builders raise each value to at least the matching entry through
        ''' Math.Max. It must be at least _numXColumns by _numYColumns for the centre routines. The
        ''' corner routine skips clamping unless its bounds equal (_numXColumns, _numYColumns)
        ''' exactly.
        ''' </summary>
        Private _minimumDepositionSurfaceElevations As Double(,) = Nothing        'preventing model surface elevations from being below this surface
        ''' <summary>
        ''' Dereferenced without a null check by nearly every method. InitializeColumnRefinement can
        ''' replace its Points with a thinned copy, and because the node object is shared, the
        ''' caller's node changes too.
        ''' </summary>
        Private _boundary As GeometryNode                   'boundary polygon, can null if the pit surface is a grid
        ''' <summary>
        ''' Set only when the boundary has more than 500 vertices. It holds the thinned polygon
        ''' whose points also replace the boundary's own.
        ''' </summary>
        Private _boundaryReduced As Polygon2d               'reduced boundary for model surface, if boundary is too complex
        ''' <summary>
        ''' Computed once in InitializeColumnRefinement, and its Z is the lower bracket for the
        ''' height solver. If no vertex qualifies, X and Y keep their defaults and Z stays at
        ''' Double.MaxValue.
        ''' </summary>
        Private _minPitSurfacePointInBoundary As Vector3d   'the lowest point in the pit surface within the boundary
        ''' <summary>
        ''' Built lazily by ConstructLowerSurfaceWithBoundary(False) and sliced by
        ''' IntersectPitSurfaceWithHeight. Assigning LowerSurface resets it to Nothing, so the next
        ''' use rebuilds it from the new surface.
        ''' </summary>
        Private _lowerSurfaceWithBoundary As GeometryNode   'intersection of lower surface with boundary
        ''' <summary>
        ''' Built by ConstructLowerSurfaceWithBoundary(True) from two flat levels rather than from
        ''' the lower surface itself. It is also reset by the LowerSurface setter.
        ''' </summary>
        Private _lowerSurfaceWithOnlyBoundary As GeometryNode   'intersection of lower surface with boundary
        Private _boundaryQuadtree As LooseQuadtree(Of Vector2d())
        ''' <summary>
        ''' A non-empty list switches BuildSurfaceMeshFromElevation, SolveElevation and
        ''' CalculateVolume to the deposition-point path. On that path the upper grid is derived
        ''' from these points rather than from a flat plane.
        ''' </summary>
        Private _depositionPoints As Polygon3d = New Polygon3d()          'list of deposition points, used only by the mining routine
        ''' <summary>
        ''' Angle in degrees, turned into a per-distance height change with Math.Atan(angle * PI /
        ''' 180). CalculateSurfaceFromDepositionPoints returns Nothing for any value above zero.
        ''' </summary>
        Private _depositionalSurfaceSlope As Double         'Mining input for deposition mining, the sloped angle needed to retrieve the surface
        ''' <summary>
        ''' Starts at 21 and is changed by the refinement loop. Depending on the routine it counts
        ''' cells (cell-centre caches, spacing DeltaX / n) or nodes (deposition grids and
        ''' InterpolateElevation, spacing DeltaX / (n - 1)).
        ''' </summary>
        Private _numXColumns As Integer                     'number of columns in the x direction within bound box of boundary polygon
        Private _numYColumns As Integer                     'number of columns in the y direction within bound box of boundary polygon
        ''' <summary>
        ''' Compared with the signed volume difference once iterations pass _newtonSwitch. A surplus
        ''' above this value ends the loop and returns the current elevation unchanged.
        ''' </summary>
        Private _newtonExploded As Double = 1.0E+20         'new value for the solver when it goes off the tracks.
        Private _maximumIterations As Integer = 25          'Maximum iteration for the solver
        ''' <summary>
        ''' Iterations numbered up to and including this value use bisection, and later ones use the
        ''' finite-difference step. With the defaults 25 and 18, up to 7 Newton steps follow 18
        ''' bisections.
        ''' </summary>
        Private _newtonSwitch As Integer = 18               'Iteration that the solver will switch to Newton's Method.
        ''' <summary>
        ''' Its property clamps it to zero or more. A zero step makes the measured volume change
        ''' zero.
        ''' </summary>
        Private _dh As Double = 10.0                        'height change for reduced volume calculation for non linear equations solver.
        Private _volumeRelativeError As Double = 0.001      'Target Relative Error of the volume solver less than the number of iterations required
        ''' <summary>
        ''' Both tolerances must hold at once. The default of Double.MaxValue leaves only the
        ''' relative test active, and InitializeColumnRefinement compares against a quarter of this
        ''' value.
        ''' </summary>
        Private _volumeAbsoluteError As Double = Double.MaxValue   'Target Absolute Error of the volume solver
        ''' <summary>
        ''' Read as the last step of InitializeColumnRefinement, where true reduces both column
        ''' counts by one.
        ''' </summary>
        Private _calculateAtColumnCenter As Boolean = True  'Volume is calculated at the center of the grid point to account for the volume under the pit floor and toward the batter walls
        Private _abortCallback As AbortTestCallback

        '
        ' Number of columns x and y default at 20.
        '
        Public Sub New(lowerSurface As GeometryNode, upperSurface As GeometryNode, boundary As GeometryNode)
            ' The whole column refinement, including the background volume runs, finishes before
            ' the constructor returns. The default tolerances apply because field initialisers run
            ' before this body.
            _lowerSurface = lowerSurface
            _upperSurface = upperSurface
            _boundary = boundary
            InitializeColumnRefinement()
        End Sub

        ''' <summary>
        ''' The tolerances are stored before InitializeColumnRefinement because its convergence test
        ''' reads them.
        ''' </summary>
        Public Sub New(lowerSurface As GeometryNode, upperSurface As GeometryNode, boundary As GeometryNode, volumeRelativeError As Double, volumeAbsoluteError As Double)
            _lowerSurface = lowerSurface
            _upperSurface = upperSurface
            _boundary = boundary
            _volumeRelativeError = volumeRelativeError
            _volumeAbsoluteError = volumeAbsoluteError
            InitializeColumnRefinement()
        End Sub

        '
        ' For Mining Modelling applications
        '
        Public Sub New(lowerSurface As GeometryNode, boundary As GeometryNode)
            ' _boundary is assigned before the flat upper mesh is built, since
            ' SquareBoundingMeshFromElevation reads its bounding box. The refinement later
            ' replaces that mesh.
            _lowerSurface = lowerSurface
            _boundary = boundary
            _upperSurface = SquareBoundingMeshFromElevation(0.0)
            InitializeColumnRefinement()
        End Sub

        '
        ' For Masstop and surface definition
        '
        Public Sub New(lowerSurface As GeometryNode, boundary As GeometryNode, volumeRelativeError As Double, volumeAbsoluteError As Double, calculateAtColumnCenter As Boolean)
            ' calculateAtColumnCenter must be stored before InitializeColumnRefinement runs,
            ' because its last step reads the flag to drop one column in each direction.
            _lowerSurface = lowerSurface
            _boundary = boundary
            'Create bounding surface only if this is Masstop. We don't need this upper surface for A surface or B Surface.
            _upperSurface = SquareBoundingMeshFromElevation(0.0)
            _volumeRelativeError = volumeRelativeError
            _volumeAbsoluteError = volumeAbsoluteError
            _calculateAtColumnCenter = calculateAtColumnCenter
            InitializeColumnRefinement()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Count left by the refinement. Whether it means cells or nodes depends on the routine
        ''' that reads it, and routines size their arrays from it.
        ''' </summary>
        Public ReadOnly Property numXColumns As Integer
            Get
                Return _numXColumns
            End Get
        End Property

        Public ReadOnly Property numYColumns As Integer
            Get
                Return _numYColumns
            End Get
        End Property

        ''' <summary>
        ''' Returns the cached array object, not a copy, so edits made through this property change
        ''' what the volume and interpolation routines read.
        ''' </summary>
        Public ReadOnly Property UpperSurfaceElevations As Double(,)
            Get
                Return _upperSurfaceElevations
            End Get
        End Property

        Public ReadOnly Property LowerSurfaceElevations As Double(,)
            Get
                Return _lowerSurfaceElevations
            End Get
        End Property

        Public Property MinimumDepositionSurfaceElevations As Double(,)
            Get
                Return _minimumDepositionSurfaceElevations
            End Get
            Set(value As Double(,))
                _minimumDepositionSurfaceElevations = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the thinned outline after construction when the original boundary had more than
        ''' 500 vertices.
        ''' </summary>
        Public ReadOnly Property Boundary() As GeometryNode
            Get
                Return _boundary
            End Get
        End Property

        Public Property LowerSurface() As GeometryNode
            Get
                Return _lowerSurface
            End Get
            Set(ByVal value As GeometryNode)
                _lowerSurface = value
                ' Clearing the derived data forces ConstructLowerSurfaceWithBoundary to rebuild
                ' from the new surface. The column counts, the boundary flags and the minimum pit
                ' point are left as they were.
                _lowerSurfaceElevations = Nothing
                _lowerSurfaceWithBoundary = Nothing
                _lowerSurfaceWithOnlyBoundary = Nothing
            End Set
        End Property

        Public Property UpperSurface() As GeometryNode
            Get
                Return _upperSurface
            End Get
            Set(ByVal value As GeometryNode)
                _upperSurface = value
                ' Only the sampled elevations are dropped. Callers must resample them, for example
                ' through CalculateVolumeFromUpperSurface, before any volume sum reads the array.
                _upperSurfaceElevations = Nothing
            End Set
        End Property

        Public Property DepositionPoints() As Polygon3d
            Get
                Return _depositionPoints
            End Get
            Set(ByVal value As Polygon3d)
                _depositionPoints = value
            End Set
        End Property

        Public Property DepositionalSurfaceSlope() As Double
            Get
                Return _depositionalSurfaceSlope
            End Get
            Set(ByVal value As Double)
                _depositionalSurfaceSlope = value
            End Set
        End Property

        Public Property NewtonExploded As Double
            Get
                Return _newtonExploded
            End Get
            Set(ByVal value As Double)
                _newtonExploded = value
            End Set
        End Property

        Public Property MaximumIterations As Integer
            Get
                Return _maximumIterations
            End Get
            Set(ByVal value As Integer)
                ' Values below one are raised to one, so the solving loop always runs at least
                ' once.
                _maximumIterations = Math.Max(1, value)
            End Set
        End Property

        Public Property NewtonSwitch As Integer
            Get
                Return _newtonSwitch
            End Get
            Set(ByVal value As Integer)
                ' Raised to at least one, so the first iteration always bisects.
                _newtonSwitch = Math.Max(1, value)
            End Set
        End Property

        Public Property FiniteDifferenceHeightDelta As Double
            Get
                Return _dh
            End Get
            Set(ByVal value As Double)
                ' Negative deltas become zero.
                _dh = Math.Max(0.0, value)
            End Set
        End Property

        Public Property volumeRelativeError() As Double
            Get
                Return _volumeRelativeError
            End Get
            Set(ByVal value As Double)
                ' No range check. With zero or less, the strict comparison in
                ' SolveElevationGivenRefinement never passes, so the solver runs every iteration.
                _volumeRelativeError = value
            End Set
        End Property

        Public Property volumeAbsoluteError() As Double
            Get
                Return _volumeAbsoluteError
            End Get
            Set(ByVal value As Double)
                _volumeAbsoluteError = value
            End Set
        End Property

        Public ReadOnly Property MinPitSurfacePointInBoundary As Vector3d
            Get
                Return _minPitSurfacePointInBoundary
            End Get
        End Property

#End Region

        '
        ' Not implemented on 7.2
        '
        Private Function AbortRequested() As Boolean
            Return False
        End Function

        '
        ' Define: Returns a GeometryNode Square shape polygon that has bounding box with the same length and width of the boundary.
        '
        Private Function SquareBoundingMeshFromElevation(ByVal elevation As Double) As GeometryNode
            '
            ' See boundary bounding box
            '
            Dim boundingBox As BoundingBox3d = _boundary.BoundingBox

            '
            ' Create square polygon
            '
            Dim boundingPoints As Polygon3d = New Polygon3d From {
                New Vector3d(boundingBox.MinX, boundingBox.MinY, elevation),
                New Vector3d(boundingBox.MinX, boundingBox.MaxY, elevation),
                New Vector3d(boundingBox.MaxX, boundingBox.MaxY, elevation),
                New Vector3d(boundingBox.MaxX, boundingBox.MinY, elevation)}

            ' The corners run (MinX,MinY), (MinX,MaxY), (MaxX,MaxY), (MaxX,MinY). Indices 0-1-2
            ' and 0-2-3 split the rectangle into two triangles along the MinX,MinY to MaxX,MaxY
            ' diagonal, all at the given elevation. The rectangle covers the boundary's bounding
            ' box, so it is square only when that box is.
            Dim boundingMesh As New List(Of Integer) From {0, 1, 2, 0, 2, 3}
            'Return new GeometryNode object
            Dim result As New GeometryNode(0, "", boundingPoints, boundingMesh)
            result.RebuildGeometryCache()
            Return result
        End Function

        '
        ' Private: Returns si or top surface, Create either grid or Mesh.
        '
        Private Function PerformSurfaceIntersection(temporarySurfaceNode As GeometryNode, onlyWithBoundary As Boolean) As GeometryNode
            ' The flag selects which cached lower mesh is built on demand: the one built between
            ' two flat levels (True) or the one built down to the lower surface itself (False).
            ' Each is built only on the first call after construction or after LowerSurface is
            ' reassigned.
            If onlyWithBoundary Then
                'used for mass.top and deposition A surface
                ConstructLowerSurfaceWithBoundary(True)
            Else
                'used for deposition B surface surface
                ConstructLowerSurfaceWithBoundary(False)
            End If
            Dim result As New GeometryNode
            ' Grid input is converted to a mesh, so every caller receives a mesh. Mesh input is
            ' returned as the same node object.
            If temporarySurfaceNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                'result is converted to mesh
                result = Miscellaneous.ConvertGridtoMesh(temporarySurfaceNode)
            Else
                'result is a mesh or bounding surface cut at lower surface point
                result = temporarySurfaceNode
            End If
            result.RebuildGeometryCache()
            Return result
        End Function

        '
        ' Top Surface or si surface created here
        ' Create a mesh (x and y) or surface with points z that is equal to or higher than the input elevation of the pit Surface.
        '
        Public Function BuildSurfaceMeshFromElevation(ByVal elevation As Double, ByVal onlyWithBoundary As Boolean) As GeometryNode
            ' There are two paths. With deposition points, the top grid comes from slicing the
            ' lower surface at the elevation and growing a sloped surface from the shifted points.
            ' Without them, a flat rectangle at the elevation goes through
            ' PerformSurfaceIntersection.
            Dim result As GeometryNode

            '
            ' If shifted deposition points were set, use deposition point algorithm to construct result
            ' Rebuilding deposition geometry if necessary
            '
            If _depositionPoints.Count > 0 Then

                ' THIS PROCESS CREATES A GRID WITH THE ORIGINAL BOUNDING BOX IN THE INPUT GEOMETRY AND THEN INTERSECTED
                ' THE LOWER SURFACE INFO TO CREATE TOP SURFACE.

                'get bounding box
                Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()


                ' Nodes span the bounding box inclusively: with n nodes the spacing is DeltaX / (n
                ' - 1), so the last node lands on MaxX. For DeltaX 200 and n 21, nodes fall every
                ' 10 units.
                Dim xList(_numXColumns - 1) As Double  'list of x values in boundary
                Dim yList(_numYColumns - 1) As Double  'list of y values in boundary
                Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
                Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

                'compute x list values
                For i As Integer = 0 To _numXColumns - 1
                    xList(i) = boundingBox.MinX + i * deltaX
                Next

                'compute y list values
                For i As Integer = 0 To _numYColumns - 1
                    yList(i) = boundingBox.MinY + i * deltaY
                Next

                'Do the vertical intersection of 2 grids and create the top grid surface elevation.
                Dim segmentList As Polygon3d = IntersectPitSurfaceWithHeight(elevation)
                ' The slice comes back as point pairs, one pair per segment. Each deposition point
                ' is projected onto the nearest segment, so the grid grows from the contour at
                ' this elevation.
                Dim shiftedDepositionPoints As Polygon3d = ShiftDepositionPointsToSegments(segmentList)
                ' The stored slope must be zero or negative here, because
                ' CalculateSurfaceFromDepositionPoints returns Nothing for positive angles and the
                ' steps below index the result.
                Dim surfaceElevations As Double(,) = CalculateSurfaceFromDepositionPoints(shiftedDepositionPoints, _depositionalSurfaceSlope, False)

                ' Only the full-square variant sends the grid through
                ' Miscellaneous.ExtrapolateNaNs, with the elevation as its third argument. The
                ' boundary-only variant keeps its NaN nodes.
                If onlyWithBoundary = False Then
                    'extrapolate nan to create a full square mesh
                    surfaceElevations = Miscellaneous.ExtrapolateNaNs(surfaceElevations, Nothing, elevation)
                End If

                ' Flattened with X varying fastest: node (i, j) goes to j * n + i, so with n 21
                ' node (3, 2) lands at index 45.
                Dim zValues(_numXColumns * _numYColumns - 1) As Double 'convert from matrix to flattened array
                'fill in z values
                For i As Integer = 0 To _numXColumns - 1
                    For j As Integer = 0 To _numYColumns - 1
                        zValues(j * _numXColumns + i) = surfaceElevations(i, j)
                    Next
                Next

                ' The grid constructor receives the X list, the Y list and the Z values in that
                ' row-major layout.
                Dim surfaceNode As GeometryNode = New GeometryNode(0, "", xList.ToList(), yList.ToList(), zValues.ToList())

                ' Boundary-only output is converted straight to a mesh without
                ' PerformSurfaceIntersection, so the boundary-only cached lower mesh is not built
                ' on this branch.
                If onlyWithBoundary = True Then
                    'Create mesh grid.
                    Dim moldResult = Miscellaneous.ConvertGridtoMesh(surfaceNode)
                    moldResult.RebuildGeometryCache()
                    result = moldResult
                Else
                    'For non Masstop surface definition type surface or si surface
                    result = PerformSurfaceIntersection(surfaceNode, False)
                End If
            Else
                '
                ' Original algorithm if there are no deposition points
                '
                result = PerformSurfaceIntersection(SquareBoundingMeshFromElevation(elevation), onlyWithBoundary)
            End If

            Return result
        End Function

        '
        ' Prototyped Top Surface or si surface
        '
        Public Function BuildSurfaceMeshFromElevation_TestAlgorithm(ByVal elevation As Double, ByVal segmentList As Polygon3d, ByVal shiftedDepositionPoints As Polygon3d, ByVal onlyWithBoundary As Boolean) As Double(,)
            ' Only the shifted points and the stored slope reach the result; the elevation,
            ' segment list and flag are not read. With dpZero False, each node is the nearest
            ' point's Z plus the sloped distance.
            Return CalculateSurfaceFromDepositionPoints(shiftedDepositionPoints, _depositionalSurfaceSlope, False)
        End Function

        '
        ' For Masstop
        ' Process lower and upper pits to build both upper surface and lower surface within the boundary polygon.
        '
        Public Function BuildSurfaceMeshFromColumns(lowerElevations As Double(,), upperElevations As Double(,), onlyWithBoundary As Boolean, projectedSurfaceOffset As Double) As GeometryNode

            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            ' The grid size comes from the upper array, not from the column fields.
            ' lowerElevations must have at least the same bounds because it is read at every (i,
            ' j).
            Dim numXColumns As Integer = upperElevations.GetUpperBound(0) + 1
            Dim numYColumns As Integer = upperElevations.GetUpperBound(1) + 1

            ' The output grid has two extra rows and columns, so its nodes run from MinX to MaxX
            ' inclusive with spacing DeltaX / (n + 1) over n + 2 nodes. With DeltaX 100 and 3
            ' columns, nodes sit every 25 units and the input values fill the inner three.
            Dim deltaX As Double = boundingBox.DeltaX / (numXColumns + 1)         'Size in grid
            Dim deltaY As Double = boundingBox.DeltaY / (numYColumns + 1)

            'get x, y and z values in terms of arrays
            Dim xValues(numXColumns + 1) As Double
            Dim yValues(numYColumns + 1) As Double

            ' Flattened row by row with width n + 2, so node (i, j) sits at j * (n + 2) + i.
            Dim zValues(((numXColumns + 2) * (numYColumns + 2)) - 1) As Double

            'Build top boundary
            Dim upperElevationBag(numXColumns - 1, numYColumns - 1) As Double

            'Offset the elevations to the projected top surface.
            For i As Integer = 0 To numXColumns - 1
                For j As Integer = 0 To numYColumns - 1

                    ' UpperElevation should be reduced
                    If Double.IsNaN(upperElevations(i, j)) = True Then
                        ' Retain Nan
                        upperElevationBag(i, j) = upperElevations(i, j)
                    Else
                        ' The offset copy is taken from the value before the NaN test below, so
                        ' cells blanked afterwards still carry their lowered elevation in the bag
                        ' passed to ExtrapolateNaNs.
                        upperElevationBag(i, j) = upperElevations(i, j) - projectedSurfaceOffset
                    End If


                    '
                    ' If top elevation is lower than the bottom set it to NaN
                    '
                    If upperElevations(i, j) <= lowerElevations(i, j) Then
                        ' This writes into the caller's array, because an array argument refers to
                        ' the same array object. A NaN on either side makes the comparison false,
                        ' so those cells are left unchanged.
                        upperElevations(i, j) = Double.NaN
                    End If
                Next
            Next

            Dim lowerSurfaceBBox As BoundingBox3d
            ' Falls back to computing the box when the cached one is missing. Its MinZ is handed
            ' to ExtrapolateNaNs together with the offset bag.
            If _lowerSurface.BoundingBox Is Nothing Then
                lowerSurfaceBBox = _lowerSurface.GetBoundingBox()
            Else
                lowerSurfaceBBox = _lowerSurface.BoundingBox
            End If

            'Build Surface
            upperElevations = Miscellaneous.ExtrapolateNaNs(upperElevations, upperElevationBag, lowerSurfaceBBox.MinZ)

            ' Inner nodes take the input values shifted by one in each direction, which leaves the
            ' outer ring for the padding loops below.
            For i As Integer = 1 To numXColumns
                For j As Integer = 1 To numYColumns
                    zValues(j * (numXColumns + 2) + i) = upperElevations(i - 1, j - 1)
                Next
            Next

            ' Create Additional Grid Coordinates if not defined in the creation of zValue
            ' Adjust ZValue to match added grid coordinates (X, Y)
            For i As Integer = 0 To numXColumns + 1
                'add x value
                xValues(i) = boundingBox.MinX + i * deltaX
                ' The first and last rows copy the row next to them. The corner slots copy border
                ' slots that are still empty at this point, and the column pass below overwrites
                ' them.
                zValues(i) = zValues(numXColumns + 2 + i)                                                  'duplicate the values of below as these will be removed later
                zValues((numYColumns + 1) * (numXColumns + 2) + i) = zValues((numYColumns) * (numXColumns + 2) + i)    'duplicate the values of above
            Next

            For i As Integer = 0 To numYColumns + 1
                'add y value
                yValues(i) = boundingBox.MinY + i * deltaY
                ' Column padding runs after the rows, so each corner ends up with the nearest
                ' interior value. With a 2 by 2 input, index 0 takes index 1, which the row pass
                ' already set to upperElevations(0, 0).
                zValues(i * (numXColumns + 2)) = zValues(i * (numXColumns + 2) + 1)                    'duplicate the values of left
                zValues(i * (numXColumns + 2) + numXColumns + 1) = zValues(i * (numXColumns + 2) + numXColumns)    'duplicate the value of the right
            Next

            'perform intersection with pit surface
            Dim temporarySurfaceNode As GeometryNode = New GeometryNode(0, "", xValues.ToList(), yValues.ToList(), zValues.ToList())
            ' The grid node is not rebuilt here. PerformSurfaceIntersection converts it to a mesh
            ' and rebuilds that mesh's cache.
            Return PerformSurfaceIntersection(temporarySurfaceNode, onlyWithBoundary)
        End Function

        '
        ' Create Polygon boundary cache to enable boundary and columnar condition.
        '
        Private Sub BuildBoundaryCache()
            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            ' Uses the boundary's current points, so the thinned outline is what gets tested when
            ' thinning happened.
            Dim polyBoundary As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()
            ' Cell size is the box extent divided by the count, so cell (ix, iy) is tested at its
            ' centre, MinX + (ix + 0.5) * deltaX. With DeltaX 100 and 20 columns, cell 0 is tested
            ' at MinX + 2.5.
            Dim deltaX As Double = boundingBox.DeltaX / _numXColumns
            Dim deltaY As Double = boundingBox.DeltaY / _numYColumns

            'Resize array to enable evaluaton of boundary condition
            ReDim _boundaryCache(_numXColumns - 1, _numYColumns - 1)

            ' Runs in parallel over X indices, and each iteration writes only its own (ix, *)
            ' entries of the freshly sized array.
            Parallel.For(0, _numXColumns, Sub(ix As Integer)
                                              For iy As Integer = 0 To _numYColumns - 1
                                                  Dim x As Double = boundingBox.MinX + (ix + 0.5) * deltaX
                                                  Dim y As Double = boundingBox.MinY + (iy + 0.5) * deltaY
                                                  _boundaryCache(ix, iy) = polyBoundary.PointInsidePolygonIncludeBoundary(x, y)
                                              Next
                                          End Sub)
        End Sub

        '
        ' Create Polygon boundary to enable boundary and columnar condition.
        ' Note the number of points must be equal to number of _numXColumns + 1 and numYColumns + 1
        '
        Private Sub BuildBoundaryCacheCorners()
            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            Dim polyBoundary As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()

            ' Node spacing uses n - 1 while the indices run to n inclusive. The array therefore
            ' holds (n + 1) by (n + 1) flags, and its last row and column lie one spacing past
            ' MaxX and MaxY.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            'Resize array to enable evaluaton of boundary condition
            ReDim _boundaryCacheCorners(_numXColumns, _numYColumns)

            For ix As Integer = 0 To _numXColumns
                For iy As Integer = 0 To _numYColumns
                    Dim x As Double = boundingBox.MinX + ix * deltaX
                    Dim y As Double = boundingBox.MinY + iy * deltaY
                    _boundaryCacheCorners(ix, iy) = polyBoundary.PointInsideCheckBoundary(x, y)
                Next
            Next
        End Sub

        '
        ' Evaluate each cells of the intersected surface mesh against boundary polygon.
        '
        Private Sub BuildVolumeCache(ByRef surfaceElevations As Double(,), ByVal surface As GeometryNode)
            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            ' Uses the same cell-centre layout as BuildBoundaryCache. The two must run with the
            ' same column counts so the flags line up with the sampled cells.
            Dim deltaX As Double = boundingBox.DeltaX / _numXColumns
            Dim deltaY As Double = boundingBox.DeltaY / _numYColumns

            ' ReDim on the ByRef argument replaces the caller's field with a new zero-filled
            ' array, so cells outside the boundary read 0.0 instead of keeping older values.
            ReDim surfaceElevations(_numXColumns - 1, _numYColumns - 1)

            For ix As Integer = 0 To _numXColumns - 1
                For iy As Integer = 0 To _numYColumns - 1
                    Dim x As Double = boundingBox.MinX + (ix + 0.5) * deltaX
                    Dim y As Double = boundingBox.MinY + (iy + 0.5) * deltaY
                    If _boundaryCache(ix, iy) Then
                        surfaceElevations(ix, iy) = surface.GetInterpolatedElevation(x, y, False)
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Samples at the (n + 1) by (n + 1) node positions used by BuildBoundaryCacheCorners, so
        ''' _boundaryCacheCorners must already exist at that size. Unflagged nodes stay 0.0.
        ''' </summary>
        Private Sub BuildVolumeCacheCorners(ByRef surfaceElevations As Double(,), ByVal surface As GeometryNode)
            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            ReDim surfaceElevations(_numXColumns, _numYColumns)

            For ix As Integer = 0 To _numXColumns
                For iy As Integer = 0 To _numYColumns
                    Dim x As Double = boundingBox.MinX + ix * deltaX
                    Dim y As Double = boundingBox.MinY + iy * deltaY
                    If _boundaryCacheCorners(ix, iy) Then
                        surfaceElevations(ix, iy) = surface.GetInterpolatedElevation(x, y, False)
                    End If
                Next
            Next
        End Sub

        '
        ' Find the volume of the intersected point in the surface mesh grid against the pit surface grid.
        '
        Private Function FindVolumeFromCache(ByVal elevationOffset As Double) As Double
            'get bounding box
            Dim boundingBox As BoundingBox2d =
                _boundary.BoundingBox.ToBoundingBox2d()
            ' The counts come from the fields, so _lowerSurfaceElevations,
            ' _upperSurfaceElevations and _boundaryCache must be at least as large. With DeltaX
            ' and DeltaY of 100 and 20 columns, each cell is 25 square units, and a column 2 high
            ' adds 50.
            Dim numXColumns As Integer = _numXColumns
            Dim numYColumns As Integer = _numYColumns
            Dim deltaX As Double = boundingBox.DeltaX / numXColumns
            Dim deltaY As Double = boundingBox.DeltaY / numYColumns

            ' elevationOffset is added to every column. This lets the solver move a flat upper
            ' level up or down without resampling the upper surface.
            Dim volume As Double = 0
            For ix As Integer = 0 To numXColumns - 1
                For iy As Integer = 0 To numYColumns - 1
                    Dim columnHeight As Double = elevationOffset + _
                        _upperSurfaceElevations(ix, iy) - _
                        _lowerSurfaceElevations(ix, iy)
                    Dim x As Double = boundingBox.MinX + ix * deltaX
                    Dim y As Double = boundingBox.MinY + iy * deltaY

                    If _boundaryCache(ix, iy) Then
                        ' Only positive heights count, so cells where the upper level lies below
                        ' the lower surface add nothing. A NaN height also fails this test and is
                        ' skipped.
                        If columnHeight > 0 Then
                            volume += deltaX * deltaY * columnHeight
                        End If
                    End If
                Next
            Next
            Return volume
        End Function

        '
        ' Find the volume of the intersected point in the surface mesh grid against the pit surface grid.
        '
        Private Function FindVolumeFromCacheCorners2(ByVal elevationOffset As Double) As Double
            'get bounding box
            Dim boundingBox As BoundingBox2d =
                _boundary.BoundingBox.ToBoundingBox2d()

            ' Node spacing is DeltaX / (n - 1), and each cell reads nodes ix + 1 and iy + 1. Both
            ' elevation caches and _boundaryCacheCorners must therefore reach index n in each
            ' direction.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            Dim volume As Double = 0
            For ix As Integer = 0 To numXColumns - 1
                For iy As Integer = 0 To numYColumns - 1

                    Dim columnHeight0 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix, iy) - _
                        _lowerSurfaceElevations(ix, iy)
                    Dim columnHeight1 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix + 1, iy) - _
                        _lowerSurfaceElevations(ix + 1, iy)
                    Dim columnHeight2 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix, iy + 1) - _
                        _lowerSurfaceElevations(ix, iy + 1)
                    Dim columnHeight3 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix + 1, iy + 1) - _
                        _lowerSurfaceElevations(ix + 1, iy + 1)

                    ' A cell with all four corners inside takes the mean of its positive corner
                    ' heights. That mean covers the full cell only when all four are positive, and
                    ' half the cell otherwise. Heights 2, 2, 0 and -1 give a mean of 2 over half
                    ' the area.
                    If _boundaryCacheCorners(ix, iy) AndAlso _boundaryCacheCorners(ix + 1, iy) AndAlso _boundaryCacheCorners(ix, iy + 1) AndAlso _boundaryCacheCorners(ix + 1, iy + 1) Then
                        'calculate averages, include only positive columns in average
                        Dim countPositive As Integer = 0
                        Dim totalHeight As Double = 0.0
                        If columnHeight0 > 0 Then
                            totalHeight += columnHeight0
                            countPositive += 1
                        End If
                        If columnHeight1 > 0 Then
                            totalHeight += columnHeight1
                            countPositive += 1
                        End If
                        If columnHeight2 > 0 Then
                            totalHeight += columnHeight2
                            countPositive += 1
                        End If
                        If columnHeight3 > 0 Then
                            totalHeight += columnHeight3
                            countPositive += 1
                        End If

                        If countPositive > 0 Then
                            'totalHeight should be the total
                            If countPositive = 4 Then
                                volume += deltaX * deltaY * (totalHeight / countPositive)
                            Else
                                volume += deltaX * deltaY * (totalHeight / countPositive) * 0.5
                            End If
                        End If
                    ElseIf _boundaryCacheCorners(ix, iy) OrElse _boundaryCacheCorners(ix + 1, iy) OrElse _boundaryCacheCorners(ix, iy + 1) OrElse _boundaryCacheCorners(ix + 1, iy + 1) Then
                        'calculate averages, include only positive columns in average
                        Dim countPositive As Integer = 0
                        Dim totalHeight As Double = 0.0
                        If columnHeight0 > 0 Then
                            totalHeight += columnHeight0
                            countPositive += 1
                        End If
                        If columnHeight1 > 0 Then
                            totalHeight += columnHeight1
                            countPositive += 1
                        End If
                        If columnHeight2 > 0 Then
                            totalHeight += columnHeight2
                            countPositive += 1
                        End If
                        If columnHeight3 > 0 Then
                            totalHeight += columnHeight3
                            countPositive += 1
                        End If
                        If countPositive > 0 Then
                            ' Cells with only some corners inside always use half the cell area
                            ' times the mean of their positive corners.
                            volume += deltaX * deltaY * (totalHeight / countPositive) * 0.5

                        End If
                    End If
                Next
            Next
            Return volume
        End Function

        '
        ' Find the volume of the intersected point in the surface mesh grid against the pit surface grid.
        '
        Private Function FindVolumeFromCacheCorners(ByVal elevationOffset As Double, lowerSurface As GeometryNode, upperSurface As GeometryNode) As Double
            'get bounding box
            Dim boundingBox As BoundingBox2d =
                _boundary.BoundingBox.ToBoundingBox2d()

            ' Same node spacing and index range as FindVolumeFromCacheCorners2. upperSurface and
            ' lowerSurface are queried only for cells that get split below.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)


            Dim volume As Double = 0

            'Perform
            For ix As Integer = 0 To numXColumns - 1
                For iy As Integer = 0 To numYColumns - 1

                    Dim columnHeight0 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix, iy) - _
                        _lowerSurfaceElevations(ix, iy)
                    Dim columnHeight1 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix + 1, iy) - _
                        _lowerSurfaceElevations(ix + 1, iy)
                    Dim columnHeight2 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix, iy + 1) - _
                        _lowerSurfaceElevations(ix, iy + 1)
                    Dim columnHeight3 As Double = elevationOffset + _
                        _upperSurfaceElevations(ix + 1, iy + 1) - _
                        _lowerSurfaceElevations(ix + 1, iy + 1)

                    ' Cells fully inside with four positive corners are summed directly. Every
                    ' other counted cell is split into four quarter cells, sampled at the edge
                    ' midpoints and the centre.
                    If _boundaryCacheCorners(ix, iy) AndAlso _boundaryCacheCorners(ix + 1, iy) AndAlso _boundaryCacheCorners(ix, iy + 1) AndAlso _boundaryCacheCorners(ix + 1, iy + 1) Then
                        'calculate averages, include only positive columns in average
                        Dim countPositive As Integer = 0
                        Dim totalHeight As Double = 0.0
                        If columnHeight0 > 0 Then
                            totalHeight += columnHeight0
                            countPositive += 1
                        End If
                        If columnHeight1 > 0 Then
                            totalHeight += columnHeight1
                            countPositive += 1
                        End If
                        If columnHeight2 > 0 Then
                            totalHeight += columnHeight2
                            countPositive += 1
                        End If
                        If columnHeight3 > 0 Then
                            totalHeight += columnHeight3
                            countPositive += 1
                        End If

                        If countPositive > 0 Then
                            'totalHeight should be the total
                            If countPositive = 4 Then
                                volume += deltaX * deltaY * (totalHeight / countPositive)
                            Else
                                ' V00 to V22 form a 3 by 3 lattice over the cell, labelled by row
                                ' then column. The corner nodes reuse the cached elevations, and
                                ' the midpoints are interpolated from upperSurface.
                                Dim relocateV00 As New Vector3d(ix * deltaX,
                                                                iy * deltaY,
                                                                _upperSurfaceElevations(ix, iy))

                                Dim relocateV01 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                                iy * deltaY,
                                                                upperSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY, False))
                                Dim relocateV02 As New Vector3d(ix * deltaX + deltaX,
                                                                iy * deltaY,
                                                                _upperSurfaceElevations(ix + 1, iy))

                                Dim relocateV10 As New Vector3d(ix * deltaX,
                                                                iy * deltaY + 0.5 * deltaY,
                                                                upperSurface.GetInterpolatedElevation(ix * deltaX, iy * deltaY + 0.5 * deltaY, False))
                                Dim relocateV11 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                                iy * deltaY + 0.5 * deltaY,
                                                                upperSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY + 0.5 * deltaY, False))
                                Dim relocateV12 As New Vector3d(ix * deltaX + deltaX,
                                                                iy * deltaY + 0.5 * deltaY,
                                                                upperSurface.GetInterpolatedElevation(ix * deltaX + deltaX, iy * deltaY + 0.5 * deltaY, False))

                                Dim relocateV20 As New Vector3d(ix * deltaX,
                                                                iy * deltaY + deltaY,
                                                                _upperSurfaceElevations(ix, iy + 1))
                                Dim relocateV21 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                                iy * deltaY + deltaY,
                                                                upperSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY + deltaY, False))
                                Dim relocateV22 As New Vector3d(ix * deltaX + deltaX,
                                                                iy * deltaY + deltaY,
                                                                _upperSurfaceElevations(ix + 1, iy + 1))

                                'LOWER
                                Dim relocateVB00 As New Vector3d(ix * deltaX,
                                                                iy * deltaY,
                                                                _lowerSurfaceElevations(ix, iy))
                                Dim relocateVB01 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                                iy * deltaY,
                                                                lowerSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY, False))
                                Dim relocateVB02 As New Vector3d(ix * deltaX + deltaX,
                                                                iy * deltaY,
                                                                _lowerSurfaceElevations(ix + 1, iy))

                                Dim relocateVB10 As New Vector3d(ix * deltaX,
                                                                iy * deltaY + 0.5 * deltaY,
                                                                lowerSurface.GetInterpolatedElevation(ix * deltaX, iy * deltaY + 0.5 * deltaY, False))
                                ' The centre lower value comes from InterpolateElevation over the
                                ' cached lower grid. The other lower midpoints query lowerSurface
                                ' directly.
                                Dim relocateVB11 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                                iy * deltaY + 0.5 * deltaY,
                                                                InterpolateElevation(False, ix * deltaX + 0.5 * deltaX, iy * deltaY + 0.5 * deltaY))
                                Dim relocateVB12 As New Vector3d(ix * deltaX + deltaX,
                                                                iy * deltaY + 0.5 * deltaY,
                                                                lowerSurface.GetInterpolatedElevation(ix * deltaX + deltaX, iy * deltaY + 0.5 * deltaY, False))

                                Dim relocateVB20 As New Vector3d(ix * deltaX,
                                                                iy * deltaY + deltaY,
                                                                _lowerSurfaceElevations(ix, iy + 1))
                                Dim relocateVB21 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                                iy * deltaY + deltaY,
                                                                lowerSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY + deltaY, False))
                                Dim relocateVB22 As New Vector3d(ix * deltaX + deltaX,
                                                                iy * deltaY + deltaY,
                                                                _lowerSurfaceElevations(ix + 1, iy + 1))

                                Dim h1 As Double = relocateV00.Z - relocateVB00.Z
                                Dim h2 As Double = relocateV01.Z - relocateVB01.Z
                                Dim h3 As Double = relocateV02.Z - relocateVB02.Z
                                Dim h4 As Double = relocateV10.Z - relocateVB10.Z
                                Dim h5 As Double = relocateV11.Z - relocateVB11.Z
                                Dim h6 As Double = relocateV12.Z - relocateVB12.Z

                                Dim h7 As Double = relocateV20.Z - relocateVB20.Z
                                Dim h8 As Double = relocateV21.Z - relocateVB21.Z
                                Dim h9 As Double = relocateV22.Z - relocateVB22.Z

                                ' The boundary polygon is rebuilt for every split cell. Corner
                                ' flags come from the cache and midpoint flags from PointInside.
                                Dim bndry As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()

                                Dim b01 As Boolean = _boundaryCacheCorners(ix, iy)
                                ' b01, b02, b20 and b22CornerCheck are the cell corners V00, V02,
                                ' V20 and V22. b11, b10, b12, b21 and b22 test V01, V10, V11, V12
                                ' and V21 in that order.
                                Dim b11 As Boolean = bndry.PointInside(relocateV01.X, relocateV01.Y)

                                Dim b02 As Boolean = _boundaryCacheCorners(ix + 1, iy)
                                Dim b10 As Boolean = bndry.PointInside(relocateV10.X, relocateV10.Y)
                                Dim b12 As Boolean = bndry.PointInside(relocateV11.X, relocateV11.Y)
                                Dim b21 As Boolean = bndry.PointInside(relocateV12.X, relocateV12.Y)

                                Dim b20 As Boolean = _boundaryCacheCorners(ix, iy + 1)
                                Dim b22 As Boolean = bndry.PointInside(relocateV21.X, relocateV21.Y)
                                Dim b22CornerCheck As Boolean = _boundaryCacheCorners(ix + 1, iy + 1)

                                'r1
                                countPositive = 0
                                ' Quarter r1 is the V00-V01-V10-V11 square. Each quarter adds
                                ' (deltaX / 2) * (deltaY / 2) times the mean of its positive
                                ' heights, halved unless all four heights are positive and its
                                ' four flags are true. With deltaX 10, deltaY 8 and heights 1, 2,
                                ' 3 and 4 all inside, it adds 20 * 2.5 = 50.
                                totalHeight = 0.0
                                If h1 > 0 Then
                                    totalHeight += h1
                                    countPositive += 1
                                End If
                                If h2 > 0 Then
                                    totalHeight += h2
                                    countPositive += 1
                                End If
                                If h4 > 0 Then
                                    totalHeight += h4
                                    countPositive += 1
                                End If
                                If h5 > 0 Then
                                    totalHeight += h5
                                    countPositive += 1
                                End If
                                If countPositive > 0 Then
                                    If countPositive = 4 AndAlso b01 AndAlso b11 AndAlso b10 AndAlso b12 Then
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                                    Else
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                                    End If
                                End If
                                'r2
                                countPositive = 0
                                ' Quarter r2 is the V01-V02-V11-V12 square, checked with the flags
                                ' of those four nodes.
                                totalHeight = 0.0
                                If h2 > 0 Then
                                    totalHeight += h2
                                    countPositive += 1
                                End If
                                If h3 > 0 Then
                                    totalHeight += h3
                                    countPositive += 1
                                End If
                                If h5 > 0 Then
                                    totalHeight += h5
                                    countPositive += 1
                                End If
                                If h6 > 0 Then
                                    totalHeight += h6
                                    countPositive += 1
                                End If
                                If countPositive > 0 Then
                                    If countPositive = 4 AndAlso b11 AndAlso b02 AndAlso b12 AndAlso b21 Then
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                                    Else
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                                    End If
                                End If
                                'r3
                                countPositive = 0
                                ' Quarter r3 is the V10-V11-V20-V21 square.
                                totalHeight = 0.0
                                If h4 > 0 Then
                                    totalHeight += h4
                                    countPositive += 1
                                End If
                                If h5 > 0 Then
                                    totalHeight += h5
                                    countPositive += 1
                                End If
                                If h7 > 0 Then
                                    totalHeight += h7
                                    countPositive += 1
                                End If
                                If h8 > 0 Then
                                    totalHeight += h8
                                    countPositive += 1
                                End If
                                If countPositive > 0 Then
                                    If countPositive = 4 AndAlso b10 AndAlso b12 AndAlso b20 AndAlso b22 Then
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                                    Else
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                                    End If
                                End If
                                'r4
                                countPositive = 0
                                ' Quarter r4 is the V11-V12-V21-V22 square, whose last corner uses
                                ' the cached corner flag.
                                totalHeight = 0.0
                                If h5 > 0 Then
                                    totalHeight += h5
                                    countPositive += 1
                                End If
                                If h6 > 0 Then
                                    totalHeight += h6
                                    countPositive += 1
                                End If
                                If h8 > 0 Then
                                    totalHeight += h8
                                    countPositive += 1
                                End If
                                If h9 > 0 Then
                                    totalHeight += h9
                                    countPositive += 1
                                End If

                                If countPositive > 0 Then
                                    If countPositive = 4 AndAlso b12 AndAlso b21 AndAlso b22 AndAlso b22CornerCheck Then
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                                    Else
                                        volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                                    End If
                                End If

                            End If

                        End If
                    ElseIf _boundaryCacheCorners(ix, iy) OrElse _boundaryCacheCorners(ix + 1, iy) OrElse _boundaryCacheCorners(ix, iy + 1) OrElse _boundaryCacheCorners(ix + 1, iy + 1) Then
                        'calculate averages, include only positive columns in average
                        Dim countPositive As Integer = 0
                        Dim totalHeight As Double = 0.0
                        ' Cells with only some corners inside get the same quarter split. Here the
                        ' per-quarter flags, not the corner test alone, decide whether each
                        ' quarter counts in full or at half.
                        Dim relocateV00 As New Vector3d(ix * deltaX,
                                                        iy * deltaY,
                                                        _upperSurfaceElevations(ix, iy))

                        Dim relocateV01 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                        iy * deltaY,
                                                        upperSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY, False))
                        Dim relocateV02 As New Vector3d(ix * deltaX + deltaX,
                                                        iy * deltaY,
                                                        _upperSurfaceElevations(ix + 1, iy))

                        Dim relocateV10 As New Vector3d(ix * deltaX,
                                                        iy * deltaY + 0.5 * deltaY,
                                                        upperSurface.GetInterpolatedElevation(ix * deltaX, iy * deltaY + 0.5 * deltaY, False))
                        Dim relocateV11 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                        iy * deltaY + 0.5 * deltaY,
                                                        upperSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY + 0.5 * deltaY, False))
                        Dim relocateV12 As New Vector3d(ix * deltaX + deltaX,
                                                        iy * deltaY + 0.5 * deltaY,
                                                        upperSurface.GetInterpolatedElevation(ix * deltaX + deltaX, iy * deltaY + 0.5 * deltaY, False))

                        Dim relocateV20 As New Vector3d(ix * deltaX,
                                                        iy * deltaY + deltaY,
                                                        _upperSurfaceElevations(ix, iy + 1))
                        Dim relocateV21 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                        iy * deltaY + deltaY,
                                                        upperSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY + deltaY, False))
                        Dim relocateV22 As New Vector3d(ix * deltaX + deltaX,
                                                        iy * deltaY + deltaY,
                                                        _upperSurfaceElevations(ix + 1, iy + 1))

                        'LOWER
                        Dim relocateVB00 As New Vector3d(ix * deltaX,
                                                        iy * deltaY,
                                                        _lowerSurfaceElevations(ix, iy))
                        Dim relocateVB01 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                        iy * deltaY,
                                                        lowerSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY, False))
                        Dim relocateVB02 As New Vector3d(ix * deltaX + deltaX,
                                                        iy * deltaY,
                                                        _lowerSurfaceElevations(ix + 1, iy))

                        Dim relocateVB10 As New Vector3d(ix * deltaX,
                                                        iy * deltaY + 0.5 * deltaY,
                                                        lowerSurface.GetInterpolatedElevation(ix * deltaX, iy * deltaY + 0.5 * deltaY, False))
                        Dim relocateVB11 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                        iy * deltaY + 0.5 * deltaY,
                                                        InterpolateElevation(False, ix * deltaX + 0.5 * deltaX, iy * deltaY + 0.5 * deltaY))
                        Dim relocateVB12 As New Vector3d(ix * deltaX + deltaX,
                                                        iy * deltaY + 0.5 * deltaY,
                                                        lowerSurface.GetInterpolatedElevation(ix * deltaX + deltaX, iy * deltaY + 0.5 * deltaY, False))

                        Dim relocateVB20 As New Vector3d(ix * deltaX,
                                                        iy * deltaY + deltaY,
                                                        _lowerSurfaceElevations(ix, iy + 1))
                        Dim relocateVB21 As New Vector3d(ix * deltaX + 0.5 * deltaX,
                                                        iy * deltaY + deltaY,
                                                        lowerSurface.GetInterpolatedElevation(ix * deltaX + 0.5 * deltaX, iy * deltaY + deltaY, False))
                        Dim relocateVB22 As New Vector3d(ix * deltaX + deltaX,
                                                        iy * deltaY + deltaY,
                                                        _lowerSurfaceElevations(ix + 1, iy + 1))

                        Dim h1 As Double = relocateV00.Z - relocateVB00.Z
                        Dim h2 As Double = relocateV01.Z - relocateVB01.Z
                        Dim h3 As Double = relocateV02.Z - relocateVB02.Z
                        Dim h4 As Double = relocateV10.Z - relocateVB10.Z
                        Dim h5 As Double = relocateV11.Z - relocateVB11.Z
                        Dim h6 As Double = relocateV12.Z - relocateVB12.Z

                        Dim h7 As Double = relocateV20.Z - relocateVB20.Z
                        Dim h8 As Double = relocateV21.Z - relocateVB21.Z
                        Dim h9 As Double = relocateV22.Z - relocateVB22.Z

                        Dim bndry As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()

                        Dim b01 As Boolean = _boundaryCacheCorners(ix, iy)
                        Dim b11 As Boolean = bndry.PointInside(relocateV01.X, relocateV01.Y)

                        Dim b02 As Boolean = _boundaryCacheCorners(ix + 1, iy)
                        Dim b10 As Boolean = bndry.PointInside(relocateV10.X, relocateV10.Y)
                        Dim b12 As Boolean = bndry.PointInside(relocateV11.X, relocateV11.Y)
                        Dim b21 As Boolean = bndry.PointInside(relocateV12.X, relocateV12.Y)

                        Dim b20 As Boolean = _boundaryCacheCorners(ix, iy + 1)
                        Dim b22 As Boolean = bndry.PointInside(relocateV21.X, relocateV21.Y)
                        Dim b22CornerCheck As Boolean = _boundaryCacheCorners(ix + 1, iy + 1)

                        'r1
                        countPositive = 0
                        totalHeight = 0.0
                        If h1 > 0 Then
                            totalHeight += h1
                            countPositive += 1
                        End If
                        If h2 > 0 Then
                            totalHeight += h2
                            countPositive += 1
                        End If
                        If h4 > 0 Then
                            totalHeight += h4
                            countPositive += 1
                        End If
                        If h5 > 0 Then
                            totalHeight += h5
                            countPositive += 1
                        End If
                        If countPositive > 0 Then
                            If countPositive = 4 AndAlso b01 AndAlso b11 AndAlso b10 AndAlso b12 Then
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                            Else
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                            End If
                        End If
                        'r2
                        countPositive = 0
                        totalHeight = 0.0
                        If h2 > 0 Then
                            totalHeight += h2
                            countPositive += 1
                        End If
                        If h3 > 0 Then
                            totalHeight += h3
                            countPositive += 1
                        End If
                        If h5 > 0 Then
                            totalHeight += h5
                            countPositive += 1
                        End If
                        If h6 > 0 Then
                            totalHeight += h6
                            countPositive += 1
                        End If
                        If countPositive > 0 Then
                            If countPositive = 4 AndAlso b11 AndAlso b02 AndAlso b12 AndAlso b21 Then
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                            Else
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                            End If
                        End If
                        'r3
                        countPositive = 0
                        totalHeight = 0.0
                        If h4 > 0 Then
                            totalHeight += h4
                            countPositive += 1
                        End If
                        If h5 > 0 Then
                            totalHeight += h5
                            countPositive += 1
                        End If
                        If h7 > 0 Then
                            totalHeight += h7
                            countPositive += 1
                        End If
                        If h8 > 0 Then
                            totalHeight += h8
                            countPositive += 1
                        End If
                        If countPositive > 0 Then
                            If countPositive = 4 AndAlso b10 AndAlso b12 AndAlso b20 AndAlso b22 Then
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                            Else
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                            End If
                        End If
                        'r4
                        countPositive = 0
                        totalHeight = 0.0
                        If h5 > 0 Then
                            totalHeight += h5
                            countPositive += 1
                        End If
                        If h6 > 0 Then
                            totalHeight += h6
                            countPositive += 1
                        End If
                        If h8 > 0 Then
                            totalHeight += h8
                            countPositive += 1
                        End If
                        If h9 > 0 Then
                            totalHeight += h9
                            countPositive += 1
                        End If

                        If countPositive > 0 Then
                            If countPositive = 4 AndAlso b12 AndAlso b21 AndAlso b22 AndAlso b22CornerCheck Then
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive)
                            Else
                                volume += deltaX * 0.5 * (deltaY * 0.5) * (totalHeight / countPositive) * 0.5
                            End If
                        End If

                    End If
                Next
            Next
            Return volume


        End Function

        '
        ' Returns the projected height along a ray from the nearest deposition point to the X,Y coordinate.
        '
        Private Function HeightFromNearestDP(boundary As Polygon2d, dps As Polygon3d, x As Double, y As Double, arctan As Double, dpZero As Boolean) As Double
            ' Linear search over every point by squared XY distance, so Z plays no part in the
            ' choice. Because the test is strict, the first of several equally near points wins.
            Dim foundDp As Integer = -1    'index of the nearest deposition point found
            Dim nearestDistSq As Double = Double.NaN   'square of the distance to this point

            For ix As Integer = 0 To dps.Count - 1
                Dim dpx As Double = (dps(ix).X - x)
                Dim dpy As Double = (dps(ix).Y - y)
                Dim distanceSq As Double = dpx * dpx + dpy * dpy
                If foundDp < 0 OrElse distanceSq < nearestDistSq Then
                    foundDp = ix
                    nearestDistSq = distanceSq
                End If
            Next

            Dim result As Double
            'no deposition points found, set to nan
            If foundDp < 0 Then
                ' An empty point list yields NaN, which the later routines treat as a node without
                ' a value.
                result = Double.NaN
            Else
                ' dpZero drops the point's own Z, leaving only the sloped offset. A distance of 30
                ' with a factor of -0.1 gives -3, or 97 when the point's Z is 100.
                If dpZero Then
                    result = Math.Sqrt(nearestDistSq) * arctan
                Else
                    result = dps(foundDp).Z + Math.Sqrt(nearestDistSq) * arctan
                End If
            End If

            Return result

        End Function

        ''' <summary>
        ''' Replaces the cached upper grid with the user surface resampled at grid nodes. It then
        ''' sums the volume against the cached lower grid with no offset.
        ''' </summary>
        Public Function SetGridForUserDefinedDepositionalSurface(ByVal surface As GeometryNode) As Double
            ' Re-calculates the _upperSurfaceElevations
            ' Setting precalculeted Values into Upper Surface Elevations
            _upperSurfaceElevations = CalculateDepositionalSurfaceFromUserDefinedSurface(surface)
            Return FindVolumeFromCache(0.0)
        End Function

        Public Function CalculateDepositionalSurfaceFromUserDefinedSurface(ByVal surface As GeometryNode) As Double(,)
            ' Samples at nodes spaced DeltaX / (n - 1) from MinX, but includes or excludes each
            ' node using the cell-centre flag of the same index from _boundaryCache. Excluded
            ' nodes become NaN and add no volume later.
            Dim surfaceElevations(_numXColumns - 1, _numYColumns - 1) As Double

            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            For ix As Integer = 0 To _numXColumns - 1
                For iy As Integer = 0 To _numYColumns - 1
                    Dim x As Double = boundingBox.MinX + ix * deltaX
                    Dim y As Double = boundingBox.MinY + iy * deltaY

                    If _boundaryCache(ix, iy) Then
                        surfaceElevations(ix, iy) = surface.GetInterpolatedElevation(x, y, False)
                    Else
                        surfaceElevations(ix, iy) = Double.NaN
                    End If
                Next
            Next

            ' The optional floor is applied after sampling, so it can only raise values. NaN nodes
            ' stay NaN because Math.Max returns NaN when either argument is NaN.
            EnforceLowerElevationBoundOnSurface(surfaceElevations)

            Return surfaceElevations
        End Function

        Public Function CalculateSurfaceFromDepositionPoints(dps As Polygon3d, angle As Double, dpZero As Boolean) As Double(,)
            ' Positive angles and the Double.MinValue marker return Nothing, so every caller must
            ' be able to handle a missing grid.
            If angle > 0 OrElse angle = Double.MinValue Then
                Return Nothing
            End If

            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            ' Node spacing over the box matches BuildSurfaceMeshFromElevation, so result index (i,
            ' j) lines up with that method's xList and yList.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)
            'get the slope of the deposition surface
            Dim arctan As Double = Math.Atan(angle * Math.PI / 180.0)
            'get the horizontal distance between postings
            Dim mindx As Double = Math.Sqrt(deltaX * deltaX + deltaY * deltaY)

            'holding area for result
            Dim surfaceElevations(_numXColumns - 1, _numYColumns - 1) As Double
            'determines whether this value needs to be checked
            Dim unfinished(_numXColumns - 1, _numYColumns - 1) As Boolean
            'determines whether this value has been used (or processed)
            Dim used(_numXColumns - 1, _numYColumns - 1) As Boolean

            Dim polyBoundary As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()

            'ONLY SET THE INITIAL VALUES
            For ix As Integer = 0 To _numXColumns - 1
                For iy As Integer = 0 To _numYColumns - 1
                    Dim x As Double = boundingBox.MinX + ix * deltaX
                    Dim y As Double = boundingBox.MinY + iy * deltaY
                    unfinished(ix, iy) = True   'set spot to be unfinished
                    If _boundaryCache(ix, iy) Then
                        ' Each flagged node starts at the nearest deposition point's Z plus the
                        ' distance times the slope factor. With angle -10 the factor is
                        ' Atan(-0.1745), about -0.173, so a node 20 units away sits about 3.5
                        ' below the point.
                        surfaceElevations(ix, iy) = HeightFromNearestDP(polyBoundary, dps, x, y, arctan, dpZero)
                    Else 'if not within the boundary box, set to double.nan to deactivate this point
                        surfaceElevations(ix, iy) = Double.NaN
                    End If
                Next
            Next

            If angle > 0 Then
                Dim morework As Boolean

                Do
                    morework = False
                    For iy As Integer = 0 To _numYColumns - 1
                        For ix As Integer = 0 To _numXColumns - 1

                            'only look at boundaries that contain the dp and is unfinished yet
                            If unfinished(ix, iy) AndAlso used(ix, iy) Then
                                'start off with a huge height
                                Dim lowestHeight As Double = surfaceElevations(ix, iy)

                                'attempt to take a lower height to the left
                                If ix > 0 Then
                                    If Not Double.IsNaN(surfaceElevations(ix - 1, iy)) Then
                                        Dim height As Double = surfaceElevations(ix - 1, iy) + arctan * deltaX
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height to the right
                                If ix < _numXColumns - 1 Then
                                    If Not Double.IsNaN(surfaceElevations(ix + 1, iy)) Then
                                        Dim height As Double = surfaceElevations(ix + 1, iy) + arctan * deltaX
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height down
                                If iy > 0 Then
                                    If Not Double.IsNaN(surfaceElevations(ix, iy - 1)) Then
                                        Dim height As Double = surfaceElevations(ix, iy - 1) + arctan * deltaY
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height up
                                If iy < _numYColumns - 1 Then
                                    If Not Double.IsNaN(surfaceElevations(ix, iy + 1)) Then
                                        Dim height As Double = surfaceElevations(ix, iy + 1) + arctan * deltaY
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height to the left down
                                If ix > 0 AndAlso iy > 0 Then
                                    If Not Double.IsNaN(surfaceElevations(ix - 1, iy - 1)) Then
                                        Dim height As Double = surfaceElevations(ix - 1, iy - 1) + arctan * mindx
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height to the right down
                                If ix < _numXColumns - 1 AndAlso iy > 0 Then
                                    If Not Double.IsNaN(surfaceElevations(ix + 1, iy - 1)) Then
                                        Dim height As Double = surfaceElevations(ix + 1, iy - 1) + arctan * mindx
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height to the left up
                                If ix > 0 AndAlso iy < _numYColumns - 1 Then
                                    If Not Double.IsNaN(surfaceElevations(ix - 1, iy + 1)) Then
                                        Dim height As Double = surfaceElevations(ix - 1, iy + 1) + arctan * mindx
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'attempt to take a lower height to the right up
                                If ix < _numXColumns - 1 AndAlso iy < _numYColumns - 1 Then
                                    If Not Double.IsNaN(surfaceElevations(ix + 1, iy + 1)) Then
                                        Dim height As Double = surfaceElevations(ix + 1, iy + 1) + arctan * mindx
                                        If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                            lowestHeight = height
                                        End If
                                    End If
                                End If

                                'if there is a valid lower height...
                                If Not Double.IsNaN(lowestHeight) Then
                                    'and it is lower than the current height 
                                    If Double.IsNaN(surfaceElevations(ix, iy)) OrElse IIf(angle < 0, surfaceElevations(ix, iy) < lowestHeight, surfaceElevations(ix, iy) > lowestHeight) Then
                                        'replace the current height with the lower height
                                        surfaceElevations(ix, iy) = lowestHeight
                                        'mark the spot finished
                                        unfinished(ix, iy) = False
                                        'mark neighbours as unfinished
                                        If ix > 0 Then
                                            unfinished(ix - 1, iy) = True
                                        End If
                                        If ix < _numXColumns - 1 Then
                                            unfinished(ix + 1, iy) = True
                                        End If
                                        If iy > 0 Then
                                            unfinished(ix, iy - 1) = True
                                        End If
                                        If iy < _numYColumns - 1 Then
                                            unfinished(ix, iy + 1) = True
                                        End If
                                        If ix > 0 AndAlso iy > 0 Then
                                            unfinished(ix - 1, iy - 1) = True
                                        End If
                                        If ix < _numXColumns - 1 AndAlso iy > 0 Then
                                            unfinished(ix + 1, iy - 1) = True
                                        End If
                                        If ix > 0 AndAlso iy < _numYColumns - 1 Then
                                            unfinished(ix - 1, iy + 1) = True
                                        End If
                                        If ix < _numXColumns - 1 AndAlso iy < _numYColumns - 1 Then
                                            unfinished(ix + 1, iy + 1) = True
                                        End If
                                        morework = True
                                    End If
                                End If
                            End If
                        Next
                    Next
                Loop While morework

            End If

            ' The optional floor is applied last, after every node has its value.
            Me.EnforceLowerElevationBoundOnSurface(surfaceElevations)

            Return surfaceElevations
        End Function

        '
        ' Lower bound limits a model surface height to always be above some lower bound surface(ex.lower surface)
        '
        Public Sub EnforceLowerElevationBoundOnSurface(ByRef gridZValues As Double(,))
            ' Loops over _numXColumns by _numYColumns, so both arrays need at least those bounds.
            ' Nothing changes when no floor is set.
            If _minimumDepositionSurfaceElevations IsNot Nothing Then
                For j As Integer = 0 To _numYColumns - 1
                    For k As Integer = 0 To _numXColumns - 1
                        gridZValues(k, j) = Math.Max(gridZValues(k, j), _minimumDepositionSurfaceElevations(k, j))
                    Next
                Next

            End If
        End Sub

        Public Function CalculateSurfaceFromDepositionPointsCorners(dps As Polygon3d, angle As Double, dpZero As Boolean) As Double(,)
            ' Unlike the centre version, any non-zero angle proceeds; only zero and
            ' Double.MinValue return Nothing. The sign decides whether relaxation keeps the higher
            ' candidate (negative angle) or the lower one (positive angle).
            If angle = 0 OrElse angle = Double.MinValue Then
                Return Nothing
            End If

            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)
            'get the slope of the deposition surface
            Dim arctan As Double = Math.Atan(angle * Math.PI / 180.0)
            'get the horizontal distance between postings
            Dim mindx As Double = Math.Sqrt(deltaX * deltaX + deltaY * deltaY)


            ' Quadtree
            _boundaryQuadtree = Miscellaneous.BuildBoundaryQuadtree(_boundary.PointsCurrent.ToPolygon2d(), Nothing)

            'holding area for result
            Dim surfaceElevations(_numXColumns, _numYColumns) As Double
            'determines whether this value lies within the boundary
            Dim unfinished(_numXColumns, _numYColumns) As Boolean
            'determines whether this value needs to be checked
            Dim used(_numXColumns, _numYColumns) As Boolean

            Dim polyBoundary As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()

            'ONLY SET THE INITIAL VALUES
            For ix As Integer = 0 To _numXColumns
                For iy As Integer = 0 To _numYColumns
                    Dim x As Double = boundingBox.MinX + ix * deltaX
                    Dim y As Double = boundingBox.MinY + iy * deltaY
                    ' used starts true everywhere, while unfinished is true only inside the
                    ' boundary. The first sweep therefore visits every inside node once.
                    used(ix, iy) = True   'set spot to be unfinished
                    ' Nodes outside the corner flags become NaN and stay NaN. They are never
                    ' visited, and NaN neighbours are skipped as sources.
                    If _boundaryCacheCorners(ix, iy) Then
                        surfaceElevations(ix, iy) = HeightFromNearestDP(polyBoundary, dps, x, y, arctan, dpZero)
                        unfinished(ix, iy) = True
                    Else 'if not within the boundary box, set to double.nan to deactivate this point
                        surfaceElevations(ix, iy) = Double.NaN
                        unfinished(ix, iy) = False
                    End If
                Next
            Next

            Dim morework As Boolean

            ' Relaxation sweeps repeat until a full pass changes nothing. A node gets one
            ' candidate from each of its eight neighbours: that neighbour's height plus the slope
            ' factor times the step, which is deltaX or deltaY along the axes and the cell
            ' diagonal for corner neighbours.
            Do
                morework = False
                For iy As Integer = 0 To _numYColumns
                    For ix As Integer = 0 To _numXColumns

                        'only look at boundaries that contain the dp and is unfinished yet
                        If unfinished(ix, iy) AndAlso used(ix, iy) Then
                            'start off with a huge height
                            Dim lowestHeight As Double = surfaceElevations(ix, iy)

                            'attempt to take a lower height to the left
                            If ix > 0 Then
                                If Not Double.IsNaN(surfaceElevations(ix - 1, iy)) Then
                                    ' With a negative angle the factor is negative and the node
                                    ' keeps the highest candidate, so no node ends up lower than a
                                    ' neighbour minus the slope over the distance. With a factor
                                    ' of -0.173 and deltaX 5, a neighbour at 100 offers 99.135,
                                    ' and a node at 98 rises to it.
                                    Dim height As Double = surfaceElevations(ix - 1, iy) + arctan * deltaX
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height to the right
                            If ix < _numXColumns - 1 Then
                                If Not Double.IsNaN(surfaceElevations(ix + 1, iy)) Then
                                    Dim height As Double = surfaceElevations(ix + 1, iy) + arctan * deltaX
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height down
                            If iy > 0 Then
                                If Not Double.IsNaN(surfaceElevations(ix, iy - 1)) Then
                                    Dim height As Double = surfaceElevations(ix, iy - 1) + arctan * deltaY
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height up
                            If iy < _numYColumns - 1 Then
                                If Not Double.IsNaN(surfaceElevations(ix, iy + 1)) Then
                                    Dim height As Double = surfaceElevations(ix, iy + 1) + arctan * deltaY
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height to the left down
                            If ix > 0 AndAlso iy > 0 Then
                                If Not Double.IsNaN(surfaceElevations(ix - 1, iy - 1)) Then
                                    Dim height As Double = surfaceElevations(ix - 1, iy - 1) + arctan * mindx
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height to the right down
                            If ix < _numXColumns - 1 AndAlso iy > 0 Then
                                If Not Double.IsNaN(surfaceElevations(ix + 1, iy - 1)) Then
                                    Dim height As Double = surfaceElevations(ix + 1, iy - 1) + arctan * mindx
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height to the left up
                            If ix > 0 AndAlso iy < _numYColumns - 1 Then
                                If Not Double.IsNaN(surfaceElevations(ix - 1, iy + 1)) Then
                                    Dim height As Double = surfaceElevations(ix - 1, iy + 1) + arctan * mindx
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'attempt to take a lower height to the right up
                            If ix < _numXColumns - 1 AndAlso iy < _numYColumns - 1 Then
                                If Not Double.IsNaN(surfaceElevations(ix + 1, iy + 1)) Then
                                    Dim height As Double = surfaceElevations(ix + 1, iy + 1) + arctan * mindx
                                    If Double.IsNaN(lowestHeight) OrElse IIf(angle < 0, height > lowestHeight, height < lowestHeight) Then
                                        lowestHeight = height
                                    End If
                                End If
                            End If

                            'if there is a valid lower height...
                            If Not Double.IsNaN(lowestHeight) Then
                                'and it is lower than the current height 
                                If Double.IsNaN(surfaceElevations(ix, iy)) OrElse IIf(angle < 0, surfaceElevations(ix, iy) < lowestHeight, surfaceElevations(ix, iy) > lowestHeight) Then
                                    'replace the current height with the lower height
                                    surfaceElevations(ix, iy) = lowestHeight
                                    'mark the spot finished
                                    used(ix, iy) = False
                                    'mark neighbours to be checked again
                                    If ix > 0 Then
                                        used(ix - 1, iy) = True
                                    End If
                                    If ix < _numXColumns - 1 Then
                                        used(ix + 1, iy) = True
                                    End If
                                    If iy > 0 Then
                                        used(ix, iy - 1) = True
                                    End If
                                    If iy < _numYColumns - 1 Then
                                        used(ix, iy + 1) = True
                                    End If
                                    If ix > 0 AndAlso iy > 0 Then
                                        used(ix - 1, iy - 1) = True
                                    End If
                                    If ix < _numXColumns - 1 AndAlso iy > 0 Then
                                        used(ix + 1, iy - 1) = True
                                    End If
                                    If ix > 0 AndAlso iy < _numYColumns - 1 Then
                                        used(ix - 1, iy + 1) = True
                                    End If
                                    If ix < _numXColumns - 1 AndAlso iy < _numYColumns - 1 Then
                                        used(ix + 1, iy + 1) = True
                                    End If
                                    ' Any change clears this node's used flag, sets it on all
                                    ' eight neighbours and requests another sweep. The loop
                                    ' therefore ends only after a sweep in which no node changed.
                                    morework = True
                                End If
                            End If
                        End If
                    Next
                Next
            Loop While morework

            '
            ' If elevation is below the minimum deposition surface, set to the height of that surface
            '
            If _minimumDepositionSurfaceElevations IsNot Nothing Then

                ' The floor is applied only when its bounds match this (n + 1) by (n + 1) grid
                ' exactly. Otherwise the grid is returned without clamping.
                If surfaceElevations.GetUpperBound(0) <> _minimumDepositionSurfaceElevations.GetUpperBound(0) OrElse surfaceElevations.GetUpperBound(1) <> _minimumDepositionSurfaceElevations.GetUpperBound(1) Then
                    Return surfaceElevations
                End If

                For j As Integer = 0 To _numYColumns
                    For i As Integer = 0 To _numXColumns
                        surfaceElevations(i, j) = Math.Max(surfaceElevations(i, j), _minimumDepositionSurfaceElevations(i, j))
                    Next
                Next
            End If

            Return surfaceElevations
        End Function

        '
        ' Subroutine constructs the lower surface with the boundary profile at edges
        '
        Private Sub ConstructLowerSurfaceWithBoundary(onlyWithBoundary As Boolean)
            ' Each variant is built once and cached, and the LowerSurface setter clears both so
            ' the next call rebuilds them.
            If onlyWithBoundary AndAlso _lowerSurfaceWithOnlyBoundary Is Nothing Then
                ' Only the lower surface's Z extent and the boundary are passed in, as two flat
                ' levels five box heights beyond MaxZ and MinZ. With MinZ 100 and MaxZ 140 the
                ' levels are 340 and -100.
                Dim lowerSurfaceBoundingBox = _lowerSurface.GetBoundingBox

                'construct a piece of the lower surface
                _lowerSurfaceWithOnlyBoundary = New GeometryNode(0, "", GeometryNode.GEOMETRY_DATA_TYPE.MESH, New Polygon3d())

                'build data as a column of length 10 * delta z
                Dim modelVolume As ModelVolumeDataBlock = VolumeCalculation.CalculateLayerMesh(New ModelVolumeDataBlock(),
                    New GeometryNodeKeyData(lowerSurfaceBoundingBox.MaxZ + 5 * lowerSurfaceBoundingBox.DeltaZ),
                    New GeometryNodeKeyData(lowerSurfaceBoundingBox.MinZ - 5 * lowerSurfaceBoundingBox.DeltaZ),
                    _boundary.PointsCurrent.ToPolygon2d(), Nothing, -1, Nothing, Nothing)
                'construct mesh of lower surface
                _lowerSurfaceWithOnlyBoundary.Points = modelVolume.BottomFillPoints
                ' The bottom fill points and indices are used as returned. Sidewall triangles are
                ' appended after them.
                _lowerSurfaceWithOnlyBoundary.Mesh = modelVolume.BottomFillIndices
                'add sidewall meshes (stair step)
                For Each sidewallSection In modelVolume.SidewallSections
                    ' Each sidewall section is a ring of points taken in pairs, and each pair
                    ' forms two triangles with the next pair. Mod wraps the last pair to the
                    ' first: with 6 points and 100 already present, j = 0 gives 100,101,102 and
                    ' 102,101,103, and j = 4 gives 104,105,100 and 100,105,101.
                    For j As Integer = 0 To sidewallSection.SidewallPoints.Count - 1 Step 2
                        ' startIndex is read before this section's points are appended, so the
                        ' indices point at where those points will land. The AddRange after the
                        ' inner loop must stay after it.
                        Dim startIndex As Integer = _lowerSurfaceWithOnlyBoundary.Points.Count
                        _lowerSurfaceWithOnlyBoundary.Mesh.AddRange(New Integer() {startIndex + j, startIndex + j + 1, startIndex + (j + 2) Mod sidewallSection.SidewallPoints.Count, startIndex + (j + 2) Mod sidewallSection.SidewallPoints.Count, startIndex + j + 1, startIndex + (j + 3) Mod sidewallSection.SidewallPoints.Count})
                    Next
                    _lowerSurfaceWithOnlyBoundary.Points.AddRange(sidewallSection.SidewallPoints)
                Next

            ElseIf onlyWithBoundary = False AndAlso _lowerSurfaceWithBoundary Is Nothing Then

                Dim lowerSurfaceBoundingBox = _lowerSurface.GetBoundingBox

                'construct a piece of the lower surface
                _lowerSurfaceWithBoundary = New GeometryNode(0, "", GeometryNode.GEOMETRY_DATA_TYPE.MESH, New Polygon3d())

                'build data as a column from above the lower surface down to the lower surface
                Dim lowerSurfaceGeometryKeyData As New GeometryNodeKeyData(_lowerSurface.Key)
                ' The bottom of the column is the lower surface itself, passed through key data
                ' that carries the node.
                lowerSurfaceGeometryKeyData.GeometryNode = _lowerSurface

                Dim lowerSurfaceHeight As Double
                Dim columnToIntersectKeyData As New GeometryNodeKeyData

                ' A flat lower surface has zero DeltaZ, so the top level is set a fixed 1000 above
                ' MaxZ instead of 1.5 box heights. With MaxZ 140 and DeltaZ 40, the normal top
                ' level is 200.
                If lowerSurfaceBoundingBox.DeltaZ = 0.0 Then
                    lowerSurfaceHeight = _lowerSurface.BoundingBox.MaxZ + 1000
                    columnToIntersectKeyData = New GeometryNodeKeyData(lowerSurfaceHeight)
                Else
                    lowerSurfaceHeight = _lowerSurface.BoundingBox.MaxZ

                    columnToIntersectKeyData =
                        New GeometryNodeKeyData(lowerSurfaceBoundingBox.MaxZ + 1.5 * lowerSurfaceBoundingBox.DeltaZ)
                End If

                Dim modelVolume As ModelVolumeDataBlock = VolumeCalculation.CalculateLayerMesh(New ModelVolumeDataBlock(),
                    columnToIntersectKeyData,
                    lowerSurfaceGeometryKeyData,
                    _boundary.PointsCurrent.ToPolygon2d(), Nothing, -1, Nothing, Nothing)

                'construct mesh of lower surface
                _lowerSurfaceWithBoundary.Points = modelVolume.BottomFillPoints
                _lowerSurfaceWithBoundary.Mesh = modelVolume.BottomFillIndices
                'add sidewall meshes (stair step)
                For Each sidewallSection In modelVolume.SidewallSections
                    For j As Integer = 0 To sidewallSection.SidewallPoints.Count - 1 Step 2
                        Dim startIndex As Integer = _lowerSurfaceWithBoundary.Points.Count
                        _lowerSurfaceWithBoundary.Mesh.AddRange(New Integer() {startIndex + j, startIndex + j + 1, startIndex + (j + 2) Mod sidewallSection.SidewallPoints.Count, startIndex + (j + 2) Mod sidewallSection.SidewallPoints.Count, startIndex + j + 1, startIndex + (j + 3) Mod sidewallSection.SidewallPoints.Count})
                    Next
                    _lowerSurfaceWithBoundary.Points.AddRange(sidewallSection.SidewallPoints)
                Next

            End If
        End Sub

        '
        ' Receive Pit Surface data and build a line segment list
        '
        Private Function IntersectPitSurfaceWithHeight(height As Double) As Polygon3d
            ' Returns a flat list in which each consecutive pair of points is one segment where
            ' the cached lower mesh crosses the given height.
            Dim result As New Polygon3d
            ' Vertices within 0.001 of the height count as lying on it.
            Const precision As Double = 1.0 / 1000

            'construct lower surface if necessary
            ConstructLowerSurfaceWithBoundary(False)

            '
            ' Get a list of polygons that make up the lower surface with boundary
            '
            'for each polygon in the lower surface
            For ix As Integer = 0 To _lowerSurfaceWithBoundary.MeshCurrent.Count - 1 Step 3
                ' Mesh indices come in triples, one triangle each.
                Dim v0 As Vector3d = _lowerSurfaceWithBoundary.PointsCurrent(_lowerSurfaceWithBoundary.MeshCurrent(ix))
                Dim v1 As Vector3d = _lowerSurfaceWithBoundary.PointsCurrent(_lowerSurfaceWithBoundary.MeshCurrent(ix + 1))
                Dim v2 As Vector3d = _lowerSurfaceWithBoundary.PointsCurrent(_lowerSurfaceWithBoundary.MeshCurrent(ix + 2))

                'skip if all points are above top surface
                If v0.Z > height AndAlso v1.Z > height AndAlso v2.Z > height Then Continue For
                'skip if all points are below top surface
                If v0.Z < height AndAlso v1.Z < height AndAlso v2.Z < height Then Continue For

                'flags for when one of the points are on the line
                Dim v0IsOnLine As Boolean = Math.Abs(v0.Z - height) < precision
                Dim v1IsOnLine As Boolean = Math.Abs(v1.Z - height) < precision
                Dim v2IsOnLine As Boolean = Math.Abs(v2.Z - height) < precision

                '
                ' Each pit polygon function as a line and intersects the surface line
                '
                'skip if the whole polygon lies on the line
                If v0IsOnLine AndAlso v1IsOnLine AndAlso v2IsOnLine Then Continue For

                'an edge lying on the line is the segment
                If v0IsOnLine AndAlso v1IsOnLine Then
                    ' Two on-line vertices give their shared edge as the segment. A triangle with
                    ' exactly one on-line vertex matches no branch and adds nothing.
                    result.AddRange(New Vector3d() {v0, v1})
                ElseIf v1IsOnLine AndAlso v2IsOnLine Then
                    result.AddRange(New Vector3d() {v1, v2})
                ElseIf v2IsOnLine AndAlso v0IsOnLine Then
                    result.AddRange(New Vector3d() {v2, v0})
                ElseIf Not v0IsOnLine AndAlso Not v1IsOnLine AndAlso Not v2IsOnLine Then
                    ' Each metric is the fraction along an edge at which the height is reached.
                    ' v0.Z 10, v1.Z 20 and height 12 give 0.2, so the point is v0 + 0.2 * (v1 -
                    ' v0). An edge with equal end heights divides by zero and gives an infinite
                    ' fraction, which fails the range test.
                    Dim metric0 As Double = (height - v0.Z) / (v1.Z - v0.Z)
                    Dim metric1 As Double = (height - v1.Z) / (v2.Z - v1.Z)
                    Dim metric2 As Double = (height - v2.Z) / (v0.Z - v2.Z)

                    Dim v0v1 As Boolean = metric0 >= 0.0 AndAlso metric0 <= 1.0
                    Dim v1v2 As Boolean = metric1 >= 0.0 AndAlso metric1 <= 1.0
                    Dim v2v0 As Boolean = metric2 >= 0.0 AndAlso metric2 <= 1.0

                    'skip if all of the edges intersect
                    If v0v1 AndAlso v1v2 AndAlso v2v0 Then Continue For

                    ' The two edges whose fractions lie in [0, 1] supply the segment's end points.
                    If v0v1 AndAlso v1v2 Then
                        result.AddRange(New Vector3d() {v0 + metric0 * (v1 - v0), v1 + metric1 * (v2 - v1)})
                    ElseIf v1v2 AndAlso v2v0 Then
                        result.AddRange(New Vector3d() {v1 + metric1 * (v2 - v1), v2 + metric2 * (v0 - v2)})
                    ElseIf v2v0 AndAlso v0v1 Then
                        result.AddRange(New Vector3d() {v2 + metric2 * (v0 - v2), v0 + metric0 * (v1 - v0)})
                    End If
                End If
            Next

            Return result
        End Function

        ''' <summary>
        ''' Projects every deposition point onto the nearest slice segment and returns the projected
        ''' points in the same order. With an empty segment list nothing is compared, so Nothing is
        ''' added for each point.
        ''' </summary>
        Private Function ShiftDepositionPointsToSegments(segmentList As Polygon3d) As Polygon3d
            'algorithm to shift deposition points
            Dim shiftedDepositionPoints As New Polygon3d()
            For Each point In _depositionPoints
                Dim closestPoint As Vector3d = Nothing
                Dim distanceSquared As Double = 0

                For i As Integer = 0 To segmentList.Count - 1 Step 2

                    Dim currentDistanceSquared As Double = 0
                    Dim shiftedPoint As Vector3d = Nothing
                    ' Segments are read as pairs (i, i + 1). Mod matters only when the list has an
                    ' odd count, where it pairs the last point with the first.
                    point.DistanceToLineSegment(New LineSegmentd(segmentList(i), segmentList((i + 1) Mod segmentList.Count)), shiftedPoint, currentDistanceSquared, 0.000001)

                    ' The strict comparison keeps the first of several equally near segments.
                    If closestPoint Is Nothing OrElse currentDistanceSquared < distanceSquared Then
                        closestPoint = shiftedPoint
                        distanceSquared = currentDistanceSquared
                    End If
                Next

                'shift found point
                shiftedDepositionPoints.Add(closestPoint)
            Next
            Return shiftedDepositionPoints
        End Function

        ''' <summary>
        ''' Searches for the elevation whose cached column volume matches totalVolume, first by
        ''' bisection and then by finite-difference Newton steps. The caches and column counts left
        ''' by InitializeColumnRefinement must already be in place.
        ''' </summary>
        Private Function SolveElevationGivenRefinement(totalVolume As Double) As Double
            Dim lowerSurfaceBBox As BoundingBox3d
            'get bounding box of lower surface
            If _lowerSurface.BoundingBox Is Nothing Then
                lowerSurfaceBBox = _lowerSurface.GetBoundingBox()
            Else
                lowerSurfaceBBox = _lowerSurface.BoundingBox
            End If

            'set up bounds of geometry search
            Dim la As Double = _minPitSurfacePointInBoundary.Z
            ' The bracket runs from the lowest lower-surface point inside the boundary to 1.5
            ' times the lower surface's MaxZ. A minimum of 80 and a MaxZ of 120 give [80, 180], so
            ' the first trial is 130.
            Dim lb As Double = lowerSurfaceBBox.MaxZ * 1.5
            'enforce a minimum depth
            If Math.Abs(lb - la) < 0.001 Then
                ' A bracket narrower than 0.001 is widened to 10 units above its lower end.
                lb = la + 10.0
            End If
            'algorithm to solve for z value
            'start in the middle of the search range
            Dim currentElevation As Double = (la + lb) / 2.0

            'maximum 25 iterations, chosen to limit the runaway case
            For iteration As Integer = 1 To _maximumIterations
                ' With deposition points, each trial rebuilds the upper grid from the points with
                ' Z set to the trial elevation, and the volume is taken with zero offset. Without
                ' them, the flat cached upper grid is shifted by the trial elevation through the
                ' offset.
                If _depositionPoints.Count > 0 Then
                    '
                    ' Create a duplicate copy of deposition points used as a template.
                    ' All elevation should be the same as the top surface for the shift to operate properly.
                    '

                    Dim depositionPoints As New Polygon3d(_depositionPoints)
                    For Each tempPoint In depositionPoints
                        tempPoint.Z = currentElevation
                    Next

                    _upperSurfaceElevations = BuildSurfaceMeshFromElevation_TestAlgorithm(currentElevation, Nothing, depositionPoints, True)
                End If

                Dim currentVolume As Double = FindVolumeFromCache(If(_depositionPoints.Count > 0, 0.0, currentElevation))
                ' A positive deltaVolume means the trial holds too much volume.
                Dim deltaVolume As Double = currentVolume - totalVolume

                'exit if difference is low enough
                If Math.Abs((deltaVolume)) < _volumeAbsoluteError AndAlso Math.Abs((deltaVolume) / (totalVolume)) < _volumeRelativeError Then
                    ' Both the absolute and the relative difference must be under their
                    ' tolerances. A target of zero makes the relative term infinite or NaN, so the
                    ' loop then runs to the iteration limit.
                    Return currentElevation
                End If

                ' Iterations after _newtonSwitch leave the bracket and step by the volume slope
                ' measured over _dh.
                If iteration > _newtonSwitch Then  'original 18
                    'missed the target, get new elevation based on a finite difference
                    If deltaVolume > _newtonExploded Then
                        'too far off, escape
                        Exit For
                    Else
                        'use the finite difference Newton's method to refine the search
                        Dim volumeHigh As Double = FindVolumeFromCache(If(_depositionPoints.Count > 0, 0.0, currentElevation) + _dh)

                        ' A deltaVolume of 500, with _dh 10 and a volume rise of 2000 over that
                        ' step, lowers the elevation by 2.5. A zero _dh makes this 0 / 0, and the
                        ' elevation becomes NaN.
                        currentElevation -= deltaVolume * _dh / (volumeHigh - currentVolume)
                    End If
                Else
                    'adjust appropriately
                    If deltaVolume > 0 Then
                        ' Too much volume lowers the top of the bracket, too little raises the
                        ' bottom, and the next trial is the midpoint. From [0, 100], a surplus at
                        ' 50 leads to [0, 50] and a trial at 25.
                        lb = currentElevation   'max out
                    Else
                        la = currentElevation   'min out 
                    End If
                    'look at between of lower and upper boundary
                    currentElevation = (la + lb) / 2
                End If
            Next
            ' When no iteration meets the tolerances, the last trial elevation is returned with no
            ' signal to the caller.
            Return currentElevation

        End Function

        '
        ' Finds the height at the specific point
        '
        Public Function SolveElevation(totalVolume As Double, Optional aPoint As Vector2d = Nothing, Optional ByRef highestElevation As Double = 0.0) As Double
            '
            ' If there are no deposition points, the _upperSurface is a BoundingMesh that is horizontal at Z=0
            '
            If _depositionPoints.Count = 0 Then
                ' Without deposition points, the upper grid is resampled at cell centres from the
                ' current _upperSurface. The solver then adds its elevation offset on top of these
                ' values.
                BuildVolumeCache(_upperSurfaceElevations, _upperSurface)
            End If

            'set up bounds of geometry search
            highestElevation = SolveElevationGivenRefinement(totalVolume)

            ' The return depends on the mode. With deposition points and a point, it is the solved
            ' value plus the bilinear upper-grid value there; with deposition points alone, the
            ' solved value; otherwise the solved value plus the lower surface's MaxZ.
            If aPoint IsNot Nothing AndAlso _depositionPoints.Count > 0 Then
                ' Find a Z value at the provided (x,y) coordinate
                Return highestElevation + InterpolateElevation(True, aPoint.X, aPoint.Y)

            Else
                If _depositionPoints.Count > 0 Then
                    ' Height of upperElevation from the LowerElevation
                    Return highestElevation

                Else
                    ' On this branch the ByRef value is updated to the same sum that is returned.
                    highestElevation = highestElevation + _lowerSurface.BoundingBox.MaxZ

                    ' Overall Z Value returned
                    Return highestElevation
                End If
            End If

        End Function

        '
        ' Calculate the Volume
        '
        Public Function CalculateVolumeFromUpperSurface() As Double

            'get height of column
            BuildVolumeCache(_upperSurfaceElevations, _upperSurface)
            ' Resamples _upperSurface at cell centres first, so the result reflects whichever
            ' surface is currently assigned. A zero offset uses the cached elevations as they are.
            Return FindVolumeFromCache(0.0)

        End Function

        ''' <summary>
        ''' Chooses the column counts by comparing the cached column volume with reference volumes
        ''' at four fill depths. It leaves _lowerSurfaceElevations sampled from the real lower
        ''' surface and _upperSurface as a flat rectangle at the last depth tried. _lowerSurface,
        ''' _boundary and the tolerances must be set before it runs.
        ''' </summary>
        Public Sub InitializeColumnRefinement()


            'Calculate Minumum Pit Surface Point withing the Boundary Polygon.
            Dim errorValue As Double = Double.MinValue
            ' The lowest lower-surface point inside the boundary becomes the solver's lower
            ' bracket. errorValue starts at Double.MinValue, so the first refinement test always
            ' fails and the first depth tries at least two grid sizes.
            _minPitSurfacePointInBoundary = GetMinPitNodeWithinBoundary()

            'initialize at 20 x 20 base grid
            If _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                ' All three listed data types start from the same 20 by 20 base.
                _numXColumns = 20
                _numYColumns = 20
            ElseIf _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                _numXColumns = 20
                _numYColumns = 20
            ElseIf _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
                _numXColumns = 20
                _numYColumns = 20
            End If

            'add one to allow creation of first pit only when solving for the depositional volume
            _numXColumns = _numXColumns + 1
            _numYColumns = _numYColumns + 1

            ' Boundaries with more than 500 vertices are thinned and written back into the
            ' boundary node. Every later polygon test and layer mesh then uses the thinned
            ' outline.
            If _boundary.PointsCurrent.Count > 500 Then
                _boundaryReduced = makeBoundaryLessDense(_boundary.PointsCurrent.ToPolygon2d())
                _boundary.Points = _boundaryReduced.ToPolygon3d()
            End If

            _boundaryQuadtree = Miscellaneous.BuildBoundaryQuadtree(_boundary.PointsCurrent.ToPolygon2d(), Nothing)

            ' Captured once and reused for every depth, both in the background runs and in the
            ' main loop.
            Dim lowerSurface_BBox_deltaZ As Double = _lowerSurface.BoundingBox.DeltaZ

            'construct the lower surface with boundary
            ConstructLowerSurfaceWithBoundary(False)

            ' Fractions of the lower surface's Z range at which it is filled flat, from the top
            ' level down to a quarter.
            Dim depthPercentages As New List(Of Double) From {
                1,                                 'start initially with base height at deeper first is better as 2nd iteration will eventually make it better              
                0.75, 0.5, 0.25
                }

            ' The background runs fill this with one reference volume per depth, read later as
            ' maxVErr.
            Dim absoluteVolumeErr As New List(Of Double) From {0.0, 0.0, 0.0, 0.0}

            ' Placeholder nodes, each replaced by the clamped clone for its depth.
            Dim modelledTopSurface As New List(Of GeometryNode) From {
                New GeometryNode(),
                New GeometryNode(),
                New GeometryNode(),
                New GeometryNode()
                }

            ' A separate thread runs the four depths through Parallel.For, and each iteration
            ' writes only its own index s of the two lists. The calling thread polls every 50 ms
            ' until that thread ends, so the loop below never reads unfilled slots.
            Dim atask = New Thread(
                Sub()
                    Dim pStart As Integer = 0
                    Dim pEnd As Integer = depthPercentages.Count
                    Parallel.For(pStart, pEnd,
                    Sub(s As Integer)
                        ' Obtain Pit Surface Profile
                        Dim pitSurface As GeometryNode = CType(_lowerSurface.Clone(), GeometryNode)
                        ' Fill level for depth s, rounded to three decimals. MinZ 100, DeltaZ 40
                        ' and fraction 0.75 give 130.
                        Dim initialElevation As Double = Math.Round(pitSurface.BoundingBox.MinZ + lowerSurface_BBox_deltaZ * depthPercentages(s), 3)

                        ' Modify elevation to fit height
                        If pitSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                            ' Every point above the level is lowered to it, which turns the clone
                            ' into the lower surface filled flat at that level. Grid surfaces get
                            ' the same treatment through GridZ.
                            For j As Integer = 0 To pitSurface.Points.Count - 1
                                If pitSurface.Points(j).Z > initialElevation Then
                                    pitSurface.Points(j).Z = initialElevation
                                End If
                            Next
                        Else

                            For j As Integer = 0 To pitSurface.GridZ.Count - 1
                                If pitSurface.GridZ(j) > initialElevation Then
                                    pitSurface.GridZ(j) = initialElevation
                                End If
                            Next
                        End If

                        pitSurface.RebuildGeometryCache()
                        modelledTopSurface(s) = pitSurface
                        ' The key is offset by s, so the four clones carry different keys from one
                        ' another.
                        Dim lowerSurfaceGeometryKeyData As New GeometryNodeKeyData(pitSurface.Key + s)
                        lowerSurfaceGeometryKeyData.GeometryNode = pitSurface
                        ' Called with the fill level as the top and the clamped clone as the
                        ' bottom, inside the boundary. The difference of the two reported volumes
                        ' becomes the reference for depth s.
                        Dim modelVolume As ModelVolumeDataBlock = VolumeCalculation.CalculateLayerMesh(New ModelVolumeDataBlock(),
                            New GeometryNodeKeyData(initialElevation),
                            lowerSurfaceGeometryKeyData,
                            _boundary.PointsCurrent.ToPolygon2d(), Nothing, -1, Nothing, Nothing)


                        Dim errorValueLocal As Double = modelVolume.TopVolume - modelVolume.BotVolume
                        absoluteVolumeErr(s) = errorValueLocal

                    End Sub)

                End Sub)

            atask.Start()

            ' Blocks until the thread ends, because the loop below reads both lists it fills.
            While atask.IsAlive
                Thread.Sleep(50)
            End While

            'Starts iteration here
            For i As Integer = 0 To depthPercentages.Count - 1
                '
                ' Modelled pit surface loaded, within the modelledTopSurface List
                '
                Dim maxVErr As Double = absoluteVolumeErr(i)

                ' Obtain Pit Surface Profile
                Dim topSurface As GeometryNode = modelledTopSurface(i)
                ' Recomputes the same fill level from the clamped clone. Its MinZ matches the
                ' original's, because only points above the level were lowered.
                Dim boundingBoxElevation As Double = Math.Round(topSurface.BoundingBox.MinZ + lowerSurface_BBox_deltaZ * depthPercentages(i), 3)


                'initialize at base grid
                If i > 0 Then
                    ' Each later depth starts 10 columns below where the previous depth stopped. A
                    ' depth that converged at 51 columns lets the next begin at 41.
                    _numXColumns = _numXColumns - 10
                    _numYColumns = _numYColumns - 10
                End If

                Dim keepProcessing As Boolean = True
                ' Each pass rebuilds the cell flags, samples the clamped clone as the lower grid
                ' and a flat plane at the fill level as the upper grid, and sums the volume. The
                ' grid grows by 10 columns each way until the sum agrees with the previous size
                ' and the reference, or passes 200.
                While keepProcessing

                    'construct volumes
                    BuildBoundaryCache()

                    ' Lower Surface Elevations
                    BuildVolumeCache(_lowerSurfaceElevations, topSurface)

                    '
                    ' Ensuring the Initial Elevation of the Lower Surface boundary Polygon is tall enough to 
                    ' record a lot of information.
                    '
                    _upperSurface = SquareBoundingMeshFromElevation(boundingBoxElevation)
                    BuildVolumeCache(_upperSurfaceElevations, _upperSurface)

                    'find volume
                    Dim totalVolume As Double = FindVolumeFromCache(0.0)
                    ' There are three tests: the relative change from the previous size, the
                    ' absolute gap to the reference within a quarter of the absolute tolerance,
                    ' and the relative gap to the reference. A zero reference makes the last term
                    ' infinite or NaN, so that depth stops only at the size limit.
                    Dim relativeVolumeError As Double = Math.Abs((totalVolume - errorValue) / totalVolume)
                    Dim absoluteVolumeError As Double = Math.Abs(maxVErr - totalVolume)
                    Dim relativeVolumeError2 As Double = Math.Abs((maxVErr - totalVolume) / maxVErr) ' Relative

                    'check for exit
                    If relativeVolumeError <= _volumeRelativeError AndAlso absoluteVolumeError <= (_volumeAbsoluteError / 4.0) AndAlso relativeVolumeError2 <= _volumeRelativeError Then
                        'relative error small enough
                        Exit While
                    End If

                    errorValue = totalVolume

                    ' For the first depth the sizes go 21, 31, ..., 201. The test runs after each
                    ' volume, so 201 is the largest grid evaluated before the loop gives up.
                    If _numXColumns > 200 OrElse _numYColumns > 200 Then
                        Exit While
                    Else
                        'refine
                        _numXColumns = _numXColumns + 10
                        _numYColumns = _numYColumns + 10
                    End If
                End While
            Next

            'build volume cache
            BuildVolumeCache(_lowerSurfaceElevations, _lowerSurface)


            'Code difference between Column Base Grid Boundary (Needed data) during Calculate Masstop and Surface Definition
            '
            'For Shaper Masstop
            '1. Cell center is lower plane and lower surface elevation.
            '2. The row and column distances of the cell center is more reduced by 1 compare to the cell points. This is to account
            '   for the entire area under the lower surface boundary.
            '3. The Cell Center volume evaluation of the lower surface is determined by the area underneath the lower surface boundary.
            'For Other Surface Definition in Shaper
            '1. The cell points is the lower plane and lower surface elevation and not the exact center of the cell
            '2. The row and column distances of the cell points is the same with the nth (cell points) column and rows
            '3. The Cell Point volume evaluation of the lower surface is determined by the area underneath or within the lower surface boundary (not outside)

            If _calculateAtColumnCenter Then
                ' Applied after the final sampling, so the cached arrays keep the bounds of the
                ' earlier counts, one larger than the new counts in each direction.
                _numXColumns -= 1
                _numYColumns -= 1
            End If

        End Sub


        '
        ' Cache one column only
        '
        Public Function CalculateVolume(Optional maxElevation As Double = 0.0, Optional aPoint As Vector2d = Nothing, Optional ByRef interpolatedElevation As Double = 0.0) As Double

            ' Without deposition points, _upperSurface is replaced by a flat rectangle at
            ' maxElevation and sampled at cell centres, so later calls such as
            ' CalculateVolumeFromUpperSurface see that plane. With them, the upper grid is grown
            ' from the points shifted onto the lower surface's contour at maxElevation.
            If (DepositionPoints Is Nothing) OrElse (DepositionPoints IsNot Nothing) AndAlso (DepositionPoints.Count = 0) Then
                _upperSurface = SquareBoundingMeshFromElevation(maxElevation)
                BuildVolumeCache(_upperSurfaceElevations, _upperSurface)
            Else
                'build upper surface
                Dim segmentList As Polygon3d = IntersectPitSurfaceWithHeight(maxElevation)
                Dim shiftedDepositionPoints As Polygon3d = ShiftDepositionPointsToSegments(segmentList)
                ' The stored slope must be zero or negative here, since a positive one makes this
                ' return Nothing before the volume sum reads the grid.
                _upperSurfaceElevations = CalculateSurfaceFromDepositionPoints(shiftedDepositionPoints, _depositionalSurfaceSlope, False)
            End If

            ' The optional point is evaluated on the new upper grid by bilinear interpolation and
            ' returned through interpolatedElevation.
            If aPoint IsNot Nothing Then
                'determine the height of the base and top columns at the point provided
                interpolatedElevation = InterpolateElevation(True, aPoint.X, aPoint.Y)
            End If

            'find volume
            Return FindVolumeFromCache(0.0)
        End Function

        '
        ' From the enclosed boundary box, returns a surface point
        '
        Public Function InterpolateElevation(upper As Boolean, x As Double, y As Double) As Double

            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            ' Treats the cached grid as nodes spaced DeltaX / (n - 1) from MinX. The cached arrays
            ' must therefore reach index n - 1 in each direction.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            'get indices
            Dim ix As Integer = Math.Max(Math.Min(CInt(Fix((x - boundingBox.MinX) / deltaX)), _numXColumns - 2), 0)
            ' Cell indices are truncated toward zero and clamped to [0, n - 2], so points outside
            ' the box extrapolate linearly from the edge cell with fractions below 0 or above 1.
            ' With MinX 0, DeltaX 200 and n 21 the spacing is 10, so x = 37 gives ix 3 and mx 0.7.
            Dim iy As Integer = Math.Max(Math.Min(CInt(Fix((y - boundingBox.MinY) / deltaY)), _numYColumns - 2), 0)

            'get metrics
            Dim mx As Double = (x - boundingBox.MinX) / deltaX - ix
            Dim my As Double = (y - boundingBox.MinY) / deltaY - iy

            Dim a, b As Double

            'interpolate in the x direction
            If upper Then
                ' Blends along X on both bounding rows and then along Y; with mx 0.7 the lower row
                ' is 0.3 * z(3) + 0.7 * z(4). A NaN at any of the four nodes makes the result NaN.
                a = _upperSurfaceElevations(ix, iy) * (1.0 - mx) + _upperSurfaceElevations(ix + 1, iy) * mx
                b = _upperSurfaceElevations(ix, iy + 1) * (1.0 - mx) + _upperSurfaceElevations(ix + 1, iy + 1) * mx
            Else
                a = _lowerSurfaceElevations(ix, iy) * (1.0 - mx) + _lowerSurfaceElevations(ix + 1, iy) * mx
                b = _lowerSurfaceElevations(ix, iy + 1) * (1.0 - mx) + _lowerSurfaceElevations(ix + 1, iy + 1) * mx
            End If

            Return a * (1.0 - my) + b * my

        End Function

        '
        ' Convert a multi-dimensional array into a flattened array
        '
        Public Function flattenGrid(grid As Double(,), ByRef grid_X As List(Of Double), ByRef grid_Y As List(Of Double), ByRef grid_Z As List(Of Double)) As Boolean
            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            'x and y values of grid
            Dim xValues As New List(Of Double)(_numXColumns - 1)
            Dim yValues As New List(Of Double)(_numYColumns - 1)
            ' Node spacing DeltaX / (n - 1) makes the X list run from MinX to MaxX exactly. The
            ' list constructor arguments only set initial capacities.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            'compute x list values
            For i As Integer = 0 To _numXColumns - 1
                xValues.Add(boundingBox.MinX + i * deltaX)
            Next

            'compute y list values
            For i As Integer = 0 To _numYColumns - 1
                yValues.Add(boundingBox.MinY + i * deltaY)
            Next

            ' A grid whose bounds are not exactly n - 1 returns False and leaves the ByRef lists
            ' untouched.
            If grid.GetUpperBound(0) <> _numXColumns - 1 OrElse grid.GetUpperBound(1) <> _numYColumns - 1 Then
                Return False
            Else
                ' Every slot is first filled with NaN so the indexed writes below have slots to
                ' replace. The layout has X varying fastest, so with n 21 node (3, 2) is index 45.
                Dim zValues As New List(Of Double)(_numXColumns * _numYColumns - 1)

                'fill zValues with NaN
                For i As Integer = 0 To _numXColumns - 1
                    For j As Integer = 0 To _numYColumns - 1
                        zValues.Add(Double.NaN)
                    Next
                Next

                'fill zValues with grid
                For i As Integer = 0 To _numXColumns - 1
                    For j As Integer = 0 To _numYColumns - 1
                        zValues(j * _numXColumns + i) = grid(i, j)
                    Next
                Next

                grid_X = xValues
                grid_Y = yValues
                grid_Z = zValues
                Return True
            End If

        End Function

        '
        ' Convert a multi-dimensional array into a flattened array
        '
        Public Function flattenGridCorners(grid As Double(,), ByRef grid_X As List(Of Double), ByRef grid_Y As List(Of Double), ByRef grid_Z As List(Of Double)) As Boolean
            'get bounding box
            Dim boundingBox As BoundingBox2d = _boundary.BoundingBox.ToBoundingBox2d()
            'x and y values of grid
            Dim xValues As New List(Of Double)(_numXColumns)
            Dim yValues As New List(Of Double)(_numYColumns)
            ' Same spacing as flattenGrid, but with n + 1 values per axis. The last X and Y
            ' therefore lie one spacing beyond MaxX and MaxY, matching the corner caches.
            Dim deltaX As Double = boundingBox.DeltaX / (_numXColumns - 1)
            Dim deltaY As Double = boundingBox.DeltaY / (_numYColumns - 1)

            'compute x list values
            For i As Integer = 0 To _numXColumns
                xValues.Add(boundingBox.MinX + i * deltaX)
            Next

            'compute y list values
            For i As Integer = 0 To _numYColumns
                yValues.Add(boundingBox.MinY + i * deltaY)
            Next

            ' Expects bounds of exactly n, as produced by
            ' CalculateSurfaceFromDepositionPointsCorners; any other grid returns False.
            If grid.GetUpperBound(0) <> _numXColumns OrElse grid.GetUpperBound(1) <> _numYColumns Then
                Return False
            Else
                ' Rows are n + 1 wide here, so node (i, j) goes to j * (n + 1) + i.
                Dim zValues As New List(Of Double)(_numXColumns * _numYColumns)

                'fill zValues with NaN
                For i As Integer = 0 To _numXColumns
                    For j As Integer = 0 To _numYColumns
                        zValues.Add(Double.NaN)
                    Next
                Next

                'fill zValues with grid
                For i As Integer = 0 To _numXColumns
                    For j As Integer = 0 To _numYColumns
                        zValues(j * (_numXColumns + 1) + i) = grid(i, j)
                    Next
                Next

                grid_X = xValues
                grid_Y = yValues
                grid_Z = zValues
                Return True
            End If

        End Function


        '
        ' Create an alternative boundary polygon if the points are too numerous
        '
        Private Function makeBoundaryLessDense(poly As Polygon2d) As Polygon2d
            'create subset of 1/200th the boundary
            Dim reducedBoundary As New Polygon2d()
            ' The threshold is the shorter side of the polygon's box divided by 200. For a 1000 by
            ' 400 box, a vertex is kept only if it lies more than 2 units from the last kept one.
            Dim reducedBoundingBox As New BoundingBox2d(poly)
            Dim dRed As Double = Math.Min(reducedBoundingBox.DeltaX, reducedBoundingBox.DeltaY) / 200
            'reduce the size of the boundary
            reducedBoundary.Add(poly(0))
            ' The first vertex is always kept. Each later vertex is measured against the last kept
            ' vertex, not its original neighbour, and the closing edge back to the first vertex is
            ' not measured.
            For i As Integer = 0 To poly.Count - 2
                If reducedBoundary(reducedBoundary.Count - 1).DistanceTo(poly(i + 1)) > dRed Then
                    reducedBoundary.Add(poly(i + 1))
                End If
            Next
            'replace with reduced boundary
            Return reducedBoundary
        End Function

        '
        ' Find the lowest Z value point from the Lower Surface Interior the Polygon Boundary
        '
        Private Function GetMinPitNodeWithinBoundary() As Vector3d
            ' Z starts at Double.MaxValue so any real vertex is lower. If none qualifies, the
            ' result keeps that Z.
            Dim lowestPointInPit As New Vector3d
            lowestPointInPit.Z = Double.MaxValue

            'Force to check horizontal Surface....
            If _lowerSurface.BoundingBox IsNot Nothing AndAlso _lowerSurface.BoundingBox.DeltaZ = 0.0 Then
                ' Flat Bottom
                lowestPointInPit = _lowerSurface.Points(0)
                ' A flat lower surface returns its first point directly, without testing it
                ' against the boundary.
                Return lowestPointInPit
            End If

            ' Without a boundary, the minimum is taken over the whole surface. Grid Z values are
            ' stored row by row, at index row * column count + column.
            If _boundary Is Nothing Then
                If _lowerSurface IsNot Nothing Then
                    If _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                        Dim _maxColumn As Integer = _lowerSurface.GridX.Count
                        For i As Integer = 0 To _lowerSurface.GridY.Count - 1
                            For Column As Integer = 0 To _maxColumn - 1

                                If _lowerSurface.GridZ(i * _maxColumn + Column) < lowestPointInPit.Z Then
                                    lowestPointInPit = New Vector3d(_lowerSurface.GridX(Column),
                                                                _lowerSurface.GridY(i),
                                                                _lowerSurface.GridZ(i * _maxColumn + Column))
                                End If
                            Next
                        Next

                    ElseIf _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                        For i As Integer = 0 To _lowerSurface.Points.Count - 1

                            If _lowerSurface.PointsCurrent(i).Z < lowestPointInPit.Z Then
                                lowestPointInPit = _lowerSurface.PointsCurrent(i)
                            End If
                        Next
                    End If
                End If

            Else
                '
                ' For Surface Definition and Masstop processing
                ' Validate the bounding boxes if there is value. Otherwise getBoundingBox from the LowerSurface object
                '
                Dim boundingxyBox As BoundingBox2d
                Dim pitSurfaceGridPoint As New Vector2d

                ' Obtain BBox of the Boundary
                Dim lowerSurfaceBoundaryPolygon As Polygon2d = _boundary.PointsCurrent.ToPolygon2d()

                '
                ' Return the Bounding Box 2D
                '
                If _boundary.BoundingBox Is Nothing Then
                    ' Uses the boundary's cached box when present and computes one otherwise.
                    boundingxyBox = _boundary.GetBoundingBox().ToBoundingBox2d()
                Else
                    boundingxyBox = _boundary.BoundingBox.ToBoundingBox2d()
                End If

                If _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                    Dim _maxColumn As Integer = _lowerSurface.GridXCurrent.Count

                    For i As Integer = 0 To _lowerSurface.GridYCurrent.Count - 1
                        For Column As Integer = 0 To _maxColumn - 1

                            pitSurfaceGridPoint.X = _lowerSurface.GridXCurrent(Column)
                            pitSurfaceGridPoint.Y = _lowerSurface.GridYCurrent(i)

                            ' The Z test runs first and the polygon test last, so the costlier
                            ' containment check is reached only for nodes that would lower the
                            ' minimum.
                            If _lowerSurface.GridZCurrent(i * _maxColumn + Column) < lowestPointInPit.Z AndAlso
                                boundingxyBox.IsPointInBox(pitSurfaceGridPoint) AndAlso lowerSurfaceBoundaryPolygon.PointInsidePolygon(pitSurfaceGridPoint) Then

                                'Save the Lowest Point
                                lowestPointInPit = New Vector3d(_lowerSurface.GridXCurrent(Column),
                                                                _lowerSurface.GridYCurrent(i),
                                                                _lowerSurface.GridZCurrent(i * _maxColumn + Column))
                            End If
                        Next
                    Next

                ElseIf _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                    For i As Integer = 0 To _lowerSurface.PointsCurrent.Count - 1

                        ' Mesh vertices use PointInsidePolygonIncludeBoundary, while grid nodes
                        ' above use PointInsidePolygon.
                        If _lowerSurface.PointsCurrent(i).Z < lowestPointInPit.Z AndAlso
                            boundingxyBox.IsPointInBox(_lowerSurface.PointsCurrent(i).X, _lowerSurface.PointsCurrent(i).Y) AndAlso
                            lowerSurfaceBoundaryPolygon.PointInsidePolygonIncludeBoundary(_lowerSurface.PointsCurrent(i).X, _lowerSurface.PointsCurrent(i).Y) Then

                            lowestPointInPit = _lowerSurface.PointsCurrent(i)
                        End If
                    Next

                ElseIf _lowerSurface.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
                    ' A polygon-type lower surface returns its first point without any search.
                    lowestPointInPit = _lowerSurface.Points(0)

                End If
            End If

            Return lowestPointInPit
        End Function

        ''' <summary>
        ''' Samples the lower surface at every boundary vertex, keeps the extremes and skips NaN
        ''' samples. It always returns True, so a boundary with no valid sample shows only as min
        ''' still Double.MaxValue and max still Double.MinValue.
        ''' </summary>
        Public Function GetMinMaxPitElevationOnBoundary(ByRef min As Double, ByRef max As Double) As Boolean
            min = Double.MaxValue
            max = Double.MinValue

            ' Loops through all Boundary Polygon Vertices and obtain min and max values depending on the interpolated elevation
            For i As Integer = 0 To _boundary.PointsCurrent.Count - 1

                ' Compute all interpolated elevation of boundary vertices against the surface
                Dim elevs As Double = _lowerSurface.GetInterpolatedElevation(_boundary.PointsCurrent(i).X, _boundary.PointsCurrent(i).Y, False)
                If Not Double.IsNaN(elevs) Then
                    If elevs > max Then max = elevs
                    If elevs < min Then min = elevs
                End If
            Next
            Return True

        End Function

        Public Delegate Function AbortTestCallback() As Boolean

    End Class


End Namespace
