Namespace SVSFEModels.SVCoreOutput
''' <summary>
''' Static catalogue of variables offered for element plots, filled once by the shared constructor.
''' </summary>
Public Class ElementPlot
    Private Shared _svcoreAvailableElemVars As New List(Of String)


    ''' <summary>
    ''' Returns a fresh copy on every call, so the conversion below and any caller edits never alter
    ''' the shared master list.
    ''' </summary>
    Public Shared ReadOnly Property svcoreAvailableElemVars(svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
        Get
            '' NOTE: These VAR name must make sense according to the output variables in SVCore node file
            Dim outputList As New List(Of String)(_svcoreAvailableElemVars)
            ' svDataSource is only passed through here; this class does not read it.
            Variables.ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(svDataSource, outputList)
            Return outputList
        End Get

    End Property

    ''' <summary>
    ''' Runs once before first use. The order of the Add calls is the order of every returned list.
    ''' </summary>
    Shared Sub New()
        ' Compared with NodePlot, this list has no u, v, w, Temperature, vwc or Sat entries, and
        ' the shared names come in a different order (S13 comes before pus here, but after kz
        ' there).
        _svcoreAvailableElemVars.Add("X")		'NODE
        _svcoreAvailableElemVars.Add("Y")		'NODE
        _svcoreAvailableElemVars.Add("Z")		'NODE
        _svcoreAvailableElemVars.Add("Time")
        _svcoreAvailableElemVars.Add("sx")		'Element(svcore)	Modelling_Domain.Stress(svcore)
        _svcoreAvailableElemVars.Add("sy")		'Element(svcore)	Modelling_Domain.Stress(svcore)
        _svcoreAvailableElemVars.Add("sz")		'Element(svcore)	Modelling_Domain.Stress(svcore)
        _svcoreAvailableElemVars.Add("sxy")		'Element(svcore)	Modelling_Domain.Stress(svcore)
        _svcoreAvailableElemVars.Add("syz")		'Element(svcore)	Modelling_Domain.Stress(svcore)
        _svcoreAvailableElemVars.Add("sxz")		'Element(svcore)	Modelling_Domain.Stress(svcore)
        _svcoreAvailableElemVars.Add("ex")		'Element(svcore)	Strain
        _svcoreAvailableElemVars.Add("ey")		'Element(svcore)	Strain
        _svcoreAvailableElemVars.Add("ez")		'Element(svcore)	Strain
        _svcoreAvailableElemVars.Add("exy")		'Element(svcore)	Strain
        _svcoreAvailableElemVars.Add("eyz")		'Element(svcore)	Strain
        _svcoreAvailableElemVars.Add("exz")		'Element(svcore)	Strain
        _svcoreAvailableElemVars.Add("s1")		'Element(svcore)	Stress(sFEM)
        _svcoreAvailableElemVars.Add("s2")		'Element(svcore)	Stress(sFEM)
        _svcoreAvailableElemVars.Add("s3")		'Element(svcore)	Stress(sFEM)
        _svcoreAvailableElemVars.Add("e1")		'Element(svcore)	Strain(eFEM)
        _svcoreAvailableElemVars.Add("e2")		'Element(svcore)	Strain(eFEM)
        _svcoreAvailableElemVars.Add("e3")		'Element(svcore)	Strain(eFEM)
        _svcoreAvailableElemVars.Add("S13")		'Element(svcore)	S1 - S3
        _svcoreAvailableElemVars.Add("pus")		'Element(svcore)	pus
        _svcoreAvailableElemVars.Add("qus")		'Element(svcore)	qus
        _svcoreAvailableElemVars.Add("evol")		'Element(svcore)	evol
        _svcoreAvailableElemVars.Add("Evp")		'Element(svcore)	evp
        _svcoreAvailableElemVars.Add("edev")		'Element(svcore)	edev
        _svcoreAvailableElemVars.Add("vr")		'Element(svcore)	Void_Ratio
        _svcoreAvailableElemVars.Add("E")		'Element(svcore)	Modulus
        _svcoreAvailableElemVars.Add("Roc")		'Element(svcore)	.RhoBulk.Option.CurrentValue - Bulk Density
        _svcoreAvailableElemVars.Add("RST")		'Element(svcore)	.Structural_Model.YieldStrength
        _svcoreAvailableElemVars.Add("hp")		'Element(svcore)	Head Pressure
        _svcoreAvailableElemVars.Add("ue")		'Element (svcore)	Excess pressure
        _svcoreAvailableElemVars.Add("sc")		'Element(svcore)	Saturation
        _svcoreAvailableElemVars.Add("gradx")		'Element(svcore)	Pressure Gradient X
        _svcoreAvailableElemVars.Add("grady")		'Element(svcore)	Pressure Gradient Y
        _svcoreAvailableElemVars.Add("gradz")		'Element(svcore)	Pressure Gradient Z
        _svcoreAvailableElemVars.Add("kx")		'Element(svcore)	K
        _svcoreAvailableElemVars.Add("ky")		'Element(svcore)	K
        _svcoreAvailableElemVars.Add("kz")		'Element(svcore)	K
        _svcoreAvailableElemVars.Add("fluxx")		'Element(svcore)	Flux X
        _svcoreAvailableElemVars.Add("fluxy")   'Element(svcore)	Flux y
        _svcoreAvailableElemVars.Add("fluxz")   'Element(svcore)	Flux z
    End Sub

End Class
End Namespace
