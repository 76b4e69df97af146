' Holds the persisted settings for the SAFE slope search, along with shared helpers that place,
' snap onto the grid, repair and validate its seven-point search boundary. The grid extents and
' spacings are not written to XML. After a project is loaded they are refilled from the model and
' CalculateDxDy runs again before any snapping. The boundary is kept in two forms: as scalar SB*
' coordinates and as the points array used for drawing. SetValuesToSearchBoundaryPoints writes the
' scalars into the points, SetSearchBoundaryPointsToValues reads them back, and each editing
' helper ends by rebuilding the points. The slip surface direction decides whether SB3Y or SB5Y
' supplies the left-side top height in that array.
Imports System.Drawing.Drawing2D
Imports SYMENIA.SYMENIAUtilities
Imports System.Xml.Serialization

Namespace SVSFEModels.EvneRa.SAFE

    ''' <summary>
    ''' Implements ICloneable so a copy of the settings can be edited without changing the live
    ''' instance.
    ''' </summary>
    <Serializable()> Public Class SAFEModelSettings
        Implements ICloneable

#Region "1.0 General settings"
        ''' <summary>
        ''' SetDefaults sets these convergence values, and the constructor runs it, so each new
        ''' instance starts at 1.5, 0.001 and index 0.
        ''' </summary>
        Public InitialFOSEstimate As Single
        Public ConvergentTolerance As Single
        Public ConvergenceFactorIndex As Integer

        Public blnInludeTension As Boolean = False
        Public blnUseCompositeSlipSurfaces As Boolean = False

        ' EvneRa(very same as Slide), EvneRa3D only does single failure surface in one direction
        ' there is no option to specify the slip surface direction since it is only one direction!
        Public blnSameDirection As Boolean = True
        'side boundary condition is constant distance!
        'no concave is meaningful here
        Public blnConcave As Boolean = False


        'stress point
        Public blnEarthPressure As Boolean = True
        Public ShowStressPoint As Boolean = True
        <XmlIgnore()> Public StressPoint_Color As Color = Color.Green
        Public StressPoint_Size As Integer = 1
        ''' <summary>
        ''' Both start at -1, are not written to XML and are not carried over by Clone.
        ''' </summary>
        <XmlIgnore()> Public sIndexX As Integer = -1
        <XmlIgnore()> Public sIndexY As Integer = -1

        ''' <summary>
        ''' The XML serializer does not write StressPoint_Color itself because it is marked
        ''' XmlIgnore. This string property carries it under the same element name, and reading a
        ''' file sets the colour through the setter.
        ''' </summary>
        <XmlElement("StressPoint_Color")> Public Property XmlStressPoint_Color() As String
            Get
                Return SVSXMLHelper.SerializeColor(Me.StressPoint_Color)
            End Get
            Set(ByVal value As String)
                Me.StressPoint_Color = SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

#End Region

#Region "2.0 Gridded Search Settings"
        ''' <summary>
        ''' The model extents are excluded from XML, so they are zero after loading until
        ''' GetTrueModelBoundary refills them; Auto_Snap_SearchBoundary_ALL does that when dx is
        ''' zero.
        ''' </summary>
        <XmlIgnore()> Public maxX As Double
        <XmlIgnore()> Public minX As Double
        <XmlIgnore()> Public maxY As Double
        <XmlIgnore()> Public minY As Double
        <XmlIgnore()> Public minZ As Double
        <XmlIgnore()> Public maxZ As Double

        ''' <summary>
        ''' Counts of grid lines per axis, including both ends, so the spacing divides each extent
        ''' by the count minus one.
        ''' </summary>
        Public nGridX As Integer = 51
        Public nGridY As Integer = 121
        Public nGridZ As Integer = 121

        <XmlIgnore()> Public dx As Single
        <XmlIgnore()> Public dy As Single
        <XmlIgnore()> Public dz As Single

        ''' <summary>
        ''' Each extent is split into n-1 equal gaps. For example, minX 0, maxX 100 and nGridX 51
        ''' give dx = 2. A count of 1 makes the divisor zero, and the Single division then yields
        ''' infinity or NaN instead of raising an error.
        ''' </summary>
        Public Sub CalculateDxDy()
            dx = CSng(maxX - minX) / (nGridX - 1)
            dy = CSng(maxY - minY) / (nGridY - 1)
            dz = CSng(maxZ - minZ) / (nGridZ - 1)
        End Sub

#End Region

#Region "3.0 Setup"

        ''' <summary>
        ''' Only the convergence values are reset here; grid counts and flags keep their field
        ''' initializers.
        ''' </summary>
        Public Sub SetDefaults()
            InitialFOSEstimate = 1.5
            ConvergentTolerance = 0.001
            ConvergenceFactorIndex = 0
        End Sub

#End Region

#Region "4.0 Constructor"
        Public Sub New()
            SetDefaults()
        End Sub
#End Region

#Region "Highlighted Failure Surface Result"
        Public UpdatedFOS As Double
#End Region

#Region "SAFE Search Boundary"
        ''' <summary>
        ''' Stays Nothing until SetDefaultSearchBoundary creates it. Several helpers below read it
        ''' without a null check.
        ''' </summary>
        Public SearchBoundary As SAFEDEF.SEARCH_BOUNDARY_SAFE
#End Region

#Region "Clone"
        Public Function Clone() As Object Implements System.ICloneable.Clone

            ' A fresh instance runs SetDefaults first and then receives the copied values. Fields
            ' not assigned below, such as blnSameDirection, blnConcave, sIndexX/Y and UpdatedFOS,
            ' keep their initializer values in the copy.
            Dim result As New SAFEModelSettings()

            result.blnInludeTension = blnInludeTension
            result.blnUseCompositeSlipSurfaces = blnUseCompositeSlipSurfaces
            result.blnEarthPressure = blnEarthPressure

            result.ConvergenceFactorIndex = ConvergenceFactorIndex
            result.ConvergentTolerance = ConvergentTolerance

            result.dx = dx
            result.dy = dy
            result.dz = dz

            result.InitialFOSEstimate = InitialFOSEstimate

            result.nGridX = nGridX
            result.nGridY = nGridY
            result.nGridZ = nGridZ

            result.ShowStressPoint = ShowStressPoint
            result.StressPoint_Color = StressPoint_Color
            result.StressPoint_Size = StressPoint_Size

            result.minX = minX
            result.minY = minY

            result.maxX = maxX
            result.maxY = maxY

            result.minZ = minZ
            result.maxZ = maxZ

            ' A missing boundary stays Nothing in the copy; otherwise the copy receives the
            ' boundary's own Clone result instead of sharing the reference.
            If SearchBoundary IsNot Nothing Then
                result.SearchBoundary = SearchBoundary.Clone
            End If

            Return result
        End Function

#End Region

    End Class

End Namespace

Namespace SVSFEModels.EvneRa.SAFE

    ''' <summary>
    ''' Stateless shared helpers that act on the search boundary held in the data source's SAFE
    ''' settings and change it in place.
    ''' </summary>
    Public Class SAFESUtilities

#Region "A. Check if the point (x0, y0) is inside the slope"

        ''' <summary>
        ''' The point counts as inside when the ground lookup finds ground at x0 and y0 lies between
        ''' SB1Y and the ground top, both ends included. For example, with a ground top of 40 and
        ''' SB1Y of 10, y0 = 25 gives True and y0 = 45 gives False.
        ''' </summary>
        Public Shared Function Point_IS_Inside_Slope(x0 As Double, y0 As Double, theSource As SYMENIAFrontEndModelSource) As Boolean
            Try
                Dim groundSurfaceFlag As Boolean
                Dim XExists As Boolean
                Dim ytopGround As Double

                ytopGround = SYMENIA.SVSFEModels.EvneRa.Common.SlopeLimit.
                   TopY_From_GroundSurfaceX(x0, theSource.GroundSurfaceEdgeList, theSource.EdgeList,
                                            groundSurfaceFlag, XExists, -1)
                ' When the lookup reports no ground at x0, the point is treated as outside.
                If Not XExists Then
                    Return False
                End If

                ' The lower limit is the boundary bottom SB1Y, not the model bottom, so a point
                ' below the search bottom counts as outside even though it lies under ground.
                If y0 <= ytopGround AndAlso y0 >= theSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary.SB1Y Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Any exception, including one from a missing SearchBoundary, is shown in a
                ' message box. The function then ends without Return and so yields False, the
                ' default for a Boolean function.
                MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("FunctionPoint_IS_Inside_Slope", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Function

#End Region

#Region "B. Auto-Snap to Grid Mesh"

        ''' <summary>
        ''' Snaps the whole boundary onto the grid in place and refreshes the drawing points. It
        ''' returns True on every path, including when no boundary exists yet.
        ''' </summary>
        Public Shared Function Auto_Snap_SearchBoundary_ALL(svDataSource As SVSFEModels.SYMENIAFrontEndModelSource) As Boolean

            Dim modelSettings As SAFEModelSettings = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings

            If modelSettings.SearchBoundary Is Nothing Then
                Return True
            End If

            ' A dx of zero with a positive grid count means the spacing was never computed in this
            ' session. The extents are therefore fetched and the spacing rebuilt before any
            ' division by dx.
            If modelSettings.dx = 0 AndAlso modelSettings.nGridX > 0 Then

                'dx, dy is not yet set (project might be loaded from older version)
                svDataSource.GetTrueModelBoundary(modelSettings.minX, modelSettings.maxX,
                                             modelSettings.minY, modelSettings.maxY,
                                             modelSettings.minZ, modelSettings.maxZ, False)
                modelSettings.CalculateDxDy()
            End If

            ' X values are snapped first so that the inside-slope test below uses the snapped
            ' SBVX. This six-argument overload writes each result back through ByRef.
            Auto_Snap_X(modelSettings.SearchBoundary.SB1X, modelSettings.SearchBoundary.SB4X, modelSettings.SearchBoundary.SBVX, modelSettings.SearchBoundary.SB5X, modelSettings.SearchBoundary.SB6X, modelSettings)


            ' Check if the SBVY is inside the slope
            If Not Point_IS_Inside_Slope(modelSettings.SearchBoundary.SBVX, modelSettings.SearchBoundary.SBVY, svDataSource) Then
                ' The vertex is moved to 95% of the ground top before Y snapping, so the
                ' replacement value is snapped as well.
                modelSettings.SearchBoundary.SBVY = SBVY_Setting(modelSettings.SearchBoundary.SBVX, svDataSource)
            End If

            ' Auto snap to grid
            Auto_Snap_Y(modelSettings.SearchBoundary.SB1Y, modelSettings.SearchBoundary.SB3Y, modelSettings.SearchBoundary.SB5Y, modelSettings.SearchBoundary.SBVY, modelSettings)
            ' The points are rebuilt last so the drawing shows the snapped values.
            SetValuesToSearchBoundaryPoints(svDataSource)

            Return True

        End Function

        ''' <summary>
        ''' Values outside minX..maxX are clamped to the nearer end; other values move to the
        ''' nearest grid line. CInt rounds halves to even: with minX 0 and dx 2, 5.1 gives 2.55,
        ''' then 3, then 6, but 5 gives 2.5, then 2, then 4. This only works once dx has been
        ''' computed.
        ''' </summary>
        Public Shared Function Auto_Snap_X(aValue As Double, modelSettings As SAFEModelSettings) As Double

            If modelSettings Is Nothing Then
                Return aValue
            ElseIf aValue < modelSettings.minX Then
                Return modelSettings.minX
            ElseIf aValue > modelSettings.maxX Then
                Return modelSettings.maxX
            Else
                Return modelSettings.minX + CInt((aValue - modelSettings.minX) / modelSettings.dx) * modelSettings.dx
            End If

        End Function

        Public Shared Function Auto_Snap_Y(aValue As Double, modelSettings As SAFEModelSettings) As Double

            Dim iy As Integer

            If modelSettings Is Nothing Then

                Return aValue

            ElseIf aValue < modelSettings.minY Then

                Return modelSettings.minY

            ElseIf aValue > modelSettings.maxY Then

                Return modelSettings.maxY

            Else

                ' Assigning the Double quotient to an Integer rounds like CInt, with halves going
                ' to even. For example, minY 0, dy 0.5 and aValue 1.3 give 2.6, then 3, so the
                ' result is 1.5.
                iy = (aValue - modelSettings.minY) / modelSettings.dy

                Return modelSettings.minY + iy * modelSettings.dy

            End If

        End Function

        '***************************************
        '* Routine to snap x value to the grid *
        '***************************************
        Private Shared Sub Auto_Snap_X(ByRef v1 As Double, ByRef v2 As Double, ByRef v3 As Double, ByRef v4 As Double, ByRef v5 As Double, modelSettings As SAFEModelSettings)

            ' Each argument is a boundary coordinate passed ByRef (SB1X, SB4X, SBVX, SB5X, SB6X),
            ' so the snapped value lands back in the search boundary.
            v1 = Auto_Snap_X(v1, modelSettings)   'xmin
            v2 = Auto_Snap_X(v2, modelSettings)   'xvt
            v3 = Auto_Snap_X(v3, modelSettings)   'xvx
            v4 = Auto_Snap_X(v4, modelSettings)   'xca
            v5 = Auto_Snap_X(v5, modelSettings)   'xcx

        End Sub
        ''' <summary>
        ''' Receives SB1Y, SB3Y, SB5Y and SBVY in that order.
        ''' </summary>
        Private Shared Sub Auto_Snap_Y(ByRef v1 As Double, ByRef v2 As Double, ByRef v3 As Double, ByRef v4 As Double, modelSettings As SAFEModelSettings)

            v1 = Auto_Snap_Y(v1, modelSettings)   'ymin
            v4 = Auto_Snap_Y(v4, modelSettings)   'ymvx

            ' SB3Y and SB5Y are snapped only while they are below maxY. The default tops sit above
            ' the model (1.15 and 1.05 times maxY), and snapping would clamp them down to maxY.
            If v2 < modelSettings.maxY Then
                v2 = Auto_Snap_Y(v2, modelSettings) 'ymxt
            End If

            If v3 < modelSettings.maxY Then
                v3 = Auto_Snap_Y(v3, modelSettings)  'ymct
            End If

        End Sub

#End Region

#Region "C. Validate correctness of global search boundary result"

        ''' <summary>
        ''' Returns False at the first broken rule. Once a boundary is found to be set, it is
        ''' snapped before the rules are tested, so the stored values change even if a later rule
        ''' fails.
        ''' </summary>
        Public Shared Function SearchBoundaryIsCorrectlySet(svDataSource As SYMENIAFrontEndModelSource) As Boolean
            ' Check Global Boundary: xmin <= SB1X, SB3X, SB4X, SB5X, SB6X, SBVX <=xmax
            ' Check Global Boundary: ymin <= SB1Y <= ymax
            ' Check Global Boundary: ymin <= SB3Y <= ymax
            ' 
            ' Check SB1X < SB4X < SBVX < SB5X < SB6X
            ' For YMOIN, SB3Y.GE.SB5Y .AND. SB5Y.GT.SB1Y
            ' Check that SBVY > SB1Y
            ' 
            ' Check SB1X, SB1Y inside slope
            ' Check SB3X, SB5X, SBVX, SBY inside slope
            ' If not, error conditions are set to true.
            ' 
            ' Possible error conditions

            ' 1002	Search Boundary
            ' Condition Off - Search boundary location outside of model boundary (X_min)
            ' 1003	Search Boundary
            ' Condition Off - Search boundary location outside of model boundary (X_max)
            ' 1004	Search Boundary
            ' Condition Off - Search boundary location outside of model boundary (Y_min)
            ' 1005	Search Boundary
            ' Condition Off - Search boundary location outside of model boundary (Y_max)
            ' 1006	Search Boundary
            ' Condition Off - Invalid search boundary slip surface
            ' division location (X_vt, X_vx)
            ' 1007	Search Boundary
            ' Condition Off - Invalid search boundary slip surface
            ' division location (X_ct, X_cx)
            ' 1008	Search Boundary
            ' Condition Off - Invalid search boundary slip surface
            ' division location (Y_mx)
            ' 1009	Search Boundary
            ' Condition Off - Invalid search boundary slip surface
            ' division location (Y_ct)
            ' 1010	Search Boundary
            ' Condition Off - Search boundary location outside of
            '*- slope
            Dim SlipSurfaceEndPoint As Double
            Dim SlipSurfaceStartPoint As Double

            Dim modelSettings As SAFEModelSettings = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings

            Dim searchBoundary As SAFEDEF.SEARCH_BOUNDARY_SAFE = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary
            If searchBoundary Is Nothing Then Return False

            ' make sure user has definately set a search Boundary
            Dim search_Boundary_has_been_set As Boolean = False

            ' A boundary whose seven points all sit at (0,0) is treated as never set.
            For i As Integer = 0 To 6 ' SAFEDEF.SEARCH_BOUNDARY_POINTS
                If searchBoundary.points(i).X <> 0 OrElse searchBoundary.points(i).Y <> 0 Then
                    search_Boundary_has_been_set = True
                    Exit For
                End If
            Next

            ' Snapping runs only after this test passes, so an unset boundary is left untouched.
            If Not search_Boundary_has_been_set Then Return False

            '===============================================
            ' Auto Snap array to nearest point on grid mesh
            '===============================================
            If Not Auto_Snap_SearchBoundary_ALL(svDataSource) Then Return False

            ' Set values in anticipation of moving the boundary from side to side
            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                ' For a left-to-right slope the left top height is SB3Y and the right one is SB5Y;
                ' the other direction swaps them, matching SetValuesToSearchBoundaryPoints.
                SlipSurfaceStartPoint = searchBoundary.SB3Y
                SlipSurfaceEndPoint = searchBoundary.SB5Y
            Else
                SlipSurfaceStartPoint = searchBoundary.SB5Y
                SlipSurfaceEndPoint = searchBoundary.SB3Y
            End If

            ' Check Global Boundary: xmin < SB1X, SB3X, SB4X, SB5X, SB6X, SBVX < xmax
            If searchBoundary.SB1X < modelSettings.minX Or searchBoundary.SB1X > modelSettings.maxX Then Return False
            ' SB4X and SB5X are not tested against the extents here; the ordering checks that
            ' follow keep them between SB1X and SB6X.
            If searchBoundary.SB6X < modelSettings.minX Or searchBoundary.SB6X > modelSettings.maxX Then Return False
            If searchBoundary.SBVX < modelSettings.minX Or searchBoundary.SBVX > modelSettings.maxX Then Return False

            ' X_vt
            If searchBoundary.SB4X <= searchBoundary.SB1X Or searchBoundary.SB4X >= searchBoundary.SBVX Then Return False
            ' X_ct
            If searchBoundary.SB5X <= searchBoundary.SBVX Or searchBoundary.SB5X >= searchBoundary.SB6X Then Return False

            ' Check Global Boundary: ymin < SB1Y
            If searchBoundary.SB1Y < modelSettings.minY Then Return False
            ' Check SB3Y >= SB5Y
            If searchBoundary.SB3Y < searchBoundary.SB5Y Then Return False

            '***************************************************************************
            ' For YMOIN, SB3Y. GE.SB5Y and SB5Y.GT.SB1Y
            '***************************************************************************
            If searchBoundary.SB5Y < searchBoundary.SB1Y Then Return False
            '**********************************
            ' Check that SBVY > SB1Y
            '**********************************
            If searchBoundary.SBVY <= searchBoundary.SB1Y Then Return False

            ' Check SB1X, SB1Y inside slope
            If Not Point_IS_Inside_Slope(searchBoundary.SB1X, searchBoundary.SB1Y, svDataSource) Then Return False
            ' Check SB6X, SB1Y inside slope
            If Not Point_IS_Inside_Slope(searchBoundary.SB6X, searchBoundary.SB1Y, svDataSource) Then Return False
            ' Check SBVX, SBVY inside slope
            If Not Point_IS_Inside_Slope(searchBoundary.SBVX, searchBoundary.SBVY, svDataSource) Then Return False
            ' Check SB1X, SB4X, SB5X, SB6X are above the slope
            If Point_IS_Inside_Slope(searchBoundary.SB1X, SlipSurfaceStartPoint, svDataSource) Then Return False
            ' The top-edge points must not count as inside. That means each must lie above the
            ' ground top, below SB1Y, or where no ground is found.
            If Point_IS_Inside_Slope(searchBoundary.SB4X, SlipSurfaceStartPoint, svDataSource) Then Return False

            If Point_IS_Inside_Slope(searchBoundary.SB5X, SlipSurfaceEndPoint, svDataSource) Then Return False
            If Point_IS_Inside_Slope(searchBoundary.SB6X, SlipSurfaceEndPoint, svDataSource) Then Return False

            ' Taken together, the checks require SB1X < SB4X < SBVX < SB5X < SB6X, SB1Y ≤ SB5Y ≤
            ' SB3Y and SBVY > SB1Y, with both bottom corners and the vertex inside the slope.
            Return True
        End Function

#End Region

#Region "D. Search Boundary: Specify Boundary From Frontend"

        ''' <summary>
        ''' Reads the scalar coordinates back from the points array and is the inverse of
        ''' SetValuesToSearchBoundaryPoints. X comes only from points 0, 2, 3, 4 and 6, so the X
        ''' values of points 1 and 5 are ignored.
        ''' </summary>
        Public Shared Sub SetSearchBoundaryPointsToValues(svDataSource As SYMENIAFrontEndModelSource)
            ' Set the SB values to the SB.SAFEModelPoints structure
            ' for drawing
            Dim searchBoundary As SAFEDEF.SEARCH_BOUNDARY_SAFE = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary

            searchBoundary.SB1X = searchBoundary.points(0).X
            searchBoundary.SB4X = searchBoundary.points(2).X
            searchBoundary.SBVX = searchBoundary.points(3).X
            searchBoundary.SB5X = searchBoundary.points(4).X
            searchBoundary.SB6X = searchBoundary.points(6).X

            searchBoundary.SB1Y = searchBoundary.points(0).Y
            searchBoundary.SBVY = searchBoundary.points(3).Y


            ' Point 1 holds the left top height and point 5 the right one; the slip direction
            ' decides which of them is SB3Y and which is SB5Y.
            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                searchBoundary.SB3Y = searchBoundary.points(1).Y
            Else
                searchBoundary.SB3Y = searchBoundary.points(5).Y
            End If

            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                searchBoundary.SB5Y = searchBoundary.points(5).Y
            Else
                searchBoundary.SB5Y = searchBoundary.points(1).Y
            End If

        End Sub

        ''' <summary>
        ''' Builds the seven-point outline in this order: bottom-left corner, left top, SB4X at the
        ''' left-top height, the vertex, SB5X at the right-top height, right top, bottom-right
        ''' corner. For a left-to-right slope with SB3Y 46 and SB5Y 42, the left edge is flat at 46
        ''' and the right edge at 42.
        ''' </summary>
        Public Shared Sub SetValuesToSearchBoundaryPoints(svDataSource As SYMENIAFrontEndModelSource)

            ' Filled field by field without New, so it acts as a value that is copied into each
            ' array slot when assigned.
            Dim point As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Dim searchBoundary As SAFEDEF.SEARCH_BOUNDARY_SAFE = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary

            point.X = searchBoundary.SB1X
            point.Y = searchBoundary.SB1Y
            searchBoundary.points(0) = point

            point.X = searchBoundary.SB1X

            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                point.Y = searchBoundary.SB3Y
            Else
                point.Y = searchBoundary.SB5Y
            End If

            searchBoundary.points(1) = point

            point.X = searchBoundary.SB4X
            ' The height is taken from point 1 so the left top edge stays level; point 5 does the
            ' same from point 4.
            point.Y = searchBoundary.points(1).Y
            searchBoundary.points(2) = point

            point.X = searchBoundary.SBVX
            point.Y = searchBoundary.SBVY
            searchBoundary.points(3) = point

            point.X = searchBoundary.SB5X

            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SYMENIA.SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                point.Y = searchBoundary.SB5Y
            Else
                point.Y = searchBoundary.SB3Y
            End If

            searchBoundary.points(4) = point

            point.X = searchBoundary.SB6X
            point.Y = searchBoundary.points(4).Y
            searchBoundary.points(5) = point

            point.X = searchBoundary.SB6X
            point.Y = searchBoundary.SB1Y
            searchBoundary.points(6) = point

        End Sub

        '***************************
        ' Routine to Set Defaults 
        '***************************
        Public Shared Sub SetDefaultSearchBoundary(svDataSource As SYMENIAFrontEndModelSource)
            ' Set search boundary input values for first time use
            ' Altered 06-25-92

            Dim searchBoundary As SAFEDEF.SEARCH_BOUNDARY_SAFE = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary
            Dim modelSettings As SAFEModelSettings = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings

            ' Creates and attaches a boundary when none exists, so later helpers find one on the
            ' settings.
            If searchBoundary Is Nothing Then
                searchBoundary = New SAFEDEF.SEARCH_BOUNDARY_SAFE
                modelSettings.SearchBoundary = searchBoundary
            End If

            ' Needs minX..maxY to be filled from the model beforehand. With X extents 0..100, the
            ' values become 0, 25, 50, 75 and 100.
            searchBoundary.SB1X = modelSettings.minX 'XMIN
            searchBoundary.SB6X = modelSettings.maxX  'XMAX
            searchBoundary.SB4X = searchBoundary.SB1X + (searchBoundary.SB6X - searchBoundary.SB1X) * 0.25  'xvt
            searchBoundary.SBVX = searchBoundary.SB1X + (searchBoundary.SB6X - searchBoundary.SB1X) * 0.5   'XCTRVERT
            searchBoundary.SB5X = searchBoundary.SB1X + (searchBoundary.SB6X - searchBoundary.SB1X) * 0.75  'xct

            searchBoundary.SB1Y = modelSettings.minY 'YMIN

            ' Both tops start above the model top, with SB3Y above SB5Y as
            ' SearchBoundaryIsCorrectlySet requires. For example, maxY 40 gives 46 and 42. Nothing
            ' is snapped here.
            searchBoundary.SB3Y = modelSettings.maxY * 1.15F
            searchBoundary.SB5Y = modelSettings.maxY * 1.05F
            searchBoundary.SBVY = SBVY_Setting(searchBoundary.SBVX, svDataSource)

            ' Set SearchboundaryPoints from the above settings
            SetValuesToSearchBoundaryPoints(svDataSource)

        End Sub

        ''' <summary>
        ''' Places the vertex at 95% of the ground top at SBVX, so a ground top of 40 gives 38. Used
        ''' both for defaults and to move a vertex that lies outside the slope.
        ''' </summary>
        Public Shared Function SBVY_Setting(SBVX As Double, svFEDataSource As SYMENIAFrontEndModelSource) As Double
            '************************************************************************
            'Specific settings for EvneRa
            '************************************************************************
            Const cConversionYValueFactor As Double = 0.95
            '***********************************************************************************
            ' For EvneRa, there is only c.c.w slip surface ordering, so sbvy is always at the top
            ' of the slope and double to the frontEndDataSource.SVDatasource.GetModelBoundaryYmax
            Dim XExists, groundSurfaceFlag As Boolean
            Dim YtopGround As Double

            YtopGround = SYMENIA.SVSFEModels.EvneRa.Common.SlopeLimit.TopY_From_GroundSurfaceX(SBVX,
                                                svFEDataSource.GroundSurfaceEdgeList,
                                                svFEDataSource.EdgeList,
                                                XExists, groundSurfaceFlag, -1)

            Return YtopGround * cConversionYValueFactor
        End Function

        ''' <summary>
        ''' Repairs the boundary in place one rule at a time and then rebuilds the points; it
        ''' assumes SearchBoundary exists. The order matters: SBVX is tested against the current
        ''' SB5X before SB5X itself is repaired, and the SB5Y rules use the already repaired SB3Y
        ''' and SBVY.
        ''' </summary>
        Public Shared Sub SetCorrectSearchBoundary(svDataSource As SYMENIAFrontEndModelSource)

            Dim searchBoundary As SAFEDEF.SEARCH_BOUNDARY_SAFE = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary
            Dim modelSettings As SAFEModelSettings = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings

            If searchBoundary.SB1X < modelSettings.minX Then searchBoundary.SB1X = modelSettings.minX
            If searchBoundary.SB6X > modelSettings.maxX Then searchBoundary.SB6X = modelSettings.maxX

            ' An interior X that is out of order falls back to its default fraction between SB1X
            ' and SB6X. For example, with SB1X 0 and SB6X 100, SB4X becomes 25.
            If searchBoundary.SB4X > searchBoundary.SBVX Or searchBoundary.SB4X < searchBoundary.SB1X Then
                searchBoundary.SB4X = searchBoundary.SB1X + (searchBoundary.SB6X - searchBoundary.SB1X) * 0.25
            End If

            If searchBoundary.SBVX < searchBoundary.SB4X Or searchBoundary.SBVX > searchBoundary.SB5X Then
                searchBoundary.SBVX = searchBoundary.SB1X + (searchBoundary.SB6X - searchBoundary.SB1X) * 0.5
            End If

            If searchBoundary.SB5X < searchBoundary.SBVX Or searchBoundary.SB5X > searchBoundary.SB6X Then
                searchBoundary.SB5X = searchBoundary.SB1X + (searchBoundary.SB6X - searchBoundary.SB1X) * 0.75
            End If

            If searchBoundary.SB1Y < modelSettings.minY Or searchBoundary.SB1Y > modelSettings.maxY Then
                searchBoundary.SB1Y = modelSettings.minY
            End If

            Dim SBVY_TopGroundSurface As Double = SBVY_Setting(searchBoundary.SBVX, svDataSource)

            ' SBVY must lie strictly between SB1Y and 95% of the ground top; otherwise it is set
            ' to that upper limit.
            If Not (searchBoundary.SBVY > searchBoundary.SB1Y AndAlso searchBoundary.SBVY < SBVY_TopGroundSurface) Then
                searchBoundary.SBVY = SBVY_TopGroundSurface
            End If

            ' An SB3Y below the model top is raised to 1.15 times maxY. An SB5Y above SB3Y drops
            ' to 0.9 times SB3Y (46 becomes 41.4) and is then lifted to 1.05 times SBVY if it is
            ' still below the vertex.
            If searchBoundary.SB3Y < modelSettings.maxY Then searchBoundary.SB3Y = modelSettings.maxY * 1.15
            If searchBoundary.SB5Y > searchBoundary.SB3Y Then searchBoundary.SB5Y = searchBoundary.SB3Y * 0.9
            If searchBoundary.SB5Y < searchBoundary.SBVY Then searchBoundary.SB5Y = searchBoundary.SBVY * 1.05

            ' Set the SB values back to the SB.SAFEModelPoints structure
            ' for drawing
            SetValuesToSearchBoundaryPoints(svDataSource)
        End Sub

        ''' <summary>
        ''' Rebuilds the points from the unchanged scalars, so after the slip direction changes,
        ''' SB3Y and SB5Y swap sides in the drawing. Does nothing when no boundary exists.
        ''' </summary>
        Public Shared Sub ShiftBetweenLeftandRight(svDataSource As SYMENIAFrontEndModelSource)
            If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SAFEModelSettings.SearchBoundary Is Nothing Then Exit Sub
            SetValuesToSearchBoundaryPoints(svDataSource)
        End Sub

#End Region

    End Class

End Namespace
