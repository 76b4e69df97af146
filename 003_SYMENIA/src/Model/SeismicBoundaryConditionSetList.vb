' Keeps the seismic boundary condition sets of a model ordered by key so they can be found by
' binary search, and tracks whether the list or any set in it needs saving. Add, AddRange,
' MemberCopy and ItemByKey keep the key order. Insert, the indexer setter and the Sort and Reverse
' overloads change positions freely, so SortByKey or Validate must run after them and before any
' key lookup. Each mutating overload sets _notSaved, and NeedsSaving combines it with the flags of
' the contained sets.
Namespace Model
<Serializable()>
Public Class SeismicBoundaryConditionSetList
    Inherits List(Of SeismicBoundaryConditionSet)
    ' List of BC points follows indexed to this list
    ' keys (and all other indices in the fe model) 
    ' start from and end at this level
    ' one level above is sorted by key
    ' one level further down is the list of set coordinates first sorted by Xs and the Ysets 
    Dim _notSaved As Boolean = True

    Sub New()
    End Sub
    Sub New(ByVal p As SeismicBoundaryConditionSetList)
        MemberCopy(p)
    End Sub

#Region "Overriding List(Of )"
    Public Overloads Sub Add(ByVal item As SeismicBoundaryConditionSet)
        ' BinarySearch returns the index of a set with the same key, or the bitwise complement of
        ' the insertion point, which the Xor with -1 turns back into an index. With keys 2, 5, 9,
        ' adding 7 returns -3, which becomes 2, giving 2, 5, 7, 9. Adding another 5 finds index 1
        ' and replaces the old set there, so keys stay unique.
        Dim index As Integer = BinarySearch(item, New SeismicBoundaryConditionSetByKeyComparer)
        If index < 0 Then
            index = index Xor -1 ' get the location to insert if item is not on the list
        Else
            MyBase.RemoveAt(index)
        End If
        If index = Count Then
            MyBase.Add(item)
        Else
            MyBase.Insert(index, item)
        End If
        _notSaved = True
    End Sub
    Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of SeismicBoundaryConditionSet))
        For Each item As SeismicBoundaryConditionSet In collection
            Me.Add(item)
        Next
    End Sub
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As SeismicBoundaryConditionSet)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Function Remove(ByVal item As SeismicBoundaryConditionSet) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    Public Overloads Function RemoveByKey(ByVal pointKey As Integer) As Boolean
        Dim item As New SeismicBoundaryConditionSet(pointKey)
        ' Searches by key with a temporary set; nothing is removed when the key is absent.
        Dim index As Integer = BinarySearch(item, New SeismicBoundaryConditionSetByKeyComparer)
        If index < 0 Then
            index = index Xor -1
            Return False
        End If
        RemoveAt(index)
        Return True
    End Function
    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub
    Overloads Default Property Item(ByVal index As Integer) As SeismicBoundaryConditionSet
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As SeismicBoundaryConditionSet)
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property
    Overloads ReadOnly Property ItemByKey(ByVal pointKey As Integer) As SeismicBoundaryConditionSet
        Get
            ' Reading a missing key changes the list: a new empty set with that key is inserted in
            ' order, the list becomes dirty, and that new set is returned.
            Dim cacheISetI As New SeismicBoundaryConditionSet(pointKey)
            Dim index As Integer = BinarySearch(cacheISetI, New SeismicBoundaryConditionSetByKeyComparer)
            If index < 0 Then
                index = index Xor -1
                Insert(index, cacheISetI)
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
    Overloads Sub Sort(ByVal comparer As IComparer(Of SeismicBoundaryConditionSet))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of SeismicBoundaryConditionSet))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Overloads Sub Sort(ByVal comparison As Comparison(Of SeismicBoundaryConditionSet))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Overloads Sub SortByKey()
        MyBase.Sort(New SeismicBoundaryConditionSetByKeyComparer)
        _notSaved = True
    End Sub
#End Region

    Function ExistsByKey(ByVal pointKey As Integer) As Boolean
        Dim s As New SeismicBoundaryConditionSet(pointKey)
        Return (BinarySearch(s, New SeismicBoundaryConditionSetByKeyComparer) >= 0)
    End Function

#Region "Validating removing default boundary condition sets"
    '' not to be used, implemented in the client
    Sub HideDefaults()
        ' Walking backwards keeps the indices of unvisited items stable while items are removed.
        For i As Integer = Count - 1 To 0 Step -1
            If Item(i).HasDefaultSettings() Then
                RemoveAt(i)
            End If
        Next
    End Sub
#End Region

#Region "Saving related members"
    ''' <summary>
    ''' Reports unsaved when any contained set is dirty, even if the list itself has not changed.
    ''' </summary>
    Overridable Function NeedsSaving() As Boolean
        For Each boundaryConditionSet In Me
            If boundaryConditionSet.NeedsSaving() Then
                Return True
            End If
        Next
        Return _notSaved
    End Function

    Overridable Sub MarkAsSaved()
        ' Clears the flag of every contained set as well as the list's own, so NeedsSaving returns
        ' False until the next change.
        For Each boundaryConditionSet In Me
            boundaryConditionSet.MarkAsSaved()
        Next
        _notSaved = False
    End Sub
#End Region

    Overridable Sub MemberCopy(ByVal obj As Object) 'Supports Cloneable
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim p As SeismicBoundaryConditionSetList = CType(obj, SeismicBoundaryConditionSetList)
            Me.Clear()
            For Each b As SeismicBoundaryConditionSet In p
                ' Each set is copied and added through the keyed Add, so the copy is sorted by key
                ' and a repeated key keeps only the last set with it.
                Me.Add(New SeismicBoundaryConditionSet(b))
            Next
        End If
    End Sub
    Sub Validate()
        ' Sorting first makes equal keys adjacent. The backward scan then removes each set whose
        ' key equals its predecessor, leaving one set per key, after which each set validates
        ' itself.
        SortByKey()
        For i As Integer = Count - 1 To 1 Step -1
            If Item(i).Key = Item(i - 1).Key Then
                RemoveAt(i)
            End If
        Next
        For Each boundaryConditionSet In Me
            boundaryConditionSet.Validate()
        Next
    End Sub
End Class
End Namespace
