Imports SYMENIA.SYMENIAUtilities.SortableItemList
Imports SYMENIA.SYMENIAUtilities.BoundedValue
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities
Imports Newtonsoft.Json
Imports System.Math
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports ExcelDataReader

Namespace SVSFEModels.ClimateBC

    Partial Public Class Climate

        Partial Public Class CBC

            ''' <summary>
            ''' Width checked by Is_AEOffTWidth_Valid on every read and write: any NaN or
            ''' non-positive value is swapped for Climate.CBC.DefaultAEOffTWidth, whether it was
            ''' just assigned or was already in the field, so the getter can rewrite the field. For
            ''' example, setting -2 stores the default, while positive infinity passes the check and
            ''' is kept.
            ''' </summary>
            Public Property AEOffTWidth As Single
                Get
                    If Not Is_AEOffTWidth_Valid() Then
                        _AEOffTWidth = Climate.CBC.DefaultAEOffTWidth
                    End If
                    Return _AEOffTWidth
                End Get
                Set(value As Single)
                    _AEOffTWidth = value
                    If Not Is_AEOffTWidth_Valid() Then
                        _AEOffTWidth = Climate.CBC.DefaultAEOffTWidth
                    End If
                End Set
            End Property
            Public Function Is_AEOffTWidth_Valid() As Boolean
                Return (Not Single.IsNaN(_AEOffTWidth)) AndAlso (_AEOffTWidth > 0)
            End Function


            ''' <summary>
            ''' Write-only hook for the model settings; ModelEndTime and the instance
            ''' GetMaxVirtualTableIndex read the end time from the object stored here.
            ''' </summary>
            Public WriteOnly Property ModelSettings() As SVSFEModelSettings
                Set(value As SVSFEModelSettings)
                    _modelSettings = value
                End Set
            End Property

            Public ReadOnly Property ModelEndTime As Double
                Get
                    ' Without settings the end time reads as 0 instead of throwing.
                    If _modelSettings Is Nothing Then
                        Return 0
                    Else
                        Return _modelSettings.ModelSettings.EndTime
                    End If
                End Get
            End Property

            ''' <summary>
            ''' True when any one of the listed repeat flags is set; OrElse stops at the first flag
            ''' that is true.
            ''' </summary>
            Public ReadOnly Property RepeatAnyClimateData() As Boolean
                Get
                    Return RepeatAllClimateData OrElse RepeatCTData OrElse
                           RepeatCTMinMaxData OrElse RepeatEBCLAIData OrElse
                           RepeatEBCPotentialData OrElse RepeatFBCDailyData OrElse
                           RepeatFBCData OrElse RepeatNFactorData OrElse
                           RepeatQNData OrElse RepeatQNDetailedData OrElse
                           RepeatRHAData OrElse RepeatRHAMinMaxData OrElse
                           RepeatRootDepthData OrElse RepeatRootTopData OrElse
                           RepeatWindData OrElse RepeatWindMinMaxData OrElse RepeatThornthwaiteData
                End Get
            End Property


            ''' <summary>
            ''' Snapshots the general settings into a new MiscContainer. AEOffTWidth is read from
            ''' its field, so a value the property getter has not yet repaired is carried over
            ''' unchanged.
            ''' </summary>
            Public Function CloneMisc() As MiscContainer
                Dim mc As New MiscContainer
                mc.CBCIndex = _CBCIndex
                mc.CBCName = Me.CBCName
                mc.RepeatAllClimateData = Me.RepeatAllClimateData
                mc.AEOffTWidth = _AEOffTWidth
                mc.CBCType = _CBCType
                mc.EvapOffDuringPrec = Me.EvapOffDuringPrec
                ' Copies exactly two elements, so both this array and the container's array must
                ' already exist with at least two slots; Array.Copy throws otherwise.
                Array.Copy(_timeAtDailyMaxMinValue, mc.TimeAtDailyMaxMinValue, 2)
                mc.Latitude = Me.Latitude
                mc.Longitude = Me.Longitude
                mc.MaxSnowT = Me.MaxSnowT
                mc.MinRainT = Me.MinRainT
                mc.StartDate = Me.StartDate
                ' The thermosyphon properties are rebuilt through the ThermosyphonProperties
                ' constructor only when present; otherwise the container keeps whatever it started
                ' with.
                If Not IsNothing(_thermosyphonProp) Then
                    mc.ThermosyphonProp = New ThermosyphonProperties(_thermosyphonProp)
                End If

                Return mc
            End Function

            ''' <summary>
            ''' Restores the values taken by CloneMisc. Index, AEOffTWidth and type go straight to
            ''' fields, skipping the AEOffTWidth setter check, so an invalid width is replaced only
            ''' when the property is next read.
            ''' </summary>
            Public Sub SetMisc(mc As MiscContainer)
                _CBCIndex = mc.CBCIndex
                Me.CBCName = mc.CBCName
                Me.RepeatAllClimateData = mc.RepeatAllClimateData
                _AEOffTWidth = mc.AEOffTWidth
                _CBCType = mc.CBCType
                Me.EvapOffDuringPrec = mc.EvapOffDuringPrec
                ' The same two-element copy as in CloneMisc, in the other direction, so the
                ' container's array must hold at least two values.
                Array.Copy(mc.TimeAtDailyMaxMinValue, _timeAtDailyMaxMinValue, 2)
                Me.Latitude = mc.Latitude
                Me.Longitude = mc.Longitude
                Me.MaxSnowT = mc.MaxSnowT
                Me.MinRainT = mc.MinRainT
                Me.StartDate = mc.StartDate
                ' Assigned directly, without the constructor call that CloneMisc uses.
                _thermosyphonProp = mc.ThermosyphonProp
            End Sub


            ''' <summary>
            ''' True when at least one non-null series list has LargeSeriesThreshold or more
            ''' entries. Null lists are skipped. The FBC lists are read through their fields so that
            ''' the check does not make the FBCDataList and FBCDailyDataList getters create empty
            ''' lists. Or does not short-circuit, so every list is still counted after the first
            ''' hit.
            ''' </summary>
            Public ReadOnly Property HasLargeDataset As Boolean
                Get
                    Dim largeDatasetPresent As Boolean = False

                    If _FBCDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or _FBCDataList.Count >= CBC.LargeSeriesThreshold
                    If _FBCDailyDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or _FBCDailyDataList.Count >= CBC.LargeSeriesThreshold
                    If CTDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or CTDataList.Count >= CBC.LargeSeriesThreshold
                    If CTMinMaxDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or CTMinMaxDataList.Count >= CBC.LargeSeriesThreshold
                    If RHADataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or RHADataList.Count >= CBC.LargeSeriesThreshold
                    If RHAMinMaxDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or RHAMinMaxDataList.Count >= CBC.LargeSeriesThreshold
                    If WindDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or WindDataList.Count >= CBC.LargeSeriesThreshold
                    If WindMinMaxDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or WindMinMaxDataList.Count >= CBC.LargeSeriesThreshold
                    If QNDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or QNDataList.Count >= CBC.LargeSeriesThreshold
                    If QNDetailedDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or QNDetailedDataList.Count >= CBC.LargeSeriesThreshold
                    If EBCPotentialDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or EBCPotentialDataList.Count >= CBC.LargeSeriesThreshold
                    If EBCDeadLAIDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or EBCDeadLAIDataList.Count >= CBC.LargeSeriesThreshold
                    If EBCLAIDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or EBCLAIDataList.Count >= CBC.LargeSeriesThreshold
                    If EBCPLFDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or EBCPLFDataList.Count >= CBC.LargeSeriesThreshold
                    If EBCRootDepthDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or EBCRootDepthDataList.Count >= CBC.LargeSeriesThreshold
                    If EBCRootTopDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or EBCRootTopDataList.Count >= CBC.LargeSeriesThreshold
                    If _NFACTORDataList IsNot Nothing Then largeDatasetPresent = largeDatasetPresent Or _NFACTORDataList.Count >= CBC.LargeSeriesThreshold
                    Return largeDatasetPresent
                End Get
            End Property

            ''' <summary>
            ''' Maps virtual index i onto the stored records so that a series can be replayed past
            ''' its last entry. flagNewMethod chooses between two schemes, and only the new one uses
            ''' flagRepeat.
            ''' </summary>
            Private Function ReadVirtualTableRecord(Of DATA_T As {ClimateTimeSeriesElement, New})(i As Integer,
                                         ByRef actualData As ArrayList,
                                                          Optional flagNewMethod As Boolean = False,
                                                          Optional flagRepeat As Boolean = False) As DATA_T
                If Not flagNewMethod Then

                    ' Negative indices return a default record. The list must hold at least one
                    ' record, because the next step divides by its count.
                    If i < 0 Then Return New DATA_T

                    ''Convert the 'virtual' index into 'actual' index and a repeat level
                    Dim repeatLevel As Integer = i \ actualData.Count
                    Dim actualIndex As Integer = i Mod actualData.Count

                    Dim dStart As DATA_T = CType(actualData(0), DATA_T)
                    Dim dEnd As DATA_T = CType(actualData(actualData.Count - 1), DATA_T)

                    ' The span is the ceiling of the slightly enlarged end time minus the floor of
                    ' the start time. With records at times 0, 1 and 2 it is Ceiling(2.0000019) -
                    ' 0 = 3, so index 4 gives repeat level 1, record 1 and time 1 + 3 = 4, and the
                    ' copies run 3, 4, 5 after the originals.
                    Dim fullSeriesTimeSpan As Integer = CInt(Ceiling(dEnd.ElementTime * 1.0000009536743164) - Floor(dStart.ElementTime))
                    Dim timeShift As Single = CSng(repeatLevel * fullSeriesTimeSpan)

                    Dim d As DATA_T = CType(actualData(actualIndex), DATA_T)
                    d.ElementTime += timeShift

                    Return d
                Else
                    ' New scheme: index Count is out of range unless repeating. Larger indices,
                    ' even without flagRepeat, fall through to the shifted lookup below.
                    If i < 0 Or (i = actualData.Count AndAlso Not flagRepeat) Then
                        Return New DATA_T
                    End If

                    ' Offsets of records 1 to Count-1 from the first record. Only their number,
                    ' Count-1, is used below, as the cycle length of the repeat.
                    Dim dataT As New List(Of Double)
                    For j = 1 To actualData.Count - 1
                        Dim dFirst As DATA_T = CType(actualData(0), DATA_T)
                        Dim dCurrent As DATA_T = CType(actualData(j), DATA_T)
                        dataT.Add(dCurrent.ElementTime - dFirst.ElementTime)
                    Next j

                    Dim repeatLevel As Integer = 0
                    Dim actualIndex As Integer = 0

                    Dim d As DATA_T = New DATA_T()
                    Dim dStart As DATA_T = CType(actualData(0), DATA_T)
                    Dim dEnd As DATA_T = CType(actualData(actualData.Count - 1), DATA_T)

                    ' Indices before the last record read straight from the list.
                    If i < actualData.Count - 1 Then
                        d = CType(actualData(i), DATA_T)
                    ElseIf i = actualData.Count - 1 Then
                        ' At the seam the last record's time is kept but the first record's values
                        ' are used. In repeat mode the final stored values are therefore never
                        ' returned, and each cycle starts where the previous one ended.
                        If flagRepeat Then
                            d = CType(actualData(0), DATA_T)
                            Dim dLast As DATA_T = CType(actualData(i), DATA_T)
                            d.ElementTime = dLast.ElementTime
                        Else
                            d = CType(actualData(i), DATA_T)
                        End If
                    Else
                        ' Past the seam, k = i - Count + 1 splits into a position in a cycle of
                        ' Count-1 records and a shift of whole spans, the span being end time
                        ' minus start time. With times 0, 1, 2: i = 3 gives k = 1, level 1, record
                        ' 1, time 3; i = 4 gives k = 2, level 2, record 0, time 4. With a single
                        ' record the cycle length is zero and these divisions throw.
                        Dim fullSeriesTimeSpan As Double = (dEnd.ElementTime - dStart.ElementTime)
                        repeatLevel = (i - actualData.Count + 1) \ dataT.Count + 1
                        actualIndex = (i - actualData.Count + 1) Mod dataT.Count
                        d = CType(actualData(actualIndex), DATA_T)
                        d.ElementTime += repeatLevel * fullSeriesTimeSpan
                    End If

                    Return d

                End If
            End Function

            ''' <summary>
            ''' Returns the virtual index at which the series reaches the model end time. Without
            ''' repeating it is the last stored index. With repeating it starts from an estimate and
            ''' steps forward one index at a time until a record's time is at or past the end, so it
            ''' relies on virtual times growing with the index. Requires ModelSettings to be set
            ''' when repeatFlag is True.
            ''' </summary>
            Private Function GetMaxVirtualTableIndex(Of DATA_T As {ClimateTimeSeriesElement, New})(repeatFlag As Boolean, ByRef actualData As ArrayList,
                                                                      Optional flagNewMethod As Boolean = False) As Integer

                If Not flagNewMethod Then
                    If Not repeatFlag Then
                        Return actualData.Count - 1
                    End If

                    Dim modelTimelineEnd As Double = _modelSettings.ModelSettings.EndTime

                    Dim dStart As DATA_T = CType(actualData(0), DATA_T)
                    Dim dEnd As DATA_T = CType(actualData(actualData.Count - 1), DATA_T)

                    Dim fullSeriesTimeSpan As Integer = CInt(Ceiling(dEnd.ElementTime * 1.0000009536743164) - Floor(dStart.ElementTime))
                    ' Because \ binds more loosely than *, the estimate is (Floor(end) -
                    ' Floor(start)) \ (span * Count) - 1. With times 0, 1, 2 (span 3) and end 10
                    ' it is 10 \ 9 - 1 = 0, and the loop then reaches index 10, whose time 1 + 3 *
                    ' 3 = 10 first meets the end.
                    Dim maxIndex = CInt(Floor(modelTimelineEnd) - Floor(dStart.ElementTime)) \ fullSeriesTimeSpan * actualData.Count - 1

                    Do
                        Dim d As DATA_T = ReadVirtualTableRecord(Of DATA_T)(maxIndex, actualData, flagNewMethod, False)
                        If d.ElementTime >= modelTimelineEnd Then
                            Return maxIndex
                        End If
                        maxIndex += 1
                    Loop
                Else
                    If Not repeatFlag Then
                        Return actualData.Count - 1
                    End If

                    Dim modelTimelineEnd As Double = _modelSettings.ModelSettings.EndTime

                    Dim dStart As DATA_T = CType(actualData(0), DATA_T)
                    Dim dEnd As DATA_T = CType(actualData(actualData.Count - 1), DATA_T)

                    ' The new scheme takes the span as the ceiling of the end time alone and the
                    ' estimate as Count + (numRepeat - 1) * (Count - 1). With times 0, 1, 2 and
                    ' end 10 this gives span 2, numRepeat 5 and estimate 11, whose time 1 + 5 * 2
                    ' = 11 already meets the end, so 11 is returned.
                    Dim fullSeriesTimeSpan As Integer = CInt(Ceiling(dEnd.ElementTime))
                    Dim numRepeat As Integer = CInt(Floor(modelTimelineEnd)) \ fullSeriesTimeSpan

                    Dim maxIndex = actualData.Count + (numRepeat - 1) * (actualData.Count - 1)

                    Do
                        ' Lookups here pass flagRepeat False, so index Count-1 returns the stored
                        ' last record and index Count returns a fresh DATA_T.
                        Dim d As DATA_T = ReadVirtualTableRecord(Of DATA_T)(maxIndex, actualData, flagNewMethod, False)
                        If d.ElementTime >= modelTimelineEnd Then
                            Return maxIndex
                        End If
                        maxIndex += 1
                    Loop

                End If

            End Function

            ''' <summary>
            ''' Shared counterpart of the old scheme for ClimateNDTimeSeriesElement lists, with the
            ''' same index split and whole-span shift; callers need no instance or model settings. A
            ''' start or end time that is Nothing counts as 0 when sizing the span.
            ''' </summary>
            Public Shared Function ReadVirtualTableRecord(Of DATA_T As {ClimateNDTimeSeriesElement, New})(i As Integer,
                                         ByRef actualData As List(Of DATA_T)) As DATA_T

                If i < 0 Then Return New DATA_T

                ''Convert the 'virtual' index into 'actual' index and a repeat level
                Dim repeatLevel As Integer = i \ actualData.Count
                Dim actualIndex As Integer = i Mod actualData.Count

                Dim dStart As DATA_T = actualData(0)
                Dim dEnd As DATA_T = actualData(actualData.Count - 1)

                ' With times 0, 1, 2 the span is Ceiling(2 * 1.000001) - 0 = 3, as in the instance
                ' version. IIf evaluates both branches before choosing and returns Object, hence
                ' the CDbl around it.
                Dim fullSeriesTimeSpan As Integer = CInt(Ceiling(CDbl(IIf(dEnd.ElementTime Is Nothing, 0.0, dEnd.ElementTime)) * 1.000001) - Floor(CDbl(IIf(dStart.ElementTime Is Nothing, 0.0, dStart.ElementTime))))
                Dim timeShift As Double = repeatLevel * fullSeriesTimeSpan

                Dim d As DATA_T = actualData(actualIndex)
                d.ElementTime += timeShift

                Return d
            End Function

            ''' <summary>
            ''' Shared counterpart of the old-scheme index search; the end time comes in as
            ''' modelTimelineEnd instead of from ModelSettings.
            ''' </summary>
            Public Shared Function GetMaxVirtualTableIndex(Of DATA_T As {ClimateNDTimeSeriesElement, New})(repeatFlag As Boolean, ByRef actualData As List(Of DATA_T),
                                                                      modelTimelineEnd As Single) As Integer

                If Not repeatFlag Then
                    Return actualData.Count - 1
                End If

                Dim dStart As DATA_T = actualData(0)
                Dim dEnd As DATA_T = actualData(actualData.Count - 1)

                Dim fullSeriesTimeSpan As Integer = CInt(Ceiling(CDbl(IIf(dEnd.ElementTime Is Nothing, 0.0, dEnd.ElementTime)) * 1.000001) - Floor(CDbl(IIf(dStart.ElementTime Is Nothing, 0.0, dStart.ElementTime))))
                ' Same precedence as in the instance version: the quotient is taken by span *
                ' Count, one is subtracted, and the loop walks forward from there.
                Dim maxIndex As Integer = CInt(Floor(modelTimelineEnd) - Floor(CDbl(IIf(dStart.ElementTime Is Nothing, 0.0, dStart.ElementTime)))) \ fullSeriesTimeSpan * actualData.Count - 1

                Do
                    Dim d As DATA_T = ReadVirtualTableRecord(Of DATA_T)(maxIndex, actualData)

                    If d.ElementTime >= modelTimelineEnd Then
                        Return maxIndex
                    End If
                    maxIndex += 1
                Loop
            End Function

            ''' <summary>
            ''' Packs the FBC settings into a new FBCContainer. FBCSimple goes through
            ''' SYMENIAUtilities.Miscelllaneous.CloneObject. The tolerances and the gradient depth
            ''' are copied from their fields, bypassing the property getters, so stored values pass
            ''' over without the default or NaN substitution.
            ''' </summary>
            Public Function CloneFBC() As FBCContainer
                Dim fbc As New FBCContainer
                fbc.IncludePrec = Me.IncludePrec
                fbc.FBCType = Me.FBCType
                Dim simple As FBC_SIMPLE = Me.FBCSimple
                fbc.FBCSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(simple)

                fbc.CorrectionOption = Me.CorrectionOption
                fbc.DIType = Me.DIType

                fbc.Tolerance = Me.Tolerance
                fbc.IStart = Me.IStart
                fbc.IEnd = Me.IEnd
                fbc.DailyTolerance = Me._DailyTolerance
                fbc.PrecSTEPTolerance = Me._PrecSTEPTolerance
                fbc.TDiscretization = Me.TDiscretization
                fbc.ApplyRunoff = Me.ApplyRunoff
                fbc.RCF = Me.RCF
                fbc.TransitionWidth = Me.TransitionWidth
                fbc.PondHeight = Me.PondHeight
                fbc.ROCorrectionOption = Me.ROCorrectionOption
                fbc.ROGradientDepth = Me._ROGradientDepth
                ' The lists are read from their fields instead of the lazily creating properties,
                ' so a missing list stays Nothing in the container. A present list becomes a new
                ' ArrayList with the same elements, so adding or removing items in one list leaves
                ' the other unchanged.
                If Me._FBCDataList Is Nothing Then
                    fbc.DataList = Nothing
                Else

                    fbc.DataList = New ArrayList(Me._FBCDataList)
                End If
                If Me._FBCDailyDataList Is Nothing Then
                    fbc.DailyDataList = Nothing
                Else

                    fbc.DailyDataList = New ArrayList(Me._FBCDailyDataList)
                End If
                fbc.RepeatData = Me.RepeatFBCData
                fbc.RepeatDailyData = Me.RepeatFBCDailyData
                Return fbc
            End Function

            ''' <summary>
            ''' Writes an FBCContainer back. The tolerances and gradient depth are assigned to
            ''' fields, skipping the validating setters, so an out-of-range value is replaced only
            ''' when its property is next read.
            ''' </summary>
            Public Sub SetFBC(fbc As FBCContainer)
                Me.IncludePrec = fbc.IncludePrec
                Me.FBCType = fbc.FBCType
                Me.FBCSimple = fbc.FBCSimple
                Me.CorrectionOption = fbc.CorrectionOption
                Me.DIType = fbc.DIType
                Me.Tolerance = fbc.Tolerance
                Me.IStart = fbc.IStart
                Me.IEnd = fbc.IEnd
                Me._DailyTolerance = fbc.DailyTolerance
                Me.TDiscretization = fbc.TDiscretization
                Me._PrecSTEPTolerance = fbc.PrecSTEPTolerance
                Me.ApplyRunoff = fbc.ApplyRunoff
                Me.RCF = fbc.RCF
                Me.TransitionWidth = fbc.TransitionWidth
                Me.PondHeight = fbc.PondHeight
                Me.ROCorrectionOption = fbc.ROCorrectionOption
                Me._ROGradientDepth = fbc.ROGradientDepth
                ' Both data lists are stored as the container's own ArrayList objects, not copies,
                ' so later list edits made through either side are shared. A Nothing list stays
                ' Nothing until the property getter creates an empty one.
                Me._FBCDataList = fbc.DataList

                Me._FBCDailyDataList = fbc.DailyDataList
                Me.RepeatFBCData = fbc.RepeatData
                Me.RepeatFBCDailyData = fbc.RepeatDailyData
            End Sub

            ''' <summary>
            ''' Any NaN or non-positive tolerance is replaced by Climate.CBC.DefaultDailyTolerance
            ''' on every read and write, so the getter may rewrite the field; for example, setting 0
            ''' stores the default.
            ''' </summary>
            Public Property DailyTolerance As Single
                Get
                    If Not IsDailyToleranceValid() Then
                        _DailyTolerance = Climate.CBC.DefaultDailyTolerance
                    End If
                    Return _DailyTolerance
                End Get
                Set(value As Single)
                    _DailyTolerance = value
                    If Not IsDailyToleranceValid() Then
                        _DailyTolerance = Climate.CBC.DefaultDailyTolerance
                    End If
                End Set
            End Property

            Private Function IsDailyToleranceValid() As Boolean
                Return _DailyTolerance > 0 AndAlso Not Single.IsNaN(_DailyTolerance)
            End Function

            ''' <summary>
            ''' Exposes the _PrecSTEPTolerance field. NaN, or any value outside the open range 0 to
            ''' 0.26, is replaced by DefaultPrecSTEPTransition on each read and write: 0.1 is kept,
            ''' while 0.26 and 0.3 become the default.
            ''' </summary>
            Public Property PrecSTEPTransition As Single
                Get
                    If Not IsPrecSTEPTransitionValid() Then
                        _PrecSTEPTolerance = DefaultPrecSTEPTransition
                    End If
                    Return _PrecSTEPTolerance
                End Get
                Set(value As Single)
                    _PrecSTEPTolerance = value
                    If Not IsPrecSTEPTransitionValid() Then
                        _PrecSTEPTolerance = DefaultPrecSTEPTransition
                    End If
                End Set
            End Property

            Private Function IsPrecSTEPTransitionValid() As Boolean
                Return _PrecSTEPTolerance > 0 AndAlso _PrecSTEPTolerance < 0.26 AndAlso Not Single.IsNaN(_PrecSTEPTolerance)
            End Function

            ''' <summary>
            ''' Unlike the other guarded values, an invalid depth is set to Double.NaN instead of a
            ''' default, and Is_ROGradientDepth_Valid then reports NaN as invalid. NaN here
            ''' therefore means no usable depth, and setting 0 or -1 reads back as NaN.
            ''' </summary>
            Public Property ROGradientDepth As Double
                Get
                    If Not Is_ROGradientDepth_Valid() Then
                        _ROGradientDepth = Double.NaN
                    End If
                    Return _ROGradientDepth
                End Get
                Set(value As Double)
                    _ROGradientDepth = value
                    If Not Is_ROGradientDepth_Valid() Then
                        _ROGradientDepth = Double.NaN
                    End If
                End Set
            End Property

            Public Function Is_ROGradientDepth_Valid() As Boolean
                Return (Not Double.IsNaN(_ROGradientDepth)) AndAlso _ROGradientDepth > 0
            End Function

            ''' <summary>
            ''' XmlArray and XmlArrayItem name the list and its items for XmlSerializer and tell it
            ''' that the untyped ArrayList holds FBC_DATA entries. The getter creates an empty list
            ''' when none exists, so it never returns Nothing, while the setter accepts Nothing.
            ''' </summary>
            <XmlArray("FBC_Data_List")>
            <XmlArrayItem("FBC_Data", GetType(FBC_DATA))>
            Public Property FBCDataList As ArrayList
                Get
                    If _FBCDataList Is Nothing Then
                        _FBCDataList = New ArrayList
                    End If
                    Return _FBCDataList
                End Get
                Set(value As ArrayList)
                    _FBCDataList = value
                End Set
            End Property

            ''' <summary>
            ''' Same serialization naming and lazy creation as FBCDataList, for FBC_DailyDATA
            ''' entries.
            ''' </summary>
            <XmlArray("FBC_Daily_Data_List")>
            <XmlArrayItem("FBC_DailyData", GetType(FBC_DailyDATA))>
            Public Property FBCDailyDataList() As ArrayList
                Get
                    If _FBCDailyDataList Is Nothing Then
                        _FBCDailyDataList = New ArrayList
                    End If
                    Return _FBCDailyDataList
                End Get
                Set(value As ArrayList)
                    _FBCDailyDataList = value
                End Set
            End Property

            ''' <summary>
            ''' The crust object is passed through SYMENIAUtilities.Miscelllaneous.CloneObject into
            ''' a new CrustContainer.
            ''' </summary>
            Public Function CloneCrust() As CrustContainer
                Dim ct As New CrustContainer()
                ct.Crust = SYMENIAUtilities.Miscelllaneous.CloneObject(Me._crust)
                Return ct
            End Function

            ''' <summary>
            ''' Stores the container's Crust object directly, without the CloneObject step that
            ''' CloneCrust uses.
            ''' </summary>
            Public Sub SetCrust(cr As CrustContainer)
                Me._crust = cr.Crust
            End Sub

            ''' <summary>
            ''' Packs the CT settings. CTSimple goes through CloneObject, and each non-null data
            ''' list is copied into a new ArrayList with the same elements, so changes to list
            ''' membership in the container do not reach this instance.
            ''' </summary>
            Public Function CloneCT() As CTContainer
                Dim ct As New CTContainer()
                ct.CTType = Me.CTType
                ct.ApplyCTOffset = Me.ApplyCTOffset
                ct.MaxCTOffset = Me.MaxCTOffset
                ct.MinCTOffset = Me.MinCTOffset
                Dim simple As CT_SIMPLE = Me.CTSimple
                ct.CTSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(simple)
                If Me.CTDataList Is Nothing Then
                    ct.CTDataList = Nothing
                Else

                    ct.CTDataList = New ArrayList(Me.CTDataList)
                End If
                If Me.CTMinMaxDataList Is Nothing Then
                    ct.CTMinMaxDataList = Nothing
                Else

                    ct.CTMinMaxDataList = New ArrayList(Me.CTMinMaxDataList)
                End If
                ct.RepeatCTData = Me.RepeatCTData
                ct.RepeatCTMinMaxData = Me.RepeatCTMinMaxData
                Return ct
            End Function

            ''' <summary>
            ''' Writes the CT settings back through the properties; the container's simple settings
            ''' and lists are handed over as they are, without the cloning or list copying used by
            ''' CloneCT.
            ''' </summary>
            Public Sub SetCT(ct As CTContainer)
                Me.CTType = ct.CTType
                Me.ApplyCTOffset = ct.ApplyCTOffset
                Me.MaxCTOffset = ct.MaxCTOffset
                Me.MinCTOffset = ct.MinCTOffset
                Me.CTSimple = ct.CTSimple
                Me.CTDataList = ct.CTDataList
                Me.CTMinMaxDataList = ct.CTMinMaxDataList
                Me.RepeatCTData = ct.RepeatCTData
                Me.RepeatCTMinMaxData = ct.RepeatCTMinMaxData
            End Sub

            ''' <summary>
            ''' Same pattern as CloneCT for the RHA settings, including Suction_Cutoff and both RHA
            ''' data lists.
            ''' </summary>
            Public Function CloneRHA() As RHAContainer
                Dim rha As New RHAContainer()
                rha.RHAType = Me.RHAType
                rha.ApplyRHOffset = Me.ApplyRHOffset
                rha.MaxRHOffset = Me.MaxRHOffset
                rha.MinRHOffset = Me.MinRHOffset
                rha.Suction_Cutoff = Me.Suction_Cutoff
                Dim simple As RHA_SIMPLE = Me.RHASimple
                rha.RHASimple = SYMENIAUtilities.Miscelllaneous.CloneObject(simple)
                If Me.RHADataList Is Nothing Then
                    rha.RHADataList = Nothing
                Else

                    rha.RHADataList = New ArrayList(Me.RHADataList)
                End If
                If Me.RHAMinMaxDataList Is Nothing Then
                    rha.RHAMinMaxDataList = Nothing
                Else

                    rha.RHAMinMaxDataList = New ArrayList(Me.RHAMinMaxDataList)
                End If
                rha.RepeatRHAData = Me.RepeatRHAData
                rha.RepeatRHAMinMaxData = Me.RepeatRHAMinMaxData
                Return rha
            End Function

            ''' <summary>
            ''' Counterpart of CloneRHA; assigns values and lists through the properties without
            ''' copying them.
            ''' </summary>
            Public Sub SetRHA(rha As RHAContainer)
                Me.RHAType = rha.RHAType
                Me.ApplyRHOffset = rha.ApplyRHOffset
                Me.MaxRHOffset = rha.MaxRHOffset
                Me.MinRHOffset = rha.MinRHOffset
                Me.Suction_Cutoff = rha.Suction_Cutoff
                Me.RHASimple = rha.RHASimple
                Me.RHADataList = rha.RHADataList
                Me.RHAMinMaxDataList = rha.RHAMinMaxDataList
                Me.RepeatRHAData = rha.RepeatRHAData
                Me.RepeatRHAMinMaxData = rha.RepeatRHAMinMaxData
            End Sub

            ''' <summary>
            ''' Same pattern for wind: the scales and the offset flag are copied by value,
            ''' WindSimple goes through CloneObject, and each non-null list is copied into a new
            ''' ArrayList.
            ''' </summary>
            Public Function CloneWind() As WindContainer
                Dim wind As New WindContainer()
                wind.WindType = Me.WindType
                wind.ApplyWindOffset = Me.ApplyWindOffset
                wind.WindScale1 = Me.WindScale1
                wind.WindScale2 = Me.WindScale2
                Dim simple As Wind_SIMPLE = Me.WindSimple
                wind.WindSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(simple)
                If Me.WindDataList Is Nothing Then
                    wind.WindDataList = Nothing
                Else

                    wind.WindDataList = New ArrayList(Me.WindDataList)
                End If

                If Me.WindMinMaxDataList Is Nothing Then
                    wind.WindMinMaxDataList = Nothing
                Else

                    wind.WindMinMaxDataList = New ArrayList(Me.WindMinMaxDataList)
                End If
                wind.RepeatWindData = Me.RepeatWindData
                wind.RepeatWindMinMaxData = Me.RepeatWindMinMaxData
                Return wind
            End Function

            ''' <summary>
            ''' Counterpart of CloneWind; assigns through the properties without copying.
            ''' </summary>
            Public Sub SetWind(wind As WindContainer)
                Me.WindType = wind.WindType
                Me.ApplyWindOffset = wind.ApplyWindOffset
                Me.WindScale1 = wind.WindScale1
                Me.WindScale2 = wind.WindScale2
                Me.WindSimple = wind.WindSimple
                Me.WindDataList = wind.WindDataList
                Me.WindMinMaxDataList = wind.WindMinMaxDataList
                Me.RepeatWindData = wind.RepeatWindData
                Me.RepeatWindMinMaxData = wind.RepeatWindMinMaxData

            End Sub

            ''' <summary>
            ''' Same pattern for the Thornthwaite settings, which have four scales and a single data
            ''' list.
            ''' </summary>
            Public Function Clonethornthwaite() As ThornthwaiteContainer
                Dim thornthwaite As New ThornthwaiteContainer()

                thornthwaite.ThornthwaiteScale1 = Me.ThornthwaiteScale1
                thornthwaite.ThornthwaiteScale2 = Me.ThornthwaiteScale2
                thornthwaite.ThornthwaiteScale3 = Me.ThornthwaiteScale3
                thornthwaite.ThornthwaiteScale4 = Me.ThornthwaiteScale4
                thornthwaite.RepeatThornthwaiteData = Me.RepeatThornthwaiteData
                thornthwaite.ThornthwaiteSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(Me.ThornthwaiteSimple)
                If Me.ThornthwaiteDataList Is Nothing Then
                    thornthwaite.ThornthwaiteDataList = Nothing
                Else
                    thornthwaite.ThornthwaiteDataList = New ArrayList(Me.ThornthwaiteDataList)
                End If
                Return thornthwaite
            End Function

            ''' <summary>
            ''' Counterpart of Clonethornthwaite; assigns through the properties without copying.
            ''' </summary>
            Public Sub SetThornthwaite(thornthwaite As ThornthwaiteContainer)
                Me.ThornthwaiteScale1 = thornthwaite.ThornthwaiteScale1
                Me.ThornthwaiteScale2 = thornthwaite.ThornthwaiteScale2
                Me.ThornthwaiteScale3 = thornthwaite.ThornthwaiteScale3
                Me.ThornthwaiteScale4 = thornthwaite.ThornthwaiteScale4
                Me.ThornthwaiteSimple = thornthwaite.ThornthwaiteSimple
                Me.RepeatThornthwaiteData = thornthwaite.RepeatThornthwaiteData
                Me.ThornthwaiteDataList = thornthwaite.ThornthwaiteDataList
            End Sub

            ''' <summary>
            ''' Same pattern for QN, which has a basic and a detailed data list, each with its own
            ''' repeat flag.
            ''' </summary>
            Public Function CloneQN() As QNContainer
                Dim qn As New QNContainer()
                qn.QNType = Me.QNType
                qn.ApplyQNOffset = Me.ApplyQNOffset
                qn.QNScale1 = Me.QNScale1
                qn.QNScale2 = Me.QNScale2
                Dim simple As QN_SIMPLE = Me.QNSimple
                qn.QNSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(simple)
                If Me.QNDataList Is Nothing Then
                    qn.QNDataList = Nothing
                Else

                    qn.QNDataList = New ArrayList(Me.QNDataList)
                End If
                If Me.QNDetailedDataList Is Nothing Then
                    qn.QNDetailedDataList = Nothing
                Else

                    qn.QNDetailedDataList = New ArrayList(Me.QNDetailedDataList)
                End If
                qn.RepeatQNData = Me.RepeatQNData
                qn.RepeatQNDetailedData = Me.RepeatQNDetailedData
                Return qn
            End Function

            ''' <summary>
            ''' Counterpart of CloneQN; assigns through the properties without copying.
            ''' </summary>
            Public Sub SetQN(qn As QNContainer)
                Me.QNType = qn.QNType
                Me.ApplyQNOffset = qn.ApplyQNOffset
                Me.QNScale1 = qn.QNScale1
                Me.QNScale2 = qn.QNScale2
                Me.QNSimple = qn.QNSimple
                Me.QNDataList = qn.QNDataList
                Me.QNDetailedDataList = qn.QNDetailedDataList
                Me.RepeatQNData = qn.RepeatQNData
                Me.RepeatQNDetailedData = qn.RepeatQNDetailedData
            End Sub

            ''' <summary>
            ''' Packs the EBC settings. The evaporation methods, PE constant, smoothing weight and
            ''' simple settings are read from their fields. EBCPenman and both simple objects go
            ''' through CloneObject, and the potential data list is copied into a new ArrayList when
            ''' present.
            ''' </summary>
            Public Function CloneEBC() As EBCContainer
                Dim ebc As New EBCContainer()
                ebc.IncludeEvap = Me.IncludeEvap
                ebc.CurrentActualEvapMethod = Me._currentActualEvapMethod
                ebc.CurrentPotentialEvapMethod = Me._currentPotentialEvapMethod
                ebc.PEConstant = Me._PEConstant
                ebc.OldAEData = Me.OldAEData
                ebc.OldAEExp = Me.OldAEExp

                ebc.SmoothPEWeight = Me._smoothPEWeight

                ebc.RepeatEBCPotentialData = Me.RepeatEBCPotentialData


                If Me.EBCPotentialDataList Is Nothing Then
                    ebc.EBCPotentialDataList = Nothing
                Else

                    ebc.EBCPotentialDataList = New ArrayList(Me.EBCPotentialDataList)
                End If

                ebc.EBCPenman = SYMENIAUtilities.Miscelllaneous.CloneObject(Me.EBCPenman)
                ebc.EBCPotentialSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(Me._EBCPotentialSimple)
                ebc.EBCActualSimple = SYMENIAUtilities.Miscelllaneous.CloneObject(Me._EBCActualSimple)

                ebc.PETransition = Me.PETransition
                Return ebc
            End Function

            ''' <summary>
            ''' Writes an EBCContainer back, mostly into fields. The Penman and simple objects and
            ''' the potential data list are taken as the container holds them, without cloning.
            ''' </summary>
            Public Sub SetEBC(ebc As EBCContainer)
                Me.IncludeEvap = ebc.IncludeEvap
                Me._currentActualEvapMethod = ebc.CurrentActualEvapMethod
                Me._currentPotentialEvapMethod = ebc.CurrentPotentialEvapMethod
                Me._PEConstant = ebc.PEConstant
                Me.OldAEData = ebc.OldAEData
                Me.OldAEExp = ebc.OldAEExp
                Me._smoothPEWeight = ebc.SmoothPEWeight
                Me.RepeatEBCPotentialData = ebc.RepeatEBCPotentialData
                Me.EBCPotentialDataList = ebc.EBCPotentialDataList
                Me.EBCPenman = ebc.EBCPenman
                Me._EBCPotentialSimple = ebc.EBCPotentialSimple
                Me._EBCActualSimple = ebc.EBCActualSimple
                Me.PETransition = ebc.PETransition

            End Sub

            ''' <summary>
            ''' Packs the ET settings into a new ETContainer. Scalar and expression settings are
            ''' copied by value, and the root-top type and expression come from their fields.
            ''' </summary>
            Public Function CloneET() As ETContainer
                Dim et As New ETContainer()
                et.IncludeET = Me.IncludeET
                et.LAIFunctionType = Me.LAIFunctionType
                et.LAIType = Me.LAIType
                et.StartET = Me.StartET
                et.EndET = Me.EndET
                et.IntervalET = Me.IntervalET
                et.LAIExpression = Me.LAIExpression
                et.LAIConstant = Me.LAIConstant
                et.IncludeDeadLAI = Me.IncludeDeadLAI
                et.DeadLAIFunctionType = Me.DeadLAIFunctionType
                et.DeadLAIExpression = Me.DeadLAIExpression
                et.PLFType = Me.PLFType
                et.WiltingPoint = Me.WiltingPoint
                et.LimitingPoint = Me.LimitingPoint
                et.PLFExpression = Me.PLFExpression
                et.PLFConstant = Me.PLFConstant
                et.RootDepthMethod = Me.RootDepthMethod
                et.RootDepthType = Me.RootDepthType
                et.RootDepthExpression = Me.RootDepthExpression
                et.RootDepthConstant = Me.RootDepthConstant
                et.RootTopType = Me._RootTopType
                et.RootTopExpression = Me._RootTopExpression
                et.RootTopConstant = Me.RootTopConstant

                ' Each data list is copied into a new ArrayList only when present. A missing list
                ' is not assigned at all, so the container keeps whatever its constructor set.
                If Not Me.EBCDeadLAIDataList Is Nothing Then
                    et.EBCDeadLAIDataList = New ArrayList(Me.EBCDeadLAIDataList)
                End If
                If Not Me.EBCLAIDataList Is Nothing Then
                    et.EBCLAIDataList = New ArrayList(Me.EBCLAIDataList)
                End If

                If Not Me.EBCPLFDataList Is Nothing Then
                    et.EBCPLFDataList = New ArrayList(Me.EBCPLFDataList)
                End If
                If Not Me.EBCRootDepthDataList Is Nothing Then
                    et.EBCRootDepthDataList = New ArrayList(Me.EBCRootDepthDataList)
                End If
                If Not Me.EBCRootTopDataList Is Nothing Then
                    et.EBCRootTopDataList = New ArrayList(Me.EBCRootTopDataList)
                End If
                et.RepeatEBCLAIData = Me.RepeatEBCLAIData
                et.RepeatRootDepthData = Me.RepeatRootDepthData
                et.RepeatRootTopData = Me.RepeatRootTopData

                Return et
            End Function

        End Class

    End Class

End Namespace
