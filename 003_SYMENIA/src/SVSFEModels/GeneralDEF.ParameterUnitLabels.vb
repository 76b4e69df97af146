' Turns a parameter key into the unit label shown next to a value, and supplies a few physical
' constants, each in metric or imperial form. GetUnits walks one long ElseIf chain on the key and
' builds the label from fixed strings, the caller's time unit, and a length unit from
' DisplayLengthUnit. For some keys the label also depends on which product is running. The
' constant functions use the same unit system switch, and their values carry the units that
' GetUnits prints for the matching keys. Nothing here keeps state between calls.
Option Strict On
Imports SYMENIA.SVSFEModels

Namespace SVSFEModels
Partial Public Class GeneralDEF
#Region "Units"
    Partial Public Class UNITS
        ' Public Const Density_of_water As Single = 1000  'kg/m3
        ''' <summary>
        ''' Maps a parameter key to a display unit label for metric or imperial units. The first
        ''' matching key wins. A key that matches no branch, or an empty key, returns an empty
        ''' string. A Nothing strParameter throws at the first ToLower call. The keys checked with
        ''' ToLower match in any case. The keys compared directly ("gravity_seconds",
        ''' "gravity_anytimeunits", "gravity_comparison", "%", "mm/day", "moment", "tensile",
        ''' "thermalexpansion", "meltfactor", "strain", "percent") match only when spelled exactly
        ''' as written.
        ''' </summary>
        Public Shared Function GetUnits(softwareID As GlobalSettings.SYMENIA_SOFTWARE, theUnitType As UNIT_TYPE, theTimeUnit As String, strParameter As String, Optional theLengthUnit As String = "") As String
            ' Branches that match but assign nothing leave this empty, and the empty value is what
            ' the final Return gives back.
            Dim LabelUnit As String = ""
            ' The length label is worked out once, before the key is looked at, and then reused by
            ' every composite label below. It is evaluated even for keys that never use it.
            Dim UnitLength As String = DisplayLengthUnit(theLengthUnit, theUnitType)
            ' Each ToLower comparison lowercases the key again, so "HC" and "Velocity" both land
            ' here. Both unit systems join UnitLength and the time unit the same way: "m" and
            ' "day" give "m/day".
            If strParameter.ToLower = "hc" OrElse strParameter.ToLower = "velocity" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = UnitLength & "/" & theTimeUnit
                Else
                    LabelUnit = UnitLength & "/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "stress" OrElse strParameter.ToLower = "pressure" Then
                ' Any UNIT_TYPE value other than METRIC takes the imperial label here, as in the
                ' other two-way branches in this function.
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kPa"
                Else
                    LabelUnit = "psf"
                End If
            ElseIf strParameter.ToLower = "inversestress" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "1/kPa"
                Else
                    LabelUnit = "1/psf"
                End If
            ElseIf strParameter.ToLower = "time" Then
                ' The caller's time unit is returned exactly as passed, so an empty time unit
                ' gives an empty label.
                LabelUnit = theTimeUnit
            ElseIf strParameter.ToLower = "length" Then
                ' The arguments match the call that set UnitLength, so this label equals
                ' UnitLength.
                LabelUnit = DisplayLengthUnit(theLengthUnit, theUnitType)
            ElseIf strParameter.ToLower = "force" Then
                ' "force" and "pointload" produce identical labels.
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN"
                Else
                    LabelUnit = "lbf"
                End If
            ElseIf strParameter.ToLower = "forceperlength" Then
                ' "forceperlength", "lineload" and the exact-case "tensile" all produce kN/m or
                ' lbf/ft.
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN/m"
                Else
                    LabelUnit = "lbf/ft"
                End If
            ElseIf strParameter.ToLower = "forceperarea" Then
                ' "forceperarea" and "distributedload" produce identical labels.
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN/m^2"
                Else
                    LabelUnit = "lbf/ft^2"
                End If
            ElseIf strParameter.ToLower = "pointload" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN"
                Else
                    LabelUnit = "lbf"
                End If
            ElseIf strParameter.ToLower = "lineload" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN/m"
                Else
                    LabelUnit = "lbf/ft"
                End If
            ElseIf strParameter.ToLower = "distributedload" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN/m^2"
                Else
                    LabelUnit = "lbf/ft^2"
                End If
            ElseIf strParameter.ToLower = "area" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "m^2"
                Else
                    LabelUnit = "ft^2"
                End If
            ElseIf strParameter.ToLower = "volume" Then
                ' What "volume" means depends on the product. CHEMFLUX gets a mass unit and SVHEAT
                ' an energy unit. SVFLUX, SVAIRFLOW and any product not listed get a cubic length.
                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "m^3"
                        Else
                            LabelUnit = "ft^3"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "g"
                        Else
                            LabelUnit = "lbm"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "J"
                        Else
                            LabelUnit = "Btu"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "m^3"
                        Else
                            LabelUnit = "ft^3"
                        End If
                    Case Else
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "m^3"
                        Else
                            LabelUnit = "ft^3"
                        End If
                End Select
            ElseIf strParameter.ToLower = "gradient" Then
                ' Only SVAIRFLOW, EVNERA and SVHEAT have a gradient label. Every other product
                ' gets an empty string.
                If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                    If theUnitType = UNIT_TYPE.METRIC Then
                        LabelUnit = "kPa/m"
                    Else
                        LabelUnit = "psf/ft"
                    End If
                ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                    If theUnitType = UNIT_TYPE.METRIC Then
                        ' Chr(176) is the degree sign, so this yields "°C/m", and the imperial
                        ' branch yields "°F/ft".
                        LabelUnit = Chr(176) & "C/m"
                    Else
                        LabelUnit = Chr(176) & "F/ft"
                    End If
                Else
                    LabelUnit = ""

                End If
            ElseIf strParameter.ToLower = "heatsink" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Example: UnitLength "m" with time unit "day" gives "J/(m^3-day)".
                    LabelUnit = "J/(" & UnitLength & "^3-" & theTimeUnit & ")"
                Else
                    LabelUnit = "Btu/(" & UnitLength & "^3-" & theTimeUnit & ")"
                End If
            ElseIf strParameter.ToLower = "airsink" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kg/(" & UnitLength & "^3-" & theTimeUnit & ")"
                Else
                    LabelUnit = "lbm/(" & UnitLength & "^3-" & theTimeUnit & ")"
                End If
            ElseIf strParameter.ToLower = "unitsink" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Unlike heatsink and airsink, this label uses fixed m and ft instead of
                    ' UnitLength.
                    LabelUnit = "m^3/m^3/" & theTimeUnit
                Else
                    LabelUnit = "ft^3/ft^3/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "fluxperarea" Then
                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        ' SVFLUX and SVAIRFLOW take the cube of UnitLength, so their label is the
                        ' same in both unit systems.
                        LabelUnit = UnitLength & "^3"
                    Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "g"
                        Else
                            LabelUnit = "lbm"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "J"
                        Else
                            LabelUnit = "Btu"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                        LabelUnit = UnitLength & "^3"
                    ' SVSOLID, and any product with no case here, leaves LabelUnit empty. The
                    ' append then produces a label that starts with a slash, such as "/day/m^2".
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                End Select
                ' This append runs after every case, including the ones that set nothing.
                LabelUnit = LabelUnit & "/" & theTimeUnit & "/" & UnitLength & "^2"
            ElseIf strParameter.ToLower = "flux" Then
                ' Same two-stage pattern as "fluxperarea", but the quantity uses fixed m^3 or ft^3
                ' rather than UnitLength, and only the time unit is appended.
                Select Case softwareID
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "m^3"
                        Else
                            LabelUnit = "ft^3"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "g"
                        Else
                            LabelUnit = "lbm"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "J"
                        Else
                            LabelUnit = "Btu"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                        If theUnitType = UNIT_TYPE.METRIC Then
                            LabelUnit = "m^3"
                        Else
                            LabelUnit = "ft^3"
                        End If
                    Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                End Select
                ' Example: CHEMFLUX, metric, time unit "s" gives "g/s". SVSOLID gives just "/s".
                LabelUnit = LabelUnit & "/" & theTimeUnit
            ElseIf strParameter.ToLower = "energy" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J"
                Else
                    LabelUnit = "Btu"
                End If
            ElseIf strParameter.ToLower = "massflux" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Example: UnitLength "m" and time unit "day" give "kg/m^2/day".
                    LabelUnit = "kg/" & UnitLength & "^2/" & theTimeUnit
                Else
                    LabelUnit = "lbm/" & UnitLength & "^2/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "massflux_fehm" Then
                ' Unlike "massflux", this label has no area term: "kg/day" for time unit "day".
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kg/" & theTimeUnit
                Else
                    LabelUnit = "lbm/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "hyddisp" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Fixed m^2 or ft^2 here, while "diffusion" below builds its area from
                    ' UnitLength.
                    LabelUnit = "m^2/" & theTimeUnit
                Else
                    LabelUnit = "ft^2/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "adsorption" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "g/kg"
                Else
                    LabelUnit = "lbm/lbm"
                End If
            ElseIf strParameter.ToLower = "concentration" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "g/m^3"
                Else
                    ' The imperial concentration label is "pcf", not a mass-over-volume string
                    ' like the metric one.
                    LabelUnit = "pcf"
                End If
            ElseIf strParameter.ToLower = "inverseconcentration" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "m^3/g"
                Else
                    LabelUnit = "ft^3/lbm"
                End If
            ElseIf strParameter.ToLower = "reversedensity" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "m^3/kg"
                Else
                    LabelUnit = "ft^3/lbm"
                End If
            ElseIf strParameter.ToLower = "mass" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "g"
                Else
                    LabelUnit = "lbm"
                End If
            ElseIf strParameter = "gravity_seconds" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "m/s^2"
                Else
                    LabelUnit = "ft/s^2"
                End If
            ElseIf strParameter = "gravity_anytimeunits" OrElse strParameter = "gravity_comparison" Then
                ' The label is the same in both unit systems. Example: "m" and "s" give "m/s^2".
                LabelUnit = UnitLength & "/" & theTimeUnit & "^2"
            ElseIf strParameter.ToLower = "density" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' These units match the value returned by GetDEFWaterDensity.
                    LabelUnit = "kg/m^3"
                Else
                    LabelUnit = "lbm/ft^3"
                End If
            ElseIf strParameter.ToLower = "unitweight" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' These units match the value returned by GetDEFWaterUnitWeight.
                    LabelUnit = "kN/m^3"
                Else
                    LabelUnit = "lbf/ft^3"
                End If
            ElseIf strParameter.ToLower = "chemflux_fehm" Then
                ' This key is recognized but gets an empty label, and it stops the chain before
                ' any later branch can match.
                LabelUnit = ""
            ElseIf strParameter.ToLower = "temperature" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = Chr(176) & "C"
                Else
                    LabelUnit = Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "conductivity" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Example: time unit "s" and UnitLength "m" give "J/s-m-°C".
                    LabelUnit = "J/" & theTimeUnit & "-" & UnitLength & "-" & Chr(176) & "C"
                Else
                    LabelUnit = "Btu/" & theTimeUnit & "-" & UnitLength & "-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "convection" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J/" & theTimeUnit & "-" & UnitLength & "^2-" & Chr(176) & "C"
                Else
                    LabelUnit = "Btu/" & theTimeUnit & "-" & UnitLength & "^2-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "emit" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' K^4 appears in both systems. Only the energy unit changes between metric and
                    ' imperial.
                    LabelUnit = "J/" & theTimeUnit & "-" & UnitLength & "^2-K^4"
                Else
                    LabelUnit = "Btu/" & theTimeUnit & "-" & UnitLength & "^2-K^4"
                End If
            ElseIf strParameter.ToLower = "resistanceperarea" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Example: time unit "s" and UnitLength "m" give "s-°C/J/m^2".
                    LabelUnit = theTimeUnit & "-" & Chr(176) & "C/J/" & UnitLength & "^2"
                Else
                    LabelUnit = theTimeUnit & "-" & Chr(176) & "F/Btu/" & UnitLength & "^2"
                End If
            ElseIf strParameter.ToLower = "resistance" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = theTimeUnit & "-" & Chr(176) & "C/J"
                Else
                    LabelUnit = theTimeUnit & "-" & Chr(176) & "F/Btu"
                End If
            ElseIf strParameter.ToLower = "vhc" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' "vhc" and "volspecificheat" produce identical labels.
                    LabelUnit = "J/m^3-" & Chr(176) & "C"
                Else
                    LabelUnit = "Btu/ft^3-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "heatfusion" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J/m^3"
                Else
                    LabelUnit = "Btu/ft^3"
                End If
            ElseIf strParameter.ToLower = "volspecificheat" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J/m^3-" & Chr(176) & "C"
                Else
                    LabelUnit = "Btu/ft^3-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "massspecificheat" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J/kg-" & Chr(176) & "C"
                Else
                    LabelUnit = "Btu/lbm-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "performance" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J/" & theTimeUnit & "/" & Chr(176) & "C"
                Else
                    LabelUnit = "Btu/" & theTimeUnit & "/" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "m2f" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' "m2f" and "a" produce identical labels.
                    LabelUnit = "kPa/" & Chr(176) & "C"
                Else
                    LabelUnit = "psf/" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "wa" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' These units match the value returned by GetAirMolecularWeight.
                    LabelUnit = "kg/mol"
                Else
                    LabelUnit = "lbm/mol"
                End If
            ElseIf strParameter.ToLower = "ugs" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' The imperial form matches the unit noted on GetUniversalGasConstant. The
                    ' metric form is written with a space instead of a dot.
                    LabelUnit = "J/mol K"
                Else
                    LabelUnit = "Btu/(mol.K)"
                End If
            ElseIf strParameter.ToLower = "viscosity" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kg/" & UnitLength & "-" & theTimeUnit
                Else
                    LabelUnit = "lbm/" & UnitLength & "-" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "deg" Then
                ' Returns the literal "deg" whichever unit system is chosen.
                LabelUnit = "deg"
            ElseIf strParameter.ToLower = "radiation" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Example: UnitLength "m" and time unit "day" give "MJ/m^2/day".
                    LabelUnit = "MJ/" & UnitLength & "^2/" & theTimeUnit
                Else
                    LabelUnit = "MBtu/" & UnitLength & "^2/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "tsb" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "J/" & theTimeUnit & "/" & UnitLength & "^2/K^4"
                Else
                    LabelUnit = "Btu/" & theTimeUnit & "/" & UnitLength & "^2/K^4"
                End If
            ElseIf strParameter.ToLower = "a" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kPa/" & Chr(176) & "C"
                Else
                    LabelUnit = "psf/" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "diffusion" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Both branches build the same string, so the unit system has no effect on
                    ' this key.
                    LabelUnit = UnitLength & "^2/" & theTimeUnit
                Else
                    LabelUnit = UnitLength & "^2/" & theTimeUnit
                End If
            ElseIf strParameter.ToLower = "kvt" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = UnitLength & "^2/" & theTimeUnit & "-" & Chr(176) & "C"
                Else
                    LabelUnit = UnitLength & "^2/" & theTimeUnit & "-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower = "inversetime" Then
                ' Example: time unit "day" gives "1/day".
                LabelUnit = "1/" & theTimeUnit
            ElseIf strParameter.ToLower = "dv" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Example: UnitLength "m" and time unit "s" give "kg.m/(kN.s)".
                    LabelUnit = "kg." & UnitLength & "/(kN." & theTimeUnit & ")"
                Else
                    LabelUnit = "lbm." & UnitLength & "/(lbf." & theTimeUnit & ")"
                End If
            ElseIf strParameter = "%" Then
                LabelUnit = "%"
            ElseIf strParameter = "mm/day" Then
                LabelUnit = "mm/day"
            ElseIf strParameter = "moment" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kNm"
                Else
                    LabelUnit = "lbf-ft"
                End If
            ElseIf strParameter = "tensile" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    LabelUnit = "kN/m"
                Else
                    LabelUnit = "lbf/ft"
                End If
            ElseIf strParameter = "thermalexpansion" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    ' Returns directly instead of going through LabelUnit. The result is the same,
                    ' because nothing else runs after the chain.
                    Return "1/" & Chr(176) & "C"
                Else
                    Return "1/" & Chr(176) & "F"
                End If
            ElseIf strParameter = "meltfactor" Then
                If theUnitType = UNIT_TYPE.METRIC Then
                    Return UnitLength & "/" & theTimeUnit & "-" & Chr(176) & "C"
                Else
                    Return UnitLength & "/" & theTimeUnit & "-" & Chr(176) & "F"
                End If
            ElseIf strParameter.ToLower() = "none" OrElse strParameter = "strain" Then
                Return ""
            ElseIf strParameter = "percent" Then
                ' "percent" gives the same label as the "%" key.
                Return "%"
            ElseIf strParameter.Length = 0 Then
            End If
            ' Keys that match no branch, and the empty key, reach this point with LabelUnit still
            ' empty.
            Return LabelUnit
        End Function

        ''' <summary>
        ''' Returns the unit weight of water in the units of the "unitweight" label: 9.807 kN/m^3
        ''' for metric and 62.4 lbf/ft^3 otherwise. Any UNIT_TYPE value other than METRIC gets the
        ''' imperial value.
        ''' </summary>
        Public Shared Function GetDEFWaterUnitWeight(UnitType As UNIT_TYPE) As Single
            If UnitType = UNIT_TYPE.METRIC Then
                Return 9.807  'kN/m3
            Else
                Return 62.4   'pcf
            End If
        End Function
        ''' <summary>
        ''' Returns gravitational acceleration in the units of the "gravity_seconds" label: m/s^2
        ''' for metric and ft/s^2 otherwise. It does not depend on the caller's time unit.
        ''' </summary>
        Public Shared Function GetDEFGravity(UnitType As UNIT_TYPE) As Single
            If UnitType = UNIT_TYPE.METRIC Then
                Return 9.807  'm/sec2
            Else
                Return 32.2   'ft/sec2
            End If
        End Function
        ''' <summary>
        ''' The metric branch returns the shared Density_of_water value. The imperial branch returns
        ''' 62.4, the same number GetDEFWaterUnitWeight gives, because in imperial units the numbers
        ''' for density and unit weight of water coincide.
        ''' </summary>
        Public Shared Function GetDEFWaterDensity(UnitType As UNIT_TYPE) As Single
            If UnitType = UNIT_TYPE.METRIC Then
                Return Density_of_water  'kg/m3
            Else
                Return 62.4   'pcf
            End If
        End Function

        ''' <summary>
        ''' The imperial value is in Btu/(mol.K), the same form as the "ugs" label, so a value and
        ''' its label can be shown side by side.
        ''' </summary>
        Public Shared Function GetUniversalGasConstant(unitType As UNIT_TYPE) As Single
            If unitType = UNIT_TYPE.METRIC Then
                Return 8.3144  'J/mol.K
            Else
                Return 0.007885  'Btu/(mol.K)
            End If
        End Function
        ''' <summary>
        ''' The value is per mole in both systems. Only the mass unit changes, kg or lbm, matching
        ''' the "wa" label.
        ''' </summary>
        Public Shared Function GetAirMolecularWeight(unitType As UNIT_TYPE) As Single
            If unitType = UNIT_TYPE.METRIC Then
                Return 0.0288  'kg/mol
            Else
                Return 0.0635  'lbm/mol
            End If
        End Function
    End Class
#End Region

End Class
End Namespace
