' Adds a shared PlotAPI method that passes True and a lambda calling APIHandler.PayBySwipe with
' the Add_Stall_To_PBS_Session subcommand to DoItSync.
Namespace SYMENIAUtilities

Partial Public Class PlotAPI
  Public Shared Function PayBySwipe_AddStallUsed(PlotHandle As PlotHandle, Swipe As String, StallNumber As Integer, Duration As Integer) As ErrorCodes
    Return DoItSync(True, Function() APIHandler.PayBySwipe(PlotHandle.Handle.ToString, Swipe, SubCommand.Add_Stall_To_PBS_Session, StallNumber.ToString, Duration))
  End Function
End Class

End Namespace
