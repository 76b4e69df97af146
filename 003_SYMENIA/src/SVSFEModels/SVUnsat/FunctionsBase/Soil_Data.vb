' Holds a soil's measured laboratory data as lists of numbers, grouped by test: hydraulic,
' chemical, thermal, air, compression, rebound, shrinkage, freezing, adsorption, shear and
' diffusion. Related values are kept in separate lists, for example suctions in one list and water
' contents in another. XmlArray and XmlArrayItem attributes give each list fixed element names in
' the XML. The Has functions report whether a data group is present by looking at one list only.
' Accept passes the object to a visitor. OneSoil.SaveOneMaterialToSVDatabase writes parts of this
' data when a soil's SoilData is set.
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports DotNetApi
Imports NLog
Imports SYMENIA.SVFEFramework.framework
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.SVUnsat

Namespace SVSFEModels.SVUnsat.FunctionsBase

''' <summary>
''' XML output is controlled by the attributes on the fields. Serializable applies only to .NET
''' runtime serialization.
''' </summary>
<Serializable()>
Public Class Soil_Data
    Implements Materials.AcceptsVisitors

    ''' <summary>
    ''' XmlSerializer reads and writes these attribute strings, not the field names. Renaming a
    ''' field keeps the XML format the same, but changing a string, including spellings such as
    ''' Satruation or Unforzen, stops existing files from loading into that field.
    ''' </summary>
    <XmlArray("Seep_Hyde_User_Suctions")>
    <XmlArrayItem("Seep_Hyde_User_Suction", GetType(Double))>
    Public HydeUserSuction As List(Of Double)
    <XmlArray("Seep_Hyde_User_Conductivitys")>
    <XmlArrayItem("Seep_Hyde_User_Conductivity", GetType(Double))>
    Public HydeUserConductivity As List(Of Double)
    <XmlArray("Seep_Voled_User_Suctions")>
    <XmlArrayItem("Seep_Voled_User_Suction", GetType(Double))>
    Public VoledUserSuction As List(Of Double)
    <XmlArray("Seep_Voled_Water_Contents")>
    <XmlArrayItem("Seep_Voled_Water_Content", GetType(Double))>
    Public VoledWater_Content As List(Of Double)

    <XmlArray("Seep_Grav_Water_Contents")>
    <XmlArrayItem("Seep_Grav_Water_Content", GetType(Double))>
    Public GravWater_Content As List(Of Double)

    <XmlArray("Seep_Satruation_Contents")>
    <XmlArrayItem("Seep_Satruation_Content", GetType(Double))>
    Public VoledUserSaturation As List(Of Double)    ' this represent teh saturation of the water content

    <XmlArray("Chem_Adsorption_SorbConcs")>
    <XmlArrayItem("Chem_Adsorption_SorbConc", GetType(Double))>
    Public SorbConc As List(Of Double)
    <XmlArray("Chem_Adsorption_SorbAdsorptions")>
    <XmlArrayItem("Chem_Adsorption_SorbAdsorption", GetType(Double))>
    Public SorbAdsorption As List(Of Double)

    ''' <summary>
    ''' Unlike most lists here, these item names lack the prefix that their array names carry.
    ''' </summary>
    <XmlArray("Chem_Diffusion_DiffDiffusions")>
    <XmlArrayItem("DiffDiffusion", GetType(Double))>
    Public DiffDiffusion As List(Of Double)
    <XmlArray("Chem_Diffusion_DiffVWCs")>
    <XmlArrayItem("DiffVWC", GetType(Double))>
    Public DiffVWC As List(Of Double)

    ''' <summary>
    ''' These ArrayList fields are private, and XmlSerializer handles only public members, so they
    ''' are left out of the XML.
    ''' </summary>
    Private _CondUserTemp As ArrayList
    Private _CondUserConductivity As ArrayList

    <XmlArray("Heat_USAT_User_Temps")>
    <XmlArrayItem("Heat_USAT_User_Temp", GetType(Double))>
    Public USATUserTemp As List(Of Double)
    <XmlArray("Heat_USAT_Water_Contents")>
    <XmlArrayItem("Heat_USAT_Water_Content", GetType(Double))>
    Public USATWater_Content As List(Of Double)

    <XmlArray("Heat_HC_User_Temps")>
    <XmlArrayItem("Heat_HC_User_Temp", GetType(Double))>
    Public HCte As List(Of Double)
    ''' <summary>
    ''' The array and its items share the name Heat_HC_VHC.
    ''' </summary>
    <XmlArray("Heat_HC_VHC")>
    <XmlArrayItem("Heat_HC_VHC", GetType(Double))>
    Public HCvhc As List(Of Double)

    <XmlArray("Air_User_Variable_Values")>
    <XmlArrayItem("Air_User_Variable_Value", GetType(Double))>
    Public AirUserVar As List(Of Double)
    <XmlArray("Air_User_Kas")>
    <XmlArrayItem("Air_User_Ka", GetType(Double))>
    Public AirUserKa As List(Of Double)

    <XmlArray("Current_Net_Normal_Stresses")>
    <XmlArrayItem("Current_Net_Normal_Stress", GetType(Double))>
    Public ComtNet_Normal_Stress As List(Of Double)
    <XmlArray("Current_Void_Ratios_normal")>
    <XmlArrayItem("Current_Void_Ratio_normal", GetType(Double))>
    Public ComtVoid_Ratio As List(Of Double)

    <XmlArray("Rebound_Net_Normal_Stresses")>
    <XmlArrayItem("Rebound_Net_Normal_Stress", GetType(Double))>
    Public RebtNet_Normal_Stress As List(Of Double)

    <XmlArray("Rebound_Void_Ratios_normal")>
    <XmlArrayItem("Rebound_Void_Ratio_normal", GetType(Double))>
    Public RebtVoid_Ratio As List(Of Double)

    <XmlArray("Shrinkage_GWCs")>
    <XmlArrayItem("Shrinkage_GWC", GetType(Double))>
    Public shreGWC As List(Of Double)

    <XmlArray("Shrinkage_Void_Ratios")>
    <XmlArrayItem("Shrinkage_Void_Ratio", GetType(Double))>
    Public shreVoid_Ratio As List(Of Double)

    <XmlArray("Thermal_Suctions")>
    <XmlArrayItem("Thermal_Suction", GetType(Double))>
    Public theeSuction As List(Of Double)
    <XmlArray("Thermal__Conductivitys")>
    <XmlArrayItem("Thermal__Conductivity", GetType(Double))>
    Public theeThermal_Conductivity As List(Of Double)

    <XmlArray("Bulk_Densities")>
    <XmlArrayItem("Bulk_Density", GetType(Double))>
    Public bulkDensity As List(Of Double)
    <XmlArray("Thaw_Strains")>
    <XmlArrayItem("Thaw_Strain", GetType(Double))>
    Public thawStrain As List(Of Double)
    <XmlArray("Unforzen_Cooling_Temperatures")>
    <XmlArrayItem("Unforzen_Cooling_Temperature", GetType(Double))>
    Public frocTemperature As List(Of Double)
    <XmlArray("Unforzen_Cooling_VWCs")>
    <XmlArrayItem("Unforzen_Cooling_VWC", GetType(Double))>
    Public frocUnfrozen_VWC As List(Of Double)

    <XmlArray("Unforzen_Warming_Temperatures")>
    <XmlArrayItem("Unforzen_Warming_Temperature", GetType(Double))>
    Public frowTemperature As List(Of Double)
    <XmlArray("Unforzen_Warming_VWCs")>
    <XmlArrayItem("Unforzen_Warming_VWC", GetType(Double))>
    Public frowUnfrozen_VWC As List(Of Double)

    <XmlArray("Adsorption_Concentrations")>
    <XmlArrayItem("Adsorption_Concentration", GetType(Double))>
    Public adsConcentration As List(Of Double)

    <XmlArray("Adsorption_Suctions")>
    <XmlArrayItem("Adsorption_Suction", GetType(Double))>
    Public adsSuction As List(Of Double)

    <XmlArray("Adsorption_Solute_Sorbeds")>
    <XmlArrayItem("Adsorption_Solute_Sorbed", GetType(Double))>
    Public adsSoluteSorbed As List(Of Double)


    ''' <summary>
    ''' These lists have no XmlArray attributes, so XmlSerializer uses its default names: the array
    ''' element is named after the field and each item after its element type.
    ''' </summary>
    Public directShearData As List(Of EvneRa.Common.DirectShear_Experimental)
    Public shearTriaxialData As List(Of EvneRa.Common.ShearTriaxial_Experimental)

    <XmlArray("Diffusion_Suctions")>
    <XmlArrayItem("Diffusion_Suction", GetType(Double))>
    Public difeSuction As List(Of Double)
    <XmlArray("Diffusion_Des")>
    <XmlArrayItem("Diffusion_De", GetType(Double))>
    Public difeDe As List(Of Double)

#Region "Post Fit Flags"
    ''' <summary>
    ''' Presence is judged by the suction list alone. A record with suctions but no water contents
    ''' still counts as SWCC data, and a null or empty list returns False.
    ''' </summary>
    Function HasSWCCData() As Boolean
        If (VoledUserSuction IsNot Nothing AndAlso VoledUserSuction.Count > 0) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Only HydeUserSuction is checked, not HydeUserConductivity.
    ''' </summary>
    Function HasHCData() As Boolean
        If (HydeUserSuction IsNot Nothing AndAlso HydeUserSuction.Count > 0) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Only the loading stress list is checked, so a soil with only rebound data returns False.
    ''' </summary>
    Function HasCompressionData() As Boolean
        If (ComtNet_Normal_Stress IsNot Nothing AndAlso ComtNet_Normal_Stress.Count > 0) Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Ignores this object's lists and checks the given soil's SVSolid thaw-compression stress data
    ''' instead. It returns False when SoilSettings_SVSolid is Nothing or the stress data is Nothing
    ''' or empty.
    ''' </summary>
    Function HasThawStrainCompressionData(aSoil As Materials.OneSoil) As Boolean
        If (aSoil.SoilSettings_SVSolid IsNot Nothing AndAlso aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityStressData IsNot Nothing AndAlso aSoil.SoilSettings_SVSolid.ThawCompressProp.CompressibilityStressData.Count > 0) Then
            Return True
        End If
        Return False
    End Function
#End Region

    ''' <summary>
    ''' accpet visitors pattern
    ''' </summary>
    ''' <param name="visitor"></param>
    Public Sub Accept(visitor As Materials.Visitor) Implements Materials.AcceptsVisitors.Accept
        ' Double dispatch: calling Visit with Me selects the visitor's overload for Soil_Data, so
        ' each visitor supplies its own handling of lab data.
        visitor.Visit(Me)
    End Sub

End Class
End Namespace
