Namespace My.Resources

    Partial Friend Class SVCStrings

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property WriteTXTOnly() As String
            Get
                Return ResourceManager.GetString("WriteTXTOnly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteWell__param1__DataTableFailed() As String
            Get
                Return ResourceManager.GetString("WriteWell({param1})DataTableFailed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WriteWell__param1__DataTableFailedItNeedsTwoOrMorePoints() As String
            Get
                Return ResourceManager.GetString("WriteWell({param1})DataTableFailedItNeedsTwoOrMorePoints", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WritingSYMENIAModelFile() As String
            Get
                Return ResourceManager.GetString("WritingSYMENIAModelFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WritingToEPS() As String
            Get
                Return ResourceManager.GetString("WritingToEPS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongCaseNumberForFaceIndexInGeneratingFaceNormals() As String
            Get
                Return ResourceManager.GetString("WrongCaseNumberForFaceIndexInGeneratingFaceNormals", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongCaseValue___param1_() As String
            Get
                Return ResourceManager.GetString("WrongCaseValue--{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongColorType() As String
            Get
                Return ResourceManager.GetString("WrongColorType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongContourType() As String
            Get
                Return ResourceManager.GetString("WrongContourType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongCurveIndex() As String
            Get
                Return ResourceManager.GetString("WrongCurveIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongCurveType() As String
            Get
                Return ResourceManager.GetString("WrongCurveType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongDataType() As String
            Get
                Return ResourceManager.GetString("WrongDataType", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongFormatOfData() As String
            Get
                Return ResourceManager.GetString("WrongFormatOfData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongFormatOfTheDataFile___param1_() As String
            Get
                Return ResourceManager.GetString("WrongFormatOfTheDataFile--{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongFormatOfTRNFile() As String
            Get
                Return ResourceManager.GetString("WrongFormatOfTRNFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongInSurfaceRegionIntersectionCalculation() As String
            Get
                Return ResourceManager.GetString("WrongInSurfaceRegionIntersectionCalculation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongParameter() As String
            Get
                Return ResourceManager.GetString("WrongParameter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongPlotTypeIndex() As String
            Get
                Return ResourceManager.GetString("WrongPlotTypeIndex", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongProbabilityMethod() As String
            Get
                Return ResourceManager.GetString("WrongProbabilityMethod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WrongTypeOfData() As String
            Get
                Return ResourceManager.GetString("WrongTypeOfData", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property X_Type() As String
            Get
                Return ResourceManager.GetString("X-Type", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XAirFlux() As String
            Get
                Return ResourceManager.GetString("XAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XAirPermeability() As String
            Get
                Return ResourceManager.GetString("XAirPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XAirVelocity() As String
            Get
                Return ResourceManager.GetString("XAirVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XAxisBodyLoadGx() As String
            Get
                Return ResourceManager.GetString("XAxisBodyLoadGx", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XGrid() As String
            Get
                Return ResourceManager.GetString("XGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XMassFlux() As String
            Get
                Return ResourceManager.GetString("XMassFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XParameters() As String
            Get
                Return ResourceManager.GetString("XParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Xstress() As String
            Get
                Return ResourceManager.GetString("Xstress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XVariable() As String
            Get
                Return ResourceManager.GetString("XVariable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XYAirFlux() As String
            Get
                Return ResourceManager.GetString("XYAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XYAirVelocity() As String
            Get
                Return ResourceManager.GetString("XYAirVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XYDependent() As String
            Get
                Return ResourceManager.GetString("XYDependent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XYMassFlux() As String
            Get
                Return ResourceManager.GetString("XYMassFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XYValueZAxisCrossesAt() As String
            Get
                Return ResourceManager.GetString("XYValueZAxisCrossesAt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XYZDependent() As String
            Get
                Return ResourceManager.GetString("XYZDependent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XZAirFlux() As String
            Get
                Return ResourceManager.GetString("XZAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XZAirVelocity() As String
            Get
                Return ResourceManager.GetString("XZAirVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property XZMassFlux() As String
            Get
                Return ResourceManager.GetString("XZMassFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Y_Type() As String
            Get
                Return ResourceManager.GetString("Y-Type", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YAirFlux() As String
            Get
                Return ResourceManager.GetString("YAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YAirPermeability() As String
            Get
                Return ResourceManager.GetString("YAirPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YAirVelocity() As String
            Get
                Return ResourceManager.GetString("YAirVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YAxisBodyLoadGy() As String
            Get
                Return ResourceManager.GetString("YAxisBodyLoadGy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YCoordinate() As String
            Get
                Return ResourceManager.GetString("YCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YCouldNotFoundInAFullySlipSurfaceSurface() As String
            Get
                Return ResourceManager.GetString("YCouldNotFoundInAFullySlipSurfaceSurface", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YenEquation_1969_() As String
            Get
                Return ResourceManager.GetString("YenEquation(1969)", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YesToAll() As String
            Get
                Return ResourceManager.GetString("YesToAll", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YGrid() As String
            Get
                Return ResourceManager.GetString("YGrid", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YMassFlux() As String
            Get
                Return ResourceManager.GetString("YMassFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustCloseTheParticleTrackingDialogWindowFirst() As String
            Get
                Return ResourceManager.GetString("YouMustCloseTheParticleTrackingDialogWindowFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustCloseTheStreamtraceDialogWindowFirst() As String
            Get
                Return ResourceManager.GetString("YouMustCloseTheStreamtraceDialogWindowFirst", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustEnterAtLeastOneParameterBeforeYouCanBeginTheSearch() As String
            Get
                Return ResourceManager.GetString("YouMustEnterAtLeastOneParameterBeforeYouCanBeginTheSearch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustRemoveSVSolidCouplingOrYourModelWillNotRun() As String
            Get
                Return ResourceManager.GetString("YouMustRemoveSVSolidCouplingOrYourModelWillNotRun", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustSelectAPointSequenceOfIncreasingXValues() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAPointSequenceOfIncreasingXValues", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustSelectAtLeastTwoPointsOfAnExistingRegionPolygonForExtrusion() As String
            Get
                Return ResourceManager.GetString("YouMustSelectAtLeastTwoPointsOfAnExistingRegionPolygonForExtrusion", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YouMustSeparateTheTouchingPolygonPointsBeforeYouCanDeleteOne() As String
            Get
                Return ResourceManager.GetString("YouMustSeparateTheTouchingPolygonPointsBeforeYouCanDeleteOne", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YourFlexPDETrialLicenseHas_param1_Day_s_Remaining_param2_PleaseContactBentleySystemsOrEmailRenleLorContact_BentleyComToRenewYourLicense() As String
            Get
                Return ResourceManager.GetString("YourFlexPDETrialLicenseHas{param1}Day(s)Remaining{param2}PleaseContactBentleySystemsOrEmailRenleLorContact@BentleyComToRenewYourLicense", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YourListNeedsAValidValue() As String
            Get
                Return ResourceManager.GetString("YourListNeedsAValidValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YParameters() As String
            Get
                Return ResourceManager.GetString("YParameters", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ystress() As String
            Get
                Return ResourceManager.GetString("Ystress", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YValue() As String
            Get
                Return ResourceManager.GetString("YValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YZAirFlux() As String
            Get
                Return ResourceManager.GetString("YZAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YZAirVelocity() As String
            Get
                Return ResourceManager.GetString("YZAirVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property YZMassFlux() As String
            Get
                Return ResourceManager.GetString("YZMassFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZAirFlux() As String
            Get
                Return ResourceManager.GetString("ZAirFlux", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZAirPermeability() As String
            Get
                Return ResourceManager.GetString("ZAirPermeability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZAirVelocity() As String
            Get
                Return ResourceManager.GetString("ZAirVelocity", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZCoordinate() As String
            Get
                Return ResourceManager.GetString("ZCoordinate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZElevation() As String
            Get
                Return ResourceManager.GetString("ZElevation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZeroSlopeFoundOnTheUnfrozenSaturationCurveForMaterial_param1_() As String
            Get
                Return ResourceManager.GetString("ZeroSlopeFoundOnTheUnfrozenSaturationCurveForMaterial{param1}", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property zh_CN() As String
            Get
                Return ResourceManager.GetString("zh-CN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ZMassFlux() As String
            Get
                Return ResourceManager.GetString("ZMassFlux", resourceCulture)
            End Get
        End Property
    End Class

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SYMENIA.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property LanroRenBackEndV2() As String
            Get
                Return ResourceManager.GetString("LanroRenBackEndV2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenBackEndV2a() As String
            Get
                Return ResourceManager.GetString("LanroRenBackEndV2a", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenBackEndV2b() As String
            Get
                Return ResourceManager.GetString("LanroRenBackEndV2b", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenBackEndV2c() As String
            Get
                Return ResourceManager.GetString("LanroRenBackEndV2c", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2a() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2a", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2b() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2b", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2c() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2c", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2d() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2d", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2d1() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2d1", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2d2() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2d2", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2e() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2e", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2f() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2f", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2g() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2g", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2h() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2h", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2i() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2i", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2j() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2j", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenModelV2k() As String
            Get
                Return ResourceManager.GetString("LanroRenModelV2k", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2a() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2a", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2b() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2b", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2c() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2c", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2d() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2d", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2e() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2e", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2f() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2f", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LanroRenProjectV2g() As String
            Get
                Return ResourceManager.GetString("LanroRenProjectV2g", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TailingsPlannerProjectV2a() As String
            Get
                Return ResourceManager.GetString("TailingsPlannerProjectV2a", resourceCulture)
            End Get
        End Property
    End Module
End Namespace

'Namespace My
'
'    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
'     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
'    Friend Module MySettingsProperty
'
'        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
'        Friend ReadOnly Property Settings() As Global.SYMENIA.My.MySettings
'            Get
'                Return Global.SYMENIA.My.MySettings.Default
'            End Get
'        End Property
'    End Module
'End Namespace
