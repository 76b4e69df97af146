' Defines the serializable setting structures used to draw mesh layers, and the cloneable
' LayerVectorSettings class that holds per-region vector line settings together with the selected
' U, V and W component indices, the color mode and a cached value range. Initialize fills the list
' with one hidden entry per region. HasSomethingToDraw needs at least one visible entry and at
' least one component index other than -1. Changing a component index resets the cached minimum
' and maximum so they can be worked out again. Clone goes through MemberCopy, which rebuilds every
' list entry and its size values instead of sharing them.
Imports SYMENIA.SYMENIAUtilities

Namespace SVSBEMesh
    Public Class LayerSettingStructures
#Region "Enumerator Type"
        ''' <summary>
        ''' Specific contour line type
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()> _
        Public Enum SPECIFIC_CONTOUR_LINE_TYPE
            WATERTABLE
            FREEZINGFRONT
            CONTAMINANTFRONT
            AIRPRESSUREFRONT
            ICEFRONT
        End Enum

        <Serializable()> _
        Public Enum SLICING_PLANE_DIRECTION
            NONE
            ARBITRARY
            VERTICAL
            HORIZONTAL
        End Enum

        <Serializable()> _
        Public Enum VECTOR_LINE_COLOR_VALUE
            NONE
            MAGNITUDE_RAINBOW
            MAGNITUDE_HEAT
            MAGNITUDE_GREY
            MAGNITUDE_AUTUMN
            MAGNITUDE_RED
            MAGNITUDE_DEFAULT
            REGION
        End Enum

        ''' <summary>
        ''' The names are in the same order as the VECTOR_LINE_COLOR_VALUE members, which are
        ''' numbered from 0 because they have no explicit values, so a list index can be cast
        ''' straight to the enum: index 3, "Grey", is MAGNITUDE_GREY, and index 7, "Region", is
        ''' REGION.
        ''' </summary>
        Public Shared Function GetVectorColorValueNames() As ArrayList
            Return New ArrayList(New String() {"None", "Rainbow", "Heat", "Grey", "Autumn", "Red Gradient", "Default", "Region"})
        End Function
#End Region

#Region "Structures for One Dimension SYMENIA"
#Region "One Dimension"
        <Serializable()> _
        Public Structure WATER_TABLE
            Public show As Boolean
            Public lineKey As Integer
            ''' <summary>
            ''' The point list is left out of XML serialization, so only show and lineKey are
            ''' written for a water table.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> _
            Public pointsList As List(Of Double)
        End Structure

        <Serializable()> _
        Public Structure NODE
            Public showNode As Boolean
            Public nodePointWeight As Integer
            ''' <summary>
            ''' The Color field is not written to XML directly; the string property below is written
            ''' under the element name "nodePointColor" and converts to and from the field through
            ''' SVSXMLHelper.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> _
            Public nodePointColor As System.Drawing.Color
            <Xml.Serialization.XmlElement("nodePointColor")> _
            Public Property XmlNodePointColor() As String
                Get
                    Return SVSXMLHelper.SerializeColor(nodePointColor)
                End Get
                Set(ByVal value As String)
                    nodePointColor = SVSXMLHelper.DeserializeColor(value)
                End Set
            End Property
            Public showNodeNumber As Boolean
            Public fontKey As Integer 'index of the font setting list
            Public fontHighlightKey As Integer 'index of font style
        End Structure

        <Serializable()> _
        Public Structure MESH
            Public showMesh As Boolean
            Public showDeformedMesh As Boolean
            Public lineKey As Integer
        End Structure

        <Serializable()> _
        Public Structure REGION
            Public showRegion As Boolean
            Public showBoundary As Boolean
            Public lineKey As Integer
            Public fillKey As Integer
        End Structure

        <Serializable()> _
        Public Structure VALUE_BLANKING
            Public active As Boolean
            Public variable As Integer
            Public compareCondition As Integer
            Public isConstant As Boolean
            Public contantValue As Single
            Public variableIndex As Integer
        End Structure

        <Serializable()> _
        Public Structure VECTOR_LINE
            Public showVectorLine As Boolean
            Public lineKey As Integer 'key of line setting list
            ''' <summary>
            ''' Each size pairs a scaling mode with a number; Initialize sets these to percentage
            ''' scaling with 1, 30 and 100, and MemberCopy rebuilds them from Scaling and Size.
            ''' </summary>
            Public minLineSize As SVSCAD.CADDEF.OBJECTSIZE
            Public lineSize As SVSCAD.CADDEF.OBJECTSIZE
            Public maxLineSize As SVSCAD.CADDEF.OBJECTSIZE
            Public arrowHeadKey As Integer 'key of line setting list
        End Structure

        <Serializable()> _
        Public Structure CONTOUR
            Public showContour As Boolean 'color/translucent/line??
            Public showTranslucency As Boolean
            Public alphaValue As Single
            Public showIsoSurface As Boolean 'surface/solid
        End Structure

        <Serializable()> _
        Public Structure CROSS
            Public showCrossLine As Boolean
            Public compressionLineKey As Integer 'compression
            Public extensionLineKey As Integer 'extension
        End Structure

        <Serializable()> _
        Public Structure SLICING_PLANE
            Public show As Boolean
            Public A As Single
            Public B As Single
            Public C As Single
            Public D As Single
            Public cutting_Direction As SLICING_PLANE_DIRECTION
            ''' <summary>
            ''' The same pattern as NODE: the Color field is skipped, and XmltheColor writes it as a
            ''' string under the element name "theColor".
            ''' </summary>
            <Xml.Serialization.XmlIgnore()> _
            Public theColor As Drawing.Color
            <Xml.Serialization.XmlElement("theColor")> _
            Public Property XmltheColor() As String
                Get
                    Return SVSXMLHelper.SerializeColor(theColor)
                End Get
                Set(ByVal value As String)
                    theColor = SVSXMLHelper.DeserializeColor(value)
                End Set
            End Property
            'False indicates using file; TRUE indicates recalculating the slice file
            Public recalculate As Boolean
            Public surfaceIndex As Integer
            Public strLineNumber1 As String
            Public strLineNumber2 As String
            Public strLineNumber3 As String
            Public sngV1 As Single
            Public sngV2 As Single
            Public sngV3 As Single
        End Structure

#Region "Solid (Structural) Slicing"
        <Serializable()> _
        Public Structure SLICING
            Public showSlicing As Boolean
            Public showTranslucency As Boolean
            Public alphaValue As Single
        End Structure
#End Region
#End Region

#End Region
    End Class

#Region "Layer Vector Settings"
    <Serializable()> _
    Public Class LayerVectorSettings
        Implements ICloneable

#Region "member variables"
        ''' <summary>
        ''' Holds one entry per region after Initialize, in region order, and is written to XML as
        ''' Vector_Setting_List with Vector_Setting items.
        ''' </summary>
        <Xml.Serialization.XmlArray("Vector_Setting_List")> _
            <Xml.Serialization.XmlArrayItem("Vector_Setting")> _
            Public LayerInfoList As List(Of LayerSettingStructures.VECTOR_LINE) = New List(Of LayerSettingStructures.VECTOR_LINE)
        ''' <summary>
        ''' A value of -1 means that no component is selected; HasSomethingToDraw counts a component
        ''' as set only when its index differs from -1.
        ''' </summary>
        Private varU As Integer = -1
        Private varV As Integer = -1
        Private varW As Integer = -1
        Private colorValue As LayerSettingStructures.VECTOR_LINE_COLOR_VALUE = LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_RAINBOW
        Private blnFixedLength As Boolean = False
        Private blnAverage As Boolean = False
        Private theIntervals As Integer = 1
        Private _useLocalContouring As Boolean = True

        'Not saved
        Private minValue As Single = Single.MaxValue
        ''' <summary>
        ''' Starting the minimum at Single.MaxValue and the maximum at Single.MinValue gives an
        ''' inverted range (minimum above maximum); the U, V and W setters restore this same state
        ''' whenever the selected component changes.
        ''' </summary>
        Private maxValue As Single = Single.MinValue
        ''' <summary>
        ''' Starts as True and is exposed through NeedToRecalculated; Initialize sets it to True
        ''' again, and Clone copies it unchanged.
        ''' </summary>
        Private blnChanged As Boolean = True
#End Region

#Region "intialize"
        ''' <summary>
        ''' Discards all existing entries and adds one hidden entry per region, each with line key
        ''' 180, arrowhead key 180 and sizes of 1, 30 and 100 percent; a count of zero or less
        ''' leaves the list empty.
        ''' </summary>
        Public Sub Initialize(ByVal totalNumberOfRegions As Integer)
            LayerInfoList.Clear()
            For j As Integer = 0 To totalNumberOfRegions - 1
                ' Every field is assigned on each pass, so nothing carries over from the previous
                ' iteration, and Add stores a copy of the structure in the list.
                Dim xLine As LayerSettingStructures.VECTOR_LINE
                xLine.showVectorLine = False
                xLine.lineKey = 180
                xLine.minLineSize = New SVSCAD.CADDEF.OBJECTSIZE(SVSCAD.CADDEF.OBJECTSCALING.PERCENTAGE, 1)
                xLine.lineSize = New SVSCAD.CADDEF.OBJECTSIZE(SVSCAD.CADDEF.OBJECTSCALING.PERCENTAGE, 30)
                xLine.maxLineSize = New SVSCAD.CADDEF.OBJECTSIZE(SVSCAD.CADDEF.OBJECTSCALING.PERCENTAGE, 100)
                xLine.arrowHeadKey = 180
                LayerInfoList.Add(xLine)
            Next

            ' Marks the settings as changed, so NeedToRecalculated reports True after the regions
            ' are rebuilt.
            blnChanged = True
        End Sub
#End Region

#Region "Vector Color Map"
        ''' <summary>
        ''' Maps the stored color mode to a color scheme and builds a color map from it, passing 256
        ''' to the constructor. NONE and REGION fall through to Case Else and use DEFAULT. For
        ''' example, MAGNITUDE_RAINBOW gives PASTELS, and MAGNITUDE_HEAT gives TRUE_TEMPERATURE when
        ''' isMetric is True.
        ''' </summary>
        Public Function GenerateVectorColorMap(ByVal isMetric As Boolean) As SYMENIAUtilities.SYMENIAColorMap
            Dim color_scheme As SVSFEModels.GeneralDEF.COLOR_SCHEME = SVSFEModels.GeneralDEF.COLOR_SCHEME.DEFAULT
            Select Case colorValue
                Case LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_AUTUMN
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.AUTUMN
                Case LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_DEFAULT
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.DEFAULT
                Case LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_GREY
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.GREY
                Case LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_HEAT
                    ' The imperial temperature scheme is the default, and the next line replaces
                    ' it only for metric units.
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE_IMPERIAL
                    If isMetric Then
                        color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.TRUE_TEMPERATURE
                    End If
                Case LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_RAINBOW
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.PASTELS
                Case LayerSettingStructures.VECTOR_LINE_COLOR_VALUE.MAGNITUDE_RED
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.RED
                Case Else
                    color_scheme = SVSFEModels.GeneralDEF.COLOR_SCHEME.DEFAULT
            End Select
            Return New SYMENIAUtilities.SYMENIAColorMap(color_scheme, 256)
        End Function
#End Region

#Region "Availability"
        ''' <summary>
        ''' Returns True only if at least one region entry is visible and at least one of U, V or W
        ''' is set. An empty list gives False. For example, one visible entry with U = 2 and V = W =
        ''' -1 gives True, while every entry hidden gives False whatever the indices are.
        ''' </summary>
        Public Function HasSomethingToDraw() As Boolean
            'First check
            Dim blnHaswaterTable As Boolean = False 'default settings

            For j As Integer = 0 To LayerInfoList.Count - 1
                If LayerInfoList(j).showVectorLine Then
                    blnHaswaterTable = True
                    Exit For
                End If
            Next
            If Not blnHaswaterTable Then Return False

            'Second check
            If Me.UIndex <> -1 OrElse Me.VIndex <> -1 OrElse Me.WIndex <> -1 Then Return True

            Return False
        End Function
#End Region

#Region "clone"
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim newObj As New LayerVectorSettings
            newObj.MemberCopy(Me)
            Return newObj
        End Function

        ''' <summary>
        ''' Deep-copies the state of obj into this instance; CType throws if obj is not a
        ''' LayerVectorSettings. A Nothing source list leaves this list as Nothing too. Each entry
        ''' is rebuilt with new OBJECTSIZE values made from Scaling and Size. The changed flag and
        ''' the cached minimum and maximum are copied as well, so a clone keeps any range already
        ''' worked out.
        ''' </summary>
        Private Sub MemberCopy(ByVal obj As Object)
            Dim tmpObj As LayerVectorSettings = CType(obj, LayerVectorSettings)
            'Copy general member variables
            LayerInfoList = Nothing
            If tmpObj.LayerInfoList IsNot Nothing Then
                LayerInfoList = New List(Of LayerSettingStructures.VECTOR_LINE)
                For Each xLine As LayerSettingStructures.VECTOR_LINE In tmpObj.LayerInfoList
                    Dim tmpLine As New LayerSettingStructures.VECTOR_LINE
                    tmpLine.showVectorLine = xLine.showVectorLine
                    tmpLine.lineKey = xLine.lineKey
                    tmpLine.minLineSize = New SVSCAD.CADDEF.OBJECTSIZE(xLine.minLineSize.Scaling, xLine.minLineSize.Size)
                    tmpLine.lineSize = New SVSCAD.CADDEF.OBJECTSIZE(xLine.lineSize.Scaling, xLine.lineSize.Size)
                    tmpLine.maxLineSize = New SVSCAD.CADDEF.OBJECTSIZE(xLine.maxLineSize.Scaling, xLine.maxLineSize.Size)
                    tmpLine.arrowHeadKey = xLine.arrowHeadKey
                    LayerInfoList.Add(tmpLine)
                Next
            End If

            varU = tmpObj.varU
            varV = tmpObj.varV
            varW = tmpObj.varW
            colorValue = tmpObj.colorValue
            blnFixedLength = tmpObj.blnFixedLength
            blnAverage = tmpObj.blnAverage
            theIntervals = tmpObj.theIntervals
            blnChanged = tmpObj.blnChanged
            _useLocalContouring = tmpObj._useLocalContouring

            minValue = tmpObj.minValue
            maxValue = tmpObj.maxValue
        End Sub
#End Region

#Region "properties"
        ''' <summary>
        ''' The setter returns early when the value is the same, so the cached range is kept. A real
        ''' change, for example from -1 to 3, resets the minimum to Single.MaxValue and the maximum
        ''' to Single.MinValue; VIndex and WIndex behave the same way.
        ''' </summary>
        Public Property UIndex() As Integer
            Get
                Return varU
            End Get
            Set(ByVal value As Integer)
                If varU = value Then Exit Property
                varU = value
                minValue = Single.MaxValue
                maxValue = Single.MinValue
            End Set
        End Property
        Public Property VIndex() As Integer
            Get
                Return varV
            End Get
            Set(ByVal value As Integer)
                If varV = value Then Exit Property
                varV = value
                minValue = Single.MaxValue
                maxValue = Single.MinValue
            End Set
        End Property
        Public Property WIndex() As Integer
            Get
                Return varW
            End Get
            Set(ByVal value As Integer)
                If varW = value Then Exit Property
                varW = value
                minValue = Single.MaxValue
                maxValue = Single.MinValue
            End Set
        End Property
        ''' <summary>
        ''' Unlike the component indices, changing the color mode resets neither the cached range
        ''' nor the changed flag.
        ''' </summary>
        Public Property LineColorValue() As LayerSettingStructures.VECTOR_LINE_COLOR_VALUE
            Get
                Return colorValue
            End Get
            Set(ByVal value As LayerSettingStructures.VECTOR_LINE_COLOR_VALUE)
                colorValue = value
            End Set
        End Property
        Public Property ShowAsFixedLength() As Boolean
            Get
                Return blnFixedLength
            End Get
            Set(ByVal value As Boolean)
                blnFixedLength = value
            End Set
        End Property
        Public Property ShowAsAverage() As Boolean
            Get
                Return blnAverage
            End Get
            Set(ByVal value As Boolean)
                blnAverage = value
            End Set
        End Property
        Public Property Intervals() As Integer
            Get
                Return theIntervals
            End Get
            Set(ByVal value As Integer)
                theIntervals = value
            End Set
        End Property
        Public Property UseLocalContouring() As Boolean
            Get
                Return _useLocalContouring
            End Get
            Set(ByVal value As Boolean)
                _useLocalContouring = value
            End Set
        End Property

        ''' <summary>
        ''' Excluded from XML like MaximumValue, so the range is not saved and a loaded instance
        ''' starts from the inverted initial range.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Public Property MinimumValue() As Single
            Set(ByVal value As Single)
                Me.minValue = value
            End Set
            Get
                Return Me.minValue
            End Get
        End Property
        <Xml.Serialization.XmlIgnore()> _
        Public Property MaximumValue() As Single
            Set(ByVal value As Single)
                Me.maxValue = value
            End Set
            Get
                Return Me.maxValue
            End Get
        End Property
        ''' <summary>
        ''' The U, V and W setters do not change this flag; in this class only Initialize sets it to
        ''' True, and Clone copies it.
        ''' </summary>
        <Xml.Serialization.XmlIgnore()> _
        Public Property NeedToRecalculated() As Boolean
            'True indicates need to check the file; 
            'False indicates that current layer exists in its file.
            Set(ByVal value As Boolean)
                blnChanged = value
            End Set
            Get
                Return blnChanged
            End Get
        End Property
#End Region

    End Class
#End Region
End Namespace
