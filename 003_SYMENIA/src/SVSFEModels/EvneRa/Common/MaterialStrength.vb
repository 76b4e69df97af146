' Holds one field per shear-strength model that a soil material can use, and InitializeMaterial
' fills the field chosen by the soil's MaterialStrengthIndex. Callers set that index first and
' then call InitializeMaterial. It replaces the matching field with a fresh model built with
' argument 0, plus the unit type for the unit-dependent models, and leaves every other field as it
' was. ShearStrength and IsOutOfAlmRange are skipped by XML serialization, while the model fields
' and AlmRange are written out.
Imports SYMENIA.SVSFEModels
Namespace SVSFEModels.EvneRa.Common
<Serializable()>
Partial Public Class MaterialStrength

    ''' <summary>
    ''' XmlIgnore keeps this out of the XML form, so an object loaded from XML holds the new
    ''' Shear_Strength created by this initializer rather than saved values.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public ShearStrength As Shear_Strength = New Shear_Strength
    ''' <summary>
    ''' This and the other model fields below start as Nothing and are assigned only when their
    ''' index is initialized, so reading a field that does not match the soil's index can give
    ''' Nothing.
    ''' </summary>
    Public Anisotropic As Anisotropic_Strength
    Public AnisotropicFunction As Anisotropic_Function
    Public Bilinear As Bilinear_Strength
    Public DepthDependent As Depth_Dependent_UndrainedStrength
    Public FrictionalUndrained As Frictional_Undrained
    Public HoekBrown As Hoek_Brown
    Public HoekBrown_Gen As Hoek_Brown_Gen
    Public BartonBandis As Barton_Bandis
    ''' <summary>
    ''' The misspelled name is the serialized member name; it serves both the Mohr_Coulomb and
    ''' Undrained_Strength indices.
    ''' </summary>
    Public MorhCoulomb As Mohr_Coulomb_Strength
    Public PowerCurve_1 As Power_Curve1
    Public PowerCurve_2 As Power_Curve2
    Public CurvedMohrCoulomb As Curved_Mohr_Coulomb
    Public ShearNormalFunction As Shear_Normal_Function
    Public UnsaturatedPhib As Unsaturated_Strength_Phib
    Public UnsaturatedNonLinear As Unsaturated_Strength_NonLinear
    Public UnsaturatedNonLinear_Vanapalli As Unsaturated_Strength_Vanapalli
    Public UnsaturatedNonLinear_Vilar As Unsaturated_Strength_Vilar
    Public UnsaturatedNonLinear_Khalili As Unsaturated_Strength_Khalili
    Public UnsaturatedNonLinear_Bao As Unsaturated_Strength_Bao

    Public UnsaturatedUserDefined As Unsaturated_User_Defined
    Public VerticalStressRatio As Vertical_Stress_Ratio
    Public shanSEP As SHAN_SEP

    Public ALM1 As Anisotropic_Linear_Model1
    Public ALM2 As Anisotropic_Linear_Model2
    Public ALM3 As Anisotropic_Linear_Model3
    Public ALM4 As Anisotropic_Linear_Model4
    ''' <summary>
    ''' Defaults to 45 and, unlike the flag below, is saved to and restored from XML.
    ''' </summary>
    Public AlmRange As Single = 45
    ''' <summary>
    ''' Not written to XML, so it reads False again after an XML load until code sets it.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()> Public IsOutOfAlmRange As Boolean = False

    ''' <summary>
    ''' Writes through aSoil.aSlopeSoil.MaterialStrength, so that object must already exist. Calling
    ''' this again for the same index discards the earlier model in that field, and switching the
    ''' index never clears the previously used field.
    ''' </summary>
    Public Shared Sub InitializeMaterial(ByRef aSoil As Materials.OneSoil, ByVal unitType As GeneralDEF.UNIT_TYPE)
        Select Case aSoil.MaterialStrengthIndex
            Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Function
                aSoil.aSlopeSoil.MaterialStrength.AnisotropicFunction = New Anisotropic_Function(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                aSoil.aSlopeSoil.MaterialStrength.Anisotropic = New Anisotropic_Strength(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Bilinear
                aSoil.aSlopeSoil.MaterialStrength.Bilinear = New Bilinear_Strength(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                aSoil.aSlopeSoil.MaterialStrength.DepthDependent = New Depth_Dependent_UndrainedStrength(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                aSoil.aSlopeSoil.MaterialStrength.FrictionalUndrained = New Frictional_Undrained(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                aSoil.aSlopeSoil.MaterialStrength.HoekBrown = New Hoek_Brown(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb = New Mohr_Coulomb_Strength(0)
            ' Built with no argument, unlike most models here that take 0.
            Case Constant.MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                aSoil.aSlopeSoil.MaterialStrength.ShearNormalFunction = New Shear_Normal_Function
            ' Undrained strength has no field of its own and reuses the Mohr-Coulomb slot, so it
            ' overwrites any Mohr_Coulomb model already stored there.
            Case Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength
                aSoil.aSlopeSoil.MaterialStrength.MorhCoulomb = New Mohr_Coulomb_Strength(0)
            ' The unsaturated models, and later Barton_Bandis and Curved_Mohr_Coulomb, also
            ' receive unitType, because their defaults depend on the unit system.
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_NonLinear
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear = New Unsaturated_Strength_NonLinear(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vanapalli
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vanapalli = New Unsaturated_Strength_Vanapalli(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Vilar = New Unsaturated_Strength_Vilar(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Khalili = New Unsaturated_Strength_Khalili(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedNonLinear_Bao = New Unsaturated_Strength_Bao(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedPhib = New Unsaturated_Strength_Phib(0, unitType)
            ' Like Shear_Normal_Function, this is built with no argument and no unit type.
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined
                aSoil.aSlopeSoil.MaterialStrength.UnsaturatedUserDefined = New Unsaturated_User_Defined
            Case Constant.MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                aSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio = New Vertical_Stress_Ratio(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.SHANSEP
                aSoil.aSlopeSoil.MaterialStrength.shanSEP = New SHAN_SEP(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_1
                aSoil.aSlopeSoil.MaterialStrength.PowerCurve_1 = New Power_Curve1(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2
                aSoil.aSlopeSoil.MaterialStrength.PowerCurve_2 = New Power_Curve2(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                aSoil.aSlopeSoil.MaterialStrength.HoekBrown_Gen = New Hoek_Brown_Gen(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Barton_Bandis
                aSoil.aSlopeSoil.MaterialStrength.BartonBandis = New Barton_Bandis(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Curved_Mohr_Coulomb
                aSoil.aSlopeSoil.MaterialStrength.CurvedMohrCoulomb = New Curved_Mohr_Coulomb(0, unitType)
            Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_1
                aSoil.aSlopeSoil.MaterialStrength.ALM1 = New Anisotropic_Linear_Model1(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_2
                aSoil.aSlopeSoil.MaterialStrength.ALM2 = New Anisotropic_Linear_Model2(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_3
                aSoil.aSlopeSoil.MaterialStrength.ALM3 = New Anisotropic_Linear_Model3(0)
            Case Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Linear_4
                aSoil.aSlopeSoil.MaterialStrength.ALM4 = New Anisotropic_Linear_Model4(0)
            ' Non_Strength and Bedrock fall into empty cases, so no model is created and no
            ' message is shown for them.
            Case Constant.MATERIAL_STRENGTH_INDEX.Non_Strength
            Case Constant.MATERIAL_STRENGTH_INDEX.Bedrock
            Case Else
                ' Any unlisted index shows a modal error box and then returns normally, with no
                ' exception thrown and no field assigned.
                MessageBox.Show("Unknown material strength type!", "Initializing a material", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Select
    End Sub

End Class
End Namespace
