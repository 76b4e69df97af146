' Holds a model's meshing parameters and its mesh display options, and derives default sizes from
' the model's bounding extents. The constructors pick a branch by system type and call the
' calculate* functions to fill Mesh_Spacing, Volume_Constraint and per-boundary spacing lists,
' then round the spacing to three decimals. Clone and SettingsChanged work as a pair: a caller
' keeps a clone and later asks whether the editable settings differ from it. The two spacing
' dictionaries are hidden from XML serialization and travel instead through the array proxy
' properties XMLCustomVisibility2 and XMLCustomVisibility, which rebuild them on read.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAEntities
Imports System.Xml.Serialization
Imports System.Linq
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry

Namespace ObsaLor

    <Serializable()>
    Public Class MESH_SETTINGS
        ''' <summary>
        ''' Instance field initializers run in declaration order, so these DEFAULT_* fields must
        ''' stay above the fields that read them (Angle_Constraint, Tolerance_Coplanar and
        ''' coordTorelance).
        ''' </summary>
        Public DEFAULT_ANGLE_CONSTRAINT As Single = 30.0F
        Public DEFAULT_TOLERANCE_COPLANAR As Single = 0.00000001
        Public DEFAULT_3D_MERGE_DISTANCE As Single = 0.001F

        ''' <summary>
        ''' One serializable key and list pair standing in for an entry of
        ''' BoundaryObjectMeshSpacingDict, since XmlSerializer cannot write a Dictionary.
        ''' </summary>
        <Serializable>
        Public Class BoundaryObjectMeshSpacingEntry
            Public boundaryKey As Integer
            Public spacings As New List(Of Double)
        End Class

        ''' <summary>
        ''' Same shape for SidewallLayerMeshSpacing, keyed by the point key instead of the boundary
        ''' key.
        ''' </summary>
        <Serializable>
        Public Class SidewallMeshSpacingEntry
            Public pointKey As Integer
            Public spacings As New List(Of Double)
        End Class

        <XmlElement("BoundaryObjectMeshSpacingDictProxy")>
        Public Property XMLCustomVisibility2 As BoundaryObjectMeshSpacingEntry()
            Get
                ' An empty or missing dictionary yields Nothing, so no element is written. On
                ' reading, the setter is then not called and the field keeps the empty dictionary
                ' from its initializer.
                If (BoundaryObjectMeshSpacingDict Is Nothing OrElse BoundaryObjectMeshSpacingDict.Count = 0) Then
                    Return Nothing
                End If
                Dim arr As BoundaryObjectMeshSpacingEntry() = New BoundaryObjectMeshSpacingEntry(BoundaryObjectMeshSpacingDict.Count - 1) {}
                Dim i As Integer = 0

                For Each kvp In BoundaryObjectMeshSpacingDict
                    ' Each entry points to the dictionary's own list, not a copy.
                    arr(i) = New BoundaryObjectMeshSpacingEntry With {
                        .boundaryKey = CInt(kvp.Key),
                        .spacings = kvp.Value
                    }
                    i += 1
                Next

                Return arr
            End Get

            Set(ByVal value As BoundaryObjectMeshSpacingEntry())
                If (value IsNot Nothing) Then
                    ' A fresh dictionary replaces the old one rather than merging into it, and Add
                    ' throws ArgumentException if two entries carry the same key.
                    Me.BoundaryObjectMeshSpacingDict = New Dictionary(Of Integer, List(Of Double))

                    For Each item In value
                        BoundaryObjectMeshSpacingDict.Add(item.boundaryKey, item.spacings)
                    Next

                End If
            End Set
        End Property

        Public Angle_Constraint As Double = DEFAULT_ANGLE_CONSTRAINT
        ''' <summary>
        ''' The -1 values stay unless a constructor branch computes them; for example,
        ''' Volume_Constraint is set only in the three-dimensional branch.
        ''' </summary>
        Public Area_Constraint As Double = -1
        Public Mesh_Spacing As Single = -1
        Public Max_Nodes As Long = -1
        Public CIRCLE_NODES As Integer = 36
        Public MeshSpacing As Integer = -1
        Public Volume_Constraint As Double = -1
        Public Tolerance_Coplanar As Single = DEFAULT_TOLERANCE_COPLANAR
        <XmlIgnore()>
        Public BoundaryObjectMeshSpacingDict As Dictionary(Of Integer, List(Of Double)) = New Dictionary(Of Integer, List(Of Double))
        <XmlIgnore()>
        Public SidewallLayerMeshSpacing As Dictionary(Of Integer, List(Of Double)) = New Dictionary(Of Integer, List(Of Double))  'PLX_uid(user defined point in 3d sw) to double list in case there are more than 2 sw layers to be privided to user.
        Public meshLayout As Byte = 0
        Public blnBasedonNodes As Boolean
        Public ShowMesh As Boolean = True
        Public ShowNode_All As Boolean = False
        Public ShowNode_Boundary As Boolean = False


        Public SelectedNodeID1 As Integer = -1
        Public SelectedNodeID2 As Integer = -1
        Public SelectedNodeID3 As Integer = -1

        Public ShowElement As Boolean = False
        Public ShowInteriorMesh As Boolean = False
        Public ShowOnlyPoorShapeQualityElements As Boolean = False
        Public totalNodesToShow As Integer = 5000
        Public coordTorelance As Single = DEFAULT_3D_MERGE_DISTANCE
        Public MergeDistance As Double = 0.000000001
        ''' <summary>
        ''' Evaluated once at construction from the default coordTorelance of 0.001, giving 0.005.
        ''' The constructors that later reassign coordTorelance do not recompute this value or
        ''' volumeTorelance.
        ''' </summary>
        Public areaTorelance As Single = 5 * coordTorelance     '5 mm^2
        Public volumeTorelance As Single = 5 * coordTorelance     '5 mm^3
        Public meshRefineArea As New List(Of SVSFEModels.GeneralDEF.BOUNDING_BOX)
        Public Property IsFlexPDEMesh As Boolean
        Public Property FlexPDETransFile As String

        Public Enum Element_type
            TRIANGLE
            QUADRILATERAL
        End Enum

        ''' <summary>
        ''' This also runs first for the other constructors through MyClass.New, for the
        ''' deserializer, and for Clone's With initializer, so these are the baseline values that
        ''' they override.
        ''' </summary>
        Public Sub New()
            isUserDefinedMesh = False
            isAutomaticRemesh = True
            isRemeshOnOpen = True
            isTetrahedralMeshOutput = False
            isBoundaryMeshOutput = False
            apply_Snapping_Between_Surfaces_And_Regions = False
            isImproveElementQuality = False
            isElementQualityWarningOn = True
            elementPoorShapeQualityLimit = 0.01
            ElementType = Element_type.TRIANGLE
        End Sub
        ''' <summary>
        ''' Rectangle setup. The area constraint is one five-hundredth of the box area and the
        ''' spacing is its square root; for example, a 100 by 50 box gives an area of 10 and a
        ''' spacing of 3.162.
        ''' </summary>
        Public Sub New(ByVal minX As Single, ByVal maxX As Single, ByVal minY As Single, ByVal maxY As Single)
            MyClass.New()
            Dim area As Double = calculate2DAreaConstraint(minX, maxX, minY, maxY)
            Mesh_Spacing = calculate2DMesh_Spacing(area)
            Mesh_Spacing = Math.Round(Mesh_Spacing, 3)
            coordTorelance = 0.001
        End Sub
        Public Sub New(ByVal svdatasource As SYMENIAFrontEndModelSource, ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double, ByVal minZ As Double, ByVal maxZ As Double)
            MyClass.New()
            ' When SolidModelSettings is Nothing, the ?. yields a null Boolean, which the If
            ' treats as False, so only the system type decides the branch.
            If (svdatasource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse svdatasource.GlobalModelSettings.SolidModelSettings?.Pseudo3DAnalysis) Then
                Me.coordTorelance = 0.001
                ' A pseudo-3D run switches to a node-count based mesh with 20 nodes, while plain
                ' vertical 1D keeps 10 nodes; both take the spacing from the Y range.
                If (svdatasource.GlobalModelSettings.SolidModelSettings?.Pseudo3DAnalysis) Then
                    Me.isRemeshOnOpen = False
                    Me.isAutomaticRemesh = False
                    Me.blnBasedonNodes = True
                    Me.Max_Nodes = 20
                Else
                    Me.Max_Nodes = 10
                End If
                Me.Mesh_Spacing = calculate1DMesh_Spacing(minY, maxY)
                Me.isAutomaticRemesh = False
                Me.isRemeshOnOpen = False
            ElseIf (svdatasource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                Me.coordTorelance = 0.001
                Me.Mesh_Spacing = calculate1DMesh_Spacing(minX, maxX)
            ElseIf (svdatasource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                Me.Mesh_Spacing = calculate3DMesh_Spacing(svdatasource, minX, maxX, minY, maxY, minZ, maxZ)
                Me.Volume_Constraint = calculate3DVolumeConstraint(svdatasource)
                Me.coordTorelance = DEFAULT_3D_MERGE_DISTANCE
                Me.isAutomaticRemesh = False
                Me.isRemeshOnOpen = False
                ' Clearing first keeps Add from throwing on keys left from initialization. Every
                ' boundary entity then gets one -1 slot per SurfaceInfoList entry, so three
                ' surfaces give [-1, -1, -1].
                Me.BoundaryObjectMeshSpacingDict.Clear()
                If (Not svdatasource.BoundaryEntities Is Nothing) Then
                    For Each ent As EntityBase In svdatasource.BoundaryEntities
                        Dim lst As New List(Of Double)
                        For ipx As Integer = 0 To svdatasource.SurfaceInfoList.Count - 1
                            lst.Add(-1)
                        Next
                        Me.BoundaryObjectMeshSpacingDict.Add(ent.Key, lst)
                    Next
                End If
            ElseIf (svdatasource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then
                Me.coordTorelance = 0.001
                Me.Mesh_Spacing = calculate1DMesh_Spacing(minX, maxX)
            ElseIf (svdatasource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                Me.coordTorelance = 0.001
                Me.Max_Nodes = 10
                Me.Mesh_Spacing = calculate1DMesh_Spacing(minY, maxY)
            Else
                ' Any other system type is meshed as 2D from the X and Y extents only; the Z
                ' arguments are ignored.
                Dim area As Double = calculate2DAreaConstraint(minX, maxX, minY, maxY)
                Me.coordTorelance = 0.001
                Me.Mesh_Spacing = calculate2DMesh_Spacing(area)
            End If
            ' Applied after every branch; for example, 0.208333 becomes 0.208, and 6.25 stays
            ' 6.25.
            Mesh_Spacing = Math.Round(Mesh_Spacing, 3)
        End Sub

        ''' <summary>
        ''' Splits the range into 20 segments but never returns less than General.POW10M(3). A range
        ''' of 0 to 100 gives 5 when 5 exceeds that floor.
        ''' </summary>
        Public Function calculate1DMesh_Spacing(ByVal min As Double, ByVal max As Double) As Single
            Dim meshsp As Single
            Dim sp As Single = ((max - min) / 20.0)
            Dim minSpa As Single = General.POW10M(3)
            If (sp > minSpa) Then
                meshsp = sp
            Else
                meshsp = minSpa
            End If
            Return meshsp
        End Function

        ''' <summary>
        ''' Returns the edge of a square whose area equals the constraint, rounded to three
        ''' decimals; an area of 10 gives 3.162.
        ''' </summary>
        Public Function calculate2DMesh_Spacing(ByVal area As Double) As Single
            Dim length As Double = Math.Sqrt(area)
            Return Math.Round(length, 3)
        End Function

        Public Function calculate3DMesh_Spacing(svdatasource As SYMENIAFrontEndModelSource, ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double, ByVal minZ As Double, ByVal maxZ As Double) As Single
            Dim length As Single
            ' The reference length is the sum of the three extents, and the divisor depends on its
            ' band, so the result jumps between bands. A sum of 9 gives 0.375, a sum of 10 gives
            ' 1.0, and a sum of 300 gives 6.25.
            Dim refLength As Double = maxX - minX + (maxY - minY) + (maxZ - minZ)
            If (refLength < 10) Then
                length = refLength / 24
            ElseIf (refLength < 200) Then
                length = refLength / 10
            ElseIf (refLength < 10000) Then
                length = refLength / 48
            ElseIf refLength < 20000 Then
                length = refLength / 96
            Else
                length = refLength / 144
            End If
            Return length
        End Function

        Public Function calculate2DAreaConstraint(ByVal minX As Double, ByVal maxX As Double, ByVal minY As Double, ByVal maxY As Double) As Double
            ' For example, a 10 by 50 rectangle gives 500 / 500 = 1.
            Return (maxX - minX) * (maxY - minY) / 500

        End Function

        Public Function calculate3DVolumeConstraint(svdatasource As SYMENIAFrontEndModelSource) As Double
            Dim phyBB As BoundingBox3d = svdatasource.PhysicalBoundingBox()
            ' Volume of a regular tetrahedron, edge³ / (6√2), with an edge one quarter of the
            ' smallest physical extent. A smallest extent of 8 gives an edge of 2 and a volume of
            ' about 0.943.
            Return Math.Pow(Math.Min(Math.Min(phyBB.DeltaX, phyBB.DeltaY), phyBB.DeltaZ) / 4, 3) / (6 * Math.Sqrt(2))

        End Function

        Public Function Clone() As MESH_SETTINGS
            ' SidewallLayerMeshSpacing and BoundaryObjectMeshSpacingDict are copied, so the clone
            ' and this object each hold their own dictionaries and lists.
            Dim cloned As New MESH_SETTINGS With {.Angle_Constraint = Angle_Constraint, .Area_Constraint = Area_Constraint,
               .Mesh_Spacing = Mesh_Spacing, .Max_Nodes = Max_Nodes, .MergeDistance = MergeDistance,
               .Volume_Constraint = Volume_Constraint, .Tolerance_Coplanar = Tolerance_Coplanar, .CIRCLE_NODES = CIRCLE_NODES,
               .SidewallLayerMeshSpacing = CopySpacingDict(SidewallLayerMeshSpacing), .BoundaryObjectMeshSpacingDict = CopySpacingDict(BoundaryObjectMeshSpacingDict),
               .ShowMesh = ShowMesh, .ShowInteriorMesh = ShowInteriorMesh, .ShowOnlyPoorShapeQualityElements = ShowOnlyPoorShapeQualityElements, .ShowNode_All = ShowNode_All, .ShowNode_Boundary = ShowNode_Boundary, .ShowElement = ShowElement,
               .SelectedNodeID1 = SelectedNodeID1, .SelectedNodeID2 = SelectedNodeID2, .SelectedNodeID3 = SelectedNodeID3,
                    .totalNodesToShow = totalNodesToShow, .coordTorelance = coordTorelance, .areaTorelance = areaTorelance, .volumeTorelance = volumeTorelance}

            ' A new list holding the same BOUNDING_BOX items, so adding or removing refine areas
            ' on one object does not change the other.
            cloned.meshRefineArea.AddRange(meshRefineArea)
            cloned.isUserDefinedMesh = isUserDefinedMesh
            cloned.IsFlexPDEMesh = IsFlexPDEMesh
            cloned.FlexPDETransFile = FlexPDETransFile
            cloned.meshLayout = meshLayout
            cloned.blnBasedonNodes = blnBasedonNodes
            cloned.isAutomaticRemesh = isAutomaticRemesh
            cloned.isRemeshOnOpen = isRemeshOnOpen
            cloned.ElementType = ElementType
            cloned.isBoundaryMeshOutput = isBoundaryMeshOutput
            cloned.isTetrahedralMeshOutput = isTetrahedralMeshOutput
            cloned.apply_Snapping_Between_Surfaces_And_Regions = apply_Snapping_Between_Surfaces_And_Regions
            cloned.isImproveElementQuality = isImproveElementQuality
            cloned.isElementQualityWarningOn = isElementQualityWarningOn
            cloned.elementPoorShapeQualityLimit = elementPoorShapeQualityLimit
            cloned.isSurfaceMeshOnly = isSurfaceMeshOnly

            Return cloned
        End Function

        Public Function SettingsChanged(objCloned As MESH_SETTINGS) As Boolean
            ' Returns at the first difference found, using exact float comparison. ShowMesh,
            ' ShowNode_All, ShowNode_Boundary, ShowElement, the selected node IDs,
            ' totalNodesToShow and meshRefineArea are never compared.
            ' objCloned must not be Nothing.
            If Angle_Constraint <> objCloned.Angle_Constraint Then
                Return True
            ElseIf Area_Constraint <> objCloned.Area_Constraint Then
                Return True
            ElseIf MergeDistance <> objCloned.MergeDistance Then
                Return True
            ElseIf Max_Nodes <> objCloned.Max_Nodes Then
                Return True
            ElseIf Mesh_Spacing <> objCloned.Mesh_Spacing Then
                Return True
            ElseIf Tolerance_Coplanar <> objCloned.Tolerance_Coplanar Then
                Return True
            ElseIf Volume_Constraint <> objCloned.Volume_Constraint Then
                Return True
            ElseIf coordTorelance <> objCloned.coordTorelance Then
                Return True
            ElseIf CIRCLE_NODES <> objCloned.CIRCLE_NODES Then
                Return True
            ElseIf meshLayout <> objCloned.meshLayout Then
                Return True
            ElseIf blnBasedonNodes <> objCloned.blnBasedonNodes Then
                Return True
            ElseIf IsFlexPDEMesh <> objCloned.IsFlexPDEMesh Then
                Return True
            ElseIf FlexPDETransFile <> objCloned.FlexPDETransFile Then
                Return True
            ElseIf isUserDefinedMesh <> objCloned.isUserDefinedMesh Then
                Return True
            ElseIf ShowInteriorMesh <> objCloned.ShowInteriorMesh Then
                Return True
            ElseIf ShowOnlyPoorShapeQualityElements <> objCloned.ShowOnlyPoorShapeQualityElements Then
                Return True
            ElseIf ElementType <> objCloned.ElementType Then
                Return True
            ElseIf isBoundaryMeshOutput <> objCloned.isBoundaryMeshOutput Then
                Return True
            ElseIf isTetrahedralMeshOutput <> objCloned.isTetrahedralMeshOutput Then
                Return True
            ElseIf apply_Snapping_Between_Surfaces_And_Regions <> objCloned.apply_Snapping_Between_Surfaces_And_Regions Then
                Return True
            ElseIf isImproveElementQuality <> objCloned.isImproveElementQuality Then
                Return True
            ElseIf isElementQualityWarningOn <> objCloned.isElementQualityWarningOn Then
                Return True
            ElseIf elementPoorShapeQualityLimit <> objCloned.elementPoorShapeQualityLimit Then
                Return True
            ElseIf isSurfaceMeshOnly <> objCloned.isSurfaceMeshOnly Then
                Return True
            ElseIf SpacingDictsDiffer(BoundaryObjectMeshSpacingDict, objCloned.BoundaryObjectMeshSpacingDict) Then
                Return True
            ElseIf SpacingDictsDiffer(SidewallLayerMeshSpacing, objCloned.SidewallLayerMeshSpacing) Then
                Return True
            Else
                ' isAutomaticRemesh, isRemeshOnOpen, areaTorelance, volumeTorelance and
                ' MeshSpacing are also absent from the checks above, so changing only those
                ' returns False.
                Return False
            End If
        End Function

        ''' <summary>
        ''' The copy gets a new list for each key, so edits to spacing values on one object never
        ''' show in the other. A Nothing dictionary or a Nothing list value is carried over as
        ''' Nothing.
        ''' </summary>
        Private Shared Function CopySpacingDict(src As Dictionary(Of Integer, List(Of Double))) As Dictionary(Of Integer, List(Of Double))
            If src Is Nothing Then Return Nothing
            Dim copy As New Dictionary(Of Integer, List(Of Double))
            For Each kvp In src
                copy.Add(kvp.Key, If(kvp.Value Is Nothing, Nothing, New List(Of Double)(kvp.Value)))
            Next
            Return copy
        End Function

        ''' <summary>
        ''' Nothing and an empty dictionary count as equal. With equal counts, finding every key of
        ''' a in b proves the key sets match, so b is never walked.
        ''' </summary>
        Private Shared Function SpacingDictsDiffer(a As Dictionary(Of Integer, List(Of Double)), b As Dictionary(Of Integer, List(Of Double))) As Boolean
            Dim countA As Integer = If(a Is Nothing, 0, a.Count)
            Dim countB As Integer = If(b Is Nothing, 0, b.Count)
            If countA <> countB Then Return True
            If countA = 0 Then Return False
            For Each kvp In a
                Dim other As List(Of Double) = Nothing
                If Not b.TryGetValue(kvp.Key, other) Then Return True
                ' Two Nothing lists are equal, while Nothing against a list is a difference.
                ' Otherwise the lists compare element by element in order, so [0.5, -1] and [-1,
                ' 0.5] differ.
                If kvp.Value Is Nothing OrElse other Is Nothing Then
                    If kvp.Value IsNot other Then Return True
                ElseIf Not kvp.Value.SequenceEqual(other) Then
                    Return True
                End If
            Next
            Return False
        End Function

        <XmlElement("SidewallLayerMeshSpacingDictProxy")>
        Public Property XMLCustomVisibility As SidewallMeshSpacingEntry()
            Get
                ' Same proxy scheme as XMLCustomVisibility2: an empty dictionary writes no
                ' element, and the entries share the dictionary's lists.
                If (SidewallLayerMeshSpacing Is Nothing OrElse SidewallLayerMeshSpacing.Count = 0) Then
                    Return Nothing
                End If
                Dim arr As SidewallMeshSpacingEntry() = New SidewallMeshSpacingEntry(SidewallLayerMeshSpacing.Count - 1) {}
                Dim i As Integer = 0

                For Each kvp In SidewallLayerMeshSpacing
                    arr(i) = New SidewallMeshSpacingEntry With {
                        .pointKey = CInt(kvp.Key),
                        .spacings = kvp.Value
                    }
                    i += 1
                Next

                Return arr
            End Get

            Set(ByVal value As SidewallMeshSpacingEntry())
                If (value IsNot Nothing) Then
                    ' Replaces the dictionary on read, and a repeated pointKey makes Add throw
                    ' ArgumentException.
                    Me.SidewallLayerMeshSpacing = New Dictionary(Of Integer, List(Of Double))

                    For Each item In value
                        SidewallLayerMeshSpacing.Add(item.pointKey, item.spacings)
                    Next

                End If
            End Set
        End Property


        ''' <summary>
        ''' isSurfaceMeshOnly is the only property in this group that the parameterless constructor
        ''' leaves at its default of False.
        ''' </summary>
        Public Property isSurfaceMeshOnly As Boolean
        Public Property isUserDefinedMesh As Boolean
        Public Property isAutomaticRemesh As Boolean
        Public Property isRemeshOnOpen As Boolean
        Public Property isTetrahedralMeshOutput As Boolean
        Public Property isBoundaryMeshOutput As Boolean
        Public Property apply_Snapping_Between_Surfaces_And_Regions As Boolean
        Public Property isImproveElementQuality As Boolean
        Public Property isElementQualityWarningOn As Boolean
        Public Property elementPoorShapeQualityLimit As Double
        Public Property ElementType As Element_type
    End Class
End Namespace
