' Writes the FEM3D_Mesh solver input file for a seismic analysis from the front-end model and its
' generated mesh. It also works out each node's seismic fixity and force from the boundary
' conditions drawn on the geometry. The constructor takes the node, element, edge and region-layer
' lists and the applied materials from the model. Write_FEM3D_Mesh then writes the sections in a
' fixed order through one TextFileWriter, and it sets totalSurface before the element and
' region-name sections read it. For each node, GetSeismicFreedomPoint calls
' GetRegionPoint_For_Node to find the polygon, circle or internal boundary line the node lies on,
' then calls GetSeismicNode_BC per direction and case, and GetCorresponding_SeismicBC picks the
' record field. These shared lookup methods take the data source as a parameter and keep no state
' of their own.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.ObsaLor
Imports SYMENIA.Model
Imports CytaDex
Imports SYMENIA.ObsaLor.MeshDEF
Imports SYMENIA.SVSFEModels.SVSBCSettings


Public Class SVSeismicUtilities

    Public ReadOnly Property SVDataSource As SYMENIAFrontEndModelSource
        Get
            Return _svDataSource
        End Get
    End Property

    Private objModel As LanroRenModel

    Private _svDataSource As SYMENIAFrontEndModelSource
    Private _strInputFolderPath As String

    'culture used for solver
    Private Shared userCulture As Globalization.CultureInfo

    ''' <summary>
    ''' Mesh lists from the model's mesh source. Node i in the file is nodeList(i - 1), and the node
    ''' IDs stored in elements are written with 1 added.
    ''' </summary>
    Private nodeList As List(Of MeshDEF.NODE_INFO) = Nothing
    Private elementList As List(Of MeshDEF.ELE_INFO) = Nothing
    Private faceEdgeList As List(Of MeshDEF.EDGE) = Nothing
    ''' <summary>
    ''' Element IDs indexed by (layer, region): the layer counts from 0 and the region from 1, as
    ''' the element loops read them. Each ID indexes elementList.
    ''' </summary>
    Private regionLayerEleIDs(,) As List(Of Integer) = Nothing

    Private defaultMsgTitle As String = "Writing Solver File"
    Private currentSection As String
    ''' <summary>
    ''' G20 writes up to 20 significant digits. It is used with the invariant culture, so
    ''' coordinates carry a period as decimal separator whatever the user's culture.
    ''' </summary>
    Private Const strFormat As String = "{0:G20}"

    Private blnHasDisplacement As Boolean = False
    Private blnSSR As Boolean
    Private blnHasClimateBC As Boolean

    Private blnIncludePrec As Boolean
    Private blnIncludeEvap As Boolean
    Private blnIncludeGradient As Boolean

    Private blnRunoff As Boolean
    Private blnSaturatedInitially As Boolean
    Private blnUsePWP_Variable_ForConSeismication As Boolean
    Private blnRebound As Boolean

    Private totalStages As Integer
    ''' <summary>
    ''' Number of layer boundaries in use: 2 outside 3D, which gives one layer, and the surface
    ''' count in 3D. Write_FEM3D_Mesh sets it, and the element and region-name writers read it, so
    ''' they must run after it.
    ''' </summary>
    Private totalSurface As Integer

    Private prevStepheadList As New List(Of Integer)
    Private currentStepheadList As New List(Of Integer)

    ''' <summary>
    ''' Soil indexes of the applied materials. A material's number in the file is its position in
    ''' this list plus 1.
    ''' </summary>
    Public appliedMaterialIndexList As New List(Of Integer)
    Private appliedMaterialList As IList(Of Materials.OneSoil)
    Private Displacement_Factors As List(Of Double) 'Not necessary!

    Private minX, maxX, minY, maxY, minZ, maxZ As Double

    Private Shared arrPostList As New List(Of String)

    Private distLoadStartPartNo As Integer = 1000

    Private allGraphSpecificTimesList As New List(Of Double)
    Private minGraphStartTime As Double = -1
    Private maxGraphEndTime As Double = -1
    Private minGraphIncTime As Double = -1


    ''' <summary>
    ''' Reads all mesh and material data from the model once. The writers below use these fields
    ''' rather than going back to the model.
    ''' </summary>
    Public Sub New(theObjModel As LanroRenModel)
        objModel = theObjModel
        _svDataSource = theObjModel.svFEModelDataSource
        _strInputFolderPath = theObjModel.svFEModelDataSource.GlobalModelSettings.Get_InputFolderPath()

        nodeList = SVDataSource.obsaLorSource.nodesList
        elementList = SVDataSource.obsaLorSource.eleList
        faceEdgeList = SVDataSource.obsaLorSource.faceEdgeList
        regionLayerEleIDs = SVDataSource.obsaLorSource.regionEleIDs

        appliedMaterialList = SVDataSource.GetModelAppliedMaterials()
        appliedMaterialIndexList = SVDataSource.GetModelAppliedMaterialIndexes()

    End Sub


    ''' <summary>
    ''' Writes the whole mesh file and returns True only when every section was written. An empty
    ''' node list returns False before any file is requested, and an exception thrown while writing
    ''' also gives False.
    ''' </summary>
    Public Function Write_FEM3D_Mesh(ByVal officeModel As LanroRenModel, ByVal efm As EncryptedFilesManager, ByVal seismicModelPath As String) As Boolean
        Dim iReg As Integer
        Dim iLayer As Integer
        Dim totalElement As Integer
        Dim _frontEndModel As SYMENIAFrontEndModelSource = officeModel.svFEModelDataSource
        If Me.nodeList Is Nothing OrElse Me.nodeList.Count <= 0 Then
            Return False
        End If

        Dim aFileName As String = "FEM3D_Mesh"

        ' The writer is disposed in the Finally block on every path after it is obtained,
        ' including the early Return False after the control section.
        Dim swSoiltext As TextFileWriter = efm.GetTextFileWriter(aFileName)
        Try

            swSoiltext.WriteLine("#Title")
            ' When the project ID is empty, the title line uses a fixed prefix with the model ID.
            If _frontEndModel.ProjectID = "" Then
                swSoiltext.WriteLine("No Project: " & _frontEndModel.ModelID)
            Else
                swSoiltext.WriteLine(_frontEndModel.ProjectID & ": " & _frontEndModel.ModelID)
            End If

            ' For example, a 3D model with 4 surfaces has 3 layers, so the loops run iLayer 0 to
            ' 2. 2D and 1D models keep 2 and loop over layer 0 only.
            totalSurface = 2
            If _frontEndModel.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                totalSurface = _frontEndModel.SurfaceInfoList.Count
            End If

            ' The element count is the sum of all region-layer ID lists, which matches the rows
            ' Write_FEM3D_Mesh_Elements writes. A vertical 1D column instead has one element
            ' between each pair of consecutive nodes, so 11 nodes give 10 elements.
            If _frontEndModel.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then

                For iLayer = 0 To totalSurface - 2
                    For iReg = 1 To _frontEndModel.RegionInfoList.Count
                        totalElement = totalElement + regionLayerEleIDs(iLayer, iReg).Count
                    Next
                Next
            Else
                totalElement = nodeList.Count - 1
            End If

            If Not Write_FEM3D_Mesh_ContrlInfo(swSoiltext) Then Return False

            ' The 2 here and the trailing 3 are written as fixed values in the last two header
            ' columns.
            Dim totalDatasetBlock As Integer = 2
            swSoiltext.WriteLine("#NP," & vbTab & "NE08," & vbTab & "Ne04," & vbTab & "nDIM(2/4)," & vbTab & "ifTextOut  (nDIM=4:Soil-Water Coupled)")

            ' In 3D the element count goes to the third column and the second is 0. Otherwise the
            ' count goes to the second column and the third is 0.
            If _frontEndModel.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                swSoiltext.WriteLine(nodeList.Count & vbTab & "0" & vbTab & totalElement & vbTab & totalDatasetBlock & vbTab & "3")
            Else
                swSoiltext.WriteLine(nodeList.Count & vbTab & totalElement & vbTab & "0" & vbTab & totalDatasetBlock & vbTab & "3")
            End If

            ' The node-based sections come first: coordinates, then degrees of freedom, elements,
            ' prescribed displacements and point loads, each numbering nodes from 1 in list order.
            Write_FEM3D_Mesh_Node_Coord(swSoiltext)

            Write_FEM3D_Mesh_Node_DOF(swSoiltext)

            Write_FEM3D_Mesh_Elements(swSoiltext)

            Write_FEM3D_Mesh_BC_Displacement(swSoiltext)

            Write_FEM3D_Mesh_BC_Point_Loads(swSoiltext)

            ' The slave-node, mobile and contact sections are written empty, each with its counts
            ' set to 0.
            swSoiltext.WriteLine("#nSLAVE;" & vbTab & "nodSLAVE," & vbTab & "nodMaster")
            swSoiltext.WriteLine("0")

            swSoiltext.WriteLine("#nMob, nMat;" & vbTab & "No," & vbTab & "NodNo," & vbTab & "IP," & vbTab & "IN," & vbTab & "Theta")
            swSoiltext.WriteLine("0   0")

            swSoiltext.WriteLine("#NCont," & vbTab & "NContMat," & vbTab & "MaxContIter," & vbTab & "ContError;" & vbTab & "No," & vbTab & "frict," & vbTab & "c," & vbTab & "ccs(3,3); " & vbTab & "No," & vbTab & "Nod1," & vbTab & "Nod2," & vbTab & "MatNo," & vbTab & "bActive," & vbTab & "Un," & vbTab & "Area," & vbTab & "Pa," & vbTab & "Pb," & vbTab & "Pn;" & vbTab & "No," & vbTab & "IP(1:3)")
            swSoiltext.WriteLine("0" & vbTab & "0" & vbTab & "0" & vbTab & "0")

            Write_FEM3D_Mesh_RegionNames(swSoiltext)
            ' END closes the file, and Return True is reached only after it is written.
            swSoiltext.WriteLine("END")
            Return True
        Catch ex As Exception
        Finally
            swSoiltext.Dispose()
        End Try
        Return False
    End Function

    Private Function Write_FEM3D_Mesh_ContrlInfo(ByVal tfw As TextFileWriter) As Boolean
        ' Dimension of the mesh and the unit system of every length and force that follows.
        Dim nDim As Integer = 2
        ' Any other system type, including both 2D kinds, keeps 2.
        Select Case SVDataSource.SystemType
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                nDim = 3
            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H, GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                nDim = 1
        End Select
        tfw.WriteLine("#nSpaceDim," & vbTab & "Units(0:Metric/1:Imperial)")
        tfw.WriteLine(nDim & vbTab & If(SVDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL, "1", "0"))
        Return True
    End Function

    ''' <summary>
    ''' Numbers nodes from 1 in list order. The element rows and the load rows use the same
    ''' numbering.
    ''' </summary>
    Private Function Write_FEM3D_Mesh_Node_Coord(ByVal tfw As TextFileWriter) As Boolean
        Dim vc As MeshDEF.NODE_INFO
        Dim i As Integer
        tfw.WriteLine("#Node" & vbTab & "X" & vbTab & "Y" & vbTab & "Z")
        For i = 1 To nodeList.Count
            vc = nodeList(i - 1)
            tfw.WriteLine(i & vbTab & String.Format(Globalization.CultureInfo.InvariantCulture, strFormat, vc.x) & vbTab & String.Format(Globalization.CultureInfo.InvariantCulture, strFormat, vc.y) & vbTab & String.Format(Globalization.CultureInfo.InvariantCulture, strFormat, vc.z))
        Next
        Return True
    End Function

    ''' <summary>
    ''' Writes one row per node with its fixity flags from GetSeismicFreedomPoint. The columns
    ''' depend on the system type, so the header and the row layout must be changed together.
    ''' </summary>
    Private Sub Write_FEM3D_Mesh_Node_DOF(ByVal tfw As TextFileWriter)
        Dim vc As MeshDEF.NODE_INFO
        Dim i As Integer
        Dim Ix, Iy, Iz, Dx, Dy, Dz As Integer
        Dim TDOF As String = ""
        Dim blnIsNRBoundary As Boolean = False

        TDOF = "TDOF"

        ' The header names only the axes the model has: X, Y and Z in 3D, X and Y in 2D, X for
        ' horizontal 1D and Y for vertical 1D.
        Select Case SVDataSource.SystemType
            Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION

                tfw.WriteLine("#Node" & vbTab & "Ix" & vbTab & "Iy" & vbTab & "Iz" & vbTab & "Expp" & vbTab & TDOF)

            Case GeneralDEF.SYSTEM_TYPE.PLAN_2D, GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION

                tfw.WriteLine("#Node" & vbTab & "Ix" & vbTab & "Iy" & vbTab & "Expp" & vbTab & TDOF)

            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H

                tfw.WriteLine("#Node" & vbTab & "Ix" & vbTab & "Expp" & vbTab & TDOF)


            Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V

                tfw.WriteLine("#Node" & vbTab & "Iy" & vbTab & "Expp" & vbTab & TDOF)

        End Select

        Dim TotalNode As Integer = nodeList.Count

        Dim expP As Integer

        For i = 1 To TotalNode
            vc = nodeList(i - 1)
            ' Each row ends with a 0 in the last column.
            Dim Tail As String = vbTab & "0"
            ' Ix, Iy and Iz come back as 0 or 1. The force outputs are also filled, but this
            ' section does not use them. A node on a non-reflecting boundary gets 0 in every
            ' direction.
            GetSeismicFreedomPoint(SVDataSource, vc, Ix, Iy, Iz, Dx, Dy, Dz, blnIsNRBoundary)


            ' Only the flags for the model's own axes are written, so Iz is not written outside 3D
            ' even though GetSeismicFreedomPoint sets it to 1 there.
            If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                tfw.WriteLine(i & vbTab & Ix & vbTab & Iy & vbTab & Iz & vbTab & expP & Tail)
            Else
                If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    tfw.WriteLine(i & vbTab & Ix & vbTab & Iy & vbTab & expP & Tail)
                Else
                    If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                        tfw.WriteLine(i & vbTab & Iy & vbTab & expP & Tail)
                    Else
                        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                            tfw.WriteLine(i & vbTab & Ix & vbTab & expP & Tail)
                        End If

                    End If
                End If
            End If
        Next

    End Sub


    Private Sub Write_FEM3D_Mesh_Elements(ByVal tfw As TextFileWriter)
        ' One row per element: number from 1, material number (from 1, in applied material order),
        ' region number (from 1) and the element's node numbers (from 1). Layers and regions run in
        ' the order the element count was taken.
        tfw.WriteLine("#Elem" & vbTab & "MatNo" & vbTab & "RegionNo" & vbTab & "Nodes")
        Dim elemNo As Integer = 0
        ' Vertical 1D: element i joins nodes i and i + 1, and all elements are in region 1 with
        ' the first region's soil. For example, 3 nodes give element 1 on nodes 1 and 2 and
        ' element 2 on nodes 2 and 3.
        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            Dim aRegion As OneRegion = SVDataSource.RegionInfoList(0)
            For i As Integer = 1 To nodeList.Count - 1
                tfw.WriteLine(i & vbTab & (appliedMaterialIndexList.IndexOf(aRegion.RegionSoilIndex) + 1) & vbTab & "1" & vbTab & i & vbTab & (i + 1))
            Next
            Return
        End If
        For iLayer As Integer = 0 To totalSurface - 2
            For iReg As Integer = 1 To SVDataSource.RegionInfoList.Count
                Dim aRegion As OneRegion = SVDataSource.RegionInfoList(iReg - 1)
                Dim soilIndex As Integer = aRegion.RegionSoilIndex
                ' In 3D a region can carry a soil per layer. When that list has no entry for this
                ' layer, the region's own soil is used.
                If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aRegion.RegionLayerSoilIndex.Count > iLayer Then soilIndex = aRegion.RegionLayerSoilIndex(iLayer)
                ' A soil index missing from the applied list gives IndexOf -1 and so material
                ' number 0.
                Dim matNo As Integer = appliedMaterialIndexList.IndexOf(soilIndex) + 1
                ' Element numbers run on across layers and regions, so the last elemNo equals the
                ' total written in the header.
                For Each eleID As Integer In regionLayerEleIDs(iLayer, iReg)
                    elemNo += 1
                    Dim ele As MeshDEF.ELE_INFO = elementList(eleID)
                    ' Node IDs are stored from 0 and written from 1, matching the numbering of the
                    ' coordinate section.
                    tfw.WriteLine(elemNo & vbTab & matNo & vbTab & iReg & vbTab & String.Join(vbTab, ele.IDs.Select(Function(id) (id + 1).ToString())))
                Next
            Next
        Next
    End Sub


    Private Sub Write_FEM3D_Mesh_BC_Displacement(ByVal tfw As TextFileWriter)
        ' Prescribed displacements: the model holds none apart from the fixities written with the
        ' node degrees of freedom.
        tfw.WriteLine("#nDisp;" & vbTab & "Node," & vbTab & "Dir," & vbTab & "Value")
        tfw.WriteLine("0")
    End Sub

    ''' <summary>
    ''' The count line must come before the rows, so all nodes are scanned and their loads stored
    ''' before anything is written. loadNodes and point_Loads_ALL stay in step by index.
    ''' </summary>
    Private Sub Write_FEM3D_Mesh_BC_Point_Loads(ByVal tfw As TextFileWriter)
        Dim point_Loads_ALL As New List(Of MeshDEF.Expression_ALL)
        Dim loadNodes As New List(Of Integer)
        Dim Ix, Iy, Iz, Dx, Dy, Dz As Integer
        Dim blnIsNRBoundary As Boolean = False
        ' The force values of each node come from its boundary conditions; nodes without force
        ' are left out.
        For i As Integer = 1 To nodeList.Count
            ' GetSeismicFreedomPoint sets a force only where a code carries one, so each node starts from none.
            Dx = 0 : Dy = 0 : Dz = 0
            GetSeismicFreedomPoint(SVDataSource, nodeList(i - 1), Ix, Iy, Iz, Dx, Dy, Dz, blnIsNRBoundary)
            ' A node is listed if any component is nonzero, and then all three components are
            ' written. For example, Dx 0, Dy 5, Dz 0 gives the row n, 0, 5, 0.
            If Dx <> 0 OrElse Dy <> 0 OrElse Dz <> 0 Then
                loadNodes.Add(i)
                point_Loads_ALL.Add(New MeshDEF.Expression_ALL With {.strExpressX = Dx.ToString(), .strExpressY = Dy.ToString(), .strExpressZ = Dz.ToString()})
            End If
        Next
        tfw.WriteLine("#nLoad;" & vbTab & "Node," & vbTab & "Fx," & vbTab & "Fy," & vbTab & "Fz")
        ' The count line comes first, then the rows in node order.
        tfw.WriteLine(loadNodes.Count)
        For k As Integer = 0 To loadNodes.Count - 1
            tfw.WriteLine(loadNodes(k) & vbTab & point_Loads_ALL(k).strExpressX & vbTab & point_Loads_ALL(k).strExpressY & vbTab & point_Loads_ALL(k).strExpressZ)
        Next
    End Sub

    ''' <summary>
    ''' Writes one name per region per layer, with the same layer-then-region loops as the element
    ''' rows. For example, 3 regions and 2 layers give a count of 6 followed by 6 names.
    ''' </summary>
    Private Sub Write_FEM3D_Mesh_RegionNames(ByVal tfw As TextFileWriter)

        tfw.WriteLine("#NRegion; RegionName; ...")
        tfw.WriteLine(SVDataSource.RegionInfoList.Count * (totalSurface - 1))

        For iLayer As Integer = 0 To totalSurface - 2

            For iReg As Integer = 1 To SVDataSource.RegionInfoList.Count
                Dim aRegion As OneRegion = SVDataSource.RegionInfoList(iReg - 1)

                If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    ' In 3D each name carries its layer counted from 1, so region A at layer index
                    ' 0 is written A/Layer 1. 2D and 1D have one layer and write the bare name.
                    tfw.WriteLine(aRegion.RegionName & "/" & "Layer" & " " & iLayer + 1)
                Else
                    tfw.WriteLine(aRegion.RegionName)
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Returns a node's fixity flags Ix, Iy and Iz (0 or 1), its forces Dx, Dy and Dz, and whether
    ''' it lies on a non-reflecting boundary. It gets them by looking up the "p", "l" and "s" case
    ''' codes direction by direction. Dx, Dy and Dz are assigned only where a code calls for a force
    ''' or when the model has no seismic data, so callers reset them first.
    ''' </summary>
    Public Shared Sub GetSeismicFreedomPoint(ByVal SVDataSource As SYMENIAFrontEndModelSource, ByVal aNode As MeshDEF.NODE_INFO, ByRef Ix As Integer, ByRef Iy As Integer, ByRef Iz As Integer, _
                                             ByRef Dx As Integer, ByRef Dy As Integer, ByRef Dz As Integer, ByRef blnIsNRBoundary As Boolean)
        Dim iReg As OneRegion = Nothing
        Dim blnCompleteSearch As Boolean = False


        Dim nonref_Xmin_Surface As Boolean = False
        Dim nonref_Ymin_Surface As Boolean = False
        Dim nonref_Zmin_Surface As Boolean = False

        'a certain node may on the surface

        Ix = 0
        Iy = 0
        Iz = 0

        ' Codes per direction and case, where -1 means no lookup was made. GetSeismicNode_BC
        ' replaces them through its ByRef resultBC.
        Dim BC_ON_Xmin_P As Integer = -1

        Dim BC_ON_Ymin_P As Integer = -1

        Dim BC_ON_Zmin_P As Integer = -1

        Dim BC_On_Xmin_S As Integer = -1
        Dim BC_On_Ymin_S As Integer = -1
        Dim Bc_On_Zmin_S As Integer = -1

        Dim BC_On_Xmin_L As Integer = -1
        Dim BC_On_Ymin_L As Integer = -1
        Dim BC_On_ZMin_L As Integer = -1

        Dim surfaceIndex As Integer = -1
        Dim regionIndex As Integer
        Dim polygonIndex As Integer
        Dim circleIndex As Integer
        Dim internalbcIndex As Integer
        Dim pointIndex As Integer

        Dim seismicBC As GeneralDEF.BC_SEISMIC = Nothing
        Dim pointSeismicBC As GeneralDEF.BC_SEISMIC = Nothing
        Dim blnOnSurface As Boolean

        Dim blnRegionPoint As Boolean

        ' The location indexes found here are passed unchanged to every GetSeismicNode_BC call
        ' below.
        GetRegionPoint_For_Node(SVDataSource, aNode, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint)

        ' Without seismic data every output is cleared, so the caller gets a row of zeros.
        If SVDataSource.HasSVSeismic() = False Then
            Ix = 0
            Iy = 0
            Iz = 0
            Dx = 0
            Dy = 0
            Dz = 0

            blnIsNRBoundary = False

            Return
        End If

        ' X direction. In 2D and horizontal 1D the "p" code is read first when the node sits on a
        ' vertex. Vertical 1D has no X axis, so its X codes stay -1 and Ix ends as 0. 3D uses its
        ' own chain in the Else part.
        If SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                If blnRegionPoint = True Then
                    seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "p", BC_ON_Xmin_P, BC_TYPE_SVSeismic.FIXED)
                    pointSeismicBC = seismicBC
                End If

                ' A horizontal 1D node that is not on a vertex takes 81, which leaves Ix at 0 and
                ' reads no force. No "s" lookup is made for 1D.
                If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                    If Not blnRegionPoint Then
                        BC_ON_Xmin_P = 81
                    End If
                Else
                    ' 2D: when the point code is neither 82 nor 85, the "s" case is tried with the
                    ' exit codes NONREFLECTING, then DYNAMIC_FORCE, then FIXED. The second call
                    ' runs only if the first did not return 86, and the third only if the second
                    ' did not return 85. Each call overwrites BC_On_Xmin_S and seismicBC, so the
                    ' last call made decides both.
                    If BC_ON_Xmin_P <> 82 AndAlso BC_ON_Xmin_P <> 85 Then
                        seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "s", BC_On_Xmin_S, BC_TYPE_SVSeismic.NONREFLECTING)
                        If BC_On_Xmin_S <> 86 Then
                            seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "s", BC_On_Xmin_S, BC_TYPE_SVSeismic.DYNAMIC_FORCE)
                            If BC_On_Xmin_S <> 85 Then
                                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "s", BC_On_Xmin_S, BC_TYPE_SVSeismic.FIXED)
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' 3D: the "p" code comes first. The "l" case is tried when "p" gave -1 or 81, and the
            ' "s" case when "l" gave -1 or 81. If the "l" lookup was skipped, BC_On_Xmin_L is
            ' still -1, so the "s" lookup still runs.
            If blnRegionPoint = True Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "p", BC_ON_Xmin_P, BC_TYPE_SVSeismic.FIXED)
                pointSeismicBC = seismicBC
            End If
            If BC_ON_Xmin_P = -1 OrElse BC_ON_Xmin_P = 81 Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "l", BC_On_Xmin_L, BC_TYPE_SVSeismic.FIXED)
            End If
            If BC_On_Xmin_L = -1 OrElse BC_On_Xmin_L = 81 Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "x", "s", BC_On_Xmin_S, BC_TYPE_SVSeismic.FIXED)
            End If
        End If

        ' A code of 82 or 85 in any case fixes X (Ix 1). Otherwise an "s" code of 86 marks the
        ' node non-reflecting in X.
        If BC_ON_Xmin_P = 82 OrElse BC_On_Xmin_S = 82 OrElse BC_On_Xmin_L = 82 OrElse BC_ON_Xmin_P = 85 OrElse BC_On_Xmin_S = 85 OrElse BC_On_Xmin_L = 85 Then
            Ix = 1
        Else
            If BC_On_Xmin_S = 86 Then
                nonref_Xmin_Surface = True
            End If
            Ix = 0
        End If
        ' seismicBC holds the record returned by the most recent lookup above, and pointSeismicBC
        ' the point record. The force is read from these records.
        If BC_ON_Xmin_P = 85 OrElse BC_ON_Xmin_P = 86 Then
            Dx = pointSeismicBC.BCForce_X_P
        End If
        ' A later check overrides an earlier one. For example, "p" 85 with force 3 and "s" 86 with
        ' force 7 give Dx 7.
        If BC_On_Xmin_S = 85 OrElse BC_On_Xmin_S = 86 Then
            Dx = seismicBC.BCForce_X_S
        End If
        ' In 3D the "l" case reads the S force field when the node lies on a surface and the L
        ' field otherwise, from the record the last lookup returned.
        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If blnOnSurface = True Then
                If BC_On_Xmin_L = 85 OrElse BC_On_Xmin_L = 86 Then
                    Dx = seismicBC.BCForce_X_S
                End If
            Else
                If BC_On_Xmin_L = 85 OrElse BC_On_Xmin_L = 86 Then
                    Dx = seismicBC.BCForce_X_L
                End If
            End If

        End If

        ' Y direction: repeats the X logic with the 1D kinds swapped. Horizontal 1D has no Y axis,
        ' and a vertical 1D node that is not on a vertex takes 81.
        If SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then

                If blnRegionPoint = True Then
                    seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "p", BC_ON_Ymin_P, BC_TYPE_SVSeismic.FIXED)
                    pointSeismicBC = seismicBC
                End If

                If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    If Not blnRegionPoint Then
                        BC_ON_Ymin_P = 81
                    End If

                Else

                    If BC_ON_Ymin_P <> 82 AndAlso BC_ON_Ymin_P <> 85 Then
                        seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "s", BC_On_Ymin_S, BC_TYPE_SVSeismic.NONREFLECTING)
                        If BC_On_Ymin_S <> 86 Then
                            seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "s", BC_On_Ymin_S, BC_TYPE_SVSeismic.DYNAMIC_FORCE)
                            If BC_On_Ymin_S <> 85 Then
                                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "s", BC_On_Ymin_S, BC_TYPE_SVSeismic.FIXED)
                            End If
                        End If
                    End If
                End If
            End If
        Else
            If blnRegionPoint = True Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "p", BC_ON_Ymin_P, BC_TYPE_SVSeismic.FIXED)
                pointSeismicBC = seismicBC
            End If
            If BC_ON_Ymin_P = -1 OrElse BC_ON_Ymin_P = 81 Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "l", BC_On_Ymin_L, BC_TYPE_SVSeismic.FIXED)
            End If

            If BC_On_Ymin_L = -1 OrElse BC_On_Ymin_L = 81 Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "y", "s", BC_On_Ymin_S, BC_TYPE_SVSeismic.FIXED)
            End If
        End If

        ' Same rule as for X: 82 or 85 in any case fixes Y, and an "s" code of 86 flags Y as
        ' non-reflecting.
        If BC_ON_Ymin_P = 82 OrElse BC_On_Ymin_S = 82 OrElse BC_On_Ymin_L = 82 OrElse BC_ON_Ymin_P = 85 OrElse BC_On_Ymin_S = 85 OrElse BC_On_Ymin_L = 85 Then
            Iy = 1
        Else
            If BC_On_Ymin_S = 86 Then
                nonref_Ymin_Surface = True
            End If
            Iy = 0
        End If

        ' Y forces follow the same override order as X: "p", then "s", then in 3D the "l" case.
        If BC_ON_Ymin_P = 85 OrElse BC_ON_Ymin_P = 86 Then
            Dy = pointSeismicBC.BCForce_Y_P
        End If
        If BC_On_Ymin_S = 85 OrElse BC_On_Ymin_S = 86 Then
            Dy = seismicBC.BCForce_Y_S
        End If
        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If blnOnSurface = True Then
                If BC_On_Ymin_L = 85 OrElse BC_On_Ymin_L = 86 Then
                    Dy = seismicBC.BCForce_Y_S
                End If
            Else
                If BC_On_Ymin_L = 85 OrElse BC_On_Ymin_L = 86 Then
                    Dy = seismicBC.BCForce_Y_L
                End If
            End If
        End If
        ' Outside 3D there is no Z axis, so all three Z codes are set to 82. This gives Iz 1, and
        ' no Z force is read.
        If SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            BC_ON_Zmin_P = 82
            Bc_On_Zmin_S = 82
            BC_On_ZMin_L = 82
        Else
            ' 3D Z follows the same "p", "l", "s" chain as X and Y.
            If blnRegionPoint Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "z", "p", BC_ON_Zmin_P, BC_TYPE_SVSeismic.FIXED)
                pointSeismicBC = seismicBC

            End If

            If BC_ON_Zmin_P = -1 OrElse BC_ON_Zmin_P = 81 Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "z", "l", BC_On_ZMin_L, BC_TYPE_SVSeismic.FIXED)
            End If

            If BC_On_ZMin_L = -1 OrElse BC_On_ZMin_L = 81 Then
                seismicBC = GetSeismicNode_BC(SVDataSource, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, blnOnSurface, surfaceIndex, regionIndex, polygonIndex, circleIndex, internalbcIndex, pointIndex, blnRegionPoint, "z", "s", Bc_On_Zmin_S, BC_TYPE_SVSeismic.FIXED)
            End If
        End If


        If BC_ON_Zmin_P = 82 OrElse Bc_On_Zmin_S = 82 OrElse BC_On_ZMin_L = 82 OrElse BC_ON_Zmin_P = 85 OrElse Bc_On_Zmin_S = 85 OrElse BC_On_ZMin_L = 85 Then
            Iz = 1
        Else
            If Bc_On_Zmin_S = 86 Then
                nonref_Zmin_Surface = True
            End If
            Iz = 0
        End If

        ' Z forces are read only in 3D. Elsewhere Dz keeps whatever value the caller passed in.
        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If BC_ON_Zmin_P = 85 OrElse BC_ON_Zmin_P = 86 Then
                Dz = pointSeismicBC.BCForce_Z_P
            End If
            If Bc_On_Zmin_S = 85 OrElse Bc_On_Zmin_S = 86 Then
                Dz = seismicBC.BCForce_Z_S
            End If
            If blnOnSurface = True Then
                If BC_On_ZMin_L = 85 OrElse BC_On_ZMin_L = 86 Then
                    Dz = seismicBC.BCForce_Z_S
                End If
            Else
                If BC_On_ZMin_L = 85 OrElse BC_On_ZMin_L = 86 Then
                    Dz = seismicBC.BCForce_Z_L
                End If
            End If
        End If

        ' The node is non-reflecting if any direction was flagged. IIf yields True when X or Y is
        ' flagged, and the Z flag otherwise.
        blnIsNRBoundary = IIf(nonref_Xmin_Surface Or nonref_Ymin_Surface, True, nonref_Zmin_Surface)

        ' Non-reflecting overrides fixity in every direction, so such a node is never written as
        ' fixed, while any forces read above are kept.
        If blnIsNRBoundary = True Then
            Ix = 0
            Iy = 0
            Iz = 0
            Return
        End If

    End Sub

    ''' <summary>
    ''' Finds where a node lies on the drawn geometry: a region polygon vertex or edge, a region
    ''' circle, a 3D polygon or circle interior, or an internal boundary line vertex or segment. The
    ''' first vertex or edge match returns at once. blnRegionPoint is True only for a vertex match,
    ''' and the indexes stay -1 when nothing matches.
    ''' </summary>
    Public Shared Sub GetRegionPoint_For_Node(SVDataSource As SYMENIAFrontEndModelSource, aNode As MeshDEF.NODE_INFO, ByRef ON_Surface As Boolean, ByRef surfaceIndex As Integer, ByRef regionIndex As Integer, ByRef polygonIndex As Integer, ByRef circleIndex As Integer, ByRef internalbcIndex As Integer, ByRef pointIndex As Integer, ByRef blnRegionPoint As Boolean)

        Dim iReg As OneRegion = Nothing
        Dim iFeat As OneFeature
        Dim iPoly As OneRegionPolygon
        Dim iCirc As OneRegionCircle
        Dim I As Integer
        Dim j As Integer
        Dim k As Integer
        Dim blnCompleteSearch As Boolean = False

        ' These defaults (not on a surface, surface 0, every index -1) stay for any node the
        ' searches below do not match.
        ON_Surface = False

        surfaceIndex = 0

        regionIndex = -1
        polygonIndex = -1
        circleIndex = -1
        internalbcIndex = -1
        pointIndex = -1

        blnRegionPoint = False

        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            ' In 3D, PointOnSurface reports whether the node lies on a model surface and which
            ' one. surfaceIndex then selects the layer filters below and, later, the surface BCs.
            ON_Surface = SVDataSource.PointOnSurface(aNode.x, aNode.y, aNode.z, surfaceIndex)
        End If

        ' Outside 3D, only nodes with a boundary mark above 0 are matched to regions; other 2D and
        ' 1D nodes skip the region search.
        If (SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aNode.boundMark > 0) OrElse SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

            ' Regions, and the polygons within them, are scanned from last to first, so where
            ' geometry overlaps the later-listed region wins.
            For I = SVDataSource.RegionInfoList.Count - 1 To 0 Step -1

                iReg = SVDataSource.RegionInfoList(I)

                ' A region takes part unless it has a layer list that covers surfaceIndex and
                ' marks that layer False.
                If iReg.LimitedLayers Is Nothing OrElse (iReg.LimitedLayers IsNot Nothing AndAlso surfaceIndex >= iReg.LimitedLayers.Count) OrElse (iReg.LimitedLayers IsNot Nothing AndAlso surfaceIndex < iReg.LimitedLayers.Count AndAlso iReg.LimitedLayers(surfaceIndex)) Then

                    For j = iReg.PolygonList.Count - 1 To 0 Step -1
                        iPoly = iReg.PolygonList(j)
                        Dim upperLimit As Integer = 0
                        ' 1D polygons are matched on the first half of their vertices only, so
                        ' nVertex 6 checks vertices 0 to 2.
                        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H OrElse SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            upperLimit = iPoly.nVertex / 2
                        Else
                            upperLimit = iPoly.nVertex
                        End If
                        ' Pass 1, vertices: a node within coordTorelance of a vertex is a region
                        ' point. 1D compares only the coordinate along the model's axis.
                        For k = 0 To upperLimit - 1
                            If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                                If Math.Abs(iPoly.pVertex(k).Y - aNode.y) < coordTorelance Then
                                    regionIndex = I
                                    polygonIndex = j
                                    pointIndex = k
                                    blnRegionPoint = True

                                    Return
                                End If
                            ElseIf SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                                If Math.Abs(iPoly.pVertex(k).X - aNode.x) < coordTorelance Then
                                    regionIndex = I
                                    polygonIndex = j
                                    pointIndex = k
                                    blnRegionPoint = True

                                    Return
                                End If
                            Else
                                If Math.Abs(iPoly.pVertex(k).X - aNode.x) < coordTorelance AndAlso Math.Abs(iPoly.pVertex(k).Y - aNode.y) < coordTorelance Then
                                    regionIndex = I
                                    polygonIndex = j
                                    pointIndex = k
                                    blnRegionPoint = True

                                    Return
                                End If
                            End If
                        Next


                        ' Pass 2, edges: a node between two vertices records the edge by its first
                        ' vertex in pointIndex. blnRegionPoint stays False, so GetSeismicNode_BC
                        ' walks back from that vertex.
                        If SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                            Dim y1, y2 As Double
                            For k = 0 To upperLimit - 2
                                y1 = iPoly.pVertex(k).Y
                                y2 = iPoly.pVertex(k + 1).Y

                                If aNode.y >= Math.Min(y1, y2) AndAlso aNode.y <= Math.Max(y1, y2) Then
                                    regionIndex = I
                                    polygonIndex = j
                                    pointIndex = k
                                    Return
                                End If
                            Next

                        ElseIf SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                            Dim x1, x2 As Double
                            For k = 0 To upperLimit - 2
                                x1 = iPoly.pVertex(k).X
                                x2 = iPoly.pVertex(k + 1).X

                                If aNode.x >= Math.Min(x1, x2) AndAlso aNode.x <= Math.Max(x1, x2) Then
                                    regionIndex = I
                                    polygonIndex = j
                                    pointIndex = k
                                    Return
                                End If
                            Next

                        Else


                            ' 2D and 3D polygons are closed, so the last edge runs from vertex
                            ' nVertex - 1 back to 0. A node is on an edge when it lies in the
                            ' edge's bounding box and forms a near-zero-area triangle with its
                            ' ends. For an edge (0,0)-(10,0), node (5,0) matches edge 0 and node
                            ' (5,1) does not.
                            Dim x1, y1, x2, y2 As Double
                            For k = 0 To upperLimit - 1
                                x1 = iPoly.pVertex(k).X
                                y1 = iPoly.pVertex(k).Y
                                x2 = iPoly.pVertex((k + 1) Mod iPoly.nVertex).X
                                y2 = iPoly.pVertex((k + 1) Mod iPoly.nVertex).Y

                                If aNode.x >= Math.Min(x1, x2) AndAlso aNode.x <= Math.Max(x1, x2) AndAlso aNode.y >= Math.Min(y1, y2) AndAlso aNode.y <= Math.Max(y1, y2) AndAlso _
                            Math.Abs(SYMENIAUtilities.Geometry.TriangleArea(aNode.x, aNode.y, x1, y1, x2, y2)) <= areaTorelance Then
                                    regionIndex = I
                                    polygonIndex = j
                                    pointIndex = k

                                    Return
                                End If
                            Next
                        End If


                        ' Pass 3, for 3D surface nodes only. The signed angles seen from the node
                        ' around the polygon sum to about 2π inside and about 0 outside, so a
                        ' magnitude of at least π means inside. Only the region and polygon are
                        ' set, and the region search ends, but internal lines are still checked
                        ' below.
                        If ON_Surface AndAlso SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                            Dim oneAngle As Double
                            Dim totalAngle As Double

                            For k = 0 To iPoly.nVertex - 1
                                oneAngle = SYMENIAUtilities.Geometry.Angle2D(iPoly.pVertex(k).X - aNode.x, iPoly.pVertex(k).Y - aNode.y, iPoly.pVertex((k + 1) Mod iPoly.nVertex).X - aNode.x, iPoly.pVertex((k + 1) Mod iPoly.nVertex).Y - aNode.y)
                                totalAngle = totalAngle + oneAngle
                            Next
                            If Math.Abs(totalAngle) >= Math.PI Then
                                regionIndex = I
                                polygonIndex = j

                                blnCompleteSearch = True
                                Exit For
                            End If

                        End If

                        If blnCompleteSearch Then
                            Exit For
                        End If
                    Next


                    If blnCompleteSearch Then
                        Exit For
                    End If


                    For j = iReg.CircleList.Count - 1 To 0 Step -1

                        iCirc = iReg.CircleList(j)

                        ' A node on the circle itself, with squared distance within 0.015 of r²,
                        ' matches with pointIndex 0. For radius 2 the squared distance must lie
                        ' between 3.985 and 4.015.
                        If Math.Abs(((iCirc.point0.X - aNode.x) * (iCirc.point0.X - aNode.x) + (iCirc.point0.Y - aNode.y) * (iCirc.point0.Y - aNode.y)) - iCirc.radius * iCirc.radius) <= 0.015 Then
                            regionIndex = I
                            circleIndex = j
                            pointIndex = 0

                            Return
                        Else
                            ' Otherwise the circle is approximated by chords, one per CIRCLE_NODES
                            ' step, and each chord gets the same test as a polygon edge. For
                            ' example, CIRCLE_NODES 36 gives a chord every 10 degrees.
                            For k = 0 To 360 Step (360 / SVDataSource.GlobalModelSettings.GeoProMeshSettings.CIRCLE_NODES)

                                Dim x1 As Single = iCirc.point0.X + iCirc.radius * Math.Cos(k * Math.PI / 180)
                                Dim y1 As Single = iCirc.point0.Y + iCirc.radius * Math.Sin(k * Math.PI / 180)
                                Dim x2 As Single = iCirc.point0.X + iCirc.radius * Math.Cos((k + (360 / SVDataSource.GlobalModelSettings.GeoProMeshSettings.CIRCLE_NODES)) * Math.PI / 180)
                                Dim y2 As Single = iCirc.point0.Y + iCirc.radius * Math.Sin((k + (360 / SVDataSource.GlobalModelSettings.GeoProMeshSettings.CIRCLE_NODES)) * Math.PI / 180)

                                If aNode.x >= Math.Min(x1, x2) AndAlso aNode.x <= Math.Max(x1, x2) AndAlso aNode.y >= Math.Min(y1, y2) AndAlso aNode.y <= Math.Max(y1, y2) AndAlso _
                        Math.Abs(SYMENIAUtilities.Geometry.TriangleArea(aNode.x, aNode.y, x1, y1, x2, y2)) <= areaTorelance Then
                                    regionIndex = I
                                    circleIndex = j
                                    pointIndex = 0

                                    Return
                                End If
                            Next
                        End If

                        ' A 3D surface node strictly inside a circle sets the region and circle
                        ' and ends the region search, like the polygon interior test.
                        If ON_Surface AndAlso SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso (iCirc.point0.X - aNode.x) * (iCirc.point0.X - aNode.x) + (iCirc.point0.Y - aNode.y) * (iCirc.point0.Y - aNode.y) < iCirc.radius * iCirc.radius Then
                            regionIndex = I
                            circleIndex = j

                            blnCompleteSearch = True
                            Exit For
                        End If
                    Next


                    If blnCompleteSearch Then
                        Exit For
                    End If
                End If
            Next
        End If


        ' Internal boundary lines are reached only when no vertex or edge match has returned
        ' above. Outside 3D only nodes marked STRONG_BOUNDARY_TOP are searched, and in 3D every
        ' node is. Features are scanned last to first with the same layer filter as regions.
        If (SVDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso aNode.boundMark = GeneralDEF.STRONGWEAK_BOUNDARY.STRONG_BOUNDARY_TOP) OrElse SVDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

            Dim featureList As System.Collections.ArrayList = SVDataSource.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)

            For I = featureList.Count - 1 To 0 Step -1

                iFeat = featureList(I)

                If iFeat.LimitedLayers Is Nothing OrElse (iFeat.LimitedLayers IsNot Nothing AndAlso surfaceIndex >= iFeat.LimitedLayers.Count) OrElse (iFeat.LimitedLayers IsNot Nothing AndAlso surfaceIndex < iFeat.LimitedLayers.Count AndAlso iFeat.LimitedLayers(surfaceIndex)) Then

                    ' A vertex match makes the node a region point on the line. The line is open,
                    ' so its segments do not wrap from the last vertex back to the first.
                    For j = 0 To iFeat.Polyline.nVertex - 1

                        If Math.Abs(iFeat.Polyline.pVertex(j).X - aNode.x) < coordTorelance AndAlso Math.Abs(iFeat.Polyline.pVertex(j).Y - aNode.y) < coordTorelance Then
                            internalbcIndex = I
                            pointIndex = j
                            blnRegionPoint = True
                            Return

                        End If

                    Next

                    Dim x1, y1, x2, y2 As Double
                    For k = 0 To iFeat.Polyline.nVertex - 2
                        x1 = iFeat.Polyline.pVertex(k).X
                        y1 = iFeat.Polyline.pVertex(k).Y
                        x2 = iFeat.Polyline.pVertex(k + 1).X
                        y2 = iFeat.Polyline.pVertex(k + 1).Y

                        If aNode.x >= Math.Min(x1, x2) AndAlso aNode.x <= Math.Max(x1, x2) AndAlso aNode.y >= Math.Min(y1, y2) AndAlso aNode.y <= Math.Max(y1, y2) AndAlso _
                    Math.Abs(SYMENIAUtilities.Geometry.TriangleArea(aNode.x, aNode.y, x1, y1, x2, y2)) <= areaTorelance Then
                            internalbcIndex = I
                            pointIndex = k

                            Return
                        End If
                    Next

                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Looks up one code for one direction ("x", "y", "z") and one case ("p", "s", "l") and returns
    ''' it in resultBC. The return value is the BC record fetched last, from which the caller reads
    ''' forces. Polygon nodes walk back from pointIndex to the first vertex with a record, and
    ''' exitBC is the code that ends a search early. At label 99, a surface BC can replace the
    ''' result for on-surface nodes, and resultBC keeps the caller's value when no branch sets it.
    ''' </summary>
    Public Shared Function GetSeismicNode_BC(SVDataSource As SYMENIAFrontEndModelSource, ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal blnOnSurface As Boolean, ByVal surfaceIndex As Integer, ByVal regionIndex As Integer, ByVal polygonIndex As Integer, ByVal circleIndex As Integer, ByVal internalbcIndex As Integer, _
                                         ByVal pointIndex As Integer, ByVal blnRegionPoint As Boolean, ByVal strDir As String, ByVal strCase As String, ByRef resultBC As Integer, ByVal exitBC As BC_TYPE_SVSeismic) As GeneralDEF.BC_SEISMIC

        Dim aPoint As OneRegionPoint = Nothing
        Dim aSurace As OneSurface = Nothing
        Dim iReg As OneRegion
        Dim iFeat As OneFeature
        Dim iPoly As OneRegionPolygon
        Dim I As Integer
        Dim k As Integer

        Dim seismicBC As GeneralDEF.BC_SEISMIC = Nothing
        Dim aboveLayerseismicBC As GeneralDEF.BC_SEISMIC = Nothing
        Dim blnCompleteSearch As Boolean = False
        seismicBC = Nothing

        ' Region branch, used only when the node is not on an internal line.
        If regionIndex <> -1 AndAlso internalbcIndex = -1 Then

            iReg = SVDataSource.RegionInfoList(regionIndex)

            If polygonIndex <> -1 Then
                iPoly = iReg.PolygonList(polygonIndex)
                If pointIndex <> -1 Then
                    ' Walks from the node's vertex, or from the first vertex of its edge, back
                    ' toward vertex 0. resultBC is reset to 81 at each step, so a walk that finds
                    ' nothing ends with 81.
                    For k = pointIndex To 0 Step -1
                        resultBC = 81
                        aPoint = iPoly.pVertex(k)
                        seismicBC = Nothing
                        ' Only the first record is used: the For Each with Exit For takes it, or
                        ' leaves seismicBC Nothing when the result is empty.
                        For Each seismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex)
                            Exit For
                        Next
                        ' A node that sits exactly on a vertex takes no code from earlier
                        ' vertices. It goes to label 99 with resultBC 81.
                        If seismicBC Is Nothing Then
                            If blnRegionPoint Then
                                GoTo 99
                            End If
                        Else
                            ' For a 3D surface node below the top surface, the same vertex's
                            ' record on the surface above is fetched. It only decides whether the
                            ' walk may continue past this vertex.
                            If blnOnSurface AndAlso surfaceIndex >= 1 Then
                                aboveLayerseismicBC = Nothing
                                For Each aboveLayerseismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex - 1)
                                    Exit For
                                Next
                            Else
                                aboveLayerseismicBC = Nothing
                            End If
                            ' tempBC is 0 for an unset field, and 0 is what the comparisons with
                            ' Nothing test for, because Nothing is 0 for an Integer.
                            Dim tempBC As Integer = GetCorresponding_SeismicBC(strDir, strCase, seismicBC)
                            ' Case "p": the first vertex with a nonzero code decides, and a vertex
                            ' with code 0 lets the walk continue.
                            If strCase = "p" AndAlso tempBC <> Nothing Then
                                resultBC = tempBC
                                GoTo 99
                            ElseIf strCase = "s" OrElse (strCase = "l" AndAlso surfaceIndex = -1) OrElse (strCase = "l" AndAlso surfaceIndex <> -1 AndAlso blnOnSurface = True) Then
                                If tempBC <> Nothing Then
                                    resultBC = tempBC
                                    If resultBC = exitBC Then
                                        GoTo 99
                                    End If
                                    If blnRegionPoint Then
                                        ' For a vertex node, the other vertices are checked
                                        ' backward with wrap-around, so nVertex 4 with pointIndex
                                        ' 1 visits vertices 0, 3 and 2. A missing record yields
                                        ' 81, so the scan stops at the first neighbour unless its
                                        ' code is 0. It replaces resultBC only when that code
                                        ' equals exitBC.
                                        For I = pointIndex - 1 To pointIndex + 1 - iPoly.nVertex Step -1
                                            If I >= 0 Then
                                                aPoint = iPoly.pVertex(I)
                                            Else
                                                aPoint = iPoly.pVertex(I + iPoly.nVertex)
                                            End If
                                            seismicBC = Nothing
                                            For Each seismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex)
                                                Exit For
                                            Next

                                            Dim tempBC2 As Integer = GetCorresponding_SeismicBC(strDir, strCase, seismicBC)
                                            If tempBC2 <> Nothing Then
                                                If tempBC2 = exitBC Then
                                                    resultBC = tempBC2
                                                    Exit For
                                                End If

                                                Exit For
                                            End If
                                        Next
                                    End If
                                    ' The walk goes on to the previous vertex only in case "s",
                                    ' when an above-layer record exists and no exit code was
                                    ' found. The next step then resets resultBC to 81.
                                    If strCase = "l" OrElse aboveLayerseismicBC Is Nothing OrElse resultBC = exitBC Then
                                        GoTo 99
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If

            Else
                ' Circle: the code comes from the record of the circle's centre point, or 81 when
                ' there is none. This branch is not used for 3D surface nodes.
                If circleIndex <> -1 AndAlso pointIndex <> -1 AndAlso Not blnOnSurface Then

                    aPoint = DirectCast(iReg.CircleList(circleIndex), OneRegionCircle).point0
                    seismicBC = Nothing
                    For Each seismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex)
                        Exit For
                    Next
                    resultBC = GetCorresponding_SeismicBC(strDir, strCase, seismicBC)
                    GoTo 99
                End If

            End If


        ElseIf internalbcIndex <> -1 Then
            ' Internal line branch: the same backward walk along the polyline. resultBC is not
            ' reset per vertex, so vertices without a record leave the caller's value, and a
            ' neighbour scan always ends the search.
            iFeat = SVDataSource.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)(internalbcIndex)

            If pointIndex <> -1 Then
                For k = pointIndex To 0 Step -1
                    aPoint = iFeat.Polyline.pVertex(k)
                    seismicBC = Nothing
                    For Each seismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex)
                        Exit For
                    Next
                    If Not seismicBC Is Nothing Then
                        Dim tempBC As Integer = GetCorresponding_SeismicBC(strDir, strCase, seismicBC)
                        ' Case "p" stops at the first nonzero code and falls through to label 99.
                        If strCase = "p" AndAlso tempBC <> Nothing Then
                            resultBC = tempBC
                            Exit For
                        ElseIf strCase = "s" OrElse (strCase = "l" AndAlso surfaceIndex = -1) OrElse (strCase = "l" AndAlso surfaceIndex <> -1 AndAlso blnOnSurface = True) Then
                            If tempBC <> Nothing Then
                                resultBC = tempBC
                                If resultBC = exitBC Then
                                    GoTo 99
                                End If
                                If blnRegionPoint Then
                                    For I = pointIndex - 1 To pointIndex + 1 - iFeat.Polyline.nVertex Step -1
                                        If I >= 0 Then
                                            aPoint = iFeat.Polyline.pVertex(I)
                                        Else
                                            aPoint = iFeat.Polyline.pVertex(I + iFeat.Polyline.nVertex)
                                        End If
                                        seismicBC = Nothing
                                        For Each seismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex)
                                            Exit For
                                        Next

                                        Dim tempBC2 As Integer = GetCorresponding_SeismicBC(strDir, strCase, seismicBC)
                                        If tempBC2 <> Nothing Then
                                            If tempBC2 = exitBC Then
                                                resultBC = tempBC2
                                                Exit For
                                            End If

                                            Exit For
                                        End If
                                    Next
                                    GoTo 99
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

99:

        ' Label 99, region surface nodes in case "s": a surface BC stored for this surface and
        ' region replaces the result, and its record becomes the return value. When none exists,
        ' the returned record is Nothing.
        If blnOnSurface AndAlso regionIndex <> -1 AndAlso internalbcIndex = -1 AndAlso strCase = "s" Then

            aSurace = SVDataSource.SurfaceInfoList(surfaceIndex)
            seismicBC = Nothing
            For Each seismicBC In SVDataSource.GetSeismicSurfaceBC(aSurace.SurfaceID, regionIndex)
                Exit For
            Next
            If seismicBC IsNot Nothing Then
                If strDir = "x" Then
                    resultBC = seismicBC.BC_X_S

                ElseIf strDir = "y" Then
                    resultBC = seismicBC.BC_Y_S
                ElseIf strDir = "z" Then
                    resultBC = seismicBC.BC_Z_S
                End If

            End If

        ElseIf blnOnSurface AndAlso internalbcIndex <> -1 AndAlso strCase = "s" Then

            ' Internal line surface nodes in case "s": the L code of the node's own line vertex is
            ' used only when the result so far is -1, 0 or 81.
            iFeat = SVDataSource.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)(internalbcIndex)

            If pointIndex <> -1 Then
                aPoint = iFeat.Polyline.pVertex(pointIndex)
                seismicBC = Nothing
                For Each seismicBC In SVDataSource.GetSeismicPointBC(aPoint.Key, Not strCase = "p", strCase = "l", surfaceIndex)
                    Exit For
                Next
                If seismicBC IsNot Nothing Then
                    If strDir = "x" Then
                        If resultBC = -1 OrElse resultBC = 0 OrElse resultBC = 81 Then
                            resultBC = seismicBC.BC_X_L
                        End If
                    ElseIf strDir = "y" Then
                        If resultBC = -1 OrElse resultBC = 0 OrElse resultBC = 81 Then
                            resultBC = seismicBC.BC_Y_L
                        End If
                    ElseIf strDir = "z" Then
                        If resultBC = -1 OrElse resultBC = 0 OrElse resultBC = 81 Then
                            resultBC = seismicBC.BC_Z_L
                        End If
                    End If
                End If
            End If
        End If

        ' The record returned is the one fetched last. It may belong to a neighbouring vertex or
        ' to the surface rather than to the node's own vertex.
        GetSeismicNode_BC = seismicBC
    End Function

    ''' <summary>
    ''' Maps a direction and case to the matching code field of a BC record. A missing record gives
    ''' 81. An unknown direction or case gives Nothing, which is 0 for the Byte result, so callers
    ''' treat it as no code.
    ''' </summary>
    Public Shared Function GetCorresponding_SeismicBC(strDir As String, strCase As String, seismicBCs As GeneralDEF.BC_SEISMIC) As Byte
        If seismicBCs Is Nothing Then
            Return 81
        ElseIf strDir = "x" AndAlso strCase = "p" Then
            Return seismicBCs.BC_X_P
        ElseIf strDir = "y" AndAlso strCase = "p" Then
            Return seismicBCs.BC_Y_P
        ElseIf strDir = "z" AndAlso strCase = "p" Then
            Return seismicBCs.BC_Z_P
        ElseIf strDir = "x" AndAlso strCase = "s" Then
            Return seismicBCs.BC_X_S
        ElseIf strDir = "x" AndAlso strCase = "l" Then
            Return seismicBCs.BC_X_L
        ElseIf strDir = "y" AndAlso strCase = "s" Then
            Return seismicBCs.BC_Y_S
        ElseIf strDir = "y" AndAlso strCase = "l" Then
            Return seismicBCs.BC_Y_L
        ElseIf strDir = "z" AndAlso strCase = "s" Then
            Return seismicBCs.BC_Z_S
        ElseIf strDir = "z" AndAlso strCase = "l" Then
            Return seismicBCs.BC_Z_L
        Else
            Return Nothing
        End If
    End Function
End Class
