' Converts the diffusion enums to display names, saves and loads a soil's diffusion record and its
' laboratory suction/De points through DBController, and builds
' diffusion-coefficient-versus-suction series for a graph. Saving walks the Diffusion type's
' properties by reflection to build one REPLACE statement, which is either handed back to the
' caller (cloud mode) or executed at once. Loading reads the same columns back into the existing
' Diffusion object. Digi_Diffusion_Total picks a series by graph type and calls Digi_Diffu_Predict
' or Digi_Diffu. Both step suction across the range from SV5_Graph_Properties.Get_SuctionMinMax
' and refill lists that the caller owns.
Imports SYMENIA.SVSFEModels.Materials.SVFlux
Imports SYMENIA.View
Imports SYMENIA.RenleLor5
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
 Public Class DiffusionHelper
  ''' <summary>
  ''' Passed as the last argument of GeneralCode.genu_d in Digi_Diffu; no other member here reads
  ''' it.
  ''' </summary>
  Private Const CON_HR As Integer = 3000

#Region "Enum"
  ''' <summary>
  ''' Selects which single series Digi_Diffusion_Total adds to the graph template and data.
  ''' </summary>
  Public Enum DIFFUSION_GRAPH
   EXPERIMENTAL = 0
   LIM_PTF = 1
   MODIFIED_PELTATRA_FIT = 2
  End Enum
#End Region

#Region "SourceNames"
  ''' <summary>
  ''' Maps a drying source to its display label; any other value shows an error box and returns an
  ''' empty string.
  ''' </summary>
  Public Shared Function GetDryingSourceName(ByVal model As Diffusion.DRYING_SOURCE) As String
   Select Case model
    Case Diffusion.DRYING_SOURCE.EXPERMENTAL
     Return "Laboratory Data"
    Case Diffusion.DRYING_SOURCE.USER_INPUT
     Return "User Input"
    Case Diffusion.DRYING_SOURCE.LIM_AND_BARBOUR_PTF
     Return "Lim and Barbour PTF"
    Case Else
     MessageBox.Show(GlobalSettings.Language.Translate("WrongCaseValue--{param1}", model.ToString, Nothing, Nothing, Nothing, Nothing), "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Error)
     Return ""
   End Select
  End Function

  ''' <summary>
  ''' Maps a fitting type to its display label; any other value shows an error box and returns an
  ''' empty string.
  ''' </summary>
  Public Shared Function GetFittingTypeName(ByVal model As Diffusion.FITTING_TYPE) As String
   Select Case model
    Case Diffusion.FITTING_TYPE.DRYING
     Return "Drying Fit"
    Case Diffusion.FITTING_TYPE.WETTING
     Return "Wetting Fit"
    Case Else
     MessageBox.Show(GlobalSettings.Language.Translate("WrongCaseValue--{param1}", model.ToString, Nothing, Nothing, Nothing, Nothing), "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Error)
     Return ""
   End Select
  End Function
#End Region

#Region "Save load"
  ''' <summary>
  ''' Returns False when the soil or its Diffusion is Nothing, when any exception is raised, or when
  ''' DBModify fails. In cloud mode nothing is written and the SQL text comes back through
  ''' SqlOutput; otherwise SqlOutput is left unchanged.
  ''' </summary>
  Public Shared Function SaveOneDiffusionInDB(ByVal aSoil As OneSoil, ByRef SqlOutput As String, ByVal isSVCloud As Boolean) As Boolean
   If aSoil Is Nothing OrElse aSoil.Diffusion Is Nothing Then Return False
   Dim sqlComm As String = ""
   Dim sqlCols As String = ""
   Dim sqlVals As String = ""
   Dim sqlHead As String = "SV5_Diffusion"
   Dim diffusiontime As String = ""

   Dim values As New Dictionary(Of String, String)
   Try
    ' Convert soil properties into string and put all properties into values
    Dim properties As Reflection.PropertyInfo() = GetType(Diffusion).GetProperties
    Dim aproperty As Reflection.PropertyInfo
    For Each aproperty In properties
     'Need to make sure the type is a GUID type
     If aproperty.PropertyType.Equals(GetType(Guid)) Then
      values.Add(aproperty.Name, SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(aproperty.GetValue(aSoil.Diffusion), isSVCloud))
     ElseIf aproperty.PropertyType.Equals(GetType(Double)) Then
      values.Add(aproperty.Name, SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(CDbl(aproperty.GetValue(aSoil.Diffusion))))
     ElseIf aproperty.PropertyType.Equals(GetType(Date)) Then
      Dim testDateTime As Date = CDate(aproperty.GetValue(aSoil.Diffusion))
      ' Only the date part is kept, so the time of day is lost when the record is saved.
      diffusiontime = testDateTime.ToString("yyyy-MM-dd")
      values.Add(aproperty.Name, "'" & diffusiontime & "'")
     ElseIf aproperty.PropertyType.Equals(GetType(String)) Then
      ' Calling ToString on a Nothing string property raises an exception, and the Catch then
      ' turns it into a False result.
      values.Add(aproperty.Name, "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aproperty.GetValue(aSoil.Diffusion).ToString) & "'")
     ElseIf aproperty.PropertyType.Equals(GetType(Boolean)) Then
      ' The Boolean and enum properties are stored as their integer values, which
      ' LoadOneDiffusionFromDB casts back.
      values.Add(aproperty.Name, CType(aproperty.GetValue(aSoil.Diffusion), Integer).ToString)
     ElseIf aproperty.PropertyType.Equals(GetType(Diffusion.DRYING_SOURCE)) Then
      values.Add(aproperty.Name, CType(aproperty.GetValue(aSoil.Diffusion), Integer).ToString)
     ElseIf aproperty.PropertyType.Equals(GetType(SWCC.SWCC_METHOD)) Then
      values.Add(aproperty.Name, CType(aproperty.GetValue(aSoil.Diffusion), Integer).ToString)
     End If
    Next

    ' Generate REPLACE sql command
    sqlComm = "REPLACE INTO " & sqlHead & " ("
    Dim v As KeyValuePair(Of String, String)
    ' The column "add" is bracketed so it can be used as a column name.
    For Each v In values
     sqlCols = sqlCols & If(v.Key = "add", "[add]", v.Key) & ","
     sqlVals = sqlVals & v.Value & ","
    Next
    ' Columns and values come from the same loop, so they stay aligned; Substring drops each
    ' trailing comma. With entries Cf→x and Ds→y the text is "REPLACE INTO SV5_Diffusion (Cf,Ds)
    ' VALUES (x,y);". An empty dictionary would make Substring throw, which gives False.
    sqlComm = sqlComm & sqlCols.Substring(0, sqlCols.Length - 1) & ") VALUES (" & sqlVals.Substring(0, sqlVals.Length - 1) & ");"

    If sqlComm <> "" Then
     ' Cloud mode only hands the statement back; the caller is responsible for running it.
     If isSVCloud Then
      SqlOutput = sqlComm
      Return True
     Else
      If DBController.Instance.DBModify(sqlComm) Then
       Return True
      End If
     End If
    End If
    Return False
   Catch ex As Exception
    Return False
   End Try
  End Function

  ''' <summary>
  ''' Fills the soil's existing Diffusion object in place and never creates one. The values are
  ''' applied only when exactly one row comes back, so zero or several rows leave the object
  ''' unchanged. Exceptions are swallowed, so a bad column partway through leaves the earlier fields
  ''' already assigned.
  ''' </summary>
  Public Shared Sub LoadOneDiffusionFromDB(ByVal oneSoil As OneSoil)
   If oneSoil Is Nothing OrElse oneSoil.Diffusion Is Nothing Then Return
   Try
    ' Load Diffusion from SV5_Diffusion
    Dim theData As DataTable = DBController.Instance.GetOneDiffusion(oneSoil.SoilGUID)
    If theData Is Nothing Then Return

    If theData.Rows.Count = 1 Then
     oneSoil.Diffusion.Diffusion_Test_Method = DBController.convertDBString(theData.Rows(0)("Diffusion_Test_Method"))
     oneSoil.Diffusion.Diffusion_Technician = DBController.convertDBString(theData.Rows(0)("Diffusion_Technician"))
     oneSoil.Diffusion.Diffusion_Lab_Notes = DBController.convertDBString(theData.Rows(0)("Diffusion_Lab_Notes"))
     oneSoil.Diffusion.Diffusion_Test_Date = DBController.convertDBDate(theData.Rows(0)("Diffusion_Test_Date"))

     oneSoil.Diffusion.Diffusion_Specimen_ID = DBController.convertDBString(theData.Rows(0)("Diffusion_Specimen_ID"))
     ' The integer stored by SaveOneDiffusionInDB is cast back to the enum; the value is not
     ' range-checked.
     oneSoil.Diffusion.Diffusion_Fit_Type = CType(DBController.convertDBInteger(theData.Rows(0)("Diffusion_Fit_Type")), SWCC.SWCC_METHOD)
     oneSoil.Diffusion.Diffusion_Parameter = DBController.convertDBDouble(theData.Rows(0)("Diffusion_Parameter"))
     oneSoil.Diffusion.Cf = DBController.convertDBDouble(theData.Rows(0)("Cf"))
     oneSoil.Diffusion.Ds = DBController.convertDBDouble(theData.Rows(0)("Ds"))
     oneSoil.Diffusion.Diffusion_Test = DBController.convertDBBoolean(theData.Rows(0)("Diffusion_Test"))
     oneSoil.Diffusion.Diffusion_Predicted = DBController.convertDBBoolean(theData.Rows(0)("Diffusion_Predicted"))
     oneSoil.Diffusion.Diffusion_Error = DBController.convertDBDouble(theData.Rows(0)("Diffusion_Error"))
     oneSoil.Diffusion.add = DBController.convertDBDouble(theData.Rows(0)("add"))
     oneSoil.Diffusion.ndd = DBController.convertDBDouble(theData.Rows(0)("ndd"))
     oneSoil.Diffusion.mdd = DBController.convertDBDouble(theData.Rows(0)("mdd"))
     oneSoil.Diffusion.Diffusion_Drying_Fit = DBController.convertDBBoolean(theData.Rows(0)("Diffusion_Drying_Fit"))
     oneSoil.Diffusion.Diffusion_Drying_Source = CType(DBController.convertDBInteger(theData.Rows(0)("Diffusion_Drying_Source")), Diffusion.DRYING_SOURCE)
     oneSoil.Diffusion.Diffusion_Drying_Fit_Error = DBController.convertDBDouble(theData.Rows(0)("Diffusion_Drying_Fit_Error"))
     oneSoil.Diffusion.adw = DBController.convertDBDouble(theData.Rows(0)("adw"))
     oneSoil.Diffusion.ndw = DBController.convertDBDouble(theData.Rows(0)("ndw"))
     oneSoil.Diffusion.mdw = DBController.convertDBDouble(theData.Rows(0)("mdw"))
     oneSoil.Diffusion.Diffusion_Wetting_Fit = DBController.convertDBBoolean(theData.Rows(0)("Diffusion_Wetting_Fit"))
     oneSoil.Diffusion.Diffusion_Wetting_Fit_Error = DBController.convertDBDouble(theData.Rows(0)("Diffusion_Wetting_Fit_Error"))
    End If
   Catch ex As Exception
   End Try
  End Sub

  ''' <summary>
  ''' Creates any missing containers, then replaces both lists with the database rows, paired by
  ''' index. The lists are cleared before the query, so a Nothing table leaves them empty and
  ''' returns False. Zero rows also leaves them empty but returns True.
  ''' </summary>
  Public Shared Function GetDiffusionLabData(ByVal aSoil As OneSoil) As Boolean
   If aSoil.SoilData Is Nothing Then aSoil.SoilData = New Soil_Data
   If aSoil.SoilData.difeSuction Is Nothing Then aSoil.SoilData.difeSuction = New List(Of Double)
   If aSoil.SoilData.difeDe Is Nothing Then aSoil.SoilData.difeDe = New List(Of Double)

   aSoil.SoilData.difeSuction.Clear()
   aSoil.SoilData.difeDe.Clear()
   Dim theData As DataTable = DBController.Instance.GetDiffusionLabData(aSoil.SoilGUID)
   If theData IsNot Nothing AndAlso theData.Rows.Count > 0 Then
    For i As Integer = 0 To theData.Rows.Count - 1
     aSoil.SoilData.difeSuction.Add(DBController.convertDBDouble(theData.Rows(i)("difeSuction")))
     aSoil.SoilData.difeDe.Add(DBController.convertDBDouble(theData.Rows(i)("difeDe")))
    Next
   End If

   Return theData IsNot Nothing
  End Function

  ''' <summary>
  ''' Deletes the stored lab points before inserting, so a failed insert leaves the soil with no lab
  ''' data in the database. When the suction list is empty, the delete alone is the result and True
  ''' is returned. Only difeSuction's count is checked.
  ''' </summary>
  Public Shared Function InsertDiffusionLabDataIntoDB(ByVal aSoil As OneSoil) As Boolean
   If aSoil Is Nothing Then Return False
   If aSoil.SoilData Is Nothing Then Return False
   If aSoil.SoilData.difeSuction Is Nothing OrElse aSoil.SoilData.difeDe Is Nothing Then Return False

   If DBController.Instance.DeleteDiffusionLabData(aSoil.SoilGUID) = False Then
    Return False
   End If

   If aSoil.SoilData.difeSuction.Count = 0 Then Return True

   Return DBController.Instance.InsertDiffusionLabData(aSoil)
  End Function
#End Region

#Region "Calculator"
  ''' <summary>
  ''' Builds a De curve from an SWCC fit. p1 to p4 are the SWCC parameters, and pfit, Cffit and
  ''' Dsfit are the diffusion parameters. Both lists are cleared and refilled in suction order, and
  ''' the return value is the number of points.
  ''' </summary>
  Public Shared Function Digi_Diffu_Predict(ByVal aSoil As OneSoil, ByVal Theta_S As Double, ByVal Theta_r As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal p4 As Double, ByVal pfit As Double, ByVal Cffit As Double, ByVal Dsfit As Double, ByVal swccMethod As SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD, ByVal xValues As List(Of Double), ByVal yValues As List(Of Double)) As Integer
   Dim nc As Double
   Dim ik As Integer
   Dim suc_res As Double
   Dim suction As Double
   Dim suctionStep As Double
   Dim nc_plot As Double
   Dim nc_min As Double
   Dim nc_max As Double
   Dim nc_num As Integer
   Dim m1 As Boolean
   Dim nc_index As Integer

   'This function will digitally determine the diffusion coefficients at 1 - 1000000 kPa of suction
   SV5_Graph_Properties.Get_SuctionMinMax(aSoil.SoilUnit, nc_min, nc_max, m1, nc_num)
   If m1 Then 'log scale
    ' On log scale each step multiplies suction by a fixed ratio. For example, nc_min = 1, nc_max
    ' = 1000000 and nc_num = 6 give a step of ln(10^6)/6, so the suction runs 1, 10, 100 and so on
    ' up to 1000000.
    suctionStep = (System.Math.Log(nc_max) - System.Math.Log(nc_min)) / nc_num
   Else
    suctionStep = (nc_max - nc_min) / nc_num
   End If

   suction = nc_min
   ik = 1
   nc_index = 1
   xValues.Clear()
   yValues.Clear()
   ' The loop ends once suction passes nc_max or after 999 points, because ik starts at 1.
   Do While suction <= nc_max And ik < 1000 'predict the VWC for any suction of between 1 to 1000.000 kPa
    ' Only for PeltatraAndXing does the value chosen here survive; for every other method the Else
    ' branch below overwrites suc_res with the current suction. An unsupported method shows the
    ' message on each pass but still produces a point.
    Select Case swccMethod
     Case SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
      suc_res = p4
     Case SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchten
      suc_res = p4
     Case SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.vanGenuchtenAndMualem
      suc_res = p3
     Case SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Burdine
      suc_res = p3
     Case SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Gardner
      suc_res = p3
     Case SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.GitiranaAndPeltatra, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraBimodal, SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.Linear
      ' genu reads these curves whole; suc_res follows the suction below.
     Case Else
      MessageBox.Show("Not support selected SWCC Fitting method.")
    End Select
    ' For Peltatra and Xing, the first point past the residual suction p4 is moved back onto p4,
    ' and the stepping continues from there. After that, nc_index is 0, so every later point keeps
    ' its own suction but is evaluated at p4. This holds the water content, and so dc, flat beyond
    ' residual suction.
    If suction > suc_res And swccMethod = SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing Then
     If nc_index = 1 Then 'once we find the residual suction
      suction = suc_res
     End If
     suc_res = suc_res
     nc_index = 0
    Else
     suc_res = suction
    End If

    ' The genu result is scaled by Theta_S to give nc, which is normalised next.
    nc = GeneralCode.genu(suc_res, p1, p2, p3, p4, nc_max, swccMethod, aSoil) * Theta_S 'changed total suction to matric suction

    ' The normalisation needs a positive saturated and a non-negative residual water content
    ' (0 for the fits other than Peltatra and Xing). Otherwise nc_plot keeps its earlier value.
    If Theta_S > 0 And Theta_r >= 0 Then
     ' Example: with Theta_S 0.4, Theta_r 0.05 and nc 0.225, nc_plot = 0.175/0.35 = 0.5. Abs keeps
     ' the value positive if nc falls below Theta_r. If the check fails on the first point,
     ' nc_plot is 0 and dc equals Cffit*Dsfit.
     nc_plot = Math.Abs((nc - Theta_r) / (Theta_S - Theta_r))
    End If

    'get diffusion coefficient
    Dim dc As Double
    ' With nc_plot 1, dc equals Dsfit, and with nc_plot 0 it equals Cffit*Dsfit. Example: nc_plot
    ' 0.5, pfit 2, Cffit 0.1 and Dsfit 2 give (0.25 + 0.05) * 2 = 0.6.
    dc = (nc_plot ^ pfit + (1 - nc_plot) * Cffit) * Dsfit  'p1t, cf, ds values from the diffusion coefficients interface

    xValues.Add(suction)
    yValues.Add(dc)

    ik = ik + 1
    ' After suction is clamped to 1000000, that point is added once and the loop stops.
    If suction = 1000000 Then Exit Do
    ' Log(0) is negative infinity, and Exp of it stays 0, so from zero suction a linear step is
    ' used to move off zero.
    If m1 And Not suction = 0 Then
     suction = Math.Exp(Math.Log(suction) + suctionStep)
    Else
     suction = suction + suctionStep
    End If
    ' Caps suction at 1000000, so the last point lands exactly on that value when nc_max is at
    ' least that large.
    If suction > 1000000 Then suction = 1000000
   Loop
   Return xValues.Count
  End Function

  ''' <summary>
  ''' Uses the same suction stepping as Digi_Diffu_Predict, but each y value is genu_d of the
  ''' suction with p1, p2, p3 and CON_HR, multiplied by Theta_S. The lists are cleared and refilled,
  ''' and the point count is returned.
  ''' </summary>
  Public Shared Function Digi_Diffu(ByVal aSoil As OneSoil, ByVal Theta_S As Double, ByVal p1 As Double, ByVal p2 As Double, ByVal p3 As Double, ByVal xValues As List(Of Double), ByVal yValues As List(Of Double)) As Integer
   Dim nc As Double
   Dim ik As Integer
   Dim suction As Double
   Dim suctionStep As Double
   Dim nc_min As Double
   Dim nc_max As Double
   Dim nc_num As Integer
   Dim m1 As Boolean

   'This function will digitally determine the diffusion coefficients at 1 - 1000000 kPa of suction
   SV5_Graph_Properties.Get_SuctionMinMax(aSoil.SoilUnit, nc_min, nc_max, m1, nc_num)
   If m1 Then 'log scale
    suctionStep = (System.Math.Log(nc_max) - System.Math.Log(nc_min)) / nc_num
   Else
    suctionStep = (nc_max - nc_min) / nc_num
   End If

   suction = nc_min
   ik = 1
   xValues.Clear()
   yValues.Clear()
   Do While suction <= nc_max And ik < 1000 'predict the VWC for any suction of between 1 to 1000.000 kPa
    ' On the MODIFIED_PELTATRA_FIT path the Theta_S argument carries Ds, so this product is the
    ' genu_d result times Ds.
    nc = GeneralCode.genu_d(suction, p1, p2, p3, CON_HR) * Theta_S 'changed total suction to matric suction
    xValues.Add(suction)
    yValues.Add(nc)

    ik = ik + 1
    If suction = 1000000 Then Exit Do
    If m1 Then
     suction = Math.Exp(Math.Log(suction) + suctionStep)
    Else
     suction = suction + suctionStep
    End If
    If suction > 1000000 Then suction = 1000000
   Loop
   Return xValues.Count
  End Function

  ''' <summary>
  ''' Adds one series definition, one label and one data series for the chosen graph type, or
  ''' returns without adding anything when the inputs fail validation. A Nothing data object is
  ''' replaced by a fresh one that exists only inside this call.
  ''' </summary>
  Public Shared Sub Digi_Diffusion_Total(ByVal aSoil As OneSoil, ByVal theData As SYMENIAGraphDataD, ByVal theTemplate As SYMENIA.View.SYMENIAGraphTemplate, ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal GraphType As DIFFUSION_GRAPH)
   Dim c1 As Double
   Dim c2 As Double
   Dim hr As Double
   Dim suc_res As Double
   Dim p1 As Double
   Dim p2 As Double
   Dim p3 As Double
   Dim Theta_S As Double
   Dim Theta_r As Double

   Dim arrX As New List(Of Double)
   Dim arrY As New List(Of Double)

   ' The template lookup runs before the soil check, so theModel must be non-Nothing whenever
   ' theTemplate is Nothing.
   If theTemplate Is Nothing Then theTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(GRAPHTEMPLATES.GRAPHTYPE_DIFFUSION)
   If theData Is Nothing Then theData = New SYMENIAGraphDataD

   If aSoil Is Nothing OrElse aSoil.Diffusion Is Nothing Then Return

   Select Case GraphType
    Case DIFFUSION_GRAPH.EXPERIMENTAL
     If aSoil.SoilData Is Nothing OrElse aSoil.SoilData.difeSuction Is Nothing OrElse aSoil.SoilData.difeDe Is Nothing Then Return
     ' Add the De vs. matric suction data
     arrX.AddRange(aSoil.SoilData.difeSuction)
     arrY.AddRange(aSoil.SoilData.difeDe)
     ' The sort reorders the copies in arrX and arrY only; AddRange copied the doubles, so
     ' aSoil.SoilData keeps its stored order.
     Algorithms.Bubble_Sort_Ascending_ForDoubleList(arrX.Count, arrY, arrX)
     theTemplate.AddSeriesDefinition(GRAPH_PARAMETER.ColorDiffusion, GRAPH_PARAMETER.SymbolSizeDiffusion, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
     theTemplate.AddSeriesLabel("Experimental", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
     theData.AddASeries(arrX, arrY)
    Case DIFFUSION_GRAPH.LIM_PTF
     ' A failed volume-mass check, or an invalid Ds, Diffusion_Parameter or Cf, ends the call with
     ' no series added.
     If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) = False OrElse aSoil.Diffusion Is Nothing OrElse
      Validator.IsValidDouble(aSoil.Diffusion.Ds) = False OrElse Validator.IsValidDouble(aSoil.Diffusion.Diffusion_Parameter) = False OrElse Validator.IsValidDouble(aSoil.Diffusion.Cf) = False Then Return
     ' c1, c2, hr and suc_res go through Find_Param and are then forwarded as p1 to p4 of
     ' Digi_Diffu_Predict; a False result ends the call with no series.
     If Not GeneralCode.Find_Param(aSoil.Diffusion.Diffusion_Fit_Type, aSoil, -1, False, c1, c2, hr, suc_res, -1, -1, -1, -1, 0, 0, 0, 0, 0) Then Return
     If aSoil.Diffusion.Diffusion_Fit_Type = SYMENIA.SVSFEModels.Materials.SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing Then
      ' Only Peltatra and Xing uses a residual water content. Other fits normalise against zero.
      Theta_r = aSoil.SeepSoilFX.Residual_VWC
     Else
      Theta_r = 0
     End If
     Theta_S = aSoil.SoilSettings_General.satVWC
     p1 = aSoil.Diffusion.Diffusion_Parameter
     p2 = aSoil.Diffusion.Cf
     p3 = aSoil.Diffusion.Ds
     ' Diffusion_Parameter becomes pfit, Cf becomes Cffit and Ds becomes Dsfit in
     ' Digi_Diffu_Predict; the returned point count is not used.
     Digi_Diffu_Predict(aSoil, Theta_S, Theta_r, c1, c2, hr, suc_res, p1, p2, p3, aSoil.Diffusion.Diffusion_Fit_Type, arrX, arrY)
     ' Add the De vs. matric suction data
     theTemplate.AddSeriesDefinition(GRAPH_PARAMETER.ColorDiffusion, GRAPH_PARAMETER.LineWidthDiffusion, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
     theTemplate.AddSeriesLabel("Lim and Barbour PTF", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
     theData.AddASeries(arrX, arrY)
    Case DIFFUSION_GRAPH.MODIFIED_PELTATRA_FIT
     If aSoil.Diffusion Is Nothing Then
      Return
     Else
      If Validator.IsValidDouble(aSoil.Diffusion.Ds) = False OrElse Validator.IsValidDouble(aSoil.Diffusion.add) = False OrElse
       Validator.IsValidDouble(aSoil.Diffusion.ndd) = False OrElse Validator.IsValidDouble(aSoil.Diffusion.mdd) = False Then Return
     End If
     ' Here Ds fills the Theta_S slot of Digi_Diffu, and add, ndd and mdd fill p1 to p3, with c1,
     ' c2 and hr reused as carriers.
     p1 = aSoil.Diffusion.Ds
     c1 = aSoil.Diffusion.add
     c2 = aSoil.Diffusion.ndd
     hr = aSoil.Diffusion.mdd
     Digi_Diffu(aSoil, p1, c1, c2, hr, arrX, arrY)
     ' Add the De vs. matric suction data
     theTemplate.AddSeriesDefinition(GRAPH_PARAMETER.ColorDiffusion, GRAPH_PARAMETER.LineWidthDiffusion, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
     theTemplate.AddSeriesLabel("Modified Peltatra Drying Fit", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
     theData.AddASeries(arrX, arrY)
   End Select
  End Sub
#End Region

 End Class
End Namespace
