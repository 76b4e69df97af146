' Builds SQL UPDATE statements that store one curve fit of a soil's SWCC in that soil's SV5_SWCC
' row, matched by SoilGUID. Each function takes one fit object and writes only that fit's prefixed
' columns and its own curve-parameter columns, so the column sets of different fits do not overlap
' and the statements can run in any order without overwriting each other. Every double goes
' through ConvertDoubleToString, and the GUID goes through ConvertGUIDToSql, with isSVCloud
' picking its form. The functions only return text for the caller to run. An UPDATE never creates
' a row, so a soil with no SV5_SWCC row is left unchanged. Option Strict Off lets members such as
' Source be joined into the text by implicit conversion.
Option Strict Off
Imports SYMENIA.SearchUtilities
Imports System.Data.SQLite
Imports SYMENIA.SVSFEModels.Materials

Namespace RenleLor5
Partial Public Class SQLprovider
    ''' <summary>
    ''' SQL update SWCC vanGenuchten  parameter
    ''' </summary>
    ''' <param name="VG"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCVG(ByVal VG As SVFlux.SWCC.SEEP_SOIL_VG, _
                                        ByVal sGUID As Guid, _
                                        ByVal isSVCloud As Boolean) As String
        ' Writes the Van Genuchten block: fit flag, source, error, residual water content, AEV,
        ' maximum slope and the three parameters avg, nvg and mvg. CInt turns swcc_fit into a
        ' whole-number literal. If that member is a Boolean, VB writes True as -1 and False as 0.
        ' Source is joined with its default string conversion rather than the double converter, so
        ' its text lands in the statement exactly as that conversion gives it. The SET items are
        ' joined by bare commas, which SQL accepts.
        Return "UPDATE SV5_SWCC SET " & _
        "Genuchten_SWCC_Fit = " & CInt(VG.swcc_fit) & "," & _
        "Genuchten_Source = " & VG.Source & "," & _
        "Genuchten_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.error) & "," & _
        "Genuchten_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.Residual_VWC) & "," & _
        "Genuchten_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.AEV) & "," & _
        "Genuchten_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.Max_Slope) & "," & _
        "avg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.avg) & "," & _
        "nvg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.nvg) & "," & _
        "mvg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VG.mvg) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update SWCC Burdine parameter
    ''' </summary>
    ''' <param name="B"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCB(ByVal B As SVFlux.SWCC.SEEP_SOIL_B, _
                                       ByVal sGUID As Guid, _
                                       ByVal isSVCloud As Boolean) As String
        ' Burdine, like Mualem and Gardner, has no Source column in this statement or in getSWCC,
        ' so only the fit flag, the four fit statistics and the two parameters ab and nb are
        ' written. A soil whose row is missing gets no error here; the statement just changes zero
        ' rows.
        Return "UPDATE SV5_SWCC SET " & _
        "Burdine_SWCC_Fit = " & CInt(B.swcc_fit) & "," & _
        "Burdine_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(B.error) & "," & _
        "Burdine_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(B.Residual_VWC) & "," & _
        "Burdine_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(B.AEV) & "," & _
        "Burdine_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(B.Max_Slope) & "," & _
        "ab = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(B.ab) & "," & _
        "nb = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(B.nb) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update SWCC Mualem parameter
    ''' </summary>
    ''' <param name="VGM"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCVGM(ByVal VGM As SVFlux.SWCC.SEEP_SOIL_VGM, _
                                         ByVal sGUID As Guid, _
                                         ByVal isSVCloud As Boolean) As String
        ' Same shape as the Burdine statement, but with the Mualem_ prefix and the parameters am
        ' and nm. Those names are distinct from every other fit's columns, so this leaves the Van
        ' Genuchten avg, nvg and mvg untouched.
        Return "UPDATE SV5_SWCC SET " & _
        "Mualem_SWCC_Fit = " & CInt(VGM.swcc_fit) & "," & _
        "Mualem_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VGM.error) & "," & _
        "Mualem_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VGM.Residual_VWC) & "," & _
        "Mualem_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VGM.AEV) & "," & _
        "Mualem_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VGM.Max_Slope) & "," & _
        "am = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VGM.am) & "," & _
        "nm = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(VGM.nm) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update SWCC Gardner parameter
    ''' </summary>
    ''' <param name="G"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCG(ByVal G As SVFlux.SWCC.SEEP_SOIL_G, _
                                       ByVal sGUID As Guid, _
                                       ByVal isSVCloud As Boolean) As String
        ' For a Gardner fit with swcc_fit equal to 1, the text begins "UPDATE SV5_SWCC SET
        ' Gardner_SWCC_Fit = 1,Gardner_Error = ". It ends with the WHERE clause on SoilGUID and a
        ' semicolon, which lets several of these statements be joined into one batch.
        Return "UPDATE SV5_SWCC SET " & _
        "Gardner_SWCC_Fit = " & CInt(G.swcc_fit) & "," & _
        "Gardner_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(G.error) & "," & _
        "Gardner_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(G.Residual_VWC) & "," & _
        "Gardner_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(G.AEV) & "," & _
        "Gardner_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(G.Max_Slope) & "," & _
        "ag = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(G.ag) & "," & _
        "ng = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(G.ng) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update SWCC Brookes and Core parameter 
    ''' </summary>
    ''' <param name="BC"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCBC(ByVal BC As SVFlux.SWCC.SEEP_SOIL_BC, _
                                        ByVal sGUID As Guid, _
                                        ByVal isSVCloud As Boolean) As String
        ' The columns carry the prefix Brooks_, and the parameters are ac and nc. Along with Van
        ' Genuchten, Gitirana_Peltatra and Linear, this is one of the fits that also writes a
        ' Source column.
        Return "UPDATE SV5_SWCC SET " & _
        "Brooks_SWCC_Fit = " & CInt(BC.swcc_fit) & "," & _
        "Brooks_Source = " & BC.Source & "," & _
        "Brooks_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(BC.error) & "," & _
        "Brooks_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(BC.Residual_VWC) & "," & _
        "Brooks_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(BC.AEV) & "," & _
        "Brooks_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(BC.Max_Slope) & "," & _
        "ac = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(BC.ac) & "," & _
        "nc = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(BC.nc) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update SWCC
    ''' </summary>
    ''' <param name="GF"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCGF(ByVal GF As SVFlux.SWCC.SEEP_SOIL_GF, _
                                        ByVal sGUID As Guid, _
                                        ByVal isSVCloud As Boolean) As String
        ' This fit has four curve parameters (Yb, Yres, Sres, agg) instead of the two the other
        ' fits use. getSWCC lists Gitirana_Peltatra_Source after Max_Slope, not second as here, so
        ' match columns by name, not by position.
        Return "UPDATE SV5_SWCC SET " & _
        "Gitirana_Peltatra_SWCC_Fit = " & CInt(GF.swcc_fit) & "," & _
        "Gitirana_Peltatra_Source = " & GF.Source & "," & _
        "Gitirana_Peltatra_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.error) & "," & _
        "Gitirana_Peltatra_Residual_WC = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.Residual_VWC) & "," & _
        "Gitirana_Peltatra_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.AEV) & "," & _
        "Gitirana_Peltatra_Max_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.Max_Slope) & "," & _
        "Yb = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.Yb) & "," & _
        "Yres = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.Yres) & "," & _
        "Sres = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.Sres) & "," & _
        "agg = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(GF.agg) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

    ''' <summary>
    ''' SQL update SWCC L parameter
    ''' </summary>
    ''' <param name="L"></param>
    ''' <param name="sGUID"></param>
    ''' <param name="isSVCloud"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function UpdateSWCCL(ByVal L As SVFlux.SWCC.SEEP_SOIL_LINEAR, _
                                        ByVal sGUID As Guid, _
                                        ByVal isSVCloud As Boolean) As String
        ' The Linear fit writes no residual water content. Its Max_Slope member is stored in a
        ' column named Linear_SWCC_Slope, not a _Max_Slope column, and getSWCC reads that column
        ' back as its last one. Every column here carries the full Linear_SWCC_ prefix.
        Return "UPDATE SV5_SWCC SET " & _
        "Linear_SWCC_Fit = " & CInt(L.swcc_fit) & "," & _
        "Linear_SWCC_Source = " & L.Source & "," & _
        "Linear_SWCC_Error = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(L.error) & "," & _
        "Linear_SWCC_AEV = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(L.AEV) & "," & _
        "Linear_SWCC_Slope = " & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(L.Max_Slope) & _
        " WHERE SoilGUID=" & SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(sGUID, isSVCloud) & ";"
    End Function

End Class
End Namespace
