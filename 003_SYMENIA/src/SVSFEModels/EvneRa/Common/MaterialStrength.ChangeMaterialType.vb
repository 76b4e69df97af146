Imports System.Drawing.Design
Imports System.Windows.Forms
Imports SYMENIA.SVSFEModels.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.STRENGTH
Imports SYMENIA.SVSFEModels.EvneRa.Common.TypeConverters
Imports TaskDialogInterop
Imports SYMENIA.SVSFEModels.Common.TypeConverters.CollectionTypeConverter
Imports SYMENIA.SVSFEModels.EvneRa.Common.XY_Function_Converter
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Common
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.MaterialStrength
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.CementStrength
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.CurvedMohrCoulomb
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.HoekBrown
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.UnsaturatedNonLinear
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.UnsaturatedType
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.Materials.UnsaturatedUserDefined
Imports SYMENIA.SVSFEModels.EvneRa.EvneRaDefinitions.MaterialStrengthFunctionClass
Imports SYMENIA.EvneRa.Helper
Imports SYMENIA.Utility
Namespace SVSFEModels.EvneRa.Common

    Partial Public Class MaterialStrength
#Region "Public Methods"

        ''' <summary>
        ''' Change material type
        ''' </summary>
        ''' <param name="theOldMaterialType">
        ''' The old material type.
        ''' </param>
        ''' <param name="aMaterial">
        ''' The a material.
        ''' </param>
        Public Shared Sub ChangeMaterialType(ByVal theOldMaterialType As MATERIAL_STRENGTH_INDEX,
                                             ByVal aMaterial As SYMENIA.SVSFEModels.Materials.OneSoil)

            ' The new type is read from aMaterial.MaterialStrengthIndex, which must already be set
            ' before this call; theOldMaterialType only picks which parameter object to copy from.
            ' Each model keeps its own object under MaterialStrength, so the old model's values
            ' are still present to read. Names added to propertiesList trigger the prompt at the
            ' end; with an empty list no dialog appears.
            Dim propertiesList As New ArrayList()

            ' Only one branch of each If chain runs. A new type with no Case here (for example
            ' Bedrock, Curved_Mohr_Coulomb, Unsaturated_Soil_Khalili, Unsaturated_Soil_Bao) leaves
            ' every stored value unchanged. If the old type equals the new type, no branch matches
            ' in most cases, so re-selecting the same model changes nothing; Undrained_Strength is
            ' the exception because of the unconditional reset after its chain.
            Select Case aMaterial.MaterialStrengthIndex
                ' Resets the vertex count to zero so the anisotropic function starts with no
                ' points instead of reusing ones from an earlier edit. Old types not listed
                ' (Hoek_Brown_Gen, Unsaturated_Soil_Bao, and Anisotropic_Function itself) keep the
                ' existing vertex count.
                Case Is = MATERIAL_STRENGTH_INDEX.Anisotropic_Function

                    ' The If chain compares theOldMaterialType with the listed members in turn.
                    ' Every branch that matches makes the same single assignment, so the chain
                    ' works as a test of whether the old type is in this list. A member added to
                    ' MATERIAL_STRENGTH_INDEX later gets no reset until an ElseIf for it is added
                    ' here. Only nVertex on AnisotropicFunction is written; no other field of that
                    ' object is assigned anywhere in this method.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: a material whose AnisotropicFunction held nVertex = 5 under an
                        ' earlier setup, and which is now switched from Anisotropic_Strength,
                        ' leaves this line with nVertex = 0. Code that reads nVertex then sees no
                        ' points, even though the switch came from the closely related anisotropic
                        ' model.
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                        ' Hoek_Brown_Model is listed, but Hoek_Brown_Gen is not. The two
                        ' Hoek-Brown variants therefore differ on this switch: leaving the first
                        ' clears the count, and leaving the second keeps whatever count the
                        ' function already had.
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' From Undrained_Strength no strength values move into the function model;
                        ' only the count is cleared. The undrained cohesion stays in the
                        ' MorhCoulomb object for a later switch to read.
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb Then
                        ' Curved_Mohr_Coulomb and the four Anisotropic_Linear types appear as old
                        ' types in this list and in the shear-normal and user-defined reset lists.
                        ' They appear in none of the c/phi copy chains, so leaving one of them
                        ' triggers only a vertex reset in these three target models.
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        ' Anisotropic_Linear_4 ends the list. Unsaturated_Soil_Bao is absent here,
                        ' although it is present in both the shear-normal and the user-defined
                        ' reset lists. Leaving Bao for this model therefore keeps the existing
                        ' vertex count.
                        aMaterial.aSlopeSoil.MaterialStrength.AnisotropicFunction.nVertex = 0
                    End If

                ' Cohesion always goes to cv. Bedrock, Depth_Dependent_UndrainedStrength,
                ' Hoek_Brown_Model, Non_Strength, Shear_Normal_Function, Vertical_Stress_Ratio,
                ' SHANSEP and Anisotropic_Function carry nothing.
                Case Is = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                    ' VB evaluates the ElseIf tests in order and stops at the first true one. The
                    ' empty branches, such as Anisotropic_Function and Bedrock, end the chain
                    ' without any assignment. Old types missing from the list, such as
                    ' Hoek_Brown_Gen, Curved_Mohr_Coulomb and the Anisotropic_Linear types, reach
                    ' End If with the same outcome, so cv and Phiv keep the values last stored in
                    ' the Anisotropic object.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        ' Bilinear's first-segment angle Phi1 stands in for the single friction
                        ' angle.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv = aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c
                        ' Example: Bilinear c = 5 and Phi1 = 28 give cv = 5 and Phiv = 28. The c
                        ' copy on the line above and this angle copy write different fields, so
                        ' their order makes no difference.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        ' Nothing is validated before the copy. cv receives exactly what
                        ' FrictionalUndrained.c holds at the moment of the call, including any
                        ' value that object received from an earlier switch into
                        ' Frictional_Undrained.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        ' Mohr-Coulomb parameters live in the object spelled MorhCoulomb, with the
                        ' angle in Phai. The same object is the source in every branch of this
                        ' method that copies from Mohr_Coulomb or Undrained_Strength.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        ' Example: MorhCoulomb c = 10 and Phai = 30 give cv = 10 and Phiv = 30.
                        ' Switching back to Mohr_Coulomb later copies cv and Phiv into c and Phai
                        ' again, so the pair survives the round trip.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' Undrained_Strength stores its strength in MorhCoulomb (see the
                        ' Undrained_Strength case), so the old values are read from there. Phiv
                        ' receives the Phai that case set to zero.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        ' Example: a material moved into Undrained_Strength with MorhCoulomb.c =
                        ' 40 had Phai set to 0 by that switch. Moving it on to
                        ' Anisotropic_Strength then gives cv = 40 and Phiv = 0.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' Each of the five unsaturated non-linear variants keeps its own object:
                        ' UnsaturatedNonLinear, _Vanapalli, _Vilar, _Khalili and _Bao. Each old
                        ' type reads its own c, not a value shared among them, so two variants can
                        ' hold different cohesions side by side.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        ' For the unsaturated non-linear family (NonLinear, Vanapalli, Vilar,
                        ' Khalili, Bao) the friction angle is written to Phiv, as for all other
                        ' sources in this case.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        ' Khalili has no Case of its own as a new type, but as an old type its
                        ' stored c and Phi are still read here. A material that was set up under
                        ' Khalili passes those values on like any other unsaturated source.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        ' Bao is handled the same way as Khalili. Its object is read as a source
                        ' even though switching into Bao changes nothing.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib stores cohesion and angle as c and Phi, the same names as the
                        ' non-linear family. Its pair therefore maps one to one onto cv and Phiv.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv = aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        ' Only c and Phi are taken from the user-defined model. Its nVertex count
                        ' is not read here, and the anisotropic model ends up with the scalar pair
                        ' only.
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Only c and Phi1 are filled; the other bilinear parameters keep whatever this
                ' material held before.
                Case Is = MATERIAL_STRENGTH_INDEX.Bilinear
                    ' Anisotropic cv and Phiv map to c and Phi1, the reverse of the Bilinear
                    ' branch in the Anisotropic_Strength case. Bilinear to Anisotropic_Strength
                    ' and back therefore returns the same c and Phi1. Old types absent from this
                    ' chain, such as Hoek_Brown_Gen, leave Bilinear unchanged.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        ' The Frictional_Undrained angle Phi goes into Phi1, the same slot every
                        ' source in this case fills.
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        ' Example: MorhCoulomb c = 12 and Phai = 32 give Bilinear c = 12 and Phi1
                        ' = 32. Going back to Mohr_Coulomb copies c and Phi1 into c and Phai and
                        ' also into SoilSettings_General.
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' After an earlier switch into Undrained_Strength, MorhCoulomb.Phai is 0.
                        ' Bilinear then starts with Phi1 = 0 and the undrained cohesion in c.
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' From each unsaturated source, c goes to c and Phi goes to Phi1. Other
                        ' fields of those objects, such as the cohesion cap, are not read.
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib's c and Phi map to the bilinear c and Phi1 in the same way as the
                        ' non-linear sources.
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c = aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        ' The user-defined model gives its c and Phi. Its vertex data stays in its
                        ' own object and is not turned into any bilinear parameter.
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1 =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' No old model carries values into depth-dependent undrained strength; every
                ' branch is empty.
                Case Is = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                    ' Every branch is empty, so the result does not depend on the old type. The
                    ' depth-dependent object keeps whatever values it held before, and no other
                    ' object is touched on this switch.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Cohesion and friction come from any model that stores them; models without a
                ' c/phi pair leave both unchanged.
                Case Is = MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                    ' Anisotropic cv and Phiv become FrictionalUndrained c and Phi, the inverse of
                    ' the Frictional_Undrained branch in the Anisotropic_Strength case. The pair
                    ' therefore survives a round trip between the two models.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        ' Bilinear's own object is only read here, so its remaining fields stay in
                        ' it. If the material later returns to Bilinear, only c and Phi1 are
                        ' copied back from this object.
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        ' Example: MorhCoulomb c = 15 and Phai = 25 give FrictionalUndrained c =
                        ' 15 and Phi = 25. The SoilSettings_General values are not written in this
                        ' case.
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' After a switch into Undrained_Strength, MorhCoulomb.Phai holds 0, so
                        ' this copies the undrained cohesion together with a zero angle.
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' Each unsaturated source passes c and Phi straight through. The cohesion
                        ' cap fields are not carried into the frictional undrained model.
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib is handled the same way as the non-linear variants: c and Phi are
                        ' copied, and nothing else.
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        ' Only the scalar c and Phi come from the user-defined model; its vertex
                        ' count is not read.
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Only Hoek_Brown_Gen carries values into this model; all eight rock-mass
                ' parameters are copied. The exponent a is not copied, because this model is not
                ' given one here.
                Case Is = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                    ' Hoek_Brown_Gen is tested first in this chain, while every other old type
                    ' falls into an empty branch or is not listed. Any switch into
                    ' Hoek_Brown_Model from a type other than Hoek_Brown_Gen therefore keeps
                    ' whatever the HoekBrown object held.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen Then
                        ' Each of the eight lines reads a different HoekBrown_Gen field and writes
                        ' the same-named HoekBrown field, so their order has no effect. A
                        ' parameter added to both objects needs one more line here and one in the
                        ' reverse branch of the Hoek_Brown_Gen case.
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.D =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.D
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.GSI =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.mb =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mb
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.mi =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mi
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.mr =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mr
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.s =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.s
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.sr =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.sr
                        ' UCS is the last field copied. HoekBrown_Gen.a has no counterpart written
                        ' on HoekBrown, so it is simply not carried over.
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.UCS =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.UCS
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Only Hoek_Brown_Model carries values into this model. The same eight parameters
                ' are copied back, and a is then derived from GSI.
                Case Is = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                    ' Hoek_Brown_Model is the only source with assignments. All other listed old
                    ' types are empty branches, and Hoek_Brown_Gen itself is not listed, so
                    ' re-selecting the same model recomputes nothing.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                        ' These eight assignments mirror the Hoek_Brown_Model case line for line.
                        ' Model to Gen to Model therefore returns the same D, GSI, mb, mi, mr, s,
                        ' sr and UCS.
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.D =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.D
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.GSI
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mb =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.mb
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mi =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.mi
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.mr =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.mr
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.s =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.s
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.sr =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.sr
                        ' A value of a entered on the generalised model before an earlier switch
                        ' is overwritten by the formula below whenever GSI is valid. So a does not
                        ' survive a round trip through Hoek_Brown_Model, even though the other
                        ' eight parameters do.
                        aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.UCS =
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown.UCS
                        ' If GSI fails IsValidDouble, a is left at the value HoekBrown_Gen already
                        ' held rather than computed from a bad GSI.
                        If SYMENIA.SYMENIAUtilities.Validator.IsValidDouble(aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI) Then
                            ' The exponent a is recomputed from the GSI copied above, so the GSI
                            ' copy must come first. Worked values: GSI 100 gives exp(-20/3) -
                            ' exp(-20/3) = 0, so a = 0.5. GSI 60 gives 0.5 + (0.018316 - 0.001273)
                            ' / 6 ≈ 0.50284. GSI 0 gives 0.5 + (1 - 0.001273) / 6 ≈ 0.66645.
                            aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.a = 1 / 2 + 1 / 6 * (Math.Exp(-aMaterial.aSlopeSoil.MaterialStrength.HoekBrown_Gen.GSI / 15) - Math.Exp(-20 / 3))
                        End If
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Every branch that carries values also mirrors cohesion and friction angle into
                ' SoilSettings_General. Old types with empty branches leave both the model fields
                ' and the general settings as they were.
                Case Is = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                    ' Old types absent from this list, such as Hoek_Brown_Gen, Curved_Mohr_Coulomb
                    ' and the Anisotropic_Linear types, behave like the empty branches. No
                    ' MorhCoulomb field and no SoilSettings_General field is written for them.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: cv = 8 and Phiv = 26 give MorhCoulomb c = 8 and Phai = 26, and
                        ' the general settings end with Cohesion = 8 and FrictionAngle = 26.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv
                        ' The model field is assigned first, and the general setting is then
                        ' copied from it, so both end with the same value. Reversing the two lines
                        ' would put the previous Mohr-Coulomb value into SoilSettings_General.
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        ' The angle follows the same two-step pattern as cohesion: the model field
                        ' is set from Phiv first, and the general setting is then copied from it.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                        ' After this line, MorhCoulomb and SoilSettings_General agree on both
                        ' values for this source.
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        ' Bilinear to Mohr_Coulomb and back returns the same c and Phi1, because
                        ' the Bilinear case reads MorhCoulomb c and Phai into exactly these
                        ' fields.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        ' From Frictional_Undrained both values, c and Phi, go into MorhCoulomb
                        ' and are then mirrored into the general settings.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' Undrained_Strength keeps its cohesion and friction in the MorhCoulomb
                        ' object, so both fields already hold the undrained values. This branch
                        ' mirrors them into SoilSettings_General. Phai arrives as whatever the
                        ' undrained case left, and that case sets it to zero on entry.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        ' The Undrained_Strength case never writes SoilSettings_General.Cohesion.
                        ' This branch is where the general cohesion is brought into line with the
                        ' undrained value held in MorhCoulomb.c.
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                        ' The Undrained_Strength case already wrote 0 to FrictionAngle when it
                        ' ran, so this normally stores 0 again.
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' Only c and Phi come from the non-linear unsaturated model. Its cohesion
                        ' cap fields have no counterpart in MorhCoulomb and are left behind.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        ' The Vanapalli, Vilar, Khalili and Bao branches below repeat this
                        ' four-line pattern, each reading its own object.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Example: UnsaturatedPhib c = 6 and Phi = 22 leave both MorhCoulomb and
                        ' SoilSettings_General holding 6 and 22.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi

                        ' The general settings are assigned after both model fields here, which
                        ' gives the same result as the interleaved order in the other branches.
                        aMaterial.SoilSettings_General.Cohesion = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.SoilSettings_General.FrictionAngle = aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Every listed old type resets the shear-normal function to zero vertices.
                ' Hoek_Brown_Gen and Shear_Normal_Function itself are not listed, so in those
                ' cases the existing points are kept.
                Case Is = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                    ' This chain follows the same membership pattern as the Anisotropic_Function
                    ' case. Only nVertex on ShearNormalFunction is written, so no c or Phi passes
                    ' into the shear-normal model from any source.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: a shear-normal function that held nVertex = 4 is reset to 0
                        ' when the material comes from Anisotropic_Strength. The c and Phi of the
                        ' old model are not used to build any point.
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        ' Bao is listed here, although it is absent from the anisotropic-function
                        ' reset list. A switch from Bao into the shear-normal model clears the
                        ' count.
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        ' Anisotropic_Linear_4 ends the list. Any old type after it in the enum,
                        ' or missing from it, keeps the existing count.
                        aMaterial.aSlopeSoil.MaterialStrength.ShearNormalFunction.nVertex = 0
                    End If

                ' Only cohesion carries over; friction is reset to zero after the chain regardless
                ' of the source.
                Case Is = MATERIAL_STRENGTH_INDEX.Undrained_Strength
                    ' Cohesion from each c-bearing source lands in MorhCoulomb.c. No branch copies
                    ' an angle, because the lines after End If set Phai to 0 for every old type.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: cv = 25 and Phiv = 30 give MorhCoulomb.c = 25, and then Phai =
                        ' 0 below. The 30 is not kept in MorhCoulomb, but it remains in
                        ' Anisotropic.Phiv.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        ' Only Bilinear.c is read; Phi1 stays in the Bilinear object.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        ' FrictionalUndrained.Phi is not read. Its value remains in that object
                        ' for a later switch back.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        ' From Mohr_Coulomb the cohesion already sits in MorhCoulomb.c, so this
                        ' assignment leaves it unchanged. Only the Phai reset after the chain
                        ' changes anything for this source.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' For each unsaturated source only c is copied. Phi and the cap fields
                        ' stay in the source object.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib passes its c like the non-linear variants.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        ' Only c is taken from the user-defined model. Unlike the user-defined
                        ' case's own reset, this case does not touch nVertex.
                        aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then

                    End If

                    ' This runs after the If chain for every old type, including those with no
                    ' branch, so an undrained material always ends with zero friction.
                    ' Undrained_Strength stores its values in the MorhCoulomb object, so this also
                    ' overwrites the friction angle a Mohr_Coulomb material held; switching back
                    ' to Mohr_Coulomb later reads 0.
                    aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = 0
                    ' Only the friction angle is mirrored into SoilSettings_General in this case.
                    ' SoilSettings_General.Cohesion is not written here and keeps its earlier
                    ' value until a later Mohr_Coulomb switch from Undrained_Strength updates it.
                    aMaterial.SoilSettings_General.FrictionAngle = 0

                ' From saturated models only the friction angle carries over, and cohesion keeps
                ' its earlier value. From the unsaturated models both c and Phi carry over.
                Case Is = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear
                    ' Anisotropic_Function is listed but empty here. The Phib case, by contrast,
                    ' takes c and Phi from the Anisotropic object for that same old type.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: Phiv = 30 gives UnsaturatedNonLinear.Phi = 30.
                        ' UnsaturatedNonLinear.c keeps whatever it held before the switch.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' After a switch into Undrained_Strength, MorhCoulomb.Phai is 0, so the
                        ' non-linear model starts with Phi = 0. Its c is not touched.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib counts as unsaturated here, so both c and Phi are copied. Phib
                        ' supplies no cohesion cap.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                        ' The maximum total cohesion cap, both the flag and the value, carries
                        ' over only between NonLinear, Vanapalli and Vilar in this case. Khalili,
                        ' Bao, Phib and user-defined sources leave the cap unchanged.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.blnApplyMaxTotalCohesion
                        ' The cap value is copied together with its flag. If only the value were
                        ' copied, the flag would keep its previous state and the cap might be
                        ' ignored or applied unexpectedly.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                        ' Vilar supplies the same cap flag and value as Vanapalli does in the
                        ' branch above.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.blnApplyMaxTotalCohesion
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        ' Khalili supplies only c and Phi in this case. Its cap flag and value
                        ' stay behind.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        ' Bao passes c and Phi only.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        ' From the user-defined model c and Phi are copied. UnsaturatedNonLinear's
                        ' cap fields are left as they were.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Same pattern as the non-linear case: saturated sources give only Phi, and
                ' unsaturated sources give c and Phi. The cohesion cap comes from NonLinear, Vilar
                ' and Khalili, but not from Bao.
                Case Is = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli
                    ' This chain mirrors the non-linear case in its list of old types. It differs
                    ' in which sources bring the cohesion cap, so check each branch before
                    ' assuming the pattern matches.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: Phiv = 27 gives UnsaturatedNonLinear_Vanapalli.Phi = 27, while
                        ' its c stays unchanged.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' After an earlier Undrained_Strength switch this copies Phai = 0, so the
                        ' Vanapalli model starts frictionless.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib gives both c and Phi but no cap fields.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' Example: UnsaturatedNonLinear c = 10, Phi = 28, flag True and cap 50
                        ' give the Vanapalli model the same four values.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.blnApplyMaxTotalCohesion
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.blnApplyMaxTotalCohesion
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                        ' Khalili supplies the cap flag and value only in this case. The NonLinear
                        ' and Vilar cases take c and Phi from Khalili without the cap.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.blnApplyMaxTotalCohesion
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        ' Bao gives c and Phi; the Vanapalli cap keeps its earlier setting.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        ' Only c and Phi come from the user-defined model.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Same pattern as the non-linear case. The cohesion cap comes from NonLinear and
                ' Vanapalli only.
                Case Is = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar
                    ' The Vilar chain follows the Vanapalli pattern. Saturated sources give Phi,
                    ' unsaturated sources give c and Phi, and only NonLinear and Vanapalli bring
                    ' the cap.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Only the angle moves from Phiv. UnsaturatedNonLinear_Vilar.c keeps its
                        ' earlier value.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' After an Undrained_Strength switch, MorhCoulomb.Phai is 0, so Vilar's
                        ' Phi becomes 0.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Cohesion and friction angle are both taken from Phib here.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        ' Phib brings no cap fields, so Vilar's cap flag and value are unchanged.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                        ' The cap flag and value are copied together from the non-linear model.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.blnApplyMaxTotalCohesion
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                        ' The Vanapalli cap also moves as a pair, matching the branch above.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.blnApplyMaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.blnApplyMaxTotalCohesion
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.MaxTotalCohesion =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.MaxTotalCohesion
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        ' Khalili supplies c and Phi only. Its cap fields are not read in this
                        ' case, unlike in the Vanapalli case.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        ' Bao gives c and Phi, with no cap.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Unlike the non-linear unsaturated models, Phib takes both c and Phi from
                ' saturated models as well as unsaturated ones.
                Case Is = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib
                    ' Phib is the only unsaturated target that takes c as well as Phi from the
                    ' saturated models. It is also the only one with assignments for
                    ' Anisotropic_Function as the old type.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' Example: cv = 9 and Phiv = 31 give UnsaturatedPhib c = 9 and Phi = 31.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' After an Undrained_Strength switch this gives Phib the undrained
                        ' cohesion and an angle of 0.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        ' Each unsaturated source passes c and Phi. None of them passes cap fields
                        ' into Phib.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                        ' The values come from the Anisotropic object, that is, whatever an
                        ' Anisotropic_Strength setup last stored for this material.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv
                        ' The Anisotropic object is read even though the old type was
                        ' Anisotropic_Function. If no Anisotropic_Strength setup ever stored
                        ' values for this material, Phib receives whatever that object holds.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                    End If

                ' Every listed old type resets the user-defined function to zero vertices, and
                ' those with cohesion and friction also carry c and Phi. Hoek_Brown_Gen and
                ' Unsaturated_User_Defined itself are not listed, so their vertices are kept.
                Case Is = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined
                    ' Sources without a c/phi pair, such as Bedrock or Hoek_Brown_Model, only
                    ' clear the vertex count. Sources with a pair clear the count and also copy c
                    ' and Phi.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                        ' The vertex reset and the c/Phi copy touch different fields, so their
                        ' order within a branch does not matter.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.cv
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Anisotropic.Phiv
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                        ' Bedrock gives no strength pair, so only the user-defined vertex count is
                        ' cleared.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                        ' Example: Bilinear c = 5 and Phi1 = 28 leave UnsaturatedUserDefined with
                        ' nVertex = 0, c = 5 and Phi = 28.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.Bilinear.Phi1
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.FrictionalUndrained.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                        ' Undrained_Strength only clears the count here. The undrained cohesion in
                        ' MorhCoulomb is not copied, unlike in the Phib and Mohr_Coulomb cases.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao.Phi

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                        ' Phib clears the count and copies its c and Phi, the same as the other
                        ' unsaturated sources.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.c =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.c
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.Phi =
                            aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedPhib.Phi
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                        ' Shear_Normal_Function clears the count, and its own vertex data is not
                        ' carried over.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        ' Anisotropic_Linear_4 ends the list, matching the other two reset lists.
                        aMaterial.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined.nVertex = 0
                    End If

                ' Only two old types change anything here. Mohr_Coulomb supplies a default ratio,
                ' and SHANSEP passes its two fields across. For every other old type the
                ' VerticalStressRatio fields stay as they were.
                Case Is = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                    ' The empty branches end the chain without effect. Old types not listed, such
                    ' as Hoek_Brown_Gen, reach End If with the same result.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                        ' Only a switch from Mohr_Coulomb sets a default. A ratio of 0 becomes
                        ' 0.4, and any nonzero ratio, such as 0.25, is kept.
                        If aMaterial.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio = 0 Then
                            ' The default is applied only when the ratio is exactly 0. A ratio
                            ' left at 0 by SHANSEP is not replaced, because the SHANSEP branch
                            ' below does not run this check.
                            aMaterial.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio = 0.4
                        End If
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.SHANSEP Then
                        ' SHANSEP and Vertical_Stress_Ratio use the same two fields, so both are
                        ' copied directly. The SHANSEP case does the reverse.
                        aMaterial.aSlopeSoil.MaterialStrength.VerticalStressRatio.sngMinStrength =
                            aMaterial.aSlopeSoil.MaterialStrength.shanSEP.sngMinStrength
                        ' Example: SHANSEP sngMinStrength = 5 and Ratio = 0.3 give the same 5 and
                        ' 0.3 here. A SHANSEP Ratio of 0 stays 0, because the 0.4 default belongs
                        ' only to the Mohr_Coulomb branch.
                        aMaterial.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio =
                            aMaterial.aSlopeSoil.MaterialStrength.shanSEP.Ratio
                    End If

                ' Only a switch from Vertical_Stress_Ratio carries values into SHANSEP.
                ' Mohr_Coulomb gets no default ratio here, unlike the Vertical_Stress_Ratio case.
                Case Is = MATERIAL_STRENGTH_INDEX.SHANSEP
                    ' The empty branches and unlisted old types leave the shanSEP object
                    ' unchanged.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bedrock Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Bilinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Frictional_Undrained Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Non_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Undrained_Strength Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined Then
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Function Then

                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                        ' Mirror of the Vertical_Stress_Ratio case: minimum strength and ratio
                        ' pass straight across. All other old types carry nothing.
                        aMaterial.aSlopeSoil.MaterialStrength.shanSEP.sngMinStrength =
                            aMaterial.aSlopeSoil.MaterialStrength.VerticalStressRatio.sngMinStrength
                        ' Vertical_Stress_Ratio to SHANSEP and back returns the same
                        ' sngMinStrength and Ratio, because the two cases copy the same pair in
                        ' opposite directions.
                        aMaterial.aSlopeSoil.MaterialStrength.shanSEP.Ratio =
                            aMaterial.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio
                    End If

                ' Only the three other Anisotropic_Linear types feed this model. Any other old
                ' type leaves ALM1 unchanged, because this chain has no ElseIf for them.
                Case Is = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1
                    ' Example of a round trip: ALM2 with A1 = 4 and A2 = 6 gives ALM1 A = 5, and
                    ' switching back to ALM2 sets A1 = A2 = 5. The original split between the two
                    ' halves is lost.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        ' A and B become the mean of the two-part values. For example, A1 = 4 and
                        ' A2 = 6 give A = 5.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.A =
                            (aMaterial.aSlopeSoil.MaterialStrength.ALM2.A1 +
                             aMaterial.aSlopeSoil.MaterialStrength.ALM2.A2) / 2
                        ' Example: B1 = 20 and B2 = 40 give B = 30.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.B =
                            (aMaterial.aSlopeSoil.MaterialStrength.ALM2.B1 +
                             aMaterial.aSlopeSoil.MaterialStrength.ALM2.B2) / 2
                        ' theta passes unchanged; it is not averaged.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.theta
                        ' Phai1, Phai2 and c2 are overwritten with fixed values 20, 35 and 100 on
                        ' every switch from ALM2, ALM3 or ALM4. Anything entered earlier for ALM1
                        ' in these fields is replaced.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.Phai1 = 20
                        ' This fixed value, like Phai1 and c2, replaces anything ALM1 held on each
                        ' switch in from ALM2, ALM3 or ALM4.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.Phai2 = 35
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.c2 = 100
                        ' The dip angle and dip direction pass unchanged, so the orientation of
                        ' the anisotropy survives the switch.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                        ' ALM3 is averaged the same way as ALM2. Example: A1 = 2 and A2 = 8 give A
                        ' = 5.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.A =
                            (aMaterial.aSlopeSoil.MaterialStrength.ALM3.A1 +
                             aMaterial.aSlopeSoil.MaterialStrength.ALM3.A2) / 2
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.B =
                            (aMaterial.aSlopeSoil.MaterialStrength.ALM3.B1 +
                             aMaterial.aSlopeSoil.MaterialStrength.ALM3.B2) / 2
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.theta
                        ' The same three constants are written as in the ALM2 branch.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.Phai1 = 20
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.Phai2 = 35
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.c2 = 100
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        ' ALM4 supplies no A or B here, so the fixed defaults A = 5 and B = 30 are
                        ' used and only the orientation is taken from ALM4.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.A = 5
                        ' These constants replace any A and B that ALM1 held. ALM1 to ALM4 and
                        ' back therefore does not restore the original A and B, because the ALM4
                        ' case keeps only the orientation.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.B = 30
                        ' theta and the dip values come from ALM4 in the same way as from the
                        ' other sources.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.Phai1 = 20
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.Phai2 = 35
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.c2 = 100
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipDirection
                    End If

                ' ALM2 takes values only from ALM1, ALM3 and ALM4. Other old types leave it
                ' unchanged.
                Case Is = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2
                    ' Each branch copies theta and the dip orientation. The A and B pairs are
                    ' copied only from ALM1 and ALM3.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 Then
                        ' A and B fill both halves of the two-part model. Going ALM1 to ALM2 and
                        ' back returns the same A, since (A + A) / 2 = A.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.A1 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.A
                        ' Example: ALM1 A = 7 gives A1 = A2 = 7.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.A2 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.A
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.B1 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.B
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.B2 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.B
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                        ' From ALM3 every field is copied one to one, so ALM2 and ALM3 exchange
                        ' A1, A2, B1, B2, theta, dipAngle and dipDirection without loss.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.A1 = aMaterial.aSlopeSoil.MaterialStrength.ALM3.A1
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.A2 = aMaterial.aSlopeSoil.MaterialStrength.ALM3.A2
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.B1 = aMaterial.aSlopeSoil.MaterialStrength.ALM3.B1
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.B2 = aMaterial.aSlopeSoil.MaterialStrength.ALM3.B2
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        ' Only theta and the dip orientation carry over from ALM4; A1, A2, B1 and
                        ' B2 keep whatever ALM2 held before.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.theta
                        ' Only the orientation comes from ALM4; A1, A2, B1 and B2 keep their
                        ' earlier ALM2 values.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipDirection
                    End If

                ' ALM3 mirrors ALM2: it takes the same fields from the same three sources.
                Case Is = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 Then
                        ' Same mapping as ALM2: the single A and B fill both halves, so converting
                        ' back to ALM1 by averaging returns the original values.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.A1 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.A
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.A2 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.A
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.B1 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.B
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.B2 = aMaterial.aSlopeSoil.MaterialStrength.ALM1.B
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        ' The fields are copied one to one from ALM2, the reverse of the ALM3
                        ' branch in the ALM2 case.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.A1 = aMaterial.aSlopeSoil.MaterialStrength.ALM2.A1
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.A2 = aMaterial.aSlopeSoil.MaterialStrength.ALM2.A2
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.B1 = aMaterial.aSlopeSoil.MaterialStrength.ALM2.B1
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.B2 = aMaterial.aSlopeSoil.MaterialStrength.ALM2.B2
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4 Then
                        ' Only theta and the dip orientation carry over from ALM4; the A and B
                        ' pairs keep their previous ALM3 values.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.theta =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipDirection
                    End If

                ' ALM4 takes only orientation, so its other parameters keep their values across
                ' any switch between the anisotropic linear models.
                Case Is = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4
                    ' ALM4 takes only theta, dipAngle and dipDirection from any other anisotropic
                    ' linear model; its remaining parameters are untouched.
                    If theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1 Then
                        ' Example: ALM1 theta = 45 gives ALM4 theta = 45, and the dip angle and
                        ' direction follow on the next lines.
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.theta = aMaterial.aSlopeSoil.MaterialStrength.ALM1.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM1.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2 Then
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.theta = aMaterial.aSlopeSoil.MaterialStrength.ALM2.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM2.dipDirection
                    ElseIf theOldMaterialType = MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3 Then
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.theta = aMaterial.aSlopeSoil.MaterialStrength.ALM3.theta
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipAngle =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipAngle
                        aMaterial.aSlopeSoil.MaterialStrength.ALM4.dipDirection =
                            aMaterial.aSlopeSoil.MaterialStrength.ALM3.dipDirection
                    End If
                ' Switching to Non_Strength carries and resets nothing.
                Case Is = MATERIAL_STRENGTH_INDEX.Non_Strength

            End Select

            ' Translate receives the whole assembled text, header and parameter names joined
            ' together, not each piece separately.
            If propertiesList.Count > 0 Then
                ' The header goes first, and each listed name is appended on its own line. With
                ' two entries, c and Phi, the text is the header, then " - c", then " - Phi".
                Dim msg = "The following parameters require entry before the new material type will be valid:"

                ' Count is greater than zero inside this block, so the loop runs at least once. It
                ' appends the entries in list order, from index 0 to Count minus 1.
                For iProperty = 0 To propertiesList.Count - 1
                    ' Each entry goes through CStr, so any object type placed in the list is shown
                    ' by its string form, one per line after " - ".
                    msg += System.Environment.NewLine & " - " & CStr(propertiesList(iProperty))
                Next
                ' By the time this appears, all copies above have already been applied. OK is the
                ' only button, so the dialog informs the user and cannot cancel the switch.
                MessageBox.Show(GlobalSettings.Language.Translate(msg), GlobalSettings.Language.Translate("ChangeMaterialType"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        End Sub


#End Region

    End Class

End Namespace
