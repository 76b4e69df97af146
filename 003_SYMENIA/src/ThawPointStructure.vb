''' <summary>
''' A list of thaw point values stamped with a single Double time.
''' </summary>
Public Structure ThawPointStructure
    Public ThawPointList As List(Of Double)
    Public timeStamp As Double
End Structure
