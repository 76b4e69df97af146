' Serves boundary-condition and chemistry lookups for the front-end model. It filters the FEHM
' chemistry components in SVChemFehmCompList by phase and finds whether a component takes part in
' any reaction in SVChemFehmRxnList. It generates unique boundary, region and BC names. It also
' picks the boundary-condition list for a software module, where the CHEMFLUX choice depends on
' the shared IsForAquesousChemBC flag, which GetSVChemPointsBCList sets. Point BC lookups are
' layered: FindAll* filters by point or boundary ID, GetPointBC/GetSolidPointBC narrow by surface,
' and the *InSelectedStage variants narrow to the globally selected stage.
Option Strict Off

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource
#Region "GetFehm_MaterialComp"

        ''' <summary>
        ''' Builds a new list on every call, keeping the source order, with components whose phase
        ''' is gas or henry. A henry component therefore appears here and in
        ''' GetSVChemFehmHenryComps, but not in GetSVChemFehmGasComps.
        ''' </summary>
        Function GetSVChemFehmGasMaterialComps() As IList(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim pFehmMatComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
            Dim SVChemFehmGasMatCompList As New List(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim mi As Integer

            ' With an empty source the loop runs from 0 to -1, which never executes, so an empty
            ' list is returned rather than Nothing.
            For mi = 0 To SVChemFehmCompList.Count - 1
                pFehmMatComp = SVChemFehmCompList.Item(mi)
                If pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.gas OrElse pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.henry Then
                    SVChemFehmGasMatCompList.Add(pFehmMatComp)
                End If
            Next mi
            Return SVChemFehmGasMatCompList
        End Function
        ''' <summary>
        ''' This function is to return Fehm Aqueous Part SVChem Species List. User can play the select the Initial Conditions as Needed.
        ''' </summary>
        ''' <returns></returns>
        Function GetSVChemFehmAqueousComps() As IList(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            ' The filter matches on phase only, so aqueous complexes are included too;
            ' GetSVChemFehmAqueousComplexComps returns a subset of this list.
            Dim pFehmMatComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
            Dim SVChemFehmAqueousMatCompList As New List(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim mi As Integer
            For mi = 0 To SVChemFehmCompList.Count - 1
                pFehmMatComp = SVChemFehmCompList.Item(mi)
                If pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.aqueous Then
                    SVChemFehmAqueousMatCompList.Add(pFehmMatComp)
                End If
            Next mi
            Return SVChemFehmAqueousMatCompList
        End Function

        ''' <summary>
        ''' This function is to return Fehm Aqueous Part Complex SVChem Species List. User can play the select the Initial Conditions as Needed.
        ''' </summary>
        ''' <returns></returns>
        Function GetSVChemFehmAqueousComplexComps() As IList(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim pFehmMatComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
            Dim SVChemFehmAqueousMatCompList As New List(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim mi As Integer
            For mi = 0 To SVChemFehmCompList.Count - 1
                pFehmMatComp = SVChemFehmCompList.Item(mi)
                ' Both conditions must hold, so a component flagged IsAqueousComplex but carrying
                ' another phase is excluded.
                If pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.aqueous AndAlso pFehmMatComp.IsAqueousComplex = True Then
                    SVChemFehmAqueousMatCompList.Add(pFehmMatComp)
                End If
            Next mi
            Return SVChemFehmAqueousMatCompList
        End Function

        ''' <summary>
        ''' Like the other phase filters, returns a fresh list, so callers can modify it without
        ''' touching SVChemFehmCompList.
        ''' </summary>
        Function GetSVChemFehmSolidComps() As IList(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim pFehmMatComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
            Dim SVChemFehmSolidMatCompList As New List(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim mi As Integer
            For mi = 0 To SVChemFehmCompList.Count - 1
                pFehmMatComp = SVChemFehmCompList.Item(mi)
                If pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.solid Then
                    SVChemFehmSolidMatCompList.Add(pFehmMatComp)
                End If
            Next mi
            Return SVChemFehmSolidMatCompList
        End Function


        ''' <summary>
        ''' Strictly gas: henry components are left out here, unlike in GetSVChemFehmGasMatComps.
        ''' </summary>
        Function GetSVChemFehmGasComps() As IList(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim pFehmMatComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
            Dim SVChemFehmGasMatCompList As New List(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim mi As Integer

            For mi = 0 To SVChemFehmCompList.Count - 1
                pFehmMatComp = SVChemFehmCompList.Item(mi)
                If pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.gas Then
                    SVChemFehmGasMatCompList.Add(pFehmMatComp)
                End If
            Next mi
            Return SVChemFehmGasMatCompList
        End Function
        ''' <summary>
        ''' Only henry-phase components; the complement of GetSVChemFehmGasComps within the
        ''' gas-or-henry set.
        ''' </summary>
        Function GetSVChemFehmHenryComps() As IList(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim pFehmMatComp As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP
            Dim SVChemFehmHenryMatCompList As New List(Of Materials.SVChem.SOIL_SVCHEM_FEHMCOMP)
            Dim mi As Integer

            For mi = 0 To SVChemFehmCompList.Count - 1
                pFehmMatComp = SVChemFehmCompList.Item(mi)
                If pFehmMatComp.CompPhase = Materials.SVChem.Phase_Designation.henry Then
                    SVChemFehmHenryMatCompList.Add(pFehmMatComp)
                End If
            Next mi
            Return SVChemFehmHenryMatCompList
        End Function
#End Region

        ''' <summary>
        ''' Display as a name of the reactions - not in Kd, sorption, solubility nor anion exclusion
        ''' </summary>
        ''' <param name="component"></param>
        ''' <returns></returns>
        Public Function IsComponentUsedInReactions(component As Materials.SVChem.SOIL_SVCHEM_FEHMCOMP,
                                                   ByRef usedInReactionName As String) As Boolean
            ' Scans reactions in list order and stops at the first match. usedInReactionName is
            ' written only on a match, so when False is returned the caller's variable keeps
            ' whatever value it held before. Reaction types not listed in the Select Case never
            ' match.
            For i = 0 To SVChemFehmRxnList.Count - 1
                ' DirectCast throws InvalidCastException if any list item is not a FehmReaction.
                Dim rxn = DirectCast(SVChemFehmRxnList(i), Materials.SVChem.FehmReaction)
                Select Case rxn.ReactionType
                    Case Materials.SVChem.FehmReaction.FehmReactionType.Type_1
                        ' Types 1, 2 and 5 have a single reactant and compare by CompID, so a
                        ' different object with the same CompID still counts as used.
                        If rxn.rxn1.Reactant.CompID = component.CompID Then
                            usedInReactionName = rxn.ReactionName
                            Return True
                        End If
                    Case Materials.SVChem.FehmReaction.FehmReactionType.Type_2
                        If rxn.rxn2.Reactant.CompID = component.CompID Then
                            usedInReactionName = rxn.ReactionName
                            Return True
                        End If
                    Case Materials.SVChem.FehmReaction.FehmReactionType.Type_3
                        ' Type 3 keys its dictionaries by the component object itself, so this
                        ' lookup relies on the key equality of SOIL_SVCHEM_FEHMCOMP rather than on
                        ' CompID. Reactants are checked before products.
                        If rxn.rxn3.Reactant_Dict.ContainsKey(component) Then
                            usedInReactionName = rxn.ReactionName
                            Return True
                        End If
                        If rxn.rxn3.Product_Dict.ContainsKey(component) Then
                            usedInReactionName = rxn.ReactionName
                            Return True
                        End If
                    Case Materials.SVChem.FehmReaction.FehmReactionType.Type_5
                        If rxn.rxn5.Reactant.CompID = component.CompID Then
                            usedInReactionName = rxn.ReactionName
                            Return True
                        End If
                End Select
            Next i

            Return False
        End Function

        Public Function GetUniqueBoundaryName() As String
            ' Upper bound on attempts. Each draw is independent, so repeats are possible, and
            ' exhausting the count ends in the exception below.
            Dim count As Integer = 799998                                               ' SYMENIA-1600 - increase iteration limit

            ' Seeds Rnd from the system timer so successive runs draw different sequences.
            Randomize()

            Do While count > 0
                ' Rnd returns a value in [0,1), and CInt rounds to nearest, giving offsets 0
                ' through 899999. For example, Rnd = 0.25 gives 224999.75, which rounds to 225000,
                ' producing "BN" followed by 225000 + KEY_BASE_FE.
                Dim bn As Integer = CInt(Rnd() * 899999) + KEY_BASE_FE
                Dim nameString = String.Concat("BN", bn.ToString)

                ' Checked in short-circuit order: no region of that name, no name found by
                ' Check_FSNamePresent, then InsertBoundaryName. The reservation in
                ' _boundaryNamesInUse happens only after both earlier checks pass, and a returned
                ' name is always already reserved.
                If RegionFromName(nameString) Is Nothing AndAlso Not GeneralCode.Check_FSNamePresent(Me, nameString) AndAlso InsertBoundaryName(nameString) Then
                    Return nameString
                End If
                count -= 1
            Loop
            Throw New Exception("Failed to generate a unique boundary name")
        End Function

        ''' <summary>
        ''' _boundaryNamesInUse acts as a set whose values are Nothing. This returns False on a
        ''' duplicate instead of letting Add throw, which lets GetUniqueBoundaryName try another
        ''' draw.
        ''' </summary>
        Protected Function InsertBoundaryName(bn As String) As Boolean
            If (_boundaryNamesInUse.ContainsKey(bn)) Then
                Return False
            End If
            _boundaryNamesInUse.Add(bn, Nothing)
            Return True
        End Function

        ''' <summary>
        ''' Reports only names reserved through InsertBoundaryName; regions and FS names are not
        ''' checked here.
        ''' </summary>
        Public Function IsBoundaryNameInUse(bn As String) As Boolean
            Return (_boundaryNamesInUse.ContainsKey(bn))
        End Function
        ''' <summary>
        ''' Locking on _originalRegionMap serializes name generation across callers that lock the
        ''' same object, so two concurrent callers cannot be handed the same name by the map.
        ''' </summary>
        Public Function GetUniqueRegionName() As String
            SyncLock (_originalRegionMap)
                Return _originalRegionMap.GetUniqueRegionName(Me)
            End SyncLock
        End Function

        ''' <summary>
        ''' Same lock as the single-name version; the map generates all quantity names inside one
        ''' critical section.
        ''' </summary>
        Public Function GetUniqueRegionNames(quantity As Integer) As String()
            SyncLock (_originalRegionMap)
                Return _originalRegionMap.GetUniqueRegionNames(Me, quantity)
            End SyncLock
        End Function

        ''' <summary>
        ''' found and highestIndexSoFar are ByRef and never reset here, so callers must initialise
        ''' them (e.g. False and Integer.MinValue) or can carry them across calls. Example with tag
        ''' "_" and existing titles "BC", "BC_2", "BC_x": "BC" sets highest to 0 and found to True,
        ''' "BC_2" raises it to 2, "BC_x" fails to parse, and the result is "BC_3".
        ''' </summary>
        Public Function GetUniqueBCName(requestedName As String, tag As String, ByRef found As Boolean, ByRef highestIndexSoFar As Integer) As String

            ' make a list of all of the boundary names that are currently in use.
            Dim allBCNames As New List(Of String)
            ' Titles come from the global SoftwareID, not a parameter; software IDs not listed
            ' leave the list empty, so the requested name is returned unless found was already
            ' True.
            Select Case GlobalSettings.SoftwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    For Each bc In BCs(GlobalSettings.SoftwareID)
                        allBCNames.Add(bc.Title)
                    Next bc
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                    For Each bc In SVSOLID_BCs
                        allBCNames.Add(bc.Title)
                    Next bc
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                    For Each bc In SVSEISMIC_BCs
                        allBCNames.Add(bc.Title)
                    Next bc
                Case Else
            End Select

            ' make sure the boundary name is not used
            For Each existingName In allBCNames
                Dim existingNumber As Integer = 0
                ' The suffix after requestedName & tag must parse with Integer.TryParse, so "BC_"
                ' with an empty suffix is ignored and a signed suffix such as "BC_-1" parses to
                ' -1.
                Dim prefix As String = requestedName & tag

                If existingName = requestedName Then
                    ' An exact match counts as index 0, so the first duplicate becomes suffix 1.
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                    found = True
                ElseIf existingName.StartsWith(prefix) AndAlso Integer.TryParse(existingName.Substring(prefix.Length), existingNumber) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, existingNumber)
                End If
            Next existingName

            ' If only suffixed names exist (e.g. "BC_5" but no "BC"), found stays False and the
            ' plain requested name is returned, because it is free.
            If highestIndexSoFar = Integer.MinValue OrElse (Not found) Then
                Return requestedName
            Else
                Return String.Format("{0}{1}{2}", requestedName, tag, (highestIndexSoFar + 1).ToString())
            End If
        End Function

        ''' <summary>
        ''' Linear search returning the first BC whose Key matches, or Nothing when none does.
        ''' </summary>
        Public Function GetFLUXHEATCHEMAIR_BC_ByKey(SoftwareID As GlobalSettings.SYMENIA_SOFTWARE, key As Integer) As GeneralDEF.BC_FLUX_HEAT_CHEM
            Dim bc As GeneralDEF.BC_FLUX_HEAT_CHEM = Nothing

            For Each bc In BCs(SoftwareID)
                If bc.Key = key Then Return bc
            Next bc

            Return Nothing
        End Function

        ''' <summary>
        ''' Searches the SVSOLID list directly, without checking that the module is present.
        ''' </summary>
        Public Function GetSOLID_BC_ByKey(key As Integer) As GeneralDEF.BC_SOLID
            Dim bc As GeneralDEF.BC_SOLID = Nothing

            For Each bc In SVSOLID_BCs
                If bc.Key = key Then Return bc
            Next bc

            Return Nothing
        End Function

        ''' <summary>
        ''' Same first-match search over SVSEISMIC_BCs.
        ''' </summary>
        Public Function GetSEISMIC_BC_ByKey(key As Integer) As GeneralDEF.BC_SEISMIC
            Dim bc As GeneralDEF.BC_SEISMIC = Nothing

            For Each bc In SVSEISMIC_BCs
                If bc.Key = key Then Return bc
            Next bc

            Return Nothing
        End Function

        ''' <summary>
        ''' Point-BC set lists selected with the same rules as BCs. For CHEMFLUX, the aqueous list
        ''' is chosen when an aqueous solute exists or the IsForAquesousChemBC flag is set, and the
        ''' gaseous list otherwise.
        ''' </summary>
        Private ReadOnly Property BCs_Legacy(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Model.BoundaryConditionSetList
            Get

                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        If Not HasSVFlux() Then Return Nothing
                        Return SVFlux_PointBCs
                    Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                        ' Even when the aqueous branch is chosen through the flag, Nothing is
                        ' returned if no aqueous solute exists; the code does not fall through to
                        ' the gaseous list.
                        If IsSVChemAqueousSolute() OrElse IsForAquesousChemBC Then
                            If Not HasSVChemAqueousSolute() Then Return Nothing
                            Return ChemFlux_PointBCs
                        Else
                            If Not HasSVChemGaseousSolute() Then Return Nothing
                            Return SVGasDiffusion_PointBCs
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                        If Not HasSVHeat() Then Return Nothing
                        Return SVHeat_PointBCs
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                        If Not HasSVAirFlow() Then Return Nothing
                        Return SVAirFlow_PointBCs
                    Case Else
                        Return Nothing
                End Select

            End Get
        End Property
        ''' <summary>
        ''' Surface counterpart of BCs_Legacy, with the same module checks and the same CHEMFLUX
        ''' branching.
        ''' </summary>
        Private ReadOnly Property BCs_Surface_Legacy(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Model.BoundaryConditionSetList
            Get

                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        If Not HasSVFlux() Then Return Nothing
                        Return SVFlux_SurfaceBCs
                    Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                        If IsSVChemAqueousSolute() OrElse IsForAquesousChemBC Then
                            If Not HasSVChemAqueousSolute() Then Return Nothing
                            Return ChemFlux_SurfaceBCs
                        Else
                            If Not HasSVChemGaseousSolute() Then Return Nothing
                            Return SVGasDiffusion_SurfaceBCs
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                        If Not HasSVHeat() Then Return Nothing
                        Return SVHeat_SurfaceBCs
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                        If Not HasSVAirFlow() Then Return Nothing
                        Return SVAirFlow_SurfaceBCs
                    Case Else
                        Return Nothing
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when the module is absent or for SVSOLID and SVSEISMIC, which keep
        ''' separate typed lists. Callers such as FindAllPointBCs test for Nothing before use.
        ''' </summary>
        Public ReadOnly Property BCs(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            Get
                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        If Not HasSVFlux() Then Return Nothing
                        Return SVFLUX_BCs
                    Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                        ' The result depends on the mutable IsForAquesousChemBC field, so the same
                        ' call can return different lists after GetSVChemPointsBCList has run.
                        If IsSVChemAqueousSolute() OrElse IsForAquesousChemBC Then
                            If Not HasSVChemAqueousSolute() Then Return Nothing
                            Return SVCHEM_BCs
                        Else
                            If Not HasSVChemGaseousSolute() Then Return Nothing
                            Return SVGasDiffusion_BCs
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                        If Not HasSVHeat() Then Return Nothing
                        Return SVHEAT_BCs
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                        If Not HasSVAirFlow() Then Return Nothing
                        Return SVAIR_BCs
                    Case Else
                        Return Nothing
                End Select

            End Get
        End Property
        ''' <summary>
        ''' Checks the lists of every module, regardless of which modules the model has, and returns
        ''' True at the first BC that references the surface and boundary pair.
        ''' </summary>
        Public Function IsBCAssignedToBoundaryAndSurface(surfaceID As Integer, boundaryID As Integer) As Boolean
            For Each bc In SVFLUX_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc
            For Each bc In SVCHEM_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc
            For Each bc In SVGasDiffusion_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc
            For Each bc In SVAIR_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc
            For Each bc In SVHEAT_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc
            For Each bc In SVSEISMIC_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc
            For Each bc In SVSOLID_BCs
                If bc.ContainsReferenceBoundary(surfaceID, boundaryID) Then Return True
            Next bc

            Return False

        End Function
        ''' <summary>
        ''' Return the Shape Production (x = 1 , y = 2,  xy = xy (3))
        ''' </summary>
        ''' <param name="regionIndex"></param>
        ''' <returns></returns>
        Public Function GetRegionShapeIndex(regionIndex As Integer) As Integer
            ' DirectCast throws if the entry is not a OneRegion, and an out-of-range regionIndex
            ' throws as well.
            Dim region As OneRegion = DirectCast(RegionInfoList(regionIndex), OneRegion)
            ' The first polygon takes precedence over circles, and a region with neither reports
            ' -1.
            If region.PolygonList.Count > 0 Then
                Return CType(region.PolygonList(0), OneRegionPolygon).shapeIndex
            ElseIf region.CircleList.Count > 0 Then
                Return CType(region.CircleList(0), OneRegionCircle).shapeIndex
            Else
                Return -1
            End If
        End Function

        Public Function FindAllPointBCs(softwareID As GlobalSettings.SYMENIA_SOFTWARE, pointBNIndex As Integer, Optional createIfMissing As Boolean = False) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            ' Goes through BCs, so module presence and the CHEMFLUX aqueous/gaseous choice apply
            ' here.
            Dim bclist = BCs(softwareID)
            If bclist IsNot Nothing Then
                ' The Where query is deferred: it is evaluated each time the result is enumerated
                ' and reflects the list contents at that moment. pointBNIndex is matched against
                ' AppliedSurfaceBoundaryIDs.
                Return bclist.Where(Function(bc) bc.AppliedSurfaceBoundaryIDs.Contains(pointBNIndex))
            Else
                ' An empty array rather than Nothing, so callers can chain LINQ filters without a
                ' null check.
                Return New GeneralDEF.BC_FLUX_HEAT_CHEM() {}
            End If
        End Function

        Public Function FindAllSolidPointBCs(pointBNIndex As Integer, createIfMissing As Boolean) As IEnumerable(Of GeneralDEF.BC_SOLID)
            If HasSVSolid() Then
                ' Solid BCs match on AppliedPointPointIDs, not on the surface boundary IDs used by
                ' the flux/heat/chem lookup.
                Return SVSOLID_BCs.Where(Function(bc) bc.AppliedPointPointIDs.Contains(pointBNIndex))
            Else
                Return New GeneralDEF.BC_SOLID() {}
            End If
        End Function

        Public Function FindAllSeismicPointBCs(pointBNIndex As Integer, createIfMissing As Boolean) As IEnumerable(Of GeneralDEF.BC_SEISMIC)
            If HasSVSeismic() Then
                ' Same point-ID match as the solid lookup, gated by HasSVSeismic.
                Return SVSEISMIC_BCs.Where(Function(bc) bc.AppliedPointPointIDs.Contains(pointBNIndex))
            Else
                Return New GeneralDEF.BC_SEISMIC() {}
            End If
        End Function
        Public Function GetPointBC(softwareID As GlobalSettings.SYMENIA_SOFTWARE, pointBNIndex As Integer, surfaceIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            ' Narrows the boundary-ID match to BCs that also reference the given surface with this
            ' boundary.
            Return FindAllPointBCs(softwareID, pointBNIndex, False).Where(Function(bc) bc.ContainsReferenceBoundary(surfaceIndex, pointBNIndex))
        End Function
        ''' <summary>
        ''' in the point BC list we get for the selected BC and surface we add in the selected stage
        ''' </summary>
        ''' <param name="softwareID"></param>
        ''' <param name="pointBNIndex"></param>
        ''' <param name="surfaceIndex"></param>
        ''' <returns></returns>

        Public Function GetPointBCInSelectedStage(softwareID As GlobalSettings.SYMENIA_SOFTWARE, pointBNIndex As Integer, surfaceIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            ' The lambda reads StageIndexSelected while the result is being enumerated, not when
            ' this method is called, so a stage change before enumeration alters the result.
            Return GetPointBC(softwareID, pointBNIndex, surfaceIndex).Where(Function(bc) bc.IsInStage(GlobalModelSettings.StageIndexSelected))
        End Function

        Public Function GetSVChemPointsBC(pointBNIndex As Integer, surfaceIndex As Integer, Optional isForAqueousChemBC As Boolean = True) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            ' The same surface-and-boundary predicate serves both branches. The list is chosen by
            ' the parameter, not by the IsForAquesousChemBC field, and no module-presence check is
            ' made here.
            Dim isOnBoundary = Function(bc As GeneralDEF.BC_FLUX_HEAT_CHEM) bc.ContainsReferenceBoundary(surfaceIndex, pointBNIndex)
            If isForAqueousChemBC Then
                Return SVCHEM_BCs.Where(Function(bc) bc.AppliedSurfaceBoundaryIDs.Contains(pointBNIndex)).Where(isOnBoundary)
            Else
                Return SVGasDiffusion_BCs.Where(Function(bc) bc.AppliedSurfaceBoundaryIDs.Contains(pointBNIndex)).Where(isOnBoundary)
            End If
        End Function

        Public Function GetSVChemPointsBCList(pointBNIndex As Integer, surfaceIndex As Integer) As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
            ' Starts from an empty array so that each present solute type can be appended with
            ' Concat.
            Dim result As IEnumerable(Of GeneralDEF.BC_FLUX_HEAT_CHEM) = New GeneralDEF.BC_FLUX_HEAT_CHEM() {}

            If HasSVChemAqueousSolute() Then
                ' Sets the shared flag as a side effect. It ends up False when a gaseous solute
                ' exists, True when only an aqueous solute exists, and unchanged when neither
                ' exists, which changes later BCs(CHEMFLUX) results.
                IsForAquesousChemBC = True
                ' Passing the aqueous choice explicitly keeps these deferred queries independent
                ' of the flag's later value.
                result = result.Concat(GetSVChemPointsBC(pointBNIndex, surfaceIndex))
            End If
            If HasSVChemGaseousSolute() Then
                IsForAquesousChemBC = False
                result = result.Concat(GetSVChemPointsBC(pointBNIndex, surfaceIndex, False))
            End If
            Return result
        End Function

        Public Function GetSolidPointBC(pointBNIndex As Integer, isSegment As Boolean, isLine As Boolean, surfaceIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SOLID)

            ' Same pattern as GetPointBC, applied to the solid list through FindAllSolidPointBCs.
            Return FindAllSolidPointBCs(pointBNIndex, False).Where(Function(bc) bc.ContainsReferenceBoundary(surfaceIndex, pointBNIndex))

        End Function
        ''' <summary>
        ''' GetSolidPointBC Filtered as per the current stage selection.
        ''' </summary>
        ''' <param name="pointBNIndex"></param>
        ''' <param name="isSegment"></param>
        ''' <param name="isLine"></param>
        ''' <param name="surfaceIndex"></param>
        ''' <returns></returns>
        Public Function GetSolidPointBCInSelectedStage(pointBNIndex As Integer, isSegment As Boolean, isLine As Boolean, surfaceIndex As Integer) As IEnumerable(Of GeneralDEF.BC_SOLID)

            ' As with the flux variant, the selected stage is read lazily during enumeration.
            Return GetSolidPointBC(pointBNIndex, isSegment, isLine, surfaceIndex).Where(Function(bc) bc.IsInStage(GlobalModelSettings.StageIndexSelected))

        End Function

    End Class
End Namespace
