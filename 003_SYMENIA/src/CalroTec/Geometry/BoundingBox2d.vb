Imports System.Drawing
Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Description of a bounding box (with float values). This is meant to
''' mimic the functionality of the Rectangle class in the System.Drawing namespace
''' except that it implements double values and Vector2d as points.
''' </summary>
''' 
Namespace CalroTec.Geometry

    ''' <summary>
    ''' An empty box is inverted: min is Double.MaxValue and max is Double.MinValue. The first valid
    ''' Combine therefore sets both bounds. On an empty box DeltaX is negative infinity and
    ''' MidpointX is 0.
    ''' </summary>
    <Serializable, XmlRoot("BoundingBox")>
    Public Class BoundingBox2d
        Implements ICloneable

        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Both sentinels lie outside the range accepted by IsValidCoordinate. So the bounds of an
        ''' empty box are skipped whenever it is combined into another box.
        ''' </summary>
        Private _minimumPoint As New Vector2d(Double.MaxValue, Double.MaxValue)
        Private _maximumPoint As New Vector2d(Double.MinValue, Double.MinValue)

        ' The range of values for a bounding box is limited by the data
        ' type used to define the box: in this case the data type is
        ' a single precision float. So valid coordinates (X or Y) are
        ' limited by the range -3.4028234664e+38 to 3.4028234664e+38.
        ' Half of that maximum is 1.7014117331926443e+38, which will
        ' avoid maximum and minimum aliasing.
        Private Const halfSingleMin As Double = -1.7014117331926443E+38
        Private Const halfSingleMax As Double = 1.7014117331926443E+38

#Region "Constructors"

        ''' <summary>
        ''' Default constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()


        End Sub

        ''' <summary>
        ''' The argument order is minX, maxX, minY, maxY, the same order that Values returns. An
        ''' invalid value leaves that bound at its empty sentinel. min is never checked against max.
        ''' </summary>
        Public Sub New(minX As Double, maxX As Double, minY As Double, maxY As Double)

            If IsValidCoordinate(minX) Then Me._minimumPoint.X = minX
            If IsValidCoordinate(maxX) Then Me._maximumPoint.X = maxX
            If IsValidCoordinate(minY) Then Me._minimumPoint.Y = minY
            If IsValidCoordinate(maxY) Then Me._maximumPoint.Y = maxY

        End Sub

        ''' <summary>
        ''' A Nothing array throws on data.Length before the length check is reached.
        ''' </summary>
        Public Sub New(ByVal data As Double())

            If data.Length <> 4 Then
                Throw New InvalidDataException(
                    "Array data{" & data.Length &
                    "} must contain exactly four elements")
            End If

            If IsValidCoordinate(data(0)) Then Me._minimumPoint.X = data(0)
            If IsValidCoordinate(data(1)) Then Me._maximumPoint.X = data(1)
            If IsValidCoordinate(data(2)) Then Me._minimumPoint.Y = data(2)
            If IsValidCoordinate(data(3)) Then Me._maximumPoint.Y = data(3)

        End Sub

        ''' <summary>
        ''' New boundingBoxd
        ''' </summary>
        ''' <param name="p"></param>
        Public Sub New(ByVal p As Vec2)
            Me.Combine(p)
        End Sub

        ''' <summary>
        ''' New boundingBoxd
        ''' </summary>
        ''' <param name="c"></param>
        Public Sub New(ByVal c As IList(Of Vec2))
            Me.Combine(c)
        End Sub

        ''' <summary>
        ''' New boundingBoxd
        ''' </summary>
        ''' <param name="p"></param>
        Public Sub New(ByVal p As Vector2d)
            Me.Combine(p)
        End Sub

        ''' <summary>
        ''' New boundingBoxd
        ''' </summary>
        ''' <param name="c"></param>
        Public Sub New(ByVal c As IList(Of Vector2d))
            Me.Combine(c)
        End Sub

        ''' <summary>
        ''' New boundingBoxd
        ''' </summary>
        ''' <param name="c"></param>
        ''' <param name="i0"></param>
        ''' <param name="i1"></param>
        Public Sub New(ByVal c As IList(Of Vector2d), ByVal i0 As Integer, ByVal i1 As Integer)
            ' i0 and i1 are inclusive bounds on each point's ID, not list positions. If i0 > i1,
            ' nothing is combined.
            Me.Combine(c, i0, i1)
        End Sub

        ''' <summary>
        ''' New boundingBoxd
        ''' </summary>
        ''' <param name="bb"></param>
        Public Sub New(ByVal bb As BoundingBox2d)
            ' The corner contents are copied into this box's own corner instances, so later
            ' changes to bb do not move this box.
            MemberCopy(bb)
        End Sub

#End Region

#Region "Useful small functions"

        Public Overrides Function ToString() As String
            Return Me.ToString("F3")
        End Function

        ''' <summary>
        ''' Convert to a string given by a format
        ''' </summary>
        ''' <param name="format">The formatting string</param>
        ''' <returns></returns>
        Public Overloads Function ToString(ByVal format As String) As String

            ' The output looks like "{ {0.000, 2.000}, {1.000, 3.000} }", with X bounds first and
            ' then Y bounds. The numbers follow the current culture's decimal separator.
            Return "{ {" & _minimumPoint.X.ToString(format) & ", " & _maximumPoint.X.ToString(format) &
                "}, {" & _minimumPoint.Y.ToString(format) & ", " & _maximumPoint.Y.ToString(format) & "} }"

        End Function

        ''' <summary>
        ''' Convert to a BoundingBox2f
        ''' </summary>
        ''' <returns></returns>
        Public Function ToBoundingBox2f() As BoundingBox2f

            ' Valid coordinates stay within half the single-precision range, but they still lose
            ' precision when narrowed.
            Return New BoundingBox2f(CSng(_minimumPoint.X), CSng(_maximumPoint.X),
                                    CSng(_minimumPoint.Y), CSng(_maximumPoint.Y))

        End Function

        ''' <summary>
        ''' Minimum (X, Y) point
        ''' </summary>
        Public Property MinimumPoint() As Vector2d
            Get
                ' A new instance is returned, so changing the result does not move the box.
                Return New Vector2d(_minimumPoint)
            End Get
            Set(ByVal value As Vector2d)
                ' Each component is checked on its own. An invalid X or Y keeps the old bound, yet
                ' the box is still flagged unsaved.
                If IsValidCoordinate(value.X) Then
                    Me._minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    Me._minimumPoint.Y = value.Y
                End If
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Maximum (X, Y) point
        ''' </summary>
        Public Property MaximumPoint() As Vector2d
            Get
                Return New Vector2d(_maximumPoint)
            End Get
            Set(ByVal value As Vector2d)
                If IsValidCoordinate(value.X) Then
                    Me._maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    Me._maximumPoint.Y = value.Y
                End If
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Size in the x-direction
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property DeltaX() As Double
            Get
                ' For an empty box this is negative infinity, because Double.MinValue -
                ' Double.MaxValue overflows.
                Return _maximumPoint.X - _minimumPoint.X
            End Get
        End Property

        ''' <summary>
        ''' Size in the y-direction
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property DeltaY() As Double
            Get
                Return _maximumPoint.Y - _minimumPoint.Y
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property Delta() As Vector2d
            Get
                Return New Vector2d(Me.DeltaX, Me.DeltaY)
            End Get
        End Property

        <XmlIgnore()>
        Public Property MinXMinY() As Vector2d
            Get
                Return New Vector2d(_minimumPoint.X, _minimumPoint.Y)
            End Get
            Set(ByVal value As Vector2d)
                If IsValidCoordinate(value.X) Then
                    Me._minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    Me._minimumPoint.Y = value.Y
                End If
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()>
        Public Property MinXMaxY() As Vector2d
            Get
                Return New Vector2d(_minimumPoint.X, _maximumPoint.Y)
            End Get
            Set(ByVal value As Vector2d)
                If IsValidCoordinate(value.X) Then
                    Me._minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    Me._maximumPoint.Y = value.Y
                End If
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()>
        Public Property MaxXMinY() As Vector2d
            Get
                Return New Vector2d(_maximumPoint.X, _minimumPoint.Y)
            End Get
            Set(ByVal value As Vector2d)
                If IsValidCoordinate(value.X) Then
                    Me._maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    Me._minimumPoint.Y = value.Y
                End If
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()>
        Public Property MaxXMaxY() As Vector2d
            Get
                Return New Vector2d(_maximumPoint.X, _maximumPoint.Y)
            End Get
            Set(ByVal value As Vector2d)
                If IsValidCoordinate(value.X) Then
                    Me._maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    Me._maximumPoint.Y = value.Y
                End If
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Min-X value
        ''' </summary>
        <XmlIgnore()>
        Public Property MinX() As Double
            Get
                Return _minimumPoint.X
            End Get
            Set(ByVal value As Double)
                ' An invalid value is ignored without error. Unlike MinimumPoint, this setter does
                ' not set the box's own save flag.
                If IsValidCoordinate(value) Then
                    Me._minimumPoint.X = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Max-X value
        ''' </summary>
        <XmlIgnore()>
        Public Property MaxX() As Double
            Get
                Return _maximumPoint.X
            End Get
            Set(ByVal value As Double)
                If IsValidCoordinate(value) Then
                    Me._maximumPoint.X = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Min-Y value
        ''' </summary>
        <XmlIgnore()>
        Public Property MinY() As Double
            Get
                Return _minimumPoint.Y
            End Get
            Set(ByVal value As Double)
                If IsValidCoordinate(value) Then
                    Me._minimumPoint.Y = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Max-Y value
        ''' </summary>
        <XmlIgnore()>
        Public Property MaxY() As Double
            Get
                Return _maximumPoint.Y
            End Get
            Set(ByVal value As Double)
                If IsValidCoordinate(value) Then
                    Me._maximumPoint.Y = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' X-midpoint
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property MidpointX() As Double
            Get
                ' For an empty box the sentinels cancel out and the midpoint is 0.
                Return (_minimumPoint.X + _maximumPoint.X) / 2
            End Get
        End Property

        ''' <summary>
        ''' Y-midpoint
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property MidpointY() As Double
            Get
                Return (_minimumPoint.Y + _maximumPoint.Y) / 2
            End Get
        End Property

        <XmlIgnore()>
        Public ReadOnly Property Midpoint() As Vector2d
            Get
                Return New Vector2d(Me.MidpointX, Me.MidpointY)
            End Get
        End Property

        ''' <summary>
        ''' Clone the object
        ''' </summary>
        ''' <returns></returns>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New BoundingBox2d(Me)
        End Function

        Public Function Values() As Double()
            Return New Double() {_minimumPoint.X, _maximumPoint.X, _minimumPoint.Y, _maximumPoint.Y}
        End Function

        ''' <summary>
        ''' Increase (translate the box by a vector)
        ''' </summary>
        ''' <param name="v"></param>
        Public Sub IncreaseBy(v As Vector2d)
            ' Both corners move by the same amount and are not validated. The size stays the same.
            Me._minimumPoint.IncreaseBy(v)
            Me._maximumPoint.IncreaseBy(v)
        End Sub

        ''' <summary>
        ''' Increase (translate the box by a vector)
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        Public Sub IncreaseBy(x As Double, y As Double)
            Me._minimumPoint.IncreaseBy(x, y)
            Me._maximumPoint.IncreaseBy(x, y)
        End Sub

        ''' <summary>
        ''' Decrease (translate the box by the negative of a vector)
        ''' </summary>
        ''' <param name="v"></param>
        Public Sub DecreaseBy(v As Vector2d)
            Me._minimumPoint.DecreaseBy(v)
            Me._maximumPoint.DecreaseBy(v)
        End Sub

        ''' <summary>
        ''' Decrease (translate the box by the negative of a vector)
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        Public Sub DecreaseBy(x As Double, y As Double)
            Me._minimumPoint.DecreaseBy(x, y)
            Me._maximumPoint.DecreaseBy(x, y)
        End Sub

        ''' <summary>
        ''' Addition
        ''' </summary>
        ''' <param name="bb"></param>
        ''' <param name="r"></param>
        ''' <returns></returns>
        Public Shared Operator +(ByVal bb As BoundingBox2d, ByVal r As Vector2d) As BoundingBox2d

            ' Building the result through the constructor drops any bound that leaves the valid
            ' range. For example, MaxValue + r.X stays out of range, so an empty box stays empty.
            Return New BoundingBox2d(bb.MinX + r.X, bb.MaxX + r.X,
                                     bb.MinY + r.Y, bb.MaxY + r.Y)

        End Operator

        ''' <summary>
        ''' Subtraction
        ''' </summary>
        ''' <param name="bb"></param>
        ''' <param name="r"></param>
        ''' <returns></returns>
        Public Shared Operator -(ByVal bb As BoundingBox2d, ByVal r As Vector2d) As BoundingBox2d

            Return New BoundingBox2d(bb.MinX - r.X, bb.MaxX - r.X,
                                     bb.MinY - r.Y, bb.MaxY - r.Y)

        End Operator

        ''' <summary>
        ''' Equality
        ''' </summary>
        ''' <param name="bb1"></param>
        ''' <param name="bb2"></param>
        ''' <returns></returns>
        Public Overloads Shared Operator =(ByVal bb1 As BoundingBox2d, ByVal bb2 As BoundingBox2d) _
            As Boolean

            ' The comparison is exact. Either operand being Nothing throws on the first property
            ' read.
            Return bb1.MinX = bb2.MinX AndAlso bb1.MaxX = bb2.MaxX AndAlso
                   bb1.MinY = bb2.MinY AndAlso bb1.MaxY = bb2.MaxY

        End Operator

        ''' <summary>
        ''' Inequality
        ''' </summary>
        ''' <param name="bb1"></param>
        ''' <param name="bb2"></param>
        ''' <returns></returns>
        Public Overloads Shared Operator <>(ByVal bb1 As BoundingBox2d, ByVal bb2 As BoundingBox2d) _
            As Boolean

            Return Not bb1 = bb2

        End Operator


        ''' <summary>
        ''' Check if two vectors are equivalent
        ''' </summary>
        ''' <param name="bb"></param>
        ''' <param name="decimalPlaces"></param>
        ''' <returns></returns>
        Public Function EquivalentTo(ByVal bb As BoundingBox2d, ByVal decimalPlaces As Integer) As Boolean

            ' All four bounds must agree to decimalPlaces.
            Dim result As Boolean =
                General.EquivalentTo(_minimumPoint.X, bb._minimumPoint.X, decimalPlaces) AndAlso
                General.EquivalentTo(_maximumPoint.X, bb._maximumPoint.X, decimalPlaces) AndAlso
                General.EquivalentTo(_minimumPoint.Y, bb._minimumPoint.Y, decimalPlaces) AndAlso
                General.EquivalentTo(_maximumPoint.Y, bb._maximumPoint.Y, decimalPlaces)

            Return result

        End Function

#End Region
#Region "Bounding box utilities"

        ''' <summary>
        ''' Reset the extents of the bounding box
        ''' </summary>
        Public Sub Reset()

            ' This returns the box to the empty sentinel state without changing the save flag.
            Me._minimumPoint.X = Double.MaxValue
            Me._maximumPoint.X = Double.MinValue
            Me._minimumPoint.Y = Double.MaxValue
            Me._maximumPoint.Y = Double.MinValue

        End Sub

        ''' <summary>
        ''' x and y are tested independently, so a point with a valid x and a NaN y widens only the
        ''' X range. For example, an empty box after (3, 5) and then (1, 7) spans X 1..3 and Y 5..7.
        ''' </summary>
        Public Sub Combine(ByVal x As Double, ByVal y As Double)

            If IsValidCoordinate(x) AndAlso Me._minimumPoint.X > x Then Me._minimumPoint.X = x
            If IsValidCoordinate(x) AndAlso Me._maximumPoint.X < x Then Me._maximumPoint.X = x
            If IsValidCoordinate(y) AndAlso Me._minimumPoint.Y > y Then Me._minimumPoint.Y = y
            If IsValidCoordinate(y) AndAlso Me._maximumPoint.Y < y Then Me._maximumPoint.Y = y

        End Sub

        ''' <summary>
        ''' Combine a point with the given bounding box
        ''' </summary>
        ''' <param name="p">The point to be combined with this bounding box</param>
        ''' 
        Public Sub Combine(ByVal p As Vec2)

            Combine(p.X, p.Y)

        End Sub

        ''' <summary>
        ''' Combine a list of points with the given bounding box
        ''' </summary>
        ''' <param name="c">The list of points to be combined with this bounding box</param>
        ''' 
        Public Sub Combine(ByVal c As IList(Of Vec2))

            ' A Nothing list is ignored.
            If Not (c Is Nothing) Then

                For Each p As Vec2 In c
                    Combine(p)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Combine a point with the given bounding box
        ''' </summary>
        ''' <param name="p">The point to be combined with this bounding box</param>
        ''' 
        Public Sub Combine(ByVal p As Vector2d)

            ' Nothing points are skipped, so a list containing Nothing entries is accepted.
            If Not (p Is Nothing) Then
                Combine(p.X, p.Y)
            End If

        End Sub

        ''' <summary>
        ''' Combine a list of points with the given bounding box
        ''' </summary>
        ''' <param name="c">The list of points to be combined with this bounding box</param>
        ''' 
        Public Sub Combine(ByVal c As IList(Of Vector2d))

            If Not (c Is Nothing) Then

                For Each p As Vector2d In c
                    Combine(p)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Combine a list of points with the given bounding box
        ''' </summary>
        ''' <param name="c">The list of points to be combined with this bounding box</param>
        ''' <param name="i0">The low ID of the list of vertices to be used for the bounding box</param>
        ''' <param name="i1">The high ID of the list of vertices to be used for the bounding box</param>
        ''' 
        Public Sub Combine(ByVal c As IList(Of Vector2d), ByVal i0 As Integer, ByVal i1 As Integer)

            If Not (c Is Nothing) Then

                For Each p As Vector2d In c
                    ' p.ID is read before Combine's Nothing check, so a Nothing element throws
                    ' here.
                    If p.ID >= i0 AndAlso p.ID <= i1 Then
                        Combine(p)
                    End If
                Next

            End If

        End Sub

        ''' <summary>
        ''' Combine a grid with the given bounding box
        ''' </summary>
        ''' <param name="xGridLineList">The list of x's for the grid</param>
        ''' <param name="yGridLineList">The list of y's for the grid</param>
        Public Sub Combine(ByVal xGridLineList As Double(), ByVal yGridLineList As Double())

            ' Only the first and last entries are read, so each list must be sorted ascending. An
            ' empty array throws IndexOutOfRangeException.
            If IsValidCoordinate(xGridLineList(0)) AndAlso Me._minimumPoint.X >
                    xGridLineList(0) Then

                Me._minimumPoint.X = xGridLineList(0)

            End If

            If IsValidCoordinate(xGridLineList(xGridLineList.Length - 1)) AndAlso Me._maximumPoint.X <
                    xGridLineList(xGridLineList.Length - 1) Then

                Me._maximumPoint.X = xGridLineList(xGridLineList.Length - 1)

            End If

            If IsValidCoordinate(yGridLineList(0)) AndAlso Me._minimumPoint.Y >
                    yGridLineList(0) Then

                Me._minimumPoint.Y = yGridLineList(0)

            End If

            If IsValidCoordinate(yGridLineList(yGridLineList.Length - 1)) AndAlso Me._maximumPoint.Y <
                    yGridLineList(yGridLineList.Length - 1) Then

                Me._maximumPoint.Y = yGridLineList(yGridLineList.Length - 1)

            End If

        End Sub

        ''' <summary>
        ''' Combine a grid with the given bounding box
        ''' </summary>
        ''' <param name="xGridLineList">The list of x's for the grid</param>
        ''' <param name="yGridLineList">The list of y's for the grid</param>
        Public Sub Combine(ByVal xGridLineList As List(Of Double), ByVal yGridLineList As List(Of Double))

            ' As with the array overload, the lists must be ascending. An empty list throws
            ' ArgumentOutOfRangeException.
            If IsValidCoordinate(xGridLineList(0)) AndAlso Me._minimumPoint.X >
                    xGridLineList(0) Then

                Me._minimumPoint.X = xGridLineList(0)

            End If

            If IsValidCoordinate(xGridLineList(xGridLineList.Count - 1)) AndAlso Me._maximumPoint.X <
                    xGridLineList(xGridLineList.Count - 1) Then

                Me._maximumPoint.X = xGridLineList(xGridLineList.Count - 1)

            End If

            If IsValidCoordinate(yGridLineList(0)) AndAlso Me._minimumPoint.Y >
                    yGridLineList(0) Then

                Me._minimumPoint.Y = yGridLineList(0)

            End If

            If IsValidCoordinate(yGridLineList(yGridLineList.Count - 1)) AndAlso Me._maximumPoint.Y <
                    yGridLineList(yGridLineList.Count - 1) Then

                Me._maximumPoint.Y = yGridLineList(yGridLineList.Count - 1)

            End If

        End Sub

        ''' <summary>
        ''' Combine a bounding box with the given bounding box
        ''' </summary>
        ''' <param name="bb">The bounding box to be combined with this bounding box</param>
        ''' 
        Public Sub Combine(ByVal bb As BoundingBox2d)

            ' An empty bb contributes nothing, because its sentinels fail IsValidCoordinate.
            If IsValidCoordinate(bb._minimumPoint.X) AndAlso Me._minimumPoint.X >
                   bb._minimumPoint.X Then

                Me._minimumPoint.X = bb._minimumPoint.X

            End If


            If IsValidCoordinate(bb._maximumPoint.X) AndAlso Me._maximumPoint.X <
                   bb._maximumPoint.X Then

                Me._maximumPoint.X = bb._maximumPoint.X

            End If

            If IsValidCoordinate(bb._minimumPoint.Y) AndAlso Me._minimumPoint.Y >
                   bb._minimumPoint.Y Then

                Me._minimumPoint.Y = bb._minimumPoint.Y

            End If


            If IsValidCoordinate(bb._maximumPoint.Y) AndAlso Me._maximumPoint.Y <
                   bb._maximumPoint.Y Then

                Me._maximumPoint.Y = bb._maximumPoint.Y

            End If

        End Sub

        ''' <summary>
        ''' Ensure that both the x and y coordinate occupy an interval
        ''' of at least Algorithms.Miscellaneous.minCoordinateSeparation
        ''' </summary>
        Public Sub EnsureMinimumSeparation()

            Algorithms.Miscellaneous.EnsureMinimumSeparation(Me._minimumPoint.X, Me._maximumPoint.X)
            Algorithms.Miscellaneous.EnsureMinimumSeparation(Me._minimumPoint.Y, Me._maximumPoint.Y)

        End Sub

        ''' <summary>
        ''' Bounding box is reasonable size (not too large or small)
        ''' </summary>
        Public Function IsReasonableSize() As Boolean

            ' Check that rectangle is the right size
            Dim xDelta As Double = If(Me.DeltaX > 10, Math.Log10(Me.DeltaX), 1)
            ' Extents of 10 or less count as 1, and larger ones count as their log10. For example,
            ' 1e6 by 1e5 gives 6 + 5 = 11, which passes, while 1e6 by 1e6 gives 12, which fails.
            ' Tiny and empty boxes always pass.
            Dim yDelta As Double = If(Me.DeltaY > 10, Math.Log10(Me.DeltaY), 1)

            Return (xDelta + yDelta < 12)

        End Function

        Public Function IsPointInBox(ByVal x As Double, ByVal y As Double) As Boolean

            ' The edges count as inside. An empty box contains no point, because every valid x is
            ' below Double.MaxValue.
            If Not IsValidCoordinate(x) OrElse x < _minimumPoint.X OrElse x > _maximumPoint.X Then
                Return False
            ElseIf Not IsValidCoordinate(y) OrElse y < _minimumPoint.Y OrElse y > _maximumPoint.Y Then
                Return False
            Else
                Return True
            End If

        End Function

        Public Function IsPointInBox(ByVal p As Vector2d) As Boolean

            ' A Nothing p throws here.
            Return Me.IsPointInBox(p.X, p.Y)

        End Function

        Public Function ContainsBoundingBox(ByVal bb As BoundingBox2d) As Boolean

            ' The test is inclusive, so a box contains itself. An empty bb is contained by any
            ' non-empty box, because its min is MaxValue and its max is MinValue.
            Return bb.MinX >= _minimumPoint.X AndAlso bb.MinY >= _minimumPoint.Y AndAlso
                bb.MaxX <= _maximumPoint.X AndAlso bb.MaxY <= _maximumPoint.Y

        End Function

        Public Function IntersectsBoundingBox(ByVal bb As BoundingBox2d) As Boolean

            ' The test is strict, unlike ContainsBoundingBox. Boxes that only share an edge, such
            ' as X 0..1 and 1..2, do not intersect. An empty box intersects nothing.
            Return _minimumPoint.X < bb._maximumPoint.X AndAlso _maximumPoint.X > bb._minimumPoint.X AndAlso
                _minimumPoint.Y < bb._maximumPoint.Y AndAlso _maximumPoint.Y > bb._minimumPoint.Y

        End Function

        Private Shared Function SliceXLineIntersection(
                a As Double, b As Double, c As Double, x As Double
            ) As Vector2d

            ' Line located in the plane (a*x + b*y + c = 0). 
            ' This subroutine slices the line with a slice at (X = constant)
            If Math.Abs(b) < 0.000001 Then
                ' A |b| below 1e-6 is treated as a vertical line. Otherwise, for x + 2y - 4 = 0 at
                ' x = 0, y = 2.
                Return Nothing ' The line is parallel to the slice
            Else
                Dim y As Double = (-c - a * x) / b
                Return New Vector2d(x, y)
            End If

        End Function

        Private Shared Function SliceYLineIntersection(
                a As Double, b As Double, c As Double, y As Double
            ) As Vector2d

            ' Line located in the plane (a*x + b*y + c = 0). 
            ' This subroutine slices the line with a slice at (Y = constant)
            If Math.Abs(a) < 0.000001 Then
                ' A |a| below 1e-6 is treated as a horizontal line, which never crosses Y =
                ' constant at a single point.
                Return Nothing ' The line is parallel to the slice
            Else
                Dim x As Double = (-c - b * y) / a
                Return New Vector2d(x, y)
            End If

        End Function

        Private Shared Function IsNearPoint(p As Vector2d, q As Vector2d, epsilon As Double) As Boolean
            Return Not (q Is Nothing) AndAlso Math.Abs(p.X - q.X) <= epsilon AndAlso
                Math.Abs(p.Y - q.Y) <= epsilon
        End Function

        ''' <summary>
        ''' Cross the bounding box with a line of the form
        ''' a*x + b*y + c = 0
        ''' </summary>
        ''' <param name="a"></param>
        ''' <param name="b"></param>
        ''' <param name="c"></param>
        Public Function IntersectWithLine(ByVal a As Double, ByVal b As Double, ByVal c As Double) _
            As Polygon2d

            ' The vertical edges are tried first. The horizontal edges are added only while fewer
            ' than two points are held. For box 0..4 × 0..4 and x + 2y - 4 = 0, the result is (0,
            ' 2) and (4, 0), both from the X slices.
            Dim pa As Vector2d = SliceXLineIntersection(a, b, c, Me.MinX)
            Dim pb As Vector2d = SliceXLineIntersection(a, b, c, Me.MaxX)
            Dim pc As Vector2d = SliceYLineIntersection(a, b, c, Me.MinY)
            Dim pd As Vector2d = SliceYLineIntersection(a, b, c, Me.MaxY)
            Dim poly As Polygon2d = New Polygon2d
            ' tiny amount of flex to account for rounding error
            Dim epsilon As Double = 0.005

            If Not (pa Is Nothing) AndAlso
                    Me.MinY <= pa.Y + epsilon AndAlso pa.Y - epsilon <= Me.MaxY Then
                poly.Add(pa)
            End If

            If Not (pb Is Nothing) AndAlso
                    Me.MinY <= pb.Y + epsilon AndAlso pb.Y - epsilon <= Me.MaxY Then
                poly.Add(pb)
            End If

            If Not (pc Is Nothing) AndAlso
                    Me.MinX <= pc.X + epsilon AndAlso pc.X - epsilon <= Me.MaxX AndAlso
                    poly.Count < 2 AndAlso
                    Not IsNearPoint(pc, pa, epsilon) AndAlso Not IsNearPoint(pc, pb, epsilon) Then
                poly.Add(pc)
            End If

            If Not (pd Is Nothing) AndAlso
                    Me.MinX <= pd.X + epsilon AndAlso pd.X - epsilon <= Me.MaxX AndAlso
                    poly.Count < 2 AndAlso
                    Not IsNearPoint(pd, pa, epsilon) AndAlso Not IsNearPoint(pd, pb, epsilon) Then
                poly.Add(pd)
            End If

            ' A line that misses the box, or touches it at only one point, returns Nothing instead
            ' of a polygon.
            If poly.Count <> 2 Then Return Nothing

            Return poly

        End Function

        ''' <summary>
        ''' Increase the bounding box by a percentage
        ''' </summary>
        ''' <param name="percent">The percentage to increase the bounding box 
        ''' by in each direction.</param>
        Public Sub IncreaseByPercent(ByVal percent As Double)

            ' The extents are taken before any bound moves. Otherwise the max side would grow by a
            ' width that already includes the min side's growth.
            Dim dx As Double = Me.MaxX - Me.MinX
            Dim dy As Double = Me.MaxY - Me.MinY

            ' percent applies to each side. For example, 0..10 at 10 becomes -1..11. Results
            ' outside the valid range are dropped by the setters, so an empty box is left
            ' unchanged.
            Me.MinX -= dx * percent / 100
            Me.MaxX += dx * percent / 100
            Me.MinY -= dy * percent / 100
            Me.MaxY += dy * percent / 100

        End Sub

        ''' <summary>
        ''' Expand the bounding box by a given amount in each direction
        ''' </summary>
        ''' <param name="x"></param>
        ''' <param name="y"></param>
        Public Sub ExpandBy(ByVal x As Double, ByVal y As Double)

            ' The amount applies to each side, so the width grows by 2 * x.
            Me.MinX -= x
            Me.MaxX += x

            Me.MinY -= y
            Me.MaxY += y

        End Sub

        ''' <summary>
        ''' Expand the bounding box to the next round number
        ''' </summary>
        Public Sub ExpandToRoundNumber()

            ' This rounds outward to whole numbers. For example, -1.2..3.7 becomes -2..4.
            Me.MinX = Math.Floor(Me.MinX)
            Me.MinY = Math.Floor(Me.MinY)

            Me.MaxX = Math.Ceiling(Me.MaxX)
            Me.MaxY = Math.Ceiling(Me.MaxY)

        End Sub


#End Region

#Region "Strange limitations tied to precision"

        ''' <summary>
        ''' Check if the value is a valid coordinate
        ''' </summary>
        ''' <param name="v"></param>
        Private Function IsValidCoordinate(ByVal v As Double) As Boolean
            ' The interval is open. NaN, both infinities and the empty-box sentinels are all
            ' rejected.
            Return Not Double.IsInfinity(v) AndAlso Not Double.IsNaN(v) AndAlso v > halfSingleMin AndAlso
                v < halfSingleMax
        End Function

#End Region

#Region "Interface methods"

        ''' <summary>
        ''' Does the object need saving?
        ''' </summary>
        ''' <returns>true if the object needs saving</returns>
        Public Overridable Function NeedsSaving() As Boolean

            ' The box needs saving if either corner or the box itself is flagged.
            If _minimumPoint.NeedsSaving Then
                Return True
            ElseIf _maximumPoint.NeedsSaving Then
                Return True
            Else
                Return _notSaved
            End If

        End Function

        ''' <summary>
        ''' Mark this object as saved
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            _minimumPoint.MarkAsSaved()
            _maximumPoint.MarkAsSaved()

            Me._notSaved = False

        End Sub

        ''' <summary>
        ''' Copy member content from an object
        ''' </summary>
        ''' <param name="obj"></param>
        Public Overridable Sub MemberCopy(obj As Object)

            If Not (Me Is obj) Then

                Dim source As BoundingBox2d = DirectCast(obj, BoundingBox2d)
                ' This does not change _notSaved, so a copy made by the constructor still reports
                ' that it needs saving.
                _minimumPoint.MemberCopy(source._minimumPoint)
                _maximumPoint.MemberCopy(source._maximumPoint)

            End If

        End Sub

        ''' <summary>
        ''' Validate object
        ''' </summary>
        Public Sub Validate()

            _minimumPoint.Validate()
            _maximumPoint.Validate()

        End Sub

#End Region

    End Class

End Namespace
