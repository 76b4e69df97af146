' Stores one surface in one of several forms: a constant height, a rectilinear grid (X lines, Y
' lines and a row-major Z array), or a triangle mesh. It tracks unsaved changes and exposes string
' forms of its arrays for XML serialization. AddPolygonIntersection clips the surface against a
' polygon with the Clipper library and appends the resulting 3D triangles to a PolyData entry.
' AddGridSeparation then lowers triangle vertices and grid nodes so they stay a minimum distance
' below an upper Gridd, using the OffsetZ arrays that AddPolygonIntersection sized. Grid sizes
' (NX/NY or Grid_Xs/Grid_Ys) must be set before Z data, because Z is checked and indexed against
' nX*nY.
Option Strict On
Imports System.Xml.Serialization
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Namespace CalroTec.Geometry

#Region "Gridd Class and Subroutines"

	''' <summary>
	''' Serialized with root element "Grid". Setters that change a stored value set _notSaved;
	''' setting a property to the value it already holds leaves the flag alone.
	''' </summary>
	<Serializable(),
    XmlRoot("Grid")>
    Public Class Gridd
        ''' <summary>
        ''' Marks "no key": XMLKey writes no attribute for it and IsKeyValid reports False.
        ''' </summary>
        Private Const INVALID_KEY As Integer = -1

        ''' <summary>
        ''' Starts True, so a new or copied instance needs saving until MarkAsSaved runs.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _id As Integer = 0
        Private _key As Integer = INVALID_KEY
        ''' <summary>
        ''' Chooses the branch AddPolygonIntersection takes; only CONSTANT, DATA and MESH produce
        ''' triangles there, and only DATA gets grid offsets in AddGridSeparation.
        ''' </summary>
        Private _surfaceOption As SURFACE_DEFINITION_OPTIONS = SURFACE_DEFINITION_OPTIONS.DATA     'Surface is Constant, Relative, Data or Mesh
        Private _surfaceConstant As Double = 0.0R
        Private _modifierSurfaceRelative As Double = 0.0R
        Private _relativeSurfaceID As Integer = INVALID_KEY
        ''' <summary>
        ''' Node counts along X and Y; ReAllocateArrays keeps _valueX at nX, _valueY at nY and
        ''' _valueZ, _offsetZ and every PointMap at nX*nY.
        ''' </summary>
        Private _nX As Integer = 0
        Private _nY As Integer = 0
        Private _valueX As Double() = Nothing
        Private _valueY As Double() = Nothing
        ''' <summary>
        ''' Row-major heights: node (ix, iy) sits at nX*iy + ix, so with nX = 4 the node (1, 2) is
        ''' slot 9.
        ''' </summary>
        Private _valueZ As Double() = Nothing
        ''' <summary>
        ''' In MESH mode the vertex list; when _meshIndexes is Nothing, each three consecutive nodes
        ''' form one triangle.
        ''' </summary>
        Private _meshNodes As Polygon3d = Nothing           ' nodes
        ''' <summary>
        ''' Triplets of indexes into _meshNodes, one triplet per triangle.
        ''' </summary>
        Private _meshIndexes As List(Of Integer) = Nothing  ' triangular connectivity
        Private _meshCache As LooseQuadtree(Of Integer)
        ''' <summary>
        ''' Per-node Z offset with the same layout as _valueZ, written by AddGridSeparation and
        ''' zeroed by ClearGridSeparation.
        ''' </summary>
        Private _offsetZ As Double() = Nothing
        ''' <summary>
        ''' One entry per AddPolygonIntersection call; the methods that build triangles always write
        ''' to the last entry.
        ''' </summary>
        Private _polyData As List(Of PolyData) = New List(Of PolyData)

#Region "Constructors"

        Public Sub New()
            Return
        End Sub
        Public Sub New(ByVal key As Integer)
            Me._key = key
        End Sub
        ''' <summary>
        ''' Allocates X, Y and Z at the given sizes, all zero-filled.
        ''' </summary>
        Public Sub New(ByVal nX As Integer, ByVal nY As Integer)
            Me._nX = nX
            Me._nY = nY
            ReAllocateArrays()
        End Sub
        Public Sub New(ByVal key As Integer, ByVal nX As Integer, ByVal nY As Integer)
            Me._key = key
            Me._nX = nX
            Me._nY = nY
            ReAllocateArrays()
        End Sub
        ''' <summary>
        ''' Deep copy through MemberCopy; the new instance still counts as unsaved.
        ''' </summary>
        Public Sub New(ByVal g As Gridd)
            MemberCopy(g)
        End Sub
        ''' <summary>
        ''' Copies everything from g first, then replaces the key, so the copy can be saved under a
        ''' different key.
        ''' </summary>
        Public Sub New(ByVal key As Integer, ByVal g As Gridd)
            MemberCopy(g)
            Me._key = key
        End Sub

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Not serialized, and a change does not mark the object unsaved.
        ''' </summary>
        <XmlIgnore()>
        Public Property ID() As Integer
            Get
                Return Me._id
            End Get
            Set(value As Integer)
                If (Me._id <> value) Then
                    Me._id = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Hidden from XML because XMLKey carries the same value as a string attribute.
        ''' </summary>
        <XmlIgnore()>
        Public Property Key() As Integer
            Get
                Return Me._key
            End Get
            Set(ByVal value As Integer)
                If (Me._key <> value) Then
                    Me._key = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returning Nothing makes the serializer omit the attribute. On read, any text that is not
        ''' an integer, including a missing value, resets the key to INVALID_KEY: "abc" gives -1.
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey() As String
            Get
                If (Me._key = INVALID_KEY) Then
                    Return Nothing
                Else
                    Return Me._key.ToString()
                End If
            End Get
            Set(ByVal value As String)
                Dim parsedKey As Integer = INVALID_KEY
                If (Integer.TryParse(value, parsedKey)) Then
                    If (Me._key <> parsedKey) Then
                        Me._key = parsedKey
                        Me._notSaved = True
                    End If
                Else
                    If (Me._key <> INVALID_KEY) Then
                        Me._key = INVALID_KEY
                        Me._notSaved = True
                    End If
                End If
            End Set
        End Property

        Public Property SurfaceOption As SURFACE_DEFINITION_OPTIONS
            Get
                Return Me._surfaceOption
            End Get
            Set(ByVal value As SURFACE_DEFINITION_OPTIONS)
                If (Me._surfaceOption <> value) Then
                    Me._surfaceOption = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        Public Property SurfaceConstant() As Double
            Get
                Return Me._surfaceConstant
            End Get
            Set(ByVal value As Double)
                If (Me._surfaceConstant <> value) Then
                    Me._surfaceConstant = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        Public Property ModifierSurfaceRelative() As Double
            Get
                Return Me._modifierSurfaceRelative
            End Get
            Set(ByVal value As Double)
                If (Me._modifierSurfaceRelative <> value) Then
                    Me._modifierSurfaceRelative = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        Public Property RelativeSurfaceID() As Integer
            Get
                Return Me._relativeSurfaceID
            End Get
            Set(ByVal value As Integer)
                If (Me._relativeSurfaceID <> value) Then
                    Me._relativeSurfaceID = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Changing NX resizes the arrays with ReDim Preserve, which keeps Z values at their flat
        ''' index rather than their (ix, iy). Growing nX from 3 to 4 moves the old value of (0, 1),
        ''' slot 3, to where (3, 0) is read.
        ''' </summary>
        <XmlAttribute()>
        Public Property NX() As Integer
            Get
                Return Me._nX
            End Get
            Set(ByVal value As Integer)
                If (Me._nX <> value) Then
                    Me._nX = value
                    ReAllocateArrays()
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Same resizing rule as NX, applied to the Y count; rows keep their flat slots.
        ''' </summary>
        <XmlAttribute()>
        Public Property NY() As Integer
            Get
                Return Me._nY
            End Get
            Set(ByVal value As Integer)
                If (Me._nY <> value) Then
                    Me._nY = value
                    ReAllocateArrays()
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' String form of the X lines for XML. The setter takes nX from the parsed length, resizes
        ''' the other arrays, then replaces _valueX with the parsed array itself. A string that
        ''' parses to Nothing empties X and drops Z.
        ''' </summary>
        Public Property Grid_Xs() As String
            Get
                Return Utilities.Conversion.Array1DToString(Me._valueX, -1)
            End Get
            Set(ByVal value As String)
                ' The parsed array's length becomes the new nX, so X lines read this way decide
                ' the grid width.
                Dim doubles As Double() = Utilities.Conversion.StringToArray1D_Double(value)
                If (doubles Is Nothing) Then
                    Me._nX = 0
                Else
                    Me._nX = doubles.Length
                End If
                ReAllocateArrays()
                Me._valueX = doubles
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Throws IndexOutOfRangeException when no X array exists; an item outside the array throws
        ''' from the array access itself.
        ''' </summary>
        <XmlIgnore()>
        Public Property X(ByVal item As Integer) As Double
            Get
                If Me._valueX Is Nothing Then
                    Throw New IndexOutOfRangeException("No X data to read!")
                Else
                    Return Me._valueX(item)
                End If
            End Get
            Set(ByVal value As Double)
                If Me._valueX Is Nothing Then
                    Throw New IndexOutOfRangeException("No X array to write to!")
                Else
                    If (Me._valueX(item) <> value) Then
                        Me._valueX(item) = value
                        Me._notSaved = True
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter returns the stored array itself, so writing into it skips the _notSaved flag.
        ''' The setter resizes to value's length and copies element by element; Nothing empties X
        ''' and drops Z.
        ''' </summary>
        <XmlIgnore()>
        Public Property X() As Double()
            Get
                If Me._valueX Is Nothing Then
                    Throw New IndexOutOfRangeException("No X data to read!")
                Else
                    Return Me._valueX
                End If
            End Get
            Set(ByVal value As Double())
                If (value Is Nothing) Then
                    Me._nX = 0
                Else
                    Me._nX = value.Length
                End If
                ReAllocateArrays()
                Dim i As Integer
                For i = 0 To Me._nX - 1 Step 1
                    Me._valueX(i) = value(i)
                Next i
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' String form of the Y lines; it behaves like Grid_Xs but sets nY.
        ''' </summary>
        Public Property Grid_Ys() As String
            Get
                Return Utilities.Conversion.Array1DToString(Me._valueY, -1)
            End Get
            Set(ByVal value As String)
                Dim doubles As Double() = Utilities.Conversion.StringToArray1D_Double(value)
                If (doubles Is Nothing) Then
                    Me._nY = 0
                Else
                    Me._nY = doubles.Length
                End If
                ReAllocateArrays()
                Me._valueY = doubles
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Indexed access to one Y line, with the same throwing rules as X(item).
        ''' </summary>
        Public Property Y(ByVal item As Integer) As Double
            Get
                If Me._valueY Is Nothing Then
                    Throw New IndexOutOfRangeException("No Y data to read!")
                Else
                    Return Me._valueY(item)
                End If
            End Get
            Set(ByVal value As Double)
                If Me._valueY Is Nothing Then
                    Throw New IndexOutOfRangeException("No Y array to write!")
                Else
                    If (Me._valueY(item) <> value) Then
                        Me._valueY(item) = value
                        Me._notSaved = True
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored Y array; the setter resizes to value's length and copies it in.
        ''' </summary>
        <XmlIgnore()>
        Public Property Y() As Double()
            Get
                If Me._valueY Is Nothing Then
                    Throw New IndexOutOfRangeException("No Y data to read!")
                Else
                    Return Me._valueY
                End If
            End Get
            Set(ByVal value As Double())
                If (value Is Nothing) Then
                    Me._nY = 0
                Else
                    Me._nY = value.Length
                End If
                ReAllocateArrays()
                Dim i As Integer
                For i = 0 To Me._nY - 1 Step 1
                    Me._valueY(i) = value(i)
                Next i
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Accepts three forms: no data when the grid is empty; exactly nX*nY heights; or (height,
        ''' flag) pairs where only a flag of exactly 1.0 keeps the height and anything else stores
        ''' 0. With nX = nY = 2, an 8-value string is read as four pairs. NX and NY (or the X/Y
        ''' strings) must already be applied.
        ''' </summary>
        Public Property Grid_Zs() As String
            Get
                Return Utilities.Conversion.Array1DToString(Me._valueZ, -1)
            End Get
            Set(ByVal value As String)
                Dim doubles As Double() = Utilities.Conversion.StringToArray1D_Double(value)
                If (doubles Is Nothing) Then
                    If (Me._nX * Me._nY <> 0) Then
                        Throw New IndexOutOfRangeException("Z data does not match X / Y array!")
                    End If
                    Me._valueZ = doubles
                ElseIf (Me._nX * Me._nY = doubles.Length) Then
                    Me._valueZ = doubles
                ElseIf (Me._nX * Me._nY <= doubles.Length \ 2 OrElse Me._nX * Me._nY = doubles.Length \ 2 - 1) Then
                    For i As Integer = 0 To Me._nX * Me._nY - 1 Step 1
                        If (doubles(i * 2 + 1) = 1.0R) Then
                            Me._valueZ(i) = doubles(i * 2)
                        Else
                            Me._valueZ(i) = 0.0R
                        End If
                    Next i
                Else
                    Throw New IndexOutOfRangeException("Z data does not match X / Y array!")
                End If

                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' ix is checked only against the whole flat array, not against nX, so on a 3-wide grid
        ''' Z(3, 0) reads the same slot as Z(0, 1).
        ''' </summary>
        Public Property Z(ByVal ix As Integer, ByVal iy As Integer) As Double
            Get
                If Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z data to read!")
                Else
                    Return Me._valueZ(Me._nX * iy + ix)
                End If
            End Get
            Set(ByVal value As Double)
                If Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z array to write!")
                Else
                    If (Me._valueZ(Me._nX * iy + ix) <> value) Then
                        Me._valueZ(Me._nX * iy + ix) = value
                        Me._notSaved = True
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Returns the stored array. The setter requires exactly nX*nY values, or Nothing for an
        ''' empty grid, and copies them into the existing array.
        ''' </summary>
        <XmlIgnore()>
        Public Property Z() As Double()
            Get
                If Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z data to read!")
                Else
                    Return Me._valueZ
                End If
            End Get
            Set(ByVal value As Double())
                If (value Is Nothing) Then
                    If (Me._nX * Me._nY <> 0) Then
                        Throw New IndexOutOfRangeException("Z data does not match X / Y array!")
                    End If
                ElseIf (Me._nX * Me._nY <> value.Length) Then
                    Throw New IndexOutOfRangeException("Z data does not match X / Y array!")
                End If

                Dim i As Integer
                For i = 0 To Me._nX * Me._nY - 1 Step 1
                    Me._valueZ(i) = value(i)
                Next i
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Linear scan. NaN heights never win because comparisons with NaN are False, and an empty
        ''' array returns Double.MaxValue.
        ''' </summary>
        Public ReadOnly Property MinimumZ() As Double
            Get
                If Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z data to read!")
                Else
                    Dim smallest As Double = Double.MaxValue
                    For Each zValue As Double In Me._valueZ
                        If (smallest > zValue) Then smallest = zValue
                    Next zValue
                    Return smallest
                End If
            End Get
        End Property

        ''' <summary>
        ''' Mirror of MinimumZ; an empty array returns Double.MinValue.
        ''' </summary>
        Public ReadOnly Property MaximumZ() As Double
            Get
                If Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z data to read!")
                Else
                    Dim largest As Double = Double.MinValue
                    For Each zValue As Double In Me._valueZ
                        If (largest < zValue) Then largest = zValue
                    Next zValue
                    Return largest
                End If
            End Get
        End Property

        ''' <summary>
        ''' Builds a point from X line ix, Y line iy and the matching Z slot. The setter writes the
        ''' shared X and Y lines, so changing X moves the whole column and changing Y moves the
        ''' whole row.
        ''' </summary>
        Public Property Point(ByVal ix As Integer, ByVal iy As Integer) As Vector3d
            Get
                If Me._valueX Is Nothing Then
                    Throw New IndexOutOfRangeException("No X data to read!")
                ElseIf Me._valueY Is Nothing Then
                    Throw New IndexOutOfRangeException("No Y data to read!")
                ElseIf Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z data to read!")
                Else
                    Return New Vector3d(Me._valueX(ix), Me._valueY(iy), Me._valueZ(Me._nX * iy + ix))
                End If
            End Get
            Set(ByVal value As Vector3d)
                If Me._valueX Is Nothing Then
                    Throw New IndexOutOfRangeException("No X data to read!")
                ElseIf Me._valueY Is Nothing Then
                    Throw New IndexOutOfRangeException("No Y data to read!")
                ElseIf Me._valueZ Is Nothing Then
                    Throw New IndexOutOfRangeException("No Z data to read!")
                Else
                    If (Me._valueX(ix) <> value.X) Then
                        Me._valueX(ix) = value.X
                        Me._notSaved = True
                    End If
                    If (Me._valueY(iy) <> value.Y) Then
                        Me._valueY(iy) = value.Y
                        Me._notSaved = True
                    End If
                    If (Me._valueZ(Me._nX * iy + ix) <> value.Z) Then
                        Me._valueZ(Me._nX * iy + ix) = value.Z
                        Me._notSaved = True
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Replacing the node list always marks the object unsaved; NeedsSaving also checks the
        ''' node list's own flag.
        ''' </summary>
        Public Property MeshNodes() As Polygon3d
            Get
                Return Me._meshNodes
            End Get
            Set(value As Polygon3d)
                Me._meshNodes = value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Hidden from XML; XMLMeshIndexes carries the same data as one string.
        ''' </summary>
        <XmlIgnore()>
        Public Property MeshIndexes() As List(Of Integer)
            Get
                Return Me._meshIndexes
            End Get
            Set(value As List(Of Integer))
                Me._meshIndexes = value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' A null or empty index list serializes as Nothing, so the element is omitted. The setter
        ''' rebuilds the list from the parsed string.
        ''' </summary>
        <XmlElement("MeshIndexes")>
        Public Property XMLMeshIndexes() As String
            Get
                If (Me._meshIndexes IsNot Nothing) AndAlso (Me._meshIndexes.Count > 0) Then
                    Return Utilities.Conversion.Array1DToString(Me._meshIndexes.ToArray(), -1)
                Else
                    Return Nothing
                End If
            End Get
            Set(value As String)
                Me._meshIndexes = Utilities.Conversion.StringToList1D_Integer(value)
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Live array; callers see the offsets that AddGridSeparation writes.
        ''' </summary>
        Public ReadOnly Property TheOffsetZ() As Double()
            Get
                Return Me._offsetZ
            End Get
        End Property

        ''' <summary>
        ''' Live list of intersection results; adding entries here bypasses the OffsetZ sizing done
        ''' in AddPolygonIntersection.
        ''' </summary>
        Public ReadOnly Property ThePolyData() As List(Of PolyData)
            Get
                Return Me._polyData
            End Get
        End Property

        ''' <summary>
        ''' The box is built from this grid. The ratio multiplies back by DeltaZ, so the result
        ''' reduces to the larger of DeltaX and DeltaY over 100: DeltaX 200, DeltaY 50, DeltaZ 10
        ''' gives ratio 20 and 10*20/100 = 2. A zero DeltaZ gives 0 times infinity, which is NaN.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property MinimumThickness() As Double
            Get
                Dim xBox As BoundingBox3d = New BoundingBox3d(Me)
                Dim smaller As Double = System.Math.Max(xBox.DeltaX, xBox.DeltaY)
                Dim minimumRatio As Double = smaller / xBox.DeltaZ
                Return xBox.DeltaZ * minimumRatio / 100.0R
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Looks for X and Y lines exactly equal to x and y. The indexes are returned ByRef; a line
        ''' that is not found leaves its index at nX or nY, past the end, and the function returns
        ''' True only when both lines are found.
        ''' </summary>
        Private Function GetGridLines(ByVal x As Double, ByVal y As Double, ByRef ix As Integer, ByRef iy As Integer) As Boolean
            Dim xFound As Boolean = False
            Dim yFound As Boolean = False

            For ix = 0 To Me._nX - 1 Step 1
                If Me._valueX(ix) = x Then
                    xFound = True
                    Exit For
                End If
            Next ix

            For iy = 0 To Me._nY - 1 Step 1
                If Me._valueY(iy) = y Then
                    yFound = True
                    Exit For
                End If
            Next iy

            Return xFound And yFound
        End Function

        ''' <summary>
        ''' Inserts a vertical grid line at x, keeping X ascending. Heights come from z(j) for each
        ''' row it covers, and are linearly interpolated or extrapolated for the other rows. An
        ''' existing line at exactly x makes this a no-op. The grid needs at least two X lines.
        ''' </summary>
        Public Sub InsertGridLineX(ByVal x As Double, ByVal z As Double())
            Dim index As Integer = Me._nX
            For i As Integer = 0 To Me._nX - 1 Step 1
                ' The first X greater than x is the insert position; if none is greater, index
                ' stays nX and the line is appended.
                If (Me._valueX(i) > x) Then
                    index = i
                    Exit For
                ElseIf (Me._valueX(i) = x) Then
                    Return
                End If
            Next i

            ' Clamping to 1..nX-1 always yields a neighbour pair. With X = {0, 10, 20}: x = 15
            ' uses 10 and 20; x = 25 uses index 3, clamped to 2, and extrapolates from 10 and 20;
            ' x = -5 uses 0 and 10.
            Dim indexP As Integer = index
            If (indexP <= 0) Then indexP = 1
            If (indexP >= Me._nX) Then indexP = Me._nX - 1

            ' The neighbour columns are captured before resizing, because ReDim Preserve keeps
            ' flat positions and the old row layout stops matching nX once it grows.
            Dim zp As Double() = New Double(Me._nY - 1) {}
            Dim zs As Double() = New Double(Me._nY - 1) {}
            For j As Integer = 0 To Me._nY - 1 Step 1
                zp(j) = Me._valueZ(Me._nX * j + indexP - 1)
                zs(j) = Me._valueZ(Me._nX * j + indexP)
            Next j

            ' After the resize the old heights still sit in the old layout at the start of the
            ' array; the loop below converts them row by row.
            Me._nX += 1
            ReAllocateArrays()

            For j As Integer = 0 To Me._nY - 1 Step 1
                Dim zV As Double = Double.NaN
                If (z Is Nothing) OrElse (z.Length <= j) Then
                    ' _valueX has not been shifted yet, so indexP-1 and indexP still name the
                    ' original neighbour lines. Example: xp 10, xs 20, x 15 gives zp + 0.5*(zs -
                    ' zp).
                    Dim xp As Double = Me._valueX(indexP - 1)
                    Dim xs As Double = Me._valueX(indexP)
                    zV = zp(j) + (x - xp) * (zs(j) - zp(j)) / (xs - xp)
                Else
                    zV = z(j)
                End If
                ' Each insert shifts everything after it by one slot, so after j inserts old row j
                ' starts at the new nX*j, and slot nX*j + index is the new column's place in that
                ' row.
                For i As Integer = Me._valueZ.Length - 1 To Me._nX * j + index + 1 Step -1
                    Me._valueZ(i) = Me._valueZ(i - 1)
                Next i
                Me._valueZ(Me._nX * j + index) = zV
            Next j
            ' X is shifted last so the interpolation above could read the old neighbour positions.
            For i As Integer = Me._nX - 1 To index + 1 Step -1
                Me._valueX(i) = Me._valueX(i - 1)
            Next i
            Me._valueX(index) = x
        End Sub

        ''' <summary>
        ''' Inserts a horizontal grid line at y, keeping Y ascending. It mirrors InsertGridLineX,
        ''' with neighbour rows in place of columns. It needs at least two Y lines.
        ''' </summary>
        Public Sub InsertGridLineY(ByVal y As Double, ByVal z As Double())
            Dim index As Integer = Me._nY
            For i As Integer = 0 To Me._nY - 1 Step 1
                If (Me._valueY(i) > y) Then
                    index = i
                    Exit For
                ElseIf (Me._valueY(i) = y) Then
                    Return
                End If
            Next i

            Dim indexP As Integer = index
            If (indexP <= 0) Then indexP = 1
            If (indexP >= Me._nY) Then indexP = Me._nY - 1

            ' The two neighbour rows are captured before the resize changes the array length.
            Dim zp As Double() = New Double(Me._nX - 1) {}
            Dim zs As Double() = New Double(Me._nX - 1) {}
            For i As Integer = 0 To Me._nX - 1 Step 1
                zp(i) = Me._valueZ(Me._nX * (indexP - 1) + i)
                zs(i) = Me._valueZ(Me._nX * indexP + i)
            Next i

            Me._nY += 1
            ReAllocateArrays()

            For i As Integer = 0 To Me._nX - 1 Step 1
                Dim zV As Double = Double.NaN
                If (z Is Nothing) OrElse (z.Length <= i) Then
                    Dim yp As Double = Me._valueY(indexP - 1)
                    Dim ys As Double = Me._valueY(indexP)
                    zV = zp(i) + (y - yp) * (zs(i) - zp(i)) / (ys - yp)
                Else
                    zV = z(i)
                End If
                ' Inserting one value at a time at nX*index + i builds the new row in consecutive
                ' slots, pushing the later rows back by nX in total.
                For j As Integer = Me._valueZ.Length - 1 To Me._nX * index + i + 1 Step -1
                    Me._valueZ(j) = Me._valueZ(j - 1)
                Next j
                Me._valueZ(Me._nX * index + i) = zV
            Next i
            ' Y is shifted after the heights so the interpolation could use the old neighbour
            ' lines.
            For j As Integer = Me._nY - 1 To index + 1 Step -1
                Me._valueY(j) = Me._valueY(j - 1)
            Next j
            Me._valueY(index) = y
        End Sub

        ''' <summary>
        ''' Keeps every array consistent with nX and nY while preserving existing contents by flat
        ''' index. Any zero count drops Z, the offsets and every PointMap.
        ''' </summary>
        Private Sub ReAllocateArrays()
            If Me._nX = 0 Then
                Me._valueX = Nothing
            ElseIf (Me._valueX Is Nothing) OrElse (Me._valueX.Length <> Me._nX) Then
                ReDim Preserve Me._valueX(Me._nX - 1)
            End If

            If Me._nY = 0 Then
                Me._valueY = Nothing
            ElseIf (Me._valueY Is Nothing) OrElse (Me._valueY.Length <> Me._nY) Then
                ReDim Preserve Me._valueY(Me._nY - 1)
            End If

            If Me._nX = 0 OrElse Me._nY = 0 Then
                Me._valueZ = Nothing
                For Each pd As PolyData In Me._polyData
                    pd.PointMap = Nothing
                Next pd
                Me._offsetZ = Nothing
            Else
                ' The offsets and PointMaps are resized only when Z's length changes, so they are
                ' expected to stay the same length as Z.
                If (Me._valueZ Is Nothing) OrElse (Me._valueZ.Length <> Me._nX * Me._nY) Then
                    ReDim Preserve Me._valueZ(Me._nX * Me._nY - 1)
                    For Each pd As PolyData In Me._polyData
                        ReDim Preserve pd.PointMap(Me._nX * Me._nY - 1)
                    Next pd
                    ReDim Preserve Me._offsetZ(Me._nX * Me._nY - 1)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Drops all intersection results, including their triangles and offsets.
        ''' </summary>
        Public Sub ClearPolygonIntersections()
            Me._polyData.Clear()
        End Sub

        ''' <summary>
        ''' Adds one PolyData holding the part of the surface inside polygon, as a flat vertex list
        ''' where each three entries form a triangle. decimalPlaces sets the integer scale and
        ''' matching tolerance used with Clipper. Afterwards every PolyData's OffsetZ is resized to
        ''' its triangle count and all offsets are zeroed.
        ''' </summary>
        Public Sub AddPolygonIntersection(ByVal polygon As Polygon2d, ByVal sidewall As Polygon3d, ByVal decimalPlaces As Integer, Optional ByVal cpc As CalculationProgressCallback = Nothing)
            Me._polyData.Add(New PolyData)
            Select Case (Me._surfaceOption)
                ' A constant surface ignores polygon and triangulates the 2D outline of sidewall,
                ' lifting each vertex to _surfaceConstant.
                Case Is = SURFACE_DEFINITION_OPTIONS.CONSTANT
                    Dim meshPolygon As Polygon2d = New Polygon2d
                    Algorithms.Polygons.PolygonToMesh(sidewall.ToPolygon2d(), meshPolygon)
                    For Each c As Vector2d In meshPolygon
                        Me._polyData(Me._polyData.Count - 1).Triangles.Add(New Vector3d(c.X, c.Y, Me._surfaceConstant))
                    Next c

                Case Is = SURFACE_DEFINITION_OPTIONS.DATA
                    ' PointMap flags each grid node that lies inside polygon, on its boundary
                    ' within 0.0005, or passes the second inside test; any one test is enough.
                    ReDim Preserve Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * Me._nY - 1)
                    For iY As Integer = 0 To Me._nY - 1 Step 1
                        For iX As Integer = 0 To Me._nX - 1 Step 1
                            If (polygon.Contains(Me._valueX(iX), Me._valueY(iY))) Then
                                Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * iY + iX) = True
                            ElseIf (polygon.PointOnPolygonBoundary(Me._valueX(iX), Me._valueY(iY), 0.0005)) Then
                                Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * iY + iX) = True
                            ElseIf (polygon.PointInsidePolygon(Me._valueX(iX), Me._valueY(iY))) Then
                                Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * iY + iX) = True
                            Else
                                Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * iY + iX) = False
                            End If
                        Next iX
                    Next iY

                    Dim v1 As Vector3d
                    Dim v2 As Vector3d
                    Dim v3 As Vector3d
                    Dim v4 As Vector3d
                    Dim count As Integer
                    Dim gridPoints As List(Of Polygon3d)
                    Dim c1 As Boolean
                    Dim c2 As Boolean
                    Dim c3 As Boolean
                    Dim c4 As Boolean
                    ' Visits each cell once with corners in counter-clockwise order (ix, iy),
                    ' (ix+1, iy), (ix+1, iy+1), (ix, iy+1). The corner-based Z interpolation in
                    ' the clipping overload relies on that order.
                    For iY As Integer = 0 To Me._nY - 2 Step 1
                        For iX As Integer = 0 To Me._nX - 2 Step 1
                            count = 0
                            gridPoints = New List(Of Polygon3d)
                            c1 = Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * iY + iX)
                            c2 = Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * iY + iX + 1)
                            c3 = Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * (iY + 1) + iX + 1)
                            c4 = Me._polyData(Me._polyData.Count - 1).PointMap(Me._nX * (iY + 1) + iX)
                            v1 = New Vector3d(Me.Point(iX, iY))
                            v2 = New Vector3d(Me.Point(iX + 1, iY))
                            v3 = New Vector3d(Me.Point(iX + 1, iY + 1))
                            v4 = New Vector3d(Me.Point(iX, iY + 1))
                            If (c1) Then count += 1
                            If (c2) Then count += 1
                            If (c3) Then count += 1
                            If (c4) Then count += 1
                            ' Only cells with fewer than four flagged corners are clipped. Cells
                            ' with no flagged corner are still clipped, because the polygon can
                            ' cross a cell without covering a node; a cell with all four corners
                            ' flagged adds no triangles here.
                            If (count < 4) Then
                                GenerateOnePolygonGridIntersectionTriangles(v1, v2, v3, v4, sidewall, polygon, decimalPlaces)
                            End If
                        Next iX
                    Next iY

                ' X and Y are replaced by the mesh's bounding-box corners because the IntPoint
                ' conversions use _valueX(0) and _valueY(0) as their origin. They are set to
                ' Nothing after the loop, so X and Y data do not survive this branch, while nX and
                ' nY keep their values.
                Case Is = SURFACE_DEFINITION_OPTIONS.MESH
                    Dim box As BoundingBox3d = New BoundingBox3d(Me._meshNodes)
                    ReDim Me._valueX(1)
                    Me._valueX(0) = box.MinX
                    Me._valueX(1) = box.MaxX
                    ReDim Me._valueY(1)
                    Me._valueY(0) = box.MinY
                    Me._valueY(1) = box.MaxY

                    ' One flag per node: on the boundary within 0.0005 or inside the polygon.
                    Dim nodeContained As List(Of Boolean) = New List(Of Boolean)(Me._meshNodes.Count)
                    For Each node As Vector3d In Me._meshNodes
                        nodeContained.Add(polygon.PointOnPolygonBoundary(node.X, node.Y, 0.0005) = True OrElse polygon.PointInsidePolygon(node.X, node.Y) = True)
                    Next node

                    ' Counts three vertices for each triangle with at least one flagged node, only
                    ' to pre-size Triangles; every triangle is still clipped below.
                    Dim possibleIntersected As Integer = 0
                    If Me._meshIndexes IsNot Nothing Then
                        For i As Integer = 0 To Me._meshIndexes.Count - 1 Step 3
                            If (nodeContained(Me._meshIndexes(i)) = True OrElse nodeContained(Me._meshIndexes(i + 1)) = True OrElse nodeContained(Me._meshIndexes(i + 2)) = True) Then
                                possibleIntersected += 3
                            End If
                        Next i
                    Else
                        For i As Integer = 0 To Me._meshNodes.Count - 1 Step 3
                            If (nodeContained(i) = True OrElse nodeContained(i + 1) = True OrElse nodeContained(i + 2) = True) Then
                                possibleIntersected += 3
                            End If
                        Next i
                    End If
                    If possibleIntersected > 0 Then
                        Me._polyData(Me._polyData.Count - 1).Triangles.Capacity = System.Math.Max(Me._polyData(Me._polyData.Count - 1).Triangles.Capacity, possibleIntersected)
                    End If

                    If Me._meshIndexes IsNot Nothing Then
                        For i As Integer = 0 To Me._meshIndexes.Count - 1 Step 3
                            ' Integer percentage: i = 300 of 1200 indexes reports 25.
                            If cpc IsNot Nothing Then cpc.SetProgress((100 * i) \ Me._meshIndexes.Count)
                            ' Passing Nothing as the fourth corner selects the triangle path,
                            ' where Z off the corners comes from the triangle's plane.
                            GenerateOnePolygonGridIntersectionTriangles(Me._meshNodes(Me._meshIndexes(i)), Me._meshNodes(Me._meshIndexes(i + 1)), Me._meshNodes(Me._meshIndexes(i + 2)), Nothing, sidewall, polygon, decimalPlaces)
                        Next i
                    Else
                        For i As Integer = 0 To Me._meshNodes.Count - 1 Step 3
                            If cpc IsNot Nothing Then cpc.SetProgress(CInt(CDbl(100 * i) / CDbl(Me._meshNodes.Count)))
                            GenerateOnePolygonGridIntersectionTriangles(Me._meshNodes(i), Me._meshNodes(i + 1), Me._meshNodes(i + 2), Nothing, sidewall, polygon, decimalPlaces)
                        Next i
                    End If
                    Me._valueX = Nothing
                    Me._valueY = Nothing
            End Select

            ' Applies to every PolyData, so earlier entries are re-sized too. A PolyData with no
            ' triangles gets a zero-length OffsetZ.
            For Each pd As PolyData In Me._polyData
                ReDim Preserve pd.OffsetZ(pd.Triangles.Count - 1)
            Next pd

            ' Zeroes all offsets, so AddGridSeparation must run again after any new intersection.
            ClearGridSeparation()
        End Sub

        ''' <summary>
        ''' Builds one face from the cell's box and the sidewall without Clipper and appends its
        ''' triangulation to the last PolyData. count is the number of flagged cell corners, and
        ''' gridPoints holds the corner points to join in. Corners must be ordered as in the DATA
        ''' loop, since the box runs from p0.X to p1.X and from p0.Y to p3.Y.
        ''' </summary>
        Private Sub GenerateOnePolygonGridIntersectionTriangles(ByVal gridPoints As List(Of Polygon3d), ByVal count As Integer, ByVal p0 As Vector3d, ByVal p1 As Vector3d, ByVal p2 As Vector3d, ByVal p3 As Vector3d, ByVal sidewall As Polygon3d, ByVal polygon As Polygon2d)
            Dim intersectList As List(Of Polygon3d) = New List(Of Polygon3d)
            Dim intersect As Polygon3d = New Polygon3d
            'Step 0. Generate all possible intersection points
            Dim intersecting As Boolean = False
            ' Splits the sidewall into runs of consecutive points inside the cell box; each point
            ' that leaves the box closes the current run.
            For Each p As Vector3d In sidewall
                If (p.X >= p0.X) AndAlso (p.X <= p1.X) AndAlso (p.Y >= p0.Y) AndAlso (p.Y <= p3.Y) Then
                    If Not intersecting Then intersecting = True
                    If Not intersect.Contains(p) Then intersect.Add(p)
                Else
                    If intersecting = True Then
                        intersecting = False
                        If intersect.Count > 0 Then intersectList.Add(intersect)
                        intersect = New Polygon3d
                    End If
                End If
            Next p
            ' Closes a run that reaches the end of the sidewall.
            If intersecting = True Then
                intersecting = False
                If intersect.Count > 0 Then intersectList.Add(intersect)
                intersect = New Polygon3d
            End If

            Dim newFace As Polygon3d = New Polygon3d
            ' A single run is joined with the single corner polygon and dropped unless its 2D
            ' centroid lies inside polygon. newFace is the run itself, so the run is extended in
            ' place.
            If intersectList.Count = 1 Then
                ' Polygon contains one separated clip polygon
                newFace = intersectList(0)
                If gridPoints.Count = 1 Then
                    For Each gridPoint As Vector3d In gridPoints(0)
                        If Not newFace.Contains(gridPoint) Then newFace.Add(gridPoint)
                    Next gridPoint
                End If
                If Not polygon.PointInsidePolygon(newFace.ToPolygon2d.Centroid) Then
                    newFace.Clear()
                End If
            ElseIf intersectList.Count > 1 Then
                ' With no flagged corners, the runs are simply concatenated in sidewall order.
                If count = 0 Then
                    For Each p As Polygon3d In intersectList
                        For Each t As Vector3d In p
                            newFace.Add(t)
                        Next t
                    Next p
                Else
                    newFace = intersectList(0)
                    Dim lastPoly As Polygon3d = intersectList(intersectList.Count - 1)
                    ' If the first run starts at the sidewall's first point and the last run ends
                    ' at its last point, the two are one piece split where the closed outline
                    ' wraps, so the first run is appended to the last.
                    If newFace(0).X = sidewall(0).X AndAlso newFace(0).Y = sidewall(0).Y AndAlso lastPoly(lastPoly.Count - 1).X = sidewall(sidewall.Count - 1).X AndAlso
                        lastPoly(lastPoly.Count - 1).Y = sidewall(sidewall.Count - 1).Y Then
                        For Each a As Vector3d In newFace
                            lastPoly.Add(a)
                        Next a
                        newFace = lastPoly

                        If intersectList.Count = 2 Then
                            For Each p As Polygon3d In gridPoints
                                For Each t As Vector3d In p
                                    newFace.Add(t)
                                Next t
                            Next p
                        ElseIf intersectList.Count = 3 Then
                            ' With three runs, the corner points go to the side InsertGridPoint
                            ' picks before the middle run is appended.
                            Dim p1List As Polygon3d = intersectList(1)
                            For i As Integer = 0 To gridPoints.Count - 1
                                Dim gridP As Polygon3d = gridPoints(i)
                                InsertGridPoint(newFace, p1List, gridP)
                            Next i
                            For Each t As Vector3d In p1List
                                newFace.Add(t)
                            Next t
                        End If
                    Else
                        ' Not wrapped: the middle run, if any, follows the first, then corner
                        ' points are placed and the last run closes the face.
                        If intersectList.Count = 3 Then
                            For Each t As Vector3d In intersectList(1)
                                newFace.Add(t)
                            Next t
                        End If

                        For i As Integer = 0 To gridPoints.Count - 1
                            Dim gridP As Polygon3d = gridPoints(i)
                            InsertGridPoint(newFace, lastPoly, gridP)
                        Next i

                        For Each t As Vector3d In lastPoly
                            newFace.Add(t)
                        Next t
                    End If
                End If
            End If

            ' At least three points are needed to triangulate.
            If newFace.Count > 2 Then
                Dim gridBoundary As Polygon3d = New Polygon3d
                Algorithms.Polygons.PolygonToMesh(newFace, gridBoundary)
                For Each v As Vector3d In gridBoundary
                    Me._polyData(Me._polyData.Count - 1).Triangles.Add(v)
                Next v
            End If
        End Sub

        ''' <summary>
        ''' Moves the point to the grid origin X(0), Y(0) and scales by 10^decimalPlaces; CLng
        ''' rounds to the nearest integer. With decimalPlaces 3 and origin 100, x = 100.12345
        ''' becomes 123. The origin shift keeps the scaled integers small.
        ''' </summary>
        Private Function Vector2dToIntPoint(ByVal p As Vector2d, ByVal decimalPlaces As Integer) As Clipper.IntPoint
            Return New Clipper.IntPoint(CLng((p.X - Me._valueX(0)) * 10.0R ^ decimalPlaces), CLng((p.Y - Me._valueY(0)) * 10.0R ^ decimalPlaces), 0)
        End Function

        Private Function Vector3dToIntPoint(ByVal p As Vector3d, ByVal decimalPlaces As Integer) As Clipper.IntPoint
            Return New Clipper.IntPoint(CLng((p.X - Me._valueX(0)) * 10.0R ^ decimalPlaces), CLng((p.Y - Me._valueY(0)) * 10.0R ^ decimalPlaces), 0)
        End Function

        ''' <summary>
        ''' Inverse of the conversion: 123 with decimalPlaces 3 and origin 100 gives 100.123.
        ''' </summary>
        Private Function IntPointToVector2d(ByVal p As Clipper.IntPoint, ByVal decimalPlaces As Integer) As Vector2d
            Return New Vector2d(p.X / 10.0R ^ decimalPlaces + Me._valueX(0), p.Y / 10.0R ^ decimalPlaces + Me._valueY(0))
        End Function

        ''' <summary>
        ''' Z is NaN so the caller can tell which points still need a height.
        ''' </summary>
        Private Function IntPointToVector3d(ByVal p As Clipper.IntPoint, ByVal decimalPlaces As Integer) As Vector3d
            Return New Vector3d(p.X / 10.0R ^ decimalPlaces + Me._valueX(0), p.Y / 10.0R ^ decimalPlaces + Me._valueY(0), Double.NaN)
        End Function

        ''' <summary>
        ''' Clips one cell quad, or one triangle when p3 is Nothing, against polygon with even-odd
        ''' fill. Each resulting ring gets heights, is triangulated and is appended to the last
        ''' PolyData. Tolerance is 10^-decimalPlaces, for example 0.001 for 3 places.
        ''' </summary>
        Private Sub GenerateOnePolygonGridIntersectionTriangles(ByVal p0 As Vector3d, ByVal p1 As Vector3d, ByVal p2 As Vector3d, ByVal p3 As Vector3d, ByVal sidewall As Polygon3d, ByVal polygon As Polygon2d, ByVal decimalPlaces As Integer)
            Dim pointList As List(Of Clipper.IntPoint) = New List(Of Clipper.IntPoint)
            pointList.Add(Me.Vector3dToIntPoint(p0, decimalPlaces))
            pointList.Add(Me.Vector3dToIntPoint(p1, decimalPlaces))
            pointList.Add(Me.Vector3dToIntPoint(p2, decimalPlaces))
            If (p3 IsNot Nothing) Then pointList.Add(Me.Vector3dToIntPoint(p3, decimalPlaces))

            Dim paths As List(Of List(Of Clipper.IntPoint)) = New List(Of List(Of Clipper.IntPoint))
            Dim path As List(Of Clipper.IntPoint) = New List(Of Clipper.IntPoint)
            For Each v As Vector2d In polygon
                path.Add(Me.Vector2dToIntPoint(v, decimalPlaces))
            Next v
            paths.Add(path)
            ' The subject is the cell or triangle and the clip is the polygon, so only the part of
            ' the surface inside the polygon remains.
            Dim clip As Clipper.Clipper = New Clipper.Clipper(0)
            clip.AddPath(pointList, Clipper.PolyType.ptSubject, True)
            clip.AddPaths(paths, Clipper.PolyType.ptClip, True)
            Dim solution As List(Of List(Of Clipper.IntPoint)) = New List(Of List(Of Clipper.IntPoint))
            Dim intersectList As List(Of Polygon3d) = New List(Of Polygon3d)
            If clip.Execute(Clipper.ClipType.ctIntersection, solution, Clipper.PolyFillType.pftEvenOdd, Clipper.PolyFillType.pftEvenOdd) Then
                For i As Integer = 0 To solution.Count - 1 Step 1
                    Dim intersect As Polygon3d = New Polygon3d
                    For Each v As Clipper.IntPoint In solution(i)
                        Dim p As Vector3d = Me.IntPointToVector3d(v, decimalPlaces)
                        ' A sidewall vertex within tolerance supplies Z; the loop does not stop,
                        ' so the last matching sidewall vertex wins.
                        For Each p3d As Vector3d In sidewall
                            If Math.Abs(p.X - p3d.X) < 10.0R ^ -decimalPlaces AndAlso Math.Abs(p.Y - p3d.Y) < 10.0R ^ -decimalPlaces Then
                                p.Z = p3d.Z
                            End If
                        Next p3d

                        ' Points not on the sidewall take Z from a matching corner. A triangle
                        ' otherwise uses its plane; a quad otherwise interpolates along the edge
                        ' the point lies on: left p0-p3, right p1-p2, bottom p0-p1, top p3-p2. A
                        ' quad point on no edge keeps NaN.
                        If Double.IsNaN(p.Z) Then
                            If (Math.Abs(p.X - p0.X) < 10.0R ^ -decimalPlaces) AndAlso (Math.Abs(p.Y - p0.Y) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p0.Z
                            ElseIf (Math.Abs(p.X - p1.X) < 10.0R ^ -decimalPlaces) AndAlso (Math.Abs(p.Y - p1.Y) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p1.Z
                            ElseIf (Math.Abs(p.X - p2.X) < 10.0R ^ -decimalPlaces) AndAlso (Math.Abs(p.Y - p2.Y) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p2.Z
                            ElseIf (p3 Is Nothing) Then
                                Dim A As Double
                                Dim B As Double
                                Dim C As Double
                                Dim D As Double
                                p0.CalculatePlaneEquationFromTriangle(p1, p2, A, B, C, D)
                                ' The plane is A x + B y + C z + D = 0 solved for z. For the plane
                                ' z = x (A 1, B 0, C -1, D 0) the point x = 4 gets z = 4.
                                p.Z = -(A * p.X + B * p.Y + D) / C
                            ElseIf (Math.Abs(p.X - p3.X) < 10.0R ^ -decimalPlaces) AndAlso (Math.Abs(p.Y - p3.Y) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p3.Z
                            ElseIf (Math.Abs(p.X - p0.X) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p0.Z + (p.Y - p0.Y) * (p3.Z - p0.Z) / (p3.Y - p0.Y)
                            ElseIf (Math.Abs(p.X - p1.X) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p1.Z + (p.Y - p1.Y) * (p2.Z - p1.Z) / (p2.Y - p1.Y)
                            ElseIf (Math.Abs(p.Y - p0.Y) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p0.Z + (p.X - p0.X) * (p1.Z - p0.Z) / (p1.X - p0.X)
                            ElseIf (Math.Abs(p.Y - p2.Y) < 10.0R ^ -decimalPlaces) Then
                                p.Z = p2.Z + (p.X - p2.X) * (p3.Z - p2.Z) / (p3.X - p2.X)
                            End If
                        End If
                        intersect.Add(p)
                    Next v

                    Dim tesselatedIntersect As Polygon3d = New Polygon3d
                    Dim meshIndicesIntersect As List(Of Integer) = New List(Of Integer)
                    ' Rings with more than three points are triangulated into an index list; a
                    ' ring of three is used as one triangle.
                    If intersect.Count > 3 Then
                        Algorithms.Polygons.PolygonToMesh(intersect, tesselatedIntersect, meshIndicesIntersect)
                    Else
                        tesselatedIntersect = intersect
                        meshIndicesIntersect = New List(Of Integer) From {0, 1, 2}
                    End If

                    ' Appending by index keeps Triangles a flat list of vertex triplets.
                    For Each index As Integer In meshIndicesIntersect
                        Me._polyData(Me._polyData.Count - 1).Triangles.Add(tesselatedIntersect(index))
                    Next index
                Next i
            End If
        End Sub

        ''' <summary>
        ''' Zeroes grid offsets and each PolyData's OffsetZ. Every PolyData needs a non-null
        ''' OffsetZ, which AddPolygonIntersection provides.
        ''' </summary>
        Public Sub ClearGridSeparation()
            If Me._offsetZ IsNot Nothing Then
                For i As Integer = 0 To Me._offsetZ.Length - 1 Step 1
                    Me._offsetZ(i) = 0.0R
                Next i
            End If
            For Each pd As PolyData In Me._polyData
                For i As Integer = 0 To pd.OffsetZ.Length - 1 Step 1
                    pd.OffsetZ(i) = 0.0R
                Next i
            Next pd
        End Sub

        ''' <summary>
        ''' Lowers this surface where it comes within minimumSeparation of upperGrid, matching
        ''' triangle vertices and, in DATA mode, grid nodes. The upper grid's own offsets are read,
        ''' so for a stack of surfaces the upper one's separation must be computed first. Example:
        ''' lower Z 10, upper Z 11 with offset 0, separation 2 gives offset 11 - 2 - 10 = -1.
        ''' </summary>
        Public Sub AddGridSeparation(ByVal minimumSeparation As Double, ByVal upperGrid As Gridd)
            Dim lowerPolyData As PolyData
            Dim upperPolyData As PolyData
            For i As Integer = 0 To Me._polyData.Count - 1 Step 1
                lowerPolyData = Me._polyData(i)
                For j As Integer = 0 To lowerPolyData.Triangles.Count - 1 Step 1
                    lowerPolyData.OffsetZ(j) = 0.0R
                    For k As Integer = 0 To upperGrid._polyData.Count - 1 Step 1
                        upperPolyData = upperGrid._polyData(k)
                        For m As Integer = 0 To upperPolyData.Triangles.Count - 1 Step 1
                            ' Vertices pair up only on exact X and Y equality. The offset is reset
                            ' once per vertex and only ever lowered, so the lowest matching upper
                            ' vertex decides it.
                            If (lowerPolyData.Triangles(j).X = upperPolyData.Triangles(m).X) AndAlso (lowerPolyData.Triangles(j).Y = upperPolyData.Triangles(m).Y) Then
                                If (lowerPolyData.Triangles(j).Z + lowerPolyData.OffsetZ(j) > upperPolyData.Triangles(m).Z + upperPolyData.OffsetZ(m) - minimumSeparation) Then
                                    lowerPolyData.OffsetZ(j) = upperPolyData.Triangles(m).Z + upperPolyData.OffsetZ(m) - minimumSeparation - lowerPolyData.Triangles(j).Z
                                    ' Ends only the search through this upper PolyData; the next
                                    ' upper PolyData can still lower the offset further.
                                    Exit For
                                End If
                            End If
                        Next m
                    Next k
                Next j
            Next i

            Select Case (Me._surfaceOption)
                Case Is = SURFACE_DEFINITION_OPTIONS.DATA
                    ' Each pass sets rows iY and iY+1, so inner rows are reset and recomputed
                    ' twice with the same result. A grid with one row gets no offsets here. Nodes
                    ' are matched only on exactly equal X and Y lines, and the upper grid must
                    ' hold DATA arrays.
                    For iY As Integer = 0 To Me._nY - 2 Step 1
                        For iX As Integer = 0 To Me._nX - 1 Step 1
                            Dim ix1 As Integer = 0
                            Dim iy1 As Integer = 0
                            Me._offsetZ(Me._nX * iY + iX) = 0.0R
                            ' GetGridLines fills ix1 and iy1 with the upper grid's matching line
                            ' indexes.
                            If (upperGrid.GetGridLines(Me._valueX(iX), Me._valueY(iY), ix1, iy1)) Then
                                Dim z1 As Double = Me._valueZ(Me._nX * iY + iX)
                                If (z1 > upperGrid._valueZ(upperGrid._nX * iy1 + ix1) + upperGrid._offsetZ(upperGrid._nX * iy1 + ix1) - minimumSeparation) Then
                                    Me._offsetZ(Me._nX * iY + iX) = upperGrid._valueZ(upperGrid._nX * iy1 + ix1) + upperGrid._offsetZ(upperGrid._nX * iy1 + ix1) - minimumSeparation - z1
                                End If
                            End If
                            Me._offsetZ(Me._nX * (iY + 1) + iX) = 0.0R
                            If (upperGrid.GetGridLines(Me._valueX(iX), Me._valueY(iY + 1), ix1, iy1)) Then
                                Dim z2 As Double = Me._valueZ(Me._nX * (iY + 1) + iX)
                                If (z2 > upperGrid._valueZ(upperGrid._nX * iy1 + ix1) + upperGrid._offsetZ(upperGrid._nX * iy1 + ix1) - minimumSeparation) Then
                                    Me._offsetZ(Me._nX * (iY + 1) + iX) = upperGrid._valueZ(upperGrid._nX * iy1 + ix1) + upperGrid._offsetZ(upperGrid._nX * iy1 + ix1) - minimumSeparation - z2
                                End If
                            End If
                        Next iX
                    Next iY
                ' Other surface options keep their grid offsets; only their triangle offsets were
                ' set above.
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Appends the points of pList that are not already in either list to whichever list end
        ''' lies closer, removing duplicates from pList itself first. Walking backwards keeps
        ''' RemoveAt from skipping items.
        ''' </summary>
        Private Sub InsertGridPoint(ByVal p0List As Polygon3d, ByVal p1List As Polygon3d, ByVal pList As Polygon3d)
            For i As Integer = pList.Count - 1 To 0 Step -1
                If (p0List.Contains(pList(i)) OrElse p1List.Contains(pList(i))) Then
                    pList.RemoveAt(i)
                End If
            Next i

            ' If every point was already present there is nothing to place.
            If (pList.Count = 0) Then Return
            Dim p As Vector3d = pList(0)
            Dim p0Start As Vector3d = p0List(0)
            Dim p0End As Vector3d = p0List(p0List.Count - 1)
            Dim p1Start As Vector3d = p1List(0)
            Dim p1End As Vector3d = p1List(p1List.Count - 1)

            'decide which side it belongs
            Dim d1 As Double = Math.Sqrt(((p.X - p0Start.X) * (p.X - p0Start.X)) + ((p.Y - p0Start.Y) * (p.Y - p0Start.Y))) + Math.Sqrt(((p.X - p1End.X) * (p.X - p1End.X)) + ((p.Y - p1End.Y) * (p.Y - p1End.Y)))
            ' Compares two joins by summed distance from pList's first point. Example: p (0,0),
            ' p0Start (1,0), p1End (0,1) give d1 = 2; p0End (5,0), p1Start (0,5) give d2 = 10, so
            ' the points go to p1List.
            Dim d2 As Double = Math.Sqrt(((p.X - p0End.X) * (p.X - p0End.X)) + ((p.Y - p0End.Y) * (p.Y - p0End.Y))) + Math.Sqrt(((p.X - p1Start.X) * (p.X - p1Start.X)) + ((p.Y - p1Start.Y) * (p.Y - p1Start.Y)))

            If (d1 < d2) Then
                For i As Integer = 0 To pList.Count - 1 Step 1
                    If (Not p0List.Contains(pList(i))) AndAlso (Not p1List.Contains(pList(i))) Then
                        p1List.Add(pList(i))
                    End If
                Next i
            Else
                For i As Integer = 0 To pList.Count - 1 Step 1
                    If (Not p0List.Contains(pList(i))) AndAlso (Not p1List.Contains(pList(i))) Then
                        p0List.Add(pList(i))
                    End If
                Next i
            End If
        End Sub
#End Region

#Region "Public Methods, Overridables"

        Public Function IsKeyValid() As Boolean
            Return Not (Me._key = INVALID_KEY)
        End Function

        ''' <summary>
        ''' Dirty when this object changed or when the mesh node list reports its own unsaved
        ''' changes.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            If Me._meshNodes IsNot Nothing AndAlso Me._meshNodes.NeedsSaving Then
                Return True
            Else
                Return Me._notSaved
            End If
        End Function

        ''' <summary>
        ''' Clears both the node list's flag and this object's flag, mirroring NeedsSaving.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            If Me._meshNodes IsNot Nothing Then
                Me._meshNodes.MarkAsSaved()
            End If
            Me._notSaved = False
        End Sub

        ''' <summary>
        ''' Deep copy of all data fields from another Gridd; copying from itself returns at once,
        ''' and a non-Gridd argument fails in CType. _notSaved and _meshCache keep this instance's
        ''' values.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If (Object.ReferenceEquals(Me, obj)) Then Return
            Dim c As Gridd = CType(obj, Gridd)

            'Copy local members in order
            Me._id = c._id
            Me._key = c._key
            Me._surfaceOption = c._surfaceOption
            Me._surfaceConstant = c._surfaceConstant
            Me._modifierSurfaceRelative = c._modifierSurfaceRelative
            Me._relativeSurfaceID = c._relativeSurfaceID
            Me._nX = c._nX
            Me._nY = c._nY
            Me._valueX = Nothing
            If (c._valueX IsNot Nothing) Then
                ReDim Me._valueX(c._valueX.Length - 1)
                For i As Integer = 0 To c._valueX.Length - 1
                    Me._valueX(i) = c._valueX(i)
                Next i
            End If
            Me._valueY = Nothing
            If (c._valueY IsNot Nothing) Then
                ReDim Me._valueY(c._valueY.Length - 1)
                For i As Integer = 0 To c._valueY.Length - 1
                    Me._valueY(i) = c._valueY(i)
                Next i
            End If
            Me._valueZ = Nothing
            If (c._valueZ IsNot Nothing) Then
                ReDim Me._valueZ(c._valueZ.Length - 1)
                For i As Integer = 0 To c._valueZ.Length - 1
                    Me._valueZ(i) = c._valueZ(i)
                Next i
            End If
            Me._meshNodes = Nothing
            If (c._meshNodes IsNot Nothing) Then
                Me._meshNodes = New Polygon3d(c._meshNodes)
            End If
            Me._meshIndexes = Nothing
            If (c._meshIndexes IsNot Nothing) Then
                Me._meshIndexes = New List(Of Integer)(c._meshIndexes)
            End If
            Me._offsetZ = Nothing
            If (c._offsetZ IsNot Nothing) Then
                ReDim Me._offsetZ(c._offsetZ.Length - 1)
                For i As Integer = 0 To c._offsetZ.Length - 1
                    Me._offsetZ(i) = c._offsetZ(i)
                Next i
            End If
            ' PolyData entries are cloned, so the two grids never share triangle lists or offset
            ' arrays.
            Me._polyData.Clear()
            For Each pd As PolyData In c._polyData
                Me._polyData.Add(CType(pd.Clone, PolyData))
            Next pd
        End Sub

        Public Sub Validate()
            Return
        End Sub

        ''' <summary>
        ''' Bilinear height at (x, y), or NaN outside the X/Y extent. X and Y must be ascending and
        ''' Z present. Example: X = Y = {0, 10} with heights 0, 10, 20, 30 in slots 0 to 3, at (5,
        ''' 5): zPP = 5, zPS = 25, result 15.
        ''' </summary>
        Public Function BiLinearInterpolate(ByVal x As Double, ByVal y As Double) As Double
            If (x < Me.X(0)) Or (x > Me.X(Me.X.Length - 1)) Or (y < Me.Y(0)) Or (y > Me.Y(Me.Y.Length - 1)) Then
                Return Double.NaN
            Else
                Dim xP As Double, xS As Double, yP As Double, yS As Double, zPP As Double, zPS As Double
                Dim iXP As Integer = 0, iXS As Integer = 0, iYP As Integer = 0, iYS As Integer = 0
                Dim i As Integer = 0
                For i = 0 To Me.X.Length - 1 Step 1
                    If (Me.X(i) > x) Then
                        iXP = i - 1
                        iXS = i
                        xP = Me.X(iXP)
                        xS = Me.X(iXS)
                        Exit For
                    End If
                Next i
                ' No greater line means x equals the last X; the loop leaves i at Length, and both
                ' brackets become the last line, so no X blend happens.
                If (i = Me.X.Length) Then
                    iXP = i - 1
                    iXS = i - 1
                    xP = Me.X(iXP)
                    xS = Me.X(iXS)
                End If

                For i = 0 To Me.Y.Length - 1 Step 1
                    If (Me.Y(i) > y) Then
                        iYP = i - 1
                        iYS = i
                        yP = Me.Y(iYP)
                        yS = Me.Y(iYS)
                        Exit For
                    End If
                Next i
                If (i = Me.Y.Length) Then
                    iYP = i - 1
                    iYS = i - 1
                    yP = Me.Y(iYP)
                    yS = Me.Y(iYS)
                End If

                ' A collapsed bracket uses the column values directly, avoiding a 0/0 weight.
                If (xP = xS) Then
                    zPP = Me.Z(iXP, iYP)
                    zPS = Me.Z(iXP, iYS)
                Else
                    zPP = (xS - x) / (xS - xP) * Me.Z(iXP, iYP) + (x - xP) / (xS - xP) * Me.Z(iXS, iYP)
                    zPS = (xS - x) / (xS - xP) * Me.Z(iXP, iYS) + (x - xP) / (xS - xP) * Me.Z(iXS, iYS)
                End If
                ' A collapsed Y bracket returns the lower row's value for the same reason.
                If (yP = yS) Then
                    Return zPP
                Else
                    Return (yS - y) / (yS - yP) * zPP + (y - yP) / (yS - yP) * zPS
                End If
            End If
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' Result of one polygon intersection. PointMap flags grid nodes in DATA mode, Triangles is
        ''' a flat vertex list with each three forming a triangle, and OffsetZ has one entry per
        ''' vertex in Triangles.
        ''' </summary>
        Public Class PolyData
            Implements ICloneable
            Public PointMap As Boolean() = Nothing
            Public Triangles As Polygon3d = New Polygon3d()
            ''' <summary>
            ''' Serialized as an array whose items are named "float".
            ''' </summary>
            <XmlArrayItem("float")>
            Public OffsetZ As Double() = Nothing

            ''' <summary>
            ''' Deep copy, so Gridd.MemberCopy can duplicate results without sharing arrays.
            ''' </summary>
            Public Function Clone() As Object Implements ICloneable.Clone
                Dim c As PolyData = New PolyData
                c.MemberCopy(Me)
                Return c
            End Function

            ''' <summary>
            ''' Copies the flag and offset arrays element by element and builds a new Polygon3d from
            ''' the source triangles; null arrays stay null.
            ''' </summary>
            Private Sub MemberCopy(ByVal source As PolyData)
                Me.PointMap = Nothing
                If (source.PointMap IsNot Nothing) Then
                    ReDim Me.PointMap(source.PointMap.Length - 1)
                    For i As Integer = 0 To source.PointMap.Length - 1 Step 1
                        Me.PointMap(i) = source.PointMap(i)
                    Next i
                End If
                Me.Triangles = New Polygon3d(source.Triangles)
                Me.OffsetZ = Nothing
                If (source.OffsetZ IsNot Nothing) Then
                    ReDim Me.OffsetZ(source.OffsetZ.Length - 1)
                    For i As Integer = 0 To source.OffsetZ.Length - 1 Step 1
                        Me.OffsetZ(i) = source.OffsetZ(i)
                    Next i
                End If
            End Sub
        End Class

#End Region

    End Class

#End Region

End Namespace
