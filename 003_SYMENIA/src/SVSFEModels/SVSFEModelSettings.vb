' Holds the project-wide settings object saved with a model: per-product settings blocks, units,
' offsets, the stage list, solver and mesh options, output-selection data and custom definition
' sections. Constructors create only the product blocks named by a software ID or process list, so
' other blocks stay Nothing and callers must check them. Stage helpers add the stage durations to
' ModelSettings.StartTime, rounding to 4 decimals, and map a time back to a stage. Reset_* methods
' write fixed defaults chosen by system type, transient flag and FlexPDE_Version.
' RebuildFeatureKeywordList writes a comma-joined keyword string into ModelSettings.Features,
' using terms that the shared AllAvailableKeywords also returns.
Imports SYMENIA.Shared
Imports SYMENIA.SVSFEModels.ClimateBC
Imports SYMENIA.SVSFEModels.General
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.ObsaLor
Imports SYMENIA.SOLROTOR
Imports SYMENIA.SVSFEModels.SVFlux
Imports SYMENIA.SYMENIAEntities

Namespace SVSFEModels
    ''' <summary>
    ''' Marked Serializable and shaped for XmlSerializer: public read/write properties and fields
    ''' become XML elements unless marked XmlIgnore, and several carry explicit element names that
    ''' saved files are read by, so changing those names stops existing files from loading those
    ''' values. Product settings blocks are Nothing unless Initialize created them or a setter or
    ''' deserialization supplied them.
    ''' </summary>
    <Serializable> Public Class SVSFEModelSettings

#Region " Terms "


        ''' <summary>
        ''' Keyword texts shared by AllAvailableKeywords and RebuildFeatureKeywordList. Many of them
        ''' are also written as string literals inside RebuildFeatureKeywordList (for example
        ''' ",Consolidation" and ",Water Table"), so changing a text here must be matched there, or
        ''' Features will hold terms that the full keyword list lacks.
        ''' </summary>
        Const KW_1D = "1D"
        Const KW_1D_HORIZONTAL = "1D Horizontal"
        Const KW_1D_VERTICAL = "1D Vertical"
        Const KW_2D = "2D"
        Const KW_3D = "3D"
        Const KW_AXISYMMETRIC = "Axisymmetric"
        Const KW_BEDDING As String = "Bedding Guides"
        Const KW_CLIMATIC_COUPLING = "Climatic Coupling"
        Const KW_CONSOLIDATION = "Consolidation"
        Const KW_COUPLED = "Coupled"
        Const KW_DEFAULT_SLOPE_LIMITS = "Default Slope Limits"
        Const KW_DYNAMIC = "Dynamic"
        Const KW_DISTRIBUTED_LOAD = "Distributed Load"
        Const KW_EVAPORATION = "Evaporation"
        Const KW_EVAPOTRANSPIRATION = "Evapotranspiration"
        Const KW_FEHM = "FEHM"
        Const KW_FLEXPDE = "FlexPDE"
        Const KW_KULHAWY = "Kulhawy"
        Const KW_LINE_LOAD = "Line Load"
        Const KW_MANUAL_SLOPE_LIMITS = "Manual Slope Limits"
        Const KW_SOLROTOR = "SOLROTOR"
        Const KW_PRECIPITATION = "Precipitation"
        Const KW_PLAN = "Plan"
        Const KW_POINT_LOAD = "Point Load"
        Const KW_PROBABILITY = "Probability"
        Const KW_QUAD_MESH = "Quad Mesh"
        Const KW_SAFE = "SAFE"
        Const KW_SECONDARY_SLOPE_LIMITS = "Secondary Slope Limits"
        Const KW_SENSITIVITY = "Sensitivity"
        Const KW_SLOPE_SUPPORTS = "Slope Supports"
        Const KW_STAGED = "Staged"
        Const KW_STEADY_STATE = "Steady-State"
        Const KW_SUPPORTS = "Supports"
        Const KW_SVCORE = "SVCore"
        Const KW_TRANSIENT = "Transient"
        Const KW_WATER_TABLE = "Water Table"

        ''' <summary>
        ''' Slip direction terms; RebuildFeatureKeywordList adds one of them only for slope models
        ''' that are not 3D with rotation enabled.
        ''' </summary>
        Const KW_SLOPE_LEFT2RIGHT = "Left to Right"
        Const KW_SLOPE_RIGHT2LEFT = "Right to Left"

        ''' <summary>
        ''' Slip surface shape terms. For non-3D slope models the composite flag wins over the slip
        ''' type, so at most one of these three is appended.
        ''' </summary>
        Const KW_SLIP_CIRCULAR = "Circular"
        Const KW_SLIP_COMPOSITE = "Composite Circular"
        Const KW_SLIP_NONCIRCULAR = "Non-Circular"

        ''' <summary>
        ''' Analysis-method terms. RebuildFeatureKeywordList picks them by index into
        ''' blnAnalysisMethodSelected, and the index order does not follow the order of these
        ''' constants (index 4 gives KW_ENGINEER_1 and is tested before index 1), so keep that index
        ''' mapping in step when editing this list.
        ''' </summary>
        Const KW_ORDINARY = "Ordinary/Fellenius"
        Const KW_ENGINEER_1 = "Corps of Engineers 1"
        Const KW_ENGINEER_2 = "Corps of Engineers 2"
        Const KW_BISHOP = "Bishop"
        Const KW_LOWE_KARAFIATH = "Lowe-Karafiath"
        Const KW_JANBU = "Janbu"
        Const KW_SPENCER = "Spencer"
        Const KW_MORGENSTERN_PRICE = "Morgenstern-Price"
        Const KW_GLE = "GLE"
        Const KW_SARMA = "Sarma"

        ''' <summary>
        ''' Spatial variability terms, chosen by SpatialVariabilityType One_D or Two_D; any other
        ''' value adds neither.
        ''' </summary>
        Const KW_SPATIAL_1D = "1D Spatial"
        Const KW_SPATIAL_2D = "2D Spatial"

        ''' <summary>
        ''' Added only for 3D slope models whose RotationEnabled flag is set.
        ''' </summary>
        Const KW_ORIENTATIONS As String = "Orientation Analysis"

        ''' <summary>
        ''' KW_SARMANV and KW_JANBUGEN come from analysis-method indices 13 and 3; KW_WEDGES applies
        ''' only to 3D slope models with blnChecked_Wedges set.
        ''' </summary>
        Const KW_SARMANV As String = "Sarma NV"
        Const KW_JANBUGEN As String = "Janbu Gen"
        Const KW_WEDGES As String = "Wedges"

        ''' <summary>
        ''' Each of these comes from a single check: blnChecked_GeneralSurfaces (3D only),
        ''' blnOptimize, an SVHEAT climate condition in use, blnApplyRapidDrawDown, and a design
        ''' standard other than NONE.
        ''' </summary>
        Const KW_WEAKSURFACES As String = "Weak Surfaces"
        Const KW_SLIPSHAPEOPTIMIZATION As String = "Slip Shape Optimization"
        Const KW_SVHEATCLIMATE As String = "Thermal Climate"
        Const KW_DUNCANRAPIDDRAWDOWN As String = "Duncan Rapid Drawdown"
        Const KW_DESIGNSTANDARD As String = "Design Standard"


#End Region

#Region " Data Members "

        ''' <summary>
        ''' The folder paths live here, but their properties are XmlIgnore, so they are not written
        ''' to the saved file and must be set again after loading.
        ''' </summary>
        Private _Source_File_Path As String

        Private _Results_File_Path As String
        ''' <summary>
        ''' Coordinate offsets stored with the model; nothing in this class applies them.
        ''' </summary>
        Private _X_OffSet As Double
        Private _Y_OffSet As Double
        ''' <summary>
        ''' Metric for new settings; a loaded file overwrites it through UnitType.
        ''' </summary>
        Private _unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _units As New GeneralDEF.UNITS
        Private _modelOptions As New SYMENIAModelOptions
        Private _ModelSettings As New GeneralDEF.G_MODEL_SETTINGS
        Private _PdfSettings As New GeneralDEF.PDF_SETTINGS
        ''' <summary>
        ''' Defaults to True and is serialized under the element name Show_3D_Slicing_GroupBox.
        ''' </summary>
        Private _ShowSlicingGroupBox As Boolean = True
        ''' <summary>
        ''' Per-product settings blocks. Each stays Nothing until Initialize runs with its software
        ''' ID or a setter assigns it, so code that reads a block for a product not in the model
        ''' must handle Nothing.
        ''' </summary>
        Private _fluxModelSettings As SVFlux.SVFluxModelSettings
        Private _chemModelSettings As ChemFlux.ChemModelSettings
        Private _heatModelSettings As SVHeat.HeatModelSettings
        Private _airModelSettings As SVAirFlow.AirFlowModelSettings
        Private _solidModelSettings As SVSolid.SolidModelSettings
        Private _slpModelSettings As EvneRa.Common.AnalysisSettings
        Private _seismicModelSetings As SVSeismic.SeismicModelSettings
        Private _selectData As New GeneralDEF.SELECT_DATA
        ''' <summary>
        ''' Created only for SVFLUX in Initialize; its property is XmlIgnore, so XmlSerializer never
        ''' writes it as part of this object.
        ''' </summary>
        Private _PESTModelSettings As SVSPESTModuleSettings

        ''' <summary>
        ''' Serialized as a plain public field; ShowPEST beside it is XmlIgnore and so comes back
        ''' False after every load.
        ''' </summary>
        Public PESTOption As Boolean = False
        <Xml.Serialization.XmlIgnore()> Public ShowPEST As Boolean = False

        'added this field to help convert older project that uses the default definitions, custom plot section, monitor section, 
        ' output file sections to the custom definitions
        Private _CustomPlotSection As GeneralDEF.CUSTOM_DEFINITIONS
        ''' <summary>
        ''' Each custom section is created on first read of its XmlIgnore property or on a Nothing
        ''' assignment, and is serialized only through the matching ...FromSVM property, which hides
        ''' it when all four of its fields are empty.
        ''' </summary>
        Private _CustomMonitorSection As GeneralDEF.CUSTOM_DEFINITIONS
        Private _CustomOutputFiles As GeneralDEF.CUSTOM_DEFINITIONS
        Private _CustomSelectSection As GeneralDEF.CUSTOM_DEFINITIONS
        ''' <summary>
        ''' The general custom definition block, with the same lazy creation and XML pairing as the
        ''' section fields above.
        ''' </summary>
        Private _CustomDefinitions As GeneralDEF.CUSTOM_DEFINITIONS

        ''' <summary>
        ''' Created only when Initialize runs for SVSOLID; Nothing otherwise.
        ''' </summary>
        Public SkemptionFunctionInfo As SVSolid.SkemptonFunctions

        ''' <summary>
        ''' Threshold entries matched by variable ID and software ID in Get_VarThreshold and
        ''' Get_VarThresholdPresent; every XML item must be a VARIABLES_THRESHHOLD. Initialize
        ''' replaces it with an empty list for every product except EVNERA and SVSEISMIC, so a model
        ''' with only those two keeps it Nothing.
        ''' </summary>
        <Xml.Serialization.XmlArray("SVSolid_Threshold_Variables_List"),
         Xml.Serialization.XmlArrayItem("SVSolid_Threshold_Variable", GetType(GeneralDEF.VARIABLES_THRESHHOLD))>
        Public ThreshholdVariableList As System.Collections.ArrayList

#Region "FLUX MODEL SPECIFIC"

        ''' <summary>
        ''' Climate boundary condition list, created by Initialize for SVFLUX, SVAIRFLOW and SVHEAT;
        ''' RebuildFeatureKeywordList walks it to decide the climate keywords.
        ''' </summary>
        Private _CBCList As System.Collections.ArrayList
        ''' <summary>
        ''' Plain integer defaulting to 0 and exposed through CBCDominant; this class only stores
        ''' it.
        ''' </summary>
        Private _CBCDominant As Integer = 0

#End Region

        ''' <summary>
        ''' Created with the settings object, unlike GeoProMeshSettings below, which stays Nothing
        ''' until assigned; RebuildFeatureKeywordList checks GeoProMeshSettings for Nothing before
        ''' reading ElementType.
        ''' </summary>
        Public FlexPDEMeshSettings As New FlexPDE.MeshSettings
        Public GeoProMeshSettings As MESH_SETTINGS

        ''' <summary>
        ''' Zero by default; this class only stores it.
        ''' </summary>
        Public StageIndexSelected As Integer = 0
        ''' <summary>
        ''' Ordered stage list. Nothing and an empty list both count as no stages in TotalStages and
        ''' the stage-time methods; Get_StageTimes takes the zero-based position in this list as its
        ''' stage ID.
        ''' </summary>
        Public StageInfoList As Generic.List(Of GeneralDEF.MODEL_STAGE_SETTINGs)

        ''' <summary>
        ''' Starts as Nothing; RebuildFeatureKeywordList lists slip-plane search methods only when
        ''' both this and the model's SlipPlanes are present.
        ''' </summary>
        Public SolrotorSettings As SOLROTOR.Settings = Nothing

#End Region

#Region "FEHM Settings"

        ''' <summary>
        ''' The getter never returns Nothing: a Nothing field, whether never set or set to Nothing,
        ''' is replaced by a new default instance on read. Because reading creates it, XmlSerializer
        ''' writes this element even for a model that never used it.
        ''' </summary>
        Private _fehmSettings As SVSFEHMSettings
        Public Property FEHMSettings As SVSFEHMSettings
            Get
                If _fehmSettings Is Nothing Then
                    _fehmSettings = New SVSFEHMSettings
                End If
                Return _fehmSettings
            End Get
            Set(value As SVSFEHMSettings)
                _fehmSettings = value
            End Set
        End Property


#End Region

#Region "FEHM Output settings"

        ''' <summary>
        ''' Same lazy pattern as FEHMSettings: reading always yields an instance, and a Nothing
        ''' assignment is replaced by defaults on the next read.
        ''' </summary>
        Private _fehmOutputSettings As SVSFEHMOutputSettings
        Public Property FEHMOutputSettings As SVSFEHMOutputSettings
            Get
                If _fehmOutputSettings Is Nothing Then
                    _fehmOutputSettings = New SVSFEHMOutputSettings
                End If
                Return _fehmOutputSettings
            End Get
            Set(value As SVSFEHMOutputSettings)
                _fehmOutputSettings = value
            End Set
        End Property

#End Region

#Region "GPSolver Settings"

        ''' <summary>
        ''' Same lazy pattern, so callers can read the solver options without a Nothing check.
        ''' </summary>
        Private _gpsolverSettings As SVSGPSolverSettings
        Public Property GPSolverSettings As SVSGPSolverSettings
            Get
                If _gpsolverSettings Is Nothing Then
                    _gpsolverSettings = New SVSGPSolverSettings
                End If
                Return _gpsolverSettings
            End Get
            Set(value As SVSGPSolverSettings)
                _gpsolverSettings = value
            End Set
        End Property


#End Region


#Region " Constructors "

        ''' <summary>
        ''' Parameterless constructor, the form XmlSerializer needs to create the object; it
        ''' initializes only the product block for the running GlobalSettings.SoftwareID. On load,
        ''' values read from XML then replace or add to what this created.
        ''' </summary>
        Sub New()


            Call Initialize(GlobalSettings.SoftwareID)

        End Sub

        ''' <summary>
        ''' Each listed process gets its own per-product settings, and products not listed keep
        ''' Nothing. Entries must be boxed SYMENIA_SOFTWARE values or DirectCast throws. An empty
        ''' list initializes nothing.
        ''' </summary>
        Sub New(ModelProcessDetailsList As ArrayList)
            Dim modelObjectProcessID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
            For iProcess As Integer = 0 To ModelProcessDetailsList.Count - 1
                modelObjectProcessID = DirectCast(ModelProcessDetailsList(iProcess), GlobalSettings.SYMENIA_SOFTWARE)
                Call Initialize(modelObjectProcessID)
            Next
        End Sub

        ''' <summary>
        ''' Unknown IDs, including NULL, change nothing. ThreshholdVariableList and the CBC list are
        ''' replaced by new empty lists for each product that uses them, so a later call discards
        ''' earlier contents. EVNERA and SVSEISMIC create neither list.
        ''' </summary>
        Private Sub Initialize(softwareID As GlobalSettings.SYMENIA_SOFTWARE)
            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX


                    _fluxModelSettings = New SVFlux.SVFluxModelSettings
                    ' Assigned through the CBCList property rather than the field as the other
                    ' branches do; the setter only stores the value, so the result is the same.
                    CBCList = New ArrayList
                    ThreshholdVariableList = New ArrayList


                    ' Only SVFLUX gets PEST settings; for every other product PESTModelSettings
                    ' stays Nothing unless assigned.
                    _PESTModelSettings = New SVSPESTModuleSettings

                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX

                    _chemModelSettings = New ChemFlux.ChemModelSettings
                    ThreshholdVariableList = New ArrayList

                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW

                    _airModelSettings = New SVAirFlow.AirFlowModelSettings
                    _CBCList = New ArrayList
                    ThreshholdVariableList = New ArrayList

                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT

                    _heatModelSettings = New SVHeat.HeatModelSettings
                    _CBCList = New ArrayList
                    ThreshholdVariableList = New ArrayList

                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID


                    _solidModelSettings = New SVSolid.SolidModelSettings
                    ' SVSOLID also gets SkemptionFunctionInfo, which no other product creates.
                    SkemptionFunctionInfo = New SVSolid.SkemptonFunctions
                    ThreshholdVariableList = New ArrayList

                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA

                    ' EVNERA and SVSEISMIC create only their own block and leave
                    ' ThreshholdVariableList as it was, which matters for Get_VarThreshold when no
                    ' other product has created that list.
                    _slpModelSettings = New EvneRa.Common.AnalysisSettings

                Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC

                    _seismicModelSetings = New SVSeismic.SeismicModelSettings

                Case Else

            End Select
        End Sub

#End Region


#Region " Public Functions "

        Public Sub clear()

        End Sub

        ''' <summary>
        ''' Counts StageInfoList entries, giving 0 when it is Nothing; ConstructionModel relies on
        ''' this to treat a missing list and a single stage alike.
        ''' </summary>
        Public Function TotalStages() As Integer
            If StageInfoList IsNot Nothing Then
                Return StageInfoList.Count
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns through ByRef arguments the start and end of the zero-based stage intStageID by
        ''' summing stage durations onto ModelSettings.StartTime. Example: StartTime 0 and durations
        ''' 10, 20, 30 with intStageID 1 give start 10 and end 30. An ID that matches no position
        ''' leaves both at the final end time (60 here); with no stages, start is the rounded
        ''' StartTime and end is fixed at 1.0.
        ''' </summary>
        Public Sub Get_StageTimes(ByVal intStageID As Integer, ByRef startTime As Double, ByRef endTime As Double)

            startTime = Math.Round(ModelSettings.StartTime, 4)
            If Not StageInfoList Is Nothing AndAlso StageInfoList.Count > 0 Then
                Dim theStage As GeneralDEF.MODEL_STAGE_SETTINGs
                For I = 0 To StageInfoList.Count - 1
                    theStage = StageInfoList(I)

                    ' Rounding the running sum to 4 decimals at every step keeps these values
                    ' identical to those Get_StageStartTimes and Get_StageEndTimes compute the
                    ' same way.
                    endTime = Math.Round(startTime + theStage.Duration, 4)
                    ' The end time is set before this check, so on exit both outputs describe
                    ' stage I; startTime moves on only when the loop continues.
                    If I = intStageID Then
                        Exit Sub
                    End If
                    startTime = endTime
                Next
            Else
                endTime = 1.0
            End If
        End Sub

        ''' <summary>
        ''' Returns one start time per stage: the rounded StartTime followed by each running sum of
        ''' durations before the last stage. StartTime 0 with durations 10, 20, 30 gives 0, 10, 30.
        ''' With no stages the list is empty, which Get_StageFromTime_Transient maps to stage 1.
        ''' </summary>
        Public Function Get_StageStartTimes() As List(Of Double)
            Dim stageTimes As New List(Of Double)

            Dim startTime As Double = Math.Round(ModelSettings.StartTime, 4)
            If Not StageInfoList Is Nothing AndAlso StageInfoList.Count > 0 Then
                Dim theStage As GeneralDEF.MODEL_STAGE_SETTINGs
                For I = 0 To StageInfoList.Count - 1
                    theStage = StageInfoList(I)

                    stageTimes.Add(startTime)
                    startTime = Math.Round(startTime + theStage.Duration, 4)
                Next

            End If
            Return stageTimes
        End Function

        ''' <summary>
        ''' Returns stage boundaries rather than one value per stage: the first entry is the rounded
        ''' StartTime and each stage adds its rounded end, so the list has TotalStages() + 1
        ''' entries. StartTime 0 with durations 10, 20, 30 gives 0, 10, 30, 60; with no stages it
        ''' holds only the start time.
        ''' </summary>
        Public Function Get_StageEndTimes() As List(Of Double)
            Dim stageTimes As New List(Of Double)

            Dim startTime As Double = Math.Round(ModelSettings.StartTime, 4)
            stageTimes.Add(startTime)

            Dim endTime As Double = startTime
            If Not StageInfoList Is Nothing AndAlso StageInfoList.Count > 0 Then
                Dim theStage As GeneralDEF.MODEL_STAGE_SETTINGs
                For I = 0 To StageInfoList.Count - 1
                    theStage = StageInfoList(I)

                    endTime = Math.Round(endTime + theStage.Duration, 4)
                    stageTimes.Add(endTime)
                Next

            End If
            Return stageTimes
        End Function

        ''' <summary>
        ''' Maps a time to a one-based stage number from Get_StageStartTimes: stage I + 1 covers
        ''' [start I, start I + 1). With starts 0, 10, 30, time 15 gives 2 and time 45 gives 3. A
        ''' time that falls in no interval, whether at or after the last start or before the first,
        ''' returns the stage count, and a model without stages returns 1.
        ''' </summary>
        Public Function Get_StageFromTime_Transient(ByVal theTime As Double) As Integer

            Dim stageStartTimes As List(Of Double) = Me.Get_StageStartTimes
            If Not IsNothing(stageStartTimes) AndAlso stageStartTimes.Count > 0 Then
                ' Rounding both sides to 4 decimals means a time that rounds onto a boundary, such
                ' as 10.00001, lands in the later stage, matching how the boundaries themselves
                ' were rounded.
                theTime = Math.Round(theTime, 4)

                ' Runs to Count - 2 because each step compares with the next start; the last stage
                ' has no upper bound and is covered by the return after the loop.
                For I = 0 To stageStartTimes.Count - 2
                    Dim thisTime As Double = Math.Round(stageStartTimes(I), 4)
                    Dim nextTime As Double = Math.Round(stageStartTimes(I + 1), 4)
                    If theTime >= thisTime AndAlso theTime < nextTime Then
                        Return I + 1
                    End If
                Next
                Return stageStartTimes.Count
            Else
                Return 1
            End If
        End Function

        ''' <summary>
        ''' Returns the zero-based index of the depositional layer whose [time, EndTime) interval
        ''' holds theTime, the layer count if none does, and 0 when there is no filling data.
        ''' svDataSource and its Pseudo3DModel must not be Nothing. Example: layers [0,5) and [5,9)
        ''' give 1 for time 5 and 2 for time 9.
        ''' </summary>
        Public Function Get_StageFromTime_Pseudo3Danalysis(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTime As Double) As Integer
            If svDataSource.Pseudo3DModel.DepositionalFillingData Is Nothing Then
                Return 0
            End If

            For iLayer As Integer = 0 To svDataSource.Pseudo3DModel.DepositionalFillingData.Count - 1
                If theTime >= svDataSource.Pseudo3DModel.DepositionalFillingData.Item(iLayer).time AndAlso theTime < svDataSource.Pseudo3DModel.DepositionalFillingData.Item(iLayer).EndTime Then
                    Return iLayer
                End If
            Next

            Return svDataSource.Pseudo3DModel.DepositionalFillingData.Count

        End Function
        ''' <summary>
        ''' Like Get_StageFromTime_Pseudo3Danalysis but with each interval open at its start and
        ''' closed at its end, (time, EndTime]: with layers [0,5) and [5,9), time 5 gives 0 here and
        ''' 1 there. Time 0 and missing filling data both return 0, while a time inside no layer
        ''' returns -1 rather than the layer count, so callers must handle -1.
        ''' </summary>
        Public Function Get_NumLayersFromTime_Pseudo3Danalysis(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTime As Double) As Integer
            If svDataSource.Pseudo3DModel.DepositionalFillingData Is Nothing Then
                Return 0
            End If

            If theTime = 0 Then
                Return 0
            End If

            For iLayer As Integer = 0 To svDataSource.Pseudo3DModel.DepositionalFillingData.Count - 1
                If theTime > svDataSource.Pseudo3DModel.DepositionalFillingData.Item(iLayer).time AndAlso theTime <= svDataSource.Pseudo3DModel.DepositionalFillingData.Item(iLayer).EndTime Then
                    Return iLayer
                End If
            Next

            Return -1

        End Function

        ''' <summary>
        ''' Reports whether any region is marked constructed in any stage after the first, which
        ''' needs at least two stages. A region with no LayerStageSettings is skipped, as is a
        ''' surface entry that is Nothing or too short to hold the stage index. The first flagged
        ''' entry returns True.
        ''' </summary>
        Public Function ConstructionModel(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            ' Stage 0 is never examined below, so a single-stage model is never a construction
            ' model.
            If TotalStages() <= 1 Then Return False

            Dim surfaceCount As Integer = 1
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' For 3D models the count of surface entries checked is one less than the number
                ' of surfaces, so a 3D model with a single surface checks nothing and returns
                ' False.
                surfaceCount = svDataSource.SurfaceInfoList.Count - 1
            End If

            Dim layerInfo As OneRegion

            For iLayer As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                layerInfo = svDataSource.RegionInfoList(iLayer)
                If layerInfo.LayerStageSettings IsNot Nothing Then
                    ' Starts at 1, so construction flags on the first stage are ignored.
                    For iStage As Integer = 1 To TotalStages() - 1
                        ' This length check does not depend on iStage; when it fails the region is
                        ' passed over for every stage.
                        If layerInfo.LayerStageSettings.Count >= surfaceCount Then
                            For iSurface As Integer = 0 To surfaceCount - 1
                                If layerInfo.LayerStageSettings.Item(iSurface) IsNot Nothing AndAlso
                                    layerInfo.LayerStageSettings.Item(iSurface).Count > iStage AndAlso
                                    layerInfo.LayerStageSettings.Item(iSurface).Item(iStage).blnConstructed Then
                                    Return True
                                End If
                            Next
                        End If
                    Next
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Reads the stage list from svDataSource.GlobalModelSettings, not from this instance.
        ''' Steady-state problems, and transient problems with no stages, count as steady; otherwise
        ''' the first stage's bSteady decides.
        ''' </summary>
        Public Function FirstStageIsSteady(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            'first check if it a transient problem
            If Not svDataSource.TransientProblem Then
                Return True
            Else
                If svDataSource.GlobalModelSettings.StageInfoList Is Nothing OrElse svDataSource.GlobalModelSettings.StageInfoList.Count <= 0 Then
                    Return True
                End If
                Return svDataSource.GlobalModelSettings.StageInfoList(0).bSteady
            End If

        End Function

        ''' <summary>
        ''' The folder helpers append fixed subfolder names ending in a backslash to
        ''' Result_Files_Path, so that path must already end in a separator; a Nothing path
        ''' concatenates as an empty string and yields a relative folder such as input\.
        ''' </summary>
        Public Function Get_InputFolderPath() As String
            Return Me.Result_Files_Path & "input\"

        End Function

        Public Function Get_OutputFolderPath() As String
            Return Me.Result_Files_Path & "output\"
        End Function

        ''' <summary>
        ''' PEST output sits inside the folder Get_PESTFolderPath returns.
        ''' </summary>
        Public Function Get_PESTOutputFolderPath() As String
            Return Me.Result_Files_Path & "PEST\output\"
        End Function

        Public Function Get_PESTFolderPath() As String
            Return Me.Result_Files_Path & "PEST\"
        End Function

        Public Function Get_MeshFolderPath() As String
            Return Me.Result_Files_Path & "mesh\"
        End Function

        ''' <summary>
        ''' Exports go to the results folder itself, with no subfolder.
        ''' </summary>
        Public Function Get_ExportFolderPath() As String
            Return Me.Result_Files_Path

        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' Not serialized; both paths must be set by the caller after construction or loading, or
        ''' the folder helpers build paths from an empty prefix.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property Source_Files_Path As String
            Get
                Return _Source_File_Path
            End Get
            Set(ByVal value As String)
                _Source_File_Path = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore()>
        Public Property Result_Files_Path As String
            Get
                Return _Results_File_Path
            End Get
            Set(ByVal value As String)
                _Results_File_Path = value
            End Set
        End Property

        ''' <summary>
        ''' ModelOptions, units, model settings, PDF settings and select data are created with the
        ''' object, and their setters store Nothing as given, unlike the custom definition
        ''' properties, which replace Nothing with a new block.
        ''' </summary>
        Public Property ModelOptions As SYMENIAModelOptions
            Get
                Return _modelOptions

            End Get
            Set(ByVal value As SYMENIAModelOptions)
                _modelOptions = value
            End Set
        End Property

        Public Property X_OffSet As Double
            Get
                Return _X_OffSet
            End Get
            Set(ByVal value As Double)
                _X_OffSet = value
            End Set
        End Property

        Public Property Y_OffSet As Double
            Get
                Return _Y_OffSet
            End Get
            Set(ByVal value As Double)
                _Y_OffSet = value
            End Set
        End Property

        Public Property UnitType As GeneralDEF.UNIT_TYPE
            Get
                Return _unitType
            End Get
            Set(ByVal value As GeneralDEF.UNIT_TYPE)
                _unitType = value
            End Set
        End Property

        Public Property UnitS() As GeneralDEF.UNITS
            Get
                Return _units
            End Get
            Set(ByVal value As GeneralDEF.UNITS)
                _units = value
            End Set
        End Property

        ''' <summary>
        ''' The Reset_* methods and the stage-time methods read and write through this property, so
        ''' it must not be Nothing when they run.
        ''' </summary>
        Public Property ModelSettings As GeneralDEF.G_MODEL_SETTINGS
            Get
                Return _ModelSettings
            End Get
            Set(ByVal value As GeneralDEF.G_MODEL_SETTINGS)
                _ModelSettings = value
            End Set
        End Property

        Public Property PdfSettings As GeneralDEF.PDF_SETTINGS
            Get
                Return _PdfSettings
            End Get
            Set(ByVal value As GeneralDEF.PDF_SETTINGS)
                _PdfSettings = value
            End Set
        End Property

        Public Property SelectData As GeneralDEF.SELECT_DATA
            Get
                Return _selectData
            End Get
            Set(ByVal value As GeneralDEF.SELECT_DATA)
                _selectData = value
            End Set
        End Property

#Region "Flux Model Specific information"

        Public Property CBCDominant As Integer
            Get
                Return _CBCDominant
            End Get
            Set(ByVal value As Integer)
                _CBCDominant = value
            End Set
        End Property

        ''' <summary>
        ''' XmlIgnore, so XmlSerializer does not write these settings as part of this object even
        ''' though Initialize creates them for SVFLUX; only the PESTOption field goes into this
        ''' object's XML.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property PESTModelSettings As SVSPESTModuleSettings
            Get
                Return _PESTModelSettings
            End Get
            Set(ByVal value As SVSPESTModuleSettings)
                _PESTModelSettings = value
            End Set
        End Property

        ''' <summary>
        ''' The XML element name differs from the property name; loading existing files depends on
        ''' it.
        ''' </summary>
        <Xml.Serialization.XmlElement("Show_3D_Slicing_GroupBox")>
        Public Property ShowSlicingGroupBox As Boolean
            Get
                Return _ShowSlicingGroupBox
            End Get
            Set(ByVal value As Boolean)
                _ShowSlicingGroupBox = value
            End Set
        End Property


#End Region
        ''' <summary>
        ''' Each product block is written under its XmlElement name; a Nothing block is left out of
        ''' the XML, and on load the property then keeps whatever the parameterless constructor
        ''' created.
        ''' </summary>
        <Xml.Serialization.XmlElement("SVFlux_Model_Settings")>
        Public Property FluxModelSettings As SVFlux.SVFluxModelSettings
            Get
                Return _fluxModelSettings
            End Get
            Set(ByVal value As SVFlux.SVFluxModelSettings)
                _fluxModelSettings = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("ChemFlux_Model_Settings")>
        Public Property ChemModelSettings As ChemFlux.ChemModelSettings
            Get
                Return _chemModelSettings
            End Get
            Set(ByVal value As ChemFlux.ChemModelSettings)
                _chemModelSettings = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("SVHeat_Model_Settings")>
        Public Property HeatModelSettings As SVHeat.HeatModelSettings
            Get
                Return _heatModelSettings
            End Get
            Set(ByVal value As SVHeat.HeatModelSettings)
                _heatModelSettings = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("SVAirFlow_Model_Settings")>
        Public Property AirFlowModelSettings As SVAirFlow.AirFlowModelSettings
            Get
                Return _airModelSettings
            End Get
            Set(ByVal value As SVAirFlow.AirFlowModelSettings)
                _airModelSettings = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("SVSolid_Model_Settings")>
        Public Property SolidModelSettings As SVSolid.SolidModelSettings
            Get
                Return _solidModelSettings
            End Get
            Set(ByVal value As SVSolid.SolidModelSettings)
                _solidModelSettings = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("SVSeismic_Model_Settings")>
        Public Property SeismicModelSettings As SVSeismic.SeismicModelSettings
            Get
                Return _seismicModelSetings
            End Get
            Set(ByVal value As SVSeismic.SeismicModelSettings)
                _seismicModelSetings = value
            End Set
        End Property

        <Xml.Serialization.XmlElement("EvneRa_Analysis_Settings")>
        Public Property SlopeAnalysisSettings As EvneRa.Common.AnalysisSettings
            Get
                Return _slpModelSettings
            End Get
            Set(ByVal value As EvneRa.Common.AnalysisSettings)
                _slpModelSettings = value
            End Set
        End Property

        ''' <summary>
        ''' Serialized as a CBC_List element whose items are named Climate; every item must be a
        ''' Climate.CBC, or XmlSerializer fails on the unexpected type.
        ''' </summary>
        <Xml.Serialization.XmlArray("CBC_List"), Xml.Serialization.XmlArrayItem("Climate", GetType(Climate.CBC))>
        Public Property CBCList() As ArrayList
            Get
                Return _CBCList
            End Get
            Set(ByVal value As ArrayList)
                _CBCList = value
            End Set
        End Property


        ''' <summary>
        ''' Serialized form of the custom definitions. The getter returns Nothing when the block is
        ''' missing, or when CustomDef and USSummaryCustomDef are blank after trimming and both
        ''' write flags are False, so the element is left out of the file. The setter replaces
        ''' Nothing with a new block; if the element is absent the field stays Nothing until
        ''' CustomDefinitions creates it.
        ''' </summary>
        <Xml.Serialization.XmlElement("CustomDefinitions")>
        Public Property CustomDefinitionsFromSVM() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                ' Trim of Nothing gives an empty string in Visual Basic, so a block whose text
                ' fields were never set still counts as empty.
                If IsNothing(_CustomDefinitions) OrElse (Trim(_CustomDefinitions.CustomDef) = "" AndAlso _CustomDefinitions.WriteDef = False AndAlso Trim(_CustomDefinitions.USSummaryCustomDef) = "" AndAlso _CustomDefinitions.USSummaryWriteDef = False) Then
                    Return Nothing
                Else
                    Return _CustomDefinitions
                End If
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomDefinitions = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomDefinitions = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' In-program accessor for the same field: it never returns Nothing, creating a default
        ''' block on first read, and a Nothing assignment is also replaced by a default block.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomDefinitions() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomDefinitions) Then
                    _CustomDefinitions = New GeneralDEF.CUSTOM_DEFINITIONS
                End If
                Return _CustomDefinitions
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomDefinitions = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomDefinitions = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same XML-facing pattern as CustomDefinitionsFromSVM, applied to the plot section under
        ''' the element CustomPlotSection; an all-empty section is omitted.
        ''' </summary>
        <Xml.Serialization.XmlElement("CustomPlotSection")>
        Public Property CustomPlotSectionFromSVM() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomPlotSection) OrElse (Trim(_CustomPlotSection.CustomDef) = "" AndAlso _CustomPlotSection.WriteDef = False AndAlso Trim(_CustomPlotSection.USSummaryCustomDef) = "" AndAlso _CustomPlotSection.USSummaryWriteDef = False) Then
                    Return Nothing
                Else
                    Return _CustomPlotSection
                End If
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomPlotSection = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomPlotSection = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Program-facing side of the plot section: lazily created on read and never Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomPlotSection() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomPlotSection) Then
                    _CustomPlotSection = New GeneralDEF.CUSTOM_DEFINITIONS
                End If
                Return _CustomPlotSection
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomPlotSection = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomPlotSection = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' XML-facing monitor section under the element CustomMonitorSection, omitted when all four
        ''' fields are empty.
        ''' </summary>
        <Xml.Serialization.XmlElement("CustomMonitorSection")>
        Public Property CustomMonitorSectionFromSVM() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomMonitorSection) OrElse (Trim(_CustomMonitorSection.CustomDef) = "" AndAlso _CustomMonitorSection.WriteDef = False AndAlso Trim(_CustomMonitorSection.USSummaryCustomDef) = "" AndAlso _CustomMonitorSection.USSummaryWriteDef = False) Then
                    Return Nothing
                Else
                    Return _CustomMonitorSection
                End If
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomMonitorSection = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomMonitorSection = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Program-facing monitor section, created on first read and never Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomMonitorSection() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomMonitorSection) Then
                    _CustomMonitorSection = New GeneralDEF.CUSTOM_DEFINITIONS
                End If
                Return _CustomMonitorSection
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomMonitorSection = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomMonitorSection = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' XML-facing output-file section under the element CustomOutputFiles, omitted when all
        ''' four fields are empty.
        ''' </summary>
        <Xml.Serialization.XmlElement("CustomOutputFiles")>
        Public Property CustomOutputFilesFromSVM() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomOutputFiles) OrElse (Trim(_CustomOutputFiles.CustomDef) = "" AndAlso _CustomOutputFiles.WriteDef = False AndAlso Trim(_CustomOutputFiles.USSummaryCustomDef) = "" AndAlso _CustomOutputFiles.USSummaryWriteDef = False) Then
                    Return Nothing
                Else
                    Return _CustomOutputFiles
                End If
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomOutputFiles = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomOutputFiles = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Program-facing output-file section, created on first read and never Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomOutputFiles() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomOutputFiles) Then
                    _CustomOutputFiles = New GeneralDEF.CUSTOM_DEFINITIONS
                End If
                Return _CustomOutputFiles
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomOutputFiles = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomOutputFiles = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' XML-facing select section under the element CustomSelectSection, omitted when all four
        ''' fields are empty.
        ''' </summary>
        <Xml.Serialization.XmlElement("CustomSelectSection")>
        Public Property CustomSelectSectionFromSVM() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomSelectSection) OrElse (Trim(_CustomSelectSection.CustomDef) = "" AndAlso _CustomSelectSection.WriteDef = False AndAlso Trim(_CustomSelectSection.USSummaryCustomDef) = "" AndAlso _CustomSelectSection.USSummaryWriteDef = False) Then
                    Return Nothing
                Else
                    Return _CustomSelectSection
                End If
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomSelectSection = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomSelectSection = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Program-facing select section, created on first read and never Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Property CustomSelectSection() As GeneralDEF.CUSTOM_DEFINITIONS
            Get
                If IsNothing(_CustomSelectSection) Then
                    _CustomSelectSection = New GeneralDEF.CUSTOM_DEFINITIONS
                End If
                Return _CustomSelectSection
            End Get
            Set(ByVal value As GeneralDEF.CUSTOM_DEFINITIONS)
                If IsNothing(value) Then
                    _CustomSelectSection = New GeneralDEF.CUSTOM_DEFINITIONS
                Else
                    _CustomSelectSection = value
                End If
            End Set
        End Property



#End Region

#Region " Get/Set "

        ''' <summary>
        ''' Scans ThreshholdVariableList in order and returns True, with sngThreshold set, from the
        ''' first entry that matches both IDs and is marked Include or belongs to SVSOLID, whose
        ''' Include flag is ignored. A matching entry that is excluded does not end the search, so a
        ''' later duplicate can still supply the value. On False, sngThreshold keeps its incoming
        ''' value. ThreshholdVariableList must not be Nothing.
        ''' </summary>
        Public Function Get_VarThreshold(softwareID As GlobalSettings.SYMENIA_SOFTWARE, intVar As Integer, ByRef sngThreshold As Single) As Boolean
            Dim varthld As GeneralDEF.VARIABLES_THRESHHOLD

            For iVar As Integer = 0 To ThreshholdVariableList.Count - 1
                ' Items come from an untyped ArrayList and are converted to VARIABLES_THRESHHOLD
                ' on assignment; an item of any other type fails here.
                varthld = ThreshholdVariableList(iVar)

                If varthld.VariableID = intVar AndAlso varthld.SoftwareID = softwareID Then
                    If varthld.Include OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                        sngThreshold = varthld.Threshold

                        Return True
                    End If
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Unlike Get_VarThreshold, this reports a matching entry whatever its Include flag, so it
        ''' can return True where Get_VarThreshold returns False.
        ''' </summary>
        Public Function Get_VarThresholdPresent(softwareID As GlobalSettings.SYMENIA_SOFTWARE, intVar As Integer) As Boolean
            Dim varthld As GeneralDEF.VARIABLES_THRESHHOLD

            For iVar As Integer = 0 To ThreshholdVariableList.Count - 1
                varthld = ThreshholdVariableList(iVar)

                If varthld.VariableID = intVar AndAlso varthld.SoftwareID = softwareID Then
                    Return True
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Rotates (x0, y0) about (cx, cy) by delta radians in place and returns True on every
        ''' path. Math.Atan(y / x) only spans half a turn, so the offset's direction is carried in
        ''' the sign of Length through tempX. Example: point (-2, 0) about the origin gives theta 0
        ''' and tempX -1, so Length becomes -2; with delta 0 the point stays at (-2, 0), and with
        ''' delta pi/2 it moves to about (0, -2).
        ''' </summary>
        Public Function RotatePoint(ByVal svDataSource As SYMENIAFrontEndModelSource, ByRef x0 As Double, ByRef y0 As Double, ByVal cx As Double, ByVal cy As Double, ByVal delta As Double) As Boolean
            Dim x As Double = x0 - cx
            Dim y As Double = y0 - cy

            Dim Length As Double = System.Math.Sqrt(x * x + y * y)

            ' A point on the centre, or within Double.Epsilon of it, is left unchanged; this also
            ' keeps y / x from being 0 / 0 below.
            If Length <= Double.Epsilon Then Return True

            ' With x = 0 the division gives positive or negative infinity, whose arctangent is a
            ' quarter turn either way, so a vertical offset needs no separate case here.
            Dim theta As Double = Math.Atan(y / x)

            Dim tempX As Double = 1.0
            If theta < Math.PI / 2 Then
                ' The x = 0 test keeps a zero x offset from giving Math.Sign 0, which would
                ' collapse the length to zero.
                tempX = If(x = 0, 1, Math.Sign(x))
            ElseIf theta < Math.PI Then
                tempX = Math.Sign(y)
            ElseIf theta < 3 * Math.PI / 2 Then
                tempX = -Math.Sign(y)
            Else
                tempX = Math.Sign(x)
            End If


            ' A negative tempX flips the radius so that the cosine and sine of the half-turn angle
            ' land on the correct side of the centre.
            Length *= tempX
            theta = theta + delta
            x0 = Length * Math.Cos(theta) + cx
            y0 = Length * Math.Sin(theta) + cy


            Return True

        End Function

        ''' <summary>
        ''' Snaps (x0, y0) in place to the nearest node of a grid with spacings gridDeltaX and
        ''' gridDeltaY, anchored at the first grid multiple at or above the bounding box minimum,
        ''' rounded to 3 decimals. For ONE_DIMENSION_V only y is snapped and for ONE_DIMENSION_H
        ''' only x. Example: MinX -3.2 and spacing 1 give anchor -3, and x0 1.6 becomes -3 + 5 = 2.
        ''' Spacings must be non-zero.
        ''' </summary>
        Public Function GetNearestGridPoint(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel, ByVal gridDeltaX As Double, ByVal gridDeltaY As Double, ByRef x0 As Double, ByRef y0 As Double) As Boolean
            Dim svDataSource As SYMENIAFrontEndModelSource = objSYMENIAModel.svFEModelDataSource
            Dim boundingBox As SYMENIA.CalroTec.Geometry.BoundingBox3d = svDataSource.BoundingBox

            Dim origX As Double = boundingBox.MinX
            Dim origY As Double = boundingBox.MinY

            If Not svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                origX = Math.Round(Math.Ceiling(origX / gridDeltaX) * gridDeltaX, 3)
            End If

            If Not svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                origY = Math.Round(Math.Ceiling(origY / gridDeltaY) * gridDeltaY, 3)
            End If

            ' -Single.MaxValue in either coordinate marks an unset point; the method then returns
            ' False without changing anything.
            If Not x0 = -Single.MaxValue AndAlso Not y0 = -Single.MaxValue Then
                If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    ' Math.Round without a MidpointRounding argument rounds halves to even, so a
                    ' point exactly 2.5 steps from the anchor snaps to 2 steps, not 3.
                    x0 = Math.Round(origX + gridDeltaX * CInt(Math.Round((x0 - origX) / gridDeltaX)), 3)
                ElseIf objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then

                    y0 = Math.Round(origY + gridDeltaY * CInt(Math.Round((y0 - origY) / gridDeltaY)), 3)

                Else
                    x0 = Math.Round(origX + gridDeltaX * CInt(Math.Round((x0 - origX) / gridDeltaX)), 3)
                    y0 = Math.Round(origY + gridDeltaY * CInt(Math.Round((y0 - origY) / gridDeltaY)), 3)
                End If

                Return True
            Else
                Return False
            End If

        End Function


        ''' <summary>
        ''' Sets only Separation and SSPreConditioningDisplay; every other output field in
        ''' SelectData keeps its value.
        ''' </summary>
        Public Sub Reset_OutputSettings(ByVal mySystemType As GeneralDEF.SYSTEM_TYPE)

            SelectData.Separation = True
            SelectData.SSPreConditioningDisplay = False

        End Sub

        ''' <summary>
        ''' Clears the run record on the model source, not on this object: -1 marks both run times
        ''' as not run and DateExecuted is set to Nothing.
        ''' </summary>
        Public Sub Reset_ModelRunTime(ByVal svDataSource As SYMENIAFrontEndModelSource)

            svDataSource.TotalRunTime = -1
            svDataSource.EvneRaTotalRunTime = -1
            svDataSource.DateExecuted = Nothing

        End Sub

        ''' <summary>
        ''' Writes fixed plot defaults into SelectData; none of the values depend on the model
        ''' source passed in, so repeated calls give the same state.
        ''' </summary>
        Public Sub Reset_PlotSettings(ByVal svDataSource As SYMENIAFrontEndModelSource)

            SelectData.FONT = 1
            SelectData.VECTORGRID = 41
            SelectData.BLACK = False
            SelectData.GRAY = False

            SelectData.PAINTED = False
            SelectData.PAINTGRID = GeneralDEF.MESH_PAINT_OPTIONS.PAINTBYMATERIAL
            SelectData.THERMAL_COLORS = True
            SelectData.FEATUREPLOT = False

            SelectData.NOMINMAX = False
            SelectData.NOTAGS = False
            SelectData.NOTIPS = False
            SelectData.TEXTSIZE = 35
            SelectData.CONTOURGRID = 51
            SelectData.ELEVATIONGRID = 401
            SelectData.SURFACEGRID = 51
            SelectData.VIEWPOINTX = -1
            SelectData.VIEWPOINTY = -1
            SelectData.VIEWPOINTANGLE = 30
            SelectData.CONTOURS = 15
            SelectData.LOGLIMIT = 15

            SelectData.AUTOHIST = False
            SelectData.PLOTINTEGRATE = True
            SelectData.HARDMONITOR = False
            SelectData.PRINTMERGE = False


            ' History window output is switched off, with -1 in the interval alongside NONE.
            SelectData.HISTORY_WINDOW_OPTION = GeneralDEF.HISTORY_WINDOW_OPTIONS.NONE
            SelectData.HISTORY_WINDOW_TIME_INTERVAL = -1


        End Sub

        ''' <summary>
        ''' Writes mesh defaults into SelectData. Curved grid is on for every system type except 3D.
        ''' Merge distance, automatic merging, node limit and cell limit depend on the system type,
        ''' and a type not listed in the Select Case keeps its earlier values for those four fields;
        ''' the remaining mesh fields are set the same for all types.
        ''' </summary>
        Public Sub Reset_FEMMeshOptions(ByVal svDataSource As SYMENIAFrontEndModelSource)

            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                SelectData.CURVEGRID = False
            Else
                SelectData.CURVEGRID = True
            End If
            Select Case (svDataSource.SystemType)
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H, GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    SelectData.MERGEDIST = 0.0F
                    SelectData.AUTOMERGEDIST = True
                    SelectData.NODELIMIT = 2500
                    SelectData.CELL_LIMIT = 1250
                Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, GeneralDEF.SYSTEM_TYPE.PLAN_2D, GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                    SelectData.MERGEDIST = 0.0F
                    SelectData.AUTOMERGEDIST = True
                    SelectData.NODELIMIT = -1
                    SelectData.CELL_LIMIT = -1
                Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    ' Only 3D uses a fixed merge distance with automatic merging off; 1D and
                    ' 2D-style types use 0 with automatic merging on, and only 1D types get finite
                    ' node and cell limits.
                    SelectData.MERGEDIST = 0.0005
                    SelectData.AUTOMERGEDIST = False
                    SelectData.NODELIMIT = -1
                    SelectData.CELL_LIMIT = -1
            End Select

            SelectData.ASPECT = 2.0F
            SelectData.GRIDARC = 30.0F
            SelectData.GRIDLIMIT = 8
            SelectData.INITGRIDLIMIT = 5
            SelectData.MESH_SPACING = ""
            SelectData.NGRID = -1
            SelectData.ALIGN_MESH = False
            SelectData.REGRID = True
            SelectData.SMOOTHINIT = True
            SelectData.STAGEGRID = False
        End Sub

        ''' <summary>
        ''' Writes solver defaults into SelectData and ModelSettings from two inputs: the transient
        ''' flag and whether GlobalSettings.SYMENIA_Config.FlexPDE_Version is 7. Example: version 7
        ''' and transient give CHANGELIM 2, ITERATE 4000, NEWTON 3 and OVERSHOOT 0.0001; another
        ''' version and steady-state give CHANGELIM 0.5, ITERATE 1000, NEWTON 50 and OVERSHOOT
        ''' 0.0005.
        ''' </summary>
        Public Sub Reset_FEMOptions(ByVal svDataSource As SYMENIAFrontEndModelSource)

            If svDataSource.TransientProblem = False Then
                SelectData.CHANGELIM = 0.5F
            Else
                SelectData.CHANGELIM = 2.0F
            End If

            ' For version 7 the iteration count ignores the transient flag; only other versions
            ' choose between 1000 and 500 by it.
            If GlobalSettings.SYMENIA_Config.FlexPDE_Version = 7 Then
                SelectData.ITERATE = 4000
            Else
                If svDataSource.TransientProblem = False Then
                    SelectData.ITERATE = 1000
                Else
                    SelectData.ITERATE = 500
                End If
            End If

            ' Transient runs prefer stability and use a small Newton count; steady runs set both
            ' preferences False and use a much larger count.
            If svDataSource.TransientProblem = True Then
                SelectData.PREFER_SPEED = False
                SelectData.PREFER_STABILITY = True
                If GlobalSettings.SYMENIA_Config.FlexPDE_Version = 7 Then
                    SelectData.NEWTON = 3
                Else
                    SelectData.NEWTON = 5
                End If
            Else
                SelectData.PREFER_SPEED = False
                SelectData.PREFER_STABILITY = False
                If GlobalSettings.SYMENIA_Config.FlexPDE_Version = 7 Then
                    SelectData.NEWTON = 40
                Else
                    SelectData.NEWTON = 50
                End If
            End If

            ' These ModelSettings values, including the 1.0 time steps, are written the same way
            ' whatever the system type and transient flag.
            ModelSettings.Halt = 0.000000000000000001
            ModelSettings.lumpM2W = False
            ModelSettings.lumpDM = True
            ModelSettings.lumpFTP = False
            ModelSettings.lumpKVT = False
            ModelSettings.lumpTHERMOSYPHON = False

            ModelSettings.InitialTimeIncrement = 1.0
            ModelSettings.MaximumTimeStep = 1.0

            ' Error limits and thread count follow the system type: tightest limits and one thread
            ' for 1D, looser limits and two threads for 2D-style and 3D. Unlisted types keep their
            ' previous values.
            Select Case (svDataSource.SystemType)
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H, GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    SelectData.ERRLIM = 0.0001
                    SelectData.TERRLIM = 0.0001
                    SelectData.XERRLIM = 0.0001
                    SelectData.THREADS = 1
                Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, GeneralDEF.SYSTEM_TYPE.PLAN_2D, GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                    SelectData.ERRLIM = 0.002
                    SelectData.TERRLIM = 0.002
                    SelectData.XERRLIM = 0.002
                    SelectData.THREADS = 2
                Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    SelectData.ERRLIM = 0.01
                    SelectData.TERRLIM = 0.01
                    SelectData.XERRLIM = 0.01
                    SelectData.THREADS = 2
            End Select
            SelectData.AUTOSTAGE = True
            SelectData.FIXDT = False
            SelectData.NOTIFY_DONE = False
            SelectData.XSWITCH = False
            SelectData.QSWITCH = False
            SelectData.SSWITCH = False
            If GlobalSettings.SYMENIA_Config.FlexPDE_Version = 7 Then
                SelectData.OVERSHOOT = 0.0001
            Else
                SelectData.OVERSHOOT = 0.0005
            End If
            SelectData.REINITIALIZE = False
            SelectData.STEEPNESS = 0.5
            SelectData.sglRMax = -1
            SelectData.sglRMin = 0.001
            SelectData.SAVETsc = True


            ' ResolveVariables is emptied rather than replaced, so it must already exist.
            SelectData.ResolveVariables.Clear()

        End Sub

        ''' <summary>
        ''' Builds the full keyword vocabulary: search-method names, support categories, material
        ''' model names and categories, seep material, permeability, SWCC and shear strength titles,
        ''' both search-method description sets, and the static terms below. Entries are collected
        ''' as keys of a SortedDictionary, so duplicates collapse and the result is sorted by the
        ''' default string comparer.
        ''' </summary>
        Public Shared Function AllAvailableKeywords() As String()

            Dim arrTermCount As New SortedDictionary(Of String, Integer)

#Region "Special cases"

            Dim allSearchMethods As Generic.List(Of Constant.SEARCH_METHOD)
            allSearchMethods = Constant.get3DSearchMethod_list
            allSearchMethods.AddRange(Constant.get2DSearchMethod_Circular_list)
            allSearchMethods.AddRange(Constant.get2DSearchMethod_NonCircular_list)

            ' Each family below repeats the same add-or-increment step; only the key text reaches
            ' the caller.
            For Each searchMethod In allSearchMethods
                Dim keyword = Constant.GetSearchMethodName(searchMethod)
                If arrTermCount.ContainsKey(keyword) Then
                    arrTermCount(keyword) += 1
                Else
                    arrTermCount.Add(keyword, 1)
                End If
            Next

            ' Every SUPPORT_TYPE value contributes its category text, and types that share a
            ' category give a single key.
            For Each supportType In [Enum].GetValues(GetType(Slope_DEF.SUPPORT_TYPE))
                Dim keyword As String = Slope_DEF.GetSupportPropertyCategory(supportType)
                If arrTermCount.ContainsKey(keyword) Then
                    arrTermCount(keyword) += 1
                Else
                    arrTermCount.Add(keyword, 1)
                End If
            Next

#End Region

#Region "Materials"

            For Each modelType In [Enum].GetValues(GetType(Materials.SVSolid.MODEL_THEORY))
                Dim type = CType(modelType, Materials.SVSolid.MODEL_THEORY)
                ' Material families are filtered by their IsAvailableForKeyword check; the SVSolid
                ' theories add both the model name and its category as separate keys.
                If ModelTheory.IsAvailableForKeyword(type) Then
                    Dim keyword As String = ModelTheory.GetModelName(type)
                    If arrTermCount.ContainsKey(keyword) Then
                        arrTermCount(keyword) += 1
                    Else
                        arrTermCount.Add(keyword, 1)
                    End If
                    Dim category As String = ModelTheory.GetModelCategory(type)
                    If arrTermCount.ContainsKey(category) Then
                        arrTermCount(category) += 1
                    Else
                        arrTermCount.Add(category, 1)
                    End If
                End If
            Next

            For Each materialType In [Enum].GetValues(GetType(Materials.SVFlux.SEEP_MATERIAL_TYPE))
                Dim type = CType(materialType, Materials.SVFlux.SEEP_MATERIAL_TYPE)
                If SeepMaterialType.IsAvailableForKeyword(type) Then
                    Dim keyword As String = SeepMaterialType.GetMaterialTypeTitle(type)
                    If arrTermCount.ContainsKey(keyword) Then
                        arrTermCount(keyword) += 1
                    Else
                        arrTermCount.Add(keyword, 1)
                    End If
                End If
            Next

            For Each permeabilityType In [Enum].GetValues(GetType(Materials.SVFlux.Permeability.PERM_METHOD))
                Dim type = DirectCast(permeabilityType, Materials.SVFlux.Permeability.PERM_METHOD)
                If Materials.SVFlux.Permeability.IsAvailableForKeyword(type) Then
                    ' Commas are removed because RebuildFeatureKeywordList joins keywords with
                    ' commas, and a comma inside a title would split it into two terms there.
                    Dim keyword = Materials.SVFlux.Permeability.GetPermMethodTitle(type).Replace(",", "")
                    If arrTermCount.ContainsKey(keyword) Then
                        arrTermCount(keyword) += 1
                    Else
                        arrTermCount.Add(keyword, 1)
                    End If
                End If
            Next

            ' SWCC titles are added as returned, without the comma removal applied to permeability
            ' titles.
            For Each SWCCType In [Enum].GetValues(GetType(Materials.SVFlux.SWCC.SWCC_METHOD))
                Dim type = DirectCast(SWCCType, Materials.SVFlux.SWCC.SWCC_METHOD)
                If Materials.SVFlux.SWCC.IsAvailableForKeyword(type) Then
                    Dim keyword = Materials.SVFlux.SWCC.GetSWCCMethodTitle(type)
                    If arrTermCount.ContainsKey(keyword) Then
                        arrTermCount(keyword) += 1
                    Else
                        arrTermCount.Add(keyword, 1)
                    End If
                End If
            Next

            ' Shear strength names are added for every MATERIAL_STRENGTH_INDEX value, with no
            ' availability filter.
            For Each slopeMaterialType In [Enum].GetValues(GetType(EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX))
                Dim keyword = MaterialStrength.GetShearStrengthName(CType(slopeMaterialType, EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX))
                If arrTermCount.ContainsKey(keyword) Then
                    arrTermCount(keyword) += 1
                Else
                    arrTermCount.Add(keyword, 1)
                End If
            Next

#End Region

#Region "2D"

            ' 2D and 3D search-method descriptions come from separate helper types; a text that
            ' appears in both merges into one key.
            For Each searchMethod In [Enum].GetValues(GetType(SYMENIA.SOLROTOR.SearchMethod))
                Dim keyword = SearchMethods.GetSearchMethodDescription(CType(searchMethod, SYMENIA.SOLROTOR.SearchMethod))
                If arrTermCount.ContainsKey(keyword) Then
                    arrTermCount(keyword) += 1
                Else
                    arrTermCount.Add(keyword, 1)
                End If
            Next

#End Region

#Region "3D"

            For Each searchMethod In [Enum].GetValues(GetType(SYMENIA.SOLROTOR.SearchMethod3d))
                Dim keyword = SearchMethods3d.GetSearchMethodDescription(CType(searchMethod, SYMENIA.SOLROTOR.SearchMethod3d))
                If arrTermCount.ContainsKey(keyword) Then
                    arrTermCount(keyword) += 1
                Else
                    arrTermCount.Add(keyword, 1)
                End If
            Next

#End Region

            ' Fixed terms, including Groundwater and Slope Stability, which have no constant but
            ' are appended as literals by RebuildFeatureKeywordList.
            Dim arrStaticKW As String() = {
                "Groundwater",
                "Slope Stability",
                KW_1D,
                KW_1D_HORIZONTAL,
                KW_1D_VERTICAL,
                KW_2D,
                KW_3D,
                KW_AXISYMMETRIC,
                KW_BEDDING,
                KW_CLIMATIC_COUPLING,
                KW_CONSOLIDATION,
                KW_COUPLED,
                KW_DEFAULT_SLOPE_LIMITS,
                KW_DYNAMIC,
                KW_DISTRIBUTED_LOAD,
                KW_EVAPORATION,
                KW_EVAPOTRANSPIRATION,
                KW_FEHM,
                KW_FLEXPDE,
                KW_KULHAWY,
                KW_LINE_LOAD,
                KW_MANUAL_SLOPE_LIMITS,
                KW_SOLROTOR,
                KW_PRECIPITATION,
                KW_PLAN,
                KW_POINT_LOAD,
                KW_PROBABILITY,
                KW_QUAD_MESH,
                KW_SAFE,
                KW_SECONDARY_SLOPE_LIMITS,
                KW_SENSITIVITY,
                KW_SLOPE_SUPPORTS,
                KW_STAGED,
                KW_STEADY_STATE,
                KW_SUPPORTS,
                KW_SVCORE,
                KW_TRANSIENT,
                KW_WATER_TABLE,
                KW_SLOPE_LEFT2RIGHT,
                KW_SLOPE_RIGHT2LEFT,
                KW_SLIP_CIRCULAR,
                KW_SLIP_COMPOSITE,
                KW_SLIP_NONCIRCULAR,
                KW_ORDINARY,
                KW_ENGINEER_1,
                KW_ENGINEER_2,
                KW_BISHOP,
                KW_LOWE_KARAFIATH,
                KW_JANBU,
                KW_SPENCER,
                KW_MORGENSTERN_PRICE,
                KW_GLE,
                KW_SARMA,
                KW_SPATIAL_1D,
                KW_SPATIAL_2D,
                KW_ORIENTATIONS,
                KW_SARMANV,
                KW_JANBUGEN,
                KW_WEDGES,
                KW_WEAKSURFACES,
                KW_SLIPSHAPEOPTIMIZATION,
                KW_SVHEATCLIMATE,
                KW_DUNCANRAPIDDRAWDOWN,
                KW_DESIGNSTANDARD
            }
            ' Static terms go through the same add-or-increment step, so a term already produced
            ' by an enum family is kept once.
            For Each str As String In arrStaticKW
                If arrTermCount.ContainsKey(str) Then
                    arrTermCount(str) += 1
                Else
                    arrTermCount.Add(str, 1)
                End If
            Next

            ' Keys only; the counts gathered above are not part of the result.
            Return arrTermCount.Keys.ToArray()
        End Function

        ''' <summary>
        ''' Rebuilds ModelSettings.Features as a comma-joined keyword string describing
        ''' svDataSource: system type, physics, staging, solver and mesh, transient state, loads and
        ''' supports, climate conditions, slope analysis options and material types. The first
        ''' keyword has no leading comma and every later one starts with one. Terms can repeat when
        ''' several sources supply them, such as Distributed Load or Supports. A Nothing source
        ''' leaves Features as an empty string.
        ''' </summary>
        Public Sub RebuildFeatureKeywordList(ByVal svDataSource As SYMENIAFrontEndModelSource)
            Dim builder As New Text.StringBuilder
            If Not IsNothing(svDataSource) Then
                ' Exactly one system-type entry starts the string; the 1D types write two terms at
                ' once, and any type not listed counts as 2D.
                Select Case (svDataSource.SystemType)
                    Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                        builder.Append(KW_AXISYMMETRIC)
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                        builder.Append("1D,1D Horizontal")
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                        builder.Append("1D,1D Vertical")
                    Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                        builder.Append(KW_PLAN)
                    Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                        builder.Append(KW_3D)
                    Case Else
                        builder.Append(KW_2D)
                End Select
                If svDataSource.HasGeneralConsolidation Then
                    builder.Append(",Consolidation")
                End If
                If svDataSource.IsCoupledModel Then
                    builder.Append(",Coupled")
                End If
                ' Staged is added only with more than one stage, and only for SVSOLID models or
                ' SVFLUX models on the GP solver.
                If Not IsNothing(svDataSource.GlobalModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.StageInfoList) AndAlso
                    svDataSource.GlobalModelSettings.StageInfoList.Count > 1 Then
                    If svDataSource.HasSVSolid OrElse (svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP AndAlso svDataSource.HasSVFlux) Then
                        builder.Append(",Staged")
                    End If
                End If
                ' For each solver the loop stops at the first of the five listed physics products;
                ' a model with none of them, such as slope-only, adds no solver or mesh term.
                If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FLEXPDE Then
                    For Each prcss In svDataSource.ModelProcessDetailsList
                        Select Case (CType(prcss, GlobalSettings.SYMENIA_SOFTWARE))
                            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                                builder.Append(",FlexPDE")
                                Exit For
                        End Select
                    Next
                ElseIf svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
                    For Each prcss In svDataSource.ModelProcessDetailsList
                        Select Case (CType(prcss, GlobalSettings.SYMENIA_SOFTWARE))
                            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                                If Not IsNothing(svDataSource.GlobalModelSettings) AndAlso
                                    Not IsNothing(svDataSource.GlobalModelSettings.GeoProMeshSettings) AndAlso
                                    svDataSource.GlobalModelSettings.GeoProMeshSettings.ElementType = MESH_SETTINGS.Element_type.QUADRILATERAL Then
                                    builder.Append(",Quad Mesh")
                                    Exit For
                                End If
                                Exit For
                        End Select
                    Next
                ElseIf svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then
                    For Each prcss In svDataSource.ModelProcessDetailsList
                        Select Case (CType(prcss, GlobalSettings.SYMENIA_SOFTWARE))
                            Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                                builder.Append(",FEHM")
                                If Not IsNothing(svDataSource.GlobalModelSettings) AndAlso
                                    Not IsNothing(svDataSource.GlobalModelSettings.GeoProMeshSettings) AndAlso
                                    svDataSource.GlobalModelSettings.GeoProMeshSettings.ElementType = MESH_SETTINGS.Element_type.QUADRILATERAL Then
                                    builder.Append(",Quad Mesh")
                                    Exit For
                                End If
                                Exit For
                        End Select
                    Next
                End If
                ' Transient or Steady-State is left out only when slope stability is the single
                ' process in the model.
                If Not svDataSource.HasEvneRa OrElse svDataSource.ModelProcessDetailsList.Count <> 1 Then
                    If svDataSource.TransientProblem Then
                        builder.Append(",Transient")
                    Else
                        builder.Append(",Steady-State")
                    End If
                End If
                If svDataSource.HasEvneRa Then
                    builder.Append(",Slope Stability")
                End If
                If svDataSource.HasSVSeismic Then
                    builder.Append(",Dynamic")
                End If
                If svDataSource.HasSVFlux Then
                    builder.Append(",Groundwater")
                End If
                ' Water Table is added if any of the three water table lists has an entry.
                If (Not IsNothing(svDataSource.WaterTable2DInfoList) AndAlso svDataSource.WaterTable2DInfoList.Count > 0) _
                    OrElse (Not IsNothing(svDataSource.WaterTable2DInfoList_Final) AndAlso svDataSource.WaterTable2DInfoList_Final.Count > 0) _
                    OrElse (Not IsNothing(svDataSource.WaterTable3DInfoList) AndAlso svDataSource.WaterTable3DInfoList.Count > 0) Then
                    builder.Append(",Water Table")
                End If
                ' Support keywords list each distinct category in use, found through the
                ' reinforcement property each support references; when both the 2D and 3D slope
                ' blocks have supports, Supports and Slope Supports are written twice.
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.slpSlope2D) AndAlso
                    Not IsNothing(svDataSource.slpSlope2D.SupportList) AndAlso svDataSource.slpSlope2D.SupportList.Count > 0 Then
                    builder.Append(",Supports,Slope Supports")
                    ' The query takes distinct support types first and then distinct category
                    ' texts, so two types sharing a category add it once per slope block.
                    For Each itemTxt In (From support As Slope_DEF.SUPPORT In svDataSource.slpSlope2D.SupportList
                                         Select typeUsed = Reinforcement.GetReinforcementProperty(support.PropertyID,
                                                                                                  svDataSource.slpSlope2D.supportPropertyList, False).supportType
                                         Distinct
                                         Select Slope_DEF.GetSupportPropertyCategory(typeUsed)
                                         Distinct)
                        builder.Append("," & itemTxt)
                    Next
                End If
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.slpSlope3D) AndAlso
                    Not IsNothing(svDataSource.slpSlope3D.SupportList) AndAlso svDataSource.slpSlope3D.SupportList.Count > 0 Then
                    builder.Append(",Supports,Slope Supports")
                    For Each itemTxt In (From support As Slope_DEF.SUPPORT_3D In svDataSource.slpSlope3D.SupportList
                                         Select typeUsed = Reinforcement.GetReinforcementProperty(support.PropertyID,
                                                                                                  svDataSource.slpSlope3D.SupportPropertyList, False).supportType
                                         Distinct
                                         Select Slope_DEF.GetSupportPropertyCategory(typeUsed)
                                         Distinct)
                        builder.Append("," & itemTxt)
                    Next
                End If
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.slpSlope2D) AndAlso
                    Not IsNothing(svDataSource.slpSlope2D.LineLoadList) AndAlso svDataSource.slpSlope2D.LineLoadList.Count > 0 Then
                    builder.Append(",Line Load")
                End If
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.slpSlope2D) AndAlso
                    Not IsNothing(svDataSource.slpSlope2D.DistributedLoadList) AndAlso svDataSource.slpSlope2D.DistributedLoadList.Count > 0 Then
                    builder.Append(",Distributed Load")
                End If
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.slpSlope3D) AndAlso
                    Not IsNothing(svDataSource.slpSlope3D.PointLoadList) AndAlso svDataSource.slpSlope3D.PointLoadList.Count > 0 Then
                    builder.Append(",Point Load")
                End If
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.slpSlope3D) AndAlso
                    Not IsNothing(svDataSource.slpSlope3D.DistributedLoadList) AndAlso svDataSource.slpSlope3D.DistributedLoadList.Count > 0 Then
                    builder.Append(",Distributed Load")
                End If
                ' SVSolid bolt and load lists, then SVSeismic load lists, each add their term
                ' independently, which can repeat terms already written by the slope blocks.
                If svDataSource.HasSVSolid AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings.boltGeomList) AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.boltGeomList.Count > 0 Then
                    builder.Append(",Supports")
                End If
                If svDataSource.HasSVSolid AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings.boltGeom3DList) AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.boltGeom3DList.Count > 0 Then
                    builder.Append(",Supports")
                End If
                If svDataSource.HasSVSolid AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings.LineLoadList) AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.LineLoadList.Count > 0 Then
                    builder.Append(",Line Load")
                End If
                If svDataSource.HasSVSolid AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings.DistributedLoadList) AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.DistributedLoadList.Count > 0 Then
                    builder.Append(",Distributed Load")
                End If
                If svDataSource.HasSVSolid AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings.PointLoadList) AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.PointLoadList.Count > 0 Then
                    builder.Append(",Point Load")
                End If
                If svDataSource.HasSVSolid AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SolidModelSettings.DistributedLoad3DList) AndAlso svDataSource.GlobalModelSettings.SolidModelSettings.DistributedLoad3DList.Count > 0 Then
                    builder.Append(",Distributed Load")
                End If
                If svDataSource.HasSVSeismic AndAlso Not IsNothing(svDataSource.SVSeismicSettings) AndAlso
                    Not IsNothing(svDataSource.SVSeismicSettings.LineLoadList) AndAlso svDataSource.SVSeismicSettings.LineLoadList.Count > 0 Then
                    builder.Append(",Line Load")
                End If
                If svDataSource.HasSVSeismic AndAlso Not IsNothing(svDataSource.SVSeismicSettings) AndAlso
                    Not IsNothing(svDataSource.SVSeismicSettings.DistributedLoadList) AndAlso svDataSource.SVSeismicSettings.DistributedLoadList.Count > 0 Then
                    builder.Append(",Distributed Load")
                End If
                If svDataSource.HasSVSeismic AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SeismicModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SeismicModelSettings.DistributedLoad3DList) AndAlso svDataSource.GlobalModelSettings.SeismicModelSettings.DistributedLoad3DList.Count > 0 Then
                    builder.Append(",Distributed Load")
                End If
                If svDataSource.HasSVSeismic AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SeismicModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.SeismicModelSettings.PointLoadList) AndAlso svDataSource.GlobalModelSettings.SeismicModelSettings.PointLoadList.Count > 0 Then
                    builder.Append(",Point Load")
                End If
                ' Climate terms are gathered as flags over the whole CBC list first, so each term
                ' is written once however many climate conditions enable it.
                If Not IsNothing(svDataSource.GlobalModelSettings) AndAlso
                    Not IsNothing(svDataSource.GlobalModelSettings.CBCList) Then
                    'setup precipitation / evaporation / evapotranspiration / thermal climate
                    Dim hasPrecBC As Boolean = False
                    Dim hasEvapBC As Boolean = False
                    Dim hasETBC As Boolean = False
                    Dim hasThermalBC As Boolean = False
                    For cbcIdx As Integer = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                        Dim cbc As Climate.CBC = CType(svDataSource.GlobalModelSettings.CBCList.Item(cbcIdx), Climate.CBC)
                        ' A climate condition counts for SVFLUX only if Get_SingleAppliedCBCcount
                        ' reports it applied at least once; its precipitation, evaporation and
                        ' evapotranspiration flags then set the matching terms.
                        If svDataSource.HasSVFlux AndAlso SVSFEModels.ClimateBC.Climate.Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, cbc.CBCIndex, False, Nothing) > 0 Then
                            If cbc.IncludePrec Then
                                hasPrecBC = True
                            End If
                            If cbc.IncludeEvap Then
                                hasEvapBC = True
                            End If
                            If cbc.IncludeET Then
                                hasETBC = True
                            End If
                        End If
                        ' For SVHEAT any applied climate condition sets thermal climate, without
                        ' looking at its include flags.
                        If svDataSource.HasSVHeat AndAlso
                           SVSFEModels.ClimateBC.Climate.Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, cbc.CBCIndex, False, Nothing) > 0 Then
                            hasThermalBC = True
                        End If
                    Next
                    If hasPrecBC Then
                        builder.Append(",Precipitation")
                    End If
                    If hasEvapBC Then
                        builder.Append(",Evaporation")
                    End If
                    If hasETBC Then
                        builder.Append(",Evapotranspiration")
                    End If
                    If hasThermalBC Then
                        builder.Append(",Thermal Climate")
                    End If
                    ' Climatic Coupling needs at least one climate term and more than one process
                    ' in the model.
                    If hasPrecBC OrElse hasEvapBC OrElse hasETBC OrElse hasThermalBC Then
                        'check process
                        If svDataSource.ModelProcessDetailsList.Count > 1 Then
                            builder.Append(",Climatic Coupling")
                        End If
                    End If
                End If
                ' Slope analysis terms need SlopeAnalysisSettings; the statistic method is read
                ' only when ProbabilityAndSensitivitySettings exists, while the search method name
                ' is always written.
                If svDataSource.HasEvneRa AndAlso Not IsNothing(svDataSource.GlobalModelSettings) _
                              AndAlso Not IsNothing(svDataSource.GlobalModelSettings.SlopeAnalysisSettings) Then
                    If Not IsNothing(svDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings) Then
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Sensitivity Then builder.Append(",Sensitivity")
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Probability Then builder.Append(",Probability")
                    End If
                    builder.Append("," & Constant.GetSearchMethodName(svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod))
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then
                            builder.Append(",Orientation Analysis")
                        End If
                    End If
                    ' Direction terms are skipped for 3D models with rotation enabled, which
                    ' receive the orientation term above.
                    If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse Not svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                            builder.Append(",Left to Right")
                        ElseIf svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Right_To_Left Then
                            builder.Append(",Right to Left")
                        End If
                    End If
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnChecked_Wedges Then
                            builder.Append(",Wedges")
                        End If
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnChecked_GeneralSurfaces Then
                            builder.Append(",Weak Surfaces")
                        End If
                    Else
                        If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnCompositeIncluded Then
                            builder.Append(",Composite Circular")
                        ElseIf svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType = Constant.SLIP_TYPE.Circular Then
                            builder.Append(",Circular")
                        ElseIf svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType = Constant.SLIP_TYPE.NonCircular Then
                            builder.Append(",Non-Circular")
                        End If
                    End If
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnOptimize Then
                        builder.Append(",Slip Shape Optimization")
                    End If
                    ' The analysis-method flags are tested in this fixed order, not in index
                    ' order, and Features lists them in the order tested.
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(0) Then builder.Append(",Ordinary/Fellenius")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(4) Then builder.Append(",Corps of Engineers 1")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(1) Then builder.Append(",Bishop")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(5) Then builder.Append(",Corps of Engineers 2")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(2) Then builder.Append(",Janbu")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(6) Then builder.Append(",Lowe-Karafiath")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(7) Then builder.Append(",Spencer")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(8) Then builder.Append(",Morgenstern-Price")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(9) Then builder.Append(",GLE")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(10) Then builder.Append(",Sarma")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(3) Then builder.Append(",Janbu Gen")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(11) Then builder.Append(",Kulhawy")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(12) Then builder.Append(",SAFE")
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(13) Then builder.Append(",Sarma NV")
                    ' Slope limit terms read slpSlope2D or slpSlope3D without a Nothing check, so
                    ' the matching slope object must exist for 2D and 3D slope models; other
                    ' system types add no limit term.
                    If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                        If svDataSource.slpSlope2D.SlopeLimit.blnUseDefaults Then
                            builder.Append(",Default Slope Limits")
                        Else
                            builder.Append(",Manual Slope Limits")
                        End If
                        If svDataSource.slpSlope2D.SlopeLimit.blnUseSecondLimit Then builder.Append(",Secondary Slope Limits")
                    ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                        If svDataSource.slpSlope3D.SlopeLimit.blnAutoUpdate Then
                            builder.Append(",Default Slope Limits")
                        Else
                            builder.Append(",Manual Slope Limits")
                        End If
                    End If
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatialVariabilityType = Constant.SPATIAL_VARIABILITY_TYPE.One_D Then
                        builder.Append(",1D Spatial")
                    ElseIf svDataSource.GlobalModelSettings.SlopeAnalysisSettings.SpatialVariabilityType = Constant.SPATIAL_VARIABILITY_TYPE.Two_D Then
                        builder.Append(",2D Spatial")
                    End If
                    ' For a SOLROTOR master, search methods are collected from every slip plane
                    ' into dictionaries keyed by method, so each description appears once, with 2D
                    ' descriptions written before 3D ones.
                    If svDataSource.IsSOLROTORMaster Then
                        builder.Append(",SOLROTOR")
                        If Not IsNothing(svDataSource.GlobalModelSettings.SolrotorSettings) AndAlso
                            Not IsNothing(svDataSource.SlipPlanes) Then
                            Dim hasSecondarySlopeLimit As Boolean = False
                            Dim search2DMethodList As New Dictionary(Of SYMENIA.SOLROTOR.SearchMethod, String)
                            Dim search3DMethodList As New Dictionary(Of SYMENIA.SOLROTOR.SearchMethod3d, String)
                            For Each plane As SlipPlane In svDataSource.SlipPlanes.GetEntitiesRecursive(Of SlipPlane)
                                If plane.UseSecondarySlopeLimits Then hasSecondarySlopeLimit = True
                                If SlipPlane.Is3D Then
                                    Dim mthd As SYMENIA.SOLROTOR.SearchMethod3d = plane.SearchMethods3d.SelectedMethod
                                    If Not search3DMethodList.ContainsKey(mthd) Then
                                        search3DMethodList.Add(mthd, SYMENIA.SOLROTOR.SearchMethods3d.GetSearchMethodDescription(mthd))
                                    End If
                                Else
                                    Dim mthd As SYMENIA.SOLROTOR.SearchMethod = plane.SearchMethods.SelectedMethod
                                    If Not search2DMethodList.ContainsKey(mthd) Then
                                        search2DMethodList.Add(mthd, SYMENIA.SOLROTOR.SearchMethods.GetSearchMethodDescription(mthd))
                                    End If
                                End If
                            Next
                            If hasSecondarySlopeLimit Then
                                builder.Append(",Secondary Slope Limits")
                            End If
                            For Each mthdKvP In search2DMethodList
                                builder.Append("," & mthdKvP.Value)
                            Next
                            For Each mthdKvP In search3DMethodList
                                builder.Append("," & mthdKvP.Value)
                            Next
                        End If
                    End If

                    ' Bedding Guides requires more than one guide; a single guide adds nothing.
                    If Not IsNothing(svDataSource.BeddingGuides) AndAlso svDataSource.BeddingGuides.Count > 1 Then
                        builder.Append(",Bedding Guides")
                    End If
                    If svDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown Then
                        builder.Append(",Duncan Rapid Drawdown")
                    End If
                    ' Design Standard is added for 2D or 3D slope models whose design standard is
                    ' anything other than NONE.
                    If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso
                            Not IsNothing(svDataSource.slpSlope3D.euroCode) AndAlso
                            svDataSource.slpSlope3D.euroCode.DesignStardard <> EvneRa.Common.Eurocode7.DESIGN_STANDARD.NONE) OrElse
                        (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso
                         Not IsNothing(svDataSource.slpSlope2D.euroCode) AndAlso
                         svDataSource.slpSlope2D.euroCode.DesignStardard <> EvneRa.Common.Eurocode7.DESIGN_STANDARD.NONE) Then
                        builder.Append(",Design Standard")
                    End If
                End If

                ' Material keyword helpers run per product only when SoilInfoList exists, and
                ' their output is appended as returned, without removing duplicates.
                If Not IsNothing(svDataSource.SoilInfoList) Then
                    If svDataSource.HasSVSolid Then
                        For Each itemTxt In ModelTheory.MaterialModelKeywordsPresent(svDataSource)
                            builder.Append("," & itemTxt)
                        Next
                        For Each itemTxt In ModelTheory.MaterialCategoryKeywordsPresent(svDataSource)
                            builder.Append("," & itemTxt)
                        Next
                    End If
                    If svDataSource.HasSVFlux Then
                        For Each itemTxt In SeepMaterialType.MaterialTypeKeywordsPresent(svDataSource)
                            builder.Append("," & itemTxt)
                        Next
                        For Each itemTxt In Permeability.PermeabilityMethodKeywordsPresent(svDataSource)
                            builder.Append("," & itemTxt)
                        Next
                        For Each itemTxt In SWCC.SWCCMethodKeywordsPresent(svDataSource)
                            builder.Append("," & itemTxt)
                        Next
                    End If
                    If svDataSource.HasEvneRa Then
                        For Each itemTxt In SlopeMaterialType.MaterialTypeKeywordsPresent(svDataSource)
                            builder.Append("," & itemTxt)
                        Next
                    End If
                End If
            End If

            ' Features is replaced, not appended to, on every call.
            ModelSettings.Features = builder.ToString()
        End Sub

#End Region

    End Class
End Namespace
