' Holds slope stability analysis configuration and helpers for reading it. SlopeMaterialType scans
' the materials applied to a model and reports which shear strength models they use.
' AnalysisSettings is a serializable set of public fields covering search, solver, 3D rotation,
' seismic and output options. Its constructor selects Spencer, a circular slip and slope search,
' then calls SetDefaults to reset solver counts and tolerances. Other members translate between
' method indices and positions among the selected methods, and derive slip direction, legacy angle
' and rotation origin from the slope direction line, preferring back-end critical mass results
' when they exist.
Imports System.Windows.Forms
Imports SYMENIA.NativeAlgorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SVSCAD
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.SAFE

Namespace SVSFEModels.EvneRa.Common
    Public Class SlopeMaterialType
        ''' <summary>
        ''' Walks every MATERIAL_STRENGTH_INDEX value in the order Enum.GetValues gives, and keeps
        ''' the shear strength name of each one that some applied soil uses. The Contains check
        ''' stops a name being added twice when two indices map to the same name. The result is an
        ''' empty array when no soil matches any index.
        ''' </summary>
        Public Shared Function MaterialTypeKeywordsPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As String()
            Dim keywordList = New List(Of String)
            For Each materialIndex As Constant.MATERIAL_STRENGTH_INDEX In [Enum].GetValues(GetType(Constant.MATERIAL_STRENGTH_INDEX))
                If SlopeMaterialType.MaterialModelPresent(svDataSource, materialIndex) AndAlso Not keywordList.Contains(MaterialStrength.GetShearStrengthName(materialIndex)) Then
                    keywordList.Add(MaterialStrength.GetShearStrengthName(materialIndex))
                End If
            Next
            Return keywordList.ToArray()
        End Function

        ''' <summary>
        ''' Linear scan of the model's applied materials. It returns True at the first soil whose
        ''' strength index equals materialType, and False for an empty material list.
        ''' </summary>
        Public Shared Function MaterialModelPresent(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal materialType As Constant.MATERIAL_STRENGTH_INDEX) As Boolean
            Dim oneSoils = svDataSource.GetModelAppliedMaterials()
            For Each soil As OneSoil In oneSoils
                If soil.MaterialStrengthIndex = materialType Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

    <Serializable()>
    Public Class AnalysisSettings

#Region "Global"

        ''' <summary>
        ''' True when either staged construction or staged excavation is switched on.
        ''' </summary>
        Public ReadOnly Property Staged_Model As Boolean
            Get
                Return Me.blnStaged_ConstructionModel OrElse Me.blnStaged_ExcavationModel
            End Get
        End Property

        ''' <summary>
        ''' EnableGao alone is not enough, because Gao iterations count only when CSD is also
        ''' enabled.
        ''' </summary>
        Public ReadOnly Property UseGao As Boolean
            Get
                Return EnableCSD AndAlso EnableGao
            End Get
        End Property

        ''' <summary>
        ''' The pivot is the end point of the slope direction line when blnEndPointAsRotationCenter
        ''' is set, otherwise the start point. It is derived on every read, so it is kept out of
        ''' XML.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ReadOnly Property RotationOrigin As Vector2d
            Get
                If blnEndPointAsRotationCenter Then
                    Return slopeDirectionEndPoint.ToVector2d()
                Else
                    Return slopeDirectionStartPoint.ToVector2d()
                End If
            End Get
        End Property

        ''' <summary>
        ''' The VB upper bound is inclusive, so this array holds TotalMethodNumber + 1 flags. The
        ''' last slot, index TotalMethodNumber, is the extra entry that TotalSelectedMethods counts
        ''' on its own.
        ''' </summary>
        Public blnAnalysisMethodSelected(Constant.TotalMethodNumber) As Boolean

        Public SAFEModelSettings As SAFEModelSettings

        Public SlipSurfaceType As Constant.SLIP_TYPE
        Public SearchMethod As Constant.SEARCH_METHOD
        Public iSeedGreco As Integer
        Public blnCompositeIncluded As Boolean = False 'include slip Surface suggested by composite

        Public blnCrackforReverseCurvature As Boolean = True
        Public SlipSurfaceDirection As Constant.SLOPE_DIRECTION = Constant.SLOPE_DIRECTION.Left_To_Right
        Public NumberofSurfaces As Integer
        Public InitialAngleAtToe As Slope_DEF.InitialAngleAtToe

        Public blnUseSegmentLength As Boolean
        Public SegmentLength As Double = 2.0

        Public AutoRefineSettings As Slope_DEF.AutoRefine_Settings

        Public cuckooSearch As Slope_DEF.Cuckoo_Search

        Public blnChecked_Wedges As Boolean
        Public blnChecked_Ellipsoid As Boolean
        Public blnChecked_GeneralSurfaces As Boolean
        Public EnableHybridEllipsoid As Boolean = False

        <Serializable()>
        Public Enum CombinatorialSlipModes
            EveryCombination
            One
            AllAtOnce
        End Enum

        Public Combinatorial As CombinatorialSlipModes = CombinatorialSlipModes.EveryCombination

        Public BeddingsShapeMass As Boolean = True

        ''' <summary>
        ''' Nullable, so Nothing means no value is forced.
        ''' </summary>
        Public ForceAoA As Double? = Nothing
        Public AdjustBoundary As Boolean = False
        Public EnforceEntryExit As Boolean = True
        Public CarveMassFromVolume As Boolean = True

        Public SlipOutlineCalcLimit As Integer = 1000
        Public MaxActiveColumns As Integer = 80000

        Public EnableFosMapCalculation As Boolean = True

        Public EnableFosMapFileOutput As Boolean = False
        Public EnablePostFailureGroundSurfaceOutput As Boolean = False
        Public EnableCriticalMassShapeOutput As Boolean = False
        Public SolverMultithreading As Boolean = True

        ''' <summary>
        ''' Spline Coefficients for f(x,y)
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public PWP_SplineCoefficient As Slope_DEF.SPLINE_COEFFICIENT

        <Xml.Serialization.XmlIgnore()>
        Public PWP_Kriging2D As Kriging3d = Nothing

        <Xml.Serialization.XmlIgnore()>
        Public PWP_Kriging3D As Kriging4d = Nothing

        Public blnUseMinDepth As Boolean = False
        ''' <summary>
        ''' Backing field for MinSlipSurfaceDepth. SetDefaults resets it to 0.01.
        ''' </summary>
        Private minSSDepth As Double

        ''' <summary>
        ''' Initialised from the integer 0, which converts to False.
        ''' </summary>
        Public blnUseMinVolume As Boolean = 0
        Public MinimumSlipVolume As Double = 1.0

        Public blnUseMinActiveColumn As Boolean = 0
        Public minActiveColumns As Integer = 1

        ''' <summary>
        ''' Backing field for OptimizationTolerance. SetDefaults does not touch it, so it stays 0
        ''' unless something assigns it.
        ''' </summary>
        Private optToler As Double
        Private _ConvergenceTolerance As Double
        Private maxIteration As Integer
        Private nSlice As Integer

        Public blnEliminateSlipSurfaces As Boolean = False
        Public blnUseMinSliceWidth As Boolean = False
        Public dblMinSliceWidth As Double = 0.001

        Public StatisticAnalysisMethod As Constant.STATISTIC_METHOD
        Public ProbabilityAndSensitivitySettings As Slope_DEF.ProbabilityANDSensitivitySettings

        ''' <summary>
        ''' Counts the PROBABILITY_INDEX members when the object is created. It is excluded from
        ''' XML, so a loaded instance recomputes it instead of reading it back.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public TotalNumberProbability As Integer = [Enum].GetValues(GetType(Constant.PROBABILITY_INDEX)).Length()
        Public SpatialVariabilityType As Constant.SPATIAL_VARIABILITY_TYPE = Constant.SPATIAL_VARIABILITY_TYPE.None
        Public RandomFieldSettings As RFEM.RandomField_Settings
        Public SpatiaVariability As Slope_DEF.SPATIAL_VARIABILITY
        Public FoSReferenceSoftwareNameID As Integer = 6
        Public FOSReference(Constant.TotalMethodNumber) As Slope_DEF.MF_FoS

        ''' <summary>
        ''' Restores slice count, grid size, convergence tolerance, iteration limit and minimum
        ''' depth, but leaves method flags, slip type and most public fields alone. The F literals
        ''' are Single values widened to Double, so the stored tolerance and depth are the
        ''' single-precision approximations of 0.001 and 0.01.
        ''' </summary>
        Public Sub SetDefaults()
            Me.nSlice = 30
            Me.nX = 50
            Me.nY = 50
            Me._ConvergenceTolerance = 0.001F
            Me.maxIteration = 50

            Me.minSSDepth = 0.01F
            ' The field has no initializer, so during construction it is Nothing and this branch
            ' is skipped. The nested reset applies only when SetDefaults is called after
            ' SAFEModelSettings has been assigned.
            If Me.SAFEModelSettings IsNot Nothing Then
                Me.SAFEModelSettings.SetDefaults()
            End If
            ' This is the only public field SetDefaults restores, and it uses the same value as
            ' the field initializer.
            MaxActiveColumns = 80000
        End Sub

#End Region

#Region "3D"

        Public RotationEnabled As Boolean = False
        Public RotationAngles As New List(Of Double)

        Public EnableCSD As Boolean = True
        Public EnableGao As Boolean = False
        Public MaxGaoIterations As Integer = 5

        Public solverOption As Constant.SOLVER_3D_OPTION = Constant.SOLVER_3D_OPTION.CLARA_W

        '' 3D properites
        Public blnStaged_ConstructionModel As Boolean
        Public blnStaged_ExcavationModel As Boolean

        Public slopeDirectionStartPoint As SIMPLE_2D_POINT_D
        Public slopeDirectionEndPoint As SIMPLE_2D_POINT_D
        <Xml.Serialization.XmlIgnore>
        Public slopeDirectionStartPointHeight As Double = 0.0
        <Xml.Serialization.XmlIgnore>
        Public slopeDirectionEndPointHeight As Double = 0.0
        ''' <summary>
        ''' Stays NaN until a direction is set. With NaN, GetLegacyRotationAngle falls through to 0
        ''' and SlipDirectionFromRotationAngle gives Left_To_Right, because every comparison with
        ''' NaN is false.
        ''' </summary>
        Public slopeDirectionAngle As Double = Double.NaN

        Public ShowSlopeDirectionLine As Boolean = True
        Public ShowSlopeDirectionLineLabels As Boolean = True

        Public blnOptimizeRotationAngle As Boolean = False
        Public blnEndPointAsRotationCenter As Boolean = False
        ''' <summary>
        ''' A Single literal widened to Double, like the tolerances in SetDefaults.
        ''' </summary>
        Public sngAngleTolerence As Double = 0.1F
        Public KulhawyContourSetting As KulhawyContourSettings

        '' Spencer 
        Public SideFnLamdaMP As Slope_DEF.SIDE_FUNCTION_LAMDA = New Slope_DEF.SIDE_FUNCTION_LAMDA()
        Public SideFnLamdaGLE As Slope_DEF.SIDE_FUNCTION_LAMDA = New Slope_DEF.SIDE_FUNCTION_LAMDA()
        Public SideFnLamdaSarma As Slope_DEF.SIDE_FUNCTION_LAMDA = New Slope_DEF.SIDE_FUNCTION_LAMDA()
        Public lamdaXYList As List(Of Double)
        ' Not used for serialization. Spencer method for x-section only.

        <Xml.Serialization.XmlIgnore>
        Public SideFnLamdaSpencer As Slope_DEF.SIDE_FUNCTION_LAMDA = New Slope_DEF.SIDE_FUNCTION_LAMDA() With {.SideFnType = Constant.SIDE_FUNCTION_TYPE.Constant}

        ''' <summary>
        ''' Lower and upper bounds of the lambda range.
        ''' </summary>
        Public sngLambda_Min As Double = -0.2
        Public sngLambda_Max As Double = 5.0
        Public initialFOS As Double = 1.0

        '' Advanced
        Public blnCheck_M_Alpha As Boolean = True
        Public blnSetShearStrengthAsZero As Boolean = True
        Public M_AlphaRowsThreshold As Double = 10.0

        'NewMethods
        Public SeismicLoad As New Slope_DEF.Seismic_Loading
        Public blnApplyRapidDrawDown As Boolean = False
        Public blnApplyRapidDrawDownDistance As Boolean = False
        Public RDDDistance As Double

        '' Optimization
        Public blnOptimize As Boolean = False
        Public NumberOfOptimizationIterations As Integer = 5000

        Public IterationsMult3d As Integer = 5
        Public OptimDetailPass As Boolean = True

#End Region

        ''' <summary>
        ''' holding the sequence of rotational and translational sliding
        ''' </summary>
        Private methods As ArrayList

        Public Sarma_Settings As Slope_DEF.Sarma_NonVertical_Slice_Settings

        <Xml.Serialization.XmlArray("SLICE_Boundary"), Xml.Serialization.XmlArrayItem(GetType(Slope_DEF.SLICE_BOUNDARY), ElementName:="B")>
        Public SliceBoundaryList As List(Of Slope_DEF.SLICE_BOUNDARY)

        Public EnableAdvancedSeismic As Boolean = False
        Public advancedSeismicAnalysisSettings As Slope_DEF.Advanced_Seismic_Analysis

        Public blnPerformLiquefaction As Boolean = False
        Public LiquefactionSettings As Slope_DEF.LIQUEFACTION_SETTINGS

        Public BlastDisturbanceZoneList As List(Of Slope_DEF.BLAST_DISTURBANCE_ZONE) = New List(Of Slope_DEF.BLAST_DISTURBANCE_ZONE)

        Public nX As Integer
        Public nY As Integer
        Public showMesh As Boolean = True

        Public ConsiderVSS As Boolean = False
        Public blnActive_VSS As Boolean = False

        Public ConsiderToeSS As Boolean = False

        Public blnUseSteffensenIteration As Boolean = True

        Public ExcludeOutSideColumnSlipSurfaces As Boolean = True

        Public PointLoadsFormat As CADDEF.LINE_STROKE = New CADDEF.LINE_STROKE()
        Public distLoadsFormat As CADDEF.LINE_STROKE = New CADDEF.LINE_STROKE()

        <Xml.Serialization.XmlElement("BACK_ANALYSIS")>
        Public objBackAnalysis As Slope_DEF.BACK_ANALYSIS_SETTINGS

        ''' <summary>
        ''' By default only this module runs, without the coupled flow or solid analyses.
        ''' </summary>
        Public CoupledModelAnalyzeOption As ANALYZE_OPTION = ANALYZE_OPTION.ONLY_EXECUTE_EVNERA

        <Serializable()>
        Public Enum ANALYZE_OPTION
            ONLY_EXECUTE_EVNERA
            ALWAYS_EXECUTE_SVFLUX_SVSOLID
            ASK_EXECUTE_SVFLUX_SVSOILD
        End Enum

        ''' <summary>
        ''' Field initializers run before this body. Of the flag array, which starts all False, only
        ''' Spencer is set here, so a fresh instance reports one selected method. SetDefaults runs
        ''' last and may override values set above.
        ''' </summary>
        Public Sub New()
            Me.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right
            Me.blnAnalysisMethodSelected(Constant.METHOD_INDEX.Spencer) = True
            methods = New ArrayList()

            Me.SlipSurfaceType = Constant.SLIP_TYPE.Circular
            Me.SearchMethod = Constant.SEARCH_METHOD.SlopeSearch
            Me.iSeedGreco = 500
            Me.NumberofSurfaces = 1000

            Me.SetDefaults()
        End Sub
        ''' <summary>
        ''' Stores the direction derived from the current slopeDirectionAngle. Call it again after
        ''' the angle changes, because the direction is not kept in sync on its own.
        ''' </summary>
        Public Sub SetSlipDirectionFromRotationAngle()
            Me.SlipSurfaceDirection = SlipDirectionFromRotationAngle(slopeDirectionAngle)
        End Sub
        ''' <summary>
        ''' Angles in (90, 270] face right to left. For example, 180 and 270 give Right_To_Left,
        ''' while 90, 300, negative angles and NaN give Left_To_Right.
        ''' </summary>
        Public Function SlipDirectionFromRotationAngle(angle As Double) As Constant.SLOPE_DIRECTION
            If angle > 90 AndAlso angle <= 270 Then
                Return Constant.SLOPE_DIRECTION.Right_To_Left
            Else
                Return Constant.SLOPE_DIRECTION.Left_To_Right
            End If
        End Function

        ''' <summary>
        ''' The loop and the separate check together cover indices 0 to TotalMethodNumber exactly
        ''' once, so the result equals the number of True flags in the whole array.
        ''' </summary>
        Public Function TotalSelectedMethods() As Integer
            Dim tempNumber As Integer = 0
            ' Every method entry is counted in this loop. Optimize is counted separately below.
            For i As Integer = 0 To Constant.TotalMethodNumber - 1 Step 1
                If Me.blnAnalysisMethodSelected(i) Then
                    tempNumber += 1
                End If
            Next

            If Me.blnAnalysisMethodSelected(Constant.TotalMethodNumber) Then
                tempNumber += 1
            End If
            Return tempNumber
        End Function

        ''' <summary>
        ''' For given index of real slope analysis method, find the index of analysis method from the selected method array
        ''' </summary>
        Public Function validArrayIndex(ByVal methodIndex As Constant.METHOD_INDEX) As Integer
            ' vIndex starts at 0 as a VB local default and counts only the selected flags passed
            ' so far. That makes the return value the position of methodIndex among the selected
            ' methods. For example, with flags set at 1, 3 and 4, method 3 gives 1 and method 4
            ' gives 2.
            Dim iIndex As Integer
            Dim vIndex As Integer

            ' Like TotalSelectedMethods, this scans the whole array, Optimize included.
            For iIndex = 0 To Constant.TotalMethodNumber Step 1
                If Me.blnAnalysisMethodSelected(iIndex) Then
                    If methodIndex = iIndex Then
                        Return vIndex
                    End If
                    vIndex += 1
                End If
            Next

            ' Reached when methodIndex is not selected or is outside the array. An error dialog is
            ' shown and 0 is returned, which is the same as the position of the first selected
            ' method.
            MessageBox.Show(GlobalSettings.Language.Translate("Error in locating array index!"), GlobalSettings.Language.Translate("TR_Analysis"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Function

        ''' <summary>
        ''' For given index of slope analysis method of the array, find the index of the real analysis method 
        ''' </summary>
        Public Function validMethodIndex(ByVal arrayIndex As Integer) As Constant.METHOD_INDEX
            ' Inverse of validArrayIndex: it walks the selected flags until the count reaches
            ' arrayIndex. With flags at 1, 3 and 4, arrayIndex 0 gives 1 and arrayIndex 2 gives 4.
            Dim iIndex As Integer
            Dim vIndex As Integer

            For iIndex = 0 To Constant.TotalMethodNumber Step 1
                If Me.blnAnalysisMethodSelected(iIndex) Then
                    If vIndex = arrayIndex Then
                        Return iIndex
                    End If
                    vIndex += 1
                End If
            Next

            ' Reached when arrayIndex is negative or not below the number of selected methods.
            ' Return Nothing on an enum yields the enum's zero value.
            MessageBox.Show(GlobalSettings.Language.Translate("Error in locating method index!"), GlobalSettings.Language.Translate("TR_Analysis"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Function

        ''' <summary>
        ''' Output legacy rotation angle
        ''' </summary>
        Public Function RotationAngle() As Double
            ' Converts the stored 0 to 360 style slopeDirectionAngle into the signed legacy range
            ' through GetLegacyRotationAngle.
            Return GetLegacyRotationAngle(slopeDirectionAngle)
        End Function

        ''' <summary>
        ''' On the back end with a non-empty critical mass list, the angle comes from the entry at
        ''' SlopeBEListsCurrentIndex, and NaN is mapped to 0. That index is not range-checked here;
        ''' only the list's emptiness is. In other cases the result is 0 when rotation is disabled,
        ''' and otherwise the legacy angle of the settings.
        ''' </summary>
        Public Function CriticalRotationAngle(BEDataSource As SYMENIAAcuMeshDataSource) As Double
            ' If BE and current is valid index and >0 Then
            If GlobalSettings.IsBackEnd AndAlso BEDataSource IsNot Nothing AndAlso BEDataSource.svBESlopeDataSource IsNot Nothing AndAlso BEDataSource.svBESlopeDataSource.CriticalMass3DList IsNot Nothing AndAlso BEDataSource.svBESlopeDataSource.CriticalMass3DList.Count > 0 Then
                Dim criticalAngle As Double = BEDataSource.svBESlopeDataSource.CriticalMass3DList(BEDataSource.svBESlopeDataSource.SlopeBEListsCurrentIndex).RotationAngle
                If Double.IsNaN(criticalAngle) Then
                    Return 0.0
                Else
                    Return criticalAngle
                End If
            ElseIf Not RotationEnabled OrElse Double.IsNaN(RotationAngle()) Then
                Return 0.0
            Else
                Return RotationAngle()
            End If
        End Function

        ''' <summary>
        ''' Uses the same branching as CriticalRotationAngle, but returns the critical mass origin
        ''' on the back end. When rotation is disabled on the front end it returns Nothing, and
        ''' otherwise the RotationOrigin of the settings.
        ''' </summary>
        Public Function CriticalRotationOrigin(BEDataSource As SYMENIAAcuMeshDataSource) As Vector2d
            ' If BE and current is valid index and >0 Then
            If GlobalSettings.IsBackEnd AndAlso BEDataSource IsNot Nothing AndAlso BEDataSource.svBESlopeDataSource IsNot Nothing AndAlso BEDataSource.svBESlopeDataSource.CriticalMass3DList IsNot Nothing AndAlso BEDataSource.svBESlopeDataSource.CriticalMass3DList.Count > 0 Then
                Dim criticalOrigin As Vector2d = BEDataSource.svBESlopeDataSource.CriticalMass3DList(BEDataSource.svBESlopeDataSource.SlopeBEListsCurrentIndex).RotationOrigin
                Return criticalOrigin
            ElseIf Not RotationEnabled OrElse Double.IsNaN(RotationAngle()) Then
                Return Nothing
            Else
                Return RotationOrigin
            End If
        End Function

        ''' <summary>
        ''' Folds an angle into the legacy signed range. Values from 0 to 90 pass through, (90, 270]
        ''' has 180 subtracted and anything above 270 has 360 subtracted. For example, 120 gives
        ''' -60, 200 gives 20 and 300 gives -60. Values above 360 are shifted only once, so 400
        ''' gives 40, while negative angles and NaN give 0.
        ''' </summary>
        Public Shared Function GetLegacyRotationAngle(angle As Double) As Double
            If angle >= 0 AndAlso angle <= 90 Then
                Return angle
            ElseIf angle > 90 AndAlso angle <= 180 Then
                Return angle - 180
            ElseIf angle > 180 AndAlso angle <= 270 Then
                Return angle - 180
            ElseIf angle > 270 Then
                Return angle - 360
            Else
                Return 0.0
            End If
        End Function

        ''' <summary>
        ''' XML serialization handles only public members, so read/write properties like these carry
        ''' the private backing fields into the saved settings.
        ''' </summary>
        Public Property MaxIterations() As Integer
            Get
                Return (Me.maxIteration)
            End Get
            Set(ByVal Value As Integer)
                maxIteration = Value
            End Set
        End Property

        ''' <summary>
        ''' Backing value comes from SetDefaults, which sets it to the Single approximation of
        ''' 0.001.
        ''' </summary>
        Public Property ConvergenceTolerance() As Double
            Get
                Return (_ConvergenceTolerance)
            End Get
            Set(ByVal Value As Double)
                _ConvergenceTolerance = Value
            End Set
        End Property

        Public Property OptimizationTolerance() As Double
            Get
                Return (optToler)
            End Get
            Set(ByVal Value As Double)
                optToler = Value
            End Set
        End Property

        ''' <summary>
        ''' SetDefaults sets this slice count to 30. The setter does no range checking.
        ''' </summary>
        Public Property NumberOfSlices() As Integer
            Get
                Return nSlice
            End Get
            Set(ByVal Value As Integer)
                nSlice = Value
            End Set
        End Property

        ''' <summary>
        ''' Exposes minSSDepth. Any Double is accepted, including zero or negative values.
        ''' </summary>
        Public Property MinSlipSurfaceDepth() As Double
            Get
                Return minSSDepth
            End Get
            Set(ByVal Value As Double)
                minSSDepth = Value
            End Set
        End Property

        ''' <summary>
        ''' True when at least one blast disturbance zone has include set. A Nothing or empty list
        ''' gives False.
        ''' </summary>
        Public ReadOnly Property IsBlastDisturbanceUsed As Boolean
            Get
                If Me.BlastDisturbanceZoneList IsNot Nothing Then
                    For i As Integer = 0 To Me.BlastDisturbanceZoneList.Count - 1
                        If Me.BlastDisturbanceZoneList(i).include Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End Get
        End Property

    End Class

End Namespace
