' Defines the slope-analysis entities: a slip surface described by a centre, radius and factor of
' safety; a reinforcement rod whose descriptor is turned into rebar, grout and sphere meshes; a
' specified 2D slip surface stored as a polyline node; and a standalone legend. Each EntityBase
' subclass follows one pattern: Clone creates an empty instance, then MemberCopy copies fields
' into it after the base class has copied its own. Most property setters mark the entity as
' needing saving only when the value actually changes. Reinforcement geometry is built in a local
' frame where the rod runs along +Y from the origin, and GetTransform maps that frame to world
' space. RebuildGeometryCache must run again after the descriptor or radius changes so that the
' meshes, bounding box and pick triangles stay consistent.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SYMENIAEntities


    <Serializable()>
    Public Class SlipSurface
        Inherits EntityBase

        Public Const TypeName As String = "Slip Surface"
        Public Const TypeNamePlural As String = "Slip Surfaces"

        Private _dims As SlipSurfaceDimensions
        Private _center As Vector3d
        Private _radius As Single
        Private _fos As Single
        Private _critical As Slope_DEF.OneSlipSurface
        Private _trials As List(Of Slope_DEF.OneSlipSurface)
        Private _outline As List(Of SIMPLE_2D_POINT_F)

        ''' <summary>
        ''' Parameterless constructor used by Clone, which then fills the new instance through
        ''' MemberCopy.
        ''' </summary>
        Sub New()
        End Sub

        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)
        End Sub
        Public Overrides Function Clone() As EntityBase
            Dim ent As New SlipSurface
            ent.MemberCopy(Me)
            Return ent
        End Function

        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property
        Public Property Dimensions As SlipSurfaceDimensions
            Get
                Return _dims
            End Get
            Set
                ' Assigning an equal value does nothing, so the entity is not flagged as changed.
                If (_dims <> Value) Then
                    _dims = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property Center As Vector3d
            Get
                Return _center
            End Get
            Set
                If (_center <> Value) Then
                    _center = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <Xml.Serialization.XmlAttribute>
        Public Property Radius As Single
            Get
                Return _radius
            End Get
            Set
                If (_radius <> Value) Then
                    _radius = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <Xml.Serialization.XmlAttribute>
        Public Property Fos As Single
            Get
                Return _fos
            End Get
            Set
                If (_fos <> Value) Then
                    _fos = Value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Kept out of XML, and unlike the other setters it marks the entity as needing saving on
        ''' every assignment, even when the same list is assigned again.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public Property Outline As List(Of SIMPLE_2D_POINT_F)
            Get
                Return _outline
            End Get
            Set
                _outline = Value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Bounds are an axis-aligned cube of side 2·Radius around Center. For example, centre (10,
        ''' 5, 0) with radius 3 gives X 7..13, Y 2..8 and Z -3..3. A zero or negative radius leaves
        ''' no bounding box.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()

            If _radius > 0 Then
                internalBoundingBox = New BoundingBox3d(Center.X - Radius, Center.X + Radius, Center.Y - Radius, Center.Y + Radius, Center.Z - Radius, Center.Z + Radius)
            Else : internalBoundingBox = Nothing
            End If
        End Sub


        ''' <summary>
        ''' Self-copy is skipped. CType throws InvalidCastException when the entity is not a
        ''' SlipSurface.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            If Object.ReferenceEquals(Me, entity) = False Then
                MyBase.MemberCopy(entity)

                Dim other As SlipSurface = CType(entity, SlipSurface)

                _dims = other._dims
                ' A new list is created, so adding points to or removing points from one entity's
                ' outline does not change the other's list.
                _outline = If(other._outline Is Nothing, Nothing, New List(Of SIMPLE_2D_POINT_F)(other._outline))
                _center = other._center
                _radius = other._radius
                _fos = other._fos
            End If
        End Sub


    End Class

    ''' <summary>
    ''' Declared as a Structure, so assigning a descriptor copies all of its fields, including
    ''' startPoint and endPoint.
    ''' </summary>
    Public Structure ReinforcementDescriptor
        ''' <summary>
        ''' The Starting point of the Supports.
        ''' </summary>
        Public startPoint As Vector3d
        ''' <summary>
        ''' The Ending point of the Supports
        ''' </summary>
        Public endPoint As Vector3d
        ''' <summary>
        ''' The properties for the supports.
        ''' </summary>
        Public properties As ReinforcementProperties
        ''' <summary>
        ''' The index of the type in the Global Items.
        ''' </summary>
        Public propertiesID As Integer
        ''' <summary>
        ''' The index of the data source which generated this support
        ''' </summary>
        Public dataSourceIndex As Integer
        ''' <summary>
        ''' The index of the data source which generated the Bolt End.
        ''' </summary>
        Public dataSourceIndexBE As Integer
        ''' <summary>
        ''' Whether the support is active.
        ''' </summary>
        Public show As Boolean

        ''' <summary>
        ''' The result is the bonded (grouted) share of the rod. A percentage of 40 gives 0.4. An
        ''' absolute bond length of 2 on a rod whose ends are 8 apart gives 0.25. The result is not
        ''' clamped and can exceed 1, so callers apply Math.Min. An absolute bond length on a
        ''' zero-length rod gives a Double infinity or NaN rather than an exception.
        ''' </summary>
        Public Function getGroutFraction() As Double
            Dim fraction As Double
            If properties.bondLengthAsPercent Then
                fraction = properties.bondLength / 100
            Else
                Dim reinfLenght = (startPoint - endPoint).Length()
                fraction = properties.bondLength / reinfLenght
            End If

            Return fraction
        End Function

    End Structure

    ' Slope 3D Reinforcement Class with GEOMETRY

    <Serializable()>
    Public Class SlopeReinforcement
        Inherits FilledEntity

        Public Const TypeName As String = "Slope Reinforcement"
        Public Const TypeNamePlural As String = "Slope Reinforcements"
        ''' <summary>
        ''' Holds the endpoints and properties that RebuildGeometryCache and GetTransform read.
        ''' </summary>
        Private _descriptor As ReinforcementDescriptor
        ''' <summary>
        ''' Set from the constructor's baseRadius. GroutRadius is derived from it in
        ''' RebuildGeometryCache.
        ''' </summary>
        Public RebarRadius As Double
        Public GroutRadius As Double
        Public SupportForces As Slope_DEF.SUPPORT_FORCE_INFO
        Public ShowForces As Boolean = False
        ''' <summary>
        ''' The meshes are built by RebuildGeometryCache in the rod's local frame, and
        ''' GeometryTransform places them in the world.
        ''' </summary>
        Public RebarMesh As Mesh = Nothing
        Public GroutMesh As Mesh = Nothing
        Public SphereMesh As Mesh = Nothing
        Private _systemType As SYSTEM_TYPE

        Sub New()
        End Sub

        ''' <summary>
        ''' Geometry is built immediately, so a newly constructed reinforcement already has meshes
        ''' and bounds.
        ''' </summary>
        Public Sub New(key As Integer, name As String, reinforcement As ReinforcementDescriptor, systemType As SYSTEM_TYPE, baseRadius As Double)
            MyBase.New(key, name)
            _descriptor = reinforcement
            RebarRadius = baseRadius
            _systemType = systemType
            RebuildGeometryCache()
        End Sub


        Public Overrides Function Clone() As EntityBase
            Dim ent As New SlopeReinforcement
            ent.MemberCopy(Me)
            Return ent
        End Function

        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property
        ''' <summary>
        ''' True only when the system type is THREE_DIMMENSION.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property ShowEmergence As Boolean
            Get
                Return _systemType = SYSTEM_TYPE.THREE_DIMMENSION
            End Get
        End Property
        Public Property Properties As ReinforcementProperties
            Get
                Return _descriptor.properties
            End Get
            Set(value As ReinforcementProperties)
                ' Neither marks the entity as needing saving nor rebuilds the geometry; call
                ' RebuildGeometryCache after changing properties that affect the shape.
                _descriptor.properties = value
            End Set
        End Property

        ''' <summary>
        ''' Rotates the local +Y axis onto the unit direction from start to end, then translates by
        ''' startPoint. A local point (0, Length, 0) therefore lands on endPoint. TW = 1 sets the
        ''' homogeneous scale term.
        ''' </summary>
        Public Function GetTransform() As Matrix4d

            Dim dir = (_descriptor.endPoint - _descriptor.startPoint).Normalize()
            Dim r3x3 = Matrix3d.GetRotationBetweenVectors(New Vector3d(0.0, 1.0, 0.0), dir)
            r3x3.RenormalizeRotation()
            Dim m4 = New Matrix4d
            m4.SetRotationFrom(r3x3)
            m4.SetTranslation(_descriptor.startPoint)
            m4.TW = 1
            Return m4

        End Function

        ''' <summary>
        ''' Returns a flat outline in the local XY plane, with the rod along Y from 0 to its length.
        ''' It lets the entity be picked even when its meshes are not drawn.
        ''' </summary>
        Public Overrides ReadOnly Property SelectionObjectOutline As List(Of LineSegment3)
            Get
                Dim obj As New List(Of LineSegment3)

                ' export selection representation (rebar outline + grout outline) an analytic representation of the rebar,
                ' allows for selection when deactivated.

                ' Length of the cylinder/reinforcement
                Dim leng = Length()

                ' Fraction of the grout
                Dim groutFraction = (leng * (1 - Math.Min(_descriptor.getGroutFraction(), 1)))

                ' These four segments form the rebar rectangle: 2·RebarRadius wide and leng tall.
                obj.Add(New LineSegment3() With {.StartPoint = New Vec3(-RebarRadius, 0, 0), .EndPoint = New Vec3(-RebarRadius, leng, 0)})
                obj.Add(New LineSegment3() With {.StartPoint = New Vec3(-RebarRadius, 0, 0), .EndPoint = New Vec3(RebarRadius, 0, 0)})
                obj.Add(New LineSegment3() With {.StartPoint = New Vec3(RebarRadius, 0, 0), .EndPoint = New Vec3(RebarRadius, leng, 0)})
                obj.Add(New LineSegment3() With {.StartPoint = New Vec3(-RebarRadius, leng, 0), .EndPoint = New Vec3(RebarRadius, leng, 0)})

                ' Although named groutFraction, the variable holds the local Y where the grout
                ' begins. For leng 10 and fraction 0.3 it is 7, so the grout rectangle spans Y
                ' 7..10 at the far end. GroutRadius comes from the last RebuildGeometryCache call.
                If _descriptor.getGroutFraction() > 0 Then
                    obj.Add(New LineSegment3() With {.StartPoint = New Vec3(-GroutRadius, groutFraction, 0), .EndPoint = New Vec3(GroutRadius, groutFraction, 0)})
                    obj.Add(New LineSegment3() With {.StartPoint = New Vec3(-GroutRadius, groutFraction, 0), .EndPoint = New Vec3(-GroutRadius, leng, 0)})
                    obj.Add(New LineSegment3() With {.StartPoint = New Vec3(GroutRadius, groutFraction, 0), .EndPoint = New Vec3(GroutRadius, leng, 0)})
                    obj.Add(New LineSegment3() With {.StartPoint = New Vec3(-GroutRadius, leng, 0), .EndPoint = New Vec3(GroutRadius, leng, 0)})
                End If

                ' The circle sits at the far end when hasEndSphere is set and otherwise at the
                ' origin. This matches the precedence RebuildGeometryCache uses when placing
                ' SphereMesh.
                If SphereMesh IsNot Nothing Then
                    Dim relEndSphereLoc = New Vector2d(0, 0)
                    If _descriptor.properties.hasEndSphere Then
                        relEndSphereLoc = New Vector2d(0, Length())
                    End If
                    obj.AddRange(MakeCircleSegments(relEndSphereLoc.X, relEndSphereLoc.Y, GroutRadius, 15))
                End If

                Return obj
            End Get
        End Property

        ''' <summary>
        ''' A circle of the given radius about (cx, cy) in the local XY plane as n segments.
        ''' </summary>
        Private Shared Function MakeCircleSegments(cx As Double, cy As Double, radius As Double, n As Integer) As List(Of LineSegment3)
            ' Builds n chords; chord i runs from angle 2πi/n to 2π(i+1)/n. The last chord ends at
            ' 2π, which closes the circle. With n = 15, each chord spans 24 degrees.
            Dim segs As New List(Of LineSegment3)(n)
            For i = 0 To n - 1
                Dim a0 = 2 * Math.PI * i / n
                Dim a1 = 2 * Math.PI * (i + 1) / n
                segs.Add(New LineSegment3() With {.StartPoint = New Vec3(cx + radius * Math.Cos(a0), cy + radius * Math.Sin(a0), 0), .EndPoint = New Vec3(cx + radius * Math.Cos(a1), cy + radius * Math.Sin(a1), 0)})
            Next
            Return segs
        End Function

        ''' <summary>
        ''' Euclidean distance between the endpoints. It is also the rod's local Y extent.
        ''' </summary>
        Public Function Length() As Double
            Return (_descriptor.endPoint - _descriptor.startPoint).Length()
        End Function

        ''' <summary>
        ''' The base cache is rebuilt first; this method then overwrites internalBoundingBox and
        ''' adds the rod's triangles.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            Dim bondLengthProportion = _descriptor.getGroutFraction()

            ' Create a REINFORCEMENT mesh.
            Dim groutScale As Double = 3.0
            ' Grout is always drawn three times wider than the rebar. The same factor scales X and
            ' Z of the grout mesh below.
            GroutRadius = RebarRadius * groutScale

            RebarMesh = MakeCylinder(RebarRadius, Length(), 15)
            For i = 0 To RebarMesh.Points.Count - 1
                Dim pp = RebarMesh.Points(i)
                ' Each cylinder point has its Y and Z swapped. Outside 3D systems, the new Z (the
                ' old Y) is also divided by 1000, which squeezes that axis nearly flat.
                If _systemType <> SYSTEM_TYPE.THREE_DIMMENSION Then

                    RebarMesh.Points(i) = New Vec3(pp.X, pp.Z, pp.Y / 1000.0)
                Else
                    RebarMesh.Points(i) = New Vec3(pp.X, pp.Z, pp.Y)
                End If
            Next

            ' The grout mesh is the rebar mesh scaled by 3 in X and Z and compressed along Y into
            ' the bonded stretch. With Length 10 and proportion 0.4, groutStart is 6: a point at Y
            ' 0 maps to 6 and a point at Y 10 maps to 0.4·10 + 6 = 10. A proportion above 1 is
            ' clamped, so the grout never extends beyond the rod.
            If bondLengthProportion > 0 Then
                'make the grout mesh
                bondLengthProportion = Math.Min(bondLengthProportion, 1)
                GroutMesh = New Mesh(True)
                Dim groutStart As Double = Length() * (1 - bondLengthProportion)
                GroutMesh.Points.P = RebarMesh.Points.P.Select(
                Function(p)
                    Return New Vec3(p.X * groutScale, p.Y * bondLengthProportion + groutStart, p.Z * groutScale)
                End Function).ToArray()

                ' Grout points correspond one-to-one to the rebar points, so the rebar triangle
                ' indices are reused.
                GroutMesh.Inds = RebarMesh.Inds
            Else : GroutMesh = Nothing
            End If

            Dim embeddingPoints As Vector3d = Nothing
            ' If both flags are set, only the end sphere is built.
            If _descriptor.properties.hasEndSphere Then
                embeddingPoints = New Vector3d(0.0, Length(), 0.0)
            ElseIf _descriptor.properties.hasStartSphere Then
                embeddingPoints = New Vector3d(0.0, 0.0, 0.0)
            End If

            If embeddingPoints IsNot Nothing Then
                ' The sphere has the grout radius and is shifted along Y to the chosen end.
                SphereMesh = MakeSphereMesh(GroutRadius, 15, 15)
                For i = 0 To SphereMesh.Points.Count - 1
                    Dim p As Vec3 = SphereMesh.Points(i)
                    SphereMesh.Points(i) = New Vec3(p.X, p.Y + embeddingPoints.Y, p.Z)
                Next
            Else : SphereMesh = Nothing
            End If

            ' Each flag widens its own end of the box independently, so both flags extend both
            ' ends. Radially, the box uses GroutRadius whenever grout or either sphere is present.
            ' For example, rebar radius 0.05, length 6, grout and no spheres give X and Z ±0.15
            ' and Y 0..6.
            Dim minY = If(_descriptor.properties.hasStartSphere, -GroutRadius, 0.0)
            Dim locaMaxY = If(_descriptor.properties.hasEndSphere, GroutRadius + Length(), Length())
            Dim radiusXZ = If(bondLengthProportion > 0 OrElse _descriptor.properties.hasStartSphere OrElse _descriptor.properties.hasEndSphere, GroutRadius, RebarRadius)
            Dim box = New BoundingBox3d(-radiusXZ, radiusXZ, minY, locaMaxY, -radiusXZ, radiusXZ)


            ' now, transform the box based on the transform
            Dim BT = GetTransform()
            ' The local box is transformed into world space with the same matrix applied to the
            ' meshes.
            box.Transform(BT)
            internalBoundingBox = box
            ResetRtcData()

            ' Inds is read as a flat triangle list, three indices per triangle. Rebar and sphere
            ' triangles are added to objectTree in world coordinates; grout triangles are not
            ' added.
            For i = 0 To RebarMesh.Inds.Count - 1 Step 3
                Dim p0 = RebarMesh.Points(RebarMesh.Inds(i))
                Dim p1 = RebarMesh.Points(RebarMesh.Inds(i + 1))
                Dim p2 = RebarMesh.Points(RebarMesh.Inds(i + 2))
                objectTree.AddTriangle(0, BT * p0, BT * p1, BT * p2)
            Next

            If SphereMesh IsNot Nothing Then

                For i = 0 To SphereMesh.Inds.Count - 1 Step 3
                    Dim p0 = SphereMesh.Points(SphereMesh.Inds(i))
                    Dim p1 = SphereMesh.Points(SphereMesh.Inds(i + 1))
                    Dim p2 = SphereMesh.Points(SphereMesh.Inds(i + 2))
                    objectTree.AddTriangle(0, BT * p0, BT * p1, BT * p2)
                Next

            End If
            ' Stored so that the local-frame meshes can be placed when drawn.
            GeometryTransform = BT

        End Sub

        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            If Object.ReferenceEquals(Me, entity) = False Then
                MyBase.MemberCopy(entity)

                ' CType throws InvalidCastException when the entity is not a SlopeReinforcement.
                Dim other As SlopeReinforcement = CType(entity, SlopeReinforcement)

                _systemType = other._systemType
                GroutRadius = other.GroutRadius
                RebarRadius = other.RebarRadius
                ' The descriptor is a structure, so its endpoints and properties are copied by
                ' value.
                _descriptor = other._descriptor

                SupportForces = other.SupportForces
                ShowForces = other.ShowForces
                If other.GroutMesh IsNot Nothing Then GroutMesh = New Mesh(other.GroutMesh)
                If other.RebarMesh IsNot Nothing Then RebarMesh = New Mesh(other.RebarMesh)
                If other.SphereMesh IsNot Nothing Then SphereMesh = New Mesh(other.SphereMesh)
            End If
        End Sub

    End Class

    ' Specified Slip Surface Class with GEOMETRY
    <Serializable()>
    Public Class SpecifiedSlipSurface2d
        Inherits GeometryNode

        ''' <summary>
        ''' Selects how the specified slip surface was defined.
        ''' </summary>
        Enum SpecifiedSlip2dType
            CenterRadius
            ThreePoint
            Linear
        End Enum
        ''' <summary>
        ''' These ReadOnly fields can be set only in the constructor.
        ''' </summary>
        Public ReadOnly Type As SpecifiedSlip2dType
        Public ReadOnly DataSourceIndex As Integer

        Public Sub New(key As Integer,
                       slipType As SpecifiedSlip2dType,
                       dsIndex As Integer,
                       slipCircle As Circle2d,
                       points As Polygon3d)
            ' TypeToString is Shared, so it can be called inside MyBase.New before the instance
            ' exists. Key 7 with ThreePoint gives the name "SpecifiedSlip_ThreePoint_7".
            MyBase.New(key, $"SpecifiedSlip_{TypeToString(slipType)}_{key.ToString}", GEOMETRY_DATA_TYPE.POLYLINE, points)
            DataSourceIndex = dsIndex
            Me.Circle = slipCircle
            Me.Type = slipType
        End Sub

        Public Shared Function TypeToString(slipType As SpecifiedSlip2dType) As String
            Select Case slipType
                Case SpecifiedSlip2dType.CenterRadius
                    Return "CenterRadius"
                Case SpecifiedSlip2dType.ThreePoint
                    Return "ThreePoint"
                Case SpecifiedSlip2dType.Linear
                    Return "Linear"
                Case Else
                    ' Reached only for a value outside the three members, for example an integer
                    ' cast to the enum.
                    Throw New NotImplementedException()
            End Select

        End Function

        ''' <summary>
        ''' Field initializers run right after MyBase.New, so this Nothing is overwritten by the
        ''' constructor's assignment.
        ''' </summary>
        Public Circle As Circle2d = Nothing
    End Class

    ''' <summary>
    ''' Carries no state of its own, so copying and cloning depend entirely on EntityBase.
    ''' </summary>
    <Serializable()>
    Public Class StandaloneLegend
        Inherits EntityBase

        Public Const TypeName As String = "Standalone Legend"
        Public Const TypeNamePlural As String = "Standalone Legends"

        Sub New()
        End Sub
        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)
        End Sub
        Public Overrides Function Clone() As EntityBase
            Dim ent As New StandaloneLegend
            ent.MemberCopy(Me)
            Return ent
        End Function
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            If Object.ReferenceEquals(Me, entity) = False Then
                MyBase.MemberCopy(entity)

                ' The cast still throws InvalidCastException when the entity is not a
                ' StandaloneLegend, even though no fields are copied here.
                Dim other As StandaloneLegend = CType(entity, StandaloneLegend)

            End If
        End Sub

    End Class

End Namespace
