' Stores single numeric shear strength parameters into a Shear_Strength record, and converts
' between strength model identifiers and their display names.
' Assign_aValue_to_ShearStrength_Degree narrows the incoming Double to Single and routes it by an
' integer parameter index to a field on the record. Some targets are optional sub-objects
' (anisotropic, SHANSEP, Hoek-Brown, ALM groups), and these are created on first use.
' GetShearStrengthName and GetShearStrengthIndex use the same 29 string literals, checked case by
' case, so a name returned by one maps back to the same model through the other. Both show an
' error message box for unknown input and return a fallback, while GetShearStrengthCategory
' silently returns an empty string from a dictionary lookup.
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaInterface
Imports SYMENIA.SVSFEModels.EvneRa.FEData.DataStruct
Imports SYMENIA.Utility


Namespace SVSFEModels.EvneRa.Common


    Partial Public Class MaterialStrength

        ''' <summary>
        ''' Writes one parameter value into the record selected by PropertyIndex and leaves every
        ''' other field untouched, so a full record is built by calling this once per parameter in
        ''' any order. Because the record is passed ByRef, the writes reach the caller's variable
        ''' whether Shear_Strength is a structure or a class. Several indices share one field: for
        ''' example 0, 33, 38 and 41 all write c. Indices 0 to 89 each match exactly one case, and
        ''' anything else is accepted and ignored without an error.
        ''' </summary>
        Public Shared Sub Assign_aValue_to_ShearStrength_Degree(ByRef aPropertyTotal As Shear_Strength, ByVal bValue As Double, ByVal PropertyIndex As Integer) 'MaterialStrength.get_GetShearStrengthIndex(PropertyName))
            ' The value is narrowed to Single before any case runs, so precision beyond about
            ' seven significant digits is lost. For example, 0.1234567891 is stored as roughly
            ' 0.1234568.
            Dim VC As Single = CSng(bValue)
            ' Each index appears in only one case, so the order of the cases does not change the
            ' result; adding a number that is already listed would make the later case
            ' unreachable.
            Select Case PropertyIndex
                ' The indices from 66 to 88 form groups that each begin with cohesion then
                ' friction angle: 66-68 end with PhaiB, 69-72 with k and VWCS, 73-76 with VWCR and
                ' VWCS, 77-80 with Vilar a and b, and 81-84 and 85-88 with the two suction values.
                ' That is why 66, 69, 73, 77, 81 and 85 land here.
                Case 0, 38, 41, 66, 69, 73, 77, 81, 85 'MATERIAL_STRENGTH_TYPE_COHESION
                    aPropertyTotal.c = VC
                ' This case is the friction-angle companion of the cohesion list above, with each
                ' index one higher than its group's cohesion index (66→67, 69→70, … 85→86).
                Case 1, 67, 70, 74, 78, 82, 86 'MATERIAL_STRENGTH_TYPE_FRICTION_ANGLE
                    aPropertyTotal.Phai = VC
                Case 68 'MATERIAL_STRENGTH_TYPE_FRICTION_ANGLE_B
                    aPropertyTotal.PhaiB = VC
                ' Two groups (81-84 and 85-88) share the suction fields, as do 72 and 76 for VWCS,
                ' so whichever group is written last holds the value.
                Case 83, 87 'MATERIAL_STRENGTH_TYPE_SUCTION_AEV
                    aPropertyTotal.Suction_aev = VC
                Case 84, 88 'MATERIAL_STRENGTH_TYPE_SUCTION_R
                    aPropertyTotal.Suction_r = VC
                Case 71 'MATERIAL_STRENGTH_TYPE_FRICTION_ANGLE_k
                    aPropertyTotal.k = VC
                Case 72, 76 'MATERIAL_STRENGTH_TYPE_VWC_S
                    aPropertyTotal.VWCS = VC
                Case 75 'MATERIAL_STRENGTH_TYPE_VWC_R
                    aPropertyTotal.VWCR = VC
                Case 79 'MATERIAL_STRENGTH_TYPE_VILAR_A
                    aPropertyTotal.Vilar_a = VC
                Case 80 'MATERIAL_STRENGTH_TYPE_VILAR_B
                    aPropertyTotal.Vilar_b = VC
                ' Index 6 sets the undrained strength at the top and index 7 its rate of change,
                ' which is the pair of values a depth-dependent undrained strength needs.
                Case 6 'MATERIAL_STRENGTH_TYPE_UNDRAINED_STRENGTH
                    aPropertyTotal.cuTop = VC
                Case 7 'MATERIAL_STRENGTH_TYPE_UNDRAINED_STRENGTH_RATIO
                    aPropertyTotal.RatioChange = VC
                Case 19 'MATERIAL_STRENGTH_TYPE_ANISO_coh_h
                    ' The Aniso sub-object is created only when it is still Nothing. Without this
                    ' check the member access below would throw a NullReferenceException on first
                    ' use, and creating it unconditionally would discard anisotropic values set by
                    ' earlier calls.
                    If aPropertyTotal.Aniso Is Nothing Then
                        aPropertyTotal.Aniso = New ShearStrength_Aniso
                    End If
                    aPropertyTotal.Aniso.ch = VC
                Case 21 'MATERIAL_STRENGTH_TYPE_ANISO_COH_V
                    If aPropertyTotal.Aniso Is Nothing Then
                        aPropertyTotal.Aniso = New ShearStrength_Aniso
                    End If
                    aPropertyTotal.Aniso.cv = VC
                Case 20 'MATERIAL_STRENGTH_TYPE_ANISO_PHI_H
                    If aPropertyTotal.Aniso Is Nothing Then
                        aPropertyTotal.Aniso = New ShearStrength_Aniso
                    End If
                    aPropertyTotal.Aniso.Phih = VC
                Case 22 'MATERIAL_STRENGTH_TYPE_ANISO_PHI_V
                    If aPropertyTotal.Aniso Is Nothing Then
                        aPropertyTotal.Aniso = New ShearStrength_Aniso
                    End If
                    aPropertyTotal.Aniso.Phiv = VC
                Case 23 'MATERIAL_STRENGTH_TYPE_ANISO_Theta
                    If aPropertyTotal.Aniso Is Nothing Then
                        aPropertyTotal.Aniso = New ShearStrength_Aniso
                    End If
                    aPropertyTotal.Aniso.Theta = VC
                ' Indices 24 to 27 fill the bilinear parameters directly on the record; no
                ' sub-object is involved.
                Case 24 'MATERIAL_STRENGTH_TYPE_BILINEAR_C
                    aPropertyTotal.cBL = VC
                Case 25 'MATERIAL_STRENGTH_TYPE_BILINEAR_PHI1
                    aPropertyTotal.Phi1 = VC
                Case 26 'MATERIAL_STRENGTH_TYPE_BILINEAR_PHI2
                    aPropertyTotal.Phi2 = VC
                Case 27 'MATERIAL_STRENGTH_TYPE_BILINEAR_Sigma
                    aPropertyTotal.SigmaN = VC
                ' Indices 28 and 29 go to the vertical-stress-ratio fields, with 29 the minimum
                ' cohesion.
                Case 28 'MATERIAL_STRENGTH_TYPE_Ratio_Vertical_Stress
                    aPropertyTotal.RatioVerticalStress = VC
                Case 29 'MATERIAL_STRENGTH_TYPE_VSR_cmin
                    aPropertyTotal.VSR_Cmin = VC
                Case 31 'SHANSEP_k
                    ' The SHANSEP group uses the same lazy-creation rule as Aniso, written as
                    ' single-line Ifs, so k, Cmin and m can arrive in any order and still end up
                    ' on one shared object.
                    If aPropertyTotal.Shansep Is Nothing Then aPropertyTotal.Shansep = New ShearStrength_Shansep
                    aPropertyTotal.Shansep.SHANSEP_k = VC

                Case 30 'SHANSEP_Cmin
                    If aPropertyTotal.Shansep Is Nothing Then aPropertyTotal.Shansep = New ShearStrength_Shansep
                    aPropertyTotal.Shansep.SHANSEP_Cmin = VC

                Case 32 'SHANSEP_m
                    If aPropertyTotal.Shansep Is Nothing Then aPropertyTotal.Shansep = New ShearStrength_Shansep
                    aPropertyTotal.Shansep.SHANSEP_m = VC

                ' The curved Mohr-Coulomb cohesion and friction angle reuse the same c and Phai
                ' fields as indices 0 and 1, so these values overwrite any plain Mohr-Coulomb
                ' values already written (and the reverse); only Cu (index 35) has its own field.
                Case 33 'Curved Mohr C
                    aPropertyTotal.c = VC
                Case 34   'Curved Mohr Phi
                    aPropertyTotal.Phai = VC
                Case 35   'Curved Mohr cu
                    aPropertyTotal.Cu = VC
                ' The power-curve indices interleave with cohesion: 36, 37 and 38 give PC1 a, b
                ' and c, and 39, 40, 41 and 42 give PC2 a, b, c and d, because 38 and 41 are
                ' handled by the cohesion case.
                Case 36   'MATERIAL_STRENGTH_TYPE_Power_Curve_1_A
                    aPropertyTotal.PC1_a = VC
                Case 37   'MATERIAL_STRENGTH_TYPE_Power_Curve_1_B
                    aPropertyTotal.PC1_b = VC
                Case 39   'MATERIAL_STRENGTH_TYPE_Power_Curve_2_A
                    aPropertyTotal.PC2_a = VC
                Case 40   'MATERIAL_STRENGTH_TYPE_Power_Curve_2_B
                    aPropertyTotal.PC2_b = VC
                Case 42   'MATERIAL_STRENGTH_TYPE_Power_Curve_2_D
                    aPropertyTotal.PC2_d = VC
                Case 12   'MATERIAL_STRENGTH_TYPE_HoekBrown_GSI
                    ' Indices 8-12 and 13-18 both write into one HoekBrown object and share its
                    ' GSI, mi, mb, s and UCSIntact fields. For example, 12 and 17 both set GSI, so
                    ' the last one written wins. Only index 18 sets a.
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.GSI = VC
                Case 9   'MATERIAL_STRENGTH_TYPE_HoekBrown_mi
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.mi = VC
                Case 10   'MATERIAL_STRENGTH_TYPE_HoekBrown_mb
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.mb = VC
                Case 11   'MATERIAL_STRENGTH_TYPE_HoekBrown_s
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.s = VC
                Case 8   'MATERIAL_STRENGTH_TYPE_HoekBrown_UCSIntact
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.UCSIntact = VC
                Case 18  'MATERIAL_STRENGTH_TYPE_HoekBrownGen_a
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.a = VC
                Case 17  'MATERIAL_STRENGTH_TYPE_HoekBrownGen_GSI
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.GSI = VC
                Case 14  'MATERIAL_STRENGTH_TYPE_HoekBrownGen_mi
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.mi = VC
                Case 15 'MATERIAL_STRENGTH_TYPE_HoekBrownGen_mb
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.mb = VC
                Case 16 'MATERIAL_STRENGTH_TYPE_HoekBrownGen_s
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.s = VC
                Case 13  'MATERIAL_STRENGTH_TYPE_HoekBrownGen_UCSIntact
                    If aPropertyTotal.HoekBrown Is Nothing Then
                        aPropertyTotal.HoekBrown = New ShearStrength_HoekBrown
                    End If
                    aPropertyTotal.HoekBrown.UCSIntact = VC
                ' The three Barton-Bandis parameters (3, 4, 5) are plain fields on the record, so
                ' no sub-object has to exist first.
                Case 4  'MATERIAL_STRENGTH_TYPE_BartonBandis_JCS
                    aPropertyTotal.JCS = VC
                Case 3   'MATERIAL_STRENGTH_TYPE_BartonBandis_JRC
                    aPropertyTotal.JRC = VC
                Case 5   'MATERIAL_STRENGTH_TYPE_BartonBandis_PhiR
                    aPropertyTotal.phir = VC
                ' Indices 43 to 54 all go into the one Alm12 object, shared by the ALM1 and ALM2
                ' parameters and created lazily like the other groups. The field written is the
                ' one named in the assignment, which does not always read the same as the trailing
                ' comment (43 and 44 write ALM1_c1 and ALM1_c2).
                Case 45   'MATERIAL_STRENGTH_TYPE_ALM1_ai
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_A = VC
                Case 49   'MATERIAL_STRENGTH_TYPE_ALM1_Theta
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_Angle = VC
                Case 46   'MATERIAL_STRENGTH_TYPE_ALM1_Bi
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_B = VC
                Case 43   'MATERIAL_STRENGTH_TYPE_ALM1_ci
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_c1 = VC
                Case 44   'MATERIAL_STRENGTH_TYPE_ALM1_di
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_c2 = VC
                Case 47   'MATERIAL_STRENGTH_TYPE_ALM1_Phi1
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_Phi1 = VC
                Case 48   'MATERIAL_STRENGTH_TYPE_ALM1_Phi2
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM1_Phi2 = VC
                Case 50   'MATERIAL_STRENGTH_TYPE_ALM2_a1
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM2_A1 = VC
                Case 51   'MATERIAL_STRENGTH_TYPE_ALM2_a2
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM2_A2 = VC
                Case 54   'MATERIAL_STRENGTH_TYPE_ALM2_Theta
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM2_Angle = VC
                Case 52   'MATERIAL_STRENGTH_TYPE_ALM2_b1
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM2_B1 = VC
                Case 53   'MATERIAL_STRENGTH_TYPE_ALM2_b2
                    If aPropertyTotal.Alm12 Is Nothing Then aPropertyTotal.Alm12 = New ShearStrength_ALM12
                    aPropertyTotal.Alm12.ALM2_B2 = VC
                ' Indices 55 to 65 fill Alm34, which holds both ALM3 and ALM4 values. In the field
                ' names, 55 and 56 become ALM3_A1 and A2, 57 and 58 become B1 and B2, and 60 to 62
                ' become C1 to C3. ALM4 receives only its angle, through 65.
                Case 55   'MATERIAL_STRENGTH_TYPE_ALM3_A
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_A1 = VC
                Case 56   'MATERIAL_STRENGTH_TYPE_ALM3_B
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_A2 = VC
                Case 59   'MATERIAL_STRENGTH_TYPE_ALM3_Theta
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_Angle = VC
                Case 57   'MATERIAL_STRENGTH_TYPE_ALM3_C1
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_B1 = VC
                Case 58   'MATERIAL_STRENGTH_TYPE_ALM3_C2
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_B2 = VC
                Case 60   'MATERIAL_STRENGTH_TYPE_ALM3_1C
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_C1 = VC
                Case 61   'MATERIAL_STRENGTH_TYPE_ALM3_2C
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_C2 = VC
                Case 62   'MATERIAL_STRENGTH_TYPE_ALM3_3C
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_C3 = VC
                Case 63   'MATERIAL_STRENGTH_TYPE_ALM3_D
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_D = VC
                Case 64   'MATERIAL_STRENGTH_TYPE_ALM3_lamda
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM3_lamda = VC
                Case 65   'MATERIAL_STRENGTH_TYPE_ALM4_Theta
                    If aPropertyTotal.Alm34 Is Nothing Then aPropertyTotal.Alm34 = New ShearStrength_ALM34
                    aPropertyTotal.Alm34.ALM4_Angle = VC
                ' Indices 2 and 89 are recognised but store nothing, so a value passed with them
                ' is dropped. Case Else does the same for out-of-range indices, so neither path
                ' raises an error or changes the record.
                Case 2, 89

                Case Else

            End Select

        End Sub



        ''' <summary>
        ''' Returns the display string for a strength model identifier. Every string here must match
        ''' the corresponding literal in GetShearStrengthIndex exactly, or the reverse lookup falls
        ''' into its error branch. Some names do not echo the member name; for example,
        ''' Vertical_Stress_Ratio displays as "Undrained Strength Ratio".
        ''' </summary>
        Public Shared ReadOnly Property GetShearStrengthName(ByVal theMaterialIndex As Constant.MATERIAL_STRENGTH_INDEX) As String
            Get
                Select Case theMaterialIndex
                    Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Function
                        Return "Anisotropic Function"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                        Return "Anisotropic Strength"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Bedrock
                        Return "Bedrock"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Bilinear
                        Return "Bilinear"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                        Return "Depth-Dependent Undrained"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                        Return "Frictional-Undrained"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                        Return "Hoek Brown"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                        Return "Mohr Coulomb"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Non_Strength
                        Return "No Strength (i.e. Water)"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                        Return "Shear Normal Function"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength
                        Return "Undrained Strength (Phi=0)"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib
                        Return "Unsaturated Phi-b" 'For unsaturated Soil model Phib
                    ' The non-linear unsaturated member is displayed as "Unsaturated Peltatra",
                    ' and GetShearStrengthIndex maps that string back to
                    ' Unsaturated_Soil_NonLinear.
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear
                        Return "Unsaturated Peltatra"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli
                        Return "Unsaturated Vanapalli"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar
                        Return "Unsaturated Vilar"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili
                        Return "Unsaturated Khalili"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao
                        Return "Unsaturated Bao"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined
                        Return "Unsaturated User Defined"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                        Return "Undrained Strength Ratio"
                    Case Constant.MATERIAL_STRENGTH_INDEX.SHANSEP
                        Return "SHANSEP"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1
                        Return "Power Curve1"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2
                        Return "Power Curve2"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                        Return "Hoek Brown Gen"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis
                        Return "Barton-Bandis"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb
                        Return "Curved-Surface Envelope Mohr-Coulomb"

                    Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1
                        Return "Anisotropic Linear Model 1"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2
                        Return "Anisotropic Linear Model 2"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3
                        Return "Anisotropic Linear Model 3"
                    Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4
                        Return "Anisotropic Linear Model 4"

                    ' This branch is reached by any enum value without a case above, including
                    ' integers cast to the enum type. The Windows Forms message box is modal and
                    ' blocks the calling thread until it is dismissed, after which an empty string
                    ' is returned.
                    Case Else
                        MessageBox.Show("Wrong Shear Strength TypeID", "GetShearStrengthName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return ""
                End Select

            End Get

        End Property

        ''' <summary>
        ''' Looks up the category string for a strength model in the dictionary returned by
        ''' Constant.MaterialTypesAvailableWithCategory, which is called on every read of this
        ''' property. Unlike its sibling properties, a model with no entry produces an empty string
        ''' and no message box.
        ''' </summary>
        Public Shared ReadOnly Property GetShearStrengthCategory(ByVal ShearStrengthMethod As Constant.MATERIAL_STRENGTH_INDEX) As String
            Get
                Dim theDic As New Dictionary(Of Constant.MATERIAL_STRENGTH_INDEX, String)
                theDic = Constant.MaterialTypesAvailableWithCategory()
                ' ContainsKey guards the indexer, which would otherwise throw KeyNotFoundException
                ' for a model that has no category entry.
                If theDic.ContainsKey(ShearStrengthMethod) Then
                    Return theDic(ShearStrengthMethod)
                Else
                    Return ""
                End If
            End Get
        End Property


        ''' <summary>
        ''' Reverse of GetShearStrengthName: it matches the full display string and returns the
        ''' model identifier. The comparison follows the project's Option Compare setting; under the
        ''' default Binary setting it is exact and case-sensitive, so "Mohr Coulomb" returns
        ''' Mohr_Coulomb while "mohr coulomb" or "Mohr-Coulomb" falls through to the error branch.
        ''' </summary>
        Public Shared ReadOnly Property GetShearStrengthIndex(ByVal theStrengthName As String) As Constant.MATERIAL_STRENGTH_INDEX
            Get
                Select Case theStrengthName
                    Case "Anisotropic Function"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Function
                    Case "Anisotropic Strength"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                    Case "Bedrock"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Bedrock
                    Case "Bilinear"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Bilinear
                    Case "Depth-Dependent Undrained"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                    Case "Frictional-Undrained"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                    Case "Hoek Brown"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                    Case "Mohr Coulomb"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                    Case "No Strength (i.e. Water)"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Non_Strength
                    Case "Shear Normal Function"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                    Case "Undrained Strength (Phi=0)"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength
                    Case "Unsaturated Phi-b"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib
                    Case "Unsaturated Peltatra"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear
                    Case "Unsaturated Vanapalli"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli
                    Case "Unsaturated Vilar"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar
                    Case "Unsaturated Khalili"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili
                    Case "Unsaturated Bao"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao
                    Case "Unsaturated User Defined"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined
                    ' "Undrained Strength Ratio" maps to Vertical_Stress_Ratio, not to
                    ' Undrained_Strength, which mirrors the pairing in GetShearStrengthName.
                    Case "Undrained Strength Ratio"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                    Case "SHANSEP"
                        Return Constant.MATERIAL_STRENGTH_INDEX.SHANSEP
                    Case "Power Curve1"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1
                    Case "Power Curve2"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2
                    Case "Hoek Brown Gen"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                    Case "Barton-Bandis"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis
                    Case "Curved-Surface Envelope Mohr-Coulomb"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb

                    Case "Anisotropic Linear Model 1"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1
                    Case "Anisotropic Linear Model 2"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2
                    Case "Anisotropic Linear Model 3"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3
                    Case "Anisotropic Linear Model 4"
                        Return Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4


                    ' A Nothing or unknown name ends up here. The fallback Non_Strength is also
                    ' the correct result for "No Strength (i.e. Water)", so the return value alone
                    ' cannot separate a bad name from that model; the modal error box is the only
                    ' signal.
                    Case Else
                        MessageBox.Show("Wrong Shear Strength Name", "GetShearStrengthIndex", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return Constant.MATERIAL_STRENGTH_INDEX.Non_Strength
                End Select
            End Get

        End Property

    End Class


End Namespace
