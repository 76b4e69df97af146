' Holds the per-material flux settings for one soil: anisotropy ratios, the SWCC and permeability
' method choices, the sources for saturated conductivity and water content, compressibility,
' fracture and dual-porosity parameters, and the evaporation factor A. Many values come in pairs.
' One is an XmlIgnore property that checks the stored field and falls back to a default, and the
' other is a "FromSVM" XmlElement property that moves the raw field in and out of the XML. Legacy
' elements are held during deserialization until CopyOldSettings and CopyOldsaturated_VWC push
' them onto regions and the general material. Later calls derive saturated conductivity from
' intrinsic permeability, reset methods when the material type changes, and build the write
' options each solver allows.
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels.Materials.SVFlux
    <Serializable>
    Public Class SOIL_SVFLUX
        Implements AcceptsVisitors
        ''' <summary>
        ''' Sentinel for "not set". It is stored as -1 in the Double fields _ksatUser and
        ''' _saturated_VWC, and in the Integer VG key fields.
        ''' </summary>
        Const INVALID_KEY = -1
        Public Const Defaultkyratio = 1.0
        Public Const Defaultkzratio = 1.0
        Public Const Defaultalpha = 0.0
        Public Const Defaultbeta = 0.0
        Public Const Defaultdmyratio = 1.0
        Public Const Defaultdmzratio = 1.0
        Public Const Defaultdmalpha = 0.0
        Public Const Defaultdmbeta = 0.0
        ''' <summary>
        ''' The metric and imperial defaults live here as constants, but the transitionWidth
        ''' fallback reads _defaultTransitionWidth. That field starts as NaN until
        ''' DefaultTransitionWidth is assigned.
        ''' </summary>
        Public Const DefaultMetricTransitionWidth As Double = 0.02                '% in Metric unit
        Public Const DefaultImperialTransitionWidth As Double = 0.000957         '% in Imperial unit
        Public Const DefaultMetricmv As Double = 0.0000001 '/kPa
        Public Const DefaultImperialmv As Double = 0.0000000479 '/lb/sq.ft
        ''' <summary>
        ''' The dpdp setters restore these values whenever an assigned value fails its check.
        ''' </summary>
        Public Const DefaultDpdpVolumeFractionForFracture As Double = 0.5
        Public Const DefaultDpdpHalfSpacingBetweenFractures As Double = 1.0
        Public Const DefaultDpdpFracturePorosity As Double = 0.5
        Public Const DefaultDpdpFractureDensity As Double = 2650.0
        Public Const DefaultDpdpFractureHyco As Double = 0.1
        Public Const DefaultDpdpFracturePerm As Double = 0.000000000001
        Public Const DefaultDpdpFractureKyRatio As Double = 1.0
        Public Const DefaultDpdpFractureKzRatio As Double = 1.0
        ''' <summary>
        ''' The dual fields below have no initializer, so they hold 0.0 until their setters run.
        ''' These defaults only replace a rejected assignment.
        ''' </summary>
        Public Const DefaultDualVolumeFractionForFractures As Double = 0.001
        Public Const DefaultDualVolumeFractionForFirstMatrix As Double = 0.5
        Public Const DefaultDualLengthScaleForMatrix As Double = 5.0
        ''' <summary>
        ''' GetEvap_FactorA_Value also returns this value for SAND and for any other selection
        ''' except SILT.
        ''' </summary>
        Public Const DefaultFactorA As Double = 0.6
        ''' <summary>
        ''' NONE marks the type as unset. The MaterialType getter then returns _defaultMaterialType
        ''' instead.
        ''' </summary>
        Private _MaterialType As SEEP_MATERIAL_TYPE = SEEP_MATERIAL_TYPE.NONE

        Private _defaultMaterialType As SEEP_MATERIAL_TYPE = SEEP_MATERIAL_TYPE.NONE

        Public IsanisotropyConverted As Boolean = False

        ''' <summary>
        ''' The anisotropy values are plain public fields with no range checks, unlike the
        ''' property-backed values further down. The ratios start at 1.0 and alpha and beta start at
        ''' 0.0.
        ''' </summary>
        Public applyAnisotropy As Boolean = False
        Public kyratio As Double = Defaultkyratio
        Public kzratio As Double = Defaultkzratio

        ''' <summary>
        ''' Starts at -1. Both ksatUser setters turn any value of zero or below into -1, so a
        ''' positive number here always means a user-entered value.
        ''' </summary>
        Private _ksatUser As Double = INVALID_KEY

        Public alpha As Double = Defaultalpha
        Public beta As Double = Defaultbeta

        ''' <summary>
        ''' The diffusion counterparts of the hydraulic anisotropy fields above. They are also
        ''' unvalidated public fields.
        ''' </summary>
        Public IsanisotropyDiffusionConverted As Boolean = False
        Public applyAnisotropyDiffusion As Boolean = False
        Public Dmyratio As Double = Defaultdmyratio
        Public Dmzratio As Double = Defaultdmzratio
        Public dmAlpha As Double = Defaultdmalpha
        Public dmBeta As Double = Defaultdmbeta

        ''' <summary>
        ''' None counts as invalid. The swccMethod and permMethod getters substitute a default for
        ''' it.
        ''' </summary>
        Private _swccMethod As SWCC.SWCC_METHOD = SWCC.SWCC_METHOD.None
        Private _permMethod As Permeability.PERM_METHOD = Permeability.PERM_METHOD.None
        ''' <summary>
        ''' Starts as NaN. The mv getter then returns DefaultMv, which is also NaN until something
        ''' assigns it, so mv reads NaN until one of the two is set.
        ''' </summary>
        Private _mv As Double = Double.NaN
        Public IncludeAquiferCompressibility As Boolean = False
        Private _defaultMv As Double = Double.NaN
        ''' <summary>
        ''' Also starts as NaN. The transitionWidth getter falls back to DefaultTransitionWidth
        ''' until a positive width is stored.
        ''' </summary>
        Private _transitionWidth As Double = Double.NaN
        Private _defaultTransitionWidth As Double = Double.NaN

        ''' <summary>
        ''' These expression strings have no initializer and stay Nothing until assigned.
        ''' </summary>
        Public kunsatExpression As String
        Public swccExpression As String
        Public swcc0Expression As String
        Private _constantWaterSatK As Double?

        ''' <summary>
        ''' The vapour enhancement factor is included by default.
        ''' </summary>
        Private _includedVaporEnhancedFator As Boolean = True
        ''' <summary>
        ''' The clay fraction defaults to 1.0, and its property applies no range check.
        ''' </summary>
        Private _clayFraction As Double = 1.0

        ''' <summary>
        ''' This field backs SatKMethod. SatConductivityMethod uses the separate _KvoidMethod field
        ''' below, and that is the one ChangeDataType and the write-option lists read.
        ''' </summary>
        Private _satKMethod As Permeability.SEEP_SATURATED_K_METHOD = Permeability.SEEP_SATURATED_K_METHOD.Constant

        Private _KvoidMethod As Permeability.SEEP_SATURATED_K_METHOD = Permeability.SEEP_SATURATED_K_METHOD.Constant

        ''' <summary>
        ''' Nullable so that "not provided" can be told apart from zero.
        ''' CalcMetricWaterKsatWithIntrinsicPerm throws when it is Nothing.
        ''' </summary>
        Private _intrinsicPerm As Double?

        ''' <summary>
        ''' File paths and a VG key used with the external-source saturated conductivity methods.
        ''' Empty strings and -1 mean none.
        ''' </summary>
        Public kSAT_AbsoluteTRNPathFile As String = ""
        Public kSAT_AbsoluteTBLPathFile As String = ""
        Public KSAT_VGKey As Integer = INVALID_KEY

        ''' <summary>
        ''' ChangeDataType resets this to Constant for non-saturated materials when it names a grid
        ''' or file source.
        ''' </summary>
        Private _satVWCMethod As SatVWC.SEEP_SATURATED_VWC_METHOD = SatVWC.SEEP_SATURATED_VWC_METHOD.Constant

        ''' <summary>
        ''' File paths and a VG key used with the external-source saturated water content methods.
        ''' Empty strings and -1 mean none.
        ''' </summary>
        Public VWCSAT_AbsoluteTRNPathFile As String = ""
        Public VWCSAT_AbsoluteTBLPathFile As String = ""
        Public VWCSAT_VGKey As Integer = INVALID_KEY

        ''' <summary>
        ''' A plain flag. The dpdp setters below validate their values whether or not it is set.
        ''' </summary>
        Public IncludeFehmDpdp As Boolean = False
        Private _dpdpVolumeFractionForFracture As Double = DefaultDpdpVolumeFractionForFracture
        Private _dpdpHalfSpacingBetweenFractures As Double = DefaultDpdpHalfSpacingBetweenFractures
        Private _dpdpFracturePorosity As Double = DefaultDpdpFracturePorosity
        Private _dpdpFractureDensity As Double = DefaultDpdpFractureDensity
        Private _dpdpFractureHyco As Double = DefaultDpdpFractureHyco
        Private _dpdpFracturePerm As Double = DefaultDpdpFracturePerm
        Private _dpdpFractureKyRatio As Double = DefaultDpdpFractureKyRatio
        Private _dpdpFractureKzRatio As Double = DefaultDpdpFractureKzRatio

        ''' <summary>
        ''' No initializer, so these read 0.0 through their getters until assigned. Validation
        ''' happens only in the setters.
        ''' </summary>
        Private _dualVolumeFractionForFractures As Double
        Private _dualVolumeFractionForFirstMatrix As Double
        Private _dualLengthScaleForMatrix As Double
        Public largeVolumeChange As Boolean = False

        Private _AdvanceOption As Boolean = False
        Private _AdvancedOption_HC As Boolean = False

        ''' <summary>
        ''' Marked Serializable so the enum can be stored along with the class. Its order is SAND,
        ''' SILT, USER_INPUT.
        ''' </summary>
        <Serializable>
        Public Enum Evap_FactorA
            SAND
            SILT
            USER_INPUT
        End Enum
        ''' <summary>
        ''' Selects the preset for factor A. EvapFactorA itself does not read this selection, so
        ''' callers must combine the two.
        ''' </summary>
        Public EvapFactorA_Source As Evap_FactorA = Evap_FactorA.SAND
        Private _defaultFactorA As Double = Double.NaN
        Private _factorA As Double = Double.NaN
        ''' <summary>
        ''' Starts as NaN. Neither SSAF property validates or replaces it.
        ''' </summary>
        Private _SSAF As Double = Double.NaN

        ''' <summary>
        ''' SAND gives 0.6 and SILT gives 0.7. USER_INPUT falls into Case Else and also gives 0.6,
        ''' so a user-entered value has to come from EvapFactorA.
        ''' </summary>
        Public Shared Function GetEvap_FactorA_Value(selection As Evap_FactorA) As Double
            Select Case selection
                Case Evap_FactorA.SAND
                    Return DefaultFactorA
                Case Evap_FactorA.SILT
                    Return 0.7
                Case Else
                    Return DefaultFactorA
            End Select
        End Function
        ''' <summary>
        ''' Returns display titles that GetEvap_FactorA_Option maps back to the same enum values, so
        ''' each of the three options survives a round trip.
        ''' </summary>
        Public Shared Function GetEvap_FactorA_Title(ps As Evap_FactorA) As String
            Select Case ps
                Case Evap_FactorA.SAND
                    Return "Sand"
                Case Evap_FactorA.SILT
                    Return "Silt"
                Case Else
                    Return "User Input"
            End Select
        End Function
        ''' <summary>
        ''' Matching is exact and case-sensitive. "sand" in lower case, an empty string or any other
        ''' text gives USER_INPUT.
        ''' </summary>
        Public Shared Function GetEvap_FactorA_Option(ps As String) As Evap_FactorA
            Select Case ps
                Case "Sand"
                    Return Evap_FactorA.SAND
                Case "Silt"
                    Return Evap_FactorA.SILT
                Case Else
                    Return Evap_FactorA.USER_INPUT
            End Select
        End Function

#Region "Old XML"
        ''' <summary>
        ''' Holds a legacy sink expression read from XML until CopyOldSettings moves it onto the
        ''' matching regions.
        ''' </summary>
        Private _expression As String

        ''' <summary>
        ''' Holds a legacy sink option read from XML until CopyOldSettings moves it onto the
        ''' matching regions.
        ''' </summary>
        Private _sinkoption As OneSinkSource.SINK_OPTION = OneSinkSource.SINK_OPTION.NONE

        ''' <summary>
        ''' Starts at -1. It is only replaced by a positive value parsed from the legacy
        ''' saturated_VWC element.
        ''' </summary>
        Private _saturated_VWC As Double = INVALID_KEY
        Private _SVMContainssaturated_VWC As Boolean = False
        Private _SVMContainsSink As Boolean = False
        ''' <summary>
        ''' The getter returns Nothing, so XmlSerializer writes no "expression" element and the
        ''' property only takes effect when loading.
        ''' </summary>
        <Xml.Serialization.XmlElement("expression")>
        Public Property expressionFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(ByVal Value As String)
                ' VB treats Nothing as equal to "", so both a missing and an empty element leave
                ' the flag and the stored expression unchanged.
                If Value <> "" Then
                    _SVMContainsSink = True
                    _expression = Value
                End If
            End Set
        End Property

        <Xml.Serialization.XmlElement("sinkoption")>
        Public Property sinkoptionFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(ByVal Value As String)
                ' The comparison is case-insensitive, and only these two texts are recognised. Any
                ' other text leaves both the flag and _sinkoption as they were.
                If Value.ToLower = "data" Then
                    _SVMContainsSink = True
                    _sinkoption = OneSinkSource.SINK_OPTION.DATA
                ElseIf Value.ToLower = "expresson" Then
                    _SVMContainsSink = True
                    _sinkoption = OneSinkSource.SINK_OPTION.EXPRESSION
                End If

            End Set
        End Property

        ''' <summary>
        ''' For each region whose RegionSoilIndex equals this soil's SoilIndex, this overwrites the
        ''' first SVFlux sink-source entry with both stored values. If only one legacy element was
        ''' read, the other is copied in its initial state (Nothing or NONE). Each matching region
        ''' must already have at least one entry in SinkSourceList_SVFlux.
        ''' </summary>
        Public Sub CopyOldSettings(ByRef regioninfolist As ArrayList, theSoil As OneSoil)
            If (_SVMContainsSink) Then
                Dim theSinkSourceMaterial As OneRegion
                Dim i As Integer
                For i = 0 To regioninfolist.Count - 1
                    theSinkSourceMaterial = regioninfolist(i)
                    If theSinkSourceMaterial.RegionSoilIndex = theSoil.SoilIndex Then
                        theSinkSourceMaterial.SinkSourceList_SVFlux(0).expression = _expression
                        theSinkSourceMaterial.SinkSourceList_SVFlux(0).sinkoption = _sinkoption
                        regioninfolist(i) = theSinkSourceMaterial
                    End If
                Next

                ' Clearing the flag makes any later call a no-op, so the legacy values are applied
                ' once.
                _SVMContainsSink = False
            End If

        End Sub

        <Xml.Serialization.XmlElement("saturated_VWC")>
        Public Property saturated_VWCFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(ByVal Value As String)
                ' Only positive values are kept. For example, "0.45" stores 0.45 and sets the
                ' flag, while "0" or "-1" leaves both untouched.
                If Value <> "" Then
                    If ParseStoredDouble(Value) > 0.0 Then
                        _saturated_VWC = ParseStoredDouble(Value)
                        _SVMContainssaturated_VWC = True
                    End If

                End If
            End Set
        End Property

        ''' <summary>
        ''' Copies the legacy value into satVWC once and then clears the flag. When no positive
        ''' legacy value was read, it does nothing.
        ''' </summary>
        Public Sub CopyOldsaturated_VWC(theMaterialGeneral As SOIL_GENERAL)
            If (_SVMContainssaturated_VWC) Then
                theMaterialGeneral.satVWC = _saturated_VWC
                _SVMContainssaturated_VWC = False
            End If
        End Sub
#End Region

        ''' <summary>
        ''' The body is empty because the field initializers set every default. XmlSerializer needs
        ''' this parameterless constructor.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Tries the invariant culture first, so "0.35" parses the same on every machine. If that
        ''' fails it falls back to CDbl, which uses the current culture and throws on non-numeric
        ''' text. For example, "0,35" fails the invariant Float parse but gives 0.35 under a culture
        ''' that uses a decimal comma.
        ''' </summary>
        Friend Shared Function ParseStoredDouble(text As String) As Double
            Dim result As Double
            If Double.TryParse(text, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, result) Then
                Return result
            End If
            Return CDbl(text)
        End Function
        Public Property IntrinsicPerm As Double?
            Get
                Return _intrinsicPerm
            End Get
            Set
                _intrinsicPerm = Value
            End Set
        End Property
        ''' <summary>
        ''' Backed by _satKMethod, a different field from SatConductivityMethod.
        ''' </summary>
        Public Property SatKMethod As Permeability.SEEP_SATURATED_K_METHOD
            Get
                Return _satKMethod
            End Get
            Set(value As Permeability.SEEP_SATURATED_K_METHOD)
                _satKMethod = value

            End Set
        End Property

        ''' <summary>
        ''' Backed by _KvoidMethod. ChangeDataType and the write-option lists use this property, not
        ''' SatKMethod.
        ''' </summary>
        Public Property SatConductivityMethod As Permeability.SEEP_SATURATED_K_METHOD
            Get
                Return _KvoidMethod
            End Get
            Set(value As Permeability.SEEP_SATURATED_K_METHOD)
                _KvoidMethod = value

            End Set
        End Property

        Public Property SatVWCMethod As SatVWC.SEEP_SATURATED_VWC_METHOD
            Get
                Return _satVWCMethod
            End Get
            Set(value As SatVWC.SEEP_SATURATED_VWC_METHOD)
                _satVWCMethod = value

            End Set
        End Property

        Public Property IncludeVaporEnhanceFactor() As Boolean
            Get
                Return _includedVaporEnhancedFator
            End Get
            Set(value As Boolean)
                _includedVaporEnhancedFator = value
            End Set
        End Property

        Public Property ClayFraction() As Double
            Get
                Return _clayFraction
            End Get
            Set(value As Double)
                _clayFraction = value
            End Set
        End Property

        ''' <summary>
        ''' The getter and setter both substitute DefaultMaterialType for NONE. If the default is
        ''' also NONE, NONE is stored and returned. The raw value is persisted through
        ''' MaterialTypeFromSVM.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property MaterialType() As SEEP_MATERIAL_TYPE
            Get
                If (Not IsMaterialTypeValid()) Then

                    Return DefaultMaterialType

                End If
                Return _MaterialType
            End Get
            Set(ByVal Value As SEEP_MATERIAL_TYPE)
                _MaterialType = Value
                If Not IsMaterialTypeValid() Then
                    _MaterialType = DefaultMaterialType
                End If
            End Set
        End Property
        ''' <summary>
        ''' Carries the unvalidated value for the "MaterialType" XML element, so a NONE in the file
        ''' is stored as is and only the MaterialType getter replaces it.
        ''' </summary>
        <Xml.Serialization.XmlElement("MaterialType")>
        Public Property MaterialTypeFromSVM() As SEEP_MATERIAL_TYPE
            Get
                Return _MaterialType
            End Get
            Set(ByVal Value As SEEP_MATERIAL_TYPE)
                _MaterialType = Value
            End Set
        End Property
        Public Function IsMaterialTypeValid() As Boolean
            Return (_MaterialType <> SEEP_MATERIAL_TYPE.NONE)
        End Function
        ''' <summary>
        ''' XmlIgnore, so this default is not persisted and has to be assigned again after loading
        ''' for the MaterialType fallback to return anything but NONE.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property DefaultMaterialType() As SEEP_MATERIAL_TYPE
            Get
                Return _defaultMaterialType
            End Get
            Set(ByVal value As SEEP_MATERIAL_TYPE)
                _defaultMaterialType = value
            End Set
        End Property

        ''' <summary>
        ''' The fallback calls DefaultswccMethod with no soil, which always returns None. An unset
        ''' or None value therefore reads back as None, and assigning None stores None.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property swccMethod() As SWCC.SWCC_METHOD
            Get
                If (Not IsswccMethodValid()) Then
                    Return DefaultswccMethod()
                End If
                Return _swccMethod
            End Get
            Set(ByVal Value As SWCC.SWCC_METHOD)
                _swccMethod = Value
                If Not IsswccMethodValid() Then
                    _swccMethod = DefaultswccMethod()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Raw value for the "swccMethod" XML element, with no fallback applied.
        ''' </summary>
        <Xml.Serialization.XmlElement("swccMethod")>
        Public Property swccMethodFromSVM() As SWCC.SWCC_METHOD
            Get
                Return _swccMethod
            End Get
            Set(ByVal Value As SWCC.SWCC_METHOD)
                _swccMethod = Value
            End Set
        End Property
        Public Function IsswccMethodValid() As Boolean
            Return (_swccMethod <> SWCC.SWCC_METHOD.None)
        End Function
        ''' <summary>
        ''' Order matters: UNSAT_CONSOLIDATION is checked first, and the slope-strength check runs
        ''' only when blnHasEvneRa is True. Without a soil the result is always None.
        ''' </summary>
        Public Shared Function DefaultswccMethod(Optional ByVal aSoil As OneSoil = Nothing,
                                                 Optional ByVal blnHasEvneRa As Boolean = False) As SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD
            ' With no soil there is nothing to inspect, so None is returned before any soil member
            ' is touched.
            If IsNothing(aSoil) Then

                Return SWCC.SWCC_METHOD.None
            End If
            If Not IsNothing(aSoil) Then
                ' Reads the other soil's MaterialType property, so that soil's own
                ' DefaultMaterialType fallback applies here too.
                If aSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then
                    Return SWCC.SWCC_METHOD.PeltatraAndXing

                End If
                If blnHasEvneRa Then
                    ' This check only runs when the caller passes blnHasEvneRa as True. Either of
                    ' the two unsaturated strength indexes selects Peltatra and Xing.
                    If ((aSoil.MaterialStrengthIndex = EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear) OrElse (aSoil.MaterialStrengthIndex = EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli)) Then
                        Return SWCC.SWCC_METHOD.PeltatraAndXing
                    End If
                End If
            End If

            Return SWCC.SWCC_METHOD.None
        End Function

        ''' <summary>
        ''' Both fallbacks call DefaultpermMethod with NONE, explicitly or by default, and get None.
        ''' An invalid value therefore reads back as None. The ModifiedCampbell branch is only
        ''' reached by callers that pass UNSAT_CONSOLIDATION directly.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property permMethod() As Permeability.PERM_METHOD
            Get
                If (Not IspermMethodValid()) Then
                    Return DefaultpermMethod(SEEP_MATERIAL_TYPE.NONE)

                End If
                Return _permMethod
            End Get
            Set(ByVal Value As Permeability.PERM_METHOD)
                _permMethod = Value
                If Not IspermMethodValid() Then
                    _permMethod = DefaultpermMethod()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Raw value for the "permMethod" XML element, with no fallback applied.
        ''' </summary>
        <Xml.Serialization.XmlElement("permMethod")>
        Public Property permMethodFromSVM() As Permeability.PERM_METHOD
            Get
                Return _permMethod
            End Get
            Set(ByVal Value As Permeability.PERM_METHOD)
                _permMethod = Value
            End Set
        End Property
        Public Function IspermMethodValid() As Boolean
            Return (_permMethod <> Permeability.PERM_METHOD.None)
        End Function
        ''' <summary>
        ''' Only UNSAT_CONSOLIDATION has a default (ModifiedCampbell). Every other type, NONE
        ''' included, gives None.
        ''' </summary>
        Public Shared Function DefaultpermMethod(Optional theMaterialType As SEEP_MATERIAL_TYPE = SEEP_MATERIAL_TYPE.NONE) As Permeability.PERM_METHOD
            If theMaterialType = SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then
                Return Permeability.PERM_METHOD.ModifiedCampbell
            End If
            Return Permeability.PERM_METHOD.None
        End Function

        ''' <summary>
        ''' A stored value of zero or below reads as -1, and assigning such a value stores -1. For
        ''' example, 0 reads back as -1 and 1E-05 reads back as 1E-05. NaN fails the "&lt;= 0.0"
        ''' test, so an assigned NaN is stored and returned unchanged.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property ksatUser() As Double
            Get
                If _ksatUser <= 0.0 Then
                    Return INVALID_KEY
                End If
                Return _ksatUser
            End Get
            Set(ByVal Value As Double)
                If Value <= 0.0 Then
                    _ksatUser = INVALID_KEY
                Else
                    _ksatUser = Value
                End If

            End Set
        End Property
        ''' <summary>
        ''' The getter writes invariant-culture text, so files written in any locale read back
        ''' through ParseStoredDouble. An unset value is written as "-1".
        ''' </summary>
        <Xml.Serialization.XmlElement("ksatUser")>
        Public Property ksatUserFromSVM() As String
            Get
                If _ksatUser <= 0.0 Then
                    Return INVALID_KEY.ToString(Globalization.CultureInfo.InvariantCulture)
                End If
                Return _ksatUser.ToString(Globalization.CultureInfo.InvariantCulture)
            End Get
            Set(ByVal Value As String)
                ' OrElse keeps the empty string away from the parse. Zero, negatives and empty text all
                ' store -1. For example, "0" stores -1 and "2.5E-5" stores 2.5E-5.
                If Value = "" OrElse ParseStoredDouble(Value) <= 0.0 Then
                    _ksatUser = INVALID_KEY
                Else
                    _ksatUser = ParseStoredDouble(Value)
                End If

            End Set
        End Property
        ''' <summary>
        ''' True only for a positive stored value. -1, zero and NaN all return False.
        ''' </summary>
        Public Function IsksatUserValid() As Boolean
            Return _ksatUser > 0.0
        End Function
        ''' <summary>
        ''' XmlIgnore, so this fallback for mv is not saved and stays NaN until assigned.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property DefaultMv() As Double
            Get
                Return _defaultMv
            End Get
            Set(ByVal Value As Double)
                _defaultMv = Value
            End Set
        End Property
        ''' <summary>
        ''' Zero is accepted because the check is "&gt;= 0". NaN and negatives are replaced by
        ''' DefaultMv. For example, assigning -1 stores DefaultMv, and if that is still NaN, mv
        ''' reads NaN.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property mv() As Double
            Get
                If (Not IsmvValid()) Then

                    Return DefaultMv

                End If
                Return _mv
            End Get
            Set(ByVal Value As Double)
                _mv = Value
                If Not IsmvValid() Then
                    _mv = DefaultMv
                End If
            End Set
        End Property
        ''' <summary>
        ''' Loads the raw value from the "mv" element without checking it. A negative value from a
        ''' file is kept in the field, and only the mv getter hides it.
        ''' </summary>
        <Xml.Serialization.XmlElement("mv")>
        Public Property mvFromSVM() As Double
            Get
                Return _mv
            End Get
            Set(ByVal Value As Double)
                _mv = Value
            End Set
        End Property
        Private Function IsmvValid() As Boolean
            Return Not Double.IsNaN(_mv) AndAlso _mv >= 0
        End Function

        <Xml.Serialization.XmlIgnore>
        Public Property DefaultTransitionWidth() As Double
            Get
                Return _defaultTransitionWidth
            End Get
            Set(ByVal Value As Double)
                _defaultTransitionWidth = Value
            End Set
        End Property
        ''' <summary>
        ''' Unlike mv, zero is rejected here because the width must be strictly positive. A rejected
        ''' value is replaced by DefaultTransitionWidth.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property transitionWidth() As Double
            Get
                If (Not IstransitionWidthValid()) Then
                    Return DefaultTransitionWidth
                End If
                Return _transitionWidth
            End Get
            Set(ByVal Value As Double)
                _transitionWidth = Value
                If Not IstransitionWidthValid() Then
                    _transitionWidth = DefaultTransitionWidth
                End If
            End Set
        End Property
        ''' <summary>
        ''' Raw value for the "transitionWidth" XML element. Validation only happens through
        ''' transitionWidth.
        ''' </summary>
        <Xml.Serialization.XmlElement("transitionWidth")>
        Public Property transitionWidthFromSVM() As Double
            Get
                Return _transitionWidth
            End Get
            Set(ByVal Value As Double)
                _transitionWidth = Value
            End Set
        End Property
        Private Function IstransitionWidthValid() As Boolean
            Return Not Double.IsNaN(_transitionWidth) AndAlso _transitionWidth > 0
        End Function

        ''' <summary>
        ''' Each dpdp setter stores the value first and then checks it, restoring the matching
        ''' default on failure. The getters return the field directly. For example, assigning 0 here
        ''' stores 0.5. There is no upper bound on this fraction.
        ''' </summary>
        Public Property dpdpVolumeFractionForFracture() As Double
            Get
                Return _dpdpVolumeFractionForFracture
            End Get
            Set(ByVal Value As Double)
                _dpdpVolumeFractionForFracture = Value
                If Not IsdpdpVolumeFractionForFractureValid() Then
                    _dpdpVolumeFractionForFracture = DefaultDpdpVolumeFractionForFracture
                End If
            End Set
        End Property
        Private Function IsdpdpVolumeFractionForFractureValid() As Boolean
            Return (Not Double.IsNaN(_dpdpVolumeFractionForFracture)) AndAlso (_dpdpVolumeFractionForFracture > 0.0)
        End Function
        ''' <summary>
        ''' Must be positive, so zero or a negative half spacing becomes 1.0.
        ''' </summary>
        Public Property dpdpHalfSpacingBetweenFractures() As Double
            Get
                Return _dpdpHalfSpacingBetweenFractures
            End Get
            Set(ByVal Value As Double)
                _dpdpHalfSpacingBetweenFractures = Value
                If Not IsdpdpHalfSpacingBetweenFracturesValid() Then
                    _dpdpHalfSpacingBetweenFractures = DefaultDpdpHalfSpacingBetweenFractures
                End If
            End Set
        End Property
        Private Function IsdpdpHalfSpacingBetweenFracturesValid() As Boolean
            Return (Not Double.IsNaN(_dpdpHalfSpacingBetweenFractures)) AndAlso (_dpdpHalfSpacingBetweenFractures > 0.0)
        End Function
        ''' <summary>
        ''' Porosity must lie in [0, 1] inclusive. For example, 1.2 is replaced by 0.5, while 0 and
        ''' 1 are kept.
        ''' </summary>
        Public Property dpdpFracturePorosity() As Double
            Get
                Return _dpdpFracturePorosity
            End Get
            Set(ByVal Value As Double)
                _dpdpFracturePorosity = Value
                If Not IsdpdpFracturePorosityValid() Then
                    _dpdpFracturePorosity = DefaultDpdpFracturePorosity
                End If
            End Set
        End Property
        Private Function IsdpdpFracturePorosityValid() As Boolean
            Return (Not Double.IsNaN(_dpdpFracturePorosity)) AndAlso (_dpdpFracturePorosity >= 0.0 AndAlso _dpdpFracturePorosity <= 1.0)
        End Function
        ''' <summary>
        ''' Must be positive, so zero or a negative density becomes 2650.0.
        ''' </summary>
        Public Property dpdpFractureDensity() As Double
            Get
                Return _dpdpFractureDensity
            End Get
            Set(ByVal Value As Double)
                _dpdpFractureDensity = Value
                If Not IsdpdpFractureDensityValid() Then
                    _dpdpFractureDensity = DefaultDpdpFractureDensity
                End If
            End Set
        End Property
        Private Function IsdpdpFractureDensityValid() As Boolean
            Return (Not Double.IsNaN(_dpdpFractureDensity)) AndAlso (_dpdpFractureDensity > 0.0)
        End Function
        ''' <summary>
        ''' Zero is accepted here. Only NaN and negatives fall back to 0.1.
        ''' </summary>
        Public Property dpdpFractureHyco() As Double
            Get
                Return _dpdpFractureHyco
            End Get
            Set(ByVal Value As Double)
                _dpdpFractureHyco = Value
                If Not IsdpdpFractureHycoValid() Then
                    _dpdpFractureHyco = DefaultDpdpFractureHyco
                End If
            End Set
        End Property
        Private Function IsdpdpFractureHycoValid() As Boolean
            Return (Not Double.IsNaN(_dpdpFractureHyco)) AndAlso (_dpdpFractureHyco >= 0.0)
        End Function

        ''' <summary>
        ''' Zero is accepted. NaN and negatives fall back to 1E-12.
        ''' </summary>
        Public Property dpdpFracturePerm() As Double
            Get
                Return _dpdpFracturePerm
            End Get
            Set(ByVal Value As Double)
                _dpdpFracturePerm = Value
                If Not IsdpdpFracturePermValid() Then
                    _dpdpFracturePerm = DefaultDpdpFracturePerm
                End If
            End Set
        End Property
        Private Function IsdpdpFracturePermValid() As Boolean
            Return (Not Double.IsNaN(_dpdpFracturePerm)) AndAlso (_dpdpFracturePerm >= 0.0)
        End Function
        ''' <summary>
        ''' A rejected value is replaced by the literal 1.0, which equals
        ''' DefaultDpdpFractureKyRatio.
        ''' </summary>
        Public Property dpdpFractureKyRatio() As Double
            Get
                Return _dpdpFractureKyRatio
            End Get
            Set(ByVal Value As Double)
                _dpdpFractureKyRatio = Value
                If Not IsdpdpFractureKyRatioValid() Then
                    _dpdpFractureKyRatio = 1.0
                End If
            End Set
        End Property
        Private Function IsdpdpFractureKyRatioValid() As Boolean
            Return (Not Double.IsNaN(_dpdpFractureKyRatio)) AndAlso (_dpdpFractureKyRatio >= 0.0)
        End Function
        ''' <summary>
        ''' Zero is accepted. NaN and negatives fall back to 1.0.
        ''' </summary>
        Public Property dpdpFractureKzRatio() As Double
            Get
                Return _dpdpFractureKzRatio
            End Get
            Set(ByVal Value As Double)
                _dpdpFractureKzRatio = Value
                If Not IsdpdpFractureKzRatioValid() Then
                    _dpdpFractureKzRatio = DefaultDpdpFractureKzRatio
                End If
            End Set
        End Property
        Private Function IsdpdpFractureKzRatioValid() As Boolean
            Return (Not Double.IsNaN(_dpdpFractureKzRatio)) AndAlso (_dpdpFractureKzRatio >= 0.0)
        End Function
        ''' <summary>
        ''' The setter enforces a positive value, but the getter returns the field as is, so an
        ''' instance whose setter never ran reads 0.0.
        ''' </summary>
        Public Property dualVolumeFractionForFractures() As Double
            Get
                Return _dualVolumeFractionForFractures
            End Get
            Set(ByVal value As Double)
                _dualVolumeFractionForFractures = value
                If Not IsdualVolumeFractionForFracturesValid() Then
                    _dualVolumeFractionForFractures = DefaultDualVolumeFractionForFractures
                End If
            End Set
        End Property
        Private Function IsdualVolumeFractionForFracturesValid() As Boolean
            Return (Not Double.IsNaN(_dualVolumeFractionForFractures)) AndAlso (_dualVolumeFractionForFractures > 0.0)
        End Function
        ''' <summary>
        ''' The same positive-only check, with a fallback of 0.5. There is no upper bound.
        ''' </summary>
        Public Property dualVolumeFractionForFirstMatrix() As Double
            Get
                Return _dualVolumeFractionForFirstMatrix
            End Get
            Set(ByVal value As Double)
                _dualVolumeFractionForFirstMatrix = value
                If Not IsdualVolumeFractionForFirstMatrixValid() Then
                    _dualVolumeFractionForFirstMatrix = DefaultDualVolumeFractionForFirstMatrix
                End If
            End Set
        End Property
        Private Function IsdualVolumeFractionForFirstMatrixValid() As Boolean
            Return (Not Double.IsNaN(_dualVolumeFractionForFirstMatrix)) AndAlso (_dualVolumeFractionForFirstMatrix > 0.0)
        End Function
        ''' <summary>
        ''' The same positive-only check, with a fallback of 5.0.
        ''' </summary>
        Public Property dualLengthScaleForMatrix() As Double
            Get
                Return _dualLengthScaleForMatrix
            End Get
            Set(ByVal Value As Double)
                _dualLengthScaleForMatrix = Value
                If Not IsdualLengthScaleForMatrixValid() Then
                    _dualLengthScaleForMatrix = DefaultDualLengthScaleForMatrix
                End If
            End Set
        End Property
        Private Function IsdualLengthScaleForMatrixValid() As Boolean
            Return (Not Double.IsNaN(_dualLengthScaleForMatrix)) AndAlso (_dualLengthScaleForMatrix > 0.0)
        End Function

        Public Property AdvanceOption() As Boolean
            Get
                Return _AdvanceOption
            End Get
            Set(value As Boolean)
                _AdvanceOption = value

            End Set
        End Property
        Public Property AdvancedOption_HC() As Boolean
            Get
                Return _AdvancedOption_HC
            End Get
            Set(value As Boolean)
                _AdvancedOption_HC = value

            End Set
        End Property

        ''' <summary>
        ''' Valid only within [0, 1] inclusive. For example, assigning 1.5 stores 0.6, and an unset
        ''' (NaN) field reads 0.6.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property EvapFactorA As Double
            Get
                If (Not IsFactorAValid()) Then

                    Return DefaultFactorA

                End If
                Return _factorA
            End Get
            Set(ByVal Value As Double)
                _factorA = Value
                If Not IsFactorAValid() Then
                    _factorA = DefaultFactorA
                End If
            End Set
        End Property
        ''' <summary>
        ''' Raw value for the "factorA" element. Out-of-range values from a file stay in the field
        ''' until read through EvapFactorA.
        ''' </summary>
        <Xml.Serialization.XmlElement("factorA")>
        Public Property factorAFromSVM() As Double
            Get
                Return _factorA
            End Get
            Set(ByVal Value As Double)
                _factorA = Value
            End Set
        End Property
        Private Function IsFactorAValid() As Boolean
            Return Not Double.IsNaN(_factorA) AndAlso _factorA >= 0 AndAlso _factorA <= 1
        End Function

        ''' <summary>
        ''' Both SSAF properties expose the same field. This one is excluded from XML so that only
        ''' SSAFFromSVM writes the "SSAF" element.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property SSAF As Double
            Get
                Return _SSAF
            End Get
            Set(ByVal Value As Double)
                _SSAF = Value
            End Set
        End Property
        <Xml.Serialization.XmlElement("SSAF")>
        Public Property SSAFFromSVM() As Double
            Get
                Return _SSAF
            End Get
            Set(ByVal Value As Double)
                _SSAF = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns (reference viscosity / viscosity at temperature) × (density at temperature /
        ''' reference density). Density is PW × (1 − expansion coefficient × (T − temperature at
        ''' maximum density)). For example, if the viscosity at T is half the reference and the
        ''' density term gives 0.99 × PW, the factor is 2 × 0.99 = 1.98. When ApplyViscousFlow is
        ''' off, the factor is exactly 1.0.
        ''' </summary>
        Public Function GetKsatViscousRecuctionFactor(svDataSource As SYMENIAFrontEndModelSource, temperature As Double) As Double
            If svDataSource.GlobalModelSettings.FluxModelSettings.ApplyViscousFlow Then
                Dim muinit As Double = svDataSource.GlobalModelSettings.FluxModelSettings.FluidMaterialProperties.ViscosityProperties.WaterNormalViscosity.Value 'muw_20
                Dim nomdensity As Double = svDataSource.GlobalModelSettings.ModelSettings.PW 'nomdensity_w20
                Dim muNew As Double = svDataSource.GlobalModelSettings.FluxModelSettings.FluidMaterialProperties.ViscosityProperties.CalcViscosityWithTemperature(svDataSource, temperature)
                'muw(Temp)
                Dim densityNew As Double = svDataSource.GlobalModelSettings.ModelSettings.PW * (1.0 - svDataSource.GlobalModelSettings.FluxModelSettings.ThermalExpansionCoefficient.Value * (temperature - svDataSource.GlobalModelSettings.FluxModelSettings.TemperatureAtMaxDensity.Value))
                'density_w(Temp)
                Return muinit / muNew * densityNew / nomdensity
            Else
                Return 1.0
            End If
        End Function
        ''' <summary>
        ''' Multiplies the metric per-second result by a factor obtained by converting a velocity of
        ''' 1 from unit system 1 per second into the model's unit system and time unit.
        ''' </summary>
        Public Function CalcWaterKsatWithIntrinsicPerm(svDataSource As SYMENIAFrontEndModelSource) As Double
            Dim convrtionFactor As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity", 1, CInt(svDataSource.GlobalModelSettings.UnitType), "s", svDataSource.GlobalModelSettings.UnitS.time, 1, "", "")
            Dim ksat1 As Double = CalcMetricWaterKsatWithIntrinsicPerm(svDataSource)
            Return convrtionFactor * ksat1
        End Function
        Public Function CalcMetricWaterKsatWithIntrinsicPerm(svDataSource As SYMENIAFrontEndModelSource) As Double
            ' Checked before any unit work, so a missing permeability surfaces as an
            ' SVMaterialException carrying a translation key.
            If IntrinsicPerm Is Nothing Then
                Throw New SVMaterialException("TR_Theintrinsicpermeabilityhasnotbeenprovidedforamaterial", True, Nothing, Nothing, Nothing, Nothing)
            End If

            'cm^2
            Dim intrinsic_Perm As Double = IntrinsicPerm.Value

            'm/s^2
            Dim gravity As Double = GeneralDEF.UNITS.GetDEFGravity(GeneralDEF.UNIT_TYPE.METRIC)
            'kg/sq.m
            Dim water_Density As Double = svDataSource.GlobalModelSettings.ModelSettings.PW
            'Stoke=cm2/s or P=1g/(cm.s)
            Dim water_Viscosity As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "viscosity", CInt(svDataSource.GlobalModelSettings.UnitType), 1, svDataSource.GlobalModelSettings.UnitS.time, "s", svDataSource.GlobalModelSettings.FluxModelSettings.FluidMaterialProperties.ViscosityProperties.WaterNormalViscosity.Value, "", "") 'P
            ' In imperial models the stored permeability and density are converted with
            ' ConvertUnits, while the viscosity was already converted above. This keeps all four
            ' factors in one system before they are combined.
            If (svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL) Then
                intrinsic_Perm = GeneralDEF.UNITS.ConvertUnits("area", True, IntrinsicPerm.Value)

                water_Density = GeneralDEF.UNITS.ConvertUnits("density", True, svDataSource.GlobalModelSettings.ModelSettings.PW) 'kg/sq.m

            End If
            'm/s
            Return intrinsic_Perm * water_Density * gravity / water_Viscosity
        End Function

        ''' <summary>
        ''' Called after a soil's material type has changed, and works from the new type read
        ''' through MaterialType. SATURATED and CONSOLIDATION clear the SWCC and permeability
        ''' methods. Assigning None goes through setters whose defaults are also None, so the
        ''' methods do end up None. UNSATURATED and UNSAT_CONSOLIDATION keep their methods.
        ''' </summary>
        Public Shared Sub ChangeDataType(theOldMaterialType As SEEP_MATERIAL_TYPE, ByRef aMaterial As OneSoil)
            Dim removedFields As ArrayList = New ArrayList
            Select Case aMaterial.SoilSettings_SVFlux.MaterialType
                Case SEEP_MATERIAL_TYPE.SATURATED
                    If aMaterial.SoilSettings_SVFlux.swccMethod <> SWCC.SWCC_METHOD.None Then
                        aMaterial.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.None
                    End If

                    If (aMaterial.SoilSettings_SVFlux.permMethod <> Permeability.PERM_METHOD.None) Then
                        aMaterial.SoilSettings_SVFlux.permMethod = Permeability.PERM_METHOD.None
                    End If

                Case SEEP_MATERIAL_TYPE.UNSATURATED

                Case SEEP_MATERIAL_TYPE.CONSOLIDATION

                    If (aMaterial.SoilSettings_SVFlux.swccMethod <> SWCC.SWCC_METHOD.None) Then
                        aMaterial.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.None
                    End If

                    If (aMaterial.SoilSettings_SVFlux.permMethod <> Permeability.PERM_METHOD.None) Then
                        aMaterial.SoilSettings_SVFlux.permMethod = Permeability.PERM_METHOD.None
                    End If

                Case SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION

            End Select

            ' For every type except SATURATED, grid, table and transfer-file sources for saturated
            ' conductivity and water content revert to Constant. Their path and key fields are
            ' left untouched.
            If (aMaterial.SoilSettings_SVFlux.MaterialType <> SEEP_MATERIAL_TYPE.SATURATED) Then

                If (aMaterial.SoilSettings_SVFlux.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.GRID OrElse
                    aMaterial.SoilSettings_SVFlux.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.TABLE_FILE OrElse
                    aMaterial.SoilSettings_SVFlux.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.TRANSFER_FILE OrElse
                    aMaterial.SoilSettings_SVFlux.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TBL OrElse
                    aMaterial.SoilSettings_SVFlux.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TRN) Then
                    'Reset to default and no error to message when change material type
                    aMaterial.SoilSettings_SVFlux.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.Constant

                End If

                If (aMaterial.SoilSettings_SVFlux.SatVWCMethod = SatVWC.SEEP_SATURATED_VWC_METHOD.GRID OrElse
                    aMaterial.SoilSettings_SVFlux.SatVWCMethod = SatVWC.SEEP_SATURATED_VWC_METHOD.TABLE_FILE OrElse
                    aMaterial.SoilSettings_SVFlux.SatVWCMethod = SatVWC.SEEP_SATURATED_VWC_METHOD.TRANSFER_FILE OrElse
                    aMaterial.SoilSettings_SVFlux.SatVWCMethod = SatVWC.SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TBL OrElse
                    aMaterial.SoilSettings_SVFlux.SatVWCMethod = SatVWC.SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TRN) Then
                    'Reset to default and no error to message when change material type
                    aMaterial.SoilSettings_SVFlux.SatVWCMethod = SatVWC.SEEP_SATURATED_VWC_METHOD.Constant

                End If

            End If

            If (removedFields.Count > 0) Then
                Dim msg As String
                msg = "The following parameters require entry before the new material type will be valid:"
                For i As Integer = 0 To removedFields.Count - 1
                    msg = msg & Environment.NewLine & " - " & removedFields(i)

                Next
                MessageBox.Show(GlobalSettings.Language.Translate(msg, Nothing, Nothing, Nothing, Nothing, Nothing),
                        GlobalSettings.Language.Translate("ChangeMaterialType", Nothing, Nothing, Nothing, Nothing, Nothing),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information)
            End If
        End Sub

        ''' <summary>
        ''' Returns translation keys, not display text. Any option other than EQUATION or DATA gives
        ''' an empty string.
        ''' </summary>
        Public Shared Function Get_WriteOptionTitle(theWriteOption As WRITEOPTION) As String
            Select Case theWriteOption
                Case WRITEOPTION.EQUATION
                    Return "TR_Equation"
                Case WRITEOPTION.DATA
                    Return "TR_DataPoints"

                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Keeps the order of the input list, pairing each option with its title key.
        ''' </summary>
        Public Function GetWriteOptions(ByVal lstWriteOptions As List(Of WRITEOPTION)) As SVOptions(Of WRITEOPTION)
            Dim anSVOptions As New SVOptions(Of WRITEOPTION)
            For i As Integer = 0 To lstWriteOptions.Count - 1
                anSVOptions.Add(lstWriteOptions(i), Get_WriteOptionTitle(lstWriteOptions(i)))
            Next
            Return anSVOptions
        End Function
        ''' <summary>
        ''' Builds the SWCC option list for the solver and wraps it with titles.
        ''' </summary>
        Public Function GetOptionsToWriteSWCCEquation(theSolver As GlobalSettings.SOLVER) As SVOptions(Of WRITEOPTION)
            Dim listWriteOptions As List(Of WRITEOPTION) = GetWriteOptionsSWCCEquation(theSolver)
            Return GetWriteOptions(listWriteOptions)
        End Function
        ''' <summary>
        ''' FE always offers the equation, and offers data points only for a Constant or Intrinsic
        ''' saturated conductivity. GP offers the equation only for a Peltatra and Xing SWCC, and
        ''' always offers data. FEHM offers data only. Any other solver gets an empty list.
        ''' </summary>
        Public Function GetWriteOptionsSWCCEquation(theSolver As GlobalSettings.SOLVER) As List(Of WRITEOPTION)
            Dim listWriteOptions As New List(Of WRITEOPTION)
            If theSolver = GlobalSettings.SOLVER.FlexPDE Then
                listWriteOptions.Add(WRITEOPTION.EQUATION)
                If Me.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.Constant OrElse Me.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.Intrinsic Then
                    listWriteOptions.Add(WRITEOPTION.DATA)
                End If
            ElseIf theSolver = GlobalSettings.SOLVER.GP Then
                If Me.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing Then
                    listWriteOptions.Add(WRITEOPTION.EQUATION)
                End If

                listWriteOptions.Add(WRITEOPTION.DATA)
            ElseIf theSolver = GlobalSettings.SOLVER.FEHM Then

                listWriteOptions.Add(WRITEOPTION.DATA)

            End If
            Return listWriteOptions
        End Function
        ''' <summary>
        ''' Builds the unsaturated conductivity option list for the solver and wraps it with titles.
        ''' </summary>
        Public Function GetOptionsToWriteKUNSATEquation(theSolver As GlobalSettings.SOLVER) As SVOptions(Of WRITEOPTION)
            Dim listWriteOptions As List(Of WRITEOPTION) = GetWriteOptionsKUNSATEquation(theSolver)
            Return GetWriteOptions(listWriteOptions)
        End Function
        ''' <summary>
        ''' FE offers the equation unless the permeability method is Peltatra and Xing. All three FE
        ''' branches add DATA, so FE always offers data points. GP and FEHM offer data only, and
        ''' other solvers get an empty list.
        ''' </summary>
        Public Function GetWriteOptionsKUNSATEquation(theSolver As GlobalSettings.SOLVER) As List(Of WRITEOPTION)
            Dim listWriteOptions As New List(Of WRITEOPTION)
            If theSolver = GlobalSettings.SOLVER.FlexPDE Then
                ' permMethod falls back to None when unset, so an unset method still offers
                ' EQUATION.
                If permMethod <> Permeability.PERM_METHOD.PeltatraAndXing Then
                    listWriteOptions.Add(WRITEOPTION.EQUATION)
                End If

                If Me.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.Constant OrElse Me.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.Intrinsic Then
                    listWriteOptions.Add(WRITEOPTION.DATA)
                ElseIf Me.SatConductivityMethod = Permeability.SEEP_SATURATED_K_METHOD.Expression AndAlso permMethod = Permeability.PERM_METHOD.PeltatraAndXing Then
                    listWriteOptions.Add(WRITEOPTION.DATA)
                Else 'TBLFILE, Absolute_Tbl, GRID, Transfer_file
                    listWriteOptions.Add(WRITEOPTION.DATA)
                End If
            ElseIf theSolver = GlobalSettings.SOLVER.GP Then

                listWriteOptions.Add(WRITEOPTION.DATA)

            ElseIf theSolver = GlobalSettings.SOLVER.FEHM Then

                listWriteOptions.Add(WRITEOPTION.DATA)

            End If
            Return listWriteOptions
        End Function
        ''' <summary>
        ''' Builds the saturated conductivity option list for the solver and wraps it with titles.
        ''' </summary>
        Public Function GetOptionsToWriteKSATEquation(theSolver As GlobalSettings.SOLVER) As SVOptions(Of WRITEOPTION)
            Dim listWriteOptions As List(Of WRITEOPTION) = GetWriteOptionsKSATEquation(theSolver)
            Return GetWriteOptions(listWriteOptions)
        End Function
        ''' <summary>
        ''' FlexPDE gets EQUATION followed by DATA. Every other solver, including unlisted ones,
        ''' gets DATA alone. This differs from the other two lists, which are empty for unlisted
        ''' solvers.
        ''' </summary>
        Public Function GetWriteOptionsKSATEquation(theSolver As GlobalSettings.SOLVER) As List(Of WRITEOPTION)
            Dim listWriteOptions As New List(Of WRITEOPTION)
            If theSolver = GlobalSettings.SOLVER.FlexPDE Then
                listWriteOptions.Add(WRITEOPTION.EQUATION)
            End If
            listWriteOptions.Add(WRITEOPTION.DATA)
            Return listWriteOptions
        End Function
        ''' <summary>
        ''' Double dispatch: visitor.Visit(Me) resolves to the visitor's overload for this class.
        ''' </summary>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
End Namespace
