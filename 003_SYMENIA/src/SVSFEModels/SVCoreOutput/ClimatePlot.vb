Namespace SVSFEModels.SVCoreOutput
''' <summary>
''' Static catalogue of climate output names plus a code-to-header table, both filled once by the
''' shared constructor.
''' </summary>
Public Class ClimatePlot

    Private Shared _svcoreClimateAvailVars As New List(Of String)

    ''' <summary>
    ''' Returns a fresh copy on every call, so the conversion below and any caller edits never reach
    ''' the shared master list.
    ''' </summary>
    Public Shared ReadOnly Property svcoreClimateAvailVars(svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
        Get

            '' NOTE: These VAR name must make sense according to the output variables in SVCore climate file
            Dim outputList As New List(Of String)(_svcoreClimateAvailVars)
            Variables.ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(svDataSource, outputList)
            Return outputList
        End Get
    End Property

    Private Shared gpVarHeaders As New Dictionary(Of String, String)
    ''' <summary>
    ''' Returns the string containing entire header for a given gpvariable key code
    ''' </summary>
    ''' <param name="gpVar"></param>
    ''' <returns></returns>
    Public Shared Function GetSVClimVariable(ByVal gpVar As String) As String
        ' Reverse lookup: gpVar is matched against the header text, not the key, ignoring case,
        ' and the first matching key is returned. For example, "pe flux" gives "PEF". gpVar must
        ' not be Nothing, since ToLower is called on it.
        For Each aHeaderKey As String In gpVarHeaders.Keys
            If gpVarHeaders(aHeaderKey).ToLower = gpVar.ToLower Then
                Return aHeaderKey
            End If
        Next
        ' No header matched.
        Return Nothing

    End Function

    ''' <summary>
    ''' Runs once before first use. Each gpVarHeaders key must be unique, because a duplicate throws
    ''' here and leaves the whole class unusable.
    ''' </summary>
    Shared Sub New()
        '' SVClimate names of available variables. Contains some special strings which are important to look for
        _svcoreClimateAvailVars.Add("Time")
        _svcoreClimateAvailVars.Add("AE")
        _svcoreClimateAvailVars.Add("PE")
        _svcoreClimateAvailVars.Add("AE Flux")
        _svcoreClimateAvailVars.Add("PE Flux")
        _svcoreClimateAvailVars.Add("PR")
        _svcoreClimateAvailVars.Add("IN")
        _svcoreClimateAvailVars.Add("SumIN")
        _svcoreClimateAvailVars.Add("Qn")
        _svcoreClimateAvailVars.Add("Qh")
        _svcoreClimateAvailVars.Add("Qg")
        _svcoreClimateAvailVars.Add("SumPR")
        _svcoreClimateAvailVars.Add("SumAE")
        _svcoreClimateAvailVars.Add("SumNP")
        _svcoreClimateAvailVars.Add("SumPE")
        _svcoreClimateAvailVars.Add("RO")
        _svcoreClimateAvailVars.Add("SumRO")
        _svcoreClimateAvailVars.Add("NF")
        _svcoreClimateAvailVars.Add("TNF")
        _svcoreClimateAvailVars.Add("Precipitation")
        _svcoreClimateAvailVars.Add("WInd")
        _svcoreClimateAvailVars.Add("Re")
        _svcoreClimateAvailVars.Add("rc")
        _svcoreClimateAvailVars.Add("eva")
        _svcoreClimateAvailVars.Add("LAI")
        _svcoreClimateAvailVars.Add("PT")
        _svcoreClimateAvailVars.Add("PTF")
        _svcoreClimateAvailVars.Add("TPTF")
        _svcoreClimateAvailVars.Add("RootDepth")
        _svcoreClimateAvailVars.Add("RootTop")
        _svcoreClimateAvailVars.Add("uva")
        _svcoreClimateAvailVars.Add("Ta")
        _svcoreClimateAvailVars.Add("RHair")
        _svcoreClimateAvailVars.Add("Ts")
        _svcoreClimateAvailVars.Add("uvsat")
        _svcoreClimateAvailVars.Add("uvsata")
        _svcoreClimateAvailVars.Add("Dvap")
        _svcoreClimateAvailVars.Add("Climate Type")

        ''AE rate
        ''AE Rate(SVClimate) = AE / Area
        gpVarHeaders.Add("AEF", "AE Flux")

        ''PE rate
        ''PEF = PE / Area
        gpVarHeaders.Add("PEF", "PE Flux")

        ''PR rate
        ''PRF = PR / Area
        gpVarHeaders.Add("PRF", "Precipitation Flux")

        ''Ts
        gpVarHeaders.Add("Ts", "Ts")

        ''NP = IN + RO + DETS
        gpVarHeaders.Add("NP", "NP")

        ''Cumul. PRF
        ''TPR = SUM(PR)
        gpVarHeaders.Add("TPRF", "Precipitation Cumulative")

        ''Cumul. AE
        ''TAE = SUM(AE)
        gpVarHeaders.Add("TAEF", "AE Cumulative")

        ''Cumul NP
        ''TNP = SUM(NP)/TPR
        gpVarHeaders.Add("TNP", "TNP")

        ''Cumul. PE
        ''TPE = SUM(PE)
        gpVarHeaders.Add("TPEF", "PE Cumulative")

        ''Cumulative Runoff
        ''Runoff Cumulative = SUM(RO)
        gpVarHeaders.Add("TRO", "Runoff Cumulative")

    End Sub

End Class
End Namespace
