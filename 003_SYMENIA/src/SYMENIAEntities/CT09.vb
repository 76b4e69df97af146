' A serializable entity with a 2D position and mudline and bottom elevations, which stay NaN until
' assigned. CSV rows are read into the nested CsvProxy. Its Make builds a CT09 under a
' caller-supplied key, copies the ID, position and elevations, then rebuilds the geometry cache.
' Each rebuild ends with selection disabled. DeepCopy and Clone both create an empty CT09 and fill
' it through MemberCopy.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry.Vector2d
Imports SYMENIA.CalroTec.Importers

Namespace SYMENIAEntities
    <Serializable>
    Public Class CT09
        Inherits EntityBase
        Implements SVCommon.Extensions.CloneExtensions.IDeepCopy

        Public Const TypeName As String = "ConeTec CT09"
        Public Const TypeNamePlural As String = "ConeTec CT09s"

#Region "Public Fields"
        Public Position As SVCommon.Geometry.Vector2d
        ''' <summary>
        ''' NaN marks an elevation that has not been set. NaN is unequal even to itself, so tests
        ''' must use Double.IsNaN rather than =.
        ''' </summary>
        Public MudlineZ As Double = Double.NaN
        Public BottomZ As Double = Double.NaN
#End Region

#Region "Constructor"

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Only Key is set here. Name, position and elevations are left to the caller, as
        ''' CsvProxy.Make does.
        ''' </summary>
        Public Sub New(key As Integer)
            Me.Key = key
        End Sub

#End Region

#Region "Overides"

        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()
            ' This runs after the base rebuild, so any selection that the base rebuild turns on is
            ' switched off again on every rebuild.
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
                Return TypeName
            End Get
        End Property

        ''' <summary>
        ''' The plural name of the entity type
        ''' </summary>
        ''' <rev>1906.08 Changed from Const to Property.</rev>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' DeepCopy returns Clone's result, so the copy is only as deep as MemberCopy makes it.
        ''' </summary>
        Public Function DeepCopy() As Object Implements SVCommon.Extensions.CloneExtensions.IDeepCopy.DeepCopy
            Return Me.Clone
        End Function

        Public Overrides Function Clone() As EntityBase
            Dim ent As CT09 = New CT09
            ent.MemberCopy(Me)
            Return ent
        End Function

        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)

            ' DirectCast throws InvalidCastException when the argument is not a CT09.
            With DirectCast(entity, CT09)
                Me.Position = New SVCommon.Geometry.Vector2d(.Position)
                Me.MudlineZ = .MudlineZ
                Me.BottomZ = .BottomZ
            End With
        End Sub
#End Region

#Region "Import"

        Public Class CsvProxy
            Implements SVCommon.Importers.IEntityFromProxy

            ''' <summary>
            ''' The "ID" column becomes the entity's Name in Make, not its Key.
            ''' </summary>
            <Importers.CsvImportField("ID", FriendlyName:="ID", Description:="Sounding ID")>
            Public Id As String

            <CsvImportField("PosX", FriendlyName:="Easting", Description:="Easting Coordinate")>
            Public X As Double

            <CsvImportField("PosY", FriendlyName:="Northing", Description:="Northing Coordinate")>
            Public Y As Double

            ''' <summary>
            ''' Both elevation fields start as NaN, so a row the importer leaves unset still
            ''' produces an absent elevation rather than zero.
            ''' </summary>
            <CsvImportField("Mudline", FriendlyName:="Mudline Elevation", Description:="Elevation of mudline from sonar")>
            Public MudlineZ As Double = Double.NaN

            <CsvImportField("Bottom", FriendlyName:="Bottom Elevation", Description:="Elevation at hard bottom")>
            Public BottomZ As Double = Double.NaN

            ''' <summary>
            ''' The key comes from the caller, so each proxy can be turned into a CT09 under any
            ''' key.
            ''' </summary>
            Public Function Make(key As Integer) As EntityBase Implements IEntityFromProxy.Make
                Dim sounding As CT09 = New CT09(key)
                sounding.Position = New SVCommon.Geometry.Vector2d(X, Y)
                sounding.Name = Id
                sounding.MudlineZ = MudlineZ
                sounding.BottomZ = BottomZ
                ' The rebuild comes last, after position and elevations are assigned, so the cache
                ' reflects the final values and selection ends up disabled.
                sounding.RebuildGeometryCache()
                Return sounding
            End Function
        End Class

#End Region
    End Class


End Namespace
