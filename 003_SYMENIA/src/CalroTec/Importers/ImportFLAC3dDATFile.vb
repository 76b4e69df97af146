' Checks whether a file is a supported data file by scanning its opening lines for a header line
' that holds both zone_id and zone_pos_x. Lines whose trimmed text starts with # are skipped and
' not counted. If none of the counted lines matches, the answer is INVALID. A missing file is also
' INVALID, I/O errors reach the caller, and any other failure gives CANNOT_DETERMINE.
Imports System.IO

Namespace CalroTec.Importers
    <Serializable>
    Public Class ImportFLAC3dDATFile
        Private Const FORMAT_LINE_LIMIT As Integer = 10

        Public Shared Function IsSupportedFormat(filename As String) As FILE_FORMAT
            Dim zone As Boolean = False
            Dim gpId As Boolean = False
            Dim name As Boolean = False

            Dim sr As StreamReader = Nothing

            Try

                IsSupportedFormat = FILE_FORMAT.CANNOT_DETERMINE
                If (IO.File.Exists(filename)) Then
                    sr = New StreamReader(filename)

                    Dim lineCnt As Integer = 0
                    Do
                        If zone AndAlso gpId AndAlso name Then
                            Return FILE_FORMAT.VALID_SUPPORTED
                        End If

                        Dim line As String = sr.ReadLine()

                        ' At the end of the file ReadLine returns Nothing, Trim turns that into an
                        ' empty string, and the Contains call below then throws, so a file that
                        ' runs out gives CANNOT_DETERMINE.
                        While Trim(line).StartsWith("#")
                            line = sr.ReadLine()
                        End While

                        If (line.Contains("zone_id") AndAlso line.Contains("zone_pos_x")) Then
                            Return FILE_FORMAT.VALID_SUPPORTED
                        End If

                        ' lineCnt starts at 0 and the loop repeats while it is at most
                        ' FORMAT_LINE_LIMIT, so with 10 up to 11 lines are tested.
                        lineCnt += 1
                    Loop While lineCnt <= FORMAT_LINE_LIMIT
                Else
                    Return FILE_FORMAT.INVALID
                End If
            Catch e As IOException
                Throw
            Catch e As Exception
                Return FILE_FORMAT.CANNOT_DETERMINE
            Finally
                If (Not sr Is Nothing) Then
                    sr.Close()
                    sr = Nothing
                End If
            End Try
            Return FILE_FORMAT.INVALID

        End Function

    End Class
End Namespace
