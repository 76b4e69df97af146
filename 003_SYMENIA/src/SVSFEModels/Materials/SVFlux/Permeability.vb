' Catalogues the hydraulic conductivity methods a soil material can use, and keeps a parameter
' record for several of them. PERM_METHOD and SEEP_SATURATED_K_METHOD values become display titles
' through GetPermMethodTitle and GetKSATMethodTitle. GetPermMethod and GetKSATMethodFromString
' parse those titles back, so a title changed in one Select must be changed in its partner. The
' option builders filter the values by material type, selected solver, software ID and developer
' licence, and PermeabilityMethodKeywordsPresent turns the methods the model's materials actually
' use into title keywords. The nested SEEP_PERMEABILITY_* records and SEEP_SATURATED_K hold fit
' parameters and saturated estimates whose setters or readers replace out-of-range values, while
' the shared check functions compare kmin and laboratory data against the user's ksat and report
' problems as message boxes or warning text.
Option Explicit On
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.Model

Namespace SVSFEModels.Materials.SVFlux
    ''' <summary>
    ''' Permeability Methods and Settings...kept together to try and eliminate mistakes of "Settings".permSetting assignments in SoilSetting Dialogs 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class Permeability
        ''' <summary>
        ''' Identifiers of the unsaturated conductivity methods. The values are explicit and leave
        ''' gaps (nothing at 16 to 19 or 25 to 29), so a new member needs its own number.
        ''' GetPermMethodTitle switches on these numbers, and PermeabilityMethodKeywordsPresent
        ''' walks them through Enum.GetValues in ascending numeric order, which sets the order of
        ''' the keywords it returns.
        ''' </summary>
        <Serializable()> _
        Public Enum PERM_METHOD
            None = 0 'result of type field not working for writing inputs
            LaboratoryData = 1
            ModifiedCampbell = 2
            VanGenuchtenAndMualem = 3
            LeongAndRahardjo = 4
            BrooksAndCorey = 5
            PeltatraAndXing = 6
            ConstantExpression = 7
            Gardner = 8
            Peltatra2PointMethod = 9
            SINGLE_POWER_FUNCTION = 10
            DUAL_POWER_FUNCTION = 11
            VuModifiedGardner = 12
            ''' <summary>
            ''' GetPermMethodTitle gives the three interpolated laboratory-data variants an empty
            ''' string, and none of them appears in the option lists or in IsAvailableForKeyword.
            ''' </summary>
            InterpolatedLaboratoryData = 13
            InterpolatedLaboratoryDataLOGLIN = 14
            InterpolatedLaboratoryDataLINLIN = 15

            ''' <summary>
            ''' Members 20 to 24 also have no title here, so GetPermMethod cannot map any string
            ''' back to them, and IsAvailableForKeyword returns False for each one.
            ''' </summary>
            SolverResults_PositiveSuction = 20
            SolverResults_NegativeSuction = 21
            Fit_NegativeSuction = 22
            SaturationSuction_Vertical = 23 'This method finds the saturation suction from the k data also performing a Gardener fit to the saturation suction. From this Saturia (GSF) software calculates the slope of the k function at the AEV (saturation suction) and then extrapolates downwards until it intersects the larger kunsat curve. From this intersection point GSF calculates an equivelant saturation suction and determines k = kresidual at a lower value of suction than the fitted Gardner's equation. Saturation suction a unique kunsat curve determined from the slope at the AEV.
                'This method ensures that a unique kunst curve will be created for materials with different slopes at the AEV. This methods works on the idea that kresidual should be constant, and that kunsat curves should church downwards between the saturation suction and residual suction. Both these assumptions are consistent with the avaliable lab testing.
            PeltatraAEV_Vertical = 24 'Uses Peltatras 2-point method to find the kresidual and tangent slope from which the unique kunsat curve originates. Resulting kunsat curve is different from vertical method (PeltatraMethod_Vertical case in SYMENIA) in that the source of slope is at the air entry while in the vertical method it is at the saturation suction.

            ''' <summary>
            ''' These three are offered only through the RENLELOR branch of PermMethodsAvailable.
            ''' </summary>
            Campbell = 30
            Mualem = 31
            Kunze = 32

        End Enum
        ''' <summary>
        ''' Builds the fixed list of nine methods used when no model or soil is supplied. It matches
        ''' the UNSATURATED, non-FEHM list of the two-argument overload, except that LaboratoryData
        ''' is left out. Each entry pairs the enum value with its GetPermMethodTitle text, so the
        ''' label shown and the value stored cannot drift apart.
        ''' </summary>
        Public Shared Function GetPermMethodOptions() As SVOptions(Of PERM_METHOD)
            Dim options As New SVOptions(Of PERM_METHOD)
            ' None goes in first here, and it also heads every non-empty list built by the other
            ' overload and by PermMethodsAvailable.
            options.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
            options.Add(PERM_METHOD.PeltatraAndXing, GetPermMethodTitle(PERM_METHOD.PeltatraAndXing))
            options.Add(PERM_METHOD.ModifiedCampbell, GetPermMethodTitle(PERM_METHOD.ModifiedCampbell))
            options.Add(PERM_METHOD.VanGenuchtenAndMualem, GetPermMethodTitle(PERM_METHOD.VanGenuchtenAndMualem))
            options.Add(PERM_METHOD.LeongAndRahardjo, GetPermMethodTitle(PERM_METHOD.LeongAndRahardjo))
            options.Add(PERM_METHOD.BrooksAndCorey, GetPermMethodTitle(PERM_METHOD.BrooksAndCorey))
            options.Add(PERM_METHOD.Gardner, GetPermMethodTitle(PERM_METHOD.Gardner))
            options.Add(PERM_METHOD.Peltatra2PointMethod, GetPermMethodTitle(PERM_METHOD.Peltatra2PointMethod))
            options.Add(PERM_METHOD.ConstantExpression, GetPermMethodTitle(PERM_METHOD.ConstantExpression))

            Return options
        End Function

        ''' <summary>
        ''' This function will take a soil and return all estimation methods available for it
        ''' </summary>
        ''' <param name="currentSoil"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetPermMethodOptions(ByVal objSYMENIAModel As LanroRenModel, currentSoil As OneSoil) As SVOptions(Of PERM_METHOD)
            ' The soil's SVFlux material type picks the branch, and the model's selected solver
            ' picks the list inside it. Material types other than UNSATURATED and
            ' UNSAT_CONSOLIDATION get None alone. An UNSAT_CONSOLIDATION soil whose solver is
            ' neither GP nor SVHeat falls through both inner tests and gets an empty collection.
            Dim soilPermKeywordOptions As New SVOptions(Of PERM_METHOD) 'this is all the soil permeability options avaliable based soil ptype and solver
            'just need saturated and unsaturated for the transient
            If (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSATURATED) Then
                ' For UNSATURATED soils, every solver except FEHM gets ten methods. FEHM gets the
                ' same first nine in the same order but not ConstantExpression.
                If (objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FEHM) Then
                    soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData, GetPermMethodTitle(PERM_METHOD.LaboratoryData))
                    soilPermKeywordOptions.Add(PERM_METHOD.PeltatraAndXing, GetPermMethodTitle(PERM_METHOD.PeltatraAndXing))
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell, GetPermMethodTitle(PERM_METHOD.ModifiedCampbell))
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem, GetPermMethodTitle(PERM_METHOD.VanGenuchtenAndMualem))
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo, GetPermMethodTitle(PERM_METHOD.LeongAndRahardjo))
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey, GetPermMethodTitle(PERM_METHOD.BrooksAndCorey))
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner, GetPermMethodTitle(PERM_METHOD.Gardner))
                    soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod, GetPermMethodTitle(PERM_METHOD.Peltatra2PointMethod))
                    soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression, GetPermMethodTitle(PERM_METHOD.ConstantExpression))
                Else
                    ' This is the FEHM list. It stops at Peltatra2PointMethod, so a soil set to
                    ' ConstantExpression under another solver has no matching entry here.
                    soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData, GetPermMethodTitle(PERM_METHOD.LaboratoryData))
                    soilPermKeywordOptions.Add(PERM_METHOD.PeltatraAndXing, GetPermMethodTitle(PERM_METHOD.PeltatraAndXing))
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell, GetPermMethodTitle(PERM_METHOD.ModifiedCampbell))
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem, GetPermMethodTitle(PERM_METHOD.VanGenuchtenAndMualem))
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo, GetPermMethodTitle(PERM_METHOD.LeongAndRahardjo))
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey, GetPermMethodTitle(PERM_METHOD.BrooksAndCorey))
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner, GetPermMethodTitle(PERM_METHOD.Gardner))
                    soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod, GetPermMethodTitle(PERM_METHOD.Peltatra2PointMethod))
                End If
            ElseIf (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION) Then
                ' Under GP the consolidation list drops PeltatraAndXing, which UNSATURATED soils
                ' do get, and adds VuModifiedGardner, for ten entries in all.
                If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP) Then
                    soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData, GetPermMethodTitle(PERM_METHOD.LaboratoryData))
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell, GetPermMethodTitle(PERM_METHOD.ModifiedCampbell))
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem, GetPermMethodTitle(PERM_METHOD.VanGenuchtenAndMualem))
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo, GetPermMethodTitle(PERM_METHOD.LeongAndRahardjo))
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey, GetPermMethodTitle(PERM_METHOD.BrooksAndCorey))
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner, GetPermMethodTitle(PERM_METHOD.Gardner))
                    soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod, GetPermMethodTitle(PERM_METHOD.Peltatra2PointMethod))
                    soilPermKeywordOptions.Add(PERM_METHOD.VuModifiedGardner, GetPermMethodTitle(PERM_METHOD.VuModifiedGardner))
                    soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression, GetPermMethodTitle(PERM_METHOD.ConstantExpression))
                ElseIf (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.SVHeat) Then
                    ' Without developer authorisation, an SVHeat consolidation soil sees these
                    ' four entries, and VuModifiedGardner is the one curve-fitting method among
                    ' them.
                    soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData, GetPermMethodTitle(PERM_METHOD.LaboratoryData))
                    soilPermKeywordOptions.Add(PERM_METHOD.VuModifiedGardner, GetPermMethodTitle(PERM_METHOD.VuModifiedGardner))
                    soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression, GetPermMethodTitle(PERM_METHOD.ConstantExpression))
                    ' With developer authorisation, the full ten-entry GP list is then appended
                    ' after the base four in GP order, and the list is not cleared first.
                    If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized = True Then
                        soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
                        soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData, GetPermMethodTitle(PERM_METHOD.LaboratoryData))
                        soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell, GetPermMethodTitle(PERM_METHOD.ModifiedCampbell))
                        soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem, GetPermMethodTitle(PERM_METHOD.VanGenuchtenAndMualem))
                        soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo, GetPermMethodTitle(PERM_METHOD.LeongAndRahardjo))
                        soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey, GetPermMethodTitle(PERM_METHOD.BrooksAndCorey))
                        soilPermKeywordOptions.Add(PERM_METHOD.Gardner, GetPermMethodTitle(PERM_METHOD.Gardner))
                        soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod, GetPermMethodTitle(PERM_METHOD.Peltatra2PointMethod))
                        soilPermKeywordOptions.Add(PERM_METHOD.VuModifiedGardner, GetPermMethodTitle(PERM_METHOD.VuModifiedGardner))
                        soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression, GetPermMethodTitle(PERM_METHOD.ConstantExpression))
                    End If

                End If
            ElseIf (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.CONSOLIDATION) Then
                ' A CONSOLIDATION soil is offered None alone, whatever the solver.
                soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
            Else
                ' Every remaining material type, SATURATED included, is offered None alone as
                ' well.
                soilPermKeywordOptions.Add(PERM_METHOD.None, GetPermMethodTitle(PERM_METHOD.None))
            End If
            ' A new collection is built on each call, so a caller can change the result without
            ' affecting later calls.
            Return soilPermKeywordOptions
        End Function


        ''' <summary>
        ''' Produces title keywords for methods that IsAvailableForKeyword accepts and that at least
        ''' one applied material has selected. Example: one material uses Gardner and two use
        ''' LaboratoryData. The loop meets LaboratoryData (1) before Gardner (8) and returns
        ''' {"Data", "Gardner Fit"}. None never appears, because IsAvailableForKeyword rejects it.
        ''' </summary>
        Public Shared Function PermeabilityMethodKeywordsPresent(svDataSource As SYMENIAFrontEndModelSource) As String()
            Dim materialPermKeywords As New List(Of String) 'this is all the material permeability keywords which are applicable to solver based on present material model type
            'need to confirm if method is there and material is of that type
            For Each permeabilityMethod As PERM_METHOD In [Enum].GetValues(GetType(PERM_METHOD)) 'all soil perm functions soil object possibly has
                ' Commas are removed before storing, so "Peltatra, Xing and Huang Estimation" is
                ' listed as "Peltatra Xing and Huang Estimation". Such a keyword no longer matches
                ' the title accepted by GetPermMethod.
                Dim materialPermKeyword As String = GetPermMethodTitle(permeabilityMethod).Replace(",", "") 'Remove commas to avoid issues with Hyperlink of Spreaheet
                ' AndAlso puts the enum whitelist first, so MaterialModelPresent scans the
                ' materials only for methods that are eligible. The Contains test keeps any
                ' keyword string from being added twice.
                If IsAvailableForKeyword(permeabilityMethod) AndAlso MaterialModelPresent(svDataSource, permeabilityMethod) AndAlso Not materialPermKeywords.Contains(materialPermKeyword) Then  'only need to consider permeability method which itself can be put as where soilset dialogs need some changes for that
                    materialPermKeywords.Add(materialPermKeyword)
                End If
            Next permeabilityMethod
            ' When no material uses an eligible method, the result is an empty array, not Nothing.
            Return materialPermKeywords.ToArray
        End Function

        ''' <summary>
        ''' Scans GetModelAppliedMaterials in order and returns True at the first material whose
        ''' SVFlux permMethod equals the requested value. An empty material collection, or no match,
        ''' gives False. PermeabilityMethodKeywordsPresent repeats this scan once for each eligible
        ''' method.
        ''' </summary>
        Public Shared Function MaterialModelPresent(svDataSource As SYMENIAFrontEndModelSource, permeabilityMethod As PERM_METHOD) As Boolean
            For Each aSOil In svDataSource.GetModelAppliedMaterials()
                If aSOil.SoilSettings_SVFlux.permMethod = permeabilityMethod Then
                    Return True
                End If
            Next aSOil
            Return False
        End Function

        ''' <summary>
        ''' Whitelist of the twelve methods that may become keywords. None, VuModifiedGardner, the
        ''' interpolated data variants and members 20 to 24 all fall to Case Else. A member added
        ''' here also needs a non-empty GetPermMethodTitle, or PermeabilityMethodKeywordsPresent
        ''' would produce an empty keyword for it.
        ''' </summary>
        Public Shared Function IsAvailableForKeyword(permeabilityMethod As PERM_METHOD) As Boolean
            Select Case permeabilityMethod
                Case PERM_METHOD.Campbell, PERM_METHOD.PeltatraAndXing, PERM_METHOD.BrooksAndCorey, PERM_METHOD.Kunze, PERM_METHOD.ModifiedCampbell, PERM_METHOD.LeongAndRahardjo, PERM_METHOD.Mualem, PERM_METHOD.VanGenuchtenAndMualem, PERM_METHOD.Gardner, PERM_METHOD.Peltatra2PointMethod, PERM_METHOD.LaboratoryData, PERM_METHOD.ConstantExpression
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Outside RENLELOR, these lists mirror GetPermMethodOptions branch by branch, including
        ''' the empty result for UNSAT_CONSOLIDATION with a solver other than GP or SVHeat.
        ''' </summary>
        Public Shared Function PermMethodsAvailable(objSYMENIAModel As LanroRenModel, currentSoil As OneSoil) As List(Of PERM_METHOD)
            ' Returns bare enum values with no titles. Outside the RENLELOR branch, each list is
            ' built in the same order as the titled options of GetPermMethodOptions.
            Dim soilPermKeywordOptions As New List(Of PERM_METHOD) 'this is all the soil permeability options avaliable based soil type and solver
            ' For RENLELOR the method returns before any solver check is made. Only UNSATURATED
            ' materials get methods there, and any other type gets an empty list. This branch is
            ' the only place in this class that offers Campbell, Mualem and Kunze.
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.RENLELOR Then
                ' The RENLELOR UNSATURATED list has eleven entries. It includes Campbell, Mualem
                ' and Kunze but has neither Peltatra2PointMethod nor ConstantExpression.
                If (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSATURATED) Then
                    soilPermKeywordOptions.Add(PERM_METHOD.None)
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData)
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey)
                    soilPermKeywordOptions.Add(PERM_METHOD.Campbell)
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell)
                    soilPermKeywordOptions.Add(PERM_METHOD.PeltatraAndXing)
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo)
                    soilPermKeywordOptions.Add(PERM_METHOD.Mualem)
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem)
                    soilPermKeywordOptions.Add(PERM_METHOD.Kunze)
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner)
                End If
                Return soilPermKeywordOptions
            End If
            If (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSATURATED) Then
                ' The FEHM split repeats the titled overload: ten entries for other solvers and
                ' nine for FEHM, with ConstantExpression dropped.
                If (objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.FEHM) Then
                    soilPermKeywordOptions.Add(PERM_METHOD.None)
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData)
                    soilPermKeywordOptions.Add(PERM_METHOD.PeltatraAndXing)
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell)
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem)
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo)
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey)
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner)
                    soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod)
                    soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression)

                Else
                    soilPermKeywordOptions.Add(PERM_METHOD.None)
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData)
                    soilPermKeywordOptions.Add(PERM_METHOD.PeltatraAndXing)
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell)
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem)
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo)
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey)
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner)
                    soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod)
                End If
            ElseIf (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION) Then
                ' The GP consolidation list has the same content and order as the GP branch of the
                ' titled overload.
                If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP) Then
                    soilPermKeywordOptions.Add(PERM_METHOD.None)
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData)
                    soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell)
                    soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem)
                    soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo)
                    soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey)
                    soilPermKeywordOptions.Add(PERM_METHOD.Gardner)
                    soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod)
                    soilPermKeywordOptions.Add(PERM_METHOD.VuModifiedGardner)
                    soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression)
                ElseIf (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.SVHeat) Then

                    soilPermKeywordOptions.Add(PERM_METHOD.None)
                    soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData)
                    soilPermKeywordOptions.Add(PERM_METHOD.VuModifiedGardner)
                    soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression)
                    ' As in the titled overload, developer authorisation appends the whole GP list
                    ' after the SVHeat base four.
                    If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized = True Then
                        soilPermKeywordOptions.Add(PERM_METHOD.None)
                        soilPermKeywordOptions.Add(PERM_METHOD.LaboratoryData)
                        soilPermKeywordOptions.Add(PERM_METHOD.ModifiedCampbell)
                        soilPermKeywordOptions.Add(PERM_METHOD.VanGenuchtenAndMualem)
                        soilPermKeywordOptions.Add(PERM_METHOD.LeongAndRahardjo)
                        soilPermKeywordOptions.Add(PERM_METHOD.BrooksAndCorey)
                        soilPermKeywordOptions.Add(PERM_METHOD.Gardner)
                        soilPermKeywordOptions.Add(PERM_METHOD.Peltatra2PointMethod)
                        soilPermKeywordOptions.Add(PERM_METHOD.VuModifiedGardner)
                        soilPermKeywordOptions.Add(PERM_METHOD.ConstantExpression)

                    End If
                End If
            ElseIf (currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.CONSOLIDATION) Then
                ' CONSOLIDATION, and every type handled by the final Else, get a one-element list
                ' holding None.
                soilPermKeywordOptions.Add(PERM_METHOD.None)
            Else
                soilPermKeywordOptions.Add(PERM_METHOD.None)
            End If
            Return soilPermKeywordOptions
        End Function

        ''' <summary>
        ''' Maps a method value to its display title. The parameter is an Integer, so PERM_METHOD
        ''' values convert implicitly and the Select compares numbers. Any value without a Case (13
        ''' to 24, or an integer outside the enum) yields an empty string. GetPermMethod matches
        ''' these strings exactly, and PermeabilityMethodKeywordsPresent strips their commas, so
        ''' renaming a title changes both parsing and keyword output.
        ''' </summary>
        Public Shared ReadOnly Property GetPermMethodTitle(ByVal permMethod As Integer) As String
            'Return the Title from the Constant Value
            Get
                Select Case permMethod
                    Case PERM_METHOD.None
                        Return ("None")
                    Case PERM_METHOD.LaboratoryData
                        Return ("Data")
                    Case PERM_METHOD.ModifiedCampbell
                        Return ("Modified Campbell Estimation")
                    Case PERM_METHOD.VanGenuchtenAndMualem
                        Return ("van Genuchten and Mualem Estimation")
                    Case PERM_METHOD.LeongAndRahardjo
                        Return ("Leong and Rahardjo Estimation")
                    Case PERM_METHOD.BrooksAndCorey
                        Return ("Brooks and Corey Estimation")
                    Case PERM_METHOD.PeltatraAndXing
                        Return ("Peltatra, Xing and Huang Estimation")
                    Case PERM_METHOD.ConstantExpression
                        Return ("Expression")
                    Case PERM_METHOD.Gardner
                        Return ("Gardner Fit")
                    Case PERM_METHOD.Peltatra2PointMethod
                        Return ("Peltatra 2-Point Estimation")
                    Case PERM_METHOD.VuModifiedGardner
                        Return ("Vu Unsaturated Equation")


                    ' Campbell, Mualem and Kunze get titles here, and GetPermMethod and
                    ' IsAvailableForKeyword accept them, so a soil loaded with one of them still
                    ' gets a title and keyword outside RENLELOR.
                    Case PERM_METHOD.Campbell
                        Return "Campbell Estimation"
                    Case PERM_METHOD.Mualem
                        Return "Mualem Estimation"
                    Case PERM_METHOD.Kunze
                        Return "Kunze (KCAL) Estimation"
                    Case Else
                        Return ("")
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Inverse of GetPermMethodTitle: an exact match on the full title, commas included. The
        ''' Select has no Case Else. An unmatched string, such as the comma-stripped keyword
        ''' "Peltatra Xing and Huang Estimation", leaves the Get without a Return, so the property
        ''' yields the enum's default value 0, which is None.
        ''' </summary>
        Public Shared ReadOnly Property GetPermMethod(ByVal strName As String) As PERM_METHOD
            'Return the Constant Value from the Title
            Get
                Select Case strName
                    Case "None"
                        Return PERM_METHOD.None
                    Case "Data"
                        Return PERM_METHOD.LaboratoryData
                    Case "Modified Campbell Estimation"
                        Return PERM_METHOD.ModifiedCampbell
                    Case "van Genuchten and Mualem Estimation"
                        Return PERM_METHOD.VanGenuchtenAndMualem
                    Case "Leong and Rahardjo Estimation"
                        Return PERM_METHOD.LeongAndRahardjo
                    Case "Brooks and Corey Estimation"
                        Return PERM_METHOD.BrooksAndCorey
                    Case "Peltatra, Xing and Huang Estimation"
                        Return PERM_METHOD.PeltatraAndXing
                    Case "Expression"
                        Return PERM_METHOD.ConstantExpression
                    Case "Gardner Fit"
                        Return PERM_METHOD.Gardner
                    Case "Peltatra 2-Point Estimation"
                        Return PERM_METHOD.Peltatra2PointMethod
                    Case "Vu Unsaturated Equation"
                        Return PERM_METHOD.VuModifiedGardner

                    Case "Campbell Estimation"
                        Return PERM_METHOD.Campbell
                    Case "Mualem Estimation"
                        Return PERM_METHOD.Mualem
                    Case "Kunze (KCAL) Estimation"
                        Return PERM_METHOD.Kunze

                End Select
            End Get
        End Property

        ''' <summary>
        ''' Identifiers of the saturated conductivity methods. The first three take implicit values,
        ''' so Constant = 0, PowerFunction = 1 and Intrinsic = 2. Inserting a member among them
        ''' would renumber PowerFunction and Intrinsic. Every value from GRID onward is explicit.
        ''' </summary>
        <Serializable()> _
        Public Enum SEEP_SATURATED_K_METHOD
            Constant = 0
            PowerFunction
            Intrinsic 'now call prorated based on ksat solver gives
            GRID = 5
            Expression = 7
            DUAL_POWER_FUNCTION = 11
            Data_Vs_VoidRatio = 12
            ThawedPowerFunction = 13
            Thawed_Data_Vs_VoidRatio = 14

            TRANSFER_FILE = 21 '?unexported unused?
            TABLE_FILE = 22 '?unexported unused?
            ABSOLUTEPATH_TRN = 26
            ABSOLUTEPATH_TBL = 27

            'unused
            SolverResults_ksatvsVoidRatio = 40

            'pure calculation based methods based on physical properties of the soil
            BEYER = 41
            HAZEN = 42
            KOZENY_CARMAN = 43
            KOZENY = 44
            KRUGER = 45
            TERZAGHI = 46
            USBR = 47
            ZAMARIN = 48
            FAIR_HATCH = 49
            NAVFAC = 50
            CHAPUIS = 51
            RAWLS_1983 = 52
            RAWLS_1993 = 53

            'from laboratory tests but could also be estimates
            SLICHTER = 54
            ''' <summary>
            ''' The SEEP_SATURATED_K indexer returns stored values for SLICHTER and INVERSE but
            ''' sends TAYLOR to its default branch.
            ''' </summary>
            INVERSE = 55
            TAYLOR = 56


        End Enum
        ''' <summary>
        ''' Builds the saturated conductivity choices for a material of the given type. Constant and
        ''' Intrinsic head every list, and Expression is added unless the solver is SVHeat. The
        ''' power function and void-ratio data entries need HasSVSolid. SATURATED materials also get
        ''' the two absolute-path file methods, plus GRID in two or three dimensions. Example: an
        ''' SVHeat model without SVSolid and an UNSATURATED material yield just Constant and
        ''' Intrinsic.
        ''' </summary>
        Public Shared Function GetSatConductivityKOptions(objSYMENIAModel As LanroRenModel, theMaterialType As SEEP_MATERIAL_TYPE) As SVOptions(Of SEEP_SATURATED_K_METHOD)
            Dim ksatkeywordOption As New SVOptions(Of SEEP_SATURATED_K_METHOD) 'this is all the soil permeability options avaliable based soil type and solver
            'just need saturated and unsaturated for the transient
            ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.Constant, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.Constant))
            ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.Intrinsic, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.Intrinsic))

            If objSYMENIAModel.SelectedSolver <> GlobalSettings.SOLVER.SVHeat Then
                ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.Expression, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.Expression)) 'Solver is nonZero
            End If
            ' These two entries depend only on the model data source reporting HasSVSolid,
            ' whatever the material type.
            If (objSYMENIAModel.svFEModelDataSource.HasSVSolid) Then
                ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.PowerFunction, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.PowerFunction))
                ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio))
            End If
            If theMaterialType = SEEP_MATERIAL_TYPE.SATURATED Then
                ' GRID depends on system type alone. For any other SYSTEM_TYPE value it is left
                ' out, while the two file methods below are still added.
                If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.GRID, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.GRID))
                End If
                ' TRANSFER_FILE and TABLE_FILE are never offered by this function; only their
                ' ABSOLUTEPATH_ counterparts are. GetKSATMethodTitle and GetKSATMethodFromString
                ' still translate all four.
                ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TRN, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TRN))
                ksatkeywordOption.Add(Permeability.SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TBL, GetKSATMethodTitle(Permeability.SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TBL))
            End If
            Return ksatkeywordOption
        End Function

        ''' <summary>
        ''' Display title for a saturated method, switching on the enum value itself rather than on
        ''' an Integer. Every defined member has a Case, so only a value cast from an integer
        ''' outside the enum gets the empty string. "Expression" is also a PERM_METHOD title, but
        ''' the two enums are parsed by different functions, so the shared text does not collide.
        ''' </summary>
        Public Shared ReadOnly Property GetKSATMethodTitle(ByVal KSATMethod As SEEP_SATURATED_K_METHOD) As String 'Return the Title from the Constant Value
            Get
                Select Case KSATMethod
                    Case SEEP_SATURATED_K_METHOD.Constant
                        Return ("Constant")
                    Case SEEP_SATURATED_K_METHOD.Expression
                        Return ("Expression")
                    Case SEEP_SATURATED_K_METHOD.Intrinsic
                        Return ("Intrinsic")

                    Case SEEP_SATURATED_K_METHOD.PowerFunction
                        Return ("Single Power Function Fit")
                    Case SEEP_SATURATED_K_METHOD.ThawedPowerFunction
                        Return ("Thawed Single Power Function")
                    Case SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION
                        Return ("Dual Power Function")
                    Case SEEP_SATURATED_K_METHOD.GRID
                        Return ("Grid")
                    Case SEEP_SATURATED_K_METHOD.TABLE_FILE
                        Return ("Table(.TBL) File")
                    Case SEEP_SATURATED_K_METHOD.TRANSFER_FILE
                        Return ("Transfer(.TRN) File")
                    Case SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TRN
                        Return ("Absolute Path Transfer(.TRN) File")
                    Case SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TBL
                        Return ("Absolute Path Table(.TBL) File")
                    Case SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio
                        Return ("Data vs Void Ratio")
                    Case SEEP_SATURATED_K_METHOD.Thawed_Data_Vs_VoidRatio
                        Return ("Thawed Data vs Void Ratio")
                    Case SEEP_SATURATED_K_METHOD.SolverResults_ksatvsVoidRatio
                        Return ("Solver Results - ksat vs. Void Ratio")

                    Case SEEP_SATURATED_K_METHOD.BEYER
                        Return ("Beyer ksat")
                    Case SEEP_SATURATED_K_METHOD.HAZEN
                        Return ("Hazen's ksat")
                    Case SEEP_SATURATED_K_METHOD.KOZENY_CARMAN
                        Return ("Kozeny-Carman ksat")
                    Case SEEP_SATURATED_K_METHOD.KOZENY
                        Return ("Kozeny ksat")
                    Case SEEP_SATURATED_K_METHOD.KRUGER
                        Return ("Kruger ksat")
                    Case SEEP_SATURATED_K_METHOD.TERZAGHI
                        Return ("Terzaghi ksat")
                    Case SEEP_SATURATED_K_METHOD.USBR
                        Return ("USBR ksat")
                    Case SEEP_SATURATED_K_METHOD.ZAMARIN
                        Return ("Zamarin ksat")
                    Case SEEP_SATURATED_K_METHOD.FAIR_HATCH
                        Return ("Fair-Hatch ksat")
                    Case SEEP_SATURATED_K_METHOD.NAVFAC
                        Return ("NAVFAC")
                    Case SEEP_SATURATED_K_METHOD.CHAPUIS
                        Return ("Chapuis")
                    Case SEEP_SATURATED_K_METHOD.RAWLS_1983
                        Return ("Rawls and Brakensiek 1983 ksat")
                    Case SEEP_SATURATED_K_METHOD.RAWLS_1993
                        Return ("Rawls and Brakensiek 1993 ksat")

                    Case SEEP_SATURATED_K_METHOD.SLICHTER
                        Return ("Slichter ksat")
                    Case SEEP_SATURATED_K_METHOD.INVERSE
                        Return ("Inverse ksat")
                    Case SEEP_SATURATED_K_METHOD.TAYLOR
                        Return ("Taylor Estimation")

                    Case Else
                        Return ("")
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Inverse of GetKSATMethodFromString's partner, matching exact titles, including the
        ''' apostrophe in "Hazen's ksat". Unknown or empty text reaches Case Else and resolves to
        ''' Constant. Constant is also 0, so the number returned for bad input is the same one
        ''' GetPermMethod returns for its own bad input.
        ''' </summary>
        Public Shared ReadOnly Property GetKSATMethodFromString(ByVal KSATMethod As String) As SEEP_SATURATED_K_METHOD 'Return the Constant Value from the Title
            Get
                Select Case KSATMethod
                    Case "Constant"
                        Return SEEP_SATURATED_K_METHOD.Constant
                    Case "Expression"
                        Return SEEP_SATURATED_K_METHOD.Expression
                    Case "Intrinsic"
                        Return SEEP_SATURATED_K_METHOD.Intrinsic

                    Case "Single Power Function Fit"
                        Return SEEP_SATURATED_K_METHOD.PowerFunction
                    Case "Thawed Single Power Function"
                        Return SEEP_SATURATED_K_METHOD.ThawedPowerFunction
                    Case "Dual Power Function"
                        Return SEEP_SATURATED_K_METHOD.DUAL_POWER_FUNCTION
                    Case "Grid"
                        Return SEEP_SATURATED_K_METHOD.GRID
                    Case "Table(.TBL) File"
                        Return SEEP_SATURATED_K_METHOD.TABLE_FILE
                    Case "Transfer(.TRN) File"
                        Return SEEP_SATURATED_K_METHOD.TRANSFER_FILE
                    Case "Absolute Path Transfer(.TRN) File"
                        Return SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TRN
                    Case "Absolute Path Table(.TBL) File"
                        Return SEEP_SATURATED_K_METHOD.ABSOLUTEPATH_TBL
                    Case "Data vs Void Ratio"
                        Return SEEP_SATURATED_K_METHOD.Data_Vs_VoidRatio
                    Case "Thawed Data vs Void Ratio"
                        Return SEEP_SATURATED_K_METHOD.Thawed_Data_Vs_VoidRatio
                    Case "Solver Results - ksat vs. Void Ratio"
                        Return SEEP_SATURATED_K_METHOD.SolverResults_ksatvsVoidRatio

                    Case "Beyer ksat"
                        Return SEEP_SATURATED_K_METHOD.BEYER
                    Case "Hazen's ksat"
                        Return SEEP_SATURATED_K_METHOD.HAZEN
                    Case "Kozeny-Carman ksat"
                        Return SEEP_SATURATED_K_METHOD.KOZENY_CARMAN
                    Case "Kozeny ksat"
                        Return SEEP_SATURATED_K_METHOD.KOZENY
                    Case "Kruger ksat"
                        Return SEEP_SATURATED_K_METHOD.KRUGER
                    Case "Terzaghi ksat"
                        Return SEEP_SATURATED_K_METHOD.TERZAGHI
                    Case "USBR ksat"
                        Return SEEP_SATURATED_K_METHOD.USBR
                    Case "Zamarin ksat"
                        Return SEEP_SATURATED_K_METHOD.ZAMARIN
                    Case "Fair-Hatch ksat"
                        Return SEEP_SATURATED_K_METHOD.FAIR_HATCH
                    Case "NAVFAC"
                        Return SEEP_SATURATED_K_METHOD.NAVFAC
                    Case "Chapuis"
                        Return SEEP_SATURATED_K_METHOD.CHAPUIS
                    Case "Rawls and Brakensiek 1983 ksat"
                        Return SEEP_SATURATED_K_METHOD.RAWLS_1983
                    Case "Rawls and Brakensiek 1993 ksat"
                        Return SEEP_SATURATED_K_METHOD.RAWLS_1993

                    Case "Slichter ksat"
                        Return SEEP_SATURATED_K_METHOD.SLICHTER
                    Case "Inverse ksat"
                        Return SEEP_SATURATED_K_METHOD.INVERSE
                    Case "Taylor Estimation"
                        Return SEEP_SATURATED_K_METHOD.TAYLOR
                    Case Else
                        Return SEEP_SATURATED_K_METHOD.Constant
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Takes Defaultkmin_mpers (1E-14), expressed for unit type 1 with time unit "s", and
        ''' converts it into the caller's unit type and time unit. The SEEP_SATURATED_K indexer
        ''' returns this value whenever a stored estimate is missing or below KABSMIN.
        ''' </summary>
        Public Shared Function DefaultkMin(UnitType As GeneralDEF.UNIT_TYPE, strTime As String) As Double
            Return GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "hc", 1, UnitType, "s", strTime, Permeability.Defaultkmin_mpers, "", "")
        End Function
        ''' <summary>
        ''' KABSMIN (1E-25) is the floor that every kmin, k0vu and ksat validity test in this class
        ''' compares against with &gt;=. Exactly 1E-25 passes, and 9.9E-26 fails.
        ''' </summary>
        Public Const KABSMIN As Double = 1.0E-25
        ''' <summary>
        ''' DefaultDataPoints (300) seeds each record's DataPoints and replaces any value set
        ''' outside 2 to 10000.
        ''' </summary>
        Public Const DefaultDataPoints As Integer = 300
        ''' <summary>
        ''' DOUBLEMINLIMIT (-1E30) is the lower bound for Error and for the avu, bvu and nvu
        ''' coefficients; a value at or below it counts as invalid. It is Private to Permeability
        ''' but still reachable from the nested record classes that use it.
        ''' </summary>
        Private Const DOUBLEMINLIMIT As Double = -1.0E+30

        ''' <summary>
        ''' Holds one curve's fit state: a Predicted flag, the fit error, a kmin floor with its
        ''' apply switch, the write option and the number of curve points. The Error, kmin and
        ''' DataPoints setters store the value, then replace it if the matching Is...Valid test
        ''' fails. A rejected Error reads back as NaN, a rejected kmin as 1E-10, and a rejected
        ''' DataPoints as 300.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_BC
            Implements AcceptsVisitors
            ''' <summary>
            ''' Plain public flag. No member of this class reads or sets it.
            ''' </summary>
            Public Predicted As Boolean

            ''' <summary>
            ''' Error starts as NaN, so IsErrorValid stays False until a real value is assigned.
            ''' </summary>
            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    ' NaN and values at or below -1E30 are replaced by NaN. Example: 0.02 is kept,
                    ' and -1E31 becomes NaN.
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function

            ''' <summary>
            ''' kmin starts at NaN, so IskminValid stays False until one of the two kmin properties
            ''' assigns a value.
            ''' </summary>
            Private _kmin As Double = Double.NaN
            ''' <summary>
            ''' XmlIgnore keeps this validating setter out of XML serialisation. The serialiser
            ''' reads and writes the same field through kminFromSVM, under the element name "kmin".
            ''' </summary>
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    ' NaN, or anything below KABSMIN, is replaced by 1E-10. Example: 1E-30 becomes
                    ' 1E-10, while 1E-20 is kept even though it is smaller than 1E-10.
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            ''' <summary>
            ''' XML deserialisation goes through this setter, which stores the value with no check.
            ''' A loaded file can therefore leave NaN or a value below KABSMIN in the field, and the
            ''' kmin setter's replacement never runs for it.
            ''' </summary>
            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            ''' <summary>
            ''' Applies the same test as the kmin setter. After an XML load, this is how to learn
            ''' whether the stored value meets the floor.
            ''' </summary>
            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function

            Public applyKmin As Boolean = True
            ''' <summary>
            ''' Write_Option defaults to WRITEOPTION.DATA. SEEP_PERMEABILITY_VU is the one record in
            ''' this file that defaults to EQUATION instead.
            ''' </summary>
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    ' The accepted range is 2 to 10000 inclusive. 1, 0, negatives and 10001 or
                    ' more all fall back to 300.
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean

                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books

            End Function

            ''' <summary>
            ''' Double dispatch: Visit(Me) is resolved at compile time against this class's type, so
            ''' the visitor's overload for this record is the one called.
            ''' </summary>
            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Has the same error, kmin, apply flag, write option and data-point handling as
        ''' SEEP_PERMEABILITY_BC, plus one extra self-correcting exponent, p.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_LEONG
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double  'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function


            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property
            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function


            Public applyKmin As Boolean = True

            Private _p As Double = 3.0
            Public Property p() As Double
                Get
                    Return _p
                End Get
                Set(ByVal value As Double)
                    _p = value
                    ' p starts at 3.0, and its setter restores 3.0 for NaN, zero or any negative
                    ' value. Example: -1 becomes 3.0, and 0.5 is kept.
                    If Not IspValid() Then
                        _p = 3.0
                    End If
                End Set
            End Property

            Public Function IspValid() As Boolean
                Return Not Double.IsNaN(_p) AndAlso _p > 0.0
            End Function

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Defaultkmin_mpers (1E-14) is the default kmin in the base units that DefaultkMin
        ''' converts from. DispKminWarning treats converted values at or below it as physically
        ''' unrealistic.
        ''' </summary>
        Public Const Defaultkmin_mpers As Double = 0.00000000000001

        ''' <summary>
        ''' Follows the SEEP_PERMEABILITY_BC rules for error and data points, but its kmin setter
        ''' stores the value unchanged. Its exponent p is a plain field, so nothing in this class
        ''' enforces IspValid (p &gt; 0).
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_CAMP
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function

            ''' <summary>
            ''' DEFAULT_P (5.0) is the starting value of the p field below.
            ''' </summary>
            Public Const DEFAULT_P As Double = 5.0
            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value

                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property
            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function
            Public Function IspValid() As Boolean
                Return p > 0.0
            End Function

            Public p As Double = DEFAULT_P
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' The exponent comes either from a fixed table keyed by P_SOURCE or from the p field, as
        ''' chosen by PSource. Error and DataPoints follow the SEEP_PERMEABILITY_BC rules. kmin
        ''' starts at Double.MinValue rather than NaN, and IskminValid rejects that as well.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_MCAMP
            Implements AcceptsVisitors


            ''' <summary>
            ''' Categories plus USER_INPUT. The values are implicit, so USER_INPUT is 0 and is also
            ''' PSource's default. Inserting a member shifts the numbers of all members after it.
            ''' </summary>
            <Serializable()> _
            Public Enum P_SOURCE
                USER_INPUT
                CLAY
                CLAY_LOAM
                LOAM
                SAND
                SANDY_CLAY_LOAM
                SILTY_CLAY
                SILTY_CLAY_LOAM
                SILT_LOAM
                SANDY_LOAM
                LOAM_SAND
            End Enum
            Public Const DEFAULT_P As Double = 5.0
            ''' <summary>
            ''' Returns the table exponent for the current PSource, or the p field when PSource is
            ''' USER_INPUT. Every P_SOURCE member has a Case; a value outside the enum falls through
            ''' and returns 0. Example: PSource = SAND gives 2.37 whatever p holds.
            ''' </summary>
            Public Function GetPValue() As Double
                Select Case PSource
                    Case P_SOURCE.CLAY
                        Return 4.34
                    Case P_SOURCE.LOAM_SAND
                        Return 2.67
                    Case P_SOURCE.LOAM
                        Return 3.78
                    Case P_SOURCE.SAND
                        Return 2.37
                    Case P_SOURCE.SANDY_CLAY_LOAM
                        Return 2.8
                    Case P_SOURCE.SANDY_LOAM
                        Return 2.86
                    Case P_SOURCE.SILTY_CLAY
                        Return 5.59
                    Case P_SOURCE.SILTY_CLAY_LOAM
                        Return 3.22
                    Case P_SOURCE.SILT_LOAM
                        Return 3.52
                    Case P_SOURCE.USER_INPUT
                        Return p
                    Case P_SOURCE.CLAY_LOAM
                        Return 3.58
                End Select

            End Function
            ''' <summary>
            ''' Display text for a P_SOURCE value. SILT_LOAM is shown as "Silty Loam", which
            ''' GetPSource accepts alongside "Silt Loam", so the title still parses back.
            ''' </summary>
            Public Shared Function GetPSourceTitle(ByVal ps As P_SOURCE) As String
                Select Case ps
                    Case P_SOURCE.CLAY
                        Return "Clay"
                    Case P_SOURCE.LOAM_SAND
                        Return "Loam Sand"
                    Case P_SOURCE.LOAM
                        Return "Loam"
                    Case P_SOURCE.SAND
                        Return "Sand"
                    Case P_SOURCE.SANDY_CLAY_LOAM
                        Return "Sandy Clay Loam"
                    Case P_SOURCE.SANDY_LOAM
                        Return "Sandy Loam"
                    Case P_SOURCE.SILTY_CLAY
                        Return "Silty Clay"
                    Case P_SOURCE.SILTY_CLAY_LOAM
                        Return "Silty Clay Loam"
                    Case P_SOURCE.SILT_LOAM
                        Return "Silty Loam"
                    Case P_SOURCE.USER_INPUT
                        Return "User Input"
                    Case P_SOURCE.CLAY_LOAM
                        Return "Clay Loam"
                    Case Else
                        Return ""
                End Select
            End Function

            ''' <summary>
            ''' Parses a title back to P_SOURCE by exact match. Any unrecognised text, an empty
            ''' string included, selects USER_INPUT, and GetPValue then falls back to the p field.
            ''' </summary>
            Public Shared Function GetPSource(ByVal str As String) As P_SOURCE
                Select Case str
                    Case "Clay"
                        Return P_SOURCE.CLAY
                    Case "Loam Sand"
                        Return P_SOURCE.LOAM_SAND
                    Case "Loam"
                        Return P_SOURCE.LOAM
                    Case "Sand"
                        Return P_SOURCE.SAND
                    Case "Sandy Clay Loam"
                        Return P_SOURCE.SANDY_CLAY_LOAM
                    Case "Sandy Loam"
                        Return P_SOURCE.SANDY_LOAM
                    Case "Silty Clay"
                        Return P_SOURCE.SILTY_CLAY
                    Case "Silty Clay Loam"
                        Return P_SOURCE.SILTY_CLAY_LOAM
                    Case "Silt Loam", "Silty Loam"
                        Return P_SOURCE.SILT_LOAM
                    Case "User Input"
                        Return P_SOURCE.USER_INPUT
                    Case "Clay Loam"
                        Return P_SOURCE.CLAY_LOAM
                    Case Else
                        Return P_SOURCE.USER_INPUT
                End Select
            End Function
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function


            ''' <summary>
            ''' Double.MinValue is below KABSMIN, so this record reports an invalid kmin until a
            ''' value is assigned.
            ''' </summary>
            Private _kmin As Double = Double.MinValue
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function


            Public Function IspValid() As Boolean
                Return p > 0.0
            End Function
            ''' <summary>
            ''' GetPValue uses p only while PSource is USER_INPUT. IspValid checks this field
            ''' regardless of PSource, and no setter guards it.
            ''' </summary>
            Public p As Double = DEFAULT_P

            Public PSource As P_SOURCE = P_SOURCE.USER_INPUT

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property
            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Follows the SEEP_PERMEABILITY_BC rules for error and data points, but its kmin setter
        ''' keeps any value, NaN and values below KABSMIN included. IskminValid is the only kmin
        ''' test the class offers.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_M
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function


            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function
            Public applyKmin As Boolean = True

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Behaves like SEEP_PERMEABILITY_BC: self-correcting Error, kmin and DataPoints, an
        ''' unchecked XML path for kmin, and a visitor entry point.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_VG
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double  'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function


            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function
            Public applyKmin As Boolean = True

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Has the same members and setter rules as SEEP_PERMEABILITY_BC; only the visitor overload
        ''' chosen in Accept differs.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_FX
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function

            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function

            Public applyKmin As Boolean = True

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Adds the fit coefficients aga and nga to the SEEP_PERMEABILITY_BC layout.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_G
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function

            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function
            Public applyKmin As Boolean = True

            ''' <summary>
            ''' Double.MinValue marks a coefficient as unset. The Is...Valid tests accept any other
            ''' non-NaN value, including zero and large negatives, and assigning Double.MinValue
            ''' again makes the coefficient invalid.
            ''' </summary>
            Public aga As Double = Double.MinValue
            Public nga As Double = Double.MinValue
            Public Function IsagaValid() As Boolean
                Return Not Double.IsNaN(aga) AndAlso aga > Double.MinValue
            End Function
            Public Function IsngaValid() As Boolean
                Return Not Double.IsNaN(nga) AndAlso nga > Double.MinValue
            End Function

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Same layout as SEEP_PERMEABILITY_BC, except that the kmin setter, like
        ''' SEEP_PERMEABILITY_M's, keeps whatever it is given.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_KUNZE
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function


            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property


            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property
            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function
            Public applyKmin As Boolean = True
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property
            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds a slope and a kmin floor with the usual write and data-point settings, but no
        ''' Predicted flag and no Error. Calculate_Residualk turns a slope into a conductivity at a
        ''' given suction and does not read any instance field.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_F2PMethod
            Implements AcceptsVisitors


            ''' <summary>
            ''' slope starts at Double.MinValue, the unset marker that IsSlopeValid rejects.
            ''' </summary>
            Public slope As Double = Double.MinValue
            Private _kmin As Double = Double.NaN


            Public applyKmin As Boolean = True

            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                    If Not IskminValid() Then
                        _kmin = 0.0000000001
                    End If
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function


            ''' <summary>
            ''' Accepts any non-NaN value above Double.MinValue, including negative slopes and
            ''' positive infinity.
            ''' </summary>
            Public Function IsSlopeValid() As Boolean
                Return Not Double.IsNaN(slope) AndAlso slope > Double.MinValue
            End Function

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            ''' <summary>
            ''' Evaluates exp(-Slope·(ln Sucres - ln AEV) + ln Ksat), which equals
            ''' Ksat·(AEV/Sucres)^Slope. That is a straight line of gradient -Slope on log k against
            ''' log suction, passing through Ksat at AEV. Example: Ksat = 1E-5, AEV = 10, Sucres =
            ''' 1000 and Slope = 2 give 1E-5 × 0.01² = 1E-9. The three inputs must be positive,
            ''' since Math.Log returns -Infinity for zero and NaN for negatives.
            ''' </summary>
            Public Shared Function Calculate_Residualk(ByVal Ksat As Double, ByVal AEV As Double, ByVal Slope As Double, ByVal Sucres As Double) As Double
                Return Math.Exp((Math.Log(Sucres) - Math.Log(AEV)) * Slope * -1 + (Math.Log(Ksat)))
            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Holds the coefficients avu, bvu, nvu and k0vu alongside a kmin floor. Each coefficient
        ''' starts as NaN, and its setter turns rejected input back into NaN. Get_KeParameters
        ''' releases the coefficients only once all four are valid.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_PERMEABILITY_VU
            Implements AcceptsVisitors
            Public Predicted As Boolean

            Public Const Defaultavu As Double = Double.NaN
            Private _avu As Double = Defaultavu
            Public Property avu() As Double
                Get
                    Return _avu
                End Get
                Set(ByVal value As Double)
                    ' avu, and likewise bvu and nvu, accept any non-NaN value above -1E30,
                    ' including zero and negatives.
                    _avu = value
                    If Not IsavuValid() Then
                        _avu = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsavuValid() As Boolean
                Return avu > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(avu)
            End Function

            Public Const Defaultbvu As Double = Double.NaN
            Private _bvu As Double = Defaultbvu
            Public Property bvu() As Double
                Get
                    Return _bvu
                End Get
                Set(ByVal value As Double)
                    _bvu = value
                    If Not IsbvuValid() Then
                        _bvu = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsbvuValid() As Boolean
                Return bvu > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(bvu)
            End Function

            Public Const Defaultnvu As Double = Double.NaN
            Private _nvu As Double = Defaultnvu
            Public Property nvu() As Double
                Get
                    Return _nvu
                End Get
                Set(ByVal value As Double)
                    _nvu = value
                    If Not IsnvuValid() Then
                        _nvu = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsnvuValid() As Boolean
                Return nvu > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(nvu)
            End Function

            Public Const Defaulterror As Double = Double.NaN
            Private _error As Double = Defaulterror
            Public Property [Error]() As Double 'Mean Square Error
                Get
                    Return _error
                End Get
                Set(ByVal value As Double)
                    _error = value
                    If Not IsErrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property

            Public Function IsErrorValid() As Boolean
                Return _error > Permeability.DOUBLEMINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function

            ''' <summary>
            ''' k0vu is held to the conductivity floor instead: it must be at least KABSMIN, so 0 or
            ''' 1E-30 becomes NaN.
            ''' </summary>
            Public Const Defaultk0vu As Double = Double.NaN
            Private _k0vu As Double = Defaultk0vu
            Public Property k0vu() As Double
                Get
                    Return _k0vu
                End Get
                Set(ByVal value As Double)
                    _k0vu = value
                    If Not Isk0vuValid() Then
                        _k0vu = Double.NaN
                    End If
                End Set
            End Property

            ''' <summary>
            ''' This record's kmin setter substitutes no default, so a NaN or tiny value set here
            ''' survives.
            ''' </summary>
            Private _kmin As Double = Double.NaN
            <XmlIgnore()>
            Public Property kmin() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property

            <XmlElement("kmin")>
            Public Property kminFromSVM() As Double
                Get
                    Return _kmin
                End Get
                Set(value As Double)
                    _kmin = value
                End Set
            End Property
            Public Function IskminValid() As Boolean
                Return Not Double.IsNaN(_kmin) AndAlso _kmin >= Permeability.KABSMIN
            End Function

            Public Function Isk0vuValid() As Boolean
                Return Not Double.IsNaN(_k0vu) AndAlso _k0vu >= Permeability.KABSMIN
            End Function


            Public applyKmin As Boolean = True

            Public Write_Option As WRITEOPTION = WRITEOPTION.EQUATION
            Private _DataPoints As Integer = Permeability.DefaultDataPoints
            Public Property DataPoints() As Integer
                Get
                    Return _DataPoints
                End Get
                Set(ByVal value As Integer)
                    _DataPoints = value
                    If Not IsDataPointsValid() Then
                        _DataPoints = Permeability.DefaultDataPoints
                    End If
                End Set
            End Property

            Public Function IsDataPointsValid() As Boolean
                Return _DataPoints > 1 AndAlso _DataPoints < 10001  'from ksat books
            End Function

            ''' <summary>
            ''' Copies the coefficients into the ByRef arguments and returns True when avu, bvu, nvu
            ''' and k0vu are all valid. On False, none of the arguments is written, so callers keep
            ''' whatever they passed in. kmin is copied into k without a validity test, so k can
            ''' come back as NaN even when the result is True.
            ''' </summary>
            Public Function Get_KeParameters(ByRef k0 As Double, ByRef a As Double, ByRef b As Double, ByRef n As Double, ByRef k As Double) As Boolean

                If Not IsavuValid() OrElse Not IsbvuValid() OrElse Not IsnvuValid() OrElse Not Isk0vuValid() Then
                    Return False
                Else
                    a = avu
                    b = bvu
                    n = nvu
                    k = kmin
                    k0 = k0vu
                    Return True
                End If

            End Function

            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub
        End Class

        ''' <summary>
        ''' Stores saturated conductivity results from the empirical estimation methods as nullable
        ''' doubles, with Nothing meaning no value. It also holds a few nullable constants with
        ''' defaults and some descriptive laboratory fields. The default indexer picks one stored
        ''' estimate by method and substitutes the converted default minimum when that estimate is
        ''' unusable. Each Is...ksatValid function applies the same acceptance test without the
        ''' substitution.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SATURATED_K
            Implements AcceptsVisitors

            ''' <summary>
            ''' A default property, so callers can write satK(method, unitType, time). Each listed
            ''' method reads its stored value through NullableValidate, which turns Nothing into 0.
            ''' Then 0, NaN and anything below KABSMIN give DefaultkMin in the requested units.
            ''' Example: Hazens_ksat = Nothing returns DefaultkMin, while Hazens_ksat = 2E-6 returns
            ''' 2E-6 unchanged, with no unit conversion applied.
            ''' </summary>
            Default Public ReadOnly Property GetKSATEstimationValue(KSATMethod As SEEP_SATURATED_K_METHOD, UnitType As GeneralDEF.UNIT_TYPE, strTime As String) As Double
                Get
                    ' Every branch repeats one pattern for a different stored property. A method
                    ' needs its own Case here, or it falls to Case Else and gets the default
                    ' minimum.
                    Select Case KSATMethod
                        Case SEEP_SATURATED_K_METHOD.BEYER
                            Dim itemVale As Double = NullableValidate(Beyer_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.HAZEN
                            Dim itemVale As Double = NullableValidate(Hazens_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.KOZENY_CARMAN
                            Dim itemVale As Double = NullableValidate(Kozeny_Carman_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.KOZENY
                            Dim itemVale As Double = NullableValidate(Kozeny_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.KRUGER
                            Dim itemVale As Double = NullableValidate(Kruger_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.TERZAGHI
                            Dim itemVale As Double = NullableValidate(Terzaghi_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.USBR
                            Dim itemVale As Double = NullableValidate(USBR_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.ZAMARIN
                            Dim itemVale As Double = NullableValidate(Zamarin_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.FAIR_HATCH
                            Dim itemVale As Double = NullableValidate(FairHatch_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.NAVFAC
                            Dim itemVale As Double = NullableValidate(k_NAVFAC)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.CHAPUIS
                            Dim itemVale As Double = NullableValidate(k_Chapuis)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.RAWLS_1983
                            Dim itemVale As Double = NullableValidate(Rawls_1983_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.RAWLS_1993
                            Dim itemVale As Double = NullableValidate(Rawls_1993_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.SLICHTER
                            Dim itemVale As Double = NullableValidate(Slichter_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        Case SEEP_SATURATED_K_METHOD.INVERSE
                            Dim itemVale As Double = NullableValidate(Inverse_ksat)
                            If Not Double.IsNaN(itemVale) AndAlso itemVale >= Permeability.KABSMIN Then
                                Return itemVale
                            Else
                                Return Permeability.DefaultkMin(UnitType, strTime)
                            End If
                        ' Constant, Expression, TAYLOR and every other method without a Case above
                        ' get the converted default minimum.
                        Case Else
                            Return Permeability.DefaultkMin(UnitType, strTime)
                    End Select
                End Get
            End Property

            'Added to KSAT EST Dialog V11
            Private _ksat_Test_Method As String = ""
            ''' <summary>
            ''' The laboratory description fields start as empty strings and accept any text; no
            ''' member here interprets them.
            ''' </summary>
            Public Property ksat_Test_Method() As String
                Get
                    Return _ksat_Test_Method
                End Get
                Set(ByVal Value As String)
                    _ksat_Test_Method = Value
                End Set
            End Property

            Private _ksat_Technician As String = ""
            Public Property ksat_Technician() As String
                Get
                    Return _ksat_Technician
                End Get
                Set(ByVal Value As String)
                    _ksat_Technician = Value
                End Set
            End Property

            Private _ksat_Lab_Name As String = ""
            Public Property ksat_Lab_Name() As String
                Get
                    Return _ksat_Lab_Name
                End Get
                Set(ByVal Value As String)
                    _ksat_Lab_Name = Value
                End Set
            End Property

            Private _ksat_Lab_Location As String = ""
            Public Property ksat_Lab_Location() As String
                Get
                    Return _ksat_Lab_Location
                End Get
                Set(ByVal Value As String)
                    _ksat_Lab_Location = Value
                End Set
            End Property

            Private _ksat_Lab_Notes As String = ""
            Public Property ksat_Lab_Notes() As String
                Get
                    Return _ksat_Lab_Notes
                End Get
                Set(ByVal Value As String)
                    _ksat_Lab_Notes = Value
                End Set
            End Property
            Private _ksat_Test_Date As Date
            Public Property ksat_Test_Date() As Date
                Get
                    Return _ksat_Test_Date
                End Get
                Set(ByVal Value As Date)
                    _ksat_Test_Date = Value
                End Set
            End Property

            'Added to KSAT EST Dialog V10
            Private _Inverse_ksat As Nullable(Of Double)
            Public Property Inverse_ksat() As Nullable(Of Double)
                Get
                    Return _Inverse_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Inverse_ksat = Value
                End Set
            End Property
            Public Function IsInverseksatValid() As Boolean
                ' The nested If checks Nothing first, so the NaN and KABSMIN comparisons run only
                ' on a present value. NaN then fails, and the value must be at least KABSMIN.
                ' Every Is...ksatValid function below uses this same three-step test.
                Return If(_Inverse_ksat Is Nothing, False, If(Double.IsNaN(_Inverse_ksat), False, If(_Inverse_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            ''' <summary>
            ''' Air_Entry_ksat has a validity test but no Case in the indexer, so it can be stored
            ''' and tested but not fetched through GetKSATEstimationValue.
            ''' </summary>
            Private _Air_Entry_ksat As Nullable(Of Double)
            Public Property Air_Entry_ksat() As Nullable(Of Double)
                Get
                    Return _Air_Entry_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Air_Entry_ksat = Value
                End Set
            End Property

            Public Function IsAirEntryksatValid() As Boolean
                Return If(_Air_Entry_ksat Is Nothing, False, If(Double.IsNaN(_Air_Entry_ksat), False, If(_Air_Entry_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Hazens_ksat
            Private _Hazens_ksat As Nullable(Of Double)
            Public Property Hazens_ksat() As Nullable(Of Double)
                Get
                    Return _Hazens_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Hazens_ksat = Value
                End Set
            End Property

            Public Function IsHazensksatValid() As Boolean
                Return If(_Hazens_ksat Is Nothing, False, If(Double.IsNaN(_Hazens_ksat), False, If(_Hazens_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Kozeny_Carman_ksat
            Private _Kozeny_Carman_ksat As Nullable(Of Double)
            Public Property Kozeny_Carman_ksat() As Nullable(Of Double)
                Get
                    Return _Kozeny_Carman_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Kozeny_Carman_ksat = Value
                End Set
            End Property
            Public Function IsKozenyCarmanksatValid() As Boolean
                Return If(_Kozeny_Carman_ksat Is Nothing, False, If(Double.IsNaN(_Kozeny_Carman_ksat), False, If(_Kozeny_Carman_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Rawls_1983_ksat
            Private _Rawls_1983_ksat As Nullable(Of Double)
            Public Property Rawls_1983_ksat() As Nullable(Of Double)
                Get
                    Return _Rawls_1983_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Rawls_1983_ksat = Value
                End Set
            End Property

            Public Function IsRawls1983ksatValid() As Boolean
                Return If(_Rawls_1983_ksat Is Nothing, False, If(Double.IsNaN(_Rawls_1983_ksat), False, If(_Rawls_1983_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Rawls_1993_ksat
            Private _Rawls_1993_ksat As Nullable(Of Double)
            Public Property Rawls_1993_ksat() As Nullable(Of Double)
                Get
                    Return _Rawls_1993_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Rawls_1993_ksat = Value
                End Set
            End Property

            Public Function IsRawls1993ksatValid() As Boolean
                Return If(_Rawls_1993_ksat Is Nothing, False, If(Double.IsNaN(_Rawls_1993_ksat), False, If(_Rawls_1993_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Slichter_ksat
            Private _Slichter_ksat As Nullable(Of Double)
            Public Property Slichter_ksat() As Nullable(Of Double)
                Get
                    Return _Slichter_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Slichter_ksat = Value
                End Set
            End Property
            Public Function IsSlichterksatValid() As Boolean
                Return If(_Slichter_ksat Is Nothing, False, If(Double.IsNaN(_Slichter_ksat), False, If(_Slichter_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Terzaghi_ksat
            Private _Terzaghi_ksat As Nullable(Of Double)
            Public Property Terzaghi_ksat() As Nullable(Of Double)
                Get
                    Return _Terzaghi_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Terzaghi_ksat = Value
                End Set
            End Property
            Public Function IsTerzaghiksatValid() As Boolean
                Return If(_Terzaghi_ksat Is Nothing, False, If(Double.IsNaN(_Terzaghi_ksat), False, If(_Terzaghi_ksat >= Permeability.KABSMIN, True, False)))
            End Function


            'Kozeny_ksat
            Private _Kozeny_ksat As Nullable(Of Double)
            Public Property Kozeny_ksat() As Nullable(Of Double)
                Get
                    Return _Kozeny_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Kozeny_ksat = Value
                End Set
            End Property
            Public Function IsKozenyksatValid() As Boolean
                Return If(_Kozeny_ksat Is Nothing, False, If(Double.IsNaN(_Kozeny_ksat), False, If(_Kozeny_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'USBR_ksat
            Private _USBR_ksat As Nullable(Of Double)
            Public Property USBR_ksat() As Nullable(Of Double)
                Get
                    Return _USBR_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _USBR_ksat = Value
                End Set
            End Property
            Public Function IsUSBRksatValid() As Boolean
                Return If(_USBR_ksat Is Nothing, False, If(Double.IsNaN(_USBR_ksat), False, If(_USBR_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Beyer_ksat
            Private _Beyer_ksat As Nullable(Of Double)
            Public Property Beyer_ksat() As Nullable(Of Double)
                Get
                    Return _Beyer_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Beyer_ksat = Value
                End Set
            End Property
            Public Function IsBeyerksatValid() As Boolean
                Return If(_Beyer_ksat Is Nothing, False, If(Double.IsNaN(_Beyer_ksat), False, If(_Beyer_ksat >= Permeability.KABSMIN, True, False)))
            End Function
            'Kruger_ksat
            Private _Kruger_ksat As Nullable(Of Double)
            Public Property Kruger_ksat() As Nullable(Of Double)
                Get
                    Return _Kruger_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Kruger_ksat = Value
                End Set
            End Property
            Public Function IsKrugerksatValid() As Boolean
                Return If(_Kruger_ksat Is Nothing, False, If(Double.IsNaN(_Kruger_ksat), False, If(_Kruger_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'Zamarin_ksat
            Private _Zamarin_ksat As Nullable(Of Double)
            Public Property Zamarin_ksat() As Nullable(Of Double)
                Get
                    Return _Zamarin_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Zamarin_ksat = Value
                End Set
            End Property
            Public Function IsZamarinksatValid() As Boolean
                Return If(_Zamarin_ksat Is Nothing, False, If(Double.IsNaN(_Zamarin_ksat), False, If(_Zamarin_ksat >= Permeability.KABSMIN, True, False)))
            End Function

            'FairHatch_ksat
            Private _FairHatch_ksat As Nullable(Of Double)
            Public Property FairHatch_ksat() As Nullable(Of Double)
                Get
                    Return _FairHatch_ksat
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _FairHatch_ksat = Value

                End Set
            End Property
            Public Function IsFairHatchksatValid() As Boolean
                Return If(_FairHatch_ksat Is Nothing, False, If(Double.IsNaN(_FairHatch_ksat), False, If(_FairHatch_ksat >= Permeability.KABSMIN, True, False)))
            End Function


            'Hazens_Constant
            Private _Hazens_Constant As Nullable(Of Double) = 0.005

            ''' <summary>
            ''' Hazens_Constant starts at 0.005 and FairHatch_SandShapeF at 6.0, while every other
            ''' nullable in this class starts as Nothing. Neither constant has a validity function
            ''' here.
            ''' </summary>
            Public Property Hazens_Constant() As Nullable(Of Double)
                Get
                    Return _Hazens_Constant
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Hazens_Constant = Value
                End Set
            End Property

            'KozenyConstant
            Private _Kozeny_Constant As Nullable(Of Double)
            Public Property Kozeny_Constant() As Nullable(Of Double)
                Get
                    Return _Kozeny_Constant
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Kozeny_Constant = Value
                End Set
            End Property

            Private _Perm_Stress_State As Nullable(Of Double)
            Public Property Perm_Stress_State() As Nullable(Of Double)
                Get
                    Return _Perm_Stress_State
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _Perm_Stress_State = Value
                End Set
            End Property

            Private _FairHatch_SandShapeF As Nullable(Of Double) = 6.0
            Public Property FairHatch_SandShapeF() As Nullable(Of Double)
                Get
                    Return _FairHatch_SandShapeF
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _FairHatch_SandShapeF = Value
                End Set
            End Property

            'NAVFAC ksat
            Private _k_NAVFAC As Nullable(Of Double)
            Public Property k_NAVFAC() As Nullable(Of Double)
                Get
                    Return _k_NAVFAC
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _k_NAVFAC = Value
                End Set
            End Property
            Public Function IsNAVFACksatValid() As Boolean
                Return If(_k_NAVFAC Is Nothing, False, If(Double.IsNaN(_k_NAVFAC), False, If(_k_NAVFAC >= Permeability.KABSMIN, True, False)))
            End Function

            'Chapuis ksat
            Private _k_Chapuis As Nullable(Of Double)
            Public Property k_Chapuis() As Nullable(Of Double)
                Get
                    Return _k_Chapuis
                End Get
                Set(ByVal Value As Nullable(Of Double))
                    _k_Chapuis = Value
                End Set
            End Property
            Public Function IsChapuisksatValid() As Boolean
                Return If(_k_Chapuis Is Nothing, False, If(Double.IsNaN(_k_Chapuis), False, If(_k_Chapuis >= Permeability.KABSMIN, True, False)))
            End Function

            Private _de As Double
            Public Property de() As Double
                Get
                    Return _de
                End Get
                Set(ByVal Value As Double)
                    _de = Value
                End Set
            End Property

            ''' <summary>
            ''' Converts a nullable estimate to a Double and maps Nothing to 0, which the indexer's
            ''' KABSMIN test then rejects. A present value, NaN included, is returned as is.
            ''' </summary>
            Private Function NullableValidate(input As Nullable(Of Double)) As Double
                If input Is Nothing OrElse input Is Nothing Then
                    Return 0
                End If
                Return CDbl(input)
            End Function

            ''' <summary>
            ''' Visitor entry point, as in the curve records above.
            ''' </summary>
            Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Blocks a kmin floor at or above a constant ksat. The comparison runs only when the soil
        ''' applies kmin, uses the Constant saturated method and has a valid user ksat. Then kMin
        ''' &gt;= ksatUser shows a translated warning titled strMsgTitle and returns False. Example:
        ''' ksatUser = 1E-6 and kMin = 1E-6 fails, because equality counts, while kMin = 9E-7
        ''' passes.
        ''' </summary>
        Public Shared Function Check_kminLessThanksat(aSoil As OneSoil, strMsgTitle As String) As Boolean
            If aSoil.ApplykMin AndAlso aSoil.SoilSettings_SVFlux.SatConductivityMethod = SEEP_SATURATED_K_METHOD.Constant AndAlso aSoil.SoilSettings_SVFlux.IsksatUserValid AndAlso aSoil.kMin >= aSoil.SoilSettings_SVFlux.ksatUser Then
                MessageBox.Show(GlobalSettings.Language.Translate("TheKminValueMustBeLessThanTheKsatValueForMaterial'{param1}'", aSoil.FriendlyName, Nothing, Nothing, Nothing, Nothing), strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' When the soil uses LaboratoryData and conductivity data exist, checks that the user ksat
        ''' lies within 1 percent of the first data value. The difference is taken relative to that
        ''' value. Example: 1.02E-5 against 1E-5 is 2%, so it warns and returns False, while
        ''' 1.005E-5 is 0.5% and returns True. Exactly 1% passes because the test is strictly
        ''' greater. A non-Nothing array must hold at least one element.
        ''' </summary>
        Public Shared Function Check_kDataMatchtoksat(aSoil As OneSoil, strMsgTitle As String) As Boolean
            If aSoil.SoilSettings_SVFlux.permMethod = Permeability.PERM_METHOD.LaboratoryData AndAlso aSoil.SoilData.HydeUserConductivity IsNot Nothing AndAlso Math.Abs((aSoil.SoilSettings_SVFlux.ksatUser - aSoil.SoilData.HydeUserConductivity(0)) / aSoil.SoilData.HydeUserConductivity(0) * 100) > 1 Then
                MessageBox.Show(GlobalSettings.Language.Translate("TR_TheksatValueShouldMatchTheFirstKDataValueForMaterial{param1}", aSoil.FriendlyName, Nothing, Nothing, Nothing, Nothing), strMsgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns warning text for a kmin typed by the user, or an empty string. The text is
        ''' converted to the basis of Defaultkmin_mpers and the 1E-10 limit, then sorted into three
        ''' bands. Example: 5E-11 lies between 1E-14 and 0.99E-10 and gives the
        ''' numerical-instability warning. 1E-15, or exactly 1E-14, gives the unrealistic warning.
        ''' 1E-10 or larger gives no warning.
        ''' </summary>
        Public Shared Function DispKminWarning(svDataSource As SYMENIAFrontEndModelSource, strkMin As String) As String
            ' 0.99 lowers the upper threshold to 0.99E-10, so a value meant to equal 1E-10 that
            ' comes back slightly smaller after rounding and conversion does not raise the
            ' warning.
            Dim fudge As Double = 0.99 'need fudge factor to handle rounding
            If IsNumeric(strkMin) Then
                Dim kminText As Double = Convert.ToDouble(strkMin)
                Dim kminMinimumNumerical As Double = 0.0000000001
                Dim kminTypical As Double = Permeability.Defaultkmin_mpers 'defaut should have nice roundish value
                Dim numberType As Integer = svDataSource.GlobalModelSettings.UnitType
                Dim timeType As String = svDataSource.GlobalModelSettings.UnitS.time
                ' The unit and time arguments are the reverse of those in DefaultkMin, taking the
                ' typed value from the model's unit type and time unit back to unit type 1 and
                ' "s".
                kminText = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, "hc", numberType, 1, timeType, "s", kminText, "", "")
                If kminText < (kminMinimumNumerical * fudge) AndAlso kminText > kminTypical Then
                    ' Converts the 1E-10 limit forward into the user's units so the message quotes
                    ' the threshold as they would type it. The E0 format prints a one-digit
                    ' mantissa, for example 1E-010.
                    Dim DefaultkminConverted As Double = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "hc", 1, numberType, "s", timeType, kminMinimumNumerical, "", "")
                    Return "Warning: k min below " & String.Format("{0:E0}", DefaultkminConverted) & " may cause numerical instabilities"
                ElseIf kminText <= kminTypical Then
                    Return "Warning: k min is physically unrealistic and should be increased"
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Function
    End Class

End Namespace
