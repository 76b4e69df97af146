Imports System.IO
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Namespace SVSFEModels
    ''' <summary>
    ''' A saved camera preset. Rotation, translation and scale are objects that track their own
    ''' changes, so the view counts as unsaved when its own flag or any of theirs is set.
    ''' </summary>
    <Serializable>
    Public Class SYMENIADisplayView

#Region "data"
        ''' <summary>
        ''' Starts True, so a newly built or deserialized view reports NeedsSaving until MarkAsSaved
        ''' is called.
        ''' </summary>
        Private _notSaved As Boolean = True

        Private _title As String = ""
        Private _rotation As New Matrix4d
        ''' <summary>
        ''' Z translation starts at 2. The list's Validate resets it to 0 for the scene view only.
        ''' </summary>
        Private _translation As New Vector4d(0, 0, 2, 0)
        Private _scale As New Vector3d(1, 1, 1)
        Private _orthographic As Boolean = False
#End Region

        ''' <summary>
        ''' Both plain constructors set the rotation to identity. The copy constructor takes the
        ''' rotation from the source instead.
        ''' </summary>
        Public Sub New()
            _rotation.SetToIdentity()
        End Sub

        Public Sub New(ByVal title As String)
            _title = title
            _rotation.SetToIdentity()
        End Sub

        ''' <summary>
        ''' Field initializers run first, then MemberCopy replaces each member with a new copy of
        ''' the source's. The two views share no matrix or vector.
        ''' </summary>
        Public Sub New(s As SYMENIADisplayView)
            MemberCopy(s)
        End Sub

        Public Overrides Function ToString() As String
            Return ToString("F3")
        End Function

        ''' <summary>
        ''' The format applies only to the rotation. Translation and scale use their parameterless
        ''' ToString.
        ''' </summary>
        Public Overloads Function ToString(ByVal format As String) As String
            Return "{ " & _title & " " & _orthographic.ToString & " {" & _rotation.ToString(format) & "}, {" & _translation.ToString & "}, {" & _scale.ToString & "} }"
        End Function

        ''' <summary>
        ''' Uses a Y angle of -30 degrees and a Z angle of -135 degrees. For example, -30 becomes
        ''' -π/6, about -0.524 radians.
        ''' </summary>
        Public Shared Function GetRotationDefault() As Matrix3d
            Return GetRotationSpecific(-30, -135)
        End Function

        Public Shared Function GetRotationNegativeX() As Matrix3d
            Return Matrix3d.Identity
        End Function

        Public Shared Function GetRotationPositiveX() As Matrix3d
            Dim x = Matrix3d.Identity
            x.SetZRotationFromAngle(Math.PI) '180
            Return x
        End Function

        Public Shared Function GetRotationNegativeY() As Matrix3d
            Dim x = Matrix3d.Identity
            x.SetZRotationFromAngle(-Math.PI / 2) '-90
            Return x
        End Function

        Public Shared Function GetRotationPositiveY() As Matrix3d
            Dim x = Matrix3d.Identity
            x.SetZRotationFromAngle(Math.PI / 2) '90
            Return x
        End Function

        Public Shared Function GetRotationNegativeZ() As Matrix3d
            Dim x = Matrix3d.Identity
            x.SetYRotationFromAngle(Math.PI / 2) '90
            Return x
        End Function

        Public Shared Function GetRotationPositiveZ() As Matrix3d
            Dim x = Matrix3d.Identity
            x.SetYRotationFromAngle(-Math.PI / 2) '-90
            Return x
        End Function

        ''' <summary>
        ''' Angles are in degrees. Matrix products do not commute, so swapping y and z gives a
        ''' different rotation for most angle pairs.
        ''' </summary>
        Public Shared Function GetRotationSpecific(ByVal angleY As Double, ByVal angleZ As Double) As Matrix3d
            Dim y = Matrix3d.Identity
            y.SetYRotationFromAngle(angleY * Math.PI / 180)
            Dim z = Matrix3d.Identity
            z.SetZRotationFromAngle(angleZ * Math.PI / 180)
            Return y * z
        End Function


        <XmlAttribute()>
        Public Property Title As String
            Get
                Return _title
            End Get
            Set(value As String)
                ' Marks the view unsaved only on a real change, so assigning the same title leaves
                ' it clean.
                If _title <> value Then
                    _title = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Not serialized directly; XMLRotation carries it as a string. The setter marks the view
        ''' unsaved on every assignment, even of an equal matrix.
        ''' </summary>
        <XmlIgnore()>
        Public Property Rotation As Matrix4d
            Get
                Return _rotation
            End Get
            Set(value As Matrix4d)
                _rotation = value
                _notSaved = True
            End Set
        End Property

        ' for xml serialization purposes
        <XmlElement("Rotation")>
        Public Property XMLRotation As String
            Get
                ' Reads and writes Data on the existing matrix in place, so _rotation must not be
                ' Nothing when XML is loaded. The view's own flag is not touched here.
                Return _rotation.Data
            End Get
            Set(value As String)
                _rotation.Data = value
            End Set
        End Property

        Public Property Translation As Vector4d
            Get
                Return _translation
            End Get
            Set(value As Vector4d)
                _translation = value
                _notSaved = True
            End Set
        End Property

        Public Property Scale As Vector3d
            Get
                Return _scale
            End Get
            Set(value As Vector3d)
                _scale = value
                _notSaved = True
            End Set
        End Property

        Public Property Orthographic As Boolean
            Get
                Return _orthographic
            End Get
            Set(value As Boolean)
                If _orthographic <> value Then
                    _orthographic = value
                    _notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' In-place edits made through the Rotation, Translation or Scale getters bypass the
        ''' setters, so each child's flag is checked too. The null checks cover members that
        ''' MemberCopy left as Nothing.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            If _rotation IsNot Nothing AndAlso _rotation.NeedsSaving() Then Return True
            If _translation IsNot Nothing AndAlso _translation.NeedsSaving() Then Return True
            If _scale IsNot Nothing AndAlso _scale.NeedsSaving() Then Return True
            Return _notSaved
        End Function
        ''' <summary>
        ''' The children must be cleared as well. Otherwise NeedsSaving would still return True
        ''' because of them.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            If _rotation IsNot Nothing Then _rotation.MarkAsSaved()
            If _translation IsNot Nothing Then _translation.MarkAsSaved()
            If _scale IsNot Nothing Then _scale.MarkAsSaved()
            _notSaved = False
        End Sub
        ''' <summary>
        ''' obj must be an SYMENIADisplayView. Another type throws InvalidCastException on the
        ''' implicit conversion, and Nothing throws NullReferenceException on the first field read.
        ''' The unsaved flag keeps its current value.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If ReferenceEquals(Me, obj) Then Return
            Dim o As SYMENIADisplayView = obj
            _title = o._title
            ' Reset to Nothing first, so a source member that is Nothing is copied as Nothing
            ' instead of keeping the old value.
            _rotation = Nothing
            If o._rotation IsNot Nothing Then
                _rotation = New Matrix4d(o._rotation)
            End If
            _translation = Nothing
            If o._translation IsNot Nothing Then
                _translation = New Vector4d(o._translation)
            End If
            _scale = Nothing
            If o._scale IsNot Nothing Then
                _scale = New Vector3d(o._scale)
            End If
            _orthographic = o._orthographic
        End Sub

        ''' <summary>
        ''' Assumes all three members are set. One left as Nothing by MemberCopy throws
        ''' NullReferenceException.
        ''' </summary>
        Public Overridable Sub Validate()
            _rotation.Validate()
            _translation.Validate()
            _scale.Validate()
        End Sub

    End Class

    ''' <summary>
    ''' Orders views by Title with String.CompareTo, which is culture-sensitive. A Nothing view, or
    ''' a Nothing title on the left side, throws.
    ''' </summary>
    Public Class SYMENIADisplayViewByTitleComparer
        Implements IComparer, IComparer(Of SYMENIADisplayView)

        Public Function Compare(a As Object, b As Object) As Integer Implements IComparer.Compare
            Dim sa As SYMENIADisplayView = a
            Dim sb As SYMENIADisplayView = b
            Return Compare(sa, sb)
        End Function

        Public Function Compare(a As SYMENIADisplayView, b As SYMENIADisplayView) As Integer Implements IComparer(Of SYMENIADisplayView).Compare
            Return a.Title.CompareTo(b.Title)
        End Function

    End Class

    ''' <summary>
    ''' The shadowed members below set the unsaved flag. Shadows hides the base members rather than
    ''' overriding them, so the same calls made through a List(Of SYMENIADisplayView) or IList
    ''' reference run the base code and leave the flag alone.
    ''' </summary>
    <Serializable>
    Public Class SYMENIADisplayViewList
        Inherits List(Of SYMENIADisplayView)

#Region "data"
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' Search key for FindTitle. Every title lookup overwrites it before calling FindIndex.
        ''' </summary>
        Private _titleToFind As String = ""
#End Region

        Public Sub New()
        End Sub
        Public Sub New(ByVal p As SYMENIADisplayViewList)
            MemberCopy(p)
        End Sub

        ''' <summary>
        ''' Keeps titles unique. When a match exists, the new view's values are copied into the
        ''' stored instance and the passed object itself is not stored. Matching is by whole title,
        ''' ignoring case, so adding "Top" when only "Top view" exists adds a new view.
        ''' </summary>
        Public Shadows Sub Add(ByVal item As SYMENIADisplayView)
            If ExistsByTitle(item.Title) Then
                ItemByTitle(item.Title).MemberCopy(item)
            Else
                MyBase.Add(item)
            End If
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Goes through Add, so matching titles merge and the list can grow by fewer items than the
        ''' collection holds.
        ''' </summary>
        Public Shadows Sub AddRange(ByVal collection As IEnumerable(Of SYMENIADisplayView))
            For Each i In collection
                Add(i)
            Next
            _notSaved = True
        End Sub

        ''' <summary>
        ''' Unlike Add, this does no title check. Two views with matching titles can result, and
        ''' title lookups then find only the first.
        ''' </summary>
        Public Shadows Sub Insert(ByVal index As Integer, ByVal item As SYMENIADisplayView)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        Public Shadows Function Remove(ByVal item As SYMENIADisplayView) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        ''' <summary>
        ''' Removes only the first view whose title equals the given text, ignoring case.
        ''' Returns False when none matches.
        ''' </summary>
        Public Function RemoveByTitle(ByVal displayViewTitle As String) As Boolean
            _titleToFind = displayViewTitle
            Dim index As Integer = FindIndex(AddressOf FindTitle)
            If index < 0 Then
                index = index Xor &HFFFFFFFF
                Return False
            End If

            RemoveAt(index)
            Return True
        End Function
        Public Shadows Sub RemoveAt(ByVal index As Integer)
            MyBase.RemoveAt(index)
            _notSaved = True
        End Sub

        Default Public Shadows Property Item(ByVal index As Integer) As SYMENIADisplayView
            Get
                Return MyBase.Item(index)
            End Get
            Set(value As SYMENIADisplayView)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property
        ''' <summary>
        ''' Uses the same whole-title, case-insensitive match and returns the first hit in list order.
        ''' Throws InvalidDataException when nothing matches.
        ''' </summary>
        Public Overloads ReadOnly Property ItemByTitle(ByVal displayViewTitle As String) As SYMENIADisplayView
            Get
                _titleToFind = displayViewTitle
                Dim index As Integer = FindIndex(AddressOf FindTitle)
                If index < 0 Then
                    index = index Xor &HFFFFFFFF
                    Throw New InvalidDataException(String.Format("Display title {0} does not exist", displayViewTitle))
                End If
                Return MyBase.Item(index)
            End Get
        End Property

        Public Shadows Sub Reverse()
            MyBase.Reverse()
            _notSaved = True
        End Sub

        Public Shadows Sub Reverse(ByVal index As Integer, ByVal count As Integer)
            MyBase.Reverse(index, count)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' SYMENIADisplayView implements no IComparable. With two or more items the default
        ''' comparer fails and List.Sort throws InvalidOperationException. SortByTitle supplies a
        ''' comparer.
        ''' </summary>
        Public Shadows Sub Sort()
            MyBase.Sort()
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal comparer As Generic.IComparer(Of SYMENIADisplayView))
            MyBase.Sort(comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal index As Integer, ByVal count As Integer, ByVal comparer As Generic.IComparer(Of SYMENIADisplayView))
            MyBase.Sort(index, count, comparer)
            _notSaved = True
        End Sub

        Public Shadows Sub Sort(ByVal comparison As Comparison(Of SYMENIADisplayView))
            MyBase.Sort(comparison)
            _notSaved = True
        End Sub

        Public Sub SortByTitle()
            MyBase.Sort(New SYMENIADisplayViewByTitleComparer)
            _notSaved = True
        End Sub

        Public Function ExistsByTitle(ByVal displayViewTitle As String) As Boolean
            _titleToFind = displayViewTitle
            Dim index As Integer = FindIndex(AddressOf FindTitle)
            Return If(index >= 0, True, False)
        End Function

        ''' <summary>
        ''' Matches the whole title, ignoring case.
        ''' </summary>
        Private Function FindTitle(ByVal item As SYMENIADisplayView) As Boolean
            Return item.Title.Equals(_titleToFind, StringComparison.InvariantCultureIgnoreCase)
        End Function

        Public Overridable Function NeedsSaving() As Boolean
            For Each item As SYMENIADisplayView In Me
                If item.NeedsSaving() Then Return True
            Next
            Return _notSaved
        End Function
        Public Overridable Sub MarkAsSaved()
            For Each item As SYMENIADisplayView In Me
                item.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copies every source view into a new instance. Add merges matching titles, so the
        ''' copy can hold fewer views than the source. The flag becomes True once any view is added
        ''' and is unchanged for an empty source.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If ReferenceEquals(Me, obj) Then Return
            Dim o As SYMENIADisplayViewList = obj
            Me.Clear()
            For Each item As SYMENIADisplayView In o
                Me.Add(New SYMENIADisplayView(item))
            Next
        End Sub

        ''' <summary>
        ''' Items are addressed by DisplayView enum value, so each position must equal its enum
        ''' value. Any count other than NumDisplayViews discards the whole list, custom views included, and
        ''' rebuilds the standard set.
        ''' </summary>
        Public Sub Validate()
            Dim i As Integer
            If Count <> CInt(SYMENIADataSource.DisplayView.NumDisplayViews) Then
                Clear()
                For i = 0 To CInt(SYMENIADataSource.DisplayView.NumDisplayViews) - 1
                    ' Add merges matching titles, so this relies on the standard titles being
                    ' distinct. Otherwise Count ends below NumDisplayViews and the indexing
                    ' below can fail.
                    Add(New SYMENIADisplayView(SYMENIADataSource.DisplayViewToString(CType(i, SYMENIADataSource.DisplayView))))
                Next
                ' The flyby view takes the transpose of the default rotation. The plan view gets
                ' a zeroed rotation and a Z translation of 0 instead of the default 2.
                Item(CInt(SYMENIADataSource.DisplayView.XYZFlyby)).Rotation.SetRotationFrom(SYMENIADisplayView.GetRotationDefault.Transpose)
                Item(CInt(SYMENIADataSource.DisplayView.PlanView)).Rotation.SetToZero()
                Item(CInt(SYMENIADataSource.DisplayView.PlanView)).Translation.Z = 0
            End If
            ' Runs on every call, not only after a rebuild, so the plan and slice views are always forced
            ' to orthographic. The setter marks a view unsaved only when the value actually
            ' changes.
            Item(CInt(SYMENIADataSource.DisplayView.PlanView)).Orthographic = True
            Item(CInt(SYMENIADataSource.DisplayView.XZSlice)).Orthographic = True
            Item(CInt(SYMENIADataSource.DisplayView.YZSlice)).Orthographic = True
            Item(CInt(SYMENIADataSource.DisplayView.SDSlice)).Orthographic = True
            For Each view As SYMENIADisplayView In Me
                view.Validate()
            Next
        End Sub

    End Class

End Namespace
