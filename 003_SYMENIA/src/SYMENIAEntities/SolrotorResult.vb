' Holds slip surfaces computed for a slice plane, with their slope direction, criticality flags,
' transform and display state, and exposes them as a selectable geometry entity.
' RebuildGeometryCache sets selection and view visibility, passes RotationOrigin to each slip and
' builds ValidSortedSlips. AmendRayTraceCache builds a segment tree from CachedDisplayData, and
' both QueryRayTraceCache overloads trace against it. Clone deep-copies the plane and slips and
' leaves the remaining fields to MemberCopy.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SYMENIADataSource
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.SYMENIADataSource
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports Newtonsoft.Json
Imports System.Xml.Serialization

Namespace SYMENIAEntities
<Serializable()>
Public Class SolrotorResult
    Inherits EntityBase

    Public Const TypeName As String = "SOLROTOR Result"
    Public Const TypeNamePlural As String = "SOLROTOR Results"
    Public Plane As SVCommon.Geometry.Plane3d
    Public SliceFileName As String
    Public UserPrefix As String = String.Empty
    Public RotationOrigin As SVCommon.Geometry.Vector2d = Nothing
    Public StoredSlopeDirection As System.Nullable(Of SLOPE_DIRECTION)
    ''' <summary>
    ''' Used when no direction is stored. An origin X of 10 against a plane point X of 5 gives
    ''' Left_To_Right, and an equal or smaller X gives Right_To_Left.
    ''' </summary>
    Public ReadOnly Property LegacySlopeDirection As SLOPE_DIRECTION
        Get
            Return If((RotationOrigin.X > Plane.Point.X),
                SLOPE_DIRECTION.Left_To_Right,
                SLOPE_DIRECTION.Right_To_Left
            )
        End Get
    End Property
    Public ReadOnly Property SlopeDirection As SLOPE_DIRECTION
        Get
            Return If(StoredSlopeDirection.HasValue, StoredSlopeDirection.Value, LegacySlopeDirection)
        End Get
    End Property
    <XmlArrayItem("USlip")>
    Public SlipSurfaces As List(Of Slope_DEF.UnifiedSlipDescriptor)
    Public InverseTransform As SVCommon.Geometry.Matrix4d
    Public IsOverallCritical As Boolean = False
    Public IsPointGroupCritical As Boolean = False

    <XmlIgnore()>
    Public ValidSortedSlips As New List(Of Slope_DEF.UnifiedSlipDescriptor)
    <XmlIgnore()>
    Public SelectedSlips As New List(Of Integer)
    <XmlIgnore()>
    Public SlipsToShow As New HashSet(Of Slope_DEF.UnifiedSlipDescriptor)
    Public MFFoS As List(Of Slope_DEF.MF_FoS)

    Public FailureProbability As Double()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The key is fixed at -1. The keyed overload below names the entity from its key, so key 7
    ''' gives SolrotorResult_7.
    ''' </summary>
    Public Sub New(plane As SVCommon.Geometry.Plane3d, sliceFileName As String, userPrefix As String, slipSurfaces As List(Of Slope_DEF.UnifiedSlipDescriptor))
        MyBase.New(-1, "SolrotorResult_-1")
        Me.Plane = plane
        Me.SlipSurfaces = slipSurfaces
        Me.SliceFileName = sliceFileName
        Me.UserPrefix = userPrefix
    End Sub

    Public Sub New(key As Integer, plane As SVCommon.Geometry.Plane3d, sliceFileName As String, userPrefix As String, slipSurfaces As List(Of Slope_DEF.UnifiedSlipDescriptor))
        MyBase.New(key, "SolrotorResult_" & key)
        Me.Plane = plane
        Me.SlipSurfaces = slipSurfaces
        Me.SliceFileName = sliceFileName
        Me.UserPrefix = userPrefix
    End Sub

    Public ReadOnly Property DisplayIdWithPrefix As String
        Get
            ' An empty or Nothing prefix yields the file name alone; otherwise the two are joined
            ' by one space.
            If (String.IsNullOrEmpty(UserPrefix)) Then
                Return SliceFileName
            End If

            Return UserPrefix & " " & SliceFileName
        End Get
    End Property

    ''' <summary>
    ''' These caches and the selection tree are skipped by both binary and XML serialization, so a
    ''' loaded object starts without them.
    ''' </summary>
    <NonSerialized()>
    <XmlIgnore()>
    Public CachedDisplayData As SVCommon.Geometry.Polygon3d

    <NonSerialized()>
    <XmlIgnore()>
    Public CachedDisplayBounds As SVCommon.Geometry.BoundingBox3d

    <NonSerialized>
    <XmlIgnore()>
    Public selectionTree As CytaDex.GeometryTree = Nothing
    ''' <summary>
    ''' Visibility is on for the plan, 3D and flyby views and off for the three slice views. A
    ''' Nothing or empty slip list returns before ValidSortedSlips is rebuilt, so that list keeps
    ''' its previous content.
    ''' </summary>
    Public Overrides Sub RebuildGeometryCache()
        Me.DisableAllSelection()
        Me.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
        MyBase.RebuildGeometryCache()

        PerSceneVisibility = New Dictionary(Of DisplayView, Boolean) From {
            {DisplayView.PlanView, True},
            {DisplayView.XYZView, True},
            {DisplayView.XZSlice, False},
            {DisplayView.YZSlice, False},
            {DisplayView.SDSlice, False},
            {DisplayView.XYZFlyby, True}
        }

        If SlipSurfaces.IsNullOrEmpty() Then
            Return
        End If

        For Each member In SlipSurfaces
            If member.Slip3d IsNot Nothing Then
                member.Slip3d.RotationOrigin = RotationOrigin
            End If
        Next

        ' Keeps only valid factors above zero in ascending order, so factors 1.4, 0 and 1.1 give
        ' 1.1, 1.4 and index 0 holds the lowest.
        ValidSortedSlips = (From s In SlipSurfaces Where s.ValidFos AndAlso s.Fos > 0 Order By s.Fos).ToList
    End Sub

    Public Overrides Sub AmendRayTraceCache(Optional cpc As Miscelllaneous.CalculationProgressCallback = Nothing)
        ReallocateGeometryTree(selectionTree, CachedDisplayBounds)

        If selectionTree Is Nothing Then
            Return
        End If

        ' Consecutive points form segments tagged by start index, so n points give n - 1 segments,
        ' each raised 0.001 in Z.
        For i = 0 To CachedDisplayData.Count - 2
            Dim p1 = CachedDisplayData.Item(i)
            Dim p2 = CachedDisplayData.Item(i + 1)
            selectionTree.AddSegment(CULng(i), New SVCommon.Geometry.Vec3(p1.X, p1.Y, p1.Z + 0.001), New SVCommon.Geometry.Vec3(p2.X, p2.Y, p2.Z + 0.001))
        Next
    End Sub

    ''' <summary>
    ''' Only selection mode 0 with a built tree is traced. Other cases return t = -1, and the
    ''' collection index is always 0.
    ''' </summary>
    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As SVCommon.Geometry.Vec3, direction As SVCommon.Geometry.Vec3, frustum As SVCommon.Geometry.Mat4) As (t As Double, collectionIndex As Integer, member As EntityBase)
        If config.selectionMode = 0 AndAlso Not selectionTree Is Nothing Then
            Return (selectionTree.TraceFrustumSingle(origin, frustum).t, 0, Me)
        Else
            Return (-1, 0, Me)
        End If
    End Function

    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As SVCommon.Geometry.Vec3, frustum As SVCommon.Geometry.Mat4, onlyVisible As Boolean) As List(Of (collectionIndex As Integer, position As SVCommon.Geometry.Vec3, member As EntityBase))
        If config.selectionMode = 0 AndAlso Not selectionTree Is Nothing Then
            Dim result = selectionTree.TraceFrustumSingle(origin, frustum)
            ' Returns one whole-object hit only when the trace distance is not negative; otherwise
            ' the result is an empty list.
            If result.t >= 0 Then
                Return {(collectionIndex:=0, position:=result.hit, member:=DirectCast(Me, EntityBase))}.ToList
            End If
        End If

        Return New List(Of (collectionIndex As Integer, position As SVCommon.Geometry.Vec3, member As EntityBase))
    End Function

    ''' <summary>
    ''' A source of another type copies only the base members. The lists and the set become new
    ''' collections of the same elements, InverseTransform goes through its copy constructor, and
    ''' Plane and MFFoS are assigned directly.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
        MyBase.MemberCopy(entity)

        Dim member = TryCast(entity, SolrotorResult)

        If member IsNot Nothing Then
            SelectedSlips = New List(Of Integer)(member.SelectedSlips)
            UserPrefix = member.UserPrefix
            Plane = member.Plane
            SlipSurfaces = New List(Of Slope_DEF.UnifiedSlipDescriptor)(member.SlipSurfaces)
            SliceFileName = member.SliceFileName
            SlipsToShow = New HashSet(Of Slope_DEF.UnifiedSlipDescriptor)(member.SlipsToShow)
            InverseTransform = New SVCommon.Geometry.Matrix4d(member.InverseTransform)
            IsOverallCritical = member.IsOverallCritical
            IsPointGroupCritical = member.IsPointGroupCritical
            MFFoS = member.MFFoS
        End If
    End Sub

    Public Overrides Function Clone() As EntityBase
        Dim member As New SolrotorResult(Key, Plane.DeepClone(False), SliceFileName, UserPrefix, SlipSurfaces.DeepClone(False))
        ' MemberCopy reassigns Plane and SlipSurfaces from the source. The deep clones are
        ' therefore saved first and restored after it, so the clone does not share them with the
        ' source.
        Dim clonedPlane = member.Plane
        Dim clonedSlips = member.SlipSurfaces
        member.MemberCopy(Me)
        member.Plane = clonedPlane
        member.SlipSurfaces = clonedSlips
        Return member
    End Function

    Public Overrides ReadOnly Property EntityTypeName() As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeNamePlural() As String
        Get
            Return TypeNamePlural
        End Get
    End Property
End Class
End Namespace
