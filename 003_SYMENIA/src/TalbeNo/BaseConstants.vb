' Holds shared constants for the element library: gravity, stress component counts, degrees of
' freedom per node in 2D and 3D, and two lookups from BaseElemType to a node count and to a
' display name. SeismicElemIndex uses the node count to size its arrays and the 2D per-node DOF
' count as its stride, and its StringValue writes the type name into element listings.
Namespace TalbeNo

    ''' <summary>
    ''' Static constants for the integer Stress and DOFs
    ''' </summary>
    Public NotInheritable Class BaseConstants

        ''' <summary>
        ''' These Shared ReadOnly fields are set once, when the class is first used, and are
        ''' reachable only through the getters below, so no caller can change them.
        ''' </summary>
        Private Shared ReadOnly _gravity As Double = 9.807
        Private Shared ReadOnly _stressComponents2d As Integer = 3 ' 3 stress in 2D
        Private Shared ReadOnly _normalStressComponents2d As Integer = 2 ' 2 normal stress in 2D
        ''' <summary>
        ''' SeismicElemIndex uses this per-node count as the stride between a node index and its DOF
        ''' numbers, e.g. node 7 owns DOFs 14 and 15.
        ''' </summary>
        Private Shared ReadOnly _singleNodalDOFs2d As Integer = 2 ' 2 dofs/node
        Private Shared ReadOnly _singleNodalDOFs3d As Integer = 3 ' 3 dofs/node

        Shared ReadOnly Property Gravity As Double
            Get
                Return _gravity
            End Get
        End Property

        Shared ReadOnly Property StressComponents2d As Integer
            Get
                Return _stressComponents2d
            End Get
        End Property

        Shared ReadOnly Property NormalStressComponents2d As Integer
            Get
                Return _normalStressComponents2d
            End Get
        End Property

        Shared ReadOnly Property SingleNodalDOFs2d As Integer
            Get
                Return _singleNodalDOFs2d
            End Get
        End Property

        Shared ReadOnly Property SingleNodalDOFs3d As Integer
            Get
                Return _singleNodalDOFs3d
            End Get
        End Property

        ''' <summary>
        ''' No of nodes per element types
        ''' </summary>
        ''' <param name="t"></param>
        ''' <returns></returns>
        Public Shared Function GetElemNumOfNodes(t As BaseElemType) As Integer
            ' Types without a case return 0, which leaves SeismicElemIndex with empty node arrays.
            GetElemNumOfNodes = 0

            Select Case t
                Case BaseElemType.Triangle_N3
                    GetElemNumOfNodes = 3
                Case BaseElemType.Triangle_N6
                    GetElemNumOfNodes = 6
                Case BaseElemType.Quad_N4
                    GetElemNumOfNodes = 4
                Case BaseElemType.Quad_N8
                    GetElemNumOfNodes = 8
                Case BaseElemType.Ted_N4 ' 3D Element
                    GetElemNumOfNodes = 4
                Case BaseElemType.Hex_N8
                    GetElemNumOfNodes = 8
                Case Else
            End Select
        End Function


        ''' <summary>
        ''' Name string of the element type
        ''' </summary>
        ''' <param name="t"></param>
        ''' <returns></returns>
        Public Shared Function GetElemTypeString(t As BaseElemType) As String
            ' The Case Else branch covers every remaining value, so this empty default is never
            ' returned and unknown types come back as InvalidType. The names drop the underscore
            ' of the enum members, e.g. Quad_N8 gives QuadN8.
            GetElemTypeString = ""

            Select Case t

                Case BaseElemType.Triangle_N3
                    GetElemTypeString = "TriangleN3"
                Case BaseElemType.Triangle_N6
                    GetElemTypeString = "TriangleN6"
                Case BaseElemType.Quad_N4
                    GetElemTypeString = "QuadN4"
                Case BaseElemType.Quad_N8
                    GetElemTypeString = "QuadN8"
                Case BaseElemType.Ted_N4
                    GetElemTypeString = "TedN4"
                Case BaseElemType.Hex_N8
                    GetElemTypeString = "HexN8"
                Case Else
                    GetElemTypeString = "InvalidType"
            End Select

        End Function
    End Class
End Namespace
