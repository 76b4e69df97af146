' Points to a surface either by entity key (key ≥ 0) or by a fixed constant (key < 0); equality,
' `ToString`, `FriendlyName` and `Description` follow that split. `GenerateGrid` and
' `GetInterpolatedElevation` branch on whether a `GeometryNode` reference is attached, so a key
' without a resolved node falls back to the constant there. Changes to `Key` or `Constant` set
' `_notSaved`, which `MarkAsSaved` clears.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities

    <Serializable()> _
    Public Class GeometryNodeKeyData

        ''' <summary>
        ''' Starts True, so a new instance reports that it needs saving.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Any negative key selects constant mode; -1 is the default.
        ''' </summary>
        Private _key As Integer = -1 'unique key tied to a geometry node
        Private _constant As Double = 0.0 'Or could simply be a constant
        ''' <summary>
        ''' Not serialized; `GenerateGrid` and elevation lookups depend on it being assigned after
        ''' load.
        ''' </summary>
        Private _geometryNode As GeometryNode = Nothing

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Key-only construction leaves the constant at 0.
        ''' </summary>
        Public Sub New(ByVal key As Integer)
            _key = key
        End Sub

        ''' <summary>
        ''' Constant-only construction leaves the key at -1, i.e. constant mode.
        ''' </summary>
        Public Sub New(ByVal constant As Double)
            _constant = constant
        End Sub

        ''' <summary>
        ''' `_notSaved` is not copied, so the copy starts as needing saving.
        ''' </summary>
        Public Sub New(ByVal s As GeometryNodeKeyData)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Constant mode prints three decimals, e.g. 12.3456 as "12.346". With a node attached it
        ''' gives the quoted name followed by the key in braces.
        ''' </summary>
        Public Overrides Function ToString() As String
            If _key < 0 Then
                Return String.Format("{0:F3}", _constant)
            Else
                If GeometryNode Is Nothing Then
                    Return "{" & _key.ToString() & "}"
                Else
                    Return """" & GeometryNode.Name & """ {" & _key.ToString() & "}"
                End If
            End If
        End Function

        ''' <summary>
        ''' Like `ToString`, but with a node attached it gives the bare node name without the key.
        ''' </summary>
        Public Function FriendlyName() As String
            If _key < 0 Then
                Return String.Format("{0:F3}", _constant)
            Else
                If GeometryNode Is Nothing Then
                    Return "{" & _key.ToString() & "}"
                Else
                    Return GeometryNode.Name
                End If
            End If
        End Function

        <XmlAttribute()>
        Public Property Key As Integer
            Get
                Return _key
            End Get
            Set(ByVal value As Integer)
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If
            End Set
        End Property

        <XmlAttribute()>
        Public Property Constant As Double
            Get
                Return _constant
            End Get
            Set(ByVal value As Double)
                If _constant <> value Then
                    _constant = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Assigning a node does not mark the object as needing saving.
        ''' </summary>
        <XmlIgnore()>
        Public Property GeometryNode As GeometryNode
            Get
                Return _geometryNode
            End Get
            Set(ByVal value As GeometryNode)
                _geometryNode = value
            End Set
        End Property

        ''' <summary>
        ''' AndAlso binds tighter than OrElse. Two constants are equal when their constants match;
        ''' keyed objects are equal when their keys match, whatever their constants or nodes.
        ''' Example: key 5 with constant 1 equals key 5 with constant 2.
        ''' </summary>
        Public Shared Operator =(ByVal l As GeometryNodeKeyData, ByVal r As GeometryNodeKeyData) As Boolean
            If l Is r Then Return True
            If l Is Nothing OrElse r Is Nothing Then Return False

            If l.Key < 0 AndAlso r.Key < 0 AndAlso l.Constant = r.Constant OrElse l.Key >= 0 AndAlso l.Key = r.Key Then Return True

            Return False
        End Operator

        Public Shared Operator <>(ByVal val1 As GeometryNodeKeyData, ByVal val2 As GeometryNodeKeyData) As Boolean
            Return Not val1 = val2
        End Operator

        ''' <summary>
        ''' Resolves the key through the data source; when no entity matches, it returns the key
        ''' number as text.
        ''' </summary>
        Public Function Description(ByVal source As SYMENIADataSource) As String
            If _key < 0 Then
                Return String.Format("{0:F3}", _constant)
            Else
                Dim e As EntityBase = source.EntityFromKey(_key)
                If e Is Nothing Then
                    Return _key.ToString
                Else
                    Return e.Name
                End If
            End If
        End Function

#Region "IGeometryNode members"

        ''' <summary>
        ''' With no node it builds a constant surface. Mesh nodes pass points and indexes directly,
        ''' or derive them from raw points with a 1e-9 tolerance when not indexed. Grid nodes copy
        ''' their X, Y and Z arrays. Other data types keep the new grid's default option.
        ''' </summary>
        Public Function GenerateGrid() As Gridd
            Dim _new As New Gridd()
            If _geometryNode Is Nothing Then
                _new.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                _new.SurfaceConstant = _constant
            Else
                If _geometryNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                    _new.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                    If _geometryNode.IsIndexedMesh Then
                        _new.MeshNodes = _geometryNode.PointsCurrent
                        _new.MeshIndexes = _geometryNode.MeshCurrent
                    Else
                        Dim meshNodes As Polygon3d = Nothing
                        Dim meshPts As List(Of Integer) = Nothing
                        Algorithms.Miscellaneous.GetMeshNodesAndIndexes(_geometryNode.PointsCurrent, meshNodes, meshPts, 0.000000001)
                        _new.MeshNodes = meshNodes
                        _new.MeshIndexes = meshPts
                    End If
                ElseIf _geometryNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID Then
                    _new.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                    _new.X = _geometryNode.GridXCurrent.ToArray
                    _new.Y = _geometryNode.GridYCurrent.ToArray
                    _new.Z = _geometryNode.GridZCurrent.ToArray
                End If
            End If
            ' The cache is cleared after `Validate`, so the returned grid holds no stored polygon
            ' intersections.
            _new.Validate()

            ' invalidate the cache in new
            _new.ClearPolygonIntersections()

            Return _new
        End Function

        ''' <summary>
        ''' Delegates to the node when attached, otherwise returns the constant at every point.
        ''' </summary>
        Public Function GetInterpolatedElevation(ByVal x As Double, ByVal y As Double, Optional ByVal bilinear As Boolean = False) As Double
            If GeometryNode IsNot Nothing Then
                Return GeometryNode.GetInterpolatedElevation(x, y, bilinear)
            Else
                Return Constant
            End If
        End Function

        ''' <summary>
        ''' `Vector2d` overload with the same fallback to the constant.
        ''' </summary>
        Public Function GetInterpolatedElevation(ByVal v As Vector2d, Optional ByVal bilinear As Boolean = False) As Double
            If GeometryNode IsNot Nothing Then
                Return GeometryNode.GetInterpolatedElevation(v.X, v.Y, bilinear)
            Else
                Return Constant
            End If
        End Function

#End Region 'IGeometryNode members

#Region "INotSaved members"

        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

#End Region 'INotSaved members

#Region "IMemberCopy members"

        ''' <summary>
        ''' Copies key, constant and node reference but not `_notSaved`; the node object is shared,
        ''' not duplicated. `DirectCast` throws `InvalidCastException` for another type.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim kd As GeometryNodeKeyData = DirectCast(obj, GeometryNodeKeyData)

                Me._key = kd._key
                Me._constant = kd._constant
                Me._geometryNode = kd._geometryNode
            End If
        End Sub

#End Region 'IMemberCopy members

#Region "IValidate members"

        Public Overridable Sub Validate()

        End Sub
#End Region 'IValidate members

    End Class

End Namespace
