' Holds the per-region mesh display settings of a layer, along with six coordinate index values, a
' deformed-mesh flag and three deformation scale factors. Initialize sizes the per-region list to
' the region count and fills new entries through the shared SetDefaults, which decides what to
' show from whether the model source has solid or seismic data. Clone gives the copy its own list
' of copied entries plus the scalar fields. HasSomethingToDraw scans the list so a caller can tell
' whether any region shows a mesh.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.View
Namespace SVSBEMesh
    <Serializable()> Public Class LayerMeshSettings
        Implements ICloneable

        ''' <summary>
        ''' Player data by viewtemplate setting.  
        ''' This data is needed to write projects.
        ''' </summary>
        ''' <remarks></remarks>
        <System.Xml.Serialization.XmlArray("Mesh_Layer_Setting_List"), System.Xml.Serialization.XmlArrayItem("Mesh_Layer")>
        Public LayerInfoList As New List(Of LayerSettingStructures.MESH)
        ''' <summary>
        ''' The three i indices default to 0, 1 and 2 and the three f indices to -1; Initialize
        ''' overwrites all six on every call, whether or not it rebuilt the list.
        ''' </summary>
        Private _xiIndex As Integer = 0
        Private _yiIndex As Integer = 1
        Private _ziIndex As Integer = 2
        Private _xfIndex As Integer = -1
        Private _yfIndex As Integer = -1
        Private _zfIndex As Integer = -1
        ''' <summary>
        ''' The deformed-mesh flag and the three scale factors are reset only when Initialize
        ''' rebuilds the list, so values set later survive a call with an unchanged region count.
        ''' </summary>
        Private _useDeformedMesh As Boolean = False
        Private _deformationScalingX As Single = 1.0!
        Private _deformationScalingY As Single = 1.0!
        Private _deformationScalingZ As Single = 1.0!

        ''' <summary>
        ''' Rebuilds the per-region list only when its length differs from the region count, so a
        ''' call with the same count keeps every region's settings. Example: with 3 entries and
        ''' totalNumberOfRegions 3 the list is untouched; with 2 entries it is cleared and 3 fresh
        ''' entries are added.
        ''' </summary>
        Public Sub Initialize(
                              svDataSource As SYMENIAFrontEndModelSource,
                              viewTemplate As LanroRenTemplate,
                              totalNumberOfRegions As Integer,
                              xi As Integer,
                              yi As Integer,
                              zi As Integer,
                              xf As Integer,
                              yf As Integer,
                              zf As Integer)
            If totalNumberOfRegions <> LayerInfoList.Count Then
                LayerInfoList.Clear()
                For i = 0 To totalNumberOfRegions - 1
                    Dim node As LayerSettingStructures.MESH
                    ' At some point if the line key type is legacy, reset it to a custom line key
                    ' Otherwise set defaults.
                    If Not TemplateBase.IsTemplateKeyCustom(node.lineKey) Then
                        node.lineKey = TemplateKey.LineMeshLine
                    End If
                    ' SetDefaults receives node by reference, so its show choices land in the
                    ' entry added below; newLineView is Nothing, so the stroke copy in SetDefaults
                    ' is skipped here.
                    Dim newLineView As LineViewTemplate = Nothing
                    SetDefaults(svDataSource, viewTemplate, node, newLineView)
                    LayerInfoList.Add(node)
                Next
                _useDeformedMesh = svDataSource.HasSVSolid()
                _deformationScalingX = 1.0!
                _deformationScalingY = 1.0!
                _deformationScalingZ = 1.0!
            End If
            _xiIndex = xi
            _yiIndex = yi
            _ziIndex = zi
            _xfIndex = xf
            _yfIndex = yf
            _zfIndex = zf
        End Sub

        ''' <summary>
        ''' Fills a mesh entry from the model source: showMesh is on only when there is neither
        ''' solid nor seismic data, and showDeformedMesh is on when either exists unless a pseudo-3D
        ''' analysis is set. Both parameters are ByRef, so the caller sees the changes.
        ''' </summary>
        Public Shared Sub SetDefaults(svDataSource As SYMENIAFrontEndModelSource, viewTemplate As LanroRenTemplate, ByRef mesh As LayerSettingStructures.MESH, ByRef lineTemplate As LineViewTemplate)
            ' Turn on mesh when it is finite-element data
            mesh.showMesh = (Not svDataSource.HasSVSolid()) AndAlso (Not svDataSource.HasSVSeismic())

            ' A missing GlobalModelSettings or SolidModelSettings makes the chain yield Nothing,
            ' which If turns into False, so absent settings count as no pseudo-3D analysis.
            Dim forPseudo3D As Boolean = If(svDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis, False)

            If forPseudo3D Then
                mesh.showDeformedMesh = False
            Else
                mesh.showDeformedMesh = svDataSource.HasSVSolid() OrElse svDataSource.HasSVSeismic()
            End If

            Dim allTemplates = viewTemplate.AllLineViewTemplates
            ' When a line template is passed, it takes the stroke of the LineMeshLine template
            ' from the view template's line templates; with Nothing this step is skipped.
            If lineTemplate IsNot Nothing Then
                lineTemplate.LineStroke = allTemplates.ItemByKey(TemplateKey.LineMeshLine).LineStroke
            End If
        End Sub

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim l As New LayerMeshSettings()
            l.MemberCopy(Me)
            Return l
        End Function

        ''' <summary>
        ''' CType throws if obj is of another type. Each entry is rebuilt from its showMesh,
        ''' showDeformedMesh and lineKey values into a new list, and a source with no list leaves
        ''' this one as Nothing.
        ''' </summary>
        Private Sub MemberCopy(obj As Object)
            Dim source As LayerMeshSettings = CType(obj, LayerMeshSettings)

            LayerInfoList = Nothing
            If source.LayerInfoList IsNot Nothing Then
                LayerInfoList = New List(Of LayerSettingStructures.MESH)
                For Each node In source.LayerInfoList
                    Dim newnode As LayerSettingStructures.MESH = Nothing
                    newnode.showMesh = node.showMesh
                    newnode.showDeformedMesh = node.showDeformedMesh
                    newnode.lineKey = node.lineKey
                    LayerInfoList.Add(newnode)
                Next
            End If
            _xiIndex = source._xiIndex
            _yiIndex = source._yiIndex
            _ziIndex = source._ziIndex
            _xfIndex = source._xfIndex
            _yfIndex = source._yfIndex
            _zfIndex = source._zfIndex

            _useDeformedMesh = source._useDeformedMesh
            _deformationScalingX = source._deformationScalingX
            _deformationScalingY = source._deformationScalingY
            _deformationScalingZ = source._deformationScalingZ
        End Sub

        ''' <summary>
        ''' Returns True at the first region that shows either the mesh or the deformed mesh; an
        ''' empty list yields False.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean
            Dim result As Boolean = False
            For iLayer = 0 To LayerInfoList.Count - 1
                Dim Layer As LayerSettingStructures.MESH = LayerInfoList(iLayer)
                If Layer.showMesh OrElse Layer.showDeformedMesh Then
                    result = True
                    Exit For
                End If
            Next
            Return result
        End Function

        Public Property UseDeformedMesh() As Boolean
            Get
                Return _useDeformedMesh
            End Get
            Set(bOn As Boolean)
                _useDeformedMesh = bOn
            End Set
        End Property
        Public Property DeformationScalingX() As Single
            Get
                Return _deformationScalingX
            End Get
            Set(value As Single)
                _deformationScalingX = value
            End Set
        End Property
        Public Property DeformationScalingY() As Single
            Get
                Return _deformationScalingY
            End Get
            Set(value As Single)
                _deformationScalingY = value
            End Set
        End Property
        Public Property DeformationScalingZ() As Single
            Get
                Return _deformationScalingZ
            End Get
            Set(value As Single)
                _deformationScalingZ = value
            End Set
        End Property
        ''' <summary>
        ''' Despite the Get prefix, each of these six index properties is read-write, and the setter
        ''' stores the value with no range check.
        ''' </summary>
        Public Property GetXiIndex() As Integer
            Get
                Return _xiIndex
            End Get
            Set(value As Integer)
                _xiIndex = value
            End Set
        End Property
        Public Property GetYiIndex() As Integer
            Get
                Return _yiIndex
            End Get
            Set(value As Integer)
                _yiIndex = value
            End Set
        End Property
        Public Property GetZiIndex() As Integer
            Get
                Return _ziIndex
            End Get
            Set(value As Integer)
                _ziIndex = value
            End Set
        End Property
        Public Property GetXfIndex() As Integer
            Get
                Return _xfIndex
            End Get
            Set(value As Integer)
                _xfIndex = value
            End Set
        End Property
        Public Property GetYfIndex() As Integer
            Get
                Return _yfIndex
            End Get
            Set(value As Integer)
                _yfIndex = value
            End Set
        End Property
        Public Property GetZfIndex() As Integer
            Get
                Return _zfIndex
            End Get
            Set(value As Integer)
                _zfIndex = value
            End Set
        End Property
    End Class
End Namespace
