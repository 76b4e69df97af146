' Parses the lines of individual blocks of a SLIDE text file into SlideBlocks records and copies
' some parsed settings into myModel.svFEModelDataSource. Each Get function takes the lines of one
' block and cuts each line between keyword markers such as "x1:" or "vertices:", filling parallel
' lists that share one index per line. AllSlideBlocks bundles one record per block, and the two
' process methods read that bundle through the _blocks field. Md, probabilitySettings and
' porePressures must therefore be filled before processModelDescriptionNew or ProcessPorePressures
' runs. Unsupported or missing values are reported through MakeLog into the shared logMessages
' list rather than stopping the import, except where readClause throws.
Imports System.IO
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.Model
Imports System.Linq
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.SVSFEModels.SYMENIAInitialConditions
Imports SYMENIA.SVSFEModels.SYMENIASeismicLoads


Namespace SlideConverter
    Partial Public Class ImportSlideFile
        ''' <summary>
        ''' Holds one parsed record per SLIDE block. Mt and MaterialTypes have the same type and are
        ''' separate fields. processModelDescriptionNew reads Md and probabilitySettings here, and
        ''' ProcessPorePressures takes its array size from porePressures.
        ''' </summary>
        Private Structure AllSlideBlocks
            Public Md As SlideBlocks.ModelDescription
            Public Mt As SlideBlocks.MaterialTypes
            Public Vertices As SlideBlocks.Vertices
            Public Cells As SlideBlocks.Cells
            Public SlopeLimit As SlideBlocks.SlopeLimit
            Public GeometryInfos As SlideBlocks.GeometryInfos
            Public MaterialTypes As SlideBlocks.MaterialTypes
            Public MaterialProperties As SlideBlocks.MaterialProperties
            Public grids As SlideBlocks.grids
            Public slices As SlideBlocks.slices
            Public gridSearch As SlideBlocks.gridSearch
            Public tensionCrack As SlideBlocks.tensionCrack
            Public centers As SlideBlocks.Centers
            Public threePointSearch As SlideBlocks.threePointSearch
            Public maxCoverageSearch As SlideBlocks.maxCoverageSearch
            Public blockSearch As SlideBlocks.blockSearch
            Public pathSearch As SlideBlocks.pathSearch
            Public waterTable As SlideBlocks.waterTable
            Public tensionCrackProperties As SlideBlocks.tensionCrackProperties
            Public strengthFunctions As SlideBlocks.strengthFunctions
            Public porePressures As SlideBlocks.porePressures
            Public optimizeSurfaces As SlideBlocks.optimizeSurfaces
            Public piezos As SlideBlocks.piezos
            Public forces As SlideBlocks.forces
            Public slideSurfaces As SlideBlocks.slideSurfaces
            Public anchors As SlideBlocks.anchors
            Public anchorTypes As SlideBlocks.AnchorTypes
            Public drawdownLine As SlideBlocks.drawdownLine
            Public probabilitySettings As SlideBlocks.probabilitySettings
            Public materialRandomVars As SlideBlocks.materialRandomVars
            Public seismicRandamVar As SlideBlocks.seismicRandomVar
        End Structure

        ''' <summary>
        ''' Each line must contain "vertices:", a bracketed vertex list and "id:" in that order, or
        ''' an index into a Split result goes out of range and the call throws. The three lists grow
        ''' together, so index i in each describes line i.
        ''' </summary>
        Private Function GetPiezos(lines As List(Of String)) As SlideBlocks.piezos
            Dim out As New SlideBlocks.piezos
            out.Numbers = New List(Of String)
            out.Vertices = New List(Of String)
            out.Ids = New List(Of String)
            Dim verticesSplitter As String() = {"vertices:"}
            Dim idSplitter As String() = {"id:"}
            For i As Integer = 0 To lines.Count - 1
                ' Everything before "vertices:" becomes the number, kept as lower-case text rather
                ' than parsed. For example, "1 vertices: [3 4 5] id: 7" gives "1".
                Dim number As String = lines(i).Split(verticesSplitter, StringSplitOptions.None)(0).Trim.ToLower
                ' Takes the text between "vertices:" and "id:" and keeps only what lies between
                ' the first "[" and the next "]". The example line gives "3 4 5", still as one
                ' space-separated string.
                Dim vertex As String = lines(i).Split(verticesSplitter, StringSplitOptions.None)(1).Split(idSplitter, StringSplitOptions.None)(0).Trim.ToLower.Split("[")(1).Split("]")(0)
                Dim id As String = lines(i).Split(idSplitter, StringSplitOptions.None)(1).Trim.ToLower
                out.Numbers.Add(number)
                out.Vertices.Add(vertex)
                out.Ids.Add(id)
            Next
            Return out
        End Function
        ''' <summary>
        ''' Reads one force per line. Each line adds exactly one entry to all eleven lists, so they
        ''' stay aligned by index. Keywords are located by splitting on "name:", so their order in
        ''' the line matters: each value is the text between its own keyword and the next expected
        ''' one.
        ''' </summary>
        Private Function GetForces(lines As List(Of String)) As SlideBlocks.forces
            Dim out As New SlideBlocks.forces
            out.Numbers = New List(Of Integer)
            out.type = New List(Of Integer)
            out.X1s = New List(Of Double)
            out.Y1s = New List(Of Double)
            out.X2s = New List(Of Double)
            out.Y2s = New List(Of Double)
            out.angle = New List(Of Double)
            out.load = New List(Of Double)
            out.load2 = New List(Of Double)
            out.stage2 = New List(Of Integer)
            out.design_standard_option = New List(Of Integer)

            Dim typeSplitter As String() = {"type:"}
            Dim x1Splitter As String() = {"x1:"}
            Dim y1Splitter As String() = {"y1:"}
            Dim x2Splitter As String() = {"x2:"}
            Dim y2Splitter As String() = {"y2:"}
            Dim angleSplitter As String() = {"angle:"}
            Dim loadSplitter As String() = {"load:"}
            Dim load2Splitter As String() = {"load2:"}
            Dim stage2Splitter As String() = {"stage2:"}
            Dim designStandardOptionSplitter As String() = {"design_standard_option:"}
            For i As Integer = 0 To lines.Count - 1
                ' The text before "type:" goes through Integer.Parse, so it must be a bare integer
                ' once trimmed.
                Dim number As String = lines(i).Split(typeSplitter, StringSplitOptions.None)(0).Trim.ToLower
                ' TrimStart(":") removes stray leading colons left after a split, before the value
                ' is parsed.
                Dim type As String = lines(i).Split(typeSplitter, StringSplitOptions.None)(1).Split(x1Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                Dim x1 As String = lines(i).Split(x1Splitter, StringSplitOptions.None)(1).Split(y1Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                Dim y1 As String
                Dim x2 As String
                Dim y2 As String
                Dim load As String
                Dim load2 As String
                Dim angle As String = lines(i).Split(angleSplitter, StringSplitOptions.None)(1).Split(loadSplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                Dim stage2 As String = lines(i).Split(stage2Splitter, StringSplitOptions.None)(1).Split(designStandardOptionSplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                Dim design_standard_option As String
                ' design_standard_option is optional. When the part after "stage2:" holds no such
                ' keyword, the split yields one piece and the value falls back to "0".
                If lines(i).Split(stage2Splitter, StringSplitOptions.None)(1).Split(designStandardOptionSplitter, StringSplitOptions.None).Length = 2 Then
                    design_standard_option = lines(i).Split(stage2Splitter, StringSplitOptions.None)(1).Split(designStandardOptionSplitter, StringSplitOptions.None)(1).Trim.TrimStart(":").ToLower
                Else
                    design_standard_option = "0"
                End If
                out.Numbers.Add(Integer.Parse(number))
                out.type.Add(Integer.Parse(type))
                out.X1s.Add(Double.Parse(x1, System.Globalization.CultureInfo.InvariantCulture))
                ' The branch depends on the last character of the type text. For example, type "0"
                ' or "10" reads a second point (x2, y2) and a second load (load2). Any other
                ' ending reads only y1 and load and stores 0.0 for X2s, Y2s and load2, which keeps
                ' the lists aligned.
                If type(type.Length - 1) = "0" Then
                    ' In this layout y1 ends at "x2:", y2 ends at "angle:", and load2 ends at
                    ' "stage2:". A line missing any of these keywords throws here.
                    y1 = lines(i).Split(y1Splitter, StringSplitOptions.None)(1).Split(x2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    x2 = lines(i).Split(x2Splitter, StringSplitOptions.None)(1).Split(y2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    y2 = lines(i).Split(y2Splitter, StringSplitOptions.None)(1).Split(angleSplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    load = lines(i).Split(loadSplitter, StringSplitOptions.None)(1).Split(load2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    load2 = lines(i).Split(load2Splitter, StringSplitOptions.None)(1).Split(stage2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    out.Y1s.Add(Double.Parse(y1, System.Globalization.CultureInfo.InvariantCulture))
                    out.X2s.Add(Double.Parse(x2, System.Globalization.CultureInfo.InvariantCulture))
                    out.Y2s.Add(Double.Parse(y2, System.Globalization.CultureInfo.InvariantCulture))
                    out.load2.Add(Double.Parse(load2, System.Globalization.CultureInfo.InvariantCulture))
                    out.load.Add(Double.Parse(load, System.Globalization.CultureInfo.InvariantCulture))
                Else
                    ' In the single-point layout y1 runs up to "angle:" and load runs up to
                    ' "stage2:", so no x2, y2 or load2 keywords are expected.
                    y1 = lines(i).Split(y1Splitter, StringSplitOptions.None)(1).Split(angleSplitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    load = lines(i).Split(loadSplitter, StringSplitOptions.None)(1).Split(stage2Splitter, StringSplitOptions.None)(0).Trim.TrimStart(":").ToLower
                    out.Y1s.Add(Double.Parse(y1, System.Globalization.CultureInfo.InvariantCulture))
                    out.X2s.Add(0.0)
                    out.Y2s.Add(0.0)
                    out.load2.Add(0.0)
                    out.load.Add(Double.Parse(load, System.Globalization.CultureInfo.InvariantCulture))
                End If
                out.angle.Add(Double.Parse(angle, System.Globalization.CultureInfo.InvariantCulture))
                ' stage2 and design_standard_option are parsed as Double and then CInt rounds
                ' them, so a text such as "1.0" is accepted.
                out.stage2.Add(CInt(Double.Parse(stage2, System.Globalization.CultureInfo.InvariantCulture)))
                out.design_standard_option.Add(CInt(Double.Parse(design_standard_option, System.Globalization.CultureInfo.InvariantCulture)))
            Next
            Return out
        End Function
        ''' <summary>
        ''' Same cutting scheme as GetPiezos but without an id. The bracketed vertex list is stored
        ''' as one lower-case string per line, next to the text before "vertices:".
        ''' </summary>
        Private Function GetSurfaces(lines As List(Of String)) As SlideBlocks.slideSurfaces
            Dim out As New SlideBlocks.slideSurfaces
            out.Numbers = New List(Of String)
            out.vertices = New List(Of String)
            Dim verticesSplitter As String() = {"vertices:"}
            For i As Integer = 0 To lines.Count - 1
                Dim number As String = lines(i).Split(verticesSplitter, StringSplitOptions.None)(0).Trim.ToLower
                Dim vertices As String = lines(i).Split(verticesSplitter, StringSplitOptions.None)(1).Trim.ToLower.Split("[")(1).Split("]")(0)
                out.Numbers.Add(number)
                out.vertices.Add(vertices)
            Next
            Return out
        End Function
        ''' <summary>
        ''' Copies pore-pressure points into the model's 2D slope as discrete points. x and y become
        ''' X and Y, and the pressure value vs is stored in Z.
        ''' </summary>
        Public Sub ProcessPorePressures(porePressures As SlideBlocks.porePressures)
            Dim i As Integer
            Dim vDiscretePoints As New DiscretePoints()
            ' A VB array declared with upper bound N has N+1 slots. If GetLast gives 5, slots 0..5
            ' exist while nVertex is 5 and only 0..4 are filled. The size comes from
            ' _blocks.porePressures, but the count and values come from the argument, so the
            ' argument's xs, ys and vs must have at least that many entries.
            Dim smp3d(GetLast(_blocks.porePressures.pointNumbers)) As SIMPLE_3D_POINT_D
            vDiscretePoints.pVertex = smp3d
            vDiscretePoints.nVertex = CInt(GetLast(porePressures.pointNumbers))
            For i = 0 To CInt(GetLast(porePressures.pointNumbers) - 1)
                vDiscretePoints.pVertex(i).X = porePressures.xs(i)
                vDiscretePoints.pVertex(i).Y = porePressures.ys(i)
                vDiscretePoints.pVertex(i).Z = porePressures.vs(i)
            Next
            ' Replaces whatever DiscretePoints the slope held before with the freshly built set.
            myModel.svFEModelDataSource.slpSlope2D.DiscretePoints = vDiscretePoints
        End Sub

        ''' <summary>
        ''' Appends to the shared logMessages list, which collects every import warning in this
        ''' file.
        ''' </summary>
        Public Shared Sub MakeLog(log As String)
            logMessages.Add(log)
        End Sub
        ''' <summary>
        ''' Returns the first space-delimited word after the last " title: " in the line. For
        ''' example, title "x1" on the anchor line "anchor 1 stage: 2 x1: 28.5 y1: ..." gives
        ''' "28.5". A quoted value with spaces is cut at its first space, so "material" gives
        ''' "\"holo-bolts" and callers must re-read quoted text.
        ''' </summary>
        Public Shared Function readClause(TextLine As String, title As String) As String
            Dim readValue As String()
            ' The delimiter has a space on each side, so a title at the very start of the line, or
            ' one not followed by ": ", does not split the line.
            readValue = TextLine.Split({" " & title & ": "}, StringSplitOptions.None)
            ' Presence is tested with the bare title, not the delimited form. If the title appears
            ' only inside other text, the split keeps the whole line and the line's first word is
            ' returned.
            If TextLine.Contains(title) = False Then
                ' Only withru, group_id and index_in_group are optional. withru defaults to "0"
                ' and the two group fields default to "-1". Every other missing title throws
                ' NotSupportedException, which ends the caller's loop.
                Select Case title
                    Case "withru"
                        MakeLog(" Expected parameter """ & title & """ not found in SLIDE file line: " & vbCrLf & """" & TextLine & """" & vbCrLf & "Default value of 0.0 will be applied.")
                        Return "0"
                    Case "group_id"
                        MakeLog(" Expected parameter """ & title & """ not found in SLIDE file line: " & vbCrLf & """" & TextLine & """" & vbCrLf & "Default value of 0.0 will be applied.")
                        Return "-1"
                    Case "index_in_group"
                        MakeLog(" Expected parameter """ & title & """ not found in SLIDE file line: " & vbCrLf & """" & TextLine & """" & vbCrLf & "Default value of 0.0 will be applied.")
                        Return "-1"
                    Case Else
                        Throw New System.NotSupportedException(" Expected parameter """ & title & """ not found in SLIDE file line: " & vbCr & TextLine)
                End Select
            Else
                ' Uses the last split piece, so a repeated title yields its final occurrence. A
                ' trailing space, as in "withru: 1000 ", still gives "1000".
                Dim readValueNew As String() = readValue(readValue.Length - 1).Split(" ")
                If readValueNew.Length = 0 Then
                    Return readValue(readValue.Length - 1)
                Else
                    Return readValueNew(0)
                End If
            End If
        End Function
        ''' <summary>
        ''' Every field goes through readClause, so keywords may appear in any order. stage, load
        ''' and withru in the sample lines are not read here.
        ''' </summary>
        Private Function GetAnchors(lines As List(Of String)) As SlideBlocks.anchors
            'anchor 1 stage: 2 x1: 28.5 y1: -5.60444 x2: 24.5 y2: -5.60444 load: 3000 material: "holo-bolts 1" withru: 1000 
            'anchor 2 stage: 2 x1: 28.5 y1: -16.6044 x2: 24.5 y2: -16.6044 load: 3000 material: "holo-bolts 1" withru: 1000 
            Dim out As New SlideBlocks.anchors
            out.Numbers = New List(Of String)
            out.X1s = New List(Of Double)
            out.Y1s = New List(Of Double)
            out.X2s = New List(Of Double)
            out.Y2s = New List(Of Double)
            out.materials = New List(Of String)
            out.group_ids = New List(Of Integer)
            out.index_in_groups = New List(Of Integer)

            For i As Integer = 0 To lines.Count - 1
                ' Numbers are assigned by position (1, 2, 3, ...) rather than read from the file,
                ' and the Integer is stored as text in a String list.
                out.Numbers.Add((i + 1))
                ' readClause returns a string that is converted implicitly to Double under VB's
                ' conversion rules. A non-numeric value throws here.
                out.X1s.Add(readClause(lines(i), "x1"))
                out.Y1s.Add(readClause(lines(i), "y1"))
                out.X2s.Add(readClause(lines(i), "x2"))
                out.Y2s.Add(readClause(lines(i), "y2"))
                Dim material As String = readClause(lines(i), "material")
                ' A leading quote means the name may contain spaces. The full name is re-read
                ' between ` material: "` and the next quote, so "holo-bolts 1" survives intact.
                If material.StartsWith("""") Then
                    material = lines(i).Split({" material: """}, StringSplitOptions.None)(1).Split(""""c)(0)
                End If
                out.materials.Add(material)
                ' Missing group fields come back as "-1" from readClause and are converted to the
                ' Integer -1.
                out.group_ids.Add(readClause(lines(i), "group_id"))
                out.index_in_groups.Add(readClause(lines(i), "index_in_group"))
            Next
            Return out
        End Function
        ''' <summary>
        ''' Maps model-description flags and probability settings from _blocks onto the model's
        ''' global slope settings. Unsupported choices are logged and replaced with a default.
        ''' </summary>
        Friend Sub processModelDescriptionNew()

            If _blocks.Md.AdvancedOptions = "yes" Then
                Select _blocks.Md.AdvancedOptionsType
                    Case "1"
                        Dim initialConditions As New INITIAL_CONDITIONS()
                        ' Option type "1" sets ApplyBbar on the first initial condition, so
                        ' InitialConditionList must already hold at least one entry.
                        myModel.svFEModelDataSource.InitialConditionSettings.InitialConditionList(0).ApplyBbar = True
                    Case "2"
                        myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.blnApplyRapidDrawDown = True

                        ' Rapid drawdown is enabled regardless of the method. Methods "1" to "3"
                        ' only produce a log note, and any other value passes without a message.
                        Select Case _blocks.Md.AdvancedOptionsRddMethod
                            Case "1"
                                MakeLog("Rapid Drawdown method of ""Army Corp. Eng. 2 Stage"" not available, will use Duncan Method.")
                            Case "2"
                                MakeLog("Rapid Drawdown method of ""Low and Karafiath"" not available, will use Duncan Method.")
                            Case "3"
                                MakeLog("Rapid Drawdown method of ""Effective stress using B-bar"" not available, will use Duncan Method.")
                        End Select
                    Case Else
                        MakeLog("Advanced groundwater option """ & _blocks.Md.AdvancedOptionsType & """ not recognized.")
                End Select
            End If
            'probability analysis setting
            Select Case _blocks.Md.ProbabilityAnalysis
                Case "1"
                    ' Probability analysis also needs probabilitySettings to have been parsed,
                    ' since sampling method, sample count and slip-surface location are all taken
                    ' from it.
                    myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Probability
                    Select Case _blocks.probabilitySettings.sampling_method
                        Case "0"
                            myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.SampleMethodIndex = Constant.PROBABILITY_SAMPLE_METHOD.Monte_Carlo
                        Case "1"
                            myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.SampleMethodIndex = Constant.PROBABILITY_SAMPLE_METHOD.Latin_Hypercube
                        Case Else
                            MakeLog("SLIDE Sampling Method for probabilistic analyses not supported: " & _blocks.probabilitySettings.sampling_method & " . Will use Monte-Carlo method.")
                            myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.SampleMethodIndex = Constant.PROBABILITY_SAMPLE_METHOD.Monte_Carlo
                    End Select
                    ' number_of_samples is a string from GetProbabilitySettings and is converted
                    ' implicitly when assigned.
                    myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.NumberOFSamples = _blocks.probabilitySettings.number_of_samples

                    Select Case _blocks.probabilitySettings.analysis_type 'analysis type: 0 = Critical Slip Surface Fixed, 1 = Critical Slip Surface Varies
                        Case "0"
                            myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.CSSLocation = Constant.CRITICAL_SLIPSURFACE_LOCATION.Fixed
                        Case "1"
                            myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.CSSLocation = Constant.CRITICAL_SLIPSURFACE_LOCATION.Variable
                        Case Else
                            MakeLog("SLIDE probability analyses type not recognized: " & _blocks.probabilitySettings.analysis_type & ". Will use Fixed Slip Surface Location Method.")
                            myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.CSSLocation = Constant.CRITICAL_SLIPSURFACE_LOCATION.Fixed
                    End Select
                Case "0"
                    myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = Constant.STATISTIC_METHOD.None
                ' Any value other than "0" or "1" is only logged, and the statistic method keeps
                ' whatever value the model already had.
                Case Else
                    MakeLog("SLIDE Probability analyses type not known: " & _blocks.Md.ProbabilityAnalysis)
            End Select
            'sensitivity setting
            If _blocks.Md.SensitivityAnalysis = "yes" Then
                ' Sensitivity replaces the None set just above, and only when probability analysis
                ' is "0". With any other value the sensitivity request is logged and ignored.
                If _blocks.Md.ProbabilityAnalysis = "0" Then
                    myModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.StatisticAnalysisMethod = Constant.STATISTIC_METHOD.Sensitivity
                Else
                    MakeLog("Sensitivity and Probability analyses could not be set simultaneously. Will only set Probabilistic analayses.")
                    Exit Sub
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each line must contain a colon, or reading the value index throws. Keys are lower-cased
        ''' but values keep their case, and a repeated key overwrites the earlier value.
        ''' </summary>
        Private Function GetProbabilitySettings(lines As List(Of String)) As SlideBlocks.probabilitySettings
            'sampling_method: 0
            'number_of_samples: 50
            'analysis_type: 0

            Dim out As New SlideBlocks.probabilitySettings
            For i As Integer = 0 To lines.Count - 1
                Dim key As String = lines(i).Split(":")(0).Trim.ToLower
                Dim value As String = lines(i).Split(":")(1).Trim
                Select Case key
                    Case "sampling_method"
                        out.sampling_method = value
                    Case "number_of_samples"
                        out.number_of_samples = value
                    Case "analysis_type"
                        out.analysis_type = value
                    ' Unknown keys are logged and skipped, so the matching field stays unset and
                    ' processModelDescriptionNew falls into its default branch for it.
                    Case Else
                        MakeLog("SLIDE Probability Settings block KeyWord Not Supported: " + key)
                End Select
            Next
            Return out
        End Function
    End Class
End Namespace
