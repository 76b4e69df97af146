Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Serialization

Namespace SVSFEModels
    ''' <summary>
    ''' One instance carries all four stages for a single model: reading, filling defaults,
    ''' generating text and writing. To do so its fields hold both the parsed values and the raw
    ''' line buffers.
    ''' </summary>
    <Serializable()>
    Public Class SVSPESTModuleSettings

#Region "PEST control File structures Definition"

        ''' <summary>
        ''' Mirrors the eight lines after the "* control data" header. The general fields come from
        ''' the first three lines and the lambda, change-limit and switch fields from lines four to
        ''' six. The termination fields come from line seven and the mtx flags from line eight.
        ''' String fields keep the token text, and number fields are parsed by setContralData.
        ''' </summary>
        <Serializable()>
        Public Structure CONTROL_DATA
            Dim generalRSTFLE As String
            Dim generalPESTMODE As String
            Dim generalNPAR As Integer
            Dim generalNOBS As Integer
            Dim generalNPARGP As Integer
            Dim generalNPRIOR As Integer
            Dim generalNOBSGP As Integer
            Dim generalNTPLFLE As Integer
            Dim generalNINSFLE As Integer
            Dim generalPRECIS As String
            Dim generalDPOINT As String
            Dim generalNUMCOM As Integer
            Dim generalJACFILE As Integer
            Dim generalMESSFILE As Integer

            Dim paraRLAMBDA1 As Single
            Dim paraRLAMFAC As Single
            Dim paraPHIRATSUF As Single
            Dim paraPHIREDLAM As Single
            Dim paraNUMLAM As Integer

            Dim paraRELPARMAX As Single
            Dim paraFACPARMAX As Single
            Dim paraFACORIG As Single

            Dim paraPHIREDSWH As Single   'Control and params Data entry 1

            Dim paraNOPTMAX As Integer
            Dim paraPHIREDSTP As Single
            Dim paraNPHISTP As Integer
            Dim paraNPHINORED As Integer
            Dim paraRELPARSTP As Single
            Dim paraNRELPAR As Integer

            Dim mtxICOV As Integer
            Dim mtxICOR As Integer
            Dim mtxIEIG As Integer
        End Structure

        ''' <summary>
        ''' Filled from the three lines after "* singular value decomposition": SVDMODE alone, then
        ''' MAXSING with EIGTHRESH, then EIGWRITE. generateNewPestControlFile writes them back in
        ''' the same layout.
        ''' </summary>
        <Serializable()>
        Public Structure SINGULAR_VALUE_DECOMPOSITION
            'Singular value decomposition
            Dim paraSVDMODE As Integer
            Dim paraMAXSING As Integer
            Dim paraEIGTHRESH As Single
            Dim paraEIGWRITE As Integer
        End Structure

        ''' <summary>
        ''' One row of the parameter groups section: seven whitespace-separated tokens in field
        ''' order. DERINC and DERINCLB are parsed with the invariant culture, and DERINCMUL is
        ''' parsed as an integer.
        ''' </summary>
        <Serializable()>
        Public Structure PARAMETER_METER_GROUP_ITEM
            'parameter groups-defined on form
            Dim itmPARGPNME As String
            Dim itmINCTYP As String
            Dim itmDERINC As Single
            Dim itmDERINCLB As Single
            Dim itmFORCEN As String
            Dim itmDERINCMUL As Integer
            Dim itmDERMTHD As String
        End Structure

        ''' <summary>
        ''' One row of the parameter data section. The first nine fields map to the row's tokens in
        ''' order. materialName is not part of the .pst row; it is the .spl line with the same
        ''' ordinal.
        ''' </summary>
        <Serializable()>
        Public Structure PARAMETER_DATA_ITEM
            'parameter data
            Dim itmPARNME As String
            Dim itmPARTRANS As String
            Dim itmPARCHGLIM As String
            Dim itmPARVAL1 As Single
            Dim itmPARLBND As Single
            Dim itmPARUBND As Single
            Dim itmPARGP As String
            Dim itmSCALE As Single
            Dim itmOFFSET As Single
            Dim itmDERCOM As String

            Dim materialName As String
        End Structure

        ''' <summary>
        ''' One row of the observation data section: name, observed value, weight and group name.
        ''' Defaults built from plots store the name and the group name in lower case.
        ''' </summary>
        <Serializable()>
        Public Structure OBSERVATION_DATA_ITEM
            'observation data
            Dim itmOBSNME As String
            Dim itmOBSVAL As Single
            Dim itmWEIGHT As Single
            Dim itmOBGNME As String
        End Structure

        ''' <summary>
        ''' A template or instruction file paired with the model file it writes or is read from.
        ''' Each pair is written as two quoted paths on one line.
        ''' </summary>
        <Serializable()>
        Public Structure MODEL_IO_ITEM
            'model input/output
            Dim itmTEMPFLE As String
            Dim itmINFLE As String
        End Structure

#End Region

#Region "Private variables: Defined variables in pcf file"

        ''' <summary>
        ''' Exposed through isEnable; clear resets it to False.
        ''' </summary>
        Private enable As Boolean = False

        'New Add Varaibles
        Private strControlFile As String = Nothing
        ''' <summary>
        ''' Must be set through ApplyControlFilePath before InitControlData and must end with a
        ''' directory separator, because "PEST\input" is appended by plain concatenation: "run1\"
        ''' gives "run1\PEST\input".
        ''' </summary>
        Private strFilePath As String = Nothing
        ''' <summary>
        ''' The PEST input folder. Its "\input" segment is swapped for "\output" to locate the text
        ''' files that the instruction files read.
        ''' </summary>
        Private strPESTFilePath As String = Nothing

        Private firsttime As Boolean = True
        ''' <summary>
        ''' Raw lines of the .pst file, indexed by the section parsers. A header's index plus one is
        ''' the first row of that section.
        ''' </summary>
        Private txtBuffer As ArrayList = New ArrayList
        ''' <summary>
        ''' Text built by generateNewPestControlFile and written to the .new file; every generation
        ''' replaces it.
        ''' </summary>
        Private txtStr As String = Nothing
        ''' <summary>
        ''' Raw lines of the .spl file; line n supplies the material name of parameter row n.
        ''' </summary>
        Private txtBufferSpl As ArrayList = New ArrayList
        ''' <summary>
        ''' Text of the .spl file, one material name per parameter row; it stays Nothing when there
        ''' are no parameter rows.
        ''' </summary>
        Private txtStrSpl As String = Nothing

        Private svDataSource As SYMENIAFrontEndModelSource
        ''' <summary>
        ''' Scratch values reused by the parsers and the generator. Each is a structure, so adding
        ''' it to an ArrayList boxes a copy, and later changes to the field leave the stored rows
        ''' untouched.
        ''' </summary>
        Private controlData As CONTROL_DATA = New CONTROL_DATA
        Private singularValueDecomposition As SINGULAR_VALUE_DECOMPOSITION = New SINGULAR_VALUE_DECOMPOSITION
        Private parameterGroupItem As PARAMETER_METER_GROUP_ITEM = New PARAMETER_METER_GROUP_ITEM
        Private parameterDataItem As PARAMETER_DATA_ITEM = New PARAMETER_DATA_ITEM
        Private observationDataItem As OBSERVATION_DATA_ITEM = New OBSERVATION_DATA_ITEM
        Private modelIOItem As MODEL_IO_ITEM = New MODEL_IO_ITEM

        <XmlArray("Parameter_Group_List")>
        <XmlArrayItem("Parameter_Group_Item", GetType(PARAMETER_METER_GROUP_ITEM))>
        Private PARAMETER_GROUP As ArrayList = New ArrayList
        <XmlArray("Parameter_Data_List")>
        <XmlArrayItem("Parameter_Data_Item", GetType(PARAMETER_DATA_ITEM))>
        Private PARAMETER_DATA As ArrayList = New ArrayList
        ''' <summary>
        ''' Plain group-name strings. Their count sets NOBSGP and NINSFLE and, for FLEXPDE, the
        ''' number of instruction-file pairs in MODEL_IO.
        ''' </summary>
        Private OBSERVATION_GROUPS As ArrayList = New ArrayList
        <XmlArray("Observation_Data_List")>
        <XmlArrayItem("Observation_Data_Item", GetType(OBSERVATION_DATA_ITEM))>
        Private OBSERVATION_DATA As ArrayList = New ArrayList
        ''' <summary>
        ''' The single line written under "* model command line". It is set per solver and left
        ''' unchanged when the solver is neither FLEXPDE nor FEHM.
        ''' </summary>
        Private MODEL_COMMAND_LINE As String
        <XmlArray("Model_IO_List")>
        <XmlArrayItem("Model_IO_Item", GetType(MODEL_IO_ITEM))>
        Private MODEL_IO As ArrayList = New ArrayList

#End Region

#Region "Public Functions: Read the file"

        ''' <summary>
        ''' The data source must be stored before any path is built from ModelID, and the input
        ''' folder is created if absent, so the later .new and .spl writes have a target folder.
        ''' Parsing runs only when both the .pst and the .spl exist; with only the .pst present the
        ''' user is warned and defaults replace the file contents. Any exception, such as an
        ''' unreadable file, is reported in a message box and leaves the state partly set.
        ''' </summary>
        Public Sub InitControlData(ByVal theSource As SYMENIAFrontEndModelSource)
            Try
                svDataSource = theSource

                strPESTFilePath = strFilePath + "PEST\input"
                'Make sure the PEST folder/input fodeler exist
                If Not Directory.Exists(strPESTFilePath) Then
                    Directory.CreateDirectory(strPESTFilePath)
                End If

                'initial the file name for the PEST control file
                strControlFile = strPESTFilePath + "\" + svDataSource.ModelID + ".pst"


                ' Each line is kept whole and untrimmed, so section detection and row parsing can
                ' trim as they need.
                If File.Exists(strControlFile) Then
                    txtBuffer.Clear()
                    Using sw As StreamReader = File.OpenText(strControlFile)
                        Dim s As String = sw.ReadLine()
                        While Not s Is Nothing
                            txtBuffer.Add(s)
                            s = sw.ReadLine()
                        End While
                    End Using

                    ' The .spl is required here because setParameterData takes each parameter's
                    ' material name from it by row number.
                    If File.Exists(strControlFile + ".spl") Then
                        txtBufferSpl.Clear()
                        Using sw As StreamReader = File.OpenText(strControlFile + ".spl")
                            Dim s As String = sw.ReadLine()
                            While Not s Is Nothing
                                txtBufferSpl.Add(s)
                                s = sw.ReadLine()
                            End While
                        End Using
                        'Parse the PEST control file
                        setPESTControlValues()

                    Else
                        MessageBox.Show("Missing the spl file, Use the defaults value", "SetModelIO", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        setDefaultValue()
                    End If

                Else
                    setDefaultValue()
                End If

                firsttime = False

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetModelIO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

#Region "Private functions to read data from file"

        ''' <summary>
        ''' Scans every buffered line for an exact, trimmed section header and hands the header's
        ''' index to that section's parser. The parameter lists are cleared first, so a repeated
        ''' header or a second call does not append duplicates. Other sections in the file are
        ''' ignored. Observation data, model IO and the command line are rebuilt afterwards,
        ''' observation data first, because model IO loops over the observation groups.
        ''' </summary>
        Public Sub setPESTControlValues()

            For i As Integer = 0 To txtBuffer.Count - 1

                If txtBuffer.Item(i).ToString.Trim.Equals("* control data") Then
                    setContralData(i)
                ElseIf txtBuffer.Item(i).ToString.Trim.Equals("* singular value decomposition") Then
                    setSingularValueDecomposition(i)
                ElseIf txtBuffer.Item(i).ToString.Trim.Equals("* parameter groups") Then
                    PARAMETER_GROUP.Clear()
                    setParameterGroups(i)
                ElseIf txtBuffer.Item(i).ToString.Trim.Equals("* parameter data") Then
                    PARAMETER_DATA.Clear()
                    setParameterData(i)
                End If

            Next

            setDefaultObservationData()
            setDefaultModelIOData()
            If Me.svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FLEXPDE Then
                ' The empty quoted string is the window-title argument of start, and /W waits for
                ' the solver to exit. setDefaultValue builds the same command text.
                MODEL_COMMAND_LINE = "start /W """" " + Chr(34) + GlobalSettings.SYMENIA_Config.FlexPDE_Solver_Path + Chr(34) + " -Q " + Chr(34) + strPESTFilePath + "\" + svDataSource.ModelID + ".pde" + Chr(34)
            ElseIf Me.svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                ' The .files name is passed without a folder, unlike the quoted solver path before
                ' it.
                MODEL_COMMAND_LINE = Chr(34) + GlobalSettings.SYMENIA_Config.FEHM_Solver_Path + Chr(34) + " " + svDataSource.ModelID + ".files"
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other row parsers, this one stops only at the end of the buffer, not at the
        ''' next "*" line, so every line after the header becomes a pair. Missing tokens become "0".
        ''' </summary>
        Private Sub setModelIO(ByVal startLine As Integer)

            Dim itmSTR As String
            Dim strArr() As String

            Dim index As Integer = startLine
            Dim cnt As Integer = 0

            Try
                While (index + cnt + 1) < txtBuffer.Count
                    itmSTR = regexRemoveSpace(txtBuffer.Item(index + cnt + 1).ToString.Trim)
                    '' assume there are 2 parameters
                    strArr = arrayLengthFix(itmSTR.Split(" "), 2)
                    modelIOItem.itmTEMPFLE = strArr(0)
                    modelIOItem.itmINFLE = strArr(1)
                    MODEL_IO.Add(modelIOItem)
                    cnt += 1
                End While
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetModelIO", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Reads rows until it meets a line whose first character is "*". An empty line, or running
        ''' past the end of the buffer, raises an exception that the Catch reports; rows added
        ''' before it stay in the list. The value and weight are parsed with the current culture,
        ''' not the invariant one the other sections use.
        ''' </summary>
        Private Sub setObservationData(ByVal startLine As Integer)
            Dim itmSTR As String
            Dim strArr() As String

            Dim index As Integer = startLine
            Dim cnt As Integer = 0

            Try
                While txtBuffer.Item(index + cnt + 1).ToString.Chars(0) <> "*"

                    itmSTR = regexRemoveSpace(txtBuffer.Item(index + cnt + 1).ToString.Trim)
                    '' assume due to different formula, there are 4 parameters
                    strArr = arrayLengthFix(itmSTR.Split(" "), 4)
                    observationDataItem.itmOBSNME = strArr(0).ToLower
                    observationDataItem.itmOBSVAL = Single.Parse(strArr(1))
                    observationDataItem.itmWEIGHT = Single.Parse(strArr(2))
                    observationDataItem.itmOBGNME = strArr(3).ToLower
                    OBSERVATION_DATA.Add(observationDataItem)
                    cnt += 1
                End While

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetObservationData", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Each row is taken whole after trimming and stored in lower case, without being split
        ''' into tokens.
        ''' </summary>
        Private Sub setObservationGroups(ByVal startLine As Integer)
            Dim itmSTR As String

            Dim index As Integer = startLine
            Dim cnt As Integer = 0

            Try
                While txtBuffer.Item(index + cnt + 1).ToString.Chars(0) <> "*"
                    itmSTR = txtBuffer.Item(index + cnt + 1).ToString.Trim
                    OBSERVATION_GROUPS.Add(itmSTR.ToLower)
                    cnt += 1
                End While
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "setObservationGroups", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Rows stop at the next line starting with "*". Row cnt is paired with .spl line cnt, so
        ''' the .spl needs at least as many lines as there are parameter rows; otherwise the lookup
        ''' throws, the Catch reports it and the earlier rows remain. Numbers are parsed with the
        ''' invariant culture, so a decimal point is read the same way on every locale.
        ''' </summary>
        Private Sub setParameterData(ByVal startLine As Integer)
            Dim itmSTR As String
            Dim strArr() As String

            Dim index As Integer = startLine
            Dim cnt As Integer = 0

            Try
                While txtBuffer.Item(index + cnt + 1).ToString.Chars(0) <> "*"
                    itmSTR = regexRemoveSpace(txtBuffer.Item(index + cnt + 1).ToString.Trim)
                    '' assume there are 9 parameters
                    strArr = arrayLengthFix(itmSTR.Split(" "), 9)
                    parameterDataItem.itmPARNME = strArr(0)
                    parameterDataItem.itmPARTRANS = strArr(1)
                    parameterDataItem.itmPARCHGLIM = strArr(2)
                    parameterDataItem.itmPARVAL1 = Single.Parse(strArr(3), Globalization.CultureInfo.InvariantCulture)
                    parameterDataItem.itmPARLBND = Single.Parse(strArr(4), Globalization.CultureInfo.InvariantCulture)
                    parameterDataItem.itmPARUBND = Single.Parse(strArr(5), Globalization.CultureInfo.InvariantCulture)
                    parameterDataItem.itmPARGP = strArr(6)
                    parameterDataItem.itmSCALE = Single.Parse(strArr(7), Globalization.CultureInfo.InvariantCulture)
                    parameterDataItem.itmOFFSET = Single.Parse(strArr(8), Globalization.CultureInfo.InvariantCulture)

                    parameterDataItem.materialName = txtBufferSpl.Item(cnt).ToString
                    PARAMETER_DATA.Add(parameterDataItem)

                    cnt += 1
                End While
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetParameterData", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same row loop as setParameterData: trim, collapse runs of spaces, split and pad
        ''' to seven tokens. A short row such as "g1 relative 0.01" is padded to "g1 relative 0.01 0
        ''' 0 0 0", so FORCEN and DERMTHD become the text "0".
        ''' </summary>
        Private Sub setParameterGroups(ByVal startLine As Integer)
            Dim itmSTR As String
            Dim strArr() As String

            Dim index As Integer = startLine
            Dim cnt As Integer = 0


            Try
                While txtBuffer.Item(index + cnt + 1).ToString.Chars(0) <> "*"
                    itmSTR = regexRemoveSpace(txtBuffer.Item(index + cnt + 1).ToString.Trim)
                    'assume there are 7 parameters
                    strArr = arrayLengthFix(itmSTR.Split(" "), 7)
                    parameterGroupItem.itmPARGPNME = strArr(0)
                    parameterGroupItem.itmINCTYP = strArr(1)
                    parameterGroupItem.itmDERINC = Single.Parse(strArr(2), Globalization.CultureInfo.InvariantCulture)
                    parameterGroupItem.itmDERINCLB = Single.Parse(strArr(3), Globalization.CultureInfo.InvariantCulture)
                    parameterGroupItem.itmFORCEN = strArr(4)
                    parameterGroupItem.itmDERINCMUL = Integer.Parse(strArr(5))
                    parameterGroupItem.itmDERMTHD = strArr(6)
                    PARAMETER_GROUP.Add(parameterGroupItem)

                    cnt += 1
                End While
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetParameterGroups", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Reads exactly three lines after the header, at set offsets. A non-numeric token stops
        ''' the read at the failing line with a message, leaving the fields before it set.
        ''' </summary>
        Private Sub setSingularValueDecomposition(ByVal startLine As Integer)
            Dim itmSTR As String
            Dim strArr() As String

            Dim index As Integer = startLine

            Try
                ' The first and third lines are parsed whole rather than split, so each must hold
                ' a single number.
                itmSTR = txtBuffer.Item(index + 1).ToString.Trim
                singularValueDecomposition.paraSVDMODE = Integer.Parse(itmSTR)

                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 2).ToString.Trim)
                strArr = arrayLengthFix(itmSTR.Split(" "), 2)
                singularValueDecomposition.paraMAXSING = Integer.Parse(strArr(0))
                singularValueDecomposition.paraEIGTHRESH = Single.Parse(strArr(1), Globalization.CultureInfo.InvariantCulture)

                itmSTR = txtBuffer.Item(index + 3).ToString.Trim
                singularValueDecomposition.paraEIGWRITE = Integer.Parse(itmSTR)

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetSingularValueDecomposition", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Reads the eight lines after the header at set offsets. Each line is collapsed and padded
        ''' to the token count its fields need. Extra tokens on a line are ignored. Missing ones
        ''' become "0", which parses as zero for number fields and is kept as the text "0" for
        ''' string fields.
        ''' </summary>
        Private Sub setContralData(ByVal startLine As Integer)

            Dim itmSTR As String
            Dim strArr() As String

            Dim index As Integer = startLine


            Try

                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 1).ToString.Trim)
                'assume there are 2 parameters
                strArr = arrayLengthFix(itmSTR.Split(" "), 2)
                controlData.generalRSTFLE = strArr(0).ToString
                controlData.generalPESTMODE = strArr(1).ToString

                'second line
                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 2).ToString.Trim)
                'assume there are 5 parameters
                strArr = arrayLengthFix(itmSTR.Split(" "), 5)
                controlData.generalNPAR = Integer.Parse(strArr(0))
                controlData.generalNOBS = Integer.Parse(strArr(1))
                controlData.generalNPARGP = Integer.Parse(strArr(2))
                controlData.generalNPRIOR = Integer.Parse(strArr(3))
                controlData.generalNOBSGP = Integer.Parse(strArr(4))

                'third line
                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 3).ToString.Trim)
                'assume there are 4 parameters
                strArr = arrayLengthFix(itmSTR.Split(" "), 4)
                controlData.generalNTPLFLE = Integer.Parse(strArr(0))
                controlData.generalNINSFLE = Integer.Parse(strArr(1))
                controlData.generalPRECIS = strArr(2).ToString
                controlData.generalDPOINT = strArr(3).ToString

                'Forth line, rlambda1, rlamfac, phiratsuf, phiredlam, numlam
                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 4).ToString.Trim)
                'assume there are 5 params
                strArr = arrayLengthFix(itmSTR.Split(" "), 5)
                'rlambda1
                controlData.paraRLAMBDA1 = Single.Parse(strArr(0), Globalization.CultureInfo.InvariantCulture)
                'rlamfac
                controlData.paraRLAMFAC = Single.Parse(strArr(1), Globalization.CultureInfo.InvariantCulture)
                'phiratsuf
                controlData.paraPHIRATSUF = Single.Parse(strArr(2), Globalization.CultureInfo.InvariantCulture)
                'phiredlam
                controlData.paraPHIREDLAM = Single.Parse(strArr(3), Globalization.CultureInfo.InvariantCulture)
                'numlam
                controlData.paraNUMLAM = Integer.Parse(strArr(4))

                'Fifth line
                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 5).ToString.Trim)
                'assume there are three params
                strArr = arrayLengthFix(itmSTR.Split(" "), 3)
                'relparmax
                controlData.paraRELPARMAX = Single.Parse(strArr(0), Globalization.CultureInfo.InvariantCulture)
                'facparmax
                controlData.paraFACPARMAX = Single.Parse(strArr(1), Globalization.CultureInfo.InvariantCulture)
                'facorig
                controlData.paraFACORIG = Single.Parse(strArr(2), Globalization.CultureInfo.InvariantCulture)

                'sixth line
                itmSTR = txtBuffer.Item(index + 6).ToString.Trim
                ' This line is trimmed but not split, so it must hold PHIREDSWH alone.
                controlData.paraPHIREDSWH = Single.Parse(itmSTR, Globalization.CultureInfo.InvariantCulture)

                'seventh line
                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 7).ToString.Trim)
                strArr = arrayLengthFix(itmSTR.Split(" "), 6)
                controlData.paraNOPTMAX = Integer.Parse(strArr(0))
                controlData.paraPHIREDSTP = Single.Parse(strArr(1), Globalization.CultureInfo.InvariantCulture)
                controlData.paraNPHISTP = Integer.Parse(strArr(2))
                controlData.paraNPHINORED = Integer.Parse(strArr(3))
                controlData.paraRELPARSTP = Single.Parse(strArr(4), Globalization.CultureInfo.InvariantCulture)
                controlData.paraNRELPAR = Integer.Parse(strArr(5))

                'last line
                itmSTR = regexRemoveSpace(txtBuffer.Item(index + 8).ToString.Trim)
                'assume there are 3 parameters
                strArr = arrayLengthFix(itmSTR.Split(" "), 3)
                controlData.mtxICOV = Integer.Parse(strArr(0))
                controlData.mtxICOR = Integer.Parse(strArr(1))
                controlData.mtxIEIG = Integer.Parse(strArr(2))

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetControlData", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

#End Region

#Region "Private function to write result to file"

        ''' <summary>
        ''' Writes in two steps, so an existing .pst is touched only after the new text is on disk.
        ''' With override set and a .pst present, File.Replace swaps the .new in and keeps the
        ''' previous file as .old, deleting any older .old first. With no .pst yet, the .new is
        ''' renamed. Without override, the .new stays beside the untouched .pst. The .spl is
        ''' rewritten in every case.
        ''' </summary>
        Public Sub writePESTControlFile(ByVal overrideOldPESTFile As Boolean)
            Try

                ' generateNewPestControlFile rethrows on failure, so nothing is written when
                ' generation fails.
                generateNewPestControlFile()

                Dim strControlFileName = svDataSource.ModelID + ".pst"

                Dim strControlFileSpl = Me.strControlFile + ".spl"

                'save the control file to a new file first
                Using swriter As StreamWriter = New StreamWriter(Me.strControlFile + ".new")
                    swriter.Write(txtStr)
                End Using

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '' Replace the old pcf with the new one
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                If overrideOldPESTFile Then
                    If File.Exists(Me.strControlFile) And File.Exists(Me.strControlFile + ".new") Then
                        If File.Exists(Me.strControlFile + ".old") Then File.Delete(Me.strControlFile + ".old")
                        File.Replace(Me.strControlFile + ".new", Me.strControlFile, Me.strControlFile + ".old")
                    ElseIf Not File.Exists(Me.strControlFile) Then
                        ' RenameFile takes a bare name and keeps the file in its current folder,
                        ' which is why strControlFileName holds no path.
                        My.Computer.FileSystem.RenameFile(Me.strControlFile + ".new", strControlFileName)
                    End If
                End If

                'Write the content to a file
                If File.Exists(strControlFileSpl) Then File.Delete(strControlFileSpl)
                Using swriter As StreamWriter = New StreamWriter(strControlFileSpl)
                    swriter.Write(txtStrSpl)
                End Using

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "WritePestControlFile", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the whole file from the fields in a set section order: control data, singular
        ''' value decomposition, parameter groups, parameter data, observation groups, observation
        ''' data, command line, then model input/output. The counts in the control data are written
        ''' as stored, so they only match the lists if callers keep them in step, for example
        ''' through setControlDataParaDataNum and setControlDataParaGroupNum.
        ''' </summary>
        Private Sub generateNewPestControlFile()

            Try
                txtStr = Nothing
                ' Integers on the first control lines are right-aligned in five columns, so an
                ' NPAR of 12 becomes "   12". The termination values use three columns and the mtx
                ' flags two; PadLeft never truncates, so longer values just widen the line. Floats
                ' use the invariant culture, so 0.001 is written "0.001" with a point on any
                ' locale.
                txtStrSpl = Nothing

                'First line
                txtStr = txtStr + "pcf" + vbNewLine

                'control 
                txtStr = txtStr + "* control data" + vbNewLine

                'Second line 
                txtStr = txtStr + controlData.generalRSTFLE + "  " + controlData.generalPESTMODE + vbNewLine

                'Third line 
                txtStr = txtStr + " " + controlData.generalNPAR.ToString.PadLeft(5) + _
                    " " + controlData.generalNOBS.ToString.PadLeft(5) + _
                    " " + controlData.generalNPARGP.ToString.PadLeft(5) + _
                    " " + controlData.generalNPRIOR.ToString.PadLeft(5) + _
                    " " + controlData.generalNOBSGP.ToString.PadLeft(5) + _
                    " " + vbNewLine

                'Forth line
                txtStr = txtStr + " " + controlData.generalNTPLFLE.ToString.PadLeft(5) + _
                    " " + controlData.generalNINSFLE.ToString.PadLeft(5) + _
                    " " + controlData.generalPRECIS.ToString.PadLeft(5) + _
                    " " + controlData.generalDPOINT.ToString.PadLeft(5) + vbNewLine

                'Fifth line 'control and parameter data
                txtStr = txtStr + " " + controlData.paraRLAMBDA1.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + _
                    " " + controlData.paraRLAMFAC.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + _
                    " " + controlData.paraPHIRATSUF.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + _
                    " " + controlData.paraPHIREDLAM.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + _
                    " " + controlData.paraNUMLAM.ToString.PadLeft(5) + vbNewLine

                'sixth line
                txtStr = txtStr + " " + controlData.paraRELPARMAX.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + _
                    " " + controlData.paraFACPARMAX.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + _
                    " " + controlData.paraFACORIG.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + vbNewLine


                'seventh line
                txtStr = txtStr + " " + controlData.paraPHIREDSWH.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(5) + vbNewLine

                'eighth
                txtStr = txtStr + " " + controlData.paraNOPTMAX.ToString.PadLeft(3) + _
                    " " + controlData.paraPHIREDSTP.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(3) + _
                    " " + controlData.paraNPHISTP.ToString.PadLeft(3) + _
                    " " + controlData.paraNPHINORED.ToString.PadLeft(3) + _
                    " " + controlData.paraRELPARSTP.ToString(Globalization.CultureInfo.InvariantCulture).PadLeft(3) + _
                    " " + controlData.paraNRELPAR.ToString.PadLeft(3) + vbNewLine


                'last line
                txtStr = txtStr + " " + controlData.mtxICOV.ToString.PadLeft(2) + _
                    " " + controlData.mtxICOR.ToString.PadLeft(2) + _
                    " " + controlData.mtxIEIG.ToString.PadLeft(2) + vbNewLine


                'Single value decomposition
                txtStr = txtStr + "* singular value decomposition" + vbNewLine
                'first line

                txtStr = txtStr + singularValueDecomposition.paraSVDMODE.ToString + vbNewLine
                ' MAXSING and EIGTHRESH share one line, separated by two spaces, matching the
                ' two-token read in setSingularValueDecomposition.
                txtStr = txtStr + singularValueDecomposition.paraMAXSING.ToString + "  " + singularValueDecomposition.paraEIGTHRESH.ToString(Globalization.CultureInfo.InvariantCulture) + vbNewLine
                txtStr = txtStr + singularValueDecomposition.paraEIGWRITE.ToString + vbNewLine


                ' Parameter group - read them fromt a new form
                txtStr = txtStr + "* parameter groups" + vbNewLine
                For i = 0 To PARAMETER_GROUP.Count - 1
                    ' Each element comes back as Object and is unboxed into the scratch field,
                    ' overwriting whatever the field held.
                    Me.parameterGroupItem = PARAMETER_GROUP(i)
                    ' Tokens are written in the order setParameterGroups reads them, with the
                    ' group name padded to four columns.
                    txtStr = txtStr + parameterGroupItem.itmPARGPNME.ToString.PadRight(4) + " " + parameterGroupItem.itmINCTYP.ToString + " " + parameterGroupItem.itmDERINC.ToString(Globalization.CultureInfo.InvariantCulture) + " " + parameterGroupItem.itmDERINCLB.ToString(Globalization.CultureInfo.InvariantCulture) + " " + parameterGroupItem.itmFORCEN.ToString + " " + parameterGroupItem.itmDERINCMUL.ToString + " " + parameterGroupItem.itmDERMTHD.ToString + vbNewLine
                Next

                'Parameter data
                txtStr = txtStr + "* parameter data" + vbNewLine
                For i = 0 To PARAMETER_DATA.Count - 1
                    Me.parameterDataItem = PARAMETER_DATA(i)
                    ' Column widths are 13 for the name, 8 for PARVAL1, 6 for each bound and 5 for
                    ' the group. Scale and offset follow unpadded, giving the nine tokens
                    ' setParameterData expects.
                    txtStr = txtStr + parameterDataItem.itmPARNME.ToString.PadRight(13) + " " + parameterDataItem.itmPARTRANS + " " + parameterDataItem.itmPARCHGLIM + " " + parameterDataItem.itmPARVAL1.ToString(Globalization.CultureInfo.InvariantCulture).PadRight(8) + " " + parameterDataItem.itmPARLBND.ToString(Globalization.CultureInfo.InvariantCulture).PadRight(6) + " " + parameterDataItem.itmPARUBND.ToString(Globalization.CultureInfo.InvariantCulture).PadRight(6) + " " + parameterDataItem.itmPARGP.ToString.PadRight(5) + " " & parameterDataItem.itmSCALE.ToString(Globalization.CultureInfo.InvariantCulture) & "  " & parameterDataItem.itmOFFSET.ToString(Globalization.CultureInfo.InvariantCulture) & vbNewLine
                    ' One .spl line per parameter row, in the same order, which keeps the pairing
                    ' setParameterData relies on.
                    txtStrSpl = txtStrSpl + parameterDataItem.materialName + vbNewLine
                Next


                'Observation groups, setup from pilot point from
                txtStr = txtStr + "* observation groups" + vbNewLine
                For i = 0 To Me.OBSERVATION_GROUPS.Count - 1
                    ' Group names are written one per line with no further fields.
                    txtStr = txtStr + Me.OBSERVATION_GROUPS(i).ToString + vbNewLine
                Next

                'Observation data
                txtStr = txtStr + "* observation data" + vbNewLine
                For i = 0 To OBSERVATION_DATA.Count - 1
                    Me.observationDataItem = OBSERVATION_DATA(i)
                    ' Column widths are 9 for the name, 21 for the value and 17 for the weight,
                    ' then the group name: four tokens, matching the read in setObservationData.
                    txtStr = txtStr + observationDataItem.itmOBSNME.ToString.PadRight(9) + " " + observationDataItem.itmOBSVAL.ToString(Globalization.CultureInfo.InvariantCulture).PadRight(21) + " " + observationDataItem.itmWEIGHT.ToString(Globalization.CultureInfo.InvariantCulture).PadRight(17) + " " + observationDataItem.itmOBGNME + vbNewLine
                Next

                'Model command file
                txtStr = txtStr + "* model command line" + vbNewLine
                ' Written as stored; setPESTControlValues and setDefaultValue set it for FLEXPDE
                ' and FEHM.
                txtStr = txtStr + MODEL_COMMAND_LINE + vbNewLine

                'Model Input/Output list
                txtStr = txtStr + "* model input/output" + vbNewLine
                For i = 0 To MODEL_IO.Count - 1
                    Me.modelIOItem = MODEL_IO(i)
                    ' Both paths are wrapped in double quotes, so folders containing spaces stay a
                    ' single token.
                    txtStr = txtStr + Chr(34) + modelIOItem.itmTEMPFLE.PadRight(18) + Chr(34) + " " + Chr(34) + modelIOItem.itmINFLE + Chr(34) + vbNewLine
                Next

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "GenerateNewPestControlFile", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' Rethrown after the message, so the Catch in writePESTControlFile skips the
                ' writes and shows a second message.
                Throw
            End Try

        End Sub

#End Region

#Region "Public functions that set up default Data"

        ''' <summary>
        ''' Fills every control field a new file needs from the model source. Observation data runs
        ''' before model IO, since model IO loops over the observation groups. NPAR, NPARGP and
        ''' NPRIOR are not set here, and the singular value decomposition is left as it is.
        ''' </summary>
        Public Sub setDefaultValue()
            Dim modelName = svDataSource.ModelID
            Try

                setDefaultObservationData()
                setDefaultModelIOData()
                If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FLEXPDE Then
                    MODEL_COMMAND_LINE = "start /W " + Chr(34) + Chr(34) + " " + Chr(34) + GlobalSettings.SYMENIA_Config.FlexPDE_Solver_Path + Chr(34) + " -Q " + Chr(34) + strPESTFilePath + "\" + modelName + ".pde" + Chr(34)
                ElseIf svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                    MODEL_COMMAND_LINE = Chr(34) + GlobalSettings.SYMENIA_Config.FEHM_Solver_Path + Chr(34) + " " + svDataSource.ModelID + ".files"
                End If

                'First Line
                controlData.generalRSTFLE = "restart"
                controlData.generalPESTMODE = "estimation"

                'Second line
                controlData.generalNOBS = OBSERVATION_DATA.Count
                ' Repeats what setDefaultObservationData has already stored, so these counts match
                ' the lists just built.
                controlData.generalNOBSGP = OBSERVATION_GROUPS.Count

                'Third Line
                controlData.generalNTPLFLE = 1
                ' One instruction file per observation group. For FLEXPDE this matches the pairs
                ' setDefaultModelIOData adds; for FEHM there is one group and one instruction
                ' pair.
                controlData.generalNINSFLE = OBSERVATION_GROUPS.Count


                'Fourth line
                controlData.generalPRECIS = "single"
                controlData.generalDPOINT = "point"

                'Fifth - eigth line
                setDefaultControlValue()

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetDefaultValue", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Rebuilds MODEL_IO from scratch: one template pair first, then the instruction pairs.
        ''' FEHM paths are relative to the run folder, while other solvers get absolute paths under
        ''' the PEST input folder.
        ''' </summary>
        Public Sub setDefaultModelIOData()

            Dim modelName = svDataSource.ModelID

            Try
                MODEL_IO.Clear()
                If Me.svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                    modelIOItem.itmTEMPFLE = "..\PEST\input\" + modelName + ".tpl"
                    modelIOItem.itmINFLE = svDataSource.ModelID + ".in"
                Else
                    modelIOItem.itmTEMPFLE = strPESTFilePath + "\" + modelName + ".tpl"
                    modelIOItem.itmINFLE = strPESTFilePath + "\" + modelName + ".ind"
                End If
                MODEL_IO.Add(modelIOItem)

                '' for fehm, it requires to add 1 more line to process input file.
                If Me.svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                    modelIOItem.itmTEMPFLE = "..\PEST\input\" + svDataSource.ModelID + ".ins"
                    modelIOItem.itmINFLE = "..\output\" + svDataSource.ModelID + ".pest"
                    MODEL_IO.Add(modelIOItem)
                Else

                    For i = 0 To OBSERVATION_GROUPS.Count - 1
                        modelIOItem.itmTEMPFLE = strPESTFilePath + "\" + OBSERVATION_GROUPS(i).ToString + ".ins"
                        ' Replace changes every "\input" in the path, so with a root of "run1\"
                        ' and a group "p1" the text file is "run1\PEST\output\p1.txt".
                        modelIOItem.itmINFLE = strPESTFilePath.Replace("\input", "\output") + "\" + OBSERVATION_GROUPS(i).ToString + ".txt"
                        MODEL_IO.Add(modelIOItem)
                    Next
                End If

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetDefaultValue", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Clears both observation lists and rebuilds them from the plot settings, then updates the
        ''' three counts that depend on them. With no plots, or a solver other than FLEXPDE or FEHM,
        ''' the lists stay empty and the counts become zero.
        ''' </summary>
        Public Sub setDefaultObservationData()
            Dim cntStage As Integer
            Dim aPlot As GeneralDEF.PLOT_SETTINGS = Nothing
            Try
                OBSERVATION_DATA.Clear()
                OBSERVATION_GROUPS.Clear()
                cntStage = svDataSource.GlobalModelSettings.SelectData.STAGES
                If Me.svDataSource.OutputSettings.PlotSettingList.Count <> 0 Then

                    If Me.svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FLEXPDE Then
                        For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                            aPlot = svDataSource.OutputSettings.PlotSettingList(i)
                            If aPlot.PlotType.Equals(GeneralDEF.PLOT_TYPES.Piezometer) Then
                                ' Each piezometer plot becomes a group even when it adds no rows
                                ' below, so it still gets an instruction pair.
                                OBSERVATION_GROUPS.Add(aPlot.Title.ToLower)

                                '' if there is no observed head, then it requires to add all the points from the piezometer.
                                If aPlot.ObservedHeadList Is Nothing OrElse aPlot.ObservedHeadList.Count = 0 Then
                                    ' Adds one row per stage, all with the same observed head and
                                    ' weight: a plot titled "P1" with 3 stages yields p1_1, p1_2
                                    ' and p1_3.
                                    For j = 0 To cntStage - 1
                                        observationDataItem.itmOBSNME = aPlot.Title.ToLower + "_" + CStr(j + 1)
                                        observationDataItem.itmOBSVAL = aPlot.ObservedHead
                                        observationDataItem.itmWEIGHT = aPlot.PestWeight
                                        observationDataItem.itmOBGNME = aPlot.Title.ToLower
                                        OBSERVATION_DATA.Add(observationDataItem)
                                    Next
                                End If
                            End If
                        Next
                    ElseIf Me.svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                        ' Added before the loop, so the group exists even if no plot qualifies.
                        OBSERVATION_GROUPS.Add("obsgroup")

                        For i = 0 To svDataSource.OutputSettings.PlotSettingList.Count - 1
                            aPlot = svDataSource.OutputSettings.PlotSettingList(i)
                            If aPlot.PlotType.Equals(GeneralDEF.PLOT_TYPES.AtPoint) AndAlso aPlot.CalibrationOption = GeneralDEF.CALIBRATION_OPTIONS.FINAL_OBSERVED_HEAD Then
                                observationDataItem.itmOBSNME = aPlot.Title.ToLower
                                Dim newValue = aPlot.PestObservedValue
                                ' Head observations are converted to a pressure and temperatures
                                ' through CalculateFehmTemperature. Other variables keep
                                ' PestObservedValue as entered.
                                If aPlot.Variable = "h" Then
                                    newValue = CalculateFehmPressureByHead(aPlot)
                                ElseIf aPlot.Variable = "Te" Then
                                    newValue = CalculateFehmTemperature(aPlot)
                                End If
                                observationDataItem.itmOBSVAL = newValue
                                observationDataItem.itmWEIGHT = aPlot.PestWeight
                                observationDataItem.itmOBGNME = "obsgroup" '' it requires only one group in fehm.
                                OBSERVATION_DATA.Add(observationDataItem)
                            End If
                        Next
                    End If

                End If

                'Parameters
                controlData.generalNOBS = OBSERVATION_DATA.Count
                controlData.generalNOBSGP = OBSERVATION_GROUPS.Count

                'Third Line
                controlData.generalNINSFLE = OBSERVATION_GROUPS.Count

            Catch ex As Exception
                MessageBox.Show(ex.ToString, "SetDefaultValue", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub


        ''' <summary>
        ''' Sets only the set numbers for lines four to eight of the control data. The general
        ''' fields and counts are left alone, so clear can reuse this without losing file names or
        ''' modes.
        ''' </summary>
        Public Sub setDefaultControlValue()

            'Forth line, rlambda1, rlamfac, phiratsuf, phiredlam, numlam
            controlData.paraRLAMBDA1 = 10.0
            controlData.paraRLAMFAC = -3.0
            controlData.paraPHIRATSUF = 0.3
            controlData.paraPHIREDLAM = 0.03
            controlData.paraNUMLAM = 10

            'Fifth line
            controlData.paraRELPARMAX = 10.0
            controlData.paraFACPARMAX = 10.0
            controlData.paraFACORIG = 0.001

            'sixth line
            controlData.paraPHIREDSWH = 0.1

            'seventh line
            controlData.paraNOPTMAX = 20
            controlData.paraPHIREDSTP = 0.005
            controlData.paraNPHISTP = 4
            controlData.paraNPHINORED = 4
            controlData.paraRELPARSTP = 0.005
            controlData.paraNRELPAR = 4

            'eighth line
            controlData.mtxICOR = 1
            controlData.mtxICOV = 1
            controlData.mtxIEIG = 1

        End Sub

        ''' <summary>
        ''' Call after editing PARAMETER_GROUP, so the count written by generateNewPestControlFile
        ''' matches the rows.
        ''' </summary>
        Public Sub setControlDataParaGroupNum()
            controlData.generalNPARGP = PARAMETER_GROUP.Count
        End Sub

        ''' <summary>
        ''' Call after editing PARAMETER_DATA, so NPAR matches the number of parameter rows and .spl
        ''' lines written.
        ''' </summary>
        Public Sub setControlDataParaDataNum()
            controlData.generalNPAR = PARAMETER_DATA.Count
        End Sub

        ''' <summary>
        ''' Empties all lists and the command line, resets the numeric controls to their defaults
        ''' and zeroes the singular value decomposition. The general control fields, file paths and
        ''' line buffers are kept.
        ''' </summary>
        Public Sub clear()
            PARAMETER_GROUP.Clear()
            PARAMETER_DATA.Clear()
            OBSERVATION_GROUPS.Clear()
            OBSERVATION_DATA.Clear()
            MODEL_IO.Clear()
            MODEL_COMMAND_LINE = Nothing
            setDefaultControlValue()
            singularValueDecomposition.paraEIGTHRESH = 0.0
            singularValueDecomposition.paraEIGWRITE = 0
            singularValueDecomposition.paraMAXSING = 0
            singularValueDecomposition.paraSVDMODE = 0
            isEnable = False

        End Sub

        ''' <summary>
        ''' Collapses runs of two or more spaces into one, so Split(" ") returns no empty tokens: "a
        ''' b  c" becomes "a b c". Only the space character counts, so tabs pass through and stay
        ''' inside tokens.
        ''' </summary>
        Private Function regexRemoveSpace(ByVal inputStr As String) As String
            Dim spaceRegex As Regex = New Regex("[\x20]{2,}")
            Return spaceRegex.Replace(inputStr, " ")
        End Function

        ''' <summary>
        ''' Pads a short token array with "0" up to arrLength; longer arrays come back unchanged.
        ''' Array.Resize gives arr a new array while inputArr still points to the old one, so
        ''' inputArr.Length marks where padding starts: ["10","-3"] with length 5 becomes
        ''' ["10","-3","0","0","0"].
        ''' </summary>
        Private Function arrayLengthFix(ByVal inputArr() As String, ByVal arrLength As Integer) As String()
            Dim arr = inputArr
            Try
                If arr.Length < arrLength Then
                    Array.Resize(arr, arrLength)
                    For i = inputArr.Length To arrLength - 1
                        arr(i) = "0"
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "arrayLengthFix", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try


            Return arr
        End Function

#End Region

#Region "Fehm Calculation"

        ''' <summary>
        ''' Elevation comes from the first history point: Y for axisymmetric and 2D models, Z for
        ''' 3D, and zero for plan view or any other type. An empty history list throws, and the
        ''' Catch in setDefaultObservationData reports it. For example, with metre units, head 15,
        ''' elevation 5 and unit weight 9.81: (1 × 10 × 9.81 + 101.325) / 1000 = 0.199425.
        ''' </summary>
        Private Function CalculateFehmPressureByHead(ByVal aPlot As GeneralDEF.PLOT_SETTINGS) As Single
            ' Converts 1.0 of the model's length unit to metres, so the factor is 1.0 when the
            ' model already uses metres.
            Dim lengthFactor = GeneralDEF.UNITS.ConvertLength(GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, "length", ""), "m", 1.0) ''- Default to m

            Dim dd As Double
            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                dd = aPlot.HistoryPointsList(0).Y
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                dd = 0
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                dd = aPlot.HistoryPointsList(0).Z
            End If

            '- Get the unit weight
            Dim ss = svDataSource.GlobalModelSettings.ModelSettings(svDataSource.GlobalModelSettings.UnitType)
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ss = GeneralDEF.UNITS.ConvertUnits("unitweight", True, ss)
            End If

            '' for fehm, the observed value is head, it requires to convert head to pressure.
            '' the formula is: pressure = (length * (head - elevation) * unitweight) + atmosphere pressure
            Dim presureF = 101.325 '' this is atmosphere pressure in FEHM
            Return ((lengthFactor * (aPlot.PestObservedValue - dd) * ss) + presureF) / 1000.0 '- original is in kPa convert it to Solrotor, ss1 is always in kN/m3 so ss1 is in kN not kPa, divided by 1000 make the unit consistent.

        End Function

        ''' <summary>
        ''' Imperial temperatures (°F) are converted to the °C FEHM works in; other unit types
        ''' pass through unchanged.
        ''' </summary>
        Private Function CalculateFehmTemperature(ByVal aPlot As GeneralDEF.PLOT_SETTINGS) As Single
            Dim test = aPlot.PestObservedValue
            If svDataSource.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                test = GeneralDEF.UNITS.ConvertUnits("temperature", True, test)
            End If

            Return test
        End Function

#End Region

#Region "Properties"

        ''' <summary>
        ''' Get returns a copy of the structure, so changing one field means assigning the whole
        ''' value back through the setter.
        ''' </summary>
        Public Property ApplyControlData() As CONTROL_DATA
            Get
                Return controlData
            End Get
            Set(ByVal value As CONTROL_DATA)
                controlData = value
            End Set
        End Property

        Public Property ApplySingularValueDecomposition() As SINGULAR_VALUE_DECOMPOSITION
            Get
                Return singularValueDecomposition
            End Get
            Set(ByVal value As SINGULAR_VALUE_DECOMPOSITION)
                singularValueDecomposition = value
            End Set
        End Property

        ''' <summary>
        ''' Get hands out the live list, so a caller's edits change what is written. Set replaces
        ''' the list that the parsers clear and fill; the same holds for the other list properties
        ''' below.
        ''' </summary>
        Public Property ApplyParameterGroup() As ArrayList
            Get
                Return PARAMETER_GROUP
            End Get
            Set(ByVal value As ArrayList)
                PARAMETER_GROUP = value
            End Set
        End Property

        Public Property ApplyParameterData() As ArrayList
            Get
                Return PARAMETER_DATA
            End Get
            Set(ByVal value As ArrayList)
                PARAMETER_DATA = value
            End Set
        End Property

        Public Property ApplyObservationGroups() As ArrayList
            Get
                Return OBSERVATION_GROUPS
            End Get
            Set(ByVal value As ArrayList)
                OBSERVATION_GROUPS = value
            End Set
        End Property

        Public Property ApplyObservationData() As ArrayList
            Get
                Return OBSERVATION_DATA
            End Get
            Set(ByVal value As ArrayList)
                OBSERVATION_DATA = value
            End Set
        End Property

        Public Property ApplyModelIO() As ArrayList
            Get
                Return MODEL_IO
            End Get
            Set(ByVal value As ArrayList)
                MODEL_IO = value
            End Set
        End Property

        Public Property ApplyModelCommandLine() As String
            Get
                Return MODEL_COMMAND_LINE
            End Get
            Set(ByVal value As String)
                MODEL_COMMAND_LINE = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the last generated text; the next generateNewPestControlFile call replaces it.
        ''' </summary>
        Public Property ApplyOutputStr() As String
            Get
                Return txtStr
            End Get
            Set(ByVal value As String)
                txtStr = value
            End Set
        End Property

        ''' <summary>
        ''' InitControlData recomputes this from the folder and ModelID, overwriting any value set
        ''' earlier.
        ''' </summary>
        Public Property ApplyControlFileName() As String
            Get
                Return strControlFile
            End Get
            Set(ByVal value As String)
                strControlFile = value
            End Set
        End Property

        ''' <summary>
        ''' The root folder, which must be set before InitControlData; it is joined to "PEST\input"
        ''' by plain concatenation.
        ''' </summary>
        Public Property ApplyControlFilePath() As String
            Get
                Return strFilePath
            End Get
            Set(ByVal value As String)
                strFilePath = value
            End Set
        End Property

        Public Property isEnable() As Boolean
            Get
                Return enable
            End Get
            Set(ByVal value As Boolean)
                enable = value
            End Set
        End Property

#End Region

    End Class

End Namespace
