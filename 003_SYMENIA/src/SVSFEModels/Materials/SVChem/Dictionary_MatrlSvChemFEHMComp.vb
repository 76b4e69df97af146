' Holds one chemical component's settings for the soil chemistry model: its phase, sorption
' parameters, master species, molecular weight, Henry's law parameters and, for an aqueous
' complex, the reactant components with their quantities. Most numeric settings follow one
' pattern. A negative value written is stored as -1 and read back as -1, while NaN passes through
' unchanged, and a paired Is...Valid function reports whether the stored value is usable.
' Components are compared only by CompID through the nested comparer, which the reactant
' dictionary uses. That dictionary is written to and read from XML as an array of reactant
' entries.
Namespace SVSFEModels.Materials.SVChem
    ''' <summary>
    ''' A chemical component with its phase, sorption, Henry's law and
    ''' aqueous complex settings.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class SOIL_SVCHEM_FEHMCOMP

        ''' <summary>
        ''' Makes equality depend on CompID alone, so two distinct objects with the same ID are
        ''' treated as one dictionary key. Both members read CompID, so comparing or hashing a
        ''' component whose ID is -1 raises the exception from the CompID getter.
        ''' </summary>
        <Serializable()> Public Class ComponentComponentComparer
            Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP)

            Public Overloads Function Equals(ByVal x As SOIL_SVCHEM_FEHMCOMP, ByVal y As SOIL_SVCHEM_FEHMCOMP) As Boolean Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).Equals
                ' Checking the same reference first, which includes both being Nothing, returns
                ' True before any CompID is read.
                If x Is y Then Return True
                ' Exactly one side being Nothing is unequal, so CompID is never read on a null
                ' reference.
                If x Is Nothing OrElse y Is Nothing Then Return False

                ' Properties other than the ID, such as name or phase, play no part. A component
                ' with ID 5 named "A" equals another with ID 5 named "B".
                Return (x.CompID = y.CompID)
            End Function

            ''' <summary>
            ''' A null component hashes to 0. Otherwise the hash comes only from CompID.
            ''' </summary>
            Public Overloads Function GetHashCode(ByVal product As SOIL_SVCHEM_FEHMCOMP) As Integer Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).GetHashCode
                'Check whether the object is null
                If product Is Nothing Then Return 0

                'Get hash code for the ID field used by Equals.
                Dim hashCode As Integer = product.CompID.GetHashCode()

                'Calculate the hash code for the product
                Return hashCode
            End Function

        End Class

        ''' <summary>
        ''' No initializer, so a new component has ID 0 until it is set. The getter rejects only -1.
        ''' </summary>
        Private _CompID As Integer
        Public Property CompID As Integer
            Get
                ' -1 is rejected only on reading, because the setter stores it. The error
                ' therefore appears later, for example when the component is hashed as a key of a
                ' comparer-backed dictionary.
                If _CompID = -1 Then Throw New Exception("Invalid component ID!")
                Return _CompID
            End Get
            Set(value As Integer)
                _CompID = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as a single space rather than Nothing, so callers reading the name of a fresh
        ''' component get a non-null string.
        ''' </summary>
        Private _CompName As String = " "
        Public Property CompName As String
            Get
                Return _CompName
            End Get
            Set(value As String)
                _CompName = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to aqueous, and the constructor assigns the same value again.
        ''' </summary>
        Public CompPhase As Phase_Designation = Phase_Designation.aqueous
        ''' <summary>
        ''' Maps each phase to a user-facing label. Any value outside the four listed cases yields
        ''' Nothing, so callers must handle a null label.
        ''' </summary>
        Public Shared ReadOnly Property GetPhaseDesignation_DisplayName(ByVal phase As Phase_Designation) As String
            Get
                Select Case phase
                    Case Phase_Designation.gas : Return "Gaseous"
                    Case Phase_Designation.aqueous : Return "Aqueous"
                    Case Phase_Designation.solid : Return "Solid"
                    Case Phase_Designation.henry : Return "Henry's Law"
                    Case Else : Return Nothing
                End Select
            End Get
        End Property

        '---MACRO PANEL PROPERTIES-----
        Public IncludeMasterSpecies As Boolean = False
        ''' <summary>
        ''' Sorption is included by default, while master species, initial concentration and
        ''' molecular weight start excluded.
        ''' </summary>
        Public IncludeSorp As Boolean = True

        Public SorpType As Adsorption_Type = Adsorption_Type.ltype
        Public SorpMethod As Adsorption_Method = Adsorption_Method.Conservative
        ''' <summary>
        ''' Unlisted methods fall out of the Select with no Case Else and reach the final Return
        ''' Nothing.
        ''' </summary>
        Public Shared ReadOnly Property GetAdsorptionMethod_DisplayName(ByVal method As Adsorption_Method) As String
            Get
                Select Case method
                    Case Adsorption_Method.Freundlich : Return "Freundlich"
                    Case Adsorption_Method.Langmuir : Return "Langmuir"
                    Case Adsorption_Method.Conservative : Return "Conservative"
                    Case Adsorption_Method.ModifiedFreundlich : Return "Modified Freundlich"
                    Case Adsorption_Method.Linear : Return "Linear"
                End Select
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The first two sorption parameters start at 0, and _SorpBl starts at 1.
        ''' </summary>
        Private _SorpA1l As Double = 0#
        Private _SorpA2l As Double = 0#
        Private _SorpBl As Double = 1#

        Public Property SorpA1l As Double
            Get
                ' NaN fails the "< 0" test, so a NaN stored value is returned as NaN, not -1.
                If _SorpA1l < 0 Then Return -1
                Return _SorpA1l
            End Get
            Set(value As Double)
                ' Clamps every negative input to -1. For example, setting -3.5 stores -1 and the
                ' getter returns -1, while setting 2.0 stores and returns 2.0.
                If value < 0 Then
                    _SorpA1l = -1
                Else
                    _SorpA1l = value
                End If

            End Set
        End Property
        Public Function IsSorpA1lValid() As Boolean
            ' Only NaN is rejected here. A clamped -1 still counts as valid, which differs from
            ' the checks on initial concentration, molecular weight and CplxHeq.
            If Double.IsNaN(_SorpA1l) Then Return False
            Return True
        End Function

        Public Property SorpA2l As Double
            Get
                If _SorpA2l < 0 Then Return -1
                Return _SorpA2l
            End Get
            Set(value As Double)
                If value < 0 Then
                    _SorpA2l = -1
                Else
                    _SorpA2l = value
                End If

            End Set
        End Property
        ''' <summary>
        ''' Same rule as the first parameter: NaN is invalid and -1 is accepted.
        ''' </summary>
        Public Function IsSorpA2lValid() As Boolean
            If Double.IsNaN(_SorpA2l) Then Return False
            Return True
        End Function

        Public Property SorpBl As Double
            Get
                If _SorpBl < 0 Then Return -1
                Return _SorpBl
            End Get
            Set(value As Double)
                If value < 0 Then
                    _SorpBl = -1
                Else
                    _SorpBl = value
                End If

            End Set
        End Property
        ''' <summary>
        ''' Same rule again. The default of 1 is valid, and so is a clamped -1.
        ''' </summary>
        Public Function IsSorpBlValid() As Boolean
            If Double.IsNaN(_SorpBl) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Defaults to a single space, like the component name.
        ''' </summary>
        Private _MasterSpeciesName As String = " "
        Public Property MasterSpeciesName As String
            Get
                Return _MasterSpeciesName
            End Get
            Set(value As String)
                _MasterSpeciesName = value
            End Set
        End Property

        ''' <summary>
        ''' Flag that is separate from the value. The concentration keeps whatever was last set
        ''' whether or not this flag is on.
        ''' </summary>
        Public IncludeMSInitialConcentration As Boolean = False
        ''' <summary>
        ''' No initializer, so the concentration starts at 0, which its validity check accepts.
        ''' </summary>
        Private _MSInitialConcentration As Double

        Public Property MSInitialConcentration As Double
            Get
                ' The setter already clamps negatives, so this branch only matters for a stored
                ' -1. It returns -1 unchanged.
                If _MSInitialConcentration < 0 Then Return -1
                Return _MSInitialConcentration
            End Get
            Set(value As Double)
                If value < 0 Then
                    _MSInitialConcentration = -1
                Else
                    _MSInitialConcentration = value
                End If

            End Set
        End Property
        ''' <summary>
        ''' Stricter than the sorption checks. Setting -2 stores -1, and this returns False for it
        ''' and for NaN. 0 or any positive number returns True.
        ''' </summary>
        Public Function IsMSInitialConcentrationValid() As Boolean
            If Double.IsNaN(_MSInitialConcentration) Then Return False
            If _MSInitialConcentration < 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Inclusion flag for the molecular weight, which is kept independently of this flag.
        ''' </summary>
        Public IncludeMolecularWeight As Boolean = False
        ''' <summary>
        ''' Starts at 0, which passes its validity check.
        ''' </summary>
        Private _CdenMolecularWeight As Double

        Public Property CdenMolecularWeight As Double
            Get
                If _CdenMolecularWeight < 0 Then Return -1
                Return _CdenMolecularWeight
            End Get
            Set(value As Double)
                If value < 0 Then
                    _CdenMolecularWeight = -1
                Else
                    _CdenMolecularWeight = value
                End If

            End Set
        End Property
        ''' <summary>
        ''' Rejects NaN and the clamped -1, so any negative input ends up invalid.
        ''' </summary>
        Public Function IsCdenMolecularWeightValid() As Boolean
            If Double.IsNaN(_CdenMolecularWeight) Then Return False
            If _CdenMolecularWeight < 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Defaults to Hoff, and the constructor sets the same value again.
        ''' </summary>
        Public HenryMethod As HenryLaw_Method = HenryLaw_Method.Hoff
        ''' <summary>
        ''' Labels the three Henry's law methods. Any other value reaches Return Nothing.
        ''' </summary>
        Public Shared ReadOnly Property GetHenryLawMethod_DisplayName(ByVal method As HenryLaw_Method) As String
            Get
                Select Case method
                    Case HenryLaw_Method.Hoff : Return "van't Hoff model"
                    Case HenryLaw_Method.Multi : Return "Multi-parameter fit"
                    Case HenryLaw_Method.Wvp : Return "Water vapor pressure"
                End Select
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' All nine Henry's law parameters start at 0. Only the group matching HenryMethod is
        ''' presumably relevant, but all are stored and clamped alike.
        ''' </summary>
        Private _HenryHoffAh As Double = 0.0#
        Private _HenryHoffDhh As Double = 0.0#
        Private _HenryMultiAh1 As Double = 0.0#
        Private _HenryMultiAh2 As Double = 0.0#
        Private _HenryMultiAh3 As Double = 0.0#
        Private _HenryMultiAh4 As Double = 0.0#
        Private _HenryMultiAh5 As Double = 0.0#
        Private _HenryWvpHh As Double = 0.0#
        Private _HenryWvpAh As Double = 0.0#

        ''' <summary>
        ''' Same clamping as the sorption parameters: negatives become -1, and NaN is kept.
        ''' </summary>
        Public Property HenryHoffAh As Double
            Get
                If _HenryHoffAh < 0 Then Return -1
                Return _HenryHoffAh
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryHoffAh = -1
                Else
                    _HenryHoffAh = value
                End If

            End Set
        End Property
        ''' <summary>
        ''' Accepts -1. Each Henry's law validity check rejects only NaN, unlike IsCplxHeqValid.
        ''' </summary>
        Public Function IsHenryHoffAhValid() As Boolean
            If Double.IsNaN(_HenryHoffAh) Then Return False
            Return True
        End Function

        Public Property HenryHoffDhh As Double
            Get
                If _HenryHoffDhh < 0 Then Return -1
                Return _HenryHoffDhh
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryHoffDhh = -1
                Else
                    _HenryHoffDhh = value
                End If

            End Set
        End Property
        Public Function IsHenryHoffDhhValid() As Boolean
            If Double.IsNaN(_HenryHoffDhh) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' The five multi-parameter fit values repeat the same clamp-to--1 setter and NaN-only
        ''' validity rule.
        ''' </summary>
        Public Property HenryMultiAh1 As Double
            Get
                If _HenryMultiAh1 < 0 Then Return -1
                Return _HenryMultiAh1
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryMultiAh1 = -1
                Else
                    _HenryMultiAh1 = value
                End If

            End Set
        End Property
        Public Function IsHenryMultiAh1Valid() As Boolean
            If Double.IsNaN(_HenryMultiAh1) Then Return False
            Return True
        End Function

        Public Property HenryMultiAh2 As Double
            Get
                If _HenryMultiAh2 < 0 Then Return -1
                Return _HenryMultiAh2
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryMultiAh2 = -1
                Else
                    _HenryMultiAh2 = value
                End If

            End Set
        End Property
        Public Function IsHenryMultiAh2Valid() As Boolean
            If Double.IsNaN(_HenryMultiAh2) Then Return False
            Return True
        End Function

        Public Property HenryMultiAh3 As Double
            Get
                If _HenryMultiAh3 < 0 Then Return -1
                Return _HenryMultiAh3
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryMultiAh3 = -1
                Else
                    _HenryMultiAh3 = value
                End If

            End Set
        End Property
        Public Function IsHenryMultiAh3Valid() As Boolean
            If Double.IsNaN(_HenryMultiAh3) Then Return False
            Return True
        End Function

        Public Property HenryMultiAh4 As Double
            Get
                If _HenryMultiAh4 < 0 Then Return -1
                Return _HenryMultiAh4
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryMultiAh4 = -1
                Else
                    _HenryMultiAh4 = value
                End If

            End Set
        End Property
        Public Function IsHenryMultiAh4Valid() As Boolean
            If Double.IsNaN(_HenryMultiAh4) Then Return False
            Return True
        End Function

        Public Property HenryMultiAh5 As Double
            Get
                If _HenryMultiAh5 < 0 Then Return -1
                Return _HenryMultiAh5
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryMultiAh5 = -1
                Else
                    _HenryMultiAh5 = value
                End If

            End Set
        End Property
        Public Function IsHenryMultiAh5Valid() As Boolean
            If Double.IsNaN(_HenryMultiAh5) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Water vapor pressure parameters follow the identical pattern.
        ''' </summary>
        Public Property HenryWvpHh As Double
            Get
                If _HenryWvpHh < 0 Then Return -1
                Return _HenryWvpHh
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryWvpHh = -1
                Else
                    _HenryWvpHh = value
                End If

            End Set
        End Property
        Public Function IsHenryWvpHhValid() As Boolean
            If Double.IsNaN(_HenryWvpHh) Then Return False
            Return True
        End Function

        Public Property HenryWvpAh As Double
            Get
                If _HenryWvpAh < 0 Then Return -1
                Return _HenryWvpAh
            End Get
            Set(value As Double)
                If value < 0 Then
                    _HenryWvpAh = -1
                Else
                    _HenryWvpAh = value
                End If

            End Set
        End Property
        Public Function IsHenryWvpAhValid() As Boolean
            If Double.IsNaN(_HenryWvpAh) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Marks the component as an aqueous complex. Complex_Dict is kept whether or not this is
        ''' set.
        ''' </summary>
        Public IsAqueousComplex As Boolean = False

        ''' <summary>
        ''' Created with the CompID comparer, so reactant lookups match by ID rather than by object
        ''' reference.
        ''' </summary>
        Private _Complex_Dict As New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)(New ComponentComponentComparer)
        ''' <summary>
        ''' The reactant components of this aqueous complex and their quantities.
        ''' </summary>
        ''' <value>Dictionary(Of Component, Integer)</value>
        ''' <returns></returns>
        <Xml.Serialization.XmlIgnore()>
        Public Property Complex_Dict As Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)
            Get
                ' Marked XmlIgnore, so XML serialization goes through XMLComplex_Dict instead.
                Return _Complex_Dict
            End Get
            Set(value As Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer))
                ' Stores the given dictionary as is, including its own comparer or Nothing.
                ' Lookups then follow that dictionary's comparison, not necessarily CompID.
                _Complex_Dict = value
            End Set
        End Property

        ''' <summary>
        ''' Converts between the dictionary and an array of reactant entries for the
        ''' Trxn_Cplx_Reactant_Dict XML element.
        ''' </summary>
        <Xml.Serialization.XmlElement("Trxn_Cplx_Reactant_Dict")>
        Public Property XMLComplex_Dict As Trxn_Cplx_List()
            Get
                ' A null or empty dictionary returns Nothing rather than an empty array.
                If _Complex_Dict Is Nothing OrElse _Complex_Dict.Count = 0 Then
                    Return Nothing
                Else
                    ' VB array bounds are upper indices, so Count - 1 gives Count slots. With 3
                    ' reactants, n runs 0, 1, 2.
                    Dim newArray(_Complex_Dict.Count - 1) As Trxn_Cplx_List
                    ' Starts at -1 because it is incremented before use, so the first entry lands
                    ' at index 0.
                    Dim n = -1
                    For Each kvp As KeyValuePair(Of SOIL_SVCHEM_FEHMCOMP, Integer) In _Complex_Dict
                        n += 1
                        newArray(n) = New Trxn_Cplx_List() With {.Quantity = kvp.Value, .aComp = kvp.Key}
                    Next
                    Return newArray
                End If
            End Get
            Set(value As Trxn_Cplx_List())
                ' Nothing leaves the current dictionary untouched instead of clearing it.
                If value IsNot Nothing Then
                    ' A fresh dictionary with the CompID comparer replaces the old one, so entries
                    ' are rebuilt, not merged.
                    _Complex_Dict = New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)(New ComponentComponentComparer)
                    For Each CC As Trxn_Cplx_List In value
                        ' Add throws if two entries share a CompID, and also if an entry's
                        ' component is Nothing or has ID -1.
                        _Complex_Dict.Add(CC.aComp, CC.Quantity)
                    Next
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike most numeric settings, this is not clamped. It defaults to -10 and keeps negative
        ''' values as set.
        ''' </summary>
        Private _CplxCkeq As Double = -10.0#
        Public Property CplxCkeq As Double
            Get
                Return _CplxCkeq
            End Get
            Set(value As Double)
                _CplxCkeq = value
            End Set
        End Property

        Private _CplxHeq As Double = 0.0#
        Public Property CplxHeq As Double
            Get
                ' Clamped like the other parameters: a negative input reads back as -1.
                If _CplxHeq < 0 Then Return -1
                Return _CplxHeq
            End Get
            Set(value As Double)
                If value < 0 Then
                    _CplxHeq = -1
                Else
                    _CplxHeq = value
                End If

            End Set
        End Property
        ''' <summary>
        ''' Rejects NaN and -1, so the default 0 is valid and any negative input is invalid.
        ''' </summary>
        Public Function IsCplxHeqValid() As Boolean
            If Double.IsNaN(_CplxHeq) Then Return False
            If _CplxHeq < 0 Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Reassigns the same values as the field initializers. Numeric fields and names keep their
        ''' initializer defaults.
        ''' </summary>
        Public Sub New()
            IncludeMasterSpecies = False
            IncludeSorp = True
            CompPhase = Phase_Designation.aqueous
            SorpType = Adsorption_Type.ltype
            SorpMethod = Adsorption_Method.Conservative
            IncludeMSInitialConcentration = False
            IncludeMolecularWeight = False
            HenryMethod = HenryLaw_Method.Hoff
            IsAqueousComplex = False
        End Sub

        ''' <summary>
        ''' Counts the soil entries in the data source whose FEHM chemistry settings exist and list
        ''' this component as a key. 0 means no soil uses it.
        ''' </summary>
        Public Function Get_ComponentAppliedCount(ByVal svDataSource As SYMENIAFrontEndModelSource) As Integer
            Dim out As Integer = 0
            For n = 0 To svDataSource.SoilInfoList.Count - 1
                ' Soil entries without FEHM chemistry settings are skipped rather than
                ' dereferenced.
                If svDataSource.SoilInfoList(n).SoilSettings_SVChemFehm IsNot Nothing Then
                    ' The match follows that dictionary's own key comparison. If it uses the
                    ' CompID comparer, a separate object with the same ID also counts.
                    If svDataSource.SoilInfoList(n).SoilSettings_SVChemFehm.FehmTrxnComp_Dict.ContainsKey(Me) Then
                        out += 1
                    End If
                End If
            Next
            Return out
        End Function

    End Class

    ''' <summary>
    ''' A component and its quantity in a reaction equation.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class Rxn3_Equation
        ''' <summary>
        ''' Quantity of the component
        ''' </summary>
        ''' <remarks></remarks>
        Public Quantity As Integer

        ''' <summary>
        ''' Component object
        ''' </summary>
        ''' <remarks></remarks>
        Public aComp As SOIL_SVCHEM_FEHMCOMP
    End Class

End Namespace
