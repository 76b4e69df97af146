Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry

Namespace SYMENIAEntities
    ''' <summary>
    ''' A vertical fence panel between two plan points, built through the boreholes of the model.
    ''' Written from its callers (InterpolationSkeleton, SYMENIADataSource.UpdateFencePanelReferences):
    ''' one connection line per surface (litho index) in fence coordinates, and the mapping of a
    ''' fence point back into 3D through CalroTec's FenceProjection.
    ''' </summary>
    <Serializable>
    Public Class FencePanel
        Inherits EntityBase

        Public Const TypeName As String = "Fence Panel"
        Public Const TypeNamePlural As String = "Fence Panels"

        Public StartPoint As Vec3
        Public EndPoint As Vec3
        Public Width As Double = 1

        ''' <summary>
        ''' One line per surface index; rebuilt by RebuildFenceData, not written to XML.
        ''' </summary>
        <XmlIgnore>
        Public ConnectionLines As List(Of ConnectionLine)

        <XmlIgnore>
        Private _projection As FenceProjection

        <Serializable>
        Public Class ConnectionLine
            Public SurfaceIndex As Integer
            Public Line As Polyline2
        End Class

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)
        End Sub

        ''' <summary>
        ''' Builds the fence surface from the bores (in fence order) and joins each surface's litho
        ''' points, projected onto the fence, into one connection line.
        ''' </summary>
        Public Sub RebuildFenceData(bores() As Borehole)
            _projection?.Dispose()
            _projection = New FenceProjection(StartPoint.ToVec2, EndPoint.ToVec2, Width)
            _projection.RebuildFenceData(bores)
            ConnectionLines = New List(Of ConnectionLine)
            If bores Is Nothing OrElse bores.Length < 2 Then Return
            For s = 0 To bores(0).LithoPoints.Length - 1
                Dim line As New Polyline2(bores.Length)
                For b = 0 To bores.Length - 1
                    line(b) = _projection.Project(bores(b).LithoPoints(s))
                Next
                ConnectionLines.Add(New ConnectionLine With {.SurfaceIndex = s, .Line = line})
            Next
        End Sub

        Public Function LineBySurfaceIndex(surfaceIndex As Integer) As ConnectionLine
            Return ConnectionLines.FirstOrDefault(Function(cl) cl.SurfaceIndex = surfaceIndex)
        End Function

        ''' <summary>
        ''' A point in fence coordinates (distance along the panel, elevation) back in 3D.
        ''' </summary>
        Public Function UnprojectPoint(p As Vec2) As Vec3
            If _projection Is Nothing Then _projection = New FenceProjection(StartPoint.ToVec2, EndPoint.ToVec2, Width)
            Return _projection.Unproject(p)
        End Function

        Public Overrides Function Clone() As EntityBase
            Dim rval As New FencePanel
            rval.MemberCopy(Me)
            Return rval
        End Function

        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)
            Dim f As FencePanel = entity
            StartPoint = f.StartPoint
            EndPoint = f.EndPoint
            Width = f.Width
            ConnectionLines = f.ConnectionLines
            _projection = f._projection
        End Sub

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
    End Class
End Namespace
