' Stand-in: replaces the parking vendor's client API (pay-by-swipe and ticket service) that
' SYMENIAUtilities.PlotAPI calls. There is no such service here: every call answers
' ErrorCodes.ServiceUnavailable and sends nothing.
Namespace SYMENIA.SYMENIAUtilities

    Public Enum ErrorCodes
        Success = 0
        ServiceUnavailable = 1
    End Enum

    Public Enum SubCommand
        Add_Stall_To_PBS_Session
        GetTicketDetails
        GetTicketPurchases
    End Enum

    Public Class PlotHandle
        Public Property Handle As Integer
    End Class

    Public Class APIHandler
        Public Shared Function PayBySwipe(handle As String, swipe As String, command As SubCommand, stallNumber As String, duration As Integer) As ErrorCodes
            Return ErrorCodes.ServiceUnavailable
        End Function

        Public Shared Function TicketData(handle As String, command As String, ticketNumber As String) As Tuple(Of ErrorCodes, String)
            Return Tuple.Create(ErrorCodes.ServiceUnavailable, "")
        End Function
    End Class

    Public Module PlotAPICalls
        ''' <summary>Runs the call on the caller's thread and returns its code.</summary>
        Public Function DoItSync(wait As Boolean, call1 As Func(Of ErrorCodes)) As ErrorCodes
            Return call1()
        End Function

        Public Function DoItSyncReturnOne(wait As Boolean, call1 As Func(Of Tuple(Of ErrorCodes, String))) As Tuple(Of ErrorCodes, String)
            Return call1()
        End Function
    End Module
End Namespace
