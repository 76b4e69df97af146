' Turns a soil's shear-strength model parameters into sampled curves, and copies those curves into
' the vertex arrays of anisotropic strength models. Each Digi_* routine walks 300 stress values
' taken from the shared range fields and evaluates the matching formula function. It fills two
' caller-owned parallel lists, keeping only points with a non-negative result; the Hoek-Brown
' variants first sample principal stresses, then turn each pair into normal and shear stress with
' calc_dp, calc_ns and calc_ss. UpdateALMChildrenData finds linked slots of anisotropic soils and
' calls ConverShearStrengthFromOtherSoil for each; that sub widens the shared ranges, picks one
' Digi_* routine by the linked soil's index, writes the vertices and restores the ranges.
' LoadOneShearStrengthFromDB fills the parameters from a single database row, and the sampling,
' loading and conversion routines swallow exceptions, so failures show only as empty or partial
' results.
Imports System.Math
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.EvneRa.Common


    Public Class MaterialStrengthHelper
        ''' <summary>
        ''' Selects which vertex array ConverShearStrengthFromOtherSoil fills. BEDDING2 is 1 and
        ''' ROCK2 is 2, and each later member counts on by one, so BEDDING3 is 3 and so on up to
        ''' ANISOTROPIC at 11; ANISOTROPIC matches no branch there, so passing it writes nothing.
        ''' </summary>
        Enum ALM_TYPE
            BEDDING2 = 1
            ROCK2 = 2
            BEDDING3
            ROCK_DOWN3
            ROCK_UP3
            BEDDING4
            ROCK_DOWN4
            ROCK_UP4
            AOA_DOWN4
            AOA_UP4
            ANISOTROPIC
        End Enum
        ''' <summary>
        ''' Normal-stress range sampled by the Mohr-Coulomb and power-curve routines. These fields
        ''' are shared and writable, so every caller sees the values set by
        ''' ConverShearStrengthFromOtherSoil while that sub runs.
        ''' </summary>
        Public Shared MIN_NS As Double = 0.00001
        Public Shared MAX_NS As Double = 10000
        ''' <summary>
        ''' MIN_MP and MAX_MP bound the minor principal stress sampled by the Hoek-Brown routines
        ''' and the normal stress sampled by Digi_BB_Shear. In even-step mode the defaults give a
        ''' step of (10000 + 2000) / 300 = 40, so values run from -2000 to 9960.
        ''' </summary>
        Public Shared MIN_MP As Double = -2000
        Public Shared MAX_MP As Double = 10000

        ''' <summary>
        ''' When True, the Hoek-Brown and Barton-Bandis routines replace the even step with steps
        ''' that grow from MIN_MP, and MAX_MP is then not read at all.
        ''' </summary>
        Public Shared LogNormalStress As Boolean = False


        ''' <summary>
        ''' Fills Major_PS and Minor_PS as parallel lists of (major, minor) principal stress pairs
        ''' on the generalized Hoek-Brown envelope, with the minor stress as the sampled input. Both
        ''' lists are cleared first, so invalid parameters leave them empty; a caught exception
        ''' leaves the pairs gathered so far.
        ''' </summary>
        Public Shared Sub Digi_HBG_Principal(ByVal HBG As MaterialStrength.Hoek_Brown_Gen, ByVal Major_PS As List(Of Double), ByVal Minor_PS As List(Of Double))

            Major_PS.Clear()
            Minor_PS.Clear()
            If Validator.IsValidDouble(HBG.UCS) = False OrElse Validator.IsValidDouble(HBG.s) = False OrElse Validator.IsValidDouble(HBG.mi) = False OrElse Validator.IsValidDouble(HBG.a) = False Then
                Exit Sub
            End If

            Dim I As Integer, X As Double, Y As Double
            Dim N As Integer = 300
            Dim STEP_V As Double


            ' In growing-step mode the step is incremented before each use, so the step is I + 3
            ' and Y = MIN_MP + I * (I + 3). With MIN_MP = -50 this gives -50, -46, -40, -32, and
            ' so on up to 90248 at I = 299.
            If LogNormalStress = True Then
                STEP_V = 2
            Else
                STEP_V = (MAX_MP - MIN_MP) / N
            End If


            Try
                For I = 0 To N - 1
                    If LogNormalStress = True Then
                        STEP_V = STEP_V + 1
                        Y = MIN_MP + I * STEP_V

                    Else
                        Y = MIN_MP + I * STEP_V
                    End If

                    X = HoekBrownFormula(HBG, Y)
                    ' A negative base raised to a fractional a yields NaN, and NaN >= 0 is False,
                    ' so minor stresses past the tensile limit are dropped together with any point
                    ' whose major stress is negative.
                    If X >= 0 Then
                        Major_PS.Add(X)
                        Minor_PS.Add(Y)
                    End If
                Next
            Catch ex As Exception

            End Try


        End Sub


        ''' <summary>
        ''' Samples the generalized Hoek-Brown envelope as principal-stress pairs, then converts
        ''' each pair to a (normal stress, shear stress) point, adding shear to Shear_S and normal
        ''' stress to Normal_S at matching indices. The conversion uses dp, the slope of major
        ''' against minor stress at that pair, giving the point where that pair's Mohr circle
        ''' touches the envelope.
        ''' </summary>
        Public Shared Sub Digi_HBG_Shear(ByVal HBG As MaterialStrength.Hoek_Brown_Gen, ByVal Shear_S As List(Of Double), ByVal Normal_S As List(Of Double))


            Dim Major_PS As List(Of Double) = New List(Of Double)
            Dim Minor_PS As List(Of Double) = New List(Of Double)

            If Validator.IsValidDouble(HBG.UCS) = False OrElse Validator.IsValidDouble(HBG.s) = False OrElse Validator.IsValidDouble(HBG.mi) = False OrElse Validator.IsValidDouble(HBG.a) = False Then
                Exit Sub
            End If
            ' Outputs are cleared only after validation, so on invalid parameters the caller's
            ' lists keep their earlier contents.
            Shear_S.Clear()
            Normal_S.Clear()
            Try
                Digi_HBG_Principal(HBG, Major_PS, Minor_PS)

                If Major_PS.Count > 0 AndAlso Minor_PS.Count > 0 Then
                    Dim x1 As Double, x2 As Double, dp As Double
                    For i = 0 To Major_PS.Count - 1
                        dp = calc_dp(HBG, Minor_PS.Item(i))
                        x1 = calc_ns(Major_PS.Item(i), Minor_PS.Item(i), dp) 'Normal Stress
                        x2 = calc_ss(Major_PS.Item(i), Minor_PS.Item(i), dp) 'Shear Stress
                        ' The normal and shear values are kept or skipped together, so the two
                        ' output lists always stay the same length.
                        If Validator.IsValidDouble(x1) AndAlso Validator.IsValidDouble(x2) Then
                            Shear_S.Add(x2)
                            Normal_S.Add(x1)
                        End If
                    Next
                End If

            Catch ex As Exception
            End Try

        End Sub
        ''' <summary>
        ''' Same sampling as Digi_HBG_Principal, but for the Hoek-Brown model, whose
        ''' HoekBrownFormula overload fixes the exponent at 0.5.
        ''' </summary>
        Public Shared Sub Digi_HB_Principal(ByVal HB As MaterialStrength.Hoek_Brown, ByVal Major_PS As List(Of Double), ByVal Minor_PS As List(Of Double))

            Major_PS.Clear()
            Minor_PS.Clear()
            If Validator.IsValidDouble(HB.UCS) = False OrElse Validator.IsValidDouble(HB.s) = False OrElse Validator.IsValidDouble(HB.mi) = False Then
                Exit Sub
            End If

            Dim I As Integer, X As Double, Y As Double
            Dim N As Integer = 300
            Dim STEP_V As Double


            If LogNormalStress = True Then
                STEP_V = 2
            Else
                STEP_V = (MAX_MP - MIN_MP) / N
            End If
            Try
                For I = 0 To N - 1
                    If LogNormalStress = True Then
                        STEP_V = STEP_V + 1
                        Y = MIN_MP + I * STEP_V

                    Else
                        Y = MIN_MP + I * STEP_V
                    End If

                    X = HoekBrownFormula(HB, Y)
                    If X >= 0 Then
                        Major_PS.Add(X)
                        Minor_PS.Add(Y)
                    End If
                Next

                ' If the first kept minor stress is above 0.1, an extra pair at 0.001 is put in
                ' front so the curve starts near zero. Example: with s = 0 and positive mb and UCS
                ' in growing-step mode from -50, the values -50 to -10 give NaN and are dropped,
                ' the first kept minor stress is 4, so the pair at 0.001 is inserted. With no kept
                ' pairs, Minor_PS(0) throws, the Catch swallows it and both lists stay empty.
                If Minor_PS(0) > 0.1 Then
                    Major_PS.Insert(0, HoekBrownFormula(HB, 0.001))
                    Minor_PS.Insert(0, 0.001)
                End If
            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Hoek-Brown counterpart of Digi_HBG_Shear, with the same principal-to-Mohr conversion and
        ''' output order; the 0.5-exponent overloads of HoekBrownFormula and calc_dp are chosen by
        ''' the parameter type.
        ''' </summary>
        Public Shared Sub Digi_HB_Shear(ByVal HB As MaterialStrength.Hoek_Brown, ByVal Shear_S As List(Of Double), ByVal Normal_S As List(Of Double))


            Dim Major_PS As List(Of Double) = New List(Of Double)
            Dim Minor_PS As List(Of Double) = New List(Of Double)

            If Validator.IsValidDouble(HB.UCS) = False OrElse Validator.IsValidDouble(HB.s) = False OrElse Validator.IsValidDouble(HB.mi) = False Then
                Exit Sub
            End If
            Shear_S.Clear()
            Normal_S.Clear()
            Try
                Digi_HB_Principal(HB, Major_PS, Minor_PS)

                If Major_PS.Count > 0 AndAlso Minor_PS.Count > 0 Then
                    Dim x1 As Double, x2 As Double, dp As Double
                    For i = 0 To Major_PS.Count - 1
                        dp = calc_dp(HB, Minor_PS.Item(i))
                        x1 = calc_ns(Major_PS.Item(i), Minor_PS.Item(i), dp) 'Normal Stress
                        x2 = calc_ss(Major_PS.Item(i), Minor_PS.Item(i), dp) 'Shear Stress
                        If Validator.IsValidDouble(x1) AndAlso Validator.IsValidDouble(x2) Then
                            Shear_S.Add(x2)
                            Normal_S.Add(x1)
                        End If
                    Next
                End If

            Catch ex As Exception
            End Try

        End Sub


        'Barton-Bandis Shear Strength
        Public Shared Sub Digi_BB_Shear(ByVal BB As MaterialStrength.Barton_Bandis, ByVal SS As List(Of Double), ByVal NS As List(Of Double))


            ' Samples the Barton-Bandis envelope directly, as shear strength in SS against normal
            ' stress in NS, drawing normal stress from MIN_MP rather than MIN_NS. The lists are
            ' cleared before validation, so invalid parameters leave them empty.
            SS.Clear()
            NS.Clear()
            If Validator.IsValidDouble(BB.JRC) = False OrElse Validator.IsValidDouble(BB.JCS) = False OrElse Validator.IsValidDouble(BB.phir) = False Then
                Exit Sub
            End If


            Dim I As Integer, X As Double, Y As Double
            Dim N As Integer = 300
            Dim STEP_V As Double
            ' kk counts accepted points; in growing-step mode it widens the step after each
            ' accepted point.
            Dim kk As Integer = 0

            If LogNormalStress = True Then
                STEP_V = 2
            Else
                STEP_V = (MAX_MP - MIN_MP) / N
            End If

            Try
                For I = 0 To N - 1

                    If LogNormalStress = True Then
                        STEP_V = STEP_V + 2 + kk * 1
                        Y = MIN_MP + STEP_V

                    Else
                        Y = MIN_MP + I * STEP_V
                    End If

                    X = BartinBandisFormula(BB, Y)
                    ' A negative normal stress makes JCS / X negative, so Log10 returns NaN and
                    ' the point fails X >= 0. An angle between 90 and 180 degrees gives a negative
                    ' tangent, so such points are dropped as well.
                    If X >= 0 Then
                        kk = kk + 1
                        SS.Add(X)
                        NS.Add(Y)
                    End If
                Next
            Catch ex As Exception

            End Try

        End Sub

        'Mohr Coulomb Shear Strength
        Public Shared Sub Digi_MC_Shear(ByVal mc As MaterialStrength.Mohr_Coulomb_Strength, ByVal SS As List(Of Double), ByVal NS As List(Of Double))

            ' Samples Mohr-Coulomb shear strength into SS against normal stress in NS on an even
            ' grid from MIN_NS toward MAX_NS.
            Dim i As Integer, x As Double, y As Double

            SS.Clear()
            NS.Clear()

            If Validator.IsValidDouble(mc.c) = False OrElse Validator.IsValidDouble(mc.Phai) = False Then
                Exit Sub
            End If

            Dim N As Integer = 300


            ' MC, PC1 and PC2 sample MIN_NS to MAX_NS linearly and ignore LogNormalStress. With
            ' the defaults the step is about 33.33 and Y runs from 0.00001 to about 9966.7. After
            ' ConverShearStrengthFromOtherSoil (while it runs) the step is 1666.67 and Y runs from 0 to 498333.3.
            Dim step_v As Double = (MAX_NS - MIN_NS) / N
            Try
                For i = 0 To N - 1
                    y = MIN_NS + step_v * i
                    ' Example: Phai = 45 and c = 10 give x = 30 at y = 20. A negative c drops the
                    ' low-stress points where the line is still below zero, so the lists may start
                    ' above MIN_NS.
                    x = MohrCoulombFormula(mc, y)
                    If x >= 0 Then
                        SS.Add(x)
                        NS.Add(y)
                    End If
                Next
            Catch ex As Exception

            End Try


        End Sub


        'Power Curve 1 Shear Strength
        Public Shared Sub Digi_PC1_Shear(ByVal pc1 As MaterialStrength.Power_Curve1, ByVal SS As List(Of Double), ByVal NS As List(Of Double))

            ' Samples c + a * y ^ b into SS against normal stress in NS, using the same even grid
            ' as Digi_MC_Shear.
            Dim i As Integer, y As Double, x As Double

            SS.Clear()
            NS.Clear()
            If Validator.IsValidDouble(pc1.c) = False OrElse Validator.IsValidDouble(pc1.a) = False OrElse Validator.IsValidDouble(pc1.b) = False Then
                Exit Sub
            End If

            Dim N As Integer = 300


            Dim step_v As Double = (MAX_NS - MIN_NS) / N
            Try
                For i = 0 To N - 1
                    y = MIN_NS + step_v * i
                    ' Example: c = 0, a = 2 and b = 0.5 give x = 20 at y = 100. Points with a
                    ' negative or NaN result are left out, keeping SS and NS the same length.
                    x = Power1Formula(pc1, y)
                    If x >= 0 Then
                        SS.Add(x)
                        NS.Add(y)
                    End If
                Next
            Catch ex As Exception

            End Try

        End Sub

        'Power Curve 2 Shear Strength
        Public Shared Sub Digi_PC2_Shear(ByVal pc2 As MaterialStrength.Power_Curve2, ByVal SS As List(Of Double), ByVal NS As List(Of Double))

            ' Same grid and output order as Digi_PC1_Shear, with the curve shifted along the
            ' normal-stress axis by d.
            Dim i As Integer, y As Double, x As Double

            SS.Clear()
            NS.Clear()
            If Validator.IsValidDouble(pc2.c) = False OrElse Validator.IsValidDouble(pc2.a) = False OrElse Validator.IsValidDouble(pc2.b) = False OrElse Validator.IsValidDouble(pc2.d) = False Then
                Exit Sub
            End If


            Dim N As Integer = 300


            Dim step_v As Double = (MAX_NS - MIN_NS) / N
            Try
                For i = 0 To N - 1
                    y = MIN_NS + step_v * i
                    ' When y + d is negative and b is fractional the power is NaN and the point is
                    ' dropped; for example, d = -100 with b = 0.5 drops every y below 100.
                    x = Power2Formula(pc2, y)
                    If x >= 0 Then
                        SS.Add(x)
                        NS.Add(y)
                    End If
                Next
            Catch ex As Exception

            End Try
        End Sub


        ''' <summary>
        ''' Major principal stress for minor principal stress X on the generalized Hoek-Brown
        ''' criterion. Example: UCS = 100, mb = 1, s = 1, a = 0.5 and X = 0 give 100, while X = -100
        ''' makes the base 0 and gives -100, which the Digi_* callers drop.
        ''' </summary>
        Public Shared Function HoekBrownFormula(ByVal HBG As MaterialStrength.Hoek_Brown_Gen,
                                            ByVal X As Double) As Double
            HoekBrownFormula = X + HBG.UCS * (HBG.mb * X / HBG.UCS + HBG.s) ^ HBG.a

        End Function

        ''' <summary>
        ''' Slope of HoekBrownFormula with respect to the minor stress, found by differentiating it;
        ''' calc_ns and calc_ss receive it as dp. Example: UCS = 100, mb = 1, s = 1, a = 0.5 and
        ''' minp = 0 give 1 + 0.5 * 1 * 1 = 1.5.
        ''' </summary>
        Public Shared Function calc_dp(ByVal HBG As MaterialStrength.Hoek_Brown_Gen, ByVal minp As Double) As Double

            calc_dp = 1 + HBG.a * HBG.mb * (HBG.mb * minp / HBG.UCS + HBG.s) ^ (HBG.a - 1)

        End Function
        ''' <summary>
        ''' Normal stress where the Mohr circle through maxp and minp touches an envelope of slope
        ''' dp: the circle's centre minus its radius times (dp - 1) / (dp + 1). Example: maxp = 10,
        ''' minp = 2 and dp = 3 give 6 - 4 * 0.5 = 4.
        ''' </summary>
        Public Shared Function calc_ns(ByVal maxp As Double, ByVal minp As Double, ByVal dp As Double) As Double

            calc_ns = (maxp + minp) / 2 - (maxp - minp) / 2 * ((dp - 1) / (dp + 1))

        End Function

        ''' <summary>
        ''' Matching shear stress, (maxp - minp) * sqrt(dp) / (dp + 1). With maxp = 10, minp = 2 and
        ''' dp = 3 it is 8 * 1.732 / 4 = 3.46, and with dp = 1 it equals the circle's radius.
        ''' </summary>
        Public Shared Function calc_ss(ByVal maxp As Double, ByVal minp As Double, ByVal dp As Double) As Double

            calc_ss = (maxp - minp) * (dp ^ 0.5 / (dp + 1))

        End Function
        ''' <summary>
        ''' Hoek-Brown model overload, with the same form but the exponent fixed at 0.5; it is
        ''' chosen over the Hoek_Brown_Gen overload by the argument type.
        ''' </summary>
        Public Shared Function HoekBrownFormula(ByVal HB As MaterialStrength.Hoek_Brown,
                                            ByVal X As Double) As Double
            HoekBrownFormula = X + HB.UCS * (HB.mb * X / HB.UCS + HB.s) ^ 0.5

        End Function
        ''' <summary>
        ''' Slope for the 0.5 exponent; a zero base makes the ^ -0.5 term infinite.
        ''' </summary>
        Public Shared Function calc_dp(ByVal HB As MaterialStrength.Hoek_Brown, ByVal minp As Double) As Double

            calc_dp = 1 + 0.5 * HB.mb * (HB.mb * minp / HB.UCS + HB.s) ^ (-0.5)

        End Function

        ' BartinBandis Formula
        Public Shared Function BartinBandisFormula(ByVal BB As MaterialStrength.Barton_Bandis,
                                               ByVal X As Double) As Double

            ' The angle phir + JRC * log10(JCS / X) is in degrees and is converted to radians for
            ' Tan. Example: phir = 30, JRC = 10, JCS = 100 and X = 10 give 40 degrees, so the
            ' result is about 8.39.
            BartinBandisFormula = X * Tan((BB.phir + BB.JRC * Log10(BB.JCS / X)) * PI / 180)

        End Function

        'Mohr Coulomb Formula
        Public Shared Function MohrCoulombFormula(ByVal MC As MaterialStrength.Mohr_Coulomb_Strength,
                                              ByVal X As Double) As Double

            ' Phai is in degrees; for example, Phai = 45 and c = 10 give 30 at X = 20.
            MohrCoulombFormula = Tan(MC.Phai * PI / 180) * X + MC.c

        End Function

        'Power Curve 1 Formula 
        Public Shared Function Power1Formula(ByVal PC1 As MaterialStrength.Power_Curve1,
                                             ByVal X As Double) As Double
            ' Example: c = 1, a = 2, b = 2 and X = 3 give 1 + 2 * 9 = 19.
            Power1Formula = PC1.c + PC1.a * X ^ PC1.b

        End Function

        'Power Curve 2 Formula
        Public Shared Function Power2Formula(ByVal PC2 As MaterialStrength.Power_Curve2,
                                             ByVal X As Double) As Double

            ' Example: c = 0, a = 1, b = 0.5, d = 4 and X = 5 give 3.
            Power2Formula = PC2.c + PC2.a * (X + PC2.d) ^ PC2.b

        End Function

        ''' <summary>
        ''' Reads one soil's strength record through RenleLor5.DBController and fills the parameters
        ''' of every model, not just the selected one. Returns True only when exactly one row comes
        ''' back and every column converts; zero or several rows return False. An exception partway
        ''' keeps the fields already written and returns False.
        ''' </summary>
        Public Shared Function LoadOneShearStrengthFromDB(ByVal aSoil As SVSFEModels.Materials.OneSoil) As Boolean
            LoadOneShearStrengthFromDB = False

            Try
                If aSoil Is Nothing Then Exit Function
                If aSoil.aSlopeSoil Is Nothing Then Exit Function

                ' Created before the query so the assignments below have a target; this happens
                ' even when the lookup then fails.
                If aSoil.aSlopeSoil.MaterialStrength Is Nothing Then aSoil.aSlopeSoil.MaterialStrength = New MaterialStrength

                Dim strengthTable As DataTable = RenleLor5.DBController.Instance().GetOneShearStrength(aSoil.SoilGUID)
                If strengthTable Is Nothing Then Exit Function
                If strengthTable.Rows.Count = 1 Then
                    aSoil.MaterialStrengthIndex = RenleLor5.DBController.convertDBInteger(strengthTable.Rows(0)("Shear_Strength_Method"))
                    ' Any stored method outside these six kinds, the anisotropic indexes included,
                    ' is replaced by Mohr_Coulomb before the parameters are read.
                    If aSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb AndAlso
                    aSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen AndAlso
                    aSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model AndAlso
                    aSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis AndAlso
                    aSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1 AndAlso
                    aSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2 Then
                        aSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                    End If

                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.UCS = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_UCS"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.mb = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_mb"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.s = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_s"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.mr = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_mr"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.sr = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_sr"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.mi = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_mi"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.GSI = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_GSI"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown.D = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HB_D"))

                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.UCS = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_UCS"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mb = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_mb"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.a = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_a"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.s = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_s"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mr = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_mr"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.ar = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_ar"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.sr = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_sr"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mi = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_mi"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_GSI"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.D = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_D"))
                    aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen.md = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("HBG_md"))

                    aSoil.aSlopeSoil.MaterialStrength.BartonBandis.phir = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("BB_phir"))
                    aSoil.aSlopeSoil.MaterialStrength.BartonBandis.JRC = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("BB_JRC"))
                    aSoil.aSlopeSoil.MaterialStrength.BartonBandis.JCS = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("BB_JCS"))

                    aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("MC_c"))
                    aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("MC_Phai"))

                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.c = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC1_c"))
                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.a = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC1_a"))
                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1.b = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC1_b"))
                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.c = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC2_c"))
                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.a = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC2_a"))
                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.b = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC2_b"))
                    aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.d = RenleLor5.DBController.convertDBDouble(strengthTable.Rows(0)("PC2_d"))
                    LoadOneShearStrengthFromDB = True
                End If
            Catch ex As Exception
            End Try

        End Function
        ''' <summary>
        ''' Samples the linked importedSoil's envelope under wide shared ranges and writes it as the
        ''' vertex array of CurrentSoil's anisotropic slot chosen by myCase. The saved values are
        ''' taken before the Try, so the Finally can restore them; it runs on each Exit Sub inside
        ''' the Try and after a swallowed exception too.
        ''' </summary>
        Public Shared Sub ConverShearStrengthFromOtherSoil(ByVal CurrentSoil As OneSoil, ByVal importedSoil As OneSoil, ByVal myCase As ALM_TYPE)
            Dim savedMaxNS As Double = MAX_NS
            Dim savedMinNS As Double = MIN_NS
            Dim savedMaxMP As Double = MAX_MP
            Dim savedMinMP As Double = MIN_MP
            Dim savedLogNormalStress As Boolean = LogNormalStress
            Try


                ' A missing soil, or an import index outside the six sampled models, leaves
                ' CurrentSoil unchanged.
                If CurrentSoil Is Nothing OrElse importedSoil Is Nothing Then Exit Sub
                If importedSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb AndAlso
                    importedSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1 AndAlso
                    importedSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2 AndAlso
                     importedSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis AndAlso
                    importedSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen AndAlso
                    importedSoil.MaterialStrengthIndex <> Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    Exit Sub
                End If

                Dim Shear_S As List(Of Double) = New List(Of Double)
                Dim Normal_S As List(Of Double) = New List(Of Double)

                ' These five shared settings are in force while this sub runs. Digi_* calls then
                ' sample normal stress from 0 to 500000, start minor principal stress at -50 and
                ' use growing steps. The previous values are put back when this sub returns.
                MAX_NS = 500000
                MIN_NS = 0
                MAX_MP = 500000
                MIN_MP = -50
                LogNormalStress = True

                ' The lists are passed crosswise to the Digi_* parameter names, so Normal_S
                ' receives the shear values and Shear_S receives the normal stresses.
                Select Case importedSoil.MaterialStrengthIndex
                    Case Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb

                        Digi_MC_Shear(importedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb, Normal_S, Shear_S)
                    Case Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis
                        Digi_BB_Shear(importedSoil.aSlopeSoil.MaterialStrength.BartonBandis, Normal_S, Shear_S)
                    Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                        Digi_HBG_Shear(importedSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen, Normal_S, Shear_S)
                    Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                        Digi_HB_Shear(importedSoil.aSlopeSoil.MaterialStrength.HoekBrown, Normal_S, Shear_S)
                    Case Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1
                        Digi_PC1_Shear(importedSoil.aSlopeSoil.MaterialStrength.PowerCurve_1, Normal_S, Shear_S)
                    Case Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2
                        Digi_PC2_Shear(importedSoil.aSlopeSoil.MaterialStrength.PowerCurve_2, Normal_S, Shear_S)
                End Select

                ' Vertex X takes Shear_S (normal stress) and Y takes Normal_S (shear), so each
                ' vertex is a (normal stress, shear strength) pair. Only the first branch matching
                ' myCase runs, and it writes only when that slot's function type is not 1; the AoA
                ' branches write whatever their function type.
                If myCase = ALM_TYPE.BEDDING2 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.strengthFunctionType_B <> 1 Then
                    ' The count stored is the upper bound, so ReDim makes Count elements; with no
                    ' samples it becomes -1 and the array is empty.
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.nVertex_BS = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.pVertex_BS(CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.nVertex_BS)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.pVertex_BS(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.pVertex_BS(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.ROCK2 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.strengthFunctionType_R <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.nVertex_RS = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.pVertex_RS(CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.nVertex_RS)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.pVertex_RS(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM2.pVertex_RS(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.BEDDING3 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.strengthFunctionType_B <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.nVertex_BS = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_BS(CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.nVertex_BS)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_BS(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_BS(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.ROCK_DOWN3 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.strengthFunctionType_R_DWN <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.nVertex_RS_DWN = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_RS_DWN(CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.nVertex_RS_DWN)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_RS_DWN(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_RS_DWN(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.ROCK_UP3 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.strengthFunctionType_R_UP <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.nVertex_RS_UP = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_RS_UP(CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.nVertex_RS_UP)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_RS_UP(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM3.pVertex_RS_UP(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.BEDDING4 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.strengthFunctionType_B <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_BS = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_BS(CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_BS)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_BS(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_BS(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.ROCK_DOWN4 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.strengthFunctionType_R_DWN <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_RS_DWN = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_RS_DWN(CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_RS_DWN)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_RS_DWN(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_RS_DWN(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.ROCK_UP4 AndAlso CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.strengthFunctionType_R_UP <> 1 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_RS_UP = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_RS_UP(CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_RS_UP)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_RS_UP(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_RS_UP(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.AOA_DOWN4 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_AoA_DWN = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_AoA_DWN(CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_AoA_DWN)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_AoA_DWN(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_AoA_DWN(i).Y = Normal_S.Item(i)
                    Next
                ElseIf myCase = ALM_TYPE.AOA_UP4 Then
                    CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_AoA_Up = Shear_S.Count - 1
                    ReDim CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_AoA_Up(CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.nVertex_AoA_Up)
                    For i As Integer = 0 To Shear_S.Count - 1
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_AoA_Up(i).X = Shear_S.Item(i)
                        CurrentSoil.aSlopeSoil.MaterialStrength.ALM4.pVertex_AoA_Up(i).Y = Normal_S.Item(i)
                    Next
                End If
            Catch ex As Exception

            Finally
                MAX_NS = savedMaxNS
                MIN_NS = savedMinNS
                MAX_MP = savedMaxMP
                MIN_MP = savedMinMP
                LogNormalStress = savedLogNormalStress
            End Try

        End Sub

        ''' <summary>
        ''' Refreshes each linked slot of each anisotropic soil in the data source. Soils with an
        ''' Anisotropic_Linear_2, _3 or _4 index are gathered first; then each slot whose function
        ''' type is 2 gets the sampled envelope of the soil named by its linked GUID, in bedding,
        ''' rock-down, rock-up order.
        ''' </summary>
        Public Shared Sub UpdateALMChildrenData(ByVal svDatasource As SYMENIAFrontEndModelSource)
            Dim anisoSoilList As New List(Of OneSoil)
            Dim aSoil As OneSoil = Nothing
            Dim bSoil As OneSoil = Nothing
            ' Starts at 0, which is no ALM_TYPE member; each branch below sets it before the call.
            Dim myCase As MaterialStrengthHelper.ALM_TYPE = 0

            ' A Nothing soil list leaves anisoSoilList empty, and the sub then does nothing.
            If svDatasource.SoilInfoList IsNot Nothing Then
                For Each a In svDatasource.SoilInfoList
                    If a.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 OrElse
                        a.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 OrElse
                        a.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        anisoSoilList.Add(a)
                    End If
                Next
            End If

            For i As Integer = 0 To anisoSoilList.Count - 1
                aSoil = anisoSoilList(i)
                If aSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                    ' aSlopeSoil is read without a check, so every anisotropic soil needs one; a
                    ' Nothing MaterialStrength skips that slot.
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM2.strengthFunctionType_B = 2 Then
                        myCase = ALM_TYPE.BEDDING2
                        ' A Nothing result from GetOneSoil makes ConverShearStrengthFromOtherSoil
                        ' return without changing aSoil.
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM2.LinkedSoilGUID_B)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM2.strengthFunctionType_R = 2 Then
                        myCase = ALM_TYPE.ROCK2
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM2.LinkedSoilGUID_R)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                ElseIf aSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM3.strengthFunctionType_B = 2 Then
                        myCase = ALM_TYPE.BEDDING3
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM3.LinkedSoilGUID_B)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM3.strengthFunctionType_R_DWN = 2 Then
                        myCase = ALM_TYPE.ROCK_DOWN3
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM3.LinkedSoilGUID_R_DWN)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM3.strengthFunctionType_R_UP = 2 Then
                        myCase = ALM_TYPE.ROCK_UP3
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM3.LinkedSoilGUID_R_UP)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                ElseIf aSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM4.strengthFunctionType_B = 2 Then
                        myCase = ALM_TYPE.BEDDING4
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM4.LinkedSoilGUID_B)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM4.strengthFunctionType_R_DWN = 2 Then
                        myCase = ALM_TYPE.ROCK_DOWN4
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM4.LinkedSoilGUID_R_DWN)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                    If aSoil.aSlopeSoil.MaterialStrength IsNot Nothing AndAlso
                        aSoil.aSlopeSoil.MaterialStrength.ALM4.strengthFunctionType_R_UP = 2 Then
                        myCase = ALM_TYPE.ROCK_UP4
                        bSoil = GeneralCode.GetOneSoil(svDatasource.SoilInfoList, aSoil.aSlopeSoil.MaterialStrength.ALM4.LinkedSoilGUID_R_UP)
                        ConverShearStrengthFromOtherSoil(aSoil, bSoil, myCase)
                    End If
                End If

            Next
        End Sub
    End Class


End Namespace
