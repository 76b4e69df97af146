' Reports which initial-condition options a model uses to the license manager as product features.
' MarkFeatures is the public entry point and calls MarkICs. MarkICs picks the initial-condition
' variable types that apply to the model's application, fetches each one from the front-end data
' source, and passes any non-null result to MarkOneIC. MarkOneIC maps the condition's scope,
' variable and type to feature codes and sends each code through Mark. Mark reports a feature only
' the first time this instance sees it and only counts later requests. The constructor's flag
' decides whether reporting uses StartFeature or MarkFeature.
Imports NLog
Imports SYMENIA.Model
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.SVSFEModels

Namespace FeatureTracking.Analysis
    Public Class InitialConditions
        Private model As LanroRenModel
        ''' <summary>
        ''' Read once in the constructor from model.svFEModelDataSource; MarkICs queries this stored
        ''' reference rather than the model's property.
        ''' </summary>
        Private ds As SYMENIAFrontEndModelSource
        ''' <summary>
        ''' Per-instance record of requested features, where the value is how many times Mark was
        ''' asked for that feature. Both Mark overloads share it and key it by feature alone, so a
        ''' new instance reports every feature again.
        ''' </summary>
        Private markedFeatures As New Dictionary(Of VendorCode.BENTLEY_FEATURE, Integer)
        ''' <summary>
        ''' Set only by the constructor; it picks StartFeature (True) or MarkFeature (False) for
        ''' every report this instance makes.
        ''' </summary>
        Private startInsteadOfMark As Boolean = False
        Private logger As Logger = LogManager.GetCurrentClassLogger()

        Public Sub New(ByVal model As LanroRenModel, startInsteadOfMark As Boolean)
            Me.model = model
            Me.ds = model.svFEModelDataSource
            Me.startInsteadOfMark = startInsteadOfMark
        End Sub

        ''' <summary>
        ''' Exceptions from MarkICs are logged, not rethrown, so callers always continue. Features
        ''' reported before the failure stay reported and stay recorded in markedFeatures.
        ''' </summary>
        Public Sub MarkFeatures()
            Try
                MarkICs()
            Catch ex As Exception
                logger.Error(ex, "Error while detecting initial condition product features.")
            End Try
        End Sub

        ''' <summary>
        ''' Only the first request for a feature reaches LicenseManager. For example, calling
        ''' Mark(F1848) twice reports it once and sets its count to 1, then the second call only
        ''' raises the count to 2.
        ''' </summary>
        Protected Sub Mark(ByVal f As VendorCode.BENTLEY_FEATURE)
            If markedFeatures.ContainsKey(f) Then
                markedFeatures(f) += 1
            Else
                If startInsteadOfMark Then
                    LicenseManager.StartFeature(model, f)
                Else
                    LicenseManager.MarkFeature(model, f, Nothing)
                End If
                markedFeatures(f) = 1
            End If
        End Sub

        ''' <summary>
        ''' The subkey and value go to LicenseManager only with the first report of the feature. A
        ''' later call for the same feature, even with a different subkey or value, only raises the
        ''' count, because deduplication ignores both.
        ''' </summary>
        Protected Sub Mark(ByVal f As VendorCode.BENTLEY_FEATURE, ByVal key As VendorCode.BENTLEY_FEATURE_SUBKEY, ByVal value As String)
            If markedFeatures.ContainsKey(f) Then
                markedFeatures(f) += 1
            Else
                If startInsteadOfMark Then
                    LicenseManager.StartFeature(model, f, key, value)
                Else
                    LicenseManager.MarkFeature(model, f, key, value, Nothing)
                End If
                markedFeatures(f) = 1
            End If
        End Sub

        ''' <summary>
        ''' Each application ID queries a fixed set of variable types, and the -1 arguments go
        ''' unchanged to every InitialCondition call. Application IDs not listed here fall through
        ''' the Select, so nothing is queried or marked for them.
        ''' </summary>
        Private Sub MarkICs()
            Dim ic As SYMENIAInitialConditions.INITIAL_CONDITIONS

            Select Case model.ApplicationID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
                    ' A Nothing result means the data source returned no condition for this
                    ' variable type, so that type adds no features.
                    If Not ic Is Nothing Then MarkOneIC(ic)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVHeat_Temperature, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    ' ChemFlux, SVAirFlow and EvneRa reuse ic for two lookups. Both results go
                    ' through the same dictionary, so if both conditions are PER_MODEL, F1846 is
                    ' reported once and its count ends at 2.
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.ChemFlux_Concentration, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.ChemFlux_Gas_Concentration, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVAirFlow_Temperature, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVAirFlow_Pressure, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                    ic = ds.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
                    If Not ic Is Nothing Then MarkOneIC(ic)
                ' This Case has an empty body, so SVSOLID models mark no initial-condition
                ' features.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
            End Select
        End Sub

        ''' <summary>
        ''' Three independent Selects each map one aspect of the condition to a feature. One
        ''' condition can therefore mark up to three features, or four for HEAD with the
        ''' discrete-point types. An enum value with no matching Case leaves that aspect unmarked.
        ''' </summary>
        Private Sub MarkOneIC(aIC As SYMENIAInitialConditions.INITIAL_CONDITIONS)
            Select Case aIC.ICScope
                Case SYMENIAInitialConditions.IC_SCOPE.PER_MODEL
                    Mark(VendorCode.BENTLEY_FEATURE.F1846)
                Case SYMENIAInitialConditions.IC_SCOPE.PER_REGION
                    Mark(VendorCode.BENTLEY_FEATURE.F1847)
            End Select

            ' PRESSUREHEAD and SUCTION have no Case here, so they only produce a feature through
            ' the two discrete-point branches below.
            Select Case aIC.ICVariable
                Case SYMENIAInitialConditions.IC_VARIABLE.HEAD
                    Mark(VendorCode.BENTLEY_FEATURE.F1848)
                Case SYMENIAInitialConditions.IC_VARIABLE.PWP
                    Mark(VendorCode.BENTLEY_FEATURE.F1849)
                Case SYMENIAInitialConditions.IC_VARIABLE.SATURATION
                    Mark(VendorCode.BENTLEY_FEATURE.F1850)
                Case SYMENIAInitialConditions.IC_VARIABLE.TOTALSTRESS
                    Mark(VendorCode.BENTLEY_FEATURE.F1851)
                Case SYMENIAInitialConditions.IC_VARIABLE.EFFECTIVESTRESS
                    Mark(VendorCode.BENTLEY_FEATURE.F1852)
                Case SYMENIAInitialConditions.IC_VARIABLE.VR
                    Mark(VendorCode.BENTLEY_FEATURE.F1853)
                Case SYMENIAInitialConditions.IC_VARIABLE.CONCENTATION
                    Mark(VendorCode.BENTLEY_FEATURE.F1854)
                Case SYMENIAInitialConditions.IC_VARIABLE.GASCONCENTRATION
                    Mark(VendorCode.BENTLEY_FEATURE.F1855)
                Case SYMENIAInitialConditions.IC_VARIABLE.TEMPERATURE
                    Mark(VendorCode.BENTLEY_FEATURE.F1856)
                Case SYMENIAInitialConditions.IC_VARIABLE.VWC
                    Mark(VendorCode.BENTLEY_FEATURE.F1857)
                Case SYMENIAInitialConditions.IC_VARIABLE.AIRPRESSURE
                    Mark(VendorCode.BENTLEY_FEATURE.F1858)
                Case SYMENIAInitialConditions.IC_VARIABLE.NORMALFLUX
                    Mark(VendorCode.BENTLEY_FEATURE.F1859)
            End Select

            Select Case aIC.ICType
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CONSTANT
                    Mark(VendorCode.BENTLEY_FEATURE.F1860)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.EXPRESSION
                    Mark(VendorCode.BENTLEY_FEATURE.F1861)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.CALCULATED
                    Mark(VendorCode.BENTLEY_FEATURE.F1862)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.BY_SOIL
                    Mark(VendorCode.BENTLEY_FEATURE.F1863)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.K0_LOADING
                    Mark(VendorCode.BENTLEY_FEATURE.F1864)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.GRID
                    Mark(VendorCode.BENTLEY_FEATURE.F1865)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES
                    Mark(VendorCode.BENTLEY_FEATURE.F1866)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.STATICWATERLEVELS
                    Mark(VendorCode.BENTLEY_FEATURE.F1867)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DEFORMEDSTATICWATERLEVELS
                    Mark(VendorCode.BENTLEY_FEATURE.F1868)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.GSDEFORMEDSTATICWATERLEVEL
                    Mark(VendorCode.BENTLEY_FEATURE.F1869)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.RU_COEFFICIENT
                    Mark(VendorCode.BENTLEY_FEATURE.F1870)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DISCRETE_POINTS
                    ' For discrete points, the feature depends on the variable as well as the
                    ' type. A HEAD condition of this type marks F1848 from the variable Select
                    ' above and F1874 here. Variables other than the four listed add nothing for
                    ' the type.
                    Select Case aIC.ICVariable
                        Case SYMENIAInitialConditions.IC_VARIABLE.HEAD
                            Mark(VendorCode.BENTLEY_FEATURE.F1874)
                        Case SYMENIAInitialConditions.IC_VARIABLE.PRESSUREHEAD
                            Mark(VendorCode.BENTLEY_FEATURE.F1873)
                        Case SYMENIAInitialConditions.IC_VARIABLE.PWP
                            Mark(VendorCode.BENTLEY_FEATURE.F1872)
                        Case SYMENIAInitialConditions.IC_VARIABLE.SUCTION
                            Mark(VendorCode.BENTLEY_FEATURE.F1875)
                        Case Else
                            ' Do not mark feature.
                    End Select
                ' This branch covers the same four variables as the discrete-point branch above
                ' but with a separate feature range. Any other variable marks nothing for the
                ' type.
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS
                    Select Case aIC.ICVariable
                        Case SYMENIAInitialConditions.IC_VARIABLE.HEAD
                            Mark(VendorCode.BENTLEY_FEATURE.F1981)
                        Case SYMENIAInitialConditions.IC_VARIABLE.PRESSUREHEAD
                            Mark(VendorCode.BENTLEY_FEATURE.F1982)
                        Case SYMENIAInitialConditions.IC_VARIABLE.PWP
                            Mark(VendorCode.BENTLEY_FEATURE.F1983)
                        Case SYMENIAInitialConditions.IC_VARIABLE.SUCTION
                            Mark(VendorCode.BENTLEY_FEATURE.F1984)
                        Case Else
                    End Select
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.PRIMARY_TRN
                    Mark(VendorCode.BENTLEY_FEATURE.F1876)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.TRANSFER_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1877)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.TABLE_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1878)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH
                    Mark(VendorCode.BENTLEY_FEATURE.F1879)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ACUMESH_DAT_FILE_1D
                    Mark(VendorCode.BENTLEY_FEATURE.F1880)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1881)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE
                    Mark(VendorCode.BENTLEY_FEATURE.F1882)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.FEHM_INIT
                    Mark(VendorCode.BENTLEY_FEATURE.F1883)
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.SATURATION_BY_REGION
                    Mark(VendorCode.BENTLEY_FEATURE.F1884)
                ' A VB Case does not fall through to the next one. REFERENCE_LINK therefore marks
                ' no type feature, and F1885 is reached only for LEGACY.
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK
                Case SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.LEGACY
                    Mark(VendorCode.BENTLEY_FEATURE.F1885)
            End Select
        End Sub
    End Class
End Namespace
