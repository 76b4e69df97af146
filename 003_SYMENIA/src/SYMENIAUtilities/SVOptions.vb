Imports SYMENIA.Core.DependencyManagement

Namespace SYMENIAUtilities
    <Serializable()>
    Public Class SVOptions(Of K)
        Implements IEnumerable, IEnumerator

        ''' <summary>
        ''' Holds the options in insertion order, and duplicate keys are allowed.
        ''' </summary>
        Private _itemsList As IList(Of SVOptionItem(Of K))
        ''' <summary>
        ''' Cursor used only by the manual Reset/MoveNext/Current members; -1 means before the first
        ''' item.
        ''' </summary>
        Private _index As Integer = -1

        Public Sub New()
            _itemsList = New List(Of SVOptionItem(Of K))
        End Sub

        Public Shared Function ItemType() As Type
            Return GetType(SVOptionItem(Of K))
        End Function

        ''' <summary>
        ''' Takes a selected item passed as Object and casts it back to read its key. An object that
        ''' is not SVOptionItem(Of K) raises InvalidCastException.
        ''' </summary>
        Public Shared Function ValueOfKey(selectedItem As Object) As K
            If selectedItem Is Nothing Then
                Throw New NullReferenceException("No item is selected for for key")
            End If
            Return DirectCast(selectedItem, SVOptionItem(Of K)).Key
        End Function

        Public Sub Add(ByVal key As K, ByVal msgKey As String)
            ' The stored display text is the translation of msgKey, not msgKey itself, so it
            ' reflects the language active when Add runs.
            Dim optionValue As String = GlobalSettings.Language.Translate(msgKey, Nothing, Nothing, Nothing, Nothing, Nothing)
            Dim optionItem As New SVOptionItem(Of K)(key, optionValue)
            _itemsList.Add(optionItem)
        End Sub

        Public Sub Add(ByVal key As K, ByVal msgKey As String, selected As Boolean)
            Dim optionValue As String = GlobalSettings.Language.Translate(msgKey, Nothing, Nothing, Nothing, Nothing, Nothing)
            Dim optionItem As New SVOptionItem(Of K)(key, optionValue, selected)
            _itemsList.Add(optionItem)
        End Sub

        Public Function Count() As Integer
            Return _itemsList.Count
        End Function

        ''' <summary>
        ''' Despite the name, this matches by key. Keys are compared as ToString text, and only the
        ''' first match is removed. Returning right after Remove stops the For Each before it sees
        ''' the changed list. A Nothing key throws on ToString.
        ''' </summary>
        Public Function RemoveAt(ByVal key As K) As Boolean
            For Each opt As SVOptionItem(Of K) In _itemsList
                If opt.Key.ToString() = key.ToString() Then
                    _itemsList.Remove(opt)
                    Return True
                End If
            Next
            Return False
        End Function

#Region " IEnumerable support"
        Public Sub Reset() Implements IEnumerator.Reset
            _index = -1
        End Sub

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            _index += 1
            ' Current is valid only after MoveNext has returned True. At -1 or past the end, the
            ' list indexer throws.
            Return _index < _itemsList.Count
        End Function

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return _itemsList.Item(_index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' For Each walks this copy, so it does not move _index and is not affected by items
            ' added or removed during the loop.
            Return New List(Of SVOptionItem(Of K))(_itemsList).GetEnumerator()
        End Function
#End Region

    End Class
End Namespace
