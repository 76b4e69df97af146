' OneSoil holds one soil material: its name, index and fill colour, its settings for each analysis
' module, and its lab, classification and citation data. Every constructor goes through
' Initialize, which picks a random fill colour and reads the unit type from the data source.
' Initialize creates only the module settings objects for modules the data source reports as
' present, so without a data source they all stay Nothing. When SVFlux or SVHeat is present, the
' permeability and SWCC function objects are created before the solver write options are
' initialized and validated. The data source then validates the finished material.
' InitilizeSoil_SeismicObject and InitilizeSoil_SolidObject clear their model objects and let the
' matching Validate method rebuild them.
Imports SYMENIA.SVSCAD
Imports SYMENIA.SVSFEModels.Materials.SVFlux.Permeability
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCCEstimation
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.SVSFEModels.Materials.TalteTro
Imports SYMENIA.SVSFEModels.Materials.SVSeismic
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SVSFEModels.Materials
    <Serializable>
    <System.Xml.Serialization.XmlRoot("Soil")>
    Partial Public Class OneSoil
        Implements ICloneable, AcceptsVisitors
        ''' <summary>
        ''' Default for _SoilIndex, so a soil that has not been given an index in the soil vector
        ''' reports -1, as ToString shows in its ID field.
        ''' </summary>
        Public Const InvalidID As Integer = -1
        'unique index identifies a soil in the soil vector
        Private _SoilIndex As Integer = InvalidID


        ''' <summary>
        ''' The default name is a single space, not an empty string.
        ''' </summary>
        Private _SoilName As String = " " 'name of Soil
        ''' <summary>
        ''' Chooses which colour ToString reports: PALETTE_COLOR reads _paletteColor, CUSTOM_COLOR
        ''' reads _customColor, and any other value is resolved through SYMENIASoilColors.
        ''' Initialize overwrites this default with a random value through FillColorName.
        ''' </summary>
        Private _fillColorName As SOIL_COLOR = SOIL_COLOR.CUSTOM_COLOR

        Private _customColor As System.Drawing.Color 'soil custom color
        Private _paletteIndex As Integer
        Private _paletteColor As System.Drawing.Color
        Private _fillTextureName As CADDEF.TEXTURE = CADDEF.TEXTURE.NONE

        ''' <summary>
        ''' Stays NONE unless the three-argument constructor passes another theory and the data
        ''' source has SVSolid.
        ''' </summary>
        Private _soilModelTheory As SVSolid.MODEL_THEORY = SVSolid.MODEL_THEORY.NONE

        ''' <summary>
        ''' _soilData and _soilSettings_General are created by their field initializers for every
        ''' instance, even without a data source, unlike the module settings below.
        ''' </summary>
        Private _soilData As New Soil_Data

        Private _probStatData As GeneralDEF.PROB_STAT_DATA

        Private _soilSettings_General As New SOIL_GENERAL

        ''' <summary>
        ''' This and the other module settings fields stay Nothing unless Initialize finds the
        ''' matching module on the data source, so code reading them must handle Nothing.
        ''' </summary>
        Private _soilSettings_SVFlux As SVFlux.SOIL_SVFLUX

        Private _soilSettings_SVSolid As SVSolid.SOIL_SVSOLID

        Private _soilSettings_SVHeat As SOIL_SVHEAT

        Private _soilSettings_SVChem As SVChem.SOIL_CHEMFLUX

        ''' <summary>
        ''' Initialize creates at most one of _soilSettings_SVChem and this field, chosen by whether
        ''' the current solver is FEHM.
        ''' </summary>
        Private _soilSettings_SVChemFehm As SVChem.SOIL_SVCHEM_FEHM

        Private _soilSettings_SVAirFlow As SVAirFlow.SOIL_AIRFLOW

        ''' <summary>
        ''' slope stability data
        ''' </summary>
        ''' <remarks></remarks>
        Private _aSlopeSoil As Slope_Soil

        ''' <summary>
        ''' seismic data
        ''' </summary>
        Private _soilSettings_SVSeismic As SVSeismic.SOIL_SVSEISMIC

        ''' <summary>
        ''' TalteTro data
        ''' </summary>
        Private _soilSettings_TalteTro As SOIL_TALTETRO

        ''' <summary>
        ''' SVSeismic data for LE
        ''' </summary>
        ''' <remarks></remarks>
        Private _soilSettings_SE_LE As SVSeismic.SOIL_SE_LE

        '**************************************************************************************************************************************
        ''' <summary>
        ''' SVSolid data
        ''' </summary>
        ''' <remarks></remarks>
        Private _soilSettings_SD_ALE As SVSolid.SOIL_SD_ALE
        ''' <summary>
        ''' The SVSolid model objects in this block are all set to Nothing by
        ''' InitilizeSoil_SolidObject before Validate_soilSettings_SD runs.
        ''' </summary>
        Private _soilSettings_SD_H As SVSolid.SOIL_SD_H
        ''' <summary>
        ''' SVSolid data for LE, NE, power equation and logarithmic function
        ''' </summary>
        ''' <remarks></remarks>
        Private _soilSettings_SD_LE As SVSolid.SOIL_SD_LE
        Private _soilSettings_SD_NE As SVSolid.SOIL_SD_NE

        Private _soilSettings_SD_power As SVSolid.SOIL_SD_Power_Equation
        Private _soilSettings_SD_NE_log As SVSolid.SOIL_SD_Logarithmic_Function

        Private _soilSettings_SD_VM As SVSolid.SOIL_SD_VM
        Private _soilSettings_SD_MC As SVSolid.SOIL_SD_MC
        Private _soilSettings_SD_DP As SVSolid.SOIL_SD_DP
        Private _soilSettings_SD_WB As SVSolid.SOIL_SD_WB
        Private _soilSettings_SD_EPF As SVSolid.SOIL_SD_EPF
        Private _soilSettings_SD_NEG As SVSolid.SOIL_SD_NEG
        Private _soilSettings_SD_NEV As SVSolid.SOIL_SD_NEV
        Private _soilSettings_SD_SC As SVSolid.SOIL_SD_SC
        Private _soilSettings_SD_CAM As SVSolid.SOIL_SD_CAM
        Private _soilSettings_SD_HB As SVSolid.SOIL_SD_HB
        Private _soilSettings_SD_FD As SVSolid.SOIL_SD_FD
        '**************************************************************************************************************************************

        Private _stageVariablesList As ArrayList

        '*****************************************************************************************************************
        'SEEP/W soil permeability functions
        Private _SeepPermeabilityBC As SEEP_PERMEABILITY_BC
        ''' <summary>
        ''' InitializeSWCCMethods creates this field and the other permeability and SWCC function
        ''' fields below as new objects. _SeepPermeabilityMcamp is also created for EvneRa alone.
        ''' </summary>
        Private _SeepPermeabilityLeong As SEEP_PERMEABILITY_LEONG
        Private _SeepPermeabilityMcamp As SEEP_PERMEABILITY_MCAMP
        Private _SeepPermeabilityVG As SEEP_PERMEABILITY_VG
        Private _SeepPermeabilityFX As SEEP_PERMEABILITY_FX
        Private _SeepPermeabilityG As SEEP_PERMEABILITY_G
        Private _SeepPermeabilityF2PM As SEEP_PERMEABILITY_F2PMethod
        Private _SeepPermeabilityVu As SEEP_PERMEABILITY_VU
        Private _SeepPermeabilityCamp As SEEP_PERMEABILITY_CAMP
        Private _SeepPermeabilityM As SEEP_PERMEABILITY_M
        Private _SeepPermeabilityKunze As SEEP_PERMEABILITY_KUNZE
        Private _SeepSoilB As SEEP_SOIL_B
        Private _SeepSoilBC As SEEP_SOIL_BC
        Private _SeepSoilFX As SEEP_SOIL_FX
        Private _SeepSoilFB As SEEP_SOIL_FB
        Private _SeepSoilG As SEEP_SOIL_G
        Private _SeepSoilGF As SEEP_SOIL_GF
        Private _SeepSoilL As SEEP_SOIL_LINEAR
        Private _SeepSoilVG As SEEP_SOIL_VG
        Private _SeepSoilVGM As SEEP_SOIL_VGM
        Private _SeepSoilF2PM As SEEP_SOIL_F2PMethod
        Private _SeepSoilVU As SEEP_SOIL_VU
        Private _SeepSoilConstantFEHM As SEEP_SOIL_CONSTANT_FEHM
        Private _SeepSoilLinFEHM As SEEP_SOIL_LIN_FEHM
        Private _SeepSoilLinMinRlpFEHM As SEEP_SOIL_LIN_MIN_RLP_FEHM
        Private _SeepSoilCoreyFEHM As SEEP_SOIL_COREY_FEHM
        Private _SeepSoilVGFEHM As SEEP_SOIL_VG_FEHM
        Private _SeepSoilVGBFEHM As SEEP_SOIL_VGB_FEHM

        Private _soilsettings_SEEP_UNSATURATED As SVFlux.SOIL_SEEP_UNSATURATED
        Private _soilsettings_SEEP_SATURATED As SVFlux.SOIL_SEEP_SATURATED
        Private _soilsettings_SEEP_CONSOLIDATION As SVFlux.SOIL_SEEP_CONSOLIDATION
        Private _thawedPermProp As SVFlux.ThawedPermProperties 'thawed permeability settings of the soil

        '***************************************************************************************************************************

        ''' <summary>
        ''' Material Strength Index for EvneRa
        ''' </summary>
        ''' <remarks></remarks>
        Public MaterialStrengthIndex As Constant.MATERIAL_STRENGTH_INDEX
        ''' <summary>
        ''' Default text for the sample state fields _compacted, _disturbed, _remoulded and
        ''' _stateOther.
        ''' </summary>
        Public Const Uncertain As String = "Uncertain"

        Private _soilGUID As System.Guid
        Private _prjGUID As System.Guid
        Private _SoilID As String = ""
        Private _sampledDate As System.DateTime
        Private _compacted As String = Uncertain
        Private _disturbed As String = Uncertain
        Private _remoulded As String = Uncertain
        Private _stateOther As String = Uncertain
        Private _version As String = ""
        Private _description As String = ""

        Private _soilUnit As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _textureStandard As String = ""
        Private _stationGUID As System.Guid
        Private _Authorized_Level As String = "" 'Determines the level of access of the user.
        Private _depth As String = ""

        ''' <summary>
        ''' Each Boolean flag in this group defaults to False and sits beside the data object it
        ''' describes, such as _hasCompression with _compression.
        ''' </summary>
        Private _hasGISData As Boolean = False
        Private _hasVolumeMass As Boolean = False
        Private _hasGrainsizeData As Boolean = False
        Private _grainsize As GrainsizeDistribution

        Private _Classified As Boolean = False
        Private _classification As Classification

        Private _bitumen As Bitumen

        Private _hasSWCC As Boolean = False
        Private _hasPermeability As Boolean = False
        Private _hasCompression As Boolean = False
        Private _compression As Compression
        Private _haskVoid As Boolean = False
        Private _kVoid As ConductivityvsVoidRatio
        Private _hasShrinkage As Boolean = False
        Private _Shrinkage As Shrinkage
        Private _hasUnfrozen As Boolean = False
        Private _UnfrozenWaterContent As UnfrozenWaterContent

        Private _hasSpecificHeat As Boolean = False
        Private _SpecificHeat As SpecificHeat

        Private _hasThermal As Boolean = False
        Private _thermal As Thermal

        Private _adsorption As Adsorption
        Private _diffusion As Diffusion
        Private _hasDiffusion As Boolean = False
        Private _hasAdsorption As Boolean = False
        Private _hasDirectShear As Boolean = False
        Private _hasShearTriaxial As Boolean = False

        Private _author As String = ""
        Private _papername As String = ""
        Private _yearpublished As Integer
        Private _publisher As String = ""
        Private _journalname As String = ""
        Private _volume As String = ""
        Private _pagenumbers As String = ""
        Private _figuretitle As String = ""

        ''' <summary>
        ''' Initialize does not create the SWCC estimation objects, so they remain Nothing until
        ''' other code assigns them.
        ''' </summary>
        Private _SeepSoilEstimationFW As SWCC_ESTIMATION_FW
        Private _SeepSoilEstimationGL As SWCC_ESTIMATION_GL
        Private _SeepSoilEstimationAP As SWCC_ESTIMATION_AP
        Private _SeepSoilEstimationS As SWCC_ESTIMATION_S
        Private _SeepSoilEstimationR As SWCC_ESTIMATION_R
        Private _SeepSoilEstimationV As SWCC_ESTIMATION_V
        Private _SeepSoilEstimationT As SWCC_ESTIMATION_T
        Private _SeepSoilEstimationA As SWCC_ESTIMATION_A
        Private _SeepSoilEstimationGeneral As SWCC_ESTIMATION_GENERAL

        ''' <summary>
        ''' Created together with the permeability functions in InitializeSWCCMethods.
        ''' </summary>
        Private _SeepSaturatedK As SEEP_SATURATED_K

        Private _distribution As Boolean = False
        Private _MaterialHASH As String = ""

        Private _LinkInfo As SYMENIAModelLink

        'Constructor
        ''' <summary>
        ''' Creates an instance of a OneSoil object.
        ''' </summary>
        Public Sub New()
            ' Passing Nothing means only the random colour and the field initializers apply: no
            ' module settings, no data source validation and no LinkInfo.
            Initialize(Nothing)
        End Sub

        ''' <summary>
        ''' Creates an instance of a OneSoil object with the given unit set.
        ''' </summary>
        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource)
            Initialize(svDataSource)
        End Sub

        ''' <summary>
        ''' Creates an instance of a OneSoil object with the given unit set.
        ''' </summary>
        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal thesoilModelTheory As SVSolid.MODEL_THEORY)
            ' The theory is applied only when the data source has SVSolid and the theory is not
            ' NONE. Otherwise it is ignored.
            Initialize(svDataSource, thesoilModelTheory)
        End Sub

        ''' <summary>
        ''' Formats the name, the index and the active colour as hex RGB. For example, name "Clay",
        ''' index 3 and custom colour R 255, G 128, B 0 give OneSoil: "Clay" (ID 3, #FF8000); X2
        ''' pads each byte to two digits, so 10 becomes 0A.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim drawColor As System.Drawing.Color

            If Me._fillColorName = SOIL_COLOR.PALETTE_COLOR Then
                Return String.Format("OneSoil: ""{0}"" (ID {1}, #{2:X2}{3:X2}{4:X2})", Me._SoilName, Me._SoilIndex, Me._paletteColor.R, Me._paletteColor.G, Me._paletteColor.B)
            ElseIf Me._fillColorName = SOIL_COLOR.CUSTOM_COLOR Then
                Return String.Format("OneSoil: ""{0}"" (ID {1}, #{2:X2}{3:X2}{4:X2})", Me._SoilName, Me._SoilIndex, Me._customColor.R, Me._customColor.G, Me._customColor.B)
            Else
                ' Named colours carry no stored RGB here, so the enum value is turned into a Color
                ' to get its components.
                drawColor = SYMENIASoilColors.ColorFromName(Me._fillColorName)
                Return String.Format("OneSoil: ""{0}"" (ID {1}, #{2:X2}{3:X2}{4:X2})", Me._SoilName, Me._SoilIndex, drawColor.R, drawColor.G, drawColor.B)
            End If
        End Function

        Private Sub Initialize(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByVal thesoilModelTheory As SVSolid.MODEL_THEORY = SVSolid.MODEL_THEORY.NONE)
            ' Randomize seeds Rnd from the system timer. Rnd returns a value in [0, 1), so 1 +
            ' Rnd() * 46 spans 1 to just under 47 before it is converted for FillColorName; for
            ' example, Rnd 0.5 gives 24.
            Randomize() 'random color for the soil
            Me.FillColorName = 1 + (Rnd() * 46)

            ' Without a data source the unit stays at the METRIC field default.
            If Not svDataSource Is Nothing Then Me.SoilUnit = svDataSource.GetUnitType()

            If Not svDataSource Is Nothing AndAlso svDataSource.HasSVFlux Then
                Me._soilSettings_SVFlux = New SVFlux.SOIL_SVFLUX
            End If
            If Not svDataSource Is Nothing AndAlso svDataSource.HasChemFlux Then
                ' The current solver decides which chemistry settings type is created, so a soil
                ' built under FEHM gets SOIL_SVCHEM_FEHM and not SOIL_CHEMFLUX.
                If svDataSource.CurrentSolver = GlobalSettings.SOLVER.FEHM Then
                    Me._soilSettings_SVChemFehm = New SVChem.SOIL_SVCHEM_FEHM
                Else
                    Me._soilSettings_SVChem = New SVChem.SOIL_CHEMFLUX
                End If

            End If
            If Not svDataSource Is Nothing AndAlso svDataSource.HasSVHeat Then
                Me._soilSettings_SVHeat = New SOIL_SVHEAT
                ' The SVHeat settings object is created first, so InitializeSoil_SVHeatObject has
                ' an object to fill from the data source.
                InitializeSoil_SVHeatObject(svDataSource)

            End If

            ' This block runs once even when both SVFlux and SVHeat are present. The SWCC and
            ' permeability objects are created first, then the write options are initialized and
            ' validated for the current solver.
            If Not svDataSource Is Nothing AndAlso (svDataSource.HasSVFlux OrElse svDataSource.HasSVHeat) Then
                InitializeSWCCMethods()
                Initialize_WriteOptions_FlexPDE(svDataSource.CurrentSolver)
                Validate_WriteOptions(svDataSource.CurrentSolver)
            End If

            If Not svDataSource Is Nothing AndAlso svDataSource.HasSVAirFlow Then
                Me._soilSettings_SVAirFlow = New SVAirFlow.SOIL_AIRFLOW
            End If

            ' When SVFlux or SVHeat is also present, _SeepPermeabilityMcamp was already created in
            ' InitializeSWCCMethods, and this line replaces it with another new instance.
            If Not svDataSource Is Nothing AndAlso svDataSource.HasEvneRa Then
                Me.aSlopeSoil = New Slope_Soil
                Me._SeepPermeabilityMcamp = New SEEP_PERMEABILITY_MCAMP
            End If

            If Not svDataSource Is Nothing AndAlso svDataSource.HasSVSolid Then

                Me._soilSettings_SVSolid = New SVSolid.SOIL_SVSOLID

                ' Validate_soilSettings_SD runs only after _soilModelTheory is set, so it works
                ' with the requested theory.
                If thesoilModelTheory <> SVSolid.MODEL_THEORY.NONE Then
                    Me._soilModelTheory = thesoilModelTheory
                    Validate_soilSettings_SD()
                End If

            End If
            If Not svDataSource Is Nothing AndAlso svDataSource.HasSVSeismic Then
                Me._soilSettings_SVSeismic = New SVSeismic.SOIL_SVSEISMIC
            End If

            ' Validation comes after all module objects are created, so the data source sees the
            ' finished soil. LinkInfo is created only if it is still Nothing after validation.
            If Not svDataSource Is Nothing Then
                svDataSource.SYMENIAValidate_Materials_One(Me)

                ' Validate link
                If Me.LinkInfo Is Nothing Then
                    Me.LinkInfo = New SYMENIAModelLink
                End If
            End If

        End Sub
        ''' <summary>
        ''' Every call replaces each permeability and SWCC function object, and the saturated K
        ''' object, with a new instance, so any values already held in them are discarded. The SWCC
        ''' estimation fields are left untouched.
        ''' </summary>
        Private Sub InitializeSWCCMethods()

            Me._SeepPermeabilityBC = New SEEP_PERMEABILITY_BC
            Me._SeepPermeabilityLeong = New SEEP_PERMEABILITY_LEONG
            Me._SeepPermeabilityMcamp = New SEEP_PERMEABILITY_MCAMP
            Me._SeepPermeabilityVG = New SEEP_PERMEABILITY_VG
            Me._SeepPermeabilityFX = New SEEP_PERMEABILITY_FX
            Me._SeepPermeabilityG = New SEEP_PERMEABILITY_G
            Me._SeepPermeabilityF2PM = New SEEP_PERMEABILITY_F2PMethod
            Me._SeepPermeabilityVu = New SEEP_PERMEABILITY_VU
            Me._SeepPermeabilityCamp = New SEEP_PERMEABILITY_CAMP
            Me._SeepPermeabilityM = New SEEP_PERMEABILITY_M
            Me._SeepPermeabilityKunze = New SEEP_PERMEABILITY_KUNZE
            Me._SeepSaturatedK = New SEEP_SATURATED_K
            Me._SeepSoilBC = New SEEP_SOIL_BC
            Me._SeepSoilFX = New SEEP_SOIL_FX
            Me._SeepSoilG = New SEEP_SOIL_G
            Me._SeepSoilGF = New SEEP_SOIL_GF
            Me._SeepSoilL = New SEEP_SOIL_LINEAR
            Me._SeepSoilVG = New SEEP_SOIL_VG
            Me._SeepSoilVGM = New SEEP_SOIL_VGM
            Me._SeepSoilF2PM = New SEEP_SOIL_F2PMethod
            Me._SeepSoilFB = New SEEP_SOIL_FB
            Me._SeepSoilVU = New SEEP_SOIL_VU
            Me._SeepSoilB = New SEEP_SOIL_B
            Me._SeepSoilConstantFEHM = New SEEP_SOIL_CONSTANT_FEHM
            Me._SeepSoilLinFEHM = New SEEP_SOIL_LIN_FEHM
            Me._SeepSoilLinMinRlpFEHM = New SEEP_SOIL_LIN_MIN_RLP_FEHM
            Me._SeepSoilCoreyFEHM = New SEEP_SOIL_COREY_FEHM
            Me._SeepSoilVGFEHM = New SEEP_SOIL_VG_FEHM
            Me._SeepSoilVGBFEHM = New SEEP_SOIL_VGB_FEHM

        End Sub
        ''' <summary>
        ''' Initializes the SVSeismic data of the soil.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitilizeSoil_SeismicObject()
            ' Clearing the field first forces Validate_soilSettings_SE to build a new SOIL_SE_LE,
            ' so the seismic LE data is reset rather than kept.
            Me._soilSettings_SE_LE = Nothing
            Validate_soilSettings_SE()
        End Sub
        ''' <summary>
        ''' Validates the SVSEISMIC properties...
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Validate_soilSettings_SE()
            ' Creates the object only when it is missing, so calling this method alone keeps
            ' existing seismic LE data.
            If IsNothing(Me._soilSettings_SE_LE) Then
                Me._soilSettings_SE_LE = New SOIL_SE_LE
            End If
        End Sub
        ''' <summary>
        ''' Initializes the SVSolid data of the soil.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub InitilizeSoil_SolidObject()

            ' Every SVSolid model object is cleared first, so whatever Validate_soilSettings_SD
            ' creates afterwards is new, and earlier values in these objects are lost.
            Me._soilSettings_SD_LE = Nothing
            Me._soilSettings_SD_ALE = Nothing
            Me._soilSettings_SD_NE = Nothing
            Me._soilSettings_SD_power = Nothing
            Me._soilSettings_SD_NE_log = Nothing

            Me._soilSettings_SD_H = Nothing

            Me._soilSettings_SD_VM = Nothing
            Me._soilSettings_SD_MC = Nothing
            Me._soilSettings_SD_DP = Nothing
            Me._soilSettings_SD_WB = Nothing
            Me._soilSettings_SD_EPF = Nothing
            Me._soilSettings_SD_NEG = Nothing
            Me._soilSettings_SD_NEV = Nothing
            Me._soilSettings_SD_SC = Nothing
            Me._soilSettings_SD_CAM = Nothing
            Me._soilSettings_SD_HB = Nothing
            Me._soilSettings_SD_FD = Nothing

            Validate_soilSettings_SD()
        End Sub

    End Class
End Namespace
