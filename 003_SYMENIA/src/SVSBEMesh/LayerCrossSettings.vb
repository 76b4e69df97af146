' Holds per-layer rendering options for two mesh overlays: cross lines and exploded views.
' LayerCrossSettings keeps one CROSS entry per region plus shared result indices, and reports
' something to draw once a cross line is enabled and both U and V indices are set.
' LayerExplosionSettings needs Initialize first, which records each region's bounding-box center
' per state and the model center; CalculateDistance then turns those into per-axis offsets scaled
' by the explosion percentage. Both classes clone through Miscelllaneous.CloneObject, and
' LayerExplosionSettings writes its 3D arrays to XML as strings.
Option Strict On

Imports SYMENIA.SYMENIAUtilities
Imports System.Xml.Serialization
Namespace SVSBEMesh

    ''' <summary>
    ''' Defines the Cross settings for Rendering a layer.
    ''' </summary>
    <Serializable()> _
    Public Class LayerCrossSettings
        Implements ICloneable

        ''' <summary>
        ''' One entry per region; Initialize keeps this list's length equal to the region count.
        ''' </summary>
        <XmlArray("Cross_Setting_List")> _
        <XmlArrayItem("Cross_Setting")> _
        Public LayerInfoList As New List(Of LayerSettingStructures.CROSS)
        ''' <summary>
        ''' -1 marks an unset index; HasSomethingToDraw treats -1 in either UIndex or VIndex as
        ''' nothing to draw.
        ''' </summary>
        Private varU As Integer = -1
        Private varV As Integer = -1
        ''' <summary>
        ''' Also starts at -1, but HasSomethingToDraw does not check it.
        ''' </summary>
        Private varAngle As Integer = -1
        Private theCrossName As String = "Principal Stress"
        Private lenFactor As Single = 0.1!
        Private blnAverage As Boolean = False
        Private theIntervals As Integer = 1

        ''' <summary>
        ''' Rebuilds the list only when its length differs from totalNumberOfRegions, so per-region
        ''' choices survive a call with the same count, while a mismatch discards all of them.
        ''' viewTemplate is only passed through to SetDefaults.
        ''' </summary>
        Public Sub Initialize(ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByVal totalNumberOfRegions As Integer)
            If totalNumberOfRegions <> LayerInfoList.Count Then
                LayerInfoList.Clear()
                For iLayerSettings As Integer = 0 To totalNumberOfRegions - 1
                    'Just set the defaults
                    Dim indSettings As LayerSettingStructures.CROSS = Nothing
                    ' Keys that IsTemplateKeyCustom rejects are replaced by the fixed defaults 176
                    ' and 175.
                    If Not SYMENIA.View.TemplateBase.IsTemplateKeyCustom(indSettings.compressionLineKey) Then indSettings.compressionLineKey = 176
                    If Not SYMENIA.View.TemplateBase.IsTemplateKeyCustom(indSettings.extensionLineKey) Then indSettings.extensionLineKey = 175
                    Dim compressionLineTemplate As SYMENIA.View.LineViewTemplate = Nothing
                    Dim extensionLineTemplate As SYMENIA.View.LineViewTemplate = Nothing
                    ' Both templates are Nothing here, so SetDefaults only clears showCrossLine
                    ' and skips its stroke updates.
                    SetDefaults(viewTemplate, indSettings, compressionLineTemplate, extensionLineTemplate)
                    LayerInfoList.Add(indSettings)
                Next
            End If
        End Sub
        ''' <summary>
        ''' True only when at least one region shows its cross line and both UIndex and VIndex are
        ''' set; an empty list gives False.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean
            Dim iLayerSettings As Integer

            Dim anyCrossLine As Boolean = False
            For iLayerSettings = 0 To LayerInfoList.Count - 1
                If LayerInfoList(iLayerSettings).showCrossLine Then
                    anyCrossLine = True
                    Exit For
                End If
            Next
            If anyCrossLine And Me.UIndex <> -1 And Me.VIndex <> -1 Then
                HasSomethingToDraw = True
            Else
                HasSomethingToDraw = False
            End If
        End Function
        'The Index of the FEA_Result Cell Data
        Public Property UIndex() As Integer
            Get
                Return varU
            End Get
            Set(ByVal Value As Integer)
                varU = Value
            End Set
        End Property

        Public Property VIndex() As Integer
            Get
                Return varV
            End Get
            Set(ByVal Value As Integer)
                varV = Value
            End Set
        End Property
        'The Index of the related Angle
        Public Property AngleIndex() As Integer
            Get
                Return varAngle
            End Get
            Set(ByVal Value As Integer)
                varAngle = Value
            End Set
        End Property

        Public Property CrossName() As String
            Get
                Return theCrossName
            End Get
            Set(ByVal Value As String)
                theCrossName = Value
            End Set
        End Property

        Public Property LineLenFactor() As Single
            Get
                Return lenFactor
            End Get
            Set(ByVal Value As Single)
                lenFactor = Value
            End Set
        End Property

        Public Property ShowAsAverage() As Boolean
            Get
                Return blnAverage
            End Get
            Set(ByVal Value As Boolean)
                blnAverage = Value
            End Set
        End Property
        Public Property Intervals() As Integer
            Get
                Return theIntervals
            End Get
            Set(ByVal Value As Integer)
                theIntervals = Value
            End Set
        End Property

        ''' <summary>
        ''' Shared so a CROSS and its two line templates can be reset without an instance. The
        ''' compression template takes the stroke stored under RED_Key and the extension template
        ''' the one under BLUE_Key; a template passed as Nothing is left alone. cross is ByRef so
        ''' the cleared flag reaches the caller's structure.
        ''' </summary>
        Public Shared Sub SetDefaults(ByVal viewTemplate As SYMENIA.View.LanroRenTemplate, ByRef cross As LayerSettingStructures.CROSS, ByRef compressionLineTemplate As SYMENIA.View.LineViewTemplate, ByRef extensionLineTemplate As SYMENIA.View.LineViewTemplate)
            'Default cross settings
            cross.showCrossLine = False

            'Default line settings
            With viewTemplate.AllLineViewTemplates
                If compressionLineTemplate IsNot Nothing Then compressionLineTemplate.LineStroke = .ItemByKey(SYMENIA.View.TemplateBase.RED_Key).LineStroke
                If extensionLineTemplate IsNot Nothing Then extensionLineTemplate.LineStroke = .ItemByKey(SYMENIA.View.TemplateBase.BLUE_Key).LineStroke
            End With
        End Sub
        ''' <summary>
        ''' Copying is delegated to Miscelllaneous.CloneObject, and the result is cast back to this
        ''' class before being returned as Object.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CType(Miscelllaneous.CloneObject(Me), LayerCrossSettings)
        End Function
    End Class
    ''' <summary>
    ''' Computes how far each region is pushed away from the model center for an exploded view, per
    ''' state and per axis.
    ''' </summary>
    <Serializable()> _
    Public Class LayerExplosionSettings
        Implements System.ICloneable
        Private blnShowExposions As Boolean = False
        Private sngPercent As Single = 10.0!
        ''' <summary>
        ''' Three values, one per axis, filled by Initialize.
        ''' </summary>
        Private modelCenter() As Single = New Single(2) {}
        ''' <summary>
        ''' Indexed (state, region, axis); sized by Initialize and read by CalculateDistance.
        ''' </summary>
        Private regionBoxCenters(,,) As Single

        <XmlIgnore()> _
        Public explosionDis(,,) As Single

        ''' <summary>
        ''' Upper bounds, not counts: each holds a count minus one, matching the ReDim bounds. They
        ''' are not serialized, so they read 0 after deserialization until Initialize or
        ''' CalculateDistance runs.
        ''' </summary>
        <XmlIgnore()> _
        Public totalStates As Integer
        <XmlIgnore()> _
        Public totalLayers As Integer


        ''' <summary>
        ''' problemMinMax is read as three pairs, indices 0-1, 2-3 and 4-5, one per axis. ReDim
        ''' drops earlier centers and offsets, so explosionDis is all zeros until CalculateDistance
        ''' runs.
        ''' </summary>
        Public Sub Initialize(ByVal totalNumberOfRegions As Integer, ByVal feaStates As SYMENIA.SYMENIAEntities.EntityCollection, ByVal problemMinMax() As Double)
            totalStates = feaStates.Count - 1
            totalLayers = totalNumberOfRegions - 1


            ReDim explosionDis(totalStates, totalLayers, 2)
            ReDim regionBoxCenters(totalStates, totalLayers, 2)

            Try
                ' The Min bound equals totalStates, since both come from feaStates.Count - 1. Each
                ' state is cast to AcuMeshFEAState, and a failed cast lands in the Catch below.
                For iState As Integer = 0 To System.Math.Min(totalStates, feaStates.Count - 1)
                    ' Zone indices go straight into the region axis, so a zone index beyond
                    ' totalLayers ends the loops through the Catch. Zones that are Nothing keep a
                    ' zero center.
                    For iZoneMesh As Integer = 0 To CType(feaStates(iState), SYMENIA.SYMENIAEntities.AcuMeshFEAState).Collection.Count - 1
                        If CType(feaStates(iState), SYMENIA.SYMENIAEntities.AcuMeshFEAState).Collection(iZoneMesh) IsNot Nothing Then
                            For iDimension As Integer = 0 To 2
                                ' Each axis center is the midpoint of the zone's maximum and
                                ' minimum, e.g. minimum 2 and maximum 6 give 4.
                                regionBoxCenters(iState, iZoneMesh, iDimension) = CSng(CType(CType(feaStates(iState), SYMENIA.SYMENIAEntities.AcuMeshFEAState).Collection(iZoneMesh), SYMENIA.SYMENIAEntities.ZoneNode).Zone.VariableMaximums(iDimension) + CType(CType(feaStates(iState), SYMENIA.SYMENIAEntities.AcuMeshFEAState).Collection(iZoneMesh), SYMENIA.SYMENIAEntities.ZoneNode).Zone.VariableMinimums(iDimension)) / 2.0!
                            Next
                        End If
                    Next
                Next
            Catch ex As Exception
                ' A failure is shown to the user and swallowed, leaving the remaining centers at
                ' zero, and the model center below is still computed.
                Windows.Forms.MessageBox.Show(ex.ToString)
            End Try

            ' Midpoint of each pair, e.g. 0 and 10 give 5.
            modelCenter(0) = CSng(problemMinMax(0) + problemMinMax(1)) / 2.0!
            modelCenter(1) = CSng(problemMinMax(2) + problemMinMax(3)) / 2.0!
            modelCenter(2) = CSng(problemMinMax(4) + problemMinMax(5)) / 2.0!

        End Sub
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CType(Miscelllaneous.CloneObject(Me), LayerExplosionSettings)
        End Function
        ''' <summary>
        ''' Reads regionBoxCenters without resizing it, so Initialize must already have sized it for
        ''' at least these counts. ReDim clears every earlier offset first.
        ''' </summary>
        Public Sub CalculateDistance(ByVal totalNumberOfStates As Integer, ByVal totalNumberOfRegions As Integer)
            totalStates = totalNumberOfStates - 1
            totalLayers = totalNumberOfRegions - 1
            ReDim explosionDis(totalStates, totalLayers, 2)
            For iState As Integer = 0 To totalStates
                For iLayer As Integer = 0 To totalLayers
                    Dim distance As Double = Math.Sqrt((regionBoxCenters(iState, iLayer, 0) - modelCenter(0)) * (regionBoxCenters(iState, iLayer, 0) - modelCenter(0)) + _
                                                        (regionBoxCenters(iState, iLayer, 1) - modelCenter(1)) * (regionBoxCenters(iState, iLayer, 1) - modelCenter(1)) + _
                                                        (regionBoxCenters(iState, iLayer, 2) - modelCenter(2)) * ((regionBoxCenters(iState, iLayer, 2) - modelCenter(2))))
                    ' The percentage scales the center-to-center distance, e.g. a distance of 20
                    ' at the default 10 percent becomes 2.
                    distance = distance * sngPercent / 100
                    ' Each axis gets the full scaled distance, signed only by the direction of the
                    ' offset. A zero offset leaves that axis unmoved, so (3, 4, 0) gives (0.5, 0.5,
                    ' 0).
                    If regionBoxCenters(iState, iLayer, 0) - modelCenter(0) > 0 Then
                        explosionDis(iState, iLayer, 0) = CSng(distance)
                    ElseIf regionBoxCenters(iState, iLayer, 0) - modelCenter(0) < 0 Then
                        explosionDis(iState, iLayer, 0) = -CSng(distance)
                    End If
                    If regionBoxCenters(iState, iLayer, 1) - modelCenter(1) > 0 Then
                        explosionDis(iState, iLayer, 1) = CSng(distance)
                    ElseIf regionBoxCenters(iState, iLayer, 1) - modelCenter(1) < 0 Then
                        explosionDis(iState, iLayer, 1) = -CSng(distance)
                    End If
                    If regionBoxCenters(iState, iLayer, 2) - modelCenter(2) > 0 Then
                        explosionDis(iState, iLayer, 2) = CSng(distance)
                    ElseIf regionBoxCenters(iState, iLayer, 2) - modelCenter(2) < 0 Then
                        explosionDis(iState, iLayer, 2) = -CSng(distance)
                    End If
                Next
            Next
        End Sub
        ''' <summary>
        ''' Kept out of the XML; the same array travels through XMLExplosionDistance.
        ''' </summary>
        <XmlIgnore()> _
        Public ReadOnly Property ExplosionDistance() As Single(,,)
            Get
                Return explosionDis
            End Get
        End Property
        Public Property ShowExpolsions() As Boolean
            Get
                Return blnShowExposions
            End Get
            Set(ByVal Value As Boolean)
                blnShowExposions = Value
            End Set
        End Property
        ''' <summary>
        ''' Only read when CalculateDistance runs, so a new value changes the offsets only after
        ''' that method is called again.
        ''' </summary>
        Public Property ExplosionPercentage() As Single
            Get
                Return sngPercent
            End Get
            Set(ByVal Value As Single)
                sngPercent = Value
            End Set
        End Property


        ''' <summary>
        ''' Stores the 3D offsets as one string through the Conversion helpers; the setter replaces
        ''' the whole array with the parsed one.
        ''' </summary>
        <XmlElement("Explos_Dist_List")> _
        Public Property XMLExplosionDistance() As String
            Get
                Return SVCommon.Utilities.Conversion.Array3DToString(CType(explosionDis, Single(,,)), -1)
            End Get
            Set(ByVal Value As String)
                explosionDis = CType((SVCommon.Utilities.Conversion.StringToArray3D_Single(Value)), Single(,,))
            End Set
        End Property


        ''' <summary>
        ''' Persists the centers the same way, so CalculateDistance can run after deserialization
        ''' without calling Initialize again.
        ''' </summary>
        <XmlElement("Bound_Centers_List")> _
        Public Property XMLregionBoxCenters() As String
            Get
                Return SVCommon.Utilities.Conversion.Array3DToString(CType(regionBoxCenters, Single(,,)), -1)
            End Get
            Set(ByVal Value As String)
                regionBoxCenters = CType((SVCommon.Utilities.Conversion.StringToArray3D_Single(Value)), Single(,,))
            End Set
        End Property


        ''' <summary>
        ''' Returns and accepts the array itself, so changes made through it affect modelCenter
        ''' directly.
        ''' </summary>
        <XmlArray("ModelCenter_List")> _
        <XmlArrayItem("Model_Center")> _
        Public Property XMLModelCenter() As Single()
            Get
                Return modelCenter
            End Get
            Set(ByVal Value As Single())
                modelCenter = Value
            End Set
        End Property
    End Class

End Namespace
