' Holds the criteria for a soil-record search and turns them into three outputs. The first is a
' readable summary for display. The second is a SQL WHERE clause built from the data-availability
' flags. The third is a set of feature marks recorded through MarkFeature. Each fraction range is
' a two-element array of lower and upper bounds between 0 and 1, and the default {0, 1} means no
' restriction. Reset returns most fields to those defaults, and IsSearchOptionsValidated reports
' whether any criterion differs from them.
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.SYMENIAAuthorization.LicenseManager
Imports SYMENIA.CalroTec.Utilities


Namespace RenleLor5
Public Class SV5SearchOptions
    Public Keywords As String = ""
    ''' <summary>
    ''' GUIDs of the projects to restrict the search to; an empty list means no project filter in
    ''' the display text and validation.
    ''' </summary>
    Public ProjectGUID As New List(Of Guid)
    Public hasGrainsize As Boolean = False
    Public USDA As String = ""
    Public USCS As String = ""
    Public AASHTO As String = ""
    Public hasSWCC As Boolean = False
    Public hasKsat As Boolean = False
    Public hasKunsat As Boolean = False
    Public hasKVoid As Boolean = False
    Public hasCompression As Boolean = False
    Public hasShrinkage As Boolean = False
    Public Author As String = ""
    Public GIS As String = ""
    Public GIS_Coords As String = ""
    Public Area As Integer = 0
    Public hasUnfrozen As Boolean = False
    Public hasThermal As Boolean = False
    Public hasDirectShear As Boolean = False
    Public hasTriaxial As Boolean = False
    Public hasDiffusion As Boolean = False
    ''' <summary>
    ''' Clay, Silt, Sand and Coarse are {lower, upper} fractions; a value such as {0.1, 0.5} reads
    ''' as 10% to 50% in the display text.
    ''' </summary>
    Public Clay As Single() = {0, 1}
    Public Silt As Single() = {0, 1}
    Public Sand As Single() = {0, 1}
    Public Coarse As Single() = {0, 1}
    ''' <summary>
    ''' Within this class the flag is only copied and cleared, never read for any decision.
    ''' </summary>
    Public IsSeached As Boolean = False

    Public Sub New(aSearch As SV5SearchOptions)
        MemberCopy(aSearch)
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Strings, flags and Area are copied by value and the four range arrays are cloned, but
    ''' ProjectGUID is assigned by reference, so the copy and the source share one list and Reset on
    ''' either clears it for both.
    ''' </summary>
    Private Sub MemberCopy(obj As Object)
        Dim aSearch As SV5SearchOptions = CType(obj, SV5SearchOptions)
        Keywords = aSearch.Keywords
        ProjectGUID = aSearch.ProjectGUID
        hasGrainsize = aSearch.hasGrainsize
        USDA = aSearch.USDA
        USCS = aSearch.USCS
        AASHTO = aSearch.AASHTO
        hasSWCC = aSearch.hasSWCC
        hasKsat = aSearch.hasKsat
        hasKunsat = aSearch.hasKunsat
        hasCompression = aSearch.hasCompression
        hasShrinkage = aSearch.hasShrinkage
        hasKVoid = aSearch.hasKVoid
        Author = aSearch.Author
        GIS = aSearch.GIS
        GIS_Coords = aSearch.GIS_Coords
        Area = aSearch.Area
        hasUnfrozen = aSearch.hasUnfrozen
        hasThermal = aSearch.hasThermal
        hasDirectShear = aSearch.hasDirectShear
        hasTriaxial = aSearch.hasTriaxial
        hasDiffusion = aSearch.hasDiffusion
        Clay = CType(aSearch.Clay.Clone(), Single())
        Silt = CType(aSearch.Silt.Clone(), Single())
        Sand = CType(aSearch.Sand.Clone(), Single())
        Coarse = CType(aSearch.Coarse.Clone(), Single())
        IsSeached = aSearch.IsSeached
    End Sub

    ''' <summary>
    ''' Builds a "|"-separated summary of every active criterion, resolving project GUIDs to names
    ''' from the local and cloud project lists; either list may be Nothing and is then skipped.
    ''' </summary>
    Public Function GetConditionDisplay(SV5ProjectAndSoilList As SV5ProjectAndSoil, SV5ProjectAndSoilListCloud As SV5ProjectAndSoil) As String
        Dim ProjName As String = ""
        Dim condition As String = ""
        If SV5ProjectAndSoilList IsNot Nothing AndAlso SV5ProjectAndSoilList.ProjectLists IsNot Nothing Then
            For pj As Integer = 0 To SV5ProjectAndSoilList.ProjectLists.Count - 1
                If ProjectGUID.Contains(SV5ProjectAndSoilList.ProjectLists(pj).Project_GUID) Then
                    ProjName &= SV5ProjectAndSoilList.ProjectLists(pj).Project_Name & ", "
                End If
            Next
        End If

        If SV5ProjectAndSoilListCloud IsNot Nothing AndAlso SV5ProjectAndSoilListCloud.ProjectLists IsNot Nothing Then
            For pj As Integer = 0 To SV5ProjectAndSoilListCloud.ProjectLists.Count - 1
                If ProjectGUID.Contains(SV5ProjectAndSoilListCloud.ProjectLists(pj).Project_GUID) Then
                    ProjName &= SV5ProjectAndSoilListCloud.ProjectLists(pj).Project_Name & ", "
                End If
            Next
        End If
        ' Trim drops the trailing space of the last ", " and the untrimmed length minus 2 drops
        ' the comma; for example "A, B, " (length 6) trims to "A, B," and Substring(0, 4) gives
        ' "A, B".
        If ProjName.Trim <> "" Then ProjName = ProjName.Trim.Substring(0, ProjName.Length - 2)

        condition = ""
        If Keywords.Trim <> "" Then
            condition &= "KeyWords: " & Keywords & "| "
        End If
        If Author.Trim <> "" Then
            condition &= "Author: " & Author & "| "
        End If
        ' Checks the GUID count rather than the names, so an "In Project" segment still appears
        ' when no listed project matches, with an empty name part.
        If ProjectGUID.Count > 0 Then
            condition &= "In Project: " & ProjName & " | "
        End If
        If hasGrainsize = True Then
            condition &= "Has Grain-size Data | "
        End If
        If USDA.Trim <> "" Then
            condition &= "USDA: " & USDA & " | "
        End If
        If USCS.Trim <> "" Then
            condition &= "USCS: " & USCS & " | "
        End If
        If AASHTO.Trim <> "" Then
            condition &= "AASHTO: " & AASHTO & " | "
        End If
        If hasSWCC = True Then
            condition &= "Has SWCC Data | "
        End If
        If hasKsat = True Then
            condition &= "Has Ksat Value | "
        End If
        If hasKunsat = True Then
            condition &= "Has Kunsat Data | "
        End If
        If hasCompression = True Then
            condition &= "Has Compression Data | "
        End If
        If hasShrinkage = True Then
            condition &= "Has Shrinkage Data | "
        End If
        If hasKVoid = True Then
            condition &= "Has Ksat vs Void ratio Data | "
        End If
        If hasUnfrozen = True Then
            condition &= "Has Unfrozen water content Data | "
        End If
        If hasThermal = True Then
            condition &= "Has Thermal Data | "
        End If
        If hasDirectShear = True Then
            condition &= "Has Direct shear Data | "
        End If
        If hasTriaxial = True Then
            condition &= "Has Triaxial shear Data | "
        End If
        If hasDiffusion = True Then
            condition &= "Has Diffusion Data | "
        End If
        ' A range is shown only when it is narrower than the default {0, 1}; the fractions are
        ' scaled to percent with two decimals, so {0.25, 1} gives "25.00% < Clay < 100.00% | ".
        If Clay(0) > 0 OrElse Clay(1) < 1 Then
            condition &= String.Format("{0:F2}", (Clay(0) * 100)) & "% < Clay < " & String.Format("{0:F2}", (Clay(1) * 100)) & "% | "
        End If
        If Silt(0) > 0 OrElse Silt(1) < 1 Then
            condition &= String.Format("{0:F2}", (Silt(0) * 100)) & "% < Silt < " & String.Format("{0:F2}", (Silt(1) * 100)) & "% | "
        End If
        If Sand(0) > 0 OrElse Sand(1) < 1 Then
            condition &= String.Format("{0:F2}", (Sand(0) * 100)) & "% < Sand < " & String.Format("{0:F2}", (Sand(1) * 100)) & "% | "
        End If
        If Coarse(0) > 0 OrElse Coarse(1) < 1 Then
            condition &= String.Format("{0:F2}", (Coarse(0) * 100)) & "% < Coarse < " & String.Format("{0:F2}", (Coarse(1) * 100)) & "% | "
        End If
        ' Unlike the other text fields, GIS is compared without trimming, so a whitespace-only
        ' value still produces a Location segment.
        If GIS <> "" Then
            condition &= "Location: " & GIS & " (" & Area & " km) | "
        End If
        ' Every segment ends with "| " or " | ", so removing the last two characters drops the
        ' final separator; "KeyWords: x| " becomes "KeyWords: x". When no segment was added, the
        ' result is an empty string.
        If condition.Trim.Length > 2 Then
            Return condition.Substring(0, condition.Length - 2)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Only hasGrainsize, hasSWCC, hasKsat, hasKunsat, hasKVoid, hasCompression and hasShrinkage
    ''' contribute here; each adds a column test followed by " AND ".
    ''' </summary>
    Public Function GenerateCondition() As String
        Dim condition As String = ""
        If hasGrainsize = True Then
            condition &= "(grainsize_count > 0) AND "
        End If
        If hasSWCC = True Then
            condition &= "(SWCC_Count > 0) AND "
        End If
        If hasKsat = True Then
            condition &= "(s.Permeability <> 0) AND "
        End If
        If hasKunsat = True Then
            condition &= "(ksat_count > 0) AND "
        End If
        If hasKVoid = True Then
            condition &= "(kvoid_count > 0) AND "
        End If
        If hasCompression = True Then
            condition &= "(Compression_Count > 0) AND "
        End If
        If hasShrinkage = True Then
            condition &= "(Shrinkage_Count > 0) AND "
        End If
        If condition.Length > 0 Then
            ' Trim removes the final space and the length minus 3 strips the trailing "AND", so
            ' two flags give " WHERE (grainsize_count > 0) AND (SWCC_Count > 0) " with a trailing
            ' space. With no flags set, an empty string is returned so the caller can append it
            ' unconditionally.
            condition = " WHERE " & condition.Trim.Substring(0, condition.Trim.Length - 3)
        End If
        Return condition
    End Function

    ''' <summary>
    ''' Restores the defaults used by the other methods' "is active" tests; ProjectGUID is cleared
    ''' in place rather than replaced, which also affects any instance sharing the list through the
    ''' copy constructor.
    ''' </summary>
    Public Sub Reset()
        Keywords = ""
        ProjectGUID.Clear()
        hasGrainsize = False
        USDA = ""
        USCS = ""
        AASHTO = ""
        hasSWCC = False
        hasKsat = False
        hasKunsat = False
        hasCompression = False
        hasShrinkage = False
        hasKVoid = False
        hasUnfrozen = False
        hasThermal = False
        hasDirectShear = False
        hasTriaxial = False
        hasDiffusion = False
        GIS = ""
        GIS_Coords = ""
        ' New {0, 1} arrays are assigned rather than overwritten in place, so arrays previously
        ' handed out by reference keep their old bounds.
        Clay = {0, 1}
        Silt = {0, 1}
        Sand = {0, 1}
        Coarse = {0, 1}
        IsSeached = False
        Author = ""
    End Sub

    ''' <summary>
    ''' Returns True as soon as any criterion differs from its default, and False only when every
    ''' text field is blank after trimming, every flag is False, no project is selected and every
    ''' range is {0, 1}. GIS_Coords, Area and IsSeached are not considered.
    ''' </summary>
    Public Function IsSearchOptionsValidated() As Boolean
        If Keywords.Trim <> "" Then
            Return True
        ElseIf GIS.Trim <> "" Then
            Return True
        ElseIf Author.Trim <> "" Then
            Return True
        ElseIf ProjectGUID.Count > 0 Then
            Return True
        ElseIf hasGrainsize = True Then
            Return True
        ElseIf USDA.Trim <> "" Then
            Return True
        ElseIf USCS.Trim <> "" Then
            Return True
        ElseIf AASHTO.Trim <> "" Then
            Return True
        ElseIf hasSWCC = True Then
            Return True
        ElseIf hasKsat = True Then
            Return True
        ElseIf hasKunsat = True Then
            Return True
        ElseIf hasCompression = True Then
            Return True
        ElseIf hasShrinkage = True Then
            Return True
        ElseIf hasKVoid = True Then
            Return True
        ElseIf hasUnfrozen = True Then
            Return True
        ElseIf hasThermal = True Then
            Return True
        ElseIf hasDirectShear = True Then
            Return True
        ElseIf hasTriaxial = True Then
            Return True
        ElseIf hasDiffusion = True Then
            Return True
        ElseIf Clay(0) > 0 Then
            Return True
        ElseIf Clay(1) < 1 Then
            Return True
        ElseIf Silt(0) > 0 Then
            Return True
        ElseIf Silt(1) < 1 Then
            Return True
        ElseIf Sand(0) > 0 Then
            Return True
        ElseIf Sand(1) < 1 Then
            Return True
        ElseIf Coarse(0) > 0 Then
            Return True
        ElseIf Coarse(1) < 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Records one feature mark through MarkFeature for each active group of criteria; keywords,
    ''' GIS location and project selection mark nothing.
    ''' </summary>
    Public Sub MarkFeatures(xmlFile As XMLFile)
        If hasGrainsize = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1590)
        End If
        ' Uses String.IsNullOrEmpty without trimming, so a whitespace-only Author is marked here
        ' even though IsSearchOptionsValidated and the display text treat it as empty.
        If String.IsNullOrEmpty(Author) = False Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1591)
        End If
        ' The three classification systems share one feature mark; it is recorded once even if
        ' several are filled.
        If String.IsNullOrEmpty(USDA) = False OrElse
            String.IsNullOrEmpty(USCS) = False OrElse
            String.IsNullOrEmpty(AASHTO) = False Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1592)
        End If
        ' Any of the four ranges narrowed from {0, 1}, on either bound, records the same single
        ' mark.
        If Clay(0) > 0 OrElse
           Clay(1) < 1 OrElse
           Silt(0) > 0 OrElse
           Silt(1) < 1 OrElse
           Sand(0) > 0 OrElse
           Sand(1) < 1 OrElse
           Coarse(0) > 0 OrElse
           Coarse(1) < 1 Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1593)
        End If
        If hasKVoid = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1594)
        End If
        If hasCompression = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1595)
        End If
        If hasShrinkage = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1596)
        End If
        If hasUnfrozen = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1597)
        End If
        If hasThermal = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1598)
        End If
        ' Direct shear and triaxial searches share one feature mark.
        If hasDirectShear = True OrElse
            hasTriaxial = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1599)
        End If
        If hasDiffusion = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1604)
        End If
        If hasSWCC = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1605)
        End If
        If hasKsat = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1606)
        End If
        If hasKunsat = True Then
            MarkFeature(xmlFile, VendorCode.BENTLEY_FEATURE.F1607)
        End If
    End Sub

End Class
End Namespace
