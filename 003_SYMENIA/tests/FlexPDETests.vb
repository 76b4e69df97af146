Imports System.IO
Imports Xunit

Public Class FlexPDETests

    <Fact>
    Public Sub VersionProbe_ReadsTheSolversVersionLineAndFindsNoLicensedEdition()
        If GlobalSettings.SYMENIA_Config Is Nothing Then GlobalSettings.SYMENIA_Config = New SYMENIABaseClass.SYMENIAGlobalConfig
        Assert.Equal(7, GlobalSettings.SYMENIA_Config.FlexPDE_Version)
        ' The run GlobalSettings makes on the test-license.pde shipped beside the program (under the test host that
        ' file is looked for in the SDK's folder): "FlexPDE7 /S <copy>.pde", which writes the debug file in Documents.
        Dim pde As String = Path.Combine(Path.GetTempPath(), "test-license-" & Guid.NewGuid().ToString("N") & ".pde")
        File.WriteAllText(pde, "TITLE 'licence test'")
        Dim debugFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "FlexPDE7user", "FlexPDE7_debug.txt")
        Try
            Using solver As Process = Process.Start(New ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FlexPDE7.exe"), " /S """ & pde & """") With {.UseShellExecute = False})
                Assert.True(solver.WaitForExit(10000))
            End Using

            GlobalSettings.ReadFlexPDEVersionFromFile()

            Assert.Equal(File.ReadLines(debugFile).First(), GlobalSettings.GetFlexPDEVersionString())
            Assert.Equal("7.00", GlobalSettings.GetFlexPDEVersion())
            Assert.True(GlobalSettings.IsFlexPDE_64Bit())
            ' An edition other than Professional is not licensed, in no dimension, and is no trial.
            Assert.False(GlobalSettings.IsFlexPDEAuthorized())
            Assert.False(GlobalSettings.IsFlexPDE2DAuthorized() OrElse GlobalSettings.IsFlexPDE3DAuthorized())
            Assert.Equal(-1, GlobalSettings.GetFlexPDETrialRemaining())
        Finally
            File.Delete(pde)
            File.Delete(debugFile)
        End Try
    End Sub

End Class
