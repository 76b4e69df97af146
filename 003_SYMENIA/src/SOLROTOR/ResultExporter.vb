' Collects slip outlines and sliding-mass base points from SOLROTOR results and their child
' archives, writes them as CSV entries into one zip beside the given file, and can put derived
' geometry on the clipboard. The constructor opens the output archive. ExportCriticalOutlines
' fills resultOutline. ExportAllSolrotorCritMasses fills resultBasePoints through
' WriteSlidingMassBase. WriteAllTrials writes per-child trial tables. CopyToClipboard reads only
' the two dictionaries, so it produces geometry only after the export methods have run, and it
' pairs an outline with base points when both share a key. The archive is completed only when
' Dispose is called.
Imports System.IO
Imports System.IO.Compression
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.SVSFEModels.EvneRa.S3D
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.EvneRa
Imports SYMENIA.EvneRa.BackEnd
Namespace SOLROTOR
    Public Class ResultExporter : Implements IDisposable
        Private resultEnts As IEnumerable(Of SolrotorResult)
        Private methodIndex As Constant.METHOD_INDEX
        Private ds As SYMENIAFrontEndModelSource
        Private outZip As ZipArchive
        Private outDir As String
        Private childrenDir As DirectoryInfo
        ''' <summary>
        ''' Keyed by slice file name; resultBasePoints is keyed by child directory name, and
        ''' CopyToClipboard joins the two on equal keys.
        ''' </summary>
        Private resultOutline As New Dictionary(Of String, List(Of Vec3))
        Private resultBasePoints As New Dictionary(Of String, List(Of Vec3))
        Sub New(svaPath As String, resultEnts As IEnumerable(Of SolrotorResult), methodIndex As Constant.METHOD_INDEX, dataSrc As SYMENIAFrontEndModelSource)
            Me.resultEnts = resultEnts
            Me.methodIndex = methodIndex
            ds = dataSrc
            outDir = Path.GetDirectoryName(svaPath)
            ' The constructor does not check that this directory exists;
            ' ExportAllSolrotorCritMasses and WriteAllTrials throw when it is missing.
            childrenDir = SliceExporter.GetChildrenDir(svaPath)
            ' FileMode.Create overwrites an existing exported_results.zip; the archive owns the
            ' FileStream, so disposing outZip closes the file too.
            outZip = New ZipArchive(New FileStream(OutputFilePath, FileMode.Create), ZipArchiveMode.Create)
        End Sub
        Public ReadOnly Property OutputFilePath As String
            Get
                ' The folder and file name are joined with a forward slash rather than
                ' Path.Combine.
                Return $"{outDir}/exported_results.zip"
            End Get
        End Property
        ''' <summary>
        ''' A result is exported when it is overall critical. In PerSlipPlane mode every result is
        ''' exported. In PerSlipPoint mode results that are critical within their point group are
        ''' added. In any other mode only overall critical results are written.
        ''' </summary>
        Public Sub ExportCriticalOutlines(filterMode As SolrotorFilterModes)
            For Each solrotorEnt As SolrotorResult In resultEnts
                If (solrotorEnt.IsOverallCritical OrElse
                    filterMode = SolrotorFilterModes.PerSlipPlane OrElse
                    (filterMode = SolrotorFilterModes.PerSlipPoint AndAlso solrotorEnt.IsPointGroupCritical)) Then
                    ' Takes the first slip, in ValidSortedSlips order, that matches the selected
                    ' method and has 2D or 3D geometry; when both exist, the 3D branch below wins.
                    Dim allSlip = solrotorEnt.ValidSortedSlips.FirstOrDefault(Function(s) s.MethodIndex = methodIndex AndAlso (s.Slip2d IsNot Nothing OrElse s.Slip3d IsNot Nothing))
                    ' A result with no valid slip for the method has no outline and gets no entry.
                    If allSlip Is Nothing Then Continue For
                    ' The entry is created before the 3D outline is checked, so a 3D slip without
                    ' a SurfaceOutline leaves an empty CSV entry and no dictionary entry.
                    Using entryStream As Stream = outZip.CreateEntry($"{solrotorEnt.SliceFileName}-outline.csv").Open(),
sw As New StreamWriter(entryStream)
                        If allSlip.Slip3d IsNot Nothing Then
                            Dim outline As New List(Of Vec3)
                            Dim slip = allSlip.Slip3d

                            Dim fullSurf = slip.SurfaceOutline
                            If fullSurf Is Nothing Then Continue For

                            For Each loop1 In fullSurf
                                For Each pt In loop1.Points
                                    ' Outline points are stored relative to topCenterPoint and are
                                    ' shifted into world coordinates; e.g. (1, 2, -3) with top
                                    ' center (100, 200, 50) becomes (101, 202, 47).
                                    Dim rotatedVert = New Vec3(pt.X + slip.topCenterPoint.X, pt.Y + slip.topCenterPoint.Y, pt.Z + slip.topCenterPoint.Z)
                                    outline.Add(rotatedVert)
                                    sw.WriteLine($"{rotatedVert.X}, {rotatedVert.Y}, {rotatedVert.Z}")
                                Next
                            Next
                            ' Assignment replaces any earlier outline stored under the same slice
                            ' file name.
                            resultOutline(solrotorEnt.SliceFileName) = outline
                        ElseIf allSlip.Slip2d IsNot Nothing Then
                            Dim slip2d As OneSlipSurface = allSlip.Slip2d
                            Dim outline = New Polygon3d
                            Dim loop2d = New List(Of Vec3)
                            ' The helper fills the passed polygon in place with the 2D slip's line
                            ' points in slice-plane coordinates.
                            BackEnd.SYMENIASlopeBackEndDataSource.GetSlipSurfaceLineSegments(slip2d, outline)
                            For Each pt2d In outline
                                ' The slice plane is taken as z = 0, and InverseTransform maps
                                ' each (x, y, 0) point into world space.
                                Dim p2d_in_world = solrotorEnt.InverseTransform * New Vector3d(pt2d.X, pt2d.Y, 0.0)
                                ' Each 2D row holds world X, Y, Z, then the in-plane X as a fourth
                                ' column. These rows have no space after commas, unlike the 3D
                                ' rows.
                                sw.Write($"{p2d_in_world.X},{p2d_in_world.Y},{p2d_in_world.Z},")
                                loop2d.Add(p2d_in_world.ToVec3)
                                sw.WriteLine($"{pt2d.X}")
                            Next
                            resultOutline(solrotorEnt.SliceFileName) = loop2d
                        End If
                    End Using
                End If
            Next
        End Sub
        ''' <summary>
        ''' massIndex picks the same position in every child's critical mass list; an index past a
        ''' child's list length throws.
        ''' </summary>
        Public Sub ExportAllSolrotorCritMasses(massIndex As Integer)
            If Not childrenDir.Exists Then
                Throw New FileNotFoundException("SOLROTOR-children directory is missing. Results cannot be exported.")
            End If
            For Each child In childrenDir.EnumerateDirectories()
                ' Every child directory needs a sibling zip of the same name, because
                ' FileMode.Open throws when the file is absent.
                Using solrotorParentStream As New FileStream($"{Path.Combine(childrenDir.FullName, child.Name)}.zip", FileMode.Open, FileAccess.Read),
zipArch = New ZipArchive(solrotorParentStream, ZipArchiveMode.Read, True)
                    Dim svaEntry As ZipArchiveEntry = zipArch.GetEntry($"{child.Name}.SVA")
                    ' Entry lookup in a zip is case sensitive, so both extension spellings are
                    ' tried.
                    If svaEntry Is Nothing Then svaEntry = zipArch.GetEntry($"{child.Name}.sva")
                    Dim childSva As String = Path.Combine(child.FullName, $"{child.Name}.SVA")
                    ' When the archive has neither entry, the .SVA file inside the child directory
                    ' is read instead.
                    Dim solrotorStream As Stream = If(svaEntry Is Nothing, File.OpenRead(childSva), svaEntry.Open())
                    Dim res = New Model.LanroRenModel
                    res.Read(childSva, solrotorStream)
                    ' The null-conditional chain yields Nothing if any link is missing, and
                    ' If(..., True) treats that like an empty list, so such children are skipped
                    ' without writing an entry.
                    If If(res?.svBEModelDataSource?.svBESlopeDataSource?.CriticalMass3DList.IsNullOrEmpty(), True) Then
                        Continue For
                    End If
                    Dim slidingMass As SlidingMass3D = res.svBEModelDataSource.svBESlopeDataSource.CriticalMass3DList(massIndex)
                    Using entryStream As Stream = outZip.CreateEntry($"{child.Name}-slidingBase.csv").Open(),
sw As New StreamWriter(entryStream)
                        WriteSlidingMassBase(slidingMass, sw, child.Name)
                    End Using
                End Using
            Next
        End Sub


        ''' <summary>
        ''' Rebuilds each active column's base position from its grid indices over the slope limits
        ''' and writes one X, Y, Z row per column.
        ''' </summary>
        Private Sub WriteSlidingMassBase(mass As SlidingMass3D, writer As StreamWriter, locationName As String)

            Dim slp As Slope3D = ds.slpSlope3D, anaSettings As AnalysisSettings = ds.GlobalModelSettings.SlopeAnalysisSettings
            If mass.RotationOrigin IsNot Nothing AndAlso Not mass.RotationAngle.IsNaN Then  'slidingMass has been rotated
                ' This changes the shared data source's slope before SlopeLimit_Rotated is read
                ' below and is not undone here, so later calls see the last frame set.
                ds.slpSlope3D.SetRotationFrame(ds, mass.RotationAngle,
                                      mass.RotationOrigin)
            End If

            Dim twoDslopeVec1 As Vec2 = New Vec2((slp.SlopeLimit_Rotated.XS), slp.SlopeLimit_Rotated.YS)
            Dim twoDslopeVec2 As Vec2 = New Vec2((slp.SlopeLimit_Rotated.XE), slp.SlopeLimit_Rotated.YE)
            ' The limits span nX - 1 and nY - 1 intervals; e.g. XS = 0, XE = 100, nX = 11 gives
            ' delX = 10, so a column with ix = 3 lies at X = 30.
            Dim delX = (twoDslopeVec2.X - twoDslopeVec1.X) / (anaSettings.nX - 1)
            Dim delY = (twoDslopeVec2.Y - twoDslopeVec1.Y) / (anaSettings.nY - 1)
            Dim basePoints = New List(Of Vec3)
            For k = 0 To mass.ActiveColumns.Count - 1
                Dim column As oneColumn = mass.ActiveColumns(k)
                Dim ix = column.ix
                Dim iy = column.iy
                Dim basePt = twoDslopeVec1 + New Vec2((delX * ix), (delY * iy))

                If mass.RotationOrigin IsNot Nothing AndAlso Not mass.RotationAngle.IsNaN Then  'slidingMass has been rotated
                    Dim slicR As Vec2 = mass.RotationOrigin.ToVec2
                    ' For a rotated mass, the grid point is turned by the negated mass angle about
                    ' the XY of the rotation origin.
                    basePt = basePt.GetRotated(slicR, -mass.RotationAngle)
                End If

                ' Height comes from the column's own baseZ, not from the slope limits.
                Dim pt As New Vec3(basePt.X, basePt.Y, column.baseZ)
                basePoints.Add(pt)
                writer.WriteLine($"{pt.X}, {pt.Y}, {pt.Z}")
            Next
            resultBasePoints(locationName) = basePoints
        End Sub


        ''' <summary>
        ''' Writes one trials CSV per child. A running index continues across all 3D and 2D groups,
        ''' so indices are unique within each child's file.
        ''' </summary>
        Public Sub WriteAllTrials()
            If Not childrenDir.Exists Then
                Throw New FileNotFoundException("SOLROTOR-children directory is missing. Results cannot be exported.")
            End If
            For Each child In childrenDir.EnumerateDirectories()
                Using solrotorParentStream As New FileStream($"{Path.Combine(childrenDir.FullName, child.Name)}.zip", FileMode.Open, FileAccess.Read),
                    zipArch As New ZipArchive(solrotorParentStream, ZipArchiveMode.Read, True)
                    ' A child zip without the .svas entry raises an exception here, because
                    ' GetEntry returns Nothing.
                    Dim trialsStream = zipArch.GetEntry($"{child.Name}.svas").Open()
                    Dim trialSlipReader As New TrialSlipReader(trialsStream)
                    ' When the reader reports failure, the child is skipped and no trials entry is
                    ' created.
                    If Not trialSlipReader.Read() Then Continue For
                    ' The result whose slice file name is the child name is used. If none matches,
                    ' an exception is thrown.
                    Dim solrotorEntity = resultEnts.First(Function(e) e.SliceFileName = child.Name)
                    Using entryStream As Stream = outZip.CreateEntry($"{child.Name}-trials.csv", CompressionLevel.Fastest).Open(),
                        sw As New StreamWriter(entryStream)
                        Dim i As Integer = 0
                        For Each grp In trialSlipReader.Groups3d
                            ' The header is written before each group, so a file with several
                            ' groups repeats it. These 23 columns match the order written by the
                            ' 3D WriteTrial.
                            sw.WriteLine($"Index,Status,FOS,Max Depth,Volume,Ellip Radius X,Ellip Aspect,Ellip Curvature,Method,Rotation °,SOLROTOR ID,Bedding,Weak Surfaces,Wedges,Axis Point X*,Axis Point Y*,Axis Point Z*,Axis Point X,Axis Point Y,Axis Point Z,Ground Center X,Ground Center Y,Ground Center Z")
                            For Each slip In grp.Item2
                                WriteTrial(i, child.Name, slip, sw)
                                i += 1
                            Next
                        Next
                        ' 2D rows carry the slice-plane center and its world position, obtained
                        ' through the result's InverseTransform.
                        For Each grp In trialSlipReader.Groups2d
                            sw.WriteLine($"Index,Status,FOS,Radius,Max Depth,Method,SOLROTOR ID,Center X,Center Y,3D Center X,3D Center Y,3D Center Z")
                            For Each slip In grp.Item2
                                WriteTrial(i, child.Name, slip, sw, solrotorEntity.InverseTransform)
                                i += 1
                            Next
                        Next
                    End Using
                End Using
            Next
        End Sub

        ''' <summary>
        ''' Optional values are left empty instead of omitted, so each row keeps its column
        ''' positions under the header.
        ''' </summary>
        Private Sub WriteTrial(ind As Integer, solrotorParentId As String, slip As OneSlipSurface_3D, writer As StreamWriter)
            writer.Write($"{ind},{slip.SlipStatusString()},{slip.FactorOfSafety},")
            If Not slip.maxDepth.IsNaN AndAlso slip.maxDepth > 0.0 Then
                writer.Write(slip.maxDepth)
            End If
            writer.Write(",")
            If slip.Volume > 0 Then
                writer.Write(slip.Volume)
            End If
            writer.Write(",")
            If slip.Ellipzoid IsNot Nothing Then
                ' The aspect column is ry / rx; e.g. rx = 20, ry = 10 gives 0.5. The curvature
                ' column comes from ny.
                writer.Write($"{slip.Ellipzoid.rx},{slip.Ellipzoid.ry / slip.Ellipzoid.rx},{slip.Ellipzoid.ny},")
            Else
                writer.Write(",,,")
            End If
            writer.Write($"{Constant.getAanalysisName(slip.MethodIndex)},{slip.RotationAngle},")
            writer.Write(solrotorParentId)
            writer.Write(",")
            ' A negative EnabledBedding leaves the Bedding column blank.
            If slip.EnabledBedding >= 0 Then
                writer.Write(slip.EnabledBedding)
            End If
            writer.Write(",")
            If slip.EnabledWeakSurfs.AnyEnabled Then
                writer.Write(slip.EnabledWeakSurfs.ToString)
            End If
            writer.Write(",")
            If slip.EnabledWedges.AnyEnabled Then
                writer.Write(slip.EnabledWedges.ToString)
            End If
            Dim rotatedCentrer As Vec3 = slip.GetRotatedCenter
            ' The rotated center fills the starred axis columns.
            writer.Write($",{rotatedCentrer.X},{rotatedCentrer.Y},{rotatedCentrer.Z},")
            ' The unstarred axis columns hold centerPoint only for a nonzero, non-NaN rotation;
            ' otherwise they stay blank.
            If Not slip.RotationAngle.IsNaN AndAlso slip.RotationAngle <> 0 Then ' slice is rotated
                writer.Write($"{slip.centerPoint.X},{slip.centerPoint.Y},{slip.centerPoint.Z},")
            Else
                writer.Write(",,,")
            End If
            Dim unRotGrdCntr = slip.GetUnRotatedGroundCenter
            writer.WriteLine($"{unRotGrdCntr.X},{unRotGrdCntr.Y},{unRotGrdCntr.Z}")
        End Sub

        Private Sub WriteTrial(ind As Integer, solrotorParentId As String, slip As OneSlipSurface, writer As StreamWriter, transform As Matrix4d)
            writer.Write($"{ind},{slip.SlipStatusString()},{slip.FactorOfSafety},")
            ' Radius and depth stay blank when NaN or not positive.
            If Not slip.SlipRadius.IsNaN AndAlso slip.SlipRadius > 0 Then
                writer.Write(slip.SlipRadius)
            End If

            writer.Write(",")
            If Not slip.maxDepth.IsNaN AndAlso slip.maxDepth > 0.0 Then
                writer.Write(slip.maxDepth)
            End If

            writer.Write($",{Constant.getAanalysisName(slip.MethodIndex)},")
            writer.Write(solrotorParentId)
            writer.Write(",")
            writer.Write($"{slip.centerPoint.X},{slip.centerPoint.Y},")
            ' The slip center is mapped from the slice plane to world space in the same way as the
            ' 2D outline points.
            Dim slipCneter3d = transform * New Vector3d(slip.centerPoint.X, slip.centerPoint.Y, 0.0)
            writer.WriteLine($"{slipCneter3d.X},{slipCneter3d.Y},{slipCneter3d.Z},")
        End Sub

        ''' <summary>
        ''' A key with both an outline and base points gives a sliding-base mesh, an outline
        ''' polyline and a scatter of column base points. A key with only an outline gives a single
        ''' trial polyline. Base points without an outline are ignored.
        ''' </summary>
        Public Sub CopyToClipboard()
            Dim derivedEntities As New EntityCollection()
            For Each resPair In resultOutline
                If resultBasePoints.ContainsKey(resPair.Key) Then
                    Dim bs As New GenMesh(False, Nothing, Nothing, True, Nothing, 0)
                    Dim outlinePoly As New Poly3(resPair.Value)
                    Dim basePoints = resultBasePoints(resPair.Key)
                    ' With KeepIfExists, the mesh is built from the outline and base points while
                    ' keeping their existing elevations.
                    bs.AddGeometry(outlinePoly, GenMesh.ElevationOptions.KeepIfExists)
                    bs.AddPoints(basePoints, GenMesh.ElevationOptions.KeepIfExists)
                    Dim mesh = bs.Exec(Nothing)
                    Dim baseMesh As New GeometryNode(-1, $"{resPair.Key} approximate sliding base", GeometryNode.GEOMETRY_DATA_TYPE.MESH, Nothing)
                    baseMesh.SetGeometryFromMesh(mesh, GeometryNode.GEOMETRY_DATA_TYPE.MESH)
                    baseMesh.Visible = True
                    derivedEntities.Add(baseMesh)
                    Dim outline As New GeometryNode(-1, $"{resPair.Key} approximate surface outline", GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, Nothing)
                    outline.Points = New Polygon3d(outlinePoly)
                    derivedEntities.Add(outline)
                    Dim baseCenterPts As New GeometryNode(-1, $"{resPair.Key} column center base points", GeometryNode.GEOMETRY_DATA_TYPE.SCATTER, Nothing)
                    baseCenterPts.Points = New Polygon3d(basePoints)
                    derivedEntities.Add(baseCenterPts)
                Else
                    ' Throws when no result's DisplayIdWithPrefix contains the key.
                    Dim ent = resultEnts.First(Function(e) e.DisplayIdWithPrefix.Contains(resPair.Key))
                    Dim trialOutline As New GeometryNode(-1, $"{resPair.Key} trial outline", GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE, Nothing)
                    trialOutline.Points = New Polygon3d
                    For Each pt As Vec3 In resPair.Value
                        trialOutline.Points.Add(New Vector3d(pt))
                    Next
                    trialOutline.Visible = True
                    derivedEntities.Add(trialOutline)
                End If
            Next
            Dim dataObj As New DataObject
            derivedEntities.AddToDataObject(dataObj)
            ' The Windows Forms clipboard requires the calling thread to be single-threaded
            ' apartment; otherwise SetDataObject throws.
            Clipboard.SetDataObject(dataObj)
        End Sub


#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag stops a repeated Dispose from disposing the archive a second time.
            If Not Me.disposedValue Then
                If disposing Then
                    outZip.Dispose()
                End If

            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
        End Sub
#End Region
    End Class
End Namespace
