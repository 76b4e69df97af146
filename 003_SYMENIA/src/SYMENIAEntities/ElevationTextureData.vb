' Builds a byte depth grid comparing a target surface with a source surface over the source node's
' bounding box. Callers set SourceKey or SourceGeometryNode, then call Recalculate. DepthTexture
' is Nothing until then and is cleared whenever either source changes.
Namespace SYMENIAEntities
<Serializable>
Public Class ElevationTextureData

    Private _sourceKey As Integer = -1
    Dim _sourceGeometryNode As GeometryNode = Nothing
    Dim _resolution As Integer = 512
    Dim _textureWidth As Integer = -1
    Dim _textureHeight As Integer = -1
    Dim _depthTexture As Byte(,)

    Public Property SourceKey As Integer
        Get
            Return _sourceKey
        End Get
        Set(value As Integer)
            If _sourceKey = value Then
                Exit Property
            End If

            _sourceKey = value
            ' A new key also drops the node, while re-setting the same key keeps both the node and
            ' the texture.
            _sourceGeometryNode = Nothing
            _depthTexture = Nothing
        End Set
    End Property

    ''' <summary>
    ''' XmlSerializer skips this, so after an XML load only SourceKey remains and the node must be
    ''' assigned again.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()>
    Public Property SourceGeometryNode As GeometryNode
        Get
            Return _sourceGeometryNode
        End Get
        Set(value As GeometryNode)
            If _sourceGeometryNode Is value Then
                Exit Property
            End If

            _sourceGeometryNode = value
            _depthTexture = Nothing
        End Set
    End Property

    Public ReadOnly Property DepthTexture As Byte(,)
        Get
            Return _depthTexture
        End Get
    End Property

    ''' <summary>
    ''' The target must not be Nothing, since its bounding box is read. With no source node the
    ''' method returns and leaves any earlier texture in place.
    ''' </summary>
    Public Sub Recalculate(target As GeometryNode)
        If _sourceGeometryNode Is Nothing Then
            Exit Sub
        End If

        ' The longer side gets _resolution cells and the shorter side is scaled to match. DeltaX
        ' 200 and DeltaY 100 give 512 by 256; equal sides fall to Else and give 512 by 512.
        If _sourceGeometryNode.BoundingBox.DeltaX > _sourceGeometryNode.BoundingBox.DeltaY Then
            _textureWidth = _resolution
            _textureHeight = _resolution * _sourceGeometryNode.BoundingBox.DeltaY / _sourceGeometryNode.BoundingBox.DeltaX
        Else
            _textureWidth = _resolution * _sourceGeometryNode.BoundingBox.DeltaX / _sourceGeometryNode.BoundingBox.DeltaY
            _textureHeight = _resolution
        End If

        Dim deltaZ = target.BoundingBox.MaxZ - _sourceGeometryNode.BoundingBox.MinZ

        ReDim _depthTexture(_textureWidth - 1, _textureHeight - 1)
        Dim currentElevation As Double
        Dim targetElevation As Double
        For ix = 0 To _textureWidth - 1
            For iy = 0 To _textureHeight - 1
                ' Each cell is sampled at its centre, hence the +0.5.
                Dim coordX = _sourceGeometryNode.BoundingBox.MinX + (ix + 0.5) * _sourceGeometryNode.BoundingBox.DeltaX / _textureWidth
                Dim coordY = _sourceGeometryNode.BoundingBox.MinY + (iy + 0.5) * _sourceGeometryNode.BoundingBox.DeltaY / _textureHeight
                currentElevation = _sourceGeometryNode.GetInterpolatedElevation(coordX, coordY, False)
                targetElevation = target.GetInterpolatedElevation(coordX, coordY, False)

                ' A missing elevation or a non-positive range gives 0. Otherwise a target at or
                ' below the source gives 255. With deltaZ 10 and the target 4 higher, the value is
                ' 255 * 0.6 = 153.
                If Double.IsNaN(currentElevation) OrElse
                    Double.IsNaN(targetElevation) OrElse
                    deltaZ <= 0 Then
                    _depthTexture(ix, iy) = 0
                Else
                    _depthTexture(ix, iy) = 255 * (1 - Math.Max(0, targetElevation - currentElevation) / deltaZ)
                End If
            Next
        Next
    End Sub

End Class
End Namespace
