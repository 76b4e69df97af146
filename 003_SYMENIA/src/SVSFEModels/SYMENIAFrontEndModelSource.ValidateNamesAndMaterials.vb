' Prepares model data for use by renaming point boundary names, moving legacy surface Y/Z values
' into scatter data, and assigning material palette colors. SYMENIAValidate_BoundaryNames
' validates the mesh settings, empties _boundaryNamesInUse and passes each region polygon vertex,
' circle point0 and internal boundary line vertex to ReserveBoundaryName. That method keeps a
' point's name or swaps in one from GetUniqueBoundaryName. SYMENIAValidate_ScatterData copies
' legacy surface values into the scatter entry with the same key, then drops them.
' SYMENIAValidate_Materials gives uncolored soils a palette index before their colors are checked.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials

Namespace SVSFEModels

    Partial Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As ArrayList
        ' <XmlArray("Surfaces")>
        ' <XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As List(Of OneSurface)
        ' <XmlArray("Soils")>
        ' <XmlArrayItem("Soil", GetType(SYMENIA.SVSFEModels.Materials.OneSoil))>
        ' Public SoilInfoList As List(Of SYMENIA.SVSFEModels.Materials.OneSoil)

#Region "PLX Format Model Files"

        ''' <summary>
        ''' Validates the mesh settings and reserves the boundary names
        '''   of all region points and internal boundary lines
        ''' </summary>
        Private Sub SYMENIAValidate_BoundaryNames()

            ' Mesh settings are validated only when both objects exist; ReserveBoundaryName makes
            ' the same check and returns without changes otherwise.
            If GlobalModelSettings IsNot Nothing AndAlso GlobalModelSettings.FlexPDEMeshSettings IsNot Nothing Then
                GlobalModelSettings.FlexPDEMeshSettings.Validate()
            End If

            Dim tempFeatureList As ArrayList

            '1. ------------------------------------------------------------------------------
            'Validate Region Boundaries
            _boundaryNamesInUse.Clear()
            ' The name set is emptied just before this loop, so names are claimed in traversal
            ' order: each region's polygon vertices, then its circle points, and internal boundary
            ' lines last. The first point to hold a name keeps it, and a later clashing point is
            ' renamed.
            For regionindex As Integer = 0 To RegionInfoList.Count - 1
                Dim aRegion As OneRegion = RegionInfoList(regionindex)
                For i As Integer = 0 To aRegion.PolygonList.Count - 1
                    Dim pPolygon As OneRegionPolygon = aRegion.PolygonList(i)
                    For iv = 0 To pPolygon.nVertex - 1
                        ReserveBoundaryName(pPolygon.pVertex(iv))
                    Next
                Next
                For i As Integer = 0 To aRegion.CircleList.Count - 1
                    Dim oneCircle As OneRegionCircle = aRegion.CircleList(i)
                    ReserveBoundaryName(oneCircle.point0)
                Next
            Next regionindex

            'Get all Internal Boundaries
            tempFeatureList = GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)
            ' Internal boundary line vertices are reserved after every region point, so they lose
            ' any name clash with a region point.
            For i As Integer = 0 To tempFeatureList.Count - 1
                Dim aFeature As OneFeature = tempFeatureList(i)
                For iv = 0 To aFeature.Polyline.nVertex - 1
                    ReserveBoundaryName(aFeature.Polyline.pVertex(iv))
                Next
            Next


        End Sub

        ''' <summary>
        ''' Reserve the Model wide unique hard coded boundary names
        '''   of the point settings in GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings
        ''' </summary>
        ''' <remarks>
        ''' Related to method GetUniqueBoundaryName()
        ''' </remarks>
        Private Sub ReserveBoundaryName(ByVal aPoint As OneRegionPoint)

            ' Without mesh settings there is no per-point store to read or write, so the point is
            ' left untouched.
            If GlobalModelSettings Is Nothing OrElse GlobalModelSettings.FlexPDEMeshSettings Is Nothing Then
                Exit Sub
            End If

            If aPoint.IsBoundaryNameRequired(Me) Then

                Dim bname As String = GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName
                Dim existingBName As Boolean = False
                Dim iFS As Integer = -1
                Dim iVT As Integer = -1

                ' The boundary conditions of each of the four simulation types are searched. The
                ' loop stops at the first type where a related point already carries the same
                ' name.
                For Each smodel In {
                                    GlobalSettings.SYMENIA_SOFTWARE.SVFLUX,
                                    GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX,
                                    GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                    GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW}


                    If BCs(smodel) IsNot Nothing Then
                        Dim BCKeysToBoundaryName = FindRelatedBoundarySegments(BCs(smodel), aPoint.Key, iFS, iVT)
                        ' A count above one means the segments link this point to at least one
                        ' other point key.
                        If BCKeysToBoundaryName.Count > 1 Then
                            For Each iKey In BCKeysToBoundaryName
                                If iKey <> aPoint.Key Then
                                    ' Related points sharing one name is accepted. Setting
                                    ' existingBName keeps the name without inserting it again.
                                    If GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(iKey).BoundaryName = bname Then
                                        existingBName = True
                                        Exit For
                                    End If
                                End If
                            Next
                        End If
                    End If

                    If existingBName Then
                        Exit For
                    End If

                Next

                ' A region name or a name found by Check_FSNamePresent forces a rename even when
                ' related points share the name. Because OrElse short-circuits, InsertBoundaryName
                ' runs only when neither clash exists and the name is not shared. Example: a
                ' second unrelated point named like an earlier one makes InsertBoundaryName return
                ' False, and it is renamed.
                If RegionFromName(bname) IsNot Nothing OrElse
                    GeneralCode.Check_FSNamePresent(Me, bname) OrElse
                    (Not existingBName AndAlso Not InsertBoundaryName(bname)) Then
                    'Reset BName
                    GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName = GetUniqueBoundaryName()
                Else
                    'Reserved unique boundary name okay to keep
                End If
            Else
                ' Points that need no boundary name are set to an empty name so an old name cannot
                ' stay reserved or exported.
                GlobalModelSettings.FlexPDEMeshSettings.AllPointSettings.ItemByKey(aPoint.Key).BoundaryName = ""
            End If


        End Sub

        ''' <summary>
        ''' Validating the parameters for the scattered data points
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SYMENIAValidate_ScatterData()
            Dim i As Integer

            ' The scatter data is validated before legacy values are copied into it.
            Call SourceData.Validate()

            For i = 0 To SurfaceInfoList.Count - 1
                Dim aSurface As OneSurface = SurfaceInfoList(i)
                If IsNothing(aSurface.LegacySY) = False Then
                    If aSurface.LegacySY.Count > 0 Then
                        'we need to transfer the SY list vector0D.Y to the scattered point of Scatter3.y
                        For iscatter = 0 To SourceData.AllScatterData.Count - 1
                            ' Surfaces are matched to scatter entries by surface ID. Values are
                            ' copied index by index, so Scatter3 and LegacySZ must hold at least
                            ' as many items as LegacySY.
                            If (SourceData.AllScatterData(iscatter).Key = aSurface.SurfaceID) Then
                                'found it
                                For iy = 0 To aSurface.LegacySY.Count - 1
                                    SourceData.AllScatterData.Item(iscatter).Scatter3(iy).Y = aSurface.LegacySY(iy)
                                    SourceData.AllScatterData.Item(iscatter).Scatter3(iy).Z = aSurface.LegacySZ(iy)
                                Next
                                ' Clearing the legacy lists makes the transfer run once, because
                                ' the IsNothing check skips the surface afterwards.
                                aSurface.LegacySY = Nothing
                                aSurface.LegacySZ = Nothing
                            End If
                        Next
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Assigning and validating the valid color code to a model material.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SYMENIAValidate_Materials(ByVal viewTemplate As SYMENIA.View.LanroRenTemplate)


            ' The report view template stored under key 399 supplies the material palette key.
            ' Whether that palette exists is checked once for all materials.
            Dim tmpviewtemplate As SYMENIA.View.ReportViewTemplate = viewTemplate.AllReportViewTemplates.ItemByKey(399)
            Dim matpaletteexists As Boolean = viewTemplate.AllColorPaletteViewTemplates.ExistsByKey(tmpviewtemplate.MaterialPaletteKey)


            For imat = 0 To SoilInfoList.Count - 1
                Dim v_Material As SVSFEModels.Materials.OneSoil = SoilInfoList(imat)
                SYMENIAValidate_Materials_One(v_Material)

                ' An alpha of zero counts as no color assigned. The index cycles through the
                ' palette; with 10 colors, material 12 gets index 2. If the palette is missing,
                ' the index is left unchanged.
                If v_Material.PaletteColor.A = 0 Then
                    If matpaletteexists = True Then
                        v_Material.PaletteIndex = imat Mod viewTemplate.AllColorPaletteViewTemplates.ItemByKey(tmpviewtemplate.MaterialPaletteKey).NumColors
                    End If
                End If
                ' Colors are checked for every material, after any new palette index has been set.
                SYMENIAValidate_MaterialColors_One(v_Material, viewTemplate)
            Next
        End Sub

#End Region

    End Class

End Namespace
