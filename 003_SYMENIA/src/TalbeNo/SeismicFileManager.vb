' Describes mesh elements and project file locations for the seismic module. SeismicElemIndex
' stores one element's global node numbers and expands them into global degree-of-freedom numbers
' at two DOFs per node. From those it derives the lowest DOF, the highest DOF and the band width
' they span, and it can format itself as a comma-separated row for listings. SeismicFileManager
' turns the project path and project name from SeismicProjectControls into input and output
' directories and one file name per data kind, and Update must be called before those names are
' read.
Namespace TalbeNo

    ''' <summary>
    ''' a single element nodal index type
    ''' </summary>
    <Serializable()> Public Class SeismicElemIndex

        ''' <summary>
        ''' m_numOfNodalDOFs is the element's total DOF count (nodes times DOFs per node), not a
        ''' per-node count. m_globalNodalDOFs is laid out node by node, so slots 2k and 2k+1 belong
        ''' to local node k.
        ''' </summary>
        Protected m_type As BaseElemType            ' element type
        Protected m_numOfNodes As Integer           ' number of nodes for the given element 
        Protected m_numOfNodalDOFs As Integer       ' degree of freedoms for each element, e.g., 4 for a 2 by 2 element
        Protected m_globalNodalIndexes() As Integer ' globalNodal index of the parent node 
        Protected m_globalNodalDOFs() As Integer    ' globalNodelDOFs in global direction
        ''' <summary>
        ''' Band width, min and max are refreshed only by BandWidthUpdate, so they stay 0 until
        ''' Update or Reverts has run.
        ''' </summary>
        Protected m_bandWidth As Integer            ' bandwith
        Protected m_minDOFs As Integer              ' minimum DOFs
        Protected m_maxDOFs As Integer              ' maxmum DOFs
        Protected m_physicalModelIndex As Integer   ' mark what soil is used for the element
        Protected m_geometryIndex As Integer        ' mark what is gemoetry index in the non-uniform element case
        Protected m_surfaceIndex As Integer         ' mark what is the identification of surface for body forces
        Protected m_elemID As Integer               'EDM Element ID

        ''' <summary>
        ''' Leaves the node count at 0 and both arrays as Nothing, so the index setters fail until
        ''' the arrays are created, as the typed constructor does.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(t As BaseElemType)

            m_type = t
            ' A type without a node count yields 0 here, and the ReDims below then create empty
            ' arrays.
            m_numOfNodes = BaseConstants.GetElemNumOfNodes(t)

            Select Case t
                Case BaseElemType.Triangle_N3
                    m_numOfNodalDOFs = BaseConstants.SingleNodalDOFs2d
                Case BaseElemType.Ted_N4
                    m_numOfNodalDOFs = BaseConstants.SingleNodalDOFs3d
                Case Else
                    m_numOfNodalDOFs = BaseConstants.SingleNodalDOFs2d
            End Select

            ' The total is SingleNodalDOFs, which is the 2D value for every type, times the node
            ' count, and it replaces the value chosen in the Select above; e.g. Quad_N4 gives 2 x
            ' 4 = 8 DOF slots and 4 node slots.
            m_numOfNodalDOFs = SingleNodalDOFs * m_numOfNodes
            ReDim m_globalNodalIndexes(m_numOfNodes - 1)
            ReDim m_globalNodalDOFs(m_numOfNodalDOFs - 1)
        End Sub

        Property ElemType As BaseElemType
            Get
                Return m_type
            End Get
            Set(value As BaseElemType)
                m_type = value
            End Set
        End Property

        ReadOnly Property NumNodes As Integer
            Get
                Return m_numOfNodes
            End Get
        End Property

        ''' <summary>
        ''' Returns the 2D per-node count whatever m_type is; every index-to-DOF mapping in this
        ''' class uses it as its stride.
        ''' </summary>
        ReadOnly Property SingleNodalDOFs As Integer
            Get
                Return BaseConstants.SingleNodalDOFs2d
            End Get
        End Property

        ReadOnly Property NumNodalDOFs As Integer
            Get
                Return m_numOfNodalDOFs
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored array itself, not a copy, so writes through it change this element
        ''' without refreshing the DOFs or the band width.
        ''' </summary>
        ReadOnly Property GlobalNodalIndexes As Integer()
            Get
                Return m_globalNodalIndexes
            End Get
        End Property

        ReadOnly Property GlobalNodalDOFs As Integer()
            Get
                Return m_globalNodalDOFs
            End Get
        End Property

        Property PhysicalModelIndex() As Integer
            Get
                Return m_physicalModelIndex
            End Get
            Set(value As Integer)
                m_physicalModelIndex = value
            End Set
        End Property

        Property GeometryIndex() As Integer
            Get
                Return m_geometryIndex
            End Get
            Set(value As Integer)
                m_geometryIndex = value
            End Set
        End Property

        Property ElemID() As Integer
            Get
                Return m_elemID
            End Get
            Set(value As Integer)
                m_elemID = value
            End Set
        End Property


        ReadOnly Property BandWidth As Integer
            Get
                Return m_bandWidth
            End Get
        End Property

        ReadOnly Property MinDOFs As Integer
            Get
                Return m_minDOFs
            End Get
        End Property

        ReadOnly Property MaxDOFs As Integer
            Get
                Return m_maxDOFs
            End Get
        End Property


        '***************************************************************************************************************
        'SurfaceIndex used for identification of surface for body forces
        '***************************************************************************************************************

        Property SurfaceIndex() As Integer
            Get
                Return m_surfaceIndex
            End Get
            Set(value As Integer)
                m_surfaceIndex = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the first NumNodes entries of globalIndex, which must be at least that long; extra
        ''' entries are ignored. The band width is not recomputed here, so call Update afterwards if
        ''' BandWidth, MinDOFs or MaxDOFs are needed.
        ''' </summary>
        Public Sub SetAllNodalIndex(globalIndex As Integer())
            For i = 0 To m_numOfNodes - 1
                SetElemNodalIndex(i, globalIndex(i))
            Next
        End Sub


        ''' <summary>
        ''' localIndex= i, globalIndex = i*2  local index is element based index while
        ''' the global index is node index
        ''' </summary>
        ''' <param name="localIndex"></param>
        ''' <param name="globalIndex"></param>
        Public Sub SetElemNodalIndex(localIndex As Integer, globalIndex As Integer)
            ' Worked example with 2 DOFs per node: local node 1 at global node 7 fills DOF slots 2
            ' and 3 with 14 and 15.
            m_globalNodalIndexes(localIndex) = globalIndex

            Dim elemNodalIndex1 = localIndex * SingleNodalDOFs
            Dim globalNodalIndex1 = globalIndex * SingleNodalDOFs

            For i = 0 To SingleNodalDOFs - 1
                m_globalNodalDOFs(elemNodalIndex1 + i) = globalNodalIndex1 + i
            Next

        End Sub

        ''' <summary>
        ''' Writes one DOF slot directly without touching the node index array, so the two arrays
        ''' can disagree until GlobalNodalDOFsUpdate rebuilds the DOFs from the node indexes.
        ''' </summary>
        Public Sub SetNodalDOFs(localIndex As Integer, globalIndex As Integer)
            m_globalNodalDOFs(localIndex) = globalIndex
        End Sub

        Public Sub Reverts()  ' Revert the current elemIndex from like (0, 5, 3) to (3 5 0) in a 2D triangle element
            ' The indexes are copied first because reversing in place would overwrite entries
            ' still to be read. With three nodes, (0, 5, 3) becomes (3, 5, 0), and the middle node
            ' of an odd count stays where it is.
            Dim globalIndex(m_numOfNodes - 1) As Integer

            For i = 0 To m_numOfNodes - 1
                globalIndex(i) = m_globalNodalIndexes(i)
            Next

            Dim m_numOfNodes_1 = m_numOfNodes - 1

            For i = 0 To m_numOfNodes - 1
                Dim i1 = m_numOfNodes_1 - i

                m_globalNodalIndexes(i) = globalIndex(i1)
            Next

            ' The DOF numbers and the band width depend on node order, so they are rebuilt from
            ' the reversed indexes.
            Update()
        End Sub


        Sub Update()
            ' DOFs must be rebuilt before the band width, because BandWidthUpdate reads
            ' m_globalNodalDOFs.
            GlobalNodalDOFsUpdate()
            BandWidthUpdate()
        End Sub

        ''' <summary>
        ''' Update GlobalNodalDOFs according to Elem NodalIndexes (local,local) -> (global & global)
        ''' </summary>
        Sub GlobalNodalDOFsUpdate()

            ' Applies the same node-to-DOF rule as SetElemNodalIndex to every node, so after this
            ' runs the DOF array matches the current node indexes.
            For eN = 0 To NumNodes - 1

                Dim nodeIndex = m_globalNodalIndexes(eN)

                ' Index for global elemNodalIndex,
                Dim idx1 = eN * SingleNodalDOFs
                ' Index for global nodal index 
                Dim idx2 = nodeIndex * SingleNodalDOFs

                For sd = 0 To SingleNodalDOFs - 1
                    m_globalNodalDOFs(idx1 + sd) = idx2 + sd
                Next
            Next

        End Sub


        Sub BandWidthUpdate()
            ' Seeds min and max with slot 0, so an element with no DOF slots throws here. Example:
            ' DOFs (6, 7, 0, 1, 10, 11) give min 0, max 11 and a band width of 11 - 0 + 1 = 12.
            m_minDOFs = m_globalNodalDOFs(0)
            m_maxDOFs = m_globalNodalDOFs(0)

            For i = 0 To m_numOfNodalDOFs - 1
                If m_globalNodalDOFs(i) > m_maxDOFs Then
                    m_maxDOFs = m_globalNodalDOFs(i)
                End If

                If m_globalNodalDOFs(i) < m_minDOFs Then
                    m_minDOFs = m_globalNodalDOFs(i)
                End If
            Next

            m_bandWidth = m_maxDOFs - m_minDOFs + 1
        End Sub


        ''' <summary>
        ''' String Title for the element global Index 
        ''' </summary>
        ''' <returns></returns>
        Public Function StringTitle() As String

            ' Column headings follow the order in which StringValue writes its values, with one
            ' NodeIndex column per node, e.g. NodeIndex0 to NodeIndex2 for a three-node triangle.
            ' ElemSoilID heads the PhysicalModelIndex column.
            Dim stringOut = "  ElemID,  ENodes"

            For i = 0 To NumNodes - 1

                Dim sSpace = "   NodeIndex" & CStr(i)

                stringOut = stringOut & ", " & sSpace
            Next
            stringOut &= ",  ElemType,  ElemSoilID,  ElemTypeString, ElemGeomID"

            Return stringOut

        End Function

        ''' <summary>
        ''' String form of the values in the Element Global Index # Nnodes, NodeIndex() for that element, ElemIndex
        ''' </summary>
        ''' <returns></returns>
        Public Function StringValue() As String

            Dim styleElemType As String

            ' Row order: ElemID, node count, each global node index, the element type as a number,
            ' the physical model index, the type name from BaseConstants and the geometry index.
            Dim stringOut = " " & CStr(Me.ElemID) & ", " & CStr(Me.NumNodes)

            Dim Index As Integer

            For i = 0 To NumNodes - 1
                Index = m_globalNodalIndexes(i)

                Dim sIndex = CStr(Index)

                stringOut = stringOut & ", " & sIndex

            Next

            styleElemType = BaseConstants.GetElemTypeString(m_type)

            stringOut = stringOut & ", " & CStr(Me.ElemType) & ", " & CStr(Me.PhysicalModelIndex) &
                        ", " & styleElemType & "," & CStr(Me.GeometryIndex)

            Return stringOut

        End Function

    End Class


    ''' <summary>
    ''' File manager for the Earthquake module
    ''' </summary>
    <Serializable()> Public Class SeismicFileManager

        ''' <summary>
        ''' Directory fields hold backslash-terminated paths built by Update. File name fields hold
        ''' bare names (project name plus extension) with no directory part.
        ''' </summary>
        Dim m_fileDirectory As String  'project general file directory - not renderFileDirectory

        Dim m_fileDirectoryInput As String

        Dim m_fileDirectoryOutput As String

        Dim m_filenameProject As String   ' used as a key to get all other file names

        Dim m_filenameTemplete As String

        Dim m_filenameMesh As String      '2D mesh input file

        Dim m_filenameMesh3D As String      '3D mesh input file

        Dim m_filenameDynamicSoilModels As String   ' Dynamic soil models with Ko

        Dim m_filenameDynamicBodyForce As String   'Dynamic Body Force input file

        Dim m_filenameLoad As String  'static load input file (TXT), maybe not old version

        Dim m_filenameNodalHistories As List(Of SeismicPointResults) '*.his, for displaying on static display

        Dim m_filenameDynamicResponse As List(Of String) '*.prs, for animation display time history

        Dim m_filenameDynamicNodalForces As List(Of String) '*.avf, wave

        ''' <summary>
        ''' Must run before any directory or file name is read, since those fields are Nothing until
        ''' then, and it creates the input and output folders if they are missing. For a project
        ''' named Dam the names become Dam.tmp, Dam.msh2d, Dam.msh3d, Dam.dsm, Dam.dbf and Dam.lod.
        ''' The response and nodal force lists are not set here.
        ''' </summary>
        Sub Update(spc As SeismicProjectControls)

            'Required for initialisation

            m_fileDirectory = spc.ProjectExecutePath

            m_fileDirectoryInput = m_fileDirectory & "\input\"

            If Not System.IO.Directory.Exists(m_fileDirectoryInput) Then

                System.IO.Directory.CreateDirectory(m_fileDirectoryInput)

            End If

            m_fileDirectoryOutput = m_fileDirectory & "\output\"

            If Not System.IO.Directory.Exists(m_fileDirectoryOutput) Then

                System.IO.Directory.CreateDirectory(m_fileDirectoryOutput)

            End If

            m_filenameProject = spc.ProjectName

            m_filenameTemplete = m_filenameProject & ".tmp"

            m_filenameMesh = m_filenameProject & ".msh2d"

            m_filenameMesh3D = m_filenameProject & ".msh3d"

            m_filenameDynamicSoilModels = m_filenameProject & ".dsm"

            m_filenameDynamicBodyForce = m_filenameProject & ".dbf"

            FilenameLoad = m_filenameProject & ".lod"

            ' An existing list is kept and each entry is pointed at the current output directory,
            ' so history entries survive a change of project path.
            If m_filenameNodalHistories Is Nothing Then

                m_filenameNodalHistories = New List(Of SeismicPointResults)

            Else

                For iP = 0 To m_filenameNodalHistories.Count - 1
                    m_filenameNodalHistories(iP).RenderFileDirectory = m_fileDirectoryOutput
                Next

            End If

        End Sub

        ''' <summary>
        ''' Setting FileDirectory does not rebuild the input and output paths; those change only
        ''' when Update runs.
        ''' </summary>
        Property FileDirectory As String
            Get
                FileDirectory = m_fileDirectory
            End Get
            Set
                m_fileDirectory = Value
            End Set
        End Property

        ReadOnly Property FileDirectoryInput As String
            Get
                FileDirectoryInput = m_fileDirectoryInput
            End Get
        End Property

        ReadOnly Property FileDirectoryOutput As String
            Get
                FileDirectoryOutput = m_fileDirectoryOutput
            End Get
        End Property

        Property FilenameProject As String
            Get
                FilenameProject = m_filenameProject
            End Get
            Set
                m_filenameProject = Value
            End Set
        End Property

        Property FilenameTemplete As String
            Get
                FilenameTemplete = m_filenameTemplete
            End Get
            Set
                m_filenameTemplete = Value
            End Set
        End Property

        Property FilenameMesh() As String
            Get
                Return m_filenameMesh
            End Get
            Set(value As String)
                m_filenameMesh = value
            End Set
        End Property

        Property FilenameMesh3D() As String
            Get
                Return m_filenameMesh3D
            End Get
            Set(value As String)
                m_filenameMesh3D = value
            End Set
        End Property

        Property FilenameDynamicSoilModels As String
            Get
                FilenameDynamicSoilModels = m_filenameDynamicSoilModels
            End Get
            Set
                m_filenameDynamicSoilModels = Value
            End Set
        End Property

        Property FilenameDynamicBodyForce As String
            Get
                Return m_filenameDynamicBodyForce
            End Get
            Set(value As String)
                m_filenameDynamicBodyForce = value
            End Set
        End Property

        Property FilenameDynamicNodalForces As List(Of String)
            Get
                FilenameDynamicNodalForces = m_filenameDynamicNodalForces
            End Get
            Set
                m_filenameDynamicNodalForces = Value
            End Set
        End Property

        Property FilenameNodalHistories As List(Of SeismicPointResults)
            Get
                FilenameNodalHistories = m_filenameNodalHistories
            End Get
            Set
                m_filenameNodalHistories = Value
            End Set
        End Property

        Property FilenameDynamicResponse As List(Of String)
            Get
                FilenameDynamicResponse = m_filenameDynamicResponse
            End Get
            Set
                m_filenameDynamicResponse = Value
            End Set
        End Property

        Property FilenameLoad As String
            Get
                FilenameLoad = m_filenameLoad
            End Get
            Set
                m_filenameLoad = Value
            End Set
        End Property

    End Class

End Namespace
