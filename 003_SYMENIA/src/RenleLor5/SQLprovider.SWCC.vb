' Builds SQL UPDATE statements as strings for the SV5_SWCC table. Each statement ends in a WHERE
' clause on SoilGUID and a semicolon, and the caller must execute the returned text, since no
' function here runs it. UpdateSWCCbase writes only a soil's test and lab metadata. UpdateSWCC
' writes that metadata plus one column group for each fit or estimation object the soil currently
' holds, and the three single-fit functions write one group for a GUID passed in directly. The
' single-fit functions repeat the column lists of the matching groups in UpdateSWCC, so a column
' renamed in one place must be renamed in the other.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Materials.SVFlux.SWCC
Imports SYMENIA.SVSFEModels.Materials.SVFlux.PTF
Imports PlxDotNetAPI
Imports System.Data.OleDb
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.PlxEF
Imports Newtonsoft.Json

Namespace RenleLor5
Partial Public Class SQLprovider

#Region "To OneSoil (update) SQL"

    ''' <summary>
    ''' Returns an UPDATE that sets the nine general columns of a soil record and touches no fit or
    ''' estimation column, so stored fit parameters in the row stay as they are. Text fields go
    ''' through ConvertEscapeSequences with isSVCloud and are wrapped in single quotes. The method,
    ''' water content type and large volume change values are written bare, so they must render as
    ''' numeric literals. aSoil, its SeepSWCCEstimationGeneral and its SoilSettings_SVFlux must all
    ''' be set, because each is dereferenced without a check.
    ''' </summary>
    Public Shared Function UpdateSWCCbase(ByVal aSoil As Materials.OneSoil, ByVal isSVCloud As Boolean) As String
        Dim str As String
        ' The assignment list is the same as the opening of UpdateSWCC. Here it runs straight into
        ' the WHERE clause, so there is no trailing comma to remove. The test date is written as a
        ' quoted string in year-month-day order with hyphens. If largeVolumeChange is a Boolean,
        ' CInt turns True into -1 and False into 0.
        str = "UPDATE" & " SV5_SWCC" & " SET " &
            "SWCC_Test_Method = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Test_Method) &
            "',SWCC_Technician = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Technician) &
            "',SWCC_Lab_Name = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Lab_Name) &
            "',SWCC_Lab_Location = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Lab_Location) &
            "',SWCC_Lab_Notes = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Lab_Notes) &
             "',SWCC_Test_Date = " & "'" & aSoil.SeepSWCCEstimationGeneral.SWCC_Test_Date.ToString("yyyy-MM-dd") &
             "',SWCC_Method = " & aSoil.SoilSettings_SVFlux.swccMethod &
             ",Water_Content_Type = " & aSoil.SeepSWCCEstimationGeneral.WaterContent_Type &
             ",LargeVolumeChange = " & CInt(aSoil.SoilSettings_SVFlux.largeVolumeChange) &
            " WHERE" & " SoilGUID=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"

        Return str
    End Function

    ''' <summary>
    ''' Returns one UPDATE that rewrites the general columns. For each fit or estimation object on
    ''' aSoil that is not Nothing, it also rewrites that object's whole column group. Groups for
    ''' objects that are Nothing are left out of the SET list, so those columns keep what the row
    ''' already holds instead of being cleared. The groups are independent of one another, and their
    ''' order in the SET list has no effect on the result.
    ''' </summary>
    Public Shared Function UpdateSWCC(ByVal aSoil As Materials.OneSoil, ByVal isSVCloud As Boolean) As String


        Dim str As String = ""
        ' The general part ends with a comma, as every optional group does. Every fragment
        ' therefore follows one rule: it ends in a comma, and the single trim after the last group
        ' removes the final one. Because this part is always present, the string always ends in a
        ' comma when the trim runs.
        str = "UPDATE" & " SV5_SWCC" & " SET " &
            "SWCC_Test_Method = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Test_Method) &
            "',SWCC_Technician = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Technician) &
            "',SWCC_Lab_Name = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Lab_Name) &
            "',SWCC_Lab_Location = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Lab_Location) &
            "',SWCC_Lab_Notes = " & "'" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSWCCEstimationGeneral.SWCC_Lab_Notes) &
             "',SWCC_Test_Date = " & "'" & aSoil.SeepSWCCEstimationGeneral.SWCC_Test_Date.ToString("yyyy-MM-dd") &
             "',SWCC_Method = " & aSoil.SoilSettings_SVFlux.swccMethod &
             ",Water_Content_Type = " & aSoil.SeepSWCCEstimationGeneral.WaterContent_Type &
             ",LargeVolumeChange = " & CInt(aSoil.SoilSettings_SVFlux.largeVolumeChange) & ","

        ' Peltatra fit group, which writes the same columns as UpdateSWCCFX. swcc_fit is converted
        ' with CInt, while Source and zapata_grainsize are concatenated bare. wPI and D60 are
        ' trimmed, escaped and quoted as text, so both must be non-Nothing or the Trim call throws
        ' a NullReferenceException.
        If aSoil.SeepSoilFX IsNot Nothing Then
            str = str & "Peltatra_SWCC_Fit = " & CInt(aSoil.SeepSoilFX.swcc_fit) &
                ",Peltatra_Source = " & aSoil.SeepSoilFX.Source &
             ",Peltatra_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.error) &
             ",Peltatra_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.Residual_VWC) &
             ",Peltatra_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.AEV) &
             ",Peltatra_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.Max_Slope) &
             ",Wilting_Point = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.Wilting_point) &
             ",Zapata_Grainsize = " & aSoil.SeepSoilFX.zapata_grainsize &
             ",Zapata_wPI = '" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSoilFX.wPI.Trim) &
             "',Zapata_D60 = '" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, aSoil.SeepSoilFX.D60.Trim) &
             "',af = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.af) &
             ",nf = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.nf) &
             ",mf = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.mf) &
             ",hr = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFX.hr) & ","
        End If
        ' F2P group, which matches UpdateSWCCF2P. Source is concatenated directly, and the five
        ' saturation and suction values pass through ConvertDoubleToString unquoted. Unlike the
        ' other fit groups, it writes no fit flag.
        If aSoil.SeepSoilF2PM IsNot Nothing Then
            str = str & "F2P_Source = " & aSoil.SeepSoilF2PM.Source &
                ",F2P_SatSuction = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilF2PM.SatSuction) &
                ",F2P_AEVSaturation = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilF2PM.AEVSaturation) &
                ",F2P_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilF2PM.AEV) &
                ",F2P_ResidualSat = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilF2PM.ResidualSat) &
                ",F2P_ResidualSuction = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilF2PM.ResidualSuction) & ","
        End If
        ' Bimodal Peltatra group, kept in step with UpdateSWCCFB. FBS is stored in the
        ' Peltatra_Bimodal_Spl column, followed by the six parameters afb through lfb.
        If aSoil.SeepSoilFB IsNot Nothing Then
            str = str & "Peltatra_Bimodal_Fit = " & CInt(aSoil.SeepSoilFB.swcc_fit) &
                  ",Peltatra_Bimodal_Source = " & aSoil.SeepSoilFB.Source &
                  ",Peltatra_Bimodal_Err = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.error) &
                  ",Peltatra_Bimodal_Spl = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.FBS) &
                  ",afb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.afb) &
                  ",nfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.nfb) &
                  ",mfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.mfb) &
                  ",jfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.jfb) &
                  ",kfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.kfb) &
                  ",lfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilFB.lfb) & ","
        End If
        ' Genuchten group: fit flag, source, error, residual water content, AEV and maximum slope,
        ' then the three parameters avg, nvg and mvg.
        If aSoil.SeepSoilVG IsNot Nothing Then
            str = str & "Genuchten_SWCC_Fit = " & CInt(aSoil.SeepSoilVG.swcc_fit) &
                ",Genuchten_Source = " & aSoil.SeepSoilVG.Source &
             ",Genuchten_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.error) &
             ",Genuchten_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.Residual_VWC) &
             ",Genuchten_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.AEV) &
             ",Genuchten_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.Max_Slope) &
             ",avg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.avg) &
             ",nvg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.nvg) &
             ",mvg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVG.mvg) & ","
        End If
        ' The Burdine, Mualem and Gardner groups each write a fit flag, error, residual water
        ' content, AEV, maximum slope and two parameters. None of them writes a source column,
        ' unlike the Peltatra, Genuchten and Brooks groups.
        If aSoil.SeepSoilB IsNot Nothing Then
            str = str & "Burdine_SWCC_Fit = " & CInt(aSoil.SeepSoilB.swcc_fit) &
             ",Burdine_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilB.error) &
             ",Burdine_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilB.Residual_VWC) &
             ",Burdine_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilB.AEV) &
             ",Burdine_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilB.Max_Slope) &
             ",ab = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilB.ab) &
             ",nb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilB.nb) & ","
        End If
        ' Mualem group, with the same shape as the Burdine group but writing am and nm.
        If aSoil.SeepSoilVGM IsNot Nothing Then
            str = str & "Mualem_SWCC_Fit = " & CInt(aSoil.SeepSoilVGM.swcc_fit) &
             ",Mualem_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVGM.error) &
             ",Mualem_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVGM.Residual_VWC) &
             ",Mualem_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVGM.AEV) &
             ",Mualem_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVGM.Max_Slope) &
             ",am = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVGM.am) &
             ",nm = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilVGM.nm) & ","
        End If
        ' Gardner group, with the same shape again, writing ag and ng.
        If aSoil.SeepSoilG IsNot Nothing Then
            str = str & "Gardner_SWCC_Fit = " & CInt(aSoil.SeepSoilG.swcc_fit) &
            ",Gardner_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilG.error) &
            ",Gardner_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilG.Residual_VWC) &
            ",Gardner_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilG.AEV) &
            ",Gardner_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilG.Max_Slope) &
            ",ag = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilG.ag) &
            ",ng = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilG.ng) & ","
        End If
        ' Brooks group, which carries a Source column like the Peltatra and Genuchten groups and
        ' writes ac and nc as its parameters.
        If aSoil.SeepSoilBC IsNot Nothing Then
            str = str & "Brooks_SWCC_Fit = " & CInt(aSoil.SeepSoilBC.swcc_fit) &
                ",Brooks_Source = " & aSoil.SeepSoilBC.Source &
             ",Brooks_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilBC.error) &
             ",Brooks_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilBC.Residual_VWC) &
             ",Brooks_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilBC.AEV) &
             ",Brooks_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilBC.Max_Slope) &
             ",ac = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilBC.ac) &
             ",nc = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilBC.nc) & ","
        End If
        ' Gitirana Peltatra group. After the usual flag, source, error, residual, AEV and slope
        ' columns, it writes the four values Yb, Yres, Sres and agg.
        If aSoil.SeepSoilGF IsNot Nothing Then
            str = str & "Gitirana_Peltatra_SWCC_Fit = " & CInt(aSoil.SeepSoilGF.swcc_fit) &
                ",Gitirana_Peltatra_Source = " & aSoil.SeepSoilGF.Source &
                ",Gitirana_Peltatra_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.error) &
                ",Gitirana_Peltatra_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.Residual_VWC) &
                ",Gitirana_Peltatra_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.AEV) &
                ",Gitirana_Peltatra_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.Max_Slope) &
                ",Yb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.Yb) &
                ",Yres = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.Yres) &
                ",Sres = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.Sres) &
                ",agg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSoilGF.agg) & ","
        End If

        ' Estimation groups start here. Each writes a predicted flag through CInt, followed by the
        ' values derived by that estimation. This first group also carries a source column and the
        ' packing porosity.
        If aSoil.SeepSWCCEstimationFW IsNot Nothing Then
            str = str & "Peltatra_PTF_Predict = " & CInt(aSoil.SeepSWCCEstimationFW.Peltatra_PTF_Predict) &
            ",Peltatra_PTF_Source = " & aSoil.SeepSWCCEstimationFW.Peltatra_PTF_Source &
            ",Packing_Porosity = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationFW.Packing_Porosity) &
            ",Peltatra_PTF_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationFW.Peltatra_PTF_Error) &
            ",Peltatra_PTF_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationFW.Peltatra_PTF_AEV) &
            ",Peltatra_PTF_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationFW.Peltatra_PTF_Max_Slope) & ","
        End If
        ' Gupta group, the smallest block, with only the predicted flag and the error.
        If aSoil.SeepSWCCEstimationGL IsNot Nothing Then
            str = str & "Gupta_Predicted = " & CInt(aSoil.SeepSWCCEstimationGL.Gupta_Predicted) &
            ",Gupta_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationGL.Gupta_Error) & ","
        End If
        ' Arya group: predicted flag, alpha, then error, AEV and maximum slope.
        If aSoil.SeepSWCCEstimationAP IsNot Nothing Then
            str = str & "Arya_Predicted = " & CInt(aSoil.SeepSWCCEstimationAP.Arya_Predicted) &
            ",Arya_Alpha = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationAP.Arya_Alpha) &
            ",Arya_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationAP.Arya_Error) &
            ",Arya_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationAP.Arya_AEV) &
            ",Arya_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationAP.Arya_Max_Slope) & ","
        End If
        ' Scheinost group, which stores its own avg, nvg and mvg parameters and residual water
        ' content in addition to error, AEV and slope.
        If aSoil.SeepSWCCEstimationS IsNot Nothing Then
            str = str & "Scheinost_Predicted = " & CInt(aSoil.SeepSWCCEstimationS.Scheinost_Predicted) &
            ",Scheinost_avg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_avg) &
            ",Scheinost_nvg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_nvg) &
            ",Scheinost_mvg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_mvg) &
            ",Scheinost_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_Residual_WC) &
            ",Scheinost_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_Error) &
            ",Scheinost_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_AEV) &
            ",Scheinost_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationS.Scheinost_Max_Slope) & ","
        End If
        ' Rawls group, which stores bubbling pressure and lambda before the error, AEV and slope.
        If aSoil.SeepSWCCEstimationR IsNot Nothing Then
            str = str & "Rawls_Predicted = " & CInt(aSoil.SeepSWCCEstimationR.Rawls_Predicted) &
            ",Rawls_Bubbling_Press = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationR.Rawls_Bubbling_Press) &
            ",Rawls_Lambda = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationR.Rawls_Lambda) &
            ",Rawls_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationR.Rawls_Error) &
            ",Rawls_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationR.Rawls_AEV) &
            ",Rawls_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationR.Rawls_Max_Slope) & ","
        End If
        ' Vereecken group, with the same column shape as the Scheinost group but under Vereecken_
        ' names.
        If aSoil.SeepSWCCEstimationV IsNot Nothing Then
            str = str & "Vereecken_Predicted = " & CInt(aSoil.SeepSWCCEstimationV.Vereecken_Predicted) &
            ",Vereecken_avg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_avg) &
            ",Vereecken_nvg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_nvg) &
            ",Vereecken_mvg = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_mvg) &
            ",Vereecken_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_Residual_WC) &
            ",Vereecken_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_Error) &
            ",Vereecken_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_AEV) &
            ",Vereecken_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationV.Vereecken_Max_Slope) & ","
        End If
        ' Tyler group, with the same shape as the Arya group: flag, alpha, error, AEV and slope.
        If aSoil.SeepSWCCEstimationT IsNot Nothing Then
            str = str & "Tyler_Predicted = " & CInt(aSoil.SeepSWCCEstimationT.Tyler_Predicted) &
            ",Tyler_Alpha = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationT.Tyler_Alpha) &
            ",Tyler_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationT.Tyler_Error) &
            ",Tyler_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationT.Tyler_AEV) &
            ",Tyler_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationT.Tyler_Max_Slope) & ","
        End If
        ' Aubertin group. Aubertin_Method is concatenated bare as the group's last value, and it
        ' still ends with a comma so that the shared trim below stays correct.
        If aSoil.SeepSWCCEstimationA IsNot Nothing Then
            str = str & "Aubertin_Predicted = " & CInt(aSoil.SeepSWCCEstimationA.Aubertin_Predicted) &
            ",Aubertin_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationA.Aubertin_Error) &
            ",Aubertin_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationA.Aubertin_AEV) &
            ",Aubertin_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(aSoil.SeepSWCCEstimationA.Aubertin_Max_Slope) &
            ",Aubertin_Method = " & aSoil.SeepSWCCEstimationA.Aubertin_Method & ","
        End If
        ' Cuts the final character, which is the comma left by the last group appended, or by the
        ' general part when every optional object is Nothing. For example, with only SeepSoilVG
        ' set, the text ends "...,mvg = X," and becomes "...,mvg = X" before the WHERE clause is
        ' added. A new group added without its trailing comma would instead lose the last
        ' character of its own value here.
        str = str.Substring(0, str.Length - 1)  'remove the last comma
        ' Every function in this class builds the WHERE text the same way: a leading space, the
        ' GUID rendered by ConvertGUIDToSql with isSVCloud, and a closing semicolon. The SET list
        ' in front of it must not end in a comma.
        str = str & " WHERE" & " SoilGUID=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(aSoil.SoilGUID, isSVCloud) & ";"

        Return str

    End Function

    ''' <summary>
    ''' Writes the same Peltatra columns as the SeepSoilFX block in UpdateSWCC, but for a single
    ''' soil chosen by sGUID. The two column lists must be changed together. FX must not be Nothing,
    ''' and neither may its wPI or D60. No trailing comma is stripped here because the WHERE clause
    ''' follows the last assignment directly.
    ''' </summary>
    Public Shared Function UpdateSWCCFX(ByVal FX As Materials.SVFlux.SWCC.SEEP_SOIL_FX, ByVal sGUID As Guid, ByVal isSVCloud As Boolean) As String
        ' The closing quote of each text value is the first character of the next fragment (the
        ' "'," pieces). Moving or removing a quoted assignment therefore means moving that quote
        ' as well. The same pattern is used for the text columns in UpdateSWCC and UpdateSWCCbase.
        Return "UPDATE" & " SV5_SWCC" & " SET " &
                        "Peltatra_SWCC_Fit = " & CInt(FX.swcc_fit) &
                       ",Peltatra_Source = " & FX.Source &
             ",Peltatra_Error = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.error) &
             ",Peltatra_Residual_WC = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.Residual_VWC) &
             ",Peltatra_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.AEV) &
             ",Peltatra_Max_Slope = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.Max_Slope) &
             ",Wilting_Point = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.Wilting_point) &
             ",Zapata_Grainsize = " & FX.zapata_grainsize &
             ",Zapata_wPI = '" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, FX.wPI.Trim) &
             "',Zapata_D60 = '" & SYMENIAUtilities.Miscelllaneous.ConvertEscapeSequences(isSVCloud, FX.D60.Trim) &
             "',af = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.af) &
                     ",nf = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.nf) &
                     ",mf = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.mf) &
                     ",hr = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FX.hr) &
                    " WHERE" & " SoilGUID=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"

    End Function

    ''' <summary>
    ''' Returns an UPDATE that rewrites only the F2P source and its five saturation and suction
    ''' values for the row matched by sGUID. It uses the same columns as the F2P group in
    ''' UpdateSWCC, and every other column in the row keeps its value. F2P must not be Nothing. No
    ''' value here is quoted, so every assignment is a bare literal.
    ''' </summary>
    Public Shared Function UpdateSWCCF2P(ByVal F2P As Materials.SVFlux.SWCC.SEEP_SOIL_F2PMethod, ByVal sGUID As Guid, ByVal isSVCloud As Boolean) As String
        Return "UPDATE" & " SV5_SWCC" & " SET " &
                        "F2P_Source = " & F2P.Source &
                        ",F2P_SatSuction = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(F2P.SatSuction) &
                        ",F2P_AEVSaturation = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(F2P.AEVSaturation) &
                        ",F2P_AEV = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(F2P.AEV) &
                        ",F2P_ResidualSat = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(F2P.ResidualSat) &
                        ",F2P_ResidualSuction = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(F2P.ResidualSuction) &
                    " WHERE" & " SoilGUID=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' Returns an UPDATE for the bimodal Peltatra group of the row matched by sGUID, writing the
    ''' same ten columns as the SeepSoilFB group in UpdateSWCC. swcc_fit is converted through CInt,
    ''' and FBS is stored as Peltatra_Bimodal_Spl. FB must not be Nothing. The WHERE clause follows
    ''' the last assignment directly, so there is no trailing comma to remove.
    ''' </summary>
    Public Shared Function UpdateSWCCFB(ByVal FB As Materials.SVFlux.SWCC.SEEP_SOIL_FB, ByVal sGUID As Guid, ByVal isSVCloud As Boolean) As String
        Return "UPDATE" & " SV5_SWCC" & " SET " &
                        "Peltatra_Bimodal_Fit = " & CInt(FB.swcc_fit) &
                       ",Peltatra_Bimodal_Source = " & FB.Source &
                        ",Peltatra_Bimodal_Err = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.error) &
                        ",Peltatra_Bimodal_Spl = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.FBS) &
                        ",afb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.afb) &
                        ",nfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.nfb) &
                        ",mfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.mfb) &
                        ",jfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.jfb) &
                        ",kfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.kfb) &
                        ",lfb = " & SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(FB.lfb) &
                    " WHERE" & " SoilGUID=" & SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

#End Region

End Class
End Namespace
