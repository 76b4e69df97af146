Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
    ''' <summary>
    ''' Material defaults: unit weight 20.0, steel, elastic modulus 0.0. IsEMValid stays False until
    ''' a positive modulus is set.
    ''' </summary>
    <Serializable>
    Public Class TalteTroMaterial
        Implements ICloneable

        ''' <summary>
        ''' Unit weight, material type and modulus are stored unchecked by their setters; callers
        ''' test validity through IsUnitWeightValid and IsEMValid instead.
        ''' </summary>
        Private _UnitWeight As Double = 20.0
        Private _MaterialType As PILE_MATERIAL_TYPE = PILE_MATERIAL_TYPE.STEEL
        Private _ElasticModulus As Double = 0.0

        Public Property UnitWeight() As Double
            Get
                Return _UnitWeight
            End Get
            Set(value As Double)
                _UnitWeight = value
            End Set
        End Property

        Public Function IsUnitWeightValid() As Boolean
            ' Zero, negative values and NaN all fail, while positive infinity passes because it is
            ' greater than zero and not NaN.
            Return (_UnitWeight > 0 AndAlso Not Double.IsNaN(_UnitWeight))
        End Function

        Public Property MaterialType() As PILE_MATERIAL_TYPE
            Get
                Return _MaterialType
            End Get
            Set(value As PILE_MATERIAL_TYPE)
                _MaterialType = value
            End Set
        End Property

        Public Property ElasticModulus() As Double
            Get
                Return _ElasticModulus
            End Get
            Set(value As Double)
                ' Any value is accepted here, so setting -5 keeps IsEMValid False until a positive
                ' modulus replaces it.
                _ElasticModulus = value
            End Set
        End Property

        Public Function IsEMValid() As Boolean
            Return (_ElasticModulus > 0 AndAlso Not Double.IsNaN(_ElasticModulus))
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy is cast to TalteTroMaterial but returned through the ICloneable signature
            ' as Object, so callers must cast it again.
            Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), TalteTroMaterial)
        End Function

        ''' <summary>
        ''' An unnamed value shows an error box and returns "".
        ''' </summary>
        Public Shared Function GetMaterialName(ByVal theID As PILE_MATERIAL_TYPE) As String
            Dim theMethodName As String
            ' Each named member maps to a display label; for example, STEEL_REINFORCED_CONCRETE
            ' (3) yields "Steel Reinforced Concrete", while a value converted from 0 or 4 reaches
            ' Case Else.
            Select Case (theID)
                Case PILE_MATERIAL_TYPE.STEEL
                    theMethodName = "Steel"
                Case PILE_MATERIAL_TYPE.TIMBER
                    theMethodName = "Timber"
                Case PILE_MATERIAL_TYPE.STEEL_REINFORCED_CONCRETE
                    theMethodName = "Steel Reinforced Concrete"
                Case Else
                    ' The dialog is modal, so GetMaterialName returns only after the user closes
                    ' it.
                    MessageBox.Show("WrongMethodID", "GetMaterialName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theMethodName = ""
            End Select
            Return theMethodName
        End Function

        ''' <summary>
        ''' The default material STEEL is 2, not the lowest value. A zeroed field is 0, which
        ''' matches no member.
        ''' </summary>
        <Serializable>
        Public Enum PILE_MATERIAL_TYPE
            ''' <summary>
            ''' Members are stored as their integer values, so renumbering them would change what
            ''' earlier serialized objects read back as.
            ''' </summary>
            TIMBER = 1
            STEEL = 2
            STEEL_REINFORCED_CONCRETE = 3
        End Enum
    End Class
End Namespace
