' Keeps three kinds of artwork element (dots, lines, arcs) in lists that stay ordered by each
' element's Key and track whether anything changed since the last save. Add and AddRange place
' each item at its binary-search position, found with the matching ByKey comparer, and replace any
' item whose key is already present. The key lookups ExistsByKey, RemoveByKey and ItemByKey depend
' on that order. Every mutating wrapper sets a private dirty flag, which starts True for a new
' list; NeedsSaving also asks each element, and MarkAsSaved clears the elements and the list
' together. Validate restores key order, drops duplicate keys and then validates each remaining
' element.
Imports System.Xml.Serialization

Namespace SYMENIAArtWork

''' <summary>
''' The wrapper methods are declared Overloads, not Overrides, so they hide the List(Of CADArtDot)
''' members only when called through a CADArtDotList reference. Code that holds the list as List(Of
''' CADArtDot) reaches the base methods, which neither keep key order nor set the dirty flag.
''' </summary>
<Serializable()> _
Public Class CADArtDotList : Inherits List(Of CADArtDot)
    ''' <summary>
    ''' Dirty flag for the list itself. It is True from construction, so a fresh or copied list
    ''' reports NeedsSaving until MarkAsSaved runs.
    ''' </summary>
    Private _notSaved As Boolean = True

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds the copy through MemberCopy, which re-adds each element via Add, so the copy is in
    ''' key order even if p was not.
    ''' </summary>
    Public Sub New(ByVal p As CADArtDotList)
        Me.MemberCopy(p)
    End Sub

    ''' <summary>
    ''' BinarySearch returns the match's index, or the bitwise complement of the insertion point
    ''' when there is no match; Xor -1 undoes that complement. Example with keys 2, 5, 9: adding key
    ''' 7 yields -3, and -3 Xor -1 is 2, so the item goes between 5 and 9. Adding key 5 again finds
    ''' index 1, removes the old item and inserts the new one there. The search is only meaningful
    ''' while the list is in key order.
    ''' </summary>
    Overloads Sub Add(ByVal item As CADArtDot)
        Dim index As Integer = Me.BinarySearch(item, New CADArtDotByKeyComparer)
        If index < 0 Then
            index = index Xor (-1)
        Else
            MyBase.RemoveAt(index)
        End If
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    ''' <summary>
    ''' Goes through Add for each element, so when the collection holds the same key twice, the
    ''' later element replaces the earlier one.
    ''' </summary>
    Public Sub AddRange(ByVal collection As IEnumerable(Of CADArtDot))
        For Each p0 As CADArtDot In collection
            Me.Add(p0)
        Next
    End Sub
    ''' <summary>
    ''' Inserts at the caller's position without checking key order. Afterwards the binary-search
    ''' members need SortByKey before their results can be relied on.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As CADArtDot)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    ''' <summary>
    ''' Marks the list dirty before removing, so the flag is set even when the item is not found and
    ''' False is returned. Matching uses List's default equality for CADArtDot, not the key
    ''' comparer.
    ''' </summary>
    Public Overloads Function Remove(ByVal item As CADArtDot) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    ''' <summary>
    ''' Searches with a throwaway CADArtDot that carries only the key. A miss returns False and
    ''' leaves the list and its flag unchanged; a hit removes through RemoveAt, which sets the flag.
    ''' </summary>
    Public Function RemoveByKey(ByVal artDotKey As Integer) As Boolean
        Dim item As New CADArtDot(artDotKey)
        Dim index As Integer = Me.BinarySearch(item, New CADArtDotByKeyComparer)
        If index < 0 Then
            index = index Xor (-1)
            Return False
        End If
        RemoveAt(index)
        Return True
    End Function
    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Replacing an element by position can break key order. The setter marks the list dirty but
    ''' does not re-sort.
    ''' </summary>
    Default Public Overloads Property Item(ByVal index As Integer) As CADArtDot
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As CADArtDot)
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Although the property is ReadOnly, a miss inserts a new CADArtDot built from the key at its
    ''' sorted position and returns it. Reading an absent key therefore grows the list and marks it
    ''' dirty. Example: with keys 1 and 4, ItemByKey(3) inserts a new element at index 1 and returns
    ''' it.
    ''' </summary>
    Public Overloads ReadOnly Property ItemByKey(ByVal artDotKey As Integer) As CADArtDot
        Get
            Dim item As New CADArtDot(artDotKey)
            Dim index As Integer = Me.BinarySearch(item, New CADArtDotByKeyComparer)
            If index < 0 Then
                index = index Xor (-1)
                Insert(index, item)
            End If
            Return MyBase.Item(index)
        End Get
    End Property


    ''' <summary>
    ''' Reverse and every Sort overload below reorder elements, so they set the flag. Only SortByKey
    ''' restores the order that the key lookups need.
    ''' </summary>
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
    Public Overloads Sub Sort(ByVal comparer As IComparer(Of CADArtDot))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of CADArtDot))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal comparison As Comparison(Of CADArtDot))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    ''' <summary>
    ''' Re-establishes the ascending key order required by Add, ExistsByKey, RemoveByKey and
    ''' ItemByKey.
    ''' </summary>
    Public Sub SortByKey()
        MyBase.Sort(New CADArtDotByKeyComparer())
        _notSaved = True
    End Sub
    ''' <summary>
    ''' A pure check: unlike ItemByKey, it never inserts.
    ''' </summary>
    Public Function ExistsByKey(ByVal artDotKey As Integer) As Boolean
        Return Me.BinarySearch(New CADArtDot(artDotKey), New CADArtDotByKeyComparer) >= 0
    End Function
    ''' <summary>
    ''' Returns True as soon as any element reports changes, and otherwise the list's own flag. An
    ''' empty list returns just the flag.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each p0 As CADArtDot In Me
            If p0.NeedsSaving = True Then Return True
        Next
        Return _notSaved
    End Function
    ''' <summary>
    ''' Clears every element's state first and then the list's own flag, so NeedsSaving returns
    ''' False until the next change.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        For Each p0 As CADArtDot In Me
            p0.MarkAsSaved()
        Next
        _notSaved = False
    End Sub
    ''' <summary>
    ''' Copying onto itself is skipped, because Clear would otherwise empty the source before it is
    ''' read. obj is converted to CADArtDotList implicitly, so passing another type fails at
    ''' runtime. Each element is rebuilt with the CADArtDot constructor that takes an existing dot
    ''' and is added via Add, which gives key order and one element per key.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim p As CADArtDotList = obj
            Me.Clear()
            For Each d As CADArtDot In p
                Me.Add(New CADArtDot(d))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sorts by key, then walks from the end toward index 1, comparing each element with its
    ''' predecessor. Removing at an index only shifts later positions, so the lower indices still to
    ''' be visited stay valid. Example: keys 3, 1, 3 sort to 1, 3, 3; index 2 matches index 1 and is
    ''' removed, leaving 1, 3. List.Sort is not stable, so which of two equal-key elements survives
    ''' is not fixed.
    ''' </summary>
    Public Sub Validate()
        Me.SortByKey()
        ' For a list with one element or none this is 0 or -1, and the loop body never runs.
        Dim count As Integer = Me.Count - 1
        For index As Integer = count To 1 Step -1
            If Me.Item(index).Key = Me.Item(index - 1).Key Then
                Me.RemoveAt(index)
            End If
        Next

        ' Runs after duplicates are gone, so each remaining element is validated once.
        For Each i As CADArtDot In Me
            i.Validate()
        Next
    End Sub
End Class


''' <summary>
''' Same key-ordered, dirty-tracked list pattern as CADArtDotList, applied to CADArtLine with
''' CADArtLineByKeyComparer. The notes there about Overloads hiding, binary-search order and the
''' dirty flag apply unchanged.
''' </summary>
<Serializable()> _
Public Class CADArtLineList : Inherits List(Of CADArtLine)
    Private _notSaved As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal p As CADArtLineList)
        Me.MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Example with line keys 10 and 20: adding key 15 gives -2, and Xor -1 turns it into 1, so the
    ''' new line sits between them. Adding key 20 replaces the existing line at index 1.
    ''' </summary>
    Overloads Sub Add(ByVal item As CADArtLine)
        Dim index As Integer = Me.BinarySearch(item, New CADArtLineByKeyComparer)
        If index < 0 Then
            index = index Xor (-1)
        Else
            MyBase.RemoveAt(index)
        End If
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Sub AddRange(ByVal collection As IEnumerable(Of CADArtLine))
        For Each p0 As CADArtLine In collection
            Me.Add(p0)
        Next
    End Sub
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As CADArtLine)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Function Remove(ByVal item As CADArtLine) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    Public Function RemoveByKey(ByVal artLineKey As Integer) As Boolean
        Dim item As New CADArtLine(artLineKey)
        Dim index As Integer = Me.BinarySearch(item, New CADArtLineByKeyComparer)
        If index < 0 Then
            index = index Xor (-1)
            Return False
        End If
        RemoveAt(index)
        Return True
    End Function
    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    Default Public Overloads Property Item(ByVal index As Integer) As CADArtLine
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As CADArtLine)
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' A lookup of a missing key adds a new CADArtLine with that key and marks the list dirty. Use
    ''' ExistsByKey first when only testing for presence.
    ''' </summary>
    Public Overloads ReadOnly Property ItemByKey(ByVal artLineKey As Integer) As CADArtLine
        Get
            Dim item As New CADArtLine(artLineKey)
            Dim index As Integer = Me.BinarySearch(item, New CADArtLineByKeyComparer)
            If index < 0 Then
                index = index Xor (-1)
                Insert(index, item)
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
    Public Overloads Sub Sort(ByVal comparer As IComparer(Of CADArtLine))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of CADArtLine))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal comparison As Comparison(Of CADArtLine))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Public Sub SortByKey()
        MyBase.Sort(New CADArtLineByKeyComparer())
        _notSaved = True
    End Sub
    Public Function ExistsByKey(ByVal artLineKey As Integer) As Boolean
        Return Me.BinarySearch(New CADArtLine(artLineKey), New CADArtLineByKeyComparer) >= 0
    End Function
    Public Overridable Function NeedsSaving() As Boolean
        For Each p0 As CADArtLine In Me
            If p0.NeedsSaving = True Then Return True
        Next
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        For Each p0 As CADArtLine In Me
            p0.MarkAsSaved()
        Next
        _notSaved = False
    End Sub
    ''' <summary>
    ''' Element copies come from the CADArtLine constructor that takes an existing line. The
    ''' self-reference check keeps Clear from wiping the source.
    ''' </summary>
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim p As CADArtLineList = obj
            Me.Clear()
            For Each d As CADArtLine In p
                Me.Add(New CADArtLine(d))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Example: keys 7, 7, 7 after sorting lose index 2 and then index 1, leaving a single line
    ''' before the survivor's Validate runs.
    ''' </summary>
    Public Sub Validate()
        Me.SortByKey()
        Dim count As Integer = Me.Count - 1
        For index As Integer = count To 1 Step -1
            If Me.Item(index).Key = Me.Item(index - 1).Key Then
                Me.RemoveAt(index)
            End If
        Next

        For Each i As CADArtLine In Me
            i.Validate()
        Next
    End Sub
End Class


''' <summary>
''' Same pattern once more for CADArtArc, ordered with CADArtArcByKeyComparer.
''' </summary>
<Serializable()> _
Public Class CADArtArcList : Inherits List(Of CADArtArc)
    Private _notSaved As Boolean = True

    Public Sub New()
    End Sub

    Public Sub New(ByVal p As CADArtArcList)
        Me.MemberCopy(p)
    End Sub

    ''' <summary>
    ''' Example with an empty list: BinarySearch returns -1, and Xor -1 gives 0, so the first arc
    ''' goes to index 0.
    ''' </summary>
    Overloads Sub Add(ByVal item As CADArtArc)
        Dim index As Integer = Me.BinarySearch(item, New CADArtArcByKeyComparer)
        If index < 0 Then
            index = index Xor (-1)
        Else
            MyBase.RemoveAt(index)
        End If
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Sub AddRange(ByVal collection As IEnumerable(Of CADArtArc))
        For Each p0 As CADArtArc In collection
            Me.Add(p0)
        Next
    End Sub
    Public Overloads Sub Insert(ByVal index As Integer, ByVal item As CADArtArc)
        MyBase.Insert(index, item)
        _notSaved = True
    End Sub
    Public Overloads Function Remove(ByVal item As CADArtArc) As Boolean
        _notSaved = True
        Return MyBase.Remove(item)
    End Function
    Public Function RemoveByKey(ByVal artArcKey As Integer) As Boolean
        Dim item As New CADArtArc(artArcKey)
        Dim index As Integer = Me.BinarySearch(item, New CADArtArcByKeyComparer)
        If index < 0 Then
            index = index Xor (-1)
            Return False
        End If
        RemoveAt(index)
        Return True
    End Function
    Public Overloads Sub RemoveAt(ByVal index As Integer)
        MyBase.RemoveAt(index)
        _notSaved = True
    End Sub

    Default Public Overloads Property Item(ByVal index As Integer) As CADArtArc
        Get
            Return MyBase.Item(index)
        End Get
        Set(ByVal Value As CADArtArc)
            MyBase.Item(index) = Value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Reading an absent key inserts a new arc, so even code that only displays arcs can make
    ''' NeedsSaving True by calling this.
    ''' </summary>
    Public Overloads ReadOnly Property ItemByKey(ByVal artArcKey As Integer) As CADArtArc
        Get
            Dim item As New CADArtArc(artArcKey)
            Dim index As Integer = Me.BinarySearch(item, New CADArtArcByKeyComparer)
            If index < 0 Then
                index = index Xor (-1)
                Insert(index, item)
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
    Public Overloads Sub Sort(ByVal comparer As IComparer(Of CADArtArc))
        MyBase.Sort(comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of CADArtArc))
        MyBase.Sort(index, count, comparer)
        _notSaved = True
    End Sub
    Public Overloads Sub Sort(ByVal comparison As Comparison(Of CADArtArc))
        MyBase.Sort(comparison)
        _notSaved = True
    End Sub

    Public Sub SortByKey()
        MyBase.Sort(New CADArtArcByKeyComparer())
        _notSaved = True
    End Sub
    Public Function ExistsByKey(ByVal artArcKey As Integer) As Boolean
        Return Me.BinarySearch(New CADArtArc(artArcKey), New CADArtArcByKeyComparer) >= 0
    End Function
    ''' <summary>
    ''' Stops at the first arc that needs saving; the list flag is consulted only when none does.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        For Each p0 As CADArtArc In Me
            If p0.NeedsSaving = True Then Return True
        Next
        Return _notSaved
    End Function
    Public Overridable Sub MarkAsSaved()
        For Each p0 As CADArtArc In Me
            p0.MarkAsSaved()
        Next
        _notSaved = False
    End Sub
    Public Overridable Sub MemberCopy(ByVal obj As Object)
        If Not Object.ReferenceEquals(Me, obj) Then
            Dim p As CADArtArcList = obj
            Me.Clear()
            For Each d As CADArtArc In p
                Me.Add(New CADArtArc(d))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Duplicate removal happens before element validation and goes through RemoveAt. SortByKey has
    ''' already set the dirty flag before any removal.
    ''' </summary>
    Public Sub Validate()
        Me.SortByKey()
        Dim count As Integer = Me.Count - 1
        For index As Integer = count To 1 Step -1
            If Me.Item(index).Key = Me.Item(index - 1).Key Then
                Me.RemoveAt(index)
            End If
        Next

        For Each i As CADArtArc In Me
            i.Validate()
        Next
    End Sub
End Class
End Namespace
