' Builds and holds a vertical strip: an ordered run of Elevationd points along a closed 2D region
' outline, each carrying one elevation slot per surface. CalculateRegionSurfaceIntersections
' drives the work. It indexes mesh edges in quadtrees, then walks each region edge.
' AddIntersectionPoints inserts the crossings of that edge with mesh edges and with data-grid X/Y
' lines. Finally each point's elevations are filled from the surfaces. The shadowed list mutators
' and the _notSaved flag, together with each element's own state, feed NeedsSaving and
' MarkAsSaved.
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports System.Xml.Serialization

Namespace CalroTec.Geometry

<Serializable()>
<XmlRoot("VerticalStrip")>
Public Class VerticalStripd
    Inherits List(Of Elevationd)
    Implements ICloneable

#Region "Constructors"

    ''' <summary>
    ''' Starts True, so a new, copied or cloned strip reports NeedsSaving until MarkAsSaved is
    ''' called.
    ''' </summary>
    Private _notSaved As Boolean = True


    Sub New()
    End Sub

    Sub New(ByVal c As VerticalStripd)
        ' MemberCopy deep-copies the source's elements, so the new strip shares no Elevationd
        ' instances with it.
        MemberCopy(c)
    End Sub

    Sub New(ByVal region As Polygon2d, ByVal surfaces As GriddCollection)
        ' An empty region or surface collection leaves the strip empty rather than throwing.
        If region.Count = 0 OrElse surfaces.Count = 0 Then
            Exit Sub
        End If

        CalculateRegionSurfaceIntersections(region, surfaces)
    End Sub

#End Region


#Region "Properties"

    <XmlIgnore()>
    Default Overloads ReadOnly Property Point(ByVal p As Integer) As Vector2d
        Get
            ' Only the upper bound is checked here; a negative p falls through to the list
            ' indexer, which raises its own out-of-range exception.
            If p >= Count Then
                Throw New IndexOutOfRangeException("No point data to read!")
            End If
            Return New Vector2d(Item(p).Point)
        End Get
    End Property

    <XmlIgnore()>
    Default Overloads ReadOnly Property Point(ByVal p As Integer, ByVal e As Integer) As Vector3d
        Get
            If p >= Count Then
                Throw New IndexOutOfRangeException("No point data to read!")
            End If
            ' Gives the 3D point for surface index e at point p, built from that point's stored
            ' elevation for e.
            Return New Vector3d(Item(p).Point(e))
        End Get
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Polygon() As Polygon2d
        Get
            Dim res As New Polygon2d
            For Each pp As Elevationd In Me
                res.Add(New Vector2d(pp.X, pp.Y))
            Next
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Elevations that were never resolved stay NaN and pass straight into the returned polygon.
    ''' </summary>
    Public ReadOnly Property Polygon(ByVal item As Integer) As Polygon3d
        Get
            Dim res As New Polygon3d
            For Each pp As Elevationd In Me
                res.Add(New Vector3d(pp.X, pp.Y, pp.E(item)))
            Next
            Return res
        End Get
    End Property

#End Region


#Region "Public methods"

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New VerticalStripd(Me)
    End Function
    ''' <summary>
    ''' These members are declared Overloads, so they shadow List rather than override it; edits
    ''' made through a List(Of Elevationd) reference bypass _notSaved.
    ''' </summary>
    Public Overloads Sub Add(item As Elevationd)
        MyBase.Add(item)
        _notSaved = True
    End Sub
    Public Overloads Sub Insert(index As Integer, item As Elevationd)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Function Remove(item As Elevationd) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    Public Overloads Sub RemoveAt(index As Integer)
        _notSaved = True
        MyBase.RemoveAt(index)
    End Sub
    Public Overloads Property Item(index As Integer) As Elevationd
        Get
            Return MyBase.Item(index)
        End Get
        Set(value As Elevationd)
            MyBase.Item(index) = value
            _notSaved = True
        End Set
    End Property
    Public Overloads Sub Reverse()
        MyBase.Reverse()
        _notSaved = True
    End Sub
    Public Overloads Sub Reverse(index As Integer, count As Integer)
        MyBase.Reverse(index, count)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort()
        MyBase.Sort()
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(comparer As System.Collections.Generic.IComparer(Of Elevationd))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(index As Integer, count As Integer, comparer As System.Collections.Generic.IComparer(Of Elevationd))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(comparison As System.Comparison(Of Elevationd))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Round and Range leave _notSaved untouched; NeedsSaving only sees these edits if each element
    ''' tracks them itself.
    ''' </summary>
    Public Sub Round(ByVal decimalPlaces As Integer)
        For Each pp As Elevationd In Me
            pp.Round(decimalPlaces)
        Next
    End Sub

    Public Sub Range(ByVal minimum As Double, ByVal maximum As Double)
        For Each pp As Elevationd In Me
            pp.Range(minimum, maximum)
        Next
    End Sub

    Public Sub CalculateRegionSurfaceIntersections(ByVal region As Polygon2d, ByVal surfaces As GriddCollection)
        ' Clear is not shadowed, so clearing alone does not set _notSaved; the later Add calls do.
        MyBase.Clear()

        'Create the surface quadtrees 
        Dim qts As New List(Of LooseQuadtree(Of Polygon3d))
        For Each s As Gridd In surfaces
            If s.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH AndAlso s.MeshIndexes IsNot Nothing Then

                ' GetLineSegmentsFromNodeIndexes fills both lists with consecutive node-index
                ' pairs, and each pair is one 2-point edge.
                Dim mline_indexes As New List(Of Integer)(s.MeshIndexes.Count \ 2 + 1)
                Dim pline_indexes As New List(Of Integer)(s.MeshIndexes.Count)
                Dim o As New RemoveDuplicateLineSegments()
                o.GetLineSegmentsFromNodeIndexes(s.MeshIndexes, mline_indexes, pline_indexes)

                ' The quadtree covers the 2D bounding box of all mesh nodes, so any stored edge
                ' can be found by an edge-box query.
                Dim qt As New LooseQuadtree(Of Polygon3d)(10, New BoundingBox3d(s.MeshNodes).ToBoundingBox2d())
                ' Indexes are read in pairs; a trailing unpaired index is skipped by the i + 1
                ' check.
                For i As Integer = 0 To mline_indexes.Count - 1 Step 2
                    If i + 1 < mline_indexes.Count Then
                        Dim line As New Polygon3d
                        line.Add(s.MeshNodes(mline_indexes(i)))
                        line.Add(s.MeshNodes(mline_indexes(i + 1)))
                        qt.Insert(line, New BoundingBox2d(line.ToPolygon2d))
                    End If
                Next
                For i As Integer = 0 To pline_indexes.Count - 1 Step 2
                    If i + 1 < pline_indexes.Count Then
                        Dim line As New Polygon3d
                        line.Add(s.MeshNodes(pline_indexes(i)))
                        line.Add(s.MeshNodes(pline_indexes(i + 1)))
                        qt.Insert(line, New BoundingBox2d(line.ToPolygon2d))
                    End If
                Next



                qts.Add(qt)
            Else
                ' Non-mesh surfaces get a Nothing entry so qts stays the same length as surfaces.
                qts.Add(Nothing)
            End If
        Next


        'Calculate the intersections of the vertical strip with the region and mesh lines
        For i As Integer = 0 To region.Count - 1
            ' Region vertices start with NaN for every surface; real values come only from
            ' SetElevations at the end.
            Dim pp As New Elevationd(region(i), surfaces.Count)
            pp.IsRegionPoint = True
            pp.RegionPointID = i
            For j As Integer = 0 To surfaces.Count - 1
                pp.E(j) = Double.NaN
            Next
            Add(pp)
            ' Edge i runs to (i + 1) Mod Count, so the last vertex connects back to vertex 0 and
            ' the outline is closed.
            AddIntersectionPoints(surfaces, qts, region, i, (i + 1) Mod region.Count)
        Next


        'Close out the strip
        Dim b0 As New Elevationd(region(0), surfaces.Count)
        b0.IsRegionPoint = True
        b0.RegionPointID = 0
        For i As Integer = 0 To surfaces.Count - 1
            b0.E(i) = Double.NaN
        Next
        Add(b0)

        'Build the quadtrees of the mesh grids
        Dim quadtrees As New List(Of LooseQuadtree(Of Polygon3d))
        For Each g As Gridd In surfaces
            If g.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH Then
                ' This is a second, separate set of quadtrees built from the mesh nodes and
                ' indexes, used only for elevation lookup and not for edge intersection.
                quadtrees.Add(Miscellaneous.BuildQuadTree(g.MeshNodes, g.MeshIndexes, 10, False))
            Else
                quadtrees.Add(Nothing)
            End If
        Next

        'Set the grid values on the vertical strip
        For Each e As Elevationd In Me
            e.SetElevations(surfaces, quadtrees)
        Next

    End Sub

    Private Sub AddIntersectionPoints(ByVal surfaces As GriddCollection, ByVal qts As List(Of LooseQuadtree(Of Polygon3d)), ByVal region As Polygon2d, ByVal regionI0 As Integer, ByVal regionI1 As Integer)
        Dim p0 As Vector2d = region(regionI0)
        Dim p1 As Vector2d = region(regionI1)
        Dim valuesX As New List(Of Double)
        Dim valuesY As New List(Of Double)
        Dim intersectionPoints As New Polygon3d

        'Create list of intersection lines
        For Each g As Gridd In surfaces
            ' Only data grids with both dimensions non-empty contribute grid-line coordinates;
            ' duplicate X or Y values across grids are merged.
            If g.NX > 0 AndAlso g.NY > 0 AndAlso g.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                For Each val As Double In g.X
                    If Not valuesX.Contains(val) Then
                        valuesX.Add(val)
                    End If
                Next
                For Each val As Double In g.Y
                    If Not valuesY.Contains(val) Then
                        valuesY.Add(val)
                    End If
                Next
            ElseIf g.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH AndAlso qts(g.ID) IsNot Nothing Then
                'Find all line intersections with the current region line
                Dim intr_boundingBox As New BoundingBox2d(p0)
                intr_boundingBox.Combine(p1)
                For Each line As Polygon3d In qts(g.ID).GetBoundingBoxIntersection(intr_boundingBox)
                    If line.Count > 1 Then
                        Dim p00 As Vector3d = line(0)
                        Dim p01 As Vector3d = line(1)
                        Dim intr As Vector2d = Miscellaneous.LineSegmentLineSegment2DIntersection(p0, p1, p00.ToVector2d, p01.ToVector2d)
                        ' A crossing already recorded, for example where two mesh edges share a
                        ' node on this edge, is added only once.
                        If intr IsNot Nothing AndAlso Not intersectionPoints.Contains(intr.X, intr.Y) Then
                            ' Crossings at either endpoint are dropped because the region vertex
                            ' itself is already in the strip.
                            If Not p0.EquivalentTo(intr.X, intr.Y, 3) AndAlso Not p1.EquivalentTo(intr.X, intr.Y, 3) Then
                                Dim z As Double = Double.NaN
                                ' Z is interpolated linearly along the mesh edge using X, or Y
                                ' when the edge is vertical in plan. For example, p00=(0,0,10),
                                ' p01=(4,0,20) and intr.X=1 give z = 10 + 10*1/4 = 12.5. A
                                ' zero-length edge leaves z as NaN.
                                If p01.X <> p00.X Then
                                    z = p00.Z + (p01.Z - p00.Z) * (intr.X - p00.X) / (p01.X - p00.X)
                                ElseIf p01.Y <> p00.Y Then
                                    z = p00.Z + (p01.Z - p00.Z) * (intr.Y - p00.Y) / (p01.Y - p00.Y)
                                End If
                                intersectionPoints.Add(New Vector3d(intr.X, intr.Y, z))
                                ' The ID tags the crossing with the surface that produced it, so
                                ' only that surface's elevation gets the interpolated Z.
                                intersectionPoints(intersectionPoints.Count - 1).ID = g.ID
                            End If
                        End If
                    End If
                Next
            End If
        Next


        AddIntersectedPointsWithGridXLines(valuesX, intersectionPoints, p0, p1)
        AddIntersectedPointsWithGridYLines(valuesY, intersectionPoints, p0, p1)
        ' Sorting by distance from p0 puts the inserted points in order along the edge, between
        ' this vertex and the next one added.
        intersectionPoints.SortByDistanceTo(p0)

        'Add the intersection points
        For Each v As Vector3d In intersectionPoints
            Me.Add(New Elevationd(v.ToVector2d, surfaces.Count))
            For i As Integer = 0 To surfaces.Count - 1
                ' A point's Z goes only into the slot whose index equals the point's ID; every
                ' other slot is NaN until SetElevations runs.
                If i = v.ID Then
                    MyBase.Item(Count - 1).E(i) = v.Z
                Else
                    MyBase.Item(Count - 1).E(i) = Double.NaN
                End If
            Next
        Next

    End Sub

    Private Sub AddIntersectedPointsWithGridXLines(ByVal valueX As List(Of Double), intersectionPoints As Polygon3d, ByVal p0 As Vector2d, ByVal p1 As Vector2d)
        For Each val As Double In valueX
            ' Strict comparisons exclude grid lines through either endpoint. With p0=(0,0),
            ' p1=(10,5) and grid X values 0, 5, 10, only 5 is used, giving Y=2.5.
            If (val > p0.X AndAlso val < p1.X) OrElse (val > p1.X AndAlso val < p0.X) Then
                ' A grid line is skipped if some existing point already has that X, whether from a
                ' mesh crossing or an earlier grid.
                If Not intersectionPoints.ContainsX(val) Then
                    Dim v As New Vector3d(val, 0.0, Double.NaN)
                    ' GetYIntersection writes the Y on the edge at this X into v.Y, and the point
                    ' is kept only when it reports success.
                    If p0.GetYIntersection(val, p1, v.Y) Then
                        intersectionPoints.Add(v)
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub AddIntersectedPointsWithGridYLines(ByVal valueY As List(Of Double), intersectionPoints As Polygon3d, ByVal p0 As Vector2d, ByVal p1 As Vector2d)
        For Each val As Double In valueY
            ' This mirrors the X-line case: strict bounds exclude endpoints, and GetXIntersection
            ' supplies the X on the edge at this Y.
            If (val > p0.Y AndAlso val < p1.Y) OrElse (val > p1.Y AndAlso val < p0.Y) Then
                If Not intersectionPoints.ContainsY(val) Then
                    Dim v As New Vector3d(0.0, val, Double.NaN)
                    If p0.GetXIntersection(val, p1, v.X) Then
                        intersectionPoints.Add(v)
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "Input-Output"

    ''' <summary>
    ''' The strip is dirty if any element is dirty or if its own list was changed through the
    ''' shadowed mutators.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each i As Elevationd In Me
            If i.NeedsSaving() Then Return True
        Next
        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        For Each i As Elevationd In Me
            i.MarkAsSaved()
        Next
        _notSaved = False
    End Sub

    Public Overridable Sub MemberCopy(obj As Object)
        If Not ReferenceEquals(Me, obj) Then
            ' Any object that is not a VerticalStripd throws InvalidCastException here; copying
            ' onto itself does nothing.
            Dim c As VerticalStripd = DirectCast(obj, VerticalStripd)
            Me.Clear()
            For Each el As Elevationd In c
                Add(New Elevationd(el))
            Next
        End If
    End Sub

#End Region

    Public Sub Validate()
        ' IDs are reassigned as 0, 1, 2… in the current list order, so call Validate again after
        ' inserting, removing, sorting or reversing.
        Dim counter = 0
        For Each e As Elevationd In Me
            e.ID = counter
            counter += 1
        Next

        For Each e As Elevationd In Me
            e.Validate()
        Next
    End Sub

End Class
End Namespace
