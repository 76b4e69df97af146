' Holds a plan position (X, Y) and one elevation per surface, indexed by surface ID, for a point
' that can also carry a region point ID. The elevation array is sized through NE, Elevations or E.
' Each resize through ReAllocateArrays refills the array with NaN, and SetElevations later reads
' NaN as "not yet computed" for mesh surfaces. SetElevations fills the entries from a collection
' of surfaces, using constants, grid interpolation or quadtree lookups. Setters raise an unsaved
' flag that NeedsSaving reports and MarkAsSaved clears.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels
Imports System.ComponentModel
Imports System.Collections.Generic

Namespace CalroTec.Geometry

#Region "Elevation definition"
''' <summary>
''' XmlSerializer writes the key, NE, X, Y, IsRegionPoint and RegionPointID as attributes and the
''' elevations through the Elevations string; ID and the E array are marked to be skipped.
''' </summary>
<Serializable(), XmlRoot("Elevation")>
Public Class Elevationd
    Implements ICloneable
    Implements AcceptsVisitors

    ' idsaving
    Private Const INVALID_KEY As Integer = -1
    ''' <summary>
    ''' Starts True, so a new object counts as unsaved; MemberCopy does not copy it, so every copy
    ''' starts unsaved too.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _id As Integer = 0
    ''' <summary>
    ''' -1 marks a key that was never assigned; IsKeyValid and XMLKey treat only this value as
    ''' missing.
    ''' </summary>
    Private _key As Integer = INVALID_KEY

    ' row-wise storage (to be compatible with standard matrix functions)
    Private _nE As Integer = 0
    Private _x As Double = 0.0R
    Private _y As Double = 0.0R
    ''' <summary>
    ''' One entry per surface, indexed by surface ID; Nothing whenever _nE is 0.
    ''' </summary>
    Private _e As Double() = Nothing

    ' is this point also a region point?
    Private _isRegionPoint As Boolean = False
    Private _regionPointID As Integer = -1

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Allocates nE elevations, each set to NaN; nE = 0 leaves the array Nothing.
    ''' </summary>
    Public Sub New(nE As Integer)
        MyBase.New()
        _nE = nE
        ReAllocateArrays()
    End Sub

    Public Sub New(key As Integer, nE As Integer)
        _key = key
        _nE = nE
        ReAllocateArrays()
    End Sub
    Public Sub New(p As Vector2d, nE As Integer)
        _x = p.X : _y = p.Y
        _nE = nE
        ReAllocateArrays()
    End Sub

    Public Sub New(key As Integer, p As Vector2d, nE As Integer)
        _key = key
        _x = p.X : _y = p.Y
        _nE = nE
        ReAllocateArrays()
    End Sub

    ''' <summary>
    ''' Copies every field except the unsaved flag and gives the new point its own elevation array.
    ''' </summary>
    Public Sub New(e As Elevationd)
        MemberCopy(e)
    End Sub

    Public Sub New(key As Integer, e As Elevationd)
        MemberCopy(e)
        _key = key
    End Sub

    Public Overrides Function ToString() As String
        Return ToString("F3")
    End Function

    ''' <summary>
    ''' Joins the elevations with ", " and appends the region ID when set: elevations 1.5 and 2 with
    ''' region ID 7 and format F3 give "1.500, 2.000 {RID: 7}". With no array the result is empty
    ''' apart from that suffix.
    ''' </summary>
    Public Overloads Function ToString(format As String) As String
        Dim rv As String = ""
        If _e IsNot Nothing Then
            For Each d In _e
                If Not String.IsNullOrEmpty(rv) Then rv = rv & ", "
                rv = rv & d.ToString(format)
            Next
        End If
        If _isRegionPoint Then rv = rv & " {RID: " & _regionPointID & "}"
        Return rv
    End Function

    <XmlIgnore()>
    Public Property ID() As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            ' Unlike the other setters, changing ID does not mark the point unsaved.
            If _id <> value Then
                _id = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' One-based index; if 0 or lower, it is not saved.
    ''' </summary>
    ''' <value>One-based Key</value>
    <XmlIgnore()>
    Public Property Key() As Integer
        Get
            Return _key
        End Get
        Set(value As Integer)
            If _key <> value Then
                _key = value
                _notSaved = True
            End If
        End Set

    End Property

    <XmlAttribute("Key")>
    Public Property XMLKey() As String
        Get
            ' Returning Nothing for the invalid key lets XmlSerializer leave the Key attribute
            ' out.
            If _key = INVALID_KEY Then
                Return Nothing
            Else
                Return _key.ToString
            End If
        End Get
        Set(value As String)
            Dim v As Integer = -1
            ' A value that does not parse as an integer, including a missing attribute, resets the
            ' key to -1.
            If Integer.TryParse(value, v) Then
                If _key <> v Then
                    _key = v
                    _notSaved = True
                End If
            Else
                If _key <> INVALID_KEY Then
                    _key = INVALID_KEY
                    _notSaved = True
                End If
            End If
        End Set
    End Property
    <XmlAttribute()>
    Public Property NE() As Integer
        Get
            Return _nE
        End Get
        Set(value As Integer)
            ' Resizing sets all elevations to NaN, old ones included; assigning the current count
            ' keeps the data.
            If _nE <> value Then
                _nE = value
                ReAllocateArrays()
                _notSaved = True
            End If
        End Set
    End Property
    <XmlAttribute()>
    Public Property X() As Double
        Get
            Return _x
        End Get
        Set(value As Double)
            If _x <> value Then
                _x = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlAttribute()>
    Public Property Y() As Double
        Get
            Return _y
        End Get
        Set(value As Double)
            If _y <> value Then
                _y = value
                _notSaved = True
            End If
        End Set
    End Property

    Public Property Elevations() As String
        Get
            Return Utilities.Conversion.Array1DToString(_e, -1)
        End Get
        Set(value As String)
            ' Parses the string, sets the count to its length and then adopts the parsed array
            ' itself in place of the NaN-filled one; a parse result of Nothing leaves count 0 and
            ' no array.
            Dim tmp = Utilities.Conversion.StringToArray1D_Double(value)
            If tmp Is Nothing Then
                _nE = 0
            Else
                _nE = tmp.Length
            End If

            ReAllocateArrays()

            ' Without the comparison, I don't know if there is a performance/memory penalty
            '   _e = tmp (when both are nothing?)
            _e = tmp
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()>
    Public Property E(item As Integer) As Double
        Get
            ' Throws when there are no elevations; an item outside 0 to NE-1 throws from the array
            ' access itself.
            If _e Is Nothing Then
                Throw New IndexOutOfRangeException("No elevation data to read!")
            End If

            Return _e(item)
        End Get
        Set(value As Double)
            If _e Is Nothing Then
                Throw New IndexOutOfRangeException("No elevation array to write to!")
            End If
            If _e(item) <> value Then
                _e(item) = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore()>
    Public Property E() As Double()
        Get
            If _e Is Nothing Then
                Throw New IndexOutOfRangeException("No elevation data to read!")
            End If

            ' Returns the stored array itself, so writes through it change this point without
            ' setting the unsaved flag.
            Return _e

        End Get
        Set(value() As Double)
            ' Copies the values into a freshly allocated array, so later changes to the caller's
            ' array do not reach this point; Nothing clears the elevations.
            If value Is Nothing Then
                _nE = 0
            Else
                _nE = value.Length
            End If
            ReAllocateArrays()
            If value IsNot Nothing Then
                For idx As Integer = 0 To value.Length - 1
                    _e(idx) = value(idx)
                Next
            End If
            _notSaved = True
        End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Point() As Vector2d
        Get
            Return New Vector2d(_x, _y)
        End Get
    End Property

    ' Usage myPoint = point(4)
    Public ReadOnly Property Point(item As Integer) As Vector3d
        Get
            If _e Is Nothing Then
                Throw New IndexOutOfRangeException("No elevation data to read!")
            End If

            ' Combines the plan position with the elevation of surface item: X=2, Y=3 and E(1)=5
            ' give (2, 3, 5) for item 1.
            Return New Vector3d(_x, _y, _e(item))
        End Get
    End Property

    <XmlAttribute()>
    Public Property IsRegionPoint() As Boolean
        Get
            Return _isRegionPoint
        End Get
        Set(value As Boolean)
            If _isRegionPoint <> value Then
                _isRegionPoint = value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlAttribute()>
    Public Property RegionPointID() As Integer
        Get
            Return _regionPointID
        End Get
        Set(value As Integer)
            If _regionPointID <> value Then
                _regionPointID = value
                _notSaved = True
            End If
        End Set
    End Property

    ' implements the interface methods:
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return New Elevationd(Me)
    End Function

    Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub

    ''' <summary>
    ''' Makes the array length equal _nE, then the loop sets every entry to NaN, not only new ones.
    ''' NaN is the unset marker that SetElevations checks before a mesh lookup.
    ''' </summary>
    Private Sub ReAllocateArrays()
        If _nE = 0 Then
            _e = Nothing
            Return
        End If

        ReDim Preserve _e(_nE - 1)
        ' nan all of them (new ones)
        For idx As Integer = 0 To _nE - 1
            _e(idx) = Double.NaN
        Next
    End Sub

    ''' <summary>
    ''' Math.Round with a decimal count rounds halves to even, so with 0 places 0.5 becomes 0 and
    ''' 1.5 becomes 2; NaN stays NaN.
    ''' </summary>
    Public Sub Round(ByVal decimalPlaces As Integer)
        If _e IsNot Nothing Then
            For idx As Integer = 0 To _e.Length - 1
                _e(idx) = Math.Round(_e(idx), decimalPlaces)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Clamps each elevation into [minimum, maximum]: with 0 and 10, -3 becomes 0 and 12 becomes
    ''' 10. NaN stays NaN because Math.Min and Math.Max return NaN for it.
    ''' </summary>
    Public Sub Range(ByVal minimum As Double, ByVal maximum As Double)
        If _e IsNot Nothing Then
            For idx As Integer = 0 To _e.Length - 1
                _e(idx) = Math.Max(minimum, Math.Min(_e(idx), maximum))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes _e(s.ID) for each surface in collection order, so _e must already be longer than the
    ''' largest surface ID. Constant surfaces take their constant, and unknown options get 0. Data
    ''' surfaces interpolate from the grid cell holding the point. Mesh surfaces are looked up in
    ''' qts(m.ID), but only while their entry is still NaN.
    ''' </summary>
    Public Sub SetElevations(ByVal surfaces As GriddCollection, ByVal qts As List(Of Algorithms.LooseQuadtree(Of Polygon3d)))
        For Each s In surfaces
            Dim m As Gridd = Nothing
            ' offset stays 0 throughout this method, so adding it leaves the values unchanged.
            Dim offset As Double = 0.0

            Select Case s.SurfaceOption
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                    m = s
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                    _e(s.ID) = s.SurfaceConstant
                    Continue For
                Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                    m = s
                Case Else
                    _e(s.ID) = 0
                    Continue For
            End Select
            ' you need to get an sfc object that will not be affected by the user viewing onlytopsurface
            If m IsNot Nothing AndAlso m.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then
                Dim f As Boolean = False
                Dim ix As Integer
                Dim iy As Integer
                ' Takes the first grid interval whose bounds include _x: with X = {0, 10, 20}, x =
                ' 15 gives ix = 1, and x = 10 gives ix = 0 because the first match wins. A point
                ' outside the grid in X or Y leaves f False.
                For i As Integer = 0 To m.NX - 2
                    If _x >= m.X(i) AndAlso _x <= m.X(i + 1) Then
                        f = True
                        ix = i
                        Exit For
                    End If
                Next
                If f Then
                    f = False
                    For i As Integer = 0 To m.NY - 2
                        If _y >= m.Y(i) AndAlso _y <= m.Y(i + 1) Then
                            f = True
                            iy = i
                            Exit For
                        End If
                    Next
                End If
                If f Then
                    ' Hands the point and the other three cell corners to the corner at (ix, iy)
                    ' to get the Z value inside that cell.
                    _e(s.ID) = m.Point(ix, iy).GetZValueFromRectangle(New Vector2d(_x, _y), m.Point(ix + 1, iy), m.Point(ix + 1, iy + 1), m.Point(ix, iy + 1))
                    _e(s.ID) += offset
                Else
                    ' Outside the grid, the value of surface s.ID - 1 is copied as it stands now.
                    ' It is a fresh value only if that surface came earlier in the collection;
                    ' surface 0 keeps whatever it held.
                    If s.ID > 0 Then
                        ' If we searched for current elevation and did not find any,
                        ' just copy the one before
                        _e(s.ID) = _e(s.ID - 1)
                    End If
                End If
            ElseIf m IsNot Nothing AndAlso m.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH AndAlso
                Double.IsNaN(_e(s.ID)) Then    ' For mesh surface, if current elevation has not be defined, get the elevation from attached mesh surface
                Dim dst As Double
                ' The lookup fills dst; its result is kept only when dst is below
                ' General.POW10M(6) and the value is not NaN.
                _e(s.ID) = Algorithms.Miscellaneous.GetTheElevationFromQuadTree(qts(m.ID), Point.X, Point.Y, dst)
                If dst < General.POW10M(6) AndAlso Not Double.IsNaN(_e(s.ID)) Then   'only accept the either 0 or nan when no mesh  is found
                    ' We apply any offset "if needed" here
                    _e(s.ID) += offset
                Else
                    ' A miss falls back to the previous surface's current value, or to 0 for
                    ' surface 0, so the entry is not left NaN.
                    If s.ID > 0 Then
                        ' If we searched for current elevation and did not find any,
                        ' just copy the one before
                        _e(s.ID) = _e(s.ID - 1)
                    Else
                        _e(s.ID) = 0
                    End If
                End If
            Else
                ' Mesh surfaces whose entry is already set keep it unchanged.
                _e(s.ID) = _e(s.ID)
            End If
        Next

    End Sub

    ' idsaving
    Public Function IsKeyValid() As Boolean
        ' Only -1 counts as invalid here, so a key of 0 passes.
        Return _key <> INVALID_KEY
    End Function
    Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    ' MemberCopy copies all members from obj to this,
    Overridable Sub MemberCopy(obj As Object)
        ' DirectCast throws InvalidCastException when obj is not an Elevationd. The self-check
        ' matters because _e is cleared before copying, which would otherwise lose the data when
        ' copying onto itself.
        If Not ReferenceEquals(Me, obj) Then
            With DirectCast(obj, Elevationd)
                _id = ._id
                _key = ._key
                _nE = ._nE
                _x = ._x
                _y = ._y
                _e = Nothing
                If ._e IsNot Nothing Then
                    ReDim _e(._e.Length - 1)
                    For idx As Integer = 0 To ._e.Length - 1
                        _e(idx) = ._e(idx)
                    Next
                End If

                _isRegionPoint = ._isRegionPoint
                _regionPointID = ._regionPointID
            End With
        End If
    End Sub

    Public Sub Validate()

    End Sub

End Class
#End Region
End Namespace
