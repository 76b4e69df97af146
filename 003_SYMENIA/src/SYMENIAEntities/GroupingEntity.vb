' A folder entity that owns an `EntityCollection` of child entities. Most entity operations run
' the base implementation and then forward to the collection, skipping it when it is Nothing. Save
' state combines both: `NeedsSaving` is true if either side needs saving, and `MarkAsSaved` clears
' both. `Validate` creates an empty collection when none exists.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels

Namespace SYMENIAEntities

    <Serializable()> _
    Public Class GroupingEntity
        Inherits EntityBase

        Public Const TypeName As String = "Folder"
        Public Const TypeNamePlural As String = "Folders"

        Private _collection As EntityCollection = Nothing

        ''' <summary>
        ''' Keys of the built-in folders (as created in ModelGeometry).
        ''' </summary>
        Public Enum Groups
            EG_WaterTable = 60002
            EG_Piezometric = 60003
        End Enum

        ''' <summary>
        ''' Leaves the collection Nothing until `Validate` or the `Collection` setter provides one.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates an empty collection; the setter also marks the folder as needing saving.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal name As String)
            MyBase.New(key, name)
            Me.Collection = New EntityCollection()
        End Sub

        ''' <summary>
        ''' `MemberCopy` gives the clone its own `EntityCollection` built from this one.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim _new As New GroupingEntity
            _new.MemberCopy(Me)
            Return _new
        End Function

        ''' <summary>
        ''' Example: a folder "Water" with key 60002 and 3 children gives "Water" 60002:{ 3 nodes };
        ''' a missing or empty collection shows "Empty".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim csSummary As String = ""
            If _collection Is Nothing OrElse _collection.Count = 0 Then
                csSummary = "Empty"
            ElseIf _collection.Count = 1 Then
                csSummary = "1 node"
            Else
                csSummary = _collection.Count.ToString & " nodes"
            End If
            Return String.Format("""{0}"" {1}:{2} {3} {4}", Name, Key, "{", csSummary, "}")
        End Function

        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        ''' <summary>
        ''' Assignment always marks the folder as needing saving, even when the same collection is
        ''' set again.
        ''' </summary>
        Public Property Collection As EntityCollection
            Get
                Return _collection
            End Get
            Set(ByVal value As EntityCollection)
                _collection = value
                MarkAsNeedingSaving()
            End Set
        End Property

#Region "IEntity members"

        ''' <summary>
        ''' Rounds this entity, then every child.
        ''' </summary>
        Public Overrides Sub Round(ByVal decimalPlaces As Integer)
            MyBase.Round(decimalPlaces)
            If _collection IsNot Nothing Then
                For Each item As EntityBase In _collection
                    item.Round(decimalPlaces)
                Next
            End If
        End Sub

        Public Overrides Sub Range(ByVal minimum As Double, ByVal maximum As Double)
            MyBase.Range(minimum, maximum)
            If _collection IsNot Nothing Then
                For Each item As EntityBase In _collection
                    item.Range(minimum, maximum)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other forwarding members, it calls the collection without a Nothing check, so
        ''' the collection must exist first (keyed constructor, `Validate` or setter).
        ''' </summary>
        Public Overrides Sub UpdateContourRanges(ByVal reverseColorMap As Boolean, ByVal colorScheme As GeneralDEF.COLOR_SCHEME)
            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)
            _collection.UpdateContourRanges(reverseColorMap, colorScheme)
        End Sub

        ''' <summary>
        ''' The collection is checked first; the base result counts only when no child needs saving.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean
            If _collection IsNot Nothing AndAlso _collection.NeedsSaving Then Return True
            Return MyBase.NeedsSaving()
        End Function

        Public Overrides Sub MarkAsSaved()
            If _collection IsNot Nothing Then _collection.MarkAsSaved()
            MyBase.MarkAsSaved()
        End Sub

        Public Overrides Sub InvalidateCache()
            MyBase.InvalidateCache()

            If _collection IsNot Nothing Then
                _collection.InvalidateCache()
            End If
        End Sub

        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            If _collection IsNot Nothing Then
                _collection.RebuildGeometryCache()
            End If
        End Sub

        ''' <summary>
        ''' A missing collection is replaced by an empty one before base validation.
        ''' </summary>
        Public Overrides Sub Validate()
            If _collection IsNot Nothing Then
                _collection.Validate()
            Else
                _collection = New EntityCollection()
            End If

            MyBase.Validate()
        End Sub

        Public Overrides Sub ClearSelection(ByVal selectionMode As GeneralDEF.SelectionMode)
            MyBase.ClearSelection(selectionMode)
            If _collection IsNot Nothing Then
                _collection.ClearSelection(selectionMode)
            End If
        End Sub

        Public Overrides Sub RemoveParentInformation()
            MyBase.RemoveParentInformation()
            If _collection IsNot Nothing Then
                _collection.RemoveParentInformation()
            End If
        End Sub

        ''' <summary>
        ''' The copied folder gets a new `EntityCollection` built from the source's, so adding or
        ''' removing children in one folder leaves the other's list unchanged.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            If Not Object.ReferenceEquals(Me, entity) Then
                MyBase.MemberCopy(entity)
                Dim fe As GroupingEntity = DirectCast(entity, GroupingEntity)

                ' make a copy
                Me._collection = Nothing
                If fe._collection IsNot Nothing Then
                    Me._collection = New EntityCollection(fe._collection)
                End If
            End If
        End Sub

#End Region 'IEntity members

#Region "ITraceData members"

        ''' <summary>
        ''' Only the children's ray-trace caches are amended; the base implementation is not called.
        ''' </summary>
        Public Overrides Sub AmendRayTraceCache(Optional ByVal cpc As SYMENIAUtilities.Miscelllaneous.CalculationProgressCallback = Nothing)
            If _collection IsNot Nothing Then _collection.AmmendRayTraceCache(cpc)
        End Sub

#End Region 'ITraceData members

#Region "IEntityContainer members"

        ''' <summary>
        ''' Children are visited before the folder itself.
        ''' </summary>
        Public Overrides Sub Accept(ev As SYMENIAEntityVisitor)
            If _collection IsNot Nothing Then _collection.Accept(ev)
            MyBase.Accept(ev)
        End Sub

#End Region

    End Class

End Namespace
