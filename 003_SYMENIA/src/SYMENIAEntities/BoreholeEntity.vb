Imports System.Xml.Serialization

Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Geometry.Extensions
Imports SYMENIA.CalroTec.Extensions.ConversionExtensions
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.CalroTec.Extensions.MiscExtensions
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Namespace SYMENIAEntities
    ''' <summary>
    ''' <para>
    ''' Used to represent a borehole in the SYMENIA framework. <see cref="Borehole"/> load files provide the following columns:
    ''' </para>
    ''' <list type="bullet">
    ''' <item>
    ''' <b>BOREHOLEID</b> - <description>The (unique) name of the borehole feature</description>
    ''' </item>
    ''' <item>
    ''' <b>X,Y,Z</b> - <description>The location of the top of the borehole</description>
    ''' </item>
    ''' <item>
    ''' <b>BOREHOLE</b> - <description>The name of the borehole feature; this matches the associated <b>SURVEYFILE</b> and <b>LITHOFILE</b></description>
    ''' </item>
    ''' <item>
    ''' <b>LINE</b> - <description>The line number of the row</description>
    ''' </item>
    ''' <item>
    ''' <b>LENGTH</b> - <description>The total length of the borehole feature (optional)</description>
    ''' </item>
    ''' <item>
    ''' <b>SURVEYFILE</b> - <description>The relative path to the survey file (see <see cref="BoreholeSurveyEntity"/>)</description>
    ''' </item>
    ''' <item>
    ''' <b>LITHOFILE</b> - <description>The relative path to the lithology file (see <see cref="BoreholeLithoEntity"/>)</description>
    ''' </item>
    ''' </list>
    ''' <para>
    ''' Other than the top X,Y,Z location, most properties are set too. The survey and lithology files however need to be read to populate the full data.
    ''' </para>
    ''' </summary>
    <Serializable>
    Public Class Borehole
        Inherits LoadableEntity


        Public Const TypeName As String = "Borehole"
        Public Const TypeNamePlural As String = "Boreholes"
        Public Const GeneratedLabel As String = "Generated"

        ''' <summary>
        ''' The borehole survey
        ''' </summary>
        Public Survey As List(Of PolarSegment) = Nothing

        ''' <summary>
        ''' The lithology
        ''' </summary>
        Public Lithology As List(Of LithoSegment) = Nothing

        ''' <summary>
        ''' The depth at which water is observed. This is only used for visualisation purposes
        ''' </summary>
        Public WaterDepth As Double = Double.NaN

        ''' <summary>
        ''' Id of this borehole on the SYMENIA server, if it exists. Because of varying IDs, the corresponding IDs need to be found dynamically on the server, based
        ''' on a corresponding match to this ID value. For some cases, RemoteLocationIDs are not required, as even if the borehole does not exist already, it will 
        ''' be created as it is a manual load. For auto-loaded boreholes this ID string allows a matching remote borehole to be found.
        ''' </summary>
        Public RemoteLocationId As String = Nothing

        Public UpdatedDate As DateTime? = Nothing

        ''' <summary>
        ''' The radius used to draw the simplex representation of the borehole
        ''' </summary>
        Public Radius As Double = 2.0

        Public Structure LithoLine
            Dim line As List(Of Vec3)

        End Structure

        ''' <summary>
        ''' A line connecting all lithology points
        ''' </summary>
        <XmlIgnore>
        Public Segments() As LithoLine
        Public Enum LithoDeletionOptions
            FillWithTop
            FillWithBottom
            Split
        End Enum
        ''' <summary>
        ''' The corresponding station points of the top of each lithology, as well as the BHTD. The first point is the top of borehole
        ''' </summary>
        <XmlIgnore> Public LithoPoints() As Vec3

        ''' <summary>
        ''' The location of the water point, if a water depth has been specified
        ''' </summary>
        <XmlIgnore>
        Public WaterPoint As Vec3?

        ''' <summary>
        ''' Represents the meshes that define the border
        ''' </summary>
        Public SegMeshes() As Mesh

        Sub New()
        End Sub

        Sub New(key As Integer, name As String, top As Vector3d, survey As List(Of PolarSegment), lithology As List(Of LithoSegment), length As Double)

            MyBase.New(key, name)

            ShowLines = True
            SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
            SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = True

            ' Store the basic data
            _top = top
            Me.Survey = survey
            Me.Lithology = lithology
            _length = length

            ' Valdiate the data to create all properties
            '
            Validate()


        End Sub

        ''' <summary>
        ''' Use this constructor when data is expected to be loaded on demand
        ''' </summary>
        Sub New(key As Integer, name As String, headerFileName As String, surveyFileName As String, lithologyFileName As String,
                fileType As GeometryNode.GEOMETRY_FILE_TYPE, layerName As String, layerTag As String, iterationNumber As Integer)

            MyBase.New(key, name, headerFileName, fileType, layerName, layerTag, iterationNumber)

            ShowLines = True
            SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
            SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = True

            '
            _surveyFileName = surveyFileName
            _lithologyFileName = lithologyFileName

            ' Valdiate the data to create all properties
            Validate()


        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("""{0}"" {1}: {2}", Me.Name, Key, _top.ToString)
        End Function

        Public Overrides Function Clone() As EntityBase
            Dim newBorehole As New Borehole()

            newBorehole.MemberCopy(Me)
            Return newBorehole
        End Function

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property

        <XmlIgnore>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                ' Boreholes carrying the generated label are grouped under a separate plural name.
                If Labels IsNot Nothing AndAlso Labels.Contains(GeneratedLabel) Then Return "Auto-Generated Virtual Boreholes"
                Return TypeNamePlural
            End Get
        End Property

        Public Sub AddSurvey(distance As Double, azimuth As Double, dip As Double)

            If Survey Is Nothing Then Survey = New List(Of PolarSegment)
            Survey.Add(New PolarSegment With {.distance = distance, .azimuth = azimuth, .dip = dip})
        End Sub

        Public Sub AddLithology(posFrom As Double, posTo As Double, layerName As String)
            If Lithology Is Nothing Then Lithology = New List(Of LithoSegment)
            Lithology.Add(New LithoSegment With {.fromDistance = posFrom, .toDistance = posTo, .layerName = layerName})
        End Sub

        Public Sub SortLithology()
            ' Ordering is by layer midpoint. For example, a 2-4 layer (midpoint 3) sorts before a
            ' 0-10 layer (midpoint 5), even though the 0-10 layer starts higher.
            Lithology = (From l In Lithology Order By (l.fromDistance + l.toDistance) / 2).ToList
        End Sub

        Public Sub SortSurvey()
            Survey = (From s In Survey Order By s.distance).ToList
        End Sub


        ''' <summary>
        ''' Creates a line from the survey and lithology information
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()

            MyBase.RebuildGeometryCache()

            ' Both validity overrides depend on Survey and Lithology being present, and
            ' BuildGeometry dereferences both.
            If DataValid = True OrElse CacheValid = True Then


                ' Create line from survey and lithology structure
                BuildGeometry()

                ' Create selection arrays of correct size
                ResizeSelectionArrays(0, 0, Segments.Count)

                ' Recalculate bounding box from borehole geometry
                internalBoundingBox = New BoundingBox3d()

                For Each lineSeg In Segments
                    internalBoundingBox.Combine(lineSeg.line)
                Next

                ' Add a little margin to get a decent view
                internalBoundingBox.ExpandBy(3, 3, 3)

            End If

        End Sub

        ''' <summary>
        ''' Returns True if the cache of the entity is up to date with the source file stored in the Filename property (assuming it's not empty).
        ''' </summary>
        <XmlIgnore>
        Public Overrides ReadOnly Property CacheValid As Boolean
            Get
                ' A loaded-from-file borehole counts as cached once both lists are populated,
                ' whatever the base class reports.
                If String.IsNullOrEmpty(FileName) = False AndAlso Survey IsNot Nothing AndAlso Lithology IsNot Nothing Then Return True
                Return MyBase.CacheValid

            End Get
        End Property

        ''' <summary>
        ''' Returns true if the data property of the entity is valid
        ''' </summary>
        <XmlIgnore>
        Public Overrides ReadOnly Property DataValid As Boolean
            Get
                ' Without a file name, the data is in memory. It is valid as soon as both lists
                ' exist, for example when built by the first constructor.
                If String.IsNullOrEmpty(FileName) AndAlso Survey IsNot Nothing AndAlso Lithology IsNot Nothing Then Return True
                Return MyBase.DataValid
            End Get
        End Property

#Region "Internal Properties"


        Dim _surveyFileName As String = Nothing
        ''' <summary>
        ''' The name of the file containing the survey information. This is where deep borehole information is stored
        ''' </summary>
        Public Property SurveyFileName As String
            Get
                Return _surveyFileName
            End Get
            Set(value As String)
                ' Setters mark the entity as needing saving only on a real change, so assigning
                ' the same value leaves it clean.
                If _surveyFileName <> value Then
                    _surveyFileName = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Dim _lithologyFileName As String = Nothing
        ''' <summary>
        ''' The name of the file containing the lithology and layer information used to construct the borehole layout
        ''' </summary>
        Public Property LithologyFileName As String
            Get
                Return _lithologyFileName
            End Get
            Set(value As String)
                If _lithologyFileName <> value Then
                    _lithologyFileName = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Dim _length As Double = 0.0
        ''' <summary>
        ''' The total length of the borehole
        ''' </summary>
        Public Property Length As Double
            Get
                Return _length
            End Get
            Set(value As Double)
                If _length <> value Then
                    _length = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property


        Dim _top As New Vector3d()
        ''' <summary>
        ''' The station point of the top of the borehole. 
        ''' </summary>
        Public Property Top As Vector3d
            Get
                Return _top
            End Get
            Set(value As Vector3d)
                If _top <> value Then
                    ' The incoming vector is copied, so later changes to the caller's instance do
                    ' not move the borehole.
                    _top = New Vector3d(value)
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Dim _showLabel As Boolean = True
        Public Property ShowLabel As Boolean
            Get
                Return _showLabel
            End Get
            Set(value As Boolean)
                If _showLabel <> value Then
                    _showLabel = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        Dim _labelFontKey As Integer = -1
        Public Property LabelFontKey As Integer
            Get
                Return _labelFontKey
            End Get
            Set(value As Integer)
                If _labelFontKey <> value Then
                    _labelFontKey = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Builds the border geometry from the borehole feature and builds a bounding box structure
        ''' </summary>
        Private Sub BuildGeometry()

            ' Get points representing top of each lithology description
            ReDim Segments(Lithology.Count - 1)
            ' Segments gets one entry per layer. LithoPoints gets one more, for the top of the
            ' borehole, so with no lithology it holds just the top point.
            ReDim LithoPoints(Lithology.Count)

            ' First point is the station point of the top of the borehole
            Dim lithoStationPoint As Vec3 = Top.ToVec3

            ' Store first point
            LithoPoints(0) = lithoStationPoint

            ' Check that we have lithology
            If Lithology.Count = 0 Then Exit Sub

            ' Create a LithoLine for each segment
            For i = 0 To Lithology.Count - 1
                Segments(i) = New LithoLine With {.line = New List(Of Vec3)}
            Next

            ' Get all lithology points on the borehole that correspond to the top of each lithology layer
            Dim totalActualDistance As Double = 0.0
            Dim lithoIndex As Integer = 0
            Dim surveyIndex As Integer = 0
            Dim layerIndex As Integer = 0

            Dim layerThickness As Double = 0.0
            Dim surveyThickness As Double = 0.0

            ' The walk runs to the larger of Length and the summed layer thicknesses. For example,
            ' with Length 0 and layers 0-2.5 and 2.5-7, the sum is 7, so the limit is 7. A Length
            ' of 30 would win instead.
            Dim totalDistance As Double = Math.Max(Length, (From l In Lithology Select l.Thickness.RoundToGeoDec).Sum.RoundToFullDec)

            ' Survey must hold at least one station once Lithology is not empty, because
            ' Survey(surveyIndex) is read unconditionally. layerIndex and lithoIndex only ever
            ' advance together, so both bounds stop at the same pass.
            While totalActualDistance <= totalDistance AndAlso layerIndex < Lithology.Count AndAlso lithoIndex < Lithology.Count

                ' Add the last lithology point to the start of this line
                Segments(lithoIndex).line.Add(lithoStationPoint)

                ' Track thickness they are less than total depth
                Dim surveyLayerThickness As Double = Lithology(layerIndex).toDistance - Lithology(layerIndex).fromDistance

                ' Get new survey segment to consider
                Dim nextSurveyTrigger As Double = 0.0

                ' Stop processing of borehole when there is no more survey information. Having a huge length will fill in the gaps. They will be
                ' terminated afterwards by length anyway
                If surveyIndex + 1 < Survey.Count Then
                    ' This is the length of the current survey interval, taken as the difference
                    ' of consecutive station distances. Survey is therefore expected in ascending
                    ' distance order, as SortSurvey produces. layerThickness holds the distance
                    ' already walked inside this interval.
                    nextSurveyTrigger = Survey(surveyIndex + 1).distance - Survey(surveyIndex).distance
                Else
                    nextSurveyTrigger = 10000000
                End If

                ' Create vector from current survex point to next
                Dim dipRads As Double = (90 - Survey(surveyIndex).dip).ToRadiansFromDegrees
                Dim azimuthRads As Double = (90 - Survey(surveyIndex).azimuth).ToRadiansFromDegrees
                Dim v As New Vec3(Math.Sin(dipRads) * Math.Cos(azimuthRads), Math.Sin(dipRads) * Math.Sin(azimuthRads), Math.Cos(dipRads))

                ' Which is next, the survey or lithow layer change?
                Dim remainingLayer As Double = (surveyLayerThickness - surveyThickness).RoundToGeoDec
                Dim remainingSurvey As Double = (nextSurveyTrigger - layerThickness).RoundToGeoDec
                ' The walk steps only to the nearer boundary. For example, a 5 m layer with 2 m
                ' walked leaves 3. A 10 m survey interval with 8 m walked leaves 2. The step is
                ' therefore 2, and only the survey switches. A zero-thickness layer gives a zero
                ' step, so its top and bottom points coincide.
                Dim optimalDistance As Double = Math.Min(remainingLayer, remainingSurvey)

                ' Add current point to point based on v and optimal distance
                lithoStationPoint = lithoStationPoint + optimalDistance * v

                ' Update trackers for survey and lithology layer change
                totalActualDistance = (totalActualDistance + optimalDistance).RoundToGeoDec
                surveyThickness = (surveyThickness + optimalDistance).RoundToGeoDec
                layerThickness = (layerThickness + optimalDistance).RoundToGeoDec

                ' Have a switch in lithology or survey instruction been reached?
                Dim lithologySwitch As Boolean = False
                Dim surveySwitch As Boolean = False

                ' Try to fix the rounding issue.
                If IsWithinTolerance(remainingLayer, remainingSurvey, 0.001) Then
                    ' When boundaries coincide mark both switches to avoid duplicate segment points
                    lithologySwitch = True
                    surveySwitch = True

                ElseIf remainingLayer < remainingSurvey Then
                    ' Is the next change a lithology change?
                    lithologySwitch = True

                ElseIf remainingLayer > remainingSurvey Then
                    ' Is the next change a new Survey orientation?
                    surveySwitch = True

                End If

                ' Add the newly calculated point to the LithoLine
                Segments(lithoIndex).line.Add(lithoStationPoint)


                ' Increment survey to next entity if requred
                If surveySwitch = True AndAlso surveyIndex + 1 < Survey.Count Then
                    surveyIndex += 1
                    layerThickness = 0.0
                End If

                ' Increment lithology layer. Additionally store point in lithology list
                If lithologySwitch = True Then
                    layerIndex += 1
                    surveyThickness = 0.0

                    ' Store litho point 
                    LithoPoints(lithoIndex + 1) = lithoStationPoint
                    lithoIndex += 1

                End If

                ' Neither switch was reached, so stop to avoid an endless loop
                If surveySwitch = False AndAlso lithologySwitch = False Then Exit While

            End While

            ' Calculate the water point
            CalculateWaterPoint()

        End Sub

        ''' <summary>
        ''' Calculates the location of the water point when the depth in the water depth field is specified
        ''' </summary>
        Private Sub CalculateWaterPoint()

            ' When WaterDepth is NaN, WaterPoint is left unchanged.
            If IsNaN(WaterDepth) = False Then
                Dim poly = New Polyline3(LithoPoints)
                Dim x = poly.Length()

                ' WaterDepth is measured along the path, not vertically. It is clamped just short
                ' of the path end so the point always lies on the polyline. For example, a 12 m
                ' path with WaterDepth 20 places the point at 11.999.
                Dim waterPointDistance = If(WaterDepth < x, WaterDepth, x - 0.001)
                WaterPoint = poly.PointAtDistance(waterPointDistance)
            End If

        End Sub


        ''' <summary>
        ''' Updates the cell tree with points at each vertex so that the mesh can be ray traced for snapping
        ''' </summary>
        Public Overrides Sub AmendRayTraceCache(Optional cpc As CalculationProgressCallback = Nothing)

            ' Reset the cell tree
            ReallocateGeometryTree(cellTree, internalBoundingBox)

            ' SegMeshes is not filled by BuildGeometry. When it is Nothing, the tree is only reset
            ' and nothing can be snapped to. The loop index becomes the cell owner index.
            If SegMeshes IsNot Nothing Then

                For i = 0 To SegMeshes.Length - 1
                    BuildMeshRtc(SegMeshes(i), Nothing, cellTree, i)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Checks if the lithology point at the specified index is a valid point that can be used or sould be ignored
        ''' </summary>
        Public Function LithoPointIsReliable(surfaceIndex As Integer, Optional tolerance As Double = 0.01) As Boolean

            ' First point is always reliable
            If surfaceIndex = 0 Then Return True

            Dim theBorehole = Me

            ' Check for lithology patches that lie beyond total length of the borehole and are therefore invalid (BSVM-249)
            ' If the point is beyond the total length of the borehole (points are equal in length), then drop the point
            If Math.Abs(theBorehole.Lithology(surfaceIndex - 1).toDistance - theBorehole.Length) < tolerance Then Return False

            ' Passed all tests
            Return True

        End Function


        ''' <summary>
        ''' Checks if the object needs saving
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean
            ' _top tracks its own changes. Top returns the live instance, so edits made through it
            ' without the setter still mark the borehole as needing saving.
            If _top IsNot Nothing AndAlso _top.NeedsSaving Then Return True
            ' Otherwise it's all parents and the collaborating objects
            Return MyBase.NeedsSaving
        End Function

        Public Overrides Sub MarkAsSaved()
            ' Clears the top vector's flag too; otherwise NeedsSaving would stay True after a
            ' save.
            If _top IsNot Nothing Then _top.MarkAsSaved()
            MyBase.MarkAsSaved()
        End Sub

        ''' <summary>
        ''' Sets the default properties of a borehole
        ''' </summary>
        Public Overrides Sub Validate()

            ' Sets the default visualisation properties of boreholes
            If LineKey < 0 Then
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER Then
                    LineKey = 146
                Else
                    LineKey = 143
                End If
            End If
            If PointKey < 0 Then PointKey = 400
            If _labelFontKey = -1 Then _labelFontKey = 181

            If _top IsNot Nothing Then _top.Validate()

            ' Allow the base class to validate too
            MyBase.Validate()

        End Sub

        ''' <summary>
        ''' A container to store data from the survey file
        ''' </summary>
        <Serializable>
        Public Class PolarSegment
            Public distance As Double
            Public azimuth As Double
            Public dip As Double
        End Class

        ''' <summary>
        ''' A container to store lithology information from the lithology file
        ''' </summary>
        <Serializable>
        Public Class LithoSegment
            Public fromDistance As Double
            Public toDistance As Double
            Public layerName As String

            Public ReadOnly Property Thickness As Double
                Get
                    Return toDistance - fromDistance
                End Get
            End Property

        End Class


        Public Overrides Sub Round(decimals As Integer)

            MyBase.Round(decimals)

            _top?.Round(decimals)
            ' Only distances are rounded. Azimuth and dip keep full precision. Rounding can change
            ' layer thicknesses and therefore the walked geometry.
            If Lithology IsNot Nothing Then
                For Each l In Lithology
                    l.fromDistance = Math.Round(l.fromDistance, decimals)
                    l.toDistance = Math.Round(l.toDistance, decimals)
                Next
            End If

            If Survey IsNot Nothing Then
                For Each s In Survey
                    s.distance = Math.Round(s.distance, decimals)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Performs a deep copy from the input vector to this entity
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            ' Don't copy yourself
            If ReferenceEquals(Me, entity) Then
                Exit Sub
            End If

            MyBase.MemberCopy(entity)

            Dim theEntity As Borehole = DirectCast(entity, Borehole)

            _surveyFileName = theEntity._surveyFileName
            _lithologyFileName = theEntity._lithologyFileName
            ' A fresh vector is used so the copy never shares its top with the source. If the
            ' source has no top, the copy keeps a default one.
            _top = New Vector3d()
            WaterDepth = theEntity.WaterDepth
            If theEntity._top IsNot Nothing Then
                _top.MemberCopy(theEntity._top)
            End If

            Survey = theEntity.Survey.DeepClone(False)

            Lithology = theEntity.Lithology.DeepClone(False)

            ' The mesh array is assigned by reference, not copied. Segments, LithoPoints and
            ' WaterPoint are not copied here; they are produced by RebuildGeometryCache.
            SegMeshes = theEntity.SegMeshes

            _length = theEntity._length
            _labelFontKey = theEntity._labelFontKey
            _showLabel = theEntity._showLabel

        End Sub

    End Class


    <Serializable>
    Public Class CameraView
        Inherits EntityBase
        Implements IDeepCopy



        Public Const TypeName As String = "Camera View"
        Public Const TypeNamePlural As String = "Camera Views"

        Sub New()

            MyBase.New()

        End Sub


        Sub New(key As Integer, cameraName As String, translate As Vector4d, rotate As Matrix4d, scale As Vector3d, displayView As SYMENIADataSource.DisplayView, xRotationAngle As Double, yRotationAngle As Double, zRotationAngle As Double)

            MyBase.New(key, cameraName)

            ' Store the basic data
            _translation = translate
            _rotation = rotate
            _scale = scale

            _displayViewID = displayView
            _xRotationAngle = xRotationAngle
            _yRotationAngle = yRotationAngle
            _zRotationAngle = zRotationAngle

        End Sub

        Sub New(cv As CameraView)

            ' Copies through MemberCopy so no vector or matrix is shared with the source view.
            MemberCopy(cv)

        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("""{0}"" {1}:{2} {3}", Name, Key, _displayViewID.ToString, _scale)
        End Function

        <XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        <XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        Dim _translation As New Vector4d
        Public Property Translation As Vector4d
            Get
                Return _translation
            End Get
            Set(value As Vector4d)
                ' Unlike the borehole properties, camera setters always mark the view as needing
                ' saving, even when the value is unchanged.
                _translation = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Dim _rotation As New Matrix4d
        Public Property Rotation As Matrix4d
            Get
                Return _rotation
            End Get
            Set(value As Matrix4d)
                _rotation = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Dim _displayViewID As SYMENIADataSource.DisplayView
        Public Property DisplayView As SYMENIADataSource.DisplayView
            Get
                Return _displayViewID
            End Get
            Set(value As SYMENIADataSource.DisplayView)
                _displayViewID = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Dim _scale As Vector3d
        Public Property Scale As Vector3d
            Get
                Return _scale
            End Get
            Set(value As Vector3d)
                _scale = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Dim _xRotationAngle As Double
        Public Property XRotationAngle As Double
            Get
                Return _xRotationAngle
            End Get
            Set(value As Double)
                _xRotationAngle = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Dim _yRotationAngle As Double
        Public Property YRotationAngle As Double
            Get
                Return _yRotationAngle
            End Get
            Set(value As Double)
                _yRotationAngle = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Dim _zRotationAngle As Double
        Public Property ZRotationAngle As Double
            Get
                Return _zRotationAngle
            End Get
            Set(value As Double)
                _zRotationAngle = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Performs a deep copy from the input entity to this entity
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            ' Don't copy yourself
            If ReferenceEquals(Me, entity) Then
                Exit Sub
            End If

            MyBase.MemberCopy(entity)

            Dim cv As CameraView = CType(entity, CameraView)

            ' New instances are built from the source values, so later edits to the source view do
            ' not affect this one.
            _translation = New Vector4d(cv.Translation)
            _rotation = New Matrix4d(cv.Rotation)
            _scale = New Vector3d(cv.Scale)
            _displayViewID = cv.DisplayView
            _xRotationAngle = cv.XRotationAngle
            _yRotationAngle = cv.YRotationAngle
            _zRotationAngle = cv.ZRotationAngle

        End Sub

        Public Overrides Function Clone() As EntityBase
            Dim newCameraView As New CameraView()

            newCameraView.MemberCopy(Me)
            Return newCameraView
        End Function

        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            Return Me.Clone
        End Function

        Public Overrides Sub RebuildGeometryCache()

            MyBase.RebuildGeometryCache()
            ' A camera view has no geometry, so its selection arrays are sized to zero.
            ResizeSelectionArrays(0, 0, 0)

        End Sub
    End Class

End Namespace
