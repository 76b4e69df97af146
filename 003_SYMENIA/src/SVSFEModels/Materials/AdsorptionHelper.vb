' Loads and saves a soil's adsorption settings and lab measurements through DBController, and
' builds graph series for the adsorption view. Stored isotherm parameters are split between
' OneSoil.SoilSettings_CHEMFLUX and OneSoil.Adsorption, while lab points go into three parallel
' lists in SoilData. Graph_ModelType draws the chosen isotherm (linear, Freundlich or Langmuir)
' over a fixed 0 to 1 range. Digi_Adsorp_Total either plots the stored lab points or computes
' curves through Digi_Adsorp_Suction and Digi_Adsorp_Conc. Those two builders weight the isotherm
' by a water factor from a Simpson integration: qsimp_adsorp drives trapzd_adsorp, which evaluates
' genu_adsorp.
Imports SYMENIA.RenleLor5
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
    Public Class AdsorptionHelper
        ''' <summary>
        ''' Digi_Adsorp_Total uses this to choose between plotting the stored lab points as markers
        ''' and computing a curve from the fitted parameters.
        ''' </summary>
        Public Enum GRAPH_TYPE
            EXPERIMENTAL
            LIM_PTF
        End Enum
        ''' <summary>
        ''' Digi_Adsorp_Total uses this to choose the x axis, suction or concentration, for both
        ''' graph types. Any other value falls through its checks without adding a series.
        ''' </summary>
        Public Enum GRAPH_DEPENDANT
            SUCTION = 1
            CONCENTRATION = 2
        End Enum

        ''' <summary>
        ''' Lower suction bound for the integration and the curve in Digi_Adsorp_Suction. It keeps
        ''' the first logarithm finite when log stepping is used.
        ''' </summary>
        Public Const MIN_ADSUCTION As Double = 0.01

        Public Shared Function GetModelTypeName(ByVal model As SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD) As String
            Select Case model
                Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Linear
                    Return "Linear sorption isotherm"
                Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Freundlich
                    Return "Freundlich sorption isotherm"
                Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Langmuir
                    Return "Langmuir sorption isotherm"
                Case Else
                    ' An unrecognised method shows an error box and returns an empty string, so
                    ' callers always get a string back.
                    MessageBox.Show(GlobalSettings.Language.Translate("WrongCaseValue--{param1}", model.ToString(), Nothing, Nothing, Nothing, Nothing), "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Return ""
            End Select
        End Function

#Region "Saving and Loading Soil Data"
        Public Shared Sub LoadOneAdsorpationFromDB(ByVal oneSoil As OneSoil)
            If oneSoil Is Nothing Then Exit Sub
            If oneSoil.Adsorption Is Nothing Then Exit Sub
            ' The CHEMFLUX settings are created before the query so the isotherm fields below can
            ' be written even for a soil that had none.
            If oneSoil.SoilSettings_CHEMFLUX Is Nothing Then oneSoil.SoilSettings_CHEMFLUX = New SVChem.SOIL_CHEMFLUX()
            ' Any exception is swallowed. A failure partway leaves the fields assigned before the
            ' failing column updated and the rest untouched.
            Try
                Dim dt As DataTable = DBController.Instance.GetOneAdsorption(oneSoil.SoilGUID)
                If dt Is Nothing Then Exit Sub
                ' A row is applied only when the query returns exactly one. Zero or several rows
                ' leave the soil unchanged.
                If dt.Rows.Count = 1 Then
                    oneSoil.Adsorption.Adsorption_Test_Method = DBController.convertDBString(dt.Rows(0).Item("Adsorption_Test_Method"))
                    oneSoil.Adsorption.Adsorption_Technician = DBController.convertDBString(dt.Rows(0).Item("Adsorption_Technician"))
                    oneSoil.Adsorption.Adsorption_Lab_Notes = DBController.convertDBString(dt.Rows(0).Item("Adsorption_Lab_Notes"))
                    oneSoil.Adsorption.Adsorption_Test_Date = DBController.convertDBDate(dt.Rows(0).Item("Adsorption_Test_Date"))

                    ' Model_Type, c and the temperature go to Adsorption, while Kd, K, N, Alpha
                    ' and Beta go to SoilSettings_CHEMFLUX. This split is why both objects must
                    ' exist before loading.
                    oneSoil.Adsorption.Model_Type = DBController.convertDBInteger(dt.Rows(0).Item("_Model_Type"))
                    oneSoil.SoilSettings_CHEMFLUX.adsKd = DBController.convertDBDouble(dt.Rows(0).Item("Kd"))
                    oneSoil.SoilSettings_CHEMFLUX.adsK = DBController.convertDBDouble(dt.Rows(0).Item("K"))
                    oneSoil.SoilSettings_CHEMFLUX.adsN = DBController.convertDBDouble(dt.Rows(0).Item("N"))
                    oneSoil.SoilSettings_CHEMFLUX.adsAlpha = DBController.convertDBDouble(dt.Rows(0).Item("Alpha"))
                    oneSoil.SoilSettings_CHEMFLUX.adsBeta = DBController.convertDBDouble(dt.Rows(0).Item("Beta"))
                    oneSoil.Adsorption.c = DBController.convertDBDouble(dt.Rows(0).Item("c"))
                    oneSoil.Adsorption.Adsorption_Temperature = DBController.convertDBDouble(dt.Rows(0).Item("Adsorption_Temperature"))
                End If

            Catch ex As Exception
                'Continue down below
            End Try
        End Sub
        ''' <summary>
        ''' Replace one entry in the database.
        ''' </summary>
        Public Shared Function SaveOneAdsorpationInDB(ByVal oneSoil As OneSoil) As Boolean
            ' All three objects must exist, because ReplaceOneAdsorption receives the whole soil
            ' and the saved values come from both Adsorption and SoilSettings_CHEMFLUX.
            If oneSoil Is Nothing Then Return False
            If oneSoil.Adsorption Is Nothing Then Return False
            If oneSoil.SoilSettings_CHEMFLUX Is Nothing Then Return False
            ' An exception is reported as False, the same result a refused replace gives.
            Try
                Return DBController.Instance.ReplaceOneAdsorption(oneSoil)
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

#Region "Lab Data"
        ''' <summary>
        ''' Get any lab data from the DB and place it in the Soil.  If there is no lab data then create blank
        ''' items within the SoildData to hold the lab data when it gets inserted.
        ''' </summary>
        Public Shared Function GetAdsorptionLabData(ByVal aSoil As OneSoil) As Boolean
            ' aSoil itself is dereferenced without a check, so callers must pass a soil. Only its
            ' SoilData and lists are created on demand.
            If aSoil.SoilData Is Nothing Then aSoil.SoilData = New Soil_Data
            If aSoil.SoilData.adsConcentration Is Nothing Then aSoil.SoilData.adsConcentration = New List(Of Double)
            If aSoil.SoilData.adsSuction Is Nothing Then aSoil.SoilData.adsSuction = New List(Of Double)
            If aSoil.SoilData.adsSoluteSorbed Is Nothing Then aSoil.SoilData.adsSoluteSorbed = New List(Of Double)
            ' The lists are cleared before reloading, so repeated calls replace the lab data
            ' rather than append to it.
            aSoil.SoilData.adsConcentration.Clear()
            aSoil.SoilData.adsSuction.Clear()
            aSoil.SoilData.adsSoluteSorbed.Clear()
            Dim dt As DataTable = DBController.Instance.GetAdsorptionLabData(aSoil.SoilGUID)

            If dt Is Nothing = False Then
                If dt.Rows.Count > 0 Then
                    ' Each row appends to all three lists together, keeping them parallel. Index i
                    ' of each list describes the same measurement.
                    For i As Integer = 0 To dt.Rows.Count - 1
                        aSoil.SoilData.adsConcentration.Add(DBController.convertDBDouble(dt.Rows(i).Item("adseConcentration")))
                        aSoil.SoilData.adsSuction.Add(DBController.convertDBDouble(dt.Rows(i).Item("adseSuction")))
                        aSoil.SoilData.adsSoluteSorbed.Add(DBController.convertDBDouble(dt.Rows(i).Item("adseSolute_Sorbed")))
                    Next
                End If
            End If

            ' Returns True whenever a table came back, even one with no rows. It returns False
            ' only when the query gave Nothing.
            Return dt Is Nothing = False
        End Function

        Public Shared Function InsertAdsorptionLabDataIntoDB(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            If aSoil.SoilData Is Nothing Then Return False
            If aSoil.SoilData.adsConcentration Is Nothing OrElse aSoil.SoilData.adsSuction Is Nothing OrElse aSoil.SoilData.adsSoluteSorbed Is Nothing Then Return False
            ' The stored rows are deleted first, so every save is a full replacement. A failed
            ' delete stops before anything is inserted.
            If DBController.Instance.DeleteAdsorptionLabData(aSoil.SoilGUID) = False Then Return False
            ' An empty list counts as success after the delete, which leaves the soil with no
            ' stored lab data. Only adsConcentration is counted; the other two lists are assumed
            ' to match it.
            If aSoil.SoilData.adsConcentration.Count = 0 Then Return True

            Return DBController.Instance.InsertAdsorptionLabData(aSoil)

        End Function
#End Region

#Region "Graphs Properties"
        Public Shared Sub Graph_ModelType(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD,
                                                    ByVal theTemplate As SYMENIA.View.SYMENIAGraphTemplate, ByVal theModel As Model.LanroRenModel)
            ' When no template is passed, it is taken from theModel's adsorption view, so theModel
            ' must be non-null in that case.
            If theTemplate Is Nothing Then theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(SYMENIAModels.VIEW_AREAS.ADSORPTION)
            If theData Is Nothing Then theData = New SYMENIAGraphDataD
            If aSoil Is Nothing Then Exit Sub
            If aSoil.SoilSettings_CHEMFLUX Is Nothing Then Exit Sub
            If aSoil.Adsorption Is Nothing Then Exit Sub

            ' A model type outside the three cases draws nothing and raises no error.
            Select Case aSoil.Adsorption.Model_Type
                Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Linear
                    Graph_Linear(aSoil, theData, theTemplate, theModel)
                Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Freundlich
                    Graph_Freunlich(aSoil, theData, theTemplate, theModel)
                Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Langmuir
                    Graph_Langmuir(aSoil, theData, theTemplate, theModel)
            End Select
        End Sub
        ''' <summary>
        ''' Create the graph for the Linear Adsorption model.
        ''' </summary>
        Private Shared Sub Graph_Linear(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD,
                                                    ByVal theTemplate As SYMENIA.View.SYMENIAGraphTemplate, ByVal theModel As Model.LanroRenModel)
            If theTemplate Is Nothing Then theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(SYMENIAModels.VIEW_AREAS.ADSORPTION)
            If theData Is Nothing Then theData = New SYMENIAGraphDataD
            If aSoil Is Nothing = False Then
                If aSoil.SoilSettings_CHEMFLUX Is Nothing = False Then
                    ' The curve is drawn only for a valid, strictly positive Kd. Otherwise the
                    ' template and data are left untouched.
                    If Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsKd) = True AndAlso aSoil.SoilSettings_CHEMFLUX.adsKd > 0 Then
                        Dim XVals As List(Of Double) = New List(Of Double)
                        Dim YVals As List(Of Double) = New List(Of Double)
                        Dim x As Double = 0.0
                        ' Adding 0.1 ten times gives 0.9999999999999999, not 1. The loop therefore
                        ' produces 11 points, with the last just under 1, and then stops at about
                        ' 1.1.
                        Do Until x > 1
                            XVals.Add(x)
                            ' Sorbed amount is proportional to concentration. For example, Kd = 2
                            ' at x = 0.5 gives y = 1.
                            YVals.Add(x * aSoil.SoilSettings_CHEMFLUX.adsKd)
                            x += 0.1
                        Loop
                        ' A line series labelled Experimental is defined on the template, and then
                        ' its matching points are added to theData.
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Experimental", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(XVals, YVals)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Create the graph for the Freunlich Adsorption model.
        ''' </summary>
        Private Shared Sub Graph_Freunlich(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD,
                                                    ByVal theTemplate As SYMENIA.View.SYMENIAGraphTemplate, ByVal theModel As Model.LanroRenModel)
            If theTemplate Is Nothing Then theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(SYMENIAModels.VIEW_AREAS.ADSORPTION)
            If theData Is Nothing Then theData = New SYMENIAGraphDataD
            If aSoil Is Nothing = False Then
                If aSoil.SoilSettings_CHEMFLUX Is Nothing = False Then
                    ' Both K and N must be valid and positive, so that raising x to the power N is
                    ' defined for every x from 0 upward.
                    If Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsK) = True _
                        AndAlso aSoil.SoilSettings_CHEMFLUX.adsK > 0 _
                        AndAlso Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsN) = True _
                        AndAlso aSoil.SoilSettings_CHEMFLUX.adsN > 0 Then
                        Dim XVals As List(Of Double) = New List(Of Double)
                        Dim YVals As List(Of Double) = New List(Of Double)
                        Dim x As Double = 0.0
                        Do Until x > 1
                            XVals.Add(x)
                            ' Freundlich form K·x^N. For example, K = 2 and N = 0.5 at x = 0.5
                            ' give 2 × 0.7071 ≈ 1.414.
                            YVals.Add(aSoil.SoilSettings_CHEMFLUX.adsK * Math.Pow(x, aSoil.SoilSettings_CHEMFLUX.adsN))
                            x += 0.1
                        Loop
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Experimental", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(XVals, YVals)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Create the graph for the Langmuir Adsorption model.
        ''' </summary>
        Private Shared Sub Graph_Langmuir(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD,
                                                    ByVal theTemplate As SYMENIA.View.SYMENIAGraphTemplate, ByVal theModel As Model.LanroRenModel)
            If theTemplate Is Nothing Then theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(SYMENIAModels.VIEW_AREAS.ADSORPTION)
            If theData Is Nothing Then theData = New SYMENIAGraphDataD
            If aSoil Is Nothing = False Then
                If aSoil.SoilSettings_CHEMFLUX Is Nothing = False Then
                    ' Both alpha and beta must be valid and positive. That keeps the denominator 1
                    ' + alpha·x at 1 or above over the whole range.
                    If Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsAlpha) = True _
                        AndAlso aSoil.SoilSettings_CHEMFLUX.adsAlpha > 0 _
                        AndAlso Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsBeta) = True _
                        AndAlso aSoil.SoilSettings_CHEMFLUX.adsBeta > 0 Then
                        Dim XVals As List(Of Double) = New List(Of Double)
                        Dim YVals As List(Of Double) = New List(Of Double)
                        Dim x As Double = 0.0
                        Do Until x > 1
                            XVals.Add(x)
                            ' Langmuir form alpha·beta·x / (1 + alpha·x), which levels off towards
                            ' beta as x grows. For example, alpha = 1, beta = 2 and x = 1 give 2 /
                            ' 2 = 1.
                            YVals.Add(aSoil.SoilSettings_CHEMFLUX.adsAlpha * aSoil.SoilSettings_CHEMFLUX.adsBeta * x / (1 + aSoil.SoilSettings_CHEMFLUX.adsAlpha * x))
                            x += 0.1
                        Loop
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Experimental", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(XVals, YVals)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns -1 when an input is missing or invalid, and otherwise the number of points
        ''' added. It returns 0 when graphType or nDependant matches no branch.
        ''' </summary>
        Public Shared Function Digi_Adsorp_Total(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD,
                                                    ByVal theTemplate As SYMENIA.View.SYMENIAGraphTemplate, ByVal theModel As Model.LanroRenModel,
                                                    ByVal graphType As GRAPH_TYPE, ByVal nDependant As GRAPH_DEPENDANT) As Integer
            If theTemplate Is Nothing Then theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(SYMENIAModels.VIEW_AREAS.ADSORPTION)
            If theData Is Nothing Then theData = New SYMENIAGraphDataD
            If aSoil Is Nothing = True OrElse aSoil.SoilData Is Nothing = True Then Return -1
            If aSoil.Adsorption Is Nothing = True OrElse aSoil.SoilSettings_CHEMFLUX Is Nothing = True Then Return -1
            Select Case graphType
                Case GRAPH_TYPE.EXPERIMENTAL
                    ' Experimental data are drawn as points, with suction or concentration on x
                    ' and solute sorbed on y. The count returned is that of the x list, which the
                    ' loader keeps the same length as the y list.
                    If nDependant = GRAPH_DEPENDANT.SUCTION Then
                        If aSoil.SoilData.adsSuction Is Nothing OrElse aSoil.SoilData.adsSoluteSorbed Is Nothing Then Return -1
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Data", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(aSoil.SoilData.adsSuction, aSoil.SoilData.adsSoluteSorbed)
                        Return aSoil.SoilData.adsSuction.Count
                    ElseIf nDependant = GRAPH_DEPENDANT.CONCENTRATION Then
                        If aSoil.SoilData.adsConcentration Is Nothing OrElse aSoil.SoilData.adsSoluteSorbed Is Nothing Then Return -1
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Data", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(aSoil.SoilData.adsConcentration, aSoil.SoilData.adsSoluteSorbed)
                        Return aSoil.SoilData.adsConcentration.Count
                    End If
                Case GRAPH_TYPE.LIM_PTF
                    ' A computed curve requires all five SeepSoilFX values to be flagged valid and
                    ' the volume–mass check to pass.
                    If aSoil.SeepSoilFX Is Nothing OrElse aSoil.SeepSoilFX.IsafValid = False _
                        OrElse aSoil.SeepSoilFX.IsnfValid = False OrElse aSoil.SeepSoilFX.IsmfValid = False _
                        OrElse aSoil.SeepSoilFX.IshrValid = False OrElse aSoil.SeepSoilFX.IsResidual_VWCValid = False Then Return -1
                    If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) = False Then Return -1
                    ' Every isotherm parameter is checked regardless of Model_Type, so a soil
                    ' using the linear model still needs valid K, N, Alpha and Beta here.
                    If Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsKd) = False OrElse Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsK) = False _
                        OrElse Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsN) = False OrElse Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsAlpha) = False _
                        OrElse Validator.IsValidDouble(aSoil.SoilSettings_CHEMFLUX.adsBeta) = False OrElse Validator.IsValidDouble(aSoil.Adsorption.c) = False _
                        OrElse Validator.IsValidDouble(aSoil.Adsorption.Adsorption_Temperature) = False Then Return -1
                    ' p1 to p4 and the residual water content come from SeepSoilFX, and the
                    ' saturated water content comes from SoilSettings_General. p4 (hr) becomes the
                    ' upper suction limit in both curve builders.
                    Dim p1 As Double = aSoil.SeepSoilFX.af
                    Dim p2 As Double = aSoil.SeepSoilFX.nf
                    Dim p3 As Double = aSoil.SeepSoilFX.mf
                    Dim p4 As Double = aSoil.SeepSoilFX.hr
                    Dim wc_r As Double = aSoil.SeepSoilFX.Residual_VWC
                    Dim wc_s As Double = aSoil.SoilSettings_General.satVWC
                    ' Adsorption.c reaches genu_adsorp as its exponent c, through the last Double
                    ' argument of each builder.
                    Dim conc As Double = aSoil.Adsorption.c
                    Dim kd As Double = aSoil.SoilSettings_CHEMFLUX.adsKd
                    Dim k As Double = aSoil.SoilSettings_CHEMFLUX.adsK
                    Dim n As Double = aSoil.SoilSettings_CHEMFLUX.adsN
                    Dim alpha As Double = aSoil.SoilSettings_CHEMFLUX.adsAlpha
                    Dim beta As Double = aSoil.SoilSettings_CHEMFLUX.adsBeta
                    Dim Temp As Double = aSoil.Adsorption.Adsorption_Temperature
                    If nDependant = GRAPH_DEPENDANT.SUCTION Then
                        Dim xValues As List(Of Double) = New List(Of Double)
                        Dim yValues As List(Of Double) = New List(Of Double)
                        Digi_Adsorp_Suction(aSoil, kd, k, n, beta, alpha, aSoil.Adsorption.ConstSuction, wc_s, wc_r, p1, p2, p3, p4, Temp, conc, xValues, yValues)
                        'Plot the data
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Lim PTF", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(xValues, yValues)
                        Return xValues.Count
                    ElseIf nDependant = GRAPH_DEPENDANT.CONCENTRATION Then
                        Dim xValues As List(Of Double) = New List(Of Double)
                        Dim yValues As List(Of Double) = New List(Of Double)
                        ' ConstSuction is passed in the fCurrentSuction position, so the
                        ' concentration curve is computed at that single suction.
                        Digi_Adsorp_Conc(aSoil, kd, k, n, beta, alpha, aSoil.Adsorption.ConstSuction, wc_s, wc_r, p1, p2, p3, p4, Temp, conc, xValues, yValues)
                        'Plot the data
                        theTemplate.AddSeriesDefinition(GraphSeriesModels.SERIES_ADSORPTION_DATA, SYMENIAModels.VIEW_AREAS.ADSORPTION, SYMENIA.View.SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIA.View.SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                        theTemplate.AddSeriesLabel("Lim PTF", SYMENIA.View.SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                        theData.AddASeries(xValues, yValues)
                        Return xValues.Count
                    End If
            End Select
            Return 0
        End Function

        ''' <summary>
        ''' Builds the sorbed amount against concentration at one fixed suction. The water factor is
        ''' computed once and scales every point. Points go into the caller's lists, which are
        ''' cleared first.
        ''' </summary>
        Public Shared Function Digi_Adsorp_Conc(ByVal aSoil As OneSoil, ByVal sngKd As Double, ByVal sngK As Double, ByVal sngN As Double,
                                                   ByVal sngBeta As Double, ByVal sngAlpha As Double, ByVal fCurrentSuction As Double,
                                                    ByVal Theta_S As Double, ByVal Theta_r As Double, ByVal p1 As Double,
                                                    ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal Temp As Double, ByVal C_Constant As Double,
                                                    ByVal xValues As List(Of Double), ByVal yValues As List(Of Double)) As Integer

            If aSoil Is Nothing OrElse aSoil.Adsorption Is Nothing Then Return -1
            Dim propLogPlot As Boolean
            Dim maxConc As Double

            Dim CurrentConc As Double
            Dim ConcStep As Double
            Dim MaxSuc As Double
            Dim MinSuc As Double
            Dim Bank As Double
            Dim nNumSteps As Integer
            Dim SoilWater As Double

            'Let's try using a constant suction and a variable concentration
            'Note that the Digi_Adsorp_Suction resembles this code.
            SV5_Graph_Properties.Get_SuctionMinMax(aSoil.SoilUnit, MinSuc, MaxSuc, propLogPlot, nNumSteps)
            ' This call comes after Get_SuctionMinMax, so any log flag and step count it sets
            ' apply to the concentration stepping.
            SV5_Graph_Properties.Get_ConcMinMax(CurrentConc, maxConc, propLogPlot, nNumSteps)
            'Let's increase in logarithmic steps which means that we need to take the log of the max and the min
            'The step size then becomes the exponential of this value
            If propLogPlot Then
                ' Log stepping needs positive CurrentConc and maxConc. For example, 0.1 to 1000 in
                ' 4 steps gives a step of ln(10⁴)/4 = ln 10, producing 0.1, 1, 10, 100 and 1000.
                ConcStep = (Math.Log(maxConc) - Math.Log(CurrentConc)) / nNumSteps
            Else
                ConcStep = (maxConc - CurrentConc) / nNumSteps
            End If
            xValues.Clear()
            yValues.Clear()
            Dim nCounter As Integer = 0

            Dim SoilWaterHi As Double
            ' SoilWaterHi is the integral over the whole range from MinSuc to p4. It is the
            ' denominator of the water factor below.
            qsimp_adsorp(MinSuc, p4, SoilWaterHi, Theta_S, Theta_r, C_Constant, p1, p2, p3, p4, MaxSuc)
            Dim SoilWaterCurrent As Double
            qsimp_adsorp(MinSuc, fCurrentSuction, SoilWaterCurrent, Theta_S, Theta_r, C_Constant, p1, p2, p3, p4, MaxSuc)

            ' At or below p4 the factor is the share of the full integral lying above the current
            ' suction. For example, a partial integral that is a quarter of the total gives 0.75.
            ' Above p4 the factor is 0.
            If fCurrentSuction <= p4 Then
                SoilWater = 1 - (SoilWaterCurrent / SoilWaterHi)
            Else
                SoilWater = 0
            End If

            Do Until CurrentConc > maxConc

                ' A model type outside the three cases leaves Bank at its previous value, which is
                ' 0 on the first pass.
                Select Case aSoil.Adsorption.Model_Type
                    Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Linear
                        ' Linear case: Kd = 2, SoilWater = 0.5 and concentration 3 give Bank = 3.
                        Bank = sngKd * SoilWater * CurrentConc
                    Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Freundlich
                        Bank = sngK * SoilWater * CurrentConc ^ sngN
                    Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Langmuir
                        Bank = (sngAlpha * sngBeta * SoilWater * CurrentConc) / (1 + (sngAlpha * CurrentConc))
                End Select

                xValues.Add(CurrentConc)
                yValues.Add(Bank)
                nCounter += 1

                'So if CurrentConc = maxConc, then we are done
                If CurrentConc = maxConc Then
                    ' Together with the clamp below, this exit makes the last point fall exactly
                    ' on maxConc. It also ends the loop even when rounding in Exp/Log would
                    ' overshoot or undershoot.
                    Exit Do
                End If

                If propLogPlot Then
                    CurrentConc = Math.Exp(Math.Log(CurrentConc) + ConcStep)
                Else
                    CurrentConc += ConcStep
                End If

                If CurrentConc > maxConc Then
                    ' Clamping an overshoot to maxConc forces one final point at the upper end,
                    ' after which the equality test exits.
                    CurrentConc = maxConc
                End If
            Loop
            Return xValues.Count
        End Function
        ''' <summary>
        ''' Builds the sorbed amount against suction at one fixed concentration. The water factor
        ''' falls from 1 at the lowest suction towards 0 at p4. Points go into the caller's lists,
        ''' which are cleared first.
        ''' </summary>
        Public Shared Function Digi_Adsorp_Suction(ByVal aSoil As OneSoil, ByVal sngKd As Double, ByVal sngK As Double, ByVal sngN As Double,
                                                   ByVal sngBeta As Double, ByVal sngAlpha As Double, ByVal sngConcentration As Double,
                                                    ByVal wc_s As Double, ByVal wc_r As Double, ByVal p1 As Double,
                                                    ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal Temp As Double, ByVal c As Double,
                                                    ByVal xValues As List(Of Double), ByVal yValues As List(Of Double)) As Integer
            If aSoil Is Nothing OrElse aSoil.Adsorption Is Nothing Then Return -1
            Dim propLogPlot As Boolean
            Dim maxSuc As Double

            Dim currentSuc As Double
            Dim minSuc As Double
            Dim sucStep As Double
            Dim nNumSteps As Integer

            Dim theta_hi As Double
            Dim theta_lo As Double
            Dim sngW As Double
            Dim bank As Double

            ' Only the log flag and the step count are kept from this call. The range is then
            ' replaced by MIN_ADSUCTION to p4.
            SV5_Graph_Properties.Get_SuctionMinMax(aSoil.SoilUnit, minSuc, maxSuc, propLogPlot, nNumSteps)
            maxSuc = p4
            minSuc = AdsorptionHelper.MIN_ADSUCTION

            If propLogPlot Then
                ' For example, 0.01 to 100 in 4 log steps gives a step of ln 10, producing
                ' suctions 0.01, 0.1, 1, 10 and 100. If p4 is below 0.01, the loop adds no points
                ' and 0 is returned.
                sucStep = (Math.Log(maxSuc) - Math.Log(minSuc)) / nNumSteps
            Else
                sucStep = (maxSuc - minSuc) / nNumSteps
            End If
            'Note that we started at 0.01 because log(0) is infinity
            xValues.Clear()
            yValues.Clear()

            currentSuc = minSuc
            Dim nCounter As Integer = 0
            ' The whole-range integral is computed once. Each point's partial integral below is
            ' divided by it.
            qsimp_adsorp(minSuc, maxSuc, theta_hi, wc_s, wc_r, c, p1, p2, p3, p4, maxSuc)
            Do Until currentSuc > maxSuc
                ' Each partial integral restarts at minSuc, so it runs a full Simpson integration
                ' per point rather than accumulating.
                qsimp_adsorp(minSuc, currentSuc, theta_lo, wc_s, wc_r, c, p1, p2, p3, p4, maxSuc)
                ' At the first point the integral from minSuc to minSuc is 0, so sngW = 1. At
                ' maxSuc the ratio is about 1, so sngW is about 0.
                sngW = 1 - (theta_lo / theta_hi)

                ' Rounding can push the ratio slightly above 1, and this clamp keeps the factor
                ' from going negative.
                If sngW < 0 Then sngW = 0

                Select Case aSoil.Adsorption.Model_Type
                    Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Linear
                        bank = sngKd * sngW * sngConcentration
                    Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Freundlich
                        ' Freundlich case: K = 2, sngW = 0.5, concentration 4 and N = 0.5 give 2 ×
                        ' 0.5 × 2 = 2.
                        bank = sngK * sngW * sngConcentration ^ sngN
                    Case SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Langmuir
                        bank = (sngAlpha * sngBeta * sngW * sngConcentration) / (1 + (sngAlpha * sngConcentration))
                End Select

                xValues.Add(currentSuc)
                yValues.Add(bank)
                nCounter += 1
                'So if current suction = maxsuc, then we are done
                If currentSuc = maxSuc Then
                    Exit Do
                End If
                If propLogPlot Then
                    currentSuc = Math.Exp(Math.Log(currentSuc) + sucStep)
                Else
                    currentSuc += sucStep
                End If

                If currentSuc > maxSuc Then
                    ' Same clamp-and-exit scheme as the concentration curve, so the final point is
                    ' exactly at p4.
                    currentSuc = maxSuc
                End If
            Loop
            Return xValues.Count
        End Function
        ''' <summary>
        ''' Integrates genu_adsorp from a to B into S. Each Simpson estimate is built as (4·T_new −
        ''' T_old)/3 from two successive trapezoid refinements.
        ''' </summary>
        Private Shared Sub qsimp_adsorp(ByVal a As Double, ByVal B As Double, ByRef S As Double, ByVal wcsat As Double, ByVal wcres As Double, ByVal c As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal hmax As Double)
            'This appears to be a simpson's rule integration
            Dim j As Integer
            Dim os As Double, ost As Double, st As Double

            ' The sentinels are so large in magnitude that the first pass cannot meet the
            ' tolerance test. At least two refinement levels are always combined.
            ost = -1.0E+30
            os = -1.0E+30
            ' At most 12 levels are tried, and the last one evaluates 2¹⁰ = 1024 midpoints. If
            ' none converges, S keeps the level-12 estimate.
            For j = 1 To 12
                ' st is passed ByRef and kept between calls because trapzd_adsorp refines its own
                ' previous value. The levels must therefore be requested in order 1, 2, 3 and so
                ' on.
                trapzd_adsorp(a, B, st, CDbl(j), wcsat, wcres, c, p1, p2, p3, p4, hmax)

                S = (4.0# * st - ost) / 3.0#
                ' Convergence is relative: the estimate stops when it changes by less than 1e-7 of
                ' the previous one.
                If (System.Math.Abs(S - os) < 0.0000001 * Math.Abs(os)) Then Exit Sub
                os = S
                ost = st
            Next

        End Sub
        ''' <summary>
        ''' Level 1 is the plain trapezoid over the two endpoints. Each later level adds the 2^(N−2)
        ''' midpoints between the existing nodes and averages them with the previous S, halving the
        ''' spacing.
        ''' </summary>
        Private Shared Sub trapzd_adsorp(ByVal a As Double, ByVal B As Double, ByRef S As Double, _
                                   ByVal N As Double, ByVal wcsat As Double, ByVal wcres As Double, ByVal c As Double, _
                                   ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal hmax As Double)
            'This appears to be using a trapezoidal rule integration
            Dim x As Double, tnm As Double, Del As Double, Sum As Double
            Dim it As Integer, j As Integer

            If N = 1.0# Then

                Dim au As Double = a
                Dim bu As Double = B
                ' When a equals B this gives 0, which is why the first point of the suction curve
                ' has a water factor of 1.
                S = 0.5 * (B - a) * (genu_adsorp(au, p1, p2, p3, p4, wcsat, wcres, c, hmax) + genu_adsorp(bu, p1, p2, p3, p4, wcsat, wcres, c, hmax))
            Else

                ' For example, N = 2 adds one point at (a+B)/2. N = 3 adds two points at a+Del/2
                ' and a+3·Del/2 with Del = (B−a)/2, which are the quarter points.
                it = (2 ^ (N - 2))
                tnm = CDbl(it)
                Del = (B - a) / tnm
                x = a + 0.5 * Del
                Sum = 0.0#

                For j = 1 To it
                    Sum = Sum + genu_adsorp(x, p1, p2, p3, p4, wcsat, wcres, c, hmax)
                    x = x + Del
                Next

                ' S must arrive holding the level N−1 result. Half of it plus half the new
                ' midpoint sum gives the level N trapezoid.
                S = 0.5 * (S + (B - a) * Sum / tnm)
            End If

        End Sub
        Private Shared Function genu_adsorp(ByVal fSuction As Double, ByVal a As Double, _
                       ByVal N As Double, ByVal m As Double, ByVal hr As Double, _
                       ByVal wcsat As Double, ByVal wcres As Double, ByVal c As Double, ByVal hmax As Double) As Double

            ' The relative saturation (genu_1·wcsat − wcres)/(wcsat − wcres) is divided by
            ' (X/fSuction)^c, where X = −0.1683·Surface_Tension(20) + 76.11. Surface_Tension(20)
            ' is about 7.27e-5, so X ≈ 76.11 and the divisor is about 1 when fSuction ≈ 76.11.
            ' wcsat must differ from wcres, and fSuction must be nonzero.
            Return ((GeneralCode.genu_1(fSuction, a, N, m, hr, hmax) * wcsat - wcres) / (wcsat - wcres)) / ((((-0.1683) * Surface_Tension(20) + 76.11) / fSuction) ^ c)
        End Function
        ''' <summary>
        ''' Linear in temperature, then scaled by 10⁻⁶. For example, Temp = 20 gives (−3.366 +
        ''' 76.11) × 10⁻⁶ = 7.2744e-5.
        ''' </summary>
        Friend Shared Function Surface_Tension(ByVal Temp As Double) As Double
            'This appears to calculate the surface tension of the fluid
            Return ((-0.1683) * Temp + 76.11) * (10 ^ -6) 'Dyne/cm, need this in SI units (kg/sec^2)
        End Function
#End Region


    End Class
End Namespace
