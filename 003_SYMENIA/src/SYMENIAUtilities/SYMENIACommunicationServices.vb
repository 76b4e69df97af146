Namespace SYMENIAUtilities
Public Class SYMENIACommunicationServices

    Public Const SYMENIA_CLIENT_PORT As String = "myClient"
    Public Const SYMENIA_IPC_CHANNEL As String = "SVSIPCChannel"
    Public Const SYMENIA_REMOTE_OBJECT As String = "SYMENIARemoteObject"

End Class
End Namespace
