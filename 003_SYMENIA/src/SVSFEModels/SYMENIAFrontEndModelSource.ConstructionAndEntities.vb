' Supplies view and scale helpers, per-surface alpha, feature-list access by feature type,
' construction defaults, and keyed lookups of model entities through EntityFromKey. Feature lists
' and their entity-key maps are selected by a FEATURE_TYPE switch, so the getters, setters and map
' helpers must stay in step for the same three types. In back-end mode with a slope back end, the
' top-surface display mode and the current model volume come from BEDataSource instead of the
' front-end fields. The constructor allocates collections and then calls Initialize, which clears
' many of them without null checks, so that allocation has to happen first.
Option Strict On

Imports System.ComponentModel
Imports System.Xml.Serialization

Imports SYMENIA.Backends
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms.Polygons
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.Utility

Namespace SVSFEModels
	Partial Public Class SYMENIAFrontEndModelSource
		Inherits SYMENIADataSource

#Region "Properites"

#Region "General Purpose Properties and Functions"

		''' <summary>
		''' True for the plan view and the three slice views (XZ, YZ, SD); any other display view
		''' gives False. The two scale getters below rely on this to choose 2D axis mapping.
		''' </summary>
		Public ReadOnly Property Is2DView() As Boolean
			Get
				Return CurrentDisplayView = SYMENIADataSource.DisplayView.PlanView OrElse CurrentDisplayView = SYMENIADataSource.DisplayView.XZSlice OrElse CurrentDisplayView = SYMENIADataSource.DisplayView.YZSlice OrElse CurrentDisplayView = SYMENIADataSource.DisplayView.SDSlice
			End Get
		End Property

		''' <summary>
		''' Starts at 1 and is only exposed read-only through OverlapCount.
		''' </summary>
		Dim _overlapCount As Integer = 1

		Public ReadOnly Property OverlapCount() As Integer
			Get
				Return _overlapCount
			End Get
		End Property

#Region "Transparency Assistance"

		''' <summary>
		''' Default property, so an instance indexed as source(surfaceId) returns this byte.
		''' surfaceId is used as a position in SurfaceInfoList, not a key, so it must lie in
		''' 0..Count-1. When translucency is on, Alpha must be within 0..1, or CByte overflows.
		''' Example: Alpha 0.5 gives 127.5, and CByte rounds to even, giving 128.
		''' </summary>
		Default Public ReadOnly Property GetAlphaByte(ByVal surfaceId As Integer) As Byte
			Get
				Dim os As OneSurface = SurfaceInfoList.Item(surfaceId)
				If os.ShowTranslucency = True Then
					Return CByte(255.0F * os.Alpha)
				End If
				' Reached when translucency is off, so the surface is drawn fully opaque whatever
				' its Alpha holds.
				Return 255
			End Get
		End Property

#End Region

#End Region

#Region "SOLROTOR"

		Public ReadOnly Property IsSOLROTORMaster() As Boolean
			Get
				' True for either SOLROTOR mode. False for None.
				Return SolrotorMode = SOLROTORModes.ThreeDimensional OrElse SolrotorMode = SOLROTORModes.TwoDimensional
			End Get
		End Property

#End Region

#Region "Slope Stability Surface Display Mode"

		''' <summary>
		''' The getter and setter test the same condition, so a value written is read back from the
		''' same store, either the back end or the local field.
		''' </summary>
		Public Property ActiveTopSurfaceDisplayMode() As TopSurfaceDisplayModes
			Get
				' AndAlso short-circuits, so BEDataSource is only dereferenced after the null test
				' passes.
				If GlobalSettings.IsBackEnd AndAlso BEDataSource IsNot Nothing AndAlso BEDataSource.SlopeBackEnd Then
					Return BEDataSource.TopSurfaceDisplayMode
				End If
				Return TopSurfaceDisplayMode
			End Get
			Set(ByVal value As TopSurfaceDisplayModes)
				' In back-end mode with a slope BEDataSource the value is written to the back end,
				' matching the getter.
				If GlobalSettings.IsBackEnd AndAlso BEDataSource IsNot Nothing AndAlso BEDataSource.SlopeBackEnd Then
					BEDataSource.TopSurfaceDisplayMode = value
				Else
					TopSurfaceDisplayMode = value
				End If
			End Set
		End Property
#End Region

#Region "Feature/Mesh Line/Crease Line"

		''' <summary>
		''' Each of the three known types lazily creates its list when it is Nothing, so callers
		''' never get Nothing for them. Any other type returns Nothing. The live stored list is
		''' returned, so adding to it changes the model directly.
		''' </summary>
		Public Function GetSpecificFeatureList(ByVal featureType As GeneralDEF.FEATURE_TYPE) As ArrayList
			Select Case featureType
				Case GeneralDEF.FEATURE_TYPE.InternalBoundaryLine
					If FeatureInfoList Is Nothing Then
						FeatureInfoList = New ArrayList
					End If
					Return FeatureInfoList
				Case GeneralDEF.FEATURE_TYPE.MeshLine
					If MeshLineList Is Nothing Then
						MeshLineList = New ArrayList
					End If
					Return MeshLineList
				Case GeneralDEF.FEATURE_TYPE.CreaseLine
					If CreaseLineList Is Nothing Then
						CreaseLineList = New ArrayList
					End If
					Return CreaseLineList
			End Select
			Return Nothing
		End Function

		''' <summary>
		''' Replaces the stored reference for the given type, and unknown types are ignored. Passing
		''' Nothing is allowed for the getter, which recreates an empty list. Initialize, however,
		''' clears these three lists without a null check, so they must hold a list when it runs.
		''' </summary>
		Public Sub SetSpecificFeatureList(ByVal featureType As GeneralDEF.FEATURE_TYPE, ByVal fl As ArrayList)
			Select Case featureType
				Case GeneralDEF.FEATURE_TYPE.InternalBoundaryLine
					FeatureInfoList = fl
				Case GeneralDEF.FEATURE_TYPE.MeshLine
					MeshLineList = fl
				Case GeneralDEF.FEATURE_TYPE.CreaseLine
					CreaseLineList = fl
			End Select
		End Sub

		''' <summary>
		''' Uses a translation key per type with five Nothing arguments. Unknown types give an empty
		''' string, not an exception.
		''' </summary>
		Public Function GetSpecificFeatureName(ByVal featureType As GeneralDEF.FEATURE_TYPE) As String
			Select Case featureType
				Case GeneralDEF.FEATURE_TYPE.InternalBoundaryLine
					Return GlobalSettings.Language.Translate("TR_InternalBoundary", Nothing, Nothing, Nothing, Nothing, Nothing)
				Case GeneralDEF.FEATURE_TYPE.MeshLine
					Return GlobalSettings.Language.Translate("TR_MeshLine", Nothing, Nothing, Nothing, Nothing, Nothing)
				Case GeneralDEF.FEATURE_TYPE.CreaseLine
					Return GlobalSettings.Language.Translate("TR_CreaseLine", Nothing, Nothing, Nothing, Nothing, Nothing)
				Case Else
					Return ""
			End Select
		End Function

		''' <summary>
		''' Fixed short codes that are not translated, unlike the names above. An unknown type gives
		''' an empty string.
		''' </summary>
		Public Function GetSpecificFeatureCompactName(ByVal featureType As GeneralDEF.FEATURE_TYPE) As String
			Select Case featureType
				Case GeneralDEF.FEATURE_TYPE.InternalBoundaryLine
					Return "IBL"
				Case GeneralDEF.FEATURE_TYPE.MeshLine
					Return "ML"
				Case GeneralDEF.FEATURE_TYPE.CreaseLine
					Return "CL"
				Case Else
					Return ""
			End Select
		End Function

		''' <summary>
		''' Each map goes from an entity key to a position in that type's feature list. An unknown
		''' type returns Nothing, and the public helpers below dereference the result directly, so
		''' they must only be called with one of the three listed types.
		''' </summary>
		Private Function GetSpecificFeatureEntityMap(featureType As GeneralDEF.FEATURE_TYPE) As Dictionary(Of Integer, Integer)
			Select Case featureType
				Case GeneralDEF.FEATURE_TYPE.InternalBoundaryLine
					Return _internalBoundaryEntityMap
				Case GeneralDEF.FEATURE_TYPE.MeshLine
					Return _meshLineEntityMap
				Case GeneralDEF.FEATURE_TYPE.CreaseLine
					Return _creaseLineEntityMap
				Case Else
					Return Nothing
			End Select
		End Function

		Public Sub ClearFeatureEntityMap(featureType As GeneralDEF.FEATURE_TYPE)
			GetSpecificFeatureEntityMap(featureType).Clear()
		End Sub

		''' <summary>
		''' Add in the "feature index" corresponding to the particular entity key of a feature
		''' </summary>
		Public Sub AddFeatureToEntityMap(featureType As GeneralDEF.FEATURE_TYPE, key As Integer, featureIndex As Integer)
			' Dictionary.Add throws if the key already exists, so each entity key may be added
			' once per map until ClearFeatureEntityMap empties it.
			GetSpecificFeatureEntityMap(featureType).Add(key, featureIndex)
		End Sub

		''' <summary>
		''' Look up the "feature index" corresponding to the particular entity key of a feature
		''' </summary>
		Public Function FeatureIndexFromEntityKey(featureType As GeneralDEF.FEATURE_TYPE, key As Integer) As Integer
			' The starting value is overwritten by TryGetValue. A key that is not in the map
			' yields -1, which callers should treat as no feature.
			Dim featureIndex As Integer = 0
			If GetSpecificFeatureEntityMap(featureType).TryGetValue(key, featureIndex) Then
				Return featureIndex
			Else
				Return -1
			End If
		End Function

#End Region

#End Region

#Region "Constructors"

		''' <summary>
		''' Sets every field to a known default, including the -1 run-time sentinels and empty
		''' strings. It then calls Initialize, which clears the lists allocated here and resets
		''' identity and settings objects. Initialize also sets EleContourSettings back to Nothing
		''' after it is created below.
		''' </summary>
		Sub New()
			FlexPDETotalRunTime = -1.0
			FEHMTotalRunTime = -1.0
			GPTotalRunTime = -1.0
			_EvneRaTotalRunTime = -1.0
			EvneRaMinFOS = ""
			EvneRaMinFOSType = ""
			FlexPDEVersion = ""
			FlexPDELogVersion = ""
			IsFEHMSuccessfullyFinished = False
			ICReference = ""
			' Fixed starting key value for the custom slope mesh line template.
			CustomSlopeMeshLineTemplateKey = 200
			_showMeshTimerAlert = True
			ModelOrigin = SYMENIAProjectAndModel.MODEL_ORIGIN.ALL
			ModelProcessDetailsList = New ArrayList
			strProblemID = ""
			strProjectID = ""
			_TransientProblem = False
			_SeismicRespones = False
			_ForVerification = False
			_TutorialManual = False
			_VerificationManual = False
			_ExampleManual = False
			_NotValidFlexPDEStudent = False
			_DistributionModel = False
			_FEMVerificationReference = GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX.None
			_DATStressConversionChoice = SYMENIAInitialConditions.STRESS_CONVERSION_CHOICE.NOT_SPECIFIED
			_DATCoordinateConversionChoice = SYMENIAInitialConditions.COORDINATE_CONVERSION_CHOICE.NOT_SPECIFIED
			_GSE = ""
			_AdvancedLicense = ""
			CrossSectionData = Nothing
			CrossSectionDirection = CS_DIRECTION.Y
			RegionInfoList = New ArrayList
			SurfaceInfoList = New List(Of OneSurface)
			SoilInfoList = New List(Of SYMENIA.SVSFEModels.Materials.OneSoil)
			SVChemFehmCompList = New ArrayList
			SVChemFehmRxnList = New ArrayList
			SoloLayer = -1
			SoloRegion = -1
			SolrotorMode = SOLROTORModes.None
			SOLROTORSphereRadius = Double.MinValue
			SolrotorKeyIndex = 0
			SolrotorChildInfo = Nothing
			TempFeatureInfoList = New ArrayList
			FeatureInfoList = New ArrayList
			MeshLineList = New ArrayList
			CreaseLineList = New ArrayList
			TopSurfaceVisible = True
			TopSurfaceDisplayMode = TopSurfaceDisplayModes.Elevation
			TopSurfaceSitePhotoKey = -1
			UserDefinedSliceKey = -1
			' The three maps read by GetSpecificFeatureEntityMap are created here, because the
			' Clear, Add and lookup helpers dereference them without null checks.
			_internalBoundaryEntityMap = New Dictionary(Of Integer, Integer)
			_meshLineEntityMap = New Dictionary(Of Integer, Integer)
			_creaseLineEntityMap = New Dictionary(Of Integer, Integer)
			Clipped2dRegions = New List(Of List(Of SimplePolygon3D))
			' Two separate caches, one for the top boundary and one for the bottom boundary
			' position.
			_groundSegmentsTop = New GroundSegmentsCache(GroundSegmentsCache.BoundaryPosition.Top)
			_groundSegmentsBot = New GroundSegmentsCache(GroundSegmentsCache.BoundaryPosition.Bottom)
			WaterTable2DInfoList = New ArrayList
			Piezoline2DInfoList = New ArrayList
			WaterTable3DInfoList = New List(Of OneSurface)
			RunLogList = New ArrayList
			TunnelInfoList = New ArrayList
			WellPumpInfoList = New ArrayList
			RiverInfoList = New ArrayList
			_initialConditionIsoSurfaceSettings = Nothing
			Pseudo3DModel = Nothing
			GlobalStageVariables = New ArrayList
			_ExternalFileDic = New List(Of String())
			ArtWorks = New SYMENIA.SYMENIAArtWork.SYMENIAArtWorkSource
			_useMaterialColorsForLines = False
			_showVolumeWireframe = True
			MaterialColorScheme = GeneralDEF.COLOR_SCHEME.AUTUMN
			EleContourSettings = New ElevationContourSettings
			_boundaryNamesInUse = New Dictionary(Of String, Object)
			_originalRegionMap = New OriginalRegionEntityCache
			SVFLUX_BCs = New List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
			SVCHEM_BCs = New List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
			SVGasDiffusion_BCs = New List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
			SVHEAT_BCs = New List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
			SVAIR_BCs = New List(Of GeneralDEF.BC_FLUX_HEAT_CHEM)
			SVSOLID_BCs = New List(Of GeneralDEF.BC_SOLID)
			SVSEISMIC_BCs = New List(Of GeneralDEF.BC_SEISMIC)
			SVFlux_PointBCs = New SYMENIA.Model.BoundaryConditionSetList
			ChemFlux_PointBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVGasDiffusion_PointBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVHeat_PointBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVAirFlow_PointBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVSolid_PointBCs = New SYMENIA.Model.SolidBoundaryConditionSetList
			SVSeismic_PointBCs = New SYMENIA.Model.SeismicBoundaryConditionSetList
			SVFlux_SurfaceBCs = New SYMENIA.Model.BoundaryConditionSetList
			ChemFlux_SurfaceBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVGasDiffusion_SurfaceBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVHeat_SurfaceBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVAirFlow_SurfaceBCs = New SYMENIA.Model.BoundaryConditionSetList
			SVSolid_SurfaceBCs = New SYMENIA.Model.SolidBoundaryConditionSetList
			SVSeismic_SurfaceBCs = New SYMENIA.Model.SeismicBoundaryConditionSetList
			EdgeList = New List(Of GeneralDEF.Edge)
			GroundSurfaceEdgeList = New List(Of Integer)
			' These two values are chosen between by Get_nProb, so with these defaults it returns
			' 0 or 10.
			nProbGT = 0
			nProbGT2 = 10
			CriticalSolrotorResult = Nothing
			OriginalTopSurfaceEntity = Nothing
			CutoutBoundaryPoly = Nothing
			_isForAqueousChemBC = True
			ModelImporterIsRunning = False
			SlopeSolverIsRunning = False
			ModelCurrentlyRotated = False
			SolrotorControllerIsRunning = False
			' Must stay last: Initialize clears SurfaceInfoList, RegionInfoList, SoilInfoList, the
			' feature lists, RunLogList, ModelProcessDetailsList and the tunnel, well and river
			' lists unguarded, so they must already exist.
			Initialize()
		End Sub

		''' <summary>
		''' Resets the model to an empty state. It blanks the ID and GUID, resets the world box,
		''' empties the collections and replaces the settings objects with new instances.
		''' Collections cleared without a guard must be non-null at call time.
		''' </summary>
		Public Sub Initialize()
			ModelID = ""
			ModelGUID = Guid.Empty
			' Left as Nothing after a reset, including on construction, because this runs after
			' the constructor assigns a new instance.
			EleContourSettings = Nothing
			WorldCoordinateBox = New BoundingBox3d

			SurfaceInfoList.Clear()
			RegionInfoList.Clear()
			SoilInfoList.Clear()
			FeatureInfoList.Clear()
			MeshLineList.Clear()
			CreaseLineList.Clear()

			' These lists are cleared only when present. Some of them, such as the _Final and
			' piezometric 3D lists and SlicingInfoList, are not allocated by the constructor.
			If Piezoline2DInfoList IsNot Nothing Then
				Piezoline2DInfoList.Clear()
			End If
			If Piezometric3DInfoList IsNot Nothing Then
				Piezometric3DInfoList.Clear()
			End If
			If WaterTable2DInfoList IsNot Nothing Then
				WaterTable2DInfoList.Clear()
			End If
			If WaterTable2DInfoList_Final IsNot Nothing Then
				WaterTable2DInfoList_Final.Clear()
			End If
			If WaterTable3DInfoList IsNot Nothing Then
				WaterTable3DInfoList.Clear()
			End If
			If WaterTable3DInfoList_Final IsNot Nothing Then
				WaterTable3DInfoList_Final.Clear()
			End If
			RunLogList.Clear()

			' New objects are assigned rather than reset in place. Any outside code still holding
			' the previous instances keeps the old values.
			GlobalModelSettings = New SVSFEModelSettings
			SourceData = New SourceData
			_initialConditionSettings = New SYMENIAInitialConditions
			OutputSettings = New SYMENIAOutputSettings

			If GlobalStageVariables IsNot Nothing Then
				GlobalStageVariables.Clear()
			End If

			ModelProcessDetailsList.Clear()

			If SlicingInfoList IsNot Nothing Then
				SlicingInfoList.Clear()
			End If
			TunnelInfoList.Clear()
			WellPumpInfoList.Clear()
			RiverInfoList.Clear()
		End Sub

#End Region

		''' <summary>
		''' Returns nProbGT2 only when the current solver is GP, the model has SVFlux and it has no
		''' SVSolid. Every other case returns nProbGT. Example with the constructor defaults: GP
		''' with flux and no solid gives 10, and anything else gives 0.
		''' </summary>
		Public Function Get_nProb() As Integer
			Dim solver As GlobalSettings.SOLVER = CurrentSolver()
			If solver = GlobalSettings.SOLVER.GP AndAlso HasSVFlux() AndAlso Not HasSVSolid() Then
				Return nProbGT2
			Else
				Return nProbGT
			End If
		End Function

		''' <summary>
		''' In 2D with a 3D-to-2D source, the YZ view puts model Y on the horizontal screen axis, so
		''' it uses Scaling.Y. Every other case uses Scaling.X.
		''' </summary>
		Public Function GetCurrentHorizontalScale() As Double

			If dataSource3DTo2D IsNot Nothing AndAlso Is2DView Then
				Select Case CurrentView()
					Case GeneralDEF.VIEW_MODE.YZ_2D
						Return Scaling.Y
					Case Else
						Return Scaling.X
				End Select
			Else
				Return Scaling.X
			End If

		End Function

		''' <summary>
		''' In the XZ, YZ and SD slice views, the vertical screen axis is elevation, so Scaling.Z is
		''' used. The plan view and non-2D cases use Scaling.Y. Example: YZ_2D gives horizontal Y
		''' and vertical Z, while plan view gives X and Y.
		''' </summary>
		Public Function GetCurrentVerticalScale() As Double

			If dataSource3DTo2D IsNot Nothing AndAlso Is2DView Then
				Select Case CurrentView()
					Case GeneralDEF.VIEW_MODE.YZ_2D, GeneralDEF.VIEW_MODE.XZ_2D, GeneralDEF.VIEW_MODE.SD_2D
						Return Scaling.Z
					Case Else
						Return Scaling.Y
				End Select
			Else
				Return Scaling.Y
			End If

		End Function

		''' <summary>
		''' New Integer(3) allocates four slots (indices 0 to 3), all starting at 0. The properties
		''' below index them by CInt(selectionMode), so a mode value outside 0..3 throws
		''' IndexOutOfRangeException.
		''' </summary>
		Private _currentRegionIndex() As Integer = New Integer(3) {}
		Private _currentSurfaceIndex() As Integer = New Integer(3) {}

		Public Property CurrentRegionIndex(ByVal selectionMode As GeneralDEF.SelectionMode) As Integer
			Get
				Return _currentRegionIndex(CInt(selectionMode))
			End Get
			Set(ByVal value As Integer)
				_currentRegionIndex(CInt(selectionMode)) = value
			End Set
		End Property

		Public Property CurrentSurfaceIndex(ByVal selectionMode As GeneralDEF.SelectionMode) As Integer
			Get
				Return _currentSurfaceIndex(CInt(selectionMode))
			End Get
			Set(ByVal value As Integer)
				_currentSurfaceIndex(CInt(selectionMode)) = value
			End Set
		End Property

		''' <summary>
		''' Returns the position of the first zone node in the given FEA state whose Points
		''' selection flag is set. It returns -1 when FEAStates is Nothing, the state index is out
		''' of range, or nothing is selected. Every state must be an AcuMeshFEAState and every
		''' collection item a ZoneNode, or DirectCast throws.
		''' </summary>
		Public ReadOnly Property AcuMeshSelectedRegionIndex(ByVal currentStateIndex As Integer) As Integer
			Get
				If (FEAStates IsNot Nothing) Then
					If (0 <= currentStateIndex AndAlso currentStateIndex < FEAStates.Count) Then
						Dim feaState As AcuMeshFEAState = DirectCast(FEAStates(currentStateIndex), AcuMeshFEAState)
						Dim zn As ZoneNode
						For regionIndex As Integer = 0 To feaState.Collection.Count - 1
							zn = DirectCast(feaState.Collection(regionIndex), ZoneNode)
							If zn(GeneralDEF.SelectionMode.Points) Then
								Return regionIndex
							End If
						Next
					End If
				End If
				Return -1
			End Get
		End Property

		''' <summary>
		''' Scans zones in order and returns the first selected node's index within its own zone,
		''' not a global index. Example: zone 0 has no selected nodes and zone 1 has node 3
		''' selected, so the result is 3. It returns -1 under the same conditions as the region
		''' lookup.
		''' </summary>
		Public ReadOnly Property AcuMeshSelectedNodeIndex(ByVal currentStateIndex As Integer) As Integer
			Get
				If (FEAStates IsNot Nothing) Then

					If (0 <= currentStateIndex AndAlso currentStateIndex < FEAStates.Count) Then
						Dim feaState As AcuMeshFEAState = DirectCast(FEAStates(currentStateIndex), AcuMeshFEAState)
						Dim zn As ZoneNode
						For regionIndex As Integer = 0 To feaState.Collection.Count - 1
							zn = DirectCast(feaState.Collection(regionIndex), ZoneNode)
							Dim nodeCount As Integer = zn.Zone.NodeCount
							For nodeIndex As Integer = 0 To nodeCount - 1
								If zn.Selected(GeneralDEF.SelectionMode.Points, nodeIndex) Then
									Return nodeIndex
								End If
							Next
						Next
					End If
				End If
				Return -1
			End Get
		End Property

		''' <summary>
		''' Same scan as the node lookup, but over ElementCount cells using the ObjectCells
		''' selection mode. The result is again local to the zone where it is found.
		''' </summary>
		Public ReadOnly Property AcuMeshSelectedCellIndex(ByVal currentStateIndex As Integer) As Integer
			Get
				If FEAStates IsNot Nothing AndAlso currentStateIndex >= 0 AndAlso currentStateIndex < FEAStates.Count Then
					Dim feaState As AcuMeshFEAState = DirectCast(FEAStates(currentStateIndex), AcuMeshFEAState)
					Dim zn As ZoneNode
					For regionIndex As Integer = 0 To feaState.Collection.Count - 1
						zn = DirectCast(feaState.Collection(regionIndex), ZoneNode)
						Dim cellCount As Integer = zn.Zone.ElementCount
						For cellIndex As Integer = 0 To cellCount - 1
							If zn.Selected(GeneralDEF.SelectionMode.ObjectCells, cellIndex) Then
								Return cellIndex
							End If
						Next
					Next
				End If

				Return -1
			End Get
		End Property

		''' <summary>
		''' Resolved on each read from the entity store by MODEL_KEY, and XmlIgnore keeps it out of
		''' XML serialization. DirectCast of a missing entity yields Nothing.
		''' </summary>
		<XmlIgnore>
		Public ReadOnly Property ModelVolume As SYMENIA.SYMENIAEntities.ModelVolume
			Get
				Return DirectCast(EntityFromKey(MODEL_KEY), SYMENIAEntities.ModelVolume)
			End Get
		End Property

		''' <summary>
		''' Each ModelVolumeBackend(-1) call re-resolves the volume for the back end's current
		''' method index. AndAlso stops at the first Nothing, so Data is only read when a volume
		''' exists.
		''' </summary>
		Public Function IsBackendModelVolumeValid() As Boolean

			Return ((ModelVolumeBackend(-1) IsNot Nothing) AndAlso (ModelVolumeBackend(-1).Data IsNot Nothing) AndAlso (ModelVolumeBackend(-1).Data.Count > 0))


		End Function

		''' <summary>
		''' Uses the back-end volume only when all of these hold: running as back end, a back-end
		''' volume with at least one data item, and slope settings requesting CarveMassFromVolume.
		''' Otherwise it falls back to the front-end ModelVolume.
		''' </summary>
		Public ReadOnly Property ModelVolumeCurrent As SYMENIA.SYMENIAEntities.ModelVolume
			Get
				If GlobalSettings.IsBackEnd AndAlso IsBackendModelVolumeValid() AndAlso GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso GlobalModelSettings.SlopeAnalysisSettings.CarveMassFromVolume Then
					Return ModelVolumeBackend(-1)
				Else
					Return ModelVolume
				End If

			End Get
		End Property


		''' <summary>
		''' ModelVolumes holds entity keys, one per method position, which are resolved through
		''' EntityFromKey. An index of -1 means the back end's current MethodIndexInAvailableList.
		''' Example: with three keys, -1 and a current method of 2 resolve the third key, while
		''' index 3 returns Nothing. Any missing link in the chain also returns Nothing.
		''' </summary>
		Public ReadOnly Property ModelVolumeBackend(Optional index As Integer = -1) As SYMENIA.SYMENIAEntities.ModelVolume
			Get
				If BEDataSource Is Nothing OrElse BEDataSource.svBESlopeDataSource Is Nothing Then
					Return Nothing
				End If
				If index = -1 Then
					index = BEDataSource.svBESlopeDataSource.MethodIndexInAvailableList
				End If
				If BEDataSource.svBESlopeDataSource.ModelVolumes Is Nothing Then
					Return Nothing
				End If
				If index >= BEDataSource.svBESlopeDataSource.ModelVolumes.Count OrElse index < 0 Then
					Return Nothing
				End If
				Dim entity As EntityBase = EntityFromKey(BEDataSource.svBESlopeDataSource.ModelVolumes(index))
				If entity IsNot Nothing Then
					Return DirectCast(entity, SYMENIAEntities.ModelVolume)
				Else
					Return Nothing
				End If
			End Get
		End Property


		<XmlIgnore>
		Public ReadOnly Property SDSliceEntity As SYMENIA.SYMENIAEntities.ModelSlice
			Get
				Return DirectCast(EntityFromKey(SD_SLICE_KEY), SYMENIAEntities.ModelSlice)
			End Get
		End Property

		''' <summary>
		''' Looks up a grouping entity by its fixed collection key and returns its Collection, or
		''' Nothing when the key is not in the store. If the key held a non-grouping entity,
		''' DirectCast would throw. The collection properties that follow use this same pattern.
		''' </summary>
		<XmlIgnore>
		Public ReadOnly Property SurfaceEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(SURFACE_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property WaterTableEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(WATER_TABLE_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property TensionCrackEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(TENSION_CRACK_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property TensionCrackTextureEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(TENSION_CRACK_TEXTURE_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property FluxSectionEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(FLUX_SECTION_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property ScatterDataEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(SCATTER_DATA_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property BlockSearchEntities As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(BLOCK_SEARCH_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property PlotsEntites As SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(PLOT_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, GroupingEntity).Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property SlopeSurfaceEntities As SYMENIA.SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(SLOPE_SURFACE_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GroupingEntity).Collection
				Else : Return Nothing
				End If
			End Get
		End Property

		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property OriginalRegionEntities As SYMENIA.SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(ORIGINAL_REGIONS_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GroupingEntity).Collection
				Else : Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' Returns the entity itself, not a collection, cast to GeometryNode.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property DefaultInitialRegion As SYMENIA.SYMENIAEntities.GeometryNode
			Get
				Dim gn As EntityBase = EntityFromKey(DEFAULT_REGION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GeometryNode)
				Else : Return Nothing
				End If
			End Get
		End Property
		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property UnionRegionEntities As SYMENIA.SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(UNION_REGIONS_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GroupingEntity).Collection
				Else : Return Nothing
				End If
			End Get
		End Property

		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property BeddingGuides As SYMENIA.SYMENIAEntities.EntityCollection
			Get
				' Casts before the null test. DirectCast of Nothing yields Nothing, so a missing
				' key still reaches the Else branch.
				Dim parentGroupingEntity As GroupingEntity = DirectCast(EntityFromKey(BEDDING_COLLECTION_KEY), GroupingEntity)
				If parentGroupingEntity IsNot Nothing Then
					Return parentGroupingEntity.Collection
				Else
					Return Nothing
				End If
			End Get
		End Property
		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property BeddingsVis As SYMENIA.SYMENIAEntities.EntityCollection
			Get
				Dim parentGroupingEntity As GroupingEntity = DirectCast(EntityFromKey(BEDDING_VIS_COLLECTION_KEY), GroupingEntity)
				If parentGroupingEntity IsNot Nothing Then
					Return parentGroupingEntity.Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property ContouredSurfaceRegionEntities As SYMENIA.SYMENIAEntities.EntityCollection
			Get
				Dim gn As EntityBase = EntityFromKey(CONTOURED_SURFACE_REGION_COLLECTION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GroupingEntity).Collection
				Else : Return Nothing
				End If
			End Get
		End Property

		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property ContouredTopSurfaceRegionEntity As SYMENIA.SYMENIAEntities.GeometryNode
			Get
				Dim gn As EntityBase = EntityFromKey(CONTOURED_TOP_SURFACE_REGION_KEY)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GeometryNode)
				Else : Return Nothing
				End If
			End Get
		End Property

		''' <summary>
		''' The setter keeps the field and the InternalEntities entry for COMPOSITE_TOP_SURFACE_KEY
		''' in step. Removing first prevents a second entry under that key.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()>
		Public Property CompositeTopSurface As SYMENIA.SYMENIAEntities.GeometryNode
			Get
				Return _compositeTopSurface
			End Get
			Set(value As SYMENIA.SYMENIAEntities.GeometryNode)
				_compositeTopSurface = value
				InternalEntities.RemoveByKey(COMPOSITE_TOP_SURFACE_KEY)
				InternalEntities.Add(value)
			End Set
		End Property

		''' <summary>
		''' When no separate original has been set, the getter falls back to the current composite
		''' top surface. Assigning Nothing removes the stored entry and restores that fallback.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()>
		Public Property CompositeOriginalTopSurface As SYMENIA.SYMENIAEntities.GeometryNode
			Get
				If (_compositeOriginalTopSurface Is Nothing) Then
					Return _compositeTopSurface
				End If
				Return _compositeOriginalTopSurface
			End Get
			Set(value As SYMENIA.SYMENIAEntities.GeometryNode)
				_compositeOriginalTopSurface = value
				InternalEntities.RemoveByKey(COMPOSITE_ORIGINAL_TOP_SURFACE_KEY)
				If (value Is Nothing) Then
					Return
				End If
				InternalEntities.Add(value)
			End Set
		End Property

		<System.Xml.Serialization.XmlIgnore()>
		Public Property CompositeBedrockSurface As SYMENIA.SYMENIAEntities.GeometryNode
			Get
				Return _compositeBedrockSurf
			End Get
			Set(value As SYMENIA.SYMENIAEntities.GeometryNode)
				_compositeBedrockSurf = value
				InternalEntities.RemoveByKey(COMPOSITE_BEDROCK_SURFACE_KEY)
				InternalEntities.Add(value)
			End Set
		End Property

		''' <summary>
		''' One entity per method, keyed by FOS_CONTOUR_SURFACE_KEY_BASE plus methodIndex. Example:
		''' methodIndex 2 reads the key at base + 2, and Nothing is returned if no entity is stored
		''' there.
		''' </summary>
		<System.Xml.Serialization.XmlIgnore()>
		Public ReadOnly Property FosContouredTopSurfaceRegionEntity(ByVal methodIndex As Integer) As SYMENIA.SYMENIAEntities.GeometryNode
			Get
				Dim gn As EntityBase = EntityFromKey(FOS_CONTOUR_SURFACE_KEY_BASE + methodIndex)
				If gn IsNot Nothing Then
					Return DirectCast(gn, SYMENIAEntities.GeometryNode)
				Else : Return Nothing
				End If
			End Get
		End Property

		<XmlIgnore>
		Public ReadOnly Property WaterSensors As SYMENIAEntities.EntityCollection
			Get
				' Casts straight to GroupingEntity. A missing key gives Nothing, which the
				' following test turns into a Nothing result.
				Dim gn As GroupingEntity = DirectCast(EntityFromKey(WATER_SENSORS_COLLECTION_KEY), GroupingEntity)
				If gn IsNot Nothing Then
					Return gn.Collection
				Else
					Return Nothing
				End If
			End Get
		End Property

	End Class
End Namespace
