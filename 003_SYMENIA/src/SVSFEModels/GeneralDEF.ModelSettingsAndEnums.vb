' Holds the model settings types and enums used across the model. The centrifuge alpha is kept in
' one backing field that two views share: a numeric property the code uses, and a string property
' that XML serialization reads and writes. Both views clamp any non-positive or NaN value to zero.
' PROB_STAT_DATA sizes its parallel arrays once, from the member count of the active software's
' probability enum. A MODEL_STAGE_SETTINGs constructor first decides the stage name, steady flag
' and duration, then fills the time-step fields. REGION_STAGE_SETTINGS turns into a six-field
' comma-separated string and is read back from one.
Option Strict Off
Option Explicit On
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.SVSFEModels.EvneRa.Common.RFEM

Namespace SVSFEModels
Partial Public Class GeneralDEF

    Partial Public Class G_MODEL_SETTINGS

        ''' <summary>
        ''' Kept out of XML; AlphaFromSVM carries the same value under the element name
        ''' Alpha_Centrifuge.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property Alpha_Centrifuge As Double
            Get
                ' Reading has a side effect: a stored value of zero or less, or NaN, is
                ' overwritten with 0 before it is returned, so later reads through either property
                ' see 0.
                If Not IsAlphaValid() Then
                    _alpha_Centrifuge = 0
                End If
                Return _alpha_Centrifuge
            End Get
            Set(value As Double)
                ' The value is stored first and then checked, so setting -2.5 or Double.NaN leaves
                ' 0.0 in the field, while 3.2 is kept as is.
                _alpha_Centrifuge = value
                If Not IsAlphaValid() Then
                    _alpha_Centrifuge = 0.0
                End If
            End Set
        End Property

        ''' <summary>
        ''' This is the serialized form of the alpha, so XML holds text and the numeric property is
        ''' derived from the same field.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Alpha_Centrifuge")>
        Public Property AlphaFromSVM As String
            Get
                ' Unlike Alpha_Centrifuge, this getter reports "0" for an invalid value without
                ' changing the stored field.
                If Not IsAlphaValid() Then
                    Return "0"
                End If
                ' ToString here and CDbl in the setter both use the current culture, so text
                ' written and read under the same culture gives back the same number.
                Return _alpha_Centrifuge.ToString()
            End Get
            Set(value As String)
                ' VB string equality treats Nothing as equal to "", so both a missing and an empty
                ' element give 0.0.
                If value = "" Then
                    _alpha_Centrifuge = 0.0
                Else
                    ' CDbl throws for text that is not a number, and the exception leaves this
                    ' setter. No range check is made here, so "-3" is stored as -3 until one of
                    ' the getters reports or clamps it to 0.
                    _alpha_Centrifuge = CDbl(value)
                End If
            End Set
        End Property

        Public Function IsAlphaValid() As Boolean
            ' Valid means strictly greater than zero. The NaN test is needed because NaN <= 0 is
            ' False; without it NaN would pass as valid. Positive infinity passes.
            If _alpha_Centrifuge <= 0 OrElse Double.IsNaN(_alpha_Centrifuge) Then
                Return False
            Else
                Return True
            End If
        End Function
    End Class

    ''' <summary>
    ''' Record of one solver run. RunLogFileList holds the files tied to that run.
    ''' </summary>
    <Serializable()>
    Public Class RUN_LOG
        Public RunNumber As Integer
        ''' <summary>
        ''' Set to the time the object is built. XML deserialization replaces it with the stored
        ''' value when the element is present.
        ''' </summary>
        Public RunDate As DateTime = Now
        Public log As String
        Public comments As String
        Public flexPDEVersion As String
        Public solverTime As String
        Public completed As Boolean
        Public read As Boolean = False
        Public softwareVersion As String
        Public FlexPDEFile As String
        ''' <summary>
        ''' ArrayList is untyped, so the item attribute is what maps entries to RUN_LOG_FILE
        ''' elements named Run_Log_File. Only entries of that type are covered by this mapping.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("Run_Log_File_List")>
        <System.Xml.Serialization.XmlArrayItem("Run_Log_File", GetType(RUN_LOG_FILE))>
        Public RunLogFileList As ArrayList
    End Class

    <Serializable()>
    Public Class PROB_STAT_DATA
        ''' <summary>
        ''' Field initializers run in declaration order, before the arrays below are sized. Each
        ''' cache is filled with the count for its own software.
        ''' </summary>
        Private _totalNumberProbabilitySlope As Integer = TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.EVNERA)
        ''' <summary>
        ''' While this initializer runs, the cache is still 0, so the call computes the SVFLUX enum
        ''' count, writes it into the field, and returns the same number, which is then assigned
        ''' again.
        ''' </summary>
        Private _totalNumberProbabilityFlux As Integer = TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)

        ''' <summary>
        ''' Every array in this class is sized once, at construction, from the active software's
        ''' probability count. A software other than SVFLUX or EVNERA gives 0 and so zero-length
        ''' arrays, and a later change of software does not resize them.
        ''' </summary>
        Public blnSensitivityPropertyChecked(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As Boolean

        '2 paramaters correlation
        Public blnCorrelationApplied As Boolean = False
        ''' <summary>
        ''' Correlation starts switched off, with a preset value of -0.5.
        ''' </summary>
        Public CorrelationValue As Single = -0.5

        ''' <summary>
        ''' The flag and parameter arrays below all have the same bounds, so one probability index
        ''' addresses a property's checked flag and its parameter entry together. A bound of 0 To N
        ''' - 1 gives N slots; N = 0 gives 0 To -1, an empty array.
        ''' </summary>
        Public blnProbabilityPropertyChecked(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As Boolean
        Public ProbabilityParameters(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As Slope_DEF.ProbabilityParameters

        Public blnRandomFieldPropertyChecked(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As Boolean
        Public RandomFieldParameters(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As RandomField_Parameters

        Public blnUserSpecifiedFieldPropertyChecked(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As Boolean
        Public UserSpecifiedFieldParameters(0 To TotalNumberProbability(GlobalSettings.SYMENIA_SOFTWARE.NULL) - 1) As UserSpecifiedField_Parameters


        ''' <summary>
        ''' NULL, the default argument, is replaced by GlobalSettings.SoftwareID. If that is also
        ''' NULL or another software, no Case matches and 0 is returned. Each count is worked out at
        ''' most once per instance and then served from its cache field.
        ''' </summary>
        Public Function TotalNumberProbability(Optional ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL) As Integer
            If softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then softwareID = GlobalSettings.SoftwareID
            Dim nValue As Integer = 0
            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    ' The count is the number of declared enum members, not the largest value plus
                    ' one. Using enum values as array indexes therefore only fits when the values
                    ' run 0, 1, 2 and so on without gaps. For example, a 7-member enum gives
                    ' arrays 0 To 6.
                    If _totalNumberProbabilityFlux < 1 Then _totalNumberProbabilityFlux = [Enum].GetValues(GetType(Constant.PROBABILITY_INDEX_SVFLUX)).Length
                    nValue = _totalNumberProbabilityFlux

                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                    ' The same lazy fill as the SVFLUX branch; a cache of 0 or less means not yet
                    ' computed.
                    If _totalNumberProbabilitySlope < 1 Then _totalNumberProbabilitySlope = [Enum].GetValues(GetType(Constant.PROBABILITY_INDEX)).Length
                    nValue = _totalNumberProbabilitySlope

            End Select
            Return nValue
        End Function
    End Class

    ''' <summary>
    ''' Solver time-stepping settings for one stage. The constructors pick the name, steady flag and
    ''' duration, then call SetDefaultTimeIncrements, which reads bSteady and so must come last.
    ''' </summary>
    <Serializable()>
    Public Class MODEL_STAGE_SETTINGs
        Public StageName As String
        Private _Duration As Double
        Public Property Duration As Double
            Get
                ' Rounded on both set and get to 4 decimals with the default midpoint-to-even
                ' rule, so 2.123456 is kept as 2.1235.
                Return Math.Round(_Duration, 4)
            End Get
            Set(value As Double)
                _Duration = Math.Round(value, 4)
            End Set
        End Property
        ''' <summary>
        ''' timeIncr, timeMin and timeMax are the initial, minimum and maximum time steps. The data
        ''' source overload copies them from InitialTimeIncrement, MinimumTimeIncrement and
        ''' MaximumTimeIncrement.
        ''' </summary>
        Public timeIncr As Double
        Public timeMin As Double
        Public timeMax As Double
        Public nIteration As Integer
        ''' <summary>
        ''' 1 when the model has SSR, otherwise 0. SetDefaultTimeIncrements also raises it to 1 for
        ''' SSR.
        ''' </summary>
        Public rBodyLoad As Single
        Public bDSP As Boolean
        Public bSteady As Boolean
        Public notSelected As Boolean

        '------------------------------------------------------------------------------------
        ' Define computational settings
        Public Sub New()
        End Sub

        '------------------------------------------------------------------------------------
        ' Define computational settings
        Public Sub New(datasource As SYMENIAFrontEndModelSource)
            bDSP = True
            rBodyLoad = 0
            ' Reset to 0 first, so a reused instance does not keep an earlier 1.
            If datasource.HasSSR() Then rBodyLoad = 1

            ' The name is built from the current number of stage entries. A count of 0 or 1 both
            ' give "Stage 1", and a count of 3 gives "Stage 3".
            If datasource.GlobalModelSettings.StageInfoList.Count = 0 Then
                StageName = "Stage 1"
            Else
                StageName = "Stage " & datasource.GlobalModelSettings.StageInfoList.Count
            End If

            ' Steady only for a flux-only model that is not transient. Any SVSolid part or a
            ' transient run makes the stage non-steady.
            If datasource.HasSVFlux() AndAlso Not datasource.HasSVSolid() AndAlso Not datasource.TransientProblem Then
                bSteady = True
            Else
                bSteady = False
            End If

            ' A transient stage takes the model EndTime when it is positive, otherwise 1.0. A
            ' non-transient stage is always 1.0. For example, EndTime 365 gives Duration 365, and
            ' EndTime 0 gives 1.0.
            If datasource.TransientProblem Then
                Duration = 1.0
                If datasource.GlobalModelSettings.ModelSettings.EndTime > 0 Then
                    Duration = datasource.GlobalModelSettings.ModelSettings.EndTime
                End If
            Else
                Duration = 1.0
            End If
            ' Must follow the bSteady assignment, because the steady branch of this overload
            ' returns fixed values without consulting solver settings.
            SetDefaultTimeIncrements(datasource)
        End Sub

        '------------------------------------------------------------------------------------
        ' Define computational settings
        Public Sub New(blnTransient As Boolean, endTime As Double, blnHasSVSOLID As Boolean, blnHasSvflux As Boolean, blnElasticOnly As Boolean, stageCounter As Integer, blnSSR As Boolean, datasource As SYMENIAFrontEndModelSource)

            bDSP = True
            ' The flag-driven version of the data source constructor; the caller supplies the
            ' model state instead of having it read from the data source.
            rBodyLoad = 0 : If blnSSR Then rBodyLoad = 1
            ' A stageCounter of 0 gives "Stage 1", and 2 gives "Stage 2".
            If stageCounter = 0 Then
                StageName = "Stage 1"
            Else
                StageName = "Stage " & stageCounter
            End If

            If blnHasSvflux AndAlso Not blnHasSVSOLID AndAlso Not blnTransient Then
                bSteady = True
            Else
                bSteady = False
            End If

            If blnTransient Then
                Duration = 1.0
                If endTime > 0 Then Duration = endTime
            Else
                Duration = 1.0
            End If

            ' Receives the already rounded Duration. The flux-only steady branch may reset
            ' Me.Duration to 1.0.
            SetDefaultTimeIncrements(Duration, blnTransient, blnHasSVSOLID, blnHasSvflux, blnSSR, blnElasticOnly)
        End Sub

        Public Sub SetDefaultTimeIncrements(datasource As SYMENIAFrontEndModelSource)
            ' Steady stages get fixed steps: minimum 1e-14, initial and maximum 1.0, and 20
            ' iterations. They return before the solver settings are touched.
            If bSteady Then
                timeMin = 10 ^ -14
                timeIncr = 1.0
                timeMax = 1.0
                nIteration = 20
                Return
            End If

            ' When the solver's time increments were never set, defaults are filled first, so the
            ' four values copied below come from settings that have been initialized.
            If Not datasource.GlobalModelSettings.GPSolverSettings.TimeIncrementsSet Then
                GeneralCode.SetDefaultTimeConvergenceSettings(datasource)
            End If
            nIteration = datasource.GlobalModelSettings.GPSolverSettings.MaximumIteration
            timeIncr = datasource.GlobalModelSettings.GPSolverSettings.InitialTimeIncrement
            timeMin = datasource.GlobalModelSettings.GPSolverSettings.MinimumTimeIncrement
            timeMax = datasource.GlobalModelSettings.GPSolverSettings.MaximumTimeIncrement
        End Sub
        Public Sub SetDefaultTimeIncrements(duration As Double, blnTransient As Boolean, blnHasSVSOLID As Boolean, blnHasSVFlux As Boolean, blnSSR As Boolean, blnElasticOnly As Boolean)

            ' Later lines override earlier ones. Start at 12, raise to 20 for flux-only steady or
            ' transient, and 100 for SSR. An elastic-only SVSolid model without flux ends at 1
            ' even with SSR, because that check runs last.
            nIteration = 12
            If blnHasSVFlux AndAlso Not blnHasSVSOLID AndAlso Not blnTransient Then nIteration = 20
            If blnTransient Then nIteration = 20
            If blnSSR Then nIteration = 100

            If blnHasSVSOLID AndAlso Not blnHasSVFlux Then
                If blnElasticOnly Then nIteration = 1
            End If

            ' SVSolid without flux and not elastic-only uses fixed small steps (0.001, 0.001,
            ' 0.01) whatever the duration.
            If blnHasSVSOLID AndAlso Not blnHasSVFlux AndAlso Not blnElasticOnly Then
                timeMin = 0.001
                timeIncr = 0.001
                timeMax = 0.01
            ElseIf blnHasSVSOLID AndAlso Not blnHasSVFlux AndAlso blnElasticOnly Then
                timeMin = 1.0
                timeIncr = 1.0
                timeMax = 1.0
            ElseIf bSteady AndAlso blnHasSVFlux AndAlso Not blnHasSVSOLID Then
                timeMin = 10 ^ -14
                timeIncr = 1.0
                timeMax = 1.0
                ' Me is needed because the duration parameter hides the property; this assigns the
                ' stored stage Duration.
                Me.Duration = 1.0
            ElseIf Not bSteady AndAlso blnHasSVFlux AndAlso Not blnHasSVSOLID Then
                timeMin = 10 ^ -14
                ' The steps scale with duration: 365 gives an initial step of 0.365 and a maximum
                ' of 36.5, with a fixed minimum of 1e-14.
                timeIncr = duration * (10 ^ -3)
                timeMax = duration * (10 ^ -1)
            Else
                ' Coupled models, and models with neither part, use duration * 0.001 for both
                ' minimum and initial steps and duration * 0.1 for the maximum. For example, 10
                ' gives 0.01, 0.01 and 1.0.
                timeMin = duration * 0.001
                timeIncr = duration * 0.001
                timeMax = duration * (10 ^ -1)
            End If

            ' Repeats the SSR body-load rule, so a caller that uses only this method still gets
            ' rBodyLoad = 1.
            If blnSSR Then
                rBodyLoad = 1
            End If
        End Sub

        ''' <summary>
        ''' Writes a new instance into the ByRef argument and also returns it. Every time-step field
        ''' is copied, but notSelected stays at its default of False.
        ''' </summary>
        Public Function MemoryCopy(ByRef newSettings As MODEL_STAGE_SETTINGs, phaseNameAttach As String) As MODEL_STAGE_SETTINGs
            newSettings = New MODEL_STAGE_SETTINGs
            If Me IsNot Nothing Then
                newSettings.bDSP = Me.bDSP
                newSettings.bSteady = Me.bSteady
                newSettings.Duration = Me.Duration
                newSettings.nIteration = Me.nIteration
                ' The name is not copied; it is rebuilt, so "2A" gives "Stage 2A".
                newSettings.StageName = "Stage " & phaseNameAttach
                newSettings.rBodyLoad = Me.rBodyLoad
                newSettings.timeIncr = Me.timeIncr
                newSettings.timeMax = Me.timeMax
                newSettings.timeMin = Me.timeMin
            End If
            Return newSettings
        End Function
    End Class

    ''' <summary>
    ''' The state of one region within a stage. WriteIntoString and ConvertStringIntoData share a
    ''' fixed six-field order.
    ''' </summary>
    <Serializable()>
    Public Class REGION_STAGE_SETTINGS
        Public blnConstructed As Boolean
        Public blnExcavated As Boolean
        Public waterTableNum As Integer
        Public piezoTableNum As Integer
        Public soilIndex As Integer
        Public blnExists As Boolean = True

        ''' <summary>
        ''' Copies all six fields into a new instance, which is placed in the ByRef argument and
        ''' returned.
        ''' </summary>
        Public Function MemoryCopy(ByRef newSettings As REGION_STAGE_SETTINGS) As REGION_STAGE_SETTINGS
            newSettings = New REGION_STAGE_SETTINGS
            If Me IsNot Nothing Then
                newSettings.blnConstructed = Me.blnConstructed
                newSettings.blnExcavated = Me.blnExcavated
                newSettings.blnExists = Me.blnExists
                newSettings.waterTableNum = Me.waterTableNum
                newSettings.piezoTableNum = Me.piezoTableNum
                newSettings.soilIndex = Me.soilIndex
            End If
            Return newSettings
        End Function

        ''' <summary>
        ''' Produces constructed, excavated, water table, piezo table, soil index, exists. For
        ''' example, constructed and not excavated with tables 2 and 0, soil 3 and existing gives
        ''' "T,F,2,0,3,T".
        ''' </summary>
        Public Function WriteIntoString() As String
            Dim strBuild As New Text.StringBuilder
            If blnConstructed Then
                strBuild.Append("T").Append(",")
            Else
                strBuild.Append("F").Append(",")
            End If
            If blnExcavated Then
                strBuild.Append("T").Append(",")
            Else
                strBuild.Append("F").Append(",")
            End If
            strBuild.Append(waterTableNum).Append(",")
            strBuild.Append(piezoTableNum).Append(",")
            strBuild.Append(soilIndex).Append(",")

            If blnExists Then
                strBuild.Append("T")
            Else
                strBuild.Append("F")
            End If

            Return strBuild.ToString
        End Function

        Public Sub ConvertStringIntoData(ByVal strInfo As String)
            Try
                Dim strArr() As String = strInfo.Split(","c)
                ' Fewer than six fields returns at once and leaves every field unchanged. Fields
                ' after the sixth are ignored.
                If UBound(strArr) < 5 Then Return
                ' Only the exact text "T" reads as True; "t", "True" or " T" all give False.
                If strArr(0) = "T" Then
                    blnConstructed = True
                Else
                    blnConstructed = False
                End If

                If strArr(1) = "T" Then
                    blnExcavated = True
                Else
                    blnExcavated = False
                End If

                ' CInt throws for non-numeric text, which jumps to the Catch. The flags already
                ' assigned keep their new values, so "T,T,x,0,3,T" sets both flags and nothing
                ' after them. CInt rounds fractional text half-to-even, so "2.5" becomes 2.
                waterTableNum = CInt(strArr(2))
                piezoTableNum = CInt(strArr(3))
                soilIndex = CInt(strArr(4))
                If strArr(5) = "T" Then
                    blnExists = True
                Else
                    blnExists = False
                End If

            Catch ex As Exception
                ' The failure is only reported; the button pressed is not read, and the method
                ' returns either way.
                MessageBox.Show(ex.Message, "Conversion", MessageBoxButtons.OKCancel)
            End Try
        End Sub

    End Class

    <Serializable()>
    Public Enum BC_WELL_TUNNEL
        LINEAR
        SQUARED
    End Enum

    ''' <summary>
    ''' Dim inside a Structure declares a Public field, so all of these are open members.
    ''' </summary>
    <Serializable()>
    Public Structure BOUNDARY_SEGMENT
        Dim region_name As String
        Dim region_id As Integer
        Dim polygon_id As Integer
        Dim bound_id As Integer
        Dim layer_id As Integer
        Dim id As Integer
        Dim checked As Boolean
        Dim point1 As OneRegionPoint
        Dim point2 As OneRegionPoint
    End Structure

    <Serializable()>
    Public Enum CALIBRATION_OPTIONS
        NONE
        FINAL_OBSERVED_HEAD
        OBSERVED_HEAD_DATA
    End Enum

    <Serializable()>
    Public Enum COLOR_SCHEME
        ''' <summary>
        ''' Brackets are needed because Default is a VB keyword.
        ''' </summary>
        [DEFAULT]
        GREY
        AUTUMN
        PASTELS
        BLUE_BROWN
        GREEN_BROWN
        BLUE_GREEN
        TEMPERATURE
        TRUE_TEMPERATURE
        RED
        SLOPE_FOS
        CUSTOMIZE
        TRUE_TEMPERATURE_IMPERIAL
        CIVIDIS
        INFERNO
        MAGMA
        PLASMA
        VIRIDIS
        BILINEAR
        SLOPE_CUSTOM_FOS
    End Enum

    <Serializable()>
    Public Enum CREATEAS
        NONE
        ONEDVERTICAL_TO_2D
        ONEDHORIZONTAL_TO_2D
        ONEDVERTICAL_TO_AXISYMMETRIC
        ONEDHORIZONTAL_TO_AXISYMMETRIC
        ONEDHORIZONTAL_TO_PLAN
        ONEDHORIZONTAL_TO_3D
        ONEDVERTICAL_TO_3D
        TWOD_TO_3D
        AXISYMMETRIC_TO_3D
        PLAN_TO_3D
        THREED_VERTICALSLICE_TO_2D
        THREED_HORIZONTALSLICE_TO_PLAN
        THREED_TO_AXISYMMETRIC
        THREED_TO_1DVERTICAL
        THREED_TO_1DHORIZONTAL
        AXISYMMETRIC_TO_1DVERTICAL
        AXISYMMETRIC_TO_1DHORIZONTAL
        PLAN_TO_1DHORIZONTAL
        TWOD_TO_1DHORIZONTAL
        TWOD_TO_1DVERTICAL
        TWOD_TO_AXISYMMETRIC
        AXISYMMETRIC_TO_2D
        THREED_SSR_TO_LEM
        TWOD_SSR_TO_LEM
    End Enum
    ''' <summary>
    ''' Members are numbered by position from 0, so inserting one shifts the values of all members
    ''' after it.
    ''' </summary>
    <Serializable()>
    Public Enum ContourLabelMode
        None
        Add
        Delete
        Move
    End Enum

    <Serializable()>
    Public Enum DEFINITIONS_LOCATION
        definitions_end
        definitions_start
        select_end
        plots_end
        monitors_end
        outputfiles_end
    End Enum
    <Serializable()>
    Public Enum EDGE_POSITION
        Upper
        Lower
        LeftSide
        RightSide
    End Enum

    <Serializable()>
    Public Enum ELEVATIONPLOT_RANGE_OPTIONS
        NONE
        CUSTOM
        ENTIREMODEL
        REGIONEXTENTS
    End Enum


    Public Structure EntityTag
        Public rowId As Integer
        Public entityID As Integer
    End Structure

    <Serializable()>
    Public Enum FEATURE_TYPE
        InternalBoundaryLine
        MeshLine
        CreaseLine
    End Enum

    ''' <summary>
    ''' Each member has an explicit number, 0 to 22, so reordering the lines does not change any
    ''' value.
    ''' </summary>
    <Serializable()>
    Public Enum FEM_REFERENCE_SOFTWARE_INDEX As Integer
        None = 0
        SYMENIAVerification = 1
        HandCalculation = 2
        JournalPublication = 3

        seepw = 4
        soilcover = 5

        plaxflow = 6
        modflow = 7
        feflow = 8

        tempw = 9
        plaxisthermal = 10

        airw = 11
        ctranw = 12
        sigmaw = 13
        rs2 = 14
        rs3 = 15


        prinotec = 16
        fsconsol = 17

        condes0 = 18
        settle3d = 19

        quakew = 20
        plaxisdynamics = 21

        vadosew = 22
    End Enum


    ''' <summary>
    ''' Members without a value continue from the one before. NONE through SHRINKAGE_FITTING are 0
    ''' to 16, and EXTENDED_POWER_SOIL restarts the run at 31. That run goes up to SHEAR_FIT = 50,
    ''' and the last three are fixed at 60, 61 and 62.
    ''' </summary>
    Public Enum FITTING_ESTIMATION_NAME
        NONE
        GRAINSIZE_RESETCALCULATIONSDATA
        GRAINSIZE_CALRESULTS
        GRAINSIZE_CALPERCENTAGESANDSTATS

        CLASSIFICATION_USCS_CLASSIFY
        CLASSIFICATION_USDA_CLASSIFY
        SWCC_FIT
        SWCC_ESTIMATION
        SATURATED_PERMEABILITY_ESTIMATION
        UNSATURATED_PERMEABILITY_METHODS
        KVOID_SINGLEPOWER
        KVOID_TAYLOR

        COMPRESSION_FITTING
        COMPRESSION_TWOSLOPE
        COMPRESSION_REBOUND
        SHRINKAGE_ESTIMATION
        SHRINKAGE_FITTING

        EXTENDED_POWER_SOIL = 31
        EXTENDED_POWER_THAW
        LOGARITHMIC_SOIL
        LOGARITHMIC_THAW
        POWER_CONSOLIDATION
        POWER_THAWEDSATKPROP
        POWER_SOIL
        POWER_THAW
        WEIBULL_SOIL
        WEIBULL_THAW
        COOLING_FIT
        BLACK_COOLING_PTF
        FAROUKI_PTF

        SHEAR_UNSAT
        SHEAR_TRIAXIAL
        DIFFUSION_FIT
        DIFFUSION_PTF

        THERMAL_JOHANSEN_PTF
        THERMAL_FIT
        SHEAR_FIT

        SWCC_PELTATRA_ZAPATA = 60
        SHINKAGE_AEVSUCTION = 61
        CLASSIFICATION_AASHTO_CLASSIFY = 62

    End Enum

    <Serializable()>
    Public Structure FLOW_PATH_TIME
        Dim pEnter As SVCommon.Geometry.SIMPLE_3D_POINT_D
        Dim pLeave As SVCommon.Geometry.SIMPLE_3D_POINT_D
        Dim TotalTime As Double
        Dim stateNumber As Integer
        Dim v_index As Integer
        Dim u_index As Integer
        Dim w_index As Integer

        Dim direction As Integer 'Entering = 0, Leaving = 1
    End Structure

    <Serializable()>
    Public Enum GRID_INTERPOLATION_METHOD
        KRIGGING_1 ' Simple Kriging
        KRIGGING_2 ' Ordinary Kriging
        KRIGGING_3 ' Universal Kriging
        WEIGHTED
        NEAREST_NEIGHBOR
    End Enum
    <Serializable()>
    Public Enum GRID_LOCATION
        CENTRAL
        TOP
        BOTTOM
        LEFT
        RIGHT
        FRONT
        BACK
    End Enum
    <Serializable()>
    Public Enum HISTORY_WINDOW_OPTIONS
        NONE
        MOVING
        FIXED
    End Enum

    <Serializable()>
    Public Enum INTERPOLATION_GRID_TYPE
        REGULAR
        IRREGULAR
    End Enum

    ''' <summary>
    ''' NO_DRIFT is 0, so a field that was never set means no drift; LINEAR is 1 and QUADRATIC is 2.
    ''' </summary>
    <Serializable()>
    Public Enum KRIGGING_DRIFT
        NO_DRIFT = 0
        LINEAR
        QUADRATIC
    End Enum

    <Serializable()>
    Public Enum KRIGGING_POINT_SELECTION
        NEAREST_N
        OCTANT
        ALL
        POINTS_IN_RADIUS
    End Enum

    <Serializable()>
    Public Enum KRIGGING_VARIOGRAM
        SPHERICAL
        EXPONENTIAL
        GAUSSIAN
        WAVE
        QUADRATIC
        CIRCULAR
        POWER
    End Enum

    <Serializable()>
    Public Enum MESH_PAINT_OPTIONS
        NONE
        PAINTBYMATERIAL
        PAINTBYREGION
    End Enum

    ''' <summary>
    ''' The numbers are written out, so each option keeps its value if the members are reordered.
    ''' </summary>
    <Serializable()>
    Public Enum MESH_SPACING_OPTION
        CONSTANT = 0
        LINEAR_EQUATION = 1
        EXPONENTIAL_EQUATION = 2
        CUSTOM_EQUATION = 3
    End Enum

    <Serializable()>
    Public Enum MINMAX_OPTIONS
        MAXIMUM
        MINIMUM
        MAXIMUM_LOCATION
        MINIMUM_LOCATION
        MAXIMUM_TIME
        MINIMUM_TIME
        MAXIMUM_WHEN
        MINIMUM_WHEN
    End Enum

    <Serializable()>
    Public Enum NUMBER_FORMAT
        AUTO
        FIXEDPOINT
        GENERAL
        NUMBER
        PERCENT
        SCIENTIFIC
        REFERENCEDATE
    End Enum
    <Serializable()>
    Public Enum PDF_PAPER_FORMAT
        No_Frame
        Standard_Frame
        LanroRen_Frame
    End Enum
    <Serializable()>
    Public Enum PDF_PAPER_ORIENTATAION
        Portrait
        Landscape
    End Enum
    <Serializable()>
    Public Enum PDF_PAPER_SIZE
        A4
        Letter
        Tabloid
        Screen
    End Enum
    <Serializable()>
    Public Enum PIEZOLINE_TYPE
        NONE
        WATER_TABLE
        PIEZO_LINE
        GENERAL_SLIP_SURFACE
        TENSION_CRACK
    End Enum
    ''' <summary>
    ''' NONE to HISTORY run 0 to 10. 11 and 13 are not used, because GRADIENT_FILE is set to 12 and
    ''' SVHEAT_VWC to 14; the later members are numbered 15 to 23.
    ''' </summary>
    <Serializable()>
    Public Enum PLOT_INDEX
        NONE
        CONTOUR
        ELEVATION
        VECTOR
        SURFACE

        GRID_MESH
        ACUMESH_FILE

        TABLE_FILE
        TRANSFER_FILE
        REPORT
        HISTORY

        GRADIENT_FILE = 12
        SVHEAT_VWC = 14
        PRIMARY_IC = 15

        SVFLUX_HEADFILE = 16
        DATASUMMARY_CUMULATIVE = 17
        DATASUMMARY_INSTANTANEOUS = 18
        SRFVSMTD = 19
        BALANCESUMMARY_CUMULATIVE_GRAPH = 20
        BALANCESUMMARY_INSTANTANEOUS_GRAPH = 21
        BALANCESUMMARY_CUMULATIVE_REPORT = 22
        BALANCESUMMARY_INSTANTANEOUS_REPORT = 23
    End Enum

    ''' <summary>
    ''' NONE to Energy take 0 to 21 by position. AtBoundary jumps to 31, so 22 to 30 name no member.
    ''' </summary>
    <Serializable()>
    Public Enum PLOT_TYPES
        NONE
        Output_File
        Plot
        Flux_Section
        Flux_Surface
        Boundary_Flux
        Flux_Section_MB
        Boundary_Flux_MB
        Volume_Area

        NaturalBC_Data
        Evaporation
        Global_Evaporation
        Problem_Properties
        ValueBC_Data
        AtPoint
        Review_Boundary
        VariableLegend
        Piezometer
        MinMax
        Tunnel
        Well
        Energy

        AtBoundary = 31
        AtGroundSurface = 32
        SRFVSMTD = 33
        Balance = 34
    End Enum
    <Serializable()>
    Public Enum POINTLOCATION_STATUS
        FIXED
        MOVING
    End Enum

    <Serializable()>
    Public Enum POINT_SYMBOL
        NO_SYMBOL
        CIRCLE_FILLED
        CIRCLE_OUTLINE
        ARROW_UP_FILLED
        ARROW_UP_OUTLINE
        ARROW_DOWN_FILLED
        ARROW_DOWN_OUTLINE
        ARROW_LEFT_FILLED
        ARROW_LEFT_OUTLINE
        ARROW_RIGHT_FILLED
        ARROW_RIGHT_OUTLINE
        EQUILATERAL_DOWN_TRIANGLE_FILLED
        EQUILATERAL_DOWN_TRIANGLE_OUTLINE
        EQUILATERAL_LEFT_TRIANGLE_FILLED
        EQUILATERAL_LEFT_TRIANGLE_OUTLINE
        EQUILATERAL_RIGHT_TRIANGLE_FILLED
        EQUILATERAL_RIGHT_TRIANGLE_OUTLINE
        EQUILATERAL_UP_TRIANGLE_FILLED
        EQUILATERAL_UP_TRIANGLE_OUTLINE
        RIGHT_TRIANGLE_FILLED
        RIGHT_TRIANGLE_OUTLINE
        SQUARE_FILLED
        SQUARE_OUTLINE
        DIAMOND_FILLED
        DIAMOND_OUTLINE
        PENTAGON_FILLED
        PENTAGON_OUTLINE
        HEXAGON_FILLED
        HEXAGON_OUTLINE
        SLOPELIMIT_LEFT
        SLOPELIMIT_RIGHT
        OFFSET_CIRCLE_WITH_LINE
        OFFSET_TRIANGLE_WITH_LINE
        OFFSET_ARROW_IN
        OFFSET_ARROW_OUT
        SPHERE_FILLED
        SPHERE_OUTLINE
        TETRAHEDRON_FILLED
        TETRAHEDRON_OUTLINE
        CUBE_FILLED
        CUBE_OUTLINE
        OCTAHEDRON_FILLED
        OCTAHEDRON_OUTLINE
        DODECAHEDRON_FILLED
        DODECAHEDRON_OUTLINE
        ICOSAHEDRON_FILLED
        ICOSAHEDRON_OUTLINE
        CROSS_HAIRS
        CROSS_X
        RETICLE
        WATERTABLE
    End Enum

    <Serializable()>
    Public Enum POLYGONIZATION_METHOD
        REGULAR = 0
        RADAR_SWEEP
        TWO_PEASANTS
        CONVEX_BOTTOM
        CONVEX_REDUCTION
        TWO_PEASANTS_REDUCTION


    End Enum

    <Serializable()>
    Public Enum PRIMARY_VARIABLE_SVFLUX
        HEAD
        PORE_WATER_PRESSURE
    End Enum
    Public Enum RANGEGRAPH_ORIENTATION
        NONE
        ALONG_X
        ALONG_Y
        ALONG_Z
    End Enum

    ''' <summary>
    ''' The entry type of RUN_LOG.RunLogFileList; its four fields are the data stored for each file.
    ''' </summary>
    <Serializable()>
    Public Structure RUN_LOG_FILE
        Public FileName As String
        Public Description As String
        Public FileType As String
        Public FileGroup As Integer
    End Structure

    <Serializable()>
    Public Enum SELECT_POINTS
        ALL
        NULLS
        REGIONS
    End Enum

    <Serializable()>
    Public Enum SHAPE_TYPE
        UNKNOWN
        [POLYGON]
        [CIRCLE]
    End Enum

    <Serializable()>
    Public Enum SHOWTYPE
        [ALL]
        NODES
        REGIONS
        CONTOURS
        MESH
        VECTORS
        CROSSES
        ISO_SURFACE
        SLICING
        FLOW_LINES
        PARTICLE_TRACKING
    End Enum

    ''' <summary>
    ''' nVertex is kept separately and is not computed from pVertex. In XML the array appears as
    ''' Points, with one P element per vertex.
    ''' </summary>
    <Serializable()>
    Public Structure SIMPLE_POLYGON
        Dim nVertex As Integer
        <System.Xml.Serialization.XmlArray("Points")>
        <System.Xml.Serialization.XmlArrayItem("P")>
        Dim pVertex() As SYMENIA.CalroTec.Geometry.SIMPLE_3D_POINT_F
    End Structure

    <Serializable()>
    Public Enum STAGED_TOPNODE_INTERPRETATION
        CONSTRUCTEDNODE
        EXISTINGNODE
        SIMULATEDNODE
    End Enum
    ''' <summary>
    ''' Numbering starts at 1, so the default 0 of an unset field matches neither SHARP nor SMOOTH.
    ''' </summary>
    <Serializable()>
    Public Enum SUCTION_CUTOFF_OPTIONS
        SHARP = 1
        SMOOTH
    End Enum

    ''' <summary>
    ''' The values run 1 to 4, so a field left at 0 matches none of these options.
    ''' </summary>
    <Serializable()>
    Public Enum SURFACE_3D_OPTIONS
        plane = 1
        surface = 2
        equation = 3
        Three_D = 4

    End Enum

End Class
End Namespace
