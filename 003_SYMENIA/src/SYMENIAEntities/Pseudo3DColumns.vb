' Models a grid of vertical columns as a selectable, ray-traceable scene entity. Each column has a
' top point and a depth measured straight down along Z, and it is identified by its grid indices.
' RebuildGeometryCache turns the column list into a bounding box, per-column selection slots and
' one segment per column in the cell tree, using the column's list index as its cell id. Copying
' goes through MemberCopy, which deep-clones the column list; Clone and DeepCopy both use it.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities


Public Class Pseudo3DColumns
    Inherits FilledEntity
    Implements CloneExtensions.IDeepCopy

    Public Class Column
        Public Top As Vec3
        Public Depth As Double
        Public ReadOnly Property Id As String
            Get
                ' Built from the grid indices, e.g. ix = 3 and iy = 7 give "3-7".
                Return $"{ix}-{iy}"
            End Get
        End Property
        Public ix As Integer
        Public iy As Integer
        Sub New(top As Vec3, depth As Double, ix As Integer, iy As Integer)
            Me.Top = top
            Me.Depth = depth
            Me.ix = ix
            Me.iy = iy
        End Sub
    End Class

    Public Columns As New List(Of Column)

    Public Sub New()
        MyBase.New(70044, TypeName)
        ShowLines = True
        LineKey = 194
        PointKey = 400
        SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = True
    End Sub

    ''' <summary>
    ''' Runs the base rebuild first and then resets the ray-trace data before adding segments. The
    ''' base rebuild, the reset and the segment step always go in that order.
    ''' </summary>
    Public Overrides Sub RebuildGeometryCache()
        MyBase.RebuildGeometryCache()
        internalBoundingBox = New BoundingBox3d()
        For Each col In Columns
            internalBoundingBox.Combine(col.Top)
            ' Bottom of the column, e.g. a top at Z = 10 with depth 4 adds a point at Z = 6.
            internalBoundingBox.Combine(New Vec3(col.Top.X, col.Top.Y, col.Top.Z - col.Depth))
        Next
        ' One selection slot per column, treating each column as a cell.
        ResizeSelectionArrays(0, 0, Columns.Count)
        ResetRtcData()
        For i = 0 To Columns.Count - 1
            Dim col = Columns(i)
            ' The segment id is the column's list index, so a hit on cell i refers to Columns(i).
            cellTree.AddSegment(CULng(i), col.Top, New Vec3(col.Top.X, col.Top.Y, col.Top.Z - col.Depth))
        Next
    End Sub

    Public Const TypeName = "Pseudo 3D Columns"
    Public Const TypeNamePlural = "Pseudo 3D Columns"


    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)
        ' Works on a clone so the caller's config is not changed by the overrides below.
        Dim myConfig = config.DeepClone(False)
        myConfig.alphaThreshold = 0
        myConfig.checkFrustumInCells = True
        Return MyBase.QueryRayTraceCache(myConfig, origin, direction, frustum)
    End Function

    Public Overrides Function SelectEntireObjectAsCells() As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property EntityTypeName As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeNamePlural As String
        Get
            Return TypeNamePlural
        End Get
    End Property

    Public Overrides Sub MemberCopy(entity As EntityBase)
        MyBase.MemberCopy(entity)
        Dim ent = CType(entity, Pseudo3DColumns)
        ' Deep-clones the column list so the copy can move or edit columns without affecting the
        ' source entity.
        Columns = ent.Columns.DeepClone(False)
    End Sub

    Public Overloads Overrides Function Clone() As EntityBase
        Dim ent As New Pseudo3DColumns()
        ent.MemberCopy(Me)
        Return ent
    End Function

    Public Function DeepCopy() As Object Implements CloneExtensions.IDeepCopy.DeepCopy
        Return Clone()
    End Function
End Class
End Namespace
