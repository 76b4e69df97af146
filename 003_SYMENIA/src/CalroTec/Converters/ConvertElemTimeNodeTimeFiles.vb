' Rewrites per-node time-history text files in place after an analysis run, changing their ue, uw
' and hp columns according to the requested conversion types. ProcessElemTimeNodeTimeFiles decides
' whether the output is stale, forces culture-neutral number formatting and hands the NodeTime
' files to ProcessElemTimeORNodeTimeFiles. That method filters the files by extension and name
' length and calls ProcessOneElemTimeNodeTimeFile for each. The per-file method reads the header
' to locate columns, transforms each data row, writes the rows to a sibling file whose name ends
' in an extra "c", then swaps that file in for the original. Each level saves the thread culture
' and restores it in a Finally, so callers keep their own culture even when a file throws.
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous

Namespace CalroTec.Converters
    Public Class ConvertElemTimeNodeTimeFiles
        ''' <summary>
        ''' Returns at once when no conversion types are given. The hp maps are only passed through
        ''' to the per-file step, which reads them just for the hp conversions: InitHPMap is looked
        ''' up by node ID, and DeformedStaticHPMap is searched with each row's Time value.
        ''' </summary>
        Public Shared Sub ProcessElemTimeNodeTimeFiles(conversionTypeList As List(Of ConvertAcuMeshOUTFile.CONVERSION_TYPE),
                                                       gww As Single,
                                                       CentrifugeN As Double, CentrifugeAlpha As Double, CentrifugeBaseElev As Double,
                                                       CentrifugeWTElev As Double,
                                                       inputFile As String,
                                                       InitHPMap As Dictionary(Of Integer, List(Of String)),
                                                       DeformedStaticHPMap As Dictionary(Of Double, OneFeature)
                                                       )
            If IsNothing(conversionTypeList) OrElse conversionTypeList.Count < 1 Then
                Return
            End If

            ' The files are reprocessed only when the timestamp file named by
            ' GlobalSettings.strResultsTXTLastWrite is missing from the output folder, or when
            ' input\RESULT.OUT was written after it. Otherwise the files are taken as already
            ' converted and are left alone.
            If Not System.IO.File.Exists(Get_OutputFolderPath(inputFile) + GlobalSettings.strResultsTXTLastWrite) OrElse
                        DateTime.Compare(System.IO.File.GetLastWriteTime(Get_InputFolderPath(inputFile) + "RESULT.OUT"), System.IO.File.GetLastWriteTime(Get_OutputFolderPath(inputFile) + GlobalSettings.strResultsTXTLastWrite)) > 0 Then
                Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
                Try
                    ' Cloning the current culture and giving it a fresh NumberFormatInfo makes
                    ' CDbl and ToString use invariant number formatting, with "." as the decimal
                    ' separator, whatever the user's regional settings are.
                    Dim Nonculture As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
                    Nonculture.NumberFormat = New System.Globalization.NumberFormatInfo()
                    System.Threading.Thread.CurrentThread.CurrentCulture = Nonculture

                    Dim dir As New System.IO.DirectoryInfo(Get_InputFolderPath(inputFile))
                    ' Only these five conversion types start the file pass. Other types in the
                    ' list, such as the constant-centrifuge or read-hp ones, take effect only when
                    ' one of these five is also present. Only NodeTime* files directly inside the
                    ' input folder are searched.
                    If conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) OrElse
                            conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CENTRIFUGENONCONSTANT) OrElse
                            conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CALCULATEHPFROMINITHPANDUE) OrElse
                            conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CALCULATEHPFROMSTATICHPANDUE) OrElse
                            conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CALCULATEHPFROMDEFORMEDSTATICHPANDUE) Then
                        ProcessElemTimeORNodeTimeFiles(dir.GetFiles("NodeTime*", System.IO.SearchOption.TopDirectoryOnly), conversionTypeList, gww, CentrifugeN, CentrifugeAlpha, CentrifugeBaseElev, CentrifugeWTElev, InitHPMap, DeformedStaticHPMap)
                    End If
                Finally
                    System.Threading.Thread.CurrentThread.CurrentCulture = culture
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Files are handled one at a time in the order GetFiles returned them. An exception from
        ''' one file propagates, so the files after it are not processed.
        ''' </summary>
        Private Shared Sub ProcessElemTimeORNodeTimeFiles(files As System.IO.FileInfo(),
                                                          conversionTypeList As List(Of ConvertAcuMeshOUTFile.CONVERSION_TYPE),
                                                          gww As Single,
                                                          CentrifugeN As Double, CentrifugeAlpha As Double, CentrifugeBaseElev As Double, CentrifugeWTElev As Double,
                                                          InitHPMap As Dictionary(Of Integer, List(Of String)),
                                                          DeformedStaticHPMap As Dictionary(Of Double, OneFeature)
                                                          )
            If files.Length > 0 Then
                For i = 0 To files.Length - 1
                    With files(i)
                        ' "NodeTime" plus ".txt" is exactly 12 characters, so this length test
                        ' requires at least one character of node ID in the name, as in
                        ' NodeTime57.txt.
                        If .Extension = ".txt" AndAlso .Name.Length > 12 Then
                            ProcessOneElemTimeNodeTimeFile(.FullName, conversionTypeList, gww, CentrifugeN, CentrifugeAlpha, CentrifugeBaseElev, CentrifugeWTElev, InitHPMap, DeformedStaticHPMap)
                        End If
                    End With
                Next
            End If
        End Sub


        ''' <summary>
        ''' Converts one file row by row into strFile + "c", then replaces the original with it.
        ''' Column positions come only from the header line. Each data row is changed in a fixed
        ''' order: the stage-1 ue adjustment comes first, then at most one uw or hp branch, chosen
        ''' by the first matching condition in the ElseIf chain. Throws InvalidDataException when a
        ''' needed column or map is absent.
        ''' </summary>
        Private Shared Sub ProcessOneElemTimeNodeTimeFile(strFile As String,
                                                          conversionTypeList As List(Of ConvertAcuMeshOUTFile.CONVERSION_TYPE),
                                                          gww As Single,
                                                          CentrifugeN As Double, CentrifugeAlpha As Double, CentrifugeBaseElev As Double, CentrifugeWTElev As Double,
                                                          InitHPMap As Dictionary(Of Integer, List(Of String)),
                                                          DeformedStaticHPMap As Dictionary(Of Double, OneFeature))
            Dim sr As System.IO.StreamReader = Nothing
            Dim sw As System.IO.StreamWriter = Nothing
            Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
            Try
                Dim Nonculture As System.Globalization.CultureInfo = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
                Nonculture.NumberFormat = New System.Globalization.NumberFormatInfo()
                System.Threading.Thread.CurrentThread.CurrentCulture = Nonculture

                sr = New System.IO.StreamReader(strFile)
                sw = New System.IO.StreamWriter(strFile + "c")

                ' Strips the folder, then the first eight characters (the length of "NodeTime"),
                ' then ".txt", which leaves the node ID: NodeTime1234.txt gives 1234. The implicit
                ' String-to-Integer conversion throws if what remains is not a number.
                Dim oneNodeID As Integer = strFile.Remove(0, strFile.LastIndexOf("\") + 1).Remove(0, 8).Replace(".txt", "")

                Dim LINE As String = sr.ReadLine.Trim
                ' For centrifuge conversions, every "hp" in the header becomes "uw". The written
                ' header then names the recomputed column uw, and the index lookups below find uw
                ' rather than hp.
                If conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CENTRIFUGENONCONSTANT) OrElse conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CENTRIFUGECONSTANT) Then
                    LINE = LINE.Replace("hp", "uw")
                End If
                Dim strSeparators() As String = {","}
                ' Header fields are split with empty entries kept, and each column index is the
                ' position of an exact field match. An absent name gives -1, which each branch
                ' checks before using the index.
                Dim arrStr() As String = LINE.Split(strSeparators, StringSplitOptions.None)
                Dim itemList As New List(Of String)
                For Each IT As String In arrStr
                    itemList.Add(IT)
                Next

                Dim ihp As Integer = itemList.IndexOf("hp")
                Dim iuw As Integer = itemList.IndexOf("uw")
                Dim iue As Integer = itemList.IndexOf("ue")
                Dim iStageNo As Integer = itemList.IndexOf("StageNo")
                Dim iX As Integer = itemList.IndexOf("X")
                Dim iTime As Integer = itemList.IndexOf("Time")

                ' Holds the ue of the most recent stage-1 row. Its value carries from row to row,
                ' so the later-stage subtraction depends on stage-1 rows coming earlier in the
                ' file.
                Dim startUE As Double = 0.0

                ' The header is written before any data row, so the output keeps the input's
                ' column layout.
                sw.WriteLine(LINE)
                Do While Not sr.EndOfStream
                    LINE = sr.ReadLine.Trim
                    Dim newLine As String = ""
                    ' The conversions below edit entries of this array in place, and the output
                    ' row is rebuilt from it afterwards.
                    Dim ItemList2() As String = LINE.Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries)

                    If conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_SKEMPTONBODYLOADSTAGE1) Then
                        'minus the first time step's ue value
                        If iue < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable ue")
                        End If
                        If iStageNo < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable Time")
                        End If

                        ' Stage-1 rows record their ue as the baseline and are then reset to zero.
                        ' Later-stage rows with positive ue have the baseline subtracted, with the
                        ' result clamped at zero. With a stage-1 ue of 12.5, a later ue of 20
                        ' becomes 7.5 and a later ue of 10 becomes 0. Later rows whose ue is zero
                        ' or negative are left as read.
                        If CInt(ItemList2(iStageNo)) = 1 Then
                            startUE = CDbl(ItemList2(iue))
                            ItemList2(iue) = "  0.0000000000     "
                        ElseIf CInt(ItemList2(iStageNo)) > 1 AndAlso CDbl(ItemList2(iue)) > 0 Then
                            Dim tmpNewUe As Double = CDbl(ItemList2(iue)) - startUE
                            If tmpNewUe > 0 Then
                                ' G11 keeps up to eleven significant digits, and the surrounding
                                ' spaces match the padding written for zeroed fields.
                                ItemList2(iue) = "  " + tmpNewUe.ToString("G11") + "     "
                            Else
                                ItemList2(iue) = "  0.0000000000     "
                            End If
                        End If
                    End If

                    ' The non-constant case passes CentrifugeAlpha and CentrifugeBaseElev to
                    ' CalculateUWFromCentrifuge, whereas the constant case below passes zero for
                    ' both. In both cases the row's X value and its current ue feed the
                    ' calculation.
                    If conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CENTRIFUGENONCONSTANT) Then
                        If iX < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable Ym")
                        End If
                        If iue < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable ue")
                        End If
                        If iuw < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable uw")
                        End If
                        'Since uw went through "SVCORE_SKEMPTONBODYLOADSTAGE1", therefore we don't need to process ue again.
                        ItemList2(iuw) = "  " + SecondaryVariableCalculations.CalculateUWFromCentrifuge(CDbl(ItemList2(iX)), CentrifugeWTElev, CDbl(ItemList2(iue)), gww, CentrifugeN, CentrifugeAlpha, CentrifugeBaseElev).ToString("G11") + "     "
                    ElseIf conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CENTRIFUGECONSTANT) Then
                        If iX < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable Ym")
                        End If
                        If iue < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable ue")
                        End If
                        If iuw < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable uw")
                        End If
                        'Since uw went through "SVCORE_SKEMPTONBODYLOADSTAGE1", therefore we don't need to process ue again.
                        ItemList2(iuw) = "  " + SecondaryVariableCalculations.CalculateUWFromCentrifuge(CDbl(ItemList2(iX)), CentrifugeWTElev, CDbl(ItemList2(iue)), gww, CentrifugeN, 0, 0).ToString("G11") + "     "
                    ElseIf conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_READHPFROMINITWATER) AndAlso conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CALCULATEHPFROMINITHPANDUE) Then
                        If iue < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable ue")
                        End If
                        If ihp < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable hp")
                        End If
                        If IsNothing(InitHPMap) Then
                            Throw New System.IO.InvalidDataException("Cannot find the file " + GlobalSettings.strInitWaterNode)
                        Else
                            Dim aList As List(Of String) = InitHPMap.Item(oneNodeID)
                            ' Each node's InitHPMap list stores the initial hp second to last, and
                            ' the static-water branch below reads the last entry instead. A node
                            ' ID that is missing from the map makes the dictionary indexer throw
                            ' KeyNotFoundException.
                            Dim oneInitHP As Double = CDbl(aList(aList.Count - 2).Trim)
                            'If not converted, ue has been already converted by "SVCORE_SKEMPTONBODYLOADSTAGE1"
                            ItemList2(ihp) = "  " + SecondaryVariableCalculations.CalculateHPFromInitHPandUE(CDbl(ItemList2(iue)), gww, oneInitHP).ToString("G11") + "     "
                        End If
                    ElseIf conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_READHPFROMSTATICWATER) AndAlso conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CALCULATEHPFROMSTATICHPANDUE) Then
                        If iue < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable ue")
                        End If
                        If ihp < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable hp")
                        End If
                        If IsNothing(InitHPMap) Then
                            Throw New System.IO.InvalidDataException("Cannot find the file " + GlobalSettings.strInitWaterNode)
                        Else
                            Dim aList As List(Of String) = InitHPMap.Item(oneNodeID)
                            ' Static hp is the last entry of the same per-node list, so this
                            ' branch also depends on InitHPMap rather than on a separate map.
                            Dim oneStatichHP As Double = CDbl(aList(aList.Count - 1).Trim)
                            'If not converted, ue has been already converted by "SVCORE_SKEMPTONBODYLOADSTAGE1"
                            ItemList2(ihp) = "  " + SecondaryVariableCalculations.CalculateHPFromInitHPandUE(CDbl(ItemList2(iue)), gww, oneStatichHP).ToString("G11") + "     "
                        End If
                    ElseIf conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_READHPFROMDEFORMEDSTATICPZ) AndAlso conversionTypeList.Contains(ConvertAcuMeshOUTFile.CONVERSION_TYPE.SVCORE_CALCULATEHPFROMDEFORMEDSTATICHPANDUE) Then
                        If iue < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable ue")
                        End If
                        If ihp < 0 Then
                            Throw New System.IO.InvalidDataException(strFile & " does not contain the variable hp")
                        End If
                        If IsNothing(DeformedStaticHPMap) Then
                            Throw New System.IO.InvalidDataException("Cannot find the " + GlobalSettings.strDeformedStaticPZ + " file")
                        Else
                            Dim onePZLine As OneFeature = Nothing
                            ' Looks up the deformed piezometric line for this row's Time value. If
                            ' no line is found, the hp field is written unchanged. The values of
                            ' the first two columns are passed with the line to
                            ' GetHPFromDeformedPZLine.
                            If PWP.LoadOneFeatureFromDeformedStaticHPMap(DeformedStaticHPMap, CDbl(ItemList2(iTime)), onePZLine) Then
                                Dim oneStatichHP As Double = PWP.GetHPFromDeformedPZLine(CDbl(ItemList2(0).Trim), CDbl(ItemList2(1).Trim), onePZLine)
                                'If not converted, ue has been already converted by "SVCORE_SKEMPTONBODYLOADSTAGE1"
                                ItemList2(ihp) = "  " + SecondaryVariableCalculations.CalculateHPFromInitHPandUE(CDbl(ItemList2(iue)), gww, oneStatichHP).ToString("G11") + "     "
                            End If
                        End If
                    End If
                    ' Joins the fields with " ," and prefixes the first one with a space, so the
                    ' fields a and b become " a ,b".
                    For Each oneWord As String In ItemList2
                        If Not String.IsNullOrEmpty(newLine) Then
                            newLine = newLine + " ,"
                        Else
                            newLine = newLine + " "
                        End If
                        newLine = newLine + oneWord
                    Next
                    sw.WriteLine(newLine)
                Loop

                ' Both streams must be closed before the original file is deleted and replaced.
                ' After the copy, the code waits for the temporary file to be released before
                ' deleting it. Setting sr and sw to Nothing keeps the Finally block from closing
                ' them a second time.
                sr.Close()
                sr = Nothing
                sw.Close()
                sw = Nothing
                System.IO.File.Delete(strFile)
                System.IO.File.Copy(strFile + "c", strFile)
                WaitForFile(strFile + "c")
                System.IO.File.Delete(strFile + "c")

            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                End If
                If sw IsNot Nothing Then
                    sw.Close()
                End If
                ' After an exception, the temporary file may still exist, and it is removed here.
                ' The original file is left as it was unless the failure happened after the
                ' original was deleted.
                If (IO.File.Exists(strFile + "c")) Then
                    'Files.dll will be locked for couple seconds after closing
                    WaitForFile(strFile + "c")
                    IO.File.Delete(strFile + "c")
                End If
                System.Threading.Thread.CurrentThread.CurrentCulture = culture
            End Try
        End Sub

        ''' <summary>
        ''' Both folder helpers append a fixed subfolder with a trailing backslash to the input
        ''' file's directory, so callers can concatenate file names directly, as in
        ''' input\RESULT.OUT.
        ''' </summary>
        Public Shared Function Get_InputFolderPath(inputFile As String) As String
            Return IO.Path.GetDirectoryName(inputFile) + "\input\"
        End Function

        Public Shared Function Get_OutputFolderPath(inputFile As String) As String
            Return IO.Path.GetDirectoryName(inputFile) + "\output\"
        End Function
    End Class
End Namespace
