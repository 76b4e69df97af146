' Holds the geometry of one model volume. Its top and bottom caps are each stored as points plus
' triangle index triples, and its sidewall sections store top/bottom point pairs. It also holds
' boundary-condition symbol polygons and optional colour and texture overrides. CacheMeshes turns
' the cap data into meshes and, when graphics are enabled, into drawable caches; it also has every
' sidewall section rebuild its own cache. XML goes through companion properties, and the older
' string formats are read but never written. A dirty flag set by setters combines with the
' polygons' own flags in NeedsSaving and MarkAsSaved, and Dispose releases the drawable caches.
Imports System.Text
Imports System.Xml.Serialization
Imports SYMENIA.GFX
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIAUtilities

Namespace SYMENIAEntities
<Serializable()>
Public Class ModelVolumeDataBlock
    Implements IDisposable

#Region "-======== Core Properties ========-"

    ''' <summary>
    ''' The real-world volume of this volume data
    ''' </summary>
    <XmlIgnore>
    Public TopVolume As Double = 0
    ''' <summary>
    ''' XmlIgnore keeps TopVolume and BotVolume out of saved XML, so both are back to 0 after a
    ''' load.
    ''' </summary>
    <XmlIgnore>
    Public BotVolume As Double = 0
    ''' <summary>
    ''' Saved as the Volume XML attribute; Merge adds the other block's Volume into it.
    ''' </summary>
    Private _volume As Double = 0
    ''' <summary>
    ''' Starts True, so a newly built or freshly deserialized block reports NeedsSaving until
    ''' MarkAsSaved is called.
    ''' </summary>
    Private _notSaved As Boolean = True
#End Region

#Region "-======== Top Cap ========-"

    ''' <summary>
    ''' A cache of the fill points of the top cap.  This will be merged with TopFillIndices before being drawn.
    ''' </summary>
    Private _topFillPoints As New Polygon3d()
    ''' <summary>
    ''' A cache of the fill indices of the top cap
    ''' </summary>
    Private _topFillIndices As New List(Of Int32)()
    ''' <summary>
    ''' The mesh that can be used to fill in the top of this w/o interacting with the sidewalls
    ''' </summary>
    Private _topMesh As Mesh
    ''' <summary>
    ''' The premade OpenGL mesh for the top of the volume
    ''' </summary>
    Private _topMeshGfx As MeshIntermediateCache = Nothing

#End Region 'Top

#Region "-======== Bottom Cap ========-"

    ''' <summary>
    ''' The bottom cap fill points
    ''' </summary>
    Private _bottomFillPoints As New Polygon3d()
    ''' <summary>
    ''' The bottom cap fill indices
    ''' </summary>
    Private _bottomFillIndices As New List(Of Integer)()
    ''' <summary>
    ''' The mesh that can be used to fill in the bottom of this w/o interacting with the sidewalls
    ''' </summary>
    Private _bottomMesh As Mesh
    ''' <summary>
    ''' The premade OpenGL mesh for the bottom of the volume
    ''' </summary>
    Private _bottomMeshGfx As MeshIntermediateCache = Nothing

#End Region 'Bottom

#Region "-======== Sidewalls ========-"

    ''' <summary>
    ''' Each section is a separate closed ring of alternating top/bottom points; Merge and
    ''' AddSidewallsFromElevationList append to this list.
    ''' </summary>
    Private _sidewallSections As New List(Of SidewallSection)()

#End Region 'Sidewalls

#Region "-======== Bourndary Condition Symbols ========-"

    ''' <summary>
    ''' One polygon per POINT_SYMBOL key; the BCSymbols property is XmlIgnore, so these symbols are
    ''' not saved.
    ''' </summary>
    Private _bcSymbols As New Dictionary(Of POINT_SYMBOL, Polygon3d)()

#End Region

#Region "-======== Rendering Fields ========-"

    ''' <summary>
    ''' Nothing means no override; the matching property setters only mark the block dirty when the
    ''' value really changes.
    ''' </summary>
    Private _fillColorOverride As Color? = Nothing
    Private _lineColorOverride As Color? = Nothing
    Private _fillTextureOverride As TEXTURE? = Nothing

#End Region 'Rendering

    ''' <summary>
    ''' Meshes are built from the still-empty point lists with graphics disabled. XmlSerializer uses
    ''' this constructor and only then fills the properties, so after a load TopMesh and BottomMesh
    ''' describe empty data. CacheMeshes must be called again to rebuild them and to create the
    ''' drawable caches.
    ''' </summary>
    Public Sub New()
        CacheMeshes(True)
    End Sub

#Region "-======== Subclasses ========-"

    ''' <summary>
    ''' Defines parts of the model to clip
    ''' </summary>
    <Serializable()>
    Public Class SidewallSection

#Region "-======== Core Properties ========-"

        ''' <summary>
        ''' The section's own dirty flag; it starts True and is also set by every XML setter in the
        ''' section.
        ''' </summary>
        Private _notSaved As Boolean = True
        ''' <summary>
        ''' AddSidewallsFromElevationList gives the real region id only to the first section it
        ''' creates and -1 to the rest.
        ''' </summary>
        Private _clippedRegion As Integer
        ''' <summary>
        ''' The clipped sections define a slice through the volume, and is an ordered list of points alternating top, bottom, top, bottom, top, bottom
        ''' </summary>
        Private _sidewallPoints As New Polygon3d()
        ''' <summary>
        ''' When values in the clipped section match with an original value, the polygon index of the original is supplied here, -1 if not.
        ''' </summary>
        Private _sidewallRegionPointIds As New List(Of Int32)()
        ''' <summary>
        ''' A color for each trapezoid defined in <see cref="SidewallPoints"/>
        ''' </summary>
        Private _sidewallColorOverride As List(Of Color)

#End Region 'Core Properties

#Region "-======== Public Properties ========-"

        ''' <summary>
        ''' Used by XmlSerializer. CacheGfx runs on an empty point list here, so after a load the
        ''' cache holds no triangles until CacheGfx is called again.
        ''' </summary>
        Public Sub New()
            CacheGfx()
        End Sub
        ''' <summary>
        ''' CacheGfx runs at once, while the point list is still empty; callers that fill the points
        ''' afterwards must call CacheGfx again.
        ''' </summary>
        Public Sub New(clippedRegion As Integer)
            _clippedRegion = clippedRegion
            CacheGfx()
        End Sub

        Public Property ClippedRegionId As Int32
            Get
                Return _clippedRegion
            End Get
            Set(value As Int32)
                _clippedRegion = value
            End Set
        End Property

        ''' <summary>
        ''' The live polygon; XML goes through XMLSidewallPoints or the older string element below.
        ''' </summary>
        <XmlIgnore()>
        Public Property SidewallPoints As Polygon3d
            Get
                Return _sidewallPoints
            End Get
            Set(value As Polygon3d)
                _notSaved = True
                _sidewallPoints = value
            End Set
        End Property
        ''' <summary>
        ''' Older string format: the getter returns Nothing, so XmlSerializer never writes this
        ''' element, but files that contain it are still parsed on read.
        ''' </summary>
        <XmlElement("SidewallPoints")>
        Public Property XMLOldSidewallPoints As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                _notSaved = True
                _sidewallPoints = Conversion.StringToPolygon3D(value)
            End Set
        End Property
        ''' <summary>
        ''' Current format; the getter builds a new Points3 from the polygon on each call.
        ''' </summary>
        <XmlElement("SidewallPointsN")>
        Public Property XMLSidewallPoints As Points3
            Get
                Return _sidewallPoints.ToPoints3()
            End Get
            Set(value As Points3)
                _notSaved = True
                _sidewallPoints = New Polygon3d(value)
            End Set
        End Property
        ''' <summary>
        ''' One id per top/bottom pair, not one per point, as filled by
        ''' AddSidewallsFromElevationList.
        ''' </summary>
        <XmlIgnore()>
        Public Property SidewallRegionPointIds As List(Of Int32)
            Get
                Return _sidewallRegionPointIds
            End Get
            Set(value As List(Of Int32))
                _notSaved = True
                _sidewallRegionPointIds = value
            End Set
        End Property
        ''' <summary>
        ''' Older string format for the ids: it is read on load and never written.
        ''' </summary>
        <XmlElement("SidewallRegionPointIds")>
        Public Property XMLOldSidewallRegionPointIds As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                _notSaved = True
                _sidewallRegionPointIds = Conversion.StringToList1D_Integer(value)
            End Set
        End Property
        ''' <summary>
        ''' The setter copies value.I into a new list, so later changes to the Indices object do not
        ''' reach this section.
        ''' </summary>
        <XmlElement("SidewallRegionPointIdsN")>
        Public Property XMLSidewallRegionPointIds As Indices
            Get
                Return New Indices(_sidewallRegionPointIds)
            End Get
            Set(value As Indices)
                _notSaved = True
                _sidewallRegionPointIds = New List(Of Int32)(value.I)
            End Set
        End Property

        ''' <summary>
        ''' Nothing means the section has no per-trapezoid colours.
        ''' </summary>
        <XmlIgnore()>
        Public Property SidewallColors As List(Of Color)
            Get
                Return _sidewallColorOverride
            End Get
            Set(value As List(Of Color))
                _notSaved = True
                _sidewallColorOverride = value
            End Set
        End Property
        ''' <summary>
        ''' Written as colour strings separated by spaces, with a trailing space; for example, two
        ''' colours give "c1 c2 ". The setter splits on spaces with RemoveEmptyEntries, so the
        ''' trailing space adds no entry. A null or empty string leaves the current list unchanged
        ''' but still marks the section dirty.
        ''' </summary>
        <XmlElement("SidewallColors")>
        Public Property XMLSidewallColors As String
            Get
                If _sidewallColorOverride IsNot Nothing Then
                    Dim retVal As StringBuilder = New StringBuilder(_sidewallColorOverride.Count * 20)
                    For i As Int32 = 0 To _sidewallColorOverride.Count - 1 Step 1
                        retVal.Append(Conversion.ColorToString(_sidewallColorOverride(i)))
                        retVal.Append(" ")
                    Next
                    Return retVal.ToString()
                Else
                    Return Nothing
                End If
            End Get
            Set(value As String)
                _notSaved = True
                If Not String.IsNullOrEmpty(value) Then
                    Dim split() As String = value.Split({" "}, StringSplitOptions.RemoveEmptyEntries)
                    _sidewallColorOverride = New List(Of Color)(split.Length)
                    For i As Int32 = 0 To split.Length - 1 Step 1
                        _sidewallColorOverride.Add(Conversion.StringToColor(split(i)))
                    Next
                End If
            End Set
        End Property

#End Region 'Public Properties

#Region "-======== Cached GFX Properties ========-"

        ''' <summary>
        ''' The OpenGL-ready mesh for the sidewall section
        ''' </summary>
        Private _gfxCache As MeshIntermediateCache = Nothing
        ''' <summary>
        ''' Owned by this section; CacheGfx disposes the old cache before replacing it, and the
        ''' outer block's Dispose disposes it too.
        ''' </summary>
        Public ReadOnly Property MeshGfx As MeshIntermediateCache
            Get
                Return _gfxCache
            End Get
        End Property

#End Region 'Cached GFX Properties


        ''' <summary>
        ''' Points alternate top, bottom, so pair k is (2k, 2k+1). Each pair and the next one form a
        ''' quad that is split into triangles (top_k, bot_k, top_k+1) and (top_k+1, bot_k, bot_k+1).
        ''' Mod wraps the last pair back to pair 0 to close the ring. For example, with 6 points the
        ''' loop at i=4 yields 4,5,0 and 0,5,1.
        ''' </summary>
        Public Sub CacheGfx()
            Dim triangleInds As New List(Of Int32)(3 * SidewallPoints.Count)
            If SidewallPoints.Count > 0 Then
                Dim inds(5) As Int32
                For i As Int32 = 0 To SidewallPoints.Count - 1 Step 2
                    inds(0) = i
                    inds(1) = i + 1
                    inds(2) = (i + 2) Mod SidewallPoints.Count
                    inds(3) = (i + 2) Mod SidewallPoints.Count
                    inds(4) = i + 1
                    inds(5) = (i + 3) Mod SidewallPoints.Count

                    ' A quad is dropped whole when any of its four points has a NaN Z, which
                    ' leaves a gap in the wall at that place.
                    If Not inds.Any(Function(pInd) Double.IsNaN(SidewallPoints(pInd).Z)) Then
                        triangleInds.AddRange(inds)
                    End If
                Next
            End If
            Dim temp As Int32 = -1
            Dim sidewallMesh As Mesh = General.MakeMesh(SidewallPoints, triangleInds, temp)
            ' Disposing before replacing keeps repeated CacheGfx calls from piling up drawable
            ' resources.
            If _gfxCache IsNot Nothing Then _gfxCache.Dispose()
            _gfxCache = General.MakeMeshIntermediateCacheAsync(sidewallMesh, Nothing)
        End Sub

        ''' <summary>
        ''' Use the lengths of the side for texture coordinates
        ''' </summary>
        ''' <param name="scaleFactor">The scale factor in world units/texture unit</param>
        Public Function GetTextureCoordinates(scaleFactor As Double) As List(Of Single)
            ' Fewer than two top/bottom pairs cannot form a quad, so no coordinates are returned.
            If _sidewallPoints.Count < 4 Then
                Return Nothing
            End If
            ' cumLength collects running XY distances along the top points (even indices),
            ' starting at 0. The closing segment from the last top point back to point 0 is added
            ' after the loop, so cumLength ends with one entry per pair plus one.
            Dim cumLength As New List(Of Double)(_sidewallPoints.Count \ 2) From {0}
            Dim zMin As Double = Double.MaxValue
            Dim zMax As Double = Double.MinValue
            For i As Int32 = 0 To _sidewallPoints.Count - 3 Step 2
                cumLength.Add(cumLength.Last() + _sidewallPoints(i).DistanceXYTo(_sidewallPoints(i + 2)))
                zMin = Math.Min(zMin, _sidewallPoints(i).Z)
                zMax = Math.Max(zMax, _sidewallPoints(i + 1).Z)
            Next
            cumLength.Add(cumLength.Last() + _sidewallPoints(_sidewallPoints.Count - 2).DistanceXYTo(_sidewallPoints(0)))
            Dim sidewallLength As Double = cumLength.Last()
            ' The number of texture repeats is the length divided by scaleFactor, rounded by CInt
            ' to the nearest whole number and at least 1. triangleLength then stretches the
            ' repeats so a whole number fits around the ring. Example: top edges of 4, 4 and 2
            ' give cumLength 0, 4, 8, 10. With scaleFactor 3, 10/3 rounds to 3 repeats,
            ' triangleLength is 10/3, and the edge starts are u = 0, 1.2, 2.4 and 3.
            Dim numSquaresLong As Int32 = Math.Max(1, CInt(sidewallLength / scaleFactor))
            Dim triangleLength As Double = sidewallLength / numSquaresLong

            Dim retVal As New List(Of Single)(3 * _sidewallPoints.Count)
            ' Each segment gives six (u, v) pairs in the same corner order as the two triangles in
            ' CacheGfx: top is v=0 and bottom is v=5, at the segment's start or stop u.
            For i As Int32 = 0 To cumLength.Count - 2 Step 1
                Dim start As Double = cumLength(i) / triangleLength
                Dim [stop] As Double = cumLength(i + 1) / triangleLength
                retVal.AddRange({CSng(start), 0, CSng(start), 5, CSng([stop]), 0,
                                 CSng([stop]), 0, CSng(start), 5, CSng([stop]), 5})
            Next

            Return retVal
        End Function

#Region "-======== Memory Management ========-"

        ''' <summary>
        ''' True if the polygon reports its own unsaved edits or if any section setter has run since
        ''' the last MarkAsSaved.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean
            If _sidewallPoints IsNot Nothing AndAlso _sidewallPoints.NeedsSaving Then
                Return True
            End If
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears both the polygon's flag and the section's flag, so NeedsSaving then stays False
        ''' until a setter runs or the polygon changes again.
        ''' </summary>
        Public Overridable Sub MarkAsSaved()
            If _sidewallPoints IsNot Nothing Then _sidewallPoints.MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Delegates to the polygon; a Nothing polygon is skipped.
        ''' </summary>
        Public Sub Validate()
            If _sidewallPoints IsNot Nothing Then _sidewallPoints.Validate()
        End Sub

#End Region 'Memory Management


    End Class

#End Region 'Classes

#Region "-======== Public Properties ========-"

#Region "-======== Public Properties:  Top Cap ========-"

    ''' <summary>
    ''' The top cap realization
    ''' </summary>
    ReadOnly Property TopMeshGfx As MeshIntermediateCache
        Get
            ' Stays Nothing until CacheMeshes runs with DisableGfx False, because the constructor
            ' disables graphics.
            Return _topMeshGfx
        End Get
    End Property
    ReadOnly Property BottomMeshGfx As MeshIntermediateCache
        Get
            ' Like TopMeshGfx, stays Nothing until CacheMeshes(False); Dispose sets it back to
            ' Nothing.
            Return _bottomMeshGfx
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt only by CacheMeshes; later edits to TopFillPoints or TopFillIndices do not show here
    ''' until CacheMeshes runs again.
    ''' </summary>
    ReadOnly Property TopMesh As Mesh
        Get
            Return _topMesh
        End Get
    End Property
    ReadOnly Property BottomMesh As Mesh
        Get
            Return _bottomMesh
        End Get
    End Property

    ''' <summary>
    ''' Replacing the polygon marks the block dirty; edits made in place are caught through the
    ''' polygon's own NeedsSaving.
    ''' </summary>
    <XmlIgnore()>
    Public Property TopFillPoints As Polygon3d
        Get
            Return _topFillPoints
        End Get
        Set(value As Polygon3d)
            _topFillPoints = value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Read-only legacy element. Like the other XML setters in the block, its setter leaves
    ''' _notSaved untouched.
    ''' </summary>
    <XmlElement("TopFillPoints")>
    Public Property XMLOldTopFillPoints As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            _topFillPoints = Conversion.StringToPolygon3D(value)
        End Set
    End Property
    <XmlElement("TopFillPointsN")>
    Public Property XMLTopFillPoints As Points3
        Get
            Return _topFillPoints.ToPoints3()
        End Get
        Set(value As Points3)
            _topFillPoints = New Polygon3d(value)
        End Set
    End Property
    ''' <summary>
    ''' Triples of indices into TopFillPoints, one triple per triangle; FixSurfaceNormalDirections
    ''' reads them in threes.
    ''' </summary>
    <XmlIgnore()>
    Public Property TopFillIndices As List(Of Int32)
        Get
            Return _topFillIndices
        End Get
        Set(value As List(Of Int32))
            _topFillIndices = value
            _notSaved = True
        End Set
    End Property
    <XmlElement("TopFillIndices")>
    Public Property XMLOldTopFillIndices As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            _topFillIndices = Conversion.StringToList1D_Integer(value)
        End Set
    End Property
    ''' <summary>
    ''' The current format for the top indices; the getter wraps the live list in a new Indices each
    ''' time it is read.
    ''' </summary>
    <XmlElement("TopFillIndicesN")>
    Public Property XMLTopFillIndices As Indices
        Get
            Return New Indices(CType(_topFillIndices, ICollection(Of Int32)))
        End Get
        Set(value As Indices)
            _topFillIndices = New List(Of Int32)(value.I)
        End Set
    End Property
    Private _topColorOverride As Color? = Nothing
    <XmlIgnore()>
    Public Property TopColorOverride As Color?
        Get
            Return _topColorOverride
        End Get
        Set(value As Color?)
            ' Dirty only on a real change: Nothing to a colour, a colour to Nothing, or one colour
            ' to a different one. Setting the same colour again changes nothing.
            If _topColorOverride.HasValue <> value.HasValue OrElse (_topColorOverride.HasValue AndAlso _topColorOverride.Value <> value.Value) Then
                _topColorOverride = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing when there is no override, so the TopColor element is left out of the XML.
    ''' </summary>
    <XmlElement("TopColor")>
    Public Property XMLTopColor As String
        Get
            If _topColorOverride.HasValue Then
                Return SVSXMLHelper.SerializeColor(_topColorOverride.Value)
            End If
            Return Nothing
        End Get
        Set(value As String)
            _topColorOverride = SVSXMLHelper.DeserializeColor(value)
        End Set
    End Property

#End Region 'Public Properties:  Top Cap

#Region "-======== Public Properties:  Bottom Cap ========-"

    ''' <summary>
    ''' Same rules as TopFillPoints: replacing the polygon marks the block dirty, and in-place edits
    ''' are tracked by the polygon itself.
    ''' </summary>
    <XmlIgnore()>
    Public Property BottomFillPoints As Polygon3d
        Get
            Return _bottomFillPoints
        End Get
        Set(value As Polygon3d)
            _bottomFillPoints = value
            _notSaved = True
        End Set
    End Property
    ''' <summary>
    ''' Legacy string element for the bottom points; it is read on load and never written.
    ''' </summary>
    <XmlElement("BottomFillPoints")>
    Public Property XMLOldBottomFillPoints As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            _bottomFillPoints = Conversion.StringToPolygon3D(value)
        End Set
    End Property
    <XmlElement("BottomFillPointsN")>
    Public Property XMLBottomFillPoints As Points3
        Get
            Return _bottomFillPoints.ToPoints3()
        End Get
        Set(value As Points3)
            _bottomFillPoints = New Polygon3d(value)
        End Set
    End Property
    ''' <summary>
    ''' Triangle index triples into BottomFillPoints; FixSurfaceNormalDirections(False) reorders
    ''' them in place.
    ''' </summary>
    <XmlIgnore()>
    Public Property BottomFillIndices As List(Of Int32)
        Get
            Return _bottomFillIndices
        End Get
        Set(value As List(Of Int32))
            _bottomFillIndices = value
            _notSaved = True
        End Set
    End Property
    <XmlElement("BottomFillIndices")>
    Public Property XMLOldBottomFillIndices As String
        Get
            Return Nothing
        End Get
        Set(value As String)
            _bottomFillIndices = Conversion.StringToList1D_Integer(value)
        End Set
    End Property
    ''' <summary>
    ''' Setting this copies value.I into a new list; reading it wraps the live list in a new
    ''' Indices.
    ''' </summary>
    <XmlElement("BottomFillIndicesN")>
    Public Property XMLBottomFillIndices As Indices
        Get
            Return New Indices(_bottomFillIndices)
        End Get
        Set(value As Indices)
            _bottomFillIndices = New List(Of Int32)(value.I)
        End Set
    End Property
    Private _bottomColorOverride As Color? = Nothing
    <XmlIgnore()>
    Public Property BottomColorOverride As Color?
        Get
            Return _bottomColorOverride
        End Get
        Set(value As Color?)
            ' Like TopColorOverride, this marks the block dirty only when the override actually
            ' changes.
            If _bottomColorOverride.HasValue <> value.HasValue OrElse (_bottomColorOverride.HasValue AndAlso _bottomColorOverride.Value <> value.Value) Then
                _bottomColorOverride = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing when unset, so no BottomColor element is written.
    ''' </summary>
    <XmlElement("BottomColor")>
    Public Property XMLBottomColor As String
        Get
            If _bottomColorOverride.HasValue Then
                Return SVSXMLHelper.SerializeColor(_bottomColorOverride.Value)
            End If
            Return Nothing
        End Get
        Set(value As String)
            _bottomColorOverride = SVSXMLHelper.DeserializeColor(value)
        End Set
    End Property

#End Region 'Public Properties:  Bottom Cap

#Region "-======== Public Properties:  Sidewalls ========-"

    ''' <summary>
    ''' Serialized directly as a list of SidewallSection elements. Replacing the list marks the
    ''' block dirty, while adding to it relies on each section's own flag, which NeedsSaving checks.
    ''' </summary>
    Public Property SidewallSections As List(Of SidewallSection)
        Get
            Return _sidewallSections
        End Get
        Set(value As List(Of SidewallSection))
            _sidewallSections = value
            _notSaved = True
        End Set
    End Property

#End Region 'Public Properties:  Sidewalls

#Region "-======== Public Properties:  Boundary Condition Symbols ========-"

    ''' <summary>
    ''' XmlIgnore: symbol polygons are kept only in memory.
    ''' </summary>
    <XmlIgnore()>
    Public Property BCSymbols As Dictionary(Of POINT_SYMBOL, Polygon3d)
        Get
            Return _bcSymbols
        End Get
        Set(value As Dictionary(Of POINT_SYMBOL, Polygon3d))
            _bcSymbols = value
            _notSaved = True
        End Set
    End Property

#End Region

#Region "-======== Public Properties:  Rendering ========-"

    ''' <summary>
    ''' The setter uses the same change test as the cap colours, so only real changes mark the block
    ''' dirty.
    ''' </summary>
    <XmlIgnore()>
    Public Property FillColorOverride As Color?
        Get
            Return _fillColorOverride
        End Get
        Set(value As Color?)
            If _fillColorOverride.HasValue <> value.HasValue OrElse (_fillColorOverride.HasValue AndAlso _fillColorOverride.Value <> value.Value) Then
                _fillColorOverride = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing when unset, so no element is written.
    ''' </summary>
    <XmlElement("FillColorOverride")>
    Public Property XMLFillColorOverride As String
        Get
            If _fillColorOverride.HasValue Then
                Return SVSXMLHelper.SerializeColor(_fillColorOverride.Value)
            End If
            Return Nothing
        End Get
        Set(value As String)
            _fillColorOverride = SVSXMLHelper.DeserializeColor(value)
        End Set
    End Property
    <XmlIgnore()>
    Public Property LineColorOverride As Color?
        Get
            Return _lineColorOverride
        End Get
        Set(value As Color?)
            ' Unchanged values leave the dirty flag alone.
            If _lineColorOverride.HasValue <> value.HasValue OrElse (_lineColorOverride.HasValue AndAlso _lineColorOverride.Value <> value.Value) Then
                _lineColorOverride = value
                _notSaved = True
            End If
        End Set
    End Property
    <XmlElement("LineColorOverride")>
    Public Property XMLLineColorOverride As String
        Get
            If _lineColorOverride.HasValue Then
                Return SVSXMLHelper.SerializeColor(_lineColorOverride.Value)
            End If
            Return Nothing
        End Get
        Set(value As String)
            _lineColorOverride = SVSXMLHelper.DeserializeColor(value)
        End Set
    End Property
    <XmlIgnore()>
    Public Property FillTextureOverride As TEXTURE?
        Get
            Return _fillTextureOverride
        End Get
        Set(value As TEXTURE?)
            If _fillTextureOverride.HasValue <> value.HasValue OrElse (_fillTextureOverride.HasValue AndAlso _fillTextureOverride.Value <> value.Value) Then
                _fillTextureOverride = value
                _notSaved = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' The texture is stored by its enum name. An empty or null string clears the override, and
    ''' Enum.Parse throws on a name that TEXTURE does not define.
    ''' </summary>
    <XmlElement("FillTextureOverride")>
    Public Property XMLFillTextureOverride As String
        Get
            If _fillTextureOverride.HasValue Then
                Return _fillTextureOverride.Value.ToString()
            End If
            Return Nothing
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                _fillTextureOverride = Nothing
            Else
                _fillTextureOverride = CType(System.Enum.Parse(GetType(TEXTURE), value), TEXTURE)
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Written as an XML attribute, unlike the other saved values, which are elements.
    ''' </summary>
    <XmlAttribute()>
    Public Property Volume As Double
        Get
            Return _volume
        End Get
        Set(value As Double)
            _volume = value
            _notSaved = True
        End Set
    End Property

#End Region 'Public Properties

#Region "-======== Public Manipulator and Accessor Methods ========-"

    ''' <summary>
    ''' For each triangle, the Z part of (p1 - p0) x (p2 - p0) gives its winding as seen from +Z.
    ''' The top cap needs Z &gt;= 0 and the bottom cap Z &lt;= 0, and swapping the last two indices
    ''' flips a triangle that fails. Example: p0=(0,0), p1=(0,1), p2=(1,0) gives Z = -1, so a top
    ''' triangle becomes (p0, p2, p1). Triangles with Z = 0 are left alone. The edits are made in
    ''' place: no dirty flag is set and no mesh is rebuilt, so call CacheMeshes to see the result.
    ''' </summary>
    Public Sub FixSurfaceNormalDirections(top As Boolean)
        Dim tempVect1 As New Vector3d
        Dim tempVect2 As New Vector3d

        If top Then
            For i As Int32 = 0 To TopFillIndices.Count - 1 Step 3
                tempVect1.SetValues(TopFillPoints(TopFillIndices(i + 1)))
                tempVect1.DecreaseBy(TopFillPoints(TopFillIndices(i)))
                tempVect2.SetValues(TopFillPoints(TopFillIndices(i + 2)))
                tempVect2.DecreaseBy(TopFillPoints(TopFillIndices(i)))
                If tempVect1.Cross(tempVect2).Z < 0 Then
                    Dim temp As Int32 = TopFillIndices(i + 2)
                    TopFillIndices(i + 2) = TopFillIndices(i + 1)
                    TopFillIndices(i + 1) = temp
                End If
            Next
        Else
            For i As Int32 = 0 To BottomFillIndices.Count - 1 Step 3
                tempVect1.SetValues(BottomFillPoints(BottomFillIndices(i + 1)))
                tempVect1.DecreaseBy(BottomFillPoints(BottomFillIndices(i)))
                tempVect2.SetValues(BottomFillPoints(BottomFillIndices(i + 2)))
                tempVect2.DecreaseBy(BottomFillPoints(BottomFillIndices(i)))
                If tempVect1.Cross(tempVect2).Z > 0 Then
                    Dim temp As Int32 = BottomFillIndices(i + 2)
                    BottomFillIndices(i + 2) = BottomFillIndices(i + 1)
                    BottomFillIndices(i + 1) = temp
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each inner list becomes a new section with one top point (E(0)) and one bottom point (E(1))
    ''' per elevation at the same XY, in the alternating order CacheGfx expects. A negative
    ''' RegionPointID repeats the previous id, so the first elevation in each list must have a
    ''' non-negative id. The new sections built their caches while still empty, so
    ''' CacheMeshes(False) is needed before drawing.
    ''' </summary>
    Public Sub AddSidewallsFromElevationList(sidewalls As List(Of List(Of Elevationd)), clippedRegionId As Integer)
        For i As Int32 = 0 To sidewalls.Count - 1 Step 1
            Dim clippedSection As SidewallSection = New SidewallSection(CInt(IIf(i = 0, clippedRegionId, -1)))
            SidewallSections.Add(clippedSection)
            For j As Int32 = 0 To sidewalls(i).Count - 1 Step 1
                ' Add the top point
                clippedSection.SidewallPoints.Add(New Vector3d(sidewalls(i)(j).X, sidewalls(i)(j).Y, sidewalls(i)(j).E(0)))
                ' Add the bottom point
                clippedSection.SidewallPoints.Add(New Vector3d(sidewalls(i)(j).X, sidewalls(i)(j).Y, sidewalls(i)(j).E(1)))
                If sidewalls(i)(j).RegionPointID < 0 Then
                    clippedSection.SidewallRegionPointIds.Add(clippedSection.SidewallRegionPointIds(clippedSection.SidewallRegionPointIds.Count - 1))
                Else
                    clippedSection.SidewallRegionPointIds.Add(sidewalls(i)(j).RegionPointID)
                End If
            Next
        Next
    End Sub

#End Region 'Public Manipulator and Accessor Methods

#Region "-======== Public Merge Method ========-"

    ''' <summary>
    ''' Appends the other block's geometry and adds its volume. BCSymbols and the colour and texture
    ''' overrides are not merged, and no mesh is rebuilt.
    ''' </summary>
    Public Sub Merge(other As ModelVolumeDataBlock)
        _volume += other.Volume
        ' Holds the index count before the append; the loop then shifts only the newly appended
        ' indices.
        Dim oldTopPointCount As Int32 = _topFillIndices.Count
        _topFillIndices.AddRange(other.TopFillIndices)
        For i As Int32 = oldTopPointCount To _topFillIndices.Count - 1 Step 1
            ' The shift must use the point count from before the other block's points are
            ' appended. For example, with 4 existing top points the other block's triangle (0,1,2)
            ' becomes (4,5,6).
            _topFillIndices(i) += _topFillPoints.Count
        Next
        Dim oldBotPointCount As Int32 = _bottomFillIndices.Count
        _bottomFillIndices.AddRange(other.BottomFillIndices)
        For i As Int32 = oldBotPointCount To _bottomFillIndices.Count - 1 Step 1
            _bottomFillIndices(i) += _bottomFillPoints.Count
        Next
        _topFillPoints.AddRange(other.TopFillPoints)
        _bottomFillPoints.AddRange(other.BottomFillPoints)
        ' The same section objects are added, so both blocks then refer to them; disposing either
        ' block disposes their caches.
        _sidewallSections.AddRange(other.SidewallSections)
    End Sub

#End Region 'Public Merge Method

#Region "-======== Disposal ========-"

    ''' <summary>
    ''' Meshes are always rebuilt from the current points and indices. The drawable caches,
    ''' including each sidewall section's, are rebuilt only when DisableGfx is False, and the old
    ''' caches are disposed first.
    ''' </summary>
    Public Sub CacheMeshes(DisableGfx As Boolean)
        Dim temp As Int32 = -1
        _topMesh = General.MakeMesh(_topFillPoints, _topFillIndices, temp)
        temp = -1
        _bottomMesh = General.MakeMesh(_bottomFillPoints, _bottomFillIndices, temp)
        If Not DisableGfx Then
            If _topMeshGfx IsNot Nothing Then _topMeshGfx.Dispose()
            _topMeshGfx = General.MakeMeshIntermediateCacheAsync(_topMesh, Nothing)
            If _bottomMeshGfx IsNot Nothing Then _bottomMeshGfx.Dispose()
            _bottomMeshGfx = General.MakeMeshIntermediateCacheAsync(_bottomMesh, Nothing)
            If _sidewallSections IsNot Nothing Then
                For Each sidewallSection In _sidewallSections
                    sidewallSection.CacheGfx()
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as either cap polygon or any non-null section reports unsaved changes;
    ''' otherwise it falls back to the block's own flag.
    ''' </summary>
    Public Overridable Function NeedsSaving() As Boolean
        If _topFillPoints IsNot Nothing AndAlso _topFillPoints.NeedsSaving Then
            Return True
        End If
        If _bottomFillPoints IsNot Nothing AndAlso _bottomFillPoints.NeedsSaving Then
            Return True
        End If
        If _sidewallSections IsNot Nothing Then
            For Each section As SidewallSection In _sidewallSections
                If section IsNot Nothing AndAlso section.NeedsSaving Then
                    Return True
                End If
            Next
        End If
        Return _notSaved
    End Function
    ''' <summary>
    ''' Clears the flags of the cap polygons, of every section and of the block, so NeedsSaving
    ''' returns False right after this call.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
        If _topFillPoints IsNot Nothing Then _topFillPoints.MarkAsSaved()
        If _bottomFillPoints IsNot Nothing Then _bottomFillPoints.MarkAsSaved()
        If _sidewallSections IsNot Nothing Then
            For Each section As SidewallSection In _sidewallSections
                If section IsNot Nothing Then section.MarkAsSaved()
            Next
        End If
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Runs Validate on each cap polygon and on each section, skipping any that are Nothing.
    ''' </summary>
    Public Sub Validate()
        If _topFillPoints IsNot Nothing Then _topFillPoints.Validate()
        If _bottomFillPoints IsNot Nothing Then _bottomFillPoints.Validate()
        If _sidewallSections IsNot Nothing Then
            For Each section As SidewallSection In _sidewallSections
                If section IsNot Nothing Then section.Validate()
            Next
        End If
    End Sub


#Region "IDisposable Support"
    ''' <summary>
    ''' Once set, later Dispose calls do nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The cap caches are disposed and cleared. The sections' caches are disposed, but
                ' each section still holds a reference to its disposed cache in MeshGfx.
                If _topMeshGfx IsNot Nothing Then _topMeshGfx.Dispose()
                _topMeshGfx = Nothing
                If _bottomMeshGfx IsNot Nothing Then _bottomMeshGfx.Dispose()
                _bottomMeshGfx = Nothing
                For Each s As SidewallSection In _sidewallSections
                    If s.MeshGfx IsNot Nothing Then s.MeshGfx.Dispose()
                Next
            End If
        End If
        ' Set even when disposing is False, so the caches are never released by a later call.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' No finalizer is declared, so the drawable caches are only released through an explicit call
    ''' here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

#End Region 'Disposal

End Class
End Namespace
