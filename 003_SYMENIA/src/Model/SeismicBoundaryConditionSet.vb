' Stores the seismic boundary conditions attached to one integer key, with XML serialization and
' change tracking. The key is -1 until it is set. _notSaved starts true and is set again by any
' key change or list replacement, until MarkAsSaved clears it; the owning list reads it through
' NeedsSaving.
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels


Namespace Model
<Serializable()>
Public Class SeismicBoundaryConditionSet
    ' Used to house boundary condition definitions
    ' for example boundary condition on a Vertex in 3D
    ' or a segment in 2D
    Private Const INVALID_KEY As Integer = -1
    Dim _notSaved As Boolean = True

    Dim _key As Integer = INVALID_KEY
    Dim _seismicBoundaryConditions As New List(Of GeneralDEF.BC_SEISMIC)

    Sub New()
    End Sub
    Sub New(ByVal pointKey As Integer)
        _key = pointKey
    End Sub
    Sub New(ByVal s As SeismicBoundaryConditionSet)
        MemberCopy(s)
    End Sub
    Sub New(ByVal pointKey As Integer, ByVal s As SeismicBoundaryConditionSet)
        MemberCopy(s)
        ' The key is assigned after copying so it overrides the key taken from s.
        _key = pointKey
    End Sub

    <XmlIgnore()>
    Property Key() As Integer
        Get
            Return _key
        End Get
        Set(ByVal Value As Integer)
            ' Only an actual change marks the set dirty, so assigning the same key again keeps a
            ' saved state.
            If _key <> Value Then
                _key = Value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlAttribute("Key")>
    Property XMLKey() As String
        Get
            If _key = INVALID_KEY Then Return Nothing
            Return _key.ToString()
        End Get
        Set(ByVal Value As String)
            Dim newKey As Integer = INVALID_KEY
            If Integer.TryParse(Value, newKey) Then
                If _key <> newKey Then
                    _key = newKey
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
    <XmlArrayItem("SeismicBoundaryCondition", GetType(GeneralDEF.BC_SEISMIC))>
    Property SeismicBoundaryConditions() As List(Of GeneralDEF.BC_SEISMIC)
        Get
            Return _seismicBoundaryConditions
        End Get
        Set(ByVal Value As List(Of GeneralDEF.BC_SEISMIC))
            ' Stores the given list itself; later edits inside that list do not mark the set
            ' dirty.
            _seismicBoundaryConditions = Value
            _notSaved = True
        End Set
    End Property

    Function HasDefaultSettings() As Boolean
        ' True only when every condition has all eight checked fields equal to 81; an empty list
        ' also counts as default.
        For Each boundaryCondition In _seismicBoundaryConditions
            If boundaryCondition.BC_X_S <> 81 OrElse
                boundaryCondition.BC_Y_S <> 81 OrElse
                boundaryCondition.BC_Z_S <> 81 OrElse
                boundaryCondition.BC_X_L <> 81 OrElse
                boundaryCondition.BC_Y_L <> 81 OrElse
                boundaryCondition.BC_Z_L <> 81 OrElse
                boundaryCondition.BC_X_P <> 81 OrElse
                boundaryCondition.BC_Y_P <> 81 Then
                Return False
            End If
        Next
        Return True
    End Function

    Function IsKeyValid() As Boolean
        Return (Not (_key = INVALID_KEY))
    End Function

    Overridable Function NeedsSaving() As Boolean
        Return _notSaved
    End Function

    Overridable Sub MarkAsSaved()
        _notSaved = False
    End Sub

    Overridable Sub MemberCopy(ByVal obj As Object) 'Supports Cloneable
        If Not Object.ReferenceEquals(Me, obj) Then
            ' Copies the key and adds a Clone of each condition rather than the same reference;
            ' this instance's dirty flag is left unchanged.
            Dim obj2copy As SeismicBoundaryConditionSet = CType(obj, SeismicBoundaryConditionSet)
            _key = obj2copy._key
            _seismicBoundaryConditions.Clear()
            For Each boundaryCondition As GeneralDEF.BC_SEISMIC In obj2copy._seismicBoundaryConditions
                _seismicBoundaryConditions.Add(boundaryCondition.Clone)
            Next
        End If
    End Sub

    Overridable Sub Validate() 'virtual
        'for overriding only 
    End Sub
End Class
End Namespace
