' Repairs and normalises a model's data, mostly by fixing settings and converting imported items
' into current objects, and answers bounding-box queries about the model. Most steps use state
' shared through the class: GlobalModelSettings, the temporary feature list, the ArtWorks
' collections and UserEntities. The art steps move items out of ArtWorks into UserEntities, and
' three of the art steps empty their temporary lists, so running them again does nothing.
' SYMENIAValidate_ArtLayer and SYMENIAValidate_SimpleCallouts only see entities that are already
' in UserEntities, so art added by the other steps is covered only if those steps have run first.
' The bounding-box members are all built on GetModelGeometricBoundingBox, except
' PhysicalBoundingBox, which gathers its extent directly from regions, surfaces and surface
' entities.
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports SYMENIA.SVSFEModels.GlobalSettings
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.CalroTec.Extensions

Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

#Region "model data list and items"

#Region "model configuration list and items"
#End Region

#Region "Region list and one Region item"

#End Region

#Region "Surface List and One Surface Item"

#End Region

#Region "Feature list and one feature item"
    'This list stays in the Model until IC or BoundaryLine pre-Validation will be done.


#End Region

#Region "Postprocessor list and Zone Boundary item"
#End Region

#End Region


#Region "FluxMapper / Converter functionality"
#Region "Art Sources"

#End Region
#End Region

    ''' <summary>
    ''' Resets the custom bounding-colour flags on every discrete-point set, then computes grid
    ''' values only when none exist, so data that has already been computed is not rebuilt. Mesh
    ''' building for the slope runs only when HasEvneRa and the slope analysis settings are present.
    ''' The initial-condition loop at the end runs in every case.
    ''' </summary>
    Private Sub SYMENIAValidate_DiscretePoints()
        If HasEvneRa() AndAlso GlobalModelSettings IsNot Nothing AndAlso GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing Then
            Dim blnHasMeshValues As Boolean = False
            ' In 2D, the mesh counts as built when MeshPointValues holds at least one entry.
            ' Otherwise the mesh is generated first and the grid values are calculated afterwards.
            If Not SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Me.slpSlope2D IsNot Nothing AndAlso Me.slpSlope2D.DiscretePoints IsNot Nothing Then
                'Build the mesh if it has not been
                With Me.slpSlope2D.DiscretePoints
                    .CustomMinBoundingColor = False
                    .CustomMaxBoundingColor = False
                    ' Build the mesh
                    If .nVertex > 0 Then
                        If .MeshPointValues IsNot Nothing AndAlso .MeshPointValues.Count > 0 Then
                            blnHasMeshValues = True
                        End If

                        If blnHasMeshValues = False Then
                            .GenerateDiscretePointMesh(Me)
                            .CalculateGridPointValue(Me, False, 0, False)
                        End If

                    End If
                End With
            End If

            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                'look for bug #3181
                If Me.slpSlope3D IsNot Nothing AndAlso Me.slpSlope3D.DiscretePoints IsNot Nothing Then

                    ' Build the mesh
                    With Me.slpSlope3D.DiscretePoints
                        .CustomMinBoundingColor = False
                        .CustomMaxBoundingColor = False
                        If .nVertex > 0 Then
                            ' ReDim Preserve with upper bound nVertex gives nVertex + 1 slots and
                            ' keeps the old values. For example, nVertex = 5 with a pUw of length
                            ' 3 yields length 6. An array that is already long enough is left
                            ' alone.
                            If .pUw Is Nothing OrElse .pUw.Length < .nVertex Then
                                ReDim Preserve .pUw(.nVertex)
                            End If

                            ' Exit For only leaves the innermost loop, so the flag is tested again
                            ' at each outer level to stop the whole scan at the first nonzero
                            ' value. A grid that is all zeros, or has an empty dimension, leaves
                            ' the flag False and triggers the calculation.
                            For ii As Integer = 0 To .gridPointValues_3D.GetLength(0) - 1
                                For jj As Integer = 0 To .gridPointValues_3D.GetLength(1) - 1
                                    For kk As Integer = 0 To .gridPointValues_3D.GetLength(2) - 1
                                        If .gridPointValues_3D(ii, jj, kk) <> 0 Then
                                            blnHasMeshValues = True
                                            Exit For
                                        End If
                                    Next
                                    If (blnHasMeshValues) Then
                                        Exit For
                                    End If
                                Next

                                If (blnHasMeshValues) Then
                                    Exit For
                                End If
                            Next

                            If blnHasMeshValues = False Then
                                .CalculateGridPointValue(Me, False, 0, False)
                            End If
                        End If

                    End With

                End If

            End If

        End If
        'Look for bug #3210
        Dim ic As SYMENIAInitialConditions.INITIAL_CONDITIONS = Nothing
        ' Every initial condition's discrete points get the same colour reset. In 3D they also get
        ' the same pUw growth as the slope case, so each vertex has a value slot.
        For index As Integer = Me.InitialConditionSettings.InitialConditionList.Count - 1 To 0 Step -1
            ic = Me.InitialConditionSettings.InitialConditionList(index)
            If ic.DiscretePoints IsNot Nothing Then
                ic.DiscretePoints.CustomMinBoundingColor = False
                ic.DiscretePoints.CustomMaxBoundingColor = False
                'Look for bug #3181
                'For 3D mesh, we need to allocate space for vertex value
                If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If ic.DiscretePoints.nVertex > 0 AndAlso (ic.DiscretePoints.pUw Is Nothing OrElse ic.DiscretePoints.pUw.Length < ic.DiscretePoints.nVertex) Then
                        ReDim Preserve ic.DiscretePoints.pUw(ic.DiscretePoints.nVertex)
                    End If
                End If
            End If
        Next index
    End Sub

    Private Sub SYMENIAValidate_SVHEATReviewBoundaryFormulation()
        ' Only SQUARED well and tunnel formulations are changed, and they become LINEAR. Any other
        ' formulation is kept, and nothing happens without heat settings.
        If HasSVHeat() AndAlso Not IsNothing(GlobalModelSettings.HeatModelSettings) Then
            If GlobalModelSettings.HeatModelSettings.TunnelFormulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED Then
                GlobalModelSettings.HeatModelSettings.TunnelFormulationType = GeneralDEF.BC_WELL_TUNNEL.LINEAR
            End If

            If GlobalModelSettings.HeatModelSettings.WellFormulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED Then
                GlobalModelSettings.HeatModelSettings.WellFormulationType = GeneralDEF.BC_WELL_TUNNEL.LINEAR
            End If
        End If
    End Sub
    Private Sub SYMENIAValidate_Scaling()
        ' The x, y and z scaling flags are all turned off whenever global settings exist, whatever
        ' their earlier values.
        If Not IsNothing(GlobalModelSettings) Then
            GlobalModelSettings.ModelSettings.is_x_scaling = False
            GlobalModelSettings.ModelSettings.is_y_scaling = False
            GlobalModelSettings.ModelSettings.is_z_scaling = False
        End If
    End Sub
    Private Sub SYMENIAValidateGlobalBIG()
        VariablesStageable.Correct_BIG(Me)
    End Sub

    ''' <summary>
    ''' Sorts each temporary feature by what it carries. A feature with boundary conditions goes to
    ''' FeatureInfoList, and one with non-default node spacing goes to MeshLineList. A feature with
    ''' both goes to both lists. A feature with neither becomes a crease line in 3D or a mesh line
    ''' otherwise. Target lists are created on first use, and no duplicate check is made.
    ''' </summary>
    Private Sub SYMENIAValidateFeatureInfoList()
        If Not IsNothing(TempFeatureInfoList) AndAlso TempFeatureInfoList.Count > 0 Then
            Dim tmpOneFeature As OneFeature = Nothing
            For i As Integer = 0 To TempFeatureInfoList.Count - 1
                tmpOneFeature = TempFeatureInfoList(i)
                Dim HasBC As Boolean = BCAppliedToFeature(tmpOneFeature)
                Dim HasMesh As Boolean = MeshAppliedToFeature(tmpOneFeature)

                If HasBC Then
                    If IsNothing(FeatureInfoList) Then
                        FeatureInfoList = New ArrayList
                    End If
                    FeatureInfoList.Add(tmpOneFeature)
                End If
                If HasMesh Then
                    If IsNothing(MeshLineList) Then
                        MeshLineList = New ArrayList
                    End If
                    MeshLineList.Add(tmpOneFeature)
                End If

                If Not HasBC AndAlso Not HasMesh Then
                    If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If IsNothing(CreaseLineList) Then
                            CreaseLineList = New ArrayList
                        End If
                        CreaseLineList.Add(tmpOneFeature)
                    Else
                        If IsNothing(MeshLineList) Then
                            MeshLineList = New ArrayList
                        End If
                        MeshLineList.Add(tmpOneFeature)
                    End If
                End If
            Next
            ' Dropping the temporary list makes the sort happen only once, because a later call
            ' finds Nothing and skips the work.
            TempFeatureInfoList = Nothing
        End If
    End Sub
    Private Sub SYMENIAValidate_FEHM()
        ' Icnl follows the coordinate system: 0 for 3D, 4 for axisymmetric, and 1 for every other
        ' system type. It is only set when FEHM is the current solver.
        If CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'coordinate system
                GlobalModelSettings.FEHMSettings.FehmCtrl.Icnl = 0
            ElseIf Me.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                GlobalModelSettings.FEHMSettings.FehmCtrl.Icnl = 4
            Else
                GlobalModelSettings.FEHMSettings.FehmCtrl.Icnl = 1
            End If
        End If
    End Sub
    'Look for bug #3291
    'time data validation for steady state problem
    Private Sub SYMENIAValidate_SVCore()
        ' Applies to the GP solver only. Problems other than type 10 always get StagedMinTimeStep
        ' on. A steady type-10 problem has every stage clamped to a unit time window.
        If CurrentSolver() = GlobalSettings.SOLVER.GP Then
            If Me.Get_nProb <> 10 Then
                GlobalModelSettings.GPSolverSettings.StagedMinTimeStep = True
            End If
            If Me.Get_nProb = 10 AndAlso Not Me.TransientProblem AndAlso Not GlobalModelSettings.StageInfoList Is Nothing Then
                'set the time increment for steady state core problem
                Dim tmpStage As GeneralDEF.MODEL_STAGE_SETTINGs = Nothing
                For i As Integer = 0 To GlobalModelSettings.StageInfoList.Count - 1
                    tmpStage = GlobalModelSettings.StageInfoList.Item(i)
                    ' Values above 1 are cut down, but timeMax is forced to exactly 1 in both
                    ' directions. For example, Duration 5, timeMin 2, timeIncr 0.5 and timeMax 0.2
                    ' become 1, 1.0E-14, 0.5 and 1.
                    If tmpStage.Duration > 1 Then
                        tmpStage.Duration = 1
                    End If
                    If tmpStage.timeMin > 1 Then
                        tmpStage.timeMin = 1.0E-14
                    End If
                    If tmpStage.timeIncr > 1 Then
                        tmpStage.timeIncr = 1
                    End If
                    If tmpStage.timeMax <> 1 Then
                        tmpStage.timeMax = 1
                    End If
                Next
            End If
        End If
    End Sub
    'Look for bug #3191
    'set the default value if the stage is newly imported
    Private Sub SYMENIAValidate_StageSettings()
        If CurrentSolver() = GlobalSettings.SOLVER.GP Then
            Dim cnt As Integer = 0
            ' Nothing is done for a GP model that has no stages.
            If (Not GlobalModelSettings.StageInfoList Is Nothing AndAlso GlobalModelSettings.StageInfoList.Count > 0) Then
                ' Stages whose time increments were never set get the default convergence
                ' settings, and advanced time convergence is switched on.
                If GlobalModelSettings.GPSolverSettings.TimeIncrementsSet = False Then
                    GeneralCode.SetDefaultTimeConvergenceSettings(Me)
                    GlobalModelSettings.GPSolverSettings.AdvancedTimeConvergence = True
                End If
                If Me.TransientProblem Then
                    'Look for bug #3315
                    'Steady state stage is no longer supported for transient problem
                    Dim tmpStage As GeneralDEF.MODEL_STAGE_SETTINGs = Nothing
                    ' Each steady stage in a transient model is turned transient with default
                    ' increments and counted. The message is shown once, and only if at least one
                    ' stage changed.
                    For i As Integer = 0 To GlobalModelSettings.StageInfoList.Count - 1
                        tmpStage = GlobalModelSettings.StageInfoList.Item(i)
                        ' GP transient problem
                        If tmpStage.bSteady Then
                            tmpStage.bSteady = False
                            tmpStage.SetDefaultTimeIncrements(Me)
                            cnt = cnt + 1
                        End If
                    Next

                    If (cnt > 0) Then
                        MessageBox.Show("This transient model was found to contain Steady State Stages. This feature is no longer supported. Any Steady State Stages have been set to Transient with default time convergence settings.")
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts each imported CAD art line into an ArtArrow if either arrow flag is set, and into a
    ''' plain ArtLine otherwise. The old key and line key are kept.
    ''' </summary>
    Private Sub SYMENIAValidate_ArtLines()

        If Me.ArtWorks Is Nothing OrElse Me.ArtWorks.TempArtLines Is Nothing Then Return

        For index As Integer = 0 To Me.ArtWorks.TempArtLines.Count - 1
            Dim tmpArtLine As SYMENIA.SYMENIAArtWork.CADArtLine = Me.ArtWorks.TempArtLines(index)
            Dim pt0 As New SVCommon.Geometry.Vector3d(tmpArtLine.Point0.X, tmpArtLine.Point0.Y, 0.0#)
            Dim pt1 As New SVCommon.Geometry.Vector3d(tmpArtLine.Point1.X, tmpArtLine.Point1.Y, 0.0#)
            ' Arrow points are built with Z = 0, while plain lines take Point0/Point1 through
            ' ToVector3d.
            If tmpArtLine.ShowArrowStart = True Or tmpArtLine.ShowArrowEnd = True Then
                Dim startpt As SVCommon.Geometry.Vector3d
                Dim endpt As SVCommon.Geometry.Vector3d

                ' When both flags are set, ShowArrowEnd wins and the order is kept. When only
                ' ShowArrowStart is set, the points are swapped, so the arrow runs from Point1 to
                ' Point0.
                If (tmpArtLine.ShowArrowEnd = True) Then
                    startpt = pt0
                    endpt = pt1
                Else
                    startpt = pt1
                    endpt = pt0
                End If

                ' Arrow names carry no index, so several imported arrows share the name "Art
                ' Arrow-Imported". Lines get their list index appended.
                Dim tmpNewArtArrow As New SYMENIA.SYMENIAEntities.ArtArrow(tmpArtLine.Key, "Art Arrow" & "-Imported", -1) With {.XMLStartPoint = startpt, .XMLEndPoint = endpt}
                tmpNewArtArrow.LineKey = tmpArtLine.LineKey
                tmpNewArtArrow.ArrowHeadTemplate = tmpArtLine.ArrowHeadKey
                tmpNewArtArrow.Visible = True
                Me.UserEntities.Add(tmpNewArtArrow)
            Else
                Dim NewArtline As New SYMENIA.SYMENIAEntities.ArtLine(tmpArtLine.Key, "Art Line" & "-Imported" & index, -1) With {.XMLStartPoint = tmpArtLine.Point0.ToVector3d, .XMLEndPoint = tmpArtLine.Point1.ToVector3d}
                NewArtline.LineKey = tmpArtLine.LineKey
                NewArtline.Visible = True
                Me.UserEntities.Add(NewArtline)
            End If
        Next

        ' Clearing the temporary list means a second call returns at once, so no duplicates are
        ' created.
        Me.ArtWorks.TempArtLines = Nothing

    End Sub

    Private Sub SYMENIAValidate_ArtTexts()
        If Me.ArtWorks Is Nothing OrElse Me.ArtWorks.ArtTexts Is Nothing OrElse Me.ArtWorks.ArtTexts.Count = 0 Then Return
        ' Collects the label IDs of all flux sections. Art texts whose key matches one of them are
        ' flux-section labels and stay in ArtTexts.
        Dim fluxlabelID As New List(Of Integer)
        'Get the fluxsectionID
        For index1 As Integer = 0 To Me.OutputSettings.FluxSectionList.Count - 1
            Dim tmpFluxSection As OneFluxSection = Me.OutputSettings.FluxSectionList(index1)
            fluxlabelID.Add(tmpFluxSection.FluxSectionLabelID)
        Next
        ' Bug #3225 Moving entire text to UserEntities removes the text positions frrom the artworks lists.

        For index As Integer = Me.ArtWorks.ArtTexts.Count - 1 To 0 Step -1
            Dim tmpArtText As SYMENIAArtWork.CADArtText = Me.ArtWorks.ArtTexts(index)
            Dim blnIsAFluxSectionLabelId As Boolean = False
            'Check the fluxsection ID
            If fluxlabelID.Contains(tmpArtText.Key) Then blnIsAFluxSectionLabelId = True
            If blnIsAFluxSectionLabelId = False Then

                ' Each converted text is black, anchored at its left-bottom corner, and keeps its
                ' caption, key, position and font template.
                Dim NewTextObj As New SYMENIA.SYMENIAEntities.TextObject(tmpArtText.Key, "ArtText" & "-Imported" & index, -1, tmpArtText.Caption, Drawing.Color.Black) With {.XMLPosition = tmpArtText.Point}
                NewTextObj.FontTemplate = tmpArtText.FontKey
                NewTextObj.AnchorX = SYMENIA.SYMENIAEntities.TextObject.AnchorLocationX.Left
                NewTextObj.AnchorY = SYMENIA.SYMENIAEntities.TextObject.AnchorLocationY.Bottom
                NewTextObj.Visible = True
                Me.UserEntities.Add(NewTextObj)
                Me.ArtWorks.ArtTexts.RemoveAt(index)
            End If
        Next
    End Sub

    Private Sub SYMENIAValidate_ArtDots()

        ' Bug #3225 Moving entire text to UserEntities removes the text positions frrom the artworks lists.
        If Me.ArtWorks Is Nothing OrElse Me.ArtWorks.ArtDots Is Nothing OrElse Me.ArtWorks.ArtDots.Count = 0 Then Return

        ' Every art dot is moved into UserEntities and removed from ArtDots. The backwards walk
        ' keeps the indices valid during removal.
        For index As Integer = Me.ArtWorks.ArtDots.Count - 1 To 0 Step -1
            Dim tmpArtDot As SYMENIAArtWork.CADArtDot = Me.ArtWorks.ArtDots(index)

            Dim NewArtDot As New SYMENIA.SYMENIAEntities.ArtDot(tmpArtDot.Key, "ArtDot" & "-Imported_" & index, -1) With {.XMLPosition = tmpArtDot.Point}

            NewArtDot.Visible = True
            Me.UserEntities.Add(NewArtDot)
            Me.ArtWorks.ArtDots.RemoveAt(index)
        Next

    End Sub

    Private Sub SYMENIAValidate_SimpleCallouts()

        ' Deletes simple callouts that have neither LocalPoints nor any XmlLinePoints, since there
        ' are no points left to place them. The loop runs backwards so removals don't skip
        ' entries.
        For Item1 As Integer = Me.UserEntities.Count - 1 To 0 Step -1
            Dim tmpoj = TryCast(Me.UserEntities(Item1), SYMENIAEntities.ArtCalloutSimple)

            If tmpoj IsNot Nothing Then
                If tmpoj.LocalPoints Is Nothing Then
                    If tmpoj.XmlLinePoints Is Nothing OrElse tmpoj.XmlLinePoints.Count = 0 Then
                        Me.UserEntities.RemoveAt(Item1)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forces every art entity onto the ARTWORK layer. A line key of -1, or one found neither in
    ''' the given view template nor in the model's custom template, is replaced by the fallback key
    ''' 143.
    ''' </summary>
    Private Sub SYMENIAValidate_ArtLayer(viewTemplate As View.LanroRenTemplate)

        For Each entity As SYMENIAEntities.EntityBase In Me.UserEntities
            If TypeOf entity Is SYMENIAEntities.ArtEntityBase Then
                Dim tmpArtEntity As SYMENIAEntities.ArtEntityBase = entity
                tmpArtEntity.Layer = SYMENIAEntities.EntityBase.LAYER_TYPE.ARTWORK
                If tmpArtEntity.LineKey = -1 Then
                    tmpArtEntity.LineKey = 143
                End If

                If Not viewTemplate.AllLineViewTemplates.ExistsByKey(tmpArtEntity.LineKey) Then
                    If Me.CustomViewTemplate Is Nothing OrElse Not Me.CustomViewTemplate.AllLineViewTemplates.ExistsByKey(tmpArtEntity.LineKey) Then
                        tmpArtEntity.LineKey = 143
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub SYMENIAValidate_ArtGeometryNodes()
        Dim arr As New List(Of SYMENIAEntities.ArtEntityBase)
        ' Replaces polyline and polygon geometry nodes with ArtPolyline or ArtPolygon objects that
        ' keep the same key, name, points, line key and visibility. Nodes of other data types stay
        ' as they are.
        For index As Integer = Me.UserEntities.Count - 1 To 0 Step -1
            Dim tmpArtEntity As SYMENIAEntities.EntityBase = Me.UserEntities(index)

            If TypeOf tmpArtEntity Is SYMENIAEntities.GeometryNode Then
                Dim tmpGeoNode As SYMENIAEntities.GeometryNode = tmpArtEntity
                If tmpGeoNode.DataType = SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE Then
                    Dim pl As New SYMENIAEntities.ArtPolyline(tmpGeoNode.Key, tmpGeoNode.Name, -1) With {.XMLPoints = tmpGeoNode.Points}
                    pl.LineKey = tmpGeoNode.LineKey
                    pl.Visible = tmpGeoNode.Visible
                    arr.Add(pl)
                    Me.UserEntities.RemoveAt(index)
                ElseIf tmpGeoNode.DataType = SYMENIAEntities.GeometryNode.GEOMETRY_DATA_TYPE.POLYGON Then
                    Dim pg As New SYMENIAEntities.ArtPolygon(tmpGeoNode.Key, tmpGeoNode.Name, -1) With {.XMLPoints = tmpGeoNode.Points}
                    pg.LineKey = tmpGeoNode.LineKey
                    pg.Visible = tmpGeoNode.Visible
                    arr.Add(pg)
                    Me.UserEntities.RemoveAt(index)
                End If
            End If
        Next
        ' New objects are appended only after the backwards loop. This keeps them out of the scan
        ' and puts them at the end of the list, in reverse order of their old positions.
        Me.UserEntities.AddRange(arr)
    End Sub

    Protected Overrides Sub SYMENIAValidate_ArtPreCanvas_SystemArt()
        'go thru arrowhead collection to see if any has an ID of -1.  These will need to be set to real values found in template.xml
        For Each iKey As Integer In Me.EntityKeys(Of SYMENIAEntities.ArtArrow)
            ' Validation runs on every ArtArrow found by key, including arrows just created from
            ' imported art lines.
            DirectCast(Me.EntityFromKey(iKey), SYMENIAEntities.ArtArrow).Validate()
        Next

    End Sub


    ''' <summary>
    ''' Reports True at the first vertex that has a relevant boundary condition for any active
    ''' product, and False if none is found. In 3D every surface zone is checked, and otherwise only
    ''' zone 0. A zone is examined only when Check_SurfaceAndFeatureLimited returns False for it.
    ''' </summary>
    Private Function BCAppliedToFeature(aFeature As OneFeature) As Boolean
        Dim NumZone As Integer
        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            NumZone = SurfaceInfoList.Count
        Else
            NumZone = 1
        End If

        For ii As Integer = 0 To NumZone - 1
            If Not GeneralCode.Check_SurfaceAndFeatureLimited(Me, ii, aFeature, False, True) Then
                With aFeature.Polyline
                    ' The loop stops at nVertex - 2, so the last vertex is never checked. A
                    ' feature with fewer than two vertices therefore never counts as having a
                    ' boundary condition.
                    For i As Integer = 0 To .nVertex - 2
                        If HasSVFlux() Then
                            ' SVFlux BCs of type No_BC or Continue do not make a feature a BC feature. Any
                            ' other type on any checked vertex returns True at once.
                            If GetPointBC(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, .pVertex(i).Key, ii).Where(Function(bc As GeneralDEF.BC_FLUX_HEAT_CHEM) bc.BCType <> SVSBCSettings.BC_TYPE_SVFLUX.No_BC AndAlso bc.BCType <> SVSBCSettings.BC_TYPE_SVFLUX.Continue).Count > 0 Then Return True
                        End If
                        ' For SVHeat, SVAirFlow and ChemFlux, any boundary condition of any type
                        ' is enough to return True.
                        If HasSVHeat() Then
                            If GetPointBC(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, .pVertex(i).Key, ii).Count > 0 Then Return True
                        End If
                        If HasSVAirFlow() Then
                            If GetPointBC(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, .pVertex(i).Key, ii).Count > 0 Then Return True
                        End If
                        If HasChemFlux() Then
                            If GetSVChemPointsBCList(.pVertex(i).Key, ii).Count > 0 Then Return True
                        End If
                    Next
                End With
            End If
        Next
        Return False
    End Function

    Private Function MeshAppliedToFeature(aFeature As OneFeature) As Boolean

        ' Without FlexPDE mesh settings, no feature can count as a mesh line.
        If IsNothing(GlobalModelSettings.FlexPDEMeshSettings) Then
            Return False
        End If

        Dim NumZone As Integer
        If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            NumZone = SurfaceInfoList.Count
        Else
            NumZone = 1
        End If

        ' Uses the same zone selection and vertex range as BCAppliedToFeature, so the last vertex
        ' is skipped. Returns True at the first vertex whose node spacing is not the default.
        For ii As Integer = 0 To NumZone - 1
            If Not GeneralCode.Check_SurfaceAndFeatureLimited(Me, ii, aFeature, False, True) Then
                With aFeature.Polyline
                    Dim PtID() As OneRegionPoint = .pVertex
                    For i As Integer = 0 To .nVertex - 2
                        If Not GlobalModelSettings.FlexPDEMeshSettings.PointHasDefaultNodeSpacing(PtID(i).Key) Then
                            Return True
                        End If
                    Next
                End With
            End If
        Next

        Return False
    End Function
#Region "get model boundary"
    ''' <summary>
    ''' XY-only overload. Both Z outputs go into one local variable and are discarded.
    ''' </summary>
    Public Sub GetTrueModelBoundary(ByRef minX As Double, ByRef maxX As Double, ByRef minY As Double, ByRef maxY As Double, Optional blnXYOnly As Boolean = True)
        Dim dummyDbl As Double = 0.0
        GetTrueModelBoundary(minX, maxX, minY, maxY, dummyDbl, dummyDbl, blnXYOnly)
    End Sub

    Public Sub GetTrueModelBoundary(ByRef minX As Double, ByRef maxX As Double, ByRef minY As Double, ByRef maxY As Double, ByRef minZ As Double, ByRef maxZ As Double, Optional blnXYOnly As Boolean = False)
        ' Every read of ModelGeometricBoundingBox calls GetModelGeometricBoundingBox again. Taking
        ' one copy here therefore gives all six outputs from a single computation.
        Dim box As SYMENIA.CalroTec.Geometry.BoundingBox3d = Me.ModelGeometricBoundingBox
        minX = box.MinX
        maxX = box.MaxX
        minY = box.MinY
        maxY = box.MaxY
        minZ = box.MinZ
        maxZ = box.MaxZ
        box = Nothing
    End Sub

#End Region

    <XmlIgnore>
    Public ReadOnly Property ModelGeometricBoundingBox As SYMENIA.CalroTec.Geometry.BoundingBox3d
        Get
            Return GetModelGeometricBoundingBox(True) 'include bc, mesh and crease features
        End Get
    End Property

    <XmlIgnore>
    Public ReadOnly Property ModelVisibilityBoundingBox As SYMENIA.CalroTec.Geometry.BoundingBox3d
        Get
            Return GetModelGeometricBoundingBox(False) 'exclude bc, mesh and crease line features
        End Get
    End Property

    ''' <summary>
    ''' Builds the extent from region geometry. Polygon vertices and circles give XY with Z passed
    ''' as NaN, and surface elevations give the Z range.
    ''' </summary>
    Public Function PhysicalBoundingBox() As SYMENIA.CalroTec.Geometry.BoundingBox3d
        Dim box As New SYMENIA.CalroTec.Geometry.BoundingBox3d
        For Each oRegion As OneRegion In Me.RegionInfoList
            For Each oPolygon As OneRegionPolygon In oRegion.PolygonList
                For i As Integer = 0 To oPolygon.nVertex - 1
                    Dim pt As OneRegionPoint = oPolygon.pVertex(i)
                    box.Combine(pt.X, pt.Y, Double.NaN)
                Next
            Next

            For Each oCircle As OneRegionCircle In oRegion.CircleList
                ' A circle adds its square extent. For example, centre (10, 5) with radius 2 adds
                ' the corners (8, 3) and (12, 7).
                box.Combine(oCircle.point0.X - oCircle.radius, oCircle.point0.Y - oCircle.radius, Double.NaN)
                box.Combine(oCircle.point0.X + oCircle.radius, oCircle.point0.Y + oCircle.radius, Double.NaN)
            Next
        Next


        ' The opposite-extreme start values let the first reported surface elevation set each
        ' bound.
        Dim minSrsZ As Double = Double.MaxValue
        Dim maxSrsZ As Double = Double.MinValue
        For j As Integer = 0 To Me.SurfaceInfoList.Count - 1
            ' Called for each surface with the same running min and max variables.
            Me.GetOneRelativeSurfaceElevationMinMax(Me.SurfaceInfoList, Nothing, j, minSrsZ, maxSrsZ, 0.0)
        Next

        ' These comparisons can only widen the box's Z range toward the surface elevations, never
        ' shrink it.
        If box.MinZ > minSrsZ Then
            box.MinZ = minSrsZ
        End If

        If box.MaxZ < maxSrsZ Then
            box.MaxZ = maxSrsZ
        End If

        Dim maxDiag As Double = box.DeltaXY.Length
        ' When the XY diagonal is NaN or infinite, the points of geometry-node surface entities
        ' are merged in as a fallback. Nodes without points are skipped.
        If maxDiag.IsNaN() OrElse Double.IsInfinity(maxDiag) Then
            If Not Me.SurfaceEntities Is Nothing Then
                For Each entity In Me.SurfaceEntities.OfType(Of SYMENIAEntities.GeometryNode)
                    If entity.Points Is Nothing Then Continue For
                    For Each pt In entity.Points
                        box.Combine(pt)
                    Next
                Next
            End If
        End If

        Return box
    End Function

End Class
End Namespace
