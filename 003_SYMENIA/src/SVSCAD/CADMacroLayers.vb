' Keeps an ordered list of macro-layer entries, each a layer type plus a visibility flag. Callers
' append entries, remove them by position or clear the list. The list is exposed for XML
' serialization under the name MacroLayer_Info_List, and Clone hands the whole object to
' Miscelllaneous.CloneObject.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities


Namespace SVSCAD
<Serializable()> Public Class CADMacroLayers
    Implements ICloneable


#Region "Enumerations"
    <Serializable()> Public Enum MACRO_LAYER_TYPE
        NONE = -1
        '========================
        ' Standard layers
        BE_DATA = 0
        DXF = 1
        SHAPEFILE = 2
        BOREHOLE = 3
        POLYLINE = 4
        TEST_PIT_POINTS = 5
        '========================
        ' 2D invariants=>Independent of the 3D...
        DEM = 6
        DTM = 7


        '========================
        ' Analysis layers
        SLOPE = 8
        DYNAMIC = 9


    End Enum


    ''' <summary>
    ''' Only six types have a label. NONE, BOREHOLE, POLYLINE, TEST_PIT_POINTS and DTM all return
    ''' "NN".
    ''' </summary>
    Public Shared Function GetName(ByVal theLayer As MACRO_LAYER_TYPE) As String
        Select Case theLayer
            Case MACRO_LAYER_TYPE.BE_DATA
                Return "Finite Element Data"
            Case MACRO_LAYER_TYPE.DXF
                Return "AutoCAD DXF"
            Case MACRO_LAYER_TYPE.SHAPEFILE
                Return "ESRI ShapeFile"
            Case MACRO_LAYER_TYPE.DEM
                Return "Digital Elevation Models"
            Case MACRO_LAYER_TYPE.SLOPE
                Return "Slope"
            Case MACRO_LAYER_TYPE.DYNAMIC
                Return "SVDynamic"
            Case Else
                Return "NN"
        End Select
    End Function
#End Region


#Region "Member Variables"
    ''' <summary>
    ''' This is a structure, so the ArrayList holds boxed copies. Changing an entry read from
    ''' LayerInfoList has no effect until the changed entry is stored back at its index.
    ''' </summary>
    <Serializable()> Public Structure MACRO_LAYER_SETTINGS
        Public layerType As MACRO_LAYER_TYPE
        Public blnShow As Boolean
    End Structure
    Private layerList As ArrayList
#End Region


#Region "Constructors"
    ' Default constructor
    Public Sub New()
        layerList = New ArrayList
    End Sub
#End Region


#Region "Methods"
    ''' <summary>
    ''' Always appends to the end with no duplicate check, so the same type can appear more than
    ''' once.
    ''' </summary>
    Public Sub AddALayer(ByVal theLayer As MACRO_LAYER_TYPE, ByVal blnShow As Boolean)
        Dim layer As MACRO_LAYER_SETTINGS


        layer.layerType = theLayer
        layer.blnShow = blnShow


        layerList.Add(layer)
    End Sub


    ''' <summary>
    ''' Later entries move down one place. An index outside 0 to Count - 1 raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub RemoveALayer(ByVal theIndex As Integer)
        layerList.RemoveAt(theIndex)
    End Sub


    Public Sub Clear()
        layerList.Clear()
    End Sub


#End Region


#Region "Properties"
    ''' <summary>
    ''' The ArrayList is untyped, so XmlArrayItem gives the element type that XmlSerializer needs to
    ''' write and read the entries.
    ''' </summary>
    <XmlArray("MacroLayer_Info_List"), XmlArrayItem("MacroLayer_Info", GetType(MACRO_LAYER_SETTINGS))>
    Public Property LayerInfoList() As ArrayList
        Get
            Return layerList
        End Get
        Set(ByVal value As ArrayList)
            ' Stores the given list reference as it is, so later changes to the caller's list show
            ' up here.
            layerList = value
        End Set
    End Property
#End Region


#Region "ICloneable Members"
    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return CType(Miscelllaneous.CloneObject(Me), CADMacroLayers)
    End Function
#End Region


End Class
End Namespace
