' Formats an array as one comma-separated string, applying an optional format to each element.
Option Explicit On
Option Strict On

Imports System
Imports System.Text

Namespace SVSFEModels.Materials
    Public NotInheritable Class ArrayUtil
        Public Shared Function To_String(Of T)(ByVal array() As T, Optional ByVal format As String = "") As String
            Dim sb As New StringBuilder()
            ' The format is inserted after "{0", so it must start with a colon: ":F2" over {1.5,
            ' 2} gives "1.50, 2.00", and an empty array gives "".
            Dim str_format As String = Convert.ToString("{0") + format + "}"
            For i As Integer = 0 To array.Length - 1
                If i < array.Length - 1 Then
                    sb.AppendFormat(str_format + Convert.ToString(", "), array(i))
                Else
                    sb.AppendFormat(str_format, array(i))
                End If
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace
