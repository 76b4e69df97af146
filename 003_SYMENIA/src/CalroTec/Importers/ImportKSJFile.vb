' Imports a gridded elevation dataset from GML-based XML into a list of 3D vertices and a flat
' list of triangle vertex indexes. IsSupportedFormat checks the head of a file for the expected
' root element and namespaces. Read loads an XPath document, clears the previous geometry and
' picks ProcessAsDEM or ProcessAsKSJ from the root namespace. Each of these walks the element tree
' with MoveToChild calls paired with MoveToParentHelper, collects the envelope corners and grid
' limits, turns tuple lists into UTM-projected vertices, and triangulates every grid cell whose
' four corners have elevations. Vertices without valid coordinates are then removed and the
' triangle indexes renumbered, and Validate derives the bounding box and a default vertical
' exaggeration. A dirty flag, together with the vertex list's own saved state, drives NeedsSaving.
Option Strict On
Option Explicit On

Namespace CalroTec.Importers
    ''' <summary>
    ''' Instances hold the imported mesh (vertices plus triangle node triples) and raise progress
    ''' and completion events around Read.
    ''' </summary>
    <Serializable()>
    Public Class ImportKSJFile
        ''' <summary>
        ''' Raised once, with 0, at the start of Read; the shown code raises no later percentages.
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)
        ''' <summary>
        ''' Raised from Read's Finally block, so it fires on success and on failure; the argument is
        ''' false whenever Abort is set, including after any exception.
        ''' </summary>
        Public Event ImportComplete(ByVal success As Boolean)
        ''' <summary>
        ''' Number of characters IsSupportedFormat reads from the start of the file before searching
        ''' for the root element and namespace declarations.
        ''' </summary>
        Private Const FORMAT_LENGTH As Integer = 200
        ''' <summary>
        ''' Namespace URIs are compared as exact strings, both against the root element's
        ''' NamespaceURI and inside quoted xmlns declarations in the sniffed text.
        ''' </summary>
        Private Const GML_NS As String = "http://www.opengis.net/gml/3.2"
        Private Const KSJ_NS As String = "http://nlftp.mlit.go.jp/ksj/schemas/ksj-app"
        Private Const FGD_NS As String = "http://fgd.gsi.go.jp/spec/2008/FGD_GMLSchema"

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Starts True, so a new importer reports that it needs saving; the FileDate, Vertices and
        ''' TriangleNodes setters set it again.
        ''' </summary>
        Private _notSaved As Boolean = True

        Private _abort As Boolean = False
        Public Property Abort As Boolean
            Get
                Dim result As Boolean

                result = _abort
                ' The full fence after the read, and before the write in the setter, keeps the
                ' flag visible between a thread that sets Abort and the thread running Read.
                Threading.Thread.MemoryBarrier()
                Return result
            End Get
            Set(ByVal value As Boolean)
                Threading.Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

        ''' <summary>
        ''' Read overwrites this with the file's last write time, or with the current time for
        ''' stream input.
        ''' </summary>
        Private _fileDate As Date = Now
        Public Property FileDate As DateTime
            Get
                Return _fileDate
            End Get
            Set(ByVal value As DateTime)
                _fileDate = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Read clears and refills this same instance rather than replacing it, so outside holders
        ''' of the reference see the new data.
        ''' </summary>
        Private _vertices As New Geometry.Polygon3d
        Public Property Vertices As Geometry.Polygon3d
            Get
                Return _vertices
            End Get
            Set(ByVal value As Geometry.Polygon3d)
                _vertices = value
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Each consecutive three entries are the vertex indexes of one triangle; after renumbering
        ''' they point into _vertices.
        ''' </summary>
        Private _triangleNodes As New List(Of Integer)
        Public Property TriangleNodes As List(Of Integer)
            Get
                Return _triangleNodes
            End Get
            Set(value As List(Of Integer))
                _triangleNodes = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Only refreshed by Validate; excluded from XML serialization because it is derived from
        ''' the vertices.
        ''' </summary>
        Private _boundingBox As New SVCommon.Geometry.BoundingBox3d
        <Xml.Serialization.XmlIgnore()> Public ReadOnly Property BoundingBox As Geometry.BoundingBox3d
            Get
                Return _boundingBox
            End Get
        End Property

        ''' <summary>
        ''' Vertical exaggeration suggested by Validate; stays 1.0 until Validate runs and never
        ''' drops below 1.0.
        ''' </summary>
        Private _defaultScaleZ As Double = 1.0
        Public ReadOnly Property DefaultScaleZ As Double
            Get
                Return _defaultScaleZ
            End Get
        End Property

        ''' <summary>
        ''' The vertex collection tracks its own changes, so edits made directly to it count even
        ''' though they do not touch _notSaved.
        ''' </summary>
        Public Function NeedsSaving() As Boolean
            If _vertices.NeedsSaving Then Return True
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears both dirty states; the vertex collection has to be reset too, or NeedsSaving
        ''' would keep returning true.
        ''' </summary>
        Protected Sub MarkAsSaved()
            _vertices.MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies state from another instance of this type (DirectCast throws for any other type);
        ''' the vertex and index lists are rebuilt as new collections so the copy does not share
        ''' them with the source, and a null source list gives an empty one.
        ''' </summary>
        Protected Sub MemberCopy(ByVal obj As Object)
            Dim pSource As ImportKSJFile = DirectCast(obj, ImportKSJFile)

            _abort = pSource._abort
            _fileDate = pSource._fileDate
            If pSource._vertices Is Nothing Then Me._vertices = New Geometry.Polygon3d Else Me._vertices = New Geometry.Polygon3d(pSource._vertices)
            If pSource._triangleNodes Is Nothing Then Me._triangleNodes = New List(Of Integer) Else Me._triangleNodes = New List(Of Integer)(pSource._triangleNodes)
        End Sub

        Public Sub Validate()
            ' Must run once the vertices are final; Read calls it last, after the clean-up step.
            _boundingBox = New Geometry.BoundingBox3d(_vertices)
            Dim pDelta As Geometry.Vector3d = _boundingBox.Delta
            ' Takes the smaller horizontal extent divided by the height range, times 0.3, rounds
            ' it with nicenum and floors it at 1.0; e.g. extents of 1000 by 2000 with a height
            ' range of 50 give 1000 / 50 * 0.3 = 6 before rounding.
            _defaultScaleZ = Math.Max(Algorithms.Miscellaneous.nicenum(Math.Min(pDelta.X, pDelta.Y) / pDelta.Z * 0.3, False), 1.0)
        End Sub


        ''' <summary>
        ''' Returns VALID_SUPPORTED for a Dataset root with the GML namespace. For the ksj-prefixed
        ''' root it returns VALID_SUPPORTED or VALID_NOT_SUPPORTED depending on the developer
        ''' authorization check. Non-IO exceptions give CANNOT_DETERMINE, and every other case gives
        ''' INVALID, including a file that does not exist.
        ''' </summary>
        Public Shared Function IsSupportedFormat(ByVal filename As String) As FILE_FORMAT
            ' VB array bounds are inclusive, so this holds FORMAT_LENGTH + 1 characters, enough
            ' for the read below.
            Dim cBuffer(FORMAT_LENGTH) As Char
            Dim sFormat As String = ""
            Dim pSR As IO.StreamReader = Nothing

            Try
                ' Only a default for the function result; when nothing matched, the explicit
                ' Return INVALID after the Try block replaces it.
                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If IO.File.Exists(filename) Then
                    pSR = New IO.StreamReader(filename)
                    ' Read returns the number of characters actually read, so a short file
                    ' contributes only its real characters; the loop runs zero times on an empty
                    ' file.
                    For i As Integer = 0 To pSR.Read(cBuffer, 0, FORMAT_LENGTH) - 1
                        sFormat = sFormat & cBuffer(i)
                    Next
                    ' Both namespace declarations must be written with double quotes;
                    ' single-quoted declarations do not match.
                    If sFormat.Contains("<ksj:Dataset") AndAlso sFormat.Contains("xmlns:ksj=" & Chr(34) & KSJ_NS & Chr(34)) AndAlso sFormat.Contains("xmlns:gml=" & Chr(34) & GML_NS & Chr(34)) Then
                        If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                            Return FILE_FORMAT.VALID_SUPPORTED
                        Else
                            Return FILE_FORMAT.VALID_NOT_SUPPORTED
                        End If
                    ElseIf sFormat.Contains("<Dataset") AndAlso sFormat.Contains("xmlns:gml=" & Chr(34) & GML_NS & Chr(34)) Then
                        Return FILE_FORMAT.VALID_SUPPORTED
                    End If
                End If
            Catch ex As IO.IOException
                ' I/O failures propagate to the caller; any other exception is reported as
                ' CANNOT_DETERMINE.
                Throw
            Catch ex As Exception
                Return FILE_FORMAT.CANNOT_DETERMINE
            Finally
                ' Runs on every exit path, including the early Returns inside the Try.
                If pSR IsNot Nothing Then pSR.Close()
            End Try
            'should be invalid format
            Return FILE_FORMAT.INVALID
        End Function

        Public Sub Read(data As IO.MemoryStream)
            ' Stream input has no file timestamp, so the current time becomes FileDate.
            Read(New Xml.XPath.XPathDocument(data), Now)
        End Sub

        Public Sub Read(ByVal filename As String)
            Dim xpd As New Xml.XPath.XPathDocument(filename)
            ' The last write time becomes FileDate, which also marks the object as needing saving.
            Read(New Xml.XPath.XPathDocument(filename), IO.File.GetLastWriteTime(filename))
        End Sub

        ''' <summary>
        ''' Shared driver: resets Abort, drops the previous geometry, dispatches on the root
        ''' namespace, discards the new geometry if Abort is set afterwards, and recomputes the
        ''' derived values. A root in neither namespace leaves empty lists, which still pass through
        ''' Validate.
        ''' </summary>
        Private Sub Read(ByVal xpd As Xml.XPath.XPathDocument, ByVal lastWriteDate As DateTime)
            Try
                Dim navContext As Xml.XPath.XPathNavigator
                Dim isKSJ As Boolean
                Dim isDEM As Boolean

                ' Clears any abort request left over from a previous import before work starts.
                Abort = False
                RaiseEvent ImportProgress(0)

                FileDate = lastWriteDate
                _vertices.Clear()
                _triangleNodes.Clear()

                navContext = xpd.CreateNavigator()
                ' Moves from the document node to the root element, whose namespace chooses the
                ' parser.
                If navContext.MoveToFirstChild Then
                    'Root element
                    isKSJ = navContext.NamespaceURI = KSJ_NS
                    isDEM = navContext.NamespaceURI = FGD_NS

                    If isKSJ Then
                        ProcessAsKSJ(navContext)
                    ElseIf isDEM Then
                        ProcessAsDEM(navContext)
                    End If
                End If
                ' Abort may be set from another thread during processing; in that case the partial
                ' geometry is dropped rather than kept.
                If Abort Then
                    _vertices.Clear()
                    _triangleNodes.Clear()
                End If

                Validate()
            Catch
                ' Marks the import as failed so ImportComplete reports false, then rethrows the
                ' original exception.
                Abort = True
                Throw
            Finally
                RaiseEvent ImportComplete(Not Abort)
            End Try
        End Sub

        ''' <summary>
        ''' Walks DEM/coverage to read the envelope, grid limits and tuple list, checks the grid
        ''' sequence rule, then triangulates the single grid. Missing elements leave the corners at
        ''' their defaults and the grid limits at 0.
        ''' </summary>
        Private Sub ProcessAsDEM(ByVal navigator As Xml.XPath.XPathNavigator)
            Dim pLowerCorner As Geometry.Vector2d = New Geometry.Vector2d
            Dim pUpperCorner As Geometry.Vector2d = New Geometry.Vector2d
            Dim GridIXStart As Integer, GridIXEnd As Integer, GridIYStart As Integer, GridIYEnd As Integer

            If navigator.MoveToChild("DEM", FGD_NS) Then
                'DEM Element
                If navigator.MoveToChild("coverage", FGD_NS) Then
                    'coverage Element
                    If navigator.MoveToChild("boundedBy", GML_NS) Then
                        'boundingBox Element
                        If navigator.MoveToChild("Envelope", GML_NS) Then
                            'Envelope Element
                            ProcessEnvelopeValues(navigator, pLowerCorner, pUpperCorner)
                            ' Every successful MoveToChild is paired with one MoveToParentHelper,
                            ' so each block leaves the navigator on the element where it started;
                            ' the sibling lookups that follow depend on that.
                            Me.MoveToParentHelper(navigator)
                        End If
                        Me.MoveToParentHelper(navigator)
                    End If

                    If navigator.MoveToChild("gridDomain", GML_NS) Then
                        'gridDomain Element
                        ProcessGridEnvelopeValues(navigator, GridIXStart, GridIXEnd, GridIYStart, GridIYEnd)
                        Me.MoveToParentHelper(navigator)
                    End If

                    ' The missing-value marker for DEM tuples is "-9999."; matching entries become
                    ' NaN elevations and are left out of triangles.
                    If navigator.MoveToChild("rangeSet", GML_NS) Then
                        'rangeSet Element
                        If navigator.MoveToChild("DataBlock", GML_NS) Then
                            'DataBlock Element
                            Me.ProcessTupleList(navigator, 1, "-9999.", pLowerCorner, pUpperCorner, GridIXStart, GridIXEnd, GridIYStart, GridIYEnd)
                            Me.MoveToParentHelper(navigator)
                        End If
                        Me.MoveToParentHelper(navigator)
                    End If

                    ' Runs after the vertices have been read, so an unsupported sequence rule
                    ' throws only after parsing, and Read's catch then reports failure.
                    ProcessCoverageFunction(navigator)

                    Me.MoveToParentHelper(navigator)
                End If

                Me.MoveToParentHelper(navigator)
            End If

            'Create Triangles
            Dim pIY As Integer
            Dim p0 As Integer
            Dim p1 As Integer
            Dim p2 As Integer
            Dim p3 As Integer
            For pIX As Integer = GridIXStart To GridIXEnd - 1
                For pIY = GridIYStart To GridIYEnd - 1
                    ' Row-major index with row width GridIXEnd - GridIXStart + 1; e.g. limits 0..2
                    ' by 0..1 give width 3, and cell (0,0) uses p0=0, p1=1, p2=3, p3=4.
                    p0 = pIX + pIY * (GridIXEnd - GridIXStart + 1)
                    p1 = pIX + 1 + pIY * (GridIXEnd - GridIXStart + 1)
                    p2 = pIX + (pIY + 1) * (GridIXEnd - GridIXStart + 1)
                    p3 = pIX + 1 + (pIY + 1) * (GridIXEnd - GridIXStart + 1)

                    ' A cell contributes triangles only when all four corner elevations are
                    ' numbers, so a single missing value removes the whole cell.
                    If Not Double.IsNaN(_vertices(p0).Z) AndAlso Not Double.IsNaN(_vertices(p1).Z) AndAlso Not Double.IsNaN(_vertices(p2).Z) AndAlso Not Double.IsNaN(_vertices(p3).Z) Then
                        ' The cell is split along its p1–p2 diagonal into (p0,p1,p2) and
                        ' (p1,p2,p3).
                        _triangleNodes.AddRange(New Integer() {p0, p1, p2})
                        _triangleNodes.AddRange(New Integer() {p1, p2, p3})
                    End If
                Next
            Next
            ' Must run after triangulation so that the indexes just built are remapped onto the
            ' compacted vertex list.
            RemoveInvalidVerticesAndRenumberIndexes()
        End Sub

        Private Sub ProcessAsKSJ(ByVal navigator As Xml.XPath.XPathNavigator)
            ' Rejects this format before any parsing unless the developer authorization check
            ' passes; Read's catch then reports failure.
            If Not SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then Throw New IO.InvalidDataException("KSJ format not supported; please use JPGIS(GML) format instead")

            Dim pLowerCorner As Geometry.Vector2d = New Geometry.Vector2d
            Dim pUpperCorner As Geometry.Vector2d = New Geometry.Vector2d
            Dim GridIXStart As Integer, GridIXEnd As Integer, GridIYStart As Integer, GridIYEnd As Integer

            If navigator.MoveToChild("boundedBy", GML_NS) Then
                'boundingBox Element
                If navigator.MoveToChild("EnvelopeWithTimePeriod", GML_NS) Then
                    'EnvelopeWithTimePeriod Element
                    ProcessEnvelopeValues(navigator, pLowerCorner, pUpperCorner)
                    Me.MoveToParentHelper(navigator)
                End If
                Me.MoveToParentHelper(navigator)
            End If

            ' Grid limits are read at the root level here and apply to every mesh block below.
            ProcessGridEnvelopeValues(navigator, GridIXStart, GridIXEnd, GridIYStart, GridIYEnd)

            'typically one meshcode will be used; for a dataset covering more than one meshcode, 
            Dim iBlockIX(99) As Integer
            For i = 0 To 99
                iBlockIX(i) = -1
            Next
            Dim iBlockPick As Integer = -1
            ' Each mesh element is one block of the dataset; its ordinal, iBlockPick, becomes the
            ' base of its vertex indexes during triangulation.
            For Each pMesh In navigator.SelectChildren("ElevationAndSlopeAngleTertiaryMesh", KSJ_NS)
                Dim iMeshCode As Integer, iMeshIX As Integer, iMeshIY As Integer

                iBlockPick = iBlockPick + 1

                'meshCode
                iMeshCode = -1
                If DirectCast(pMesh, Xml.XPath.XPathNavigator).MoveToChild("secondaryMeshCode", KSJ_NS) Then
                    'meshcode Element
                    If Integer.TryParse(DirectCast(pMesh, Xml.XPath.XPathNavigator).Value, iMeshCode) Then
                        ' Keeps the last two digits as the block position; e.g. a code ending in
                        ' 46 fills slot 46 with column 6 and row 9 - 4 = 5. A later mesh with the
                        ' same ending replaces the earlier slot entry.
                        iMeshCode = iMeshCode Mod 100
                    Else
                        ' A non-numeric or missing code ends the import with a FormatException.
                        Throw New FormatException("Unrecognized file format - XML error")
                    End If
                    Me.MoveToParentHelper(DirectCast(pMesh, Xml.XPath.XPathNavigator))
                Else
                    Throw New FormatException("Unrecognized file format - XML error")
                End If
                iBlockIX(iMeshCode) = iBlockPick
                iMeshIX = iMeshCode Mod 10
                iMeshIY = 9 - iMeshCode \ 10

                'rangeSet Element
                If DirectCast(pMesh, Xml.XPath.XPathNavigator).MoveToChild("rangeSet", GML_NS) Then
                    'DataBlock Element
                    If DirectCast(pMesh, Xml.XPath.XPathNavigator).MoveToChild("DataBlock", GML_NS) Then
                        ' The missing-value marker for KSJ tuples is "unknown"; the block column
                        ' and row shift the positions computed in ProcessTupleList.
                        Me.ProcessTupleList(DirectCast(pMesh, Xml.XPath.XPathNavigator), 1, "unknown", pLowerCorner, pUpperCorner, GridIXStart, GridIXEnd, GridIYStart, GridIYEnd, iMeshIX, iMeshIY)
                        Me.MoveToParentHelper(DirectCast(pMesh, Xml.XPath.XPathNavigator))
                    End If
                    Me.MoveToParentHelper(DirectCast(pMesh, Xml.XPath.XPathNavigator))
                End If

                ' Checked per mesh, after that mesh's values have already been appended.
                ProcessCoverageFunction(DirectCast(pMesh, Xml.XPath.XPathNavigator))
            Next

            'Create Triangles
            Dim p0 As Integer
            Dim p1 As Integer
            Dim p2 As Integer
            Dim p3 As Integer
            ' The loop variable is a slot number, not just a row: its units digit is the column
            ' and its tens digit the row, so +1 is the east neighbour, +10 the next row and +11
            ' the diagonal.
            For iBlockIY As Integer = 0 To 99
                If iBlockIX(iBlockIY) <> -1 Then
                    'need to be sure that we examine again the next block's first x range, and first y range
                    For pIX As Integer = GridIXStart To GridIXEnd
                        For pIY As Integer = GridIYStart To GridIYEnd
                            ' The corner point is used only if the diagonal block exists; the Mod
                            ' and \ tests run first, so slot +11 is never read beyond 99.
                            If pIX <> GridIXEnd OrElse pIY <> GridIYEnd OrElse (iBlockIY Mod 10 <> 9 AndAlso iBlockIY \ 10 <> 9 AndAlso iBlockIX(iBlockIY + 11) <> -1) Then
                                ' Points in the last column need an east block, and points in the
                                ' last row a block at +10; otherwise the cell has no partner
                                ' vertices and is skipped.
                                If pIX <> GridIXEnd OrElse (iBlockIY Mod 10 <> 9 AndAlso iBlockIX(iBlockIY + 1) <> -1) Then
                                    If pIY <> GridIYEnd OrElse (iBlockIY \ 10 <> 9 AndAlso iBlockIX(iBlockIY + 10) <> -1) Then
                                        ' The vertex index is the block ordinal times 100 plus the
                                        ' row-major index within the block.
                                        p0 = iBlockIX(iBlockIY) * 100 + pIX + pIY * (GridIXEnd - GridIXStart + 1)
                                        If pIX < GridIXEnd Then
                                            p1 = iBlockIX(iBlockIY) * 100 + pIX + 1 + pIY * (GridIXEnd - GridIXStart + 1)
                                        Else
                                            ' In the last column the right-hand corners come from
                                            ' the first column of the east block.
                                            p1 = iBlockIX(iBlockIY + 1) * 100 + GridIXStart + pIY * (GridIXEnd - GridIXStart + 1)
                                        End If

                                        If pIY < GridIYEnd Then
                                            p2 = iBlockIX(iBlockIY) * 100 + pIX + (pIY + 1) * (GridIXEnd - GridIXStart + 1)
                                        Else
                                            ' In the last row the lower corners come from the
                                            ' first row of the block at slot +10.
                                            p2 = iBlockIX(iBlockIY + 10) * 100 + pIX + GridIYStart * (GridIXEnd - GridIXStart + 1)
                                        End If

                                        If pIX < GridIXEnd AndAlso pIY < GridIYEnd Then
                                            p3 = iBlockIX(iBlockIY) * 100 + pIX + 1 + (pIY + 1) * (GridIXEnd - GridIXStart + 1)
                                        ElseIf pIX < GridIXEnd Then
                                            p3 = iBlockIX(iBlockIY + 10) * 100 + pIX + 1 + GridIYStart * (GridIXEnd - GridIXStart + 1)
                                        ElseIf pIY < GridIYEnd Then
                                            p3 = iBlockIX(iBlockIY + 1) * 100 + GridIXStart + (pIY + 1) * (GridIXEnd - GridIXStart + 1)
                                        Else
                                            ' On both edges at once, the far corner is the first
                                            ' point of the diagonal block.
                                            p3 = iBlockIX(iBlockIY + 11) * 100 + GridIXStart + GridIYStart * (GridIXEnd - GridIXStart + 1)
                                        End If

                                        ' As in the DEM path, the cell yields its two triangles
                                        ' only when all four corner elevations are numbers.
                                        If Not Double.IsNaN(_vertices(p0).Z) AndAlso Not Double.IsNaN(_vertices(p1).Z) AndAlso Not Double.IsNaN(_vertices(p2).Z) AndAlso Not Double.IsNaN(_vertices(p3).Z) Then
                                            _triangleNodes.AddRange(New Integer() {p0, p1, p2})
                                            _triangleNodes.AddRange(New Integer() {p1, p2, p3})
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Next
            RemoveInvalidVerticesAndRenumberIndexes()
        End Sub

        ''' <summary>
        ''' Compacts _vertices to those reporting valid coordinates and rewrites every triangle node
        ''' to its vertex's new position; a node whose vertex was dropped, or that points past the
        ''' vertex list, becomes -1. E.g. with vertices A, B, C where only B is invalid, old index 0
        ''' maps to 0, 2 maps to 1, and any node 1 becomes -1.
        ''' </summary>
        Private Sub RemoveInvalidVerticesAndRenumberIndexes()
            Dim pTriangleIndex As SortedDictionary(Of Integer, Integer) = New SortedDictionary(Of Integer, Integer)

            'assign -1 to referred vertex indexes not defined in _vertices
            For i = 0 To _triangleNodes.Count - 1
                ' Seeds each referenced index with -1 so that indexes no valid vertex claims still
                ' have an entry for the final lookup.
                If Not pTriangleIndex.ContainsKey(_triangleNodes(i)) Then
                    pTriangleIndex.Add(_triangleNodes(i), -1)
                End If
            Next

            'determine Z values
            Dim pIsValidVertex As List(Of Boolean) = New List(Of Boolean)(_vertices.Count)
            For i = 0 To _vertices.Count - 1
                pIsValidVertex.Add(_vertices(i).HasValidCoordinates)
            Next

            Dim pCleansedVertices As Geometry.Polygon3d = New Geometry.Polygon3d
            Dim iIX As Integer = 0, iIy As Integer = 0
            For i = 0 To _vertices.Count - 1
                If pIsValidVertex(i) Then
                    pCleansedVertices.Add(_vertices(i))
                    ' The indexer adds an entry when the key is missing, so valid vertices that no
                    ' triangle uses also get a mapping; those entries are simply never looked up.
                    pTriangleIndex(i) = iIX
                    iIX = iIX + 1
                Else
                    iIy = iIy + 1
                End If
            Next

            ' Clears and refills the same collection instance so outside references stay current.
            _vertices.Clear()
            _vertices.AddRange(pCleansedVertices)

            'renumber indexes
            For i = 0 To _triangleNodes.Count - 1
                ' The seeding loop put every node into the dictionary, so this lookup cannot miss.
                _triangleNodes(i) = pTriangleIndex(_triangleNodes(i))
            Next
        End Sub

        ''' <summary>
        ''' Reads the "x y" text of lowerCorner and upperCorner into the X and Y of the supplied
        ''' vectors. A missing element leaves that corner unchanged, and anything other than exactly
        ''' two numbers separated by a single space throws.
        ''' </summary>
        Private Sub ProcessEnvelopeValues(ByVal navigator As Xml.XPath.XPathNavigator, ByVal lowerCorner As Geometry.Vector2d, ByVal upperCorner As Geometry.Vector2d)
            'lowerCorner Element
            If navigator.MoveToChild("lowerCorner", GML_NS) Then
                Dim pVals As String() = navigator.Value.Split(CType(" ", Char))
                Dim x As Double, y As Double
                ' Double.TryParse here uses the current culture's number format.
                If pVals.Length = 2 AndAlso Double.TryParse(pVals(0), x) AndAlso Double.TryParse(pVals(1), y) Then
                    lowerCorner.X = x
                    lowerCorner.Y = y
                Else
                    Throw New FormatException("Unrecognized file format - XML error")
                End If
                Me.MoveToParentHelper(navigator)
            End If

            'upperCorner Element
            If navigator.MoveToChild("upperCorner", GML_NS) Then
                Dim pVals As String() = navigator.Value.Split(CType(" ", Char))
                Dim x As Double, y As Double
                If pVals.Length = 2 AndAlso Double.TryParse(pVals(0), x) AndAlso Double.TryParse(pVals(1), y) Then
                    upperCorner.X = x
                    upperCorner.Y = y
                Else
                    Throw New FormatException("Unrecognized file format - XML error")
                End If
                Me.MoveToParentHelper(navigator)
            End If
        End Sub

        ''' <summary>
        ''' Fills the four grid limits from the GridEnvelope low and high elements, each holding two
        ''' integers as "x y"; absent elements leave the caller's values unchanged, which are 0 in
        ''' both callers.
        ''' </summary>
        Private Sub ProcessGridEnvelopeValues(ByVal navigator As Xml.XPath.XPathNavigator, ByRef ixStart As Integer, ByRef ixEnd As Integer, ByRef iyStart As Integer, ByRef iyEnd As Integer)
            'Grid Element
            If navigator.MoveToChild("Grid", GML_NS) Then
                'limits Element
                If navigator.MoveToChild("limits", GML_NS) Then
                    'GridEnvelope Element
                    If navigator.MoveToChild("GridEnvelope", GML_NS) Then
                        'low Element
                        If navigator.MoveToChild("low", GML_NS) Then
                            Dim pVals As String() = navigator.Value.Split(CType(" ", Char))
                            If pVals.Length <> 2 OrElse Not Integer.TryParse(pVals(0), ixStart) OrElse Not Integer.TryParse(pVals(1), iyStart) Then
                                Throw New FormatException("Unrecognized file format - XML error")
                            End If
                            Me.MoveToParentHelper(navigator)
                        End If

                        'high Element
                        If navigator.MoveToChild("high", GML_NS) Then
                            Dim pVals As String() = navigator.Value.Split(CType(" ", Char))
                            If pVals.Length <> 2 OrElse Not Integer.TryParse(pVals(0), ixEnd) OrElse Not Integer.TryParse(pVals(1), iyEnd) Then
                                Throw New FormatException("Unrecognized file format - XML error")
                            End If
                            Me.MoveToParentHelper(navigator)
                        End If

                        ' These three moves back up undo GridEnvelope, limits and Grid, so the
                        ' caller's navigator ends where it began.
                        Me.MoveToParentHelper(navigator)
                    End If
                    Me.MoveToParentHelper(navigator)
                End If

                Me.MoveToParentHelper(navigator)
            End If
        End Sub

        Private Sub ProcessTupleList(ByVal navigator As Xml.XPath.XPathNavigator, ByVal fieldIndex As Integer, ByVal unknown As String, ByVal lowerCorner As Geometry.Vector2d, ByVal upperCorner As Geometry.Vector2d, ByVal ixStart As Integer, ByVal ixEnd As Integer, ByVal iyStart As Integer, ByVal iyEnd As Integer)
            ProcessTupleList(navigator, fieldIndex, unknown, lowerCorner, upperCorner, ixStart, ixEnd, iyStart, iyEnd, -1, -1)
        End Sub

        ''' <summary>
        ''' Turns each non-blank line of tupleList into one vertex, appended to _vertices in
        ''' document order. The line index gives column iIndex Mod width and row iyEnd - iIndex \
        ''' width, so rows count down from the top; e.g. width 3 and iyEnd 1 put index 4 at column
        ''' 1, row 0. The row scales the X offset and the column the Y offset between the envelope
        ''' corners; blockIX and blockIY of -1 mean a single grid.
        ''' </summary>
        Private Sub ProcessTupleList(ByVal navigator As Xml.XPath.XPathNavigator, ByVal fieldIndex As Integer, ByVal unknown As String, ByVal lowerCorner As Geometry.Vector2d, ByVal upperCorner As Geometry.Vector2d, ByVal ixStart As Integer, ByVal ixEnd As Integer, ByVal iyStart As Integer, ByVal iyEnd As Integer, blockIX As Integer, blockIY As Integer)
            If navigator.MoveToChild("tupleList", GML_NS) Then 'tupleList Element
                'need to use the DataBlock.tupleList.Value to get string space because accessing DataBlock.tupleList.GetAttribute("end", "") does not return the schema default value
                Dim pDataPoint As String() = navigator.Value.Split(New String() {vbCr, vbLf, vbCrLf}, StringSplitOptions.RemoveEmptyEntries) 'grid data points are carriage return \r delimited

                Dim iIndex As Integer = -1
                For Each sDataPoint As String In pDataPoint
                    If Not String.IsNullOrWhiteSpace(sDataPoint) Then
                        iIndex = iIndex + 1

                        Dim pValues As String() = sDataPoint.Split(","c) 'grid data elements are comma delimited
                        Dim pPositionRecord As SVCommon.Geometry.Vector3d = Nothing

                        If blockIX = -1 AndAlso blockIY = -1 Then
                            Dim pIX As Integer = iIndex Mod (ixEnd - ixStart + 1)
                            Dim pIY As Integer = iyEnd - iIndex \ (ixEnd - ixStart + 1)
                            pPositionRecord = New SVCommon.Geometry.Vector3d(lowerCorner.X + (upperCorner.X - lowerCorner.X) * pIY / (iyEnd - iyStart), lowerCorner.Y + (upperCorner.Y - lowerCorner.Y) * pIX / (ixEnd - ixStart), 0.0)
                        Else
                            Dim pIX As Integer = iIndex Mod (ixEnd - ixStart + 1)
                            Dim pIY As Integer = iyEnd - iIndex \ (ixEnd - ixStart + 1)
                            ' Block case: the step within a block uses a tenth of the envelope
                            ' span, plus an offset proportional to the block's column and row.
                            pPositionRecord = New SVCommon.Geometry.Vector3d(lowerCorner.X + (upperCorner.X - lowerCorner.X) / 10.0 * pIY / (iyEnd - iyStart) + (upperCorner.X - lowerCorner.X) * blockIY / (iyEnd - iyStart), lowerCorner.Y + (upperCorner.Y - lowerCorner.Y) / 10.0 * pIX / (ixEnd - ixStart) + (upperCorner.Y - lowerCorner.Y) * blockIX / (ixEnd - ixStart), 0.0)
                        End If

                        ' Converts the X/Y pair and writes the results back into the same
                        ' coordinates before the elevation is set.
                        Algorithms.Miscellaneous.LatLongToUTMXY(pPositionRecord.X, pPositionRecord.Y, pPositionRecord.X, pPositionRecord.Y)

                        ' fieldIndex picks the column that holds the elevation; both callers pass
                        ' 1, the second comma-separated value.
                        If pValues.Length > fieldIndex AndAlso pValues(fieldIndex) = unknown Then
                            pPositionRecord.Z = Double.NaN
                            _vertices.Add(pPositionRecord)
                        ElseIf pValues.Length > fieldIndex AndAlso Double.TryParse(pValues(fieldIndex), pPositionRecord.Z) Then
                            _vertices.Add(pPositionRecord)
                        Else
                            ' A line with too few fields or a non-numeric elevation aborts the
                            ' whole import.
                            Throw New FormatException("Unrecognized file format - XML error")
                        End If
                    End If
                Next
                Me.MoveToParentHelper(navigator)
            End If
        End Sub

        ''' <summary>
        ''' Accepts only a Linear sequence rule with order "+x-y" and axisOrder "+1 +2", with absent
        ''' attributes counting as defaults; ProcessTupleList's mapping from index to grid position
        ''' assumes this layout.
        ''' </summary>
        Private Sub ProcessCoverageFunction(ByVal navigator As Xml.XPath.XPathNavigator)
            'coverageFunction Element
            If navigator.MoveToChild("coverageFunction", GML_NS) Then
                'GridFunction Element
                If navigator.MoveToChild("GridFunction", GML_NS) Then
                    'sequenceRule Element
                    If navigator.MoveToChild("sequenceRule", GML_NS) Then
                        If navigator.Value <> "Linear" Then Throw New IO.InvalidDataException("No support for non-linear grid sequence at this time")
                        Dim sOrder As String = navigator.GetAttribute("order", "")
                        If Not String.IsNullOrEmpty(sOrder) AndAlso sOrder <> "+x-y" Then Throw New IO.InvalidDataException("No support for non-default grid axis ordering at this time")
                        Dim sAxisOrder As String = navigator.GetAttribute("axisOrder", "")
                        If Not String.IsNullOrEmpty(sAxisOrder) AndAlso sAxisOrder <> "+1 +2" Then Throw New IO.InvalidDataException("No support for non-default grid axis ordering at this time")
                        Me.MoveToParentHelper(navigator)
                    End If
                    Me.MoveToParentHelper(navigator)
                End If
                Me.MoveToParentHelper(navigator)
            End If
        End Sub

        ''' <summary>
        ''' Undoes one MoveToChild; failing to climb means the navigator is not where the parsing
        ''' expects it to be.
        ''' </summary>
        Private Sub MoveToParentHelper(ByVal navigator As Xml.XPath.XPathNavigator)
            If Not navigator.MoveToParent Then Throw New FormatException("Unrecognized file format - XML error")
        End Sub
    End Class
End Namespace
