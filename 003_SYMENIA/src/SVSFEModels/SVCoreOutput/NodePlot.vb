Namespace SVSFEModels.SVCoreOutput
''' <summary>
''' Static catalogue of variables offered for node plots, filled once by the shared constructor.
''' </summary>
Public Class NodePlot
    Private Shared _svcoreAvailableNodeVars As New List(Of String)


    ''' <summary>
    ''' Returns a fresh copy on every call, so the conversion below and any caller edits never alter
    ''' the shared master list.
    ''' </summary>
    Public Shared ReadOnly Property svcoreAvailableNodeVars(svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
        Get
            ''' NOTE: These VAR name must make sense according to the output variables in SVCore node file
            Dim outputList As New List(Of String)(_svcoreAvailableNodeVars)
            Variables.ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(svDataSource, outputList)
            Return outputList
        End Get
    End Property

    ''' <summary>
    ''' Runs once before first use. The order of the Add calls is the order of every returned list,
    ''' and it differs from the reference column line below.
    ''' </summary>
    Shared Sub New()
        '     SVCore Node names for reference

        'X 	Y 	Z 	u 	v	w	hp	ue	T	sx	sy	sz	sxy	syz	sxz	s1	s2	s3 pus	ex	ey	ez exy 	eyz 	exz	e1	e2	e3	qus	vr	vwc	Sat sc	E	gradx	grady	gradz	kx	ky	kz S13 evol Evp edev Roc RST fluxx fluxy fluxz

        '' The following ones are available.... NOTE: These VAR name must make sense according to the output variables in SVCore node file
        _svcoreAvailableNodeVars.Add("X")
        _svcoreAvailableNodeVars.Add("Y")
        _svcoreAvailableNodeVars.Add("Z")
        ' "Time" does not appear in the reference column line above, but it is offered here as in
        ' the other plot lists.
        _svcoreAvailableNodeVars.Add("Time")
        ' u, v and w, like Temperature, vwc and Sat, appear only in this list and not in
        ' ElementPlot.
        _svcoreAvailableNodeVars.Add("u")		'Soil (svcore)	Displacement u
        _svcoreAvailableNodeVars.Add("v")		'Soil (svcore)	Displacement v
        _svcoreAvailableNodeVars.Add("w")		'Soil (svcore)	Displacement w
        _svcoreAvailableNodeVars.Add("hp")		'Soil(svcore)	Head
        _svcoreAvailableNodeVars.Add("ue")		'Soil (svcore)	Excess Pore Water Pressure
        ' Added as "Temperature", while the reference line above names this column "T".
        _svcoreAvailableNodeVars.Add("Temperature")		'Soil (svcore)	Temperature
        _svcoreAvailableNodeVars.Add("sx")		'Soil(svcore)	Sigma_Prime_XX
        _svcoreAvailableNodeVars.Add("sy")		'Soil(svcore)	Sigma_Prime_YY
        _svcoreAvailableNodeVars.Add("sz")		'Soil(svcore)	Sigma_Prime_ZZ
        _svcoreAvailableNodeVars.Add("sxy")		'Soil(svcore)	Sigma_Prime_XY
        _svcoreAvailableNodeVars.Add("syz")		'Soil(svcore)	Sigma_Prime_YZ
        _svcoreAvailableNodeVars.Add("sxz")		'Soil(svcore)	Sigma_Prime_XZ
        _svcoreAvailableNodeVars.Add("s1")		'Soil(svcore)	Sfem
        _svcoreAvailableNodeVars.Add("s2")		'Soil(svcore)	Sfem
        _svcoreAvailableNodeVars.Add("s3")		'Soil(svcore)	Sfem
        _svcoreAvailableNodeVars.Add("pus")		'Soil(svcore)	Pus
        _svcoreAvailableNodeVars.Add("ex")		'Soil(svcore)	Strain
        _svcoreAvailableNodeVars.Add("ey")		'Soil(svcore)	Strain
        _svcoreAvailableNodeVars.Add("ez")		'Soil(svcore)	Strain
        _svcoreAvailableNodeVars.Add("exy")		'Soil(svcore)	eFEM
        _svcoreAvailableNodeVars.Add("eyz")		'Soil(svcore)	eFEM
        _svcoreAvailableNodeVars.Add("exz")		'Soil(svcore)	eFEM
        _svcoreAvailableNodeVars.Add("e1")		'Soil(svcore)	e1
        _svcoreAvailableNodeVars.Add("e2")		'Soil(svcore)	e2
        _svcoreAvailableNodeVars.Add("e3")		'Soil(svcore)	e3
        _svcoreAvailableNodeVars.Add("qus")		'Soil (svcore)	qus
        _svcoreAvailableNodeVars.Add("vr")		'Soil(svcore)	Vr
        _svcoreAvailableNodeVars.Add("vwc")		'Soil(svcore)	Model_Option.Bulk_Flow.Moisture_Content_Theta
        _svcoreAvailableNodeVars.Add("Sat")		'Soil(svcore)	Model_Option.Bulk_Flow.Model.Saturation
        _svcoreAvailableNodeVars.Add("sc")		'Soil(svcore)	Saturation
        _svcoreAvailableNodeVars.Add("E")		'Soil (svcore)	Youngs Modulus
        _svcoreAvailableNodeVars.Add("gradx")		'Soil(svcore)	Pressure Gradient
        _svcoreAvailableNodeVars.Add("grady")		'Soil(svcore)	Pressure Gradient
        _svcoreAvailableNodeVars.Add("gradz")		'Soil(svcore)	Pressure Gradient
        _svcoreAvailableNodeVars.Add("kx")		'Soil(svcore)	Coefficient_Of_Permeability_X
        _svcoreAvailableNodeVars.Add("ky")		'Soil(svcore)	Coefficient_Of_Permeability_Y
        _svcoreAvailableNodeVars.Add("kz")		'Soil(svcore)	Coefficient_Of_Permeability_Z
        _svcoreAvailableNodeVars.Add("S13")		'Soil(svcore)	S1 - S3
        _svcoreAvailableNodeVars.Add("evol")        'Soil(svcore)	Evol
        _svcoreAvailableNodeVars.Add("Evp")        'Soil(svcore)	Evp
        _svcoreAvailableNodeVars.Add("edev")        'Soil(svcore)	Edev
        _svcoreAvailableNodeVars.Add("Roc")        'Soil(svcore)	Rhob
        _svcoreAvailableNodeVars.Add("RST")        'Soil(svcore)	Structural_Model.Yieldstrength
        _svcoreAvailableNodeVars.Add("fluxx")        'Soil(svcore)	Fluxx
        _svcoreAvailableNodeVars.Add("fluxy")        'Soil(svcore)	Fluxy
        _svcoreAvailableNodeVars.Add("fluxz")        'Soil(svcore)	FluxZ
    End Sub


End Class
End Namespace
