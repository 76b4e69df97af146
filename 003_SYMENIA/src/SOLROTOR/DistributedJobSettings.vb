' Turns the user's chosen slip-surface search method into analysis settings on a
' SYMENIAFrontEndModelSource. SearchMethods (2D) and SearchMethods3d each hold one configured
' instance of every method class of their kind. ApplySelectedMethod picks one instance by
' SelectedMethod and calls its Apply, which writes the slip type, the search method and that
' method's parameters into GlobalModelSettings.SlopeAnalysisSettings, slpSlope2D or slpSlope3D.
' The caller then overlays its shared flags. The 3D methods take their X search window from
' GetXLimits, which is measured from the child's rotation origin. The entry-and-exit variants
' split that range around the child's point, leaving a gap on each side.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec.Extensions


Namespace SOLROTOR

    <Serializable>
    Public Class SearchMethods
        ''' <summary>
        ''' Default selection when nothing else is chosen; each enum value maps to exactly one of
        ''' the instances below.
        ''' </summary>
        Public SelectedMethod As SearchMethod = SearchMethod.CuckooNonCirc
        Public CuckooSearch As New CuckooSearch
        Public SlopeSearch As New SlopeSearch
        Public PathSearch As New PathSearch
        Public GrecoMethod As New GrecoMethod
        Public EntryExit As New EntryExit
        Public Optimize As Boolean = False

        ''' <summary>
        ''' An unlisted enum value throws before any setting is written. Optimize is written after
        ''' the method's Apply, so this object's flag replaces whatever the method may have set.
        ''' </summary>
        Public Sub ApplySelectedMethod(dataSource As SYMENIAFrontEndModelSource)
            Dim method As ISearchMethod
            Select Case SelectedMethod
                Case SearchMethod.CuckooNonCirc : method = CuckooSearch
                Case SearchMethod.SlopeSearch : method = SlopeSearch
                Case SearchMethod.PathSearch : method = PathSearch
                Case SearchMethod.GrecoMethod : method = GrecoMethod
                Case SearchMethod.EntryExit : method = EntryExit
                Case Else : Throw New Exception("Unhandled search method")
            End Select
            method.Apply(dataSource)
            dataSource.GlobalModelSettings.SlopeAnalysisSettings.blnOptimize = Optimize
        End Sub

        ''' <summary>
        ''' Gives a display label and falls back to "Unknown" instead of throwing, unlike
        ''' ApplySelectedMethod for the same input.
        ''' </summary>
        Public Shared Function GetSearchMethodDescription(searchMethod As SearchMethod) As String
            Select Case searchMethod
                Case SearchMethod.CuckooNonCirc
                    Return "Cuckoo Search (non-circular)"
                Case SearchMethod.SlopeSearch
                    Return "Slope Search (circular)"
                Case SearchMethod.PathSearch
                    Return "Path Search (non-circular)"
                Case SearchMethod.GrecoMethod
                    Return "Greco Method (non-circular)"
                Case SearchMethod.EntryExit
                    Return "Entry and Exit (circular)"
                Case Else
                    Return "Unknown"
            End Select
        End Function

    End Class


    <Serializable>
    Public Class SearchMethods3d
        Public SelectedMethod As SearchMethod3d = SearchMethod3d.Cuckoo
        Public SlopeSearch As New SlopeSearch3d
        Public Cuckoo As New CuckooSearch3d
        Public EntryExit As New EntryExit3d
        Public Optimize As Boolean = False
        ''' <summary>
        ''' Copied to IterationsMult3d on every apply, with no range check.
        ''' </summary>
        Public OptimizationMultiplier As Integer = 5
        Public HybridEllip As Boolean = True
        ''' <summary>
        ''' Nullable so that Nothing leaves the model's existing BeddingsShapeMass value untouched.
        ''' </summary>
        Public BeddingsAugmentShape As Boolean?
        ''' <summary>
        ''' Holds the Key values of general surfaces to switch off; it is matched against each
        ''' surface's Key.
        ''' </summary>
        Public DisabledWeakSurfs As New List(Of Integer)
        ''' <summary>
        ''' Copied to ForceAoA even when it is Nothing, so an unset value clears any earlier forced
        ''' angle.
        ''' </summary>
        Public ForcedAOA As Double?

        Public Sub ApplySelectedMethod(dataSource As SYMENIAFrontEndModelSource)
            Dim method As ISearchMethod
            Select Case SelectedMethod
                Case SearchMethod3d.SlopeSearch : method = SlopeSearch
                Case SearchMethod3d.Cuckoo : method = Cuckoo
                Case SearchMethod3d.EntryExit : method = EntryExit
                Case Else : Throw New Exception("Unhandled search method")
            End Select
            method.Apply(dataSource)
            ' These overlays run after the method's Apply and therefore take precedence over it.
            dataSource.GlobalModelSettings.SlopeAnalysisSettings.EnableHybridEllipsoid = HybridEllip
            dataSource.GlobalModelSettings.SlopeAnalysisSettings.blnOptimize = Optimize
            dataSource.GlobalModelSettings.SlopeAnalysisSettings.IterationsMult3d = OptimizationMultiplier
            If BeddingsAugmentShape.HasValue Then dataSource.GlobalModelSettings.SlopeAnalysisSettings.BeddingsShapeMass = BeddingsAugmentShape.Value
            dataSource.GlobalModelSettings.SlopeAnalysisSettings.ForceAoA = ForcedAOA
            ' An empty list leaves every surface's Enabled flag as it was. A non-empty list
            ' rewrites the flag on every surface, so surfaces disabled earlier but not listed here
            ' are switched back on.
            If DisabledWeakSurfs.IsNullOrEmpty = False Then
                For m As Integer = 0 To dataSource.slpSlope3D.Specified_GeneralSurfaceList.Count - 1
                    dataSource.slpSlope3D.Specified_GeneralSurfaceList(m).Enabled = Not DisabledWeakSurfs.Contains(dataSource.slpSlope3D.Specified_GeneralSurfaceList(m).Key)
                Next
            End If
        End Sub

        Public Shared Function GetSearchMethodDescription(searchMethod As SearchMethod3d) As String
            Select Case searchMethod
                Case SearchMethod3d.Cuckoo : Return "Cuckoo Search"
                Case SearchMethod3d.SlopeSearch : Return "Slope Search"
                Case SearchMethod3d.EntryExit : Return "Entry and Exit"
                Case Else : Return "Unknown"
            End Select
        End Function

    End Class


    <Serializable>
    Public Class SlopeSearch
        Implements ISearchMethod

        ''' <summary>
        ''' Copied to NumberofSurfaces.
        ''' </summary>
        Public NumSurfaces As Integer = 1000
        Public InitialUpperAngle As Double? = Nothing
        Public InitialLowerAngle As Double? = Nothing

        ''' <summary>
        ''' InitialAngleAtToe is replaced by a fresh object on each call, so bounds left over from
        ''' an earlier apply do not survive. Each bound is switched on only when its nullable field
        ''' has a value.
        ''' </summary>
        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            With dataSource.GlobalModelSettings.SlopeAnalysisSettings
                .SlipSurfaceType = Constant.SLIP_TYPE.Circular
                .SearchMethod = Constant.SEARCH_METHOD.SlopeSearch
                .NumberofSurfaces = NumSurfaces
                .InitialAngleAtToe = New Slope_DEF.InitialAngleAtToe
                If InitialLowerAngle.HasValue Then
                    .InitialAngleAtToe.AngleLower = InitialLowerAngle.Value
                    .InitialAngleAtToe.blnUseAngleLower = True
                Else
                    .InitialAngleAtToe.blnUseAngleLower = False
                End If
                If InitialUpperAngle.HasValue Then
                    .InitialAngleAtToe.AngleUpper = InitialUpperAngle.Value
                    .InitialAngleAtToe.blnUseAngleUpper = True
                Else
                    .InitialAngleAtToe.blnUseAngleUpper = False
                End If
            End With
        End Sub
    End Class


    <Serializable>
    Public Class PathSearch
        Implements ISearchMethod

        Public NumSurfaces As Integer = 1000
        Public InitialUpperAngle As Double? = Nothing
        Public InitialLowerAngle As Double? = Nothing
        ''' <summary>
        ''' Nothing switches segment length off; a value sets it and switches it on.
        ''' </summary>
        Public SegmentLength As Double? = Nothing

        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            With dataSource.GlobalModelSettings.SlopeAnalysisSettings
                .SlipSurfaceType = Constant.SLIP_TYPE.NonCircular
                .SearchMethod = Constant.SEARCH_METHOD.PathSearch
                .NumberofSurfaces = NumSurfaces
                .InitialAngleAtToe = New Slope_DEF.InitialAngleAtToe
                If InitialLowerAngle.HasValue Then
                    .InitialAngleAtToe.AngleLower = InitialLowerAngle.Value
                    .InitialAngleAtToe.blnUseAngleLower = True
                Else
                    .InitialAngleAtToe.blnUseAngleLower = False
                End If
                If InitialUpperAngle.HasValue Then
                    .InitialAngleAtToe.AngleUpper = InitialUpperAngle.Value
                    .InitialAngleAtToe.blnUseAngleUpper = True
                Else
                    .InitialAngleAtToe.blnUseAngleUpper = False
                End If
                If SegmentLength.HasValue Then
                    .SegmentLength = SegmentLength.Value
                    .blnUseSegmentLength = True
                Else
                    .blnUseSegmentLength = False
                End If
            End With
        End Sub
    End Class


    <Serializable>
    Public Class GrecoMethod
        Implements ISearchMethod

        ''' <summary>
        ''' Sets only the slip type and the method; every other analysis parameter keeps whatever
        ''' value it already had.
        ''' </summary>
        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            With dataSource.GlobalModelSettings.SlopeAnalysisSettings
                .SlipSurfaceType = Constant.SLIP_TYPE.NonCircular
                .SearchMethod = Constant.SEARCH_METHOD.GrecoMethod
            End With
        End Sub
    End Class


    <Serializable>
    Public Class CuckooSearch
        Implements ISearchMethod

        ''' <summary>
        ''' Becomes nNodes of the cuckoo search.
        ''' </summary>
        Public NumVerts As Integer = 10
        Public NumIterations As Integer = 800

        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            With dataSource.GlobalModelSettings.SlopeAnalysisSettings
                .SlipSurfaceType = Constant.SLIP_TYPE.NonCircular
                .SearchMethod = Constant.SEARCH_METHOD.CuckooSearch_NonCircular
                ' The iteration budget is spread over 25 nests by integer division. For example,
                ' 800 gives 32 iterations, 810 also gives 32, and any value below 25 gives 0.
                .cuckooSearch = New Slope_DEF.Cuckoo_Search With {
                    .nNodes = NumVerts,
                    .nTotalNests = 25,
                    .nIterTotal = NumIterations \ 25
                }
            End With
        End Sub
    End Class


    <Serializable>
    Public Class EntryExit
        Implements ISearchMethod

        Public PositionIncrements As Integer = 8
        Public RadiusIncrements As Integer = 8
        ''' <summary>
        ''' NaN marks an unset gap; EffectiveGap treats it as 0 when the default gap is not used.
        ''' </summary>
        Public GapWidth As Double = Double.NaN
        Public GapWidthToe As Double = Double.NaN
        Public UseDefaultGap As Boolean = True

        ''' <summary>
        ''' With UseDefaultGap set, both gap fields are ignored and the result is a third of one
        ''' position step across the rotation limits. For example, LeftWidth 40, RightWidth 80 and
        ''' PositionIncrements 8 give |120/8|·0.33 = 4.95. Otherwise the explicit toe or entry gap
        ''' is returned.
        ''' </summary>
        Public Function EffectiveGap(slipEnt As SlipPlane, toe As Boolean) As Double
            Dim sl = slipEnt.LimitsForMainRotation
            Dim gap = If(toe, GapWidthToe, GapWidth)
            If gap.IsNaN Then gap = 0
            If UseDefaultGap = False Then Return gap
            Return Math.Abs((sl.LeftWidth + sl.RightWidth) / PositionIncrements) * 0.33
        End Function

        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            With dataSource.GlobalModelSettings.SlopeAnalysisSettings
                .SlipSurfaceType = Constant.SLIP_TYPE.Circular
                .SearchMethod = Constant.SEARCH_METHOD.EntryAndExit

                Dim lineEntry As Slope_DEF.EntryExitRangeLine = InitLine()
                Dim lineExit As Slope_DEF.EntryExitRangeLine = InitLine()
                ' Both gaps come from the child's slip entity. For a right-to-left slope the gaps
                ' are exchanged here and the two lines trade roles further down.
                Dim gapEnt = EffectiveGap(dataSource.SolrotorChildInfo.SlipEntity, False)
                Dim gapToe = EffectiveGap(dataSource.SolrotorChildInfo.SlipEntity, True)
                If dataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Right_To_Left Then gapEnt.SwapWith(gapToe)

                ' The left-hand line starts at the slope limit's left first point and stops gapEnt
                ' short of the child point. Only the X of its right end is set.
                lineEntry.leftPoint = dataSource.slpSlope2D.SlopeLimit.firstPtL
                lineEntry.rightPoint.X = dataSource.SolrotorChildInfo.Point2d.X - gapEnt

                ' The right-hand line starts gapToe past the child point and runs to the slope
                ' limit's right first point, leaving an untouched band around the point.
                lineExit.leftPoint.X = dataSource.SolrotorChildInfo.Point2d.X + gapToe
                lineExit.rightPoint = dataSource.slpSlope2D.SlopeLimit.firstPtR

                With dataSource.slpSlope2D
                    ' For left-to-right slopes the left line is the entry. Otherwise the left line
                    ' becomes the exit and the right line the entry.
                    If dataSource.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                        .SlipSurfaceEntryLine = lineEntry
                        .SlipSurfaceExitLine = lineExit
                    Else
                        .SlipSurfaceEntryLine = lineExit
                        .SlipSurfaceExitLine = lineEntry
                    End If
                    .slipSurfaceRangeRadiusIncr = RadiusIncrements
                End With

                ' Validation runs only after both lines and the radius increment are stored, so it
                ' sees the complete configuration.
                dataSource.ValidateEntryAndExit2D()

            End With
        End Sub

        ''' <summary>
        ''' Both lines are range-type and use PositionIncrements as their step count.
        ''' </summary>
        Private Function InitLine() As Slope_DEF.EntryExitRangeLine
            Return New Slope_DEF.EntryExitRangeLine With {.RangeType = Constant.ENTRYEXIT_TYPE.Range,
                .LineIncrement = Me.PositionIncrements}
        End Function
    End Class


    <Serializable>
    Public Class SlopeSearch3d
        Implements ISearchMethod

        Public NumSurfaces As Integer = 1000
        Public InitialUpperAngle As Double? = Nothing
        Public InitialLowerAngle As Double? = Nothing
        ''' <summary>
        ''' Copied into the 3D slope search's aspect-ratio bounds.
        ''' </summary>
        Public MinAspectRatio As Double = 0.6
        Public MaxAspectRatio As Double = 3

        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            Dim sas As AnalysisSettings = dataSource.GlobalModelSettings.SlopeAnalysisSettings
            With sas
                .SlipSurfaceType = Constant.SLIP_TYPE.Circular
                .SearchMethod = Constant.SEARCH_METHOD.SlopeSearch3D
                .NumberofSurfaces = NumSurfaces
                ' As in the 2D search, the toe angles are rebuilt each call, and each bound is
                ' switched on only when its value is present.
                .InitialAngleAtToe = New Slope_DEF.InitialAngleAtToe
                If InitialLowerAngle.HasValue Then
                    .InitialAngleAtToe.AngleLower = InitialLowerAngle.Value
                    .InitialAngleAtToe.blnUseAngleLower = True
                Else
                    .InitialAngleAtToe.blnUseAngleLower = False
                End If
                If InitialUpperAngle.HasValue Then
                    .InitialAngleAtToe.AngleUpper = InitialUpperAngle.Value
                    .InitialAngleAtToe.blnUseAngleUpper = True
                Else
                    .InitialAngleAtToe.blnUseAngleUpper = False
                End If

                ' The X window comes from the crest and toe distances around the rotation origin
                ' (see GetXLimits).
                Dim xLimits = GetXLimits(sas, dataSource.SolrotorChildInfo)

                Dim ss3d As New Slope_DEF.Slope_Search_3D
                ss3d.leftPoint.X = xLimits.Item1
                ss3d.rightPoint.X = xLimits.Item2
                ss3d.minAspectRatio = MinAspectRatio
                ss3d.maxAspectRatio = MaxAspectRatio
                ' Ymin and Ymax are both the slope direction start point's Y, so the search
                ' collapses to a single Y value.
                ss3d.Ymin = .slopeDirectionStartPoint.Y
                ss3d.Ymax = .slopeDirectionStartPoint.Y
                dataSource.slpSlope3D.SlopeSearch = ss3d

            End With
        End Sub
    End Class


    <Serializable>
    Public Class CuckooSearch3d
        Implements ISearchMethod

        Public NumIterations As Integer = 800
        Public YSpread As Double? = Nothing

        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            Dim sas As AnalysisSettings = dataSource.GlobalModelSettings.SlopeAnalysisSettings
            With sas
                .SlipSurfaceType = Constant.SLIP_TYPE.Circular
                .SearchMethod = Constant.SEARCH_METHOD.CuckooSearch_Ellipsoid
                ' The user-specified Y flag is set because yMin and yMax are filled in just below.
                ' The iterations are split over 25 nests exactly as in the 2D cuckoo search.
                .cuckooSearch = New Slope_DEF.Cuckoo_Search With {
                    .nTotalNests = 25,
                    .nIterTotal = NumIterations \ 25,
                    .blnUserSpecifiedY = True
                }

                ' The spread is taken from YSpread first, then from the solrotor PolylineInterval,
                ' and is otherwise 0. For example, a start Y of 100 with a spread of 10 gives a Y
                ' range of 95 to 105.
                Dim spread As Double = 0
                If Me.YSpread.HasValue Then
                    spread = Me.YSpread.Value
                ElseIf dataSource.GlobalModelSettings.SolrotorSettings.PolylineInterval.HasValue Then
                    spread = dataSource.GlobalModelSettings.SolrotorSettings.PolylineInterval.Value
                End If

                .cuckooSearch.yMin = .slopeDirectionStartPoint.Y - spread / 2
                .cuckooSearch.yMax = .slopeDirectionStartPoint.Y + spread / 2

                ' X bounds come from the same crest and toe window used by the other 3D searches.
                Dim xLimits = GetXLimits(sas, dataSource.SolrotorChildInfo)
                .cuckooSearch.xMin = xLimits.Item1
                .cuckooSearch.xMax = xLimits.Item2

            End With
        End Sub
    End Class


    <Serializable>
    Public Class EntryExit3d
        Implements ISearchMethod

        Public PositionIncrements As Integer = 6
        Public RadiusIncrements As Integer = 5
        ''' <summary>
        ''' The count of aspect ratios generated by MakeAspectRatioDistribution.
        ''' </summary>
        Public AspectRatios As Integer = 4
        Public MinAspectRatio As Double = 0.6
        Public MaxAspectRatio As Double = 3
        ''' <summary>
        ''' False spaces the ratios quadratically, packing them towards MinAspectRatio.
        ''' </summary>
        Public LinearScaling As Boolean = False
        Public GapWidth As Double = Double.NaN
        Public GapWidthToe As Double = Double.NaN
        Public UseDefaultGap As Boolean = True

        ''' <summary>
        ''' Same rule as the 2D EntryExit: either a third of one position step across the rotation
        ''' limits, or the explicit gap with NaN read as 0.
        ''' </summary>
        Public Function EffectiveGap(slipEnt As SlipPlane, toe As Boolean) As Double
            Dim sl = slipEnt.LimitsForMainRotation
            Dim gap = If(toe, GapWidthToe, GapWidth)
            If gap.IsNaN Then gap = 0
            If UseDefaultGap = False Then Return gap
            Return Math.Abs((sl.LeftWidth + sl.RightWidth) / PositionIncrements) * 0.33
        End Function

        Public Sub Apply(dataSource As SYMENIAFrontEndModelSource) Implements ISearchMethod.Apply
            With dataSource.GlobalModelSettings.SlopeAnalysisSettings
                .SlipSurfaceType = Constant.SLIP_TYPE.Circular
                .SearchMethod = Constant.SEARCH_METHOD.EntryAndExit3D

                Dim lineEntry As Slope_DEF.EntryExitRangeLine = InitLine()
                Dim lineExit As Slope_DEF.EntryExitRangeLine = InitLine()

                Dim slipEnt = dataSource.SolrotorChildInfo.SlipEntity
                ' The child plane's point is reduced to a 2D vector; only its X is used below.
                Dim pt = dataSource.SolrotorChildInfo.Plane.Point.ToVector2d

                Dim sas As AnalysisSettings = dataSource.GlobalModelSettings.SlopeAnalysisSettings
                Dim xLimits = GetXLimits(sas, dataSource.SolrotorChildInfo)
                Dim xSpan As Double = Math.Abs(xLimits.Item2 - xLimits.Item1)
                Dim gapEnt = EffectiveGap(slipEnt, False)
                Dim gapToe = EffectiveGap(slipEnt, True)

                ' Left-to-right: entry runs from xMin to the point minus gapEnt, and exit from the
                ' point plus gapToe to xMax. Right-to-left mirrors this: entry runs from the point
                ' plus gapEnt to xMax, and exit from xMin to the point minus gapToe.
                If sas.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                    lineEntry.leftPoint.X = xLimits.Item1
                    lineEntry.rightPoint.X = pt.X - gapEnt
                    lineExit.leftPoint.X = pt.X + gapToe
                    lineExit.rightPoint.X = xLimits.Item2
                Else
                    lineEntry.rightPoint.X = xLimits.Item2
                    lineEntry.leftPoint.X = pt.X + gapEnt
                    lineExit.rightPoint.X = pt.X - gapToe
                    lineExit.leftPoint.X = xLimits.Item1
                End If

                ' A fresh Entry_Exit_3D replaces any earlier one, and its Y range collapses to the
                ' rotation origin's Y.
                dataSource.slpSlope3D.EntryAndExit = New Slope_DEF.Entry_Exit_3D
                With dataSource.slpSlope3D.EntryAndExit
                    .SlipSurfaceEntryLine = lineEntry
                    .SlipSurfaceExitLine = lineExit
                    .slipSurfaceRangeRadiusIncr = Me.RadiusIncrements
                    .AspectRatios = MakeAspectRatioDistribution()
                    .Ymin = sas.RotationOrigin.Y
                    .Ymax = sas.RotationOrigin.Y
                End With

            End With
        End Sub

        ''' <summary>
        ''' Fewer than 2 ratios gives just the midpoint: with bounds 0.6 and 3 that is 1.8.
        ''' Otherwise the values run from Min to Max inclusive. With 4 ratios, linear spacing gives
        ''' 0.6, 1.4, 2.2 and 3.0, while squared spacing (fi 0, 1/9, 4/9, 1) gives 0.6, 0.867, 1.667
        ''' and 3.0.
        ''' </summary>
        Public Function MakeAspectRatioDistribution() As List(Of Double)
            Dim ars = New List(Of Double)
            If Me.AspectRatios < 2 Then
                ars.Add((MinAspectRatio + MaxAspectRatio) / 2)
            Else
                For i = 0 To AspectRatios - 1
                    ' The / operator gives floating-point division here, so fi stays fractional
                    ' rather than truncating to 0.
                    Dim fi = i / (AspectRatios - 1)
                    If LinearScaling = False Then fi *= fi
                    ars.Add(MinAspectRatio + fi * (MaxAspectRatio - MinAspectRatio))
                Next
            End If
            Return ars
        End Function

        Private Function InitLine() As Slope_DEF.EntryExitRangeLine
            Return New Slope_DEF.EntryExitRangeLine With {.RangeType = Constant.ENTRYEXIT_TYPE.Range,
                .LineIncrement = Me.PositionIncrements}
        End Function
    End Class

    Module SearchMethodHelpers
        ''' <summary>
        ''' The crest and toe points are taken for the child's rotation index. Their distances from
        ''' the rotation origin, not their X offsets, set how far the window reaches on each side.
        ''' </summary>
        Public Function GetXLimits(sas As AnalysisSettings, childInfo As ChildInfo) As (Double, Double)
            Dim crest = childInfo.SlipEntity.GetCrestPoint(childInfo.RotationIndex)
            Dim toe = childInfo.SlipEntity.GetToePoint(childInfo.RotationIndex)
            Dim ctr = childInfo.RotationOrigin
            ' Left-to-right puts the crest distance to the left of the origin. For example, origin
            ' X 50, crest distance 30 and toe distance 20 give (20, 70). Right-to-left gives (30,
            ' 80).
            If sas.SlipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right Then
                Return (ctr.X - ctr.DistanceTo(crest), ctr.X + ctr.DistanceTo(toe))
            Else
                Return (ctr.X - ctr.DistanceTo(toe), ctr.X + ctr.DistanceTo(crest))
            End If
        End Function
    End Module

End Namespace
