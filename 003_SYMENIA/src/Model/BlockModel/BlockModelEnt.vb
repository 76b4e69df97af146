' Loads a categorical block model from a CSV file, turns the blocks of each distinct value into a
' triangle mesh with their summed volume, and places the result in the scene through a rotation
' and translation. RebuildGeometryCache drives the work: it drops everything when loading is
' deferred or the source is incomplete, calls Reload when no model is held, creates one MatBlobs
' per value and indexes it in blobByMat, then fills the meshes in parallel, choosing the
' face-culling builder for regular models. Blobs must be registered before MakeMesh runs, because
' each parallel group looks up its own entry by value. UpdateTransform then builds the display
' matrix, its inverse for TransformToLocal, and the transformed bounding box.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Xml.Serialization
Imports NLog
Imports SYMENIA.GFX
Imports SYMENIA.GFX.Core
Imports SYMENIA.ST
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace Model.BlockModel
    ''' <summary>
    ''' Block Model Entity - contains:
    '''     Material definitions
    '''     Block model data
    '''     Blobs
    '''     Blob display settings
    ''' </summary>
    <Serializable>
    Public Class BlockModelEnt
        Inherits FilledEntity
        Implements CloneExtensions.IDeepCopy
        Public Const TypeName = "Block Model"
        Public Const TypeNamePlural = "Block Models"

        Public Sub New()
            ' The numeric arguments go to the base constructor as they stand; the rest sets
            ' display defaults: filled white with no outline, no palette colour, and selection
            ' picking the whole entity.
            MyBase.New(60041, TypeName)
            LineKey = 143
            ShowLines = False
            ShowFill = True
            UsePaletteColor = False
            FillColor = Color.White
            SelectionModeEnabled(SelectionMode.EntireObject) = True
        End Sub

        ''' <summary>
        ''' Class to contain mesh for all soils - to consider pooling IF moving from box-mesh
        ''' </summary>
        <Serializable>
        Public Class MatBlobs
            ''' <summary>
            ''' Holds one value from Model.GetValues and is the key under which this entry sits in
            ''' blobByMat.
            ''' </summary>
            Public soilName As String
            Public visible As Boolean = True
            ''' <summary>
            ''' This mesh consists of triangles (non-quads/boxes) as triangles are preferred in the prospective algorithms
            ''' </summary>
            <XmlIgnore>
            Public mesh As Mesh
            ''' <summary>
            ''' Filled by MakeMesh from the mesh of the same group; like mesh and volume it is
            ''' skipped by XmlSerializer and rebuilt after loading.
            ''' </summary>
            <XmlIgnore>
            Public gfx As MeshIntermediateCache
            ''' <summary>
            ''' Total volume of this value's blocks; zero until MakeMesh runs, and it stays zero
            ''' when EnableDisplay is False.
            ''' </summary>
            <XmlIgnore>
            Public volume As Double

            ''' <summary>
            ''' MemberwiseClone copies fields only, so the clone shares mesh and gfx with the source
            ''' while visible can then change per copy.
            ''' </summary>
            Public Function ShallowClone() As MatBlobs
                Return DirectCast(MemberwiseClone(), MatBlobs)
            End Function
        End Class

        Public ReadOnly Property IsReadyToLoad As Boolean
            Get
                ' Loading needs a non-empty path to an existing file, a config with at least one
                ' column, and Enabled; if any check fails, RebuildGeometryCache discards the
                ' model.
                Return Not String.IsNullOrEmpty(CsvPath) AndAlso File.Exists(CsvPath) AndAlso CsvConfig IsNot Nothing AndAlso Not CsvConfig.Columns.IsNullOrEmpty() AndAlso Enabled
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                ' True only once a model is loaded and reports at least one distinct value.
                Return Model IsNot Nothing AndAlso Model.GetValues().Count > 0
            End Get
        End Property

        ''' <summary>
        ''' Discards the current model and blobs and loads again through CachedLoader; errors are
        ''' logged, not thrown.
        ''' </summary>
        Public Sub Reload(Optional forceCsvReload As Boolean = False)
            ' State is cleared before loading so a failed load leaves no model and no blobs rather
            ' than stale ones; RebuildGeometryCache then rebuilds the blobs because the list is
            ' empty.
            Model = Nothing
            Blobs.Clear()
            blobByMat.Clear()

            Try
                Dim s = New Stopwatch()
                s.Start()

                Dim loader = New CachedLoader(Me)
                ' A load or cast failure jumps to the Catch with Model still Nothing;
                ' forceCsvReload is passed straight to the loader.
                Model = CType(loader.Load(True, forceCsvReload), ICategoricalBlockModel(Of String))
                ' Cleared only when loading succeeds; after a failure DeferLoad keeps its previous
                ' value.
                DeferLoad = False

                _logger.Debug($"Loaded block model in {s.ElapsedMilliseconds} ms")
            Catch e As Exception
                ' The exception is not rethrown, so callers see a failure only as Model being
                ' Nothing or IsValid being False.
                _logger.Warn("There was an error loading the block model. Ensure that columns are assigned to fields correctly and material definitions are set up.")
            End Try
        End Sub

        ''' <summary>
        ''' Every entry added by RebuildGeometryCache or MemberCopy is also stored in blobByMat
        ''' under its soilName; Reload clears both together.
        ''' </summary>
        Public Blobs As List(Of MatBlobs) = New List(Of MatBlobs)()
        Private blobByMat As New Dictionary(Of String, MatBlobs)

        Public Function GetBlobs(soilName As String) As MatBlobs
            ' Dictionary indexing throws KeyNotFoundException for a name that is not a value of
            ' the loaded model, including when no blobs have been built yet.
            Return blobByMat(soilName)
        End Function

        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            ' Returns before the transform update, so GeometryTransform and the bounding box keep
            ' their previous values while the model is absent.
            If DeferLoad OrElse Not IsReadyToLoad Then
                Model = Nothing
                Blobs.Clear()
                Return
            End If

            If Model Is Nothing Then
                ' Reload may fail and leave Model Nothing, which the next check handles.
                Reload()
            End If

            ' Meshes are built only when the list is empty; Reload clears it, so a new model
            ' triggers a rebuild, while a copy made by MemberCopy reuses the source's blobs.
            If Blobs.Count = 0 AndAlso Model IsNot Nothing Then
                Dim types = Model.GetValues

                ' One entry per distinct value must exist before MakeMesh, whose parallel groups
                ' only read blobByMat and write into the entry they find there.
                For Each soil In types
                    Dim matBlob As New MatBlobs With {
                        .soilName = soil
                    }
                    Me.Blobs.Add(matBlob)
                    blobByMat(soil) = matBlob
                Next

                ' With display off the blobs still exist but carry no mesh, gfx or volume.
                If EnableDisplay Then
                    Dim s = New Stopwatch()
                    s.Start()

                    ' Regular models get the builder that emits only flagged faces; any other
                    ' model goes through CType, which throws InvalidCastException unless it is a
                    ' CategoricalBlockModel.
                    Dim brm = TryCast(Model, RegularCategoricalBlockModel(Of String))
                    If brm Is Nothing Then
                        MakeMesh(CType(Model, CategoricalBlockModel(Of String)))
                    Else
                        MakeMesh(brm)
                    End If

                    _logger.Debug($"Cached block model GFX in {s.ElapsedMilliseconds} ms")
                End If
            End If

            ' The reference point is taken once from the first loaded model; later reloads keep it
            ' until HaveRefPoint is cleared.
            If Not HaveRefPoint Then
                ResetTranslationOrigin()
            End If
            ' Runs on every rebuild, so the transform reflects the current rotation and
            ' translation settings even when no mesh was rebuilt.
            UpdateTransform()
        End Sub

        ''' <summary>
        ''' Fields marked XmlIgnore are runtime state: after XML deserialization Model is Nothing,
        ''' so RebuildGeometryCache loads it again from CsvPath.
        ''' </summary>
        <XmlIgnore> Public Model As ICategoricalBlockModel(Of String) = Nothing
        <XmlIgnore> Public MatColorMap As Dictionary(Of String, Color) = New Dictionary(Of String, Color)
        Public Enabled As Boolean = False
        Public CsvPath As String = ""
        Public CsvConfig As CsvImportConfig
        Public ExtendVertically As Boolean = False
        <XmlIgnore> Public EnableDisplay As Boolean = True
        <XmlIgnore> Public DeferLoad As Boolean = False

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
            ' CType throws InvalidCastException when the source is another entity type.
            Dim bme As BlockModelEnt = CType(entity, BlockModelEnt)

            CsvPath = bme.CsvPath
            Enabled = bme.Enabled
            ' Only the CSV configuration is deep-cloned; Model and MatColorMap below are shared by
            ' reference with the source, so changes to either show in both.
            CsvConfig = bme.CsvConfig.DeepClone(False)

            EnableDisplay = bme.EnableDisplay
            Model = bme.Model
            MatColorMap = bme.MatColorMap
            ' Each blob is copied shallowly, so visibility can differ per copy while meshes stay
            ' shared; the loop points blobByMat at the new copies so GetBlobs and MakeMesh reach
            ' this entity's own entries.
            Blobs = bme.Blobs.ConvertAll(Function(blob) blob.ShallowClone())
            For Each blob In Blobs
                blobByMat(blob.soilName) = blob
            Next

            ' The private target is copied directly, so a source that follows its reference point
            ' keeps doing so in the copy.
            transTarget = bme.transTarget
            TranslateZ = bme.TranslateZ

            RotationAngle = bme.RotationAngle
            TranslationRefPoint = bme.TranslationRefPoint
            HaveRefPoint = bme.HaveRefPoint

            LocalRotation = bme.LocalRotation

            ' Taken from the source instead of calling UpdateTransform, so TransformToLocal works
            ' on the copy straight away.
            reverseTrans = New Matrix4d(bme.reverseTrans)
        End Sub

        Public Overrides Function Clone() As EntityBase
            Dim bme As New BlockModelEnt
            ' MemberCopy supplies all state, so the clone shares Model and meshes as set out
            ' there.
            bme.MemberCopy(Me)
            Return bme
        End Function

        ' You might need the following for a kind of clone() that works without needing special casts everywhere
        Public Function DeepCopy() As Object Implements CloneExtensions.IDeepCopy.DeepCopy
            ' Delegates to Clone, so the result shares Model, MatColorMap and meshes with this
            ' entity.
            Return Clone()
        End Function

        ' Translation handling
        '   TranslationTarget follows TranslationRefPoint as long as transTarget is Nothing. Assigning TranslationTarget
        '   sets a separate target point; ResetTranslationTarget restores the default behavior.

        Public Sub ResetTranslationOrigin()
            ' Null propagation yields Nothing when no model is loaded. Otherwise the reference
            ' becomes the XY centre of the model's box, dropping Z: a box spanning x 0..200 and y
            ' 100..300 gives (100, 200).
            Dim vMid = Model?.GetBoundingBox().Midpoint.ToVec3().ToVec2()
            If vMid.HasValue Then
                TranslationRefPoint = vMid.Value
                HaveRefPoint = True
            Else
                ' With no model the point falls back to the default Vec2 and HaveRefPoint is
                ' cleared, so the next RebuildGeometryCache with a model sets it again.
                TranslationRefPoint = Nothing
                HaveRefPoint = False
            End If
        End Sub

        ''' <summary>
        ''' Nothing means no separate target; XmlSerializer handles only public members, so this
        ''' value is not written to XML.
        ''' </summary>
        Private transTarget As Vec2?

        Public Property TranslationTarget As Vec2
            Get
                ' While no target is set, the global transform moves the reference point back onto
                ' itself, leaving a rotation about it plus TranslateZ.
                Return If(transTarget, TranslationRefPoint)
            End Get
            Set(value As Vec2)
                transTarget = value
            End Set
        End Property

        Public Sub ResetTranslationTarget()
            transTarget = Nothing
            ' Also zeroes the vertical offset, returning the block model to its reference
            ' position.
            TranslateZ = 0
        End Sub

        Public Function TransformToLocal(p As Vec3) As Vec3
            ' Maps display coordinates back to model coordinates so points can be queried against
            ' Model; before the first UpdateTransform this is the identity.
            Return reverseTrans * p
        End Function

        Private reverseTrans As Matrix4d = Matrix4d.Identity()

        Public ReadOnly Property ReverseTransform As Matrix4d
            Get
                Return reverseTrans
            End Get
        End Property

        ''' <summary>
        ''' TranslateZ applies only in global mode; RotationAngle is in degrees and converted to
        ''' radians when the matrix is built.
        ''' </summary>
        Public TranslateZ As Double = 0
        Public RotationAngle As Double = 0
        Public TranslationRefPoint As Vec2
        Public HaveRefPoint As Boolean = False
        ''' <summary>
        ''' When True, UpdateTransform rotates about the origin of the model's coordinates and
        ''' ignores the reference point, target and TranslateZ.
        ''' </summary>
        Public LocalRotation As Boolean = False

        ''' <summary>
        ''' Updates the transformation matrix for display
        ''' </summary>
        Public Sub UpdateTransform()
            ' Without a model the matrix, its inverse and the bounding box keep their last values.
            If Model Is Nothing Then
                Return
            End If

            If LocalRotation Then
                Dim rot = Matrix4d.Identity()
                rot.SetRotationFrom(Matrix3d.FromRotationAngle(RotationAngle.ToRadiansFromDegrees()))
                GeometryTransform = rot
            Else
                ' global rotation
                Dim tr1 = Matrix4d.Identity()
                tr1.SetTranslation(New Vector3d(-TranslationRefPoint.X, -TranslationRefPoint.Y, 0))
                Dim rot1 = Matrix4d.Identity()
                rot1.SetRotationFrom(Matrix3d.FromRotationAngle(RotationAngle.ToRadiansFromDegrees()))
                Dim tr2 = Matrix4d.Identity()
                tr2.SetTranslation(New Vector3d(TranslationTarget.X, TranslationTarget.Y, TranslateZ))
                ' Matrices apply right to left: tr1 moves the reference point to the origin, rot1
                ' rotates, tr2 moves to the target and lifts by TranslateZ. With angle 0,
                ' reference (100, 200), target (500, 600) and TranslateZ 5, a point (110, 200, 3)
                ' becomes (10, 0, 3) and then (510, 600, 8).
                GeometryTransform = tr2 * rot1 * tr1
            End If

            ' The inverse is stored for TransformToLocal and is recomputed here every time the
            ' transform changes.
            reverseTrans = New Matrix4d(GeometryTransform)
            reverseTrans.Invert()
            ' transform the bounding box
            If Model IsNot Nothing Then
                ' The entity's box is rebuilt from the model's box in model coordinates and then
                ' moved by the same transform, so scene extents follow rotation and translation.
                internalBoundingBox = New BoundingBox3d(Model.GetBoundingBox())
                internalBoundingBox.Transform(GeometryTransform)
            End If
        End Sub

        Private Shared _logger As Logger = LogManager.GetCurrentClassLogger()

        Private Sub MakeMesh(bm As CategoricalBlockModel(Of String))
            ' The triangle index table for a box is computed once and only read by the parallel
            ' groups.
            Dim boxIndForTriInds = Block(Of String).GetCornerIndsOfBox(False)
            ' Empty groups are skipped because each group reads valGroup(0) to find its blob;
            ' groups run in parallel, each writing into the MatBlobs of its first block's value.
            Parallel.ForEach(bm.GetBlocksGroupedByValue().Where(Function(vg) vg.Count > 0), Sub(valGroup As List(Of Block(Of String)))
                                                                                                ' Corners closer than the tolerance are merged into
                                                                                                ' one vertex, so blocks sharing corners share
                                                                                                ' vertices; the tolerance is 0.1 with local rotation
                                                                                                ' and 0.001 otherwise.
                                                                                                Dim points = New DynamicPointIndexer3(If(LocalRotation, 0.1, 0.001))
                                                                                                ' Reserves 36 indices per block: 6 faces, 2
                                                                                                ' triangles each, 3 indices per triangle; 10 blocks
                                                                                                ' reserve 360.
                                                                                                Dim inds = New List(Of Integer)(valGroup.Count * 6 * 2 * 3)
                                                                                                Dim v As Double = 0
                                                                                                ' VB array bounds are inclusive, so this holds 8
                                                                                                ' corner indices, one per box corner.
                                                                                                Dim tempBoxInts(7) As Integer
                                                                                                For Each tb In valGroup
                                                                                                    v += tb.Volume()
                                                                                                    Dim corners = tb.GetCorners()
                                                                                                    Dim i = 0
                                                                                                    ' Runs for i = 0 to 7, storing the vertex index
                                                                                                    ' returned for each corner so the table below can
                                                                                                    ' refer to corners by position.
                                                                                                    Do
                                                                                                        tempBoxInts(i) = points.Add(corners(i), False)
                                                                                                        i += 1
                                                                                                    Loop While i <= 7
                                                                                                    ' Each table entry picks a corner, turning the 8
                                                                                                    ' local corner indices into the box's triangles in
                                                                                                    ' the shared vertex list.
                                                                                                    For Each ti In boxIndForTriInds
                                                                                                        inds.Add(tempBoxInts(ti))
                                                                                                    Next
                                                                                                Next
                                                                                                ' Indices refer to positions in the deduplicated
                                                                                                ' point list, matching the values Add returned.
                                                                                                Dim mesh As New Mesh(New Points3(points.GetDeduplicated()), New Indices(inds), False)
                                                                                                ' The blob is chosen by the first block's value, so
                                                                                                ' a group is taken to hold one value only.
                                                                                                Dim mcec = blobByMat(valGroup(0).Data)
                                                                                                mcec.mesh = mesh
                                                                                                mcec.gfx = General.MakeMeshIntermediateCacheAsync(mesh, Nothing)
                                                                                                ' Sums each block's own volume, so blocks of
                                                                                                ' different sizes are counted correctly.
                                                                                                mcec.volume = v
                                                                                            End Sub)
        End Sub

        Private Sub MakeMesh(bm As RegularCategoricalBlockModel(Of String))
            ' One half-size serves every block because a regular model has a single block size.
            Dim halfSize As Vec3 = bm.RegularBlockSize / 2
            ' Each returned block carries six flags that decide which of its faces are emitted, so
            ' unflagged faces cost no triangles.
            Parallel.ForEach(bm.GetBlocksGroupedByValueWithBoundaries(True).Where(Function(vg) vg.Count > 0), Sub(valGroup As List(Of RegularCategoricalBlockModel(Of String).RegularBlock))
                                                                                                                  ' This first pass counts flagged faces only to size
                                                                                                                  ' the index list.
                                                                                                                  Dim tris = 0
                                                                                                                  ' preallocate memory / determine size of tri buffers before creating mesh to avoid memory churn(?)
                                                                                                                  For Each b In valGroup
                                                                                                                      If b.HasBottom Then
                                                                                                                          tris += 1
                                                                                                                      End If
                                                                                                                      If b.HasTop Then
                                                                                                                          tris += 1
                                                                                                                      End If
                                                                                                                      If b.HasLeft Then
                                                                                                                          tris += 1
                                                                                                                      End If
                                                                                                                      If b.HasRight Then
                                                                                                                          tris += 1
                                                                                                                      End If
                                                                                                                      If b.HasSouth Then
                                                                                                                          tris += 1
                                                                                                                      End If
                                                                                                                      If b.HasNorth Then
                                                                                                                          tris += 1
                                                                                                                      End If
                                                                                                                  Next

                                                                                                                  ' Each counted face becomes 2 triangles of 3
                                                                                                                  ' indices: a block with all six flags set reserves
                                                                                                                  ' 36, one with only its top set reserves 6.
                                                                                                                  Dim inds = New List(Of Integer)(tris * 2 * 3)
                                                                                                                  ' Fixed tolerance of 0.001 regardless of
                                                                                                                  ' LocalRotation, unlike the general builder.
                                                                                                                  Dim points = New DynamicPointIndexer3(0.001)
                                                                                                                  ' Adds a quad p0-p1-p2-p3 as triangles (p0, p1, p2)
                                                                                                                  ' and (p2, p3, p0), reusing the indices of p0 and p2
                                                                                                                  ' so each quad passes four points to the indexer.
                                                                                                                  Dim addTri As Action(Of Vec3, Vec3, Vec3, Vec3) = Sub(p0 As Vec3, p1 As Vec3, p2 As Vec3, p3 As Vec3)
                                                                                                                                                                        Dim i0 = points.Add(p0, False)
                                                                                                                                                                        inds.Add(i0)
                                                                                                                                                                        inds.Add(points.Add(p1, False))
                                                                                                                                                                        Dim i2 = points.Add(p2, False)
                                                                                                                                                                        inds.Add(i2)
                                                                                                                                                                        inds.Add(i2)
                                                                                                                                                                        inds.Add(points.Add(p3, False))
                                                                                                                                                                        inds.Add(i0)
                                                                                                                                                                    End Sub

                                                                                                                  For Each b In valGroup
                                                                                                                      ' Face planes come from the centre and the shared
                                                                                                                      ' half-size; a block centred at (5, 5, 2) with size
                                                                                                                      ' (10, 10, 4) spans x and y 0..10 and z 0..4.
                                                                                                                      Dim xMin As Double = b.center.X - halfSize.X
                                                                                                                      Dim xMax As Double = b.center.X + halfSize.X
                                                                                                                      Dim yMin As Double = b.center.Y - halfSize.Y
                                                                                                                      Dim yMax As Double = b.center.Y + halfSize.Y
                                                                                                                      Dim zMin As Double = b.center.Z - halfSize.Z
                                                                                                                      Dim zMax As Double = b.center.Z + halfSize.Z

                                                                                                                      ' Corner orders are chosen so that for every face
                                                                                                                      ' the cross product of the first two edges points
                                                                                                                      ' into the block; changing one face's order would
                                                                                                                      ' give it the opposite winding from the others.
                                                                                                                      If b.HasBottom Then
                                                                                                                          addTri(New Vec3(xMin, yMin, zMin),
                                                                                                                                 New Vec3(xMax, yMin, zMin),
                                                                                                                                 New Vec3(xMax, yMax, zMin),
                                                                                                                                 New Vec3(xMin, yMax, zMin))
                                                                                                                      End If
                                                                                                                      ' The faces lie on these planes: top at zMax, left
                                                                                                                      ' at xMin, right at xMax, south at yMin and north at
                                                                                                                      ' yMax.
                                                                                                                      If b.HasTop Then
                                                                                                                          addTri(New Vec3(xMin, yMin, zMax),
                                                                                                                                 New Vec3(xMin, yMax, zMax),
                                                                                                                                 New Vec3(xMax, yMax, zMax),
                                                                                                                                 New Vec3(xMax, yMin, zMax))
                                                                                                                      End If
                                                                                                                      If b.HasLeft Then
                                                                                                                          addTri(New Vec3(xMin, yMin, zMin),
                                                                                                                                 New Vec3(xMin, yMax, zMin),
                                                                                                                                 New Vec3(xMin, yMax, zMax),
                                                                                                                                 New Vec3(xMin, yMin, zMax))
                                                                                                                      End If
                                                                                                                      If b.HasRight Then
                                                                                                                          addTri(New Vec3(xMax, yMax, zMin),
                                                                                                                                 New Vec3(xMax, yMin, zMin),
                                                                                                                                 New Vec3(xMax, yMin, zMax),
                                                                                                                                 New Vec3(xMax, yMax, zMax))
                                                                                                                      End If
                                                                                                                      If b.HasSouth Then
                                                                                                                          addTri(New Vec3(xMax, yMin, zMin),
                                                                                                                                 New Vec3(xMin, yMin, zMin),
                                                                                                                                 New Vec3(xMin, yMin, zMax),
                                                                                                                                 New Vec3(xMax, yMin, zMax))
                                                                                                                      End If
                                                                                                                      If b.HasNorth Then
                                                                                                                          addTri(New Vec3(xMin, yMax, zMin),
                                                                                                                                 New Vec3(xMax, yMax, zMin),
                                                                                                                                 New Vec3(xMax, yMax, zMax),
                                                                                                                                 New Vec3(xMin, yMax, zMax))
                                                                                                                      End If
                                                                                                                  Next

                                                                                                                  Dim mesh As New Mesh(New Points3(points.GetDeduplicated()), New Indices(inds), False)
                                                                                                                  ' As in the general builder, the group's first block
                                                                                                                  ' picks the blob.
                                                                                                                  Dim mcec = blobByMat(valGroup(0).data)
                                                                                                                  mcec.mesh = mesh
                                                                                                                  mcec.gfx = General.MakeMeshIntermediateCacheAsync(mesh, Nothing)
                                                                                                                  ' Volume is the block count times one block's
                                                                                                                  ' volume, independent of how many faces were
                                                                                                                  ' emitted: 1000 blocks of size 2 by 2 by 1 give
                                                                                                                  ' 4000.
                                                                                                                  mcec.volume = valGroup.Count * (bm.RegularBlockSize.X * bm.RegularBlockSize.Y * bm.RegularBlockSize.Z)
                                                                                                              End Sub)
        End Sub
    End Class
End Namespace
