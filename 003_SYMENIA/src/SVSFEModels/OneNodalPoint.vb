' Represents a nodal point as a Vector3f that adds its own unsaved flag and NaN-initialised
' coordinate fields. Instances start unsaved: NeedsSaving reports the base state or that flag, and
' MarkAsSaved clears both. The data-source constructor copies an optional source point and then
' assigns a new Key.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry

Namespace SVSFEModels

    <Serializable()> <XmlRoot("One_Nodal_Point")>
    Public Class OneNodalPoint
        Inherits Vector3f
#Region "data"
        Private Const Tolerance As Single = 0.0001
        Private _notSaved As Boolean = True

        Public Const Default_X As Single = Single.NaN
        Public Const Default_Y As Single = Single.NaN
        Public Const Default_Z As Single = Single.NaN

        Private _x As Single = Default_X
        Private _y As Single = Default_Y
        Private _z As Single = Default_Z
#End Region

        Public Sub New()
        End Sub
        Public Sub New(ByVal n As OneNodalPoint)
            MemberCopy(n)
        End Sub
        Public Sub New(ByVal svDataSource As SYMENIAFrontEndModelSource, Optional ByVal n As OneNodalPoint = Nothing)
            If n IsNot Nothing Then MemberCopy(n)
            ' This runs after the copy, so the ID from the data source replaces any Key the copy
            ' brought over.
            Key = svDataSource.GetUniqueIndexID()
        End Sub

        Public Overrides Function NeedsSaving() As Boolean
            If MyBase.NeedsSaving() Then Return True
            Return _notSaved
        End Function
        Public Overrides Sub MarkAsSaved()
            MyBase.MarkAsSaved()
            _notSaved = False
        End Sub
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If ReferenceEquals(Me, obj) Then Return
            MyBase.MemberCopy(obj)
            ' Only the three coordinate fields are copied here, so the target keeps its own
            ' unsaved flag.
            Dim o As OneNodalPoint = obj
            _x = o._x
            _y = o._y
            _z = o._z
        End Sub

        Public Overrides Sub Validate()
            MyBase.Validate()
        End Sub

    End Class


End Namespace
