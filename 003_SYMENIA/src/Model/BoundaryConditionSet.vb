' Keeps boundary conditions grouped by point key and tracks whether anything has changed since the
' last save. BoundaryConditionSet holds one key and its list of conditions, and
' BoundaryConditionSetList keeps sets ordered by key so that Add, ItemByKey, ExistsByKey and
' RemoveByKey can binary search with BoundaryConditionSetByKeyComparer. Mutating list calls set a
' dirty flag, NeedsSaving also asks each set, and MarkAsSaved clears every flag. Copies go through
' MemberCopy, which clones each condition, and Validate restores key order and drops sets with a
' repeated key.
Option Explicit On
Option Strict On

Namespace Model
    ''' <summary>Pseudo-sparse collection of boundary conditions, almost exactly mimics the point property collection</summary>
    <Serializable()> Public Class BoundaryConditionSet

        ''' <summary>
        ''' Sentinel for a set with no assigned key; IsKeyValid and XMLKey test against it.
        ''' </summary>
        Private Const INVALID_KEY As Integer = -1
        ''' <summary>
        ''' Starts True, so a newly built set counts as unsaved until MarkAsSaved is called.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _key As Integer = INVALID_KEY
        Private _boundaryConditions As New List(Of SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM)

        ''' <summary>Constructors</summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal pointKey As Integer)
            _key = pointKey
        End Sub

        Public Sub New(ByVal s As BoundaryConditionSet)
            Me.MemberCopy(s)
        End Sub

        Public Sub New(ByVal pointKey As Integer, ByVal s As BoundaryConditionSet)
            ' MemberCopy also copies the source key, so the new key has to be assigned after it or
            ' it would be overwritten.
            Me.MemberCopy(s)
            Me._key = pointKey
        End Sub

        ''' <summary>Actual CCW key</summary>
        <Xml.Serialization.XmlIgnore()> _
        Public Property Key() As Integer
            Get
                Return _key
            End Get
            Set(ByVal value As Integer)
                ' Assigning the same key again leaves the saved state alone.
                If _key <> value Then
                    _key = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>XML-safe version, omitted when the key is invalid</summary>
        <Xml.Serialization.XmlAttribute("Key")> _
        Public Property XMLKey() As String
            Get
                ' Returning Nothing makes XmlSerializer leave the Key attribute out.
                If _key = INVALID_KEY Then Return Nothing
                Return _key.ToString()
            End Get
            Set(ByVal value As String)
                ' Text that is not an integer resets the key to the sentinel, and the set becomes
                ' unsaved only if the key actually changes.
                Dim key As Integer = INVALID_KEY
                If Integer.TryParse(value, key) Then
                    If _key <> key Then
                        _key = key
                        _notSaved = True
                    End If
                ElseIf _key <> INVALID_KEY Then
                    _key = INVALID_KEY
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Boundary conditions</summary>
        <Xml.Serialization.XmlArrayItem("BoundaryCondition", GetType(SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM))> _
        Public Property BoundaryConditions() As List(Of SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM)
            Get
                Return _boundaryConditions
            End Get
            Set(ByVal value As List(Of SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM))
                ' The list is stored as given, not copied, so later edits through the caller's
                ' reference bypass the dirty flag.
                _boundaryConditions = value
                _notSaved = True
            End Set
        End Property

        ''' <summary> result = "Hide Defaults" enabled </summary>
        Public Function HasDefaultSettings() As Boolean
            For Each bc As SYMENIA.SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM In _boundaryConditions
                ' The indexer takes the current software ID; a set counts as default only when
                ' every condition reports None for it, and an empty set counts as default.
                If bc(GlobalSettings.SoftwareID) <> SVSFEModels.SVSBCSettings.USER_BC_TYPE.None Then Return False
            Next
            Return True
        End Function

        ''' <summary>Has a valid assigned CCW known</summary>
        Public Function IsKeyValid() As Boolean
            Return Not (_key = INVALID_KEY)
        End Function

        Public Overridable Function NeedsSaving() As Boolean
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            _notSaved = False
        End Sub

        Public Overridable Sub MemberCopy(ByVal obj As Object)

            'test to see if we are duplicating ourselves
            If Object.ReferenceEquals(Me, obj) Then Return

            'cast object to the correct type
            Dim s As BoundaryConditionSet = DirectCast(obj, BoundaryConditionSet)
            ' Only the key and the conditions are copied; the saved state of this object stays as
            ' it was.
            Me._key = s._key

            'copy child elements
            Me._boundaryConditions.Clear()
            For Each bc As SYMENIA.SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM In s._boundaryConditions
                ' Each condition is cloned, so the copy and the source do not share condition
                ' objects.
                Me._boundaryConditions.Add(DirectCast(bc.Clone, SYMENIA.SVSFEModels.GeneralDEF.BC_FLUX_HEAT_CHEM))
            Next

        End Sub

        Public Overridable Sub Validate()
        End Sub

    End Class

    Public Class BoundaryConditionSetByKeyComparer
        Implements IComparer
        Implements IComparer(Of BoundaryConditionSet)

        Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
            ' DirectCast throws if either argument is not a BoundaryConditionSet.
            Dim band As BoundaryConditionSet = DirectCast(a, BoundaryConditionSet)
            Dim bBand As BoundaryConditionSet = DirectCast(b, BoundaryConditionSet)
            Return Compare(band, bBand)
        End Function

        Public Function Compare(ByVal a As BoundaryConditionSet, ByVal b As BoundaryConditionSet) As Integer Implements IComparer(Of BoundaryConditionSet).Compare
            Return a.Key.CompareTo(b.Key)
        End Function

    End Class

    <Serializable()> Public Class BoundaryConditionSetList
        Inherits List(Of BoundaryConditionSet)

        ''' <summary>
        ''' Flags changes to the list itself; changes inside a set are tracked by that set.
        ''' </summary>
        Private _notSaved As Boolean = True

        Public Sub New()
        End Sub

        Public Sub New(ByVal p As BoundaryConditionSetList)
            MyBase.New()
            Me.MemberCopy(p)
        End Sub

        Public Overloads Sub Add(ByVal item As BoundaryConditionSet)
            ' The binary search is only correct while the list is sorted by key, which Add itself
            ' preserves.
            Dim i As Integer = MyBase.BinarySearch(item, New BoundaryConditionSetByKeyComparer)
            If i < 0 Then
                ' Xor -1 is the bitwise complement, which turns the negative search result into
                ' the insertion point. Example with keys 2, 5, 9: adding key 7 gives -3,
                ' complemented to 2, so the list becomes 2, 5, 7, 9.
                i = i Xor -1
            Else
                ' An existing set with the same key is replaced in place: for key 5 in 2, 5, 9 the
                ' old set at index 1 is removed and the new one goes back in at index 1.
                MyBase.RemoveAt(i)
            End If
            If i = MyBase.Count Then
                MyBase.Add(item)
            Else
                MyBase.Insert(i, item)
            End If
            _notSaved = True
        End Sub

        Public Overloads Sub AddRange(ByVal collection As System.Collections.Generic.IEnumerable(Of BoundaryConditionSet))
            ' Each set goes through Add, so the result stays sorted and a later set with a
            ' repeated key replaces the earlier one.
            For Each bcSet In collection
                Add(bcSet)
            Next
        End Sub

        ''' <summary>
        ''' Inserts at the given index without checking key order; the binary-search lookups assume
        ''' order, and SortByKey or Validate restore it.
        ''' </summary>
        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As BoundaryConditionSet)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        Public Overloads Function Remove(ByVal item As BoundaryConditionSet) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Overloads Function RemoveByKey(ByVal pointKey As Integer) As Boolean
            Dim dummy As New BoundaryConditionSet(pointKey)
            Dim i As Integer = MyBase.BinarySearch(dummy, New BoundaryConditionSetByKeyComparer)
            If i < 0 Then
                i = i Xor -1
                Return False
            Else
                Me.RemoveAt(i)
                Return True
            End If
        End Function

        Public Overloads Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        Default Public Overloads Property Item(ByVal index As Integer) As BoundaryConditionSet
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As BoundaryConditionSet)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property


        Public Overloads ReadOnly Property ItemByKey(ByVal pointKey As Integer) As BoundaryConditionSet
            Get
                ' A key that is missing is created: an empty set with that key is inserted at its
                ' sorted position through Insert, which marks the list unsaved, and then returned.
                Dim dummy As New BoundaryConditionSet(pointKey)
                Dim i As Integer = MyBase.BinarySearch(dummy, New BoundaryConditionSetByKeyComparer)
                If i < 0 Then
                    i = i Xor -1
                    Me.Insert(i, dummy)
                End If
                Return MyBase.Item(i)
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

        ''' <summary>
        ''' Sort, Reverse and the other Sort overloads can leave the list out of key order, which
        ''' the binary-search methods need.
        ''' </summary>
        Public Overloads Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal comparer As IComparer(Of BoundaryConditionSet))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of BoundaryConditionSet))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Overloads Sub Sort(ByVal comparison As Comparison(Of BoundaryConditionSet))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        Public Sub SortByKey()
            MyBase.Sort(New BoundaryConditionSetByKeyComparer)
            _notSaved = True
        End Sub

        Public Function ExistsByKey(ByVal pointKey As Integer) As Boolean
            Dim dummy As New BoundaryConditionSet(pointKey)
            Return MyBase.BinarySearch(dummy, New BoundaryConditionSetByKeyComparer) >= 0
        End Function

        Public Sub HideDefaults()
            ' Walks backwards so that removing an item does not shift the indices still to be
            ' visited.
            For i As Integer = MyBase.Count - 1 To 0 Step -1
                If MyBase.Item(i).HasDefaultSettings Then Me.RemoveAt(i)
            Next
        End Sub

        Public Overridable Function NeedsSaving() As Boolean
            ' The list needs saving if it changed itself or if any of its sets did.
            For Each BoundaryConditionSet As BoundaryConditionSet In Me
                If BoundaryConditionSet.NeedsSaving Then Return True
            Next
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            For Each BoundaryConditionSet As BoundaryConditionSet In Me
                BoundaryConditionSet.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If Object.ReferenceEquals(Me, obj) Then Return
            Dim s As BoundaryConditionSetList = DirectCast(obj, BoundaryConditionSetList)
            ' Rebuilding through Add keeps the copy sorted by key; the reference check above
            ' prevents clearing the source when copying onto itself.
            Me.Clear()
            For Each BoundaryConditionSet As BoundaryConditionSet In s
                Me.Add(New BoundaryConditionSet(BoundaryConditionSet))
            Next
        End Sub

        Public Sub Validate()
            SortByKey()
            ' After sorting, repeated keys sit next to each other, so comparing neighbours from
            ' the end keeps one set per key.
            For i As Integer = MyBase.Count - 1 To 1 Step -1
                If (MyBase.Item(i).Key = MyBase.Item(i - 1).Key) Then RemoveAt(i)
            Next
            For Each BoundaryConditionSet As BoundaryConditionSet In Me
                BoundaryConditionSet.Validate()
            Next
        End Sub

    End Class

End Namespace
