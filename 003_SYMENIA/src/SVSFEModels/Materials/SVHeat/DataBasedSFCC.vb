Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels


Namespace SVSFEModels.Materials.SVHeat
    ''' <summary>
    ''' The class defines the SFCC based on lookup table.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class DataBasedSFCC
        Private sffc As SFCCBase

        ''' <summary>
        ''' Simulated temperature change range (delta W). The transition from frozen state to unfrozen state happenes in this range.
        ''' </summary>
        Private _TransitionWidth As Double
        Public Const DefaultConstantTransitionWidth As Double = 0.01 'default width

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
                ' A zero or negative width falls back to 0.01.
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
            ' The default width is 0.01, ten times smaller than the default used by the constant
            ' models.
            Me._TransitionWidth = DefaultConstantTransitionWidth

            sffc = New SFCCBase
        End Sub


        ''' <summary>
        ''' The table itself is not checked here, so this always passes.
        ''' </summary>
        Public Function Validate(ByVal materialName As String) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Nothing is converted here on a change of units.
        ''' </summary>
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)

        End Sub
    End Class
End Namespace
