Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAEntities
    ''' <summary>
    ''' Holds a model slice's points, mesh indexes, point sources and contour values, together with
    ''' the node indexes it was taken from. It also tracks unsaved changes.
    ''' </summary>
    <Serializable()> _
    Public Class ModelSliceDataBlock

        ' what needs saving
        Private _notSaved As Boolean = True

        'what to show
        Private _points As Polygon3d = Nothing
        ''' <summary>
        ''' Mesh, point sources and contour values stay Nothing until they are set, and each one
        ''' reaches XML only through its string twin property.
        ''' </summary>
        Private _mesh As List(Of Integer) = Nothing
        Private _pointSources As List(Of Integer) = Nothing
        Private _contourValues As List(Of Double) = Nothing
        ''' <summary>
        ''' No XML property carries this flag, so a deserialized block keeps it False; MemberCopy is
        ''' the only path here that brings it over from another block.
        ''' </summary>
        Private _showContouring As Boolean = False

        ' where did they come from
        Private _targetNodeIndex As Integer = -1
        ''' <summary>
        ''' Both indexes stay -1 unless a constructor, their setters or MemberCopy assigns them.
        ''' </summary>
        Private _targetNodeSubIndex As Integer = -1


#Region "Constructors"
        ''' <summary>
        ''' XmlSerializer needs this parameterless constructor. Every field keeps its declared
        ''' default, including _notSaved as True, so a fresh block reports NeedsSaving until
        ''' MarkAsSaved is called.
        ''' </summary>
        Public Sub New()

        End Sub

        Public Sub New(tni As Integer)
            _targetNodeIndex = tni
        End Sub

        Public Sub New(tni As Integer, tnsi As Integer)
            _targetNodeIndex = tni
            _targetNodeSubIndex = tnsi
        End Sub

        ''' <summary>
        ''' The copy gets its own polygon and lists, but _notSaved is not copied, so the new block
        ''' starts as needing saving even when the source was marked saved.
        ''' </summary>
        Public Sub New(ByVal gndb As ModelSliceDataBlock)
            MemberCopy(gndb)
        End Sub

#End Region 'Constructors

#Region "Properties"

        ''' <summary>
        ''' Kept out of the XML directly. It is saved as text through XMLPoints.
        ''' </summary>
        <XmlIgnore()>
        Public Property Points As Polygon3d
            Get
                Return _points
            End Get
            Set(value As Polygon3d)
                _points = value
                ' Only assigning a polygon sets the flag here. Edits made inside an existing
                ' polygon are picked up through its own NeedsSaving check instead.
                _notSaved = True
            End Set
        End Property

        <XmlElement("Points")>
        Public Property XMLPoints As String
            Get
                Return Utilities.Conversion.PolygonToString(_points, -1)
            End Get
            Set(ByVal value As String)
                ' The XML setters do not touch _notSaved. Only the public setters mark a change.
                _points = Utilities.Conversion.StringToPolygon3D(value)
            End Set
        End Property

        <XmlIgnore()>
        Public Property ContourValues As List(Of Double)
            Get
                ' The stored list is returned as is, so changing it in place does not set
                ' _notSaved. Only assigning a list through the setter does, and the same holds for
                ' Mesh and PointSources.
                Return _contourValues
            End Get
            Set(value As List(Of Double))
                _contourValues = value
                _notSaved = True
            End Set
        End Property

        <XmlIgnore()>
        Public Property ShowContouring As Boolean
            Get
                Return _showContouring
            End Get
            Set(value As Boolean)
                _showContouring = value
                _notSaved = True
            End Set
        End Property

        <XmlElement("ContourValues")>
        Public Property XMLContourValues As String
            Get
                Return Utilities.Conversion.Array1DToString(_contourValues, -1)
            End Get
            Set(ByVal value As String)
                _contourValues = Utilities.Conversion.StringToList1D_Double(value)
            End Set
        End Property

        <XmlIgnore()>
        Public Property Mesh As List(Of Integer)
            Get
                Return _mesh
            End Get
            Set(value As List(Of Integer))
                _mesh = value
                _notSaved = True
            End Set
        End Property

        <XmlElement("Mesh")>
        Public Property XMLMesh As String
            Get
                Return Utilities.Conversion.Array1DToString(_mesh, -1)
            End Get
            Set(ByVal value As String)
                _mesh = Utilities.Conversion.StringToList1D_Integer(value)
            End Set
        End Property

        <XmlIgnore()>
        Public Property PointSources As List(Of Integer)
            Get
                Return _pointSources
            End Get
            Set(value As List(Of Integer))
                _pointSources = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' The element is named Sources, not PointSources, so XML read or written elsewhere must
        ''' use that name.
        ''' </summary>
        <XmlElement("Sources")>
        Public Property XMLPointSources As String
            Get
                Return Utilities.Conversion.Array1DToString(_pointSources, -1)
            End Get
            Set(ByVal value As String)
                _pointSources = Utilities.Conversion.StringToList1D_Integer(value)
            End Set
        End Property

        ''' <summary>
        ''' Unlike the lists, the indexes are serialized directly through these public properties.
        ''' Their setters therefore run during deserialization and set _notSaved, which is already
        ''' True there anyway.
        ''' </summary>
        <XmlElement("TargetNodeIndex")>
        Public Property TargetNodeIndex As Integer
            Get
                Return _targetNodeIndex
            End Get
            Set(value As Integer)
                _targetNodeIndex = value
                _notSaved = True
            End Set
        End Property

        <XmlElement("TargetNodeSubIndex")>
        Public Property TargetNodeSubIndex As Integer
            Get
                Return _targetNodeSubIndex
            End Get
            Set(value As Integer)
                _targetNodeSubIndex = value
                _notSaved = True
            End Set
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Also reports a change when the polygon itself has unsaved changes.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            ' The polygon is asked first. For example, a block whose _notSaved is False but whose
            ' polygon was edited still returns True.
            If _points IsNot Nothing AndAlso _points.NeedsSaving Then Return True

            Return _notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            ' Clears the polygon's flag as well, so NeedsSaving stays False until the next change.
            If _points IsNot Nothing Then _points.MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Points, Mesh and PointSources get new instances, so later edits to the copy do not reach
        ''' the source.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                ' DirectCast throws InvalidCastException when obj is another type. Passing Nothing
                ' yields Nothing, and the first field access below then throws
                ' NullReferenceException.
                Dim smol As ModelSliceDataBlock = DirectCast(obj, ModelSliceDataBlock)

                ' Each field is reset before its conditional copy, so a Nothing in the source
                ' leaves Nothing here and not the old value.
                _points = Nothing
                If smol._points IsNot Nothing Then _points = New Polygon3d(smol._points)

                _mesh = Nothing
                If smol._mesh IsNot Nothing Then _mesh = New List(Of Integer)(smol._mesh)

                _pointSources = Nothing
                If smol._pointSources IsNot Nothing Then _pointSources = New List(Of Integer)(smol._pointSources)

                _contourValues = Nothing
                ' ContourValues also gets a new list, so all four collections are independent of
                ' the source.
                If smol._contourValues IsNot Nothing Then _contourValues = New List(Of Double)(smol._contourValues)

                _targetNodeIndex = smol._targetNodeIndex
                _targetNodeSubIndex = smol._targetNodeSubIndex
                ' _notSaved is left untouched, so copying into an existing block neither marks it
                ' changed nor marks it saved.
                _showContouring = smol._showContouring
            End If
        End Sub

        Public Sub Validate()
            ' Only the polygon is checked. The lists and indexes are not examined, and a block
            ' without points does nothing here.
            If _points IsNot Nothing Then _points.Validate()
        End Sub

#End Region 'Methods

    End Class
End Namespace
