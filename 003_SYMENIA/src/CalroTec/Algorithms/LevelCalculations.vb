' Works out evenly spaced level sets from a lower limit, an upper limit, a step and a level count,
' and keeps four text boxes holding those values consistent as a user edits them. Every
' GenerateLevels overload funnels into GenerateLevelsHelper: a Double third argument is read as a
' step and turned into a level count, an Integer one is read as the count itself. The count-based
' helper hands the work to loose_label and rebuilds the count from what comes back.
' UpdateInputValues parses the boxes and normalises count and step. Then, by edited box and
' ruleset, it fills in or moves the other values through the Calculate methods, guarded by
' TestDeltaSize. MakeDefaultFosContourLevels stands apart and builds a fixed three-band ladder.
Imports System.Windows.Forms
Imports SYMENIA.SYMENIAUtilities.Algorithms

Namespace CalroTec.Algorithms
''' <summary>
''' Has only Shared members and no fields, so each call works solely on its arguments and, for
''' UpdateInputValues, on the text boxes it is handed.
''' </summary>
Public Class LevelCalculations
#Region "enum"
    ''' <summary>
    ''' Result of UpdateInputValues; OK_VALID is the only success value, and the error members name
    ''' the box the caller should flag more than the exact cause, e.g. a step found too fine after a
    ''' minimum edit comes back as ERR_MINIMUM_TOO_LARGE.
    ''' </summary>
    Public Enum INPUT_STATUS
        ERR_NOT_ENOUGH_DATA
        ERR_MINIMUM_TOO_LARGE
        ERR_MAXIMUM_TOO_SMALL
        ERR_TOO_MANY_INTERVALS
        ERR_DELTA_TOO_SMALL
        OK_VALID
    End Enum
    ''' <summary>
    ''' Chooses the interval cap in MaxIntervals and what UpdateInputValues keeps when values
    ''' conflict: the AVOID_CHANGING_DELTA members keep the typed step and move a limit, the
    ''' AVOID_CHANGING_MIN_MAX members keep the limits and snap the step.
    ''' </summary>
    Public Enum RULESET
        CONTOURING_AVOID_CHANGING_DELTA
        CONTOURING_AVOID_CHANGING_MIN_MAX
        GRIDS_AVOID_CHANGING_DELTA
        GRIDS_AVOID_CHANGING_MIN_MAX
    End Enum
    ''' <summary>
    ''' Tells UpdateInputValues which box was just edited; that box's value is kept where possible
    ''' and the others are derived around it.
    ''' </summary>
    Public Enum CHANGED_TEXT_FIELD
        MINIMUM_VALUE
        MAXIMUM_VALUE
        DELTA
        NUM_INTERVALS
    End Enum

#End Region

#Region "Constants"
    ''' <summary>
    ''' Cap on the level count for both contouring rulesets; larger counts are clamped, which makes
    ''' the step coarser than requested.
    ''' </summary>
    Private Const MAX_CONTOURING_INTERVALS As Integer = 256
    ''' <summary>
    ''' Cap on the level count for both grid rulesets.
    ''' </summary>
    Private Const MAX_GRID_INTERVALS As Integer = 10000
    ''' <summary>
    ''' Used by TestDeltaSize: a step fails when twice the step is below this fraction of the range,
    ''' so for a range of 100 any step under 0.01 is rejected.
    ''' </summary>
    Private Const MIN_DELTA As Double = 0.0002
#End Region

#Region "Private Shared Functions"
    ''' <summary>
    ''' The Case Else value only applies to a RULESET value outside the four named members; it makes
    ''' the cap checks that use it pass for any count.
    ''' </summary>
    Private Shared Function MaxIntervals(ruleSet As RULESET) As Integer
        Select Case ruleSet
            Case RULESET.CONTOURING_AVOID_CHANGING_DELTA,
                RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX
                Return MAX_CONTOURING_INTERVALS
            Case RULESET.GRIDS_AVOID_CHANGING_DELTA,
                RULESET.GRIDS_AVOID_CHANGING_MIN_MAX
                Return MAX_GRID_INTERVALS
            Case Else
                Return Integer.MaxValue
        End Select
    End Function
#End Region

#Region "Overloaded Level Generation Functions"
#Region "GenerateLevels"
    ''' <summary>
    ''' Takes neither step nor count; the fixed request of 10 is an Integer constant, so it selects
    ''' the count-based helper, not the step-based one, and only the adjusted limits are returned.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double)
        'set default value for # of intervals
        Const requestedIntervals = 10
        ' Receive helper outputs that this overload does not expose; their values are dropped.
        Dim rtnMinDigits = 0
        Dim rtnDelta = 0.0
        Dim newDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            requestedIntervals,
            newMinValue,
            newMaxValue,
            rtnMinDigits,
            rtnDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Step-based: the Double deltaSuggestion becomes a level count inside the helper. It differs
    ''' from the next overload only in the type of its last ByRef, so the type of the variable the
    ''' caller passes decides whether the count or the step comes back.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        deltaSuggestion As Double,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer)
        Dim rtnDelta = 0.0
        Dim newDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            deltaSuggestion,
            newMinValue,
            newMaxValue,
            newIntervals,
            rtnDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Same as the previous overload, but returns the resulting step instead of the count.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        deltaSuggestion As Double,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newDelta As Double)
        'set default value for # of intervals
        Dim rtnIntervals = 0
        Dim newDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            deltaSuggestion,
            newMinValue,
            newMaxValue,
            rtnIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Returns both the level count and the step produced from the step suggestion.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        deltaSuggestion As Double,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double)
        Dim newDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            deltaSuggestion,
            newMinValue,
            newMaxValue,
            newIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Exposes every helper output, including the newDigits value filled by loose_label.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        deltaSuggestion As Double,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double,
        ByRef newDigits As Integer)
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            deltaSuggestion,
            newMinValue,
            newMaxValue,
            newIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Builds the level list itself from a step suggestion, ascending from the adjusted minimum.
    ''' </summary>
    Public Shared Function GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        deltaSuggestion As Double) As List(Of Double)
        Dim newMin = 0.0
        Dim newMax = 0.0
        Dim rtnIntervals = 0
        Dim rtnDelta = 0.0
        Dim rtnDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            deltaSuggestion,
            newMin,
            newMax,
            rtnIntervals,
            rtnDelta,
            rtnDigits)
        Dim rtnLevels = New List(Of Double)
        ' The half-step margin on the bound lets the level at newMax be reached even if repeated
        ' additions of rtnDelta land slightly above it. Example: 0 to 1 in steps of 0.1, the tenth
        ' sum may be a hair over 1; the bound 1.05 still includes exactly one final level.
        For d = newMin To newMax + (rtnDelta / 2) Step rtnDelta
            ' Each accumulated loop value is passed through Miscellaneous.RoundSignificantDigits
            ' with 10 before it is stored, rather than the raw sum.
            rtnLevels.Add(Miscellaneous.RoundSignificantDigits(d, 10))
        Next
        Return rtnLevels
    End Function
#End Region
#Region "GenerateLevels by interval"


    ''' <summary>
    ''' Count-based family: an Integer third argument is the requested number of levels, not a step,
    ''' so passing 10 here and 10.0 to the step family give different results.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        intervalSuggestion As Integer,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer)
        Dim delta = 0.0
        Dim newDigits = 0
        GenerateLevelsHelper(
                minValueSuggestion,
                maxValueSuggestion,
                intervalSuggestion,
                newMinValue,
                newMaxValue,
                newIntervals,
                delta,
                newDigits)
    End Sub
    ''' <summary>
    ''' Same as the previous overload, but returns the resulting step instead of the count.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        intervalSuggestion As Integer,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newDelta As Double)
        Dim newIntervals = 0
        Dim newDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            intervalSuggestion,
            newMinValue,
            newMaxValue,
            newIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Returns both the level count and the step produced from the count suggestion.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        intervalSuggestion As Integer,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double)
        Dim newDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            intervalSuggestion,
            newMinValue,
            newMaxValue,
            newIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Exposes every helper output, including newDigits.
    ''' </summary>
    Public Shared Sub GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        intervalSuggestion As Integer,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double,
        ByRef newDigits As Integer)
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            intervalSuggestion,
            newMinValue,
            newMaxValue,
            newIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' Count-based counterpart of the step-based list overload; the enumeration that follows is the
    ''' same.
    ''' </summary>
    Public Shared Function GenerateLevels(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        intervalSuggestion As Integer) As List(Of Double)
        Dim newMin = 0.0
        Dim newMax = 0.0
        Dim rtnIntervals = 0
        Dim rtnDelta = 0.0
        Dim rtnDigits = 0
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            intervalSuggestion,
            newMin,
            newMax,
            rtnIntervals,
            rtnDelta,
            rtnDigits)
        Dim rtnLevels = New List(Of Double)
        ' Same half-step margin on the upper bound as in the step-based list overload.
        For d = newMin To newMax + (rtnDelta / 2) Step rtnDelta
            rtnLevels.Add(Miscellaneous.RoundSignificantDigits(d, 10))
        Next
        Return rtnLevels
    End Function
#End Region

#Region "Helper Functions"
    ''' <summary>
    ''' Turns a step suggestion into a level count and defers to the count-based helper, so the
    ''' suggested step is not kept; the returned newDelta is whatever loose_label produces.
    ''' </summary>
    Private Shared Sub GenerateLevelsHelper(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        deltaSuggestion As Double,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double,
        ByRef newDigits As Integer)
        ' CInt rounds to nearest with halves to even, and one is added because the count is of
        ' levels, not gaps. Example: 0 to 100 with step 10 gives 10 + 1 = 11; step 40 gives 2.5,
        ' rounded to 2, so 3 levels.
        Dim suggestedIntervals = CInt((maxValueSuggestion - minValueSuggestion) / deltaSuggestion) + 1
        GenerateLevelsHelper(
            minValueSuggestion,
            maxValueSuggestion,
            suggestedIntervals,
            newMinValue,
            newMaxValue,
            newIntervals,
            newDelta,
            newDigits)
    End Sub
    ''' <summary>
    ''' The one place limits, step and digits are produced; loose_label gets the suggestions and
    ''' fills newMinValue, newMaxValue, newDelta and newDigits through its ByRef parameters, with
    ''' False as its last argument.
    ''' </summary>
    Private Shared Sub GenerateLevelsHelper(
        minValueSuggestion As Double,
        maxValueSuggestion As Double,
        intervalsSuggestion As Integer,
        ByRef newMinValue As Double,
        ByRef newMaxValue As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double,
        ByRef newDigits As Integer)
        loose_label(
            minValueSuggestion, maxValueSuggestion,
            intervalsSuggestion,
            newMinValue,
            newMaxValue,
            newDelta,
            newDigits,
            False
            )
        ' The count is rebuilt from loose_label's outputs as gaps plus one rather than taken from
        ' the request. Example: limits 0 and 50 with step 10 give 5 + 1 = 6 levels, whatever count
        ' was asked for.
        newIntervals = CInt((newMaxValue - newMinValue) / newDelta + 1)
    End Sub
#End Region

#End Region

#Region "Public Calculation & Validation Functions"
    ''' <summary>
    ''' Places the minimum so that intervals levels spaced by delta end exactly at maxValue;
    ''' intervals counts levels, hence intervals - 1 gaps.
    ''' </summary>
    Public Shared Sub CalculateNewMinValue(
        intervals As Integer,
        maxValue As Single,
        delta As Single,
        ByRef newMinValue As Single)
        ' Example: 11 levels ending at 100 with step 10 give 100 - 10 * 10 = 0, passed through
        ' FloorSignificantDigits with 10.
        newMinValue = Miscellaneous.FloorSignificantDigits(maxValue - (intervals - 1) * delta, 10)
    End Sub
    Public Shared Sub CalculateNewMinValue(
        intervals As Integer,
        maxValue As Double,
        delta As Double,
        ByRef newMinValue As Double)
        ' Double version of the Single overload above; same formula.
        newMinValue = Miscellaneous.FloorSignificantDigits(maxValue - (intervals - 1) * delta, 10)
    End Sub
    ''' <summary>
    ''' Places the maximum so that intervals levels spaced by delta start at minValue.
    ''' </summary>
    Public Shared Sub CalculateNewMaxValue(
        intervals As Integer,
        minValue As Single,
        delta As Single,
        ByRef newMaxValue As Single)
        ' Example: 6 levels from 0 with step 10 give 0 + 5 * 10 = 50, passed through
        ' CeilingSignificantDigits with 10.
        newMaxValue = Miscellaneous.CeilingSignificantDigits(minValue + (intervals - 1) * delta, 10)
    End Sub
    Public Shared Sub CalculateNewMaxValue(
        intervals As Integer,
        minValue As Double,
        delta As Double,
        ByRef newMaxValue As Double)
        ' Double version of the Single overload above; same formula.
        newMaxValue = Miscellaneous.CeilingSignificantDigits(minValue + (intervals - 1) * delta, 10)
    End Sub
    ''' <summary>
    ''' Spreads requestedIntervals levels evenly over the range. Counts below 2 are treated as 2, so
    ''' the divisor is never zero or negative and the largest step is the whole range. Example: 0 to
    ''' 100 with 5 levels gives 25; with 0 or 1 levels it gives 100.
    ''' </summary>
    Public Shared Sub CalculateNewDeltaFromIntervals(
        minValue As Single,
        maxValue As Single,
        requestedIntervals As Integer,
        ByRef newDelta As Single)
        newDelta = Miscellaneous.RoundSignificantDigits(
            (maxValue - minValue) / (Math.Max(requestedIntervals, 2) - 1), 10)
    End Sub
    ''' <summary>
    ''' Double version of the Single overload above; same clamping of the count.
    ''' </summary>
    Public Shared Sub CalculateNewDeltaFromIntervals(
        minValue As Double,
        maxValue As Double,
        requestedIntervals As Integer,
        ByRef newDelta As Double)
        newDelta = Miscellaneous.RoundSignificantDigits(
            (maxValue - minValue) / (Math.Max(requestedIntervals, 2) - 1), 10)
    End Sub
    ''' <summary>
    ''' Turns a step into a level count clamped to 2 up to MaxIntervals(ruleSet), then snaps the
    ''' step so it divides the range exactly; callers compare the snapped step with the typed one to
    ''' see whether it fitted.
    ''' </summary>
    Public Shared Sub CalculateNewIntervalsFromDelta(
        ruleSet As RULESET,
        minValue As Single,
        maxValue As Single,
        requestedDelta As Single,
        ByRef newIntervals As Integer,
        ByRef newDelta As Single)
        ' The Double is converted to Integer on assignment, rounding to nearest with halves to
        ' even. Math.Max with 1 makes a step larger than the range, or a negative one, give 2
        ' levels. Example: 0 to 100 with step 30 gives 3.33 + 1 = 4.33, stored as 4.
        newIntervals = (Math.Max((maxValue - minValue) / requestedDelta, 1.0F) + 1)
        If newIntervals < 2 Then newIntervals = 2
        ' Clamping to the cap coarsens the step: 0 to 100 with step 0.1 asks for 1001 levels, a
        ' contouring ruleset allows 256, so the step becomes 100 / 255.
        If newIntervals > MaxIntervals(ruleSet) Then newIntervals = MaxIntervals(ruleSet)
        ' With 4 levels over 0 to 100 this gives 100 / 3 through RoundSignificantDigits with 10,
        ' which is not equal to a typed 30.
        newDelta = Miscellaneous.RoundSignificantDigits(
            (maxValue - minValue) / (newIntervals - 1), 10)
    End Sub
    Public Shared Sub CalculateNewIntervalsFromDelta(
        ruleSet As RULESET,
        minValue As Double,
        maxValue As Double,
        requestedDelta As Double,
        ByRef newIntervals As Integer,
        ByRef newDelta As Double)
        ' Same conversion and rounding as the Single overload above.
        newIntervals = (Math.Max((maxValue - minValue) / requestedDelta, 1.0) + 1)
        If newIntervals < 2 Then newIntervals = 2
        If newIntervals > MaxIntervals(ruleSet) Then newIntervals = MaxIntervals(ruleSet)
        newDelta = Miscellaneous.RoundSignificantDigits(
            (maxValue - minValue) / (newIntervals - 1), 10)

    End Sub
    ''' <summary>
    ''' Snaps a requested step to one that divides the range into whole gaps, like
    ''' CalculateNewIntervalsFromDelta but with no ruleset and no cap on the count.
    ''' </summary>
    Public Shared Sub ValidateNewDelta(
        minValue As Single,
        maxValue As Single,
        requestedDelta As Single,
        ByRef newDelta As Single)
        ' At least two levels result, so the divisor below is never zero. Example: 0 to 10 with
        ' step 3 gives CInt(4.33) = 4 levels and a step of 10 / 3.
        Dim newIntervals = CInt(Math.Max((maxValue - minValue) / requestedDelta, 1.0F) + 1)
        newDelta = Miscellaneous.RoundSignificantDigits(
            (maxValue - minValue) / (newIntervals - 1), 10)
    End Sub
    Public Shared Sub ValidateNewDelta(
        minValue As Double,
        maxValue As Double,
        requestedDelta As Double,
        ByRef newDelta As Double)
        ' Same derivation as the Single overload above.
        Dim newIntervals = CInt(Math.Max((maxValue - minValue) / requestedDelta, 1.0) + 1)
        newDelta = Miscellaneous.RoundSignificantDigits(
            (maxValue - minValue) / (newIntervals - 1), 10)
    End Sub
    ''' <summary>
    ''' True means the step is too fine for the range. Example: range 100 and step 0.005 give 0.01 /
    ''' 100 = 0.0001, below MIN_DELTA, so True; step 0.01 gives exactly 0.0002 and passes. Math.Abs
    ''' makes the order of the limits irrelevant.
    ''' </summary>
    Private Shared Function TestDeltaSize(
        minValue As Double,
        maxValue As Double,
        deltaValue As Double) As Boolean
        Return ((2 * deltaValue) / Math.Abs(minValue - maxValue)) < MIN_DELTA

    End Function
    ''' <summary>
    ''' Reconciles the four boxes after one is edited, reading and writing them in place, so
    ''' corrected values show up directly; the return value only reports whether the set is complete
    ''' and acceptable. Nothing is derived until at least three of the four values parse.
    ''' </summary>
    Public Shared Function UpdateInputValues(
        textField As CHANGED_TEXT_FIELD,
        ruleSet As RULESET,
        txtMinValue As TextBox,
        txtMaxValue As TextBox,
        txtDelta As TextBox,
        txtIntervals As TextBox) As INPUT_STATUS
        'validate input data
        Dim validInputCount = 0
        ' NaN marks the value as missing for the IsNaN checks in the cases below.
        Dim minValue = Double.NaN
        If Not String.IsNullOrEmpty(txtMinValue.Text) AndAlso
            Double.TryParse(txtMinValue.Text, minValue) Then
            validInputCount += 1
        Else
            ' TryParse leaves 0 when it fails, so NaN must be restored here or unparsable text
            ' would act as a real 0.
            minValue = Double.NaN
        End If
        Dim maxValue = Double.NaN
        If Not String.IsNullOrEmpty(txtMaxValue.Text) AndAlso
            Double.TryParse(txtMaxValue.Text, maxValue) Then
            validInputCount += 1
        Else
            ' Same NaN restore as for the minimum.
            maxValue = Double.NaN
        End If
        ' Needs both limits parsed; the error names the limit just edited, and an edit to any box
        ' other than the minimum is reported against the maximum.
        If validInputCount >= 2 AndAlso minValue >= maxValue Then
            If textField = CHANGED_TEXT_FIELD.MINIMUM_VALUE Then
                Return INPUT_STATUS.ERR_MINIMUM_TOO_LARGE
            Else
                Return INPUT_STATUS.ERR_MAXIMUM_TOO_SMALL
            End If
        End If
        ' Zero stays the marker for a missing or unparsable count; since parsed counts are raised
        ' to at least 2 below, intervals <= 0 later always means the box held no integer.
        Dim intervals = 0
        If Not String.IsNullOrEmpty(txtIntervals.Text) AndAlso
            Integer.TryParse(txtIntervals.Text, intervals) Then
            ' A count below 2 becomes 2 and is written back; with both limits known the step box
            ' is refreshed to match, e.g. 0 to 100 then gets a step of 100.
            If intervals < 2 Then
                intervals = 2
                txtIntervals.Text = intervals.ToString()
                If validInputCount = 2 Then
                    Dim delta = Double.NaN
                    CalculateNewDeltaFromIntervals(minValue, maxValue, intervals,
                                               delta)
                    txtDelta.Text = delta.ToString()
                End If
            ElseIf intervals > MaxIntervals(ruleSet) Then

                ' A count above the ruleset cap drops to the cap, with the same step refresh; e.g.
                ' 300 under a contouring ruleset becomes 256.
                intervals = MaxIntervals(ruleSet)
                txtIntervals.Text = intervals.ToString()
                If validInputCount = 2 Then
                    Dim delta = Double.NaN
                    CalculateNewDeltaFromIntervals(minValue, maxValue, intervals,
                                               delta)
                    txtDelta.Text = delta.ToString()
                End If
            End If
            ' A clamped count still counts as a valid input.
            validInputCount += 1
        End If
        Dim deltaValue = Double.NaN
        If Not String.IsNullOrEmpty(txtDelta.Text) AndAlso
            Double.TryParse(txtDelta.Text, deltaValue) Then
            ' validInputCount is 3 here only when both limits and the count parsed, so under the
            ' limit-keeping rulesets any edit other than to the step replaces the typed step with
            ' one derived from the count; later limit-keeping branches therefore see a step that
            ' already fits.
            If (ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX OrElse
                ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX) AndAlso
                textField <> CHANGED_TEXT_FIELD.DELTA AndAlso validInputCount = 3 Then
                CalculateNewDeltaFromIntervals(minValue, maxValue, intervals, deltaValue)
                txtDelta.Text = deltaValue.ToString()
            ElseIf deltaValue <= 0 AndAlso validInputCount = 2 AndAlso intervals <= 0 Then
                CalculateNewDeltaFromIntervals(minValue, maxValue, 10, deltaValue)
                txtDelta.Text = deltaValue.ToString()
            ElseIf deltaValue <= 0 Then
                deltaValue = 1.0
                txtDelta.Text = deltaValue.ToString()
            End If
            validInputCount += 1
        Else
            ' Same NaN restore as for the limits.
            deltaValue = Double.NaN
        End If


        'validate against the ruleset
        If validInputCount <= 2 Then Return INPUT_STATUS.ERR_NOT_ENOUGH_DATA

        ' At least three values parsed, so whenever one is missing the other three are present,
        ' which lets each case fill the gap without further checks. Each case returns from the
        ' first branch that applies.
        Select Case textField
            ' An emptied minimum is refilled from maximum, count and step, e.g. 11 levels ending
            ' at 100 with step 10 give 0; otherwise the other boxes are adjusted around the new
            ' minimum.
            Case CHANGED_TEXT_FIELD.MINIMUM_VALUE
                'for min value be empty, ...
                If String.IsNullOrEmpty(txtMinValue.Text) Then
                    'user wants to clear the value so we calculate a min from the other values and fill it in.
                    CalculateNewMinValue(intervals, maxValue, deltaValue, minValue)
                    txtMinValue.Text = minValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                ' Text present but not a number: nothing is derived until it parses.
                If Double.IsNaN(minValue) Then
                    'user didn't finish entering data
                    Return INPUT_STATUS.ERR_NOT_ENOUGH_DATA
                End If
                ' Maximum missing means count and step both parsed, so the maximum is extended
                ' from the new minimum.
                If Double.IsNaN(maxValue) Then
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                If minValue >= maxValue Then
                    'the user is stepping on the right wheels with this change so:
                    Return INPUT_STATUS.ERR_MINIMUM_TOO_LARGE
                End If

                ' No count entered, limits kept: the count comes from the step and the step is
                ' snapped, e.g. 0 to 100 with step 30 gives 4 levels and 100 / 3. The size test
                ' runs before this branch writes any box, so a rejection leaves count and step
                ' unchanged.
                If intervals <= 0 AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX) Then
                    'calculate new intervals
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MINIMUM_TOO_LARGE
                    End If
                    txtIntervals.Text = intervals.ToString()
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' No count entered, step kept: the count comes from the step, its snapped step is
                ' discarded into temp, and the maximum moves so the typed step fits, e.g. 0 to 100
                ' with step 30 gives 4 levels and a maximum of 90.
                If intervals <= 0 AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA) Then
                    'calculate new intervals, maxValue
                    Dim temp = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                               deltaValue, intervals, temp)
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MINIMUM_TOO_LARGE
                    End If
                    txtMaxValue.Text = maxValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' Step missing, so minimum, maximum and count all parsed and the step is derived
                ' from them.
                If Double.IsNaN(deltaValue) Then
                    'calculate a new delta value
                    CalculateNewDeltaFromIntervals(minValue, maxValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MINIMUM_TOO_LARGE
                    End If
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' All four present. The step here was already recomputed from the count during
                ' parsing, so the count normally comes back unchanged, e.g. 0 to 100 with 5 levels
                ' has step 25 and yields 5 again.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX Then
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MINIMUM_TOO_LARGE
                    End If
                    txtIntervals.Text = intervals.ToString()
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                ' All four present, step kept: when the typed step does not divide the range the
                ' maximum moves to min + (count - 1) * step; this branch makes no size test.
                ' Example: 0 to 100 with step 30 gives 4 levels and maximum 90.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA Then
                    Dim stepDelta = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, stepDelta)
                    ' Exact comparison: a fitting step must match the snapped one exactly, as with
                    ' 25 over 0 to 100, where 100 / 4 is exactly 25 and the maximum stays 100.
                    If stepDelta <> deltaValue Then
                        CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    End If
                    txtMaxValue.Text = maxValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

            ' Step edited. An emptied step is rebuilt from the count; when that step is too fine
            ' the error blames the count if it is above 2, otherwise the step.
            Case CHANGED_TEXT_FIELD.DELTA
                'for delta to be emtpy, ...
                If String.IsNullOrEmpty(txtDelta.Text) Then
                    CalculateNewDeltaFromIntervals(minValue, maxValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        'there are too many intervals
                        If intervals > 2 Then
                            Return INPUT_STATUS.ERR_TOO_MANY_INTERVALS
                        Else
                            Return INPUT_STATUS.ERR_DELTA_TOO_SMALL
                        End If
                    End If
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                ' Text present but not a number: nothing is derived until it parses.
                If Double.IsNaN(deltaValue) Then
                    'user didn't finish entering data
                    Return INPUT_STATUS.ERR_NOT_ENOUGH_DATA
                End If
                ' Either limit missing: it is rebuilt from the other limit, the count and the new
                ' step.
                If Double.IsNaN(minValue) Then
                    CalculateNewMinValue(intervals, maxValue, deltaValue, minValue)
                    txtMinValue.Text = minValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                If Double.IsNaN(maxValue) Then
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' No count entered, limits kept: the count comes from the new step and the step is
                ' snapped; a step that is too fine is reported against the step.
                If intervals <= 0 AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX) Then
                    'calculate new intervals
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_DELTA_TOO_SMALL
                    End If
                    txtIntervals.Text = intervals.ToString()
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' No count entered, step kept: the count comes from the step and the maximum
                ' moves, with no size test before the boxes are written.
                If intervals <= 0 AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA) Then
                    'calculate new intervals, maxValue
                    Dim temp = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, temp)
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' The limits are kept here. If the typed step does not divide the range, it is
                ' snapped to one that does before the size test, so in this branch the maximum
                ' stays as typed.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX Then
                    Dim stepDelta = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, stepDelta)
                    ' Example: 0 to 100 with typed step 30 gives 4 levels and 100 / 3 in the step
                    ' box; typed step 25 equals 100 / 4 and the box is left as typed.
                    If stepDelta <> deltaValue Then
                        deltaValue = stepDelta
                        txtDelta.Text = deltaValue.ToString()
                    End If
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_DELTA_TOO_SMALL
                    End If
                    txtMaxValue.Text = maxValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' All four present, step kept: the count box wins over the maximum, which becomes
                ' min + (count - 1) * step, e.g. 0 with 6 levels of 10 gives 50.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA Then
                    'calculate maxValue
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

            ' Count edited. An emptied count is derived from the step, either keeping the limits
            ' and snapping the step or keeping the step and moving the maximum, depending on the
            ' ruleset.
            Case CHANGED_TEXT_FIELD.NUM_INTERVALS
                'for intervals to be emtpy, ...
                If String.IsNullOrEmpty(txtIntervals.Text) AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX) Then
                    'calculate new intervals
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        'there are too many intervals
                        If intervals > 2 Then
                            Return INPUT_STATUS.ERR_TOO_MANY_INTERVALS
                        Else
                            Return INPUT_STATUS.ERR_DELTA_TOO_SMALL
                        End If
                    End If
                    txtIntervals.Text = intervals.ToString()
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                If String.IsNullOrEmpty(txtIntervals.Text) AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA) Then

                    'calculate new intervals, maxValue
                    Dim temp = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                               deltaValue, intervals, temp)
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' Text present but not an integer, so TryParse left 0.
                If intervals <= 0 Then
                    'user didn't finish entering data
                    Return INPUT_STATUS.ERR_NOT_ENOUGH_DATA
                End If
                ' A missing limit is rebuilt from the other limit, the new count and the step.
                If Double.IsNaN(minValue) Then
                    CalculateNewMinValue(intervals, maxValue, deltaValue, minValue)
                    txtMinValue.Text = minValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                If Double.IsNaN(maxValue) Then
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' Limits kept: the step follows the new count, e.g. 0 to 100 with 6 levels gives
                ' 20; parsing may already have put this value in the step box.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX Then
                    'calculate new delta
                    CalculateNewDeltaFromIntervals(minValue, maxValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        If intervals > 2 Then
                            Return INPUT_STATUS.ERR_TOO_MANY_INTERVALS
                        Else
                            Return INPUT_STATUS.ERR_DELTA_TOO_SMALL
                        End If
                    End If
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' Step kept: the maximum follows the new count, e.g. 0 with step 10 and 11 levels
                ' gives 100.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA Then
                    'calculate a new maxValue
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

            ' Maximum edited: mirrors the minimum case, but where a limit must move to fit the
            ' step it is the minimum, so the maximum just typed stays put.
            Case CHANGED_TEXT_FIELD.MAXIMUM_VALUE
                'for maxValue to be emtpy, ...
                If String.IsNullOrEmpty(txtMaxValue.Text) Then
                    ' Empty maximum rebuilt from minimum, count and step, e.g. 0 + (11 - 1) * 10 =
                    ' 100.
                    CalculateNewMaxValue(intervals, minValue, deltaValue, maxValue)
                    txtMaxValue.Text = maxValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                ' Text present but not a number: nothing is derived until it parses.
                If Double.IsNaN(maxValue) Then
                    'user didn't finish entering data
                    Return INPUT_STATUS.ERR_NOT_ENOUGH_DATA
                End If
                ' Minimum missing means count and step both parsed, so the minimum is extended
                ' down from the new maximum.
                If Double.IsNaN(minValue) Then
                    CalculateNewMinValue(intervals, maxValue, deltaValue, minValue)
                    txtMinValue.Text = minValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                If maxValue <= minValue Then
                    'the user is stepping on the right wheels with this change so:
                    Return INPUT_STATUS.ERR_MAXIMUM_TOO_SMALL
                End If

                ' No count entered, limits kept: the count comes from the step and the step is
                ' snapped; a step found too fine is reported against the maximum.
                If intervals <= 0 AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX) Then
                    'calculate new intervals
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MAXIMUM_TOO_SMALL
                    End If
                    txtIntervals.Text = intervals.ToString()
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' No count entered, step kept: the count comes from the step and the minimum moves
                ' to max - (count - 1) * step, e.g. 0 to 100 with step 30 gives 4 levels and
                ' minimum 10.
                If intervals <= 0 AndAlso
                    (ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA) Then
                    'calculate new intervals, maxminValue
                    Dim temp = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, temp)
                    CalculateNewMinValue(intervals, maxValue, deltaValue, minValue)
                    txtMinValue.Text = minValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' Step missing, so minimum, maximum and count all parsed and the step is derived
                ' from them.
                If Double.IsNaN(deltaValue) Then
                    CalculateNewDeltaFromIntervals(
                        minValue, maxValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MAXIMUM_TOO_SMALL
                    End If
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

                ' All four present, limits kept: as in the minimum case, the step already came
                ' from the count during parsing and is snapped again here.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_MIN_MAX OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_MIN_MAX Then

                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, deltaValue)
                    If TestDeltaSize(minValue, maxValue, deltaValue) Then
                        Return INPUT_STATUS.ERR_MAXIMUM_TOO_SMALL
                    End If
                    txtIntervals.Text = intervals.ToString()
                    txtDelta.Text = deltaValue.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If
                ' All four present, step kept: when the step does not divide the range the minimum
                ' moves instead of the maximum, e.g. 0 to 100 with step 30 gives minimum 10.
                If ruleSet = RULESET.CONTOURING_AVOID_CHANGING_DELTA OrElse
                    ruleSet = RULESET.GRIDS_AVOID_CHANGING_DELTA Then
                    Dim stepdelta = 0.0
                    CalculateNewIntervalsFromDelta(ruleSet, minValue, maxValue,
                                                   deltaValue, intervals, stepdelta)

                    If stepdelta <> deltaValue Then
                        CalculateNewMinValue(intervals, maxValue, deltaValue, minValue)
                    End If
                    txtMinValue.Text = minValue.ToString()
                    txtIntervals.Text = intervals.ToString()
                    Return INPUT_STATUS.OK_VALID
                End If

        End Select
        ' Reached only when no branch of the chosen case applies, such as a ruleset or field value
        ' outside the named members; the boxes then keep whatever the parsing stage wrote.
        Return INPUT_STATUS.OK_VALID
    End Function
#End Region

#Region "Contour method"
    ''' <summary>
    ''' Generates contour levels where intervals are "default" for FOS calculations.
    ''' </summary>
    Public Shared Function MakeDefaultFosContourLevels(min As Double, max As Double) As List(Of Double)
        ' Filled by the MakeRange lambda below, which appends to it directly.
        Dim levels = New List(Of Double)

        ' Three fixed band steps: 0.05 for the first 1.5 units above the minimum, 0.5 for the next
        ' 3 units, 5.0 beyond that.
        Const inc1 As Double = 0.05
        Const inc2 As Double = 0.5
        Const inc3 As Double = 5.0
        ' Math.Round with one digit rounds halves to even; the rounded minimum fixes where every
        ' band starts.
        min = Math.Round(min, 1)
        max = Math.Round(max, 1)

        max = Math.Min(max, 20)  'Don't go over 20... large values don't make sense for FOS levels and cause KML erroers.
        ' The fine band ends one 0.05 step before others90Low and the middle band one 0.5 step
        ' before others90High, so neighbouring bands never repeat a value at their joins.
        Dim others90Low = min + 1.5
        Dim others90High = others90Low + 3.0

        Dim MakeRange = New Action(Of Double, Double, Double)(
            Sub(low, high, inc)
                ' Double loop with no rounding: levels are raw accumulated sums, and the end value
                ' is included only if the sum does not pass it.
                For d = low To high Step inc
                    levels.Add(d)
                Next
            End Sub)

        ' This band is added whatever max is, so when max is below min + 1.5 the list still runs
        ' to about min + 1.45. Example: min 0.8 gives 0.8, 0.85, and so on up to about 2.25.
        MakeRange(min, others90Low - inc1, inc1)

        ' The 5.0 band is used only when max lies more than one 0.5 step past others90High.
        ' Example: min 0.8 and max 12.3 give 2.3 to 4.8 in 0.5 steps, then 5.3 and 10.3; max 5.5
        ' instead gives 0.5 steps from 2.3 to 5.3.
        If max > (others90High + inc2) Then
            MakeRange(others90Low, others90High - inc2, inc2)
            MakeRange(others90High, max, inc3)
        Else
            MakeRange(others90Low, max, inc2)
        End If

        ' Levels come out ascending, in band order; max itself is a level only when a band's steps
        ' land on it.
        Return levels

    End Function
#End Region

End Class
End Namespace
