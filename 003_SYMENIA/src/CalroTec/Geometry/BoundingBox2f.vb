' Keeps an axis-aligned 2D rectangle in single precision as two corner vectors, widening it point
' by point or box by box, and answers containment, overlap and line-clipping queries. A new box is
' empty: its minimum corner sits at Single.MaxValue and its maximum at Single.MinValue, so the
' first Combine replaces both bounds and later calls only widen them. Constructors, setters and
' Combine pass incoming values through IsValidCoordinate, which silently drops anything outside
' half the Single range. Save tracking merges the box's own dirty flag with the flags of its two
' corner vectors.
Option Strict On

Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms

Namespace CalroTec.Geometry

    ''' <summary>
    '''  BoundingBox2f class
    ''' </summary>
    ''' <seealso cref="BoundingBox2d"/>
    <Serializable, XmlRoot("BoundingBox")> Public Class BoundingBox2f
        Implements ICloneable

#Region "Member variables"

        ''' <summary>
        ''' Dirty flag for the save-tracking members. It starts True, so a new box reports
        ''' NeedsSaving until MarkAsSaved runs, and the point property setters raise it again.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Starts at the largest Single, so any valid coordinate given to Combine is smaller and
        ''' becomes the new minimum; the maximum mirrors this with the smallest Single.
        ''' </summary>
        Private _minimumPoint As New Vector2f(Single.MaxValue, Single.MaxValue)
        Private _maximumPoint As New Vector2f(Single.MinValue, Single.MinValue)

#End Region

#Region "Constants"

        ''' <summary>
        ''' Half of the Single range in each direction. Coordinates must lie strictly inside it, so
        ''' the sum or difference of two valid bounds stays finite. It also makes the empty
        ''' sentinels invalid, so an empty box never passes them on.
        ''' </summary>
        Const halfSingleMin As Single = -1.70141173319264E+38F
        Const halfSingleMax As Single = 1.70141173319264E+38F

#End Region

#Region "Constructors"

        Public Sub New()
        End Sub


        ''' <summary>
        ''' Arguments come as a min/max pair per axis, not as two points. A bound that fails
        ''' IsValidCoordinate keeps its sentinel, so New(0, Single.NaN, 0, 5) gives MinX 0 while
        ''' MaxX stays Single.MinValue.
        ''' </summary>
        Public Sub New(minX As Single, maxX As Single, minY As Single, maxY As Single)
            If (IsValidCoordinate(minX)) Then _minimumPoint.X = minX
            If (IsValidCoordinate(maxX)) Then _maximumPoint.X = maxX
            If (IsValidCoordinate(minY)) Then _minimumPoint.Y = minY
            If (IsValidCoordinate(maxY)) Then _maximumPoint.Y = maxY
        End Sub


        ''' <summary>
        ''' Expects the order that Values returns: minX, maxX, minY, maxY. Any other length throws
        ''' before a field is touched.
        ''' </summary>
        Public Sub New(data As Single())
            If (data.Length <> 4) Then Throw New System.IO.InvalidDataException("Array data{" & data.Length & "} must contain exactly four elements")
            If (IsValidCoordinate(data(0))) Then _minimumPoint.X = data(0)
            If (IsValidCoordinate(data(1))) Then _maximumPoint.X = data(1)
            If (IsValidCoordinate(data(2))) Then _minimumPoint.Y = data(2)
            If (IsValidCoordinate(data(3))) Then _maximumPoint.Y = data(3)
        End Sub


        Public Sub New(p As Vector2f)
            Combine(p)
        End Sub


        Public Sub New(c As IList(Of Vector2f))
            Combine(c)
        End Sub


        ''' <summary>
        ''' i0 and i1 select points by their ID, inclusive, not by position in the list.
        ''' </summary>
        Public Sub New(c As IList(Of Vector2f), i0 As Integer, i1 As Integer)
            Combine(c, i0, i1)
        End Sub


        ''' <summary>
        ''' Copies the values into this instance's own corner vectors, so the two boxes do not share
        ''' corner objects afterwards.
        ''' </summary>
        Public Sub New(bb As BoundingBox2f)
            MemberCopy(bb)
        End Sub

#End Region

#Region "Overrides"


        Public Overrides Function ToString() As String
            Return Me.ToString("F3")
        End Function


        ''' <summary>
        ''' The x range comes first, then the y range: a box 1..2 by 3..4 with "F1" gives "{ {1.0,
        ''' 2.0}, {3.0, 4.0} }".
        ''' </summary>
        Public Overloads Function ToString(format As String) As String
            Return "{ {" & _minimumPoint.X.ToString(format) & ", " & _maximumPoint.X.ToString(format) & "}, " & _
                       "{" & _minimumPoint.Y.ToString(format) & ", " & _maximumPoint.Y.ToString(format) & "} }"
        End Function


        Public Function ToBoundingBox2d() As BoundingBox2d
            Return New BoundingBox2d(CDbl(_minimumPoint.X), CDbl(_maximumPoint.X), CDbl(_minimumPoint.Y), CDbl(_maximumPoint.Y))
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' With MaximumPoint, these are the only bounds the XML serializer writes, because every
        ''' other public read/write property is XmlIgnore. The getter hands out a new Vector2f, so
        ''' changing the returned object leaves the box untouched; assign through the setter
        ''' instead, which keeps only valid components.
        ''' </summary>
        Public Property MinimumPoint As Vector2f
            Get
                MinimumPoint = New Vector2f(_minimumPoint)
            End Get
            Set(ByVal value As Vector2f)
                If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
                If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
                _notSaved = True
            End Set
        End Property


        Public Property MaximumPoint As Vector2f
            Get
                MaximumPoint = New Vector2f(_maximumPoint)
            End Get
            Set(ByVal value As Vector2f)
                If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
                If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
                _notSaved = True
            End Set
        End Property


        ''' <summary>
        ''' Max minus min. On an empty box the result is negative, because the sentinels overflow to
        ''' negative infinity.
        ''' </summary>
        <XmlIgnore> Public ReadOnly Property DeltaX As Single
            Get
                DeltaX = _maximumPoint.X - _minimumPoint.X
            End Get
        End Property


        <XmlIgnore> Public ReadOnly Property DeltaY As Single
            Get
                DeltaY = _maximumPoint.Y - _minimumPoint.Y
            End Get
        End Property


        <XmlIgnore> Public ReadOnly Property Delta As Vector2f
            Get
                Delta = New Vector2f(DeltaX, DeltaY)
            End Get
        End Property


        ' DO NOT SERIALIZE -- DUPLICATED INFORMATION

        <XmlIgnore> Public Property MinXMinY As Vector2f
            Get
                MinXMinY = New Vector2f(_minimumPoint.X, _minimumPoint.Y)
            End Get
            Set(ByVal value As Vector2f)
                If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
                If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
                _notSaved = True
            End Set
        End Property


        ''' <summary>
        ''' Each corner property mixes components of both stored vectors. Setting MinXMaxY changes
        ''' only MinX and MaxY, and any component that fails IsValidCoordinate is ignored.
        ''' </summary>
        <XmlIgnore> Public Property MinXMaxY As Vector2f
            Get
                MinXMaxY = New Vector2f(_minimumPoint.X, _maximumPoint.Y)
            End Get
            Set(ByVal value As Vector2f)
                If IsValidCoordinate(value.X) Then _minimumPoint.X = value.X
                If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
                _notSaved = True
            End Set
        End Property


        <XmlIgnore> Public Property MaxXMinY As Vector2f
            Get
                MaxXMinY = New Vector2f(_maximumPoint.X, _minimumPoint.Y)
            End Get
            Set(ByVal value As Vector2f)
                If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
                If IsValidCoordinate(value.Y) Then _minimumPoint.Y = value.Y
                _notSaved = True
            End Set
        End Property


        <XmlIgnore> Public Property MaxXMaxY As Vector2f
            Get
                MaxXMaxY = New Vector2f(_maximumPoint.X, _maximumPoint.Y)
            End Get
            Set(ByVal value As Vector2f)
                If IsValidCoordinate(value.X) Then _maximumPoint.X = value.X
                If IsValidCoordinate(value.Y) Then _maximumPoint.Y = value.Y
                _notSaved = True
            End Set
        End Property


        ''' <summary>
        ''' Invalid values are ignored and the previous bound stays. IncreaseByPercent and ExpandBy
        ''' rely on this, so a bound that would leave the valid range is skipped.
        ''' </summary>
        <XmlIgnore> Public Property MinX As Single
            Get
                MinX = _minimumPoint.X
            End Get
            Set(ByVal value As Single)
                If IsValidCoordinate(value) Then _minimumPoint.X = value
            End Set
        End Property


        <XmlIgnore> Public Property MaxX As Single
            Get
                MaxX = _maximumPoint.X
            End Get
            Set(ByVal value As Single)
                If IsValidCoordinate(value) Then _maximumPoint.X = value
            End Set
        End Property


        <XmlIgnore> Public Property MinY As Single
            Get
                MinY = _minimumPoint.Y
            End Get
            Set(ByVal value As Single)
                If IsValidCoordinate(value) Then _minimumPoint.Y = value
            End Set
        End Property


        <XmlIgnore> Public Property MaxY As Single
            Get
                MaxY = _maximumPoint.Y
            End Get
            Set(ByVal value As Single)
                If IsValidCoordinate(value) Then _maximumPoint.Y = value
            End Set
        End Property


        <XmlIgnore> Public ReadOnly Property MidpointX As Single
            Get
                ' Both bounds lie inside half the Single range, so their sum cannot overflow
                ' before the division.
                MidpointX = (_minimumPoint.X + _maximumPoint.X) / 2.0F
            End Get
        End Property


        <XmlIgnore> Public ReadOnly Property MidpointY As Single
            Get
                MidpointY = (_minimumPoint.Y + _maximumPoint.Y) / 2.0F
            End Get
        End Property


        <XmlIgnore> Public ReadOnly Property Midpoint As Vector2f
            Get
                Midpoint = New Vector2f(MidpointX, MidpointY)
            End Get
        End Property

#End Region

#Region "Functions"


        Public Function Clone() As Object Implements ICloneable.Clone
            ' Goes through the copy constructor, so the clone owns separate corner vectors.
            Clone = (New BoundingBox2f(Me))
        End Function


        ''' <summary>
        ''' The order matches the array constructor, so New BoundingBox2f(bb.Values()) rebuilds the
        ''' same bounds when all of them are valid.
        ''' </summary>
        Public Function Values() As Single()
            Values = New Single() {_minimumPoint.X, _maximumPoint.X, _minimumPoint.Y, _maximumPoint.Y}
        End Function

#End Region

#Region "Operators"

        ''' <summary>
        ''' Shifts both corners by the same vector, which moves the box without resizing it. No
        ''' IsValidCoordinate check is applied here.
        ''' </summary>
        Public Sub IncreaseBy(v As Vector2f)
            _minimumPoint.IncreaseBy(v)
            _maximumPoint.IncreaseBy(v)
        End Sub


        Public Sub IncreaseBy(x As Single, y As Single)
            _minimumPoint.IncreaseBy(x, y)
            _maximumPoint.IncreaseBy(x, y)
        End Sub

        Public Sub DecreaseBy(v As Vector2f)
            _minimumPoint.DecreaseBy(v)
            _maximumPoint.DecreaseBy(v)
        End Sub


        Public Sub DecreaseBy(x As Single, y As Single)
            _minimumPoint.DecreaseBy(x, y)
            _maximumPoint.DecreaseBy(x, y)
        End Sub


        ''' <summary>
        ''' Builds a new box through the four-value constructor and leaves the operand unchanged. A
        ''' translated bound that lands outside the valid range stays at its empty sentinel.
        ''' </summary>
        Public Shared Operator +(bb As BoundingBox2f, r As Vector2f) As BoundingBox2f
            Return New BoundingBox2f(bb.MinX + r.X, bb.MaxX + r.X, bb.MinY + r.Y, bb.MaxY + r.Y)
        End Operator


        Public Shared Operator -(bb As BoundingBox2f, r As Vector2f) As BoundingBox2f
            Return New BoundingBox2f(bb.MinX - r.X, bb.MaxX - r.X, bb.MinY - r.Y, bb.MaxY - r.Y)
        End Operator


        ''' <summary>
        ''' Compares all four bounds as exact Single values; use EquivalentTo when rounding
        ''' differences should be tolerated.
        ''' </summary>
        Public Shared Operator =(bb1 As BoundingBox2f, bb2 As BoundingBox2f) As Boolean
            Return bb1.MinX = bb2.MinX AndAlso bb1.MaxX = bb2.MaxX AndAlso _
                   bb1.MinY = bb2.MinY AndAlso bb1.MaxY = bb2.MaxY
        End Operator


        Public Shared Operator <>(bb1 As BoundingBox2f, bb2 As BoundingBox2f) As Boolean
            Return Not (bb1 = bb2)
        End Operator

        ''' <summary>
        ''' Each of the four bounds goes separately to General.EquivalentTo with the same
        ''' decimalPlaces, and all four must agree.
        ''' </summary>
        Public Overloads Function EquivalentTo(bb As BoundingBox2f, decimalPlaces As Integer) As Boolean
            Return (General.EquivalentTo(Me._minimumPoint.X, bb._minimumPoint.X, decimalPlaces) AndAlso _
                    General.EquivalentTo(Me._maximumPoint.X, bb._maximumPoint.X, decimalPlaces) AndAlso _
                    General.EquivalentTo(Me._minimumPoint.Y, bb._minimumPoint.Y, decimalPlaces) AndAlso _
                    General.EquivalentTo(Me._maximumPoint.Y, bb._maximumPoint.Y, decimalPlaces))
        End Function

#End Region

#Region "Subroutines"


        ''' <summary>
        ''' Restores the empty sentinels so the next Combine sets the bounds afresh. _notSaved is
        ''' left as it is.
        ''' </summary>
        Public Sub Reset()
            _minimumPoint.X = Single.MaxValue
            _maximumPoint.X = Single.MinValue
            _minimumPoint.Y = Single.MaxValue
            _maximumPoint.Y = Single.MinValue
        End Sub


        ''' <summary>
        ''' Each axis is handled on its own, so an invalid x is skipped while a valid y still widens
        ''' the box. On an empty box, Combine(2, 5) sets MinX and MaxX to 2 and both Y bounds to 5,
        ''' giving a zero-size box.
        ''' </summary>
        Public Overloads Sub Combine(x As Single, y As Single)
            If (IsValidCoordinate(x) AndAlso _minimumPoint.X > x) Then _minimumPoint.X = x
            If (IsValidCoordinate(x) AndAlso _maximumPoint.X < x) Then _maximumPoint.X = x
            If (IsValidCoordinate(y) AndAlso _minimumPoint.Y > y) Then _minimumPoint.Y = y
            If (IsValidCoordinate(y) AndAlso _maximumPoint.Y < y) Then _maximumPoint.Y = y
        End Sub


        Public Overloads Sub Combine(p As Vector2f)
            ' A Nothing point is ignored rather than throwing.
            If p IsNot Nothing Then Combine(p.X, p.Y)
        End Sub


        Public Overloads Sub Combine(c As IList(Of Vector2f))
            If c IsNot Nothing Then
                For Each v As Vector2f In c
                    Combine(v)
                Next v
            End If
        End Sub


        Public Overloads Sub Combine(c As IList(Of Vector2f), i0 As Integer, i1 As Integer)
            If c IsNot Nothing Then
                For Each v As Vector2f In c
                    ' Filters on each point's ID, so a point with ID 7 is combined for i0 = 5 and
                    ' i1 = 9 wherever it sits in the list.
                    If (v.ID >= i0 AndAlso v.ID <= i1) Then Combine(v)
                Next v
            End If
        End Sub


        ' GRIDLINEDATA
        Public Overloads Sub Combine(xGridLineList As Single(), yGridLineList As Single())
            ' Only the first and last entries are read, taken as the lowest and highest grid
            ' lines. Each array must therefore be sorted ascending and non-empty; an empty array
            ' throws IndexOutOfRangeException.
            If IsValidCoordinate(xGridLineList(0)) AndAlso _minimumPoint.X > xGridLineList(0) Then _minimumPoint.X = xGridLineList(0)
            If IsValidCoordinate(xGridLineList(xGridLineList.Length - 1)) AndAlso _maximumPoint.X < xGridLineList(xGridLineList.Length - 1) Then _maximumPoint.X = xGridLineList(xGridLineList.Length - 1)
            If IsValidCoordinate(yGridLineList(0)) AndAlso _minimumPoint.Y > yGridLineList(0) Then _minimumPoint.Y = yGridLineList(0)
            If IsValidCoordinate(yGridLineList(yGridLineList.Length - 1)) AndAlso _maximumPoint.Y < yGridLineList(yGridLineList.Length - 1) Then _maximumPoint.Y = yGridLineList(yGridLineList.Length - 1)
        End Sub


        ' GRIDLINEDATA
        Public Overloads Sub Combine(xGridLineList As List(Of Single), yGridLineList As List(Of Single))
            ' The same rule as the array overload: the first and last entries are treated as the
            ' extremes.
            If IsValidCoordinate(xGridLineList(0)) AndAlso _minimumPoint.X > xGridLineList(0) Then _minimumPoint.X = xGridLineList(0)
            If IsValidCoordinate(xGridLineList(xGridLineList.Count - 1)) AndAlso _maximumPoint.X < xGridLineList(xGridLineList.Count - 1) Then _maximumPoint.X = xGridLineList(xGridLineList.Count - 1)
            If IsValidCoordinate(yGridLineList(0)) AndAlso _minimumPoint.Y > yGridLineList(0) Then _minimumPoint.Y = yGridLineList(0)
            If IsValidCoordinate(yGridLineList(yGridLineList.Count - 1)) AndAlso _maximumPoint.Y < yGridLineList(yGridLineList.Count - 1) Then _maximumPoint.Y = yGridLineList(yGridLineList.Count - 1)
        End Sub

        Public Overloads Sub Combine(bb As BoundingBox2f)
            ' Only the valid bounds of bb count, so combining an empty box, whose sentinels fail
            ' IsValidCoordinate, changes nothing.
            If IsValidCoordinate(bb._minimumPoint.X) AndAlso _minimumPoint.X > bb._minimumPoint.X Then _minimumPoint.X = bb._minimumPoint.X
            If IsValidCoordinate(bb._maximumPoint.X) AndAlso _maximumPoint.X < bb._maximumPoint.X Then _maximumPoint.X = bb._maximumPoint.X
            If IsValidCoordinate(bb._minimumPoint.Y) AndAlso _minimumPoint.Y > bb._minimumPoint.Y Then _minimumPoint.Y = bb._minimumPoint.Y
            If IsValidCoordinate(bb._maximumPoint.Y) AndAlso _maximumPoint.Y < bb._maximumPoint.Y Then _maximumPoint.Y = bb._maximumPoint.Y
        End Sub


        Public Sub EnsureMinimumSeparation()
            Miscellaneous.EnsureMinimumSeparation(_minimumPoint.X, _maximumPoint.X)
            Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Y, _maximumPoint.Y)
        End Sub


        Public Function IsReasonableSize() As Boolean
            ' Adds the decimal order of magnitude of each side, counting any side of 10 or less as
            ' 1, and accepts totals below 12. A box of 1e6 by 1e5 scores 6 + 5 = 11 and passes;
            ' 1e7 by 1e5 scores 12 and fails.
            IsReasonableSize = (If(DeltaX > 10.0F, Math.Log10(DeltaX), 1) + If(DeltaY > 10.0F, Math.Log10(DeltaY), 1) < 12)
        End Function


        ''' <summary>
        ''' Bounds are inclusive, so a point on an edge counts as inside. On an empty box the
        ''' minimum exceeds the maximum, so every point is outside, and invalid coordinates are
        ''' never inside.
        ''' </summary>
        Public Overloads Function IsPointInBox(x As Single, y As Single) As Boolean
            If Not IsValidCoordinate(x) OrElse x < _minimumPoint.X OrElse x > _maximumPoint.X Then
                IsPointInBox = False
            ElseIf Not IsValidCoordinate(y) OrElse y < _minimumPoint.Y OrElse y > _maximumPoint.Y Then
                IsPointInBox = False
            Else : IsPointInBox = True
            End If
        End Function


        Public Overloads Function IsPointInBox(p As Vector2f) As Boolean
            Return IsPointInBox(p.X, p.Y)
        End Function


        Public Function ContainsBoundingBox(bb As BoundingBox2f) As Boolean
            ' Inclusive on every side, so a box contains itself.
            Return (bb.MinX >= _minimumPoint.X AndAlso bb.MinY >= _minimumPoint.Y AndAlso bb.MaxX <= _maximumPoint.X AndAlso bb.MaxY <= _maximumPoint.Y)
        End Function


        Public Function IntersectsBoundingBox(bb As BoundingBox2f) As Boolean
            ' Uses strict comparisons, so boxes that only share an edge or a corner do not
            ' intersect.
            Return (_minimumPoint.X < bb._maximumPoint.X AndAlso _maximumPoint.X > bb._minimumPoint.X AndAlso _
                    _minimumPoint.Y < bb._maximumPoint.Y AndAlso _maximumPoint.Y > bb._minimumPoint.Y)
        End Function


        Private Shared Function SliceXLineIntersection(a As Single, b As Single, c As Single, x As Single) As Vector2f
            ' Solves a*x + b*y + c = 0 for y at a fixed x. When b is near zero the line is nearly
            ' vertical, so it returns Nothing instead of dividing.
            If (Math.Abs(b) < 0.000001) Then
                SliceXLineIntersection = Nothing
            Else
                Dim y As Single = (-c - a * x) / b
                SliceXLineIntersection = New Vector2f(x, y)
            End If
        End Function


        Private Shared Function SliceYLineIntersection(a As Single, b As Single, c As Single, y As Single) As Vector2f
            ' Solves the same line equation for x at a fixed y, returning Nothing when a is near
            ' zero and the line is nearly horizontal.
            If (Math.Abs(a) < 0.000001) Then
                SliceYLineIntersection = Nothing
            Else
                Dim x As Single = (-c - b * y) / a
                SliceYLineIntersection = New Vector2f(x, y)
            End If
        End Function


        ''' <summary>
        ''' Clips the line a*x + b*y + c = 0 to the box and returns the two endpoints as a
        ''' Polygon2f. Take y = x (a=1, b=-1, c=0) on x 0..10, y 0..5: the left edge gives (0,0),
        ''' the right edge's (10,10) is out of range, the bottom hit (0,0) is skipped as an
        ''' already-taken corner, and the top edge gives (5,5).
        ''' </summary>
        Public Function IntersectWithLine(a As Single, b As Single, c As Single) As Polygon2f
            Dim v1 As Vector2f = SliceXLineIntersection(a, b, c, MinX)
            Dim v2 As Vector2f = SliceXLineIntersection(a, b, c, MaxX)
            Dim v3 As Vector2f = SliceYLineIntersection(a, b, c, MinY)
            Dim v4 As Vector2f = SliceYLineIntersection(a, b, c, MaxY)
            Dim pg As New Polygon2f
            Dim hitMinX As Boolean = v1 IsNot Nothing AndAlso (MinY <= v1.Y AndAlso v1.Y <= MaxY)
            Dim hitMaxX As Boolean = v2 IsNot Nothing AndAlso (MinY <= v2.Y AndAlso v2.Y <= MaxY)
            If hitMinX Then pg.Add(v1)
            If hitMaxX Then pg.Add(v2)
            ' Hits on the bottom and top edges only fill the slots that the left and right edges
            ' left free, so at most two points are kept. A corner already taken from a side edge
            ' is not added again.
            If v3 IsNot Nothing AndAlso (MinX <= v3.X AndAlso v3.X <= MaxX) AndAlso pg.Count < 2 AndAlso Not ((hitMinX AndAlso v3.X = MinX) OrElse (hitMaxX AndAlso v3.X = MaxX)) Then pg.Add(v3)
            If v4 IsNot Nothing AndAlso (MinX <= v4.X AndAlso v4.X <= MaxX) AndAlso pg.Count < 2 AndAlso Not ((hitMinX AndAlso v4.X = MinX) OrElse (hitMaxX AndAlso v4.X = MaxX)) Then pg.Add(v4)
            ' Fewer than two points means the line misses the box or only touches one corner, and
            ' then Nothing is returned.
            If pg.Count <> 2 Then
                IntersectWithLine = Nothing
            Else : IntersectWithLine = pg
            End If
        End Function


        ''' <summary>
        ''' Grows each side at both ends by percent of its current length, so 10 on x 0..10 gives
        ''' -1..11; a negative percent shrinks the box. Works through the property setters, so a
        ''' result outside the valid range leaves that bound unchanged.
        ''' </summary>
        Public Sub IncreaseByPercent(percent As Single)
            Dim dx As Single = MaxX - MinX
            Dim dy As Single = MaxY - MinY
            MinX = MinX - dx * percent / 100
            MaxX = MaxX + dx * percent / 100
            MinY = MinY - dy * percent / 100
            MaxY = MaxY + dy * percent / 100
        End Sub

        ''' <summary>
        ''' Moves each x bound outward by x and each y bound by y, so the width grows by 2x and the
        ''' height by 2y.
        ''' </summary>
        Public Sub ExpandBy(x As Single, y As Single)
            MinX = MinX - x
            MaxX = MaxX + x
            MinY = MinY - y
            MaxY = MaxY + y
        End Sub


        ''' <summary>
        ''' Floors the minimums and takes the ceiling of the maximums, so the box can only grow: x
        ''' 1.2..3.7 becomes 1..4, and a minimum of -1.2 becomes -2.
        ''' </summary>
        Public Sub ExpandToRoundNumber()
            MinX = CSng(Math.Floor(MinX))
            MinY = CSng(Math.Floor(MinY))
            MaxX = CSng(Math.Ceiling(MaxX))
            MaxY = CSng(Math.Ceiling(MaxY))
        End Sub


#End Region

#Region "Private functions"


        Private Function IsValidCoordinate(v As Single) As Boolean
            ' NaN and infinities fail the first two checks. The range test then rejects the empty
            ' sentinels and anything within a factor of two of overflow.
            Return (Not Single.IsInfinity(v) AndAlso Not Single.IsNaN(v) AndAlso v > halfSingleMin AndAlso v < halfSingleMax)
        End Function

#End Region

#Region "Implementation of SaveItem"

        Public Overridable Function NeedsSaving() As Boolean
            ' The box needs saving if either corner vector reports changes or its own flag is set.
            If _minimumPoint.NeedsSaving() Then Return True
            If _maximumPoint.NeedsSaving() Then Return True
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears the flags of both corners and of the box, so NeedsSaving returns False until
        ''' something raises a flag again.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            _minimumPoint.MarkAsSaved()
            _maximumPoint.MarkAsSaved()
            _notSaved = False
        End Sub

        Public Overridable Sub MemberCopy(ByVal obj As Object)
            ' Copying a box onto itself does nothing. obj must be a BoundingBox2f or the CType
            ' throws, and the values go into the existing corner vectors while _notSaved is left
            ' as it is.
            If (Not Object.ReferenceEquals(Me, obj)) Then
                With CType(obj, BoundingBox2f)
                    Me._minimumPoint.MemberCopy(._minimumPoint)
                    Me._maximumPoint.MemberCopy(._maximumPoint)
                End With
            End If
        End Sub

#End Region

#Region "Implementation of Validatable"

        ''' <summary>
        ''' Runs the Validate of each corner vector in turn.
        ''' </summary>
        Public Sub Validate()
            _minimumPoint.Validate()
            _maximumPoint.Validate()
        End Sub

#End Region

    End Class

End Namespace
