' Defines an abstract base for entities that enclose an area. It holds their fill, line, texture,
' colour and contour display settings and answers picking queries against four spatial trees.
' Setters of persisted settings call MarkAsNeedingSaving, and the colours reach XML only through
' string proxy properties. Derived entities fill pointsTree and meshTree through the protected
' AddPointsToRTC and AddSegmentsToRTC helpers after ResetRtcData has handed the trees to the
' reallocation helpers. TraceRay picks the nearest hit according to the selection mode and the
' visibility flags. The public QueryRayTraceCache overloads and QueryOcclusion build on TraceRay
' or query the trees directly, and Dispose releases the trees.
Imports CytaDex
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.SVSCAD.Entities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIALogging
Imports SYMENIA.SVSCAD.Graphics.FillColorProvider

Namespace SYMENIAEntities
    ''' <summary>
    ''' Class contains information about objects with enclosed areas.
    ''' </summary>
    <Serializable> Public MustInherit Class FilledEntity : Inherits EntityBase
        Implements IDisposable

#Region "Constructor"

        ''' <summary>
        ''' Create an empty area object.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Standard constructor for the object.
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="name"></param>
        Public Sub New(key As Integer, name As String)
            MyBase.New(key, name)
        End Sub

#End Region

#Region "Members"

        ''' <summary>
        ''' These shared defaults are read by the field initializers below when an instance is
        ''' constructed. Color is a structure, so changing a default later affects only entities
        ''' created afterwards.
        ''' </summary>
        Public Shared DEFAULT_FILL_COLOR As Color = Color.LightBlue
        Public Shared DEFAULT_ALTERNATE_COLOR As Color = Color.DarkGray

        ''' <summary>
        ''' The value -1 marks an unset key or palette id. UpdateReferencingMap relies on this for
        ''' _sitePhotoKey and skips the entry while it is -1.
        ''' </summary>
        Private _pointKey As Integer = -1
        Private _lineKey As Integer = -1
        Private _fillPaletteColorId As Integer = -1
        Private _lineAndPointPaletteColorId As Integer = -1
        Private _sitePhotoKey As Integer = -1

        Private _showFill As Boolean = True
        Private _showLines As Boolean = True
        Private _usePaletteColor As Boolean = True
        Private _useAlternateColor As Boolean = False

        ''' <summary>
        ''' The initial fill and alternate colours come from the shared defaults above.
        ''' </summary>
        Private _fillColor As Color = DEFAULT_FILL_COLOR
        Private _alternateColor As Color = DEFAULT_ALTERNATE_COLOR
        Private _fillTexture As TEXTURE = TEXTURE.NONE
        Private _textureRotation As Double = 0
        Private _textureModulation As Color = Color.White
        Private _elevationTexture As ElevationTextureData = Nothing
        Private _contourSettings As GeometryNodeContourSettings = Nothing

        ' _calculatedContourLines is thread-safe as it is only set once for a given configuration of the
        ' contours as it is defined by the ContourSetting's _bandAreas. _contourSettings.ContourSettings can
        ' be modified by the main thread but that is not what is used by the Calculator to find the
        ' contour lines.

        Private _calculatedContourLines As ContourLinesd = Nothing

        ' Note that a new _calculatedContourFill is assigned at the start of each frame's calculations, so
        ' this object should be treated as thread-unsafe and should not be relied on by the Renderer.

        Private _calculatedContourFill As ContourFilld = Nothing

        ''' <summary>
        ''' TEXTURE_STYLE is declared with DrapedSitePhoto first, so its zero value is
        ''' DrapedSitePhoto. This field therefore starts explicitly at None.
        ''' </summary>
        Private _textureStyle As TEXTURE_STYLE = TEXTURE_STYLE.None

        ' RayHit / RayTraceCache related fields.
        Public EnableRtc As Boolean = True
        ''' <summary>
        ''' The spatial trees and the mesh query are excluded from both binary and XML
        ''' serialization, so they are not persisted with the entity.
        ''' </summary>
        <NonSerialized, Xml.Serialization.XmlIgnore> Public pointsTree As PointTree = Nothing
        <NonSerialized, Xml.Serialization.XmlIgnore> Public meshTree As GeometryTree = Nothing
        <NonSerialized, Xml.Serialization.XmlIgnore> Public cellTree As GeometryTree = Nothing
        <NonSerialized, Xml.Serialization.XmlIgnore> Public objectTree As GeometryTree = Nothing

        <NonSerialized, Xml.Serialization.XmlIgnore> Public MeshQuery As MeshSpatialQuery = Nothing

        ''' <summary>
        ''' In EntireObject mode, points are only tested while this is True, whether or not
        ''' pickOnlyVisible is set. In Points mode it is one of three flags, any of which keeps
        ''' points pickable.
        ''' </summary>
        <NonSerialized, Xml.Serialization.XmlIgnore> Public pointsCurrentlyVisible As Boolean = True

#End Region

        ''' <summary>
        ''' This setter and the key, flag and style setters that follow call MarkAsNeedingSaving
        ''' only when the value actually changes, so assigning the same value leaves the entity
        ''' clean.
        ''' </summary>
        <Xml.Serialization.XmlAttribute> Public Property LineKey As Integer
            Get
                Return _lineKey
            End Get
            Set(value As Integer)
                If _lineKey <> value Then
                    _lineKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property PointKey As Integer
            Get
                Return _pointKey
            End Get
            Set(value As Integer)
                If _pointKey <> value Then
                    _pointKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property FillPaletteColorId As Integer
            Get
                Return _fillPaletteColorId
            End Get
            Set(value As Integer)
                If _fillPaletteColorId <> value Then
                    _fillPaletteColorId = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property LineAndPointPaletteColorId As Integer
            Get
                Return _lineAndPointPaletteColorId
            End Get
            Set(value As Integer)
                If _lineAndPointPaletteColorId <> value Then
                    _lineAndPointPaletteColorId = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property ShowFill As Boolean
            Get
                Return _showFill
            End Get
            Set(value As Boolean)
                If _showFill <> value Then
                    _showFill = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property ShowLines As Boolean
            Get
                Return _showLines
            End Get
            Set(value As Boolean)
                If _showLines <> value Then
                    _showLines = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property UsePaletteColor As Boolean
            Get
                Return _usePaletteColor
            End Get
            Set(value As Boolean)
                If _usePaletteColor <> value Then
                    _usePaletteColor = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        <Xml.Serialization.XmlAttribute> Public Property UseAlternateColor As Boolean
            Get
                Return _useAlternateColor
            End Get
            Set(value As Boolean)
                If _useAlternateColor <> value Then
                    _useAlternateColor = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Public Property SitePhotoKey As Integer
            Get
                Return _sitePhotoKey
            End Get
            Set(value As Integer)
                If _sitePhotoKey <> value Then
                    _sitePhotoKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Default color of the object fill.
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlIgnore> Public Property FillColor As Color
            Get
                Return _fillColor
            End Get
            Set(value As Color)
                ' Unlike the guarded setters, this one marks the entity as needing saving on every
                ' assignment, even when the colour is unchanged.
                _fillColor = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' FillColor is XmlIgnore, so the colour reaches XML only through this string form produced
        ''' by Utilities.Conversion.
        ''' </summary>
        <Xml.Serialization.XmlElement("FillColor")> Public Property XmlFillColor As String
            Get
                Return Utilities.Conversion.ColorToString(_fillColor)
            End Get
            Set(value As String)
                ' Deserializing from XML writes the field directly without MarkAsNeedingSaving, so
                ' loading does not flag the entity as changed.
                _fillColor = Utilities.Conversion.StringToColor(value)
            End Set
        End Property

        <Xml.Serialization.XmlIgnore> Public Property AlternateFillColor As Color
            Get
                Return _alternateColor
            End Get
            Set(value As Color)
                _alternateColor = value
                MarkAsNeedingSaving()
            End Set
        End Property

        <Xml.Serialization.XmlElement("AlternateFillColor")> Public Property XmlAlternateFillColor As String
            Get
                Return Utilities.Conversion.ColorToString(_alternateColor)
            End Get
            Set(value As String)
                ' As with XmlFillColor, loading the alternate colour from XML does not mark the
                ' entity as needing saving.
                _alternateColor = Utilities.Conversion.StringToColor(value)
            End Set
        End Property

        Public Property FillTextureStyle As TEXTURE_STYLE
            Get
                Return _textureStyle
            End Get
            Set(value As TEXTURE_STYLE)
                If _textureStyle <> value Then
                    _textureStyle = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Current fill texture being used. Actual texture will be activated only if the fill style is set
        ''' to allow fill textures.
        ''' </summary>
        ''' <returns></returns>
        Public Property FillTexture As TEXTURE
            Get
                Return _fillTexture
            End Get
            Set(value As TEXTURE)
                If _fillTexture <> value Then
                    _fillTexture = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Normal rotated vector of the fill texture, in degrees.
        ''' </summary>
        ''' <returns></returns>
        Public Property TextureRotation As Double
            Get
                Return _textureRotation
            End Get
            Set(value As Double)
                If _textureRotation <> value Then
                    _textureRotation = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        ''' <summary>
        ''' Texture modulation sets the gain on the color of the texture. For example, a color of
        ''' gray will make a gray version of the texture, which can be blended with transparencies.
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlIgnore> Public Property TextureModulation As Color
            Get
                Return _textureModulation
            End Get
            Set(value As Color)
                If _textureModulation <> value Then
                    _textureModulation = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Texture modulation sets the gain on the color of the texture. For example, a color of
        ''' gray will make a gray version of the texture, which can be blended with transparencies.
        ''' </summary>
        ''' <returns></returns>
        <Xml.Serialization.XmlElement("TextureModulation")> Public Property XmlTextureModulation As String
            Get
                Return Utilities.Conversion.ColorToString(_textureModulation)
            End Get
            Set(value As String)
                ' Loading the modulation colour from XML bypasses the change check and the save
                ' flag.
                _textureModulation = Utilities.Conversion.StringToColor(value)
            End Set
        End Property

        Public Property ElevationTexture As ElevationTextureData
            Get
                Return _elevationTexture
            End Get
            Set(value As ElevationTextureData)
                ' Any assignment marks the entity as needing saving, including assigning Nothing
                ' or the same instance.
                _elevationTexture = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ContourSettings As GeometryNodeContourSettings
            Get
                Return _contourSettings
            End Get
            Set(ByVal value As GeometryNodeContourSettings)
                ' TraceRay, QueryRayTraceCache and QueryOcclusion read ShowContours from this
                ' object with null propagation, so Nothing here counts as contours not shown.
                _contourSettings = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public ReadOnly Property ContourLegendName As String
            Get
                ' The name is built from the entity key, so Key 42 gives "ContourLegend42".
                Return "ContourLegend" & Key.ToString
            End Get
        End Property

        ''' <summary>
        ''' These calculated contour results are neither persisted nor counted as edits, so their
        ''' setters skip MarkAsNeedingSaving.
        ''' </summary>
        <Xml.Serialization.XmlIgnore> Public Property ContourLines As ContourLinesd
            Get
                Return _calculatedContourLines
            End Get
            Set(value As ContourLinesd)
                _calculatedContourLines = value
            End Set
        End Property

        <Xml.Serialization.XmlIgnore> Public Property ContourFill As ContourFilld
            Get
                Return _calculatedContourFill
            End Get
            Set(value As ContourFilld)
                _calculatedContourFill = value
            End Set
        End Property

#Region "Ray Trace Cache Helper Functions"
        ''' <summary>
        ''' Each vertex goes into pointsTree with its index as the id, so a hit id maps straight
        ''' back to poly(ix). pointsTree must already exist, since AddPoint is called on it without
        ''' a check.
        ''' </summary>
        Protected Sub AddPointsToRTC(poly As Polygon3d)
            If poly Is Nothing Then Return
            For ix = 0 To poly.Count - 1
                pointsTree.AddPoint(ix, poly(ix).ToVec3)
            Next
        End Sub
        ''' <summary>
        ''' This overload does the same as the Polygon3d version for a Points3 list, which already
        ''' supplies vectors, so no ToVec3 conversion is needed.
        ''' </summary>
        Protected Sub AddPointsToRTC(poly As Points3)
            If poly Is Nothing Then Return
            For ix = 0 To poly.Count - 1
                pointsTree.AddPoint(ix, poly(ix))
            Next
        End Sub
        ''' <summary>
        ''' The loop adds the segment from each vertex ix to ix+1 in meshTree, advancing by
        ''' stepSize. For 4 vertices with stepSize 1 that gives 0-1, 1-2 and 2-3 with ids 0, 1 and
        ''' 2. Closed adds 3-0 with id 3. With stepSize 2 only 0-1 and 2-3 are added. When singleId
        ''' is set, every segment gets id 0.
        ''' </summary>
        Protected Sub AddSegmentsToRTC(poly As Polygon3d, closed As Boolean, Optional singleId As Boolean = False, Optional stepSize As Integer = 1)
            If poly Is Nothing Then Return
            For ix = 0 To poly.Count - 2 Step stepSize
                Dim id As Integer = If(singleId, 0, ix)
                meshTree.AddSegment(id, poly(ix).ToVec3, poly(ix + 1).ToVec3)
            Next
            ' The closing segment from the last vertex back to the first needs at least two
            ' vertices. An empty or single-vertex polygon adds nothing at all, because the loop
            ' range 0 To Count-2 is then empty.
            If closed AndAlso poly.Count > 1 Then
                Dim id As Integer = If(singleId, 0, poly.Count - 1)
                meshTree.AddSegment(id, poly.Last.ToVec3, poly.First.ToVec3)
            End If
        End Sub
        ''' <summary>
        ''' All four trees are handed to the reallocation helpers together with internalBoundingBox,
        ''' so they are sized to the entity's current extents.
        ''' </summary>
        Protected Overridable Sub ResetRtcData()
            ReallocatePointsTree(pointsTree, Me.internalBoundingBox)
            ReallocateGeometryTree(meshTree, Me.internalBoundingBox)
            ReallocateGeometryTree(cellTree, Me.internalBoundingBox)
            ReallocateGeometryTree(objectTree, Me.internalBoundingBox)
        End Sub
        ''' <summary>
        ''' Compares the fill colour's alpha against the query threshold. With threshold 128, a fill
        ''' with alpha 100 fails, so under pickOnlyVisible the fill cannot be picked.
        ''' </summary>
        Protected Overridable Function TestFillAlphaThreshold(threshold As Integer) As Boolean
            Return FillColor.A >= threshold
        End Function
        ''' <summary>
        ''' Returns the nearest hit as (t, id), where t = -1 means nothing was hit. The handleResult
        ''' lambda keeps only non-negative t values smaller than the best so far. If objectTree
        ''' reports t = 5 and cellTree reports t = 3, the result is t = 3 with the cell's id.
        ''' </summary>
        Protected Function TraceRay(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Long)
            Dim closestT As Double = -1
            Dim closestId As Long = 0
            Dim handleResult = Sub(result As GeometryTree.ManagedResult)
                                   ' Extract result.
                                   If result.t >= 0 Then
                                       If closestT < 0 OrElse result.t < closestT Then
                                           closestT = result.t
                                           closestId = result.id
                                       End If
                                   End If
                               End Sub
            ' EntireObject merges hits from every tree and keeps the nearest one. ObjectCells uses
            ' only cellTree. LineSegments and Points return the single frustum result of their own
            ' tree directly.
            Select Case config.selectionMode
                Case SelectionMode.EntireObject
                    ' AndAlso binds tighter than OrElse, so fill and cell geometry count when the
                    ' fill is shown and opaque enough, when contours are shown, or when invisible
                    ' parts may be picked.
                    If Me.ShowFill AndAlso Me.TestFillAlphaThreshold(config.alphaThreshold) OrElse (If(Me.ContourSettings?.ShowContours, False)) OrElse Not config.pickOnlyVisible Then
                        If objectTree IsNot Nothing Then handleResult(objectTree.TraceRay(origin, direction))
                        If cellTree IsNot Nothing Then
                            handleResult(cellTree.TraceRay(origin, direction))
                            ' When checkFrustumInCells is set, cells are also tested against the
                            ' pick frustum in addition to the ray, and the nearer result wins.
                            If config.checkFrustumInCells Then handleResult(cellTree.TraceFrustumSingle(origin, frustum))
                        End If
                    End If
                    If Me.ShowLines OrElse Not config.pickOnlyVisible Then
                        ' Lines are tested with the frustum only, not with the ray.
                        If meshTree IsNot Nothing Then handleResult(meshTree.TraceFrustumSingle(origin, frustum))
                    End If

                    If pointsTree IsNot Nothing AndAlso pointsCurrentlyVisible Then
                        Dim pointResult = pointsTree.TraceFrustumSingle(origin, frustum)
                        If pointResult.t >= 0 Then
                            If closestT < 0 OrElse pointResult.t < closestT Then
                                closestT = pointResult.t
                                closestId = pointResult.id
                            End If
                        End If
                    End If
                Case SelectionMode.ObjectCells
                    ' The parsed condition is: cellTree Is Nothing OrElse ((no visible opaque
                    ' fill) AndAlso (no contours) AndAlso pickOnlyVisible). Cells are therefore
                    ' skipped only when they could not be seen and visibility matters.
                    If cellTree Is Nothing OrElse (Not Me.ShowFill OrElse Not Me.TestFillAlphaThreshold(config.alphaThreshold)) AndAlso Not If(Me.ContourSettings?.ShowContours, False) AndAlso config.pickOnlyVisible Then Exit Select
                    handleResult(cellTree.TraceRay(origin, direction))
                    If config.checkFrustumInCells Then handleResult(cellTree.TraceFrustumSingle(origin, frustum))
                Case SelectionMode.LineSegments
                    If meshTree Is Nothing OrElse Not Me.ShowLines AndAlso config.pickOnlyVisible Then Exit Select
                    Dim singleRes = meshTree.TraceFrustumSingle(origin, frustum)
                    Return (singleRes.t, singleRes.id)
                Case SelectionMode.Points
                    ' Points mode skips the tree only when points, lines and fill are all hidden.
                    ' pickOnlyVisible is not consulted here.
                    If pointsTree Is Nothing OrElse (Not pointsCurrentlyVisible AndAlso Not ShowLines AndAlso Not ShowFill) Then Exit Select
                    Dim singleRes = pointsTree.TraceFrustumSingle(origin, frustum)
                    Return (singleRes.t, singleRes.id)
            End Select
            Return (closestT, closestId)
        End Function
        ''' <summary>
        ''' Converts the TraceRay result into the cache's (t, id, entity) form. A miss is reported
        ''' as (-1, -1, Me).
        ''' </summary>
        Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)
            Dim result = TraceRay(config, origin, direction, frustum)
            If result.Item1 = -1 Then Return (-1, -1, Me)
            ' Ids at or above Integer.MaxValue are reported as a miss, so the CInt narrowing below
            ' cannot overflow.
            If result.Item2 >= Integer.MaxValue Then Return (-1, -1, Me)
            ' Whole-object picks always report element id 0, because the id from whichever tree
            ' produced the nearest hit means nothing at object level.
            If config.selectionMode = SelectionMode.EntireObject Then Return (result.Item1, 0, Me)
            Return (result.Item1, CInt(result.Item2), Me)
        End Function
        ''' <summary>
        ''' Collects every hit inside the frustum rather than only the nearest. mustContain is
        ''' passed to the geometry trees but not to pointsTree. In EntireObject mode every hit
        ''' carries id 0, while the other modes keep the tree's element id.
        ''' </summary>
        Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, frustum As Mat4, mustContain As Boolean) As List(Of (Integer, Vec3, EntityBase))
            Dim results As New List(Of (Integer, Vec3, EntityBase))
            Select Case config.selectionMode
                Case SelectionMode.EntireObject
                    If Me.ShowFill AndAlso Me.TestFillAlphaThreshold(config.alphaThreshold) OrElse (If(Me.ContourSettings?.ShowContours, False)) OrElse Not config.pickOnlyVisible Then
                        If objectTree IsNot Nothing Then
                            For Each result In objectTree.TraceFrustumMulti(origin, frustum, mustContain)
                                results.Add((0, result.hit, Me))
                            Next
                        End If
                        If cellTree IsNot Nothing Then
                            For Each result In cellTree.TraceFrustumMulti(origin, frustum, mustContain)
                                results.Add((0, result.hit, Me))
                            Next
                        End If
                    End If
                    If Me.ShowLines OrElse Not config.pickOnlyVisible Then
                        If meshTree IsNot Nothing Then
                            For Each result In meshTree.TraceFrustumMulti(origin, frustum, mustContain)
                                results.Add((0, result.hit, Me))
                            Next
                        End If
                    End If

                    If pointsTree IsNot Nothing AndAlso pointsCurrentlyVisible Then
                        For Each point In pointsTree.TraceFrustumMulti(origin, frustum)
                            results.Add((0, point.hit, Me))
                        Next
                    End If
                Case SelectionMode.ObjectCells
                    ' If the fill is not visible, the result falls back to ShowContours. A missing
                    ' ContourSettings yields Nothing, which the next If treats as false unless
                    ' pickOnlyVisible is off.
                    Dim cellsCanBeVisible = If(Me.ShowFill AndAlso Me.TestFillAlphaThreshold(config.alphaThreshold), True, Me.ContourSettings?.ShowContours)
                    If cellsCanBeVisible OrElse Not config.pickOnlyVisible Then
                        If cellTree IsNot Nothing Then
                            For Each result In cellTree.TraceFrustumMulti(origin, frustum, mustContain)
                                results.Add((result.id, result.hit, Me))
                            Next
                        End If
                    End If
                Case SelectionMode.LineSegments
                    If Me.ShowLines OrElse Not config.pickOnlyVisible Then
                        If meshTree IsNot Nothing Then
                            For Each result In meshTree.TraceFrustumMulti(origin, frustum, mustContain)
                                results.Add((result.id, result.hit, Me))
                            Next
                        End If
                    End If
                Case SelectionMode.Points
                    ' These are the same three visibility flags as in TraceRay's Points case. Any
                    ' one of them being on makes the points eligible.
                    If pointsTree IsNot Nothing AndAlso (pointsCurrentlyVisible OrElse ShowLines OrElse ShowFill) Then
                        For Each point In pointsTree.TraceFrustumMulti(origin, frustum)
                            results.Add((point.id, point.hit, Me))
                        Next
                    End If
            End Select
            Return results
        End Function
        ''' <summary>
        ''' Reports whether this entity blocks the ray before distance t. Only objectTree and
        ''' cellTree are tested, and only while the fill is shown and passes the alpha threshold.
        ''' Lines, points and contour-only display never occlude, and hits at or beyond t do not
        ''' count.
        ''' </summary>
        Public Overrides Function QueryOcclusion(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, t As Double) As Boolean
            If Not (ShowFill OrElse ContourSettings?.ShowContours) AndAlso config.pickOnlyVisible Then Return False
            If objectTree IsNot Nothing AndAlso Me.ShowFill AndAlso Me.TestFillAlphaThreshold(config.alphaThreshold) Then
                Dim result = objectTree.TraceRay(origin, direction)
                If result.t >= 0 AndAlso result.t < t Then Return True
            End If
            If cellTree IsNot Nothing AndAlso Me.ShowFill AndAlso Me.TestFillAlphaThreshold(config.alphaThreshold) Then
                Dim result = cellTree.TraceRay(origin, direction)
                If result.t >= 0 AndAlso result.t < t Then Return True
            End If
            Return False
        End Function
#End Region

        ''' <summary>
        ''' Records in referencingMap, keyed by the referenced entity's key, the key of this entity
        ''' as one that references it. The site photo is recorded only for the DrapedSitePhoto
        ''' style, and the contour thickness source only when its key is not -1. The base class then
        ''' adds its own references.
        ''' </summary>
        Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
            If _textureStyle = TEXTURE_STYLE.DrapedSitePhoto AndAlso _sitePhotoKey <> -1 Then
                If Not referencingMap.ContainsKey(_sitePhotoKey) Then
                    referencingMap.Add(_sitePhotoKey, New List(Of Integer) From {Key})
                Else
                    referencingMap(_sitePhotoKey).Add(Key)
                End If
            End If
            '-- Last need to process the thickness array.
            If ContourSettings IsNot Nothing AndAlso ContourSettings.ThicknessKey <> -1 Then
                If Not referencingMap.ContainsKey(ContourSettings.ThicknessKey) Then
                    referencingMap.Add(ContourSettings.ThicknessKey, New List(Of Integer) From {Key})
                Else
                    referencingMap(ContourSettings.ThicknessKey).Add(Key)
                End If
            End If
            MyBase.UpdateReferencingMap(referencingMap)
        End Sub

        ''' <summary>
        ''' The base class is updated first. Contour ranges are then recomputed only for visible
        ''' entities whose contours are shown. The colour scheme is applied to the colour map before
        ''' the range for the selected Range mode is rebuilt, so the new scheme is in place when the
        ''' range is recomputed.
        ''' </summary>
        Public Overrides Sub UpdateContourRanges(reverseColorMap As Boolean, colorScheme As COLOR_SCHEME)
            MyBase.UpdateContourRanges(reverseColorMap, colorScheme)

            If Not Visible OrElse ContourSettings Is Nothing OrElse Not ContourSettings.ShowContours Then Return
            With ContourSettings
                .GetColorMap().ColorScheme = colorScheme
                Select Case .Range
                    Case GeometryNodeContourSettings.LEVEL_RANGE.ELEVATION
                        .UpdateElevationRange(reverseColorMap)
                    Case GeometryNodeContourSettings.LEVEL_RANGE.THICKNESS
                        .UpdateThicknessRange(reverseColorMap)
                    Case GeometryNodeContourSettings.LEVEL_RANGE.CUSTOM
                        .UpdateCustomRange(reverseColorMap)
                End Select
            End With
        End Sub


        ''' <summary>
        ''' Copying from the same instance returns at once. CType throws if entity is not a
        ''' FilledEntity. Besides _useAlternateColor, the alternate colour, the elevation texture,
        ''' the calculated contours and the ray-trace trees are not copied and keep this entity's
        ''' values.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            If Me Is entity Then Return

            MyBase.MemberCopy(entity)
            Dim area = CType(entity, FilledEntity)
            _pointKey = area._pointKey
            _lineKey = area._lineKey
            _fillPaletteColorId = area._fillPaletteColorId
            _lineAndPointPaletteColorId = area._lineAndPointPaletteColorId
            _sitePhotoKey = area._sitePhotoKey

            _showFill = area._showFill
            _showLines = area._showLines
            _usePaletteColor = area._usePaletteColor
            ' Don't copy _useAlternateColor - it is local state.

            _fillColor = area._fillColor
            _fillTexture = area._fillTexture
            _textureRotation = area._textureRotation
            _textureModulation = area._textureModulation
            _textureStyle = area._textureStyle
            ' Contour settings are copied through their copy constructor rather than shared. When
            ' the source has none, this entity keeps its existing settings.
            If area._contourSettings IsNot Nothing Then
                _contourSettings = New GeometryNodeContourSettings(area._contourSettings)
            End If

        End Sub

        ''' <summary>
        ''' Different way of displaying site photograph textures
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable> Public Enum TEXTURE_STYLE
            ''' <summary>
            ''' Members take the values 0 to 4 in declaration order, so DrapedSitePhoto is 0 and
            ''' None is 3.
            ''' </summary>
            DrapedSitePhoto
            TiledImageTexture
            Pond
            None
            StandardTexture
        End Enum

#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Each tree is disposed and its reference cleared, so the Nothing checks in the ray
            ' queries skip it afterwards. Once disposedValue is set, further calls do nothing.
            If Not disposedValue Then
                If disposing Then
                    cellTree?.Dispose()
                    cellTree = Nothing
                    meshTree?.Dispose()
                    meshTree = Nothing
                    pointsTree?.Dispose()
                    pointsTree = Nothing
                    objectTree?.Dispose()
                    objectTree = Nothing
                End If
            End If
            disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            ' Tells the garbage collector that no finalization is needed for this object, since
            ' its resources have already been released.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
