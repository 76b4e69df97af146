' Holds thermal conductivity as one text expression, which may be a plain number or a formula.
' Validate rejects a missing or empty expression. ConvertUnit rescales the stored text when the
' unit system or time unit changes.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels


Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' The class defines the thermal conductivity based on expression.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class ExpressionThermalConductivity
        ''' <summary>
        ''' Starts as Nothing, because the constructor assigns nothing, and Validate rejects that
        ''' state.
        ''' </summary>
        Private expr As String 'should be a single value if only unfrozen value is required

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Thermal conductivity expression related to temperature or volumetric water content.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Expression() As String
            Get
                Return expr
            End Get
            Set(ByVal value As String)
                expr = value
            End Set
        End Property

        Public Function Validate(ByVal materialName As String) As Boolean

            If Me.Expression Is Nothing OrElse Me.Expression.Length = 0 Then
                Throw New Exception(GlobalSettings.Language.Translate("MissingThermalConductivityExpressionForMaterial{param1}", materialName))
            End If
            Return True
        End Function

        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            If (oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit) Then
                ' A plain number is converted directly and stored back as text. Any other
                ' expression is wrapped in parentheses and multiplied by the factor for 1.0, so
                ' "a*T" becomes "(a*T)*f". Each further conversion adds another factor.
                If (SYMENIA.SYMENIAUtilities.Validator.ValidateNumber(expr)) Then
                    ' The text is narrowed to Single before conversion, so digits beyond Single
                    ' precision are lost.
                    expr = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, CType(expr, Single), "", "")

                Else
                    expr = "(" & expr & ")*" & GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, "conductivity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, 1.0, "", "")
                End If
            End If
        End Sub
    End Class
End Namespace
