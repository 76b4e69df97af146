' Represents an arc given by three points (start, end and a point on the circle) held in
' LocalPoints. For drawing, bounds and hit-testing, the arc is turned into a polyline of
' NumSegments pieces. Arcs saved in the older XML format arrive through the write-only legacy
' properties, and Validate folds them into LocalPoints. RebuildGeometryCache calls GetBoundingBox,
' which calls CachePolylinePath. This refreshes the projected polyline before the bounding box,
' spatial trees and segment index are rebuilt from it.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions

Namespace SYMENIAEntities

    <Serializable>
    Public Class ArtArc
        Inherits ArtEntityBase


        ' - Type String -
        Public Const TypeName As String = "Art Arc"
        Public Const TypeNamePlural As String = "Art Arcs"

        ' - Const -
        Public Const DEFAULT_SEGMENTS As Integer = 40
        ''' <summary>
        ''' These are indices into LocalPoints and the projected polygon. CachePolylinePath reads
        ''' positions 0, 1 and 2 in this order, and NumPoints sizes the selection arrays.
        ''' </summary>
        Public Const START_POINT As Integer = 0
        Public Const END_POINT As Integer = 1
        Public Const POINT_ON_CIRCLE As Integer = 2
        Public Const NumPoints As Integer = 3

        ' Changed from Polyline to Arc.
        ' Added support for legacy arcs written with separate start, end, and point on circle coordinates.

        ' - Legacy Save -
        <Xml.Serialization.XmlElement("StartPoint")>
        Public Property XMLStartPoint As Vector3d
            Get
                ' The getter returns Nothing, so XmlSerializer writes no StartPoint element for
                ' current arcs. On read, the setter only stores the value for Validate to convert.
                ' EndPoint and PointOnCircle work the same way.
                Return Nothing
            End Get

            Set
                _legacyStartPoint = Value
            End Set
        End Property

        <XmlElement("EndPoint")>
        Public Property XMLEndPoint As Vector3d
            Get
                Return Nothing
            End Get
            Set
                _legacyEndPoint = Value
            End Set
        End Property

        <XmlElement("PointOnCircle")>
        Public Property XMLPointOnCircle As Vector3d
            Get
                Return Nothing
            End Get
            Set
                _legacyPointOnCircle = Value
            End Set
        End Property


        Private _legacyStartPoint As Vector3d

        Private _legacyEndPoint As Vector3d

        Private _legacyPointOnCircle As Vector3d


        ' - Number of Sements -
        Private _numSegments As Integer = DEFAULT_SEGMENTS

        Private _positionCache As Polygon3d


        ''' <summary>
        ''' This is the number of straight pieces used to approximate the arc. The setter flags the
        ''' entity for saving only when the value actually changes. A new count takes effect at the
        ''' next CachePolylinePath.
        ''' </summary>
        Public Property NumSegments As Integer
            Get
                Return _numSegments
            End Get
            Set(value As Integer)

                If _numSegments <> value Then
                    _numSegments = value
                    Me.MarkAsNeedingSaving()
                End If
            End Set
        End Property


        <XmlIgnore>
        Public ReadOnly Property PositionCache As Polygon3d
            Get
                Return _positionCache
            End Get
        End Property

#Region "Base Entity Inheritance"

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeName() As String
            Get
                Return ArtArc.TypeName
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeNamePlural() As String
            Get
                Return ArtArc.TypeNamePlural
            End Get
        End Property

#End Region


        Public Sub New()
        End Sub

        Public Sub New(key As Integer, name As String, canvasKey As Integer)

            MyBase.New(key, name, canvasKey)

        End Sub


        Public Overrides Function Clone() As EntityBase

            Dim newArc As New ArtArc
            newArc.MemberCopy(Me)
            Return newArc
        End Function


        ''' <summary>
        ''' Projects the three local points through the canvas and applies the plan-view settings to
        ''' them. It then samples the arc through start, end and point on circle into _numSegments
        ''' pieces. With no CanvasCache nothing is recomputed, and _positionCache keeps its previous
        ''' contents.
        ''' </summary>
        Public Sub CachePolylinePath()

            If Nothing IsNot CanvasCache Then

                Dim projectedPoints As Polygon3d = CanvasCache.FromLocal(LocalPoints)

                ApplyPlanViewSpec(projectedPoints)

                Me._positionCache = Miscellaneous.GetArcSegmentPoints(projectedPoints(0), projectedPoints(1),
                                                                                  projectedPoints(2), _numSegments)

            End If

        End Sub


        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            internalBoundingBox = GetBoundingBox()

            ' Reserves three selectable points and no other selection slots. The trees are
            ' reallocated around the bounding box just computed before points and segments are
            ' inserted.
            ResizeSelectionArrays(NumPoints, 0, 0)
            EntityBase.ReallocatePointsTree(pointsTree, internalBoundingBox)
            EntityBase.ReallocateGeometryTree(meshTree, internalBoundingBox)

            AddPointsToRTC(ModelPointsCache)
            AddSegmentsToRTC(_positionCache, False, True, 1)
        End Sub


        ''' <summary>
        ''' Copies class members except key and name
        ''' </summary>
        ''' <param name="entity"></param>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)

            Dim arc As ArtArc = CType(entity, ArtArc)

            ' Wraps the source's cached polyline in a new Polygon3d instance instead of assigning
            ' the same reference.
            Me._positionCache = New Polygon3d(arc._positionCache)
            Me._numSegments = arc._numSegments
        End Sub

        Public Overrides Sub Validate()
            ' The legacy points are converted only when all three were read. X and Y are kept, Z
            ' is set to 0, and any existing LocalPoints are replaced. The legacy fields are
            ' cleared in every case, so a later Validate does not apply them again.
            If _legacyStartPoint IsNot Nothing And _legacyEndPoint IsNot Nothing And _legacyPointOnCircle IsNot Nothing Then
                Me.LocalPoints = New Polygon3d()
                Me.LocalPoints.Add(New Vector3d(_legacyStartPoint.X, _legacyStartPoint.Y, 0))
                Me.LocalPoints.Add(New Vector3d(_legacyEndPoint.X, _legacyEndPoint.Y, 0))
                Me.LocalPoints.Add(New Vector3d(_legacyPointOnCircle.X, _legacyPointOnCircle.Y, 0))
            End If
            _legacyStartPoint = Nothing
            _legacyEndPoint = Nothing
            _legacyPointOnCircle = Nothing

            MyBase.Validate()
        End Sub


#Region "Common"


        Public Function GetBoundingBox() As BoundingBox3d
            CachePolylinePath()
            Return New BoundingBox3d(_positionCache)
        End Function

#End Region
    End Class
End Namespace
