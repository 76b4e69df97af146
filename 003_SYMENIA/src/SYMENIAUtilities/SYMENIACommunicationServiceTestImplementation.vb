Namespace SYMENIAUtilities
Public Class SYMENIACommunicationServiceTestImplementation
    Inherits MarshalByRefObject
    Implements ICommunicationService

    ''' <summary>
    ''' Ignores the text; inheriting MarshalByRefObject lets this type be served over remoting by
    ''' reference.
    ''' </summary>
    Public Sub Message(text As String) Implements ICommunicationService.Message

    End Sub
End Class
End Namespace
