' Holds one chemical reaction as a serializable in-memory object: an identifier, a name, a
' reaction type and direction, and one parameter container for each of several reaction forms.
' Each container property has a getter that recreates a default instance when its backing field
' holds Nothing, so reads through those properties never yield Nothing. The numeric parameters in
' the containers share one convention: any negative value is stored and returned as -1, and a
' matching Is...Valid function reports whether the stored value is zero or more. The third form
' keeps reactants and products in dictionaries keyed by component ID and mirrors them as arrays
' for XML serialization, rebuilding the dictionaries when the arrays are read back.
Imports System.Data.SQLite
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.Materials.SVChem

Namespace SVSFEModels.Materials.SVChem
    ''' <summary>
    ''' Corresponds to the database table "Trxn"
    ''' </summary>
    <Serializable>
    Public Class FehmReaction

        ''' <summary>
        ''' The values are fixed from 0 to 7, with Group last at 7, so an integer stored or cast to
        ''' this enum always maps to the same member whatever order the members are listed in.
        ''' </summary>
        <Serializable>
        Public Enum FehmReactionType
            Type_1 = 0
            Type_2 = 1
            Type_3 = 2
            Type_4 = 3
            Type_5 = 4
            Type_6 = 5
            Type_7 = 6
            Group = 7
        End Enum
        ''' <summary>
        ''' The values are implicit (0, 1, 2, as the trailing comments state), so reordering or
        ''' inserting members would change the integer each direction maps to.
        ''' </summary>
        <Serializable>
        Public Enum DirectionalIndicator
            Forward   '0 for forward
            Reverse '1 for reverse
            Both    '2 for both directions
        End Enum
        Public IsApplied As Boolean = True
        ''' <summary>
        ''' The backing field starts at 0, not -1, so a newly constructed reaction reads ID 0
        ''' without error; the getter throws only after -1 has been assigned explicitly.
        ''' </summary>
        Private _ID As Integer
        Public Property ID() As Integer
            Get
                ' -1 serves as the unset marker; reading it raises a general Exception instead of
                ' returning a value, so callers that may hold an unassigned reaction must be ready
                ' to catch it.
                If _ID = -1 Then
                    Throw New Exception("Invalid component ID!")
                End If
                Return _ID
            End Get
            Set(value As Integer)
                _ID = value
            End Set
        End Property

        Private _ReactionName As String
        Public Property ReactionName As String
            Get
                Return _ReactionName
            End Get
            Set(value As String)
                _ReactionName = value
            End Set
        End Property

        ''' <summary>
        ''' Both defaults apply to every new reaction. This ReactionDirection is separate from the
        ''' ReactionDirection fields inside the second and third parameter containers, and assigning
        ''' one does not update the others.
        ''' </summary>
        Public ReactionType As FehmReactionType = FehmReactionType.Type_1
        Public ReactionDirection As DirectionalIndicator = DirectionalIndicator.Forward

        ''' <summary>
        ''' The field is initialized eagerly, and the getter below also covers the case where it is
        ''' later set to Nothing.
        ''' </summary>
        Private _rxn1 As New SOIL_SVCHEM_FEHM_RXN1
        Public Property rxn1() As SOIL_SVCHEM_FEHM_RXN1
            Get
                ' If a caller or deserializer assigned Nothing, a fresh default instance replaces
                ' it and is stored, so later reads return that same object and callers can
                ' dereference rxn1 without a null check.
                If _rxn1 Is Nothing Then
                    _rxn1 = New SOIL_SVCHEM_FEHM_RXN1
                End If
                Return _rxn1
            End Get
            Set(value As SOIL_SVCHEM_FEHM_RXN1)
                _rxn1 = value
            End Set
        End Property
        Private _rxn2 As New SOIL_SVCHEM_FEHM_RXN2
        Public Property rxn2() As SOIL_SVCHEM_FEHM_RXN2
            Get
                ' Same lazy recreation as rxn1: Nothing is replaced by a stored default instance
                ' on first read.
                If _rxn2 Is Nothing Then
                    _rxn2 = New SOIL_SVCHEM_FEHM_RXN2
                End If
                Return _rxn2
            End Get
            Set(value As SOIL_SVCHEM_FEHM_RXN2)
                _rxn2 = value
            End Set
        End Property

        Private _rxn3 As New SOIL_SVCHEM_FEHM_RXN3
        Public Property rxn3() As SOIL_SVCHEM_FEHM_RXN3
            Get
                ' Same lazy recreation as rxn1, so rxn3 always returns an instance whose
                ' dictionaries start empty.
                If _rxn3 Is Nothing Then
                    _rxn3 = New SOIL_SVCHEM_FEHM_RXN3
                End If
                Return _rxn3
            End Get
            Set(value As SOIL_SVCHEM_FEHM_RXN3)
                _rxn3 = value
            End Set
        End Property
        Private _rxn5 As New SOIL_SVCHEM_FEHM_RXN5
        Public Property rxn5() As SOIL_SVCHEM_FEHM_RXN5
            Get
                ' Same lazy recreation as rxn1.
                If _rxn5 Is Nothing Then
                    _rxn5 = New SOIL_SVCHEM_FEHM_RXN5
                End If
                Return _rxn5
            End Get
            Set(value As SOIL_SVCHEM_FEHM_RXN5)
                _rxn5 = value
            End Set
        End Property
        Private _group As New SOIL_SVCHEM_FEHM_GROUP
        Public Property group() As SOIL_SVCHEM_FEHM_GROUP
            Get
                ' Same lazy recreation as rxn1; the recreated group starts with an empty reactant
                ' list.
                If _group Is Nothing Then
                    _group = New SOIL_SVCHEM_FEHM_GROUP
                End If
                Return _group
            End Get
            Set(value As SOIL_SVCHEM_FEHM_GROUP)
                _group = value
            End Set
        End Property

        'Non-interactive reaction, user specified reaction rate
        <Serializable>
        Public Class SOIL_SVCHEM_FEHM_RXN1
            ' USES_Trxn_CompID_Reactant
            Private _Reactant As SOIL_SVCHEM_FEHMCOMP
            ''' <summary>
            ''' Reactant and Product are plain references with no default, so they stay Nothing
            ''' until assigned.
            ''' </summary>
            Public Property Reactant() As SOIL_SVCHEM_FEHMCOMP
                Get
                    Return _Reactant
                End Get
                Set(value As SOIL_SVCHEM_FEHMCOMP)
                    _Reactant = value
                End Set
            End Property
            ' USES_Trxn_CompID_Product
            Private _Product As SOIL_SVCHEM_FEHMCOMP
            Public Property Product() As SOIL_SVCHEM_FEHMCOMP
                Get
                    Return _Product
                End Get
                Set(value As SOIL_SVCHEM_FEHMCOMP)
                    _Product = value
                End Set
            End Property
            ' USES_Trxn_Rxn_1_Rate
            Private _Rate As Double = 0.0#                'absolute reaction rate
            ''' <summary>
            ''' Negative input is folded to -1 in the setter. For example, assigning -0.5 stores -1
            ''' and reads back as -1, while assigning 2.0 stores and returns 2.0.
            ''' </summary>
            Public Property Rate() As Double
                Get
                    If _Rate < 0.0# Then
                        Return -1
                    End If
                    Return _Rate
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _Rate = -1
                    Else
                        _Rate = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Returns True only when the stored rate is zero or greater. The -1 marker left by a
            ''' negative assignment returns False, and so does a NaN, which passes the setter
            ''' unchanged because NaN &lt; 0 is False and then fails the &gt;= 0 test.
            ''' </summary>
            Function IsRateValid() As Boolean
                If _Rate = Double.NaN Then
                    Return False
                ElseIf _Rate >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

            ''' <summary>
            ''' Follows the same negative-to--1 convention as Rate; the default of 0 means a new
            ''' instance reports a valid coefficient.
            ''' </summary>
            Private _DistCoef As Double = 0.0#
            ' USES_Trxn_Rxn_1_DistCoef
            Public Property DistCoef() As Double
                Get
                    If _DistCoef < 0.0# Then
                        Return -1
                    End If
                    Return _DistCoef
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _DistCoef = -1
                    Else
                        _DistCoef = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored coefficient of zero or more; the -1 marker and NaN both return
            ''' False.
            ''' </summary>
            Function IsDistCoefValid() As Boolean
                If _DistCoef = Double.NaN Then
                    Return False
                ElseIf _DistCoef >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

        End Class

        'Non-interactive reaction, max conc is specified by field “Trxn_CompConc_Max” in table “Trxn_Par”
        <Serializable>
        Public Class SOIL_SVCHEM_FEHM_RXN2
            ' USES_Trxn_CompID_Reactant
            Private _Reactant As SOIL_SVCHEM_FEHMCOMP
            ''' <summary>
            ''' Reactant and Product start as Nothing and have no lazy default, unlike the container
            ''' properties of the outer class.
            ''' </summary>
            Public Property Reactant() As SOIL_SVCHEM_FEHMCOMP
                Get
                    Return _Reactant
                End Get
                Set(value As SOIL_SVCHEM_FEHMCOMP)
                    _Reactant = value
                End Set
            End Property
            ' USES_Trxn_CompID_Product
            Private _Product As SOIL_SVCHEM_FEHMCOMP
            Public Property Product() As SOIL_SVCHEM_FEHMCOMP
                Get
                    Return _Product
                End Get
                Set(value As SOIL_SVCHEM_FEHMCOMP)
                    _Product = value
                End Set
            End Property
            ' USES_Trxn_Rxn_2_Rate
            Private _Rate As Double = 0.0#
            ''' <summary>
            ''' Same convention as the first form: negative values are stored and returned as -1.
            ''' </summary>
            Public Property Rate() As Double
                Get
                    If _Rate < 0.0# Then
                        Return -1
                    End If
                    Return _Rate
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _Rate = -1
                    Else
                        _Rate = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored rate of zero or more; -1 and NaN return False.
            ''' </summary>
            Function IsRateValid() As Boolean
                If _Rate = Double.NaN Then
                    Return False
                ElseIf _Rate >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

            ''' <summary>
            ''' Negative coefficients become -1, and the default of 0 counts as valid.
            ''' </summary>
            Private _DistCoef As Double = 0.0#
            Public Property DistCoef() As Double
                Get
                    If _DistCoef < 0.0# Then
                        Return -1
                    End If
                    Return _DistCoef
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _DistCoef = -1
                    Else
                        _DistCoef = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored coefficient of zero or more; -1 and NaN return False.
            ''' </summary>
            Function IsDistCoefValid() As Boolean
                If _DistCoef = Double.NaN Then
                    Return False
                ElseIf _DistCoef >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

            ''' <summary>
            ''' Unlike the other parameters, this one defaults to 1.0, so a new instance has a
            ''' nonzero maximum concentration; negative input still becomes -1.
            ''' </summary>
            Private _MaxConc As Double = 1.0#
            Public Property MaxConc() As Double
                Get
                    If _MaxConc < 0.0# Then
                        Return -1
                    End If
                    Return _MaxConc
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _MaxConc = -1
                    Else
                        _MaxConc = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored maximum of zero or more, so 0 is accepted; -1 and NaN return
            ''' False.
            ''' </summary>
            Function IsMaxConcValid() As Boolean
                If _MaxConc = Double.NaN Then
                    Return False
                ElseIf _MaxConc >= 0.0# Then
                    Return True
                End If
                Return False
            End Function
            ' USES_Trxn_DirIDC
            Public ReactionDirection As DirectionalIndicator = DirectionalIndicator.Forward
        End Class

        'Interactive reaction, species created by the reaction doesn’t compete the free sites with other species
        <Serializable>
        Public Class SOIL_SVCHEM_FEHM_RXN3
            ' USES_Trxn_CompID_Reactant                    260 – 299
            ' USES_Trxn_Rxn_3_Reactant_Conc                300 – 339
            <XmlIgnore>
            Public Property Reactant_Dict As New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)(New ReactantComponentSameID)

            ''' <summary>
            ''' XmlSerializer cannot write a Dictionary, so Reactant_Dict is marked XmlIgnore and
            ''' this array property carries its entries under the element name
            ''' Trxn_Rxn_3_Reactant_Dict.
            ''' </summary>
            <XmlElement("Trxn_Rxn_3_Reactant_Dict")>
            Public Property XMLReactant_Dict As Rxn3_Equation()
                Get
                    ' The array is built in the dictionary's enumeration order. For example, two
                    ' entries give an array of length 2, filled at idx 0 and then 1, because idx
                    ' starts at -1 and is incremented before each use.
                    Dim eqList As Rxn3_Equation() = Nothing
                    If Reactant_Dict IsNot Nothing AndAlso Reactant_Dict.Count > 0 Then
                        ReDim eqList(Reactant_Dict.Count - 1)
                        Dim idx As Integer = -1
                        For Each kvp In Reactant_Dict
                            idx += 1
                            eqList(idx) = New Rxn3_Equation
                            eqList(idx).Quantity = kvp.Value
                            eqList(idx).aComp = kvp.Key
                        Next
                    Else
                        ' An empty or missing dictionary yields Nothing rather than an empty
                        ' array, so the serializer writes no element for it.
                        Return Nothing
                    End If
                    Return eqList
                End Get
                Set(value As Rxn3_Equation())
                    ' A Nothing array leaves the current dictionary untouched, so an absent
                    ' element keeps the default empty dictionary.
                    If value Is Nothing Then
                        Return
                    End If
                    ' The replacement dictionary uses the same CompID-based comparer as the
                    ' initializer; without it, keys would compare by the component type's own
                    ' equality, and lookups by an equal-ID copy could miss.
                    Reactant_Dict = New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)(New ReactantComponentSameID)
                    For Each eq As Rxn3_Equation In value
                        ' Add throws ArgumentException when two entries share a CompID and
                        ' ArgumentNullException when aComp is Nothing, so a malformed array stops
                        ' the rebuild partway, with earlier entries already added.
                        Reactant_Dict.Add(eq.aComp, eq.Quantity)
                    Next
                End Set
            End Property

            ''' <summary>
            ''' Keys here compare by CompID through ProductComponentSameID, so two distinct
            ''' component objects with the same ID occupy one slot.
            ''' </summary>
            <XmlIgnore>
            Public Property Product_Dict As New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)(New ProductComponentSameID())
            ''' <summary>
            ''' Mirrors Product_Dict for XML under Trxn_Rxn_3_Product_Dict, with the same rules as
            ''' the reactant mirror: Nothing when the dictionary is empty, and a rebuilt dictionary
            ''' when an array is read.
            ''' </summary>
            <XmlElement("Trxn_Rxn_3_Product_Dict")>
            Public Property XMLProduct_Dict As Rxn3_Equation()
                Get
                    Dim eqList As Rxn3_Equation() = Nothing
                    If Product_Dict IsNot Nothing AndAlso Product_Dict.Count > 0 Then
                        ReDim eqList(Product_Dict.Count - 1)
                        Dim idx As Integer = -1
                        For Each kvp In Product_Dict
                            idx += 1
                            eqList(idx) = New Rxn3_Equation
                            eqList(idx).Quantity = kvp.Value
                            eqList(idx).aComp = kvp.Key
                        Next
                    Else
                        Return Nothing
                    End If
                    Return eqList
                End Get
                Set(value As Rxn3_Equation())
                    If value Is Nothing Then
                        Return
                    End If
                    ' The rebuild keeps the product comparer, and duplicate CompIDs or Nothing
                    ' keys throw from Add as they do for reactants.
                    Product_Dict = New Dictionary(Of SOIL_SVCHEM_FEHMCOMP, Integer)(New ProductComponentSameID())
                    For Each eq As Rxn3_Equation In value
                        Product_Dict.Add(eq.aComp, eq.Quantity)
                    Next
                End Set
            End Property

            ''' <summary>
            ''' Two components are equal when they are the same reference or have the same CompID;
            ''' Nothing equals only Nothing.
            ''' </summary>
            <Serializable>
            Public Class ReactantComponentSameID
                Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP)

                Public Overloads Function Equals(x As SOIL_SVCHEM_FEHMCOMP, y As SOIL_SVCHEM_FEHMCOMP) As Boolean Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).Equals
                    If x Is y Then
                        Return True
                    ElseIf x Is Nothing OrElse y Is Nothing Then
                        Return False
                    Else
                        Return x.CompID = y.CompID
                    End If
                End Function

                ''' <summary>
                ''' The hash is derived from CompID alone, so components that Equals treats as equal
                ''' always hash alike, as Dictionary requires; Nothing hashes to 0.
                ''' </summary>
                Public Overloads Function GetHashCode(product As SOIL_SVCHEM_FEHMCOMP) As Integer Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).GetHashCode
                    If product Is Nothing Then
                        Return 0
                    Else
                        Return product.CompID.GetHashCode()
                    End If
                End Function
            End Class

            ''' <summary>
            ''' The equality and hashing rules are identical to ReactantComponentSameID, so either
            ''' comparer would key either dictionary the same way.
            ''' </summary>
            <Serializable>
            Public Class ProductComponentSameID
                Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP)

                Public Overloads Function Equals(x As SOIL_SVCHEM_FEHMCOMP, y As SOIL_SVCHEM_FEHMCOMP) As Boolean Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).Equals
                    If x Is y Then
                        Return True
                    ElseIf x Is Nothing OrElse y Is Nothing Then
                        Return False
                    Else
                        Return x.CompID = y.CompID
                    End If
                End Function

                Public Overloads Function GetHashCode(product As SOIL_SVCHEM_FEHMCOMP) As Integer Implements IEqualityComparer(Of SOIL_SVCHEM_FEHMCOMP).GetHashCode
                    If product Is Nothing Then
                        Return 0
                    Else
                        Return product.CompID.GetHashCode()
                    End If
                End Function
            End Class

            ' USES_Trxn_CompID_Product                     380 – 419
            ' USES_Trxn_Rxn_3_Product_Conc                 420 – 454

            Private _ForwardRate As Double = 1.0#
            ''' <summary>
            ''' Defaults to 1.0, while ReverseRate defaults to 0, so a new instance has a nonzero
            ''' forward rate only; negative input becomes -1.
            ''' </summary>
            Public Property ForwardRate() As Double
                Get
                    If _ForwardRate < 0.0# Then
                        Return -1
                    End If
                    Return _ForwardRate
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _ForwardRate = -1
                    Else
                        _ForwardRate = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored forward rate of zero or more; -1 and NaN return False.
            ''' </summary>
            Function IsForwardRateValid() As Boolean
                If _ForwardRate = Double.NaN Then
                    Return False
                ElseIf _ForwardRate >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

            Private _ReverseRate As Double = 0.0#
            ''' <summary>
            ''' Follows the same negative-to--1 convention; the default of 0 counts as valid.
            ''' </summary>
            Public Property ReverseRate() As Double
                Get
                    If _ReverseRate < 0.0# Then
                        Return -1
                    End If
                    Return _ReverseRate
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _ReverseRate = -1
                    Else
                        _ReverseRate = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored reverse rate of zero or more; -1 and NaN return False.
            ''' </summary>
            Function IsReverseRateValid() As Boolean
                If _ReverseRate = Double.NaN Then
                    Return False
                ElseIf _ReverseRate >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

            ' USES_Trxn_DirIDC
            Public ReactionDirection As DirectionalIndicator = DirectionalIndicator.Forward
        End Class

        'radioactive decay. interactive
        <Serializable>
        Public Class SOIL_SVCHEM_FEHM_RXN5
            ' USES_Trxn_CompID_Reactant
            Private _Reactant As SOIL_SVCHEM_FEHMCOMP
            ''' <summary>
            ''' Reactant and Product start as Nothing until assigned.
            ''' </summary>
            Public Property Reactant() As SOIL_SVCHEM_FEHMCOMP
                Get
                    Return _Reactant
                End Get
                Set(value As SOIL_SVCHEM_FEHMCOMP)
                    _Reactant = value
                End Set
            End Property
            ' USES_Trxn_CompID_Product
            Private _Product As SOIL_SVCHEM_FEHMCOMP
            Public Property Product() As SOIL_SVCHEM_FEHMCOMP
                Get
                    Return _Product
                End Get
                Set(value As SOIL_SVCHEM_FEHMCOMP)
                    _Product = value
                End Set
            End Property

            ' USES_Trxn_Rxn_5_HalfLife
            Private _HalfLife As Double = 0.0#
            ''' <summary>
            ''' Negative input is stored as -1; the default of 0 is accepted as valid by
            ''' IsHalfLifeValid.
            ''' </summary>
            Public Property HalfLife() As Double
                Get
                    If _HalfLife < 0.0# Then
                        Return -1
                    End If
                    Return _HalfLife
                End Get
                Set(value As Double)
                    If value < 0.0# Then
                        _HalfLife = -1
                    Else
                        _HalfLife = value
                    End If
                End Set
            End Property

            ''' <summary>
            ''' True for a stored half-life of zero or more, including 0; -1 and NaN return False.
            ''' </summary>
            Public Function IsHalfLifeValid() As Boolean
                If _HalfLife = Double.NaN Then
                    Return False
                ElseIf _HalfLife >= 0.0# Then
                    Return True
                End If
                Return False
            End Function

        End Class

        ''' <summary>
        ''' Holds only a list of reactant components and has no rate or coefficient parameters.
        ''' </summary>
        <Serializable>
        Public Class SOIL_SVCHEM_FEHM_GROUP
            'group sorption: USES_Trxn_CompID_Reactant		260 – 299
            Private _Reactant As New List(Of SOIL_SVCHEM_FEHMCOMP)
            Public Property Reactant() As List(Of SOIL_SVCHEM_FEHMCOMP)
                Get
                    ' Assigning Nothing is allowed, but the next read replaces it with a new empty
                    ' list, so callers can add to Reactant without a null check.
                    If _Reactant Is Nothing Then
                        _Reactant = New List(Of SOIL_SVCHEM_FEHMCOMP)
                    End If
                    Return _Reactant
                End Get
                Set(value As List(Of SOIL_SVCHEM_FEHMCOMP))
                    _Reactant = value
                End Set
            End Property
        End Class

    End Class
End Namespace
