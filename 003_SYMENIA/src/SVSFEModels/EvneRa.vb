' Holds serializable data types and fixed reference tables for a slope model. ResolveVar pairs an
' application identifier from GlobalSettings with a string. SoilTexture builds lists of soil
' classification names and of material entries that each carry an mv value. SVDataSource3DTo2D
' carries the 2D data obtained by cutting a 3D model. XML serialization attributes decide which
' parts of SVDataSource3DTo2D survive an XmlSerializer round trip; ignored members are not
' written, so after reading they keep their field defaults.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAArtWork
Imports SYMENIA.View

Namespace SVSFEModels
''' <summary>
''' Serializable allows binary serialization of both private fields, while XmlSerializer writes the
''' two public properties and uses their names, ApplicationID and clc, as element names.
''' </summary>
<Serializable()>
Public Class ResolveVar
    Public Property ApplicationID() As GlobalSettings.SYMENIA_SOFTWARE
        Get
            Return _appID
        End Get
        Set(value As GlobalSettings.SYMENIA_SOFTWARE)
            _appID = value
        End Set
    End Property
    Public Property clc() As String
        Get
            Return _resolveVar
        End Get
        Set(value As String)
            _resolveVar = value
        End Set
    End Property
    Dim _appID As GlobalSettings.SYMENIA_SOFTWARE
    Dim _resolveVar As String
    ''' <summary>
    ''' XmlSerializer needs this empty constructor: it creates the object through it and then fills
    ''' the values through the property setters.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Both arguments are stored unchanged with no checks, so a Nothing string is accepted and
    ''' later returned by clc.
    ''' </summary>
    Public Sub New(appId As GlobalSettings.SYMENIA_SOFTWARE, var As String)
        _appID = appId
        _resolveVar = var
    End Sub
End Class

''' <summary>
''' Each function here builds a new list on every call, so a caller may sort or edit the result
''' without affecting later callers.
''' </summary>
Public Class SoilTexture

    Public Shared Function USDA_Texture() As ArrayList
        ' The first entry is blank, so when this list is bound by index, the twelve named textures
        ' occupy positions 1 to 12.
        Return New ArrayList From {"", "Sand", "Loamy sand", "Sandy loam", "Loam", "Silt loam",
               "Silt", "Sandy clay loam", "Clay loam", "Silty clay loam", "Sandy clay",
               "Silty clay", "Clay"}
    End Function
    Public Shared Function USCS_Texture() As ArrayList
        ' Like USDA_Texture, this list starts with a blank entry, so the first named class sits at
        ' index 1.
        Return New ArrayList From {"", "Well-graded gravel", "Well-graded gravel with sand", "Poorly graded gravel",
               "Poorly graded gravel with sand", "Well-graded gravel with silt", "Well-graded gravel with silt and sand",
               "Well-graded gravel with clay", "Well-graded gravel with clay and sand", "Poorly graded gravel with silt",
               "Poorly graded gravel with silt and sand", "Poorly graded gravel with clay", "Poorly graded gravel with clay and sand",
               "Silty gravel", "Silty gravel with sand", "Clayey gravel", "Clayey gravel with sand", "Silty, clayey gravel", "Silty, clayey gavel with sand",
               "Well-graded sand", "Well-graded sand with gravel", "Poorly graded sand", "Poorly graded sand with gravel",
               "Well-graded sand with silt", "Well-graded sand with silt and gravel", "Well-graded sand with clay", "Well-graded sand with clay and gravel",
               "Poorly graded sand with silt", "Poorly graded sand with silt and gravel", "Poorly graded sand with clay",
               "Poorly graded sand with clay and gravel", "Silty sand", "Silty sand with gravel", "Clayey sand", "Clayey sand with gravel",
               "Silty, clayey sand", "Silty, clayey sand with gravel", "Organic clay", "Organic clay with sand", "Organic clay with gravel", "Sandy organic clay",
               "Sandy organic clay with gravel", "Gravelly organic clay", "Gravelly organic clay with sand", "Organic silt", "Organic silt with sand",
               "Organic silt with gravel", "Sandy organic silt", "Sandy organic silt with gravel", "Gravelly organic silt", "Gravelly organic silt with sand",
               "Organic clay", "Organic clay with sand", "Organic clay with gravel", "Sandy organic clay", "Sandy organic clay with gravel",
               "Gravelly organic clay", "Gravelly organic clay with sand", "Organic silt", "Organic silt with sand", "Organic silt with gravel",
               "Sandy organic silt", "Sandy organic silt with gravel", "Gravelly organic silt", "Gravelly organic silt with sand",
               "Loam clay", "Loam clay with sand", "Loam clay with gravel", "Sandy loam clay", "Sandy loam clay with gravel", "Gravelly loam clay", "Gravelly loam clay with sand", "Silty clay", "Silty clay with sand", "Silty clay with gravel", "Sandy silty clay", "Sandy silty clay with gravel",
               "Gravelly silty clay", "Gravelly silty clay with sand", "Silt", "Silt with sand", "Silt with gravel", "Sandy silt", "Sandy silt with gravel", "Gravelly silt", "Gravelly silt with sand",
               "Fat clay", "Fat clay with sand", "Fat clay with gravel", "Sandy fat clay", "Sandy fat clay with gravel", "Gravelly fat clay", "Gravelly fat clay with sand",
               "Elastic silt", "Elastic silt with sand", "Elastic silt with gravel", "Sandy elastic silt", "Sandy elastic silt with gravel", "Gravelly elastic silt", "Gravelly elastic silt with sand"}

    End Function

    ''' <summary>
    ''' Dim inside a Structure makes the fields Public, so callers can read material and mv directly
    ''' after they cast an ArrayList element to SEEP_MV_REF.
    ''' </summary>
    Public Structure SEEP_MV_REF
        Dim material As String
        ''' <summary>
        ''' Decimal holds small literals such as 0.0000091 exactly rather than as binary fractions.
        ''' </summary>
        Dim mv As Decimal
    End Structure

    Public Shared Function GetMv() As ArrayList
        Dim lst As New ArrayList
        ' One variable is reused for all twelve entries. Because SEEP_MV_REF is a value type, each
        ' Add boxes a copy, so reassigning tmp afterwards does not change entries already in the
        ' list.
        Dim tmp As New SEEP_MV_REF
        tmp.material = "San Francisco Bay Mud"
        tmp.mv = 0.0043D
        lst.Add(tmp)
        tmp.material = "Loose Organic Soil"
        tmp.mv = 0.0026D
        lst.Add(tmp)
        tmp.material = "Normally Consolidated Silty Sand"
        tmp.mv = 0.0027D
        lst.Add(tmp)
        tmp.material = "Silt"
        tmp.mv = 0.0024D
        lst.Add(tmp)
        tmp.material = "Normally Consolidated Soft Clay"
        tmp.mv = 0.00013D
        lst.Add(tmp)
        tmp.material = "Normally Consolidated Silty Clay"
        tmp.mv = 0.00094D
        lst.Add(tmp)
        tmp.material = "Normally Consolidated Firm Clay"
        tmp.mv = 0.000073D
        lst.Add(tmp)
        tmp.material = "Remoulded Glacial Clay"
        tmp.mv = 0.000063D
        lst.Add(tmp)
        tmp.material = "Swelling Clay"
        tmp.mv = 0.000053D
        lst.Add(tmp)
        tmp.material = "Remoulded Marine Clay"
        tmp.mv = 0.000042D
        lst.Add(tmp)
        tmp.material = "Overconsolidated Clay Till"
        tmp.mv = 0.000013D
        lst.Add(tmp)
        tmp.material = "Normally Consolidated Sand"
        tmp.mv = 0.0000091D
        lst.Add(tmp)

        ' The list holds twelve entries in the fixed order written above, each a boxed SEEP_MV_REF
        ' that must be cast back before its fields are read.
        Return lst
    End Function
End Class

' <summary>
' SVDataSource3DTo2D is the class to store data for the EvneRa input slopes based on the 3D model.
' </summary>
<Serializable()>
<XmlRoot("3DTo2DCutting")>
Public Class SVDataSource3DTo2D
    ' <summary>
    ' "RegionInfoList_3Dto2D" used to store the 2D regions' information from 3D model;
    ' </summary>
    <XmlArray("Regions3Dto2D")>
    <XmlArrayItem("Region", GetType(OneRegion))>
    Public RegionInfoList_3Dto2D As ArrayList

    ' <summary>
    ' "FluxSectionList_3Dto2D" used to store the 2D cross -sections information from 3D model;
    ' </summary>
    <XmlIgnore>
    Public FluxSectionList_3Dto2D As ArrayList
    ''' <summary>
    ''' XmlIgnore affects only XmlSerializer. Because the class is Serializable, binary
    ''' serialization still includes this field and the other ignored fields.
    ''' </summary>
    <XmlIgnore>
    Public TunnelList_3Dto2D As ArrayList

    ' <summary>
    ' "ArtWorkSource_3Dto2D" used to store the 2D geometry from 3D model;
    ' </summary>
    <XmlIgnore>
    Public ArtWorkSource_3Dto2D As SYMENIAArtWorkSource


    ''' <summary>
    ''' XML skips this reference, like the geometry source above, so after reading from XML it is
    ''' Nothing.
    ''' </summary>
    <XmlIgnore>
    Public LanroRenTemplate_3Dto2D As LanroRenTemplate
    ' <summary>
    ' "ViewSectionValue" store the cut (in world coordinate) of how the view which created by cross-section to cut the 3D model.
    ' </summary>
    Public ViewSectionValue As Double = Double.MinValue
    ''' <summary>
    ''' This field is not written to XML, so after deserialization it is 0.
    ''' </summary>
    <XmlIgnore>
    Public cutDirection As Integer

    '' store the clutting plane with a*y + b*z +x0 = 0 in EvneRa.
    <XmlIgnore>
    Public a As Double

    <XmlIgnore>
    Public b As Double

    ''' <summary>
    ''' The plane coefficients a, b and x0 are all excluded from XML, so a plane is not restored on
    ''' load, and all three read as 0.
    ''' </summary>
    <XmlIgnore>
    Public x0 As Double

    ''' <summary>
    ''' The wedges cutting from 3D model in 2D EvneRa. It stores in the coordinates system of EvneRa
    ''' </summary>
    Public WedgesCutting_LineSegment_Fixed As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D()

    ''' <summary>
    ''' The value -1 lies outside any array index, so it marks that no wedge in the cutting arrays
    ''' is selected. Unlike the ignored fields, it is written to XML, so a selection persists across
    ''' saving and loading.
    ''' </summary>
    Public selectedWedgeIndex As Integer = -1

    ''' <summary>
    ''' The wedges cutting from 3D model but moving. It stores in the coordinates system of EvneRa
    ''' </summary>
    Public WedgesCutting_LineSegment_Moving As SVSFEModels.EvneRa.Common.Slope_DEF.LINE_2D()

    ''' <summary>
    ''' The initializer runs on construction, including during XML deserialization, so this list
    ''' starts empty rather than Nothing, unlike the ArrayList fields above.
    ''' </summary>
    <XmlIgnore>
    Public EdgeList As New List(Of GeneralDEF.Edge)()
    <XmlIgnore>
    Public GroundSurfaceEdgeList As New List(Of Integer)()

    ''' <summary>
    ''' This field is not saved to XML, so after loading it holds 0, and so does maxX below.
    ''' </summary>
    <XmlIgnore>
    Public minX As Double
    <XmlIgnore>
    Public maxX As Double
End Class
End Namespace
