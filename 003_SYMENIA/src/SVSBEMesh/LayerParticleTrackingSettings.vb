' Holds the settings for a particle-tracking display layer: the traced particle paths and their
' velocity-variable indices, the seed particle coordinates, drawing options, and the
' boundary-segment and grid parameters used to place seeds. Initialize or SetDefaultboundaryInfo
' fills bound_info and the spacing fields from the model's bounding box and regions. After that,
' isChecked, getID and the SetChecked overloads look up and toggle segments, either by region
' name, polygon and bound number or by id. Paths, their PARTICLE_VAR entries and seed particles
' live in three lists that AddLine and DeleteOneParticle treat as parallel by index. For XML,
' XMLParticalPathList flattens the jagged path list into one array, and the grid and boundary
' fields are excluded.
Imports SYMENIA.SVSFEModels
Imports System.Xml.Serialization
Imports SYMENIA.View
Imports SYMENIA.SVSCAD
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.CalroTec

Namespace SVSBEMesh
    <Serializable()>
    Public Class LayerParticleTrackingSettings
        Implements ICloneable

        ''' <summary>
        ''' Each element is one PARTICLE_PATH() array, holding one traced path. The XML serializer
        ''' skips this list, and the paths are persisted through XMLParticalPathList instead.
        ''' </summary>
        <XmlIgnore()>
        Public ParticlePathLayerInfoList As New ArrayList
        ''' <summary>
        ''' Seed points for tracking. They are exposed by reference, and serialized, through
        ''' ParticleCoordLayerInfoList.
        ''' </summary>
        Private particleList As New List(Of SVCommon.Geometry.SIMPLE_3D_POINT_D)
        ''' <summary>
        ''' AddLine adds one PARTICLE_VAR per path, at the same index as that path in
        ''' ParticlePathLayerInfoList.
        ''' </summary>
        <XmlArray("VarInfoList"), XmlArrayItem("ParticleVar", GetType(PARTICLE_VAR))>
        Public VarInfoList As New ArrayList
        ''' <summary>
        ''' Indices of the u, v and w velocity variables. They stay -1 until Initialize or the
        ''' UIndex, VIndex and WIndex setters assign them.
        ''' </summary>
        Private varU As Integer = -1
        Private varV As Integer = -1
        Private varW As Integer = -1
        ''' <summary>
        ''' Variable names
        ''' </summary>
        ''' <remarks></remarks>

        <XmlArray("Variable_Names"), XmlArrayItem("VN")>
        Public VariableNames As List(Of String)

        Private _LineStroke As New LINE_STROKE(2, SYMENIA_LINE_STYLE.SOLID, Color.MediumSeaGreen)
        Private blnShowPath As Boolean = True
        Private blnShowArrows As Boolean = True
        Private blnShowEndPoints As Boolean = True
        Public Ribbon As Boolean = False
        Public ToCurTime As Boolean = False


        Public Const DEFAULT_ENDPOINT_RATIO As Double = 0.3
        Public Const DEFAULT_ARROWHEAD_SIZE As Double = 10.0
        Public Const DEFAULT_ARROWHEAD_WIDTH As Double = 0.4
        Public Const DEFAULT_ARROWHEAD_CENTER As Double = 1.0
        Public Const DEFAULT_ARROWHEAD_3D As Boolean = False
        Public Const DEFAULT_ARROWHEAD_DOUBLEHEADED As Boolean = False

        ''' <summary>
        ''' One sample on a path: time t and position x, y, z. XMLParticalPathList also reuses it as
        ''' a header entry, where only t holds a count.
        ''' </summary>
        <Serializable()>
        Public Structure PARTICLE_PATH
            <XmlAttribute()> Public t As Double
            <XmlAttribute()> Public x As Double
            <XmlAttribute()> Public y As Double
            <XmlAttribute()> Public z As Double
        End Structure
        ''' <summary>
        ''' Variable indices that AddLine records for one path.
        ''' </summary>
        <Serializable()>
        Public Structure PARTICLE_VAR
            <XmlAttribute()> Public v_index As Integer
            <XmlAttribute()> Public u_index As Integer
            <XmlAttribute()> Public w_index As Integer
        End Structure

        ''' <summary>Particle Path List</summary>
        <XmlArray("Particle_path_List"), XmlArrayItem("ParticlePath")>
        Public Property XMLParticalPathList() As PARTICLE_PATH()
            Get
                ' The points of all paths come first, then one header per path in reverse order,
                ' then a final header whose t is the number of paths. Each path's block starts at
                ' the previous path's upper bound, so consecutive blocks share one slot. Example:
                ' paths of 3 and 4 points (upper bounds 2 and 3) give an array with upper bound 8.
                ' The points go to 0..2 and then 2..5, slot 7 holds t=2 for path 0, slot 6 holds
                ' t=3 for path 1, and slot 8 holds t=2 paths.
                If Not ParticlePathLayerInfoList Is Nothing AndAlso ParticlePathLayerInfoList.Count > 0 Then
                    Dim i As Integer, j As Integer
                    Dim nTotalSize As Integer = 0
                    ' Sums the upper bounds, not the lengths, which matches the shared-slot
                    ' advance in the copy loop.
                    For i = 0 To ParticlePathLayerInfoList.Count - 1
                        Dim pArr As PARTICLE_PATH() = DirectCast(ParticlePathLayerInfoList(i), PARTICLE_PATH())
                        nTotalSize += UBound(pArr)
                    Next i
                    ' The points occupy 0..nTotalSize, and the remaining count+1 slots hold the
                    ' per-path headers and the count header.
                    Dim arrReturn(nTotalSize + ParticlePathLayerInfoList.Count + 1) As PARTICLE_PATH
                    nTotalSize = 0
                    For i = 0 To ParticlePathLayerInfoList.Count - 1
                        Dim pArr As PARTICLE_PATH() = DirectCast(ParticlePathLayerInfoList(i), PARTICLE_PATH())
                        For j = 0 To UBound(pArr)
                            arrReturn(nTotalSize + j) = pArr(j)
                        Next j
                        ' Advances by the upper bound, so the next path starts on this path's last
                        ' slot.
                        nTotalSize += UBound(pArr)
                    Next i
                    Dim pIndex As PARTICLE_PATH
                    ' The last element carries the path count in t; its x, y and z stay zero.
                    pIndex.t = ParticlePathLayerInfoList.Count
                    arrReturn(UBound(arrReturn)) = pIndex
                    ' Per-path upper bounds are written backwards from the slot just before the
                    ' count, with path i at UBound-1-i.
                    For i = 0 To ParticlePathLayerInfoList.Count - 1
                        Dim pArr As PARTICLE_PATH() = DirectCast(ParticlePathLayerInfoList(i), PARTICLE_PATH())
                        pIndex.t = UBound(pArr)
                        arrReturn(UBound(arrReturn) - 1 - i) = pIndex
                    Next i
                    Return arrReturn
                End If
                ' Nothing is returned when there are no paths.
                Return Nothing
            End Get
            Set(ByVal Value As PARTICLE_PATH())
                ' Rebuilds the list from the getter's layout. It reads the path count from the
                ' last element and each path's upper bound from the headers before it, so Value
                ' must be non-empty and in that layout. With the example above, path 0 reads slots
                ' 0..2 and path 1 reads slots 2..5.
                ParticlePathLayerInfoList = New ArrayList
                Dim nRemain As Integer = CInt(Value(UBound(Value)).t)
                Dim count As Integer = 0
                For i As Integer = 0 To nRemain - 1
                    Dim nRemain_dot As Integer = CInt(Value(UBound(Value) - i - 1).t)
                    Dim pArr(nRemain_dot) As PARTICLE_PATH
                    For j As Integer = 0 To nRemain_dot
                        pArr(j) = Value((count + j))
                    Next j
                    ' Advances by the upper bound, mirroring the getter's shared-slot layout.
                    count += nRemain_dot
                    ParticlePathLayerInfoList.Add(pArr)
                Next i
            End Set
        End Property

        ''' <summary>Constructor</summary>
        Sub New()
        End Sub

        ''' <summary>
        ''' Clears the paths but leaves the seeds and VarInfoList as they are. It stores the
        ''' variable names and the u, v, w indices, restores the default arrowhead, and rebuilds the
        ''' boundary and spacing defaults for 2D or 3D. problemMinMax is read as min/max pairs per
        ''' axis: four values in 2D, six in 3D.
        ''' </summary>
        Public Sub Initialize(ByVal blnIs2D As Boolean, ByVal theVariableNames As List(Of String), problemMinMax() As Double, ByVal regionInfoList As ArrayList, ByVal igx As Integer, ByVal igy As Integer, ByVal igz As Integer)
            ParticlePathLayerInfoList.Clear()
            VariableNames = theVariableNames
            varU = igx
            varV = igy
            varW = igz
            arrowHead = New ARROWHEAD(New OBJECTSIZE(OBJECTSCALING.PERCENTAGE, DEFAULT_ARROWHEAD_SIZE), DEFAULT_ARROWHEAD_WIDTH, DEFAULT_ARROWHEAD_CENTER, DEFAULT_ARROWHEAD_3D, DEFAULT_ARROWHEAD_DOUBLEHEADED)
            If blnIs2D = False Then
                SetDefaultboundaryInfo3D(problemMinMax, regionInfoList)


            Else
                SetDefaultboundaryInfo2D(problemMinMax, regionInfoList)

            End If

        End Sub

        ''' <summary>
        ''' Linear scan of the first size_bound_info entries. The first entry matching region name,
        ''' polygon id and bound id decides the result, and False is returned when none matches.
        ''' </summary>
        Public Function isChecked(ByVal r_name As String, ByVal p_id As Integer, ByVal b_id As Integer) As Boolean

            Dim i As Integer
            Dim dRet As Boolean = False

            For i = 0 To size_bound_info - 1

                If bound_info(i).region_name = r_name Then
                    If bound_info(i).polygon_id = p_id Then
                        If bound_info(i).bound_id = b_id Then

                            If bound_info(i).checked = False Then
                                Exit For
                            Else
                                dRet = True
                                Exit For
                            End If

                        End If
                    End If
                End If


            Next i
            Return dRet


        End Function

        ''' <summary>
        ''' Returns the id of the first matching segment, or 0 when none matches. Ids assigned by
        ''' SetDefaultboundaryInfo2D start at 1, so 0 never names a real 2D segment.
        ''' </summary>
        Public Function getID(ByVal r_name As String, ByVal p_id As Integer, ByVal b_id As Integer) As Integer

            Dim i As Integer
            Dim iRet As Integer = 0

            For i = 0 To size_bound_info - 1

                If bound_info(i).region_name = r_name Then
                    If bound_info(i).polygon_id = p_id Then
                        If bound_info(i).bound_id = b_id Then

                            iRet = bound_info(i).id
                            Exit For

                        End If
                    End If
                End If


            Next i
            Return iRet


        End Function

        ''' <summary>
        ''' Clears the checked flag on every segment of the named region.
        ''' </summary>
        Public Sub UnChecked(ByVal r_name As String)
            Dim i As Integer


            For i = 0 To size_bound_info - 1

                If bound_info(i).region_name = r_name Then
                    bound_info(i).checked = False

                End If


            Next i



        End Sub

        ''' <summary>
        ''' Unlike isChecked, this does not stop at the first match, so duplicate entries all
        ''' receive the status.
        ''' </summary>
        Public Sub SetChecked(ByVal r_name As String, ByVal p_id As Integer, ByVal b_id As Integer, ByVal check_status As Boolean)


            Dim i As Integer


            For i = 0 To size_bound_info - 1

                If bound_info(i).region_name = r_name Then
                    If bound_info(i).polygon_id = p_id Then
                        If bound_info(i).bound_id = b_id Then
                            bound_info(i).checked = check_status
                        End If
                    End If
                End If


            Next i


        End Sub

        ''' <summary>
        ''' Matches on the id assigned in SetDefaultboundaryInfo2D; an id that is not present
        ''' changes nothing.
        ''' </summary>
        Public Sub SetChecked(ByVal id As Integer, ByVal check_status As Boolean)


            Dim i As Integer


            For i = 0 To size_bound_info - 1

                If bound_info(i).id = id Then

                    bound_info(i).checked = check_status

                End If

            Next i


        End Sub


        ''' <summary>
        ''' Only the flags are cleared; size_bound_info and the segment data stay. Afterwards,
        ''' isChecked returns False for every segment.
        ''' </summary>
        Public Sub ClearboundaryInfo2D()
            Dim i As Integer

            For i = 0 To size_bound_info - 1
                bound_info(i).checked = False
            Next i

        End Sub


        ''' <summary>
        ''' In 3D mode the selection lives in bound_info(0) alone. This resets that entry's ids to
        ''' zero, names it after the first region, and marks it checked only when that region has
        ''' polygons. Unlike SetDefaultboundaryInfo3D, it does not recompute the spacings.
        ''' </summary>
        Public Sub ClearboundaryInfo3D(ByVal objSYMENIAModel As Model.LanroRenModel)

            Dim regionList As ArrayList = objSYMENIAModel.svFEModelDataSource.RegionInfoList
            Dim theRegion As OneRegion
            Dim thePolygonList As ArrayList
            use_entity = 0


            bound_info(0).region_id = 0
            bound_info(0).polygon_id = 0
            bound_info(0).layer_id = 0
            bound_info(0).bound_id = 0


            If regionList Is Nothing OrElse regionList.Count <= 0 Then
                bound_info(0).checked = False
                Exit Sub
            Else
                theRegion = regionList(0)
                bound_info(0).region_name = theRegion.RegionName
            End If

            thePolygonList = theRegion.PolygonList

            If thePolygonList Is Nothing OrElse thePolygonList.Count <= 0 Then
                bound_info(0).checked = False
                Exit Sub
            Else
                bound_info(0).checked = True

            End If

        End Sub


        ''' <summary>
        ''' Picks the 3D or 2D defaults from the model's system type, passing the bounding box
        ''' values as the min/max array.
        ''' </summary>
        Public Sub SetDefaultboundaryInfo(ByVal objSYMENIAModel As Model.LanroRenModel)


            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                SetDefaultboundaryInfo3D(objSYMENIAModel.svFEModelDataSource.BoundingBox.Values, objSYMENIAModel.svFEModelDataSource.RegionInfoList)
            Else
                SetDefaultboundaryInfo2D(objSYMENIAModel.svFEModelDataSource.BoundingBox.Values, objSYMENIAModel.svFEModelDataSource.RegionInfoList)
            End If

        End Sub

        ''' <summary>
        ''' Builds one BOUNDARY_SEGMENT per polygon edge, for every polygon of every region, and
        ''' resets the spacings from the mean extent.
        ''' </summary>
        Private Sub SetDefaultboundaryInfo2D(ByVal problemMinMax() As Double, ByVal regionInfoList As ArrayList)

            Dim iTemp As Double
            ' Mean of the x and y extents, reading problemMinMax as (xmin, xmax, ymin, ymax).
            ' Example: x 0..10 and y 0..6 give 8, so max 4, min 0.08 and default 0.2.
            iTemp = ((problemMinMax(1) - problemMinMax(0)) + (problemMinMax(3) - problemMinMax(2))) / 2.0

            max_spacing = iTemp / 2.0
            min_spacing = iTemp / 100.0
            spacing = iTemp / 40.0
            use_entity = 0
            ' Restarts the segment count without shrinking bound_info. Entries past the new count
            ' are ignored, because every lookup loop stops at size_bound_info.
            size_bound_info = 0


            If Not regionInfoList Is Nothing Then
                Dim a_region As OneRegion
                Dim thePolygonList As ArrayList
                Dim polygon As OneRegionPolygon
                Dim vtx_point() As OneRegionPoint

                Dim i, j, k, count As Integer

                ' Ids run from 1 across all regions and polygons, in visiting order.
                count = 1

                For k = 0 To regionInfoList.Count - 1
                    a_region = regionInfoList.Item(k)
                    thePolygonList = a_region.PolygonList

                    For i = 0 To thePolygonList.Count - 1
                        polygon = thePolygonList.Item(i)


                        ' Polygons with fewer than three vertices get no segments and consume no
                        ' ids.
                        If polygon.nVertex >= 3 Then

                            vtx_point = polygon.pVertex

                            ' Edges between consecutive vertices, where bound_id j is the edge
                            ' from vertex j-1 to j. Example: a triangle gives bound 1 (v0-v1) and
                            ' bound 2 (v1-v2), and the closing edge becomes bound 3 (v2-v0).
                            For j = 1 To polygon.nVertex - 1

                                ' bound_info starts with upper bound 100, so slots 0..100 exist.
                                ' Once the count passes 100, the array grows by one with its
                                ' contents preserved, which makes index size_bound_info valid.
                                ' Example: at count 101 it is redimensioned to upper bound 101
                                ' before slot 101 is written.
                                If size_bound_info > 100 Then
                                    ReDim Preserve bound_info(size_bound_info)
                                End If
                                bound_info(size_bound_info).region_name = a_region.RegionName
                                ' polygon_id is 1-based here, while SetPoint3D reads its
                                ' polygon_id as a 0-based list index.
                                bound_info(size_bound_info).polygon_id = i + 1
                                bound_info(size_bound_info).bound_id = j
                                bound_info(size_bound_info).checked = False
                                bound_info(size_bound_info).point1 = vtx_point(j - 1)
                                bound_info(size_bound_info).point2 = vtx_point(j)
                                bound_info(size_bound_info).id = count
                                count = count + 1
                                size_bound_info = size_bound_info + 1
                            Next j


                            ' Closing edge from the last vertex back to the first, with bound_id
                            ' equal to the vertex count.
                            If size_bound_info > 100 Then
                                ReDim Preserve bound_info(size_bound_info)
                            End If
                            bound_info(size_bound_info).region_name = a_region.RegionName
                            bound_info(size_bound_info).polygon_id = i + 1
                            bound_info(size_bound_info).bound_id = polygon.nVertex
                            bound_info(size_bound_info).checked = False
                            bound_info(size_bound_info).point1 = vtx_point(polygon.nVertex - 1)
                            bound_info(size_bound_info).point2 = vtx_point(0)
                            bound_info(size_bound_info).id = count
                            count = count + 1
                            size_bound_info = size_bound_info + 1

                        End If


                    Next i
                Next k
            End If
        End Sub


        ''' <summary>
        ''' Uses the mean of the three extents. Example: extents 10, 20 and 30 give 20, so max 6.67,
        ''' min 0.5 and all other spacings 2. Only bound_info(0) is reset, the same way
        ''' ClearboundaryInfo3D does it, and size_bound_info is left untouched.
        ''' </summary>
        Private Sub SetDefaultboundaryInfo3D(ByVal problemMinMax() As Double, ByVal regionInfoList As ArrayList)

            Dim iTemp As Double
            iTemp = ((problemMinMax(1) - problemMinMax(0)) + (problemMinMax(3) - problemMinMax(2)) + (problemMinMax(5) - problemMinMax(4))) / 3.0

            max_spacing = iTemp / 3.0
            min_spacing = iTemp / 40.0
            spacing = iTemp / 10.0
            spacing_x = iTemp / 10.0
            spacing_y = iTemp / 10.0
            spacing_z = iTemp / 10.0
            use_entity = 0


            bound_info(0).region_id = 0
            bound_info(0).polygon_id = 0
            bound_info(0).layer_id = 0
            bound_info(0).bound_id = 0

            Dim theRegion As OneRegion
            Dim thePolygonList As ArrayList
            If regionInfoList Is Nothing OrElse regionInfoList.Count <= 0 Then
                bound_info(0).checked = False
                Exit Sub
            Else
                theRegion = regionInfoList(0)
                bound_info(0).region_name = theRegion.RegionName
            End If

            thePolygonList = theRegion.PolygonList

            If thePolygonList Is Nothing OrElse thePolygonList.Count <= 0 Then
                bound_info(0).checked = False
                Exit Sub
            Else
                bound_info(0).checked = True

            End If

        End Sub

        ''' <summary>
        ''' In 3D models only, copies one polygon edge's endpoints into bound_info(0). region_id and
        ''' polygon_id are used as 0-based list indices. bound_id values 0 and 1 select no edge;
        ''' from 2 on, bound_id-2 is the edge's starting vertex.
        ''' </summary>
        Public Sub SetPoint3D(ByVal objSYMENIAModel As Model.LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Dim theRegionID As Integer = bound_info(0).region_id
                Dim thePolygonID As Integer = bound_info(0).polygon_id
                Dim theBoundID As Integer = bound_info(0).bound_id

                If theBoundID = 0 OrElse theBoundID = 1 Then
                    Exit Sub
                End If

                ' Example with 4 vertices: bound_id 2 gives edge v0-v1, 4 gives v2-v3, 5 gives the
                ' closing edge v3-v0, and 6 or more leaves the points unchanged.
                theBoundID = theBoundID - 2

                Dim regionInfoList As ArrayList = objSYMENIAModel.svFEModelDataSource.RegionInfoList

                ' An out-of-range region or polygon index, or a polygon with two vertices or
                ' fewer, exits and leaves bound_info(0) as it was.
                If theRegionID < 0 OrElse theRegionID >= regionInfoList.Count Then
                    Exit Sub
                End If

                Dim thePolygonList As ArrayList = DirectCast(regionInfoList(theRegionID), OneRegion).PolygonList

                If thePolygonID < 0 OrElse thePolygonID >= thePolygonList.Count Then
                    Exit Sub
                End If

                Dim thePolygon As OneRegionPolygon = thePolygonList(thePolygonID)

                If thePolygon.nVertex <= 2 Then
                    Exit Sub
                End If
                Dim vtx_point() As OneRegionPoint = thePolygon.pVertex

                If theBoundID < 0 Then
                    Exit Sub
                ElseIf theBoundID < thePolygon.nVertex - 1 Then
                    bound_info(0).point1 = vtx_point(theBoundID)
                    bound_info(0).point2 = vtx_point(theBoundID + 1)

                ElseIf theBoundID = thePolygon.nVertex - 1 Then
                    bound_info(0).point1 = vtx_point(theBoundID)
                    bound_info(0).point2 = vtx_point(0)

                End If
            End If

        End Sub


        ''' <summary>
        ''' bounds holds min/max pairs for x, y and z, and each range is widened to at least 1.0.
        ''' The current window is set to the full range, the minimum spacing is a hundredth of the
        ''' range, the maximum spacing is the whole range, and the active spacing starts at the
        ''' minimum. Example: x from 5 to 5.2 becomes 5 to 6, giving minimum spacing 0.01 and
        ''' maximum 1.
        ''' </summary>
        Public Sub SetDefaultGridInfo(ByVal bounds() As Double)

            x_min = bounds(0)
            x_max = bounds(1)
            If x_max < x_min + 1.0 Then
                x_max = x_min + 1.0
            End If
            cur_min_x = x_min
            cur_max_x = x_max
            y_min = bounds(2)
            y_max = bounds(3)
            If y_max < y_min + 1.0 Then
                y_max = y_min + 1.0
            End If
            cur_min_y = y_min
            cur_max_y = y_max

            z_min = bounds(4)
            z_max = bounds(5)
            If z_max < z_min + 1.0 Then
                z_max = z_min + 1.0
            End If
            cur_min_z = z_min
            cur_max_z = z_max
            x_min_spacing = (x_max - x_min) / 100.0
            y_min_spacing = (y_max - y_min) / 100.0
            z_min_spacing = (z_max - z_min) / 100.0
            x_max_spacing = x_max - x_min
            y_max_spacing = y_max - y_min
            z_max_spacing = z_max - z_min
            spacing_x = x_min_spacing
            spacing_y = y_min_spacing
            spacing_z = z_min_spacing
            use_entity = 0

        End Sub

#Region " Add Point by and show the current highlighted one (new boundary element node)"
        ''' <summary>
        ''' Appends a path only; VarInfoList is not extended, whereas AddLine does both.
        ''' </summary>
        Public Sub AddOneParticlePath(ByVal arrLine As PARTICLE_PATH())
            ParticlePathLayerInfoList.Add(arrLine)

        End Sub
        Public Sub AddLine(ByVal arrLine As PARTICLE_PATH(), ByVal u_index As Integer, v_index As Integer, w_index As Integer)
            Dim aLineParticleVar As PARTICLE_VAR
            aLineParticleVar.u_index = u_index
            aLineParticleVar.v_index = v_index
            aLineParticleVar.w_index = w_index
            AddOneParticlePath(arrLine)
            VarInfoList.Add(aLineParticleVar)
        End Sub


        ''' <summary>
        ''' Removes only the path; the matching VarInfoList and seed entries stay. An index at or
        ''' past the end is ignored.
        ''' </summary>
        Public Sub DeleteOneParticlePath(ByVal theIndex As Integer)
            If ParticlePathLayerInfoList.Count > theIndex Then
                ParticlePathLayerInfoList.RemoveAt(theIndex)
            End If
        End Sub

        Public Sub AddOneParticle(ByVal aParticle As SVCommon.Geometry.SIMPLE_3D_POINT_D)
            particleList.Add(aParticle)
        End Sub

        ''' <summary>
        ''' Removes the same index from seeds, paths and variable entries, each only when that list
        ''' is long enough, so the parallel lists stay aligned.
        ''' </summary>
        Public Sub DeleteOneParticle(ByVal theIndex As Integer)
            If particleList.Count > theIndex Then
                particleList.RemoveAt(theIndex)
            End If
            If ParticlePathLayerInfoList.Count > theIndex Then
                ParticlePathLayerInfoList.RemoveAt(theIndex)
            End If
            If VarInfoList.Count > theIndex Then
                VarInfoList.RemoveAt(theIndex)
            End If
        End Sub
        ''' <summary>
        ''' Empties the three per-particle lists; the boundary, grid and display settings are kept.
        ''' </summary>
        Public Sub clear()
            ParticlePathLayerInfoList.Clear()
            particleList.Clear()
            VarInfoList.Clear()

        End Sub

        ''' <summary>
        ''' Hands the copy to the shared CloneObject utility and casts the result back to this type.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone

            Dim cloneSet As LayerParticleTrackingSettings = SYMENIAUtilities.Miscelllaneous.CloneObject(Me)
            Return cloneSet
        End Function

        ''' <summary>
        ''' There is something to draw when at least one path exists or use_entity is above zero.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean
            If ParticlePathLayerInfoList.Count >= 1 OrElse use_entity > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' The getter returns the internal list itself, so changes made through it alter these
        ''' settings; the setter replaces the list.
        ''' </summary>
        <XmlArray("Particle_Coord_List"), XmlArrayItem("ParticleCoord", GetType(SVCommon.Geometry.SIMPLE_3D_POINT_D))>
        Public Property ParticleCoordLayerInfoList() As List(Of SVCommon.Geometry.SIMPLE_3D_POINT_D)
            Get
                Return particleList
            End Get
            Set(ByVal value As List(Of SVCommon.Geometry.SIMPLE_3D_POINT_D))
                particleList = value
            End Set
        End Property

        Public Property UIndex() As Integer
            Get
                Return varU
            End Get
            Set(ByVal value As Integer)
                varU = value
            End Set
        End Property

        Public Property VIndex() As Integer
            Get
                Return varV
            End Get
            Set(ByVal value As Integer)
                varV = value
            End Set
        End Property

        Public Property WIndex() As Integer
            Get
                Return varW
            End Get
            Set(ByVal value As Integer)
                varW = value
            End Set
        End Property

        Public Property LineStroke() As LINE_STROKE
            Get
                Return _LineStroke
            End Get
            Set(ByVal Value As LINE_STROKE)
                _LineStroke = Value
            End Set
        End Property


        ''' <summary>
        ''' These three flags are public read/write properties over private fields, which is how
        ''' XmlSerializer persists them.
        ''' </summary>
        Public Property ShowPath() As Boolean
            Get
                Return blnShowPath
            End Get
            Set(ByVal value As Boolean)
                blnShowPath = value
            End Set
        End Property

        Public Property ShowArrow() As Boolean
            Get
                Return blnShowArrows
            End Get
            Set(ByVal value As Boolean)
                blnShowArrows = value
            End Set
        End Property

        Public Property ShowEndPoint() As Boolean
            Get
                Return blnShowEndPoints
            End Get
            Set(ByVal value As Boolean)
                blnShowEndPoints = value
            End Set
        End Property


#End Region


        ''' <summary>
        ''' Same default that Initialize restores.
        ''' </summary>
        Public arrowHead As ARROWHEAD = New ARROWHEAD(New OBJECTSIZE(OBJECTSCALING.PERCENTAGE, DEFAULT_ARROWHEAD_SIZE), DEFAULT_ARROWHEAD_WIDTH, DEFAULT_ARROWHEAD_CENTER, DEFAULT_ARROWHEAD_3D, DEFAULT_ARROWHEAD_DOUBLEHEADED)
        Public numArrowHeads As Integer = -1
        ' Particle Tracing : Grid (cross-sections by X, Y or Z planes)
        <XmlIgnore()> Public use_entity As Integer = 0
        ''' <summary>
        ''' The XmlIgnore fields here are not written to XML. Initialize, SetDefaultboundaryInfo and
        ''' SetDefaultGridInfo recompute the boundary and spacing ones.
        ''' </summary>
        <XmlIgnore()> Public grid_loc As SVSFEModels.GeneralDEF.GRID_LOCATION = SVSFEModels.GeneralDEF.GRID_LOCATION.CENTRAL
        <XmlIgnore()> Public x_min, x_max, y_min, y_max, z_min, z_max As Double
        <XmlIgnore()> Public cur_min_x, cur_max_x, cur_min_y, cur_max_y, cur_min_z, cur_max_z As Double
        <XmlIgnore()> Public x_min_spacing, x_max_spacing, y_min_spacing, y_max_spacing, z_min_spacing, z_max_spacing As Double
        <XmlIgnore()> Public spacing_x, spacing_y, spacing_z As Double
        <XmlIgnore()> Public min_spacing, max_spacing, spacing As Double
        ''' <summary>
        ''' Declared with upper bound 100 (101 slots). SetDefaultboundaryInfo2D grows it, while 3D
        ''' mode uses only slot 0.
        ''' </summary>
        <XmlIgnore()> Public bound_info(100) As SVSFEModels.GeneralDEF.BOUNDARY_SEGMENT
        ''' <summary>
        ''' Number of valid entries in bound_info; every lookup loop stops here.
        ''' </summary>
        <XmlIgnore()> Public size_bound_info As Integer = 0
        <XmlIgnore()> Public bound_info_region As String = ""
        <XmlIgnore()> Public bound_info_segment As Integer = -1
        Public Const Default_ribbon_width As Double = 0.0 ''here we define 0.0 as invlid width to check whether use velocity arrow or not

        Private _ribbon_width As Double = Default_ribbon_width  ''use virtual members, for validate use
        ''' <summary>
        ''' The setter stores the value, then falls back to Default_ribbon_width when
        ''' Is_ribbon_widthValid rejects it. Example: -2 or NaN become 0.0, while 0.5 is kept.
        ''' </summary>
        Public Property ribbon_width() As Double
            Get
                Return _ribbon_width
            End Get
            Set(ByVal Value As Double)
                _ribbon_width = Value

                If (Not Is_ribbon_widthValid()) Then
                    _ribbon_width = Default_ribbon_width
                End If
            End Set
        End Property
        Public Function Is_ribbon_widthValid() As Boolean

            ' Zero and positive values, including infinity, pass; negatives and NaN fail.
            Return (_ribbon_width >= 0) AndAlso (Not Double.IsNaN(_ribbon_width))

        End Function

        Public particleTrackingPointLimit As Integer = 5000
        Public forceTimeLimit As Boolean = False
        Public timeLimit As Double = 10

    End Class

End Namespace
