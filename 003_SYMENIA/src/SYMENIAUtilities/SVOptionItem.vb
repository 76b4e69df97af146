Namespace SYMENIAUtilities
    ''' <summary>
    ''' One entry of SVOptions: the key and its translated text, which ToString shows in a list.
    ''' </summary>
    <Serializable()>
    Public Class SVOptionItem(Of K)
        Public Property Key As K
        Public Property Text As String
        Public Property Selected As Boolean

        Public Sub New(ByVal key As K, ByVal text As String)
            Me.New(key, text, False)
        End Sub

        Public Sub New(ByVal key As K, ByVal text As String, ByVal selected As Boolean)
            Me.Key = key
            Me.Text = text
            Me.Selected = selected
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class
End Namespace
