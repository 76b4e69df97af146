' Holds two scene entities: a position sensor that stores time-stamped 3D samples, and a
' scatter-data geometry node that adds only type names and copy support to its base. The sensor's
' current position, last observation time and last observation value all come from the most
' recently added sample, not from the largest time. Its geometry cache is rebuilt around that
' single position, so the bounding box and selectability depend on at least one sample having been
' added. Copies go through Clone, which builds an empty instance and fills it with MemberCopy.
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAEntities

    <Serializable>
    Public Class PositionSensor
        Inherits RemoteInstrument
        Implements IDeepCopy

        Public Const TypeName As String = "Position Sensor"
        Public Const TypeNamePlural As String = "Position Sensors"

        ''' <summary>
        ''' Kept in insertion order. Position and the last-observation members read the final
        ''' element, so an older time appended afterwards still becomes the current position.
        ''' </summary>
        Public Samples As New List(Of Sample)
        Public ReadOnly Property Position As Vec3?
            Get
                ' With no samples the nullable result is empty. RebuildGeometryCache then leaves
                ' the entity unselectable, with an empty bounding box.
                If Samples.Count = 0 Then Return Nothing
                Return Samples.Last.position
            End Get
        End Property
        ''' <summary>
        ''' Informs the graphic object whether or not to draw a line between the previous value.
        ''' </summary>
        Public ShowHistoryLine As Boolean = True

        ''' <summary>
        ''' Size of displacement arrow per 1 displacement unit.
        ''' </summary>
        Public HistoryDisplayScale As Double = 1

        ''' <summary>
        ''' Days from the end that the displacement history should be painted
        ''' </summary>
        Public HistoryDisplayDays As Double = 30

        ''' <summary>
        ''' Minimum number of days since the last arrow was marked.  If this arrow is
        ''' within ArrowMinDaysDelta of the last one there will be no arrow.
        ''' </summary>
        Public ArrowMinDaysDelta As Double = 1

        Public Sub New()
        End Sub

        Public Sub New(key As Integer)
            Me.Key = key
        End Sub

        Public Sub AddSample(time As Double, position As Vec3)
            ' Appends without checking for an existing time. Callers that want unique times filter
            ' against GetExistingTimes first.
            Samples.Add(New Sample() With {.time = time, .position = position})
        End Sub

        Public Function GetPositions() As List(Of Vec3)
            ' Returns positions in sample order, with times dropped.
            Dim positions As New List(Of Vec3)
            For Each s In Samples
                positions.Add(s.position)
            Next
            Return positions
        End Function

        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()
            ' Selection is cleared and the box reset before anything is re-enabled. An entity
            ' whose samples were emptied therefore loses whole-object selection and keeps an empty
            ' box.
            DisableAllSelection()
            Me.internalBoundingBox = New BoundingBox3d()
            If Me.Position IsNot Nothing Then
                SelectionModeEnabled(SVSFEModels.GeneralDEF.SelectionMode.EntireObject) = True
                ' The box covers only the last position, not the full sample history, so drawn
                ' history lines can extend past it.
                internalBoundingBox.Combine(Me.Position)
            End If
        End Sub

        Public Overrides Function GetLastObservationTime() As Double
            ' If Samples is Nothing, the null-conditional comparison yields Nothing, which If
            ' treats as False, so NaN is returned instead of throwing.
            If Samples?.Count > 0 Then
                ' Return measurement time of last added data point
                Return Samples.Last.time
            Else
                Return Double.NaN
            End If
        End Function

        Public Overrides Function GetLastObservationValue() As String
            If Samples?.Count > 0 Then
                ' Return measurement value of last added data point
                Dim lastSample = Samples.Last()
                Return lastSample.position.ToString
            Else
                ' An empty string signals no data. A present value is the position's ToString
                ' text.
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Gets times with existing samples to facilitate import
        ''' </summary>
        Public Overrides Function GetExistingTimes() As HashSet(Of Double)
            ' Repeated times collapse to one entry. For example, samples at times 10, 10 and 12
            ' give the set {10, 12}.
            Return New HashSet(Of Double)(Me.Samples.Select(Function(s) s.time))
        End Function

#Region "Copy"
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
        Public Function DeepCopy() As Object Implements CalroTec.Extensions.CloneExtensions.IDeepCopy.DeepCopy
            ' Deep copy is the same as Clone, so it copies only what MemberCopy copies.
            Return Me.Clone()
        End Function
        Public Overrides Function Clone() As EntityBase
            Dim newEntity As New PositionSensor()
            newEntity.MemberCopy(Me)
            Return newEntity
        End Function
        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)
            Dim ent As PositionSensor = entity
            ' A new list is built so that adding or removing samples on the copy does not change
            ' the source's list. A Nothing list stays Nothing.
            Me.Samples = If(ent.Samples Is Nothing, Nothing, New List(Of Sample)(ent.Samples))
            Me.ShowHistoryLine = ent.ShowHistoryLine
            Me.HistoryDisplayScale = ent.HistoryDisplayScale
            Me.HistoryDisplayDays = ent.HistoryDisplayDays
            Me.ArrowMinDaysDelta = ent.ArrowMinDaysDelta
        End Sub
#End Region

#Region "Structures"
        ''' <summary>
        ''' Each sample is serialized under its own XML type namespace, separate from the enclosing
        ''' sensor.
        ''' </summary>
        <Serializable>
        <XmlType([Namespace]:="PointDisplacement")>
        Public Structure Sample
            Public time As Double
            Public position As Vec3
        End Structure

#End Region

    End Class

    <Serializable>
    Public Class ScatterData
        Inherits GeometryNode
        Implements IDeepCopy

        Public Const TypeName As String = "Scatter Data"
        Public Const TypeNamePlural As String = "Scatter Data"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' All geometry, including the points, is handled by the base node. This class adds no
        ''' fields of its own.
        ''' </summary>
        Public Sub New(key As Integer, name As String, dataType As GEOMETRY_DATA_TYPE, points As Polygon3d)
            MyBase.New(key, name, dataType, points)
        End Sub

        Public Overrides Function Clone() As EntityBase
            Dim newEntity As New ScatterData()
            newEntity.MemberCopy(Me)
            Return newEntity
        End Function

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return Me.Clone()
        End Function

        Public Overrides Sub RebuildGeometryCache()
            ' Only the base behaviour runs. Scatter data adds no extra cached geometry or
            ' selection handling.
            MyBase.RebuildGeometryCache()
        End Sub

        Public Overrides Sub MemberCopy(entity As EntityBase)
            ' Copying an instance onto itself is skipped, so the base MemberCopy never reads from
            ' and writes to the same object.
            If Not ReferenceEquals(Me, entity) Then
                MyBase.MemberCopy(entity)
                Dim ent As ScatterData = entity
            End If
        End Sub
    End Class

End Namespace
