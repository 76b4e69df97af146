' XML-serializable container for a list of OneScatterData items with change tracking. Its own
' dirty flag starts true and is set again by assigning the list or copying. Only MarkAsSaved
' clears it, and that call also marks each item saved; NeedsSaving is true if the container or any
' item is dirty.
Imports System.Xml.Serialization

Namespace SVSFEModels
<Serializable()>
<XmlRoot("SourceData")>
Public Class SourceData
    Private _notSaved As Boolean = True
    Private _scatterData As New List(Of OneScatterData)

    Public Sub New()
    End Sub

    Public Sub New(s As SourceData)
        MemberCopy(s)
    End Sub

    ''' <summary>
    ''' All the scatter data - One Scatterdata for spt and all CPTs and HCI
    ''' </summary>
    ''' <returns></returns>
    <XmlArrayItem("ScatterData")>
    Public Property AllScatterData As List(Of OneScatterData)
        Get
            Return _scatterData
        End Get
        Set(value As List(Of OneScatterData))
            _scatterData = value
            _notSaved = True
        End Set
    End Property


    Public Overridable Function NeedsSaving() As Boolean
        For Each sd In _scatterData
            If sd.NeedsSaving Then Return True
        Next
        Return _notSaved
    End Function

    Public Overridable Sub MarkAsSaved()
        For Each sd In _scatterData
            sd.MarkAsSaved()
        Next
        _notSaved = False
    End Sub


    Public Overridable Sub MemberCopy(obj As Object)
        ' Self-copy returns early; otherwise Clear would empty the very list being iterated.
        If obj Is Me Then Return
        Dim s = DirectCast(obj, SourceData)
        _scatterData.Clear()
        For Each sd In s._scatterData
            ' Wraps each source item in a new OneScatterData, so the two lists hold distinct
            ' instances.
            _scatterData.Add(New OneScatterData(sd))
        Next

        _notSaved = True
    End Sub

    Public Sub Validate()
        For Each s In _scatterData
            s.Validate()
        Next
    End Sub

End Class

End Namespace
