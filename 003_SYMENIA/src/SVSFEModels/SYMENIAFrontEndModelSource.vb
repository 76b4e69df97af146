Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports DotSpatial.Data
Imports DotSpatial.Projections
Imports NLog
Imports SYMENIA.SOLROTOR
Imports SYMENIA.Model
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms.Polygons
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.Materials.SVChem
Imports SYMENIA.SVSFEModels.SVSeismic.Model
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.SVSFEModels.Pseudo3D
Imports SYMENIA.SYMENIAPointSet
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIACryptoRedux

Namespace SVSFEModels
    
    <Serializable, XmlRootAttribute("SYMENIA_Model")>
    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        ''' <summary>
        ''' Other code looks collections and display folders up by these values, so every key in
        ''' this class must stay distinct, including across the ranges opened by the *_BASE
        ''' constants.
        ''' </summary>
        Public Const MODEL_KEY As Integer = 50000
        Public Const SLOPE_MESH_KEY As Integer = 50001
        Public Const CRITICAL_MASS_KEY As Integer = 50002
        Public Const SD_SLICE_KEY As Integer = 50003
        Public Const GEOPRO_MESH_COLLECTION_KEY As Integer = 50004
        Public Const SEARCH_GRID_KEY As Integer = 50005
        Public Const TANGENT_PLANE_KEY As Integer = 50006
        Public Const RADIUS_GRID_KEY As Integer = 50007
        Public Const ENTRY_LINE_KEY As Integer = 50008
        Public Const EXIT_LINE_KEY As Integer = 50009
        Public Const ELLIPSOID_KEY As Integer = 50010
        Public Const SLOPE_DIRECTION_KEY As Integer = 50011
        Public Const SEARCH_WEDGE_KEY As Integer = 50012
        Public Const CRITICAL_MASS_CUTOUT_MESH_KEY As Integer = 50013
        Public Const FOS_GRID_KEY As Integer = 50014
        Public Const SLOPE_DIRECTION_CRITICAL_KEY As Integer = 50015
        Public Const SLOPE_SEARCH_3D_LINE_KEY As Integer = 50016
        Public Const COMPOSITE_TOP_SURFACE_KEY As Integer = 50017

        Public Const COMPOSITE_ORIGINAL_TOP_SURFACE_KEY As Integer = 50018

        Public Const COMPOSITE_BEDROCK_SURFACE_KEY As Integer = 50019


        ''' <summary>
        ''' Backend keys are formed from this base. Only 500 values lie below
        ''' CRITICAL_MASS_TEMPORARY_SELECTION_KEY at 51000.
        ''' </summary>
        Public Const MODEL_BACKEND_KEY_BASE = 50500
        ''' <summary>
        ''' This key cannot change since there is another gloabl dep in SYMENIAVolumeSource.vb
        ''' </summary>
        ''' <remarks></remarks>
        Public Const CRITICAL_MASS_TEMPORARY_SELECTION_KEY As Integer = 51000
        ''' <summary>
        ''' The two selection-point keys sit at the start of the 52000 block, which stays free up to
        ''' SURFACES_KEY_BASE at 53000.
        ''' </summary>
        Public Const SEARCH_GRID_SELECTION_POINTS_KEY As Integer = 52000
        Public Const TANGENT_PLANE_SELECTION_POINTS_KEY As Integer = 52001
        ''' <summary>
        ''' The surface, contour, bedding and FOS band bases are 1000 apart, so each family has 1000
        ''' keys before it meets the next base.
        ''' </summary>
        Public Const SURFACES_KEY_BASE = 53000


        Public Const CONTOURED_SURFACE_REGIONS_KEY_BASE = 54000
        Public Const FOS_CONTOUR_SURFACE_KEY_BASE = 55000
        Public Const BEDDING_KEY_BASE = 56000
        Public Const FOS_BAND_KEY_BASE = 57000

        ''' <summary>
        ''' Only 500 keys lie between the slice polygon base and the slice segment base, so at most
        ''' 500 search grid nodes fit before the two ranges overlap.
        ''' </summary>
        Public Const SLOPE_RESULT_SLICE_POLYS_KEY_BASE = 58000 'each folder corresponds to a search grid node
        Public Const SLOPE_RESULT_SLICE_SEGS_KEY_BASE = 58500 'each folder corresponds to a search grid node


        ''' <summary>
        ''' These lists contain the geometric entities only
        ''' </summary>
        ''' <remarks></remarks>
        Public Const ORIGINAL_REGIONS_COLLECTION_KEY As Integer = 60000
        Public Const SURFACE_COLLECTION_KEY As Integer = 60001
        Public Const WATER_TABLE_COLLECTION_KEY As Integer = 60002
        Public Const PIEZOMETRIC_SURFACE_COLLECTION_KEY As Integer = 60003
        Public Const REGION_BOUNDARY_COLLECTION_KEY As Integer = 60004
        Public Const SLOPE_SURFACE_COLLECTION_KEY = 60005
        Public Const BACKEND_SLICE_COLLECTION_KEY = 60006
        Public Const BACKEND_ZONE_COLLECTION_KEY = 60007
        Public Const SITE_PHOTO_COLLECTION_KEY As Integer = 60008
        Public Const CONTOUR_ISOSURFACE_COLLECTION_KEY As Integer = 60009
        Public Const GENERAL_ISOSURFACE_COLLECTION_KEY As Integer = 60010
        Public Const SLIP_PLANES_COLLECTION_KEY As Integer = 60011
        Public Const INTERNAL_BOUNDARY_COLLECTION_KEY As Integer = 60012
        Public Const CREASE_LINE_COLLECTION_KEY As Integer = 60013
        Public Const MESH_LINE_COLLECTION_KEY As Integer = 60014
        Public Const TENSION_CRACK_TEXTURE_COLLECTION_KEY As Integer = 60015
        Public Const SLOPE_REINFORCEMENTS_COLLECTION_KEY As Integer = 60016
        Public Const FLUX_SECTION_COLLECTION_KEY As Integer = 60017
        Public Const BLOCK_SEARCH_COLLECTION_KEY As Integer = 60018
        Public Const CONTOURED_SURFACE_REGION_COLLECTION_KEY As Integer = 60019
        Public Const TEMP_FOS_GRIDS_KEY As Integer = 60020
        Public Const CONTOURED_TOP_SURFACE_REGION_KEY As Integer = 60021

        Public Const SPECIFIED_SLIPS2D_KEY As Integer = 60022

        Public Const MATERIAL_MESH_COLLECTION_KEY = 60023

        Public Const EXTERNAL_LOADS_KEY As Integer = 60024
        Public Const PLOT_COLLECTION_KEY As Integer = 60025
        Public Const RIVER_COLLECTION_KEY As Integer = 60026
        Public Const TUNNEL_COLLECTION_KEY As Integer = 60027
        Public Const WELL_COLLECTION_KEY As Integer = 60028
        Public Const DEFAULT_REGION_KEY As Integer = 60029
        Public Const UNION_REGIONS_COLLECTION_KEY As Integer = 60030

        Public Const CUSTOM_HIGHLIGHT_KEY As Integer = 60031
        Public Const TENSION_CRACK_COLLECTION_KEY As Integer = 60032

        Public Const CUSTOM_HIGHLIGHT_2D_KEY As Integer = 60033

        ''' <summary>
        ''' This list holds the derived boundary
        ''' </summary>
        ''' <remarks></remarks>
        Public Const SAFE_SEARCH_BOUNDARY_KEY As Integer = 60034

        Public Const SCATTER_DATA_COLLECTION_KEY As Integer = 60035

        Public Const BEDDING_COLLECTION_KEY As Integer = 60036

        Public Const BEDDING_VIS_COLLECTION_KEY As Integer = 60037

        Public Const FOS_BAND_COLLECTION_KEY As Integer = 60038


        Public Const SAFE_STRESS_FIELD_POINTS_KEY As Integer = 60039
        Public Const AXIS_POINT_KEY As Integer = 60040

        Public Const BLOCK_MODEL_DISPLAY_KEY As Integer = 60041

        Public Const WATER_SENSORS_COLLECTION_KEY As Integer = 60042

        ''' <summary>
        ''' This holdes boundaries entities. The model cube itsef is counted as a boundary.
        ''' Since surfaces will be frequently searched to check where they intersect the FE
        ''' model boundary and to clip the intersections, adding the boutndaries will benefit on top of that.
        ''' A dependent dependency in BESimulationSource.vb line 664 relies on the model cube entity existing at the 1st index and is BOUNDARY_TYPE=ALL
        ''' </summary>
        ''' <remarks></remarks>
        Public Const BOUNDARIES_COLLECTION_KEY As Integer = 60043


        ''' <summary>
        ''' Only 43 keys lie between this base and DEPOSITIONAL_SURFACES_GROUPING_KEY at 70043.
        ''' </summary>
        Public Const SLIP_PLANE_BASE_KEY As Integer = 70000

        Public Const DEPOSITIONAL_SURFACES_GROUPING_KEY As Integer = 70043

        Public Const PSEUDO3D_MODEL_LOCATIONS_KEY As Integer = 70044

        ''' <summary>
        ''' Used for zooming all, etc.
        ''' </summary>
        ''' <remarks></remarks>
        Public Const MINIMUM_1D_WIDTH_PERCENT As Integer = 2

        ''' <summary>
        ''' A run time of -1 means none recorded; EvneRaTotalRunTime relies on this value.
        ''' </summary>
        Public FlexPDETotalRunTime As Double
        Public FEHMTotalRunTime As Double
        Public GPTotalRunTime As Double
        Private _EvneRaTotalRunTime As Double
        Public FlexPDEDateExecuted As Date
        Public FEHMDateExecuted As Date
        Public GPDateExecuted As Date
        Public EvneRaMinFOS As String
        Public EvneRaMinFOSType As String
        Public FlexPDEVersion As String
        Public FlexPDELogVersion As String
        Public IsFEHMSuccessfullyFinished As Boolean
        Public ICReference As String

        Public CustomSlopeMeshLineTemplateKey As Integer

        Private _showMeshTimerAlert As Boolean

        ''' <summary>
        ''' The XmlElement, XmlArray and XmlArrayItem names are the element names in saved model
        ''' files. Renaming them stops existing files from loading those values.
        ''' </summary>
        <XmlElement("Model_Origin")>
        Public ModelOrigin As SYMENIAProjectAndModel.MODEL_ORIGIN

        ''' <summary>
        ''' XmlSerializer writes only the item types declared for an ArrayList, so only
        ''' SYMENIA_SOFTWARE values may be added here. ModelProcessDetailsTypeList also casts each
        ''' item to that type.
        ''' </summary>
        <XmlArray("ModelProcessDetails_List"), XmlArrayItem("ModelProcessDetailsList", GetType(GlobalSettings.SYMENIA_SOFTWARE))>
        Public ModelProcessDetailsList As ArrayList

        Private strProblemID As String
        Private strProjectID As String
        'If this is true then the 3d surface data readers for ascii etc
        'must keep a record of any rotate or move buffer apply per entity if 
        'the import file is 2D
        Private _TransientProblem As Boolean
        Private _SeismicRespones As Boolean
        Private _ForVerification As Boolean
        Private _TutorialManual As Boolean
        Private _VerificationManual As Boolean
        Private _ExampleManual As Boolean
        Private _NotValidFlexPDEStudent As Boolean
        Private _DistributionModel As Boolean

        ''' <summary>
        ''' When creating a verification model, the verification reference refers to an existing model and is found here. When the verification model is saved to file,
        ''' the path to the verification reference model is forced relative to the path of the verifcation model file.
        ''' </summary>
        ''' <remarks></remarks>
        Private _FEMVerificationReference As GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX

        Private _DATStressConversionChoice As SYMENIAInitialConditions.STRESS_CONVERSION_CHOICE

        Private _DATCoordinateConversionChoice As SYMENIAInitialConditions.COORDINATE_CONVERSION_CHOICE

        ' the various possible licenses
        Private _GSE As String
        Private _AdvancedLicense As String
        'to handle situations where a region boundary is the same shape as the global model boundary
        'this was necessary when boudaries were not passed by value and indepdent. 


        'The setting object that keeps track of all key attributes/settings
        'related to the FE model. This object MUST be serialized
        <XmlElement("Model_Configurations")>
        Public GlobalModelSettings As SVSFEModelSettings


        'the object containing all the objects to store source date data based on xxx.dat file, like Borehole, Well, Piezo line info etc.
        Public SourceData As SourceData

        '''<Summary>
        ''' Initialized when launchSlopeMesh is called OR when DAT is imported
        ''' </Summary>
        Public CrossSectionData As List(Of OneCrossSection)

        ''' <summary>
        ''' deprecated but migwith be used for import. Otherwise we should remove it from xmle deserialization
        ''' </summary>
        ''' <remarks></remarks>
        Public CrossSectionDirection As CS_DIRECTION


        ''' <summary>
        ''' Contains all the Region Info in the FE model
        ''' </summary>
        <XmlArray("Regions"), XmlArrayItem("Region", GetType(OneRegion))>
        Public RegionInfoList As ArrayList

        ''' <summary>
        ''' Contains all surflace information 
        ''' </summary>
        <XmlArray("Surfaces"), XmlArrayItem("Surface", GetType(OneSurface))>
        Public SurfaceInfoList As List(Of OneSurface)

        <XmlArray("Soils"), XmlArrayItem("Soil", GetType(Materials.OneSoil))>
        Public SoilInfoList As List(Of Materials.OneSoil)

        ''' <summary>
        ''' Items of any type other than the declared item type make XmlSerializer fail when the
        ''' model is written.
        ''' </summary>
        <XmlArray("SVChemFehmComp"), XmlArrayItem("SVChemFehmComp", GetType(SOIL_SVCHEM_FEHMCOMP))>
        Public SVChemFehmCompList As ArrayList

        <XmlArray("SVChemFehmTrxnRxn"), XmlArrayItem("SVChemFehmTrxnRxn", GetType(FehmReaction))>
        Public SVChemFehmRxnList As ArrayList

        ''' <summary>
        ''' Not saved with the model, so it falls back to 0 after loading.
        ''' </summary>
        <XmlIgnore>
        Public SoloLayer As Integer ' for selecting the one layer to be keep, the rest will be deleted

        <XmlIgnore>
        Public SoloRegion As Integer ' for selecting the one region to be keep, the rest will be deleted

        Public SolrotorMode As SOLROTORModes

        Public SOLROTORSphereRadius As Double

        Public SolrotorKeyIndex As Integer

        Public SolrotorChildInfo As ChildInfo


        ''' <summary>
        ''' Will Hold all feature info found in the Input *.dat File
        ''' </summary>
        <XmlArray("Features"), XmlArrayItem("Feature", GetType(OneFeature))>
        Public TempFeatureInfoList As ArrayList

        <XmlArray("InternalBoundaryLines"), XmlArrayItem("InternalBoundaryLine", GetType(OneFeature))>
        Public FeatureInfoList As ArrayList

        <XmlArray("MeshLines"), XmlArrayItem("MeshLine", GetType(OneFeature))>
        Public MeshLineList As ArrayList

        <XmlArray("CreaseLines"), XmlArrayItem("CreaseLine", GetType(OneFeature))>
        Public CreaseLineList As ArrayList

        Public TopSurfaceVisible As Boolean
        Public TopSurfaceDisplayMode As TopSurfaceDisplayModes

        Public TopSurfaceSitePhotoKey As Integer

        Public UserDefinedSliceKey As Integer

        Private _internalBoundaryEntityMap As Dictionary(Of Integer, Integer)
        Private _meshLineEntityMap As Dictionary(Of Integer, Integer)
        Private _creaseLineEntityMap As Dictionary(Of Integer, Integer)


        <XmlIgnore>
        Public Clipped2dRegions As List(Of List(Of SimplePolygon3D))

        ''' <summary>
        ''' Excluded from binary serialization, so after such a round trip these caches come back as
        ''' Nothing.
        ''' </summary>
        <NonSerialized>
        Private _groundSegmentsTop As GroundSegmentsCache

        <NonSerialized>
        Private _groundSegmentsBot As GroundSegmentsCache


        ''' <summary>
        ''' Holds Type and Surface Attribute information from the Input*.dat File
        ''' </summary>
        ''' <remarks></remarks>
        <XmlArray("WaterTables_2D"), XmlArrayItem("WaterTable_2D", GetType(OneFeature))>
        Public WaterTable2DInfoList As ArrayList

        <XmlArray("WaterTables_2D_Final"), XmlArrayItem("WaterTable_2D_F", GetType(OneFeature))>
        Public WaterTable2DInfoList_Final As ArrayList

        <XmlArray("PiezoLines_2D"), XmlArrayItem("PiezoLine_2D", GetType(OneFeature))>
        Public Piezoline2DInfoList As ArrayList

        ''' <summary>
        ''' a very simple way to record how many piezo lines are selected so we don't have to find it agian from the DB
        ''' when importing result contour for piezolines.Only one or zero piezo line will be one.  Multiple ones will be 0
        ''' </summary>
        ''' <remarks></remarks>
        Public Piezoline2DSelectedNumber As Integer

        'for 3D impor
        <XmlArray("WaterTables_3D"), XmlArrayItem("WaterTable_3D", GetType(OneSurface))>
        Public WaterTable3DInfoList As List(Of OneSurface)
        <XmlArray("WaterTables_3D_Final"), XmlArrayItem("WaterTable_3D_F", GetType(OneSurface))>
        Public WaterTable3DInfoList_Final As List(Of OneSurface)
        Public Piezometric3DInfoList As List(Of OneSurface)

        <XmlIgnore>
        Public RunLogList As ArrayList

        ''' <summary>
        ''' Will be used to cache to intersect points, as well as a volume cache. This dictionary will be cleared as 
        ''' soon as slicing inputs on property pages are changed.
        ''' </summary>
        ''' <remarks></remarks>
        <XmlArray("Slicing_2D_Region_List"), XmlArrayItem("S", GetType(OneSlicingInfo))>
        Public SlicingInfoList As ArrayList

        Public SurfaceIntersectionInfo As OneSlicingInfo

        <XmlArray("Tunnels"), XmlArrayItem("Tunnel", GetType(OneTunnel))>
        Public TunnelInfoList As ArrayList

        <XmlArray("WellPumps"), XmlArrayItem("WellPump", GetType(OneWellPump))>
        Public WellPumpInfoList As ArrayList

        <XmlArray("Rivers"), XmlArrayItem("River", GetType(OneRiver))>
        Public RiverInfoList As ArrayList

        Private _initialConditionSettings As SYMENIAInitialConditions

        Private _initialConditionIsoSurfaceSettings As InitialConditionIsoSurfaceSettings

        <XmlElement("Output_Settings")>
        Public OutputSettings As SYMENIAOutputSettings

        <XmlElement("Pseudo_Analysis_Settings")>
        Public PseudoAnalysisSettings As SYMENIAPseudoAnalysisSettings

        <XmlElement("Pseudo3DModel")>
        Public Pseudo3DModel As Pseudo3DModelSettings

        <XmlArray("GlobalStageVariables"), XmlArrayItem("GlobalStageVariable", GetType(VariablesStageable.STAGE_VARIABLES))>
        Public GlobalStageVariables As ArrayList

        'a globally kept list>
        ''' <summary>
        '''  holders all object implementing SYMENIAArtWorkItem
        ''' </summary>
        ''' <remarks></remarks>

        Private _ExternalFileDic As List(Of String())

        Public ArtWorks As SYMENIAArtWork.SYMENIAArtWorkSource

        ''' <summary>
        ''' determine if all lines will have a color consistent with the material they bound to.
        ''' </summary>
        ''' <remarks> This property is set temporarily while lines from entityID based list of lines are added for the FE model</remarks>
        Private _useMaterialColorsForLines As Boolean

        Private _showVolumeWireframe As Boolean

        Public MaterialColorScheme As GeneralDEF.COLOR_SCHEME

        Public EleContourSettings As ElevationContourSettings

        ''' <summary>
        ''' just keep track of names created so far so it will not get used again
        ''' </summary>
        ''' <remarks></remarks>
        Private _boundaryNamesInUse As Dictionary(Of String, Object)
        Private _originalRegionMap As OriginalRegionEntityCache

        Public SVFLUX_BCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Public SVCHEM_BCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Public SVGasDiffusion_BCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Public SVHEAT_BCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Public SVAIR_BCs As List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
        Public SVSOLID_BCs As List(Of GeneralDEF.BC_SOLID)
        Public SVSEISMIC_BCs As List(Of GeneralDEF.BC_SEISMIC)
        ''' <remarks>
        ''' This is to replace the old BC_FLUX_HEAT_CHEM element of the SVFLUX_BCs, ChemFlux_SurfaceBCs,SVGasDiffusion_BCs, SVHEAT_BCs and SVAIR_BCs list with the
        ''' points defined by the bc. The boundaryconditionset will give access to the sets stored in GlobalSegmentedBCs list.
        ''' </remarks>
        Public SVFlux_PointBCs As BoundaryConditionSetList
        Public ChemFlux_PointBCs As BoundaryConditionSetList
        Public SVGasDiffusion_PointBCs As BoundaryConditionSetList
        Public SVHeat_PointBCs As BoundaryConditionSetList
        Public SVAirFlow_PointBCs As BoundaryConditionSetList

        ''' <summary>
        ''' SVSolid Boundary conditions can be a solo point because of gravity bc.
        ''' </summary>
        ''' <remarks>
        ''' This is to replace the old BC_SOLID element of the SVSOLID_BCs sets list with the
        ''' points defined by the bc. The  solidboundaryconditionset will give access to the sets stored in GlobalSegmentedBCs list.
        ''' </remarks>
        Public SVSolid_PointBCs As SolidBoundaryConditionSetList

        Public SVSeismic_PointBCs As SeismicBoundaryConditionSetList

        Public SVFlux_SurfaceBCs As BoundaryConditionSetList
        Public ChemFlux_SurfaceBCs As BoundaryConditionSetList
        Public SVGasDiffusion_SurfaceBCs As BoundaryConditionSetList
        Public SVHeat_SurfaceBCs As BoundaryConditionSetList
        Public SVAirFlow_SurfaceBCs As BoundaryConditionSetList
        Public SVSolid_SurfaceBCs As SolidBoundaryConditionSetList
        Public SVSeismic_SurfaceBCs As SeismicBoundaryConditionSetList


        ' set of COMMON edges (with shared nodes) used for the flux faces of the elements these edgeID stored here is the ID of the element using the face defined by the nodes of the line
        <XmlIgnore>
        Public EdgeList As List(Of GeneralDEF.Edge)

        '2010.036: We are changing from scale to zoom. This "GroundSurfaceEdgeList" is used for drawing the air temperature icon along the ground
        ' in the transient results of SVAir
        'This list contains the ID of the Edges (they are edges of the FE mesh, marke as ground edge) .
        ' It is used temporarily when assigning BC to the ground edges automatically and later filtered out of non-ground edge
        '2010.045: we realized BC to ground edge is only applied to SVFlux, SVHeat and SVAir, so we add this list to store the marked gound edges of the mesh
        '2011.219: Note that in SVFlux this is used for drawing the source "+" and "-". This is lower priority since current drawing code is too slow for a full node mesh.
        <XmlIgnore>
        Public GroundSurfaceEdgeList As List(Of Integer)

        <XmlIgnore>
        Public dataSource3DTo2D As SVDataSource3DTo2D

        '''
        ''' 2021.00. For GeoPro warning msg to display the wne
        ''' this attribute should be off after running LimitEq the 
        ''' 1st time
        '''
        Private _ShowAllLegendItems As Boolean


        'define the key to find respective graphicsData folder within the folder of each FE discontinuities
        'currently, material changes, temporary object changes and surface changes may need new key for each new FE discontinuities

        ' for SVLOPE FOS contour for FE "uncontoruable condition", the contour processing code
        'wwill take a temporary nodal FOS array where number of non-nan value is equal to the number of nodes
        'which surround the element.  If the number is less than 4 then contouring cannot work
        Public nProbGT As Integer
        Public nProbGT2 As Integer

        Private _currentSolver As GlobalSettings.SOLVER

        '2019.021; we add support for multiple water table in the FE model. So the _CurrentSurfaceIndex will be an array of integers instead

        <XmlIgnore>
        Public CriticalSolrotorResult As SolrotorResult

        <XmlIgnore>
        Public BEDataSource As SYMENIAAcuMeshDataSource

        ''' <summary>
        ''' This is composite top surface of 2D model extruded to 3D. In 2D model, this composite suurface comprises surface intersected with material region, while soil model, it is the original top surface of the model.
        ''' </summary>
        ''' <remarks></remarks>    
        Private _compositeTopSurface As GeometryNode
        ''' <summary>
        ''' This is original top surface of 2D surface extruded to 3D. In 2D model, it comprises the surfaces intesected with material region; in soil model, it is soil surface.
        ''' </summary>
        ''' <remarks></remarks> 
        Private _compositeOriginalTopSurface As GeometryNode
        Private _compositeBedrockSurf As GeometryNode

        <XmlIgnore>
        Public OriginalTopSurfaceEntity As GeometryNode

        <XmlIgnore>
        Public CutoutBoundaryPoly As Polygon3d

        Private _isForAqueousChemBC As Boolean

        <XmlIgnore>
        Public CachedPhysicalBoundingBox As BoundingBox3d

        Public slpSlope2D As Slope2D
        Private _slpSlope3D As Slope3D

        <XmlIgnore>
        Public ModelImporterIsRunning, SlopeSolverIsRunning As Boolean

        <XmlIgnore>
        Public ModelCurrentlyRotated As Boolean

        <XmlIgnore>
        Public SolrotorControllerIsRunning As Boolean

        Public SVSeismicSettings As TalbeNoettings

        <XmlIgnore>
        Public SVSeismicFrontEndModel As SVSeismicFrontEndModel

        <XmlIgnore>
        Public obsaLorSource As SYMENIA.ObsaLor.MeshingSource

        ''' <summary>
        ''' Resolves ProjectID from three sources in turn, each tried only while the previous ones
        ''' gave nothing. First the model row in the project database by path, then the project
        ''' record by GUID, then the model file path itself. Paths not ending in "svm" leave
        ''' ProjectID untouched.
        ''' </summary>
        Public Sub CheckProjectID(modelPath As String)

            Dim projectID As String = ""

            ' Substring needs at least three characters, so a shorter path throws
            ' ArgumentOutOfRangeException. Only the last three characters are compared,
            ' case-insensitively.
            If modelPath.Substring(modelPath.Length - 3, 3).ToLower = "svm" Then

                Dim allRecord As DataTable = SVManagerDBFunctions.GetOneModelInfo(modelPath)
                If Not allRecord Is Nothing Then
                    If allRecord.Rows.Count > 0 Then
                        ' Every row overwrites projectID, so with several rows the last one wins.
                        For Each row As DataRow In allRecord.Rows
                            If row.Table.Columns.Contains("Model_ProjectID") Then
                                projectID = row(row.Table.Columns("Model_ProjectID").Ordinal).ToString()
                            End If
                        Next
                    End If
                End If

                ' Reached when the database returned no table, no rows, no Model_ProjectID column
                ' or an empty value.
                If String.IsNullOrEmpty(projectID) Then

                    'the above failed because we did not have a database
                    Dim project As SYMENIAProjectAndModel.OneProject = GetProjectSetting(modelPath)
                    ' GetProjectSetting always returns an instance, so only its ProjectID needs
                    ' checking. A blank or whitespace-only ID is not accepted.
                    If Not project.ProjectID Is Nothing AndAlso project.ProjectID.Trim() <> "" Then
                        projectID = project.ProjectID
                    End If
                End If

                If String.IsNullOrEmpty(projectID) Then
                    Dim symeniaModel As New SYMENIAProjectAndModel
                    ' Last fallback: the ID is worked out from the file path and this model's
                    ' ModelID.
                    projectID = symeniaModel.GetProjectIDFromModelFilePath(modelPath, Me.ModelID)
                End If

                ' Whitespace-only results are stored as "", so ProjectID ends as a real ID or ""
                ' for svm paths. ProjectParentPath relies on "" meaning no project.
                If Not projectID Is Nothing AndAlso projectID.Trim() <> "" Then
                    Me.ProjectID = projectID
                Else
                    ' "" rather than Nothing is stored when no ID was found.
                    Me.ProjectID = ""
                End If
            End If
        End Sub

        Public Function GetProjectSetting(modelPath As String) As SYMENIAProjectAndModel.OneProject
            ' A new OneProject is created before the lookup, so the caller gets an object back
            ' even when the database holds no matching project.
            Dim oneSQliteInfoStr As SYMENIAProjectAndModel.OneProject = New SYMENIAProjectAndModel.OneProject()
            oneSQliteInfoStr.GetOneProjectFromDB(Me.ModelGUID, modelPath, SVManagerDBFunctions.SQLite)
            Return oneSQliteInfoStr
        End Function

        ''' <summary>
        ''' Only acts on paths ending in ".svm" and only once the global config is loaded; otherwise
        ''' the model keeps its GUID unchanged. It checks the project database to find out whether
        ''' this GUID already belongs to another file, and gives a copied file a GUID of its own.
        ''' </summary>
        Public Sub CheckModelGUIDIdentical(modelPath As String)
            If modelPath.ToUpper.EndsWith(".SVM", StringComparison.OrdinalIgnoreCase) Then
                If Not GlobalSettings.SYMENIA_Config Is Nothing Then

                    Try

                        ' Compared against the stored path's file name further down; folder and
                        ' extension are ignored.
                        Dim filename As String = Path.GetFileNameWithoutExtension(modelPath)
                        Dim previousFilepath As String = ""
                        Dim previousFileName As String = ""
                        ' Starts as Guid.Empty and is only meaningful after GetOneModelID reports
                        ' a record.
                        Dim previousGUID As Guid = Guid.Empty

                        ' when SOLROTOR creates child models it will create new copy of model GUID.
                        ' The following IF conditions will treate the child model as an independent model. 
                        ' it will look for the GUID in the previous models, if found and the file name is different then it will 
                        ' recreate a new GUID and treat it as a new model.

                        isUnique = True
                        If SVManagerDBFunctions.GetOneModelID(ModelGUID, modelPath, previousFilepath, previousGUID, SVManagerDBFunctions.SQLite) Then
                            ' Branch order matters. An exact path-and-GUID match comes first. The
                            ' second branch is therefore reached only when the GUID matches but
                            ' the path differs. The third is reached only when the GUIDs differ.
                            If modelPath = previousFilepath AndAlso ModelGUID = previousGUID Then
                                isUnique = True
                            ElseIf ModelGUID = previousGUID Then
                                previousFileName = Path.GetFileNameWithoutExtension(previousFilepath)
                                ' Only the file name without folder and extension is compared. A
                                ' model moved to another folder under the same name keeps its
                                ' GUID.
                                If filename = previousFileName Then
                                    isUnique = False
                                Else
                                    ' Same GUID under a different file name means the file is a
                                    ' copy, such as an SOLROTOR child model. It gets a new GUID so both
                                    ' files are tracked separately, and isGUIDChanged tells later
                                    ' code that the identity moved.
                                    ModelGUID = Guid.NewGuid()
                                    isGUIDChanged = True
                                    isUnique = True
                                End If
                            ElseIf modelPath = previousFilepath AndAlso Path.GetFileName(Application.ExecutablePath).ToUpper() <> "PLAXISLEMANAGER.EXE" Then
                                'a model with the same name is found in DB
                                'but it is not sure whether two models have the same GUID
                                'here it be a potential case that due to corruption, GUID of a model is changed but not updated to DB. It will be noticed. therefore this system is not highly secured.
                                ModelGUID = previousGUID
                                ' The altered-GUID warning is logged only in QAQC mode; otherwise
                                ' the GUID is replaced silently.
                                If GlobalSettings.SYMENIA_Config.QAQC Then
                                    LogManager.GetCurrentClassLogger.Log(LogLevel.Warn, GlobalSettings.Language.Translate("TR_ModelGUID{param1}HasBeenAlteredSinceLastScan", filename, Nothing, Nothing, Nothing, Nothing))
                                End If
                            End If
                        End If

                    Catch ex As Exception

                        ' Any failure in the lookup is shown to the user and swallowed. The caller
                        ' carries on with whatever ModelGUID holds at that point.
                        MessageBox.Show(ex.ToString, "Check Model ID", MessageBoxButtons.OK, MessageBoxIcon.Error)

                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' No validation is done. "" means the model has no project, and ProjectParentPath then
        ''' returns "".
        ''' </summary>
        Public Property ProjectID As String
            Get
                Return strProjectID
            End Get
            Set(value As String)
                strProjectID = value
            End Set
        End Property

        ''' <summary>
        ''' Computed from the database on every read and never saved.
        ''' </summary>
        <XmlIgnore>
        Public ReadOnly Property ProjectParentPath As String
            Get
                ' No project means no parent path, and the database is not touched.
                If ProjectID = "" Then Return ""
                If SVManagerDBFunctions.SQLite Is Nothing Then
                    ' This property creates the shared SQLite connection when it is missing.
                    ' GetProjectSetting and CheckModelGUIDIdentical pass
                    ' SVManagerDBFunctions.SQLite as it stands.
                    SVManagerDBFunctions.SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
                End If
                Dim projPath As String = ""
                Dim modelPath As String = ""
                ' Guid.Empty; it only receives the GUID found and is not used afterwards.
                Dim NULL_GUID As New Guid()
                ' The result flag is ignored. If no path comes back, modelPath stays "", no folder
                ' can match, and "" is returned.
                SVManagerDBFunctions.GetOneModelID(Me.ModelGUID, "", modelPath, NULL_GUID, SVManagerDBFunctions.SQLite)
                If String.IsNullOrEmpty(modelPath) Then Return ""
                Dim root As String = Path.GetPathRoot(modelPath)
                ' root.Count is the root's length, so the drive or share root is cut off before
                ' splitting on either separator character.
                Dim components As String() = modelPath.Substring(root.Count).Split(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)

                ' Searching from the end picks the deepest folder whose name equals ProjectID
                ' exactly, with case sensitivity. Example: path C:\Work\P1\Models\P1\m.svm with
                ' ProjectID P1 gives C:\Work\P1\Models\P1, not C:\Work\P1.
                For i As Integer = components.Length - 1 To 0 Step -1
                    If components(i) = strProjectID Then
                        ' Path.Combine joins the folders up to and including the match, and the
                        ' root is prepended as a plain string.
                        projPath = root + Path.Combine(components.Take(i + 1).ToArray)
                        Exit For
                    End If
                Next

                Return projPath
            End Get
        End Property

        ''' <summary>
        ''' Saved under the element name Model_ID.
        ''' </summary>
        <XmlElement("Model_ID")>
        Public Property ModelID As String
            Get
                Return strProblemID
            End Get
            Set(value As String)
                strProblemID = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the execution date of the solver currently selected, so the same
        ''' property maps to a different field after the solver changes.
        ''' </summary>
        Public Property DateExecuted() As Date
            Get
                Select Case CurrentSolver()
                    Case GlobalSettings.SOLVER.FlexPDE
                        Return FlexPDEDateExecuted
                    Case GlobalSettings.SOLVER.FEHM
                        Return FEHMDateExecuted
                    Case GlobalSettings.SOLVER.GP
                        Return GPDateExecuted
                    ' Any solver not listed, SEISMIC included, shares the FlexPDE date.
                    Case Else
                        Return FlexPDEDateExecuted
                End Select
            End Get
            Set(value As Date)
                Select Case CurrentSolver()
                    Case GlobalSettings.SOLVER.FlexPDE
                        FlexPDEDateExecuted = value
                    Case GlobalSettings.SOLVER.FEHM
                        FEHMDateExecuted = value
                    Case GlobalSettings.SOLVER.GP
                        GPDateExecuted = value
                    Case Else
                        FlexPDEDateExecuted = value
                End Select

            End Set
        End Property


        Public Property TotalRunTime() As Double
            Get
                ' A solver with no case below reads 0, and a value set for it is dropped.
                Dim prevProcessTime As Double
                Select Case CurrentSolver()
                    Case GlobalSettings.SOLVER.FlexPDE
                        prevProcessTime = FlexPDETotalRunTime
                    Case GlobalSettings.SOLVER.FEHM
                        prevProcessTime = FEHMTotalRunTime
                    ' GP and SEISMIC share one run-time field.
                    Case GlobalSettings.SOLVER.GP, GlobalSettings.SOLVER.SEISMIC
                        prevProcessTime = GPTotalRunTime
                End Select
                Return prevProcessTime
            End Get
            Set(value As Double)

                Select Case CurrentSolver()
                    Case GlobalSettings.SOLVER.FlexPDE
                        FlexPDETotalRunTime = value
                    Case GlobalSettings.SOLVER.FEHM
                        FEHMTotalRunTime = value
                    Case GlobalSettings.SOLVER.GP, GlobalSettings.SOLVER.SEISMIC
                        ' SEISMIC analysis must provide the runtime in the GOTHMPoreType Hashtable
                        GPTotalRunTime = value
                End Select
            End Set
        End Property

        ''' <summary>
        ''' -1 marks "no time recorded" here and in FlexPDETotalRunTime. Both getter and setter move
        ''' a legacy EvneRa time that was stored in the FlexPDE field, so reading this property can
        ''' change FlexPDETotalRunTime. ModelProcessDetailsList must not be Nothing whenever the
        ''' stored value is -1.
        ''' </summary>
        Public Property EvneRaTotalRunTime() As Double
            Get
                ' Going to be now stored in total run time of the model-- for legacy reasons keeping for now.
                If _EvneRaTotalRunTime = -1 AndAlso ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.EVNERA) AndAlso Not FlexPDETotalRunTime = -1 Then
                    _EvneRaTotalRunTime = FlexPDETotalRunTime
                    ' The FlexPDE field is cleared only when EVNERA is the model's sole process.
                    ' Example: FlexPDE 12.5, list {EVNERA} gives EvneRa 12.5 and FlexPDE -1.
                    ' With a second process in the list, FlexPDE keeps 12.5 as well.
                    If ModelProcessDetailsList.Count = 1 Then
                        FlexPDETotalRunTime = -1
                    End If
                End If
                Return _EvneRaTotalRunTime
            End Get
            Set(value As Double)
                ' Assigning -1 immediately re-runs the migration, so -1 stays only if there is no
                ' FlexPDE time to take over.
                _EvneRaTotalRunTime = value
                ' Going to be now stored in total run time of the model-- for legacy reasons keeping for now.
                If _EvneRaTotalRunTime = -1 AndAlso ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.EVNERA) AndAlso Not FlexPDETotalRunTime = -1 Then
                    _EvneRaTotalRunTime = FlexPDETotalRunTime
                    If ModelProcessDetailsList.Count = 1 Then
                        FlexPDETotalRunTime = -1
                    End If
                End If
            End Set
        End Property

        '2021.049; m to give warning when the slope mesh lines go above 100000
        <XmlIgnore>
        Public Property GTMeshTimerWarning() As Boolean

            Get
                Return _showMeshTimerAlert
            End Get
            Set(value As Boolean)
                _showMeshTimerAlert = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a new typed copy; changes to it do not reach ModelProcessDetailsList. Each item
        ''' is cast to SYMENIA_SOFTWARE, so a non-enum entry throws, and a Nothing list throws too.
        ''' </summary>
        Public Function ModelProcessDetailsTypeList() As List(Of GlobalSettings.SYMENIA_SOFTWARE)
            Dim res As New List(Of GlobalSettings.SYMENIA_SOFTWARE)
            For i As Integer = 0 To ModelProcessDetailsList.Count - 1
                res.Add(CType(ModelProcessDetailsList.Item(i), GlobalSettings.SYMENIA_SOFTWARE))
            Next
            Return res
        End Function

        Public Property DAT_StressConversionChoice As SYMENIAInitialConditions.STRESS_CONVERSION_CHOICE
            Get
                Return _DATStressConversionChoice
            End Get
            Set(value As SYMENIAInitialConditions.STRESS_CONVERSION_CHOICE)
                _DATStressConversionChoice = value
            End Set
        End Property

        Public Property DAT_CoordinateConversionChoice As SYMENIAInitialConditions.COORDINATE_CONVERSION_CHOICE
            Get
                Return _DATCoordinateConversionChoice
            End Get
            Set(value As SYMENIAInitialConditions.COORDINATE_CONVERSION_CHOICE)
                _DATCoordinateConversionChoice = value
            End Set
        End Property

        Public Property TransientProblem As Boolean
            Get
                Return _TransientProblem
            End Get
            Set(value As Boolean)
                _TransientProblem = value
            End Set
        End Property

        Public Property SeismicResponses As Boolean
            Get
                Return _SeismicRespones
            End Get
            Set(value As Boolean)
                _SeismicRespones = value
            End Set
        End Property
        Public Property TutorialManual() As Boolean
            Get
                Return _TutorialManual
            End Get
            Set(value As Boolean)
                _TutorialManual = value
            End Set
        End Property


        Public Property VerificationManual() As Boolean
            Get
                Return _VerificationManual
            End Get
            Set(value As Boolean)
                _VerificationManual = value
            End Set
        End Property

        Public Property ExampleManual() As Boolean
            Get
                Return _ExampleManual
            End Get
            Set(value As Boolean)
                _ExampleManual = value
            End Set
        End Property

        Public Property NotValidFlexPDEStudent() As Boolean
            Get
                Return _NotValidFlexPDEStudent
            End Get
            Set(value As Boolean)
                _NotValidFlexPDEStudent = value
            End Set
        End Property

        Public Property ForVerification As Boolean
            Get
                Return _ForVerification
            End Get
            Set(value As Boolean)
                _ForVerification = value
            End Set
        End Property

        Public Property DistributionModel As Boolean
            Get
                Return _DistributionModel
            End Get
            Set(value As Boolean)
                _DistributionModel = value
            End Set
        End Property

        Public Property GSELicense() As String
            Get
                Return _GSE
            End Get
            Set(value As String)
                _GSE = value
            End Set
        End Property

        Public Property AdvancedLicense() As String
            Get
                Return _AdvancedLicense
            End Get
            Set(value As String)
                _AdvancedLicense = value
            End Set
        End Property

        Public Property FEMVerificationReference() As GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX
            Get
                Return _FEMVerificationReference
            End Get
            Set(value As GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX)
                _FEMVerificationReference = value
            End Set
        End Property

    End Class 'SYMENIAFrontEndModelSource

End Namespace
