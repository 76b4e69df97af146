' Traces the water table along a cutting plane from scattered PWP data points and returns it as a
' 2D polyline in the plane's local coordinates. Slice3dTo2d builds a Kriging interpolator when the
' PWP initial condition asks for one. It then samples evenly spaced XY points where the plane
' crosses the points' bounding box, and for each point finds by bisection the elevation where the
' interpolated PWP changes sign. SamplePwp is the single place where PWP is evaluated, using
' either Kriging or spline interpolation. ExtrapolationNeeded is shared state that any sample can
' switch on, and it widens every later search.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Converters
    Public Class DiscretePointsToWaterTable
        Private ReadOnly dataSource As SVSFEModels.SYMENIAFrontEndModelSource
        Private ReadOnly dp As SVSFEModels.EvneRa.Common.Slope_DEF.DiscretePoints
        Private ReadOnly dpBb As BoundingBox3d
        ''' <summary>
        ''' Set when any sample has positive PWP at the top of the points' bounding box, and never
        ''' cleared by this class. From then on, every search, including those in later Slice3dTo2d
        ''' calls, extends up to the model's top elevation.
        ''' </summary>
        Public ExtrapolationNeeded As Boolean = False

        Public Sub New(dataSource As SVSFEModels.SYMENIAFrontEndModelSource, discretePoints As SVSFEModels.EvneRa.Common.Slope_DEF.DiscretePoints)
            Me.dataSource = dataSource
            Me.dp = discretePoints
            Me.dpBb = New BoundingBox3d(dp.xMin, dp.xMax, dp.yMin, dp.yMax, dp.zMin, dp.zMax)
        End Sub

        ''' <summary>
        ''' When no transform is given, the plane's own local-coordinate transform is used. The
        ''' result is an empty polyline when the plane does not cross the bounding box at exactly
        ''' two points.
        ''' </summary>
        Public Function Slice3dTo2d(plane As Plane3d, Optional ByVal transform As Matrix4d = Nothing) As Polyline2d
            If transform Is Nothing Then
                transform = plane.GetTransformToLocalCoords()
            End If
            Dim icPWP As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS = dataSource.InitialCondition(SVSFEModels.SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
            Dim newk As NativeAlgorithms.Kriging4d = Nothing
            Dim result As New Polyline2d
            Try
                If icPWP.DiscreteInterpolationIndex = SVSFEModels.EvneRa.Common.Constant.DISCRETE_INTERPOLATION_METHOD_INDEX.Kriging Then
                    ' The Kriging model receives each discrete point's coordinates together with
                    ' its pUw value. It uses a spherical variogram and the points' neighbour
                    ' settings, and it is cached once before sampling starts. For spline
                    ' interpolation, newk stays Nothing.
                    newk = New NativeAlgorithms.Kriging4d(dp.nVertex, 1, SVSFEModels.GeneralDEF.ToNative(SVSFEModels.GeneralDEF.KRIGGING_VARIOGRAM.SPHERICAL), SVSFEModels.GeneralDEF.ToNative(dp.kPointSelection))
                    newk.NumNearestPoints = dp.kNumberOfPoints
                    newk.PointsRadius = dp.kPointRadius
                    For i As Integer = 0 To dp.nVertex - 1
                        With dp.pVertex(i)
                            newk.SetDataPoint(i, .X, .Y, .Z, dp.pUw(i))
                        End With
                    Next
                    newk.Cache()
                End If
                Dim pointsAlongPlane As List(Of Vector2d) = PointsAlongPlaneXy(plane)
                Dim waterTableLineWithoutCuts As New Polyline3d
                Dim upperElevLimit As Double = dataSource.ModelGeometricBoundingBox.MaxZ
                For Each xyPointAlongPlane As Vector2d In pointsAlongPlane
                    Dim wtElev As Double = CalcWaterTableLevel(icPWP, newk, xyPointAlongPlane, upperElevLimit)
                    ' A sample where no sign change was found is placed at the model's top
                    ' elevation instead of being dropped, so the line keeps one vertex per sample.
                    waterTableLineWithoutCuts.Add(New Vector3d(xyPointAlongPlane.X, xyPointAlongPlane.Y, If(Double.IsNaN(wtElev), upperElevLimit, wtElev)))
                Next
                Dim slicedWaterTableLine2d As New Polyline2d
                For Each p As Vector3d In waterTableLineWithoutCuts
                    slicedWaterTableLine2d.Add((transform * p).ToVector2d())
                Next
                ' The Douglas-Peucker tolerance is one five-thousandth of the length of the
                ' bounding box's Delta: a length of 500 gives 0.1.
                result.AddRange(SYMENIAUtilities.algo.LineSimplification.DouglasPeucker(slicedWaterTableLine2d, dpBb.Delta.Length() / 5000))
            Finally
                ' The native Kriging object is disposed even when sampling throws.
                newk?.Dispose()
            End Try
            Return result
        End Function

        Private Function PointsAlongPlaneXy(plane As Plane3d) As List(Of Vector2d)
            Dim bb As BoundingBox2d = dpBb.ToBoundingBox2d
            Dim planeP As Vector2d = plane.Point.ToVector2d()
            Dim planeN As Vector2d = plane.Normal.ToVector2d()
            Dim planeXYZ As Polygon2d = bb.IntersectWithLine(plane.A, plane.B, plane.D)
            If planeXYZ IsNot Nothing AndAlso planeXYZ.Count = 2 Then
                ' Ordered along (N.Y, -N.X), the local x axis of GetTransformToLocalCoords, so the
                ' samples run in increasing local x.
                Dim df = planeXYZ.OrderBy(Function(p) (p - planeP).Dot(New Vector2d(planeN.Y, -planeN.X)))
                ' 1024 intervals give 1025 samples, with both intersection points included.
                Const nSamples As Integer = 1024
                Dim spacing As Vector2d = (df(1) - df(0)) / nSamples
                Dim result As New List(Of Vector2d)
                For i As Integer = 0 To nSamples
                    result.Add(df(0) + spacing * i)
                Next
                Return result
            Else
                Return New List(Of Vector2d)
            End If
        End Function

        ''' <summary>
        ''' The search runs from the points' lowest elevation up to their top, or up to
        ''' upperElevLimit once extrapolation is on. Each step samples just above and just below the
        ''' midpoint, at a fixed offset of one 2048th of the starting range. A non-positive value
        ''' above with a non-negative value below marks the water table. A non-positive value below
        ''' moves the top of the range down past the midpoint; otherwise the bottom moves up past
        ''' it. For a range of 0 to 2048, the first samples are at 1025 and 1023. NaN means no
        ''' crossing was found or a sample failed.
        ''' </summary>
        Private Function CalcWaterTableLevel(icPWP As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                             newk As NativeAlgorithms.Kriging4d,
                                             samplePoint As Vector2d,
                                             upperElevLimit As Double) As Double
            Dim newSamplePoint As New Vector2d(samplePoint)
            'Sample at max elev
            Dim valAtMaxElev As Double = SamplePwp(icPWP, newk, newSamplePoint, dpBb.MaxZ())
            If valAtMaxElev > 0.0 Then
                ExtrapolationNeeded = True
            End If
            Dim minWtElev As Double = dpBb.MinZ()
            Dim maxWtElev As Double = If(ExtrapolationNeeded, upperElevLimit, dpBb.MaxZ())
            'Bisect
            Dim bisectEps As Double = (maxWtElev - minWtElev) / 2048
            While minWtElev < maxWtElev
                Dim midWtElev As Double = (maxWtElev + minWtElev) / 2.0
                Dim zp As Double = midWtElev + bisectEps
                Dim zn As Double = midWtElev - bisectEps
                Dim valToRight As Double = SamplePwp(icPWP, newk, newSamplePoint, zp)
                Dim valToLeft As Double = SamplePwp(icPWP, newk, newSamplePoint, zn)
                If Double.IsNaN(valToRight) OrElse Double.IsNaN(valToLeft) Then
                    Return Double.NaN
                End If
                If valToRight <= 0 AndAlso valToLeft >= 0 Then
                    Return midWtElev
                ElseIf valToLeft <= 0 Then
                    maxWtElev = zn
                ElseIf valToRight >= 0 Then
                    minWtElev = zp
                Else
                    Return Double.NaN
                End If
            End While
            Return Double.NaN
        End Function

        ''' <summary>
        ''' Kriging evaluation needs the cached newk, and spline evaluation reads its coefficient
        ''' from the slope-analysis settings. Any other interpolation method throws.
        ''' </summary>
        Private Function SamplePwp(icPWP As SVSFEModels.SYMENIAInitialConditions.INITIAL_CONDITIONS,
                                   newk As NativeAlgorithms.Kriging4d,
                                   samplePoint As Vector2d,
                                   z As Double) As Double
            Dim val As Double
            If icPWP.DiscreteInterpolationIndex = SVSFEModels.EvneRa.Common.Constant.DISCRETE_INTERPOLATION_METHOD_INDEX.Kriging Then
                val = SVSFEModels.PWP.CalculatePWP_3D_basedOn_DiscretePoints_and_Kriging(icPWP, dp, newk, dataSource, samplePoint.X, samplePoint.Y, z)
            ElseIf icPWP.DiscreteInterpolationIndex = SVSFEModels.EvneRa.Common.Constant.DISCRETE_INTERPOLATION_METHOD_INDEX.Spline Then
                val = SVSFEModels.PWP.CalculatePWP_3D_basedOn_DiscretePoints_and_SplineCoefficient(icPWP, dp, dataSource.GlobalModelSettings.SlopeAnalysisSettings.PWP_SplineCoefficient, dataSource, samplePoint.X, samplePoint.Y, z)
            Else
                Throw New Exception("Unsupported PWP IC type for this function")
            End If
            Return val
        End Function

    End Class
End Namespace
