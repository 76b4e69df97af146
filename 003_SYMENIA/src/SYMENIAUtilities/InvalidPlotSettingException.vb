' An exception type carrying a plot-setting message; its constructors forward to Exception, and
' ToString returns only Message.
Namespace SYMENIAUtilities
Public Class InvalidPlotSettingException
  Inherits Exception
  Sub New()
  End Sub

  Sub New(ByVal msg As String)
    MyBase.New(msg)
  End Sub

  Sub New(ByVal msg As String, innerException As Exception)
    MyBase.New(msg, innerException)
  End Sub

  Public Overrides Function ToString() As String
    Return Message
  End Function
End Class
End Namespace
