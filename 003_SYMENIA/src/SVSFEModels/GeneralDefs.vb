Imports SYMENIA.ELHYMOREDEFs
Imports SYMENIA.Utilities

Namespace SVSFEModels

    Partial Public Class GeneralDEF

        Partial Public Class UNITS

            '***************************************
            'Unit conversions and constants
            '***************************************
            ' Public Const FEETTOMETERS As Single = 0.3048                 'ft->m, PG->P
            ''' <summary>
            ''' BTUTOJ times JTOBTU is about 0.99998, so a round trip through both drifts slightly.
            ''' </summary>
            ' Public Const BTUTOJ As Single = 1055.056                     'BTU->J, linear thermal conductivity
            ' Public Const JTOBTU As Single = 0.0009478                    'j->BTU, linear thermal conductivity
            ''' <summary>
            ''' KGTOLB times LBTOKG is about 1.000002, so these two are reciprocals only to about
            ''' six figures.
            ''' </summary>
            ' Public Const KGTOLB As Single = 2.20459
            ' Public Const LBTOKG As Single = 0.4536
            ' Public Const KNTOLBS As Single = 224.80894
            ' Public Const LBSTOKN As Single = 0.0044482215
            ''' <summary>
            ''' This scales by 1000 in the "concentration" case.
            ''' </summary>
            ' Public Const NTOKN As Double = 1000.0# ' KN->N

            '***************************************
            'Unit conversion function.
            '  This function returns the converted value
            '  of the parameter with units.
            '***************************************
            Public Shared Function ConvertUnits(ByVal strParameter As String, ByVal ImperialToMetric As Boolean, ByVal theValue As Double) As Double
                Dim Result As Double
                Dim strParameterLower As String

                ' Matching is case-insensitive. A Nothing strParameter throws here.
                strParameterLower = strParameter.ToLower

                ' Unknown parameter names match no case and return 0, not the input.
                Select Case strParameterLower
                    Case "area" 'm2 -> ft2
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.09290304229637147
                        Else
                            'm
                            Result = theValue * 10.763910580953961
                        End If
                    ' These are absolute temperatures, so the 32 offset applies: 212 becomes 100
                    ' and 100 becomes 212. Temperature intervals need only the 1.8 ratio, as the
                    ' per-degree cases here use.
                    Case "temperature"   'C->F
                        'metric to imperial, i.e. Tmetric=(Timperial-32)/1.8
                        If ImperialToMetric Then
                            Result = ((theValue - 32.0#) / 1.8)
                        Else
                            'Tmetric=1.8*Timperial+32
                            Result = 1.8 * theValue + 32.0#
                        End If
                    Case "m2f" 'm/sec/C -> ft/hr/F
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.04788130149245262 * 1.8
                        Else
                            'm
                            Result = theValue * 20.885000228881836 / 1.8
                        End If
                    Case "thermalexpansion", "m2i" '1/C -> 1/F
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1.8
                        Else
                            'm
                            Result = theValue / 1.8
                        End If
                    ' The divisor 0.252 is 0.4536 times 5/9, so 1 btu/lb/F becomes about 4186.7.
                    ' The reverse divisor 3.968 is 2.20459 times 1.8.
                    Case "massspecificheat" 'J/kg/C -> btu/lb/F
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1055.0560302734375 / 0.2519999941190084
                        Else
                            'm
                            Result = theValue * 0.0009477999992668629 / 3.9682621479034426
                        End If
                    Case "density" 'kg/m3 -> lb/ft3
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 16.01849937438965
                        Else
                            'm
                            Result = theValue * 0.06247299909591675
                        End If
                    ' 0.0157316 is 0.0283168 (one cubic foot in m3) times 5/9, and 63.566 is
                    ' 35.3147 times 1.8.
                    Case "vhc"  'J/m3/C -> btu/ft3/F
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1055.0560302734375 / 0.01573158202327836
                        Else
                            'm
                            Result = theValue * 0.0009477999992668629 / 63.566401553598915
                        End If
                    ' 1 btu/ft3 becomes about 37259 (1055.056/0.0283168).
                    Case "heatfusion"   'J/m3 -> btu/ft3
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1055.0560302734375 / 0.028316847641901045
                        Else
                            'm
                            Result = theValue * 0.0009477999992668629 / 35.314667529777175
                        End If
                    ' Both branches give the same factors as "m2f", since dividing by 0.5556
                    ' equals multiplying by 1.8.
                    Case "a" '  w/m/C -> Btu/hr/ft/F
                        If ImperialToMetric Then
                            'ft day -> mins
                            Result = theValue * 0.04788130149245262 / 0.5555555555555556
                        Else
                            'mins -> ft, day
                            Result = theValue * 20.885000228881836 / 1.8
                        End If
                    Case "head" 'm -> ft
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.30480000376701355
                        Else
                            'm
                            Result = theValue * 3.2808399200439453
                        End If
                    ' 1000 in the imperial unit becomes about 47.88. The reverse factor 20.885 is
                    ' its reciprocal.
                    Case "pressure", "stress", "forceperarea", "distributedload" 'Pa -> Pa
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.04788130149245262
                        Else
                            'm
                            Result = theValue * 20.885000228881836
                        End If
                    ' These are the reciprocals of the pressure factors, for quantities per unit
                    ' stress. "mv" and "mw" below use the same pair.
                    Case "inversestress" 'Pa -> Pa
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1 / 0.04788130149245262
                        Else
                            'm
                            Result = theValue * 1 / 20.885000228881836
                        End If
                    Case "massflux_fehm" 'kg/s -> lb/s
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.4535999894142151
                        Else
                            'm
                            Result = theValue * 2.204590082168579
                        End If
                    ' This is the density factor times NTOKN (1000), so 1 becomes 16018.5 one way
                    ' and about 0.0000625 the other.
                    Case "concentration" 'kg/m3 -> moles/m3
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 16.01849937438965 * NTOKN
                        Else
                            'm
                            Result = theValue * 0.06247299909591675 / NTOKN
                        End If
                    ' The divisors are the concentration factors, so this reverses the
                    ' "concentration" scaling.
                    Case "inverseconcentration" 'moles/m3 -> kg/m3
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            Result = theValue * 1 / 16018.4990234375
                        Else
                            Result = theValue * 1 / 6.247300188988447E-05
                        End If
                    ' Each pair reduces to a plain factor of 1000 (453.6/0.4536) imperial to
                    ' metric and 1/1000 the other way, so values are scaled rather than left
                    ' equal.
                    Case "adsorption" 'kg/kg -> lb/lb
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 453.5999755859375 / 0.4535999894142151
                        Else
                            'm
                            Result = theValue * 0.0022045900113880634 / 2.204590082168579
                        End If
                    Case "reversedensity"   'm3/kg -> ft3/lb
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1 / 16.01849937438965
                        Else
                            'm
                            Result = theValue * 1 / 0.06247299909591675
                        End If
                    Case "mv", "mw"    'm2/kg -> ft2/lb
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 1 / 0.04788130149245262
                        Else
                            'm
                            Result = theValue * 1 / 20.885000228881836
                        End If
                    Case "gravity_seconds"  'm/s2 -> ft/s2
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.30480000376701355
                        Else
                            'm
                            Result = theValue * 3.2808399200439453
                        End If
                    ' This is force over length: 1 becomes about 0.014594 (0.0044482/0.3048), and
                    ' the reverse is about 68.52 (224.809/3.28084).
                    Case "tensile", "forceperlength", "lineload" 'N/m
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.004448221530765295 / 0.30480000376701355
                        Else
                            'm
                            Result = theValue * 224.80894470214844 / 3.2808399200439453
                        End If
                    Case "force", "pointload" 'N
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.004448221530765295
                        Else
                            'm
                            Result = theValue * 224.80894470214844
                        End If
                    Case "length" 'm to ft
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.30480000376701355
                        Else
                            'm
                            Result = theValue * 3.2808399200439453
                        End If
                    ' This is pressure over length. The imperial-to-metric factor also comes out
                    ' at about 0.15709 (0.04788/0.3048).
                    Case "gradient" 'm/sec
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.04788130149245262 / 0.30480000376701355
                        Else
                            'm
                            Result = theValue * 20.885000228881836 / 3.2808399200439453
                        End If
                    Case "volume"   'm3->ft3
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.028316847641901045
                        Else
                            'm
                            Result = theValue * 35.314667529777175
                        End If
                    ' This is force over volume: 1 becomes about 0.15709, and the reverse is about
                    ' 6.366.
                    Case "unitweight"   'N/m3
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.004448221530765295 / 0.028316847641901045
                        Else
                            'm
                            Result = theValue * 224.80894470214844 / 35.314667529777175
                        End If
                    Case "wa"   'Kg to lb
                        'converting from imperial to metric or metric to imperial
                        If ImperialToMetric Then
                            'ft
                            Result = theValue * 0.4535999894142151
                        Else
                            'm
                            Result = theValue * 2.204590082168579
                        End If
                    ' This is the only case that returns the input as given.
                    Case "percent"
                        Result = theValue                                                       'percent, no conversions
                End Select

                Return Result
            End Function

            ''' <summary>
            ''' Only "length" is handled; any other parameter returns 0. Here and in the Double
            ''' overload, intFromUnits 1 means metric.
            ''' </summary>
            Public Shared Function ConvertUnitsWithLength(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                          ByVal strParameter As String, ByVal intFromUnits As Integer, ByVal intToUnits As Integer,
                                                          ByVal strToLength As String, ByVal sngValue As Single, Optional ByVal strFromLength As String = "") As Single
                ' An empty from-length falls back to "m" when intFromUnits is 1 and "ft"
                ' otherwise. The to-length is never defaulted.
                If strFromLength = "" Then
                    strFromLength = IIf(intFromUnits = 1, "m", "ft")
                End If

                Dim Result As Single
                Dim strParameterLower As String

                strParameterLower = strParameter.ToLower

                Select Case strParameterLower
                    Case "length"
                        'Length
                        Result = ConvertLength(strFromLength, strToLength, sngValue)
                End Select

                Return Result
            End Function

            ''' <summary>
            ''' This is the Double twin of the Single overload above and keeps the same rules.
            ''' </summary>
            Public Shared Function ConvertUnitsWithLength(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                          ByVal strParameter As String, ByVal intFromUnits As Integer, ByVal intToUnits As Integer,
                                                          ByVal strToLength As String, ByVal theValue As Double, Optional ByVal strFromLength As String = "") As Double
                If strFromLength = "" Then
                    strFromLength = IIf(intFromUnits = 1, "m", "ft")
                End If

                Dim Result As Double
                Dim strParameterLower As String

                strParameterLower = strParameter.ToLower

                Select Case strParameterLower
                    Case "length"
                        'Length
                        Result = ConvertLength(strFromLength, strToLength, theValue)
                End Select

                Return Result
            End Function

            ''' <summary>
            ''' Each case builds its result from an energy or mass factor (convPG), a
            ''' temperature-interval factor (convCents), and the length and time factors, each
            ''' raised to the power its unit carries. An unknown parameter returns 0.
            ''' </summary>
            Public Shared Function ConvertUnitsWithTime(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE,
                                                        ByVal strParameter As String, ByVal intFromUnits As Integer, ByVal intToUnits As Integer,
                                                        ByVal strFromTime As String, ByVal strToTime As String, ByVal sngValue As Single,
                                                        Optional ByVal strFromLength As String = "", Optional ByVal strToLength As String = "") As Single

                Dim lenConversion As Single
                Dim convPG, convCents As Single
                Dim Result As Single
                Dim strParameterLower As String

                'from strParameter, determine what parameter entering the conversion function
                'then based on the parameter, return the convert value

                If strFromLength = "" AndAlso strToLength = "" Then
                    ' Equal unit systems set both lengths to "m", so the length factor is m to m
                    ' whatever the system is.
                    If intToUnits = intFromUnits Then
                        strFromLength = "m"
                        strToLength = "m"
                    Else
                        ' intToUnits 1 is the metric target, so lengths go ft to m. Any other
                        ' value goes m to ft.
                        If intToUnits = 1 Then
                            'convert from ft to m
                            lenConversion = 0.3048
                            strFromLength = "ft"
                            strToLength = "m"
                        Else
                            'convert from m to ft
                            strFromLength = "m"
                            strToLength = "ft"
                        End If
                    End If
                End If
                ' This is the converted size of one from-length unit, raised to powers below for
                ' areas and volumes. If only one of the two length strings was passed, the other
                ' stays empty and goes in as is.
                lenConversion = ConvertLength(strFromLength, strToLength, 1)

                strParameterLower = strParameter.ToLower

                Select Case strParameterLower
                    Case "convection"
                        'found this type of power units ".../C" convert this way
                        'conductivity, W/m/C -> BTU/ft/F
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                            convCents = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                                ' A 1 F interval is 5/9 of a 1 C interval, so dividing by 5/9
                                ' multiplies per-degree values by 1.8.
                                convCents = 5.0# / 9.0#
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                                convCents = 1.8
                            End If
                        End If

                        ' This is energy over area, degree and time: 1 BTU/(ft2 F) with a time
                        ' factor of 1 becomes 1055.056/(0.3048² × 5/9), about 20441.
                        Result = sngValue * convPG / (lenConversion ^ 2 * convCents * ConvertTime(strFromTime, strToTime, 1))
                    Case "emit"
                        'kcal/c/m2 -> BTU/F/ft2
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                            convCents = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                                ' The temperature factor stays 1 in both directions, so only
                                ' energy, area and time are scaled.
                                convCents = 1.0#
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                                convCents = 1.0#
                            End If
                        End If

                        Result = sngValue * convPG / (lenConversion ^ 2 * convCents * ConvertTime(strFromTime, strToTime, 1))
                    Case "conductivity"
                        'W/m/C -> BTU/ft/F
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                            convCents = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                                convCents = 5.0# / 9.0#
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                                convCents = 1.8
                            End If
                        End If

                        ' Length enters once here: 1 BTU/(ft F) gives about 6230.8 before time,
                        ' and with a time factor of 3600 that becomes about 1.731.
                        Result = sngValue * convPG / (lenConversion * convCents * ConvertTime(strFromTime, strToTime, 1))
                    Case "performance"
                        'btu/h/ft2/F -> w/m2/C
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                            convCents = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                                convCents = 5.0# / 9.0#
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                                convCents = 1.8
                            End If
                        End If

                        ' No length factor enters, only energy, temperature and time.
                        Result = sngValue * convPG / (convCents * ConvertTime(strFromTime, strToTime, 1))
                    Case "diffusion"
                        'm2/s -> ft2/s
                        Result = sngValue * (lenConversion ^ 2) / ConvertTime(strFromTime, strToTime, 1)
                    Case "kvt"
                        'm*m*m/((K-C)*d)  -> ft*ft*ft/((F-F)*dayy)
                        'if > 0 then cells are heating if < 0 then cooling
                        If intToUnits = intFromUnits Then
                            convCents = 1.0
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convCents = 5.0# / 9.0#
                            Else
                                'convert from m to ft'i.e., deltT=tsingle(c)-tsingle(f)=[(tsingle(f)-32)/1.8]-tsingle(f)
                                convCents = 1.8
                            End If
                        End If
                        ' This is length squared over temperature and time. All factors are
                        ' positive, so the heating or cooling sign carries through.
                        Result = sngValue * (lenConversion ^ 2) / convCents / ConvertTime(strFromTime, strToTime, 1)
                    Case "massflux"
                        'kg/s/m2 -> lb/utc/ft2
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = LBTOKG
                            Else
                                'convert from m to ft
                                convPG = KGTOLB
                            End If
                        End If

                        ' This is mass over area over time.
                        Result = sngValue * convPG / (lenConversion ^ 2) / ConvertTime(strFromTime, strToTime, 1)
                    Case "flux"
                        'm3/s/m ->  ft3/s/ft
                        Result = sngValue * CSng(lenConversion ^ 3) / ConvertTime(strFromTime, strToTime, 1)
                    Case "fluxperarea"
                        'kg/s/m2 -> lb/s/ft2 'or moles to mass depending on software and units being linked to volume flux
                        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
                            If intToUnits = intFromUnits Then
                                convPG = 1.0#
                            Else
                                If intToUnits = 1 Then
                                    'convert from ft to m
                                    convPG = 453.59998
                                Else
                                    'convert from m to ft
                                    convPG = 0.00220459
                                End If
                            End If

                            Result = sngValue * convPG / (lenConversion ^ 2) / ConvertTime(strFromTime, strToTime, 1)
                        ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
                            'kg/m2/s -> lb/ft2/s
                            Result = sngValue * lenConversion / ConvertTime(strFromTime, strToTime, 1)
                        ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
                            'kg/m2/s -> lb/ft2/s
                            Result = sngValue * lenConversion / ConvertTime(strFromTime, strToTime, 1)
                        ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                            'W/m2 -> BTU/s/ft2
                            If intToUnits = intFromUnits Then
                                convPG = 1.0#
                            Else
                                If intToUnits = 1 Then
                                    'convert from ft to m
                                    convPG = BTUTOJ
                                Else
                                    'convert from m to ft
                                    convPG = JTOBTU
                                End If
                            End If

                            ' This has the same form as "heatsink" but over area instead of
                            ' volume.
                            Result = sngValue * convPG / lenConversion ^ 2 / ConvertTime(strFromTime, strToTime, 1)
                        Else
                            'no conversion, not defined yet
                        End If
                    Case "hc", "velocity"
                        'm/s1/2K1/3 -> ft/s1/2K1/3
                        Result = sngValue * lenConversion / ConvertTime(strFromTime, strToTime, 1)
                    Case "heatsink"
                        'J/m3/s  -> BTU/ft3/s
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                            End If
                        End If

                        ' CSng narrows the cubed Double length factor before dividing.
                        Result = sngValue * convPG / CSng(lenConversion ^ 3) / ConvertTime(strFromTime, strToTime, 1)
                    Case "airsink"
                        'kg/m3/s -> lb/ft3/s
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = LBTOKG
                            Else
                                'convert from m to ft
                                convPG = KGTOLB
                            End If
                        End If

                        Result = sngValue * convPG / CSng(lenConversion ^ 3) / ConvertTime(strFromTime, strToTime, 1)
                    Case "unitsink"
                        'J/kg/s -> BTU/lb/s
                        Result = sngValue / ConvertTime(strFromTime, strToTime, 1)
                    Case "tsb"
                        'BTU/ft/min.F -> J/m/s.K
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                            End If
                        End If

                        Result = sngValue * convPG / (lenConversion ^ 2 * ConvertTime(strFromTime, strToTime, 1))
                    Case "radiation"
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'BTU/ft/s.F -> J/m/s.K
                                convPG = BTUTOJ
                            Else
                                'J/m/s.K -> BTU/ft/s.F
                                convPG = JTOBTU
                            End If
                        End If

                        ' This is energy over area and time, with no temperature factor.
                        Result = sngValue * convPG / (lenConversion ^ 2 * ConvertTime(strFromTime, strToTime, 1))
                    Case "dv"
                        'kg/m/s -> Pa/s OR lb/s/ft2
                        'dv, dimensional form of viscosity, kg/m/s = 1000 cp (i.e. centipoises)
                        If intToUnits = intFromUnits Then
                            convCents = 1.0#
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = LBTOKG
                                convCents = LBSTOKN
                            Else
                                'convert from m to ft
                                convPG = KGTOLB
                                convCents = KNTOLBS
                            End If
                        End If

                        Result = sngValue * lenConversion * lenConversion / (convCents * ConvertTime(strFromTime, strToTime, 1))
                    Case "resistanceperarea"
                        'm2/W -> ft2/BTU
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                            convCents = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = BTUTOJ
                                convCents = 5.0# / 9.0#
                            Else
                                'convert from m to ft
                                convPG = JTOBTU
                                convCents = 1.8
                            End If
                        End If

                        ' ^ binds first, so the time, temperature and area factors multiply while the
                        ' energy factor divides.
                        Result = sngValue * (ConvertTime(strFromTime, strToTime, 1)) * convCents / convPG * lenConversion ^ 2
                    Case "viscosity"
                        'kG/m -> lb/ft
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = LBTOKG
                            Else
                                'convert from m to ft
                                convPG = KGTOLB
                            End If
                        End If

                        ' This is mass over length and time.
                        Result = sngValue * convPG / lenConversion / ConvertTime(strFromTime, strToTime, 1)
                    Case "inversetime"
                        '1/s -> 1/s
                        Result = sngValue / ConvertTime(strFromTime, strToTime, 1)
                    Case "time"
                        'time
                        Result = ConvertTime(strFromTime, strToTime, sngValue)
                    Case "gravity_anytimeunits"
                        'm2/s -> ft2/s
                        Result = sngValue * lenConversion / ConvertTime(strFromTime, strToTime, 1) ^ 2
                    Case "meltfactor"
                        'cm/d/C -> in/d/F
                        If intToUnits = intFromUnits Then
                            convPG = 1.0#
                            convCents = 1.0#
                        Else
                            If intToUnits = 1 Then
                                'convert from ft to m
                                convPG = 5.0# / 9.0#
                            Else
                                'convert from m to ft
                                convPG = 1.8
                            End If
                        End If

                        ' This is length over temperature and time. Here convPG carries the
                        ' temperature-interval factor.
                        Result = sngValue * lenConversion / (convPG * ConvertTime(strFromTime, strToTime, 1))
                    Case "gravity_comparison"
                        'm2/s -> ft2/s
                        Result = sngValue * lenConversion / (ConvertTime(strFromTime, strToTime, 1) ^ 2)
                End Select

                Return Result
            End Function

        End Class


    End Class

End Namespace
