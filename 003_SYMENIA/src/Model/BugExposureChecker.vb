' Reports whether a saved model file matches a specific combination of conditions, reading the
' companion .SVA XML file next to the given path.
Option Strict On
Option Explicit On
Namespace Model
Public Class BugExposureChecker

    Public Shared Function CheckAlmDirection(svmPath As String) As Boolean

        ' The companion file shares the folder and base name of the given path, with the .SVA
        ' extension.
        Dim sva As String = IO.Path.Combine(IO.Path.GetDirectoryName(svmPath), IO.Path.GetFileNameWithoutExtension(svmPath) & ".SVA")

        ' Only files whose last write time lies within a fixed window are examined.
        If Not IO.File.Exists(sva) OrElse IO.File.GetLastWriteTime(sva).Year < 2018 OrElse IO.File.GetLastWriteTime(sva).Year >= 2019 OrElse IO.File.GetLastWriteTime(sva).Month >= 6 Then
            Return False
        End If

        Try
            Dim svx As XElement = XElement.Load(sva)
            Dim svaVersion As String() = svx.Element("LanroRenVersion").Value.Split(New Char() {"."c})
            ' The version must have exactly three dot-separated parts matching the listed values.
            If svaVersion.Count = 3 AndAlso svaVersion(0) = "5" AndAlso svaVersion(1) = "3" AndAlso (svaVersion(2) = "05" OrElse svaVersion(2) = "06") Then
                Dim SlopeDataSource As XElement = svx.Element("SYMENIA_Back_End_Model").Element("svBESlopeDataSource")
                If SlopeDataSource.Elements("CriticalMass3DList").Any Then
                    Dim Soils As XElement = SlopeDataSource.Element("Soils")
                    For Each soil As XElement In Soils.Elements
                        ' The first soil with an anisotropic linear strength index decides the
                        ' result.
                        If soil.Element("MaterialStrengthIndex").Value.StartsWith("Anisotropic_Linear_") Then
                            Return True
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' A missing element or unreadable XML ends here with False.
            Return False
        End Try

        Return False

    End Function

End Class
End Namespace
