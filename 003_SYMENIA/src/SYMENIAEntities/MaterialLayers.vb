' Keeps an ordered list of named material units, plus bookkeeping for layer-order ambiguities
' keyed by a parent name. Each ambiguity lives in either the unresolved or the resolved
' dictionary, and SetResolved moves an entry from the first to the second. The XML properties
' expose both tables as Ambiguity arrays so they are written and read back with the entity.
' MemberCopy clones all of this state for Clone and DeepCopy.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Extensions
Imports System.Xml.Serialization

Namespace SYMENIAEntities
<Serializable()>
Public Class MaterialLayers
    Inherits EntityBase
    Implements SVCommon.Extensions.CloneExtensions.IDeepCopy

    Public Const TypeName As String = "Material Layers"
    Public Const TypeNamePlural As String = "Material Layers"

    Public Shared DefaultId As String = "Unknown"
    Public Shared OverburdenId As String = "Overburden"

    Public Sub New()
    End Sub

    Public Sub New(key As Integer, name As String)
        MyBase.New(key, name)
    End Sub

    Public Overrides Sub RebuildGeometryCache()
        MyBase.RebuildGeometryCache()
    End Sub

    ''' <summary>
    ''' Insertion order is kept, and AddLayer appends without checking for duplicate names.
    ''' </summary>
    Public Layers As New List(Of Unit)
    Public ValidState As Boolean = True

    Public InvalidLithos As List(Of String) = Nothing

#Region "Geology - layer ordering"
    ' To be serialized
    Private unresolvedOrders As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Maps a parent name to its chosen child order. TryResolve returns the stored list itself, so
    ''' changing that list changes this entry.
    ''' </summary>
    Private resolvedOrders As New Dictionary(Of String, List(Of String))

    ' Reset the table of unresolved order ambiguities
    Public Sub ResetUnresolved()
        unresolvedOrders.Clear()
    End Sub

    ' Store a depth ordering on a specified range to resolve an earlier ambiguity
    Public Sub SetUnresolved(parent As String, children As List(Of String))
        ' Overwrites any earlier entry for the same parent with a copy of children.
        unresolvedOrders(parent) = New List(Of String)(children)
    End Sub

    ' Get the (currently) resolved order for an ambiguous parent
    ' Null if unresolved.
    Public Function TryResolve(parent As String) As List(Of String)
        Dim prev As List(Of String) = Nothing
        resolvedOrders.TryGetValue(parent, prev)
        Return prev
    End Function

    ' Get all ambiguities available for resolution
    Public Function GetUnresolved() As Ambiguity()
        ' The Ambiguity objects wrap the stored lists without copying them.
        Return unresolvedOrders.Select(Function(kvp) New Ambiguity() With {.Parent = kvp.Key, .Children = kvp.Value}).ToArray
    End Function

    ' Get the parents whose ordering has been resolved
    Public Function GetResolved() As String()
        Return resolvedOrders.Keys.ToArray
    End Function

    ' Reset the previously resolved orderings
    Public Sub ResetResolved()
        resolvedOrders.Clear()
    End Sub

    ' Set the previous resolution for an ambiguous range (probably with the intention to use
    ' it again in the future...)
    Public Sub SetResolved(parent As String, children As List(Of String))
        ' Stores a copy and removes the parent from the unresolved table, so after this call a
        ' parent is never in both.
        resolvedOrders(parent) = New List(Of String)(children)
        If unresolvedOrders.ContainsKey(parent) Then
            unresolvedOrders.Remove(parent)
        End If
    End Sub

    Public Class Ambiguity
        Public Parent As String
        Public Children As List(Of String)
    End Class

    ''' <summary>
    ''' The setter merges into the existing table without clearing it and keeps the given lists
    ''' directly; an entry with the same parent is overwritten.
    ''' </summary>
    Public Property XMLUnresolved As Ambiguity()
        Get
            Return GetUnresolved()
        End Get
        Set
            For Each a In Value
                unresolvedOrders(a.Parent) = a.Children
            Next
        End Set
    End Property
    Public Property XMLRresolved As Ambiguity()
        Get
            Return resolvedOrders.Select(Function(kvp) New Ambiguity() With {.Parent = kvp.Key, .Children = kvp.Value}).ToArray
        End Get
        Set
            For Each a In Value
                resolvedOrders(a.Parent) = a.Children
            Next
        End Set
    End Property

#End Region


    Public Overrides ReadOnly Property EntityTypeName As String
        Get
            Return "Material Layers"
        End Get
    End Property
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
        Get
            Return "Material Layers"
        End Get
    End Property

    Public Function AddLayer(name As String, materialKey As Integer) As Unit
        Dim unit As New Unit() With {.MaterialKey = materialKey, .Name = name}
        Layers.Add(unit)
        Return unit
    End Function

    Public Function UnitByName(name As String) As Unit
        ' First throws when no layer has the name, and with duplicate names it returns the
        ' earliest one.
        Return Layers.First(Function(l) l.Name = name)
    End Function
    <Serializable()>
    Public Class Unit
        Public Name As String
        Public MaterialKey As Integer
    End Class

    ''' <summary>
    ''' The four collections are replaced through DeepClone, while ValidState is assigned directly.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
        MyBase.MemberCopy(entity)
        Dim aSource = DirectCast(entity, MaterialLayers)
        Layers = aSource.Layers.DeepClone
        ValidState = aSource.ValidState
        InvalidLithos = aSource.InvalidLithos.DeepClone
        unresolvedOrders = aSource.unresolvedOrders.DeepClone
        resolvedOrders = aSource.resolvedOrders.DeepClone
    End Sub

    Public Overrides Function Clone() As EntityBase
        Dim nObj As New MaterialLayers()
        nObj.MemberCopy(Me)
        Return nObj
    End Function
    Public Function DeepCopy() As Object Implements SVCommon.Extensions.CloneExtensions.IDeepCopy.DeepCopy
        Return Clone()
    End Function

End Class
End Namespace
