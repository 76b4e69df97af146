Namespace SVSFEModels
    ''' <summary>
    ''' One entry of the application filter of the manager (SYMENIAGlobalConfig.displayApplicationOptionsV3):
    ''' a solver (NONE for any) and the modules a model must have. Stored in the registry as
    ''' "solver:module,module" with the enum numbers, so an entry never holds the "|" between entries.
    ''' </summary>
    <Serializable()>
    Public Class ApplicationSuite
        Public solver As GlobalSettings.SOLVER = GlobalSettings.SOLVER.NONE
        Public applications As New List(Of GlobalSettings.SYMENIA_SOFTWARE)

        Public Function PackForRegistry() As String
            If applications Is Nothing OrElse applications.Count = 0 Then Return ""
            Return CInt(solver).ToString() & ":" & String.Join(",", applications.Select(Function(a) CInt(a).ToString()))
        End Function

        ''' <summary>
        ''' Nothing for a piece that is not in the PackForRegistry form.
        ''' </summary>
        Public Shared Function ParseFromRegistry(ByVal str As String) As ApplicationSuite
            If str Is Nothing Then Return Nothing
            Dim parts As String() = str.Split(":"c)
            If parts.Length <> 2 Then Return Nothing
            Dim suite As New ApplicationSuite
            Dim n As Integer
            If Not Integer.TryParse(parts(0), n) Then Return Nothing
            suite.solver = CType(n, GlobalSettings.SOLVER)
            For Each a As String In parts(1).Split(","c)
                If Not Integer.TryParse(a, n) Then Return Nothing
                suite.applications.Add(CType(n, GlobalSettings.SYMENIA_SOFTWARE))
            Next
            Return suite
        End Function
    End Class
End Namespace
