' Holds the drawing definitions shared by the CAD code: enumerations for selection modes, line
' styles, axes, size units and fill textures, and small serializable value classes built on them.
' LINE_STROKE keeps a colour, weight and style, and sends the colour to XML as a string through
' SVSXMLHelper. OBJECTSIZE pairs one number with the unit it is measured in, and converts between
' screen pixels, model units and a percentage of the model width. To do that, the caller passes in
' the current model width in both model units and pixels. ARROWHEAD holds an OBJECTSIZE for its
' size next to plain numeric settings, and TextureName turns a TEXTURE value into a display label.
Imports System.Drawing
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities


Namespace SVSCAD
<Serializable()> Public Class CADDEF


    ''' <summary>
    ''' No As clause is given, so the type is inferred from the literal as Integer.
    ''' </summary>
    Public Const SVSEPS_DEPTH_FACTOR = 1000
    Public Const SYMENIA_ZOOM_STEP As Single = 0.05


#Region "Enumerations"
    ''' <summary>
    ''' Runs from 0 to 6; sNone is 0, so it is also the value of any field of this type that has not
    ''' been set.
    ''' </summary>
    Public Enum SELECT_MODE
        sNone = 0


        sArtText = 1


        sFlowLine = 2
        sSlopeLimitSymbol = 3
        sSlopeMinimumSlipSurface = 4


        sTunnel = 5


        sBorehole = 6


    End Enum


    <Serializable()> Public Enum SYMENIA_LINE_STYLE
        SOLID = 0
        DASHED = 1
        DOTTED = 2
        DASH_DOT = 3
        DASH_DOT_DOT = 4
    End Enum

    ''' <summary>
    ''' Axis of CADAxisSettings3D.axisType (0 is x, 1 is y, 2 is z, as in CADAxisSettings).
    ''' </summary>
    <Serializable()> Public Enum SYMENIA_AXIS_TYPE
        SYMENIA_AXIS_X = 0
        SYMENIA_AXIS_Y = 1
        SYMENIA_AXIS_Z = 2
    End Enum


    ''' <summary>
    ''' Tells which unit OBJECTSIZE.Size is in. XmlSerializer writes enum members by name, so
    ''' renaming a member breaks files that already hold the old name.
    ''' </summary>
    <Serializable()>
    Public Enum OBJECTSCALING
        SCREENUNITS = 0
        MODELUNITS = 1
        PERCENTAGE = 2
    End Enum


    <Serializable()> Public Enum TEXTURE
        ' Texture indexes. It is very important these numbers not change in future
        ' revisions of the code. This number is saved in the CADFile.
        NONE = -1
        ''' <summary>
        ''' NONE is set to -1 explicitly, so this member is 0 and each later one is one more than
        ''' the one before. Inserting a member anywhere shifts the stored values of every texture
        ''' after it.
        ''' </summary>
        AGGREGATE_COURSE
        AGGREGATE_COURSE_OPAQUE
        AGGREGATE_COURSE_TRANSPARENT
        AGGREGATE_FINE
        AGGREGATE_FINE_OPAQUE
        AGGREGATE_FINE_TRANSPARENT
        BIRDFEET
        BLOCKDOT
        BRICK
        BUMPY
        CAPSULES
        CLAY
        CLOSED_ELLIPSE
        COURSE_GRAIN
        CROSSHAIR
        CROSS_1
        CROSS_2
        DARK_CLAY
        DARK_GRAY
        DASH
        DASH_RANDOM
        DIAGONAL_LINE1_NORMAL
        DIAGONAL_LINE1_THICK
        DIAGONAL_LINE1_THIN
        DIAGONAL_LINE2_NORMAL
        DIAGONAL_LINE2_THICK
        DIAGONAL_LINE2_THIN
        FINE_GRAIN
        GRAVEL
        GRID
        GRID2
        HALFTONE_DOT_10
        HALFTONE_DOT_20
        HALFTONE_DOT_30
        HALFTONE_DOT_40
        HALFTONE_DOT_50
        HALFTONE_DOT_60
        HALFTONE_DOT_70
        HALFTONE_DOT_80
        HALFTONE_DOT_90
        HATCHING
        HATCHING_DENSE
        HATCHING_DOUBLELINE
        HORIZONTAL_DASH_RANDOM
        HORIZONTAL_LINE1
        HORIZONTAL_LINE2_THICK
        HORIZONTAL_LINE2_THIN
        HORIZONTAL_LINE3_THICK
        HORIZONTAL_LINE3_THIN
        LIGHT_BLUE
        MED_GRAIN
        MEZZOTINT1
        MUD
        OPEN_ELLIPSE
        RIPPLE
        RIPPLE_THIN
        SAND
        SAND2
        SANDY
        SAND_COURSE
        SCOTCH_LINE2_HORIZONTAL
        SCOTCH_LINE2_VERTICAL
        SCOTCH_LINE_HORIZONTAL
        SCOTCH_LINE_VERTICAL
        SCRUB
        SHIFTING_SAND
        SLOPE
        SPATTER_MEZZO
        SPATTER_MEZZO2
        STAGGERED_STRATA
        STONES
        STONES_OPAQUE
        STONES_TRANSPARENT
        STRAW
        VERTICAL
        VERTICAL_LINE1
        VERTICAL_LINE2_THICK
        VERTICAL_LINE2_THIN
        VERTICAL_LINE3_THICK
        VERTICAL_LINE3_THIN
        V_HATCHING
        WATER
        WATER_DISTORTED
        WAVYDOT
        WAVY_MEZZO
        ''' <summary>
        ''' Not a texture. There are 85 real members from AGGREGATE_COURSE onward, so this is 85,
        ''' the texture count, and it bounds the valid range 0 to 84. TextureName returns "Unknown"
        ''' for it.
        ''' </summary>
        NUM_TEXTURES

    End Enum
#End Region


#Region "LINE_STROKE"
    ''' <summary>
    ''' One line's pen settings. A new instance is 1 px, solid and black from the property
    ''' initializers.
    ''' </summary>
    <Serializable()>
    Public Class LINE_STROKE


        ''' <summary>
        ''' XmlSerializer needs a parameterless constructor. This one keeps the initializer
        ''' defaults, which any elements in the XML then overwrite.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Writes the backing fields of the auto-implemented properties directly, so no setter
        ''' logic runs on these values.
        ''' </summary>
        Public Sub New(lw As Integer, ls As SYMENIA_LINE_STYLE, lc As Color)
            _LineWeight = lw
            _LineStyle = ls
            _LineColor = lc
        End Sub


        ''' <summary>
        ''' All three members are value types (Color is a structure), so the new stroke shares no
        ''' state with l. Passing Nothing raises NullReferenceException.
        ''' </summary>
        Public Sub New(l As LINE_STROKE)
            _LineWeight = l._LineWeight
            _LineStyle = l._LineStyle
            _LineColor = l._LineColor


        End Sub


        ''' <summary>
        ''' For example, a default stroke gives "1px SOLID Color [Black]", using Color's own text
        ''' form.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0}px {1} {2}", _LineWeight, _LineStyle.ToString(), _LineColor.ToString())
        End Function


        ''' <summary>
        ''' XmlSerializer skips this property. The colour goes to and from XML through XmlLineColor,
        ''' which keeps the element name LineColor.
        ''' </summary>
        <XmlIgnore()>
        Public Property LineColor As Color = Color.Black
        Public Property LineWeight As Integer = 1
        Public Property LineStyle As SYMENIA_LINE_STYLE = SYMENIA_LINE_STYLE.SOLID
        <XmlElement("LineColor")>
        Public Property XmlLineColor() As String
            Get
                Return SVSXMLHelper.SerializeColor(LineColor)
            End Get
            Set(value As String)


                ' Runs on deserialization, and on any direct assignment of a colour string.
                LineColor = SVSXMLHelper.DeserializeColor(value)
                ' A stored alpha of exactly 0 is raised to 255 with R, G and B kept, so a loaded
                ' stroke is never fully invisible. A partial alpha such as 128 is kept as it is.
                If LineColor.A = 0 Then
                    LineColor = Color.FromArgb(255, LineColor.R, LineColor.G, LineColor.B)
                End If


            End Set
        End Property


        ''' <summary>
        ''' Compares the three values, not references. Color's = operator also compares whether a
        ''' colour is named, so a stroke using Color.Black is not equal to one using
        ''' Color.FromArgb(0, 0, 0). An operand of Nothing raises NullReferenceException.
        ''' </summary>
        Shared Operator =(ByVal l As LINE_STROKE, ByVal r As LINE_STROKE) As Boolean


            Return l.LineColor = r.LineColor AndAlso
                    l.LineStyle = r.LineStyle AndAlso
                    l.LineWeight = r.LineWeight


        End Operator


        Shared Operator <>(ByVal l As LINE_STROKE, ByVal r As LINE_STROKE) As Boolean
            Return Not l = r
        End Operator


    End Class
#End Region


#Region "Texture Naming"
    ''' <summary>
    ''' Several labels fix the enum spelling, for example COURSE is shown as "Coarse". Any value
    ''' without a Case returns "Unknown", including NUM_TEXTURES or any integer cast to TEXTURE.
    ''' </summary>
    Public Shared Function TextureName(ByVal texture As TEXTURE) As String


        ' Convert the CADFile.Texture into a user understandable string


        Select Case texture


            Case TEXTURE.NONE
                Return "(None)"
            Case TEXTURE.AGGREGATE_COURSE
                Return "Aggregate, Coarse"
            Case TEXTURE.AGGREGATE_COURSE_OPAQUE
                Return "Aggregate, Coarse (Opaque)"
            Case TEXTURE.AGGREGATE_COURSE_TRANSPARENT
                Return "Aggregate, Coarse (Transparent)"
            Case TEXTURE.AGGREGATE_FINE
                Return "Aggregate, Fine"
            Case TEXTURE.AGGREGATE_FINE_OPAQUE
                Return "Aggregate, Fine (Opaque)"
            Case TEXTURE.AGGREGATE_FINE_TRANSPARENT
                Return "Aggregate, Fine (Transparent)"
            Case TEXTURE.BIRDFEET
                Return "Bird feet"
            Case TEXTURE.BLOCKDOT
                Return "Block dot"
            Case TEXTURE.BRICK
                Return "Brick"
            Case TEXTURE.BUMPY
                Return "Bumpy"
            Case TEXTURE.CAPSULES
                Return "Capsules"
            Case TEXTURE.CLAY
                Return "Clay"
            Case TEXTURE.CLOSED_ELLIPSE
                Return "Closed Ellipse"
            Case TEXTURE.COURSE_GRAIN
                Return "Coarse Grain"
            Case TEXTURE.CROSSHAIR
                Return "Crosshairs"
            Case TEXTURE.CROSS_1
                Return "Cross Lines"
            Case TEXTURE.CROSS_2
                Return "Cross Lines 2"
            Case TEXTURE.DARK_CLAY
                Return "Dark Clay"
            Case TEXTURE.DARK_GRAY
                Return "Dark Gray"
            Case TEXTURE.DASH
                Return "Dashes"
            Case TEXTURE.DASH_RANDOM
                Return "Dashes, Random"
            Case TEXTURE.DIAGONAL_LINE1_NORMAL
                Return "Diagonal Lines"
            Case TEXTURE.DIAGONAL_LINE1_THICK
                Return "Diagonal Lines, Thick"
            Case TEXTURE.DIAGONAL_LINE1_THIN
                Return "Diagonal Lines, Thin"
            Case TEXTURE.DIAGONAL_LINE2_NORMAL
                Return "Diagonal Lines, Reversed"
            Case TEXTURE.DIAGONAL_LINE2_THICK
                Return "Diagonal Lines, Reversed Thick"
            Case TEXTURE.DIAGONAL_LINE2_THIN
                Return "Diagonal Lines, Reversed Thin"
            Case TEXTURE.FINE_GRAIN
                Return "Fine Grain"
            Case TEXTURE.GRAVEL
                Return "Gravel"
            Case TEXTURE.GRID
                Return "Grid"
            Case TEXTURE.GRID2
                Return "Grid 2"
            Case TEXTURE.HALFTONE_DOT_10
                Return "Halftone Dots (10%)"
            Case TEXTURE.HALFTONE_DOT_20
                Return "Halftone Dots (20%)"
            Case TEXTURE.HALFTONE_DOT_30
                Return "Halftone Dots (30%)"
            Case TEXTURE.HALFTONE_DOT_40
                Return "Halftone Dots (40%)"
            Case TEXTURE.HALFTONE_DOT_50
                Return "Halftone Dots (50%)"
            Case TEXTURE.HALFTONE_DOT_60
                Return "Halftone Dots (60%)"
            Case TEXTURE.HALFTONE_DOT_70
                Return "Halftone Dots (70%)"
            Case TEXTURE.HALFTONE_DOT_80
                Return "Halftone Dots (80%)"
            Case TEXTURE.HALFTONE_DOT_90
                Return "Halftone Dots (90%)"
            Case TEXTURE.HATCHING
                Return "Hatching"
            Case TEXTURE.HATCHING_DENSE
                Return "Hatching, Dense"
            Case TEXTURE.HATCHING_DOUBLELINE
                Return "Hatching, Double Line"
            Case TEXTURE.HORIZONTAL_DASH_RANDOM
                Return "Horizontal Dashes, Random"
            Case TEXTURE.HORIZONTAL_LINE1
                Return "Horizontal Lines"
            Case TEXTURE.HORIZONTAL_LINE2_THICK
                Return "Horizontal Lines A, Thick"
            Case TEXTURE.HORIZONTAL_LINE2_THIN
                Return "Horizontal Lines A, Thin"
            Case TEXTURE.HORIZONTAL_LINE3_THICK
                Return "Horizontal Lines B, Thick"
            Case TEXTURE.HORIZONTAL_LINE3_THIN
                Return "Horizontal Lines B, Thin"
            Case TEXTURE.LIGHT_BLUE
                Return "Light Blue"
            Case TEXTURE.MED_GRAIN
                Return "Medium Grain"
            Case TEXTURE.MEZZOTINT1
                Return "Mezzotint"
            Case TEXTURE.MUD
                Return "Mud"
            Case TEXTURE.OPEN_ELLIPSE
                Return "Open Ellipse"
            Case TEXTURE.RIPPLE
                Return "Ripple"
            Case TEXTURE.RIPPLE_THIN
                Return "Ripple, Thin"
            Case TEXTURE.SAND
                Return "Sand"
            Case TEXTURE.SAND2
                Return "Sand 2"
            Case TEXTURE.SANDY
                Return "Sandy"
            Case TEXTURE.SAND_COURSE
                Return "Sand, Coarse"
            Case TEXTURE.SCOTCH_LINE2_HORIZONTAL
                Return "Scotch Line 2, Horizontal"
            Case TEXTURE.SCOTCH_LINE2_VERTICAL
                Return "Scotch Line 2, Vertical"
            Case TEXTURE.SCOTCH_LINE_HORIZONTAL
                Return "Scotch Line, Horizontal"
            Case TEXTURE.SCOTCH_LINE_VERTICAL
                Return "Scotch Line, Vertical"
            Case TEXTURE.SCRUB
                Return "Scrub"
            Case TEXTURE.SHIFTING_SAND
                Return "Shifting Sand"
            Case TEXTURE.SLOPE
                Return "Slope"
            Case TEXTURE.SPATTER_MEZZO
                Return "Spatter Mezzo"
            Case TEXTURE.SPATTER_MEZZO2
                Return "Spatter Mezzo 2"
            Case TEXTURE.STAGGERED_STRATA
                Return "Staggered Strata"
            Case TEXTURE.STONES
                Return "Stones"
            Case TEXTURE.STONES_OPAQUE
                Return "Stones (Opaque)"
            Case TEXTURE.STONES_TRANSPARENT
                Return "Stones (Transparent)"
            Case TEXTURE.STRAW
                Return "Straw"
            Case TEXTURE.VERTICAL
                Return "Vertical"
            Case TEXTURE.VERTICAL_LINE1
                Return "Vertical Lines"
            Case TEXTURE.VERTICAL_LINE2_THICK
                Return "Vertical Lines A, Thick"
            Case TEXTURE.VERTICAL_LINE2_THIN
                Return "Vertical Lines A, Thin"
            Case TEXTURE.VERTICAL_LINE3_THICK
                Return "Vertical Lines B, Thick"
            Case TEXTURE.VERTICAL_LINE3_THIN
                Return "Vertical Lines B, Thin"
            Case TEXTURE.V_HATCHING
                Return "Vertical Hatching"
            Case TEXTURE.WATER
                Return "Water"
            Case TEXTURE.WATER_DISTORTED
                Return "Water, Distorted"
            Case TEXTURE.WAVYDOT
                Return "Wavy Dots"
            Case TEXTURE.WAVY_MEZZO
                Return "Wavy Mezzo"
            Case Else
                Return "Unknown"
        End Select
    End Function
#End Region


#Region "OBJECTSIZE"
    ''' <summary>
    ''' A size is only meaningful together with its Scaling. Converting between units needs the
    ''' model width in model units and in pixels at the moment of the call, so a PERCENTAGE or
    ''' SCREENUNITS value changes its model-unit meaning when the view width changes.
    ''' </summary>
    <Serializable()>
    Public Class OBJECTSIZE


        ''' <summary>
        ''' Leaves the defaults: size 1, as a PERCENTAGE.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Sub New(scaling As OBJECTSCALING, size As Single)
            _scaling = scaling
            _size = size
        End Sub


        Public Sub New(objectSize As OBJECTSIZE)
            _scaling = objectSize._scaling
            _size = objectSize._size
        End Sub


        ''' <summary>
        ''' For example "10 PERCENTAGE".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0} {1}", _size, _scaling)
        End Function


        Private _scaling As OBJECTSCALING = OBJECTSCALING.PERCENTAGE
        ''' <summary>
        ''' Both members are written as XML attributes on the enclosing element, not as child
        ''' elements.
        ''' </summary>
        <XmlAttribute()>
        Public Property Scaling() As OBJECTSCALING
            Get
                Return _scaling
            End Get
            Set(value As OBJECTSCALING)
                _scaling = value
            End Set
        End Property


        Private _size As Single = 1
        <XmlAttribute()>
        Public Property Size() As Single
            Get
                Return _size
            End Get
            Set(value As Single)
                _size = value
            End Set
        End Property


        ''' <summary>
        ''' The size must be computed before _scaling is changed, because GetSizeAs reads the old
        ''' unit. For example, 10 PERCENTAGE with a model width of 200 becomes 20 MODELUNITS.
        ''' </summary>
        Public Sub ConvertTo(scale As OBJECTSCALING, wcModelWidth As Double, pxModelWidth As Integer)
            _size = GetSizeAs(scale, wcModelWidth, pxModelWidth)
            _scaling = scale
        End Sub


        ''' <summary>
        ''' Returns the stored size expressed in the requested unit and leaves the object unchanged.
        ''' The outer Select is the target unit and the inner one is the stored unit. For example,
        ''' 10 PERCENTAGE with a pixel width of 800 gives 80 SCREENUNITS.
        ''' </summary>
        Public Function GetSizeAs(scale As OBJECTSCALING, wcModelWidth As Double, pxModelWidth As Integer) As Single
            Select Case scale
                Case OBJECTSCALING.MODELUNITS
                    Select Case _scaling
                        Case OBJECTSCALING.PERCENTAGE
                            ' The arithmetic is done in Double because wcModelWidth is Double, and
                            ' the result is narrowed to Single on return.
                            Return ((_size / 100) * wcModelWidth)
                        Case OBJECTSCALING.SCREENUNITS
                            ' A pixel width of 0 is treated as 1, which avoids division by zero.
                            ' The same rule is used for every zero width below.
                            If pxModelWidth = 0 Then
                                Return CType(_size * wcModelWidth, Single)
                            Else
                                Return ((_size / pxModelWidth) * wcModelWidth)
                            End If
                    End Select
                Case OBJECTSCALING.PERCENTAGE
                    Select Case _scaling
                        Case OBJECTSCALING.MODELUNITS
                            ' With a model width of 0, 3 model units become 3 / 1 * 100 = 300
                            ' percent.
                            If wcModelWidth = 0 Then
                                Return _size * 100
                            Else
                                Return ((_size / wcModelWidth) * 100)
                            End If
                        Case OBJECTSCALING.SCREENUNITS
                            If pxModelWidth = 0 Then
                                Return _size * 100
                            Else
                                Return ((_size / pxModelWidth) * 100)
                            End If
                    End Select
                Case OBJECTSCALING.SCREENUNITS
                    Select Case _scaling
                        Case OBJECTSCALING.MODELUNITS
                            If wcModelWidth = 0 Then
                                Return _size * pxModelWidth
                            Else
                                ' For example, 5 model units with a model width of 200 and a pixel
                                ' width of 800 give 5 / 200 * 800 = 20 pixels.
                                Return CType((_size / wcModelWidth) * pxModelWidth, Single)
                            End If
                        Case OBJECTSCALING.PERCENTAGE
                            Return ((_size / 100) * pxModelWidth)
                    End Select
            End Select
            ' Reached when the target unit equals the stored unit, because no inner Case matches,
            ' so the size is returned as it is.
            Return _size


        End Function


        ''' <summary>
        ''' Does the reverse of GetSizeAs: size is given in unit scale and stored converted into the
        ''' object's current Scaling, which does not change. For example, with Scaling PERCENTAGE,
        ''' SetSizeAs(MODELUNITS, 30, 200, 800) stores 15. Here the model width is a Single, not a
        ''' Double as in GetSizeAs.
        ''' </summary>
        Public Sub SetSizeAs(scale As OBJECTSCALING, size As Single, wcModelWidth As Single, pxModelWidth As Integer)
            Select Case scale
                Case OBJECTSCALING.MODELUNITS
                    Select Case _scaling
                        Case OBJECTSCALING.PERCENTAGE
                            ' A zero width is treated as 1, the same as in GetSizeAs, so 30 model
                            ' units on a zero-width model store 3000 percent.
                            If wcModelWidth = 0 Then
                                _size = size * 100
                            Else
                                _size = (size / wcModelWidth) * 100
                            End If
                        Case OBJECTSCALING.SCREENUNITS
                            If wcModelWidth = 0 Then
                                _size = size * pxModelWidth
                            Else
                                _size = (size / wcModelWidth) * pxModelWidth
                            End If
                        Case Else
                            _size = size
                    End Select
                Case OBJECTSCALING.PERCENTAGE
                    Select Case _scaling
                        Case OBJECTSCALING.MODELUNITS
                            ' Dividing by the constant 100 needs no zero guard. A zero width
                            ' simply gives a size of 0.
                            _size = (size / 100) * wcModelWidth
                        Case OBJECTSCALING.SCREENUNITS
                            _size = (size / 100) * pxModelWidth
                        Case Else
                            _size = size
                    End Select
                Case OBJECTSCALING.SCREENUNITS
                    Select Case _scaling
                        Case OBJECTSCALING.MODELUNITS
                            If pxModelWidth = 0 Then
                                _size = size * wcModelWidth
                            Else
                                _size = (size / pxModelWidth) * wcModelWidth
                            End If
                        Case OBJECTSCALING.PERCENTAGE
                            If pxModelWidth = 0 Then
                                _size = size * 100
                            Else
                                _size = ((size / pxModelWidth) * 100)
                            End If
                        Case Else
                            _size = size
                    End Select
                ' Catches any target unit not listed, and stores the value unconverted.
                Case Else
                    _size = size


            End Select


        End Sub


    End Class
#End Region


#Region "ARROWHEAD"
    ''' <summary>
    ''' Only HeadSize carries a unit, by default 10 percent. HeadWidth and HeadCenter are plain
    ''' numbers stored as given, with defaults of 0.5 and 1.
    ''' </summary>
    <Serializable()>
    Public Class ARROWHEAD


        Public Sub New()
        End Sub
        ''' <summary>
        ''' Keeps the passed OBJECTSIZE reference itself, so a later ConvertTo or SetSizeAs on that
        ''' object also changes this arrowhead.
        ''' </summary>
        Public Sub New(headSize As OBJECTSIZE, headWidth As Single, headCenter As Single, head3D As Boolean, headDoubleEnded As Boolean)
            _HeadSize = headSize
            _HeadWidth = headWidth
            _HeadCenter = headCenter
            _Head3D = head3D
            _HeadDoubleEnded = headDoubleEnded
        End Sub


        Public Sub New(arrowHead As ARROWHEAD)
            ' The size gets its own OBJECTSIZE here, so resizing or converting the copy leaves the
            ' source arrowhead untouched. Every other member is a value type.
            _HeadSize = New OBJECTSIZE(arrowHead._HeadSize)
            _HeadWidth = arrowHead._HeadWidth
            _HeadCenter = arrowHead._HeadCenter
            _Head3D = arrowHead._Head3D
            _HeadDoubleEnded = arrowHead._HeadDoubleEnded
        End Sub


        ''' <summary>
        ''' For example, a default arrowhead gives "10 PERCENTAGE 0.5w 1c".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return String.Format("{0} {1}w {2}c", _HeadSize, _HeadWidth, _HeadCenter)
        End Function


        Private _HeadSize As New OBJECTSIZE(OBJECTSCALING.PERCENTAGE, 10)
        Public Property HeadSize() As OBJECTSIZE
            Get
                Return _HeadSize
            End Get
            Set(value As OBJECTSIZE)
                _HeadSize = value
            End Set
        End Property


        Private _HeadWidth As Single = 0.5
        Public Property HeadWidth() As Single
            Get
                Return _HeadWidth
            End Get
            Set(value As Single)
                _HeadWidth = value
            End Set
        End Property


        Private _HeadCenter As Single = 1
        Public Property HeadCenter() As Single
            Get
                Return _HeadCenter
            End Get
            Set(value As Single)
                _HeadCenter = value
            End Set
        End Property


        Private _Head3D As Boolean = False
        Public Property Head3D() As Boolean
            Get
                Return _Head3D
            End Get
            Set(value As Boolean)
                _Head3D = value
            End Set
        End Property


        Private _HeadDoubleEnded As Boolean = False
        Public Property HeadDoubleEnded() As Boolean
            Get
                Return _HeadDoubleEnded
            End Get
            Set(value As Boolean)
                _HeadDoubleEnded = value
            End Set
        End Property


    End Class


#End Region


End Class
End Namespace
