Imports System.Math
Imports System.Xml.Serialization
Namespace SVSFEModels.Materials.SVHeat

    ''' <summary>
    ''' Heat capacity (VHC) of a selection of common materials in Unit(Joule/(m^3*degree))
    ''' </summary>
    ''' <remarks>
    ''' General class to hold heat capacity (VHC) values of some common materials
    ''' </remarks>
    <Serializable> _
    Public Class HeatCapacity
        ''' <summary>
        ''' Shared and excluded from XML serialization.
        ''' </summary>
        <XmlIgnore> _
        Public Shared VarName As String = "C"
        <Serializable()> _
        Public Enum Material
            Water
            Ice
            Air
            Soil_Minerals
            Organic_Soil_Minerals
            Extruded_Polystyrene_Insulation
            Concrete
            Asphalt
            Limestone
            Dolomite
            Steel
            Wood
            ''' <summary>
            ''' Vapor is pinned to 18, while Water through Wood take the implicit values 0 to 11.
            ''' Inserting a member shifts every later implicit value, and the lookup errors below
            ''' report that integer.
            ''' </summary>
            Vapor = 18
        End Enum

        Private Shared commonVHC As Dictionary(Of Material, Double)
        Private Shared commonSpecificHC As Dictionary(Of Material, Double)

        ''' <summary>
        ''' Built on the first call and then shared. Every caller gets the same dictionary instance.
        ''' </summary>
        Public Shared Function GetCommonVHC() As Dictionary(Of Material, Double)
            If commonVHC Is Nothing Then
                commonVHC = New Dictionary(Of Material, Double)

                ' 4184 * 1000 = 4.184e6 J/(m^3*K).
                commonVHC.Add(Material.Water, 4184.0 * 1000)
                commonVHC.Add(Material.Ice, 2094.0 * 1000)
                commonVHC.Add(Material.Air, 1250)
                commonVHC.Add(Material.Vapor, 186)

                commonVHC.Add(Material.Soil_Minerals, 1.875 * 1000000)
                commonVHC.Add(Material.Organic_Soil_Minerals, 2.52 * 1000000)

                commonVHC.Add(Material.Extruded_Polystyrene_Insulation, 43500)

                commonVHC.Add(Material.Concrete, 2.01 * 1000000)
                commonVHC.Add(Material.Asphalt, 2.52 * 1000000)
                commonVHC.Add(Material.Limestone, 3.285 * 1000000)
                commonVHC.Add(Material.Dolomite, 2.51 * 1000000)
                commonVHC.Add(Material.Steel, 3.89 * 1000000)

                commonVHC.Add(Material.Wood, 1.444 * 1000000)
            End If
            Return commonVHC
        End Function

        Public Shared Function GetCommonSpecificHC() As Dictionary(Of Material, Double)
            If commonSpecificHC Is Nothing Then
                commonSpecificHC = New Dictionary(Of Material, Double)

                commonSpecificHC.Add(Material.Water, 4184.0)
                commonSpecificHC.Add(Material.Ice, 2094.0)
                commonSpecificHC.Add(Material.Air, 1000)

                commonSpecificHC.Add(Material.Soil_Minerals, 710)
                commonSpecificHC.Add(Material.Organic_Soil_Minerals, 1674)

                commonSpecificHC.Add(Material.Extruded_Polystyrene_Insulation, 1000)

                commonSpecificHC.Add(Material.Concrete, 895)
                commonSpecificHC.Add(Material.Asphalt, 1674)
                commonSpecificHC.Add(Material.Limestone, 1200)
                commonSpecificHC.Add(Material.Dolomite, 880)
                commonSpecificHC.Add(Material.Steel, 460)

                commonSpecificHC.Add(Material.Wood, 800)
            End If
            Return commonSpecificHC
        End Function

        Public Function LookupCommonVHC(name As Material) As Double
            ' Calling GetCommonVHC first builds the table before the field is read directly.
            If GetCommonVHC().ContainsKey(name) Then
                Return commonVHC(name)
            Else
                Throw New NotSupportedException("Heat capacity is unavailable for the materialL " & CInt(name))
            End If
        End Function

        ''' <summary>
        ''' Vapor exists only in the VHC table, so this throws for Vapor.
        ''' </summary>
        Public Function LookupCommonSpecificHC(name As Material) As Double
            If GetCommonSpecificHC().ContainsKey(name) Then
                Return commonSpecificHC(name)
            Else
                Throw New NotSupportedException("Heat capacity is unavailable for the materialL " & CInt(name))
            End If
        End Function
    End Class

    ''' <summary>
    ''' User inputs which are used to define the heat capacity of soils according to James and Newman (1994) method.
    ''' </summary>
    ''' <TL3>c34923</TL3><QRS></QRS>
    <Serializable> _
    Public Class JameNewmanHC

        '<TL3>c30987</TL3><QRS>82</QRS>
        'to store the heat capacity of the solid phase being consisted of inorganic solids and (eventually) organic solids
        Private solidCompHC As Double?

        '<TL3>c30987</TL3><QRS>82</QRS>
        'to store the dry density of soil
        Private dryDensity As Nullable(Of Double)

        '<TL3>c30987</TL3><QRS>82</QRS>
        Private hc As HeatCapacity = New HeatCapacity()

        Public Property SoilDryDensity As Double?
            Get
                Return dryDensity
            End Get
            Set(ByVal value As Double?)
                ' Zero and negative values are ignored and the previous value is kept. Nothing
                ' clears the value.
                If Not value.HasValue OrElse value.Value > 0.0 Then
                    dryDensity = value
                End If
            End Set
        End Property

        Public Property SolidHC As Double?
            Get
                Return solidCompHC
            End Get
            Set(ByVal value As Double?)
                If Not value.HasValue OrElse value.Value > 0.0 Then
                    solidCompHC = value
                End If
            End Set
        End Property

        Public Function CalculateHeatCapacity(svDataSource As SYMENIAFrontEndModelSource, currentMaterial As SOIL_SVHEAT, temperature As Double, vwc As Double, satVWC As Double, Optional currentSoil As OneSoil = Nothing) As Nullable(Of Double)()
            ' If either input is missing, the whole result is Nothing rather than an array.
            ' Otherwise the array is {unfrozen, frozen}.
            If Not solidCompHC.HasValue OrElse Not dryDensity.HasValue Then Return Nothing

            Dim rhow As Double = svDataSource.GlobalModelSettings.ModelSettings.PW
            Dim heatmodeldata = svDataSource.GlobalModelSettings.HeatModelSettings
            Dim rhoi As Double = heatmodeldata.sgldensity_ice.Value
            Dim rhos As Double = SoilDryDensity.Value
            Dim cw As Double = heatmodeldata.GetWaterSpecificHeatCapacity(svDataSource)
            Dim ci As Double = heatmodeldata.GetIceSpecificHeatCapactiy()

            'heat capacities for right unit
            Dim cwrhow As Double = currentMaterial.SoilDryDensity.Value / rhow
            ' Dividing a volumetric content by (dry density / density) gives mass per mass of
            ' solids. This reads the material's SoilDryDensity, which must have a value.
            Dim cirhoi As Double = currentMaterial.SoilDryDensity.Value / rhoi

            'for mas specific heat capacity
            Dim uVWC As Double
            Dim rw As Double
            Dim ri As Double
            Dim rwi As Double
            ' In the SFCC modes, ri equals rw, so the frozen capacity still counts unfrozen water
            ' as liquid. rwi covers only the frozen part, vwc - uVWC.
            Select Case currentMaterial.SoilSFCCProperties.SFCCMethod
                Case SFCC_METHOD.EstimatedBySWCC
                    vwc = satVWC 'set the vwc to be staurated vwc, meaning all water will freeze
                    uVWC = currentMaterial.CalculateUVWC(svDataSource, temperature, vwc, satVWC, currentSoil)
                    rw = uVWC / cwrhow
                    ri = rw
                    rwi = (vwc - uVWC) / cirhoi
                Case SFCC_METHOD.EstimatedBySFCCEquation, SFCC_METHOD.EstimatedBySWCCNoHysteresis, SFCC_METHOD.EstimatedBySWCCWithHysteresis
                    uVWC = currentMaterial.CalculateUVWC(svDataSource, temperature, vwc, satVWC, currentSoil)
                    rw = uVWC / cwrhow
                    ri = rw
                    rwi = (vwc - uVWC) / cirhoi
                ' Without an SFCC, the frozen state counts all water as ice and no liquid. With
                ' vwc 0.3, rhow 1000, rhos 1500, solid 710 and cw 4184, the unfrozen capacity is
                ' 1500 * (710 + 4184 * 0.2) ≈ 2.32e6.
                Case Else
                    rw = vwc * rhow / rhos
                    rwi = vwc * rhoi / rhos
                    ri = 0
            End Select
            Dim unfrozenVHeatCapacity As Double = rhos * (solidCompHC.Value + cw * rw)
            Dim frozenVHeatCapacity As Double = rhos * (solidCompHC.Value + ci * rwi + cw * ri)
            Return New Nullable(Of Double)() {unfrozenVHeatCapacity, frozenVHeatCapacity}
        End Function

        ''' <summary>
        ''' Converts only when the unit system changes; the time units are not used. Values pass
        ''' through Single, so precision drops to about seven digits.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            Dim UnitisEnglish As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If oldUnit <> newUnit Then

                If SoilDryDensity.HasValue Then SoilDryDensity = GeneralDEF.UNITS.ConvertUnits("density", UnitisEnglish, CSng(SoilDryDensity.Value))
                If SolidHC.HasValue Then SolidHC = GeneralDEF.UNITS.ConvertUnits("massspecificheat", UnitisEnglish, CSng(SolidHC.Value))
            End If
        End Sub

        Public Function Validate(materialName As String) As Boolean
            Dim isValid As Boolean = True
            If Not SolidHC.HasValue OrElse solidCompHC.Value < 0 Then
                Throw New Exception(GlobalSettings.Language.Translate("MissingSolidPhaseHeatCapacityForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
            End If
            If Not SoilDryDensity.HasValue Then
                Throw New Exception(GlobalSettings.Language.Translate("MissingDryDensityForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
            End If
            Return isValid
        End Function
    End Class

    ''' <summary>
    ''' User input which is used to define impedance factor.
    ''' </summary>
    <Serializable> _
    Public Class JamePermReduction

        '<TL3>c34923</TL3><QRS></QRS>
        'to store the impedance factorFi used to describe how much ice obstructing groundwater flow
        Private impedance As Double? = 10


        Private estimatedImpedanceByKSat As Boolean

        Private _iceContent As Nullable(Of Single)


        Public Property ImpedanceFactor As Double?
            Get
                Return impedance
            End Get
            Set(ByVal value As Double?)
                impedance = value
            End Set
        End Property

        Public Property IceContent As Nullable(Of Single)
            Get
                Return _iceContent
            End Get
            Set(ByVal value As Nullable(Of Single))
                _iceContent = value
            End Set
        End Property

        ''' <summary>
        ''' With no ice content the factor is 1, meaning no reduction. For impedance 10 and ice 0.1:
        ''' 10^-1 = 0.1. A Nothing impedance with ice set makes .Value throw.
        ''' </summary>
        Public Function CalculateReductionFactor() As Double

            If IceContent.HasValue Then
                Return 10 ^ (-ImpedanceFactor.Value * IceContent.Value)
            End If

            Return 1.0
        End Function

        ''' <summary>
        ''' Produces 301 points for ice from 0 to 1 in steps of 1/300. With impedance 10, the factor
        ''' falls from 1 to 1e-10.
        ''' </summary>
        Public Function GetPermReductionFactor() As IList(Of SYMENIAUtilities.TimeSerialData)

            Dim numPoints As Integer = 300
            Dim start As Double = 0
            Dim inc As Double = (1 - start) / numPoints
            Dim data As List(Of SYMENIAUtilities.TimeSerialData) = New List(Of SYMENIAUtilities.TimeSerialData)
            For i = 0 To numPoints
                Dim ice As Double = start + inc * i
                Dim f As Double = (10 ^ (-ImpedanceFactor.Value * ice))
                data.Add(New SYMENIAUtilities.TimeSerialData(ice, f))
            Next
            Return data

        End Function

        ''' <summary>
        ''' An impedance of zero is accepted and gives no reduction. The error is reported before
        ''' the exception is thrown.
        ''' </summary>
        Public Function Validate(materialName As String) As Boolean

            If Not ImpedanceFactor.HasValue OrElse ImpedanceFactor.Value < 0 Then
                SYMENIAUtilities.ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "missing_impedance_factor", "SVHEAT material", GlobalSettings.Language.Translate("MissingImpedanceFactorForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("EditPermReductionInSVHeatMaterialProperties", Nothing, Nothing, Nothing, Nothing, Nothing))
                Throw New SVMaterialException("MissingImpedanceFactorForMaterial{param1}", False, materialName, Nothing, Nothing, Nothing)
            End If
            Return True
        End Function
    End Class
    ''' <summary>
    ''' User inputs which are used to define the thermal conductivity of soils according to Johansen's approach.
    ''' </summary>
    ''' <TL3>c30987</TL3><QRS>81 and 67</QRS>
    <Serializable()>
    Public Class JohansenThermalConductivity

        'according to old SVHeat theory.doc and estimateJohansenThermalConductivity.jpg

        'basic inputs regarding whether the soil is in nature or disturbed state and what type of soil is
        Private _TransitionWidth As Double
        Public Const DefaultConstantTransitionWidth As Double = 0.01
        'to store the quartz content, within a fraction range of [0,1]
        Private _quartzContent As Nullable(Of Double)
        'to store whether the soil is in nature or disturbed state
        Private _isSoilInNatureState As Boolean = True
        'to store whether the soil material is coarse
        Private _isCoarseSoil As Boolean = True
        'to store whether the soil material is peats
        Private _isPeats As Boolean = False
        'default thermal conductivities of peats, in the unit of W/(m*K)
        Private Const _DEFAULT_PEATS_DRY_CON As Double = 0.05
        Private Const _DEFAULT_PEATS_UNFROZEN_SAT_CON As Double = 0.55
        Private Const _DEFAULT_PEATS_FROZEN_SAT_CON As Double = 1.8
        'to store whether the thermal conductivity of the solid phase is given by the user input, in the unit of W/(m*K)
        Private _bySolidCond As Boolean = True
        'to store the porosity, within a fraction range of [0,1]
        Private _soilPorosity As Double?
        'to store the thermal conductivity of the solid, in the unit of W/(m*K)
        Private _solidLamba As Nullable(Of Double)
        'to store the dry density of the soil, in the unit of kg/m^3
        Private _dryDensity As Nullable(Of Double)
        'to store whether the thermal conductivity data of soils at dry, unfrozen saturated, and frozen saturated states are measured from sample soils in the lab
        Private _isLabDataForDryAndSatConductivity As Boolean = False
        'to store the measured thermal conductivity data of the soil sample at dry state, in the unit of W/(m*K)
        Private _dryLabConductivity As Nullable(Of Double)
        'to store the measured thermal conductivity data of the soil sample at unfrozen saturated state, in the unit of W/(m*K)
        Private _unfrozenSatLabConductivity As Nullable(Of Double)
        'to store the measured thermal conductivity data of the soil sample at frozen saturated state, in the unit of W/(m*K)
        Private _frozenSatLabConductivity As Nullable(Of Double)

        ''' <summary>
        ''' Converts the base-unit defaults into the model's unit and time unit, so they are stored
        ''' the same way as user-entered lab values. This overwrites any existing lab values.
        ''' </summary>
        Public Sub SetDefaultValuesForPeats(ByRef svDataSource As SYMENIAFrontEndModelSource)
            'according to Volkuv (2016), for peats, the dry thermal conductivity is 0.05 W/(m*K); the thermal conductivity for saturated (and assumed unfrozen) is 0.55 W/(m*K); and the thermal conductivity for frozen saturated soil is 1.8 W/(m*K).
            Dim conversion As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1, "", "")

            _dryLabConductivity = _DEFAULT_PEATS_DRY_CON * conversion
            _frozenSatLabConductivity = _DEFAULT_PEATS_FROZEN_SAT_CON * conversion
            _unfrozenSatLabConductivity = _DEFAULT_PEATS_UNFROZEN_SAT_CON * conversion
        End Sub

        Public Sub New()
            _TransitionWidth = DefaultConstantTransitionWidth
        End Sub

        ''' <summary>
        ''' A non-positive width is replaced by 0.01, so the width stays above zero.
        ''' </summary>
        Public Property TransitionWidth As Double
            Get
                Return _TransitionWidth
            End Get
            Set
                _TransitionWidth = Value
                If Not IsTransitionWidthValid() Then _TransitionWidth = DefaultConstantTransitionWidth
            End Set
        End Property
        Public Function IsTransitionWidthValid() As Boolean
            Return TransitionWidth > 0
        End Function
        Public Property IsLabDataForDryAndSatConductivity As Boolean
            Get
                Return _isLabDataForDryAndSatConductivity
            End Get
            Set
                _isLabDataForDryAndSatConductivity = Value
            End Set
        End Property
        Public Property DryLabConductivity As Nullable(Of Double)
            Get
                Return _dryLabConductivity
            End Get
            Set(value As Nullable(Of Double))
                _dryLabConductivity = value
            End Set
        End Property
        Public Property UnfrozenSatLabConductivity As Nullable(Of Double)
            Get
                Return _unfrozenSatLabConductivity
            End Get
            Set(value As Nullable(Of Double))
                _unfrozenSatLabConductivity = value
            End Set
        End Property
        Public Property FrozenSatLabConductivity As Nullable(Of Double)
            Get
                Return _frozenSatLabConductivity
            End Get
            Set(value As Nullable(Of Double))
                _frozenSatLabConductivity = value
            End Set
        End Property

        Public Property IsNaturalSoil As Boolean
            Get
                Return _isSoilInNatureState
            End Get
            Set
                _isSoilInNatureState = Value
            End Set
        End Property
        Public Property IsPeats As Boolean
            Get
                Return _isPeats
            End Get
            Set
                _isPeats = Value
            End Set
        End Property
        Public Property IsCoarse As Boolean
            Get
                Return _isCoarseSoil
            End Get
            Set
                _isCoarseSoil = Value
            End Set
        End Property

        Public Property IsBySolidConduct As Boolean
            Get
                ' Reading this can change the stored flag. When only one of solid conductivity and
                ' quartz content exists, the flag is forced to match it. With both or neither, the
                ' last value set stands.
                If _solidLamba.HasValue AndAlso Not _quartzContent.HasValue Then _bySolidCond = True
                If Not _solidLamba.HasValue AndAlso _quartzContent.HasValue Then _bySolidCond = False
                Return _bySolidCond
            End Get
            Set
                _bySolidCond = Value
            End Set
        End Property
        ''' <summary>
        ''' Gets/sets the quartz content
        ''' </summary>
        ''' <value>The soil quartz content fraction within a fraction range of [0,1]</value>
        ''' <returns>If has a value, the quartz content fraction within a fraction range of [0,1] will be returned.</returns>
        Public Property SoilQuartzContent As Nullable(Of Double)
            Get
                Return _quartzContent
            End Get
            Set
                ' Zero and negative values are ignored and the previous value is kept. Nothing
                ' clears the value. The same rule holds for the setters below.
                If Not Value.HasValue OrElse Value.Value > 0 Then _quartzContent = Value
            End Set
        End Property

        Public Property Porosity As Nullable(Of Double)
            Get
                Return _soilPorosity
            End Get
            Set
                If Not Value.HasValue OrElse Value.Value > 0 Then _soilPorosity = Value
            End Set
        End Property

        Public Property SolidConductivity As Nullable(Of Double)
            Get
                Return _solidLamba
            End Get
            Set
                If Not Value.HasValue OrElse Value.Value > 0 Then _solidLamba = Value
            End Set
        End Property

        Public Property SoilDryDensity As Nullable(Of Double)
            Get
                Return _dryDensity
            End Get
            Set
                If Not Value.HasValue OrElse Value.Value > 0 Then _dryDensity = Value
            End Set
        End Property
        ''' <summary>
        ''' Blends the frozen and unfrozen values with a logistic weight W on temperature. W tends
        ''' to 0 when cold, giving the frozen value, and to 1 when warm, giving the unfrozen value.
        ''' Both returned elements get the same blended value.
        ''' </summary>
        Private Function SimulatedSWAGEFunction(currentMaterial As SOIL_SVHEAT, inputValue As Double, frozenValue As Double, unfrozenValue As Double) As Nullable(Of Double)()
            Dim tempFrozenValue As Nullable(Of Double) = New Nullable(Of Double)(frozenValue)
            Dim tempUnfrozenValue As Nullable(Of Double) = New Nullable(Of Double)(unfrozenValue)

            'first, calculate the scalar value of the weight W
            'that depends on the change of temperature
            Dim uValue As Double = 0
            ' The blend is centred five transition widths below the freezing point, or at 0 when
            ' no freezing point is set. With freezing point 0 and width 0.01, the centre is -0.05
            ' and h is 0.0065, so W is 0.5 at -0.05 and about 0.9995 at 0.
            If currentMaterial.SoilFreezingPoint.HasValue Then uValue = (currentMaterial.SoilFreezingPoint.Value - (5 * TransitionWidth))
            Dim h As Double = TransitionWidth
            If h = 0 Then h = DefaultConstantTransitionWidth
            h = (0.65 * h)
            Dim W As Double = 1 / (1 + Math.Exp(-(inputValue - uValue) / h))

            'next, calcualte the value of KeBH Eq. (106)
            Dim ke As Nullable(Of Double)() = New Nullable(Of Double)(1) {}
            ke(0) = ((1 - W) * tempFrozenValue) + (W * tempUnfrozenValue)
            ke(1) = ((1 - W) * tempFrozenValue) + (W * tempUnfrozenValue)

            'finally, calculate the ET around Eq. (111)
            Return ke
        End Function

        'Heat2020
        'Mar16 2018 update with dry density
        Public Function CalculateThermalConductivity(svDataSource As SYMENIAFrontEndModelSource, curMaterial As SOIL_SVHEAT, temperature As Double, waterContent As Double, porosity As Double) As Nullable(Of Double)()
            ' A dry density of 0 is passed when none is stored. It is never read then, because the
            ' dry-density formula requires SoilDryDensity to have a value.
            If _dryDensity.HasValue Then
                Return CalculateThermalConductivity(svDataSource, curMaterial, temperature, waterContent, porosity, _dryDensity.Value)
            Else
                Return CalculateThermalConductivity(svDataSource, curMaterial, temperature, waterContent, porosity, 0)
            End If
        End Function

        ''' <summary>
        ''' Calculate the thermal conductivity based on the temperature (used to convert VWC to UVWC).
        ''' </summary>
        ''' <param name="curMaterial"></param>
        ''' <param name="temperature"></param>
        ''' <param name="waterContent"></param>
        ''' <param name="porosity"></param>
        ''' <Returns>A two-element array of thermal conductivity</Returns>
        Public Function CalculateThermalConductivity(svDataSource As SYMENIAFrontEndModelSource, curMaterial As SOIL_SVHEAT, temperature As Double, waterContent As Double, porosity As Double, dryDensity As Double) As Nullable(Of Double)()
            ' Incomplete inputs return Nothing rather than throwing: no quartz content and no
            ' solid conductivity in estimation mode, or any lab value missing in lab mode. Peat
            ' bypasses both checks.
            If Not IsPeats AndAlso (Not IsLabDataForDryAndSatConductivity AndAlso (Not SoilQuartzContent.HasValue AndAlso Not SolidConductivity.HasValue)) Then Return Nothing
            If Not IsPeats AndAlso IsLabDataForDryAndSatConductivity AndAlso (Not DryLabConductivity.HasValue OrElse Not UnfrozenSatLabConductivity.HasValue OrElse Not FrozenSatLabConductivity.HasValue) Then Return Nothing

            'first convert the input data 
            Dim conversionForUnit As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "Conductivity", svDataSource.GlobalModelSettings.UnitType, 1, svDataSource.GlobalModelSettings.UnitS.time, "s", 1, "", "")

            'then convert the model results back to the right unit
            Dim convertBackToUnit As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", 1, svDataSource.GlobalModelSettings.UnitType, "s", svDataSource.GlobalModelSettings.UnitS.time, 1, "", "")

            Dim drySoilLambda As Double
            Dim unfrozenSatLambda As Double
            Dim frozenSatLambda As Double

            ' Peat skips estimation and reads the three lab conductivities whatever
            ' IsLabDataForDryAndSatConductivity says. All three must have values, as
            ' SetDefaultValuesForPeats provides, or .Value throws.
            If Not IsLabDataForDryAndSatConductivity AndAlso Not IsPeats Then
                'first, get the thermal conductivity of solid phase
                Dim solidLambdaStar As Double
                ' If the flag is True but no solid conductivity exists, this falls back to quartz
                ' content. The guard above ensures at least one of them exists.
                If IsBySolidConduct AndAlso SolidConductivity.HasValue Then
                    solidLambdaStar = SolidConductivity.Value * conversionForUnit
                Else
                    'the solidLambdaStar is matrix thermal conductivity of the solid phase, based on the following equation
                    '           solidLambdaStar = (7.7 ^ QuartzContent) * (2 | 3 ^ (1-QuartzContent))
                    'for quartz content > 20%, 2^(1-quartzContent) is used to estimate the solidLambdaStar; otherwise 3^(1-quartzContent) is used instead.
                    If SoilQuartzContent.HasValue Then
                        ' A quartz fraction of exactly 0.2 takes the base-3 branch. For quartz
                        ' 0.5: 7.7^0.5 * 2^0.5 ≈ 3.92. For quartz 0.1: 7.7^0.1 * 3^0.9 ≈ 3.30.
                        If SoilQuartzContent.Value > 0.2 Then
                            solidLambdaStar = (7.7 ^ SoilQuartzContent.Value) * (2 ^ (1 - SoilQuartzContent.Value))
                        Else
                            solidLambdaStar = (7.7 ^ SoilQuartzContent.Value) * (3 ^ (1 - SoilQuartzContent.Value))
                        End If
                    End If
                End If

                ' Porosity is passed as the saturated water content.
                Dim uvwc As Double = curMaterial.CalculateUVWC(svDataSource, temperature, waterContent, porosity, Nothing)

                'second, get the dry thermal conductivity, the unfrozen saturated thermal conductivity, and the frozen saturated thermal conductivity.
                Dim tempTemp As Double = CSng(temperature)
                ' The ice conductivity fit takes metric temperature, so imperial input is
                ' converted first.
                If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                    tempTemp = GeneralDEF.UNITS.ConvertUnits("temperature", True, CSng(temperature))
                End If

                Dim lambdaW As Double = svDataSource.GlobalModelSettings.HeatModelSettings.WaterThermalConductivity.Value * conversionForUnit
                ' Ice conductivity from temperature: 2.1932 at 0 and about 2.29 at -10. tempTemp
                ' carries only Single precision.
                Dim lambdaI As Double = 2.1932 - 0.0097 * tempTemp + 0.00003 * tempTemp * tempTemp 'KWNotes eq164
                ' This is a geometric mean weighted by porosity. With lambdaW 0.6, solid 3.92 and
                ' porosity 0.4, it is about 1.85.
                unfrozenSatLambda = lambdaW ^ porosity * solidLambdaStar ^ (1 - porosity)
                ' Ice fills the pore space not held by unfrozen water, so the exponents still sum
                ' to 1.
                frozenSatLambda = lambdaI ^ (porosity - uvwc) * solidLambdaStar ^ (1 - porosity) * lambdaW ^ uvwc

                'to add the user options (rather than estimating the drySoilLambda by the porosity)
                If _isSoilInNatureState AndAlso SoilDryDensity.HasValue Then

                    'to add the UNIT_TYPE param based on the global unit
                    Dim drydens As Double = dryDensity
                    If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then drydens = GeneralDEF.UNITS.ConvertUnits("density", True, dryDensity)

                    ' The coefficients take dry density in kg/m^3, hence the imperial conversion
                    ' above. For 1600 kg/m^3: 283.9 / 1184.8 ≈ 0.24.
                    drySoilLambda = (0.137 * drydens + 64.7) / (2700 - 0.947 * drydens)
                ElseIf Not _isSoilInNatureState Then
                    ' For porosity 0.4: 0.039 * 0.4^-2.2 ≈ 0.29.
                    drySoilLambda = 0.039 * porosity ^ -2.2
                End If
            Else
                ' Lab values are stored in model units, so they are brought to base units like the
                ' estimated ones.
                drySoilLambda = DryLabConductivity.Value * conversionForUnit
                unfrozenSatLambda = UnfrozenSatLabConductivity.Value * conversionForUnit
                frozenSatLambda = FrozenSatLabConductivity.Value * conversionForUnit
            End If

            ' s is the degree of saturation. A porosity of zero gives infinity or NaN here rather
            ' than an exception.
            Dim s = waterContent / porosity

            'Eq. (103) from KeBH theory
            Dim KeForInsituW As Double
            ' Coarse is tested before peat, so the peat curve applies only when IsCoarse is False.
            ' For s = 0.5: coarse ≈ 0.79, fine ≈ 0.70, peat ≈ 0.37. At s = 0, Log10 gives negative
            ' infinity and Max clamps it to 0. The fine curve reaches 0 at s = 0.1.
            If Me._isCoarseSoil Then
                KeForInsituW = Math.Max(0, 0.7 * Math.Log10(s) + 1)
            ElseIf Not _isPeats Then
                KeForInsituW = Math.Max(0, 1 * Math.Log10(s) + 1)
            Else
                KeForInsituW = Math.Max(0, 0.54 * s * s + 0.46 * s)
            End If

            Dim KeForInsituI As Double = s
            ' At s = 1 this peat curve gives about 1.0, matching the other Kersten curves at
            ' saturation.
            If Me._isPeats Then
                KeForInsituI = 0.03075 * (33.54 ^ s - 1.005)
            End If

            'Eq. (110) from KeBH theory
            Dim keW As Double = ((unfrozenSatLambda - drySoilLambda) * KeForInsituW + drySoilLambda) * convertBackToUnit
            Dim keI As Double = ((frozenSatLambda - drySoilLambda) * KeForInsituI + drySoilLambda) * convertBackToUnit

            Return SimulatedSWAGEFunction(curMaterial, temperature, keI, keW)
        End Function

        ''' <summary>
        ''' Density changes only with the unit system. Conductivity includes time, so it is also
        ''' converted when only the time unit changes.
        ''' </summary>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            Dim UnitisEnglish As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
            If oldUnit <> newUnit Then
                If SoilDryDensity.HasValue Then SoilDryDensity = GeneralDEF.UNITS.ConvertUnits("density", UnitisEnglish, SoilDryDensity.Value)
            End If

            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then

                If SolidConductivity.HasValue Then SolidConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, SolidConductivity.Value, "", "")

                If DryLabConductivity.HasValue Then DryLabConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, DryLabConductivity.Value, "", "")
                If UnfrozenSatLabConductivity.HasValue Then UnfrozenSatLabConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, UnfrozenSatLabConductivity.Value, "", "")
                If FrozenSatLabConductivity.HasValue Then FrozenSatLabConductivity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, FrozenSatLabConductivity.Value, "", "")
            End If
        End Sub

        ''' <summary>
        ''' Throws on the first missing input and returns True otherwise. Peat needs no conductivity
        ''' inputs and no dry density.
        ''' </summary>
        Public Function Validate(materialName As String) As Boolean

            Dim isValid As Boolean = True
            If Not IsLabDataForDryAndSatConductivity AndAlso Not IsPeats Then
                If IsBySolidConduct Then
                    If Not SolidConductivity.HasValue Then
                        Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityOfSolidPhaseForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
                    End If
                ElseIf Not SoilQuartzContent.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingQuartzContentForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
                End If
            Else
                If Not DryLabConductivity.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingDryThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
                End If
                If Not UnfrozenSatLabConductivity.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingUnfrozenSaturatedThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
                End If
                If Not FrozenSatLabConductivity.HasValue Then
                    Throw New Exception(GlobalSettings.Language.Translate("MissingFrozenSaturatedThermalConductivityDataForJohansenApproachForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
                End If
            End If
            If IsNaturalSoil AndAlso Not IsPeats Then
                If Not SoilDryDensity.HasValue Then Throw New Exception(GlobalSettings.Language.Translate("MissingDryDensityForMaterial{param1}", materialName, Nothing, Nothing, Nothing, Nothing))
            End If

            Return isValid
        End Function

    End Class
End Namespace
