' Defines two load entities for a slope model: a 2D load built from either line-load or
' distributed-load data, and a 3D load drawn as arrows from an acting point or from a region's
' outline. Both classes follow the same picking cycle. RebuildGeometryCache derives points from
' the load data, computes a bounding box from them, sizes a GeometryTree from that box and fills
' it with numbered segments. QueryRayTraceCache then traces against that tree. Clone builds an
' empty instance and fills it through MemberCopy, so any new field has to be copied there as well.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports CytaDex

Namespace SYMENIAEntities
  ''' <summary>
  ''' A 2D external load. Its geometry comes from DataLine when that is set, otherwise from
  ''' DataDist. The constructor prefers DataLine when both are given, but the picking code adds
  ''' segments for both.
  ''' </summary>
  <Serializable> Public Class ExternalLoad
    Inherits EntityBase
    Public DataLine As SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad = Nothing
    Public DataDist As SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad = Nothing
    ''' <summary>
    ''' Only set by the constructor on the distributed-load path, so it stays False for line loads.
    ''' </summary>
    Public PondedWater As Boolean
    Public StageIndex As Integer
    Public UnitType As UNIT_TYPE
    Public ShowLabel As Boolean
    Public LabelFontKey As Integer

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Label settings are copied from whichever data object is used. A font key of zero or less is
    ''' replaced by 398. When both data objects are Nothing, ShowLabel and LabelFontKey keep their
    ''' defaults and blnPonded is ignored.
    ''' </summary>
    Public Sub New(key As Integer, dataLine As SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad,
                   dataDist As SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad,
                   stageIndex As Integer, unitType As UNIT_TYPE,
                   Optional blnPonded As Boolean = False)
      MyBase.New(key, "ExternalLoad_" & key.ToString)
      Me.DataLine = dataLine
      Me.DataDist = dataDist
      Me.StageIndex = stageIndex
      Me.UnitType = unitType
      If Me.DataLine IsNot Nothing Then
        Me.ShowLabel = DataLine.blnShowLabel
        Me.LabelFontKey = If(DataLine.LabelFontKey > 0, DataLine.LabelFontKey, 398)
      ElseIf Me.DataDist IsNot Nothing Then
        Me.ShowLabel = DataDist.blnShowLabel
        Me.LabelFontKey = If(DataDist.LabelFontKey > 0, DataDist.LabelFontKey, 398)
        Me.PondedWater = blnPonded
      End If
    End Sub


    ''' <summary>
    ''' Starts from the parameterless constructor so that MemberCopy alone decides what the clone
    ''' carries.
    ''' </summary>
    Public Overrides Function Clone() As EntityBase
      Dim entity As ExternalLoad = New ExternalLoad
      entity.MemberCopy(Me)
      Return entity
    End Function

    Public Structure LoadLocation
      Public startPoint As Vector3d
      Public endPoint As Vector3d
      Public magnitude As Double
      Public areaLoad As Boolean
    End Structure


    ''' <summary>
    ''' XmlIgnore keeps these fixed display names out of XML serialization.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeName As String
      Get
        Return "Force Load"
      End Get
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
      Get
        Return "Force Loads"
      End Get
    End Property


#Region "RayTracing & Picking Implementation"

    <Xml.Serialization.XmlIgnore>
    Public Overrides ReadOnly Property SelectionObjectOutline As List(Of LineSegment3)
      Get
        Dim segs = New List(Of LineSegment3)
        If Me.DataLine IsNot Nothing Then
          segs.Add(New LineSegment3(New Vec3(Me.DataLine.ActingPoint.X, Me.DataLine.ActingPoint.Y, 0.0), New Vec3(Me.DataLine.StartingPoint.X, Me.DataLine.StartingPoint.Y, 0.0)))
        ElseIf Me.DataDist IsNot Nothing Then
          ' LinesList is read in blocks of six points, and each block yields four outline
          ' segments. A trailing block of fewer than six points is skipped, and a list shorter
          ' than six yields no outline. All Z values are forced to 0.
          For i = 0 To Me.DataDist.LinesList.Count - 6 Step 6
            With Me.DataDist.LinesList
              Dim p1 = .Item(i + 0)
              Dim p2 = .Item(i + 1)
              Dim p3 = .Item(i + 2)
              Dim p4 = .Item(i + 3)
              Dim p5 = .Item(i + 4) 'bottom left
              Dim p6 = .Item(i + 5) 'bottom right
              segs.Add(New LineSegment3 With {.StartPoint = New Vec3(p1.X, p1.Y, 0), .EndPoint = New Vec3(p2.X, p2.Y, 0)}) 'should only need the top vertical line 1-2
              segs.Add(New LineSegment3 With {.StartPoint = New Vec3(p1.X, p1.Y, 0), .EndPoint = New Vec3(p5.X, p5.Y, 0)}) 'top left to bottom left
              segs.Add(New LineSegment3 With {.StartPoint = New Vec3(p5.X, p5.Y, 0), .EndPoint = New Vec3(p6.X, p6.Y, 0)}) 'bottom left to bottom right
              segs.Add(New LineSegment3 With {.StartPoint = New Vec3(p3.X, p3.Y, 0), .EndPoint = New Vec3(p4.X, p4.Y, 0)}) 'top right
            End With
          Next
        End If
        Return segs
      End Get
    End Property


    ''' <summary>
    ''' Built by RebuildGeometryCache and read by QueryRayTraceCache, so a rebuild must happen
    ''' before the first query.
    ''' </summary>
    Protected segmentsTree As GeometryTree = Nothing

    ''' <summary>
    ''' Returns (hit distance, segment id, this entity). EntireObject always reports id 0,
    ''' LineSegments reports the id that RebuildGeometryCache gave the hit segment, and any other
    ''' mode returns -1 for both.
    ''' </summary>
    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)
      Select Case config.selectionMode
        Case SelectionMode.EntireObject
          Return (Me.segmentsTree.TraceFrustumSingle(origin, frustum).t, 0, Me)
        Case SelectionMode.LineSegments
          Dim t = Me.segmentsTree.TraceFrustumSingle(origin, frustum)
          Return (t.t, CInt(t.id), Me)
        Case Else
          Return (-1, -1, Me)
      End Select
    End Function

    ''' <summary>
    ''' The bounding box must be computed before ReallocateGeometryTree, because the tree is sized
    ''' from it. A line load adds one segment with id 0. For a distributed load, each pair (2k,
    ''' 2k+1) becomes segment k. Then each even point is joined to the next even point, with id i +
    ''' Count\2. With six points that gives pairs (0,1), (2,3), (4,5) as ids 0–2, then 0→2 as id 3
    ''' and 2→4 as id 5. At i = 4 the check 6 &lt; 6 fails, so no segment is added.
    ''' </summary>
    Public Overrides Sub RebuildGeometryCache()
      MyBase.RebuildGeometryCache()
      Me.ResizeSelectionArrays(0, 0, 0)
      Me.internalBoundingBox = Me.GetBoundingBox
      ReallocateGeometryTree(Me.segmentsTree, Me.internalBoundingBox)
      If Me.DataLine IsNot Nothing Then
        Me.segmentsTree.AddSegment(0, Me.DataLine.ActingPoint.ToVector2d.ToVector3d.ToVec3, Me.DataLine.StartingPoint.ToVector2d.ToVector3d.ToVec3)
      End If
      If Me.DataDist IsNot Nothing Then
        For i = 0 To (Me.DataDist.LinesList.Count \ 2) - 1
          Me.segmentsTree.AddSegment(i, Me.DataDist.LinesList(i * 2).ToVector2d.ToVector3d.ToVec3, Me.DataDist.LinesList(i * 2 + 1).ToVector2d.ToVector3d.ToVec3)
        Next
        For i = 0 To Me.DataDist.LinesList.Count - 1 Step 2
          If i + 2 < Me.DataDist.LinesList.Count Then
            Me.segmentsTree.AddSegment(i + Me.DataDist.LinesList.Count \ 2, Me.DataDist.LinesList(i).ToVector2d.ToVector3d.ToVec3, Me.DataDist.LinesList(i + 2).ToVector2d.ToVector3d.ToVec3)
          End If
        Next
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Points pass through ToVector2d before being combined, the same conversion the tree segments
    ''' use. The box therefore encloses exactly the points that RebuildGeometryCache inserts.
    ''' </summary>
    Public Function GetBoundingBox() As BoundingBox3d
      Dim bb = New BoundingBox3d
      If Me.DataLine IsNot Nothing Then
        bb.Combine(Me.DataLine.ActingPoint.ToVector2d.ToVector3d)
        bb.Combine(Me.DataLine.StartingPoint.ToVector2d.ToVector3d)
      End If
      If Me.DataDist IsNot Nothing Then
        For i2 = 0 To Me.DataDist.LinesList.Count - 1
          bb.Combine(Me.DataDist.LinesList(i2).ToVector2d.ToVector3d)
        Next
      End If
      Return bb
    End Function

    ''' <summary>
    ''' A self-copy is a no-op. Both data objects are replaced with DeepClone(False) results, and
    ''' the scalar fields are copied by value. The cast throws if entity is not an ExternalLoad.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
      If Not Object.ReferenceEquals(Me, entity) Then
        MyBase.MemberCopy(entity)
        Dim f1 As ExternalLoad = CType(entity, ExternalLoad)
        Me.DataLine = f1.DataLine.DeepClone(False)
        Me.DataDist = f1.DataDist.DeepClone(False)
        Me.StageIndex = f1.StageIndex
        Me.UnitType = f1.UnitType
        Me.ShowLabel = f1.ShowLabel
        Me.LabelFontKey = f1.LabelFontKey
        Me.PondedWater = f1.PondedWater
      End If
    End Sub

  End Class


  ''' <summary>
  ''' A 3D external load drawn as arrows. RegionID = -1 means a point load at ActingPoint. Any other
  ''' value indexes ds.RegionInfoList and produces one arrow per region vertex or circle sample
  ''' point.
  ''' </summary>
  Public Class ExternalLoad3D
    Inherits EntityBase

    'field variables
    Public RegionID As Integer = -1
    Public ActingPoint As Vector3d = Nothing
    ''' <summary>
    ''' Used only for its direction and for the zero check. Arrow length comes from the model height
    ''' and LengthFactor, not from this vector's length.
    ''' </summary>
    Public Magnitude As Vector3d = Nothing
    Public LineStroke As LINE_STROKE = Nothing
    Public ShowLabel As Boolean
    Public LabelFontKey As Integer = 398
    Public LengthFactor As Double = 1
    ''' <summary>
    ''' Per-stage multipliers read by GetStageFactor; Nothing is allowed.
    ''' </summary>
    Public StageFactors As List(Of Double) = Nothing
    Public LabelSpacingInterval As Integer = 1

    ''' <summary>
    ''' Supplies the model bounding box, the global rotation settings, the region list and the top
    ''' surface. Every point-generation method dereferences it, so it must be set before
    ''' RebuildGeometryCache.
    ''' </summary>
    Public ds As SVSFEModels.SYMENIAFrontEndModelSource

    Public Const TypeName As String = "External Load 3D"
    Public Const TypeNamePlural As String = "External Loads 3D"

    ''' <summary>
    ''' A lineStroke of Nothing is replaced with a new LINE_STROKE, and a labelFontKey of zero or
    ''' less becomes 398.
    ''' </summary>
    Public Sub New(key As Integer, regionId As Integer, actingPoint As Vector3d, magnitude As Vector3d, stageFactors As List(Of Double), lineStroke As LINE_STROKE, lengthFactor As Double, FEModelDataSource As SYMENIA.SVSFEModels.SYMENIAFrontEndModelSource, blnShowLabel As Boolean, labelFontKey As Integer, Optional labelSpacingInterval As Integer = 1)
      MyBase.New(key, TypeName & "_" & CStr(key))
      Me.RegionID = regionId
      Me.ActingPoint = actingPoint
      Me.Magnitude = magnitude
      Me.StageFactors = stageFactors
      Me.LineStroke = If(lineStroke IsNot Nothing, lineStroke, New LINE_STROKE)
      Me.LengthFactor = lengthFactor
      Me.LabelSpacingInterval = labelSpacingInterval
      Me.ShowLabel = blnShowLabel
      Me.LabelFontKey = If(labelFontKey > 0, labelFontKey, 398)
      ds = FEModelDataSource
    End Sub

    Public Sub New()
    End Sub

    Public Function GetStageFactor(stageIndex As Integer) As Double
      ' EVNERA always gets 1.0. A stage past the end of the list reuses the last factor: {1.0,
      ' 0.8} at stage 5 gives 0.8. An empty or missing list gives 1.0.
      If Me.StageFactors IsNot Nothing AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
        If Me.StageFactors.Count > stageIndex Then
          Return Me.StageFactors(stageIndex)
        ElseIf Me.StageFactors.Count > 0 Then
          Return Me.StageFactors(Me.StageFactors.Count - 1)
        Else
          Return 1.0
        End If
      Else
        Return 1.0
      End If
    End Function

#Region "RayTracing & Picking Implementation"

    Protected segmentsTree As GeometryTree = Nothing

    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)
      ' Returns no hit until RebuildGeometryCache has created the tree.
      If Me.segmentsTree Is Nothing Then Return (-1, -1, Me)
      Select Case config.selectionMode
        Case SelectionMode.EntireObject
          Return (Me.segmentsTree.TraceFrustumSingle(origin, frustum).t, 0, Me)
        Case SelectionMode.LineSegments
          Dim t = Me.segmentsTree.TraceFrustumSingle(origin, frustum)
          Return (t.t, CInt(t.id), Me)
        Case Else
          Return (-1, -1, Me)
      End Select
    End Function

    ''' <summary>
    ''' The point lists and the id counter are reset first, so repeated rebuilds do not accumulate
    ''' segments. Points must exist before GetBoundingBox, and the box must exist before the tree is
    ''' allocated. PointLoadPoints always adds exactly one point pair, which is why startPts(0) can
    ''' be read on that path.
    ''' </summary>
    Public Overrides Sub RebuildGeometryCache()
      MyBase.RebuildGeometryCache()
      Me.ResizeSelectionArrays(0, 0, 0)
      Me.startPts.Clear()
      Me.endPts.Clear()
      Me.ip = 0
      If Me.RegionID = -1 Then
        PointLoadPoints()
      Else
        DistributedLoadPoints()
      End If
      Me.internalBoundingBox = Me.GetBoundingBox
      ReallocateGeometryTree(Me.segmentsTree, Me.internalBoundingBox)

      'Add the arrow (line)
      If Me.RegionID = -1 AndAlso Me.startPts(0) IsNot Nothing AndAlso Me.endPts(0) IsNot Nothing Then
        Me.segmentsTree.AddSegment(ip, Me.startPts(0).ToVec3, Me.endPts(0).ToVec3)
        ip += 1
      End If

      'Add the arrow & distributed load loading region edge
      If RegionID <> -1 Then
        ' Arrow shafts take ids 0 to n-1. The next loop joins consecutive arrow tips and wraps the
        ' last back to the first with Mod, taking ids n to 2n-1. With four tips, the edges are
        ' 0→1, 1→2, 2→3 and 3→0. Tips from all polygons and circles form one chain in the order
        ' they were added. With no points, neither loop runs.
        For i = 0 To (Me.startPts.Count - 1)
          Me.segmentsTree.AddSegment(ip, Me.startPts(i).ToVec3, Me.endPts(i).ToVec3)
          ip += 1
        Next
        For i = 0 To Me.endPts.Count - 1
          Me.segmentsTree.AddSegment(ip, Me.endPts(i).ToVec3, Me.endPts((i + 1) Mod Me.endPts.Count).ToVec3)
          ip += 1
        Next
      End If

    End Sub
    ''' <summary>
    ''' Running segment id, reset to 0 at the start of each rebuild.
    ''' </summary>
    Public ip As Integer = 0
#End Region


    ''' <summary>
    ''' Parallel lists: endPts(i) is the arrow tip for startPts(i). They are rebuilt on each cache
    ''' refresh and are not carried over by MemberCopy, so a clone starts with empty lists.
    ''' </summary>
    Public startPts As New List(Of Vector3d)
    Public endPts As New List(Of Vector3d)
    ''' <summary>
    ''' X and Y of the load direction are negated while Z is kept, then scaled to ds height times
    ''' LengthFactor. For Magnitude (3, 0, 4), the length is 5 and the unit offset is (-0.6, 0,
    ''' 0.8). With DeltaZ 50 and LengthFactor 0.2, the tip lies at ActingPoint + (-6, 0, 8). A zero
    ''' Magnitude leaves the offset at zero, so both points coincide.
    ''' </summary>
    Public Sub PointLoadPoints()
      Dim arrowLength = ds.BoundingBox.DeltaZ * LengthFactor
      Dim mag = Magnitude.Length

      'work our unit vector as an offset from start point
      Dim unitVector As New Vector3d
      If mag > 0 Then
        unitVector.SetValues(-Magnitude.X / mag, -Magnitude.Y / mag, Magnitude.Z / mag)
        unitVector = unitVector * arrowLength
        If ds.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso
                   ds.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then
          ' When the slope settings enable rotation, the offset is turned about Z by the negative
          ' of the configured angle.
          unitVector.RotateZ(-ds.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
        End If
      End If
      startPts.Add(ActingPoint)
      endPts.Add(ActingPoint + unitVector)
    End Sub

    ''' <summary>
    ''' Uses the same offset rule as PointLoadPoints, applied at every sample point of the region.
    ''' </summary>
    Public Sub DistributedLoadPoints()

      Dim arrowLength = ds.BoundingBox.DeltaZ * LengthFactor
      Dim mag = Magnitude.Length

      'get the unit vector as an offset from start point
      Dim unitVector As New Vector3d
      If mag > 0 Then
        unitVector.SetValues(-Magnitude.X / mag, -Magnitude.Y / mag, Magnitude.Z / mag)
        unitVector = unitVector * arrowLength
        If ds.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso
                    ds.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then
          unitVector.RotateZ(-ds.GlobalModelSettings.SlopeAnalysisSettings.RotationAngle)
        End If
      End If

      'Load points for distributed Load region

      If RegionID < ds.RegionInfoList.Count Then
        Dim rgnObj As OneRegion = CType(ds.RegionInfoList(Me.RegionID), OneRegion)
        Dim profile = ds.CompositeOriginalTopSurface

        ''points
        ''for each polygon 
        For Each pngi As OneRegionPolygon In rgnObj.PolygonList
          Dim ii As Integer = -1
          For Each pt In pngi.pVertex
            ii += 1
            ' Each vertex is lifted onto the composite original top surface, so arrows start at
            ' ground level rather than at the stored vertex height.
            Dim pt1 As New Vector3d(pt.X, pt.Y, profile.GetInterpolatedElevation(pt.X, pt.Y, False))
            startPts.Add(pt1)
            endPts.Add(pt1 + unitVector)
          Next ''each vertex, starting with first 
        Next ''for each polygon

        ''Circle
        ''for each circle
        For Each pngi As OneRegionCircle In rgnObj.CircleList
          ' Each circle contributes five arrows: its centre and the four points one radius away
          ' along +X, -X, +Y and -Y. Each point's elevation is interpolated from the top surface.
          Dim cntPt As New Vector3d(pngi.point0.X, pngi.point0.Y, 0)
          cntPt.Z = profile.GetInterpolatedElevation(cntPt.X, cntPt.Y, False)
          startPts.Add(cntPt)
          endPts.Add(cntPt + unitVector)

          Dim pt1 As New Vector3d(cntPt.X - pngi.radius, cntPt.Y, 0)
          pt1.Z = profile.GetInterpolatedElevation(pt1.X, pt1.Y, False)
          startPts.Add(pt1)
          endPts.Add(pt1 + unitVector)

          Dim pt2 As New Vector3d(cntPt.X + pngi.radius, cntPt.Y, 0)
          pt2.Z = profile.GetInterpolatedElevation(pt2.X, pt2.Y, False)
          startPts.Add(pt2)
          endPts.Add(pt2 + unitVector)

          Dim pt3 As New Vector3d(cntPt.X, cntPt.Y + pngi.radius, 0)
          pt3.Z = profile.GetInterpolatedElevation(pt3.X, pt3.Y, False)
          startPts.Add(pt3)
          endPts.Add(pt3 + unitVector)

          Dim pt4 As New Vector3d(cntPt.X, cntPt.Y - pngi.radius, 0)
          pt4.Z = profile.GetInterpolatedElevation(pt4.X, pt4.Y, False)
          startPts.Add(pt4)
          endPts.Add(pt4 + unitVector)

        Next ''for each circle
      End If

    End Sub
    ''' <summary>
    ''' Spans both arrow ends, so the box includes the tips as well as the ground points. It is
    ''' empty when no points have been generated.
    ''' </summary>
    Public Function GetBoundingBox() As BoundingBox3d
      Dim bb = New BoundingBox3d
      For i = 0 To Me.startPts.Count - 1
        bb.Combine(Me.startPts(i))
        bb.Combine(Me.endPts(i))
      Next
      Return bb
    End Function

    Public Overrides Function Clone() As EntityBase
      Dim lo = New ExternalLoad3D()
      lo.MemberCopy(Me)
      Return lo
    End Function

    ''' <summary>
    ''' StageFactors gets a new list with the same values, while the other fields are assigned
    ''' directly, including the shared data source ds. The cast throws if entity is not an
    ''' ExternalLoad3D.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
      If Not Object.ReferenceEquals(Me, entity) Then
        MyBase.MemberCopy(entity)
        Dim f1 As ExternalLoad3D = CType(entity, ExternalLoad3D)
        Me.RegionID = f1.RegionID
        Me.ActingPoint = f1.ActingPoint
        Me.Magnitude = f1.Magnitude
        Me.LineStroke = f1.LineStroke
        Me.LengthFactor = f1.LengthFactor
        Me.ShowLabel = f1.ShowLabel
        Me.LabelFontKey = f1.LabelFontKey
        Me.StageFactors = If(f1.StageFactors IsNot Nothing, New List(Of Double)(f1.StageFactors), Nothing)
        Me.LabelSpacingInterval = f1.LabelSpacingInterval
        Me.ds = f1.ds
      End If
    End Sub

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
