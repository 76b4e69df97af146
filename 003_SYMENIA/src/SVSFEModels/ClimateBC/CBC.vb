' Turns the stored climate tables of a dataset into lists of (time, value) points. The flux table
' is shaped record by record according to the correction option, the interpolation type and the
' distribution type. The potential evaporation table becomes either one point per record or short
' step transitions. Each record reader handles one virtual index per call and reads rows through
' the generic virtual-table helpers, so repeated data can run past the stored rows. Callers loop
' over the indices and pass the same ByRef previous-time value each time, so that records sharing
' a time are drawn only once. Daily storms are checked against a 24-hour day before use. Failures
' show a message box and return False. The file also lists the potential evaporation methods
' offered for each solver and finds the time bounds of the potential evaporation and air
' temperature data.
Imports System.Xml.Serialization
Imports ExcelDataReader
Imports System.Data.OleDb
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.ClimateBC.Climate

Namespace SVSFEModels.ClimateBC

    Partial Public Class Climate

        Partial Public Class CBC

            Public CBCName As String 'Climate Data Set Unique identifier

            ''' <summary>
            ''' Supplies the model start and end times that limit the repeated-data branches of the
            ''' flux reader, so it must be set before flux data are read with repetition on.
            ''' </summary>
            Private _modelSettings As SVSFEModelSettings

            'FBC

            Public IStart As Single

            ''' <summary>
            ''' IStart and IEnd give the storm window under the global specification as fractions of
            ''' a day, added to each record's time, and their difference is the storm length. For
            ''' example, 0.25 and 0.75 make a window from 6 to 18 hours into the record's day, half
            ''' a day long.
            ''' </summary>
            Public IEnd As Single

            ''' <summary>
            ''' Span, in the units of record times, past the last parabola sample over which extra
            ''' zero points are added when the next flux record is dry. Only the non-repeating patch
            ''' branch of the global specification reads it.
            ''' </summary>
            Public TDiscretization As Single


            'CT
            '<XmlArrayItem("CT_Data", GetType(CT_DATA)), XmlArray("CT_Data_List")>
            'Public CTDataList As ArrayList

            '<XmlArrayItem("CT_MinMax_Data", GetType(CT_MINMAX_DATA)), XmlArray("CT_MinMax_Data_List")>
            'Public CTMinMaxDataList As ArrayList

            '<XmlArrayItem("Thornthwaite_Data", GetType(THORNTHWAITE_DATA)), XmlArray("Thornthwaite_Data_List")>
            'Public ThornthwaiteDataList As ArrayList

            'Potential Evap
            Public RepeatEBCPotentialData As Boolean
            '<XmlArrayItem("EBC_Potential_Data", GetType(EBC_Potential_DATA)), XmlArray("EBC_Potential_Data_List")>
            'Public EBCPotentialDataList As ArrayList

            Private Function ReadSingleFBCTableRecord(ByVal blnFlexPDE As Boolean, ByVal i As Integer, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), Optional ByRef preTime As Double = 0.0#, Optional ByVal flagRepeat As Boolean = False) As Boolean
                'PERFORM NO DATA VALIDATION CHECK HERE
                '**********************************************************************
                'ASSUMES NO NEED TO CHECK THAT ARRAY SIZES ARE EQUAL, OR XVALUES(i) and YVALUES(i) exist
                'i>=0 and i<=XValues.Count-1
                '***********************************************************************
                Dim dblTCStep = 1
                ' dblTC and dblTCStep are both 1, so multiplying the total volume by them or
                ' dividing by dblTC leaves the values unchanged.
                Dim dblTC = 1
                ' Number of samples taken across the storm window when the parabolic patch profile
                ' is built. The spacing is the window length divided by this count.
                Dim i4 = 50
                Dim dblTDurationQuantity, dblTT, dblT2, dblIm As Double
                Dim dblTotalVolume, dblStartTime, dblTolerance, dblTCTTX, dblPEt, dblPet1, dblTDtime As Double

                'read CBC information
                Dim dblIStep = PrecSTEPTransition

                ' Under the non-daily options the next two records, FBCd1 and FBCd2, are read up
                ' front. The global patch branch later uses them to decide whether zero points
                ' follow a storm.
                Dim FBCd As FBC_DATA
                Dim FBCd1, FBCd2 As FBC_DATA
                Dim FBCdailydata As FBC_DailyDATA

                ' Duplicate times under the non-daily options: a record is skipped (True, nothing
                ' added) when the next record has the same time, so only the last of a run of
                ' equal times is drawn. Under the daily option only the first of the run is drawn,
                ' because later ones match preTime. Example: non-daily times 3, 3, 4 draw the
                ' second 3 and then the 4. This works only if the caller carries preTime from call
                ' to call.
                If (CorrectionOption = FBC_CORRECTION_OPTIONS.NONE) Or (CorrectionOption = FBC_CORRECTION_OPTIONS.GLOBAL_SPECIFICATION) Then
                    FBCd = ReadVirtualFBCTableRecord(i, True, flagRepeat)
                    If preTime = FBCd.time Then Return True
                    FBCd1 = ReadVirtualFBCTableRecord(i + 1, True, flagRepeat)
                    FBCd2 = ReadVirtualFBCTableRecord(i + 2, True, flagRepeat)
                    If FBCd1.time = FBCd.time Then Return True
                    ' preTime advances only for a record that is actually drawn.
                    preTime = FBCd.time
                Else
                    FBCdailydata = ReadVirtualFBCDailyTableRecord(i, True, flagRepeat)

                    If preTime = FBCdailydata.time Then Return True
                    preTime = FBCdailydata.time
                End If

                ' Outside the daily option, one row gives one constant point and skips the
                ' per-option handling.
                If (CorrectionOption <> FBC_CORRECTION_OPTIONS.DAILY_SPECIFICATION) AndAlso (FBCDataList IsNot Nothing) AndAlso (FBCDataList.Count = 1) Then
                    FBCd = ReadVirtualFBCTableRecord(i, False)
                    x_values.Add(FBCd.time)
                    y_values.Add(FBCd.flux)
                    Return True
                End If

                If CorrectionOption = FBC_CORRECTION_OPTIONS.NONE Then
                    ' With no list or only one row this returns False without a message.
                    If (FBCDataList Is Nothing) OrElse (FBCDataList.Count < 2) Then Return False

                    ' Highest virtual index allowed under the flux repeat settings; any i above it
                    ' yields False.
                    Dim lngMAXFBCIndex As Int32 = GetMaxVirtualFBCIndex(True)

                    If i > lngMAXFBCIndex Then Return False
                    If (FBCDataList IsNot Nothing) AndAlso (FBCDataList.Count - 1 > 0) Then

                        FBCd = ReadVirtualFBCTableRecord(i, True, flagRepeat)

                        ' Linear interpolation, and the step function when blnFlexPDE is set, emit
                        ' the record as a single point. Only the step case without blnFlexPDE
                        ' builds the short transitions below.
                        If (FBCType = INTERPOLATION_METHOD.LINEAR) OrElse ((FBCType = INTERPOLATION_METHOD.STEP_FUNCTION) AndAlso (blnFlexPDE = True)) Then
                            x_values.Add(FBCd.time)
                            y_values.Add(FBCd.flux)
                        ElseIf FBCType = INTERPOLATION_METHOD.STEP_FUNCTION Then
                            ' The first record has no predecessor, so it is a single point.
                            If i = 0 Then
                                x_values.Add(FBCd.time)
                                y_values.Add(FBCd.flux)
                            ElseIf i = lngMAXFBCIndex Then
                                ' At the last index there is no following record, so the
                                ' transition width comes only from the gap to the previous
                                ' distinct time, and the series ends halfway between the two
                                ' fluxes. Example: previous time 4 with flux 2, this time 5 with
                                ' flux 6, and dblIStep 0.1 give dblTT 0.05 and the points (4.95,
                                ' 2) and (5, 4).
                                Dim FBCd0 = ReadPreviousDistinctRecord(Of FBC_DATA)(i, FBCDataList, flagRepeat)
                                dblTT = (FBCd.time - FBCd0.time) * dblIStep / 2
                                x_values.Add(FBCd.time - dblTT)
                                x_values.Add(FBCd.time)
                                y_values.Add(FBCd0.flux)
                                y_values.Add(CDbl(FBCd0.flux + ((FBCd.flux - FBCd0.flux) / 2)))
                            Else
                                Dim FBCd0 = ReadPreviousDistinctRecord(Of FBC_DATA)(i, FBCDataList, flagRepeat)

                                FBCd1 = ReadVirtualFBCTableRecord(i + 1, True, flagRepeat)
                                FBCd2 = ReadVirtualFBCTableRecord(i + 2, True, flagRepeat)

                                ' The half-width comes from the smaller of the gaps to the
                                ' neighbouring records. With dblIStep below 1, the transitions of
                                ' neighbouring records cannot overlap. Example: times 0, 1 and 3
                                ' with dblIStep 0.1 give gaps of 1 and 2 at time 1, so dblTT is
                                ' 0.05.
                                If (FBCd.time - FBCd0.time) < (FBCd1.time - FBCd.time) Then
                                    dblTT = (FBCd.time - FBCd0.time) * dblIStep / 2
                                Else
                                    dblTT = (FBCd1.time - FBCd.time) * dblIStep / 2
                                End If
                                ' The previous flux holds until time minus dblTT, and this
                                ' record's flux is reached at time plus dblTT, giving a steep
                                ' linear ramp in place of a jump. In the example the points are
                                ' (0.95, previous flux) and (1.05, this flux).
                                x_values.Add(FBCd.time - dblTT)
                                x_values.Add(FBCd.time + dblTT)
                                y_values.Add(FBCd0.flux)
                                y_values.Add(FBCd.flux)
                            End If
                        End If
                        Return True
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("AtLeast2PrecipitationDataPointsMustBePresentForTheClimateDataset"), GlobalSettings.Language.Translate("ReadPrecipitationData"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                ElseIf CorrectionOption = FBC_CORRECTION_OPTIONS.GLOBAL_SPECIFICATION Then
                    If (FBCDataList Is Nothing) OrElse (FBCDataList.Count < 2) Then Return False

                    Dim lngMAXFBCIndex As Int32 = GetMaxVirtualFBCIndex(True)

                    If i > lngMAXFBCIndex Then Return False
                    If (FBCDataList IsNot Nothing) AndAlso (FBCDataList.Count - 1 > 0) Then
                        ' Under the global specification every record uses the same window, IStart
                        ' to IEnd, offset by the record's own time. The record's flux is the total
                        ' amount for that window, not a rate.
                        dblTT = IStart
                        dblT2 = IEnd
                        dblTDurationQuantity = dblT2 - dblTT

                        FBCd = ReadVirtualFBCTableRecord(i, True, flagRepeat)
                        dblTotalVolume = FBCd.flux
                        dblStartTime = FBCd.time


                        ' A dry record gives a single zero at its own time, whatever the
                        ' distribution type.
                        If dblTotalVolume = 0.0# Then
                            x_values.Add(dblStartTime)
                            y_values.Add(0.0#)
                        Else

                            dblTotalVolume *= dblTC * dblTCStep

                            If DIType = FBC_DIType.CONSTANT_LENGTH_INTERVAL Then

                                dblTolerance = Tolerance

                                ' This rate delivers the volume evenly over the window. Example:
                                ' volume 10 with IStart 0.25 and IEnd 0.75 gives dblIm 20, so the
                                ' points (t+0.25−tol, 0), (t+0.25, 20), (t+0.75−tol, 20) and
                                ' (t+0.75, 0) form a trapezoid whose ramps are Tolerance wide.
                                dblIm = dblTotalVolume / (dblTDurationQuantity * dblTC)

                                If flagRepeat Then

                                    ' With repetition on, a storm whose rising ramp starts no
                                    ' later than the model end time is drawn in full. A record
                                    ' falling exactly on the model start time also gets a zero at
                                    ' its own time, so the series opens at the start. Past the
                                    ' end, only one zero at the end time is appended, and only if
                                    ' the last point lies before it. That check reads the last
                                    ' point already in x_values, so earlier records must have
                                    ' added some.
                                    If (dblStartTime + dblTT - dblTolerance <= _modelSettings.ModelSettings.EndTime) Then
                                        If dblStartTime = _modelSettings.ModelSettings.StartTime Then
                                            x_values.Add(dblStartTime)
                                            y_values.Add(0.0#)
                                        End If
                                        x_values.Add(dblStartTime + dblTT - dblTolerance)
                                        y_values.Add(0.0#)

                                        x_values.Add(dblStartTime + dblTT)
                                        y_values.Add(dblIm)

                                        x_values.Add(dblStartTime + dblT2 - dblTolerance)
                                        y_values.Add(dblIm)

                                        x_values.Add(dblStartTime + dblT2)
                                        y_values.Add(0.0#)
                                    ElseIf x_values(x_values.Count - 1) < _modelSettings.ModelSettings.EndTime Then
                                        x_values.Add(_modelSettings.ModelSettings.EndTime)
                                        y_values.Add(0.0#)
                                    End If
                                Else
                                    x_values.Add(dblStartTime + dblTT - dblTolerance)
                                    y_values.Add(0.0#)

                                    x_values.Add(dblStartTime + dblTT)
                                    y_values.Add(dblIm)

                                    x_values.Add(dblStartTime + dblT2 - dblTolerance)
                                    y_values.Add(dblIm)

                                    x_values.Add(dblStartTime + dblT2)
                                    y_values.Add(0.0#)
                                End If

                            Else 'patch infiltration
                                ' Patch infiltration fixes a window from 0.001 to 0.999 of the
                                ' day, with ramps 0.001 wide. dblIm is therefore the volume
                                ' divided by 0.998, even where the profile sampled below spans
                                ' IStart to IEnd instead.
                                dblTolerance = 0.001
                                Dim dblPatchTT As Double = 0.001
                                Dim dblPatchT2 As Double = 0.999
                                dblIm = dblTotalVolume / ((dblPatchT2 - dblPatchTT) * dblTC)

                                ' With blnFlexPDE set, the storm is a near-full-day trapezoid.
                                ' Example: volume 1 gives dblIm of about 1.002, held from t+0.001
                                ' to t+0.998, with zeros at t and t+0.999.
                                If blnFlexPDE Then 'patch infiltration for FlexPDE

                                    x_values.Add(dblStartTime + dblPatchTT - dblTolerance)
                                    y_values.Add(0.0#)

                                    x_values.Add(dblStartTime + dblPatchTT)
                                    y_values.Add(dblIm)

                                    x_values.Add(dblStartTime + dblPatchT2 - dblTolerance)
                                    y_values.Add(dblIm)

                                    x_values.Add(dblStartTime + dblPatchT2)
                                    y_values.Add(0.0#)


                                Else

                                    ' Without blnFlexPDE, the storm is a parabola sampled at i4
                                    ' points from t+IStart up to just before t+IEnd, closed by a
                                    ' zero at t+IEnd.
                                    If flagRepeat Then

                                        ' Only the window start, without tolerance, is compared
                                        ' with the model end time here. Later records add a single
                                        ' zero at the end time, as in the trapezoid case.
                                        If (dblStartTime + dblTT <= _modelSettings.ModelSettings.EndTime) Then
                                            If dblStartTime = _modelSettings.ModelSettings.StartTime Then
                                                x_values.Add(dblStartTime)
                                                y_values.Add(0.0#)
                                            End If

                                            x_values.Add(dblStartTime + dblTT)
                                            y_values.Add(0.0#)

                                            ' Sample spacing. A window of 0.5 with i4 at 50 gives
                                            ' 0.01.
                                            dblTCTTX = dblTDurationQuantity / i4

                                            For iio = 0 To i4 - 1

                                                dblPEt = dblStartTime + dblTT + dblTCTTX * iio

                                                ' The first sample falls on t+IStart, where a zero
                                                ' was just added, so it is skipped and no time
                                                ' appears twice.
                                                If dblStartTime + dblTT <> dblPEt Then
                                                    x_values.Add(dblPEt)

                                                    ' The parabola is zero at the window edges and peaks
                                                    ' midway. The factor 6/(IEnd−IStart)^3 makes its
                                                    ' integral over the window equal dblIm. Mod 1 takes
                                                    ' the time of day, so the shape lines up with the
                                                    ' window when record times are whole days. Example:
                                                    ' a window from 0.25 to 0.75 peaks at 3·dblIm at
                                                    ' time of day 0.5.
                                                    dblPet1 = -6.0# / Math.Pow(dblT2 - dblTT, 3) * (Math.Pow(dblPEt Mod 1, 2) - (dblTT + dblT2) * (dblPEt Mod 1) + dblTT * dblT2) * dblIm
                                                    y_values.Add(dblPet1)
                                                End If

                                            Next

                                            x_values.Add(dblStartTime + dblT2)
                                            y_values.Add(0.0#)
                                        ElseIf x_values(x_values.Count - 1) < _modelSettings.ModelSettings.EndTime Then
                                            x_values.Add(_modelSettings.ModelSettings.EndTime)
                                            y_values.Add(0.0#)
                                        End If
                                    Else

                                        ' A zero at the day's own time comes before the window
                                        ' unless the window itself starts at the day start.
                                        If dblTT > 0 Then
                                            x_values.Add(dblStartTime)
                                            y_values.Add(0.0#)
                                        End If

                                        x_values.Add(dblStartTime + dblTT)
                                        y_values.Add(0.0#)

                                        dblTCTTX = dblTDurationQuantity / i4

                                        Dim iio As Int32
                                        For iio = 0 To i4 - 1

                                            dblPEt = dblStartTime + dblTT + dblTCTTX * iio

                                            ' As in the repeating branch, the first sample is
                                            ' dropped because the zero at t+IStart already covers
                                            ' that time.
                                            If dblStartTime + dblTT <> dblPEt Then
                                                x_values.Add(dblPEt)

                                                dblPet1 = -6.0# / Math.Pow(dblT2 - dblTT, 3) * (Math.Pow(dblPEt Mod 1, 2) - (dblTT + dblT2) * (dblPEt Mod 1) + dblTT * dblT2) * dblIm
                                                y_values.Add(dblPet1)
                                            End If
                                        Next

                                        ' When record i+1 is dry, zero points continue from the
                                        ' last sample at the same spacing for TDiscretization
                                        ' beyond it. The first of them falls at
                                        ' dblStartTime+dblT2. Points are added only while before
                                        ' record i+2, and only if that record is dry too; if it
                                        ' is wet, only the zero at dblStartTime+dblT2 is added.
                                        ' Example: a storm of 0.5 gives a spacing of 0.01, so a
                                        ' TDiscretization of 0.1 adds about 10 zeros.
                                        If FBCd1.ElementValue = 0.0# Then
                                            dblTDtime = dblPEt

                                            If FBCd2.ElementValue <> 0.0# Then
                                                x_values.Add(dblStartTime + dblT2)
                                                y_values.Add(0.0#)
                                            End If

                                            Do While dblTDtime < dblPEt + TDiscretization

                                                dblTDtime += dblTCTTX

                                                If (dblTDtime < FBCd2.ElementTime) AndAlso (FBCd2.ElementValue = 0.0#) Then

                                                    x_values.Add(dblTDtime)
                                                    y_values.Add(0.0#)
                                                End If
                                            Loop
                                        Else
                                            x_values.Add(dblStartTime + dblT2)
                                            y_values.Add(0.0#)
                                        End If
                                    End If


                                End If
                            End If
                        End If
                        Return True
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("AtLeast2PrecipitationDataPointsMustBePresentForTheClimateDataset'{param1}'", CBCName) & "'!", GlobalSettings.Language.Translate("ReadPrecipitationData"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                ElseIf CorrectionOption = FBC_CORRECTION_OPTIONS.DAILY_SPECIFICATION Then
                    ' The daily option needs at least two daily rows. A missing list or a single
                    ' row gives False without a message.
                    If (FBCDailyDataList Is Nothing) OrElse (FBCDailyDataList.Count < 2) Then Return False

                    Dim lngMAXFBCIndex As Int32 = GetMaxVirtualFBCDailyIndex(True)

                    If i > lngMAXFBCIndex Then Return False
                    If (FBCDailyDataList IsNot Nothing) AndAlso (FBCDailyDataList.Count - 1 > 0) Then

                        FBCdailydata = ReadVirtualFBCDailyTableRecord(i, True, flagRepeat)
                        dblTotalVolume = FBCdailydata.flux

                        dblStartTime = FBCdailydata.time
                        ' Daily rows carry the start hour and the duration in hours. Dividing by
                        ' 24 turns them into fractions of a day. Example: start 6 and duration 3
                        ' give a window from t+0.25 to t+0.375.
                        dblTT = FBCdailydata.start / 24
                        dblTDurationQuantity = FBCdailydata.duration / 24

                        dblT2 = dblTT + dblTDurationQuantity

                        ' A dry day, or one with no positive duration, gives a single zero at the
                        ' day's time and is not validated.
                        If (dblTotalVolume = 0.0#) Or (dblTDurationQuantity <= 0.0#) Then

                            x_values.Add(dblStartTime)
                            y_values.Add(0.0#)
                        Else

                            dblTotalVolume *= dblTC * dblTCStep

                            If DIType = FBC_DIType.CONSTANT_LENGTH_INTERVAL Then
                                ' The constant-rate shape is validated with the daily tolerance. A
                                ' ramp that would start before the day, or one wider than the
                                ' storm, fails here and stops the whole read with False.
                                If Not Check_ValidDailyIntensity(FBCdailydata.time, FBCdailydata.start, FBCdailydata.duration, True, DailyTolerance) Then
                                    Return False
                                End If

                                ' The tolerance is in hours, like the start and duration.
                                ' Continuing the example: volume 9 over 0.125 day gives dblIm 72,
                                ' and a DailyTolerance of 0.5 makes ramps about 0.0208 day wide.
                                dblTolerance = DailyTolerance / 24

                                dblIm = dblTotalVolume / (dblTDurationQuantity * dblTC)

                                ' The same end-time limiting as in the global specification,
                                ' applied to each day's own window.
                                If flagRepeat Then

                                    If (dblStartTime + dblTT - dblTolerance <= _modelSettings.ModelSettings.EndTime) Then
                                        If dblStartTime = _modelSettings.ModelSettings.StartTime Then
                                            x_values.Add(dblStartTime)
                                            y_values.Add(0.0#)
                                        End If

                                        x_values.Add(dblStartTime + dblTT - dblTolerance)
                                        y_values.Add(0.0#)

                                        x_values.Add(dblStartTime + dblTT)
                                        y_values.Add(dblIm)

                                        x_values.Add(dblStartTime + dblT2 - dblTolerance)
                                        y_values.Add(dblIm)

                                        x_values.Add(dblStartTime + dblT2)
                                        y_values.Add(0.0#)
                                    ElseIf x_values(x_values.Count - 1) < _modelSettings.ModelSettings.EndTime Then
                                        x_values.Add(_modelSettings.ModelSettings.EndTime)
                                        y_values.Add(0.0#)
                                    End If
                                Else
                                    x_values.Add(dblStartTime + dblTT - dblTolerance)
                                    y_values.Add(0.0#)

                                    x_values.Add(dblStartTime + dblTT)
                                    y_values.Add(dblIm)

                                    x_values.Add(dblStartTime + dblT2 - dblTolerance)
                                    y_values.Add(dblIm)

                                    x_values.Add(dblStartTime + dblT2)
                                    y_values.Add(0.0#)
                                End If

                            Else 'patch infiltration

                                ' The patch shape is validated without tolerance. A rejected day
                                ' shows the message and stops the read with False.
                                If Check_ValidDailyIntensity(FBCdailydata.time, FBCdailydata.start, FBCdailydata.duration) Then

                                    Dim dblPatchTT As Double = 0.001
                                    Dim dblPatchT2 As Double = 0.999
                                    ' As in the global branch, dblIm is the volume divided by
                                    ' 0.998, whatever the day's window.
                                    dblIm = dblTotalVolume / ((dblPatchT2 - dblPatchTT) * dblTC)


                                    If flagRepeat Then

                                        If (dblStartTime + dblTT <= _modelSettings.ModelSettings.EndTime) Then
                                            If dblStartTime = _modelSettings.ModelSettings.StartTime Then
                                                x_values.Add(dblStartTime)
                                                y_values.Add(0.0#)
                                            End If

                                            ' When the window starts after midnight a zero at the
                                            ' day's time is wanted, but the model-start check may
                                            ' already have added it. Contains keeps a second point
                                            ' from landing on the same time.
                                            If dblTT > 0 Then
                                                If Not x_values.Contains(dblStartTime) Then
                                                    x_values.Add(dblStartTime)
                                                    y_values.Add(0.0#)
                                                End If
                                            End If

                                            ' Unlike the global branch, the first sample at t plus
                                            ' the start is kept. For whole-day times the formula
                                            ' gives zero there, which stands in for the explicit
                                            ' zero the global branch adds.
                                            dblTCTTX = dblTDurationQuantity / i4
                                            For iio = 0 To i4 - 1
                                                dblPEt = dblStartTime + dblTT + (dblTCTTX * iio)
                                                x_values.Add(dblPEt)
                                                dblPet1 = -6.0# / Math.Pow(dblT2 - dblTT, 3) * (Math.Pow(dblPEt Mod 1, 2) - (dblTT + dblT2) * (dblPEt Mod 1) + dblTT * dblT2) * dblIm
                                                y_values.Add(dblPet1)
                                            Next

                                            x_values.Add(dblStartTime + dblT2)
                                            y_values.Add(0.0#)
                                        Else
                                            If x_values(x_values.Count - 1) < _modelSettings.ModelSettings.EndTime Then
                                                x_values.Add(_modelSettings.ModelSettings.EndTime)
                                                y_values.Add(0.0#)
                                            End If
                                        End If
                                    Else
                                        If dblTT > 0 Then
                                            x_values.Add(dblStartTime)
                                            y_values.Add(0.0#)
                                        End If

                                        dblTCTTX = dblTDurationQuantity / i4
                                        For iio = 0 To i4 - 1
                                            dblPEt = dblStartTime + dblTT + (dblTCTTX * iio)
                                            x_values.Add(dblPEt)
                                            dblPet1 = -6.0# / Math.Pow(dblT2 - dblTT, 3) * (Math.Pow(dblPEt Mod 1, 2) - (dblTT + dblT2) * (dblPEt Mod 1) + dblTT * dblT2) * dblIm
                                            y_values.Add(dblPet1)
                                        Next

                                        x_values.Add(dblStartTime + dblT2)
                                        y_values.Add(0.0#)
                                    End If


                                Else
                                    Return False
                                End If

                            End If


                        End If
                        Return True
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("AtLeast2PrecipitationDataPointsMustBePresentForTheClimateDataset'{param1}'", CBCName) & "'!", GlobalSettings.Language.Translate("ReadPrecipitationData"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                End If
                ' Reached when CorrectionOption is none of the three handled values, in which case
                ' nothing is added.
                Return True
            End Function

            ''' <summary>
            ''' Checks one daily storm, given in hours, against a 24-hour day. The start must lie in
            ''' 0..24, and the duration must be at most 24 and below 24 minus the start. When
            ''' blnConsiderTolerance is set, the tolerance must also be above 0, below 24, below the
            ''' duration and not above the start. Each failed check shows a message naming dblime
            ''' and the dataset. Example: start 20 with duration 5 fails, because 5 is not below 4.
            ''' </summary>
            Public Function Check_ValidDailyIntensity(ByVal dblime As Double, ByVal dblStart As Double, ByVal dblDuration As Double, Optional ByVal blnConsiderTolerance As Boolean = False, Optional ByVal dblTolerance As Double = -1) As Boolean
                Dim blnReturnValue As Boolean = False
                If (dblStart >= 0.0#) Then
                    If (dblStart <= 24.0#) Then
                        If (dblDuration <= 24.0#) Then
                            If (dblDuration < 24.0# - dblStart) Then
                                ' Without the tolerance check, the method returns True here once
                                ' the time checks pass.
                                If (blnConsiderTolerance) Then
                                    ' The default tolerance of -1 fails this test, so callers that
                                    ' ask for the tolerance check must pass a tolerance.
                                    If (dblTolerance > 0.0# AndAlso dblTolerance < 24.0#) Then
                                        If (dblTolerance < dblDuration) Then
                                            ' A tolerance no larger than the start keeps the
                                            ' rising ramp, which begins that many hours before the
                                            ' start, inside the same day. Start 0.5 with tolerance
                                            ' 1 fails.
                                            If (dblTolerance - dblStart <= 0.0#) Then
                                                blnReturnValue = True
                                            Else
                                                MessageBox.Show(GlobalSettings.Language.Translate("TR_ThePrecipitationToleranceValueIsNotLessThanTheStartingIntensityValueAtTime{param1}ForClimateDataset{param2}TheCalculationCannotCrossOverIntoAdjacentDays", dblime.ToString, CBCName), GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                            End If
                                        Else
                                            MessageBox.Show(GlobalSettings.Language.Translate("TR_ThePrecipitationToleranceValueIsNotLessThanTheIntensityDurationAtTime{param1}ForClimateDataset{param2}", dblime.ToString, CBCName), GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        End If
                                    Else
                                        MessageBox.Show(GlobalSettings.Language.Translate("TR_ThePrecipitationToleranceValueIsNotGreaterThan0AndNotLessThan24HoursAtTime{param1}ForClimateDataset{param2}", dblime.ToString, CBCName), GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                    End If
                                Else
                                    Return True
                                End If
                            Else
                                MessageBox.Show(GlobalSettings.Language.Translate("TR_TheDurationForPrecipitationIntensityIsInvalid") & Environment.NewLine & Environment.NewLine _
                               & GlobalSettings.Language.Translate("TR_ForEachDayDurationMustBeLessThan24MinusStartTime") & Environment.NewLine & Environment.NewLine _
                               & "Climate Dataset: " & CBCName & Environment.NewLine & Environment.NewLine _
                               & "Day: " & dblime.ToString, GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                        Else
                            MessageBox.Show(GlobalSettings.Language.Translate("TR_TheDurationForPrecipitationIntensityIsInvalid") & Environment.NewLine & Environment.NewLine _
                               & GlobalSettings.Language.Translate("TR_ForEachDayDurationMustBeLessThan24MinusStartTime") & Environment.NewLine & Environment.NewLine _
                               & "Climate Dataset: " & CBCName & Environment.NewLine & Environment.NewLine _
                               & "Day: " & dblime.ToString, GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                    Else
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_APrecipitationIntensityStartTimeIsNotLessThan24HoursAtTime{param1}ForClimateDataset{param2}", dblime.ToString, CBCName), GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Else
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_APrecipitationIntensityStartTimeIsNotGreaterThan0AtTime{param1}ForClimateDataset{param2}", dblime.ToString, CBCName), GlobalSettings.Language.Translate("TR_ValidatePrecipitationDailyIntensity"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

                ' blnReturnValue becomes True only on the full tolerance path, so every failing
                ' branch returns False.
                Return blnReturnValue
            End Function

            ''' <summary>
            ''' Returns the nearest record before virtual record i whose time differs from that of
            ''' record i, so a skipped duplicate of record i is never taken as its previous record.
            ''' </summary>
            Private Function ReadPreviousDistinctRecord(Of DATA_T As {ClimateTimeSeriesElement, New})(i As Integer, actualData As ArrayList, flagRepeat As Boolean) As DATA_T
                ' Time of record i, which the backward walk must move past.
                Dim time As Double = ReadVirtualTableRecord(Of DATA_T)(i, actualData, True, flagRepeat).ElementTime
                Dim j As Integer = i - 1
                Dim rec As DATA_T = ReadVirtualTableRecord(Of DATA_T)(j, actualData, True, flagRepeat)
                ' The walk stops at index 0 even if record 0 still shares the time. When equal
                ' times reach back to the first record, record 0 is returned.
                While j > 0 AndAlso rec.ElementTime = time
                    j -= 1
                    rec = ReadVirtualTableRecord(Of DATA_T)(j, actualData, True, flagRepeat)
                End While
                Return rec
            End Function

            ''' <summary>
            ''' The wrappers below bind the generic virtual-table reader and index helper to one
            ''' list each. flagNewMethod and flagRepeat pass straight through.
            ''' </summary>
            Public Function ReadVirtualFBCTableRecord(i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As FBC_DATA
                Return ReadVirtualTableRecord(Of FBC_DATA)(i, FBCDataList, flagNewMethod, flagRepeat)
            End Function

            Public Function GetMaxVirtualFBCIndex(Optional flagNewMethod As Boolean = False) As Int32
                ' Repetition for the flux table is on when either RepeatAllClimateData or
                ' RepeatFBCData is set. The daily table pairs RepeatAllClimateData with
                ' RepeatFBCDailyData in the same way.
                Return GetMaxVirtualTableIndex(Of FBC_DATA)(RepeatAllClimateData Or RepeatFBCData, FBCDataList, flagNewMethod)
            End Function

            Public Function ReadVirtualFBCDailyTableRecord(i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As FBC_DailyDATA
                Return ReadVirtualTableRecord(Of FBC_DailyDATA)(i, FBCDailyDataList, flagNewMethod, flagRepeat)
            End Function

            Public Function GetMaxVirtualFBCDailyIndex(Optional flagNewMethod As Boolean = False) As Int32
                Return GetMaxVirtualTableIndex(Of FBC_DailyDATA)(RepeatAllClimateData Or RepeatFBCDailyData, FBCDailyDataList, flagNewMethod)
            End Function


            ''' <summary>
            ''' Largest time among the potential evaporation points, built by the same per-record
            ''' rules, step transition points included. It is 0 when the data cannot be read.
            ''' Sorting x_values alone is enough because only the extreme time is needed.
            ''' </summary>
            Public Function GetmaxTimePotentialEvapData() As Double
                Dim x_values As New ArrayList
                Dim y_values As New ArrayList
                Dim dblTotalTime As Double
                If ReadPotentialEvapData(x_values, y_values) Then
                    ' If the sort reports failure, dblTotalTime keeps its default of 0.
                    If SYMENIAUtilities.Algorithms.BubbleSort(x_values.Count, x_values) Then
                        dblTotalTime = CDbl(x_values.Item(x_values.Count - 1))
                    End If
                Else
                    dblTotalTime = 0.0#
                End If
                Return dblTotalTime
            End Function
            ''' <summary>
            ''' Smallest potential evaporation time, found the same way from the first element after
            ''' sorting.
            ''' </summary>
            Public Function GetminTimePotentialEvapData() As Double
                Dim x_values As New ArrayList
                Dim y_values As New ArrayList
                Dim dblTotalTime As Double
                If ReadPotentialEvapData(x_values, y_values) Then
                    If SYMENIAUtilities.Algorithms.BubbleSort(x_values.Count, x_values) Then
                        dblTotalTime = CDbl(x_values.Item(0))
                    End If
                Else
                    dblTotalTime = 0.0#
                End If
                Return dblTotalTime
            End Function
            ''' <summary>
            ''' Potential Evaporation
            ''' </summary>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Shared Function GetPotentialEvaporationOptions(ByVal theModel As LanroRenModel) As SVOptions(Of Climate.POTENTIAL_EVAP_METHOD)
                ' The choices depend on the solver. OM adds the expression and smooth data
                ' options. GP adds Thornthwaite, and smooth data only with developer
                ' authorization. Constant, linear data, spline data, step data and Penman are
                ' offered for every solver. The second argument of each Add is the display key or
                ' label.
                Dim objOptions As New SVOptions(Of Climate.POTENTIAL_EVAP_METHOD)

                objOptions.Add(POTENTIAL_EVAP_METHOD.Potential_Constant, "TR_Constant")
                If theModel.SelectedSolver = GlobalSettings.SOLVER.OM Then
                    objOptions.Add(POTENTIAL_EVAP_METHOD.Potential_Expression, "TR_Expression")
                End If
                objOptions.Add(POTENTIAL_EVAP_METHOD.Potential_Data, "DataLinear")
                objOptions.Add(POTENTIAL_EVAP_METHOD.Potnetial_Spline_Data, "DataSplineFunction")
                If theModel.SelectedSolver = GlobalSettings.SOLVER.OM Then
                    objOptions.Add(POTENTIAL_EVAP_METHOD.Potential_Smooth_Data, "DataSmoothFunction")
                End If
                objOptions.Add(POTENTIAL_EVAP_METHOD.Potential_Step_Data, "DataStepFunction")
                objOptions.Add(POTENTIAL_EVAP_METHOD.Potential_Penman, "TR_Penman1948")

                If theModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
                    objOptions.Add(
                   POTENTIAL_EVAP_METHOD.Potential_Thornthwaite, "Thornthwaite (1948)")
                End If

                If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized AndAlso theModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
                    objOptions.Add(
                   POTENTIAL_EVAP_METHOD.Potential_Smooth_Data, "DataSmoothFunction")
                End If


                Return objOptions
            End Function

            ''' <summary>
            ''' Appends the whole potential evaporation series to the two lists, record by record.
            ''' At least two rows are required.
            ''' </summary>
            Public Function ReadPotentialEvapData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
                If EBCPotentialDataList.Count < 2 Then Return False

                Dim flagRepeat As Boolean = False
                Dim lngMaxPotentialIndex As Integer

                ' With repetition on, the loop runs over the virtual index range and reads records
                ' in repeat mode. Otherwise it covers the stored rows once.
                If RepeatAllClimateData Or RepeatEBCPotentialData Then
                    flagRepeat = True
                    lngMaxPotentialIndex = GetMaxVirtualEBCPotentialIndex(True)
                Else
                    lngMaxPotentialIndex = EBCPotentialDataList.Count - 1
                End If

                ' Starting preTime at -1 lets the first record through unless its time is exactly
                ' -1.
                Dim DblpreTime As Double = -1.0
                For i = 0 To lngMaxPotentialIndex

                    ' The first failing record ends the read with False. Points added by earlier
                    ' records stay in the lists.
                    If Not ReadSingleEBCPotentialEvapRecord(i, x_values, y_values, DblpreTime, flagRepeat) Then Return False

                Next
                Return True
            End Function
            ''' <summary>
            ''' Thornthwaite input needs at least one row. Otherwise a message names the dataset and
            ''' the result is False.
            ''' </summary>
            Public Function ValidateThornthwaiteTableData() As Boolean
                If ThornthwaiteDataList.Count < 1 Then
                    MessageBox.Show(GlobalSettings.Language.Translate("Thornthwaite Data Is Not Present For The ClimateDataset", CBCName), GlobalSettings.Language.Translate("ReadThornthwaiteData"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                Else
                    Return True
                End If
            End Function
            ''' <summary>
            ''' Copies each row's time and its three values into four parallel lists, in stored
            ''' order and without sorting, after the at-least-one-row check.
            ''' </summary>
            Public Function ReadThornthwaiteTableData(ByRef values1 As ArrayList, ByRef values2 As ArrayList, ByRef values3 As ArrayList, ByRef values4 As ArrayList) As Boolean

                If Not ValidateThornthwaiteTableData() Then Return False

                For i = 0 To ThornthwaiteDataList.Count - 1

                    Dim tdata = DirectCast(ThornthwaiteDataList(i), THORNTHWAITE_DATA)

                    values1.Add(tdata.ElementTime)
                    values2.Add(tdata.ElementValue1)
                    values3.Add(tdata.ElementValue2)
                    values4.Add(tdata.ElementValue3)

                Next

                Return True
            End Function
            ''' <summary>
            ''' Per-record step for potential evaporation, with the same duplicate rule as the
            ''' non-daily flux options. A record is skipped when its time equals preTime or the next
            ''' record's time, so the last of a run of equal times is drawn.
            ''' </summary>
            Private Function ReadSingleEBCPotentialEvapRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByRef preTime As Double = 0.0#, Optional ByVal flagRepeat As Boolean = False) As Boolean
                Dim dbltemp As Double

                Dim iii As Int32

                'read EBC information
                With Me
                    If EBCPotentialDataList.Count = 0 Then
                        Return False
                    End If

                    ' The index limit always comes from the repeat settings through
                    ' GetMaxVirtualEBCPotentialIndex, whatever flagRepeat the caller passed.
                    Dim lngMaxPotentialIndex = GetMaxVirtualEBCPotentialIndex(True)


                    If i > lngMaxPotentialIndex Then Return False

                    If (EBCPotentialDataList.Count < 2) Then Return False
                    iii = i

                    Dim rdataA As EBC_Potential_DATA = ReadVirtualEBCPotentialTableRecord(iii, True, flagRepeat)
                    If preTime = rdataA.Time Then Return True


                    Dim rdataB As EBC_Potential_DATA = ReadVirtualEBCPotentialTableRecord(iii + 1, True, flagRepeat)


                    If rdataB.Time = rdataA.Time Then
                        Return True
                    End If
                    preTime = rdataA.Time


                    ' The linear, spline and smooth data methods all take one point per record at
                    ' the record's own time.
                    If (CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Data) OrElse
                    (CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potnetial_Spline_Data) OrElse
                    (CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Smooth_Data) Then 'linear
                        x_values.Add(rdataA.Time)
                        y_values.Add(rdataA.PE)
                    ElseIf CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Step_Data Then
                        ' Step data follows the flux step shape, but the half-width is fixed at
                        ' one twentieth of the relevant gap instead of coming from a transition
                        ' setting.
                        If i = 0 Then
                            x_values.Add(rdataA.Time)
                            y_values.Add(rdataA.PE)
                        ElseIf i = lngMaxPotentialIndex Then
                            Dim rdataPre As EBC_Potential_DATA = ReadPreviousDistinctRecord(Of EBC_Potential_DATA)(i, EBCPotentialDataList, flagRepeat)

                            ' Example: previous time 4 with PE 2 and last time 6 with PE 4 give
                            ' dbltemp 0.1 and the points (5.9, 2) and (6, 3).
                            dbltemp = (((rdataA.Time - rdataPre.Time) / 10.0# / 2.0#))
                            x_values.Add(rdataA.Time - dbltemp)
                            x_values.Add(rdataA.Time)
                            y_values.Add(rdataPre.PE)
                            y_values.Add(rdataPre.PE + ((rdataA.PE - rdataPre.PE) / 2.0F))
                        Else
                            Dim rdataB0 As EBC_Potential_DATA = ReadPreviousDistinctRecord(Of EBC_Potential_DATA)(i, EBCPotentialDataList, flagRepeat)
                            Dim rdataB1 As EBC_Potential_DATA = ReadVirtualEBCPotentialTableRecord(i + 1, True, flagRepeat)

                            ' The smaller gap sets the half-width. Example: times 0, 2 and 3 give
                            ' gaps of 2 and 1 at time 2, so dbltemp is 0.05 and the points are
                            ' (1.95, previous PE) and (2.05, this PE).
                            If (rdataA.Time - rdataB0.Time < rdataB1.Time - rdataA.Time) Then
                                dbltemp = (((rdataA.Time - rdataB0.Time) / 10.0# / 2.0#))
                            Else
                                dbltemp = (((rdataB1.Time - rdataA.Time) / 10.0# / 2.0#))
                            End If
                            x_values.Add(rdataA.Time - dbltemp)
                            x_values.Add(rdataA.Time + dbltemp)
                            y_values.Add(rdataB0.PE)
                            y_values.Add(rdataA.PE)
                        End If
                    End If
                End With
                Return True
            End Function

            Public Function ReadVirtualEBCPotentialTableRecord(i As Integer, Optional flagNewMethod As Boolean = False, Optional flagRepeat As Boolean = False) As EBC_Potential_DATA
                Return ReadVirtualTableRecord(Of EBC_Potential_DATA)(i, EBCPotentialDataList, flagNewMethod, flagRepeat)
            End Function

            Public Function GetMaxVirtualEBCPotentialIndex(Optional flagNewMethod As Boolean = False) As Int32
                ' Potential evaporation repeats when either RepeatAllClimateData or
                ' RepeatEBCPotentialData is set.
                Return GetMaxVirtualTableIndex(Of EBC_Potential_DATA)(RepeatAllClimateData Or RepeatEBCPotentialData, EBCPotentialDataList, flagNewMethod)
            End Function


            ''' <summary>
            ''' LINEAR, SMOOTH, STEP_FUNCTION and SPLINE take the time from CTDataList. AVERAGE,
            ''' SIN_FUNCTION and SMOOTH_COS_FUNCTION take it from CTMinMaxDataList. Any other CTType
            ''' returns 0.
            ''' </summary>
            Public Function GetMaxTimeAirTemperature() As Double
                'read in the x values
                Dim dblTotalTime As Double

                If CTType = INTERPOLATION_METHOD.LINEAR Or
                CTType = INTERPOLATION_METHOD.SMOOTH Or
                CTType = INTERPOLATION_METHOD.STEP_FUNCTION Or
                CTType = INTERPOLATION_METHOD.SPLINE Then

                    ' Relies on the sort leaving the list ascending by time, so that its last
                    ' element holds the largest time. The list must have at least one row.
                    Algorithms.QuickSortIncreasing_ArrayList(Of CT_DATA)(CTDataList)
                    Dim rdata As CT_DATA = CTDataList(CTDataList.Count - 1)
                    dblTotalTime = rdata.ElementTime

                ElseIf CTType = INTERPOLATION_METHOD.AVERAGE OrElse
                CTType = INTERPOLATION_METHOD.SIN_FUNCTION OrElse
                CTType = INTERPOLATION_METHOD.SMOOTH_COS_FUNCTION Then

                    ' The min/max list is sorted by its own helper and its last element is taken
                    ' in the same way.
                    Algorithms.QuickSortIncreasingMAXMIN_ArrayList(Of CT_MINMAX_DATA)(CTMinMaxDataList)
                    Dim rdata As CT_MINMAX_DATA = CTMinMaxDataList(CTMinMaxDataList.Count - 1)
                    dblTotalTime = rdata.ElementTime

                End If

                Return dblTotalTime
            End Function


        End Class

    End Class

End Namespace
