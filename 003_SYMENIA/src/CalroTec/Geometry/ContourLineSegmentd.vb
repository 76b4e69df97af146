' Holds one contour segment as a flat array of fifteen doubles, together with a length and a
' source identifier. The array holds the raw start and end coordinates, a transformed copy of
' them, and three normal components. The public coordinate getters read only the transformed copy,
' and the constructors start it equal to the raw values. RescaleNormal rebuilds that copy from the
' raw values, JoinedTo compares transformed endpoints within a fixed tolerance, and Swap reverses
' the segment's direction. Changing setters and the Data string flag the instance as needing
' saving until MarkAsSaved clears the flag.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Utilities.Math

Namespace CalroTec.Geometry

    <Serializable(), XmlRoot("ContourLineSegment")> Public Class ContourLineSegmentd

        ''' <summary>
        ''' In each joined name, the first word is this segment's endpoint and the second is the
        ''' matching endpoint of the segment passed to JoinedTo.
        ''' </summary>
        Public Enum JOIN_RESULT
            NOT_JOINED
            DUPLICATE
            START_JOINED_TO_START
            START_JOINED_TO_END
            END_JOINED_TO_START
            END_JOINED_TO_END
        End Enum

        ''' <summary>
        ''' Applied to each axis separately, so it is a box test rather than a true distance: points
        ''' 0.0004 apart on each of X, Y and Z still match, although they are about 0.00069 apart.
        ''' </summary>
        Private TOLERANCE As Double = 0.0005

        ''' <summary>
        ''' Starts True, so a new instance reports that it needs saving. MemberCopy leaves this flag
        ''' untouched.
        ''' </summary>
        Private _notSaved As Boolean = True

        Private _length As Double = 0
        Private _sourceID As Integer = -1

        ''' <summary>
        ''' The upper bound I_ZN (14) gives fifteen slots, laid out by the index constants below.
        ''' </summary>
        Private _data(I_ZN) As Double

        Private Const I_XS As Integer = 0
        Private Const I_YS As Integer = 1
        Private Const I_ZS As Integer = 2
        Private Const I_XE As Integer = 3
        Private Const I_YE As Integer = 4
        Private Const I_ZE As Integer = 5
        ''' <summary>
        ''' Slots 6 to 11 are the transformed coordinates that XS through ZE return and that
        ''' JoinedTo compares.
        ''' </summary>
        Private Const I_XSSCALED As Integer = 6
        Private Const I_YSSCALED As Integer = 7
        Private Const I_ZSSCALED As Integer = 8
        Private Const I_XESCALED As Integer = 9
        Private Const I_YESCALED As Integer = 10
        Private Const I_ZESCALED As Integer = 11
        ''' <summary>
        ''' Normal slots. Only the eight-argument constructor writes them, assigning Nothing, which
        ''' is 0.0 for a Double; the other constructors leave them at their default of 0.
        ''' </summary>
        Private Const I_XN As Integer = 12
        Private Const I_YN As Integer = 13
        Private Const I_ZN As Integer = 14

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Two-dimensional form: both Z values are 0, and the transformed copy starts identical to
        ''' the raw points.
        ''' </summary>
        Public Sub New(length As Double, sourceID As Integer, xs As Double, ys As Double, xe As Double, ye As Double)
            _length = length
            _sourceID = sourceID
            _data(I_XS) = xs
            _data(I_YS) = ys
            _data(I_ZS) = 0.0
            _data(I_XE) = xe
            _data(I_YE) = ye
            _data(I_ZE) = 0.0
            _data(I_XSSCALED) = xs
            _data(I_YSSCALED) = ys
            _data(I_ZSSCALED) = 0.0
            _data(I_XESCALED) = xe
            _data(I_YESCALED) = ye
            _data(I_ZESCALED) = 0.0
        End Sub

        Public Sub New(length As Double, sourceID As Integer, xs As Double, ys As Double, zs As Double, xe As Double, ye As Double, ze As Double)
            _length = length
            _sourceID = sourceID
            _data(I_XS) = xs
            _data(I_YS) = ys
            _data(I_ZS) = zs
            _data(I_XE) = xe
            _data(I_YE) = ye
            _data(I_ZE) = ze
            _data(I_XSSCALED) = xs
            _data(I_YSSCALED) = ys
            _data(I_ZSSCALED) = zs
            _data(I_XESCALED) = xe
            _data(I_YESCALED) = ye
            _data(I_ZESCALED) = ze
            _data(I_XN) = Nothing
            _data(I_YN) = Nothing
            _data(I_ZN) = Nothing
        End Sub

        Public Sub New(s As ContourLineSegmentd)
            MemberCopy(s)
        End Sub

        Public Property Length() As Double
            Get
                Return _length
            End Get
            Set(value As Double)
                If _length <> value Then
                    _length = value
                    _notSaved = True
                End If
            End Set
        End Property

        Public Property SourceID() As Integer
            Get
                Return _sourceID
            End Get
            Set(value As Integer)
                If _sourceID <> value Then
                    _sourceID = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Serialised form of all fifteen slots. The setter copies as many values as both arrays
        ''' hold, zero-fills the rest, and drops any extras. If conversion yields Nothing, every
        ''' slot becomes zero. For example, a string of six values fills the raw endpoints but
        ''' zeroes the transformed slots, so XS through ZE read 0 until RescaleNormal runs.
        ''' </summary>
        Public Property Data() As String
            Get
                Return Utilities.Conversion.Array1DToString(_data, -1)
            End Get
            Set(value As String)
                Dim d As Double() = Utilities.Conversion.StringToArray1D_Double(value)

                Dim dlen As Integer = 0
                If d IsNot Nothing Then
                    dlen = System.Math.Min(_data.Length, d.Length)
                End If

                For i As Integer = 0 To dlen - 1
                    _data(i) = d(i)
                Next

                For i As Integer = dlen To _data.Length - 1
                    _data(i) = 0.0
                Next

                ' Set unconditionally, even when the parsed values equal the current ones.
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Returns the transformed start X, not the raw value passed to the constructor.
        ''' </summary>
        Public ReadOnly Property XS() As Double
            Get
                Return _data(I_XSSCALED)
            End Get
        End Property

        Public ReadOnly Property YS() As Double
            Get
                Return _data(I_YSSCALED)
            End Get
        End Property

        Public ReadOnly Property ZS() As Double
            Get
                Return _data(I_ZSSCALED)
            End Get
        End Property

        Public ReadOnly Property XE() As Double
            Get
                Return _data(I_XESCALED)
            End Get
        End Property

        Public ReadOnly Property YE() As Double
            Get
                Return _data(I_YESCALED)
            End Get
        End Property

        Public ReadOnly Property ZE() As Double
            Get
                Return _data(I_ZESCALED)
            End Get
        End Property

        Public ReadOnly Property XN() As Double
            Get
                Return _data(I_XN)
            End Get
        End Property

        Public ReadOnly Property YN() As Double
            Get
                Return _data(I_YN)
            End Get
        End Property

        Public ReadOnly Property ZN() As Double
            Get
                Return _data(I_ZN)
            End Get
        End Property

        ''' <summary>
        ''' Exchanges start and end in both the raw and the transformed slots, so a later
        ''' RescaleNormal keeps the new direction. Normals, length and the save flag are unchanged.
        ''' </summary>
        Public Sub Swap()
            Dim t As Double = Nothing
            t = _data(I_XS)
            _data(I_XS) = _data(I_XE)
            _data(I_XE) = t
            t = _data(I_YS)
            _data(I_YS) = _data(I_YE)
            _data(I_YE) = t
            t = _data(I_ZS)
            _data(I_ZS) = _data(I_ZE)
            _data(I_ZE) = t
            t = _data(I_XSSCALED)
            _data(I_XSSCALED) = _data(I_XESCALED)
            _data(I_XESCALED) = t
            t = _data(I_YSSCALED)
            _data(I_YSSCALED) = _data(I_YESCALED)
            _data(I_YESCALED) = t
            t = _data(I_ZSSCALED)
            _data(I_ZSSCALED) = _data(I_ZESCALED)
            _data(I_ZESCALED) = t
        End Sub

        ''' <summary>
        ''' The start-to-start and end-to-end tests run before the crossed tests. A segment equal to
        ''' s becomes DUPLICATE. A reversed copy (this start on s end, this end on s start) returns
        ''' START_JOINED_TO_END, because that branch is checked before END_JOINED_TO_START.
        ''' </summary>
        Public Function JoinedTo(s As ContourLineSegmentd) As JOIN_RESULT
            Dim startSeg As Boolean = ((System.Math.Abs(XS - s.XS) < TOLERANCE) AndAlso (System.Math.Abs(YS - s.YS) < TOLERANCE) AndAlso (System.Math.Abs(ZS - s.ZS) < TOLERANCE))
            Dim endSeg As Boolean = ((System.Math.Abs(XE - s.XE) < TOLERANCE) AndAlso (System.Math.Abs(YE - s.YE) < TOLERANCE) AndAlso (System.Math.Abs(ZE - s.ZE) < TOLERANCE))
            If startSeg AndAlso endSeg Then
                Return JOIN_RESULT.DUPLICATE
            ElseIf startSeg Then
                Return JOIN_RESULT.START_JOINED_TO_START
            ElseIf endSeg Then
                Return JOIN_RESULT.END_JOINED_TO_END
            ElseIf (System.Math.Abs(XS - s.XE) < TOLERANCE) AndAlso (System.Math.Abs(YS - s.YE) < TOLERANCE) AndAlso (System.Math.Abs(ZS - s.ZE) < TOLERANCE) Then
                Return JOIN_RESULT.START_JOINED_TO_END
            ElseIf (System.Math.Abs(XE - s.XS) < TOLERANCE) AndAlso (System.Math.Abs(YE - s.YS) < TOLERANCE) AndAlso (System.Math.Abs(ZE - s.ZS) < TOLERANCE) Then
                Return JOIN_RESULT.END_JOINED_TO_START
            Else
                Return JOIN_RESULT.NOT_JOINED
            End If
        End Function

        Public Sub RescaleNormal(scaleX As Double, scaleY As Double, scaleZ As Double, scaleOrigin As Vector3d)
            RescaleNormal(scaleX, scaleY, scaleZ, scaleOrigin, 0, 0, 0)
        End Sub

        ''' <summary>
        ''' Each axis is rebuilt from the raw values as origin + (raw − origin) × scale − offset.
        ''' Repeated calls therefore do not compound. Example: origin X 10, raw X 14, scale 2,
        ''' offset 1 gives 10 + 4 × 2 − 1 = 17. A scale of exactly 1 skips the origin for that axis,
        ''' so that component of scaleOrigin is never read.
        ''' </summary>
        Public Sub RescaleNormal(scaleX As Double, scaleY As Double, scaleZ As Double, scaleOrigin As Vector3d, offsetX As Double, offsetY As Double, offsetZ As Double)
            If scaleX = 1.0 Then
                _data(I_XSSCALED) = _data(I_XS) - offsetX
                _data(I_XESCALED) = _data(I_XE) - offsetX
            Else
                _data(I_XSSCALED) = scaleOrigin.X + (_data(I_XS) - scaleOrigin.X) * scaleX - offsetX
                _data(I_XESCALED) = scaleOrigin.X + (_data(I_XE) - scaleOrigin.X) * scaleX - offsetX
            End If

            If scaleY = 1.0 Then
                _data(I_YSSCALED) = _data(I_YS) - offsetY
                _data(I_YESCALED) = _data(I_YE) - offsetY
            Else
                _data(I_YSSCALED) = scaleOrigin.Y + (_data(I_YS) - scaleOrigin.Y) * scaleY - offsetY
                _data(I_YESCALED) = scaleOrigin.Y + (_data(I_YE) - scaleOrigin.Y) * scaleY - offsetY
            End If

            If scaleZ = 1.0 Then
                _data(I_ZSSCALED) = _data(I_ZS) - offsetZ
                _data(I_ZESCALED) = _data(I_ZE) - offsetZ
            Else
                _data(I_ZSSCALED) = scaleOrigin.Z + (_data(I_ZS) - scaleOrigin.Z) * scaleZ - offsetZ
                _data(I_ZESCALED) = scaleOrigin.Z + (_data(I_ZE) - scaleOrigin.Z) * scaleZ - offsetZ
            End If
        End Sub

        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies length, source ID and all fifteen slots, including transformed values and
        ''' normals. obj must be a ContourLineSegmentd for the conversion to succeed. Copying onto
        ''' itself is skipped.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim lso As ContourLineSegmentd = obj
                _length = lso._length
                _sourceID = lso._sourceID
                For i As Integer = 0 To _data.Length - 1
                    _data(i) = lso._data(i)
                Next
            End If
        End Sub

        Public Sub Validate()
        End Sub

    End Class

End Namespace
