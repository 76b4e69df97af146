' Builds a gridded water-table surface from scattered elevation points: piezometer readings at a
' given time, borehole water points and geometry node points. The constructor only stores its
' arguments, and all work happens in Execute. Execute collects the points through BuildInputPoints
' and sizes an invalidated grid around them with CreateOutputGrid. It then fills each grid point
' either by a thin-plate spline solved once up front or by a kriging engine loaded once and
' disposed at the end. DepthWarning is raised during point collection when a piezometer reading
' lies below its tip.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.NativeAlgorithms
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF

Namespace CalroTec.Algorithms
Public Class WaterTableFromPiezoBuilder
    ''' <summary>
    ''' Ignore keeps only in-band readings; UseNearest also accepts out-of-band ones, which are
    ''' still limited by the maximum interpolation distance.
    ''' </summary>
    Public Enum OutOfBandOptions
        Ignore = 0
        UseNearest = 1
    End Enum

    Public Sub New(piezos As IEnumerable(Of Piezometer), bores As IEnumerable(Of Borehole), scatter As IEnumerable(Of GeometryNode),
                   time As Double, expansionFactor As Double, resolution As Double,
                   outOfBand As OutOfBandOptions, maxInterpDistance As Double, krigOptions As KrigingOptions)
        _piezos = piezos
        _bores = bores
        _scatter = scatter

        _time = time
        _expansion = expansionFactor
        _res = resolution

        _oob = outOfBand
        _maxInterpDistance = maxInterpDistance
        _krigOptions = krigOptions
    End Sub

    ''' <summary>
    ''' Both callbacks are optional; Execute checks each one for Nothing before calling it, once per
    ''' grid point.
    ''' </summary>
    Public UpdateProgress As Action(Of Integer) = Nothing
    Public IsAbortRequested As Func(Of Boolean) = Nothing

    ''' <summary>
    ''' Throws on the first piezometer with an invalid position. The tip check runs for every
    ''' piezometer, even one whose reading was rejected, so the warning can come from a point that
    ''' is not in the returned list.
    ''' </summary>
    Public Shared Function PiezosToScatter(piezos As IEnumerable(Of Piezometer), time As Double, outOfBand As OutOfBandOptions, maxInterpDistance As Double) As (points As List(Of Vec3), depthWarning As Boolean)
        Dim belowTip = False
        Dim points As New List(Of Vec3)
        For Each p In piezos
            If Not p.Position.Valid Then Throw New Exception($"Piezometer '{p.Name}' position is undefined")

            Dim lerpRes = p.BuildElevationQuery.GetLerp(time, 0.0001)

            If lerpRes.InBand OrElse outOfBand = OutOfBandOptions.UseNearest Then
                If lerpRes.InterpDistance <= maxInterpDistance Then
                    points.Add(New Vec3(p.Position.X, p.Position.Y, lerpRes.Z))
                End If
            End If

            ' The 0.001 margin treats a level within a thousandth of the tip (top elevation minus
            ' length) as below it.
            If lerpRes.Z - 0.001 < p.TopElevation - p.Length Then
                belowTip = True
            End If
        Next

        Return (points, belowTip)
    End Function

    Public Shared Function BoreWaterToScatter(bores As IEnumerable(Of Borehole)) As List(Of Vec3)
        Return bores.Where(Function(bore) bore.WaterPoint.HasValue).Select(Function(bore) bore.WaterPoint.Value).ToList
    End Function

    Public Function Execute(splines As Boolean) As RegularGrid3
        'build input points
        Dim inputs As List(Of Vec3) = BuildInputPoints()

        'build output grid
        Dim res As RegularGrid3 = CreateOutputGrid(inputs)

        Dim kriger As Kriging3d = Nothing
        Dim coeffs As SPLINE_COEFFICIENT = Nothing
        If splines Then
            coeffs = CalcSplineCoefficients(inputs)
        Else
            kriger = MakeKriger(inputs)
        End If

        ' The Finally disposes the kriging engine on every exit, including abort and exceptions;
        ' in spline mode kriger is Nothing, so the null-conditional call does nothing.
        Try
            Dim i As Integer = -1
            For y = 0 To res.NumPointsY - 1
                For x = 0 To res.NumPointsX - 1
                    i += 1
                    ' Aborting yields Nothing rather than a partly filled grid.
                    If IsAbortRequested IsNot Nothing AndAlso IsAbortRequested() Then
                        Return Nothing
                    End If

                    Dim pt = res.GetPointXY(x, y)
                    If splines Then
                        res(x, y) = CalcSplineInterpValue(inputs, coeffs, pt)
                    Else
                        res(x, y) = kriger.CalculateSinglePoint(pt.X, pt.Y)
                    End If

                    If UpdateProgress IsNot Nothing Then UpdateProgress(i \ res.Elevs.Length)
                Next
            Next
        Finally
            kriger?.Dispose()
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Solves the thin-plate spline system: count weights on the kernel r² ln r plus a plane a + bx
    ''' + cy. The matrix is square with count+3 rows. The last three rows force the weights to sum
    ''' to zero and to have zero x and y moments. After the LU solve, zCoef holds the weights at
    ''' 0..count-1 and the plane terms at count, count+1 and count+2.
    ''' </summary>
    Private Function CalcSplineCoefficients(points As List(Of Vec3)) As SPLINE_COEFFICIENT
        Dim count As Integer = points.Count
        Dim xCoef(count - 1) As Double
        Dim yCoef(count - 1) As Double
        Dim zCoef(count + 2) As Double
        For i = 0 To count - 1
            xCoef(i) = points(i).X
            yCoef(i) = points(i).Y
            zCoef(i) = points(i).Z
        Next
        zCoef(count) = 0.0
        zCoef(count + 1) = 0.0
        zCoef(count + 2) = 0.0

        Dim A(count + 2, count + 2) As Double
        For i = 0 To count - 1
            For j = 0 To count - 1
                Dim rr As Double = Math.Sqrt((xCoef(i) - xCoef(j)) ^ 2 + (yCoef(i) - yCoef(j)) ^ 2)
                Dim v As Double
                ' r² ln r tends to 0 as r approaches 0, so the diagonal and coincident points take
                ' 0 instead of Log(0).
                If rr <> 0 Then v = rr * rr * Math.Log(rr) Else v = 0
                A(i, j) = v
            Next
            A(i, count) = 1.0
            A(i, count + 1) = xCoef(i)
            A(i, count + 2) = yCoef(i)
        Next
        For i = count To count + 2
            ' The side-condition rows mirror the plane columns: sum of weights, of weight * x and of
            ' weight * y are zero.
            For j = 0 To count + 2
                A(i, j) = A(j, i)
            Next
            ' Zeroing from the diagonal onward, together with copying from earlier rows that were
            ' already zeroed, leaves the lower-right 3 by 3 block all zero.
            For j = i To count + 2
                A(i, j) = 0.0
            Next

        Next

        Dim ir(count + 2) As Integer
        Dim d As Double
        LinearAlgebra.MatLUd(A, ir, d)
        LinearAlgebra.MatLUSolved(A, ir, zCoef)
        Return New SPLINE_COEFFICIENT() With {.a = A, .b = zCoef, .abn = count}
    End Function

    ''' <summary>
    ''' Needs the same point list, in the same order, that CalcSplineCoefficients received, because
    ''' weights are matched to points by index.
    ''' </summary>
    Private Function CalcSplineInterpValue(points As List(Of Vec3), coeffs As SPLINE_COEFFICIENT, xy As Vec2) As Double
        Dim nzCoef As Integer = coeffs.abn + 2
        Dim r As Double = 0
        For i = 0 To points.Count - 1
            Dim dist As Double = xy.DistanceTo(points(i).ToVec2)
            If dist <> 0.0 Then
                r += coeffs.b(i) * dist * dist * Math.Log(dist)
            End If
        Next
        ' abn is the point count, so nzCoef - 2, nzCoef - 1 and nzCoef index the constant, x and y
        ' terms stored after the weights.
        r += coeffs.b(nzCoef - 2) + coeffs.b(nzCoef - 1) * xy.X + coeffs.b(nzCoef) * xy.Y
        Return r
    End Function

    ''' <summary>
    ''' Points are loaded by index, then Cache is called once before the engine is used for
    ''' per-point queries.
    ''' </summary>
    Private Function MakeKriger(points As List(Of Vec3)) As Kriging3d
        Dim kriger As New Kriging3d(points.Count, _krigOptions.DriftType, GeneralDEF.ToNative(_krigOptions.Variogram), GeneralDEF.ToNative(_krigOptions.PointSelection)) With {
            .NumNearestPoints = _krigOptions.NumPoints,
            .PointsRadius = _krigOptions.PointRadius,
            .PointsRadiusElevScale = _krigOptions.RadiusElevScale,
            .PowerSlope = _krigOptions.PowerSlope,
            .PowerExponent = _krigOptions.PowerExponent,
            .Range = _krigOptions.Range,
            .Sill = _krigOptions.Sill,
            .Nugget = _krigOptions.ZeroValue
        }
        For i = 0 To points.Count - 1
            Dim p = points(i)
            kriger.SetDataPoint(i, p.X, p.Y, p.Z)
        Next
        kriger.Cache()

        Return kriger
    End Function

    ''' <summary>
    ''' Only ever set to True, so it stays raised across repeated Execute calls on one instance.
    ''' </summary>
    Public DepthWarning As Boolean = False

    Private Function BuildInputPoints() As List(Of Vec3)
        'piezometers
        Dim piezoResult = PiezosToScatter(_piezos, _time, _oob, _maxInterpDistance)
        ' The piezometer list is appended to in place, so the final order is piezometers, then
        ' boreholes, then geometry node points.
        Dim points As List(Of Vec3) = piezoResult.points

        'boreholes
        points.AddRange(BoreWaterToScatter(_bores))

        If piezoResult.depthWarning Then
            DepthWarning = True
        End If

        'points and meshes
        points.AddRange(_scatter.SelectMany(Function(gn) gn.PointsCurrent).Select(Function(sp) sp.ToVec3))

        ' Fewer than four points stops the run before any grid is built.
        If points.Count < 4 Then Throw New Exception("Insufficient data to generate water surface.")
        Return points
    End Function

    Private _piezos As IEnumerable(Of Piezometer)
    Private _bores As IEnumerable(Of Borehole)
    Private _scatter As IEnumerable(Of GeometryNode)

    Private _time As Double
    Private _expansion As Double
    Private _res As Double

    Private _oob As OutOfBandOptions
    Private _maxInterpDistance As Double
    Private _krigOptions As KrigingOptions
    ''' <summary>
    ''' Grows the 2D extent of the inputs by (expansionFactor × 100 - 100) percent, so 1.2 passes
    ''' 20. The cell sizes are scaled by the square root of the aspect ratio, so resX × resY equals
    ''' resolution². For a 400 by 100 box at resolution 10, the ratio is 4, resX is 20, resY is 5,
    ''' and nx = ny = 20. Both counts are always sqrt(DeltaX·DeltaY)/resolution before rounding.
    ''' </summary>
    Private Function CreateOutputGrid(points As List(Of Vec3)) As RegularGrid3
        'create output grid
        Dim bbox As BoundingBox2d = New BoundingBox3d(points).ToBoundingBox2d
        bbox.IncreaseByPercent(_expansion * 100.0 - 100.0)
        Dim sfMul = bbox.DeltaX / bbox.DeltaY
        Dim resX As Double = _res * Math.Sqrt(sfMul)
        Dim resY As Double = _res / Math.Sqrt(sfMul)
        Dim nx As Integer = CInt(bbox.DeltaX / resX)
        Dim ny As Integer = CInt(bbox.DeltaY / resY)
        Dim res As New RegularGrid3(bbox, nx, ny)
        ' Every elevation starts invalid, and Execute overwrites each grid point.
        res.InvalidateElevations()
        Return res
    End Function
End Class
End Namespace
