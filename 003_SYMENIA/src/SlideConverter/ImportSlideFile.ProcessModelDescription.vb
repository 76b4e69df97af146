' Translates the model-description block read from a SLIDE file into the target XML model
' document, and for block search also into the in-memory slope model. ProcessModelDescription
' first decides whether the random seed can be carried over. It then passes the scalar fields to
' Md, picks the slip-surface type and search method with their options, and sets the Ru flag and
' the groundwater initial-condition type. Unsupported codes throw NotSupportedException after
' earlier nodes are already written, so the XML can be left partly updated. Finally the
' SearchMethod text now in the XML is parsed into myModel's search-method enum, and if parsing
' fails TryParse leaves that field at its enum default.
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports SYMENIA.Geology
Imports SYMENIA.Model
Imports SYMENIA.Plx
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF

Namespace SlideConverter
Partial Public Class ImportSlideFile

    ''' <summary>
    ''' Reads only _blocks and writes into MyXML, tempModel and myModel, so _blocks must already be
    ''' filled and MyXML must already hold every node path used below. SelectSingleNode returns
    ''' Nothing for a missing path, so any absent node ends in a NullReferenceException on InnerText
    ''' rather than a skipped setting.
    ''' </summary>
    Friend Sub ProcessModelDescription()
        ' The seed is copied only when both RandomType and RandomMethod are exactly "1". For
        ' example, type "1" with method "0" logs the fallback and leaves iSeedGreco unchanged.
        ' With both "1" and an empty seed nothing is logged and the template's seed stays as it
        ' was.
        If Not _blocks.Md.RandomType = "1" Or Not _blocks.Md.RandomMethod = "1" Then
            MakeLog("Random number generator method or type not available. Will use ordinary Constant-Seed type.")
        ElseIf Not _blocks.Md.RandomSeed = "" Then
            MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/iSeedGreco").InnerText = _blocks.Md.RandomSeed
        End If

        ' The remaining scalar fields are handed to Md one per call, before any search settings
        ' are written; Gammaw is the only one passed together with the units code, which is also
        ' passed separately to ProcessUnit.
        Md.ProcessVersion(_blocks.Md.Version)
        Md.ProcessGammaw(_blocks.Md.Gammaw, _blocks.Md.Units)
        Md.ProcessMaxNegPorePressure(_blocks.Md.Maxnegporepressure)
        Md.ProcessUseMaxNegPorePressure(_blocks.Md.UseMaxnegporepressure)
        Md.ProcessDirection(_blocks.Md.Direction)
        Md.ProcessMaxIter(_blocks.Md.Maxiter)
        Md.ProcessTolerence(_blocks.Md.Tolerance)
        Md.ProcessMethods(_blocks.Md.Methods)
        Md.ProcessUnit(_blocks.Md.Units)
        Md.ProcessSeismic(_blocks.Md.Seismic, _blocks.Md.Seismicv)

        ' Only the exact code "0" selects the circular branch; any other Mode value, including an
        ' empty one, is treated as non-circular.
        If _blocks.Md.Mode = "0" Then  'circular mode
            MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SlipSurfaceType").InnerText = "Circular"

            ' Circular search codes map as "0" to GridRadius, "1" to SlopeSearch and "2" to
            ' AutoRefineSearch; any other code, such as "3" or "", throws after SlipSurfaceType
            ' has already been set.
            Select Case _blocks.Md.Circularsearch
                Case "0"
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "GridRadius"
                Case "1"
                    'three-circular search
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "SlopeSearch"

                    ' Only "0" turns composite surfaces off; every other value, including an empty
                    ' string, turns them on.
                    If _blocks.threePointSearch.composite = "0" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCompositeIncluded").InnerText = "false"
                    Else
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCompositeIncluded").InnerText = "true"
                    End If

                    ' Same rule for reverse curvature: "0" gives false, anything else gives true.
                    If _blocks.threePointSearch.reverse_curvature = "0" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCrackforReverseCurvature").InnerText = "false"
                    Else
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCrackforReverseCurvature").InnerText = "true"
                    End If

                    ' The sample count is copied as raw text with no numeric check, so whatever
                    ' string the SLIDE block holds lands in NumberofSurfaces.
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/NumberofSurfaces").InnerText = _blocks.threePointSearch.samples

                    If _blocks.threePointSearch.elevation <> "" Then MakeLog("Elevation filter not available for surfaces.")
                    If _blocks.threePointSearch.elevation <> "" Then MakeLog("Minimum elevation filter not available for surfaces.")
                    ' These filters have no XML counterpart; a non-empty value is only reported
                    ' through MakeLog and otherwise dropped.
                    If _blocks.threePointSearch.depth <> "" Then MakeLog("Minimum depth filter not available for surfaces.")

                    'three-point search should store the angle in XML.
                    If _blocks.threePointSearch.upperangle <> "" Then
                        ' A non-empty upper angle is copied verbatim and enabled; no numeric or
                        ' range check happens here.
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleUpper").InnerText = "true"
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/AngleUpper").InnerText = _blocks.threePointSearch.upperangle
                    Else
                        ' When the angle is empty only the flag is cleared, so AngleUpper keeps
                        ' whatever value the template already held.
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleUpper").InnerText = "false"
                    End If

                    If _blocks.threePointSearch.lowerangle <> "" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleLower").InnerText = "true"
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/AngleLower").InnerText = _blocks.threePointSearch.lowerangle
                    Else
                        ' As for the upper angle, an empty lower angle clears only the flag and
                        ' leaves AngleLower untouched.
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleLower").InnerText = "false"
                    End If
                Case "2"
                    'Maximum Coverage search
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "AutoRefineSearch"
                    ' The four auto-refine values are copied as strings: divisions along the
                    ' slope, circles per division, iteration count and percent kept for the next
                    ' iteration.
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/AutoRefineSettings/DivisionsOnSlope").InnerText = _blocks.maxCoverageSearch.divisionsalong
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/AutoRefineSettings/RadiusPerDivision").InnerText = _blocks.maxCoverageSearch.circlesperdiv
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/AutoRefineSettings/NumberIteration").InnerText = _blocks.maxCoverageSearch.iterations
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/AutoRefineSettings/PercentageforNextIteration").InnerText = _blocks.maxCoverageSearch.percentkept

                    If _blocks.maxCoverageSearch.elevation <> "" Then MakeLog("Minimum elevation filter not available for surfaces.")
                    If _blocks.maxCoverageSearch.depth <> "" Then MakeLog("Minimum depth filter not available for surfaces.")

                    ' This branch sets the composite flag with the same "0"-means-false rule but
                    ' never writes blnCrackforReverseCurvature, which keeps its template value.
                    If _blocks.maxCoverageSearch.composite = "0" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCompositeIncluded").InnerText = "false"
                    Else
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnCompositeIncluded").InnerText = "true"
                    End If

                Case Else
                    ' Thrown after SlipSurfaceType and the Md settings have been written, so
                    ' callers that catch it hold a partly converted document.
                    Throw New NotSupportedException("SLIDE Circular search method index# " + _blocks.Md.Circularsearch + " not yet supported.")
            End Select
        Else
            MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SlipSurfaceType").InnerText = "NonCircular"

            ' Non-circular codes map as "0" and "2" to GridRadius, "1" to PathSearch and "4" to
            ' Block; any other code, such as "3", throws.
            Select Case _blocks.Md.Search
                Case "0"
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "GridRadius"
                Case "1"
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "PathSearch"
                    ' Path search reuses NumberofSurfaces for its sample count, copied as text.
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/NumberofSurfaces").InnerText = _blocks.pathSearch.samples

                    ' A non-empty segment length enables segment-length use and is copied
                    ' verbatim; an empty one only clears the flag, leaving SegmentLength as it
                    ' was.
                    If _blocks.pathSearch.length <> "" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnUseSegmentLength").InnerText = "true"
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SegmentLength").InnerText = _blocks.pathSearch.length
                    Else
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/blnUseSegmentLength").InnerText = "false"
                    End If

                    If _blocks.pathSearch.elevation <> "" Then MakeLog("Minimum elevation filter not available for surfaces.")
                    If _blocks.pathSearch.depth <> "" Then MakeLog("Minimum depth filter not available for surfaces.")

                    If _blocks.pathSearch.upperangle <> "" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleUpper").InnerText = "true"
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/AngleUpper").InnerText = _blocks.pathSearch.upperangle
                    Else
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleUpper").InnerText = "false"
                    End If

                    If _blocks.pathSearch.lowerangle <> "" Then
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleLower").InnerText = "true"
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/AngleLower").InnerText = _blocks.pathSearch.lowerangle
                    Else
                        MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/InitialAngleAtToe/blnUseAngleLower").InnerText = "false"
                    End If

                    ' Any value other than "0" is logged, including an empty string, and no convex
                    ' setting is written for path search.
                    If _blocks.pathSearch.convex <> "0" Then MakeLog("Convex-only filter not available for Path-Search surfaces.")

                    If Not _blocks.pathSearch.optimize = "0" Then
                        'Optimize
                    Else
                        'Random
                    End If
                Case "2"
                    ' Code "2" ends in the same GridRadius setting as code "0", with no further
                    ' options written.
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "GridRadius"
                Case "4"
                    'Block Search
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText = "Block"
                    ' Besides the XML sample count, block search puts its angle window on the
                    ' slope object of tempModel rather than on MyXML.
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/NumberofSurfaces").InnerText = _blocks.blockSearch.samples
                    ' CDbl converts each angle string using the current culture and throws
                    ' InvalidCastException when a value is empty or not numeric, so a missing
                    ' angle aborts the import here. For example, leftstart "135" becomes 135.0.
                    Dim myBlockParams As New Slope_DEF.BlockSearch
                    myBlockParams.AngleLeftStart = CDbl(_blocks.blockSearch.leftstart)
                    myBlockParams.AngleLeftEnd = CDbl(_blocks.blockSearch.leftend)
                    myBlockParams.AngleRightStart = CDbl(_blocks.blockSearch.rightstart)
                    myBlockParams.AngleRightEnd = CDbl(_blocks.blockSearch.rightend)
                    ' Random points are always enabled for block search, whatever the SLIDE block
                    ' contains.
                    myBlockParams.blnUseRandomPoints = True
                    ' Unlike the composite flags, these need exactly "1" to be true; "0", "" or
                    ' any other value give false.
                    myBlockParams.blnOnlyConvex = If(_blocks.blockSearch.convex = "1", True, False)
                    myBlockParams.blnEnableGrouping = If(_blocks.blockSearch.multiple_groups = "1", True, False)


                    ' The whole parameter object replaces any BlockSearch already on tempModel's
                    ' slope.
                    tempModel.svFEModelDataSource.slpSlope2D.BlockSearch = myBlockParams

                    If Not _blocks.pathSearch.random = "0" Then
                        'need to choose block males random points
                    Else
                        'Use Cautious Points
                    End If

                    If Not _blocks.pathSearch.optimize = "0" Then
                        'Optimize
                    Else
                        'Random
                    End If
                Case Else
                    Throw New NotSupportedException("SLIDE non-circular search method index# " + _blocks.Md.Search + " not yet supported.")
            End Select
        End If

        ' The Ru flag accepts only "0" or "1"; an empty or other value throws after all search
        ' settings are already written.
        Select Case _blocks.Md.WithRu
            Case "0"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ApplyRu").InnerText = "false"
            Case "1"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ApplyRu").InnerText = "true"
            Case Else
                Throw New NotSupportedException("SLIDE Ru method index# " + _blocks.Md.WithRu + " not yet supported.")
        End Select

        ' Each SLIDE groundwater keyword maps to one ICType on the single initial condition; an
        ' unknown keyword throws.
        Select Case _blocks.Md.Water
            Case "hu"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "WATER_SURFACES"
                ' With "hu" and neither water-table vertices nor piezometers, the type is
                ' downgraded to NONE. The non-short-circuit And reads piezos.Ids.Count even when
                ' vertices exist, so piezos and its Ids must never be Nothing here.
                If _blocks.waterTable.Vertices = "" And _blocks.piezos.Ids.Count = 0 Then
                    MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "NONE"
                End If
            Case "ru"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "RU_COEFFICIENT"
            Case "total head"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "DISCRETE_TOTALHEAD"
            Case "pressure head"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "DISCRETE_PRESSUREHEAD"
            Case "pore pressure"
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "DISCRETE_POREPRESSURE"
            Case "groundwater"
                ' The "groundwater" keyword maps to TRN_FROMSVFLUX; no other node is written for
                ' it in this step.
                MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Initial_Condition_Settings/Initial_Condition_List/One_Initial_Condition/ICType").InnerText = "TRN_FROMSVFLUX"
            Case Else
                Throw New NotSupportedException("SLIDE groundwater type " + _blocks.Md.Water + " not yet supported.")
        End Select

        'Finally if all was set correctly and we reached this point 
        [Enum].TryParse(MyXML.SelectSingleNode("/SVSXMLModel/SYMENIA_Front_End_Model/Model_Configurations/EvneRa_Analysis_Settings/SearchMethod").InnerText, myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod)

    End Sub


    Public Sub ReadMaterialTypes()

    End Sub



End Class
End Namespace
