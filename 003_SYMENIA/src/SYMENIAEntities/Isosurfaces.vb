' Defines a filled scene entity that builds coloured isosurface triangles for one contour variable
' of a target zone. The user's choices of zone, FEA state and variable index are kept as saved
' keys. The resolved ZoneNode and AcuMeshFEAState objects are XML-ignored and cleared whenever
' their key changes, so they must be assigned again before drawing. RecalculateIsosurfaces loads
' the local or global per-variable level list into ContourSettings, flattens the zone's elements
' into four-node cells of coordinates and values, and hands them to CytaDex.Contouring. Each
' returned triangle then becomes a ContourFill entry. The scalar setters mark the entity as
' needing saving only on a real change, while the list setters always mark it.
Namespace SYMENIAEntities


    <Serializable()>
    Public Class Isosurfaces
        Inherits FilledEntity
        Public Const TypeName As String = "Isosurfaces"
        Public Const TypeNamePlural As String = "Isosurfaces Collections"
        ''' <summary>
        ''' Count of leading entries of _specificLevels to draw. Zero, or a Nothing or empty list,
        ''' makes RecalculateIsosurfaces use the levels from ContourSettings instead; a non-zero
        ''' value must not exceed the list's count.
        ''' </summary>
        Private _levelsToDraw As Integer = 0
        Private _specificLevels As List(Of Double) = Nothing
        ''' <summary>
        ''' -1 means no zone has been chosen. The key is what gets saved, and the zone entity below
        ''' is resolved from it at run time.
        ''' </summary>
        Private _targetZoneKey As Integer = -1
        Private _targetZoneEntity As ZoneNode = Nothing
        Private _targetFEAStateKey As Integer = -1
        Private _targetFEAStateEntity As AcuMeshFEAState = Nothing
        ''' <summary>
        ''' Indexes both per-variable lists and the zone's data columns. A negative value leaves
        ''' RecalculateIsosurfaces with an empty fill.
        ''' </summary>
        Private _contourVariableIndex As Integer = -1
        ''' <summary>
        ''' One entry per variable. _useLocalContourSettings decides whether this list or the global
        ''' one supplies the levels.
        ''' </summary>
        Private _perVariableLocalContourData As List(Of ZoneNode.ContourVariableInformation)
        Private _perVariableGlobalContourData As List(Of ZoneNode.ContourVariableInformation)
        Private _useLocalContourSettings As Boolean = False
        Private _showVariableDescriptions As Boolean = False
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Validate runs after the base constructor, so a keyed entity starts with a
        ''' ContourSettings object. The parameterless constructor skips this, so ContourSettings
        ''' stays Nothing until Validate is called.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal name As String)
            MyBase.New(key, name)
            Me.Validate()
        End Sub
        ''' <summary>
        ''' Goes through MemberCopy, so the clone receives the keys but not the resolved zone and
        ''' FEA state entities.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim c As New Isosurfaces
            c.MemberCopy(Me)
            Return c
        End Function

        Property LevelsToDraw As Integer
            Get
                Return _levelsToDraw
            End Get
            Set(value As Integer)
                If _levelsToDraw <> value Then
                    _levelsToDraw = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Stores the caller's list itself and marks the entity even when the same list is assigned
        ''' again. Edits made inside the list afterwards do not mark it.
        ''' </summary>
        Property SpecificLevels As List(Of Double)
            Get
                Return _specificLevels
            End Get
            Set(value As List(Of Double))
                _specificLevels = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Property TargetZoneKey() As Integer
            Get
                Return _targetZoneKey
            End Get
            Set(ByVal value As Integer)
                If _targetZoneKey <> value Then
                    _targetZoneKey = value
                    _targetZoneEntity = Nothing   ' mark for recalculation
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        Property TargetFEAStateKey() As Integer
            Get
                Return _targetFEAStateKey
            End Get
            Set(ByVal value As Integer)
                If _targetFEAStateKey <> value Then
                    _targetFEAStateKey = value
                    _targetFEAStateEntity = Nothing   ' mark for recalculation
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        Property ContourVariableIndex() As Integer
            Get
                Return _contourVariableIndex
            End Get
            Set(ByVal value As Integer)
                If _contourVariableIndex <> value Then
                    _contourVariableIndex = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Switching the level source makes the current levels stale. The null check lets this run
        ''' before Validate has created ContourSettings.
        ''' </summary>
        Property UseLocalContourSettings() As Boolean
            Get
                Return _useLocalContourSettings
            End Get
            Set(ByVal value As Boolean)
                If _useLocalContourSettings <> value Then
                    _useLocalContourSettings = value
                    MarkAsNeedingSaving()
                    If Not ContourSettings Is Nothing Then
                        ContourSettings.NeedToRecalculate = True
                    End If
                End If
            End Set
        End Property
        Property ShowVariableDescriptions() As Boolean
            Get
                Return _showVariableDescriptions
            End Get
            Set(ByVal value As Boolean)
                If _showVariableDescriptions <> value Then
                    _showVariableDescriptions = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        Public Property PerVariableLocalContourData() As List(Of ZoneNode.ContourVariableInformation)
            Get
                Return _perVariableLocalContourData
            End Get
            Set(ByVal value As List(Of ZoneNode.ContourVariableInformation))
                _perVariableLocalContourData = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Public Property PerVariableGlobalContourData() As List(Of ZoneNode.ContourVariableInformation)
            Get
                Return _perVariableGlobalContourData
            End Get
            Set(ByVal value As List(Of ZoneNode.ContourVariableInformation))
                _perVariableGlobalContourData = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Gathers every variable's values list from whichever source the flag selects. The inner
        ''' lists are the same objects held by the contour data, not copies.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public ReadOnly Property ExtractVariableValueList As List(Of List(Of Double))
            Get
                If Me._useLocalContourSettings Then
                    Dim v As New List(Of List(Of Double))(_perVariableLocalContourData.Count)
                    For i As Integer = 0 To _perVariableLocalContourData.Count - 1
                        v.Add(_perVariableLocalContourData(i).values)
                    Next
                    Return v
                Else
                    Dim v As New List(Of List(Of Double))(_perVariableGlobalContourData.Count)
                    For i As Integer = 0 To _perVariableGlobalContourData.Count - 1
                        v.Add(_perVariableGlobalContourData(i).values)
                    Next
                    Return v
                End If
            End Get
        End Property
        ''' <summary>
        ''' Not serialized: it is set from outside and cleared by the TargetZoneKey setter. While it
        ''' is Nothing, RecalculateIsosurfaces draws nothing and GetBoundingBox returns Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property TargetZoneEntity() As ZoneNode
            Get
                Return _targetZoneEntity
            End Get
            Set(ByVal value As ZoneNode)
                _targetZoneEntity = value
            End Set
        End Property
        ''' <summary>
        ''' Optional. When it is Nothing, RecalculateIsosurfaces uses unit scaling and zero
        ''' explosion offsets.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Property TargetFEAStateEntity() As AcuMeshFEAState
            Get
                Return _targetFEAStateEntity
            End Get
            Set(ByVal value As AcuMeshFEAState)
                _targetFEAStateEntity = value
            End Set
        End Property
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        <System.Xml.Serialization.XmlIgnoreAttribute()>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property
        ''' <summary>
        ''' Borrows the target zone's own box, which takes no account of the deformation or
        ''' explosion offsets applied in RecalculateIsosurfaces.
        ''' </summary>
        Public Overloads Function GetBoundingBox() As SYMENIA.CalroTec.Geometry.BoundingBox3d
            If _targetZoneEntity Is Nothing Then Return Nothing

            Return _targetZoneEntity.BoundingBox
        End Function
        ''' <summary>
        ''' Refreshes the cached bounding box, flags the contour levels for recalculation and
        ''' empties the selection arrays.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            MyBase.internalBoundingBox = GetBoundingBox()
            ContourSettings.NeedToRecalculate = True  'mark for update
            ResizeSelectionArrays(0, 0, 0)
        End Sub
        ''' <summary>
        ''' Builds a map from a referenced key to the keys of the entities that refer to it. For
        ''' example, isosurface entities 5 and 8 on zone 3 produce 3 -&gt; {5, 8}.
        ''' </summary>
        Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
            If Not referencingMap.ContainsKey(_targetZoneKey) Then
                referencingMap.Add(_targetZoneKey, New List(Of Integer) From {Key})
            Else
                referencingMap(_targetZoneKey).Add(Key)
            End If
            MyBase.UpdateReferencingMap(referencingMap)
        End Sub
        ''' <summary>
        ''' ContourFill is replaced at the start of every call. On any missing input (no zone,
        ''' negative index, or the selected list Nothing) the result is an empty fill, not stale
        ''' triangles.
        ''' </summary>
        Public Sub RecalculateIsosurfaces()
            ContourFill = New SVCommon.Geometry.ContourFilld(True)
            If Not _targetZoneEntity Is Nothing AndAlso _contourVariableIndex >= 0 Then
                ' Taken together, the two clauses require only the list the flag selects to be
                ' non-Nothing. With local settings off, for example, a Nothing local list is
                ' accepted.
                If (Not _useLocalContourSettings OrElse Not _perVariableLocalContourData Is Nothing) AndAlso (_useLocalContourSettings OrElse Not _perVariableGlobalContourData Is Nothing) Then
                    If _useLocalContourSettings Then
                        ' Installs the chosen variable's values as a CUSTOM range. These later
                        ' feed GetContourLevelsAsList and the colour map.
                        ContourSettings.SetRangeAndContourLevels(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM, _perVariableLocalContourData(_contourVariableIndex).values)
                    Else
                        ContourSettings.SetRangeAndContourLevels(GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM, _perVariableGlobalContourData(_contourVariableIndex).values)
                    End If
                    Dim zone As SVCommon.Geometry.Zoned = _targetZoneEntity.Zone

                    ' Sets capacity for four nodes of three coordinates, and one value per node,
                    ' per element. A brick emits five cells (60 coordinates), so the lists grow
                    ' past this for brick zones.
                    Dim coords As New List(Of Double)(12 * zone.ElementCount)
                    Dim values As New List(Of Double)(4 * zone.ElementCount)
                    Dim xScaling As Single = 1
                    Dim yScaling As Single = 1
                    Dim zScaling As Single = 1
                    Dim xOrigin As Double = 0.0
                    Dim yOrigin As Double = 0.0
                    Dim zOrigin As Double = 0.0
                    ' Deformation scales and explosion offsets come from the FEA state. The
                    ' offsets are looked up by this zone's position in the state's collection.
                    If Not TargetFEAStateEntity Is Nothing Then
                        xScaling = TargetFEAStateEntity.DeformationScalingX
                        yScaling = TargetFEAStateEntity.DeformationScalingY
                        zScaling = TargetFEAStateEntity.DeformationScalingZ
                        xOrigin = TargetFEAStateEntity.CalculatedExplosionDistanceX(TargetFEAStateEntity.Collection.IndexOf(Me._targetZoneEntity))
                        yOrigin = TargetFEAStateEntity.CalculatedExplosionDistanceY(TargetFEAStateEntity.Collection.IndexOf(Me._targetZoneEntity))
                        zOrigin = TargetFEAStateEntity.CalculatedExplosionDistanceZ(TargetFEAStateEntity.Collection.IndexOf(Me._targetZoneEntity))
                    End If
                    ' Read as five groups of four entries, each entry an element-local node index.
                    ' Each brick is therefore emitted as five four-node cells, in the same layout
                    ' as other element types.
                    Dim cs() As Integer = {7, 6, 3, 4, 6, 3, 1, 2, 4, 3, 0, 1, 6, 5, 1, 4, 6, 4, 1, 3}
                    For j As Integer = 0 To zone.ElementCount - 1

                        ' Blanked elements add nothing, which keeps the coordinate and value lists
                        ' aligned cell by cell.
                        If Not zone.IsElementBlanked(j) Then
                            If zone.ElementType = SVCommon.Geometry.Zoned.ELEMENT_TYPE.BRICK Then

                                ' Global node numbers of this brick, gathered once so that all
                                ' five cells can index them through cs.
                                Dim nodes(zone.ElementNodeCount - 1) As Integer
                                For k As Integer = 0 To zone.ElementNodeCount - 1
                                    nodes(k) = zone.Node(j, k)
                                Next

                                For k As Integer = 0 To 4
                                    For i As Integer = 0 To 3
                                        Dim node As Integer = nodes(cs(k * 4 + i))
                                        ' Deformed positions are used only when the zone has them
                                        ' and the zone node is not set to standard data. The
                                        ' explosion offset is added either way.
                                        If Not Me._targetZoneEntity.UseStandardData AndAlso zone.HasDeformedCoordinates Then
                                            coords.Add(ScaledDeformedCoordinate(zone.CoordinateX(node), zone.DeformedCoordinateX(node), xScaling) + xOrigin)
                                            coords.Add(ScaledDeformedCoordinate(zone.CoordinateY(node), zone.DeformedCoordinateY(node), yScaling) + yOrigin)
                                            coords.Add(ScaledDeformedCoordinate(zone.CoordinateZ(node), zone.DeformedCoordinateZ(node), zScaling) + zOrigin)
                                        Else
                                            coords.Add(zone.CoordinateX(node) + xOrigin)
                                            coords.Add(zone.CoordinateY(node) + yOrigin)
                                            coords.Add(zone.CoordinateZ(node) + zOrigin)
                                        End If
                                        ' One datum per node, pushed in the same order as its
                                        ' three coordinates. So values(n) belongs with coords(3n)
                                        ' to coords(3n+2).
                                        values.Add(zone.Datum(node, Me._contourVariableIndex))
                                    Next
                                Next

                            Else
                                ' Other element types contribute only their first four nodes, as a
                                ' single cell.
                                For i As Integer = 0 To 3
                                    Dim node As Integer = zone.Node(j, i)
                                    If Not Me._targetZoneEntity.UseStandardData AndAlso zone.HasDeformedCoordinates Then
                                        coords.Add(ScaledDeformedCoordinate(zone.CoordinateX(node), zone.DeformedCoordinateX(node), xScaling) + xOrigin)
                                        coords.Add(ScaledDeformedCoordinate(zone.CoordinateY(node), zone.DeformedCoordinateY(node), yScaling) + yOrigin)
                                        coords.Add(ScaledDeformedCoordinate(zone.CoordinateZ(node), zone.DeformedCoordinateZ(node), zScaling) + zOrigin)
                                    Else
                                        coords.Add(zone.CoordinateX(node) + xOrigin)
                                        coords.Add(zone.CoordinateY(node) + yOrigin)
                                        coords.Add(zone.CoordinateZ(node) + zOrigin)
                                    End If
                                    values.Add(zone.Datum(node, Me._contourVariableIndex))
                                Next
                            End If

                        End If

                    Next
                    Dim levels As List(Of List(Of Double))
                    ' Specific levels are used only when the list has entries and _levelsToDraw is
                    ' non-zero, and then only the first _levelsToDraw of them. For example, levels
                    ' {1, 2, 5, 9} with 2 to draw give contours at 1 and 2; otherwise the
                    ' ContourSettings range levels are used.
                    If Me._specificLevels Is Nothing OrElse Me._specificLevels.Count = 0 OrElse Me._levelsToDraw = 0 Then
                        levels = CytaDex.Contouring.CalculateIsosurfaces(coords, values, ContourSettings.GetContourLevelsAsList(ContourSettings.Range))
                    Else
                        levels = CytaDex.Contouring.CalculateCustomIsosurfaces(coords, values, Me._specificLevels.GetRange(0, Me._levelsToDraw))
                    End If
                    For j As Integer = 0 To levels.Count - 1
                        ' Each returned list holds one level's triangles at nine doubles apiece
                        ' (three xyz vertices), hence the step of 9.
                        For k As Integer = 0 To levels(j).Count - 1 Step 9
                            Dim x0 As Double = levels(j)(k)
                            Dim y0 As Double = levels(j)(k + 1)
                            Dim z0 As Double = levels(j)(k + 2)
                            Dim x1 As Double = levels(j)(k + 3)
                            Dim y1 As Double = levels(j)(k + 4)
                            Dim z1 As Double = levels(j)(k + 5)
                            Dim x2 As Double = levels(j)(k + 6)
                            Dim y2 As Double = levels(j)(k + 7)
                            Dim z2 As Double = levels(j)(k + 8)
                            ' The colour follows the level source. ContourSettings levels are
                            ' coloured by their position j in the colour map, and specific levels
                            ' by the level's own value.
                            If Me._specificLevels Is Nothing OrElse Me._specificLevels.Count = 0 OrElse Me._levelsToDraw = 0 Then
                                ContourFill.Add(New SVCommon.Geometry.ContourFillTriangled(0, ContourSettings.GetColorMap().TheColorFromIndex(j), x0, y0, z0, x1, y1, z1, x2, y2, z2))
                            Else
                                ContourFill.Add(New SVCommon.Geometry.ContourFillTriangled(0, ContourSettings.GetColorMap().ContourColor(CSng(Me._specificLevels(j))), x0, y0, z0, x1, y1, z1, x2, y2, z2))
                            End If
                        Next
                    Next
                    ' Drops the local reference; the zone itself stays owned by the target
                    ' ZoneNode.
                    zone = Nothing
                End If
            End If
        End Sub
        ''' <summary>
        ''' Interpolates between the original and deformed positions. Scaling 1 returns the deformed
        ''' value directly; original 2, deformed 4 and scaling 0.5 give 2 + 2 * 0.5 = 3; scaling 0
        ''' gives the original.
        ''' </summary>
        Private Overloads ReadOnly Property ScaledDeformedCoordinate(originalValue As Double, deformedValue As Double, scaling As Single) As Double
            Get
                If scaling = 1.0F Then
                    Return deformedValue
                Else
                    Return originalValue + (deformedValue - originalValue) * scaling
                End If
            End Get
        End Property
        ''' <summary>
        ''' Copies only the saved settings. The resolved zone and FEA state entities on this object
        ''' are left as they were.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            If ReferenceEquals(Me, entity) Then Return  'No self-assignment
            MyBase.MemberCopy(entity)
            Dim targetEntity As Isosurfaces = CType(entity, Isosurfaces)
            _targetZoneKey = targetEntity._targetZoneKey
            _contourVariableIndex = targetEntity._contourVariableIndex
            _levelsToDraw = targetEntity._levelsToDraw
            If targetEntity._specificLevels Is Nothing Then
                _specificLevels = Nothing
            Else
                ' A new list, so later edits to either entity's specific levels stay separate.
                _specificLevels = New List(Of Double)(targetEntity._specificLevels)
            End If
            _useLocalContourSettings = targetEntity._useLocalContourSettings
            _targetFEAStateKey = targetEntity._targetFEAStateKey
            _showVariableDescriptions = targetEntity._showVariableDescriptions
            ' Deep copies: the items are refilled in place (Populate, MemberCopy), so sharing them
            ' would let an edit of one entity's levels reach the other.
            _perVariableLocalContourData = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepClone(targetEntity._perVariableLocalContourData)
            _perVariableGlobalContourData = SYMENIA.CalroTec.Extensions.CloneExtensions.DeepClone(targetEntity._perVariableGlobalContourData)
        End Sub

        ''' <summary>
        ''' Guarantees a ContourSettings object, which RebuildGeometryCache and
        ''' RecalculateIsosurfaces rely on.
        ''' </summary>
        Public Overrides Sub Validate()
            MyBase.Validate()

            If ContourSettings Is Nothing Then
                ContourSettings = New GeometryNodeContourSettings
            End If
        End Sub

    End Class
End Namespace
