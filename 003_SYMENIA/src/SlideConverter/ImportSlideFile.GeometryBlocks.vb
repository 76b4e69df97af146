' Turns the text lines of a SLIDE model file's blocks into typed block objects: the model
' description, vertices, search centres, cells, slope limits and geometry records. Each function
' receives the lines of a single block and returns a new object. List-valued blocks are filled in
' parallel, so one index refers to the same record in every list. Every number is parsed with the
' invariant culture, so the decimal separator is a point. GetSlopeLimits reads Cells from the
' AllSlideBlocks it is given, so the cells must be filled before it is called. A line that does
' not match the expected layout throws instead of being skipped, while an unknown description
' keyword is only logged through MakeLog.
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SlideConverter.ImportSlideFile
Imports SYMENIA.SlideConverter.SlideBlocks
Imports SYMENIA.CalroTec

Namespace SlideConverter
Partial Public Class ImportSlideFile

    ''' <summary>
    ''' Each line must be "keyword: value". A line without a colon throws. All text after the
    ''' first colon is kept, so a value may itself hold a colon.
    ''' </summary>
    Private Function ReadModelDescription(lines As List(Of String)) As ModelDescription

        ' The block starts with its property defaults, so an empty list returns it unchanged, and
        ' a keyword that never appears keeps its default.
        Dim NewBlock = New ModelDescription

        For i As Integer = 0 To lines.Count - 1
            ' The keyword is trimmed and lowercased, so "Version :" and "version:" both match the
            ' lowercase cases below; the value only loses surrounding whitespace and keeps its
            ' case.
            Dim keyword As String = lines(i).Split(":")(0).Trim.ToLower
            Dim value As String = lines(i).Split(New Char() {":"c}, 2)(1).Trim

            ' reads values into block properties
            Select Case keyword

                ' Values are stored as they were read and are not checked here; if a keyword
                ' appears twice, the later line overwrites the earlier value.
                Case "version"
                    NewBlock.Version = value
                Case "methods"
                    NewBlock.Methods = value

                Case "units"
                    NewBlock.Units = value
                Case "seismic"
                    NewBlock.Seismic = value
                Case "seismicv"
                    NewBlock.Seismicv = value
                Case "water"
                    NewBlock.Water = value
                Case "direction"
                    NewBlock.Direction = value
                Case "tolerance"
                    NewBlock.Tolerance = value
                Case "maxiter"
                    NewBlock.Maxiter = value
                Case "malpha"
                    NewBlock.Malpha = value
                Case "tensile check"
                    NewBlock.TensileCheck = value
                Case "tensile percentage"
                    NewBlock.TensilePercentage = value
                Case "corpeng_check"
                    NewBlock.CorpengCheck = value
                Case "corpeng_val"
                    NewBlock.CorpengVal = value
                Case "apply_support_to_interslice"
                    NewBlock.ApplySupportToInterslice = value
                Case "check_min_lambda"
                    NewBlock.CheckMinLambda = value
                Case "check_max_lambda"
                    NewBlock.CheckMaxLambda = value
                Case "min_lambda"
                    NewBlock.MinLambda = value
                Case "max_lambda"
                    NewBlock.MaxLambda = value
                Case "check_discard_below_fs"
                    NewBlock.CheckDiscardBelowFs = value
                Case "check_discard_above_fs"
                    NewBlock.CheckDiscardAboveFs = value
                Case "discard_below_fs_val"
                    NewBlock.DiscardBelowFsVal = value
                Case "discard_above_fs_val"
                    NewBlock.DiscardAboveFsVal = value
                Case "init_trial_fs"
                    NewBlock.InitTrialFs = value
                Case "max_change_fs"
                    NewBlock.MaxChangeFs = value
                Case "min_fs_iter"
                    NewBlock.MinFsIter = value
                Case "check_min_fs_iter"
                    NewBlock.CheckMinFsIter = value
                Case "check_max_change_fs"
                    NewBlock.CheckMaxChangeFs = value
                Case "steffensen"
                    NewBlock.Steffensen = value
                Case "gammaw"
                    NewBlock.Gammaw = value
                Case "maxnegporepressure"
                    NewBlock.Maxnegporepressure = value
                Case "usemaxnegporepressure"
                    NewBlock.UseMaxnegporepressure = value
                Case "mode"
                    NewBlock.Mode = value
                Case "search"
                    NewBlock.Search = value
                Case "circularsearch"
                    NewBlock.Circularsearch = value
                Case "datamode"
                    NewBlock.Datamode = value
                Case "nummaterials"
                    NewBlock.Nummaterials = value
                Case "numanchors"
                    NewBlock.Numanchors = value
                Case "discretized"
                    NewBlock.Discretized = value
                Case "fea mesh exists"
                    NewBlock.FeaMeshExists = value
                Case "probability_analysis"
                    NewBlock.ProbabilityAnalysis = value
                Case "sensitivity analysis"
                    NewBlock.SensitivityAnalysis = value
                Case "random_type"
                    NewBlock.RandomType = value
                Case "random_method"
                    NewBlock.RandomMethod = value
                Case "random_seed"
                    NewBlock.RandomSeed = value
                Case "with_ru"
                    NewBlock.WithRu = value
                Case "seismic_stage2"
                    NewBlock.SeismicStage2 = value
                Case "transient"
                    NewBlock.Transient = value
                Case "design_selection"
                    NewBlock.DesignSelection = value
                Case "singlesource"
                    NewBlock.SingleSource = value
                Case "advanced_options"
                    NewBlock.AdvancedOptions = value
                Case "advanced_options_type"
                    NewBlock.AdvancedOptionsType = value
                Case "advanced_options_rdd_method"
                    NewBlock.AdvancedOptionsRddMethod = value
                Case "time_units"
                    NewBlock.TimeUnits = value
                Case "permeability_units_imperial"
                    NewBlock.PermeabilityUnitsImperial = value
                Case "permeability_units_metric"
                    NewBlock.PermeabilityUnitsMetric = value
                Case "use_date_for_stages"
                    NewBlock.UseDateForStages = value
                Case "stage_names"
                    NewBlock.StageNames = value
                Case "interp"
                    NewBlock.interp = value
                    ' The interp value is stored whatever it is; for anything other than "0", the
                    ' only effect is a log entry saying spline interpolation is used instead.
                    If value <> "0" Then
                        MakeLog("Discrete points interpolation method" & value & "not available. Will use Spline interpolation.")
                    End If

                Case "title"
                    NewBlock.Title = value
                Case "str_analysis"
                Case "str_author"
                    NewBlock.StrAuthor = value
                Case "str_date_created"
                    NewBlock.StrDateCreated = value
                Case "str_company"
                    NewBlock.StrCompany = value
                Case "str_comments1"
                    NewBlock.StrComments1 = value
                Case "str_comments2"
                    NewBlock.StrComments2 = value
                Case "str_comments3"
                    NewBlock.StrComments3 = value
                Case "str_comments4"
                    NewBlock.StrComments4 = value
                Case "str_comments5"
                    NewBlock.StrComments5 = value


                ' An unrecognised keyword is logged and the loop moves on, so extra keys in the
                ' block do not stop the import.
                Case Else
                    MakeLog("SLIDE Model Description block KeyWord Not Supported: " & keyword)

            End Select

        Next i

        Return NewBlock
    End Function


    ''' <summary>
    ''' Reads one vertex per line in the layout "&lt;number&gt; x: &lt;x&gt; y: &lt;y&gt;", for
    ''' example "1 x: 10.5 y: -3.25", which gives number "1", X 10.5 and Y -3.25.
    ''' </summary>
    Private Function GetVertices(lines As List(Of String)) As Vertices

        Dim NewBlock = New Vertices

        NewBlock.Numbers = New List(Of String)
        NewBlock.Xs = New List(Of Double)
        NewBlock.Ys = New List(Of Double)


        Dim sepX() As String = {"x:"}
        Dim sepY() As String = {"y:"}

        For i As Integer = 0 To lines.Count - 1

            ' The vertex number is kept as lowercased text, not parsed, and is whatever precedes
            ' the first "x:".
            Dim number As String = lines(i).Split(sepX, StringSplitOptions.None)(0).Trim.ToLower
            ' X is the text between "x:" and "y:"; TrimStart drops any extra colon left after the
            ' separator, and a line without "x:" or "y:" throws when index 1 is read.
            Dim x As String = lines(i).Split(sepX, StringSplitOptions.None)(1).Split(sepY, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
            Dim y As String = lines(i).Split(sepX, StringSplitOptions.None)(1).Split(sepY, StringSplitOptions.None)(1).Trim.TrimStart(":").ToLower

            NewBlock.Numbers.Add(number)
            ' Double.Parse uses the invariant culture, so the decimal separator is a point. Vertex coordinates are
            ' rounded with RoundToFullDec.
            NewBlock.Xs.Add(Double.Parse(x, System.Globalization.CultureInfo.InvariantCulture).RoundToFullDec)
            NewBlock.Ys.Add(Double.Parse(y, System.Globalization.CultureInfo.InvariantCulture).RoundToFullDec)

        Next i

        Return NewBlock

    End Function


    ''' <summary>
    ''' Reads one search centre per line in the layout "&lt;number&gt; x: &lt;x&gt; y: &lt;y&gt; r:
    ''' &lt;r&gt;", for example "3 x: 1 y: 2 r: 5", which gives X 1, Y 2 and R 5.
    ''' </summary>
    Private Function GetCenters(lines As List(Of String)) As Centers

        Dim NewBlock = New Centers

        NewBlock.Numbers = New List(Of String)
        NewBlock.Xs = New List(Of Double)
        NewBlock.Ys = New List(Of Double)
        NewBlock.Rs = New List(Of Double)

        Dim sepX() As String = {"x:"}
        Dim sepY() As String = {"y:"}
        Dim sepR() As String = {"r:"}

        For i As Integer = 0 To lines.Count - 1

            Dim number As String = lines(i).Split(sepX, StringSplitOptions.None)(0).Trim.ToLower
            Dim x As String = lines(i).Split(sepX, StringSplitOptions.None)(1).Split(sepY, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
            ' Y is cut from the whole line after "y:" rather than from the x remainder, and ends
            ' at "r:"; R is everything after "r:".
            Dim y As String = lines(i).Split(sepY, StringSplitOptions.None)(1).Split(sepR, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
            Dim r As String = lines(i).Split(sepY, StringSplitOptions.None)(1).Split(sepR, StringSplitOptions.None)(1).Trim.TrimStart(":").ToLower

            NewBlock.Numbers.Add(number)
            ' Unlike vertices, centre coordinates and radii are stored without RoundToFullDec.
            NewBlock.Xs.Add(Double.Parse(x, System.Globalization.CultureInfo.InvariantCulture))
            NewBlock.Ys.Add(Double.Parse(y, System.Globalization.CultureInfo.InvariantCulture))
            NewBlock.Rs.Add(Double.Parse(r, System.Globalization.CultureInfo.InvariantCulture))

        Next i

        Return NewBlock

    End Function

    ''' <summary>
    ''' Reads one cell per line in the layout "&lt;number&gt; vertices: [&lt;list&gt;] material:
    ''' &lt;m&gt;", for example "2 vertices: [1 2 3 4] material: 1", which gives number "2",
    ''' vertices "1 2 3 4" and material "1".
    ''' </summary>
    Private Function GetCells(lines As List(Of String)) As Cells

        Dim NewBlock = New Cells

        NewBlock.Numbers = New List(Of String)
        NewBlock.Vertices = New List(Of String)
        NewBlock.Materials = New List(Of String)

        Dim verticesSep() As String = {"vertices:"}
        Dim materialSep() As String = {"material:"}

        For i As Integer = 0 To lines.Count - 1

            Dim number As String = lines(i).Split(verticesSep, StringSplitOptions.None)(0).Trim.ToLower
            ' The vertex list is kept as the raw text between the square brackets, not split into
            ' indices; a missing "[" makes index 1 throw.
            Dim vertices As String = lines(i).Split(verticesSep, StringSplitOptions.None)(1).Split(materialSep, StringSplitOptions.None)(0).Trim.ToLower.Split("[")(1).Split("]")(0)
            ' The material is everything after "material:", trimmed and lowercased.
            Dim material As String = lines(i).Split(materialSep, StringSplitOptions.None)(1).Trim.ToLower

            NewBlock.Numbers.Add(number)
            NewBlock.Vertices.Add(vertices)
            NewBlock.Materials.Add(material)

        Next i

        Return NewBlock

    End Function

    ''' <summary>
    ''' Gets a slope limit from line
    ''' </summary>
    ''' <param name="line">Line containing limit info</param>
    ''' <param name="slideBlocks">Slide blocks to be used</param>
    ''' <returns>Slope limit built from line and block informations</returns>
    Private Function GetSlopeLimits(line As String, slideBlocks As AllSlideBlocks) As SlopeLimit

        ' The second pair of points stays at its default values unless the line contains "x3:".
        Dim NewBlock = New SlopeLimit

        ' Cells must already be set on slideBlocks, because its Numbers list is read here; with no
        ' cells the line is not parsed at all.
        If slideBlocks.Cells.Numbers.Count > 0 Then

            Dim x1Sep() As String = {"x1:"}
            Dim x2Sep() As String = {"x2:"}
            Dim x3Sep() As String = {"x3:"}
            Dim x4Sep() As String = {"x4:"}
            Dim y1Sep() As String = {"y1:"}
            Dim y2Sep() As String = {"y2:"}
            Dim y3Sep() As String = {"y3:"}
            Dim y4Sep() As String = {"y4:"}

            ' Each coordinate is the text between its own label and the next one, so labels must
            ' come in the order x1, y1, x2, y2, x3, y3, x4, y4; for example, "x1: 0 y1: 10 x2: 50
            ' y2: 10" gives X1 0, Y1 10, X2 50 and Y2 10.
            Dim X1 As Double = Double.Parse(line.Split(x1Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(y1Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)
            Dim Y1 As Double = Double.Parse(line.Split(y1Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(x2Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)

            Dim X2 As Double = Double.Parse(line.Split(x2Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(y2Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)
            ' When "x3:" is absent, splitting on it returns the whole remainder, so Y2 takes all
            ' the text after "y2:".
            Dim Y2 As Double = Double.Parse(line.Split(y2Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(x3Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)

            NewBlock.X1 = X1
            NewBlock.X2 = X2

            NewBlock.Y1 = Y1
            NewBlock.Y2 = Y2

            NewBlock.secondaryLimit = False

            ' The split leaves the line unchanged only when "x3:" does not occur, so a difference
            ' means a second pair of points follows; appending "x3: 5 y3: 9 x4: 45 y4: 9" to the
            ' example sets secondaryLimit and stores those four values.
            If line.Split(x3Sep, StringSplitOptions.None)(0) <> line Then
                NewBlock.secondaryLimit = True
                Dim X3 As Double = Double.Parse(line.Split(x3Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(y3Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)
                Dim Y3 As Double = Double.Parse(line.Split(y3Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(x4Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)

                Dim X4 As Double = Double.Parse(line.Split(x4Sep, StringSplitOptions.None)(1).Trim.ToLower.Split(y4Sep, StringSplitOptions.None)(0).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)
                ' Y4 is the last label, so it takes all the remaining text after "y4:".
                Dim Y4 As Double = Double.Parse(line.Split(y4Sep, StringSplitOptions.None)(1).Trim.ToLower, System.Globalization.CultureInfo.InvariantCulture)

                NewBlock.X3 = X3
                NewBlock.X4 = X4

                NewBlock.Y3 = Y3
                NewBlock.Y4 = Y4

            End If

        Else

            ' With no cells, the first pair of points is set to Double.MaxValue instead of read
            ' coordinates, and secondaryLimit stays at its default.
            NewBlock.X1 = Double.MaxValue
            NewBlock.X2 = Double.MaxValue
            NewBlock.Y1 = Double.MaxValue
            NewBlock.Y2 = Double.MaxValue

        End If

        Return NewBlock
    End Function

    ''' <summary>
    ''' The records carry no labels, so the position of each space-separated field decides its
    ''' meaning.
    ''' </summary>
    Private Function GetGeometryInfos(lines As List(Of String)) As GeometryInfos

        Dim NewBlock = New GeometryInfos

        NewBlock.MaterialType = New List(Of String)
        NewBlock.EndFlag = New List(Of String)
        NewBlock.Vertex_X = New List(Of Double)
        NewBlock.Vertex_Y = New List(Of Double)
        NewBlock.Disc_XY = New List(Of Double)
        NewBlock.ABI = New List(Of String)
        NewBlock.Visible = New List(Of String)


        ' The loop starts at index 3, so the first three lines of the block are never read; a
        ' block of three lines or fewer returns empty lists.
        For i As Integer = 3 To lines.Count - 1

            ' Runs of spaces count as one separator. Each record needs at least six fields, and
            ' any beyond the sixth are ignored; for example, "1 0 12.5,3.75 0 0 1" gives material
            ' type "1", end flag "0", vertex 12.5 and 3.75, Disc_XY 0, ABI "0" and Visible "1".
            NewBlock.MaterialType.Add(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(0))
            NewBlock.EndFlag.Add(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(1))

            ' The third field holds "x,y" joined by a comma with no space, which works because the
            ' invariant culture uses a point as the decimal separator; both halves are rounded
            ' with RoundToFullDec, but Disc_XY is not.
            NewBlock.Vertex_X.Add(Double.Parse(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(2).Split(",")(0), System.Globalization.CultureInfo.InvariantCulture).RoundToFullDec)
            NewBlock.Vertex_Y.Add(Double.Parse(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(2).Split(",")(1), System.Globalization.CultureInfo.InvariantCulture).RoundToFullDec)

            NewBlock.Disc_XY.Add(Double.Parse(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(3), System.Globalization.CultureInfo.InvariantCulture))
            NewBlock.ABI.Add(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(4))
            NewBlock.Visible.Add(lines(i).Split(" ".ToCharArray, StringSplitOptions.RemoveEmptyEntries)(5))

        Next i

        Return NewBlock
    End Function


End Class
End Namespace
