' Converts a zipped GSI archive into the data source of a LanroRenModel for the slope module. The
' archive is unpacked into a fixed temp folder and its XML file is loaded. A fixed sequence of
' steps then copies analysis settings, region geometry, materials, pore-water lines, slip-surface
' search settings and tension cracks into the _dataSrc taken from the constructor's model.
' ReadAnalysis is a shared pre-pass that lists the analyses a caller can choose, along with the
' file's unit and time systems; the chosen ID is then passed to Read, which filters the
' per-analysis XML items by it. Progress goes out through an optional BackgroundWorker as 1 to 10,
' unconvertible features collect as text in Warnings, finished steps go in status, and
' ImportComplete reports failure or, at the end, the inverse of Abort. The FileVersion major
' number selects between two XML layouts, with 9 and above using the Geometries and StabilityItems
' paths.
Option Strict Off
Imports System.ComponentModel
Imports System.IO
Imports System.Globalization
Imports System.Threading
Imports Ionic.Zip
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa
Imports SYMENIA.SVSFEModels.EvneRa.S2D
Imports SYMENIA.SVSFEModels.EvneRa.S3D
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.SYMENIAInitialConditions
Imports SYMENIA.SVSGSIModels
Imports SYMENIA.GlobalSettings
Imports SYMENIA.SVSGSIModels.Materials
Imports System.Windows.Forms
Imports System.Xml

Namespace CalroTec.Importers
    ''' <summary>
    ''' Imports GSI file geometry and materials before model DEFS are created
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class ImportGSIFile
        ''' <summary>
        ''' Fire an event when the read is complete
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ImportComplete(ByVal success As Boolean)

        ''' <summary>
        ''' Fire an event progress has been updated
        ''' </summary>
        Public Event ImportProgress(ByVal percent As Integer)

        ''' <summary>
        ''' XPath of the element whose FileVersion, Comments, Author and Date attributes are read by
        ''' both ReadAnalysis and Read; the major number of FileVersion selects the XML layout that
        ''' every later step uses.
        ''' </summary>
        Private Const FileVersionPath As String = "/GSIData/FileInfo"

        ''' <summary>
        ''' XPath of the element whose Units, UnitSystem and TimeUnits attributes ReadAnalysis uses
        ''' to report the file's unit and time systems.
        ''' </summary>
        Private Const UnitsInfoPath As String = "/GSIData/Coordinates/EngCoords"

        ''' <summary>
        ''' Has the file been saved (when everything is read and stored correctly)?
        ''' </summary>
        ''' <remarks></remarks>
        Private _notSaved As Boolean = True

        ''' <summary>
        ''' If the import is aborted return true
        ''' </summary>
        Private _abort As Boolean = False

        #Region "Initialization"
            ''' <summary>
            ''' The name of the file that is being imported
            ''' </summary>
            ''' <remarks></remarks>
            Private _fileName As String = ""

            ''' <summary>
            ''' The date of the file that is being imported
            ''' </summary>
            ''' <remarks></remarks>
            Private _fileDate As DateTime = DateTime.Now

            ''' <summary>
            ''' Keeps track of the warnings that were issued while importing the file
            ''' </summary>
            ''' <remarks></remarks>
            Private _warnings As New List(Of String)

            ''' <summary>
            ''' Keeps track of the status that were issued while importing the file
            ''' </summary>
            ''' <remarks></remarks>
            Private _status As New List(Of String)
        #End Region

        ''' <summary>
        ''' Stores the vertices of the individual regions appended to LanroRenModel
        ''' </summary>
        ''' <remarks></remarks>
        Private _regions As New List(Of Polygon2d)

        ''' <summary>
        ''' Stored along with each of the region vertices to keep track of identifying name
        ''' </summary>
        ''' <remarks></remarks>
        Private _regionNames As New List(Of String)

        ''' <summary>
        ''' The model that gets attached to the Office Project
        ''' </summary>
        ''' <remarks></remarks>
        Private _objSYMENIAModel As SYMENIA.Model.LanroRenModel

        ''' <summary>
        ''' Model dataSource
        ''' </summary>
        ''' <remarks></remarks>
        Private svDataSource As SVSFEModels.SYMENIAFrontEndModelSource

        ''' <summary>
        ''' Model's dataSource
        ''' </summary>
        ''' <remarks></remarks>
        Private _dataSrc As SYMENIAFrontEndModelSource

        Private _grid As New SVSFEModels.EvneRa.Common.Slope_DEF.Grid
        Private _tangent As New SVSFEModels.EvneRa.Common.Slope_DEF.TanPlane
        Private _gridTangentValid As Boolean = False
        ''' <summary>
        ''' Set by the public Read and checked before every ReportProgress call, so passing Nothing
        ''' simply runs the import without progress reports.
        ''' </summary>
        Private _bgw As BackgroundWorker


#Region "Public Functions & Subroutines"
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="objSYMENIAModel">the model to which the script will be loaded</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel)
            _objSYMENIAModel = objSYMENIAModel 'reference to the model object
            ' The data source is captured once here, so every import step writes into this object;
            ' if the model's svFEModelDataSource is replaced later, this importer keeps writing to
            ' the earlier object.
            _dataSrc = objSYMENIAModel.svFEModelDataSource
        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Flag shared across threads: the memory barriers make a value set on one thread visible
        ''' to the worker running Read. Read consults it only at the very end, to pass Not Abort to
        ''' ImportComplete, so setting it mid-import does not stop any step.
        ''' </summary>
        Public Property Abort As Boolean
            Get
                Dim abort0 As Boolean = _abort
                Thread.MemoryBarrier() 'Read the value from memory before executing the lines of code that come after this command
                Return abort0
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier() 'Execute the lines of code that come before this command before you write the value to memory.
                _abort = value
            End Set
        End Property
        ''' <summary>
        ''' Return the object that represents the model being imported
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Model As SYMENIA.Model.LanroRenModel
            Get
                Return _objSYMENIAModel
            End Get
        End Property

        ''' <summary>
        ''' Gets or sets the filename
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(ByVal value As String)
                _fileName = value
                ' Each setter marks the importer as not saved. The getters of the list properties
                ' return the live lists, so adding to Warnings or status through them does not
                ' change this flag.
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the file date
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property FileDate As DateTime
            Get
                Return _fileDate
            End Get
            Set(ByVal value As DateTime)
                _fileDate = value
                _notSaved = True
            End Set
        End Property


        ''' <summary>
        ''' Gets or sets the warnings
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Warnings As List(Of String)
            Get
                Return _warnings
            End Get
            Set(ByVal value As List(Of String))
                _warnings = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the status
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property status As List(Of String)
            Get
                Return _status
            End Get
            Set(ByVal value As List(Of String))
                _status = value
                _notSaved = True
            End Set
        End Property


        ''' <summary>
        ''' Exposes the individual regions for the purpose of displaying in the artwork layout regions dialog
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Regions As List(Of Polygon2d)
            Get
                Return _regions
            End Get
            Set(ByVal value As List(Of Polygon2d))
                _regions = value
                _notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Exposes the region name list for the purpose of displaying the names of individual regions
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RegionNames As List(Of String)
            Get
                Return _regionNames
            End Get
            Set(ByVal value As List(Of String))
                _regionNames = value
                _notSaved = True
            End Set
        End Property

#End Region
        ''' <summary>
        ''' Worker-side entry point: unpacks the archive into Temp_Unzipped_GSI under the temp path,
        ''' loads its XML and runs the step sequence for the analysis ID that the caller normally
        ''' obtained from ReadAnalysis.
        ''' </summary>
        Public Sub Read(ByVal filename As String, ByVal analysisID As Integer, ByVal bgw As BackgroundWorker)
            _fileName = filename
            _bgw = bgw

            ' The folder is removed first so files left by an earlier archive cannot be picked by
            ' the XML search below. ReadAnalysis uses the same folder, so the two must not run at
            ' the same time.
            If Directory.Exists(Path.GetTempPath + "Temp_Unzipped_GSI") Then
                Directory.Delete(Path.GetTempPath + "Temp_Unzipped_GSI", True)
            End If

            Using zip As ZipFile = New ZipFile(filename)
                ExtractEntriesWithinFolder(zip, Path.GetTempPath + "Temp_Unzipped_GSI")
            End Using
            Dim xmlpath As String = ""
            ' Only the folder's top level is searched. When several .xml files exist, the last one
            ' returned by GetFiles wins, and ToUpper makes the extension test case-insensitive, so
            ' .Xml also matches.
            For Each x As String In Directory.GetFiles(Path.GetTempPath + "Temp_Unzipped_GSI")
                If Path.GetExtension(x).ToUpper = ".XML" Then
                    xmlpath = x

                End If
            Next
            If String.IsNullOrEmpty(xmlpath) Then
                Throw New ArgumentException(filename + " does not contain an .XML file")
            End If

            'Release memory associated with any prior read operations.
            _regions.Clear()
            ' Warnings and status are emptied so that they describe only this read; every later
            ' step appends to these lists rather than replacing them.
            _warnings.Clear()
            _status.Clear()

            'Load and XML document.
            Dim xDoc As XmlDocument = New XmlDocument
            ' Load throws on malformed XML; no ImportComplete event has been raised at this point,
            ' so the caller sees only the exception.
            xDoc.Load(xmlpath)

            'Perform the read sequence
            Read(xDoc, analysisID)
        End Sub

        ''' <summary>
        ''' Shared pre-pass used to choose an analysis: returns a map from analysis ID to display
        ''' name and fills units and timeUnit from the file. It repeats the unpacking that Read
        ''' does, and Read then deletes and re-extracts the same folder.
        ''' </summary>
        Public Shared Function ReadAnalysis(ByVal filename As String, ByRef units As SVSFEModels.GeneralDEF.UNIT_TYPE, ByRef timeUnit As String) As Dictionary(Of Integer, String)
            Dim returnList As New Dictionary(Of Integer, String)

            If Directory.Exists(Path.GetTempPath + "Temp_Unzipped_GSI") Then
                Directory.Delete(Path.GetTempPath + "Temp_Unzipped_GSI", True)
            End If

            Using zip As ZipFile = New ZipFile(filename)
                ExtractEntriesWithinFolder(zip, Path.GetTempPath + "Temp_Unzipped_GSI")
            End Using
            Dim xmlpath As String = ""
            For Each x As String In Directory.GetFiles(Path.GetTempPath + "Temp_Unzipped_GSI")
                If Path.GetExtension(x).ToUpper = ".XML" Then
                    xmlpath = x

                End If
            Next
            If String.IsNullOrEmpty(xmlpath) Then
                Throw New ArgumentException(filename + " does not contain an .XML file")
            End If

            Dim xDoc As XmlDocument = New XmlDocument
            xDoc.Load(xmlpath)

            Dim xAnalysisList As XmlNodeList = xDoc.DocumentElement.SelectNodes("/GSIData/Analyses/Analysis")

            Dim fileInfo As XmlNode = xDoc.SelectSingleNode(FileVersionPath)
            Dim engunits As XmlNode = xDoc.SelectSingleNode(UnitsInfoPath)
            ' The major version is the text before the first dot, e.g. FileVersion "9.1" gives 9.
            ' A missing FileInfo element or FileVersion attribute makes this line throw.
            Dim fileVersion As Integer = CInt(fileInfo.Attributes("FileVersion").Value.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)(0))

            ' Version 9 or later defaults to metric and older files default to imperial; the
            ' attributes read below can override both defaults, and the time unit starts as
            ' seconds.
            units = If(fileVersion >= 9, GeneralDEF.UNIT_TYPE.METRIC, GeneralDEF.UNIT_TYPE.IMPERIAL)
            timeUnit = "s"

            If Not engunits Is Nothing Then
                ' Attributes are visited in document order and a later one overrides an earlier
                ' one, so Units="M" followed by UnitSystem="Imperial" ends as imperial. An
                ' unrecognized TimeUnits text leaves the previous time unit in place.
                For i As Integer = 0 To engunits.Attributes.Count - 1
                    If engunits.Attributes(i).Name = "Units" AndAlso engunits.Attributes(i).Value <> "" Then
                        If engunits.Attributes(i).Value.ToUpper = "M" Then units = GeneralDEF.UNIT_TYPE.METRIC
                    End If
                    If engunits.Attributes(i).Name = "UnitSystem" AndAlso engunits.Attributes(i).Value <> "" Then
                        If engunits.Attributes(i).Value.ToUpper.StartsWith("I") Then units = GeneralDEF.UNIT_TYPE.IMPERIAL
                    End If
                    If engunits.Attributes(i).Name = "TimeUnits" AndAlso engunits.Attributes(i).Value <> "" Then
                        Select Case engunits.Attributes(i).Value.ToUpper
                            Case "SECONDS", "SECOND" : timeUnit = "s"
                            Case "MINUTES", "MINUTE" : timeUnit = "min"
                            Case "HOURS", "HOUR" : timeUnit = "hr"
                            Case "DAYS", "DAY" : timeUnit = "day"
                            Case "YEARS", "YEAR" : timeUnit = "yr"
                        End Select
                    End If
                Next
            End If

            ' Two independent checks run for each analysis. The first matches a name and kind
            ' pair: the slope pair is stored under the fixed key 1 with the archive's file name,
            ' and the other known pairs only show a warning. The second looks at kind alone: the
            ' slope kind stores the analysis's own ID element with its Name, while the other kinds
            ' again only warn. ContainsKey keeps the first entry for each key.
            For i As Integer = 0 To xAnalysisList.Count - 1
                Dim xAnalysis As XmlNode = xAnalysisList.Item(i)
                ' Name and Kind must both be present as child elements; if either is missing,
                ' InnerText is read from Nothing and throws.
                Dim name As String = xAnalysis("Name").InnerText
                Dim kind As String = xAnalysis("Kind").InnerText
                If name = "SLOPE/W" AndAlso kind = "SLOPE" Then 'default
                    Dim id As Integer = 1
                    If Not returnList.ContainsKey(id) Then returnList.Add(id, Path.GetFileNameWithoutExtension(filename))
                ElseIf name = "SEEP/W" AndAlso kind = "SEEP" Then
                    ' IssueNotSupportedMessage shows a modal box, so each unsupported analysis
                    ' stops this loop until the user dismisses the box.
                    IssueNotSupportedMessage(name)
                ElseIf name = "SIGMA/W" AndAlso kind = "SIGMA" Then
                    IssueNotSupportedMessage(name)
                ElseIf name = "QUAKE/W" AndAlso kind = "QUAKE" Then
                    IssueNotSupportedMessage(name)
                ElseIf name = "TEMP/W" AndAlso kind = "TEMP" Then
                    IssueNotSupportedMessage(name)
                ElseIf name = "CTRAN/W" AndAlso kind = "CTRAN" Then
                    IssueNotSupportedMessage(name)
                ElseIf name = "AIR/W" AndAlso kind = "AIR" Then
                    IssueNotSupportedMessage(name)
                End If
                If kind = "SLOPE/W" Then
                    ' The ID element must hold plain digits for Integer.Parse. An ID of 1 shares
                    ' its key with the pair branch above, and whichever entry was added first is
                    ' the one kept.
                    Dim id As Integer = Integer.Parse(xAnalysis("ID").InnerText)
                    If Not returnList.ContainsKey(id) Then returnList.Add(id, name)
                ElseIf kind = "SEEP/W" Then
                    IssueNotSupportedMessage(kind)
                ElseIf kind = "Sigma/W" Then
                    IssueNotSupportedMessage(kind)
                ElseIf kind = "Quake/W" Then
                    IssueNotSupportedMessage(kind)
                ElseIf kind = "Temp/W" Then
                    IssueNotSupportedMessage(kind)
                ElseIf kind = "CTRAN/W" Then
                    IssueNotSupportedMessage(kind)
                ElseIf kind = "Air/W" Then
                    IssueNotSupportedMessage(kind)
                End If
            Next

            Return returnList
        End Function

        ''' <summary>
        ''' Resolves each entry's destination against the target folder and throws
        ''' InvalidDataException at the first entry that would land outside it; entries checked
        ''' before that one have already been extracted. The base path ends with a separator so that
        ''' a sibling folder whose name only starts the same way, such as Temp_Unzipped_GSI2, fails
        ''' the StartsWith test.
        ''' </summary>
        Private Shared Sub ExtractEntriesWithinFolder(ByVal zip As ZipFile, ByVal targetFolder As String)
            Dim baseFull As String = Path.GetFullPath(targetFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            For Each entry As ZipEntry In zip
                Dim destination As String = Path.GetFullPath(Path.Combine(baseFull, entry.FileName))
                If Not destination.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidDataException("Archive entry " & entry.FileName & " lies outside the extraction folder")
                End If
                entry.Extract(targetFolder)
            Next
        End Sub

        ''' <summary>
        ''' Modal warning box that ReadAnalysis shows once for each analysis kind that has no import
        ''' path.
        ''' </summary>
        Private Shared Sub IssueNotSupportedMessage(ByVal kind As String)
            MessageBox.Show(kind & " import not supported; skipping that part of the analysis", _
                            "GSI File Import Error", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
        End Sub

        ''' <summary>
        ''' The process of reading the GSI file is broken into a sequence of steps. 
        ''' </summary>
        ''' <param name="xDoc">The XML file to import</param>
        ''' <param name="analysisID">analysis key</param>
        ''' <remarks>
        ''' Each step represents the process of reading in one data type from the file. After each step the background worker reports the number of the completed step.
        ''' </remarks>
        Private Sub Read(ByVal xDoc As XmlDocument, ByVal analysisID As Integer)
            ' Runs the numbered steps in order, reporting progress between them. Steps 0, 1 and 3
            ' raise ImportComplete(False) and then rethrow any exception. Step 2 shows its error
            ' and continues. From step 4 on there is no Try, so an exception there leaves Read
            ' without any ImportComplete event. _curRegion holds the region being built in step 1.
            Dim _curRegion As OneRegion = Nothing
            ' Separators for region point lists. Split treats each character on its own, so
            ' "1,2,3" yields 1, 2 and 3, while "1, 2" yields an empty element between them that
            ' Integer.Parse rejects.
            Dim words() As Char = ", ".ToCharArray()
            ' Stays 0 unless step 0 finds the requested analysis and reads a FileVersion
            ' attribute; at 0, every later version test picks the older XML layout.
            Dim fileVersion As Integer = 0
            Dim root As XmlElement = xDoc.DocumentElement

            If Not _bgw Is Nothing Then _bgw.ReportProgress(1)
            ' An exception in this block raises ImportComplete with False and leaves Read, so the
            ' later steps do not run.
            Try
                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Step 0: Read the Model Run Settings
                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                Dim xAnalysisList As XmlNodeList = root.SelectNodes("/GSIData/Analyses/Analysis")

                Dim fileInfo As XmlNode = root.SelectSingleNode(FileVersionPath)

                For idx As Integer = 0 To xAnalysisList.Count - 1
                    Dim xAnalysis As XmlNode = xAnalysisList.Item(idx)

                    ' An analysis without an ID element counts as ID 1, which is the same fixed
                    ' key that ReadAnalysis uses for the named slope pair.
                    Dim modelnum As Integer = If(xAnalysis("ID") IsNot Nothing, Integer.Parse(xAnalysis("ID").InnerText), 1)
                    If modelnum <> analysisID Then
                        Continue For
                    End If
                    ' Both a major and a minor part are required: a FileVersion such as "9" with
                    ' no dot makes versionArray(1) throw, which the Catch turns into
                    ' ImportComplete(False) and a rethrow. The full string is kept in Keywords
                    ' with a GSI_ prefix, e.g. GSI_9.1.
                    If fileInfo.Attributes("FileVersion") IsNot Nothing Then
                        Dim fileVersionString As String = fileInfo.Attributes("FileVersion").Value
                        _dataSrc.GlobalModelSettings.ModelSettings.Keywords = "GSI_" & fileVersionString

                        Dim versionArray() As String = fileVersionString.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)
                        fileVersion = CInt(versionArray(0))
                        Dim fileMinorVersion As Integer = CInt(versionArray(1))

                        Warnings.Add("Detected file version " & fileVersionString)
                        ' The detected version is recorded whenever the attribute exists, and only
                        ' major versions 8 and 9 avoid the extra warning.
                        If fileVersion < 8 OrElse fileVersion > 9 Then
                            Warnings.Add("Models not saved in file version 8 or 9 may not behave as expected")
                        End If
                    End If
                    ' Files above version 6 name the model after the analysis's Name element.
                    ' Older files, and files where no version was read, fall back to the archive's
                    ' file name without its extension.
                    If fileVersion > 6 Then
                        Dim modelID As String = xAnalysisList.Item(idx).SelectSingleNode("Name").InnerText
                        _dataSrc.ModelID = modelID
                    Else
                        _dataSrc.ModelID = Path.GetFileNameWithoutExtension(_fileName)
                    End If

                    If fileInfo.Attributes("Comments") IsNot Nothing Then
                        Dim Comments = fileInfo.Attributes("Comments").Value
                        _dataSrc.GlobalModelSettings.ModelSettings.Description = Comments
                    End If

                    If fileInfo.Attributes("Author") IsNot Nothing Then
                        Dim Author = fileInfo.Attributes("Author").Value
                        _dataSrc.GlobalModelSettings.ModelSettings.Author = Author
                    End If

                    If fileInfo.Attributes("Date") IsNot Nothing Then
                        Dim fileDate As String = fileInfo.Attributes("Date").Value
                        ' A day-first exact format is tried with the invariant culture, then a
                        ' general parse in the current culture, and finally the current time is
                        ' used. Whichever succeeds lands in CreationDate through the ByRef
                        ' argument and is then copied to the settings' createDate and to
                        ' _fileDate.
                        If Not DateTime.TryParseExact(fileDate, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, _dataSrc.CreationDate) Then
                            If Not DateTime.TryParse(fileDate, _dataSrc.CreationDate) Then
                                _dataSrc.CreationDate = DateTime.Now
                            End If
                        End If

                        _dataSrc.GlobalModelSettings.ModelSettings.createDate = _dataSrc.CreationDate
                        _fileDate = _dataSrc.CreationDate
                    End If


                    ' SlipDirection is the older location of this setting; for version 9 items
                    ' that carry DirectionOfSlip, step 4 overwrites it. Any text other than
                    ' RightToLeft counts as left to right.
                    If Not xAnalysisList.Item(idx).SelectSingleNode("SlipDirection") Is Nothing Then
                        If xAnalysisList.Item(idx).SelectSingleNode("SlipDirection").InnerText = "RightToLeft" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left
                        Else
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right
                        End If
                    End If

                    ' Each recognized method name sets its own flag in blnAnalysisMethodSelected.
                    ' Flags already set in the target model are not cleared, and an unknown method
                    ' text selects nothing. For Spencer, a Lambda element only adds a warning,
                    ' because lambda values are not carried over.
                    If Not xAnalysisList.Item(idx).SelectSingleNode("Method") Is Nothing Then
                        Dim analysisType = xAnalysisList.Item(idx).SelectSingleNode("Method").InnerText
                        If analysisType = "Spencer" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Spencer) = True

                            If Not xAnalysisList.Item(idx).SelectSingleNode("Lambda") Is Nothing Then
                                Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Lambda values settings", Nothing, Nothing, Nothing, Nothing))
                            End If

                        ElseIf analysisType = "Morgenstern-Price" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.MP) = True

                        ElseIf analysisType = "Bishop" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Bishop) = True

                        ElseIf analysisType = "Corps of Engineers #1" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.CorpsEngOne) = True

                        ElseIf analysisType = "Corps of Engineers #2" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.CorpsEngTwo) = True

                        ElseIf analysisType = "Janbu" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Janbu) = True

                        ElseIf analysisType = "Lowe-Karafiath" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.LK) = True

                        ElseIf analysisType = "Janbu Generalized" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.JanbuGen) = True

                        ElseIf analysisType = "Sarma" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Sarma) = True

                        ElseIf analysisType = "Ordinary" Then
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX.Ordinay) = True
                        End If
                    End If

                    If Not xAnalysisList.Item(idx).SelectSingleNode("NumSlices") Is Nothing Then
                        Dim numSlices = xAnalysisList.Item(idx).SelectSingleNode("NumSlices").InnerText
                        ' CInt accepts decimal text and rounds to the nearest integer with ties to
                        ' even, so "30.5" becomes 30. For version 9 files, step 4 may overwrite
                        ' this value from NumberOfSlicesPerSlip.
                        _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.NumberOfSlices = CInt(numSlices)
                    End If

                    ' Optimization, probabilistic and sampling settings have no target here, so
                    ' finding any of them only adds a warning.
                    If Not xAnalysisList.Item(idx).SelectSingleNode("OptimizeCriticalLocation") Is Nothing Then
                        'Not supported for release 5
                        Warnings.Add("Optimize feature settings")
                    End If

                    If Not xAnalysisList.Item(idx).SelectSingleNode("ProbabilisticModifiers") Is Nothing Then
                        'Not valid for release 5
                        Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Probability and sensitivity settings", Nothing, Nothing, Nothing, Nothing))
                    End If

                    If Not xAnalysisList.Item(idx).SelectSingleNode("SampleSettings") Is Nothing Then
                        'Not valid for release 5
                        Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Probability and sensitivity settings", Nothing, Nothing, Nothing, Nothing))
                    End If

                Next

                ' Added once the loop ends, whether or not any analysis matched analysisID.
                status.Add("Model Settings...done")
            Catch
                RaiseEvent ImportComplete(False)
                Throw
            End Try

            If Not _bgw Is Nothing Then _bgw.ReportProgress(2)

            Try
                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Step 1: Read the geometry
                ''''''''''''''''''''''''''''''''''''''''''''''''''''

                Dim xAllPoints As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/Geometries/Geometry/Points/Point"), root.SelectNodes("/GSIData/GeometryItems/Points/Point"))
                ' Version 9 files nest points and regions under Geometries/Geometry. If a file
                ' holds several Geometry elements, the XPath merges all their points and regions
                ' into single lists.
                Dim xRegions As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/Geometries/Geometry/Regions/Region"), root.SelectNodes("/GSIData/GeometryItems/Regions/Region"))

                Dim xCoordinatesUnit As XmlNodeList = root.SelectNodes(UnitsInfoPath)

                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Create a dictionary of points in the xy from the
                'engineering to user units
                Dim gsiPointDictionary As New Dictionary(Of Integer, CalroTec.Geometry.Vector2d)

                ' Points without an X attribute are skipped, and a repeated point ID throws
                ' ArgumentException. Coordinates are parsed with the invariant culture.
                For i As Integer = 0 To xAllPoints.Count - 1
                    Dim xPoint As XmlNode = xAllPoints.Item(i)
                    Dim xCoordinate As XmlAttribute = xPoint.Attributes("X")
                    ' The ID is parsed before the X check, so a point that lacks an ID throws even
                    ' when it would be skipped; a point that has X must also have Y.
                    Dim index As Integer = Integer.Parse(xPoint.Attributes("ID").Value)
                    If Not xCoordinate Is Nothing Then
                        Dim x As Double = Double.Parse(xPoint.Attributes("X").Value, CultureInfo.InvariantCulture)
                        Dim y As Double = Double.Parse(xPoint.Attributes("Y").Value, CultureInfo.InvariantCulture)
                        gsiPointDictionary.Add(index, New CalroTec.Geometry.Vector2d(x, y))
                    End If
                Next

                ' Regions are numbered by their position in the file, not by any ID inside it. The
                ' first region reuses entry 0 of RegionInfoList, which must already exist. Each
                ' later region is a new OneRegion with RegionID idx+1 that is appended once its
                ' polygon is built. Step 2 relies on this order when it maps file region ID k to
                ' list index k-1.
                For idx As Integer = 0 To xRegions.Count - 1
                    If idx = 0 Then
                        _curRegion = _dataSrc.RegionInfoList(0) 'You must def region 1
                    Else
                        _curRegion = New OneRegion

                        _curRegion.RegionID = 1 + idx 'starts from 2
                    End If

                    ' The name follows position, e.g. the third region becomes "GSI 3"; this
                    ' replaces whatever name the default region already had.
                    _curRegion.RegionName = "GSI" & Space(1) & CStr(idx + 1)
                    Dim xRegion As XmlNode = xRegions.Item(idx)
                    ' PointIDs is preferred and Points is the fallback; a region with neither
                    ' element throws a NullReferenceException, which the Catch below turns into a
                    ' failed import.
                    Dim region = If(Not xRegion("PointIDs") Is Nothing, xRegion("PointIDs").InnerText, xRegion("Points").InnerText).Split(words)
                    ' The query is evaluated lazily while the For Each below walks it, so a
                    ' malformed ID only throws during that loop.
                    Dim points = From textElem In region Select Integer.Parse(textElem)

                    Dim _onePolygon As OneRegionPolygon = New OneRegionPolygon(_dataSrc)

                    For Each id As Integer In points
                        ' Every referenced point must have been stored above. A point skipped for
                        ' lacking X, or an unknown ID, makes this lookup throw
                        ' KeyNotFoundException.
                        Dim worldCoor As CalroTec.Geometry.Vector2d = gsiPointDictionary(id)
                        _onePolygon.AppendPoint(_dataSrc, worldCoor.X, worldCoor.Y)
                    Next

                    ' Each region gets exactly one polygon, built from its point IDs in file
                    ' order.
                    _curRegion.PolygonList.Add(_onePolygon)

                    If idx > 0 Then '0 is always used for the default region
                        _dataSrc.RegionInfoList.Add(_curRegion)
                    End If
                Next
                status.Add("Geometry...done")
            Catch
                RaiseEvent ImportComplete(False)
                Throw
            End Try

            If Not _bgw Is Nothing Then _bgw.ReportProgress(3)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 2: Read in materials
            ''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim soilExtractor As GSISoilExtractor = New GSISoilExtractor(xDoc)
            Dim errMsgList As New List(Of String)

            ' Here the gsiSoilList object is really what we want to use ultimately.  The mapping to the SVSoil object is done afterwards.
            Dim gsiSoilList As List(Of GSISoil) = soilExtractor.ExtractToGSISoils(errMsgList)
            ' The extractor runs outside any Try, so an exception from it leaves Read without
            ' raising ImportComplete. Problems it reports through errMsgList become warnings
            ' instead. gsiSoilList is the list that later steps search by soil ID.
            _warnings.AddRange(errMsgList)

            Try
                Dim xContexts As XmlNodeList = root.SelectNodes("/GSIData/Contexts/Context")

                ' The GSI unit system must match the target model's unit type; a time unit
                ' mismatch is ignored only when the running software is EVNERA. On a mismatch the
                ' temp folder is removed and Read returns at once, so no later step runs and
                ' "Conversion complete" is not added.
                If soilExtractor.IsUnitMetric <> (_dataSrc.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.METRIC) OrElse _
                       (soilExtractor.IsTimeUnitMatch(_dataSrc.GlobalModelSettings.UnitS.time) = False AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA) Then
                    MessageBox.Show("GSI Model Unit type is different from the current model. Can not import!", _
                                    "Units Match Warning", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Warning)
                    'Delete file
                    If Directory.Exists(String.Concat(Path.GetTempPath, "\Temp_Unzipped_GSI")) Then
                        Directory.Delete(String.Concat(Path.GetTempPath, "\Temp_Unzipped_GSI"), True)
                    End If
                    RaiseEvent ImportComplete(False)
                    Return
                End If

                'Map GSI soils (factor added, some are modified) to SVSoils
                Dim gsiMatcher As New GSISoilMatcher(gsiSoilList, _dataSrc)
                ' Matching runs before the region assignments below, which look up each soil's
                ' material index by name in _dataSrc.
                gsiMatcher.MatchGSISoilsTOSVSoils()

                ' Maps a file region ID to the soil ID it uses. It is declared once, outside the
                ' context loop, so pairs collect across every context of this analysis. A key seen
                ' twice makes Add throw ArgumentException, and the Catch below reports that in a
                ' message box.
                Dim gsiWaterInfo As New Dictionary(Of Integer, Integer)
                For idx As Integer = 0 To xContexts.Count - 1
                    Dim xContext As XmlNode = xContexts.Item(idx)
                    ' Contexts of other analyses are skipped. A matching context that is not
                    ' marked IsDefined adds no pairs but still reapplies the pairs collected so
                    ' far.
                    If Integer.Parse(xContext("AnalysisID").InnerText) = analysisID Then
                        If xContext("IsDefined").InnerText = "true" Then

                            analysisID = Integer.Parse(xContext("AnalysisID").InnerText)


                            'Can be empty, check for null.
                            If xContext("RegionUsesMaterials") IsNot Nothing Then
                                For Each xRegionUsesMat As XmlElement In xContext("RegionUsesMaterials")
                                    Dim key As Integer = Integer.Parse(xRegionUsesMat.Attributes("ID").Value)
                                    Dim val As Integer = Integer.Parse(xRegionUsesMat.Attributes("UsesID").Value)
                                    gsiWaterInfo.Add(key, val)
                                Next
                            End If

                            If xContext("GeometryUsesMaterials") IsNot Nothing Then
                                For Each xGeoUsesMat As XmlElement In xContext("GeometryUsesMaterials")
                                    Dim key As Integer
                                    Dim val As Integer

                                    Dim elemenID As String = xGeoUsesMat.Attributes("ID").Value
                                    ' GeometryUsesMaterials IDs may carry a prefix, e.g.
                                    ' "Regions-4" gives region 4. The soil comes from Entry when
                                    ' that attribute is present and from UsesID otherwise.
                                    If elemenID.StartsWith("Regions-") Then
                                        key = Integer.Parse(elemenID.Substring("Regions-".Length))
                                    Else
                                        key = Integer.Parse(elemenID)
                                    End If

                                    If Not xGeoUsesMat.Attributes("Entry") Is Nothing Then
                                        val = Integer.Parse(xGeoUsesMat.Attributes("Entry").Value)
                                    Else
                                        val = Integer.Parse(xGeoUsesMat.Attributes("UsesID").Value)
                                    End If
                                    gsiWaterInfo.Add(key, val)
                                Next
                            End If
                        End If

                        ' For each region, the first soil in gsiSoilList whose ID equals the used
                        ' soil ID sets the region's RegionSoilIndex. pair.Key - 1 is the list
                        ' index, so region ID 3 lands on the third region read in step 1, and an
                        ' ID beyond the list throws and ends this step through the Catch.
                        For Each pair As KeyValuePair(Of Integer, Integer) In gsiWaterInfo
                            For Each gsiSoil As GSISoil In gsiSoilList
                                'Find the free soil that matches this property
                                If gsiSoil.ID = pair.Value Then
                                    ' Set the material index of the region
                                    Dim mName As String = gsiSoil.Name
                                    Dim mtlId As Integer = _dataSrc.GetMaterialIndex(mName)
                                    CType(_dataSrc.RegionInfoList(pair.Key - 1), OneRegion).RegionSoilIndex = mtlId
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                Next

                ' With no context at all, the material comes from each region's own Material
                ' element, keyed by that region's ID element, and is applied in the same way as
                ' above.
                If xContexts.Count = 0 Then  'no gsi context, read from geometry instead
                    Dim xRegions As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/Geometries/Geometry/Regions/Region"), root.SelectNodes("/GSIData/GeometryItems/Regions/Region"))

                    For regioncnt As Integer = 0 To xRegions.Count - 1
                        Dim xRegion As XmlNode = xRegions.Item(regioncnt)

                        Dim regionID As Integer = Integer.Parse(xRegion("ID").InnerText)
                        Dim propertyID As Integer = Integer.Parse(xRegion("Material").InnerText)

                        gsiWaterInfo.Add(regionID, propertyID)
                    Next

                    For Each pair As KeyValuePair(Of Integer, Integer) In gsiWaterInfo
                        For Each gsiSoil As GSISoil In gsiSoilList
                            'Find the free soil that matches this property
                            If gsiSoil.ID = pair.Value Then
                                ' Set the material index of the region
                                Dim mName As String = gsiSoil.Name
                                Dim mtlId As Integer = _dataSrc.GetMaterialIndex(mName)
                                CType(_dataSrc.RegionInfoList(pair.Key - 1), OneRegion).RegionSoilIndex = mtlId
                                Exit For
                            End If
                        Next
                    Next
                End If
                status.Add("Materials...done")
            Catch e As Exception
                MessageBox.Show(e.ToString(), _
                                "Soil Extraction Error", _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
            End Try

            If Not _bgw Is Nothing Then _bgw.ReportProgress(4)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 3: Read the Pore Water materials
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            Try
                ' Version 9 files keep the per-analysis items under StabilityItems and older files
                ' under SlopeItems; steps 4 to 8 repeat this same choice.
                Dim xStabilityItems As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/StabilityItems/StabilityItem"), root.SelectNodes("/GSIData/SlopeItems/SlopeItem"))
                Dim xAnalysisList As XmlNodeList = root.SelectNodes("/GSIData/Analyses/Analysis")
                Dim engunits As XmlNodeList = root.SelectNodes(UnitsInfoPath)

                For idx As Integer = 0 To xStabilityItems.Count - 1

                    Dim xStabilityItem As XmlNode = xStabilityItems.Item(idx)

                    Dim key As Integer = Integer.Parse(xStabilityItem("AnalysisID").InnerText)
                    If key <> analysisID Then
                        Continue For
                    End If

                    ' Entry must exist on every matching item; only a missing PiezometricLines
                    ' element is treated as having nothing to import.
                    If xStabilityItem("Entry")("PiezometricLines") Is Nothing Then
                        'No piezo lines
                        Continue For
                    End If

                    ' Line points refer to the item's own numbered DataPoints, not to the geometry
                    ' points from step 1.
                    Dim gsipointDictionary As Dictionary(Of Integer, Vector2d) = ReadAllDataPoints(xStabilityItem("Entry")("DataPoints"))

                    Dim gsiWaterInfo As New Dictionary(Of Integer, Integer)
                    Dim piezoLineCount As Integer = 0
                    For Each xplCoordList As XmlElement In xStabilityItem("Entry")("PiezometricLines")
                        piezoLineCount += 1
                    Next
                    Dim pLineType As Integer = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE
                    ' A single line becomes a water table and two or more become piezometric
                    ' lines; the type is chosen once and applies to every line of this item. An
                    ' empty PiezometricLines element counts as zero lines and still takes the
                    ' water-table branch with its warning.
                    If piezoLineCount < 2 Then
                        pLineType = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE
                        Warnings.Add("Piezometric line detected. It has been converted into a water table.")
                    Else
                        Warnings.Add("Multiple piezometric lines detected. User must convert any daylighting piezometric line into a water table within Slope Stability.")
                    End If

                    For Each xplCoordList As XmlElement In xStabilityItem("Entry")("PiezometricLines")
                        Dim curPFeature As New OneFeature(_objSYMENIAModel, pLineType)
                        Dim polyline As New Polygon2d

                        ' Each child of the line's DataPoints holds a point number; a number
                        ' missing from the item's data points throws KeyNotFoundException.
                        For Each xpID As XmlElement In xplCoordList("DataPoints")
                            Dim ptID As Integer = CInt(xpID.InnerText)
                            Dim pt As Vector2d = gsipointDictionary.Item(ptID)
                            polyline.Add(New Vector2d(pt.X, pt.Y))
                        Next

                        curPFeature.AddOnePolyline(polyline.Count, polyline) 'polyline object has also been updated

                        If piezoLineCount < 2 Then
                            _dataSrc.WaterTable2DInfoList.Add(curPFeature)
                        Else
                            _dataSrc.Piezoline2DInfoList.Add(curPFeature)
                        End If
                        ' The pore-water initial condition is set to water surfaces once per
                        ' imported line, and the same value is written each time.
                        _dataSrc.InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES
                    Next

                    ' Each MaterialUsesPiezs entry pairs a soil ID (the ID attribute) with the
                    ' line number it uses (the UsesID attribute).
                    For Each xPoreWaterProperties As XmlElement In xStabilityItem("Entry")("MaterialUsesPiezs")
                        Dim val As String = xPoreWaterProperties.Attributes("UsesID").Value
                        If val IsNot String.Empty Then
                            gsiWaterInfo.Add(Integer.Parse(xPoreWaterProperties.Attributes("ID").Value), Integer.Parse(val))
                        End If
                    Next

                    For Each pair As KeyValuePair(Of Integer, Integer) In gsiWaterInfo
                        For Each gsiSoil As GSISoil In gsiSoilList
                            'Find the free soil that matches this property
                            If pair.Key = gsiSoil.ID Then
                                ' Set the material index of the region
                                Dim mName As String = gsiSoil.Name
                                Dim mtlId As Integer = _dataSrc.GetMaterialIndex(mName)

                                For j As Integer = 0 To _dataSrc.RegionInfoList.Count - 1
                                    Dim rg As OneRegion = _dataSrc.RegionInfoList(j)
                                    If rg.RegionSoilIndex = mtlId Then
                                        If piezoLineCount < 2 Then
                                            rg.WaterPiezoNumber = 1
                                            rg.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE
                                        Else
                                            rg.WaterPiezoNumber = pair.Value
                                            rg.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    Next
                Next

                ''''''''''''''''''''''''''''''''''''''''''''''''''''
                'Find the pore pressure options in the analysis
                For idx As Integer = 0 To xAnalysisList.Count - 1
                    Dim xAnalysis As XmlNode = xAnalysisList.Item(idx)

                    ' Only the requested analysis is checked here. Its pore-pressure sources other
                    ' than piezometric lines, and any rapid drawdown, cannot be converted, so each
                    ' one found only adds a warning.
                    Dim modelnum As Integer = If(xAnalysis("ID") IsNot Nothing, Integer.Parse(xAnalysis("ID").InnerText), 1)
                    If modelnum <> analysisID Then
                        Continue For
                    End If

                    If Not xAnalysisList.Item(idx).SelectSingleNode("SlopePWPCondSource") Is Nothing Then
                        Dim porePressureCondSource = xAnalysisList.Item(idx).SelectSingleNode("SlopePWPCondSource").InnerText
                        If porePressureCondSource = "Bbar" Then
                            'PORE_PRESSURE_PARAM_BBAR 
                            Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "PWP B-bar condition settings", Nothing, Nothing, Nothing, Nothing))
                        ElseIf porePressureCondSource = "PiezoLineBbar" Then
                            'PORE_PRESSURE_PARAM_BBAR_
                            Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "PWP B-bar condition settings", Nothing, Nothing, Nothing, Nothing))
                        ElseIf porePressureCondSource = "Ru" Then
                            'PORE_PRESSURE_PARAM_RU
                            Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "PWP Ru condition settings", Nothing, Nothing, Nothing, Nothing))
                        ElseIf porePressureCondSource = "PiezoLineRu" Then
                            'PORE_PRESSURE_PARAM_RU_PIEZOLINE
                            Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "PWP Ru condition settings", Nothing, Nothing, Nothing, Nothing))
                        End If
                    End If

                    If Not xAnalysisList.Item(idx).SelectSingleNode("RapidDrawdown") Is Nothing Then
                        Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Rapid drawdown settings", Nothing, Nothing, Nothing, Nothing))
                    End If
                Next

                status.Add("Pore water settings...done")
            Catch
                RaiseEvent ImportComplete(False)
                Throw
            End Try

            If Not _bgw Is Nothing Then _bgw.ReportProgress(5)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 4: Slip Surface Definitions
            ''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim xSlopeItems As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/StabilityItems/StabilityItem"), root.SelectNodes("/GSIData/SlopeItems/SlopeItem"))
            ' Starts from the first analysis and switches to the one whose ID, defaulting to 1,
            ' equals analysisID. Older files read their slip-surface option from this element.
            Dim xAnalysis2 As XmlNode = root.SelectSingleNode("/GSIData/Analyses/Analysis")
            For Each xa As XmlNode In root.SelectNodes("/GSIData/Analyses/Analysis")
                If If(xa("ID") IsNot Nothing, Integer.Parse(xa("ID").InnerText), 1) = analysisID Then
                    xAnalysis2 = xa
                    Exit For
                End If
            Next

            ' The increments and limit point IDs are declared outside the item loop, so when an
            ' attribute is missing, the value from an earlier matching item, or 0, is used.
            Dim nIncrement_X As Integer
            Dim nIncrement_Y As Integer
            Dim nRadiusIncrement As Integer
            Dim nBlockIncrement_X As Integer
            Dim nBlockIncrement_Y As Integer
            Dim p1 As Integer
            Dim p2 As Integer
            Dim p3 As Integer
            Dim p4 As Integer

            For idx As Integer = 0 To xSlopeItems.Count - 1
                Dim xSlopeItem As XmlNode = xSlopeItems.Item(idx)
                Dim key As Integer = Integer.Parse(xSlopeItem("AnalysisID").InnerText)
                If key <> analysisID Then
                    Continue For
                End If
                'Create a slope grid in LanroRenModel.
                If _dataSrc.slpSlope2D.CenterRadiusGrid Is Nothing Then
                    ' The center/radius grid and its two sub-grids are created on demand so that
                    ' the GridAndRadius branch below can write corner coordinates straight into
                    ' them.
                    _dataSrc.slpSlope2D.CenterRadiusGrid = New SVSFEModels.EvneRa.Common.Slope_DEF.CenterRadiusSurfaceGrid
                    _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid = New SVSFEModels.EvneRa.Common.Slope_DEF.Grid
                    _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid = New SVSFEModels.EvneRa.Common.Slope_DEF.Grid
                End If

                ' For version 9 files, the direction and slice count read here overwrite the
                ' values from step 0. These chained lookups need Entry/SlipSurface on the item;
                ' without it they throw, and no Try guards this step.
                If fileVersion >= 9 AndAlso Not xSlopeItem("Entry")("SlipSurface")("DirectionOfSlip") Is Nothing Then
                    'DIRECTION_OF_SLIP
                    If xSlopeItem("Entry")("SlipSurface")("DirectionOfSlip").InnerText = "RightToLeft" Then
                        _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Right_To_Left
                    Else
                        _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right
                    End If
                End If

                If fileVersion >= 9 AndAlso Not xSlopeItem("Entry")("SlipSurface")("NumberOfSlicesPerSlip") Is Nothing Then
                    'NUMBER_OF_SLICES
                    Dim numSlices = xSlopeItem("Entry")("SlipSurface")("NumberOfSlicesPerSlip").InnerText
                    _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.NumberOfSlices = CInt(numSlices)
                End If

                ' The option text picks the search: GridAndRadius, Block or FullySpecified. When
                ' no option element exists, the item is read as an entry/exit range. An
                ' unrecognized text leaves the search settings unchanged.
                Dim fileVersionNodeElement As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("Option"), xAnalysis2("SlipSurfaceOption"))

                If Not fileVersionNodeElement Is Nothing Then
                    Select Case fileVersionNodeElement.InnerText
                        Case "GridAndRadius"
                            'SEARCH_METHOD_GRID
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.GridRadius

                            ' Define grid
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType = SVSFEModels.EvneRa.Common.Constant.SLIP_TYPE.Circular
                            ' Grid-and-radius searches are set to circular slips with composite
                            ' surfaces included.
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnCompositeIncluded = True

                            Dim ptTopLeft As New Vector2d
                            Dim ptBottomLeft As New Vector2d
                            Dim ptBottomRight As New Vector2d
                            Dim ptTopRight As New Vector2d

                            Dim rdTopLeft As New Vector2d
                            Dim rdBottomLeft As New Vector2d
                            Dim rdBottomRight As New Vector2d
                            Dim rdTopRight As New Vector2d

                            Dim defaultValue As New Vector2d(0, 0)

                            Dim dataPointDictionary As Dictionary(Of Integer, Vector2d) = ReadAllDataPoints(xSlopeItem("Entry")("DataPoints"))
                            Dim cGrid As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("Grid"), xSlopeItem("Entry")("SlipSurfaceGrid"))
                            ' Only three corners of the center grid come from the file. Each ID
                            ' not found among the item's data points falls back to the origin (0,
                            ' 0).
                            Dim pointIDtopLeft As Integer = Integer.Parse(cGrid.Attributes("PointUL").Value)
                            Dim pointIDBottomLeft As Integer = Integer.Parse(cGrid.Attributes("PointLL").Value)
                            Dim pointIDBottomRight As Integer = Integer.Parse(cGrid.Attributes("PointLR").Value)
                            If Not (cGrid.Attributes("NumXInc") Is Nothing) Then
                                nIncrement_X = Integer.Parse(cGrid.Attributes("NumXInc").Value)
                            End If
                            If Not (cGrid.Attributes("NumYInc") Is Nothing) Then
                                nIncrement_Y = Integer.Parse(cGrid.Attributes("NumYInc").Value)
                            End If

                            If dataPointDictionary.ContainsKey(pointIDtopLeft) Then
                                ptTopLeft = dataPointDictionary.Item(pointIDtopLeft)
                            Else
                                ptTopLeft = defaultValue
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopLeft.X = ptTopLeft.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopLeft.Y = ptTopLeft.Y

                            If dataPointDictionary.ContainsKey(pointIDBottomLeft) Then
                                ptBottomLeft = dataPointDictionary.Item(pointIDBottomLeft)
                            Else
                                ptBottomLeft = defaultValue
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomLeft.X = ptBottomLeft.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomLeft.Y = ptBottomLeft.Y

                            If dataPointDictionary.ContainsKey(pointIDBottomRight) Then
                                ptBottomRight = dataPointDictionary.Item(pointIDBottomRight)
                            Else
                                ptBottomRight = defaultValue
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomRight.X = ptBottomRight.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomRight.Y = ptBottomRight.Y

                            ' The fourth corner completes a parallelogram, TopRight = BottomRight
                            ' + (TopLeft - BottomLeft), rounded to 3 decimals. E.g. TopLeft (2,
                            ' 12), BottomLeft (2, 10) and BottomRight (8, 10) give TopRight (8,
                            ' 12).
                            Dim val As Double = _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomRight.X + (_dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopLeft.X - _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomLeft.X)
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopRight.X = Math.Round(val, 3)
                            val = _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomRight.Y + (_dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopLeft.Y - _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.BottomLeft.Y)
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopRight.Y = Math.Round(val, 3)
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.XIncreasement = nIncrement_X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.YIncreasement = nIncrement_Y

                            Dim rGrid As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("Radius"), xSlopeItem("Entry")("SlipSurfaceRadius"))
                            ' The radius grid reads all four corner IDs. A corner missing from the
                            ' data points borrows another corner in the fixed order of the chains
                            ' below; if the last fallback is also missing, the lookup throws
                            ' KeyNotFoundException.
                            pointIDtopLeft = Integer.Parse(rGrid.Attributes("PointUL").Value)
                            pointIDBottomLeft = Integer.Parse(rGrid.Attributes("PointLL").Value)
                            pointIDBottomRight = Integer.Parse(rGrid.Attributes("PointLR").Value)
                            Dim pointIDTopRight As Integer = Integer.Parse(rGrid.Attributes("PointUR").Value)
                            If Not (rGrid.Attributes("NumInc") Is Nothing) Then
                                nRadiusIncrement = Integer.Parse(rGrid.Attributes("NumInc").Value)
                            End If

                            If dataPointDictionary.ContainsKey(pointIDtopLeft) Then
                                rdTopLeft = dataPointDictionary.Item(pointIDtopLeft)
                            ElseIf dataPointDictionary.ContainsKey(pointIDBottomLeft) Then
                                rdTopLeft = dataPointDictionary.Item(pointIDBottomLeft)
                            ElseIf dataPointDictionary.ContainsKey(pointIDTopRight) Then
                                rdTopLeft = dataPointDictionary.Item(pointIDTopRight)
                            Else
                                rdTopLeft = dataPointDictionary.Item(pointIDBottomRight)
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopLeft.X = rdTopLeft.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopLeft.Y = rdTopLeft.Y

                            If dataPointDictionary.ContainsKey(pointIDBottomLeft) Then
                                rdBottomLeft = dataPointDictionary.Item(pointIDBottomLeft)
                            ElseIf dataPointDictionary.ContainsKey(pointIDtopLeft) Then
                                rdBottomLeft = dataPointDictionary.Item(pointIDtopLeft)
                            ElseIf dataPointDictionary.ContainsKey(pointIDBottomRight) Then
                                rdBottomLeft = dataPointDictionary.Item(pointIDBottomRight)
                            Else
                                rdBottomLeft = dataPointDictionary.Item(pointIDTopRight)
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomLeft.X = rdBottomLeft.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomLeft.Y = rdBottomLeft.Y

                            If dataPointDictionary.ContainsKey(pointIDBottomRight) Then
                                rdBottomRight = dataPointDictionary.Item(pointIDBottomRight)
                            ElseIf dataPointDictionary.ContainsKey(pointIDTopRight) Then
                                rdBottomRight = dataPointDictionary.Item(pointIDTopRight)
                            ElseIf dataPointDictionary.ContainsKey(pointIDBottomLeft) Then
                                rdBottomRight = dataPointDictionary.Item(pointIDBottomLeft)
                            Else
                                rdBottomRight = dataPointDictionary.Item(pointIDtopLeft)
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomRight.X = rdBottomRight.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.BottomRight.Y = rdBottomRight.Y

                            If dataPointDictionary.ContainsKey(pointIDTopRight) Then
                                rdTopRight = dataPointDictionary.Item(pointIDTopRight)
                            ElseIf dataPointDictionary.ContainsKey(pointIDBottomRight) Then
                                rdTopRight = dataPointDictionary.Item(pointIDBottomRight)
                            ElseIf dataPointDictionary.ContainsKey(pointIDBottomLeft) Then
                                rdTopRight = dataPointDictionary.Item(pointIDBottomLeft)
                            Else
                                rdTopRight = dataPointDictionary.Item(pointIDtopLeft)
                            End If
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopRight.X = rdTopRight.X
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.TopRight.Y = rdTopRight.Y
                            ' The radius grid keeps its increment count in YIncreasement; NumInc
                            ' is optional and keeps the previous value when absent.
                            _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid.YIncreasement = nRadiusIncrement
                            With _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid
                                ' When the center grid's read corners coincide and all four radius
                                ' corners coincide, the grid describes a single circle, so the
                                ' search becomes fully specified. The radius is the distance from
                                ' the center to the radius point: center (10, 20) and radius point
                                ' (13, 16) give Sqrt(9 + 16) = 5.
                                If .TopLeft.X = .BottomLeft.X AndAlso .TopLeft.Y = .BottomLeft.Y AndAlso _
                                    .TopLeft.X = .BottomRight.X AndAlso .TopLeft.Y = .BottomRight.Y Then
                                    With _dataSrc.slpSlope2D.CenterRadiusGrid.RadiusGrid
                                        If .TopLeft.X = .BottomLeft.X AndAlso .TopLeft.Y = .BottomLeft.Y AndAlso _
                                            .TopLeft.X = .BottomRight.X AndAlso .TopLeft.Y = .BottomRight.Y AndAlso _
                                            .TopLeft.X = .TopRight.X AndAlso .TopLeft.Y = .TopRight.Y Then
                                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.FullySpecified

                                            Dim circularSurface As New SVSFEModels.EvneRa.Common.Slope_DEF.Circular_Surface
                                            circularSurface.CenterPoint.X = _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopLeft.X
                                            circularSurface.CenterPoint.Y = _dataSrc.slpSlope2D.CenterRadiusGrid.CenterGrid.TopLeft.Y
                                            circularSurface.Radius = Math.Sqrt((circularSurface.CenterPoint.X - .TopLeft.X) * (circularSurface.CenterPoint.X - .TopLeft.X) + (circularSurface.CenterPoint.Y - .TopLeft.Y) * (circularSurface.CenterPoint.Y - .TopLeft.Y))
                                            _dataSrc.slpSlope2D.CenterAndRadiusSlipSurfaceList = New List(Of SVSFEModels.EvneRa.Common.Slope_DEF.Circular_Surface)
                                            _dataSrc.slpSlope2D.CenterAndRadiusSlipSurfaceList.Add(circularSurface)

                                            ' The selected index is set to the list count, which
                                            ' is 1 for the single circle just added to a fresh
                                            ' list.
                                            _dataSrc.slpSlope2D.FullySpecifiedSelectedIndex_C = _dataSrc.slpSlope2D.CenterAndRadiusSlipSurfaceList.Count
                                        End If
                                    End With
                                End If
                            End With


                            ' XLeft, YLeft, XRight and YRight hold data point IDs, not
                            ' coordinates. Each ID that is found sets one of the four SlopeLimit
                            ' points, and an ID absent from the data points leaves that point
                            ' unchanged.
                            Dim xLimit As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("Limit"), xSlopeItem("Entry")("SlipSurfaceLimit"))
                            If xLimit IsNot Nothing AndAlso xLimit.Attributes("XLeft") IsNot Nothing Then
                                p1 = Integer.Parse(xLimit.Attributes("XLeft").Value)
                            End If
                            If xLimit IsNot Nothing AndAlso xLimit.Attributes("YLeft") IsNot Nothing Then
                                p2 = Integer.Parse(xLimit.Attributes("YLeft").Value)
                            End If
                            If xLimit IsNot Nothing AndAlso xLimit.Attributes("XRight") IsNot Nothing Then
                                p3 = Integer.Parse(xLimit.Attributes("XRight").Value)
                            End If
                            If xLimit IsNot Nothing AndAlso xLimit.Attributes("YRight") IsNot Nothing Then
                                p4 = Integer.Parse(xLimit.Attributes("YRight").Value)
                            End If


                            If dataPointDictionary.ContainsKey(p1) Then
                                Dim firstPtL As Vector2d = dataPointDictionary.Item(p1)
                                _dataSrc.slpSlope2D.SlopeLimit.firstPtL.X = firstPtL.X
                                _dataSrc.slpSlope2D.SlopeLimit.firstPtL.Y = firstPtL.Y
                            End If

                            If dataPointDictionary.ContainsKey(p2) Then
                                Dim firstPtR As Vector2d = dataPointDictionary.Item(p2)
                                _dataSrc.slpSlope2D.SlopeLimit.firstPtR.X = firstPtR.X
                                _dataSrc.slpSlope2D.SlopeLimit.firstPtR.Y = firstPtR.Y
                            End If

                            If dataPointDictionary.ContainsKey(p3) Then
                                Dim secondPtL As Vector2d = dataPointDictionary.Item(p3)
                                _dataSrc.slpSlope2D.SlopeLimit.SecondPtL.X = secondPtL.X
                                _dataSrc.slpSlope2D.SlopeLimit.SecondPtL.Y = secondPtL.Y
                            End If

                            If dataPointDictionary.ContainsKey(p4) Then
                                Dim secondPtR As Vector2d = dataPointDictionary.Item(p4)
                                _dataSrc.slpSlope2D.SlopeLimit.SecondPtR.X = secondPtR.X
                                _dataSrc.slpSlope2D.SlopeLimit.SecondPtR.Y = secondPtR.Y
                            End If
                        Case "Block"

                            'SEARCH_METHOD_BLOCK
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.Block
                            ' Block searches use non-circular slips and replace any earlier
                            ' BlockSearch with a new one. That object is filled from the LeftGrid
                            ' and RightGrid children of the block element, and children with other
                            ' names are ignored.
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType = SVSFEModels.EvneRa.Common.Constant.SLIP_TYPE.NonCircular

                            Dim ptTopLeft As New Vector2d
                            Dim ptBottomLeft As New Vector2d
                            Dim ptBottomRight As New Vector2d
                            Dim ptUnused1 As New Vector2d
                            Dim ptUnused2 As New Vector2d
                            Dim ptUnused3 As New Vector2d
                            Dim ptUnused4 As New Vector2d
                            Dim ptUnused5 As New Vector2d
                            Dim ptUnused6 As New Vector2d
                            Dim ptUnused7 As New Vector2d
                            Dim ptTopRight As New Vector2d

                            Dim defaultValue As New Vector2d(0, 0)
                            Dim rdTopLeft As New Vector2d(0, 0)

                            Dim dataPointDictionary As Dictionary(Of Integer, Vector2d) = ReadAllDataPoints(xSlopeItem("Entry")("DataPoints"))
                            _dataSrc.slpSlope2D.BlockSearch = New SVSFEModels.EvneRa.Common.Slope_DEF.BlockSearch

                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            'BLOCK GRID
                            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                            Dim bGridPath As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("Block"), xSlopeItem("Entry")("SlipSurfaceBlock"))
                            ' The block element must exist for this option; if it is missing, the
                            ' For Each over Nothing throws and, with no Try here, Read ends
                            ' without an event.
                            For Each bGrid As XmlElement In bGridPath
                                Dim newGrid As New SVSFEModels.EvneRa.Common.Slope_DEF.BlockSearch_Block

                                Dim pointIDtopLeft As Integer = Integer.Parse(bGrid.Attributes("PointUL").Value)
                                Dim pointIDBottomLeft As Integer = Integer.Parse(bGrid.Attributes("PointLL").Value)
                                Dim pointIDBottomRight As Integer = Integer.Parse(bGrid.Attributes("PointLR").Value)
                                If Not (bGrid.Attributes("NumXInc") Is Nothing) Then
                                    nBlockIncrement_X = Integer.Parse(bGrid.Attributes("NumXInc").Value)
                                End If
                                If Not (bGrid.Attributes("NumYInc") Is Nothing) Then
                                    nBlockIncrement_Y = Integer.Parse(bGrid.Attributes("NumYInc").Value)
                                End If

                                If dataPointDictionary.ContainsKey(pointIDtopLeft) Then
                                    ptTopLeft = dataPointDictionary.Item(pointIDtopLeft)
                                Else
                                    ptTopLeft = defaultValue
                                End If
                                newGrid.TopLeft.X = ptTopLeft.X
                                newGrid.TopLeft.Y = ptTopLeft.Y

                                If dataPointDictionary.ContainsKey(pointIDBottomLeft) Then
                                    ptBottomLeft = dataPointDictionary.Item(pointIDBottomLeft)
                                Else
                                    ptBottomLeft = defaultValue
                                End If
                                newGrid.BottomLeft.X = ptBottomLeft.X
                                newGrid.BottomLeft.Y = ptBottomLeft.Y

                                If dataPointDictionary.ContainsKey(pointIDBottomRight) Then
                                    ptBottomRight = dataPointDictionary.Item(pointIDBottomRight)
                                Else
                                    ptBottomRight = defaultValue
                                End If
                                newGrid.BottomRight.X = ptBottomRight.X
                                newGrid.BottomRight.Y = ptBottomRight.Y

                                ' This is the same parallelogram completion as for the center
                                ' grid, but rounded to 9 decimals.
                                newGrid.TopRight.X = Math.Round((newGrid.BottomRight.X + (newGrid.TopLeft.X - newGrid.BottomLeft.X)), 9)
                                newGrid.TopRight.Y = Math.Round((newGrid.BottomRight.Y + (newGrid.TopLeft.Y - newGrid.BottomLeft.Y)), 9)
                                newGrid.nIncrement_X = nBlockIncrement_X
                                newGrid.nIncrement_Y = nBlockIncrement_Y

                                If bGrid.Name = "LeftGrid" Then
                                    ' The angles are parsed with the invariant culture.
                                    ' NumAngleDiv is optional; without it the new BlockSearch
                                    ' keeps its own value.
                                    _dataSrc.slpSlope2D.BlockSearch.AngleLeftStart = Double.Parse(bGrid.Attributes("Angle1").Value, CultureInfo.InvariantCulture)
                                    _dataSrc.slpSlope2D.BlockSearch.AngleLeftEnd = Double.Parse(bGrid.Attributes("Angle2").Value, CultureInfo.InvariantCulture)
                                    If Not (bGrid.Attributes("NumAngleDiv") Is Nothing) Then
                                        _dataSrc.slpSlope2D.BlockSearch.AngleNum_Left = Integer.Parse(bGrid.Attributes("NumAngleDiv").Value)
                                    End If
                                    ' The corners go into pVertex in the order TopLeft,
                                    ' BottomLeft, BottomRight, TopRight; only then is
                                    ' ValidateBlock called and the block added to blockList.
                                    newGrid.pVertex(0) = newGrid.TopLeft
                                    newGrid.pVertex(1) = newGrid.BottomLeft
                                    newGrid.pVertex(2) = newGrid.BottomRight
                                    newGrid.pVertex(3) = newGrid.TopRight
                                    newGrid.commonSettings.showLeftAngle = True
                                    newGrid.ValidateBlock(_dataSrc, False)
                                    _dataSrc.slpSlope2D.BlockSearch.blockList.Add(newGrid)
                                ElseIf bGrid.Name = "RightGrid" Then
                                    _dataSrc.slpSlope2D.BlockSearch.AngleRightStart = Double.Parse(bGrid.Attributes("Angle1").Value, CultureInfo.InvariantCulture)
                                    _dataSrc.slpSlope2D.BlockSearch.AngleRightEnd = Double.Parse(bGrid.Attributes("Angle2").Value, CultureInfo.InvariantCulture)
                                    If Not (bGrid.Attributes("NumAngleDiv") Is Nothing) Then
                                        _dataSrc.slpSlope2D.BlockSearch.AngleNum_Right = Integer.Parse(bGrid.Attributes("NumAngleDiv").Value)
                                    End If
                                    newGrid.pVertex(0) = newGrid.TopLeft
                                    newGrid.pVertex(1) = newGrid.BottomLeft
                                    newGrid.pVertex(2) = newGrid.BottomRight
                                    newGrid.pVertex(3) = newGrid.TopRight
                                    newGrid.commonSettings.showRightAngle = True
                                    newGrid.ValidateBlock(_dataSrc, False)
                                    _dataSrc.slpSlope2D.BlockSearch.blockList.Add(newGrid)
                                End If
                            Next

                            'Assign Start and End Block Vertices
                            _dataSrc.slpSlope2D.BlockSearch.FindStartAndEndPoints()
                        Case "FullySpecified"
                            'SEARCH_METHOD_FULLY_SPECIFIED
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.FullySpecified
                            _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceType = SVSFEModels.EvneRa.Common.Constant.SLIP_TYPE.NonCircular

                            Dim dataPointDictionary As Dictionary(Of Integer, Vector2d) = ReadAllDataPoints(xSlopeItem("Entry")("DataPoints"))
                            ' Fully specified slips replace any earlier list. Each slip's points
                            ' are looked up by ID in the item's data points, and IDs that are not
                            ' found are dropped without a warning.
                            _dataSrc.slpSlope2D.FullySpecifiedSurfaceList = New List(Of SVSFEModels.EvneRa.Common.Slope_DEF.FullySpecified_Surface)

                            Dim fullyNode As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("FullySpecifiedSlips"), xSlopeItem("Entry")("SlipSurfaceFullySpecified"))
                            For Each xSlip As XmlElement In fullyNode
                                Dim newSlip As New SVSFEModels.EvneRa.Common.Slope_DEF.FullySpecified_Surface
                                Dim path As New Polygon2d
                                For Each d As XmlElement In xSlip("DataPoints")
                                    Dim pointID As Integer = Integer.Parse(d.InnerText)
                                    If dataPointDictionary.ContainsKey(pointID) Then
                                        path.Add(dataPointDictionary.Item(pointID))
                                    End If
                                Next
                                ' pVertex is sized to exactly nVertex entries, and the first and
                                ' last vertices become the slip's left and right points. E.g. IDs
                                ' 4, 7, 9 with 7 unknown give two vertices, with the left point at
                                ' 4 and the right point at 9.
                                newSlip.nVertex = path.Count
                                ReDim newSlip.pVertex(newSlip.nVertex - 1)
                                For iv As Integer = 0 To newSlip.nVertex - 1
                                    newSlip.pVertex(iv).X = path(iv).X
                                    newSlip.pVertex(iv).Y = path(iv).Y
                                    newSlip.pVertex(iv).SELECTED = False
                                Next
                                newSlip.LeftPoint.X = newSlip.pVertex(0).X
                                newSlip.LeftPoint.Y = newSlip.pVertex(0).Y
                                newSlip.LeftPoint.SELECTED = False
                                newSlip.RightPoint.X = newSlip.pVertex(newSlip.nVertex - 1).X
                                newSlip.RightPoint.Y = newSlip.pVertex(newSlip.nVertex - 1).Y
                                newSlip.RightPoint.SELECTED = False
                                _dataSrc.slpSlope2D.FullySpecifiedSurfaceList.Add(newSlip)
                            Next
                        Case Else
                            'Not supported
                    End Select 'xAnalysis.SlipSurfaceOption

                Else 'Assume EntryExitRange

                    ' Without an option element, the item is read as an entry/exit range if it has
                    ' EntryExit (version 9) or SlipEntryExit; otherwise the item sets no search
                    ' method.
                    Dim fileVersionNode As XmlElement = If(fileVersion >= 9, xSlopeItem("Entry")("SlipSurface")("EntryExit"), xSlopeItem("Entry")("SlipEntryExit"))

                    If Not (fileVersionNode Is Nothing) Then
                        'SEARCH_METHOD_ENTRY_EXIT
                        _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.EntryAndExit
                        _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.blnCompositeIncluded = True

                        ' ptL1 and ptR1 collect the left and right range lines. Their coordinates
                        ' come straight from X and Y attributes, parsed with the invariant
                        ' culture, not through data point IDs.
                        Dim ptL1 As New SVSFEModels.EvneRa.Common.Slope_DEF.EntryExitRangeLine
                        Dim ptR1 As New SVSFEModels.EvneRa.Common.Slope_DEF.EntryExitRangeLine

                        Dim leftEntryExit1 As XmlElement = fileVersionNode("LeftSideLeftPt")
                        Dim leftEntryExit2 As XmlElement = fileVersionNode("LeftSideRightPt")
                        Dim leftEntryExit3 As XmlElement = fileVersionNode("LeftInc")

                        If Not (leftEntryExit1 Is Nothing) Then
                            Dim x1 As String = leftEntryExit1.Attributes("X").Value
                            Dim y1 As String = leftEntryExit1.Attributes("Y").Value
                            ptL1.leftPoint.X = Double.Parse(x1, CultureInfo.InvariantCulture)
                            ptL1.leftPoint.Y = Double.Parse(y1, CultureInfo.InvariantCulture)
                        End If

                        If Not (leftEntryExit2 Is Nothing) Then
                            Dim x2 As String = leftEntryExit2.Attributes("X").Value
                            Dim y2 As String = leftEntryExit2.Attributes("Y").Value
                            ptL1.rightPoint.X = Double.Parse(x2, CultureInfo.InvariantCulture)
                            ptL1.rightPoint.Y = Double.Parse(y2, CultureInfo.InvariantCulture)
                        End If

                        'IF LEFT SIDE ONLY DEFINES ONE POINT
                        '  THEN ENTRY/EXIT RANGE TYPE IS CHANGED TO POINT
                        If leftEntryExit2 Is Nothing Then
                            ptL1.RangeType = SVSFEModels.EvneRa.Common.Constant.ENTRYEXIT_TYPE.Point
                        End If

                        If Not (leftEntryExit3 Is Nothing) Then
                            Dim s As String = leftEntryExit3.InnerText
                            ' The increment text may be decimal: CDbl parses it in the current
                            ' culture and CInt rounds to nearest with ties to even, so "4.6" gives
                            ' 5 and "2.5" gives 2.
                            ptL1.LineIncrement = CInt(CDbl(s))
                        End If

                        Dim rightEntryExit1 As XmlElement = fileVersionNode("RightSideLeftPt")
                        Dim rightEntryExit2 As XmlElement = fileVersionNode("RightSideRightPt")
                        Dim rightEntryExit3 As XmlElement = fileVersionNode("RightInc")
                        Dim radiusInc As XmlElement = fileVersionNode("RadiusInc")

                        If Not (rightEntryExit1 Is Nothing) Then
                            Dim x4 As String = rightEntryExit1.Attributes("X").Value
                            Dim y4 As String = rightEntryExit1.Attributes("Y").Value
                            ptR1.leftPoint.X = Double.Parse(x4, CultureInfo.InvariantCulture)
                            ptR1.leftPoint.Y = Double.Parse(y4, CultureInfo.InvariantCulture)
                        End If

                        If Not (rightEntryExit2 Is Nothing) Then
                            Dim x5 As String = rightEntryExit2.Attributes("X").Value
                            Dim y5 As String = rightEntryExit2.Attributes("Y").Value
                            ptR1.rightPoint.X = Double.Parse(x5, CultureInfo.InvariantCulture)
                            ptR1.rightPoint.Y = Double.Parse(y5, CultureInfo.InvariantCulture)
                        End If

                        'IF RIGHT SIDE ONLY DEFINES ONE POINT
                        '  THEN ENTRY/EXIT RANGE TYPE IS CHANGED TO POINT
                        If rightEntryExit2 Is Nothing Then
                            ptR1.RangeType = SVSFEModels.EvneRa.Common.Constant.ENTRYEXIT_TYPE.Point
                        End If

                        If Not (rightEntryExit3 Is Nothing) Then
                            Dim p As String = rightEntryExit3.InnerText
                            ptR1.LineIncrement = CInt(CDbl(p))
                        End If

                        If Not (radiusInc Is Nothing) Then
                            Dim p As String = radiusInc.InnerText
                            _dataSrc.slpSlope2D.slipSurfaceRangeRadiusIncr = CInt(CDbl(p))
                        End If

                        ' Which range is the entry depends on the slip direction set earlier: left
                        ' to right makes the left range the entry and the right range the exit,
                        ' and any other direction swaps them.
                        If _dataSrc.GlobalModelSettings.SlopeAnalysisSettings.SlipSurfaceDirection = SVSFEModels.EvneRa.Common.Constant.SLOPE_DIRECTION.Left_To_Right Then
                            _dataSrc.slpSlope2D.SlipSurfaceEntryLine = ptL1
                            _dataSrc.slpSlope2D.SlipSurfaceExitLine = ptR1
                        Else
                            _dataSrc.slpSlope2D.SlipSurfaceEntryLine = ptR1
                            _dataSrc.slpSlope2D.SlipSurfaceExitLine = ptL1
                        End If

                    End If
                End If

                ' Added once per matching slope item, even when neither an option nor a range was
                ' found.
                status.Add("Slip surface settings...done")
            Next

            If Not _bgw Is Nothing Then _bgw.ReportProgress(6)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 5: Read in other slope import data
            'Tension Cracks
            ''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim fileVersionStabilityItem2 As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/StabilityItems/StabilityItem"), root.SelectNodes("/GSIData/SlopeItems/SlopeItem"))

            ' Only the Line option is imported, and only when the crack lists DataPoints; any
            ' other option leaves TensionCracks as it was.
            For i As Integer = 0 To fileVersionStabilityItem2.Count - 1
                Dim xSlopeItem As XmlNode = fileVersionStabilityItem2.Item(i)
                Dim key As Integer = Integer.Parse(xSlopeItem("AnalysisID").InnerText)
                If key <> analysisID Then
                    Continue For
                End If
                If xSlopeItem("Entry")("TensionCrack") Is Nothing Then
                    'No Tension Crack
                    Continue For
                End If
                If Not xSlopeItem("Entry")("TensionCrack")("TensionOption") Is Nothing Then
                    Dim tensionOption As String = xSlopeItem("Entry")("TensionCrack")("TensionOption").InnerText
                    If tensionOption = "Line" AndAlso Not xSlopeItem("Entry")("TensionCrack")("DataPoints") Is Nothing Then
                        'For the "Generate Within Bounds" option
                        _dataSrc.slpSlope2D.TensionCracks = New SVSFEModels.EvneRa.Common.Slope_DEF.TensionCrack
                        _dataSrc.slpSlope2D.blnTensionCrack = True

                        Select Case tensionOption
                            Case "Angle"
                                Dim xTensionAngle As XmlElement = xSlopeItem("Entry")("TensionCrack")("Angle")
                                _dataSrc.slpSlope2D.TensionCracks.TensionOption = SVSFEModels.EvneRa.Common.Constant.TENSION_OPTION.Search
                                _dataSrc.slpSlope2D.TensionCracks.Angle = CInt(xTensionAngle.InnerText)

                            Case "Line"
                                'Non-Default tension crack, Line option
                                'Tension crack line
                                _dataSrc.slpSlope2D.TensionCracks.TensionOption = SVSFEModels.EvneRa.Common.Constant.TENSION_OPTION.Line
                                Dim dataPointList As Dictionary(Of Integer, Vector2d) = ReadAllDataPoints(xSlopeItem("Entry")("DataPoints"))

                                'Updates tension crack XY coords
                                Dim TensionCrackIDArray As New List(Of Integer)

                                For Each xTCDataPoint As XmlElement In xSlopeItem("Entry")("TensionCrack")("DataPoints")
                                    Dim dataID As Integer = Integer.Parse(xTCDataPoint.InnerText)
                                    TensionCrackIDArray.Add(dataID)
                                Next

                                'UPDATES TENSION CRACK DATA TO LANRORENMODEL
                                _dataSrc.slpSlope2D.TensionCracks.nVertex = CInt(xSlopeItem("Entry")("TensionCrack")("DataPoints").Attributes("Len").Value)
                                ' nVertex comes from the Len attribute, and ReDim Preserve gives
                                ' pVertex an upper bound of nVertex, i.e. nVertex + 1 slots. The
                                ' loop fills one slot per listed ID from index 0, so with Len 2
                                ' and IDs 5 and 6, slots 0 and 1 hold points 5 and 6.
                                ReDim Preserve _dataSrc.slpSlope2D.TensionCracks.pVertex(_dataSrc.slpSlope2D.TensionCracks.nVertex)
                                Dim count As Integer = 0
                                For Each crackID As Integer In TensionCrackIDArray 'SEQ ID NUMBER
                                    ' Each crack ID must be among the item's data points, or the
                                    ' lookup throws; listing more than Len + 1 IDs would index
                                    ' past the array.
                                    _dataSrc.slpSlope2D.TensionCracks.pVertex(count) = New CalroTec.Geometry.SIMPLE_2D_POINT_D(dataPointList.Item(crackID).X, dataPointList.Item(crackID).Y)
                                    count += 1
                                Next
                        End Select
                    End If
                End If

                ' Recorded for every matching item that has a TensionCrack element, whether or not
                ' a crack was imported.
                status.Add("Tension crack settings...done")

            Next

            If Not _bgw Is Nothing Then _bgw.ReportProgress(7)


            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 6: Point Loads
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim xModels As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/StabilityItems/StabilityItem"), root.SelectNodes("/GSIData/SlopeItems/SlopeItem"))

            For idx As Integer = 0 To xModels.Count - 1
                Dim xModel As XmlNode = xModels.Item(idx)
                Dim key As Integer = Integer.Parse(xModel("AnalysisID").InnerText)
                If key <> analysisID Then
                    Continue For
                End If

                ' Loads cannot be converted. The ElseIf chain warns about only the first kind
                ' found in each item, checking line loads, then distributed loads, then pressure
                ' lines; an item without Entry throws here.
                If Not xModels.Item(idx).SelectSingleNode("Entry")("LineLoadPoints") Is Nothing Then
                    Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Point load settings", Nothing, Nothing, Nothing, Nothing))
                ElseIf Not xModels.Item(idx).SelectSingleNode("Entry")("DistributedLoadPoints") Is Nothing Then
                    Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Distributed load settings", Nothing, Nothing, Nothing, Nothing))
                ElseIf Not xModels.Item(idx).SelectSingleNode("Entry")("PressureLines") Is Nothing Then
                    Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Surcharge load settings", Nothing, Nothing, Nothing, Nothing))
                End If
            Next

            If Not _bgw Is Nothing Then _bgw.ReportProgress(8)

            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 7: Reinforcement
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim xReinforcements As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/StabilityItems/StabilityItem"), root.SelectNodes("/GSIData/SlopeItems/SlopeItem"))

            For idx As Integer = 0 To xReinforcements.Count - 1
                Dim xReinforcement As XmlNode = xReinforcements.Item(idx)
                Dim key As Integer = Integer.Parse(xReinforcement("AnalysisID").InnerText)
                If key <> analysisID Then
                    Continue For
                End If
                ' Reinforcements are only flagged, with one warning per matching item that has
                ' them.
                If xReinforcements.Item(idx).SelectSingleNode("Entry")("Reinforcements") Is Nothing Then
                    'No reinforcements
                    Continue For
                End If
                Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Reinforcements settings", Nothing, Nothing, Nothing, Nothing))
            Next

            If Not _bgw Is Nothing Then _bgw.ReportProgress(9)

            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 8: Explore design code
            '''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim xEurocode As XmlNodeList = If(fileVersion >= 9, root.SelectNodes("/GSIData/StabilityItems/StabilityItem"), root.SelectNodes("/GSIData/SlopeItems/SlopeItem"))

            For idx As Integer = 0 To xEurocode.Count - 1
                Dim direction As XmlNode = xEurocode.Item(idx)
                Dim key As Integer = Integer.Parse(direction("AnalysisID").InnerText)
                If key <> analysisID Then
                    Continue For
                End If
                'Eurocode not supported
                If Not xEurocode.Item(idx).SelectSingleNode("Entry")("DesignFactorID") Is Nothing Then
                    ' A DesignFactorID on the item means design factors were set; they are not
                    ' converted, so only a warning is added.
                    Warnings.Add(GlobalSettings.Language.Translate("TR_{param1}...ConversionNotAvailable", "Eurocode settings", Nothing, Nothing, Nothing, Nothing))
                End If
            Next

            If Not _bgw Is Nothing Then _bgw.ReportProgress(10)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Step 9: Conclude
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            Warnings.Add("Conversion complete")
            ' Success is simply the inverse of the Abort flag; the warnings gathered earlier do
            ' not affect it. The "Conversion complete" entry above goes into Warnings, not status.
            RaiseEvent ImportComplete(Not Abort)
        End Sub

        ''' <summary>
        ''' Builds a map from point number to coordinate for one DataPoints element. Len is the
        ''' expected count of points numbered 1 to Len, and missing numbers are filled with copies
        ''' of the point whose number last appeared twice. E.g. Len 4 with numbers 1, 2, 2, 4 keeps
        ''' the first coordinates of 2 and gives number 3 a new vector built from point 2. With a
        ''' gap but no duplicate, lastSavedNumber stays -1 and the fill lookup throws
        ''' KeyNotFoundException.
        ''' </summary>
        Private Shared Function ReadAllDataPoints(ByVal array As XmlElement) As Dictionary(Of Integer, Vector2d)
            Dim dataPointDictionary As New Dictionary(Of Integer, Vector2d)
            ' GetAttribute returns an empty string when Len is absent, and CInt of that throws, so
            ' every DataPoints element passed in must carry Len.
            Dim len As Integer = CInt(array.GetAttribute("Len"))
            Dim lastSavedNumber As Integer = -1
            For Each dataPoints As XmlElement In array
                Dim number As Integer = Integer.Parse(dataPoints.Attributes("Number").Value)
                Dim xValue As Double = Double.Parse(dataPoints.Attributes("X").Value, CultureInfo.InvariantCulture)
                Dim yValue As Double = Double.Parse(dataPoints.Attributes("Y").Value, CultureInfo.InvariantCulture)
                ' On a repeated number, the first coordinates are kept and only the number is
                ' remembered for the gap fill below.
                If dataPointDictionary.ContainsKey(number) Then
                    lastSavedNumber = number
                Else
                    dataPointDictionary.Add(number, New Vector2d(xValue, yValue))
                End If
            Next
            For i As Integer = 1 To len
                If Not dataPointDictionary.ContainsKey(i) Then
                    dataPointDictionary.Add(i, New Vector2d(dataPointDictionary.Item(lastSavedNumber)))
                End If
            Next
            Return dataPointDictionary
        End Function

        ''' <summary>
        ''' Creates a blank 2D EVNERA model: steady state, end time 1, no solver, time in seconds.
        ''' </summary>
        Public Shared Function CreateBlankEVNERA2DModel(ByVal modelID As String, ByVal units As GeneralDEF.UNIT_TYPE) As SYMENIA.Model.LanroRenModel
            ' Every argument is fixed here. Because isTransient is False, CreateBlankModel does
            ' not write the end time of 1, and the time unit is seconds.
            Return CreateBlankModel(modelID, GlobalSettings.SYMENIA_SOFTWARE.EVNERA, SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, False, 1.0F, GlobalSettings.SOLVER.NONE, units, "s")
        End Function

        ''' <summary>
        ''' Builds a LanroRenModel in dependency order. The data source and its
        ''' ModelProcessDetailsList come first, because the settings constructor receives that list.
        ''' Then follow the settings, InitializeModel with no bounding box, units, the slope objects
        ''' for the application, dates, plot entries, and finally the Reset_ calls, which receive
        ''' the filled data source.
        ''' </summary>
        Private Shared Function CreateBlankModel(modelID As String, appID As GlobalSettings.SYMENIA_SOFTWARE, sysType As SVSFEModels.GeneralDEF.SYSTEM_TYPE, isTransient As Boolean, endTime As Single,
                                                 solver As GlobalSettings.SOLVER, units As GeneralDEF.UNIT_TYPE, timeUnit As String) As SYMENIA.Model.LanroRenModel
            Dim blankBox As BoundingBox3d = Nothing
            Dim model As New SYMENIA.Model.LanroRenModel
            model.LanroRenVersion = GlobalSettings.SoftwareVersion
            model.ApplicationID = appID
            model.svFEModelDataSource = New SYMENIAFrontEndModelSource
            model.svFEModelDataSource.ArtWorks = New SYMENIAArtWork.SYMENIAArtWorkSource
            model.svFEModelDataSource.SystemType = sysType
            model.svFEModelDataSource.ModelOrigin = SVSFEModels.SYMENIAProjectAndModel.MODEL_ORIGIN.ALL

            model.svFEModelDataSource.TransientProblem = isTransient

            model.svFEModelDataSource.ModelID = modelID
            ' Every blank model gets a fresh GUID, so two models built with the same modelID are
            ' still told apart.
            model.svFEModelDataSource.ModelGUID = System.Guid.NewGuid
            model.svFEModelDataSource.ModelProcessDetailsList = New ArrayList From {
            appID}

            model.SelectedSolver = solver


            model.viewTemplate = New SYMENIA.View.LanroRenTemplate

            model.svFEModelDataSource.GlobalModelSettings = New SVSFEModels.SVSFEModelSettings(model.svFEModelDataSource.ModelProcessDetailsList)


            ' EndTime is written only for transient models whose solver is not GP.
            If isTransient AndAlso solver <> GlobalSettings.SOLVER.GP Then model.svFEModelDataSource.GlobalModelSettings.ModelSettings.EndTime = endTime

            ' Offsets are zeroed for every system type except the two one-dimensional ones.
            If sysType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso sysType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                model.svFEModelDataSource.GlobalModelSettings.X_OffSet = 0.0R
                model.svFEModelDataSource.GlobalModelSettings.Y_OffSet = 0.0R
            End If

            model.svFEModelDataSource.InitializeModel(blankBox)

            ' Units and the time unit are set after InitializeModel, so these values replace any
            ' that initialization may have set.
            model.svFEModelDataSource.GlobalModelSettings.UnitType = units
            model.svFEModelDataSource.GlobalModelSettings.UnitS.time = timeUnit

            ' For the EVNERA application, the 2D or 3D slope object is created according to
            ' SystemType, and analysis settings are created if the settings object lacks them. 3D
            ' models also start with the grid-and-tangent search method.
            If appID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                If model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    model.svFEModelDataSource.slpSlope3D = New SVSFEModels.EvneRa.S3D.Model.Slope3D
                Else
                    model.svFEModelDataSource.slpSlope2D = New SVSFEModels.EvneRa.S2D.Model.Slope2D
                End If
                If model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings Is Nothing Then
                    model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings = New SVSFEModels.EvneRa.Common.AnalysisSettings
                End If
                If model.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    'Set to Grid and Tangent plane
                    model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.SearchMethod = SVSFEModels.EvneRa.Common.Constant.SEARCH_METHOD.GridAndTangent
                End If
            End If

            model.svFEModelDataSource.CreationDate = Date.Now
            model.svFEModelDataSource.LastModifiedDate = Date.Now

            ' The settings' create and modify dates mirror the data source's CreationDate and
            ' LastModifiedDate set just above.
            model.svFEModelDataSource.GlobalModelSettings.ModelSettings.createDate = model.svFEModelDataSource.CreationDate
            model.svFEModelDataSource.GlobalModelSettings.ModelSettings.modifyDate = model.svFEModelDataSource.LastModifiedDate


            SVSFEModels.SYMENIAOutputSettings.AddModelPlot(model.svFEModelDataSource)
            SVSFEModels.SYMENIAOutputSettings.AddVarLegendPlot(model.svFEModelDataSource)

            If model.svFEModelDataSource.HasSVFlux() OrElse model.svFEModelDataSource.HasSVSolid() Then
            End If

            ' The Reset_ calls run last, after the units, slope objects and plot entries above are
            ' in place on the data source they receive.
            model.svFEModelDataSource.GlobalModelSettings.Reset_FEMOptions(model.svFEModelDataSource)
            model.svFEModelDataSource.GlobalModelSettings.Reset_FEMMeshOptions(model.svFEModelDataSource)
            model.svFEModelDataSource.GlobalModelSettings.Reset_OutputSettings(model.svFEModelDataSource.SystemType)
            model.svFEModelDataSource.GlobalModelSettings.Reset_PlotSettings(model.svFEModelDataSource)
            model.svFEModelDataSource.GlobalModelSettings.Reset_ModelRunTime(model.svFEModelDataSource)
            Return model
        End Function

    End Class
End Namespace
