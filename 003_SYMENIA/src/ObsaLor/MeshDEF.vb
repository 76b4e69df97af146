' Shared mesh definitions: global geometric tolerances, plain value records for points, polygons,
' regions, nodes, elements, edges and boundary faces, and a MeshingSource container that holds a
' generated mesh. The tolerances are Shared fields, so SetTorelance changes them for every caller
' in the process. POLY_POINT and NODE_INFO expose x and y through IVector2d, so 2D geometry
' routines can take them directly while z stays separate. MeshingSource keeps node, element and
' face lists in which face node IDs are 1-based, and its label image lists and re-mesh flags are
' left out of XML.
Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIAArtWork
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace ObsaLor
    Public Class MeshDEF
        ''' <summary>
        ''' Default tolerances, used until SetTorelance copies the model's mesh settings over them.
        ''' </summary>
        Public Shared coordTorelance As Double = 0.001
        Public Shared areaTorelance As Double = 0.005
        Public Shared volumeTorelance As Double = 0.005
        Public Shared Sub SetTorelance(ByVal svDataSource As SYMENIAFrontEndModelSource)
            ' Rounding to 9 decimals removes floating-point noise from the stored settings before
            ' they are used in comparisons.
            coordTorelance = Math.Round(svDataSource.GlobalModelSettings.GeoProMeshSettings.coordTorelance, 9)
            areaTorelance = Math.Round(svDataSource.GlobalModelSettings.GeoProMeshSettings.areaTorelance, 9)
            volumeTorelance = Math.Round(svDataSource.GlobalModelSettings.GeoProMeshSettings.volumeTorelance, 9)
        End Sub

        ''' <summary>
        ''' IVector2d is implemented privately and maps only x and y, so code that uses the
        ''' interface ignores z.
        ''' </summary>
        <Serializable()> Public Structure POLY_POINT
            Implements SVCommon.Geometry.IVector2d
            Public x, y, z As Double
            Public index As Integer
            Public key As Integer

            Private Property IVector2d_X() As Double Implements Geometry.IVector2d.X
                Get
                    Return x
                End Get
                Set(value As Double)
                    x = value
                End Set
            End Property

            Private Property IVector2d_Y() As Double Implements Geometry.IVector2d.Y
                Get
                    Return y
                End Get
                Set(value As Double)
                    y = value
                End Set
            End Property
        End Structure

        <Serializable()> Public Class MESH_POLY
            Public points As New System.Collections.Generic.List(Of POLY_POINT)
            ''' <summary>
            ''' The indices start at -1 until a polygon is tied to a region, a polygon slot or a
            ''' circle.
            ''' </summary>
            Public regionIndex As Integer = -1
            Public polyIndex As Integer = -1
            Public circleIndex As Integer = -1
        End Class

        <Serializable()> Public Class MESH_REGION
            Public polygons As New List(Of MESH_POLY)
        End Class

        ''' <summary>
        ''' This is a value type, but Zs and surfaceIndex are reference types, so copies of a
        ''' NODE_INFO share those arrays and lists.
        ''' </summary>
        <Serializable()> Public Structure NODE_INFO
            Implements SVCommon.Geometry.IVector2d
            Public x, y, z As Double
            Public Zs() As SVSFEModels.GeneralDEF.GRID_Z
            Public nodeNum As Integer
            Public boundMark As Integer

            Public regionIndex As Integer
            Public baseSoilSurfaceIndex As Integer
            Public surfaceIndex As List(Of Integer)

            Private Property IVector2d_X() As Double Implements Geometry.IVector2d.X
                Get
                    Return x
                End Get
                Set(value As Double)
                    x = value
                End Set
            End Property

            Private Property IVector2d_Y() As Double Implements Geometry.IVector2d.Y
                Get
                    Return y
                End Get
                Set(value As Double)
                    y = value
                End Set
            End Property
            ''' <summary>
            ''' Returns the squared 3D distance with no square root, so compare it against a squared
            ''' threshold. For example, from (0,0,0) to (1,2,2) it returns 1 + 4 + 4 = 9.
            ''' </summary>
            Public Function DistanceSqTo(ByVal aNode As NODE_INFO) As Double
                Return DistanceSqTo(aNode.x, aNode.y, aNode.z)
            End Function
            Public Function DistanceSqTo(ByVal x As Double, ByVal y As Double, ByVal z As Double) As Double
                Return (x - Me.x) * (x - Me.x) + (y - Me.y) * (y - Me.y) + (z - Me.z) * (z - Me.z)
            End Function
        End Structure

        <Serializable()> Public Class POLY_EDGE
            Public polyID As Integer
            Public EdgeNodeIDs() As List(Of Integer)
        End Class

        ''' <summary>
        ''' Nullable members let a node carry only the quantities that were actually set. Nothing
        ''' means the value is absent, not zero.
        ''' </summary>
        <Serializable()> Public Class MESH_NODE_PROPERTIES
            Public Property NodeNum() As Integer
            Public Property WaterHead() As Double?
            Public Property WaterPressure() As Double?
            Public Property Saturation() As Single?
            Public Property Temperature() As Single?
        End Class

        ''' <summary>
        ''' The values are signed so that -1 and 1 mark removal and addition and 0 marks no change.
        ''' </summary>
        <Serializable()> Public Enum PHASE_MODE
            REMOVE = -1
            NO_ACTION = 0
            ADD = 1
        End Enum
        <Serializable()> Public Enum GEO_LAYOUTS
            NO_OVERLAP = 0
            FULLY_OVERLAP
            PARTIALLY_OVERLAP
        End Enum
        <Serializable()> Public Class GEO_STATE
            Implements ICloneable
            Public layOut As GEO_LAYOUTS = GEO_LAYOUTS.NO_OVERLAP
            Public fullyLayoutRegionIndex As Integer = -1
            Public fullyLayoutPolyIndex As Integer = -1
            Public partiallLayoutsRegionIndex As New List(Of Integer)
            Public partiallLayoutsPolyIndex As New List(Of Integer)
            Public regionInternalPoint As SVCommon.Geometry.SIMPLE_3D_POINT_D
            Public ValidPolygon As Boolean
            Public Coplanar As Boolean
            ''' <summary>
            ''' Partial-layout lists are copied into new lists so the clone does not share them. If
            ''' a source list is Nothing, the clone keeps the empty list from its own field
            ''' initializer instead of Nothing.
            ''' </summary>
            Public Overridable Function Clone() As Object Implements ICloneable.Clone
                Dim aGeoState As New GEO_STATE
                aGeoState.layOut = Me.layOut
                aGeoState.fullyLayoutRegionIndex = Me.fullyLayoutRegionIndex
                aGeoState.fullyLayoutPolyIndex = Me.fullyLayoutPolyIndex
                ' regionInternalPoint is copied by plain assignment.
                aGeoState.regionInternalPoint = Me.regionInternalPoint
                aGeoState.ValidPolygon = Me.ValidPolygon
                aGeoState.Coplanar = Me.Coplanar
                If Not Me.partiallLayoutsPolyIndex Is Nothing Then
                    aGeoState.partiallLayoutsPolyIndex = New List(Of Integer)
                    For i As Integer = 0 To Me.partiallLayoutsPolyIndex.Count - 1
                        aGeoState.partiallLayoutsPolyIndex.Add(Me.partiallLayoutsPolyIndex(i))
                    Next
                End If
                If Not Me.partiallLayoutsRegionIndex Is Nothing Then
                    aGeoState.partiallLayoutsRegionIndex = New List(Of Integer)
                    For i As Integer = 0 To Me.partiallLayoutsRegionIndex.Count - 1
                        aGeoState.partiallLayoutsRegionIndex.Add(Me.partiallLayoutsRegionIndex(i))
                    Next
                End If
                Return aGeoState
            End Function
        End Class

        <Serializable()> Public Structure EDGE
            ''' <summary>
            ''' GetFaceNodesList reads only ID1 to ID3 from each entry.
            ''' </summary>
            Public ID1, ID2, ID3, ID4, boundMark As Integer
        End Structure
        <Serializable()> Public Structure ELE_INFO
            Public IDs() As Integer
            Public attr As Integer
            Public blnCoplanar As Byte
            Public shapeQuality As Double
        End Structure

        Public Structure Expression_ALL
            Public strExpressX As String
            Public strExpressY As String
            Public strExpressZ As String
        End Structure

        Public Structure FACE_BC
            Public ID1, ID2, ID3 As Integer
            Public ElemNo As Integer
            Public PartNo As Integer
            Public MatNo As Integer

            Public BoundaryName As String
            Public bReview As Integer
        End Structure

        <Serializable()> Public Structure ONED_NODE
            Public xy As Double
            Public regionIndex As Integer
            Public polyIndex As Integer
            Public pointIndex As Integer
        End Structure


        <Serializable()> Public Structure LINE_SEGMENT
            Public p1, p2 As POLY_POINT
            Public len As Double
            Public mesh_spacing As Double
        End Structure

        <Serializable()> Public Structure LINE_3D_SEGMENT
            Public x1, y1, z1 As Double
            Public x2, y2, z2 As Double
            Public len As Double
        End Structure

    End Class
    <Serializable()> Public Class MeshingSource
        ''' <summary>
        ''' The XmlIgnore flags take their initial values after XML loading, so a reloaded source
        ''' reports NeedToReMesh as True and NewMeshAvailable as False.
        ''' </summary>
        <Xml.Serialization.XmlIgnore> Public NeedToReMesh As Boolean = True
        <Xml.Serialization.XmlIgnore> Public NewMeshAvailable As Boolean = False
        Public nodesList As List(Of ObsaLor.MeshDEF.NODE_INFO) = Nothing
        Public eleList As List(Of ObsaLor.MeshDEF.ELE_INFO) = Nothing
        Public faceEdgeList As List(Of ObsaLor.MeshDEF.EDGE) = Nothing
        Public regionEleIDs(,) As List(Of Integer) = Nothing
        <Xml.Serialization.XmlIgnore> Public NodeLabelImageList As New List(Of CADTextImage) 'The text images for node numbers
        <Xml.Serialization.XmlIgnore> Public ElementLabelImageList As New List(Of CADTextImage) 'The text images for element numbers
        <Xml.Serialization.XmlIgnore> Public nodesOnWaterSurface As IList(Of ObsaLor.MeshDEF.MESH_NODE_PROPERTIES) = Nothing
        ''' <summary>
        ''' Starts at Double.MinValue, below any real distance.
        ''' </summary>
        Public max3DDistanceFromOriginalSurfaceMesh As Double = Double.MinValue
        ''' <summary>
        ''' The mesh lists are set to Nothing, but the label image lists are only emptied and stay
        ''' usable. The flags, nodesOnWaterSurface and max3DDistanceFromOriginalSurfaceMesh are left
        ''' unchanged.
        ''' </summary>
        Public Sub Clean()
            nodesList = Nothing
            eleList = Nothing
            faceEdgeList = Nothing
            regionEleIDs = Nothing
            NodeLabelImageList.Clear()
            ElementLabelImageList.Clear()
        End Sub


        ''' <summary>
        ''' Node IDs in faceEdgeList are 1-based, hence the -1 on each lookup. nodes(2) declares
        ''' three slots, one for each of ID1 to ID3.
        ''' </summary>
        Public Function GetFaceNodesList() As IList(Of MeshDEF.NODE_INFO())
            ' Needs both faceEdgeList and nodesList to be set. An ID of 0 or one above the node
            ' count throws when the list is indexed.
            Dim nodesArraysList As New List(Of MeshDEF.NODE_INFO())
            For Each anEdge As ObsaLor.MeshDEF.EDGE In Me.faceEdgeList
                Dim nodes(2) As ObsaLor.MeshDEF.NODE_INFO
                nodes(0) = Me.nodesList(anEdge.ID1 - 1)
                nodes(1) = Me.nodesList(anEdge.ID2 - 1)
                nodes(2) = Me.nodesList(anEdge.ID3 - 1)
                nodesArraysList.Add(nodes)
            Next
            Return nodesArraysList
        End Function

        ''' <summary>
        ''' Unlike GetElementCount, this has no Nothing check, so call it only after nodesList has
        ''' been assigned.
        ''' </summary>
        Public Function GetNodeCount() As Integer
            Return Me.nodesList.Count
        End Function


        Public Function GetElementCount() As Integer
            If Me.eleList IsNot Nothing Then
                Return Me.eleList.Count
            Else
                Return 0
            End If
        End Function

    End Class
End Namespace
