Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels


Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' This class defines the SFCC (Soil Freezing Characteristics Curve) function used for phase change process.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class ExpressionBasedSFCC

        Private sfccExpr As String
        Private m2iExpr As String

        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        Private _TransitionWidth As Double
        Public Const DefaultConstantTransitionWidth As Double = 0.01 'default width
        Public Shared SFCCMethodName As String = "SFCC - Expression"

        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property TransitionWidth() As Double
            Get
                Return Me._TransitionWidth
            End Get
            Set(ByVal value As Double)
                Me._TransitionWidth = value
                If Not Me.IsTransitionWidthValid() Then
                    Me._TransitionWidth = DefaultConstantTransitionWidth
                End If
            End Set
        End Property


        ''' <summary>
        ''' Validate the TransitionWidth. Greater than zero.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsTransitionWidthValid() As Boolean
            Return Me.TransitionWidth > 0.0
        End Function

        Public Sub New()
            Me._TransitionWidth = DefaultConstantTransitionWidth
            ' Both expressions start empty, so Validate fails until both are set.
            sfccExpr = ""
            m2iExpr = ""
        End Sub

        ''' <summary>
        ''' The expressions for soil freezing characteristics curve.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property SFCCExpression() As String
            Get
                Return sfccExpr
            End Get
            Set(ByVal value As String)
                sfccExpr = value
            End Set
        End Property

        ''' <summary>
        ''' The molar heat of ice in the soil.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property M2iExpression() As String
            Get
                Return m2iExpr
            End Get
            Set(ByVal value As String)
                m2iExpr = value
            End Set
        End Property


        ''' <summary>
        ''' Validate SFCC expression values
        ''' </summary>
        ''' <param name="materialName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Validate(ByVal materialName As String) As Boolean
            Dim nonCalExists As Boolean = True

            ' Nothing and empty strings fail. Any other text, including blanks, passes without
            ' parsing.
            If (sfccExpr Is Nothing OrElse sfccExpr.Length = 0) Then
                SYMENIAUtilities.ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                      "missing_sfcc_expr",
                                                      "SVHEAT material",
                                                      GlobalSettings.Language.Translate("MissingSfccExprForMaterial{param1}", materialName),
                                                      GlobalSettings.Language.Translate("EditSFCCInMaterialPropertiesForSVHeat"))
                nonCalExists = False
                ' The failure is logged and then thrown, so the m2i check runs only when the SFCC
                ' expression is present.
                Throw New Exception(GlobalSettings.Language.Translate("MissingSfccExprForMaterial{param1}", materialName))

            End If

            ' The m2i expression is checked independently and with the same rule.
            If (m2iExpr Is Nothing OrElse m2iExpr.Length = 0) Then
                SYMENIAUtilities.ErrorReportFactory.addError(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT,
                                                      "missing_m2i_expr",
                                                      "SVHEAT material",
                                                      GlobalSettings.Language.Translate("MissingM2iExprForMaterial{param1}", materialName),
                                                      GlobalSettings.Language.Translate("EditSFCCInMaterialPropertiesForSVHeat"))
                nonCalExists = False
                Throw New Exception(GlobalSettings.Language.Translate("MissingM2iExprForMaterial{param1}", materialName))
            End If

            Return nonCalExists
        End Function

        ''' <summary>
        ''' The expressions are stored as text and are not rewritten on a change of units.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)

        End Sub
    End Class
End Namespace
