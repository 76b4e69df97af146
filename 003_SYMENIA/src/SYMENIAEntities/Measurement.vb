Imports System.Text
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAEntities
    ''' <summary>
    '''   Linear measurement class for an art canvas.
    ''' </summary>
    <Serializable()> _
    Public Class Measurement
        Inherits SYMENIA.SYMENIAEntities.ArtEntityBase

        ''' <summary>
        '''   The entity is named "Measurement" in most its uses
        ''' </summary>
        Public Const TypeName As String = "Measurement"
        ''' <summary>
        '''   The plural entity is named "Measurements" in most its uses
        ''' </summary>
        Public Const TypeNamePlural As String = "Measurements"

        ''' <summary>
        '''   The index of the start point
        ''' </summary>
        Public Const START_POINT As Integer = 0
        ''' <summary>
        '''   The index of the end point
        ''' </summary>
        Public Const END_POINT As Integer = 1

        ''' <summary>
        '''   the number of points.
        ''' </summary>
        Public Const NumPoints As Integer = 2

        ''' <summary>
        '''   The measurement callout length from the segment
        ''' </summary>
        Private _calloutLength As Double

        ''' <summary>
        '''   The callout direction stored in MODEL coordinates. This is what users will see
        ''' </summary>
        Private _modelCalloutDirectionCache As Vector3d = Nothing

        ''' <summary>
        '''   True/False if the end labels are shown
        ''' </summary>
        Private _showEndLabels As Boolean = False

        ''' <summary>
        '''   True/False if the center labels are shown
        ''' </summary>
        Private _showCenterLabel As Boolean = True

        ''' <summary>
        '''   True/False if the delta information is shown
        ''' </summary>
        Private _showDelta As Boolean = False

        ''' <summary>
        '''   True/False if the slope information is shown
        ''' </summary>
        Private _showSlope As Boolean = True

        ''' <summary>
        '''   True/False if the angle information is shown
        ''' </summary>
        Private _showAngles As Boolean = True

        ''' <summary>
        '''   True/False if the ratio information is shown
        ''' </summary>
        Private _showRatio As Boolean = False

        ''' <summary>
        '''   True/False if labels strngs should include "labeling information" (ie X: 2, Y: 3)
        ''' </summary>
        Private _includeLabeling As Boolean = True

        ''' <summary>
        '''   number of decimals displayed for length
        ''' </summary>
        Private _lengthDecimals As Integer = -1

        ''' <summary>
        '''   Number of decimals for slope
        ''' </summary>
        Private _slopeDecimals As Integer = -1

        ''' <summary>
        '''   Number of decimals for angle
        ''' </summary>
        Private _angleDecimals As Integer = -1

        ''' <summary>
        '''   Maybe the Start Point of this Measurement is anchored to another Geometry Node.
        ''' </summary>
        Private _startAnchorEntity As GeometryNode = Nothing

        ''' <summary>
        '''   When saving, the anchor key is saved
        ''' </summary>
        Private _startAnchorKey As Integer = -1

        ''' <summary>
        '''   When saving, the anchor Index is saved.
        ''' </summary>
        Private _startAnchorIndex As Integer = -1

        ''' <summary>
        '''   Maybe the End Point of this Measurement is anchored to another Geometry Node.
        ''' </summary>
        Private _endAnchorEntity As GeometryNode = Nothing

        ''' <summary>
        '''   When saving, the anchor Key is saved
        ''' </summary>
        Private _endAnchorKey As Integer = -1

        ''' <summary>
        '''   When saving, the anchor Index is saved
        ''' </summary>
        Private _endAnchorIndex As Integer = -1

        ''' <summary>
        '''   Contains the coordinate mode for the crosshairs and labels.
        ''' </summary>
        <Serializable()> _
        Public Enum COORDINATE_MODE As Integer
            ''' <summary>
            ''' XmlSerializer reads and writes enum members by name, so renaming a member stops
            ''' older "CoordinateMode" attributes from loading.
            ''' </summary>
            XY = 0
            XZ = 1
            YZ = 2
            XYZ = 3
            SD = 4
        End Enum

        ''' <summary>
        '''   Legacy start point in local coordinates read from older files. Moved into LocalPoints during Validate.
        ''' </summary>
        Private _legacyStartPoint As Vector3d = Nothing

        ''' <summary>
        '''   Legacy end point in local coordinates read from older files. Moved into LocalPoints during Validate.
        ''' </summary>
        Private _legacyEndPoint As Vector3d = Nothing

        ''' <summary>
        '''   Legacy callout direction read from older files. Converted to the callout length during Validate.
        ''' </summary>
        Private _legacyCalloutDirection As Vector3d = Nothing

        ''' <summary>
        '''   The font used
        ''' </summary>
        Private _fontTemplate As Integer = -1

        ''' <summary>
        '''   The arrowhead to use
        ''' </summary>
        Private _arrowheadTemplate As Integer = -1

#Region "Constructors, destructors, clones...."
        ''' <summary>
        '''   called during deserialization
        ''' </summary>
        Public Sub New()
            'used during deserialization
        End Sub

        ''' <summary>
        '''   main constructor
        ''' </summary>
        ''' <param name="key"></param>
        ''' <param name="name"></param>
        ''' <param name="canvasKey"></param>
        Public Sub New(ByVal key As Integer, ByVal name As String, ByVal canvasKey As Integer)
            MyBase.New(key, name, canvasKey)
        End Sub

        ''' <summary>
        '''   will return a copy of this object, but without the key or canvas key
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function Clone() As EntityBase
            ' The copy starts with the field defaults from the parameterless constructor, and
            ' MemberCopy then overwrites every field it copies.
            Dim measurementCopy As New Measurement()
            measurementCopy.MemberCopy(Me)
            Return measurementCopy
        End Function
#End Region

#Region "XML-SERIALIZED PROPERTIES"

        ''' <summary>
        '''   The signed distance between the callout and the line.
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property CalloutLength() As Double
            Get
                Return _calloutLength
            End Get
            Set(ByVal value As Double)
                ' The comparison is an exact double equality, so only a real change marks the
                ' entity as needing saving.
                If _calloutLength <> value Then
                    _calloutLength = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   Stores the direction to the callout as a vector from the first point in model coordinates
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property ModelCalloutDirectionCache() As Vector3d
            Get
                Return _modelCalloutDirectionCache
            End Get
        End Property

        ''' <summary>
        '''   True/False if the end labels are shown
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ShowEndLabels() As Boolean
            Get
                Return _showEndLabels
            End Get
            Set(ByVal value As Boolean)
                If _showEndLabels <> value Then
                    _showEndLabels = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   True/False if the center labels are shown
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ShowCenterLabel() As Boolean
            Get
                Return _showCenterLabel
            End Get
            Set(ByVal value As Boolean)
                If _showCenterLabel <> value Then
                    _showCenterLabel = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   True/False if the delta information is shown
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ShowDelta() As Boolean
            Get
                Return _showDelta
            End Get
            Set(ByVal value As Boolean)
                If _showDelta <> value Then
                    _showDelta = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   True/False if the slope information is shown
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ShowSlope() As Boolean
            Get
                Return _showSlope
            End Get
            Set(ByVal value As Boolean)
                If _showSlope <> value Then
                    _showSlope = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   True/False if the angle information is shown
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ShowAngles() As Boolean
            Get
                Return _showAngles
            End Get
            Set(ByVal value As Boolean)
                If _showAngles <> value Then
                    _showAngles = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   True/False if the ratio information is shown
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property ShowRatio() As Boolean
            Get
                Return _showRatio
            End Get
            Set(ByVal value As Boolean)
                If _showRatio <> value Then
                    _showRatio = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   True/False if labels strings should include "labeling information" (ie X: 2, Y: 3)
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property IncludeLabeling() As Boolean
            Get
                Return _includeLabeling
            End Get
            Set(ByVal value As Boolean)
                If _includeLabeling <> value Then
                    _includeLabeling = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   Returns (or sets) the number of decimals displayed for length
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property LengthDecimals() As Integer
            Get
                Return _lengthDecimals
            End Get
            Set(ByVal value As Integer)
                If _lengthDecimals <> value Then
                    _lengthDecimals = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   Returns (or sets) the number of decimals displayed for slope
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property SlopeDecimals() As Integer
            Get
                Return _slopeDecimals
            End Get
            Set(ByVal value As Integer)
                If _slopeDecimals <> value Then
                    _slopeDecimals = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   Returns (or sets) the number of decimals displayed for angle
        ''' </summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property AngleDecimals() As Integer
            Get
                Return _angleDecimals
            End Get
            Set(ByVal value As Integer)
                If _angleDecimals <> value Then
                    _angleDecimals = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   Maybe, the Start Point of this Measurement is anchored to another Geometry Node.
        ''' </summary>
        Public Property StartAnchorEntity() As GeometryNode
            Get
                Return _startAnchorEntity
            End Get
            Set(ByVal value As GeometryNode)
                ' The anchor setters, unlike the display setters, never call MarkAsNeedingSaving.
                _startAnchorEntity = value
            End Set
        End Property

        ''' <summary>
        '''   When saving, the anchor key is saved
        ''' </summary>
        Public Property StartAnchorKey() As Integer
            Get
                Return _startAnchorKey
            End Get
            Set(ByVal value As Integer)
                _startAnchorKey = value
            End Set
        End Property

        ''' <summary>
        '''   When saving, save the anchor index.
        ''' </summary>
        Public Property StartAnchorIndex() As Integer
            Get
                Return _startAnchorIndex
            End Get
            Set(ByVal value As Integer)
                _startAnchorIndex = value
            End Set
        End Property

        ''' <summary>
        '''   Maybe the End Point of this Measurement is anchored to another Geometry Node.
        ''' </summary>
        Public Property EndAnchorEntity() As GeometryNode
            Get
                Return _endAnchorEntity
            End Get
            Set(ByVal value As GeometryNode)
                _endAnchorEntity = value
            End Set
        End Property

        ''' <summary>
        '''   When saving, save the anchor Key
        ''' </summary>
        Public Property EndAnchorKey() As Integer
            Get
                Return _endAnchorKey
            End Get
            Set(ByVal value As Integer)
                _endAnchorKey = value
            End Set
        End Property

        ''' <summary>
        '''   When saving, save the anchor index
        ''' </summary>
        Public Property EndAnchorIndex() As Integer
            Get
                Return _endAnchorIndex
            End Get
            Set(ByVal value As Integer)
                _endAnchorIndex = value
            End Set
        End Property

        ''' <summary>
        '''   The font template assigned to this label
        ''' </summary>
        Public Property FontTemplate() As Integer
            Get
                Return _fontTemplate
            End Get
            Set(ByVal value As Integer)
                If _fontTemplate <> value Then
                    _fontTemplate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   The default template assigned to the arrowheads
        ''' </summary>
        Public Property ArrowheadTemplate() As Integer
            Get
                Return _arrowheadTemplate
            End Get
            Set(ByVal value As Integer)
                If _arrowheadTemplate <> value Then
                    _arrowheadTemplate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        '''   Controls access to the XMLStartPoint. Read from older files only, never saved.
        ''' </summary>
        <Xml.Serialization.XmlElement("StartPoint")>
        Public Property XMLStartPoint() As Vector3d
            Get
                ' Returning Nothing leaves XmlSerializer with nothing to write, so this element is
                ' read from older files but not saved. The setter only parks the value until
                ' Validate.
                Return Nothing
            End Get
            Set(ByVal value As Vector3d)
                _legacyStartPoint = value
            End Set
        End Property

        ''' <summary>
        '''   Controls access to the XMLEndPoint. Read from older files only, never saved.
        ''' </summary>
        <Xml.Serialization.XmlElement("EndPoint")>
        Public Property XMLEndPoint() As Vector3d
            Get
                Return Nothing
            End Get
            Set(ByVal value As Vector3d)
                _legacyEndPoint = value
            End Set
        End Property

        ''' <summary>
        '''   Controls access to the XMLCalloutDirection. Read from older files only, never saved.
        ''' </summary>
        <Xml.Serialization.XmlElement("CalloutDirection")>
        Public Property XMLCalloutDirection() As Vector3d
            Get
                Return Nothing
            End Get
            Set(ByVal value As Vector3d)
                _legacyCalloutDirection = value
            End Set
        End Property

        ''' <summary>
        '''   Legacy code to keep reading older files. 
        ''' </summary>
        <Xml.Serialization.XmlAttribute("CoordinateMode")>
        Public Property XMLCoordinateMode() As COORDINATE_MODE
            Get
                ' The value read is thrown away, because the mode now comes from the canvas view
                ' through GetCoordinateMode. The constant XY is what XmlSerializer writes on save.
                Return COORDINATE_MODE.XY
            End Get
            Set(ByVal value As COORDINATE_MODE)
            End Set
        End Property

#End Region

#Region "Calculated and Conditional properties"

        '' Calculated from the local coordinates; they are not included when saving the file.

        ''' <summary>
        '''   The X coordinate of the first local point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property X1_2D() As Double
            Get
                ' The 2D properties index LocalPoints(0) and (1) directly, so they need both
                ' points to exist.
                Return LocalPoints(0).X
            End Get
        End Property

        ''' <summary>
        '''   The Y coordinate of the first local point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Y1_2D() As Double
            Get
                Return LocalPoints(0).Y
            End Get
        End Property

        ''' <summary>
        '''   The X coordinate of the second local point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property X2_2D() As Double
            Get
                Return LocalPoints(1).X
            End Get
        End Property

        ''' <summary>
        '''   The Y coordinate of the second local point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Y2_2D() As Double
            Get
                Return LocalPoints(1).Y
            End Get
        End Property

        ''' <summary>
        '''   The X coordinate change between points 1 and 2
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property XDelta_2D() As Double
            Get
                ' Rounding to 9 decimals removes floating-point residue, so the ">= 0" sign tests
                ' in the labels see a clean zero. For example 0.1 + 0.2 - 0.3 ≈ 5.6e-17 rounds to
                ' 0 and is shown as "+0".
                Return Math.Round(X2_2D - X1_2D, 9)
            End Get
        End Property

        ''' <summary>
        '''   The Y coordinate change between points 1 and 2
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property YDelta_2D() As Double
            Get
                Return Math.Round(Y2_2D - Y1_2D, 9)
            End Get
        End Property

        ''' <summary>
        '''   The angle between the two points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Angle_2D() As Double
            Get
                Dim u As Vector3d = LocalPoints(1) - LocalPoints(0)
                ' The angle is counterclockwise from the local +X axis, in degrees in (-180, 180].
                ' A delta of (1, 1) gives 45; (0, -1) gives -90.
                Return Math.Round(Math.Atan2(u.Y, u.X) * 180.0 / Math.PI, 9)
            End Get
        End Property

        ''' <summary>
        '''   The length between the two points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Length_2D() As Double
            Get
                ' This distance uses local X and Y only, so local Z does not count.
                Return Math.Round(LocalPoints(0).DistanceXYTo(LocalPoints(1)), 9)
            End Get
        End Property

        ''' <summary>
        '''   The slope between the two points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Slope_2D() As Double
            Get
                Dim u As Vector3d = LocalPoints(1) - LocalPoints(0)
                ' Dividing by a zero X delta gives ±Infinity, or NaN when both deltas are zero,
                ' rather than an exception; the labels print those values as they are.
                Return Math.Round(u.Y / u.X, 9)
            End Get
        End Property

        '' Calculated from the model coordinates; they are not included when saving the file.

        ''' <summary>
        '''   The X coordinate of the first model point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property X1_3D() As Double
            Get
                ' The 3D properties read ModelPointsCache, which is only current after
                ' RebuildGeometryCache.
                Return ModelPointsCache(0).X
            End Get
        End Property

        ''' <summary>
        '''   The Y coordinate of the first model point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Y1_3D() As Double
            Get
                Return ModelPointsCache(0).Y
            End Get
        End Property

        ''' <summary>
        '''   The Z coordinate of the first model point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Z1_3D() As Double
            Get
                Return ModelPointsCache(0).Z
            End Get
        End Property

        ''' <summary>
        '''   The X coordinate of the second model point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property X2_3D() As Double
            Get
                Return ModelPointsCache(1).X
            End Get
        End Property

        ''' <summary>
        '''   The Y coordinate of the second model point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Y2_3D() As Double
            Get
                Return ModelPointsCache(1).Y
            End Get
        End Property

        ''' <summary>
        '''   The Z coordinate of the second model point
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Z2_3D() As Double
            Get
                Return ModelPointsCache(1).Z
            End Get
        End Property

        ''' <summary>
        '''   The X coordinate change between the two model points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property XDelta_3D() As Double
            Get
                Return Math.Round(X2_3D - X1_3D, 9)
            End Get
        End Property

        ''' <summary>
        '''   The Y coordinate change between the two model points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property YDelta_3D() As Double
            Get
                Return Math.Round(Y2_3D - Y1_3D, 9)
            End Get
        End Property

        ''' <summary>
        '''   The Z coordinate change between the two model points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property ZDelta_3D() As Double
            Get
                Return Math.Round(Z2_3D - Z1_3D, 9)
            End Get
        End Property

        ''' <summary>
        '''   The dip between the two model points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Dip_3D() As Double
            Get
                Dim u As Vector3d = ModelPointsCache(1) - ModelPointsCache(0)
                ' Dip is the negated elevation angle against the horizontal (XY) distance, so it
                ' stays within [-90, 90] and is positive when the end point is lower. A drop of 1
                ' over a horizontal run of 1 gives 45; a straight drop gives 90.
                Return Math.Round(-Math.Atan2(u.Z, ModelPointsCache(0).DistanceXYTo(ModelPointsCache(1))) * 180.0 / Math.PI, 9)
            End Get
        End Property

        ''' <summary>
        '''   The direction between the two model points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Direction_3D() As Double
            Get
                Dim u As Vector3d = ModelPointsCache(1) - ModelPointsCache(0)
                ' The angle is measured counterclockwise from +X toward +Y in model XY, in (-180,
                ' 180]. A segment along +Y gives 90; one along -X gives 180.
                Return Math.Round(Math.Atan2(u.Y, u.X) * 180.0 / Math.PI, 9)
            End Get
        End Property

        ''' <summary>
        '''   The length between the two points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Length_3D() As Double
            Get
                Return Math.Round(ModelPointsCache(0).DistanceTo(ModelPointsCache(1)), 9)
            End Get
        End Property

        ''' <summary>
        '''   The slope between the two model points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Slope_3D() As Double
            Get
                Dim u As Vector3d = ModelPointsCache(1) - ModelPointsCache(0)
                ' The rise over the horizontal run has the opposite sign to Dip_3D: a rise of 1
                ' over a run of 2 gives 0.5. A vertical segment divides by zero and gives
                ' ±Infinity; coincident points give NaN. Neither throws.
                Return Math.Round(u.Z / ModelPointsCache(0).DistanceXYTo(ModelPointsCache(1)), 9)
            End Get
        End Property

        ''' <summary>
        '''   Helps identify type of entity
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeName() As String
            Get
                Return TypeName
            End Get
        End Property

        ''' <summary>
        '''   Helps identify type of entity plural
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property EntityTypeNamePlural() As String
            Get
                Return TypeNamePlural
            End Get
        End Property

        ''' <summary>
        '''   All points if selectedOnly=false; else only selected points
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public Overrides ReadOnly Property SelectionPoints(ByVal selectedOnly As Boolean) As List(Of Vector3d)
            Get
                Dim list As New List(Of Vector3d)()
                ' Points are added in start, end order. With selectedOnly set and nothing
                ' selected, the list comes back empty.
                If (Not selectedOnly) OrElse (Selected(SelectionMode.Points, START_POINT)) Then list.Add(ModelPointsCache(START_POINT))
                If (Not selectedOnly) OrElse (Selected(SelectionMode.Points, END_POINT)) Then list.Add(ModelPointsCache(END_POINT))
                Return list
            End Get
        End Property

        ''' <summary>
        '''   a label showing ONLY the very start value
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property StartingLabel_2D(ByVal lengthUnit As String) As String
            Get
                Dim coordinateMode As COORDINATE_MODE = GetCoordinateMode()
                Dim sb As New StringBuilder()

                ' Chr(176) is the degree sign in the default ANSI code page.
                Dim degChar As Char = Chr(176) ' degree symbol
                ' A decimals value above -1 becomes a fixed format: 3 turns 2.5 into "2.500". -1,
                ' or anything lower, falls back to "G", which prints 2.5 as "2.5".
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim slopeFormat As String = If(_slopeDecimals > -1, "F" & _slopeDecimals.ToString(), "G")
                Dim angleFormat As String = If(_angleDecimals > -1, "F" & _angleDecimals.ToString(), "G")

                Dim xCoordName As String = ""
                Dim yCoordName As String = ""
                ' Axis names follow the canvas view: the XZ view labels the local Y as "Z", and
                ' the SD view labels X as "X*".
                Get2DCoordinateNames(coordinateMode, xCoordName, yCoordName)
                Dim xString As String = xCoordName & ": "
                Dim yString As String = yCoordName & ": "

                If _includeLabeling Then sb.Append(xString)
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", X1_2D, lengthUnit)
                sb.AppendLine()

                If _includeLabeling Then sb.Append(yString)
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Y1_2D, lengthUnit)

                If _showAngles Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Angle: ")
                    sb.AppendFormat("{0:" & angleFormat & "}{1}", Angle_2D, degChar)
                End If

                If _showRatio Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Ratio: ")
                    ' Unlike the middle label, this ratio shows the raw signed deltas, not values
                    ' scaled so one side is 1.
                    sb.AppendFormat("{0:" & slopeFormat & "}H : {1:" & slopeFormat & "}V", XDelta_2D, YDelta_2D)
                End If

                Return sb.ToString()
            End Get
        End Property


        ''' <summary>
        '''   a label showing the length, delta, slope, angle and ratio
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property MiddleLabel_2D(ByVal lengthUnit As String) As String
            Get
                Dim sb As New StringBuilder()

                Dim degChar As Char = Chr(176) ' degree symbol
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim slopeFormat As String = If(_slopeDecimals > -1, "F" & _slopeDecimals.ToString(), "G")
                Dim angleFormat As String = If(_angleDecimals > -1, "F" & _angleDecimals.ToString(), "G")

                If _includeLabeling Then sb.Append("Len: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Length_2D, lengthUnit)
                If _showDelta Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Delta: ")
                    sb.AppendFormat("({0:" & lengthFormat & "},{1:" & lengthFormat & "}) {2}", XDelta_2D, YDelta_2D, lengthUnit)
                End If

                If _showSlope Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Slope: ")
                    sb.AppendFormat("{0:" & slopeFormat & "}", Slope_2D)
                End If

                If _showAngles Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Angle: ")
                    sb.AppendFormat("{0:" & angleFormat & "}{1}", Angle_2D, degChar)
                End If

                If _showRatio Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Ratio: ")

                    Dim xDeltaAbs As Double = Math.Abs(XDelta_2D)
                    Dim yDeltaAbs As Double = Math.Abs(YDelta_2D)

                    Dim xSideRatio As Double
                    Dim ySideRatio As Double

                    If xDeltaAbs >= yDeltaAbs Then
                        ' The larger absolute delta is divided by the smaller one, so the smaller
                        ' side reads 1. Deltas (6, 2) show "3H : 1V" and (2, -4) show "1H : 2V". A
                        ' zero Y delta with a non-zero X delta gives Infinity; two zero deltas
                        ' take this branch and give NaN.
                        xSideRatio = xDeltaAbs / yDeltaAbs
                        ySideRatio = 1.0
                    Else
                        xSideRatio = 1.0
                        ySideRatio = yDeltaAbs / xDeltaAbs
                    End If

                    ' Both ratio sides use the slope decimals, not the length decimals.
                    sb.AppendFormat("{0:" & slopeFormat & "}H : {1:" & slopeFormat & "}V", xSideRatio, ySideRatio)
                End If

                Return sb.ToString()
            End Get
        End Property

        ''' <summary>
        '''   A label showing only the very ending values
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property EndingLabel_2D(ByVal lengthUnit As String) As String
            Get
                Dim coordinateMode As COORDINATE_MODE = GetCoordinateMode()
                Dim sb As New StringBuilder()
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim xCoordName As String = ""
                Dim yCoordName As String = ""
                Get2DCoordinateNames(coordinateMode, xCoordName, yCoordName)
                Dim xString As String = xCoordName & ": "
                Dim yString As String = yCoordName & ": "

                If _includeLabeling Then sb.Append(xString)
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", X2_2D, lengthUnit)
                If _showDelta Then
                    sb.Append(" (")
                    ' Only non-negative values get an explicit "+"; negative values already carry
                    ' their "-" from formatting.
                    If XDelta_2D >= 0 Then sb.Append("+")
                    sb.AppendFormat("{0:" & lengthFormat & "} {1})", XDelta_2D, lengthUnit)
                End If

                sb.AppendLine()

                If _includeLabeling Then sb.Append(yString)
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Y2_2D, lengthUnit)
                If _showDelta Then
                    sb.Append(" (")
                    If YDelta_2D >= 0 Then sb.Append("+")
                    sb.AppendFormat("{0:" & lengthFormat & "} {1})", YDelta_2D, lengthUnit)
                End If

                sb.AppendLine()

                If _includeLabeling Then sb.Append("Len: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Length_2D, lengthUnit)

                Return sb.ToString()
            End Get
        End Property

        ''' <summary>
        '''   A label showing all the information
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property AllInfo_2D(ByVal lengthUnit As String) As String
            Get
                Dim sb As New StringBuilder()

                Dim degChar As Char = Chr(176) ' degree symbol
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim slopeFormat As String = If(_slopeDecimals > -1, "F" & _slopeDecimals.ToString(), "G")
                Dim angleFormat As String = If(_angleDecimals > -1, "F" & _angleDecimals.ToString(), "G")

                ' The all-info labels ignore the show flags and IncludeLabeling, and always print
                ' every row with its caption.
                sb.AppendFormat("P1: ({0:" & lengthFormat & "}, {1:" & lengthFormat & "}) {2}", X1_2D, Y1_2D, lengthUnit)
                sb.AppendLine()
                sb.AppendFormat("P2: ({0:" & lengthFormat & "}, {1:" & lengthFormat & "}) {2}", X2_2D, Y2_2D, lengthUnit)
                sb.AppendLine()

                sb.Append("Delta: (")
                If XDelta_2D >= 0 Then sb.Append("+")
                sb.AppendFormat("{0:" & lengthFormat & "}, ", XDelta_2D)
                If YDelta_2D >= 0 Then sb.Append("+")
                sb.AppendFormat("{0:" & lengthFormat & "}) {1}", YDelta_2D, lengthUnit)

                sb.AppendLine()
                sb.AppendFormat("Length: {0:" & lengthFormat & "} {1}", Length_2D, lengthUnit)

                sb.AppendLine()
                sb.AppendFormat("Slope: {0:" & slopeFormat & "}", Slope_2D)

                sb.AppendLine()
                sb.AppendFormat("Angle: {0:" & angleFormat & "}{1}", Angle_2D, degChar)

                Return sb.ToString()
            End Get
        End Property

        ''' <summary>
        '''   A label showing only the very starting value in "regular" 3d xyz space in any view
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property StartingLabel_3D(ByVal lengthUnit As String) As String
            Get
                Dim sb As New StringBuilder()

                Dim degChar As Char = Chr(176) ' degree symbol
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim angleFormat As String = If(_angleDecimals > -1, "F" & _angleDecimals.ToString(), "G")

                If _includeLabeling Then sb.Append("X: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", X1_3D, lengthUnit)
                sb.AppendLine()

                If _includeLabeling Then sb.Append("Y: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Y1_3D, lengthUnit)
                sb.AppendLine()

                If _includeLabeling Then sb.Append("Z: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Z1_3D, lengthUnit)

                If _showAngles Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("DipDir: ")
                    ' Both angles share the angle decimals; dip comes first, then direction.
                    sb.AppendFormat("{0:" & angleFormat & "}{1} / {2:" & angleFormat & "}{3}", Dip_3D, degChar, Direction_3D, degChar)
                End If

                Return sb.ToString()
            End Get
        End Property


        ''' <summary>
        '''   A label showing everything except the very end value
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property MiddleLabel_3D(ByVal lengthUnit As String) As String
            Get
                Dim sb As New StringBuilder()

                Dim degChar As Char = Chr(176) ' degree symbol
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim slopeFormat As String = If(_slopeDecimals > -1, "F" & _slopeDecimals.ToString(), "G")
                Dim angleFormat As String = If(_angleDecimals > -1, "F" & _angleDecimals.ToString(), "G")

                If _includeLabeling Then sb.Append("Len: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Length_3D, lengthUnit)
                If _showDelta Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Delta: ")
                    ' The three deltas share the length format and a single unit suffix at the
                    ' end.
                    sb.AppendFormat("({0:" & lengthFormat & "},{1:" & lengthFormat & "},{2:" & lengthFormat & "}) {3}", XDelta_3D, YDelta_3D, ZDelta_3D, lengthUnit)
                End If

                If _showSlope Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("Slope: ")
                    sb.AppendFormat("{0:" & slopeFormat & "}", Slope_3D)
                End If

                If _showAngles Then
                    sb.AppendLine()
                    If _includeLabeling Then sb.Append("DipDir: ")
                    sb.AppendFormat("{0:" & angleFormat & "}{1} / {2:" & angleFormat & "}{3}", Dip_3D, degChar, Direction_3D, degChar)
                End If

                Return sb.ToString()
            End Get
        End Property

        ''' <summary>
        '''   A label showing only the very ending values
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property EndingLabel_3D(ByVal lengthUnit As String) As String
            Get
                Dim sb As New StringBuilder()
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")

                If _includeLabeling Then sb.Append("X: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", X2_3D, lengthUnit)
                If _showDelta Then
                    sb.Append(" (")
                    If XDelta_3D >= 0 Then sb.Append("+")
                    sb.AppendFormat("{0:" & lengthFormat & "} {1})", XDelta_3D, lengthUnit)
                End If

                sb.AppendLine()
                If _includeLabeling Then sb.Append("Y: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Y2_3D, lengthUnit)
                If _showDelta Then
                    sb.Append(" (")
                    If YDelta_3D >= 0 Then sb.Append("+")
                    sb.AppendFormat("{0:" & lengthFormat & "} {1})", YDelta_3D, lengthUnit)
                End If

                sb.AppendLine()
                If _includeLabeling Then sb.Append("Z: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Z2_3D, lengthUnit)
                If _showDelta Then
                    sb.Append(" (")
                    If ZDelta_3D >= 0 Then sb.Append("+")
                    sb.AppendFormat("{0:" & lengthFormat & "} {1})", ZDelta_3D, lengthUnit)
                End If

                sb.AppendLine()

                ' After the line break that ends the Z row, this second break leaves an empty line
                ' before the length.
                sb.AppendLine()
                If _includeLabeling Then sb.Append("Len: ")
                sb.AppendFormat("{0:" & lengthFormat & "} {1}", Length_3D, lengthUnit)

                Return sb.ToString()
            End Get
        End Property

        ''' <summary>
        '''   A label showing all the information in "regular" 3d xyz space in any view
        ''' </summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property AllInfo_3D(ByVal lengthUnit As String) As String
            Get
                Dim sb As New StringBuilder()

                Dim degChar As Char = Chr(176) ' degree symbol
                Dim lengthFormat As String = If(_lengthDecimals > -1, "F" & _lengthDecimals.ToString(), "G")
                Dim slopeFormat As String = If(_slopeDecimals > -1, "F" & _slopeDecimals.ToString(), "G")
                Dim angleFormat As String = If(_angleDecimals > -1, "F" & _angleDecimals.ToString(), "G")

                ' Model coordinates are used here, so the values match the Start/End 3D labels,
                ' not the local 2D ones.
                sb.AppendFormat("P1: ({0:" & lengthFormat & "}, {1:" & lengthFormat & "}, {2:" & lengthFormat & "}) {3}", X1_3D, Y1_3D, Z1_3D, lengthUnit)
                sb.AppendLine()
                sb.AppendFormat("P2: ({0:" & lengthFormat & "}, {1:" & lengthFormat & "}, {2:" & lengthFormat & "}) {3}", X2_3D, Y2_3D, Z2_3D, lengthUnit)
                sb.AppendLine()

                sb.Append("Delta: (")
                If XDelta_3D >= 0 Then sb.Append("+")
                sb.AppendFormat("{0:" & lengthFormat & "}, ", XDelta_3D)
                If YDelta_3D >= 0 Then sb.Append("+")
                sb.AppendFormat("{0:" & lengthFormat & "}, ", YDelta_3D)
                If ZDelta_3D >= 0 Then sb.Append("+")
                sb.AppendFormat("{0:" & lengthFormat & "}) {1}", ZDelta_3D, lengthUnit)

                sb.AppendLine()
                sb.AppendFormat("Length: {0:" & lengthFormat & "} {1}", Length_3D, lengthUnit)

                sb.AppendLine()
                sb.AppendFormat("Slope: {0:" & slopeFormat & "}", Slope_3D)

                sb.AppendLine()
                sb.AppendFormat("Dip/Direction: {0:" & angleFormat & "}{1} / {2:" & angleFormat & "}{3}", Dip_3D,
                                degChar, Direction_3D, degChar)

                Return sb.ToString()
            End Get
        End Property

#End Region

#Region "General Methods"
        ''' <summary>
        '''   Fills in the model coordinate cache from the local coordinate list points
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()
            MyBase.RebuildGeometryCache()

            ' Nothing below runs while the base class leaves the model cache unset, so
            ' _modelCalloutDirectionCache keeps its previous value, which may still be Nothing.
            If ModelPointsCache IsNot Nothing Then
                'compute the callout direction in model coordinates

                Dim modelLineNormalVector As Vector3d = LocalPoints(1) - LocalPoints(0)
                ' The local direction from start to end, rotated a quarter turn in the local plane
                ' as (-dy, dx), is made unit length and scaled by the signed CalloutLength. A line
                ' from (0,0) to (4,0) with CalloutLength 2 puts the callout point at (0,2); with
                ' -2 it goes to (0,-2).
                Dim modelCalloutDirectionVector As Vector3d = New Vector3d(-modelLineNormalVector.Y, modelLineNormalVector.X, 0.0).Normalize() * CalloutLength
                Dim localCalloutVector As Vector3d = LocalPoints(0) + modelCalloutDirectionVector 'the callout point in local coordinates.

                'convert it to model coordinates
                Dim modelCalloutVector As Vector3d = localCalloutVector
                If CanvasCache IsNot Nothing Then
                    Dim ignoredParameter As Boolean = False
                    modelCalloutVector = CanvasCache.FromLocal(localCalloutVector, ignoredParameter)
                    If ignoredParameter Then
                        'we have to snag the callout Z for planar views (there is no local coordinate)
                        If TypeOf (CanvasCache.ViewSpec) Is ArtCanvasPlanView Then
                            ' When FromLocal sets the flag and the view is a plan view, the start
                            ' point's model Z is used, so the callout offset below has no vertical
                            ' part and the bracket lies flat at the start point's height.
                            modelCalloutVector.Z = ModelPointsCache(0).Z
                        End If
                    End If
                End If

                'and store
                _modelCalloutDirectionCache = modelCalloutVector - ModelPointsCache(0)

                ' This must follow the cache assignment above, because GetBoundingBox reads
                ' ModelCalloutDirectionCache to include both callout corners.
                internalBoundingBox = GetBoundingBox()

                Dim pointCount As Integer = 2
                ' The two selection slots line up with START_POINT and END_POINT, which
                ' SelectionPoints passes to Selected.
                ResizeSelectionArrays(pointCount, 0, 0)
                ResetRtcData()
                AddPointsToRTC(ModelPointsCache)
                ' The cached callout is an offset from the model start point, so adding it to both
                ' end points gives the two callout corners. The bracket runs start, start+offset,
                ' end+offset, end.
                AddSegmentsToRTC(New Polygon3d() From
                        {
                            ModelPointsCache(0),
                            ModelPointsCache(0) + ModelCalloutDirectionCache,
                            ModelPointsCache(1) + ModelCalloutDirectionCache,
                            ModelPointsCache(1)
                        }, False, True, 1)
            End If
        End Sub

        ''' <summary>
        '''   copies the values from one object to a new object
        ''' </summary>
        ''' <param name="entity"></param>
        Public Overrides Sub MemberCopy(ByVal entity As EntityBase)
            MyBase.MemberCopy(entity)
            Dim measure As Measurement = CType(entity, Measurement)

            ' The legacy start, end and callout fields are not copied, so a copy made before
            ' Validate has nothing left to convert.
            _calloutLength = measure._calloutLength

            _modelCalloutDirectionCache = measure._modelCalloutDirectionCache
            _showEndLabels = measure._showEndLabels
            _showCenterLabel = measure._showCenterLabel
            _showDelta = measure._showDelta
            _showSlope = measure._showSlope
            _showAngles = measure._showAngles
            _showRatio = measure._showRatio
            _includeLabeling = measure._includeLabeling
            _lengthDecimals = measure._lengthDecimals
            _slopeDecimals = measure._slopeDecimals
            _angleDecimals = measure._angleDecimals
            ' Anchor entities are assigned directly from the source, not looked up again by key
            ' and index.
            _startAnchorEntity = measure._startAnchorEntity
            _startAnchorKey = measure._startAnchorKey
            _startAnchorIndex = measure._startAnchorIndex
            _endAnchorEntity = measure._endAnchorEntity
            _endAnchorKey = measure._endAnchorKey
            _endAnchorIndex = measure._endAnchorIndex
            _fontTemplate = measure._fontTemplate
            _arrowheadTemplate = measure._arrowheadTemplate

            measure = Nothing
        End Sub

        ''' <summary>
        '''   Converts legacy values read from older files and sets default templates
        ''' </summary>
        Public Overrides Sub Validate()
            ' The Finally block makes sure MyBase.Validate runs on every path, including the early
            ' return when there is no canvas.
            Try
                'the canvas will be initialized when the Collection Validate is called.
                If CanvasCache Is Nothing Then Return

                'We only want to read in the graphicstart and endpoints if reading a v4000 and less file
                If _legacyStartPoint IsNot Nothing AndAlso _legacyEndPoint IsNot Nothing AndAlso _legacyCalloutDirection IsNot Nothing Then
                    'if they are not Nothing, then move the legacy values into the local points.
                    LocalPoints = New Polygon3d()
                    ' Legacy points keep only X and Y; local Z is set to 0.0.
                    LocalPoints.Add(New Vector3d(_legacyStartPoint.X, _legacyStartPoint.Y, 0.0))
                    LocalPoints.Add(New Vector3d(_legacyEndPoint.X, _legacyEndPoint.Y, 0.0))
                    ' This has to come after LocalPoints is rebuilt, because the conversion reads
                    ' both local points and the canvas.
                    SetCalloutLengthFromModelCalloutDirection(_legacyCalloutDirection)
                End If

                ' Clearing the legacy values after the first conversion stops a later Validate
                ' from overwriting points edited since then. If only some of the three were read,
                ' they are dropped without being converted.
                _legacyStartPoint = Nothing
                _legacyEndPoint = Nothing
                _legacyCalloutDirection = Nothing

                'fix the arrowhead template if no reading in a valid value.
                If _arrowheadTemplate = -1 Then
                    ' -1 is the "not read" sentinel. Any other value, valid or not, is kept as it
                    ' is.
                    _arrowheadTemplate = 188
                End If

                'fix the font template if it was not read in.
                If _fontTemplate = -1 Then
                    _fontTemplate = 181
                End If
            Finally
                MyBase.Validate()
            End Try
        End Sub

        ''' <summary>
        '''   Given the reference points draw a Bounding box that contains the whole measurement 
        '''   1) The two points. 
        '''   2) The callout points, if the callout direction is set.
        ''' </summary>
        ''' <returns>a useful Bounding Box to aid in allowing the user to pick this entity for selections</returns>
        Public Function GetBoundingBox() As BoundingBox3d
            ' The box always holds both end points. The callout corners are added once the callout
            ' offset has been cached, which lets the user pick the measurement by its bracket as
            ' well as by the segment.
            Dim bbox As New BoundingBox3d()
            bbox.Combine(ModelPointsCache(0))
            bbox.Combine(ModelPointsCache(1))
            If ModelCalloutDirectionCache IsNot Nothing Then
                bbox.Combine(ModelPointsCache(0) + ModelCalloutDirectionCache)
                bbox.Combine(ModelPointsCache(1) + ModelCalloutDirectionCache)
            End If
            Return bbox
        End Function
        ''' <summary>
        '''   given a model coordinate callout offset, sets the callout length
        '''   Make sure the geometry is already set
        ''' </summary>
        ''' <param name="modelCalloutDirection">the desired callout direction in MODEL coordinates.</param>
        Public Sub SetCalloutLengthFromModelCalloutDirection(ByVal modelCalloutDirection As Vector3d)

            'Find the local coordinate callout length
            Dim canvas As ArtCanvas = CanvasCache
            'Get the model point of the END of the callout based on the direction
            Dim firstPointModelCoordinate As Vector3d = LocalPoints(0)
            Dim calloutModelCoordinate As Vector3d
            Dim isLocal As Boolean = False
            ' This round trip goes from local to model, adds the offset, then goes back to local.
            ' It needs a non-null CanvasCache and two entries in LocalPoints, so call it only
            ' after the geometry is set.
            calloutModelCoordinate = canvas.FromLocal(firstPointModelCoordinate, isLocal) + modelCalloutDirection
            'get the coordinate in LOCAL coordinates.
            Dim calloutLocalCoordinate As Vector3d = CanvasCache.ToLocal(calloutModelCoordinate)

            'Make sure the sign is consistent even if we are not looking from the normal direction.
            'The idea here is to create a potential polygon and find the orientation of that closed polygon. If it is clockwise, then our length is the current direction not the opposite.

            'now find the length between the calloutLocal and the FirstPointLocal
            Dim combinedLength As Double = (calloutLocalCoordinate - LocalPoints(0)).Length()

            Dim pointsForDecidingSign As New Polygon2d()
            pointsForDecidingSign.Add(LocalPoints(0).ToVector2d())
            pointsForDecidingSign.Add(calloutLocalCoordinate.ToVector2d())
            pointsForDecidingSign.Add(LocalPoints(1).ToVector2d())

            ' The sign comes from the winding of the triangle start, callout, end: +1 when it
            ' tests clockwise, -1 otherwise. A callout point exactly on the line gives a triangle
            ' with no area.
            Dim sign As Double = If(pointsForDecidingSign.IsClockwisePolygon(), 1.0, -1.0)

            ' The stored length is the full distance from the start point to the callout point,
            ' not its component across the line. For a line from (0,0) to (4,0), a callout point
            ' at (3,2) gives sqrt(9+4) ≈ 3.61, not 2.
            _calloutLength = combinedLength * sign
            ' This writes the field directly, so the entity is marked as needing saving even when
            ' the length is unchanged.
            MarkAsNeedingSaving()
        End Sub

        ''' <summary>
        ''' The mode is worked out from the canvas view type on every call, never stored. This keeps
        ''' labels in step with the current view.
        ''' </summary>
        Private Function GetCoordinateMode() As COORDINATE_MODE
            Dim coordinateMode As COORDINATE_MODE
            ' With no canvas the mode is XYZ, which the name lookup treats like XY. A view type
            ' not listed here also ends up as XY.
            If CanvasCache Is Nothing Then
                coordinateMode = COORDINATE_MODE.XYZ
            ElseIf TypeOf (CanvasCache.ViewSpec) Is ArtCanvasPlanView Then
                coordinateMode = COORDINATE_MODE.XY
            ElseIf TypeOf (CanvasCache.ViewSpec) Is ArtCanvasXZSliceView Then
                coordinateMode = COORDINATE_MODE.XZ
            ElseIf TypeOf (CanvasCache.ViewSpec) Is ArtCanvasYZSliceView Then
                coordinateMode = COORDINATE_MODE.YZ
            ElseIf TypeOf (CanvasCache.ViewSpec) Is ArtCanvasSDSliceView Then
                coordinateMode = COORDINATE_MODE.SD
            Else
                coordinateMode = COORDINATE_MODE.XY
            End If

            Return coordinateMode
        End Function


        ''' <summary>
        ''' The names come back through ByRef; the caller's initial empty strings are always
        ''' replaced, because every branch sets both.
        ''' </summary>
        Private Sub Get2DCoordinateNames(ByVal coordinateMode As COORDINATE_MODE, ByRef xCoordName As String, ByRef yCoordName As String)
            Select Case coordinateMode
                Case COORDINATE_MODE.XY
                    xCoordName = "X"
                    yCoordName = "Y"
                Case COORDINATE_MODE.XZ
                    xCoordName = "X"
                    yCoordName = "Z"
                Case COORDINATE_MODE.YZ
                    xCoordName = "Y"
                    yCoordName = "Z"
                Case COORDINATE_MODE.SD
                    ' The SD view uses "X*" for its horizontal local axis and "Z" for its vertical
                    ' one.
                    xCoordName = "X*"
                    yCoordName = "Z"
                ' This branch covers XYZ and any value outside the enum.
                Case Else
                    xCoordName = "X"
                    yCoordName = "Y"
            End Select
        End Sub
#End Region
    End Class

End Namespace
