' Exception whose message text comes from translating a key via GlobalSettings.Language.Translate,
' with Nothing for all other arguments.
Namespace SVSFEModels
Public Class SVBCException
    Inherits Exception

    Public Sub New()
    End Sub

    Public Sub New(msgKey As String)
        MyBase.New(GlobalSettings.Language.Translate(msgKey, Nothing, Nothing, Nothing, Nothing, Nothing))
    End Sub

    Public Sub New(msgKey As String, innerException As Exception)
        MyBase.New(GlobalSettings.Language.Translate(msgKey, Nothing, Nothing, Nothing, Nothing, Nothing), innerException)
    End Sub


    ''' <summary>
    '''Function for displaying info on error
    ''' </summary>
    ''' <returns>Text of Exception</returns>
    Public Overrides Function ToString() As String
        ' Omits the type name, stack trace and inner exception from the text.
        Return Message
    End Function


End Class
End Namespace
