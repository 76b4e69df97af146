Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Serialization

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource


    ''' <summary>
    ''' region information which is effective for physics and chemical simulations, but the region information may also be defined in BC
    ''' Note: If you use this as a List, then you must keep backward compatibilities. So far (20200127), this is used as a Fixed Size Array of size 2
    ''' </summary>
    ' <XmlArray("Regions")>
    ' <XmlArrayItem("Region", GetType(OneRegion))>
    ' Public RegionInfoList As ArrayList


    ''' <summary>
    ''' List of surfaces
    ''' </summary>
    ' <XmlArray("Surfaces")>
    ' <XmlArrayItem("Surface", GetType(OneSurface))>
    ' Public SurfaceInfoList As List(Of OneSurface)




#Region "Extract BC"



    ''' <summary>
    ''' find all BCs in BC_Seismic_2D collection
    ''' </summary>
    ''' <param name="pointBNIndex">boundary node index in 2D space</param>
    ''' <param name="isSegment">Is this relating with segment</param>
    ''' <param name="isLine">Is this relating with segment on a line</param>
    ''' <param name="surfaceIndex">Surface index, only meaningful  if isSegment = true and if isLine = true</param>
    ''' <returns></returns>
    Public Function GetSeismicPointBC(pointBNIndex As Integer, isSegment As Boolean, isLine As Boolean, surfaceIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SEISMIC)
        ' The Where filter is deferred, so IsSame runs again each time the result is enumerated.
        Return From p In FindAllSeismicPointBCs(pointBNIndex, False)
               Where IsSame(pointBNIndex, isSegment, isLine, surfaceIndex, p)
    End Function

    ''' <summary>
    ''' True when bc refers to pointBNIndex as the kind asked for: a 2D segment or point, or in 3D a
    ''' sidewall, line segment or point on surfaceIndex.
    ''' </summary>
    Private Function IsSame(pointBNIndex As Integer, isSegment As Boolean, isLine As Boolean, surfaceIndex As Integer, bc As GeneralDEF.BC_SEISMIC) As Boolean
        If SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            Return If(isSegment, bc.ContainsReferenceSegment2D(pointBNIndex), bc.ContainsReferencePoint2D(pointBNIndex))
        ElseIf isSegment Then
            Return bc.ContainsReferenceSidewall(surfaceIndex, pointBNIndex)
        ElseIf isLine Then
            Return bc.ContainsReferenceSegment3D(surfaceIndex, pointBNIndex)
        Else
            Return bc.ContainsReferencePoint3D(surfaceIndex, pointBNIndex)
        End If
    End Function

#End Region

#Region "Remove BCs"
    ''' <summary>
    ''' Remove old BCs at the defined boundary nodeSegment, 2D/3D space
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index, user defined boundary node</param>
    ''' <remarks>Slow method, needs to be modified/removed in future release</remarks>
    Public Sub RemoveAllPointBC(pointBNIndex As Integer)

        Dim RemoveBC = Sub(bcs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                           If Not bcs Is Nothing Then
                               For Each oneBC In bcs
                                   ' All three reference kinds (point, segment, sidewall) are
                                   ' cleared for this index. This loop only drops references. The
                                   ' BC objects stay in their lists even if nothing refers to them
                                   ' any more.
                                   oneBC.RemoveAllReferenceBoundary(pointBNIndex)
                                   oneBC.RemoveReferenceSegment(pointBNIndex)
                                   oneBC.RemoveAllReferenceSidewall(pointBNIndex)
                               Next
                           End If
                       End Sub

        ' The five flux, chem, gas, heat and air lists share one element type, so one lambda
        ' serves all of them. Solid and seismic BCs have their own types and need separate loops.
        RemoveBC(SVFLUX_BCs)
        RemoveBC(SVCHEM_BCs)
        RemoveBC(SVGasDiffusion_BCs)
        RemoveBC(SVHEAT_BCs)
        RemoveBC(SVAIR_BCs)

        ' SVSOLID_BCs is walked without a Nothing check, so it must be initialised before this
        ' call. The same holds for SVSEISMIC_BCs below.
        For Each oneBC In SVSOLID_BCs
            oneBC.RemoveAllReferencePoint(pointBNIndex)
            oneBC.RemoveAllReferenceSegment(pointBNIndex)
            oneBC.RemoveAllReferenceSidewall(pointBNIndex)
        Next

        For Each oneBC In SVSEISMIC_BCs
            oneBC.RemoveAllReferencePoint(pointBNIndex)
            oneBC.RemoveAllReferenceSegment(pointBNIndex)
            oneBC.RemoveAllReferenceSidewall(pointBNIndex)
        Next

    End Sub

#End Region

#Region "Edit boundary (BN strip 2D/3D) node BCs"

    ''' <summary>
    ''' Set the boundary node defined segment BC
    ''' </summary>
    ''' <param name="softwareID">Module of the BC list</param>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Old bc removed, new BC added, and should be added following boundary node index order</remarks>
    Public Sub SetSegmentBC_2D(softwareID As GlobalSettings.SYMENIA_SOFTWARE, pointBNIndex As Integer, pointBC As GeneralDEF.BC_FLUX_HEAT_CHEM)

        ' This method is for 2D models only. A 3D model throws InvalidDataException before any
        ' list is changed.
        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")

        ' Every existing BC in the module list drops this segment before the new BC is added. If
        ' the order were reversed, the loop would also strip the reference from the new BC.
        For Each bc In BCs(softwareID)
            bc.RemoveReferenceSegment(pointBNIndex)
        Next

        ' The list receives the Clone() result, not the pointBC instance passed in by the caller.
        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM)
        ' The Key is the node index itself, not a unique ID. A 2D solid point BC and a 2D solid
        ' segment BC at the same node get the same Key and the same Title.
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated BC_" & pointBNIndex.ToString()
        newBC.AddReferenceSegment(pointBNIndex)
        BCs(softwareID).Add(newBC)
    End Sub

    ''' <summary>
    ''' Set the point BC
    ''' </summary>
    ''' <param name="softwareID">Module of the BC list</param>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="surfaceIndex">Surface index, applied to the sidewall</param>
    ''' <param name="pointBC">Input data, will be cloned (BC transfered to pointBC_point)</param>
    ''' <remarks></remarks>
    Public Sub SetSegmentBC_3D(softwareID As GlobalSettings.SYMENIA_SOFTWARE, pointBNIndex As Integer, surfaceIndex As Integer, pointBC As GeneralDEF.BC_FLUX_HEAT_CHEM)

        ' This method is for 3D models only. 2D models throw before any list is changed.
        If SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")

        For Each bc In BCs(softwareID)
            ' Only the sidewall reference on this surface is cleared. Point and segment references
            ' at the same node are left as they are.
            bc.RemoveReferenceSidewall(surfaceIndex, pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated BC_" & pointBNIndex.ToString() & "_" & (surfaceIndex + 1).ToString()
        newBC.AddReferenceSidewall(surfaceIndex, pointBNIndex)
        BCs(softwareID).Add(newBC)

    End Sub

    ''' <summary>
    ''' Set the boundary node defined point BC
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Old bc removed, new BC added, and should be added following boundary node index order</remarks>
    Public Sub SetSolidPointBC_2D(pointBNIndex As Integer, pointBC As GeneralDEF.BC_SOLID)

        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")

        ' Every solid BC drops this 2D point before the new one is added. Doing it after the Add
        ' would clear the new BC too.
        For Each bc In SVSOLID_BCs
            bc.RemoveReferencePoint2D(pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_SOLID)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated SVSOLID BC_" & pointBNIndex.ToString()
        newBC.AddReferencePoint2D(pointBNIndex)
        SVSOLID_BCs.Add(newBC)
    End Sub


    ''' <summary>
    ''' Set the boundary node defined segment BC
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Old bc removed, new BC added, and should be added following boundary node index order</remarks>
    Public Sub SetSolidSegmentBC_2D(pointBNIndex As Integer, pointBC As GeneralDEF.BC_SOLID)

        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")

        ' Every solid BC drops this 2D segment first, so the new BC is the last one added for it.
        For Each bc In SVSOLID_BCs
            bc.RemoveReferenceSegment2D(pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_SOLID)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated SVSOLID BC_" & pointBNIndex.ToString()
        newBC.AddReferenceSegment2D(pointBNIndex)
        SVSOLID_BCs.Add(newBC)
    End Sub

    ''' <summary>
    ''' Set the point BC
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="surfaceIndex">Surface index, applied to the sidewall</param>
    ''' <param name="includePoint">Is this boundary node part of points</param>
    ''' <param name="includeSegment">Is this boundary node part of sidewall segments</param>
    ''' <param name="includeSidewall">Is this boundary node on the sidewall</param>
    ''' <param name="pointBC">Input data, will be cloned (BC transfered to pointBC_point)</param>
    ''' <remarks></remarks>
    Public Sub SetSolidPointSegmentBC_3D(pointBNIndex As Integer, surfaceIndex As Integer, includePoint As Boolean, includeSegment As Boolean, includeSidewall As Boolean, pointBC As GeneralDEF.BC_SOLID)

        If SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")
        ' At least one include flag must be True. Otherwise no reference would be removed or
        ' added, and the list would gain a BC that refers to nothing.
        If Not includePoint AndAlso Not includeSegment AndAlso Not includeSidewall Then Throw New System.IO.InvalidDataException("Wrong BC parameters, contact developers")

        For Each bc In SVSOLID_BCs
            ' Only the requested reference kinds are cleared for this surface and node. Kinds not
            ' requested stay with whatever BC held them before, so one node can end up split
            ' across several BCs.
            If includePoint Then bc.RemoveReferencePoint3D(surfaceIndex, pointBNIndex)
            If includeSegment Then bc.RemoveReferenceSegment3D(surfaceIndex, pointBNIndex)
            If includeSidewall Then bc.RemoveReferenceSidewall(surfaceIndex, pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_SOLID)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated SVSOLID BC_" & pointBNIndex.ToString() & "_" & (surfaceIndex + 1).ToString()
        ' The new BC takes exactly the reference kinds that were cleared above, so each cleared
        ' kind now points to this BC alone.
        If includePoint Then newBC.AddReferencePoint3D(surfaceIndex, pointBNIndex)
        If includeSegment Then newBC.AddReferenceSegment3D(surfaceIndex, pointBNIndex)
        If includeSidewall Then newBC.AddReferenceSidewall(surfaceIndex, pointBNIndex)
        SVSOLID_BCs.Add(newBC)

    End Sub


    ''' <summary>
    ''' Set the boundary node defined point BC
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Old bc removed, new BC added, and should be added following boundary node index order</remarks>
    Public Sub SetSeismicPointBC_2D(pointBNIndex As Integer, pointBC As GeneralDEF.BC_SEISMIC)

        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")

        ' Every seismic BC drops this 2D point before the new BC claims it.
        For Each bc In SVSEISMIC_BCs
            bc.RemoveReferencePoint2D(pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_SEISMIC)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated SVSEISMIC BC_" & pointBNIndex.ToString()
        newBC.AddReferencePoint2D(pointBNIndex)
        SVSEISMIC_BCs.Add(newBC)
    End Sub

    ''' <summary>
    ''' Set the boundary node defined segment BC
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Old bc removed, new BC added, and should be added following boundary node index order</remarks>
    Public Sub SetSeismicSegmentBC_2D(pointBNIndex As Integer, pointBC As GeneralDEF.BC_SEISMIC)

        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")

        ' Every seismic BC drops this 2D segment before the new BC claims it.
        For Each bc In SVSEISMIC_BCs
            bc.RemoveReferenceSegment2D(pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_SEISMIC)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated SVSEISMIC BC_" & pointBNIndex.ToString()
        newBC.AddReferenceSegment2D(pointBNIndex)
        SVSEISMIC_BCs.Add(newBC)
    End Sub

    ''' <summary>
    ''' Set the point BC
    ''' </summary>
    ''' <param name="pointBNIndex">Boundary node index (defined by user)</param>
    ''' <param name="surfaceIndex">Surface index, applied to the sidewall</param>
    ''' <param name="includePoint">Is this boundary node part of points</param>
    ''' <param name="includeSegment">Is this boundary node part of sidewall segments</param>
    ''' <param name="includeSidewall">Is this boundary node on the sidewall</param>
    ''' <param name="pointBC">Input data, will be cloned (BC transfered to pointBC_point)</param>
    ''' <remarks></remarks>
    Public Sub SetSeismicPointSegmentBC_3D(pointBNIndex As Integer, surfaceIndex As Integer, includePoint As Boolean, includeSegment As Boolean, includeSidewall As Boolean, pointBC As GeneralDEF.BC_SEISMIC)

        If SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Throw New System.IO.InvalidDataException("Wrong BC type, contact developers")
        If Not includePoint AndAlso Not includeSegment AndAlso Not includeSidewall Then Throw New System.IO.InvalidDataException("Wrong BC parameters, contact developers")

        ' The same per-kind clearing as the solid 3D setter, applied to the seismic list.
        For Each bc In SVSEISMIC_BCs
            If includePoint Then bc.RemoveReferencePoint3D(surfaceIndex, pointBNIndex)
            If includeSegment Then bc.RemoveReferenceSegment3D(surfaceIndex, pointBNIndex)
            If includeSidewall Then bc.RemoveReferenceSidewall(surfaceIndex, pointBNIndex)
        Next

        Dim newBC = CType(pointBC.Clone(), GeneralDEF.BC_SEISMIC)
        newBC.Key = pointBNIndex
        newBC.Title = "Autogenerated SVSEISMIC BC_" & pointBNIndex.ToString() & "_" & (surfaceIndex + 1).ToString()
        If includePoint Then newBC.AddReferencePoint3D(surfaceIndex, pointBNIndex)
        If includeSegment Then newBC.AddReferenceSegment3D(surfaceIndex, pointBNIndex)
        If includeSidewall Then newBC.AddReferenceSidewall(surfaceIndex, pointBNIndex)
        SVSEISMIC_BCs.Add(newBC)

    End Sub

#End Region

#Region "Edit boundary (Surfaces) BC"


    ''' <summary>
    ''' Find all BC_FLUXHEATCHEM related to this surface in SVFLUX, AQUEOUSCHEM, SVHEAT, SVAIRFLOW
    ''' </summary>
    ''' <returns></returns>
    Private Function FindAllSurfaceBCs(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer, createIfMissing As Boolean) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Dim BCList = BCs(softwareID)


        ' A Nothing module list gives an empty array, so callers can always enumerate the result.
        If Not BCList Is Nothing Then
            Return From p In BCList Where p.IsUsedBy(surfaceID)
        Else
            Return (New GeneralDEF.BC_FLUX_HEAT_CHEM() {})
        End If
    End Function

    ''' <summary>
    ''' Find all BC_Solid related to this surface
    ''' </summary>
    ''' <returns></returns>
    Private Function FindAllSolidSurfaceBCs(surfaceID As Integer, createIfMissing As Boolean) As IEnumerable(Of GeneralDEF.BC_SOLID)
        ' When HasSVSolid() is False the result is empty, even if SVSOLID_BCs holds entries.
        If HasSVSolid() Then
            Return From p In SVSOLID_BCs Where p.IsUsedBy(surfaceID)
        Else
            Return (New GeneralDEF.BC_SOLID() {})
        End If
    End Function

    ''' <summary>
    ''' Find all BC_Seismic related to this surface
    ''' </summary>
    ''' <returns></returns>
    Private Function FindAllSeismicSurfaceBCs(surfaceID As Integer, createIfMissing As Boolean) As IEnumerable(Of GeneralDEF.BC_SEISMIC)

        ' When HasSVSeismic() is False the result is empty, even if SVSEISMIC_BCs holds entries.
        If HasSVSeismic() Then
            Return From p In SVSEISMIC_BCs Where p.IsUsedBy(surfaceID)
        Else
            Return (New GeneralDEF.BC_SEISMIC() {})
        End If
    End Function

    ''' <summary>
    ''' Get surface bc for certain software.
    ''' </summary>
    ''' <param name="softwareID"></param>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs, AqueousChem_BC data collections</remarks>
    Public Function GetSurfaceBC(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer, regionIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)

        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        ' A region with no shape index gives an empty result instead of an exception.
        If regionShapeIndex = -1 Then Return New GeneralDEF.BC_FLUX_HEAT_CHEM() {}

        Return From p In FindAllSurfaceBCs(softwareID, surfaceID, False)
               Where p.IsUsedBy(regionShapeIndex)
    End Function

    ''' <summary>
    ''' Get surface bc for defined region
    ''' </summary>
    ''' <param name="softwareID"></param>
    ''' <param name="surfaceID"></param>
    ''' <param name="boundaryIndex">boundary index, which belongs to a surface and is part of a region shape</param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs, AqueousChem_BC data collections</remarks>
    Public Function GetSurfaceBC_Boundary(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer, boundaryIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)

        ' Matching is by the surface and boundary pair, with no region lookup. This means no -1
        ' short-circuit applies here.
        Return From p In FindAllSurfaceBCs(softwareID, surfaceID, False)
               Where p.ContainsReferenceBoundary(surfaceID, boundaryIndex)
    End Function

    ''' <summary>
    ''' Get surface bc for defined stage and regionIndex
    ''' </summary>
    ''' <param name="softwareID"></param>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs, AqueousChem_BC data collections</remarks>
    Public Function GetSurfaceBCInSelectedStage(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer, regionIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)

        ' The stage filter reads StageIndexSelected when the result is enumerated, not when this
        ' method is called. The result therefore follows the stage selected at enumeration time.
        Return From bc In GetSurfaceBC(softwareID, surfaceID, regionIndex)
               Where bc.IsInStage(GlobalModelSettings.StageIndexSelected)
    End Function

    ''' <summary>
    ''' Get surface bc for defined stage and regionIndex and reactionIndex
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <param name="isForAqueousChemBC">Default = true, aqueous chem BC, otherwise, gaseous diffusion bc</param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVChem_BCs and searchin AqueousChem_BCs.data collection</remarks>
    Public Function GetSVChemSurfaceBC(surfaceID As Integer, regionIndex As Integer, Optional isForAqueousChemBC As Boolean = True) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        If regionShapeIndex = -1 Then
            Return (New GeneralDEF.BC_FLUX_HEAT_CHEM() {})
        Else

            If isForAqueousChemBC Then
                ' SVCHEM_BCs is queried directly without a Nothing check. SVGasDiffusion_BCs below
                ' is queried the same way.
                Return From p In SVCHEM_BCs
                       Where p.IsUsedBy(surfaceID)
                       Where p.IsUsedBy(regionShapeIndex)
            Else
                Return From p In SVGasDiffusion_BCs
                       Where p.IsUsedBy(surfaceID)
                       Where p.IsUsedBy(regionShapeIndex)
            End If
        End If
    End Function

    ''' <summary>
    ''' Get surface bc for defined stage and regionIndex and reactionIndex
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVChem_BCs and searchin AqueousChem_BCs.data collection, aqueous chem BC listed first, gaseous diffusion bc listed later</remarks>
    Public Function GetSVChemSurfaceBCList(surfaceID As Integer, regionIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)

        ' Starting from an empty array gives Concat a source even when neither solute kind exists.
        ' In that case the result is empty. Aqueous BCs come first, then gaseous ones.
        Dim list As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = (New GeneralDEF.BC_FLUX_HEAT_CHEM() {})
        If HasSVChemAqueousSolute() Then
            ' This field is set as a side effect. When gaseous solutes exist it ends as False,
            ' even if aqueous BCs were also added to the list.
            IsForAquesousChemBC = True
            list = list.Concat(GetSVChemSurfaceBC(surfaceID, regionIndex, True))
        End If
        If HasSVChemGaseousSolute() Then
            IsForAquesousChemBC = False
            list = list.Concat(GetSVChemSurfaceBC(surfaceID, regionIndex, False))
        End If

        Return list
    End Function

    ''' <summary>
    ''' Get surface bc for defined region
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVSOLID_BCs data collection</remarks>
    Public Function GetSolidSurfaceBC(surfaceID As Integer, regionIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SOLID)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        If regionShapeIndex = -1 Then Return New GeneralDEF.BC_SOLID() {}

        Return From p In FindAllSolidSurfaceBCs(surfaceID, False)
               Where p.IsUsedBy(regionShapeIndex)
    End Function

    ''' <summary>
    ''' Get surface bc for defined region
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="boundaryIndex">boundary index, which belongs to a surface and is part of a region shape</param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVSOLID_BCs data collection</remarks>
    Public Function GetSolidSurfaceBC_Boundary(surfaceID As Integer, boundaryIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SOLID)

        Return From p In FindAllSolidSurfaceBCs(surfaceID, False)
               Where p.ContainsReferenceBoundary(surfaceID, boundaryIndex)
    End Function

    ''' <summary>
    ''' Get surface bc for defined region
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVSEISMIC_BCs data collection</remarks>
    Public Function GetSeismicSurfaceBC(surfaceID As Integer, regionIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SEISMIC)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        If regionShapeIndex = -1 Then
            Return New GeneralDEF.BC_SEISMIC() {}
        Else
            Return From p In FindAllSeismicSurfaceBCs(surfaceID, False)
                   Where p.IsUsedBy(regionShapeIndex)
        End If
    End Function

    ''' <summary>
    ''' Get surface bc for defined region
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="boundaryIndex">boundary index, which belongs to a surface and is part of a region shape</param>
    ''' <returns></returns>
    ''' <remarks>Search inside SVSEISMIC_BCs data collection</remarks>
    Public Function GetSeismicSurfaceBC_Boundary(surfaceID As Integer, boundaryIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SEISMIC)

        Return From p In FindAllSeismicSurfaceBCs(surfaceID, False)
               Where p.ContainsReferenceBoundary(surfaceID, boundaryIndex)
    End Function


    ''' <summary>
    ''' Remove surface bc for defined region
    ''' </summary>
    ''' <param name="softwareID"></param>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs, AqueousChem_BCs collection</remarks>
    Public Sub RemoveSurfaceBC(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer, regionIndex As Integer)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)
        ' If the region has no shape (-1) or the module list is Nothing, nothing is removed.
        If regionShapeIndex <> -1 AndAlso Not BCs(softwareID) Is Nothing Then
            For Each bc In BCs(softwareID)
                ' This drops the surface/boundary pair from each BC, but the BC objects themselves
                ' stay in the list.
                bc.RemoveReferenceBoundary(surfaceID, regionShapeIndex)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Remove surface bc for defined region
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <remarks>Search inside SVSOLID_BCs data collection</remarks>
    Public Sub RemoveSolidSurfaceBC(surfaceID As Integer, regionIndex As Integer)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)
        If regionShapeIndex <> -1 AndAlso Not SVSOLID_BCs Is Nothing Then
            For Each bc In SVSOLID_BCs
                bc.RemoveReferenceBoundary(surfaceID, regionShapeIndex)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Remove surface bc for defined region
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <remarks>Search inside SVSEISMIC_BCs data collection</remarks>
    Public Sub RemoveSeismicSurfaceBC(surfaceID As Integer, regionIndex As Integer)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)
        If regionShapeIndex <> -1 AndAlso Not SVSEISMIC_BCs Is Nothing Then
            For Each bc In SVSEISMIC_BCs
                bc.RemoveReferenceBoundary(surfaceID, regionShapeIndex)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Remove all surface bc from a defined region
    ''' </summary>
    ''' <param name="regionIndex"></param>
    Public Sub RemoveAllSurfaceBC(regionIndex As Integer)

        ' This value is passed on to each BC unchanged, including -1.
        Dim regionInGeometryShapeIndex = GetRegionShapeIndex(regionIndex)

        Dim RemoveBC = Sub(bcs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))
                           If Not bcs Is Nothing Then
                               For Each oneBC In bcs
                                   oneBC.RemoveAllReferenceBoundary(regionInGeometryShapeIndex)
                               Next
                           End If
                       End Sub

        RemoveBC(SVFLUX_BCs)
        RemoveBC(SVCHEM_BCs)
        RemoveBC(SVGasDiffusion_BCs)
        RemoveBC(SVHEAT_BCs)
        RemoveBC(SVAIR_BCs)

        ' SVSOLID_BCs and SVSEISMIC_BCs must be non-Nothing here, because neither loop checks for
        ' Nothing.
        For Each oneBC In SVSOLID_BCs
            oneBC.RemoveAllReferenceBoundary(regionInGeometryShapeIndex)
        Next

        For Each oneBC In SVSEISMIC_BCs
            oneBC.RemoveAllReferenceBoundary(regionInGeometryShapeIndex)
        Next
    End Sub

    ''' <summary>
    ''' Sets the surface BC
    ''' </summary>
    ''' <param name="softwareID"></param>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs, AqueousChem_BCs collection</remarks>
    Public Sub SetSurfaceBC(softwareID As GlobalSettings.SYMENIA_SOFTWARE, surfaceID As Integer, regionIndex As Integer, pointBC As GeneralDEF.BC_FLUX_HEAT_CHEM)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        ' The old reference is removed before the new BC is added. RemoveSurfaceBC walks the whole
        ' module list, so a new BC already in the list would lose its surface/boundary pair as
        ' well.
        If regionShapeIndex <> -1 Then
            'Remove old BC for this segment/boundary node
            RemoveSurfaceBC(softwareID, surfaceID, regionIndex)

            'Add new BC
            Dim newBC = CType(pointBC.Clone, GeneralDEF.BC_FLUX_HEAT_CHEM)
            ' Surface BCs take their Key from GetUniqueIndexID. Point, segment and sidewall BCs in
            ' this file use the node index as their Key instead.
            newBC.Key = GetUniqueIndexID()
            newBC.Title = "Autogenerated Surface BC_" & regionShapeIndex.ToString() & "_" & (surfaceID + 1).ToString()
            ' The boundary ID and the surface ID are added together, one entry each, so the two
            ' lists grow in step.
            newBC.AppliedSurfaceBoundaryIDs.Add(regionShapeIndex)
            newBC.AppliedSurfaceSurfaceIDs.Add(surfaceID)
            ' Unlike RemoveSurfaceBC, this line has no Nothing check, so the module list must
            ' exist before a surface BC is set.
            BCs(softwareID).Add(newBC)
        End If
    End Sub

    ''' <summary>
    ''' Set the surface BC
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Search inside SVSOLID_BCs data collection</remarks>
    Public Sub SetSolidSurfaceBC(surfaceID As Integer, regionIndex As Integer, pointBC As GeneralDEF.BC_SOLID)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        ' Same remove-then-add order as SetSurfaceBC, applied to the solid list.
        If regionShapeIndex <> -1 Then
            'Remove old BC for this segment/boundary node
            RemoveSolidSurfaceBC(surfaceID, regionIndex)

            'Add new BC
            Dim newBC = CType(pointBC.Clone, GeneralDEF.BC_SOLID)
            newBC.Key = GetUniqueIndexID()
            newBC.Title = "Autogenerated Solid Surface BC_" & regionShapeIndex.ToString() & "_" & (surfaceID + 1).ToString()
            newBC.AppliedSurfaceBoundaryIDs.Add(regionShapeIndex)
            newBC.AppliedSurfaceSurfaceIDs.Add(surfaceID)
            SVSOLID_BCs.Add(newBC)
        End If
    End Sub

    ''' <summary>
    ''' Set the surface BC
    ''' </summary>
    ''' <param name="surfaceID"></param>
    ''' <param name="regionIndex"></param>
    ''' <param name="pointBC">Input data, will be cloned</param>
    ''' <remarks>Search inside SVSEISMIC_BCs data collection</remarks>
    Public Sub SetSeismicSurfaceBC(surfaceID As Integer, regionIndex As Integer, pointBC As GeneralDEF.BC_SEISMIC)
        Dim regionShapeIndex = GetRegionShapeIndex(regionIndex)

        ' Same remove-then-add order as SetSurfaceBC, applied to the seismic list.
        If regionShapeIndex <> -1 Then
            'Remove old BC for this segment/boundary node
            RemoveSeismicSurfaceBC(surfaceID, regionIndex)

            'Add new BC
            Dim newBC = CType(pointBC.Clone, GeneralDEF.BC_SEISMIC)
            newBC.Key = GetUniqueIndexID()
            newBC.Title = "Autogenerated Seismic Surface BC_" & regionShapeIndex.ToString() & "_" & (surfaceID + 1).ToString()
            newBC.AppliedSurfaceBoundaryIDs.Add(regionShapeIndex)
            newBC.AppliedSurfaceSurfaceIDs.Add(surfaceID)
            SVSEISMIC_BCs.Add(newBC)
        End If
    End Sub

    ''' <summary>
    ''' Reset all surface bc to this surface Id
    ''' </summary>
    ''' <param name="surfaceID">surface index Id</param>
    ''' <remarks>Search inside all BC collections</remarks>
    Public Sub ResetSurfaceBCs(surfaceID As Integer)

        ' Only these four modules and the solid and seismic lists are reset. Gas diffusion surface
        ' BCs are not touched by this method.
        Dim AllBCSoftwares = {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}
        For Each softwareID As GlobalSettings.SYMENIA_SOFTWARE In AllBCSoftwares
            ' Every region index is visited. A region whose shape index is -1 is skipped inside
            ' RemoveSurfaceBC, so no check is needed here.
            For regionIndex = 0 To RegionInfoList.Count - 1
                RemoveSurfaceBC(softwareID, surfaceID, regionIndex)
            Next
        Next

        ' Solid surface BCs are cleared for every region in the same way as the four module lists
        ' above.
        For regionIndex = 0 To RegionInfoList.Count - 1
            RemoveSolidSurfaceBC(surfaceID, regionIndex)
        Next

        For regionIndex = 0 To RegionInfoList.Count - 1
            RemoveSeismicSurfaceBC(surfaceID, regionIndex)
        Next

    End Sub

    ''' <summary>
    ''' Reset all surface BCs to a surface
    ''' </summary>
    ''' <remarks>Search inside all BC collections</remarks>
    Public Sub ResetSurfaceBCs()

        ' An empty SurfaceInfoList makes this a no-op. Each surface is reset through the
        ' single-surface overload.
        For surfaceID = 0 To SurfaceInfoList.Count - 1
            ResetSurfaceBCs(surfaceID)
        Next

    End Sub

    ''' <summary>
    ''' Add missing surface BCs to a surface
    ''' </summary>
    ''' <param name="surfaceID">surface index Id</param>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs data collector</remarks>
    Public Sub AddMissingSurfaceBCs(surfaceID As Integer)
    End Sub

    ''' <summary>
    ''' Add missing surface BCs to a surface
    ''' </summary>
    ''' <remarks>Search inside SVFlux_BCs, SVHeat_BCs, SVAirflow_BCs data collector</remarks>
    Public Sub AddMissingSurfaceBCs()

    End Sub

#End Region

End Class
End Namespace
