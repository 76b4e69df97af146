' Defines the exception for material errors. It has the usual message and inner-exception
' constructors, plus overloads that build the message by translating a key with up to four
' parameters through GlobalSettings.Language.
Namespace SVSFEModels.Materials
    Public Class SVMaterialException
        Inherits Exception
        Public Sub New()
            MyBase.New()
        End Sub


        Public Sub New(ByVal msg As String)
            MyBase.New(msg)
        End Sub


        Public Sub New(ByVal msg As String, ByVal innerException As Exception)
            MyBase.New(msg, innerException)
        End Sub

        Public Sub New(ByVal msgKey As String, ByVal toTranslate As Boolean, Optional ByVal param1 As String = Nothing, Optional ByVal param2 As String = Nothing, Optional ByVal param3 As String = Nothing, Optional ByVal param4 As String = Nothing)
            MyBase.New(GlobalSettings.Language.Translate(msgKey, param1, param2, param3, param4))
        End Sub


        Public Sub New(ByVal msgKey As String, ByVal innerException As Exception, ByVal toTranslate As Boolean, Optional ByVal param1 As String = Nothing, Optional ByVal param2 As String = Nothing, Optional ByVal param3 As String = Nothing, Optional ByVal param4 As String = Nothing)
            MyBase.New(GlobalSettings.Language.Translate(msgKey, param1, param2, param3, param4), innerException)
        End Sub

        ''' <summary>
        ''' Returns only the message, without the type name and stack trace that Exception.ToString
        ''' adds.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return MyBase.Message
        End Function
    End Class
End Namespace
