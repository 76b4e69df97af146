' Parses the already-separated blocks of a Slide text file into SlideBlocks records. Each block
' kind has its own private function, which takes that block's lines and returns a filled record.
' Most parsers cut values out of a line by splitting on literal keyword tokens such as "x1:" or
' "vertices:", and keep the results as strings or numbers, often in parallel lists. Two functions
' also write into shared state: GetMaterialProperties names and colours the entries of
' convertedSoilArray and convertedSupportTypes, which must be filled before it runs, and
' GetTensionCrackProperties sets the water fill fraction on tempModel's slope tension cracks.
' Unrecognised keywords and options are reported through MakeLog and skipped, while a malformed
' line surfaces as an indexing or parse exception.
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports System.Runtime.InteropServices
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels

Namespace SlideConverter
Partial Public Class ImportSlideFile

    ''' <summary>
    ''' Reads one line per soil followed by one line per support type, so lines must hold at least
    ''' convertedSoilArray.Count + convertedSupportTypes.Count entries in that order. Each line is
    ''' cut at "red:": the part before it is the lowercased material name, and the part after it
    ''' holds the colour values.
    ''' </summary>
    Private Function GetMaterialProperties(ByVal lines As List(Of String)) As SlideBlocks.MaterialProperties
        Dim MaterialProperties As New SlideBlocks.MaterialProperties
        MaterialProperties.MaterialNames = New List(Of String)
        MaterialProperties.blues = New List(Of String)
        MaterialProperties.greens = New List(Of String)
        MaterialProperties.reds = New List(Of String)
        MaterialProperties.hatchs = New List(Of String)

        Dim spaceSplitter() As String = {" "}
        Dim colonSplitter() As String = {":"}
        Dim redSplitter() As String = {"red:"}

        ' The loop bound comes from convertedSoilArray, not from lines, so soil k is matched to
        ' lines(k) purely by position.
        For mt = 0 To convertedSoilArray.Count - 1
            Dim strname As String = lines(mt).Split(redSplitter, StringSplitOptions.RemoveEmptyEntries)(0).Trim.ToLower
            Dim strcolors As String = lines(mt).Split(redSplitter, StringSplitOptions.RemoveEmptyEntries)(1).Trim.ToLower

            MaterialProperties.MaterialNames.Add(strname.Trim)

            ' The name is read back through GetLast from the list it was just added to, so
            ' MaterialNames and the soil entries stay in step.
            convertedSoilArray(mt).SoilName = GetLast(MaterialProperties.MaterialNames)
            ' For a colour part such as "255 green: 128 blue: 64 hatch: 3", splitting on ":" gives
            ' "255 green", " 128 blue", " 64 hatch" and " 3". The first space-separated word of
            ' pieces 0, 1 and 2 is red, green and blue, here "255", "128" and "64".
            MaterialProperties.reds.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(0).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))
            MaterialProperties.greens.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(1).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))
            MaterialProperties.blues.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(2).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))

            convertedSoilArray(mt).FillColorName = SOIL_COLOR.CUSTOM_COLOR
            ' Int turns each stored token into a whole number. Each component must lie from 0 to
            ' 255, or Color.FromArgb throws an ArgumentException.
            convertedSoilArray(mt).CustomColor = Color.FromArgb(Int(GetLast(MaterialProperties.reds)), Int(GetLast(MaterialProperties.greens)), Int(GetLast(MaterialProperties.blues)))

            ' A hatch is stored only when the word appears, so hatchs can be shorter than
            ' MaterialNames and its indexes need not match the material order. In the example
            ' above, piece 3 gives "3".
            If strcolors.Contains("hatch") Then
                MaterialProperties.hatchs.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(3).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))
            End If
        Next

        'Support Properties
        For mt = convertedSoilArray.Count To convertedSoilArray.Count + convertedSupportTypes.Count - 1

            ' Support lines follow the soil lines, so mt keeps counting from
            ' convertedSoilArray.Count and mt minus that count indexes convertedSupportTypes. With
            ' 4 soils and 2 supports, lines(4) and lines(5) fill supports 0 and 1, and
            ' MaterialNames ends up holding all six names.
            Dim strname As String = lines(mt).Split(redSplitter, StringSplitOptions.RemoveEmptyEntries)(0).Trim.ToLower
            Dim strcolors As String = lines(mt).Split(redSplitter, StringSplitOptions.RemoveEmptyEntries)(1).Trim.ToLower

            MaterialProperties.MaterialNames.Add(strname.Trim)

            convertedSupportTypes(mt - convertedSoilArray.Count).supportName = GetLast(MaterialProperties.MaterialNames)
            MaterialProperties.reds.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(0).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))
            MaterialProperties.greens.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(1).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))
            MaterialProperties.blues.Add(strcolors.Split(colonSplitter, StringSplitOptions.None)(2).Split(spaceSplitter, StringSplitOptions.RemoveEmptyEntries)(0))

            ' Supports get only a colour; no hatch is read for them, even when the line contains
            ' one.
            convertedSupportTypes(mt - convertedSoilArray.Count).Color = Color.FromArgb(Int(GetLast(MaterialProperties.reds)), Int(GetLast(MaterialProperties.greens)), Int(GetLast(MaterialProperties.blues)))
        Next

        Return MaterialProperties
    End Function


    ''' <summary>
    ''' Each line describes one grid, with keys in the fixed order x1, y1, x2, y2, nx, ny,
    ''' unique_id. Every value is the text between its key and the next key, so a reordered line
    ''' breaks the parse.
    ''' </summary>
    Private Function GetGrids(ByVal lines As List(Of String)) As SlideBlocks.grids
        Dim grids As New SlideBlocks.grids
        grids.Numbers = New List(Of String)
        grids.X1s = New List(Of Double)
        grids.Y1s = New List(Of Double)
        grids.X2s = New List(Of Double)
        grids.Y2s = New List(Of Double)
        grids.nxs = New List(Of Integer)
        grids.nys = New List(Of Integer)

        Dim X1Splitter() As String = {"x1:"}
        Dim Y1Splitter() As String = {"y1:"}
        Dim X2Splitter() As String = {"x2:"}
        Dim Y2Splitter() As String = {"y2:"}
        Dim nxSplitter() As String = {"nx:"}
        Dim nySplitter() As String = {"ny:"}
        Dim unique_idSplitter() As String = {"unique_id:"}
        For g = 0 To lines.Count - 1
            ' The grid number is whatever precedes "x1:", with a trailing colon removed, so "1:
            ' x1: ..." gives "1".
            grids.Numbers.Add(lines(g).Split(X1Splitter, StringSplitOptions.None)(0).Trim.TrimEnd(":").ToLower)
            ' InvariantCulture makes the parse expect a period as the decimal separator whatever
            ' the machine locale; text that is not a number throws FormatException.
            grids.X1s.Add(Double.Parse(lines(g).Split(X1Splitter, StringSplitOptions.None)(1).Split(Y1Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower, System.Globalization.CultureInfo.InvariantCulture))
            grids.Y1s.Add(Double.Parse(lines(g).Split(Y1Splitter, StringSplitOptions.None)(1).Split(X2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower, System.Globalization.CultureInfo.InvariantCulture))
            grids.X2s.Add(Double.Parse(lines(g).Split(X2Splitter, StringSplitOptions.None)(1).Split(Y2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower, System.Globalization.CultureInfo.InvariantCulture))
            grids.Y2s.Add(Double.Parse(lines(g).Split(Y2Splitter, StringSplitOptions.None)(1).Split(nxSplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower, System.Globalization.CultureInfo.InvariantCulture))
            ' nx and ny are parsed as Double and then narrowed to Integer on Add by Visual Basic's
            ' implicit conversion, which rounds to a whole number.
            grids.nxs.Add(Double.Parse(lines(g).Split(nxSplitter, StringSplitOptions.None)(1).Split(nySplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower, System.Globalization.CultureInfo.InvariantCulture))
            ' When "unique_id:" is absent, the inner split returns the whole remainder, so ny is
            ' still read as long as nothing else follows it.
            grids.nys.Add(Double.Parse(lines(g).Split(nySplitter, StringSplitOptions.None)(1).Split(unique_idSplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower, System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return grids
    End Function

    ''' <summary>
    ''' Only the first line is read: the text after "slices:" becomes nSlice, trimmed, lowercased
    ''' and stripped of a trailing colon. An empty list or a line without "slices:" throws an index
    ''' exception.
    ''' </summary>
    Private Function GetSlices(ByVal lines As List(Of String)) As SlideBlocks.slices
        Dim slices As New SlideBlocks.slices
        slices.nSlice = Nothing
        Dim slicesSplitter() As String = {"slices:"}

        slices.nSlice = lines(0).Split(slicesSplitter, StringSplitOptions.None)(1).Trim.TrimEnd(":").ToLower
        Return slices
    End Function

    ''' <summary>
    ''' All lines are joined with spaces into one string, so readClause searches the whole block as
    ''' one text regardless of where the lines break.
    ''' </summary>
    Private Function GetGridSearch(ByVal lines As List(Of String)) As SlideBlocks.gridSearch

        Dim gs As New SlideBlocks.gridSearch
        gs.rinc = Nothing
        gs.composite = Nothing
        gs.reverse_curvature = Nothing

        Dim temp As String = ""
        For l = 0 To lines.Count - 1
            temp += lines(l) & " "
        Next

        gs.rinc = readClause(temp, "rinc")

        gs.composite = readClause(temp, "composite")
        gs.reverse_curvature = readClause(temp, "reverse_curvature")
        ' These checks are case-sensitive substring tests on the joined text, so any occurrence of
        ' the word triggers the log. The filter values themselves are not read.
        If temp.Contains("depth") Then MakeLog("Minimum Depth filter not available for Grid Search method.")
        If temp.Contains("elevation") Then MakeLog("Minimum Elevation filter not available for Grid Search method.")
        Return gs
    End Function

    ''' <summary>
    ''' Each line has the form "&lt;number&gt; vertices: [ ... ]". The number is the lowercased text
    ''' before "vertices:", and the vertex list is kept as the raw text between the first "[" and
    ''' the first "]" after it.
    ''' </summary>
    Private Function GetTensionCrack(ByVal lines As List(Of String)) As SlideBlocks.tensionCrack
        Dim tensionCrack As New SlideBlocks.tensionCrack
        tensionCrack.Numbers = New List(Of String)
        tensionCrack.vertices = New List(Of String)
        Dim tensionSplitter() As String = {"vertices:"}
        For t = 0 To lines.Count - 1
            Dim num As String = lines(t).Split(tensionSplitter, StringSplitOptions.None)(0).Trim.ToLower
            Dim verticies As String = lines(t).Split(tensionSplitter, StringSplitOptions.None)(1).Trim.ToLower.Split("[")(1).Split("]")(0)

            tensionCrack.Numbers.Add(num)
            tensionCrack.vertices.Add(verticies)
        Next

        Return tensionCrack
    End Function

    ''' <summary>
    ''' Each line is one "keyword: value" pair. The keyword is lowercased for matching, while the
    ''' value is only trimmed and stored as text. Text after a second colon is dropped, a line
    ''' without a colon throws IndexOutOfRangeException, and a repeated keyword overwrites the
    ''' earlier value.
    ''' </summary>
    Private Function getThreePointSearch(ByVal lines As List(Of String)) As SlideBlocks.threePointSearch
        Dim threePointSearch As New SlideBlocks.threePointSearch

        For l = 0 To lines.Count - 1
            Dim slideKeyWord As String = lines(l).Split(":")(0).Trim.ToLower
            Dim slideValue As String = lines(l).Split(":")(1).Trim

            Select Case slideKeyWord
                Case "composite"
                    threePointSearch.composite = slideValue
                Case "reverse_curvature"
                    threePointSearch.reverse_curvature = slideValue
                Case "samples"
                    threePointSearch.samples = slideValue
                Case "elevation"
                    threePointSearch.elevation = slideValue
                Case "depth"
                    threePointSearch.depth = slideValue
                Case "upperangle"
                    threePointSearch.upperangle = slideValue
                Case "lowerangle"
                    threePointSearch.lowerangle = slideValue
                Case "random"
                    threePointSearch.random = slideValue
                Case "weightlower"
                    threePointSearch.weightlower = slideValue
                ' Unknown keywords are logged and skipped, so the rest of the block is still read.
                Case Else
                    MakeLog("Threepoint Search KeyWord Not Supported: " & slideKeyWord)
            End Select
        Next

        Return threePointSearch
    End Function

    ''' <summary>
    ''' Uses the same keyword: value line scheme as getThreePointSearch, with its own set of
    ''' accepted keywords.
    ''' </summary>
    Private Function getMaxCoverageSearch(ByVal lines As List(Of String)) As SlideBlocks.maxCoverageSearch
        Dim maxCoverageSearch As New SlideBlocks.maxCoverageSearch

        For l = 0 To lines.Count - 1
            Dim slideKeyWord As String = lines(l).Split(":")(0).Trim.ToLower
            Dim slideValue As String = lines(l).Split(":")(1).Trim

            Select Case slideKeyWord
                Case "divisionsalong"
                    maxCoverageSearch.divisionsalong = slideValue
                Case "circlesperdiv"
                    maxCoverageSearch.circlesperdiv = slideValue
                Case "iterations"
                    maxCoverageSearch.iterations = slideValue
                Case "percentkept"
                    maxCoverageSearch.percentkept = slideValue
                Case "elevation"
                    maxCoverageSearch.elevation = slideValue
                Case "depth"
                    maxCoverageSearch.depth = slideValue
                Case "composite"
                    maxCoverageSearch.composite = slideValue
                Case Else
                    MakeLog("Max coverage Search KeyWord Not Supported: " & slideKeyWord)
            End Select
        Next

        Return maxCoverageSearch
    End Function

    ''' <summary>
    ''' Uses the same line scheme as getThreePointSearch; unknown keywords are logged under the
    ''' non-circular block search label.
    ''' </summary>
    Private Function getBlockSearch(ByVal lines As List(Of String)) As SlideBlocks.blockSearch
        Dim blockSearch As New SlideBlocks.blockSearch

        For l = 0 To lines.Count - 1
            Dim slideKeyWord As String = lines(l).Split(":")(0).Trim.ToLower
            Dim slideValue As String = lines(l).Split(":")(1).Trim

            Select Case slideKeyWord
                Case "samples"
                    blockSearch.samples = slideValue
                Case "leftstart"
                    blockSearch.leftstart = slideValue
                Case "leftend"
                    blockSearch.leftend = slideValue
                Case "rightstart"
                    blockSearch.rightstart = slideValue
                Case "rightend"
                    blockSearch.rightend = slideValue
                Case "random"
                    blockSearch.random = slideValue
                Case "convex"
                    blockSearch.convex = slideValue
                Case "optimize"
                    blockSearch.optimize = slideValue
                Case "multiple_groups"
                    blockSearch.multiple_groups = slideValue
                Case Else
                    MakeLog("Non-Circular Block Search KeyWord Not Supported: " & slideKeyWord)
            End Select
        Next

        Return blockSearch
    End Function

    ''' <summary>
    ''' Uses the same line scheme as getThreePointSearch; unknown keywords are logged under the
    ''' non-circular path search label.
    ''' </summary>
    Private Function getPathSearch(ByVal lines As List(Of String)) As SlideBlocks.pathSearch
        Dim pathSearch As New SlideBlocks.pathSearch

        For l = 0 To lines.Count - 1
            Dim slideKeyWord As String = lines(l).Split(":")(0).Trim.ToLower
            Dim slideValue As String = lines(l).Split(":")(1).Trim

            Select Case slideKeyWord
                Case "samples"
                    pathSearch.samples = slideValue
                Case "length"
                    pathSearch.length = slideValue
                Case "elevation"
                    pathSearch.elevation = slideValue
                Case "depth"
                    pathSearch.depth = slideValue
                Case "upperangle"
                    pathSearch.upperangle = slideValue
                Case "lowerangle"
                    pathSearch.lowerangle = slideValue
                Case "random"
                    pathSearch.random = slideValue
                Case "convex"
                    pathSearch.convex = slideValue
                Case "optimize"
                    pathSearch.optimize = slideValue
                Case Else
                    MakeLog("Non-Circular Path Search KeyWord Not Supported: " & slideKeyWord)
            End Select
        Next

        Return pathSearch
    End Function

    ''' <summary>
    ''' Only the first line is used; its vertex list is the text between the first "[" and "]" after
    ''' "vertices:". An empty block returns a record whose Vertices was never set.
    ''' </summary>
    Private Function GetWaterTable(ByVal lines As List(Of String)) As SlideBlocks.waterTable
        Dim WaterTable As New SlideBlocks.waterTable
        If lines.Count > 0 Then
            Dim vertexSplitter As String = "vertices:"
            Dim verticies As String = lines(0).Split(New String() {vertexSplitter}, StringSplitOptions.None)(1).Trim.ToLower.Split("[")(1).Split("]")(0)
            WaterTable.Vertices = verticies
        End If

        Return WaterTable
    End Function

    ''' <summary>
    ''' Applies the same parsing as GetWaterTable to the drawdown line block.
    ''' </summary>
    Private Function GetDrawdownLine(ByVal lines As List(Of String)) As SlideBlocks.drawdownLine
        Dim drawdownLine As New SlideBlocks.drawdownLine
        If lines.Count > 0 Then
            Dim vertexSplitter As String = "vertices:"
            Dim verticies As String = lines(0).Split(New String() {vertexSplitter}, StringSplitOptions.None)(1).Trim.ToLower.Split("[")(1).Split("]")(0)
            drawdownLine.Vertices = verticies
        End If

        Return drawdownLine
    End Function

    ''' <summary>
    ''' Reads only the first line, as whitespace-separated words, expecting "type: &lt;kind&gt;"
    ''' and, for kind depth, "waterdepth: &lt;value&gt;" after it. Besides filling the record, it
    ''' sets PctFilled on tempModel's slope tension cracks, so tempModel must be set up before this
    ''' runs.
    ''' </summary>
    Private Function GetTensionCrackProperties(ByVal lines As List(Of String)) As SlideBlocks.tensionCrackProperties
        Dim tensionCrackProperties As New SlideBlocks.tensionCrackProperties

        Dim words() As String = lines(0).Split({" "}, StringSplitOptions.RemoveEmptyEntries)
        Dim wordnr As Integer = 0

        ' Words are compared exactly, without lowercasing, so "Type:" or "Dry" fall through to the
        ' logging branches. wordnr counts the words consumed and is reported in the log message.
        If words(wordnr) <> "type:" Then
            MakeLog("Unknown keyword in Tension Crack Properties block, word number " & wordnr)
        Else
            wordnr += 1
            ' type is stored even when it is not one of the handled kinds.
            tensionCrackProperties.type = words(wordnr)
            Select Case words(wordnr)
                Case "dry"
                    tempModel.svFEModelDataSource.slpSlope2D.TensionCracks.PctFilled = 0
                ' Depth-based water is approximated as half full, and the water depth is still
                ' read into the record. If the line ends after "depth", indexing the next word
                ' throws IndexOutOfRangeException.
                Case "depth"
                    MakeLog("Tension crack water condition 'depth' is not supported. Will consider 50% filled by water. ")
                    tempModel.svFEModelDataSource.slpSlope2D.TensionCracks.PctFilled = 0.5
                    wordnr += 1
                    If words(wordnr) <> "waterdepth:" Then
                        MakeLog("Unknown keyword in Tension Crack Properties block, word number " & wordnr)
                    Else
                        wordnr += 1
                        tensionCrackProperties.waterDepth = words(wordnr)
                    End If
                Case "filled"
                    tempModel.svFEModelDataSource.slpSlope2D.TensionCracks.PctFilled = 1
                Case "intersect"
                    tempModel.svFEModelDataSource.slpSlope2D.TensionCracks.PctFilled = 0.5
                    MakeLog("Tension crack water property ""Use Water Table"" not available. Will use 50% filled by water.")
                ' Unknown kinds only log, leaving PctFilled as it was.
                Case Else
                    MakeLog("Uknown keyword in Tension Crack Properties block: " & words(wordnr))
            End Select
        End If

        Return tensionCrackProperties
    End Function

    ''' <summary>
    ''' The block is a sequence of functions, each a header line followed by as many data lines as
    ''' the header's vertex count. The number, type and vertex count come from whitespace-separated
    ''' words 0, 2 and 4, skipping the words between them, and the name is everything after "name:
    ''' ".
    ''' </summary>
    Private Function GetStrengthFunctions(ByVal lines As List(Of String)) As SlideBlocks.strengthFunctions

        Dim strengths As New SlideBlocks.strengthFunctions

        strengths.funcNumbers = New List(Of Integer)
        strengths.funcTypes = New List(Of Integer)
        strengths.funcVertices = New List(Of Integer)
        strengths.funcNames = New List(Of String)
        strengths.funcData = New List(Of List(Of String))


        ' i starts at 0 by Visual Basic's default. It advances both for the header and inside the
        ' inner loop, so each pass of the While consumes one whole function.
        Dim i As Integer
        While i < lines.Count

            strengths.funcNumbers.Add(Int(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(0)))
            strengths.funcTypes.Add(Int(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(2)))
            strengths.funcVertices.Add(Int(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(4)))
            strengths.funcNames.Add(lines(i).Split({"name: "}, StringSplitOptions.RemoveEmptyEntries)(1))

            i += 1

            strengths.funcData.Add(New List(Of String))

            For k = 0 To GetLast(strengths.funcVertices) - 1
                GetLast(strengths.funcData).Add(lines(i))
                i += 1
            Next

        End While

        Return strengths

    End Function

    ''' <summary>
    ''' Each line is one point: whitespace-separated words 0, 2, 4 and 6 give the point number, x, y
    ''' and value, and the words between them are skipped.
    ''' </summary>
    Private Function GetPorePressures(ByVal lines As List(Of String)) As SlideBlocks.porePressures
        Dim pps As New SlideBlocks.porePressures
        Dim i As Integer = 0
        pps.pointNumbers = New List(Of Long)
        pps.xs = New List(Of Double)
        pps.ys = New List(Of Double)
        pps.vs = New List(Of Double)

        While i < lines.Count
            ' The string words are converted to Long and Double by Visual Basic's implicit
            ' conversion on Add, which follows the current culture, unlike the InvariantCulture
            ' parse in GetGrids.
            pps.pointNumbers.Add(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(0))
            pps.xs.Add(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(2))
            pps.ys.Add(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(4))
            pps.vs.Add(lines(i).Split({" "}, StringSplitOptions.RemoveEmptyEntries)(6))
            i += 1
        End While

        Return pps

    End Function


End Class

End Namespace
