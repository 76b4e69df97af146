Imports System.IO
Imports System.Windows

Namespace SlideConverter

Partial Public Class ImportSlideFile
    Private _slideName As String
    ''' <summary>
    ''' Shared XML view of the template file. ConvertSlideFile edits nodes in it through XPath and
    ''' saves it back to templatePath before GlobalUpdate re-reads the model from that file.
    ''' </summary>
    Public Shared MyXML As New Xml.XmlDocument
    ''' <summary>
    ''' Shared working model. It is read from the template twice: once before the XML edits and
    ''' again in GlobalUpdate after they are saved. It is the model that ConvertSlideFile finally
    ''' writes back to templatePath.
    ''' </summary>
    Public Shared myModel As New Model.LanroRenModel
    Public Shared convertedSoilArray As New List(Of SYMENIA.SVSFEModels.Materials.OneSoil)
    Public Shared convertedSupportTypes As New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.SUPPORT_PROPERTIES)
    Private _blocks As AllSlideBlocks
    Public Shared templatePath As String
    ''' <summary>
    ''' Read from the template before any XML edits are saved. GlobalUpdate copies its tension crack
    ''' fill percentage and block search settings into myModel.
    ''' </summary>
    Public Shared tempModel As New Model.LanroRenModel
    ''' <summary>
    ''' Cleared at the start of every conversion, so it only holds messages from the current run.
    ''' </summary>
    Public Shared logMessages As New List(Of String)
    ''' <summary>
    ''' Set to False when a conversion starts and to True only once GlobalUpdate has re-read the
    ''' edited template.
    ''' </summary>
    Public Shared modelInMemory As Boolean

    ''' <summary>
    ''' Reloads myModel from the template that ConvertSlideFile has just saved, so the XML edits
    ''' become model state. It then pushes a few derived values back into MyXML.
    ''' </summary>
    Private Sub GlobalUpdate()
        myModel.Read(templatePath)
        modelInMemory = True
        ' The model ID is the template's file name without its extension, for example "job.xml"
        ' gives "job".
        myModel.svFEModelDataSource.ModelID = Path.GetFileNameWithoutExtension(templatePath)
        myModel.svFEModelDataSource.GlobalModelSettings.RebuildFeatureKeywordList(myModel.svFEModelDataSource)
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/ModelSettings/Features").InnerText = myModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.Features
        ' create the original regions
        myModel.svFEModelDataSource.InternalEntities.Add(New SYMENIA.SYMENIAEntities.GroupingEntity(SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource.ORIGINAL_REGIONS_COLLECTION_KEY, "Original Regions")) ' create the main RegionGroup
        ' The cache is rebuilt after the grouping entity is added so that lookups can find the new
        ' entity.
        myModel.svFEModelDataSource.RebuildEntityLookupCache()

        ' Geometries are updated before the slip surface is read. Index 0 must exist in
        ' CenterAndRadiusSlipSurfaceList, or the indexer throws.
        SVSFEModels.EvneRa.S2D.SlopeUtils.UpdateGeometries(myModel.svFEModelDataSource)
        Dim centerSlipSurface As SVSFEModels.EvneRa.Common.Slope_DEF.Circular_Surface = myModel.svFEModelDataSource.slpSlope2D.CenterAndRadiusSlipSurfaceList(0)
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C/LeftPoint/x").InnerText = centerSlipSurface.LeftPoint.X.ToString
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C/LeftPoint/y").InnerText = centerSlipSurface.LeftPoint.Y.ToString
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C/RightPoint/x").InnerText = centerSlipSurface.RightPoint.X.ToString
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C/RightPoint/y").InnerText = centerSlipSurface.RightPoint.Y.ToString
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C/AngleLeft").InnerText = centerSlipSurface.AngleLeft.ToString
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/slpSlope2D/Center_And_Radius_Slip_Surfaces/C/AngleRight").InnerText = centerSlipSurface.AngleRight.ToString
        ' These values come from tempModel, which still holds the template as it was before this
        ' conversion's edits.
        myModel.svFEModelDataSource.slpSlope2D.TensionCracks.PctFilled = tempModel.svFEModelDataSource.slpSlope2D.TensionCracks.PctFilled

        myModel.svFEModelDataSource.slpSlope2D.BlockSearch = tempModel.svFEModelDataSource.slpSlope2D.BlockSearch

    End Sub
    ''' <summary>
    ''' Linear scan for the smallest value, for example {3, -1, 2} gives -1. An empty list returns
    ''' Double.MaxValue.
    ''' </summary>
    Private Function GetMin(ByVal l As List(Of Double)) As Double
        Dim min As Double = Double.MaxValue
        For Each val As Double In l
            If min > val Then
                min = val
            End If
        Next
        Return min
    End Function

    ''' <summary>
    ''' Linear scan for the largest value. An empty list returns Double.MinValue, the most negative
    ''' finite Double.
    ''' </summary>
    Private Function GetMax(ByVal l As List(Of Double)) As Double
        Dim max As Double = Double.MinValue
        For Each val As Double In l
            If max < val Then
                max = val
            End If
        Next
        Return max
    End Function

    ''' <summary>
    ''' Precondition: the list must not be empty. With Count = 0 the index is -1 and the indexer
    ''' throws.
    ''' </summary>
    Private Function GetLast(Of T)(ByVal l As List(Of T)) As T
        Return l(l.Count - 1)
    End Function
    ''' <summary>
    ''' Converts a parsed SLIDE file into a model based on the template at tmpPath. The template
    ''' file is overwritten twice: first with the XML edits, then with the finished model. The steps
    ''' run in a fixed order because later steps read what earlier ones built.
    ''' </summary>
    Public Sub ConvertSlideFile(ByVal slidefilename As String, ByVal tmpPath As String) ' Overload for DLL call
        logMessages.Clear()
        modelInMemory = False
        templatePath = tmpPath
        tempModel.Read(templatePath)

        ' Parsing happens before the template XML is loaded. Every later step reads from _blocks.
        _blocks = ReadSlide(slidefilename)
        MyXML.Load(templatePath)

        ' read in template model
        myModel.Read(templatePath)

        ' Runs after myModel has been read, while MyXML is still unsaved.
        ProcessModelDescription()

        ' check for number of slices
        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/NumberOfSlices").InnerText = _blocks.slices.nSlice
        ' step one: process materials
        ProcessSoils(_blocks.MaterialProperties, _blocks.MaterialTypes, _blocks.Md.Nummaterials)

        ' step two: Geometry, must be done before drawdown and before anchors
        'slope limits already set

        If (_blocks.Vertices.Numbers.Count > 0) Then 'boundaries do not exist on commandline option

            ' Bounds come from the vertex coordinates, for example Xs {0, 50, 120} give minX "0"
            ' and maxX "120". They are passed on as strings.
            Dim minX As String = GetMin(_blocks.Vertices.Xs).ToString
            Dim maxX As String = GetMax(_blocks.Vertices.Xs).ToString
            Dim minY As String = GetMin(_blocks.Vertices.Ys).ToString
            Dim maxY As String = GetMax(_blocks.Vertices.Ys).ToString


            Geometry.ProcessBoundries(minX, maxX, minY, maxY)

            ' Regions are built from the vertex, cell, geometry and material-type blocks. The
            ' slope limits are set only afterwards.
            Geometry.CreateRegions(_blocks.Vertices, _blocks.Cells, _blocks.GeometryInfos, _blocks.MaterialTypes)
            Geometry.SetSlopeLimits(_blocks.SlopeLimit, _blocks.Vertices)
        End If
        ' step three: create tension cracks after regions and boundries
        If (_blocks.tensionCrack.Numbers.Count <> 0) Then
            ' Tension cracks are placed against the same vertex list that was used for the
            ' regions.
            Geometry.processTensionCracks(_blocks.tensionCrack, _blocks.Vertices)
        End If
        ' step four: create grid

        If (_blocks.grids.Numbers.Count <> 0) Then
            ' The grid needs the slope limits and model description. Tangents on this grid are
            ' corrected later, in correctTangents.
            Surfaces.setGrids(_blocks.grids, _blocks.SlopeLimit, _blocks.Md)
        End If

        ' step five: grid search options
        Surfaces.setGridSearchOptions(_blocks.gridSearch)
        ' set center & radius grid



        If (_blocks.centers.Numbers.Count <> 0) Then
            ' A center and radius grid is only set when the SLIDE file defines centers.
            Surfaces.setCenterRadius(_blocks.centers)
        End If
        'end of center & radius grid


        ' step six: save the model template
        MyXML.Save(templatePath)

        ' step seven: CODE TO WALK THROUGH MODEL XML TAGS AND UPDATE MODEL
        GlobalUpdate()

        ' step seven: process model description
        processModelDescriptionNew()
        ' step eight: process water table
        Geometry.processWaterTable(_blocks.waterTable, _blocks.Vertices, _blocks.MaterialTypes, _blocks.piezos, _blocks.drawdownLine)
        ' step nine: process forces
        Geometry.processForces(_blocks.forces)
        ' step ten: process materials
        ProcessSoils(_blocks.MaterialProperties, _blocks.MaterialTypes, _blocks.Md.Nummaterials)
        ' step eleven: process pore pressures
        If _blocks.Md.interp <> "" Then
            ' Pore pressures are processed only when an interpolation setting is present, that is,
            ' when interp is not an empty string.
            ProcessPorePressures(_blocks.porePressures)
        End If
        ' Without vertices no regions were created in this run, so whatever regions the reloaded
        ' template holds are cleared and the center grid is hidden.
        If _blocks.Vertices.Numbers.Count = 0 Then
            myModel.svFEModelDataSource.RegionInfoList.Clear()
            myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.CenterGrid.Show = False
        End If
        ' step twelve: process surfaces
        If (_blocks.slideSurfaces.Numbers.Count > 0) Then
            ' Runs after the water table, forces, materials and pore pressures have been applied
            ' to the reloaded model.
            Geometry.processSurfaces(_blocks.slideSurfaces, _blocks.Vertices)
        End If

        ' setep thirteen: process anchors
        Dim hasAnchors As Boolean = _blocks.anchors.Numbers.Count > 0
        ' Called whatever the anchor count is. It receives the anchor block itself, which may be
        ' empty.
        ProcessAnchors(_blocks.MaterialProperties, _blocks.anchorTypes, _blocks.Md.Numanchors, _blocks.anchors)
        ' correct tangent angles on entry/exit points
        If (_blocks.grids.Numbers.Count <> 0) Then
            ' Runs after the surfaces and anchors, and uses the vertices to work out entry and
            ' exit tangents.
            Surfaces.correctTangents(_blocks.grids, _blocks.SlopeLimit, _blocks.Md, _blocks.Vertices)
        End If
        ' A missing radius grid is only logged. The conversion goes on and the model is still
        ' written.
        If myModel.svFEModelDataSource.slpSlope2D.CenterRadiusGrid.RadiusGrid Is Nothing Then
            MakeLog("Unable to make a valid search tangent definition - user must define one manually")
        End If
        'Call here for probability and sensitivity analysis
        'we need to pass also the random variables

        If _blocks.Md.ProbabilityAnalysis = "1" Then
            ' Probability takes precedence. With ProbabilityAnalysis "1" and SensitivityAnalysis
            ' "yes", only this branch runs.
            processMaterialProbability(_blocks.materialRandomVars)
        End If
        ' Sensitivity runs only when probability is exactly "0". Any other probability code skips
        ' both analyses.
        If _blocks.Md.SensitivityAnalysis = "yes" And _blocks.Md.ProbabilityAnalysis = "0" Then
            processMaterialSensitivity(_blocks.materialRandomVars)
        End If

        Dim designStd As SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD = Nothing
        ' Maps the SLIDE design code to a standard, for example "3" gives APP2. An unknown code is
        ' logged and falls back to NONE.
        Select Case _blocks.Md.DesignSelection
            Case "0"
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.NONE
            Case "1"
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP1_C1
            Case "2"
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP1_C2
            Case "3"
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP2
            Case "4"
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.APP3
            Case "5"
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.BS_8006
            Case Else
                MakeLog("Could not recognize Design Standard selected in the SLIDE model.")
                designStd = SVSFEModels.EvneRa.Common.Eurocode7.DESIGN_STANDARD.NONE
        End Select

        ' A fresh Eurocode7 object replaces any that came from the template, so only the design
        ' standard set here carries over.
        myModel.svFEModelDataSource.slpSlope2D.euroCode = New SVSFEModels.EvneRa.Common.Eurocode7()
        myModel.svFEModelDataSource.slpSlope2D.euroCode.DesignStardard = designStd

        ' When default limits are in use, each left point's X is set to Double.MaxValue and each
        ' right point's X to Double.MinValue. Lower Y values get MaxValue and upper Y values get
        ' MinValue. The firstPt values follow the same pattern except for firstPtL.X, so no real
        ' coordinate is left in these limits.
        If myModel.svFEModelDataSource.slpSlope2D.SlopeLimit.blnUseDefaults = True Then 'Need to update these values
            With myModel.svFEModelDataSource.slpSlope2D.SlopeLimit
                .PtLeftLower.X = Double.MaxValue
                .PtLeftLower.Y = Double.MaxValue
                .PtLeftUpper.X = Double.MaxValue
                .PtLeftUpper.Y = Double.MinValue
                .PtRightLower.X = Double.MinValue
                .PtRightLower.Y = Double.MaxValue
                .PtRightUpper.X = Double.MinValue
                .PtRightUpper.Y = Double.MinValue
                .firstPtL.X = Double.MinValue
                .firstPtL.Y = Double.MaxValue
                .firstPtR.X = Double.MinValue
                .firstPtR.Y = Double.MinValue
            End With
        End If

        ' write out model
        myModel.Write(templatePath)
    End Sub

End Class

End Namespace
