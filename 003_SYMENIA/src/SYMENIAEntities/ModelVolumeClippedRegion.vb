' Describes one XML-serialisable 2D region: an outer polygon, optional hole polygons, a point
' index map, and three indices that stay -1 until set. Every polygon or list is exposed twice: a
' typed property marked XmlIgnore for code, and a string-valued twin that the serializer reads and
' writes through the Conversion helpers. For holes, the XMLHoles setter parses the strings at once
' and also keeps the string list as pending. The next Holes read re-parses that list and clears
' it. ContainsNotInHole combines the outer polygon and the holes into a single membership test.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities

Namespace SYMENIAEntities
    <Serializable()>
    <XmlType("ClippedRegion")>
    Public Class ModelVolumeClippedRegion

        ''' <summary>
        ''' -1 until a constructor or setter assigns a value; this also holds for the other two
        ''' indices.
        ''' </summary>
        Private _volumeRegionIndex As Integer = -1
        <XmlAttribute> Public Property VolumeRegionIndex() As Integer
            Get
                Return _volumeRegionIndex
            End Get
            Set(value As Integer)
                _volumeRegionIndex = value
            End Set
        End Property

        Private _entityRegionIndex As Integer = -1
        <XmlAttribute> Public Property EntityRegionIndex() As Integer
            Get
                Return _entityRegionIndex
            End Get
            Set(value As Integer)
                _entityRegionIndex = value
            End Set
        End Property

        Private _entityRegionSubIndex As Integer = -1
        <XmlAttribute> Public Property EntityRegionSubIndex() As Integer
            Get
                Return _entityRegionSubIndex
            End Get
            Set(value As Integer)
                _entityRegionSubIndex = value
            End Set
        End Property

        Private _originalRegionPointMap As New List(Of Integer)

        <XmlIgnore>
        Public Property OriginalRegionPointMap() As List(Of Integer)
            Get
                Return _originalRegionPointMap
            End Get
            Set(value As List(Of Integer))
                _originalRegionPointMap = value
            End Set
        End Property

        ''' <summary>
        ''' Serialised as one string; the setter replaces the whole list rather than merging into
        ''' it.
        ''' </summary>
        <XmlElement("OriginalRegionPointMap")>
        Public Property XMLOriginalRegionPointMap As String
            Get
                Return Conversion.Array1DToString(_originalRegionPointMap, -1)
            End Get
            Set(value As String)
                _originalRegionPointMap = Conversion.StringToList1D_Integer(value)
            End Set
        End Property


        Private _data As New Polygon2d

        <XmlIgnore>
        Public Property Data() As Polygon2d
            Get
                Return _data
            End Get
            Set(value As Polygon2d)
                _data = value
            End Set
        End Property

        ''' <summary>
        ''' Like the point map, the polygon travels as one string and is rebuilt on set.
        ''' </summary>
        <XmlElement("Data")> Public Property XMLData As String
            Get
                Return Conversion.PolygonToString(_data, -1)
            End Get
            Set(value As String)
                _data = Conversion.StringToPolygon2D(value)
            End Set
        End Property

        Private _holes As List(Of Polygon2d)

        ' String list handed to XMLHoles, read into _holes on the next Holes access.
        Private _pendingXmlHoles As List(Of String)

        ''' <summary>
        ''' Re-parses the pending string list and then drops it, so later Holes reads return the
        ''' same objects.
        ''' </summary>
        Private Sub ApplyPendingXmlHoles()
            If _pendingXmlHoles Is Nothing Then Return
            _holes = New List(Of Polygon2d)(_pendingXmlHoles.Count)
            For Each v As String In _pendingXmlHoles
                _holes.Add(Conversion.StringToPolygon2D(v))
            Next
            _pendingXmlHoles = Nothing
        End Sub

        <XmlIgnore>
        Public Property Holes() As List(Of Polygon2d)
            Get
                ApplyPendingXmlHoles()
                Return _holes
            End Get
            Set(value As List(Of Polygon2d))
                ' Dropping the pending strings stops a later Holes read from replacing the
                ' polygons just assigned.
                _pendingXmlHoles = Nothing
                _holes = value
            End Set
        End Property

        <XmlElement("Holes")> Public Property XMLHoles As List(Of String)
            Get
                ' Pending strings go back out unchanged, so a list set from XML and not yet read
                ' round-trips as the same list object.
                If _pendingXmlHoles IsNot Nothing Then
                    Return _pendingXmlHoles
                End If
                If _holes Is Nothing Then
                    Return Nothing
                End If

                Dim holes2 As New List(Of String)
                For Each h In _holes
                    holes2.Add(Conversion.PolygonToString(h, -1))
                Next
                Return holes2
            End Get
            Set(value As List(Of String))
                If value IsNot Nothing Then
                    _holes = New List(Of Polygon2d)(value.Count)
                    For Each v As String In value
                        _holes.Add(Conversion.StringToPolygon2D(v))
                    Next
                Else
                    _holes = Nothing
                End If
                ' Keeping the list means strings added to it after this set are still parsed on
                ' the next Holes read.
                _pendingXmlHoles = value
            End Set
        End Property

        <XmlIgnore>
        Public ReadOnly Property Points3D() As Polygon3d
            Get
                ' Builds a new polygon on each call, with Z set to NaN for every point.
                Dim lst_3d As New Polygon3d(_data.Count)
                For Each c As Vector2d In _data
                    lst_3d.Add(New Vector3d(c.X, c.Y, Double.NaN))
                Next
                Return lst_3d
            End Get
        End Property

        Public Function ContainsNotInHole(x As Double, y As Double) As Boolean
            ' The outer test counts the boundary as inside. A point that PointInsidePolygon places
            ' in any hole is rejected.
            If Not _data.PointInsidePolygonIncludeBoundary(x, y) Then
                Return False
            End If
            ' Goes through Holes rather than _holes so any pending XML strings are parsed first.
            If Holes IsNot Nothing Then
                For Each c As Polygon2d In Holes
                    If c.PointInsidePolygon(x, y) Then
                        Return False
                    End If
                Next
            End If
            Return True
        End Function

        Public Sub New()

        End Sub

        Public Sub New(volumeRegionIndex As Integer, entityRegionIndex As Integer, entityRegionSubIndex As Integer, data As Polygon2d)
            ' Copies the passed polygon, so later edits by the caller do not change this region;
            ' holes start as Nothing.
            _data = New Polygon2d(data)
            _volumeRegionIndex = volumeRegionIndex
            _entityRegionIndex = entityRegionIndex
            _entityRegionSubIndex = entityRegionSubIndex
        End Sub

    End Class

End Namespace
