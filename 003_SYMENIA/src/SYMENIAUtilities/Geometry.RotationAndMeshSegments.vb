' Rotates points and polylines about an origin in the XY, XZ or YZ plane or about a 3D axis, finds
' the axis-aligned bounds of a rotated rectangle, and edits triangle meshes stored as a point list
' plus a flat index list. The planar rotations share one convention: a positive angle in degrees
' turns offset (1, 0) into (0, −1). The 3D Rotate reduces to RotateZ for axis (0,0,1), and
' RotateZ_Inversed undoes RotateZ about the origin. RotateWaterTableLine_3D and
' RotateRectangleBoundary reach RotateZ through its vector-origin overloads. In the mesh routines
' triangle t owns indices 3t to 3t+2 and segment k owns entries 2k and 2k+1; BuildSegmentQuadtree
' indexes existing segments, the SplitOneSegmentIntoPieces routines cut new segments where they
' cross them, and ConcatTrisToMesh merges triangle vertices into the mesh by nearest-point
' matching.
Imports System.Math
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAUtilities
Partial Public Class Geometry

	''' <summary>
	''' Each vertex's X is mapped to a plan point on a cut line, that point is rotated about
	''' rotationOrigin, and one rotated plan coordinate becomes the new X while Y is written back
	''' unchanged. cutDirection 0 uses the line x = sngCenter, 1 uses y = sngCenter, and 2 uses y =
	''' x * sngWidth + sngCenter. The polyline is changed in place.
	''' </summary>
	Public Shared Sub RotateWaterTableLine_3D(ByVal oneWT As SYMENIA.SVSFEModels.OneFeature, ByVal rotationAngle As Single, ByVal rotationOrigin As Vector2d, ByVal sngWidth As Double, ByVal sngCenter As Double, ByVal cutDirection As Integer, ByVal viewMode As SVSFEModels.GeneralDEF.VIEW_MODE, ByVal minX As Double)

		Dim x, y As Double

		' Angles of exactly 0 and ±180 return with the polyline unchanged; the test is exact, so
		' an angle of 0.0001 still rotates.
		If rotationAngle = 0.0 OrElse rotationAngle = 180.0 OrElse rotationAngle = -180.0 Then
			Exit Sub
		End If

		Dim dy As Double

		For i As Integer = 0 To oneWT.Polyline.nVertex - 1

			' Y is saved before the plan point is built so it can be restored after rotation,
			' because only X is meant to change.
			dy = oneWT.Polyline.pVertex(i).Y

			' Other cutDirection values write nothing back, so their vertices keep their old
			' coordinates.
			If cutDirection = 0 Then
				x = sngCenter
				y = oneWT.Polyline.pVertex(i).X
			ElseIf cutDirection = 1 Then
				x = oneWT.Polyline.pVertex(i).X
				y = sngCenter
			ElseIf cutDirection = 2 Then
				x = oneWT.Polyline.pVertex(i).X
				' Example: with sngWidth = 2 and sngCenter = 1, a vertex at X = 3 maps to the plan
				' point (3, 7).
				y = x * sngWidth + sngCenter
			End If

			' Passing x and y as both input and output is allowed because RotateZ takes the inputs
			' ByVal and computes from those copies.
			RotateZ(x, y, rotationOrigin, rotationAngle, x, y)

			If cutDirection = 0 Then
				oneWT.Polyline.pVertex(i).X = x
				oneWT.Polyline.pVertex(i).Y = dy
			ElseIf cutDirection = 1 Then
				' For a cut along y = sngCenter the rotated y, not x, becomes the new X. Example:
				' origin (0,0), angle 90, sngCenter 0, vertex X = 2: plan point (2, 0) rotates to
				' (0, −2), so X becomes −2.
				oneWT.Polyline.pVertex(i).X = y
				oneWT.Polyline.pVertex(i).Y = dy
			ElseIf cutDirection = 2 Then

				' In direction 2, view modes other than YZ_2D and SD_2D keep the old X.
				If viewMode = SVSFEModels.GeneralDEF.VIEW_MODE.YZ_2D Then
					oneWT.Polyline.pVertex(i).X = x
				ElseIf viewMode = SVSFEModels.GeneralDEF.VIEW_MODE.SD_2D Then
					oneWT.Polyline.pVertex(i).X = x
				End If

				oneWT.Polyline.pVertex(i).Y = dy

			End If


		Next


	End Sub

    ''' <summary>
    ''' Rotates all four corners of the rectangle spanned by (x0,y0) and (x1,y1) and returns the
    ''' axis-aligned box around them. Example: (0,0)-(2,1) turned 90 degrees about (0,0) gives
    ''' corners (0,0), (1,−2), (1,0), (0,−2), so xs = 0, xe = 1, ys = −2, ye = 0.
    ''' </summary>
    Public Shared Sub RotateRectangleBoundary(ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal rotationAngle As Single, ByVal rotationOrigin As Vector2f, ByRef xs As Single, ByRef ys As Single, ByRef xe As Single, ByRef ye As Single)
        Dim s1 As Vector2f = New Vector2f(x0, y0)
        Dim s2 As Vector2f = New Vector2f(x1, y1)
        RotateZ(s1.X, s1.Y, rotationOrigin, rotationAngle, s1.X, s1.Y)
        RotateZ(s2.X, s2.Y, rotationOrigin, rotationAngle, s2.X, s2.Y)
        xs = Min(s1.X, s2.X)
        xe = Max(s1.X, s2.X)
        ys = Min(s1.Y, s2.Y)
        ye = Max(s1.Y, s2.Y)
        ' The other two corners must also be rotated, since after rotation the extreme x or y can
        ' come from any corner.
        s1 = New Vector2f(x0, y1)
        s2 = New Vector2f(x1, y0)
        RotateZ(s1.X, s1.Y, rotationOrigin, rotationAngle, s1.X, s1.Y)
        RotateZ(s2.X, s2.Y, rotationOrigin, rotationAngle, s2.X, s2.Y)
        xs = Min(s1.X, xs)
        xs = Min(s2.X, xs)
        xe = Max(s1.X, xe)
        xe = Max(s2.X, xe)
        ys = Min(s1.Y, ys)
        ys = Min(s2.Y, ys)
        ye = Max(s1.Y, ye)
        ye = Max(s2.Y, ye)
    End Sub
    ''' <summary>
    ''' Double-precision twin of the Single overload above, with the same corner order and results.
    ''' </summary>
    Public Shared Sub RotateRectangleBoundary(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByVal rotationAngle As Double, ByVal rotationOrigin As Vector2d, ByRef xs As Double, ByRef ys As Double, ByRef xe As Double, ByRef ye As Double)
        Dim s1 As Vector2d = New Vector2d(x0, y0)
        Dim s2 As Vector2d = New Vector2d(x1, y1)
        RotateZ(s1.X, s1.Y, rotationOrigin, rotationAngle, s1.X, s1.Y)
        RotateZ(s2.X, s2.Y, rotationOrigin, rotationAngle, s2.X, s2.Y)
        xs = Min(s1.X, s2.X)
        xe = Max(s1.X, s2.X)
        ys = Min(s1.Y, s2.Y)
        ye = Max(s1.Y, s2.Y)
        s1 = New Vector2d(x0, y1)
        s2 = New Vector2d(x1, y0)
        RotateZ(s1.X, s1.Y, rotationOrigin, rotationAngle, s1.X, s1.Y)
        RotateZ(s2.X, s2.Y, rotationOrigin, rotationAngle, s2.X, s2.Y)
        xs = Min(s1.X, xs)
        xs = Min(s2.X, xs)
        xe = Max(s1.X, xe)
        xe = Max(s2.X, xe)
        ys = Min(s1.Y, ys)
        ys = Min(s2.Y, ys)
        ye = Max(s1.Y, ye)
        ye = Max(s2.Y, ye)
    End Sub

#Region "ForRotateABadObjectSVGOrSection - Some of these may not be used any more, but please test thoroughly before deleting"

    ''' <summary>
    ''' Rotates (x, y, z) by angle degrees about an axis through (originX, originY, 0), using p·cos
    ''' + k(k·p)(1 − cos) + (p × k)·sin with k the normalized axis. The cross term is p × k rather
    ''' than k × p, so axis (0,0,1) gives the same result as RotateZ. Arithmetic runs in Double and
    ''' is narrowed with CSng at the end.
    ''' </summary>
    Public Shared Sub Rotate(ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal originX As Single, ByVal originY As Single, ByVal axisX As Single, ByVal axisY As Single, ByVal axisZ As Single, ByVal angle As Single, ByRef rx As Single, ByRef ry As Single, ByRef rz As Single)

        Dim px As Single = x - originX
        Dim py As Single = y - originY
        Dim pz As Single = z

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        Dim opX As Double = px * cosineAngle
        Dim opY As Double = py * cosineAngle
        Dim opZ As Double = pz * cosineAngle

        Dim ls As Double = Math.Sqrt(axisX * axisX + axisY * axisY + axisZ * axisZ)
        ' A zero-length axis gets a tiny length to avoid division by zero; the normalized axis
        ' then stays zero, so the result is just the cosine-scaled offset plus the origin.
        If ls = 0.0 Then ls = 1.0E-25

        Dim nAxisX As Double = axisX / ls
        Dim nAxisY As Double = axisY / ls
        Dim nAxisZ As Double = axisZ / ls

        ' d0 is the offset's projection on the axis times (1 − cos); at angle 0 it is zero, the
        ' sine term vanishes, and the point comes back unchanged.
        Dim d0 As Double = (nAxisX * px + nAxisY * py + nAxisZ * pz) * (1.0 - cosineAngle)

        opX += nAxisX * d0
        opY += nAxisY * d0
        opZ += nAxisZ * d0

        opX += (py * nAxisZ - pz * nAxisY) * sineAngle
        opY += (-px * nAxisZ + pz * nAxisX) * sineAngle
        opZ += (px * nAxisY - py * nAxisX) * sineAngle

        rx = CSng(opX + originX)
        ry = CSng(opY + originY)
        ' Z was never shifted by an origin, so nothing is added back to it.
        rz = CSng(opZ)

    End Sub

    ''' <summary>
    ''' Double overload with the same steps, writing straight into the ByRef outputs; the inputs are
    ''' ByVal copies, so the same variables may be passed as input and output.
    ''' </summary>
    Public Shared Sub Rotate(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal originX As Double, ByVal originY As Double, ByVal axisX As Double, ByVal axisY As Double, ByVal axisZ As Double, ByVal angle As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double)

        Dim px As Double = x - originX
        Dim py As Double = y - originY
        Dim pz As Double = z

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        rx = px * cosineAngle
        ry = py * cosineAngle
        rz = pz * cosineAngle

        Dim ls As Double = Math.Sqrt(axisX * axisX + axisY * axisY + axisZ * axisZ)
        If ls = 0.0 Then ls = 1.0E-25

        Dim nAxisX As Double = axisX / ls
        Dim nAxisY As Double = axisY / ls
        Dim nAxisZ As Double = axisZ / ls

        Dim d0 As Double = (nAxisX * px + nAxisY * py + nAxisZ * pz) * (1.0 - cosineAngle)

        rx += nAxisX * d0
        ry += nAxisY * d0
        rz += nAxisZ * d0

        rx += (py * nAxisZ - pz * nAxisY) * sineAngle
        ry += (-px * nAxisZ + pz * nAxisX) * sineAngle
        rz += (px * nAxisY - py * nAxisX) * sineAngle

        rx += originX
        ry += originY

    End Sub


    ''' <summary>
    ''' Turns (x, y) about (originX, originY): rx = dx·cos + dy·sin, ry = −dx·sin + dy·cos. Example:
    ''' angle 90 maps offset (1, 0) to (0, −1). The work is done in Double and narrowed with CSng.
    ''' </summary>
    Public Shared Sub RotateZ(ByVal x As Single, ByVal y As Single, ByVal originX As Single, ByVal originY As Single, ByVal angle As Single, ByRef rx As Single, ByRef ry As Single)

        Dim px As Single = x - originX
        Dim py As Single = y - originY

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        Dim opX As Double = px * cosineAngle
        Dim opY As Double = py * cosineAngle
        opX += py * sineAngle
        opY += -px * sineAngle

        rx = CSng(opX + originX)
        ry = CSng(opY + originY)

    End Sub

    ''' <summary>
    ''' Double overload; ry is built from px and py rather than from rx, so updating rx first does
    ''' not affect it.
    ''' </summary>
    Public Shared Sub RotateZ(ByVal x As Double, ByVal y As Double, ByVal originX As Double, ByVal originY As Double, ByVal angle As Double, ByRef rx As Double, ByRef ry As Double)

        Dim px As Double = x - originX
        Dim py As Double = y - originY

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        rx = px * cosineAngle
        ry = py * cosineAngle
        rx += py * sineAngle
        ry += -px * sineAngle

        rx += originX
        ry += originY

    End Sub

	''' <summary>
	''' Applies the RotateZ formula to the (x, z) pair about (originX, originZ); y is neither read
	''' nor changed. The locals px and py hold the x and z offsets.
	''' </summary>
	Public Shared Sub RotateY(ByVal x As Single, ByVal z As Single, ByVal originX As Single, ByVal originZ As Single, ByVal angle As Single, ByRef rx As Single, ByRef rz As Single)

		Dim px As Single = x - originX
		Dim py As Single = z - originZ

		Dim radians As Double = angle * Math.PI / 180.0

		Dim cosineAngle As Double = Math.Cos(radians)
		Dim sineAngle As Double = Math.Sin(radians)

		Dim opX As Double = px * cosineAngle
		Dim opY As Double = py * cosineAngle
		opX += py * sineAngle
		opY += -px * sineAngle

		rx = CSng(opX + originX)
		rz = CSng(opY + originZ)

	End Sub

	Public Shared Sub RotateY(ByVal x As Double, ByVal z As Double, ByVal originX As Double, ByVal originZ As Double, ByVal angle As Double, ByRef rx As Double, ByRef rz As Double)

		Dim px As Double = x - originX
		Dim py As Double = z - originZ

		Dim radians As Double = angle * Math.PI / 180.0

		Dim cosineAngle As Double = Math.Cos(radians)
		Dim sineAngle As Double = Math.Sin(radians)

		rx = px * cosineAngle
		rz = py * cosineAngle
		rx += py * sineAngle
		rz += -px * sineAngle

		rx += originX
		rz += originZ

	End Sub

    ''' <summary>
    ''' Applies the same formula to the (y, z) pair with y in the first slot: angle 90 maps offset
    ''' (1, 0) in (y, z) to (0, −1).
    ''' </summary>
    Public Shared Sub RotateX(ByVal y As Single, ByVal z As Single, ByVal originY As Single, ByVal originZ As Single, ByVal angle As Single, ByRef ry As Single, ByRef rz As Single)

        Dim px As Single = y - originY
        Dim py As Single = z - originZ

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        Dim opX As Double = px * cosineAngle
        Dim opY As Double = py * cosineAngle
        opX += py * sineAngle
        opY += -px * sineAngle

        ry = CSng(opX + originY)
        rz = CSng(opY + originZ)

    End Sub

    Public Shared Sub RotateX(ByVal y As Double, ByVal z As Double, ByVal originY As Double, ByVal originZ As Double, ByVal angle As Double, ByRef ry As Double, ByRef rz As Double)

        Dim px As Double = y - originY
        Dim py As Double = z - originZ

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        ry = px * cosineAngle
        rz = py * cosineAngle
        ry += py * sineAngle
        rz += -px * sineAngle

        ry += originY
        rz += originZ

    End Sub

	''' <summary>
	''' Overloads taking the origin as a vector; RotateWaterTableLine_3D and RotateRectangleBoundary
	''' call RotateZ through these.
	''' </summary>
	Public Shared Sub RotateZ(ByVal x As Single, ByVal y As Single, ByVal origin As Vector2f, ByVal angle As Single, ByRef rx As Single, ByRef ry As Single)
		RotateZ(x, y, origin.X, origin.Y, angle, rx, ry)
	End Sub

	Public Shared Sub RotateZ(ByVal x As Double, ByVal y As Double, ByVal origin As Vector2d, ByVal angle As Double, ByRef rx As Double, ByRef ry As Double)
		RotateZ(x, y, origin.X, origin.Y, angle, rx, ry)
	End Sub

    ''' <summary>
    ''' Rotates about the Z axis through (0,0,0) opposite to RotateZ, giving (x·cos − y·sin, x·sin +
    ''' y·cos, z). Example: angle 90 maps (0, −1) back to (1, 0), undoing RotateZ's 90-degree turn
    ''' about the origin.
    ''' </summary>
    Public Shared Sub RotateZ_Inversed(ByVal x As Double, ByVal y As Double, ByVal z As Double, ByVal angle As Double, ByRef rx As Double, ByRef ry As Double, ByRef rz As Double)

        Dim px As Double = x
        Dim py As Double = y
        Dim pz As Double = z

        Dim radians As Double = angle * Math.PI / 180.0

        Dim cosineAngle As Double = Math.Cos(radians)
        Dim sineAngle As Double = Math.Sin(radians)

        Dim A1 As Double = cosineAngle
        Dim A2 As Double = -sineAngle
        Dim A3 As Double = 0.0
        Dim A4 As Double = sineAngle
        Dim A5 As Double = cosineAngle
        Dim A6 As Double = 0.0
        Dim A7 As Double = 0.0
        Dim A8 As Double = 0.0
        Dim A9 As Double = 1.0

        ' B1 is the determinant of A, which works out to cos² + sin², so it is 1 apart from
        ' rounding and never zero.
        Dim B1 As Double = A1 * A5 * A9 + A4 * A8 * A3 + A2 * A6 * A7 - A3 * A5 * A7 - A8 * A6 * A1 - A2 * A4 * A9

        ' C1 to C9 are A's cofactors divided by B1, the transpose of A's inverse; for a rotation
        ' matrix that equals A itself, so the products below apply [[cos, −sin], [sin, cos]] to
        ' (x, y) and leave z as it is.
        Dim C1 As Double = (A5 * A9 - A6 * A8) / B1
        Dim C2 As Double = -(A4 * A9 - A6 * A7) / B1
        Dim C3 As Double = (A4 * A8 - A5 * A7) / B1
        Dim C4 As Double = -(A2 * A9 - A3 * A8) / B1
        Dim C5 As Double = (A1 * A9 - A3 * A7) / B1
        Dim C6 As Double = -(A1 * A8 - A2 * A7) / B1
        Dim C7 As Double = (A2 * A6 - A3 * A5) / B1
        Dim C8 As Double = -(A1 * A6 - A3 * A4) / B1
        Dim C9 As Double = (A1 * A5 - A2 * A4) / B1

        rx = px * C1
        ry = px * C4
        rz = px * C7
        rx += py * C2 : ry += py * C5 : rz += py * C8
        rx += pz * C3 : ry += pz * C6 : rz += pz * C9


    End Sub

#End Region

    ''' <summary>
    ''' Forwards its arguments unchanged to TopY_From_GroundSurfaceX_Original and returns that
    ''' result.
    ''' </summary>
    Public Shared Function TopYFromGroundSurfaceXOriginal(ByVal x As Single, ByVal GroundSurfaceEdgeList As List(Of Integer), ByVal EdgeList As List(Of SYMENIA.SVSFEModels.GeneralDEF.Edge)) As Double
		Return TopY_From_GroundSurfaceX_Original(x, GroundSurfaceEdgeList, EdgeList)
	End Function

	''' <summary>
	''' Keep only the triangles whose indices are in trisKept.
	''' Keeps all points used by any triangle and only those points, and changes the triangle indices accordingly.
	''' </summary>
	Public Shared Sub FilterMeshTriangles(ByRef points As Polygon3d, ByRef indices As List(Of Integer), ByVal trisKept As List(Of Integer))

		Dim newPoints As New Polygon3d(trisKept.Count)
		Dim newIndices As New List(Of Integer)(trisKept.Count * 3)

		' A kept triangle t marks the three points named by indices(3t) to indices(3t+2).
		Dim isPointUsed(0 To points.Count - 1) As Boolean
		For Each t As Integer In trisKept
			For i = t * 3 To t * 3 + 2
				isPointUsed(indices(i)) = True
			Next
		Next

		' Kept points get consecutive new numbers in their original order. Example: five points
		' and one kept triangle (2, 4, 3): points 2, 3, 4 become 0, 1, 2 and the triangle becomes
		' (0, 2, 1).
		Dim newPointIndices(0 To isPointUsed.Length - 1) As Integer

		For i = 0 To isPointUsed.Length - 1
			If isPointUsed(i) Then
				newPointIndices(i) = newPoints.Count
				newPoints.Add(points(i))
			End If
		Next

		' Triangles come out in trisKept order, so a repeated entry repeats the triangle, and an
		' empty trisKept leaves both lists empty.
		For Each t As Integer In trisKept
			For i = t * 3 To t * 3 + 2
				newIndices.Add(newPointIndices(indices(i)))
			Next
		Next

		' Both ByRef arguments are replaced by new lists; the lists passed in are not modified.
		points = newPoints
		indices = newIndices

	End Sub

	''' <summary>
	''' Constructs 0 or more triangles from newTris, then adds the new vertices
	''' (that are not already present, detected using a nearest point search
	''' to detect existing vertices) at the end of points, and appends the indices
	''' of the triangles (existing or newly added) to the end of indices.
	''' </summary>
	Public Shared Sub ConcatTrisToMesh(ByVal points As Polygon3d, ByVal indices As List(Of Integer), ByVal newTris As Polygon3d)
		' Every existing point is inserted with its own index, so a found neighbour maps straight
		' to a position in points.
		Using tree As New CytaDex.IntegerKDTree3D
			For i As Integer = 0 To points.Count - 1
				Dim v As Vector3d = points(i)
				tree.InsertNode(v.X, v.Y, v.Z, i)
			Next
			Dim p As New Vector3d()
			Dim nearestIndex As Integer
			For Each v As Vector3d In newTris
				' A vertex reuses the nearest existing point only if the search succeeds and
				' EquivalentTo accepts it with argument 6; otherwise it is appended and its new
				' index recorded. Appended points are not put in the tree, so two matching
				' vertices within newTris each get a separate point.
				If tree.FindNearest(v.X, v.Y, v.Z, p.X, p.Y, p.Z, nearestIndex) AndAlso p.EquivalentTo(v, 6) Then
					indices.Add(nearestIndex)
				Else
					indices.Add(points.Count)
					points.Add(New Vector3d(v))
				End If
			Next
		End Using
	End Sub

	''' <summary>
	''' Adds new segment pieces to an existing mesh, only adding points to points list,
	''' not segments or anything else.  The segments probably need to be rebuilt afterward
	''' when there are enough segments that checking against every segment
	''' would be too slow. The returned pieces can be passed to ConcatTrisToMesh
	''' </summary>
	Public Shared Function AddSegmentPiecesToMesh(ByVal points As Polygon3d, ByVal segments As List(Of Integer), ByVal newSegmentPoints As Polygon3d) As Polygon3d

		' The quadtree holds the existing segments, given as index pairs into points; each
		' consecutive pair of newSegmentPoints is cut against it. The result is a flat list of
		' endpoint pairs; points and segments are not modified here, and an unpaired trailing
		' point is ignored.
		Dim segmentQT = BuildSegmentQuadtree(points, segments)
		Dim pieces As New Polygon3d
		For i As Integer = 0 To newSegmentPoints.Count - 1 Step 2
			If i + 1 < newSegmentPoints.Count Then
				pieces.AddRange(SplitOneSegmentIntoPieces(segmentQT, newSegmentPoints(i), newSegmentPoints(i + 1)))
			End If
		Next
		Return pieces

	End Function

	Public Shared Function BuildSegmentQuadtree(ByVal points As Polygon3d, ByVal segments As List(Of Integer)) As CalroTec.Algorithms.LooseQuadtree(Of Vector3d())
		' The tree's extent is the XY box of all points, so segments are placed in plan only and Z
		' plays no part.
		Dim bb3 As New BoundingBox3d(points)
		Dim bb2 As New BoundingBox2d(bb3.MinX, bb3.MaxX, bb3.MinY, bb3.MaxY)
		Dim segmentQT As New CalroTec.Algorithms.LooseQuadtree(Of Vector3d())(5, bb2)

		For i As Integer = 0 To segments.Count - 1 Step 2
			If i + 1 < segments.Count Then
				Dim v1 As Vector3d = points(segments(i))
				Dim v2 As Vector3d = points(segments(i + 1))
				' Each segment is stored as a two-element array of its endpoints under its own XY
				' box, the form the split routines read back.
				Dim b As New BoundingBox2d(v1.X, v1.X, v1.Y, v1.Y)
				b.Combine(v2.X, v2.Y)
				segmentQT.Insert(New Vector3d() {v1, v2}, b)
			End If
		Next
		Return segmentQT
	End Function

	''' <summary>
	''' Helper routine that only handles a single segment at a time.
	''' </summary>
	Public Shared Function SplitOneSegmentIntoPieces(ByVal segmentQT As CalroTec.Algorithms.LooseQuadtree(Of Vector3d()), ByVal newSegmentStart As Vector3d, ByVal newSegmentEnd As Vector3d) As Polygon3d
		' Only stored segments whose boxes meet the new segment's XY box are tested.
		Dim searchBox As New BoundingBox2d
		searchBox.Combine(newSegmentStart.X, newSegmentStart.Y)
		searchBox.Combine(newSegmentEnd.X, newSegmentEnd.Y)

		Dim isect_x, isect_y As Double
		Dim colinearOverlap As Boolean
		For Each segment In segmentQT.GetBoundingBoxIntersection(searchBox)
			Dim v4 As Vector3d = segment(0)
			Dim v5 As Vector3d = segment(1)
			' A crossing that is not a collinear overlap, as reported by LineLine2DIntersected
			' with the 0.0044 argument, causes a split there.
			If Geometry.LineLine2DIntersected(v4.X, v4.Y, v5.X, v5.Y, _
			  newSegmentStart.X, newSegmentStart.Y, newSegmentEnd.X, newSegmentEnd.Y, _
			  isect_x, isect_y, colinearOverlap, 0.0044) AndAlso colinearOverlap = False Then

				Dim isect_z As Double
				' Z at the crossing is interpolated along the new segment, by Y when it is
				' vertical in plan and by X otherwise. Example: start (0,0,10), end (4,0,20),
				' crossing at x = 1 gives z = 10 + 1·10/4 = 12.5.
				If newSegmentEnd.X = newSegmentStart.X Then
					isect_z = newSegmentStart.Z + (isect_y - newSegmentStart.Y) * (newSegmentEnd.Z - newSegmentStart.Z) / (newSegmentEnd.Y - newSegmentStart.Y)
				Else
					isect_z = newSegmentStart.Z + (isect_x - newSegmentStart.X) * (newSegmentEnd.Z - newSegmentStart.Z) / (newSegmentEnd.X - newSegmentStart.X)
				End If
				Dim vedge_isect As New Vector3d(isect_x, isect_y, isect_z)
				Dim pieces As New Polygon3d
				' Recurses on both halves and returns at the first crossing, so further crossings
				' are found inside the halves; the halves share the crossing point, so one
				' crossing yields {start, P, P, end}.
				pieces.AddRange(SplitOneSegmentIntoPieces(segmentQT, newSegmentStart, vedge_isect))
				pieces.AddRange(SplitOneSegmentIntoPieces(segmentQT, vedge_isect, newSegmentEnd))
				Return pieces
			End If
		Next

		' With no crossing the segment comes back whole as a single pair.
		Return New Polygon3d() From {newSegmentStart, newSegmentEnd}

	End Function


	''' <summary>
	''' Iterative form of SplitOneSegmentIntoPieces: the helper splits at most once per call, and
	''' passes repeat until no pair splits. canSplit holds one flag per pair in piecesSoFar.
	''' </summary>
	Public Shared Function SplitOneSegmentIntoPiecesPossibleFutureVersion(ByVal segmentQT As CalroTec.Algorithms.LooseQuadtree(Of Vector3d()), ByVal newSegmentStart As Vector3d, ByVal newSegmentEnd As Vector3d) As Polygon3d
		Dim piecesSoFar As Polygon3d = SplitOneSegmentIntoPiecesHelperPossibleFutureVersion(segmentQT, newSegmentStart, newSegmentEnd)

		' Fewer than three points means the helper found no crossing and returned the original
		' pair.
		If piecesSoFar.Count < 3 Then
			Return piecesSoFar
		End If

		' The first split produced two pairs, both still open to splitting.
		Dim canSplit As New List(Of Boolean) From {True, True}
		Dim someSplit As Boolean = False

		Do
			someSplit = False
			Dim newPiecesSoFar = New Polygon3d
			Dim newCanSplit = New List(Of Boolean)
			For i As Integer = 0 To canSplit.Count - 1
				If canSplit(i) Then
					Dim pieces As Polygon3d = SplitOneSegmentIntoPiecesHelperPossibleFutureVersion(segmentQT, piecesSoFar(i * 2), piecesSoFar(i * 2 + 1))
					newPiecesSoFar.AddRange(pieces)
					' A pair that did not split is closed for later passes, while a split pair
					' becomes two open pairs, keeping one flag per pair.
					If pieces.Count < 3 Then
						newCanSplit.Add(False)
					Else
						newCanSplit.AddRange({True, True})
						someSplit = True
					End If
				Else
					' Closed pairs are copied through unchanged so the pieces stay in order along
					' the segment.
					newPiecesSoFar.AddRange({piecesSoFar(i * 2), piecesSoFar(i * 2 + 1)})
					newCanSplit.Add(False)
				End If
			Next

			piecesSoFar = newPiecesSoFar
			canSplit = newCanSplit

		Loop While someSplit

		Return piecesSoFar

	End Function

	''' <summary>
	''' Same search and Z interpolation as SplitOneSegmentIntoPieces, but it stops at the first
	''' crossing and returns {start, end} or {start, P, P, end} without recursing.
	''' </summary>
	Private Shared Function SplitOneSegmentIntoPiecesHelperPossibleFutureVersion(ByVal segmentQT As CalroTec.Algorithms.LooseQuadtree(Of Vector3d()), ByVal newSegmentStart As Vector3d, ByVal newSegmentEnd As Vector3d) As Polygon3d
		Dim searchBox As New BoundingBox2d
		searchBox.Combine(newSegmentStart.X, newSegmentStart.Y)
		searchBox.Combine(newSegmentEnd.X, newSegmentEnd.Y)

		Dim isect_x, isect_y As Double
		Dim colinearOverlap As Boolean
		For Each segment In segmentQT.GetBoundingBoxIntersection(searchBox)
			Dim v4 As Vector3d = segment(0)
			Dim v5 As Vector3d = segment(1)
			If Geometry.LineLine2DIntersected(v4.X, v4.Y, v5.X, v5.Y,
			  newSegmentStart.X, newSegmentStart.Y, newSegmentEnd.X, newSegmentEnd.Y,
			  isect_x, isect_y, colinearOverlap, 0.0044) AndAlso colinearOverlap = False Then

				Dim isect_z As Double
				If newSegmentEnd.X = newSegmentStart.X Then
					isect_z = newSegmentStart.Z + (isect_y - newSegmentStart.Y) * (newSegmentEnd.Z - newSegmentStart.Z) / (newSegmentEnd.Y - newSegmentStart.Y)
				Else
					isect_z = newSegmentStart.Z + (isect_x - newSegmentStart.X) * (newSegmentEnd.Z - newSegmentStart.Z) / (newSegmentEnd.X - newSegmentStart.X)
				End If
				Dim vedge_isect As New Vector3d(isect_x, isect_y, isect_z)

				Return New Polygon3d() From {newSegmentStart, vedge_isect, vedge_isect, newSegmentEnd}

			End If
		Next

		Return New Polygon3d() From {newSegmentStart, newSegmentEnd}

	End Function


	''' <summary>
	''' Adds new segment pieces to an existing mesh, only adding points to points list,
	''' not segments or anything else.  The segments probably need to be rebuilt afterward
	''' when there are enough segments that checking against every segment
	''' would be too slow. The returned pieces can be passed to ConcatTrisToMesh
	''' </summary>
	<Obsolete>
	Public Shared Function AddSegmentPiecesToMeshSlowVersion(ByVal points As Polygon3d, ByVal segments As List(Of Integer), ByVal newSegmentPoints As Polygon3d) As Polygon3d

		' Builds one XY box per segment pair, in the same order as segments, so box k belongs to
		' segments(2k) and segments(2k+1); each new pair is then handed with these boxes to
		' AddSegmentPiecesToMeshHelperSlowVersion and the results are concatenated.
		Dim segmentBoxes As New List(Of BoundingBox2d)
		Dim pieces As New Polygon3d

		For i As Integer = 0 To segments.Count - 1 Step 2
			If i + 1 < segments.Count Then
				segmentBoxes.Add(New BoundingBox2d)
				segmentBoxes.Last.Combine(points(segments(i)).X, points(segments(i)).Y)
				segmentBoxes.Last.Combine(points(segments(i + 1)).X, points(segments(i + 1)).Y)
			End If
		Next

		' An unpaired trailing point in newSegmentPoints is skipped.
		For i As Integer = 0 To newSegmentPoints.Count - 1 Step 2
			If i + 1 < newSegmentPoints.Count Then
				pieces.AddRange(AddSegmentPiecesToMeshHelperSlowVersion(points, segments, segmentBoxes, newSegmentPoints(i), newSegmentPoints(i + 1)))
			End If
		Next

		Return pieces

	End Function


End Class
End Namespace
