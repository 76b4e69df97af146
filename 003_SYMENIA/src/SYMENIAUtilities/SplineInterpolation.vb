Namespace SYMENIAUtilities
    ''' <summary>
    ''' The name the material and climate code use for CalroTec's cubic spline in Double precision.
    ''' </summary>
    <Serializable()>
    Public Class SplineInterpolation
        Inherits CalroTec.Algorithms.CubicSplineInterpolationd

        Public Sub New(ByVal n As Integer, x As List(Of Double), y As List(Of Double))
            MyBase.New(n, x, y)
        End Sub
    End Class
End Namespace
