Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.DBaseModule

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource

        Inherits SYMENIADataSource

#Region "Model Settings and Data"
#Region "Global Model Settings"

#End Region
#Region "Model Geometry"

#Region "Model Regions"

        ''' <summary>
        ''' The information of all model regions.
        ''' </summary>
        ' <XmlArray("Regions")>
        ' <XmlArrayItem("Region", GetType(OneRegion))>
        ' Public RegionInfoList As System.Collections.ArrayList
#End Region

#Region "Model Surfaces"

#Region "Model Surface Information List"

        ''' <summary>
        ''' The information of all the model surfaces
        ''' </summary>
        ' <XmlArray("Surfaces")>
        ' <XmlArrayItem("Surface", GetType(OneSurface))>
        ' Public SurfaceInfoList As List(Of OneSurface)
#End Region

#Region "IC Iso Surface Information List"

#End Region

#End Region
#End Region
#Region "Model Results"


#End Region
#Region "Model Stage Variables (Statistical Analysis)"

        ''' <summary>
        ''' The global stage variables
        ''' </summary>
        ' <XmlArray("GlobalStageVariables")>
        ' <XmlArrayItem("GlobalStageVariable", GetType(VariablesStageable.STAGE_VARIABLES))>
        ' Public GlobalStageVariables As System.Collections.ArrayList

#End Region

#Region "Model Edges"

#End Region

#End Region

#Region "Model Initial Condition Settings "

        ''' <summary>
        ''' Get initial condition based on type. Return nothing if initial condition does not exist.
        ''' </summary>
        ''' <param name="icProcess"></param>
        ''' <param name="icType">The initial condition type.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Get_IntitialConditionBC_NoCreateByType(icProcess As SYMENIAInitialConditions.IC_VARIABLE_TYPE, icType As SYMENIAInitialConditions.INITIAL_CONDITION_TYPES) As SYMENIAInitialConditions.INITIAL_CONDITIONS
            Dim ics As SYMENIAInitialConditions.INITIAL_CONDITIONS
            If InitialConditionSettings.InitialConditionList.Count > 0 Then
                ' Find the value
                For i As Integer = 0 To InitialConditionSettings.InitialConditionList.Count - 1
                    ics = InitialConditionSettings.InitialConditionList(i)
                    ' The first active entry matching both process and type is returned; inactive
                    ' entries are skipped. An empty list returns Nothing.
                    If ics.ICProcess = icProcess AndAlso ics.ICType = icType AndAlso ics.Active Then
                        Return ics
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Get initial condition based on key. Return nothing if initial condition does not exist.
        ''' </summary>
        ''' <param name="icProcess"></param>
        ''' <param name="intBNIndex">Boundary condition index.</param>
        ''' <param name="intBCSurfaceIndex">Boundary condition surface index.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Get_IntitialConditionBC_NoCreateByKey(icProcess As SYMENIAInitialConditions.IC_VARIABLE_TYPE, intBNIndex As Integer, intBCSurfaceIndex As Integer) As SYMENIAInitialConditions.INITIAL_CONDITIONS
            Dim ics As SYMENIAInitialConditions.INITIAL_CONDITIONS
            If InitialConditionSettings.InitialConditionList.Count > 0 Then
                ' Find the value
                For i As Integer = 0 To InitialConditionSettings.InitialConditionList.Count - 1
                    ics = InitialConditionSettings.InitialConditionList(i)
                    ' Same scan, keyed by BN index and surface index. Nothing is created on a
                    ' miss.
                    If ics.ICProcess = icProcess AndAlso ics.ICBNIndex = intBNIndex AndAlso ics.ICBCSurfaceIndex = intBCSurfaceIndex AndAlso ics.Active Then
                        Return ics
                    End If
                Next
            End If
            Return Nothing
        End Function


        ''' <summary>
        ''' gets the initial condition based in the BN and BCSurface Index. If initial condition does not exist, create it.
        ''' </summary>
        ''' <param name="icProcess">what time of initial condition to be retrieved</param>
        ''' <param name="intBNIndex">the BN index to be used, default value of -1</param>
        ''' <param name="intBCSurfaceIndex">the BCSurface index to be used, default value of -1</param>
        ''' <returns>a reference to the initial condition</returns>
        ''' <remarks></remarks>
        Public Function InitialCondition(icProcess As SYMENIAInitialConditions.IC_VARIABLE_TYPE, Optional intBNIndex As Integer = -1, Optional intBCSurfaceIndex As Integer = -1) As SYMENIAInitialConditions.INITIAL_CONDITIONS
            ' run search function
            Return InitialConditionSettings(icProcess,
                                                            CurrentSolver(),
                                                            TransientProblem,
                                                            HasGeneralConsolidation, HasSaturatedLargeStrainConsolidation,
                                                            intBNIndex, intBCSurfaceIndex,
                                                            SYMENIAInitialConditions.IC_VARIABLE.NONE,
                                                            SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE,
                                                            HasPseudo3DConsolidationAnalysis())
        End Function

        ''' <summary>
        ''' gets the groundwater initial condition for the specified software.
        ''' </summary>
        ''' <param name="softwareID">which software to get the initial condition for</param>
        ''' <returns>a reference to the initial condition</returns>
        ''' <remarks></remarks>
        Public Function Get_GroundWaterInitialCondition(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As SYMENIAInitialConditions.INITIAL_CONDITIONS
            ' run search function
            Return InitialConditionSettings.Get_GroundWaterInitialCondition(softwareID,
                                                                            CurrentSolver(),
                                                                            TransientProblem,
                                                                            HasGeneralConsolidation,
                                                                            HasSaturatedLargeStrainConsolidation)
        End Function

        ''' <summary>
        ''' The initial condition iso surface settings of the model (3D models only).
        ''' </summary>
        ''' <returns></returns>
        Public Property InitialConditionIsoSurfaceSettings As InitialConditionIsoSurfaceSettings
            Get
                ' Non-3D models always get Nothing, even after a value was set. The setter stores
                ' any value regardless of system type.
                If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                    ' The settings are built on first read when unset, so assigning Nothing forces
                    ' a rebuild on the next read.
                    If Me._initialConditionIsoSurfaceSettings Is Nothing Then RecalculateICIsoSurfaceSettings()
                    Return _initialConditionIsoSurfaceSettings
                End If

                Return Nothing

            End Get
            Set(value As InitialConditionIsoSurfaceSettings)
                _initialConditionIsoSurfaceSettings = value
            End Set
        End Property

#End Region

#Region "BoundingBox Initialization"

        ''' <summary>
        ''' Initializes the model with the initial bounding box, independent of the SystemType.
        ''' </summary>
        ''' <param name="initialBoundingBox">The initial bounding box. Can be nothing if the model has not been initialized yet.</param>
        ''' <remarks>The surface elevations for the 3D initialization are calculated from the bounding box.</remarks>
        Public Sub InitializeModel(initialBoundingBox As BoundingBox3d)

            ' Default initial bounding box
            If initialBoundingBox Is Nothing Then
                ' A Nothing box is replaced by one built from DefaultBoundingBox.
                initialBoundingBox = New BoundingBox3d(DefaultBoundingBox)
            End If

            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' The bottom and top of the box become the two constant surfaces. False means the
                ' initial region is created.
                Initialize3DModel(initialBoundingBox.MinX, initialBoundingBox.MinY, initialBoundingBox.MinZ, initialBoundingBox.MaxX, initialBoundingBox.MaxY, initialBoundingBox.MaxZ, initialBoundingBox.MinZ, initialBoundingBox.MaxZ, False)

            ElseIf SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then

                ' For a horizontal 1D model the X range is passed as the Y range as well;
                ' RecalculateBoundingBox keeps the same pairing.
                Initialize2DModel(initialBoundingBox.MinX, initialBoundingBox.MinX, initialBoundingBox.MinZ, initialBoundingBox.MaxX, initialBoundingBox.MaxX, initialBoundingBox.MaxZ)
                ' For 1D models, make the default Center and width values smaller than 50 centimeters
                GlobalModelSettings.ModelSettings.Center1DP = 0.5
                GlobalModelSettings.ModelSettings.Width1DP = 0.2

            ElseIf SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then

                ' For a vertical 1D model the Y range is passed as the X range as well.
                Initialize2DModel(initialBoundingBox.MinY, initialBoundingBox.MinY, initialBoundingBox.MinZ, initialBoundingBox.MaxY, initialBoundingBox.MaxY, initialBoundingBox.MaxZ)

                ' For 1D models, make the default Center and width values smaller than 50 centimeters
                GlobalModelSettings.ModelSettings.Center1DP = 0.5
                GlobalModelSettings.ModelSettings.Width1DP = 0.2

            Else
                Initialize2DModel(initialBoundingBox.MinX, initialBoundingBox.MinY, initialBoundingBox.MinZ, initialBoundingBox.MaxX, initialBoundingBox.MaxY, initialBoundingBox.MaxZ)
            End If

        End Sub

        ''' <summary>
        ''' Initializes the model in 2D with the specified coordinates.
        ''' </summary>
        ''' <param name="minX"></param>
        ''' <param name="minY"></param>
        ''' <param name="minZ"></param>
        ''' <param name="maxX"></param>
        ''' <param name="maxY"></param>
        ''' <param name="maxZ"></param>
        ''' <remarks>Please refer to Initialize3DModel for a more complete description of the initialization of the model.</remarks>
        Public Sub Initialize2DModel(minX As Double, minY As Double, minZ As Double, maxX As Double, maxY As Double, maxZ As Double)

            ' Initialize the WorldCoordinateBox
            ' this box will be expanded with model size
            ' so should never be smaller than 
            ' original model size
            With WorldCoordinateBox
                ' The box is overwritten with the given coordinates, not merged with its old ones.
                .MinX = minX
                .MaxX = maxX
                .MinY = minY
                .MaxY = maxY
                .MinZ = minZ
                .MaxZ = maxZ
            End With

            ' Define a region of the same area with an unspecified material.
            Dim oRegion As New OneRegion
            oRegion.RegionID = 1
            oRegion.RegionName = "R1"
            ' -1 marks a region with no soil assigned.
            oRegion.RegionSoilIndex = -1
            ' RegionInfoList must already exist. The region is appended without clearing, so ID 1
            ' and name R1 are unique only on an empty list.
            RegionInfoList.Add(oRegion)

        End Sub

        ''' <summary>
        ''' Initializes the model in 3D with the specified coordinates.
        ''' </summary>
        ''' <param name="minX"></param>
        ''' <param name="minY"></param>
        ''' <param name="minZ"></param>
        ''' <param name="maxX"></param>
        ''' <param name="maxY"></param>
        ''' <param name="maxZ"></param>
        ''' <param name="sngS1"></param>
        ''' <param name="sngS2"></param>
        ''' <param name="blnCreateAs">If true, no initial region is added.</param>
        ''' <remarks></remarks>
        Public Sub Initialize3DModel(minX As Double, minY As Double, minZ As Double,
                                 maxX As Double, maxY As Double, maxZ As Double, ByVal sngS1 As Double, ByVal sngS2 As Double, ByVal blnCreateAs As Boolean)

            ' Initialize the WorldCoordinateBox
            ' this box will be expanded with model size
            ' so should never be smaller than 
            ' original model size
            With WorldCoordinateBox
                .MinX = minX
                .MaxX = maxX
                .MinY = minY
                .MaxY = maxY
                .MinZ = minZ
                .MaxZ = maxZ
            End With

            ' With blnCreateAs, the world box and both surfaces are still set up; only the region
            ' is skipped.
            If Not blnCreateAs Then

                ' Define a region of the same area with an unspecified material.
                Dim oRegion As New OneRegion
                oRegion.RegionID = 1
                oRegion.RegionName = "R1"

                ' The single layer between the two surfaces gets soil index -1 and one
                ' LimitedLayers flag, keeping both lists the same length.
                oRegion.RegionLayerSoilIndex = New List(Of Integer)
                oRegion.RegionLayerSoilIndex.Add(-1)
                oRegion.LimitedLayers = New List(Of Boolean)
                oRegion.LimitedLayers.Add(True)
                RegionInfoList.Add(oRegion)

            End If

            ' Add 2 constant surfaces
            InitializeASurface(minX, minY, maxX, maxY, sngS1)
            ' sngS1 is added before sngS2, so on an empty list they get IDs 1 and 2.
            InitializeASurface(minX, minY, maxX, maxY, sngS2)

            ' Every surface in the list has its boundary conditions reset, not only the two just
            ' added.
            For i As Integer = 0 To SurfaceInfoList.Count - 1
                Dim SfcInfo As OneSurface = SurfaceInfoList(i)
                ResetSurfaceBCs(SfcInfo.SurfaceID)
            Next

        End Sub

        Public Sub InitializeASurface(minX As Double, minY As Double, maxX As Double, maxY As Double, sngElev As Double)
            Dim oSurface As New OneSurface(Me)
            ' IDs are Count + 1, so they are one-based and match list position only while surfaces
            ' are appended and never removed.
            oSurface.SurfaceID = SurfaceInfoList.Count + 1
            oSurface.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
            oSurface.SurfaceConstant = sngElev


            oSurface.GridXs.Add(minX)
            oSurface.GridXs.Add(maxX)
            oSurface.GridYs.Add(minY)
            oSurface.GridYs.Add(maxY)

            ' GRID_Z is filled without New, so it is a value type, and each Add stores its own
            ' copy.
            Dim gridz As GeneralDEF.GRID_Z
            gridz.Z = 0
            gridz.isSet = 0

            ' Four Z entries, one per node of the 2 × 2 grid of X and Y values above.
            For i As Integer = 0 To 3
                oSurface.GridZs.Add(gridz)
            Next

            SurfaceInfoList.Add(oSurface)
        End Sub

        ''' <summary>
        ''' Auqires the current editing view for the model.
        ''' </summary>
        ''' <returns>The current editing view for the model.</returns>
        ''' <remarks></remarks>
        Public Function CurrentView() As GeneralDEF.VIEW_MODE
            ' XYZFlyby shares the XYZ mode with XYZView. A DisplayView value without a case here
            ' throws, so a new view needs a case.
            Select Case CurrentDisplayView
                Case Is = SYMENIADataSource.DisplayView.PlanView
                    Return GeneralDEF.VIEW_MODE.XY_2D
                Case Is = SYMENIADataSource.DisplayView.XYZView
                    Return GeneralDEF.VIEW_MODE.XYZ
                Case Is = SYMENIADataSource.DisplayView.XZSlice
                    Return GeneralDEF.VIEW_MODE.XZ_2D
                Case Is = SYMENIADataSource.DisplayView.YZSlice
                    Return GeneralDEF.VIEW_MODE.YZ_2D
                Case Is = SYMENIADataSource.DisplayView.SDSlice
                    Return GeneralDEF.VIEW_MODE.SD_2D
                Case Is = SYMENIADataSource.DisplayView.XYZFlyby
                    Return GeneralDEF.VIEW_MODE.XYZ
                Case Else
                    Throw New Exception("Invalid display view.")
            End Select
        End Function

#End Region

#Region "Global Stage Variables"

        ''' <summary>
        ''' Gets the global stage variable for the variable and software, creating it if none exists.
        ''' </summary>
        ''' <param name="variableID"></param>
        ''' <param name="softwareID"></param>
        ''' <returns></returns>
        ''' <remarks>NOTE: This method uses the concept of "software" that was used in SVFlux, but should not be used in the new SYMENIA, except in the
        ''' Analysis side of the programs to differentiate between calculated and measured data for SVFlux.</remarks>
        Public Function OneGlobalVar(variableID As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE) As VariablesStageable.STAGE_VARIABLES

            Dim oGlobalVar As VariablesStageable.STAGE_VARIABLES = Nothing

            If IsNothing(GlobalStageVariables) Then
                GlobalStageVariables = New ArrayList
            End If

            For i = 0 To Me.GlobalStageVariables.Count - 1
                oGlobalVar = Me.GlobalStageVariables(i)
                If oGlobalVar.variableID = variableID AndAlso oGlobalVar.softwareID = softwareID Then
                    Return oGlobalVar
                End If

                ' An entry with this variable ID but no software (NULL, or the enum's default
                ' value) is treated as SVFLUX and permanently relabelled.
                If oGlobalVar.variableID = variableID Then
                    If oGlobalVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL OrElse
                               oGlobalVar.softwareID = Nothing Then
                        oGlobalVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        ' Writing the entry back makes the relabelling stick whether the list
                        ' holds a reference or a boxed copy. This happens during a lookup, so
                        ' every unassigned entry met before a match is converted, even when the
                        ' search then fails and a new entry is appended.
                        Me.GlobalStageVariables(i) = oGlobalVar
                        If oGlobalVar.softwareID = softwareID Then
                            Return oGlobalVar
                        End If
                    End If
                End If
            Next

            oGlobalVar = New VariablesStageable.STAGE_VARIABLES
            oGlobalVar.variableID = variableID
            oGlobalVar.softwareID = softwareID
            oGlobalVar.include = True
            oGlobalVar.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
            oGlobalVar.stageValueList = New ArrayList

            Me.GlobalStageVariables.Add(oGlobalVar)

            Return oGlobalVar
        End Function

        ''' <summary>
        ''' Gets the index of the global stage variable for the variable and software.
        ''' </summary>
        ''' <param name="variableID"></param>
        ''' <param name="softwareID"></param>
        ''' <returns>returns the index of the global variable with the same variableID and softwareID parameters, creates a new one if none exist and return the index of the new one</returns>
        Public Function OneGlobalVariableIndex(variableID As Integer, softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Integer

            Dim oGlobalVar As VariablesStageable.STAGE_VARIABLES = Nothing

            If IsNothing(GlobalStageVariables) Then
                GlobalStageVariables = New ArrayList
            End If

            For i = 0 To Me.GlobalStageVariables.Count - 1
                oGlobalVar = Me.GlobalStageVariables(i)
                If oGlobalVar.variableID = variableID AndAlso oGlobalVar.softwareID = softwareID Then
                    Return i
                End If

                ' Same relabelling rule as OneGlobalVar. Keep both methods in step so that the
                ' index lookup and the entry lookup agree.
                If oGlobalVar.variableID = variableID Then
                    If oGlobalVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL OrElse
                               oGlobalVar.softwareID = Nothing Then
                        oGlobalVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        Me.GlobalStageVariables(i) = oGlobalVar
                        If oGlobalVar.softwareID = softwareID Then
                            Return i
                        End If
                    End If
                End If
            Next

            oGlobalVar = New VariablesStageable.STAGE_VARIABLES
            oGlobalVar.variableID = variableID
            oGlobalVar.softwareID = softwareID
            oGlobalVar.include = True
            oGlobalVar.method = VariablesStageable.DISTRIBUTION_METHOD.monte_carlo
            oGlobalVar.stageValueList = New ArrayList

            Me.GlobalStageVariables.Add(oGlobalVar)

            ' Add appends at the end, so the new entry sits at Count - 1.
            Return GlobalStageVariables.Count - 1

        End Function


#End Region


        ''' <summary>
        ''' The default bounding box for the model (for validation).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore>
        Protected Overrides ReadOnly Property DefaultBoundingBox() As BoundingBox3d
            Get
                ' A new box is built on each read, so callers can change the result without
                ' affecting later reads.
                Return New BoundingBox3d(0, 1, 0, 1, 0, 1)
            End Get
        End Property

        ''' <summary>
        ''' Recalculates the bounding box for the model (live).
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub RecalculateBoundingBox(Optional ByRef modelExtentsChanged As Boolean = False)

            ' get the initial extents
            Dim initialExtents = GetModelExtents()

            If BoundingBoxIncludeInvisible = True Then
                BoundingBox = New BoundingBox3d(ModelGeometricBoundingBox) ' ModelBoundingBox does no longer include invisible items
            Else
                BoundingBox = New BoundingBox3d(ModelVisibilityBoundingBox) ' ModelBoundingBox does no longer include invisible items
            End If

            ' sort out infinity values
            If Double.IsNaN(BoundingBox.MinX) OrElse Double.IsInfinity(BoundingBox.MinX) Then
                ' An empty box can carry infinite or NaN bounds. Min takes Max when only Min is
                ' bad. If Min is still bad afterwards, both become 0, and that zero-width axis is
                ' padded below.
                BoundingBox.MinX = BoundingBox.MaxX
            End If
            If Double.IsNaN(BoundingBox.MinX) OrElse Double.IsInfinity(BoundingBox.MinX) Then
                BoundingBox.MinX = 0
                BoundingBox.MaxX = 0
            End If
            If Double.IsNaN(BoundingBox.MinY) OrElse Double.IsInfinity(BoundingBox.MinY) Then
                BoundingBox.MinY = BoundingBox.MaxY
            End If
            If Double.IsNaN(BoundingBox.MinY) OrElse Double.IsInfinity(BoundingBox.MinY) Then
                BoundingBox.MinY = 0
                BoundingBox.MaxY = 0
            End If
            If Double.IsNaN(BoundingBox.MinZ) OrElse Double.IsInfinity(BoundingBox.MinZ) Then
                BoundingBox.MinZ = BoundingBox.MaxZ
            End If
            If Double.IsNaN(BoundingBox.MinZ) OrElse Double.IsInfinity(BoundingBox.MinZ) Then
                BoundingBox.MinZ = 0
                BoundingBox.MaxZ = 0
            End If

            ' first make sure model has good minimum distance between bounds in all 
            ' directions especially for 2D models
            Dim minDimension As Double = Math.Max(Math.Max(BoundingBox.Delta.X, BoundingBox.Delta.Y), BoundingBox.Delta.Z)
            If minDimension = 0 Then
                minDimension = 1.0
            Else
                minDimension = minDimension / 100.0
            End If

            If BoundingBox.MinX = BoundingBox.MaxX Then
                BoundingBox.MaxX += minDimension
            End If
            If BoundingBox.MinY = BoundingBox.MaxY Then
                BoundingBox.MaxY += minDimension
            End If
            If BoundingBox.MinZ = BoundingBox.MaxZ Then
                BoundingBox.MaxZ += minDimension
            End If

            ' Max still less than Min first check if reasonable values
            Dim DefaultBBox As BoundingBox3d = DefaultBoundingBox
            ' Only an inverted axis reaches this point, because equal bounds were just padded.
            ' That axis falls back to the default box.
            If BoundingBox.MinX > BoundingBox.MaxX Then
                BoundingBox.MinX = DefaultBBox.MinX
                BoundingBox.MaxX = DefaultBBox.MaxX
            End If
            If BoundingBox.MinY > BoundingBox.MaxY Then
                BoundingBox.MinY = DefaultBBox.MinY
                BoundingBox.MaxY = DefaultBBox.MaxY
            End If
            If BoundingBox.MinZ > BoundingBox.MaxZ Then
                BoundingBox.MinZ = DefaultBBox.MinZ
                BoundingBox.MaxZ = DefaultBBox.MaxZ
            End If
            DefaultBBox = Nothing

            ' expand view bounds box by the margin on each side
            With BoundingBox
                ' The margin is BoundingBoxMargin percent of the smaller scaled X or Y extent; the
                ' Z extent does not influence it. The same scaled distance is then added on both
                ' sides of all three axes. Example: DeltaX 100, DeltaY 40, all scaling 1 and
                ' margin 10 give 4 units on each side of X, Y and Z.
                Dim modelSize As Double = Math.Min(.DeltaX * Scaling.X, .DeltaY * Scaling.Y) * BoundingBoxMargin / 100
                .MinX -= modelSize / Scaling.X
                .MaxX += modelSize / Scaling.X
                .MinY -= modelSize / Scaling.Y
                .MaxY += modelSize / Scaling.Y
                .MinZ -= modelSize / Scaling.Z
                .MaxZ += modelSize / Scaling.Z
            End With

            ' to prevent max bounding box spin out of control
            BoundingBox.MinX = Math.Max(BoundingBox.MinX, -500000000.0)
            BoundingBox.MinY = Math.Max(BoundingBox.MinY, -500000000.0)
            BoundingBox.MinZ = Math.Max(BoundingBox.MinZ, -500000000.0)
            BoundingBox.MaxX = Math.Min(BoundingBox.MaxX, 500000000.0)
            BoundingBox.MaxY = Math.Min(BoundingBox.MaxY, 500000000.0)
            BoundingBox.MaxZ = Math.Min(BoundingBox.MaxZ, 500000000.0)

            ' if model is in obvious error

            If WorldCoordinateBox.MinX > WorldCoordinateBox.MaxX Then ResetWorldCoordinateBox()

            ' For horizontal 1D models the Y bounds mirror the X bounds, matching InitializeModel,
            ' which passes the X range as the Y range. The 1D coordinates and flux lines are
            ' rebuilt only once the bounds are final.
            If SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                BoundingBox.MinY = BoundingBox.MinX
                BoundingBox.MaxY = BoundingBox.MaxX
                GeneralCode.Update1DModelCoord(Me)
                GeneralCode.Update1DModelFluxLines(Me)
            ElseIf SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                BoundingBox.MinX = BoundingBox.MinY
                BoundingBox.MaxX = BoundingBox.MaxY
                GeneralCode.Update1DModelCoord(Me)
                GeneralCode.Update1DModelFluxLines(Me)
            End If

            Dim finalExtents = GetModelExtents()

            ' Extents are read before any change and again after the 1D updates. The flag is true
            ' when EquivalentTo, called with 4, finds them different.
            modelExtentsChanged = Not initialExtents.EquivalentTo(finalExtents, 4)

            ' no need to do anything with the 3D Bounding box because the DrawBounds is just a special surface
            ' so the bounds are taken in the bounding box already in the surface information list


        End Sub

#Region "3D"

        ''' <summary>
        ''' The highest lower bound for the groundwater surface elevation of a 1D problem at the
        ''' specified X and Y location of a 2D region. If no lower bound is found an arbitraty large value
        ''' is returned to shut down any saturated flow in the 1D sub-problem.
        ''' </summary>
        ''' <param name="x0">The X location of the 1D model surface interface.</param>
        ''' <param name="y0">The Y location of the same interface.</param>
        ''' <returns>The highest lower bound for the groundwater surface elevation of a 1D problem.</returns>
        Public Function FindDaylightedLowerBound(x0 As Double, y0 As Double) As Double

            Dim modelMinX As Double, modelMinY As Double, modelMaxX As Double, modelMaxY As Double
            Me.GetTrueModelBoundary(modelMinX, modelMaxX, modelMinY, modelMaxY, True)

            ' The vertical line starts 1000 units below the lowest model Y, so any edge crossing
            ' x0 under y0 lies on it.
            Dim y1 As Double = modelMinY - 1000.0
            Dim highestLowerBound As Double = Double.MinValue
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim oRegion As OneRegion = RegionInfoList(regionIndex)
                For polygonIndex As Integer = 0 To oRegion.PolygonList.Count - 1
                    Dim oPolygon As OneRegionPolygon = oRegion.PolygonList(polygonIndex)
                    ' Each vertex starts the edge to the next one, and Mod wraps the last vertex
                    ' back to the first to close the polygon. Edges wholly left or right of x0 are
                    ' skipped. An edge with an end exactly at x0 is still tested.
                    For pointIndex As Integer = 0 To oPolygon.nVertex - 1
                        ' We trying to exclude points where the vertical line and segment do not intersect
                        ' by not including line segment with both cooridnates with the same at X,Y
                        If oPolygon.pVertex(pointIndex).X < x0 AndAlso oPolygon.pVertex(((pointIndex + 1) Mod oPolygon.nVertex)).X < x0 Then Continue For
                        If oPolygon.pVertex(pointIndex).X > x0 AndAlso oPolygon.pVertex(((pointIndex + 1) Mod oPolygon.nVertex)).X > x0 Then Continue For

                        Dim X As Double, Y As Double
                        If SYMENIAUtilities.Geometry.LineLine2DIntersected(x0, y1, x0, modelMaxY, oPolygon.pVertex(pointIndex).X, oPolygon.pVertex(pointIndex).Y,
                                                 oPolygon.pVertex((pointIndex + 1) Mod oPolygon.nVertex).X,
                                                 oPolygon.pVertex((pointIndex + 1) Mod oPolygon.nVertex).Y, X, Y, False) Then
                            ' Only crossings at or below y0 count, and the highest of them is
                            ' kept.
                            If Y > highestLowerBound AndAlso
                               Y <= y0 Then
                                highestLowerBound = Y
                            End If
                        End If
                    Next

                Next

            Next

            ' With no crossing at or below y0, the value stays at Double.MinValue, which is below
            ' y1, so y0 itself is returned.
            If highestLowerBound < y1 Then
                highestLowerBound = y0 ' 'out of the model' point
            End If

            Return highestLowerBound

        End Function

#End Region

        Public Sub GetExternalGeometryXCoordinates(ByRef values As List(Of Double))
            ' The list is cleared first, so the result holds only the current regions' external X
            ' values. The caller must pass an existing list.
            values.Clear()
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim oRegion As OneRegion = RegionInfoList(regionIndex)
                For polygonIndex As Integer = 0 To oRegion.PolygonList.Count - 1
                    Dim oPolygon As OneRegionPolygon = oRegion.PolygonList(polygonIndex)
                    For pointIndex As Integer = 0 To oPolygon.nVertex - 1
                        If oPolygon.pVertex(pointIndex).IsExternalRegionPoint(Me) Then
                            ' The list stays sorted and free of exact duplicates. BinarySearch
                            ' returns the bitwise complement of the insert position when a value
                            ' is absent, and Not turns it back. Example: in {1, 5}, searching 3
                            ' returns -2, and Not -2 is 1, so 3 goes between them.
                            Dim insertIndex = values.BinarySearch(oPolygon.pVertex(pointIndex).X)
                            If insertIndex < 0 Then
                                insertIndex = Not insertIndex
                                values.Insert(insertIndex, oPolygon.pVertex(pointIndex).X)
                            End If
                        End If
                    Next
                Next
            Next

        End Sub

        ''' <summary>
        ''' Checks to see if all of the layers of the region are void of a soil material.
        ''' </summary>
        ''' <param name="surfaceIndex">The surface index to check for a void layer.</param>
        ''' <returns></returns>
        ''' <remarks>Works only for 2D models at this point.</remarks>
        Public Function AllRegionLayersAreVoid(surfaceIndex As Integer) As Boolean

            ' With no regions, or no soil in any checked layer, the result stays True. The scan
            ' stops at the first soil found.
            Dim allVoid As Boolean = True

            For i As Integer = 0 To RegionInfoList.Count - 1

                Dim oRegion As OneRegion = RegionInfoList(i)
                Dim layerIndex As Integer
                ' The layer index is clamped to the region's last layer. Example: with 3 layers
                ' and surface index 5, both checks read layer 2. A region with no layers gives -1
                ' and is skipped.
                layerIndex = Math.Min(oRegion.RegionLayerSoilIndex.Count - 1, surfaceIndex)
                If layerIndex >= 0 AndAlso oRegion.RegionLayerSoilIndex.Count > layerIndex Then

                    Dim soilIndex = oRegion.RegionLayerSoilIndex(layerIndex)
                    ' RegionID - 1 is passed as the region's position. This holds only while
                    ' region IDs are one-based and follow list order.
                    Dim sngRegionLayerStageSoilIndex = GeneralCode.RegionLayerStageSoilIndex(Me, oRegion.RegionID - 1, layerIndex, soilIndex, -1, True)

                    If Not SoilByKey(sngRegionLayerStageSoilIndex) Is Nothing Then
                        allVoid = False
                        Exit For
                    End If
                End If

                ' The layer at surfaceIndex - 1 is checked as well. Surface 0 has none, so only
                ' one check runs for it.
                If surfaceIndex > 0 Then
                    layerIndex = Math.Min(oRegion.RegionLayerSoilIndex.Count - 1, surfaceIndex - 1)
                    If layerIndex >= 0 AndAlso oRegion.RegionLayerSoilIndex.Count > layerIndex Then
                        Dim soilIndex = oRegion.RegionLayerSoilIndex(layerIndex)
                        Dim sngRegionLayerStageSoilIndex = GeneralCode.RegionLayerStageSoilIndex(Me, oRegion.RegionID - 1, layerIndex, soilIndex, -1, True)
                        If Not SoilByKey(sngRegionLayerStageSoilIndex) Is Nothing Then
                            allVoid = False
                            Exit For
                        End If
                    End If
                End If
                oRegion = Nothing
            Next

            Return allVoid

        End Function

        Public Function IsOuterEdge(regionIndex As Integer, polygonIndex As Integer, pointIndex As Integer) As Boolean
            For Each edgeIndex In GroundSurfaceEdgeList
                ' GroundSurfaceEdgeList is one-based, hence the - 1. A match needs region, polygon
                ' and point index to agree.
                Dim segment = EdgeList(edgeIndex - 1)
                If segment.regionIndex = regionIndex AndAlso
                   segment.polygonIndex = polygonIndex AndAlso
                   segment.pointIndex = pointIndex Then
                    Return True
                End If
            Next
            Return False
        End Function


        Public Function GetSelectedSegments(selectionMode As GeneralDEF.SelectionMode, isSegmentOrLine As Boolean) As IEnumerable(Of (Integer, Integer))

            Dim list As New List(Of (Integer, Integer))

            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim oRegion As OneRegion = RegionInfoList(regionIndex)

                ' Add model segments
                For polygonIndex As Integer = 0 To oRegion.PolygonList.Count - 1
                    ' Add polygon segments
                    Dim oPolygon As OneRegionPolygon = oRegion.PolygonList(polygonIndex)
                    ' AndAlso binds tighter than OrElse. In PointsOnly mode every vertex of a
                    ' selected polygon is taken, whatever its own flags. In other modes a vertex
                    ' is taken if it, its line or its side wall is selected. The vertex key stands
                    ' for the segment starting there.
                    For segmentIndex As Integer = 0 To oPolygon.nVertex - 1
                        ' /vertex index/   /next vertex index/
                        ' vertex      x____                    x____
                        ' Does the starting vertex of the segment needs to be selected for the requested selection (isSegmentOrLine)
                        Dim segment = oPolygon.pVertex(segmentIndex)
                        ' If selectionMode is by Lines then exclude PointsOnly
                        If selectionMode = GeneralDEF.SelectionMode.Points AndAlso oPolygon.Selected OrElse
                          selectionMode <> GeneralDEF.SelectionMode.Points AndAlso (segment.Selected OrElse segment.LineSelected OrElse segment.SideWallSelected) Then
                            list.Add((regionIndex, segment.Key))
                        End If
                    Next

                Next

                ' Add model circles
                For circleIndex As Integer = 0 To oRegion.CircleList.Count - 1
                    Dim oCircle As OneRegionCircle = oRegion.CircleList(circleIndex)
                    ' A circle contributes only its point0 key, under the same rule as polygon
                    ' vertices.
                    Dim segment = oCircle.point0
                    If selectionMode = GeneralDEF.SelectionMode.Points AndAlso oCircle.Selected OrElse
                            selectionMode <> GeneralDEF.SelectionMode.Points AndAlso (segment.Selected OrElse segment.LineSelected OrElse segment.SideWallSelected) Then
                        list.Add((regionIndex, segment.Key))
                    End If
                Next
            Next

            ' If the list is based on Lines or Model Segments then expand the list with model lines 
            ' containing the selected segments
            Dim listOut As New List(Of (Integer, Integer))
            ' Each selected segment is followed by the segments that match it. Nothing removes
            ' duplicates, so a segment can appear more than once.
            For Each item In list
                listOut.Add(item)
                If isSegmentOrLine Then
                    ' Segment or line selection passes ignoreEndPoint False; other selections pass
                    ' True. The region index is looked up again from each key.
                    listOut.AddRange(GetTouchingSegments(item.Item2).Select(Function(pointKey) (GetRegionIndexByKey(pointKey), pointKey)))
                Else
                    listOut.AddRange(GetTouchingSegments(item.Item2, True).Select(Function(pointKey) (GetRegionIndexByKey(pointKey), pointKey)))
                End If
            Next

            Return listOut.AsEnumerable()

        End Function

        ''' <summary>
        ''' Get the list of segments touching any of the vertices of the input segment (specified by the parameter)
        ''' </summary>
        ''' <param name="segmentID"></param>
        ''' <param name="ignoreEndPoint">If true, it ignores touching vertices of the segment's end using less than operator sign..., otherwise use less-equal</param>
        ''' <returns></returns>
        Public Function GetTouchingSegments(segmentID As Integer, Optional ignoreEndPoint As Boolean = False) As IEnumerable(Of Integer)
            ' Find the polygon the segment belongs to and search..
            Dim isFound As Boolean = False
            ' If the key is not found, these zeros go unused and the result is empty.
            Dim x0, y0, x1, y1 As Double
            x0 = 0
            y0 = 0
            x1 = 0
            y1 = 0
            Dim getXY = Sub(regionPolygon As OneRegionPolygon, vertIndex As Integer, ByRef vertX As Double, ByRef vertY As Double, ByRef vertX1 As Double, ByRef vertY1 As Double)
                            vertX = regionPolygon.pVertex(vertIndex).X
                            vertY = regionPolygon.pVertex(vertIndex).Y
                            vertX1 = regionPolygon.pVertex((vertIndex + 1) Mod regionPolygon.nVertex).X
                            vertY1 = regionPolygon.pVertex((vertIndex + 1) Mod regionPolygon.nVertex).Y
                        End Sub

            ' Find the segment HERE and call the function above to find the x0, y0, and x1 and y1
            For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                Dim oRegion As OneRegion = RegionInfoList(regionIndex)
                Dim intPolygonCount = oRegion.PolygonList.Count
                For polygonIndex As Integer = 0 To intPolygonCount - 1

                    Dim rPolygon As OneRegionPolygon = DirectCast(oRegion.PolygonList(polygonIndex), OneRegionPolygon)
                    For vertexIndex As Integer = 0 To rPolygon.nVertex - 1
                        ' The first vertex with this key defines the segment. Its end is the next
                        ' vertex, wrapping to the first.
                        If rPolygon.pVertex(vertexIndex).Key = segmentID Then
                            ' Found the polygon and the first vertex of the segment
                            getXY(rPolygon, vertexIndex, x0, y0, x1, y1)
                            isFound = True
                            Exit For
                        End If
                    Next

                    ' Exit For leaves only the innermost loop, so the found flag is checked at
                    ' each level to stop the whole search at the first match.
                    If isFound Then
                        Exit For
                    End If

                Next
                If isFound Then
                    Exit For
                End If
            Next

            ' With ignoreEndPoint, a segment matches in either direction. Without it, only the
            ' forward direction matches here, and the swapped call further down catches the
            ' reverse, so both modes end up matching the same segments. Coordinates are compared
            ' exactly, with no tolerance, so a candidate must share both endpoints with the
            ' searched segment.
            Dim matchXY = Function(x2 As Double, y2 As Double, x3 As Double, y3 As Double) If(ignoreEndPoint,
                    (x2 = x0 AndAlso y2 = y0 AndAlso x3 = x1 AndAlso y3 = y1) OrElse
                    (x2 = x1 AndAlso y2 = y1 AndAlso x3 = x0 AndAlso y3 = y0),
                    (x2 = x0 AndAlso y2 = y0 AndAlso x3 = x1 AndAlso y3 = y1) OrElse
                    (x2 = x0 AndAlso y2 = y0 AndAlso x3 = x1 AndAlso y3 = y1))

            Dim segmentIDs As New List(Of Integer)
            If isFound Then
                For regionIndex As Integer = 0 To RegionInfoList.Count - 1
                    Dim oRegion As OneRegion = RegionInfoList(regionIndex)
                    Dim intPolygonCount = oRegion.PolygonList.Count
                    For polygonIndex As Integer = 0 To intPolygonCount - 1
                        Dim oPolygon As OneRegionPolygon = DirectCast(oRegion.PolygonList(polygonIndex), OneRegionPolygon)
                        Dim n As Integer = oPolygon.nVertex
                        ' For any lines return only half of the the vertices
                        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse Me.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            n = oPolygon.nVertex \ 2
                        End If
                        For vertexIndex As Integer = 0 To n - 1
                            Dim pVertex = oPolygon.pVertex(vertexIndex)
                            Dim x2, y2, x3, y3 As Double
                            ' The searched segment itself is never returned.
                            If pVertex.Key = segmentID Then
                                Continue For
                            End If
                            getXY(oPolygon, vertexIndex, x2, y2, x3, y3)
                            If matchXY(x2, y2, x3, y3) AndAlso (vertexIndex <= oPolygon.nVertex \ 2 - 1 OrElse Me.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso
                               Me.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                                segmentIDs.Add(pVertex.Key)
                            End If
                            ' Swapping the arguments tests the reversed direction. A zero-length
                            ' candidate equal to a zero-length searched segment passes both tests
                            ' and is added twice.
                            If Not ignoreEndPoint AndAlso matchXY(x3, y3, x2, y2) AndAlso (vertexIndex <= oPolygon.nVertex \ 2 - 1 OrElse Me.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso
                               Me.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                                segmentIDs.Add(pVertex.Key)
                            End If

                        Next

                    Next
                Next
            End If

            Return segmentIDs.AsEnumerable()

        End Function


    End Class

End Namespace
