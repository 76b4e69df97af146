' Holds one soil's SVHeat thermal inputs and passes each property calculation on to four nested
' objects: thermal conductivity, heat capacity, SFCC and permeability reduction. The Calculate
' methods hand this instance, a temperature and water contents to the matching nested object. The
' DrawGraph methods sample those calculations over ranges of temperature, water content or dry
' density and pass the point lists to SYMENIAGraphRoutines. Dry density is kept in three places:
' this class caches it, and its setter also writes it into JohansenConductivity and JameNewmanHC.
' ConvertUnit rescales this object's own values and then calls ConvertUnit on three of the nested
' objects, leaving out permeability reduction. String-typed legacy setters read old serialized
' fields into the nested objects, and CopyOldsatVWC must run after deserialization to move a
' stored saturated VWC into the general soil settings.
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' Represents the properties of a soil material in SVHeat. 
    ''' </summary>
    ''' <remarks>
    ''' <para>The instances of this class are typically contained in the <see cref="SYMENIAFrontEndModelSource.SoilMaterials"/> collection of <see cref="SYMENIAFrontEndModelSource"/>.</para>
    ''' <para>The values for the properties are in the units corresponding to the collection <see cref="SYMENIAFrontEndModelSource.GlobalModelSettings"/>.<see cref="SYMENIAUtilities.SYMENIAGlobalModelSettings.UnitType"/>.</para>
    ''' <para>The <b>USER MUST MAKE</b> sure that the argument to a property is validated and converted to the correct units if needed.</para>
    ''' </remarks>
    <Serializable()> _
    Public Class SOIL_SVHEAT
        Implements AcceptsVisitors

        ''' <summary>
        ''' This is a public field, so XmlSerializer writes and reads it directly; it starts as
        ''' Arithmetic.
        ''' </summary>
        Public condScaleOption As SCALEOPTION = SCALEOPTION.Arithmetic
        ' Default freezing point depression
        ' NOTE: Make sure the values are in the unit of the enclosing model when used.
        Public Const TEF As Double = -0.01 ' Default freezing point depression
        ''' <summary>
        ''' Both constants are Celsius offsets from the freezing point. GenerateTemperatureList
        ''' multiplies them by 1.8 for imperial models and adds no 32, because they are differences
        ''' and not absolute temperatures. The backing fields _tef and _tep do not take these
        ''' values; the two constants are read only by that list builder.
        ''' </summary>
        Public Const TEP As Double = -0.5 ' Five tenths of a degree Celsius  -Default phase end temperature

        ''' <summary>
        ''' These are only the starting values of the public ratio fields TCkyratio and TCkzratio.
        ''' Changing them alters new instances, and any instance deserialized without those
        ''' elements.
        ''' </summary>
        Public Const DefaultTCkyratio As Double = 1
        Public Const DefaultTCkzratio As Double = 1


        ''' <summary>
        ''' This is the cached dry density. Nothing means the next get tries to fill it from the
        ''' nested heat capacity or conductivity object.
        ''' </summary>
        Private _dryDensity As Double?
        ''' <summary>
        ''' This is the backing value for Vwc. Both constructors set it, so the Vwc.Value reads in
        ''' the calculation and graph methods do not throw unless a caller later assigns Nothing.
        ''' </summary>
        Private _soilVWC As Double?
        ''' <summary>
        ''' The array is declared with upper bound 3, so it has four slots. WaterFluxX and
        ''' WaterFluxR use index 0, WaterFluxY index 1 and WaterFluxZ index 2. ConvertUnit walks
        ''' every slot, index 3 included.
        ''' </summary>
        Private _waterFlux(3) As Double?
        ''' <summary>
        ''' It has the same four-slot layout as the water flux. Here only the GasFlux property and
        ''' ConvertUnit touch it.
        ''' </summary>
        Private _gasFlux(3) As Double?
        ''' <summary>
        ''' This field is Nothing until something assigns it. GenerateTemperatureList and the dry
        ''' density graph read SoilFreezingPoint.Value, which throws InvalidOperationException while
        ''' it is Nothing.
        ''' </summary>
        Private _tef As Double? '-.01 F or -0.005556 C
        Private _tep As Double? '-0.5 F or -0.277778 C
        'Thermal Conductivity
        Private _thermCondProperties As ThermalConductivityProperties ' Properties related to thermal conductivity
        ''' <summary>
        ''' These are public fields, so XmlSerializer stores them as they are; both start at 1
        ''' through the default constants above.
        ''' </summary>
        Public TCkyratio As Double = DefaultTCkyratio
        Public TCkzratio As Double = DefaultTCkzratio
        'Heat Capacity
        ' volumetric heat capacity data, just MEDIAN values
        Private _hcProperties As HCProperties
        ' UVWC values
        Private _sfccProperties As SFCCProperties
        'Soil Permeability
        Private _permReductProperties As PermReductionProperties

        ''' <summary>
        ''' Backward compatable: retrieve  saturation vwc from SVM in version < 301 or saturation vwc value default wthin SVHAET.
        ''' note: cannot import the saturatedVWC which is saved in case the first soil restore set
        ''' </summary>
        ''' <remarks></remarks>
        Private _satVWC As Double
        ''' <summary>
        ''' The flag is True only after a legacy setter has stored a positive _satVWC and before
        ''' CopyOldsatVWC has moved it. This makes the copy happen at most once per value read, and
        ''' never when nothing was read.
        ''' </summary>
        Private _SVMContainssatVWC As Boolean = False

        ''' <summary>
        ''' XmlSerializer needs a parameterless constructor to rebuild the object. VWC starts at
        ''' 0.35, and all four nested property objects are created so that the delegating members do
        ''' not meet Nothing on a fresh instance.
        ''' </summary>
        Public Sub New()
            _soilVWC = 0.35
            _thermCondProperties = New ThermalConductivityProperties()
            _hcProperties = New HCProperties()
            _sfccProperties = New SFCCProperties()
            _permReductProperties = New PermReductionProperties()
        End Sub

        ''' <summary>
        ''' This behaves like the default constructor, except that the argument becomes the initial
        ''' Vwc value instead of 0.35.
        ''' </summary>
        Public Sub New(satVWC As Double)
            _soilVWC = satVWC
            _thermCondProperties = New ThermalConductivityProperties()
            _hcProperties = New HCProperties()
            _sfccProperties = New SFCCProperties()
            _permReductProperties = New PermReductionProperties()
        End Sub

        'Soil Density
        ''' <summary>Soil dry density according to current unit settings</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks><i>This is an augmented property. The value of this property is the same as the values of <see cref="HCProperties.JameNewmanHC"/>.<see cref="SoilHCJameNewman.SoilDryDensity"/> and <see cref="ThermalConductivityProperties.JohansenConductivity"/>.<see cref="SoilConductivityJohansen.SoilDryDensity"/>.</i></remarks>
        Public Property SoilDryDensity As Double?

            Get
                ' The cache is filled lazily. The JameNewmanHC value is preferred, and the
                ' Johansen value is used only if the first is Nothing. If both are Nothing, the
                ' getter returns Nothing and tries again on the next call.
                If _dryDensity Is Nothing Then
                    If SoilHCProperties.JameNewmanHC.SoilDryDensity IsNot Nothing Then
                        _dryDensity = SoilHCProperties.JameNewmanHC.SoilDryDensity
                    ElseIf ThermalCondProperties.JohansenConductivity.SoilDryDensity IsNot Nothing Then
                        _dryDensity = ThermalCondProperties.JohansenConductivity.SoilDryDensity
                    End If
                End If
                ' Once the cache holds a value, later edits made directly on the nested objects
                ' are not seen here until this property is set again.
                Return _dryDensity
            End Get
            Set(value As Double?)
                ' The setter writes the cache and both nested copies together, so every reader
                ' sees the same value. Assigning Nothing clears all three.
                _dryDensity = value
                ThermalCondProperties.JohansenConductivity.SoilDryDensity = value
                SoilHCProperties.JameNewmanHC.SoilDryDensity = value
            End Set
        End Property
        ''' <summary>Soil Volumitric Water Content (VWC) according to current unit settings</summary>
        ''' <value></value>
        ''' <returns>A <see cref="Double"/> value.</returns>
        Public Property Vwc As Double?
            Get
                Return _soilVWC
            End Get

            Set(value As Double?)
                _soilVWC = value
            End Set
        End Property

        ''' <summary>
        '''   physical soil water flow rate per unit cross-sectional area (q or V) according to current unit settings
        ''' </summary>
        Public Property WaterFlux As Double?()
            Get
                ' The getter returns the array itself and not a copy, so a caller that writes an
                ' element changes this object's flux.
                Return _waterFlux
            End Get
            Set(value As Double?())
                ' If the array is replaced with one of fewer than three elements, WaterFluxY or
                ' WaterFluxZ throws IndexOutOfRangeException. If it is set to Nothing, ConvertUnit
                ' throws when it reads Length.
                _waterFlux = value
            End Set
        End Property

        Public Property GasFlux As Double?()
            Get
                Return _gasFlux
            End Get
            Set(value As Double?())
                _gasFlux = value
            End Set
        End Property

        ''' <summary>
        '''   Physical soil water flow rate per unit cross-sectional area in the X direction in current unit
        ''' </summary>

        <XmlIgnore()>
        Public Property WaterFluxX As Double?
            Get
                ' WaterFluxX and WaterFluxR share element 0, so setting one changes the other.
                ' XmlIgnore keeps both out of serialization because the WaterFlux array already
                ' carries the value.
                Return _waterFlux(0)
            End Get
            Set(value As Double?)
                _waterFlux(0) = value
            End Set
        End Property

        ''' <summary>
        '''   Physical soil water flow rate per unit cross-sectional area in the radial direction in current unit
        ''' </summary>

        <XmlIgnore()>
        Public Property WaterFluxR As Double?
            Get
                Return _waterFlux(0)
            End Get
            Set(value As Double?)
                _waterFlux(0) = value
            End Set
        End Property

        ''' <summary>
        '''   Physical soil water flow rate per unit cross-sectional area in the Y direction in current unit
        ''' </summary>
        <XmlIgnore()>
        Public Property WaterFluxY As Double?
            Get
                Return _waterFlux(1)
            End Get
            Set(value As Double?)
                _waterFlux(1) = value
            End Set
        End Property

        ''' <summary>
        '''   Physical soil water flow rate per unit cross-sectional area in the Z direction in current unit
        ''' </summary>
        <XmlIgnore()>
        Public Property WaterFluxZ As Double?
            Get
                Return _waterFlux(2)
            End Get
            Set(value As Double?)
                _waterFlux(2) = value
            End Set
        End Property

        ''' <summary>
        ''' This setter accepts Nothing. After that, the members that read ThermalCondProperties
        ''' throw NullReferenceException, including the SoilDryDensity accessors and ConvertUnit.
        ''' </summary>
        Public Property ThermalCondProperties As ThermalConductivityProperties
            Get
                Return _thermCondProperties
            End Get
            Set(value As ThermalConductivityProperties)
                _thermCondProperties = value
            End Set
        End Property

        Public Property SoilHCProperties As HCProperties
            Get
                Return _hcProperties
            End Get
            Set(value As HCProperties)
                _hcProperties = value
            End Set
        End Property

        Public Property SoilSFCCProperties As SFCCProperties
            Get
                ' Unlike the other nested-property accessors, this one rebuilds a default
                ' SFCCProperties when the field is Nothing. Callers of SoilSFCCProperties
                ' therefore never receive Nothing.
                If _sfccProperties Is Nothing Then
                    _sfccProperties = New SFCCProperties()
                End If
                Return _sfccProperties
            End Get
            Set(value As SFCCProperties)
                _sfccProperties = value
            End Set
        End Property
        Public Property SoilPermReductProperties As PermReductionProperties ' Properties that define the saturation fraction in the freezing region
            Get
                Return _permReductProperties
            End Get
            Set(value As PermReductionProperties)
                _permReductProperties = value
            End Set
        End Property

        ''' <summary>
        ''' According to the current temperature unit setting the value of this property is set. By default the values is  -0.01 C or Fahrenheit.
        ''' </summary>
        ''' <value>Since this is a <see cref="System.Nullable(Of Double)"/> object, so "Nothing/Null" is a valid value. If value is null, then a default value will be given. </value>
        ''' <returns>A value in the same unit as enclosed model's temperature units.</returns>
        Public Property SoilFreezingPoint As Double?
            Get
                ' The getter returns the stored value and substitutes nothing, so it stays Nothing
                ' until something assigns it.
                Return _tef
            End Get
            Set(value As Double?)
                _tef = value
            End Set
        End Property

        ''' <summary>
        ''' According to the current temperature unit setting the value of this property is set. By default the values is  -0.5 C or Fahrenheit.
        ''' </summary>
        Public Property PhaseEndTemperature As Double?
            Get
                Return _tep
            End Get
            Set(value As Double?)
                _tep = value
            End Set
        End Property

        ''' <summary>
        ''' Get the available options of C_FORMULATION for SVHeat
        ''' </summary>
        ''' <param name="theSolver"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetHeatCapacityOptions(ByVal theSolver As GlobalSettings.SOLVER) As SYMENIAUtilities.SVOptions(Of C_FORMULATION)
            ' The solver decides the list. FEHM is offered only Rock; every other solver gets
            ' constant, laboratory data and JameNewman, in that order.
            Dim options As SYMENIAUtilities.SVOptions(Of C_FORMULATION) = New SYMENIAUtilities.SVOptions(Of C_FORMULATION)()
            If theSolver <> GlobalSettings.SOLVER.FEHM Then
                options.Add(C_FORMULATION.constant, "TR_Constant")
                options.Add(C_FORMULATION.LaboratoryData, "TR_Data")
                options.Add(C_FORMULATION.Newman, "TR_JameNewman")
            Else
                options.Add(C_FORMULATION.Rock, "TR_Rock")
            End If
            Return options
        End Function

        ''' <summary>
        ''' Get the available SFCC Methods for SVHeat
        ''' </summary>
        ''' <param name="theSolver"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSFCCOptions(ByVal theSolver As GlobalSettings.SOLVER) As SYMENIAUtilities.SVOptions(Of SFCC_METHOD)

            ' Expression is inserted only for SVHEATNL, between EstimatedBySWCC and TiceAndsonFit,
            ' so the position of the later entries depends on the solver. The other six entries
            ' appear for every solver.
            Dim options As SYMENIAUtilities.SVOptions(Of SFCC_METHOD) = New SYMENIAUtilities.SVOptions(Of SFCC_METHOD)()
            options.Add(SFCC_METHOD.None, "None")
            options.Add(SFCC_METHOD.LaboratoryData, "TR_Data")
            options.Add(SFCC_METHOD.EstimatedBySWCC, "EstimatedBySWCC")
            If theSolver = GlobalSettings.SOLVER.SVHEATNL Then
                options.Add(SFCC_METHOD.Expression, "TR_Expression")
            End If
            options.Add(SFCC_METHOD.TiceAndsonFit, "TiceAndsonFit")
            options.Add(SFCC_METHOD.MultiLinearEstimation, "MultiLinearEstimation")
            options.Add(SFCC_METHOD.ExponentialFunc, "ExponentialFunction")
            Return options
        End Function

        Public Function GetSoilTextureCoteKonrad() As SYMENIAUtilities.SVOptions(Of COTE_KONRAD_SOIL_TEXTURE)
            ' Unlike the other option builders, which pass keys such as "TR_Data" as they stand,
            ' this one translates each label when it is called. The returned labels therefore
            ' follow the language active at that moment.
            Return New SYMENIAUtilities.SVOptions(Of COTE_KONRAD_SOIL_TEXTURE)() From
            {
                {COTE_KONRAD_SOIL_TEXTURE.GRAVEL_COARSE_SANDS, GlobalSettings.Language.Translate("TR_GravelsAndCoarseSands", Nothing, Nothing, Nothing, Nothing, Nothing)},
                {COTE_KONRAD_SOIL_TEXTURE.MEDIDUM_AND_FINE_SAND, GlobalSettings.Language.Translate("TR_MediumAndFineSands", Nothing, Nothing, Nothing, Nothing, Nothing)},
                {COTE_KONRAD_SOIL_TEXTURE.SILTY_CLAYEY_SOILS, GlobalSettings.Language.Translate("TR_SiltyAndClayeySoils", Nothing, Nothing, Nothing, Nothing, Nothing)},
                {COTE_KONRAD_SOIL_TEXTURE.ORGANIC_FIBROUS_SOILS_PEATS, GlobalSettings.Language.Translate("TR_OrganicFibrousSoilsPeats", Nothing, Nothing, Nothing, Nothing, Nothing)}
            }
        End Function

        ''' <summary>
        ''' Get the Thermal Conductivity methods depending on the different solvers.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetThermalConductOptions(ByVal theSolver As GlobalSettings.SOLVER) As SYMENIAUtilities.SVOptions(Of COND_METHOD)
            ' Constant (COND_METHOD.None) is always first. FEHM gets only that entry. Other
            ' solvers also get laboratory data, then Expression for SVHEATNL only, then De Vries,
            ' Johansen, Johansen-Lu et al. and Cote-Konrad.
            Dim options As SYMENIAUtilities.SVOptions(Of COND_METHOD) = New SYMENIAUtilities.SVOptions(Of COND_METHOD)()
            options.Add(COND_METHOD.None, "TR_Constant")

            If theSolver <> GlobalSettings.SOLVER.FEHM Then
                options.Add(COND_METHOD.LaboratoryData, "TR_Data")
                If theSolver = GlobalSettings.SOLVER.SVHEATNL Then
                    options.Add(COND_METHOD.ConstantExpression, "TR_Expression")
                End If

                options.Add(COND_METHOD.deVries, "De Vries")
                options.Add(COND_METHOD.Johansen, "Johansen")
                options.Add(COND_METHOD.Johanson_LRG, "Johansen-Lu et al.")
                options.Add(COND_METHOD.Cote_Konrad, "TR_CoteKonrad")
            End If

            Return options
        End Function

        ''' <summary>
        ''' Get default display string of the input method related to thermal conductivity
        ''' </summary>
        ''' <param name="theeMethod"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetThermalConductivityOptionDesc(ByVal theeMethod As COND_METHOD) As String
            ' The method maps each COND_METHOD to a translated label. Peltatra_Fit has a label
            ' here even though GetThermalConductOptions never offers it. Any value not listed
            ' returns an empty string without translation.
            If theeMethod = COND_METHOD.None Then
                Return GlobalSettings.Language.Translate("TR_Constant", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.Johansen Then
                Return GlobalSettings.Language.Translate("Johansen", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.Johanson_LRG Then
                Return GlobalSettings.Language.Translate("Johansen-Lu et al.", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.Cote_Konrad Then
                Return GlobalSettings.Language.Translate("TR_CoteKonrad", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.deVries Then
                Return GlobalSettings.Language.Translate("TR_DeVries", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.LaboratoryData Then
                Return GlobalSettings.Language.Translate("Data", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.ConstantExpression Then
                Return GlobalSettings.Language.Translate("TR_Expression", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf theeMethod = COND_METHOD.Peltatra_Fit Then
                Return GlobalSettings.Language.Translate("Peltatra Fit", Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Get the corresponding frost protect information with current inputs.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSFCCOptionDesc() As String

            ' The method is read through SoilSFCCProperties, which recreates a missing object, so
            ' this never fails on a Nothing SFCC field. A method not listed returns an empty
            ' string.
            If SoilSFCCProperties.SFCCMethod = SFCC_METHOD.None Then
                Return GlobalSettings.Language.Translate("None", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilSFCCProperties.SFCCMethod = SFCC_METHOD.LaboratoryData Then
                Return GlobalSettings.Language.Translate("Data", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilSFCCProperties.SFCCMethod = SFCC_METHOD.EstimatedBySWCC Then
                Return GlobalSettings.Language.Translate("EstimatedBySWCC", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilSFCCProperties.SFCCMethod = SFCC_METHOD.Expression Then
                Return GlobalSettings.Language.Translate("TR_Expression", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilSFCCProperties.SFCCMethod = SFCC_METHOD.TiceAndsonFit Then
                Return GlobalSettings.Language.Translate("TiceAndsonFit", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilSFCCProperties.SFCCMethod = SFCC_METHOD.MultiLinearEstimation Then
                Return GlobalSettings.Language.Translate("MultiLinearEstimation", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilSFCCProperties.SFCCMethod = SFCC_METHOD.ExponentialFunc Then
                Return GlobalSettings.Language.Translate("ExponentialFunction", Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Get the corresponding volumetric heat capacity information with current inputs.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetVHCOptionDesc() As String
            ' This reads HCMethod through SoilHCProperties, which throws NullReferenceException if
            ' that object was set to Nothing. A method not listed returns an empty string.
            If SoilHCProperties.HCMethod = C_FORMULATION.constant Then
                Return GlobalSettings.Language.Translate("TR_Constant", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilHCProperties.HCMethod = C_FORMULATION.LaboratoryData Then
                Return GlobalSettings.Language.Translate("TR_Data", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilHCProperties.HCMethod = C_FORMULATION.Newman Then
                Return GlobalSettings.Language.Translate("TR_JameNewman", Nothing, Nothing, Nothing, Nothing, Nothing)
            ElseIf SoilHCProperties.HCMethod = C_FORMULATION.Rock Then
                Return GlobalSettings.Language.Translate("TR_Rock", Nothing, Nothing, Nothing, Nothing, Nothing)
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Get the available permeability reduction methods.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetPermReductionOptions(svDataSource As SYMENIAFrontEndModelSource) As SYMENIAUtilities.SVOptions(Of PERM_REDUCTION_METHOD)
            ' None and JameMethod are always offered. The SWCC method is added only when the data
            ' source reports SVFlux, so the list has two or three entries.
            Dim theeMethods As SYMENIAUtilities.SVOptions(Of PERM_REDUCTION_METHOD) = New SYMENIAUtilities.SVOptions(Of PERM_REDUCTION_METHOD)()
            theeMethods.Add(PERM_REDUCTION_METHOD.None, "None")
            theeMethods.Add(PERM_REDUCTION_METHOD.JameMethod, "JameMethod")
            If svDataSource.HasSVFlux() = True Then ' only for Variably Saturation Condition
                theeMethods.Add(PERM_REDUCTION_METHOD.swccMethod, "TR_SWCCMethod")
            End If

            Return theeMethods
        End Function

        ''' <summary>
        ''' Get the value of thermal conductivity
        ''' </summary>
        ''' <remarks>Since the result maybe array that contains all results of different components, so an array is returned. </remarks>
        Public Function CalculateThermalConductivity(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, vwc As Double, ByVal satVWC As Double) As Double?()
            ' Dry density is passed as 0 here. Only the five-argument overload below supplies a
            ' real value, and the dry density graph is its caller in this class.
            Return ThermalCondProperties.CalculateThermalConductivity(svDataSource, Me, temperature, vwc, satVWC, 0)
        End Function

        Public Function CalculateThermalConductivity(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, vwc As Double, ByVal satVWC As Double, dryDensity As Double) As Double?()
            Return ThermalCondProperties.CalculateThermalConductivity(svDataSource, Me, temperature, vwc, satVWC, dryDensity)
        End Function

        ''' <summary>
        ''' Get the value of thermal conductivity
        ''' </summary>
        ''' <remarks>Since the result maybe array that contains all results of different components, so an array is returned. </remarks>
        Public Function CalculateThermalConductivity(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, dblSatVWC As Double) As Double?()
            ' This overload uses the stored Vwc, so Vwc.Value throws InvalidOperationException if
            ' Vwc was set to Nothing.
            Return ThermalCondProperties.CalculateThermalConductivity(svDataSource, Me, temperature, Vwc.Value, dblSatVWC, 0)
        End Function

        ''' <summary>
        ''' Get the value of volumetric heat capacity.
        ''' </summary>
        ''' <remarks>Since the result maybe array that contains all results of different components, so an array is returned. </remarks>
        Public Function CalculateHeatCapacity(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, vwc As Double, ByVal satVWC As Double, Optional currentSoil As OneSoil = Nothing) As Double?()
            ' currentSoil is optional and is passed on unchanged, Nothing included.
            Return SoilHCProperties.CalculateHeatCapacity(svDataSource, Me, temperature, vwc, satVWC, currentSoil)
        End Function

        ''' <summary>
        ''' Get the value of volumetric heat capacity
        ''' </summary>
        ''' <param name="svDataSource"></param>
        ''' <param name="temperature"></param>
        ''' <param name="dblSatVWC">Required for SVHeat-NL</param>
        ''' <returns></returns>
        Public Function CalculateHeatCapacity(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, ByVal dblSatVWC As Double, Optional currentSoil As OneSoil = Nothing) As Double?()
            ' It is the same as the overload above, except that the water content comes from
            ' Vwc.Value instead of a parameter.
            Return SoilHCProperties.CalculateHeatCapacity(svDataSource, Me, temperature, Vwc.Value, dblSatVWC, currentSoil)
        End Function

        ''' <summary>
        ''' This method can calculate the unfrozen water content value with the given parameters. 
        ''' </summary>
        ''' <param name="svDataSource">Soil data source</param>
        ''' <param name="temperature">The preset temperature. The unit of this temperature is the same as the selected unit within the software.</param>
        ''' <returns>UVWC value calculated under the given conditions. If the minimum UVWC defined is smaller than the value calculated by default method, then the default value is used. </returns>
        ''' <remarks></remarks>
        Public Function CalculateUVWC(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, vwc As Double, ByVal satVWC As Double, Optional currentSoil As OneSoil = Nothing) As Double
            ' This overload passes the caller's vwc and currentSoil. The one below uses the stored
            ' Vwc and always passes Nothing as the soil.
            Return SoilSFCCProperties.CalculateUVWC(svDataSource, Me, temperature, vwc, satVWC, currentSoil)
        End Function

        ''' <summary>
        ''' This method can calculate the unfrozen water content value with the given parameters. 
        ''' </summary>
        ''' <param name="svDataSource">Soil data source</param>
        ''' <param name="temperature">The preset temperature. The unit of this temperature is the same as the selected unit within the software.</param>
        ''' <returns>UVWC value calculated under the given conditions. If the minimum UVWC defined is smaller than the value calculated by default method, then the default value is used. </returns>
        Public Function CalculateUVWC(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, ByVal dblSatVWC As Double) As Double
            Return SoilSFCCProperties.CalculateUVWC(svDataSource, Me, temperature, Vwc.Value, dblSatVWC, Nothing)
        End Function

        ''' <summary>
        ''' This method can calculate the m2i value with the given parameters. 
        ''' </summary>
        ''' <returns>M2I value calculated under the given conditions.</returns>
        ''' <remarks></remarks>
        Public Function CalculateM2I(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, ByVal dblSatVWC As Double) As Double
            ' This uses the stored Vwc and passes Nothing as the soil. The overload below differs
            ' only in taking vwc and satVWC as parameters.
            Return SoilSFCCProperties.CalculateM2I(svDataSource, Me, temperature, Vwc.Value, dblSatVWC, Nothing)
        End Function

        ''' <summary>
        ''' This method can calculate the m2i value with the given parameters. 
        ''' </summary>     
        ''' <returns>M2I value calculated under the given conditions.</returns>
        ''' <remarks></remarks>
        Public Function CalculateM2I(svDataSource As SYMENIAFrontEndModelSource, temperature As Double, vwc As Double, ByVal satVWC As Double) As Double
            Return SoilSFCCProperties.CalculateM2I(svDataSource, Me, temperature, vwc, satVWC, Nothing)
        End Function


        ''' <summary>
        ''' To validate if the current saved data is complete
        ''' </summary>
        ''' <returns>True if it is valid. Otherwise, return false</returns>
        Public Function Validate(materialName As String) As Boolean
            ' Each of the four validations runs even after an earlier one fails, because they are
            ' separate If statements and not a short-circuit chain. The result is True only when
            ' all four pass.
            Dim isValid As Boolean = True
            If Not ThermalCondProperties.Validate(materialName) Then isValid = False
            If Not SoilHCProperties.Validate(materialName) Then isValid = False
            ' SFCC validation takes a second argument, which is passed here as Nothing.
            If Not SoilSFCCProperties.Validate(materialName, Nothing) Then isValid = False
            If Not SoilPermReductProperties.Validate(materialName) Then isValid = False
            Return isValid
        End Function

        ''' <summary>
        ''' If the material information is filled in different unit, this method will convert this information to a new selected unit.
        ''' </summary>
        ''' <param name="oldUnit">The current unit</param>
        ''' <param name="oldTimeUnit">The current unit for time used in flux. If there is no flux related information, just send Nothing here.</param>
        ''' <param name="newUnit">The new unit</param>
        ''' <param name="newTimeUnit">The new unit for time used in flux. If there is no flux related information, just send Nothing here.</param>
        ''' <remarks></remarks>
        Public Sub ConvertUnit(oldUnit As GeneralDEF.UNIT_TYPE, oldTimeUnit As String, newUnit As GeneralDEF.UNIT_TYPE, newTimeUnit As String)
            ' VB string equality treats Nothing and an empty string as equal, so callers without
            ' flux data can pass Nothing for both time units. When neither the unit system nor the
            ' time unit changes, the method returns before touching any nested object.
            If oldUnit = newUnit AndAlso oldTimeUnit = newTimeUnit Then
                Return
            End If
            ' metric is the target system. ConvertUnits receives only this flag and the value, not
            ' oldUnit.
            Dim metric As Boolean = (newUnit = GeneralDEF.UNIT_TYPE.METRIC)

            If oldUnit <> newUnit Then
                ' Temperature and density depend only on the unit system, so a change of time unit
                ' alone skips this block.
                If Not SoilFreezingPoint Is Nothing Then
                    SoilFreezingPoint = GeneralDEF.UNITS.ConvertUnits("temperature", metric, SoilFreezingPoint.Value)
                End If

                If Not PhaseEndTemperature Is Nothing Then
                    PhaseEndTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", metric, PhaseEndTemperature.Value)
                End If

                If Not SoilDryDensity Is Nothing Then
                    ' This writes _dryDensity directly and not through the setter, so this line
                    ' does not update the JohansenConductivity and JameNewmanHC copies. If the
                    ' cache was empty, the getter first fills it from a nested copy, and that
                    ' value is what gets converted.
                    _dryDensity = GeneralDEF.UNITS.ConvertUnits("density", metric, SoilDryDensity.Value)
                End If
            End If

            ' Flux is a velocity, so it changes with either the unit system or the time unit. Each
            ' slot of both four-slot arrays that is not Nothing is converted, with the old and new
            ' units passed explicitly.
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                For i As Integer = 0 To WaterFlux.Length - 1
                    If WaterFlux(i) IsNot Nothing Then
                        _waterFlux(i) = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, WaterFlux(i).Value, "", "")
                    End If
                Next
                For i As Integer = 0 To GasFlux.Length - 1
                    If GasFlux(i) IsNot Nothing Then
                        _gasFlux(i) = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, GasFlux(i).Value, "", "")
                    End If
                Next
            End If

            ' These nested conversions run whenever the early return was not taken, including when
            ' only the time unit changed. PermReductionProperties is not converted here.
            ThermalCondProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            SoilHCProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
            SoilSFCCProperties.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
        End Sub

        ''' <summary>
        ''' The method builds one thermal conductivity graph with SeriesNum series. influenceFactors
        ''' picks the x-axis and what changes between series: temperature with VWC per series, VWC
        ''' with temperature per series, or VWC with dry density per series. It returns Nothing when
        ''' a required bound is missing or any calculation returns Nothing. Any other influence
        ''' factor gives an empty graph source.
        ''' </summary>
        Public Function DrawGraphThermalConductivityData(svDataSource As SYMENIAFrontEndModelSource, tempFrom As Double?, tempTo As Double?, vwcFrom As Double?, vwcTo As Double?, influenceFactors As GRAPH_INFLUCE_FACTORS, graphNum As Integer, SeriesNum As Integer, currentSoil As OneSoil, Optional densityFrom As Double? = Nothing, Optional densityTo As Double? = Nothing, Optional atTemperature As Double? = Nothing) As SYMENIAGraphSource
            Dim graphSources As SYMENIAGraphSource = New SYMENIAGraphSource()
            Dim vTmps As List(Of Double) = New List(Of Double)()
            ' The unit labels for the axis titles and legends come from the model's current unit
            ' type and time unit.
            Dim strUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                   svDataSource.GlobalModelSettings.UnitS.time, "temperature", "")
            Dim ksatUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                    svDataSource.GlobalModelSettings.UnitS.time, "conductivity", "")
            Dim strDensityUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                   svDataSource.GlobalModelSettings.UnitS.time, "density", "")

            If influenceFactors = GRAPH_INFLUCE_FACTORS.Temperature Then
                Dim elemInfoCode As Integer

                ' Unlike the heat capacity, UVWC and m2i graphs, which return an empty graph
                ' source, a missing bound here returns Nothing, so callers must test for it.
                If tempFrom Is Nothing OrElse tempTo Is Nothing OrElse vwcFrom Is Nothing OrElse vwcTo Is Nothing Then
                    Return Nothing
                End If

                ' The x-values come from GenerateTemperatureList, so temperatures just below the
                ' freezing point are shifted down by the freezing point depression.
                Dim vTemps As List(Of Double) = GenerateTemperatureList(svDataSource, tempFrom, tempTo, graphNum)
                Dim dVWCPer As Double = 0

                ' For example, vwcFrom 0.1, vwcTo 0.4 and SeriesNum 4 give a step of 0.1 and
                ' series at VWC 0.1, 0.2, 0.3 and 0.4. With one series the step stays 0 and only
                ' vwcFrom is drawn.
                If SeriesNum > 1 Then
                    dVWCPer = (vwcTo - vwcFrom) / (SeriesNum - 1)
                End If

                For j As Integer = 0 To SeriesNum - 1
                    Dim vKsats As List(Of Double) = New List(Of Double)()
                    Dim dVWCValue As Double = vwcFrom + j * dVWCPer

                    For Each dTempValue As Double In vTemps
                        ' currentSoil supplies satVWC, so it must not be Nothing in this branch.
                        Dim vKsatValue = CalculateThermalConductivity(svDataSource, dTempValue, dVWCValue, currentSoil.SoilSettings_General.satVWC)
                        If vKsatValue Is Nothing Then
                            Return Nothing
                        End If

                        ' Element 0 of the result is plotted above the freezing point and element
                        ' 1 otherwise. If SoilFreezingPoint is Nothing, the lifted comparison is
                        ' Nothing, which If treats as False, so element 1 is used.
                        If dTempValue > SoilFreezingPoint Then
                            If vKsatValue(0) IsNot Nothing Then
                                vKsats.Add(vKsatValue(0))
                            End If
                        Else
                            If vKsatValue(1) IsNot Nothing Then
                                vKsats.Add(vKsatValue(1))
                            End If
                        End If
                    Next

                    ' Every series is added to the same graph source. Only the return code of the
                    ' last series decides whether the graph is finished.
                    elemInfoCode = SYMENIAGraphRoutines.GraphicsServer_Series(graphSources, graphNum, vTemps, vKsats, vTmps,
                                                                            False, "VWC=" & String.Format("{0:G4}", dVWCValue), 14, 1, j, "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)
                Next j

                ' If SeriesNum is 0 the loop never runs, elemInfoCode stays 0, and the graph
                ' source is returned unfinished.
                If (elemInfoCode > 0) Then
                    SYMENIAGraphRoutines.Graph_Finish_Specific(graphSources, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Temperature (" + strUnit + ")",
                                                              "Thermal Conductivity (" + ksatUnit + ")", "Temperature (" + strUnit + ")",
                                                              True, False, False, False, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0, 0, 0, 0, True, 0, 0, 0, 0, True, 0, 1, 1, 1,
                                                              "NUMBER", "NUMBER", "General", True, True, True, False, 1)
                End If
            ElseIf influenceFactors = GRAPH_INFLUCE_FACTORS.WaterContent Then
                Dim serialNumTemp As Integer

                If tempFrom Is Nothing OrElse tempTo Is Nothing OrElse vwcFrom Is Nothing OrElse vwcTo Is Nothing Then
                    Return Nothing
                End If

                Dim vTemps As List(Of Double) = New List(Of Double)()
                Dim vKsats As List(Of Double) = New List(Of Double)()

                ' Water content is the x-axis in this branch. vwcFrom 0.05, vwcTo 0.45 and
                ' graphNum 5 give a delta of 0.1 and points 0.05, 0.15, 0.25, 0.35 and 0.45. With
                ' a single point the delta falls back to 0.
                Dim delta As Double = If(graphNum > 1, (vwcTo - vwcFrom) / (graphNum - 1), 0.0)
                Dim dVWCValue As Double
                Dim dVWCPer As Double = 0

                ' In this branch dVWCPer is the temperature step between series. For example,
                ' tempFrom -10, tempTo 10 and SeriesNum 3 give series at -10, 0 and 10.
                If SeriesNum > 1 Then
                    dVWCPer = (tempTo - tempFrom) / (SeriesNum - 1)
                End If

                For j As Integer = 0 To SeriesNum - 1
                    Dim dTemp As Double = tempFrom + j * dVWCPer
                    ' Unlike the temperature branch, which makes new lists for each series, this
                    ' branch reuses the same two lists and clears them at the start of every
                    ' series.
                    vTemps.Clear()
                    vKsats.Clear()

                    For i As Integer = 0 To graphNum - 1
                        dVWCValue = vwcFrom + i * delta
                        ' vTemps holds water contents here, and they become the x-values of the
                        ' series.
                        vTemps.Add(dVWCValue)

                        Dim vKsatValue = CalculateThermalConductivity(svDataSource, dTemp, dVWCValue, currentSoil.SoilSettings_General.satVWC)
                        If vKsatValue Is Nothing Then
                            Return Nothing
                        End If

                        ' The temperature is fixed within a series, so one series plots either
                        ' element 0 or element 1 throughout.
                        If dTemp > SoilFreezingPoint Then
                            If vKsatValue(0) IsNot Nothing Then
                                vKsats.Add(vKsatValue(0))
                            End If
                        Else
                            If vKsatValue(1) IsNot Nothing Then
                                vKsats.Add(vKsatValue(1))
                            End If
                        End If
                    Next

                    ' The legend shows the series temperature with its unit, formatted to four
                    ' significant digits.
                    serialNumTemp = SYMENIAGraphRoutines.GraphicsServer_Series(graphSources, graphNum, vTemps, vKsats, vTmps,
                                                                 False, String.Format("{0:G4}", dTemp) + " " + strUnit, 14, 1, j,
                                                                 "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)
                Next
                If serialNumTemp > 0 Then
                    SYMENIAGraphRoutines.Graph_Finish_Specific(graphSources, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Water Content (%)",
                                                              "Thermal Conductivity (" + ksatUnit + ")", "",
                                                              True, False, False, False, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0, 0, 0, 0, True, 0, 0, 0, 0, True, 0, 1, 1, 1,
                                                              "NUMBER", "NUMBER", "General", True, True, True, False, 1)
                End If
            ElseIf influenceFactors = GRAPH_INFLUCE_FACTORS.DryDensity Then
                Dim serialNumTemp As Integer
                ' deltaDensity is the step in dry density between series. densityFrom must have a
                ' value, since densityFrom.Value is read for every point below.
                Dim deltaDensity As Double = 0
                If SeriesNum > 1 Then
                    deltaDensity = (densityTo - densityFrom) / (SeriesNum - 1)
                End If

                ' Temperature bounds are not checked in this branch. It uses atTemperature
                ' instead, which must have a value because .Value is read below.
                If vwcFrom Is Nothing OrElse vwcTo Is Nothing Then
                    Return Nothing
                End If

                Dim dTempValue As Double

                For j As Integer = 0 To SeriesNum - 1
                    Dim vTemps As List(Of Double) = New List(Of Double)()
                    Dim vKsats As List(Of Double) = New List(Of Double)()

                    For i As Integer = 0 To graphNum - 1
                        Dim dCurrentDensity As Double = densityFrom.Value + j * deltaDensity
                        ' dTempValue holds the current density here, not a temperature. After the
                        ' inner loop it supplies the series legend.
                        dTempValue = dCurrentDensity

                        'assume specific gravity here.
                        Dim specificGravityUsed = 2.7
                        ' Specific gravity falls back to 2.7 unless the general settings report a
                        ' valid one. It is replaced again below whenever this material has its own
                        ' dry density.
                        If currentSoil.SoilSettings_General.IsSpecificGravityValid() Then
                            specificGravityUsed = currentSoil.SoilSettings_General.SpecificGravity
                        End If
                        ' PW from the model settings is the divisor that turns a dry density into
                        ' a ratio in both formulas below.
                        Dim blkDensityUsed = svDataSource.GlobalModelSettings.ModelSettings.PW
                        If SoilDryDensity IsNot Nothing Then
                            ' Specific gravity is back-calculated from this material's dry
                            ' density. With dry density 1600, PW 1000 and satVWC 0.4, it is 1600 /
                            ' 1000 / 0.6 = 2.667.
                            specificGravityUsed = SoilDryDensity / blkDensityUsed / (1 - currentSoil.SoilSettings_General.satVWC)
                        End If

                        ' This is the maximum VWC for the series density, floored at 0.1. With
                        ' specific gravity 2.667, a density of 1600 gives 1 - 1600 / 1000 / 2.667
                        ' = 0.4. A density of 2600 gives about 0.025, which is raised to 0.1.
                        Dim newMaxVWC As Double = Math.Max(0.1, 1 - dCurrentDensity / blkDensityUsed / specificGravityUsed)
                        ' Each series spans vwcFrom up to its own maximum, so different densities
                        ' cover different x ranges. For example, vwcFrom 0.05, a maximum of 0.4
                        ' and graphNum 8 give a step of 0.05.
                        Dim deltaVWC = If(graphNum > 1, (newMaxVWC - vwcFrom) / (graphNum - 1), 0.0)
                        Dim dVWCValue = vwcFrom + i * deltaVWC
                        vTemps.Add(dVWCValue)

                        ' The density-specific maximum is passed as satVWC and the series density
                        ' as the dry density, which goes through the five-argument overload.
                        Dim vKsatValue = CalculateThermalConductivity(svDataSource, atTemperature.Value, dVWCValue, newMaxVWC, dCurrentDensity)
                        If vKsatValue Is Nothing Then
                            Return Nothing
                        End If

                        ' .Value is read on both sides, so atTemperature and SoilFreezingPoint
                        ' must be set. Because the temperature is fixed, the same element is
                        ' chosen for every point of every series.
                        If atTemperature.Value > SoilFreezingPoint.Value Then
                            If vKsatValue(0) IsNot Nothing Then
                                vKsats.Add(vKsatValue(0))
                            End If
                        Else
                            If vKsatValue(1) IsNot Nothing Then
                                vKsats.Add(vKsatValue(1))
                            End If
                        End If
                    Next

                    serialNumTemp = SYMENIAGraphRoutines.GraphicsServer_Series(graphSources, graphNum, vTemps, vKsats, vTmps,
                                                                 False, "Dry density =" & String.Format("{0:G4}", dTempValue) & " " & strDensityUnit, 14, 1, j,
                                                                 "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)
                Next

                If (serialNumTemp > 0) Then
                    ' The y-axis title includes atTemperature. The .Value calls above have already
                    ' required it to have a value.
                    SYMENIAGraphRoutines.Graph_Finish_Specific(graphSources, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Water Content (%)",
                                                              "Thermal Conductivity (" + ksatUnit + ") at temperature " & atTemperature & " (" + strUnit + ")", "",
                                                              True, False, False, False, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0, 0, 0, 0, True, 0, 0, 0, 0, True, 0, 1, 1, 1,
                                                              "NUMBER", "NUMBER", "General", True, True, True, False, 1)
                End If
            End If
            ' An unhandled influence factor, or a loop that never ran, returns the graph source as
            ' it stands.
            Return graphSources
        End Function

        ''' <summary>
        ''' Draws volumetric heat capacity Data graph.
        ''' </summary>
        ''' <param name="svDataSource">SYMENIAFrontEndModelSource object</param>
        ''' <remarks></remarks>
        Public Function DrawGraphHeatCapacityData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal tempFrom As Double?, ByVal tempTo As Double?, ByVal graphNum As Integer, ByVal SeriesNum As Integer, ByVal currentSoil As OneSoil) As SYMENIAGraphSource

            Dim elemInfoCode As Integer

            Dim graphSources As SYMENIAGraphSource = New SYMENIAGraphSource
            Dim strUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                   svDataSource.GlobalModelSettings.UnitS.time, "temperature", "")
            Dim vhcUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                  svDataSource.GlobalModelSettings.UnitS.time, "vhc", "")

            ' A missing bound or soil returns an empty graph source here, not Nothing.
            If tempFrom Is Nothing OrElse tempTo Is Nothing OrElse currentSoil Is Nothing Then
                Return graphSources
            End If

            Try
                Dim vTemps As List(Of Double) = New List(Of Double)()
                Dim vVHCs As List(Of Double) = New List(Of Double)()
                Dim vTmps As List(Of Double) = New List(Of Double)()

                ' The method is read from currentSoil's SVHeat settings, not from this instance.
                ' With laboratory data, the stored points are plotted directly and not calculated.
                If currentSoil.SoilSettings_SVHeat.SoilHCProperties.HCMethod = C_FORMULATION.LaboratoryData Then
                    ' At least two stored data points are needed; with fewer, the empty graph
                    ' source is returned.
                    If currentSoil.SoilData.HCte.Count < 2 Then Return graphSources
                    For i As Integer = 0 To currentSoil.SoilData.HCte.Count - 1
                        ' Points inside the inclusive range are kept. HCte and HCvhc are read with
                        ' the same index, so HCvhc must be at least as long as HCte.
                        If currentSoil.SoilData.HCte(i) >= tempFrom.Value AndAlso currentSoil.SoilData.HCte(i) <= tempTo.Value Then
                            vTemps.Add(currentSoil.SoilData.HCte(i))
                            vVHCs.Add(currentSoil.SoilData.HCvhc(i))
                        End If
                    Next
                    ' graphNum is replaced by the number of points kept, so for data input the
                    ' requested count is ignored.
                    graphNum = vTemps.Count
                Else
                    vTemps = GenerateTemperatureList(svDataSource, tempFrom, tempTo, graphNum)
                    For Each dTempValue In vTemps
                        ' Each point uses this material's Vwc and the soil's satVWC. Element 0 is
                        ' plotted above the soil's own freezing point and element 1 otherwise;
                        ' that freezing point is read with .Value.
                        Dim VHCValues = CalculateHeatCapacity(svDataSource, dTempValue, Vwc.Value, currentSoil.SoilSettings_General.satVWC, currentSoil)

                        If dTempValue > currentSoil.SoilSettings_SVHeat.SoilFreezingPoint.Value Then
                            vVHCs.Add(VHCValues(0))
                        Else
                            vVHCs.Add(VHCValues(1))
                        End If
                    Next
                End If
                elemInfoCode = SYMENIAGraphRoutines.GraphicsServer_Series(graphSources, graphNum, vTemps, vVHCs, vTmps,
                                                             False, "", 14, 1, 1, "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)

                If (elemInfoCode > 0) Then
                    SYMENIAGraphRoutines.Graph_Finish_Specific(graphSources, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Temperature (" + strUnit + ")",
                                                              "Volumetric Heat Capacity" + " (" + vhcUnit + ")", "",
                                                              False, False, False, False, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0, 0, 0, 0, True, 0, 0, 0, 0, True, 0, 1, 1, 1,
                                                              "NUMBER", "NUMBER", "General", True, True, True, False, 1)
                End If

                Return graphSources
            Catch ex As Exception
                ' Any failure, including a Nothing Vwc or freezing point, is rethrown as
                ' SVMaterialException. The message carries the full exception text, stack trace
                ' included.
                Throw New SVMaterialException("Error in graphing heat capacity: " + ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Draws Unfrozen water content graph for Tice and Andson method.
        ''' </summary>
        ''' <param name="svDataSource">SYMENIAFrontEndModelSource object</param>
        ''' <remarks></remarks>
        Public Function DrawGraphUVWCData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal tempFrom As Double?, ByVal tempTo As Double?, ByVal graphNum As Integer, ByVal SeriesNum As Integer, ByVal currentSoil As OneSoil) As SYMENIAGraphSource
            Dim elemInfoCode As Integer

            Dim graphSources As SYMENIAGraphSource = New SYMENIAGraphSource
            If tempFrom Is Nothing OrElse tempTo Is Nothing Then
                Return graphSources
            End If

            Dim strUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                   svDataSource.GlobalModelSettings.UnitS.time, "temperature", "")
            ' Only the label depends on the unit type. The plotted values come from CalculateUVWC
            ' and are not converted here.
            Dim uvcmUnit As String = "m^3/m^3"

            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                uvcmUnit = "ft^3/ft^3"
            End If

            Try
                Dim vTemps As List(Of Double) = GenerateTemperatureList(svDataSource, tempFrom, tempTo, graphNum)
                Dim vUVWCs As List(Of Double) = New List(Of Double)()
                Dim vTmps As List(Of Double) = New List(Of Double)()

                For Each dTempValue In vTemps
                    ' This calls SoilSFCCProperties directly with Nothing as the soil, so
                    ' currentSoil is used only for its satVWC and must not be Nothing.
                    vUVWCs.Add(SoilSFCCProperties.CalculateUVWC(svDataSource, Me, dTempValue, Vwc.Value, currentSoil.SoilSettings_General.satVWC, Nothing))
                Next

                elemInfoCode = SYMENIAGraphRoutines.GraphicsServer_Series(graphSources, graphNum, vTemps, vUVWCs, vTmps,
                                                             False, "", 13, 1, 1, "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)

                If (elemInfoCode > 0) Then
                    SYMENIAGraphRoutines.Graph_Finish_Specific(graphSources, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Temperature (" + strUnit + ")",
                                                              "Unfrozen Water Content(" + uvcmUnit + ")", "Temperature (" + strUnit + ")",
                                                              False, False, False, False, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0, 0, 0, 0, True, 0, 0, 0, 0, True, 0, 1, 1, 1,
                                                              "NUMBER", "NUMBER", "General", True, True, True, False, 1)
                End If

                Return graphSources
            Catch ex As Exception
                Throw New SVMaterialException("Error in graphing Tice Anderson UVWC: " + ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Draws Melt to Ince ratio  graph for Tice and Andson method.
        ''' </summary>
        ''' <param name="svDataSource">SYMENIAFrontEndModelSource object</param>
        ''' <remarks></remarks>
        Public Function DrawGraphM2IData(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal tempFrom As Double?, ByVal tempTo As Double?, ByVal graphNum As Integer, ByVal SeriesNum As Integer, ByVal currentSoil As OneSoil) As SYMENIAGraphSource
            Dim elemInfoCode As Integer

            Dim graphSources As SYMENIAGraphSource = New SYMENIAGraphSource
            If tempFrom Is Nothing OrElse tempTo Is Nothing Then
                Return graphSources
            End If

            Dim strUnit As String = GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource.GlobalModelSettings.UnitType,
                                                                   svDataSource.GlobalModelSettings.UnitS.time, "temperature", "")
            ' As with the UVWC graph, the label switches to the imperial form only when the
            ' model's unit type is IMPERIAL.
            Dim m2iUnit As String = "m^3/m^3-C"
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                m2iUnit = "ft^3/ft^3-F"
            End If

            Try
                Dim vTemps As List(Of Double) = GenerateTemperatureList(svDataSource, tempFrom, tempTo, graphNum)
                Dim vM2Is As List(Of Double) = New List(Of Double)()
                Dim vTmps As List(Of Double) = New List(Of Double)()
                For Each dTempValue In vTemps
                    ' Unlike the UVWC graph, this passes currentSoil through to CalculateM2I.
                    vM2Is.Add(SoilSFCCProperties.CalculateM2I(svDataSource, Me, dTempValue, Vwc.Value, currentSoil.SoilSettings_General.satVWC, currentSoil))
                Next

                elemInfoCode = SYMENIAGraphRoutines.GraphicsServer_Series(graphSources, graphNum, vTemps, vM2Is, vTmps,
                                                             False, "", 13, 1, 1, "", 0, 0, 0, 0, 1, 2, GeneralDEF.UNIT_TYPE.METRIC)

                If (elemInfoCode > 0) Then
                    SYMENIAGraphRoutines.Graph_Finish_Specific(graphSources, SYMENIAGraphSource.AXISTYPEOPTION.NONE, 16, "", "Temperature (" + strUnit + ")",
                                                              "m2i (" + m2iUnit + ")", "Temperature (" + strUnit + ")",
                                                              False, False, False, False, 10, 1, 1, 10, 1, 1, 10, 1, 1, 10, "", True, 0, 0, 0, 0, True, 0, 0, 0, 0, True, 0, 1, 1, 1,
                                                              "NUMBER", "NUMBER", "General", True, True, True, False, 1)
                End If

                Return graphSources
            Catch ex As Exception
                Throw New SVMaterialException("Error in graphing Tice Anderson m2i: " + ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' Generate the list of temperatures used when drawing the graph.
        ''' </summary>
        ''' <param name="svDataSource"></param>
        ''' <param name="tempFrom"></param>
        ''' <param name="tempTo"></param>
        ''' <param name="serialNum"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GenerateTemperatureList(ByVal svDataSource As SYMENIAFrontEndModelSource, tempFrom As Double, tempTo As Double, serialNum As Integer) As List(Of Double)
            ' The method builds serialNum evenly spaced temperatures from tempFrom to tempTo and
            ' moves the ones that fall just below the freezing point further down.
            Dim vTmps As List(Of Double) = New List(Of Double)()
            Dim temploc As Double = TEP
            Dim tempFreezeDepression As Double = TEF

            Dim inputTempPerDif As Double
            ' One point gives a step of 0 and a single tempFrom. A serialNum of 0 divides by -1,
            ' but the loop then runs zero times, so the list is empty.
            If serialNum = 1 Then
                inputTempPerDif = 0
            Else
                inputTempPerDif = (tempTo - tempFrom) / (serialNum - 1)
            End If

            ' TEF and TEP are Celsius differences, so imperial models scale them by 1.8 with no
            ' offset. -0.5 becomes -0.9 and -0.01 becomes -0.018.
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                temploc *= 1.8
                tempFreezeDepression *= 1.8
            End If

            For i As Integer = 0 To serialNum - 1
                Dim dCurTemp = tempFrom + i * inputTempPerDif
                Dim dTempValue = dCurTemp

                ' A point strictly between freezing point plus temploc and the freezing point is
                ' lowered by the depression. Metric example with freezing point 0, tempFrom -1,
                ' tempTo 1 and serialNum 9: -0.25 becomes -0.26, while -0.5 (on the bound) and 0
                ' (not below) stay as they are.
                If dTempValue < Me.SoilFreezingPoint.Value Then
                    If dTempValue > (Me.SoilFreezingPoint.Value + temploc) Then
                        dTempValue = dTempValue + tempFreezeDepression
                        vTmps.Add(dTempValue)
                        Continue For
                    End If
                End If

                ' Every other point is added unchanged, so for a positive serialNum the list
                ' always holds serialNum values.
                vTmps.Add(dCurTemp)
            Next

            Return vTmps
        End Function

#Region "Obsolete properties"

        ''' <summary>
        ''' This legacy setter maps five method names to COND_METHOD, and any other string leaves
        ''' the current method unchanged. The empty getter returns Nothing, so XmlSerializer writes
        ''' no element for it, and the value only moves from old files into the nested object.
        ''' </summary>
        Public Property condMethod As String
            Get
            End Get
            Set(value As String)
                If value = "None" Then
                    ThermalCondProperties.CondMethod = COND_METHOD.None
                ElseIf value = "ConstantExpression" Then
                    ThermalCondProperties.CondMethod = COND_METHOD.ConstantExpression
                ElseIf value = "LaboratoryData" Then
                    ThermalCondProperties.CondMethod = COND_METHOD.LaboratoryData
                ElseIf value = "deVries" Then
                    ThermalCondProperties.CondMethod = COND_METHOD.deVries
                ElseIf value = "Johansen" Then
                    ThermalCondProperties.CondMethod = COND_METHOD.Johansen
                End If
            End Set
        End Property


        ''' <summary>
        ''' A positive number is copied into the constant conductivity only when none is set yet, so
        ''' a value already present wins over the legacy one.
        ''' </summary>
        Public Property ksatUser As String
            Get
            End Get
            Set(value As String)
                If (Validator.ValidateNonNegativeNumber(value)) AndAlso CType(value, Double) > 0 Then
                    If ThermalCondProperties.ConstantConduct.UnfrozenLamba Is Nothing Then
                        ThermalCondProperties.ConstantConduct.UnfrozenLamba = CType(value, Double)
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' This follows the same rule as ksatUser: the value must be positive and the target must
        ''' still be Nothing.
        ''' </summary>
        Public Property FrozenLamba As String
            Get
            End Get
            Set(value As String)
                If (Validator.ValidateNonNegativeNumber(value)) AndAlso CType(value, Double) > 0 Then
                    If ThermalCondProperties.ConstantConduct.FrozenLamba Is Nothing Then
                        ThermalCondProperties.ConstantConduct.FrozenLamba = CType(value, Double)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The expression is copied only when none is stored yet. The string is not checked, so an
        ''' empty string is accepted.
        ''' </summary>
        Public Property kunsatExpression As String
            Get
            End Get
            Set(value As String)
                If ThermalCondProperties.ExpressionConductivity.Expression Is Nothing Then
                    ThermalCondProperties.ExpressionConductivity.Expression = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' value &gt; 0 compares a String with an Integer through VB's implicit conversion. The
        ''' string is then assigned to a numeric property the same way, and only when the target is
        ''' still Nothing.
        ''' </summary>
        Public Property Lbs As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso value > 0 Then
                    If ThermalCondProperties.DevriesConductivity.SolidConductivity Is Nothing Then
                        ThermalCondProperties.DevriesConductivity.SolidConductivity = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' This follows the same pattern as Lbs, for the liquid conductivity.
        ''' </summary>
        Public Property Lbw As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso value > 0 Then
                    If ThermalCondProperties.DevriesConductivity.LiquidConductivity Is Nothing Then
                        ThermalCondProperties.DevriesConductivity.LiquidConductivity = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' This follows the same pattern as Lbs, for the dry air conductivity.
        ''' </summary>
        Public Property Lbadry As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso value > 0 Then
                    If ThermalCondProperties.DevriesConductivity.DryAirConductivity Is Nothing Then
                        ThermalCondProperties.DevriesConductivity.DryAirConductivity = value
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' Unlike the conductivity setters above, these Johansen values overwrite whatever is
        ''' already stored, as long as the string is a positive number.
        ''' </summary>
        Public Property qartzContent As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso CType(value, Double) > 0 Then
                    _thermCondProperties.JohansenConductivity.SoilQuartzContent = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' This follows the overwrite rule of qartzContent, for the Johansen solid conductivity.
        ''' </summary>
        Public Property solidLamba As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso CType(value, Double) > 0 Then
                    _thermCondProperties.JohansenConductivity.SolidConductivity = value
                End If
            End Set
        End Property


        ''' <summary>
        ''' The string is assigned straight to the nested property without any check, and any
        ''' conversion follows VB's implicit rules.
        ''' </summary>
        Public Property IsNaturalSoil As String
            Get
            End Get
            Set(value As String)
                _thermCondProperties.JohansenConductivity.IsNaturalSoil = value
            End Set
        End Property

        Public Property isCoarseSoil As String
            Get
            End Get
            Set(value As String)
                _thermCondProperties.JohansenConductivity.IsCoarse = value
            End Set
        End Property

        ''' <summary>
        ''' The value is held in _satVWC and the flag is raised. Nothing reaches the general
        ''' settings until CopyOldsatVWC runs, and a value of zero or less is ignored.
        ''' </summary>
        Public Property soilPorosity As String
            Get
                'Fetching porosity from FE model properties is not allowed
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso SVFlux.SOIL_SVFLUX.ParseStoredDouble(value) > 0 Then
                    _satVWC = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value)
                    _SVMContainssatVWC = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' This goes through the SoilDryDensity setter, so the cache and both nested copies receive
        ''' the legacy value, overwriting any value already set.
        ''' </summary>
        Public Property Dry_Density As String
            Get
                'Fetching from FE model settings is not allowed
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso CType(value, Double) > 0 Then
                    SoilDryDensity = CType(value, Double)
                End If
            End Set
        End Property


        ''' <summary>
        ''' The JameNewman solid heat capacity is filled only when it is still Nothing and the
        ''' string is a positive number.
        ''' </summary>
        Public Property cs As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso CType(value, Double) > 0 Then
                    If SoilHCProperties.JameNewmanHC.SolidHC Is Nothing Then
                        SoilHCProperties.JameNewmanHC.SolidHC = CType(value, Double)
                    End If
                End If
            End Set
        End Property


        ''' <summary>
        ''' This follows the same fill-only-if-empty rule, for the constant frozen heat capacity.
        ''' </summary>
        Public Property frozenVHC As String
            Get
            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso CType(value, Double) > 0 Then
                    If SoilHCProperties.ConstantHC.FrozenSoilVHC Is Nothing Then
                        SoilHCProperties.ConstantHC.FrozenSoilVHC = CType(value, Double)
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' This follows the same fill-only-if-empty rule, for the constant unfrozen heat capacity.
        ''' </summary>
        Public Property unfrozenVHC As String
            Get

            End Get
            Set(value As String)
                If Validator.ValidateNonNegativeNumber(value) AndAlso CType(value, Double) > 0 Then
                    If SoilHCProperties.ConstantHC.UnfrozenSoilVHC Is Nothing Then
                        SoilHCProperties.ConstantHC.UnfrozenSoilVHC = CType(value, Double)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' XmlElement maps the stored element name SatVWC onto this property. If both this and
        ''' soilPorosity appear, whichever is read later sets _satVWC.
        ''' </summary>
        <XmlElement("SatVWC")>
        Public Property saturated_VWCFromSVM As String
            Get

            End Get
            Set(value As String)
                ' An empty string, or a value that parses to zero or less, is ignored and leaves
                ' the flag as it was.
                If value <> "" AndAlso SVFlux.SOIL_SVFLUX.ParseStoredDouble(value) > 0 Then
                    'If this is from SVM v207-300, this value is provided by SVM, remember, still do not use when operating on the Materials tab in SVHeat
                    _satVWC = SVFlux.SOIL_SVFLUX.ParseStoredDouble(value)
                    _SVMContainssatVWC = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' only after the other import read in, that it is okay to copy sat VWC from SVM to General settings
        ''' </summary>
        ''' <param name="theMaterialGeneral">the saturated VWC for a soil in the Material General props</param>
        ''' <remarks> Backwards compatability in case we need the sat VWC from SVM (for materials created in SVM 3.0.1)</remarks>
        Public Sub CopyOldsatVWC(ByVal theMaterialGeneral As SOIL_GENERAL)
            ' This must be called after deserialization has run the legacy setters. Clearing the
            ' flag makes a second call do nothing until another legacy value is read.
            If _SVMContainssatVWC Then
                'when there is a value now is when we can copy it over                               
                theMaterialGeneral.satVWC = _satVWC
                _SVMContainssatVWC = False
            End If
        End Sub

#End Region

        ''' <summary>
        ''' For Visitor pattern.
        ''' </summary>
        ''' <param name="visitor">The visitor object</param>
        ''' <remarks></remarks>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            ' This is double dispatch: the visitor's Visit overload for SOIL_SVHEAT handles this
            ' instance.
            visitor.Visit(Me)
        End Sub

    End Class

End Namespace
