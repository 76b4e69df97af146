' Parses a SLIDE text input file into an AllSlideBlocks object in two passes. The first pass
' splits the file into labelled blocks: a line of the form "Label:" opens a block, and every
' non-empty line up to the next such line or the end of the file belongs to it. Blocks are stored
' under their trimmed, lowercased label. The second pass hands each block's lines to the matching
' parser method of the class and assigns the result to the matching AllSlideBlocks member, logging
' any label it does not recognise. The material types and slope limits parsers also receive values
' already held in the result object.
Imports System.IO
Imports LAB.UI.Controls

Namespace SlideConverter
    Partial Public Class ImportSlideFile
        Private Function ReadSlide(ByVal slidefilename As String) As AllSlideBlocks
            Dim asb As New AllSlideBlocks
            ' The path is kept in the shared _slideName field before any parsing starts.
            _slideName = slidefilename
            'Read the file into the Dictionary
            Dim dictSlideInfo As New Dictionary(Of String, List(Of String))
            Using sr As New StreamReader(slidefilename)
                Dim line As String
                line = sr.ReadLine
                Dim label As String = ""
                Dim toRead As Boolean = True
                Dim list As New List(Of String)
                Do While line IsNot Nothing
                    ' A header needs exactly one colon with nothing after it. For example, "Model
                    ' Description:" becomes the label "model description". "a: b" (text after the
                    ' colon) and "x: y: z" (two colons) are not headers, so inside a block they
                    ' are kept as data lines.
                    If line.Contains(":") AndAlso line.Split(":").Length = 2 AndAlso line.Split(":")(1) = "" Then
                        label = line.Split(":")(0).Trim.ToLower
                        line = sr.ReadLine
                        ' The inner loop gathers the lines of the current block until it meets the
                        ' next header or the end of the file.
                        Do
                            If line Is Nothing Then
                                ' Dictionary.Add throws if a label appears twice in the file. A
                                ' header followed directly by another header stores an empty list.
                                dictSlideInfo.Add(label, list)
                                list = New List(Of String)
                                toRead = False
                                Exit Do 'EndOfFile
                            ElseIf line.Contains(":") AndAlso line.Split(":").Length = 2 AndAlso line.Split(":")(1) = "" Then
                                dictSlideInfo.Add(label, list)
                                list = New List(Of String)
                                ' Clearing toRead stops the outer loop from reading past the
                                ' header just found, so the outer loop handles that header as the
                                ' start of the next block.
                                toRead = False
                                Exit Do 'End of Key Block
                            Else
                                ' Empty lines are dropped, but lines holding only spaces are kept.
                                If line IsNot Nothing And line <> "" Then
                                    list.Add(line)
                                End If
                            End If

                            line = sr.ReadLine
                        Loop

                    End If

                    ' Lines before the first header are read here and skipped, because they never
                    ' match a header.
                    If toRead = True Then line = sr.ReadLine
                    toRead = True
                Loop

                sr.Close()
            End Using

            'Control
            For Each slideInfoPart As KeyValuePair(Of String, List(Of String)) In dictSlideInfo
                ' Keys were lowercased when stored, so labels match whatever their case was in the
                ' file.
                Select Case slideInfoPart.Key
                    Case "model description"
                        asb.Md = (ReadModelDescription(slideInfoPart.Value))

                    Case "vertices"
                        asb.Vertices = GetVertices(slideInfoPart.Value)

                    Case "cells"
                        asb.Cells = GetCells(slideInfoPart.Value)

                    Case "slope limits"
                        ' Only the first line of the slope limits block is passed on, together
                        ' with the partly filled result object.
                        asb.SlopeLimit = GetSlopeLimits(slideInfoPart.Value(0), asb)

                    Case "geometry info"
                        asb.GeometryInfos = GetGeometryInfos(slideInfoPart.Value)

                    Case "material types"
                        ' The material types parser gets asb.Md as it stands when this entry is
                        ' reached, which is only set if the model description entry has already
                        ' been handled.
                        asb.MaterialTypes = GetMaterialTypes(slideInfoPart.Value, asb.Md)

                    Case "material properties"
                        asb.MaterialProperties = GetMaterialProperties(slideInfoPart.Value)

                    Case "grids"
                        asb.grids = GetGrids(slideInfoPart.Value)

                    Case "circular analysis"
                        asb.slices = GetSlices(slideInfoPart.Value)

                    Case "grid search"
                        asb.gridSearch = GetGridSearch(slideInfoPart.Value)

                    Case "tension crack"
                        asb.tensionCrack = GetTensionCrack(slideInfoPart.Value)

                    Case "centers"
                        asb.centers = GetCenters(slideInfoPart.Value)

                    Case "threepoint search"
                        asb.threePointSearch = getThreePointSearch(slideInfoPart.Value)

                    Case "maxcoverage search"
                        asb.maxCoverageSearch = getMaxCoverageSearch(slideInfoPart.Value)

                    Case "block search"
                        asb.blockSearch = getBlockSearch(slideInfoPart.Value)

                    Case "path search"
                        asb.pathSearch = getPathSearch(slideInfoPart.Value)

                    Case "water table"
                        asb.waterTable = GetWaterTable(slideInfoPart.Value)

                    Case "drawdown line"
                        asb.drawdownLine = GetDrawdownLine(slideInfoPart.Value)

                    Case "tension crack properties"
                        asb.tensionCrackProperties = GetTensionCrackProperties(slideInfoPart.Value)

                    Case "strength functions"
                        asb.strengthFunctions = GetStrengthFunctions(slideInfoPart.Value)

                    Case "pore pressures"
                        asb.porePressures = GetPorePressures(slideInfoPart.Value)

                    Case "optimize surfaces"
                        asb.optimizeSurfaces = GetOptimizeSurfaces(slideInfoPart.Value)

                    Case "piezos"
                        asb.piezos = GetPiezos(slideInfoPart.Value)

                    Case "forces"
                        asb.forces = GetForces(slideInfoPart.Value)

                    Case "surfaces"
                        asb.slideSurfaces = GetSurfaces(slideInfoPart.Value)

                    Case "anchors"
                        asb.anchors = GetAnchors(slideInfoPart.Value)

                    Case "anchor types"
                        asb.anchorTypes = GetAnchorTypes(slideInfoPart.Value)

                    Case "probability settings"
                        asb.probabilitySettings = GetProbabilitySettings(slideInfoPart.Value)

                    Case "material random vars"
                        asb.materialRandomVars = GetMaterialRandomVars(slideInfoPart.Value)

                    Case "seismic random var"
                        asb.seismicRandamVar = GetSeismicRandomVars(slideInfoPart.Value)
                    Case Else
                        ' An unknown block is logged and skipped, and parsing goes on with the
                        ' remaining blocks.
                        MakeLog("SLIDE input block KeyWord Not Supported: " & slideInfoPart.Key)
                End Select
            Next

            ' Members whose blocks were missing from the file keep the values AllSlideBlocks
            ' starts with.
            Return asb

        End Function


    End Class

End Namespace
