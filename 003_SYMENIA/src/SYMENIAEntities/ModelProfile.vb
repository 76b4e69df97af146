' Models a vertical section defined by two plan points. Lines captured from other entities, or
' imported directly, are flattened into the section's 2D frame, then simplified, cleaned and split
' into closed polygons. Each polygon is tagged with a material from PointMap. RebuildGeometryCache
' drives this path in order: UpdateTransforms must run first, because CacheLines and all 2D/3D
' conversions read the cached matrices. CacheLines then fills cachedLines, RebuildRegionsFromLines
' produces Regions, and each region is triangulated and lifted back to 3D for display and picking.
' Until OriginPoint and SecondPoint both hold numbers, no regions are built.
Option Strict On

Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SYMENIAUtilities.algo
Imports NLog


Namespace SYMENIAEntities
    <Serializable>
    Public Class ModelProfile
        Inherits FilledEntity
        Implements CloneExtensions.IDeepCopy


#Region "Public Classes"

        ''' <summary>
        ''' Annotations on the ModelProfile's poly
        ''' </summary>
        Public Class Region

            ''' <summary>
            ''' The <see cref="Poly2"/> that marks the region's extents
            ''' </summary>
            Public Poly As Poly2

            ''' <summary>
            ''' The name of this <see cref="ModelProfile.Region"/>'s <see cref="SymeniaMat"/>
            ''' </summary>
            Public Mat As String

            ''' <summary>
            ''' The Soil Layer's Id
            ''' </summary>
            Public SoilId As Integer = -1

            ''' <summary>
            ''' The cached geometry poly
            ''' </summary>
            <XmlIgnore>
            Public Poly3d As Poly3

            ''' <summary>
            ''' The cached gfx
            ''' </summary>
            <XmlIgnore>
            Public Gfx As GFX.MeshIntermediateCache

            ''' <summary>
            ''' Holds the PointMap entry whose point fell inside Poly and set Mat. It stays Nothing
            ''' when the region received UnassignedMatName.
            ''' </summary>
            <XmlIgnore>
            Public MappingPoint As PointMatMapping

        End Class


        ''' <summary>
        ''' Pairs a point in the profile's 2D frame with a material name. RebuildRegionsFromLines
        ''' gives a region the Mat of the first mapping whose point lies inside it.
        ''' </summary>
        Public Class PointMatMapping
            Public Point As Vec2
            Public Mat As String
        End Class

#End Region


        ''' <summary>
        ''' This is the plan (X, Y) start of the section line. NaN means not yet set, which makes
        ''' IsValid false and stops region building. SecondPoint - OriginPoint supplies the
        ''' horizontal direction of the vertical plane.
        ''' </summary>
        Public OriginPoint As New Vec2(Double.NaN, Double.NaN)

        Public SecondPoint As New Vec2(Double.NaN, Double.NaN)

        Public PointMap As New List(Of PointMatMapping)

        ''' <summary>
        ''' Douglas-Peucker tolerance, in profile 2D units, applied to each cached line before
        ''' segment cleaning.
        ''' </summary>
        Public LineSimplificationTol As Double = 0.001

        ''' <summary>
        ''' Cleaning Point Tol
        ''' </summary>
        Public PointMergeTol As Double = 0.001

        ''' <summary>
        ''' Cleaning Split Tol
        ''' </summary>
        Public PointSegmentSplitTol As Double = 0.001

        ''' <summary>
        ''' The keys of the Captured ProfileLines
        ''' </summary>
        Public CapturedLineKeys As New List(Of Integer)

        ''' <summary>
        ''' Lines already expressed in the profile's 2D frame. CacheLines copies them into
        ''' cachedLines and sets this field to Nothing once the profile is valid.
        ''' </summary>
        Public ImportedLines As Geometry.Polyline2() = Nothing


        Public Const UnassignedMatName As String = "Unassigned"


        ' --- CACHED VALUES ---

        ''' <summary>
        ''' Cached Regions
        ''' </summary>
        <XmlIgnore>
        Public Regions As New List(Of Region)

        ''' <summary>
        ''' Starts as an empty array, so the projection loop in CacheLines runs zero times when no
        ''' captured lines have been assigned.
        ''' </summary>
        <XmlIgnore>
        Public CapturedLines As GeometryNode() = New GeometryNode(-1) {}

#Region "Cached Values"

        ''' <summary>
        ''' Cached Lines from captured Lines or Imported Lines
        ''' </summary>
        Private cachedLines As List(Of Polyline2)

        ''' <summary>
        ''' Filled by UpdateTransforms. trans2dTo3d maps (x, y, 0) in profile space onto the
        ''' vertical plane. trans3dTo2d is the counterpart used to flatten captured lines.
        ''' </summary>
        Private trans2dTo3d As Mat4

        Private trans3dTo2d As Mat4


        Private planeRep As Plane3d

        ''' <summary>
        ''' Cached Plane
        ''' </summary>
        Public ReadOnly Property Plane As Plane3d
            Get
                Return planeRep
            End Get
        End Property


        ''' <summary>
        ''' Local Transform
        ''' </summary>
        Public ReadOnly Property LocalTransform As Matrix4d
            Get
                Return New Matrix4d(trans3dTo2d)
            End Get
        End Property

#End Region


#Region "Creator"

        ''' <summary>
        ''' XmlSerializer and Clone use this parameterless constructor. Unlike the keyed
        ''' constructor, it leaves ShowFill and ShowLines at their base defaults.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)

            ShowFill = True
            ShowLines = True
        End Sub

#End Region


#Region "Cache"


        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            ' --- Simple BB ---
            Dim bb As New BoundingBox2d()

            ' The initial box covers only the two plan points. Each region's lifted vertices are
            ' combined into it further down.
            bb.Combine(OriginPoint)
            bb.Combine(SecondPoint)

            internalBoundingBox = New BoundingBox3d(bb, Single.MaxValue, Single.MinValue)

            ' Must come before CacheLines, which projects captured lines with trans3dTo2d, and
            ' before regions are lifted to 3D with trans2dTo3d.
            UpdateTransforms()

            ' --- Lines ---
            CacheLines()

            ' --- Regions ---
            RebuildRegionsFromLines()


            ' - Gfx -
            For Each profileRegion As Region In Regions

                ' - Coarse Extent -
                Dim msh As Mesh2 = CalroTec.Algorithms.Polygons.PolygonToMesh(profileRegion.Poly, holes:=Nothing, tol:=0.001)

                ' --- New Poly3

                profileRegion.Poly3d = New Poly3(profileRegion.Poly.Count)
                For i As Integer = 0 To profileRegion.Poly.Count - 1
                    profileRegion.Poly3d(i) = Point2dTo3d(profileRegion.Poly(i))

                    internalBoundingBox.Combine(profileRegion.Poly3d(i))
                Next


                ' - New Gfx -
                Dim msh3d As New CalroTec.Geometry.Mesh(New Geometry.Points3(msh.Points.Count), msh.Inds, False)
                ' The 2D triangulation's index list is reused unchanged. Only its vertices are
                ' lifted onto the plane, so each triangle still refers to the same vertex slots.
                For i As Integer = 0 To msh.Points.Count - 1
                    msh3d.Points(i) = Point2dTo3d(msh.Points(i))
                Next

                profileRegion.Gfx = New GFX.MeshIntermediateCache(msh3d, True)

            Next

            ' Selection slots and points-tree entries correspond to PointMap entries, with entry i
            ' stored under key i. Region meshes go into the object tree for picking.
            ResetRtcData()
            ResizeSelectionArrays(PointMap.Count, 0, 0)

            For Each profileRegion In Regions
                BuildMeshRtc(profileRegion.Gfx.Mesh, Nothing, objectTree, Nothing)
            Next

            For i = 0 To PointMap.Count - 1
                Dim matMapping = PointMap(i)

                pointsTree.AddPoint(CULng(i), Point2dTo3d(matMapping.Point))
            Next
        End Sub


        ''' <summary>
        ''' MakeVerticalBasisTransforms returns the 3D-to-2D matrix as Item1 and the 2D-to-3D matrix
        ''' as Item2. The plane is built through both plan points at Z = 0.
        ''' </summary>
        Public Sub UpdateTransforms()
            ' - Matricies -
            Dim mats = FenceProjection.MakeVerticalBasisTransforms(OriginPoint, SecondPoint - OriginPoint)

            trans2dTo3d = mats.Item2
            trans3dTo2d = mats.Item1

            ' - Plane -
            planeRep = Plane3d.FromTwoPointsVertical(New Vector3d(OriginPoint.X, OriginPoint.Y, 0), New Vector3d(SecondPoint.X, SecondPoint.Y, 0))
        End Sub


        Public Function IsValid() As Boolean
            ' Returns true only when all four coordinates are numbers. A freshly constructed
            ' profile starts with NaN points and is therefore invalid.
            Return Not OriginPoint.X.IsNaN AndAlso
                Not OriginPoint.Y.IsNaN AndAlso
                Not SecondPoint.X.IsNaN AndAlso
                Not SecondPoint.Y.IsNaN
        End Function


        ''' <summary>
        ''' Converts a point into 3d based on the internal cached plane
        ''' </summary>
        Public Function Point2dTo3d(point As Vec2) As Vec3
            ' Profile-space x and y are placed in a vector with z = 0, then carried onto the
            ' vertical plane by trans2dTo3d.
            Return trans2dTo3d * New Vec3(point.X, point.Y, 0)
        End Function

        ''' <summary>
        ''' Converts a point into 2d based on the internal cached plane
        ''' </summary>
        Public Function Point3dTo2d(point As Vec3) As Vec2
            ' Only the x and y of the transformed point are returned.
            Dim p = trans3dTo2d * point
            Return New Vec2(p.x, p.y)
        End Function


        ''' <summary>
        ''' Shifts the entity in the horizontal direction to centers it at the origin.
        ''' </summary>
        Public Sub ShiftToOrigin()
            ' Finds the smallest x over all region vertices and offsets each outline by its
            ' negative. For example, a minimum x of -12.5 moves every region 12.5 to the right, so
            ' the leftmost vertex sits at 0. With no regions, Enumerable.Min throws
            ' InvalidOperationException.
            Dim minX = Regions.SelectMany(Function(r) r.Poly.P).Min(Function(poly) poly.X)

            For Each profileRegion As Region In Me.Regions
                Dim loc = profileRegion.Poly

                loc.Offset(New CalroTec.Geometry.Vec2(-minX, 0))
            Next
        End Sub

        Public Function GetUnprojectedCachedLines() As Polyline3()
            ' Lifts each cached 2D line onto the section plane. cachedLines must already have been
            ' filled by a rebuild; otherwise Count is read on Nothing.
            Dim retList(cachedLines.Count - 1) As Polyline3
            For i = 0 To cachedLines.Count - 1
                retList(i) = New Polyline3(cachedLines(i).P.Select(Function(p) Point2dTo3d(p)).ToArray)
            Next
            Return retList
        End Function


        Private Sub CacheLines()

            ' There are three outcomes. If imported lines are present and the profile is valid,
            ' cachedLines takes them and ImportedLines is cleared, so the next rebuild uses the
            ' captured-lines branch. If the profile is invalid, any cached lines are written back
            ' to ImportedLines so they are kept until the points are set. If the profile is valid
            ' and nothing is imported, each captured line is flattened into 2D through
            ' trans3dTo2d.
            If ImportedLines IsNot Nothing Then
                ' - New Code -
                cachedLines = ImportedLines.ToList
            End If

            If IsValid() AndAlso ImportedLines IsNot Nothing Then
                ' - New Code -
                ImportedLines = Nothing

            ElseIf Not IsValid() Then
                If cachedLines IsNot Nothing Then
                    ImportedLines = cachedLines.ToArray
                End If

            Else
                ' - New Code -
                cachedLines = New List(Of Polyline2)(CapturedLines.Count)

                For Each capturedLine In CapturedLines

                    ' - Peel Off Z -
                    Dim points = capturedLine.PointsCurrent.ToPoints3

                    ' - New Poly -
                    Dim newLine = New Polyline2(points.P.Select(Function(p) Point3dTo2d(p)).ToArray())
                    cachedLines.Add(newLine)
                Next

            End If
        End Sub


        ''' <summary>
        ''' Caches simplified lines into Regions by using a polysplitter and poly to mesh algothrithms
        ''' </summary>
        Private Sub RebuildRegionsFromLines()
            ' Cleared first, so an invalid profile ends with an empty Regions list.
            Regions.Clear()


            If IsValid() Then

                ' --- Lines ---
                Dim simpLines = MakeSimplifiedLines()


                ' --- Clean ---
                Dim fixer As New SegmentFixer(PointMergeTol, PointSegmentSplitTol, True)
                fixer.Fix(True)

                ' A simplified polyline of n points contributes n - 1 segments, and a single-point
                ' line contributes none. All segments pass through the fixer built with
                ' PointMergeTol and PointSegmentSplitTol before being turned into closed polygons.
                For Each polyline In simpLines
                    For i = 0 To polyline.Count - 2
                        fixer.AddSegment(polyline(i), polyline(i + 1))
                    Next
                Next

                Dim polySplit = Algorithms.SegmentsToPolys.ToPolys(fixer.GetSegments, True, False, False)
                Dim disjointRegions() As Poly2 = polySplit.Select(Function(poly) poly.poly).ToArray()


                ' --- Topological Sort ---
                Dim ts As New Algorithms.TopologicalSort(Of Poly2)

                ' For polygon i, only earlier polygons k are tested. When every vertex of k lies
                ' inside i, SetAfter records an ordering between the two polygons for the sort.
                For i As Integer = 0 To disjointRegions.Length - 1

                    Dim poly As Poly2 = disjointRegions(i)

                    ts.Add(poly)

                    ' Loop through all polygons starting from the current iteration and going backwards
                    For k = 0 To i - 1

                        ' If all points of the emanating polygon are contained within the current polygon,
                        ' they must be a direction, topological child
                        Dim inside As Boolean = True
                        Dim otherPoly As Poly2 = disjointRegions(k)

                        For Each p As Vec2 In otherPoly.P
                            If Not poly.PointInside(p) Then
                                inside = False
                                Exit For
                            End If
                        Next

                        If inside Then
                            ts.SetAfter(poly, otherPoly)
                        End If
                    Next k
                Next

                disjointRegions = ts.Sort.ToArray()


                ' - Mat Finding -
                For Each poly In disjointRegions.Reverse
                    Dim mat As String = UnassignedMatName

                    Dim mapping As PointMatMapping = Nothing

                    ' Add to cache
                    For Each matMap In PointMap
                        If poly.PointInside(matMap.Point) Then
                            mat = matMap.Mat
                            mapping = matMap
                            Exit For
                        End If
                    Next

                    Regions.Add(New Region() With {.Poly = poly,
                         .Mat = mat,
                         .MappingPoint = mapping})
                Next

                Regions.Reverse()
            End If
        End Sub


        Private Function MakeSimplifiedLines() As Polyline2()

            If cachedLines Is Nothing Then
                Return {}
            End If

            ' Each line is wrapped as a Polygon2d, reduced with Douglas-Peucker at
            ' LineSimplificationTol, and turned back into a Polyline2. With no cached lines the
            ' result is empty, so no regions are built.
            Return cachedLines.Select(Function(line) New Polyline2(LineSimplification.DouglasPeucker(New Polygon2d(line), LineSimplificationTol).ToPoly2.P)).ToArray
        End Function

#End Region

#Region "Referencing"

        ''' <summary>
        ''' Records this profile's key under every captured line key, creating the list the first
        ''' time a key appears. A key listed twice in CapturedLineKeys adds this profile's key
        ''' twice.
        ''' </summary>
        Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))

            For Each key As Integer In Me.CapturedLineKeys

                If Not referencingMap.ContainsKey(key) Then
                    referencingMap.Add(key, New List(Of Integer)({Me.Key}))
                Else
                    referencingMap(key).Add(Me.Key)
                End If
            Next

            MyBase.UpdateReferencingMap(referencingMap)
        End Sub


        Public Overrides Function AllowDeletionOfReferenced() As Boolean
            Return True 'If true then referencing objects will be deleted if one of their reference objects is deleted
        End Function

#End Region


#Region "Base Entity Inheritance"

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

            Dim profileModel As ModelProfile = CType(entity, ModelProfile)

            OriginPoint = profileModel.OriginPoint
            SecondPoint = profileModel.SecondPoint

            ' Keys and point mappings get collections of their own. Regions, CapturedLines and
            ' cachedLines are assigned by reference, so the copy and the source share those list
            ' and array instances.
            CapturedLineKeys = New List(Of Integer)(profileModel.CapturedLineKeys)

            PointMap = profileModel.PointMap.DeepClone(False)

            PointMergeTol = profileModel.PointMergeTol
            PointSegmentSplitTol = profileModel.PointSegmentSplitTol

            LineSimplificationTol = profileModel.LineSimplificationTol


            ' - Cache -
            Regions = profileModel.Regions
            CapturedLines = profileModel.CapturedLines
            cachedLines = profileModel.cachedLines

            trans3dTo2d = profileModel.trans3dTo2d
            trans2dTo3d = profileModel.trans2dTo3d

            planeRep = profileModel.planeRep
        End Sub


        Public Overrides Function Clone() As EntityBase
            Dim profileModel As New ModelProfile()
            profileModel.MemberCopy(Me)
            Return profileModel
        End Function


        ''' <summary>
        ''' Gives the same result as Clone, including the shared cache collections.
        ''' </summary>
        Public Function DeepCopy() As Object Implements CloneExtensions.IDeepCopy.DeepCopy
            Return Clone()
        End Function

        Public Const TypeName As String = "Model Profile"

        Public Const TypeNamePlural As String = "Model Profiles"

#End Region
    End Class
End Namespace
