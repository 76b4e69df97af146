' Holds the settings of one slicing plane: the plane value, its picked points, line stroke,
' translucency and polygonization method. All of these are exposed through plain get/set
' properties with no validation. The constructor sets up a horizontal, visible, yellow plane
' flagged for recalculation and sets both surface indices to -1. SlicingPointList is marked
' XmlIgnore, so the points do not survive an XML round trip.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSBEMesh.LayerSettingStructures
Imports SYMENIA.SVSCAD.CADDEF

Namespace SVSFEModels
    <Serializable>
    Public Class OneSlicingInfo
        ''' <summary>
        ''' The constructor assigns members straight onto this field, so SLICING_PLANE is a
        ''' structure; the getter hands out a copy, so change it by assigning a whole new value back
        ''' through SlicingPlane.
        ''' </summary>
        Private _SlicingPlane As SLICING_PLANE
        Private _PointList As New List(Of SIMPLE_3D_POINT_D)
        Private _LineStroke As New LINE_STROKE(3, SYMENIA_LINE_STYLE.SOLID, Drawing.Color.Red)
        Private _polyMethod As GeneralDEF.POLYGONIZATION_METHOD = GeneralDEF.POLYGONIZATION_METHOD.RADAR_SWEEP
        Private blnShowLine As Boolean = True
        Private blnTranslucency As Boolean = True
        ''' <summary>
        ''' Stored as a Single and defaults to 0.5, and the TranslucenyValue setter accepts any
        ''' value without a range check.
        ''' </summary>
        Private dblTranValue As Single = 0.5
        Public SurfaceIndex1, SurfaceIndex2 As Integer
        ''' <summary>
        ''' Starts at -1, which is outside every valid list index.
        ''' </summary>
        Public SelectedPointIndex As Integer = -1

        Public Sub New()

            _SlicingPlane.cutting_Direction = SLICING_PLANE_DIRECTION.HORIZONTAL
            _SlicingPlane.recalculate = True
            _SlicingPlane.show = True
            _SlicingPlane.theColor = Drawing.Color.Yellow
            SurfaceIndex1 = -1
            SurfaceIndex2 = -1

        End Sub

        Public Property SlicingPlane As SLICING_PLANE
            Get
                Return (_SlicingPlane)
            End Get
            Set(value As SLICING_PLANE)
                _SlicingPlane = value
            End Set
        End Property
        ''' <summary>
        ''' The backing list is created with the field, so it is non-empty only after points are
        ''' added or a list is assigned; the setter can also store Nothing.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> Public Property SlicingPointList As List(Of SIMPLE_3D_POINT_D)
            Get
                Return (_PointList)
            End Get
            Set(value As List(Of SIMPLE_3D_POINT_D))
                _PointList = value
            End Set
        End Property

        Public Property LineStroke As LINE_STROKE
            Get
                Return (_LineStroke)
            End Get
            Set(value As LINE_STROKE)
                _LineStroke = value
            End Set
        End Property

        Public Property ShowTranslucency As Boolean
            Get
                Return (blnTranslucency)
            End Get
            Set(value As Boolean)
                blnTranslucency = value
            End Set
        End Property

        ''' <summary>
        ''' The property name, misspelling included, is what XML serialization uses, so renaming it
        ''' changes the stored element name.
        ''' </summary>
        Public Property TranslucenyValue As Single
            Get
                Return (dblTranValue)
            End Get
            Set(value As Single)
                dblTranValue = value
            End Set
        End Property

        Public Property ShowLine As Boolean
            Get
                Return (blnShowLine)
            End Get
            Set(value As Boolean)
                blnShowLine = value
            End Set
        End Property


        Public Property PolygonizationMethod As GeneralDEF.POLYGONIZATION_METHOD
            Get
                Return (_polyMethod)
            End Get
            Set(value As GeneralDEF.POLYGONIZATION_METHOD)
                _polyMethod = value
            End Set

        End Property

    End Class
End Namespace
