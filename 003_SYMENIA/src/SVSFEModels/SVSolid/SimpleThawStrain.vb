' Holds serializable settings and reference data for the solid model. SimpleThawStrain keeps the
' frost depth mode, season dates and paired frost and thaw depth series, all routed through one
' FrostDepthData object that it creates on first use. EModulusReferenceValues fills three shared
' text tables once, when the class is first used, and hands out those lists. SkemptonFunctions
' carries two untyped coefficient lists. SolidModelSettings gathers the analysis options, the
' search box used by SearchArea, load and bolt lists, and a SimpleThawStrain that is also created
' on first read.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.SVHeat
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAUtilities
Imports System.Xml.Serialization

Namespace SVSFEModels.SVSolid
#Region "ThawStrain"
    <Serializable>
    Public Class SimpleThawStrain
        Public Const VAR_FROST_DEPTH As String = "frost_depth"
        Public Const VAR_MAX_FROZEN_DEPTH_DATA As String = "max_frz_depth_data"
        Public Const VAR_MAX_THAW_DEPTH_DATA As String = "max_thaw_depth_data"
        Public Const VAR_MAX_FROZEN_ELEV As String = "max_frozen_elev"
        Public Const VAR_MAX_THAW_ELEV As String = "max_thaw_elev"
        Public Const VAR_WINTER_START As String = "winter_start"
        Public Const VAR_SPRING_START As String = "spring_start"
        Public Const VAR_THAW_TRANS As String = "thawTrans"
        Public Const VAR_DEPTH_TRANS As String = "depthTrans"


        ''' <summary>
        ''' Starting value for FrostThawDepthTrans; the property can change it per instance.
        ''' </summary>
        Private Const FROST_THAW_DEPTH_TRANS As Single = 0.01
        Public Enum FROST_DEPTH
            FIXED
            TIME_DATA
        End Enum

#Region "Members"

        ''' <summary>
        ''' A new instance starts in TIME_DATA mode with no fixed depth, so FrostDepth has no value
        ''' until set.
        ''' </summary>
        Private _frostDepthMethod As FROST_DEPTH = FROST_DEPTH.TIME_DATA
        Private _fixedFrostDepth As Nullable(Of Single)
        Private _frostDepthData As FrostDepthData

        ''' <summary>
        ''' The default dates are taken from the clock when the instance is built: deposit on 1
        ''' October and winter on 3 November of the current year, and spring on 1 April of the next
        ''' year. That gives 33 days before winter and 149 days of winter, or 150 when the next year
        ''' is a leap year. The deposit-to-spring span is 182 or 183 days.
        ''' </summary>
        Private _depositDate As Date = New Date(Now.Year, 10, 1)
        Private _winterStart As Date = New Date(Now.Year, 11, 3)
        Private _springStart As Date = New Date(Now.Year + 1, 4, 1)
        ''' <summary>
        ''' Starts at 7 and, being nullable, can be cleared to no value.
        ''' </summary>
        Private _transDay As Nullable(Of Single) = 7
        Private _frostThawTrans As Single = FROST_THAW_DEPTH_TRANS
#End Region
#Region "Properties"
        Public Property FrostDepthMethod As FROST_DEPTH
            Get
                Return _frostDepthMethod
            End Get
            Set(value As FROST_DEPTH)
                _frostDepthMethod = value
            End Set
        End Property
        Public Property FrostDepth As Nullable(Of Single)
            Get
                Return _fixedFrostDepth
            End Get
            Set(value As Nullable(Of Single))
                _fixedFrostDepth = value
            End Set
        End Property

        Public Property DepoisitDate As Date
            Get
                Return _depositDate
            End Get
            Set(value As Date)
                _depositDate = value
            End Set
        End Property
        Public Property WinterStart As Date
            Get
                Return _winterStart
            End Get
            Set(value As Date)
                _winterStart = value
            End Set
        End Property
        Public Property SpringStart As Date
            Get
                Return _springStart
            End Get
            Set(value As Date)
                _springStart = value
            End Set
        End Property
        Public Property FrostThawDepthTrans As Single
            Get
                Return _frostThawTrans
            End Get
            Set(value As Single)
                _frostThawTrans = value
            End Set
        End Property

        Public Property ThawTransitionTime As Nullable(Of Single)
            Get
                Return _transDay
            End Get
            Set(value As Nullable(Of Single))
                _transDay = value
            End Set
        End Property


        ''' <summary>
        ''' Both list properties go through GetFrostDepthData, so reading or assigning them creates
        ''' the inner object if needed and never touches a null field. The XmlArray and XmlArrayItem
        ''' attributes fix the element names written for each entry.
        ''' </summary>
        <XmlArray("FrozenDepthData"), XmlArrayItem("FrozenDepth", GetType(TimeSerialData))>
        Public Property FrostDepthData As List(Of TimeSerialData)
            Get
                Return GetFrostDepthData.clb.DataList
            End Get
            Set(value As List(Of TimeSerialData))
                GetFrostDepthData.clb.DataList = value
            End Set
        End Property
        ''' <summary>
        ''' Thaw depths are kept in a separate series from the frost depths; the two are paired only
        ''' by position, see AddFrostDepth.
        ''' </summary>
        <XmlArray("ThawDepthData"), XmlArrayItem("ThawDepth", GetType(TimeSerialData))>
        Public Property ThawDepthData As List(Of TimeSerialData)
            Get
                Return GetFrostDepthData.ThawDepthData.DataList
            End Get
            Set(value As List(Of TimeSerialData))
                GetFrostDepthData.ThawDepthData.DataList = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Pairs each frost depth mode with the display text used for it.
        ''' </summary>
        Public Shared Function GetFrostDepthOptions() As SVOptions(Of FROST_DEPTH)
            Return New SVOptions(Of FROST_DEPTH) From {
                {FROST_DEPTH.FIXED, "Constant"},
                {FROST_DEPTH.TIME_DATA, "Data"}
            }
        End Function

        ''' <summary>
        ''' Converts the fixed depth into an elevation by subtracting it from the top point: a top
        ''' of 100 and a depth of 1.5 give 98.5. It looks only at FrostDepth, not at
        ''' FrostDepthMethod, and returns 0 when no fixed depth is set.
        ''' </summary>
        Public Function GetElevOfFrostDepth(svDataSource As SYMENIAFrontEndModelSource) As Double
            If FrostDepth.HasValue Then
                Return svDataSource.Get1DTopPoint().Value - FrostDepth.Value
            End If
            Return 0
        End Function
        ''' <summary>
        ''' The durations are whole days from TimeSpan.Days, dropping any part day. They are
        ''' negative when the later date is set before the earlier one.
        ''' </summary>
        Public Function GetDurationBeforeWinter() As Integer
            Return (_winterStart - _depositDate).Days
        End Function
        Public Function GetWinterDuration() As Integer
            Return (_springStart - _winterStart).Days
        End Function
        Public Function GetDurationToSpring() As Integer
            Return (_springStart - _depositDate).Days
        End Function

        Public Function GetFrostDepthDataCount() As Integer
            Return GetFrostDepthData.clb.Count
        End Function
        Public Function GetThawDepthDataCount() As Integer
            Return GetFrostDepthData.ThawDepthData.Count
        End Function


        ''' <summary>
        ''' Adds one point to each series with the same time. This keeps the frost and thaw lists
        ''' the same length and lets index i in both refer to one time; ToArrayForTimeFrozeThawDepth
        ''' depends on that pairing.
        ''' </summary>
        Public Sub AddFrostDepth(time As Double, frostDepth As Double, thawDepth As Double)
            Me.GetFrostDepthData().AddFrostDepth(time, frostDepth)
            Me.GetFrostDepthData().AddThawDepth(time, thawDepth)
        End Sub
        ''' <summary>
        ''' Clears both series through the list properties, which create the inner object first if
        ''' it does not exist.
        ''' </summary>
        Public Sub ClearFrostDepthData()
            Me.FrostDepthData.Clear()
            Me.ThawDepthData.Clear()
        End Sub

        ''' <summary>
        ''' Delegates to FrostDepthData.ToDataList with the two caller lists and returns whatever
        ''' that method reports.
        ''' </summary>
        Public Function ToDataList(xList As List(Of Double), yList As List(Of Double)) As Boolean
            Return Me.GetFrostDepthData.ToDataList(xList, yList)
        End Function

        ''' <summary>
        ''' Builds one row per frost depth point: time, frost depth and thaw depth, each rounded to
        ''' 3 decimals and turned into text, so 12.34567 becomes "12.346". The loop runs over the
        ''' frost series and reads the thaw series at the same position, so the thaw series must be
        ''' at least as long.
        ''' </summary>
        Public Function ToArrayForTimeFrozeThawDepth() As IList(Of String())
            Dim ar = New List(Of String())
            For i = 0 To FrostDepthData.Count - 1
                ar.Add({Math.Round(FrostDepthData(i).KeyValue, 3).ToString, Math.Round(FrostDepthData(i).VarValue, 3).ToString, Math.Round(ThawDepthData(i).VarValue, 3).ToString})
            Next
            Return ar
        End Function

        ''' <summary>
        ''' Creates FrostDepthData on the first call and returns the same object afterwards. Every
        ''' member that touches the depth series goes through here, so the field is never read while
        ''' null.
        ''' </summary>
        Private Function GetFrostDepthData() As FrostDepthData
            If _frostDepthData Is Nothing Then
                _frostDepthData = New FrostDepthData
            End If
            Return _frostDepthData
        End Function

    End Class
#End Region

#Region "symenia modulus data"
    ''' <summary>
    ''' Reference tables kept as text for display, with ranges stored as written, such as "0.28 -
    ''' 0.30". The three shared lists are filled once by the shared constructor, which runs before
    ''' any shared member is first used. Every caller then reads the same lists.
    ''' </summary>
    Public Class EModulusReferenceValues

        Private Shared _poission_dasist As New System.Collections.ArrayList
        Private Shared _lambe1List As New System.Collections.ArrayList
        Private Shared _lambe2List As New System.Collections.ArrayList
        Shared Sub New()
            Set_SD_EModulusPoisson_DAS()
            Set_SD_EModulusPoisson_Lambe_1()
            Set_SD_EModulus_Lambe_2()
        End Sub

        ''' <summary>
        ''' All fields are strings, so the tables can hold ranges, thousands separators and blank
        ''' cells that a numeric type could not.
        ''' </summary>
        Public Structure POISSON_DAS
            Public Type_of_soil As String
            Public Es_psi As String
            Public Es_SolroTor As String
            Public Poisson_Ratio As String
        End Structure

        Public Structure POISSON_LABME_1
            Public Material As String
            Public Poisson_Ratio As String
            Public E As String
        End Structure

        Public Structure LABME_2
            Public Soil As String
            Public Loose As String
            Public Dense As String
        End Structure

        Private Shared Sub Set_SD_EModulus_Lambe_2()
            ' One structure variable is reused for every row. Because it is a value type, each Add
            ' boxes a copy, so reassigning the fields for the next row leaves earlier rows
            ' unchanged.
            Dim Ref2 As LABME_2

            Ref2.Soil = "Screened crushed quartz, fine angular"
            Ref2.Loose = "17,000"
            Ref2.Dense = "30,000"
            _lambe2List.Add(Ref2)

            Ref2.Soil = "Screened Ottawa sand, fine rounded"
            Ref2.Loose = "26,000"
            Ref2.Dense = "45,000"
            _lambe2List.Add(Ref2)

            Ref2.Soil = "Ottawa Standard sand, medium, rounded"
            Ref2.Loose = "30,000"
            Ref2.Dense = "52,000"
            _lambe2List.Add(Ref2)

            Ref2.Soil = "Screened sand, medium, subangular"
            Ref2.Loose = "20,000"
            Ref2.Dense = "35,000"
            _lambe2List.Add(Ref2)

            Ref2.Soil = "Screened crushed quartz, medium, angular"
            Ref2.Loose = "18,000"
            Ref2.Dense = "27,000"
            _lambe2List.Add(Ref2)

            Ref2.Soil = "Well graded sand, course, subangular"
            Ref2.Loose = "15,000"
            Ref2.Dense = "28,000"
            _lambe2List.Add(Ref2)

        End Sub

        Private Shared Sub Set_SD_EModulusPoisson_Lambe_1()
            ' Same reuse pattern as the other tables: each Add stores a separate copy of the
            ' current fields.
            Dim Ref1 As POISSON_LABME_1
            'item 1
            Ref1.Material = "Amphibolite"
            Ref1.Poisson_Ratio = "0.28 - 0.30"
            Ref1.E = "13.6 - 17.6"
            _lambe1List.Add(Ref1)

            'item 2
            Ref1.Material = "Anhydrite"
            Ref1.Poisson_Ratio = "0.30"
            Ref1.E = "9.8"
            _lambe1List.Add(Ref1)

            'item 3
            Ref1.Material = "Diabase"
            Ref1.Poisson_Ratio = "0.27 - 0.30"
            Ref1.E = "12.6 - 16.9"
            _lambe1List.Add(Ref1)

            'item 4
            Ref1.Material = "Diorite"
            Ref1.Poisson_Ratio = "0.26 - 0.29"
            Ref1.E = "10.9 - 15.6"
            _lambe1List.Add(Ref1)

            'item 5
            Ref1.Material = "Dolomite"
            Ref1.Poisson_Ratio = "0.30"
            Ref1.E = "16.0 - 17.6"
            _lambe1List.Add(Ref1)

            'item 6
            Ref1.Material = "Dunite"
            Ref1.Poisson_Ratio = "0.26 - 0.28"
            Ref1.E = "21.6 - 26.5"
            _lambe1List.Add(Ref1)

            'item 7
            Ref1.Material = "Feldspathic Gneiss"
            Ref1.Poisson_Ratio = "0.15 - 0.20"
            Ref1.E = "12.0 - 17.2"
            _lambe1List.Add(Ref1)

            'item 8
            Ref1.Material = "Gabbro"
            Ref1.Poisson_Ratio = "0.27 - 0.31"
            Ref1.E = "12.9 - 18.4"
            _lambe1List.Add(Ref1)

            'item 9
            Ref1.Material = "Granite"
            Ref1.Poisson_Ratio = "0.23 - 0.27"
            Ref1.E = "10.6 - 12.5"
            _lambe1List.Add(Ref1)

            'item 10
            Ref1.Material = "Ice"
            Ref1.Poisson_Ratio = "0.36"
            Ref1.E = "1.03"
            _lambe1List.Add(Ref1)

            'item 11
            Ref1.Material = "Limestone"
            Ref1.Poisson_Ratio = "0.27 - 0.30"
            Ref1.E = "12.6 - 15.6"
            _lambe1List.Add(Ref1)

            'item 12
            Ref1.Material = "Marble"
            Ref1.Poisson_Ratio = "0.27 - 0.30"
            Ref1.E = "12.6 - 15.6"
            _lambe1List.Add(Ref1)

            'item 13
            Ref1.Material = "Mica Schist"
            Ref1.Poisson_Ratio = "0.15 - 0.20"
            Ref1.E = "11.5 - 14.7"
            _lambe1List.Add(Ref1)

            'item 14
            Ref1.Material = "Obsidian"
            Ref1.Poisson_Ratio = "0.12 - 0.18"
            Ref1.E = "9.4 - 11.6"
            _lambe1List.Add(Ref1)

            'item 15
            Ref1.Material = "Oligoclasite"
            Ref1.Poisson_Ratio = "0.29"
            Ref1.E = "11.6 - 12.3"
            _lambe1List.Add(Ref1)

            'item 16 
            Ref1.Material = "Quartzite"
            Ref1.Poisson_Ratio = "0.12 - 0.15"
            Ref1.E = "11.9 - 14.0"
            _lambe1List.Add(Ref1)

            'item 17
            Ref1.Material = "Rock Salt"
            Ref1.Poisson_Ratio = "0.25"
            Ref1.E = "5.13"
            _lambe1List.Add(Ref1)

            'item 18
            Ref1.Material = "Slate"
            Ref1.Poisson_Ratio = "0.15 - 0.20"
            Ref1.E = "11.5 - 16.3"
            _lambe1List.Add(Ref1)

            'item19
            Ref1.Material = "Aluminum" & vbTab
            Ref1.Poisson_Ratio = "0.34 - 0.36"
            Ref1.E = "8 - 11"
            _lambe1List.Add(Ref1)

            'item 20
            Ref1.Material = "Steel"
            Ref1.Poisson_Ratio = "0.28 - 0.29"
            Ref1.E = "29"
            _lambe1List.Add(Ref1)

        End Sub

        Private Shared Sub Set_SD_EModulusPoisson_DAS()
            Dim ref As POISSON_DAS

            'item 1
            ref.Type_of_soil = "Loose sand"
            ref.Es_psi = "1,500 - 3,500"
            ref.Es_SolroTor = "10.35 - 24.15"
            ref.Poisson_Ratio = "0.20 - 0.40"
            _poission_dasist.Add(ref)

            'item 2
            ref.Type_of_soil = "Medium dense sand"
            ref.Es_psi = "2,500 - 4,000"
            ref.Es_SolroTor = "17.25 - 27.60"
            ref.Poisson_Ratio = "0.25 - 0.40"
            _poission_dasist.Add(ref)

            'item 3
            ref.Type_of_soil = "Dense sand"
            ref.Es_psi = "5,000 - 8,000"
            ref.Es_SolroTor = "34.50 - 55.20"
            ref.Poisson_Ratio = "0.30 - 0.45"
            _poission_dasist.Add(ref)

            'item 4
            ref.Type_of_soil = "Silty sand"
            ref.Es_psi = "1,500 - 2,500"
            ref.Es_SolroTor = "10.35 - 17.25"
            ref.Poisson_Ratio = "0.20 - 0.40"
            _poission_dasist.Add(ref)

            'item 5
            ref.Type_of_soil = "Sand and gravel"
            ref.Es_psi = "10,000 - 25,000"
            ref.Es_SolroTor = "69.00 - 172.50"
            ref.Poisson_Ratio = "0.15 - 0.35"
            _poission_dasist.Add(ref)

            'item 6
            ref.Type_of_soil = "Soft clay"
            ref.Es_psi = "600 - 3,000"
            ref.Es_SolroTor = "4.1 - 20.7"
            ' Entries without a ratio store a single space rather than an empty string.
            ref.Poisson_Ratio = " "
            _poission_dasist.Add(ref)

            'item 7
            ref.Type_of_soil = "Medium clay"
            ref.Es_psi = "3,000 - 6,000"
            ref.Es_SolroTor = "20.7 - 41.4"
            ref.Poisson_Ratio = "0.20 - 0.50"
            _poission_dasist.Add(ref)

            'item 8
            ref.Type_of_soil = "Stiff clay"
            ref.Es_psi = "6,000 - 14,000"
            ref.Es_SolroTor = "41.4 - 96.6"
            ref.Poisson_Ratio = " "
            _poission_dasist.Add(ref)

        End Sub

        ''' <summary>
        ''' Each property returns the shared ArrayList itself, not a copy, so any change a caller
        ''' makes is seen by every other caller.
        ''' </summary>
        Public Shared ReadOnly Property SD_EModulusPoisson_Das As System.Collections.ArrayList
            Get
                Return _poission_dasist
            End Get
        End Property

        Public Shared ReadOnly Property SD_EModulusPoisson_Lambe_1 As System.Collections.ArrayList
            Get
                Return _lambe1List
            End Get
        End Property

        Public Shared ReadOnly Property SD_EModulus_Lambe_2 As System.Collections.ArrayList
            Get
                Return _lambe2List
            End Get
        End Property

    End Class
#End Region

#Region "Skempton Functions"
    <Serializable>
    Public Class SkemptonFunctions

        ''' <summary>
        ''' ArrayList holds untyped entries, so XmlArrayItem names the element and declares
        ''' FUNCTION_A as the item type the serializer writes and reads. FunctionBList does the same
        ''' with FUNCTION_B.
        ''' </summary>
        <XmlArray("Skempton_Function_As"), XmlArrayItem("Skempton_Function_A", GetType(FUNCTION_A))>
        Public FunctionAList As System.Collections.ArrayList = New System.Collections.ArrayList
        <XmlArray("Skempton_Function_Bs"), XmlArrayItem("Skempton_Function_B", GetType(FUNCTION_B))>
        Public FunctionBList As System.Collections.ArrayList = New System.Collections.ArrayList

        ''' <summary>
        ''' Each entry pairs a deviator stress with coefficient A under a functionID and name;
        ''' FUNCTION_B pairs a PWP value with coefficient B the same way.
        ''' </summary>
        <Serializable()> Public Structure FUNCTION_A
            Public functionID As Integer
            Public functionName As String
            Public Deviator_Stress As Double
            Public Coefficient_A As Double
        End Structure

        <Serializable()> Public Structure FUNCTION_B
            Public functionID As Integer
            Public functionName As String
            Public PWP As Double
            Public Coefficient_B As Double
        End Structure
    End Class
#End Region
#Region "Solid Model Settings"
    <Serializable()>
    Public Class SolidModelSettings

        Public Enum STRESS_ANALYSIS_TYPE
            EFFECTIVE = 0
            TOTAL = 1
        End Enum
        ''' <summary>
        ''' Defaults for a new settings object: effective stress, no pseudo-3D, no large strain and
        ''' no SSR, with SSR values of 1.0, 0.002 and 0.1.
        ''' </summary>
        Public StressAnalysisType As STRESS_ANALYSIS_TYPE = STRESS_ANALYSIS_TYPE.EFFECTIVE
        Public Pseudo3DAnalysis As Boolean = False
        Public LargeStrain As Boolean = False
        Public blnCalculateSSR As Boolean = False
        Public sngSSRF0 As Single = 1.0F
        Public sngSSRTolerance As Single = 2.0E-03
        Public sngSSRStepSize As Single = 0.1
        ''' <summary>
        ''' The search box coordinates, which are Doubles despite the sng prefix.
        ''' SearchArea.Set_Default_SearchArea writes them, and ValidateSearchArea reads them and
        ''' treats all six at 0 as an unset box.
        ''' </summary>
        Public sngSearchMinx, sngSearchMiny, sngSearchMinz As Double
        Public sngSearchMaxx, sngSearchMaxy, sngSearchMaxz As Double
        Public showSearchArea As Boolean = False 'to show search area as red dash line, 2d guiding line


        Public Enum CONSOLIDATION_FORMULATION
            GENERAL = 0
            GIBSON = 1
            SOMOGYI = 2
        End Enum
        Public Enum CONSOLIDATION_SATURATIONLEVEL_FORMULATION
            SATURATED = 0
            UNSATURATED = 1
        End Enum

        Public Enum PORE_PRESSURE_EQUATION
            SVSORIGINAL = 0
            CLASSICSKEMPTON = 1
        End Enum

        Public SeismicLoad As Slope_DEF.Seismic_Loading
        ''' <summary>
        ''' These load lists have no initializer, so they are Nothing on a newly constructed object
        ''' until something assigns them.
        ''' </summary>
        Public LineLoadList As List(Of Slope_DEF.LineLoad)
        Public DistributedLoadList As List(Of Slope_DEF.DistributedLoad)


        Public PointLoadList As List(Of Slope_DEF.Point_Load_3D)
        Public DistributedLoad3DList As List(Of Slope_DEF.Distributed_Load_3D)

        ''' <summary>
        ''' The two stroke formats are created with the object, unlike the load lists.
        ''' </summary>
        Public PointLoadsFormat As SYMENIA.SVSCAD.CADDEF.LINE_STROKE = New SYMENIA.SVSCAD.CADDEF.LINE_STROKE
        Public distLoadsFormat As SYMENIA.SVSCAD.CADDEF.LINE_STROKE = New SYMENIA.SVSCAD.CADDEF.LINE_STROKE

        Public PondedWaterLoadList As List(Of Slope_DEF.DistributedLoad)

        Public Consider3DPondedWaterLoad As Boolean = False
        Public Totalhead_3DPondedWater As Single

        Public PorePressureEquation As PORE_PRESSURE_EQUATION = PORE_PRESSURE_EQUATION.SVSORIGINAL

        Private _includeThawStrain As Boolean
        Private _thawStrainProp As SimpleThawStrain
        Private _applyThawStrain As Boolean = False


        ''' <summary>
        ''' Returns the translated label for a formulation, or an empty string for a value outside
        ''' the enum.
        ''' </summary>
        Shared Function ConsolidationSaturationLevelFormulationName(theConsolidationSaturationLevelFormulation As CONSOLIDATION_SATURATIONLEVEL_FORMULATION) As String
            Select Case theConsolidationSaturationLevelFormulation
                Case CONSOLIDATION_SATURATIONLEVEL_FORMULATION.SATURATED
                    Return GlobalSettings.Language.Translate("TR_SaturatedConsolidation")
                Case CONSOLIDATION_SATURATIONLEVEL_FORMULATION.UNSATURATED
                    Return GlobalSettings.Language.Translate("TR_UnsaturatedConsolidation")
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Unlike the other name functions, these labels are fixed English text and are not passed
        ''' through Translate.
        ''' </summary>
        Shared Function PorePressureEquationName(thePorePressureEquation As PORE_PRESSURE_EQUATION) As String
            Select Case thePorePressureEquation
                Case PORE_PRESSURE_EQUATION.SVSORIGINAL
                    Return "General 3D Loading"
                Case PORE_PRESSURE_EQUATION.CLASSICSKEMPTON
                    Return "Classic Skempton"
                Case Else
                    Return ""
            End Select
        End Function


        ''' <summary>
        ''' Same pattern as the formulation names: a translated label, and an empty string for any
        ''' other value.
        ''' </summary>
        Shared Function StressAnalysisTypeName(theStressAnalysisType As STRESS_ANALYSIS_TYPE) As String
            Select Case theStressAnalysisType
                Case STRESS_ANALYSIS_TYPE.EFFECTIVE
                    Return GlobalSettings.Language.Translate("TR_EffectiveStress")
                Case STRESS_ANALYSIS_TYPE.TOTAL
                    Return GlobalSettings.Language.Translate("TR_TotalStress")
                Case Else
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' The getter reports False whenever the license check does not authorize a developer,
        ''' whatever was stored. The setter always stores the value, so the stored value comes back
        ''' unchanged once the check passes.
        ''' </summary>
        Public Property IncludeThawStrain As Boolean
            Get
                If Not SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                    Return False
                End If
                Return Me._includeThawStrain
            End Get
            Set(value As Boolean)
                Me._includeThawStrain = value
            End Set
        End Property
        ''' <summary>
        ''' Created on first read, so callers always get an instance. Assigning Nothing only resets
        ''' it to a fresh default on the next read.
        ''' </summary>
        Public Property ThawStrainProp As SimpleThawStrain
            Get
                If _thawStrainProp Is Nothing Then
                    _thawStrainProp = New SimpleThawStrain()
                End If
                Return _thawStrainProp
            End Get
            Set(value As SimpleThawStrain)
                _thawStrainProp = value
            End Set
        End Property

        ''' <summary>
        ''' A new object starts with the GENERAL formulation and the SATURATED level.
        ''' </summary>
        Private _consolidationFormulation As CONSOLIDATION_FORMULATION = CONSOLIDATION_FORMULATION.GENERAL
        Private _consolidationSaturationLevelFormulation As CONSOLIDATION_SATURATIONLEVEL_FORMULATION = CONSOLIDATION_SATURATIONLEVEL_FORMULATION.SATURATED

        Public Property CurrentConsolidationFormulation() As CONSOLIDATION_FORMULATION
            Get
                Return _consolidationFormulation
            End Get
            Set(value As CONSOLIDATION_FORMULATION)
                _consolidationFormulation = value
            End Set
        End Property

        Public Property ConsolidationSaturationLevelFormulation() As CONSOLIDATION_SATURATIONLEVEL_FORMULATION
            Get
                Return _consolidationSaturationLevelFormulation
            End Get
            Set(value As CONSOLIDATION_SATURATIONLEVEL_FORMULATION)
                _consolidationSaturationLevelFormulation = value
            End Set
        End Property

        ''' <summary>
        ''' Rebound is off by default while blnReboundDueToUnloading starts True.
        ''' ReboundIncludedInThisStage and the bolt lists below have no initializer and start as
        ''' Nothing.
        ''' </summary>
        Public IncludeRebound As Boolean = False
        Public ReboundIncludedInThisStage As List(Of Boolean)
        Public blnReboundDueToUnloading As Boolean = True
        Public sngReboundTopY As Double
        Public sngReboundLowerY As Double

        Public boltPropertyList As List(Of Solid_DEF.BOLT_PROP)

        Public boltGeomList As List(Of Slope_DEF.SUPPORT)

        Public boltGeom3DList As List(Of Slope_DEF.SUPPORT_3D)
        Public uniform3DBoltSettings As Slope_DEF.Uniform_Support_Settings

    End Class
#End Region
End Namespace
