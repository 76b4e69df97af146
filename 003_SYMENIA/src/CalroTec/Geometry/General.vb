Imports SYMENIA.GFX
Imports System.Threading
Imports System.Threading.Tasks

Namespace CalroTec.Geometry

    ''' <summary>
    ''' Numeric tolerances and comparisons, mesh building and caching, and lat/long reprojection
    ''' shared across the geometry code.
    ''' </summary>
    Public Module General

#Region "Constants"

        Public Const M_SQRT2 As Double = 1.414213562373095
        Public Const M_SQRT1_2 As Double = 0.7071067811865476
        Public Const M_SQRT3 As Double = 1.732050807568877
        Public Const M_SQRT1_3 As Double = 0.5773502691896258

        '
        ' Constants associated with Lengths
        '
        Public EPSILON As Double = 1.0E-12
        ''' <summary>
        ''' These limits are about one hundredth of Single.MaxValue in magnitude.
        ''' </summary>
        Public SMALLLIMIT As Single = -3.4028236E+36F
        Public BIGLIMIT As Single = 3.4028236E+36F

        ''' <summary>
        ''' POW10(n) = 10^n, POW10M(n) = 10^-n and POW10MHALF(n) = 0.5 * 10^-n, each for n from 0 to
        ''' 20; any other index throws.
        ''' </summary>
        Public POW10() As Double = {1.0, 10.0, 100.0, 1000.0, 10000.0, 100000.0, 1000000.0, 1.0E+07, 1.0E+08, 1.0E+09, 1.0E+10, 1.0E+11, 1.0E+12, 1.0E+13, 1.0E+14, 1.0E+15, 1.0E+16, 1.0E+17, 1.0E+18, 1.0E+19, 1.0E+20}
        Public POW10M As Double() = {1.0, 0.1, 0.01, 0.001, 0.0001, 0.00001, 0.000001, 1.0E-07, 1.0E-08, 1.0E-09, 1.0E-10, 1.0E-11, 1.0E-12, 1.0E-13, 1.0E-14, 1.0E-15, 1.0E-16, 1.0E-17, 1.0E-18, 1.0E-19, 1.0E-20}
        Public POW10MHALF As Double() = {0.5, 0.05, 0.005, 0.0005, 0.00005, 0.000005, 0.0000005, 5.0E-08, 5.0E-09, 5.0E-10, 5.0E-11, 5.0E-12, 5.0E-13, 5.0E-14, 5.0E-15, 5.0E-16, 5.0E-17, 5.0E-18, 5.0E-19, 5.0E-20, 5.0E-21}

#End Region

#Region "General Functions"


        ''' <summary>
        ''' Makes a mesh suitable for adding to an SVTM or Scene object from a list of points and indices
        ''' </summary>
        ''' <param name="points">List of Vector3d points. If Nothing is passed, an empty Mesh is returned (0 points).</param>
        ''' <param name="inds">List of integers. If points is specified and inds = Nothing, the points are used directly
        ''' as a triangle mesh.</param>
        ''' <param name="invalidInd">Index of first offending index if one is out of range, -1 if no offending indices.
        ''' This value only has meaning if the method returns a non-Nothing Mesh.</param>
        ''' <returns>Returns a Mesh object or Nothing if any indices are an invalid index.</returns>
        ''' <remarks></remarks>
        Public Function MakeMesh(points As IList(Of Vector3d), inds As IList(Of Integer), _
                                 ByRef invalidInd As Integer) As Mesh
            ' invalidInd is only written when inds is supplied; otherwise the caller's value is
            ' left unchanged.
            If points Is Nothing Then Return New Mesh(0)

            Dim mesh As Mesh = Nothing

            If inds Is Nothing Then
                mesh = New Mesh(points.Count)
            Else
                mesh = New Mesh(points.Count, inds.Count)
            End If

            For i As Integer = 0 To points.Count - 1
                Dim p As Vector3d = points(i)
                mesh.Points(i) = New Vec3(p.X, p.Y, p.Z)
            Next

            If inds IsNot Nothing Then
                invalidInd = -1 ' will contain first index with an invalid value.
                For i As Integer = 0 To inds.Count - 1
                    ' Only indices at or past points.Count count as invalid. Each is replaced by
                    ' the last point's index, e.g. 5 with 3 points becomes 2, and the mesh is
                    ' still returned.
                    If inds(i) < points.Count Then
                        mesh.Inds(i) = inds(i)
                    Else
                        If invalidInd = -1 Then invalidInd = i
                        mesh.Inds(i) = points.Count - 1
                    End If
                Next
            End If

            Return mesh
        End Function

        Public Function MakeAndCacheMeshGfx(points As IList(Of Vector3d), inds As IList(Of Integer)) As MeshIntermediateCache
            ' The literal 0 goes to the ByRef parameter, so any invalid-index report is discarded.
            Dim mic As New MeshIntermediateCache(General.MakeMesh(points, inds, 0))
            mic.Cache()
            Return mic
        End Function

        ''' <summary>
        ''' Makes a 'MeshGfx' asynchronously (if necessary) by dispatching work to a ThreadPool thread.
        ''' </summary>
        ''' <param name="mesh">The mesh to make the MeshGfx from.</param>
        ''' <returns></returns>
        ''' <remarks>The mesh to be cached must NOT be modified until this 
        ''' method is complete or MeshGfx.ReleaseWriteLock() is called.</remarks>
        Public Function MakeMeshIntermediateCacheAsync(mesh As Mesh, Optional textureTransform As Double() = Nothing) As MeshIntermediateCache
            Dim mic As New MeshIntermediateCache(mesh)
            ' Meshes under 1000 points are cached synchronously on the calling thread.
            If mesh.Points.Count < 1000 Then
                ' Directly cache the puppy if sufficiently small
                If textureTransform IsNot Nothing Then
                    mic.SetTextureTransform(textureTransform)
                End If
                mic.Cache()
            Else
                ' 'Create' in a new thread. NOTE: we still want to lock the mesh while it's being formed
                ' in separate thread. We thus issue a wait on the main thread until the separate thread
                ' is done with SetMesh, which returns immediately once a write lock is acquired, 
                ' but the mesh itself will be Nothing until caching is completed.
                Dim mre As New ManualResetEventSlim(False)
                ' The worker takes the write lock before signalling mre, and mre.Wait keeps this
                ' method from returning until that lock is held. Callers that lock mic therefore
                ' wait for caching to finish.
                Task.Factory.StartNew(
                     Sub()
                         mic.AcquireWriteLock()
                         mre.Set()
                         Try
                             If textureTransform IsNot Nothing Then
                                 mic.SetTextureTransform(textureTransform)
                             End If
                             mic.Cache()
                         Finally
                             ' Released in Finally so a failing Cache cannot leave mic locked; the
                             ' exception then stays inside the task.
                             mic.ReleaseWriteLock()
                         End Try
                     End Sub, TaskCreationOptions.LongRunning)
                mre.Wait()
            End If
            Return mic
        End Function

        ''' <summary>
        ''' Scales each axis about the origin, e.g. (2, 3, 4) with factors (1, 1, 0.5) becomes (2,
        ''' 3, 2).
        ''' </summary>
        Public Sub ScaleMesh(mesh As Mesh, scaleX As Double, scaleY As Double, scaleZ As Double)
            For i As Integer = 0 To mesh.Points.Count - 1
                Dim p As Vec3 = mesh.Points(i)
                mesh.Points(i) = New Vec3(p.X * scaleX, p.Y * scaleY, p.Z * scaleZ)
            Next

        End Sub

        Public Function ProjectLatLong(lat As Double, lon As Double, epsgCode As Integer) As Vec2

            ' Input is always taken as NAD83 geographic degrees, whatever the target EPSG code.
            Dim srcProj As DotSpatial.Projections.ProjectionInfo = DotSpatial.Projections.KnownCoordinateSystems.Geographic.NorthAmerica.NorthAmericanDatum1983
            Dim destProj As DotSpatial.Projections.ProjectionInfo = DotSpatial.Projections.ProjectionInfo.FromEpsgCode(epsgCode)
            ' DotSpatial expects X before Y, so longitude comes first.
            Dim xy As Double() = New Double() {lon, lat}
            Dim z As Double() = New Double(0) {0}
            ' Reprojects one point starting at index 0; the output is written back into xy.
            DotSpatial.Projections.Reproject.ReprojectPoints(xy, z, srcProj, destProj, 0, 1)
            Return New Vec2(xy(0), xy(1))

        End Function

#End Region

#Region "IsEqual"

        Public Function AreValuesEqual(val1 As Double, val2 As Double) As Boolean
            Return AreValuesEqual(val1, val2, EPSILON)
        End Function

        Public Function AreValuesEqual(val1 As [Single], val2 As [Single]) As Boolean
            ' At Single precision a 1E-12 tolerance is below the spacing of most values, so this
            ' is in effect an exact comparison except very near zero.
            Return AreValuesEqual(val1, val2, CSng(EPSILON))
        End Function

        Public Function AreValuesEqual(val1 As Double, val2 As Double, ByVal tolerance As Double) As Boolean
            ' Both bounds are inclusive, and NaN never compares equal.
            If (val1 >= (val2 - tolerance)) AndAlso (val1 <= (val2 + tolerance)) Then Return True
            Return False
        End Function

        Public Function AreValuesEqual(val1 As [Single], val2 As [Single], ByVal tolerance As [Single]) As Boolean
            If ((val1 >= (val2 - tolerance)) AndAlso (val1 <= (val2 + tolerance))) Then Return True
            Return False
        End Function


        Public Function EquivalentTo(val1 As Double, val2 As Double, decimalPlaces As Integer) As Boolean
            'Rounding off the numbers to the places provided
            Dim v1 As Double, v2 As Double
            ' Both values are rounded, then compared against half a unit in the last place. E.g.
            ' at 2 places, 1.2341 and 1.2344 both give 1.23 and match, while 1.234 and 1.236 give
            ' 1.23 and 1.24, a difference of 0.01, and do not. Math.Round throws above 15 places.
            v1 = Math.Round(val1, decimalPlaces)
            v2 = Math.Round(val2, decimalPlaces)
            'Comparing the numbers to see if they are equal 
            Dim diffTolerance As Double
            diffTolerance = POW10MHALF(decimalPlaces) 'This takes care of upper and lower rounding error
            'Further checking a number 
            If (Math.Abs(v1 - v2)) < diffTolerance Then
                Return True
            Else : Return False
            End If
        End Function

        Public Function EquivalentTo(val1 As [Single], val2 As [Single], decimalPlaces As Integer) As Boolean
            'Rounding off the numbers to the places provided
            Dim v1 As Double, v2 As Double
            v1 = Math.Round(CDbl(val1), decimalPlaces)
            v2 = Math.Round(CDbl(val2), decimalPlaces)
            'Comparing the numbers to see if they are equal 
            Dim diffTolerance As Double
            diffTolerance = POW10MHALF(decimalPlaces) 'This takes care of upper and lower rounding error
            'Further checking a number 
            If (Math.Abs(v1 - v2)) < diffTolerance Then
                Return True
            Else : Return False
            End If
        End Function


        ''' <summary>
        ''' Returns true if the value is contained between two other values, and includes 
        ''' a certain tolerance as well that is tested.
        ''' </summary>
        ''' <param name="val">The value to be tested</param>
        ''' <param name="min">The minimum value of the range</param>
        ''' <param name="max">The maximum value of the range</param>
        ''' <param name="tolerance">The tolerance (added to min and max)</param>
        ''' <returns> True if min - tolerance >= val <= max + tolerance (ranges swapped if needed)</returns>
        ''' <remarks>If min>max the values are swapped as a convenience</remarks>
        Public Function IsValueBetween(val As Double, min As Double, max As Double, tolerance As Double) As Boolean
            ' Swapping lets callers pass the bounds in either order.
            If (min > max) Then
                Dim tmp As Double = min
                min = max
                max = tmp
            End If

            ' Accepts val in [min - tolerance, max + tolerance], e.g. 0..10 with 0.5 accepts 10.4
            ' and rejects -0.6.
            If ((val + tolerance >= min) AndAlso (val - tolerance <= max)) Then Return True

            Return False

        End Function

        ''' <summary>
        ''' Returns true if the value is contained between two other values, and includes 
        ''' a certain tolerance as well that is tested.
        ''' </summary>
        ''' <param name="val">The value to be tested</param>
        ''' <param name="min">The minimum value of the range</param>
        ''' <param name="max">The maximum value of the range</param>
        ''' <param name="tolerance">The tolerance (added to min and max)</param>
        ''' <returns> True if min - tolerance >= val <= max + tolerance (ranges swapped if needed)</returns>
        ''' <remarks>If min>max the values are swapped as a convenience</remarks>
        Public Function IsValueBetween(val As [Single], min As [Single], max As [Single], tolerance As [Single]) As Boolean
            If (min > max) Then
                Dim tmp As [Single] = min
                min = max
                max = tmp
            End If

            If ((val + tolerance >= min) AndAlso (val - tolerance <= max)) Then Return True

            Return False

        End Function

        Public Function IsValidCoordinate(coordinate As Double) As Boolean
            ' Infinities fail the magnitude test and NaN fails explicitly.
            Return Math.Abs(coordinate) < 500000000 AndAlso Not Double.IsNaN(coordinate)
        End Function

        ''' <summary>
        ''' If low exceeds high, the result is always low.
        ''' </summary>
        Public Function Clamp(a As Double, low As Double, high As Double) As Double
            Return Math.Max(low, Math.Min(a, high))
        End Function

        Public Function Clamp(a As [Single], low As [Single], high As [Single]) As [Single]
            Return Math.Max(low, Math.Min(a, high))
        End Function

        Public Function Clamp(a As Integer, low As Integer, high As Integer) As Integer
            Return Math.Max(low, Math.Min(a, high))
        End Function

        ''' <summary>
        ''' Returns 1 for n &lt;= 0. 12! = 479001600 is the largest that fits; 13! overflows Integer
        ''' and throws under checked arithmetic.
        ''' </summary>
        Public Function Factorial(n As Integer) As Integer
            Dim p As Integer = 1
            While (n > 0)
                p *= n
                n -= 1
            End While

            Return p
        End Function

        Public Function AngleDelta(a As Double, b As Double) As Double
            ' Signed shortest turn from a to b in radians, wrapped into [-pi, pi], e.g. from 350
            ' degrees to 10 degrees gives +20 degrees.
            Return Math.Atan2(Math.Sin(b - a), Math.Cos(b - a))
        End Function

#End Region

    End Module

End Namespace
