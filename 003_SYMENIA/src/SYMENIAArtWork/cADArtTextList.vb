' Keeps CADArtText items in a list ordered by key, so lookups by key can use binary search, and
' tracks whether the list or any item needs saving. Add, ExistsByKey, RemoveByKey and ItemByKey
' depend on that order. Insert, the indexed setter, Reverse and Sort with another ordering can
' break it, after which SortByKey or Validate restores it. Every member that changes the list
' raises its dirty flag, and NeedsSaving and MarkAsSaved also cover the items.
Namespace SYMENIAArtWork
<Serializable()> _
Public Class CADArtTextList
    Inherits List(Of CADArtText)

    Private _notSaved As Boolean = True

    Public Sub New()

    End Sub
    Public Sub New(ByVal p As CADArtTextList)
        Me.MemberCopy(p)
    End Sub
    Public Overloads Sub Add(ByVal item As CADArtText)
        ' When the key is absent, BinarySearch returns the complement of the insertion point, and
        ' Xor -1 turns it back: with keys 2, 5, 9, adding key 7 gives -3, which becomes 2, so 7
        ' lands between 5 and 9. A matching item is removed first, so adding an existing key
        ' replaces it.
        Dim index As Integer = Me.BinarySearch(item, New CADArtTextByKeyComparer())
        If (index < 0) Then
            index = index Xor -1
        Else
            MyBase.RemoveAt(index)
        End If
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of CADArtText))
        For Each s As CADArtText In collection
            Me.Add(s)
        Next
    End Sub
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As CADArtText)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Function Remove(ByVal item As CADArtText) As Boolean
        ' The flag is raised even when the item is not in the list.
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    Public Function RemoveByKey(ByVal artTextKey As Integer) As Boolean
        ' A throwaway CADArtText carrying only the key serves as the search probe; it returns
        ' False when the key is absent.
        Dim fakeText As CADArtText = New CADArtText(artTextKey)
        Dim index As Integer = Me.BinarySearch(fakeText, New CADArtTextByKeyComparer())
        If (index < 0) Then
            index = index Xor -1
            Return False
        Else
            Me.RemoveAt(index)
            Return True
        End If
    End Function
    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub
    Default Overloads Property Item(ByVal index As Integer) As CADArtText
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As CADArtText)
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Reading a missing key inserts a new CADArtText with that key at its sorted place and returns
    ''' it, so this getter can grow the list and mark it dirty.
    ''' </summary>
    Overloads ReadOnly Property ItemByKey(ByVal artTextKey As Integer) As CADArtText
        Get
            Dim fakeText As CADArtText = New CADArtText(artTextKey)
            Dim index As Integer = Me.BinarySearch(fakeText, New CADArtTextByKeyComparer())
            If (index < 0) Then
                index = index Xor -1
                Me.Insert(index, fakeText)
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
    Public Overloads Sub Sort(ByVal comparer As IComparer(Of CADArtText))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of CADArtText))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal comparison As Comparison(Of CADArtText))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub
    Public Sub SortByKey()
        MyBase.Sort(New CADArtTextByKeyComparer)
        _notSaved = True
    End Sub
    Public Function ExistsByKey(ByVal artTextKey As Integer) As Boolean
        Dim fakeText As CADArtText = New CADArtText(artTextKey)
        Dim index As Integer = Me.BinarySearch(fakeText, New CADArtTextByKeyComparer())
        Return (index >= 0)
    End Function
    ''' <summary>
    ''' True if any item or the list itself is unsaved, so an item change is found even when the
    ''' list flag is clear.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        Dim aText As CADArtText
        For Each aText In Me
            If aText.NeedsSaving() Then
                Return True
            End If
        Next
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        Dim aText As CADArtText
        For Each aText In Me
            aText.MarkAsSaved()
        Next
        _notSaved = False
    End Sub
    ''' <summary>
    ''' Deep copy: each source item goes through the CADArtText copy constructor and Add, so the
    ''' result is sorted by key, and a later duplicate replaces an earlier one.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Not ReferenceEquals(Me, obj) Then
            Dim p As CADArtTextList = CType(obj, CADArtTextList)

            ' Clear does not raise the flag, so copying an empty list leaves the flag as it was.
            Me.Clear()
            For Each s As CADArtText In p
                Me.Add(New CADArtText(s))
            Next
        End If
    End Sub
    Public Sub Validate()
        ' Remove any objects with duplicate keys.
        SortByKey()
        Dim i As Integer
        ' Walks backwards so RemoveAt does not shift items not yet visited. After the sort,
        ' duplicates are neighbours: keys 3, 3, 5 lose index 1 and become 3, 5. List.Sort is not
        ' stable, so which of the equal items survives is not fixed.
        For i = Me.Count - 1 To 1 Step -1
            If (MyBase.Item(i).Key = MyBase.Item(i - 1).Key) Then
                Me.RemoveAt(i)
            End If
        Next
        Dim aText As CADArtText
        For Each aText In Me
            aText.Validate()
        Next
    End Sub
End Class
End Namespace
