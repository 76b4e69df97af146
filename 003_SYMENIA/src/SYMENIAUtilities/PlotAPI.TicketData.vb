Namespace SYMENIAUtilities

Partial Public Class PlotAPI
  ''' <summary>
  ''' Both ticket lookups send the subcommand name as text and return the error code together with
  ''' the reply string.
  ''' </summary>
  Public Shared Function TicketData_GetTicketDetails(PlotHandle As PlotHandle, TicketNumber As String) As Tuple(Of ErrorCodes, String)
    Return DoItSyncReturnOne(True, Function() APIHandler.TicketData(PlotHandle.Handle.ToString, SubCommand.GetTicketDetails.ToString, TicketNumber))
  End Function

  Public Shared Function TicketData_GetTicketPurchases(PlotHandle As PlotHandle, TIcketNumber As String) As Tuple(Of ErrorCodes, String)
    Return DoItSyncReturnOne(True, Function() APIHandler.TicketData(PlotHandle.Handle.ToString, SubCommand.GetTicketPurchases.ToString, TIcketNumber))
  End Function
End Class

End Namespace
