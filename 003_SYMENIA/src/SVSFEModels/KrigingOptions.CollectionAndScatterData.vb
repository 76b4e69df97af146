' Keeps kriging option sets in a key-ordered list and holds scatter geometry in double- and
' single-precision forms, each object tracking whether it has unsaved changes.
' KrigingOptionsCollection inserts, replaces, finds and removes items by binary search with
' KrigingOptionsComparer, so those lookups hold only while the list stays in that order. Mutating
' members and the scatter classes' Key, Title, type and XML setters raise a private flag;
' NeedsSaving combines that flag with the children's own state, and MarkAsSaved clears both. After
' loading, Validate moves data from the legacy polygon elements into the current fields and then
' validates each polygon. OneScatterDataf can be built from a OneScatterData by converting each
' polygon to single precision.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities.Conversion

Namespace SVSFEModels

    ''' <summary>
    ''' The members below are declared Overloads, so they hide the List methods rather than override
    ''' them. A call made through a List(Of KrigingOptions) reference reaches the base method and
    ''' does not raise the unsaved flag.
    ''' </summary>
    <Serializable()> Public Class KrigingOptionsCollection : Inherits List(Of KrigingOptions)

        ''' <summary>
        ''' Starts True, so a new or copied collection reports NeedsSaving until MarkAsSaved runs.
        ''' </summary>
        Private _notSaved As Boolean = True

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds an independent copy: each item is cloned through the KrigingOptions copy
        ''' constructor and re-added through Add, so the result is in comparer order.
        ''' </summary>
        Public Sub New(ByVal c As KrigingOptionsCollection)

            MemberCopy(c)

        End Sub

        ''' <summary>
        ''' Keeps the list ordered and at most one item per comparer position. An item that compares
        ''' equal to an existing one replaces it in place instead of being added beside it.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As KrigingOptions)

            Dim index As Integer = BinarySearch(item, New KrigingOptionsComparer)

            ' A negative BinarySearch result is the bitwise complement of the insertion point.
            ' With keys 1, 3, 5, adding key 4 returns -3, Not gives 2, and the list becomes 1, 3,
            ' 4, 5; adding key 3 again returns 1, removes the old item and inserts the new one
            ' there.
            If index < 0 Then
                index = Not (index)
            Else
                MyBase.RemoveAt(index)
            End If

            MyBase.Insert(index, item)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' Appends at the end without sorting, so the key-based lookups may miss items until
        ''' SortByKey or Validate restores the order.
        ''' </summary>
        Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of KrigingOptions))

            MyBase.AddRange(collection)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' Puts the item exactly at the given index with no order check; the caller must keep the
        ''' comparer order if key lookups are still needed.
        ''' </summary>
        Public Overloads Sub Insert(ByVal index As Integer, ByVal item As KrigingOptions)

            MyBase.Insert(index, item)
            _notSaved = True

        End Sub


        ''' <summary>
        ''' The flag is raised before the removal, so it is set whether or not the item was found.
        ''' </summary>
        Public Overloads Function Remove(ByVal item As KrigingOptions) As Boolean

            _notSaved = True
            Return MyBase.Remove(item)

        End Function

        ''' <summary>
        ''' Returns False and leaves the list unchanged when no item matches. Like every key lookup
        ''' here, it relies on the list being sorted by KrigingOptionsComparer.
        ''' </summary>
        Public Function RemoveByKey(ByVal key As Integer) As Boolean

            ' The probe carries only the key and an empty name, so the comparer's view of the key
            ' alone decides the match.
            Dim search As New KrigingOptions(key, "")
            Dim index As Integer = BinarySearch(search, New KrigingOptionsComparer)

            If index < 0 Then
                index = Not (index)
                Return False
            Else
                RemoveAt(index)
                Return True
            End If

        End Function

        Public Overloads Sub RemoveAt(ByVal index As Integer)

            MyBase.RemoveAt(index)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' Assigning through the indexer replaces the item at that position with no order check and
        ''' marks the collection unsaved.
        ''' </summary>
        Default Public Overloads Property Item(ByVal index As Integer) As KrigingOptions
            Get
                Return MyBase.Item(index)
            End Get
            Set(ByVal value As KrigingOptions)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Never returns Nothing for a missing key: it inserts a new KrigingOptions with that key
        ''' and an empty name at its sorted position and returns it. Because that insert goes
        ''' through Insert, merely reading a missing key marks the collection unsaved.
        ''' </summary>
        Public ReadOnly Property ItemByKey(ByVal key As Integer) As KrigingOptions
            Get

                Dim search As New KrigingOptions(key, "")
                Dim index As Integer = BinarySearch(search, New KrigingOptionsComparer)

                If index < 0 Then
                    index = Not (index)
                    Me.Insert(index, search)
                End If

                Return MyBase.Item(index)

            End Get
        End Property

        ''' <summary>
        ''' Returns the first item whose Name equals the argument exactly, or Nothing. Unlike
        ''' ExistsByName, the argument is not trimmed first.
        ''' </summary>
        Public ReadOnly Property ItemByName(ByVal name As String) As KrigingOptions
            Get

                For Each ko As KrigingOptions In Me

                    If ko.Name = name Then
                        Return ko
                    End If

                Next

                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Reversing breaks the ascending comparer order that Add, ItemByKey, RemoveByKey and
        ''' ExistsByKey depend on.
        ''' </summary>
        Public Overloads Sub Reverse()

            MyBase.Reverse()
            _notSaved = True

        End Sub

        Public Overloads Sub Reverse(ByVal index As Integer, ByVal count As Integer)

            MyBase.Reverse(index, count)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' Sorts with KrigingOptionsComparer, which restores the order the binary searches require;
        ''' the flag is raised even if nothing moved.
        ''' </summary>
        Public Overloads Sub Sort()

            MyBase.Sort(New KrigingOptionsComparer)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' A comparer or comparison other than KrigingOptionsComparer leaves the list in an order
        ''' the key lookups cannot search reliably.
        ''' </summary>
        Public Overloads Sub Sort(ByVal comparer As IComparer(Of KrigingOptions))

            MyBase.Sort(comparer)
            _notSaved = True

        End Sub

        Public Overloads Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As IComparer(Of KrigingOptions))

            MyBase.Sort(index, count, comparer)
            _notSaved = True

        End Sub

        Public Overloads Sub Sort(ByVal comparison As Comparison(Of KrigingOptions))

            MyBase.Sort(comparison)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' Same effect as the parameterless Sort.
        ''' </summary>
        Public Sub SortByKey()

            MyBase.Sort(New KrigingOptionsComparer)
            _notSaved = True

        End Sub

        ''' <summary>
        ''' True when a binary search with KrigingOptionsComparer finds a match for a probe holding
        ''' only the key.
        ''' </summary>
        Public Function ExistsByKey(ByVal key As Integer) As Boolean

            Dim search As New KrigingOptions(key, "")
            Return BinarySearch(search, New KrigingOptionsComparer) >= 0

        End Function

        ''' <summary>
        ''' The argument is trimmed but stored names are not, so "A " finds an item named "A" while
        ''' an item named "A " is never found.
        ''' </summary>
        Public Function ExistsByName(ByVal name As String) As Boolean

            Dim searchName As String = name.Trim

            For Each ko As KrigingOptions In Me

                If ko.Name = searchName Then
                    Return True
                End If

            Next

            Return False

        End Function

        ''' <summary>
        ''' Starts the search below every possible index, so the private overload can tell whether
        ''' any name matched at all.
        ''' </summary>
        Public Function GetUniqueName(ByVal baseName As String, ByVal tag As String) As String

            Dim largestIndexSoFar As Integer = Integer.MinValue
            GetUniqueName = GetUniqueName(baseName, tag, largestIndexSoFar)

        End Function

        ''' <summary>
        ''' Scans every item's name. An exact match with baseName counts as index 0; a name made of
        ''' baseName, then tag, then an integer counts as that integer. Example with baseName "Fit"
        ''' and tag "_": no matching names returns "Fit"; only "Fit" returns "Fit_1"; "Fit" and
        ''' "Fit_4" return "Fit_5".
        ''' </summary>
        Private Function GetUniqueName(ByVal baseName As String, ByVal tag As String, ByRef highestIndexSoFar As Integer) As String

            For Each ko As KrigingOptions In Me

                Dim indx As Integer = 0
                Dim prefix As String = baseName & tag

                If ko.Name = baseName Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, 0)
                ElseIf ko.Name IsNot Nothing AndAlso ko.Name.StartsWith(prefix) AndAlso Integer.TryParse(ko.Name.Substring(prefix.Length), indx) Then
                    highestIndexSoFar = Math.Max(highestIndexSoFar, indx)
                End If

            Next

            ' Still at Integer.MinValue only when nothing matched, so the base name itself is free
            ' to use.
            If highestIndexSoFar = Integer.MinValue Then
                Return baseName
            Else
                Return String.Format("{0}{1}{2}", baseName, tag, (highestIndexSoFar + 1).ToString)
            End If

        End Function

        ''' <summary>
        ''' Returns True as soon as any item reports unsaved changes. Otherwise it returns the
        ''' collection's own flag, which covers list changes such as adds, removals and sorts.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean

            For Each ko As KrigingOptions In Me

                If ko.NeedsSaving Then
                    Return True
                End If

            Next

            Return _notSaved

        End Function

        ''' <summary>
        ''' Clears each item's state as well as the list flag, so NeedsSaving returns False
        ''' afterwards.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            For Each ko As KrigingOptions In Me
                ko.MarkAsSaved()
            Next

            _notSaved = False

        End Sub

        ''' <summary>
        ''' obj must be a non-null KrigingOptionsCollection. Passing the collection itself does
        ''' nothing; this check matters because Clear would otherwise empty the source before it is
        ''' read.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)

            If Not ReferenceEquals(Me, obj) Then

                Dim c As KrigingOptionsCollection = DirectCast(obj, KrigingOptionsCollection)
                ' Items are re-added through Add, so duplicate keys in the source collapse to the
                ' last one copied.
                Me.Clear()

                For Each ko As KrigingOptions In c
                    Me.Add(New KrigingOptions(ko))
                Next

            End If

        End Sub

        ''' <summary>
        ''' Sorts, drops items whose Key equals that of their neighbour, then validates the
        ''' remaining items. It always leaves the collection marked unsaved, because SortByKey
        ''' raises the flag.
        ''' </summary>
        Public Sub Validate()

            SortByKey()

            ' Runs backwards so each RemoveAt only shifts positions already visited. Keys 2, 2, 5:
            ' i = 2 compares 5 with 2 and keeps it, i = 1 finds 2 equal to 2 and removes it,
            ' leaving 2, 5. Only equal keys that the sort places next to each other are caught.
            For i As Integer = Count - 1 To 1 Step -1

                If Me(i).Key = Me(i - 1).Key Then
                    Me.RemoveAt(i)
                End If

            Next

            For Each ko As KrigingOptions In Me
                ko.Validate()
            Next

        End Sub

    End Class


    ''' <summary>
    ''' One titled scatter data set under an integer key, holding up to three double-precision
    ''' polygons of two, three and four components plus a type saying how the points are read.
    ''' </summary>
    <Serializable(), XmlRoot("ScatterData")> Public Class OneScatterData

        <Serializable()> Public Enum SCATTER_DATA_TYPE
            POINTS = 0
            POLYLINE = 1
            LINE_SEGMENTS = 2
            TRIANGLES = 3
        End Enum

        ''' <summary>
        ''' Starts True, so new objects, including those built by the copy constructors, report
        ''' NeedsSaving.
        ''' </summary>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' Stays at -1 unless a constructor or the Key setter supplies a key.
        ''' </summary>
        Private _key As Integer = -1
        Private _title As String = ""
        Private _scatter2 As Polygon2d = Nothing
        Private _scatter3 As Polygon3d = Nothing
        Private _scatter4 As Polygon4d = Nothing
        Private _scatterType As SCATTER_DATA_TYPE = SCATTER_DATA_TYPE.POINTS

        ''' <summary>
        ''' Filled only when the XML holds polygons in the older element format. Validate moves them
        ''' into the current fields and then sets these back to Nothing.
        ''' </summary>
        Private _scatter2Legacy As Polygon2d = Nothing
        Private _scatter3Legacy As Polygon3d = Nothing
        Private _scatter4Legacy As Polygon4d = Nothing

        Public Sub New()
        End Sub

        Public Sub New(ByVal scatterKey As Integer)

            _key = scatterKey

        End Sub

        ''' <summary>
        ''' This and the other polygon constructors keep the caller's polygon instance instead of
        ''' copying it, so later changes to that polygon show up here.
        ''' </summary>
        Public Sub New(ByVal scatterKey As Integer, ByVal data As Polygon2d)

            _key = scatterKey
            _scatter2 = data

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal data As Polygon2d)

            _key = scatterKey
            _title = title
            _scatter2 = data

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal data As Polygon3d)

            _key = scatterKey
            _scatter3 = data


        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal data As Polygon3d)

            _key = scatterKey
            _title = title
            _scatter3 = data


        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal data As Polygon4d)

            _key = scatterKey
            _scatter4 = data

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal data As Polygon4d)

            _key = scatterKey
            _title = title
            _scatter4 = data

        End Sub

        ''' <summary>
        ''' Deep-copies everything except the unsaved flag and the legacy fields.
        ''' </summary>
        Public Sub New(ByVal s As OneScatterData)

            MemberCopy(s)

        End Sub

        ''' <summary>
        ''' The key is set after MemberCopy because the copy would otherwise overwrite it with the
        ''' source's key.
        ''' </summary>
        Public Sub New(ByVal scatterKey As Integer, ByVal s As OneScatterData)

            MemberCopy(s)
            _key = scatterKey

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal s As OneScatterData)

            MemberCopy(s)
            _key = scatterKey
            _title = title

        End Sub

        ''' <summary>
        ''' The flag is raised only when the value actually changes.
        ''' </summary>
        <XmlAttribute()> Public Property Key As Integer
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

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                ' Uses VB string comparison, where Nothing equals an empty string, so switching
                ' between the two does not mark the object unsaved.
                If _title <> value Then
                    _title = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The polygon is written to XML as a single string through PolygonToString. On reading,
        ''' the string is parsed back and the object is marked unsaved until MarkAsSaved runs.
        ''' </summary>
        <XmlElement("Scatter2")> Public Property XMLScatter2 As String
            Get
                Return PolygonToString(_scatter2, -1)
            End Get
            Set(ByVal Value As String)
                _scatter2 = StringToPolygon2D(Value)
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' The serializer reads the older format through this property, one "P" element per item,
        ''' into a separate field that the current data does not use until Validate.
        ''' </summary>
        <XmlArrayItem("P")> Public Property Scatter2Legacy As Polygon2d
            Get
                Return _scatter2Legacy
            End Get
            Set(ByVal Value As Polygon2d)
                _scatter2Legacy = Value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Hidden from XML, which goes through XMLScatter2 instead. Setting it does not raise the
        ''' object's flag, so only the polygon's own NeedsSaving can report a change.
        ''' </summary>
        <XmlIgnore()> Public Property Scatter2 As Polygon2d
            Get
                Return _scatter2
            End Get
            Set(ByVal Value As Polygon2d)
                _scatter2 = Value
            End Set
        End Property

        <XmlElement("Scatter3")> Public Property XMLScatter3 As String
            Get
                Return PolygonToString(_scatter3, -1)
            End Get
            Set(ByVal Value As String)
                _scatter3 = StringToPolygon3D(Value)
                _notSaved = True
            End Set
        End Property

        <XmlArrayItem("P")> Public Property Scatter3Legacy As Polygon3d
            Get
                Return _scatter3Legacy
            End Get
            Set(ByVal Value As Polygon3d)
                _scatter3Legacy = Value
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()> Public Property Scatter3 As Polygon3d
            Get
                Return _scatter3
            End Get
            Set(ByVal Value As Polygon3d)
                _scatter3 = Value
            End Set
        End Property

        <XmlElement("Scatter4")> Public Property XMLScatter4 As String
            Get
                Return PolygonToString(_scatter4, -1)
            End Get
            Set(ByVal Value As String)
                _scatter4 = StringToPolygon4D(Value)
                _notSaved = True
            End Set
        End Property

        <XmlArrayItem("P")> Public Property Scatter4Legacy As Polygon4d
            Get
                Return _scatter4Legacy
            End Get
            Set(ByVal Value As Polygon4d)
                _scatter4Legacy = Value
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()> Public Property Scatter4 As Polygon4d
            Get
                Return _scatter4
            End Get
            Set(ByVal Value As Polygon4d)
                _scatter4 = Value
            End Set
        End Property

        ''' <summary>
        ''' Changing the type raises the flag even when the polygons are unchanged.
        ''' </summary>
        Public Property ScatterType As SCATTER_DATA_TYPE
            Get
                Return _scatterType
            End Get
            Set(ByVal value As SCATTER_DATA_TYPE)
                If _scatterType <> value Then
                    _scatterType = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Checks the polygons in order and returns True at the first one that reports changes;
        ''' with no changed polygon, the object's own flag decides.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean

            If _scatter2 IsNot Nothing AndAlso _scatter2.NeedsSaving Then
                Return True
            ElseIf _scatter3 IsNot Nothing AndAlso _scatter3.NeedsSaving Then
                Return True
            ElseIf _scatter4 IsNot Nothing AndAlso _scatter4.NeedsSaving Then
                Return True
            End If

            Return _notSaved

        End Function

        ''' <summary>
        ''' Clears the state of every polygon present as well as the object's own flag.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()

            If _scatter2 IsNot Nothing Then
                _scatter2.MarkAsSaved()
            End If

            If _scatter3 IsNot Nothing Then
                _scatter3.MarkAsSaved()
            End If

            If _scatter4 IsNot Nothing Then
                _scatter4.MarkAsSaved()
            End If

            _notSaved = False

        End Sub

        ''' <summary>
        ''' obj must be a non-null OneScatterData. Copying onto itself does nothing, because fields
        ''' are cleared to Nothing before each copy and would lose their data if source and target
        ''' were the same object.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)

            If Not ReferenceEquals(Me, obj) Then

                ' Each polygon is rebuilt through its copy constructor, so the copy shares no
                ' polygon instance with the source.
                Dim s As OneScatterData = obj
                _key = s._key
                _title = s._title

                _scatter2 = Nothing
                If s._scatter2 IsNot Nothing Then
                    _scatter2 = New Polygon2d(s._scatter2)
                End If

                _scatter3 = Nothing
                If s._scatter3 IsNot Nothing Then
                    _scatter3 = New Polygon3d(s._scatter3)
                End If

                _scatter4 = Nothing
                If s._scatter4 IsNot Nothing Then
                    _scatter4 = New Polygon4d(s._scatter4)
                End If

                _scatterType = s._scatterType

            End If

        End Sub

        ''' <summary>
        ''' Meant to run after loading. A non-empty legacy polygon takes priority over the current
        ''' field, and an empty or missing one leaves the current field unchanged. The legacy
        ''' instance itself is assigned, not copied.
        ''' </summary>
        Public Sub Validate()

            If _scatter2Legacy IsNot Nothing AndAlso _scatter2Legacy.Count > 0 Then
                _scatter2 = _scatter2Legacy
            End If

            _scatter2Legacy = Nothing

            If _scatter3Legacy IsNot Nothing AndAlso _scatter3Legacy.Count > 0 Then
                _scatter3 = _scatter3Legacy
            End If

            _scatter3Legacy = Nothing

            If _scatter4Legacy IsNot Nothing AndAlso _scatter4Legacy.Count > 0 Then
                _scatter4 = _scatter4Legacy
            End If

            _scatter4Legacy = Nothing

            ' Runs after the legacy transfer so migrated polygons are validated too.
            If _scatter2 IsNot Nothing Then
                _scatter2.Validate()
            End If

            If _scatter3 IsNot Nothing Then
                _scatter3.Validate()
            End If

            If _scatter4 IsNot Nothing Then
                _scatter4.Validate()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' Single-precision counterpart of OneScatterData with the same key, title, type, legacy and
    ''' save-tracking rules, using the Polygon2f, Polygon3f and Polygon4f types.
    ''' </summary>
    <Serializable()> Public Class OneScatterDataf

        ''' <summary>
        ''' Kept separate from OneScatterData's enum; CopyFromDouble maps between the two by numeric
        ''' value, so both must keep the same numbers.
        ''' </summary>
        <Serializable()> Public Enum SCATTER_DATA_TYPE
            POINTS = 0
            POLYLINE = 1
            LINE_SEGMENTS = 2
            TRIANGLES = 3
        End Enum

        Private _notSaved As Boolean = True

        Private _key As Integer = -1
        Private _title As String = ""
        Private _scatter2 As Polygon2f = Nothing
        Private _scatter3 As Polygon3f = Nothing
        Private _scatter4 As Polygon4f = Nothing
        Private _scatterType As SCATTER_DATA_TYPE = SCATTER_DATA_TYPE.POINTS

        Private _scatter2Legacy As Polygon2f = Nothing
        Private _scatter3Legacy As Polygon3f = Nothing
        Private _scatter4Legacy As Polygon4f = Nothing

        Public Sub New()
        End Sub

        Public Sub New(ByVal scatterKey As Integer)

            _key = scatterKey

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal data As Polygon2f)

            _key = scatterKey
            _scatter2 = data

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal data As Polygon2f)

            _key = scatterKey
            _title = title
            _scatter2 = data

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal data As Polygon3f)

            _key = scatterKey
            _scatter3 = data


        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal data As Polygon3f)

            _key = scatterKey
            _title = title
            _scatter3 = data


        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal data As Polygon4f)

            _key = scatterKey
            _scatter4 = data

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal data As Polygon4f)

            _key = scatterKey
            _title = title
            _scatter4 = data

        End Sub

        ''' <summary>
        ''' Converts from a double-precision object; the new object starts unsaved and without
        ''' legacy data.
        ''' </summary>
        Public Sub New(ByVal s As OneScatterData)

            CopyFromDouble(s)

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal s As OneScatterData)

            CopyFromDouble(s)
            _key = scatterKey

        End Sub

        Public Sub New(ByVal scatterKey As Integer, ByVal title As String, ByVal s As OneScatterData)

            CopyFromDouble(s)
            _key = scatterKey
            _title = title

        End Sub

        ''' <summary>
        ''' Copies a double-precision object by converting each polygon to single precision.
        ''' </summary>
        Private Sub CopyFromDouble(ByVal s As OneScatterData)

            ' Reads the source through its public properties, so nothing from its legacy fields is
            ' carried over.
            _key = s.Key
            _title = s.Title

            _scatter2 = Nothing
            If s.Scatter2 IsNot Nothing Then
                _scatter2 = s.Scatter2.ToPolygon2f()
            End If

            _scatter3 = Nothing
            If s.Scatter3 IsNot Nothing Then
                _scatter3 = s.Scatter3.ToPolygon3f()
            End If

            _scatter4 = Nothing
            If s.Scatter4 IsNot Nothing Then
                _scatter4 = s.Scatter4.ToPolygon4f()
            End If

            ' Goes through the integer value: TRIANGLES, 3 in the source enum, becomes the member
            ' numbered 3 in this enum.
            _scatterType = CType(CInt(s.ScatterType), SCATTER_DATA_TYPE)

        End Sub

        <XmlAttribute()> Public Property Key As Integer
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

        Public Property Title As String
            Get
                Return _title
            End Get
            Set(ByVal value As String)
                If _title <> value Then
                    _title = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same XML round trip as in OneScatterData, parsed with the single-precision string
        ''' readers.
        ''' </summary>
        <XmlElement("Scatter2")> Public Property XMLScatter2 As String
            Get
                Return PolygonToString(_scatter2, -1)
            End Get
            Set(ByVal Value As String)
                _scatter2 = StringToPolygon2F(Value)
                _notSaved = True
            End Set
        End Property

        <XmlArrayItem("P")> Public Property Scatter2Legacy As Polygon2f
            Get
                Return _scatter2Legacy
            End Get
            Set(ByVal Value As Polygon2f)
                _scatter2Legacy = Value
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()> Public Property Scatter2 As Polygon2f
            Get
                Return _scatter2
            End Get
            Set(ByVal Value As Polygon2f)
                _scatter2 = Value
            End Set
        End Property

        <XmlElement("Scatter3")> Public Property XMLScatter3 As String
            Get
                Return PolygonToString(_scatter3, -1)
            End Get
            Set(ByVal Value As String)
                _scatter3 = StringToPolygon3F(Value)
                _notSaved = True
            End Set
        End Property

        <XmlArrayItem("P")> Public Property Scatter3Legacy As Polygon3f
            Get
                Return _scatter3Legacy
            End Get
            Set(ByVal Value As Polygon3f)
                _scatter3Legacy = Value
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()> Public Property Scatter3 As Polygon3f
            Get
                Return _scatter3
            End Get
            Set(ByVal Value As Polygon3f)
                _scatter3 = Value
            End Set
        End Property

        <XmlElement("Scatter4")> Public Property XMLScatter4 As String
            Get
                Return PolygonToString(_scatter4, -1)
            End Get
            Set(ByVal Value As String)
                _scatter4 = StringToPolygon4F(Value)
                _notSaved = True
            End Set
        End Property

        <XmlArrayItem("P")> Public Property Scatter4Legacy As Polygon4f
            Get
                Return _scatter4Legacy
            End Get
            Set(ByVal Value As Polygon4f)
                _scatter4Legacy = Value
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()> Public Property Scatter4 As Polygon4f
            Get
                Return _scatter4
            End Get
            Set(ByVal Value As Polygon4f)
                _scatter4 = Value
            End Set
        End Property

        Public Property ScatterType As SCATTER_DATA_TYPE
            Get
                Return _scatterType
            End Get
            Set(ByVal value As SCATTER_DATA_TYPE)
                If _scatterType <> value Then
                    _scatterType = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same rule as OneScatterData: any changed polygon, otherwise the object's own flag.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean

            If _scatter2 IsNot Nothing AndAlso _scatter2.NeedsSaving Then
                Return True
            ElseIf _scatter3 IsNot Nothing AndAlso _scatter3.NeedsSaving Then
                Return True
            ElseIf _scatter4 IsNot Nothing AndAlso _scatter4.NeedsSaving Then
                Return True
            End If

            Return _notSaved

        End Function

        Public Overridable Sub MarkAsSaved()

            If _scatter2 IsNot Nothing Then
                _scatter2.MarkAsSaved()
            End If

            If _scatter3 IsNot Nothing Then
                _scatter3.MarkAsSaved()
            End If

            If _scatter4 IsNot Nothing Then
                _scatter4.MarkAsSaved()
            End If

            _notSaved = False

        End Sub

        ''' <summary>
        ''' obj must be a non-null OneScatterDataf; a OneScatterData has to go through the
        ''' converting constructors instead.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)

            If Not ReferenceEquals(Me, obj) Then

                Dim s As OneScatterDataf = obj
                _key = s._key
                _title = s._title

                _scatter2 = Nothing
                If s._scatter2 IsNot Nothing Then
                    _scatter2 = New Polygon2f(s._scatter2)
                End If

                _scatter3 = Nothing
                If s._scatter3 IsNot Nothing Then
                    _scatter3 = New Polygon3f(s._scatter3)
                End If

                _scatter4 = Nothing
                If s._scatter4 IsNot Nothing Then
                    _scatter4 = New Polygon4f(s._scatter4)
                End If

                _scatterType = s._scatterType

            End If

        End Sub

        ''' <summary>
        ''' Same legacy transfer and validation order as OneScatterData.Validate, applied to the
        ''' single-precision polygons.
        ''' </summary>
        Public Sub Validate()

            If _scatter2Legacy IsNot Nothing AndAlso _scatter2Legacy.Count > 0 Then
                _scatter2 = _scatter2Legacy
            End If

            _scatter2Legacy = Nothing

            If _scatter3Legacy IsNot Nothing AndAlso _scatter3Legacy.Count > 0 Then
                _scatter3 = _scatter3Legacy
            End If

            _scatter3Legacy = Nothing

            If _scatter4Legacy IsNot Nothing AndAlso _scatter4Legacy.Count > 0 Then
                _scatter4 = _scatter4Legacy
            End If

            _scatter4Legacy = Nothing

            If _scatter2 IsNot Nothing Then
                _scatter2.Validate()
            End If

            If _scatter3 IsNot Nothing Then
                _scatter3.Validate()
            End If

            If _scatter4 IsNot Nothing Then
                _scatter4.Validate()
            End If

        End Sub

    End Class

End Namespace
