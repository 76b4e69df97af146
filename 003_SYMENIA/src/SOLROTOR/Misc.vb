Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SYMENIAEntities
Imports System.Windows.Forms

Namespace SOLROTOR
''' <summary>
''' Gates a 2D SOLROTOR analysis on a 3D model source by collecting labels for features the 2D run
''' lacks, showing them in one modal warning, and reporting whether to proceed.
''' </summary>
Public Module Misc

    ''' <summary>
    ''' Shows one warning listing every 3D-only feature present and returns False. A null or empty
    ''' support or point load list counts as absent.
    ''' </summary>
    Public Function Check3dTo2dCompatibility(ByVal dataSource As SYMENIAFrontEndModelSource) As Boolean
        ' Labels are added in check order, so the message always lists Supports, Point loads, then
        ' Coupling with Stress.
        Dim errors = New List(Of String)
        If dataSource.slpSlope3D.SupportList IsNot Nothing AndAlso dataSource.slpSlope3D.SupportList.Count > 0 Then
            errors.Add("Supports")
        End If

        If dataSource.slpSlope3D.PointLoadList IsNot Nothing AndAlso dataSource.slpSlope3D.PointLoadList.Count > 0 Then
            errors.Add("Point loads")
        End If

        ' Stress coupling is judged by the source's HasSVSolid test, not by a list count.
        If dataSource.HasSVSolid() Then
            errors.Add("Coupling with Stress")
        End If

        If errors.Count > 0 Then
            Dim errorMsg = New Text.StringBuilder()
            errorMsg.AppendLine("The following items are currently unsupported in a 2D SOLROTOR analysis:")
            For Each item In errors
                errorMsg.AppendLine("- " & item)
            Next
            MessageBox.Show(errorMsg.ToString(), "Compatibility Warnings", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Reached only when no label was added, so no dialog appears.
        Return True
    End Function
End Module
End Namespace
