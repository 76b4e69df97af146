' Describes a pile's geometry: cross-section type, head constraint, length, diameter, wall
' thickness, a coefficient and a head offset. It can also hold a list of user-defined segments,
' each with its own length, diameter and thickness. The constructor sets the enum fields to
' CIRCULAR and FREE_HEAD, and the numeric fields start at 0 except Coeff, which starts at 1.
' Shared name functions turn the enum values into display text and show an error message box for
' values they do not handle. Clone copies the object through the shared utility.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
    <Serializable>
    Public Class TalteTroGeometry
        Implements ICloneable

        Private _pile_type As PILE_GEOMETRY_TYPE
        Private _headConstraint As PILE_HEAD_CONSTRAINT

        Private _length As Double = 0.0
        Private _diameter As Double = 0.0
        Private _thickness As Double = 0.0
        Private _coeff As Double = 1.0#
        Private _head_offset As Double = 0.0#
        Private _user_defined As Boolean = False

        Sub New()
            Initialize()
        End Sub

        ''' <summary>
        ''' PILE_GEOMETRY_TYPE starts at 1, so without this step PileType would hold 0. That value
        ''' is no named member and would make GetTypeName show its error box.
        ''' </summary>
        Private Sub Initialize()
            PileType = PILE_GEOMETRY_TYPE.CIRCULAR
            HeadConstraint = PILE_HEAD_CONSTRAINT.FREE_HEAD
        End Sub

        Public Property Length() As Double
            Get
                Return _length
            End Get
            Set(value As Double)
                _length = value
            End Set
        End Property

        Public Property Diameter() As Double
            Get
                Return _diameter
            End Get
            Set(value As Double)
                _diameter = value
            End Set
        End Property

        Public Property Thickness() As Double
            Get
                Return _thickness
            End Get
            Set(value As Double)
                _thickness = value
            End Set
        End Property

        Public Property Coeff() As Double
            Get
                Return _coeff
            End Get
            Set(value As Double)
                _coeff = value
            End Set
        End Property

        Public Property Head_offset() As Double
            Get
                Return _head_offset
            End Get
            Set(value As Double)
                _head_offset = value
            End Set
        End Property

        Public Property PileType() As PILE_GEOMETRY_TYPE
            Get
                Return _pile_type
            End Get
            Set(value As PILE_GEOMETRY_TYPE)
                _pile_type = value
            End Set
        End Property

        Public Property HeadConstraint() As PILE_HEAD_CONSTRAINT
            Get
                Return _headConstraint
            End Get
            Set(value As PILE_HEAD_CONSTRAINT)
                _headConstraint = value
            End Set
        End Property
        ''' <summary>
        ''' User_Defined is a separate flag and is not tied to whether UserDefined_Geometry has
        ''' entries. The scalar Length, Diameter and Thickness keep their values either way.
        ''' </summary>
        Public Property User_Defined() As Boolean
            Get
                Return _user_defined
            End Get
            Set(value As Boolean)
                _user_defined = value
            End Set
        End Property

        ''' <summary>
        ''' The list starts empty rather than Nothing, but the setter accepts any list. Its items
        ''' are structures held by value, so changing one means reading it, editing the copy and
        ''' storing it back at the same index.
        ''' </summary>
        Private _userdefined_geometry As New List(Of USERDEFINED_PILE_GEOMETRY)
        Public Property UserDefined_Geometry() As List(Of USERDEFINED_PILE_GEOMETRY)
            Get
                Return _userdefined_geometry
            End Get
            Set(value As List(Of USERDEFINED_PILE_GEOMETRY))
                _userdefined_geometry = value
            End Set
        End Property


        ''' <summary>
        ''' Returns the upper-case type name. For an unknown value, it first shows a modal error box
        ''' titled GetSettlementCurve with the text WrongSettlementCurve, and then returns an empty
        ''' string.
        ''' </summary>
        Public Shared Function GetTypeName(ByVal theID As PILE_GEOMETRY_TYPE) As String
            Dim theCurveName As String
            Select Case (theID)
                Case PILE_GEOMETRY_TYPE.CIRCULAR
                    theCurveName = "CIRCULAR"
                Case PILE_GEOMETRY_TYPE.SQUARE
                    theCurveName = "SQUARE"
                Case PILE_GEOMETRY_TYPE.PIPE
                    theCurveName = "PIPE"
                Case Else
                    MessageBox.Show("WrongSettlementCurve", "GetSettlementCurve", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theCurveName = ""
            End Select
            Return theCurveName
        End Function

        ''' <summary>
        ''' Follows the same pattern for the head constraint and shows the same error box text and
        ''' title when the value is unknown.
        ''' </summary>
        Public Shared Function GetHeadConstraintName(ByVal theID As PILE_HEAD_CONSTRAINT) As String
            Dim theCName As String
            Select Case (theID)
                Case PILE_HEAD_CONSTRAINT.FREE_HEAD
                    theCName = "Free Head"
                Case PILE_HEAD_CONSTRAINT.FIXED_HEAD
                    theCName = "Fixed Head"
                Case Else
                    MessageBox.Show("WrongSettlementCurve", "GetSettlementCurve", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    theCName = ""
            End Select
            Return theCName
        End Function

        Public Function Clone() As Object Implements ICloneable.Clone
            Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), TalteTroGeometry)
        End Function

        <Serializable>
        Public Enum PILE_GEOMETRY_TYPE
            CIRCULAR = 1
            SQUARE = 2
            PIPE = 3
        End Enum

        <Serializable>
        Public Enum PILE_HEAD_CONSTRAINT
            FREE_HEAD = 0
            FIXED_HEAD = 1
        End Enum

        <Serializable>
        Public Structure USERDEFINED_PILE_GEOMETRY
            Dim Length As Double
            Dim Diameter As Double
            Dim Thickness As Double
        End Structure

    End Class
End Namespace
