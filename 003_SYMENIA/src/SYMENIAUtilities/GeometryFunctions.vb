Imports LZ4




Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAUtilities

  Partial Public Class Geometry


#Region "Enums"

    Public Enum POINTS_DIRECTION

      NULL
      CW
      CCW

    End Enum

    Public Enum POLYGON_TYPE

      NULL
      CONVEX
      CONCAVE

    End Enum

    Public Enum VERTEX_TYPE

      ERROR_POINT
      CONVEX_POINT
      CONCAVE_POINT

    End Enum

#End Region

#Region " SURFACE ILLUMINATION: Point In Polygon Transformation Algorithm (X. Toto, 2004)"

    ' Transfomation Algorithm (X. Toto, 2004)
    Public Class MyLine
      Private point1 As SIMPLE_3D_POINT_F
      Private point2 As SIMPLE_3D_POINT_F
      Public slope As Single
      Public slopeUndefined As Boolean
      ''' <summary>
      ''' A vertical segment (equal X) leaves slope at its default of 0 and sets slopeUndefined, so
      ''' onLeft must test slopeUndefined before using slope.
      ''' </summary>
      Public Sub New(p1 As SIMPLE_3D_POINT_F, p2 As SIMPLE_3D_POINT_F)
        point1 = p1
        point2 = p2
        If (p1.X = p2.X) Then
          slopeUndefined = True
        Else
          slopeUndefined = False
          If (p2.Y = p1.Y) Then
            slope = 0.0
          Else
            slope = CSng((p2.Y - p1.Y) / (p2.X - p1.X))
          End If
        End If
      End Sub
      ''' <summary>
      ''' For a non-vertical line the result depends only on which side of the infinite line the
      ''' point lies, not on the order of p1 and p2: True means the side with greater Y. For a
      ''' vertical line True means smaller X.
      ''' </summary>
      Public Function onLeft(chkpt As SIMPLE_3D_POINT_F) As Boolean
        If slopeUndefined Then
          If chkpt.X < point1.X Then
            Return True
          Else
            ' A point exactly on a vertical line counts as left only when strictly between the
            ' endpoints in Y; at an endpoint or beyond one it is not left.
            If chkpt.X = point1.X Then
              If (chkpt.Y > point1.Y AndAlso chkpt.Y < point2.Y) OrElse (chkpt.Y > point2.Y AndAlso chkpt.Y < point1.Y) Then Return True
            End If
            Return False
          End If
        Else
          ' Xer is the X of the foot of the perpendicular from chkpt to the line, scaled by 10000.
          ' Example: slope 1, point1 (0,0), chkpt (0,1) gives (0 + 1 * (0 - 0 + 1)) / 2 * 10000 =
          ' 5000.
          Dim Xer As Single = CSng(((chkpt.X + slope * (slope * point1.X - point1.Y + chkpt.Y)) / (1 + slope * slope)) * 10000)
          ' Yer is the line's Y at the foot point, also scaled by 10000; only the horizontal case
          ' reads it.
          Dim Yer As Single = CSng(((slope * (Xer / 10000 - point1.X) + point1.Y)) * 10000)
          ' With slope 0 the foot lies straight below or above chkpt, so comparing Y alone decides
          ' the side. A point on the line returns False.
          If slope = 0.0 Then
            If chkpt.Y * 10000 > Yer Then
              Return True
            Else
              Return False
            End If
          Else
            ' For a rising line, a point above it projects to a larger X. In the example, 5000 > 0
            ' * 10000, so (0,1) is left of y = x.
            If slope > 0.0 Then
              If Xer > chkpt.X * 10000 Then
                Return True
              Else
                Return False
              End If
            Else
              ' For a falling line the comparison flips: a point above it projects to a smaller X.
              If chkpt.X * 10000 > Xer Then
                Return True
              Else
                Return False
              End If
            End If
          End If
        End If
      End Function
    End Class
    ' Transfomation Algorithm (X. Toto, 2004)
    Public Class MyLineD
      Private point1 As SIMPLE_3D_POINT_D
      Private point2 As SIMPLE_3D_POINT_D
      Public slope As Double
      Public slopeUndefined As Boolean
      ''' <summary>
      ''' Same rules as MyLine, kept in Double; the only difference is the missing narrowing to
      ''' Single.
      ''' </summary>
      Public Sub New(p1 As SIMPLE_3D_POINT_D, p2 As SIMPLE_3D_POINT_D)
        point1 = p1
        point2 = p2
        If (p1.X = p2.X) Then
          slopeUndefined = True
        Else
          slopeUndefined = False
          If (p2.Y = p1.Y) Then
            slope = 0.0
          Else
            slope = (p2.Y - p1.Y) / (p2.X - p1.X)
          End If
        End If
      End Sub
      Public Function onLeft(chkpt As SIMPLE_3D_POINT_D) As Boolean
        If slopeUndefined Then
          If chkpt.X < point1.X Then
            Return True
          Else
            If chkpt.X = point1.X Then
              If (chkpt.Y > point1.Y AndAlso chkpt.Y < point2.Y) OrElse (chkpt.Y > point2.Y AndAlso chkpt.Y < point1.Y) Then Return True
            End If
            Return False
          End If
        Else
          Dim Xer As Double = ((chkpt.X + slope * (slope * point1.X - point1.Y + chkpt.Y)) / (1 + slope * slope)) * 10000
          Dim Yer As Double = ((slope * (Xer / 10000 - point1.X) + point1.Y)) * 10000
          If slope = 0.0 Then
            If chkpt.Y * 10000 > Yer Then
              Return True
            Else
              Return False
            End If
          Else
            If slope > 0.0 Then
              If Xer > chkpt.X * 10000 Then
                Return True
              Else
                Return False
              End If
            Else
              If chkpt.X * 10000 > Xer Then
                Return True
              Else
                Return False
              End If
            End If
          End If
        End If
      End Function
    End Class

#End Region

#Region "Add Polygon in Mesh"

    ''' <summary>
    ''' Start (XS, YS, ZS) and end (XE, YE, ZE) coordinates of one segment, copied from two vectors.
    ''' </summary>
    Private Structure TWO_POINTS
      Public XS As Double
      Public YS As Double
      Public ZS As Double
      Public XE As Double
      Public YE As Double
      Public ZE As Double
      Public Sub New(v0 As SVCommon.Geometry.Vector3d,
                     v1 As SVCommon.Geometry.Vector3d)
        XS = v0.X
        YS = v0.Y
        ZS = v0.Z
        XE = v1.X
        YE = v1.Y
        ZE = v1.Z
      End Sub
    End Structure

    ''' <summary>
    ''' ADD SEGMENT PIECES TO MESH (HELPER FUNCTION ONLY) - SLOW VERSION
    ''' </summary>
    ''' <param name="points"></param>
    ''' <param name="segments"></param>
    ''' <param name="bbs"></param>
    ''' <param name="newSegmentStart"></param>
    ''' <param name="newSegmentEnd"></param>
    ''' <returns></returns>
    <Obsolete>
    Private Shared Function AddSegmentPiecesToMeshHelperSlowVersion(points As SVCommon.Geometry.Polygon3d,
                                                                    segments As List(Of Integer),
                                                                    bbs As List(Of BoundingBox2d),
                                                                    newSegmentStart As Vector3d,
                                                                    newSegmentEnd As Vector3d) As SVCommon.Geometry.Polygon3d

      ' - BOUNDING BOX FOR NEW LINE SEGMENT
      Dim newBB As New BoundingBox2d()
      newBB.Combine(newSegmentStart.X, newSegmentStart.Y)
      newBB.Combine(newSegmentEnd.X, newSegmentEnd.Y)

      ' segments holds mesh point indices in pairs, one pair per mesh segment; bbs(k) must be the
      ' 2D box of pair k, which is why the box index is u \ 2.
      For u As Integer = 0 To segments.Count - 1 Step 2

        ' A trailing unpaired index is ignored.
        If (u + 1) >= segments.Count Then Continue For

        Dim segStartIndex As Integer = u

        ' - MATCHING INDICES FOR THIS SPECIFIC BOUNDING BOX
        Dim bbIndex As Integer = segStartIndex \ 2

        ' - DETERMINE IF LINE SEGMENT IS WITHIN GLOBAL BOUNDING BOX AND LOCAL BOUNDING BOX
        If bbs(bbIndex).IntersectsBoundingBox(newBB) Then

          Dim s1 As Vector3d = points(segments(u))
          Dim s2 As Vector3d = points(segments(u + 1))

          Dim xIntersect As Double
          Dim yIntersect As Double
          Dim intersected As Boolean
          ' The 0.0044 value is the tolerance passed to the intersection test. A split happens
          ' only when the call returns True and reports intersected = False.
          If LineLine2DIntersected(s1.X, s1.Y,
                s2.X, s2.Y,
                newSegmentStart.X, newSegmentStart.Y,
                newSegmentEnd.X, newSegmentEnd.Y,
                xIntersect, yIntersect, intersected, 0.0044) Then

            ' On the first such intersection the new segment is cut there and each half is
            ' processed again, so the result is a flat list of start/end pairs in order along the
            ' segment.
            If intersected = False Then

              Dim intersectionPoint As New Vector3d(xIntersect, yIntersect, 0.0)

              ' - INTERPOLATE Z VALUE
              Dim newZ As Double

              ' Z is interpolated linearly along the new segment, by Y when the segment has no X
              ' extent. Example: start (0,0,10), end (10,0,20), xIntersect 4 gives 10 + 4 * 10 /
              ' 10 = 14.
              If (newSegmentEnd.X = newSegmentStart.X) Then
                newZ = newSegmentStart.Z + ((yIntersect - newSegmentStart.Y) * (newSegmentEnd.Z - newSegmentStart.Z) / (newSegmentEnd.Y - newSegmentStart.Y))
              Else
                newZ = newSegmentStart.Z + ((xIntersect - newSegmentStart.X) * (newSegmentEnd.Z - newSegmentStart.Z) / (newSegmentEnd.X - newSegmentStart.X))
              End If

              ' - SET NEW Z VALUE
              intersectionPoint.Z = newZ

              Dim retPoly3d As New SVCommon.Geometry.Polygon3d()

              ' - RECURSIVE CALLS BELOW
              retPoly3d.AddRange(AddSegmentPiecesToMeshHelperSlowVersion(points, segments, bbs, newSegmentStart, intersectionPoint))
              retPoly3d.AddRange(AddSegmentPiecesToMeshHelperSlowVersion(points, segments, bbs, intersectionPoint, newSegmentEnd))

              Return retPoly3d
            End If
          End If
        End If

      Next

      ' - IF WE GET OUT TO HERE WITH NO INTERSECTIONS, WE JUST RETURN SIMPLE 2D LIST POINTS OF 3D START AND END VECTORS
      '    THIS ALLOWS THE MESH MERGING FUNCTION ONE LAST CHANCE TO REPAIR POSSIBLE ISSUES
      Return New SVCommon.Geometry.Polygon3d() From {newSegmentStart, newSegmentEnd}

    End Function

    ''' <summary>
    ''' ADD SEGMENT PIECES TO MESH
    ''' </summary>
    ''' <param name="MeshPoints"></param>
    ''' <param name="MeshIndexes"></param>
    ''' <param name="newSegmentPoints"></param>
    ''' <param name="IntersectorTolerance"></param>
    ''' <param name="WarnCode"></param>
    ''' <returns></returns>
    Public Shared Function EmbedSegmentsIntoSurfaceMesh(ByVal MeshPoints As SVCommon.Geometry.Polygon3d,
                                                        ByVal MeshIndexes As List(Of Integer),
                                                        ByVal newSegmentPoints As SVCommon.Geometry.Polygon3d,
                                                        Optional ByVal IntersectorTolerance As Double = 0.000000001,
                                                        Optional ByRef WarnCode As Integer = 0) As Boolean

      ' - NEW UNINTERSECTED SEGMENT PIECES
      Dim newSegmentPiecesArray As New SVCommon.Geometry.Polygon3d

      ' - USE THE ORIGINAL MESH SEGMENTS AND THE NEW SEGMENTS TO DETERMINE INTERSECTIONS
      '    BOTH THE MESH POINTS AND THE NEW SEGMENTS ARE ADDED TO THE SAME REMOVE DUPLICATE NODIES FUNCTION BECAUSE
      '    WE NEED THE SEGMENTS THAT CONNECT THE SURFACE MESH POINTS - WE WANT TO SPLIT SEGMENTS THAT INTERSECT WITH 
      '    MESH LINE SEGMENTS.
      Dim meshPoints3d As Integer = 0
      Dim meshBoundingBox3d As New BoundingBox3d(MeshPoints)
      ' Mesh points and new segment points share one duplicate-removal index space, so a new
      ' segment that matches an existing mesh edge is recognised by its vertex indices.
      Dim rnd3d As New CalroTec.Algorithms.RemoveDuplicateNodes3D(meshBoundingBox3d, False, 9)
      Dim rlsd As New CalroTec.Algorithms.RemoveDuplicateLineSegments()

      For u As Int32 = 0 To MeshPoints.Count - 1
        rnd3d.AddNonDuplicate(MeshPoints(u))
        meshPoints3d += 1
      Next
      For u As Int32 = 0 To newSegmentPoints.Count - 1
        rnd3d.AddNonDuplicate(newSegmentPoints(u))
        meshPoints3d += 1
      Next

      ' - ADD SEGMENTS TO RND2D
      Dim segStart, segEnd, segStartNext As Integer

      ' MeshIndexes is read as triangles, three indices each, and every triangle contributes its
      ' three edges.
      For u As Int32 = 0 To MeshIndexes.Count - 1 Step 3

        segStart = rnd3d.GetIndex(MeshPoints(MeshIndexes(u)))
        segEnd = rnd3d.GetIndex(MeshPoints(MeshIndexes(u + 1)))
        segStartNext = rnd3d.GetIndex(MeshPoints(MeshIndexes(u + 2)))

        rlsd.AddNonDuplicateLineSegmentIndices(segStart, segEnd, meshPoints3d)
        rlsd.AddNonDuplicateLineSegmentIndices(segEnd, segStartNext, meshPoints3d)
        rlsd.AddNonDuplicateLineSegmentIndices(segStartNext, segStart, meshPoints3d)

      Next

      ' newSegmentPoints is read in start/end pairs, so its count must be even.
      For u As Int32 = 0 To newSegmentPoints.Count - 1 Step 2

        segStart = rnd3d.GetIndex(newSegmentPoints(u))
        segEnd = rnd3d.GetIndex(newSegmentPoints(u + 1))

        ' - used for filtering segments that are not added because there already exist a segment
        '    in the same location. These segments have already been processed by the algorithm
        Dim preLen As Integer = rlsd.RetrieveLineSegmentsCount()

        ' A new segment is kept only if it grows the segment count, that is, it is neither an
        ' existing mesh edge nor an earlier new segment. Repeated segments are therefore extruded
        ' once.
        rlsd.AddNonDuplicateLineSegmentIndices(segStart, segEnd, meshPoints3d)

        ' - if the lineSegments have increased then add the segments too newSegmentPiecesArray 2d list.
        '   meshing with tinspline still has to be performed on this list.
        If (rlsd.RetrieveLineSegmentsCount() > preLen) Then
          newSegmentPiecesArray.AddRange({newSegmentPoints(u), newSegmentPoints(u + 1)})
        End If

      Next

      ' - IF ALL POINTS IN FLAT ON A 2D PLANE, SET PTS TO 3D WITH Z MAX/MIN FOR EXRUSION
      If meshBoundingBox3d.DeltaZ = 0 Then
        ' A perfectly flat mesh would give walls of zero height, so the box is widened by 10 each
        ' way in Z.
        meshBoundingBox3d.MinZ -= 10
        meshBoundingBox3d.MaxZ += 10
      End If

      ' - CREATE A MESH FROM THE INDICES PROVIDED AND INTERSECT WITH NEW LINE SEGMENTS
      '    FIRST CREATE SIDES OF EXTRUDED NEW SEGMEMENTS AND THEN USE SURFACE INTERSECTOR
      Dim extrudedPtsArr As New SVCommon.Geometry.Polygon3d
      Dim extrudedInds As New List(Of Integer)

      ' An extra margin of one tenth of the Z magnitude, rounded outward, makes the walls reach
      ' past the surface. Example: MinZ -35 gives Floor(-3.5) = -4, so the bottom is at -39; MaxZ
      ' 120 gives a top of 132.
      Dim incValZHigh As Double = Math.Abs(Math.Floor(meshBoundingBox3d.MinZ * 0.1))
      Dim incValZLow As Double = Math.Abs(Math.Ceiling(meshBoundingBox3d.MaxZ * 0.1))

      ' Each kept segment becomes a vertical wall: v0 and v1 on top, v2 and v3 below the start and
      ' end.
      For u As Integer = 0 To newSegmentPiecesArray.Count - 1 Step 2

        Dim v0_4 As New Vector3d(newSegmentPiecesArray(u).X, newSegmentPiecesArray(u).Y,
                                 meshBoundingBox3d.MaxZ + incValZLow)
        Dim v1_4 As New Vector3d(newSegmentPiecesArray(u + 1).X, newSegmentPiecesArray(u + 1).Y,
                                 meshBoundingBox3d.MaxZ + incValZLow)
        Dim v2_4 As New Vector3d(newSegmentPiecesArray(u).X, newSegmentPiecesArray(u).Y,
                                 meshBoundingBox3d.MinZ - incValZHigh)
        Dim v3_4 As New Vector3d(newSegmentPiecesArray(u + 1).X, newSegmentPiecesArray(u + 1).Y,
                                 meshBoundingBox3d.MinZ - incValZHigh)

        Dim index As Int32 = (extrudedPtsArr.Count)

        ' The two triangles (0,1,3) and (3,2,0) cover the wall quad. Indices are taken before the
        ' four points are appended, so they point at those points.
        extrudedInds.AddRange(New Int32() {index, index + 1, index + 3, index + 3, index + 2, index})
        extrudedPtsArr.AddRange({v0_4, v1_4, v2_4, v3_4})

      Next

      ' - ***NOTE*** THIS CREATES A MESH THAT IS FLAT IN Z PLANE (IF X, Y COORDS ARE 2D)
      Dim myOrigMesh As New SVCommon.Geometry.Mesh With {
          .Points = New SVCommon.Geometry.Points3(MeshPoints.Count),
          .Inds = New SVCommon.Geometry.Indices(MeshIndexes),
          .indexed = True
      }

      Dim pVec3 As SVCommon.Geometry.Vec3
      ' The original mesh uses MeshPoints as given, not the deduplicated points; the merge step
      ' that follows is what joins coincident vertices.
      For u As Integer = 0 To MeshPoints.Count - 1

        pVec3 = New SVCommon.Geometry.Vec3(MeshPoints(u).X, MeshPoints(u).Y, MeshPoints(u).Z)
        myOrigMesh.Points(u) = pVec3

      Next

      ' - *CRITICAL* MERGE AND SIMPLIFY MESH FOR SURFACE INTERSECTOR AND OTHER FUNCTIONS
      Dim myOrigMeshMerged As Mesh = CytaDex.MergeAndSimplifyMesh.Execute(myOrigMesh, 0.000000001)

      ' - TRANSLATE POLYGONS FOR MESH INTERSECTION FUNCTION
      Dim mySegmentedVertexList As New SVCommon.Geometry.Mesh With {
          .Points = New SVCommon.Geometry.Points3(extrudedPtsArr.Count),
          .Inds = New SVCommon.Geometry.Indices(extrudedInds),
          .indexed = True
      }

      ' - CONVERT TO MESH
      For u As Integer = 0 To extrudedPtsArr.Count - 1

        pVec3 = New SVCommon.Geometry.Vec3(extrudedPtsArr(u).X, extrudedPtsArr(u).Y, extrudedPtsArr(u).Z)
        mySegmentedVertexList.Points(u) = pVec3

      Next

      ' - *CRITICAL* MERGE AND SIMPLIFY MESH FOR SURFACE INTERSECTOR AND OTHER FUNCTIONS
      Dim mySegmentedVertexListMerged As Mesh = CytaDex.MergeAndSimplifyMesh.Execute(mySegmentedVertexList, 0.000000001)

      ' - TRANSLATE
      Dim meshBBFTC As Vector3d = meshBoundingBox3d.Midpoint
      ' The midpoint is rounded to whole units, so the shift is an integer vector. Example:
      ' (1234.6, 987.4, 49.8) becomes (1235, 987, 50).
      meshBBFTC.Round(0)
      Dim neg_new_midpt As Vec3 = (-meshBBFTC).ToVec3()
      ' Both meshes get the same shift so the intersector works near the origin; it must be
      ' reversed on the result before the points are written back.
      myOrigMeshMerged.Points.Offset(neg_new_midpt)
      mySegmentedVertexListMerged.Points.Offset(neg_new_midpt)

      ' - FIND INTERSECTIONS AMONG EXTRUDED SEGMENTS
      '    PLACE SEG MESH IN 0 PLACE AND ORIGINAL MESH IN 1 (TO BE CONSISTENT WITH ORIGINAL VERSION)
      Dim myMeshes As New List(Of SVCommon.Geometry.Mesh)
      ' The result is read from slot 0 later, so the original mesh must stay first here.
      myMeshes.Add(myOrigMeshMerged)
      myMeshes.Add(mySegmentedVertexListMerged)

      ' - CREATE A SURFACE INTERSECTOR
      Dim lil_bro As Boolean = False
      Dim yikes As Double = 0

      Using intersector As New CytaDex.SurfaceIntersector(myMeshes, IntersectorTolerance, lil_bro, yikes, -1, False)

        Dim numBadOutputTris As Int64 = intersector.GetNumBadOutputTriangles()
        WarnCode = CInt(intersector.GetWarningCode())
        ' Codes of -100 or lower abort before MeshPoints and MeshIndexes are touched, so the
        ' caller's inputs stay unchanged on False. Higher codes still proceed and are passed back
        ' through WarnCode.
        If (WarnCode <= (-100)) Then
          Return False
        End If
        myMeshes = intersector.GetMeshes()

      End Using

      ' - *************
      ' - Assign the mesh indices to the original mesh - remember these indices are flat on the X, Y plane
      '   the intersector only has to output indices for the mesh that was input into it the second time.

      Dim intr_mesh As Mesh = CytaDex.MergeAndSimplifyMesh.Execute(myMeshes(0), 0.00000001)
      ' - NEGATIVE MIDPOINT TRANSLATION **IMPORTANT***
      intr_mesh.Points.Offset(-neg_new_midpt)
      myMeshes(1).Points.Offset(-neg_new_midpt)
      ' The inputs are replaced in place: the point count and order come from the merged result,
      ' and the new indices refer only to the new point list.
      MeshPoints.Clear()
      MeshIndexes.Clear()
      Dim inner_vec3d As Vector3d

      For u As Integer = 0 To intr_mesh.Points.Count - 1

        inner_vec3d = New Vector3d(intr_mesh.Points(u).X, intr_mesh.Points(u).Y, intr_mesh.Points(u).Z)
        ' Output points are rounded to 9 decimals.
        inner_vec3d.Round(9)
        MeshPoints.Add(inner_vec3d)

      Next

      ' Indices are copied as output by the merge, three per triangle.
      For u As Integer = 0 To intr_mesh.Inds.Count - 1
        MeshIndexes.Add(intr_mesh.Inds(u))
      Next

      Return True

    End Function

    ''' <summary>
    ''' ADD SEGMENT PIECES TO MESH - PRIORITIZES SEGMENTS OVER MESH LINE SEGMENTS
    ''' </summary>
    ''' <param name="MeshPoints"></param>
    ''' <param name="MeshIndexes"></param>
    ''' <param name="newSegmentPoints"></param>
    ''' <param name="IntersectorTolerance"></param>
    ''' <param name="WarnCode"></param>
    ''' <returns></returns>
    Public Shared Function EmbedSegmentsIntoSurfaceMesh_PrioritizeRegionSegments(ByVal MeshPoints As SVCommon.Geometry.Polygon3d, ByVal MeshIndexes As List(Of Integer),
                                                                                 ByVal newSegmentPoints As SVCommon.Geometry.Polygon3d,
                                                                                 Optional ByVal IntersectorTolerance As Double = 0.000000001,
                                                                                 Optional ByRef WarnCode As Integer = 0) As Boolean

      ' - NEW UNINTERSECTED SEGMENT PIECES
      Dim newSegmentPiecesArray As New SVCommon.Geometry.Polygon3d

      ' - USE THE ORIGINAL MESH SEGMENTS AND THE NEW SEGMENTS TO DETERMINE INTERSECTIONS
      '    BOTH THE MESH POINTS AND THE NEW SEGMENTS ARE ADDED TO THE SAME REMOVE DUPLICATE NODIES FUNCTION BECAUSE
      '    WE NEED THE SEGMENTS THAT CONNECT THE SURFACE MESH POINTS - WE WANT TO SPLIT SEGMENTS THAT INTERSECT WITH 
      '    MESH LINE SEGMENTS.
      Dim meshPoints3d As Integer = 0
      ' Same steps as EmbedSegmentsIntoSurfaceMesh, but the mesh order given to the intersector is
      ' reversed, points are rounded to 10 decimals, and the result is not merged again.
      Dim meshBoundingBox3d As New BoundingBox3d(MeshPoints)
      Dim rnd3d As New CalroTec.Algorithms.RemoveDuplicateNodes3D(meshBoundingBox3d, False, 9)
      Dim rlsd As New CalroTec.Algorithms.RemoveDuplicateLineSegments()

      For u As Int32 = 0 To MeshPoints.Count - 1
        rnd3d.AddNonDuplicate(MeshPoints(u))
        meshPoints3d += 1
      Next
      For u As Int32 = 0 To newSegmentPoints.Count - 1
        rnd3d.AddNonDuplicate(newSegmentPoints(u))
        meshPoints3d += 1
      Next

      ' - ADD SEGMENTS TO RND2D
      Dim segStart, segEnd, segStartNext As Integer

      For u As Int32 = 0 To MeshIndexes.Count - 1 Step 3

        segStart = rnd3d.GetIndex(MeshPoints(MeshIndexes(u)))
        segEnd = rnd3d.GetIndex(MeshPoints(MeshIndexes(u + 1)))
        segStartNext = rnd3d.GetIndex(MeshPoints(MeshIndexes(u + 2)))

        rlsd.AddNonDuplicateLineSegmentIndices(segStart, segEnd, meshPoints3d)
        rlsd.AddNonDuplicateLineSegmentIndices(segEnd, segStartNext, meshPoints3d)
        rlsd.AddNonDuplicateLineSegmentIndices(segStartNext, segStart, meshPoints3d)

      Next

      For u As Int32 = 0 To newSegmentPoints.Count - 1 Step 2

        segStart = rnd3d.GetIndex(newSegmentPoints(u))
        segEnd = rnd3d.GetIndex(newSegmentPoints(u + 1))

        ' - used for filtering segments that are not added because there already exist a segment
        '    in the same location. These segments have already been processed by the algorithm
        Dim preLen As Integer = rlsd.RetrieveLineSegmentsCount()

        rlsd.AddNonDuplicateLineSegmentIndices(segStart, segEnd, meshPoints3d)

        ' - if the lineSegments have increased then add the segments too newSegmentPiecesArray 2d list.
        '   meshing with tinspline still has to be performed on this list.
        If (rlsd.RetrieveLineSegmentsCount() > preLen) Then
          newSegmentPiecesArray.AddRange({newSegmentPoints(u), newSegmentPoints(u + 1)})
        End If

      Next

      ' - IF ALL POINTS IN FLAT ON A 2D PLANE, SET PTS TO 3D WITH Z MAX/MIN FOR EXRUSION
      If meshBoundingBox3d.DeltaZ = 0 Then
        meshBoundingBox3d.MinZ -= 10
        meshBoundingBox3d.MaxZ += 10
      End If

      ' - CREATE A MESH FROM THE INDICES PROVIDED AND INTERSECT WITH NEW LINE SEGMENTS
      '    FIRST CREATE SIDES OF EXTRUDED NEW SEGMEMENTS AND THEN USE SURFACE INTERSECTOR
      Dim extrudedPtsArr As New SVCommon.Geometry.Polygon3d
      Dim extrudedInds As New List(Of Integer)

      Dim incValZHigh As Double = Math.Abs(Math.Floor(meshBoundingBox3d.MinZ * 0.1))
      Dim incValZLow As Double = Math.Abs(Math.Ceiling(meshBoundingBox3d.MaxZ * 0.1))

      For u As Integer = 0 To newSegmentPiecesArray.Count - 1 Step 2

        Dim v0_4 As New Vector3d(newSegmentPiecesArray(u).X, newSegmentPiecesArray(u).Y,
                                 meshBoundingBox3d.MaxZ + incValZLow)
        Dim v1_4 As New Vector3d(newSegmentPiecesArray(u + 1).X, newSegmentPiecesArray(u + 1).Y,
                                 meshBoundingBox3d.MaxZ + incValZLow)
        Dim v2_4 As New Vector3d(newSegmentPiecesArray(u).X, newSegmentPiecesArray(u).Y,
                                 meshBoundingBox3d.MinZ - incValZHigh)
        Dim v3_4 As New Vector3d(newSegmentPiecesArray(u + 1).X, newSegmentPiecesArray(u + 1).Y,
                                 meshBoundingBox3d.MinZ - incValZHigh)

        Dim index As Int32 = (extrudedPtsArr.Count)

        extrudedInds.AddRange(New Int32() {index, index + 1, index + 3, index + 3, index + 2, index})
        extrudedPtsArr.AddRange({v0_4, v1_4, v2_4, v3_4})

      Next

      ' - ***NOTE*** THIS CREATES A MESH THAT IS FLAT IN Z PLANE (IF X, Y COORDS ARE 2D)
      Dim myOrigMesh As New SVCommon.Geometry.Mesh With {
          .Points = New SVCommon.Geometry.Points3(MeshPoints.Count),
          .Inds = New SVCommon.Geometry.Indices(MeshIndexes),
          .indexed = True
      }

      Dim pVec3 As SVCommon.Geometry.Vec3
      For u As Integer = 0 To MeshPoints.Count - 1

        pVec3 = New SVCommon.Geometry.Vec3(MeshPoints(u).X, MeshPoints(u).Y, MeshPoints(u).Z)
        myOrigMesh.Points(u) = pVec3

      Next

      ' - *CRITICAL* MERGE AND SIMPLIFY MESH FOR SURFACE INTERSECTOR AND OTHER FUNCTIONS
      Dim myOrigMeshMerged As Mesh = CytaDex.MergeAndSimplifyMesh.Execute(myOrigMesh, 0.000000001)

      ' - TRANSLATE POLYGONS FOR MESH INTERSECTION FUNCTION
      Dim mySegmentedVertexList As New SVCommon.Geometry.Mesh With {
          .Points = New SVCommon.Geometry.Points3(extrudedPtsArr.Count),
          .Inds = New SVCommon.Geometry.Indices(extrudedInds),
          .indexed = True
      }

      ' - CONVERT TO MESH
      For u As Integer = 0 To extrudedPtsArr.Count - 1

        pVec3 = New SVCommon.Geometry.Vec3(extrudedPtsArr(u).X, extrudedPtsArr(u).Y, extrudedPtsArr(u).Z)
        mySegmentedVertexList.Points(u) = pVec3

      Next

      ' - *CRITICAL* MERGE AND SIMPLIFY MESH FOR SURFACE INTERSECTOR AND OTHER FUNCTIONS
      Dim mySegmentedVertexListMerged As Mesh = CytaDex.MergeAndSimplifyMesh.Execute(mySegmentedVertexList, 0.000000001)

      ' - TRANSLATE
      Dim meshBBFTC As Vector3d = meshBoundingBox3d.Midpoint
      ' The shift is rounded to whole units, as in EmbedSegmentsIntoSurfaceMesh, and is undone
      ' after intersection.
      meshBBFTC.Round(0)
      Dim neg_new_midpt As Vec3 = (-meshBBFTC).ToVec3()
      myOrigMeshMerged.Points.Offset(neg_new_midpt)
      mySegmentedVertexListMerged.Points.Offset(neg_new_midpt)

      ' - DUMP LISTS FOR MATLAB TESTING TOOL
      CalroTec.Algorithms.Miscellaneous.DumpIndexedVertexListToFile_NonIndexedMesh(
        extrudedPtsArr, extrudedInds, "C:\Users\sample.user\Desktop\m1.txt")
      CalroTec.Algorithms.Miscellaneous.DumpIndexedVertexListToFile_NonIndexedMesh(
        MeshPoints, MeshIndexes, "C:\Users\sample.user\Desktop\m2.txt")

      ' - FIND INTERSECTIONS AMONG EXTRUDED SEGMENTS

      ' - PLACE EXTRUDED SEGMENTS IN 0 PLACE AND MESH TO BE COMPARED AGAINST IN 1 
      Dim myMeshes As New List(Of SVCommon.Geometry.Mesh)
      ' Walls are placed first here, so the result for the surface is read from slot 1.
      myMeshes.Add(mySegmentedVertexListMerged)
      myMeshes.Add(myOrigMeshMerged)

      ' - CREATE A SURFACE INTERSECTOR
      Dim lil_bro As Boolean = False
      Dim yikes As Double = 0

      Using intersector As New CytaDex.SurfaceIntersector(myMeshes, IntersectorTolerance, lil_bro, yikes, -1, False)

        Dim numBadOutputTris As Int64 = intersector.GetNumBadOutputTriangles()
        WarnCode = CInt(intersector.GetWarningCode())
        ' As before, failure returns before the inputs are cleared.
        If (WarnCode <= (-100)) Then
          Return False
        End If
        myMeshes = intersector.GetMeshes()

      End Using

      ' - NEGATIVE MIDPOINT TRANSLATION **IMPORTANT***
      myMeshes(0).Points.Offset(-neg_new_midpt)
      myMeshes(1).Points.Offset(-neg_new_midpt)

      ' - *************
      ' - Assign the mesh indices to the original mesh - remember these indices are flat on the X, Y plane
      '   the intersector only has to output indices for the mesh that was input into it the second time.

      MeshPoints.Clear()
      ' MeshPoints and MeshIndexes are rebuilt from slot 1 only; the wall mesh output is
      ' discarded.
      MeshIndexes.Clear()

      Dim inner_vec3d As SVCommon.Geometry.Vector3d

      For u As Integer = 0 To myMeshes(1).Points.Count - 1

        inner_vec3d = New SVCommon.Geometry.Vector3d(myMeshes(1).Points(u).X, myMeshes(1).Points(u).Y, myMeshes(1).Points(u).Z)
        inner_vec3d.Round(10) ' - INCREASED PRECISION
        MeshPoints.Add(inner_vec3d)

      Next

      For u As Integer = 0 To myMeshes(1).Inds.Count - 1
        MeshIndexes.Add(myMeshes(1).Inds(u))
      Next

      Return True

    End Function


#End Region

  End Class

End Namespace
