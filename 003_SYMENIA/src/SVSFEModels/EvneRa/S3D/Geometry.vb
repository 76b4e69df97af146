' Provides the geometry behind 3D slope analysis: at a plan point it finds the base elevation of a
' slip surface or sliding mass from ellipsoids, planar wedges, bedding grids, general weak
' surfaces and a composite bedrock surface, and it traces where wedge planes cut the current 2D
' section. The single-source lookups each return a Z plus a success flag, and the point-in-slip
' and point-in-mass routines combine them by keeping the highest Z. Wedge planes must have their
' A, B, C and D coefficients set by CalculateWedgeEquation before any Z lookup; the moving-wedge
' path does this for each plane it builds. The section-cutting routine samples 100 points along
' the view line and compares each topmost wedge Z with the ground elevation. From that it writes
' one start/end segment per wedge index, clipping ground crossings against region outlines.
' Ground-edge extraction reads the X extent of the 3D-to-2D region polygons and fills that data
' source's edge lists.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.EvneRa.S3D
    ''' <summary>
    ''' Stateless module: every routine works only on its arguments and on the model objects passed
    ''' in, and results come back through ByRef parameters plus a Boolean success flag.
    ''' </summary>
    Public Module Geometry

        ''' <summary>
        ''' Tests the plan point against the ellipsoid footprint and, when inside, returns the lower
        ''' half of the ellipsoid at that point as intersectedZ. On Nothing or on a point outside
        ''' the footprint, intersectedZ is left untouched and False is returned.
        ''' </summary>
        Public Function IsPointWithinEllipsoid_XY_Elliptic(ByVal x As Double, ByVal y As Double, ByVal ellip As Slope_DEF.Ellipsoid, ByRef intersectedZ As Double) As Boolean
            'x==>X0, and y==>Y0 of Ellipsoid
            'ellip.rx ==> lengths a of the Ellipsoid
            'ellip.ry ==> lengths b of the Ellipsoid
            'ellip.rz ==> lengths c of the Ellipsoid
            If ellip Is Nothing Then Return False

            ' Offsets from the ellipsoid centre, so the test below is centred at (x0, y0).
            Dim nx As Double = x - ellip.x0
            Dim ny As Double = y - ellip.y0

            ' Normalised x term. Example: rx = 10 and nx = 6 give 36 / 100 = 0.36.
            Dim power_x As Double = nx * nx / (ellip.rx * ellip.rx)
            Dim power_y As Double
            ' The common exponent of 2 takes the squared form. Any other value of ellip.ny raises
            ' |ny/ry| to that power instead.
            If ellip.ny = 2.0F Then
                power_y = ny * ny / (ellip.ry * ellip.ry)
            Else
                ' With exponent 4 and |ny/ry| = 0.5 the term is 0.0625 instead of 0.25. Larger
                ' exponents therefore make the footprint more box-like in y.
                power_y = (Math.Abs(ny / ellip.ry)) ^ (ellip.ny)
            End If
            Dim Sum As Double = power_x + power_y

            ' The boundary counts as inside. Sum = 1 gives bb = 0 and intersectedZ = z0.
            If Sum <= 1 Then
                ' Sum is at least 0 and at most 1 here, so the square root argument is never
                ' negative.
                Dim bb As Double = Math.Sqrt(1 - Sum)
                ' The minus sign selects the lower surface. Example: rx = 10, ry = 5, offset (6,
                ' 0) gives Sum 0.36, bb 0.8 and intersectedZ = z0 - 0.8 * rz.
                intersectedZ = ellip.z0 - ellip.rz * (bb)
                Return True
            End If
            Return False
        End Function

        ''' <summary>Based on the 2 normal vectors, P and Pr. The condition of the 2 normal vectors is that the plane gose through a point (x0, y0, z0). 
        ''' Pr (dip = 0, dip direction = 90 deg) is the base wedge perpendicular to XY plane and its normal vector is the X direction. 
        ''' When trying to get the substitude wedge function of Pr from wedge function of P, we can get the angle between them and the normal vectors.
        ''' </summary>
        ''' <param name="Wedge"></param>
        ''' <returns></returns>
        Public Function CalculateWedgeEquation(ByRef Wedge As Slope_DEF.Wedge, ByVal rotationAngle As Double) As Boolean
            ' Fills the plane coefficients A, B, C and D from the anchor point, Dip and DipDir,
            ' then derives two tilt angles, AlfaXZ and AlfaYZ, in radians. Only the tilt angles
            ' use rotationAngle. Wedge is ByRef so every value written here lands in the caller's
            ' variable.
            SYMENIAUtilities.Geometry.CalculateWedgePlaneEquation(Wedge.x0, Wedge.y0, Wedge.z0, Wedge.Dip, Wedge.DipDir, Wedge.A, Wedge.B, Wedge.C, Wedge.D)

            ' Dip Mod 90 is near zero for dips of 0 and 90 degrees. At 90 degrees Cos(Dip) is not
            ' exactly zero in floating point, so this guard keeps the tangent below from blowing
            ' up there.
            If Math.Abs(Wedge.Dip Mod 90) < Constant.calculate_error Then
                Wedge.AlfaXZ = 0.0
            Else
                '          x2 = x*Cos(AlfaXZ) + z*Sin(AlfaXZ)
                '          y2 = y
                '          z2 = -x*Sin(AlfaXZ) + z*Cos(AlfaXZ)
                Wedge.AlfaXZ = Math.Atan(Math.Sin(Wedge.Dip / 180 * Math.PI) * Math.Sin((Wedge.DipDir + 90 + rotationAngle) / 180 * Math.PI) / Math.Cos(Wedge.Dip / 180 * Math.PI))
            End If

            ' Same 0/90 degree guard as for AlfaXZ, so both angles are zero together.
            If Math.Abs(Wedge.Dip Mod 90) < Constant.calculate_error Then
                Wedge.AlfaYZ = 0.0
            Else
                '          x2 = x
                '          y2 = y*Sin(AlfaYZ) - z*Cos(AlfaYZ)
                '          z2 = y*Cos(AlfaYZ) + z*Sin(AlfaYZ)
                Wedge.AlfaYZ = Math.Atan(Math.Sin(Wedge.Dip / 180 * Math.PI) * Math.Sin((90 - Wedge.DipDir - 90 - rotationAngle) / 180 * Math.PI) / Math.Cos(Wedge.Dip / 180 * Math.PI))
            End If

            ' Returns True on every path; the callers here ignore the result.
            Return True
        End Function

        ''' <summary>
        ''' Returns the highest plane Z among enabled wedges at (x, y) and the index of the wedge
        ''' that gives it. A Nothing list or no enabled flag returns False before highestZ is reset.
        ''' Otherwise the result is True even if every Z is NaN, in which case baseWedgeIndex stays
        ''' -1 and highestZ stays Double.MinValue.
        ''' </summary>
        Public Function GetPointZ_From_Wedges(ByVal x As Double, ByVal y As Double, ByVal wedgeList As List(Of Slope_DEF.Wedge), ByVal enabledWedges As SlipEnabledFlags, ByRef baseWedgeIndex As Integer, ByRef highestZ As Double) As Boolean
            baseWedgeIndex = -1

            If wedgeList Is Nothing OrElse Not enabledWedges.AnyEnabled Then Return False

            Dim onePointZ As Double

            highestZ = Double.MinValue
            ' The flag at the same list index decides whether a wedge takes part.
            For i As Integer = 0 To wedgeList.Count - 1
                If enabledWedges(i) = False Then Continue For
                ' The success flag is ignored. A NaN Z loses every comparison below, so that wedge
                ' can never become the base.
                GetPointZ_From_Wedge(x, y, wedgeList(i), onePointZ)
                ' Strict less-than keeps the earlier wedge on ties. Example: Z values 10, 12 and
                ' 12 give baseWedgeIndex 1.
                If highestZ < onePointZ Then
                    baseWedgeIndex = i
                    highestZ = onePointZ
                End If
            Next

            Return True
        End Function

        Public Function GetPointZ_From_Wedge(ByVal x As Double, ByVal y As Double, ByVal wedge As Slope_DEF.Wedge, ByRef z As Double) As Boolean
            ' Solves A*x + B*y + C*z + D = 0 for z. Example: A = 0, B = 0, C = 1 and D = -5 give z
            ' = 5. With C = 0 the division gives positive or negative infinity, which passes the
            ' NaN test; only 0/0 yields NaN.
            z = -(wedge.A * x + wedge.B * y + wedge.D) / wedge.C
            Return Not Double.IsNaN(z)
        End Function

        ' Is Line (p1 p2)  intersected with Plane of the wedge 
        Public Function LineWedgeIntersected(ByVal p1 As SIMPLE_3D_POINT_D, ByVal p2 As SIMPLE_3D_POINT_D, ByVal theWedge As Slope_DEF.Wedge, ByRef pIntersected As SIMPLE_3D_POINT_D) As Boolean
            ' Evaluates the plane function at both endpoints. A sign change, or a zero at either
            ' end, means the segment reaches the plane, and the crossing point is then found by
            ' linear interpolation. pIntersected is written only when True is returned.
            Dim bln_The_Line_Intersected_The_Wedge As Boolean
            Dim A As Double
            Dim B As Double
            Dim C As Double
            Dim d As Double
            Dim dis1 As Double
            Dim dis2 As Double
            Dim t As Double

            A = theWedge.A
            B = theWedge.B
            C = theWedge.C
            d = theWedge.D
            ' the 2 points of a line
            dis1 = A * p1.x + B * p1.y + C * p1.z + d
            ' dis1 and dis2 are signed plane values, proportional to signed distance, with the
            ' same scale factor (A, B, C) for both points.
            dis2 = A * p2.x + B * p2.y + C * p2.z + d

            '因为，如果一个点在平面的一边，代入到直线方程时，得到的是一个正值, 但如果该点恰好在平面的另一边，dis1和dsi2的值就会有不同的符号
            bln_The_Line_Intersected_The_Wedge = (((dis1 <= 0) And (dis2 >= 0)) Or ((dis1 >= 0) And (dis2 <= 0)))
            ' An endpoint lying exactly on the plane counts as a crossing, because of the <= and
            ' >= tests.
            If bln_The_Line_Intersected_The_Wedge Then
                ' 求解参数方程  
                t = A * (p1.x - p2.x) + B * (p1.y - p2.y) + C * (p1.z - p2.z)

                ' The D terms cancel, so t here equals dis1 - dis2. Given opposite signs, it is
                ' zero only when both values are zero, that is, when the segment lies in the
                ' plane. That case returns False.
                If Not t = 0 Then
                    ' t = dis1 / (dis1 - dis2) lies in [0, 1]. Example: plane z = 0 (C = 1), p1.z
                    ' = 2 and p2.z = -2 give t = 2 / 4 = 0.5 and an intersection at z = 0.
                    t = dis1 / t
                    pIntersected.x = p1.x + t * (p2.x - p1.x)
                    pIntersected.y = p1.y + t * (p2.y - p1.y)
                    pIntersected.z = p1.z + t * (p2.z - p1.z)

                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Finds the highest valid elevation among the enabled general weak surfaces at (x, y).
        ''' Entry i of Specified_GeneralSurfaceList is paired with SlopeSurfaceEntities(i), so the
        ''' two collections must stay index-aligned. The result is True only when at least one
        ''' surface gives a set elevation. Otherwise it is False with the index -1 and highestZ =
        ''' Double.MinValue.
        ''' </summary>
        Public Function GetPointZ_From_GeneralSlipSurface(ByVal svFEDataSource As SYMENIAFrontEndModelSource, ByVal x As Double, ByVal y As Double, ByVal enabledSurfs As S3D.Model.SlipEnabledFlags, ByRef baseSpecifiedSurfaceIndex As Integer, ByRef highestZ As Double) As Boolean
            baseSpecifiedSurfaceIndex = -1
            Dim result As Boolean = False

            Dim specifiedSurfs As EntityCollection = svFEDataSource.SlopeSurfaceEntities
            Dim i As Integer
            Dim z As GeneralDEF.GRID_Z

            highestZ = Double.MinValue
            ' The loop bound comes from Specified_GeneralSurfaceList, while the entity comes from
            ' SlopeSurfaceEntities. Adding to one collection without the other breaks the pairing.
            For i = 0 To svFEDataSource.slpSlope3D.Specified_GeneralSurfaceList.Count - 1
                If enabledSurfs(i) Then
                    z = svFEDataSource.GetElevationForOnePointAtOneSurface(specifiedSurfs(i), svFEDataSource.slpSlope3D.Specified_GeneralSurfaceList(i).SurfaceConstant, x, y, 0.0, False)

                    ' Only elevations flagged with isSet = 1 take part; any other value skips that
                    ' surface.
                    If z.isSet = 1 Then
                        ' Strict less-than keeps the lower-indexed surface when two give the same
                        ' elevation.
                        If highestZ < z.z Then
                            baseSpecifiedSurfaceIndex = i
                            highestZ = z.z
                            result = True
                        End If
                    End If
                End If
            Next

            Return result
        End Function

        Public Function GetPointZ_From_WeakSurface(ByVal x As Double, ByVal y As Double, ByVal surface As SYMENIAEntities.GeometryNode, ByRef z As Double) As Boolean
            ' A NaN from the interpolation means the point lies outside the surface's data; it is
            ' reported as False, but z still holds the NaN.
            z = surface.GetInterpolatedElevation(x, y, False)
            Return Not Double.IsNaN(z)
        End Function

        ''' <value>
        ''' now beddings of SLOPE3D is the same as REGION3D
        ''' </value>
        Public Function GetPointZ_From_Beddings(ByVal x As Double, ByVal y As Double, ByVal beddings As List(Of RegularGrid3), ByVal enabledBedding As Integer, ByRef bedIndex As Integer, ByRef z As Double) As Boolean
            ' Evaluates one bedding grid only: the entry at enabledBedding, not the whole list. On
            ' failure the outputs are bedIndex -1 and z = Double.MinValue.
            bedIndex = -1
            z = Double.MinValue

            ' A negative index means no bedding is enabled. Any index at or past beddings.Count
            ' makes the List indexer throw.
            If enabledBedding < 0 Then Return False
            ' Bilinear interpolation on the grid; NaN comes back where the grid has no value.
            Dim onebedz As Double = beddings(enabledBedding).InterpolateElevationBilinear(x, y)
            '编号为1的地层是底部地层（必须是基岩层），对应bedlist(0)，第2层为 bedlist(1)，依此类推，最上面一层为bedlist(bedlist.count-1)
            ' but the calculation will be done from top layer, located at bedlist.count-1
            If Not Double.IsNaN(onebedz) AndAlso z < onebedz Then
                '-1 表示从第2层到最后一层地层的任意编号
                bedIndex = enabledBedding
                ' z starts at Double.MinValue, so the test above in effect only rejects NaN. The
                ' stored Z is lifted 0.001 above the grid. Example: a grid value of 12.5 gives z =
                ' 12.501 and bedIndex = enabledBedding. The single-bed lookup below applies no
                ' such offset.
                z = onebedz + 0.001
                Return True
            End If

            Return False
        End Function

        Public Function GetPointZ_From_Bedding(ByVal x As Double, ByVal y As Double, ByVal bed As RegularGrid3, ByRef z As Double) As Boolean
            ' Same interpolation as above but without the 0.001 lift; used when a column's base
            ' bedding is already known.
            z = bed.InterpolateElevationBilinear(x, y)
            Return Not Double.IsNaN(z)
        End Function

        ''' <summary>
        ''' Walks the layers of the base region from the top index downward and returns Zs(idx + 1)
        ''' for the first layer whose soil is bedrock. Zs must have at least SurfaceInfoList.Count
        ''' entries. With no bedrock layer it returns baseZ, and a negative region index returns 0.
        ''' </summary>
        Public Function CalculateBedRockLayerBaseTop(ByVal svFEDataSource As SYMENIAFrontEndModelSource, ByVal Zs() As Double, ByVal baseRegionIndex As Integer, ByVal baseZ As Double) As Double

            If baseRegionIndex >= 0 Then
                Dim oneReg As OneRegion = svFEDataSource.RegionInfoList(baseRegionIndex)
                Dim idx As Integer
                Dim oneSoil As Materials.OneSoil

                ' The start at Count - 2 keeps idx + 1 within Zs. Example: 4 surfaces make idx run
                ' 2, 1, 0. If layer 2 is not bedrock but layer 1 is, the result is Zs(2).
                For idx = svFEDataSource.SurfaceInfoList.Count - 2 To 0 Step -1
                    ' pass(4)	= 1 for undefined region (The bottom-most region. regionID = nSurface-1).
                    '			= 0 for bottom (next to bot-most) layer of a deposit.
                    oneSoil = svFEDataSource.SoilByKey(oneReg.RegionLayerSoilIndex(idx))
                    ' SoilByKey can yield Nothing; such layers are skipped rather than treated as
                    ' bedrock.
                    If Not oneSoil Is Nothing AndAlso oneSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Bedrock Then
                        Return Zs(idx + 1)
                    End If
                Next

                Return baseZ
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Linear search for the active column with grid indices (ix, iy). The first match supplies
        ''' its base Z and its ground Z, which is computed against the data source. When no column
        ''' matches, zBase and zTop are left unchanged and False is returned.
        ''' </summary>
        Public Function PointInsideSlipSurface(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aMass As SlidingMass3D, ByVal ix As Integer, ByVal iy As Integer, ByRef zBase As Double, ByRef zTop As Double) As Boolean
            Dim idx As Integer

            For idx = 0 To aMass.ActiveColumns.Count - 1
                If aMass.ActiveColumns(idx).ix = ix AndAlso aMass.ActiveColumns(idx).iy = iy Then
                    zBase = aMass.ActiveColumns(idx).baseZ
                    zTop = aMass.ActiveColumns(idx).GroundZ(svDataSource)
                    Return True
                End If
            Next

            Return False
        End Function

        'for 3D slope loading
        Public Function PointInsideSlipSurface(ByVal p As Vector2d, ByVal pRotated As Vector2d, ByVal slip As Slope_DEF.OneSlipSurface_3D, ByVal dataSrc As SYMENIAFrontEndModelSource, ByRef z As Double) As Boolean
            'may warn the user if more than one z was found when checking from different kinds of surface

            'most stricted check(block)
            Dim bln_Pointe_Inside_The_Slip As Boolean = False

            ' This overload decides whether a plan point lies within a slip surface and at what
            ' base Z. Bedding, wedges, weak surfaces and the ellipsoid are tried in that order,
            ' and the highest Z is kept. Weak surfaces and the ellipsoid also act as filters: if
            ' they are configured but miss the point, the result is False at once. If nothing
            ' contributes, z ends as Double.MinValue.
            Dim highestZ As Double = Double.MinValue

            ' collect all the Point columns with ix iy
            Dim aEllip As Slope_DEF.Ellipsoid = slip.Ellipzoid
            ' The ellipsoid and the ellipsoid-footprint tests use pRotated; wedges and weak
            ' surfaces use p. Bedding uses whichever frame matches ModelCurrentlyRotated.
            Dim oneWedgef As List(Of Slope_DEF.Wedge) = slip.WedgeList

            ' ellipse and blocks outside ellipse are not considered in the search method
            If (Not aEllip Is Nothing) Then
                ' A cheap bounding-rectangle rejection before any surface is evaluated. Example:
                ' x0 = 50 and rx = 10 reject any pRotated.X outside [40, 60], even if a bedding or
                ' wedge would have matched.
                If (aEllip.x0 - aEllip.rx > pRotated.X) OrElse
                  (aEllip.x0 + aEllip.rx < pRotated.X) OrElse
                  (aEllip.y0 - aEllip.ry > pRotated.Y) OrElse
                  (aEllip.y0 + aEllip.ry < pRotated.Y) Then Return False
            End If

            Dim i As Integer

            '**********泥岩 soft rock bedrock ********************************************************
            ' now, the beddings of Slope3D is the same as in REGION3D, and it is a layer cut view of general surface,
            ' thus, it has to have a value
            If slip.EnabledBedding >= 0 Then
                ' Bedding grids are sampled in the rotated frame only while the model is displayed
                ' rotated.
                Dim p2d As Vector2d = If(dataSrc.ModelCurrentlyRotated, pRotated, p)
                ' The variable i only receives an unused output index. On success this is the
                ' first contributor, so highestZ is set directly rather than compared.
                If GetPointZ_From_Beddings(p2d.X, p2d.Y, dataSrc.slpSlope3D.Beddings, slip.EnabledBedding, i, z) Then
                    bln_Pointe_Inside_The_Slip = True
                    highestZ = z
                End If
            End If

            '*********Wedge *********************************************************************************
            If Not oneWedgef Is Nothing AndAlso oneWedgef.Count > 0 AndAlso slip.EnabledWedges.AnyEnabled Then
                ' Wedge Z is written into z and raised into highestZ below. Example: bedding
                ' 12.501 and wedge 15 leave highestZ = 15.
                If GetPointZ_From_Wedges(p.X, p.Y, oneWedgef, slip.EnabledWedges, i, z) Then
                    bln_Pointe_Inside_The_Slip = True
                    'if there is other weak surface, they should be available for creating the column, but the wedge is always the base
                    If highestZ < z Then highestZ = z
                End If
            End If

            '*********Weak Layer *********************************************************************************
            If Not dataSrc.slpSlope3D.Specified_GeneralSurfaceList Is Nothing AndAlso
                dataSrc.slpSlope3D.Specified_GeneralSurfaceList.Count > 0 AndAlso slip.EnabledWeakSurfs.AnyEnabled Then

                ' With weak surfaces configured and enabled, failing to find any set elevation
                ' rejects the point, even if bedding or wedges already matched.
                If GetPointZ_From_GeneralSlipSurface(dataSrc, p.X, p.Y, slip.EnabledWeakSurfs, i, z) Then
                    bln_Pointe_Inside_The_Slip = True
                    If highestZ < z Then highestZ = z
                Else
                    ' Early exit leaves z holding whatever the failed lookup wrote, not highestZ.
                    Return False
                End If
            End If

            '**********Ellipse *********************************************************************************
            If Not aEllip Is Nothing Then
                ' Ellipsoid Z is only a candidate for the maximum. A wedge at 15 beats an
                ' ellipsoid base at 14, but a point outside the ellipse footprint is rejected
                ' outright.
                If IsPointWithinEllipsoid_XY_Elliptic(pRotated.X, pRotated.Y, aEllip, z) Then  'not used x0, and y0 Elliptic
                    bln_Pointe_Inside_The_Slip = True
                    If highestZ < z Then highestZ = z
                Else
                    Return False
                End If
            End If

            ' Double.MinValue when no source contributed; callers should test the return value
            ' before using z.
            z = highestZ

            Return bln_Pointe_Inside_The_Slip
        End Function


        'for 3D slope loading
        Public Function PointInsideMass(ByVal p As Vector2d, ByVal pRotated As Vector2d, ByVal mass As SlidingMass3D, ByVal aColumn As oneColumn, ByVal dataSrc As SYMENIAFrontEndModelSource, ByRef z As Double) As Boolean
            ' The mass supplies the ellipsoid, but the wedge branch below reads wedges from
            ' dataSrc.slpSlope3D.Specified_WedgeList.
            Dim aEllip As Slope_DEF.Ellipsoid = mass.Ellipzoid
            Dim oneWedgef As List(Of Slope_DEF.Wedge) = mass.WedgeList

            Dim bln_Pointe_Inside_The_Mass As Boolean = False
            Dim highestZ As Double = Double.MinValue

            ' ellipse and blocks outside ellipse are not considered in the search method
            If (Not aEllip Is Nothing) Then
                ' The same footprint-rectangle rejection as in the slip search, applied before any
                ' column base is looked up.
                If (aEllip.x0 - aEllip.rx > pRotated.X) OrElse
                  (aEllip.x0 + aEllip.rx < pRotated.X) OrElse
                  (aEllip.y0 - aEllip.ry > pRotated.Y) OrElse
                  (aEllip.y0 + aEllip.ry < pRotated.Y) Then Return False
            End If

            '**********泥岩 soft rock bedrock ********************************************************
            ' now, the beddings of Slope3D is the same as in REGION3D, and it is a layer cut view of general surface,
            ' thus, it has to have a value

            If aColumn.BaseBeddingIndex >= 0 Then
                ' Bedding grids are sampled in the rotated frame when the model is rotated, as in
                ' the slip-surface search.
                Dim p2d As Vector2d = If(dataSrc.ModelCurrentlyRotated, pRotated, p)
                ' No 0.001 lift here, unlike the bedding lookup used during the slip search.
                If GetPointZ_From_Bedding(p2d.X, p2d.Y, dataSrc.slpSlope3D.Beddings(aColumn.BaseBeddingIndex), z) Then
                    bln_Pointe_Inside_The_Mass = True
                    highestZ = z
                End If
            ElseIf aColumn.BaseWedgeIndex >= 0 Then
                ' The plane Z is taken even when it is ±Infinity, since only NaN fails the lookup.
                If GetPointZ_From_Wedge(p.X, p.Y, dataSrc.slpSlope3D.Specified_WedgeList(aColumn.BaseWedgeIndex), z) Then
                    bln_Pointe_Inside_The_Mass = True
                    highestZ = z
                End If

            ElseIf aColumn.BaseSpecifiedSurfaceIndex >= 0 Then
                ' The point counts as inside whenever the surface has an elevation. When
                ' blnUseZForColumnBase is off, highestZ stays Double.MinValue, so z ends as
                ' Double.MinValue at the assignment below.
                If GetPointZ_From_WeakSurface(p.X, p.Y, dataSrc.SlopeSurfaceEntities(aColumn.BaseSpecifiedSurfaceIndex), z) Then
                    bln_Pointe_Inside_The_Mass = True
                    If dataSrc.slpSlope3D.Specified_GeneralSurfaceList(aColumn.BaseSpecifiedSurfaceIndex).blnUseZForColumnBase Then highestZ = z
                End If
            ElseIf aColumn.blnBasecomposite Then
                ' The composite bedrock branch always reports inside; a NaN interpolation flows
                ' straight into z.
                highestZ = dataSrc.CompositeBedrockSurface.GetInterpolatedElevation(p.X, p.Y, False)
                bln_Pointe_Inside_The_Mass = True
            ElseIf Not aEllip Is Nothing Then
                ' No earlier branch ran here, so highestZ is still Double.MinValue and any finite
                ' ellipsoid Z replaces it.
                If IsPointWithinEllipsoid_XY_Elliptic(pRotated.X, pRotated.Y, aEllip, z) Then  'not used x0, and y0 Elliptic
                    bln_Pointe_Inside_The_Mass = True
                    'the highest will be returned to the method except that the optimized critical slip surface existed
                    If highestZ < z Then
                        highestZ = z
                    ElseIf aColumn IsNot Nothing AndAlso aColumn.BaseSpecifiedSurfaceIndex <> -1 AndAlso
                        Not dataSrc.slpSlope3D.Specified_GeneralSurfaceList(aColumn.BaseSpecifiedSurfaceIndex).blnUseZForColumnBase Then
                        z = highestZ
                        Return True
                    End If
                Else
                    ' Outside the footprint: the flag stays False, the optimized-base step is
                    ' skipped and z ends as Double.MinValue.
                    bln_Pointe_Inside_The_Mass = False
                End If
            Else
                ' No base source recorded: returns before z is assigned, so the caller's value is
                ' left as it was.
                Return False
            End If

            ' Copies the chosen base into the output before the optional offset below.
            z = highestZ

            ' Only a column with none of the bedding, wedge, specified-surface or composite flags
            ' reaches this, which means only ellipsoid-based columns.
            If bln_Pointe_Inside_The_Mass AndAlso Not mass.OptimizedBase Is Nothing AndAlso Not aColumn.BaseWedgeIndex >= 0 AndAlso Not aColumn.BaseSpecifiedSurfaceIndex >= 0 AndAlso Not aColumn.BaseBeddingIndex >= 0 AndAlso Not aColumn.blnBasecomposite Then
                ' The optimized base is defined on a rectangle in the rotated frame; points
                ' outside it are rejected even though the ellipsoid contained them.
                If mass.OptimizedBase.rect.IsPointInBox(pRotated) Then
                    ' Adds the sampled offset to the ellipsoid Z. Example: ellipsoid Z 14 and a
                    ' sample of -0.6 give z = 13.4.
                    z += mass.OptimizedBase.Sample(pRotated.X, pRotated.Y)
                Else
                    Return False
                End If
            End If

            Return bln_Pointe_Inside_The_Mass
        End Function

        ''' <summary>
        ''' Rebuilds the 3D-to-2D edge lists: all region edges first, then the ground edges selected
        ''' between the section's minimum and maximum X. The X limits must be found before the
        ''' extraction call, because it reads minX and maxX.
        ''' </summary>
        Public Sub FindGroundEdges(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal dataSource3DTo2D As SVDataSource3DTo2D)
            Dim lstAllLimitLine As List(Of GeneralDEF.Edge)

            lstAllLimitLine = SYMENIAUtilities.Geometry.FindAllTheEdges(GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, dataSource3DTo2D.RegionInfoList_3Dto2D)
            dataSource3DTo2D.EdgeList = lstAllLimitLine
            ' Cleared so ground edges from an earlier call are not kept alongside the new ones.
            dataSource3DTo2D.GroundSurfaceEdgeList.Clear()
            ' Writes the X extent back into dataSource3DTo2D through ByRef arguments.
            FindLimitXs(dataSource3DTo2D.minX, dataSource3DTo2D.maxX, dataSource3DTo2D)
            SYMENIAUtilities.Geometry.Extract_Boundary_Edges(dataSource3DTo2D.minX, dataSource3DTo2D.maxX, dataSource3DTo2D.EdgeList, dataSource3DTo2D.GroundSurfaceEdgeList)
        End Sub

        ''' <summary>
        ''' Scans every vertex of every polygon of every 2D region for the smallest and largest X.
        ''' With no vertices at all, minX stays Double.MaxValue and maxX stays Double.MinValue,
        ''' giving an inverted range.
        ''' </summary>
        Private Sub FindLimitXs(ByRef minX As Double, ByRef maxX As Double, ByVal dataSource3DTo2D As SVDataSource3DTo2D)
            Dim i, j, k As Integer
            Dim theRegion As OneRegion
            Dim theRegionPolygon As OneRegionPolygon

            minX = Double.MaxValue : maxX = Double.MinValue

            For i = 0 To dataSource3DTo2D.RegionInfoList_3Dto2D.Count - 1
                ' RegionInfoList_3Dto2D is an untyped list, so items are cast back to OneRegion
                ' and OneRegionPolygon.
                theRegion = CType(dataSource3DTo2D.RegionInfoList_3Dto2D(i), OneRegion)

                For j = 0 To theRegion.PolygonList.Count - 1
                    theRegionPolygon = CType(theRegion.PolygonList(j), OneRegionPolygon)

                    For k = 0 To theRegionPolygon.nVertex - 1
                        With theRegionPolygon.pVertex(k)
                            If .X < minX Then minX = .X
                            If .X > maxX Then maxX = .X
                        End With
                    Next k
                Next j
            Next i
        End Sub

        Public Sub CutWedges_Fixed(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal dataSource3DTo2D As SVDataSource3DTo2D)
            ' Fixed wedges already carry their plane coefficients in Specified_WedgeList; the
            ' output array is passed ByRef because CutWedges re-dimensions it.
            CutWedges(svDataSource, svDataSource.slpSlope3D.Specified_WedgeList, dataSource3DTo2D.WedgesCutting_LineSegment_Fixed, dataSource3DTo2D)
        End Sub

        ''' <summary>
        ''' Turns each moving wedge into two planes with the same dip and dip direction: one through
        ''' its min corner and one through its max corner. Each set is cut into the section
        ''' separately.
        ''' </summary>
        Public Sub CutWedges_Moving(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal dataSource3DTo2D As SVDataSource3DTo2D)
            Dim wedge As Slope_DEF.Wedge
            Dim ii As Integer
            Dim aMovingWedge As Slope_DEF.Moving_Wedge
            Dim wedgeList As List(Of Slope_DEF.Wedge)

            If Not svDataSource.slpSlope3D.Moving_WedgeList Is Nothing AndAlso svDataSource.slpSlope3D.Moving_WedgeList.Count <> 0 Then

                wedgeList = New List(Of Slope_DEF.Wedge)

                For ii = 0 To svDataSource.slpSlope3D.Moving_WedgeList.Count - 1
                    aMovingWedge = svDataSource.slpSlope3D.Moving_WedgeList(ii)

                    ' The same wedge variable is reused for every entry; the fields listed here
                    ' are reassigned each time before CalculateWedgeEquation recomputes the plane.
                    wedge.Dip = aMovingWedge.Dip
                    wedge.DipDir = aMovingWedge.DipDir
                    wedge.Discontinuity_Soil_Index = aMovingWedge.Discontinuity_Soil_Index
                    wedge.x0 = aMovingWedge.minX
                    wedge.y0 = aMovingWedge.minY
                    wedge.z0 = aMovingWedge.minZ
                    wedge.strikeDipLocation = aMovingWedge.strikeDipLocation
                    wedge.showStrikeDip = aMovingWedge.showStrikeDip
                    ' The plane coefficients must exist before CutWedges, which computes every Z
                    ' from A, B, C and D.
                    CalculateWedgeEquation(wedge, svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
                    wedgeList.Add(wedge)
                Next ii

                ' First pass: planes anchored at each moving wedge's minX, minY, minZ.
                CutWedges(svDataSource, wedgeList, dataSource3DTo2D.WedgesCutting_LineSegment_Moving, dataSource3DTo2D)

                ' Emptied so the second pass holds only the max-corner planes.
                wedgeList.Clear()

                For ii = 0 To svDataSource.slpSlope3D.Moving_WedgeList.Count - 1
                    aMovingWedge = svDataSource.slpSlope3D.Moving_WedgeList(ii)

                    wedge.Dip = aMovingWedge.Dip
                    wedge.DipDir = aMovingWedge.DipDir
                    wedge.Discontinuity_Soil_Index = aMovingWedge.Discontinuity_Soil_Index
                    wedge.x0 = aMovingWedge.maxX
                    wedge.y0 = aMovingWedge.maxY
                    wedge.z0 = aMovingWedge.maxZ
                    wedge.strikeDipLocation = aMovingWedge.strikeDipLocation
                    wedge.showStrikeDip = aMovingWedge.showStrikeDip
                    CalculateWedgeEquation(wedge, svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
                    wedgeList.Add(wedge)
                Next ii

                ' Second pass: planes anchored at each moving wedge's maxX, maxY, maxZ.
                CutWedges(svDataSource, wedgeList, dataSource3DTo2D.WedgesCutting_LineSegment_Moving, dataSource3DTo2D)
            End If
        End Sub

        ''' <summary>
        ''' Samples 100 points along the current section line and, for each neighbouring pair,
        ''' compares the topmost wedge Z with the ground elevation at both ends. The comparison
        ''' decides whether a wedge's segment starts, extends or ends. Segments are kept per wedge
        ''' index. When the topmost wedge changes between two samples, four bisection steps locate
        ''' the switch. The view mode picks the sampling line and how the horizontal coordinate of
        ''' each stored point is formed.
        ''' </summary>
        Public Sub CutWedges(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal wedgeList As List(Of Slope_DEF.Wedge), ByRef wedgesCutLineSegments() As Slope_DEF.LINE_2D, ByVal dataSource3DTo2D As SVDataSource3DTo2D)
            Dim x1, x2, y1, y2 As Double
            Dim dep1, dep2 As Double
            Dim i As Integer
            Dim abc1(), abc2() As GeneralDEF.GRID_Z
            Dim iwedge1, iwedge2 As Integer
            Dim yy1, yy2, yyc, depc, depc2 As Double
            Dim xc, yc As Double
            Dim iwedgec As Integer

            '  if several wedges exist, it will return the wedge index which the point fell into, instead of without fell into.
            Const nn As Integer = 100

            ' An empty or missing wedge list leaves the passed array untouched.
            If (wedgeList Is Nothing OrElse wedgeList.Count = 0) Then Return

            ' ReDim without Preserve: any earlier contents of the passed array are dropped and
            ' every element starts at its default value, with blnSet False.
            ReDim wedgesCutLineSegments(wedgeList.Count)  'has to be wedge.count + 1 because index from 0 to count

            Dim stepX, stepY As Double
            Dim enabledFlags As S3D.Model.SlipEnabledFlags = New S3D.Model.SlipEnabledFlags(True) 'To indicate all the Wedges of 3D slope
            Dim xmin, xmax, ymin, ymax As Double

            ' Fills the model's X and Y extents; the sampling below spans these ranges.
            svDataSource.GetTrueModelBoundary(xmin, xmax, ymin, ymax, True)

            If svDataSource.CurrentView() = GeneralDEF.VIEW_MODE.YZ_2D Then
                ' Dividing by nn - 1 while i runs to nn - 1 makes the last pair end one step past
                ' ymax. Example: ymin 0, ymax 99 gives a step of 1 and a last pair of 98 to 100
                ' with i = 98, then 99 to 100 with i = 99.
                stepY = (ymax - ymin) / (nn - 1)  'the first one and last one is the bottom left and bottom right coordinates

                ' In the YZ view X is fixed at the section value and only Y varies.
                x1 = dataSource3DTo2D.ViewSectionValue  'on critical slope plane

                For i = 0 To nn - 1
                    yy1 = ymin + stepY * i
                    yy2 = ymin + stepY * (i + 1)

                    ' Both ends must resolve; iwedge1 and iwedge2 receive the index of the topmost
                    ' wedge at each end.
                    If GetPointZ_From_Wedges(x1, yy1, wedgeList, enabledFlags, iwedge1, dep1) AndAlso GetPointZ_From_Wedges(x1, yy2, wedgeList, enabledFlags, iwedge2, dep2) Then
                        ' The same wedge is topmost at both samples, so the pair belongs to that
                        ' wedge's segment.
                        If iwedge1 = iwedge2 Then
                            abc1 = svDataSource.GetElevationsForOnePoint(x1, yy1)
                            abc2 = svDataSource.GetElevationsForOnePoint(x1, yy2)
                            ' The elevation at the last surface index is what these branches treat
                            ' as ground. The cases overlap at equality, and the ElseIf order
                            ' decides between them. Example: ground 20 at both ends with dep1 = 22
                            ' and dep2 = 18 falls into the second case, where the wedge enters the
                            ' ground.
                            If abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2 Then
                                'all underground(wedge is above ground), do nothing
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                'one part underground
                                GetIntersectedPoint(yy1, dep1, yy2, dep2, dataSource3DTo2D)

                                ' GetIntersectedPoint has already moved (yy1, dep1) onto a
                                ' region-outline crossing when one was found. The segment restarts
                                ' there, replacing any earlier start for this wedge.
                                wedgesCutLineSegments(iwedge1).ps.X = yy1
                                wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                wedgesCutLineSegments(iwedge1).pe.X = yy2
                                wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                wedgesCutLineSegments(iwedge1).blnSet = True

                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                'the 3rd one. 1 part aboveground
                                If wedgesCutLineSegments(iwedge1).blnSet Then
                                    ' Argument order is swapped so that the end point (yy2, dep2)
                                    ' is moved, and the region is looked up from the first sample.
                                    GetIntersectedPoint(yy2, dep2, yy1, dep1, dataSource3DTo2D)

                                    ' Extends an open segment to the point where the wedge leaves
                                    ' the ground.
                                    wedgesCutLineSegments(iwedge1).pe.X = yy2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                Else
                                    ' No open segment yet: the whole pair becomes the segment.
                                    wedgesCutLineSegments(iwedge1).ps.X = yy1
                                    wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                    wedgesCutLineSegments(iwedge1).pe.X = yy2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge1).blnSet = True
                                End If
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                'the 4th one. both under
                                If wedgesCutLineSegments(iwedge1).blnSet Then
                                    ' Both ends are below ground: an open segment simply moves its
                                    ' end forward.
                                    wedgesCutLineSegments(iwedge1).pe.X = yy2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                Else
                                    wedgesCutLineSegments(iwedge1).ps.X = yy1
                                    wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                    wedgesCutLineSegments(iwedge1).pe.X = yy2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge1).blnSet = True
                                End If

                            End If

                        ElseIf iwedge1 <> iwedge2 Then
                            ' The topmost wedge changes between the two samples; each case below
                            ' closes the old wedge's segment or opens the new one's.
                            abc1 = svDataSource.GetElevationsForOnePoint(x1, yy1)
                            abc2 = svDataSource.GetElevationsForOnePoint(x1, yy2)
                            If (abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2) Then
                                'all underground(wedge is above ground), do nothing
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                'one part underground
                                wedgesCutLineSegments(iwedge2).ps.X = yy2
                                ' A new wedge entering the ground starts as a zero-length segment
                                ' at the second sample and grows in later steps.
                                wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                wedgesCutLineSegments(iwedge2).pe.X = yy2
                                wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                wedgesCutLineSegments(iwedge2).blnSet = True
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                'the 3rd one. 1 part aboveground

                                wedgesCutLineSegments(iwedge1).pe.X = yy1
                                ' The old wedge's segment ends at the first sample.
                                wedgesCutLineSegments(iwedge1).pe.Y = dep1
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                'the 4th one. both above ground
                                wedgesCutLineSegments(iwedge1).pe.X = yy1
                                ' Closes the old wedge at the first sample before the switch point
                                ' is refined below.
                                wedgesCutLineSegments(iwedge1).pe.Y = dep1

                                'and then following wedge. abc1, abc2 is both under

                                If Not wedgesCutLineSegments(iwedge2).blnSet Then
                                    ' Opens the new wedge only if it has no segment yet, so an
                                    ' existing start is kept.
                                    wedgesCutLineSegments(iwedge2).ps.X = yy2
                                    wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                    wedgesCutLineSegments(iwedge2).pe.X = yy2
                                    wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge2).blnSet = True
                                End If

                                'following from yy1(aboveground), yy2(underground) to find yyc which should be underground(>wedges)
                                For j As Integer = 0 To 3  'donot need a so high value to get a good result
                                    ' or on 3D slope, if there is a close wedge might be need to use iterate nn
                                    yyc = (yy1 + yy2) / 2
                                    ' The return value is ignored; only the topmost index at the
                                    ' midpoint matters. Four halvings shrink the bracket to 1/16
                                    ' of a step. Example: a step of 1.0 leaves a width of 0.0625,
                                    ' and the midpoint taken next is within 0.03125 of the switch.
                                    GetPointZ_From_Wedges(x1, yyc, wedgeList, enabledFlags, iwedgec, depc2)
                                    'iwedgec >= 0 ， this point is underground(inside wedge or bellow)
                                    If iwedgec <> iwedge1 Then
                                        ' A different wedge at the midpoint moves the far end in;
                                        ' otherwise the near end moves out.
                                        yy2 = yyc
                                    Else
                                        yy1 = yyc
                                    End If
                                Next

                                ' The midpoint of the final bracket is taken as the switch
                                ' location.
                                yyc = (yy1 + yy2) / 2
                                ' the value は above ground
                                If GetPointZ_From_Wedges(x1, yyc, wedgeList, enabledFlags, iwedgec, depc) Then
                                    abc1 = svDataSource.GetElevationsForOnePoint(x1, yyc)
                                    ' The ground is compared with dep1, the first sample's wedge
                                    ' Z, rather than the Z at the midpoint.
                                    If abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 Then
                                        ' Both segments meet at the switch location, with height
                                        ' dep1 rather than the midpoint Z.
                                        wedgesCutLineSegments(iwedge1).pe.X = yyc
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep1
                                        wedgesCutLineSegments(iwedge2).ps.X = yyc
                                        wedgesCutLineSegments(iwedge2).ps.Y = dep1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next i
            ElseIf svDataSource.CurrentView() = GeneralDEF.VIEW_MODE.XZ_2D OrElse svDataSource.CurrentView() = GeneralDEF.VIEW_MODE.SD_2D AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle = 0.0 Then
                ' AndAlso binds tighter than OrElse, so this branch covers the XZ view at any
                ' rotation and the SD view only at zero rotation.
                stepX = (xmax - xmin) / (nn - 1)  'the first one and last one is the bottom left and bottom right coordinates

                ' Unless the cut runs along the Y axis, Y is fixed at the section value and X is
                ' sampled.
                If svDataSource.dataSource3DTo2D.cutDirection <> GeneralDEF.AXIS_DIRECTION_INDEX.Y Then
                    y1 = dataSource3DTo2D.ViewSectionValue

                    For i = 0 To nn - 1
                        x1 = xmin + stepX * i
                        x2 = xmin + stepX * (i + 1)

                        ' Same four-case logic as the YZ branch, with X as the sampled coordinate.
                        If GetPointZ_From_Wedges(x1, y1, wedgeList, enabledFlags, iwedge1, dep1) AndAlso GetPointZ_From_Wedges(x2, y1, wedgeList, enabledFlags, iwedge2, dep2) Then
                            If iwedge1 = iwedge2 Then
                                abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                abc2 = svDataSource.GetElevationsForOnePoint(x2, y1)
                                If abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2 Then
                                    'all underground(wedge is above ground), do nothing
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                    'one part underground
                                    GetIntersectedPoint(x1, dep1, x2, dep2, dataSource3DTo2D)

                                    ' (x1, dep1) may already have been moved onto a region outline
                                    ' by the call above.
                                    wedgesCutLineSegments(iwedge1).ps.X = x1
                                    wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                    wedgesCutLineSegments(iwedge1).pe.X = x2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge1).blnSet = True

                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                    'the 3rd one. 1 part aboveground
                                    If wedgesCutLineSegments(iwedge1).blnSet Then
                                        ' Moves the end point onto the outline, with the region
                                        ' taken from the first sample.
                                        GetIntersectedPoint(x2, dep2, x1, dep1, dataSource3DTo2D)

                                        wedgesCutLineSegments(iwedge1).pe.X = x2
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    Else
                                        wedgesCutLineSegments(iwedge1).ps.X = x1
                                        wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                        wedgesCutLineSegments(iwedge1).pe.X = x2
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                        wedgesCutLineSegments(iwedge1).blnSet = True
                                    End If
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                    'the 4th one. both under
                                    If wedgesCutLineSegments(iwedge1).blnSet Then
                                        wedgesCutLineSegments(iwedge1).pe.X = x2
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    Else
                                        wedgesCutLineSegments(iwedge1).ps.X = x1
                                        wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                        wedgesCutLineSegments(iwedge1).pe.X = x2
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                        wedgesCutLineSegments(iwedge1).blnSet = True
                                    End If

                                End If

                            ElseIf iwedge1 <> iwedge2 Then
                                abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                abc2 = svDataSource.GetElevationsForOnePoint(x2, y1)
                                If (abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2) Then
                                    'all underground(wedge is above ground), do nothing
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                    'one part underground
                                    wedgesCutLineSegments(iwedge2).ps.X = x2
                                    wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                    wedgesCutLineSegments(iwedge2).pe.X = x2
                                    wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge2).blnSet = True
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                    'the 3rd one. 1 part aboveground

                                    x2 = (x1 + x2) / 2
                                    ' The old wedge ends at the midpoint of the pair, with
                                    ' averaged depth. Example: x1 = 10, x2 = 12 and depths 5 and 7
                                    ' end it at (11, 6).
                                    y2 = (y1 + y2) / 2
                                    dep2 = (dep1 + dep2) / 2
                                    wedgesCutLineSegments(iwedge1).pe.X = x2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                    'the 4th one. both above ground
                                    wedgesCutLineSegments(iwedge1).pe.X = x1
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep1

                                    'and then following wedge. abc1, abc2 is both under

                                    If Not wedgesCutLineSegments(iwedge2).blnSet Then
                                        wedgesCutLineSegments(iwedge2).ps.X = x2
                                        wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                        wedgesCutLineSegments(iwedge2).pe.X = x2
                                        wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                        wedgesCutLineSegments(iwedge2).blnSet = True
                                    End If

                                    'following from yy1(aboveground), yy2(underground) to find yyc which should be underground(>wedges)
                                    For j As Integer = 0 To 3  'donot need a so high value to get a good result
                                        ' or on 3D slope, if there is a close wedge might be need to use iterate nn
                                        xc = (x1 + x2) / 2
                                        ' Bisection along X only, since Y is fixed at the section
                                        ' value in this branch.
                                        GetPointZ_From_Wedges(xc, y1, wedgeList, enabledFlags, iwedgec, depc2)
                                        'iwedgec >= 0 ， this point is underground(inside wedge or bellow)
                                        If iwedgec <> iwedge1 Then
                                            x2 = xc
                                        Else
                                            x1 = xc
                                        End If
                                    Next

                                    ' Reusing x1 is harmless because the next iteration recomputes
                                    ' it from i.
                                    x1 = (x1 + x2) / 2
                                    ' the value は above ground
                                    If GetPointZ_From_Wedges(x1, y1, wedgeList, enabledFlags, iwedgec, depc) Then
                                        abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                        If abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 Then
                                            ' Both segments meet at the refined X, with height
                                            ' dep1.
                                            wedgesCutLineSegments(iwedge1).pe.X = x1
                                            wedgesCutLineSegments(iwedge1).pe.Y = dep1
                                            wedgesCutLineSegments(iwedge2).ps.X = x1
                                            wedgesCutLineSegments(iwedge2).ps.Y = dep1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next i
                Else  'dataSource3DTo2D.cutDirection = GeneralDEF.AXIS_DIRECTION_INDEX.Y

                    ' For a cut along the line y = a*x + b, positions are stored as x0 plus the
                    ' distance from (x0, y0) along the line.
                    Dim x0 As Double = dataSource3DTo2D.x0
                    ' The reference point lies on the cut line at x0.
                    Dim y0 As Double = dataSource3DTo2D.a * x0 + dataSource3DTo2D.b
                    Dim stepL As Double

                    For i = 0 To nn - 1
                        ' stepX comes from the X extent computed on entry to this branch.
                        x1 = xmin + stepX * i
                        x2 = xmin + stepX * (i + 1)
                        ' Each sample lies on the cut line, so both X and Y change with i.
                        y1 = dataSource3DTo2D.a * x1 + dataSource3DTo2D.b
                        y2 = dataSource3DTo2D.a * x2 + dataSource3DTo2D.b

                        If GetPointZ_From_Wedges(x1, y1, wedgeList, enabledFlags, iwedge1, dep1) AndAlso GetPointZ_From_Wedges(x2, y2, wedgeList, enabledFlags, iwedge2, dep2) Then
                            If iwedge1 = iwedge2 Then
                                abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                abc2 = svDataSource.GetElevationsForOnePoint(x2, y2)
                                If abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2 Then
                                    'all underground(wedge is above ground), do nothing
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                    'one part underground
                                    GetIntersectedPoint(x1, dep1, x2, dep2, dataSource3DTo2D)

                                    ' Math.Sqrt gives an unsigned length. Example: a = 1, b = 0
                                    ' and x0 = 0 map both (3, 3) and (-3, -3) to 4.243.
                                    stepL = Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))
                                    wedgesCutLineSegments(iwedge1).ps.X = x0 + stepL
                                    wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                    stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                    wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge1).blnSet = True

                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                    'the 3rd one. 1 part aboveground
                                    If wedgesCutLineSegments(iwedge1).blnSet Then
                                        GetIntersectedPoint(x2, dep2, x1, dep1, dataSource3DTo2D)

                                        ' The horizontal coordinate is recomputed from the end
                                        ' point after the outline clip.
                                        stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                        wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    Else
                                        ' A new segment stores both ends as distances along the
                                        ' cut line from (x0, y0).
                                        stepL = Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))
                                        wedgesCutLineSegments(iwedge1).ps.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                        stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                        wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                        wedgesCutLineSegments(iwedge1).blnSet = True
                                    End If
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                    'the 4th one. both under
                                    If wedgesCutLineSegments(iwedge1).blnSet Then
                                        ' An open segment is extended by storing the new end as a
                                        ' distance along the cut line.
                                        stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                        wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    Else
                                        stepL = Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))
                                        wedgesCutLineSegments(iwedge1).ps.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                        stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                        wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                        wedgesCutLineSegments(iwedge1).blnSet = True
                                    End If

                                End If

                            ElseIf iwedge1 <> iwedge2 Then
                                ' The topmost wedge changes between the two samples; the same
                                ' cases as the fixed-Y branch apply, with distances along the
                                ' line.
                                abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                abc2 = svDataSource.GetElevationsForOnePoint(x2, y2)
                                If (abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2) Then
                                    'all underground(wedge is above ground), do nothing
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                    'one part underground
                                    stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                    ' A zero-length start for the new wedge, at the second
                                    ' sample's distance along the line.
                                    wedgesCutLineSegments(iwedge2).ps.X = x0 + stepL
                                    wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                    wedgesCutLineSegments(iwedge2).pe.X = x0 + stepL
                                    wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge2).blnSet = True
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                    'the 3rd one. 1 part aboveground

                                    x2 = (x1 + x2) / 2
                                    ' The midpoint of the pair in both X and Y, so the distance
                                    ' below is measured to a point on the cut line.
                                    y2 = (y1 + y2) / 2
                                    dep2 = (dep1 + dep2) / 2
                                    stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                    wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                    'the 4th one. both above goud
                                    stepL = Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))
                                    ' The old wedge ends at the first sample's distance along the
                                    ' line.
                                    wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep1

                                    'and then following wedge. abc1, abc2 is both under

                                    If Not wedgesCutLineSegments(iwedge2).blnSet Then
                                        ' Opens the new wedge at the second sample only if it has
                                        ' no segment yet.
                                        stepL = Math.Sqrt((x2 - x0) * (x2 - x0) + (y2 - y0) * (y2 - y0))
                                        wedgesCutLineSegments(iwedge2).ps.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                        wedgesCutLineSegments(iwedge2).pe.X = x0 + stepL
                                        wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                        wedgesCutLineSegments(iwedge2).blnSet = True
                                    End If

                                    'following from yy1(aboveground), yy2(underground) to find yyc which should be underground(>wedges)
                                    For j As Integer = 0 To 3  'donot need a so high value to get a good result
                                        ' or on 3D slope, if there is a close wedge might be need to use iterate nn
                                        xc = (x1 + x2) / 2
                                        ' The bisection moves along the cut line, halving both
                                        ' coordinates together.
                                        yc = (y1 + y2) / 2
                                        GetPointZ_From_Wedges(xc, yc, wedgeList, enabledFlags, iwedgec, depc2)
                                        'iwedgec >= 0 ， this point is underground(inside wedge or bellow)
                                        If iwedgec <> iwedge1 Then
                                            x2 = xc
                                            y2 = yc
                                        Else
                                            x1 = xc
                                            y1 = yc
                                        End If
                                    Next

                                    ' The final midpoint in both coordinates is taken as the
                                    ' switch location.
                                    x1 = (x1 + x2) / 2
                                    y1 = (y1 + y2) / 2
                                    ' the value は above ground
                                    If GetPointZ_From_Wedges(x1, y1, wedgeList, enabledFlags, iwedgec, depc) Then
                                        abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                        If abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 Then
                                            ' The switch location is stored as a distance along
                                            ' the cut line, shared by both segments.
                                            stepL = Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))
                                            wedgesCutLineSegments(iwedge1).pe.X = x0 + stepL
                                            wedgesCutLineSegments(iwedge1).pe.Y = dep1
                                            wedgesCutLineSegments(iwedge2).ps.X = x0 + stepL
                                            wedgesCutLineSegments(iwedge2).ps.Y = dep1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next i
                End If
            ElseIf svDataSource.CurrentView = GeneralDEF.VIEW_MODE.SD_2D AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle() <> 0.0 Then
                ' The rotated SD view samples along y = a*x + b, or along x = b when the angle is
                ' ±90°. Points are rotated about the rotation origin just before they are stored.
                stepX = (xmax - xmin) / (nn - 1)
                ' stepY is used only for the ±90° case.
                stepY = (ymax - ymin) / (nn - 1)

                'has to add the width of a polysolid or ground line

                Dim angleValue As Double = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle()
                ' The rotation origin comes from the slope analysis settings and is used for every
                ' RotateZ call below.
                Dim originRotate As Vector2d = svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
                For i = 0 To nn - 1
                    ' An exact comparison: only angles of exactly 90 or -90 degrees take the
                    ' vertical-line form.
                    If angleValue = 90.0 OrElse angleValue = -90.0 Then
                        ' b serves as the fixed X of the vertical cut line.
                        x1 = dataSource3DTo2D.b
                        x2 = dataSource3DTo2D.b
                        y1 = ymin + stepY * i
                        y2 = ymin + stepY * (i + 1)
                    Else
                        x1 = xmin + stepX * i
                        x2 = xmin + stepX * (i + 1)
                        ' Each sample lies on the cut line, as in the along-line branch above.
                        y1 = dataSource3DTo2D.a * x1 + dataSource3DTo2D.b
                        y2 = dataSource3DTo2D.a * x2 + dataSource3DTo2D.b
                    End If

                    ' Wedge and ground lookups happen in model coordinates; rotation is applied
                    ' only when a point is stored.
                    If GetPointZ_From_Wedges(x1, y1, wedgeList, enabledFlags, iwedge1, dep1) AndAlso GetPointZ_From_Wedges(x2, y2, wedgeList, enabledFlags, iwedge2, dep2) Then
                        ' The same wedge is topmost at both samples; the four cases match the
                        ' unrotated branches.
                        If iwedge1 = iwedge2 Then
                            ' The ground elevation is read before any rotation, while the sample
                            ' is still in model coordinates.
                            abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                            abc2 = svDataSource.GetElevationsForOnePoint(x2, y2)
                            ' Equality ties follow the same ElseIf order as in the unrotated
                            ' branches.
                            If abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2 Then
                                'all underground(wedge is above ground), do nothing
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                'one part underground
                                SYMENIAUtilities.Geometry.RotateZ(x1, y1, originRotate, angleValue, x1, y1)
                                ' RotateZ writes its output into the same variables, so x1, y1, x2
                                ' and y2 hold rotated coordinates from here on.
                                SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                ' The outline clip runs on the rotated X with the wedge depth as
                                ' the vertical coordinate.
                                GetIntersectedPoint(x1, dep1, x2, dep2, dataSource3DTo2D)

                                ' Stores the clipped start and the rotated end as a new segment.
                                wedgesCutLineSegments(iwedge1).ps.X = x1
                                wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                wedgesCutLineSegments(iwedge1).pe.X = x2
                                wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                wedgesCutLineSegments(iwedge1).blnSet = True
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                'the 3rd one. 1 part aboveground
                                If wedgesCutLineSegments(iwedge1).blnSet Then
                                    ' Both ends are rotated before the outline clip, so the clip
                                    ' works in the rotated frame.
                                    SYMENIAUtilities.Geometry.RotateZ(x1, y1, originRotate, angleValue, x1, y1)
                                    SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                    GetIntersectedPoint(x2, dep2, x1, dep1, dataSource3DTo2D)
                                    wedgesCutLineSegments(iwedge1).pe.X = x2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                Else
                                    ' Each end is rotated just before it is stored as part of a
                                    ' new segment.
                                    SYMENIAUtilities.Geometry.RotateZ(x1, y1, originRotate, angleValue, x1, y1)
                                    wedgesCutLineSegments(iwedge1).ps.X = x1
                                    wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                    SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                    wedgesCutLineSegments(iwedge1).pe.X = x2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge1).blnSet = True
                                End If
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                'the 4th one. both under
                                If wedgesCutLineSegments(iwedge1).blnSet Then
                                    ' Only the end point needs rotating to extend the open
                                    ' segment.
                                    SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                    wedgesCutLineSegments(iwedge1).pe.X = x2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                Else
                                    ' Both ends are rotated and stored for a new segment.
                                    SYMENIAUtilities.Geometry.RotateZ(x1, y1, originRotate, angleValue, x1, y1)
                                    wedgesCutLineSegments(iwedge1).ps.X = x1
                                    wedgesCutLineSegments(iwedge1).ps.Y = dep1
                                    SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                    wedgesCutLineSegments(iwedge1).pe.X = x2
                                    wedgesCutLineSegments(iwedge1).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge1).blnSet = True
                                End If

                            End If

                        ElseIf iwedge1 <> iwedge2 Then
                            ' Ground is sampled at the unrotated points, as in the same-wedge
                            ' case.
                            abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                            abc2 = svDataSource.GetElevationsForOnePoint(x2, y2)
                            ' The case order and equality ties match the unrotated branches.
                            If (abc1(svDataSource.SurfaceInfoList.Count - 1).Z < dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z < dep2) Then
                                'all underground(wedge is above ground), do nothing
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z <= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z > dep2 Then
                                'one part underground
                                SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                ' The zero-length start for the new wedge is stored in the rotated
                                ' frame.
                                wedgesCutLineSegments(iwedge2).ps.X = x2
                                wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                wedgesCutLineSegments(iwedge2).pe.X = x2
                                wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                wedgesCutLineSegments(iwedge2).blnSet = True
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z <= dep2 Then
                                'the 3rd one. 1 part aboveground

                                x2 = (x1 + x2) / 2
                                ' The midpoint is taken in model coordinates and rotated after it
                                ' is averaged.
                                y2 = (y1 + y2) / 2
                                dep2 = (dep1 + dep2) / 2
                                ' Only the averaged end point is rotated; x1 and y1 keep their
                                ' model coordinates.
                                SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                ' Ends the old wedge's segment at the rotated midpoint with
                                ' averaged depth.
                                wedgesCutLineSegments(iwedge1).pe.X = x2
                                wedgesCutLineSegments(iwedge1).pe.Y = dep2
                            ElseIf abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 AndAlso abc2(svDataSource.SurfaceInfoList.Count - 1).Z >= dep2 Then
                                'the 4th one. both above ground
                                SYMENIAUtilities.Geometry.RotateZ(x1, y1, originRotate, angleValue, x1, y1)
                                ' The old wedge's segment ends at the rotated first sample.
                                wedgesCutLineSegments(iwedge1).pe.X = x1
                                wedgesCutLineSegments(iwedge1).pe.Y = dep1

                                'and then following wedge. abc1, abc2 is both under

                                If Not wedgesCutLineSegments(iwedge2).blnSet Then
                                    ' The new wedge's start is stored in the rotated frame only if
                                    ' it has no segment yet.
                                    SYMENIAUtilities.Geometry.RotateZ(x2, y2, originRotate, angleValue, x2, y2)
                                    wedgesCutLineSegments(iwedge2).ps.X = x2
                                    wedgesCutLineSegments(iwedge2).ps.Y = dep2
                                    wedgesCutLineSegments(iwedge2).pe.X = x2
                                    wedgesCutLineSegments(iwedge2).pe.Y = dep2
                                    wedgesCutLineSegments(iwedge2).blnSet = True
                                End If

                                'following from yy1(aboveground), yy2(underground) to find yyc which should be underground(>wedges)
                                For j As Integer = 0 To 3  'donot need a so high value to get a good result
                                    ' or on 3D slope, if there is a close wedge might be need to use iterate nn
                                    xc = (x1 + x2) / 2
                                    ' The bisection halves both coordinates, as in the along-line
                                    ' branch.
                                    yc = (y1 + y2) / 2
                                    ' The midpoint is checked for a change of topmost wedge
                                    ' against iwedge1.
                                    GetPointZ_From_Wedges(xc, yc, wedgeList, enabledFlags, iwedgec, depc2)
                                    'iwedgec >= 0 ， this point is underground(inside wedge or bellow)
                                    If iwedgec <> iwedge1 Then
                                        x2 = xc
                                        y2 = yc
                                    Else
                                        x1 = xc
                                        y1 = yc
                                    End If
                                Next

                                ' The final bracket midpoint in both coordinates becomes the
                                ' switch location.
                                x1 = (x1 + x2) / 2
                                y1 = (y1 + y2) / 2
                                ' the value は above ground
                                If GetPointZ_From_Wedges(x1, y1, wedgeList, enabledFlags, iwedgec, depc) Then
                                    ' The ground is again compared with dep1, the first sample's
                                    ' wedge Z.
                                    abc1 = svDataSource.GetElevationsForOnePoint(x1, y1)
                                    If abc1(svDataSource.SurfaceInfoList.Count - 1).Z >= dep1 Then
                                        ' The switch location is rotated once, then shared by the
                                        ' end of one segment and the start of the next.
                                        SYMENIAUtilities.Geometry.RotateZ(x1, y1, originRotate, angleValue, x1, y1)
                                        wedgesCutLineSegments(iwedge1).pe.X = x1
                                        wedgesCutLineSegments(iwedge1).pe.Y = dep1
                                        wedgesCutLineSegments(iwedge2).ps.X = x1
                                        wedgesCutLineSegments(iwedge2).ps.Y = dep1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Finds the 2D region that contains the fixed point (x2, y2), then walks the edges of that
        ''' region's first polygon. The first edge crossing the segment from (x, y) to (x2, y2)
        ''' replaces (x, y) with the crossing point. With no containing region, no polygon or no
        ''' crossing, x and y are left unchanged.
        ''' </summary>
        Private Sub GetIntersectedPoint(ByRef x As Double, ByRef y As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal dataSource3DTo2D As SVDataSource3DTo2D)
            Dim sysType As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            Dim R As ArrayList = dataSource3DTo2D.RegionInfoList_3Dto2D, _
                pxin As Double = x2, pyin As Double = y2, iReg_pm As Integer = -1, _
                iReg As Integer, iRegP As Integer, regP As OneRegion, outline As OneRegionPolygon, v1 As OneRegionPoint, v2 As OneRegionPoint, _
                xx As Double, yy As Double, blnCollinearWithBoundary As Boolean = False, blnCollinear As Boolean = False

            ' iReg receives the containing region's index. The other flags this call returns are
            ' not used here.
            If SYMENIAUtilities.Geometry.PointInsideRegions(sysType, R, pxin, pyin, iReg, iReg_pm, blnCollinearWithBoundary, blnCollinear) Then
                regP = R.Item(iReg)
                If regP.PolygonList IsNot Nothing AndAlso regP.PolygonList.Count > 0 Then
                    ' Only the first polygon of the region is treated as its outline.
                    outline = regP.PolygonList.Item(0)
                    For iRegP = 0 To outline.nVertex - 1
                        v1 = outline.pVertex(iRegP)
                        ' Mod wraps the last vertex back to the first, so the closing edge is
                        ' tested too.
                        v2 = outline.pVertex((iRegP + 1) Mod outline.nVertex)
                        ' The 0.0044 argument is passed as the tolerance of the 2D intersection
                        ' test. Edges are tried in vertex order, so the first crossing found wins
                        ' when there are several.
                        If SYMENIAUtilities.Geometry.LineLine2DIntersected(x, y, x2, y2, v1.X, v1.Y, v2.X, v2.Y, xx, yy, False, 0.0044) Then
                            x = xx : y = yy
                            Return
                        End If
                    Next
                End If
            End If
        End Sub

    End Module
End Namespace
