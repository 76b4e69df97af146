' Contract for a block model whose blocks carry values of type T. Blocks are added in batches and
' then queried by point, by nearest block, by vertical column, in full, or through the bounding
' box, and HasData reports whether any data is held. The categorical variant adds layers through a
' column, blocks grouped by value, and the list of values.
Imports SYMENIA.CalroTec.Geometry

Namespace Model.BlockModel
Public Interface IBlockModel(Of T)

    Sub AddBlocks(ByVal block As IEnumerable(Of Block(Of T)))

    Function BlockValueAt(ByVal x As Double, ByVal y As Double, ByVal z As Double) As T
    Function FindNearest(ByVal x As Double, ByVal y As Double, ByVal z As Double) As T
    Function GetAllBlocks() As IEnumerable(Of Block(Of T))

    Function BlocksThroughColumn(ByVal x As Double, ByVal y As Double) As List(Of Block(Of T))

    Function HasData() As Boolean

    Function GetBoundingBox() As BoundingBox3d

End Interface

Public Interface ICategoricalBlockModel(Of T)
    Inherits IBlockModel(Of T)


    Function LayersThroughColumn(ByVal x As Double, ByVal y As Double) As List(Of Layer(Of T))
    ''' <summary>
    ''' Returns an array of lists, one list of blocks for each group.
    ''' </summary>
    Function GetBlocksGroupedByValue() As List(Of Block(Of T))()


    Function GetValues() As List(Of T)


End Interface
End Namespace
