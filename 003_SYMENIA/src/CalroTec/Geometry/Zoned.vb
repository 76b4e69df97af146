Namespace CalroTec.Geometry
''' <summary>
''' One zone of results: a node-major table of variable values, element connectivity, per-node
''' blanking, and per-face external and surface flags, plus GL buffers derived from them. The
''' members depend on this order: set Variables and ElementType, call Capacity, fill the data, then
''' call FindSystemType, FindExternalFaces and CalculateVertexData.
''' </summary>
<Serializable()> <Xml.Serialization.XmlRoot("Zone")> Public Class Zoned
    Implements Extensions.CloneExtensions.IDeepCopy

#Region "Zoned Data Structure Description"
    '
    'BRICK, LINESEG, etc refer to element types of a mesh (i.e. the shape of the smallest repeating unit).

    'All of the above LINESEG, QUADRILATERAL, TETRAHEDRON, TRIANGLE refer to unit 2D volumes while BRICK refers to a unit volume
    'brick 8 nodes
    'hexahedron 8 nodes, no face connectivity

    'NODE = [p1-id][p2-id][p3-id] ... [pn-id]
    'p1-id is the link or connection between the Variable Data and the Element Definition, the integer there is an index of the variable data [NODE m] [NODE m+1] etc
    'p1-id 1 to 1 relationship with nodes
    'ZONE = [NODE 0][NODE 1]...[NODE n]

    'LINESEG = [p1-id][p2-id]
    'QUADRILATERAL = [p1-id][p2-id][p3-id][p4-id]
    'TETRAHEDRON = [p1-id][p2-id][p3-id][p4-id]
    'TRIANGLE = [p1-id][p2-id][p3-id]
    '
    'These 5 element types are collectively referred to as basic elements
    'conversions to basic elements not done quite yet

    'BRICK
    '           < 5 ----- 6
    '             /      /|
    '            /      / |
    '            4 ---- 7 2
    '            |      | /
    '            |      |/
    '       y    0 ---- 3
    '         x
    '
    '
    'SURFACE [] Still too nebulous of a description, needs consideration, 
    'low level data representation vs high level data representation

    'The SurfaceIDs on elementic strucutres like a brick or tetrahedron simply by an integer that does not reflect an index
    '
    'surfaces are an artifact created from external faces
    'this process is order n^2 and brute force at best 
    '
    'Actually this small description is facilitated from the Surface Indices, which is currently
    'broken because everything caused by Duplicated Indices


    Private BRICK_QUAD_INDEX_ORDER() As Integer = {7, 6, 5, 4, 0, 1, 2, 3, 7, 3, 2, 6, 0, 4, 5, 1, 1, 5, 6, 2, 3, 7, 4, 0}

    ''' <summary>
    ''' Group k of four node positions in BRICK_QUAD_INDEX_ORDER is stored under face id
    ''' BRICK_QUAD_FACE_ORDER(k). For example, positions 7, 6, 5, 4 are face 5 and positions 3, 7,
    ''' 4, 0 are face 0. IsExternal and ElementFaceMap slots are keyed by these ids, so both arrays
    ''' have to change together.
    ''' </summary>
    Private BRICK_QUAD_FACE_ORDER() As Integer = {5, 4, 3, 2, 1, 0}
    ''' <summary>
    ''' Corner positions in pairs, one pair per edge. Edge (0,1) is stored as face 3, and so on down
    ''' to edge (3,0) as face 0.
    ''' </summary>
    Private QUADRILATERAL_EDGE_INDEX_ORDER() As Integer = {0, 1, 1, 2, 2, 3, 3, 0}
    Private QUADRILATERAL_EDGE_FACE_ORDER() As Integer = {3, 2, 1, 0}
    Private QUADRILATERAL_TRIANGLE_INDEX_ORDER() As Integer = {0, 1, 2, 2, 3, 0}

    ''' <summary>
    ''' Each group of three positions is one tetrahedron face, and its entry in
    ''' TETRAHEDRON_TRIANGLE_FACE_ORDER is the corner it leaves out. So {0,1,2} is face 3, {0,3,1}
    ''' is face 2, {0,2,3} is face 1 and {3,2,1} is face 0. The outline loop in
    ''' CalculateVertexDataTetrahedron relies on face k being opposite node k.
    ''' </summary>
    Private TETRAHEDRON_TRIANGLE_INDEX_ORDER() As Integer = {0, 1, 2, 0, 3, 1, 0, 2, 3, 3, 2, 1}
    Private TETRAHEDRON_TRIANGLE_FACE_ORDER() As Integer = {3, 2, 1, 0}
    ''' <summary>
    ''' Edge pairs (0,1), (0,2) and (2,1) map to faces 2, 1 and 0, so edge k is the one opposite
    ''' corner k.
    ''' </summary>
    Private TRIANGLE_EDGE_INDEX_ORDER() As Integer = {0, 1, 0, 2, 2, 1}
    Private TRIANGLE_EDGE_FACE_ORDER() As Integer = {2, 1, 0}

    ''' <summary>
    ''' A segment's two faces are its end nodes: face 0 is node 0 and face 1 is node 1.
    ''' </summary>
    Private LINESEG_EDGE_INDEX_ORDER() As Integer = {0, 1}
    Private LINESEG_EDGE_FACE_ORDER() As Integer = {0, 1}
#End Region

#Region "Geometric Element Realization"
    '
    'This allows a mesh to be re-constructed so that it is renderable in OpenGL.  Even though most of the 
    'application is hardware agnostic and does not distinguish between hardware implementations, at some point
    'we have to decide how to display this mesh and translate it into primative information.  
    '
    'A lossless translation of the mesh structure uses the mesh structure internally using a data structure (and
    'data structures are good because sorting!) and does not use OpenGL classes nor concepts.  This structure
    'can also be represented as a string for easy serialization over to PSB and back.  Several other issues: the
    'number of datums in the data structure is equal to the PartitionedArray, however this data structure 
    'does not survive the translation to serialization.  Most unsettling.
    '
    'In summary, you tell the program about the mesh and the desired 2D spatial projection.  The program takes
    'the mesh and using OpenGL Compatable concepts (colors are packed integers) and using the following member
    'variables it realizes the mesh in an OPENGL compatable view that can be displayed and manipulated.
    '

    <NonSerialized()> <Xml.Serialization.XmlIgnore()> Public RWLock As New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.SupportsRecursion)
    ''' <summary>
    ''' When True, FindExternalFaces leaves every face marked external and skips the pairing, so
    ''' interior faces are emitted too.
    ''' </summary>
    Public ShowInternal As Boolean = False

    ''' <summary>
    ''' Holds one node ID per vertex in _elementCoordinates, in the same order.
    ''' </summary>
    Private _elementNodeMapping As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
    ''' <summary>
    ''' Holds one element ID per emitted triangle, in emission order.
    ''' </summary>
    Private _elementElementMapping As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
    Private _elementCoordinates As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Double)
    Private _elementDeformedCoordinates As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Double)
    Private _elementBounds(5) As Double
    Private _elementDeformedBounds(5) As Double
    ''' <summary>
    ''' Three indices per triangle into the vertex buffer. For tetrahedra, triangles off the current
    ''' surface go to _fillIndicesAlternate instead.
    ''' </summary>
    Private _fillIndices As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
    Private _fillIndicesAlternate As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
    ''' <summary>
    ''' Holds line pairs of buffer vertices.
    ''' </summary>
    Private _meshIndices As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
    ''' <summary>
    ''' Holds line pairs of node IDs, except for line segments, which use buffer vertices.
    ''' </summary>
    Private _outlineIndices As New SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)

    'Array Joiners
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLElementCoordinates() As SYMENIA.CalroTec.Utilities.PartitionedArray(Of Double)
        Get
            ' The same buffer instance is reused: CalculateVertexData clears it and refills it, so
            ' a reference held by a caller sees the new contents. Each vertex takes three doubles,
            ' x then y then z.
            Return _elementCoordinates
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLElementDeformedCoordinates() As SYMENIA.CalroTec.Utilities.PartitionedArray(Of Double)
        Get
            Return _elementDeformedCoordinates
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLElementBounds() As Double()
        Get
            ' CalculateVertexData assigns a new array, so a reference taken before that call keeps
            ' the old bounds. The order is min X, max X, min Y, max Y, min Z, max Z.
            Return _elementBounds
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLElementDeformedBounds() As Double()
        Get
            Return _elementDeformedBounds
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLFillIndices() As SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
        Get
            Return _fillIndices
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLFillIndicesAlternate() As SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
        Get
            Return _fillIndicesAlternate
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLMeshIndices() As SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
        Get
            Return _meshIndices
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property GLOutlineIndices() As SYMENIA.CalroTec.Utilities.PartitionedArray(Of Integer)
        Get
            Return _outlineIndices
        End Get
    End Property
#End Region

#Region "Variables: Variables List, Coordinates"
    '
    'Each member of _variables contains the plot full name or one of the abbreviated quanties.  These
    'are plot names and the equals method is case insensitive.
    '

    <Xml.Serialization.XmlIgnore()> Default Public ReadOnly Property VariableIndex(ByVal var As String) As Integer
        Get
            ' An exact, case-insensitive match wins before any prefix match. With variables {"XM",
            ' "X"}, a lookup of "X" returns 1; the prefix pass alone would return 0, because "XM"
            ' starts with "X".
            For varID As Integer = 0 To _variables.Count - 1
                If String.Compare(_variables(varID), var, True) = 0 Then Return varID
            Next
            ' The prefix pass lets a short name find a longer one such as "X (m)". Returns -1 when
            ' nothing matches.
            For varID As Integer = 0 To _variables.Count - 1
                If _variables(varID).StartsWith(var, StringComparison.InvariantCultureIgnoreCase) Then Return varID
            Next
            Return -1
        End Get
    End Property


    'Constant Coordinate Data
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property IndexX() As Integer
        Get
            Return _indexX
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property IndexY() As Integer
        Get
            Return _indexY
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property IndexZ() As Integer
        Get
            Return _indexZ
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property IndexXM() As Integer
        Get
            Return _indexXM
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property IndexYM() As Integer
        Get
            Return _indexYM
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property IndexZM() As Integer
        Get
            Return _indexZM
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property HasDeformedCoordinates() As Boolean
        Get
            ' True only when FindSystemType found both the undeformed and the deformed index of
            ' the primary axis.
            Return _hasDeformedCoordinates
        End Get
    End Property
    Public Const VAR_X As String = "X"
    Public Const VAR_XM As String = "XM"
    Public Const VAR_Y As String = "Y"
    Public Const VAR_YM As String = "YM"
    Public Const VAR_Z As String = "Z"
    Public Const VAR_ZM As String = "ZM"

    ''' <summary>
    ''' Axisymmetric zones store R in the X slot and Z in the Y slot.
    ''' </summary>
    Public Const VAR_R As String = "R"
    Public Const VAR_RM As String = "RM"
#End Region

#Region "Elements: Element Node, Face, and Index Count, Type Count"
    'only brick supports faces.  4 faces per tetrahedra
    '.. Brick or Quadrilateral element type item 0 .. 5 (BRICK_QUAD_INDEX_ORDER) are brick face identifiers around the 8 nodes 
    '.. Tetrahedron element type item 0 .. 3 (TETRAHEDRON_TRIANGLE_INDEX_ORDER) are tetrahedron face identifiers around the 4 nodes 
    'index count seems to be a fixed value per element type.
    ' Brick = 24
    ' Hexahedron = 24
    ' Linesegment = 2
    ' Polygon = 0
    ' Polyhedral = 0
    ' Quadrilateral = 8
    ' Tetrahedron = 12
    ' Triangle = 6
    'element type count = element index count / element face count
    ' Each element type can contain more than 1 instance, all of the same type.  This number varies depending on
    ' the element type and the number of faces per element.  Element index count is a fixed number for each
    ' element type depending on the element type.  Element face count is a fixed number for each element type
    ' depending on the element type.  Absolutely essential when computing the number of elements from the node
    ' list which is a flat list of integers.
    ' '
    ' LINESEG, element, 2 edges per linesegment
    ' QUADRILATERAL, element, 4 edges per quadreliteral
    ' TETRAHEDRON, element, 4 faces per tetrahedron
    ' TRIANGLE, element, 3 edges per triangle
    '
    ' NOTICE OPPORTUNITIES TO CONSOLIDATE WITH CLASS HIERARCHY BELOW, ELIMINATE MOST NEW CODE IN THIS INNER LOOP
    ' FOR INFRASTRUCTURE, OR REDESIGN FROM THE BOTTOM UP WITH CLASS HIERARCHY AT THE CORE.
    'There are places that I would like to port this to Inhertiance but it is not worth the coding headaches.
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementNodeCount() As Integer
        Get
            ' For every type except the brick, the face-order length equals the corner count: a
            ' polygon has as many edges as corners, a tetrahedron as many faces as corners, and a
            ' segment has two ends. POLYGON and POLYHEDRAL reach Case Else, so every member built
            ' on these properties throws InvalidDataException for them.
            Select Case _elementType
                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    Return 8
                Case ELEMENT_TYPE.LINESEG
                    Return LINESEG_EDGE_FACE_ORDER.Length
                Case ELEMENT_TYPE.QUADRILATERAL
                    Return QUADRILATERAL_EDGE_FACE_ORDER.Length
                Case ELEMENT_TYPE.TETRAHEDRON
                    Return TETRAHEDRON_TRIANGLE_FACE_ORDER.Length
                Case ELEMENT_TYPE.TRIANGLE
                    Return TRIANGLE_EDGE_FACE_ORDER.Length
                Case Else
                    Throw New System.IO.InvalidDataException("Not implemented")
            End Select
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementFaceCount() As Integer
        Get
            Select Case _elementType
                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    Return BRICK_QUAD_FACE_ORDER.Length
                Case ELEMENT_TYPE.LINESEG
                    Return LINESEG_EDGE_FACE_ORDER.Length
                Case ELEMENT_TYPE.QUADRILATERAL
                    Return QUADRILATERAL_EDGE_FACE_ORDER.Length
                Case ELEMENT_TYPE.TETRAHEDRON
                    Return TETRAHEDRON_TRIANGLE_FACE_ORDER.Length
                Case ELEMENT_TYPE.TRIANGLE
                    Return TRIANGLE_EDGE_FACE_ORDER.Length
                Case Else
                    Throw New System.IO.InvalidDataException("Not implemented")
            End Select
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementFaceOrder() As Integer()
        Get
            Select Case _elementType
                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    Return BRICK_QUAD_FACE_ORDER
                Case ELEMENT_TYPE.QUADRILATERAL
                    Return QUADRILATERAL_EDGE_FACE_ORDER
                Case ELEMENT_TYPE.TETRAHEDRON
                    Return TETRAHEDRON_TRIANGLE_FACE_ORDER
                Case ELEMENT_TYPE.TRIANGLE
                    Return TRIANGLE_EDGE_FACE_ORDER
                Case ELEMENT_TYPE.LINESEG
                    Return LINESEG_EDGE_FACE_ORDER
                Case Else
                    Throw New System.IO.InvalidDataException("Not implemented")
            End Select
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementIndexCount() As Integer
        Get
            Select Case _elementType
                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    Return BRICK_QUAD_INDEX_ORDER.Length
                Case ELEMENT_TYPE.LINESEG
                    Return LINESEG_EDGE_INDEX_ORDER.Length
                Case ELEMENT_TYPE.QUADRILATERAL
                    Return QUADRILATERAL_EDGE_INDEX_ORDER.Length
                Case ELEMENT_TYPE.TETRAHEDRON
                    Return TETRAHEDRON_TRIANGLE_INDEX_ORDER.Length
                Case ELEMENT_TYPE.TRIANGLE
                    Return TRIANGLE_EDGE_INDEX_ORDER.Length
                Case Else
                    Throw New System.IO.InvalidDataException("Not implemented")
            End Select
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementIndexOrder() As Integer()
        Get
            Select Case _elementType
                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    Return BRICK_QUAD_INDEX_ORDER
                Case ELEMENT_TYPE.QUADRILATERAL
                    Return QUADRILATERAL_EDGE_INDEX_ORDER
                Case ELEMENT_TYPE.TETRAHEDRON
                    Return TETRAHEDRON_TRIANGLE_INDEX_ORDER
                Case ELEMENT_TYPE.TRIANGLE
                    Return TRIANGLE_EDGE_INDEX_ORDER
                Case ELEMENT_TYPE.LINESEG
                    Return LINESEG_EDGE_INDEX_ORDER
                Case Else
                    Throw New System.IO.InvalidDataException("Not implemented")
            End Select
        End Get
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementTypeCount() As Integer
        Get
            ' Gives nodes per face: brick 24 \ 6 = 4, quadrilateral 8 \ 4 = 2, tetrahedron 12 \ 4
            ' = 3, triangle 6 \ 3 = 2, segment 2 \ 2 = 1. Multiply by a face's loop position to
            ' find where its nodes start in ElementIndexOrder.
            Return ElementIndexCount \ ElementFaceCount
        End Get
    End Property
#End Region

#Region "Bulk Node Data: Nodes, Deformed Nodes, Elements, Surface Indices (Variable Values)"
    'all of the important node data is held in a big flat serialized array 
    '  this big flat array holds the index of coordinates, data

    Private _variableData() As Double = Nothing
    Private _variableBlanked() As Boolean = Nothing
    Private _elementData() As Integer = Nothing
    ''' <summary>
    ''' Holds ElementFaceCount entries per element, indexed by face id.
    ''' </summary>
    Private _elementDataSurfaceMapping() As Integer = Nothing
    ''' <summary>
    ''' Uses the same layout as the surface mapping; Capacity starts every face as external.
    ''' </summary>
    Private _elementExternal() As Boolean = Nothing
    Private _nodeInCurrentSurface() As Boolean = Nothing

    'Data (Node) is the native format for storing live data.
    'This value has the node (the mesh metadata that is usually 2 or 3 doubles) values and only the column data (no node data).
    Public Property Datum(ByVal nodeID As Integer, ByVal variableID As Integer) As Double
        Get
            ' Values are node-major: each node holds one row of Variables.Count doubles. With 4
            ' variables, node 2 variable 1 sits at 2 * 4 + 1 = 9.
            Dim varloc As Integer = nodeID * _variables.Count + variableID
            ' A negative variable index, such as -1 for a column the zone lacks, or a negative
            ' combined offset yields NaN.
            If variableID < 0 OrElse varloc < 0 Then Return Double.NaN
            Return _variableData(varloc)
        End Get
        Set(ByVal value As Double)
            Dim varloc As Integer = nodeID * _variables.Count + variableID
            _variableData(varloc) = value
        End Set
    End Property
    ''' <summary>
    ''' One flag per node, shared by all variables of that node.
    ''' </summary>
    Public Property IsDatumBlanked(ByVal nodeID As Integer) As Boolean
        Get
            Dim varloc As Integer = nodeID
            If varloc < 0 Then Return False
            Return _variableBlanked(varloc)
        End Get
        Set(ByVal value As Boolean)
            Dim varloc As Integer = nodeID
            _variableBlanked(varloc) = value
        End Set
    End Property
    ''' <summary>
    ''' ALL_CORNERS blanks an element only when every corner node is blanked, ANY_CORNER when at
    ''' least one is, and PRIMARY_CORNER when corner 0 is.
    ''' </summary>
    <Serializable()> Public Enum BLANKING_MODE
        ALL_CORNERS = 0
        ANY_CORNER = 1
        PRIMARY_CORNER = 2
    End Enum
    ''' <summary>
    ''' Applies the same rules as BlankThisElementFace through the stored connectivity. ANY_CORNER
    ''' with no blanked corner falls through to False.
    ''' </summary>
    Public ReadOnly Property IsElementBlanked(ByVal elementId As Integer) As Boolean
        Get
            Select Case _blankingMode
                Case BLANKING_MODE.ALL_CORNERS
                    For i As Integer = 0 To ElementNodeCount - 1
                        If Not IsDatumBlanked(Node(elementId, i)) Then Return False
                    Next
                    Return True
                Case BLANKING_MODE.ANY_CORNER
                    For i As Integer = 0 To ElementNodeCount - 1
                        If Me.IsDatumBlanked(Node(elementId, i)) Then Return True
                    Next
                Case BLANKING_MODE.PRIMARY_CORNER
                    Return Me.IsDatumBlanked(Node(elementId, 0))
            End Select
            Return False
        End Get
    End Property

    '_elementData the mapping index from the element -> vertex ID
    '  this is essentially a flat list of connections, the Node(elementid,elementnodeid)
    '    can also be called element connection data.
    '  e.g. Node(eid+1,enid) gives the integer value of the mesh position of element enid+1 on 
    '    element vertex enid+1.  
    Public Property Node(ByVal elementID As Integer, ByVal elementNodeID As Integer) As Integer
        Get
            ' Connectivity is element-major with ElementNodeCount slots per element. On a triangle
            ' zone, element 4 corner 2 is slot 4 * 3 + 2 = 14. Capacity fills unused slots with
            ' -1.
            Dim loc As Integer = elementID * ElementNodeCount + elementNodeID
            Return _elementData(loc)
        End Get
        Set(ByVal value As Integer)
            Dim loc As Integer = elementID * ElementNodeCount + elementNodeID
            _elementData(loc) = value
        End Set
    End Property
    Public Property Nodes(ByVal elementID As Integer, ByVal elementNodeID As Integer, ByVal count As Integer) As Integer()
        Get
            ' count slots are copied from the element's start plus elementNodeID. A count past the
            ' element's end runs into the next element's nodes.
            Dim loc As Integer = elementID * ElementNodeCount + elementNodeID
            Dim nodeList(count - 1) As Integer
            Array.Copy(_elementData, loc, nodeList, 0, count)
            Return nodeList
        End Get
        Set(ByVal values As Integer())
            Dim loc As Integer = elementID * ElementNodeCount + elementNodeID
            Array.Copy(values, 0, _elementData, loc, count)
        End Set
    End Property
    Public Property ElementFaceMap(ByVal elementID As Integer, ByVal elementFace As Integer) As Integer
        Get
            ' One slot per element face, indexed by face id. Capacity stores -1 for a face with no
            ' surface.
            Dim loc As Integer = elementID * ElementFaceCount + elementFace
            Return _elementDataSurfaceMapping(loc)
        End Get
        Set(value As Integer)
            Dim loc As Integer = elementID * ElementFaceCount + elementFace
            _elementDataSurfaceMapping(loc) = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property NodeCount() As Integer
        Get
            If _variables.Count = 0 Then Return 0
            ' Uses integer division, so a trailing partial row is not counted as a node.
            Return _variableData.Length \ _variables.Count
        End Get
    End Property

    'Numbers Of Data Items
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property ElementCount() As Integer
        Get
            ' Reports 0 while no variables are defined, even if connectivity is loaded.
            If _variables.Count = 0 Then Return 0
            Return _elementData.Length \ ElementNodeCount
        End Get
    End Property
#End Region

#Region "Specialized Data Access Functions: Element Nodes, Node Coordinates, Deformed Node Coordinates, Surfaces, External Faces, Blanking"
    Public Property CoordinateX(ByVal nodeID As Integer) As Double
        Get
            Return Datum(nodeID, _indexX)
        End Get
        Set(value As Double)
            Datum(nodeID, _indexX) = value
        End Set
    End Property
    Public Property CoordinateY(ByVal nodeID As Integer) As Double
        Get
            Return Datum(nodeID, _indexY)
        End Get
        Set(value As Double)
            Datum(nodeID, _indexY) = value
        End Set
    End Property
    Public Property CoordinateZ(ByVal nodeID As Integer) As Double
        Get
            Return Datum(nodeID, _indexZ)
        End Get
        Set(value As Double)
            Datum(nodeID, _indexZ) = value
        End Set
    End Property
    Public Property DeformedCoordinateX(ByVal nodeID As Integer) As Double
        Get
            Return Datum(nodeID, _indexXM)
        End Get
        Set(value As Double)
            Datum(nodeID, _indexXM) = value
        End Set
    End Property
    Public Property DeformedCoordinateY(ByVal nodeID As Integer) As Double
        Get
            Return Datum(nodeID, _indexYM)
        End Get
        Set(value As Double)
            Datum(nodeID, _indexYM) = value
        End Set
    End Property
    Public Property DeformedCoordinateZ(ByVal nodeID As Integer) As Double
        Get
            Return Datum(nodeID, _indexZM)
        End Get
        Set(value As Double)
            Datum(nodeID, _indexZM) = value
        End Set
    End Property

    'Retrieves the proper NodeID from the MeshIndex.  Note that ElementNodeMapping and FillIndicesAlternate
    'are treated as if they were appended together.  This is used for running on NodeInHighlightedElement.  This
    'necessity is due to SurfaceID rectification.  Any surface extracted has perfect mesh connectivity.
    Public ReadOnly Property NodeIDFromMeshIndex(ByVal meshIndex As Integer) As Integer
        Get
            ' Fill and alternate indices form one numbering. With 30 entries in _fillIndices, mesh
            ' index 32 reads _fillIndicesAlternate(2). Both then go through _elementNodeMapping to
            ' reach a node ID.
            If meshIndex >= _fillIndices.Count Then
                Return Me._elementNodeMapping(Me._fillIndicesAlternate(meshIndex - _fillIndices.Count))
            Else
                Return Me._elementNodeMapping(Me._fillIndices(meshIndex))
            End If
        End Get
    End Property

    'Used for main selection where _fillIndices is always referenced.
    Public ReadOnly Property NodeIDFromGLElementVertex(ByVal vertexIndex As Integer) As Integer
        Get
            ' _elementNodeMapping holds one node ID per vertex in the coordinate buffer, so a
            ' buffer vertex maps straight back to its node.
            Return _elementNodeMapping(vertexIndex)
        End Get
    End Property
    Public ReadOnly Property ElementIDFromGLElement(ByVal elementIndex As Integer) As Integer
        Get
            ' One entry per emitted triangle; a full quadrilateral face adds two entries and a
            ' line segment adds two.
            Return _elementElementMapping(elementIndex)
        End Get
    End Property
    Public Property IsExternal(ByVal elementID As Integer, ByVal elementFaceID As Integer) As Boolean
        Get
            ' The face id comes from the face-order arrays, not from the loop position over index
            ' groups.
            Dim loc As Integer = elementID * ElementFaceCount + elementFaceID
            Return _elementExternal(loc)
        End Get
        Set(ByVal value As Boolean)
            Dim loc As Integer = elementID * ElementFaceCount + elementFaceID
            _elementExternal(loc) = value
        End Set
    End Property

    Private _variableMinimums As New List(Of Double)
    Private _variableMaximums As New List(Of Double)
    Private _currentSurface As Integer = -1
    Private _numSurfaces As Integer = 0
    Private _includeInCalculationsForCurrentStage As Boolean = True

    'Accessor: min and max values over whole zone, even across all stages.
    <Xml.Serialization.XmlIgnore()> Public Property VariableMinimums() As List(Of Double)
        Get
            Return _variableMinimums
        End Get
        Set(ByVal value As List(Of Double))
            _variableMinimums = value
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()> Public Property VariableMaximums() As List(Of Double)
        Get
            Return _variableMaximums
        End Get
        Set(ByVal value As List(Of Double))
            _variableMaximums = value
        End Set
    End Property

    <Xml.Serialization.XmlIgnore()> Public Property CurrentSurface() As Integer
        Get
            ' -1 draws every surface. Any other value splits tetrahedron triangles between the
            ' fill and alternate buffers on the next CalculateVertexData.
            Return _currentSurface
        End Get
        Set(ByVal values As Integer)
            _currentSurface = values
        End Set
    End Property
    <Xml.Serialization.XmlIgnore()> Public ReadOnly Property NumSurfaces() As Integer
        Get
            ' One more than the largest surface id seen on an emitted tetrahedron face, and zero
            ' otherwise.
            Return _numSurfaces
        End Get
    End Property
    'When false then no triangles come out of the Zoned.RefreshGL.
    <Xml.Serialization.XmlIgnore()> Public Property IncludeInCalculationsForCurrentStage() As Boolean
        Get
            Return _includeInCalculationsForCurrentStage
        End Get
        Set(ByVal value As Boolean)
            _includeInCalculationsForCurrentStage = value
        End Set
    End Property
    Public ReadOnly Property NodeInCurrentSurface(ByVal nodeID As Integer) As Boolean
        Get
            ' Meaningful after CalculateVertexData. Only the tetrahedron path clears it to False;
            ' every other path leaves it True for all nodes.
            Return _nodeInCurrentSurface(nodeID)
        End Get
    End Property
#End Region

#Region "Title Data: Zone, Region, Layer, Stage, Time, and System Type"

    'Useful functions for this data transfer task are found in CalroTec.Utilities.Conversion
    'this data allows data transfer
    '  compression = compress the data.
    'To compress, pick the smallest number that represents the data and then an integer index
    ' that is ordered from least to greatest.  Having this sorted indexing allows for the 
    ' strings to be sorted quickly and allows for deletion from the data table as much easier.

    '
    ' actually u1 for the VariableData elements is simply a quicker way to get that data for a particuar node.
    '
    <Xml.Serialization.XmlElement("Nodes")> Public Property XMLNodes() As String
        Get
            ' Only variable values, blanking flags and connectivity go to XML as text. Private
            ' fields, including the coordinate indices, external flags and surface mapping, are
            ' not written, so after loading they must be rebuilt through FindSystemType and
            ' Capacity before drawing.
            Return SYMENIA.CalroTec.Utilities.Conversion.Array1DToString(_variableData, -1)
        End Get
        Set(ByVal value As String)
            _variableData = SYMENIA.CalroTec.Utilities.Conversion.StringToArray1D_Double(value)
        End Set
    End Property
    <Xml.Serialization.XmlElement("NodesBlanked")> Public Property XMLNodesBlanked() As String
        Get
            Return SYMENIA.CalroTec.Utilities.Conversion.Array1DToString(_variableBlanked, -1)
        End Get
        Set(ByVal value As String)
            _variableBlanked = SYMENIA.CalroTec.Utilities.Conversion.StringToArray1D_Boolean(value)
        End Set
    End Property
    <Xml.Serialization.XmlElement("Elements")> Public Property XMLElements() As String
        Get
            Return SYMENIA.CalroTec.Utilities.Conversion.Array1DToString(_elementData, -1)
        End Get
        Set(ByVal value As String)
            _elementData = SYMENIA.CalroTec.Utilities.Conversion.StringToArray1D_Integer(value)
        End Set
    End Property
    <Serializable()> Public Enum ELEMENT_TYPE
        'THREE_DIMMENSIONAL
        BRICK = 0
        HEXAHEDRON = 1
        'LINESEG (path line, two node, one egde)
        LINESEG = 2
        'MESH POLYGON
        POLYGON = 3
        'POLYHEDRAL (mesh polyhedra)
        POLYHEDRAL = 4
        'TWO_DIMMENSIONAL
        QUADRILATERAL = 5
        TETRAHEDRON = 6
        TRIANGLE = 7
    End Enum

    Private _fullTitle As String = ""
    Public Property FullTitle() As String
        Get
            Return _fullTitle
        End Get
        Set(ByVal Value As String)
            _fullTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' NULL, like any system type other than 3D and the two 1D types, takes the 2D branch in
    ''' CalculateVertexData.
    ''' </summary>
    Private _systemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE = SVSFEModels.GeneralDEF.SYSTEM_TYPE.NULL
    Public Property SystemType() As SVSFEModels.GeneralDEF.SYSTEM_TYPE
        Get
            Return _systemType
        End Get
        Set(ByVal Value As SVSFEModels.GeneralDEF.SYSTEM_TYPE)
            _systemType = Value
        End Set
    End Property

    Private _variables As New List(Of String)
    Public Property Variables() As List(Of String)
        Get
            Return _variables
        End Get
        Set(ByVal Value As List(Of String))
            _variables = Value
        End Set
    End Property
    Private _indexX As Integer = -1
    Private _indexY As Integer = -1
    Private _indexZ As Integer = -1
    Private _indexXM As Integer = -1
    Private _indexYM As Integer = -1
    Private _indexZM As Integer = -1
    Private _hasDeformedCoordinates As Boolean = False
    ''' <summary>
    ''' With these defaults the 1D band runs from -0.5 to 0.5.
    ''' </summary>
    Private _center1D As Double = 0
    Private _width1D As Double = 1

    Public Property Center1D() As Double
        Get
            Return _center1D
        End Get
        Set(ByVal Value As Double)
            _center1D = Value
        End Set
    End Property
    Public Property Width1D() As Double
        Get
            Return _width1D
        End Get
        Set(ByVal Value As Double)
            _width1D = Value
        End Set
    End Property

    Private _regionName As String = ""
    Private _layerName As String = ""
    Public Property RegionName() As String
        Get
            Return _regionName
        End Get
        Set(ByVal Value As String)
            _regionName = Value
        End Set
    End Property
    Public Property LayerName() As String
        Get
            Return _layerName
        End Get
        Set(ByVal Value As String)
            _layerName = Value
        End Set
    End Property
    Public ReadOnly Property RegionLayerName() As String
        Get
            ' Only Nothing drops the separator, so an empty layer name still yields the region
            ' name followed by "/".
            If _layerName Is Nothing Then Return _regionName
            Return _regionName & "/" & _layerName
        End Get
    End Property
    Private _layerNumber As Integer = -1
    Public Property LayerNumber() As Integer
        Get
            Return _layerNumber
        End Get
        Set(ByVal Value As Integer)
            _layerNumber = Value
        End Set
    End Property

    'time related
    '  triggers dependent on time data
    Private _stageNumber As Integer = -1
    Private _hasTimeIndex As Boolean = False
    Private _currentTime As Double = 0

    Public Property StageNumber() As Integer
        Get
            Return _stageNumber
        End Get
        Set(ByVal Value As Integer)
            _stageNumber = Value
        End Set
    End Property
    Public Property HasTimeIndex() As Boolean
        Get
            Return _hasTimeIndex
        End Get
        Set(ByVal Value As Boolean)
            _hasTimeIndex = Value
        End Set
    End Property
    Public Property CurrentTime() As Double
        Get
            Return _currentTime
        End Get
        Set(ByVal Value As Double)
            _currentTime = Value
        End Set
    End Property
    Public Property TimeAndStageIndex() As Integer
        Get
            Return _timeAndStageIndex
        End Get
        Set(ByVal Value As Integer)
            _timeAndStageIndex = Value
        End Set
    End Property
    Private _timeAndStageIndex As Integer = -1

    Private _friendlyDescription As String = ""
    Public Property FriendlyDescription() As String
        Get
            Return _friendlyDescription
        End Get
        Set(ByVal Value As String)
            _friendlyDescription = Value
        End Set
    End Property
    Private _fosName As String = ""
    Public Property FOSName() As String
        Get
            Return _fosName
        End Get
        Set(ByVal Value As String)
            _fosName = Value
        End Set
    End Property

    Private _blankingMode As BLANKING_MODE = BLANKING_MODE.ALL_CORNERS
    Public Property BlankingMode() As BLANKING_MODE
        Get
            Return _blankingMode
        End Get
        Set(ByVal Value As BLANKING_MODE)
            _blankingMode = Value
        End Set
    End Property
    ''' <summary>
    ''' Set this before Capacity, since every size there depends on ElementNodeCount and
    ''' ElementFaceCount.
    ''' </summary>
    Private _elementType As ELEMENT_TYPE = ELEMENT_TYPE.TRIANGLE
    Public Property ElementType() As ELEMENT_TYPE
        Get
            Return _elementType
        End Get
        Set(ByVal Value As ELEMENT_TYPE)
            _elementType = Value
        End Set
    End Property
#End Region

#Region "Memory Management: Capacity, Member Copy, Deep Copy, to String"
    'Memory Functions
    '
    'Capacity - can either reduce or increase the memory footprint of the mesh.  This reallocates the data
    'holders whose size is based off the number of elements and nodes.  This impacts a master array so pay close
    'attention when reducing the memory.  As a general rule you might not need it but we are using this for animations 
    'and when working with large data sets.
    '
    'Member copy - In more complex classes that we are circling back and fixing this is a more 
    ' Common pattern, if you want to do the equivalent of what the copy constructor is doing we wrote some code
    ' that just gets the job done called member copy.
    'then just return the value of the member copy class type as a separate thread like how the behaviors
    ' memeber copy and deep copy were previously implemented.

    'Deep Copy and To/From String -back when dataNodes were 1d arrays, dataNodesSurface was included in
    ' the output of these methods, on complete verification this was removed.
    '
    'Deep Copy takes the member variables between two objects and copies them.
    'Object - reference a var of the same type and it will family search all the base class memeber data into current object.

#Region "Capacity"
    ''' <summary>
    ''' Arrays only grow: each new length is the larger of the old length and the requested one. New
    ''' slots get fixed start values: NaN for data, -1 for connectivity and surface ids, True for
    ''' external and in-surface flags, and False for blanking. Set Variables and ElementType first;
    ''' with 3 variables and 100 nodes, the data array becomes 300 doubles.
    ''' </summary>
    Public Sub Capacity(ByVal nodeCount As Integer, ByVal elementCount As Integer)
        Dim oldLen As Integer = If(_variableData Is Nothing, 0, _variableData.Length)
        ReDim Preserve _variableData(Math.Max(oldLen, nodeCount * _variables.Count) - 1)
        For i As Integer = oldLen To _variableData.Length - 1
            _variableData(i) = Double.NaN
        Next
        oldLen = If(_variableBlanked Is Nothing, 0, _variableBlanked.Length)
        ReDim Preserve _variableBlanked(Math.Max(oldLen, nodeCount) - 1)
        oldLen = If(_elementData Is Nothing, 0, _elementData.Length)
        ReDim Preserve _elementData(Math.Max(oldLen, elementCount * ElementNodeCount) - 1)
        For i As Integer = oldLen To _elementData.Length - 1
            _elementData(i) = -1
        Next
        oldLen = If(_elementExternal Is Nothing, 0, _elementExternal.Length)
        ReDim Preserve _elementExternal(Math.Max(oldLen, elementCount * ElementFaceCount) - 1)
        For i As Integer = oldLen To _elementExternal.Length - 1
            _elementExternal(i) = True
        Next
        oldLen = If(_elementDataSurfaceMapping Is Nothing, 0, _elementDataSurfaceMapping.Length)
        ReDim Preserve _elementDataSurfaceMapping(Math.Max(oldLen, elementCount * ElementFaceCount) - 1)
        For i As Integer = oldLen To _elementDataSurfaceMapping.Length - 1
            _elementDataSurfaceMapping(i) = -1
        Next
        oldLen = If(_nodeInCurrentSurface Is Nothing, 0, _nodeInCurrentSurface.Length)
        ReDim Preserve _nodeInCurrentSurface(Math.Max(oldLen, nodeCount) - 1)
        For i As Integer = oldLen To _nodeInCurrentSurface.Length - 1
            _nodeInCurrentSurface(i) = True
        Next
    End Sub
#End Region

    Public Sub SetNodeDataTo(ByVal nodeID As Integer, ByVal values() As Double)
        ' values is copied from the start of this node's row, so an array longer than
        ' Variables.Count spills into the following nodes.
        Dim index As Integer = nodeID * _variables.Count
        Array.Copy(values, 0, _variableData, index, values.Length)
    End Sub
    ''' <summary>
    ''' Sets every node's flag; _variableBlanked must already exist, for example through Capacity or
    ''' XML loading.
    ''' </summary>
    Public Sub ResetBlankingData()
        For i As Integer = 0 To _variableBlanked.Count - 1
            _variableBlanked(i) = False
        Next
    End Sub
    Public Sub SetBlankingData()
        For i As Integer = 0 To _variableBlanked.Count - 1
            _variableBlanked(i) = True
        Next
    End Sub

#Region "FindExternalFaces and Helper -- fundamental linear time algorithms"

    ''' <summary>
    ''' 2^21 = 2,097,152 is the most node IDs that fit in the 21-bit fields of the fast triangle
    ''' key. Three fields use 63 of the 64 bits.
    ''' </summary>
    Private Const FASTKEYLIMIT As Integer = 2 ^ 21
    ''' <summary>
    ''' Marks each element face external unless another element has a face with the same node set.
    ''' Faces are keyed by their sorted node IDs in a dictionary that keeps the first face seen.
    ''' Every later face with that key marks both itself and that first face internal. Capacity must
    ''' have sized _elementExternal first, and this must run before CalculateVertexData.
    ''' </summary>
    Public Sub FindExternalFaces()
        'Applies only to volumetric zones. To reduce execution loop delay
        '   for this code, we mark all drawn elements as External to the boundary
        '   because we don't show the internal boundaries.
        If _elementExternal IsNot Nothing Then
            For i As Integer = 0 To _elementExternal.Count - 1
                _elementExternal(i) = True
            Next
        End If
        ' This is only a capacity hint: 1000 elements pre-size the dictionaries for 2500 entries.
        Dim dbhash As Integer = CInt(ElementCount * 2.5)
        If _faceNodeData Is Nothing Then
            _faceNodeData = New Dictionary(Of Decimal, Integer)(dbhash)
        Else
            _faceNodeData.Clear()
        End If
        If _faceNodeDataTri Is Nothing Then
            _faceNodeDataTri = New Dictionary(Of ULong, Integer)(dbhash)
        Else
            _faceNodeDataTri.Clear()
        End If
        ' Returns after the reset, so ShowInternal leaves every face external.
        If Me.ShowInternal Then Return
        Dim s As Stopwatch = New Stopwatch
        s.Start()
        ' Tetrahedron faces use the UInt64 key only when every node ID fits in 21 bits; larger
        ' zones use the Decimal key.
        Dim fastKey As Boolean = NodeCount <= FASTKEYLIMIT
        For elementID As Integer = 0 To ElementCount - 1
            Dim nodeIDs(ElementNodeCount - 1) As Integer
            For nodeIndex As Integer = 0 To ElementNodeCount - 1
                nodeIDs(nodeIndex) = Node(elementID, nodeIndex)
            Next
            'find external faces of each element
            Select Case Me._elementType

                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    ' Blanking applies at per-element face level.
                    If BlankThisElementFace(nodeIDs) Then
                        ' A blanked element never enters the dictionary. A visible neighbour's
                        ' shared face therefore finds no match and stays external, closing the
                        ' surface.
                        For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                            'mark blanked
                            IsExternal(elementID, faceIndex) = False
                        Next
                        Continue For
                    End If
                    For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                        ' Start of the face group. For example, brick loop position 2 starts at 2
                        ' * 4 = 8, which holds node positions 7, 3, 2, 6.
                        Dim indexStartThisFace As Integer = faceIndex * Me.ElementTypeCount

                        'get each node of each face
                        Dim node0 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace))
                        Dim node1 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace + 1))
                        Dim node2 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace + 2))
                        Dim node3 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace + 3))

                        'count no. of unique node id's
                        Dim uniqueNodes As Integer = 0
                        ' Only changes between consecutive corners are counted. {4,4,9,9} has one
                        ' change, so the face has collapsed to an edge and is skipped. {4,4,9,12}
                        ' has two changes and is kept as a triangle.
                        If node0 <> node1 Then uniqueNodes += 1
                        If node1 <> node2 Then uniqueNodes += 1
                        If node2 <> node3 Then uniqueNodes += 1

                        If uniqueNodes < 2 Then ' 0 or 1, fewer than two sides, not a face.
                            IsExternal(elementID, ElementFaceOrder(faceIndex)) = False
                            Continue For
                        End If
                        FindExternalFacesHelperQuadrilateral(elementID, ElementFaceOrder(faceIndex), node0, node1, node2, node3)

                    Next

                Case ELEMENT_TYPE.QUADRILATERAL
                    ' Blanking applies at element level.
                    If BlankThisElementFace(nodeIDs) Then
                        For faceIndex As Integer = 0 To ElementFaceCount - 1
                            'mark blanked
                            IsExternal(elementID, faceIndex) = False
                        Next
                        Continue For
                    End If
                    For faceIndex As Integer = 0 To ElementFaceCount - 1
                        Dim indexStartThisFace As Integer = faceIndex * ElementTypeCount
                        Dim node0 As Integer = nodeIDs(ElementIndexOrder(indexStartThisFace))
                        Dim node1 As Integer = nodeIDs(ElementIndexOrder(indexStartThisFace + 1))
                        ' An edge whose two ends are the same node is not drawn and never enters
                        ' the dictionary.
                        If node0 = node1 Then
                            IsExternal(elementID, ElementFaceOrder(faceIndex)) = False
                            Continue For
                        End If
                        FindExternalFacesHelperEdge(elementID, ElementFaceOrder(faceIndex), node0, node1)

                    Next
                Case ELEMENT_TYPE.TETRAHEDRON
                    ' Blanking applies at element level.
                    If BlankThisElementFace(nodeIDs) Then
                        For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                            'mark blanked
                            IsExternal(elementID, faceIndex) = False
                        Next
                        Continue For
                    End If
                    For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                        Dim indexStartThisFace As Integer = faceIndex * Me.ElementTypeCount

                        Dim node0 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace))
                        Dim node1 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace + 1))
                        Dim node2 As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace + 2))
                        ' Both helpers classify faces the same way; they differ only in key type.
                        If fastKey Then
                            Me.FindExternalFacesHelperTriangleFast(elementID, Me.ElementFaceOrder(faceIndex), node0, node1, node2)
                        Else
                            Me.FindExternalFacesHelperTriangle(elementID, Me.ElementFaceOrder(faceIndex), node0, node1, node2)
                        End If

                    Next

                Case ELEMENT_TYPE.TRIANGLE
                    ' Blanking applies at element level.
                    If BlankThisElementFace(nodeIDs) Then
                        For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                            'mark blanked
                            IsExternal(elementID, faceIndex) = False
                        Next
                    Else
                        ' Triangle edges are not paired, so every edge of a visible triangle is
                        ' external.
                        For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                            'always external
                            IsExternal(elementID, faceIndex) = True
                        Next
                    End If

                Case ELEMENT_TYPE.LINESEG
                    ' Blanking applies at element level.
                    If BlankThisElementFace(nodeIDs) Then
                        For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                            'mark blanked
                            IsExternal(elementID, faceIndex) = False
                        Next
                    Else
                        ' Each end is one face. An end node shared with another segment becomes
                        ' internal, which decides whether CalculateVertexDataLineSeg draws an end
                        ' cap there.
                        For faceIndex As Integer = 0 To Me.ElementFaceCount - 1
                            Dim indexStartThisFace As Integer = faceIndex * Me.ElementTypeCount
                            Dim nodeID As Integer = nodeIDs(Me.ElementIndexOrder(indexStartThisFace))
                            FindExternalFacesHelperEndpoint(elementID, Me.ElementFaceOrder(faceIndex), nodeID)
                        Next
                    End If

                Case Else
                    Throw New System.IO.InvalidDataException("Not implemented")
            End Select
        Next
        ' Entries are dropped once classification is done, but the dictionaries stay for reuse by
        ' the next call.
        _faceNodeData.Clear()
        _faceNodeDataTri.Clear()
        ' Elapsed time is logged at Trace level only.
        NLog.LogManager.GetCurrentClassLogger.Trace("  FindExternalFaces Time: {0} ms", s.ElapsedMilliseconds)
    End Sub
    ''' <summary>
    ''' Applies the same three rules as IsElementBlanked, but to node IDs already gathered.
    ''' ALL_CORNERS with an empty array returns True.
    ''' </summary>
    Private Function BlankThisElementFace(ByVal nodeIDs() As Integer) As Boolean
        Select Case _blankingMode
            Case BLANKING_MODE.ALL_CORNERS 'all corners blanked required
                For i As Integer = 0 To nodeIDs.Length - 1
                    If Not IsDatumBlanked(nodeIDs(i)) Then Return False
                Next
                Return True
            Case BLANKING_MODE.ANY_CORNER 'any single corners blanked
                For i As Integer = 0 To nodeIDs.Length - 1
                    If Me.IsDatumBlanked(nodeIDs(i)) Then Return True
                Next
            Case BLANKING_MODE.PRIMARY_CORNER 'one corner used
                Return IsDatumBlanked(nodeIDs(0))
        End Select
        Return False
    End Function
    Private Sub FindExternalFacesHelperEdge(ByVal elementID As Integer, ByVal elementFaceID As Integer, ByVal node0 As Integer, ByVal node1 As Integer)
        Dim nodeIDs() As Integer = {node0, node1}
        ' Builds an order-independent key: edge (7,3) becomes (3,7) and, with 10 nodes, key 3 * 10
        ' + 7 = 37.
        If nodeIDs(0) > nodeIDs(1) Then
            Dim temp As Integer = nodeIDs(1)
            nodeIDs(1) = nodeIDs(0)
            nodeIDs(0) = temp
        End If
        Dim key As Decimal = CDec(nodeIDs(0)) * Me.NodeCount + CDec(nodeIDs(1))
        ' The stored value packs element and face together. With 4 faces, element 10 face 3 is 43,
        ' and \ and Mod by the face count recover 10 and 3.
        Dim surfaceEntryForThisFace As Integer = elementID * ElementFaceCount + elementFaceID

        'create hash key for the set of nodeIDs for this face
        'if a key similar to this key already exists in the face dictionary, the face is both instances is internal.
        'This only removes the first instance of the face (in key size order),
        ' second instance and initial space retain the same key.  Can't replace the key.
        If _faceNodeData.ContainsKey(key) Then
            IsExternal(elementID, elementFaceID) = False
            ' The first owner was marked external when it was added, so it is decoded from the
            ' packed value and marked internal here as well.
            IsExternal(_faceNodeData(key) \ ElementFaceCount, _faceNodeData(key) Mod ElementFaceCount) = False
        Else
            _faceNodeData.Add(key, surfaceEntryForThisFace)
        End If
    End Sub
    Private Sub FindExternalFacesHelperEndpoint(ByVal elementID As Integer, ByVal elementFaceID As Integer, ByVal node0 As Integer)
        ' The node ID itself is the key, so a segment end is matched only by another end at the
        ' same node.
        Dim key As Decimal = node0
        Dim surfaceEntryForThisFace As Integer = elementID * ElementFaceCount + elementFaceID

        If _faceNodeData.ContainsKey(key) Then
            IsExternal(elementID, elementFaceID) = False
            IsExternal(_faceNodeData(key) \ ElementFaceCount, _faceNodeData(key) Mod ElementFaceCount) = False
        Else
            _faceNodeData.Add(key, surfaceEntryForThisFace)
        End If
    End Sub
    Private Sub FindExternalFacesHelperQuadrilateral(ByVal elementID As Integer, ByVal elementFaceID As Integer, ByVal node0 As Integer, ByVal node1 As Integer, ByVal node2 As Integer, ByVal node3 As Integer)

        Dim nodeIDs() As Integer = {node0, node1, node2, node3}
        ' Sorting makes the key independent of winding and starting corner, so two bricks that
        ' list a shared face in opposite order still find the same key.
        Array.Sort(nodeIDs)

        Dim key As Decimal
        ' Each case builds a base-NodeCount number from the sorted IDs and drops one copy of a
        ' repeated ID. With 10 nodes, {2,3,5,7} gives ((2*10+3)*10+5)*10+7 = 2357 and {2,2,5,7}
        ' gives 257, so a collapsed face keys like a three-node face.
        If (nodeIDs(0) = nodeIDs(1)) Then ' A A B C
            key = CDec(nodeIDs(1)) * Me.NodeCount
            key = key + CDec(nodeIDs(2))
            key = key * Me.NodeCount
            key = key + CDec(nodeIDs(3))
        ElseIf (nodeIDs(1) = nodeIDs(2)) Then ' A B B C
            key = CDec(nodeIDs(0)) * Me.NodeCount
            key = key + CDec(nodeIDs(1))
            key = key * Me.NodeCount
            key = key + CDec(nodeIDs(3))
        ElseIf (nodeIDs(2) = nodeIDs(3)) Then ' A B C C
            key = CDec(nodeIDs(0)) * Me.NodeCount
            key = key + CDec(nodeIDs(1))
            key = key * Me.NodeCount
            key = key + CDec(nodeIDs(2))
        Else ' A B C D
            key = CDec(nodeIDs(0)) * Me.NodeCount
            key = key + CDec(nodeIDs(1))
            key = key * Me.NodeCount
            key = key + CDec(nodeIDs(2))
            key = key * Me.NodeCount
            key = key + CDec(nodeIDs(3))
        End If

        Dim surfaceEntryForThisFace As Integer = elementID * Me.ElementFaceCount + elementFaceID
        Dim lastElementID As Integer = -1
        ' TryGetValue tests for the key and fetches the packed first owner in one lookup.
        If Me._faceNodeData.TryGetValue(key, lastElementID) Then
            ' 3 or 4 n with a corner is a three or four way valence; blanked. Loses outer edge.
            Me.IsExternal(elementID, elementFaceID) = False
            Me.IsExternal(lastElementID \ Me.ElementFaceCount, lastElementID Mod Me.ElementFaceCount) = False
        Else
            _faceNodeData.Add(key, surfaceEntryForThisFace)
        End If
    End Sub

    Dim _faceNodeData As Dictionary(Of Decimal, Integer) = Nothing
    Dim _faceNodeDataTri As Dictionary(Of UInt64, Integer) = Nothing

    Private Sub FindExternalFacesHelperTriangle(ByVal elementID As Integer, ByVal elementFaceID As Integer, ByVal node0 As Integer, ByVal node1 As Integer, ByVal node2 As Integer)
        ' basic bubble search to sort - up to 3 operations, 3 conditionals each (with conditional swap)
        If node0 > node1 Then node0.SwapWith(node1)
        If node1 > node2 Then node1.SwapWith(node2)
        If node0 > node1 Then node0.SwapWith(node1)
        ' The key assumes node0 <= node1 <= node2 after the compare-swaps above, so any ordering
        ' of one face gives one key. Decimal holds values up to about 7.9e28, which is more than
        ' NodeCount cubed for any Integer count.
        Dim key As Decimal = ((CDec(node0) * Me.NodeCount + CDec(node1)) * Me.NodeCount + CDec(node2))

        Dim lastElementID As Integer = 0
        If Me._faceNodeData.TryGetValue(key, lastElementID) Then
            ' 3 N with face is a three way valence; blanked face.
            Me.IsExternal(elementID, elementFaceID) = False
            Me.IsExternal(lastElementID \ Me.ElementFaceCount, lastElementID Mod Me.ElementFaceCount) = False
        Else
            _faceNodeData.Add(key, elementID * Me.ElementFaceCount + elementFaceID)
        End If
    End Sub
    Private Sub FindExternalFacesHelperTriangleFast(ByVal elementID As Integer, ByVal elementFaceID As Integer, ByVal node0 As Integer, ByVal node1 As Integer, ByVal node2 As Integer)
        ' basic bubble search to sort - up to 3 operations, 3 conditionals each (with conditional swap)
        If node0 > node1 Then node0.SwapWith(node1)
        If node1 > node2 Then node1.SwapWith(node2)
        If node0 > node1 Then node0.SwapWith(node1)
        ' Each ID sits in its own 21-bit field, so sorted IDs 1, 2, 3 give 1 + 2 * 2^21 + 3 *
        ' 2^42. No field overlaps another while every ID is below FASTKEYLIMIT.
        Dim key As UInt64 = CType(node0, UInt64) Or (CType(node1, UInt64) << 21) Or (CType(node2, UInt64) << 42)

        Dim lastElementID As Integer = 0
        If Me._faceNodeDataTri.TryGetValue(key, lastElementID) Then
            ' 3 N with face is a three way valence; blanked face.
            Me.IsExternal(elementID, elementFaceID) = False
            Me.IsExternal(lastElementID \ Me.ElementFaceCount, lastElementID Mod Me.ElementFaceCount) = False
        Else
            _faceNodeDataTri.Add(key, elementID * Me.ElementFaceCount + elementFaceID)
        End If
    End Sub
#End Region

#Region "OpenGL Compatible Primitive Data: Element, Deformed, and Bounds of Node Data (Buffer and Mesh Indices)"
    ''' <summary>
    ''' Rebuilds every GL buffer from scratch and dispatches on system type and element type.
    ''' FindSystemType has to run first. FindExternalFaces must also run first for every type except
    ''' the quadrilateral, since those paths read the external flags. Throws InvalidDataException
    ''' for an element type that has no path under the current system type.
    ''' </summary>
    Public Sub CalculateVertexData()
        _elementNodeMapping.Clear()
        _elementElementMapping.Clear()
        _elementCoordinates.Clear()
        _elementDeformedCoordinates.Clear()
        ' Bounds start inverted so the first coordinate added sets both ends. If no vertex is
        ' emitted, they stay at MaxValue and MinValue.
        _elementBounds = New Double(5) {Double.MaxValue, Double.MinValue, _
                                        Double.MaxValue, Double.MinValue, _
                                        Double.MaxValue, Double.MinValue}
        _elementDeformedBounds = New Double(5) {Double.MaxValue, Double.MinValue, _
                                        Double.MaxValue, Double.MinValue, _
                                        Double.MaxValue, Double.MinValue}

        _fillIndices.Clear()
        _fillIndicesAlternate.Clear()
        _meshIndices.Clear()
        _outlineIndices.Clear()

        If _faceNodeData IsNot Nothing Then _faceNodeData.Clear()
        If _faceNodeDataTri IsNot Nothing Then _faceNodeDataTri.Clear()
        _numSurfaces = 0
        'Data Coordinates - Accounting For Deformed Coordinates
        If _variableData Is Nothing OrElse _variableData.Length = 0 Then Return

        'For OpenGL Rendering Mapping
        _variableMinimums.Clear()
        _variableMaximums.Clear()
        ' Minimums and maximums are seeded from node 0 so they cover every node. Empty data
        ' returns above with all buffers cleared and the previous ranges left as they were.
        For varID As Integer = 0 To _variables.Count - 1

            _variableMinimums.Add(_variableData(varID))
            _variableMaximums.Add(_variableData(varID))
        Next
        For nodeID As Integer = 0 To _variableData.Length \ _variables.Count - 1
            For varID As Integer = 0 To _variables.Count - 1
                _variableMinimums(varID) = Math.Min(_variableMinimums(varID), Me.Datum(nodeID, varID))
                _variableMaximums(varID) = Math.Max(_variableMaximums(varID), Me.Datum(nodeID, varID))
            Next
        Next

        ' Reset to all True; only the tetrahedron path narrows it to the current surface.
        For i As Integer = 0 To _nodeInCurrentSurface.Length - 1
            _nodeInCurrentSurface(i) = True
        Next

        If Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            Select Case Me._elementType
                Case ELEMENT_TYPE.TETRAHEDRON
                    CalculateVertexDataTetrahedron()
                Case ELEMENT_TYPE.TRIANGLE
                    CalculateVertexDataTriangle()
                Case ELEMENT_TYPE.QUADRILATERAL
                    CalculateVertexDataQuadrilateral()
                Case ELEMENT_TYPE.BRICK, ELEMENT_TYPE.HEXAHEDRON
                    CalculateVertexDataBrick()
                Case Else
                    Throw New System.IO.InvalidDataException(String.Format("Element type {0} not support for 3D zone", Me._elementType.ToString))
            End Select
        ElseIf Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
            'One Dimmension 
            Select Case Me._elementType
                Case ELEMENT_TYPE.LINESEG
                    CalculateVertexDataLineSeg(True)
                Case Else
                    Throw New System.IO.InvalidDataException(String.Format("Element type {0} not support for 1D zone", Me._elementType.ToString))
            End Select
        ElseIf Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            'One Dimmension 
            Select Case Me._elementType
                Case ELEMENT_TYPE.LINESEG
                    CalculateVertexDataLineSeg(False)
                Case Else
                    Throw New System.IO.InvalidDataException(String.Format("Element type {0} not support for 1D zone", Me._elementType.ToString))
            End Select
        Else
            'Axisymmetric
            'Polar
            'Two Dimensional Capacity
            Select Case Me._elementType
                Case ELEMENT_TYPE.QUADRILATERAL
                    CalculateVertexDataQuadrilateral()
                Case ELEMENT_TYPE.TRIANGLE
                    CalculateVertexDataTriangle()
                Case Else
                    Throw New System.IO.InvalidDataException(String.Format("Element type {0} not support for 2D zone", Me._elementType.ToString))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Returns a fresh array, so the face loops can rewrite node IDs without touching connectivity.
    ''' </summary>
    Private Function GetElementNodeIDs(ByVal elementId As Integer) As Integer()
        Return Nodes(elementId, 0, ElementNodeCount)
    End Function

    'REQUIRES THAT FindExternalFaces(default) BE CALLED BEFORE HAND.
    Public Sub CalculateVertexDataBrick()
        'Is critical to note that the ElementNodeMapping has most of it's values doubled.  It is 3 * the number of faces
        'Except at the border there is no way to check if there is a face before hand.
        'So we just fill the nodes every time.  So we get 2 triangles for every face.  Where the mesh index overlaps bacause of co-planar triangles
        'we discard one of the sets of triangles and skip it.
        Dim vertexIndex As Integer = 0
        ' Emits one triangle, or one quad as two triangles, per external face. Vertices are not
        ' shared between faces, so vertexIndex counts buffer vertices, and _elementNodeMapping
        ' gains exactly one node ID per vertex.
        For elementID As Integer = 0 To Me.ElementCount - 1 ' also works (and same results) for Me.NodeCount (control-test)
            Dim elementNodeIDs() As Integer = Me.GetElementNodeIDs(elementID)
            For faceID As Integer = 0 To Me.ElementFaceCount - 1
                ' The loop position picks the node group while the face id picks the external
                ' flag, matching how FindExternalFaces stored them.
                Dim actualFaceID As Integer = Me.ElementFaceOrder(faceID)
                If Me.IsExternal(elementID, actualFaceID) Then
                    Dim faceNodeIndexBase As Integer = (faceID * Me.ElementTypeCount)
                    'Works only for partially degenerate quadrilaterals, triangles with the same node appearing
                    Dim node0 As Integer = elementNodeIDs(Me.ElementIndexOrder(faceNodeIndexBase + 0))
                    Dim node1 As Integer = elementNodeIDs(Me.ElementIndexOrder(faceNodeIndexBase + 1))
                    Dim node2 As Integer = elementNodeIDs(Me.ElementIndexOrder(faceNodeIndexBase + 2))
                    Dim node3 As Integer = elementNodeIDs(Me.ElementIndexOrder(faceNodeIndexBase + 3))

                    '*****TRIANGLE LOGIC*****
                    'These 'If' statements check to see if node3 is a unique node.
                    'i.e. - the first and last node (node3 and node0) are always identical
                    'so we must figure out if there is a 4th node, or if the 3rd node
                    'is the last unique node.

                    'At this point, it is the fifth node in the case of a hexahedron element.
                    'It may be a 4th node in the case of a tetrahedron element or the
                    'actual 4th node for a brick element.
                    Dim forceVertex As Boolean = True
                    ' A repeated corner turns the face into a triangle: {5,5,8,9} becomes 5, 8, 9
                    ' with three vertices.
                    If node0 = node1 Then ' If the first and second nodes are identical,
                        node1 = node2     '   then the 3rd node is duplicated and the
                        node2 = node3     '   4th node is moved to the 3rd node place.
                        forceVertex = False
                    ElseIf node1 = node2 Then ' Likewise, if the 2nd and 3rd node are
                        node2 = node3         '   identical, then the 4th node is moved
                        forceVertex = False   '   to the 3rd node place.
                    ElseIf node2 = node3 Then ' Now if the 3rd and forth nodes are identical
                        'node2 STAYS THE SAME '   then the 3rd node stays the same.
                        forceVertex = False
                    End If
                    'node0 STAYS THE SAME     'One way or another, the first node stays the same.
                    If node3 = -1 Then
                        node3 = node2
                        forceVertex = False
                    ElseIf node2 = -1 Then
                        node2 = node1
                        forceVertex = False
                    ElseIf node1 = -1 Then
                        node1 = node0
                        forceVertex = False
                    ElseIf node0 = -1 Then
                        node0 = node3
                        forceVertex = False
                    End If

                    Me._elementElementMapping.Add(elementID)
                    Me._elementNodeMapping.Add(node0)
                    Me._elementNodeMapping.Add(node1)
                    Me._elementNodeMapping.Add(node2)
                    Me.AddElementCoordinates(Me.CoordinateX(node0), Me.CoordinateY(node0), Me.CoordinateZ(node0))
                    Me.AddElementCoordinates(Me.CoordinateX(node1), Me.CoordinateY(node1), Me.CoordinateZ(node1))
                    Me.AddElementCoordinates(Me.CoordinateX(node2), Me.CoordinateY(node2), Me.CoordinateZ(node2))
                    If Me._hasDeformedCoordinates Then
                        Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node0), Me.DeformedCoordinateY(node0), Me.DeformedCoordinateZ(node0))
                        Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node1), Me.DeformedCoordinateY(node1), Me.DeformedCoordinateZ(node1))
                        Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node2), Me.DeformedCoordinateY(node2), Me.DeformedCoordinateZ(node2))
                    End If
                    Me._fillIndices.Add(vertexIndex + 0)
                    Me._fillIndices.Add(vertexIndex + 1)
                    Me._fillIndices.Add(vertexIndex + 2)
                    ' Mesh indices are line pairs. A full quad gets edges 0-1, 1-2, 2-3 and 3-0
                    ' but not the 2-0 diagonal shared by its two triangles, so the wireframe shows
                    ' quads rather than triangles.
                    Me._meshIndices.Add(vertexIndex + 0)
                    Me._meshIndices.Add(vertexIndex + 1)
                    Me._meshIndices.Add(vertexIndex + 1)
                    Me._meshIndices.Add(vertexIndex + 2)
                    ' A triangle closes its third edge 2-0 and advances three vertices.
                    If Not forceVertex Then
                        Me._meshIndices.Add(vertexIndex + 2)
                        Me._meshIndices.Add(vertexIndex + 0)
                        vertexIndex += 3
                        Continue For
                    End If
                    Me._elementElementMapping.Add(elementID)
                    Me._elementNodeMapping.Add(node3)
                    Me.AddElementCoordinates(Me.CoordinateX(node3), Me.CoordinateY(node3), Me.CoordinateZ(node3))
                    If Me._hasDeformedCoordinates Then
                        Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node3), Me.DeformedCoordinateY(node3), Me.DeformedCoordinateZ(node3))
                    End If

                    ' The second triangle reuses vertices 2 and 0, so a quad costs four vertices
                    ' and six fill indices.
                    Me._fillIndices.Add(vertexIndex + 2)
                    Me._fillIndices.Add(vertexIndex + 3)
                    Me._fillIndices.Add(vertexIndex + 0)


                    Me._meshIndices.Add(vertexIndex + 2)
                    Me._meshIndices.Add(vertexIndex + 3)

                    Me._meshIndices.Add(vertexIndex + 3)
                    Me._meshIndices.Add(vertexIndex + 0)
                    vertexIndex += 4
                End If
            Next
        Next
    End Sub
    'REQUIRES THAT FindExternalFaces(default) BE CALLED BEFORE HAND.
    Public Sub CalculateVertexDataQuadrilateral()

        '****CREATES TRIANGLES AND ADDS COORDINATES****
        Dim vertexIndex As Integer = 0
        ' Every element is emitted as one triangle or two, with the same vertex and index pattern
        ' as a brick face. The outline is built afterwards from the connectivity, not from these
        ' buffers.
        For elementID As Integer = 0 To Me.ElementCount - 1 ' also works (and same results) for Me.NodeCount (control-test)
            Dim elementNodeIDs() As Integer = Me.GetElementNodeIDs(elementID)
            ' ElementFaceOrder {3,2,1,0} is used here as a corner permutation, so the corners are
            ' taken in reverse order and node0 is corner 3.
            Dim node0 As Integer = elementNodeIDs(Me.ElementFaceOrder(0))
            Dim node1 As Integer = elementNodeIDs(Me.ElementFaceOrder(1))
            Dim node2 As Integer = elementNodeIDs(Me.ElementFaceOrder(2))
            Dim node3 As Integer = elementNodeIDs(Me.ElementFaceOrder(3))
            'Works only for partially degenerate quadrilaterals, triangles with the same node appearing
            '*****TRIANGLE LOGIC*****
            'These 'If' statements check to see if node3 is a unique node.
            'i.e. - the first and last node (node3 and node0) are always identical
            'so we must figure out if there is a 4th node, or if the 3rd node
            'is the last unique node.

            'At this point, it is the fifth node in the case of a hexahedron element.
            'It may be a 4th node in the case of a tetrahedron element or the
            'actual 4th node for a brick element.
            Dim forceVertex As Boolean = True
            If node0 = node1 Then ' If the first and second nodes are identical,
                node1 = node2     '   then the 3rd node is duplicated and the
                node2 = node3     '   4th node is moved to the 3rd node place.
                forceVertex = False
            ElseIf node1 = node2 Then ' Likewise, if the 2nd and 3rd node are
                node2 = node3         '   identical, then the 4th node is moved
                forceVertex = False   '   to the 3rd node place.
            ElseIf node2 = node3 Then ' Now if the 3rd and forth nodes are identical
                'node2 STAYS THE SAME '   then the 3rd node stays the same.
                forceVertex = False
            End If
            'node0 STAYS THE SAME     'One way or another, the first node stays the same.

            'Add data to the triangle array
            'Add to all!
            Me._elementElementMapping.Add(elementID)
            Me._elementNodeMapping.AddRange(New Integer() {node0, node1, node2})
            'Add coordinates based on system type.
            If Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Me.AddElementCoordinates(Me.CoordinateX(node0), Me.CoordinateY(node0), Me.CoordinateZ(node0))
                Me.AddElementCoordinates(Me.CoordinateX(node1), Me.CoordinateY(node1), Me.CoordinateZ(node1))
                Me.AddElementCoordinates(Me.CoordinateX(node2), Me.CoordinateY(node2), Me.CoordinateZ(node2))
                If Me._hasDeformedCoordinates Then
                    Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node0), Me.DeformedCoordinateY(node0), Me.DeformedCoordinateZ(node0))
                    Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node1), Me.DeformedCoordinateY(node1), Me.DeformedCoordinateZ(node1))
                    Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node2), Me.DeformedCoordinateY(node2), Me.DeformedCoordinateZ(node2))
                End If
            Else
                Me.AddElementCoordinates(Me.CoordinateX(node0), Me.CoordinateY(node0), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                Me.AddElementCoordinates(Me.CoordinateX(node1), Me.CoordinateY(node1), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                Me.AddElementCoordinates(Me.CoordinateX(node2), Me.CoordinateY(node2), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                If Me._hasDeformedCoordinates Then
                    Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node0), Me.DeformedCoordinateY(node0), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                    Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node1), Me.DeformedCoordinateY(node1), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                    Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node2), Me.DeformedCoordinateY(node2), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                End If
            End If

            'ADD THE INDICES FOR THE FILL AND MESH Triangles
            'FILL indices are only place for triangles (much like reality :P) in 3D and vertical 2D meshes are Quadrilaterals.
            'MESH indices are how the Triangles or Quadrilaterals are ploted, whether they should be displayed or not.  
            'Textures can call both, as in filled and drawn. Opaque call only FILL while translucent uses FILL and MESH.
            'This may be ommitted depending on the plot mode and style. Individual meshes can be called and turned on or off.
            'BLANK data is accounted for in both FILL and MESH
            Me._fillIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 2})
            Me._meshIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 1, vertexIndex + 2})
            If Not forceVertex Then
                Me._meshIndices.AddRange(New Integer() {vertexIndex + 2, vertexIndex})
            Else
                'ADD COORDINATE FOR THE 4TH additional VERTEX IN THE 4 VERTEX FACETTE
                'This code actually differs from the CalculateVertexDataBrick call.  This is critical to note!
                'The ElementNodeMapping has most of it's value determined.  Appending just one value to the list.
                'This mapping is caught in a partially filled state because the mapping from node to element (triangle)
                'is unknown.  This is an old nuance related to primatives, triangle primatives.
                Me._elementElementMapping.Add(elementID)
                Me._elementNodeMapping.Add(node3)
                If Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Me.AddElementCoordinates(Me.CoordinateX(node3), Me.CoordinateY(node3), Me.CoordinateZ(node3))
                    If Me._hasDeformedCoordinates Then
                        Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node3), Me.DeformedCoordinateY(node3), Me.DeformedCoordinateZ(node3))
                    End If
                Else
                    Me.AddElementCoordinates(Me.CoordinateX(node3), Me.CoordinateY(node3), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                    If Me._hasDeformedCoordinates Then
                        Me.AddElementDeformedCoordinates(Me.DeformedCoordinateX(node3), Me.DeformedCoordinateY(node3), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                    End If
                End If

                'Add it's associated fill and mesh indices
                Me._fillIndices.AddRange(New Integer() {vertexIndex + 2, vertexIndex + 3, vertexIndex})
                Me._meshIndices.AddRange(New Integer() {vertexIndex + 2, vertexIndex + 3, vertexIndex + 3, vertexIndex})
            End If

            'If not forcing vertex add three vertices, otherwise add four.
            If Not forceVertex Then
                vertexIndex += 3
            Else
                vertexIndex += 4
            End If

        Next

        '****SPECIAL OUTLINE CODE FOR VERTICAL MESHES SHOULD NOT BE INCLUDED****
        'This does build the outline...
        'Outline is in terms of nodes while Mesh is in terms of buffer

        'A Set<Edge>, where Edge = ordered pair(node1, node2), node1 < node2 lexicographically.
        'Set(edge) increased by one each time edge identified.  
        'To find which edges are on the boundary look for the elements with count = 1. 
        'So the outline is composed of nodes in terms of Zone.
        Dim boundarySegmentMap As New Dictionary(Of ULong, Integer)()
        ' Each edge is counted once per element that uses it. An edge counted only once belongs to
        ' a single element and so lies on the boundary. A collapsed quad contributes three edges.
        For elementID As Integer = 0 To ElementCount - 1
            Dim nodeIDs() As Integer = Me.GetElementNodeIDs(elementID)
            Dim node0 As Integer = nodeIDs(Me.ElementFaceOrder(0))
            Dim node1 As Integer = nodeIDs(Me.ElementFaceOrder(1))
            Dim node2 As Integer = nodeIDs(Me.ElementFaceOrder(2))
            Dim node3 As Integer = nodeIDs(Me.ElementFaceOrder(3))
            'This 'forceVertex' logic allows for triangles to have the same 
            'node numbers for two node values.  This covers up the fact that we are
            'only allowing for two dimension elements, even though opengl uses triangles.
            'This shoould not matter but is considered when using solid mesh and 3d elements in 2d
            'if that is decided in the future.
            Dim forceVertex As Boolean = True
            If node0 = node1 Then ' If the first and second nodes are identical,
                node1 = node2     '   then the 3rd node is duplicated and the
                node2 = node3     '   4th node is moved to the 3rd node place.
                forceVertex = False
            ElseIf node1 = node2 Then ' Likewise, if the 2nd and 3rd node are
                node2 = node3         '   identical, then the 4th node is moved
                forceVertex = False   '   to the 3rd node place.
            ElseIf node2 = node3 Then ' Now if the 3rd and forth nodes are identical
                'node2 STAYS THE SAME '   then the 3rd node stays the same.
                forceVertex = False
            End If
            '*********************************************************
            If forceVertex Then
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node0, node1)
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node1, node2)
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node2, node3)
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node3, node0)
            Else
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node0, node1)
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node1, node2)
                BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, node2, node0)
            End If
        Next
        ' Outline indices are node IDs, not buffer vertices, and come in dictionary enumeration
        ' order. Each pair is one edge, but the pairs are not chained.
        For Each sme As KeyValuePair(Of ULong, Integer) In boundarySegmentMap
            If sme.Value = 1 Then
                Me._outlineIndices.Add(CInt(sme.Key \ CULng(Me.NodeCount)))
                Me._outlineIndices.Add(CInt(sme.Key Mod CULng(Me.NodeCount)))
            End If
        Next
    End Sub
    Private Sub BoundarySegmentHelper(ByVal boundarySegmentMap As Dictionary(Of ULong, Integer), ByVal numVertices As Integer, ByVal i0 As Integer, ByVal i1 As Integer)
        ' The key is min * count + max, computed in ULong so the product cannot overflow Integer.
        ' With 10 nodes, edge (7,3) is 37, and \ and Mod decode it to 3 and 7. The decode holds
        ' only while both IDs are below numVertices.
        Dim edgeKey As ULong = CULng(Math.Min(i0, i1)) * CULng(numVertices) + CULng(Math.Max(i0, i1))
        If boundarySegmentMap.ContainsKey(edgeKey) Then
            boundarySegmentMap(edgeKey) += 1
        Else
            boundarySegmentMap.Add(edgeKey, 1)
        End If
    End Sub

    'Implement a special vertex surface selection.  Prepare _elementDataSurfaceMapping prior to calling.
    'The _nodeInCurrentSurface is rebuilt here given the element surface mapping.
    'normally this the Stage_Zone_Surface memory table will need to contain surface index and surface node ID.
    'to conserve memory it may only contain the surface index and surface (node) subindex.
    Public Sub CalculateVertexDataTetrahedron()
        '****CREATES TRIANGLES AND ADDS COORDINATES****
        For i As Integer = 0 To _nodeInCurrentSurface.Length - 1
            ' Nodes start outside the surface and are added as their faces are drawn. Every
            ' external face is emitted as a triangle. Faces on the current surface go to the fill
            ' and mesh buffers; the rest go only to _fillIndicesAlternate. Vertices are written
            ' for both, so vertex numbering spans both buffers.
            _nodeInCurrentSurface(i) = False
        Next
        Dim vertexIndex As Integer = 0
        For elementID As Integer = 0 To ElementCount - 1
            Dim elementNodeIDs() As Integer = GetElementNodeIDs(elementID)
            ' Elements with any unmapped (-1) corner are skipped entirely and add no vertices.
            If elementNodeIDs(0) < 0 OrElse elementNodeIDs(1) < 0 OrElse elementNodeIDs(2) < 0 OrElse elementNodeIDs(3) < 0 Then
                Continue For '-1 nodes are variables that are not mapped to data.
            End If
            For faceID As Integer = 0 To ElementFaceCount - 1
                Dim face As Integer = ElementFaceOrder(faceID)
                If IsExternal(elementID, face) Then
                    Dim faceNodeIndexBase As Integer = (faceID * ElementTypeCount)
                    Dim node0 As Integer = elementNodeIDs(ElementIndexOrder(faceNodeIndexBase))
                    Dim node1 As Integer = elementNodeIDs(ElementIndexOrder(faceNodeIndexBase + 1))
                    Dim node2 As Integer = elementNodeIDs(ElementIndexOrder(faceNodeIndexBase + 2))

                    'Add data to the triangle array
                    'Add to all
                    _elementElementMapping.Add(elementID)
                    _elementNodeMapping.AddRange(New Integer() {node0, node1, node2})
                    'Add coordinates
                    AddElementCoordinates(CoordinateX(node0), CoordinateY(node0), CoordinateZ(node0))
                    AddElementCoordinates(CoordinateX(node1), CoordinateY(node1), CoordinateZ(node1))
                    AddElementCoordinates(CoordinateX(node2), CoordinateY(node2), CoordinateZ(node2))
                    If _hasDeformedCoordinates Then
                        AddElementDeformedCoordinates(DeformedCoordinateX(node0), DeformedCoordinateY(node0), DeformedCoordinateZ(node0))
                        AddElementDeformedCoordinates(DeformedCoordinateX(node1), DeformedCoordinateY(node1), DeformedCoordinateZ(node1))
                        AddElementDeformedCoordinates(DeformedCoordinateX(node2), DeformedCoordinateY(node2), DeformedCoordinateZ(node2))
                    End If
                    'Add fill and mesh indices
                    _numSurfaces = Math.Max(_numSurfaces, ElementFaceMap(elementID, face) + 1)
                    ' With _currentSurface at -1, every face is drawn. Faces sent to the alternate
                    ' buffer get no mesh lines.
                    If _currentSurface >= 0 AndAlso ElementFaceMap(elementID, face) <> _currentSurface Then
                        'add to surface if different than the current surface which is stored (variable currentSurface).
                        _fillIndicesAlternate.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 2})
                    Else
                        'otherwise draw it.
                        _fillIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 2})
                        _meshIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 1, vertexIndex + 2, vertexIndex + 2, vertexIndex})
                        _nodeInCurrentSurface(node0) = True
                        _nodeInCurrentSurface(node1) = True
                        _nodeInCurrentSurface(node2) = True
                    End If

                    vertexIndex += 3
                End If
            Next
        Next

        '****SPECIAL OUTLINE CODE FOR VERTICAL MESHES SHOULD NOT BE INCLUDED****

        'A Set<Edge>, where Edge = ordered pair(node1, node2), node1 < node2 lexicographically.
        'Set(edge) increased by one each time edge identified.  
        'To find which edges are on the boundary look for the elements with count = 1. 
        'Outline is in terms of nodes while Mesh is in terms of buffer
        'So the outline is composed of nodes in terms of Zone.
        Dim boundarySegmentMap As New Dictionary(Of ULong, Integer)()
        For elementID As Integer = 0 To ElementCount - 1
            ' Face k leaves out node k, so face 0 uses nodes 1, 2 and 3. Only faces with a surface
            ' id add their edges. An edge shared by two such faces counts twice and drops out,
            ' leaving the edges where the mapped faces end.
            If Me.ElementFaceMap(elementID, 0) >= 0 Then
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 1), Me.Node(elementID, 2))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 2), Me.Node(elementID, 3))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 1), Me.Node(elementID, 3))
            End If

            If Me.ElementFaceMap(elementID, 1) >= 0 Then
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 0), Me.Node(elementID, 2))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 2), Me.Node(elementID, 3))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 0), Me.Node(elementID, 3))
            End If

            If Me.ElementFaceMap(elementID, 2) >= 0 Then
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 0), Me.Node(elementID, 1))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 1), Me.Node(elementID, 3))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 0), Me.Node(elementID, 3))
            End If

            If Me.ElementFaceMap(elementID, 3) >= 0 Then
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 0), Me.Node(elementID, 1))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 1), Me.Node(elementID, 2))
                Me.BoundarySegmentHelper(boundarySegmentMap, Me.NodeCount, Me.Node(elementID, 0), Me.Node(elementID, 2))
            End If
        Next
        For Each sme As KeyValuePair(Of ULong, Integer) In boundarySegmentMap
            If sme.Value = 1 Then
                Me._outlineIndices.Add(CInt(sme.Key \ CULng(Me.NodeCount)))
                Me._outlineIndices.Add(CInt(sme.Key Mod CULng(Me.NodeCount)))
            End If
        Next

    End Sub

    'REQUIRES THAT FindExternalFaces(default) BE CALLED BEFORE HAND.
    ' Actually conflicts with functionality if called directly rather than by Default.
    ' This algorithm does not suffer from the same defect.
    Public Sub CalculateVertexDataTriangle()
        'This is more of a trivial implementation since _elementNodeMapping almost equals
        'ElementData except one is flat, and the other is structured.

        '****CREATES TRIANGLES AND ADDS COORDINATES****
        Dim vertexIndex As Integer = 0
        ' A triangle is drawn only when all three edges are external, which FindExternalFaces sets
        ' for every unblanked triangle. Each drawn triangle adds three vertices.
        For elementID As Integer = 0 To ElementCount - 1
            Dim elementNodeIDs() As Integer = GetElementNodeIDs(elementID)
            If Not IsExternal(elementID, 0) OrElse Not IsExternal(elementID, 1) OrElse Not IsExternal(elementID, 2) Then Continue For

            'Add data to the triangle array
            'Add to all
            _elementNodeMapping.AddRange(New Integer() {elementNodeIDs(0), elementNodeIDs(1), elementNodeIDs(2)})
            _elementElementMapping.Add(elementID)
            'Add coordinates
            If _systemType = SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                AddElementCoordinates(CoordinateX(elementNodeIDs(0)), CoordinateY(elementNodeIDs(0)), CoordinateZ(elementNodeIDs(0)))
                AddElementCoordinates(CoordinateX(elementNodeIDs(1)), CoordinateY(elementNodeIDs(1)), CoordinateZ(elementNodeIDs(1)))
                AddElementCoordinates(CoordinateX(elementNodeIDs(2)), CoordinateY(elementNodeIDs(2)), CoordinateZ(elementNodeIDs(2)))
                If _hasDeformedCoordinates Then
                    AddElementDeformedCoordinates(DeformedCoordinateX(elementNodeIDs(0)), DeformedCoordinateY(elementNodeIDs(0)), DeformedCoordinateZ(elementNodeIDs(0)))
                    AddElementDeformedCoordinates(DeformedCoordinateX(elementNodeIDs(1)), DeformedCoordinateY(elementNodeIDs(1)), DeformedCoordinateZ(elementNodeIDs(1)))
                    AddElementDeformedCoordinates(DeformedCoordinateX(elementNodeIDs(2)), DeformedCoordinateY(elementNodeIDs(2)), DeformedCoordinateZ(elementNodeIDs(2)))
                End If
            Else
                AddElementCoordinates(CoordinateX(elementNodeIDs(0)), CoordinateY(elementNodeIDs(0)), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                AddElementCoordinates(CoordinateX(elementNodeIDs(1)), CoordinateY(elementNodeIDs(1)), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                AddElementCoordinates(CoordinateX(elementNodeIDs(2)), CoordinateY(elementNodeIDs(2)), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                If _hasDeformedCoordinates Then
                    AddElementDeformedCoordinates(DeformedCoordinateX(elementNodeIDs(0)), DeformedCoordinateY(elementNodeIDs(0)), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                    AddElementDeformedCoordinates(DeformedCoordinateX(elementNodeIDs(1)), DeformedCoordinateY(elementNodeIDs(1)), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                    AddElementDeformedCoordinates(DeformedCoordinateX(elementNodeIDs(2)), DeformedCoordinateY(elementNodeIDs(2)), 0) 'Case of 2D zone and a 3D zone with 2D elements.
                End If
            End If

            'Add fill and mesh indices
            _fillIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 2})
            _meshIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 1, vertexIndex + 2, vertexIndex + 2, vertexIndex})

            vertexIndex += 3
        Next


        '****SPECIAL OUTLINE CODE FOR VERTICAL MESHES SHOULD NOT BE INCLUDED****
        'Outline is in terms of nodes while Mesh is in terms of buffer

        'A Set<Edge>, where Edge = ordered pair(node1, node2), node1 < node2 lexicographically.
        'Set(edge) increased by one each time edge identified.  
        'To find which edges are on the boundary look for the elements with count = 1. 
        'So the outline is composed of nodes in terms of Zone.
        Dim boundarySegmentMap As New Dictionary(Of ULong, Integer)()
        ' The outline reads raw connectivity with a stride of three, so blanked triangles take
        ' part in it too.
        vertexIndex = 0
        For elementIndex As Integer = 0 To ElementCount - 1
            BoundarySegmentHelper(boundarySegmentMap, NodeCount, _elementData(vertexIndex), _elementData(vertexIndex + 1))
            BoundarySegmentHelper(boundarySegmentMap, NodeCount, _elementData(vertexIndex + 1), _elementData(vertexIndex + 2))
            BoundarySegmentHelper(boundarySegmentMap, NodeCount, _elementData(vertexIndex + 2), _elementData(vertexIndex))
            vertexIndex += 3
        Next
        For Each sme As KeyValuePair(Of ULong, Integer) In boundarySegmentMap
            If sme.Value = 1 Then
                Me._outlineIndices.Add(CInt(sme.Key \ CULng(Me.NodeCount)))
                Me._outlineIndices.Add(CInt(sme.Key Mod CULng(Me.NodeCount)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each segment becomes a rectangle of width _width1D centred on _center1D across the line.
    ''' Horizontal zones take x from the nodes and y from the band; vertical zones take y from the
    ''' nodes and x from the band. With center 0 and width 1, the band runs from -0.5 to 0.5. Each
    ''' segment has four vertices: node 0 twice, then node 1 twice.
    ''' </summary>
    Public Sub CalculateVertexDataLineSeg(ByVal horizontal As Boolean)

        'Data that should be passed into process 1D data
        'This is not the best interface but it may be the only thing that is needed!
        Dim yMin As Double = _center1D - _width1D / 2
        Dim yMax As Double = _center1D + _width1D / 2

        Dim vertexIndex As Integer = 0
        For elementID As Integer = 0 To Me.ElementCount - 1
            _elementNodeMapping.AddRange(New Integer() {Node(elementID, 0), Node(elementID, 0), Node(elementID, 1), Node(elementID, 1)})
            _elementElementMapping.AddRange(New Integer() {elementID, elementID})
            'just do both set of teh coordinates and they wont see the difference.
            If horizontal Then
                AddElementCoordinates(CoordinateX(Node(elementID, 0)), yMax, 0)
                AddElementCoordinates(CoordinateX(Node(elementID, 0)), yMin, 0)
                AddElementCoordinates(CoordinateX(Node(elementID, 1)), yMax, 0)
                AddElementCoordinates(CoordinateX(Node(elementID, 1)), yMin, 0)
                If _hasDeformedCoordinates Then
                    AddElementDeformedCoordinates(DeformedCoordinateX(Node(elementID, 0)), yMax, 0)
                    AddElementDeformedCoordinates(DeformedCoordinateX(Node(elementID, 0)), yMin, 0)
                    AddElementDeformedCoordinates(DeformedCoordinateX(Node(elementID, 1)), yMax, 0)
                    AddElementDeformedCoordinates(DeformedCoordinateX(Node(elementID, 1)), yMin, 0)
                End If
            Else
                AddElementCoordinates(yMin, CoordinateY(Node(elementID, 0)), 0)
                AddElementCoordinates(yMax, CoordinateY(Node(elementID, 0)), 0)
                AddElementCoordinates(yMin, CoordinateY(Node(elementID, 1)), 0)
                AddElementCoordinates(yMax, CoordinateY(Node(elementID, 1)), 0)
                If _hasDeformedCoordinates Then
                    AddElementDeformedCoordinates(yMin, DeformedCoordinateY(Node(elementID, 0)), 0)
                    AddElementDeformedCoordinates(yMax, DeformedCoordinateY(Node(elementID, 0)), 0)
                    AddElementDeformedCoordinates(yMin, DeformedCoordinateY(Node(elementID, 1)), 0)
                    AddElementDeformedCoordinates(yMax, DeformedCoordinateY(Node(elementID, 1)), 0)
                End If
            End If

            ' Triangles (0,1,2) and (2,1,3) cover the rectangle; the mesh traces 0-1, 1-3, 3-2 and
            ' 2-0.
            _fillIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 2, vertexIndex + 2, vertexIndex + 1, vertexIndex + 3})
            _meshIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1, vertexIndex + 1, vertexIndex + 3, vertexIndex + 3, vertexIndex + 2, vertexIndex + 2, vertexIndex})

            ' Unlike the other paths, these outline indices are buffer vertices. The two long
            ' sides are always outlined; an end cap is added only where FindExternalFaces left
            ' that end external.
            _outlineIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 2, vertexIndex + 1, vertexIndex + 3})
            If IsExternal(elementID, 0) Then _outlineIndices.AddRange(New Integer() {vertexIndex, vertexIndex + 1})
            If IsExternal(elementID, 1) Then _outlineIndices.AddRange(New Integer() {vertexIndex + 2, vertexIndex + 3})

            vertexIndex += 4
        Next 'iElement
    End Sub

    'Add individual vertex info based on the type of zone this is.
    Private Sub AddElementCoordinates(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        ' Every coordinate passes through here, so the bounds always match the buffer contents.
        _elementCoordinates.AddRange(New Double() {x, y, z})
        'Update bounding box
        _elementBounds(0) = Math.Min(_elementBounds(0), x)
        _elementBounds(1) = Math.Max(_elementBounds(1), x)
        _elementBounds(2) = Math.Min(_elementBounds(2), y)
        _elementBounds(3) = Math.Max(_elementBounds(3), y)
        _elementBounds(4) = Math.Min(_elementBounds(4), z)
        _elementBounds(5) = Math.Max(_elementBounds(5), z)
    End Sub
    Private Sub AddElementDeformedCoordinates(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        _elementDeformedCoordinates.AddRange(New Double() {x, y, z})
        'Update bounding box
        _elementDeformedBounds(0) = Math.Min(_elementDeformedBounds(0), x)
        _elementDeformedBounds(1) = Math.Max(_elementDeformedBounds(1), x)
        _elementDeformedBounds(2) = Math.Min(_elementDeformedBounds(2), y)
        _elementDeformedBounds(3) = Math.Max(_elementDeformedBounds(3), y)
        _elementDeformedBounds(4) = Math.Min(_elementDeformedBounds(4), z)
        _elementDeformedBounds(5) = Math.Max(_elementDeformedBounds(5), z)
    End Sub
#End Region

#Region "Data Validation: System Type, "
    ''' <summary>
    ''' Name tests ignore case and anything after the first space, so "x (m)" counts as X. Priority
    ''' runs as follows: X, Y and Z give 3D; R and Z give axisymmetric, with R in the X slot and Z
    ''' in the Y slot; X and Y give 2D; X alone gives 1D horizontal; Y alone gives 1D vertical;
    ''' anything else gives 2D. Deformed (M) names count toward their axis. Run this before
    ''' CalculateVertexData.
    ''' </summary>
    Public Sub FindSystemType()
        ' Indices are reset to -1 so that a name absent from this zone keeps no index from an
        ' earlier call.
        _indexX = -1
        _indexY = -1
        _indexZ = -1
        _indexXM = -1
        _indexYM = -1
        _indexZM = -1
        _hasDeformedCoordinates = False
        'Do we have a system type assigned?
        Dim hasX As Boolean = False
        Dim hasY As Boolean = False
        Dim hasZ As Boolean = False
        Dim hasR As Boolean = False

        For Each v As String In Me._variables
            v = v.ToUpper
            If v.Contains(" ") Then v = v.Substring(0, v.IndexOf(" "))
            Select Case v
                Case "X", Zoned.VAR_XM
                    hasX = True
                Case "Y", Zoned.VAR_YM
                    hasY = True
                Case "Z", Zoned.VAR_ZM
                    hasZ = True
                Case "R", Zoned.VAR_RM
                    hasR = True
            End Select
        Next
        If hasX AndAlso hasY AndAlso hasZ Then
            Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
            Me._indexX = Me.VariableIndex(Zoned.VAR_X)
            Me._indexY = Me.VariableIndex(Zoned.VAR_Y)
            Me._indexZ = Me.VariableIndex(Zoned.VAR_Z)
            Me._indexXM = Me.VariableIndex(Zoned.VAR_XM)
            Me._indexYM = Me.VariableIndex(Zoned.VAR_YM)
            Me._indexZM = Me.VariableIndex(Zoned.VAR_ZM)
            ' Deformed coordinates are used only when both the undeformed and the deformed X were
            ' found.
            Me._hasDeformedCoordinates = (Me._indexX <> -1) AndAlso (Not Me._indexXM = -1)
        ElseIf hasR AndAlso hasZ Then
            'Axisymmetric
            Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
            Me._indexX = Me.VariableIndex(Zoned.VAR_R)
            Me._indexY = Me.VariableIndex(Zoned.VAR_Z)
            Me._indexXM = Me.VariableIndex(Zoned.VAR_RM)
            Me._indexYM = Me.VariableIndex(Zoned.VAR_ZM)
            Me._hasDeformedCoordinates = (Me._indexX <> -1) AndAlso (Not Me._indexXM = -1)
        ElseIf hasX AndAlso hasY Then
            Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            Me._indexX = Me.VariableIndex(Zoned.VAR_X)
            Me._indexY = Me.VariableIndex(Zoned.VAR_Y)
            Me._indexXM = Me.VariableIndex(Zoned.VAR_XM)
            Me._indexYM = Me.VariableIndex(Zoned.VAR_YM)
            Me._hasDeformedCoordinates = (Me._indexX <> -1) AndAlso (Not Me._indexXM = -1)
        ElseIf hasX Then
            Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
            Me._indexX = Me.VariableIndex(Zoned.VAR_X)
            Me._indexXM = Me.VariableIndex(Zoned.VAR_XM)
            Me._hasDeformedCoordinates = (Me._indexX <> -1) AndAlso (Not Me._indexXM = -1)
        ElseIf hasY Then
            Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
            Me._indexY = Me.VariableIndex(Zoned.VAR_Y)
            Me._indexYM = Me.VariableIndex(Zoned.VAR_YM)
            ' Vertical 1D tests the Y pair instead.
            Me._hasDeformedCoordinates = (Me._indexY <> -1) AndAlso (Not Me._indexYM = -1)
        Else
            Me._systemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
            Me._indexX = Me.VariableIndex(Zoned.VAR_X)
            Me._indexY = Me.VariableIndex(Zoned.VAR_Y)
            Me._indexXM = Me.VariableIndex(Zoned.VAR_XM)
            Me._indexYM = Me.VariableIndex(Zoned.VAR_YM)
            Me._hasDeformedCoordinates = (Me._indexX <> -1) AndAlso (Not Me._indexXM = -1)
        End If
    End Sub
#End Region

#Region "Private Copy Functions"

    ' to copy from one function to another
    Private Sub CopyAllVariableData(ByVal source As Zoned)
        ' A Nothing source stays Nothing, and an empty source becomes a one-element array, since
        ' ReDim (0) gives length one. Otherwise the array is copied element by element at the same
        ' length, so the two zones share no array.
        If source._variableData Is Nothing Then
            _variableData = Nothing
            Return
        End If

        If source._variableData.Length = 0 Then
            'Hardcore new()'ing.
            ReDim _variableData(0)
            Return
        End If

        ReDim _variableData(source._variableData.Length - 1)
        Array.Copy(source._variableData, _variableData, source._variableData.Length)
    End Sub
    Private Sub CopyAllBlankingData(ByVal source As Zoned)
        If source._variableBlanked Is Nothing Then
            _variableBlanked = Nothing
            Return
        End If

        If source._variableBlanked.Length = 0 Then
            'Hardcore new()'ing.
            ReDim _variableBlanked(0)
            Return
        End If

        ReDim _variableBlanked(source._variableBlanked.Length - 1)
        Array.Copy(source._variableBlanked, _variableBlanked, source._variableBlanked.Length)
    End Sub
    ''' <summary>
    ''' Unlike the other copy helpers this one is public. It replaces connectivity only, leaving
    ''' variable data and flags as they were.
    ''' </summary>
    Public Sub CopyAllNodeData(ByVal source As Zoned)
        If source._elementData Is Nothing Then
            _elementData = Nothing
            Return
        End If

        If source._elementData.Length = 0 Then
            'Hardcore new()'ing.
            ReDim _elementData(0)
            Return
        End If

        ReDim _elementData(source._elementData.Length - 1)
        Array.Copy(source._elementData, _elementData, source._elementData.Length)
    End Sub
    Private Sub CopyAllSurfaceMappingData(ByVal source As Zoned)
        If source._elementDataSurfaceMapping Is Nothing Then
            _elementDataSurfaceMapping = Nothing
            Return
        End If

        If source._elementDataSurfaceMapping.Length = 0 Then
            'Hardcore new()'ing.
            ReDim _elementDataSurfaceMapping(0)
            Return
        End If

        ReDim _elementDataSurfaceMapping(source._elementDataSurfaceMapping.Length - 1)
        Array.Copy(source._elementDataSurfaceMapping, _elementDataSurfaceMapping, source._elementDataSurfaceMapping.Length)
    End Sub
    Private Sub CopyAllExternalData(ByVal source As Zoned)
        If source._elementExternal Is Nothing Then
            _elementExternal = Nothing
            Return
        End If

        If source._elementExternal.Length = 0 Then
            'Hardcore new()'ing.
            ReDim _elementExternal(0)
            Return
        End If

        ReDim _elementExternal(source._elementExternal.Length - 1)
        Array.Copy(source._elementExternal, _elementExternal, source._elementExternal.Length)
    End Sub
    Private Sub CopyAllSurfaceData(ByVal source As Zoned)
        If source._nodeInCurrentSurface Is Nothing Then
            _nodeInCurrentSurface = Nothing
            Return
        End If

        If source._nodeInCurrentSurface.Length = 0 Then
            'Hardcore new()'ing.
            ReDim _nodeInCurrentSurface(0)
            Return
        End If

        ReDim _nodeInCurrentSurface(source._nodeInCurrentSurface.Length - 1)
        Array.Copy(source._nodeInCurrentSurface, _nodeInCurrentSurface, source._nodeInCurrentSurface.Length)
    End Sub
#End Region

    'copied code; we want to be able to copy only the class data specific to  class ZoneGL.
    Public Sub MemberCopy(ByVal o As Object)
        ' Throws InvalidCastException for anything that is not a Zoned. Copies descriptive fields,
        ' the variable list and all node and element arrays into new storage. GL buffers, bounds,
        ' _currentSurface, _numSurfaces, ShowInternal, _fosName and the inclusion flag are not
        ' copied, so CalculateVertexData must run on the copy before drawing.
        Dim z As Zoned = CType(o, Zoned)
        _fullTitle = z._fullTitle
        _systemType = z._systemType
        Me._indexX = z._indexX
        Me._indexY = z._indexY
        Me._indexZ = z._indexZ
        Me._indexXM = z._indexXM
        Me._indexYM = z._indexYM
        Me._indexZM = z._indexZM
        Me._hasDeformedCoordinates = z._hasDeformedCoordinates
        Me._center1D = z._center1D
        Me._width1D = z._width1D
        Me._regionName = z._regionName
        Me._layerName = z._layerName
        Me._layerNumber = z._layerNumber
        Me._stageNumber = z._stageNumber
        Me._hasTimeIndex = z._hasTimeIndex
        Me._currentTime = z._currentTime
        Me._timeAndStageIndex = z._timeAndStageIndex
        Me._friendlyDescription = z._friendlyDescription
        Me._blankingMode = z._blankingMode
        Me._elementType = z._elementType
        ' Strings are immutable, so copying the references gives an independent list.
        _variables.Clear()
        _variables.Capacity = z._variables.Capacity
        For Each v As String In z._variables
            _variables.Add(v)
        Next
        CopyAllVariableData(z)
        CopyAllBlankingData(z)
        CopyAllNodeData(z)
        CopyAllSurfaceMappingData(z)
        CopyAllExternalData(z)
        CopyAllSurfaceData(z)

        Me._variableMinimums.Clear()
        Me._variableMinimums.Capacity = z._variableMinimums.Capacity
        For Each v As Double In z._variableMinimums
            Me._variableMinimums.Add(v)
        Next
        Me._variableMaximums.Clear()
        Me._variableMaximums.Capacity = z._variableMaximums.Capacity
        For Each v As Double In z._variableMaximums
            Me._variableMaximums.Add(v)
        Next

    End Sub

    Public Overrides Function ToString() As String
        ' Produces, for example, "Title" ("desc")  3: {TRIANGLE:10N:5E:4V}. The braces are passed
        ' in as arguments because literal braces in a format string would need escaping.
        Return String.Format("""{0}"" (""{1}"") {2}{3}:{4}N:{5}E:{6}V{7}",
                             Me._fullTitle, Me._friendlyDescription,
                             " " & Me._timeAndStageIndex & ": {", Me._elementType,
                             Me.NodeCount.ToString, Me.ElementCount.ToString, Me.Variables.Count.ToString,
                             "}")
    End Function

    Public Sub New()
    End Sub

    ' one object refrences a member of the same class and it copies the memeber value and
    'all of the base class values into the current class object's assigned memeber values.
    Public Sub New(ByVal z As Zoned)
        ' The new zone gets its own lock and empty GL buffers; only the fields MemberCopy copies
        ' carry over.
        MemberCopy(z)
    End Sub
    Public Function DeepCopy() As Object Implements Extensions.CloneExtensions.IDeepCopy.DeepCopy
        ' Deep copy through the copy constructor, with the same exclusions as MemberCopy.
        Return New Zoned(Me)
    End Function

#End Region

End Class
End Namespace
