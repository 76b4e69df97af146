' Stores one or more chart data series as parallel collections of X, Y, Z and W value lists, and
' keeps a running range for X, Y and Z. Each AddASeries overload appends one inner list per axis,
' first splitting a vector list into separate axis lists. It then widens the stored range through
' the per-axis range helpers, so one index k selects matching lists in every collection.
' CalcMinMax rebuilds the range from the stored series, and clear empties the data and restores
' the starting range. The accessors turn a series index and a point index into a plotted value,
' taking base-10 logarithms when the passed SYMENIAGraphTemplate asks for log axes. The label
' helpers keep the template's per-series flag list the same size as SeriesCount.
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.View

Namespace SVSFEModels
    Public Class SYMENIAGraphDataD
        ''' <summary>
        ''' Holds one inner list per series; the outer index is the series index and is shared with
        ''' the Y, Z and W collections. Only the 3- and 4-axis overloads add Z and W lists, so those
        ''' collections can be shorter than this one.
        ''' </summary>
        Private _arrXs As List(Of List(Of Double)) = New List(Of List(Of Double))()
        Private _arrYs As List(Of List(Of Double)) = New List(Of List(Of Double))()
        Private _arrZs As List(Of List(Of Double)) = New List(Of List(Of Double))()
        ''' <summary>
        ''' W lists are stored, but no range is tracked for them.
        ''' </summary>
        Private _arrWs As List(Of List(Of Double)) = New List(Of List(Of Double))()

        'min max values of data
        Private _MinX As Double = Double.MaxValue
        Private _MinY As Double = Double.MaxValue
        Private _MinZ As Double = Double.MaxValue
        ''' <summary>
        ''' Minimums start at Double.MaxValue and maximums at Double.MinValue, the most negative
        ''' double, so the first accepted value replaces both; until then Min is greater than Max.
        ''' </summary>
        Private _MaxX As Double = Double.MinValue
        Private _MaxY As Double = Double.MinValue
        Private _MaxZ As Double = Double.MinValue

        ''' <summary>
        ''' The lists are emptied in place, so any other instance that shares them through
        ''' MemberCopy also sees them empty.
        ''' </summary>
        Public Sub clear()
            _arrXs.Clear()
            _arrYs.Clear()
            _arrZs.Clear()
            _arrWs.Clear()
            'min max values of data
            _MinX = Double.MaxValue
            _MinY = Double.MaxValue
            _MinZ = Double.MaxValue
            _MaxX = Double.MinValue
            _MaxY = Double.MinValue
            _MaxZ = Double.MinValue
        End Sub
        Public Sub New()
        End Sub
        ''' <summary>
        ''' The data constructors only forward to AddASeries, so the same storage and range rules
        ''' apply.
        ''' </summary>
        Public Sub New(X As List(Of Double), Y As List(Of Double))
            AddASeries(X, Y)
        End Sub
        Public Sub New(X As List(Of Double), Y As List(Of Double), Z As List(Of Double))
            AddASeries(X, Y, Z)
        End Sub
        Public Sub New(X As List(Of Double), Y As List(Of Double), Z As List(Of Double), W As List(Of Double))
            AddASeries(X, Y, Z, W)
        End Sub
        Public Sub New(datalist As List(Of Vector2d))
            AddASeries(datalist)
        End Sub
        Public Sub New(datalist As List(Of Vector3d))
            AddASeries(datalist)
        End Sub
        Public Sub New(datalist As List(Of Vector4d))
            AddASeries(datalist)
        End Sub
        ''' <summary>
        ''' The copy shares the source's list objects rather than copying the values; see
        ''' MemberCopy.
        ''' </summary>
        Public Sub New(s As SYMENIAGraphDataD)
            MemberCopy(s)
        End Sub
        ''' <summary>
        ''' Returns the X count only when it equals the Y count, and 0 otherwise, so every loop
        ''' bounded by this does nothing while the two are out of step. Z and W counts are not
        ''' checked.
        ''' </summary>
        Public Function SeriesCount() As Integer
            If (_arrXs.Count = _arrYs.Count) Then
                Return _arrXs.Count
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' The caller's lists are stored as given, not copied, so later edits to them change the
        ''' series without updating the range until CalcMinMax runs.
        ''' </summary>
        Public Sub AddASeries(X As List(Of Double), Y As List(Of Double))

            _arrXs.Add(X)
            _arrYs.Add(Y)
            CalcMinMaxX(X)
            CalcMinMaxY(Y)
            ' A 2-axis series sets the Z range to 0..1 outright: if a 3-axis series had Z values
            ' from 5 to 9, adding this series leaves MinZ 0 and MaxZ 1.
            _MinZ = 0
            _MaxZ = 1
        End Sub
        Public Sub AddASeries(X As List(Of Double), Y As List(Of Double), Z As List(Of Double))
            _arrXs.Add(X)
            _arrYs.Add(Y)
            _arrZs.Add(Z)
            CalcMinMaxX(X)
            CalcMinMaxY(Y)
            CalcMinMaxZ(Z)
        End Sub
        ''' <summary>
        ''' W is stored as given, and no range is computed for it.
        ''' </summary>
        Public Sub AddASeries(X As List(Of Double), Y As List(Of Double), Z As List(Of Double), W As List(Of Double))
            _arrXs.Add(X)
            _arrYs.Add(Y)
            _arrZs.Add(Z)
            _arrWs.Add(W)
            CalcMinMaxX(X)
            CalcMinMaxY(Y)
            CalcMinMaxZ(Z)
        End Sub
        Public Sub AddASeries(datalist As List(Of Vector2d))
            ' Nothing or an empty list adds no series, so SeriesCount stays the same.
            If ((datalist Is Nothing) OrElse (datalist.Count = 0)) Then
                Return
            End If
            ' The vector components are copied into new lists, so later changes to datalist do not
            ' reach the stored series.
            Dim X As List(Of Double) = New List(Of Double)()
            Dim Y As List(Of Double) = New List(Of Double)()
            For k As Integer = 0 To datalist.Count - 1
                X.Add(datalist(k).X)
                Y.Add(datalist(k).Y)
            Next k
            _arrXs.Add(X)
            _arrYs.Add(Y)
            CalcMinMaxX(X)
            CalcMinMaxY(Y)
            ' Same fixed 0..1 Z range as the other 2-axis overload.
            _MinZ = 0
            _MaxZ = 1
        End Sub
        Public Sub AddASeries(datalist As List(Of Vector3d))
            If ((datalist Is Nothing) OrElse (datalist.Count = 0)) Then
                Return
            End If
            Dim X As List(Of Double) = New List(Of Double)()
            Dim Y As List(Of Double) = New List(Of Double)()
            Dim Z As List(Of Double) = New List(Of Double)()
            For k As Integer = 0 To datalist.Count - 1
                X.Add(datalist(k).X)
                Y.Add(datalist(k).Y)
                Z.Add(datalist(k).Z)
            Next k
            _arrXs.Add(X)
            _arrYs.Add(Y)
            _arrZs.Add(Z)
            CalcMinMaxX(X)
            CalcMinMaxY(Y)
            CalcMinMaxZ(Z)
        End Sub
        Public Sub AddASeries(datalist As List(Of Vector4d))
            If ((datalist Is Nothing) OrElse (datalist.Count = 0)) Then
                Return
            End If
            Dim X As List(Of Double) = New List(Of Double)()
            Dim Y As List(Of Double) = New List(Of Double)()
            Dim Z As List(Of Double) = New List(Of Double)()
            Dim W As List(Of Double) = New List(Of Double)()
            For k As Integer = 0 To datalist.Count - 1
                X.Add(datalist(k).X)
                Y.Add(datalist(k).Y)
                Z.Add(datalist(k).Z)
                W.Add(datalist(k).W)
            Next k
            _arrXs.Add(X)
            _arrYs.Add(Y)
            _arrZs.Add(Z)
            _arrWs.Add(W)
            CalcMinMaxX(X)
            CalcMinMaxY(Y)
            CalcMinMaxZ(Z)
        End Sub
        ''' <summary>
        ''' The range is reset at the first series. After the loop, MinX..MaxZ hold the range over
        ''' all series that have data for that axis. With no series, the old values stay as they
        ''' were.
        ''' </summary>
        Public Sub CalcMinMax()
            ' Bounded by SeriesCount, so when the X and Y counts differ nothing is reset or
            ' recomputed. An axis is reset only if it holds at least one list; with no Z lists,
            ' the Z range keeps its earlier value, such as 0..1 from a 2-axis add.
            For k As Integer = 0 To SeriesCount() - 1
                If (SeriesX.Count > 0 AndAlso k < SeriesX.Count) Then
                    If k = 0 Then
                        _MinX = Double.MaxValue
                        _MaxX = Double.MinValue
                    End If
                    CalcMinMaxX(SeriesX.Item(k))
                End If
                If (SeriesY.Count > 0 AndAlso k < SeriesY.Count) Then
                    If k = 0 Then
                        _MinY = Double.MaxValue
                        _MaxY = Double.MinValue
                    End If
                    CalcMinMaxY(SeriesY.Item(k))
                End If
                If (SeriesZ.Count > 0 AndAlso k < SeriesZ.Count) Then
                    If k = 0 Then
                        _MinZ = Double.MaxValue
                        _MaxZ = Double.MinValue
                    End If
                    CalcMinMaxZ(SeriesZ.Item(k))
                End If
            Next k
        End Sub

        ''' <summary>
        ''' The range only ever widens. Values the validator rejects are skipped, as are values not
        ''' strictly inside plus or minus 1.0E+20, a Single literal widened to Double. Example: with
        ''' MinX 1 and MaxX 4, the list {3, -2, 5E+20} gives MinX -2 and MaxX 4, because 5E+20 fails
        ''' the upper bound.
        ''' </summary>
        Private Sub CalcMinMaxX(xValues As List(Of Double))
            For k As Integer = 0 To (xValues.Count - 1)
                If (Validator.IsValidDouble(xValues.Item(k)) = True) Then
                    If ((xValues.Item(k) < MinX AndAlso xValues.Item(k) > -1.0E+20F)) Then
                        _MinX = xValues.Item(k)
                    End If
                    If ((xValues.Item(k) > MaxX AndAlso xValues.Item(k) < 1.0E+20F)) Then
                        _MaxX = xValues.Item(k)
                    End If
                End If
            Next k
        End Sub

        ''' <summary>
        ''' Same rules as the X helper, applied to the Y range.
        ''' </summary>
        Private Sub CalcMinMaxY(yValues As List(Of Double))
            For k As Integer = 0 To (yValues.Count - 1)
                If (Validator.IsValidDouble(yValues.Item(k)) = True) Then
                    If ((yValues.Item(k) < MinY AndAlso yValues.Item(k) > -1.0E+20F)) Then
                        _MinY = yValues.Item(k)
                    End If
                    If ((yValues.Item(k) > MaxY AndAlso yValues.Item(k) < 1.0E+20F)) Then
                        _MaxY = yValues.Item(k)
                    End If
                End If
            Next k
        End Sub

        ''' <summary>
        ''' Same rules as the X helper, applied to the Z range.
        ''' </summary>
        Private Sub CalcMinMaxZ(zValues As List(Of Double))
            For k As Integer = 0 To (zValues.Count - 1)
                If (Validator.IsValidDouble(zValues.Item(k)) = True) Then
                    If ((zValues.Item(k) < MinZ AndAlso zValues.Item(k) > -1.0E+20F)) Then
                        _MinZ = zValues.Item(k)
                    End If
                    If ((zValues.Item(k) > MaxZ AndAlso zValues.Item(k) < 1.0E+20F)) Then
                        _MaxZ = zValues.Item(k)
                    End If
                End If
            Next k
        End Sub

        ''' <summary>
        ''' An out-of-range index gives Nothing rather than an exception. The returned list is the
        ''' stored one, so editing it edits the series.
        ''' </summary>
        Public Function GetASeriesX(index As Integer) As List(Of Double)
            If (index < 0 OrElse index > _arrXs.Count - 1) Then
                Return Nothing
            End If

            Return _arrXs.Item(index)
        End Function
        Public Function GetASeriesY(index As Integer) As List(Of Double)
            If (index < 0 OrElse index > _arrYs.Count - 1) Then
                Return Nothing
            End If

            Return _arrYs.Item(index)
        End Function
        Public Function GetASeriesZ(index As Integer) As List(Of Double)
            If (index < 0 OrElse index > _arrZs.Count - 1) Then
                Return Nothing
            End If

            Return _arrZs.Item(index)
        End Function
        Public Function GetASeriesW(index As Integer) As List(Of Double)
            If (index < 0 OrElse index > _arrWs.Count - 1) Then
                Return Nothing
            End If

            Return _arrWs.Item(index)
        End Function
        ''' <summary>
        ''' Whenever the template's flag count differs from SeriesCount, the whole flag list is
        ''' rebuilt as all False, so adding a series loses every earlier choice. An index at or past
        ''' SeriesCount returns False.
        ''' </summary>
        Public Function ShowASeriesDataLabel(ChartTemplate As SYMENIAGraphTemplate, Index As Integer) As Boolean
            If (Index >= SeriesCount()) Then
                Return False
            End If
            'in case the size is changed.
            If (ChartTemplate.ShowSeriesDataLabels.Count <> SeriesCount()) Then
                ChartTemplate.ShowSeriesDataLabels.Clear()
                For L As Integer = 0 To (SeriesCount() - 1)
                    ChartTemplate.ShowSeriesDataLabels.Add(False)
                Next
            End If
            Return ChartTemplate.ShowSeriesDataLabels(Index)
        End Function
        ''' <summary>
        ''' Resizes the same way before writing, so the flag being set survives only until the
        ''' series count next changes.
        ''' </summary>
        Public Sub SetASeriesDataLabel(ChartTemplate As SYMENIAGraphTemplate, Index As Integer, isShow As Boolean)
            If (Index >= SeriesCount()) Then
                Return
            End If
            'in case the size is changed.
            If (ChartTemplate.ShowSeriesDataLabels.Count <> SeriesCount()) Then
                ChartTemplate.ShowSeriesDataLabels.Clear()
                For L As Integer = 0 To (SeriesCount() - 1)
                    ChartTemplate.ShowSeriesDataLabels.Add(False)
                Next
            End If
            ChartTemplate.ShowSeriesDataLabels(Index) = isShow
        End Sub
        ''' <summary>
        ''' Returns the smallest strictly positive X over all series, ignoring zero and negatives;
        ''' for {-1, 0, 0.5, 2} it returns 0.5. With no positive value it returns Double.MaxValue.
        ''' It skips the validator and the 1.0E+20 bounds and does not change MinX.
        ''' </summary>
        Public Function ReCalcMinX() As Double
            Dim rtn As Double = Double.MaxValue
            For k As Integer = 0 To (SeriesCount() - 1)
                For i As Integer = 0 To (SeriesX(k).Count - 1)
                    If (SeriesX(k)(i) < rtn AndAlso SeriesX(k)(i) > 0) Then
                        rtn = SeriesX(k)(i)
                    End If
                Next
            Next
            Return rtn
        End Function
        ''' <summary>
        ''' Same search over the Y series.
        ''' </summary>
        Public Function ReCalcMinY() As Double
            Dim rtn As Double = Double.MaxValue
            For k As Integer = 0 To (SeriesCount() - 1)
                For i As Integer = 0 To (SeriesY(k).Count - 1)
                    If (SeriesY(k)(i) < rtn AndAlso SeriesY(k)(i) > 0) Then
                        rtn = SeriesY(k)(i)
                    End If
                Next
            Next
            Return rtn
        End Function
        ''' <summary>
        ''' Same search over the Z series.
        ''' </summary>
        Public Function ReCalcMinZ() As Double
            Dim rtn As Double = Double.MaxValue
            For k As Integer = 0 To (SeriesCount() - 1)
                For i As Integer = 0 To (SeriesZ(k).Count - 1)
                    If (SeriesZ(k)(i) < rtn AndAlso SeriesZ(k)(i) > 0) Then
                        rtn = SeriesZ(k)(i)
                    End If
                Next
            Next
            Return rtn
        End Function
        ''' <summary>
        ''' Falls back to a 1-based default name: with two labels, Index 2 gives "Series 3".
        ''' </summary>
        Public Function GetASeriesLabel(ChartTemplate As SYMENIAGraphTemplate, Index As Integer) As String
            If (Index > ChartTemplate.seriesLabels.Count - 1) Then
                Return ("Series ") & (Index + 1)
            End If
            Return ChartTemplate.seriesLabels.Item(Index)
        End Function
        ''' <summary>
        ''' Returns the raw X, or its base-10 logarithm narrowed through CSng to Single precision
        ''' (100 gives 2). Per Math.Log10, zero gives negative infinity and a negative value gives
        ''' NaN. An index past the series or point count throws InvalidDataException.
        ''' </summary>
        Public Function GetAuctualX(seriesIndex As Integer, colIndex As Integer, GraphTemplate As SYMENIAGraphTemplate) As Double
            If (seriesIndex <= SeriesCount() - 1 AndAlso colIndex <= SeriesX(seriesIndex).Count - 1) Then
                If (GraphTemplate.logX = True) Then
                    Return CSng(Math.Log10(SeriesX(seriesIndex)(colIndex)))
                Else
                    Return SeriesX(seriesIndex)(colIndex)
                End If
            Else
                Throw New System.IO.InvalidDataException("X Data is out of index")
            End If
        End Function
        ''' <summary>
        ''' Same as the X accessor, using the Y series and the template's logY flag.
        ''' </summary>
        Public Function GetAuctualY(seriesIndex As Integer, colIndex As Integer, GraphTemplate As SYMENIAGraphTemplate) As Double
            If (seriesIndex <= SeriesCount() - 1 AndAlso colIndex <= SeriesY(seriesIndex).Count - 1) Then
                If (GraphTemplate.logY = True) Then
                    Return CSng(Math.Log10(SeriesY(seriesIndex)(colIndex)))
                Else
                    Return SeriesY(seriesIndex)(colIndex)
                End If
            Else
                Throw New System.IO.InvalidDataException("Y Data is out of index")
            End If
        End Function
        ''' <summary>
        ''' Same as the X accessor, using the Z series and the template's logZ flag.
        ''' </summary>
        Public Function GetAuctualZ(seriesIndex As Integer, colIndex As Integer, GraphTemplate As SYMENIAGraphTemplate) As Double
            If (seriesIndex <= SeriesCount() - 1 AndAlso colIndex <= SeriesZ(seriesIndex).Count - 1) Then
                If (GraphTemplate.logZ = True) Then
                    Return CSng(Math.Log10(SeriesZ(seriesIndex)(colIndex)))
                Else
                    Return SeriesZ(seriesIndex)(colIndex)
                End If
            Else
                Throw New System.IO.InvalidDataException("Z Data is out of index")
            End If
        End Function
        ''' <summary>
        ''' W has no log option, so the template is not consulted.
        ''' </summary>
        Public Function GetAuctualW(seriesIndex As Integer, colIndex As Integer, GraphTemplate As SYMENIAGraphTemplate) As Double
            If (seriesIndex <= SeriesCount() - 1 AndAlso colIndex <= SeriesW(seriesIndex).Count - 1) Then
                Return SeriesW(seriesIndex)(colIndex)
            Else
                Throw New System.IO.InvalidDataException("W Data is out of index")
            End If
        End Function
        ''' <summary>
        ''' Uses the first point of the given series on the template's base axis, so that series
        ''' must exist and hold at least one value. For a baseAxis value outside the three cases,
        ''' the function ends without a Return and yields 0.
        ''' </summary>
        Public Function GenColorValue(index As Integer, GraphTemplate As SYMENIAGraphTemplate) As Double
            Select Case (GraphTemplate.baseAxis)
                Case SYMENIAGraphTemplate.AXIS_BASE_3D.X
                    If (GraphTemplate.logX = True) Then
                        Return Math.Log10(SeriesX(index)(0))
                    Else
                        Return SeriesX(index)(0)
                    End If
                Case SYMENIAGraphTemplate.AXIS_BASE_3D.Y
                    If (GraphTemplate.logY = True) Then
                        Return Math.Log10(SeriesY(index)(0))
                    Else
                        Return SeriesY(index)(0)
                    End If
                Case SYMENIAGraphTemplate.AXIS_BASE_3D.Z
                    If (GraphTemplate.logZ = True) Then
                        Return Math.Log10(SeriesZ(index)(0))
                    Else
                        Return SeriesZ(index)(0)
                    End If
            End Select
        End Function

        ''' <summary>
        ''' The reference check makes copying onto itself a no-op. CType throws InvalidCastException
        ''' for any object that is not a SYMENIAGraphDataD.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If (Object.ReferenceEquals(Me, obj)) Then
                Return
            End If
            Dim s As SYMENIAGraphDataD = CType(obj, SYMENIAGraphDataD)

            ' Assigns list references, so both instances then share the same series lists: a
            ' series added through one shows in the other, while the copied range values do not
            ' follow such changes.
            SeriesX = s.SeriesX
            SeriesY = s.SeriesY
            SeriesZ = s.SeriesZ
            SeriesW = s.SeriesW

            _MinX = s.MinX
            _MinY = s.MinY
            _MinZ = s.MinZ
            _MaxX = s.MaxX
            _MaxY = s.MaxY
            _MaxZ = s.MaxZ
        End Sub

        ''' <summary>
        ''' Each setter replaces a whole collection without touching the range; call CalcMinMax
        ''' afterwards to bring the range up to date.
        ''' </summary>
        Public Property SeriesW() As List(Of List(Of Double))
            Get
                Return _arrWs
            End Get
            Set(value As List(Of List(Of Double)))
                _arrWs = value
            End Set
        End Property
        Public Property SeriesX() As List(Of List(Of Double))
            Get
                Return _arrXs
            End Get
            Set(value As List(Of List(Of Double)))
                _arrXs = value
            End Set
        End Property
        Public Property SeriesY() As List(Of List(Of Double))
            Get
                Return _arrYs
            End Get
            Set(value As List(Of List(Of Double)))
                _arrYs = value
            End Set
        End Property
        Public Property SeriesZ() As List(Of List(Of Double))
            Get
                Return _arrZs
            End Get
            Set(value As List(Of List(Of Double)))
                _arrZs = value
            End Set
        End Property
        ''' <summary>
        ''' Read-only; only AddASeries, CalcMinMax, clear and MemberCopy change the range fields
        ''' behind these properties.
        ''' </summary>
        Public ReadOnly Property MinX() As Double
            Get
                Return _MinX
            End Get
        End Property
        Public ReadOnly Property MinY() As Double
            Get
                Return _MinY
            End Get
        End Property
        Public ReadOnly Property MinZ() As Double
            Get
                Return _MinZ
            End Get
        End Property
        Public ReadOnly Property MaxX() As Double
            Get
                Return _MaxX
            End Get
        End Property
        Public ReadOnly Property MaxY() As Double
            Get
                Return _MaxY
            End Get
        End Property
        Public ReadOnly Property MaxZ() As Double
            Get
                Return _MaxZ
            End Get
        End Property
    End Class
End Namespace
