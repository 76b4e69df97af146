' Holds the two coefficients and the stress limit of a logarithmic void-ratio relation, Vr =
' Alog·ln(Seff) + Blog, and converts between effective stress and void ratio in both directions.
' Each setter stores the value, then puts back the field's default if the matching IsXValid check
' fails. Get_Parameters can then report whether the whole set is usable. Accept hands the instance
' to a visitor.
Imports System.Xml.Serialization
Namespace SVSFEModels.Materials.SVSolid


    <Serializable()> Public Class SOIL_SD_Logarithmic_Function

        Implements AcceptsVisitors

        Public Const DefaultAlog As Double = Double.NaN
        Public Const DefaultBlog As Double = Double.NaN
        Public Const DefaultLim_p As Double = 1

        Private _Alog As Double = DefaultAlog
        Private _Blog As Double = DefaultBlog
        Private _Lim_p As Double = DefaultLim_p

        Public sd_NEG As SOIL_SD_NEG = New SOIL_SD_NEG

        ''' <summary>
        ''' Uses the natural logarithm. Example: Alog = -0.1, Blog = 1.0 and Seff = 100 give -0.1 ×
        ''' 4.605 + 1.0 ≈ 0.539. A zero Seff gives an infinite result and a negative Seff gives NaN.
        ''' </summary>
        Public Function CalculateVrfromEffStress(ByVal sngSeff As Double) As Double
            Return Alog * Math.Log(sngSeff) + Blog
        End Function
        ''' <summary>
        ''' Inverse of CalculateVrfromEffStress. With the same coefficients, Vr 0.539 gives
        ''' exp((0.539 - 1.0) / -0.1) ≈ 100. An Alog of zero gives infinity or NaN rather than an
        ''' exception.
        ''' </summary>
        Public Function CalculateEffStressFromVr(ByVal sngVR As Double) As Double
            Return Math.Exp((sngVR - Blog) / Alog)
        End Function

        Public Property Alog() As Double
            Get
                Return _Alog
            End Get
            Set(ByVal Value As Double)
                _Alog = Value
                If Not IsAlogValid() Then
                    _Alog = DefaultAlog
                End If
            End Set
        End Property
        Public Function IsAlogValid() As Boolean
            Return Not Double.IsNaN(_Alog)
        End Function
        ''' <summary>
        ''' this is a factor -- B
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Blog() As Double
            Get
                Return _Blog
            End Get
            Set(ByVal Value As Double)
                _Blog = Value
                If Not IsBlogValid() Then
                    _Blog = DefaultBlog
                End If
            End Set
        End Property
        Public Function IsBlogValid() As Boolean
            Return Not Double.IsNaN(_Blog)
        End Function
        ''' <summary>
        ''' Describes the limit at which initial soil settings are defined.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Lim_p() As Double
            Get
                Return _Lim_p
            End Get
            Set(ByVal Value As Double)
                _Lim_p = Value
                ' Zero, negative and NaN limits revert to 1, so Lim_p is positive after any set.
                If Not IsLim_pValid() Then
                    _Lim_p = DefaultLim_p
                End If
            End Set
        End Property
        Public Function IsLim_pValid() As Boolean
            Return Not Double.IsNaN(_Lim_p) AndAlso _Lim_p > 0
        End Function
        ''' <summary>
        ''' Returns False and leaves a, b and lim unchanged unless all three values pass their
        ''' checks.
        ''' </summary>
        Public Function Get_Parameters(ByRef a As Double, ByRef b As Double, ByRef lim As Double) As Boolean
            If Not IsAlogValid() OrElse Not IsBlogValid() OrElse Not IsLim_pValid() Then
                Return False
            End If
            a = Alog
            b = Blog
            lim = Lim_p
            Return True
        End Function
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
End Namespace
