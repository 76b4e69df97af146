Option Strict Off

Imports SYMENIA.GFX
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities

    ''' <summary>
    ''' A material volume mesh. SoilKey links it to a soil, and it answers point-inside and
    ''' vertical-line queries against Mesh.
    ''' </summary>
    <Serializable>
    Public Class MaterialMesh
        Inherits FilledEntity
        Implements IDeepCopy

        Public Const TypeName As String = "Material Volume Mesh"
        Public Const TypeNamePlural As String = "Material Volume Meshes"

        ''' <summary>
        ''' For BSP entities, this points to the actual geometry.
        ''' </summary>
        Public Mesh As Mesh
        Public Enabled As Boolean = True

        ''' <summary>
        ''' GFX data for custom rendering of the current CoordSys
        ''' </summary>
        ''' <remarks></remarks>
        <Xml.Serialization.XmlIgnore>
        Public GfxCache As MeshIntermediateCache

        ''' <summary>
        ''' This material model makes up the bulk part of the estimated subsurface.
        ''' </summary>
        Public SoilKey As Integer = -1

        ''' <summary>
        ''' If false, renderer will not even build RTC data.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public EnableDisplay As Boolean = True

        ''' <summary>
        ''' If false, SelectionManager will skip this mesh.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public EnableQuery As Boolean = False

        ''' <summary>
        ''' This is built either in RebuildGeometryCache when EnableQuery is set, or lazily by the
        ''' first vertical query.
        ''' </summary>
        Private _meshQuery As CytaDex.VolumeMeshQueryCache

        Public Sub New()
        End Sub

        Public Sub New(ByVal key As Integer)
            MyBase.New(key, "MaterialMesh" & key)

            ShowLines = False
            LineKey = 143
        End Sub

        ''' <summary>
        ''' Mesh must be set before this runs, because the bounds are taken from it whether or not
        ''' display or query is enabled.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            DisableAllSelection()
            SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True

            UsePaletteColor = False

            MyBase.RebuildGeometryCache()

            If EnableDisplay Then
                If GfxCache IsNot Nothing Then GfxCache.Dispose()
                GfxCache = New MeshIntermediateCache(Mesh)
                GfxCache.Cache()
            End If

            If EnableQuery Then
                If _meshQuery IsNot Nothing Then _meshQuery.Dispose()
                _meshQuery = New CytaDex.VolumeMeshQueryCache(Mesh)
            End If

            '  set the bounding area
            Dim bnd As ManagedGeometry.AABB3d = Mesh.CalcBounds()
            ' AABB3d is unpacked into BoundingBox3d in min/max pairs per axis: X, then Y, then Z.
            internalBoundingBox = New BoundingBox3d(bnd.MinX, bnd.MaxX, bnd.MinY, bnd.MaxY, bnd.MinZ, bnd.MaxZ)

            ' render the mesh
            ResetRtcData()
            If EnableDisplay Then
                BuildMeshRtc(Mesh, pointsTree, objectTree, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Vertical upward intersection sorted highest to lowest.
        ''' Filters out duplicates (low likelihood of two nearly-vertical z+ & z- intersections).
        ''' </summary>
        Public Function FindVerticalIntersections(ByVal x As Double, ByVal y As Double) As List(Of Double)
            ' When EnableQuery is False, the cache is built here on first use and kept for later
            ' calls.
            If _meshQuery Is Nothing Then
                _meshQuery = New CytaDex.VolumeMeshQueryCache(Mesh)
            End If
            Return _meshQuery.FindVerticalIntersections(x, y)
        End Function

        Public Function PointInside(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Boolean
            Dim list As List(Of Double) = FindVerticalIntersections(x, y)
            ' With fewer than two crossings, the vertical line never both enters and leaves the
            ' volume, so the point is outside.
            If list.Count < 2 Then Return False

            Dim inside As Boolean = False

            ' For an odd crossing count, a name ending in "below" drops the last entry and one
            ' ending in "above" drops the first. Any other name keeps the odd list.
            If list.Count Mod 2 <> 0 Then
                If Name.EndsWith("below") Then
                    list.RemoveAt(list.Count - 1)
                ElseIf Name.EndsWith("above") Then
                    list.RemoveAt(0)
                End If
            End If

            ' The crossings are walked lowest first. Each crossing at or below z flips the state,
            ' with a 1 mm tolerance, and the first crossing above z ends the walk. For example,
            ' crossings 10 then 20 with z = 15: 10 flips the state to inside, then 20 returns True.
            list.Reverse()
            For Each linez As Double In list
                If linez <= z + 0.001 Then
                    inside = Not inside
                Else
                    Return inside
                End If
            Next
        End Function

        Public Sub GetMeshFromGeometryNode(ByVal gn As GeometryNode)
            '  convert node data to GFX meshes

            Dim polygon As Polygon3d = Nothing
            Dim indices As List(Of Integer) = Nothing

            ' AsMeshData fills polygon and indices through its ByRef arguments.
            gn.AsMeshData(polygon, indices, True)

            ' MakeMesh reports the index of the bad element of its mesh validation through this
            ' argument.
            Dim dummy As Integer = -1
            Mesh = General.MakeMesh(polygon, indices, dummy)

            If gn.IsIndexedMesh Then
                ' Every time we read a mesh, the bad index is reset to the meaningless -1.
                ' We save the bad index result of our mesh validation here since our convert 
                ' to FCT automatically arrives here.
                gn.BadMeshIndex = dummy
            End If
        End Sub

        Public Function IsClosedInXY(Optional ByRef boundaryIndices As Indices = Nothing) As Boolean
            ' The boundary is made of edges used by only one triangle. An empty boundary means the
            ' mesh has no open edges, so it counts as closed.
            boundaryIndices = New Indices(CytaDex.WireframeIndexCalculator.ExtractBoundaryIndices(Mesh.Inds.I))
            If boundaryIndices.Count = 0 Then Return True

            'Check that they're all in the same plane.
            Dim boundaryPlane As Plane = New Plane(Mesh.Points(boundaryIndices.First), Mesh.Points(boundaryIndices(boundaryIndices.Count \ 2)), Mesh.Points(boundaryIndices(boundaryIndices.Count \ 3)))
            ' The open boundary is allowed only on a vertical plane, meaning the normal has no Z
            ' component within 0.001.
            If Math.Abs(boundaryPlane.Normal.Z) > 0.001 Then Return False
            For i As Integer = 0 To boundaryIndices.Count - 1
                'Bail out if a point is more than one millimetre away from the boundary plane.
                If boundaryPlane.DistanceTo(Mesh.Points(boundaryIndices(i))) > 0.001 Then Return False
            Next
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

#Region "IDeepCopy"
        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return Clone()
        End Function

        Public Overrides Function Clone() As EntityBase
            Dim entity As New MaterialMesh
            entity.MemberCopy(Me)
            Return entity
        End Function

        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            ' This guard keeps a self-copy from replacing Mesh with a copy of itself.
            If entity Is Me Then Return

            MyBase.MemberCopy(entity)
            Dim t As MaterialMesh = CType(entity, MaterialMesh)

            Mesh = New Mesh(t.Mesh)
            EnableDisplay = t.EnableDisplay
            EnableQuery = t.EnableQuery
            SoilKey = t.SoilKey

            Enabled = t.Enabled
            ' The query cache is not shared with the source; the copy builds its own on the first
            ' vertical query.
            If _meshQuery IsNot Nothing Then _meshQuery.Dispose()
            _meshQuery = Nothing
        End Sub
#End Region

        Public Overrides Function ToString() As String
            Return "MVM: " & Name & " (" & Key.ToString() & ") - Soil " & SoilKey.ToString
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' The caches are released only on the first call. The base Dispose is still called every
        ''' time.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    If GfxCache IsNot Nothing Then GfxCache.Dispose()
                    GfxCache = Nothing

                    If _meshQuery IsNot Nothing Then _meshQuery.Dispose()
                    _meshQuery = Nothing
                End If
            End If
            disposedValue = True
            MyBase.Dispose(disposing)
        End Sub
#End Region

    End Class

End Namespace
