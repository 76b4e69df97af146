' Holds one model surface: its display settings, how it is defined (data grid, constant, another
' surface, or mesh), interpolation settings, and its geometry, stored either as an XY grid with
' one Z entry per node or as a 3D triangle mesh. XmlSerializer reads and writes it under a Surface
' root. Several values are kept twice: an in-memory form marked XmlIgnore and a string or wrapper
' form that carries it to and from the file. Some older elements can be read but return Nothing,
' so they are never written again; ApplyLegacyData moves legacy mesh nodes into MeshNodes.
' ConvertSurfaceGridtoMesh and BuildPolylineFromGrid read Z at GridZs(yIndex * GridXs.Count +
' xIndex). DeepCopy makes new grid lists, meshes and line stroke, but leaves other reference
' fields shared with the source.
Imports SYMENIA.SVLiteHandlers
Imports SYMENIA.SVSCAD
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.IO
Imports System.ComponentModel
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSCAD.CADDEF
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVATModels
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Extensions.CloneExtensions
Imports SYMENIA.SYMENIAView
Imports SYMENIA.SVColorControl
Imports System.Data
Imports System.Xml.Serialization
Imports System.Runtime.CompilerServices
Imports System.Math

Namespace SVSFEModels
    ''' <summary>
    ''' Clone and DeepCopy return the same kind of copy, because Clone forwards to DeepCopy.
    ''' </summary>
    <Serializable()> _
    <XmlRoot("Surface")> _
    Public Class OneSurface
        Implements ICloneable
        Implements IDeepCopy

        ''' <summary>
        ''' ModifierSurfaceRelative treats any value at or below this threshold as unset and stores
        ''' 0 in its place, so Double.MinValue also becomes 0.
        ''' </summary>
        Private Const SINGLETOLERANCE As Single = -1.0E+30
        ''' <summary>
        ''' NaN marks the smoothing wavelength as unset; IsSmoothWavelengthValid rejects NaN.
        ''' </summary>
        Private Const DefaultSmoothWavelength As Double = Double.NaN
#Region "Variables"
        Public Enabled As Boolean = True

        Private _SurfaceName As String
        Private _SurfaceID As Integer
        Private _key As Integer

        Private _ShowSurface As Boolean = True
        Private _ShowWaterTable As Boolean = False
        Private _ShowGrid As Boolean = False
        Private _ShowBC As Boolean = True
        '
        Private _SurfaceOption As SURFACE_DEFINITION_OPTIONS = SURFACE_DEFINITION_OPTIONS.DATA
        Private _SurfaceDefinition As String
        Private _SurfaceExpression As String
        Private _SurfaceMemoExpression As String
        '
        Private _RelativeSurfaceID As Integer = -1
        Private _ModifierSurfaceRelative As Double = 0

        ''' <summary>
        ''' TestOverlappingSurfaces compares grid Z against this value only when the neighbouring
        ''' surface's option is CONSTANT.
        ''' </summary>
        Private _SurfaceConstant As Double = Double.MinValue
        '
        Private _IncludeMax As Boolean = False
        Private _IncludeMin As Boolean = False
        '
        Private _MaxOption As SURFACE_MAX_MIN_OPTION = SURFACE_MAX_MIN_OPTION.SURFACE
        Private _MinOption As SURFACE_MAX_MIN_OPTION = SURFACE_MAX_MIN_OPTION.SURFACE
        '
        Private _SurfaceMax As Integer
        Private _SurfaceMin As Integer
        Private _ModifierMax As Double = 0
        Private _ModifierMin As Double = 0
        '
        Private _SeparationMax As Double = Double.MinValue
        Private _SeparationMin As Double = Double.MinValue
        '
        Private _WriteOrder As Integer
        '
        Private _FillSurface As Boolean = False
        Private _FillColor As Color = Color.CornflowerBlue


        ''' <summary>
        ''' DeepCopy builds a new LINE_STROKE from this one, so a copy's stroke is a separate
        ''' object.
        ''' </summary>
        Private _LineStroke As New SVSCAD.CADDEF.LINE_STROKE(1, SVSCAD.CADDEF.SYMENIA_LINE_STYLE.DASH_DOT_DOT, Color.DeepSkyBlue)

        Private blnShowTranslucency As Boolean = False
        Private alphaValue As Single = 0.5
        '' KEEP THE XY GRID FOR VISUALIZING ONLY
        ' It will be very complicated if we change grid and remap the z back to the original points
        ' The xy may be changed from time to time to show the z grid as smooth as possible for the user.

        <XmlIgnore> Public GridXs As List(Of Double) = New List(Of Double)
        ''' <summary>
        ''' These three lists are XmlIgnore and are saved through the GridX/XMLGridXs style property
        ''' pairs below. Code that indexes GridZs by yIndex * GridXs.Count + xIndex needs at least
        ''' GridXs.Count * GridYs.Count entries.
        ''' </summary>
        <XmlIgnore> Public GridYs As List(Of Double) = New List(Of Double)
        <XmlIgnore> Public GridZs As List(Of GRID_Z) = New List(Of GRID_Z)

        Public SetNullOption As Z_SETNULLS = Z_SETNULLS.NONE
        Public DefaultZ As Double = 0


        '' Store the triangles of mesh instead.
        '' The mesh polygons are in 3D
        '' The indexes are formed into triplets
        Private _meshNodesLegacy As New Polygon3d
        ''' <summary>
        ''' Stays Nothing until a mesh is assigned, loaded or built; XMLMeshNodes then returns
        ''' Nothing, so no MeshNodesN element is written.
        ''' </summary>
        Private _meshNodes As Polygon3d = Nothing
        ''' <summary>
        ''' Each index points into _meshNodes; ConvertSurfaceGridtoMesh appends six per grid cell,
        ''' which makes two triangles.
        ''' </summary>
        Private _meshIndexes As List(Of Integer) = Nothing


        ''' <summary>
        ''' Nothing by default, so XmlSerializer writes these scatter elements only when a list has
        ''' been assigned.
        ''' </summary>
        <XmlArray("Scatter_Data_Y")> _
        <XmlArrayItem("Y", GetType(Single))> _
        Public LegacySY As List(Of Single) = Nothing
        <XmlArray("Scatter_Data_Z")> _
        <XmlArrayItem("Z", GetType(Single))> _
        Public LegacySZ As List(Of Single) = Nothing


        Public ScatterKey As Integer = -1

        'Default to regular grid for now since it's faster.
        Public InterpolationMethod As GRID_INTERPOLATION_METHOD = GRID_INTERPOLATION_METHOD.KRIGGING_2
        Public interpolationGridType As INTERPOLATION_GRID_TYPE = INTERPOLATION_GRID_TYPE.REGULAR


        Public kRange As Double = 0.3
        Public kZeroValue As Double = 0
        Public kSill As Double = 1
        Public kNumberOfPoints As Integer = 6
        Public kPointRadius As Double = 1
        Public RadiusElevScale As Double = 1
        Public kPowerSlope As Double = 1
        Public kPowerExponent As Double = 1

        Public kVariogram As KRIGGING_VARIOGRAM = KRIGGING_VARIOGRAM.SPHERICAL
        Public kDrift As KRIGGING_DRIFT = KRIGGING_DRIFT.NO_DRIFT

        Public kPointSelection As KRIGGING_POINT_SELECTION = KRIGGING_POINT_SELECTION.NEAREST_N

        Public kPointFilter As SELECT_POINTS = SELECT_POINTS.ALL
        Public kPointFilterRegion As List(Of Boolean) 'Flags indicating whether to add the indexed point to interpolation

        Public kUp As Boolean = False
        Public kUpThickness As Double = 0
        Public kDown As Boolean = False
        Public kDownThickness As Double = 0

        'Smoothing and fill options in PostProcess
        Private _SmoothSurface As Boolean = False
        ''' <summary>
        ''' A wavelength of 0 or less, or NaN, is replaced by this default in the SmoothWavelength
        ''' setter.
        ''' </summary>
        Private _SmoothWavelength As Double = DefaultSmoothWavelength

        Public Discontinuity_Soil_Index As Integer

        Public blnUseZForColumnBase As Boolean = True
#End Region

        <XmlIgnore>
        Public ShowWhileEditing As Boolean = False

        Private _DefinitionLock As Boolean = False
        Private _SurfaceMemoDefinition As String
        Private _isDefinitionLocklegacyvalid As Boolean = False

        ''' <summary>
        ''' Takes its Key from the data source, so a surface made this way gets an index that the
        ''' source hands out.
        ''' </summary>
        Public Sub New(svDataSource As SYMENIAFrontEndModelSource)
            _key = svDataSource.GetUniqueIndexID
        End Sub

        ''' <summary>
        ''' XmlSerializer needs a parameterless constructor; a surface made this way keeps Key at 0
        ''' until it is set or read from the Key attribute.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Empties only the grid lists. The mesh fields and all settings stay as they are.
        ''' </summary>
        Public Sub Clear()
            GridXs.Clear()
            GridYs.Clear()
            GridZs.Clear()
        End Sub

        Public Property SurfaceName() As String
            Get
                Return _SurfaceName
            End Get
            Set(ByVal value As String)
                _SurfaceName = value
            End Set
        End Property


        Public Property SurfaceID() As Integer
            Get
                Return _SurfaceID
            End Get
            Set(ByVal value As Integer)
                _SurfaceID = value
            End Set
        End Property

        <XmlAttribute()>
        Public Property Key As Integer
            Get
                Return _key
            End Get
            Set(ByVal value As Integer)
                _key = value
            End Set
        End Property

        Public Property ShowSurface() As Boolean
            Get
                Return _ShowSurface
            End Get
            Set(ByVal value As Boolean)
                _ShowSurface = value
            End Set
        End Property

        Public Property ShowGrid() As Boolean
            Get
                Return _ShowGrid
            End Get
            Set(ByVal value As Boolean)
                _ShowGrid = value
            End Set
        End Property

        Public Property ShowWaterTable() As Boolean
            Get
                Return _ShowWaterTable
            End Get
            Set(ByVal value As Boolean)
                _ShowWaterTable = value
            End Set
        End Property

        Public Property FillSurface() As Boolean
            Get
                Return _FillSurface
            End Get
            Set(ByVal value As Boolean)
                _FillSurface = value
            End Set
        End Property

        ''' <summary>
        ''' FillingColor is XmlIgnore, so this string is the only form in which the fill colour is
        ''' written to and read from the file.
        ''' </summary>
        <XmlElement("FillColor")>
        Public Property XmlFillColorType() As String
            Get
                Return SVSXMLHelper.SerializeColor(FillingColor)
            End Get
            Set(ByVal value As String)
                Me.FillingColor = SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        <XmlElement("Translucency")>
        Public Property ShowTranslucency() As Boolean
            Get
                Return blnShowTranslucency
            End Get
            Set(ByVal value As Boolean)
                blnShowTranslucency = value
            End Set
        End Property

        Public Property Alpha() As Single
            Get
                Return alphaValue
            End Get
            Set(ByVal value As Single)
                alphaValue = value
            End Set
        End Property

        Public Property LineStroke() As LINE_STROKE
            Get
                Return _LineStroke
            End Get
            Set(ByVal value As LINE_STROKE)
                _LineStroke = value
            End Set
        End Property

        Public Property SurfaceOption() As SURFACE_DEFINITION_OPTIONS
            Get
                Return _SurfaceOption
            End Get
            Set(ByVal value As SURFACE_DEFINITION_OPTIONS)
                _SurfaceOption = value
            End Set
        End Property

        Public Property SurfaceDefinition() As String
            Get
                Return _SurfaceDefinition
            End Get
            Set(ByVal value As String)
                _SurfaceDefinition = value
            End Set
        End Property

        Public Property SurfaceExpression() As String
            Get
                Return _SurfaceExpression
            End Get
            Set(value As String)
                _SurfaceExpression = value
            End Set
        End Property

        Public Property SurfaceMemoExpression() As String
            Get
                Return _SurfaceMemoExpression
            End Get
            Set(value As String)
                _SurfaceMemoExpression = value
            End Set
        End Property

        Public Property SurfaceConstant() As Double
            Get
                Return _SurfaceConstant
            End Get
            Set(ByVal value As Double)
                _SurfaceConstant = value
            End Set
        End Property

        Public Property RelativeSurfaceID() As Integer
            Get
                Return _RelativeSurfaceID
            End Get
            Set(ByVal value As Integer)
                _RelativeSurfaceID = value
            End Set
        End Property

        <XmlIgnore>
        Public Property ModifierSurfaceRelative() As Double
            Get
                Return _ModifierSurfaceRelative
            End Get
            Set(ByVal value As Double)
                ' NaN is not caught here, because any comparison with NaN is False, so a NaN value
                ' is stored and IsModifierSurfaceRelativeValid reports it.
                If value <= SINGLETOLERANCE Then
                    _ModifierSurfaceRelative = 0
                Else
                    _ModifierSurfaceRelative = value
                End If
            End Set
        End Property
        ''' <summary>
        ''' Writes NaN as "0". When reading, it applies the same floor rule as
        ''' ModifierSurfaceRelative.
        ''' </summary>
        <XmlElement("ModifierSurfaceRelative")>
        Public Property ModifierSurfaceRelativeFromSVM() As String
            Get
                If Double.IsNaN(_ModifierSurfaceRelative) Then
                    Return "0"
                End If
                Return _ModifierSurfaceRelative.ToString
            End Get
            Set(value As String)
                ' In Visual Basic a Nothing string compares equal to "", so a missing value also
                ' resets the modifier to 0.
                If value = "" Then
                    _ModifierSurfaceRelative = 0 'default to zero
                    Return
                End If
                ' Implicit string to Double conversion: a non-numeric string throws
                ' InvalidCastException here, unlike ModifierMaxFromSVM, which checks IsNumeric
                ' first.
                Dim scmDouble As Double = value
                If scmDouble <= SINGLETOLERANCE Then
                    _ModifierSurfaceRelative = 0
                Else
                    _ModifierSurfaceRelative = scmDouble
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only NaN counts as invalid; the setters already turn values at or below SINGLETOLERANCE
        ''' into 0.
        ''' </summary>
        Public Function IsModifierSurfaceRelativeValid() As Boolean
            Return Not Double.IsNaN(_ModifierSurfaceRelative)
        End Function

        Public Property IncludeMax() As Boolean
            Get
                Return _IncludeMax
            End Get
            Set(ByVal value As Boolean)
                _IncludeMax = value
            End Set
        End Property

        Public Property IncludeMin() As Boolean
            Get
                Return _IncludeMin
            End Get
            Set(ByVal value As Boolean)
                _IncludeMin = value
            End Set
        End Property

        Public Property MaxOption() As SURFACE_MAX_MIN_OPTION
            Get
                Return _MaxOption
            End Get
            Set(ByVal value As SURFACE_MAX_MIN_OPTION)
                _MaxOption = value
            End Set
        End Property

        Public Property MinOption() As SURFACE_MAX_MIN_OPTION
            Get
                Return _MinOption
            End Get
            Set(ByVal value As SURFACE_MAX_MIN_OPTION)
                _MinOption = value
            End Set
        End Property

        Public Property SurfaceMax() As Integer
            Get
                Return _SurfaceMax
            End Get
            Set(ByVal value As Integer)
                _SurfaceMax = value
            End Set
        End Property

        Public Property SurfaceMin() As Integer
            Get
                Return _SurfaceMin
            End Get
            Set(ByVal value As Integer)
                _SurfaceMin = value
            End Set
        End Property

        <XmlIgnore>
        Public Property ModifierMax() As Double
            Get
                Return _ModifierMax
            End Get
            Set(ByVal value As Double)
                _ModifierMax = value
            End Set
        End Property
        ''' <summary>
        ''' Reads any non-numeric text as 0 instead of throwing. ToString and the conversion back
        ''' both use the current culture.
        ''' </summary>
        <XmlElement("ModifierMax")>
        Public Property ModifierMaxFromSVM() As String
            Get
                Return _ModifierMax.ToString
            End Get
            Set(value As String)
                If IsNumeric(value) Then
                    _ModifierMax = value
                Else
                    _ModifierMax = 0 'default to zero
                End If
            End Set
        End Property

        <XmlIgnore>
        Public Property ModifierMin() As Double
            Get
                Return _ModifierMin
            End Get
            Set(ByVal value As Double)
                _ModifierMin = value
            End Set
        End Property

        ''' <summary>
        ''' Follows the same rules as ModifierMaxFromSVM, for the minimum modifier.
        ''' </summary>
        <XmlElement("ModifierMin")>
        Public Property ModifierMinFromSVM() As String
            Get
                Return _ModifierMin.ToString
            End Get
            Set(value As String)
                If IsNumeric(value) Then
                    _ModifierMin = value
                Else
                    _ModifierMin = 0 'default to zero
                End If
            End Set
        End Property

        Public Property SeparationMax() As Double
            Get
                Return _SeparationMax
            End Get
            Set(ByVal value As Double)
                _SeparationMax = value
            End Set
        End Property

        Public Property SeparationMin() As Double
            Get
                Return _SeparationMin
            End Get
            Set(ByVal value As Double)
                _SeparationMin = value
            End Set
        End Property

        Public Property WriteOrder() As Integer
            Get
                Return _WriteOrder
            End Get
            Set(ByVal value As Integer)
                _WriteOrder = value
            End Set
        End Property

        ''' <summary>
        ''' The array form is written only when XMLGridXs returns an empty string; otherwise the
        ''' getter returns a new empty list, so the coordinates are stored only once, under Grid_Xs.
        ''' </summary>
        <XmlArray("GridXs")>
        <XmlArrayItem("X")> Public Property GridX() As List(Of Double)
            Get
                If String.IsNullOrEmpty(XMLGridXs) Then
                    Return Me.GridXs
                Else
                    Return New List(Of Double)
                End If
            End Get
            Set(ByVal value As List(Of Double))
                ' A null or empty incoming list is ignored, so an empty GridXs element does not
                ' overwrite coordinates already read from Grid_Xs.
                If value IsNot Nothing AndAlso value.Count > 0 Then Me.GridXs = value
            End Set
        End Property
        ''' <summary>
        ''' The string form is the usual carrier for GridXs. Reading it replaces the whole list with
        ''' a newly parsed one.
        ''' </summary>
        <XmlElement("Grid_Xs")>
        Public Property XMLGridXs() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(GridXs, -1)
            End Get
            Set(value As String)
                GridXs = SVCommon.Utilities.Conversion.StringToList1D_Double(value)
            End Set
        End Property

        <XmlArray("GridYs")>
        <XmlArrayItem("Y")>
        Public Property GridY() As List(Of Double)
            Get
                If String.IsNullOrEmpty(XMLGridYs) Then
                    Return Me.GridYs
                Else
                    Return New List(Of Double)
                End If

            End Get
            Set(ByVal value As List(Of Double))
                If value IsNot Nothing AndAlso value.Count > 0 Then Me.GridYs = value
            End Set
        End Property
        <XmlElement("Grid_Ys")>
        Public Property XMLGridYs() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(GridYs, -1)
            End Get
            Set(value As String)
                GridYs = SVCommon.Utilities.Conversion.StringToList1D_Double(value)
            End Set
        End Property

        ''' <summary>
        ''' Uses the same either/or rule as GridX, checked against XMLGridZs.
        ''' </summary>
        <XmlArray("GridZs")>
        <XmlArrayItem("E", GetType(GRID_Z))>
        Public Property GridZ() As List(Of GRID_Z)
            Get
                If String.IsNullOrEmpty(XMLGridZs) Then
                    Return Me.GridZs
                Else
                    Return New List(Of GRID_Z)
                End If
            End Get
            Set(ByVal value As List(Of GRID_Z))
                If value IsNot Nothing AndAlso value.Count > 0 Then Me.GridZs = value
            End Set
        End Property
        ''' <summary>
        ''' Replaces GridZs with a newly parsed list. The grid methods then index it by yIndex *
        ''' GridXs.Count + xIndex.
        ''' </summary>
        <XmlElement("Grid_Zs")>
        Public Property XMLGridZs() As String
            Get
                Return SVCommon.Utilities.Conversion.GridZToString(GridZs, -1)
            End Get
            Set(value As String)
                GridZs = SVCommon.Utilities.Conversion.StringToGridZ(value)
            End Set
        End Property

        Public Property ShowBC() As Boolean
            Get
                Return _ShowBC
            End Get
            Set(ByVal value As Boolean)
                _ShowBC = value
            End Set
        End Property

        <XmlIgnore()>
        Public Property MeshNodes As Polygon3d
            Get
                Return _meshNodes
            End Get
            Set(ByVal value As Polygon3d)
                _meshNodes = value
            End Set
        End Property
        ''' <summary>
        ''' The getter always returns Nothing, so XmlSerializer never writes this older string
        ''' format; it is only read to fill _meshNodes.
        ''' </summary>
        <XmlElement("MeshNodes")>
        Public Property XMLOldMeshNodes As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                _meshNodes = SVCommon.Utilities.Conversion.StringToPolygon3D(value)
            End Set
        End Property
        ''' <summary>
        ''' Current mesh node format. The null-conditional returns Nothing when there is no mesh,
        ''' and XmlSerializer then leaves the element out.
        ''' </summary>
        <XmlElement("MeshNodesN")>
        Public Property XMLMeshNodes As Points3
            Get
                Return _meshNodes?.ToPoints3()
            End Get
            Set(ByVal value As Points3)
                _meshNodes = New Polygon3d(value)
            End Set
        End Property

        ' Reading data not saved in SVM anymore (to save file size).
        Public Property MeshNodesLegacy As Polygon3d
            Get
                Return _meshNodesLegacy
            End Get
            Set(ByVal value As Polygon3d)
                ' Starts as an empty Polygon3d rather than Nothing; ApplyLegacyData later moves
                ' its nodes into MeshNodes and sets it to Nothing.
                _meshNodesLegacy = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property MeshIndexes As List(Of Integer)
            Get
                Return _meshIndexes
            End Get
            Set(ByVal value As List(Of Integer))
                _meshIndexes = value
            End Set
        End Property
        ''' <summary>
        ''' Like XMLOldMeshNodes, this is read-only in practice: it returns Nothing, so only
        ''' IndicesN is written.
        ''' </summary>
        <XmlElement("MeshIndexes")>
        Public Property XMLOldMeshIndexes As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                _meshIndexes = SVCommon.Utilities.Conversion.StringToList1D_Integer(value)
            End Set
        End Property
        ''' <summary>
        ''' Returns Nothing for a null or empty index list, so IndicesN appears only when there are
        ''' triangles to save.
        ''' </summary>
        <XmlElement("IndicesN")>
        Public Property XMLMeshIndexes As Indices
            Get
                If Not _meshIndexes.IsNullOrEmpty Then
                    Return New Indices(_meshIndexes)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Indices)
                _meshIndexes = New List(Of Integer)(value.I)
            End Set
        End Property

        Public Property SmoothSurface() As Boolean
            Get
                Return _SmoothSurface
            End Get
            Set(ByVal value As Boolean)
                _SmoothSurface = value
            End Set
        End Property

        ''' <summary>
        ''' Callers get 0 for an unset wavelength, never NaN. Use IsSmoothWavelengthValid to tell
        ''' "unset" apart from a real value.
        ''' </summary>
        Public Property SmoothWavelength() As Double
            Get
                If Not Me.IsSmoothWavelengthValid() Then
                    Return 0
                Else
                    Return _SmoothWavelength
                End If
            End Get
            Set(ByVal value As Double)
                ' For example, setting -5 stores NaN; the getter then returns 0 and
                ' IsSmoothWavelengthValid returns False.
                _SmoothWavelength = value
                If Not Me.IsSmoothWavelengthValid() Then
                    _SmoothWavelength = DefaultSmoothWavelength
                End If
            End Set
        End Property

        ''' <summary>
        ''' Valid only for a finite value above zero; for example 2.5 passes, while 0 and NaN fail.
        ''' </summary>
        Public Function IsSmoothWavelengthValid() As Boolean
            Return Not Double.IsNaN(_SmoothWavelength) AndAlso _SmoothWavelength > 0
        End Function

        ''' <summary>
        ''' Returns the result of DeepCopy as Object, so callers must cast it to OneSurface.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return DeepCopy()
        End Function

        ''' <summary>
        ''' Starts from MemberwiseClone, which copies every field as it is, then swaps in new
        ''' containers for the grid lists, meshes and line stroke. kPointFilterRegion, LegacySY and
        ''' LegacySZ still refer to the source's lists.
        ''' </summary>
        Public Function DeepCopy() As Object Implements IDeepCopy.DeepCopy
            ' GridZs gets a new list but the same element values. Polygon3d and LINE_STROKE are
            ' rebuilt through their own constructors.
            Dim oOneSurface As OneSurface = DirectCast(Me.MemberwiseClone(), OneSurface)
            oOneSurface.ShowWhileEditing = False ' it should reset when clone
            If Me.GridXs IsNot Nothing Then
                oOneSurface.GridXs = New List(Of Double)(GridXs.Count)
                oOneSurface.GridXs.AddRange(Me.GridXs)
            End If

            If Me.GridYs IsNot Nothing Then
                oOneSurface.GridYs = New List(Of Double)(GridYs.Count)
                oOneSurface.GridYs.AddRange(Me.GridYs)
            End If

            If Me.GridZs IsNot Nothing Then
                oOneSurface.GridZs = New List(Of GRID_Z)(GridZs.Count)
                oOneSurface.GridZs.AddRange(Me.GridZs)
            End If

            ' MemberwiseClone copied the source reference, so the field is cleared first. It is
            ' rebuilt only when the source has legacy nodes.
            oOneSurface._meshNodesLegacy = Nothing
            If Me._meshNodesLegacy IsNot Nothing Then
                oOneSurface._meshNodesLegacy = New Polygon3d(Me._meshNodesLegacy)
            End If

            If Me._meshNodes IsNot Nothing Then
                oOneSurface._meshNodes = New Polygon3d(Me._meshNodes)
            End If

            If Me._meshIndexes IsNot Nothing Then
                oOneSurface._meshIndexes = New List(Of Integer)(Me._meshIndexes.Count)
                oOneSurface._meshIndexes.AddRange(Me._meshIndexes)
            End If

            If Me._LineStroke IsNot Nothing Then
                oOneSurface._LineStroke = New LINE_STROKE(Me._LineStroke)
            End If

            Return oOneSurface
        End Function

        ''' <summary>
        ''' Moves the surface's origin. For example, with offsetX 100, a grid X of 150 becomes 50. Z
        ''' values and the legacy mesh are left unchanged.
        ''' </summary>
        Public Sub Shift(ByVal offsetX As Double, ByVal offsetY As Double)
            If Me.GridXs IsNot Nothing Then
                For i = 0 To Me.GridXs.Count - 1
                    ' Each coordinate is turned into its string form and back before the offset is
                    ' subtracted.
                    Me.GridXs(i) = CDbl(Me.GridXs(i).ToString) - offsetX
                Next
            End If
            If Me.GridYs IsNot Nothing Then
                For i = 0 To Me.GridYs.Count - 1
                    Me.GridYs(i) = CDbl(Me.GridYs(i).ToString) - offsetY
                Next
            End If

            ' Mesh node X and Y move by the same offsets as the grid, so grid and mesh stay in the
            ' same frame.
            If Me._meshNodes IsNot Nothing AndAlso Me._meshNodes.Count > 0 Then
                For i = 0 To Me._meshNodes.Count - 1
                    Me._meshNodes(i).X = Me._meshNodes(i).X - offsetX
                    Me._meshNodes(i).Y = Me._meshNodes(i).Y - offsetY
                Next
            End If
        End Sub

        ''' <summary>
        ''' Moves nodes read into MeshNodesLegacy over to the current mesh. Afterwards the legacy
        ''' field is Nothing, so it is no longer written to the file.
        ''' </summary>
        Public Sub ApplyLegacyData()
            If Me._meshNodesLegacy IsNot Nothing AndAlso Me._meshNodesLegacy.Count > 0 Then
                ' Assigns the same object rather than a copy. An empty legacy polygon leaves any
                ' existing _meshNodes in place.
                Me._meshNodes = Me._meshNodesLegacy
            End If
            Me._meshNodesLegacy = Nothing
        End Sub
#Region "Display only for plot 2D and 3D"

        <XmlIgnore>
        Public Property FillingColor() As Color
            Get
                Return _FillColor
            End Get
            Set(ByVal value As Color)
                _FillColor = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Falls back to a generated name when SurfaceName is Nothing or empty, e.g. ID 3 gives
        ''' "Surface 3".
        ''' </summary>
        Public Function CurrentSurfaceName() As String
            If SurfaceName = "" Then
                Return "Surface " & _SurfaceID
            Else
                Return SurfaceName
            End If
        End Function

        ''' <summary>
        ''' Sets the Overlapped flag of each set grid node that lies below belowSurface or above
        ''' aboveSurface. It does this only when this surface and the neighbour are both DATA grids
        ''' with identical coordinates, or when the neighbour is a CONSTANT surface. Non-DATA
        ''' surfaces are left unchanged.
        ''' </summary>
        Public Sub TestOverlappingSurfaces(ByVal belowSurface As OneSurface, ByVal aboveSurface As OneSurface)
            If SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                Dim bTestBelow As Boolean = True
                Dim bTestAbove As Boolean = True
                ' bTestBelow ends up False only when both surfaces are DATA grids whose X and Y
                ' lists match in count and in every value exactly. Only then are nodes compared
                ' one by one; a Nothing neighbour leaves it True, which skips that comparison.
                If belowSurface IsNot Nothing Then
                    If belowSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                        bTestBelow = False
                        ' Different counts mean the grids cannot line up node by node, so the
                        ' per-node test is skipped.
                        If GridXs.Count = belowSurface.GridXs.Count AndAlso GridYs.Count = belowSurface.GridYs.Count Then
                            For i As Integer = 0 To GridXs.Count - 1
                                If GridXs(i) <> belowSurface.GridXs(i) Then
                                    bTestBelow = True
                                End If
                            Next i
                            For i As Integer = 0 To GridYs.Count - 1
                                If GridYs(i) <> belowSurface.GridYs(i) Then
                                    bTestBelow = True
                                End If
                            Next i
                        Else
                            bTestBelow = True
                        End If
                    End If
                End If
                If aboveSurface IsNot Nothing Then
                    If aboveSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                        bTestAbove = False
                        If GridXs.Count = aboveSurface.GridXs.Count AndAlso GridYs.Count = aboveSurface.GridYs.Count Then
                            For i As Integer = 0 To GridXs.Count - 1
                                If GridXs(i) <> aboveSurface.GridXs(i) Then
                                    bTestAbove = True
                                End If
                            Next i
                            For i As Integer = 0 To GridYs.Count - 1
                                If GridYs(i) <> aboveSurface.GridYs(i) Then
                                    bTestAbove = True
                                End If
                            Next i
                        Else
                            bTestAbove = True
                        End If
                    End If
                End If
                ' When the grids match, the loop reads the neighbour's GridZs at the same index i,
                ' which assumes its Z list is at least as long as this one.
                For i As Integer = 0 To GridZs.Count - 1
                    Dim gZ As GRID_Z = GridZs(i)
                    ' Unset nodes keep their old Overlapped value. A set node is reset to 0 and
                    ' then marked again by any test that fails.
                    If gZ.isSet = 1 Then
                        gZ.Overlapped = 0
                        If belowSurface IsNot Nothing Then
                            If belowSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                                If gZ.Z < belowSurface.SurfaceConstant Then
                                    gZ.Overlapped = 1
                                End If
                            End If
                        End If
                        ' Example: if this node's Z is 4 and the matching node below is set with Z
                        ' 5, the node is marked Overlapped. A below node that is not set is
                        ' ignored.
                        If Not bTestBelow Then
                            Dim belowZ As GRID_Z = belowSurface.GridZs(i)
                            If gZ.Z < belowZ.Z AndAlso belowZ.isSet = 1 Then
                                gZ.Overlapped = 1
                            End If
                        End If
                        If aboveSurface IsNot Nothing Then
                            If aboveSurface.SurfaceOption = SURFACE_DEFINITION_OPTIONS.CONSTANT Then
                                If gZ.Z > aboveSurface.SurfaceConstant Then
                                    gZ.Overlapped = 1
                                End If
                            End If
                        End If
                        ' Same rule mirrored: a set node above with a lower Z than this node marks
                        ' it Overlapped.
                        If Not bTestAbove Then
                            Dim aboveZ As GRID_Z = aboveSurface.GridZs(i)
                            If gZ.Z > aboveZ.Z AndAlso aboveZ.isSet = 1 Then
                                gZ.Overlapped = 1
                            End If
                        End If
                        ' The changed element is stored back in the list so the flag is kept,
                        ' whether GRID_Z is a structure or a class.
                        Me.GridZs(i) = gZ
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Turns the current grid into a mesh and sets SurfaceOption to MESH. Any earlier MeshNodes
        ''' and MeshIndexes are replaced.
        ''' </summary>
        Public Sub ConvertSurfaceGridtoMesh()
            Me.SurfaceOption = SURFACE_DEFINITION_OPTIONS.MESH
            ' With zero X or Y values, no nodes or triangles are made. A single column or row
            ' gives nodes but no triangles.
            Dim numX As Integer = Me.GridXs.Count
            Dim numY As Integer = Me.GridYs.Count

            ' To ensure that the node ordering in mesh polygon
            ' is the SAME as in the grid z value list (row by row)
            ' Also ensure that these 2 lists have exactly the same number of items.
            Me.MeshNodes = New Polygon3d
            Me.MeshIndexes = New List(Of Integer)

            Dim oVertex As Vector3d
            ' The X index runs in the outer loop, so the node for (i, j) lands at position i *
            ' numY + j in MeshNodes.
            For i As Integer = 0 To numX - 1
                For j As Integer = 0 To numY - 1
                    oVertex = New Vector3d
                    oVertex.X = GridXs(i)
                    oVertex.Y = GridYs(j)
                    ' Z is read from GridZs at numX * j + i, so GridZs needs at least numX * numY
                    ' entries or this line throws.
                    oVertex.Z = Me.GridZs(numX * j + i).Z
                    Me.MeshNodes.Add(oVertex)
                Next
            Next

            'Grid-to-mesh: add grid indices to mesh indices
            For j = 0 To numX - 2
                For k = 0 To numY - 2
                    ' Each cell (j, k) gives two triangles. For numY = 2 and cell (0, 0), the
                    ' indexes are 0, 2, 1 and then 3, 1, 2, which cover nodes (x0,y0), (x1,y0),
                    ' (x0,y1) and (x1,y1).
                    MeshIndexes.Add(j * numY + k)
                    MeshIndexes.Add((j + 1) * numY + k)
                    MeshIndexes.Add(j * numY + k + 1)
                    MeshIndexes.Add((j + 1) * numY + k + 1)
                    MeshIndexes.Add(j * numY + k + 1)
                    MeshIndexes.Add((j + 1) * numY + k)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Returns the grid nodes along one row or column between two points as a lazily evaluated
        ''' sequence, or Nothing. It returns Nothing when the surface is not DATA or when any
        ''' coordinate matches no grid value.
        ''' </summary>
        Public Function BuildPolylineFromGrid(startX As Double, startY As Double, endX As Double, endY As Double) As IEnumerable(Of Vector3d)
            ' Setting the function name gives the default result that is returned when no branch
            ' below assigns one.
            BuildPolylineFromGrid = Nothing
            If SurfaceOption = SURFACE_DEFINITION_OPTIONS.DATA Then
                '1. Find the starting and ending points index in the grid
                Dim startXIdx = 0
                ' Linear search for the first grid value within 0.0009 of the given coordinate. No
                ' match leaves the index equal to Count, which the check below treats as not
                ' found.
                While startXIdx < GridXs.Count
                    If Math.Abs(GridXs(startXIdx) - startX) < 0.0009 Then Exit While
                    startXIdx += 1
                End While
                Dim endXIdx = 0
                While endXIdx < GridXs.Count
                    If Math.Abs(GridXs(endXIdx) - endX) < 0.0009 Then Exit While
                    endXIdx += 1
                End While
                Dim startYIdx = 0
                While startYIdx < GridYs.Count
                    If Math.Abs(GridYs(startYIdx) - startY) < 0.0009 Then Exit While
                    startYIdx += 1
                End While
                Dim endYIdx = 0
                While endYIdx < GridYs.Count
                    If Math.Abs(GridYs(endYIdx) - endY) < 0.0009 Then Exit While
                    endYIdx += 1
                End While

                If startXIdx < GridXs.Count AndAlso endXIdx < GridXs.Count AndAlso startYIdx < GridYs.Count AndAlso endYIdx < GridYs.Count Then
                    ' Exact equality decides the direction. Equal Y walks along X in the startY
                    ' row; otherwise it walks along Y in the startX column, and endX is not used.
                    If startY = endY Then
                        Dim range = Enumerable.Range(Min(startXIdx, endXIdx), Abs(endXIdx - startXIdx) + 1)
                        If endXIdx < startXIdx Then range = range.Reverse
                        ' Example: GridXs = 0, 10, 20 with startX 20 and endX 0 gives indexes 2,
                        ' 1, 0. A node whose isSet is not 1 gets Z = NaN. Select runs only when
                        ' the result is enumerated, so it reads the lists as they are at that
                        ' time.
                        BuildPolylineFromGrid = range.Select(Function(i) New Vector3d(GridXs(i), GridYs(startYIdx), If(GridZs(startYIdx * GridXs.Count + i).isSet = 1, GridZs(startYIdx * GridXs.Count + i).Z, Double.NaN)))
                    Else
                        Dim range = Enumerable.Range(Min(startYIdx, endYIdx), Abs(endYIdx - startYIdx) + 1)
                        If endYIdx < startYIdx Then range = range.Reverse
                        ' Z for row i in column startXIdx is at i * GridXs.Count + startXIdx, the
                        ' same layout as the X-direction branch.
                        BuildPolylineFromGrid = range.Select(Function(i) New Vector3d(GridXs(startXIdx), GridYs(i), If(GridZs(i * GridXs.Count + startXIdx).isSet = 1, GridZs(i * GridXs.Count + startXIdx).Z, Double.NaN)))
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' True only after a legacy DefinitionLock element reading "true" has been loaded.
        ''' </summary>
        <XmlIgnore()>
        Public Property IsDefinitionLocklegacyvalid() As Boolean
            Get
                Return _isDefinitionLocklegacyvalid
            End Get
            Set(ByVal value As Boolean)
                _isDefinitionLocklegacyvalid = value
            End Set
        End Property
        ''' <summary>
        ''' Read-only legacy element: the getter returns Nothing, so it is never written back. Any
        ''' text other than "true", in any letter case, leaves both flags unchanged.
        ''' </summary>
        <XmlElement("DefinitionLock")>
        Public Property DefinitionLockFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(ByVal value As String)
                If value.ToLower = "true" Then
                    _DefinitionLock = True
                    _isDefinitionLocklegacyvalid = True
                End If
            End Set
        End Property
        Public ReadOnly Property GetDefinitionLockLegacy() As Boolean
            Get
                Return _DefinitionLock
            End Get
        End Property

        ''' <summary>
        ''' Read-only legacy element: stored for GetSurfaceMemoDefinitionLegacy but never written
        ''' again, because the getter returns Nothing.
        ''' </summary>
        <XmlElement("SurfaceMemoDefinition")>
        Public Property SurfaceMemoDefinitionFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                _SurfaceMemoDefinition = value
            End Set
        End Property
        Public ReadOnly Property GetSurfaceMemoDefinitionLegacy() As String
            Get
                Return _SurfaceMemoDefinition
            End Get
        End Property

    End Class

End Namespace
