' Holds the phase and mass-volume parameters of a bitumen-bearing tailings soil and fills in the
' whole set from a partial set of user inputs. Boolean flags record which inputs were supplied.
' getCombinationTailings turns those flags into a key such as "12ab", and Calc_VolumeMassTailings
' uses the key to solve for the missing ratio or specific gravity. CoreVolumeMassTailings then
' derives contents, densities, unit weights, masses and volumes and writes them back to the public
' fields. CalculateTailings runs this chain in a fixed order, converting imperial values to metric
' before the formulas and back after them; textResultsTailings formats the fields as a report, and
' GetBitumenFromDB reloads inputs and flags by soil GUID.
Option Explicit On
Option Strict On

Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials


    ''' <summary>
    ''' Collection of bitumen parameters
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class Bitumen 'implements Visitor pattern
        Implements AcceptsVisitors

#Region "Constants"

        ''' <summary>
        ''' Water specific gravity used to build the 1000 kg/m³ water density in
        ''' Calc_VolumeMassTailings, and stored as SpecificGravityWater by CoreVolumeMassTailings.
        ''' </summary>
        Private Const Gw As Double = 1 'specific gravity of water

#End Region

#Region "Public/Private Fields"
        ''' <summary>
        ''' Key passed to DBController.GetBitumen when loading stored inputs; set by the
        ''' two-argument constructor or the SoilGUID property.
        ''' </summary>
        Private _SoilGUID As Guid = System.Guid.Empty
        Private _SoilID As String = ""

        ''' <summary>
        ''' Master switch: Validated returns False while this is False, whatever the input values
        ''' are.
        ''' </summary>
        Public isTailings As Boolean
        ''' <summary>
        ''' Each is* flag marks one input as user-supplied. getCombinationTailings reads them, in a
        ''' fixed order, to build the key that selects the solving case.
        ''' </summary>
        Public isBitumenContent, isFineContent, isSandContent As Boolean
        Public isSandFineRatio, isFineWaterRatio, isFineBitumenContent As Boolean
        Public isSpecificGravitySand, isSpecificGravityFine, isSpecificGravityBitumen As Boolean
        Public isTotalMass As Boolean

        ''' <summary>
        ''' Contents and ratios are fractions, not percentages: textResultsTailings multiplies them
        ''' by 100 for display, so 0.05 prints as 5.0 %.
        ''' </summary>
        Public BitumenContent As Double
        ''' <summary>
        ''' The *Mining fields are fractions of total mass, water included, as worked out in
        ''' CoreVolumeMassTailings. The plain contents are fractions of solids mass.
        ''' </summary>
        Public BitumenContentMining As Double
        Public FineContent As Double
        Public FineContentMining As Double
        Public SandContent As Double
        Public SandContentMining As Double

        ''' <summary>
        ''' SandFineRatio and SandContent are kept consistent by getCombinationTailings: SFR = sd /
        ''' (1 − sd), so sd 0.75 gives SFR 3.
        ''' </summary>
        Public SandFineRatio As Double
        Public FineWaterRatio As Double
        Public FineBitumenContent As Double

        ''' <summary>
        ''' Densities are kg/m³ while the formulas run. toImperialTailings switches them to lb/ft³
        ''' afterwards for non-metric soils.
        ''' </summary>
        Public BitumenDensity As Double
        Public FineDensity As Double
        Public FineBitumenDensity As Double
        Public MineralDensity As Double
        Public SandDensity As Double
        Public SolidDensity As Double
        Public WaterDensity As Double

        Public GasContent As Double
        Public SolidConcentration As Double
        Public SolidContentMining As Double

        ''' <summary>
        ''' Dimensionless specific gravities; each is its density divided by the 1000 kg/m³ water
        ''' density.
        ''' </summary>
        Public SpecificGravityBitumen As Double
        Public SpecificGravityFine As Double
        Public SpecificGravityFineBitumen As Double
        Public SpecificGravityMineral As Double
        Public SpecificGravitySand As Double
        Public SpecificGravityWater As Double

        ''' <summary>
        ''' Unit weights are density × 9.81 / 1000, so kN/m³ in metric. For non-metric soils
        ''' toImperialTailings rescales them for the lb/ft³ report.
        ''' </summary>
        Public UnitWeightBitumen As Double
        Public UnitWeightDry As Double
        Public UnitWeightFine As Double
        Public UnitWeightFineBitumen As Double
        Public UnitWeightMineral As Double
        Public UnitWeightSand As Double
        Public UnitWeightWater As Double
        Public UnitWeightSolid As Double

        ''' <summary>
        ''' Void ratios of the fines, sand and fines-plus-bitumen fractions, computed from the soil
        ''' void ratio in CoreVolumeMassTailings.
        ''' </summary>
        Public FineVoidRatio As Double
        Public SandVoidRatio As Double
        Public FineBitumenVoidRatio As Double
        Public VolumeConcentration As Double

        Public WaterContentMining As Double

        ''' <summary>
        ''' Masses are derived from TotalMass. The report prints them only when isTotalMass is set.
        ''' </summary>
        Public TotalMass As Double
        Public MassWater As Double
        Public MassBitumen As Double
        Public MassFine As Double
        Public MassFineBitumen As Double
        Public MassSand As Double
        Public MassSolid As Double
        Public MassMineral As Double

        ''' <summary>
        ''' Volumes follow from the solids mass and dry density, so they scale with TotalMass.
        ''' </summary>
        Public TotalVolume As Double
        Public VolumeGas As Double
        Public VolumeWater As Double
        Public VolumeBitumen As Double
        Public VolumeFine As Double
        Public VolumeFineBitumen As Double
        Public VolumeSand As Double
        Public VolumeVoid As Double
        Public VolumeSolid As Double
        Public VolumeMineral As Double

        ''' <summary>
        ''' Key built from the is* flags, e.g. "12ab". Only the fifteen keys listed in
        ''' Calc_VolumeMassTailings lead to a calculation.
        ''' </summary>
        Public theCombinationTailings As String
        ''' <summary>
        ''' Set by Calc_VolumeMassTailings: True only when the key matched a case and the core
        ''' calculation ran.
        ''' </summary>
        Public calSuccessTailings As Boolean

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Leaves the GUID empty and the ID blank, so GetBitumenFromDB has no soil to look up until
        ''' SoilGUID is set.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Binds the parameters to a soil. The GUID is later the lookup key for GetBitumenFromDB.
        ''' </summary>
        Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
            Me._SoilGUID = sGUID
            Me._SoilID = sID
        End Sub

        ''' <summary>
        ''' Copy constructor; every field, including the private GUID and ID, comes from s through
        ''' MemberCopy.
        ''' </summary>
        Public Sub New(ByVal s As Bitumen)
            MemberCopy(s)
        End Sub

#End Region ' Constructor

#Region " MemberCopy "

        ''' <summary>
        ''' Copies every field of another Bitumen into this one, including the derived results, the
        ''' key and the success flag. All fields are value types or strings, so the two objects
        ''' share no mutable state afterwards.
        ''' </summary>
        Public Sub MemberCopy(ByVal obj As Object)
            ' DirectCast throws InvalidCastException if obj is not a Bitumen, and a Nothing
            ' argument fails on the first field access.
            Dim s As Bitumen = DirectCast(obj, Bitumen)

            ' copy properties
            Me._SoilGUID = s._SoilGUID
            Me._SoilID = s._SoilID

            'tailing
            Me.isTailings = s.isTailings
            Me.isBitumenContent = s.isBitumenContent
            Me.isFineContent = s.isFineContent
            Me.isSandContent = s.isSandContent
            Me.isSandFineRatio = s.isSandFineRatio
            Me.isFineWaterRatio = s.isFineWaterRatio
            Me.isFineBitumenContent = s.isFineBitumenContent
            Me.isSpecificGravitySand = s.isSpecificGravitySand
            Me.isSpecificGravityFine = s.isSpecificGravityFine
            Me.isSpecificGravityBitumen = s.isSpecificGravityBitumen
            Me.isTotalMass = s.isTotalMass

            Me.BitumenContent = s.BitumenContent
            Me.BitumenContentMining = s.BitumenContentMining
            Me.FineContent = s.FineContent
            Me.FineContentMining = s.FineContentMining
            Me.SandContent = s.SandContent
            Me.SandContentMining = s.SandContentMining

            Me.SandFineRatio = s.SandFineRatio
            Me.FineWaterRatio = s.FineWaterRatio
            Me.FineBitumenContent = s.FineBitumenContent

            Me.BitumenDensity = s.BitumenDensity
            Me.FineDensity = s.FineDensity
            Me.FineBitumenDensity = s.FineBitumenDensity
            Me.MineralDensity = s.MineralDensity
            Me.SandDensity = s.SandDensity
            Me.SolidDensity = s.SolidDensity
            Me.WaterDensity = s.WaterDensity

            Me.GasContent = s.GasContent
            Me.SolidConcentration = s.SolidConcentration
            Me.SolidContentMining = s.SolidContentMining


            Me.SpecificGravityBitumen = s.SpecificGravityBitumen
            Me.SpecificGravityFine = s.SpecificGravityFine
            Me.SpecificGravityFineBitumen = s.SpecificGravityFineBitumen
            Me.SpecificGravityMineral = s.SpecificGravityMineral
            Me.SpecificGravitySand = s.SpecificGravitySand
            Me.SpecificGravityWater = s.SpecificGravityWater

            Me.UnitWeightBitumen = s.UnitWeightBitumen
            Me.UnitWeightDry = s.UnitWeightDry
            Me.UnitWeightFine = s.UnitWeightFine
            Me.UnitWeightFineBitumen = s.UnitWeightFineBitumen
            Me.UnitWeightMineral = s.UnitWeightMineral
            Me.UnitWeightSand = s.UnitWeightSand
            Me.UnitWeightWater = s.UnitWeightWater
            Me.UnitWeightSolid = s.UnitWeightSolid

            Me.FineVoidRatio = s.FineVoidRatio
            Me.SandVoidRatio = s.SandVoidRatio
            Me.FineBitumenVoidRatio = s.FineBitumenVoidRatio
            Me.VolumeConcentration = s.VolumeConcentration

            Me.WaterContentMining = s.WaterContentMining

            Me.TotalMass = s.TotalMass
            Me.MassWater = s.MassWater
            Me.MassBitumen = s.MassBitumen
            Me.MassFine = s.MassFine
            Me.MassFineBitumen = s.MassFineBitumen
            Me.MassSand = s.MassSand
            Me.MassSolid = s.MassSolid
            Me.MassMineral = s.MassMineral

            Me.TotalVolume = s.TotalVolume
            Me.VolumeGas = s.VolumeGas
            Me.VolumeWater = s.VolumeWater
            Me.VolumeBitumen = s.VolumeBitumen
            Me.VolumeFine = s.VolumeFine
            Me.VolumeFineBitumen = s.VolumeFineBitumen
            Me.VolumeSand = s.VolumeSand
            Me.VolumeVoid = s.VolumeVoid
            Me.VolumeSolid = s.VolumeSolid
            Me.VolumeMineral = s.VolumeMineral

            Me.theCombinationTailings = s.theCombinationTailings
            Me.calSuccessTailings = s.calSuccessTailings

        End Sub

#End Region ' MemberCopy

#Region "Validate"
        ''' <summary>
        '''Checks to see if the parameters have been validated.
        ''' </summary>
        ''' <remarks></remarks>
        Public Function Validated() As Boolean

            ' An unflagged object is never valid, even with good numbers in every input.
            If Me.isTailings = False Then
                Return False
            End If

            ' Only the ten user inputs are checked, not the derived fields. Each must pass
            ' Validator.IsValidDouble whether or not its flag is set.
            If Not Validator.IsValidDouble(Me.BitumenContent) Then Return False
            If Not Validator.IsValidDouble(Me.FineContent) Then Return False
            If Not Validator.IsValidDouble(Me.SandContent) Then Return False
            If Not Validator.IsValidDouble(Me.FineWaterRatio) Then Return False
            If Not Validator.IsValidDouble(Me.SpecificGravitySand) Then Return False
            If Not Validator.IsValidDouble(Me.SpecificGravityFine) Then Return False
            If Not Validator.IsValidDouble(Me.SpecificGravityBitumen) Then Return False
            If Not Validator.IsValidDouble(Me.SandFineRatio) Then Return False
            If Not Validator.IsValidDouble(Me.FineBitumenContent) Then Return False
            If Not Validator.IsValidDouble(Me.TotalMass) Then Return False

            Return True

        End Function
#End Region 'Validate

#Region "InitializeTailings"
        ''' <summary>
        ''' Returns the object to the "no tailings data" state: all input flags off, numbers zero,
        ''' an empty key and no success. The soil GUID and ID are left untouched, so the object
        ''' stays bound to its soil.
        ''' </summary>
        Public Sub InitializeTailings()


            Me.isTailings = False
            Me.isBitumenContent = False
            Me.isFineContent = False
            Me.isSandContent = False
            Me.isFineWaterRatio = False
            Me.isSpecificGravitySand = False
            Me.isSpecificGravityFine = False
            Me.isSpecificGravityBitumen = False
            Me.isSandFineRatio = False
            Me.isFineBitumenContent = False
            Me.isTotalMass = False

            Me.BitumenContent = 0
            Me.FineContent = 0
            Me.SandContent = 0
            Me.FineWaterRatio = 0
            Me.FineBitumenContent = 0
            Me.SandFineRatio = 0
            Me.SpecificGravitySand = 0
            Me.SpecificGravityFine = 0
            Me.SpecificGravityBitumen = 0
            Me.FineContentMining = 0
            Me.SandContentMining = 0
            Me.BitumenDensity = 0
            Me.FineDensity = 0
            Me.FineBitumenDensity = 0
            Me.MineralDensity = 0
            Me.SandDensity = 0
            Me.SolidDensity = 0
            Me.WaterDensity = 0
            Me.GasContent = 0
            Me.SolidConcentration = 0
            Me.SolidContentMining = 0
            Me.SpecificGravityFineBitumen = 0
            Me.SpecificGravityMineral = 0
            Me.SpecificGravityWater = 0
            Me.UnitWeightBitumen = 0
            Me.UnitWeightDry = 0
            Me.UnitWeightFine = 0
            Me.UnitWeightFineBitumen = 0
            Me.UnitWeightMineral = 0
            Me.UnitWeightSand = 0
            Me.UnitWeightWater = 0
            Me.UnitWeightSolid = 0
            Me.FineVoidRatio = 0
            Me.SandVoidRatio = 0
            Me.VolumeConcentration = 0
            Me.WaterContentMining = 0
            Me.TotalMass = 0
            Me.MassWater = 0
            Me.MassBitumen = 0
            Me.MassFine = 0
            Me.MassFineBitumen = 0
            Me.MassSand = 0
            Me.MassSolid = 0
            Me.MassMineral = 0
            Me.TotalVolume = 0
            Me.VolumeGas = 0
            Me.VolumeWater = 0
            Me.VolumeBitumen = 0
            Me.VolumeFine = 0
            Me.VolumeFineBitumen = 0
            Me.VolumeSand = 0
            Me.VolumeVoid = 0
            Me.VolumeMineral = 0
            ' An empty key matches no case in Calc_VolumeMassTailings, so a calculation run
            ' straight after this reports failure.
            Me.theCombinationTailings = ""
            Me.calSuccessTailings = False

        End Sub

#End Region

#Region "tailings("

        ''' <summary>
        ''' Calculates phases
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub CalculateTailings(ByVal oneSoil As OneSoil)
            ' Carrier objects for the soil's general phase values and for this object's tailings
            ' inputs. Their fields are read once by Calc_VolumeMassTailings.
            Dim mCore_Input As InputsFromSoils = New InputsFromSoils
            Dim mCore As InputsFromTailings = New InputsFromTailings
            ' Without general soil settings there is no void ratio, specific gravity or water
            ' content to work from, so nothing is changed.
            If oneSoil Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then Exit Sub
            ' Must run before the formulas: they assume kg, m³ and a 1000 kg/m³ water density, so
            ' stored imperial values are brought to metric first.
            Call toMetricTailings(oneSoil)


            ' Builds the key and also fills companion inputs (SandContent from SandFineRatio,
            ' FineWaterRatio from FineBitumenContent and the reverse). It therefore has to run
            ' before mCore is loaded from the fields below.
            Call getCombinationTailings(oneSoil)


            ' Void ratio, soil specific gravity, saturated volumetric water content as n, solid
            ' content, saturation and water content are passed on unchanged. They are ratios, so
            ' no unit conversion is needed.
            mCore_Input.e = oneSoil.SoilSettings_General.VoidRatio
            mCore_Input.Gs = oneSoil.SoilSettings_General.SpecificGravity
            mCore_Input.n = oneSoil.SoilSettings_General.satVWC
            mCore_Input.s = oneSoil.SoilSettings_General.SolidContent
            mCore_Input.Sr = oneSoil.SoilSettings_General.Saturation.Value
            mCore_Input.w = oneSoil.SoilSettings_General.WaterContent.Value

            ' Imperial soils store densities in lb/ft³; multiplying by the lb/ft³-to-kg/m³ factor
            ' makes rho and rho_d kg/m³ like the rest of the calculation. Metric soils use the
            ' value as stored, or 0 when it is empty.
            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                mCore_Input.rho = oneSoil.SoilSettings_General.TotalDensity.Value * 16.01849937438965
                mCore_Input.rho_d = oneSoil.SoilSettings_General.DryDensity.Value * 16.01849937438965 'kg/m3
            Else
                mCore_Input.rho = oneSoil.SoilSettings_General.TotalDensity.GetValueOrDefault()
                mCore_Input.rho_d = oneSoil.SoilSettings_General.DryDensity.GetValueOrDefault()
            End If

            ' Snapshot of the inputs after getCombinationTailings has filled the companion values,
            ' so the calculation sees both members of each pair.
            mCore.b = Me.BitumenContent
            mCore.f = Me.FineContent
            mCore.sd = Me.SandContent
            mCore.SFR = Me.SandFineRatio
            mCore.FWR = Me.FineWaterRatio
            mCore.fb = Me.FineBitumenContent
            mCore.Gsd = Me.SpecificGravitySand
            mCore.Gf = Me.SpecificGravityFine
            mCore.Gb = Me.SpecificGravityBitumen
            mCore.M = Me.TotalMass

            ' Overwrites this object's fields with the derived results only when the key is a
            ' known case. Otherwise it only sets calSuccessTailings to False and leaves the fields
            ' as they are.
            Call Calc_VolumeMassTailings(Me.theCombinationTailings, mCore_Input, mCore)

            ' Turns the metric results back into the soil's own units so textResultsTailings can
            ' label them lb and ft³.
            Call toImperialTailings(oneSoil)

            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                mCore_Input.rho = oneSoil.SoilSettings_General.TotalDensity.Value * 0.06247299909591675 '1 kg/m3 = 0.06247299909591675 lb/ft3
                mCore_Input.rho_d = oneSoil.SoilSettings_General.DryDensity.Value * 0.06247299909591675
            End If

        End Sub

#Region "GetData From"
        ''' <summary>
        ''' Convert unit for Tailings
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <remarks></remarks>
        Private Sub toMetricTailings(ByVal oneSoil As OneSoil)
            ' Rescales stored values in place from imperial to metric: masses to kg, densities to
            ' kg/m³, volumes to m³, unit weights to kN/m³. Calling it twice would rescale twice,
            ' so it belongs only at the start of CalculateTailings.
            If oneSoil Is Nothing Then Exit Sub

            ' Metric soils pass through untouched.
            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' TotalMass is converted only when the user supplied it. An unflagged mass is left
                ' as stored.
                If Me.isTotalMass Then
                    Me.TotalMass *= 0.4535999894142151
                End If

                ' Derived results from an earlier run are also converted. Together with
                ' toImperialTailings at the end, this keeps their units consistent across repeated
                ' calls.
                Me.SolidConcentration *= 16.01849937438965
                Me.BitumenDensity *= 16.01849937438965
                Me.FineBitumenDensity *= 16.01849937438965
                Me.FineDensity *= 16.01849937438965
                Me.MassBitumen *= 0.4535999894142151
                Me.MassFine *= 0.4535999894142151
                Me.MassFineBitumen *= 0.4535999894142151
                Me.MassMineral *= 0.4535999894142151
                Me.MassSand *= 0.4535999894142151
                Me.MassSolid *= 0.4535999894142151
                Me.MassWater *= 0.4535999894142151
                Me.MineralDensity *= 16.01849937438965
                Me.SandDensity *= 16.01849937438965
                Me.SolidDensity *= 16.01849937438965
                ' Cubic feet to cubic metres; toImperialTailings applies the reciprocal factor of
                ' 35.3147.
                Me.TotalVolume *= 0.0283168
                ' Factor for lb/ft³ to kN/m³, the pair of the 6.3659 factor used on the way back.
                Me.UnitWeightBitumen *= 0.15719999372959137
                Me.UnitWeightDry *= 0.15719999372959137
                Me.UnitWeightFine *= 0.15719999372959137
                Me.UnitWeightFineBitumen *= 0.15719999372959137
                Me.UnitWeightMineral *= 0.15719999372959137
                Me.UnitWeightSand *= 0.15719999372959137
                Me.UnitWeightSolid *= 0.15719999372959137
                Me.UnitWeightWater *= 0.15719999372959137
                Me.VolumeBitumen *= 0.0283168
                Me.VolumeFine *= 0.0283168
                Me.VolumeFineBitumen *= 0.0283168
                Me.VolumeGas *= 0.0283168
                Me.VolumeMineral *= 0.0283168
                Me.VolumeSand *= 0.0283168
                Me.VolumeSolid *= 0.0283168
                Me.VolumeVoid *= 0.0283168
                Me.VolumeWater *= 0.0283168
            End If
        End Sub

        ''' <summary>
        ''' Convert unit for Tailings
        ''' </summary>
        ''' <param name="oneSoil"></param>
        ''' <remarks></remarks>
        Private Sub toImperialTailings(ByVal oneSoil As OneSoil)
            ' Same guards as CalculateTailings, so it only runs when the forward conversion and
            ' the calculation could have run.
            If oneSoil Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then Exit Sub

            ' Tests "not metric" rather than "is imperial"; for a two-valued unit type this covers
            ' the same soils as toMetricTailings.
            If oneSoil.SoilUnit <> GeneralDEF.UNIT_TYPE.METRIC Then
                ' Every converted field is multiplied by the reciprocal of its toMetricTailings
                ' factor, e.g. kg × 2.2046 gives lb. TotalMass is converted here whether or not it
                ' was flagged.
                Me.TotalMass *= 2.204590082168579
                Me.SolidConcentration *= 0.06247299909591675
                Me.BitumenDensity *= 0.06247299909591675
                Me.FineBitumenDensity *= 0.06247299909591675
                Me.FineDensity *= 0.06247299909591675
                Me.MassBitumen *= 2.204590082168579
                Me.MassFine *= 2.204590082168579
                Me.MassFineBitumen *= 2.204590082168579
                Me.MassMineral *= 2.204590082168579
                Me.MassSand *= 2.204590082168579
                Me.MassSolid *= 2.204590082168579
                Me.MassWater *= 2.204590082168579
                Me.MineralDensity *= 0.06247299909591675
                Me.SandDensity *= 0.06247299909591675
                Me.SolidDensity *= 0.06247299909591675
                Me.TotalVolume *= 35.3147
                Me.UnitWeightBitumen *= 6.365880489349365
                Me.UnitWeightDry *= 6.365880489349365
                Me.UnitWeightFine *= 6.365880489349365
                Me.UnitWeightFineBitumen *= 6.365880489349365
                Me.UnitWeightMineral *= 6.365880489349365
                Me.UnitWeightSand *= 6.365880489349365
                Me.UnitWeightSolid *= 6.365880489349365
                Me.UnitWeightWater *= 6.365880489349365
                Me.VolumeBitumen *= 35.3147
                Me.VolumeFine *= 35.3147
                Me.VolumeFineBitumen *= 35.3147
                Me.VolumeGas *= 35.3147
                Me.VolumeMineral *= 35.3147
                Me.VolumeSand *= 35.3147
                Me.VolumeSolid *= 35.3147
                Me.VolumeVoid *= 35.3147
                Me.VolumeWater *= 35.3147

            End If
        End Sub
#End Region

        ''' <summary>
        ''' Builds a multi-line report of the current field values; it reads fields only and
        ''' calculates nothing. A Nothing soil yields an empty string.
        ''' </summary>
        Public Function textResultsTailings(ByVal oneSoil As OneSoil) As String
            If oneSoil Is Nothing Then Return ""
            Dim Super As String = ""
            Dim Sub2 As String = ""
            ' Only METRIC gets kg, m³ and kN/m³ labels; any other unit falls to the lb and ft³
            ' branch. The labels assume the values are already in those units, which holds after
            ' CalculateTailings.
            If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC Then
                ' Contents, ratios and gas content print as percentages with one decimal (0.25 →
                ' "25.0 %"). Void ratios print with three decimals, specific gravities with two,
                ' densities and unit weights with one. Blank lines separate the groups.
                Super = ("Bitumen Content, b = " + String.Format("{0:F1}", (Me.BitumenContent * 100)) + " %" + vbCrLf + "Fine Content, f = " + String.Format("{0:F1}", (Me.FineContent * 100)) + " %" + vbCrLf + "Fine Bitumen Content, fb = " + String.Format("{0:F1}", (Me.FineBitumenContent * 100)) + " %" + vbCrLf + "Fine Water Ratio, FWR = " + String.Format("{0:F1}", (Me.FineWaterRatio * 100)) + " %" + vbCrLf + "Gas Content, A = " + String.Format("{0:F1}", (Me.GasContent * 100)) + " %" + vbCrLf + "Sand Content, sd = " + String.Format("{0:F1}", (Me.SandContent * 100)) + " %" + vbCrLf + "Sand Fine Ratio, SFR = " + String.Format("{0:F1}", (Me.SandFineRatio * 100)) + " %" + vbCrLf + "Solid Concentration, η = " + String.Format("{0:F1}", (Me.SolidConcentration)) + " kg/m³" + vbCrLf + "Fine Bitumen Void Ratio, efb = " + String.Format("{0:F3}", (Me.FineBitumenVoidRatio)) + vbCrLf + "Fine Void Ratio, ef = " + String.Format("{0:F3}", (Me.FineVoidRatio)) + vbCrLf + "Sand Void Ratio, esd = " + String.Format("{0:F3}", (Me.SandVoidRatio)) + vbCrLf + "Volume Concentration, Θc = " + String.Format("{0:F1}", (Me.VolumeConcentration * 100)) + " %" + vbCrLf + vbCrLf + "Bitumen Content (Mining), bm = " + String.Format("{0:F1}", (Me.BitumenContentMining * 100)) + " %" + vbCrLf + "Fine Content (Mining), fm = " + String.Format("{0:F1}", (Me.FineContentMining * 100)) + " %" + vbCrLf + "Sand Content (Mining), sdm = " + String.Format("{0:F1}", (Me.SandContentMining * 100)) + " %" + vbCrLf + "Solid Content (Mining), sm = " + String.Format("{0:F1}", (Me.SolidContentMining * 100)) + " %" + vbCrLf + "Water Content (Mining), wm = " + String.Format("{0:F1}", (Me.WaterContentMining * 100)) + " %" + vbCrLf + vbCrLf + "Specific Gravity Sand, Gsd = " + String.Format("{0:F2}", (Me.SpecificGravitySand)) + vbCrLf + "Specific Gravity Fine, Gf = " + String.Format("{0:F2}", (Me.SpecificGravityFine)) + vbCrLf + "Specific Gravity Fine Bitumen, Gfb = " + String.Format("{0:F2}", (Me.SpecificGravityFineBitumen)) + vbCrLf + "Specific Gravity Bitumen, Gb = " + String.Format("{0:F2}", (Me.SpecificGravityBitumen)) + vbCrLf + "Specific Gravity Mineral, Gm = " + String.Format("{0:F2}", (Me.SpecificGravityMineral)) + vbCrLf + vbCrLf + "Bitumen Density, ρb = " + String.Format("{0:F1}", (Me.BitumenDensity)) + " kg/m³" + vbCrLf + "Fine Bitumen Density, ρfb = " + String.Format("{0:F1}", (Me.FineBitumenDensity)) + " kg/m³" + vbCrLf + "Sand Density, ρsd = " + String.Format("{0:F1}", (Me.SandDensity)) + " kg/m³" + vbCrLf + "Fine Density, ρf = " + String.Format("{0:F1}", (Me.FineDensity)) + " kg/m³" + vbCrLf + vbCrLf + "Unit Weight Bitumen, γb = " + String.Format("{0:F1}", (Me.UnitWeightBitumen)) + " kN/m³" + vbCrLf + "Unit Weight Dry, γd = " + String.Format("{0:F1}", (Me.UnitWeightDry)) + " kN/m³" + vbCrLf + "Unit Weight Fine, γf = " + String.Format("{0:F1}", (Me.UnitWeightFine)) + " kN/m³" + vbCrLf + "Unit Weight Fine Bitumen, γfb = " + String.Format("{0:F1}", (Me.UnitWeightFineBitumen)) + " kN/m³" + vbCrLf + "Unit Weight Mineral, γm = " + String.Format("{0:F1}", (Me.UnitWeightMineral)) + " kN/m³" + vbCrLf + "Unit Weight Sand, γsd = " + String.Format("{0:F1}", (Me.UnitWeightSand)) + " kN/m³" + vbCrLf + "Unit Weight Solid, γs = " + String.Format("{0:F1}", (Me.UnitWeightSolid)) + " kN/m³" + vbCrLf + vbCrLf + "")
                ' The mass and volume section appears only when a total mass was supplied, because
                ' every mass and volume scales from it.
                If Me.isTotalMass = True Then
                    Sub2 = ("Total Mass, M = " + String.Format("{0:0.000e0}", (Me.TotalMass)) + " kg" + vbCrLf + "Mass of Water, Mw = " + String.Format("{0:0.000e0}", (Me.MassWater)) + " kg" + vbCrLf + "Mass of Bitumen, Mb = " + String.Format("{0:0.000e0}", (Me.MassBitumen)) + " kg" + vbCrLf + "Mass of Fine, Mf = " + String.Format("{0:0.000e0}", (Me.MassFine)) + " kg" + vbCrLf + "Mass of Fine Bitumen, Mfb = " + String.Format("{0:0.000e0}", (Me.MassFineBitumen)) + " kg" + vbCrLf + "Mass of Sand, Msd = " + String.Format("{0:0.000e0}", (Me.MassSand)) + " kg" + vbCrLf + "Mass of Solid, Ms = " + String.Format("{0:0.000e0}", (Me.MassSolid)) + " kg" + vbCrLf + "Mass of Mineral, Mm = " + String.Format("{0:0.000e0}", (Me.MassMineral)) + " kg" + vbCrLf + vbCrLf + "Total Volume, V = " + String.Format("{0:0.000e0}", (Me.TotalVolume)) + " m³" + vbCrLf + "Volume of Gas, Vg = " + String.Format("{0:0.000e0}", (Me.VolumeGas)) + " m³" + vbCrLf + "Volume of Water, Vg = " + String.Format("{0:0.000e0}", (Me.VolumeWater)) + " m³" + vbCrLf + "Volume of Bitumen, Vg = " + String.Format("{0:0.000e0}", (Me.VolumeBitumen)) + " m³" + vbCrLf + "Volume of Fine, Vf = " + String.Format("{0:0.000e0}", (Me.VolumeFine)) + " m³" + vbCrLf + "Volume of Fine Bitumen, Vfb = " + String.Format("{0:0.000e0}", (Me.VolumeFineBitumen)) + "m³" + vbCrLf + "Volume of Solid, Vs = " + String.Format("{0:0.000e0}", (Me.VolumeSolid)) + " m³" + vbCrLf + "Volume of Mineral, Vm = " + String.Format("{0:0.000e0}", (Me.VolumeMineral)) + " m³" + vbCrLf + "")
                End If

            Else
                ' Same layout as the metric report, with lb/ft³ labels for densities and unit
                ' weights.
                Super = ("Bitumen Content, b = " + String.Format("{0:F1}", (Me.BitumenContent * 100)) + " %" + vbCrLf + "Fine Content, f = " + String.Format("{0:F1}", (Me.FineContent * 100)) + " %" + vbCrLf + "Fine Bitumen Content, fb = " + String.Format("{0:F1}", (Me.FineBitumenContent * 100)) + " %" + vbCrLf + "Fine Water Ratio, FWR = " + String.Format("{0:F1}", (Me.FineWaterRatio * 100)) + " %" + vbCrLf + "Gas Content, A = " + String.Format("{0:F1}", (Me.GasContent * 100)) + " %" + vbCrLf + "Sand Content, sd = " + String.Format("{0:F1}", (Me.SandContent * 100)) + " %" + vbCrLf + "Sand Fine Ratio, SFR = " + String.Format("{0:F1}", (Me.SandFineRatio * 100)) + " %" + vbCrLf + "Solid Concentration, η = " + String.Format("{0:F1}", (Me.SolidConcentration)) + " lb/ft³" + vbCrLf + "Fine Bitumen Void Ratio, efb = " + String.Format("{0:F3}", (Me.FineBitumenVoidRatio)) + vbCrLf + "Fine Void Ratio, ef = " + String.Format("{0:F3}", (Me.FineVoidRatio)) + vbCrLf + "Sand Void Ratio, esd = " + String.Format("{0:F3}", (Me.SandVoidRatio)) + vbCrLf + "Volume Concentration, Θc = " + String.Format("{0:F1}", (Me.VolumeConcentration * 100)) + " %" + vbCrLf + vbCrLf + "Bitumen Content (Mining), bm = " + String.Format("{0:F1}", (Me.BitumenContentMining * 100)) + " %" + vbCrLf + "Fine Content (Mining), fm = " + String.Format("{0:F1}", (Me.FineContentMining * 100)) + " %" + vbCrLf + "Sand Content (Mining), sdm = " + String.Format("{0:F1}", (Me.SandContentMining * 100)) + " %" + vbCrLf + "Solid Content (Mining), sm = " + String.Format("{0:F1}", (Me.SolidContentMining * 100)) + " %" + vbCrLf + "Water Content (Mining), wm = " + String.Format("{0:F1}", (Me.WaterContentMining * 100)) + " %" + vbCrLf + vbCrLf + "Specific Gravity Sand, Gsd = " + String.Format("{0:F2}", (Me.SpecificGravitySand)) + vbCrLf + "Specific Gravity Fine, Gf = " + String.Format("{0:F2}", (Me.SpecificGravityFine)) + vbCrLf + "Specific Gravity Fine Bitumen, Gfb = " + String.Format("{0:F2}", (Me.SpecificGravityFineBitumen)) + vbCrLf + "Specific Gravity Bitumen, Gb = " + String.Format("{0:F2}", (Me.SpecificGravityBitumen)) + vbCrLf + "Specific Gravity Mineral, Gm = " + String.Format("{0:F2}", (Me.SpecificGravityMineral)) + vbCrLf + vbCrLf + "Bitumen Density, ρb = " + String.Format("{0:F1}", (Me.BitumenDensity)) + " lb/ft³" + vbCrLf + "Fine Bitumen Density, ρfb = " + String.Format("{0:F1}", (Me.FineBitumenDensity)) + " lb/ft³" + vbCrLf + "Sand Density, ρsd = " + String.Format("{0:F1}", (Me.SandDensity)) + " lb/ft³" + vbCrLf + "Fine Density, ρf = " + String.Format("{0:F1}", (Me.FineDensity)) + " lb/ft³" + vbCrLf + vbCrLf + "Unit Weight Bitumen, γb = " + String.Format("{0:F1}", (Me.UnitWeightBitumen)) + " lb/ft³" + vbCrLf + "Unit Weight Dry, γd = " + String.Format("{0:F1}", (Me.UnitWeightDry)) + " lb/ft³" + vbCrLf + "Unit Weight Fine, γf = " + String.Format("{0:F1}", (Me.UnitWeightFine)) + " lb/ft³" + vbCrLf + "Unit Weight Fine Bitumen, γfb = " + String.Format("{0:F1}", (Me.UnitWeightFineBitumen)) + " lb/ft³" + vbCrLf + "Unit Weight Mineral, γm = " + String.Format("{0:F1}", (Me.UnitWeightMineral)) + " lb/ft³" + vbCrLf + "Unit Weight Sand, γsd = " + String.Format("{0:F1}", (Me.UnitWeightSand)) + " lb/ft³" + vbCrLf + "Unit Weight Solid, γs = " + String.Format("{0:F1}", (Me.UnitWeightSolid)) + " lb/ft³" + vbCrLf + vbCrLf + "")
                If Me.isTotalMass = True Then
                    Sub2 = ("Total Mass, M = " + String.Format("{0:0.000e0}", (Me.TotalMass)) + " lb" + vbCrLf + "Mass of Water, Mw = " + String.Format("{0:0.000e0}", (Me.MassWater)) + " lb" + vbCrLf + "Mass of Bitumen, Mb = " + String.Format("{0:0.000e0}", (Me.MassBitumen)) + " lb" + vbCrLf + "Mass of Fine, Mf = " + String.Format("{0:0.000e0}", (Me.MassFine)) + " lb" + vbCrLf + _
                    "Mass of Fine Bitumen, Mfb = " + String.Format("{0:0.000e0}", (Me.MassFineBitumen)) + " lb" + vbCrLf + "Mass of Sand, Msd = " + String.Format("{0:0.000e0}", (Me.MassSand)) + " lb" + vbCrLf + "Mass of Solid, Ms = " + String.Format("{0:0.000e0}", (Me.MassSolid)) + " lb" + vbCrLf + "Mass of Mineral, Mm = " + String.Format("{0:0.000e0}", (Me.MassMineral)) + " lb" + vbCrLf + vbCrLf + "Total Volume, V = " + String.Format("{0:0.000e0}", (Me.TotalVolume)) + " ft³" + vbCrLf + "Volume of Gas, Vg = " + String.Format("{0:0.000e0}", (Me.VolumeGas)) + " ft³" + vbCrLf + "Volume of Water, Vg = " + String.Format("{0:0.000e0}", (Me.VolumeWater)) + " ft³" + vbCrLf + _
                    "Volume of Bitumen, Vg = " + String.Format("{0:0.000e0}", (Me.VolumeBitumen)) + " ft³" + vbCrLf + "Volume of Fine, Vf = " + String.Format("{0:0.000e0}", (Me.VolumeFine)) + " ft³" + vbCrLf + "Volume of Fine Bitumen, Vfb = " + String.Format("{0:0.000e0}", (Me.VolumeFineBitumen)) + " ft³" + vbCrLf + "Volume of Solid, Vs = " + String.Format("{0:0.000e0}", (Me.VolumeSolid)) + " ft³" + vbCrLf + "Volume of Mineral, Vm = " + String.Format("{0:0.000e0}", (Me.VolumeMineral)) + " ft³" + vbCrLf + "")
                End If

            End If
            ' Sub2 stays empty when isTotalMass is off, so the report then ends after the
            ' unit-weight block.
            Return (Super + Sub2)
        End Function

        ''' <summary>
        ''' Encodes the supplied inputs as a key: digits 1–4 for bitumen content, fine content, the
        ''' sand pair and the fines-water pair, then letters a–c for the sand, fine and bitumen
        ''' specific gravities. Along the way it derives the partner value of each pair.
        ''' </summary>
        Private Sub getCombinationTailings(ByVal oneSoil As OneSoil)
            If oneSoil Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then Exit Sub

            ' Reset first so a key from an earlier run cannot carry over.
            Me.theCombinationTailings = ""
            If Me.isBitumenContent = True Then
                Me.theCombinationTailings += "1"
            End If

            If Me.isFineContent = True Then
                Me.theCombinationTailings += "2"
            End If

            ' Fines-plus-bitumen share of solids is 1 / (1 + SFR), so sand is the rest: SFR 3
            ' gives sd = 1 − 1/4 = 0.75.
            If Me.isSandFineRatio = True Then
                Me.SandContent = 1 - 1 / (1 + Me.SandFineRatio)
                Me.theCombinationTailings += "3"
            End If

            ' Inverse of the step above: sd 0.75 gives SFR = 0.75 / 0.25 = 3. If both sand flags
            ' are set, "3" is appended twice, and a key like "133ab" matches no case.
            If Me.isSandContent = True Then
                Me.SandFineRatio = Me.SandContent / (1 - Me.SandContent)
                Me.theCombinationTailings += "3"
            End If

            ' FWR = fb / (fb + w) with the soil's water content. For example, fb 0.25 and w 0.5
            ' give 0.25 / 0.75 ≈ 0.333.
            If Me.isFineBitumenContent = True Then
                Me.FineWaterRatio = CDbl(Me.FineBitumenContent / (Me.FineBitumenContent + oneSoil.SoilSettings_General.WaterContent))
                Me.theCombinationTailings += "4"
            End If

            ' Inverse form fb = w·FWR / (1 − FWR): w 0.5 and FWR 0.333 give back 0.25. As with the
            ' sand pair, setting both flags duplicates "4" and the key then matches no case.
            If Me.isFineWaterRatio = True Then
                Me.FineBitumenContent = CDbl((oneSoil.SoilSettings_General.WaterContent * Me.FineWaterRatio) / (1 - Me.FineWaterRatio))
                Me.theCombinationTailings += "4"
            End If

            ' Letters always follow the digits because they are appended afterwards. A key such as
            ' "12ab" therefore has its ratios first and its gravities last, matching the Case
            ' labels.
            If Me.isSpecificGravitySand = True Then
                Me.theCombinationTailings += "a"
            End If

            If Me.isSpecificGravityFine = True Then
                Me.theCombinationTailings += "b"
            End If

            If Me.isSpecificGravityBitumen = True Then
                Me.theCombinationTailings += "c"
            End If

        End Sub

        ''' <summary>
        ''' Chooses a solving case from the key and fills in the missing quantities. Keys with two
        ''' digits give the composition; keys with two letters give two of the three particle
        ''' gravities. Only SFR, b, Gf and Gsd, with the soil's Gs, w and e and the mass M, are
        ''' passed to CoreVolumeMassTailings, which recomputes f, fb, sd and FWR from them.
        ''' </summary>
        Private Sub Calc_VolumeMassTailings(ByVal CombiInput As String, ByVal InputsFromSoils As InputsFromSoils, ByRef InputsFromTailings As InputsFromTailings)
            'Bitumen Content, b; Fine Content, f; Sand Content, sd; 
            'Specific Gravity of Sand, Gsd; Specific Gravity of Fine, Gf; Specific Gravity of Bitumen, Gb; 
            'Sand Fine Ratio, SFR; Fine Water Ratio, FWR; Fine Bitumen Content, fb; Total Mass, M

            Dim Gs As Double = 0
            Dim e As Double = 0
            Dim s As Double = 0
            Dim w As Double = 0
            Dim n As Double = 0
            Dim rho As Double = 0
            Dim rho_d As Double = 0

            Dim b As Double
            Dim f As Double
            Dim fb As Double
            Dim Fwr As Double
            Dim Gb As Double
            Dim Gf As Double
            Dim Gsd As Double
            Dim M As Double
            Dim sd As Double
            Dim SFR As Double

            Dim gammad_BitumenPellets As Double = 0
            Dim Gs_BitumenPellets As Double = 0
            Dim gammasd_BitumenPellets As Double = 0
            Dim gammaf_BitumenPellets As Double = 0
            Dim gammaw As Double
            Dim condisionTailings As Boolean

            Gs = InputsFromSoils.Gs
            e = InputsFromSoils.e
            n = InputsFromSoils.n
            rho = InputsFromSoils.rho
            rho_d = InputsFromSoils.rho_d
            s = InputsFromSoils.s
            w = InputsFromSoils.w

            b = InputsFromTailings.b
            f = InputsFromTailings.f
            sd = InputsFromTailings.sd
            SFR = InputsFromTailings.SFR
            Fwr = InputsFromTailings.FWR
            fb = InputsFromTailings.fb
            Gsd = InputsFromTailings.Gsd
            Gf = InputsFromTailings.Gf
            Gb = InputsFromTailings.Gb
            M = InputsFromTailings.M

            ' 1 × 1000 = 1000 kg/m³. Every specific gravity below becomes a density by multiplying
            ' with this.
            gammaw = Gw * 1000 'kg/m3
            ' Dry density from total density: rho 1800 kg/m³ at w 0.2 gives 1800 / 1.2 = 1500
            ' kg/m³.
            gammad_BitumenPellets = rho / (1 + w)
            ' Despite its name, this holds the bitumen particle density Gb × 1000, e.g. Gb 1.02 →
            ' 1020 kg/m³; the sand and fine lines below do the same for Gsd and Gf.
            Gs_BitumenPellets = Gb * gammaw
            gammasd_BitumenPellets = Gsd * gammaw
            gammaf_BitumenPellets = Gf * gammaw

            ' Starts pessimistic, so the flag is True only when a case below matched and the core
            ' calculation ran.
            Me.calSuccessTailings = False

            ' The first two characters name the two given composition inputs and the last two the
            ' two given gravities. There are no "34" cases, since the sand pair and the
            ' fines-water pair are not enough on their own.
            Select Case CombiInput
                ' Fines plus bitumen make up f + b of the solids, and SFR is sand over that: f 0.2
                ' and b 0.05 give 1 / 0.25 − 1 = 3. Both Gsd and Gf are given, so no gravity has
                ' to be solved.
                Case "12ab"
                    SFR = 1 / (f + b) - 1
                    condisionTailings = True
                ' The fine gravity is missing here. (1/s − 1) turns solid content into water ratio
                ' (s 0.8 → 0.25), and the fine density is then solved from the volume balance
                ' below.
                Case "12ac"
                    fb = f + b
                    Fwr = fb / (fb + (1 / s - 1))
                    sd = 1 - fb
                    SFR = 1 / fb - 1
                    ' Fine density is the fines' mass per unit volume, f·ρd, divided by the volume
                    ' share left after removing the pore fraction n and the sand and bitumen
                    ' volumes. Each of those volumes is its mass fraction × dry density ÷ its
                    ' particle density. The denominator goes to zero or below when the other
                    ' phases already fill the volume.
                    gammaf_BitumenPellets = f * rho_d / (1 - n - gammad_BitumenPellets * (sd / gammasd_BitumenPellets + b / Gs_BitumenPellets))
                    Gf = gammaf_BitumenPellets / gammaw
                    condisionTailings = True
                ' Sand gravity is missing: sand's mass share 1 − fb times the dry density, divided
                ' by the volume left after pores, bitumen and fines, gives the sand particle
                ' density.
                Case "12bc"
                    fb = f + b
                    SFR = 1 / fb - 1
                    ' Same balance as the fine-density case, with sand as the unknown phase.
                    gammasd_BitumenPellets = (1 - fb) * rho_d / (1 - n - b * gammad_BitumenPellets / Gs_BitumenPellets - f * gammad_BitumenPellets / gammaf_BitumenPellets)
                    Gsd = gammasd_BitumenPellets / 1000
                    condisionTailings = True
                ' Sand content is given, so fines plus bitumen is the rest; fines then follow by
                ' removing the given bitumen content.
                Case "13ab"
                    fb = 1 - sd
                    f = fb - b
                    SFR = 1 / fb - 1
                    condisionTailings = True
                ' Combines the sand-based composition with the fine-density balance used in the
                ' "12ac" case.
                Case "13ac"
                    fb = 1 - sd
                    SFR = 1 / fb - 1
                    f = fb - b
                    Fwr = fb / (fb + (1 / s - 1))
                    gammaf_BitumenPellets = f * rho_d / (1 - n - gammad_BitumenPellets * (sd / gammasd_BitumenPellets + b / Gs_BitumenPellets))
                    Gf = gammaf_BitumenPellets / gammaw
                    condisionTailings = True
                ' Combines the sand-based composition with the sand-density balance used in the
                ' "12bc" case.
                Case "13bc"
                    fb = 1 - sd
                    SFR = 1 / fb - 1
                    f = fb - b
                    gammasd_BitumenPellets = (1 - fb) * rho_d / (1 - n - b * gammad_BitumenPellets / Gs_BitumenPellets - f * gammad_BitumenPellets / gammaf_BitumenPellets)
                    Gsd = gammasd_BitumenPellets / 1000
                    condisionTailings = True
                ' The fines-plus-bitumen content comes back from FWR and water content: FWR 0.333
                ' with w 0.5 gives fb 0.25. Fines are then fb − b.
                Case "14ab"
                    fb = Fwr * w / (1 - Fwr)
                    f = fb - b
                    SFR = 1 / fb - 1
                    condisionTailings = True
                Case "14ac"
                    ' fb is used as passed in, which getCombinationTailings derived from FWR when
                    ' only that was flagged.
                    f = fb - b
                    sd = 1 - fb
                    SFR = 1 / fb - 1
                    Fwr = fb / (fb + (1 / s - 1))
                    gammaf_BitumenPellets = f * rho_d / (1 - n - sd * gammad_BitumenPellets / gammasd_BitumenPellets - b * gammad_BitumenPellets / Gs_BitumenPellets)
                    Gf = gammaf_BitumenPellets / gammaw
                    condisionTailings = True
                ' Uses fb as passed in. Here the sand gravity is divided by gammaw rather than
                ' 1000, which is the same value.
                Case "14bc"
                    f = fb - b
                    SFR = 1 / fb - 1
                    gammasd_BitumenPellets = (1 - fb) * rho_d / (1 - n - b * gammad_BitumenPellets / Gs_BitumenPellets - f * gammad_BitumenPellets / gammaf_BitumenPellets)
                    Gsd = gammasd_BitumenPellets / gammaw
                    condisionTailings = True
                ' Fines are given instead of bitumen, so bitumen is what remains of fb after the
                ' fines: fb 0.25 and f 0.2 give b 0.05.
                Case "23ab"
                    fb = 1 - sd
                    b = fb - f
                    SFR = 1 / fb - 1
                    condisionTailings = True
                Case "23ac"
                    fb = 1 - sd
                    b = fb - f
                    SFR = 1 / fb - 1
                    Fwr = fb / (fb + (1 / s - 1))
                    gammaf_BitumenPellets = f * rho_d / (1 - n - sd * gammad_BitumenPellets / gammasd_BitumenPellets - b * gammad_BitumenPellets / Gs_BitumenPellets)
                    Gf = gammaf_BitumenPellets / gammaw
                    condisionTailings = True
                ' SFR is not recomputed in this case. It keeps the value passed in, which
                ' getCombinationTailings set from the flagged sand content.
                Case "23bc"
                    fb = 1 - sd
                    b = fb - f
                    gammasd_BitumenPellets = sd * rho_d / (1 - n - gammad_BitumenPellets * (f / gammaf_BitumenPellets + b / Gs_BitumenPellets))
                    Gsd = gammasd_BitumenPellets / gammaw
                    condisionTailings = True
                ' fb comes from the fines-water pair and f is given, so bitumen is the difference.
                Case "24ab"
                    b = fb - f
                    SFR = 1 / fb - 1
                    condisionTailings = True
                ' Fine gravity is solved as in "12ac", with the bitumen content worked out from fb
                ' − f.
                Case "24ac"
                    b = fb - f
                    Fwr = fb / (fb + (1 / s - 1))
                    sd = 1 - fb
                    gammaf_BitumenPellets = f * rho_d / (1 - n - gammad_BitumenPellets * (sd / gammasd_BitumenPellets + b / Gs_BitumenPellets))
                    Gf = gammaf_BitumenPellets / gammaw
                    SFR = 1 / fb - 1
                    condisionTailings = True
                ' Sand gravity is solved with sand's share sd = 1 − fb in the numerator.
                Case "24bc"
                    b = fb - f
                    sd = 1 - fb
                    gammasd_BitumenPellets = sd * rho_d / (1 - n - gammad_BitumenPellets * (f / gammaf_BitumenPellets + b / Gs_BitumenPellets))
                    Gsd = gammasd_BitumenPellets / gammaw
                    SFR = 1 / fb - 1
                    condisionTailings = True
                ' Any other key leaves the fields unchanged: an empty key, a single input, three
                ' inputs, duplicated digits or a "34" pair.
                Case Else
                    condisionTailings = False

            End Select

            ' Only a recognised case reaches the core; its ByRef arguments are local copies, so
            ' the core's results land in the fields only through its own assignments.
            If condisionTailings Then
                CoreVolumeMassTailings(Gs, Gf, Gsd, b, w, e, SFR, M)
                Me.calSuccessTailings = True
            Else
                Me.calSuccessTailings = False

            End If
        End Sub

#Region "CoreVolumeMassTailings"
        ''' <summary>
        ''' Derives every output from Gs, e, w, b, SFR, the gravities Gf and Gsd, and M, writing
        ''' kg/m³ densities, kN/m³ unit weights, kg masses and m³ volumes to the fields. Traced with
        ''' Gs 2.65, e 0.8, w 0.2, SFR 3, b 0.05, M 1000: fb 0.25, f 0.2, sd 0.75, and ρd 1472 kg/m³
        ''' for each of rho·sc and gammad.
        ''' </summary>
        Private Sub CoreVolumeMassTailings(ByRef Gs As Double, ByRef Gf As Double, ByRef Gsd As Double, ByRef b As Double, ByRef w As Double, ByRef e As Double, ByRef SFR As Double, ByRef M As Double)
            Dim gammaw As Double = 1000
            ' Share of total mass that is solids: w 0.2 gives 1/1.2 ≈ 0.833, and it also turns
            ' total density into dry density.
            Dim sc As Double = 1 / (1 + w)
            Dim bm As Double = sc * b
            ' Saturation from the phase relation Sr·e = w·Gs, taking water gravity as 1. The
            ' example gives 0.53 / 0.8 ≈ 0.66; an e of zero makes it infinite or NaN.
            Dim Sr As Double = w * Gs / (e * 1)
            ' Total density from the phase diagram: 1000 × (2.65 + 0.53) / 1.8 ≈ 1767 kg/m³ in the
            ' example.
            Dim rho As Double = gammaw * (Gs + 1 * Sr * e) / (1 + e)
            Dim rho_sd As Double = Gsd * gammaw
            ' Dry density. It equals gammad below, since both reduce to Gs·1000/(1+e).
            Dim rho_d As Double = rho * sc
            Dim n As Double = e / (1 + e)
            Dim rho_s As Double = rho_d / (1 - n)
            Dim gammad As Double = Gs * gammaw / (1 + e)
            ' SFR 3 gives fb = 0.25; the sand fraction of solids is then 1 − fb.
            Dim fb As Double = 1 / (1 + SFR)
            ' fb 0.25 at w 0.2 gives 0.25 / 0.45 ≈ 0.556.
            Dim Fwr As Double = fb / (fb + w)
            Dim A As Double = n * (1 - Sr)
            ' Algebraically w / (1/Fwr − 1) equals fb, so this is fb − b: 0.25 − 0.05 = 0.2.
            Dim f As Double = w / (1 / Fwr - 1) - b
            Dim sd As Double = 1 - f - b
            ' Converts solids-based ratios to total-mass fractions: w 0.2 gives wm ≈ 0.167 and bm
            ' ≈ 0.042. Then fm = 0.25 × 0.833 − 0.042 ≈ 0.167 and sdm ≈ 0.625, and the four add to
            ' 1.
            Dim wm As Double = w / (1 + w)
            ' Fines as a fraction of total mass: the fines-plus-bitumen share of the solids part,
            ' less the bitumen part.
            Dim fm As Double = fb * (1 - wm) - bm
            Dim sdm As Double = 1 - wm - bm - fm
            ' Non-bitumen solids over total mass: (1 − 0.05) / 1.2 ≈ 0.792 in the example.
            Dim sm As Double = (1 - b) / (1 + w)
            ' Gravity of the fines-plus-bitumen mix, from splitting the soil's specific volume
            ' 1/Gs between sand (share 1 − fb at Gsd) and the mix.
            Dim Gfb As Double = fb / (1 / Gs - (1 - fb) / Gsd)
            Dim rho_fb As Double = Gfb * gammaw
            Dim ef As Double = e * Gf / (Gs * f)
            Dim esd As Double = (e + Gs * fb / Gfb) / (Gs * (1 - fb) / Gsd)
            Dim Θc As Double = sc * rho / rho_s
            Dim rho_f As Double = Gf * gammaw
            ' Bitumen density from the same volume balance used in Calc_VolumeMassTailings, with
            ' bitumen as the unknown. Gb is therefore always derived here, never taken from the
            ' input.
            Dim rho_b As Double = b * gammad / (1 - n - rho_d * (sd / rho_sd + f / rho_f))
            Dim Gb As Double = rho_b / gammaw
            Dim efb As Double = e * Gfb / (Gs * fb)
            ' Mineral gravity with bitumen removed from the solids. A b of zero divides by zero in
            ' the b / ((1 − b)·Gb) term.
            Dim Gm As Double = 1 / ((b / (1 - b) + 1) / Gs - b / ((1 - b) * Gb))
            Dim rho_m As Double = Gm * gammaw

            ' Masses scale from M: M 1000 kg at w 0.2 gives Ms ≈ 833 kg and Mw ≈ 167 kg. Mb, Mf
            ' and Msd are b, f and sd times Ms.
            Dim Ms As Double = M * sc
            Dim Mw As Double = Ms * w
            Dim Mb As Double = Ms * b
            Dim Mf As Double = Ms * f
            Dim Mfb As Double = Ms * fb
            Dim Msd As Double = Ms * sd
            ' Mineral mass is the solids without bitumen, expressed through Mb. With b of zero
            ' this becomes 0/0 and yields NaN.
            Dim Mm As Double = Mb * (1 - b) / b
            ' Bulk volume from solids mass and dry density: 833 / 1472 ≈ 0.566 m³ in the example.
            Dim V As Double = Ms / rho_d
            ' Voids are e/(1+e) of the bulk, split between water (Sr) and gas (1 − Sr).
            Dim Vv As Double = V * e / (1 + e)
            Dim Vg As Double = Vv * (1 - Sr)
            Dim Vw As Double = Vv * Sr
            Dim Vb As Double = b * Ms / rho_b
            ' Fines volume uses fm·M, which equals f·Ms: 0.167 × 1000 ≈ 0.2 × 833.
            Dim Vf As Double = fm * M / (Gf * gammaw)
            Dim Vfb As Double = Vf + Vb
            Dim Vsd As Double = sd * Ms / rho_sd
            ' Solids volume is the bulk less the voids, V / (1 + e).
            Dim Vs As Double = V / (1 + e)
            ' Mineral volume is fines plus sand, leaving bitumen out.
            Dim Vm As Double = Vf + Vsd

            ' Results overwrite the inputs. A later CalculateTailings starts from these derived
            ' values, not from what the user originally typed.
            Me.BitumenContent = b
            Me.FineContent = f
            Me.FineBitumenContent = fb
            Me.FineWaterRatio = Fwr
            Me.GasContent = A
            Me.SandContent = sd
            Me.SandFineRatio = SFR
            Me.SolidConcentration = rho_d
            Me.FineBitumenVoidRatio = efb
            Me.FineVoidRatio = ef
            Me.SandVoidRatio = esd
            Me.VolumeConcentration = Θc

            Me.BitumenContentMining = bm
            Me.FineContentMining = fm
            Me.SandContentMining = sdm
            Me.SolidContentMining = sm
            Me.WaterContentMining = wm

            Me.SpecificGravitySand = Gsd
            Me.SpecificGravityFine = Gf
            Me.SpecificGravityFineBitumen = Gfb
            Me.SpecificGravityBitumen = Gb
            Me.SpecificGravityWater = Gw
            Me.SpecificGravityMineral = Gm

            Me.BitumenDensity = rho_b
            Me.FineBitumenDensity = rho_fb
            Me.MineralDensity = rho_m
            Me.SandDensity = rho_sd
            Me.WaterDensity = gammaw
            Me.FineDensity = rho_f
            Me.SolidDensity = rho_s

            ' kg/m³ × 9.81 / 1000 gives kN/m³: 2650 kg/m³ becomes ≈ 26.0 kN/m³.
            Me.UnitWeightBitumen = rho_b * 9.8100004196167 / 1000
            Me.UnitWeightDry = gammad * 9.8100004196167 / 1000
            Me.UnitWeightFine = rho_f * 9.8100004196167 / 1000
            Me.UnitWeightFineBitumen = rho_fb * 9.8100004196167 / 1000
            Me.UnitWeightMineral = rho_m * 9.8100004196167 / 1000
            Me.UnitWeightSand = rho_sd * 9.8100004196167 / 1000
            Me.UnitWeightWater = gammaw * 9.8100004196167 / 1000
            Me.UnitWeightSolid = rho_s * 9.8100004196167 / 1000
            Me.TotalMass = M
            Me.MassWater = Mw
            Me.MassBitumen = Mb
            Me.MassFine = Mf
            Me.MassFineBitumen = Mfb
            Me.MassSand = Msd
            Me.MassSolid = Ms
            Me.MassMineral = Mm
            Me.TotalVolume = V
            Me.VolumeGas = Vg
            Me.VolumeWater = Vw
            Me.VolumeBitumen = Vb
            Me.VolumeFine = Vf
            Me.VolumeFineBitumen = Vfb
            Me.VolumeSand = Vsd
            Me.VolumeSolid = Vs
            Me.VolumeMineral = Vm

        End Sub
#End Region
#End Region '"Tailings("

#Region "GetBitumenFromDB"
        ''' <summary>
        ''' Loads the ten stored inputs and their flags for this soil's GUID. Derived fields are not
        ''' loaded; CalculateTailings rebuilds them.
        ''' </summary>
        Public Function GetBitumenFromDB() As Boolean
            Try
                ' The lookup uses the GUID only, so an object built with the parameterless
                ' constructor queries the empty GUID.
                Dim dt As DataTable = DBController.Instance().GetBitumen(Me._SoilGUID)

                If dt Is Nothing Then
                    Return False
                End If

                ' Only the first row is read. With no rows the method returns False and leaves the
                ' fields as they were.
                If dt.Rows.Count > 0 Then
                    ' Values and flags are written straight into the fields. An exception part way
                    ' through leaves some fields updated and others not.
                    Me.BitumenContent = DBController.convertDBDouble(dt.Rows(0)("BitumenContent"))
                    Me.FineContent = DBController.convertDBDouble(dt.Rows(0)("FineContent"))
                    Me.SandContent = DBController.convertDBDouble(dt.Rows(0)("SandContent"))
                    Me.SandFineRatio = DBController.convertDBDouble(dt.Rows(0)("SandFineRatio"))
                    Me.FineWaterRatio = DBController.convertDBDouble(dt.Rows(0)("FineWaterRatio"))
                    Me.FineBitumenContent = DBController.convertDBDouble(dt.Rows(0)("FineBitumenContent"))
                    Me.SpecificGravitySand = DBController.convertDBDouble(dt.Rows(0)("SpecificGravitySand"))
                    Me.SpecificGravityFine = DBController.convertDBDouble(dt.Rows(0)("SpecificGravityFine"))
                    Me.SpecificGravityBitumen = DBController.convertDBDouble(dt.Rows(0)("SpecificGravityBitumen"))
                    Me.TotalMass = DBController.convertDBDouble(dt.Rows(0)("TotalMass"))

                    ' The flags are loaded along with the values, so a following
                    ' getCombinationTailings rebuilds the same key that was saved.
                    Me.isTailings = DBController.convertDBBoolean(dt.Rows(0)("isTailings"))
                    Me.isBitumenContent = DBController.convertDBBoolean(dt.Rows(0)("isBitumenContent"))
                    Me.isFineContent = DBController.convertDBBoolean(dt.Rows(0)("isFineContent"))
                    Me.isSandContent = DBController.convertDBBoolean(dt.Rows(0)("isSandContent"))
                    Me.isSandFineRatio = DBController.convertDBBoolean(dt.Rows(0)("isSandFineRatio"))
                    Me.isFineWaterRatio = DBController.convertDBBoolean(dt.Rows(0)("isFineWaterRatio"))
                    Me.isFineBitumenContent = DBController.convertDBBoolean(dt.Rows(0)("isFineBitumenContent"))
                    Me.isSpecificGravitySand = DBController.convertDBBoolean(dt.Rows(0)("isSpecificGravitySand"))
                    Me.isSpecificGravityFine = DBController.convertDBBoolean(dt.Rows(0)("isSpecificGravityFine"))
                    Me.isSpecificGravityBitumen = DBController.convertDBBoolean(dt.Rows(0)("isSpecificGravityBitumen"))
                    Me.isTotalMass = DBController.convertDBBoolean(dt.Rows(0)("isTotalMass"))

                    ' True only after every column was read without error. An exception falls
                    ' through to the end of the function, which then returns the default False.
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' no action required for this procedure
            End Try
        End Function
#End Region


        ''' <summary>
        ''' Changing the GUID redirects later GetBitumenFromDB calls to another soil's row.
        ''' </summary>
        Public Property SoilGUID() As Guid
            Get
                Return Me._SoilGUID
            End Get
            Set(ByVal Value As System.Guid)
                Me._SoilGUID = Value
            End Set
        End Property

        Public Property SoilID() As String
            Get
                Return Me._SoilID
            End Get
            Set(ByVal Value As String)
                Me._SoilID = Value
            End Set
        End Property

        ''' <summary>
        ''' Visitor double dispatch: the visitor receives this object through its Visit overload and
        ''' does the work.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class
    ' Class Bitumen

End Namespace
