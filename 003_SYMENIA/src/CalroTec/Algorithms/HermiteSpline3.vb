' Evaluates one cubic Hermite segment in 3D. The constructor stores two end points and their
' tangents, and Interpolate blends them on each axis using the four Hermite basis weights.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
Public Class HermiteSpline3

    Dim p0 As Vec3
    Dim d0 As Vec3
    Dim p1 As Vec3
    Dim d1 As Vec3

    Public Sub New(p0 As Vec3, d0 As Vec3, p1 As Vec3, d1 As Vec3)
        Me.p0 = p0
        Me.d0 = d0
        Me.p1 = p1
        Me.d1 = d1
    End Sub

    Public Function Interpolate(t As Double) As Vec3
        Dim t2 As Double = t * t
        Dim _t As Double = (1 - t)
        Dim _t2 As Double = _t * _t
        Dim t2t As Double = 2 * t
        ' At t=0 the weights are 1,0,0,0, which gives p0; at t=1 they give p1. Tangents are used
        ' unscaled, and t is not clamped.
        Dim _t2t As Double = (1 + t2t) * _t2
        Dim t_t As Double = t * _t2
        Dim t2th As Double = t2 * (3 - t2t)
        Dim _t2t2 As Double = t2 * (t - 1)
        Return New Vec3(_t2t * p0.X + t_t * d0.X + t2th * p1.X + _t2t2 * d1.X,
                _t2t * p0.Y + t_t * d0.Y + t2th * p1.Y + _t2t2 * d1.Y,
                _t2t * p0.Z + t_t * d0.Z + t2th * p1.Z + _t2t2 * d1.Z)
    End Function

End Class
End Namespace
