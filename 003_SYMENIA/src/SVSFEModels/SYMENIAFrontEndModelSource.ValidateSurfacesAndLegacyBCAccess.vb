' Brings the model's surface, water-table, piezometric-line, polygon and boundary-condition data
' into a consistent state, and offers legacy accessors for per-point and per-surface boundary
' conditions. The validation routines walk each stored list once. They apply each surface's legacy
' data conversion, trim surplus grid heights, give polyline shapes a registered index, and rewrite
' "Continue" conditions on a first point. In one-dimensional systems they also pair coinciding
' polygon vertices and drop unpaired ones. Each Get, Set and Count accessor first calls a FindAll
' gateway, which chooses a boundary-condition set by software and enabled module. The accessor
' then reads or writes the list entry at an index clamped to zero outside three-dimensional
' systems. SystemType, the count of SurfaceInfoList and the Has... module checks shape every
' result.
Imports SYMENIA.IO
Imports System.Xml.Serialization
Imports SYMENIA.Output
Imports System.Linq
Imports System.Windows.Forms
Imports SYMENIA.Utility
Imports Microsoft.VisualBasic.CallType
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.ResultLayers
Imports SYMENIA.SVSFEModels.EvneRa


Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

#Region "Properties - Material, Water Table, Piezo line"

        ''' <summary>
        ''' The XmlArray and XmlArrayItem names are the element names in saved files. Renaming them
        ''' stops older files from loading these lists.
        ''' </summary>
        ' <XmlArray("Surfaces")>
        ' <XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As List(Of OneSurface)

        ' <XmlArray("WaterTables_2D")>
        ' <XmlArrayItem("WaterTable_2D", GetType(OneFeature))>
        ' Public WaterTable2DInfoList As ArrayList

        ' <XmlArray("WaterTables_2D_Final")>
        ' <XmlArrayItem("WaterTable_2D_F", GetType(OneFeature))>
        ' Public WaterTable2DInfoList_Final As ArrayList

        ' <XmlArray("PiezoLines_2D")>
        ' <XmlArrayItem("PiezoLine_2D", GetType(OneFeature))>
        ' Public Piezoline2DInfoList As ArrayList

        ' <XmlArray("WaterTables_3D")>
        ' <XmlArrayItem("WaterTable_3D", GetType(OneSurface))>
        ' Public WaterTable3DInfoList As List(Of OneSurface)

        ' <XmlArray("WaterTables_3D_Final")>
        ' <XmlArrayItem("WaterTable_3D_F", GetType(OneSurface))>
        ' Public WaterTable3DInfoList_Final As List(Of OneSurface)

#End Region
#Region "Boundary Condition"

        '************* BOUNDARY CONDITION ********************


#End Region

#Region "VALIDATIONS"

        ''' <summary>
        ''' Each stored surface list is visited only when it exists and is non-empty. Main surfaces
        ''' also get translucency switched off before their legacy data is applied; water tables,
        ''' final water tables, piezometric surfaces and the slope's general surfaces only get
        ''' ApplyLegacyData.
        ''' </summary>
        Private Sub SYMENIAValidate_Surfaces()
            If Not (SurfaceInfoList Is Nothing) AndAlso SurfaceInfoList.Count > 0 Then
                For Each aSurface As OneSurface In SurfaceInfoList
                    aSurface.ShowTranslucency = False
                    aSurface.ApplyLegacyData()
                Next
                '-------------------------------------------------------------------------------------------------------------------------
                'Set current surface index to the last surface
                For ii As Int32 = 0 To 3

                    ' The four selection modes cast from 0 to 3 all point at the last surface.
                    ' With three surfaces, each CurrentSurfaceIndex becomes 2.
                    CurrentSurfaceIndex(CType(ii, GeneralDEF.SelectionMode)) = SurfaceInfoList.Count - 1
                Next
                '-------------------------------------------------------------------------------------------------------------------------
                If Not (EleContourSettings Is Nothing) Then
                    ' The value set here is the surface count, not the last index. With three
                    ' surfaces, SurfaceID becomes 3 while CurrentSurfaceIndex is 2.
                    EleContourSettings.SurfaceID = SurfaceInfoList.Count
                End If
            End If

            ' The 3D water-table surfaces get only the legacy conversion; their translucency and
            ' the selection indices are left as they are.
            If Not (WaterTable3DInfoList Is Nothing) AndAlso WaterTable3DInfoList.Count > 0 Then
                For Each aSurface As OneSurface In WaterTable3DInfoList
                    aSurface.ApplyLegacyData()
                Next
            End If

            If Not (WaterTable3DInfoList_Final Is Nothing) AndAlso WaterTable3DInfoList_Final.Count > 0 Then
                For Each aSurface As OneSurface In WaterTable3DInfoList_Final
                    aSurface.ApplyLegacyData()
                Next
            End If

            If Not (Piezometric3DInfoList Is Nothing) AndAlso Piezometric3DInfoList.Count > 0 Then
                For Each aSurface As OneSurface In Piezometric3DInfoList
                    aSurface.ApplyLegacyData()
                Next
            End If

            ' The slope object and its surface list are both checked for Nothing before the count,
            ' so a model without a 3D slope skips this step.
            If Not slpSlope3D Is Nothing AndAlso slpSlope3D.Specified_GeneralSurfaceList IsNot Nothing AndAlso slpSlope3D.Specified_GeneralSurfaceList.Count > 0 Then
                For Each aSurface As OneSurface In slpSlope3D.Specified_GeneralSurfaceList
                    aSurface.ApplyLegacyData()
                Next
            End If
        End Sub
        'remove or link polygon's points that are at the same location
        'only in 1D system
        Private Sub SYMENIAValidate_FixExtra1DPolygonPoints(ByVal aPolygon As OneRegionPolygon)

            'declare local variables
            Dim matchPoints(aPolygon.pVertex.Length - 1) As Integer
            ' matchPoints holds, for each vertex, the index of its partner vertex at the same
            ' coordinate, -1 while unpaired, or -2 when the vertex is to be removed. first walks
            ' from the last vertex toward the front as pairs are made.
            Dim first As Integer

            'set matchPoints values to -1
            For ii As Integer = 0 To aPolygon.pVertex.Length - 1
                ' -1 is the "not yet paired" marker that the validity check later looks for, so
                ' every slot must start with it.
                matchPoints(ii) = -1
            Next

            'set value to the last point index
            first = aPolygon.pVertex.Length - 1
            'go through the polygon point
            For ii As Integer = 0 To aPolygon.pVertex.Length - 1
                ' if point i and the last point are at the same location
                ' region (ii) = last
                ' atMatch(last) = i
                If ((SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V _
                    AndAlso aPolygon.pVertex(ii).Y = aPolygon.pVertex(first).Y) _
                    OrElse (SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H _
                    AndAlso aPolygon.pVertex(ii).X = aPolygon.pVertex(first).X)) Then

                    ' In one-dimensional vertical vertices are compared by Y, in one-dimensional horizontal by
                    ' X. A match with the current back-end vertex pairs the two indices both ways,
                    ' and the back end moves one step toward the front.
                    matchPoints(ii) = first
                    matchPoints(first) = ii
                    first -= 1
                Else
                    ' When the front vertex does not match the current back vertex, the vertex
                    ' just inside the back end is tried. A match there pairs the two, drops the
                    ' skipped back vertex with -2 and moves first in by two.
                    If first > 0 Then
                        If ((SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V _
                             AndAlso aPolygon.pVertex(ii).Y = aPolygon.pVertex(first - 1).Y) _
                             OrElse (SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H _
                             AndAlso aPolygon.pVertex(ii).X = aPolygon.pVertex(first - 1).X)) Then

                            matchPoints(ii) = first - 1
                            matchPoints(first - 1) = ii
                            matchPoints(first) = -2
                            first -= 2
                            ' go to next for loop value
                            Continue For
                        End If
                    End If
                    ' When the next front vertex pairs with the current back end, this vertex has
                    ' no partner and is marked -2 for removal. Example in one-dimensional vertical with Y = 0,
                    ' 5, 10, 10, 0: the vertex at Y = 5 becomes -2, every other vertex is paired,
                    ' and nVertex drops from 5 to 4.
                    If (ii < aPolygon.pVertex.Length - 1) AndAlso _
                        ((SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V _
                            AndAlso aPolygon.pVertex(ii + 1).Y = aPolygon.pVertex(first).Y) _
                            OrElse (SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H _
                            AndAlso aPolygon.pVertex(ii + 1).X = aPolygon.pVertex(first).X)) Then
                        matchPoints(ii) = -2
                    End If
                End If


            Next
            ' check to make sure that if the system is
            ' one dimensional horizontal then
            '       for each point only two points can have the same position
            '       at the most
            Dim ValidPolygon As Boolean = True

            ' A vertex still at -1 found no partner, and the polygon is then left completely
            ' unchanged. Example in one-dimensional horizontal with X = 0, 3, 7: vertex 0 matches
            ' neither X = 7 nor X = 3, and the next vertex does not match the back end, so it
            ' stays -1.
            For Each matchPoint As Integer In matchPoints
                If matchPoint = -1 Then
                    ValidPolygon = False
                End If
            Next

            If ValidPolygon Then
                'declare local Variables
                Dim increment As Integer = 0
                Dim MaxIndex As Integer = aPolygon.pVertex.Length - 1
                Dim i As Integer = 0

                ' Compaction runs in place. Each slot i takes the vertex at i plus the number of
                ' -2 entries skipped so far, so the kept vertices slide toward the front in their
                ' original order.
                While i <= MaxIndex
                    'Increment ensures the pVertex array is shifted down by the length of increment
                    While (i + increment) < matchPoints.Length AndAlso _
                        matchPoints(i + increment) = -2
                        increment += 1
                    End While
                    ' Nothing is copied while no vertex has been removed yet, or once the source
                    ' index passes the array end. Slots past the new count keep stale vertices.
                    If (i + increment) < aPolygon.pVertex.Length AndAlso increment > 0 Then aPolygon.pVertex(i) = aPolygon.pVertex(i + increment)
                    i += 1
                End While
                ' Only the vertex count shrinks; pVertex keeps its length. Code that walks
                ' vertices must use nVertex, as Legacy_AddMissingDefaultBCs does.
                aPolygon.nVertex -= increment
            End If

        End Sub

        ''' <summary>
        ''' Each 2D line is validated through SYMENIAValidate_OneFeature, and each 3D surface
        ''' through SYMENIAValidate_OneSurface. A list that is Nothing is skipped, and an empty list
        ''' simply runs no iterations.
        ''' </summary>
        Private Sub SYMENIAValidate_WaterTables()

            If Not (WaterTable2DInfoList Is Nothing) Then
                For Each oneWT As OneFeature In WaterTable2DInfoList
                    SYMENIAValidate_OneFeature(oneWT)
                Next
            End If
            If Not (WaterTable2DInfoList_Final Is Nothing) Then
                For Each oneWT As OneFeature In WaterTable2DInfoList_Final
                    SYMENIAValidate_OneFeature(oneWT)
                Next
            End If

            If Not (Piezoline2DInfoList Is Nothing) Then
                For Each oneWT As OneFeature In Piezoline2DInfoList
                    SYMENIAValidate_OneFeature(oneWT)
                    ' Only 2D piezometric lines get this LineKey rewrite. It happens after their
                    ' shape index has been validated; water-table lines keep their key.
                    If oneWT.LineKey = 199 Then
                        oneWT.LineKey = 197
                    End If
                Next
            End If

            If Not (WaterTable3DInfoList Is Nothing) Then
                For Each oneWT As OneSurface In WaterTable3DInfoList
                    SYMENIAValidate_OneSurface(oneWT)
                Next
            End If

            If Not (WaterTable3DInfoList_Final Is Nothing) Then
                For Each oneWT As OneSurface In WaterTable3DInfoList_Final
                    SYMENIAValidate_OneSurface(oneWT)
                Next
            End If

            If Not (Piezometric3DInfoList Is Nothing) Then
                For Each aPiezoline As OneSurface In Piezometric3DInfoList
                    SYMENIAValidate_OneSurface(aPiezoline)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A shape index of 0 is replaced by a fresh ID, and the ID is then registered through
        ''' InsertIndexID. When registration returns False, another fresh ID is taken. Features
        ''' without a polyline are left untouched.
        ''' </summary>
        Private Sub SYMENIAValidate_OneFeature(ByVal feature As OneFeature)
            If feature Is Nothing Then Return
            With feature
                If Not (.Polyline Is Nothing) Then
                    If .Polyline.shapeIndex = 0 Then
                        .Polyline.shapeIndex = GetUniqueIndexID()
                    End If
                    ' This call runs for every polyline, including one that just received a fresh
                    ' ID in the step above.
                    If Not InsertIndexID(.Polyline.shapeIndex) Then
                        .Polyline.shapeIndex = GetUniqueIndexID()
                    End If
                End If
            End With
        End Sub

        Private Sub SYMENIAValidate_OneSurface(ByVal surface As OneSurface)
            If surface Is Nothing Then Return

            With surface
                If Not IsNothing(.GridZs) AndAlso Not IsNothing(.GridYs) _
                    AndAlso Not IsNothing(.GridXs) AndAlso .GridZs.Count > .GridXs.Count * .GridYs.Count Then
                    ' The heights are laid out as one Z per grid node, so anything past
                    ' GridXs.Count times GridYs.Count is dropped. With 4 X and 3 Y values and 15
                    ' Zs, the 3 entries from index 12 onward are removed. A shorter list is left
                    ' as it is.
                    .GridZs.RemoveRange(.GridXs.Count * .GridYs.Count, .GridZs.Count - .GridXs.Count * .GridYs.Count)
                End If
            End With
        End Sub

        ''' <summary>
        ''' A first point has no earlier point to continue from, so "Continue" is turned into
        ''' "Fixed". The ByRef parameter lets the rewrite reach the caller's element.
        ''' </summary>
        Private Sub SYMENIAValidate_FirstPointBoundaryCondition(ByRef pointBC As GeneralDEF.BC_FLUX_HEAT_CHEM)

            'Continue
            If pointBC.BCType = SVSBCSettings.USER_BC_TYPE.Continue Then
                pointBC.BCType = SVSBCSettings.USER_BC_TYPE.Fixed
            End If

        End Sub

        ''' <summary>
        ''' The first two indexer slots fall back from "Continue" to "Free". The third slot is only
        ''' considered in three-dimensional systems.
        ''' </summary>
        Private Sub SYMENIAValidate_FirstPointBoundaryCondition(ByRef pointBC As GeneralDEF.BC_SOLID)

            If pointBC(True, 0, False) = SVSBCSettings.USER_BC_TYPE.Continue Then pointBC(True, 0, False) = SVSBCSettings.USER_BC_TYPE.Free
            If pointBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.Continue Then pointBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.Free
            'In the past we allow Fix at XY
            If pointBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Continue AndAlso SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                pointBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Free
                ' The test runs after the first two slots have been rewritten, so only slots that
                ' were explicitly Fixed count. Example in 3D: X Fixed, Y Fixed, Z Continue gives Z
                ' Fixed. X Continue, Y Fixed, Z Continue gives X Free and Z Free.
                If pointBC(True, 0, False) = SVSBCSettings.USER_BC_TYPE.Fixed AndAlso pointBC(True, 1, False) = SVSBCSettings.USER_BC_TYPE.Fixed Then
                    pointBC(True, 2, False) = SVSBCSettings.USER_BC_TYPE.Fixed
                End If
            End If
        End Sub

        ''' <summary>
        ''' The flux, chemical, heat and air-flow sets are each checked in turn. Then the solid set
        ''' is checked, for every surface in a three-dimensional system or only entry 0 otherwise.
        ''' </summary>
        Private Sub SYMENIAValidate_OnePointBoundaryCondition(ByRef aPoint As OneRegionPoint)

            If aPoint Is Nothing Then Exit Sub
            'SVF,SVC,SVH,SVA
            Dim aBCDictionary() As GlobalSettings.SYMENIA_SOFTWARE = New GlobalSettings.SYMENIA_SOFTWARE() {GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}

            For eachSoftware As Int32 = 0 To aBCDictionary.Length - 1
                Dim ID As GlobalSettings.SYMENIA_SOFTWARE = aBCDictionary(eachSoftware)
                If (Not (BCs_Legacy(ID) Is Nothing)) Then
                    'Validate point bc 1

                    For ii As Int32 = 0 To If(SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, SurfaceInfoList.Count - 1, 0)
                        ' In three-dimensional systems the loop covers one entry per main surface,
                        ' from 0 to the surface count minus 1; otherwise it covers only entry 0.
                        ' The list is looked up by the point's key through ItemByKey on the legacy
                        ' set.
                        Dim aList As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = BCs_Legacy(ID).ItemByKey(aPoint.Key).BoundaryConditions
                        ' Lists shorter than the surface index are skipped for that surface.
                        ' Passing aList(ii) ByRef goes through the list's default property, which
                        ' VB copies back after the call, so the rewrite is stored in the list.
                        If Not (aList Is Nothing) AndAlso aList.Count > ii Then SYMENIAValidate_FirstPointBoundaryCondition(aList(ii))
                    Next

                End If
            Next


            ' The solid check is gated by HasSVSolid and a non-Nothing solid set on every pass. It
            ' uses the same surface range as the loop over the four software sets.
            For ii As Int32 = 0 To If(SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, SurfaceInfoList.Count - 1, 0)

                If (HasSVSolid()) AndAlso Not (SVSolid_PointBCs Is Nothing) Then
                    Dim aList As List(Of GeneralDEF.BC_SOLID) = SVSolid_PointBCs.ItemByKey(aPoint.Key).SolidBoundaryConditions
                    If Not (aList Is Nothing) AndAlso aList.Count > ii Then SYMENIAValidate_FirstPointBoundaryCondition(aList(ii))
                End If
            Next

        End Sub

#End Region

#Region "BOUNDARY CONDITIONS - IMPLEMENTATION"


        ''' <summary>
        ''' The point set is chosen by software: flux, chemical (aqueous or gaseous), heat or air
        ''' flow. The result is Nothing when the matching module is not enabled or the software is
        ''' not one of these.
        ''' </summary>
        Private Function Legacy_FindAllPointBCs(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointBNIndex As Int32, ByVal createIfMissing As Boolean) As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            Dim boundaryConditions As SYMENIA.Model.BoundaryConditionSetList = Nothing

            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    If Not HasSVFlux() Then Return Nothing
                    boundaryConditions = SVFlux_PointBCs
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    ' The point lookup uses aqueous chemistry when either the aqueous check or
                    ' IsForAquesousChemBC is true, and gaseous diffusion otherwise. Its rule is
                    ' simpler than the one in Legacy_FindAllSurfaceBCs.
                    If IsSVChemAqueousSolute() OrElse IsForAquesousChemBC Then
                        If Not HasSVChemAqueousSolute() Then Return Nothing
                        boundaryConditions = ChemFlux_PointBCs
                    Else
                        If Not HasSVChemGaseousSolute() Then Return Nothing
                        boundaryConditions = SVGasDiffusion_PointBCs
                    End If
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    If Not HasSVHeat() Then Return Nothing
                    boundaryConditions = SVHeat_PointBCs
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    If Not HasSVAirFlow() Then Return Nothing
                    boundaryConditions = SVAirFlow_PointBCs
                Case Else
                    Return Nothing
            End Select
            ' With createIfMissing False, an absent key returns Nothing rather than going through
            ' ItemByKey. With True, ItemByKey is called directly with no existence check.
            If Not createIfMissing AndAlso Not boundaryConditions.ExistsByKey(pointBNIndex) Then Return Nothing
            Return boundaryConditions.ItemByKey(pointBNIndex).BoundaryConditions
        End Function

        ''' <summary>
        ''' The point list is fetched with createIfMissing True. The result is the entry for the
        ''' clamped surface index, or Nothing when the list is missing or too short.
        ''' </summary>
        Private Function Legacy_GetPointBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointBNIndex As Int32, ByVal surfaceIndex As Int32) As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim pointBC As IList(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Legacy_FindAllPointBCs(softwareID, pointBNIndex, True)
            ' Outside three-dimensional systems there is one entry per point. A 2D call with
            ' surfaceIndex 3 reads entry 0, and so does any negative index.
            If surfaceIndex < 0 OrElse SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then surfaceIndex = 0
            If Not (pointBC Is Nothing) AndAlso pointBC.Count > surfaceIndex Then
                Return pointBC.Item(surfaceIndex)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Growing and replacing share the same clamped index as Legacy_GetPointBC, so a value
        ''' written here is read back from the same slot there.
        ''' </summary>
        Private Sub Legacy_SetPointBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointBNIndex As Int32, ByVal surfaceIndex As Int32, ByVal pointBC As GeneralDEF.BC_FLUX_HEAT_CHEM)
            Dim pointBCs As IList(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Legacy_FindAllPointBCs(softwareID, pointBNIndex, True)
            If surfaceIndex < 0 OrElse SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then surfaceIndex = 0

            If Not (pointBCs Is Nothing) Then
                ' When the list is too short, the given instance is appended first and clones fill
                ' the rest. Example: count 1, surfaceIndex 3 puts pointBC at 1 and clones at 2 and
                ' 3.
                If pointBCs.Count <= surfaceIndex Then
                    pointBCs.Add(pointBC)
                    While pointBCs.Count <= surfaceIndex
                        pointBCs.Add(CType(pointBC.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM))
                    End While
                Else
                    pointBCs.Item(surfaceIndex) = pointBC
                End If
            End If
        End Sub

        ''' <summary>
        ''' Walks backward along the polygon's vertices to find the nearest condition that is not
        ''' "Continue" for this software. It returns a clone, so the caller can change it without
        ''' touching the stored entry.
        ''' </summary>
        Private Function Legacy_GetParentBC(ByVal aPolygon As OneRegionPolygon, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointIndex As Int32, ByVal surfaceIndex As Int32) As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim ParentBCs As GeneralDEF.BC_FLUX_HEAT_CHEM = Legacy_GetPointBC(softwareID, aPolygon.pVertex(pointIndex).Key, surfaceIndex)

            ' Reaching vertex 0 with no stored condition ends the search with an exception instead
            ' of a result.
            If ParentBCs Is Nothing AndAlso pointIndex <= 0 Then Throw New ArgumentException("Invalid surface specified")
            ' AndAlso binds tighter than OrElse, so this reads as "(found and not Continue) or at
            ' vertex 0". Vertex 0 is returned even when its condition is Continue. Example:
            ' vertices Fixed, Continue, Continue, with the call at 2, return a clone of vertex 0's
            ' condition.
            If Not (ParentBCs Is Nothing) AndAlso ParentBCs(softwareID) <> SVSBCSettings.USER_BC_TYPE.Continue OrElse pointIndex <= 0 Then
                Return CType(ParentBCs.Clone(), GeneralDEF.BC_FLUX_HEAT_CHEM)
            Else
                Return Legacy_GetParentBC(aPolygon, softwareID, pointIndex - 1, surfaceIndex)
            End If
        End Function

        ''' <summary>
        ''' Lookup uses createIfMissing False, so counting a point without an entry returns 0
        ''' without going through ItemByKey.
        ''' </summary>
        Private Function Legacy_GetPointBCCount(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal pointBNIndex As Int32) As Int32
            Dim pointBCs As IList(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Legacy_FindAllPointBCs(softwareID, pointBNIndex, False)
            If pointBCs Is Nothing Then
                Return 0
            Else
                Return pointBCs.Count
            End If
        End Function

        ''' <summary>
        ''' The surface set is chosen by software and enabled module, just as in the point lookup.
        ''' Only the chemical choice differs.
        ''' </summary>
        Private Function Legacy_FindAllSurfaceBCs(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal surfaceID As Int32, ByVal createIfMissing As Boolean) As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            Dim boundaryConditions As SYMENIA.Model.BoundaryConditionSetList = Nothing

            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    If Not HasSVFlux() Then Return Nothing
                    boundaryConditions = SVFlux_SurfaceBCs
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    ' The aqueous solute check is tested first, then the gaseous one, and the
                    ' aqueous flag only when neither applies. With aqueous false, gaseous true and
                    ' IsForAquesousChemBC true, surfaces use gaseous diffusion while points use
                    ' aqueous chemistry.
                    If IsSVChemAqueousSolute() Then
                        If Not HasSVChemAqueousSolute() Then Return Nothing
                        boundaryConditions = ChemFlux_SurfaceBCs
                    ElseIf IsSVChemGaseousSolute() Then
                        If Not HasSVChemGaseousSolute() Then Return Nothing
                        boundaryConditions = SVGasDiffusion_SurfaceBCs
                    ElseIf IsForAquesousChemBC Then
                        If Not HasSVChemAqueousSolute() Then Return Nothing
                        boundaryConditions = ChemFlux_SurfaceBCs
                    Else
                        If Not HasSVChemGaseousSolute() Then Return Nothing
                        boundaryConditions = SVGasDiffusion_SurfaceBCs
                    End If
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    If Not HasSVHeat() Then Return Nothing
                    boundaryConditions = SVHeat_SurfaceBCs
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    If Not HasSVAirFlow() Then Return Nothing
                    boundaryConditions = SVAirFlow_SurfaceBCs
                Case Else
                    Return Nothing
            End Select
            If Not createIfMissing AndAlso Not boundaryConditions.ExistsByKey(surfaceID) Then Return Nothing
            Return boundaryConditions.ItemByKey(surfaceID).BoundaryConditions
        End Function

        ''' <summary>
        ''' The surface list is fetched with createIfMissing True. The result is the entry at the
        ''' region index, or Nothing when the list is missing or too short.
        ''' </summary>
        Private Function Legacy_GetSurfaceBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal surfaceID As Int32, ByVal regionIndex As Int32) As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim pointBC As IList(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Legacy_FindAllSurfaceBCs(softwareID, surfaceID, True)
            ' Unlike the point accessors, the region index is not forced to 0 outside
            ' three-dimensional systems; only negative values become 0.
            If regionIndex < 0 Then regionIndex = 0
            If Not (pointBC Is Nothing) AndAlso pointBC.Count > regionIndex Then
                Return pointBC.Item(regionIndex)
            Else
                Return Nothing
            End If
        End Function


        ''' <summary>
        ''' Writes the surface condition for one region, using the same gateway and index rule as
        ''' Legacy_GetSurfaceBC.
        ''' </summary>
        Private Sub Legacy_SetSurfaceBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal surfaceID As Int32, ByVal regionIndex As Int32, ByVal pointBC As GeneralDEF.BC_FLUX_HEAT_CHEM)
            Dim pointBCs As IList(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = Legacy_FindAllSurfaceBCs(softwareID, surfaceID, True)
            If regionIndex < 0 Then regionIndex = 0
            If Not (pointBCs Is Nothing) Then
                ' A short list grows by exactly one entry, with no clone padding. With count 1 and
                ' regionIndex 4, pointBC lands at index 1, and Legacy_GetSurfaceBC for region 4
                ' still returns Nothing.
                If pointBCs.Count <= regionIndex Then
                    pointBCs.Add(pointBC)
                Else
                    pointBCs.Item(regionIndex) = pointBC
                End If
            End If
        End Sub

        ''' <summary>
        ''' Solid point conditions live in a single set, so only HasSVSolid gates the lookup.
        ''' createIfMissing works as in the flux lookup.
        ''' </summary>
        Private Function Legacy_FindAllSolidPointBCs(ByVal pointBNIndex As Int32, ByVal createIfMissing As Boolean) As List(Of GeneralDEF.BC_SOLID)
            If Not HasSVSolid() Then Return Nothing
            If Not createIfMissing AndAlso Not SVSolid_PointBCs.ExistsByKey(pointBNIndex) Then Return Nothing
            Return SVSolid_PointBCs.ItemByKey(pointBNIndex).SolidBoundaryConditions
        End Function

        ''' <summary>
        ''' Returns 0 when the solid module is off or the point has no entry, without going through
        ''' ItemByKey for an absent key.
        ''' </summary>
        Private Function Legacy_GetSolidPointBCCount(pointBNIndex As Int32) As Int32
            Dim pointBCs As IList(Of GeneralDEF.BC_SOLID) = Legacy_FindAllSolidPointBCs(pointBNIndex, False)
            If pointBCs Is Nothing Then
                Return 0
            Else
                Return pointBCs.Count
            End If

        End Function

        ''' <summary>
        ''' Reads with the same clamping as Legacy_GetPointBC: negative or non-3D surface indices
        ''' read entry 0.
        ''' </summary>
        Private Function Legacy_GetSolidPointBC(ByVal pointBNIndex As Int32, ByVal surfaceIndex As Int32) As GeneralDEF.BC_SOLID
            Dim pointBCs As List(Of GeneralDEF.BC_SOLID) = Legacy_FindAllSolidPointBCs(pointBNIndex, True)
            If surfaceIndex < 0 OrElse SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then surfaceIndex = 0
            If Not (pointBCs Is Nothing) AndAlso pointBCs.Count > surfaceIndex Then
                Return pointBCs.Item(surfaceIndex)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Pads a short list the same way as Legacy_SetPointBC: the given instance is appended
        ''' first and clones fill up to the surface index.
        ''' </summary>
        Private Sub Legacy_SetSolidPointBC(ByVal pointBNIndex As Int32, ByVal surfaceIndex As Int32, ByVal pointBC As GeneralDEF.BC_SOLID)
            Dim pointBCs As IList(Of GeneralDEF.BC_SOLID) = Legacy_FindAllSolidPointBCs(pointBNIndex, True)
            If surfaceIndex < 0 OrElse SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then surfaceIndex = 0
            If Not (pointBCs Is Nothing) Then
                If pointBCs.Count <= surfaceIndex Then
                    pointBCs.Add(pointBC)
                    While pointBCs.Count <= surfaceIndex
                        pointBCs.Add(CType(pointBC.Clone(), GeneralDEF.BC_SOLID))
                    End While
                Else
                    pointBCs.Item(surfaceIndex) = pointBC
                End If
            End If
        End Sub

        ''' <summary>
        ''' Solid surface conditions are keyed by surface ID and gated only by HasSVSolid.
        ''' </summary>
        Private Function Legacy_FindAllSolidSurfaceBCs(surfaceID As Int32, ByVal createIfMissing As Boolean) As List(Of GeneralDEF.BC_SOLID)
            If Not HasSVSolid() Then Return Nothing
            If Not createIfMissing AndAlso Not SVSolid_SurfaceBCs.ExistsByKey(surfaceID) Then Return Nothing
            Return SVSolid_SurfaceBCs.ItemByKey(surfaceID).SolidBoundaryConditions
        End Function

        ''' <summary>
        ''' Only negative region indices become 0; there is no system-type clamp, matching the
        ''' non-solid surface getter.
        ''' </summary>
        Private Function Legacy_GetSolidSurfaceBC(ByVal surfaceID As Int32, ByVal regionIndex As Int32) As GeneralDEF.BC_SOLID
            Dim pointBCs As IList(Of GeneralDEF.BC_SOLID) = Legacy_FindAllSolidSurfaceBCs(surfaceID, True)
            If regionIndex < 0 Then regionIndex = 0
            If Not (pointBCs Is Nothing) AndAlso pointBCs.Count > regionIndex Then
                Return pointBCs.Item(regionIndex)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' A short list grows by one entry only, as in Legacy_SetSurfaceBC.
        ''' </summary>
        Private Sub Legacy_SetSolidSurfaceBC(ByVal surfaceID As Int32, ByVal regionIndex As Int32, ByVal pointBC As GeneralDEF.BC_SOLID)
            Dim pointBCs As IList(Of GeneralDEF.BC_SOLID) = Legacy_FindAllSolidSurfaceBCs(surfaceID, True)
            If regionIndex < 0 Then regionIndex = 0

            If Not (pointBCs Is Nothing) Then
                If pointBCs.Count <= regionIndex Then
                    pointBCs.Add(pointBC)
                Else
                    pointBCs.Item(regionIndex) = pointBC
                End If
            End If
        End Sub

        ''' <summary>
        ''' Seismic point conditions are gated by HasSVSeismic and use the same createIfMissing rule
        ''' as the other FindAll gateways.
        ''' </summary>
        Private Function Legacy_FindAllSeismicPointBCs(ByVal pointBNIndex As Int32, ByVal createIfMissing As Boolean) As List(Of GeneralDEF.BC_SEISMIC)
            If Not HasSVSeismic() Then Return Nothing
            If Not createIfMissing AndAlso Not SVSeismic_PointBCs.ExistsByKey(pointBNIndex) Then Return Nothing
            Return SVSeismic_PointBCs.ItemByKey(pointBNIndex).SeismicBoundaryConditions
        End Function

        ''' <summary>
        ''' Returns 0 for a missing entry or a disabled seismic module.
        ''' </summary>
        Private Function Legacy_GetSeismicPointBCCount(pointBNIndex As Int32) As Int32
            Dim pointBCs As IList(Of GeneralDEF.BC_SEISMIC) = Legacy_FindAllSeismicPointBCs(pointBNIndex, False)
            If pointBCs Is Nothing Then
                Return 0
            Else
                Return pointBCs.Count
            End If
        End Function

        ''' <summary>
        ''' Negative or non-3D surface indices read entry 0, as in the other point getters.
        ''' </summary>
        Private Function Legacy_GetSeismicPointBC(ByVal pointBNIndex As Int32, ByVal surfaceIndex As Int32) As GeneralDEF.BC_SEISMIC
            Dim pointBCs As List(Of GeneralDEF.BC_SEISMIC) = Legacy_FindAllSeismicPointBCs(pointBNIndex, True)
            If surfaceIndex < 0 OrElse SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then surfaceIndex = 0
            If Not (pointBCs Is Nothing) AndAlso pointBCs.Count > surfaceIndex Then
                Return pointBCs.Item(surfaceIndex)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Pads a short list with clones of pointBC after appending the instance itself, as in the
        ''' other point setters.
        ''' </summary>
        Private Sub Legacy_SetSeismicPointBC(ByVal pointBNIndex As Int32, ByVal surfaceIndex As Int32, ByVal pointBC As GeneralDEF.BC_SEISMIC)
            Dim pointBCs As IList(Of GeneralDEF.BC_SEISMIC) = Legacy_FindAllSeismicPointBCs(pointBNIndex, True)
            If surfaceIndex < 0 OrElse SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then surfaceIndex = 0
            If Not (pointBCs Is Nothing) Then
                If pointBCs.Count <= surfaceIndex Then
                    pointBCs.Add(pointBC)
                    While pointBCs.Count <= surfaceIndex
                        pointBCs.Add(CType(pointBC.Clone(), GeneralDEF.BC_SEISMIC))
                    End While
                Else
                    pointBCs.Item(surfaceIndex) = pointBC
                End If
            End If
        End Sub

        ''' <summary>
        ''' Seismic surface conditions are keyed by surface ID and gated only by HasSVSeismic.
        ''' </summary>
        Private Function Legacy_FindAllSeismicSurfaceBCs(ByVal surfaceID As Int32, ByVal createIfMissing As Boolean) As List(Of GeneralDEF.BC_SEISMIC)
            If Not HasSVSeismic() Then Return Nothing
            If Not createIfMissing AndAlso Not SVSeismic_SurfaceBCs.ExistsByKey(surfaceID) Then Return Nothing
            Return SVSeismic_SurfaceBCs.ItemByKey(surfaceID).SeismicBoundaryConditions
        End Function

        ''' <summary>
        ''' Only negative region indices become 0 before the bounds check.
        ''' </summary>
        Private Function Legacy_GetSeismicSurfaceBC(ByVal surfaceID As Int32, ByVal regionIndex As Int32) As GeneralDEF.BC_SEISMIC
            Dim pointBCs As IList(Of GeneralDEF.BC_SEISMIC) = Legacy_FindAllSeismicSurfaceBCs(surfaceID, True)
            If regionIndex < 0 Then regionIndex = 0
            If Not (pointBCs Is Nothing) AndAlso pointBCs.Count > regionIndex Then
                Return pointBCs.Item(regionIndex)
            Else
                Return Nothing
            End If
        End Function

        Private Sub Legacy_AddMissingDefaultBCs(ByVal aPolygon As OneRegionPolygon, Optional ByVal surfaceIndex As Integer = -1)
            ' For Each point in pVertex, add
            For iVertex As Int32 = 0 To aPolygon.nVertex - 1
                ' The loop stops at nVertex rather than the pVertex length, so vertices dropped by
                ' the 1D compaction are not visited. The surface index, including the default -1,
                ' is passed unchanged to the per-vertex overload.
                Legacy_AddMissingDefaultBCs(aPolygon.pVertex(iVertex), iVertex, surfaceIndex)

            Next
        End Sub


#End Region
    End Class



End Namespace
