''' <summary>
''' Holds time values and thaw depths as two separate lists.
''' </summary>
Public Structure ThawContourStructure
    Public xTime As List(Of Double)
    Public yThawDepth As List(Of Double)
End Structure
