' Writes geometry, number and index lists to plain text files with one record per line, compares
' old and new vertex, segment and triangle sets to find entries that appear in only one of them,
' converts between latitude/longitude and UTM coordinates on the WGS84 ellipsoid, and checks a
' model for soils set to include initial dewatering. The polygon dump turns polygons into pairs of
' 3D points and passes them to the vertex writer. The segment and triangle comparers first turn
' point lists into index lists through GetMeshNodesAndIndexes. They then pack each sorted index
' tuple into one Decimal key, so the old and new sets can be matched by dictionary lookup. The
' public UTM methods wrap private series expansions: the forward path uses MapLatLongToXY and
' ArcLengthOfMeridian, the inverse path uses FootpointLatitude and MapXYToLatLong, and
' UTMCentralMeridian supplies the zone's meridian to both.
Option Strict On

Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

    Partial Public Class Miscellaneous

        ''' <summary>
        ''' WGS84 semi-major (equatorial) radius in meters; every series below derives its
        ''' coefficients from this and the semi-minor axis.
        ''' </summary>
        Private Const WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS As Double = 6378137.0#
        ''' <summary>
        ''' WGS84 semi-minor (polar) radius in meters.
        ''' </summary>
        Private Const WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS As Double = 6356752.314#
        ''' <summary>
        ''' UTM scale factor on the central meridian; the forward conversion multiplies by it and
        ''' the inverse divides by it.
        ''' </summary>
        Private Const UTM_SCALE_FACTOR As Double = 0.9996#

        ''' <summary>
        ''' Writes each 2D vertex as "X, Y" on its own line. A Nothing list leaves any existing file
        ''' untouched; otherwise the file is replaced.
        ''' </summary>
        Public Overloads Shared Sub DumpVertexListToFile(vertexList As IEnumerable(Of SVCommon.Geometry.Vec2), fileName As String)
            If vertexList IsNot Nothing Then
                Dim fileOut As System.IO.StreamWriter = Nothing
                Try
                    ' The file is deleted before the writer opens it, so the result holds only the
                    ' vertices from this call.
                    If System.IO.File.Exists(fileName) Then
                        System.IO.File.Delete(fileName)
                    End If
                    fileOut = New System.IO.StreamWriter(fileName)
                    For Each vert In vertexList
                        fileOut.WriteLine(String.Format("{0}, {1}", vert.X, vert.Y))
                    Next
                Catch ex As Exception
                Finally
                    ' An exception from delete, open or write is caught above and not rethrown, so
                    ' the caller sees no error. Closing here flushes whatever lines were written
                    ' before the failure.
                    If fileOut IsNot Nothing Then
                        fileOut.Close()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Same flow as the 2D overload, but each line is "X, Y, Z".
        ''' </summary>
        Public Overloads Shared Sub DumpVertexListToFile(vertexList As IEnumerable(Of SVCommon.Geometry.Vec3), fileName As String)
            If vertexList IsNot Nothing Then
                Dim fileOut As System.IO.StreamWriter = Nothing
                Try
                    If System.IO.File.Exists(fileName) Then
                        System.IO.File.Delete(fileName)
                    End If
                    fileOut = New System.IO.StreamWriter(fileName)
                    For Each vert In vertexList
                        fileOut.WriteLine(String.Format("{0}, {1}, {2}", vert.X, vert.Y, vert.Z))
                    Next
                Catch ex As Exception
                Finally
                    If fileOut IsNot Nothing Then
                        fileOut.Close()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Writes each value on its own line, using the same delete-then-write and close-in-Finally
        ''' pattern as the vertex dumps.
        ''' </summary>
        Public Shared Sub DumpDoubleListToFile(doubleList As List(Of Double), fileName As String)
            If doubleList IsNot Nothing Then
                Dim fileOut As System.IO.StreamWriter = Nothing
                Try
                    If System.IO.File.Exists(fileName) Then
                        System.IO.File.Delete(fileName)
                    End If
                    fileOut = New System.IO.StreamWriter(fileName)
                    For Each vert In doubleList
                        fileOut.WriteLine(String.Format("{0}", vert))
                    Next
                Catch ex As Exception
                Finally
                    If fileOut IsNot Nothing Then
                        fileOut.Close()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Drops Z from every vertex and reuses the 2D overload, so the Z values in the output are
        ''' layer heights, not the polygons' own Z.
        ''' </summary>
        Public Shared Sub DumpPolygonsAsSegmentsToFile(polys As IEnumerable(Of Polygon3d), fileName As String)
            Dim polys2d As New List(Of Polygon2d)

            For Each thisPoly In polys
                Dim thisPoly2d As New Polygon2d

                For Each vert In thisPoly
                    thisPoly2d.Add(New Vector2d(vert.X, vert.Y))
                Next

                polys2d.Add(thisPoly2d)
            Next

            DumpPolygonsAsSegmentsToFile(polys2d, fileName)
        End Sub

        ''' <summary>
        ''' Writes every polygon edge as two consecutive points. Z is 10 times the polygon's
        ''' position in the sequence, so the first polygon sits at Z 0, the second at 10, and so on,
        ''' keeping polygons on separate layers.
        ''' </summary>
        Public Shared Sub DumpPolygonsAsSegmentsToFile(polys As IEnumerable(Of Polygon2d), fileName As String)
            Dim segments As New Polygon3d
            Dim layerNum As Integer = -1
            For Each thisPoly In polys
                layerNum += 1
                For i = 0 To thisPoly.Count - 1
                    Dim v1 = thisPoly(i)
                    ' Mod wraps the last vertex back to the first, closing the ring: triangle
                    ' A,B,C gives segments AB, BC, CA. A one-vertex polygon gives one zero-length
                    ' segment, and an empty polygon adds nothing but still uses up a layer number.
                    Dim v2 = thisPoly(CInt((i + 1) Mod thisPoly.Count))
                    segments.Add(New Vector3d(v1.X, v1.Y, layerNum * 10))
                    segments.Add(New Vector3d(v2.X, v2.Y, layerNum * 10))
                Next
            Next

            DumpVertexListToFile(segments, fileName)
        End Sub

        ''' <summary>
        ''' Writes each index as an integer on its own line, with the same delete, catch and close
        ''' behaviour as the other dumps.
        ''' </summary>
        Public Shared Sub DumpIndexListToFile(indexList As List(Of Integer), fileName As String)
            If indexList IsNot Nothing Then
                Dim fileOut As System.IO.StreamWriter = Nothing
                Try
                    If System.IO.File.Exists(fileName) Then
                        System.IO.File.Delete(fileName)
                    End If
                    fileOut = New System.IO.StreamWriter(fileName)
                    For i = 0 To indexList.Count - 1
                        fileOut.WriteLine(indexList(i).ToString)
                    Next
                Catch ex As Exception
                Finally
                    If fileOut IsNot Nothing Then
                        fileOut.Close()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Compares vertices with EquivalentXYTo(…, 3). It first looks for repeats inside each
        ''' list, then for vertices that appear in only one of the two lists. Every pass is a nested
        ''' loop, so the cost grows with the square of the list sizes.
        ''' </summary>
        Public Shared Sub IdentifyVertexErrorsAndChanges(oldVertexList As Polygon3d, newVertexList As Polygon3d)
            'check for duplicate vertices
            For n = 1 To oldVertexList.Count - 1
                ' m runs only below n, so each unordered pair is tested once; a list of 4 vertices
                ' gives 6 comparisons.
                For m = 0 To n - 1
                    If oldVertexList(n).EquivalentXYTo(oldVertexList(m), 3) Then
                        'debug error
                    End If
                Next
            Next

            For n = 1 To newVertexList.Count - 1
                For m = 0 To n - 1
                    If newVertexList(n).EquivalentXYTo(newVertexList(m), 3) Then
                        'debug error
                    End If
                Next
            Next

            ' For each new vertex, the inner scan stops at the first matching old vertex. The
            ' branch after it is reached only for new vertices that have no counterpart in the old
            ' list.
            For newIndx = 0 To newVertexList.Count - 1
                Dim added As Boolean = False

                For oldIndx = 0 To oldVertexList.Count - 1
                    If newVertexList(newIndx).EquivalentXYTo(oldVertexList(oldIndx), 3) Then
                        added = True
                        Exit For
                    End If
                Next

                If added = False Then
                    'debug
                End If
            Next

            ' Mirror of the pass above: the branch is reached only for old vertices that have no
            ' counterpart in the new list.
            For oldIndx = 0 To oldVertexList.Count - 1
                Dim removed As Boolean = False

                For newIndx = 0 To newVertexList.Count - 1
                    If oldVertexList(oldIndx).EquivalentXYTo(newVertexList(newIndx), 3) Then
                        removed = True
                        Exit For
                    End If
                Next

                If removed = False Then
                    'debug
                End If
            Next
        End Sub

        ''' <summary>
        ''' Turns both point lists into node and index lists through GetMeshNodesAndIndexes, relying
        ''' on it to fill both ByRef outputs. It passes the larger node count as the key base, so
        ''' every index from either list stays below that base.
        ''' </summary>
        Public Shared Sub IdentifySegmentErrorsAndChanges(oldSegmentList As Polygon3d, newSegmentList As Polygon3d)
            Dim oldNodes As Polygon3d = Nothing
            Dim oldIndexList As List(Of Integer) = Nothing
            GetMeshNodesAndIndexes(oldSegmentList, oldNodes, oldIndexList, 0.000000001)

            Dim newNodes As Polygon3d = Nothing
            Dim newIndexList As List(Of Integer) = Nothing
            GetMeshNodesAndIndexes(newSegmentList, newNodes, newIndexList, 0.000000001)

            IdentifySegmentErrorsAndChanges(oldIndexList, newIndexList, Math.Max(oldNodes.Count, newNodes.Count))
        End Sub

        ''' <summary>
        ''' Treats each consecutive pair of indices as one segment. Because the two ends are sorted
        ''' before keying, the direction of a segment does not matter.
        ''' </summary>
        Public Shared Sub IdentifySegmentErrorsAndChanges(oldSegmentList As List(Of Integer),
                                                          newSegmentList As List(Of Integer),
                                                          indexCount As Integer)
            'make lookup tables
            Dim oldSegs As New SortedDictionary(Of Decimal, Integer)
            ' Step 2 with the guard below drops a trailing unpaired index; a list of 5 indices
            ' yields two segments.
            For i = 0 To oldSegmentList.Count - 1 Step 2
                If i + 1 < oldSegmentList.Count Then
                    Dim v1 = oldSegmentList(i)
                    Dim v2 = oldSegmentList(i + 1)

                    Dim vtxIndxs = New Integer() {v1, v2}

                    ' Puts the smaller index first, so (7,3) and (3,7) produce the same key.
                    If vtxIndxs(0) > vtxIndxs(1) Then
                        Dim tempIndx = vtxIndxs(1)
                        vtxIndxs(1) = vtxIndxs(0)
                        vtxIndxs(0) = tempIndx
                    End If

                    ' With indexCount 100, segment (3,7) gets key 3×100+7 = 307. Decimal avoids
                    ' Integer overflow, since indexCount 50000 already allows products above 2.5
                    ' billion. Keys decode uniquely only while both indices are below indexCount.
                    Dim key As Decimal = CDec(vtxIndxs(0)) * indexCount + vtxIndxs(1)

                    ' A repeated segment keeps the list offset of its first occurrence.
                    If oldSegs.ContainsKey(key) = False Then
                        oldSegs.Add(key, i)
                    End If
                End If
            Next

            Dim newSegs As New SortedDictionary(Of Decimal, Integer)
            For i = 0 To newSegmentList.Count - 1 Step 2
                If i + 1 < newSegmentList.Count Then
                    Dim v1 = newSegmentList(i)
                    Dim v2 = newSegmentList(i + 1)

                    Dim vtxIndxs = New Integer() {v1, v2}

                    If vtxIndxs(0) > vtxIndxs(1) Then
                        Dim tempIndx = vtxIndxs(1)
                        vtxIndxs(1) = vtxIndxs(0)
                        vtxIndxs(0) = tempIndx
                    End If

                    Dim key As Decimal = CDec(vtxIndxs(0)) * indexCount + vtxIndxs(1)

                    If newSegs.ContainsKey(key) = False Then
                        newSegs.Add(key, i)
                    End If
                End If
            Next

            'find segments in new segment list that are not duplicated in old segment list
            For Each oldKvp In newSegs
                ' Decodes the key back into its indices: with base 100, key 307 gives
                ' floor(307/100) = 3 and 307 mod 100 = 7.
                Dim v1 = CInt(Math.Floor(oldKvp.Key / indexCount))
                Dim v2 = CInt(oldKvp.Key Mod indexCount)

                ' Reached for segments that are in the new list but not in the old one.
                If oldSegs.ContainsKey(oldKvp.Key) = False Then
                    'debug
                End If
            Next

            'find segments in old segment list that are not duplicated in new segment list
            For Each newKvp In oldSegs
                Dim v1 = CInt(Math.Floor(newKvp.Key / indexCount))
                Dim v2 = CInt(newKvp.Key Mod indexCount)

                ' Reached for segments that are in the old list but not in the new one.
                If newSegs.ContainsKey(newKvp.Key) = False Then
                    'debug
                End If
            Next
        End Sub

        ''' <summary>
        ''' Triangle version of the segment wrapper: it builds index lists for both point lists and
        ''' keys them with the larger node count.
        ''' </summary>
        Public Shared Sub IdentifyTriangleErrorsAndChanges(oldTriangleList As Polygon3d, newTriangleList As Polygon3d)
            Dim oldNodes As Polygon3d = Nothing
            Dim oldIndexList As List(Of Integer) = Nothing
            GetMeshNodesAndIndexes(oldTriangleList, oldNodes, oldIndexList, 0.000000001)

            Dim newNodes As Polygon3d = Nothing
            Dim newIndexList As List(Of Integer) = Nothing
            GetMeshNodesAndIndexes(newTriangleList, newNodes, newIndexList, 0.000000001)

            IdentifyTriangleErrorsAndChanges(oldIndexList, newIndexList, Math.Max(oldNodes.Count, newNodes.Count))
        End Sub

        ''' <summary>
        ''' Each run of three indices is one triangle. Sorting the three indices makes the key
        ''' independent of winding and starting vertex.
        ''' </summary>
        Public Shared Sub IdentifyTriangleErrorsAndChanges(oldTriangleList As List(Of Integer),
                                                           newTriangleList As List(Of Integer),
                                                           indexCount As Integer)
            'make lookup tables
            Dim oldTris As New SortedDictionary(Of Decimal, Integer)
            For i = 0 To oldTriangleList.Count - 1 Step 3
                If i + 2 < oldTriangleList.Count Then
                    Dim v1 = oldTriangleList(i)
                    Dim v2 = oldTriangleList(i + 1)
                    Dim v3 = oldTriangleList(i + 2)

                    ' Reached when the first index repeats in the second or third slot of the
                    ' triangle.
                    If v1 = v2 OrElse v1 = v3 Then
                        'debug
                    End If

                    Dim vtxIndxs = New Integer() {v1, v2, v3}

                    ' These three compare-and-swap steps sort three values. (8,5,2) becomes
                    ' (5,8,2), then (5,2,8), then (2,5,8); (5,2,8) needs only the first swap.
                    If vtxIndxs(0) > vtxIndxs(1) Then
                        Dim tempIndx = vtxIndxs(1)
                        vtxIndxs(1) = vtxIndxs(0)
                        vtxIndxs(0) = tempIndx
                    End If
                    If vtxIndxs(1) > vtxIndxs(2) Then
                        Dim tempIndx = vtxIndxs(2)
                        vtxIndxs(2) = vtxIndxs(1)
                        vtxIndxs(1) = tempIndx
                    End If
                    If vtxIndxs(0) > vtxIndxs(1) Then
                        Dim tempIndx = vtxIndxs(1)
                        vtxIndxs(1) = vtxIndxs(0)
                        vtxIndxs(0) = tempIndx
                    End If

                    ' With base 10, triangle (2,5,8) gets key 2×100+5×10+8 = 258. The key grows
                    ' with the cube of indexCount (2000 already reaches 8 billion), which is why
                    ' Decimal is used.
                    Dim key As Decimal =
                        CDec(vtxIndxs(0)) * indexCount * indexCount + CDec(vtxIndxs(1)) * indexCount + vtxIndxs(2)

                    If oldTris.ContainsKey(key) = False Then
                        oldTris.Add(key, i)
                    End If
                End If
            Next

            Dim newTris As New SortedDictionary(Of Decimal, Integer)
            For i = 0 To newTriangleList.Count - 1 Step 3
                If i + 2 < newTriangleList.Count Then
                    Dim v1 = newTriangleList(i)
                    Dim v2 = newTriangleList(i + 1)
                    Dim v3 = newTriangleList(i + 2)

                    If v1 = v2 OrElse v1 = v3 Then
                        'debug
                    End If

                    Dim vtxIndxs = New Integer() {v1, v2, v3}

                    If vtxIndxs(0) > vtxIndxs(1) Then
                        Dim tempIndx = vtxIndxs(1)
                        vtxIndxs(1) = vtxIndxs(0)
                        vtxIndxs(0) = tempIndx
                    End If
                    If vtxIndxs(1) > vtxIndxs(2) Then
                        Dim tempIndx = vtxIndxs(2)
                        vtxIndxs(2) = vtxIndxs(1)
                        vtxIndxs(1) = tempIndx
                    End If
                    If vtxIndxs(0) > vtxIndxs(1) Then
                        Dim tempIndx = vtxIndxs(1)
                        vtxIndxs(1) = vtxIndxs(0)
                        vtxIndxs(0) = tempIndx
                    End If

                    Dim key As Decimal =
                        CDec(vtxIndxs(0)) * indexCount * indexCount + CDec(vtxIndxs(1)) * indexCount + vtxIndxs(2)

                    If newTris.ContainsKey(key) = False Then
                        newTris.Add(key, i)
                    End If
                End If
            Next

            'find triangles in new triangle list that are not duplicated in old triangle list
            For Each oldKvp In newTris
                ' Decodes key 258 with base 10 as floor(258/10/10) = 2, floor((258 mod 100)/10) =
                ' 5 and 258 mod 10 = 8.
                Dim v1 = CInt(Math.Floor(oldKvp.Key / indexCount / indexCount))
                Dim v2 = CInt(Math.Floor((oldKvp.Key Mod (CDec(indexCount) * indexCount)) / indexCount))
                Dim v3 = CInt(oldKvp.Key Mod indexCount)

                ' Reached for triangles that are in the new list but not in the old one.
                If oldTris.ContainsKey(oldKvp.Key) = False Then
                    'debug
                End If
            Next

            'find triangles in old triangle list that are not duplicated in new triangle list
            For Each newKvp In oldTris
                Dim v1 = CInt(Math.Floor(newKvp.Key / indexCount / indexCount))
                Dim v2 = CInt(Math.Floor((newKvp.Key Mod (CDec(indexCount) * indexCount)) / indexCount))
                Dim v3 = CInt(newKvp.Key Mod indexCount)

                ' Reached for triangles that are in the old list but not in the new one.
                If newTris.ContainsKey(newKvp.Key) = False Then
                    'debug
                End If
            Next
        End Sub

        ''' <summary>
        ''' Arc length of meridian
        ''' </summary>
        ''' <param name="latitudeInRadians">Latitude in radians</param>
        ''' <returns>The arc length between the equator and the latitude point specified on the same meridian</returns>
        Private Shared Function ArcLengthOfMeridian(latitudeInRadians As Double) As Double
            ' Sums a series in n = (a−b)/(a+b). Alpha scales the mean axis, and beta through
            ' epsilon weight sin(2φ) to sin(8φ). The result is in meters and its sign follows the
            ' latitude; at the equator every sine is zero, so the result is 0.
            Dim alpha As Double
            Dim beta As Double
            Dim gamma As Double
            Dim delta As Double
            Dim epsilon As Double
            Dim n As Double
            Dim result As Double

            'Precalculate n
            n = (Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS -
                 Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS) /
                (Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS +
                 Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS)

            'Precalculate alpha
            alpha = ((Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS + Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS) / 2.0#) *
                    (1.0# + (Math.Pow(n, 2.0#) / 4.0#) + (Math.Pow(n, 4.0#) / 64.0#))

            'Precalculate beta
            beta = (-3.0# * n / 2.0#) + (9.0# * Math.Pow(n, 3.0#) / 16.0#) + (-3.0# * Math.Pow(n, 5.0#) / 32.0#)

            'Precalculate gamma
            gamma = (15.0# * Math.Pow(n, 2.0#) / 16.0#) + (-15.0# * Math.Pow(n, 4.0#) / 32.0#)

            'Precalculate delta
            delta = (-35.0# * Math.Pow(n, 3.0#) / 48.0#) + (105.0# * Math.Pow(n, 5.0#) / 256.0#)

            'Precalculate epsilon
            epsilon = 315.0# * Math.Pow(n, 4.0#) / 512.0#

            'Now calculate the sum of the series and return
            result = alpha * (latitudeInRadians + (beta * Math.Sin(2.0# * latitudeInRadians)) +
                              (gamma * Math.Sin(4.0# * latitudeInRadians)) +
                              (delta * Math.Sin(6.0# * latitudeInRadians)) + (epsilon * Math.Sin(8 * latitudeInRadians)))

            Return result
        End Function

        ''' <summary>
        ''' Determines the central meridian for the [zone]
        ''' </summary>
        ''' <param name="zone">zone number in the range of [1..60] to calculate central meridian for</param>
        ''' <returns>The central meridian [in radians] for the given zone</returns>
        Private Shared Function UTMCentralMeridian(zone As Integer) As Double
            Dim cmeridian As Double

            ' Zones are 6° wide and the meridian lies at their middle: zone 1 gives −177°, zone 18
            ' gives −75° and zone 31 gives 3°, each returned in radians.
            cmeridian = (-183.0# + (CDbl(zone) * 6)) * Math.PI / 180.0#

            Return cmeridian
        End Function

        ''' <summary>
        ''' Inverts the meridian arc length. y divided by the same alpha used in ArcLengthOfMeridian
        ''' gives a first latitude in radians, and a sine series corrects it to the latitude whose
        ''' arc length equals y. y = 0 returns 0.
        ''' </summary>
        Private Shared Function FootpointLatitude(y As Double) As Double
            'Precalculate n
            Dim n As Double = (Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS -
                               Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS) /
                              (Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS +
                               Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS)

            'Precalculate alpha
            Dim alpha As Double = ((Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS + Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS) / 2.0#) *
                                  (1.0# + (Math.Pow(n, 2.0#) / 4.0#) + (Math.Pow(n, 4.0#) / 64.0#))

            'Calculate the Meridional Arc
            Dim meridionalArc As Double = y / alpha

            'Calculate Footprint Latitude
            Dim epsilon As Double = (3.0# * n / 2.0#) + ((-27.0# * Math.Pow(n, 3.0#) / 32.0#)) +
                                    ((269.0# * Math.Pow(n, 5.0#) / 512.0#))
            Dim eta As Double = (21.0# * Math.Pow(n, 2.0#) / 16.0#) +
                                (-55.0# * Math.Pow(n, 4.0#) / 32.0#)
            Dim theta As Double = (151.0# * Math.Pow(n, 3.0#) / 96.0#) +
                                  (-417.0# * Math.Pow(n, 5.0#) / 128.0#)
            Dim iota As Double = 1097.0# * Math.Pow(n, 4.0#) / 512.0#

            Dim footprintLatitude As Double = meridionalArc + (epsilon * Math.Sin(2.0# * meridionalArc)) +
                                              (eta * Math.Sin(4.0# * meridionalArc)) + (theta * Math.Sin(6.0# * meridionalArc)) +
                                              (iota * Math.Sin(8.0# * meridionalArc))

            Return footprintLatitude
        End Function

        ''' <summary>
        ''' Takes radians and returns raw transverse Mercator x and y measured from the central
        ''' meridian and the equator. The scale factor and false offsets are not applied here;
        ''' LatLongToUTMXY adds them.
        ''' </summary>
        Private Shared Sub MapLatLongToXY(phi As Double, lambda As Double, lambda0 As Double, ByRef x As Double,
                                          ByRef y As Double)
            ' This ep2 already includes cos²φ, so it is the nu² term itself and the next line only
            ' renames it.
            Dim ep2 As Double =
                    (Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS, 2.0#) -
                     Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS, 2.0#)) /
                    Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS, 2.0#) *
                    Math.Pow(Math.Cos(phi), 2.0#)
            Dim nu2 As Double = ep2
            ' N is the prime-vertical radius of curvature, a²/(b·√(1+ν²)), at this latitude.
            Dim N As Double =
                    Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS, 2.0#) /
                    (Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS * Math.Sqrt(1.0# + nu2))
            Dim t As Double = Math.Tan(phi)
            Dim t2 As Double = t * t
            ' Longitude offset from the central meridian in radians. With l = 0, x becomes 0 and y
            ' equals ArcLengthOfMeridian(phi).
            Dim l As Double = lambda - lambda0

            'Precalculate coefficients for l**n in the equations below
            'so a normal human being can read the expressions for easting and northing
            '-- l**1 and l**2 have coefficients of 1.0
            Dim l3coef As Double = 1.0# - t2 + nu2
            ' Odd-power coefficients feed the easting series, up to l⁷; even-power coefficients
            ' feed the northing series, up to l⁸.
            Dim l4coef As Double = 5.0# - t2 + 9.0# * nu2 + 4.0# * (nu2 * nu2)
            Dim l5coef As Double = 5.0# - 18.0# * t2 + t2 * t2 + 14.0# * nu2 - 58.0# * t2 * nu2
            Dim l6coef As Double = 61.0# - 58.0# * t2 + t2 * t2 + 270.0# * nu2 - 330.0# * t2 * nu2
            Dim l7coef As Double = 61.0# - 479.0# * t2 + 179.0# * (t2 * t2) - t2 * t2 * t2
            Dim l8coef As Double = 1385.0# - 3111.0# * t2 + 543.0# * (t2 * t2) - t2 * t2 * t2

            'Calculate easting (x)
            x = N * Math.Cos(phi) * l +
                (N / 6.0# * Math.Pow(Math.Cos(phi), 3.0#) * l3coef * Math.Pow(l, 3.0#)) +
                (N / 120.0# * Math.Pow(Math.Cos(phi), 5.0#) * l5coef * Math.Pow(l, 5.0#)) +
                (N / 5040.0# * Math.Pow(Math.Cos(phi), 7.0#) * l7coef * Math.Pow(l, 7.0#))

            'Calculate northing (y)
            y = Miscellaneous.ArcLengthOfMeridian(phi) +
                (t / 2.0# * N * Math.Pow(Math.Cos(phi), 2.0#) * Math.Pow(l, 2.0#)) +
                (t / 24.0# * N * Math.Pow(Math.Cos(phi), 4.0#) * l4coef * Math.Pow(l, 4.0#)) +
                (t / 720.0# * N * Math.Pow(Math.Cos(phi), 6.0#) * l6coef * Math.Pow(l, 6.0#)) +
                (t / 40320.0# * N * Math.Pow(Math.Cos(phi), 8.0#) * l8coef * Math.Pow(l, 8.0#))
        End Sub

        ''' <summary>
        ''' Expects x and y with the false offsets and the scale factor already removed, and returns
        ''' latitude and longitude in radians.
        ''' </summary>
        Private Shared Sub MapXYToLatLong(x As Double, y As Double, lambda0 As Double, ByRef phi As Double,
                                          ByRef lambda As Double)
            'Get the value of phif, the footpoint latitude.
            Dim phif As Double = FootpointLatitude(y)

            ' Unlike the forward mapping, ep2 here is the plain second eccentricity squared; the
            ' cos² factor is applied below using the footpoint latitude.
            Dim ep2 As Double =
                    (Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS, 2.0#) -
                     Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS, 2.0#)) /
                    Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS, 2.0#)

            'Precalculate nu2
            Dim cf As Double = Math.Cos(phif)
            Dim nuf2 As Double = ep2 * Math.Pow(cf, 2.0#)

            'Precalculate N
            Dim Nf As Double = Math.Pow(Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_A_MAJOR_AXIS, 2.0#) /
                               (Miscellaneous.WGS84_ELLIPSOID_MODEL_SM_B_MINOR_AXIS * Math.Sqrt(1.0# + nuf2))
            ' Nfpow is multiplied by Nf before each fraction, so each one gets the matching power
            ' of Nf without Math.Pow. Reordering these steps would pair fractions with the wrong
            ' powers.
            Dim Nfpow As Double = Nf

            'Precalculate tf
            Dim tf As Double = Math.Tan(phif)
            Dim tf2 As Double = tf * tf
            Dim tf4 As Double = tf2 * tf2

            'Precalculate fractional coefficients for x**n in the equations
            'below to simplify the expressions for latitude and longitude.
            Dim x1frac As Double = 1.0# / (Nfpow * cf)

            Nfpow *= Nf  'now equals Nf**2
            Dim x2frac As Double = tf / (2.0# * Nfpow)

            Nfpow *= Nf  'now equals Nf**3
            Dim x3frac As Double = 1.0# / (6.0# * Nfpow * cf)

            Nfpow *= Nf  'now equals Nf**4
            Dim x4frac As Double = tf / (24.0# * Nfpow)

            Nfpow *= Nf  'now equals Nf**5
            Dim x5frac As Double = 1.0# / (120.0# * Nfpow * cf)

            Nfpow *= Nf  'now equals Nf**6
            Dim x6frac As Double = tf / (720.0# * Nfpow)

            Nfpow *= Nf  'now equals Nf**7
            Dim x7frac As Double = 1.0# / (5040.0# * Nfpow * cf)

            Nfpow *= Nf  'now equals Nf**8
            Dim x8frac As Double = tf / (40320.0# * Nfpow)

            'Precalculate polynomial coefficients for x**n.
            '-- x**1 does not have a polynomial coefficient.
            Dim x2poly As Double = -1.0# - nuf2
            ' Even-power terms correct the latitude and odd-power terms build the longitude. With
            ' x = 0, phi equals the footpoint latitude and lambda equals lambda0.
            Dim x3poly As Double = -1.0# - 2 * tf2 - nuf2
            Dim x4poly As Double = 5.0# + 3.0# * tf2 + 6.0# * nuf2 - 6.0# * tf2 * nuf2 - 3.0# * (nuf2 * nuf2) -
                                   9.0# * tf2 *
                                   (nuf2 * nuf2)
            Dim x5poly As Double = 5.0# + 28.0# * tf2 + 24.0# * tf4 + 6.0# * nuf2 + 8.0# * tf2 * nuf2
            Dim x6poly As Double = -61.0# - 90.0# * tf2 - 45.0# * tf4 - 107.0# * nuf2 + 162.0# * tf2 * nuf2
            Dim x7poly As Double = -61.0# - 662.0# * tf2 - 1320.0# * tf4 - 720.0# * (tf4 * tf2)
            Dim x8poly As Double = 1385.0# + 3633.0# * tf2 + 4095.0# * tf4 + 1575.0# * (tf4 * tf2)

            'Calculate latitude
            phi = phif + x2frac * x2poly * (x * x) + x4frac * x4poly * Math.Pow(x, 4.0#) +
                  x6frac * x6poly *
                  Math.Pow(x, 6.0#) + x8frac * x8poly * Math.Pow(x, 8.0#)

            'Calculate longitude
            lambda = lambda0 + x1frac * x + x3frac * x3poly * Math.Pow(x, 3.0#) + x5frac * x5poly * Math.Pow(x, 5.0#) +
                     x7frac * x7poly *
                     Math.Pow(x, 7.0#)
        End Sub

        ''' <summary>
        ''' Derives the zone from longitude: −75° gives floor(105/6)+1 = 18, and 3° gives
        ''' floor(183/6)+1 = 31. The zone is returned so callers can keep it for the inverse
        ''' conversion.
        ''' </summary>
        Public Shared Function LatLongToUTMXY(latitude As Double, longitude As Double, ByRef x As Double,
                                              ByRef y As Double) As Integer
            Dim zone As Integer = CInt(Math.Floor((longitude + 180.0#) / 6.0#) + 1)

            Return LatLongToUTMXY(latitude, longitude, zone, x, y)
        End Function

        Public Shared Function LatLongToUTMXY(latitude As Double, longitude As Double, zone As Integer, ByRef x As Double,
                                              ByRef y As Double) As Integer
            ' Degrees are converted to radians here because the mapping and the central meridian
            ' both work in radians.
            MapLatLongToXY(latitude * Math.PI / 180.0#, longitude * Math.PI / 180.0#, UTMCentralMeridian(zone), x, y)

            ' Scaling by 0.9996 and adding the 500,000 m false easting puts points on the central
            ' meridian at x = 500,000.
            x = x * UTM_SCALE_FACTOR + 500000.0#
            y = y * UTM_SCALE_FACTOR

            ' Southern latitudes give negative y, and adding 10,000,000 keeps the northing
            ' positive. The returned values do not record the hemisphere, so callers must pass it
            ' to UTMXYToLatLong.
            If (y < 0.0#) Then y = y + 10000000.0#

            Return zone
        End Function

        ''' <summary>
        ''' Reverses LatLongToUTMXY in the opposite order: remove the offsets, divide by the scale
        ''' factor, map back, then convert to degrees.
        ''' </summary>
        Public Shared Sub UTMXYToLatLong(x As Double, y As Double, zone As Integer, isInSouthernHemisphere As Boolean,
                                         ByRef latitude As Double, ByRef longitude As Double)
            Dim cmeridian As Double

            ' The false easting comes off before dividing by the scale factor, because the forward
            ' path scaled first and added the offset last.
            x -= 500000.0#
            x /= UTM_SCALE_FACTOR

            ' If in southern hemisphere, adjust y to make it relative to equator
            If (isInSouthernHemisphere) Then y -= 10000000.0#

            ' A southern northing of 9,000,000 becomes −1,000,000 before this division, giving a
            ' point south of the equator.
            y /= UTM_SCALE_FACTOR

            cmeridian = UTMCentralMeridian(zone)
            MapXYToLatLong(x, y, cmeridian, latitude, longitude)

            'Convert from radians to degrees
            latitude = latitude * (180.0# / Math.PI)
            longitude = longitude * (180.0# / Math.PI)
        End Sub

        ''' <summary>
        ''' Returns True only when the data source has both SVFlux and SVSolid and at least one soil
        ''' has initial dewatering enabled. The first matching soil ends the scan, and an empty soil
        ''' list returns False.
        ''' </summary>
        Public Shared Function HasInitialDewatering(objSYMENIAModel As Model.LanroRenModel) As Boolean
            If objSYMENIAModel.svFEModelDataSource.HasSVFlux() AndAlso objSYMENIAModel.svFEModelDataSource.HasSVSolid() Then
                For i = 0 To objSYMENIAModel.svFEModelDataSource.SoilInfoList.Count - 1
                    Dim s = objSYMENIAModel.svFEModelDataSource.SoilInfoList(i)
                    ' Only Weibull and power-function soils have the flag checked, each in its own
                    ' settings object; soils of any other model type are skipped.
                    If s.SoilModelType = SVSFEModels.Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION Then
                        If s.SoilSettings_SD_WB.blnIncludeInitialDewatering = True Then
                            Return True
                        End If
                    ElseIf s.SoilModelType = SVSFEModels.Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION Then
                        If s.SoilSettings_SD_Power_Function.blnIncludeInitialDewatering = True Then
                            Return True
                        End If
                    End If
                Next
            End If

            Return False
        End Function

    End Class

End Namespace
