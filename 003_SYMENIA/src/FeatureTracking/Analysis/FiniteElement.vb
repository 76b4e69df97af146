' Reports which analysis features a finite element model uses, sending each feature code to
' LicenseManager.MarkFeature at most once per FiniteElement instance. MarkFeatures is the only
' public entry point. It reads the model's data source and reports, in order: system type, unit
' system, solver, application module and module pairs, boundary condition types, initial
' conditions, then global settings, material settings, climate boundary conditions and a final 3D
' check. Every report goes through Mark, which uses the markedFeatures dictionary to drop repeats.
' Any exception ends the pass and is logged, not rethrown.
Imports NLog
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.SVSBCSettings
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.SVSFEModels.ClimateBC.Snow


Namespace FeatureTracking.Analysis
    ''' <summary>
    ''' Build one instance per reporting pass. A new instance starts with an empty markedFeatures
    ''' dictionary, so it reports every feature again.
    ''' </summary>
    Public Class FiniteElement
        ''' <summary>
        ''' Model under analysis. It supplies the application ID and selected solver, and it is
        ''' passed to every LicenseManager call.
        ''' </summary>
        Private model As Model.LanroRenModel
        ''' <summary>
        ''' Data source read from the model once, in the constructor. If the model's
        ''' svFEModelDataSource is replaced later, this field still holds the one read at
        ''' construction.
        ''' </summary>
        Private ds As SVSFEModels.SYMENIAFrontEndModelSource
        ''' <summary>
        ''' Counts how many times each feature code was requested on this instance. A key's presence
        ''' is what stops a second LicenseManager call for that code.
        ''' </summary>
        Private markedFeatures As New Dictionary(Of VendorCode.BENTLEY_FEATURE, Integer)
        Private logger As Logger = LogManager.GetCurrentClassLogger()

        ''' <summary>
        ''' Only stores references here; no reporting happens until MarkFeatures is called.
        ''' </summary>
        Public Sub New(model As Model.LanroRenModel)
            Me.model = model
            ds = model.svFEModelDataSource
        End Sub
        ''' <summary>
        ''' Runs every marking step in a fixed order inside one Try. If a step throws (for example
        ''' on a null collection it dereferences), the later steps are skipped. Codes already sent
        ''' by earlier steps stay reported.
        ''' </summary>
        Public Sub MarkFeatures()
            'marking features
            'first determine the solver used for SVFlux and EvneRa
            Try
                ' Marks at most one of six codes. A system type not listed here marks nothing at
                ' this step.
                Select Case ds.SystemType
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                        Mark(VendorCode.BENTLEY_FEATURE.F1792) 'VERTICAL 1D
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                        Mark(VendorCode.BENTLEY_FEATURE.F1793) 'Horizontal 1D
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D
                        Mark(VendorCode.BENTLEY_FEATURE.F1797) 'plan, 2D analysis
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                        Mark(VendorCode.BENTLEY_FEATURE.F1794) 'cross-sectional, 2D analysis
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                        Mark(VendorCode.BENTLEY_FEATURE.F1795) '3D analysis
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                        Mark(VendorCode.BENTLEY_FEATURE.F1796) 'Axis symmetric
                End Select

                ' Exactly one of these two codes is marked on every pass that reaches this line:
                ' the first for imperial units, the second for any other unit type.
                If ds.GetUnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    Mark(VendorCode.BENTLEY_FEATURE.F1798) 'IMPERIAL PREFERENCE
                Else
                    Mark(VendorCode.BENTLEY_FEATURE.F1799)
                End If
                '20220606 FEATURE TRACKING DISCUSSION
                If model.SelectedSolver = GlobalSettings.SOLVER.FlexPDE Then
                    ' The code for this solver is marked first. A second code then records its
                    ' configured version from GlobalSettings.SYMENIA_Config.
                    Mark(VendorCode.BENTLEY_FEATURE.F1784)
                    'flexPDE. MArking version
                    If GlobalSettings.SYMENIA_Config.FlexPDE_Version <= 6 Then
                        ' Versions are bucketed as follows: 6 or lower goes to F1991, exactly 7 to
                        ' F1992, exactly 8 to F1993, and any other value (for example 9) to F1994.
                        ' A configured version of 5 therefore marks F1991.
                        Mark(VendorCode.BENTLEY_FEATURE.F1991)
                    ElseIf GlobalSettings.SYMENIA_Config.FlexPDE_Version = 7 Then
                        Mark(VendorCode.BENTLEY_FEATURE.F1992)
                    ElseIf GlobalSettings.SYMENIA_Config.FlexPDE_Version = 8 Then
                        Mark(VendorCode.BENTLEY_FEATURE.F1993)
                    Else
                        Mark(VendorCode.BENTLEY_FEATURE.F1994)
                    End If
                ElseIf model.SelectedSolver = GlobalSettings.SOLVER.GP Then
                    ' Any solver other than the two checked here marks no solver code.
                    Mark(VendorCode.BENTLEY_FEATURE.F1785)
                End If
                'mark module
                MarkModules()
                'bc
                MarkBCs()

                ' Initial conditions are handled by a separate object. Its marks do not pass
                ' through this instance's markedFeatures, so a code it shares with this class is
                ' not deduplicated against it here.
                Dim ic As New FeatureTracking.Analysis.InitialConditions(model, False)
                ic.MarkFeatures()

                ' Runs last, so a failure inside it cannot stop the earlier module and boundary
                ' condition reports.
                MarkOther()
            Catch ex As Exception
                ' The exception is logged with NLog and swallowed. Callers get no signal that
                ' marking stopped partway.
                logger.Error(ex, "Error while detecting finite element product features.")
            End Try
        End Sub

        ''' <summary>
        ''' Sends a feature to LicenseManager only the first time it is seen on this instance; later
        ''' calls only raise its count. Example: Mark(F1839) called three times produces one
        ''' MarkFeature call and a count of 3.
        ''' </summary>
        Protected Sub Mark(f As VendorCode.BENTLEY_FEATURE)
            If markedFeatures.ContainsKey(f) Then
                markedFeatures(f) += 1
            Else
                LicenseManager.MarkFeature(model, f, Nothing)
                markedFeatures(f) = 1
            End If
        End Sub

        ''' <summary>
        ''' Same deduplication as the other overload, and both overloads share the same dictionary.
        ''' Only the first request for a code sends data. Example: Mark(f, key, "a") followed by
        ''' Mark(f, key, "b") sends only "a". If Mark(f) ran first, neither value is sent.
        ''' </summary>
        Protected Sub Mark(f As VendorCode.BENTLEY_FEATURE, key As VendorCode.BENTLEY_FEATURE_SUBKEY, value As String)
            If markedFeatures.ContainsKey(f) Then
                markedFeatures(f) += 1
            Else
                LicenseManager.MarkFeature(model, f, key, value, Nothing)
                markedFeatures(f) = 1
            End If
        End Sub

        ''' <summary>
        ''' Marks the running application's own module code, then one code for each ordered pair of
        ''' modules present in the data source.
        ''' </summary>
        Private Sub MarkModules()
            'mark modules
            Select Case model.ApplicationID
                ' Six application IDs each map to one module code. A seventh ID, if used, falls
                ' through the Select and marks nothing.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    Mark(VendorCode.BENTLEY_FEATURE.F1786)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    Mark(VendorCode.BENTLEY_FEATURE.F1787)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    Mark(VendorCode.BENTLEY_FEATURE.F1788)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    Mark(VendorCode.BENTLEY_FEATURE.F1789)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                    Mark(VendorCode.BENTLEY_FEATURE.F1791)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
                    Mark(VendorCode.BENTLEY_FEATURE.F1781)
                ' These four application IDs are listed but mark no module code. Their modules can
                ' still be recorded through the pair checks below.
                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSTRESS
                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA_PLUS_SVFLUX
                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA_PLUS_SVSTRESS
            End Select

            ' Thirty checks, one per ordered pair of the six modules. Each pair's condition is
            ' symmetric, so any two modules that are both present mark two codes. Example: air
            ' flow and chem flux together mark F1800 here and F1805 further down.
            If ds.HasSVAirFlow AndAlso ds.HasChemFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1800)
            If ds.HasSVAirFlow AndAlso ds.HasSVFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1801)
            If ds.HasSVAirFlow AndAlso ds.HasSVHeat Then Mark(VendorCode.BENTLEY_FEATURE.F1802)
            If ds.HasSVAirFlow AndAlso ds.HasEvneRa Then Mark(VendorCode.BENTLEY_FEATURE.F1803)
            If ds.HasSVAirFlow AndAlso ds.HasSVSolid Then Mark(VendorCode.BENTLEY_FEATURE.F1804)
            ' The reverse orderings of the earlier pairs begin here. Three modules present would
            ' mark six codes in total.
            If ds.HasChemFlux AndAlso ds.HasSVAirFlow Then Mark(VendorCode.BENTLEY_FEATURE.F1805)
            If ds.HasChemFlux AndAlso ds.HasSVFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1806)
            If ds.HasChemFlux AndAlso ds.HasSVHeat Then Mark(VendorCode.BENTLEY_FEATURE.F1807)
            If ds.HasChemFlux AndAlso ds.HasEvneRa Then Mark(VendorCode.BENTLEY_FEATURE.F1808)
            If ds.HasChemFlux AndAlso ds.HasSVSolid Then Mark(VendorCode.BENTLEY_FEATURE.F1809)
            If ds.HasSVFlux AndAlso ds.HasSVAirFlow Then Mark(VendorCode.BENTLEY_FEATURE.F1810)
            If ds.HasSVFlux AndAlso ds.HasChemFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1811)
            If ds.HasSVFlux AndAlso ds.HasSVHeat Then Mark(VendorCode.BENTLEY_FEATURE.F1812)
            If ds.HasSVFlux AndAlso ds.HasEvneRa Then Mark(VendorCode.BENTLEY_FEATURE.F1813)
            If ds.HasSVFlux AndAlso ds.HasSVSolid Then Mark(VendorCode.BENTLEY_FEATURE.F1814)
            If ds.HasSVHeat AndAlso ds.HasSVAirFlow Then Mark(VendorCode.BENTLEY_FEATURE.F1815)
            If ds.HasSVHeat AndAlso ds.HasChemFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1816)
            If ds.HasSVHeat AndAlso ds.HasSVFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1817)
            If ds.HasSVHeat AndAlso ds.HasEvneRa Then Mark(VendorCode.BENTLEY_FEATURE.F1818)
            If ds.HasSVHeat AndAlso ds.HasSVSolid Then Mark(VendorCode.BENTLEY_FEATURE.F1819)
            If ds.HasEvneRa AndAlso ds.HasSVAirFlow Then Mark(VendorCode.BENTLEY_FEATURE.F1820)
            If ds.HasEvneRa AndAlso ds.HasChemFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1821)
            If ds.HasEvneRa AndAlso ds.HasSVFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1822)
            If ds.HasEvneRa AndAlso ds.HasSVHeat Then Mark(VendorCode.BENTLEY_FEATURE.F1823)
            If ds.HasEvneRa AndAlso ds.HasSVSolid Then Mark(VendorCode.BENTLEY_FEATURE.F1824)
            If ds.HasSVSolid AndAlso ds.HasSVAirFlow Then Mark(VendorCode.BENTLEY_FEATURE.F1825)
            If ds.HasSVSolid AndAlso ds.HasChemFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1826)
            If ds.HasSVSolid AndAlso ds.HasSVFlux Then Mark(VendorCode.BENTLEY_FEATURE.F1827)
            If ds.HasSVSolid AndAlso ds.HasSVHeat Then Mark(VendorCode.BENTLEY_FEATURE.F1828)
            If ds.HasSVSolid AndAlso ds.HasEvneRa Then Mark(VendorCode.BENTLEY_FEATURE.F1829)


        End Sub
        ''' <summary>
        ''' Kept as a separate step in MarkFeatures; it currently just delegates to TraversingAllBC.
        ''' </summary>
        Private Sub MarkBCs()
            'variables for Svflux and common features
            TraversingAllBC()
        End Sub

        ''' <summary>
        ''' Collects the distinct boundary condition types that are applied to at least one entity,
        ''' and marks each type once at the end. Along the way it sets two flags: one for a boundary
        ''' condition that touches a feature polyline vertex, and one for a boundary condition that
        ''' touches a boundary entity surface. The branch is chosen by GlobalSettings.SoftwareID,
        ''' not by model.ApplicationID.
        ''' </summary>
        Private Sub TraversingAllBC()
            'avoid over-marking some features
            Dim allBCTypes As New List(Of USER_BC_TYPE)
            ' Becomes True once any counted boundary condition references a key of a feature
            ' polyline vertex. After that, the vertex scan is skipped for all later boundary
            ' conditions.
            Dim bRequiredMarkToConnectivity As Boolean = False
            ' Becomes True once any counted boundary condition's surface IDs contain a boundary
            ' entity key. After that, the entity scan is skipped for later boundary conditions.
            Dim bRequiredMarkToCrossingBC As Boolean = False

            'SVSolid only needs: SolidBCs
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                ' Solid boundary conditions hold a separate type per direction and per
                ' point/segment form, so each item is queried several times below.
                For Each item In ds.SVSOLID_BCs
                    ' Recreated for each item, so the closure reads the current item. It also
                    ' shares allBCTypes and both flags with the whole method.
                    Dim markSolidBC = Sub(isSegment As Boolean, axis As Integer)
                                          ' A boundary condition applied to no point, segment,
                                          ' sidewall or surface contributes no type and cannot set
                                          ' either flag.
                                          If item.AppliedPointPointIDs.Count > 0 OrElse item.AppliedSegmentSegmentIDs.Count > 0 OrElse item.AppliedSidewallSegmentIDs.Count > 0 OrElse item.AppliedSurfaceSurfaceIDs.Count > 0 Then
                                              ' Default indexer of the boundary condition, taking
                                              ' the segment flag and the axis index (0, 1 or 2) as
                                              ' arguments.
                                              Dim aType As USER_BC_TYPE = item(isSegment, axis, False)
                                              Select Case aType
                                                  ' Types whose underlying value is 0 through 4, plus
                                                  ' Free, are neither collected nor used to set the
                                                  ' flags.
                                                  Case 0 To 4, USER_BC_TYPE.Free
                                                      '20221019 exclude FREE BC
                                                  Case Else
                                                      ' The list holds each type only once, so MarkOneBC
                                                      ' later runs once per distinct type.
                                                      If Not allBCTypes.Contains(aType) Then allBCTypes.Add(aType)

                                                      ' Only the outer scan is gated by the flag. Once
                                                      ' started, the scan runs through every feature and
                                                      ' vertex even after the flag turns True.
                                                      If Not bRequiredMarkToConnectivity Then
                                                          If ds.FeatureInfoList IsNot Nothing Then
                                                              For Each prject As SVSFEModels.OneFeature In ds.FeatureInfoList
                                                                  ' The loop covers vertices 0 to nVertex-2, so the
                                                                  ' last vertex is never compared. A polyline with one
                                                                  ' vertex or none is not compared at all.
                                                                  For i = 0 To prject.Polyline.nVertex - 2
                                                                      If (item.AppliedPointPointIDs.Contains(prject.Polyline.pVertex(i).Key) OrElse item.AppliedSegmentSegmentIDs.Contains(prject.Polyline.pVertex(i).Key) OrElse item.AppliedSidewallSegmentIDs.Contains(prject.Polyline.pVertex(i).Key)) Then
                                                                          bRequiredMarkToConnectivity = True
                                                                      End If
                                                                  Next
                                                              Next
                                                          End If
                                                      End If

                                                      ' The entity scan is skipped when BoundaryEntities
                                                      ' is Nothing, which leaves the flag False.
                                                      If Not bRequiredMarkToCrossingBC Then
                                                          If ds.BoundaryEntities IsNot Nothing Then
                                                              For Each se As SYMENIAEntities.EntityBase In ds.BoundaryEntities
                                                                  If (item.AppliedSurfaceSurfaceIDs.Contains(se.Key)) Then
                                                                      bRequiredMarkToCrossingBC = True
                                                                  End If
                                                              Next
                                                          End If
                                                      End If
                                              End Select
                                          End If
                                      End Sub
                    ' The axes queried depend on the system type. Axis 0 is skipped for vertical
                    ' 1D, axis 1 is skipped for horizontal 1D, and axis 2 is used only in 3D.
                    ' Example: a cross-sectional 2D model queries axes 0 and 1, giving four
                    ' lookups per item; a vertical 1D model queries only axis 1, giving two.
                    If ds.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        markSolidBC(True, 0)
                        markSolidBC(False, 0)
                    End If
                    If ds.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        markSolidBC(True, 1)
                        markSolidBC(False, 1)
                    End If
                    ' Only 3D models add the third axis, which makes six lookups per item.
                    If ds.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        markSolidBC(True, 2)
                        markSolidBC(False, 2)
                    End If
                Next
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
                ' Seismic boundary conditions go through the same per-axis logic as the solid
                ' branch, applied to ds.SVSEISMIC_BCs.
                For Each item In ds.SVSEISMIC_BCs
                    ' Its body matches markSolidBC line for line. Any change to the filtering or
                    ' flag rules must be made in both places.
                    Dim markSeismicBC = Sub(isSegment As Boolean, axis As Integer)
                                            If item.AppliedPointPointIDs.Count > 0 OrElse item.AppliedSegmentSegmentIDs.Count > 0 OrElse item.AppliedSidewallSegmentIDs.Count > 0 OrElse item.AppliedSurfaceSurfaceIDs.Count > 0 Then
                                                Dim aType As USER_BC_TYPE = item(isSegment, axis, False)
                                                Select Case aType
                                                    Case 0 To 4, USER_BC_TYPE.Free
                                                        '20221019 exclude FREE BC
                                                    Case Else
                                                        If Not allBCTypes.Contains(aType) Then allBCTypes.Add(aType)

                                                        If Not bRequiredMarkToConnectivity Then
                                                            If ds.FeatureInfoList IsNot Nothing Then
                                                                For Each prject As SVSFEModels.OneFeature In ds.FeatureInfoList
                                                                    For i = 0 To prject.Polyline.nVertex - 2
                                                                        If (item.AppliedPointPointIDs.Contains(prject.Polyline.pVertex(i).Key) OrElse item.AppliedSegmentSegmentIDs.Contains(prject.Polyline.pVertex(i).Key) OrElse item.AppliedSidewallSegmentIDs.Contains(prject.Polyline.pVertex(i).Key)) Then
                                                                            bRequiredMarkToConnectivity = True
                                                                        End If
                                                                    Next
                                                                Next
                                                            End If
                                                        End If

                                                        If Not bRequiredMarkToCrossingBC Then
                                                            If ds.BoundaryEntities IsNot Nothing Then
                                                                For Each se As SYMENIAEntities.EntityBase In ds.BoundaryEntities
                                                                    If (item.AppliedSurfaceSurfaceIDs.Contains(se.Key)) Then
                                                                        bRequiredMarkToCrossingBC = True
                                                                    End If
                                                                Next
                                                            End If
                                                        End If
                                                End Select
                                            End If
                                        End Sub
                    ' The axis selection by system type is the same as in the solid branch.
                    If ds.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        markSeismicBC(True, 0)
                        markSeismicBC(False, 0)
                    End If
                    If ds.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                        markSeismicBC(True, 1)
                        markSeismicBC(False, 1)
                    End If
                    If ds.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        markSeismicBC(True, 2)
                        markSeismicBC(False, 2)
                    End If
                Next
            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
            Else
                ' Every other software ID reads the boundary condition list stored under that ID.
                ' The EVNERA branch just above is empty, so for it no types are collected and
                ' neither flag is set.
                For Each item In ds.BCs(GlobalSettings.SoftwareID)
                    ' Unlike the solid and seismic branches, point IDs are not checked here, and
                    ' the gate uses AppliedSurfaceBoundaryIDs.
                    If item.AppliedSegmentIDs.Count > 0 OrElse item.AppliedSidewallSegmentIDs.Count > 0 OrElse item.AppliedSurfaceBoundaryIDs.Count > 0 Then
                        ' There is one type per item here, looked up by software ID rather than by
                        ' axis.
                        Dim aType As USER_BC_TYPE = item(GlobalSettings.SoftwareID)
                        Select Case aType
                            ' This branch excludes the same types as the solid and seismic
                            ' branches.
                            Case 0 To 4, USER_BC_TYPE.Free

                            Case Else
                                If Not allBCTypes.Contains(aType) Then allBCTypes.Add(aType)
                                If Not bRequiredMarkToConnectivity Then
                                    If ds.FeatureInfoList IsNot Nothing Then
                                        For Each prject As SVSFEModels.OneFeature In ds.FeatureInfoList
                                            ' Only segment and sidewall IDs are compared with
                                            ' vertex keys here, over the same vertex range as
                                            ' above.
                                            For i = 0 To prject.Polyline.nVertex - 2
                                                If (item.AppliedSegmentIDs.Contains(prject.Polyline.pVertex(i).Key) OrElse item.AppliedSidewallSegmentIDs.Contains(prject.Polyline.pVertex(i).Key)) Then
                                                    bRequiredMarkToConnectivity = True
                                                End If
                                            Next
                                        Next
                                    End If
                                End If

                                If Not bRequiredMarkToCrossingBC Then
                                    If ds.BoundaryEntities IsNot Nothing Then
                                        For Each se As SYMENIAEntities.EntityBase In ds.BoundaryEntities
                                            ' This comparison reads AppliedSurfaceSurfaceIDs, not
                                            ' the AppliedSurfaceBoundaryIDs used in the gate
                                            ' above.
                                            If (item.AppliedSurfaceSurfaceIDs.Contains(se.Key)) Then
                                                bRequiredMarkToCrossingBC = True
                                            End If
                                        Next
                                    End If
                                End If
                        End Select
                    End If
                Next
            End If


            ' Types are marked in the order they were first found. A type with no case in
            ' MarkOneBC marks nothing.
            For Each item In allBCTypes
                Call MarkOneBC(item)
            Next

            ' The connectivity and crossing codes are marked at most once per pass, however many
            ' boundary conditions triggered them.
            If bRequiredMarkToConnectivity Then
                Mark(VendorCode.BENTLEY_FEATURE.F1979)
            End If

            ' Set only by a surface ID match with a boundary entity key, in whichever branch ran.
            If bRequiredMarkToCrossingBC Then
                Mark(VendorCode.BENTLEY_FEATURE.F1980)
            End If

        End Sub

        'marking the feature of one BC type
        Private Sub MarkOneBC(ByVal aType As SVSFEModels.SVSBCSettings.USER_BC_TYPE)
            'FT discussion 20230407
            'on the following FeatureGroup, EVNERA and SVSSEDI have different feature ids in FEModels

            Select Case aType
                ' Each case maps one boundary condition type to exactly one feature code. Codes
                ' are not in enum order; for example the three injection types map to F1972, F1974
                ' and F1973.
                Case USER_BC_TYPE.Flux_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1920) '"Mark flux expression"
                Case USER_BC_TYPE.Normal_Flux_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1921) '"Mark normal flux expression"
                Case USER_BC_TYPE.X_Flux_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1922) '"mark x flux expression "
                Case USER_BC_TYPE.Y_Flux_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1923) '"mark Y flux expression "
                Case USER_BC_TYPE.Z_Flux_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1924) '"mark Z flux expression "
                Case USER_BC_TYPE.R_Flux_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1925) '"mark R flux expression "
                Case USER_BC_TYPE.Head_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1926) '"Mark head expression"
                Case USER_BC_TYPE.Concentration_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1927) '"Mark concentration expression"
                Case USER_BC_TYPE.Temperature_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1928) '"mark temperature expression"
                Case USER_BC_TYPE.Pressure_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1929) '"Mark pressure expression"
                Case USER_BC_TYPE.Flux_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1930) '"Mark flux data"
                Case USER_BC_TYPE.Normal_Flux_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1931) '"Mark normal flux data"
                Case USER_BC_TYPE.X_Flux_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1932) '"mark x flux data"
                Case USER_BC_TYPE.Y_Flux_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1933) '"mark y flux data"
                Case USER_BC_TYPE.Z_Flux_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1934) '"mark z flux data"
                Case USER_BC_TYPE.R_Flux_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1935) '"mark r flux data"
                Case USER_BC_TYPE.Head_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1936) '"Mark head data"
                Case USER_BC_TYPE.Concentration_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1937) '"Mark concentration data"
                Case USER_BC_TYPE.Temperature_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1938) '"mark temperature data"
                Case USER_BC_TYPE.Pressure_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1939) '"Mark pressure data"
                Case USER_BC_TYPE.Climate
                    Mark(VendorCode.BENTLEY_FEATURE.F1940) '"MCLIMATE"
                Case USER_BC_TYPE.Gradient
                    Mark(VendorCode.BENTLEY_FEATURE.F1941) '"Mark gradient"
                Case USER_BC_TYPE.Unit_Gradient
                    Mark(VendorCode.BENTLEY_FEATURE.F1942) '"Mark unit gradient"
                Case USER_BC_TYPE.Review_Boundary
                    Mark(VendorCode.BENTLEY_FEATURE.F1943) '"Mark review boundary"
                Case USER_BC_TYPE.Contact_Jump
                    Mark(VendorCode.BENTLEY_FEATURE.F1944) '"Mark contact jump"
                Case USER_BC_TYPE.Resistance
                    Mark(VendorCode.BENTLEY_FEATURE.F1945) '"mark resistance"
                Case USER_BC_TYPE.Head_Data_Flow
                    Mark(VendorCode.BENTLEY_FEATURE.F1946) '"mark head data flow"
                Case USER_BC_TYPE.Head_Data_Review
                    Mark(VendorCode.BENTLEY_FEATURE.F1947) '"mark head data review"
                Case USER_BC_TYPE.Geomembrane
                    Mark(VendorCode.BENTLEY_FEATURE.F1948) '"mark geomembrane"
                Case USER_BC_TYPE.Pressure_Head_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1949) '"mark pressure/head expression"
                Case USER_BC_TYPE.Pressure_Head_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1950) '"Mark pressure/head data"
                Case USER_BC_TYPE.GroundSurfacePond
                    Mark(VendorCode.BENTLEY_FEATURE.F1951) '"Mark ground surface pond"
                Case USER_BC_TYPE.Normal_Flux_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1952) '"Mark normal flux constant"
                Case USER_BC_TYPE.X_Flux_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1953) '"Mark x_flux constant"
                Case USER_BC_TYPE.Y_Flux_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1954) '"Mark y_Flux_Constant"
                Case USER_BC_TYPE.Z_Flux_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1955) '"Mark z_flux constant"
                Case USER_BC_TYPE.R_Flux_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1956) '"Mark r_flux constant"
                Case USER_BC_TYPE.Head_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1957) '"mark head constant"
                Case USER_BC_TYPE.Pressure_Head_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1958) '"mark pressure/head constant"
                Case USER_BC_TYPE.Flux_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1959) '"Mark flux constant"
                Case USER_BC_TYPE.Concentration_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1960) '"Mark concentration_constant"
                Case USER_BC_TYPE.Temperature_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1961) '"Mark temperature_constant"
                Case USER_BC_TYPE.Pressure_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1962) '"Mark pressure_constant"
                Case USER_BC_TYPE.Outer_Insulation
                    Mark(VendorCode.BENTLEY_FEATURE.F1963) '"Mark outer_insulation"
                Case USER_BC_TYPE.Inner_Insulation
                    Mark(VendorCode.BENTLEY_FEATURE.F1964) '"Mark inner_insulation"
                Case USER_BC_TYPE.GroundSurfacePond_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1965) '"Mark groundsurfacepond"
                Case USER_BC_TYPE.Excess_Pore_Pressure_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1966) '"Mark excess_pore_pressure_expression"
                Case USER_BC_TYPE.Excess_Pore_Pressure_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1967) '"Mark excess_pore_pressure_data"
                Case USER_BC_TYPE.Excess_Pore_Pressure_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1968) '"Mark excess_pore_pressure_constant"
                Case USER_BC_TYPE.Cauchy
                    Mark(VendorCode.BENTLEY_FEATURE.F1969) '"Mark cauchy"
                Case USER_BC_TYPE.Saturation_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1970) '"Mark saturation constant"
                Case USER_BC_TYPE.Saturation_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1971) '"Mark saturation data"
                ' The four data-file types use codes F1975 to F1978. The injection types placed
                ' after them take the lower codes F1972 to F1974.
                Case USER_BC_TYPE.Head_DAT_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1975) '"Mark head dat file"
                Case USER_BC_TYPE.Head_ABSOLUTEPATH_DAT_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1976) '"Mark head absolute path dat file"
                Case USER_BC_TYPE.Normal_Flux_DAT_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1977) '"Mark normal flux dat file"
                Case USER_BC_TYPE.Normal_Flux_ABSOLUTEPATH_DAT_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1978) '"Mark normal flux absolute path dat file"
                Case USER_BC_TYPE.FEHM_Injection_Heat
                    Mark(VendorCode.BENTLEY_FEATURE.F1972) '"Mark fehm injection heat"
                Case USER_BC_TYPE.FEHM_Injection_ChemFlux
                    Mark(VendorCode.BENTLEY_FEATURE.F1974) '"Mark fehm injection chemflux"
                Case USER_BC_TYPE.FEHM_Injection_Flux
                    Mark(VendorCode.BENTLEY_FEATURE.F1973) '"Mark fehm injection flux"
                ' This is the only seismic-specific type that produces a code.
                Case USER_BC_TYPE.SEISMIC_NONREFLECTING
                    Mark(VendorCode.BENTLEY_FEATURE.F1989)  '"Mark other bc type "
                '20210414 new BCs: SESIMIC_DYNAMIC_DIPLACEMENT, SESIMIC_DYNAMIC_FORCE, do not mark it
                Case USER_BC_TYPE.Free
                ' These types mark nothing when reached. Free also never arrives here, because
                ' TraversingAllBC already filters it out.
                Case USER_BC_TYPE.Fixed
                Case USER_BC_TYPE.Displacement
                Case USER_BC_TYPE.Redo
                Case USER_BC_TYPE.SESIMIC_DYNAMIC_DIPLACEMENT
                Case USER_BC_TYPE.SESIMIC_DYNAMIC_FORCE
                Case USER_BC_TYPE.Normal_Flux_Constant_Review
                Case USER_BC_TYPE.Normal_Flux_Data_Review
                Case USER_BC_TYPE.X_Flux_Constant_Review
                Case USER_BC_TYPE.X_Flux_Data_Review
                Case USER_BC_TYPE.Y_Flux_Constant_Review
                Case USER_BC_TYPE.Y_Flux_Data_Review
                Case USER_BC_TYPE.Z_Flux_Constant_Review
                Case USER_BC_TYPE.Z_Flux_Data_Review
                ' Any type not listed above, including any added to the enum later, is silently
                ' ignored until a case is added here.
                Case Else
            End Select

        End Sub

        ''' <summary>
        ''' Marks global settings, uncertainty analysis, material models, climate boundary condition
        ''' options and the pseudo-3D option. Each check is independent, so several codes can come
        ''' from a single model.
        ''' </summary>
        Private Sub MarkOther()
            ' GlobalModelSettings is dereferenced without a null check here and again further
            ' down.
            If ds.GlobalModelSettings.PESTOption Then Mark(VendorCode.BENTLEY_FEATURE.F1830) 'pest

            ' All six flux settings checks are skipped together when FluxModelSettings is Nothing.
            If ds.GlobalModelSettings.FluxModelSettings IsNot Nothing Then

                If ds.GlobalModelSettings.FluxModelSettings.ApplyViscousFlow Then Mark(VendorCode.BENTLEY_FEATURE.F1831) 'MArk viscas

                If ds.GlobalModelSettings.FluxModelSettings.Formulation Then Mark(VendorCode.BENTLEY_FEATURE.F1832) 'MArk least square

                ' Only the Two_D spatial variability type is marked; every other value marks
                ' nothing.
                If ds.GlobalModelSettings.FluxModelSettings.SpatialVariabilityType = SVSFEModels.EvneRa.Common.Constant.SPATIAL_VARIABILITY_TYPE.Two_D Then Mark(VendorCode.BENTLEY_FEATURE.F1835) 'MArk spatial 2d

                If ds.GlobalModelSettings.FluxModelSettings.ReviewFormulationType Then Mark(VendorCode.BENTLEY_FEATURE.F1836) 'MArk review option

                If ds.GlobalModelSettings.FluxModelSettings.TunnelFormulationType Then Mark(VendorCode.BENTLEY_FEATURE.F1837) 'Mark tunnel option

                If ds.GlobalModelSettings.FluxModelSettings.WellFormulationType Then Mark(VendorCode.BENTLEY_FEATURE.F1838) 'mark well option
            End If

            ' SelectData is read directly, without the null guard used for FluxModelSettings.
            If ds.GlobalModelSettings.SelectData.SuctionCutoffOption Then Mark(VendorCode.BENTLEY_FEATURE.F1834) 'mark suction type

            'available for both parent and materials
            Dim oVariables As SVSFEModels.VariablesStageable.STAGE_VARIABLES = Nothing
            Dim aMaterial As SVSFEModels.Materials.OneSoil = Nothing
            ' oVariables is reused by the global loop here and by the per-material loop below.
            If ds.GlobalStageVariables IsNot Nothing Then
                For j As Integer = 0 To ds.GlobalStageVariables.Count - 1
                    oVariables = ds.GlobalStageVariables(j)
                    If oVariables IsNot Nothing Then

                        ' A non-empty value list marks the uncertainty analysis code. Distribution
                        ' method point_3 marks the same code inside MarkOneStage, and Mark keeps
                        ' it to a single report.
                        If oVariables.stageValueList IsNot Nothing AndAlso oVariables.stageValueList.Count > 0 Then
                            Mark(VendorCode.BENTLEY_FEATURE.F1839)  'uncertainty analysis
                        End If

                        ' The distribution method is marked even when the value list is empty or
                        ' Nothing.
                        MarkOneStage(oVariables.method)

                    End If
                Next
            End If

            ' Each non-null material is checked for its seepage material type, its consolidation
            ' model and its own stage variables.
            If ds.SoilInfoList IsNot Nothing Then
                For i = 0 To ds.SoilInfoList.Count - 1
                    aMaterial = ds.SoilInfoList(i)
                    If aMaterial IsNot Nothing Then
                        ' Saturation is marked only when flux is present without solid. With both
                        ' modules present, neither code is marked.
                        If ds.HasSVFlux AndAlso ds.HasSVSolid = False Then
                            ' NONE counts as saturated, so a material with no seepage type marks
                            ' F1753. Every other seepage type marks F1754.
                            If aMaterial.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.SATURATED OrElse aMaterial.SoilSettings_SVFlux.MaterialType = Materials.SVFlux.SEEP_MATERIAL_TYPE.NONE Then
                                Mark(VendorCode.BENTLEY_FEATURE.F1753) 'saturated
                            Else
                                Mark(VendorCode.BENTLEY_FEATURE.F1754) 'unsaturated
                            End If
                        End If

                        'consolidation
                        If ds.HasGeneralConsolidation Then
                            'soil theory
                            Select Case aMaterial.SoilModelType
                                ' These theory cases run only when general consolidation is
                                ' enabled. A theory not listed marks nothing.
                                Case Materials.SVSolid.MODEL_THEORY.LINEAR_ELASTIC
                                    Mark(VendorCode.BENTLEY_FEATURE.F2000)  'linear elastic
                                Case Materials.SVSolid.MODEL_THEORY.POWER_FUNCTION
                                    Mark(VendorCode.BENTLEY_FEATURE.F2001)  'power function
                                Case Materials.SVSolid.MODEL_THEORY.LOG_FUNCTION
                                    Mark(VendorCode.BENTLEY_FEATURE.F2002)  'log function
                                Case Materials.SVSolid.MODEL_THEORY.WEIBULLFUNCTION
                                    Mark(VendorCode.BENTLEY_FEATURE.F2003)  'weibull function
                                Case Materials.SVSolid.MODEL_THEORY.EXTENDEDPOWERFUNCTION
                                    Mark(VendorCode.BENTLEY_FEATURE.F2004)  'extempex function
                            End Select

                            ' The saturated conductivity method is likewise read only when general
                            ' consolidation is enabled.
                            Select Case aMaterial.SoilSettings_SVFlux.SatConductivityMethod
                                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Constant
                                    'constant permeability
                                    Mark(VendorCode.BENTLEY_FEATURE.F2005)  'constant
                                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Intrinsic
                                    'permeability versus void ratio
                                    Mark(VendorCode.BENTLEY_FEATURE.F2006)   'intrinsic
                                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.PowerFunction
                                    'specified permeability exponential function
                                    Mark(VendorCode.BENTLEY_FEATURE.F2007)  'power function
                                Case Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio
                                    'k-void ratio relationship from data
                                    Mark(VendorCode.BENTLEY_FEATURE.F2008)   'data vs void ratio
                                ' Any other conductivity method marks nothing.
                                Case Else

                            End Select
                        End If

                        'uncertainty anlaysis
                        If aMaterial.StageVariableList IsNot Nothing Then
                            ' Per-material stage variables follow the same rules as the global
                            ' ones above, so the same codes can come from either source.
                            For j As Integer = 0 To aMaterial.StageVariableList.Count - 1
                                oVariables = aMaterial.StageVariableList(j)
                                If oVariables IsNot Nothing Then

                                    If oVariables.stageValueList IsNot Nothing AndAlso oVariables.stageValueList.Count > 0 Then
                                        Mark(VendorCode.BENTLEY_FEATURE.F1839)  'uncertainty analysis
                                    End If

                                    MarkOneStage(oVariables.method)

                                End If
                            Next
                        End If
                    End If
                Next
            End If


            'climate BC
            Dim oCBC As Climate.CBC
            ' CBCList is iterated directly; its null entries are skipped.
            For i As Integer = 0 To ds.GlobalModelSettings.CBCList.Count - 1
                oCBC = ds.GlobalModelSettings.CBCList(i)
                If oCBC IsNot Nothing Then
                    ' Precipitation is marked whether or not the problem is transient.
                    If oCBC.IncludePrec Then
                        Mark(VendorCode.BENTLEY_FEATURE.F1886)  'precipitation
                    End If
                    ' Snow cover, evaporation and transpiration are marked only for transient
                    ' problems.
                    If ds.TransientProblem Then
                        ' Snow cover and transpiration also need the data source's current solver
                        ' to differ from GP. Evaporation does not have that requirement.
                        If Not ds.CurrentSolver = GlobalSettings.SOLVER.GP Then
                            If oCBC.SnowCover.IsApplied Then
                                Mark(VendorCode.BENTLEY_FEATURE.F1889)  'snow cover
                            End If
                        End If
                        'evap
                        If oCBC.IncludeEvap Then
                            Mark(VendorCode.BENTLEY_FEATURE.F1887)  'evap
                        End If

                        If Not ds.CurrentSolver = GlobalSettings.SOLVER.GP Then
                            If oCBC.IncludeET Then
                                Mark(VendorCode.BENTLEY_FEATURE.F1888)  'plan transpiration
                            End If
                        End If
                    End If

                    ' Like precipitation, this setting is marked regardless of transient state or
                    ' solver.
                    If oCBC.EvapOffDuringPrec Then
                        Mark(VendorCode.BENTLEY_FEATURE.F1902)
                    End If
                    'only parents
                    MarkOnePE(oCBC.CurrentPotentialEvapMethod)

                    ' The potential and actual evaporation methods, called on the line above and
                    ' here, are marked for every non-null climate boundary condition, even a
                    ' steady-state one.
                    MarkOneAE(oCBC.CurrentActualEvapMethod)

                    ' Snow cover method details are marked whenever a snow cover object exists,
                    ' whether or not its IsApplied flag is set.
                    If oCBC.SnowCover IsNot Nothing Then
                        MarkOneSnowCover(oCBC.SnowCover)
                    End If
                End If
            Next

            ' The pseudo-3D code is considered only for 3D models.
            If ds.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                ' If GlobalModelSettings or SolidModelSettings is Nothing, the null-conditional
                ' chain yields Nothing, which the If treats as False, so nothing is marked.
                If ds.HasSVFlux AndAlso ds.HasSVSolid AndAlso ds.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis Then
                    Mark(VendorCode.BENTLEY_FEATURE.F1990) 'pseudo 3d analysis
                End If
            End If

        End Sub

        ''' <summary>
        ''' Called from both the global and the per-material stage variable loops. It maps a
        ''' distribution method to one code.
        ''' </summary>
        Private Sub MarkOneStage(ByVal st As VariablesStageable.DISTRIBUTION_METHOD)
            'available for material only
            Dim method As VariablesStageable.DISTRIBUTION_METHOD = st

            ' point_3 maps to the same code that a non-empty value list marks, so models using
            ' either one report that code once.
            Select Case method
                Case VariablesStageable.DISTRIBUTION_METHOD.point_3
                    Mark(VendorCode.BENTLEY_FEATURE.F1839)  'uncertainty analysis
                Case VariablesStageable.DISTRIBUTION_METHOD.point_5
                    Mark(VendorCode.BENTLEY_FEATURE.F1840)  'R&D uncertainty analysis
                Case VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
                    Mark(VendorCode.BENTLEY_FEATURE.F1841)  'normal
                Case VariablesStageable.DISTRIBUTION_METHOD.log_normal
                    Mark(VendorCode.BENTLEY_FEATURE.F1842)  'log normal
                Case VariablesStageable.DISTRIBUTION_METHOD.triangular
                    Mark(VendorCode.BENTLEY_FEATURE.F1843)  'triangular

                ' Any other distribution method marks nothing.
                Case Else

            End Select
        End Sub

        ''' <summary>
        ''' Maps each of seven potential evaporation methods to its own code.
        ''' </summary>
        Private Sub MarkOnePE(ByVal pe As Climate.POTENTIAL_EVAP_METHOD)
            Dim method As Climate.POTENTIAL_EVAP_METHOD = pe

            Select Case method
                Case Climate.POTENTIAL_EVAP_METHOD.Potential_Constant
                    Mark(VendorCode.BENTLEY_FEATURE.F1890)  'constant
                Case Climate.POTENTIAL_EVAP_METHOD.Potential_Expression
                    Mark(VendorCode.BENTLEY_FEATURE.F1891)   'expression
                Case Climate.POTENTIAL_EVAP_METHOD.Potential_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1892)   'data
                Case Climate.POTENTIAL_EVAP_METHOD.Potnetial_Spline_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1893)  'spline data
                Case Climate.POTENTIAL_EVAP_METHOD.Potential_Smooth_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1894)  'smooth data
                Case Climate.POTENTIAL_EVAP_METHOD.Potential_Step_Data
                    Mark(VendorCode.BENTLEY_FEATURE.F1895)  'step data
                Case Climate.POTENTIAL_EVAP_METHOD.Potential_Penman
                    Mark(VendorCode.BENTLEY_FEATURE.F1896)  'Penman

                ' Methods not listed mark nothing.
                Case Else

            End Select

        End Sub

        ''' <summary>
        ''' Maps four actual evaporation methods to codes. There is no Case Else, so any other value
        ''' falls through and marks nothing.
        ''' </summary>
        Private Sub MarkOneAE(ByVal ae As Climate.ACTUAL_EVAP_METHOD)
            Dim method As Climate.ACTUAL_EVAP_METHOD = ae

            Select Case method
                Case Climate.ACTUAL_EVAP_METHOD.EqualsPE
                    Mark(VendorCode.BENTLEY_FEATURE.F1898)  ' Equal To PotentialEvap
                Case Climate.ACTUAL_EVAP_METHOD.Wilson_Penman
                    Mark(VendorCode.BENTLEY_FEATURE.F1899)  ' Wilson_Penman
                Case Climate.ACTUAL_EVAP_METHOD.Wilson_Limiting_Equation
                    Mark(VendorCode.BENTLEY_FEATURE.F1900)  ' Wilson_Limiting_Equation
                Case Climate.ACTUAL_EVAP_METHOD.Wilson_Empirical_Equation
                    Mark(VendorCode.BENTLEY_FEATURE.F1901)   'Empirical Equation
            End Select

        End Sub

        ''' <summary>
        ''' Marks the snow cover method, then each sub-setting whose object exists. Each group is
        ''' read independently, so one snow cover can mark up to five codes.
        ''' </summary>
        Private Sub MarkOneSnowCover(ByVal sc As Snow.SnowCover)
            ' A Nothing snow cover marks nothing. The caller also checks for this before calling.
            If sc IsNot Nothing Then
                ' Only two cover methods are marked; other methods fall through.
                Select Case sc.CurrentMethod
                    Case SNOW_COVER_TYPE.Snow_Precipitation
                        Mark(VendorCode.BENTLEY_FEATURE.F1903)
                    Case SNOW_COVER_TYPE.Expilicit_Depth_HWang_1976
                        Mark(VendorCode.BENTLEY_FEATURE.F1904)
                End Select

                'precip only
                If sc.SnowPrecipitationProperties IsNot Nothing Then
                    ' The precipitation method is read whenever its object exists, whatever cover
                    ' method is selected.
                    Select Case sc.SnowPrecipitationProperties.CurrentMethod
                        Case SNOW_PRECIPITATION_METHOD.Constant
                            Mark(VendorCode.BENTLEY_FEATURE.F1905)

                        Case SNOW_PRECIPITATION_METHOD.Expression
                            Mark(VendorCode.BENTLEY_FEATURE.F1906)

                        Case SNOW_PRECIPITATION_METHOD.Linear_Time_Data
                            Mark(VendorCode.BENTLEY_FEATURE.F1907)

                        Case SNOW_PRECIPITATION_METHOD.Step_Time_Data
                            Mark(VendorCode.BENTLEY_FEATURE.F1908)

                        Case SNOW_PRECIPITATION_METHOD.Precipitation_Air_Temperature_Based
                            Mark(VendorCode.BENTLEY_FEATURE.F1909)

                        Case Else

                    End Select
                End If

                'snow compactibility method

                If sc.CompactionProperties IsNot Nothing Then
                    ' The three compaction methods map to F1910 to F1912; other methods mark
                    ' nothing.
                    Select Case sc.CompactionProperties.CurrentMethod
                        Case SNOW_COMPACTION_METHOD.Density_Constant
                            Mark(VendorCode.BENTLEY_FEATURE.F1910)

                        Case SNOW_COMPACTION_METHOD.Density_Expression
                            Mark(VendorCode.BENTLEY_FEATURE.F1911)

                        Case SNOW_COMPACTION_METHOD.Linear_Time_Density
                            Mark(VendorCode.BENTLEY_FEATURE.F1912)

                        Case Else

                    End Select

                End If
                'snow melting
                If sc.MeltingProperties IsNot Nothing Then
                    ' The three melting methods map to F1913 to F1915; other methods mark nothing.
                    Select Case sc.MeltingProperties.CurrentMethod
                        Case SNOW_MELTING_METHOD.Constant
                            Mark(VendorCode.BENTLEY_FEATURE.F1913)

                        Case SNOW_MELTING_METHOD.Expresion
                            Mark(VendorCode.BENTLEY_FEATURE.F1914)

                        Case SNOW_MELTING_METHOD.Degree_Day_Factor
                            Mark(VendorCode.BENTLEY_FEATURE.F1915)

                        Case Else
                    End Select
                    'degree day snow melt

                    If sc.MeltingProperties.DegreeDaySnowMelt IsNot Nothing Then
                        ' The degree-day melt factor is read whenever its object exists, even if
                        ' the melting method is not Degree_Day_Factor.
                        Select Case sc.MeltingProperties.DegreeDaySnowMelt.CurrentMeltFactorMethod
                            Case SNOW_MELT_FACTOR_METHOD.Constant
                                Mark(VendorCode.BENTLEY_FEATURE.F1916)

                            Case SNOW_MELT_FACTOR_METHOD.Expression
                                Mark(VendorCode.BENTLEY_FEATURE.F1917)

                            Case SNOW_MELT_FACTOR_METHOD.Linear_Time_Data
                                Mark(VendorCode.BENTLEY_FEATURE.F1918)

                            Case SNOW_MELT_FACTOR_METHOD.Sine_Function
                                Mark(VendorCode.BENTLEY_FEATURE.F1919)

                            Case Else

                        End Select
                    End If
                End If
            End If

        End Sub

    End Class
End Namespace
