' Holds two flow settings whose setters correct themselves. Each setter stores the incoming value,
' checks it with the matching IsValid function and falls back to the class default when the check
' fails, so an invalid assignment leaves the default in place.
Imports System.Xml.Serialization

Namespace SVSFEModels

    <Serializable()> <XmlRoot("Flow_Data")>
    Public Class FlowData

        Public Const DefaultFlow_Aiped As Single = 0
        Public Const DefaultFlow_Eflow As String = "Source liquid saturation"

        Private _flow_aiped As Single = DefaultFlow_Aiped
        Private _flow_eflow As String = DefaultFlow_Eflow

        Public Sub New()
        End Sub
        Public Property FlowAiped As Single
            Get
                Return _flow_aiped
            End Get
            Set(ByVal value As Single)
                _flow_aiped = value
                ' Example: assigning Single.NaN or Single.MinValue stores 0, and negative infinity
                ' also fails the strict comparison and stores 0.
                If Not IsFlowAipedValid() Then _flow_aiped = DefaultFlow_Aiped
            End Set
        End Property
        Public Function IsFlowAipedValid() As Boolean
            Return (FlowAiped > Single.MinValue AndAlso Not Single.IsNaN(FlowAiped))
        End Function
        Public Property FlowEflow As String
            Get
                Return _flow_eflow
            End Get
            Set(ByVal value As String)
                _flow_eflow = value
                If Not IsFlowEflowValid() Then _flow_eflow = DefaultFlow_Eflow
            End Set
        End Property
        Public Function IsFlowEflowValid() As Boolean
            ' Only these two strings pass, so any other text, including Nothing, reverts to the
            ' source liquid saturation default.
            Return (FlowEflow = DefaultFlow_Eflow OrElse FlowEflow = "Air source")
        End Function
    End Class
End Namespace
