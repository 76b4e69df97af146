' Ties a filled entity to a OneWellPump and builds its ray-trace geometry from that pump. Clone
' copies base members, then the pump and the Is3d flag, which MemberCopy does not set here.
' AmendRayTraceCache picks a layout from Is3d. In 3D it fits the geometry tree around the pump's
' two position polygons and adds both polygons' segments. Otherwise it adds one vertical segment
' at the pump's X, running from top to bottom elevation. The method reads the pump, so it needs a
' Well built with the three-argument constructor or cloned from one.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.Extensions.CloneExtensions

Namespace SYMENIAEntities
  Public Class Well
    Inherits FilledEntity

    Public Sub New()
      MyBase.New()
    End Sub


    Public Sub New(key As Integer, name As String, authoritativeWell As OneWellPump)

      MyBase.New(key, name)
      _authoritativeWell = authoritativeWell

    End Sub


    Public Overrides Function Clone() As EntityBase
      Dim rval As New Well

      rval.MemberCopy(Me)
      ' The pump field is private, so Clone sets it directly after MemberCopy.
      rval._authoritativeWell = _authoritativeWell
      rval.Is3d = Is3d

      Return rval
    End Function

    Public Const TypeName As String = "Well"

    Public Const TypeNamePlural As String = "Wells"

    Public Is3d As Boolean

    Private _authoritativeWell As OneWellPump

    Public ReadOnly Property AuthoritativeWell() As OneWellPump
      Get
        Return _authoritativeWell
      End Get
    End Property


    <XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeName As String
      Get
        Return "Well"
      End Get
    End Property
    <XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
      Get
        Return "Wells"
      End Get
    End Property

    Public Overrides Sub AmendRayTraceCache(Optional cpc As Miscelllaneous.CalculationProgressCallback = Nothing)

      If Is3d Then

        ' First compute a BB for this whole damn system
        Dim bb3d As New BoundingBox3d(_authoritativeWell.Positions3D1)
        ' The box must cover both polygons before the tree is reallocated, because the segments of
        ' both are added to it.
        bb3d.Combine(_authoritativeWell.Positions3D2)
        EntityBase.ReallocateGeometryTree(meshTree, bb3d)

        For Each poly As Polygon3d In {_authoritativeWell.Positions3D1, _authoritativeWell.Positions3D2}
          AddSegmentsToRTC(poly, False, True, 1)
        Next

      Else

        ' In 2D, elevation goes in Y and Z is zero: X = 5, top 10, bottom 2 gives a segment from
        ' (5, 10, 0) to (5, 2, 0).
        Dim topp As New Vector3d(_authoritativeWell.X, _authoritativeWell.TopElevation, 0.0)
        Dim botp As New Vector3d(_authoritativeWell.X, _authoritativeWell.BottomElevation, 0.0)

        Dim bb3d As New BoundingBox3d({topp, botp})
        ' Both points share X and Z, so the box is flat in those axes before this call.
        bb3d.EnsureMinimumSeparation()
        EntityBase.ReallocateGeometryTree(meshTree, bb3d)

        'if we can make our 3D structures reflect their 2D projections many calculations would be simplified
        meshTree.AddSegment(0, topp.ToVec3, botp.ToVec3)

      End If

    End Sub


  End Class

End Namespace
