' Holds one flux section's settings and its polyline in an XML-serializable form: its ID, linked
' label, location, visibility flags, type (Flux or NetPercolation) and per-layer and per-surface
' flags. AddOnePolyline builds the polyline from a coordinate array, and InsertFluxSectionPoint
' splits it at a point. DelRegionPoint removes the polyline's end coordinates from region
' polygons. For ONE_DIMENSION_V systems, UpdateNetPercolationCoordinate keeps a net percolation
' line horizontal at an edge height and moves its label. ShowFluxSectionForCurrentStage decides
' visibility from the region under the first vertex.
Imports SYMENIA.SYMENIAArtWork
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
<Serializable()> <Xml.Serialization.XmlRoot("Flux_Section")>
Public Class OneFluxSection
    <Serializable()>
    Public Enum LOCATION_OPTION
        ON_REGION_BOUNDARY
        INSIDE_REGION
    End Enum
    ''' <summary>
    ''' Marks an unassigned ID, so the FluxSectionID getter throws until a real ID is set.
    ''' </summary>
    Public Const InvalidID As Integer = -1
    <Serializable()>
    Public Enum FluxSectionType
        Flux
        NetPercolation
    End Enum

    Private _FluxSectionID As Integer = InvalidID
    Private _FluxSectionLabelId As Integer = InvalidID
    Private _LocationOption As LOCATION_OPTION = LOCATION_OPTION.ON_REGION_BOUNDARY
    Private _ShowFluxSectionLabel As Boolean = True
    Private _ShowFluxSectionLine As Boolean = True
    Private _lineKey As Integer = 191
    Private _polyline As OneRegionPolygon = New OneRegionPolygon
    Private _fluxSectionType As FluxSectionType = FluxSectionType.Flux
    ''' <summary>
    ''' Serialized as arrays of Boolean items; left as Nothing unless assigned or deserialized.
    ''' </summary>
    <Xml.Serialization.XmlArray("LimitedLayers_FS"), Xml.Serialization.XmlArrayItem("LimitedLayersFS", GetType(Boolean))>
    Public LimitedLayers As ArrayList

    <Xml.Serialization.XmlArray("LimitedSurfaces_FS"), Xml.Serialization.XmlArrayItem("LSFS", GetType(Boolean))>
    Public LimitedSurfaces As ArrayList
    Private _selected As Boolean = False
    Private _AutoAdjustNetPercolation As Boolean = False
    Public Property AutoAdjustNetPercolation As Boolean
        Get
            Return _AutoAdjustNetPercolation
        End Get
        Set(value As Boolean)
            _AutoAdjustNetPercolation = value
        End Set
    End Property
    ''' <summary>
    ''' The serializer uses this constructor, and the ID stays InvalidID until the XML ID attribute
    ''' is read.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Draws two unique IDs from the data source: the first for the section and the second for the
    ''' default polyline's shapeIndex.
    ''' </summary>
    Public Sub New(svDataSource As SYMENIAFrontEndModelSource)
        _FluxSectionID = svDataSource.GetUniqueIndexID
        _polyline.shapeIndex = svDataSource.GetUniqueIndexID
    End Sub

    Public Sub clear()
    End Sub
    ''' <summary>
    ''' Lets callers test the ID without the exception the FluxSectionID getter throws.
    ''' </summary>
    Public Overloads Function IsValidID() As Boolean
        Return _FluxSectionID <> InvalidID
    End Function

    ''' <summary>
    ''' Row 0 of points holds X and row 1 holds Y for columns 0 to n-1. Rounding to 9 decimals can
    ''' make inputs closer than 1e-9 compare equal. The result replaces this section's Polyline and
    ''' is also returned.
    ''' </summary>
    Public Function AddOnePolyline(objSYMENIAModel As Model.LanroRenModel,
                                   ByVal n As Integer, ByVal points(,) As Double) As OneRegionPolygon

        Dim aPolyline As New OneRegionPolygon(objSYMENIAModel.svFEModelDataSource)

        Dim myRand As New Random
        aPolyline.nVertex = n

        Dim j As Integer
        Dim nCount As Integer
        ' Sized for all n inputs; j counts the points kept so far.
        Dim tmpVertex(aPolyline.nVertex - 1) As OneRegionPoint
        For nCount = 0 To n - 1
            Dim p = New OneRegionPoint(objSYMENIAModel.svFEModelDataSource)
            p.X = Math.Round(points(0, nCount), 9)
            p.Y = Math.Round(points(1, nCount), 9)

            tmpVertex(j) = p

            j = j + 1
            ' Each point is compared only with the previously kept point, so repeats that are not
            ' adjacent are kept. Stepping j back lets the next point overwrite the duplicate's
            ' slot: (0,0),(0,0),(1,0) leaves two vertices.
            If j >= 2 AndAlso tmpVertex(j - 1).X = tmpVertex(j - 2).X AndAlso tmpVertex(j - 1).Y = tmpVertex(j - 2).Y Then
                j = j - 1
                MessageBox.Show(GlobalSettings.Language.Translate("DuplicatedConsecutivePointWasFoundAndWasNotSaved--Point({param1}{param2})", p.X, p.Y), GlobalSettings.Language.Translate("AddFluxSection"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Next nCount

        'truncate at j
        If j < aPolyline.nVertex Then
            ' Shrinks the array to the j kept points so that nVertex, taken from Length, matches.
            ReDim Preserve tmpVertex(j - 1)
        End If

        aPolyline.pVertex = tmpVertex
        aPolyline.nVertex = aPolyline.pVertex.Length
        Polyline = aPolyline
        Return aPolyline
    End Function
    <Xml.Serialization.XmlAttribute("ID")> Public Property FluxSectionID() As Integer
        Get
            ' Reading an unassigned ID is treated as an error rather than returning -1.
            If _FluxSectionID = InvalidID Then Throw New Exception("Invalid flux section ID!")
            Return _FluxSectionID
        End Get
        Set(ByVal value As Integer)
            _FluxSectionID = value
        End Set
    End Property
    Public Property FluxSectionLabelID() As Integer
        Get
            Return _FluxSectionLabelId
        End Get

        Set(ByVal Value As Integer)
            _FluxSectionLabelId = Value
        End Set
    End Property

    Property Location() As LOCATION_OPTION
        Get
            Return _LocationOption
        End Get
        Set(ByVal Value As LOCATION_OPTION)
            _LocationOption = Value
        End Set
    End Property
    Property ShowFluxSectionLabel() As Boolean
        Get
            Return _ShowFluxSectionLabel
        End Get
        Set(ByVal Value As Boolean)
            _ShowFluxSectionLabel = Value
        End Set
    End Property
    Public Property ShowFluxSectionLine() As Boolean
        Get
            Return _ShowFluxSectionLine
        End Get
        Set(ByVal Value As Boolean)
            _ShowFluxSectionLine = Value
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML, so selection is not saved.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            _selected = Value
        End Set
    End Property
    Public Property LineKey() As Integer
        Get
            Return _lineKey
        End Get
        Set(ByVal Value As Integer)
            _lineKey = Value
        End Set
    End Property

    Public Property Polyline() As OneRegionPolygon
        Get
            Return _polyline
        End Get
        Set(ByVal Value As OneRegionPolygon)
            _polyline = Value
        End Set
    End Property
    Public Property FluxType() As FluxSectionType
        Get
            Return _fluxSectionType
        End Get
        Set(ByVal Value As FluxSectionType)
            _fluxSectionType = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the label caption; GetFluxSectionVariable below differs only in returning lowercase
    ''' "np" for net percolation.
    ''' </summary>
    Function GetFluxName() As String
        If FluxType = FluxSectionType.NetPercolation Then
            Return "NP"
        Else
            Return "Flux"
        End If
    End Function
    Function GetFluxSectionVariable() As String
        If FluxType = FluxSectionType.NetPercolation Then
            Return "np"
        Else
            Return "Flux"
        End If
    End Function
    ''' <summary>
    ''' Searches every polygon of every region for the first vertex of this polyline, then for the
    ''' last. It deletes at most one exact-coordinate match per polygon per pass, because Exit For
    ''' leaves only the vertex loop. The polyline needs at least one vertex.
    ''' </summary>
    Public Sub DelRegionPoint(svDataSource As SYMENIAFrontEndModelSource)
        Dim r As OneRegion
        Dim aPolyline As OneRegionPolygon
        Dim rx = _polyline.pVertex(0).X, ry = _polyline.pVertex(0).Y
        For i = 0 To svDataSource.RegionInfoList.Count - 1
            r = svDataSource.RegionInfoList(i)
            For j = 0 To r.PolygonList.Count - 1
                aPolyline = r.PolygonList(j)
                For k = 0 To aPolyline.nVertex - 1
                    If aPolyline.pVertex(k).X = rx AndAlso aPolyline.pVertex(k).Y = ry Then
                        aPolyline.DeletePoint(k)
                        Exit For
                    End If
                Next
            Next
        Next

        ' With a single-vertex polyline this searches the same coordinate a second time.
        rx = _polyline.pVertex(_polyline.nVertex - 1).X
        ry = _polyline.pVertex(_polyline.nVertex - 1).Y
        For i = 0 To svDataSource.RegionInfoList.Count - 1
            r = svDataSource.RegionInfoList(i)
            For j = 0 To r.PolygonList.Count - 1
                aPolyline = r.PolygonList(j)
                For k = 0 To aPolyline.nVertex - 1
                    If aPolyline.pVertex(k).X = rx AndAlso aPolyline.pVertex(k).Y = ry Then
                        aPolyline.DeletePoint(k)
                        Exit For
                    End If
                Next
            Next
        Next
    End Sub
    ''' <summary>
    ''' Inserts (x0,y0) at index i+1 after the first segment i to i+1 that Geometry.isPointInALine2D
    ''' accepts, so at most one point is added. Nothing happens when (x0,y0) equals (fx,fy) or no
    ''' segment matches.
    ''' </summary>
    Public Sub InsertFluxSectionPoint(svDataSource As SYMENIAFrontEndModelSource, ByRef aPolyline As OneRegionPolygon, fx As Double, fy As Double, x0 As Double, y0 As Double)
        'dividing the flux section line by inserting point (x0,y0) to
        'distinguish between regions inside/outside + and - flux values.
        If fx = x0 AndAlso fy = y0 Then Exit Sub
        Dim aX As Double, aY As Double, nX As Double, nY As Double
        For i As Integer = 0 To aPolyline.nVertex - 2
            aX = aPolyline.pVertex(i).X
            aY = aPolyline.pVertex(i).Y
            nX = aPolyline.pVertex(i + 1).X
            nY = aPolyline.pVertex(i + 1).Y

            If Geometry.isPointInALine2D(x0, y0, aX, aY, nX, nY) Then
                'insert flux section point to the polyline
                aPolyline.InsertPoint(svDataSource, i + 1, x0, y0)
                Exit Sub
            End If
        Next

    End Sub
    ''' <summary>
    ''' Hides the line and label and turns on auto adjustment, so the update below repositions the
    ''' line. The caption is then forced to "NP", replacing any caption the update set.
    ''' FluxSectionLabelID must resolve in ArtTexts.
    ''' </summary>
    Public Sub Reset_NetPercolation(svDataSource As SYMENIAFrontEndModelSource)
        ShowFluxSectionLine = False
        ShowFluxSectionLabel = False
        AutoAdjustNetPercolation = True
        UpdateNetPercolationCoordinate(svDataSource)
        svDataSource.ArtWorks.ArtTexts.ItemByKey(FluxSectionLabelID).Caption = "NP"
    End Sub
    Public Sub UpdateNetPercolationCoordinate(svDataSource As SYMENIAFrontEndModelSource)
        ' Other system types, or auto adjustment switched off, leave everything unchanged, as does
        ' GetEdge returning False. On success GetEdge supplies the height y.
        If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso AutoAdjustNetPercolation Then
            Dim y As Double
            If Geometry.GetEdge(svDataSource, False, False, True, y) Then
                ' A missing or too-short polyline is rebuilt with two points spanning center ±
                ' width/2. For example, center 5 and width 2 give X values of 4 and 6.
                If Polyline Is Nothing OrElse Polyline.nVertex < 2 Then
                    '#95, for backward compatibility
                    Polyline = New OneRegionPolygon(svDataSource)
                    Polyline.nVertex = 2
                    Dim tmpVertex(Polyline.nVertex - 1) As OneRegionPoint
                    Dim p1, p2 As New OneRegionPoint(svDataSource)

                    tmpVertex(0) = p1
                    tmpVertex(1) = p2

                    Polyline.pVertex = tmpVertex
                    Polyline.pVertex(0).X = Math.Round(svDataSource.GetCenter1D() - svDataSource.GetWidth1D() / 2, 9)
                    Polyline.pVertex(1).X = Math.Round(svDataSource.GetCenter1D() + svDataSource.GetWidth1D() / 2, 9)
                End If
                ' Only the first two vertices are moved; setting both to y makes the line
                ' horizontal at the edge height.
                Polyline.pVertex(0).Y = y
                Polyline.pVertex(1).Y = y

                Dim art As CADArtText = svDataSource.ArtWorks.ArtTexts.ItemByKey(FluxSectionLabelID)
                ' An empty caption is treated as a new label, which is placed at the right end and
                ' named by GetFluxName. Otherwise only its Y follows the line, and its X and
                ' caption are kept.
                If art.Caption = "" Then
                    art.Point.X = Math.Round(svDataSource.GetCenter1D() + svDataSource.GetWidth1D() / 2, 9)
                    art.Point.Y = y
                    art.Caption = GetFluxName()
                Else
                    art.Point.Y = y
                End If
            End If
        End If
    End Sub
    Public Function ShowFluxSectionForCurrentStage(svDataSource As SYMENIAFrontEndModelSource) As Boolean
        ' Only SYS_SYMENIA models are filtered by stage; lines with fewer than two vertices are
        ' always shown.
        If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            Return True
        End If
        Dim aRegionPoly = Polyline()
        Dim pVertex = aRegionPoly.pVertex
        Dim xmin As Double, ymin As Double, xmax As Double, ymax As Double
        ' The boundary's Y limits are used below to tell whether the first vertex lies on the
        ' bottom or top edge.
        svDataSource.GetTrueModelBoundary(xmin, xmax, ymin, ymax, True)
        If aRegionPoly.nVertex >= 2 Then
            Dim nRegionIndex As Integer
            Geometry.PointInsideRegions(GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V, svDataSource.RegionInfoList, pVertex(0).X, pVertex(0).Y, nRegionIndex)
            ' A start point outside every region hides the section.
            If nRegionIndex = -1 Then
                Return False
            Else
                ' The tolerance is 0.0005. When the first vertex is not that close to ymin or
                ' ymax, the region index is reduced by one before the stage check. For example,
                ' with ymin 0, ymax 10 and y 4 it is decremented.
                If Math.Abs(pVertex(0).Y - ymin) >= 5 / 10000 AndAlso
                    Math.Abs(pVertex(0).Y - ymax) >= 5 / 10000 Then
                    nRegionIndex -= 1
                End If
                ' The region index is checked with -1 for the two remaining arguments.
                Return GeneralCode.RegionStageIncluded(svDataSource, nRegionIndex, -1, -1)

            End If
        End If
        Return True
    End Function
End Class
End Namespace
