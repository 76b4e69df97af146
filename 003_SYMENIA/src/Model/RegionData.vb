' Holds one region's polygon data, layer colors and sidewalls, and derives from them a
' triangulated surface with elevations at each vertex. ExtractPolygons splits the vertex list of
' the first polygon into an outer ring and hole rings. GetTriangles triangulates the grid nodes
' inside the region against those rings, and GetTriangleElevations samples each surface at every
' triangle vertex. The uppercase flags record which steps have run, so each step runs its
' predecessor on demand. Nothing resets those flags when Polygons changes, so a caller that edits
' the geometry must clear them itself.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SVSFEModels

Namespace Model
Public Class RegionData
    ' Contains information required for concise communication between server and client
    Public Polygons As New List(Of Geometry.Polygon2d)
    Public LayerColors As New List(Of Drawing.Color) ' colors for each layer
    Public LayerColorName As New List(Of SOIL_COLOR)
    Public LayerIsLimited As New List(Of Boolean)
    Public Sidewalls As New List(Of SVCommon.Geometry.VerticalStripd)
    Public Triangles As New Geometry.Polygon2d
    Public TRIANGLED As Boolean = False
    Public Elevations As New List(Of List(Of Double))
    Public ELEVATIONSFOUND As Boolean = False
    Public mainPolygon As New Geometry.Polygon2d
    Public POLYGONS_EXTRACTED As Boolean = False
    Public holes As New List(Of Geometry.Polygon2d)


    Public Sub New()
    End Sub
    Public Sub New(ByVal r As RegionData)
        MemberCopy(r)
    End Sub
    ''' <summary>
    ''' Copies only the input lists; triangles, elevations, rings and the three flags keep their
    ''' current values on this instance, so a copy made through the constructor starts with no
    ''' derived data.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object) 'Supports Cloneable
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim cp As RegionData = CType(obj, RegionData)
            Polygons.Clear()
            For Each p As Geometry.Polygon2d In cp.Polygons
                ' Each polygon and sidewall is copied through its copy constructor, while colors,
                ' color names and limit flags are added as values.
                Polygons.Add(New Geometry.Polygon2d(p))
            Next

            LayerColors.Clear()
            For Each c As Color In cp.LayerColors
                LayerColors.Add(c)
            Next
            LayerColorName.Clear()
            For Each c As SOIL_COLOR In cp.LayerColorName
                LayerColorName.Add(c)
            Next
            LayerIsLimited.Clear()
            For Each b As Boolean In cp.LayerIsLimited
                LayerIsLimited.Add(b)
            Next

            Sidewalls.Clear()
            For Each s As Geometry.VerticalStripd In cp.Sidewalls
                Sidewalls.Add(New Geometry.VerticalStripd(s))
            Next
        End If
    End Sub
    ''' <summary>
    ''' Evaluate all the grids, and then in the region, get the triangles and assign them z values directly
    ''' </summary>
    ''' <param name="surfaces"></param>
    Public Sub GetTriangles(ByVal surfaces As Geometry.GriddCollection)
        'Prepare polygon
        Dim count As Integer = 0
        If Not POLYGONS_EXTRACTED Then
            ExtractPolygons()
        End If
        Dim ext As New Geometry.Polygon2d(mainPolygon)
        Dim points_for_tr As New Geometry.Polygon2d
        ' Every grid node of every surface that lies inside the first polygon becomes a
        ' triangulation point, so a node shared by several surfaces is added once per surface.
        ' Polygons must hold at least one polygon, or Item(0) raises ArgumentOutOfRangeException.
        For Each surface As Geometry.Gridd In surfaces
            For Each x As Double In surface.X
                For Each y As Double In surface.Y
                    If Polygons.Item(0).PointInsidePolygon(x, y) Then
                        points_for_tr.Add(New Geometry.Vector2d(x, y))
                        count += 1
                    End If
                Next
            Next
        Next

        Try
            Dim tr As New Triangulation.TriangleInterfacer(points_for_tr, Triangulation.TriangulationMode.Polygon)
            ' The extracted outer ring and holes constrain the triangulation to the region's
            ' shape.
            tr.SetBoundary2D(ext)
            tr.MakeIndexedMesh = False
            For Each p As Geometry.Polygon2d In holes
                tr.AddHole2D(p)
            Next
            tr.Triangulate()
            If Triangles.Count > 0 Then
                Triangles.Clear()
            Else
                Triangles = New Geometry.Polygon2d
            End If
            ' The result is a flat vertex list rather than an indexed mesh. GetTriangleElevations
            ' pairs each of these vertices with one list of elevations.
            Triangles = tr.GetNonIndexedMesh2D()
        Catch ex As Exception
            ' Triangulation errors are only written to the console.
            Console.WriteLine(ex.Message + ":\n" + ex.StackTrace)
        End Try
        TRIANGLED = True
    End Sub
    Public Sub GetTriangleElevations(surfaces As Geometry.GriddCollection)
        If Not TRIANGLED Then
            GetTriangles(surfaces)
        End If
        ' Elevations gets one inner list per vertex of Triangles, with one value per CONSTANT or
        ' DATA surface in surface order. Surfaces with any other option add nothing, so inner
        ' lists can be shorter than the surface count.
        Elevations = New List(Of List(Of Double))
        For i As Integer = 0 To Triangles.Count - 1
            Dim ts As New List(Of Double)
            For j As Integer = 0 To surfaces.Count - 1
                If surfaces.Item(j).SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                    ts.Add(surfaces.Item(j).SurfaceConstant)
                ElseIf surfaces.Item(j).SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                    ' Exact equality with a grid coordinate selects the stored Z. A vertex off the
                    ' grid lines, such as one on the region boundary, is bilinearly interpolated
                    ' instead.
                    Dim indexX As Integer = Array.IndexOf(surfaces.Item(j).X, Triangles.Item(i).X)
                    Dim indexY As Integer = Array.IndexOf(surfaces.Item(j).Y, Triangles.Item(i).Y)

                    'If we are here, then this is  a numbers issues
                    Dim z As Double
                    If indexX = -1 OrElse indexY = -1 Then
                        z = surfaces.Item(j).BiLinearInterpolate(Triangles.Item(i).X, Triangles.Item(i).Y)
                    Else
                        z = surfaces.Item(j).Z(indexX, indexY)
                    End If
                    ' A NaN is replaced by the previous surface's value in this list, or by 0 when
                    ' it comes first. For example, a constant 5 followed by a data surface giving
                    ' NaN yields [5, 5].
                    If Double.IsNaN(z) Then
                        If ts.Count = 0 Then
                            ts.Add(0)
                        Else
                            ts.Add(ts.Item(ts.Count - 1))
                        End If
                    Else
                        ts.Add(z)
                    End If
                Else
                    'Do nothing : no top elevation is available
                End If
            Next
            Elevations.Add(ts)
        Next
        ELEVATIONSFOUND = True
    End Sub
    ''' <summary>
    ''' A vertex of the first polygon that appears again later opens a hole closed by that repeat;
    ''' vertices that never repeat form the outer ring. For A B C H1 H2 H3 H1 D, the outer ring is A
    ''' B C D and the hole is H1 H2 H3. The outer ring must therefore not repeat its own first
    ''' vertex, or the vertices up to that repeat are read as a hole.
    ''' </summary>
    Public Sub ExtractPolygons()
        If mainPolygon.Count > 0 Then
            mainPolygon.Clear()
        Else
            mainPolygon = New Geometry.Polygon2d
        End If
        If holes.Count > 0 Then
            holes.Clear()
        Else
            holes = New List(Of Geometry.Polygon2d)
        End If
        Dim n0 As New Geometry.Vector2d
        Dim hole As New Geometry.Polygon2d
        Dim index As Integer
        For i As Integer = 0 To Polygons.Item(0).Count - 1
            index = Polygons.Item(0).IndexOf(Polygons.Item(0).Item(i), i + 1)
            If index = -1 Then
                ' Skips repeated vertices so the outer ring holds each point once.
                If Not mainPolygon.Contains(Polygons.Item(0).Item(i)) Then
                    mainPolygon.Add(Polygons.Item(0).Item(i))
                End If
            Else
                ' After a hole, scanning resumes at the vertex after the closing repeat.
                hole = GetHole(i, index)
                holes.Add(hole)
                hole = New Geometry.Polygon2d

                'Jump to the next
                i = index
            End If
        Next
        POLYGONS_EXTRACTED = True
    End Sub
    ''' <summary>
    ''' Returns the ring from startIndex up to, but excluding, its closing repeat at endIndex. A
    ''' vertex repeated again inside that span opens a nested ring. That ring is built by recursion
    ''' and added to holes before the enclosing ring, which the caller adds, and its vertices are
    ''' left out of the returned ring.
    ''' </summary>
    Public Function GetHole(startIndex As Integer, endIndex As Integer) As Geometry.Polygon2d
        Dim hole As New Geometry.Polygon2d
        Dim differentHole As New Geometry.Polygon2d
        hole.Add(Polygons.Item(0).Item(startIndex))

        Dim index As Integer

        For i As Integer = startIndex + 1 To endIndex - 1
            index = Polygons.Item(0).IndexOf(Polygons.Item(0).Item(i), i + 1)
            If index = -1 Then
                hole.Add(Polygons.Item(0).Item(i))
            Else
                differentHole = GetHole(i, index)
                holes.Add(differentHole)
                differentHole = New Geometry.Polygon2d

                'Jump to the next
                i = index
            End If
        Next

        Return hole
    End Function
End Class
End Namespace
