' Compares two solid boundary conditions, tracks which geometry each condition is applied to, and
' builds the summary text shown for it. Each kind of reference (points, segments, sidewalls,
' surface boundaries) is kept as two parallel integer lists, and every add, contains and remove
' method reads or changes both lists at the same index. The stage checks read the per-axis
' Free_Segment and Free_Point boolean lists together with the blnStage flags, and
' IncludeInStagesList builds one flag per stage from them. The display methods work out the axes
' that IsAxisValid admits for the system type, use AreAllSameType to decide between one shared
' text and a per-axis text, and join the per-axis pieces with " / ".
Option Strict Off
Option Explicit On
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Serialization
Imports SYMENIA.Utility
Imports SYMENIA.SVSFEModels.SVSBCSettings.TYPE_ElementMaterialBCCondition

Namespace SVSFEModels
    Partial Public Class GeneralDEF

        ''' <summary>
        ''' Solid model data and boundary condition
        ''' </summary>
        Partial Public Class BC_SOLID

            ''' <summary>
            ''' Returns False at the first difference it finds and True only when every field
            ''' matches. It checks the nine BC_ type fields first, then the nine BCConstant fields,
            ''' then the four stage flags, then the eighteen Free and Disp lists. The argument must
            ''' not be Nothing, because the first line already reads bc.BC_X_S. Applied reference
            ''' lists are not compared, so two conditions on different geometry can still count as
            ''' having the same settings.
            ''' </summary>
            Public Function HasSameSettingsAs(ByVal bc As BC_SOLID) As Boolean
                If bc.BC_X_S <> Me.BC_X_S Then
                    Return False
                End If
                If bc.BC_Y_S <> Me.BC_Y_S Then
                    Return False
                End If
                If bc.BC_Z_S <> Me.BC_Z_S Then
                    Return False
                End If
                If bc.BC_X_P <> Me.BC_X_P Then
                    Return False
                End If
                If bc.BC_Y_P <> Me.BC_Y_P Then
                    Return False
                End If
                If bc.BC_Z_P <> Me.BC_Z_P Then
                    Return False
                End If
                If bc.BC_X_L <> Me.BC_X_L Then
                    Return False
                End If
                If bc.BC_Y_L <> Me.BC_Y_L Then
                    Return False
                End If
                If bc.BC_Z_L <> Me.BC_Z_L Then
                    Return False
                End If

                ' Constants are compared as whole values per axis and per kind (S, P, L), with no
                ' trimming or normalising first.
                If bc.BCConstant_X_S <> Me.BCConstant_X_S Then
                    Return False
                End If
                If bc.BCConstant_Y_S <> Me.BCConstant_Y_S Then
                    Return False
                End If
                If bc.BCConstant_Z_S <> Me.BCConstant_Z_S Then
                    Return False
                End If
                If bc.BCConstant_X_P <> Me.BCConstant_X_P Then
                    Return False
                End If
                If bc.BCConstant_Y_P <> Me.BCConstant_Y_P Then
                    Return False
                End If
                If bc.BCConstant_Z_P <> Me.BCConstant_Z_P Then
                    Return False
                End If
                If bc.BCConstant_X_L <> Me.BCConstant_X_L Then
                    Return False
                End If
                If bc.BCConstant_Y_L <> Me.BCConstant_Y_L Then
                    Return False
                End If
                If bc.BCConstant_Z_L <> Me.BCConstant_Z_L Then
                    Return False
                End If

                ' Stage flags are compared before the stage lists, so two conditions that differ
                ' only in whether staging is on are already unequal here.
                If bc.blnStageSegment <> Me.blnStageSegment Then
                    Return False
                End If
                If bc.blnStageLine <> Me.blnStageLine Then
                    Return False
                End If
                If bc.blnStagePoint <> Me.blnStagePoint Then
                    Return False
                End If
                If bc.blnStageSurface <> Me.blnStageSurface Then
                    Return False
                End If

                ' Lists match only when both are Nothing, or when both exist with the same count
                ' and equal items at each index. A Nothing list and an empty list do not match,
                ' because the Else branch fails whenever exactly one side is Nothing.
                If bc.Free_Segment_X IsNot Nothing AndAlso Me.Free_Segment_X IsNot Nothing Then
                    If bc.Free_Segment_X.Count <> Me.Free_Segment_X.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Segment_X.Count - 1
                            If bc.Free_Segment_X(i) <> Me.Free_Segment_X(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    ' This branch is reached when at least one side is Nothing, so it fails unless
                    ' both are.
                    If bc.Free_Segment_X IsNot Nothing OrElse Me.Free_Segment_X IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Free_Segment_Y IsNot Nothing AndAlso Me.Free_Segment_Y IsNot Nothing Then
                    If bc.Free_Segment_Y.Count <> Me.Free_Segment_Y.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Segment_Y.Count - 1
                            If bc.Free_Segment_Y(i) <> Me.Free_Segment_Y(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Segment_Y IsNot Nothing OrElse Me.Free_Segment_Y IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Free_Segment_Z IsNot Nothing AndAlso Me.Free_Segment_Z IsNot Nothing Then
                    If bc.Free_Segment_Z.Count <> Me.Free_Segment_Z.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Segment_Z.Count - 1
                            If bc.Free_Segment_Z(i) <> Me.Free_Segment_Z(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Segment_Z IsNot Nothing OrElse Me.Free_Segment_Z IsNot Nothing Then
                        Return False
                    End If
                End If

                ' Point stage lists follow the same null, count and item rule as the segment lists
                ' above.
                If bc.Free_Point_X IsNot Nothing AndAlso Me.Free_Point_X IsNot Nothing Then
                    If bc.Free_Point_X.Count <> Me.Free_Point_X.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Point_X.Count - 1
                            If bc.Free_Point_X(i) <> Me.Free_Point_X(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Point_X IsNot Nothing OrElse Me.Free_Point_X IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Free_Point_Y IsNot Nothing AndAlso Me.Free_Point_Y IsNot Nothing Then
                    If bc.Free_Point_Y.Count <> Me.Free_Point_Y.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Point_Y.Count - 1
                            If bc.Free_Point_Y(i) <> Me.Free_Point_Y(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Point_Y IsNot Nothing OrElse Me.Free_Point_Y IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Free_Point_Z IsNot Nothing AndAlso Me.Free_Point_Z IsNot Nothing Then
                    If bc.Free_Point_Z.Count <> Me.Free_Point_Z.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Point_Z.Count - 1
                            If bc.Free_Point_Z(i) <> Me.Free_Point_Z(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Point_Z IsNot Nothing OrElse Me.Free_Point_Z IsNot Nothing Then
                        Return False
                    End If
                End If

                ' Line stage lists follow the same rule. Together with the point and segment
                ' lists, this covers X, Y and Z for each kind.
                If bc.Free_Line_X IsNot Nothing AndAlso Me.Free_Line_X IsNot Nothing Then
                    If bc.Free_Line_X.Count <> Me.Free_Line_X.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Line_X.Count - 1
                            If bc.Free_Line_X(i) <> Me.Free_Line_X(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Line_X IsNot Nothing OrElse Me.Free_Line_X IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Free_Line_Y IsNot Nothing AndAlso Me.Free_Line_Y IsNot Nothing Then
                    If bc.Free_Line_Y.Count <> Me.Free_Line_Y.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Line_Y.Count - 1
                            If bc.Free_Line_Y(i) <> Me.Free_Line_Y(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Line_Y IsNot Nothing OrElse Me.Free_Line_Y IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Free_Line_Z IsNot Nothing AndAlso Me.Free_Line_Z IsNot Nothing Then
                    If bc.Free_Line_Z.Count <> Me.Free_Line_Z.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Free_Line_Z.Count - 1
                            If bc.Free_Line_Z(i) <> Me.Free_Line_Z(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Free_Line_Z IsNot Nothing OrElse Me.Free_Line_Z IsNot Nothing Then
                        Return False
                    End If
                End If
                '--------------------------------------
                If bc.Disp_Segment_X IsNot Nothing AndAlso Me.Disp_Segment_X IsNot Nothing Then
                    ' Displacement lists are compared in the same order and with the same null and
                    ' count rule as the Free lists.
                    If bc.Disp_Segment_X.Count <> Me.Disp_Segment_X.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Segment_X.Count - 1
                            If bc.Disp_Segment_X(i) <> Me.Disp_Segment_X(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Segment_X IsNot Nothing OrElse Me.Disp_Segment_X IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Disp_Segment_Y IsNot Nothing AndAlso Me.Disp_Segment_Y IsNot Nothing Then
                    If bc.Disp_Segment_Y.Count <> Me.Disp_Segment_Y.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Segment_Y.Count - 1
                            If bc.Disp_Segment_Y(i) <> Me.Disp_Segment_Y(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Segment_Y IsNot Nothing OrElse Me.Disp_Segment_Y IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Disp_Segment_Z IsNot Nothing AndAlso Me.Disp_Segment_Z IsNot Nothing Then
                    If bc.Disp_Segment_Z.Count <> Me.Disp_Segment_Z.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Segment_Z.Count - 1
                            If bc.Disp_Segment_Z(i) <> Me.Disp_Segment_Z(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Segment_Z IsNot Nothing OrElse Me.Disp_Segment_Z IsNot Nothing Then
                        Return False
                    End If
                End If

                If bc.Disp_Point_X IsNot Nothing AndAlso Me.Disp_Point_X IsNot Nothing Then
                    If bc.Disp_Point_X.Count <> Me.Disp_Point_X.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Point_X.Count - 1
                            If bc.Disp_Point_X(i) <> Me.Disp_Point_X(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Point_X IsNot Nothing OrElse Me.Disp_Point_X IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Disp_Point_Y IsNot Nothing AndAlso Me.Disp_Point_Y IsNot Nothing Then
                    If bc.Disp_Point_Y.Count <> Me.Disp_Point_Y.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Point_Y.Count - 1
                            If bc.Disp_Point_Y(i) <> Me.Disp_Point_Y(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Point_Y IsNot Nothing OrElse Me.Disp_Point_Y IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Disp_Point_Z IsNot Nothing AndAlso Me.Disp_Point_Z IsNot Nothing Then
                    If bc.Disp_Point_Z.Count <> Me.Disp_Point_Z.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Point_Z.Count - 1
                            If bc.Disp_Point_Z(i) <> Me.Disp_Point_Z(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Point_Z IsNot Nothing OrElse Me.Disp_Point_Z IsNot Nothing Then
                        Return False
                    End If
                End If

                If bc.Disp_Line_X IsNot Nothing AndAlso Me.Disp_Line_X IsNot Nothing Then
                    If bc.Disp_Line_X.Count <> Me.Disp_Line_X.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Line_X.Count - 1
                            If bc.Disp_Line_X(i) <> Me.Disp_Line_X(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Line_X IsNot Nothing OrElse Me.Disp_Line_X IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Disp_Line_Y IsNot Nothing AndAlso Me.Disp_Line_Y IsNot Nothing Then
                    If bc.Disp_Line_Y.Count <> Me.Disp_Line_Y.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Line_Y.Count - 1
                            If bc.Disp_Line_Y(i) <> Me.Disp_Line_Y(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Line_Y IsNot Nothing OrElse Me.Disp_Line_Y IsNot Nothing Then
                        Return False
                    End If
                End If
                If bc.Disp_Line_Z IsNot Nothing AndAlso Me.Disp_Line_Z IsNot Nothing Then
                    If bc.Disp_Line_Z.Count <> Me.Disp_Line_Z.Count Then
                        Return False
                    Else
                        For i As Integer = 0 To bc.Disp_Line_Z.Count - 1
                            If bc.Disp_Line_Z(i) <> Me.Disp_Line_Z(i) Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    If bc.Disp_Line_Z IsNot Nothing OrElse Me.Disp_Line_Z IsNot Nothing Then
                        Return False
                    End If
                End If

                ' Reached only when all nine types, nine constants, four flags and eighteen lists
                ' are equal.
                Return True
            End Function

            ''' <summary>
            ''' Add point 2D
            ''' </summary>
            Public Sub AddReferencePoint2D(ByVal pointID As Integer)
                ' A 2D point is stored with surface ID -1 in the parallel surface list, so both
                ' lists keep the same length. The duplicate check looks at the point ID only. For
                ' example, if (surface 4, point 7) is already stored, AddReferencePoint2D(7) adds
                ' nothing.
                If Not ContainsReferencePoint2D(pointID) Then
                    AppliedPointSurfaceIDs.Add(-1)
                    AppliedPointPointIDs.Add(pointID)
                End If
            End Sub
            ''' <summary>
            ''' Add point 3D, must check with surface arrangement
            ''' </summary>
            Public Sub AddReferencePoint3D(ByVal surfaceID As Integer, ByVal pointID As Integer)
                ' Duplicates are judged on the (surface, point) pair, so the same point can be
                ' stored once for each surface. Storing (-1, 7) after (4, 7) is allowed.
                If Not ContainsReferencePoint3D(surfaceID, pointID) Then
                    AppliedPointSurfaceIDs.Add(surfaceID)
                    AppliedPointPointIDs.Add(pointID)
                End If
            End Sub
            ''' <summary>
            ''' Check point 2D
            ''' </summary>
            Public Function ContainsReferencePoint2D(ByVal pointID As Integer) As Boolean
                ' Scans the point IDs and ignores the surface, so this also matches entries that
                ' were added as 3D references.
                For i As Integer = 0 To AppliedPointPointIDs.Count - 1
                    If AppliedPointPointIDs(i) = pointID Then
                        Return True
                    End If
                Next
                Return False
            End Function
            ''' <summary>
            ''' Check point 3D, must check with surface arrangement
            ''' </summary>
            Public Function ContainsReferencePoint3D(ByVal surfaceID As Integer, ByVal pointID As Integer) As Boolean
                ' Assumes both point lists have the same length. It iterates over the point list
                ' and indexes the surface list with the same i.
                For i As Integer = 0 To AppliedPointPointIDs.Count - 1
                    If AppliedPointSurfaceIDs(i) = surfaceID AndAlso AppliedPointPointIDs(i) = pointID Then
                        Return True
                    End If
                Next
                Return False
            End Function

            ''' <summary>
            ''' Remove the possible indexes of the point 2D as well
            ''' </summary>
            Public Sub RemoveAllReferencePoint(ByVal segmentID As Integer)
                ' Removes every entry with this point ID, whatever its surface, by delegating to
                ' RemoveReferencePoint2D.
                RemoveReferencePoint2D(segmentID)
            End Sub
            ''' <summary>
            ''' Remove point 2D
            ''' </summary>
            Public Sub RemoveReferencePoint2D(ByVal pointID As Integer)
                ' Walks backwards so that RemoveAt never shifts an index still to be visited.
                ' Walking forwards with matches at 2 and 3, removing 2 would move the old 3 into
                ' index 2, and the loop would then go on to 3 and skip it.
                For i As Integer = AppliedPointPointIDs.Count - 1 To 0 Step -1
                    If AppliedPointPointIDs(i) = pointID Then
                        ' Both parallel lists are cut at the same index so that each surface ID
                        ' stays paired with its point ID.
                        AppliedPointSurfaceIDs.RemoveAt(i)
                        AppliedPointPointIDs.RemoveAt(i)
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Remove point 3D
            ''' </summary>
            Public Sub RemoveReferencePoint3D(ByVal surfaceID As Integer, ByVal pointID As Integer)
                ' Removes only entries where both the surface and the point match, walking
                ' backwards for the same index-shift reason as the 2D removal.
                For i As Integer = AppliedPointPointIDs.Count - 1 To 0 Step -1
                    If AppliedPointSurfaceIDs(i) = surfaceID AndAlso AppliedPointPointIDs(i) = pointID Then
                        AppliedPointSurfaceIDs.RemoveAt(i)
                        AppliedPointPointIDs.RemoveAt(i)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Add segment 2D
            ''' </summary>
            Public Sub AddReferenceSegment2D(ByVal segmentID As Integer)
                ' Works like the point version: -1 marks the surface slot, and the duplicate check
                ' looks at the segment ID alone.
                If Not ContainsReferenceSegment2D(segmentID) Then
                    AppliedSegmentSurfaceIDs.Add(-1)
                    AppliedSegmentSegmentIDs.Add(segmentID)
                End If
            End Sub
            ''' <summary>
            ''' Add segment 3D, must check with surface arrangement
            ''' </summary>
            Public Sub AddReferenceSegment3D(ByVal surfaceID As Integer, ByVal segmentID As Integer)
                ' A segment may be stored once for each surface. Only an exact (surface, segment)
                ' pair counts as a duplicate.
                If Not ContainsReferenceSegment3D(surfaceID, segmentID) Then
                    AppliedSegmentSurfaceIDs.Add(surfaceID)
                    AppliedSegmentSegmentIDs.Add(segmentID)
                End If
            End Sub
            ''' <summary>
            ''' Check segment 2D
            ''' </summary>
            Public Function ContainsReferenceSegment2D(ByVal segmentID As Integer) As Boolean
                ' Matches on the segment ID regardless of the surface, so it also reports segments
                ' that were added with a real surface ID.
                For i As Integer = 0 To AppliedSegmentSegmentIDs.Count - 1
                    If AppliedSegmentSegmentIDs(i) = segmentID Then
                        Return True
                    End If
                Next
                Return False
            End Function
            ''' <summary>
            ''' Check segment 3D, must check with surface arrangement
            ''' </summary>
            Public Function ContainsReferenceSegment3D(ByVal surfaceID As Integer, ByVal segmentID As Integer) As Boolean
                ' Requires both lists to line up by index, which the add and remove methods keep
                ' true.
                For i As Integer = 0 To AppliedSegmentSegmentIDs.Count - 1
                    If AppliedSegmentSurfaceIDs(i) = surfaceID AndAlso AppliedSegmentSegmentIDs(i) = segmentID Then
                        Return True
                    End If
                Next
                Return False
            End Function
            ''' <summary>
            ''' Remove the possible indexes of the segment 2D as well
            ''' </summary>
            Public Sub RemoveAllReferenceSegment(ByVal segmentID As Integer)
                ' Removes the segment from every surface it was stored with, through the 2D
                ' removal that ignores surface IDs.
                RemoveReferenceSegment2D(segmentID)
            End Sub
            ''' <summary>
            ''' Remove segment 2D
            ''' </summary>
            Public Sub RemoveReferenceSegment2D(ByVal segmentID As Integer)
                ' Backward iteration keeps the remaining indexes valid while RemoveAt shortens
                ' both lists.
                For i As Integer = AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                    If AppliedSegmentSegmentIDs(i) = segmentID Then
                        AppliedSegmentSurfaceIDs.RemoveAt(i)
                        AppliedSegmentSegmentIDs.RemoveAt(i)
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Remove segment 3D
            ''' </summary>
            Public Sub RemoveReferenceSegment3D(ByVal surfaceID As Integer, ByVal segmentID As Integer)
                ' Only entries matching both IDs go. Other surfaces that still reference the same
                ' segment stay.
                For i As Integer = AppliedSegmentSegmentIDs.Count - 1 To 0 Step -1
                    If AppliedSegmentSurfaceIDs(i) = surfaceID AndAlso AppliedSegmentSegmentIDs(i) = segmentID Then
                        AppliedSegmentSurfaceIDs.RemoveAt(i)
                        AppliedSegmentSegmentIDs.RemoveAt(i)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Add sidewall
            ''' </summary>
            Public Sub AddReferenceSidewall(ByVal surfaceID As Integer, ByVal segmentID As Integer)
                ' The surfaceID argument is stored in the sidewall layer list, which is the list
                ' that ReplaceLayerID and SwapLayerID later rewrite. Duplicates are judged on the
                ' (layer, segment) pair.
                If Not ContainsReferenceSidewall(surfaceID, segmentID) Then
                    AppliedSidewallLayerIDs.Add(surfaceID)
                    AppliedSidewallSegmentIDs.Add(segmentID)
                End If
            End Sub
            ''' <summary>
            ''' Check sidewall
            ''' </summary>
            Public Function ContainsReferenceSidewall(ByVal surfaceID As Integer, ByVal segmentID As Integer) As Boolean
                ' Walks the segment list and reads the layer list at the same index, so the two
                ' must have equal lengths.
                For i As Integer = 0 To AppliedSidewallSegmentIDs.Count - 1
                    If AppliedSidewallLayerIDs(i) = surfaceID _
                        AndAlso AppliedSidewallSegmentIDs(i) = segmentID Then
                        Return True
                    End If
                Next
                Return False
            End Function
            ''' <summary>
            ''' Remove sidewall
            ''' </summary>
            Public Sub RemoveAllReferenceSidewall(ByVal segmentID As Integer)
                ' Removes the segment from every layer. For example, with entries (1, 9), (2, 9)
                ' and (2, 5), removing 9 leaves only (2, 5).
                For i As Integer = AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                    If AppliedSidewallSegmentIDs(i) = segmentID Then
                        AppliedSidewallLayerIDs.RemoveAt(i)
                        AppliedSidewallSegmentIDs.RemoveAt(i)
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Remove sidewall
            ''' </summary>
            Public Sub RemoveReferenceSidewall(ByVal surfaceID As Integer, ByVal segmentID As Integer)
                ' Removes only the matching (layer, segment) pair, again from the end so that the
                ' pending indexes do not move.
                For i As Integer = AppliedSidewallSegmentIDs.Count - 1 To 0 Step -1
                    If AppliedSidewallLayerIDs(i) = surfaceID AndAlso AppliedSidewallSegmentIDs(i) = segmentID Then
                        AppliedSidewallLayerIDs.RemoveAt(i)
                        AppliedSidewallSegmentIDs.RemoveAt(i)
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Add boundary
            ''' </summary>
            Public Sub AddReferenceBoundary(ByVal surfaceID As Integer, ByVal boundaryID As Integer)
                ' Stores the surface and boundary in parallel lists. Adding a pair that already
                ' exists is ignored.
                If Not ContainsReferenceBoundary(surfaceID, boundaryID) Then
                    AppliedSurfaceSurfaceIDs.Add(surfaceID)
                    AppliedSurfaceBoundaryIDs.Add(boundaryID)
                End If
            End Sub
            ''' <summary>
            ''' Check boundary
            ''' </summary>
            Public Function ContainsReferenceBoundary(ByVal surfaceID As Integer, ByVal boundaryID As Integer) As Boolean
                ' A match needs both IDs at the same index. A boundary stored under a different
                ' surface does not count.
                For i As Integer = 0 To AppliedSurfaceSurfaceIDs.Count - 1
                    If AppliedSurfaceSurfaceIDs(i) = surfaceID AndAlso AppliedSurfaceBoundaryIDs(i) = boundaryID Then
                        Return True
                    End If
                Next
                Return False
            End Function
            ''' <summary>
            ''' Remove boundary
            ''' </summary>
            Public Sub RemoveAllReferenceBoundary(ByVal boundaryID As Integer)
                ' Matches on the boundary ID alone, so the boundary is dropped from every surface
                ' it was stored under.
                For i As Integer = AppliedSurfaceSurfaceIDs.Count - 1 To 0 Step -1
                    If AppliedSurfaceBoundaryIDs(i) = boundaryID Then
                        AppliedSurfaceSurfaceIDs.RemoveAt(i)
                        AppliedSurfaceBoundaryIDs.RemoveAt(i)
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Remove boundary
            ''' </summary>
            Public Sub RemoveReferenceBoundary(ByVal surfaceID As Integer, ByVal boundaryID As Integer)
                ' Drops only the exact (surface, boundary) pair, scanning backwards so that
                ' RemoveAt does not skip entries.
                For i As Integer = AppliedSurfaceSurfaceIDs.Count - 1 To 0 Step -1
                    If AppliedSurfaceSurfaceIDs(i) = surfaceID AndAlso AppliedSurfaceBoundaryIDs(i) = boundaryID Then
                        AppliedSurfaceSurfaceIDs.RemoveAt(i)
                        AppliedSurfaceBoundaryIDs.RemoveAt(i)
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Remove all reference
            ''' </summary>
            Public Sub ClearAllReferences()
                ' Empties all eight reference lists. The BC settings, constants and stage lists
                ' are not touched.
                Me.AppliedPointSurfaceIDs.Clear()
                Me.AppliedPointPointIDs.Clear()
                Me.AppliedSegmentSurfaceIDs.Clear()
                Me.AppliedSegmentSegmentIDs.Clear()
                Me.AppliedSidewallSegmentIDs.Clear()
                Me.AppliedSidewallLayerIDs.Clear()
                Me.AppliedSurfaceSurfaceIDs.Clear()
                Me.AppliedSurfaceBoundaryIDs.Clear()
            End Sub
            ''' <summary>
            ''' Replace
            ''' </summary>
            Public Sub ReplaceSurfaceID(ByVal oldSurfaceID As Integer, ByVal newSurfaceID As Integer)
                ' Rewrites surface IDs in the point, segment and surface-boundary references.
                ' Sidewall entries hold layer IDs and are left to ReplaceLayerID. Passing -1 as
                ' the old ID would also rewrite the -1 placeholders stored by the 2D add methods.
                For i As Integer = 0 To Me.AppliedPointPointIDs.Count - 1
                    If Me.AppliedPointSurfaceIDs(i) = oldSurfaceID Then
                        Me.AppliedPointSurfaceIDs(i) = newSurfaceID
                    End If
                Next
                ' The loop bound comes from the segment ID list, but the surface list is indexed,
                ' so the two lists must be the same length.
                For i As Integer = 0 To Me.AppliedSegmentSegmentIDs.Count - 1
                    If Me.AppliedSegmentSurfaceIDs(i) = oldSurfaceID Then
                        Me.AppliedSegmentSurfaceIDs(i) = newSurfaceID
                    End If
                Next
                ' Only the surface side of the boundary pairs is rewritten. Boundary IDs stay as
                ' they are.
                For i As Integer = 0 To Me.AppliedSurfaceSurfaceIDs.Count - 1
                    If Me.AppliedSurfaceSurfaceIDs(i) = oldSurfaceID Then
                        Me.AppliedSurfaceSurfaceIDs(i) = newSurfaceID
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Swap
            ''' </summary>
            Public Sub SwapSurfaceID(ByVal surfaceID1 As Integer, ByVal surfaceID2 As Integer)
                ' Swapping goes through a third value, so that IDs already changed in one pass are
                ' not changed back in the next. This works only while the temporary ID is absent
                ' from the lists.
                Const tempID As Integer = -17 'an ID that should not appear anywhere in the system
                ' Worked example with 3 and 5: first 3 becomes -17, then 5 becomes 3, then -17
                ' becomes 5. Entries that held 3 end as 5 and entries that held 5 end as 3.
                Me.ReplaceSurfaceID(surfaceID1, tempID)
                Me.ReplaceSurfaceID(surfaceID2, surfaceID1)
                Me.ReplaceSurfaceID(tempID, surfaceID2)
            End Sub
            ''' <summary>
            ''' Replace
            ''' </summary>
            Public Sub ReplaceLayerID(ByVal oldLayerID As Integer, ByVal newLayerID As Integer)
                ' Changes only the sidewall layer list. Point, segment and boundary references are
                ' left unchanged.
                For i As Integer = 0 To Me.AppliedSidewallSegmentIDs.Count - 1
                    If Me.AppliedSidewallLayerIDs(i) = oldLayerID Then
                        Me.AppliedSidewallLayerIDs(i) = newLayerID
                    End If
                Next
            End Sub
            ''' <summary>
            ''' Swap
            ''' </summary>
            Public Sub SwapLayerID(ByVal LayerID1 As Integer, ByVal LayerID2 As Integer)
                ' Uses the same three-step rotation through the temporary ID as SwapSurfaceID,
                ' applied to sidewall layers.
                Const tempID As Integer = -17 'an ID that should not appear anywhere in the system
                Me.ReplaceLayerID(LayerID1, tempID)
                Me.ReplaceLayerID(LayerID2, LayerID1)
                Me.ReplaceLayerID(tempID, LayerID2)
            End Sub

            ''' <summary>
            ''' Tells whether an axis index (0, 1 or 2) takes part for the given system type. The
            ''' per-axis loops in the comparison and display methods use it to skip axes that do not
            ''' apply.
            ''' </summary>
            Private Function IsAxisValid(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer, Optional ByVal isLine As Boolean = False) As Boolean
                Select Case theSystemType
                    Case SYSTEM_TYPE.THREE_DIMMENSION
                        If (Not isSegment) AndAlso axis = 2 AndAlso isLine = False AndAlso axis <> 2 Then Return False
                    ' A vertical one-dimension system admits only axis 1, and a horizontal one
                    ' admits only axis 0, so every pairwise comparison in AreAllSameType is
                    ' skipped for them.
                    Case SYSTEM_TYPE.ONE_DIMENSION_V
                        If axis <> 1 Then Return False
                    Case SYSTEM_TYPE.ONE_DIMENSION_H
                        If axis <> 0 Then Return False
                    ' Every other system type admits axes 0 and 1 and rejects axis 2.
                    Case Else
                        If axis = 2 Then Return False
                End Select
                Return True
            End Function

            ' Check if all bc settings are the same, e.g., Free for all axes.
            Public Function AreAllSameType(ByVal theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As Boolean

                ' If all entries are same
                If IsAxisValid(theSystemType, isSegment, 0, isLine) AndAlso IsAxisValid(theSystemType, isSegment, 1, isLine) AndAlso
                   Me(isSegment, 0, isLine) <> Me(isSegment, 1, isLine) Then Return False

                ' Each pair of axes is compared only when IsAxisValid admits both. For example, a
                ' system that rejects axis 2 reduces the check to axes 0 and 1, and a
                ' one-dimension system admits a single axis, so no pair is checked and the result
                ' is True.
                If IsAxisValid(theSystemType, isSegment, 0, isLine) AndAlso IsAxisValid(theSystemType, isSegment, 2, isLine) AndAlso
                   Me(isSegment, 0, isLine) <> Me(isSegment, 2, isLine) Then Return False

                If IsAxisValid(theSystemType, isSegment, 1, isLine) AndAlso IsAxisValid(theSystemType, isSegment, 2, isLine) AndAlso
                   Me(isSegment, 1, isLine) <> Me(isSegment, 2, isLine) Then Return False

                ' Reached when no admitted pair differs, which includes the case where fewer than
                ' two axes are admitted.
                Return True
            End Function
            ''' <summary>
            ''' True when the id is one of the surfaces or surface boundaries this BC is applied to.
            ''' </summary>
            Public Function IsUsedBy(ByVal surfaceOrBoundaryID As Integer) As Boolean
                ' A single ID is looked up in both the surface list and the boundary list, so a
                ' match in either list returns True.
                Return AppliedSurfaceSurfaceIDs.Contains(surfaceOrBoundaryID) OrElse AppliedSurfaceBoundaryIDs.Contains(surfaceOrBoundaryID)
            End Function

            ''' <summary>
            ''' True when any axis of the segment or point setting is considered in this stage.
            ''' </summary>
            Public Function IsInStage(ByVal stageIndex As Integer) As Boolean
                ' A stage counts when any of the three axes passes either the segment test or the
                ' point test. Line lists are not consulted.
                For axis As Integer = 0 To 2
                    If IsSegmentInStage(stageIndex, axis) OrElse IsPointInStage(stageIndex, axis) Then Return True
                Next
                Return False
            End Function

            ''' <summary>
            ''' One flag per stage held in the staged axis lists (at least one).
            ''' </summary>
            Public ReadOnly Property IncludeInStagesList As List(Of Boolean)
                Get
                    ' Starts at 1, so the result always has at least one entry, even when every
                    ' list is Nothing or empty.
                    Dim n As Integer = 1
                    ' Only the six Free segment and point lists set the stage count. The line
                    ' lists and the displacement lists do not.
                    For Each l As List(Of Boolean) In {Free_Segment_X, Free_Segment_Y, Free_Segment_Z, Free_Point_X, Free_Point_Y, Free_Point_Z}
                        If l IsNot Nothing Then n = Math.Max(n, l.Count)
                    Next
                    ' Example: Free_Segment_X holds 3 items and the other five lists are Nothing,
                    ' so n is 3 and the result is IsInStage(0), IsInStage(1), IsInStage(2). If
                    ' blnStageSegment is False, all three are True.
                    Return Enumerable.Range(0, n).Select(Function(i) IsInStage(i)).ToList()
                End Get
            End Property

            ''' <summary>
            ''' Dispatches to the 2D segment check when isSegment is True and to the 2D point check
            ''' otherwise. The same ID argument is treated as a point ID in the second case.
            ''' </summary>
            Public Function ContainRefSegment(ByVal segmentID As Integer, ByVal isSegment As Boolean, ByVal treatZeroFluxAsUnassigned As Boolean) As Boolean
                If isSegment Then Return ContainsReferenceSegment2D(segmentID)
                Return ContainsReferencePoint2D(segmentID)
            End Function

            ''' <summary>
            ''' Delegates to the sidewall pair check, which matches on both the layer and the
            ''' segment.
            ''' </summary>
            Public Function ContainRefSidewall(ByVal surfaceID As Integer, ByVal segmentID As Integer, ByVal treatZeroFluxAsUnassigned As Boolean) As Boolean
                Return ContainsReferenceSidewall(surfaceID, segmentID)
            End Function

            ''' <summary>
            ''' Delegates to the 3D point check, so only an exact (surface, point) pair matches.
            ''' </summary>
            Public Function ContainRefPoint(ByVal surfaceID As Integer, ByVal pointID As Integer, ByVal treatZeroFluxAsUnassigned As Boolean) As Boolean
                Return ContainsReferencePoint3D(surfaceID, pointID)
            End Function

            ''' <summary>
            ''' Check if a segment is considered in this stage
            ''' </summary>
            Public Function IsSegmentInStage(ByVal stageIndex As Integer, ByVal axis As Integer) As Boolean
                ' Axis 0 maps to X and axis 1 maps to Y. Every other value, not only 2, falls
                ' through to Z.
                Dim theList As List(Of Boolean)
                Select Case axis
                    Case 0
                        theList = Me.Free_Segment_X
                    Case 1
                        theList = Me.Free_Segment_Y
                    Case Else
                        theList = Me.Free_Segment_Z
                End Select
                ' When segment staging is off, every stage counts. When it is on, a stage counts
                ' only when the list has an entry for that index and the entry is False. For
                ' example, with [True, False], stage 0 returns False, stage 1 returns True, and
                ' stage 2 returns False because it is out of range.
                Return (Me.blnStageSegment = False OrElse (theList IsNot Nothing AndAlso theList.Count > stageIndex AndAlso theList(stageIndex) = False))
            End Function
            ''' <summary>
            ''' Check if a point is considered in this stage
            ''' </summary>
            Public Function IsPointInStage(ByVal stageIndex As Integer, ByVal axis As Integer) As Boolean
                ' Uses the same axis mapping as the segment version, with any index other than 0
                ' or 1 reading the Z list.
                Dim theList As List(Of Boolean)
                Select Case axis
                    Case 0
                        theList = Me.Free_Point_X
                    Case 1
                        theList = Me.Free_Point_Y
                    Case Else
                        theList = Me.Free_Point_Z
                End Select
                ' Follows the same rule with blnStagePoint. A Nothing list or a short list makes
                ' the stage count only when staging is off.
                Return (Me.blnStagePoint = False OrElse (theList IsNot Nothing AndAlso theList.Count > stageIndex AndAlso theList(stageIndex) = False))
            End Function

            ''' <summary>
            ''' Gives one name when all admitted axes share a type, and otherwise joins the names of
            ''' the admitted axes with " / " in X, Y, Z order.
            ''' </summary>
            Public Function DisplayName(ByVal theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As String
                ' In the shared case, the name comes from axis 0 when the system admits it, and
                ' from axis 1 otherwise. This fits a vertical one-dimension system, which admits
                ' only axis 1.
                If AreAllSameType(theSystemType, isSegment, isLine) Then
                    If IsAxisValid(theSystemType, isSegment, 0, False) Then
                        Return DisplayName(isSegment, 0, isLine)
                    End If
                    Return DisplayName(isSegment, 1, isLine)
                Else
                    ' Example for a system that rejects axis 2, with two different types: the
                    ' result is the axis 0 name, " / ", then the axis 1 name.
                    Dim s As String = ""

                    If IsAxisValid(theSystemType, isSegment, 0, isLine) Then
                        s = DisplayName(isSegment, 0, isLine)
                    End If
                    If IsAxisValid(theSystemType, isSegment, 1, isLine) Then
                        ' The separator is added whenever text already exists, even when the next
                        ' name turns out to be empty.
                        If s <> "" Then s &= " / "
                        s &= DisplayName(isSegment, 1, isLine)
                    End If
                    If IsAxisValid(theSystemType, isSegment, 2, isLine) Then
                        If s <> "" Then s &= " / "
                        s &= DisplayName(isSegment, 2, isLine)
                    End If
                    Return s
                End If
            End Function
            ''' <summary>
            ''' Looks up the product display name for this axis type, then replaces it with a fixed
            ''' label when the type is displacement.
            ''' </summary>
            Public Function DisplayName(ByVal isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As String
                Dim theDisplayName As String = ""
                ' The name is looked up for the solid product and the type returned by the BCType
                ' member for this kind and axis.
                theDisplayName = SVSBCSettings.ProductBCDisplayName(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, Me.BCType(isSegment, axis, isLine))
                If Me.BCType(isSegment, axis, isLine) = SVSBCSettings.BC_TYPE_SVSolid.DISPLACEMENT Then
                    theDisplayName = "Displacement"
                End If

                Return theDisplayName
            End Function

            ''' <summary>
            ''' The unit type depends on the product, this axis type, the segment flag and the
            ''' system type of the given data source.
            ''' </summary>
            Public Function DisplayUnitType(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal isSegment As Boolean, axis As Integer, Optional isLine As Boolean = False) As String
                Return SVSBCSettings.ProductBCUnitType(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID,
                                                       Me.BCType(isSegment, axis, isLine),
                                                       isSegment, svDataSource.SystemType)
            End Function
            ''' <summary>
            ''' Get the display units
            ''' </summary>
            ''' <param name="theBNIndex">if > -1, get the current value of the b-t index wrt free ends, if = -1 show bn-t</param>
            Public Function DisplayUnits(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal isSegment As Boolean, theBNIndex As Integer, Optional isLine As Boolean = False) As String
                ' Mirrors the display-name logic, but gets the system type from the data source
                ' and passes the b-n index through to each per-axis call.
                If AreAllSameType(svDataSource.SystemType, isSegment, isLine) Then
                    If IsAxisValid(svDataSource.SystemType, isSegment, 0, False) Then
                        Return Me.DisplayUnits(svDataSource, isSegment, 0, theBNIndex, isLine)
                    End If
                    Return Me.DisplayUnits(svDataSource, isSegment, 1, theBNIndex, isLine)
                Else
                    Dim s As String = ""
                    If IsAxisValid(svDataSource.SystemType, isSegment, 0, False) Then
                        s = Me.DisplayUnits(svDataSource, isSegment, 0, theBNIndex, isLine)
                    End If
                    If IsAxisValid(svDataSource.SystemType, isSegment, 1, False) Then
                        ' Unlike the display names, this adds " / " only when both the text so far
                        ' and the next axis unit are non-empty. For example, units "kN", "" and
                        ' "kN" give "kN / kN", not "kN /  / kN".
                        If (s <> "" AndAlso Me.DisplayUnits(svDataSource, isSegment, 1, theBNIndex, isLine) <> "") Then s &= " / "
                        s &= Me.DisplayUnits(svDataSource, isSegment, 1, theBNIndex, isLine)
                    End If
                    If IsAxisValid(svDataSource.SystemType, isSegment, 2, False) Then
                        If (s <> "" AndAlso Me.DisplayUnits(svDataSource, isSegment, 2, theBNIndex, isLine) <> "") Then s &= " / "
                        s &= Me.DisplayUnits(svDataSource, isSegment, 2, theBNIndex, isLine)
                    End If
                    Return s
                End If
            End Function
            ''' <summary>
            ''' Per-axis units come from the product unit table, using this axis type, the b-n index
            ''' and the segment flag.
            ''' </summary>
            Public Function DisplayUnits(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal isSegment As Boolean, axis As Integer, theBNIndex As Integer, Optional isLine As Boolean = False) As String
                Return SVSBCSettings.ProductBCDisplayUnits(svDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID,
                                                           Me.BCType(isSegment, axis, isLine),
                                                           theBNIndex, isSegment)
            End Function

            ''' <summary>
            ''' Collects constants only for axes that the system admits and that need an expression,
            ''' skipping the others entirely.
            ''' </summary>
            Public Function DisplayExpression(ByVal theSystemType As SYSTEM_TYPE, isSegment As Boolean, Optional isLine As Boolean = False) As String
                Dim theExpression As String = ""
                ' The axis 0 value starts the text. Later axes append to it and add a separator
                ' only when both sides are non-empty.
                If IsAxisValid(theSystemType, isSegment, 0, isLine) AndAlso Me.ExpressionRequired(theSystemType, isSegment, 0, isLine) Then
                    theExpression = Me.BCConstant(theSystemType, isSegment, 0, isLine)
                End If
                If IsAxisValid(theSystemType, isSegment, 1, isLine) AndAlso Me.ExpressionRequired(theSystemType, isSegment, 1, isLine) Then
                    ' When the axis 0 constant is empty, the axis 1 constant becomes the start of
                    ' the text without a leading separator.
                    If theExpression <> "" AndAlso Me.BCConstant(theSystemType, isSegment, 1, isLine) <> "" Then theExpression &= " / "
                    theExpression &= Me.BCConstant(theSystemType, isSegment, 1, isLine)
                End If
                If IsAxisValid(theSystemType, isSegment, 2, isLine) AndAlso Me.ExpressionRequired(theSystemType, isSegment, 2, isLine) Then
                    If theExpression <> "" AndAlso Me.BCConstant(theSystemType, isSegment, 2, isLine) <> "" Then theExpression &= " / "
                    theExpression &= Me.BCConstant(theSystemType, isSegment, 2, isLine)
                End If
                ' Turns every carriage return and line feed into a space so that a multi-line
                ' expression shows on one line. For example, a value with a CR LF pair between "a"
                ' and "b" becomes "a  b" with two spaces.
                Return theExpression.Replace(ControlChars.Cr, " "c).Replace(ControlChars.Lf, " "c)
            End Function

        End Class

    End Class
End Namespace
