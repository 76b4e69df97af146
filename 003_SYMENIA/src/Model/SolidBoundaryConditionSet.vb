Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace Model

  ''' <summary>
  ''' Holds the solid boundary conditions for one key and tracks whether anything has changed since
  ''' the last MarkAsSaved call.
  ''' </summary>
  <Serializable> _
  Public Class SolidBoundaryConditionSet

#Region " Constants "

    ''' <summary>
    ''' A key of -1 marks a set whose key is unset: IsKeyValid returns False for it and XMLKey
    ''' writes no Key attribute for it.
    ''' </summary>
    Private Const INVALID_KEY As Integer = -1

#End Region

#Region " Class Member Declarations "

    ''' <summary>
    ''' Starts True, so a newly built or copied set reports that it needs saving until MarkAsSaved
    ''' is called.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _key As Integer = INVALID_KEY
    ''' <summary>
    ''' Editing this list through the SolidBoundaryConditions getter does not set _notSaved; only
    ''' replacing the whole list does.
    ''' </summary>
    Private _solidBoundaryConditions As List(Of BC_SOLID) = New List(Of BC_SOLID)()

#End Region

#Region " Class Property Declarations "

    Public Sub New()
    End Sub

    Public Sub New(ByVal pointKey As Integer)

      _key = pointKey

    End Sub

    Public Sub New(ByVal s As SolidBoundaryConditionSet)

      MemberCopy(s)

    End Sub

    ''' <summary>
    ''' MemberCopy must run before the key is assigned, because it overwrites _key with the source's
    ''' key.
    ''' </summary>
    Public Sub New(ByVal pointKey As Integer, ByVal s As SolidBoundaryConditionSet)

      MemberCopy(s)
      _key = pointKey

    End Sub

    <System.Xml.Serialization.XmlIgnore()> _
    Public Property Key() As Integer
      Get
        Return _key
      End Get
      Set(ByVal value As Integer)
        ' The set is flagged as unsaved only when the key really changes, so assigning the same
        ' value leaves it clean.
        If _key <> value Then
          _key = value
          _notSaved = True
        End If
      End Set
    End Property

    ''' <summary>
    ''' Text form of Key for XML; Key itself is ignored by the serializer, so this property carries
    ''' the key.
    ''' </summary>
    <System.Xml.Serialization.XmlAttribute("Key")> _
    Public Property XMLKey() As String
      Get
        ' Returning Nothing makes XmlSerializer leave out the attribute, so an unset key
        ' round-trips back to -1.
        If _key = INVALID_KEY Then
          Return Nothing
        Else
          Return _key.ToString()
        End If
      End Get
      Set(ByVal value As String)
        ' Text that fails to parse, such as "abc", resets the key to -1, while "12" sets it to 12.
        Dim i As Integer = INVALID_KEY
        If Integer.TryParse(value, i) = True Then
          If _key <> i Then
            _key = i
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

    ''' <summary> List of BC Conditions </summary>
    <System.Xml.Serialization.XmlArrayItem("SolidBoundaryCondition", GetType(BC_SOLID))> _
    Public Property SolidBoundaryConditions As List(Of BC_SOLID)
      Get
        Return _solidBoundaryConditions
      End Get
      Set(ByVal value As List(Of BC_SOLID))
        ' Stores the given list reference as is, without copying its items.
        Me._solidBoundaryConditions = value
        _notSaved = True
      End Set
    End Property

#End Region

#Region " Class Method Declarations "

    ''' <summary>
    ''' Returns True only when every condition has all eight listed fields equal to 81; an empty set
    ''' also returns True.
    ''' </summary>
    Public Function HasDefaultSettings() As Boolean

      For Each bc As BC_SOLID In _solidBoundaryConditions

        If bc.BC_X_S <> 81 OrElse bc.BC_Y_S <> 81 OrElse bc.BC_Z_S <> 81 OrElse
            bc.BC_X_L <> 81 OrElse bc.BC_Y_L <> 81 OrElse bc.BC_Z_L <> 81 OrElse
            bc.BC_X_P <> 81 OrElse bc.BC_Y_P <> 81 Then Return False
      Next

      Return True

    End Function

    Public Function IsKeyValid() As Boolean

      Return _key <> INVALID_KEY

    End Function

    Public Overridable Function NeedsSaving() As Boolean

      Return _notSaved

    End Function

    Public Overridable Sub MarkAsSaved()

      _notSaved = False

    End Sub

    ''' <summary>
    ''' Copies the value from one class to the other
    ''' </summary>
    ''' <param name="obj">The class referenced is the source or source values</param>
    ''' <remarks></remarks>
    Public Overridable Sub MemberCopy(ByVal obj As Object)

      If Not Object.ReferenceEquals(Me, obj) Then

        ' DirectCast throws if obj is not a SolidBoundaryConditionSet; the saved flag is not
        ' copied.
        Dim l As SolidBoundaryConditionSet = DirectCast(obj, SolidBoundaryConditionSet)

        _key = l._key
        _solidBoundaryConditions.Clear()
        For Each bc As BC_SOLID In l._solidBoundaryConditions
          ' Each condition is cloned, so the copy and the source do not share BC_SOLID objects.
          _solidBoundaryConditions.Add(DirectCast(bc.Clone(), BC_SOLID))
        Next bc

      End If

    End Sub

    Public Overridable Sub Validate()

    End Sub

#End Region

  End Class

  ''' <summary>
  ''' Compares two <c>SolidBoundaryConditionSet</c> by key.
  '''
  ''' </summary>
  Public Class SolidBoundaryConditionSetByKeyComparer
    Implements System.Collections.IComparer, IComparer(Of SolidBoundaryConditionSet)

    Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare

      Dim pb1 As SolidBoundaryConditionSet = DirectCast(a, SolidBoundaryConditionSet)
      Dim pb2 As SolidBoundaryConditionSet = DirectCast(b, SolidBoundaryConditionSet)

      Return Compare(pb1, pb2)

    End Function

    Public Function Compare(a As SolidBoundaryConditionSet, b As SolidBoundaryConditionSet) As Integer Implements System.Collections.Generic.IComparer(Of SolidBoundaryConditionSet).Compare

      ' Orders sets by ascending key; the list's binary searches rely on this ordering.
      Return a.Key.CompareTo(b.Key)

    End Function

  End Class

  ''' <summary>
  ''' A list of condition sets kept ordered by key, so lookups by key can use binary search; it also
  ''' tracks unsaved changes to itself and to its items.
  ''' </summary>
  <Serializable()>
  Public Class SolidBoundaryConditionSetList
    Inherits List(Of SolidBoundaryConditionSet)

    Private _notSaved As Boolean = True

#Region "Method"

    Public Sub New()
    End Sub

    Public Sub New(ByVal p As SolidBoundaryConditionSetList)

      MemberCopy(p)

    End Sub

    ''' <summary>
    ''' Keeps key order and allows one set per key. With keys [2,5,9], adding key 7 gets -3 from
    ''' BinarySearch; -3 Xor -1 = 2, so it goes in at index 2. Adding key 5 finds index 1, removes
    ''' the old set and puts the new one in its place.
    ''' </summary>
    Public Overloads Sub Add(ByVal item As SolidBoundaryConditionSet)

      'adds in order and replace if existing.
      Dim index As Integer = BinarySearch(item, New SolidBoundaryConditionSetByKeyComparer)
      If index < 0 Then
        index = index Xor -1
      Else
        MyBase.RemoveAt(index)
      End If

      ' An index equal to Count means the new key is larger than every key in the list, so the
      ' item is appended.
      If index = Count Then
        MyBase.Add(item)
      Else
        MyBase.Insert(index, item)
      End If
      _notSaved = True

    End Sub

    Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of SolidBoundaryConditionSet))

      For Each p As SolidBoundaryConditionSet In collection
        ' Each item goes through the sorted Add, so when keys repeat, the last item with that key
        ' replaces the earlier ones.
        Me.Add(p)
      Next

    End Sub

    Public Overloads Sub Insert(ByVal index As Integer,
                                ByVal item As SolidBoundaryConditionSet)

      ' Inserts at the given position without checking keys; callers must keep key order or later
      ' binary searches may miss items.
      MyBase.Insert(index, item)
      _notSaved = True

    End Sub

    Public Overloads Function Remove(ByVal item As SolidBoundaryConditionSet) As Boolean

      _notSaved = True
      Return MyBase.Remove(item)

    End Function

    Public Function RemoveByKey(ByVal pointKey As Integer) As Boolean

      ' A temporary set with only the key filled in, used as the search target for the key
      ' comparer.
      Dim p2 As New SolidBoundaryConditionSet(pointKey)

      Dim index As Integer = BinarySearch(p2, New SolidBoundaryConditionSetByKeyComparer)
      If index < 0 Then
        'not found
        index = index Xor -1    'flip the bits
        Return (False)
      Else
        'Exact Found
        RemoveAt(index)
        Return (True)
      End If

    End Function

    Public Overloads Sub RemoveAt(ByVal index As Integer)

      MyBase.RemoveAt(index)

      _notSaved = True

    End Sub

    Default Public Overloads Property Item(ByVal index As Integer) As SolidBoundaryConditionSet
      Get
        Return (MyBase.Item(index))
      End Get
      Set(value As SolidBoundaryConditionSet)
        MyBase.Item(index) = value
        _notSaved = True
      End Set
    End Property

    '''<summary>
    ''' Returns the item whose key is identified. Otherwise creates a new boundary condition set and returns it.
    '''</summary>
    Public Overloads ReadOnly Property ItemByKey(ByVal pointKey As Integer) As SolidBoundaryConditionSet
      Get
        Dim p2 As New SolidBoundaryConditionSet(pointKey)

        'check if Existing
        Dim index As Integer = BinarySearch(p2, New SolidBoundaryConditionSetByKeyComparer)
        ' The getter creates and inserts an empty set for a missing key, so reading it can grow
        ' the list and mark it unsaved.
        If index < 0 Then
          'Not exist
          index = index Xor -1    'flip the bits
          ' The complemented search result is the position that keeps the list sorted by key.
          Me.Insert(index, p2)
        End If

        'return what is in the list
        Return (MyBase.Item(index))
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

      MyBase.Sort() 'if IComparable
      _notSaved = True

    End Sub

    Public Overloads Sub Sort(ByVal comparer As IComparer(Of SolidBoundaryConditionSet))

      MyBase.Sort(comparer)
      _notSaved = True

    End Sub

    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of SolidBoundaryConditionSet))

      MyBase.Sort(index, count, comparer)
      _notSaved = True

    End Sub

    Public Overloads Sub Sort(ByVal comparison As Comparison(Of SolidBoundaryConditionSet))

      MyBase.Sort(comparison)
      _notSaved = True

    End Sub

    Public Overloads Sub SortByKey()

      MyBase.Sort(New SolidBoundaryConditionSetByKeyComparer)
      _notSaved = True

    End Sub
    ''' <summary>
    ''' Determines if a set exists based on its key
    ''' </summary>
    ''' <param name="pointKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExistsByKey(ByVal pointKey As Integer) As Boolean

      Dim p2 As New SolidBoundaryConditionSet(pointKey)
      Return (BinarySearch(p2, New SolidBoundaryConditionSetByKeyComparer) >= 0)

    End Function

    Public Sub HideDefaults()

      ' Walks backwards so that removing an item does not shift the items not yet visited.
      For i As Integer = Count - 1 To 0 Step -1
        If Item(i).HasDefaultSettings() = True Then RemoveAt(i)
      Next

    End Sub

    Public Overridable Function NeedsSaving() As Boolean

      ' The list needs saving if any contained set does, even when the list itself has not
      ' changed.
      For Each p As SolidBoundaryConditionSet In Me
        If p.NeedsSaving() = True Then Return True
      Next
      Return _notSaved

    End Function

    Public Overridable Sub MarkAsSaved()

      ' Clears the flag on every contained set as well as on the list.
      For Each p As SolidBoundaryConditionSet In Me
        p.MarkAsSaved()
      Next
      _notSaved = False

    End Sub

    Public Overridable Sub MemberCopy(ByVal obj As Object)

      If Not Object.ReferenceEquals(Me, obj) Then

        ' DirectCast throws if obj is not a SolidBoundaryConditionSetList.
        Dim l As SolidBoundaryConditionSetList = DirectCast(obj, SolidBoundaryConditionSetList)

        'Do not call base MemberCopy

        Clear()
        For Each kb As SolidBoundaryConditionSet In l
          ' Each set is copied through its copy constructor, so no item is shared with the source,
          ' and the sorted Add keeps one set per key.
          Add(New SolidBoundaryConditionSet(kb))
        Next kb

      End If

    End Sub

    ''' <summary>
    ''' Sorts by key, removes sets that repeat a key, then validates each remaining set.
    ''' </summary>
    Public Sub Validate()

      'hack for now
      Me.SortByKey()

      'remove duplicates
      For i As Integer = Count - 1 To 1 Step -1
        ' After sorting, sets with the same key sit next to each other; going backwards keeps the
        ' lowest-index set of each run. For keys [3,3,4], index 1 is removed, leaving [3,4].
        If Item(i).Key = Item(i - 1).Key Then
          Me.RemoveAt(i)
          Continue For
        End If
      Next

      For Each currSolidBoundaryConditionSet As SolidBoundaryConditionSet In Me
        currSolidBoundaryConditionSet.Validate()
      Next currSolidBoundaryConditionSet

    End Sub

#End Region

  End Class

End Namespace
