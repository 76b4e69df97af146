' Represents one axis-aligned box of a block model: a center, full edge lengths, a payload of type
' T and an InBounds flag. GetCorners, IsPointInside and Volume all work from Center and Size,
' taking half of Size each way from the center. GetCornerIndsOfBox returns triangle indices that
' refer to the corner order GetCorners produces.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry

Namespace Model.BlockModel
Public Class Block(Of T)
    Public Center As Vec3
    Public Size As Vec3
    Public Data As T

    Public InBounds As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies Center, Size and Data only; InBounds keeps its default False.
    ''' </summary>
    Public Sub New(other As Block(Of T))
        Center = other.Center
        Size = other.Size
        Data = other.Data
    End Sub
    ''' <summary>
    ''' Product of the full edge lengths, e.g. Size (2, 4, 6) gives 48.
    ''' </summary>
    Public Function Volume() As Double
        Return Size.X * Size.Y * Size.Z
    End Function

    ''' <summary>
    ''' Corners 0–3 lie on the min-Z face and 4–7 on the max-Z face, each going min X/min Y, max
    ''' X/min Y, max X/max Y, then min X/max Y; e.g. Center (0, 0, 0) and Size (2, 4, 6) give corner
    ''' 0 at (-1, -2, -3) and corner 6 at (1, 2, 3).
    ''' </summary>
    Public Function GetCorners() As Vec3()
        Dim halfSize As Vec3 = Size / 2
        Dim minPoint As Vec3 = Center - halfSize
        Dim maxPoint As Vec3 = Center + halfSize

        Return {
            New Vec3(minPoint.X, minPoint.Y, minPoint.Z),
            New Vec3(maxPoint.X, minPoint.Y, minPoint.Z),
            New Vec3(maxPoint.X, maxPoint.Y, minPoint.Z),
            New Vec3(minPoint.X, maxPoint.Y, minPoint.Z),
            New Vec3(minPoint.X, minPoint.Y, maxPoint.Z),
            New Vec3(maxPoint.X, minPoint.Y, maxPoint.Z),
            New Vec3(maxPoint.X, maxPoint.Y, maxPoint.Z),
            New Vec3(minPoint.X, maxPoint.Y, maxPoint.Z)
        }
    End Function

    ''' <summary>
    ''' Both tables hold 36 indices into the GetCorners order, read in threes; normalsIn only
    ''' chooses which table is returned.
    ''' </summary>
    Public Shared Function GetCornerIndsOfBox(normalsIn As Boolean) As Integer()
        Dim inds As Integer()
        If normalsIn Then
            inds = {0, 1, 3, 3, 1, 2, 0, 3, 4, 4, 3, 7, 5, 1, 0, 0, 4, 5, 2, 1, 5, 5, 6, 2, 3, 2, 6,
                    6, 7, 3, 4, 6, 5, 4, 7, 6}
        Else
            inds = {0, 1, 2, 2, 3, 0, 4, 5, 6, 6, 7, 4, 0, 3, 7, 7, 4, 0, 1, 2, 6, 6, 5, 1, 0, 1, 5,
                    5, 4, 0, 3, 2, 6, 6, 7, 3}
        End If

        Return inds
    End Function

    ''' <summary>
    ''' Bounds are inclusive, so a point on a face, edge or corner counts as inside.
    ''' </summary>
    Public Function IsPointInside(point As Vec3) As Boolean
        Dim halfSize As Vec3 = Size * 0.5
        Dim minPoint As Vec3 = Center - halfSize
        Dim maxPoint As Vec3 = Center + halfSize

        Return (point.X >= minPoint.X AndAlso point.X <= maxPoint.X) AndAlso
               (point.Y >= minPoint.Y AndAlso point.Y <= maxPoint.Y) AndAlso
               (point.Z >= minPoint.Z AndAlso point.Z <= maxPoint.Z)
    End Function

    ''' <summary>
    ''' Center is not compared, so equal blocks at different positions match; sizes match within
    ''' 0.001 per axis, and if other.Data is Nothing the Equals call throws.
    ''' </summary>
    Public Function CompareBlock(other As Block(Of T)) As Boolean
        Return other.Data.Equals(Data) AndAlso
               other.Data.Equals(Data) AndAlso
               other.Size.X.IsWithinTolerance(Size.X, 0.001) AndAlso
               other.Size.Y.IsWithinTolerance(Size.Y, 0.001) AndAlso
               other.Size.Z.IsWithinTolerance(Size.Z, 0.001) AndAlso
               InBounds = other.InBounds
    End Function

End Class
End Namespace
