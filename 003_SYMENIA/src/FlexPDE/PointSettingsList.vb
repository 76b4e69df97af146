Namespace FlexPDE
<Serializable()> _
Public Class PointSettingsList
  Inherits List(Of PointSettings)

  ''' <summary>
  ''' List-level dirty flag. It starts True, so a new or copied list counts as unsaved until
  ''' MarkAsSaved. NeedsSaving also asks each item.
  ''' </summary>
  Private _notSaved As Boolean

  Sub New()
    _notSaved = True
  End Sub

  Sub New(ByVal p As PointSettingsList)
    _notSaved = True
    MemberCopy(p)
  End Sub

  Overloads Sub Add(ByVal item As PointSettings)
    ' Binary search by key assumes the list is already sorted by key. A negative result is the
    ' bitwise complement of the insertion point, so Xor -1 recovers it; for example, -3 Xor -1
    ' gives 2.
    Dim index As Integer = BinarySearch(item, New PointSettingsByKeyComparer)
    If index < 0 Then
      index = index Xor -1
    Else
      ' An existing item with the same key is removed and the new one takes its slot, so keys stay
      ' unique.
      MyBase.RemoveAt(index)
    End If
    If index = Count Then
      MyBase.Add(item)
    Else
      MyBase.Insert(index, item)
    End If
    _notSaved = True
  End Sub

  Overloads Sub AddRange(ByVal collection As IEnumerable(Of PointSettings))
    ' Each element goes through Add, so it is placed by key, and a later duplicate key replaces an
    ' earlier one.
    For Each P As PointSettings In collection
      Add(P)
    Next
  End Sub

  Overloads Sub Insert(ByVal index As Integer, ByVal item As PointSettings)
    ' Unlike Add, this puts the item at the given index without checking key order. The key-based
    ' lookups rely on the list being sorted by key.
    MyBase.Insert(index, item)
    _notSaved = True
  End Sub

  Overloads Function Remove(ByVal item As PointSettings) As Boolean
    _notSaved = True
    Return MyBase.Remove(item)
  End Function

  Function RemoveByKey(ByVal pointKey As Integer) As Boolean
    Dim o As New PointSettings(pointKey)
    Dim index As Integer = BinarySearch(o, New PointSettingsByKeyComparer)
    If index < 0 Then
      index = index Xor -1
      RemoveByKey = False
    Else
      ' Calls this class's RemoveAt overload, so a successful removal also sets the dirty flag.
      RemoveAt(index)
      RemoveByKey = True
    End If
  End Function

  Overloads Sub RemoveAt(ByVal index As Integer)
    MyBase.RemoveAt(index)
    _notSaved = True
  End Sub

  Default Overloads Property Item(ByVal index As Integer) As PointSettings
    Get
      Return MyBase.Item(index)
    End Get
    Set(ByVal value As PointSettings)
      MyBase.Item(index) = value
      _notSaved = True
    End Set
  End Property

  Public ReadOnly Property ItemByKey(ByVal pointKey As Integer) As PointSettings
    Get
      Dim o As New PointSettings(pointKey)
      Dim index As Integer = BinarySearch(o, New PointSettingsByKeyComparer)
      ' When the key is missing, reading this property inserts a new PointSettings for that key at
      ' its sorted position. It then returns that item, which also marks the list unsaved.
      If index < 0 Then
        index = index Xor -1
        Insert(index, o)
      End If

      Return MyBase.Item(index)
    End Get
  End Property

  Overloads Sub Reverse()
    MyBase.Reverse()
    _notSaved = True
  End Sub

  Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)
    MyBase.Reverse(index, count)
    _notSaved = True
  End Sub

  Overloads Sub Sort()
    MyBase.Sort()
    _notSaved = True
  End Sub

  Overloads Sub Sort(ByVal comparer As IComparer(Of PointSettings))
    MyBase.Sort(comparer)
    _notSaved = True
  End Sub

  Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of PointSettings))
    MyBase.Sort(index, count, comparer)
    _notSaved = True
  End Sub

  Overloads Sub Sort(ByVal comparison As Comparison(Of PointSettings))
    MyBase.Sort(comparison)
    _notSaved = True
  End Sub

  Overloads Sub SortByKey()
    MyBase.Sort(New PointSettingsByKeyComparer)
    _notSaved = True
  End Sub

  Function ExistsByKey(ByVal pointKey As Integer) As Boolean
    ExistsByKey = BinarySearch(New PointSettings(pointKey), New PointSettingsByKeyComparer) >= 0
  End Function

  Public Overridable Function NeedsSaving() As Boolean
    ' True if the list itself changed or any item reports unsaved changes.
    For Each p As PointSettings In Me
      If p.NeedsSaving() Then Return True
    Next
    Return _notSaved
  End Function

  Public Overridable Sub MarkAsSaved()
    For Each p As PointSettings In Me
      p.MarkAsSaved()
    Next
    _notSaved = False
  End Sub

  Public Overridable Sub MemberCopy(ByVal obj As Object)
    ' Copying onto itself is skipped because Clear would empty the source. CType throws if obj is
    ' not a PointSettingsList.
    If Not ReferenceEquals(Me, obj) Then
      Dim p As PointSettingsList = CType(obj, PointSettingsList)
      Clear()
      For Each s As PointSettings In p
        ' Each item is copied through its copy constructor and re-added through Add, so the result
        ' ends up sorted by key.
        Add(New PointSettings(s))
      Next
    End If
  End Sub

  Public Sub Validate()
    SortByKey()
    Dim index As Integer
    ' Items are removed from the end toward the start, so each removal does not shift the indices
    ' still to be visited.
    For index = Count - 1 To 0 Step -1
      If MyBase.Item(index).HasDefaultSettings() Then RemoveAt(index)
    Next
    For Each item As PointSettings In Me
      item.Validate()
    Next
  End Sub
End Class
End Namespace
