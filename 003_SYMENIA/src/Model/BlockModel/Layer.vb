' Holds a value of type T with the bottom Z and height it covers.
Namespace Model.BlockModel
Public Class Layer(Of T)
    Public botZ As Double
    Public height As Double
    Public data As T
End Class
End Namespace
