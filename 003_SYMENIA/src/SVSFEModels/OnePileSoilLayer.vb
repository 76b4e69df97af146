' Describes one soil layer along a pile: an integer layer ID, an index that selects a soil, and a
' list of Double values forming the layer polygon. The constructor zeroes both integers and starts
' with an empty list. Clone copies the object through the shared utility.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
    <Serializable>
    <XmlRoot("PileSoilLayer")>
    Public Class OnePileSoilLayer
        Implements ICloneable

        Private _SoilLayerID As Integer
        Private _SoilIndex As Integer
        Private _LayerPolygon As List(Of Double)

        Sub New()
            SoilLayerID = 0
            SoilIndex = 0
            LayerPolygon = New List(Of Double)
        End Sub

        Public Property SoilLayerID() As Integer
            Get
                Return _SoilLayerID
            End Get
            Set(value As Integer)
                _SoilLayerID = value
            End Set
        End Property


        Public Property SoilIndex() As Integer
            Get
                Return _SoilIndex
            End Get
            Set(value As Integer)
                _SoilIndex = value
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any list, including Nothing, so code that reads LayerPolygon after an
        ''' assignment cannot assume it is non-null.
        ''' </summary>
        Public Property LayerPolygon() As List(Of Double)
            Get
                Return _LayerPolygon
            End Get
            Set(value As List(Of Double))
                _LayerPolygon = value
            End Set
        End Property


        Public Function Clone() As Object Implements ICloneable.Clone
            Return CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OnePileSoilLayer)
        End Function

    End Class

End Namespace
