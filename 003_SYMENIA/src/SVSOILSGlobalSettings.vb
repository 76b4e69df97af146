''' <summary>
''' Holds one process-wide logging flag, enabled by default.
''' </summary>
Public Class SVSOILSGlobalSettings
    Public Shared LogEnable As Boolean = True
End Class
