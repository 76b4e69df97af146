' Holds polygons as lists of 3D points with line and circle style keys, plus a list type that
' keeps them ordered by key. CADArtPolygon follows the line class: setters raise an unsaved flag,
' XMLKey carries the key in XML, and MemberCopy copies each point. CADArtPolygonList hides the
' List members that alter contents so each also raises the list's own flag, and its key lookups
' binary-search with CADArtPolygonByKeyComparer, which only works while the list is sorted by key.
' Validate restores that order and drops duplicate keys.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAArtWork
<Serializable()>
Public Class CADArtPolygon
#Region "Private Members"
  Private Const INVALID_KEY As Integer = -1
        Private _notSaved As Boolean = True

  Private _key As Integer = INVALID_KEY
  Private _appName As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
  ''' <summary>
  ''' The constructors that take a list keep the caller's list object itself, so later changes to it
  ''' by either side are shared.
  ''' </summary>
  Private _points As New List(Of SIMPLE_3D_POINT_F)
  Private _lineKey As Integer = 189

        Private _circleKey As Integer = 189
#End Region
#Region "Public Constructors"
  Public Sub New()
  End Sub
  Public Sub New(ByVal key As Integer)
    _key = key
  End Sub
  Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal points As List(Of SIMPLE_3D_POINT_F))
    _key = key
    _appName = appName
    _points = points
  End Sub
  Public Sub New(ByVal key As Integer, ByVal appName As GlobalSettings.SYMENIA_SOFTWARE, ByVal points As List(Of SIMPLE_3D_POINT_F), ByVal lineKey As Integer, ByVal circleKey As Integer)
    _key = key
    _appName = appName
    _points = points
    _lineKey = lineKey
    _circleKey = circleKey
  End Sub
  Public Sub New(ByVal s As CADArtPolygon)
    MemberCopy(s)
  End Sub
  Public Sub New(ByVal key As Integer, ByVal s As CADArtPolygon)
    MemberCopy(s)
    _key = key
  End Sub
#End Region
#Region "Public Properties"
  <Xml.Serialization.XmlIgnore()>
  Public Property Key() As Integer
    Get
      Return _key
    End Get
    Set(ByVal Value As Integer)
      If _key <> Value Then
        _key = Value
        _notSaved = True
      End If
    End Set
  End Property
  <Xml.Serialization.XmlAttribute("Key")>
  Public Property XMLKey() As String
    Get
      If _key = INVALID_KEY Then Return Nothing
      Return _key.ToString
    End Get
    Set(ByVal Value As String)
      Dim tryKey As Integer = INVALID_KEY
      If Integer.TryParse(Value, tryKey) Then
        If _key <> tryKey Then
          _key = tryKey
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
  Public Property AppName() As GlobalSettings.SYMENIA_SOFTWARE
    Get
      Return _appName
    End Get
    Set(ByVal Value As GlobalSettings.SYMENIA_SOFTWARE)
      If _appName <> Value Then
        _appName = Value
        _notSaved = True
      End If
    End Set
  End Property
  ''' <summary>
  ''' Serialized as an array of Point elements. Replacing the list marks the polygon unsaved, but
  ''' adding to or editing the returned list does not touch the flag.
  ''' </summary>
  <XmlArrayItem("Point")>
  Public Property Points() As List(Of SIMPLE_3D_POINT_F)
    Get
      Return _points
    End Get
    Set(ByVal Value As List(Of SIMPLE_3D_POINT_F))
      _points = Value
      _notSaved = True
    End Set
  End Property
  Public Property LineKey() As Integer
    Get
      Return _lineKey
    End Get
    Set(ByVal Value As Integer)
      If _lineKey <> Value Then
        _lineKey = Value
        _notSaved = True
      End If
    End Set
  End Property

        Public Property CircleKey() As Integer
            Get
                Return _circleKey
            End Get
            Set(ByVal Value As Integer)
                If _circleKey <> Value Then
                    _circleKey = Value
                    _notSaved = True
                End If
            End Set
        End Property
#End Region
#Region "Public Shared Methods"
#End Region
#Region "Public Methods"
  Public Function IsKeyValid() As Boolean
    Return _key <> INVALID_KEY
  End Function

  ''' <summary>
  ''' Only its own flag counts; unlike the line class, the points are not asked.
  ''' </summary>
  Public Overridable Function NeedsSaving() As Boolean
    Return _notSaved
  End Function
  Public Overridable Sub MarkAsSaved()
    _notSaved = False
  End Sub
  Public Overridable Sub MemberCopy(ByVal obj As Object)
    If Object.ReferenceEquals(Me, obj) Then Exit Sub

    Dim o As CADArtPolygon = CType(obj, CADArtPolygon)

    _key = o._key
    _appName = o._appName
    ' Each source point is rebuilt through its copy constructor, so the copy does not share point
    ' objects with the source.
    _points.Clear()
    For Each p As SIMPLE_3D_POINT_F In o._points
      _points.Add(New SIMPLE_3D_POINT_F(p))
    Next
    _lineKey = o._lineKey
    _circleKey = o._circleKey
  End Sub
  ''' <summary>
  ''' Has nothing to check; CADArtPolygonList.Validate still calls it on every item.
  ''' </summary>
  Public Sub Validate()
  End Sub
#End Region
End Class
Public Class CADArtPolygonByKeyComparer
  Implements IComparer, IComparer(Of CADArtPolygon)

  Public Sub New()
  End Sub
  Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
    Dim _a As CADArtPolygon = CType(a, CADArtPolygon)
    Dim _b As CADArtPolygon = CType(b, CADArtPolygon)

    Return Compare(_a, _b)
  End Function
  Public Function Compare(ByVal a As CADArtPolygon, ByVal b As CADArtPolygon) As Integer Implements IComparer(Of CADArtPolygon).Compare
    Return a.Key.CompareTo(b.Key)
  End Function
End Class
''' <summary>
''' Overloads and Shadows are not virtual, so code holding this as a List(Of CADArtPolygon) reaches
''' the base members, which skip the flag and the key ordering.
''' </summary>
<Serializable()>
Public Class CADArtPolygonList
  Inherits List(Of CADArtPolygon)

#Region "Private Members"
        Private _notSaved As Boolean = True
#End Region
#Region "Public Constructors"
  Public Sub New()
  End Sub
  Public Sub New(ByVal p As CADArtPolygonList)
    MemberCopy(p)
  End Sub
#End Region
#Region "Public Properties"
  Public Overloads Sub Add(ByVal item As CADArtPolygon)
    ' Keeps the list sorted with unique keys: a hit replaces the item at that index, while a miss
    ' returns the bitwise complement of the insertion point, which Xor -1 undoes. With keys 2, 5,
    ' 9, adding key 7 returns -3, and -3 Xor -1 is 2, so it goes before 9.
    Dim index As Integer = BinarySearch(item, New CADArtPolygonByKeyComparer)
    If index < 0 Then
      index = index Xor -1
    Else
      MyBase.RemoveAt(index)
    End If
    MyBase.Insert(index, item)

    _notSaved = True
  End Sub
  Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of CADArtPolygon))
    For Each item As CADArtPolygon In collection
      Add(item)
    Next
  End Sub
  Public Overloads Sub Insert(ByVal index As Integer, ByVal item As CADArtPolygon)
    MyBase.Insert(index, item)
    _notSaved = True
  End Sub
  Public Overloads Function Remove(ByVal item As CADArtPolygon) As Boolean
    _notSaved = True
    Return MyBase.Remove(item)
  End Function
  ''' <summary>
  ''' Searches with a probe polygon carrying only the key; returns False and changes nothing when
  ''' that key is absent.
  ''' </summary>
  Public Function RemoveByKey(ByVal artPolygonKey As Integer) As Boolean
    Dim match As New CADArtPolygon(artPolygonKey)
    Dim index As Integer = BinarySearch(match, New CADArtPolygonByKeyComparer)
    If index < 0 Then
      index = index Xor -1
    Else
      RemoveAt(index)
      Return True
    End If

    Return False
  End Function
  Public Overloads Sub RemoveAt(ByVal index As Integer)
    MyBase.RemoveAt(index)
    _notSaved = True
  End Sub
  Default Public Shadows Property Item(ByVal index As Integer) As CADArtPolygon
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal Value As CADArtPolygon)
      MyBase.Item(index) = Value
      _notSaved = True
    End Set
  End Property
  ''' <summary>
  ''' Reading this for a missing key inserts a new empty polygon with that key at its sorted place
  ''' and marks the list unsaved, so a lookup always returns an item.
  ''' </summary>
  Public ReadOnly Property ItemByKey(ByVal artPolygonKey As Integer) As CADArtPolygon
    Get
      Dim match As New CADArtPolygon(artPolygonKey)
      Dim index As Integer = BinarySearch(match, New CADArtPolygonByKeyComparer)
      If index < 0 Then
        index = index Xor -1
        Insert(index, match)
      End If
      Return MyBase.Item(index)
    End Get
  End Property
  Public Overloads Sub Reverse()
    MyBase.Reverse()
    _notSaved = True
  End Sub
  Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
    MyBase.Reverse(index, count)
    _notSaved = True
  End Sub
  Public Overloads Sub Sort()
    MyBase.Sort()
    _notSaved = True
  End Sub
  ''' <summary>
  ''' Insert, Reverse or a sort by any other comparer can leave the list out of key order; the
  ''' binary-search members then may miss items until SortByKey or Validate runs.
  ''' </summary>
  Public Overloads Sub Sort(ByVal comparer As IComparer(Of CADArtPolygon))
    MyBase.Sort(comparer)
    _notSaved = True
  End Sub
  Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of CADArtPolygon))
    MyBase.Sort(index, count, comparer)
    _notSaved = True
  End Sub
  Public Overloads Sub Sort(ByVal comparison As Comparison(Of CADArtPolygon))
    MyBase.Sort(comparison)
    _notSaved = True
  End Sub
#End Region
#Region "Public Shared Methods"
#End Region
#Region "Public Methods"
  Public Sub SortByKey()
    MyBase.Sort(New CADArtPolygonByKeyComparer)
    _notSaved = True
  End Sub
  Public Function ExistsByKey(ByVal artPolygonKey As Integer) As Boolean
    Return BinarySearch(New CADArtPolygon(artPolygonKey), New CADArtPolygonByKeyComparer) >= 0
  End Function
  ''' <summary>
  ''' True when any polygon or the list itself has pending changes; an empty list depends only on
  ''' its own flag.
  ''' </summary>
  Public Overridable Function NeedsSaving() As Boolean
    For Each value As CADArtPolygon In Me
      If value.NeedsSaving Then Return True
    Next

    Return _notSaved
  End Function
  Public Overridable Sub MarkAsSaved()
    For Each value As CADArtPolygon In Me
      value.MarkAsSaved()
    Next


    _notSaved = False
  End Sub
  ''' <summary>
  ''' Base Clear is not tracked, but each Add marks the list unsaved; since copies go through Add,
  ''' the result is sorted by key with one polygon per key, the later of any duplicates winning.
  ''' </summary>
  Public Overridable Sub MemberCopy(ByVal obj As Object)
    If Object.ReferenceEquals(Me, obj) Then Exit Sub

    Dim p As CADArtPolygonList = CType(obj, CADArtPolygonList)

    Clear()
    For Each value As CADArtPolygon In p
      Add(New CADArtPolygon(value))
    Next
  End Sub
  Public Sub Validate()
    SortByKey() ' probabley need to do something else here to make sure the list is valid.
    Dim index As Integer
    ' Walks from the end so a removal does not shift indexes still to be visited; after sorting,
    ' equal keys are adjacent. Keys 3, 3, 5 become 3, 5, and an empty or one-item list skips the
    ' loop.
    For index = Count - 1 To 1 Step -1
      If MyBase.Item(index).Key = MyBase.Item(index - 1).Key Then
        RemoveAt(index)
      End If
    Next

    For Each value As CADArtPolygon In Me
      value.Validate()
    Next
  End Sub
#End Region
End Class
End Namespace
