' Wraps one zone of finite-element mesh data as a filled, drawable entity and turns its nodes and
' elements into lookup structures for display and picking. RebuildGeometryCache is the main path.
' It refreshes the zone's system type, bounding box, external faces and vertex data. It then fills
' triangle or tetrahedron caches from the unblanked elements and, when EnableRtc is set, a points
' tree and a cell tree whose coordinates carry deformation scaling, explosion offsets and the 1D
' band. The scaling, explosion and 1D setters only store values that the next rebuild reads.
' Contour levels are kept per variable in a local and a global list of ContourVariableInformation,
' chosen by UseLocalContourSettings and persisted to XML as strings.
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels
Imports System.Drawing
Imports System.Xml.Serialization
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports CytaDex

Namespace SYMENIAEntities
    ''' <summary>
    ''' Holds the zone, its display flags and its contour data. The four mesh caches are
    ''' NonSerialized and are rebuilt rather than persisted, so after loading they stay Nothing
    ''' until RebuildGeometryCache runs.
    ''' </summary>
    <Serializable>
    Public Class ZoneNode
        Inherits FilledEntity

        ''' <summary>
        ''' Returned by EntityTypeName and EntityTypeNamePlural, so every instance reports the same
        ''' type label.
        ''' </summary>
        Public Const TypeName As String = "Zone Node"
        Public Const TypeNamePlural As String = "Zone Nodes"

        ''' <summary>
        ''' When True, or when the zone has no deformed coordinates, the picking trees and the
        ''' clipboard export use undeformed coordinates; False selects the deformed ones.
        ''' </summary>
        Private _useStandardData As Boolean = True
        Private _showDeformedLines As Boolean = False
        ''' <summary>
        ''' Backing flag for DoNotSerializeZone; while it is set, the Zone property hides and
        ''' refuses the zone, but code in this class keeps using _zone directly.
        ''' </summary>
        Private _doNotSerializeZone As Boolean = False
        Private _zone As SVCommon.Geometry.Zoned = Nothing
        ''' <summary>
        ''' Stays -1 until a contour variable is chosen; ToString prints it between the key and the
        ''' zone text.
        ''' </summary>
        Private _contourVariableIndex As Integer = -1
        ''' <summary>
        ''' Two parallel stores of contour levels; ExtractVariableValueList reads one or the other
        ''' depending on _useLocalContourSettings.
        ''' </summary>
        Private _perVariableLocalContourData As List(Of ContourVariableInformation)
        Private _perVariableGlobalContourData As List(Of ContourVariableInformation)
        Private _useLocalContourSettings As Boolean = False
        Private _showVariableDescriptions As Boolean = True
        ''' <summary>
        ''' Per-axis factors applied to the displacement between undeformed and deformed coordinates
        ''' when the points and cell trees are rebuilt; 1 means the deformed position is used as it
        ''' is.
        ''' </summary>
        Private _deformationScalingX As Single = 1F
        Private _deformationScalingY As Single = 1F
        Private _deformationScalingZ As Single = 1F
        ''' <summary>
        ''' Offsets added to every coordinate placed in the points and cell trees;
        ''' SetExplosionDistance either sets them or zeroes them.
        ''' </summary>
        Private _calculatedExplosionDistanceX As Double = 0
        Private _calculatedExplosionDistanceY As Double = 0
        Private _calculatedExplosionDistanceZ As Double = 0


        ''' <summary>
        ''' Cleared and refilled by RebuildGeometryCache; each stays Nothing when the zone has no
        ''' bounding box, has no deformed coordinates for the deformed variant, or has an element
        ''' type without a cache of that kind.
        ''' </summary>
        <NonSerialized>
        Private _meshTriangleCache As ElevationCache = Nothing
        <NonSerialized>
        Private _meshTriangleDeformedCache As ElevationCache = Nothing
        <NonSerialized>
        Private _meshTetrahedronCache As TetrahedronLerpCache = Nothing
        <NonSerialized>
        Private _meshTetrahedronDeformedCache As TetrahedronLerpCache = Nothing

        ''' <summary>
        ''' Center and width of the band that a one-dimensional zone is spread over on its unused
        ''' axis during RebuildGeometryCache; the defaults give a band from -0.5 to 0.5.
        ''' </summary>
        Private _center1D As Double = 0
        Private _width1D As Double = 1

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Colors come from the entity rather than the palette. Validate runs last so that the
        ''' system type, storage capacity, default keys and contour settings are ready before the
        ''' node is used.
        ''' </summary>
        Public Sub New(key As Integer, name As String, zone As SVCommon.Geometry.Zoned)
            MyBase.New(key, name)
            _zone = zone
            UsePaletteColor = False

            Validate()
        End Sub


        ''' <summary>
        ''' Example: Name "Beam", Key 7 and no chosen contour variable give "Beam" 7:-1 {zone text}.
        ''' The braces are passed as arguments because literal braces in a composite format string
        ''' would need escaping.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = ""
            If _zone Is Nothing Then
                s = "No zone data available"
            Else
                s = _zone.ToString
            End If
            Return String.Format("""{0}"" {1}:{2} {3}{4}{5}", Name, Key, _contourVariableIndex.ToString, "{", s, "}")
        End Function

        ''' <summary>
        ''' Builds an empty ZoneNode through the parameterless constructor, which skips Validate,
        ''' and fills it through MemberCopy.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim newZoneNode As New ZoneNode
            newZoneNode.MemberCopy(Me)
            Return newZoneNode
        End Function

        ''' <summary>
        ''' This setter and the other persisted setters below mark the entity as needing saving only
        ''' when the value really changes, so assigning the same value leaves the saved state alone.
        ''' </summary>
        <XmlAttribute> Public Property UseStandardData() As Boolean
            Get
                Return _useStandardData
            End Get
            Set(Value As Boolean)
                If _useStandardData <> Value Then
                    _useStandardData = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <XmlAttribute>
        Public Property ShowDeformedLines() As Boolean
            Get
                Return _showDeformedLines
            End Get
            Set(Value As Boolean)
                If _showDeformedLines <> Value Then
                    _showDeformedLines = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Not persisted itself, and changing it does not mark the entity as needing saving; it
        ''' only toggles whether Zone exposes the zone.
        ''' </summary>
        <XmlIgnore>
        Public Property DoNotSerializeZone() As Boolean
            Get
                Return _doNotSerializeZone
            End Get
            Set(value As Boolean)
                If _doNotSerializeZone <> value Then
                    _doNotSerializeZone = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The caches are read-only from outside; only RebuildGeometryCache replaces them.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property MeshTriangleCache() As ElevationCache
            Get
                Return _meshTriangleCache
            End Get
        End Property

        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property MeshTriangleDeformedCache() As ElevationCache
            Get
                Return _meshTriangleDeformedCache
            End Get
        End Property


        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property MeshTetrahedronCache() As TetrahedronLerpCache
            Get
                Return _meshTetrahedronCache
            End Get
        End Property

        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property MeshTetrahedronDeformedCache() As TetrahedronLerpCache
            Get
                Return _meshTetrahedronDeformedCache
            End Get
        End Property

        ''' <summary>
        ''' While DoNotSerializeZone is set, the getter returns Nothing and the setter silently
        ''' drops the value, which keeps the zone out of XML writing and reading. Assigning does not
        ''' compare with the old value, so every accepted set marks the entity as needing saving.
        ''' </summary>
        Public Property Zone() As SVCommon.Geometry.Zoned
            Get
                If _doNotSerializeZone Then Return Nothing
                Return _zone
            End Get
            Set(value As SVCommon.Geometry.Zoned)
                If _doNotSerializeZone Then Return
                _zone = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' No range check is made here; -1 is the value used when no variable is chosen.
        ''' </summary>
        Public Property ContourVariableIndex() As Integer
            Get
                Return _contourVariableIndex
            End Get
            Set(value As Integer)
                If _contourVariableIndex <> value Then
                    _contourVariableIndex = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        Public Property ShowVariableDescriptions() As Boolean
            Get
                Return _showVariableDescriptions
            End Get
            Set(Value As Boolean)
                If _showVariableDescriptions <> Value Then
                    _showVariableDescriptions = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Switching between the local and global lists changes which contour levels
        ''' ExtractVariableValueList returns, so the contour settings are also flagged for
        ''' recalculation.
        ''' </summary>
        Public Property UseLocalContourSettings() As Boolean
            Get
                Return _useLocalContourSettings
            End Get
            Set(value As Boolean)
                If _useLocalContourSettings <> value Then
                    _useLocalContourSettings = value
                    MarkAsNeedingSaving()
                    If ContourSettings IsNot Nothing Then
                        ContourSettings.NeedToRecalculate = True
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stores the given list reference itself; later edits made through that list do not mark
        ''' the entity as needing saving.
        ''' </summary>
        Public Property PerVariableLocalContourData() As List(Of ContourVariableInformation)
            Get
                Return _perVariableLocalContourData
            End Get
            Set(value As List(Of ContourVariableInformation))
                _perVariableLocalContourData = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Public Property PerVariableGlobalContourData() As List(Of ContourVariableInformation)
            Get
                Return _perVariableGlobalContourData
            End Get
            Set(value As List(Of ContourVariableInformation))
                _perVariableGlobalContourData = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Returns a new outer list whose items are each entry's values list, in the same order,
        ''' taken from the local list when UseLocalContourSettings is True and from the global list
        ''' otherwise. The inner lists are the stored references, so editing them edits the stored
        ''' contour levels.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore>
        Public ReadOnly Property ExtractVariableValueList() As List(Of List(Of Double))
            Get
                If _useLocalContourSettings Then
                    Dim v As New List(Of List(Of Double))(_perVariableLocalContourData.Count)
                    For i As Integer = 0 To _perVariableLocalContourData.Count - 1
                        v.Add(_perVariableLocalContourData(i).values)
                    Next
                    Return v
                Else
                    Dim v As New List(Of List(Of Double))(_perVariableGlobalContourData.Count)
                    For i As Integer = 0 To _perVariableGlobalContourData.Count - 1
                        v.Add(_perVariableGlobalContourData(i).values)
                    Next
                    Return v
                End If
            End Get
        End Property

        <XmlIgnore> Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        <XmlIgnore> Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        ''' <summary>
        ''' Only stores the factors; they take effect at the next RebuildGeometryCache, which reads
        ''' them while filling the points and cell trees.
        ''' </summary>
        Public Sub SetDeformationScaling(xScaling As Single, yScaling As Single, zScaling As Single)
            _deformationScalingX = xScaling
            _deformationScalingY = yScaling
            _deformationScalingZ = zScaling
        End Sub

        ''' <summary>
        ''' With showExplosions False all three offsets become 0, so the tree coordinates match the
        ''' zone's own coordinates; like the scaling, the offsets are read only at the next rebuild.
        ''' </summary>
        Public Sub SetExplosionDistance(showExplosions As Boolean, distanceX As Double, distanceY As Double, distanceZ As Double)
            If showExplosions = True Then
                _calculatedExplosionDistanceX = distanceX
                _calculatedExplosionDistanceY = distanceY
                _calculatedExplosionDistanceZ = distanceZ
            Else
                _calculatedExplosionDistanceX = 0
                _calculatedExplosionDistanceY = 0
                _calculatedExplosionDistanceZ = 0
            End If
        End Sub

        ''' <summary>
        ''' Takes effect at the next RebuildGeometryCache, when the band mapping for one-dimensional
        ''' zones is applied.
        ''' </summary>
        Public Sub Set1DParameters(center1D As Double, width1D As Double)
            _center1D = center1D
            _width1D = width1D
        End Sub

        ''' <summary>
        ''' The two public entry points share one routine: the first counts every node, and the
        ''' second skips nodes whose datum is blanked.
        ''' </summary>
        Public Function GetBoundingBox() As SVCommon.Geometry.BoundingBox3d
            Return GetBoundingBox(False)
        End Function

        Public Function GetValueBlankedBoundingBox() As SVCommon.Geometry.BoundingBox3d
            Return GetBoundingBox(True)
        End Function

        ''' <summary>
        ''' Grows a box node by node and includes both undeformed and deformed positions, so either
        ''' display fits inside it. The first counted node seeds the box and later nodes are
        ''' combined into it. Returns Nothing for a missing or empty zone, or when blanking is
        ''' included and every node is blanked.
        ''' </summary>
        Private Function GetBoundingBox(includeValueBlanking As Boolean) As SVCommon.Geometry.BoundingBox3d
            If _zone Is Nothing OrElse _zone.NodeCount = 0 Then Return Nothing

            Dim tempBoundingBox As SVCommon.Geometry.BoundingBox3d = Nothing

            Select Case _zone.SystemType
                ' Horizontal 1D: only X carries data, so Y is given the fixed span -1 to 1 and Z
                ' stays 0; combining points with Y 0 keeps that span.
                Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                    For i As Integer = 0 To _zone.NodeCount - 1
                        If Not includeValueBlanking OrElse Not _zone.IsDatumBlanked(i) Then
                            If tempBoundingBox Is Nothing Then
                                tempBoundingBox = New SVCommon.Geometry.BoundingBox3d(_zone.CoordinateX(i), _zone.CoordinateX(i), -1, 1, 0, 0)
                            Else
                                tempBoundingBox.Combine(_zone.CoordinateX(i), 0, 0)
                            End If

                            If _zone.HasDeformedCoordinates Then
                                tempBoundingBox.Combine(_zone.DeformedCoordinateX(i), 0, 0)
                            End If
                        End If
                    Next
                ' Vertical 1D mirrors the horizontal case with the roles of X and Y swapped.
                Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    For i As Integer = 0 To _zone.NodeCount - 1
                        If Not includeValueBlanking OrElse Not _zone.IsDatumBlanked(i) Then
                            If tempBoundingBox Is Nothing Then
                                tempBoundingBox = New SVCommon.Geometry.BoundingBox3d(-1, 1, _zone.CoordinateY(i), _zone.CoordinateY(i), 0, 0)
                            Else
                                tempBoundingBox.Combine(0, _zone.CoordinateY(i), 0)
                            End If

                            If _zone.HasDeformedCoordinates Then
                                tempBoundingBox.Combine(0, _zone.DeformedCoordinateY(i), 0)
                            End If
                        End If
                    Next
                ' Three-dimensional zones feed all three coordinates, undeformed and deformed,
                ' into the box.
                Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    For i As Integer = 0 To _zone.NodeCount - 1
                        If Not includeValueBlanking OrElse Not _zone.IsDatumBlanked(i) Then
                            If tempBoundingBox Is Nothing Then
                                tempBoundingBox = New SVCommon.Geometry.BoundingBox3d(New SVCommon.Geometry.Vector3d(_zone.CoordinateX(i), _zone.CoordinateY(i), _zone.CoordinateZ(i)))
                            Else
                                tempBoundingBox.Combine(_zone.CoordinateX(i), _zone.CoordinateY(i), _zone.CoordinateZ(i))
                            End If

                            If _zone.HasDeformedCoordinates Then
                                tempBoundingBox.Combine(_zone.DeformedCoordinateX(i), _zone.DeformedCoordinateY(i), _zone.DeformedCoordinateZ(i))
                            End If
                        End If
                    Next
                ' Any other system type is treated as planar: X and Y come from the data and Z is
                ' fixed at 0.
                Case Else
                    For i As Integer = 0 To _zone.NodeCount - 1
                        If Not includeValueBlanking OrElse Not _zone.IsDatumBlanked(i) Then
                            If tempBoundingBox Is Nothing Then
                                tempBoundingBox = New SVCommon.Geometry.BoundingBox3d(_zone.CoordinateX(i), _zone.CoordinateX(i), _zone.CoordinateY(i), _zone.CoordinateY(i), 0, 0)
                            Else
                                tempBoundingBox.Combine(_zone.CoordinateX(i), _zone.CoordinateY(i), 0)
                            End If
                            If _zone.HasDeformedCoordinates Then
                                tempBoundingBox.Combine(_zone.DeformedCoordinateX(i), _zone.DeformedCoordinateY(i), 0)
                            End If
                        End If
                    Next

            End Select

            If tempBoundingBox IsNot Nothing Then
                'Make sure we have a minimum separation IN ALL DIRECTIONS, not just the direction(s) with good data.
                tempBoundingBox.EnsureMinimumSeparation()
            End If

            Return tempBoundingBox

        End Function

        ''' <summary>
        ''' Rebuilds all derived geometry for zones included in calculations for the current stage;
        ''' other zones return with their caches and trees untouched. The order matters.
        ''' FindSystemType must run before GetBoundingBox, which branches on the system type. The
        ''' bounding box must exist before the caches and the points tree, which are sized from it.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()

            If _zone.IncludeInCalculationsForCurrentStage = True Then 'Only look at zones that are included in calculations for the current stage
                _zone.FindSystemType()
                InternalBoundingBox = GetBoundingBox()
                _zone.FindExternalFaces()

                _zone.RWLock.EnterWriteLock() 'WRITE lock so that no one can access internal arrays while we modify them.

                Try
                    _zone.CalculateVertexData()
                Finally
                    _zone.RWLock.ExitWriteLock() 'Must put a try-finally around it when you call EnterWriteLock.
                End Try

                ' Every cache is dropped first, so an element type without a matching cache, or a
                ' missing bounding box, leaves Nothing rather than data from the previous mesh.
                ContourSettings.NeedToRecalculate = True
                _meshTriangleCache = Nothing
                _meshTriangleDeformedCache = Nothing
                _meshTetrahedronCache = Nothing
                _meshTetrahedronDeformedCache = Nothing

                If InternalBoundingBox IsNot Nothing Then
                    'Initialize the triangle caches.
                    If _zone.ElementType = SVCommon.Geometry.Zoned.ELEMENT_TYPE.TRIANGLE Then
                        ' Triangles are stored as planar: each unblanked element goes in with Z 0
                        ' and its element index as ID, and the deformed cache receives the same
                        ' triangle at deformed positions.
                        _meshTriangleCache = New ElevationCache(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY)
                        If _zone.HasDeformedCoordinates Then _meshTriangleDeformedCache = New ElevationCache(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY)

                        ' Blanked elements are left out of the caches, so lookups in them cannot
                        ' return those elements.
                        For idx1 As Integer = 0 To _zone.ElementCount - 1
                            If _zone.IsElementBlanked(idx1) = False Then
                                Dim n1 As Integer = _zone.Node(idx1, 0)
                                Dim n2 As Integer = _zone.Node(idx1, 1)
                                Dim n3 As Integer = _zone.Node(idx1, 2)
                                _meshTriangleCache.AddTriangle(_zone.CoordinateX(n1), _zone.CoordinateY(n1), 0, _zone.CoordinateX(n2), _zone.CoordinateY(n2), 0, _zone.CoordinateX(n3), _zone.CoordinateY(n3), 0, idx1)

                                If _zone.HasDeformedCoordinates Then
                                    _meshTriangleDeformedCache.AddTriangle(_zone.DeformedCoordinateX(n1), _zone.DeformedCoordinateY(n1), 0, _zone.DeformedCoordinateX(n2), _zone.DeformedCoordinateY(n2), 0, _zone.DeformedCoordinateX(n3), _zone.DeformedCoordinateY(n3), 0, idx1)
                                End If
                            End If
                        Next
                    ElseIf _zone.ElementType = SVCommon.Geometry.Zoned.ELEMENT_TYPE.QUADRILATERAL Then
                        ' Each quadrilateral n1-n2-n3-n4 is split along the diagonal n1-n3 into
                        ' (n1,n2,n3) and (n1,n3,n4). The second triangle's ID is offset by
                        ' ElementCount: with 10 elements, quad 4 yields IDs 4 and 14. A quad whose
                        ' fourth node repeats the third adds only the first triangle.
                        _meshTriangleCache = New ElevationCache(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY)
                        If _zone.HasDeformedCoordinates Then _meshTriangleDeformedCache = New ElevationCache(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY)

                        For idx1 As Integer = 0 To _zone.ElementCount - 1

                            If _zone.IsElementBlanked(idx1) = False Then
                                Dim n1 As Integer = _zone.Node(idx1, 0)
                                Dim n2 As Integer = _zone.Node(idx1, 1)
                                Dim n3 As Integer = _zone.Node(idx1, 2)
                                Dim n4 As Integer = _zone.Node(idx1, 3) 'Extract the fourth point.  If it is the same as the third, it is actually a triangle.
                                _meshTriangleCache.AddTriangle(_zone.CoordinateX(n1), _zone.CoordinateY(n1), 0, _zone.CoordinateX(n2), _zone.CoordinateY(n2), 0, _zone.CoordinateX(n3), _zone.CoordinateY(n3), 0, idx1)
                                If _zone.HasDeformedCoordinates Then
                                    _meshTriangleDeformedCache.AddTriangle(_zone.DeformedCoordinateX(n1), _zone.DeformedCoordinateY(n1), 0, _zone.DeformedCoordinateX(n2), _zone.DeformedCoordinateY(n2), 0, _zone.DeformedCoordinateX(n3), _zone.DeformedCoordinateY(n3), 0, idx1)
                                End If
                                If n3 <> n4 Then
                                    'Make a secondary triangle on the quad.
                                    _meshTriangleCache.AddTriangle(_zone.CoordinateX(n1), _zone.CoordinateY(n1), 0, _zone.CoordinateX(n3), _zone.CoordinateY(n3), 0, _zone.CoordinateX(n4), _zone.CoordinateY(n4), 0, idx1 + _zone.ElementCount)
                                    If _zone.HasDeformedCoordinates Then
                                        _meshTriangleDeformedCache.AddTriangle(_zone.DeformedCoordinateX(n1), _zone.DeformedCoordinateY(n1), 0, _zone.DeformedCoordinateX(n3), _zone.DeformedCoordinateY(n3), 0, _zone.DeformedCoordinateX(n4), _zone.DeformedCoordinateY(n4), 0, idx1 + _zone.ElementCount)
                                    End If
                                End If
                            End If
                        Next
                    ElseIf _zone.ElementType = SVCommon.Geometry.Zoned.ELEMENT_TYPE.TETRAHEDRON Then
                        ' Tetrahedra use a cache bounded in X, Y and Z; each corner is passed as
                        ' its three coordinates followed by 0, with the element index as ID.
                        _meshTetrahedronCache = New TetrahedronLerpCache(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY, InternalBoundingBox.MinZ, InternalBoundingBox.MaxZ)

                        If _zone.HasDeformedCoordinates Then _meshTetrahedronDeformedCache = New TetrahedronLerpCache(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY, InternalBoundingBox.MinZ, InternalBoundingBox.MaxZ)

                        For idx1 As Integer = 0 To _zone.ElementCount - 1

                            If _zone.IsElementBlanked(idx1) = False Then
                                Dim n1 As Integer = _zone.Node(idx1, 0)
                                Dim n2 As Integer = _zone.Node(idx1, 1)
                                Dim n3 As Integer = _zone.Node(idx1, 2)
                                Dim n4 As Integer = _zone.Node(idx1, 3)
                                _meshTetrahedronCache.AddTetrahedron(_zone.CoordinateX(n1), _zone.CoordinateY(n1), _zone.CoordinateZ(n1), 0, _zone.CoordinateX(n2), _zone.CoordinateY(n2), _zone.CoordinateZ(n2), 0, _zone.CoordinateX(n3), _zone.CoordinateY(n3), _zone.CoordinateZ(n3), 0, _zone.CoordinateX(n4), _zone.CoordinateY(n4), _zone.CoordinateZ(n4), 0, idx1)

                                If _zone.HasDeformedCoordinates Then
                                    _meshTetrahedronDeformedCache.AddTetrahedron(_zone.DeformedCoordinateX(n1), _zone.DeformedCoordinateY(n1), _zone.DeformedCoordinateZ(n1), 0, _zone.DeformedCoordinateX(n2), _zone.DeformedCoordinateY(n2), _zone.DeformedCoordinateZ(n2), 0, _zone.DeformedCoordinateX(n3), _zone.DeformedCoordinateY(n3), _zone.DeformedCoordinateZ(n3), 0, _zone.DeformedCoordinateX(n4), _zone.DeformedCoordinateY(n4), _zone.DeformedCoordinateZ(n4), 0, idx1)
                                End If
                            End If
                        Next
                    End If
                End If

                ' The selection arrays follow the node and element counts of the rebuilt zone.
                ResizeSelectionArrays(_zone.NodeCount, 0, _zone.ElementCount)
                ResetRtcData()


                If EnableRtc Then
                    ' Maps a coordinate on a collapsed 1D axis to one edge of the band: negative
                    ' inputs go to _center1D - _width1D / 2, while zero and positive inputs go to
                    ' _center1D + _width1D / 2. With center 0 and width 1, -1 becomes -0.5 and 1
                    ' becomes 0.5; when useCenterAndWidth is False the value passes through.
                    Dim xFunction As Func(Of Double, Boolean, Double) = Function(original As Double, useCenterAndWidth As Boolean) As Double
                                                                            If useCenterAndWidth Then
                                                                                Return If(original < 0, _center1D - _width1D / 2, _center1D + _width1D / 2)
                                                                            Else
                                                                                Return original
                                                                            End If
                                                                        End Function

                    ' Applies the same band mapping for deformed data; otherwise returns the
                    ' original plus the scaled displacement. Example: original 2, deformed 3 and
                    ' scaling 10 give 2 + 1 * 10 = 12, while scaling 1 returns the deformed value
                    ' directly.
                    Dim defXFunction As Func(Of Double, Double, Double, Boolean, Double) = Function(original As Double, deformed As Double, scaling As Double, useCenterAndWidth As Boolean) As Double
                                                                                               If useCenterAndWidth Then
                                                                                                   Return If(original < 0, _center1D - _width1D / 2, _center1D + _width1D / 2)
                                                                                               ElseIf scaling = 1 Then
                                                                                                   Return deformed
                                                                                               Else
                                                                                                   Return original + (deformed - original) * scaling
                                                                                               End If
                                                                                           End Function

                    ' A horizontal 1D zone has no Y data, so Y is collapsed onto the band, and a
                    ' vertical one collapses X; Z is never collapsed.
                    Dim collapse1DtoY As Boolean = _zone.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                    Dim collapse1DtoX As Boolean = _zone.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V

                    ' The tree is reallocated to a copy of the bounding box whose collapsed axis
                    ' is replaced by the band edges, the same values the points are mapped to
                    ' below.
                    If InternalBoundingBox IsNot Nothing Then
                        Dim tempBoundingBox As SVCommon.Geometry.BoundingBox3d = New SVCommon.Geometry.BoundingBox3d(InternalBoundingBox.MinX, InternalBoundingBox.MaxX, InternalBoundingBox.MinY, InternalBoundingBox.MaxY, InternalBoundingBox.MinZ, InternalBoundingBox.MaxZ)
                        If _zone.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                            tempBoundingBox.MinY = xFunction(InternalBoundingBox.MinY, True)
                            tempBoundingBox.MaxY = xFunction(InternalBoundingBox.MaxY, True)
                        ElseIf _zone.SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            tempBoundingBox.MinX = xFunction(InternalBoundingBox.MinX, True)
                            tempBoundingBox.MaxX = xFunction(InternalBoundingBox.MaxX, True)
                        End If

                        ReallocatePointsTree(pointsTree, tempBoundingBox)
                    End If

                    Dim x As Integer
                    ' GLElementCoordinates is a flat x, y, z array, so the vertex index is x \ 3.
                    ' For example, x = 6 reads items 6, 7 and 8 for vertex 2. Each vertex is added
                    ' under its node ID with band mapping and explosion offset applied.
                    For x = 0 To _zone.GLElementCoordinates.Count - 3 Step 3
                        Dim nodeID As UInt64 = _zone.NodeIDFromGLElementVertex(x \ 3)
                        ' Standard data, or a zone without deformed coordinates, goes through
                        ' xFunction; otherwise defXFunction blends each axis with that axis's own
                        ' scaling factor.
                        If UseStandardData OrElse Not _zone.HasDeformedCoordinates Then
                            pointsTree.AddPoint(nodeID, New SVCommon.Geometry.Vec3(xFunction(_zone.GLElementCoordinates(x), collapse1DtoX) + _calculatedExplosionDistanceX, xFunction(_zone.GLElementCoordinates(x + 1), collapse1DtoY) + _calculatedExplosionDistanceY, _zone.GLElementCoordinates(x + 2) + _calculatedExplosionDistanceZ))
                        Else
                            pointsTree.AddPoint(nodeID, New SVCommon.Geometry.Vec3(defXFunction(_zone.GLElementCoordinates(x), _zone.GLElementDeformedCoordinates(x), _deformationScalingX, collapse1DtoX) + _calculatedExplosionDistanceX, defXFunction(_zone.GLElementCoordinates(x + 1), _zone.GLElementDeformedCoordinates(x + 1), _deformationScalingY, collapse1DtoY) + _calculatedExplosionDistanceY, defXFunction(_zone.GLElementCoordinates(x + 2), _zone.GLElementDeformedCoordinates(x + 2), _deformationScalingZ, False) + _calculatedExplosionDistanceZ))
                        End If
                    Next x

                    ' GLFillIndices holds three vertex indices per triangle, and vertex v's
                    ' coordinates start at v * 3. Triangle x \ 3 is mapped to its element ID for
                    ' the cell tree, using the same choice between deformed and undeformed
                    ' coordinates as the points.
                    For x = 0 To _zone.GLFillIndices.Count - 1 Step 3
                        Dim v1 As Integer = _zone.GLFillIndices(x + 0)
                        Dim v2 As Integer = _zone.GLFillIndices(x + 1)
                        Dim v3 As Integer = _zone.GLFillIndices(x + 2)

                        If UseStandardData OrElse Not _zone.HasDeformedCoordinates Then
                            cellTree.AddTriangle(_zone.ElementIDFromGLElement(x \ 3), New SVCommon.Geometry.Vec3(xFunction(_zone.GLElementCoordinates(v1 * 3), collapse1DtoX) + _calculatedExplosionDistanceX, xFunction(_zone.GLElementCoordinates(v1 * 3 + 1), collapse1DtoY) + _calculatedExplosionDistanceY, _zone.GLElementCoordinates(v1 * 3 + 2) + _calculatedExplosionDistanceZ), New SVCommon.Geometry.Vec3(xFunction(_zone.GLElementCoordinates(v2 * 3), collapse1DtoX) + _calculatedExplosionDistanceX, xFunction(_zone.GLElementCoordinates(v2 * 3 + 1), collapse1DtoY) + _calculatedExplosionDistanceY, _zone.GLElementCoordinates(v2 * 3 + 2) + _calculatedExplosionDistanceZ), New SVCommon.Geometry.Vec3(xFunction(_zone.GLElementCoordinates(v3 * 3), collapse1DtoX) + _calculatedExplosionDistanceX, xFunction(_zone.GLElementCoordinates(v3 * 3 + 1), collapse1DtoY) + _calculatedExplosionDistanceY, _zone.GLElementCoordinates(v3 * 3 + 2) + _calculatedExplosionDistanceZ))
                        Else
                            cellTree.AddTriangle(_zone.ElementIDFromGLElement(x \ 3), New SVCommon.Geometry.Vec3(defXFunction(_zone.GLElementCoordinates(v1 * 3), _zone.GLElementDeformedCoordinates(v1 * 3), _deformationScalingX, collapse1DtoX) + _calculatedExplosionDistanceX, defXFunction(_zone.GLElementCoordinates(v1 * 3 + 1), _zone.GLElementDeformedCoordinates(v1 * 3 + 1), _deformationScalingY, collapse1DtoY) + _calculatedExplosionDistanceY, defXFunction(_zone.GLElementCoordinates(v1 * 3 + 2), _zone.GLElementDeformedCoordinates(v1 * 3 + 2), _deformationScalingZ, False) + _calculatedExplosionDistanceZ), New SVCommon.Geometry.Vec3(defXFunction(_zone.GLElementCoordinates(v2 * 3), _zone.GLElementDeformedCoordinates(v2 * 3), _deformationScalingX, collapse1DtoX) + _calculatedExplosionDistanceX, defXFunction(_zone.GLElementCoordinates(v2 * 3 + 1), _zone.GLElementDeformedCoordinates(v2 * 3 + 1), _deformationScalingY, collapse1DtoY) + _calculatedExplosionDistanceY, defXFunction(_zone.GLElementCoordinates(v2 * 3 + 2), _zone.GLElementDeformedCoordinates(v2 * 3 + 2), _deformationScalingZ, False) + _calculatedExplosionDistanceZ), New SVCommon.Geometry.Vec3(defXFunction(_zone.GLElementCoordinates(v3 * 3), _zone.GLElementDeformedCoordinates(v3 * 3), _deformationScalingX, collapse1DtoX) + _calculatedExplosionDistanceX, defXFunction(_zone.GLElementCoordinates(v3 * 3 + 1), _zone.GLElementDeformedCoordinates(v3 * 3 + 1), _deformationScalingY, collapse1DtoY) + _calculatedExplosionDistanceY, defXFunction(_zone.GLElementCoordinates(v3 * 3 + 2), _zone.GLElementDeformedCoordinates(v3 * 3 + 2), _deformationScalingZ, False) + _calculatedExplosionDistanceZ))
                        End If
                    Next x
                End If
            End If
        End Sub

        ''' <summary>
        ''' Exports the selected points both as tab-separated text and as CSV bytes. Each export
        ''' starts with the entity name and has one X, Y, Z line per point. The selection index is
        ''' used directly as the node index, and deformed coordinates are chosen under the same rule
        ''' as in the picking trees. With no zone, the method returns before the clipboard is
        ''' touched.
        ''' </summary>
        Public Overrides Sub CopySelectedPointsToClipboard()
            If _zone Is Nothing Then Return
            Clipboard.Clear()

            Dim retVal As New DataObject

            Dim ci As System.Threading.Thread = Threading.Thread.CurrentThread
            Dim cultInfo As CultureInfo = ci.CurrentCulture
            ' The CSV text uses the current culture's list separator between fields.
            ' Numbers are also formatted in the current culture, so a decimal comma or a grouping
            ' character can appear inside a value.
            Dim separator As String = cultInfo.TextInfo.ListSeparator

            Dim stringDataTab As New StringBuilder 'Tab as separator
            Dim stringDataCSV As New StringBuilder 'CSV as separator
            stringDataTab.AppendLine(Name)
            stringDataCSV.AppendLine(Name)

            ' Every selectable point is visited, but only selected ones produce a line.
            For i As Integer = 0 To NumSelectableValues(GeneralDEF.SelectionMode.Points) - 1
                If Selected(GeneralDEF.SelectionMode.Points, i) = True Then
                    With _zone
                        If _useStandardData = False AndAlso .HasDeformedCoordinates Then
                            stringDataTab.AppendFormat("{0}{1}{2}{3}{4}", .DeformedCoordinateX(i), ControlChars.Tab, .DeformedCoordinateY(i), ControlChars.Tab, .DeformedCoordinateZ(i))
                            stringDataCSV.AppendFormat("{0}{1}{2}{3}{4}", .DeformedCoordinateX(i), separator, .DeformedCoordinateY(i), separator, .DeformedCoordinateZ(i))

                        Else
                            stringDataTab.AppendFormat("{0}{1}{2}{3}{4}", .CoordinateX(i), ControlChars.Tab, .CoordinateY(i), ControlChars.Tab, .CoordinateZ(i))
                            stringDataCSV.AppendFormat("{0}{1}{2}{3}{4}", .CoordinateX(i), separator, .CoordinateY(i), separator, .CoordinateZ(i))
                        End If
                        stringDataTab.AppendLine()
                        stringDataCSV.AppendLine()
                    End With
                End If
            Next

            ' The tab-separated form becomes the plain-text format of the data object.
            retVal.SetText(stringDataTab.ToString)

            ' The CSV form is added as a UTF-8 stream beside the plain text, so one clipboard
            ' object offers both formats.
            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(stringDataCSV.ToString)
            Dim stream As New MemoryStream(byteArray)

            retVal.SetData(DataFormats.CommaSeparatedValue, stream)

            Clipboard.SetDataObject(retVal)
        End Sub

        ''' <summary>
        ''' Normalizes state after construction or loading. It refreshes the zone's system type,
        ''' sizes its storage to the current counts, fills negative line and point keys with fixed
        ''' defaults, and creates contour settings when none exist. Existing contour settings are
        ''' kept as they are, and base validation runs last.
        ''' </summary>
        Public Overrides Sub Validate()
            If _zone IsNot Nothing Then
                _zone.FindSystemType()
                _zone.Capacity(_zone.NodeCount, _zone.ElementCount)
            End If

            If LineKey < 0 Then
                ' The default line key depends on GlobalSettings.SoftwareID; the point key default
                ' does not.
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                    LineKey = 146
                Else
                    LineKey = 143
                End If

            End If
            If PointKey < 0 Then
                PointKey = 400
            End If
            If ContourSettings Is Nothing Then

                ContourSettings = New GeometryNodeContourSettings

                ' Default labels are one for 1D system types and three for all others, which
                ' relies on FindSystemType having run above. Without a zone, the new settings keep
                ' their own defaults.
                If _zone IsNot Nothing Then
                    Select Case _zone.SystemType
                        Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H, SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                            ContourSettings.defaultLabelCount = 1
                            ContourSettings.SetDefaultLabels()
                        Case Else
                            ContourSettings.defaultLabelCount = 3
                            ContourSettings.SetDefaultLabels()
                    End Select
                End If

            End If

            MyBase.Validate()
        End Sub

        ''' <summary>
        ''' Copies the base members, then the flags, the contour variable index and the
        ''' local-settings switch, and gives this node a new Zoned built from the source's zone.
        ''' CType throws if entity is not a ZoneNode, and a call with the node itself returns at
        ''' once.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            If Object.ReferenceEquals(Me, entity) Then Return
            MyBase.MemberCopy(entity)

            Dim tmp As ZoneNode = CType(entity, ZoneNode)
            _useStandardData = tmp._useStandardData
            _showDeformedLines = tmp._showDeformedLines
            _doNotSerializeZone = tmp._doNotSerializeZone
            _zone = New SVCommon.Geometry.Zoned(tmp._zone)

            _showVariableDescriptions = tmp._showVariableDescriptions
            _contourVariableIndex = tmp._contourVariableIndex
            _useLocalContourSettings = tmp._useLocalContourSettings
        End Sub

        ''' <summary>
        ''' Holds one contour variable's levels plus a digits value stored alongside them; the
        ''' levels are ascending when produced by the min-max Populate with min not above max.
        ''' </summary>
        <Serializable>
        Public Class ContourVariableInformation
            Private _values As List(Of Double)
            Public digits As Integer

            ''' <summary>
            ''' This entire class exists because I didn't write custom code for handling a struct of double.  This makes
            ''' it so that structs of double can be handled.
            ''' </summary>
            ''' <remarks></remarks>

            Public Sub New()
            End Sub

            ''' <summary>
            ''' minimum and maximum read the first and last level, so they are true extremes only
            ''' for ascending lists; both give NaN for a null or empty list.
            ''' </summary>
            <XmlIgnore>
            Public ReadOnly Property minimum() As Double
                Get
                    If values Is Nothing OrElse values.Count = 0 Then
                        Return Double.NaN
                    Else
                        Return values(0)
                    End If
                End Get
            End Property

            <XmlIgnore>
            Public ReadOnly Property maximum() As Double
                Get
                    If values Is Nothing OrElse values.Count = 0 Then
                        Return Double.NaN
                    Else
                        Return values(values.Count - 1)
                    End If
                End Get
            End Property

            <XmlIgnore>
            Public ReadOnly Property increments() As Integer
                Get
                    Return values.Count
                End Get
            End Property

            <XmlIgnore>
            Public Property values() As List(Of Double)
                Get
                    Return _values
                End Get
                Set(value As List(Of Double))
                    _values = value
                End Set
            End Property

            ''' <summary>
            ''' The levels are persisted as one XML element named values holding a string built by
            ''' the Conversion helpers; reading that element back replaces the whole list.
            ''' </summary>
            <XmlElement("values")>
            Public Property XMLvalues() As String
                Get
                    Return SVCommon.Utilities.Conversion.Array1DToString(values, -1)
                End Get
                Set(value As String)
                    values = SVCommon.Utilities.Conversion.StringToList1D_Double(value)
                End Set
            End Property

            ''' <summary>
            ''' Fills inc evenly spaced levels from min to max, each rounded to 6 significant
            ''' digits, and reuses the existing list when there is one. Example: min 0, max 10 and
            ''' inc 5 give 0, 2.5, 5, 7.5 and 10. With inc 1 only min is added, which also avoids
            ''' dividing by inc - 1 = 0.
            ''' </summary>
            Public Sub Populate(min As Double, max As Double, inc As Integer)

                If values Is Nothing Then
                    values = New List(Of Double)(inc)
                Else
                    values.Clear()
                End If
                For idx As Integer = 0 To inc - 1
                    If inc = 1 Then
                        values.Add(SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(min, 6))
                    Else
                        values.Add(SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(min + idx * (max - min) / (inc - 1), 6))
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Each overload that takes digits fills the levels first and then stores digits.
            ''' </summary>
            Public Sub Populate(min As Double, max As Double, inc As Integer, digits As Integer)
                Populate(min, max, inc)
                Me.digits = digits
            End Sub


            ''' <summary>
            ''' Copies the given levels in their own order, rounding each to 6 significant digits;
            ''' no sorting is done, so minimum and maximum follow the input order.
            ''' </summary>
            Public Sub Populate(v() As Single)
                If values Is Nothing Then
                    values = New List(Of Double)(v.Length)
                Else
                    values.Clear()
                End If
                For Each d As Single In v
                    values.Add(SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(d, 6))
                Next
            End Sub

            Public Sub Populate(v() As Single, digits As Integer)
                Populate(v)
                Me.digits = digits
            End Sub

            ''' <summary>
            ''' Same as the Single overload, for Double input.
            ''' </summary>
            Public Sub Populate(v() As Double)
                If values Is Nothing Then
                    values = New List(Of Double)(v.Length)
                Else
                    values.Clear()
                End If
                For Each d As Double In v
                    values.Add(SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(d, 6))
                Next
            End Sub

            Public Sub Populate(v() As Double, digits As Integer)
                Populate(v)
                Me.digits = digits
            End Sub


            ''' <summary>
            ''' A null source list gives null here. Otherwise an existing list is cleared and
            ''' refilled in place, so holders of this list, such as the outer lists from
            ''' ExtractVariableValueList, see the new levels.
            ''' </summary>
            Public Sub MemberCopy(cvi As ContourVariableInformation)
                If cvi.values Is Nothing Then
                    values = Nothing
                ElseIf values Is Nothing Then
                    values = New List(Of Double)(cvi.values)
                Else
                    values.Clear()
                    values.AddRange(cvi.values)
                End If
                digits = cvi.digits
            End Sub


        End Class

    End Class
End Namespace
