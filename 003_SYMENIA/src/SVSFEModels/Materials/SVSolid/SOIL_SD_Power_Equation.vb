Imports System.Xml.Serialization
Namespace SVSFEModels.Materials.SVSolid


    ''' <summary>
    ''' Power-law fit of void ratio against effective stress, Vr = Ap · Seff^Bp, with its fit flag,
    ''' error and source. Ap and Bp start as NaN, so Get_Parameters returns False until both are
    ''' set.
    ''' </summary>
    <Serializable()> Public Class SOIL_SD_Power_Equation

        Implements AcceptsVisitors

        Public Const DefaultAp As Double = Double.NaN
        Public Const DefaultBp As Double = Double.NaN
        Public Const DefaultLim_p As Double = 1
        Public Const DefaultLim_p_IMPERIAL As Double = 20.885F



        Private _Ap As Double = DefaultAp
        Private _Bp As Double = DefaultBp
        ''' <summary>
        ''' Starts at NaN rather than DefaultLim_p, so Get_Parameters also returns False until Lim_p
        ''' is assigned. Assigning an invalid value gives 1.
        ''' </summary>
        Private _Lim_p As Double = Double.NaN


        Public sd_NEG As SOIL_SD_NEG = New SOIL_SD_NEG
        Private _Power_Fit As Boolean = False
        Private _Power_Error As Double = Double.NaN
        Private _Power_source As Compression.COMPRESSION_ESTIMATION = Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL

        Public blnIncludeInitialDewatering As Boolean = False
        Public sngRateofChangeOfVoidRatio As Single
        Public sngInitialDewateringDuration As Single
        Public sngInitialDewateringStressMerge As Single = 100


        ''' <summary>
        ''' this is a factor -- Ap
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Ap() As Double
            Get
                Return _Ap
            End Get
            Set(ByVal Value As Double)
                _Ap = Value
                If Not IsApValid() Then
                    _Ap = DefaultAp
                End If
            End Set
        End Property
        Public Function IsApValid() As Boolean
            Return Not Double.IsNaN(_Ap)
        End Function
        ''' <summary>
        ''' this is an exponent -- Bp
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Bp() As Double
            Get
                Return _Bp
            End Get
            Set(ByVal Value As Double)
                _Bp = Value
                If Not IsBpValid() Then
                    _Bp = DefaultBp
                End If
            End Set
        End Property
        Public Function IsBpValid() As Boolean
            Return Not Double.IsNaN(_Bp)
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
                If Not IsLim_pValid() Then
                    _Lim_p = SOIL_SD_Power_Equation.DefaultLim_p
                Else
                    _Lim_p = Value
                End If
            End Set
        End Property
        Public Function IsLim_pValid() As Boolean
            Return Not Double.IsNaN(_Lim_p) AndAlso _Lim_p > 0
        End Function
        ''' <summary>
        ''' Least square error assess in the range of the recorded data. Applies to "Experimental" type only.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Power_Error() As Double
            Get
                Return _Power_Error
            End Get
            Set(ByVal Value As Double)
                _Power_Error = Value
                If Not IsPower_ErrorValid() Then
                    ' NaN or negative infinity is stored as Double.MinValue, which
                    ' IsPower_ErrorValid accepts; only the initial NaN reads as invalid.
                    _Power_Error = Double.MinValue
                End If
            End Set
        End Property
        Public Function IsPower_ErrorValid() As Boolean
            Return Not Double.IsNaN(_Power_Error) AndAlso _Power_Error >= Double.MinValue
        End Function
        ''' <summary>
        ''' Flag that describes if we have recorded data for the power equation aprox.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Power_Fit() As Boolean
            Get
                Return _Power_Fit
            End Get
            Set(ByVal Value As Boolean)
                _Power_Fit = Value
            End Set
        End Property
        ''' <summary>
        ''' Describes if Ap and Bp are calculated based on the experimental data, interpolation of measured data, or is the average of a group.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Power_Source() As Compression.COMPRESSION_ESTIMATION
            Get
                Return _Power_source
            End Get
            Set(ByVal Value As Compression.COMPRESSION_ESTIMATION)
                _Power_source = Value
            End Set
        End Property
        ''' <summary>
        ''' Vr = Ap*Seff^Bp
        ''' </summary>
        ''' <param name="sngSeff"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateVrfromEffStress(ByVal sngSeff As Double) As Double
            ' Example: Ap 2, Bp -0.1 and Seff 100 give 2 × 100^-0.1 = 1.2619. A NaN Ap or Bp gives
            ' NaN.
            Return Ap * sngSeff ^ Bp
        End Function
        ''' <summary>
        ''' Seff=((Vr/Ap))^(1/Bp)
        ''' </summary>
        ''' <param name="sngVR"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CalculateEffStressFromVr(ByVal sngVR As Double) As Double
            ' Inverse of CalculateVrfromEffStress: 1.2619 with Ap 2 and Bp -0.1 gives back 100. Bp
            ' = 0 makes the exponent infinite, and a negative Vr/Ap with a non-integer 1/Bp gives
            ' NaN.
            Return (sngVR / Ap) ^ (1 / Bp)
        End Function
        ''' <summary>
        ''' Outputs are written only when all three values are valid; on False, a, b and lim keep
        ''' their incoming values.
        ''' </summary>
        Public Function Get_Parameters(ByRef a As Double, ByRef b As Double, ByRef lim As Double) As Boolean
            If Not IsApValid() OrElse Not IsBpValid() OrElse Not IsLim_pValid() Then
                Return False
            End If
            a = Ap
            b = Bp
            lim = Lim_p
            Return True
        End Function

        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
End Namespace
