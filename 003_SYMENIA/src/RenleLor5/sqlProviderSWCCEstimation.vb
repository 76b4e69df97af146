' Builds SQL text for one soil's SWCC data. The UPDATE statements store each estimation method's
' results in SV5_SWCC, a single SELECT reads back the whole row, and further statements read,
' delete, insert and count the lab test points in SV5_SWCC_Tempe. One statement also writes a
' REPLACE into SV5_Permeability_k. Every statement keys on SoilGUID formatted by ConvertGUIDToSql.
' getSWCC and countSWCCPoint always pass False as its cloud flag, while the others forward
' isSVCloud. Each estimation update writes its own prefixed columns, so they can run in any order.
' Lab points are added one row per insert call; DeleteSWCCLabDataSet clears all of a soil's
' points, and getSWCCLabData returns them sorted by suction.
Option Strict Off
Imports SYMENIA.SearchUtilities
Imports System.Data.SQLite
Imports SYMENIA.SVSFEModels.Materials

Namespace RenleLor5
Partial Public Class SQLprovider
    ''' <summary>
    ''' SQL Update Estimation Peltatra and Wong parameter
    ''' </summary>
    ''' <param name="FW"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationFW(ByVal FW As SVFlux.SWCCEstimation.SWCC_ESTIMATION_FW, _
                                       ByVal sGUID As Guid, _
                                       ByVal isSVCloud As Boolean) As String
        ' Writes only the Peltatra PTF estimation columns of this soil's SV5_SWCC row, so the
        ' curve-fit columns set by the UpdateSWCC statements stay as they are. No row changes if
        ' none carries this SoilGUID. Packing_Porosity is saved with this estimate, not with a
        ' fit.
        Return "UPDATE SV5_SWCC SET " & _
        "Peltatra_PTF_Predict = " & CInt(FW.Peltatra_PTF_Predict) & "," & _
        "Peltatra_PTF_Source = " & FW.Peltatra_PTF_Source & "," & _
        "Packing_Porosity = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FW.Packing_Porosity) & "," & _
        "Peltatra_PTF_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FW.Peltatra_PTF_Error) & "," & _
        "Peltatra_PTF_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FW.Peltatra_PTF_AEV) & "," & _
        "Peltatra_PTF_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FW.Peltatra_PTF_Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update Estimation Gupta and Larson parameter
    ''' </summary>
    ''' <param name="GL"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationGL(ByVal GL As SVFlux.SWCCEstimation.SWCC_ESTIMATION_GL, _
                                       ByVal sGUID As Guid, _
                                       ByVal isSVCloud As Boolean) As String
        ' Gupta writes only two columns, the prediction flag (converted with CInt like the fit
        ' flags) and the error. It has no AEV, slope or parameter columns, here or in getSWCC.
        Return "UPDATE SV5_SWCC SET " & _
        "Gupta_Predicted = " & CInt(GL.Gupta_Predicted) & "," & _
        "Gupta_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GL.Gupta_Error) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQl update Estimation Arya and Paris parameter
    ''' </summary>
    ''' <param name="AP"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationAP(ByVal AP As SVFlux.SWCCEstimation.SWCC_ESTIMATION_AP, _
                                       ByVal sGUID As Guid, _
                                       ByVal isSVCloud As Boolean) As String
        ' Stores the Arya prediction flag, its alpha and the three fit statistics shared by most
        ' methods: error, AEV and maximum slope. No residual water content is written for this
        ' method.
        Return "UPDATE SV5_SWCC SET " & _
        "Arya_Predicted = " & CInt(AP.Arya_Predicted) & "," & _
        "Arya_Alpha = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(AP.Arya_Alpha) & "," & _
        "Arya_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(AP.Arya_Error) & "," & _
        "Arya_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(AP.Arya_AEV) & "," & _
        "Arya_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(AP.Arya_Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update Estimation Scheinost parameter
    ''' </summary>
    ''' <param name="S"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationS(ByVal S As SVFlux.SWCCEstimation.SWCC_ESTIMATION_S, _
                                       ByVal sGUID As Guid, _
                                       ByVal isSVCloud As Boolean) As String
        ' Scheinost yields van Genuchten-style parameters, but they go into Scheinost_avg,
        ' Scheinost_nvg and Scheinost_mvg, not the avg, nvg and mvg written by UpdateSWCCVG.
        ' Running this estimate therefore never overwrites a curve fit, and the reverse holds too.
        ' A residual water content is stored alongside them.
        Return "UPDATE SV5_SWCC SET " & _
        "Scheinost_Predicted = " & CInt(S.Scheinost_Predicted) & "," & _
        "Scheinost_avg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_avg) & "," & _
        "Scheinost_nvg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_nvg) & "," & _
        "Scheinost_mvg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_mvg) & "," & _
        "Scheinost_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_Residual_WC) & "," & _
        "Scheinost_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_Error) & "," & _
        "Scheinost_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_AEV) & "," & _
        "Scheinost_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(S.Scheinost_Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update Estimation Rawls parameter 
    ''' </summary>
    ''' <param name="R"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationR(ByVal R As SVFlux.SWCCEstimation.SWCC_ESTIMATION_R, _
                                  ByVal sGUID As Guid, _
                                  ByVal isSVCloud As Boolean) As String
        ' Rawls results are stored as a bubbling pressure and a lambda, plus error, AEV and
        ' maximum slope. Each double passes through ConvertDoubleToString, so all numbers in the
        ' statement share one text format.
        Return "UPDATE SV5_SWCC SET " & _
        "Rawls_Predicted = " & CInt(R.Rawls_Predicted) & "," & _
        "Rawls_Bubbling_Press = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(R.Rawls_Bubbling_Press) & "," & _
        "Rawls_Lambda = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(R.Rawls_Lambda) & "," & _
        "Rawls_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(R.Rawls_Error) & "," & _
        "Rawls_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(R.Rawls_AEV) & "," & _
        "Rawls_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(R.Rawls_Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update Estimation Vereecken parameter
    ''' </summary>
    ''' <param name="V"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationV(ByVal V As SVFlux.SWCCEstimation.SWCC_ESTIMATION_V, _
                                  ByVal sGUID As Guid, _
                                  ByVal isSVCloud As Boolean) As String
        ' This has the same layout as the Scheinost statement but with the Vereecken_ prefix. Its
        ' own avg, nvg, mvg and residual columns keep it apart from both the fitted van Genuchten
        ' parameters and the Scheinost estimate.
        Return "UPDATE SV5_SWCC SET " & _
        "Vereecken_Predicted = " & CInt(V.Vereecken_Predicted) & "," & _
        "Vereecken_avg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_avg) & "," & _
        "Vereecken_nvg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_nvg) & "," & _
        "Vereecken_mvg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_mvg) & "," & _
        "Vereecken_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_Residual_WC) & "," & _
        "Vereecken_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_Error) & "," & _
        "Vereecken_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_AEV) & "," & _
        "Vereecken_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(V.Vereecken_Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update Estimation Tyler and Wheatcraft parameter
    ''' </summary>
    ''' <param name="T"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationT(ByVal T As SVFlux.SWCCEstimation.SWCC_ESTIMATION_T, _
                                  ByVal sGUID As Guid, _
                                  ByVal isSVCloud As Boolean) As String
        ' Tyler stores one alpha parameter with error, AEV and maximum slope, matching the column
        ' pattern of the Arya statement under its own prefix.
        Return "UPDATE SV5_SWCC SET " & _
        "Tyler_Predicted = " & CInt(T.Tyler_Predicted) & "," & _
        "Tyler_Alpha = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(T.Tyler_Alpha) & "," & _
        "Tyler_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(T.Tyler_Error) & "," & _
        "Tyler_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(T.Tyler_AEV) & "," & _
        "Tyler_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(T.Tyler_Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update Estimation Aubetin parameter
    ''' </summary>
    ''' <param name="A"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCEstimationA(ByVal A As SVFlux.SWCCEstimation.SWCC_ESTIMATION_A, _
                                  ByVal sGUID As Guid, _
                                  ByVal isSVCloud As Boolean) As String
        ' Aubertin_Method is joined with its default string conversion and no quoting, like the
        ' Source members of the fit statements, so its text becomes the SQL value as is. In
        ' getSWCC this column is read after the F2P columns, not beside the other Aubertin
        ' columns.
        Return "UPDATE SV5_SWCC SET " & _
        "Aubertin_Predicted = " & CInt(A.Aubertin_Predicted) & "," & _
        "Aubertin_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(A.Aubertin_Error) & "," & _
        "Aubertin_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(A.Aubertin_AEV) & "," & _
        "Aubertin_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(A.Aubertin_Max_Slope) & "," & _
        "Aubertin_Method = " & A.Aubertin_Method & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL search SWCC
    ''' </summary>
    ''' <param name="sGUID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getSWCC(ByVal sGUID As Guid) As String
        ' Returns every stored fit and estimate of one soil as a single row, with the columns in
        ' this order. This function takes no isSVCloud and always passes False, so the GUID is
        ' always formatted the non-cloud way. Some columns read here (Peltatra_, Zapata_, F2P_,
        ' LargeVolumeChange and the test details) are not written by these statements. If no row
        ' matches, the result is empty, not a row of nulls. Keep names and order in step with
        ' whatever reads the result, because an added or moved column shifts every later position.
        Return "SELECT " & _
            " s.[SWCC_Test_Method]" & _
            ",s.[SWCC_Technician]" & _
            ",s.[SWCC_Lab_Name]" & _
            ",s.[SWCC_Lab_Location]" & _
            ",s.[SWCC_Lab_Notes]" & _
            ",s.[SWCC_Test_Date]" & _
            ",s.[SWCC_Method]" & _
            ",s.[Water_Content_Type]" & _
            ",s.[Peltatra_SWCC_Fit]" & _
            ",s.[Peltatra_Source]" & _
            ",s.[Peltatra_Error]" & _
            ",s.[Peltatra_Residual_WC]" & _
            ",s.[Peltatra_AEV]" & _
            ",s.[Peltatra_Max_Slope]" & _
            ",s.[Wilting_Point]" & _
            ",s.[af]" & _
            ",s.[nf]" & _
            ",s.[mf]" & _
            ",s.[hr]" & _
            ",s.[Zapata_Grainsize]" & _
            ",s.[Zapata_wPI]" & _
            ",s.[Zapata_D60]" & _
            ",s.[Peltatra_Bimodal_Fit]" & _
            ",s.[Peltatra_Bimodal_Source]" & _
            ",s.[Peltatra_Bimodal_Err]" & _
            ",s.[Peltatra_Bimodal_Spl]" & _
            ",s.[afb]" & _
            ",s.[nfb]" & _
            ",s.[mfb]" & _
            ",s.[jfb]" & _
            ",s.[kfb]" & _
            ",s.[lfb]" & _
            ",s.[Genuchten_SWCC_Fit]" & _
            ",s.[Genuchten_Source]" & _
            ",s.[Genuchten_Error]" & _
            ",s.[Genuchten_Residual_WC]" & _
            ",s.[Genuchten_AEV]" & _
            ",s.[Genuchten_Max_Slope]" & _
            ",s.[avg]" & _
            ",s.[nvg]" & _
            ",s.[mvg]" & _
            ",s.[Burdine_SWCC_Fit]" & _
            ",s.[Burdine_Error]" & _
            ",s.[Burdine_Residual_WC]" & _
            ",s.[Burdine_AEV]" & _
            ",s.[Burdine_Max_Slope]" & _
            ",s.[ab]" & _
            ",s.[nb]" & _
            ",s.[Mualem_SWCC_Fit]" & _
            ",s.[Mualem_Error]" & _
            ",s.[Mualem_Residual_WC]" & _
            ",s.[Mualem_AEV]" & _
            ",s.[Mualem_Max_Slope]" & _
            ",s.[am]" & _
            ",s.[nm]" & _
            ",s.[Gardner_SWCC_Fit]" & _
            ",s.[Gardner_Error]" & _
            ",s.[Gardner_Residual_WC]" & _
            ",s.[Gardner_AEV]" & _
            ",s.[Gardner_Max_Slope]" & _
            ",s.[ag]" & _
            ",s.[ng]" & _
            ",s.[Brooks_SWCC_Fit]" & _
            ",s.[Brooks_Source]" & _
            ",s.[Brooks_Error]" & _
            ",s.[Brooks_Residual_WC]" & _
            ",s.[Brooks_AEV]" & _
            ",s.[Brooks_Max_Slope]" & _
            ",s.[ac]" & _
            ",s.[nc]" & _
            ",s.[Gitirana_Peltatra_SWCC_Fit]" & _
            ",s.[Gitirana_Peltatra_Error]" & _
            ",s.[Gitirana_Peltatra_Residual_WC]" & _
            ",s.[Gitirana_Peltatra_AEV]" & _
            ",s.[Gitirana_Peltatra_Max_Slope]" & _
            ",s.[Gitirana_Peltatra_Source]" & _
            ",s.[Yb]" & _
            ",s.[Yres]" & _
            ",s.[Sres]" & _
            ",s.[agg]" & _
            ",s.[Peltatra_PTF_Predict]" & _
            ",s.[Peltatra_PTF_Source]" & _
            ",s.[Packing_Porosity]" & _
            ",s.[Peltatra_PTF_Error]" & _
            ",s.[Peltatra_PTF_AEV]" & _
            ",s.[Peltatra_PTF_Max_Slope]" & _
            ",s.[Gupta_Predicted]" & _
            ",s.[Gupta_Error]" & _
            ",s.[Arya_Predicted]" & _
            ",s.[Arya_Alpha]" & _
            ",s.[Arya_Error]" & _
            ",s.[Arya_AEV]" & _
            ",s.[Arya_Max_Slope]" & _
            ",s.[Scheinost_Predicted]" & _
            ",s.[Scheinost_avg]" & _
            ",s.[Scheinost_nvg]" & _
            ",s.[Scheinost_mvg]" & _
            ",s.[Scheinost_Residual_WC]" & _
            ",s.[Scheinost_Error]" & _
            ",s.[Scheinost_AEV]" & _
            ",s.[Scheinost_Max_Slope]" & _
            ",s.[Rawls_Predicted]" & _
            ",s.[Rawls_Bubbling_Press]" & _
            ",s.[Rawls_Lambda]" & _
            ",s.[Rawls_Error]" & _
            ",s.[Rawls_AEV]" & _
            ",s.[Rawls_Max_Slope]" & _
            ",s.[Vereecken_Predicted]" & _
            ",s.[Vereecken_avg]" & _
            ",s.[Vereecken_nvg]" & _
            ",s.[Vereecken_mvg]" & _
            ",s.[Vereecken_Residual_WC]" & _
            ",s.[Vereecken_Error]" & _
            ",s.[Vereecken_AEV]" & _
            ",s.[Vereecken_Max_Slope]" & _
            ",s.[Tyler_Predicted]" & _
            ",s.[Tyler_Alpha]" & _
            ",s.[Tyler_Error]" & _
            ",s.[Tyler_AEV]" & _
            ",s.[Tyler_Max_Slope]" & _
            ",s.[Aubertin_Predicted]" & _
            ",s.[Aubertin_Error]" & _
            ",s.[Aubertin_AEV]" & _
            ",s.[Aubertin_Max_Slope]" & _
            ",s.[F2P_Source]" & _
            ",s.[F2P_SatSuction]" & _
            ",s.[F2P_AEVSaturation]" & _
            ",s.[F2P_AEV]" & _
            ",s.[F2P_ResidualSat]" & _
            ",s.[F2P_ResidualSuction]" & _
            ",s.[Aubertin_Method]" & _
            ", s.[LargeVolumeChange], " & _
            " s.[Linear_SWCC_Fit], " & _
            " s.[Linear_SWCC_Source], " & _
            " s.[Linear_SWCC_Error], " & _
            " s.[Linear_SWCC_AEV], " & _
            " s.[Linear_SWCC_Slope] " & _
            " FROM SV5_SWCC s" & _
            " WHERE s.[SoilGUID] = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) & ";"
    End Function

    ''' <summary>
    ''' SQL search SWCC lab datas
    ''' </summary>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function getSWCCLabData(ByVal sGUID As Guid, ByVal isSVCloud As Boolean) As String
        ' Returns both water-content columns for every point. An insertSWCCLabDataVWC row gets
        ' nothing written to gravWater_Content by its INSERT, and an insertSWCCLabDataGWC row gets
        ' nothing written to voledWater_Content. A reader must therefore expect one of the two to
        ' hold no written value on each row. ORDER BY sorts ascending, so points come back by
        ' rising suction whatever order they were inserted in. Soil_Id is not returned.
        Return "SELECT s.voledSuction ,s.voledWater_Content ,s.gravWater_Content FROM SV5_SWCC_Tempe s " & _
               "WHERE s.SoilGUID = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & " ORDER BY  s.voledSuction;"
    End Function

    ''' <summary>
    ''' SQL Delete SWCC lab datas
    ''' </summary>
    ''' <param name="sGuid"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteSWCCLabDataSet(ByVal sGuid As Guid, ByVal isSVCloud As Boolean) As String
        ' An IN list holding a single GUID matches exactly like "=". Every test point of the soil
        ' is removed. Nothing in the insert statements checks for an existing point, so inserting
        ' the same suction twice adds a second row unless the set is cleared first.
        Return "DELETE FROM SV5_SWCC_Tempe WHERE SoilGUID in (" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGuid, isSVCloud) & ");"
    End Function

    ''' <summary>
    ''' SQL insert SWCC Lab datas
    ''' </summary>
    ''' <param name="sGUID"></param>
    ''' <param name="sID"></param>
    ''' <param name="Su"></param>
    ''' <param name="Wc"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function insertSWCCLabDataVWC(ByVal sGUID As Guid, _
                                             ByVal sID As String, _
                                             ByVal Su As Double, _
                                             ByVal Wc As Double, _
                                             ByVal isSVCloud As Boolean) As String
        ' Each call adds one test point: suction Su goes to voledSuction and Wc to
        ' voledWater_Content. Soil_Id is written as a quoted literal with each single quote
        ' doubled, so an ID of A'1 becomes 'A''1' and stays one string in the statement.
        Return "INSERT INTO SV5_SWCC_Tempe(" & _
                     "SoilGUID, " & _
                     "Soil_Id, " & _
                     "voledSuction, " & _
                     "voledWater_Content" & _
                     ") VALUES(" & _
                     SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ", " & _
                     "'" & Replace(sID, "'", "''") & "', " & _
                     SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(Su) & ", " & _
                     SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(Wc) & ");"
    End Function

    ''' <summary>
    ''' This is the gravimetric counterpart of insertSWCCLabDataVWC: it takes the same arguments and
    ''' produces the same quoting of Soil_Id and number formatting.
    ''' </summary>
    Public Shared Function insertSWCCLabDataGWC(ByVal sGUID As Guid, _
                                            ByVal sID As String, _
                                            ByVal Su As Double, _
                                            ByVal Wc As Double, _
                                            ByVal isSVCloud As Boolean) As String
        ' Only the target column for Wc differs, gravWater_Content instead of voledWater_Content.
        ' Suction still goes to voledSuction, so both kinds of point sort together in
        ' getSWCCLabData.
        Return "INSERT INTO SV5_SWCC_Tempe(" & _
                    "SoilGUID, " & _
                    "Soil_Id, " & _
                    "voledSuction, " & _
                    "gravWater_Content" & _
                    ") VALUES(" & _
                    SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ", " & _
                    "'" & Replace(sID, "'", "''") & "', " & _
                    SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(Su) & ", " & _
                    SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(Wc) & ");"
    End Function

    ''' <summary>
    ''' SQL search if is a SWCC test point
    ''' </summary>
    ''' <param name="sGUID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function countSWCCPoint(ByVal sGUID As Guid) As String
        ' COUNT returns exactly one row even when the soil has no points, with Count equal to 0,
        ' so the caller always gets a value to read. The GUID is always formatted with the cloud
        ' flag False, as in getSWCC, whatever store the points were written to.
        Return "SELECT count(SoilGUID) as Count FROM SV5_SWCC_Tempe WHERE SoilGUID = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, False) & ";"
    End Function

    ''' <summary>
    ''' SQL insert Soil Saturated Permeability
    ''' </summary>
    ''' <param name="aSoil"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InsertSaturatedPermeability(aSoil As SVSFEModels.Materials.OneSoil, isSVCloud As Boolean) As String


        ' REPLACE INTO is SQLite syntax. If the new row conflicts with a primary key or unique
        ' constraint, the old row is deleted and this one inserted. Any other columns of that row
        ' then take their defaults, because only SoilGUID and Soil_Id are given. Without a
        ' conflict it acts as a plain insert. Soil_Id is quoted with its single quotes doubled, as
        ' in the lab-point inserts.
        Return "REPLACE INTO SV5_Permeability_k " & _
                                    "(SoilGUID, Soil_Id" & " ) " & _
                                    "VALUES (" & _
                                    SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ", '" & Replace(aSoil.SoilID, "'", "''") & "');"


    End Function

End Class
End Namespace
