' Holds the record for one soil material: its identity, fill colour and texture, and one settings
' object per analysis module and per seepage permeability or water-retention function, each
' exposed as a property over a private backing field. Most properties are plain pass-throughs, and
' attributes control the XML shape. Colours are written through string proxy properties, and the
' index is written as an ID attribute. Validate_TimeUnitDifference rewrites every stored saturated
' hydraulic conductivity when the time unit changes. VWCSuction derives a volumetric water content
' from the fitted FX retention curve. Callers check IsValidID before reading SoilIndex, because
' that getter throws on the -1 sentinel.
Imports System.Xml.Serialization
Imports System.Math

Namespace SVSFEModels.Materials
Partial Public Class OneSoil
    Implements ICloneable, AcceptsVisitors

    ''' <summary>
    ''' Converts every stored saturated hydraulic conductivity in place from the old time and length
    ''' units to the new ones. The whole body is gated on the time unit, so a change of length unit
    ''' alone, with the same time unit, converts nothing here. The values are overwritten rather
    ''' than copied. Calling this twice for one unit change converts them twice, so callers must
    ''' invoke it exactly once per change.
    ''' </summary>
    Public Sub Validate_TimeUnitDifference(OriginalTimeUnit As String, NewTimeUnit As String, OriginalLength As String, NewLength As String, UnitType As GeneralDEF.UNIT_TYPE)
        If OriginalTimeUnit <> NewTimeUnit Then
            Dim HydraulicConductivity As Double
            ' With no SeepSaturatedK object, the estimate block is skipped and only the SVFlux
            ' user value below can be converted.
            If IsNothing(SeepSaturatedK) = False Then
                ' Each estimate is a nullable value. The HasValue guard leaves unset estimates as
                ' Nothing instead of turning them into a converted zero.
                If SeepSaturatedK.Inverse_ksat.HasValue Then
                    ' "hc" selects the hydraulic-conductivity quantity. UnitType is passed as both
                    ' source and target system, so only the time and length strings drive the
                    ' conversion. Both length strings are passed, so a length change made together
                    ' with the time change is applied in the same call.
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Inverse_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Inverse_ksat = HydraulicConductivity
                End If

                ' Every block reads and writes only its own field and reuses the scratch variable,
                ' so the order of these blocks does not affect the results.
                If SeepSaturatedK.Beyer_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Beyer_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Beyer_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Hazens_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Hazens_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Hazens_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Kozeny_Carman_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Kozeny_Carman_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Kozeny_Carman_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Kozeny_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Kozeny_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Kozeny_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Kruger_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Kruger_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Kruger_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Terzaghi_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Terzaghi_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Terzaghi_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.USBR_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.USBR_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.USBR_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Zamarin_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Zamarin_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Zamarin_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.FairHatch_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.FairHatch_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.FairHatch_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.k_NAVFAC.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.k_NAVFAC.Value, OriginalLength, NewLength)
                    SeepSaturatedK.k_NAVFAC = HydraulicConductivity
                End If

                If SeepSaturatedK.k_Chapuis.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.k_Chapuis.Value, OriginalLength, NewLength)
                    SeepSaturatedK.k_Chapuis = HydraulicConductivity
                End If

                If SeepSaturatedK.Rawls_1983_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Rawls_1983_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Rawls_1983_ksat = HydraulicConductivity
                End If

                If SeepSaturatedK.Rawls_1993_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Rawls_1993_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Rawls_1993_ksat = HydraulicConductivity
                End If

                ' Last of the estimate fields. Any estimate field on SeepSaturatedK without its
                ' own block here keeps its old units after a time-unit change.
                If SeepSaturatedK.Slichter_ksat.HasValue Then
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SeepSaturatedK.Slichter_ksat.Value, OriginalLength, NewLength)
                    SeepSaturatedK.Slichter_ksat = HydraulicConductivity
                End If
            End If

            'Update other places where there is ksat
            If IsNothing(SoilSettings_SVFlux) = False Then
                ' ksatUser is a plain number rather than a nullable, so the sign test does the job
                ' that HasValue does above. Negative entries are left unconverted as well.
                If SoilSettings_SVFlux.ksatUser > 0 Then 'Skip zero hydraulic conductivity inputs
                    HydraulicConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", UnitType, UnitType, OriginalTimeUnit, NewTimeUnit, SoilSettings_SVFlux.ksatUser, OriginalLength, NewLength)
                    SoilSettings_SVFlux.ksatUser = HydraulicConductivity
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Safe probe for the -1 "unassigned" sentinel, so callers can avoid the exception thrown by
    ''' the SoilIndex getter. For example, 0 gives True and -1 gives False. Any other negative
    ''' value, such as -5, also counts as valid by this test.
    ''' </summary>
    Public Function IsValidID() As Boolean
        Dim Valid As Boolean = False

        If _SoilIndex <> -1 Then
            Valid = True
        End If

        Return Valid
    End Function

    ''' <summary>
    ''' Written as the XML attribute "ID" on the soil element. XmlSerializer reads this getter when
    ''' writing, so serialising a soil whose index is still -1 raises the exception below.
    ''' </summary>
    <XmlAttribute("ID")>
    Public Property SoilIndex As Integer
        Get
            ' -1 is the only rejected value, and it raises a plain Exception rather than returning
            ' a default.
            If _SoilIndex = -1 Then
                Throw New Exception("Invalid soil index ID!")
            Else
                Return _SoilIndex
            End If

        End Get
        Set(ByVal value As Integer)
            ' The setter accepts any value, including -1, so a soil can be put back into the
            ' unassigned state.
            _SoilIndex = value
        End Set
    End Property

    Public Property SoilName As String
        Get
            Return _SoilName
        End Get
        Set(ByVal value As String)
            _SoilName = value
        End Set
    End Property

    ''' <summary>
    ''' Selects the colour source for ColorUsedForFill. The CUSTOM_COLOR and PALETTE_COLOR values
    ''' point at the two stored colours below, and every other value points at a named colour.
    ''' </summary>
    Public Property FillColorName As SOIL_COLOR
        Get
            Return _fillColorName
        End Get
        Set(ByVal value As SOIL_COLOR)
            _fillColorName = value
        End Set
    End Property

    ''' <summary>
    ''' System.Drawing.Color is not written usefully by XmlSerializer as-is, so this property is
    ''' skipped and CustomColorXml carries the value instead.
    ''' </summary>
    <XmlIgnore()>
    Public Property CustomColor As System.Drawing.Color
        Get
            Return _customColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _customColor = value
        End Set
    End Property

    ''' <summary>
    ''' String proxy for _customColor, stored under the element name FillColor rather than the
    ''' property name. Existing XML files use FillColor, so renaming the element stops them from
    ''' loading this colour.
    ''' </summary>
    <XmlElement("FillColor")>
    Public Property CustomColorXml As String
        Get
            ' Reads the same backing field as CustomColor, so any assignment made through
            ' CustomColor is what gets written.
            Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(_customColor)
        End Get
        Set(value As String)
            ' Writes the backing field directly, so a colour loaded from XML shows up through
            ' CustomColor and ColorUsedForFill.
            _customColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Stored independently of PaletteColor. Nothing in this class keeps the index and the colour
    ''' in step, so code that changes one must update the other itself.
    ''' </summary>
    Public Property PaletteIndex As Integer
        Get
            Return _paletteIndex
        End Get
        Set(value As Integer)
            _paletteIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Skipped by the serializer for the same reason as CustomColor. PaletteColorXml below carries
    ''' it.
    ''' </summary>
    <XmlIgnore()>
    Public Property PaletteColor As System.Drawing.Color
        Get
            Return _paletteColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            _paletteColor = value
        End Set
    End Property

    ''' <summary>
    ''' String proxy for _paletteColor, using the same serialize and deserialize helpers as the
    ''' custom colour.
    ''' </summary>
    <XmlElement("PaletteColor")>
    Public Property PaletteColorXml As String
        Get
            Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(_paletteColor)
        End Get
        Set(value As String)
            _paletteColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Derived on every read and never stored. PALETTE_COLOR and CUSTOM_COLOR pick the stored
    ''' colours; any other name is looked up in SYMENIASoilColors. So _paletteColor and _customColor
    ''' only show when their matching name is chosen.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property ColorUsedForFill As System.Drawing.Color
        Get
            Dim TempColor As System.Drawing.Color
            If _fillColorName = SOIL_COLOR.PALETTE_COLOR Then
                TempColor = _paletteColor
            ElseIf _fillColorName = SOIL_COLOR.CUSTOM_COLOR Then
                TempColor = _customColor
            Else
                TempColor = SYMENIASoilColors.ColorFromName(_fillColorName)
            End If
            Return TempColor
        End Get
    End Property

    ''' <summary>
    ''' Hatch or texture drawn inside the soil region, held independently of the fill colour.
    ''' </summary>
    Public Property FillTextureName As SYMENIA.SVSCAD.CADDEF.TEXTURE
        Get
            Return _fillTextureName
        End Get
        Set(value As SYMENIA.SVSCAD.CADDEF.TEXTURE)
            _fillTextureName = value
        End Set
    End Property
    ''' <summary>
    ''' Exposed under a different name from its backing field _soilModelTheory. The XML element
    ''' follows the property name, so renaming this property changes the stored XML.
    ''' </summary>
    Public Property SoilModelType As SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY
        Get
            Return _soilModelTheory
        End Get
        Set(value As SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY)
            _soilModelTheory = value
        End Set
    End Property
    ''' <summary>
    ''' Each SoilSettings_* property is a plain pass-through with no lazy creation, so a soil can
    ''' carry Nothing for any module it never set up. Callers must null-check before use. Only
    ''' SoilSettings_Seep_Consolidation below creates a default.
    ''' </summary>
    Public Property SoilSettings_General As SOIL_GENERAL
        Get
            Return _soilSettings_General
        End Get
        Set(value As SOIL_GENERAL)
            _soilSettings_General = value
        End Set
    End Property
    ''' <summary>
    ''' Validate_TimeUnitDifference reads and rewrites ksatUser on this object when the time unit
    ''' changes.
    ''' </summary>
    Public Property SoilSettings_SVFlux As SVFlux.SOIL_SVFLUX
        Get
            Return _soilSettings_SVFlux
        End Get
        Set(value As SVFlux.SOIL_SVFLUX)
            _soilSettings_SVFlux = value
        End Set
    End Property
    Public Property SoilSettings_SVSolid As SVSolid.SOIL_SVSOLID
        Get
            Return _soilSettings_SVSolid
        End Get
        Set(value As SVSolid.SOIL_SVSOLID)
            _soilSettings_SVSolid = value
        End Set
    End Property
    Public Property SoilSettings_SVHeat As SVHeat.SOIL_SVHEAT
        Get
            Return _soilSettings_SVHeat
        End Get
        Set(value As SVHeat.SOIL_SVHEAT)
            _soilSettings_SVHeat = value
        End Set
    End Property

    ''' <summary>
    ''' The property name differs from its backing field (_soilSettings_SVAirFlow). Serialisation
    ''' uses the property name.
    ''' </summary>
    Public Property SoilSettings_AIRFLOW As SVAirFlow.SOIL_AIRFLOW
        Get
            Return _soilSettings_SVAirFlow
        End Get
        Set(value As SVAirFlow.SOIL_AIRFLOW)
            _soilSettings_SVAirFlow = value
        End Set
    End Property


    ''' <summary>
    ''' Backed by _soilSettings_SVChem. The XML element is named after the property, not the field.
    ''' </summary>
    Public Property SoilSettings_CHEMFLUX As SVChem.SOIL_CHEMFLUX
        Get
            Return _soilSettings_SVChem
        End Get
        Set(value As SVChem.SOIL_CHEMFLUX)
            _soilSettings_SVChem = value
        End Set
    End Property

    ''' <summary>
    ''' A second chemistry settings object, held alongside SoilSettings_CHEMFLUX. Each has its own
    ''' backing field and neither is derived from the other.
    ''' </summary>
    Public Property SoilSettings_SVChemFehm As SVChem.SOIL_SVCHEM_FEHM
        Get
            Return _soilSettings_SVChemFehm
        End Get
        Set(value As SVChem.SOIL_SVCHEM_FEHM)
            _soilSettings_SVChemFehm = value
        End Set
    End Property

    Public Property SoilSettings_SVSeismic As SVSeismic.SOIL_SVSEISMIC
        Get
            Return _soilSettings_SVSeismic
        End Get
        Set(value As SVSeismic.SOIL_SVSEISMIC)
            _soilSettings_SVSeismic = value
        End Set
    End Property

    Public Property SoilSettings_TalteTro As TalteTro.SOIL_TALTETRO
        Get
            Return _soilSettings_TalteTro
        End Get
        Set(value As TalteTro.SOIL_TALTETRO)
            _soilSettings_TalteTro = value
        End Set
    End Property

    ''' <summary>
    ''' Held beside SoilSettings_SVSeismic as an independent object of a different SVSeismic type.
    ''' </summary>
    Public Property SoilSettings_SE_LE As SVSeismic.SOIL_SE_LE
        Get
            Return _soilSettings_SE_LE
        End Get
        Set(value As SVSeismic.SOIL_SE_LE)
            _soilSettings_SE_LE = value
        End Set
    End Property
    ''' <summary>
    ''' The SD_* group holds one settings object per solid-deformation option. Nothing in this class
    ''' picks among them or clears the unused ones, so all of them are stored whatever SoilModelType
    ''' says.
    ''' </summary>
    Public Property SoilSettings_SD_ALE As SVSolid.SOIL_SD_ALE
        Get
            Return _soilSettings_SD_ALE
        End Get
        Set(value As SVSolid.SOIL_SD_ALE)
            _soilSettings_SD_ALE = value
        End Set
    End Property

    Public Property SoilSettings_SD_H As SVSolid.SOIL_SD_H
        Get
            Return _soilSettings_SD_H
        End Get
        Set(value As SVSolid.SOIL_SD_H)
            _soilSettings_SD_H = value
        End Set
    End Property


    Public Property SoilSettings_SD_LE As SVSolid.SOIL_SD_LE
        Get
            Return _soilSettings_SD_LE
        End Get
        Set(value As SVSolid.SOIL_SD_LE)
            _soilSettings_SD_LE = value
        End Set
    End Property

    Public Property SoilSettings_SD_NE As SVSolid.SOIL_SD_NE
        Get
            Return _soilSettings_SD_NE
        End Get
        Set(value As SVSolid.SOIL_SD_NE)
            _soilSettings_SD_NE = value
        End Set
    End Property

    ''' <summary>
    ''' The property says Function but its type is SOIL_SD_Power_Equation. Both names must stay as
    ''' they are for existing XML and callers.
    ''' </summary>
    Public Property SoilSettings_SD_Power_Function As SVSolid.SOIL_SD_Power_Equation
        Get
            Return _soilSettings_SD_power
        End Get
        Set(value As SVSolid.SOIL_SD_Power_Equation)
            _soilSettings_SD_power = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _soilSettings_SD_NE_log, not by a field named after this property, so edits to the
    ''' SD_NE property above do not touch it.
    ''' </summary>
    Public Property SoilSettings_SD_Logarithmic_Function As SVSolid.SOIL_SD_Logarithmic_Function
        Get
            Return _soilSettings_SD_NE_log
        End Get
        Set(value As SVSolid.SOIL_SD_Logarithmic_Function)
            _soilSettings_SD_NE_log = value
        End Set
    End Property


    Public Property SoilSettings_SD_VM As SVSolid.SOIL_SD_VM
        Get
            Return _soilSettings_SD_VM
        End Get
        Set(value As SVSolid.SOIL_SD_VM)
            _soilSettings_SD_VM = value
        End Set
    End Property

    Public Property SoilSettings_SD_MC As SVSolid.SOIL_SD_MC
        Get
            Return _soilSettings_SD_MC
        End Get
        Set(value As SVSolid.SOIL_SD_MC)
            _soilSettings_SD_MC = value
        End Set
    End Property
    Public Property SoilSettings_SD_DP As SVSolid.SOIL_SD_DP
        Get
            Return _soilSettings_SD_DP
        End Get
        Set(value As SVSolid.SOIL_SD_DP)
            _soilSettings_SD_DP = value
        End Set
    End Property

    Public Property SoilSettings_SD_CAM As SVSolid.SOIL_SD_CAM
        Get
            Return _soilSettings_SD_CAM
        End Get
        Set(value As SVSolid.SOIL_SD_CAM)
            _soilSettings_SD_CAM = value
        End Set
    End Property
    Public Property SoilSettings_SD_HB As SVSolid.SOIL_SD_HB
        Get
            Return _soilSettings_SD_HB
        End Get
        Set(value As SVSolid.SOIL_SD_HB)
            _soilSettings_SD_HB = value
        End Set
    End Property

    Public Property SoilSettings_SD_WB As SVSolid.SOIL_SD_WB
        Get
            Return _soilSettings_SD_WB
        End Get
        Set(value As SVSolid.SOIL_SD_WB)
            _soilSettings_SD_WB = value
        End Set
    End Property

    Public Property SoilSettings_SD_EPF As SVSolid.SOIL_SD_EPF
        Get
            Return _soilSettings_SD_EPF
        End Get
        Set(value As SVSolid.SOIL_SD_EPF)
            _soilSettings_SD_EPF = value
        End Set
    End Property

    Public Property SoilSettings_SD_NEG As SVSolid.SOIL_SD_NEG
        Get
            Return _soilSettings_SD_NEG
        End Get
        Set(value As SVSolid.SOIL_SD_NEG)
            _soilSettings_SD_NEG = value
        End Set
    End Property

    Public Property SoilSettings_SD_NEV As SVSolid.SOIL_SD_NEV
        Get
            Return _soilSettings_SD_NEV
        End Get
        Set(value As SVSolid.SOIL_SD_NEV)
            _soilSettings_SD_NEV = value
        End Set
    End Property

    Public Property SoilSettings_SD_SC As SVSolid.SOIL_SD_SC
        Get
            Return _soilSettings_SD_SC
        End Get
        Set(value As SVSolid.SOIL_SD_SC)
            _soilSettings_SD_SC = value
        End Set
    End Property
    Public Property SoilSettings_SD_FD As SVSolid.SOIL_SD_FD
        Get
            Return _soilSettings_SD_FD
        End Get
        Set(value As SVSolid.SOIL_SD_FD)
            _soilSettings_SD_FD = value
        End Set
    End Property

    ''' <summary>
    ''' The unsaturated, saturated and consolidation seepage settings are held as three separate
    ''' objects. Only the consolidation one is guaranteed non-Nothing.
    ''' </summary>
    Public Property SoilSettings_Seep_Unsaturated As SVFlux.SOIL_SEEP_UNSATURATED
        Get
            Return _soilsettings_SEEP_UNSATURATED
        End Get
        Set(value As SVFlux.SOIL_SEEP_UNSATURATED)
            _soilsettings_SEEP_UNSATURATED = value
        End Set
    End Property

    Public Property SoilSettings_Seep_Saturated As SVFlux.SOIL_SEEP_SATURATED
        Get
            Return _soilsettings_SEEP_SATURATED
        End Get
        Set(value As SVFlux.SOIL_SEEP_SATURATED)
            _soilsettings_SEEP_SATURATED = value
        End Set
    End Property

    ''' <summary>
    ''' Both accessors ensure callers never receive Nothing. The getter creates a default on first
    ''' read, for example after loading XML that lacked this element. Assigning Nothing acts as a
    ''' reset to a fresh default object.
    ''' </summary>
    Public Property SoilSettings_Seep_Consolidation As SVFlux.SOIL_SEEP_CONSOLIDATION
        Get
            If IsNothing(_soilsettings_SEEP_CONSOLIDATION) Then
                _soilsettings_SEEP_CONSOLIDATION = New SVFlux.SOIL_SEEP_CONSOLIDATION
            End If
            Return _soilsettings_SEEP_CONSOLIDATION
        End Get
        Set(value As SVFlux.SOIL_SEEP_CONSOLIDATION)
            _soilsettings_SEEP_CONSOLIDATION = value
            ' The null check comes after the assignment, so a non-Nothing value is kept as the
            ' caller passed it and Nothing is replaced.
            If IsNothing(_soilsettings_SEEP_CONSOLIDATION) Then
                _soilsettings_SEEP_CONSOLIDATION = New SVFlux.SOIL_SEEP_CONSOLIDATION
            End If
        End Set
    End Property

    ''' <summary>
    ''' Thawed-state permeability properties, stored independently of the saturated and unsaturated
    ''' seepage settings.
    ''' </summary>
    Public Property ThawedPermProp As SVFlux.ThawedPermProperties
        Get
            Return _thawedPermProp
        End Get
        Set(value As SVFlux.ThawedPermProperties)
            _thawedPermProp = value
        End Set
    End Property

    Public Property SoilData As Soil_Data
        Get
            Return _soilData
        End Get
        Set(value As Soil_Data)
            _soilData = value
        End Set
    End Property

    ''' <summary>
    ''' Probabilistic or statistical data for the soil, passed through with no validation.
    ''' </summary>
    Public Property ProbStatData As GeneralDEF.PROB_STAT_DATA
        Get
            Return _probStatData
        End Get
        Set(value As GeneralDEF.PROB_STAT_DATA)
            _probStatData = value
        End Set
    End Property

    ''' <summary>
    ''' The untyped ArrayList carries no element type of its own. XmlArrayItem declares each entry
    ''' as a STAGE_VARIABLES written as a StageVariable element inside StageVariables, so only that
    ''' type is declared for the entries.
    ''' </summary>
    <XmlArray("StageVariables"), XmlArrayItem("StageVariable", GetType(VariablesStageable.STAGE_VARIABLES))>
    Public Property StageVariableList As ArrayList
        Get
            Return _stageVariablesList
        End Get
        Set(value As ArrayList)
            _stageVariablesList = value
        End Set
    End Property

    ''' <summary>
    ''' The SeepPermeability* properties hold one parameter set per permeability function type. They
    ''' are independent and any of them may be Nothing. This class does not record which one is
    ''' active.
    ''' </summary>
    Public Property SeepPermeabilityBC As SVFlux.Permeability.SEEP_PERMEABILITY_BC
        Get
            Return _SeepPermeabilityBC
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_BC)
            _SeepPermeabilityBC = value
        End Set
    End Property


    Public Property SeepPermeabilityLeong As SVFlux.Permeability.SEEP_PERMEABILITY_LEONG
        Get
            Return _SeepPermeabilityLeong
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_LEONG)
            _SeepPermeabilityLeong = value
        End Set
    End Property

    Public Property SeepPermeabilityMcamp As SVFlux.Permeability.SEEP_PERMEABILITY_MCAMP
        Get
            Return _SeepPermeabilityMcamp
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_MCAMP)
            _SeepPermeabilityMcamp = value
        End Set
    End Property

    Public Property SeepPermeabilityCamp As SVFlux.Permeability.SEEP_PERMEABILITY_CAMP
        Get
            Return _SeepPermeabilityCamp
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_CAMP)
            _SeepPermeabilityCamp = value
        End Set
    End Property
    Public Property SeepPermeabilityVG As SVFlux.Permeability.SEEP_PERMEABILITY_VG
        Get
            Return _SeepPermeabilityVG
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_VG)
            _SeepPermeabilityVG = value
        End Set
    End Property

    Public Property SeepPermeabilityM As SVFlux.Permeability.SEEP_PERMEABILITY_M
        Get
            Return _SeepPermeabilityM
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_M)
            _SeepPermeabilityM = value
        End Set
    End Property

    Public Property SeepPermeabilityFX As SVFlux.Permeability.SEEP_PERMEABILITY_FX
        Get
            Return _SeepPermeabilityFX
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_FX)
            _SeepPermeabilityFX = value
        End Set
    End Property

    Public Property SeepPermeabilityG As SVFlux.Permeability.SEEP_PERMEABILITY_G
        Get
            Return _SeepPermeabilityG
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_G)
            _SeepPermeabilityG = value
        End Set
    End Property
    Public Property SeepPermeabilityVu As SVFlux.Permeability.SEEP_PERMEABILITY_VU
        Get
            Return _SeepPermeabilityVu
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_VU)
            _SeepPermeabilityVu = value
        End Set
    End Property

    Public Property SeepPermeabilityF2PM As SVFlux.Permeability.SEEP_PERMEABILITY_F2PMethod
        Get
            Return _SeepPermeabilityF2PM
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_F2PMethod)
            _SeepPermeabilityF2PM = value
        End Set
    End Property
    Public Property SeepPermeabilityKunze As SVFlux.Permeability.SEEP_PERMEABILITY_KUNZE
        Get
            Return _SeepPermeabilityKunze
        End Get
        Set(value As SVFlux.Permeability.SEEP_PERMEABILITY_KUNZE)
            _SeepPermeabilityKunze = value
        End Set
    End Property

    ''' <summary>
    ''' The SeepSoil* properties hold one parameter set per water-retention (SWCC) fit. As with the
    ''' permeability sets, several can coexist and none is created automatically.
    ''' </summary>
    Public Property SeepSoilBC As SVFlux.SWCC.SEEP_SOIL_BC
        Get
            Return _SeepSoilBC
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_BC)
            _SeepSoilBC = value
        End Set
    End Property

    Public Property SeepSoilConstantFEHM As SVFlux.SWCC.SEEP_SOIL_CONSTANT_FEHM
        Get
            Return _SeepSoilConstantFEHM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_CONSTANT_FEHM)
            _SeepSoilConstantFEHM = value
        End Set
    End Property

    Public Property SeepSoilCoreyFEHM As SVFlux.SWCC.SEEP_SOIL_COREY_FEHM
        Get
            Return _SeepSoilCoreyFEHM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_COREY_FEHM)
            _SeepSoilCoreyFEHM = value
        End Set
    End Property
    Public Property SeepSoilB As SVFlux.SWCC.SEEP_SOIL_B
        Get
            Return _SeepSoilB
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_B)
            _SeepSoilB = value
        End Set
    End Property

    ''' <summary>
    ''' VWCSuction reads hr, af, nf and mf from this object. While it is Nothing, that function
    ''' returns 0 for every suction.
    ''' </summary>
    Public Property SeepSoilFX As SVFlux.SWCC.SEEP_SOIL_FX
        Get
            Return _SeepSoilFX
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_FX)
            _SeepSoilFX = value
        End Set
    End Property

    Public Property SeepSoilFB As SVFlux.SWCC.SEEP_SOIL_FB
        Get
            Return _SeepSoilFB
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_FB)
            _SeepSoilFB = value
        End Set
    End Property

    Public Property SeepSoilG As SVFlux.SWCC.SEEP_SOIL_G
        Get
            Return _SeepSoilG
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_G)
            _SeepSoilG = value
        End Set
    End Property

    Public Property SeepSoilGF As SVFlux.SWCC.SEEP_SOIL_GF
        Get
            Return _SeepSoilGF
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_GF)
            _SeepSoilGF = value
        End Set
    End Property

    Public Property SeepSoilL As SVFlux.SWCC.SEEP_SOIL_LINEAR
        Get
            Return _SeepSoilL
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_LINEAR)
            _SeepSoilL = value
        End Set
    End Property

    Public Property SeepSoilLinFEHM As SVFlux.SWCC.SEEP_SOIL_LIN_FEHM
        Get
            Return _SeepSoilLinFEHM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_LIN_FEHM)
            _SeepSoilLinFEHM = value
        End Set
    End Property

    Public Property SeepSoilLinMinRlpFEHM As SVFlux.SWCC.SEEP_SOIL_LIN_MIN_RLP_FEHM
        Get
            Return _SeepSoilLinMinRlpFEHM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_LIN_MIN_RLP_FEHM)
            _SeepSoilLinMinRlpFEHM = value
        End Set
    End Property

    Public Property SeepSoilVG As SVFlux.SWCC.SEEP_SOIL_VG
        Get
            Return _SeepSoilVG
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_VG)
            _SeepSoilVG = value
        End Set
    End Property

    Public Property SeepSoilVGM As SVFlux.SWCC.SEEP_SOIL_VGM
        Get
            Return _SeepSoilVGM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_VGM)
            _SeepSoilVGM = value
        End Set
    End Property

    Public Property SeepSoilVGFEHM As SVFlux.SWCC.SEEP_SOIL_VG_FEHM
        Get
            Return _SeepSoilVGFEHM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_VG_FEHM)
            _SeepSoilVGFEHM = value
        End Set
    End Property

    Public Property SeepSoilVGBFEHM As SVFlux.SWCC.SEEP_SOIL_VGB_FEHM
        Get
            Return _SeepSoilVGBFEHM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_VGB_FEHM)
            _SeepSoilVGBFEHM = value
        End Set
    End Property

    Public Property SeepSoilF2PM As SVFlux.SWCC.SEEP_SOIL_F2PMethod
        Get
            Return _SeepSoilF2PM
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_F2PMethod)
            _SeepSoilF2PM = value
        End Set
    End Property
    Public Property SeepSoilVU As SVFlux.SWCC.SEEP_SOIL_VU
        Get
            Return _SeepSoilVU
        End Get
        Set(value As SVFlux.SWCC.SEEP_SOIL_VU)
            _SeepSoilVU = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to a shared cloning utility and casts the result back to OneSoil. CType throws
    ''' InvalidCastException if the utility returns an object of another type. How deep the copy
    ''' goes is decided by that utility, not here.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return CType(SYMENIA.SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OneSoil)
    End Function


    Public Sub clear()

    End Sub



    ''' <summary>
    ''' True only when a slope soil is attached, the program is EVNERA or running as the back end,
    ''' and MaterialStrengthIndex is Non_Strength. Every other case, including a missing aSlopeSoil,
    ''' returns False instead of throwing.
    ''' </summary>
    Public ReadOnly Property IsNonStrength As Boolean
        Get
            ' A missing slope soil returns False before any global setting or
            ' MaterialStrengthIndex is read.
            If IsNothing(aSlopeSoil) = False Then
                ' OrElse short-circuits, so IsBackEnd is read only when the software ID does not
                ' match.
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA OrElse GlobalSettings.IsBackEnd Then
                    If MaterialStrengthIndex = SYMENIA.SVSFEModels.EvneRa.Common.Constant.MATERIAL_STRENGTH_INDEX.Non_Strength Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get
    End Property


    'New additional soil properties
    Public Property aSlopeSoil As EvneRa.Common.Slope_Soil
        Get
            ' Plain field access. Setting this to Nothing makes IsNonStrength report False
            ' regardless of the strength index.
            Return _aSlopeSoil
        End Get
        Set(value As EvneRa.Common.Slope_Soil)
            _aSlopeSoil = value
        End Set
    End Property


    'Compute the volumetric water content in terms of suction from the Peltatra Fx curve fitting
    Public Function VWCSuction(Suction As Double, VWCS As Double) As Double
        ' The three locals start at 0, so without FX parameters, or on an early failure, the
        ' result is 0.
        Dim FX, S, N As Double
        ' A truncated literal rather than Math.E. At zero suction, ln(e) therefore comes out
        ' fractionally below 1, so S is very slightly off 1.
        Dim e As Double = 2.718281828
        Try

            If IsNothing(SeepSoilFX) = False Then 'from Peltatra Fx curve fitting
                ' The correction factor is 1 at zero suction and falls to 0 at suction 10^6.
                ' Example: hr = 100 and Suction = 100 give 1 - ln 2 / ln 10001 = 1 - 0.6931/9.2104
                ' ≈ 0.9247. Suction above 10^6 makes N negative, and the result follows it.
                N = 1 - (Log(1 + Suction / SeepSoilFX.hr) / Log(1 + 10 ^ 6 / SeepSoilFX.hr))
                ' Example: af = 10, nf = 2, mf = 1 and Suction = 100 give (100/10)^2 = 100, then
                ' ln(2.718 + 100) ≈ 4.632, so S ≈ 4.632. A negative Suction/af with a fractional
                ' nf yields NaN through the ^ operator rather than an exception.
                S = (Log(e + ((Suction / SeepSoilFX.af) ^ SeepSoilFX.nf))) ^ SeepSoilFX.mf
                ' Continuing the example with VWCS = 0.4: FX = 0.9247 × 0.4 / 4.632 ≈ 0.0799. At
                ' zero suction N and S are both about 1, so FX is about VWCS.
                FX = (N * VWCS) / S


            End If
        Catch ex As Exception
            ' Failures are shown in a modal dialog instead of being rethrown, so callers cannot
            ' tell a failed evaluation from a genuine result of 0.
            MessageBox.Show(ex.ToString, "slpUtilities/VWCSuction", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Returns FX as it stood when the Try block ended. That is 0 unless the final assignment
        ' completed.
        Return FX
    End Function


End Class

End Namespace
