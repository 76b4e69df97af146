' Removes near-duplicate points from 2D and 3D polygons by indexing each kept node in a k-d tree.
' The tree is keyed on coordinates shifted to the floored bounding-box minimum and then rounded.
' Each per-dimension class routes both AddNonDuplicate and GetIndex through one private Helper.
' Helper searches for the nearest stored node and then merges with it, inserts the new node into
' both the tree and the Result polygon, or returns -1. The tree and Result share one index space,
' so nodes must be added only through Helper. The RemoveDuplicateNodes shared functions make a
' single pass over an input polygon and dispose the tree before returning Result.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
    Public Class RemoveDuplicateNodes2D
        Implements IDisposable

#Region " Private Members "
        ''' <summary>
        ''' Floored minimum X and Y from the constructor. Helper subtracts them from every node
        ''' before rounding, so the tree stores offsets from this origin rather than raw
        ''' coordinates.
        ''' </summary>
        Private _bbRoundX As Double
        Private _bbRoundY As Double
        ''' <summary>
        ''' Rounding keeps decimalPlaces + 1 digits of the shifted coordinates, and the same value
        ''' selects the tolerance taken from General.POW10M.
        ''' </summary>
        Private _decimalPlaces As Integer
        ''' <summary>
        ''' The tree payload for each inserted node is its position in _result, so the two must grow
        ''' together.
        ''' </summary>
        Private _kd As New CytaDex.IntegerKDTree2D
        Private _result As New Polygon2d
#End Region

#Region " Constructors "
        ''' <summary>
        ''' Both constructors floor the given minimum. Flooring an already floored value, as the
        ''' shared helpers pass, changes nothing; for example, minX 12.7 gives origin 12.
        ''' </summary>
        Public Sub New(minX As Double, minY As Double, decimalPlaces As Integer)
            _bbRoundX = Math.Floor(minX)
            _bbRoundY = Math.Floor(minY)
            _decimalPlaces = decimalPlaces
        End Sub

        Public Sub New(bb As BoundingBox2d, decimalPlaces As Integer)
            _bbRoundX = Math.Floor(bb.MinX)
            _bbRoundY = Math.Floor(bb.MinY)
            _decimalPlaces = decimalPlaces
        End Sub
#End Region

#Region " Methods "

        ''' <summary>
        ''' Returns the index in Result of this node, or of the stored node it merges with.
        ''' </summary>
        Public Function AddNonDuplicate(node As Vector2d) As Integer
            Return Helper(node, True)
        End Function

        ''' <summary>
        ''' Performs the same lookup without inserting, and returns -1 when Result is empty or the
        ''' nearest stored node lies beyond tolerance.
        ''' </summary>
        Public Function GetIndex(node As Vector2d) As Integer
            Return Helper(node, False)
        End Function

        Public ReadOnly Property Result As Polygon2d
            Get
                Return _result
            End Get
        End Property

        ''' <summary>
        ''' Example with origin 12 and decimalPlaces 2: X 15.4567 becomes 3.4567, which is rounded
        ''' to three digits as 3.457, and that value is searched and stored.
        ''' </summary>
        Private Function Helper(node As Vector2d, insert As Boolean) As Integer
            Dim neighbor, dup As Integer
            Dim nx, ny As Double
            Dim x As Double = Math.Round(node.X - _bbRoundX, _decimalPlaces + 1)
            Dim y As Double = Math.Round(node.Y - _bbRoundY, _decimalPlaces + 1)
            If _result.Count > 0 Then
                Dim nbExists As Boolean = _kd.FindNearest(x, y, nx, ny, neighbor)
                ' Squared distances are compared, so no square root is needed. A distance exactly
                ' equal to the tolerance counts as a duplicate because the test is strictly
                ' greater.
                If Not nbExists OrElse
                    Math.Pow(x - nx, 2) + Math.Pow(y - ny, 2) > Math.Pow(General.POW10M(_decimalPlaces), 2) Then
                    If insert Then
                        ' Taking the count before Add makes the new index equal the node's
                        ' position in _result.
                        neighbor = _result.Count
                        _kd.InsertNode(x, y, neighbor)
                        ' The original unshifted node is stored, so Result holds input coordinates
                        ' while the tree holds rounded offsets.
                        _result.Add(node)
                    Else
                        Return -1
                    End If
                End If
                dup = neighbor
            Else
                ' An empty result skips the tree search, and the first node always gets index 0.
                If insert Then
                    _kd.InsertNode(x, y, 0)
                    _result.Add(node)
                    dup = 0
                Else
                    Return -1
                End If
            End If
            Return dup
        End Function

#End Region

#Region "IDisposable Support"
        ''' <summary>
        ''' Only the tree is disposed and _result stays usable, which the shared helpers rely on
        ''' when they read Result inside Using and return it afterwards.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _kd?.Dispose()
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

    Public Class RemoveDuplicateNodes3D
        Implements IDisposable

#Region " Private Members "
        Private _bbRoundX As Double
        Private _bbRoundY As Double
        Private _bbRoundZ As Double
        Private _use3DTolerance As Boolean
        Private _decimalPlaces As Integer
        Private _kd As New CytaDex.IntegerKDTree3D
        Private _result As New Polygon3d
#End Region

#Region " Constructors "
        Public Sub New(minX As Double, minY As Double, minZ As Double, use3DTolerance As Boolean, decimalPlaces As Integer)
            _bbRoundX = Math.Floor(minX)
            _bbRoundY = Math.Floor(minY)
            _bbRoundZ = Math.Floor(minZ)
            _use3DTolerance = use3DTolerance
            _decimalPlaces = decimalPlaces
        End Sub

        Public Sub New(bb As BoundingBox3d, use3DTolerance As Boolean, decimalPlaces As Integer)
            _bbRoundX = Math.Floor(bb.MinX)
            _bbRoundY = Math.Floor(bb.MinY)
            _bbRoundZ = Math.Floor(bb.MinZ)
            _use3DTolerance = use3DTolerance
            _decimalPlaces = decimalPlaces
        End Sub
#End Region

#Region " Methods "
        Public Function AddNonDuplicate(node As Vector3d) As Integer
            Return Helper(node, True)
        End Function

        Public Function GetIndex(node As Vector3d) As Integer
            Return Helper(node, False)
        End Function

        Public ReadOnly Property Result As Polygon3d
            Get
                Return _result
            End Get
        End Property

        Private Function Helper(node As Vector3d, insert As Boolean) As Integer
            Dim neighbor, dup As Integer
            Dim nx, ny, nz As Double
            Dim x As Double = Math.Round(node.X - _bbRoundX, _decimalPlaces + 1)
            Dim y As Double = Math.Round(node.Y - _bbRoundY, _decimalPlaces + 1)
            Dim z As Double = Math.Round(node.Z - _bbRoundZ, _decimalPlaces + 1)
            If _result.Count > 0 Then
                Dim nbExists As Boolean = _kd.FindNearest(x, y, z, nx, ny, nz, neighbor)
                If nbExists Then
                    ' The Z term is added only when _use3DTolerance is set. Otherwise nodes that
                    ' differ only in Z merge, and the first one added is kept.
                    If Math.Pow(x - nx, 2) + Math.Pow(y - ny, 2) + If(_use3DTolerance, Math.Pow(z - nz, 2), 0) > Math.Pow(General.POW10M(_decimalPlaces), 2) Then
                        If insert Then
                            neighbor = _result.Count
                            _kd.InsertNode(x, y, z, neighbor)
                            _result.Add(node)
                        Else
                            Return -1
                        End If
                    End If
                End If
                dup = neighbor
            Else
                If insert Then
                    _kd.InsertNode(x, y, z, 0)
                    _result.Add(node)
                    dup = 0
                Else
                    Return -1
                End If
            End If
            Return dup
        End Function
#End Region

#Region "IDisposable Support"
        Public Sub Dispose() Implements IDisposable.Dispose
            _kd?.Dispose()
            GC.SuppressFinalize(Me)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Each shared function builds a box around the input, feeds every node through AddNonDuplicate
    ''' in order, and returns the collected Result. Within each group of close nodes, the earliest
    ''' keeps its place.
    ''' </summary>
    Public Class RemoveDuplicateNodes
        Public Shared Function NonDuplicate2D(data As Polygon2d, decimalPlaces As Integer) As Polygon2d
            Dim bb As New BoundingBox2d(data)
            Dim result As Polygon2d
            Using ndn As New RemoveDuplicateNodes2D(Math.Floor(bb.MinX), Math.Floor(bb.MinY), decimalPlaces)
                For Each node In data
                    ndn.AddNonDuplicate(node)
                Next
                result = ndn.Result
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Despite its name, this overload takes 3D polygons and passes False, so duplicates are
        ''' judged on X and Y alone while the kept nodes retain their Z.
        ''' </summary>
        Public Shared Function NonDuplicate2D(data As Polygon3d, decimalPlaces As Integer) As Polygon3d
            Dim bb As New BoundingBox3d(data)
            Dim result As Polygon3d
            Using ndn As New RemoveDuplicateNodes3D(Math.Floor(bb.MinX), Math.Floor(bb.MinY), Math.Floor(bb.MinZ), False, decimalPlaces)
                For Each node In data
                    ndn.AddNonDuplicate(node)
                Next
                result = ndn.Result
            End Using
            Return result
        End Function

        Public Shared Function NonDuplicate3D(data As Polygon3d, decimalPlaces As Integer) As Polygon3d
            Dim bb As New BoundingBox3d(data)
            Dim result As Polygon3d
            Using ndn As New RemoveDuplicateNodes3D(Math.Floor(bb.MinX), Math.Floor(bb.MinY), Math.Floor(bb.MinZ), True, decimalPlaces)
                For Each node In data
                    ndn.AddNonDuplicate(node)
                Next
                result = ndn.Result
            End Using
            Return result
        End Function
    End Class

End Namespace
