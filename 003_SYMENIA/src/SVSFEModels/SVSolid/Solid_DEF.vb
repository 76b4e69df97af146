' Defines the rock-support bolt types, along with integer-indexed lookups for their titles,
' categories and availability. BOLT_PROP holds one support's properties, and its defaults depend
' on the unit system. Solid_DEF.GetBoltProperty and Solid_Utilities.GetSolidBoltProperty both find
' a BOLT_PROP by ID and fall back to a new default instance when no match exists. SVStress is a
' plain container for six stress components and a void ratio.
Imports System
Imports System.Xml.Serialization
Imports System.Collections.Generic
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.SVSolid
<SerializableAttribute()> _
Public Class Solid_DEF

	<Serializable()> _
	Public Enum Bolt_Type
		End_Anchored = 0
		Fully_Bonded = 1
		Plain_Strand_Cable = 2
		Swellex_Split_Sets = 3
		Tieback = 4
	End Enum


  ''' <summary>
  ''' Scans the list in order and returns the first entry with a matching ID, so duplicate IDs
  ''' resolve to the earliest. A Nothing list or a missing ID returns a new BOLT_PROP with UnitType
  ''' defaults, which is not added to the list.
  ''' </summary>
  Public Shared Function GetBoltProperty(UnitType As GeneralDEF.UNIT_TYPE, boltPropertyList As List(Of BOLT_PROP), propertyID As Integer) As BOLT_PROP
    If boltPropertyList IsNot Nothing Then
      
      For i As Integer = 0 To boltPropertyList.Count - 1 Step 1
        With boltPropertyList.Item(i)
          If .ID = propertyID Then
            Return boltPropertyList.Item(i)
          End If
        End With
      Next

    End If

    'Cannot find any matching bolt property, so returns a default bolt property.
    Dim newbProperty As New BOLT_PROP(UnitType)
    Return newbProperty
  End Function

  ''' <summary>
  ''' ''' 0: end_anchored
  ''' ''' 1: Fully Bonded
  ''' ''' 2: Plain Strand Cable
  ''' ''' 3: Split Set/Swellex
  ''' ''' 4: Tieback
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared ReadOnly Property GetSupportPropertyTitle(ByVal supportPropertyIndex As Integer) As String
    Get
      ' Compares the integer index against the enum values. The Swellex title here has no spaces
      ' around the slash, unlike boltTypeName.
      Select Case supportPropertyIndex
        Case Bolt_Type.End_Anchored
          Return "End Anchored"
        Case Bolt_Type.Fully_Bonded
          Return "Fully Bonded"
        Case Bolt_Type.Plain_Strand_Cable
          Return "Plain Strand Cable"
        Case Bolt_Type.Swellex_Split_Sets
          Return "Split Set/Swellex"
        Case Bolt_Type.Tieback
          Return "Tieback"
        Case Else
          Return ""
      End Select

    End Get
  End Property

  ''' <summary>
  ''' 0: end_anchored
  ''' 1: Fully Bonded
  ''' 2: Plain Strand Cable
  ''' 3: Split Set/Swellex
  ''' 4: Tieback
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared ReadOnly Property GetSupportPropertyCategory(ByVal supportPropertyIndex As Integer) As String
    Get
      ' Fully_Bonded and Tieback map to "Anchors", the other three types map to "Bolts", and any
      ' other index gives "".
      Select Case supportPropertyIndex
        Case Bolt_Type.End_Anchored
          Return "Bolts"
        Case Bolt_Type.Fully_Bonded
          Return "Anchors"
        Case Bolt_Type.Plain_Strand_Cable
          Return "Bolts"
        Case Bolt_Type.Swellex_Split_Sets
          Return "Bolts"
        Case Bolt_Type.Tieback
          Return "Anchors"
        Case Else
          Return ""
      End Select
    End Get
  End Property


  ''' <summary>
  ''' Only Swellex_Split_Sets returns True. Every other index, including out-of-range ones, returns
  ''' False.
  ''' </summary>
  Public Shared Function GetSupportTypeAvailable(supportPropertyIndex As Integer) As Boolean
    Select Case supportPropertyIndex
      Case Bolt_Type.End_Anchored
        Return False
      Case Bolt_Type.Fully_Bonded
        Return False
      Case Bolt_Type.Plain_Strand_Cable
        Return False
      Case Bolt_Type.Swellex_Split_Sets
        Return True
      Case Bolt_Type.Tieback
        Return False
      Case Else
        Return False
    End Select
  End Function


  <Serializable()>
  Public Class BOLT_PROP
    Public ID As Integer
    Public boltType As Bolt_Type
    Public strName As String
    ''' <summary>
    ''' Both constructors call SetDefaults, which replaces this initializer. sngResidual's
    ''' initializer is replaced the same way.
    ''' </summary>
    Public sngSpacing As Single = 1

    Public sngTensileCapacity As Single
    Public bPlastic As Boolean
    Public E As Single ' stiffness
    Public K As Single ' distribution factor
    Public sngDiameter As Single  '0.020
    Public sngPreTension As Single 
    Public sngBondStrength As Single
    Public sngPeak As Single
    Public sngResidual As Single = 10
    Public blnFacePlate_S As Boolean 'start point
    Public blnFacePlate_E As Boolean 'end point
    ''' <summary>
    ''' Stores Color as a string under the SupportColor element. The conversion runs through
    ''' SVSXMLHelper in both directions.
    ''' </summary>
    <XmlElement("SupportColor")> _
    Public Property XmlColor As String
      Get
        Return SVSXMLHelper.SerializeColor(Color)
      End Get
      Set(ByVal value As String)
        Color = SVSXMLHelper.DeserializeColor(value)
      End Set
    End Property

    ''' <summary>
    ''' SetDefaults does not touch this, so every new instance starts DarkOrange.
    ''' </summary>
    Public Color As Drawing.Color = Drawing.Color.DarkOrange
    Public blnPulloutForce As Boolean = False
    Public sngPulloutForce_S As Single
    Public sngPulloutForce_E As Single

    ''' <summary>
    ''' Uses the metric defaults.
    ''' </summary>
    Public Sub New()
      SetDefaults(GeneralDEF.UNIT_TYPE.METRIC)
    End Sub

    Public Sub New(ByVal UnitType As GeneralDEF.UNIT_TYPE)
      SetDefaults(UnitType)
    End Sub

    ''' <summary>
    ''' Resets only these seven values and leaves type, name, pretension, bond strength, face plates
    ''' and pull-out settings as they are. Calling it on an edited instance overwrites user values
    ''' for these seven.
    ''' </summary>
    Public Sub SetDefaults(unitType As GeneralDEF.UNIT_TYPE)
      sngDiameter = Default_Diameter(unitType)
      E = Default_E(unitType)
      K = Default_K(unitType)
      sngPeak = Default_Peak(unitType)
      sngResidual = Default_Residual(unitType)
      sngSpacing = Default_Spacing(unitType)
      sngTensileCapacity = Default_TensileCapacity(unitType)

    End Sub

    ''' <summary>
    ''' A boltType outside the five members falls through and returns "".
    ''' </summary>
    Public Function boltTypeName() As String
      Select Case boltType
        Case Bolt_Type.End_Anchored
          Return "End Anchored"
        Case Bolt_Type.Fully_Bonded
          Return "Fully Bonded"
        Case Bolt_Type.Plain_Strand_Cable
          Return "Plain Strand Cable"
        Case Bolt_Type.Swellex_Split_Sets
          Return "Split Set / Swellex"
        Case Bolt_Type.Tieback
          Return "Tieback"

      End Select
      Return ""
    End Function

    ''' <summary>
    ''' The metric value is returned as-is. For any other unit type, the same metric value is passed
    ''' to ConvertUnits with the "length" category.
    ''' </summary>
    Public Function Default_Diameter(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        Return 0.02
      Else
        Return GeneralDEF.UNITS.ConvertUnits("length", False, 0.02)
      End If
    End Function

    Public Function Default_Spacing(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        Return 1
      Else
        Return GeneralDEF.UNITS.ConvertUnits("length", False, 1.0F)
      End If
    End Function


    Public Function Default_E(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        ' 10 ^ 8 is computed as a Double, and the metric result is narrowed to Single on return.
        ' The non-metric branch converts explicitly with CSng before calling ConvertUnits.
        Return 2 * 10 ^ 8
      Else
        Return GeneralDEF.UNITS.ConvertUnits("stress", False, CSng(2 * 10 ^ 8))
      End If

    End Function

    Public Function Default_K(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        Return 10 ^ 6
      Else
        Return GeneralDEF.UNITS.ConvertUnits("stress", False, CSng(10 ^ 6))
      End If

    End Function


    Public Function Default_TensileCapacity(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        Return 100
      Else
        Return GeneralDEF.UNITS.ConvertUnits("force", False, 100.0F)
      End If
    End Function

    Public Function Default_Peak(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        Return 100
      Else
        Return GeneralDEF.UNITS.ConvertUnits("force", False, 100.0F)
      End If
    End Function


    Public Function Default_Residual(unitType As GeneralDEF.UNIT_TYPE) As Single
      If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
        Return 10
      Else
        Return GeneralDEF.UNITS.ConvertUnits("force", False, 10.0F)
      End If


    End Function

  End Class
End Class

Public Class Solid_Utilities
  ''' <summary>
  ''' Follows the same first-match and default-fallback rules as Solid_DEF.GetBoltProperty.
  ''' </summary>
  Public Shared Function GetSolidBoltProperty(UnitType As GeneralDEF.UNIT_TYPE, boltPropertyList As List(Of Solid_DEF.BOLT_PROP), propertyID As Integer) As Solid_DEF.BOLT_PROP
    If boltPropertyList IsNot Nothing Then

      For i As Integer = 0 To boltPropertyList.Count - 1 Step 1
        With boltPropertyList.Item(i)
          If .ID = propertyID Then
            Return boltPropertyList.Item(i)
          End If
        End With
      Next

    End If
    Dim newbProperty As New Solid_DEF.BOLT_PROP(UnitType)
    Return newbProperty
  End Function
End Class

  Public Class SVStress
    Public Property NormalStressX As Double
    Public Property NormalStressY As Double
    Public Property NormalStressZ As Double
    Public Property ShearStressXY As Double
    Public Property ShearStressXZ As Double
    Public Property ShearStressYZ As Double
    Public Property VoidRatio As Double

    ''' <summary>
    ''' The shear arguments come in the order sxy, syz, sxz, which differs from the property
    ''' declaration order, so callers must pass YZ before XZ.
    ''' </summary>
    Public Sub New(sx As Double, sy As Double, sz As Double, sxy As Double, syz As Double, sxz As Double, vr As Double)
      NormalStressX = sx
      NormalStressY = sy
      NormalStressZ = sz
      ShearStressXY = sxy
      ShearStressYZ = syz
      ShearStressXZ = sxz
      VoidRatio = vr

    End Sub

  End Class

End Namespace
