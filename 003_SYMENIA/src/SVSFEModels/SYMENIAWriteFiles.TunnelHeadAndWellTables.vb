Option Strict On
Option Explicit On
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports PlxDotNET
Imports Microsoft.VisualBasic
Imports SYMENIA.GlobalSettings
Imports Newtonsoft


Namespace SVSFEModels
Partial Public Class SYMENIAWriteFiles
    ''' <summary>
    ''' Writes a tunnel's time-series table to a solver input file in two blocks: a header "t N"
    ''' followed by the N time values, then a "Data" marker followed by the N matching rate values.
    ''' The softwareid chooses which of the tunnel's four parallel series (head, Te, Ua or C) feeds
    ''' both blocks. Both Select statements must take the same branch so that times and rates line
    ''' up index for index. Values are packed eleven to a line, with any remainder on a final line.
    ''' The two well writers below use the same layout but add a blank line after the header, and
    ''' all three report failures in a message box and return False instead of throwing.
    ''' </summary>
    Shared Function WriteTunnelHeadTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aTunnel As OneTunnel, ByVal fileName As String, ByVal softwareid As GlobalSettings.SYMENIA_SOFTWARE, defaultMsgTitle As String, currentSection As String) As Boolean
        ' Declared outside the Try so the Catch and Finally blocks can both close it. It stays
        ' Nothing if the method returns before the file is opened.
        Dim filePath As StreamWriter = Nothing

        Try
            ' Both inputs are checked before the file is opened, so a missing source or tunnel
            ' shows an error, creates or truncates no file, and returns False.
            If svDataSource Is Nothing OrElse aTunnel Is Nothing Then
                MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFail", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Tunnel"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False
            End If

            ' The False argument makes the writer overwrite any existing file rather than append
            ' to it. The file is opened before the point-count checks below, so a table rejected
            ' for too few points still leaves the target file emptied.
            filePath = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, fileName), False)

            ' counter indexes the data series. ctr counts the values already placed on the current
            ' output line and drives the eleven-per-line wrap.
            Dim counter As Integer
            Dim ctr As Integer = 0
            ' Collects the space-separated time values of the line being built. Each value is
            ' followed by a space, so every written line ends with a trailing space.
            Dim outstring As String = ""
            ' The branch taken here must match the one taken in the second Select below, because
            ' both walk the same series. For example, SVHEAT reads Time here and Rate there, both
            ' from SVHeatTeData.
            Select Case softwareid
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    ' A table needs at least two points, so a count of 0 or 1 shows a warning and
                    ' returns False. Finally still runs on this early Return and closes the writer
                    ' that is already open.
                    If aTunnel.SVFluxHeadCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Tunnel"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    ' Header line giving the number of values that follow in each block, for
                    ' example "t 25" for a 25-point series.
                    filePath.WriteLine("t " & aTunnel.SVFluxHeadCount)
                    ' SVFluxHeadCount must not exceed the number of entries in SVFluxHeadData. A
                    ' larger count makes the index throw, and the Catch turns that into a False
                    ' result after part of the file has been written.
                    For counter = 0 To aTunnel.SVFluxHeadCount - 1
                        outstring &= aTunnel.SVFluxHeadData(counter).Time & " "
                        ' Wrap rule: ctr is 0 when the first value of a line is appended and has
                        ' climbed to 10 by the eleventh, so the line is flushed once it holds
                        ' eleven values. Tracing 25 points: indices 0–10 form line one, 11–21 form
                        ' line two, and 22–24 remain in outstring for the write after the loop.
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    ' Flushes the values left after the last full line. If the count is an exact
                    ' multiple of eleven, nothing is left and this writes an empty line.
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    ' Same layout as the SVFLUX branch, drawing both the count and the times from
                    ' the tunnel's Te series.
                    If aTunnel.SVHeatTeCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Tunnel"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aTunnel.SVHeatTeCount)
                    For counter = 0 To aTunnel.SVHeatTeCount - 1
                        outstring &= aTunnel.SVHeatTeData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    ' Same layout, using the tunnel's Ua series for SVAIRFLOW.
                    If aTunnel.SVAirFlowUaCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Tunnel"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aTunnel.SVAirFlowUaCount)
                    For counter = 0 To aTunnel.SVAirFlowUaCount - 1
                        outstring &= aTunnel.SVAirFlowUaData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    ' Same layout, using the tunnel's C series for CHEMFLUX. This rejection uses
                    ' an Error icon, while the other branches use Hand.
                    If aTunnel.ChemFluxCCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Tunnel"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                        Return False
                    End If
                    filePath.WriteLine("t " & aTunnel.ChemFluxCCount)
                    For counter = 0 To aTunnel.ChemFluxCCount - 1
                        outstring &= aTunnel.ChemFluxCData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                ' SVSOLID has an empty branch: there is no count check and no header. The method
                ' goes on to write only the blank lines and the "Data" marker, then returns True.
                ' Any software value not listed here behaves the same way.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

            End Select

            ' Separator between the time block and the rate block: a blank line, the literal
            ' "Data", and another blank line.
            filePath.WriteLine()
            filePath.WriteLine("Data")
            filePath.WriteLine()
            ' The first loop leaves ctr anywhere from 0 to 10. Resetting it makes the rate block
            ' start a fresh eleven-value line.
            ctr = 0
            Dim outstringRate As String = ""
            ' No count check is repeated here, because the first Select has already returned for
            ' series with fewer than two points. Each loop below is bounded by the same count
            ' property as its time loop, so there is one rate per time value written above.
            Select Case softwareid
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    For counter = 0 To aTunnel.SVFluxHeadCount - 1
                        ' The rate at this index pairs with the time written at the same index in
                        ' the first block. Both blocks wrap identically, so a time and its rate
                        ' sit at the same line and column positions.
                        outstringRate &= aTunnel.SVFluxHeadData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    ' Flushes the rate remainder, under the same rule as the time block.
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    For counter = 0 To aTunnel.SVHeatTeCount - 1
                        outstringRate &= aTunnel.SVHeatTeData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    For counter = 0 To aTunnel.SVAirFlowUaCount - 1
                        outstringRate &= aTunnel.SVAirFlowUaData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                ' CHEMFLUX rates come from ChemFluxCData, the same array whose Time values were
                ' written in the first block.
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    For counter = 0 To aTunnel.ChemFluxCCount - 1
                        outstringRate &= aTunnel.ChemFluxCData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

            End Select
        Catch ex As Exception
            ' Any exception in the Try, whether from opening the path, writing, or indexing the
            ' data arrays, is reported with one generic message and becomes a False result. The
            ' exception is not rethrown.
            MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailed", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Tunnel"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            If Not filePath Is Nothing Then filePath.Close()
            Return False
        Finally
            ' Runs on every exit, including the early Returns inside the first Select and the
            ' Return in the Catch, so the writer is closed on every path. Closing an
            ' already-closed StreamWriter has no further effect.
            If Not filePath Is Nothing Then filePath.Close()
        End Try
        ' Reached only when the Try finishes without returning, including the SVSOLID case where
        ' no values were written.
        Return True
    End Function

    ''' <summary>
    ''' Writes a well's rate table in the same two-block time/"Data"/rate layout as the tunnel
    ''' writer, reading each software's Rate series on the well. It differs from the tunnel writer
    ''' by the blank line written straight after the "t N" header.
    ''' </summary>
    Shared Function WriteWellTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aWell As OneWellPump, ByVal fileName As String, ByVal softwareid As GlobalSettings.SYMENIA_SOFTWARE, defaultMsgTitle As String, currentSection As String) As Boolean
        Dim filePath As StreamWriter = Nothing

        Try
            ' Inputs are checked before the file is opened, as in the tunnel writer, so this
            ' rejection leaves no file behind.
            If svDataSource Is Nothing OrElse aWell Is Nothing Then
                MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailed", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False
            End If
            ' Overwrites any existing file. The point-count checks come after this line, so a
            ' rejected series still leaves the file emptied.
            filePath = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, fileName), False)
            Dim counter As Integer
            Dim ctr As Integer = 0
            Dim outstring As String = ""
            Select Case softwareid
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    ' Series with fewer than two points are rejected. The Return passes through
                    ' Finally, which closes the writer.
                    If aWell.SVFluxRateCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.SVFluxRateCount)
                    ' Blank line between the header and the times. The two well writers have it
                    ' and the tunnel writer does not, so the layouts differ by exactly this line.
                    filePath.WriteLine()
                    For counter = 0 To aWell.SVFluxRateCount - 1
                        outstring &= aWell.SVFluxRateData(counter).Time & " "
                        ' Same eleven-per-line wrap as the tunnel writer. With 12 points, indices
                        ' 0–10 are flushed when index 10 is appended, and index 11 is left for the
                        ' write after the loop.
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    ' SVHEAT reads the well's SVHeatRate series for both the count and the data.
                    If aWell.SVHeatRateCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.SVHeatRateCount)
                    filePath.WriteLine()
                    For counter = 0 To aWell.SVHeatRateCount - 1
                        outstring &= aWell.SVHeatRateData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    ' For SVAIRFLOW the point count is the array's Length rather than a separate
                    ' count property. Every element of SVAirFlowRateData is therefore written, and
                    ' the header, the time loop and the rate loop cannot disagree.
                    If aWell.SVAirFlowRateData.Length <= 1 Then
                        MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.SVAirFlowRateData.Length)
                    filePath.WriteLine()
                    For counter = 0 To aWell.SVAirFlowRateData.Length - 1
                        outstring &= aWell.SVAirFlowRateData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    ' CHEMFLUX uses the well's ChemFluxRate series, with the same two-point
                    ' minimum as the other branches.
                    If aWell.ChemFluxRateCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.ChemFluxRateCount)
                    filePath.WriteLine()
                    For counter = 0 To aWell.ChemFluxRateCount - 1
                        outstring &= aWell.ChemFluxRateData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                ' Empty SVSOLID branch: no header and no check, so the file gets only the
                ' separator lines and the method returns True.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

            End Select

            ' Same blank/"Data"/blank separator as the tunnel writer.
            filePath.WriteLine()
            filePath.WriteLine("Data")
            filePath.WriteLine()
            ' Restarts line packing for the rate block so its wrap points match the time block.
            ctr = 0
            Dim outstringRate As String = ""
            ' This must select the same series as the first Select so each rate follows its time
            ' at the same index.
            Select Case softwareid
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    For counter = 0 To aWell.SVFluxRateCount - 1
                        outstringRate &= aWell.SVFluxRateData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    For counter = 0 To aWell.SVHeatRateCount - 1
                        outstringRate &= aWell.SVHeatRateData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    ' Bounded by Length, as in the matching time loop, so the rate count equals
                    ' the count written in the header.
                    For counter = 0 To aWell.SVAirFlowRateData.Length - 1
                        outstringRate &= aWell.SVAirFlowRateData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    For counter = 0 To aWell.ChemFluxRateCount - 1
                        outstringRate &= aWell.ChemFluxRateData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                ' Nothing is written for SVSOLID in the rate block either.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

            End Select
        Catch ex As Exception
            ' Any failure during opening, indexing or writing is shown as a message and returned
            ' as False. A partly written file may remain on disk.
            MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailed", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            If Not filePath Is Nothing Then filePath.Close()
            Return False
        Finally
            If Not filePath Is Nothing Then filePath.Close()
        End Try
        ' Success also covers SVSOLID, for which only separator lines were written.
        Return True
    End Function

    ''' <summary>
    ''' Writes a well's table from its Head, Te, Ua or C series, which are the same series the
    ''' tunnel writer reads from a tunnel, and uses the well-writer layout with a blank line after
    ''' the header. Each branch takes its count from a count property and its values from the
    ''' matching data array.
    ''' </summary>
    Shared Function WriteWellHeadTableFile(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aWell As OneWellPump, ByVal fileName As String, ByVal softwareid As GlobalSettings.SYMENIA_SOFTWARE, defaultMsgTitle As String, currentSection As String) As Boolean
        Dim filePath As StreamWriter = Nothing

        Try
            ' Both inputs are checked before the file is opened, so a missing source or well
            ' creates no file.
            If svDataSource Is Nothing OrElse aWell Is Nothing Then
                MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailed", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return False
            End If
            ' Opened for overwrite before any count check, so a rejected series leaves the file
            ' emptied.
            filePath = New StreamWriter(Get_PDEInputFileWritePath(svDataSource, fileName), False)
            Dim counter As Integer
            Dim ctr As Integer = 0
            Dim outstring As String = ""
            Select Case softwareid
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    ' At least two head points are required. Returning here still closes the
                    ' writer through Finally.
                    If aWell.SVFluxHeadCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteWell({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.SVFluxHeadCount)
                    filePath.WriteLine()
                    For counter = 0 To aWell.SVFluxHeadCount - 1
                        outstring &= aWell.SVFluxHeadData(counter).Time & " "
                        ' Lines hold eleven values. With exactly 11 points, all of them are
                        ' flushed when index 10 is appended, and the write after the loop then
                        ' emits an empty line.
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    ' SVHEAT uses the well's Te series. The message key differs from the well-rate
                    ' writer, but the check and the layout are the same.
                    If aWell.SVHeatTeCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.SVHeatTeCount)
                    filePath.WriteLine()
                    For counter = 0 To aWell.SVHeatTeCount - 1
                        outstring &= aWell.SVHeatTeData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    ' SVAIRFLOW uses the well's Ua series, counted by SVAirFlowUaCount, not by the
                    ' array length.
                    If aWell.SVAirFlowUaCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.SVAirFlowUaCount)
                    filePath.WriteLine()
                    For counter = 0 To aWell.SVAirFlowUaCount - 1
                        outstring &= aWell.SVAirFlowUaData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    ' CHEMFLUX uses the well's C series with the same two-point minimum.
                    If aWell.ChemFluxCCount <= 1 Then
                        MessageBox.Show(Language.Translate("WriteTunnel({param1})DataTableFailedItNeedsTwoOrMorePoints", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return False
                    End If
                    filePath.WriteLine("t " & aWell.ChemFluxCCount)
                    filePath.WriteLine()
                    For counter = 0 To aWell.ChemFluxCCount - 1
                        outstring &= aWell.ChemFluxCData(counter).Time & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstring)
                            outstring = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstring)
                ' SVSOLID writes no header and performs no check, so the method continues to the
                ' separator and returns True.
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

            End Select

            filePath.WriteLine()
            filePath.WriteLine("Data")
            filePath.WriteLine()
            ' Resets the wrap counter so the rate block packs its values in the same eleven-value
            ' lines as the times.
            ctr = 0
            Dim outstringRate As String = ""
            ' Must take the same branch as the first Select. Each loop below reuses the count
            ' property checked there, so the rates match the header count.
            Select Case softwareid
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    For counter = 0 To aWell.SVFluxHeadCount - 1
                        ' The rate at this index belongs to the head point whose Time was written
                        ' at the same position in the first block.
                        outstringRate &= aWell.SVFluxHeadData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    ' Flushes the leftover rates, or writes an empty line when the count divides
                    ' evenly by eleven.
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    For counter = 0 To aWell.SVHeatTeCount - 1
                        outstringRate &= aWell.SVHeatTeData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    For counter = 0 To aWell.SVAirFlowUaCount - 1
                        outstringRate &= aWell.SVAirFlowUaData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    For counter = 0 To aWell.ChemFluxCCount - 1
                        outstringRate &= aWell.ChemFluxCData(counter).Rate & " "
                        If ctr >= 10 Then
                            'write to file and reset var
                            filePath.WriteLine(outstringRate)
                            outstringRate = ""
                            ctr = 0
                        Else
                            ctr += 1
                        End If
                    Next
                    filePath.WriteLine(outstringRate)
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID

            End Select
        Catch ex As Exception
            ' Exceptions from any step become a message and a False result. Whatever had been
            ' written before the failure stays in the file.
            MessageBox.Show(Language.Translate("WriteBorehole({param1})DataTableFailed", fileName), defaultMsgTitle & " - " & currentSection & " - " & Language.Translate("TR_Write{param1}TableFile", "Well"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            If Not filePath Is Nothing Then filePath.Close()
            Return False
        Finally
            ' Closes the writer on every exit path, including the early Returns and the Catch's
            ' Return.
            If Not filePath Is Nothing Then filePath.Close()
        End Try
        ' Reached only when no branch returned early and no exception occurred.
        Return True
    End Function

End Class
End Namespace
