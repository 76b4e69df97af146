Namespace SVSFEModels
Partial Public Class GeneralDEF

    Partial Public Class UNITS
        'English to metric / #/ft^2 to #/m^2
        ' Public Const METERStoFEET As Single = 3.28084
        ' Public Const KPATOPSF As Single = 20.885
        ' Public Const PSFTOKPA As Single = 0.0478813
        ' Public Const KGM3TOLBFT3 As Single = 0.062473
        ' Public Const LBFT3TOKGM3 As Single = 16.0185
        ' Public Const Density_of_water As Single = 1000 'kg/m^3

        ''' <summary>
        ''' Converts sngValue in the direction set by ImperialToMetric, keyed by the quantity name.
        ''' An unrecognised name matches no Case, so ConvertUnits is never assigned and the result
        ''' is 0, not sngValue. A null strParameter throws at ToLower.
        ''' </summary>
        Public Shared Function ConvertUnits(ByVal strParameter As String, ByVal ImperialToMetric As Boolean, ByVal sngValue As Single) As Single
            ' Lower-casing makes the key case-insensitive, so every Case label below must stay all
            ' lower case to be reachable.
            Select Case strParameter.ToLower
                Case "area"
                    If ImperialToMetric = True Then
                        ' Area scales by the length factor squared: 10 ft² × 0.3048² ≈ 0.929 m².
                        ' The ^ result is Double and is narrowed to Single on assignment, so
                        ' results keep about seven significant digits.
                        ConvertUnits = sngValue * FEETTOMETERS ^ 2 'feet squared to meters squared
                    Else
                        ConvertUnits = sngValue * METERStoFEET ^ 2 'meters squared to feet squared
                    End If
                Case "temperature"
                    If ImperialToMetric = True Then
                        ' The 32 offset makes this right for absolute readings only: 212 °F gives
                        ' 100 °C, but a 9 °F difference would come out as about -12.8 instead of
                        ' 5.
                        ConvertUnits = (sngValue - 32) / 1.8 'fahrenheit to celcius
                    Else
                        ConvertUnits = (1.8 * sngValue) + 32 'celcius to fahrenheit
                    End If
                Case "m2f"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * PSFTOKPA * 1.8  'per celcius to per fahrenheit
                    Else
                        ConvertUnits = sngValue * KPATOPSF / 1.8  'per fahrenheit to per celcius
                    End If
                Case "m2i", "thermalexpansion"
                    If ImperialToMetric = True Then
                        ' No offset here, because a per-degree quantity scales by the 1.8 ratio
                        ' alone.
                        ConvertUnits = sngValue * 1.8  'per kelvin to per fahrenheit
                    Else
                        ConvertUnits = sngValue / 1.8  'per fahrenheit to per kelvin
                    End If
                Case "massspecificheat"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * BTUTOJ / (LBTOKG / 1.8)  'btu/lb-f to J/kg-c
                    Else
                        ConvertUnits = sngValue * JTOBTU / (KGTOLB * 1.8) 'J/kg-c to BTU/lb-f
                    End If
                Case "density"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * LBFT3TOKGM3 'lb ft3 to kg/m3
                    Else
                        ConvertUnits = sngValue * KGM3TOLBFT3 'kg/m3 to lb ft3
                    End If
                Case "vhc"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * BTUTOJ / (FEETTOMETERS ^ 3 / 1.8) 'btu/ft3-deg f to J/m3-deg c
                    Else
                        ' 63.566401553598915 equals METERStoFEET³ × 1.8 (35.3147 × 1.8). It
                        ' reverses the volume and degree scaling used in the metric branch above.
                        ConvertUnits = sngValue * JTOBTU / 63.566401553598915 'J/m3-deg c to  btu/ft3-deg f
                    End If
                Case "heatfusion"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * BTUTOJ / FEETTOMETERS ^ 3 'btu/ft3 to J/m3
                    Else
                        ConvertUnits = sngValue * JTOBTU / METERStoFEET ^ 3 'J/m3 to BTU/ft3
                    End If
                Case "a"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * PSFTOKPA / (5 / 9)  'per fahrenheit to per celcius
                    Else
                        ConvertUnits = sngValue * KPATOPSF / 1.8  'per celcius to per fahrenheit
                    End If
                Case "head"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * FEETTOMETERS  'feet to meters
                    Else
                        ConvertUnits = sngValue * METERStoFEET 'meters to feet
                    End If
                Case "pressure", "stress", "forceperarea", "distributedload"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * PSFTOKPA  'psf to kpa
                    Else
                        ConvertUnits = sngValue * KPATOPSF  'kpa to psf
                    End If
                Case "inversestress"
                    If ImperialToMetric = True Then
                        ' Inverse quantities divide by the forward factor: 1 / PSFTOKPA ≈ 20.885,
                        ' which is the value of KPATOPSF.
                        ConvertUnits = sngValue * (1) / (PSFTOKPA)  '1/psf to 1/kpa
                    Else
                        ConvertUnits = sngValue * (1) / (KPATOPSF)  '1/kpa to 1/psf
                    End If
                Case "massflux_fehm"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * LBTOKG   'lbs/ft2/dy to kg/m2/d
                    Else
                        ConvertUnits = sngValue * KGTOLB  'kg/m2/d to lbs/ft2/dy
                    End If
                Case "concentration"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * LBFT3TOKGM3 * Density_of_water 'lb/ft3 to kg/kg (water density 1000 kg/m3)
                    Else
                        ConvertUnits = sngValue * KGM3TOLBFT3 / Density_of_water 'kg/kg to lb-m/lb-f
                    End If
                Case "inverseconcentration"
                    If ImperialToMetric = True Then
                        ConvertUnits = (sngValue * 1) / 16018.499F
                    Else
                        ConvertUnits = (sngValue * 1) / 0.000062473F
                    End If
                Case "adsorption"
                    If ImperialToMetric = True Then
                        ConvertUnits = (sngValue * 453.59998F) / LBTOKG
                    Else
                        ConvertUnits = (sngValue * 0.00220459F) / KGTOLB
                    End If
                Case "reversedensity"
                    If ImperialToMetric = True Then
                        ConvertUnits = (sngValue * 1) / LBFT3TOKGM3
                    Else
                        ConvertUnits = (sngValue * 1) / KGM3TOLBFT3
                    End If
                Case "mv", "mw"
                    If ImperialToMetric = True Then
                        ConvertUnits = (sngValue * 1) / PSFTOKPA   '1/psf to 1/kPa
                    Else
                        ConvertUnits = (sngValue * 1) / KPATOPSF   '1/kPa to 1/psf
                    End If
                Case "gravity_seconds"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * FEETTOMETERS   'm/s^2
                    Else
                        ConvertUnits = sngValue * METERStoFEET   'ft/s^2
                    End If
                Case "tensile", "forceperlength", "lineload"
                    If ImperialToMetric = True Then
                        ' Force per length divides the force factor by the length factor: 1 lbf/ft
                        ' × 0.0044482 / 0.3048 ≈ 0.01459 kN/m.
                        ConvertUnits = sngValue * LBSTOKN / FEETTOMETERS  'metric length/length (N/mm or kN/m)
                    Else
                        ConvertUnits = sngValue * KNTOLBS / METERStoFEET  'imperial length/length (lbf/in or lbf/ft)
                    End If
                Case "force", "pointload"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * LBSTOKN   'metric mass-velocity per time (N)
                    Else
                        ConvertUnits = sngValue * KNTOLBS  'imperial mass-velocity per time (lbf)
                    End If
                Case "length"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * FEETTOMETERS  'feet to meters
                    Else
                        ConvertUnits = sngValue * METERStoFEET  'meters to feet
                    End If
                Case "gradient"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * PSFTOKPA / FEETTOMETERS   'm/s^2
                    Else
                        ConvertUnits = sngValue * KPATOPSF / METERStoFEET  'ft/s^2
                    End If
                Case "volume"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * FEETTOMETERS ^ 3  'ft3 to m3
                    Else
                        ConvertUnits = sngValue * METERStoFEET ^ 3  'm3 to ft3
                    End If
                Case "unitweight"
                    If ImperialToMetric = True Then
                        ' Force per volume divides by the cubed length factor: water at 62.4
                        ' lbf/ft³ gives 62.4 × 0.0044482 / 0.028317 ≈ 9.80 kN/m³.
                        ConvertUnits = sngValue * LBSTOKN / FEETTOMETERS ^ 3  'imperial force/volume (lbf/ft3) to metric force/volume (kN/m3)
                    Else
                        ConvertUnits = sngValue * KNTOLBS / METERStoFEET ^ 3  'metric force/volume (kN/m3) to imperial force/volume (lbf/ft3)
                    End If
                Case "wa"
                    If ImperialToMetric = True Then
                        ConvertUnits = sngValue * LBTOKG  'lb to kg
                    Else
                        ConvertUnits = sngValue * KGTOLB  'kg to lb
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Returns theValue in MJ/m²/day. Keys are matched in lower case, an unknown unit falls
        ''' through to 0, and a null strInput throws.
        ''' </summary>
        Public Shared Function ConvertRadiationToMJm2day(strInput As String, theValue As Double) As Double
            Select Case strInput.ToLower
                Case "mj/m^2/s"
                    ' Converting per second to per day multiplies by 24 × 60 × 60 = 86400.
                    Return theValue * 86400
                Case "mj/m^2/min"
                    Return theValue * 1440
                Case "mj/m^2/hr"
                    Return theValue * 24
                Case "mj/m^2/day"
                    Return theValue * 1
                Case "mj/m^2/yr"
                    Return theValue * 0.00273790926
                Case "mbtu/ft^2/s"
                    Return theValue * 981203905
                Case "mbtu/ft^2/min"
                    Return theValue * 16353398.4
                Case "mbtu/ft^2/hr"
                    Return theValue * 272556.64
                Case "mbtu/ft^2/day"
                    Return theValue * 11356.5267
                Case "mbtu/ft^2/yr"
                    Return theValue * 31.0931396
            End Select
        End Function

        ''' <summary>
        ''' Returns theValue in km/hr under the same rules: lower-case keys, 0 for an unknown unit,
        ''' and an exception on null.
        ''' </summary>
        Public Shared Function ConvertVelocityToKmhr(strInput As String, theValue As Double) As Double
            Select Case strInput.ToLower
                Case "m/s"
                    Return theValue * 3.6
                Case "m/min"
                    Return theValue * 0.06
                Case "m/hr"
                    Return theValue * 0.001
                Case "m/day"
                    Return theValue * 0.0000416666667
                Case "m/yr"
                    Return theValue * 1.14079553E-07
                Case "ft/s"
                    ' 0.3048 m × 3600 s/hr / 1000 = 1.09728. The per-minute and per-hour rows
                    ' divide this by 60 and 3600.
                    Return theValue * 1.09728
                Case "ft/min"
                    Return theValue * 0.018288
                Case "ft/hr"
                    Return theValue * 0.0003048
                Case "ft/day"
                    Return theValue * 0.0000127
                Case "ft/yr"
                    Return theValue * 0.0000000347714477
            End Select
        End Function
    End Class
End Class
End Namespace
