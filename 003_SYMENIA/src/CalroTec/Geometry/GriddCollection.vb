' A list of Gridd items, serialized under the root "GridList", that tracks unsaved changes at two
' levels. Add, Insert, Remove, RemoveAt and the indexer setter set a collection-level flag.
' NeedsSaving is true if that flag or any item's own flag is set, and MarkAsSaved clears both.
' Clone and the copy constructor rebuild each item through MemberCopy.
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
<Serializable>
<XmlRoot("GridList")>
Public Class GriddCollection
Inherits List(Of Gridd)
Implements ICloneable

#Region " Member Variables "
	''' <summary>
	''' Starts True, so a new collection counts as unsaved until MarkAsSaved is called.
	''' </summary>
	Private _notSaved As Boolean = True
#End Region

#Region " Constructors "
    Public Sub New()
    End Sub

	Public Sub New(c As GriddCollection)
		MemberCopy(c)
	End Sub

#End Region

#Region " Properties "
    <XmlIgnore()>
    Public ReadOnly Property MinimumThickness As Double
        Get
            ' An empty collection yields Double.MaxValue; items with 0.5 and 0.2 yield 0.2.
            Dim res = Double.MaxValue
            For Each c In Me
                If res > c.MinimumThickness Then res = c.MinimumThickness
            Next
            Return res
        End Get
    End Property
#End Region

#Region " Methods "
	Public Function Clone() As Object Implements ICloneable.Clone
		Return New GriddCollection(Me)
	End Function

	Public Overloads Sub Add(item As Gridd)
		MyBase.Add(item)
		_notSaved = True
	End Sub

	Public Overloads Sub Insert(index As Integer, item As Gridd)
		MyBase.Insert(index, item)
		_notSaved = True
	End Sub

	Public Overloads Function Remove(item As Gridd) As Boolean
		' Set before removing, so even a miss that returns False marks the collection dirty.
		_notSaved = True
		Return MyBase.Remove(item)
	End Function

	Public Overloads Sub RemoveAt(index As Integer)
		_notSaved = True
		MyBase.RemoveAt(index)
	End Sub

	Default Public Overloads Property Item(index As Integer) As Gridd
		Get
			Return MyBase.Item(index)
		End Get
		Set(value As Gridd)
			MyBase.Item(index) = value
			_notSaved = True
		End Set
	End Property

	Public Overridable Function NeedsSaving() As Boolean
		For Each entry In Me
			If entry.NeedsSaving() Then Return True
		Next
		Return _notSaved
	End Function

	Public Overridable Sub MarkAsSaved()
		For Each entry In Me
			entry.MarkAsSaved()
		Next
		_notSaved = False
	End Sub

	Public Overridable Sub MemberCopy(obj As Object)
		' Self-copy is skipped because Clear would empty the source before it is read.
		If Not ReferenceEquals(Me, obj) Then
			Dim source As GriddCollection = CType(obj, GriddCollection)
			Me.Clear()
			For Each item As Gridd In source
				' Going through Add marks the copy as unsaved.
				Me.Add(New Gridd(item))
			Next
		End If
	End Sub

    Public Sub Validate()
        Dim count = 0
        For Each item As Gridd In Me
            ' IDs become zero-based positions, so the third item gets 2, before each item
            ' validates.
            item.ID = count
            count += 1
        Next

        For Each item As Gridd In Me
            item.Validate()
        Next
    End Sub
#End Region

End Class
End Namespace
