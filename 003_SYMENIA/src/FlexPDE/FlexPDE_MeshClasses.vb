Namespace FlexPDE
''' <summary>
''' A class that contains settings governing the creation of a mesh.
''' </summary>
''' <remarks>Currently, that consists only of a settings for the individual points.</remarks>
<Serializable()>
Public Class MeshSettings
#Region " Constructors "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Create a MeshSettings by copying all settings from the passed in MeshSettings.
    ''' </summary>
    ''' <param name="s"></param>
    ''' 
    Public Sub New(ByVal s As FlexPDE.MeshSettings)
        ' A new list is built from the source's list, so the two objects never share one list
        ' object; _notSaved is not copied and stays True.
        MemberCopy(s)
    End Sub

#End Region

#Region " Private Data "

    ''' <summary>
    ''' Starts True so a new object needs saving until MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True
    Private _allPointSettings As New PointSettingsList
#End Region

#Region " Public Properties "

    '1/23/08 - Added property.
    Public Property AllPointSettings() As PointSettingsList
        Get
            Return _allPointSettings
        End Get

        Set(ByVal value As PointSettingsList)
            _allPointSettings = value
            ' Marks the object as changed on every assignment, even of the same list. Every method
            ' dereferences the list, so it must not be set to Nothing.
            _notSaved = True
        End Set
    End Property

#End Region

#Region " Public Methods "


    ''' <summary>
    ''' Determine whether or not the PointSettings for the Point specified by the given BNIndex has a BoundaryName.
    ''' </summary>
    ''' <param name="pointBNIndex">The index of the Point specified by BNIndex that is to be tested.</param>
    ''' <returns>True if there are PointSettings specially defined for the given BNIndex and if it has a BoundaryName, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function PointHasBoundaryName(ByVal pointBNIndex As Integer) As Boolean
        ' A point with no entry in the list has no boundary name.
        If Not _allPointSettings.ExistsByKey(pointBNIndex) Then
            Return False
        Else
            Return (_allPointSettings(pointBNIndex).HasBoundaryName)
        End If
    End Function

    ''' <summary>
    ''' Determine whether or not the PointSettings for the Point specified by the given BNIndex has a default fillet radius.
    ''' </summary>
    ''' <param name="pointBNIndex">The index of the Point specified by BNIndex that is to be tested.</param>
    ''' <returns>True if there are no PointSettings specially defined for the given BNIndex or if it has a default FilletRadius, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function PointHasDefaultFilletRadius(ByVal pointBNIndex As Integer) As Boolean
        ' A point with no entry counts as having the default fillet radius.
        If Not _allPointSettings.ExistsByKey(pointBNIndex) Then
            Return True
        Else
            Return (_allPointSettings(pointBNIndex).IsDefaultFilletRadius)
        End If
    End Function

    ''' <summary>
    ''' Reset all PointSettings to have a default FilletRadius.  Individual PointSettings that have a FilletRadius set to that default value
    ''' are not reset.  A return value indicates whether or not the reset had an effect.
    ''' </summary>
    ''' <returns>True if any individual PointSettings are affected by the reset, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function ResetPointFilletRadius() As Boolean
        Dim doneSomeChange As Boolean = False
        For Each thePSs As PointSettings In _allPointSettings
            ' Or, not OrElse, so ResetFilletRadius runs on every entry; with OrElse the loop would
            ' stop resetting after the first change.
            doneSomeChange = (doneSomeChange _
                              Or thePSs.ResetFilletRadius)
        Next
        ResetPointFilletRadius = (doneSomeChange)
    End Function

    ''' <summary>
    ''' Determine whether or not the PointSettings for the Point specified by the given BNIndex has a default NodeSpacing.
    ''' </summary>
    ''' <param name="pointBNIndex">The index of the Point specified by BNIndex that is to be tested.</param>
    ''' <returns>True if there are no PointSettings specially defined for the given BNIndex or if it has a default NodeSpacing, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function PointHasDefaultNodeSpacing(ByVal pointBNIndex As Integer) As Boolean
        If Not _allPointSettings.ExistsByKey(pointBNIndex) Then
            Return True
        Else
            Return (_allPointSettings(pointBNIndex).IsDefaultNodeSpacing)
        End If
    End Function

    ''' <summary>
    ''' Reset all PointSettings to have a default NodeSpacing.  Individual PointSettings that have a NodeSpacing set to that default value
    ''' are not reset.  A return value indicates whether or not the reset had an effect.
    ''' </summary>
    ''' <returns>True if any individual PointSettings are affected by the reset, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function ResetPointNodeSpacing() As Boolean
        Dim doneSomeChange As Boolean = False
        For Each thePSs As PointSettings In _allPointSettings
            ' Or, not OrElse, so every entry is reset, not just those up to the first change.
            doneSomeChange = (doneSomeChange _
                              Or thePSs.ResetNodeSpacing)
        Next
        ResetPointNodeSpacing = (doneSomeChange)
    End Function

#End Region

#Region " IMinProtectedMembers Methods "

    Public Overridable Function NeedsSaving() As Boolean

        ' Needs saving when either the list reports changes or this object's own flag is set.
        If _allPointSettings.NeedsSaving Then
            NeedsSaving = True
        Else
            NeedsSaving = (_notSaved)
        End If

    End Function

    Public Overridable Sub MarkAsSaved()

        ' Both the list and this object are marked, so NeedsSaving then returns False until
        ' something changes.
        Call _allPointSettings.MarkAsSaved()
        _notSaved = False

    End Sub

    Public Overridable Sub MemberCopy(ByVal obj As Object)

        ' Copying onto itself is skipped.
        If Not Object.ReferenceEquals(Me, obj) Then

            ' obj must be a MeshSettings; Nothing or another type throws.
            Dim c As MeshSettings = DirectCast(obj, MeshSettings)

            _allPointSettings = New PointSettingsList(c._allPointSettings)

        End If

    End Sub

    Public Overridable Sub Validate()
        Call _allPointSettings.Validate()
    End Sub

#End Region

End Class

''' <summary>
''' A class to contain settings that govern the way mesh generation occurs for individual Point objects.
''' </summary>
<Serializable()>
Public Class PointSettings
    ' Points and lines need to have a scripted identifier in FlexPDE so the boundary names are read into
    ' FlexPDE for simulation and then exported and read into Prinotec as deisabled so we know where to add materials.

#Region " Constructors "

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Only the key is set; all other settings keep their defaults.
    ''' </summary>
    Public Sub New(ByVal pointKey As Integer)
        _key = pointKey
    End Sub

    ''' <summary>
    ''' Create a PointSettings by copying all settings from the passed in PointSettings.
    ''' </summary>
    ''' <param name="s"></param>
    ''' 
    Public Sub New(ByVal s As PointSettings)
        MemberCopy(s)
    End Sub

    ''' <summary>
    ''' Create a PointSettings by copying all settings from the passed in PointSettings and assigning the given Key to the new object.
    ''' </summary>
    ''' <param name="pointKey">The unique integer Key identifying the PointSettings among all other PointSettings in the same collection.</param>
    ''' <param name="s"></param>
    ''' 
    Public Sub New(ByVal pointKey As Integer, ByVal s As PointSettings)
        MemberCopy(s)
        ' The key is assigned after MemberCopy so the given key replaces the one copied from s.
        _key = pointKey
    End Sub

#End Region

#Region " Constants "

    ''' <summary>
    ''' -1 marks both an unset key and an unset region.
    ''' </summary>
    Private Const INVALID_KEY As Integer = -1
    Private Const DEFAULT_FILLET_RADIUS As Single = 0
    ''' <summary>
    ''' -1 marks node spacing as not set; IsDefaultNodeSpacing tests for this exact value.
    ''' </summary>
    Private Const DEFAULT_NODE_SPACING As Single = -1

#End Region

#Region " Private Data "

    Private _notSaved As Boolean = True
    Private _key As Integer = INVALID_KEY
    Private _boundaryName As String = ""
    Private _filletRadius As Single = DEFAULT_FILLET_RADIUS
    Private _nodeSpacing As Single = DEFAULT_NODE_SPACING
    Private _regionID As Integer = INVALID_KEY
#End Region

#Region " Public Properties "
    ''' <summary>
    ''' XmlSerializer skips this property; the key is written and read as the Key attribute through
    ''' XMLKey.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property Key() As Integer
        Get
            Return _key
        End Get

        Set(ByVal value As Integer)
            If _key <> value Then
                _key = value
                _notSaved = True
            End If
        End Set
    End Property

    <Xml.Serialization.XmlAttribute("Key")>
    Public Property XMLKey() As String
        Get
            ' Returning Nothing leaves the attribute out, so a PointSettings with an unset key is
            ' written without a Key attribute.
            If _key = INVALID_KEY Then
                XMLKey = Nothing
            Else
                XMLKey = _key.ToString
            End If
        End Get

        Set(ByVal value As String)
            Dim implicitKey As Integer = INVALID_KEY
            ' Text that does not parse as an integer clears the key: "12" gives 12, "abc" gives
            ' -1.
            If Integer.TryParse(value, implicitKey) Then
                If _key <> implicitKey Then
                    _key = implicitKey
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

    Public Property BoundaryName() As String
        Get
            Return _boundaryName
        End Get

        Set(ByVal value As String)
            ' The setters here mark the object as changed only when the value actually differs.
            If _boundaryName <> value Then
                _boundaryName = value
                _notSaved = True
            End If
        End Set
    End Property

    Public Property FilletRadius() As Single
        Get
            Return _filletRadius
        End Get

        Set(ByVal value As Single)
            If _filletRadius <> value Then
                _filletRadius = value
                _notSaved = True
            End If
        End Set
    End Property

    Public Property NodeSpacing() As Single
        Get
            Return _nodeSpacing
        End Get

        Set(ByVal value As Single)
            If _nodeSpacing <> value Then
                _nodeSpacing = value
                _notSaved = True
            End If
        End Set
    End Property

    Public Property RegionID() As Integer
        Get
            Return _regionID
        End Get

        Set(ByVal value As Integer)
            If _regionID <> value Then
                _regionID = value
                _notSaved = True
            End If
        End Set
    End Property

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Determine whether or not this PointSettings has a BoundaryName.
    ''' </summary>
    ''' <returns>True if there is a BoundaryName value, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function HasBoundaryName() As Boolean
        ' In Visual Basic a Nothing string equals "", so a Nothing name counts as no boundary
        ' name.
        Return (BoundaryName <> "")
    End Function

    ''' <summary>
    ''' Determine whether or not this PointSettings has the default FilletRadius.
    ''' </summary>
    ''' <returns>True if there is no FilletRadius value or if it is a default value, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function IsDefaultFilletRadius() As Boolean
        ' Exact equality, so only a radius of exactly 0 is the default.
        Return (FilletRadius = DEFAULT_FILLET_RADIUS)
    End Function

    ''' <summary>
    ''' Reset this PointSettings FilletRadius to the default value.  A return value indicates whether or not the reset had an effect.
    ''' </summary>
    ''' <returns>True if this object was affected by the reset, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function ResetFilletRadius() As Boolean
        If IsDefaultFilletRadius() Then
            Return False
        Else
            FilletRadius = DEFAULT_FILLET_RADIUS
            Return True
        End If
    End Function

    ''' <summary>
    ''' Determine whether or not this PointSettings has the default NodeSpacing.
    ''' </summary>
    ''' <returns>True if there is no NodeSpacing value or if it is a default value, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function IsDefaultNodeSpacing() As Boolean
        Return (NodeSpacing = DEFAULT_NODE_SPACING)
    End Function

    ''' <summary>
    ''' Reset this PointSettings NodeSpacing to the default value.  A return value indicates whether or not the reset had an effect.
    ''' </summary>
    ''' <returns>True if this object was affected by the reset, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function ResetNodeSpacing() As Boolean
        If IsDefaultNodeSpacing() Then
            Return False
        Else
            ' If the NodeSpacing is default then so is the RegionID.
            NodeSpacing = DEFAULT_NODE_SPACING
            ' ResetFilletRadius, unlike this, leaves RegionID as it is.
            RegionID = INVALID_KEY
            Return True
        End If
    End Function

    ''' <summary>
    ''' Determine whether or not this PointSettings has default settings for all attributes.
    ''' </summary>
    ''' <returns>True if there is default no settings, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function HasDefaultSettings() As Boolean
        ' Key and RegionID play no part in this test.
        Return (Not HasBoundaryName() _
            AndAlso IsDefaultFilletRadius() _
            AndAlso IsDefaultNodeSpacing())
    End Function

    ''' <summary>
    ''' Determine whether or not this PointSettings has a valid Key.
    ''' </summary>
    ''' <returns>True if there is a Key value that is not the default, otherwise false.</returns>
    ''' <remarks></remarks>
    Public Function IsKeyValid() As Boolean
        Return (_key <> INVALID_KEY)
    End Function

#End Region

#Region " IMinProtectedMembers Methods "

    ''' <summary>
    ''' Only this object's own flag is checked.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean

        Return (_notSaved)

    End Function

    Public Overridable Sub MarkAsSaved()

        _notSaved = False

    End Sub

    Public Overridable Sub MemberCopy(ByVal obj As Object)

        If Not Object.ReferenceEquals(Me, obj) Then

            Dim c As PointSettings = DirectCast(obj, PointSettings)

            ' The key is copied too, while _notSaved is not, so a copy keeps its own saved state.
            _key = c._key
            _boundaryName = c._boundaryName
            _filletRadius = c._filletRadius
            _nodeSpacing = c._nodeSpacing
            _regionID = c._regionID

        End If

    End Sub

    Public Overridable Sub Validate()
    End Sub

#End Region

End Class

#Region " Comparer Helpers "
''' <summary>
''' A helper class to compare two PointSettings.
''' </summary>
''' 
Public Class PointSettingsByKeyComparer
#Region " IComparer Methods "

    Implements IComparer                    ' .NET 1.1
    Implements IComparer(Of PointSettings)  ' .NET 2

    Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare

        ' Either argument must be a PointSettings; another type throws.
        Dim x As PointSettings = CType(a, PointSettings)
        Dim y As PointSettings = CType(b, PointSettings)

        Return Compare(x, y)

    End Function

    Public Function Compare(ByVal a As PointSettings, ByVal b As PointSettings) As Integer Implements IComparer(Of PointSettings).Compare

        ' Sorts by ascending key, so entries with the unset key -1 come first; a Nothing argument
        ' throws.
        Return a.Key.CompareTo(b.Key)

    End Function

#End Region
End Class
#End Region
End Namespace
