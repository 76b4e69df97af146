' Stores the parameters of a cross-section profile and builds its surface lines, either from a
' predefined template or from user-drawn polylines. UpdatePredefinedTemplate turns width, side
' heights and side angles into one polyline. UpdateCustomTemplate takes the lines in _surfaceLines
' and shifts them to the origin. It then splits them into pieces that run one way in X, cuts out
' vertical steps, sorts each piece by X, places the control point, and stores IsGood's verdict in
' ErrorMessage. Property setters and the NeedsSaving, MarkAsSaved and Validate overrides keep the
' base class's save state in step, and these calls also reach the two control-point vectors.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAEntities
<Serializable> Public Class CrossSection
    Inherits EntityBase

    Public Const TypeName As String = "Cross Section"
    Public Const TypeNamePlural As String = "Cross Sections"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal key As Integer, ByVal name As String)
        MyBase.New(key, name)
    End Sub

    ''' <summary>
    ''' Starts from an empty instance and lets MemberCopy fill in both the base-class state and
    ''' every field of this class.
    ''' </summary>
    Public Overrides Function Clone() As EntityBase
        Dim entity As New CrossSection()
        entity.MemberCopy(Me)
        Return entity
    End Function

    ''' <summary>
    ''' The ReferenceEquals guard matters because the lists below are cleared before the source is
    ''' read; copying onto itself would empty its own surface lines and keys. CType throws if the
    ''' argument is not a CrossSection. _errorMessage is not carried over, so the target's
    ''' ErrorMessage keeps its own value until an Update method runs.
    ''' </summary>
    Public Overrides Sub MemberCopy(entity As EntityBase)
        If Not ReferenceEquals(Me, entity) Then
            MyBase.MemberCopy(entity)

            Dim t As CrossSection = CType(entity, CrossSection)
            _template = t._template
            _useCustomControlPoint = t._useCustomControlPoint
            _customControlPoint = New Vector3d(t._customControlPoint)
            _customControlRelative = New Vector2d(t._customControlRelative)
            _width = t._width
            _leftheight = t._leftheight
            _rightheight = t._rightheight
            _leftangle = t._leftangle
            _rightangle = t._rightangle
            _offsetX = t._offsetX
            _offsetY = t._offsetY

            ' Clearing first makes the target's lines replace its old ones instead of being
            ' appended to them; a source list of Nothing leaves the target with an empty list.
            _surfaceLines.Clear()
            If t._surfaceLines IsNot Nothing Then
                For Each surfaceLine As Polygon2d In t._surfaceLines
                    _surfaceLines.Add(New Polygon2d(surfaceLine))
                Next
            End If
            _surfaceControlPoint = New Vector2d(t._surfaceControlPoint)

            ' Keys are added one by one into the target's own list, so later edits to either list
            ' do not show up in the other.
            _selectedSurfaceKeys.Clear()
            If t.SelectedSurfaceKeys IsNot Nothing Then
                For Each key As Integer In t.SelectedSurfaceKeys
                    _selectedSurfaceKeys.Add(key)
                Next
            End If
            _surfacePlane = t._surfacePlane
            t = Nothing
        End If
    End Sub

    Public Overrides ReadOnly Property EntityTypeName() As String
        Get
            Return TypeName
        End Get
    End Property

    Public Overrides ReadOnly Property EntityTypeNamePlural() As String
        Get
            Return TypeNamePlural
        End Get
    End Property

    <Serializable>
    Public Enum GEOMETRY_TEMPLATE
        CUSTOM
        RECTANGLE_4
        RECTANGLE_8
        OCTAGON_MIDPOINT_FLAT
        OCTAGON_MIDPOINT_POINT
        DODECAHEDRON
        TRIACONTAKAIHEXAGON
        HALF_OCTAGON_POINT
        HALF_DODECAHEDRON
        HALF_TRIACONTAKAIHEXAGON
        LINE
        LINE_WITH_MIDPOINT
        PIT
        PIT_CLOSED
        ROAD
        ROAD_CLOSED
        NONE
    End Enum

    ''' <summary>
    ''' A new cross-section defaults to the ROAD template, so UpdatePredefinedTemplate builds a road
    ''' profile unless Template is changed.
    ''' </summary>
    Private _template As GEOMETRY_TEMPLATE = GEOMETRY_TEMPLATE.ROAD

    <System.Xml.Serialization.XmlAttribute()>
    Public Property Template As GEOMETRY_TEMPLATE
        Get
            Return _template
        End Get
        Set(value As GEOMETRY_TEMPLATE)
            ' Save state is only flagged on a real change, so assigning the same template again
            ' does not make the entity dirty.
            If _template <> value Then
                _template = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _useCustomControlPoint As Boolean = False
    <System.Xml.Serialization.XmlAttribute()>
    Public Property UseCustomControlPoint As Boolean
        Get
            Return _useCustomControlPoint
        End Get
        Set(value As Boolean)
            If _useCustomControlPoint <> value Then
                _useCustomControlPoint = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the scalar setters, this setter flags the entity on every assignment. Later edits to
    ''' the vector's own values are picked up through the vector's NeedsSaving, which this class's
    ''' NeedsSaving checks.
    ''' </summary>
    Private _customControlPoint As New Vector3d
    Public Property CustomControlPoint As Vector3d
        Get
            Return _customControlPoint
        End Get
        Set(value As Vector3d)
            _customControlPoint = value
            MarkAsNeedingSaving()
        End Set
    End Property
    ''' <summary>
    ''' Holds percentages of the custom-line bounding box, which UpdateCustomTemplate divides by
    ''' 100. The default (50, 100) puts the control point at the horizontal middle and top edge of
    ''' the box.
    ''' </summary>
    Private _customControlRelative As New Vector2d(50, 100)
    Public Property CustomControlRelative As Vector2d
        Get
            Return _customControlRelative
        End Get
        Set(value As Vector2d)
            _customControlRelative = value
            MarkAsNeedingSaving()
        End Set
    End Property
    ''' <summary>
    ''' Used as the bottom or top width in the PIT and ROAD templates and as the full length in the
    ''' LINE templates.
    ''' </summary>
    Private _width As Double = 1
    <System.Xml.Serialization.XmlAttribute()>
    Public Property Width As Double
        Get
            Return _width
        End Get
        Set(value As Double)
            If _width <> value Then
                _width = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _leftheight As Double = 1
    <System.Xml.Serialization.XmlAttribute()>
    Public Property LeftHeight As Double
        Get
            Return _leftheight
        End Get
        Set(value As Double)
            If _leftheight <> value Then
                _leftheight = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _rightheight As Double = 1
    <System.Xml.Serialization.XmlAttribute()>
    Public Property RightHeight As Double
        Get
            Return _rightheight
        End Get
        Set(value As Double)
            If _rightheight <> value Then
                _rightheight = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held in degrees; UpdatePredefinedTemplate converts it with PI/180 before taking sine and
    ''' cosine.
    ''' </summary>
    Private _leftangle As Double = 60
    <System.Xml.Serialization.XmlAttribute()>
    Public Property LeftAngle As Double
        Get
            Return _leftangle
        End Get
        Set(value As Double)
            If _leftangle <> value Then
                _leftangle = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _rightangle As Double = 60
    <System.Xml.Serialization.XmlAttribute()>
    Public Property RightAngle As Double
        Get
            Return _rightangle
        End Get
        Set(value As Double)
            If _rightangle <> value Then
                _rightangle = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property
    Private _offsetX As Double = 0
    <System.Xml.Serialization.XmlAttribute()>
    Public Property OffsetX As Double
        Get
            Return _offsetX
        End Get
        Set(value As Double)
            If _offsetX <> value Then
                _offsetX = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    Private _offsetY As Double = 0
    <System.Xml.Serialization.XmlAttribute()>
    Public Property OffsetY As Double
        Get
            Return _offsetY
        End Get
        Set(value As Double)
            If _offsetY <> value Then
                _offsetY = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Keys of the other entities this cross-section refers to; UpdateReferencingMap reports them.
    ''' Adding to the returned list in place does not call MarkAsNeedingSaving, only replacing the
    ''' whole list does.
    ''' </summary>
    Private _selectedSurfaceKeys As New List(Of Integer)
    Public Property SelectedSurfaceKeys As List(Of Integer)
        Get
            Return _selectedSurfaceKeys
        End Get
        Set(value As List(Of Integer))
            _selectedSurfaceKeys = value
            MarkAsNeedingSaving()
        End Set
    End Property

    ''' <summary>
    ''' Excluded from XML serialization. Both Update methods rebuild it, and UpdateCustomTemplate
    ''' also reads it as its input, so calling that method changes the lines the caller supplied.
    ''' </summary>
    Private _surfaceLines As New List(Of Polygon2d)
    <Xml.Serialization.XmlIgnore>
    Public Property SurfaceLines As List(Of Polygon2d)
        Get
            Return _surfaceLines
        End Get
        Set(value As List(Of Polygon2d))
            _surfaceLines = value
            MarkAsNeedingSaving()
        End Set
    End Property
    Private _surfacePlane As VIEW_MODE = VIEW_MODE.XY_2D
    <System.Xml.Serialization.XmlIgnore>
    Public Property SurfacePlane As VIEW_MODE
        Get
            Return _surfacePlane
        End Get
        Set(value As VIEW_MODE)
            If _surfacePlane <> value Then
                _surfacePlane = value
                MarkAsNeedingSaving()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set only by UpdateCustomTemplate; UpdatePredefinedTemplate leaves it at whatever it last
    ''' held.
    ''' </summary>
    Private _surfaceControlPoint As New Vector2d()
    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property SurfaceControlPoint As Vector2d
        Get
            Return _surfaceControlPoint
        End Get
    End Property


    ''' <summary>
    ''' Nothing means the last custom update found no problem, or that no check has run since the
    ''' last predefined update.
    ''' </summary>
    Private _errorMessage As String = Nothing
    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
    End Property

    ''' <summary>
    ''' Builds a reverse index from a referenced key to the keys of the entities that refer to it.
    ''' For each selected surface key it creates the list on first use or appends to it. A key
    ''' listed twice in _selectedSurfaceKeys adds this entity's key twice.
    ''' </summary>
    Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
        For Each key As Integer In _selectedSurfaceKeys
            If Not referencingMap.ContainsKey(key) Then
                referencingMap.Add(key, New List(Of Integer) From {Me.Key})
            Else
                referencingMap.Item(key).Add(Me.Key)
            End If
        Next
        MyBase.UpdateReferencingMap(referencingMap)
    End Sub

    ''' <summary>
    ''' Rounds the template parameters and every surface-line vertex in place. The two control-point
    ''' vectors are not rounded here.
    ''' </summary>
    Public Overrides Sub Round(ByVal decimalPlaces As Integer)
        MyBase.Round(decimalPlaces)
        _width = Math.Round(_width, decimalPlaces)
        _leftheight = Math.Round(_leftheight, decimalPlaces)
        _rightheight = Math.Round(_rightheight, decimalPlaces)
        _leftangle = Math.Round(_leftangle, decimalPlaces)
        _rightangle = Math.Round(_rightangle, decimalPlaces)
        _offsetX = Math.Round(_offsetX, decimalPlaces)
        _offsetY = Math.Round(_offsetY, decimalPlaces)

        For Each line As Polygon2d In _surfaceLines
            line.Round(decimalPlaces)
        Next
    End Sub

    ''' <summary>
    ''' The control-point vectors track their own changes, so either of them being dirty makes the
    ''' whole entity need saving even if the base flag is clear.
    ''' </summary>
    Public Overrides Function NeedsSaving() As Boolean
        If _customControlPoint.NeedsSaving Then
            Return True
        ElseIf _customControlRelative.NeedsSaving Then
            Return True
        Else
            Return MyBase.NeedsSaving()
        End If
    End Function

    ''' <summary>
    ''' Clears the dirty state of both control vectors before the base state, matching the checks in
    ''' NeedsSaving.
    ''' </summary>
    Public Overrides Sub MarkAsSaved()
        _customControlPoint.MarkAsSaved()
        _customControlRelative.MarkAsSaved()
        MyBase.MarkAsSaved()
    End Sub

    Public Overrides Sub Validate()
        _customControlPoint.Validate()
        _customControlRelative.Validate()
        MyBase.Validate()
    End Sub

    ''' <summary>
    ''' Must be called after SurfaceLines has been filled with the user's polylines. Afterwards the
    ''' lines are split, X-sorted pieces, SurfaceControlPoint is set and ErrorMessage holds the
    ''' validation result.
    ''' </summary>
    Public Sub UpdateCustomTemplate()
        'Find the minimum point
        Dim minvertexX As Double = Double.MaxValue
        Dim minvertexY As Double = Double.MaxValue

        ' With no surface lines, both minima stay at Double.MaxValue and the shift loop below runs
        ' zero times.
        For i = 0 To _surfaceLines.Count - 1
            Dim polyline As Polygon2d = _surfaceLines.Item(i)
            For j = 0 To polyline.Count - 1
                If polyline(j).X < minvertexX Then
                    minvertexX = polyline(j).X
                End If
                If polyline(j).Y < minvertexY Then
                    minvertexY = polyline(j).Y
                End If
            Next
        Next
        ' Moves the geometry so that the smallest X and the smallest Y both become 0. For example,
        ' vertices (5,2) and (7,3) become (0,0) and (2,1).
        For i = 0 To _surfaceLines.Count - 1
            Dim polyline As Polygon2d = _surfaceLines.Item(i)
            For j = 0 To polyline.Count - 1
                polyline(j).X -= minvertexX
                polyline(j).Y -= minvertexY
            Next
            _surfaceLines(i) = polyline
        Next

        'Separate lines' vertexes increasing by x and decreasing by x
        Dim newline1 As New List(Of Polygon3d)
        ' For a closed polyline whose first and last vertices are equal, the vertex list is
        ' rotated so that it starts and ends at the vertex with the smallest X. For example,
        ' [A,B,C,D,A] with its minimum at C (pos 2) becomes [A,B,C,D,A,B,C] after AddRange, then
        ' [C,D,A,B,C] after RemoveRange. Open lines and lines already starting at their minimum
        ' are left as they are.
        For i = 0 To _surfaceLines.Count - 1
            Dim newline As New Polygon3d(_surfaceLines.Item(i))
            Dim pos As Integer = _surfaceLines.Item(i).WhereMinimizedIndex(Function(p) p.X)
            If pos > 0 Then
                If newline.First = newline.Last Then
                    newline.AddRange(newline.GetRange(1, pos))
                    newline.RemoveRange(0, pos)
                End If
            End If
            ' Starting in increasing mode, the line is broken into runs whose X only rises or only
            ' falls. Neighbouring runs share the vertex where the direction turns.
            newline1.AddRange(SeperatePolyline(newline, True))
        Next

        'Make every vertex has the same X
        Dim newline2 As New List(Of Polygon3d)
        ' Each X-monotonic piece is cut wherever two neighbouring vertices have nearly the same X,
        ' which removes vertical segments. The piece is copied into a new Polygon3d first because
        ' VerticalCutPolyline empties the list it is given.
        For i = 0 To newline1.Count - 1
            Dim newline As New Polygon3d(newline1.Item(i))
            newline2.AddRange(VerticalCutPolyline(newline))
        Next

        newline1 = New List(Of Polygon3d)(newline2)

        ' The pieces are converted back to 2D, and their bounding box is collected for the
        ' relative control point. SortByX turns pieces that ran right-to-left into increasing
        ' order, which IsGood requires.
        Dim bb As New BoundingBox2d()
        _surfaceLines.Clear()
        For i = 0 To newline1.Count - 1
            Dim poly As New Polygon2d
            For j = 0 To newline1(i).Count - 1
                Dim x As Double = newline1(i)(j).X
                Dim y As Double = newline1(i)(j).Y
                poly.Add(New Vector2d(x, y))
                bb.Combine(x, y)
            Next
            poly.SortByX()
            _surfaceLines.Add(poly)
        Next

        ' When no custom point is used, the relative percentages are applied to the box. For
        ' example, a box from (0,0) to (10,4) with the default (50,100) gives a control point of
        ' (5,4).
        If _useCustomControlPoint Then
            _surfaceControlPoint.X = _customControlPoint.X
            _surfaceControlPoint.Y = _customControlPoint.Y
        Else
            _surfaceControlPoint.X = bb.MinX + bb.DeltaX * _customControlRelative.X / 100
            _surfaceControlPoint.Y = bb.MinY + bb.DeltaY * _customControlRelative.Y / 100
        End If

        _errorMessage = IsGood(_surfaceLines)
    End Sub

    ''' <summary>
    ''' Splits a line at every segment whose two ends lie within half of General.POW10M(3) of each
    ''' other in X, dropping that near-vertical segment. For example, X values 0, 2, 2, 5 give two
    ''' pieces, 0–2 and 2–5. The list passed in is emptied as it is used up.
    ''' </summary>
    Private Function VerticalCutPolyline(ByVal aLine As Polygon3d) As List(Of Polygon3d)
        Dim nLine As List(Of Polygon3d) = New List(Of Polygon3d)
        If aLine Is Nothing Then
            Return nLine
        ElseIf aLine.Count = 0 Then
            Return nLine
        Else
            Dim aSubLine As New Polygon3d
            Dim maxDiff As Double = 0.5 * General.POW10M(3)
            ' Near-vertical segments at the very start and end are trimmed away first, so the scan
            ' below never has to split at vertex 0.
            While aLine.Count > 1 AndAlso
                  Math.Abs(aLine(0).X - aLine(1).X) < maxDiff
                aLine.RemoveAt(0)
            End While
            While aLine.Count > 1 AndAlso
                  Math.Abs(aLine(aLine.Count - 2).X - aLine(aLine.Count - 1).X) < maxDiff
                aLine.RemoveAt(aLine.Count - 1)
            End While
            For i = 0 To aLine.Count - 1
                If aLine.Count = 0 Then
                    Exit For
                ElseIf i = aLine.Count - 1 Then
                    aSubLine.Add(New Vector3d(aLine(i)))
                    aLine.Clear()
                    nLine.Add(aSubLine)
                    Exit For
                ElseIf Math.Abs(aLine(i).X - aLine(i + 1).X) < maxDiff Then
                    If i > 0 Then
                        aSubLine.Add(New Vector3d(aLine(i)))
                        nLine.Add(aSubLine)
                        aLine.RemoveRange(0, aSubLine.Count)
                        nLine.AddRange(VerticalCutPolyline(aLine))
                    End If
                Else
                    aSubLine.Add(New Vector3d(aLine(i)))
                End If
            Next
            Return nLine
        End If
    End Function

    ''' <summary>
    ''' Recursively breaks a line into runs that are monotonic in X, switching between rising and
    ''' falling each time the direction turns. For example, X values 0, 3, 1 give [0,3] and [3,1].
    ''' Equal neighbouring X values stay in the current run. The input list is used up as the pieces
    ''' are taken.
    ''' </summary>
    Private Function SeperatePolyline(ByVal aLine As Polygon3d, ByVal isIncreaseX As Boolean) As List(Of Polygon3d)
        Dim nLine As List(Of Polygon3d) = New List(Of Polygon3d)
        If aLine Is Nothing Then
            Return nLine
        ElseIf aLine.Count = 0 Then
            Return nLine
        Else
            Dim aSubLine As New Polygon3d
            If isIncreaseX Then
                For i = 0 To aLine.Count - 1
                    If aLine.Count = 0 Then
                        Exit For
                    ElseIf i = aLine.Count - 1 Then
                        aSubLine.Add(New Vector3d(aLine(i)))
                        aLine.Clear()
                        nLine.Add(aSubLine)
                    ElseIf aLine(i).X > aLine(i + 1).X Then
                        If aSubLine.Count > 0 Then
                            aSubLine.Add(New Vector3d(aLine(i)))
                            nLine.Add(aSubLine)
                            aLine.RemoveRange(0, aSubLine.Count - 1)
                        End If
                        nLine.AddRange(SeperatePolyline(aLine, False))
                    Else
                        aSubLine.Add(New Vector3d(aLine(i)))
                    End If
                Next
            Else
                For i = 0 To aLine.Count - 1
                    If aLine.Count = 0 Then
                        Exit For
                    ElseIf i = aLine.Count - 1 Then
                        aSubLine.Add(New Vector3d(aLine(i)))
                        aLine.Clear()
                        nLine.Add(aSubLine)
                    ElseIf aLine(i).X < aLine(i + 1).X Then
                        If aSubLine.Count > 0 Then
                            aSubLine.Add(New Vector3d(aLine(i)))
                            nLine.Add(aSubLine)
                            aLine.RemoveRange(0, aSubLine.Count - 1)
                        End If
                        nLine.AddRange(SeperatePolyline(aLine, True))
                    Else
                        aSubLine.Add(New Vector3d(aLine(i)))
                    End If
                Next
            End If
            Return nLine
        End If
    End Function

    ''' <summary>
    ''' Returns a user-facing error message for the first problem found, or Nothing if the lines
    ''' pass every check. Line numbers in the messages are 1-based. Vertex matching here uses exact
    ''' equality, with no tolerance.
    ''' </summary>
    Private Function IsGood(SurfaceLine As List(Of Polygon2d)) As String
        If SurfaceLine Is Nothing Then
            Return Nothing
        ElseIf SurfaceLine.Count = 0 Then
            Return Nothing
        End If

        ' firstX ends up as the smallest first-vertex X among all lines, and lastX as the largest
        ' last-vertex X. Together they mark the full horizontal extent of the section.
        Dim firstX As Double = Double.MaxValue
        Dim lastX As Double = Double.MinValue
        For Each line In SurfaceLine
            For i = 0 To line.Count - 1
                If line.Count > 0 AndAlso firstX > line(0).X Then
                    firstX = line(0).X
                End If
                If line.Count > 0 AndAlso lastX < line(line.Count - 1).X Then
                    lastX = line(line.Count - 1).X
                End If
            Next
        Next

        For i = 0 To SurfaceLine.Count - 1
            Dim polyline As Polygon2d = SurfaceLine(i)
            If polyline.Count < 2 Then
                Return "Cross-section """ & Name & """: line " & i + 1 & " has not been defined yet"
            End If
            For j = 0 To polyline.Count - 2
                If polyline(j).X >= polyline(j + 1).X Then
                    Return "Cross-section """ & Name & """: line " & i + 1 & " coordinates must be in increasing order"
                End If
            Next

            Dim startLine As Integer = -1
            Dim startVertex As Integer = -1
            Dim endLine As Integer = -1
            Dim endVertex As Integer = -1
            If polyline(0).X > firstX Then
                If i > 0 Then
                    For vertex = 0 To SurfaceLine(i - 1).Count - 1
                        If SurfaceLine(i - 1)(vertex).X = polyline(0).X AndAlso SurfaceLine(i - 1)(vertex).Y = polyline(0).Y Then
                            startLine = i - 1
                            startVertex = vertex
                            Exit For
                        End If
                    Next
                End If
                If i < SurfaceLine.Count - 1 AndAlso startVertex = -1 Then
                    For vertex = 0 To SurfaceLine(i + 1).Count - 1
                        If SurfaceLine(i + 1)(vertex).X = polyline(0).X AndAlso SurfaceLine(i + 1)(vertex).Y = polyline(0).Y Then
                            startLine = i + 1
                            startVertex = vertex
                            Exit For
                        End If
                    Next
                End If
                If startVertex = -1 Then
                    Return "Cross-section """ & Name & """: line " & i + 1 & " is incomplete"
                End If
            End If

            ' The same joining rule applies to the right end: a line ending before lastX must end
            ' on a vertex of a neighbouring line.
            If polyline(polyline.Count - 1).X < lastX Then
                If i > 0 Then
                    For vertex = 0 To SurfaceLine(i - 1).Count - 1
                        If SurfaceLine(i - 1)(vertex).X = polyline(polyline.Count - 1).X AndAlso SurfaceLine(i - 1)(vertex).Y = polyline(polyline.Count - 1).Y Then
                            endLine = i - 1
                            endVertex = vertex
                            Exit For
                        End If
                    Next
                End If
                If i < SurfaceLine.Count - 1 AndAlso endVertex = -1 Then
                    For vertex = 0 To SurfaceLine(i + 1).Count - 1
                        If SurfaceLine(i + 1)(vertex).X = polyline(polyline.Count - 1).X AndAlso SurfaceLine(i + 1)(vertex).Y = polyline(polyline.Count - 1).Y Then
                            endLine = i + 1
                            endVertex = vertex
                            Exit For
                        End If
                    Next
                End If
                If endVertex = -1 Then
                    Return "Cross-section """ & Name & """: line " & i + 1 & " is incomplete"
                End If
            End If

        Next

        ' The overlap check runs only after every line has passed the ordering and joining checks.
        If IsLineLineIntersection(SurfaceLine) Then
            Return "Cross-section """ & Name & """: 2 line segments are overlapped"
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True when a segment of one line crosses a segment of a later line. Segments of the
    ''' same line are never compared with each other.
    ''' </summary>
    Private Function IsLineLineIntersection(SurfaceLines As List(Of Polygon2d)) As Boolean
        ' Each segment's bounding box is padded by General.POW10M(3) in X and Y and computed once.
        ' Only pairs whose boxes touch go on to the exact intersection test.
        Dim fBBs As New List(Of List(Of BoundingBox2d))
        For i = 0 To SurfaceLines.Count - 1
            Dim fLine As Polygon2d = SurfaceLines(i)
            fBBs.Add(New List(Of BoundingBox2d))
            For j = 0 To fLine.Count - 2
                Dim p0 = fLine(j)
                Dim p1 = fLine(j + 1)
                Dim BB As New BoundingBox2d
                BB.Combine(p0)
                BB.Combine(p1)
                BB.ExpandBy(General.POW10M(3), General.POW10M(3))
                fBBs.Last.Add(BB)
            Next
        Next

        For i = 0 To SurfaceLines.Count - 2
            Dim fLine As Polygon2d = SurfaceLines(i)
            For j = 0 To fLine.Count - 2
                Dim p0 = fLine(j)
                Dim p1 = fLine(j + 1)
                For ii = i + 1 To SurfaceLines.Count - 1
                    Dim sLine As Polygon2d = SurfaceLines(ii)
                    For jj = 0 To sLine.Count - 2
                        Dim sp0 = sLine(jj)
                        Dim sp1 = sLine(jj + 1)

                        If fBBs(i)(j).IntersectsBoundingBox(fBBs(ii)(jj)) Then
                            ' Segments that share an endpoint, checked with EquivalentTo at 3, are
                            ' where lines legitimately join, so they are not counted as overlaps.
                            If Not p0.EquivalentTo(sp0, 3) AndAlso Not p0.EquivalentTo(sp1, 3) AndAlso Not p1.EquivalentTo(sp0, 3) AndAlso Not p1.EquivalentTo(sp1, 3) Then
                                Dim x As Double
                                Dim y As Double
                                Dim ax As Boolean = False
                                ' The test uses a tolerance of 0.0044. Only an intersection
                                ' reported with ax left False counts as an overlap.
                                If SYMENIAUtilities.Geometry.LineLine2DIntersected(p0.X, p0.Y, p1.X, p1.Y, sp0.X, sp0.Y, sp1.X, sp1.Y, x, y, ax, 0.0044) Then
                                    If Not ax Then
                                        Return True
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds, for each line, a full-width version that borrows the neighbouring line's vertices
    ''' left of its starting join and right of its ending join. It also gathers in jp the distinct X
    ''' values of the join points. It expects lines that have passed IsGood: a line with no vertices
    ''' or an unmatched end throws.
    ''' </summary>
    Private Sub GetFullSurfaceLines(SurfaceLine As List(Of Polygon2d), ByRef fsl As List(Of Polygon2d), ByRef jp As List(Of Double))
        ' The ByRef outputs are created when Nothing and otherwise cleared, so a caller can reuse
        ' its lists between calls.
        If fsl Is Nothing Then
            fsl = New List(Of Polygon2d)
        Else
            fsl.Clear()
        End If

        If jp Is Nothing Then
            jp = New List(Of Double)
        Else
            jp.Clear()
        End If

        Dim firstX As Double = Double.MaxValue
        Dim lastX As Double = Double.MinValue
        For k = 0 To SurfaceLine.Count - 1
            If firstX > SurfaceLine(k)(0).X Then
                firstX = SurfaceLine(k)(0).X
            End If
            If lastX < SurfaceLine(k)(SurfaceLine(k).Count - 1).X Then
                lastX = SurfaceLine(k)(SurfaceLine(k).Count - 1).X
            End If
        Next

        For k = 0 To SurfaceLine.Count - 1
            Dim startLine As Integer = -1
            Dim startVertex As Integer = -1
            Dim endLine As Integer = -1
            Dim endVertex As Integer = -1

            If SurfaceLine(k)(0).X > firstX Then
                If k > 0 Then
                    For m = 0 To SurfaceLine(k - 1).Count - 1
                        If SurfaceLine(k - 1)(m).X = SurfaceLine(k)(0).X AndAlso SurfaceLine(k - 1)(m).Y = SurfaceLine(k)(0).Y Then
                            startLine = k - 1
                            startVertex = m
                            Exit For
                        End If
                    Next
                End If
                If k < SurfaceLine.Count - 1 AndAlso startVertex = -1 Then
                    For m = 0 To SurfaceLine(k + 1).Count - 1
                        If SurfaceLine(k + 1)(m).X = SurfaceLine(k)(0).X AndAlso SurfaceLine(k + 1)(m).Y = SurfaceLine(k)(0).Y Then
                            startLine = k + 1
                            startVertex = m
                            Exit For
                        End If
                    Next
                End If
                If startVertex = -1 Then
                    Throw New IndexOutOfRangeException("Data integrity error")
                End If
            End If

            If SurfaceLine(k)(SurfaceLine(k).Count - 1).X < lastX Then
                If k > 0 Then
                    For m = 0 To SurfaceLine(k - 1).Count - 1
                        If SurfaceLine(k - 1)(m).X = SurfaceLine(k)(SurfaceLine(k).Count - 1).X AndAlso SurfaceLine(k - 1)(m).Y = SurfaceLine(k)(SurfaceLine(k).Count - 1).Y Then
                            endLine = k - 1
                            endVertex = m
                            Exit For
                        End If
                    Next
                End If
                If k < SurfaceLine.Count - 1 AndAlso endVertex = -1 Then
                    For m = 0 To SurfaceLine(k + 1).Count - 1
                        If SurfaceLine(k + 1)(m).X = SurfaceLine(k)(SurfaceLine(k).Count - 1).X AndAlso SurfaceLine(k + 1)(m).Y = SurfaceLine(k)(SurfaceLine(k).Count - 1).Y Then
                            endLine = k + 1
                            endVertex = m
                            Exit For
                        End If
                    Next
                End If
                If endVertex = -1 Then
                    Throw New IndexOutOfRangeException("Data integrity error")
                End If
            End If

            fsl.Add(New Polygon2d)

            If startLine <> -1 AndAlso startVertex <> -1 Then
                ' Only vertices before the join are copied, because the join vertex itself is the
                ' first vertex of line k and is added next.
                For j = 0 To startVertex - 1
                    fsl(fsl.Count - 1).Add(SurfaceLine(startLine)(j))
                Next
                Dim v = SurfaceLine(startLine)(startVertex)
                If Not jp.Contains(v.X) Then
                    jp.Add(v.X)
                End If
                v = Nothing
            End If

            For j = 0 To SurfaceLine(k).Count - 1
                fsl(fsl.Count - 1).Add(SurfaceLine(k)(j))
                ' An inner vertex shared with the previous line counts as a join only where the
                ' two lines branch apart. That means the neighbouring vertices on either side
                ' differ, so stretches where the lines run together add nothing to jp.
                If k > 0 AndAlso j > 0 AndAlso j < SurfaceLine(k).Count - 1 Then
                    For m = 1 To SurfaceLine(k - 1).Count - 2
                        If SurfaceLine(k - 1)(m).X = SurfaceLine(k)(j).X AndAlso SurfaceLine(k - 1)(m).Y = SurfaceLine(k)(j).Y Then
                            If SurfaceLine(k - 1)(m - 1).X <> SurfaceLine(k)(j - 1).X OrElse SurfaceLine(k - 1)(m - 1).Y <> SurfaceLine(k)(j - 1).Y OrElse SurfaceLine(k - 1)(m + 1).X <> SurfaceLine(k)(j + 1).X OrElse SurfaceLine(k - 1)(m + 1).Y <> SurfaceLine(k)(j + 1).Y Then
                                Dim v = SurfaceLine(k)(j)
                                If Not jp.Contains(v.X) Then
                                    jp.Add(v.X)
                                End If
                                v = Nothing
                            End If
                        End If
                    Next
                End If
            Next

            If endLine <> -1 AndAlso endVertex <> -1 Then
                ' The copy starts after the join vertex, which is already the last vertex of line
                ' k, so no vertex is repeated.
                For j = endVertex + 1 To SurfaceLine(endLine).Count - 1
                    fsl(fsl.Count - 1).Add(SurfaceLine(endLine)(j))
                Next
                Dim v = SurfaceLine(endLine)(endVertex)
                If Not jp.Contains(v.X) Then
                    jp.Add(v.X)
                End If
                v = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds _surfaceLines as a single polyline from the template parameters and clears
    ''' ErrorMessage. It does not run IsGood or update SurfaceControlPoint. Any NaN among width,
    ''' angles or heights leaves the list empty. Templates without a Case below, such as CUSTOM,
    ''' RECTANGLE_4 or NONE, add one empty polyline.
    ''' </summary>
    Public Sub UpdatePredefinedTemplate()
        _errorMessage = Nothing
        _surfaceLines.Clear()

        If _template = GEOMETRY_TEMPLATE.LINE OrElse
           _template = GEOMETRY_TEMPLATE.LINE_WITH_MIDPOINT Then
            If Double.IsNaN(_width) Then
                Return
            End If
        End If

        If Double.IsNaN(_width) OrElse
           Double.IsNaN(_leftangle) OrElse
           Double.IsNaN(_leftheight) OrElse
           Double.IsNaN(_rightangle) OrElse
           Double.IsNaN(_rightheight) Then
            Return
        End If

        Dim SurfaceLine As Polygon2d = New Polygon2d
        Select Case _template
            Case GEOMETRY_TEMPLATE.LINE
                SurfaceLine.Add(New Vector2d(0, 0))
                SurfaceLine.Add(New Vector2d(_width, 0))

            Case GEOMETRY_TEMPLATE.LINE_WITH_MIDPOINT
                SurfaceLine.Add(New Vector2d(0, 0))
                SurfaceLine.Add(New Vector2d(_width / 2, 0))
                SurfaceLine.Add(New Vector2d(_width, 0))

            Case GEOMETRY_TEMPLATE.PIT,
                 GEOMETRY_TEMPLATE.PIT_CLOSED
                ' The left slope is given as a length and an angle. With the defaults (60°, height
                ' 1), h = sin 60° ≈ 0.866 and w = cos 60° = 0.5, so the pit runs (0,0.866),
                ' (0.5,0), (1.5,0) and, with matching right values, ends at (2.0,0.866).
                Dim h As Double = Math.Sin(_leftangle * Math.PI / 180) * _leftheight
                Dim w As Double = Math.Cos(_leftangle * Math.PI / 180) * _leftheight
                SurfaceLine.Add(New Vector2d(0, h))
                SurfaceLine.Add(New Vector2d(w, 0))
                SurfaceLine.Add(New Vector2d(w + _width, 0))

                h = Math.Sin(_rightangle * Math.PI / 180) * _rightheight
                w = Math.Cos(_rightangle * Math.PI / 180) * _rightheight
                SurfaceLine.Add(New Vector2d(SurfaceLine(SurfaceLine.Count - 1).X + w, h))

                ' The closed variant repeats the first point as a new vertex at the end, so the
                ' outline closes back at the top-left.
                If _template = GEOMETRY_TEMPLATE.PIT_CLOSED Then
                    SurfaceLine.Add(New Vector2d(SurfaceLine(0).X, SurfaceLine(0).Y))
                End If

            Case GEOMETRY_TEMPLATE.ROAD,
                 GEOMETRY_TEMPLATE.ROAD_CLOSED
                ' The road rises from (0,0) to a flat top at height h, then drops by the
                ' right-hand rise rh. With the defaults this gives (0,0), (0.5,0.866),
                ' (1.5,0.866), (2.0,0). If the right height or angle differs from the left, the
                ' right end does not return to Y 0.
                Dim h As Double = Math.Sin(_leftangle * Math.PI / 180) * _leftheight
                Dim w As Double = Math.Cos(_leftangle * Math.PI / 180) * _leftheight
                SurfaceLine.Add(New Vector2d(0, 0))
                SurfaceLine.Add(New Vector2d(w, h))
                SurfaceLine.Add(New Vector2d(w + _width, h))

                Dim rh As Double = Math.Sin(_rightangle * Math.PI / 180) * _rightheight
                w = Math.Cos(_rightangle * Math.PI / 180) * _rightheight
                SurfaceLine.Add(New Vector2d(SurfaceLine(SurfaceLine.Count - 1).X + w, h - rh))

                If _template = GEOMETRY_TEMPLATE.ROAD_CLOSED Then
                    SurfaceLine.Add(New Vector2d(SurfaceLine(0).X, SurfaceLine(0).Y))
                End If

        End Select

        _surfaceLines.Add(SurfaceLine)
    End Sub

End Class

End Namespace
