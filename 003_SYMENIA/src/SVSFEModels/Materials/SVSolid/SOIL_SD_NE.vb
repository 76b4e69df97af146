' Stores the compression and rebound parameters of a soil consolidation curve, a stress sampling
' range and the choice of laboratory test. It also supplies shared formulas that evaluate a
' two-slope curve and its slope. Many numeric values have two faces: an XmlIgnore Double property
' used by code, and a String twin under an XmlElement name that XML serialization reads and
' writes. Both pass through the same IsXValid check and reset to NaN or a default on failure.
' Lambda and Kappa are stored, while CompressionIndex and ReboundSwellingIndex are derived from
' them on each read. The two Clear methods reset the stored results of a fit.
Imports System.Xml.Serialization
Imports System.Windows.Forms
Namespace SVSFEModels.Materials.SVSolid

    <Serializable()> Public Class SOIL_SD_NE

        Implements AcceptsVisitors

        ''' <summary>
        ''' Read only by IsTwoSlopeErrorValid. An error value must lie above -1.0E+30 to be kept.
        ''' </summary>
        Private Const DoubleTOLERANCE As Double = -1.0E+30
        Public Const DefaultCompTestMethod As COMPTESTMETHOD = COMPTESTMETHOD.Triaxial
        Public Const DefaultCompOverburdenPressure As Double = Double.NaN
        Public Const DefaultVoidRatio1kPa As Double = Double.NaN
        Public Const DefaultLambda As Double = Double.NaN
        Public Const DefaultPreconsolidationPressure As Double = Double.NaN
        Public Const DefaultSwellingIndex As Double = Double.NaN
        Public Const DefaultSwellingPressure As Double = Double.NaN
        Public Const DefaultMaximumStress As Double = Double.NaN
        Public Const DefaultTwoSlopeFit As Boolean = False
        Public Const DefaultTwoSlopeError As Double = Double.NaN
        'rebound
        Public Const DefaultReboundVoidRatio As Double = Double.NaN
        Public Const DefaultReboundPreconsolidationPressure As Double = Double.NaN
        Public Const DefaultKappa As Double = Double.NaN
        Public Const DefaultReboundSwellingPressure As Double = Double.NaN
        Public Const DefaultReboundFit As Boolean = False
        Public Const DefaultReboundError As Double = Double.NaN
        'equation
        Public Const DefaultD As Double = 0.05
        ''' <summary>
        ''' The setters of StressPoints, StressStart, StressIncrement, StressEnd and IncrementFactor
        ''' store values unchecked. These defaults therefore only seed a new instance.
        ''' </summary>
        Public Const DefaultStressPoints As Integer = 300
        Public Const DefaultStressStart As Double = 0.1
        Public Const DefaultStressIncrement As Double = 0.1
        Public Const DefaultStressEnd As Double = 0.1
        Public Const DefaultIncrementFactor As Double = 0.1
        Public Const DefaultLim_NE As Double = 0.1

        Private _Comp_Test_Method As COMPTESTMETHOD = DefaultCompTestMethod
        Private _Lambda As Double = DefaultLambda
        Private _Preconsolidation_Pressure As Double = DefaultPreconsolidationPressure
        Private _Swelling_Index As Double = DefaultSwellingIndex
        Private _Swelling_Pressure As Double = DefaultSwellingPressure
        Private _Maximum_Stress As Double = DefaultMaximumStress
        Private _Two_Slope_Fit As Boolean = DefaultTwoSlopeFit
        Private _Two_Slope_Error As Double = DefaultTwoSlopeError

        Private _Rebound_Void_Ratio As Double = DefaultReboundVoidRatio
        Private _Rebound_Preconsolidation_Pressure As Double = DefaultReboundPreconsolidationPressure
        Private _Kappa As Double = DefaultKappa
        Private _Rebound_Swelling_Pressure As Double = DefaultReboundSwellingPressure
        Private _Rebound_Fit As Boolean = DefaultReboundFit
        Private _Rebound_Error As Double = DefaultReboundError
        'equation
        Private _D As Double = SOIL_SD_NE.DefaultD
        Private _StressPoints As Integer = SOIL_SD_NE.DefaultStressPoints
        Private _StressStart As Double = SOIL_SD_NE.DefaultStressStart
        Private _StressIncrement As Double = SOIL_SD_NE.DefaultStressIncrement
        Private _StressEnd As Double = SOIL_SD_NE.DefaultStressEnd
        Private _IncrementFactor As Double = SOIL_SD_NE.DefaultIncrementFactor
        Private _Lim_NE As Double = SOIL_SD_NE.DefaultLim_NE

        'two slope

        Private _two_slope_source As Compression.COMPRESSION_ESTIMATION = Compression.COMPRESSION_ESTIMATION.EXPERIMENTAL


        ''' <summary>
        ''' The XML element carries the enum name as text. On read, empty text and text naming
        ''' neither test fall back to Triaxial; VB compares Nothing equal to "", so Nothing does
        ''' too. "Triaxial" is tested first, so text containing both names maps to Triaxial.
        ''' </summary>
        <XmlElement("Comp_Test_Method")>
        Public Property Comp_Test_MethodFromSVM As String
            Get
                Return _Comp_Test_Method.ToString
            End Get
            Set(value As String)
                If value = "" Then
                    _Comp_Test_Method = COMPTESTMETHOD.Triaxial
                    Exit Property
                End If
                If value.Contains("Triaxial") Then
                    _Comp_Test_Method = COMPTESTMETHOD.Triaxial
                    Exit Property
                End If
                If value.Contains("Oedometer") Then
                    _Comp_Test_Method = COMPTESTMETHOD.Oedometer
                    Exit Property
                End If
                _Comp_Test_Method = COMPTESTMETHOD.Triaxial
            End Set
        End Property
        ''' <summary>
        ''' Code-facing enum property with no check. It is hidden from XML so the value is written
        ''' only once, through the string twin above.
        ''' </summary>
        <XmlIgnore()>
        Public Property Comp_Test_Method As COMPTESTMETHOD
            Get
                Return _Comp_Test_Method
            End Get
            Set(value As COMPTESTMETHOD)
                _Comp_Test_Method = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the long display name, or an empty string for any enum value other than the two
        ''' tests.
        ''' </summary>
        Public Function CompTestName() As String
            Return CompTestMethodName(_Comp_Test_Method)
        End Function
        ''' <summary>
        ''' lambda=Cc/2.303
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore()>
        Public Property Lambda As Double
            Get
                Return _Lambda
            End Get
            Set(value As Double)
                ' Zero, negative and NaN values become NaN, so a stored Lambda is either positive
                ' or NaN. CompressionIndex relies on this.
                _Lambda = value
                If Not IsLambdaValid() Then
                    _Lambda = Double.NaN
                End If
            End Set
        End Property
        ''' <summary>
        ''' String twin used by XML serialization. ToString and CDbl both use the current culture,
        ''' so written text is read with the same separators only under the same culture. Empty text
        ''' gives NaN, and non-numeric text makes CDbl throw an InvalidCastException. The other
        ''' FromSVM properties below follow this pattern.
        ''' </summary>
        <XmlElement("Lambda")>
        Public Property LambdaFromSVM As String
            Get
                Return _Lambda.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Lambda = Double.NaN
                Else
                    _Lambda = CDbl(value)
                End If
                If Not IsLambdaValid() Then
                    _Lambda = Double.NaN
                End If
            End Set
        End Property
        ''' <summary>
        ''' Valid means strictly positive; NaN already fails the comparison with zero.
        ''' </summary>
        Public Function IsLambdaValid() As Boolean
            Return _Lambda > 0 AndAlso Not Double.IsNaN(_Lambda)
        End Function
        <XmlIgnore()>
        Public Property CompressionIndex As Double
            Get
                ' Derived on each read as Lambda × 2.3026 (the factor in lambda = Cc/2.303),
                ' rounded to five decimals. An invalid Lambda gives NaN. Example: Lambda 0.1 gives
                ' 0.23026.
                If Not IsLambdaValid() Then
                    Return Double.NaN
                End If
                Return Math.Round(_Lambda * 2.3025851249694824, 5)
            End Get
            Set(value As Double)
                ' Writes the _Lambda field, rounded to five decimals, so 0.23026 gives back 0.1.
                ' Very small indexes collapse: 0.00001 / 2.3026 rounds to 0, which fails the
                ' positive check and becomes NaN.
                _Lambda = Math.Round(value / 2.3025851249694824, 5)
                If Not IsLambdaValid() Then
                    _Lambda = Double.NaN
                End If
            End Set
        End Property
        <XmlIgnore()>
        Public Property Preconsolidation_Pressure As Double
            Get
                Return _Preconsolidation_Pressure
            End Get
            Set(value As Double)
                _Preconsolidation_Pressure = value
                If Not IsPreconsolidationPressureValid() Then
                    _Preconsolidation_Pressure = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Preconsolidation_Pressure")>
        Public Property Preconsolidation_PressureFromSVM As String
            Get
                Return _Preconsolidation_Pressure.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Preconsolidation_Pressure = Double.NaN
                Else
                    _Preconsolidation_Pressure = CDbl(value)
                End If
                If Not IsPreconsolidationPressureValid() Then
                    _Preconsolidation_Pressure = Double.NaN
                End If
            End Set
        End Property
        ''' <summary>
        ''' Only NaN is rejected; zero and negative pressures are kept. The same rule applies to the
        ''' swelling, maximum stress, rebound pressure and Rebound_Error checks.
        ''' </summary>
        Public Function IsPreconsolidationPressureValid() As Boolean
            Return Not Double.IsNaN(_Preconsolidation_Pressure)
        End Function
        <XmlIgnore()>
        Public Property Swelling_Index As Double
            Get
                Return _Swelling_Index
            End Get
            Set(value As Double)
                _Swelling_Index = value
                If Not IsSwellingIndexValid() Then
                    _Swelling_Index = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Swelling_Index")>
        Public Property Swelling_IndexFromSVM As String
            Get
                Return _Swelling_Index.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Swelling_Index = Double.NaN
                Else
                    _Swelling_Index = CDbl(value)
                End If
                If Not IsSwellingIndexValid() Then
                    _Swelling_Index = Double.NaN
                End If
            End Set
        End Property
        Public Function IsSwellingIndexValid() As Boolean
            Return Not Double.IsNaN(_Swelling_Index)
        End Function
        <XmlIgnore()>
        Public Property Swelling_Pressure As Double
            Get
                Return _Swelling_Pressure
            End Get
            Set(value As Double)
                _Swelling_Pressure = value
                If Not IsSwellingPressureValid() Then
                    _Swelling_Pressure = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Swelling_Pressure")>
        Public Property Swelling_PressureFromSVM As String
            Get
                Return _Swelling_Pressure.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Swelling_Pressure = Double.NaN
                Else
                    _Swelling_Pressure = CDbl(value)
                End If
                If Not IsSwellingPressureValid() Then
                    _Swelling_Pressure = Double.NaN
                End If
            End Set
        End Property
        Public Function IsSwellingPressureValid() As Boolean
            Return Not Double.IsNaN(_Swelling_Pressure)
        End Function
        <XmlIgnore()>
        Public Property Maximum_Stress As Double
            Get
                Return _Maximum_Stress
            End Get
            Set(value As Double)
                _Maximum_Stress = value
                If Not IsMaximumStressValid() Then
                    _Maximum_Stress = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Maximum_Stress")>
        Public Property Maximum_StressFromSVM As String
            Get
                Return _Maximum_Stress.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Maximum_Stress = Double.NaN
                Else
                    _Maximum_Stress = CDbl(value)
                End If
                If Not IsMaximumStressValid() Then
                    _Maximum_Stress = Double.NaN
                End If
            End Set
        End Property
        Public Function IsMaximumStressValid() As Boolean
            Return Not Double.IsNaN(_Maximum_Stress)
        End Function
        ''' <summary>
        ''' Serialized directly as a Boolean with no string twin. ClearCompressionFitParameters sets
        ''' it back to False.
        ''' </summary>
        Public Property Two_Slope_Fit As Boolean
            Get
                Return _Two_Slope_Fit
            End Get
            Set(value As Boolean)
                _Two_Slope_Fit = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property Two_Slope_Error As Double
            Get
                Return _Two_Slope_Error
            End Get
            Set(value As Double)
                _Two_Slope_Error = value
                If Not IsTwoSlopeErrorValid() Then
                    _Two_Slope_Error = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Two_Slope_Error")>
        Public Property Two_Slope_ErrorFromSVM As String
            Get
                Return _Two_Slope_Error.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Two_Slope_Error = Double.NaN
                Else
                    _Two_Slope_Error = CDbl(value)
                End If
                If Not IsTwoSlopeErrorValid() Then
                    _Two_Slope_Error = Double.NaN
                End If
            End Set
        End Property
        ''' <summary>
        ''' Besides NaN, any value at or below -1.0E+30 becomes NaN. This includes Double.MinValue
        ''' and negative infinity.
        ''' </summary>
        Public Function IsTwoSlopeErrorValid() As Boolean
            Return Not Double.IsNaN(_Two_Slope_Error) AndAlso _Two_Slope_Error > SOIL_SD_NE.DoubleTOLERANCE
        End Function
        <XmlIgnore()>
        Public Property Rebound_Void_Ratio() As Double
            Get
                Return _Rebound_Void_Ratio
            End Get
            Set(value As Double)
                _Rebound_Void_Ratio = value
                If Not IsReboundVoidRatioValid() Then
                    _Rebound_Void_Ratio = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Rebound_Void_Ratio")>
        Public Property Rebound_Void_RatioFromSVM As String
            Get
                Return _Rebound_Void_Ratio.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Rebound_Void_Ratio = Double.NaN
                Else
                    _Rebound_Void_Ratio = CDbl(value)
                End If
                If Not IsReboundVoidRatioValid() Then
                    _Rebound_Void_Ratio = Double.NaN
                End If
            End Set
        End Property
        ''' <summary>
        ''' A rebound void ratio must be strictly positive; otherwise it becomes NaN.
        ''' </summary>
        Public Function IsReboundVoidRatioValid() As Boolean
            Return _Rebound_Void_Ratio > 0 AndAlso Not Double.IsNaN(_Rebound_Void_Ratio)
        End Function
        <XmlIgnore()>
        Public Property Rebound_Preconsolidation_Pressure() As Double
            Get
                Return _Rebound_Preconsolidation_Pressure
            End Get
            Set(value As Double)
                _Rebound_Preconsolidation_Pressure = value
                If Not IsReboundPreconsolidationPressureValid() Then
                    _Rebound_Preconsolidation_Pressure = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Rebound_Preconsolidation_Pressure")>
        Public Property Rebound_Preconsolidation_PressureFromSVM As String
            Get
                Return _Rebound_Preconsolidation_Pressure.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Rebound_Preconsolidation_Pressure = Double.NaN
                Else
                    _Rebound_Preconsolidation_Pressure = CDbl(value)
                End If
                If Not IsReboundPreconsolidationPressureValid() Then
                    _Rebound_Preconsolidation_Pressure = Double.NaN
                End If
            End Set
        End Property
        Public Function IsReboundPreconsolidationPressureValid() As Boolean
            Return Not Double.IsNaN(_Rebound_Preconsolidation_Pressure)
        End Function
        <XmlIgnore()>
        Public Property Kappa() As Double
            Get
                Return _Kappa
            End Get
            Set(value As Double)
                _Kappa = value
                If Not IsKappaValid() Then
                    _Kappa = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Kappa")>
        Public Property KappaFromSVM As String
            Get
                Return _Kappa.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Kappa = Double.NaN
                Else
                    _Kappa = CDbl(value)
                End If
                If Not IsKappaValid() Then
                    _Kappa = Double.NaN
                End If
            End Set
        End Property
        ''' <summary>
        ''' Same rule as Lambda: a stored Kappa is either positive or NaN.
        ''' </summary>
        Public Function IsKappaValid() As Boolean
            Return _Kappa > 0 AndAlso Not Double.IsNaN(_Kappa)
        End Function
        <XmlIgnore()>
        Public Property ReboundSwellingIndex As Double
            Get
                ' Mirrors CompressionIndex for the rebound branch: Kappa × 2.3026 rounded to five
                ' decimals. For example, Kappa 0.02 gives 0.04605.
                If Not IsKappaValid() Then
                    Return Double.NaN
                End If
                Return Math.Round(_Kappa * 2.3025851249694824, 5)
            End Get
            Set(value As Double)
                ' Converts back with the same rounding: 0.04605 / 2.3026 ≈ 0.0199993, which rounds
                ' to 0.02.
                _Kappa = Math.Round(value / 2.3025851249694824, 5)
                If Not IsKappaValid() Then
                    _Kappa = Double.NaN
                End If
            End Set
        End Property
        <XmlIgnore()>
        Public Property Rebound_Swelling_Pressure() As Double
            Get
                Return _Rebound_Swelling_Pressure
            End Get
            Set(value As Double)
                _Rebound_Swelling_Pressure = value
                If Not IsReboundSwellingPressureValid() Then
                    _Rebound_Swelling_Pressure = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Rebound_Swelling_Pressure")>
        Public Property Rebound_Swelling_PressureFromSVM As String
            Get
                Return _Rebound_Swelling_Pressure.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Rebound_Swelling_Pressure = Double.NaN
                Else
                    _Rebound_Swelling_Pressure = CDbl(value)
                End If
                If Not IsReboundSwellingPressureValid() Then
                    _Rebound_Swelling_Pressure = Double.NaN
                End If
            End Set
        End Property
        Public Function IsReboundSwellingPressureValid() As Boolean
            Return Not Double.IsNaN(_Rebound_Swelling_Pressure)
        End Function
        ''' <summary>
        ''' Serialized directly as a Boolean. ClearReboundFitParameters sets it back to False.
        ''' </summary>
        Public Property Rebound_Fit() As Boolean
            Get
                Return _Rebound_Fit
            End Get
            Set(value As Boolean)
                _Rebound_Fit = value
            End Set
        End Property
        <XmlIgnore()>
        Public Property Rebound_Error() As Double
            Get
                Return _Rebound_Error
            End Get
            Set(value As Double)
                _Rebound_Error = value
                If Not IsReboundErrorValid() Then
                    _Rebound_Error = Double.NaN
                End If
            End Set
        End Property
        <XmlElement("Rebound_Error")>
        Public Property Rebound_ErrorFromSVM As String
            Get
                Return _Rebound_Error.ToString()
            End Get
            Set(value As String)
                If value = "" Then
                    _Rebound_Error = Double.NaN
                Else
                    _Rebound_Error = CDbl(value)
                End If
                If Not IsReboundErrorValid() Then
                    _Rebound_Error = Double.NaN
                End If
            End Set
        End Property
        Public Function IsReboundErrorValid() As Boolean
            Return Not Double.IsNaN(_Rebound_Error)
        End Function
        <XmlIgnore()>
        Public Property D() As Double
            Get
                Return _D
            End Get
            Set(value As Double)
                ' Out-of-range values revert to the default 0.05 rather than NaN, so D always
                ' holds a usable value. Setting 0.1 stores 0.05, 0.02 is kept, and zero or a
                ' negative value stores 0.05.
                _D = value
                If Not IsDValid() Then
                    _D = DefaultD
                End If
            End Set
        End Property
        <XmlElement("D")>
        Public Property DFromSVM As String
            Get
                Return _D.ToString()
            End Get
            Set(value As String)
                ' Empty XML text also yields the default 0.05 instead of NaN.
                If value = "" Then
                    _D = DefaultD
                Else
                    _D = CDbl(value)
                End If
                If Not IsDValid() Then
                    _D = DefaultD
                End If
            End Set
        End Property
        Public Function IsDValid() As Boolean
            Return _D > 0 AndAlso _D <= DefaultD AndAlso Not Double.IsNaN(_D)
        End Function
        Public Property StressPoints As Integer
            Get
                Return _StressPoints
            End Get
            Set(value As Integer)
                _StressPoints = value
            End Set
        End Property
        Public Property StressStart As Double
            Get
                Return _StressStart
            End Get
            Set(value As Double)
                _StressStart = value
            End Set
        End Property
        Public Property StressIncrement As Double
            Get
                Return _StressIncrement
            End Get
            Set(value As Double)
                _StressIncrement = value
            End Set
        End Property
        Public Property StressEnd As Double
            Get
                Return _StressEnd
            End Get
            Set(value As Double)
                _StressEnd = value
            End Set
        End Property
        Public Property IncrementFactor As Double
            Get
                Return _IncrementFactor
            End Get
            Set(value As Double)
                _IncrementFactor = value
            End Set
        End Property
        Public Property Lim_NE As Double
            Get
                Return _Lim_NE
            End Get
            Set(value As Double)
                _Lim_NE = value
                ' Zero, negative and NaN revert to 0.1. Lim_NE has no XmlIgnore and no string
                ' twin, so it is serialized directly as a number.
                If Not IsLim_NEValid() Then
                    _Lim_NE = DefaultLim_NE
                End If
            End Set
        End Property
        Public Function IsLim_NEValid() As Boolean
            Return Not Double.IsNaN(_Lim_NE) AndAlso _Lim_NE > 0
        End Function

        ''' <summary>
        ''' Flag that describes if we have recorded data for the rebound two slope curve fit.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Two_Slope_Source As Compression.COMPRESSION_ESTIMATION
            Get
                Return _two_slope_source
            End Get
            Set(value As Compression.COMPRESSION_ESTIMATION)
                _two_slope_source = value
            End Set
        End Property
        ''' <summary>
        ''' CompressionIndex and Lambda both write the same _Lambda field. Afterwards Lambda,
        ''' CompressionIndex, Preconsolidation_Pressure and Two_Slope_Error read NaN and the fit
        ''' flag is False. Maximum_Stress, the swelling values and Two_Slope_Source are left
        ''' unchanged.
        ''' </summary>
        Public Sub ClearCompressionFitParameters()
            CompressionIndex = Double.NaN
            Preconsolidation_Pressure = Double.NaN
            Lambda = Double.NaN
            Two_Slope_Error = Double.NaN
            Two_Slope_Fit = False
        End Sub
        ''' <summary>
        ''' Rebound counterpart of the compression reset: Kappa, ReboundSwellingIndex and
        ''' Rebound_Error become NaN and Rebound_Fit becomes False. Rebound_Void_Ratio and both
        ''' rebound pressures are kept.
        ''' </summary>
        Public Sub ClearReboundFitParameters()
            ReboundSwellingIndex = Double.NaN
            Kappa = Double.NaN
            Rebound_Error = Double.NaN
            Rebound_Fit = False
        End Sub
        ''' <summary>
        ''' Shared mapping used by CompTestName. Enum values other than the two tests yield an empty
        ''' string.
        ''' </summary>
        Public Shared Function CompTestMethodName(ByVal Method As COMPTESTMETHOD) As String
            Select Case Method
                Case COMPTESTMETHOD.Triaxial
                    Return "ASTM D4767-95 (Triaxial)"
                Case COMPTESTMETHOD.Oedometer
                    Return "ASTM D4546 (Oedometer)"
                Case Else
                    Return ""
            End Select
        End Function
        ''' <summary>
        ''' Shared read-only property that takes the method as an argument and returns a
        ''' three-letter tag, or an empty string for other values.
        ''' </summary>
        Public Shared ReadOnly Property CompTestShortString(ByVal Method As COMPTESTMETHOD) As String
            Get
                Select Case Method
                    Case COMPTESTMETHOD.Triaxial
                        Return "Tri"
                    Case COMPTESTMETHOD.Oedometer
                        Return "Oed"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Evaluates the void ratio at stress sngStressI on a curve built from the Lambda and Kappa
        ''' slopes around the pressure sngSigmaP. Theta comes from the negated mean of the two
        ''' slopes and alpha from the tangent of half their difference. B and D carry the stress
        ''' dependence, and sngAgg enters only through D. The result, A + (B - C·D) / E, is written
        ''' to sngVR.
        ''' </summary>
        Public Shared Function Get_Gitirana_VR(ByVal sngVoid_Ratio_1kPa As Double, ByVal sngLambda As Double, ByVal sngKappa As Double, ByVal sngSigmaP As Double, ByVal sngAgg As Double, ByVal sngStressI As Double, ByRef sngVR As Double) As Boolean
            ' Double arithmetic and Math.Log yield NaN or infinity instead of throwing. A
            ' non-positive stress or a negative term under the square root therefore returns True
            ' with NaN in sngVR. Only a thrown exception reaches the Catch, which shows its text
            ' in a message box and returns False, leaving sngVR as the caller passed it.
            Try
                Dim Theta As Double = -(sngKappa + sngLambda) / 2
                Dim alpha As Double = Math.Tan((sngKappa - sngLambda) / 2)
                Dim A As Double
                ' The intercept uses the Kappa slope when sngSigmaP is above 1 and the Lambda
                ' slope otherwise. Example: void ratio 1.0 at 1 kPa, Kappa 0.02 and sngSigmaP 100
                ' give A = 1.0 - 0.02 × ln 100 ≈ 0.908.
                If sngSigmaP > 1 Then
                    A = sngVoid_Ratio_1kPa - sngKappa * Math.Log(sngSigmaP)
                Else
                    A = sngVoid_Ratio_1kPa - sngLambda * Math.Log(sngSigmaP)
                End If
                ' B depends on stress through ln(sngStressI / sngSigmaP), which is 0 when the
                ' stress equals sngSigmaP. C and E depend only on the two slopes.
                Dim B As Double = Math.Tan(Theta) * Math.Log(sngStressI / sngSigmaP) * (1 + alpha ^ 2)
                Dim C As Double = 1 + Math.Tan(Theta) ^ 2
                ' At sngStressI = sngSigmaP the log term vanishes and D reduces to |sngAgg|·√(E /
                ' C).
                Dim D As Double = ((alpha ^ 2 * Math.Log(sngStressI / sngSigmaP) ^ 2 + sngAgg ^ 2 * (1 - alpha ^ 2 * Math.Tan(Theta) ^ 2) / (1 + Math.Tan(Theta) ^ 2)) ^ 0.5)
                Dim E As Double = 1 - alpha ^ 2 * Math.Tan(Theta) ^ 2
                sngVR = A + (B - C * D) / E
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "Get_Gitirana_VR", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns in sngSlope the negative derivative, with respect to stress sngsc, of the void
        ''' ratio from Get_Gitirana_VR. A does not vary with stress, so the slope is -(dB/dσ -
        ''' C·dD/dσ) / E, with dB/dσ = tanθ(1 + α²)/σ and dD/dσ = α²·ln(σ/σp)/(σ·D). Theta and alpha
        ''' must be built exactly as in Get_Gitirana_VR for the two results to stay consistent.
        ''' </summary>
        Public Shared Function Get_Gitirana_DEDS(ByVal sngLambda As Double, ByVal sngKappa As Double, ByVal sngSigmaP As Double, ByVal sngAgg As Double, ByVal sngsc As Double, ByRef sngSlope As Double) As Boolean
            Try


                Dim Theta As Double = -(sngKappa + sngLambda) / 2
                Dim alpha As Double = Math.Tan((sngKappa - sngLambda) / 2)
                ' Failure behaviour is the same as in Get_Gitirana_VR: NaN or infinity comes back
                ' in sngSlope with True. Only a thrown exception shows a message box and returns
                ' False.
                sngSlope = -(((Math.Tan(Theta) * (1 / sngsc) * (1 + alpha ^ 2) - (1 + Math.Tan(Theta) ^ 2) * alpha ^ 2 * (Math.Log(sngsc / sngSigmaP) / sngsc) / ((alpha ^ 2 * Math.Log(sngsc / sngSigmaP) ^ 2 + sngAgg ^ 2 * (1 - alpha ^ 2 * Math.Tan(Theta) ^ 2) / (1 + Math.Tan(Theta) ^ 2)) ^ 0.5)) / (1 - alpha ^ 2 * Math.Tan(Theta) ^ 2)))
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "Get_Gitirana_DEDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Double dispatch: hands this instance to visitor.Visit so the visitor can act on the
        ''' compression and rebound settings.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class
End Namespace
