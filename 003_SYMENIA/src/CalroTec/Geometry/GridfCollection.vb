' Keeps an ordered, XML-serializable list of Gridf items with a dirty flag that its own Add,
' Insert, Remove, RemoveAt and indexer setter turn on. NeedsSaving is true if that flag or any
' element reports unsaved changes, and MarkAsSaved clears both levels. Clone and the copy
' constructor go through MemberCopy, which copies every element.
Imports System.Xml.Serialization

Namespace CalroTec.Geometry
    <Serializable(), XmlRoot("GridList")>
    Public Class GridfCollection
        Inherits List(Of Gridf)
        Implements ICloneable

#Region "Constructors"
        Public Sub New()
        End Sub

        Public Sub New(c As GridfCollection)
            MemberCopy(c)
        End Sub

#End Region

#Region "Properties and Attributes"

#Region "Declarations"
        ''' <summary>
        ''' Starts True, so a new or copied list counts as unsaved. The shadowing members below run
        ''' only for calls made through a GridfCollection reference, not through a List(Of Gridf)
        ''' variable.
        ''' </summary>
        Private _notSaved As Boolean = True

#End Region

        ''' <summary>
        ''' An empty list returns Single.MaxValue rather than throwing.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property MinimumThickness() As Single
            Get
                Dim minThickness As Single = Single.MaxValue
                For Each g As Gridf In Me
                    If minThickness > g.MinimumThickness Then
                        minThickness = g.MinimumThickness
                    End If
                Next
                Return minThickness
            End Get
        End Property

#End Region

#Region "Methods"
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New GridfCollection(Me)
        End Function

        Public Overloads Sub Add(item As Gridf)
            MyBase.Add(item)
            _notSaved = True
        End Sub

        Public Overloads Sub Insert(index As Integer, item As Gridf)
            MyBase.Insert(index, item)
            _notSaved = True
        End Sub

        ''' <summary>
        ''' The flag is set before removing, so it turns on even when item is absent and False is
        ''' returned.
        ''' </summary>
        Public Overloads Function Remove(item As Gridf) As Boolean
            _notSaved = True
            Return MyBase.Remove(item)
        End Function

        Public Overloads Sub RemoveAt(index As Integer)
            _notSaved = True
            MyBase.RemoveAt(index)
        End Sub

        Default Public Overloads Property Item(index As Integer) As Gridf
            Get
                Return MyBase.Item(index)
            End Get
            Set(value As Gridf)
                MyBase.Item(index) = value
                _notSaved = True
            End Set
        End Property

        Public Overridable Function NeedsSaving() As Boolean
            For Each g As Gridf In Me
                If g.NeedsSaving() Then
                    Return True
                End If
            Next
            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            For Each g As Gridf In Me
                g.MarkAsSaved()
            Next
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Self-copy is skipped because Clear would empty the source before the loop read it. The
        ''' cast throws if obj is not a GridfCollection.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                Dim gList As GridfCollection = DirectCast(obj, GridfCollection)
                Clear()
                For Each g As Gridf In gList
                    Add(New Gridf(g))
                Next
            End If
        End Sub

        ''' <summary>
        ''' Two passes: every element gets its ID (0, 1, 2 …) before any element's Validate runs.
        ''' </summary>
        Public Sub Validate()
            Dim i As Integer = 0
            For Each g As Gridf In Me
                g.ID = i
                i += 1
            Next
            For Each g As Gridf In Me
                g.Validate()
            Next
        End Sub
#End Region

    End Class
End Namespace
