' Derives a soil's full set of volume–mass properties (saturation, volumetric water content,
' porosity, void ratio, water content, dry and total density, unit weight, specific gravity and
' solids content) from whichever few of them the user has locked. CalculateVolumeMass and its
' model-specific wrappers convert imperial inputs to metric, encode the locked quantities as a
' digit string in getCombination, solve that case in Calc_VolumeMass, fill in porosity and unit
' weight, and convert the values back. The digit string, the water density and the gravity live in
' shared fields, so getCombination must run after those constants are loaded, and its result must
' be read before another call rebuilds it. Other helpers load stored values from the database,
' check that every value is usable, redo the solve from a shrinkage curve, and format a text
' summary.
Option Explicit On
Imports System.Data
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials
Public Class VolumeMassCalculator
    ''' <summary>
    ''' Graph kinds whose titles GetVolumeMassGraphTitle supplies; no other member of this class
    ''' reads them.
    ''' </summary>
    Public Enum VOLUME_MASS_GRAPH
        DRY_DENSITY
        VOID_RATIO
        POROSITY
        FINE_CONTENT
        SAND_CONTENT
        SAND_FINE_RATIO
    End Enum

    ''' <summary>
    ''' Water density in metric units, loaded at the start of every CalculateVolumeMass run. Every
    ''' density formula in Calc_VolumeMass uses it, and so does the unit-weight conversion in
    ''' getCombination. As a Shared Double it holds zero until CalculateVolumeMass first runs, so
    ''' that call must come first for those formulas to give meaningful results.
    ''' </summary>
    Private Shared Density_of_water As Double
    ''' <summary>
    ''' Gravity in metric units, loaded together with Density_of_water. It turns unit weight into
    ''' total density in getCombination, and total density back into unit weight in
    ''' CalculateVolumeMass.
    ''' </summary>
    Private Shared Acceleration_of_gravity As Double

    ''' <summary>
    ''' Digit code of the locked quantities. Each getCombination call rebuilds it from empty, and
    ''' all callers share it, so read it straight after getCombination, before any other call can
    ''' overwrite it.
    ''' </summary>
    Private Shared theCombination As String

    ''' <summary>
    ''' Maps a graph kind to its display title; any value outside the six named members yields an
    ''' empty string.
    ''' </summary>
    Public Shared Function GetVolumeMassGraphTitle(ByVal gType As SYMENIA.SVSFEModels.Materials.VolumeMassCalculator.VOLUME_MASS_GRAPH) As String
        Select Case gType
            Case VOLUME_MASS_GRAPH.DRY_DENSITY
                Return "Dry Density"
            Case VOLUME_MASS_GRAPH.VOID_RATIO
                Return "Void Ratio"
            Case VOLUME_MASS_GRAPH.POROSITY
                Return "Porosity"
            Case VOLUME_MASS_GRAPH.FINE_CONTENT
                Return "Fine Content"
            Case VOLUME_MASS_GRAPH.SAND_CONTENT
                Return "Sand Content"
            Case VOLUME_MASS_GRAPH.SAND_FINE_RATIO
                Return "Sand Fine Ratio (SFR)"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Reports whether the soil's locked quantities form a usable solver code. It builds the code
    ''' with getCombination, then returns False for the empty code and for the six codes listed
    ''' below, none of which has a matching case in Calc_VolumeMass, and True for any other code.
    ''' </summary>
    Public Shared Function isCombinationOK(ByVal oneSoil As OneSoil) As Boolean


        ' When unit weight is locked, getCombination overwrites TotalDensity from UnitWeight. The
        ' stored value is therefore saved here and put back after the code is built, so total
        ' density stays as the user entered it.
        Dim savedTotalDensity As Nullable(Of Double) = oneSoil.SoilSettings_General.TotalDensity
        getCombination(oneSoil)
        oneSoil.SoilSettings_General.TotalDensity = savedTotalDensity

        ' The empty Case branches fall through to the final Return False; only Case Else returns
        ' True. For example, locking saturation, water content and dry density builds "145" and
        ' returns True, while locking volumetric water content, water content and dry density
        ' builds "245" and returns False.
        Select Case theCombination
            Case "123"
            Case "245"
            Case "246"
            Case "256"
            Case "357"
            Case "456"
            Case ""
            Case Else
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Solves a soil as fully saturated: saturation is locked at 1, volumetric water content is
    ''' locked and set to the porosity held in satVWC, and specific gravity is locked. Unlike the
    ''' two coupled-model wrappers, it leaves the other lock flags as they are, so the code passed
    ''' to Calc_VolumeMass also includes every quantity the user had already locked.
    ''' </summary>
    Public Shared Sub CalculateVolumeMassOneSoil(ByVal oneSoil As OneSoil)

        ' This guard is needed here because satVWC is read before CalculateVolumeMass makes its
        ' own check.
        If oneSoil Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then
            Exit Sub
        End If

        oneSoil.SoilSettings_General.SelectedSaturation = True
        oneSoil.SoilSettings_General.SelectedSpecificGravity = True
        oneSoil.SoilSettings_General.SelectedVWC = True
        ' At full saturation water fills all voids, so volumetric water content equals porosity;
        ' that is why satVWC is copied in.
        oneSoil.SoilSettings_General.VolumetricWaterContent = oneSoil.SoilSettings_General.satVWC
        oneSoil.SoilSettings_General.Saturation = 1.0#

        CalculateVolumeMass(oneSoil)

    End Sub

    ''' <summary>
    ''' Saturated solve for the EVNERA coupled model: unit weight, porosity, total density and water
    ''' content are unlocked, while saturation, volumetric water content and specific gravity are
    ''' locked. With void ratio and dry density also unlocked the code becomes "127", so void ratio
    ''' follows from porosity and the densities from specific gravity. Unlike
    ''' CalculateVolumeMassOneSoil there is no null check, so the soil and its settings must exist.
    ''' </summary>
    Public Shared Sub CalculateVolumeMassEVNERACoupledModel(ByVal oneSoil As OneSoil)

        oneSoil.SoilSettings_General.SelectedUnitWeight = False
        oneSoil.SoilSettings_General.SelectedPorosity = False
        oneSoil.SoilSettings_General.SelectedTotalDensity = False
        oneSoil.SoilSettings_General.SelectedWaterContent = False
        oneSoil.SoilSettings_General.SelectedSaturation = True
        oneSoil.SoilSettings_General.SelectedSpecificGravity = True
        oneSoil.SoilSettings_General.SelectedVWC = True
        oneSoil.SoilSettings_General.VolumetricWaterContent = oneSoil.SoilSettings_General.satVWC
        oneSoil.SoilSettings_General.Saturation = 1.0#

        CalculateVolumeMass(oneSoil)

    End Sub

    ''' <summary>
    ''' Saturated solve for the SVFLUX coupled model: specific gravity, porosity, total density and
    ''' water content are unlocked, while saturation, unit weight and volumetric water content are
    ''' locked. With void ratio and dry density also unlocked the code becomes "126", because a
    ''' locked unit weight adds "6" just as total density does. As in the EVNERA variant, the soil
    ''' and its settings must not be Nothing.
    ''' </summary>
    Public Shared Sub CalculateVolumeMassSVFLUXCoupledModel(ByVal oneSoil As OneSoil)

        oneSoil.SoilSettings_General.SelectedSpecificGravity = False
        oneSoil.SoilSettings_General.SelectedPorosity = False
        oneSoil.SoilSettings_General.SelectedTotalDensity = False
        oneSoil.SoilSettings_General.SelectedWaterContent = False
        oneSoil.SoilSettings_General.SelectedSaturation = True
        oneSoil.SoilSettings_General.SelectedUnitWeight = True
        oneSoil.SoilSettings_General.SelectedVWC = True
        oneSoil.SoilSettings_General.VolumetricWaterContent = oneSoil.SoilSettings_General.satVWC
        oneSoil.SoilSettings_General.Saturation = 1.0#

        CalculateVolumeMass(oneSoil)

    End Sub

    ''' <summary>
    ''' Central solve, and the order of its steps matters. The shared water density and gravity are
    ''' loaded first because getCombination and Calc_VolumeMass read them. Imperial inputs become
    ''' metric before the code is built, since getCombination converts unit weight with metric
    ''' constants. After the solve, porosity and unit weight are refreshed, everything returns to
    ''' the soil's units, and HasVolumeMass is set. A failed solve restores the converted inputs and
    ''' leaves HasVolumeMass untouched.
    ''' </summary>
    Public Shared Sub CalculateVolumeMass(ByVal oneSoil As OneSoil)
        If oneSoil Is Nothing OrElse oneSoil.SoilSettings_General Is Nothing Then
            Exit Sub
        End If

        ' Both constants are fetched in metric whatever the soil's own unit, because all solving
        ' is done in metric.
        Density_of_water = GeneralDEF.UNITS.GetDEFWaterDensity(GeneralDEF.UNIT_TYPE.METRIC)
        Acceleration_of_gravity = GeneralDEF.UNITS.GetDEFGravity(GeneralDEF.UNIT_TYPE.METRIC)


        ' toMetric fails only when the settings are Nothing, which the guard above has already
        ' excluded.
        If toMetric(oneSoil) = False Then
            Exit Sub
        End If

        getCombination(oneSoil)

        ' The settings members are passed ByRef, so the solver's results end up back in the soil's
        ' settings. Even on failure, the four quantities the chosen case solves for come back as
        ' NaN, because each case clears them before validating its inputs.
        If Calc_VolumeMass(theCombination, oneSoil.SoilSettings_General.Saturation, oneSoil.SoilSettings_General.VolumetricWaterContent, oneSoil.SoilSettings_General.satVWC, oneSoil.SoilSettings_General.VoidRatio, oneSoil.SoilSettings_General.WaterContent, oneSoil.SoilSettings_General.DryDensity, oneSoil.SoilSettings_General.TotalDensity, oneSoil.SoilSettings_General.UnitWeight, oneSoil.SoilSettings_General.SpecificGravity, oneSoil.SoilSettings_General.SolidContent) = False Then
            ' toImperial would divide values that were never converted to metric, so on failure
            ' only the inputs that toMetric and getCombination changed are converted back.
            inputsToImperial(oneSoil)
            Exit Sub
        End If

        If oneSoil.SoilSettings_General.SelectedPorosity = False Then
            ' Porosity n = e / (1 + e); for example, a void ratio of 0.65 gives 0.65 / 1.65 =
            ' 0.394. When porosity itself is locked, its entered value is kept.
            oneSoil.SoilSettings_General.satVWC = oneSoil.SoilSettings_General.VoidRatio / (1.0# + oneSoil.SoilSettings_General.VoidRatio)
        End If

        If oneSoil.SoilSettings_General.SelectedUnitWeight = False Then     ' Unit Weight
            ' Total density times gravity, divided by 1000; a total density of 2000 with a gravity
            ' of 9.81 gives 19.62. This runs only when unit weight was not locked, because a
            ' locked unit weight is itself the source of total density.
            oneSoil.SoilSettings_General.UnitWeight = oneSoil.SoilSettings_General.TotalDensity.Value * Acceleration_of_gravity / 1000.0#
        End If

        toImperial(oneSoil)
        oneSoil.HasVolumeMass = True

    End Sub

    ''' <summary>
    ''' Converts the locked densities and unit weight of an imperial soil to metric in place; metric
    ''' soils are left unchanged. Only locked values are converted, because the unlocked ones are
    ''' about to be overwritten by the solver. Returns False only when the settings are missing.
    ''' </summary>
    Private Shared Function toMetric(ByVal oneSoil As OneSoil) As Boolean
        If oneSoil.SoilSettings_General Is Nothing Then
            Return False
        End If

        If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then

            If oneSoil.SoilSettings_General.SelectedDryDensity = True Then
                ' Multiplying by this factor turns an imperial density into the metric density the
                ' solver expects; toImperial and inputsToImperial divide by the same factor.
                oneSoil.SoilSettings_General.DryDensity = oneSoil.SoilSettings_General.DryDensity * 16.01849937438965  '   Dry Density
            End If

            If oneSoil.SoilSettings_General.SelectedTotalDensity = True Then
                oneSoil.SoilSettings_General.TotalDensity = oneSoil.SoilSettings_General.TotalDensity * 16.01849937438965  '   Total Density
            End If

            If oneSoil.SoilSettings_General.SelectedUnitWeight = True Then     ' Unit Weight
                ' Unit weight has its own factor and is divided here, the inverse of the
                ' multiplication in toImperial.
                oneSoil.SoilSettings_General.UnitWeight = oneSoil.SoilSettings_General.UnitWeight / 6.365880489349365
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Converts densities and unit weight back to imperial after a successful solve. Unlike
    ''' toMetric, it converts all three whether or not they were locked, because after the solve
    ''' each holds a metric value, either entered and converted or freshly computed.
    ''' </summary>
    Private Shared Sub toImperial(ByVal oneSoil As OneSoil)


        If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            oneSoil.SoilSettings_General.DryDensity = oneSoil.SoilSettings_General.DryDensity / 16.01849937438965  '    Dry Density
            oneSoil.SoilSettings_General.TotalDensity = oneSoil.SoilSettings_General.TotalDensity / 16.01849937438965    '   Total Density
            oneSoil.SoilSettings_General.UnitWeight = oneSoil.SoilSettings_General.UnitWeight * 6.365880489349365     ' Unit Weight
        End If

    End Sub

    ''' <summary>
    ''' Returns the values that toMetric and getCombination put in metric to the soil's imperial
    ''' units, for a run that ends without a solve.
    ''' </summary>
    Private Shared Sub inputsToImperial(ByVal oneSoil As OneSoil)
        If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
            If oneSoil.SoilSettings_General.SelectedDryDensity = True Then
                oneSoil.SoilSettings_General.DryDensity = oneSoil.SoilSettings_General.DryDensity / 16.01849937438965
            End If
            ' Total density is converted back even when only unit weight was locked, because
            ' getCombination filled it in metric from the unit weight.
            If oneSoil.SoilSettings_General.SelectedTotalDensity = True OrElse oneSoil.SoilSettings_General.SelectedUnitWeight = True Then
                oneSoil.SoilSettings_General.TotalDensity = oneSoil.SoilSettings_General.TotalDensity / 16.01849937438965
            End If
            If oneSoil.SoilSettings_General.SelectedUnitWeight = True Then
                oneSoil.SoilSettings_General.UnitWeight = oneSoil.SoilSettings_General.UnitWeight * 6.365880489349365
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the solver code by appending one digit per locked quantity in a fixed order, so
    ''' digits appear in non-decreasing order: 1 saturation, 2 volumetric water content, 3 porosity
    ''' or void ratio, 4 water content, 5 dry density, 6 total density or unit weight, 7 specific
    ''' gravity. For example, locking saturation, void ratio and specific gravity gives "137".
    ''' Locking both quantities that share a digit, such as porosity and void ratio, gives a
    ''' repeated digit like "33", which matches no solver case.
    ''' </summary>
    Private Shared Sub getCombination(ByVal oneSoil As OneSoil)

        ' Reset so that a code from an earlier call never carries into this one.
        theCombination = ""

        If oneSoil.SoilSettings_General.SelectedSaturation = True Then
            theCombination = theCombination & "1"
        End If

        If oneSoil.SoilSettings_General.SelectedVWC = True Then
            theCombination = theCombination & "2"
        End If

        ' The solver works only with void ratio, so a locked porosity is turned into e = n / (1 −
        ' n) and reported as digit 3; for example, a porosity of 0.4 gives 0.4 / 0.6 = 0.667. When
        ' the soil has no SVFlux settings, the void ratio is set to NaN instead.
        If oneSoil.SoilSettings_General.SelectedPorosity = True Then
            If oneSoil.SoilSettings_SVFlux Is Nothing Then ' 20220620
                oneSoil.SoilSettings_General.VoidRatio = Double.NaN
            Else
                oneSoil.SoilSettings_General.VoidRatio = oneSoil.SoilSettings_General.satVWC / (1.0# - oneSoil.SoilSettings_General.satVWC)
            End If


            theCombination = theCombination & "3"
        End If


        If oneSoil.SoilSettings_General.SelectedVoidRatio = True Then
            theCombination = theCombination & "3"
        End If

        If oneSoil.SoilSettings_General.SelectedWaterContent = True Then
            theCombination = theCombination & "4"
        End If

        If oneSoil.SoilSettings_General.SelectedDryDensity = True Then
            theCombination = theCombination & "5"
        End If

        If oneSoil.SoilSettings_General.SelectedTotalDensity = True Then
            theCombination = theCombination & "6"
        End If

        ' A locked unit weight is converted to total density using the shared water density and
        ' gravity, then counted as digit 6, so the solver needs only the total-density formulas.
        ' An invalid unit weight yields a NaN total density rather than an exception. This is why
        ' callers must load the shared constants and convert inputs to metric first.
        If oneSoil.SoilSettings_General.SelectedUnitWeight = True Then     ' Unit Weight
            If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.UnitWeight) = False Then
                oneSoil.SoilSettings_General.TotalDensity = Double.NaN
            Else
                oneSoil.SoilSettings_General.TotalDensity = oneSoil.SoilSettings_General.UnitWeight * Density_of_water / Acceleration_of_gravity
            End If

            theCombination = theCombination & "6"
        End If


        If oneSoil.SoilSettings_General.SelectedSpecificGravity = True Then
            theCombination = theCombination & "7"
        End If

    End Sub

    ''' <summary>
    ''' Solves one code. sThree selects the case; each case first sets its four unknowns to NaN,
    ''' checks its three inputs with Validator.IsValidDouble, then derives the unknowns from the
    ''' phase relations, with ρw the shared water density: S·e = w·Gs, ρd = Gs·ρw / (1 + e), ρt =
    ''' (Gs + S·e)·ρw / (1 + e) = ρd·(1 + w), and θ = S·e / (1 + e). It returns True only when a
    ''' case's inputs pass; a code with no case returns False and writes nothing. On success, solids
    ''' content is also set.
    ''' </summary>
    Public Shared Function Calc_VolumeMass(ByVal sThree As String, ByRef fSat As Nullable(Of Double),
                                           ByRef vwc As Nullable(Of Double), ByRef fPor As Double,
                                           ByRef fVoid As Double, ByRef fWat As Nullable(Of Double), ByRef pd As Nullable(Of Double),
                                           ByRef pt As Nullable(Of Double), ByRef tuw As Double, ByRef Gs As Double, ByRef Sc As Double) As Boolean

        Dim bv As Double

        ' Default result. The Case Else and every failed input check keep it False, which also
        ' stops the solids-content step at the end from running.
        Calc_VolumeMass = False
        Select Case sThree
            ' Saturation, void ratio and water content are known. Example: S = 0.5, e = 0.8 and w
            ' = 0.15 give Gs = 0.4 / 0.15 = 2.667 and θ = 0.4 / 1.8 = 0.222.
            Case "134"

                Gs = Double.NaN
                pd = Double.NaN
                pt = Double.NaN
                vwc = Double.NaN
                ' Calling .Value on a Nullable that holds nothing throws, so every Nullable input
                ' of the chosen case must hold a value before this call. A held number that the
                ' validator rejects reaches the False branch instead.
                If SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values
                    Gs = fSat.Value * fVoid / fWat.Value                ' Specific gravity relationship with water content
                    pd = (Gs / (1.0# + fVoid)) * Density_of_water       ' Dry Density
                    pt = (Gs + fSat * fVoid) * Density_of_water / (1.0# + fVoid)    ' Total Density
                    vwc = (fSat * fVoid) / (1.0# + fVoid)               ' Volumetric Water Content
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            ' Dry density gives Gs directly from ρd = Gs·ρw / (1 + e), and water content then
            ' follows from S·e = w·Gs.
            Case "135"

                Gs = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    Then ' Validate Input values

                    Gs = pd.Value * (1.0# + fVoid) / Density_of_water

                    fWat = fVoid * fSat / Gs
                    pt = (Gs + fSat * fVoid) * Density_of_water / (1.0# + fVoid)
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "136"

                Gs = Double.NaN
                fWat = Double.NaN
                pd = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    Then ' Validate Input values
                    ' Rearranging ρt(1 + e) = (Gs + S·e)·ρw gives specific gravity as ρt(1 + e)/ρw
                    ' − S·e; dry density then follows as ρt / (1 + w).
                    Gs = pt.Value * (1.0# + fVoid) / Density_of_water - fSat.Value * fVoid
                    fWat = fVoid * fSat / Gs
                    pd = pt / (1.0# + fWat)
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            ' Get_VolumeMass_Shrink also uses this case as its fallback. Example with S = 1, e =
            ' 0.65 and Gs = 2.65: ρd = 1.606·ρw, w = 0.65 / 2.65 = 0.245, ρt = 1.606·ρw·1.245 =
            ' 2.0·ρw, and θ = 0.65 / 1.65 = 0.394.
            Case "137"

                pd = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    Then ' Validate Input values

                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    fWat = fVoid * fSat / Gs
                    pt = pd * (1.0# + fWat)
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If
            Case "124"
                fVoid = Double.NaN
                Gs = Double.NaN
                pd = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values

                    ' Cases starting with "12" first recover the void ratio: θ / S is the porosity
                    ' n, and e = n / (1 − n). Example: θ = 0.3 and S = 0.75 give n = 0.4 and e =
                    ' 0.667. S = 0 makes θ / S infinite, and θ equal to S makes the denominator
                    ' zero.
                    fVoid = vwc.Value / fSat.Value / (1.0# - vwc.Value / fSat.Value)
                    Gs = fSat.Value * fVoid / fWat.Value
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    pt = (Gs + fSat * fVoid) * Density_of_water / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "125"

                fVoid = Double.NaN
                Gs = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    Then ' Validate Input values
                    ' Once e is known, the remaining steps match case "135".
                    fVoid = vwc.Value / fSat.Value / (1.0# - vwc.Value / fSat.Value)
                    Gs = pd.Value * (1.0# + fVoid) / Density_of_water
                    fWat = fVoid * fSat / Gs
                    pt = (Gs + fSat * fVoid) * Density_of_water / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            ' The SVFLUX wrapper lands here when void ratio and dry density are unlocked. With S =
            ' 1 and θ equal to the porosity, e comes straight from that porosity, and the rest
            ' matches case "136".
            Case "126"

                fVoid = Double.NaN
                Gs = Double.NaN
                fWat = Double.NaN
                pd = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    Then ' Validate Input values
                    fVoid = vwc.Value / fSat.Value / (1.0# - vwc.Value / fSat.Value)
                    Gs = pt.Value * (1.0# + fVoid) / Density_of_water - fSat.Value * fVoid
                    fWat = fVoid * fSat / Gs
                    pd = pt / (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            ' The EVNERA wrapper lands here when void ratio and dry density are unlocked; once e
            ' is found, the steps match case "137".
            Case "127"

                fVoid = Double.NaN
                pd = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    Then ' Validate Input values
                    fVoid = vwc.Value / fSat.Value / (1.0# - vwc.Value / fSat.Value)
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    fWat = fVoid * fSat / Gs
                    pt = pd * (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "145"

                pt = Double.NaN
                fVoid = Double.NaN
                Gs = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values

                    pt = pd * (1.0# + fWat)
                    ' Eliminating Gs between e = w·Gs / S and Gs = ρd(1 + e)/ρw gives e = ρd·w /
                    ' (S·ρw − ρd·w), which is this line rearranged. The denominator is zero when
                    ' ρd·w equals S·ρw.
                    fVoid = pd.Value * fWat.Value / (fSat.Value * (Density_of_water - pd.Value * fWat.Value / fSat.Value))
                    Gs = fSat.Value * fVoid / fWat.Value
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "146"

                pd = Double.NaN
                fVoid = Double.NaN
                Gs = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values

                    ' Dry density comes first from ρt / (1 + w), after which the steps match case
                    ' "145".
                    pd = pt / (1.0# + fWat)
                    fVoid = pd.Value * fWat.Value / (fSat.Value * (Density_of_water - pd.Value * fWat.Value / fSat.Value))
                    Gs = fSat.Value * fVoid / fWat.Value
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "147"

                fVoid = Double.NaN
                pd = Double.NaN
                pt = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values

                    ' e = w·Gs / S; for example, w = 0.2, Gs = 2.7 and S = 0.9 give e = 0.6.
                    fVoid = fWat.Value * Gs / fSat.Value
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    pt = pd * (1.0# + fWat)
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "156"

                fWat = Double.NaN
                fVoid = Double.NaN
                Gs = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) _
                    Then ' Validate Input values

                    ' Water content from the density ratio, w = ρt / ρd − 1; for example, 2000 /
                    ' 1600 − 1 = 0.25. A zero water content would make the Gs line below divide by
                    ' zero.
                    fWat = pt / pd - 1.0#
                    fVoid = pd.Value * fWat.Value / (fSat.Value * (Density_of_water - pd.Value * fWat.Value / fSat.Value))
                    Gs = fSat.Value * fVoid / fWat.Value
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "157"

                fVoid = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) Then ' Validate Input values

                    ' From ρd = Gs·ρw / (1 + e), the void ratio is Gs·ρw / ρd − 1.
                    fVoid = Gs * Density_of_water / pd.Value - 1.0#
                    fWat = fVoid * fSat / Gs
                    pt = pd * (1.0# + fWat)
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "167"

                fVoid = Double.NaN
                fWat = Double.NaN
                pd = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fSat.Value) Then ' Validate Input values

                    ' Solving ρt(1 + e) = (Gs + S·e)·ρw for e; the denominator is zero when ρt
                    ' equals S·ρw.
                    fVoid = (Gs * Density_of_water - pt.Value) / (pt.Value - fSat.Value * Density_of_water)
                    fWat = fVoid * fSat / Gs
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "234"

                fSat = Double.NaN
                Gs = Double.NaN
                pd = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    Then ' Validate Input values
                    ' Saturation is recovered from θ = S·e / (1 + e); a void ratio of zero divides
                    ' by zero. The rest matches case "134".
                    fSat = vwc * (1.0# + fVoid) / fVoid

                    Gs = fSat.Value * fVoid / fWat.Value
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    pt = (Gs + fSat * fVoid) * Density_of_water / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "235"

                fSat = Double.NaN
                Gs = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    Then ' Validate Input values

                    ' Cases "235" to "237" recover saturation the same way and then follow the
                    ' matching "13x" case.
                    fSat = vwc * (1.0# + fVoid) / fVoid
                    Gs = pd.Value * (1.0# + fVoid) / Density_of_water
                    fWat = fVoid * fSat / Gs
                    pt = (Gs + fSat * fVoid) * Density_of_water / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "236"

                fSat = Double.NaN
                Gs = Double.NaN
                fWat = Double.NaN
                pd = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    Then ' Validate Input values
                    fSat = vwc * (1.0# + fVoid) / fVoid

                    Gs = pt.Value * (1.0# + fVoid) / Density_of_water - fSat.Value * fVoid
                    fWat = fVoid * fSat / Gs
                    pd = pt / (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "237"

                fSat = Double.NaN
                pd = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    Then ' Validate Input values

                    fSat = vwc * (1.0# + fVoid) / fVoid
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    fWat = fVoid * fSat / Gs
                    pt = pd * (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "345"

                Gs = Double.NaN
                pt = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values
                    Gs = pd.Value * (1.0# + fVoid) / Density_of_water
                    pt = pd * (1.0# + fWat)
                    ' With e and w known, saturation comes from S·e = w·Gs once Gs has been found
                    ' from dry density.
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "346"

                Gs = Double.NaN
                pd = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values
                    ' Gs = ρd(1 + e)/ρw, with ρd replaced by ρt / (1 + w).
                    Gs = pt.Value * (1.0# + fVoid) / (Density_of_water * (1.0# + fWat.Value))
                    pd = pt / (1.0# + fWat)
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "347"

                pd = Double.NaN
                pt = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values
                    ' Get_VolumeMass_Shrink solves with this case first, since a shrinkage curve
                    ' point gives e and w and the soil gives Gs.
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    pt = pd * (1.0# + fWat)
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "356"

                fWat = Double.NaN
                Gs = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    Then ' Validate Input values
                    ' Water content from the density ratio, then Gs as in case "346".
                    fWat = pt / pd - 1.0#
                    Gs = pt.Value * (1.0# + fVoid) / (Density_of_water * (1.0# + fWat.Value))
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If


            Case "367"

                fWat = Double.NaN
                pd = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fVoid) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    Then ' Validate Input values
                    ' Rearranges ρt = Gs·ρw(1 + w)/(1 + e) for w.
                    fWat = pt * (1.0# + fVoid) / (Gs * Density_of_water) - 1.0#
                    pd = pt / (1.0# + fWat)
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "247"

                fVoid = Double.NaN
                fSat = Double.NaN
                pd = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values
                    ' bv is w·Gs, which equals S·e; since θ(1 + e) = S·e, e = (w·Gs − θ)/θ.
                    ' Example: w = 0.2, Gs = 2.7 and θ = 0.3 give bv = 0.54 and e = 0.8.
                    bv = (fWat.Value * Gs)
                    fVoid = (bv - vwc) / vwc
                    fSat = fWat * Gs / fVoid
                    pd = Gs / (1.0# + fVoid) * Density_of_water
                    pt = pd * (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "257"

                fVoid = Double.NaN
                fSat = Double.NaN
                fWat = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) Then ' Validate Input values

                    ' Void ratio from Gs and dry density, then saturation from θ as in case "237".
                    fVoid = Gs * Density_of_water / pd.Value - 1.0#
                    fSat = vwc * (1.0# + fVoid) / fVoid
                    fWat = fVoid * fSat / Gs
                    pt = pd * (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "267"

                fVoid = Double.NaN
                fSat = Double.NaN
                fWat = Double.NaN
                pd = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(vwc.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    Then ' Validate Input values

                    ' Sign-flipped form of e = (Gs·ρw + θ·ρw − ρt)/(ρt − θ·ρw), obtained from ρt =
                    ' Gs·ρw/(1 + e) + θ·ρw.
                    fVoid = -(vwc.Value * Density_of_water + Gs * Density_of_water - pt.Value) / (-(pt.Value) + vwc.Value * Density_of_water)
                    fSat = vwc * (1.0# + fVoid) / fVoid
                    fWat = fVoid * fSat / Gs
                    pd = (pt / (1.0# + fWat))
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "457"

                fVoid = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                pt = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values

                    ' Void ratio from Gs and dry density, then saturation from S·e = w·Gs.
                    fVoid = Gs * Density_of_water / (pd.Value) - 1.0#
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    pt = pd * (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "467"

                fVoid = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                pd = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(Gs) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(fWat.Value) _
                    Then ' Validate Input values

                    ' Equal to (Gs·ρw(1 + w) − ρt)/ρt, obtained from ρt = Gs·ρw(1 + w)/(1 + e).
                    fVoid = -(-(fWat.Value) * Gs * Density_of_water - Gs * Density_of_water + pt.Value) / pt.Value
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    pd = pt / (1.0# + fWat)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case "567"

                fWat = Double.NaN
                fVoid = Double.NaN
                fSat = Double.NaN
                vwc = Double.NaN
                If SYMENIAUtilities.Validator.IsValidDouble(pt.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(pd.Value) _
                    AndAlso SYMENIAUtilities.Validator.IsValidDouble(Gs) Then ' Validate Input values
                    ' Water content comes from the density ratio and void ratio from dry density,
                    ' each independently; saturation then follows from S = w·Gs / e.
                    fWat = pt / pd - 1.0#
                    fVoid = Gs * Density_of_water / (pd.Value) - 1.0#
                    fSat = fWat * Gs / fVoid
                    vwc = (fSat * fVoid) / (1.0# + fVoid)
                    Calc_VolumeMass = True
                Else
                    Calc_VolumeMass = False
                End If

            Case Else
                Calc_VolumeMass = False

        End Select


        If Calc_VolumeMass = True Then
            ' Solids content Gs / (e + Gs), written only on success so that a failed case leaves
            ' the caller's value unchanged. Example: Gs = 2.65 and e = 0.65 give 2.65 / 3.30 =
            ' 0.803.
            Sc = Gs / (fVoid + Gs)
        End If

    End Function

    ''' <summary>
    ''' Loads the stored volume–mass values and lock flags for the soil's GUID from the first row
    ''' DBController returns, creating empty general settings first if needed. Returns True once the
    ''' query completes, even when no row comes back and nothing changes; any exception returns
    ''' False. The "Porosity" column fills satVWC, and each "locked" column fills the matching
    ''' Selected flag that getCombination reads.
    ''' </summary>
    Public Shared Function GetVolumeMess(ByVal oneSoil As OneSoil) As Boolean

        If oneSoil Is Nothing Then
            Return False
        End If

        If oneSoil.SoilSettings_General Is Nothing Then
            oneSoil.SoilSettings_General = New SOIL_GENERAL
        End If

        Try
            Dim dataTable As DataTable = DBController.Instance.GetVolumeMess(oneSoil.SoilGUID)

            If dataTable IsNot Nothing AndAlso dataTable.Rows.Count > 0 Then

                oneSoil.SoilSettings_General.SpecificGravity = DBController.convertDBDouble(dataTable.Rows(0)("SpecificGravity"))
                oneSoil.SoilSettings_General.WaterContent = DBController.convertDBDouble(dataTable.Rows(0)("WaterContent"))
                oneSoil.SoilSettings_General.satVWC = DBController.convertDBDouble(dataTable.Rows(0)("Porosity"))
                oneSoil.SoilSettings_General.VoidRatio = DBController.convertDBDouble(dataTable.Rows(0)("VoidRatio"))
                oneSoil.SoilSettings_General.DryDensity = DBController.convertDBDouble(dataTable.Rows(0)("DryDensity"))
                oneSoil.SoilSettings_General.TotalDensity = DBController.convertDBDouble(dataTable.Rows(0)("TotalDensity"))
                oneSoil.SoilSettings_General.UnitWeight = DBController.convertDBDouble(dataTable.Rows(0)("TotalUnitWeight"))
                oneSoil.SoilSettings_General.Saturation = DBController.convertDBDouble(dataTable.Rows(0)("Saturation"))
                oneSoil.SoilSettings_General.VolumetricWaterContent = DBController.convertDBDouble(dataTable.Rows(0)("VolumetricWaterContent"))

                oneSoil.SoilSettings_General.SelectedSpecificGravity = DBController.convertDBBoolean(dataTable.Rows(0)("lockedSpecificGravity"))

                oneSoil.SoilSettings_General.SelectedWaterContent = DBController.convertDBBoolean(dataTable.Rows(0)("lockedWaterContent"))

                oneSoil.SoilSettings_General.SelectedPorosity = DBController.convertDBBoolean(dataTable.Rows(0)("lockedPorosity"))

                oneSoil.SoilSettings_General.SelectedVoidRatio = DBController.convertDBBoolean(dataTable.Rows(0)("lockedVoidRatio"))
                oneSoil.SoilSettings_General.SelectedDryDensity = DBController.convertDBBoolean(dataTable.Rows(0)("lockedDryDensity"))

                oneSoil.SoilSettings_General.SelectedTotalDensity = DBController.convertDBBoolean(dataTable.Rows(0)("lockedTotalDensity"))
                oneSoil.SoilSettings_General.SelectedUnitWeight = DBController.convertDBBoolean(dataTable.Rows(0)("lockedTotalUnitWeight"))

                oneSoil.SoilSettings_General.SelectedSaturation = DBController.convertDBBoolean(dataTable.Rows(0)("lockedSaturation"))
                oneSoil.SoilSettings_General.SelectedVWC = DBController.convertDBBoolean(dataTable.Rows(0)("lockedVWC"))

            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Checks that the soil holds a full solved set. Every value CalculateVolumeMass can produce,
    ''' except solids content, must be a valid double, and each Nullable must also hold a value. The
    ''' first failing check returns False. Get_VolumeMass_Shrink relies on this before reusing the
    ''' stored values.
    ''' </summary>
    Public Shared Function VolumeMessCalcValidated(ByVal oneSoil As OneSoil) As Boolean

        If oneSoil Is Nothing Then
            Return False
        End If

        If oneSoil.SoilSettings_General Is Nothing Then
            Return False
        End If

        If Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.SpecificGravity) Then
            Return False
        End If

        ' HasValue is tested first and OrElse short-circuits, so .Value never runs on an empty
        ' Nullable.
        If oneSoil.SoilSettings_General.DryDensity.HasValue = False OrElse Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.DryDensity.Value) Then
            Return False
        End If


        If oneSoil.SoilSettings_General.TotalDensity.HasValue = False OrElse Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.TotalDensity.Value) Then
            Return False
        End If

        If Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.satVWC) Then
            Return False
        End If

        If Validator.IsValidDouble(oneSoil.SoilSettings_General.VoidRatio) = False Then
            Return False
        End If

        If oneSoil.SoilSettings_General.VolumetricWaterContent.HasValue = False OrElse Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.VolumetricWaterContent.Value) Then
            Return False
        End If


        If oneSoil.SoilSettings_General.WaterContent.HasValue = False OrElse Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.WaterContent.Value) Then
            Return False
        End If

        If Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.UnitWeight) Then
            Return False
        End If

        If oneSoil.SoilSettings_General.Saturation.HasValue = False OrElse Not SYMENIAUtilities.Validator.IsValidDouble(oneSoil.SoilSettings_General.Saturation.Value) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Recomputes volume–mass values for the start of a shrinkage curve. It needs a solved,
    ''' validated soil with shrinkage lab data. It reads the first water content and void ratio from
    ''' the soil's curve lists after the sort call and keeps each only if it exceeds the soil's own
    ''' value. When either is kept, it re-solves with code "347". Results go to the ByRef arguments
    ''' rather than the soil, except solids content. An exception, missing lab data or an unsolved
    ''' soil returns False.
    ''' </summary>
    Public Shared Function Get_VolumeMass_Shrink(ByVal aSoil As OneSoil, ByRef Saturation As Nullable(Of Double), ByRef VWC As Nullable(Of Double), ByRef Porosity As Double, ByRef VR As Double, ByRef WC As Nullable(Of Double), ByRef DryDensity As Nullable(Of Double), ByRef TotalDensity As Nullable(Of Double), ByRef UW As Double, ByRef Gs As Double) As Boolean

        Dim doShrink As Boolean = False
        Dim aWC, aVR As Double
        Dim ListWC As New List(Of Double)
        Dim ListVR As New List(Of Double)

        If aSoil Is Nothing OrElse aSoil.SoilData Is Nothing OrElse aSoil.Shrinkage Is Nothing Then
            Return False
        End If

        Try
            If aSoil.HasVolumeMass = True Then
                If VolumeMessCalcValidated(aSoil) = True Then
                    ' Both curve lists are passed to the sort call together, and entry 0 of each
                    ' is read afterwards. A Nothing shreVoid_Ratio makes AddRange throw, which
                    ' ends in the Catch.
                    If aSoil.SoilData.shreGWC IsNot Nothing AndAlso aSoil.SoilData.shreGWC.Count > 0 Then
                        ListWC.AddRange(aSoil.SoilData.shreGWC)
                        ListVR.AddRange(aSoil.SoilData.shreVoid_Ratio)
                        Algorithms.Bubble_Sort_Descending_ForDoubleList(ListWC.Count, ListWC, ListVR)
                        aWC = ListWC(0)
                        ' Comparing a Double with a Nullable Double is a lifted comparison that an
                        ' empty value would make false, but VolumeMessCalcValidated has already
                        ' required a value.
                        If aWC > aSoil.SoilSettings_General.WaterContent Then
                            WC = aWC
                            doShrink = True
                        Else
                            WC = aSoil.SoilSettings_General.WaterContent
                        End If

                        aVR = ListVR(0)
                        If aVR > aSoil.SoilSettings_General.VoidRatio Then
                            VR = aVR
                            doShrink = True
                        Else
                            VR = aSoil.SoilSettings_General.VoidRatio
                        End If

                        Gs = aSoil.SoilSettings_General.SpecificGravity

                        ' doShrink is set when either curve value exceeds the soil's value. Case
                        ' "347" solves saturation, θ and the densities from e, w and Gs. If it
                        ' fails, the soil's saturation is supplied and case "137" solves again,
                        ' replacing the water content with one derived from e, S and Gs.
                        If doShrink = True Then
                            If Calc_VolumeMass("347", Saturation, VWC, Porosity, VR, WC, DryDensity, TotalDensity, UW, Gs, aSoil.SoilSettings_General.SolidContent) = True Then
                                Return True
                            End If
                            Saturation = aSoil.SoilSettings_General.Saturation
                            Return Calc_VolumeMass("137", Saturation, VWC, Porosity, VR, WC, DryDensity, TotalDensity, UW, Gs, aSoil.SoilSettings_General.SolidContent)
                        Else
                            ' When neither curve value is larger, the soil's own water content,
                            ' void ratio and saturation are returned; the density and θ arguments
                            ' stay as the caller passed them.
                            Saturation = aSoil.SoilSettings_General.Saturation
                            Return True
                        End If

                    Else
                        ' Shown when the soil has no shrinkage water contents; execution then
                        ' falls through to Return False.
                        MessageBox.Show("Require Shrinkage Lab data to process the calculation.", GlobalSettings.Language.Translate("Shrinkage Graph", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                Else
                    Return False
                End If

            End If
            ' Reached when HasVolumeMass is False or after the message above.
            Return False

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds a multi-line summary of the solved values, or an empty string when the soil is
    ''' missing, unsolved or has no settings. Fractions such as saturation, porosity, water content
    ''' and solids content are multiplied by 100 and shown as percentages. Numbers are printed as
    ''' stored, so only the unit labels differ between branches, matching the unit system toImperial
    ''' leaves the values in.
    ''' </summary>
    Public Shared Function VMCtoTXT(ByVal oneSoil As OneSoil) As String
        Dim strSummary As String = ""

        If oneSoil Is Nothing Then
            Return ""
        End If

        If oneSoil.HasVolumeMass = False Then
            Return ""
        End If

        If oneSoil.SoilSettings_General Is Nothing Then
            Return ""
        End If

        ' Any unit other than METRIC takes the imperial labels.
        If oneSoil.SoilUnit = GeneralDEF.UNIT_TYPE.METRIC Then
            ' Each Nullable is boxed into String.Format, and an empty one formats as an empty
            ' string rather than throwing.
            strSummary = "Saturation = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.Saturation * 100) & " %" & _
                vbCrLf & "Volumetric Water Content = " & String.Format("{0:F3}", oneSoil.SoilSettings_General.VolumetricWaterContent) & _
                vbCrLf & "Porosity = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.satVWC * 100) & " %" & _
                vbCrLf & "Void Ratio = " & String.Format("{0:F3}", oneSoil.SoilSettings_General.VoidRatio) & _
                vbCrLf & "Water Content = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.WaterContent * 100) & " %" & _
                vbCrLf & "Dry Density = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.DryDensity) & " kg/m³" & _
                vbCrLf & "Total Density = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.TotalDensity) & " kg/m³" & _
                vbCrLf & "Total Unit Weight = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.UnitWeight) & " kN/m³" & _
                vbCrLf & "Specific Gravity = " & String.Format("{0:F2}", oneSoil.SoilSettings_General.SpecificGravity) & _
                vbCrLf & "Solids Content = " & String.Format("{0:F2}", oneSoil.SoilSettings_General.SolidContent * 100) & " %"

        Else
            strSummary = "Saturation = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.Saturation * 100) & " %" & _
                vbCrLf & "Volumetric Water Content = " & String.Format("{0:F3}", oneSoil.SoilSettings_General.VolumetricWaterContent) & _
                vbCrLf & "Porosity = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.satVWC * 100) & " %" & _
                vbCrLf & "Void Ratio = " & String.Format("{0:F3}", oneSoil.SoilSettings_General.VoidRatio) & _
                vbCrLf & "Water Content = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.WaterContent * 100) & " %" & _
                vbCrLf & "Dry Density = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.DryDensity) & " lb/ft³" & _
                vbCrLf & "Total Density = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.TotalDensity) & " lb/ft³" & _
                vbCrLf & "Total Unit Weight = " & String.Format("{0:F1}", oneSoil.SoilSettings_General.UnitWeight) & " lb/ft³" & _
                vbCrLf & "Specific Gravity = " & String.Format("{0:F2}", oneSoil.SoilSettings_General.SpecificGravity) & _
                vbCrLf & "Solids Content = " & String.Format("{0:F2}", oneSoil.SoilSettings_General.SolidContent * 100) & " %"

        End If


        Return strSummary

    End Function

End Class
End Namespace
