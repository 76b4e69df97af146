' Keeps the per-region node display settings of a layer and a label limit and skip count, along
' with caches of rendered node-number label images and their origins that decide which labels are
' hidden. The caches are Shared, so every instance and every clone reads and writes the same
' lists. A caller is expected to clear the caches, add one entry per label, and then call
' DeleteOverLapOfNodeLabels, which sets each label's overlapped flag from its screen position, the
' highlight labels and a count cap. Initialize, HasSomethingToDraw and Clone work only on the
' per-region list and the two scalar fields.
Imports System.Drawing
Imports SYMENIA.SYMENIAArtWork

Namespace SVSBEMesh
    ''' <summary>
    ''' Node Layer Settings
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class LayerNodeSettings
        Implements ICloneable
        Public Const MaximumLabels As Integer = 2000

        ''' <summary>
        ''' Player data by viewtemplate setting.  
        ''' This data is needed to write projects.
        ''' </summary>
        ''' <remarks></remarks>
        <System.Xml.Serialization.XmlArray("Node_Layer_Setting_List"), System.Xml.Serialization.XmlArrayItem("Node_Layer")>
        Public LayerInfoList As New List(Of LayerSettingStructures.NODE)
        ''' <summary>
        ''' _labelLimit starts at MaximumLabels and with _skipCount sets the cap in
        ''' DeleteOverLapOfNodeLabels: at most LabelLimit * (SkipCount + 1) in-view labels are
        ''' processed, so 2000 with SkipCount 0 and 6000 with SkipCount 2.
        ''' </summary>
        Private _labelLimit As Integer = MaximumLabels
        Private _skipCount As Integer = 0

#Region "Label Image Cache"
        ' Data
        Private Shared _labelOverlapped As List(Of Boolean) = New List(Of Boolean)
        ''' <summary>
        ''' Parallel lists: the same index in each list describes one label, so they must grow and
        ''' shrink together, as AddToImageCache and ClearImageCache do. _labelOverlapped starts
        ''' False for a new label and is set by DeleteOverLapOfNodeLabels.
        ''' </summary>
        Private Shared _labelRegion As List(Of Integer) = New List(Of Integer)
        Private Shared _labelOriginX As List(Of Single) = New List(Of Single)
        Private Shared _labelOriginY As List(Of Single) = New List(Of Single)
        Private Shared _labelOriginZ As List(Of Single) = New List(Of Single)
        Private Shared _labelImage As List(Of SYMENIA.SYMENIAArtWork.CADTextImage) = New List(Of CADTextImage)
#End Region

#Region "Highlight Image Cache"
        ' Data
        Private Shared _highlightLabelRegion As List(Of Integer) = New List(Of Integer)
        ''' <summary>
        ''' The highlight cache has no overlapped flag: highlight labels are never hidden here, and
        ''' they only serve to hide ordinary labels that run into them.
        ''' </summary>
        Private Shared _highlightLabelOriginX As List(Of Single) = New List(Of Single)
        Private Shared _highlightLabelOriginY As List(Of Single) = New List(Of Single)
        Private Shared _highlightLabelOriginZ As List(Of Single) = New List(Of Single)
        Private Shared _highlightLabelImage As List(Of SYMENIA.SYMENIAArtWork.CADTextImage) = New List(Of CADTextImage)
#End Region

        ''' <summary>
        ''' Rebuilds the list only when its length differs from the region count, so existing
        ''' per-region choices survive a call with the same count; each new entry starts with nodes
        ''' and numbers hidden, black points of weight 2 and the node-number font keys.
        ''' </summary>
        Public Sub Initialize(totalNumberOfRegions As Integer)
            If totalNumberOfRegions <> LayerInfoList.Count Then
                LayerInfoList.Clear()
                For i = 0 To totalNumberOfRegions - 1
                    Dim node As LayerSettingStructures.NODE = Nothing
                    node.showNode = False
                    node.nodePointColor = Color.Black
                    node.nodePointWeight = 2
                    node.showNodeNumber = False
                    node.fontKey = TemplateKey.TextNodeNumber
                    node.fontHighlightKey = TemplateKey.TextHighlightNodeNumber
                    LayerInfoList.Add(node)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only showNode counts, so a region that shows node numbers alone does not make this
        ''' return True; an empty list yields False.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean
            Dim result As Boolean = False
            For iLayer = 0 To LayerInfoList.Count - 1
                Dim Layer As LayerSettingStructures.NODE = LayerInfoList(iLayer)
                If Layer.showNode Then
                    result = True
                    Exit For
                End If
            Next
            Return result
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim l As New LayerNodeSettings()
            l.MemberCopy(Me)
            Return l
        End Function

        ''' <summary>
        ''' Copies the per-region entries into a new list field by field, plus the label limit and
        ''' skip count. The Shared image caches are not copied, since the clone already sees the
        ''' same lists as the source. A source with no list leaves this one as Nothing.
        ''' </summary>
        Private Sub MemberCopy(obj As Object)
            Dim source As LayerNodeSettings = CType(obj, LayerNodeSettings)

            LayerInfoList = Nothing
            If source.LayerInfoList IsNot Nothing Then
                LayerInfoList = New List(Of LayerSettingStructures.NODE)
                For Each node In source.LayerInfoList
                    Dim newnode As LayerSettingStructures.NODE = Nothing
                    newnode.showNode = node.showNode
                    newnode.showNodeNumber = node.showNodeNumber
                    newnode.nodePointColor = node.nodePointColor
                    newnode.nodePointWeight = node.nodePointWeight
                    newnode.fontKey = node.fontKey
                    newnode.fontHighlightKey = node.fontHighlightKey
                    LayerInfoList.Add(newnode)
                Next
            End If
            _labelLimit = source._labelLimit
            _skipCount = source._skipCount
        End Sub

        ' Properties
        Public Property LabelLimit() As Integer
            Get
                Return _labelLimit
            End Get
            Set(value As Integer)
                _labelLimit = value
            End Set
        End Property

        Public Property SkipCount() As Integer
            Get
                Return _skipCount
            End Get
            Set(value As Integer)
                _skipCount = value
            End Set
        End Property

        ''' <summary>
        ''' Empties all six label lists together, keeping them the same length.
        ''' </summary>
        Public Sub ClearImageCache()
            ' Clear out the label images
            _labelOverlapped.Clear()
            _labelRegion.Clear()
            _labelOriginX.Clear()
            _labelOriginY.Clear()
            _labelOriginZ.Clear()
            _labelImage.Clear()
        End Sub

        Public Sub AddToImageCache(regionID As Integer, originX As Single, originY As Single, theImage As SYMENIA.SYMENIAArtWork.CADTextImage)
            ' 2-D overload: stores NaN as the Z origin, which DeleteOverLapOfNodeLabels reads as a
            ' label in a 2-D view.
            AddToImageCache(regionID, originX, originY, Single.NaN, theImage)
        End Sub

        ''' <summary>
        ''' Appends one label to every list at the same index and marks it not overlapped.
        ''' </summary>
        Public Sub AddToImageCache(regionID As Integer, originX As Single, originY As Single, originZ As Single, theImage As SYMENIA.SYMENIAArtWork.CADTextImage)
            ' add new
            _labelOverlapped.Add(False)
            _labelRegion.Add(regionID)
            _labelOriginX.Add(originX)
            _labelOriginY.Add(originY)
            _labelOriginZ.Add(originZ)
            _labelImage.Add(theImage)
        End Sub

        Public Sub ClearHighlightImageCache()
            ' Clear out the label images
            _highlightLabelRegion.Clear()
            _highlightLabelOriginX.Clear()
            _highlightLabelOriginY.Clear()
            _highlightLabelOriginZ.Clear()
            _highlightLabelImage.Clear()
        End Sub

        Public Sub AddToHighlightImageCache(regionID As Integer, originX As Single, originY As Single, theImage As SYMENIA.SYMENIAArtWork.CADTextImage)
            AddToHighlightImageCache(regionID, originX, originY, Single.NaN, theImage)
        End Sub

        Public Sub AddToHighlightImageCache(regionID As Integer, originX As Single, originY As Single, originZ As Single, theImage As SYMENIA.SYMENIAArtWork.CADTextImage)
            ' add new
            _highlightLabelRegion.Add(regionID)
            _highlightLabelOriginX.Add(originX)
            _highlightLabelOriginY.Add(originY)
            _highlightLabelOriginZ.Add(originZ)
            _highlightLabelImage.Add(theImage)
        End Sub

        ''' <summary>
        ''' Marks labels to hide in a 2-D view, visiting them in cache order. A label is hidden when
        ''' its origin falls outside the Width by Height screen, when a highlight label covers one
        ''' of its corners, or when another kept label has a corner inside its box. Labels the outer
        ''' loop reaches after the cap is used up are not visited, so they stay unflagged unless an
        ''' earlier label's pass flagged them.
        ''' </summary>
        Public Sub DeleteOverLapOfNodeLabels(ViewRight As Single, ViewLeft As Single, ViewTop As Single, ViewBottom As Single, HorizontalScale As Single, VerticalScale As Single, Width As Integer, Height As Integer)
            Dim labelCount As Integer = 0
            ' Flags from the previous call are cleared first, so each call decides again from the
            ' current view.
            For il = 0 To _labelOverlapped.Count - 1
                ' Sure it overlaps, we'll reset it to try again
                _labelOverlapped(il) = False
            Next
            ' Any label with a real Z origin means a 3-D view; the method then returns with every
            ' flag cleared, so no label is hidden by this pass.
            For il = 0 To _labelOriginZ.Count - 1
                If Not Single.IsNaN(_labelOriginZ(il)) Then
                    Exit Sub ' 3-D View
                End If
            Next
            For il = 0 To _labelOriginX.Count - 1
                ' Skips labels already hidden by an earlier label's pass. labelCount grows only
                ' for labels found in view, so labels off screen do not use up the cap.
                If Not _labelOverlapped(il) AndAlso labelCount < (_labelLimit * (_skipCount + 1)) Then
                    ' Index 0 of the returned position is compared with Width and index 1 with
                    ' Height; the edges are inclusive, so an origin sitting exactly on x = Width
                    ' still counts as in view.
                    Dim ScreenPosition As Int32() =
                        SYMENIAUtilities.Geometry.GetMouseScreenCoord(_labelOriginX(il),
                                                                  _labelOriginY(il),
                                                                  ViewRight,
                                                                  ViewLeft,
                                                                  ViewTop,
                                                                  ViewBottom,
                                                                  HorizontalScale,
                                                                  VerticalScale,
                                                                  Width,
                                                                  Height)
                    ' OK, first we see if this label origin is in the view
                    If ScreenPosition(0) < 0 OrElse ScreenPosition(0) > Width OrElse ScreenPosition(1) < 0 OrElse ScreenPosition(1) > Height Then

                        ' not in view
                        _labelOverlapped(il) = True
                    Else
                        ' In the view.  First compare each label with the others           
                        ' Check all the other parameters
                        Dim width1 As Integer = _labelImage(il).ImageWidth
                        ' Each box starts at its screen position and spans the image width in x
                        ' and the image height in y. A label is hidden when any of its four
                        ' corners lies in a highlight box, edges included. Example: label at (100,
                        ' 50) sized 40 by 12 and highlight at (90, 45) sized 20 by 10: the
                        ' top-left corner passes since 90 <= 100 <= 110 and 45 <= 50 <= 55, so the
                        ' label is flagged. A highlight lying wholly inside the label without
                        ' covering one of its corners does not count.
                        Dim height1 As Integer = _labelImage(il).ImageHeight

                        ' Now compare each label with the highlight labels, if any
                        ' In this case, we see all highlight labels, so we dont need to check _labelOverlaps
                        For il2 = 0 To _highlightLabelOriginX.Count - 1
                            ' First convert the origin to view position
                            Dim ScreenPosition2 As Int32() =
                                SYMENIAUtilities.Geometry.GetMouseScreenCoord(_highlightLabelOriginX(il2),
                                                                          _highlightLabelOriginY(il2),
                                                                          ViewRight,
                                                                          ViewLeft,
                                                                          ViewTop,
                                                                          ViewBottom,
                                                                          HorizontalScale,
                                                                          VerticalScale,
                                                                          Width,
                                                                          Height)
                            ' Check all the other parameters
                            Dim width2 As Integer = _highlightLabelImage(il2).ImageWidth
                            Dim height2 As Integer = _highlightLabelImage(il2).ImageHeight
                            ' Check to see if left top corner of il is in il2
                            If (ScreenPosition2(0) <= ScreenPosition(0) And ScreenPosition2(0) + width2 >= ScreenPosition(0)) AndAlso
                                (ScreenPosition2(1) + height2 >= ScreenPosition(1) And ScreenPosition2(1) <= ScreenPosition(1)) Then _labelOverlapped(il) = True
                            ' Check to see if right top corner of il is in il2
                            If (ScreenPosition2(0) <= ScreenPosition(0) + width1 And ScreenPosition2(0) + width2 >= ScreenPosition(0) + width1) AndAlso
                                (ScreenPosition2(1) + height2 >= ScreenPosition(1) And ScreenPosition2(1) <= ScreenPosition(1)) Then _labelOverlapped(il) = True
                            ' Check to see if left bottom corner of il is in il2
                            If (ScreenPosition2(0) <= ScreenPosition(0) And ScreenPosition2(0) + width2 >= ScreenPosition(0)) AndAlso
                                (ScreenPosition2(1) + height2 >= ScreenPosition(1) + height1 And ScreenPosition2(1) <= ScreenPosition(1) + height1) Then _labelOverlapped(il) = True
                            ' Check to see if right bottom corner of il is in il2
                            If (ScreenPosition2(0) <= ScreenPosition(0) + width1 And ScreenPosition2(0) + width2 >= ScreenPosition(0) + width1) AndAlso
                                (ScreenPosition2(1) + height2 >= ScreenPosition(1) + height1 And ScreenPosition2(1) <= ScreenPosition(1) + height1) Then _labelOverlapped(il) = True
                        Next

                        ' Unless a highlight label has hidden it, label il is kept, and other labels
                        ' it covers are hidden, including ones at lower indexes. A label out of view
                        ' is hidden here even if it lies past the cap.
                        For il2 = 0 To _labelOriginX.Count - 1
                            ' Labels already flagged are skipped, so a hidden label cannot hide
                            ' others; when il itself was flagged by a highlight, this pass only
                            ' flags other labels that are out of view.
                            If (il <> il2) AndAlso Not _labelOverlapped(il2) Then
                                Dim ScreenPosition2 As Int32() =
                                    SYMENIAUtilities.Geometry.GetMouseScreenCoord(_labelOriginX(il2),
                                                                              _labelOriginY(il2),
                                                                              ViewRight,
                                                                              ViewLeft,
                                                                              ViewTop,
                                                                              ViewBottom,
                                                                              HorizontalScale,
                                                                              VerticalScale,
                                                                              Width,
                                                                              Height)
                                ' OK, first we see if this label origin is in the view
                                If ScreenPosition2(0) < 0 OrElse ScreenPosition2(0) > Width OrElse ScreenPosition2(1) < 0 OrElse ScreenPosition2(1) > Height Then
                                    ' not in view
                                    _labelOverlapped(il2) = True
                                ElseIf Not _labelOverlapped(il) Then
                                    ' In the view.  First compare each label with the others           
                                    ' Check all the other parameters
                                    Dim width2 As Integer = _labelImage(il2).ImageWidth
                                    ' The same corner test as above with the flag on the other
                                    ' side: a corner of the kept label il inside il2's box hides
                                    ' il2. Because only il's corners are tested, a smaller il2
                                    ' sitting wholly inside il is left visible.
                                    Dim height2 As Integer = _labelImage(il2).ImageHeight

                                    ' Check to see if left top corner of il is in il2
                                    If (ScreenPosition2(0) <= ScreenPosition(0) And ScreenPosition2(0) + width2 >= ScreenPosition(0)) AndAlso
                                        (ScreenPosition2(1) + height2 >= ScreenPosition(1) And ScreenPosition2(1) <= ScreenPosition(1)) Then _labelOverlapped(il2) = True
                                    ' Check to see if right top corner of il is in il2
                                    If (ScreenPosition2(0) <= ScreenPosition(0) + width1 And ScreenPosition2(0) + width2 >= ScreenPosition(0) + width1) AndAlso
                                        (ScreenPosition2(1) + height2 >= ScreenPosition(1) And ScreenPosition2(1) <= ScreenPosition(1)) Then _labelOverlapped(il2) = True
                                    ' Check to see if left bottom corner of il is in il2
                                    If (ScreenPosition2(0) <= ScreenPosition(0) And ScreenPosition2(0) + width2 >= ScreenPosition(0)) AndAlso
                                        (ScreenPosition2(1) + height2 >= ScreenPosition(1) + height1 And ScreenPosition2(1) <= ScreenPosition(1) + height1) Then _labelOverlapped(il2) = True
                                    ' Check to see if right bottom corner of il is in il2
                                    If (ScreenPosition2(0) <= ScreenPosition(0) + width1 And ScreenPosition2(0) + width2 >= ScreenPosition(0) + width1) AndAlso
                                        (ScreenPosition2(1) + height2 >= ScreenPosition(1) + height1 And ScreenPosition2(1) <= ScreenPosition(1) + height1) Then _labelOverlapped(il2) = True
                                End If
                            End If
                        Next
                        ' Counted after all checks, including for a label that a highlight just
                        ' hid, so such a label still takes one place in the cap.
                        labelCount += 1

                    End If
                End If
            Next
        End Sub

    End Class
End Namespace
