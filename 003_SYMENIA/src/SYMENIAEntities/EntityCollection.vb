' Keeps the entities of one level of an entity tree as a list; grouping entities hold child
' collections, and the recursive methods walk these depth-first in list order. The collection's
' own mutators raise an unsaved flag, and Add, AddRange and Insert also set each added entity's
' Parent to this collection. NeedsSaving combines that flag with the children's own flags until
' MarkAsSaved clears both. CalcBoundingBoxes computes geometric and visibility boxes in parallel,
' recalculating each group's boxes first, and RecalculateBoundingBox caches the result. Other
' methods move the collection to and from the clipboard as XML, build unique names and prefixes,
' and dispose leaf entities, optionally on a background task.
Imports System.IO
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities

Namespace SYMENIAEntities
    ''' <summary>Entity Collection used to mange entities in an EntityTree</summary>
    <Serializable()>
    Public Class EntityCollection
        Inherits List(Of EntityBase)

#Region " Declarations "

        ''' <summary>
        ''' Clipboard format names: the first carries the XML-serialized collection, the second its
        ''' recursive entity count as a string, which IsCollectionOnClipboard reads to decide
        ''' whether a paste should be processed.
        ''' </summary>
        Public Const ENTITY_COLLECTION_CLIPBOARD_FORMAT As String = "SYMENIAEntityCollection"
        Public Const ENTITY_COLLECTION_CLIPBOARD_FORMAT_COUNT As String = "SYMENIAEntityCollectionCount"

        ''' <summary>
        ''' Starts True, so a new or deserialized collection reports NeedsSaving until MarkAsSaved
        ''' runs.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Both boxes start as empty instances but RecalculateBoundingBox may replace them with
        ''' Nothing when no entity contributes a box, so callers of the properties must handle
        ''' Nothing.
        ''' </summary>
        Private _geometricBoundingBox As New BoundingBox3d
        Private _visibilityBoundingBox As New BoundingBox3d

#End Region

#Region " Constructors "

        ''' <summary>Create a new entity collection</summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Deep copy: each entry is cloned and added through the overloaded Add, so the clones get
        ''' this collection as Parent and the new collection starts unsaved.
        ''' </summary>
        Public Sub New(ByVal c As EntityCollection)
            MyBase.New()

            ' copy the collection entries
            With c
                Me.Clear()
                For Each element As EntityBase In c
                    Me.Add(element.Clone)
                Next

                ' the clone should already set the parent nodes

                Me._geometricBoundingBox = Nothing
                ' The boxes are copied rather than shared, because CalcBoundingBoxes combines into
                ' box instances in place and a shared box would change both collections.
                If c._geometricBoundingBox IsNot Nothing Then Me._geometricBoundingBox = New BoundingBox3d(c._geometricBoundingBox)

                Me._visibilityBoundingBox = Nothing
                If c._visibilityBoundingBox IsNot Nothing Then Me._visibilityBoundingBox = New BoundingBox3d(c._visibilityBoundingBox)

            End With
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Not serialized, so a collection read back from the clipboard has fresh empty boxes until
        ''' RecalculateBoundingBox is called.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property GeometricBoundingBox As BoundingBox3d
            Get
                Return _geometricBoundingBox
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property VisibilityBoundingBox As BoundingBox3d
            Get
                Return _visibilityBoundingBox
            End Get
        End Property

        ''' <summary>Returns true if the collection has been added or removed from a collection and has not been saved since</summary>
        <XmlIgnore()>
        Public ReadOnly Property NeedsSaving() As Boolean
            Get
                ' Checks each child under its read lock; a Return inside the Try still runs the
                ' Finally, so the lock is released even when a dirty child ends the loop early.
                For Each element As EntityBase In Me
                    If element IsNot Nothing Then
                        Try
                            element.RWLock.EnterReadLock()
                            If element.NeedsSaving Then Return True
                        Finally
                            element.RWLock.ExitReadLock()
                        End Try
                    End If
                Next

                ' Reached only when no child needs saving, so the collection's own flag decides.
                Return _notSaved
            End Get
        End Property

#End Region

#Region " Collection Operations "

        ''' <summary>
        ''' These members hide rather than override the List methods, so calls made through a
        ''' List(Of EntityBase) or IList reference go straight to the base class and skip the Parent
        ''' and unsaved-flag updates.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As EntityBase)
            MyBase.Add(item)
            If item IsNot Nothing Then item.Parent = Me
            _notSaved = True
        End Sub

        Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of EntityBase))
            MyBase.AddRange(collection)
            ' The sequence is enumerated a second time after the base AddRange, so it must yield
            ' the same entities on both passes; null entries are stored but get no Parent.
            For Each e As EntityBase In collection
                If e IsNot Nothing Then e.Parent = Me
            Next
            _notSaved = True
        End Sub

        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As EntityBase)
            MyBase.Insert(index, item)
            If item IsNot Nothing Then item.Parent = Me
            _notSaved = True
        End Sub

        Public Overloads Function Remove(ByVal item As EntityBase) As Boolean
            ' The flag is raised even when the item is not in the list and nothing is removed.
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Function RemoveByKey(ByVal key As Integer) As Boolean
            ' Searches only this level, not child collections of grouping entities.
            Dim index As Integer = FindIndexByKey(key)
            'return false if we cant find it so we don't try to remove it again
            If index = -1 Then Return False

            ' Goes through the overloaded RemoveAt, which raises the unsaved flag.
            RemoveAt(index)

            Return True
        End Function

        Public Overloads Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        Public Overloads Sub Clear()
            MyBase.Clear()
            _notSaved = True
        End Sub

        Default Public Overloads Property Item(ByVal index As Integer) As EntityBase
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As EntityBase)
                ' Replacing an entry marks the collection unsaved but does not set the new
                ' entity's Parent.
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        Public Overloads Sub Reverse()
            ' Order changes count as modifications, so reversing or sorting marks the collection
            ' unsaved.
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort()
            ' The default order comes from SYMENIAEntityComparer.
            MyBase.Sort(New SYMENIAEntityComparer())
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal comparer As IComparer(Of EntityBase))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of EntityBase))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal comparison As Comparison(Of EntityBase))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Post-order visit: every non-null entity accepts the visitor first, then the visitor sees
        ''' the collection itself.
        ''' </summary>
        Public Sub Accept(ByVal ev As SYMENIAEntityVisitor)
            For Each element As EntityBase In Me
                If element IsNot Nothing Then element.Accept(ev)
            Next

            ' for the collection
            ev.Visit(Me)
        End Sub

        ''' <summary>Sets the flag to specify that the collection has been saved</summary>
        Public Overridable Sub MarkAsSaved()
            'mark all the contained elements
            For Each entity As EntityBase In Me
                ' Children are marked before the collection's own flag is cleared, so NeedsSaving
                ' returns False only when both are done.
                If entity IsNot Nothing Then entity.MarkAsSaved()
            Next

            _notSaved = False
        End Sub

        ''' <summary>Goes down the entire tree and sets the parent to null, used in merge down</summary>
        Public Sub RemoveParentInformation()
            ' Delegates to each entity, which is expected to continue down the tree; a null entry
            ' here would throw.
            For Each entity As EntityBase In Me
                entity.RemoveParentInformation()
            Next
        End Sub

        Public Sub AddToDataObject(ByVal dataObject As DataObject)
            ' Serializes the whole collection as XML text under the collection format, so pasting
            ' rebuilds every entity and child collection from that text.
            Dim writer As New StringWriter
            Dim mySerializer As New XmlSerializer(Me.GetType())
            mySerializer.Serialize(writer, Me)
            dataObject.SetData(ENTITY_COLLECTION_CLIPBOARD_FORMAT, writer.ToString)
            writer.Close()

            ' A count of 1 marks a single-entity copy, which IsCollectionOnClipboard rejects; a
            ' lone grouping entity is forced to 0 so it is still pasted as a collection. For
            ' example, one group holding two leaves counts 3, while an empty group counts 1 and
            ' becomes 0.
            Dim entityCount As Integer = Me.RecursiveEntityCount
            If entityCount = 1 AndAlso TypeOf Item(0) Is GroupingEntity Then entityCount = 0

            dataObject.SetData(ENTITY_COLLECTION_CLIPBOARD_FORMAT_COUNT, entityCount.ToString)

            'if we have just a geometry node, drop the nodes into the clipboard as well
            If entityCount = 1 AndAlso TypeOf Item(0) Is GeometryNode Then
                ' The list separator of the current culture splits the CSV columns, so the CSV
                ' opens in spreadsheet tools of the same locale.
                Dim decimalSeparator As String = System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator
                Dim text As New System.Text.StringBuilder
                Dim csv As New System.Text.StringBuilder
                Dim gn As GeometryNode = CType(Item(0), GeometryNode)
                text.AppendLine(gn.Name)
                csv.AppendLine(gn.Name)


                ' Grid points are written only when all three current grid arrays exist; otherwise
                ' this branch is skipped and no points are written.
                If gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID AndAlso gn.GridXCurrent IsNot Nothing AndAlso gn.GridYCurrent IsNot Nothing AndAlso gn.GridZCurrent IsNot Nothing Then
                    For Each pt As Vector3d In gn.GridCurrentAsPolygon
                        text.AppendFormat("{0}{1}{2}{3}{4}", pt.X, vbTab, pt.Y, vbTab, pt.Z)
                        csv.AppendFormat("{0}{1}{2}{3}{4}", pt.X, decimalSeparator, pt.Y, decimalSeparator, pt.Z)
                        text.AppendLine()
                        csv.AppendLine()
                    Next
                ElseIf gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH AndAlso gn.IsIndexedMesh Then
                    ' An indexed mesh is expanded from its nodes and index list into a point
                    ' sequence before writing, rather than writing the bare node list.
                    For Each pt As Vector3d In Miscellaneous.GetMeshFromNodesAndIndexes(gn.PointsCurrent, gn.MeshCurrent)
                        text.AppendFormat("{0}{1}{2}{3}{4}", pt.X, vbTab, pt.Y, vbTab, pt.Z)
                        csv.AppendFormat("{0}{1}{2}{3}{4}", pt.X, decimalSeparator, pt.Y, decimalSeparator, pt.Z)
                        text.AppendLine()
                        csv.AppendLine()
                    Next
                ElseIf gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH OrElse
                        gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYGON OrElse
                        gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.POLYLINE OrElse
                        gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.REGION OrElse
                        gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.LINESEGMENTS OrElse
                        gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.SCATTER Then
                    ' Remaining point-based types write the current point list as stored; a node
                    ' with no points leaves just its name on the clipboard.
                    If gn.PointsCurrent IsNot Nothing Then
                        For Each pt As Vector3d In gn.PointsCurrent
                            text.AppendFormat("{0}{1}{2}{3}{4}", pt.X, vbTab, pt.Y, vbTab, pt.Z)
                            csv.AppendFormat("{0}{1}{2}{3}{4}", pt.X, decimalSeparator, pt.Y, decimalSeparator, pt.Z)
                            text.AppendLine()
                            csv.AppendLine()
                        Next
                    End If
                End If

                dataObject.SetText(text.ToString)
                ' The CSV is handed over as UTF-8 bytes in a stream, as stored under
                ' DataFormats.CommaSeparatedValue.
                Dim asUTF8bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(csv.ToString())
                Dim ms As New MemoryStream(asUTF8bytes)
                dataObject.SetData(DataFormats.CommaSeparatedValue, ms)
            End If


        End Sub

        ''' <summary>
        ''' Returns False when the clipboard is empty, the count format is absent or not an integer,
        ''' or the count is exactly 1; any other count, including 0, means a collection paste.
        ''' </summary>
        Public Shared Function IsCollectionOnClipboard() As Boolean
            Dim dataObject As IDataObject = Clipboard.GetDataObject
            If dataObject Is Nothing Then Return False

            Dim countObject As Object = dataObject.GetData(EntityCollection.ENTITY_COLLECTION_CLIPBOARD_FORMAT_COUNT)
            If countObject Is Nothing Then Return False

            Dim currentCount As Integer = 0
            If Not Integer.TryParse(countObject.ToString, currentCount) Then Return False

            'return true if currentcount != 1
            Return currentCount <> 1

        End Function

        Public Sub ReadFromClipboard()
            ' Nothing happens unless IsCollectionOnClipboard agrees, so single-entity copies are
            ' left for other paste handling.
            If EntityCollection.IsCollectionOnClipboard Then
                'we copied a collection from a live node, process the clipboard
                Dim o As Object = Clipboard.GetData(EntityCollection.ENTITY_COLLECTION_CLIPBOARD_FORMAT)
                If o Is Nothing Then
                    ' The count was present but the XML was not, so the clipboard contents are
                    ' inconsistent.
                    Throw New InvalidDataException("Missing clipboard object, possibly out of memory")
                Else
                    Dim reader As New StringReader(o.ToString())
                    Dim mySerializer As New XmlSerializer(Me.GetType())

                    For Each entity As EntityBase In CType(mySerializer.Deserialize(reader), EntityCollection)
                        ' Deserialized entities are appended to the existing entries through Add,
                        ' which gives them this collection as Parent and marks it unsaved.
                        Me.Add(entity)
                    Next
                    reader.Close()
                End If
            End If
        End Sub

        ''' <summary>Returns the number of entities in a collection and any child collections</summary>
        Public Function RecursiveEntityCount() As Integer
            ' Counts a grouping entity itself plus everything below it; null entries are skipped.
            Dim count As Integer = 0
            For Each entity As EntityBase In Me
                If entity IsNot Nothing Then
                    count += 1
                    If TypeOf entity Is GroupingEntity Then count += CType(entity, GroupingEntity).Collection.RecursiveEntityCount
                End If
            Next

            Return count
        End Function

        ''' <summary>
        ''' Depth-first in list order, checking each entity before its children, so the first match
        ''' found wins when keys repeat across levels.
        ''' </summary>
        Public Function RecursiveFindEntityByKey(ByVal key As Integer) As EntityBase
            For Each entity As EntityBase In Me
                If entity IsNot Nothing Then
                    If entity.Key = key Then
                        Return entity
                    ElseIf TypeOf entity Is GroupingEntity AndAlso CType(entity, GroupingEntity).Collection IsNot Nothing Then
                        Dim returnEnt As EntityBase = CType(entity, GroupingEntity).Collection.RecursiveFindEntityByKey(key)
                        If returnEnt IsNot Nothing Then Return returnEnt
                    End If
                End If
            Next

            Return Nothing
        End Function

        Public Function RecursiveFindEntityByName(ByVal name As String) As EntityBase
            For Each entity As EntityBase In Me
                If entity IsNot Nothing Then
                    ' Same traversal as the key search; names are compared with the language's =
                    ' operator, and the first match in that order is returned.
                    If entity.Name = name Then
                        Return entity
                    ElseIf TypeOf entity Is GroupingEntity AndAlso CType(entity, GroupingEntity).Collection IsNot Nothing Then
                        Dim returnEnt As EntityBase = CType(entity, GroupingEntity).Collection.RecursiveFindEntityByName(name)
                        If returnEnt IsNot Nothing Then Return returnEnt
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Grouping entities are never added themselves, even when they match T; only their
        ''' descendants are checked. Null entries fail both type tests and are skipped.
        ''' </summary>
        Public Function GetEntitiesRecursive(Of T As EntityBase)() As List(Of T)
            Dim typeList As New List(Of T)

            For Each element As EntityBase In Me
                If TypeOf element Is GroupingEntity Then
                    typeList.AddRange(CType(element, GroupingEntity).Collection.GetEntitiesRecursive(Of T))
                Else
                    Dim typedElement As T = TryCast(element, T)
                    If typedElement IsNot Nothing Then typeList.Add(typedElement)
                End If
            Next

            Return typeList
        End Function

#End Region

#Region " Entity Collection Methods "

        ''' <summary>Rebuilds the cache and recalculates geometry for every entity in the collection</summary>
        Public Sub RebuildGeometryCache()
            'Calculate every entry
            Dim options As New ParallelOptions
            ' Runs each top-level entity's rebuild on up to ProcessorCount threads;
            ' Parallel.ForEach returns only after every entity has finished.
            options.MaxDegreeOfParallelism = Environment.ProcessorCount
            Parallel.ForEach(Of EntityBase)(Me, options, Sub(e As EntityBase)
                                                             e.RebuildGeometryCache()
                                                         End Sub)
        End Sub

        ''' <summary>Calculates the bounding box of the collection</summary>
        Public Function CalcBoundingBoxes(ByVal ignoreSurfaces As Boolean) As Tuple(Of BoundingBox3d, BoundingBox3d)
            ' Guards the two shared result boxes, which the parallel body reads and combines from
            ' several threads.
            Dim resultLock As Object
            Dim geometricBoundingBox As BoundingBox3d = Nothing
            Dim visibilityBoundingBox As BoundingBox3d = Nothing

            ' First pass, run sequentially: collect the visible model slices, and the union of
            ' layer keys from every Specified slice, before the parallel pass needs them.
            Dim allLayerKeys As New Dictionary(Of Integer, Boolean)
            Dim allModelSlices As New List(Of ModelSlice)
            For Each currentEntity As EntityBase In Me
                'if we hit a model slice save it
                Dim currentModelSlice As ModelSlice = TryCast(currentEntity, ModelSlice)
                If currentModelSlice IsNot Nothing AndAlso currentModelSlice.Visible Then
                    allModelSlices.Add(currentModelSlice)
                    If currentModelSlice.SliceInstruction = ModelSlice.SliceInstructionType.Specified AndAlso currentModelSlice.LayerKeys IsNot Nothing Then
                        For Each layerKey As Integer In currentModelSlice.LayerKeys
                            If allLayerKeys.ContainsKey(layerKey) = False Then allLayerKeys.Add(layerKey, True)
                        Next
                    End If
                End If

            Next

            'Calculate every entry
            resultLock = New Object
            Parallel.ForEach(Of EntityBase)(Me, New ParallelOptions() With {.MaxDegreeOfParallelism = Environment.ProcessorCount},
                Sub(ByVal entity As EntityBase)
                    If entity IsNot Nothing Then
                        If TypeOf entity Is GroupingEntity Then
                            Dim groupEnt As GroupingEntity = CType(entity, GroupingEntity)
                            ' A group's own boxes are recalculated and stored on its child
                            ' collection first; that call always passes ignoreSurfaces as False,
                            ' whatever this call received.
                            groupEnt.Collection.RecalculateBoundingBox()
                            If groupEnt.Collection.GeometricBoundingBox IsNot Nothing Then
                                SyncLock resultLock
                                    If geometricBoundingBox Is Nothing Then
                                        ' The first contributing box is copied before it is used,
                                        ' so the later Combine calls grow the copy and never the
                                        ' child's or entity's own box.
                                        geometricBoundingBox = New BoundingBox3d(groupEnt.Collection.GeometricBoundingBox)
                                    Else
                                        geometricBoundingBox.Combine(groupEnt.Collection.GeometricBoundingBox)
                                    End If
                                End SyncLock
                            End If
                            If groupEnt.Collection.VisibilityBoundingBox IsNot Nothing Then
                                SyncLock resultLock
                                    If visibilityBoundingBox Is Nothing Then
                                        visibilityBoundingBox = New BoundingBox3d(groupEnt.Collection.VisibilityBoundingBox)
                                    Else
                                        visibilityBoundingBox.Combine(groupEnt.Collection.VisibilityBoundingBox)
                                    End If
                                End SyncLock
                            End If
                        ElseIf TypeOf entity Is ModelSlice = False AndAlso entity.BoundingBox IsNot Nothing Then
                            Dim showEntity As Boolean = entity.Visible

                            'if the entity belongs to another software, dont show it
                            If TypeOf entity Is ArtEntityBase Then
                                'artentity, check software id
                                Dim aent As ArtEntityBase = CType(entity, ArtEntityBase)
                                If aent.CanvasCache IsNot Nothing Then
                                    'ascent uses SoftwareID of 0, explore uses EXPLORE id
                                    If GlobalSettings.IsFrontEnd Then
                                        ' Front end: an art entity counts as visible only when its
                                        ' canvas cache carries this program's software id;
                                        ' otherwise only the two ACUMESH ids qualify. The cache's
                                        ' own Visible flag must also hold.
                                        showEntity = showEntity AndAlso aent.CanvasCache.SoftwareID = GlobalSettings.SoftwareID
                                    Else
                                        showEntity = showEntity AndAlso (aent.CanvasCache.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH OrElse aent.CanvasCache.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND)
                                    End If
                                    showEntity = showEntity AndAlso aent.CanvasCache.Visible
                                End If
                            End If

                            'entity name bounding box should not be combined into the bounding box used to zoom in
                            Dim combineEntityLabel As Boolean = TypeOf entity Is ArtEntityBase = False AndAlso TypeOf entity Is SitePhoto = False
                            'added option to ignore all surfaces in the bounding box combination.
                            If ignoreSurfaces AndAlso TypeOf entity Is GeometryNode Then
                                Dim gn As GeometryNode = CType(entity, GeometryNode)
                                If gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID OrElse gn.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH Then
                                    combineEntityLabel = False
                                End If
                            End If

                            If combineEntityLabel AndAlso entity.BoundingBox IsNot Nothing Then
                                SyncLock resultLock
                                    If geometricBoundingBox Is Nothing Then
                                        geometricBoundingBox = New BoundingBox3d(entity.BoundingBox)
                                    Else
                                        geometricBoundingBox.Combine(entity.BoundingBox)
                                    End If
                                End SyncLock
                            End If

                            ' Visible model slices can show a hidden entity again. An Everything slice
                            ' shows it; a Specified slice shows it only if its key is among the
                            ' layer keys. Any slice that shows it counts, whatever the slices' order.
                            If showEntity = False Then
                                For Each ms As ModelSlice In allModelSlices
                                    If ms.SliceInstruction = ModelSlice.SliceInstructionType.Everything Then
                                        showEntity = True
                                    ElseIf ms.SliceInstruction = ModelSlice.SliceInstructionType.Specified Then
                                        ' Example: an entity hidden with key 12, and one Specified
                                        ' slice listing 12, becomes visible; with key 13 and no
                                        ' Everything slice it stays hidden.
                                        showEntity = showEntity OrElse allLayerKeys.ContainsKey(entity.Key)
                                    End If
                                Next
                            End If

                            If showEntity Then
                                'true if in a visible layer
                                Dim checkBoundingBox As BoundingBox3d = entity.BoundingBox
                                ' A zone node contributes its value-blanked box instead of its
                                ' full BoundingBox, and is skipped if that returns Nothing.
                                If TypeOf entity Is ZoneNode Then checkBoundingBox = CType(entity, ZoneNode).GetValueBlankedBoundingBox()
                                If checkBoundingBox IsNot Nothing Then
                                    SyncLock resultLock
                                        If visibilityBoundingBox Is Nothing Then
                                            visibilityBoundingBox = New BoundingBox3d(checkBoundingBox)
                                        Else
                                            visibilityBoundingBox.Combine(checkBoundingBox)
                                        End If
                                    End SyncLock
                                End If
                            End If
                        End If
                    End If
                End Sub)

            ' Either box is Nothing when no entity contributed to it, including for an empty
            ' collection.
            Return New Tuple(Of BoundingBox3d, BoundingBox3d)(geometricBoundingBox, visibilityBoundingBox)
        End Function

        Public Sub RecalculateBoundingBox()
            ' Surfaces are always included in the cached boxes; callers wanting them ignored must
            ' call CalcBoundingBoxes directly.
            Dim boundingBoxTuple As Tuple(Of BoundingBox3d, BoundingBox3d) = CalcBoundingBoxes(False)
            _geometricBoundingBox = boundingBoxTuple.Item1
            _visibilityBoundingBox = boundingBoxTuple.Item2
        End Sub

        Public Sub UpdateContourRanges(ByVal reverseColorMap As Boolean, ByVal colorScheme As GeneralDEF.COLOR_SCHEME)
            For Each entity As EntityBase In Me
                ' Passes the color map settings to each top-level entity; entities handle their
                ' own children.
                entity.UpdateContourRanges(reverseColorMap, colorScheme)
            Next
        End Sub

        Public Sub InvalidateCache()
            For Each entity As EntityBase In Me
                entity.InvalidateCache()
            Next
        End Sub

        ''' <summary>
        ''' Both lists must be sorted before the call, since BinarySearch relies on it; keys and
        ''' names are merged in so each list stays sorted and free of repeats. Every entity is
        ''' added, grouping entities included, before their children.
        ''' </summary>
        Public Sub FindEntities(ByVal keys As List(Of Integer), Optional ByVal names As List(Of String) = Nothing)
            For Each entity As EntityBase In Me
                If entity IsNot Nothing Then
                    'add the current entities key / name
                    If keys IsNot Nothing Then
                        Dim index As Integer = keys.BinarySearch(entity.Key)
                        If index < 0 Then
                            ' A negative BinarySearch result is the bitwise complement of the
                            ' insertion point, and Xor -1 inverts it. Example: keys {3, 7} and key
                            ' 5 give -2, then 1, so 5 is inserted between 3 and 7.
                            index = index Xor -1
                            keys.Insert(index, entity.Key)
                        End If
                    End If
                    If names IsNot Nothing Then
                        Dim index As Integer = names.BinarySearch(entity.Name)
                        If index < 0 Then
                            index = index Xor -1
                            names.Insert(index, entity.Name)
                        End If
                    End If

                    'recurse if grouping entity
                    If TypeOf entity Is GroupingEntity AndAlso CType(entity, GroupingEntity).Collection IsNot Nothing Then
                        CType(entity, GroupingEntity).Collection.FindEntities(keys, names)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Same sorted merge as FindEntities, but grouping entities are only recursed into and
        ''' never added themselves.
        ''' </summary>
        Public Sub FindNonGroupingEntities(ByVal keys As List(Of Integer), Optional ByVal names As List(Of String) = Nothing)
            For Each entity As EntityBase In Me
                If entity IsNot Nothing Then
                    If TypeOf entity Is GroupingEntity Then
                        CType(entity, GroupingEntity).Collection.FindNonGroupingEntities(keys, names)
                    Else
                        'add the current entities key / name
                        If keys IsNot Nothing Then
                            Dim index As Integer = keys.BinarySearch(entity.Key)
                            If index < 0 Then
                                index = index Xor -1
                                keys.Insert(index, entity.Key)
                            End If
                        End If
                        If names IsNot Nothing Then
                            Dim index As Integer = names.BinarySearch(entity.Name)
                            If index < 0 Then
                                index = index Xor -1
                                names.Insert(index, entity.Name)
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Like FindNonGroupingEntities, but only geometry nodes are added; other leaf types are
        ''' passed over.
        ''' </summary>
        Public Sub FindGeometryNodes(ByVal keys As List(Of Integer), Optional ByVal names As List(Of String) = Nothing)
            For Each entity As EntityBase In Me
                If entity IsNot Nothing Then
                    'recurse if grouping entity
                    If TypeOf entity Is GroupingEntity Then
                        CType(entity, GroupingEntity).Collection.FindGeometryNodes(keys, names)
                    ElseIf TypeOf (entity) Is GeometryNode Then
                        'add the current entities key / name
                        If keys IsNot Nothing Then
                            Dim index As Integer = keys.BinarySearch(entity.Key)
                            If index < 0 Then
                                index = index Xor -1
                                keys.Insert(index, entity.Key)
                            End If
                        End If
                        If names IsNot Nothing Then
                            Dim index As Integer = names.BinarySearch(entity.Name)
                            If index < 0 Then
                                index = index Xor -1
                                names.Insert(index, entity.Name)
                            End If
                        End If
                    End If
                End If
            Next

        End Sub

        Public Sub Validate()
            'check for duplicate names
            For index As Integer = Count - 1 To 1 Step -1 'iterate through list in reverse
                If Me(index) IsNot Nothing AndAlso Me(index - 1) IsNot Nothing AndAlso Me(index).Name = Me(index - 1).Name Then RemoveAt(index)
            Next
            'validate the child collections
            For Each entity As EntityBase In Me
                ' After the duplicates are pruned, each remaining entity validates itself and its
                ' own children.
                If entity IsNot Nothing Then entity.Validate()
            Next
        End Sub


        Public Sub ClearSelection(ByVal selectionMode As GeneralDEF.SelectionMode)
            For index As Integer = 0 To Count - 1
                If Me(index) IsNot Nothing Then Me(index).ClearSelection(selectionMode)
            Next
        End Sub

        Public Sub AmmendRayTraceCache(Optional ByVal cpc As Miscelllaneous.CalculationProgressCallback = Nothing)
            Dim count As Integer = 0
            Parallel.ForEach(Of EntityBase) _
                (Me, New ParallelOptions With {.MaxDegreeOfParallelism = Environment.ProcessorCount},
                 Sub(ByVal e As EntityBase)
                     If e IsNot Nothing Then e.AmendRayTraceCache()
                     ' Progress uses the atomic counter so parallel threads never report the same
                     ' step. Example: with 8 entities the third completion reports 100 * 3 \ 8 =
                     ' 37.
                     If cpc IsNot Nothing Then cpc.SetProgress(100 * System.Threading.Interlocked.Increment(count) \ Me.Count)
                 End Sub)
        End Sub

        Public Function FindIndexByKey(ByVal key As Integer) As Integer
            For index As Integer = 0 To Count - 1
                ' Linear scan of this level only; returns the first match, or -1 when none is
                ' found.
                If Me(index).Key = key Then Return index
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Checks this level and every nested group's collection, returning at the first exact name
        ''' match.
        ''' </summary>
        Public Function IsNameInUse(ByVal name As String) As Boolean
            For Each entity As EntityBase In Me
                'check if name is in use, 
                If entity.Name = name Then Return True

                'if the entity is a grouping entity also check its collection
                If TypeOf entity Is GroupingEntity Then
                    Dim groupEntity As GroupingEntity = CType(entity, GroupingEntity)
                    If groupEntity.Collection IsNot Nothing AndAlso groupEntity.Collection.IsNameInUse(name) Then Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Lists names depth-first, each entity before its children, with repeats kept.
        ''' </summary>
        Public Function AllNamesInUse() As List(Of String)
            Dim nameList As New List(Of String)
            For Each entity As EntityBase In Me
                nameList.Add(entity.Name)

                'if the entity is a grouping entity also check its collection
                If TypeOf entity Is GroupingEntity Then
                    Dim groupEntity As GroupingEntity = CType(entity, GroupingEntity)
                    If groupEntity.Collection IsNot Nothing Then nameList.AddRange(groupEntity.Collection.AllNamesInUse())
                End If
            Next
            Return nameList
        End Function

        ''' <summary>
        ''' Scans the extra names first for the exact name or for the name plus tag plus an integer,
        ''' then continues through the tree with the same found flag and highest index. Example:
        ''' "Line" with tag "_" and existing "Line" and "Line_2" gives "Line_3".
        ''' </summary>
        Public Function GetUniqueName(ByVal requestedName As String, ByVal tag As String, Optional ByVal additionalNamesToTest As List(Of String) = Nothing) As String
            Dim found As Boolean = False
            ' MinValue means no matching name has been seen yet; an exact match raises it to at
            ' least 0.
            Dim index As Integer = Integer.MinValue
            'check the additional names first
            If additionalNamesToTest IsNot Nothing Then
                For Each name As String In additionalNamesToTest
                    Dim testIndex As Integer = 0
                    Dim testPrefix As String = requestedName & tag
                    If name = requestedName Then
                        index = Math.Max(index, 0)
                        found = True
                    ElseIf name.StartsWith(testPrefix) AndAlso Integer.TryParse(name.Substring(testPrefix.Length), testIndex) Then
                        index = Math.Max(index, testIndex)
                    End If
                Next
            End If

            Return GetUniqueName(requestedName, tag, found, index)
        End Function

        ''' <summary>
        ''' found and highestIndexSoFar are ByRef so every recursion level adds to the same totals;
        ''' only the outermost call's return value is used.
        ''' </summary>
        Private Function GetUniqueName(ByVal requestedName As String, ByVal tag As String, ByRef found As Boolean, ByRef highestIndexSoFar As Integer) As String
            For Each entity As EntityBase In Me
                Dim testIndex As Integer = 0
                Dim testPrefix As String = requestedName & tag
                If entity.Name = requestedName Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                    found = True
                ElseIf entity.Name.StartsWith(testPrefix) AndAlso Integer.TryParse(entity.Name.Substring(testPrefix.Length), testIndex) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, testIndex)
                End If

                'if the entity is a grouping entity also check its collection
                If TypeOf entity Is GroupingEntity Then
                    Dim groupEntity As GroupingEntity = CType(entity, GroupingEntity)
                    If groupEntity.Collection IsNot Nothing Then groupEntity.Collection.GetUniqueName(requestedName, tag, found, highestIndexSoFar)
                End If
            Next

            'if we failed to find a name, return the unmodified requestedName
            If highestIndexSoFar = Integer.MinValue OrElse found = False Then Return requestedName

            Return String.Format("{0}{1}{2}", requestedName, tag, (highestIndexSoFar + 1).ToString)
        End Function

        Public Function GetPrefixCache(ByVal prefixLengths As List(Of Integer), Optional ByVal additionalNamesToTest As List(Of String) = Nothing) As PrefixCache
            Return New PrefixCache(Me, prefixLengths, additionalNamesToTest)
        End Function

        ''' <summary>
        ''' Repeatedly appends "1" until no name in the extra list or the tree starts with the
        ''' prefix. Example: "P" with names "P1x" and "Q" goes to "P1", still a prefix of "P1x",
        ''' then "P11", which is returned.
        ''' </summary>
        Public Function GetUniquePrefix(ByVal requestedPrefix As String, Optional ByVal additionalNamesToTest As List(Of String) = Nothing) As String
            If additionalNamesToTest IsNot Nothing Then
                For Each name As String In additionalNamesToTest
                    If name.StartsWith(requestedPrefix) Then
                        Return GetUniquePrefix(requestedPrefix & "1", additionalNamesToTest)
                    End If
                Next
            End If

            For Each currentEntity As EntityBase In Me
                'check if we start with the prefix
                If currentEntity.Name.StartsWith(requestedPrefix) Then
                    Return GetUniquePrefix(requestedPrefix & "1", additionalNamesToTest)
                ElseIf TypeOf currentEntity Is GroupingEntity AndAlso CType(currentEntity, GroupingEntity).Collection IsNot Nothing Then
                    Dim returnedString As String = CType(currentEntity, GroupingEntity).Collection.GetUniquePrefix(requestedPrefix, additionalNamesToTest)
                    ' A changed result from a child collection means that prefix collided there,
                    ' so the search restarts from the top level with the longer prefix.
                    If returnedString <> requestedPrefix Then
                        Return GetUniquePrefix(returnedString, additionalNamesToTest)
                    End If
                End If
            Next

            Return requestedPrefix
        End Function

        ''' <summary>
        ''' Builds a trie once from every name in the tree, plus any extra prefixes, so repeated
        ''' prefix checks avoid walking the entity tree each time.
        ''' </summary>
        Public Class PrefixCache

            Public Sub New(ByVal collection As EntityCollection, ByVal prefixLengths As List(Of Integer), Optional ByVal additionalPrefixesToTest As List(Of String) = Nothing)
                GetPrefixCacheRecursive(collection)

                If additionalPrefixesToTest IsNot Nothing Then
                    For Each prefix As String In additionalPrefixesToTest
                        AddPrefix(prefix)
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Tries the prefix, then the prefix followed by 1, 2, and so on, returning the first
            ''' string that is not the start of any cached name. Example: with "Pipe" and "Pipe1A"
            ''' cached, "Pipe" and "Pipe1" are taken, so "Pipe2" is returned. After 9999 tries the
            ''' last candidate is returned even if it is still taken.
            ''' </summary>
            Public Function GetUniquePrefix(ByVal requestedPrefix As String) As String
                Dim i = 0
                Dim result As String = requestedPrefix
                While _cache.Find(result) AndAlso i < 9999
                    i += 1
                    result = requestedPrefix + i.ToString()
                End While

                Return result
            End Function

            Public Sub AddPrefix(ByVal prefixToAdd As String)
                _cache.Insert(prefixToAdd)
            End Sub

            ''' <summary>
            ''' Adds every entity's name, depth-first through grouping entities, to the shared trie.
            ''' </summary>
            Private Sub GetPrefixCacheRecursive(ByVal collection As EntityCollection)
                For Each currentEntity As EntityBase In collection
                    AddPrefix(currentEntity.Name)

                    If TypeOf currentEntity Is GroupingEntity AndAlso CType(currentEntity, GroupingEntity).Collection IsNot Nothing Then
                        GetPrefixCacheRecursive(CType(currentEntity, GroupingEntity).Collection)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Nodes carry no end-of-word mark, so the trie records only which strings are prefixes
            ''' of inserted keys.
            ''' </summary>
            Private Class TrieNode
                Public Sub New()

                End Sub

                ''' <summary>
                ''' True when every character of the key can be followed from this node, meaning the
                ''' key equals or starts some inserted string; an empty key always returns True.
                ''' </summary>
                Public Function Find(ByVal key As String) As Boolean
                    Dim currentNode As TrieNode = Me

                    For Each c As Char In key
                        Dim childNode As TrieNode = Nothing
                        If currentNode._children.TryGetValue(c, childNode) Then
                            currentNode = childNode
                        Else
                            Return False
                        End If
                    Next

                    Return True
                End Function

                Public Sub Insert(ByVal key As String)
                    Dim currentNode As TrieNode = Me

                    Dim i As Integer = 0
                    ' Follows the longest path already present so shared prefixes reuse nodes.
                    While (i < key.Length)
                        Dim child As TrieNode = Nothing
                        If currentNode._children.TryGetValue(key(i), child) Then
                            currentNode = child
                        Else
                            Exit While
                        End If
                        i += 1
                    End While

                    ' Creates one new node for each remaining character of the key.
                    While i < key.Length
                        'Technically, we should increment i here, but we reference it next so we increment 
                        'at the end of the loop to save a line of code.
                        currentNode._children.Add(key(i), New TrieNode())
                        currentNode = currentNode._children(key(i))
                        i += 1
                    End While

                End Sub
                ''' <summary>
                ''' Children keyed by the next character; each node owns its own dictionary.
                ''' </summary>
                Private _children As Dictionary(Of Char, TrieNode) = New Dictionary(Of Char, TrieNode)
            End Class

            ''' <summary>
            ''' Root of the trie; it holds no character itself.
            ''' </summary>
            Private _cache As TrieNode = New TrieNode()
        End Class

        ''' <summary>Takes ownership of the entity and disposes it</summary>
        ''' <param name="ent">Entity to dispose</param>
        Public Shared Sub DisposeEntity(ByVal ent As FilledEntity, ByVal useLock As Boolean)
            If ent IsNot Nothing Then
                ' With useLock, disposal waits for a write lock, so it does not run while other
                ' code holds the entity's read or write lock.
                If useLock Then ent.RWLock.EnterWriteLock()
                Try
                    ent.Dispose()
                Finally
                    If useLock Then ent.RWLock.ExitWriteLock()
                End Try
            End If
        End Sub

        ''' <summary>Takes ownership of the entities and disposes them on a different thread</summary>
        ''' <param name="ents">Entities to dispose</param>
        Public Shared Sub DisposeEntities(ByVal ents As IEnumerable(Of FilledEntity), ByVal lockEntity As Boolean, Optional ByVal doInBackground As Boolean = True, Optional ByVal doInParallel As Boolean = True)
            ' Disposal runs in parallel or sequentially, on a background task or the calling
            ' thread, as the flags choose.
            If ents IsNot Nothing Then
                Dim disposeDel As New Action(
                    Sub()
                        If doInParallel Then
                            'disposing items in parallel will throw exceptions if entity happen to be the same on two threads
                            Parallel.ForEach(Of FilledEntity)(ents, Sub(ent As FilledEntity)
                                                                        DisposeEntity(ent, lockEntity)
                                                                    End Sub)
                        Else
                            For Each ent As FilledEntity In ents
                                DisposeEntity(ent, lockEntity)
                            Next
                        End If
                    End Sub)
                If doInBackground Then
                    ' The task is not awaited, so this returns before disposal finishes and its
                    ' exceptions never reach the caller; the entities must not be used afterwards.
                    Task.Run(disposeDel)
                Else
                    disposeDel.Invoke
                End If
            End If
        End Sub

        Public Sub DisposeEntitiesRecursive(ByVal lockEntity As Boolean, Optional ByVal doInBackground As Boolean = True, Optional ByVal doInParallel As Boolean = True)
            ' Only leaf entities of type FilledEntity are gathered, because GetEntitiesRecursive
            ' never adds grouping entities; the collection's own list is left unchanged.
            DisposeEntities(GetEntitiesRecursive(Of FilledEntity)(), lockEntity, doInBackground, doInParallel)
        End Sub

#End Region

    End Class

End Namespace
