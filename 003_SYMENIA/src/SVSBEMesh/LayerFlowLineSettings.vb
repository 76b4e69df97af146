' Stores the flow-line traces drawn for one layer together with the settings used to seed, draw
' and colour them. Each trace is spread across four parallel lists: its points, its timing record,
' its arrow start point and its arrow end point. AddLine, the delete routines and the clear
' routines keep those lists aligned by index. Boundary seeding data lives in bound_info: in 2D it
' is a table of polygon edges built from the region list, and in 3D only entry 0 is used, as one
' selection record. Initialize fills in defaults only when no variable setup exists yet. XmlIgnore
' marks per-session grid and boundary state, which is not written by XML serialization.
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.SVSCAD
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAArtWork.CADArtDEF
Imports System.Xml.Serialization
Namespace SVSBEMesh

    ''' <summary>
    ''' Instances are cloned through a shared utility and may be persisted with XmlSerializer, which
    ''' writes only public fields and read/write properties; private fields travel only through the
    ''' properties that expose them.
    ''' </summary>
    <Serializable()> Public Class LayerFlowLineSettings
        Implements ICloneable

        ''' <summary>
        ''' Information regarding each flow line/flow trace
        ''' </summary>
        ''' <remarks></remarks>
        <XmlArray("Flowline_Setting_List"), XmlArrayItem("Flowline_Setting", GetType(POINT_3D_Time()))> _
        Public LayerInfoList As New ArrayList

        ''' <summary>
        ''' The time information for each point on every flow path
        ''' </summary>
        <XmlArray("FlowPath_Time_List"), XmlArrayItem("PT", GetType(SVSFEModels.GeneralDEF.FLOW_PATH_TIME))> _
        Public FlowPathTimeInfoList As New ArrayList

        ''' <summary>
        ''' The starting position of the arrow heads for each flow trace
        ''' </summary>
        <XmlArray("FlowLineArrow_Start_Point"), XmlArrayItem("Point", GetType(SIMPLE_3D_POINT_D))> Public FlowLineArrowS As New List(Of SIMPLE_3D_POINT_D)

        ''' <summary>
        ''' The list of ending poistions for the arrow heads for each flow trace
        ''' </summary>
        <XmlArray("FlowLineArrow_End_Point"), XmlArrayItem("Point", GetType(SIMPLE_3D_POINT_D))> Public FlowLineArrowE As New List(Of SIMPLE_3D_POINT_D)


        ''' <summary>
        ''' Column indices of the three velocity components, exposed as UIndex, VIndex and WIndex.
        ''' When all three are -1, Initialize treats the settings as never set up.
        ''' </summary>
        Private varU As Integer = -1
        Private varV As Integer = -1
        Private varW As Integer = -1

        ''' <summary>
        ''' Variable names
        ''' </summary>
        ''' <remarks></remarks>
        <XmlArray("Variable_Names"), XmlArrayItem("VN")> Public VariableNames As List(Of String)
        ''' <summary>
        ''' Integration direction exposed as IntegrationDirection; Initialize sets it to 1 for 3D
        ''' problems and leaves it unchanged for 2D.
        ''' </summary>
        Private idirection As Integer = 0

        ''' <summary>
        ''' Default trace stroke is a solid yellow line of width 2, used unless it is replaced
        ''' through LineStroke.
        ''' </summary>
        Private _LineStroke As LINE_STROKE = New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, System.Drawing.Color.Yellow)
        Private _useColorMap As Boolean = False
        Private _colorScheme As SVSFEModels.GeneralDEF.COLOR_SCHEME = SVSFEModels.GeneralDEF.COLOR_SCHEME.DEFAULT
        ''' <summary>
        ''' Colour map with 256 entries; UpdateColorMap later sets its levels to one per trace and
        ''' applies the current scheme.
        ''' </summary>
        Private _theColorMap As SYMENIAUtilities.SYMENIAColorMap = New SYMENIAUtilities.SYMENIAColorMap(SVSFEModels.GeneralDEF.COLOR_SCHEME.DEFAULT, 256)

        'Parameters for view 3D
        Dim bln2D As Boolean
        ''' <summary>
        ''' Fallback for disp_time; the property setter restores it whenever a negative or NaN value
        ''' is assigned.
        ''' </summary>
        Public Const Default_disp_time As Double = 0
        Private _disp_time As Double = Default_disp_time


        Public Const Default_ribbon_width As Double = 0
        Private _ribbon_width As Double = Default_ribbon_width

        ''' <summary>
        ''' Any value above zero makes HasSomethingToDraw return True even when no traces exist; the
        ''' boundary setup and clear routines reset it to 0.
        ''' </summary>
        <XmlIgnore()> Public use_entity As Integer = 0

        <XmlIgnore()> Public grid_loc As SVSFEModels.GeneralDEF.GRID_LOCATION = SVSFEModels.GeneralDEF.GRID_LOCATION.CENTRAL

        ' Original Grid determined by entire domain
        <XmlIgnore()> Public x_min As Double
        <XmlIgnore()> Public x_max As Double
        <XmlIgnore()> Public y_min As Double
        <XmlIgnore()> Public y_max As Double
        <XmlIgnore()> Public z_min As Double
        <XmlIgnore()> Public z_max As Double

        ' Current Grid determined by Camera Settings
        <XmlIgnore()> Public cur_min_x As Double
        <XmlIgnore()> Public cur_max_x As Double
        <XmlIgnore()> Public cur_min_y As Double
        <XmlIgnore()> Public cur_max_y As Double
        <XmlIgnore()> Public cur_min_z As Double
        <XmlIgnore()> Public cur_max_z As Double

        ''' <summary>
        ''' Per-axis spacing limits derived by SetDefaultGridInfo: the minimum is one hundredth of
        ''' the axis extent and the maximum is the whole extent.
        ''' </summary>
        <XmlIgnore()> Public x_min_spacing As Double
        <XmlIgnore()> Public x_max_spacing As Double
        <XmlIgnore()> Public y_min_spacing As Double
        <XmlIgnore()> Public y_max_spacing As Double
        <XmlIgnore()> Public z_min_spacing As Double
        <XmlIgnore()> Public z_max_spacing As Double

        ''' <summary>
        ''' Current per-axis spacing, set to the minimum spacing by SetDefaultGridInfo or to the
        ''' average extent divided by 10 by SetDefaultboundaryInfo3D.
        ''' </summary>
        <XmlIgnore()> Public spacing_x As Double
        <XmlIgnore()> Public spacing_y As Double
        <XmlIgnore()> Public spacing_z As Double

        ''' <summary>
        ''' Overall spacing range and current value, derived from the problem extents in
        ''' SetDefaultboundaryInfo2D or SetDefaultboundaryInfo3D.
        ''' </summary>
        <XmlIgnore()> Public min_spacing As Double
        <XmlIgnore()> Public max_spacing As Double
        <XmlIgnore()> Public spacing As Double

        ''' <summary>
        ''' Declared with upper bound 100, so it starts with 101 slots; SetDefaultboundaryInfo2D
        ''' grows it with ReDim Preserve once more edges are needed. In 3D only entry 0 is used.
        ''' </summary>
        <XmlIgnore()> Public bound_info(100) As SVSFEModels.GeneralDEF.BOUNDARY_SEGMENT
        ''' <summary>
        ''' Number of bound_info entries in use; every lookup loop stops here, not at the array
        ''' length.
        ''' </summary>
        <XmlIgnore()> Public size_bound_info As Integer = 0
        <XmlIgnore()> Public bound_info_region As String = ""
        <XmlIgnore()> Public bound_info_segment As Integer = -1

        Private blnShowTrace As Boolean = True
        Private blnShowArrows As Boolean = True
        Private blnShowEndPoints As Boolean = True

        Public Ribbon As Boolean = False

        Private blnShowFlowPathTime As Boolean = False

        Public TimeUnit As String = "s"

        ''' <summary>
        ''' Index of the selected trace in the parallel trace lists; -1 means none is selected.
        ''' </summary>
        Public selectedLineIndex As Integer = -1

        ''' <summary> 
        ''' Define the percent of line length with arrowhead
        ''' 11/20/2017: Issue #104 Default ratio of arrow heads in the line=0.3
        ''' </summary>
        Public Const DEFAULT_ENDPOINT_RATIO As Double = 0.3

        ''' <summary>
        ''' 11/20/2017: Issue #104 Default size/length of arrow heads=10%
        ''' </summary>
        Public Const DEFAULT_ARROWHEAD_SIZE As Double = 10

        ''' <summary>
        ''' 11/20/2017: Issue #104 Default width of arrow heads
        ''' </summary>
        Public Const DEFAULT_ARROWHEAD_WIDTH As Double = 0.4

        ''' <summary>
        ''' 11/20/2017: Issue #104 Default center point of arrow heads
        ''' </summary>
        Public Const DEFAULT_ARROWHEAD_CENTER As Double = 1

        ''' <summary>
        ''' 11/20/2017: Issue #104 Is this 3D head?
        ''' </summary>
        Public Const DEFAULT_ARROWHEAD_3D As Boolean = False

        ''' <summary>
        ''' 11/20/2017: Issue #104 Is this double headed?
        ''' </summary>
        Public Const DEFAULT_ARROWHEAD_DOUBLEHEADED As Boolean = False

        ''' <summary>
        ''' Arrowhead shape, sized as a percentage; Initialize rebuilds it from the same default
        ''' constants when it resets the settings.
        ''' </summary>
        Public arrowHead As ARROWHEAD = New ARROWHEAD(New OBJECTSIZE(OBJECTSCALING.PERCENTAGE, DEFAULT_ARROWHEAD_SIZE), DEFAULT_ARROWHEAD_WIDTH, DEFAULT_ARROWHEAD_CENTER, DEFAULT_ARROWHEAD_3D, DEFAULT_ARROWHEAD_DOUBLEHEADED) '11/20/2017: Issue #104 Default value of arrow heads=10%

        ''' <summary>
        ''' 11/20/2017: Issue #100 Number of arrow heads in trace
        ''' if set to -1, program will automatically drich the best density for arrow heads
        ''' </summary>
        Public numArrowHeads As Integer = -1

        ''' <summary>
        ''' 9/9/2023: Issue #312 Number of max particle relocations
        ''' </summary>
        Public flowLinePointLimit As Integer = 25000

        ''' <summary>
        ''' 10/11/2023: Issue #322 Limits areas for streamlines should form the flow line
        ''' </summary>
        Public forceTimeLimit As Boolean = False

        ''' <summary>
        ''' 10/11/2023: Issue #322 Limits areas for streamlines should form the flow line
        ''' </summary>
        Public timeLimit As Double = DEFAULT_ARROWHEAD_SIZE

        ''' <summary>
        ''' problemMinMax is read as x min, x max, y min, y max, then z min and z max for 3D; igx,
        ''' igy and igz become the velocity component indices.
        ''' </summary>
        Public Sub Initialize(ByVal blnIs2D As Boolean,
                              ByVal theVariableNames As List(Of String),
                               ByVal problemMinMax() As Double,
                              ByVal regionInfoList As ArrayList,
                              ByVal igx As Integer, ByVal igy As Integer, ByVal igz As Integer)

            ' Settings that already have variable names and at least one component index, for
            ' example ones restored from XML, are kept unchanged so saved traces and choices
            ' survive.
            If Me.VariableNames Is Nothing OrElse Me.VariableNames.Count = 0 _
                OrElse (Me.varU = -1 AndAlso Me.varV = -1 AndAlso Me.varW = -1) Then
                ' Existing traces are dropped first because they were computed for a different
                ' variable setup.
                Me.clear()

                Me.VariableNames = theVariableNames
                Me.varU = igx
                Me.varV = igy
                Me.varW = igz
                Me.bln2D = blnIs2D
                If Me.bln2D = False Then
                    Me.idirection = 1
                End If

                arrowHead = New ARROWHEAD(New OBJECTSIZE(OBJECTSCALING.PERCENTAGE, DEFAULT_ARROWHEAD_SIZE), DEFAULT_ARROWHEAD_WIDTH, DEFAULT_ARROWHEAD_CENTER, DEFAULT_ARROWHEAD_3D, DEFAULT_ARROWHEAD_DOUBLEHEADED) '11/20/2017: Issue #104 Default value of arrow heads=10%

                ' 2D builds a full edge table from the region polygons; 3D only fills the single
                ' selection record in bound_info(0).
                If bln2D = False Then
                    SetDefaultboundaryInfo3D(problemMinMax, regionInfoList)
                Else
                    SetDefaultboundaryInfo2D(problemMinMax, regionInfoList)
                End If
            End If
        End Sub

        '-----------------------------------------------------------------------------------------
        Public Function isChecked(ByVal r_name As String, ByVal p_id As Integer, ByVal b_id As Integer) As Boolean
            Dim i As Integer

            ' Gives the checked flag of the first entry whose region name, polygon id and edge id
            ' all match, and False when nothing matches.
            isChecked = False
            For i = 0 To size_bound_info - 1
                If Me.bound_info(i).region_name = r_name AndAlso _
                   Me.bound_info(i).polygon_id = p_id AndAlso _
                   Me.bound_info(i).bound_id = b_id Then
                    If Me.bound_info(i).checked = False Then
                        Exit Function
                    End If
                    isChecked = True
                    Exit Function
                End If
            Next i
        End Function

        Public Function getID(ByVal r_name As String, ByVal p_id As Integer, ByVal b_id As Integer) As Integer
            Dim i As Integer

            ' Returns 0 when no entry matches; ids assigned by SetDefaultboundaryInfo2D start at
            ' 1, so 0 never collides with a real edge.
            getID = 0
            For i = 0 To size_bound_info - 1
                If Me.bound_info(i).region_name = r_name AndAlso _
                   Me.bound_info(i).polygon_id = p_id AndAlso _
                   Me.bound_info(i).bound_id = b_id Then
                    Return Me.bound_info(i).id
                End If
            Next i
        End Function

        ''' <summary>
        ''' Unchecks every edge of the named region, whatever its polygon or edge number.
        ''' </summary>
        Public Sub UnChecked(ByVal r_name As String)
            Dim i As Integer

            For i = 0 To size_bound_info - 1
                If Me.bound_info(i).region_name = r_name Then
                    Me.bound_info(i).checked = False
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Updates every matching entry, not only the first, so duplicate keys stay consistent.
        ''' </summary>
        Public Sub SetChecked(ByVal r_name As String, ByVal p_id As Integer, ByVal b_id As Integer, ByVal check_status As Boolean)
            Dim i As Integer

            For i = 0 To size_bound_info - 1
                If Me.bound_info(i).region_name = r_name AndAlso _
                   Me.bound_info(i).polygon_id = p_id AndAlso _
                   Me.bound_info(i).bound_id = b_id Then
                    Me.bound_info(i).checked = check_status
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Selects the edge by its running id and updates every entry carrying that id.
        ''' </summary>
        Public Sub SetChecked(ByVal id As Integer, ByVal check_status As Boolean)
            Dim i As Integer

            For i = 0 To size_bound_info - 1
                If Me.bound_info(i).id = id Then
                    Me.bound_info(i).checked = check_status
                End If
            Next i
        End Sub

        ''' <summary>
        ''' Unchecks all edges but keeps the table, so the edge geometry does not need to be
        ''' rebuilt.
        ''' </summary>
        Public Sub ClearboundaryInfo2D()
            Dim i As Integer

            use_entity = 0

            For i = 0 To size_bound_info - 1
                Me.bound_info(i).checked = False
            Next i
        End Sub

        ''' <summary>
        ''' Resets the 3D selection record the same way SetDefaultboundaryInfo3D does, but leaves
        ''' the spacing values untouched.
        ''' </summary>
        Public Sub ClearboundaryInfo3D(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel)
            Dim r_info As ArrayList = objSYMENIAModel.svFEModelDataSource.RegionInfoList
            Dim oneRegion As SVSFEModels.OneRegion
            Dim p_list As ArrayList

            use_entity = 0

            bound_info(0).region_id = 0
            bound_info(0).polygon_id = 0
            bound_info(0).layer_id = 0
            bound_info(0).bound_id = 0

            ' The record starts out checked only when the first region has at least one polygon to
            ' select from.
            If r_info Is Nothing OrElse r_info.Count <= 0 Then
                Me.bound_info(0).checked = False
            Else
                oneRegion = CType(r_info(0), SVSFEModels.OneRegion)
                Me.bound_info(0).region_name = oneRegion.RegionName
                p_list = oneRegion.PolygonList
                If p_list Is Nothing OrElse p_list.Count <= 0 Then
                    Me.bound_info(0).checked = False
                Else
                    Me.bound_info(0).checked = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the bounding box and region list from the model and picks the 2D or 3D setup from
        ''' the model's system type.
        ''' </summary>
        Public Sub SetDefaultboundaryInfo(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                SetDefaultboundaryInfo3D(objSYMENIAModel.svFEModelDataSource.BoundingBox.Values, objSYMENIAModel.svFEModelDataSource.RegionInfoList)
            Else
                SetDefaultboundaryInfo2D(objSYMENIAModel.svFEModelDataSource.BoundingBox.Values, objSYMENIAModel.svFEModelDataSource.RegionInfoList)
            End If
        End Sub

        ''' <summary>
        ''' Builds one bound_info entry per polygon edge, including the closing edge from the last
        ''' vertex back to the first. For example, a triangle gives edges 1 and 2 from the loop and
        ''' edge 3 from the closing step, with ids continuing across all polygons.
        ''' </summary>
        Private Sub SetDefaultboundaryInfo2D(ByVal problemMinMax() As Double, ByVal regionInfoList As ArrayList)
            Dim i As Integer, j As Integer, k As Integer, id As Integer = 1
            Dim RegionInfo As SVSFEModels.OneRegion
            Dim PolygonInfo As SVSFEModels.OneRegionPolygon
            Dim PolygonList As ArrayList
            Dim Vertex() As SVSFEModels.OneRegionPoint

            ' The average of the x and y extents sets the spacing range. For example, x from 0 to
            ' 100 and y from 0 to 60 average to 80, giving a maximum of 40, a minimum of 0.8 and a
            ' spacing of 2.
            Dim averageLength As Double = ((problemMinMax(1) - problemMinMax(0)) + (problemMinMax(3) - problemMinMax(2))) / 2
            Me.max_spacing = averageLength / 2
            Me.min_spacing = averageLength / 100.0
            Me.spacing = averageLength / 40.0

            use_entity = 0

            ' The edge count restarts at zero, so older entries beyond it are ignored rather than
            ' cleared.
            Me.size_bound_info = 0
            If Not regionInfoList Is Nothing Then
                For i = 0 To regionInfoList.Count - 1
                    RegionInfo = CType(regionInfoList.Item(i), SVSFEModels.OneRegion)
                    PolygonList = RegionInfo.PolygonList
                    For j = 0 To PolygonList.Count - 1
                        PolygonInfo = CType(PolygonList.Item(j), SVSFEModels.OneRegionPolygon)
                        ' Polygons with fewer than three vertices have no area and add no edges.
                        If PolygonInfo.nVertex >= 3 Then
                            Vertex = PolygonInfo.pVertex
                            For k = 1 To PolygonInfo.nVertex - 1
                                ' The array has slots 0 to 100, so writing slot 101 or higher
                                ' first grows it to exactly the slot being written.
                                If (Me.size_bound_info > 100) Then
                                    ReDim Preserve Me.bound_info(Me.size_bound_info)
                                End If

                                Me.bound_info(Me.size_bound_info).region_name = RegionInfo.RegionName
                                Me.bound_info(Me.size_bound_info).id = i + 1
                                Me.bound_info(Me.size_bound_info).polygon_id = j + 1
                                Me.bound_info(Me.size_bound_info).bound_id = k
                                Me.bound_info(Me.size_bound_info).checked = False
                                Me.bound_info(Me.size_bound_info).point1 = Vertex(k - 1)
                                Me.bound_info(Me.size_bound_info).point2 = Vertex(k)
                                ' The running counter overwrites the region-based value set above,
                                ' so every edge gets a distinct id starting at 1.
                                Me.bound_info(Me.size_bound_info).id = id
                                id = id + 1
                                Me.size_bound_info = Me.size_bound_info + 1
                            Next k
                            ' The closing edge needs the same growth check because it writes one
                            ' more slot after the loop.
                            If (Me.size_bound_info > 100) Then
                                ReDim Preserve Me.bound_info(Me.size_bound_info)
                            End If
                            Me.bound_info(Me.size_bound_info).region_name = RegionInfo.RegionName
                            Me.bound_info(Me.size_bound_info).polygon_id = j + 1
                            Me.bound_info(Me.size_bound_info).bound_id = PolygonInfo.nVertex
                            Me.bound_info(Me.size_bound_info).checked = False
                            Me.bound_info(Me.size_bound_info).point1 = Vertex(PolygonInfo.nVertex - 1)
                            Me.bound_info(Me.size_bound_info).point2 = Vertex(0)
                            Me.bound_info(Me.size_bound_info).id = id
                            id = id + 1
                            Me.size_bound_info = Me.size_bound_info + 1
                        End If
                    Next j
                Next i
            End If

        End Sub

        ''' <summary>
        ''' 3D keeps no edge table: bound_info(0) only records which region, polygon and edge are
        ''' selected, and its points are filled later by SetPoint3D.
        ''' </summary>
        Private Sub SetDefaultboundaryInfo3D(ByVal problemMinMax() As Double, ByVal regionInfoList As ArrayList)
            ' Spacing comes from the average of the three extents. For example, extents of 30, 60
            ' and 90 average to 60, giving a maximum of 20, a minimum of 1.5 and per-axis spacing
            ' of 6, since DEFAULT_ARROWHEAD_SIZE is 10.
            Dim averageLength As Double = ((problemMinMax(1) - problemMinMax(0)) + (problemMinMax(3) - problemMinMax(2)) + (problemMinMax(5) - problemMinMax(4))) / 3.0
            Me.max_spacing = averageLength / 3.0
            Me.min_spacing = averageLength / 40.0
            Me.spacing = averageLength / DEFAULT_ARROWHEAD_SIZE '11/20/2017: Issue #104
            Me.spacing_x = averageLength / DEFAULT_ARROWHEAD_SIZE '11/20/2017: Issue #104
            Me.spacing_y = averageLength / DEFAULT_ARROWHEAD_SIZE '11/20/2017: Issue #104
            Me.spacing_z = averageLength / DEFAULT_ARROWHEAD_SIZE '11/20/2017: Issue #104

            use_entity = 0

            ' A zero edge id means no edge is chosen, which SetPoint3D treats as nothing to do.
            Me.bound_info(0).region_id = 0
            Me.bound_info(0).polygon_id = 0
            Me.bound_info(0).layer_id = 0
            Me.bound_info(0).bound_id = 0

            If regionInfoList Is Nothing OrElse regionInfoList.Count <= 0 Then
                Me.bound_info(0).checked = False
            Else
                Dim RegionInfo As SVSFEModels.OneRegion = CType(regionInfoList.Item(0), SVSFEModels.OneRegion)
                Me.bound_info(0).region_name = RegionInfo.RegionName
                Dim PolygonList As ArrayList = RegionInfo.PolygonList
                If PolygonList Is Nothing OrElse PolygonList.Count <= 0 Then
                    Me.bound_info(0).checked = False
                Else
                    Me.bound_info(0).checked = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Copies the end points of the selected edge into bound_info(0). region_id and polygon_id
        ''' are zero-based list positions, and edge ids of 2 and above map to edge index id minus 2.
        ''' </summary>
        Public Sub SetPoint3D(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim region_id As Integer = bound_info(0).region_id
                Dim polygon_id As Integer = bound_info(0).polygon_id
                Dim bound_id As Integer = bound_info(0).bound_id
                ' Edge ids 0 and 1 carry no edge, so the stored points are left as they are.
                If bound_id = 0 OrElse bound_id = 1 Then
                    Return
                End If
                bound_id = bound_id - 2
                Dim r_info As ArrayList = objSYMENIAModel.svFEModelDataSource.RegionInfoList
                ' Every index is range-checked before use, so a stale selection after the model
                ' changes leaves the points untouched instead of failing.
                If region_id < 0 OrElse region_id >= r_info.Count Then
                    Return
                End If

                Dim p_list As ArrayList = CType(r_info(region_id), SVSFEModels.OneRegion).PolygonList
                If polygon_id < 0 OrElse polygon_id >= p_list.Count Then
                    Return
                End If

                Dim polygon As SVSFEModels.OneRegionPolygon = CType(p_list(polygon_id), SVSFEModels.OneRegionPolygon)
                If polygon.nVertex <= 2 Then
                    Return
                End If
                Dim v_list() As SVSFEModels.OneRegionPoint
                v_list = polygon.pVertex
                If bound_id < 0 Then
                    Return
                End If

                ' An inner edge joins vertex e and e+1, and the last edge wraps back to vertex 0.
                ' For example, with four vertices, edge id 3 gives vertices 1 and 2, while id 5
                ' gives vertices 3 and 0.
                If bound_id < polygon.nVertex - 1 Then
                    Me.bound_info(0).point1 = v_list(bound_id)
                    Me.bound_info(0).point2 = v_list(bound_id + 1)
                ElseIf bound_id = polygon.nVertex - 1 Then
                    Me.bound_info(0).point1 = v_list(bound_id)
                    Me.bound_info(0).point2 = v_list(0)
                Else
                    Return
                End If
            End If

        End Sub

        ''' <summary>
        ''' bounds is read as x min, x max, y min, y max, z min and z max; the current view range is
        ''' reset to the full extents.
        ''' </summary>
        Public Sub SetDefaultGridInfo(ByVal bounds() As Double)
            Me.x_min = bounds(0)
            Me.x_max = bounds(1)

            ' Forces each axis to span at least 1 unit, so flat or inverted bounds never produce
            ' zero or negative spacing. For example, x from 5 to 5 becomes 5 to 6.
            If Me.x_max < Me.x_min + 1 Then
                Me.x_max = Me.x_min + 1
            End If

            Me.cur_min_x = Me.x_min
            Me.cur_max_x = Me.x_max

            Me.y_min = bounds(2)
            Me.y_max = bounds(3)

            If Me.y_max < Me.y_min + 1 Then
                Me.y_max = Me.y_min + 1
            End If

            Me.cur_min_y = Me.y_min
            Me.cur_max_y = Me.y_max

            Me.z_min = bounds(4)
            Me.z_max = bounds(5)

            If Me.z_max < Me.z_min + 1 Then
                Me.z_max = Me.z_min + 1
            End If

            Me.cur_min_z = Me.z_min
            Me.cur_max_z = Me.z_max

            ' Minimum spacing is one hundredth of each extent. For example, x from 0 to 50 gives
            ' 0.5, which also becomes spacing_x below.
            Me.x_min_spacing = (Me.x_max - Me.x_min) / 100
            Me.y_min_spacing = (Me.y_max - Me.y_min) / 100
            Me.z_min_spacing = (Me.z_max - Me.z_min) / 100

            Me.x_max_spacing = Me.x_max - Me.x_min
            Me.y_max_spacing = Me.y_max - Me.y_min
            Me.z_max_spacing = Me.z_max - Me.z_min

            Me.spacing_x = Me.x_min_spacing
            Me.spacing_y = Me.y_min_spacing
            Me.spacing_z = Me.z_min_spacing

            use_entity = 0

        End Sub

        ''' <summary>
        ''' p0 and p1 are where the path enters and leaves and are stored in the timing record; pS
        ''' and pE are the arrow end points.
        ''' </summary>
        Public Sub AddLine(ByVal arrLine() As POINT_3D_Time, ByVal p0 As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByVal p1 As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByVal totaltime As Double, ByVal pS As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByVal pE As SVCommon.Geometry.SIMPLE_3D_POINT_D, ByVal stateNumber As Integer, ByVal u_index As Integer, ByVal v_index As Integer, ByVal w_index As Integer, ByVal direction As Integer)
            Dim strct_FLOW_PATH_TIME As SVSFEModels.GeneralDEF.FLOW_PATH_TIME

            strct_FLOW_PATH_TIME.pEnter = p0
            strct_FLOW_PATH_TIME.pLeave = p1
            strct_FLOW_PATH_TIME.TotalTime = totaltime
            strct_FLOW_PATH_TIME.stateNumber = stateNumber
            strct_FLOW_PATH_TIME.u_index = u_index
            strct_FLOW_PATH_TIME.v_index = v_index
            strct_FLOW_PATH_TIME.w_index = w_index
            strct_FLOW_PATH_TIME.direction = direction
            ' All four lists gain one item together, so index i in each one refers to the same
            ' trace.
            Me.LayerInfoList.Add(arrLine)
            Me.FlowPathTimeInfoList.Add(strct_FLOW_PATH_TIME)
            Me.FlowLineArrowS.Add(pS)
            Me.FlowLineArrowE.Add(pE)
        End Sub

        ''' <summary>
        ''' Removes the newest trace from all four lists; at least one trace must exist, because
        ''' RemoveAt(-1) throws on an empty list.
        ''' </summary>
        Public Sub DeleteLastFlowLine()
            Me.LayerInfoList.RemoveAt(Me.LayerInfoList.Count - 1)
            Me.FlowPathTimeInfoList.RemoveAt(Me.FlowPathTimeInfoList.Count - 1)
            Me.FlowLineArrowS.RemoveAt(Me.FlowLineArrowS.Count - 1)
            Me.FlowLineArrowE.RemoveAt(Me.FlowLineArrowE.Count - 1)
        End Sub

        ''' <summary>
        ''' Each list is bounds-checked on its own, so an index past the end of a shorter list is
        ''' skipped for that list instead of throwing.
        ''' </summary>
        Public Sub DeleteOneTrace(ByVal theIndex As Integer)
            If LayerInfoList.Count > theIndex Then LayerInfoList.RemoveAt(theIndex)
            If FlowPathTimeInfoList.Count > theIndex Then FlowPathTimeInfoList.RemoveAt(theIndex)
            If FlowLineArrowE.Count > theIndex Then FlowLineArrowE.RemoveAt(theIndex)
            If FlowLineArrowS.Count > theIndex Then FlowLineArrowS.RemoveAt(theIndex)
        End Sub

        ''' <summary>
        ''' Drops every trace from all four lists, whatever its state number.
        ''' </summary>
        Public Sub clear()
            Me.LayerInfoList.Clear()
            Me.FlowPathTimeInfoList.Clear()
            Me.FlowLineArrowE.Clear()
            Me.FlowLineArrowS.Clear()
        End Sub

        ''' <summary>
        ''' Works back from the newest trace and removes the newest one recorded for the given
        ''' state. Traces with no timing record are removed as they are passed, and traces from
        ''' other states are skipped.
        ''' </summary>
        Public Sub DeleteLastFlowLine(ByVal stateNumber As Integer)
            Dim i As Integer
            For i = Me.LayerInfoList.Count - 1 To 0 Step -1
                If i < Me.FlowPathTimeInfoList.Count Then
                    If CType(Me.FlowPathTimeInfoList(i), SVSFEModels.GeneralDEF.FLOW_PATH_TIME).stateNumber <> stateNumber Then
                        Continue For ' Skip the ones have different time frame
                    End If

                    Me.LayerInfoList.RemoveAt(i)
                    Me.FlowPathTimeInfoList.RemoveAt(i)
                    If i < Me.FlowLineArrowS.Count Then FlowLineArrowS.RemoveAt(i)
                    ' The method stops without touching FlowLineArrowE when that list is too short
                    ' to hold this index.
                    If i >= Me.FlowLineArrowE.Count Then
                        Return
                    End If
                    Me.FlowLineArrowE.RemoveAt(i)
                Else
                    ' A trace beyond the end of the timing list has no state to compare, so it is
                    ' removed from the other lists and the search goes on.
                    Me.LayerInfoList.RemoveAt(i)
                    If i < Me.FlowLineArrowS.Count Then FlowLineArrowS.RemoveAt(i)
                    If i < Me.FlowLineArrowE.Count Then FlowLineArrowE.RemoveAt(i)
                    Continue For
                End If
                ' Only one matching trace is removed per call.
                Return
            Next i
        End Sub

        ''' <summary>
        ''' Same backward walk as DeleteLastFlowLine(stateNumber), but it removes every trace of the
        ''' given state and every trace without a timing record. Walking backward keeps lower
        ''' indices valid while items are removed.
        ''' </summary>
        Public Sub clear(ByVal stateNumber As Integer)
            Dim i As Integer
            For i = Me.LayerInfoList.Count - 1 To 0 Step -1
                If i < Me.FlowPathTimeInfoList.Count Then
                    If CType(Me.FlowPathTimeInfoList(i), SVSFEModels.GeneralDEF.FLOW_PATH_TIME).stateNumber <> stateNumber Then
                        Continue For ' Skip the ones have different time frame
                    End If

                    Me.LayerInfoList.RemoveAt(i)
                    Me.FlowPathTimeInfoList.RemoveAt(i)
                    If i < Me.FlowLineArrowS.Count Then FlowLineArrowS.RemoveAt(i)
                    If i < Me.FlowLineArrowE.Count Then FlowLineArrowE.RemoveAt(i)
                Else
                    Me.LayerInfoList.RemoveAt(i)
                    If i < Me.FlowLineArrowS.Count Then FlowLineArrowS.RemoveAt(i)
                    If i < Me.FlowLineArrowE.Count Then FlowLineArrowE.RemoveAt(i)
                    Continue For
                End If
            Next i
        End Sub


        Public Function GetColorMap() As SYMENIAUtilities.SYMENIAColorMap
            Return Me._theColorMap
        End Function

        Public Sub UpdateColorMap()
            ' The upper bound is the trace count plus one, which gives count + 2 levels. For
            ' example, 3 traces give levels -1 to 3, and a missing list gives just -1 and 0.
            Dim levels(If(LayerInfoList Is Nothing, 1, LayerInfoList.Count + 1)) As Double
            For i = 0 To levels.Length - 1 Step 1
                ' Level i - 1 puts the levels one step apart, starting at -1.
                levels(i) = i - 1
            Next i

            Me._theColorMap.ColorLevels = levels
            Me._theColorMap.ColorScheme = Me._colorScheme
        End Sub

        ''' <summary>
        ''' The copy is made entirely by the shared clone utility; nothing here copies fields one by
        ''' one.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CType(SYMENIA.SYMENIAUtilities.Miscelllaneous.CloneObject(Me), LayerFlowLineSettings)
        End Function

        ''' <summary>
        ''' Boundary seeding alone counts as drawable once use_entity is positive, even before any
        ''' trace exists.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean
            If Me.LayerInfoList.Count >= 1 OrElse use_entity > 0 Then
                Return True
            End If
            Return False
        End Function

        Public Property IntegrationDirection() As Integer
            Get
                Return Me.idirection
            End Get
            Set(ByVal value As Integer)
                Me.idirection = value
            End Set
        End Property

        ''' <summary>
        ''' The component index properties expose the private indices so XML round trips keep them,
        ''' which lets Initialize recognise settings that are already set up.
        ''' </summary>
        Public Property UIndex() As Integer
            Get
                Return Me.varU
            End Get
            Set(ByVal value As Integer)
                Me.varU = value
            End Set
        End Property

        Public Property VIndex() As Integer
            Get
                Return Me.varV
            End Get
            Set(ByVal value As Integer)
                Me.varV = value
            End Set
        End Property

        Public Property WIndex() As Integer
            Get
                Return Me.varW
            End Get
            Set(ByVal value As Integer)
                Me.varW = value
            End Set
        End Property

        Public Property LineStroke() As LINE_STROKE
            Get
                Return _LineStroke
            End Get
            Set(ByVal value As LINE_STROKE)
                _LineStroke = value
            End Set
        End Property

        Public Property UseColorMap() As Boolean
            Get
                Return Me._useColorMap
            End Get
            Set(ByVal value As Boolean)
                Me._useColorMap = value
            End Set
        End Property

        Public Property ColorScheme() As SVSFEModels.GeneralDEF.COLOR_SCHEME
            Get
                Return Me._colorScheme
            End Get
            Set(ByVal value As SVSFEModels.GeneralDEF.COLOR_SCHEME)
                Me._colorScheme = value
            End Set
        End Property

        Public Property disp_time As Double
            Get
                Return _disp_time
            End Get
            Set(value As Double)
                _disp_time = value
                ' Negative or NaN values fall back to 0 instead of being stored.
                If Not Is_disp_timeValid() Then
                    _disp_time = Default_disp_time
                End If
            End Set
        End Property


        ''' <summary>
        ''' Positive infinity passes this check, because it is not NaN and not negative.
        ''' </summary>
        Public Function Is_disp_timeValid() As Boolean
            Return _disp_time >= 0 AndAlso Not Double.IsNaN(_disp_time)
        End Function

        Public Property ribbon_width As Double
            Get
                Return _ribbon_width
            End Get
            Set(value As Double)
                _ribbon_width = value
                ' Negative or NaN widths fall back to Default_ribbon_width, which is 0.
                If Not Is_ribbon_widthValid() Then
                    _ribbon_width = Default_ribbon_width
                End If
            End Set
        End Property

        Public Function Is_ribbon_widthValid() As Boolean
            Return _ribbon_width >= 0 AndAlso Not Double.IsNaN(_ribbon_width)
        End Function

        Public Property ShowTrace() As Boolean
            Get
                Return Me.blnShowTrace
            End Get
            Set(ByVal value As Boolean)
                Me.blnShowTrace = value
            End Set
        End Property

        Public Property ShowArrow() As Boolean
            Get
                Return Me.blnShowArrows
            End Get
            Set(ByVal value As Boolean)
                Me.blnShowArrows = value
            End Set
        End Property

        Public Property ShowEndPoint() As Boolean
            Get
                Return Me.blnShowEndPoints
            End Get
            Set(ByVal value As Boolean)
                Me.blnShowEndPoints = value
            End Set
        End Property

        Public Property ShowFlowPathTime() As Boolean
            Get
                Return Me.blnShowFlowPathTime
            End Get
            Set(ByVal value As Boolean)
                Me.blnShowFlowPathTime = value
            End Set
        End Property

    End Class

End Namespace
