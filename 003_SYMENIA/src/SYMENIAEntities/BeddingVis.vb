' A filled entity named "Bedding" that holds a 3D regular grid along with a 2D rotation origin and
' angle. The key-and-name constructor sets a fixed line key and disables selection. Clone starts
' from an empty instance and fills it through MemberCopy.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry.Vector3d
Imports SYMENIA.CalroTec.Importers

Namespace SYMENIAEntities
    Public Class BeddingVis
        Inherits FilledEntity

#Region "Public Fields"
        Public Grid As SVCommon.Geometry.RegularGrid3

        Public RotationOrigin As SVCommon.Geometry.Vector2d
        Public RotationAngle As Double
#End Region

#Region "Constructor"

        Public Sub New()

        End Sub

        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)
            ' This is assigned after MyBase.New returns, so it replaces any line key the base
            ' constructor may have set.
            Me.LineKey = 143

            DisableAllSelection()
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' The name of the entity type
        ''' </summary>
        ''' <rev>1906.08 Changed from Const to Property.</rev>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return "Bedding"
            End Get
        End Property

        ''' <summary>
        ''' The plural name of the entity type
        ''' </summary>
        ''' <rev>1906.08 Changed from Const to Property.</rev>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return "Beddings"
            End Get
        End Property

#End Region

#Region "Overrides"
        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)

            ' DirectCast throws InvalidCastException when the argument is not a BeddingVis.
            With DirectCast(entity, BeddingVis)
                Me.Grid = .Grid
                Me.RotationAngle = .RotationAngle
                ' RotationOrigin goes through the Vector2d constructor, while Grid above is
                ' assigned directly.
                Me.RotationOrigin = New SVCommon.Geometry.Vector2d(.RotationOrigin)
            End With
        End Sub

        Public Overrides Function Clone() As EntityBase
            ' The parameterless constructor skips the line key and selection setup, so whatever
            ' the clone holds comes from MemberCopy alone.
            Dim ent As BeddingVis = New BeddingVis
            ent.MemberCopy(Me)
            Return ent
        End Function
#End Region
    End Class
End Namespace
