' BoundingBox4d: the Double-precision twin of BoundingBox4f, written from it.
Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms

Namespace CalroTec.Geometry
    ''' <summary>
    ''' An empty box holds Double.MaxValue as its minimum and Double.MinValue as its maximum on
    ''' every axis. Because of this, the first valid coordinate given to Combine sets both ends of
    ''' that axis. Both sentinels are outside the range accepted by IsValidCoordinate, so they are
    ''' never stored from input.
    ''' </summary>
    <Serializable>
    <XmlRoot("BoundingBox")>
    Public Class BoundingBox4d
        Implements ICloneable

#Region "PRIVATE MEMBERS"

        'Track the fact that at least one of the members has been modified
        Private _notSaved As Boolean = True

        'Minimum point on the grid
        Private _minimumPoint As New Vector4d(Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MaxValue)

        'Maximum point on the grid
        Private _maximumPoint As New Vector4d(Double.MinValue, Double.MinValue, Double.MinValue, Double.MinValue)

        ''' <summary>
        ''' Coordinates must lie strictly between these two values, which are half of
        ''' Double.MaxValue (3.4028235E+38 / 2). If both ends are inside that range, MaxX - MinX
        ''' stays below about 3.4E+38 and MinX + MaxX cannot overflow, so the Delta and Midpoint
        ''' properties stay finite.
        ''' </summary>
        Private Const halfSingleMin As Double = -1.7014117E+38F
        ''' <summary>
        ''' The F suffix makes this a Single literal of about 1.7014117E+38, and the Double constant
        ''' keeps that value. IsValidCoordinate tests this limit with &gt;= and halfSingleMin with
        ''' &lt;=, so a value exactly equal to either limit is refused too.
        ''' </summary>
        Private Const halfSingleMax As Double = 1.7014117E+38F

#End Region

#Region "CONSTRUCTORS AND CLONE"

        'Default constructor
        Public Sub New()
        End Sub

        'Construct by specifying individual coordinates
        Public Sub New(minX As Double, maxX As Double, minY As Double, maxY As Double, minZ As Double, maxZ As Double, minW As Double, maxW As Double)
            ' Each of the eight bounds is checked on its own. An invalid one (NaN, infinity or
            ' beyond the ±1.7014117E+38 limits) is skipped and keeps its empty sentinel, while the
            ' valid ones are stored. No test keeps min at or below max, so New BoundingBox4d(5, 1,
            ' ...) stores an X axis that runs from 5 down to 1, with a negative DeltaX.
            If IsValidCoordinate(minX) Then
                _minimumPoint.X = minX
            End If
            If IsValidCoordinate(maxX) Then
                _maximumPoint.X = maxX
            End If
            If IsValidCoordinate(minY) Then
                _minimumPoint.Y = minY
            End If
            If IsValidCoordinate(maxY) Then
                _maximumPoint.Y = maxY
            End If
            If IsValidCoordinate(minZ) Then
                _minimumPoint.Z = minZ
            End If
            If IsValidCoordinate(maxZ) Then
                _maximumPoint.Z = maxZ
            End If
            If IsValidCoordinate(minW) Then
                _minimumPoint.W = minW
            End If
            If IsValidCoordinate(maxW) Then
                _maximumPoint.W = maxW
            End If
        End Sub

        'Construct by specifying float array data must be in { minX, maxX, minY, maxY, minZ, maxZ, minW, maxW } order
        'If exceptions are thrown then you need to check the order
        Public Sub New(data As Double())
            ' A Nothing array throws NullReferenceException when Length is read. Any length other
            ' than eight throws InvalidDataException before a bound is written. Each element then
            ' gets the same per-bound validity check as the eight-argument constructor.
            If data.Length <> 8 Then
                Throw New InvalidDataException("Array data{" & data.Length & "} must contain exactly eight elements")
            End If
            If IsValidCoordinate(data(0)) Then
                _minimumPoint.X = data(0)
            End If
            If IsValidCoordinate(data(1)) Then
                _maximumPoint.X = data(1)
            End If
            If IsValidCoordinate(data(2)) Then
                _minimumPoint.Y = data(2)
            End If
            If IsValidCoordinate(data(3)) Then
                _maximumPoint.Y = data(3)
            End If
            If IsValidCoordinate(data(4)) Then
                _minimumPoint.Z = data(4)
            End If
            If IsValidCoordinate(data(5)) Then
                _maximumPoint.Z = data(5)
            End If
            If IsValidCoordinate(data(6)) Then
                _minimumPoint.W = data(6)
            End If
            If IsValidCoordinate(data(7)) Then
                _maximumPoint.W = data(7)
            End If
        End Sub

        'Construct by specifying points
        Public Sub New(p As Vector4d)
            ' A Nothing point is ignored by Combine and leaves a fully empty box. Otherwise each
            ' valid axis gets min and max equal to the point, a box of zero size: (1, 2, 3, 4)
            ' gives DeltaX 0 and MidpointX 1.
            Combine(p)
        End Sub

        'Construct from list of points
        Public Sub New(c As IList(Of Vector4d))
            ' Builds the smallest box that holds every point of c. A Nothing list and Nothing
            ' elements are skipped. An axis on which no point has a valid coordinate stays empty.
            Combine(c)
        End Sub

        'Construct from list of points for range of IDs
        Public Sub New(c As IList(Of Vector4d), i0 As Integer, i1 As Integer)
            ' i0 and i1 are compared with each point's ID, not with its position in the list, and
            ' both ends are inclusive. With 3 and 5, the points whose ID is 3, 4 or 5 are taken
            ' wherever they sit in c.
            Combine(c, i0, i1)
        End Sub

        'Copy constructor
        Public Sub New(bb As BoundingBox4d)
            ' Both corner points are copied through MemberCopy. _notSaved keeps its initial True,
            ' so the copy reports NeedsSaving even when the source box was marked as saved.
            MemberCopy(bb)
        End Sub

        'Return string representing the box
        Public Overrides Function ToString() As String
            ' Three decimals per value. An empty axis prints its two sentinels in full.
            Return ToString("F3")
        End Function

        'Return string representing the box using the given number format
        Public Overloads Function ToString(format As String) As String
            ' Values are grouped by axis, min then max, in X, Y, Z, W order. A box with X 0..1 and
            ' Y 2..3 starts as { {0.000, 1.000}, {2.000, 3.000}, ... with the default format.
            Return "{ {" & _minimumPoint.X.ToString(format) & ", " & _maximumPoint.X.ToString(format) &
                   "}, {" & _minimumPoint.Y.ToString(format) & ", " & _maximumPoint.Y.ToString(format) &
                   "}, {" & _minimumPoint.Z.ToString(format) & ", " & _maximumPoint.Z.ToString(format) &
                   "}, {" & _minimumPoint.W.ToString(format) & ", " & _maximumPoint.W.ToString(format) & "} }"
        End Function

#End Region

#Region "STANDARD CONVERSIONS"

        'Convert to Boundingbox3d
        Public Function ToBoundingBox3d() As BoundingBox3d
            ' W is dropped. The other six bounds are passed as they stand, empty-axis sentinels
            ' included, in the min-then-max-per-axis order.
            Return New BoundingBox3d(_minimumPoint.X, _maximumPoint.X, _minimumPoint.Y, _maximumPoint.Y, _minimumPoint.Z, _maximumPoint.Z)
        End Function

#End Region

#Region "CORNER POINT PROPERTIES"

        'Minimum point on the grid
        Public Property MinimumPoint As Vector4d
            Get
                ' A new Vector4d is built from the stored minimum, so the caller gets a separate
                ' instance and not the field itself. To move the corner, assign through this
                ' property's setter.
                Return New Vector4d(_minimumPoint)
            End Get
            Set(value As Vector4d)
                ' Components are taken one at a time, and an invalid one leaves its bound as it
                ' was. Setting (NaN, 1, 2, 3) changes only Y, Z and W. The flag below is set
                ' whether or not anything was stored.
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum point on the grid
        Public Property MaximumPoint As Vector4d
            Get
                ' Returns a separate instance, as MinimumPoint does. Write back through the setter
                ' to change the corner.
                Return New Vector4d(_maximumPoint)
            End Get
            Set(value As Vector4d)
                ' There is no comparison with the stored minimum. A maximum below the minimum on
                ' an axis is stored as given and leaves that axis with a negative Delta.
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Difference between maximum and minimum x
        <XmlIgnore>
        Public ReadOnly Property DeltaX As Double
            Get
                ' This is negative on an empty axis, where the minimum still holds Double.MaxValue
                ' and the maximum Double.MinValue.
                Return _maximumPoint.X - _minimumPoint.X
            End Get
        End Property

        'Difference between maximum and minimum y
        <XmlIgnore>
        Public ReadOnly Property DeltaY As Double
            Get
                ' On an empty axis, Double.MinValue - Double.MaxValue overflows to negative
                ' infinity. IsReasonableSize then counts that axis as small, because it is not
                ' above 10.
                Return _maximumPoint.Y - _minimumPoint.Y
            End Get
        End Property

        'Difference between maximum and minimum z
        <XmlIgnore>
        Public ReadOnly Property DeltaZ As Double
            Get
                Return _maximumPoint.Z - _minimumPoint.Z
            End Get
        End Property

        'Difference between maximum and minimum w
        <XmlIgnore>
        Public ReadOnly Property DeltaW As Double
            Get
                Return _maximumPoint.W - _minimumPoint.W
            End Get
        End Property

        'Difference between maximum and minimum
        <XmlIgnore>
        Public ReadOnly Property Delta As Vector4d
            Get
                ' Built from the four Delta properties, so an empty axis appears as negative
                ' infinity in this vector.
                Return New Vector4d(DeltaX, DeltaY, DeltaZ, DeltaW)
            End Get
        End Property

        'Minimum x, minimum y, minimum z, and minimum w
        <XmlIgnore>
        Public Property MinXMinYMinZMinW As Vector4d
            Get
                ' Each of the sixteen corner properties picks min or max per axis by its name. The
                ' getter reads those four bounds, and the setter writes them and leaves the other
                ' four bounds as they were.
                Return New Vector4d(_minimumPoint.X, _minimumPoint.Y, _minimumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                ' As in the MinimumPoint setter, an invalid component is skipped and _notSaved is
                ' set in every case.
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, minimum y, minimum z, and maximum w
        <XmlIgnore>
        Public Property MinXMinYMinZMaxW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _minimumPoint.Y, _minimumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Here W goes to the maximum while X, Y and Z go to the minimum. Setting (0, 0, 0,
                ' 9) on a box with W 1..5 gives W 1..9 and moves the X, Y and Z minimums to 0.
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, minimum y, maximum z, and minimum w
        <XmlIgnore>
        Public Property MinXMinYMaxZMinW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _minimumPoint.Y, _maximumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Only Z goes to the maximum in this corner. The other three components write
                ' minimums.
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, minimum y, maximum z, and maximum w
        <XmlIgnore>
        Public Property MinXMinYMaxZMaxW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _minimumPoint.Y, _maximumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Z and W write maximums here, and X and Y write minimums.
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, maximum y, minimum z, and minimum w
        <XmlIgnore>
        Public Property MinXMaxYMinZMinW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _maximumPoint.Y, _minimumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Only Y is written to the maximum. No reordering is done, so a Y value below the
                ' stored MinY is kept and leaves DeltaY negative.
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, maximum y, minimum z, and maximum w
        <XmlIgnore>
        Public Property MinXMaxYMinZMaxW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _maximumPoint.Y, _minimumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, maximum y, maximum z, and minimum w
        <XmlIgnore>
        Public Property MinXMaxYMaxZMinW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _maximumPoint.Y, _maximumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Minimum x, maximum y, maximum z, and maximum w
        <XmlIgnore>
        Public Property MinXMaxYMaxZMaxW As Vector4d
            Get
                Return New Vector4d(_minimumPoint.X, _maximumPoint.Y, _maximumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _minimumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, minimum y, minimum z, and minimum w
        <XmlIgnore>
        Public Property MaxXMinYMinZMinW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _minimumPoint.Y, _minimumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Only X goes to the maximum. Setting (7, 0, 0, 0) on a box with X 1..5 gives X
                ' 1..7 and moves the Y, Z and W minimums to 0.
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, minimum y, minimum z, and maximum w
        <XmlIgnore>
        Public Property MaxXMinYMinZMaxW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _minimumPoint.Y, _minimumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, minimum y, maximum z, and minimum w
        <XmlIgnore>
        Public Property MaxXMinYMaxZMinW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _minimumPoint.Y, _maximumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, minimum y, maximum z, and maximum w
        <XmlIgnore>
        Public Property MaxXMinYMaxZMaxW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _minimumPoint.Y, _maximumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _minimumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, maximum y, minimum z, and minimum w
        <XmlIgnore>
        Public Property MaxXMaxYMinZMinW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _maximumPoint.Y, _minimumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                ' X and Y write maximums, and Z and W write minimums.
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, maximum y, minimum z, and maximum w
        <XmlIgnore>
        Public Property MaxXMaxYMinZMaxW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _maximumPoint.Y, _minimumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _minimumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, maximum y, maximum z, and minimum w
        <XmlIgnore>
        Public Property MaxXMaxYMaxZMinW As Vector4d
            Get
                Return New Vector4d(_maximumPoint.X, _maximumPoint.Y, _maximumPoint.Z, _minimumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Every axis except W writes its maximum here.
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _minimumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

        'Maximum x, maximum y, maximum z, and maximum w
        <XmlIgnore>
        Public Property MaxXMaxYMaxZMaxW As Vector4d
            Get
                ' Reads the same four bounds as MaximumPoint, built component by component.
                Return New Vector4d(_maximumPoint.X, _maximumPoint.Y, _maximumPoint.Z, _maximumPoint.W)
            End Get
            Set(value As Vector4d)
                ' Same stores as the MaximumPoint setter: each valid component replaces one
                ' maximum, and the flag is set.
                If IsValidCoordinate(value.X) Then
                    _maximumPoint.X = value.X
                End If
                If IsValidCoordinate(value.Y) Then
                    _maximumPoint.Y = value.Y
                End If
                If IsValidCoordinate(value.Z) Then
                    _maximumPoint.Z = value.Z
                End If
                If IsValidCoordinate(value.W) Then
                    _maximumPoint.W = value.W
                End If
                _notSaved = True
            End Set
        End Property

#End Region

#Region "INDIVIDUAL COORDINATE PROPERTIES"

        'Minimum x
        <XmlIgnore>
        Public Property MinX As Double
            Get
                ' Returns the raw field, so an empty X axis reads Double.MaxValue here.
                Return _minimumPoint.X
            End Get
            Set(value As Double)
                ' Unlike the corner setters, the single-bound setters leave _notSaved alone. An
                ' invalid value is dropped with no error, so MinX = Double.NaN leaves MinX
                ' unchanged.
                If IsValidCoordinate(value) Then
                    _minimumPoint.X = value
                End If
            End Set
        End Property

        'Maximum x
        <XmlIgnore>
        Public Property MaxX As Double
            Get
                ' Reads Double.MinValue while the X axis is empty.
                Return _maximumPoint.X
            End Get
            Set(value As Double)
                ' Not compared with MinX. MaxX may be set below it, and DeltaX then turns
                ' negative.
                If IsValidCoordinate(value) Then
                    _maximumPoint.X = value
                End If
            End Set
        End Property

        'Minimum y
        <XmlIgnore>
        Public Property MinY As Double
            Get
                Return _minimumPoint.Y
            End Get
            Set(value As Double)
                If IsValidCoordinate(value) Then
                    _minimumPoint.Y = value
                End If
            End Set
        End Property

        'Maximum y
        <XmlIgnore>
        Public Property MaxY As Double
            Get
                Return _maximumPoint.Y
            End Get
            Set(value As Double)
                If IsValidCoordinate(value) Then
                    ' The same validity rule as the other single-bound setters. Values outside
                    ' ±1.7014117E+38 are silently ignored.
                    _maximumPoint.Y = value
                End If
            End Set
        End Property

        'Minimum z
        <XmlIgnore>
        Public Property MinZ As Double
            Get
                Return _minimumPoint.Z
            End Get
            Set(value As Double)
                If IsValidCoordinate(value) Then
                    _minimumPoint.Z = value
                End If
            End Set
        End Property

        'Maximum z
        <XmlIgnore>
        Public Property MaxZ As Double
            Get
                Return _maximumPoint.Z
            End Get
            Set(value As Double)
                If IsValidCoordinate(value) Then
                    _maximumPoint.Z = value
                End If
            End Set
        End Property

        'Minimum w
        <XmlIgnore>
        Public Property MinW As Double
            Get
                Return _minimumPoint.W
            End Get
            Set(value As Double)
                If IsValidCoordinate(value) Then
                    _minimumPoint.W = value
                End If
            End Set
        End Property

        'Maximum w
        <XmlIgnore>
        Public Property MaxW As Double
            Get
                ' Reads Double.MinValue while the W axis is empty.
                Return _maximumPoint.W
            End Get
            Set(value As Double)
                If IsValidCoordinate(value) Then
                    _maximumPoint.W = value
                End If
            End Set
        End Property

#End Region

#Region "DERIVED PROPERTIES"

        'Midpoint X coordinate (MinX+MaxX)/2
        <XmlIgnore>
        Public ReadOnly Property MidpointX As Double
            Get
                ' This is finite for any pair of valid bounds, because each lies within half the
                ' Double range. Example: bounds 2 and 6 give 4.
                Return (_minimumPoint.X + _maximumPoint.X) / 2.0F
            End Get
        End Property

        'Midpoint Y coordinate (MinY+MaxY)/2
        <XmlIgnore>
        Public ReadOnly Property MidpointY As Double
            Get
                ' Same sum-and-halve rule as MidpointX. On an empty axis, Double.MaxValue +
                ' Double.MinValue is exactly 0, so the midpoint reads 0 and does not overflow.
                Return (_minimumPoint.Y + _maximumPoint.Y) / 2.0F
            End Get
        End Property

        'Midpoint Z coordinate (MinZ+MaxZ)/2
        <XmlIgnore>
        Public ReadOnly Property MidpointZ As Double
            Get
                Return (_minimumPoint.Z + _maximumPoint.Z) / 2.0F
            End Get
        End Property

        'Midpoint W coordinate (MinW+MaxW)/2
        <XmlIgnore>
        Public ReadOnly Property MidpointW As Double
            Get
                Return (_minimumPoint.W + _maximumPoint.W) / 2.0F
            End Get
        End Property

        'Midpoint vector (MidpointX, MidpointY, MidpointZ, MidpointW)
        <XmlIgnore>
        Public ReadOnly Property Midpoint As Vector4d
            Get
                ' Built from the four midpoint properties, so an empty axis contributes 0 to the
                ' vector.
                Return New Vector4d(MidpointX, MidpointY, MidpointZ, MidpointW)
            End Get
        End Property

#End Region

#Region "FUNCTIONS"

        'Clone a bounding box object
        Public Function Clone() As Object Implements ICloneable.Clone
            ' The copy constructor does the work. The clone gets its corner values through
            ' MemberCopy and starts with _notSaved True.
            Clone = New BoundingBox4d(Me)
        End Function

        'Generate Float array data in { minX, maxX, minY, maxY, minZ, maxZ, minW, maxW }
        Public Function Values() As Double()
            ' The order matches the array constructor, so New BoundingBox4d(bb.Values()) rebuilds
            ' the box. Sentinels of an empty axis are rejected there, which leaves the same
            ' sentinels in place.
            Return New Double() {_minimumPoint.X, _maximumPoint.X, _minimumPoint.Y, _maximumPoint.Y, _minimumPoint.Z, _maximumPoint.Z, _minimumPoint.W, _maximumPoint.W}
        End Function

        'Translations
        Public Sub IncreaseBy(v As Vector4d)
            ' Both corners shift by the same vector, so the size of the box is unchanged. These
            ' translations write the corner points directly and skip IsValidCoordinate. The + and
            ' - operators instead rebuild the box through the validating constructor.
            _minimumPoint.IncreaseBy(v)
            _maximumPoint.IncreaseBy(v)
        End Sub
        Public Sub IncreaseBy(x As Double, y As Double, z As Double, w As Double)
            ' Component form of the translation above. The four amounts go to both corners.
            _minimumPoint.IncreaseBy(x, y, z, w)
            _maximumPoint.IncreaseBy(x, y, z, w)
        End Sub
        Public Sub DecreaseBy(v As Vector4d)
            ' Both corners go through Vector4d's own DecreaseBy with the same vector, so they stay
            ' the same distance apart.
            _minimumPoint.DecreaseBy(v)
            _maximumPoint.DecreaseBy(v)
        End Sub
        Public Sub DecreaseBy(x As Double, y As Double, z As Double, w As Double)
            ' Component form of DecreaseBy. As with IncreaseBy, no bound is validated here.
            _minimumPoint.DecreaseBy(x, y, z, w)
            _maximumPoint.DecreaseBy(x, y, z, w)
        End Sub

#Region "OVERLOADED OPERATORS"

        Public Shared Operator +(bb As BoundingBox4d, r As Vector4d) As BoundingBox4d
            ' The eight shifted bounds pass through the validating constructor. A bound pushed
            ' beyond ±1.7014117E+38 is dropped, and that end becomes empty. An empty axis stays
            ' empty, because its sentinel plus a shift is still out of range. Example: X 0..10
            ' plus r.X 5 gives X 5..15.
            Return New BoundingBox4d(bb.MinX + r.X, bb.MaxX + r.X, bb.MinY + r.Y, bb.MaxY + r.Y, bb.MinZ + r.Z, bb.MaxZ + r.Z, bb.MinW + r.W, bb.MaxW + r.W)
        End Operator

        Public Shared Operator -(bb As BoundingBox4d, r As Vector4d) As BoundingBox4d
            ' Works like +, with each component subtracted. X 0..10 minus r.X 5 gives X -5..5. The
            ' original box is not modified.
            Return New BoundingBox4d(bb.MinX - r.X, bb.MaxX - r.X, bb.MinY - r.Y, bb.MaxY - r.Y, bb.MinZ - r.Z, bb.MaxZ - r.Z, bb.MinW - r.W, bb.MaxW - r.W)
        End Operator

        Public Shared Operator =(bb1 As BoundingBox4d, bb2 As BoundingBox4d) As Boolean
            ' Exact comparison of all eight bounds with no tolerance; EquivalentTo gives a rounded
            ' comparison. A Nothing operand throws when its bounds are read, so bb = Nothing
            ' cannot be used as a null test.
            Return bb1.MinX = bb2.MinX AndAlso bb1.MaxX = bb2.MaxX AndAlso
                   bb1.MinY = bb2.MinY AndAlso bb1.MaxY = bb2.MaxY AndAlso
                   bb1.MinZ = bb2.MinZ AndAlso bb1.MaxZ = bb2.MaxZ AndAlso
                   bb1.MinW = bb2.MinW AndAlso bb1.MaxW = bb2.MaxW
        End Operator

        Public Shared Operator <>(bb1 As BoundingBox4d, bb2 As BoundingBox4d) As Boolean
            ' Defined as the negation of =, with the same exact comparison and the same behaviour
            ' on Nothing.
            Return Not (bb1 = bb2)
        End Operator

#End Region

#Region "MEMBER TESTS"

        'Test whether two boxes are equivalent
        Public Function EquivalentTo(bb As BoundingBox4d, decimalPlaces As Integer) As Boolean
            ' Each of the eight bound pairs goes to General.EquivalentTo with the same
            ' decimalPlaces, and the first pair that fails ends the test. bb must not be Nothing.
            Return General.EquivalentTo(_minimumPoint.X, bb._minimumPoint.X, decimalPlaces) AndAlso
                   General.EquivalentTo(_maximumPoint.X, bb._maximumPoint.X, decimalPlaces) AndAlso
                   General.EquivalentTo(_minimumPoint.Y, bb._minimumPoint.Y, decimalPlaces) AndAlso
                   General.EquivalentTo(_maximumPoint.Y, bb._maximumPoint.Y, decimalPlaces) AndAlso
                   General.EquivalentTo(_minimumPoint.Z, bb._minimumPoint.Z, decimalPlaces) AndAlso
                   General.EquivalentTo(_maximumPoint.Z, bb._maximumPoint.Z, decimalPlaces) AndAlso
                   General.EquivalentTo(_minimumPoint.W, bb._minimumPoint.W, decimalPlaces) AndAlso
                   General.EquivalentTo(_maximumPoint.W, bb._maximumPoint.W, decimalPlaces)
        End Function

        'Reset member data (defined to make it easier to make algorithms transparent to bounding box, point, or whatever)
        Public Sub Reset()
            ' Double.MinValue equals -Double.MaxValue, so this restores exactly the state of a
            ' newly constructed box. The unsaved flag is not changed.
            _minimumPoint.X = Double.MaxValue
            ' After this, IsPointInBox is False for every point, and the next Combine sets both
            ' ends of each axis it touches.
            _maximumPoint.X = -Double.MaxValue
            _minimumPoint.Y = Double.MaxValue
            _maximumPoint.Y = -Double.MaxValue
            _minimumPoint.Z = Double.MaxValue
            _maximumPoint.Z = -Double.MaxValue
            _minimumPoint.W = Double.MaxValue
            _maximumPoint.W = -Double.MaxValue
        End Sub

        'Combine this box with a point
        Public Sub Combine(x As Double, y As Double, z As Double, w As Double)

            ' There are two independent tests per axis. On an empty axis, the min sentinel is
            ' above any valid value and the max sentinel below it, so the first value sets both
            ' ends. Example: on an empty box, Combine(2, ...), then Combine(5, ...), then
            ' Combine(3, ...) gives X 2..5. An invalid x leaves X untouched, while the other axes
            ' still grow.
            If (IsValidCoordinate(x)) AndAlso _minimumPoint.X > x Then
                _minimumPoint.X = x
            End If
            If (IsValidCoordinate(x)) AndAlso _maximumPoint.X < x Then
                _maximumPoint.X = x
            End If

            If (IsValidCoordinate(y)) AndAlso _minimumPoint.Y > y Then
                _minimumPoint.Y = y
            End If
            If (IsValidCoordinate(y)) AndAlso _maximumPoint.Y < y Then
                _maximumPoint.Y = y
            End If

            If (IsValidCoordinate(z)) AndAlso _minimumPoint.Z > z Then
                _minimumPoint.Z = z
            End If
            If (IsValidCoordinate(z)) AndAlso _maximumPoint.Z < z Then
                _maximumPoint.Z = z
            End If

            If (IsValidCoordinate(w)) AndAlso _minimumPoint.W > w Then
                _minimumPoint.W = w
            End If
            If (IsValidCoordinate(w)) AndAlso _maximumPoint.W < w Then
                _maximumPoint.W = w
            End If

        End Sub
        Public Sub Combine(p As Vector4d)
            ' A Nothing point is skipped with no error.
            If p IsNot Nothing Then
                Combine(p.X, p.Y, p.Z, p.W)
            End If
        End Sub
        Public Sub Combine(c As IList(Of Vector4d))
            If (c IsNot Nothing) Then
                ' Nothing elements are skipped through Combine(p), and the points are taken in
                ' list order.
                For Each p As Vector4d In c
                    Combine(p)
                Next
            End If
        End Sub

        'Combine this box with a list of points for IDs i0 to i1
        Public Sub Combine(c As IList(Of Vector4d), i0 As Integer, i1 As Integer)
            If (c IsNot Nothing) Then
                For Each p As Vector4d In c
                    ' p.ID is read before any null check, so a Nothing element in c throws here,
                    ' unlike in Combine(c).
                    If (p.ID >= i0 AndAlso p.ID <= i1) Then
                        Combine(p)
                    End If
                Next
            End If
        End Sub

        'Combine this box with grid line lists
        Public Sub Combine(xGridLineList() As Double, yGridLineList() As Double, zGridLineList() As Double, wGridLineList() As Double)

            ' Only the first and last entries of the X, Y and Z lists are read, so those lists
            ' must be sorted ascending: {0, 3, 1} would give X 0..1 and miss 3. A Nothing or empty
            ' X array throws before any bound changes. A bad Y or Z array throws after the earlier
            ' axes have already been updated.
            If IsValidCoordinate(xGridLineList(0)) AndAlso _minimumPoint.X > xGridLineList(0) Then
                _minimumPoint.X = xGridLineList(0)
            End If
            If IsValidCoordinate(xGridLineList(xGridLineList.Length - 1)) AndAlso _maximumPoint.X < xGridLineList(xGridLineList.Length - 1) Then
                _maximumPoint.X = xGridLineList(xGridLineList.Length - 1)
            End If

            If IsValidCoordinate(yGridLineList(0)) AndAlso _minimumPoint.Y > yGridLineList(0) Then
                _minimumPoint.Y = yGridLineList(0)
            End If
            If IsValidCoordinate(yGridLineList(yGridLineList.Length - 1)) AndAlso _maximumPoint.Y < yGridLineList(yGridLineList.Length - 1) Then
                _maximumPoint.Y = yGridLineList(yGridLineList.Length - 1)
            End If

            If IsValidCoordinate(zGridLineList(0)) AndAlso _minimumPoint.Z > zGridLineList(0) Then
                _minimumPoint.Z = zGridLineList(0)
            End If
            If IsValidCoordinate(zGridLineList(zGridLineList.Length - 1)) AndAlso _maximumPoint.Z < zGridLineList(zGridLineList.Length - 1) Then
                _maximumPoint.Z = zGridLineList(zGridLineList.Length - 1)
            End If

            ' Unlike X, Y and Z, every W value is scanned, so the W list may be in any order. An
            ' empty W list leaves W as it was.
            For Each value As Double In wGridLineList
                If (IsValidCoordinate(value)) AndAlso _minimumPoint.W > value Then
                    _minimumPoint.W = value
                End If
                If (IsValidCoordinate(value)) AndAlso _maximumPoint.W < value Then
                    _maximumPoint.W = value
                End If
            Next

        End Sub

        'Combine this box with grid line lists
        Public Sub Combine(xGridLineList As List(Of Double), yGridLineList As List(Of Double), zGridLineList As List(Of Double), wGridLineList As List(Of Double))

            ' Same first-and-last rule as the array overload. An empty List throws
            ' ArgumentOutOfRangeException when element 0 is read.
            If IsValidCoordinate(xGridLineList(0)) AndAlso _minimumPoint.X > xGridLineList(0) Then
                _minimumPoint.X = xGridLineList(0)
            End If
            If IsValidCoordinate(xGridLineList(xGridLineList.Count - 1)) AndAlso _maximumPoint.X < xGridLineList(xGridLineList.Count - 1) Then
                _maximumPoint.X = xGridLineList(xGridLineList.Count - 1)
            End If

            If IsValidCoordinate(yGridLineList(0)) AndAlso _minimumPoint.Y > yGridLineList(0) Then
                _minimumPoint.Y = yGridLineList(0)
            End If
            If IsValidCoordinate(yGridLineList(yGridLineList.Count - 1)) AndAlso _maximumPoint.Y < yGridLineList(yGridLineList.Count - 1) Then
                _maximumPoint.Y = yGridLineList(yGridLineList.Count - 1)
            End If

            If IsValidCoordinate(zGridLineList(0)) AndAlso _minimumPoint.Z > zGridLineList(0) Then
                _minimumPoint.Z = zGridLineList(0)
            End If
            If IsValidCoordinate(zGridLineList(zGridLineList.Count - 1)) AndAlso _maximumPoint.Z < zGridLineList(zGridLineList.Count - 1) Then
                _maximumPoint.Z = zGridLineList(zGridLineList.Count - 1)
            End If

            ' Every W value is scanned, as in the array overload, so its order does not matter.
            For Each value As Double In wGridLineList
                If (IsValidCoordinate(value)) AndAlso _minimumPoint.W > value Then
                    _minimumPoint.W = value
                End If
                If (IsValidCoordinate(value)) AndAlso _maximumPoint.W < value Then
                    _maximumPoint.W = value
                End If
            Next

        End Sub

        'Combine this box with another box
        Public Sub Combine(bb As BoundingBox4d)
            ' Each bound of bb is validated before use, so the sentinels of an empty axis in bb
            ' are skipped. Combining with an empty box changes nothing, and combining an empty box
            ' with bb takes bb's valid bounds. bb must not be Nothing.
            If (IsValidCoordinate(bb._minimumPoint.X)) AndAlso _minimumPoint.X > bb._minimumPoint.X Then
                _minimumPoint.X = bb._minimumPoint.X
            End If
            If (IsValidCoordinate(bb._maximumPoint.X)) AndAlso _maximumPoint.X < bb._maximumPoint.X Then
                _maximumPoint.X = bb._maximumPoint.X
            End If
            If (IsValidCoordinate(bb._minimumPoint.Y)) AndAlso _minimumPoint.Y > bb._minimumPoint.Y Then
                _minimumPoint.Y = bb._minimumPoint.Y
            End If
            If (IsValidCoordinate(bb._maximumPoint.Y)) AndAlso _maximumPoint.Y < bb._maximumPoint.Y Then
                _maximumPoint.Y = bb._maximumPoint.Y
            End If
            If (IsValidCoordinate(bb._minimumPoint.Z)) AndAlso _minimumPoint.Z > bb._minimumPoint.Z Then
                _minimumPoint.Z = bb._minimumPoint.Z
            End If
            If (IsValidCoordinate(bb._maximumPoint.Z)) AndAlso _maximumPoint.Z < bb._maximumPoint.Z Then
                _maximumPoint.Z = bb._maximumPoint.Z
            End If
            If (IsValidCoordinate(bb._minimumPoint.W)) AndAlso _minimumPoint.W > bb._minimumPoint.W Then
                _minimumPoint.W = bb._minimumPoint.W
            End If
            If (IsValidCoordinate(bb._maximumPoint.W)) AndAlso _maximumPoint.W < bb._maximumPoint.W Then
                _maximumPoint.W = bb._maximumPoint.W
            End If
        End Sub

        'Make sure the dimensions are reasonable
        Public Sub EnsureMinimumSeparation()
            ' Each axis's min and max fields go to Miscellaneous.EnsureMinimumSeparation in turn:
            ' X, Y, Z, then W. The separation rule itself is in that helper.
            Miscellaneous.EnsureMinimumSeparation(_minimumPoint.X, _maximumPoint.X)
            Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Y, _maximumPoint.Y)
            Miscellaneous.EnsureMinimumSeparation(_minimumPoint.Z, _maximumPoint.Z)
            Miscellaneous.EnsureMinimumSeparation(_minimumPoint.W, _maximumPoint.W)
        End Sub

        'Test whether the box as a reasonable size (that a transformation existing
        'in dx, dy, dz, dw space will not cause problem in floating point space)
        Public Function IsReasonableSize() As Boolean

            ' Each axis adds log10 of its size when the size is above 10, and 1 otherwise. An
            ' empty axis, with its negative-infinite delta, adds 1. Example: deltas 1000, 100, 5
            ' and 5 give 3 + 2 + 1 + 1 = 7.
            Dim reasonable As Double = (
                        If(DeltaX > 10.0F, Math.Log10(DeltaX), 1.0#) +
                        If(DeltaY > 10.0F, Math.Log10(DeltaY), 1.0#) +
                        If(DeltaZ > 10.0F, Math.Log10(DeltaZ), 1.0#) +
                        If(DeltaW > 10.0F, Math.Log10(DeltaW), 1.0#))

            ' The sum must stay below 18. Four deltas of 1E+4 give 16 and pass. Four of 1E+5 give
            ' 20 and fail. One delta of 1E+15 with three small ones gives 15 + 3 = 18 and fails.
            Dim criteria As Double = 18.0#

            Return reasonable < criteria
        End Function

        'Test whether a point is within the bounding box
        Public Function IsPointInBox(x As Double, y As Double, z As Double, w As Double) As Boolean
            ' Bounds are inclusive: with X 0..10, x = 10 passes and 10.001 fails. A NaN or
            ' out-of-range coordinate fails. On an empty axis no value lies between
            ' Double.MaxValue and Double.MinValue, so an empty box holds no point.
            If (Not IsValidCoordinate(x)) OrElse (x < _minimumPoint.X) OrElse (x > _maximumPoint.X) Then
                Return False
            End If
            If (Not IsValidCoordinate(y)) OrElse (y < _minimumPoint.Y) OrElse (y > _maximumPoint.Y) Then
                Return False
            End If
            If (Not IsValidCoordinate(z)) OrElse (z < _minimumPoint.Z) OrElse (z > _maximumPoint.Z) Then
                Return False
            End If
            If (Not IsValidCoordinate(w)) OrElse (w < _minimumPoint.W) OrElse (w > _maximumPoint.W) Then
                Return False
            End If
            Return True
        End Function
        Public Function IsPointInBox(p As Vector4d) As Boolean
            ' p must not be Nothing. Its four components are tested as in the overload above.
            Return IsPointInBox(p.X, p.Y, p.Z, p.W)
        End Function

        'Test if this bounding box contains another
        Public Function ContainsBoundingBox(bb As BoundingBox4d) As Boolean
            ' Comparisons are inclusive, so a box contains itself. The other box's values are not
            ' validated. An empty box (minimum Double.MaxValue, maximum Double.MinValue) passes
            ' every test and so counts as contained in any box.
            Return ((bb.MinX >= _minimumPoint.X) AndAlso
                    (bb.MinY >= _minimumPoint.Y) AndAlso
                    (bb.MinZ >= _minimumPoint.Z) AndAlso
                    (bb.MinW >= _minimumPoint.W) AndAlso
                    (bb.MaxX <= _maximumPoint.X) AndAlso
                    (bb.MaxY <= _maximumPoint.Y) AndAlso
                    (bb.MaxZ <= _maximumPoint.Z) AndAlso
                    (bb.MaxW <= _maximumPoint.W))
        End Function

        'Test if this bounding box intersects with another
        Public Function IntersectsBoundingBox(bb As BoundingBox4d) As Boolean
            ' The comparisons are strict, so boxes that only touch, such as X 0..1 and X 1..2, do
            ' not intersect. An empty axis on either box makes the result False, because a
            ' Double.MaxValue minimum is never below the other maximum.
            Return ((_minimumPoint.X < bb._maximumPoint.X) AndAlso
                    (_maximumPoint.X > bb._minimumPoint.X) AndAlso
                    (_minimumPoint.Y < bb._maximumPoint.Y) AndAlso
                    (_maximumPoint.Y > bb._minimumPoint.Y) AndAlso
                    (_minimumPoint.Z < bb._maximumPoint.Z) AndAlso
                    (_maximumPoint.Z > bb._minimumPoint.Z) AndAlso
                    (_minimumPoint.W < bb._maximumPoint.W) AndAlso
                    (_maximumPoint.W > bb._minimumPoint.W))
        End Function

        'Expand the box by a relative amount
        Public Sub IncreaseByPercent(percent As Double)

            'We will make the modification by percent of the internal dimension
            'to have a consistent treatment in all directions
            Dim delX As Double = MaxX - MinX
            ' All four sizes are taken before any bound moves, so the max side also grows by a
            ' share of the original size. Example: X 0..10 with percent 10 gives X -1..11. A
            ' negative percent shrinks the box.
            Dim delY As Double = MaxY - MinY
            Dim delZ As Double = MaxZ - MinZ
            Dim delW As Double = MaxW - MinW

            ' The writes go through the validating setters. On an empty axis the size is negative
            ' infinity, so both results come out infinite (or NaN when percent is 0) and are
            ' dropped, and the axis stays empty.
            MinX = MinX - (delX * percent / 100.0F)
            MaxX = MaxX + (delX * percent / 100.0F)
            MinY = MinY - (delY * percent / 100.0F)
            MaxY = MaxY + (delY * percent / 100.0F)
            MinZ = MinZ - (delZ * percent / 100.0F)
            MaxZ = MaxZ + (delZ * percent / 100.0F)
            MinW = MinW - (delW * percent / 100.0F)
            MaxW = MaxW + (delW * percent / 100.0F)

        End Sub

        'Expand the box by an absolute amount
        Public Sub ExpandBy(x As Double, y As Double, z As Double, w As Double)
            ' Adds absolute margins on both sides: X 0..10 with x = 2 gives -2..12, and a negative
            ' x shrinks the axis. On an empty axis the sentinels stay out of range after the
            ' shift, so the setters reject them.
            MinX = MinX - x
            MaxX = MaxX + x
            MinY = MinY - y
            MaxY = MaxY + y
            MinZ = MinZ - z
            MaxZ = MaxZ + z
            MinW = MinW - w
            MaxW = MaxW + w
        End Sub

        'Expand box to include round number on all ordinates
        Public Sub ExpandToRoundNumber()
            ' Minimums round down and maximums round up, so the box can only grow. X 0.2..3.7
            ' becomes 0..4, and -1.5..-0.5 becomes -2..0. Each write passes through the validating
            ' setter.
            MinX = Math.Floor(MinX)
            MinY = Math.Floor(MinY)
            MinZ = Math.Floor(MinZ)
            MinW = Math.Floor(MinW)

            MaxX = Math.Ceiling(MaxX)
            MaxY = Math.Ceiling(MaxY)
            MaxZ = Math.Ceiling(MaxZ)
            MaxW = Math.Ceiling(MaxW)
        End Sub

        'Maintain coordinate within sensible value
        Private Function IsValidCoordinate(v As Double) As Boolean

            'Infinity
            If Double.IsInfinity(v) Then
                ' The range tests below would also catch infinities. This test rejects them first.
                Return False
            End If

            'Non-numeric
            If Double.IsNaN(v) Then
                ' NaN is false in every comparison, so the range tests below would let it through.
                ' This is the only test that rejects it.
                Return False
            End If

            'Outside half of the single range
            If v <= halfSingleMin Then
                ' A value equal to either limit is refused as well, because the tests use <= and
                ' >=.
                Return False
            End If
            If v >= halfSingleMax Then
                Return False
            End If

            Return True
        End Function

#End Region

#Region "IObject"

        Public Overridable Function NeedsSaving() As Boolean
            ' True if either corner point reports unsaved changes or the box's own flag is set. A
            ' new box starts with the flag True.
            If _minimumPoint.NeedsSaving() Then Return True
            If _maximumPoint.NeedsSaving() Then Return True
            Return _notSaved
        End Function
        Public Overridable Sub MarkAsSaved()
            ' Clears both corner points and the box's flag. NeedsSaving then stays False until a
            ' corner setter or a change to a corner point marks it again.
            _minimumPoint.MarkAsSaved()
            _maximumPoint.MarkAsSaved()
            _notSaved = False
        End Sub
        Public Overridable Sub MemberCopy(obj As Object)

            '*****************************************************************
            'Some objects have members with type Object
            'Hence, you must always ensure that you call member copy
            'with valid data
            '*****************************************************************

            If Not (Object.ReferenceEquals(Me, obj)) Then
                ' obj must be a BoundingBox4d; any other type makes CType throw
                ' InvalidCastException, and Nothing fails on the next line. Copying a box onto
                ' itself is skipped by the reference check above.
                Dim bb As BoundingBox4d = CType(obj, BoundingBox4d)
                ' Copies into the existing corner points through Vector4d.MemberCopy, so this box
                ' keeps its own corner instances. _notSaved is not changed by the copy.
                _minimumPoint.MemberCopy(bb._minimumPoint)
                _maximumPoint.MemberCopy(bb._maximumPoint)
            End If

        End Sub
        Public Sub Validate()
            ' Delegates to each corner point's Validate. The min and max bounds are not compared
            ' with each other here.
            _minimumPoint.Validate()
            _maximumPoint.Validate()
        End Sub

#End Region

#End Region

    End Class
End Namespace
