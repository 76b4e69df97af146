Imports System
Imports System.Threading

Namespace SYMENIAUtilities

    Public Class Validator

        ''' <summary>
        ''' Infinity passes this check, unlike in IsValidDouble. Only NaN and the two extreme finite
        ''' values fail.
        ''' </summary>
        Public Shared Function IsValidSingle(ByVal s As Single) As Boolean
            ' NaN has to be caught with IsNaN because NaN never compares equal to anything, so the
            ' equality tests below would let it through.
            If Single.IsNaN(s) Then
                Return False
            End If

            ' Only exact equality with the extreme is rejected, so values just below
            ' Single.MaxValue still pass.
            If s = Single.MaxValue Then
                Return False
            End If

            If s = Single.MinValue Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Both extremes count as invalid, so the accepted range is MinValue+1 to MaxValue-1.
        ''' </summary>
        Public Shared Function IsValidInteger(ByVal i As Integer) As Boolean
            If i = Int32.MaxValue Then
                Return False
            End If

            If i = Int32.MinValue Then
                Return False
            End If
            Return True
        End Function

        Public Shared Function IsValidDouble(ByVal num As Double) As Boolean
            ' Rejects NaN, both infinities and both finite extremes. For example, 1E+308 passes,
            ' while Double.MaxValue and Double.PositiveInfinity both fail.
            If Double.IsNaN(num) OrElse Double.IsInfinity(num) OrElse num = Double.MinValue OrElse num = Double.MaxValue Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Shared Function ValidateExpression(ByVal text As String) As Boolean
            ' Nothing is turned away here, but an empty string is still passed on, and its result
            ' is whatever Algorithms.isExpressionsCorrect returns.
            If text Is Nothing Then
                Return False
            End If

            Return Algorithms.isExpressionsCorrect(text)
        End Function

        Public Shared Function ValidateNegativeNumber(ByVal text As String) As Boolean
            Dim d As Double = 0
            ' OrElse short-circuits, so Length is never read on Nothing. Empty input is rejected
            ' before any parsing.
            If text Is Nothing OrElse text.Length = 0 Then
                Return False
            End If

            ' "-0" parses as 0 and is rejected here, while ValidateNonNegativeNumber accepts it.
            If Not Double.TryParse(text, d) OrElse d >= 0 Then
                Return False
            End If

            Return True
        End Function

        Public Shared Function ValidateNonNegativeNumber(ByVal text As String) As Boolean
            Dim d As Double = 0
            If text Is Nothing OrElse text.Length = 0 Then
                Return False
            End If

            ' TryParse uses the current culture and its default number styles. "+111" passes as
            ' 111 and "-0" passes as 0, because 0 < 0 is false, while "-0.2234" and "aaa" fail.
            If Not Double.TryParse(text, d) OrElse d < 0 Then
                Return False
            End If

            Return True
        End Function

        Public Shared Function ValidateGreaterThanZeroNumber(ByVal text As String) As Boolean
            Dim d As Double = 0
            ' The same null and empty guard as the other text validators, so only non-empty text
            ' reaches TryParse.
            If text Is Nothing OrElse text.Length = 0 Then
                Return False
            End If

            ' NaN compares false with zero, so d <= 0 alone does not reject it.
            If Not Double.TryParse(text, d) OrElse d <= 0 Then
                Return False
            ElseIf Double.IsNaN(text) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Parsing follows the current culture. Under a "." culture "111.11E-2" passes as 1.1111,
        ''' while "111E" and "111.11E-2a" fail.
        ''' </summary>
        Public Shared Function ValidateNumber(ByVal text As String) As Boolean
            Dim d As Double = 0
            If text Is Nothing OrElse text.Length = 0 Then
                Return False
            End If
            If Not Double.TryParse(text, d) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Accepts 0 &lt; value &lt;= 1. For example "0.35" and "1" pass, while "0" and "1.2" fail.
        ''' </summary>
        Public Shared Function ValidateVWC(ByVal text As String) As Boolean
            ' The conversion below runs only on text that TryParse has already accepted as
            ' non-negative. That leaves the range test to reject just 0 and values above 1: "1.2"
            ' becomes 1.2 and fails d <= 1.
            If ValidateNonNegativeNumber(text) Then
                Dim d As Double = CType(text, Double)
                If d <= 1 AndAlso d > 0 Then
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Every "." is replaced, so under a comma culture "1.5" becomes "1,5". Nothing is returned
        ''' unchanged.
        ''' </summary>
        Public Shared Function ConvertToCurrectNumberFormat(ByVal str As String) As String
            ' Nothing is returned as it is, so callers still have to handle a null result.
            If str Is Nothing Then
                Return str
            End If
            ' The separator comes from the culture of the calling thread, so the same input can
            ' give different results on different threads. Under a "," culture "1,000.5" becomes
            ' "1,000,5", because only dots are touched.
            Dim decimalSeparator As String = Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator
            If decimalSeparator <> "." Then
                Return str.Replace(".", decimalSeparator)
            Else
                Return str
            End If

        End Function

        ''' <summary>
        ''' Feeds each sample string to the validators and discards every result. The samples cover
        ''' signs, decimals, upper and lower case exponents, dangling exponents and trailing
        ''' letters.
        ''' </summary>
        Private Shared Sub Test()
            ' Of these samples, the ones with a minus sign are rejected, since they parse to
            ' values below zero.
            Validator.ValidateNonNegativeNumber("aaa")
            Validator.ValidateNonNegativeNumber("111")
            Validator.ValidateNonNegativeNumber("+111")
            Validator.ValidateNonNegativeNumber("-111")
            Validator.ValidateNonNegativeNumber("111.111")
            Validator.ValidateNonNegativeNumber("+111.233")
            Validator.ValidateNonNegativeNumber("-0.2234")
            Validator.ValidateNonNegativeNumber("111E+2")
            Validator.ValidateNonNegativeNumber("111.11E+2")
            Validator.ValidateNonNegativeNumber("111.11E-2")
            Validator.ValidateNonNegativeNumber("111.11E-2a")
            Validator.ValidateNonNegativeNumber("111.11e-2")
            Validator.ValidateNonNegativeNumber("111E")
            Validator.ValidateNonNegativeNumber("111.11E")
            Validator.ValidateNonNegativeNumber("111e")
            Validator.ValidateNonNegativeNumber("111.11e")

            ' The same inputs go to ValidateNumber, where "-111" and "-0.2234" pass because no
            ' sign test follows the parse.
            Validator.ValidateNumber("aaa")
            Validator.ValidateNumber("111")
            Validator.ValidateNumber("+111")
            Validator.ValidateNumber("-111")
            Validator.ValidateNumber("111.111")
            Validator.ValidateNumber("+111.233")
            Validator.ValidateNumber("-0.2234")
            Validator.ValidateNumber("111E+2")
            Validator.ValidateNumber("111.11E+2")
            Validator.ValidateNumber("111.11E-2")
            Validator.ValidateNumber("111.11E-2a")
            Validator.ValidateNumber("111.11e-2")
            Validator.ValidateNumber("111E")
            Validator.ValidateNumber("111.11E")
            Validator.ValidateNumber("111e")
            Validator.ValidateNumber("111.11e")
        End Sub
    End Class
End Namespace
