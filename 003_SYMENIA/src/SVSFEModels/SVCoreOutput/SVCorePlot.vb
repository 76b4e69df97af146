' Fixed lists of output-variable names are kept for two plot kinds, together with an enum of
' output file kinds. WaterBalancePlot and AcuMeshPlot each fill a private shared list once, in a
' shared constructor. Each exposes its list through a parameterised read-only property that copies
' the list and passes the copy, with the caller's data source, to the variable-format conversion.
' Callers therefore get a new list on every call, and the shared list keeps its original form.
Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIAInterfaces.SVDataTypes

Namespace SVSFEModels.SVCoreOutput
    Public Class SVCorePlot
        ''' <summary>
        ''' The values are numbered explicitly from 0 to 5, so None is also the value of an unset
        ''' variable of this type.
        ''' </summary>
        Public Enum SVCORE_OUTPUTFILE_TYPE
            None = 0
            ResultOut = 1
            NodeTime = 2
            ElemTime = 3
            SurfTime = 4
            SectFlux = 5
        End Enum


    End Class

    Public Class WaterBalancePlot
        ''' <summary>
        ''' Filled once by the shared constructor and never returned directly; callers only ever see
        ''' copies.
        ''' </summary>
        Private Shared _svcoreAvailableWaterBalanceVars As List(Of String)
        Public Shared ReadOnly Property svcoreAvailableWaterBalanceVars(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
            Get
                ' The conversion on the next line works on this copy, so whatever it changes in
                ' the list stays out of the shared master list.
                Dim registeredVars As List(Of String) = New List(Of String)(_svcoreAvailableWaterBalanceVars)
                Variables.ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(svDataSource, registeredVars)
                Return registeredVars
            End Get
        End Property
        ''' <summary>
        ''' A shared constructor runs once, before the first access to the property, so the getter
        ''' never copies an unfilled list.
        ''' </summary>
        Shared Sub New()
            _svcoreAvailableWaterBalanceVars = New List(Of String)
            _svcoreAvailableWaterBalanceVars.Add("sat")
            _svcoreAvailableWaterBalanceVars.Add("volume")
            _svcoreAvailableWaterBalanceVars.Add("volume water")
            _svcoreAvailableWaterBalanceVars.Add("Vwdiff")
            _svcoreAvailableWaterBalanceVars.Add("Maximum Storage")
        End Sub
    End Class
    Public Class AcuMeshPlot
        ''' <summary>
        ''' Same pattern as the water-balance list, holding 40 names in a fixed order.
        ''' </summary>
        Private Shared _svcorePostVars As List(Of String)
        Public Shared ReadOnly Property svcorePostVars(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
            Get
                ' Copied for the same reason as above: each call gets its own converted list, and
                ' the master list stays as filled.
                Dim registeredVars As List(Of String) = New List(Of String)(_svcorePostVars)
                Variables.ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(svDataSource, registeredVars)
                Return registeredVars
            End Get
        End Property
        Shared Sub New()
            _svcorePostVars = New List(Of String)
            _svcorePostVars.Add("u")
            _svcorePostVars.Add("v")
            _svcorePostVars.Add("w")
            _svcorePostVars.Add("hp")
            _svcorePostVars.Add("sx")
            _svcorePostVars.Add("sy")
            _svcorePostVars.Add("sz")
            _svcorePostVars.Add("sxy")
            _svcorePostVars.Add("syz")
            _svcorePostVars.Add("sxz")
            _svcorePostVars.Add("ex")
            _svcorePostVars.Add("ey")
            _svcorePostVars.Add("ez")
            _svcorePostVars.Add("exy")
            _svcorePostVars.Add("eyz")
            _svcorePostVars.Add("exz")
            _svcorePostVars.Add("gradx")
            _svcorePostVars.Add("grady")
            _svcorePostVars.Add("gradz")
            _svcorePostVars.Add("kx")
            _svcorePostVars.Add("ky")
            _svcorePostVars.Add("kz")
            _svcorePostVars.Add("pus")
            _svcorePostVars.Add("qus")
            _svcorePostVars.Add("vr")
            _svcorePostVars.Add("E")
            _svcorePostVars.Add("sc")
            _svcorePostVars.Add("epsvp")
            _svcorePostVars.Add("GOct")
            _svcorePostVars.Add("E1-E3")
            _svcorePostVars.Add("vwc")
            _svcorePostVars.Add("dspT")
            _svcorePostVars.Add("ue")
            _svcorePostVars.Add("Sat")
            _svcorePostVars.Add("Yld")
            _svcorePostVars.Add("bTF")
            _svcorePostVars.Add("bSF")
            _svcorePostVars.Add("fluxx")
            _svcorePostVars.Add("fluxy")
            _svcorePostVars.Add("fluxz")
        End Sub
    End Class
End Namespace
