Imports System.Globalization

Namespace TalbeNo

    ''' <summary>
    ''' Same layout as the 2D manager but with SeismicNode3d. Elements refer to nodes by their
    ''' position in ElemNodes.
    ''' </summary>
    <Serializable()> Public Class SeismicMeshDataManager3D

        'Mesh2d DataManager is designed for manipulating node / element information
        'which are input/output independent. Mesh2D data do not contain any TalbeNo info.
        'could be readed from SDMS adapter or gmsh3 adapter

        'public Info
        Private m_descriptions As String              ' Mesh general descritptions

        Private m_geomNames As New List(Of String)    ' Mesh material group Names

        Private m_elemNodes As New List(Of SeismicNode3d)   'list Of mesh nodes

        Private m_elemIndex As New List(Of SeismicElemIndex)    'list Of mesh elements


        Private m_singleNodalFreedoms As Integer  '=3 for 3D

        Private m_globalNodalFreedoms As Integer

        Private m_meshID As String = "UnknownMesh"

        Private Shared userCulture As CultureInfo

        Public Sub New()

        End Sub

        Public ReadOnly Property Descriptions As String
            Get
                Return m_descriptions
            End Get
        End Property

        Property GeomNames() As List(Of String)
            Get
                Return m_geomNames
            End Get
            Set(value As List(Of String))
                m_geomNames = value
            End Set
        End Property

        ReadOnly Property NumGlobalNodes As Integer
            Get
                Return m_elemNodes.Count
            End Get
        End Property

        ReadOnly Property NumGlobalElements As Integer
            Get
                Return m_elemIndex.Count
            End Get
        End Property

        ReadOnly Property NumSingleNodalFreedoms As Integer
            Get
                Return m_singleNodalFreedoms
            End Get
        End Property

        ReadOnly Property NumGlobalNodalFreedoms As Integer
            Get
                Return m_globalNodalFreedoms
            End Get
        End Property


        ''' <summary>
        ''' The position in this list is the global node index stored in SeismicElemIndex.
        ''' </summary>
        Property ElemNodes() As List(Of SeismicNode3d)
            Get
                Return m_elemNodes
            End Get
            Set(value As List(Of SeismicNode3d))
                m_elemNodes = value
            End Set
        End Property

        Property ElemNodalIDs() As List(Of SeismicElemIndex)
            Get
                Return m_elemIndex
            End Get
            Set(value As List(Of SeismicElemIndex))
                m_elemIndex = value
            End Set
        End Property

        Property MeshID() As String
            Get
                Return m_meshID
            End Get
            Set(value As String)
                m_meshID = value
            End Set
        End Property

        ''' <summary>
        ''' Quickie for maintaining integrity between the GUI tree heirarchy and current data sets
        ''' </summary>
        Public Sub ObjectUpdate()
            ' 3 per node, e.g. 100 nodes give 300 global freedoms. Call this after the node list
            ' changes.
            m_singleNodalFreedoms = BaseConstants.SingleNodalDOFs3d
            m_globalNodalFreedoms = m_singleNodalFreedoms * m_elemNodes.Count
        End Sub


        ''' <summary>
        ''' Get cornerPointNode2d types for element ne
        ''' </summary>
        ''' <param name="ne"></param>
        ''' <returns></returns>
        Public Function GetElementCornerPoints(ne As Integer) As SeismicNode3d()

            ' ne is 0-based. An out-of-range ne, or an element pointing past the node list,
            ' throws.
            Dim elemNodeIndex = ElemNodalIDs(ne)

            Dim numElemNodes = elemNodeIndex.NumNodes

            Dim pNodes(numElemNodes - 1) As SeismicNode3d

            For i = 0 To numElemNodes - 1
                Dim globalIndex = elemNodeIndex.GlobalNodalIndexes(i)
                pNodes(i) = ElemNodes(globalIndex)
            Next

            Return pNodes

        End Function

        ''' <summary>
        ''' Get GlobalNodalIndexes for Element ne
        ''' </summary>
        ''' <param name="ne"></param>
        ''' <returns></returns>
        Public Function GetElementNodalIndexes(ne As Integer) As Integer()

            Dim elemIndex = ElemNodalIDs(ne)

            Dim numElemNodes = elemIndex.NumNodes

            ' A new array is returned, so changes to it do not alter the element's own indexes.
            Dim pIndex(numElemNodes - 1) As Integer

            For i = 0 To numElemNodes - 1
                Dim globalIndex = elemIndex.GlobalNodalIndexes(i)
                pIndex(i) = globalIndex
            Next

            Return pIndex

        End Function

        ''' <summary>
        ''' Set Nodal history type for np
        ''' </summary>
        ''' <param name="np"></param>
        ''' <param name="idx"></param>
        Public Sub SetNodalHistoryIndex(np As Integer, idx As Integer)
            ElemNodes(np).IHN = idx
        End Sub

        ''' <summary>
        ''' From coordinates find index
        ''' </summary>
        ''' <returns></returns>
        Public Function FindNodalIndexByCoordinates(x As Double, y As Double, z As Double) As Integer
            ' Tolerance is a 1e-6 distance in x, y and z, and the first match wins. When nothing
            ' matches, 0 is returned, indistinguishable from node 0.
            Dim P As New SeismicNode3d(x, y, z)
            Dim ni As Integer = 0

            For i = 0 To (NumGlobalNodes - 1)
                Dim p2 As SeismicNode3d = m_elemNodes(i) - P
                Dim d As Double = Math.Sqrt(p2.X * p2.X + p2.Y * p2.Y + p2.Z * p2.Z)
                If d < 0.000001 Then
                    ni = i
                    Exit For
                End If
            Next

            Return ni

        End Function


    End Class

End Namespace
