Imports System.ComponentModel
Imports System.Globalization

Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Property grid converter for Double properties (Adsorption): shows the value as plain text
    ''' and reads typed text back as a Double.
    ''' </summary>
    Public Class DoubleToString
        Inherits DoubleConverter

        Public Overrides Function ConvertTo(context As ITypeDescriptorContext, culture As CultureInfo, value As Object, destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is Double Then
                Return CDbl(value).ToString(culture)
            End If
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function
    End Class
End Namespace
