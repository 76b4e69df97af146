' Holds one seismic boundary condition: nine per-axis type settings, constants and forces, plus
' the geometry it is applied to. The geometry is kept as four pairs of parallel ID lists (points,
' segments, sidewalls, surface boundaries), matched by index. Add methods skip duplicates,
' Contains methods scan a pair by index, and Remove methods walk backwards so both lists shrink
' together. Replace and Swap methods rename surface or layer IDs in place. The display methods
' pick the axes that count for the model's system type and join each axis's name, units or
' expression with " / ", or give one value when every counted axis has the same setting.
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Xml.Serialization
Imports CytaDexRedux
Imports Microsoft.VisualBasic
Imports SYMENIA.SVSFEModels.SVSeismic.Model

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization


Namespace SVSFEModels
Partial Public Class GeneralDEF
    Partial Public Class BC_SEISMIC
        Implements ICloneable

        ''' <summary>
        ''' Key starts at -1 and is written as an XML attribute like Title. Clone copies neither, so
        ''' a clone has Key -1 and an empty Title.
        ''' </summary>
        <XmlAttribute>
        Public Key As Integer = -1
        <XmlAttribute>
        Public Title As String = ""

        ''' <summary>
        ''' Nine byte settings, one per axis X, Y and Z for each of the S, P and L groups. All nine
        ''' start at 81.
        ''' </summary>
        Private _BC_X_S As Byte = 81
        Private _BC_Y_S As Byte = 81
        Private _BC_Z_S As Byte = 81

        Private _BC_X_P As Byte = 81
        Private _BC_Y_P As Byte = 81
        Private _BC_Z_P As Byte = 81

        Private _BC_X_L As Byte = 81
        Private _BC_Y_L As Byte = 81
        Private _BC_Z_L As Byte = 81

        ''' <summary>
        ''' Four pairs of parallel lists: point surface/point, segment surface/segment, sidewall
        ''' segment/layer, and surface surface/boundary. Index i of one list belongs with index i of
        ''' its partner. Every loop below counts one list and indexes the other, so both lists of a
        ''' pair must always have the same length.
        ''' </summary>
        Public AppliedPointSurfaceIDs As New List(Of Integer)
        Public AppliedPointPointIDs As New List(Of Integer)
        Public AppliedSegmentSurfaceIDs As New List(Of Integer)
        Public AppliedSegmentSegmentIDs As New List(Of Integer)
        Public AppliedSidewallSegmentIDs As New List(Of Integer)
        Public AppliedSidewallLayerIDs As New List(Of Integer)
        Public AppliedSurfaceSurfaceIDs As New List(Of Integer)
        Public AppliedSurfaceBoundaryIDs As New List(Of Integer)

        Private _updateInProgress As Boolean = False


        ''' <summary>
        ''' Builds a new BC_SEISMIC that copies all settings and gets its own copies of the eight ID
        ''' lists, so editing the clone's references leaves this instance unchanged.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone

            Dim bc As New BC_SEISMIC()

            bc.BC_X_S = BC_X_S
            bc.BC_Y_S = BC_Y_S
            bc.BC_Z_S = BC_Z_S

            bc.BC_X_P = BC_X_P
            bc.BC_Y_P = BC_Y_P
            bc.BC_Z_P = BC_Z_P

            bc.BC_X_L = BC_X_L
            bc.BC_Y_L = BC_Y_L
            bc.BC_Z_L = BC_Z_L

            bc.BCConstant_X_S = BCConstant_X_S
            bc.BCConstant_Y_S = BCConstant_Y_S
            bc.BCConstant_Z_S = BCConstant_Z_S

            bc.BCConstant_X_P = BCConstant_X_P
            bc.BCConstant_Y_P = BCConstant_Y_P
            bc.BCConstant_Z_P = BCConstant_Z_P

            bc.BCConstant_X_L = BCConstant_X_L
            bc.BCConstant_Y_L = BCConstant_Y_L
            bc.BCConstant_Z_L = BCConstant_Z_L

            ' Forces are copied through the private fields directly, while types and constants go
            ' through their properties.
            bc._BCForce_X_S = _BCForce_X_S
            bc._BCForce_Y_S = _BCForce_Y_S
            bc._BCForce_Z_S = _BCForce_Z_S
            bc._BCForce_X_P = _BCForce_X_P
            bc._BCForce_Y_P = _BCForce_Y_P
            bc._BCForce_Z_P = _BCForce_Z_P
            bc._BCForce_X_L = _BCForce_X_L
            bc._BCForce_Y_L = _BCForce_Y_L
            bc._BCForce_Z_L = _BCForce_Z_L


            ' A list set to Nothing (for example by a deserializer) becomes an empty list in the
            ' clone rather than staying Nothing.
            If AppliedPointSurfaceIDs Is Nothing Then
                bc.AppliedPointSurfaceIDs = New List(Of Integer)
            Else
                bc.AppliedPointSurfaceIDs = New List(Of Integer)(AppliedPointSurfaceIDs)
            End If

            If AppliedPointPointIDs Is Nothing Then
                bc.AppliedPointPointIDs = New List(Of Integer)
            Else
                bc.AppliedPointPointIDs = New List(Of Integer)(AppliedPointPointIDs)
            End If

            If AppliedSegmentSurfaceIDs Is Nothing Then
                bc.AppliedSegmentSurfaceIDs = New List(Of Integer)
            Else
                bc.AppliedSegmentSurfaceIDs = New List(Of Integer)(AppliedSegmentSurfaceIDs)
            End If

            If AppliedSegmentSegmentIDs Is Nothing Then
                bc.AppliedSegmentSegmentIDs = New List(Of Integer)
            Else
                bc.AppliedSegmentSegmentIDs = New List(Of Integer)(AppliedSegmentSegmentIDs)
            End If

            If AppliedSidewallSegmentIDs Is Nothing Then
                bc.AppliedSidewallSegmentIDs = New List(Of Integer)
            Else
                bc.AppliedSidewallSegmentIDs = New List(Of Integer)(AppliedSidewallSegmentIDs)
            End If

            If AppliedSidewallLayerIDs Is Nothing Then
                bc.AppliedSidewallLayerIDs = New List(Of Integer)
            Else
                bc.AppliedSidewallLayerIDs = New List(Of Integer)(AppliedSidewallLayerIDs)
            End If

            If AppliedSurfaceSurfaceIDs Is Nothing Then
                bc.AppliedSurfaceSurfaceIDs = New List(Of Integer)
            Else
                bc.AppliedSurfaceSurfaceIDs = New List(Of Integer)(AppliedSurfaceSurfaceIDs)
            End If

            If AppliedSurfaceBoundaryIDs Is Nothing Then
                bc.AppliedSurfaceBoundaryIDs = New List(Of Integer)
            Else
                bc.AppliedSurfaceBoundaryIDs = New List(Of Integer)(AppliedSurfaceBoundaryIDs)
            End If

            Return bc

        End Function

        ''' <summary>
        ''' Compares the 27 setting values (nine types, nine constants, nine forces) in order and
        ''' stops at the first difference. Key, Title and all applied ID lists are ignored, so two
        ''' BCs on different geometry can still match. Passing Nothing raises a
        ''' NullReferenceException on the first comparison.
        ''' </summary>
        Public Function HasSameSettingsAs(bc As BC_SEISMIC) As Boolean
            If (bc.BC_X_S <> BC_X_S) Then
                Return False
            ElseIf (bc.BC_Y_S <> BC_Y_S) Then
                Return False
            ElseIf (bc.BC_Z_S <> BC_Z_S) Then
                Return False
            ElseIf (bc.BC_X_P <> BC_X_P) Then
                Return False
            ElseIf (bc.BC_Y_P <> BC_Y_P) Then
                Return False
            ElseIf (bc.BC_Z_P <> BC_Z_P) Then
                Return False
            ElseIf (bc.BC_X_L <> BC_X_L) Then
                Return False
            ElseIf (bc.BC_Y_L <> BC_Y_L) Then
                Return False
            ElseIf (bc.BC_Z_L <> BC_Z_L) Then
                Return False
            ElseIf (bc.BCConstant_X_S <> BCConstant_X_S) Then
                Return False
            ElseIf (bc.BCConstant_Y_S <> BCConstant_Y_S) Then
                Return False
            ElseIf (bc.BCConstant_Z_S <> BCConstant_Z_S) Then
                Return False
            ElseIf (bc.BCConstant_X_P <> BCConstant_X_P) Then
                Return False
            ElseIf (bc.BCConstant_Y_P <> BCConstant_Y_P) Then
                Return False
            ElseIf (bc.BCConstant_Z_P <> BCConstant_Z_P) Then
                Return False
            ElseIf (bc.BCConstant_X_L <> BCConstant_X_L) Then
                Return False
            ElseIf (bc.BCConstant_Y_L <> BCConstant_Y_L) Then
                Return False
            ElseIf (bc.BCConstant_Z_L <> BCConstant_Z_L) Then
                Return False
            ElseIf (bc._BCForce_X_S <> _BCForce_X_S) Then
                Return False
            ElseIf (bc._BCForce_Y_S <> _BCForce_Y_S) Then
                Return False
            ElseIf (bc._BCForce_Z_S <> _BCForce_Z_S) Then
                Return False
            ElseIf (bc._BCForce_X_P <> _BCForce_X_P) Then
                Return False
            ElseIf (bc._BCForce_Y_P <> _BCForce_Y_P) Then
                Return False
            ElseIf (bc._BCForce_Z_P <> _BCForce_Z_P) Then
                Return False
            ElseIf (bc._BCForce_X_L <> _BCForce_X_L) Then
                Return False
            ElseIf (bc._BCForce_Y_L <> _BCForce_Y_L) Then
                Return False
            ElseIf (bc._BCForce_Z_L <> _BCForce_Z_L) Then
                Return False
            End If
            ' Reached only when all 27 values are equal.
            Return True
        End Function
        ''' <summary>
        ''' A 2D point is stored with surface ID -1. The duplicate check looks at the point ID
        ''' alone, so a point already present under any surface is not added again.
        ''' </summary>
        Public Sub AddReferencePoint2D(pointID As Integer)
            If Not ContainsReferencePoint2D(pointID) Then
                AppliedPointSurfaceIDs.Add(-1)
                AppliedPointPointIDs.Add(pointID)
            End If
        End Sub
        Public Sub AddReferencePoint3D(surfaceID As Integer, pointID As Integer)
            If Not ContainsReferencePoint3D(surfaceID, pointID) Then
                AppliedPointSurfaceIDs.Add(surfaceID)
                AppliedPointPointIDs.Add(pointID)
            End If
        End Sub

        ''' <summary>
        ''' Matches on the point ID only and ignores the surface column, so it also finds 3D entries
        ''' with this point ID.
        ''' </summary>
        Public Function ContainsReferencePoint2D(pointID As Integer) As Boolean
            For i As Integer = 0 To AppliedPointPointIDs.Count - 1
                If AppliedPointPointIDs(i) = pointID Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' An entry matches only when both the surface ID and the point ID agree at the same index.
        ''' A 2D entry is found here only when surfaceID is -1.
        ''' </summary>
        Public Function ContainsReferencePoint3D(surfaceID As Integer, pointID As Integer) As Boolean
            For i As Integer = 0 To AppliedPointPointIDs.Count - 1
                If AppliedPointSurfaceIDs(i) = surfaceID AndAlso AppliedPointPointIDs(i) = pointID Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' True when the id is one of the surfaces or surface boundaries this BC is applied to.
        ''' </summary>
        Public Function IsUsedBy(surfaceOrBoundaryID As Integer) As Boolean
            Return AppliedSurfaceSurfaceIDs.Contains(surfaceOrBoundaryID) OrElse AppliedSurfaceBoundaryIDs.Contains(surfaceOrBoundaryID)
        End Function

        ''' <summary>
        ''' Seismic BCs are not staged: they count in every stage.
        ''' </summary>
        Public ReadOnly Property IncludeInStagesList As List(Of Boolean)
            Get
                Return New List(Of Boolean) From {True}
            End Get
        End Property

        ''' <summary>
        ''' Delegates to RemoveReferencePoint2D, which removes every entry with this ID whatever its
        ''' surface.
        ''' </summary>
        Public Sub RemoveAllReferencePoint(segmentID As Integer)
            RemoveReferencePoint2D(segmentID)
        End Sub
        Public Sub RemoveReferencePoint2D(pointID As Integer)
            ' Runs from the end so that RemoveAt does not shift indices still to be visited. Both
            ' lists lose the same index, which keeps the pair aligned.
            For i As Integer = AppliedPointPointIDs.Count - 1 To 0 Step -1
                If AppliedPointPointIDs(i) = pointID Then
                    AppliedPointSurfaceIDs.RemoveAt(i)
                    AppliedPointPointIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Removes only the entries whose surface and point IDs both match. Other entries with the
        ''' same point ID on other surfaces stay.
        ''' </summary>
        Public Sub RemoveReferencePoint3D(surfaceID As Integer, pointID As Integer)
            For i As Integer = AppliedPointPointIDs.Count - 1 To 0 Step -1
                If AppliedPointSurfaceIDs(i) = surfaceID AndAlso AppliedPointPointIDs(i) = pointID Then
                    AppliedPointSurfaceIDs.RemoveAt(i)
                    AppliedPointPointIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same scheme as 2D points: surface -1, with duplicates judged by segment ID alone.
        ''' </summary>
        Public Sub AddReferenceSegment2D(segmentID As Integer)
            If Not ContainsReferenceSegment2D(segmentID) Then
                AppliedSegmentSurfaceIDs.Add(-1)
                AppliedSegmentSegmentIDs.Add(segmentID)
            End If
        End Sub
        Public Sub AddReferenceSegment3D(surfaceID As Integer, segmentID As Integer)
            If Not ContainsReferenceSegment3D(surfaceID, segmentID) Then
                AppliedSegmentSurfaceIDs.Add(surfaceID)
                AppliedSegmentSegmentIDs.Add(segmentID)
            End If
        End Sub

        Public Function ContainsReferenceSegment2D(segmentID As Integer) As Boolean
            For i As Integer = 0 To AppliedSegmentSegmentIDs.Count - 1
                If AppliedSegmentSegmentIDs(i) = segmentID Then
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Requires AppliedSegmentSurfaceIDs to be at least as long as AppliedSegmentSegmentIDs,
        ''' because the count comes from the segment list.
        ''' </summary>
        Public Function ContainsReferenceSegment3D(surfaceID As Integer, segmentID As Integer) As Boolean
            For i As Integer = 0 To AppliedSegmentSegmentIDs.Count - 1
                If AppliedSegmentSurfaceIDs(i) = surfaceID AndAlso AppliedSegmentSegmentIDs(i) = segmentID Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Delegates to the 2D removal, which drops every entry for the segment on any surface.
        ''' </summary>
        Public Sub RemoveAllReferenceSegment(segmentID As Integer)
            RemoveReferenceSegment2D(segmentID)
        End Sub
        Public Sub RemoveReferenceSegment2D(segmentID As Integer)
            For i As Integer = AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                If AppliedSegmentSegmentIDs(i) = segmentID Then
                    AppliedSegmentSurfaceIDs.RemoveAt(i)
                    AppliedSegmentSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub
        Public Sub RemoveReferenceSegment3D(surfaceID As Integer, segmentID As Integer)
            For i As Integer = AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                If AppliedSegmentSurfaceIDs(i) = surfaceID AndAlso AppliedSegmentSegmentIDs(i) = segmentID Then
                    AppliedSegmentSurfaceIDs.RemoveAt(i)
                    AppliedSegmentSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The first argument is stored in AppliedSidewallLayerIDs, so for sidewalls it is a layer
        ''' ID. Sidewalls have no 2D form and always need both IDs.
        ''' </summary>
        Public Sub AddReferenceSidewall(surfaceID As Integer, segmentID As Integer)
            If Not ContainsReferenceSidewall(surfaceID, segmentID) Then
                AppliedSidewallLayerIDs.Add(surfaceID)
                AppliedSidewallSegmentIDs.Add(segmentID)
            End If
        End Sub

        Public Function ContainsReferenceSidewall(surfaceID As Integer, segmentID As Integer) As Boolean
            For i As Integer = 0 To AppliedSidewallSegmentIDs.Count - 1
                If AppliedSidewallLayerIDs(i) = surfaceID AndAlso AppliedSidewallSegmentIDs(i) = segmentID Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Matches on the segment ID only, so the segment is removed from every layer it was
        ''' applied to.
        ''' </summary>
        Public Sub RemoveAllReferenceSidewall(segmentID As Integer)
            For i As Integer = AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                If AppliedSidewallSegmentIDs(i) = segmentID Then
                    AppliedSidewallLayerIDs.RemoveAt(i)
                    AppliedSidewallSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub

        Public Sub RemoveReferenceSidewall(surfaceID As Integer, segmentID As Integer)
            For i As Integer = AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                If AppliedSidewallLayerIDs(i) = surfaceID AndAlso AppliedSidewallSegmentIDs(i) = segmentID Then
                    AppliedSidewallLayerIDs.RemoveAt(i)
                    AppliedSidewallSegmentIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds a surface/boundary pair unless that exact pair is already present. IsUsedBy
        ''' searches both lists of this pair.
        ''' </summary>
        Public Sub AddReferenceBoundary(surfaceID As Integer, boundaryID As Integer)
            If Not ContainsReferenceBoundary(surfaceID, boundaryID) Then
                AppliedSurfaceSurfaceIDs.Add(surfaceID)
                AppliedSurfaceBoundaryIDs.Add(boundaryID)
            End If
        End Sub

        Public Function ContainsReferenceBoundary(surfaceID As Integer, boundaryID As Integer) As Boolean
            For i As Integer = 0 To AppliedSurfaceSurfaceIDs.Count - 1
                If AppliedSurfaceSurfaceIDs(i) = surfaceID AndAlso AppliedSurfaceBoundaryIDs(i) = boundaryID Then
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Matches on the boundary ID only, dropping the boundary from every surface it appears
        ''' under.
        ''' </summary>
        Public Sub RemoveAllReferenceBoundary(boundaryID As Integer)
            For i As Integer = AppliedSurfaceSurfaceIDs.Count - 1 To 0 Step -1
                If AppliedSurfaceBoundaryIDs(i) = boundaryID Then
                    AppliedSurfaceSurfaceIDs.RemoveAt(i)
                    AppliedSurfaceBoundaryIDs.RemoveAt(i)
                End If
            Next
        End Sub

        Public Sub RemoveReferenceBoundary(surfaceID As Integer, boundaryID As Integer)
            For i As Integer = AppliedSurfaceSurfaceIDs.Count - 1 To 0 Step -1
                If AppliedSurfaceSurfaceIDs(i) = surfaceID AndAlso AppliedSurfaceBoundaryIDs(i) = boundaryID Then
                    AppliedSurfaceSurfaceIDs.RemoveAt(i)
                    AppliedSurfaceBoundaryIDs.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empties all eight reference lists together, so the pairs stay aligned. The axis
        ''' settings, Key and Title are kept.
        ''' </summary>
        Public Sub ClearAllReferences()
            AppliedPointSurfaceIDs.Clear()
            AppliedPointPointIDs.Clear()
            AppliedSegmentSurfaceIDs.Clear()
            AppliedSegmentSegmentIDs.Clear()
            AppliedSidewallSegmentIDs.Clear()
            AppliedSidewallLayerIDs.Clear()
            AppliedSurfaceSurfaceIDs.Clear()
            AppliedSurfaceBoundaryIDs.Clear()
        End Sub


        ''' <summary>
        ''' Rewrites the surface column of the point, segment and boundary pairs. Sidewall layer IDs
        ''' are handled by ReplaceLayerID instead. 2D entries hold -1, so they change only when
        ''' oldSurfaceID is -1.
        ''' </summary>
        Public Sub ReplaceSurfaceID(oldSurfaceID As Integer, newSurfaceID As Integer)
            For i As Integer = 0 To AppliedPointPointIDs.Count - 1
                If AppliedPointSurfaceIDs(i) = oldSurfaceID Then
                    AppliedPointSurfaceIDs(i) = newSurfaceID
                End If
            Next
            For i As Integer = 0 To AppliedSegmentSegmentIDs.Count - 1
                If AppliedSegmentSurfaceIDs(i) = oldSurfaceID Then
                    AppliedSegmentSurfaceIDs(i) = newSurfaceID
                End If
            Next
            For i As Integer = 0 To AppliedSurfaceSurfaceIDs.Count - 1
                If AppliedSurfaceSurfaceIDs(i) = oldSurfaceID Then
                    AppliedSurfaceSurfaceIDs(i) = newSurfaceID
                End If
            Next
        End Sub

        ''' <summary>
        ''' Uses -17 as a holding value so the two IDs do not merge. For IDs 3 and 5: 3 becomes -17,
        ''' then 5 becomes 3, then -17 becomes 5. Any entry that already held -17 would end up as
        ''' surfaceID2, so -17 must not be used as a real ID.
        ''' </summary>
        Public Sub SwapSurfaceID(surfaceID1 As Integer, surfaceID2 As Integer)
            ReplaceSurfaceID(surfaceID1, -17)
            ReplaceSurfaceID(surfaceID2, surfaceID1)
            ReplaceSurfaceID(-17, surfaceID2)
        End Sub

        ''' <summary>
        ''' Changes only AppliedSidewallLayerIDs, looping over the count of its segment partner
        ''' list.
        ''' </summary>
        Public Sub ReplaceLayerID(oldLayerID As Integer, newLayerID As Integer)
            For i As Integer = 0 To AppliedSidewallSegmentIDs.Count - 1
                If AppliedSidewallLayerIDs(i) = oldLayerID Then
                    AppliedSidewallLayerIDs(i) = newLayerID
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same three-step rotation through -17 as SwapSurfaceID, applied to sidewall layer IDs.
        ''' </summary>
        Public Sub SwapLayerID(LayerID1 As Integer, LayerID2 As Integer)
            ReplaceLayerID(LayerID1, -17)
            ReplaceLayerID(LayerID2, LayerID1)
            ReplaceLayerID(-17, LayerID2)
        End Sub

        ''' <summary>
        ''' Decides whether an axis (0, 1 or 2) counts for the system type. Horizontal
        ''' one-dimensional systems accept only axis 0 and vertical ones only axis 1. Any other type
        ''' apart from three-dimensional accepts axes 0 and 1 but not 2.
        ''' </summary>
        Private Function IsAxisValid(theSystemType As SYSTEM_TYPE, isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As Boolean
            Select Case theSystemType
                Case SYSTEM_TYPE.ONE_DIMENSION_H
                    If axis = 0 Then
                        Return True
                    End If
                Case SYSTEM_TYPE.ONE_DIMENSION_V
                    If axis = 1 Then
                        Return True
                    End If
                ' For three-dimensional systems every axis, including 2, reaches the Return True.
                Case SYSTEM_TYPE.THREE_DIMMENSION
                    If Not isSegment AndAlso axis = 2 AndAlso isLine = False AndAlso axis <> 2 Then
                        Return False
                    End If
                    Return True
                Case Else
                    If axis <> 2 Then
                        Return True
                    End If
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Compares the indexed setting Me(isSegment, axis, isLine) for each pair of counted axes
        ''' and returns False at the first mismatch. In one-dimensional systems only one axis
        ''' counts, so no pair is compared and the result is True.
        ''' </summary>
        Public Function AreAllSameType(theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As Boolean
            If IsAxisValid(theSystemType, isSegment, 0, isLine) AndAlso IsAxisValid(theSystemType, isSegment, 1, isLine) AndAlso (Me(isSegment, 0, isLine) <> Me(isSegment, 1, isLine)) Then
                Return False
            ElseIf IsAxisValid(theSystemType, isSegment, 0, isLine) AndAlso IsAxisValid(theSystemType, isSegment, 2, isLine) AndAlso (Me(isSegment, 0, isLine) <> Me(isSegment, 2, isLine)) Then
                Return False
            ElseIf IsAxisValid(theSystemType, isSegment, 1, isLine) AndAlso IsAxisValid(theSystemType, isSegment, 2, isLine) AndAlso (Me(isSegment, 1, isLine) <> Me(isSegment, 2, isLine)) Then
                Return False
            End If
            Return True
        End Function
        ''' <summary>
        ''' Gives one name when all counted axes share a setting. Otherwise it gives the names of
        ''' the counted axes in X, Y, Z order, joined by " / ". For a two-axis system with different
        ''' X and Y settings this yields "&lt;X name&gt; / &lt;Y name&gt;".
        ''' </summary>
        Public Function DisplayName(theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As String
            If AreAllSameType(theSystemType, isSegment, isLine) Then
                ' Uses axis 0 when it counts, otherwise axis 1. In a vertical one-dimensional
                ' system axis 0 is rejected, so the Y setting names the BC.
                If IsAxisValid(theSystemType, isSegment, 0, False) Then
                    Return DisplayName(isSegment, 0, isLine)
                Else
                    Return DisplayName(isSegment, 1, isLine)
                End If
            End If
            Dim s As String = ""
            If IsAxisValid(theSystemType, isSegment, 0, isLine) Then
                s = DisplayName(isSegment, 0, isLine)
            End If
            If IsAxisValid(theSystemType, isSegment, 1, isLine) Then
                If s <> "" Then s &= " / "
                s &= DisplayName(isSegment, 1, isLine)
            End If
            If IsAxisValid(theSystemType, isSegment, 2, isLine) Then
                If s <> "" Then s &= " / "
                s &= DisplayName(isSegment, 2, isLine)
            End If
            Return s
        End Function
        ''' <summary>
        ''' Looks up the product display name for this axis's BC type. The FIXED type is then
        ''' renamed "Displacement", whatever name the lookup returned.
        ''' </summary>
        Public Function DisplayName(isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As String
            Dim s As String = ""
            s = SVSBCSettings.ProductBCDisplayName(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, Me.BCType(isSegment, axis, isLine))
            If BCType(isSegment, axis, isLine) = SVSBCSettings.BC_TYPE_SVSeismic.FIXED Then
                s = "Displacement"  'special case for Seismic
            End If
            Return s
        End Function
        ''' <summary>
        ''' Unit type for one axis, resolved from its BC type, whether it is a segment and the
        ''' model's system type.
        ''' </summary>
        Public Function DisplayUnitType(svDataSource As SYMENIAFrontEndModelSource, isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As String
            Return SVSBCSettings.ProductBCUnitType(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, Me.BCType(isSegment, axis, isLine), isSegment, svDataSource.SystemType)
        End Function
        ''' <summary>
        ''' Same axis selection as DisplayName, but for units. The axis checks always pass False for
        ''' isLine, while isLine still goes to the per-axis units.
        ''' </summary>
        Public Function DisplayUnits(svDataSource As SYMENIAFrontEndModelSource, isSegment As Boolean, theBNIndex As Integer, Optional isLine As Boolean = False) As String
            If AreAllSameType(svDataSource.SystemType, isSegment, isLine) Then
                If IsAxisValid(svDataSource.SystemType, isSegment, 0, False) Then
                    Return DisplayUnits(svDataSource, isSegment, 0, theBNIndex, isLine)
                Else
                    Return DisplayUnits(svDataSource, isSegment, 1, theBNIndex, isLine)
                End If
            End If
            Dim s As String = ""
            If IsAxisValid(svDataSource.SystemType, isSegment, 0, False) Then
                s = DisplayUnits(svDataSource, isSegment, 0, theBNIndex, isLine)
            End If
            If IsAxisValid(svDataSource.SystemType, isSegment, 1, False) Then
                ' A separator is added only when both the text so far and the next unit are
                ' non-empty. Axes with no units, such as non-reflecting ones, therefore leave no
                ' stray " / ".
                If s <> "" AndAlso DisplayUnits(svDataSource, isSegment, 1, theBNIndex, isLine) <> "" Then s &= " / "
                s &= DisplayUnits(svDataSource, isSegment, 1, theBNIndex, isLine)
            End If
            If IsAxisValid(svDataSource.SystemType, isSegment, 2, False) Then
                If s <> "" AndAlso DisplayUnits(svDataSource, isSegment, 2, theBNIndex, isLine) <> "" Then s &= " / "
                s &= DisplayUnits(svDataSource, isSegment, 2, theBNIndex, isLine)
            End If
            Return s
        End Function
        ''' <summary>
        ''' Per-axis units taken from a motion type given for each axis, so X, Y and Z can show
        ''' different quantities. There is no single-value shortcut here, even when all axes match.
        ''' </summary>
        Public Function DisplayUnits(svDataSource As SYMENIAFrontEndModelSource, isSegment As Boolean, theBNIndex As Integer, X_motionType As SVSeismicForce.FORCE_TYPE, Y_motionType As SVSeismicForce.FORCE_TYPE, Z_motionType As SVSeismicForce.FORCE_TYPE, Optional isLine As Boolean = False) As String
            Dim s As String = ""

            If IsAxisValid(svDataSource.SystemType, isSegment, 0, False) Then
                s = DisplayUnits(svDataSource, isSegment, 0, theBNIndex, X_motionType, isLine)
            End If
            If IsAxisValid(svDataSource.SystemType, isSegment, 1, False) Then
                If s <> "" AndAlso DisplayUnits(svDataSource, isSegment, 1, theBNIndex, Y_motionType, isLine) <> "" Then s &= " / "
                s &= DisplayUnits(svDataSource, isSegment, 1, theBNIndex, Y_motionType, isLine)
            End If
            If IsAxisValid(svDataSource.SystemType, isSegment, 2, False) Then
                If s <> "" AndAlso DisplayUnits(svDataSource, isSegment, 2, theBNIndex, Z_motionType, isLine) <> "" Then s &= " / "
                s &= DisplayUnits(svDataSource, isSegment, 2, theBNIndex, Z_motionType, isLine)
            End If
            Return s
        End Function
        ''' <summary>
        ''' Units taken purely from the axis's BC type through the product settings.
        ''' </summary>
        Public Function DisplayUnits(svDataSource As SYMENIAFrontEndModelSource, isSegment As Boolean, axis As Integer, theBNIndex As Integer, Optional isLine As Boolean = False) As String
            Return SVSBCSettings.ProductBCDisplayUnits(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, Me.BCType(isSegment, axis, isLine), theBNIndex, isSegment)
        End Function
        ''' <summary>
        ''' A recognised motion type decides the quantity: displacement gives length, velocity gives
        ''' velocity, and acceleration gives the gravity-based unit, all in the model's unit system
        ''' and time unit.
        ''' </summary>
        Public Function DisplayUnits(svDataSource As SYMENIAFrontEndModelSource, isSegment As Boolean, axis As Integer, theBNIndex As Integer, motionType As SVSeismicForce.FORCE_TYPE, Optional isLine As Boolean = False) As String
            Select Case motionType
                Case SVSeismicForce.FORCE_TYPE.DISPLACEMENT
                    Return GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "length", "")
                Case SVSeismicForce.FORCE_TYPE.VELOCITY
                    Return GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "velocity", "")
                Case SVSeismicForce.FORCE_TYPE.ACCELERATION
                    Return GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "gravity_anytimeunits", "")
            End Select
            ' Any other motion type falls through to the BC type. Non-reflecting boundaries have
            ' no units and yield "".
            If SVSBCSettings.UserBCFromProductBC(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, Me.BCType(isSegment, axis, isLine)) = SVSBCSettings.USER_BC_TYPE.SEISMIC_NONREFLECTING Then
                Return ""
            End If

            Return SVSBCSettings.ProductBCDisplayUnits(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, Me.BCType(isSegment, axis, isLine), theBNIndex, isSegment)
        End Function

        ''' <summary>
        ''' Joins the constants of the counted axes that need an expression, in X, Y, Z order. Axes
        ''' that need none, or whose constant is empty, add neither text nor a separator.
        ''' </summary>
        Public Function DisplayExpression(theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As String
            Dim s As String = ""
            If IsAxisValid(theSystemType, isSegment, 0, isLine) AndAlso ExpressionRequired(theSystemType, isSegment, 0, isLine) Then
                s = Me.BCConstant(theSystemType, isSegment, 0, isLine)
            End If
            If IsAxisValid(theSystemType, isSegment, 1, isLine) AndAlso ExpressionRequired(theSystemType, isSegment, 1, isLine) Then
                If s <> "" AndAlso Me.BCConstant(theSystemType, isSegment, 1, isLine) <> "" Then s &= " / "
                s &= Me.BCConstant(theSystemType, isSegment, 1, isLine)
            End If
            If IsAxisValid(theSystemType, isSegment, 2, isLine) AndAlso ExpressionRequired(theSystemType, isSegment, 2, isLine) Then
                If s <> "" AndAlso Me.BCConstant(theSystemType, isSegment, 2, isLine) <> "" Then s &= " / "
                s &= Me.BCConstant(theSystemType, isSegment, 2, isLine)
            End If
            ' Line breaks are turned into spaces so a multi-line expression shows on one line. A
            ' CR LF pair becomes two spaces.
            Return s.Replace(Chr(13), " "c).Replace(Chr(10), " "c)
        End Function


    End Class


End Class  'GeneralDEF

End Namespace
