Imports SYMENIA.FlexPDE
Imports System.IO
Imports System.Math


Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate

        ''' <summary>
        ''' Gets any point boundary names in regions that have at least one climate-specific VB for a specified CBC, in a 2D or 3D model.
        ''' Returned are strings like this, here you can have multiple polygons or circles at the same point. 
        ''' These are then different boundary names at the same location.
        '''	add("sIntegral(AE_" & intCBCIndex & ",'S0 " & oRegion.RegionName & "')/sIntegral(1,'S0 " & oRegion.RegionName & "')")
        ''' </summary>
        ''' <param name="svDataSource">SYMENIA data source to get existing variable names to check for collisions</param>
        ''' <param name="aryBN">Returned list of boundary names at which at least one region-specific climate (CBC) BC is specified, using a specific CBC.</param>
        ''' <returns>Always returns true</returns>
        Public Shared Function Get_BoundaryNamesWhereCBCApplied(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intCBCIndex As Integer, ByRef aryBN As ArrayList) As Boolean
            Dim pOneSurface As OneSurface = Nothing
            Dim nSurface As Integer
            Dim nSystemType As GeneralDEF.SYSTEM_TYPE
            Dim pSurface As List(Of OneSurface)
            Dim aryRegion, aryFeatureInternal As ArrayList
            Dim pOneRegion As OneRegion
            Dim pOneFeature As OneFeature
            Dim pOneRegionPolygon As OneRegionPolygon
            Dim pOneRegionPoint As OneRegionPoint
            Dim pPointSettings As PointSettings

            nSystemType = svDataSource.SystemType
            pSurface = svDataSource.SurfaceInfoList
            aryRegion = svDataSource.RegionInfoList
            'Not using multiple segments for this check (at least not now).
            aryFeatureInternal = svDataSource.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
            ' A 2D model makes a single pass with zz = 0 and pOneSurface left as Nothing. Surface
            ' BCs are read only in 3D, so pOneSurface is always set when it is dereferenced.
            If nSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                nSurface = pSurface.Count
            Else
                nSurface = 1
            End If
            For zz = 0 To nSurface - 1
                If nSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then pOneSurface = pSurface(zz)
                For ff = 0 To aryRegion.Count - 1
                    pOneRegion = aryRegion(ff)
                    ' Surface BCs are checked with the limit flag True, while the point and line
                    ' checks below pass False.
                    If nSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, True) Then
                        For Each BC In svDataSource.GetSurfaceBC(softwareID, pOneSurface.SurfaceID, ff)
                            If BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC AndAlso BC.Index_CBC <> -1 Then
                                If intCBCIndex = BC.Index_CBC Then
                                    'One region-specific BC buries non-region-specific BCs (which have sIntegral in them). 
                                    aryBN.Add("sIntegral(AE_" & intCBCIndex & ",'Surface " & zz + 1 & "','" & pOneRegion.RegionName & "')/sIntegral(1,'Surface " & zz + 1 & "','" & pOneRegion.RegionName & "')")
                                End If
                            End If
                        Next
                    End If
                    If Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, False) Then
                        For p1 = 0 To pOneRegion.PolygonList.Count - 1
                            pOneRegionPolygon = pOneRegion.PolygonList(p1)
                            For ss = 0 To pOneRegionPolygon.nVertex - 1
                                pOneRegionPoint = pOneRegionPolygon.pVertex(ss)
                                'Bug identified 9/20/2023. The function also needs to include the surface number in the function call.
                                'Otherwise, when FlexPDE parses the point BCs, it fails. There's an outer product function to create the
                                'point BCs for points coincident with a BV segment that after a certain point in time gets broken into
                                'two or more lines all having the same boundary name but returning different values. This outer product
                                'function can get the wrong values as it cannot find the correct points if the surface is not known (other places)
                                'have the same issue (9/20/2023).
                                For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                    pPointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                                    ' A point counts when the CBC is the BC type itself or sits as
                                    ' the second-type part of a Cauchy BC. Either way Index_CBC
                                    ' must name this CBC.
                                    If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                        ' Points with no mesh point settings have no boundary name
                                        ' to write, so they are skipped even when a CBC is
                                        ' applied.
                                        If BC.Index_CBC <> -1 AndAlso pPointSettings IsNot Nothing Then
                                            If intCBCIndex = BC.Index_CBC Then
                                                ' Nothing stops the same boundary name being added
                                                ' more than once here. A point shared by several
                                                ' polygons, a circle, or an internal line gives one
                                                ' entry per occurrence.
                                                aryBN.Add("Line_Integral(AE_" & intCBCIndex & ",'" & pPointSettings.BoundaryName & "')/Line_Integral(1,'" & pPointSettings.BoundaryName & "')")
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        Next

                        For pp = 0 To pOneRegion.CircleList.Count - 1
                            pOneRegionPoint = CType(pOneRegion.CircleList(pp), OneRegionCircle).point0
                            'See previous comment when SV Flux introduced surface values into HF climate lines/point BCs.
                            For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                pPointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                                If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    If BC.Index_CBC <> -1 AndAlso pPointSettings IsNot Nothing Then
                                        If intCBCIndex = BC.Index_CBC Then
                                            aryBN.Add("Line_Integral(AE_" & intCBCIndex & ",'" & pPointSettings.BoundaryName & "')/Line_Integral(1,'" & pPointSettings.BoundaryName & "')")
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next

                'Next check for CBC use in internal lines
                For ii = 0 To aryFeatureInternal.Count - 1
                    pOneFeature = aryFeatureInternal(ii)
                    If Not GeneralCode.Check_SurfaceAndFeatureLimited(svDataSource, zz, pOneFeature, False, True) Then
                        pOneRegionPolygon = pOneFeature.Polyline
                        For pp = 0 To pOneRegionPolygon.nVertex - 1
                            pOneRegionPoint = pOneRegionPolygon.pVertex(pp)
                            ' Bug identified 9/20/2023. The function also needs to include the surface number in the function call.
                            ' Otherwise, when FlexPDE parses the point BCs, it fails. There's an outer product function to create the
                            'point BCs for points coincident with a BV segment that after a certain point in time gets broken into
                            'two or more lines all having the same boundary name but returning different values. This outer product
                            'function can get the wrong values as it cannot find the correct points if the surface is not known (other places)
                            'have the same issue (9/20/2023).
                            For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                Dim pPointSettingsForInternal As PointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                                If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    If BC.Index_CBC <> -1 AndAlso pPointSettingsForInternal IsNot Nothing Then
                                        If intCBCIndex = BC.Index_CBC Then
                                            aryBN.Add("Line_Integral(AE_" & intCBCIndex & ",'" & pPointSettingsForInternal.BoundaryName & "')/Line_Integral(1,'" & pPointSettingsForInternal.BoundaryName & "')")
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next

            Next

            ' The result is always True. The outcome is whatever was appended to aryBN, which is
            ' never cleared here, so names from earlier calls remain.
            Return True

        End Function
        ''' <summary>
        ''' Adds the materials (by index) where all BNs/regions in a surface have the climate-specific CBC applied. Does not matter if SV Flux. HF or other BCs.
        ''' </summary>
        ''' <param name="svDataSource">solver</param>
        ''' <param name="intCBCIndex">index to the CBC</param>
        ''' <param name="arrMaterials">where material collection stores to</param>
        ''' <returns>count of materials in the array input</returns>
        Public Shared Function Get_AppliedCBCMaterialArray(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intCBCIndex As Integer, ByRef arrMaterials As ArrayList) As Integer
            ' Given the CBC index and source, return a list of materials that contain points having said BC applied
            Dim iCount As Integer = 0

            Dim pOneSurface As OneSurface = Nothing
            Dim nSurface As Integer

            Dim iMaterial As Integer


            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                nSurface = svDataSource.SurfaceInfoList.Count
            Else
                nSurface = 1
            End If
            For zz = 0 To nSurface - 1
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then pOneSurface = svDataSource.SurfaceInfoList(zz)
                For ff = 0 To svDataSource.RegionInfoList.Count - 1
                    Dim pOneRegion = CType(svDataSource.RegionInfoList(ff), OneRegion)
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, True) Then
                        For Each BC In svDataSource.GetSurfaceBC(softwareID, pOneSurface.SurfaceID, ff)
                            If BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC AndAlso BC.Index_CBC <> -1 Then
                                ' The layer index is read only when the region has an entry for
                                ' this surface. Surface BCs whose layer material is -1 are not
                                ' added.
                                If intCBCIndex = BC.Index_CBC AndAlso pOneRegion.RegionLayerSoilIndex.Count > zz Then
                                    iMaterial = pOneRegion.RegionLayerSoilIndex(zz)
                                    If iMaterial <> -1 AndAlso Not arrMaterials.Contains(iMaterial) Then
                                        iCount += 1
                                        arrMaterials.Add(iMaterial)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    If Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, False) Then
                        For p1 = 0 To pOneRegion.PolygonList.Count - 1
                            Dim pOneRegionPolygon As OneRegionPolygon = pOneRegion.PolygonList(p1)
                            For ss = 0 To pOneRegionPolygon.nVertex - 1
                                Dim pOneRegionPoint = pOneRegionPolygon.pVertex(ss)
                                For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                    If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                        If BC.Index_CBC <> -1 Then
                                            If intCBCIndex = BC.Index_CBC Then
                                                ' The region's own soil index is the default. In 3D
                                                ' it is replaced by the layer index when the region
                                                ' has one for this surface; otherwise the region
                                                ' index is kept.
                                                iMaterial = pOneRegion.RegionSoilIndex
                                                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                                    If pOneRegion.RegionLayerSoilIndex.Count > zz Then iMaterial = pOneRegion.RegionLayerSoilIndex(zz)
                                                Else
                                                    iMaterial = pOneRegion.RegionSoilIndex
                                                End If
                                                If Not arrMaterials.Contains(iMaterial) Then
                                                    iCount += 1
                                                    arrMaterials.Add(iMaterial)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        Next

                        For pp = 0 To pOneRegion.CircleList.Count - 1
                            ' A circle is represented by its centre point, point0, and that
                            ' point's BCs decide whether the circle counts.
                            Dim pOneRegionPoint = CType(pOneRegion.CircleList(pp), OneRegionCircle).point0
                            For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    If BC.Index_CBC <> -1 Then
                                        If intCBCIndex = BC.Index_CBC Then
                                            iMaterial = pOneRegion.RegionSoilIndex
                                            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                                If pOneRegion.RegionLayerSoilIndex.Count > zz Then iMaterial = pOneRegion.RegionLayerSoilIndex(zz)
                                            Else
                                                iMaterial = pOneRegion.RegionSoilIndex
                                            End If

                                            If Not arrMaterials.Contains(iMaterial) Then
                                                iCount += 1
                                                arrMaterials.Add(iMaterial)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            Next

            Return iCount

        End Function

        ''' <summary>
        ''' Return a list of boundaries where the climate and BC is applied.
        ''' 7/17/2020   Change to check 2nd order cauchy. Otherwise, FLOW jumps.
        ''' </summary>
        ''' <param name="softwareID"></param>
        ''' <param name="svDataSource">svflux solver</param>
        ''' <param name="intCBCIndex">index into CBC list</param>
        ''' <param name="arrBoundaries">Return array list</param>
        Public Shared Function Get_AppliedCBC_BNArray(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intCBCIndex As Integer, ByRef arrBoundaries As ArrayList) As Integer
            ' Surface boundaries are stored as "S<surface> <region>", for example "S2 Clay" for
            ' region Clay on the second surface. Point boundaries are stored under their mesh
            ' boundary name. The count covers only names newly added by this call.
            Dim iCount As Integer = 0

            Dim pOneSurface As OneSurface = Nothing
            Dim nSurface As Integer
            Dim nSystemType As GeneralDEF.SYSTEM_TYPE
            Dim pPointSettings As PointSettings
            nSystemType = svDataSource.SystemType

            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                nSurface = svDataSource.SurfaceInfoList.Count
            Else
                nSurface = 1
            End If
            For zz = 0 To nSurface - 1
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then pOneSurface = svDataSource.SurfaceInfoList(zz)
                For ff = 0 To svDataSource.RegionInfoList.Count - 1
                    Dim pOneRegion = CType(svDataSource.RegionInfoList(ff), OneRegion)
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, True) Then
                        For Each BC In svDataSource.GetSurfaceBC(softwareID, pOneSurface.SurfaceID, ff)
                            If BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC AndAlso BC.Index_CBC <> -1 Then
                                If intCBCIndex = BC.Index_CBC Then
                                    ' This name is the key Get_AppliedCBCMaterial searches for.
                                    If Not arrBoundaries.Contains("S" + (zz + 1).ToString + " " + pOneRegion.RegionName) Then
                                        iCount += 1
                                        arrBoundaries.Add("S" + (zz + 1).ToString + " " + pOneRegion.RegionName)
                                    End If
                                End If
                            End If
                        Next
                    End If
                    If Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, False) Then
                        For p1 = 0 To pOneRegion.PolygonList.Count - 1
                            Dim pOneRegionPolygon As OneRegionPolygon = pOneRegion.PolygonList(p1)
                            For ss = 0 To pOneRegionPolygon.nVertex - 1
                                Dim pOneRegionPoint = pOneRegionPolygon.pVertex(ss)
                                pPointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                                For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                    If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                        If BC.Index_CBC <> -1 AndAlso pPointSettings IsNot Nothing Then
                                            If intCBCIndex = BC.Index_CBC Then
                                                If Not arrBoundaries.Contains(pPointSettings.BoundaryName) Then
                                                    iCount += 1
                                                    arrBoundaries.Add(pPointSettings.BoundaryName)
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        Next

                        For pp = 0 To pOneRegion.CircleList.Count - 1
                            Dim pOneRegionPoint = CType(pOneRegion.CircleList(pp), OneRegionCircle).point0
                            ' The point settings lookup comes before the BC loop, and a point
                            ' without settings adds nothing.
                            pPointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                            For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                If BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    If BC.Index_CBC <> -1 AndAlso pPointSettings IsNot Nothing Then
                                        If intCBCIndex = BC.Index_CBC Then
                                            If Not arrBoundaries.Contains(pPointSettings.BoundaryName) Then
                                                iCount += 1
                                                arrBoundaries.Add(pPointSettings.BoundaryName)
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                Next
            Next

            Return iCount

        End Function



        ''' <summary>
        ''' Given the boundary name and source, return the material at which a CBC is applied on that boundary
        ''' </summary>
        ''' <param name="svDataSource">svflux solver</param>
        ''' <param name="BoundaryName">The first one 'BN' is use a BN name to find the material with CBC Earth albedo</param>
        ''' <returns>The material name with the CBC earth albedo applied</returns>
        Public Shared Function Get_AppliedCBCMaterial(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal BoundaryName As String) As Integer
            ' The first match wins, in surface, region, polygon, circle order. When no boundary
            ' matches at all, the result stays 0.
            Dim iMaterial As Integer = 0

            Dim pOneSurface As OneSurface = Nothing
            Dim nSurface As Integer
            Dim pPointSettings As PointSettings

            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                nSurface = svDataSource.SurfaceInfoList.Count
            Else
                nSurface = 1
            End If
            For zz = 0 To nSurface - 1
                If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then pOneSurface = svDataSource.SurfaceInfoList(zz)
                For ff = 0 To svDataSource.RegionInfoList.Count - 1
                    Dim pOneRegion = CType(svDataSource.RegionInfoList(ff), OneRegion)
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, True) Then
                        For Each BC In svDataSource.GetSurfaceBC(softwareID, pOneSurface.SurfaceID, ff)
                            ' The match relies on the "S<surface> <region>" name built in
                            ' Get_AppliedCBC_BNArray, with a 1-based surface number. Both must
                            ' keep the same format or surface boundaries will never be found. Any
                            ' CBC index counts here, not one particular CBC.
                            If "S" + (zz + 1).ToString + " " + pOneRegion.RegionName = BoundaryName AndAlso BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC AndAlso BC.Index_CBC <> -1 Then
                                ' A region with too few layer entries for this surface is skipped,
                                ' so the search continues with later regions or surfaces.
                                If pOneRegion.RegionLayerSoilIndex.Count > zz Then
                                    iMaterial = pOneRegion.RegionLayerSoilIndex(zz)
                                    Return iMaterial
                                End If
                            End If
                        Next
                    End If
                    If Not GeneralCode.Check_SurfaceAndRegionLimited(svDataSource, zz, ff, False) Then
                        For p1 = 0 To pOneRegion.PolygonList.Count - 1
                            Dim pOneRegionPolygon As OneRegionPolygon = pOneRegion.PolygonList(p1)
                            For ss = 0 To pOneRegionPolygon.nVertex - 1
                                Dim pOneRegionPoint = pOneRegionPolygon.pVertex(ss)
                                pPointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                                For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                    If pPointSettings IsNot Nothing AndAlso pPointSettings.BoundaryName = BoundaryName AndAlso BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                        If BC.Index_CBC <> -1 Then
                                            ' In 3D, a point whose region has no layer entry for
                                            ' this surface does not return. The search goes on,
                                            ' but iMaterial keeps this RegionSoilIndex. If nothing
                                            ' later matches, that value is what the final Return
                                            ' gives back instead of 0.
                                            iMaterial = pOneRegion.RegionSoilIndex
                                            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                                If pOneRegion.RegionLayerSoilIndex.Count > zz Then
                                                    iMaterial = pOneRegion.RegionLayerSoilIndex(zz)
                                                    Return iMaterial
                                                End If
                                            Else
                                                iMaterial = pOneRegion.RegionSoilIndex
                                                Return iMaterial
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        Next

                        For pp = 0 To pOneRegion.CircleList.Count - 1
                            Dim pOneRegionPoint = CType(pOneRegion.CircleList(pp), OneRegionCircle).point0
                            pPointSettings = svDataSource.GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(pOneRegionPoint.Key)
                            For Each BC In svDataSource.GetPointBC(softwareID, pOneRegionPoint.Key, zz)
                                ' A point matches only when its boundary name equals the one
                                ' requested and a CBC is applied there, either directly or as the
                                ' Cauchy second-type part.
                                If pPointSettings IsNot Nothing AndAlso pPointSettings.BoundaryName = BoundaryName AndAlso BC IsNot Nothing AndAlso (BC.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC OrElse BC.CauchyBC.SecondTypeBCs.BCType = GeneralDEF.BC_FLUX_HEAT_CHEM.ClimateRelatedBCType.CBC) Then
                                    If BC.Index_CBC <> -1 Then
                                        iMaterial = pOneRegion.RegionSoilIndex
                                        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                            If pOneRegion.RegionLayerSoilIndex.Count > zz Then
                                                iMaterial = pOneRegion.RegionLayerSoilIndex(zz)
                                                Return iMaterial
                                            End If
                                        Else
                                            iMaterial = pOneRegion.RegionSoilIndex
                                            Return iMaterial
                                        End If
                                    End If
                                End If
                            Next

                        Next
                    End If
                Next
            Next

            Return iMaterial

        End Function

        ''' <summary>
        ''' Returns the incremement for all applied climate files (SVFlux)
        ''' </summary>
        ''' <param name="softwareID"></param>
        ''' <param name="svDataSource"></param>
        ''' <returns>The increment factor to use to assure the correct data for the month is used at the correct time.</returns>
        Public Shared Function GetGlobalAppliedCBCincrement(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource) As Single
            ' The global increment is the smallest single increment over all applied CBCs, so the
            ' climate file with the finest timing sets it.
            Dim zz As Integer
            Dim onecbc As CBC
            Dim fResult As Single = 1.0
            For zz = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                onecbc = svDataSource.GlobalModelSettings.CBCList(zz)
                ' Only CBCs that are actually applied somewhere take part. If none is applied, the
                ' loop never lowers fResult and 1.0 is returned unscaled, whereas any applied CBC
                ' gives at most 0.99 of its own interval.
                If Get_SingleAppliedCBCcount(softwareID, svDataSource, onecbc.CBCIndex, False, Nothing) > 0 Then
                    Dim fValue As Single = Get_SingleAppliedCBCincrement(onecbc)
                    If fResult > fValue Then fResult = fValue
                End If
            Next
            Return fResult
        End Function

        ''' <summary>
        ''' Returns the incremement of the specific climate file
        ''' </summary>
        ''' <param name="aCBC">the climate file to check.</param>
        ''' <returns>The increment factor to use to assure the correct data for the month is used at the correct time.</returns>
        Private Shared Function Get_SingleAppliedCBCincrement(aCBC As CBC) As Single
            Dim fResult As Single = 1.0

            ' The starting value of 1.0 caps only the daily branch at one day. The global branch
            ' replaces it outright, so the result can exceed one day, or be zero or negative if
            ' IEnd is not above IStart.
            If aCBC.FBCType <> INTERPOLATION_METHOD.SIMPLE Then
                If aCBC.CorrectionOption = FBC_CORRECTION_OPTIONS.GLOBAL_SPECIFICATION Then
                    fResult = aCBC.IEnd - aCBC.IStart
                ElseIf aCBC.CorrectionOption = FBC_CORRECTION_OPTIONS.DAILY_SPECIFICATION Then   'Cannot go below the smallest increment in the file. Actually more than one file may have the same time frame - FBCDailyDataList.
                    ' Several daily data entries may cover the same period, and the shortest
                    ' duration among them sets the increment. Duration is in hours, so it is
                    ' divided by 24 to give days.
                    For zz = 0 To aCBC.FBCDailyDataList.Count - 1
                        Dim oneFBCDailyDATA As FBC_DailyDATA = aCBC.FBCDailyDataList(zz)
                        If fResult > oneFBCDailyDATA.duration / 24.0F Then fResult = oneFBCDailyDATA.duration / 24.0F
                    Next
                End If
            End If
            ' The 0.99 factor keeps the step just under the climate data interval. With daily
            ' records of 6, 12 and 24 hours the smallest is 6/24 = 0.25 day, so the result is
            ' 0.2475. With the global option and IEnd - IStart = 2, the result is 1.98. For SIMPLE
            ' interpolation, or an empty daily list, it is 0.99.
            Return fResult * 0.99
        End Function

        ''' <summary>
        ''' When the model time unit is days and a climate boundary condition driven by a climate file is applied,
        ''' checks the maximum time increment and offers to reduce it.
        ''' </summary>
        ''' <param name="svDataSource"></param>
        Public Shared Sub Check_MaxTimeInc(ByRef svDataSource As SYMENIAFrontEndModelSource, Optional ByVal strMsgTitle As String = "TR_CheckMaxIncrement")

            If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then Exit Sub
            ' TimeLimit is a fraction of a day, so it is meaningful only when the model time unit
            ' is exactly "day". Any other unit leaves the increments untouched, and FEHM models
            ' are skipped entirely.
            If svDataSource.GlobalModelSettings.UnitS.time <> "day" Then Exit Sub

            ' This is an ElseIf, so the SV Heat limit is tested only when SVFlux is absent or has
            ' no applied climate BC. When both apply, the SVFlux value wins.
            If svDataSource.HasSVFlux AndAlso GetGlobalAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource) > 0 Then
                'For SVFlux, must be at most 0.5% (0.005) of a day in all phases whenever any climate file-driven BC is applied
                Set_MaxTimeInc(svDataSource, 0.005, "TR_whenClimateBCApplied", strMsgTitle)

            ElseIf svDataSource.HasSVHeat AndAlso IsAppliedCBCListForSVHeatSmallIncrement(svDataSource) Then
                ' For SV Heat, must be 0.004999999888241291 of a day in all phases whenever the ATM BC that is file-driven is applied (This increment works for a problem with a significant gradient in a cell that causes time-stepping to always return to a previous time-step because the solver thinks the minimum time-step would cause an error.)
                '0.005 still does this for Hydautic3 (1/20/2020).
                Set_MaxTimeInc(svDataSource, 0.004999999888241291, "TR_whenClimateBCApplied", strMsgTitle)
            End If

        End Sub

        Public Shared Function isCBCStaged(ByVal BC As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean
            ' A CBC counts as staged as soon as any of its segment, sidewall, sidewall-layer,
            ' surface or surface-boundary ID lists holds at least one entry.
            Return (BC.AppliedSegmentIDs.Count + BC.AppliedSidewallSegmentIDs.Count + BC.AppliedSidewallLayerIDs.Count + BC.AppliedSurfaceSurfaceIDs.Count + BC.AppliedSurfaceBoundaryIDs.Count > 0)
        End Function

        Public Shared Sub Set_MaxTimeInc(ByRef svDataSource As SYMENIAFrontEndModelSource, ByVal TimeLimit As Double, ByVal strMsgItem As String, Optional ByVal strMsgTitle As String = "TR_CheckMaxIncrement")
            ' For the GP solver nothing changes unless the problem is transient. With advanced
            ' time convergence the limit goes on each stage; otherwise it goes on the one global
            ' maximum increment.
            If svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
                Dim bCheckAlreadyDone As Boolean = False
                Dim bDoTimeStepMaxChange As Boolean = False
                If svDataSource.TransientProblem Then
                    If svDataSource.GlobalModelSettings.GPSolverSettings.AdvancedTimeConvergence Then
                        'Apply to each stage individually
                        For zz = 0 To svDataSource.GlobalModelSettings.StageInfoList.Count - 1
                            Dim oneStageSetting As GeneralDEF.MODEL_STAGE_SETTINGs = svDataSource.GlobalModelSettings.StageInfoList(zz)
                            If Not oneStageSetting.bSteady AndAlso oneStageSetting.timeMax > TimeLimit Then
                                ' The question is asked once, at the first stage that needs it.
                                ' That single Yes or No then governs every later transient stage.
                                ' Steady stages, and stages already at or below the limit, are
                                ' never prompted or changed.
                                If Not bCheckAlreadyDone Then   ' Annouce for the overall model, once.
                                    If MessageBox.Show(GlobalSettings.Language.Translate("TR_MaximumIncrementValueLessThanOrEqualTo{param1}%OfADayRecommended", (TimeLimit * 100).ToString, Nothing, Nothing, Nothing, Nothing) _
                                & " " & GlobalSettings.Language.Translate(strMsgItem, Nothing, Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & GlobalSettings.Language.Translate("TR_ApplyMaximumIncrement", Nothing, Nothing, Nothing, Nothing, Nothing),
                                                  GlobalSettings.Language.Translate(strMsgTitle, Nothing, Nothing, Nothing, Nothing, Nothing),
                                                  MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                        bDoTimeStepMaxChange = True
                                    End If
                                    bCheckAlreadyDone = True
                                End If
                                ' Once the user has agreed, each later stage is capped only if its
                                ' own maximum is still above the limit.
                                If bDoTimeStepMaxChange AndAlso oneStageSetting.timeMax > TimeLimit Then
                                    oneStageSetting.timeMax = TimeLimit
                                    ' The initial increment is reset only when it now exceeds the
                                    ' new maximum, and then to a tenth of the limit. The minimum
                                    ' is reset only when it exceeds that increment, and then to a
                                    ' hundredth. With TimeLimit 0.005 this gives 0.0005 and
                                    ' 0.00005.
                                    If oneStageSetting.timeIncr > oneStageSetting.timeMax Then oneStageSetting.timeIncr = TimeLimit * 0.1
                                    If oneStageSetting.timeMin > oneStageSetting.timeIncr Then oneStageSetting.timeMin = TimeLimit * 0.01
                                End If
                            End If
                        Next

                    ElseIf svDataSource.GlobalModelSettings.GPSolverSettings.MaximumTimeIncrement > TimeLimit Then
                        If Not bCheckAlreadyDone Then
                            If MessageBox.Show(GlobalSettings.Language.Translate("TR_MaximumIncrementValueLessThanOrEqualTo{param1}%OfADayRecommended", (TimeLimit * 100).ToString, Nothing, Nothing, Nothing, Nothing) _
                        & " " & GlobalSettings.Language.Translate(strMsgItem, Nothing, Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & GlobalSettings.Language.Translate("TR_ApplyMaximumIncrement", Nothing, Nothing, Nothing, Nothing, Nothing),
                              GlobalSettings.Language.Translate(strMsgTitle, Nothing, Nothing, Nothing, Nothing, Nothing),
                              MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                bDoTimeStepMaxChange = True
                            End If
                            bCheckAlreadyDone = True
                        End If
                        If bDoTimeStepMaxChange Then
                            svDataSource.GlobalModelSettings.GPSolverSettings.MaximumTimeIncrement = TimeLimit
                            ' With a single global setting, as per stage, the initial increment
                            ' drops to a tenth of the limit and the minimum to a hundredth. With
                            ' TimeLimit 0.005 these become 0.0005 and 0.00005.
                            If svDataSource.GlobalModelSettings.GPSolverSettings.InitialTimeIncrement > svDataSource.GlobalModelSettings.GPSolverSettings.MaximumTimeIncrement Then svDataSource.GlobalModelSettings.GPSolverSettings.InitialTimeIncrement = TimeLimit * 0.1
                            If svDataSource.GlobalModelSettings.GPSolverSettings.MinimumTimeIncrement > svDataSource.GlobalModelSettings.GPSolverSettings.InitialTimeIncrement Then svDataSource.GlobalModelSettings.GPSolverSettings.MinimumTimeIncrement = TimeLimit * 0.01
                        End If
                    End If
                End If
            Else
                ' The stored maximum is Single, so the limit is converted with CSng before
                ' comparing. This keeps a value equal to the limit from counting as greater.
                If svDataSource.GlobalModelSettings.ModelSettings.MaximumTimeStep > CSng(TimeLimit) Then
                    If MessageBox.Show(GlobalSettings.Language.Translate("TR_MaximumIncrementValueLessThanOrEqualTo{param1}%OfADayRecommended", (TimeLimit).ToString, Nothing, Nothing, Nothing, Nothing) _
                                & " " & GlobalSettings.Language.Translate(strMsgItem, Nothing, Nothing, Nothing, Nothing, Nothing) & Environment.NewLine & GlobalSettings.Language.Translate("TR_ApplyMaximumIncrement", Nothing, Nothing, Nothing, Nothing, Nothing),
                                          GlobalSettings.Language.Translate(strMsgTitle, Nothing, Nothing, Nothing, Nothing, Nothing),
                                          MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        svDataSource.GlobalModelSettings.ModelSettings.MaximumTimeStep = TimeLimit
                        ' Outside the GP solver the initial increment is clamped to the new
                        ' maximum itself, not to a fraction of it. The minimum increment is left
                        ' as it is.
                        If svDataSource.GlobalModelSettings.ModelSettings.InitialTimeIncrement > svDataSource.GlobalModelSettings.ModelSettings.MaximumTimeStep Then svDataSource.GlobalModelSettings.ModelSettings.InitialTimeIncrement = svDataSource.GlobalModelSettings.ModelSettings.MaximumTimeStep
                    End If
                End If
            End If
        End Sub



    End Class
End Namespace
