' Keeps one display-settings REGION per model region, plus a flag for drawing on the deformed
' mesh. Each REGION records whether the region and its boundary are shown and which line and fill
' template keys it uses. Initialize rebuilds the list with defaults only when the region count
' changes. Clone builds a fresh instance whose list is copied entry by entry.
Imports System.Xml.Serialization
Namespace SVSBEMesh
    ''' <summary>Region Layer Setting</summary>
    <Serializable()> Public Class LayerRegionSettings
        Implements ICloneable

        ''' <summary>Full region info for BEMeshLayerGroup</summary>
        <XmlArray("Region_Info_List"), XmlArrayItem("Region_Info")> _
        Public LayerInfoList As New List(Of LayerSettingStructures.REGION)

        Private _useDeformedMesh As Boolean = False


        Sub New()
        End Sub


#Region "Methods"
        ''' <summary>Initialize BEMeshLayer based on the Model data</summary>
        Public Sub Initialize(ByVal svDataSource As SVSFEModels.SYMENIAFrontEndModelSource, ByVal viewTemplate As View.LanroRenTemplate, ByVal totalRegions As Integer)
            ' When the count already matches, the existing settings and the deformed-mesh flag are
            ' kept.
            If totalRegions <> LayerInfoList.Count Then
                'Reset everything
                LayerInfoList.Clear()

                For i As Integer = 0 To totalRegions - 1
                    Dim newLayer As LayerSettingStructures.REGION

                    ' newLayer is a fresh structure on each pass; a line or fill key that is not a
                    ' custom template key is set to 177.
                    If Not View.TemplateBase.IsTemplateKeyCustom(newLayer.lineKey) Then
                        newLayer.lineKey = 177
                    End If
                    If Not View.TemplateBase.IsTemplateKeyCustom(newLayer.fillKey) Then
                        newLayer.fillKey = 177
                    End If

                    SetDefaults(viewTemplate, newLayer)

                    LayerInfoList.Add(newLayer)
                Next i

                ' Taken from svDataSource.HasSVSolid, and only on a rebuild.
                Me._useDeformedMesh = svDataSource.HasSVSolid
            End If
        End Sub

        ''' <summary>Sets the default values for a region</summary>
        Public Shared Sub SetDefaults(ByVal viewTemplate As View.LanroRenTemplate, ByRef region As LayerSettingStructures.REGION, Optional ByRef lineTemplate As SYMENIA.View.LineViewTemplate = Nothing)
            ' Region hidden, boundary shown; the region's keys are not touched here.
            region.showRegion = False
            region.showBoundary = True


            Dim lineTemplts As View.LineViewTemplateList = viewTemplate.AllLineViewTemplates
            ' When a line template is passed, it receives the stroke of the template stored under
            ' key 177.
            If lineTemplate IsNot Nothing Then
                lineTemplate.LineStroke = lineTemplts.ItemByKey(177).LineStroke
            End If
            lineTemplts = Nothing
        End Sub


        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim theClone As New LayerRegionSettings

            theClone.MemberCopy(Me)
            Return theClone
        End Function

        Private Sub MemberCopy(ByVal obj As Object)
            Dim theClone As LayerRegionSettings = DirectCast(obj, LayerRegionSettings)

            ' Only showRegion, showBoundary, lineKey and fillKey are copied into the new entries.
            ' A source list of Nothing leaves this list as Nothing.
            Me.LayerInfoList = Nothing
            If Not theClone.LayerInfoList Is Nothing Then
                Me.LayerInfoList = New List(Of LayerSettingStructures.REGION)

                For Each region As LayerSettingStructures.REGION In theClone.LayerInfoList
                    Dim newRegion As New LayerSettingStructures.REGION
                    newRegion.showRegion = region.showRegion
                    newRegion.showBoundary = region.showBoundary
                    newRegion.lineKey = region.lineKey
                    newRegion.fillKey = region.fillKey

                    Me.LayerInfoList.Add(newRegion)
                Next
            End If


            Me._useDeformedMesh = theClone._useDeformedMesh
        End Sub

        Public Property UseDeformedMesh() As Boolean
            Get
                Return _useDeformedMesh
            End Get
            Set(ByVal Value As Boolean)
                _useDeformedMesh = Value
            End Set
        End Property
#End Region
    End Class

End Namespace
