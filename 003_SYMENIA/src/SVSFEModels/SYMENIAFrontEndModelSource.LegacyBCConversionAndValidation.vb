Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

#Region "3D BOUNDARY CONDITION CONVERSION LEGACY TO MODERN"

    ''' <summary>
    ''' Rebuilds each modern boundary-condition list from the legacy point and surface lists for
    ''' flux, chem, gas diffusion, heat, air flow, solid and seismic.
    ''' </summary>
    Public Sub ConvertBCData_LegacyToModern()
        ' Dim fGetStratBoundaryLabelSymbols As New Func(Of Integer, Integer, OneRegionPoint)(AddressOf GetStratBoundaryLabelSymbols)

        Dim GetStratBoundarySegmentLabel As New Func(Of Integer, Integer, Boolean, Boolean, String)(
            Function(boundaryKey As Integer, surfaceIndex As Integer, positiveDirection As Boolean, forceUseRegionName As Boolean) As String

                ' Only the first polygon and the first circle of each region are compared with
                ' boundaryKey. A region's circle is checked even when its polygon did not match.
                ' surfaceIndex is 1-based here and is only used after a match.
                For r_index = 0 To RegionInfoList.Count - 1
                    Dim r As OneRegion = RegionInfoList(r_index)
                    If r.PolygonList.Count > 0 Then

                        Dim p As OneRegionPolygon = CType(r.PolygonList(0), OneRegionPolygon)
                        If boundaryKey = p.shapeIndex Then
                            Return String.Concat(r.RegionName, " / ", SurfaceInfoList(surfaceIndex - 1).CurrentSurfaceName)
                        End If
                    End If

                    If r.CircleList.Count > 0 Then
                        Dim c As OneRegionCircle = CType(r.CircleList(0), OneRegionCircle)
                        If boundaryKey = c.shapeIndex Then
                            Return String.Concat(r.RegionName, " / ", SurfaceInfoList(surfaceIndex - 1).CurrentSurfaceName)
                        End If
                    End If
                Next

                ' Fallback when no region owns the key, e.g. key 12 on surface 3 gives "_12_3_".
                Return String.Concat("_", boundaryKey, "_", surfaceIndex, "_")
            End Function)

        Dim GetStratBoundaryLabel As New Func(Of Integer, Integer, String)(
            Function(boundaryKey As Integer, surfaceIndex As Integer) As String

                For r_index = 0 To RegionInfoList.Count - 1
                    Dim r As OneRegion = CType(RegionInfoList(r_index), OneRegion)
                    ' Unlike the segment label above, a region's circle is looked at only when the
                    ' region has no polygon.
                    If r.PolygonList.Count > 0 Then

                        Dim p As OneRegionPolygon = CType(r.PolygonList(0), OneRegionPolygon)
                        If boundaryKey = p.shapeIndex Then
                            Return String.Concat(r.RegionName, " / ", SurfaceInfoList(surfaceIndex - 1).CurrentSurfaceName)
                        End If

                    ElseIf r.CircleList.Count > 0 Then
                        Dim c As OneRegionCircle = CType(r.CircleList(0), OneRegionCircle)
                        If boundaryKey = c.shapeIndex Then
                            Return String.Concat(r.RegionName, " / ", SurfaceInfoList(surfaceIndex - 1).CurrentSurfaceName)
                        End If
                    End If
                Next

                Return "_" & boundaryKey & "_" & surfaceIndex & "_"
            End Function)

        ' Dim HasPlotBoundarySettings As New Func(Of Integer, GlobalSettings.SYMENIA_SOFTWARE, Integer, Boolean)(
            ' Function(surfaceIndex As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE, bcKey As Integer) As Boolean

                ' A software that is not among the model's process types never counts as having
                ' boundary plots.
                ' If Not ModelProcessDetailsTypeList().Contains(softwareID) Then Return False

                ' If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                    'they could have specifically turned on plotting on only this boundary key piece on this one region. 
                    'this would not have worked in the past, but we will consider there to be plotting turned on for this case.
                    '(in most cases there will only be 1 plot for the boundary key for the entire 3D model)

                    'so we need to look for the specific region and that way we can look if it has plotting turned off.
                    ' Dim regionIndex As Integer = -1
                    ' Finds the region owning bcKey through any vertex key of its first polygon or
                    ' point0 of its first circle.
                    ' For r_index = 0 To RegionInfoList.Count - 1
                        ' Dim r As OneRegion = RegionInfoList(r_index)
                        ' If r.PolygonList.Count > 0 Then
                            ' Dim p As OneRegionPolygon = CType(r.PolygonList(0), OneRegionPolygon)

                            ' For v_index = 0 To p.nVertex - 1
                                ' If p.pVertex(v_index).Key = bcKey Then
                                    ' regionIndex = r_index
                                    ' Exit For
                                ' End If
                            ' Next v_index

                        ' End If

                        ' If r.CircleList.Count > 0 Then
                            ' Dim c As OneRegionCircle = CType(r.CircleList(0), OneRegionCircle)
                            ' If c.point0.Key = bcKey Then
                                ' regionIndex = r_index
                            ' End If
                        ' End If

                        ' The inner Exit For only leaves the vertex loop. This line stops at the
                        ' first region that matched, so a key shared by two regions resolves to
                        ' the lower index.
                        ' If regionIndex > -1 Then Exit For
                    ' Next

                    ' Layer and region are passed 1-based. When no region owns bcKey, regionIndex
                    ' stays -1 and region 0 is passed. The second call also accepts a plot stored
                    ' with layer -1 for the same region.
                    ' Return SYMENIAOutputSettings.Get_BoundaryPlotOnLayerAndRegion(softwareID, Me, GeneralDEF.PLOT_TYPES.Boundary_Flux, bcKey, surfaceIndex + 1, regionIndex + 1) OrElse
                        ' SYMENIAOutputSettings.Get_BoundaryPlotOnLayerAndRegion(softwareID, Me, GeneralDEF.PLOT_TYPES.Boundary_Flux, bcKey, -1, regionIndex + 1)
                ' Else
                    'for both pseudo3d and 2d model types the surfaceIndex is ignored and -1 is passed.
                    '2d models just need to see if it is set to a specific index, but 
                    '(although the surfaceIndex argument is ignored in pseudo 3d modeltypes) the bcKey needs to start with that legacy index + 1

                    ' Return SYMENIAOutputSettings.Check_BoundaryPlotPresent(softwareID, OutputSettings.PlotSettingList, GeneralDEF.PLOT_TYPES.Boundary_Flux, bcKey)
                ' End If

            ' End Function)

        ' Dim GetBoundaryStyle As New Func(Of SYMENIA.Model.BoundaryConditionSetList, Integer, Integer, GlobalSettings.SYMENIA_SOFTWARE, Integer, GeneralDEF.BC_FLUX_HEAT_CHEM, Boolean)(
            ' Function(boundarySet As SYMENIA.Model.BoundaryConditionSetList, boundaryKey As Integer, surfaceIndex As Integer,
                     ' softwareID As GlobalSettings.SYMENIA_SOFTWARE, bcKey As Integer, [Set] As GeneralDEF.BC_FLUX_HEAT_CHEM) As Boolean

                ' surfaceIndex is zero-based here while BoundaryKey is indexed from 1, hence
                ' surfaceIndex + 1. NONE and every style other than independent regions give
                ' False.
                ' Select Case boundarySet.Style

                    ' Case GeneralDEF.BC_SET_STYLE.NONE
                        ' Return False

                    ' The value test reduces to this: with no model BC a plot setting is needed,
                    ' and with a model BC CalculateOrPlotSet must accept its value set. It applies
                    ' only when the set varies by material; otherwise the layer's boundary key
                    ' alone decides. A plot setting found by HasPlotBoundarySettings is enough
                    ' even when the layer key is off.
                    ' Case GeneralDEF.BC_SET_STYLE.SET_INDEPENDENT_REGIONS
                        'the independent var is the entire region so nothing complicated happens here

                        'SOMETHING ODD IS GOING ON WITH HAVING INDEPENDENT REGION SET TO FALSE BUT CHECKS VARYING BY SLOPE LAYOUT. THIS SHOULD NOT EVER BE FALSE

                        ' Return boundarySet.BoundaryKey(surfaceIndex + 1) AndAlso
                            ' (Not boundarySet.VariesByMaterial OrElse
                             ' Not ((Model_BC(boundaryKey) Is Nothing AndAlso Not HasPlotBoundarySettings(surfaceIndex, softwareID, bcKey)) OrElse
                                ' (Model_BC(boundaryKey) IsNot Nothing AndAlso Not CalculateOrPlotSet([Set], Model_BC(boundaryKey).ValueSet)))
                             ' ) OrElse
                            ' HasPlotBoundarySettings(surfaceIndex, softwareID, bcKey)

                    ' Case Else
                        ' Return False

                ' End Select


            ' End Function)

        ' Dim HasPlotBoundarySegmentSettings As New Func(Of GeneralDEF.BC_SOLID, GeneralDEF.BC_SOLID, Boolean, Integer, Boolean)(AddressOf SYMENIAOutputSettings.Get_BoundaryPlotType)

        ' Dim HasPlotBoundarySegmentSettingsSeismic As New Func(Of GeneralDEF.BC_SEISMIC, GeneralDEF.BC_SEISMIC, Boolean, Integer, Boolean)(AddressOf SYMENIAOutputSettings.Get_BoundaryPlotType)

        ' The variesbysegment argument only goes to CalculateOrPlotSet. Whether that value test
        ' runs at all is decided by the set's own VariesBySegment.
        ' Dim GetSegmentBoundaryStyle As New Func(Of SYMENIA.Model.SolidBoundaryConditionSetList, Integer, Boolean, Boolean, Integer, Integer, GeneralDEF.BC_SOLID, Boolean)(
            ' Function(boundarySet As SYMENIA.Model.SolidBoundaryConditionSetList, boundaryKey As Integer, plotSettingVerticalFaceViewY As Boolean, variesbysegment As Boolean,
                     ' surfaceIndex As Integer, bcKey As Integer, segmentBC As GeneralDEF.BC_SOLID) As Boolean

                ' Select Case boundarySet.Style

                    ' Case GeneralDEF.BC_SET_STYLE.NONE
                        ' Return False

                    ' AndAlso binds tighter than OrElse, so a plot setting for this segment or its
                    ' type makes the result True on its own, even with the layer's boundary key
                    ' off. When the set varies by segment, the value branch is False, and only a
                    ' plot setting or the all-surfaces key can make the segment count.
                    ' Case GeneralDEF.BC_SET_STYLE.SET_SEGMENTS
                        ' Soil-nail sets get 3 segments in any system type, other 3D sets 4, and
                        ' the rest 5. In the segment tests below only SEGMENT1 to SEGMENT4 appear,
                        ' and SEGMENT4 needs a count above 3, so a soil-nail set stops at
                        ' SEGMENT3.
                        ' Dim segmentCount = If(boundarySet.Type = GeneralDEF.BC_SOLID_TYPE.SOILNAIL, 3,
                                              ' If(SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, 4, 5))

                        'SOMETHING ODD IS GOING ON WITH HAVING INDEPENDENT REGION SET TO FALSE BUT CHECKS VARYING BY SLOPE LAYOUT. THIS SHOULD NOT EVER BE FALSE

                        'WATCH OUT FOR HORIZONTALSEQenegement for no vertical face!!

                        ' Return (
                               ' (boundarySet.BoundaryKey(surfaceIndex + 1) AndAlso
                                ' (boundarySet.Style = GeneralDEF.BC_SET_STYLE.SET_SEGMENTS AndAlso
                                 ' (
                                  ' segmentBC = GeneralDEF.BC_SOLID.SEGMENT1 OrElse
                                  ' segmentBC = GeneralDEF.BC_SOLID.SEGMENT2 OrElse
                                  ' (segmentCount > 2 AndAlso segmentBC = GeneralDEF.BC_SOLID.SEGMENT3) OrElse
                                  ' (segmentCount > 3 AndAlso segmentBC = GeneralDEF.BC_SOLID.SEGMENT4)
                                 ' ) AndAlso
                                 ' (
                                  ' (Not boundarySet.VariesBySegment AndAlso
                                    ' Not ((Model_BC_Solid(boundaryKey) Is Nothing AndAlso Not HasPlotBoundarySegmentSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey)) OrElse
                                         ' (Model_BC_Solid(boundaryKey) IsNot Nothing AndAlso Not CalculateOrPlotSet(variesbysegment, Model_BC_Solid(boundaryKey))))
                                  ' )
                                 ' ) OrElse
                                ' HasPlotBoundarySegmentSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey) OrElse
                                   ' HasPlotBoundaryTypeSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey)
                            ' )) OrElse
                           ' (boundarySet.BoundaryKey(boundarySet.AllSurfaces) AndAlso boundarySet.Style = GeneralDEF.BC_SET_STYLE.SET_SEGMENTS AndAlso
                            ' (segmentBC = GeneralDEF.BC_SOLID.SEGMENT1 OrElse
                                  ' segmentBC = GeneralDEF.BC_SOLID.SEGMENT2 OrElse
                                  ' (segmentCount > 2 AndAlso segmentBC = GeneralDEF.BC_SOLID.SEGMENT3) OrElse
                                  ' (segmentCount > 3 AndAlso segmentBC = GeneralDEF.BC_SOLID.SEGMENT4)
                            ' )))

                    ' Case GeneralDEF.BC_SET_STYLE.SET_INDEPENDENT_REGIONS
                        ' REGION is required before anything else, so not even a plot setting can
                        ' make a segment entry count under this style. Unlike SET_SEGMENTS, a set
                        ' that does not vary by segment passes on the layer key alone.
                        ' Return segmentBC = GeneralDEF.BC_SOLID.REGION AndAlso
                               ' (boundarySet.BoundaryKey(surfaceIndex + 1) AndAlso
                                ' (boundarySet.Style = GeneralDEF.BC_SET_STYLE.SET_INDEPENDENT_REGIONS AndAlso
                                 ' (Not boundarySet.VariesBySegment OrElse
                                  ' Not ((Model_BC_Solid(boundaryKey) Is Nothing AndAlso Not HasPlotBoundarySegmentSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey)) OrElse
                                       ' (Model_BC_Solid(boundaryKey) IsNot Nothing AndAlso Not CalculateOrPlotSet(variesbysegment, Model_BC_Solid(boundaryKey))))
                                 ' )
                                ' ) OrElse
                                ' HasPlotBoundarySegmentSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey) OrElse
                                   ' HasPlotBoundaryTypeSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey))

                    ' Case Else
                        ' Return False

                ' End Select


            ' End Function)

        ' Dim GetSegmentBoundaryStyleSeismic As New Func(Of SYMENIA.Model.SeismicBoundaryConditionSetList, Integer, Boolean, Boolean, Integer, Integer, GeneralDEF.BC_SEISMIC, Boolean)(
            ' Function(boundarySet As SYMENIA.Model.SeismicBoundaryConditionSetList, boundaryKey As Integer, plotSettingVerticalFaceViewY As Boolean, variesbysegment As Boolean,
                     ' surfaceIndex As Integer, bcKey As Integer, segmentBC As GeneralDEF.BC_SEISMIC) As Boolean

                ' Select Case boundarySet.Style

                    ' Case GeneralDEF.BC_SET_STYLE.NONE
                        ' Return False

                    ' Case GeneralDEF.BC_SET_STYLE.SET_SEGMENTS
                        ' Here the 3D test comes first, so every 3D seismic set gets 3 segments
                        ' and rejects SEGMENT4 whatever its type. Outside 3D a TEMPERATURE set
                        ' gets 4 and the others 5.
                        ' Dim segmentCount = If(SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, 3,
                                              ' If(boundarySet.Type = GeneralDEF.BC_GRAV_MAG_TEM.TEMPERATURE, 4, 5))

                        'SOMETHING ODD IS GOING ON WITH HAVING INDEPENDENT REGION SET TO FALSE BUT CHECKS VARYING BY SLOPE LAYOUT. THIS SHOULD NOT EVER BE FALSE

                        'WATCH OUT FOR HORIZONTALSEQenegement for no vertical face!!

                        ' Return (
                               ' (boundarySet.BoundaryKey(surfaceIndex + 1) AndAlso
                                ' (boundarySet.Style = GeneralDEF.BC_SET_STYLE.SET_SEGMENTS AndAlso
                                 ' (
                                  ' segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT1 OrElse
                                  ' segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT2 OrElse
                                  ' (segmentCount > 2 AndAlso segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT3) OrElse
                                  ' (segmentCount > 3 AndAlso segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT4)
                                 ' ) AndAlso
                                 ' (
                                  ' (Not boundarySet.VariesBySegment AndAlso
                                    ' Not ((Model_BC_Seismic(boundaryKey) Is Nothing AndAlso Not HasPlotBoundarySegmentSettingsSeismic(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey)) OrElse
                                         ' (Model_BC_Seismic(boundaryKey) IsNot Nothing AndAlso Not CalculateOrPlotSet(variesbysegment, Model_BC_Seismic(boundaryKey))))
                                  ' )
                                 ' ) OrElse
                                ' HasPlotBoundarySegmentSettingsSeismic(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey) OrElse HasPlotBoundaryTypeSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey)
                            ' )) OrElse
                           ' (boundarySet.BoundaryKey(boundarySet.AllSurfaces) AndAlso boundarySet.Style = GeneralDEF.BC_SET_STYLE.SET_SEGMENTS AndAlso
                            ' (segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT1 OrElse
                                  ' segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT2 OrElse
                                  ' (segmentCount > 2 AndAlso segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT3) OrElse
                                  ' (segmentCount > 3 AndAlso segmentBC = GeneralDEF.BC_SEISMIC.SEGMENT4)
                            ' )))

                    ' Case GeneralDEF.BC_SET_STYLE.SET_INDEPENDENT_REGIONS
                        ' Same rule as the solid version: only REGION entries count, and the value
                        ' test applies only when the set varies by segment.
                        ' Return segmentBC = GeneralDEF.BC_SEISMIC.REGION AndAlso
                               ' (boundarySet.BoundaryKey(surfaceIndex + 1) AndAlso
                                ' (boundarySet.Style = GeneralDEF.BC_SET_STYLE.SET_INDEPENDENT_REGIONS AndAlso
                                 ' (Not boundarySet.VariesBySegment OrElse
                                  ' Not ((Model_BC_Seismic(boundaryKey) Is Nothing AndAlso Not HasPlotBoundarySegmentSettingsSeismic(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey)) OrElse
                                       ' (Model_BC_Seismic(boundaryKey) IsNot Nothing AndAlso Not CalculateOrPlotSet(variesbysegment, Model_BC_Seismic(boundaryKey))))
                                 ' )
                                ' ) OrElse
                                ' HasPlotBoundarySegmentSettingsSeismic(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey) OrElse HasPlotBoundaryTypeSettings(segmentBC, segmentBC, plotSettingVerticalFaceViewY, bcKey))

                    ' Case Else
                        ' Return False

                ' End Select


            ' End Function)

        ' Dim WriteBC_Name As New Func(Of GeneralDEF.BC_FLUX_HEAT_CHEM, Integer, Integer, Integer, GlobalSettings.SYMENIA_SOFTWARE, List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))(AddressOf WriteBCName)
        ' AddressOf picks the overload whose signature matches each delegate. The solid and
        ' seismic delegates therefore bind different methods of the same name, as do those for
        ' GetSegmentBCKey and Get_BoundaryPlotType.
        ' Dim WriteSegmentBC_Name As New Func(Of GeneralDEF.BC_SOLID, Integer, Boolean, Boolean, Integer, Integer, Integer, List(Of GeneralDEF.BC_SOLID))(AddressOf WriteSegmentBCName)
        ' Dim WriteSegmentBC_NameSeismic As New Func(Of GeneralDEF.BC_SEISMIC, Integer, Boolean, Boolean, Integer, Integer, Integer, List(Of GeneralDEF.BC_SEISMIC))(AddressOf WriteSegmentBCName)

        ' Dim GetBoundaryLocationKey As New Func(Of GeneralDEF.BC_FLUX_HEAT_CHEM, Integer, Integer, Integer, GlobalSettings.SYMENIA_SOFTWARE, List(Of GeneralDEF.BC_FLUX_HEAT_CHEM))(AddressOf GetBCKey)

        ' Dim GetSegmentBoundaryLocationKey As New Func(Of GeneralDEF.BC_SOLID, Integer, Integer, Integer, List(Of GeneralDEF.BC_SOLID))(AddressOf GetSegmentBCKey)
        ' Dim GetSegmentBoundaryLocationKeySeismic As New Func(Of GeneralDEF.BC_SEISMIC, Integer, Integer, Integer, List(Of GeneralDEF.BC_SEISMIC))(AddressOf GetSegmentBCKey)

        ' Dim WriteBCs As New Func(Of BoundaryConditionSetList, BoundaryConditionSetList, GlobalSettings.SYMENIA_SOFTWARE, List(Of GeneralDEF.BC_FLUX_HEAT_CHEM), Boolean)(AddressOf WriteBoundaryConditions)
        ' Dim WriteSegmentBCs As New Func(Of SolidBoundaryConditionSetList, SolidBoundaryConditionSetList, List(Of GeneralDEF.BC_SOLID), Boolean)(AddressOf WriteSegmentBoundaryConditions)
        ' Dim WriteSegmentBCsSeismic As New Func(Of SeismicBoundaryConditionSetList, SeismicBoundaryConditionSetList, List(Of GeneralDEF.BC_SEISMIC), Boolean)(AddressOf WriteSegmentBoundaryConditionsSeismic)

        ' Emptied before being passed as targets below, so entries from an earlier conversion are
        ' not kept beside those rebuilt from the legacy lists.
        SVFLUX_BCs.Clear()
        SVCHEM_BCs.Clear()
        SVGasDiffusion_BCs.Clear()
        SVHEAT_BCs.Clear()
        SVAIR_BCs.Clear()
        SVSOLID_BCs.Clear()
        SVSEISMIC_BCs.Clear()

        ' WriteBCs.Invoke(SVFlux_PointBCs, SVFlux_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, SVFLUX_BCs)
        ' WriteBCs.Invoke(ChemFlux_PointBCs, ChemFlux_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, SVCHEM_BCs)
        ' WriteBCs.Invoke(SVGasDiffusion_PointBCs, SVGasDiffusion_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, SVGasDiffusion_BCs)

        ' WriteBCs.Invoke(SVHeat_PointBCs, SVHeat_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, SVHEAT_BCs)
        ' WriteBCs.Invoke(SVAirFlow_PointBCs, SVAirFlow_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, SVAIR_BCs)

        ' WriteSegmentBCs.Invoke(SVSolid_PointBCs, SVSolid_SurfaceBCs, SVSOLID_BCs)
        ' WriteSegmentBCsSeismic.Invoke(SVSeismic_PointBCs, SVSeismic_SurfaceBCs, SVSEISMIC_BCs)

        ' The conversion closure LegacyBCConversionClosure holds the converters; its delegate fields point at its own
        ' methods and at the two label functions above.
        Dim conversion As New LegacyBCConversionClosure()
        conversion.owner = Me
        conversion.segmentLabeler = New SegmentLabelFunction(Of Integer, Integer, Boolean, Boolean, String)(AddressOf GetStratBoundarySegmentLabel.Invoke)
        conversion.boundaryLabeler = New BoundaryLabelFunction(Of Integer, Integer, String)(AddressOf GetStratBoundaryLabel.Invoke)
        conversion.solidAxisCopier = AddressOf conversion.CopySolidAxisSetting
        conversion.seismicAxisCopier = AddressOf conversion.CopySeismicAxisSetting
        conversion.solidContinueResolver = AddressOf conversion.ResolveSolidContinue
        conversion.seismicContinueResolver = AddressOf conversion.ResolveSeismicContinue
        conversion.solidPointAdder = AddressOf conversion.AddSolidPointBC
        conversion.seismicPointAdder = AddressOf conversion.AddSeismicPointBC
        conversion.fluxSurfaceAdder = AddressOf conversion.AddFluxSurfaceBC
        conversion.solidSurfaceAdder = AddressOf conversion.AddSolidSurfaceBC
        conversion.seismicSurfaceAdder = AddressOf conversion.AddSeismicSurfaceBC
        conversion.fluxPointConverter = AddressOf conversion.ConvertFluxPointBC
        conversion.fluxSurfaceConverter = AddressOf conversion.ConvertFluxSurfaceBC
        conversion.solidPointConverter = AddressOf conversion.ConvertSolidPointBC
        conversion.solidSurfaceConverter = AddressOf conversion.ConvertSolidSurfaceBC
        conversion.seismicPointConverter = AddressOf conversion.ConvertSeismicPointBC
        conversion.seismicSurfaceConverter = AddressOf conversion.ConvertSeismicSurfaceBC

        conversion.ConvertFluxBCs(SVFlux_PointBCs, SVFlux_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, SVFLUX_BCs)
        conversion.ConvertFluxBCs(ChemFlux_PointBCs, ChemFlux_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, SVCHEM_BCs)
        conversion.ConvertFluxBCs(SVGasDiffusion_PointBCs, SVGasDiffusion_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, SVGasDiffusion_BCs)
        conversion.ConvertFluxBCs(SVHeat_PointBCs, SVHeat_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, SVHEAT_BCs)
        conversion.ConvertFluxBCs(SVAirFlow_PointBCs, SVAirFlow_SurfaceBCs, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, SVAIR_BCs)
        conversion.ConvertSolidBCs(SVSolid_PointBCs, SVSolid_SurfaceBCs, SVSOLID_BCs)
        conversion.ConvertLegacySeismicBCs(SVSeismic_PointBCs, SVSeismic_SurfaceBCs, SVSEISMIC_BCs)

        ' Called after all seven modern lists are filled, so it sees every converted entry.
        SetAllSequentialBoundarySegmentCommonNames()
    End Sub

#End Region

#Region "3D BOUNDARY CONDITION CONVERSION MODERN TO LEGACY"

    Public Sub ConvertBCData_ModernToLegacy()


    End Sub

#End Region

    ''' <summary>
    ''' Empties only the legacy point and surface lists; the modern lists built by
    ''' ConvertBCData_LegacyToModern are untouched. Lists that are Nothing are skipped. If this runs
    ''' before the conversion, the converter has nothing to read.
    ''' </summary>
    Public Sub HideDefaults()

        SVFlux_PointBCs?.Clear()
        ChemFlux_PointBCs?.Clear()
        SVGasDiffusion_PointBCs?.Clear()
        SVHeat_PointBCs?.Clear()
        SVAirFlow_PointBCs?.Clear()
        SVSolid_PointBCs?.Clear()
        SVSeismic_PointBCs?.Clear()

        SVFlux_SurfaceBCs?.Clear()
        ChemFlux_SurfaceBCs?.Clear()
        SVGasDiffusion_SurfaceBCs?.Clear()
        SVHeat_SurfaceBCs?.Clear()
        SVAirFlow_SurfaceBCs?.Clear()
        SVSolid_SurfaceBCs?.Clear()
        SVSeismic_SurfaceBCs?.Clear()

    End Sub

    ''' <summary>
    ''' Base validation runs before any of the checks below.
    ''' </summary>
    Public Overrides Sub SYMENIAValidate(viewTemplate As SYMENIA.View.LanroRenTemplate, sourceVersion As Integer)
        MyBase.SYMENIAValidate(viewTemplate, sourceVersion)

        SYMENIAValidate_Entities()
        SYMENIAValidate_ModelView(viewTemplate)
        SYMENIAValidate_EVNERA3D_OldSearchMethods()
        SYMENIAValidate_SYMENIAModelSettings()
        SYMENIAValidate_Pseudo3DModel()
        SYMENIAValidate_SVFLUXModelOptions()
        SYMENIAValidate_SVCHEMModelOptions()
        SYMENIAValidate_SVAIRModelOptions()
        SYMENIAValidate_SVHEATModelOptions()
        SYMENIAValidate_SVSOLIDModelOptions()
        SYMENIAValidate_DiscretePoints()
        SYMENIAValidate_RegionPolygons()
        SYMENIAValidate_Surfaces()
        SYMENIAValidate_WaterTables()
        SYMENIAValidate_FluxSections()
        SYMENIAValidate_IndexIDs(False)
        SYMENIAValidate_BoundaryConditions()
        SYMENIAValidate_BoundaryNames()
        SYMENIAValidate_ScatterData()
        SYMENIAValidate_Materials(viewTemplate)
        SYMENIAValidate_SlopeLimits()
        SYMENIAValidate_ModelTimes()
        SYMENIAValidate_HistoryPlot_TIMEOPTION()
        SYMENIAValidate_InitialConditions()
        SYMENIAValidate_Lump()
        SYMENIAValidate_RESOLVE()
        SYMENIAValidate_PREFER()
        SYMENIAValidate_CELL_LIMIT()
        SYMENIAValidate_AUTOMERGEDIST()
        SYMENIAValidate_THRESHOLD()
        SYMENIAValidate_TunnelOptions()
        SYMENIAValidate_WellOptions()
        SYMENIAValidate_NetPercolation()
        SYMENIAValidate_ClimateOptions()
        SYMENIAValidate_DataSummaryPlot()
        SYMENIAValidate_BalanceSummaryPlot()
        SYMENIAValidate_VolumePlot()
        SYMENIAValidate_SVHEATReviewBoundaryFormulation()
        SYMENIAValidate_PLOTS()
        SYMENIAValidate_Scaling()
        SYMENIAValidateGlobalBIG()
        SYMENIAValidateFeatureInfoList()
        SYMENIAValidate_FEHM()
        SYMENIAValidate_ArtLines()
        SYMENIAValidate_ArtTexts()
        SYMENIAValidate_ArtDots()
        SYMENIAValidate_SimpleCallouts()
        SYMENIAValidate_Loadings()
        SYMENIAValidate_Reinforcements()
        SYMENIAValidate_ArtLayer(viewTemplate)
        SYMENIAValidate_ArtGeometryNodes()
        SYMENIAValidate_ArtPreCanvas()
        SYMENIAValidate_RunTime()
        SYMENIAValidate_Kulhawy(viewTemplate)
        SYMENIAValidate_GeoProMeshSettings()
        SYMENIAValidate_UpgradeTensionCrack()
        SYMENIAValidate_SVCore()
        SYMENIAValidate_StageSettings()
        SYMENIAValidate_SensitivityParameters()
        SYMENIAValidate_SeismicSettings(sourceVersion)
    End Sub

#Region "USER ENTITIES AND LAYERS OF OBJECTS"

    'Always call SYMENIAValidate_Entities from the master SYMENIAValidate method FIRST so
    'ModelView can work with correct objects 
    Private Sub SYMENIAValidate_Entities()
        ' Computed once before the loop. When a file starts with no external entities, every
        ' matching key in this pass is moved, not just the first one. A file that already has
        ' external entities keeps these keys in UserEntities.
        Dim noExternalEntities As Boolean = ExternalUserEntities1.Count = 0
        ' Walks backwards because RemoveAt(i) shifts every later item down by one, so a forward
        ' walk would skip the item after each removal.
        For i = UserEntities.Count - 1 To 0 Step -1

            Select Case UserEntities(i).Key

                Case 60006, 60007, 60009, 60010

                    If noExternalEntities Then
                        ' Only the entity with this key and the old name is renamed, and the
                        ' rename happens before it moves to the external list.
                        If UserEntities(i).Key = BACKEND_ZONE_COLLECTION_KEY AndAlso UserEntities(i).Name = "Site Photos" Then
                            UserEntities(i).Name = "FEA States"
                        End If
                        ExternalUserEntities1.Add(UserEntities(i))
                        UserEntities.RemoveAt(i)
                    End If

                Case 60011

                    ' Outside 3D the group's children are dropped, but the group itself stays in
                    ' UserEntities.
                    If SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        CType(UserEntities(i), SYMENIA.SYMENIAEntities.GroupingEntity).Collection.Clear()
                    End If
                Case Else
                    If UserEntities(i).Name = SETTINGS AndAlso TypeOf UserEntities(i) Is SYMENIA.SYMENIAEntities.GroupingEntity Then
                        'if settings is a group then only keep the axis group (in case someone saved with volumetric strain before it was deprecated entity)
                        With CType(UserEntities(i), SYMENIA.SYMENIAEntities.GroupingEntity)
                            ' A SETTINGS grouping entity is removed whole unless its first child
                            ' is the axis group; its other children are not looked at.
                            If AxisGroupKey <> .Collection.Item(0).Key Then
                                UserEntities.RemoveAt(i)
                            End If
                        End With
                    End If
            End Select

        Next


        'legacy files have no toe gap width: halve the gap width and use it for the toe as well
        For Each sp In UserEntities.GetEntitiesRecursive(Of SYMENIA.SYMENIAEntities.SlipPlane)
            ' A NaN toe width marks a legacy file. The gap width is halved and copied, so GapWidth
            ' 10 gives GapWidth 5 and GapWidthToe 5. Once GapWidthToe holds a number, later
            ' validations leave both widths alone.
            If sp.SearchMethods3d?.EntryExit IsNot Nothing AndAlso sp.SearchMethods3d.EntryExit.GapWidthToe.IsNaN Then
                sp.SearchMethods3d.EntryExit.GapWidth /= 2
                sp.SearchMethods3d.EntryExit.GapWidthToe = sp.SearchMethods3d.EntryExit.GapWidth
            End If
            ' The 2D search methods are upgraded the same way, independently of the 3D ones.
            If sp.SearchMethods?.EntryExit IsNot Nothing AndAlso sp.SearchMethods.EntryExit.GapWidthToe.IsNaN Then
                sp.SearchMethods.EntryExit.GapWidth /= 2
                sp.SearchMethods.EntryExit.GapWidthToe = sp.SearchMethods.EntryExit.GapWidth
            End If
        Next

    End Sub

#End Region

#Region "RUNTIMES"

    Private Sub SYMENIAValidate_RunTime()
        'make sure to check if running 2D model right now
        If CurrentSolver <> GlobalSettings.SOLVER.FlexPDE AndAlso Not HasEvneRa Then 'ZERO% chance we came from an EvneRa3D model 
            ' Cleared only when FlexPDE is not the current solver and the model has no EvneRa.
            FlexPDETotalRunTime = -1
            FlexPDEDateExecuted = Nothing
        End If

        ' GP and FEHM times are cleared whenever they are not the current solver, including when
        ' the current solver is None.
        If CurrentSolver <> GlobalSettings.SOLVER.GP Then
            GPTotalRunTime = -1
            GPDateExecuted = Nothing
        End If

        If CurrentSolver <> GlobalSettings.SOLVER.FEHM Then
            FEHMTotalRunTime = -1
            FEHMDateExecuted = Nothing
        End If


        ' Only the run time is reset here; no EvneRa date is touched.
        If Not HasEvneRa Then EvneRaTotalRunTime = -1


    End Sub

#End Region

#Region "UPGRADE TENSION CRACK"

    Private Sub SYMENIAValidate_UpgradeTensionCrack()
        If slpSlope3D Is Nothing Then Return

        ' BY_X becomes a BY_Location polyline: a vertical line at Tension_Crack_X spanning the
        ' bounding box in Y, e.g. X 25 with Y from 0 to 100 gives (25, 0)-(25, 100). The crack is
        ' switched on as well. The new option keeps later validations from converting it again.
        If slpSlope3D.Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.BY_X Then
            slpSlope3D.blnTensionCrack = True
            slpSlope3D.Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.BY_Location

            Dim bb = PhysicalBoundingBox()
            Dim polyList As New List(Of Vec2)
            polyList.Add(New Vec2(slpSlope3D.Tension_Crack.Tension_Crack_X, bb.MinY))
            polyList.Add(New Vec2(slpSlope3D.Tension_Crack.Tension_Crack_X, bb.MaxY))
            slpSlope3D.Tension_Crack.tensionCrackPolyline = New Polyline2(polyList)

        ElseIf slpSlope3D.Tension_Crack.TensionOption <> Constant.TENSION_CRACK_TYPE_3D.BY_Location AndAlso
                slpSlope3D.Tension_Crack.TensionOption <> Constant.TENSION_CRACK_TYPE_3D.BY_Surface AndAlso
                slpSlope3D.Tension_Crack.TensionOption <> Constant.TENSION_CRACK_TYPE_3D.NONE Then
            ' Any option other than BY_Location, BY_Surface or NONE is reset to NONE with the
            ' crack switched off.
            slpSlope3D.Tension_Crack.TensionOption = Constant.TENSION_CRACK_TYPE_3D.NONE
            slpSlope3D.blnTensionCrack = False
        End If
    End Sub
#End Region
#Region "Loadings"
    ''' <summary>
    ''' v10 Beta lineloads and pressure loads did not have loadID fields, but v10 lineloads can be either ponded water or point loads
    ''' (aka function of Method and plotted together in the loadings task). 
    ''' 
    ''' If loadID = 0 on the PondedWaterLoadList or DistributedLoadList give a unique ID.
    ''' 
    ''' To distinguish between the two lists they do not share a loadID space because 
    ''' for the case of loading the DistributedLoadList into the 3D model first ie EvneRa2D.DistributedLoadList , the 
    ''' array index is loadID for that list.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SYMENIAValidate_Loadings()
        'EvneRa
        If slpSlope2D IsNot Nothing AndAlso slpSlope2D.LineLoadList IsNot Nothing Then
            For Each c In slpSlope2D.LineLoadList
                ' Only loads still at 0 get a new ID, so saved IDs keep their value and a second
                ' validation changes nothing.
                If c.loadID = 0 Then c.loadID = GetUniqueIndexID
                ' A font key of 0 is replaced by the fixed key 398. The 2D lists keep their
                ' show-label flag as saved.
                If c.LabelFontKey = 0 Then c.LabelFontKey = 398

            Next
        End If

        'EvneRa
        If slpSlope2D IsNot Nothing AndAlso slpSlope2D.DistributedLoadList IsNot Nothing Then
            For Each c In slpSlope2D.DistributedLoadList
                If c.loadID = 0 Then c.loadID = GetUniqueIndexID
                If c.LabelFontKey = 0 Then c.LabelFontKey = 398

            Next
        End If

        'SVHeat, SVSolid
        If GlobalModelSettings.SolidModelSettings IsNot Nothing AndAlso GlobalModelSettings.SolidModelSettings.PondedWaterLoadList IsNot Nothing Then
            For Each c In GlobalModelSettings.SolidModelSettings.PondedWaterLoadList
                If c.loadID = 0 Then c.loadID = GetUniqueIndexID
                If c.LabelFontKey = 0 Then c.LabelFontKey = 398
            Next
        End If

        'SVHeat, SVSolid
        If GlobalModelSettings.SolidModelSettings IsNot Nothing AndAlso GlobalModelSettings.SolidModelSettings.DistributedLoadList IsNot Nothing Then
            For Each c In GlobalModelSettings.SolidModelSettings.DistributedLoadList
                If c.loadID = 0 Then c.loadID = GetUniqueIndexID
                If c.LabelFontKey = 0 Then c.LabelFontKey = 398
            Next
        End If

        'EvneRa3D
        If slpSlope3D IsNot Nothing AndAlso slpSlope3D.PointLoadList IsNot Nothing Then

            For i = 0 To slpSlope3D.PointLoadList.Count - 1
                Dim pL = slpSlope3D.PointLoadList(i)
                If pL.LoadID = 0 Then pL.LoadID = GetUniqueIndexID()
                ' For 3D and solid lists a missing font key also turns the label on. A load that
                ' already has a font key keeps its show flag.
                If pL.labelFontKey = 0 Then
                    pL.labelFontKey = 398
                    pL.blnShowLabel = True
                End If
                ' Stored back at index i so the change reaches the list even when elements are
                ' value-type copies.
                slpSlope3D.PointLoadList(i) = pL
            Next
        End If

        If slpSlope3D IsNot Nothing AndAlso slpSlope3D.DistributedLoadList IsNot Nothing Then
            ' blnSet below is forced True based on the running software's version code, not on the
            ' version the file was saved with.
            For i = 0 To slpSlope3D.DistributedLoadList.Count - 1
                Dim dL = slpSlope3D.DistributedLoadList(i)
                If dL.LoadID = 0 Then dL.LoadID = GetUniqueIndexID()
                If dL.labelFontKey = 0 Then
                    dL.labelFontKey = 398
                    dL.blnShowLabel = True
                End If
                'the pondedwaterloading is set by default when the support type is changed and information valdiation should set it if loaded from a spreadsheet,
                'but we did not set the blnSet flag so legacy distloadlist loadings were showing up as not being part of the model. We can default the set flag
                'to true because this loading was saved for this time (if that was not the intent, the loading would have been deleted and we also delete blnSet=false legacy loadings when we load it into main model)
                If GlobalSettings.GetSoftwareVersionCode(GlobalSettings.SoftwareVersion) < 220000 Then dL.blnSet = True

                slpSlope3D.DistributedLoadList(i) = dL
            Next
        End If

        'SVSolid, SVHeat
        If GlobalModelSettings.SolidModelSettings IsNot Nothing AndAlso GlobalModelSettings.SolidModelSettings.PointLoadList IsNot Nothing Then
            For i = 0 To GlobalModelSettings.SolidModelSettings.PointLoadList.Count - 1
                Dim pL = GlobalModelSettings.SolidModelSettings.PointLoadList(i)
                If pL.LoadID = 0 Then pL.LoadID = GetUniqueIndexID()
                If pL.labelFontKey = 0 Then
                    pL.labelFontKey = 398
                    pL.blnShowLabel = True
                End If
                GlobalModelSettings.SolidModelSettings.PointLoadList(i) = pL
            Next
        End If

        'SVSolid, SVHeat
        If GlobalModelSettings.SolidModelSettings IsNot Nothing AndAlso GlobalModelSettings.SolidModelSettings.DistributedLoad3DList IsNot Nothing Then
            ' Same load-ID, label and blnSet handling as the 3D distributed loads above.
            For i = 0 To GlobalModelSettings.SolidModelSettings.DistributedLoad3DList.Count - 1
                Dim dL = GlobalModelSettings.SolidModelSettings.DistributedLoad3DList(i)
                If dL.LoadID = 0 Then dL.LoadID = GetUniqueIndexID()
                If dL.labelFontKey = 0 Then
                    dL.labelFontKey = 398
                    dL.blnShowLabel = True
                End If
                'the pondedwaterloading is set by default when the support type is changed and information valdiation should set it if loaded from a spreadsheet,
                'but we did not set the blnSet flag so legacy distloadlist loadings were showing up as not being part of the model. We can default the set flag
                'to true because this loading was saved for this time (if that was not the intent, the loading would have been deleted and we also delete blnSet=false legacy loadings when we load it into main model)
                If GlobalSettings.GetSoftwareVersionCode(GlobalSettings.SoftwareVersion) < 220000 Then dL.blnSet = True

                GlobalModelSettings.SolidModelSettings.DistributedLoad3DList(i) = dL
            Next
        End If


    End Sub

#End Region

    Private Sub SYMENIAValidate_Reinforcements()
        Dim minIndex As Integer

        If slpSlope2D IsNot Nothing AndAlso slpSlope2D.SupportList IsNot Nothing AndAlso slpSlope2D.supportPropertyList IsNot Nothing Then

            ' Rebases property IDs so the smallest becomes 0, and shifts each support's PropertyID
            ' by the same amount so every support still points at the same property. For example,
            ' IDs 3, 4, 6 become 0, 1, 3, and a support at 4 becomes 1. After one pass the minimum
            ' is 0, so later passes change nothing.
            minIndex = Integer.MaxValue
            For Each sP In slpSlope2D.supportPropertyList
                If sP.supportPropertyID < minIndex Then minIndex = sP.supportPropertyID
            Next

            For Each sP In slpSlope2D.supportPropertyList
                sP.supportPropertyID -= minIndex
            Next
            ' With no properties the loop above never runs and minIndex stays Integer.MaxValue.
            ' Resetting it here, before the supports are shifted, leaves support IDs unchanged.
            If minIndex = Integer.MaxValue Then minIndex = 0

            If slpSlope2D.SupportList IsNot Nothing Then
                For Each s In slpSlope2D.SupportList
                    s.PropertyID -= minIndex
                Next
            End If
        End If

        If slpSlope3D IsNot Nothing AndAlso slpSlope3D.SupportList IsNot Nothing AndAlso slpSlope3D.SupportPropertyList IsNot Nothing Then

            ' Same rebasing for the 3D property and support lists.
            minIndex = Integer.MaxValue
            For Each sP In slpSlope3D.SupportPropertyList
                If sP.supportPropertyID < minIndex Then minIndex = sP.supportPropertyID
            Next

            For Each sP In slpSlope3D.SupportPropertyList
                sP.supportPropertyID -= minIndex
            Next
            If minIndex = Integer.MaxValue Then minIndex = 0

            If slpSlope3D.SupportList IsNot Nothing Then
                For Each s In slpSlope3D.SupportList
                    s.PropertyID -= minIndex
                Next
            End If
        End If

        'this is part of our EVNERA->SVSOLID conversions process. We are starting with a geo model with a pore pressure solution and converting 
        ' over to svsolid. The soilnails at these point in time do not have the new BoltPropety index values set. If there is an index mismatch between
        'the new boltPropertyList and the legacy boltGeomList we want to revert to legacy mode to look at the linear interpolated PropertyID field.
        'Since the spreadsheet then sees NaN values in the boltPropertyID fields it will set blnLegacyModeUsed=true and show the legacy values on the form.
        '
        'The file code must set the BoltPropety index values before it closes . If not-> SetBoltPropertyIDs -> InterpolateIfLegacyMode() -> NaN values pass on, 
        'the spreadsheet load -> SVModel validation -> CheckForLegacySoilnailPropertyTypes => SetBoltPropertyTypes -> InterpolateIfLegacyMode() -> NaN values pass on.
        '
        'If this set properties method is called we also DON'T want to reindex anything. This will leave us NaN in the popup properties and an index out of bounds error
        'in the 2D if they decide to switch to the model without opening the spreadsheet (The 3D will not be saved yet because the fix has to be done in the load pipeline 
        'for that activity.
        If GlobalModelSettings IsNot Nothing AndAlso GlobalModelSettings.SolidModelSettings IsNot Nothing AndAlso GlobalModelSettings.SolidModelSettings.boltPropertyList IsNot Nothing Then
            ' Bolt property IDs are rebased the same way, and bolt geometry PropertyID is shifted
            ' by the same minimum.
            minIndex = Integer.MaxValue
            For Each sP In GlobalModelSettings.SolidModelSettings.boltPropertyList
                If sP.ID < minIndex Then minIndex = sP.ID
            Next

            For Each sP In GlobalModelSettings.SolidModelSettings.boltPropertyList
                sP.ID -= minIndex
            Next
            ' Both bolt geometries are shifted after this reset, so with no bolt properties they
            ' are left unchanged.
            If minIndex = Integer.MaxValue Then minIndex = 0
            If GlobalModelSettings.SolidModelSettings.boltGeomList IsNot Nothing Then
                For Each sP In GlobalModelSettings.SolidModelSettings.boltGeomList
                    sP.PropertyID -= minIndex
                Next
            End If

            If GlobalModelSettings.SolidModelSettings.boltGeom3DList IsNot Nothing Then
                For Each sP In GlobalModelSettings.SolidModelSettings.boltGeom3DList
                    sP.PropertyID -= minIndex
                Next
            End If

        End If

    End Sub


End Class
End Namespace
