' Opens or activates the companion desktop applications, sends messages to their windows, and
' keeps per-user settings, window placement, selected models, recent files and feature-usage
' records. OpenLanroRenWindow first offers the file to a running instance through
' DirectSendToWindow and only starts a new process when no window accepted it; the Find functions
' only probe window titles. Window placement and migrated legacy settings go through the registry
' helpers, while recent files and feature usage go through SQLite connections opened with
' ProjectDatabaseName. Feature usage is stored locally first and later replayed to the license
' manager by SubmitRecordedFeatureUsageFromManager.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAUtilities.SYMENIACommunicationClient
Imports SYMENIA.SYMENIAUtilities

Namespace SYMENIABaseClass
Partial Public Class SYMENIAGlobalConfig

#Region "OPEN SV WINDOW with Command Line Argument"

   ''' <summary>
   ''' Returns Nothing when an existing window took the file, otherwise the newly started Process,
   ''' so callers must check for Nothing before using the result.
   ''' </summary>
   Public Function OpenLanroRenWindow(ByVal commandLineArguments As String) As Process

      Dim p As Process = Nothing

      ' Application name and registry class root default to the model viewer and switch together
      ' for ".svp" files, so the process search and the registry lookup always target the same
      ' program.
      Dim strApplicationName As String = "PLAXISLE"
      Dim ClassRoot As String = "RENLELOR.Model\\shell\\open\\command"

      ' The extension test ignores case, so "A.SVP" and "a.svp" both select the designer.
      If (commandLineArguments.EndsWith(".svp", StringComparison.CurrentCultureIgnoreCase)) Then
         strApplicationName = "PRINOTECDesigner"
         ClassRoot = "RENLELOR.Project\\shell\\open\\command"
      End If

      ' Processes named with the ".vshost" suffix are tried first and, unlike the released copies
      ' below, every one of them with a window receives the file, since this loop has no Exit For.
      Dim arrProcess() As Process = Process.GetProcessesByName(strApplicationName & ".vshost")
      Dim isOpened As Boolean = False

      If (arrProcess.Length > 0) Then
         Dim i As Integer
         For i = 0 To arrProcess.Length - 1
            ' MainWindowHandle is an IntPtr, and comparing it with Nothing compares it with
            ' IntPtr.Zero, so processes without a main window are skipped.
            If (arrProcess(i).MainWindowHandle <> Nothing) Then
               ' The two-second pause runs before each message, so it delays the caller once per
               ' matching hosted process.
               Thread.Sleep(2000)
               ' The message text is "targetHandle senderHandle 1 arguments"; code 1 is used for
               ' opening a file here, while ReportFileOpened uses code 2.
               DirectSendToWindow(arrProcess(i).MainWindowHandle, arrProcess(i).MainWindowHandle.ToString() & " " &
                   Process.GetCurrentProcess().MainWindowHandle.ToString() & " " &
                   (1).ToString() & " " &
                   commandLineArguments)
               ShowWindowAndRestoreIfMinimized(arrProcess(i).MainWindowHandle)
               isOpened = True
            End If
         Next
      End If

      ' Checked only when no hosted process took the file; title tests below are case-insensitive.
      If (isOpened = False) Then
         arrProcess = Process.GetProcessesByName(strApplicationName)
         For Each mp As Process In arrProcess
            If (mp.MainWindowHandle <> Nothing) Then
               ' Three cases are tried in order and the first match ends the search: a window
               ' already showing this file is only brought forward; for ".svm" a window showing
               ' the ".sva" of the same name is brought forward, e.g. "c:\m\a.svm" looks for
               ' "c:\m\a.sva"; otherwise a window showing the application name but no " -- [" in
               ' its title is sent the file.
               If mp.MainWindowTitle.ToLower().Contains(commandLineArguments.ToLower()) AndAlso
                  mp.MainWindowTitle.ToLower().Contains("connect edition") Then
                  ShowWindowAndRestoreIfMinimized(mp.MainWindowHandle)
                  isOpened = True
                  Exit For
               'Workaround for a SVM opened with the same name as the SVA
               ElseIf (commandLineArguments.EndsWith(".svm", StringComparison.CurrentCultureIgnoreCase) AndAlso
                   mp.MainWindowTitle.ToLower().Contains(commandLineArguments.ToLower().Replace(".svm", ".sva")) AndAlso
                   mp.MainWindowTitle.ToLower().Contains("connect edition")) Then
                  ShowWindowAndRestoreIfMinimized(mp.MainWindowHandle)
                  isOpened = True
                  Exit For
                  'End of workaround
               ElseIf (mp.MainWindowTitle.ToLower().Contains("connect edition") AndAlso
                       mp.MainWindowTitle.ToLower().Contains(strApplicationName.ToLower()) AndAlso
                       mp.MainWindowTitle.ToLower().Contains(" -- [") = False) Then
                  ' Only this third case sends the file, because in the first two the file is
                  ' already open and only the window is shown.
                  DirectSendToWindow(mp.MainWindowHandle, mp.MainWindowHandle.ToString() & " " &
                      Process.GetCurrentProcess().MainWindowHandle.ToString() & " " &
                      (1).ToString() & " " &
                      commandLineArguments)
                  ShowWindowAndRestoreIfMinimized(mp.MainWindowHandle)
                  isOpened = True
                  Exit For
               End If
            End If
         Next
      End If

      ' The executable is searched in this order: the working directory, this program's folder,
      ' the developer folder, the registry open command for ClassRoot, then
      ' GetRenleLorInstallPath.
      If (isOpened = False) Then

         ' A bare file name, so File.Exists resolves it against the current working directory
         ' first.
         Dim strLanroRenExePath As String = strApplicationName & ".exe"

         p = New Process()
         ' Lets the caller subscribe to the Exited event of the returned process.
         p.EnableRaisingEvents = True
         If (File.Exists(strLanroRenExePath) = False) Then
            ' Use the path of the install point
            strLanroRenExePath = Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath) & "\" & strApplicationName & ".exe"
         End If
         If (File.Exists(strLanroRenExePath) = False) Then
            ' For developpers
            strLanroRenExePath = "D:\LanroRen5\LanroRen\bin\x86\Debug\" & strApplicationName & ".exe"
         End If

         If (File.Exists(strLanroRenExePath) = False) Then
            Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(ClassRoot)
            If (reg IsNot Nothing) Then
               ' The default value of the open command is read, and the current path is kept if
               ' that value is missing.
               strLanroRenExePath = reg.GetValue("", strLanroRenExePath).ToString()
               reg.Close()

               ' A quoted command such as ""C:\App\x.exe" "%1"" is cut to the text between the
               ' first two quotes, giving C:\App\x.exe; an unquoted command is kept whole and
               ' fails the File.Exists test below.
               If (strLanroRenExePath.StartsWith("""") AndAlso
                   strLanroRenExePath.IndexOf("""", 1) <> -1) Then
                  strLanroRenExePath = strLanroRenExePath.Substring(1, strLanroRenExePath.IndexOf("""", 1) - 1)
               End If
            End If
         End If

         ' Last fallback; the path built here is used whether it exists or not.
         If (File.Exists(strLanroRenExePath) = False) Then
            strLanroRenExePath = GetRenleLorInstallPath() & "\" & strApplicationName & ".exe"
         End If
         If (File.Exists(strLanroRenExePath)) Then
            p.StartInfo.FileName = strLanroRenExePath
            Dim mustUseExplicitLaunch As Boolean = False
            ' The first attempt passes the arguments in quotes without the shell so paths with
            ' spaces arrive as one argument; the flag is set only after Start succeeds.
            Try
               p.StartInfo.Arguments = """" & commandLineArguments & """"
               p.StartInfo.UseShellExecute = False
               p.Start()
               p.StartInfo.UseShellExecute = True
               mustUseExplicitLaunch = True
            Catch ex As Exception

            End Try
            ' If the quoted start threw, the same file is retried with the arguments unquoted and
            ' UseShellExecute still False, and any exception from this retry propagates to the
            ' caller.
            If (mustUseExplicitLaunch = False) Then
               p.StartInfo.Arguments = commandLineArguments
               p.Start()
            End If
         Else
            p.StartInfo.Arguments = commandLineArguments
            p.Start()
         End If
      End If

      ' Nothing on every path where an existing window was used.
      Return p

   End Function

   ''' <summary>
   ''' Title matching here is case sensitive, unlike in OpenLanroRenWindow. Released copies are
   ''' checked only when no debug-hosted process exists at all.
   ''' </summary>
   Public Function FindLanroRenWindow(ByVal commandLineArguments As String) As Boolean
      Dim strApplicationName As String = "PLAXISLE"
      If (commandLineArguments.EndsWith(".svp", StringComparison.CurrentCultureIgnoreCase)) Then
         strApplicationName = "PRINOTECDesigner"
      End If

      Dim arrProcess() As Process = Process.GetProcessesByName(strApplicationName & ".vshost")
      If (arrProcess.Length > 0) Then
         Dim i As Integer
         For i = 0 To arrProcess.Length - 1
            If (arrProcess(i).MainWindowHandle <> Nothing) Then
               If arrProcess(i).MainWindowTitle.Contains(commandLineArguments) AndAlso
                   arrProcess(i).MainWindowTitle.Contains("CONNECT Edition") Then
                  Return True
               End If
            End If
         Next
      Else
         ' Released processes are scanned without a main-window test; a process with no window has
         ' an empty title and fails the Contains test unless both searched strings are empty.
         arrProcess = Process.GetProcessesByName(strApplicationName)
         For Each mp As Process In arrProcess
            If mp.MainWindowTitle.Contains(commandLineArguments) AndAlso
                  mp.MainWindowTitle.Contains("CONNECT Edition") Then
               Return True
            End If
         Next
      End If
      Return False
   End Function

   ''' <summary>
   ''' Same search as FindLanroRenWindow for the slope stability process and title; in the released
   ''' branch the title marker is compared in lower case but the argument is still matched
   ''' case-sensitively.
   ''' </summary>
   Public Function FindEvneRaWindow(ByVal commandLineArguments As String) As Boolean
      Dim strApplicationName As String = "PLAXISLESlopeStability"

      Dim arrProcess() As Process = Process.GetProcessesByName(strApplicationName & ".vshost")
      If (arrProcess.Length > 0) Then
         Dim i As Integer
         For i = 0 To arrProcess.Length - 1
            If (arrProcess(i).MainWindowHandle <> Nothing) Then
               If arrProcess(i).MainWindowTitle.Contains(commandLineArguments) AndAlso
                   arrProcess(i).MainWindowTitle.Contains("Slope Stability Solver") Then
                  Return True
               End If
            End If
         Next
      Else
         arrProcess = Process.GetProcessesByName(strApplicationName)
         For Each mp As Process In arrProcess
            If mp.MainWindowTitle.Contains(commandLineArguments) AndAlso
                  mp.MainWindowTitle.ToLower().Contains("slope stability solver") Then
               Return True
            End If
         Next
      End If
      Return False
   End Function

   ''' <summary>
   ''' The process name contains a space, and "SVCore" must appear in the title with exact case.
   ''' </summary>
   Public Function FindSVCoreWindow(ByVal commandLineArguments As String) As Boolean
      Dim strApplicationName As String = "SVCore Application"

      Dim arrProcess() As Process = Process.GetProcessesByName(strApplicationName & ".vshost")
      If (arrProcess.Length > 0) Then
         Dim i As Integer
         For i = 0 To arrProcess.Length - 1
            If (arrProcess(i).MainWindowHandle <> Nothing) Then
               If arrProcess(i).MainWindowTitle.Contains(commandLineArguments) AndAlso
                   arrProcess(i).MainWindowTitle.Contains("SVCore") Then
                  Return True
               End If
            End If
         Next
      Else
         arrProcess = Process.GetProcessesByName(strApplicationName)
         For Each mp As Process In arrProcess
            If mp.MainWindowTitle.Contains(commandLineArguments) AndAlso
                  mp.MainWindowTitle.Contains("SVCore") Then
               Return True
            End If
         Next
      End If
      Return False
   End Function

   ''' <summary>
   ''' Only released processes are searched, and the title must contain lowercase "pest" exactly.
   ''' </summary>
   Public Function FindPESTWindow() As Boolean
      Dim strApplicationName As String = "pest"

      Dim arrProcess() As Process = Process.GetProcessesByName(strApplicationName)
      If (arrProcess.Length > 0) Then
         Dim i As Integer
         For i = 0 To arrProcess.Length - 1
            If (arrProcess(i).MainWindowHandle <> Nothing) Then
               If arrProcess(i).MainWindowTitle.Contains("pest") Then
                  Return True
               End If
            End If
         Next
      End If
      Return False
   End Function

#End Region

#Region "SEND MESSAGE to MANAGER"

   ''' <summary>
   ''' Every manager process with a main window is told about the file with message code 2 in the
   ''' format "targetHandle senderHandle 2 fileName"; without any, nothing is sent.
   ''' </summary>
   Public Sub ReportFileOpened(ByVal fileName As String)
      Dim arrProcess() As Process = Process.GetProcessesByName("SVMANAGER")
      If (arrProcess.Length > 0) Then
         Dim i As Integer
         For i = 0 To arrProcess.Length - 1
            If (arrProcess(i).MainWindowHandle <> Nothing) Then
               DirectSendToWindow(arrProcess(i).MainWindowHandle, arrProcess(i).MainWindowHandle.ToString() & " " &
                   Process.GetCurrentProcess().MainWindowHandle.ToString() & " " &
                   (2).ToString() & " " & fileName)
            End If
         Next
      End If
   End Sub

#End Region

#Region "Place windows in the C:\Users\username"

   ''' <summary>
   ''' Keys are "ProductName.windowName", so the same window name in different products is stored
   ''' separately.
   ''' </summary>
   Public Function GetWindowKey(windowName As String) As String
      Return Application.ProductName & "." & windowName
   End Function

   ''' <summary>
   ''' Reverses GetWindowKey; an empty key returns "" before Substring can fail.
   ''' </summary>
   Public Function GetWindowNameFromWindowKey(windowKey As String) As String
      If windowKey = "" Then
         Return ""
      End If
      ' Skips the product name and its dot, e.g. product "App" and key "App.Main" give
      ' Substring(4) = "Main".
      Return windowKey.Substring(Application.ProductName.Length + 1)
   End Function

   ''' <summary>
   ''' Reads the value written by StoreWindowState and falls back to the given default when the key
   ''' is absent, malformed or unparsable.
   ''' </summary>
   Public Function GetWindowState(windowName As String, defaultWindowStateIfNotFound As SYMENIAWindowState) As SYMENIAWindowState
      Dim key As String = GetWindowKey(windowName)
      Dim strWindowValue As String = ""
      If TryReadRegistryKey(key, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, strWindowValue) Then
         ' Empty entries are removed, so repeated spaces between values do not shift the token
         ' positions.
         Dim tokens() As String = strWindowValue.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
         ' Exactly six tokens are required, in the order visible, left, top, width, height,
         ' maximized, e.g. "True 10 20 800 600 False"; any other count falls through to the
         ' default.
         If tokens.Length = 6 Then
            Try
               Dim ws As New SYMENIAWindowState(key,
                                            CBool(tokens(0)), CInt(tokens(1)), CInt(tokens(2)), CInt(tokens(3)), CInt(tokens(4)), CBool(tokens(5)))
               Return ws
            Catch ex As Exception

            End Try
         End If
      End If

      ' With no default, a state built only from the key is returned.
      If defaultWindowStateIfNotFound Is Nothing Then
         Return New SYMENIAWindowState(key)
      End If

      ' The default is copied and given this window's key, so the caller's default object keeps
      ' its own key.
      Return New SYMENIAWindowState(defaultWindowStateIfNotFound) With {.Key = key}
   End Function

   ''' <summary>
   ''' Booleans interpolate as "True" or "False", which CBool in GetWindowState reads back, so the
   ''' two methods must keep the same field order.
   ''' </summary>
   Public Sub StoreWindowState(windowName As String, ws As SYMENIAWindowState)
      Dim key As String = GetWindowKey(windowName)
      Dim value As String = $"{ws.Visible} {ws.Left} {ws.Top} {ws.Width} {ws.Height} {ws.Maximized}"
      WriteRegistryKey(key, value)
   End Sub

   ''' <summary>
   ''' Passes Nothing to WriteRegistryKey for this window's key, after which GetWindowState has no
   ''' stored value to parse and returns the default.
   ''' </summary>
   Public Sub ClearWindowState(windowName As String)
      Dim key As String = GetWindowKey(windowName)
      WriteRegistryKey(key, Nothing)
   End Sub

   ''' <summary>
   ''' Passes Nothing for the quick start sizing key in the same way as ClearWindowState.
   ''' </summary>
   Public Sub ResetQuickStartSizing()
      WriteRegistryKey(REGKEY_QUICKSTART_SIZING, Nothing)
   End Sub

#End Region

#Region "SELECTED MODEL ID"

   ''' <summary>
   ''' Replaces the list instead of clearing it, so code still holding the old list keeps its
   ''' contents.
   ''' </summary>
   Public Sub ClearSelectedModelIDs()
      Me.SelectedModelIDs = New List(Of MODEL_RECORD)()
   End Sub

   Public Sub SetOneSelectedModelID(projectID As String, modelGUID As Guid)
      Dim rec As MODEL_RECORD
      rec.projectID = projectID
      rec.modelGUID = modelGUID
      ' This sets the shared GlobalSettings.SYMENIA_Config instance, not Me.
      GlobalSettings.SYMENIA_Config.SelectedModelIDs = New List(Of MODEL_RECORD)({rec})
   End Sub

   ''' <summary>
   ''' Reads the IDs stored in the registry, not the in-memory SelectedModelIDs, returns the project
   ''' of the first record with this GUID, and "" when none matches.
   ''' </summary>
   Public Function FindProjectOfSelectedModel(modelGUID As Guid) As String
      For Each rec In ReadRegistryKeySelectedModelIDs()
         If rec.modelGUID = modelGUID Then
            Return rec.projectID
         End If
      Next

      Return ""
   End Function

#End Region

#Region "RECENT FILE LIST"

   ''' <summary>
   ''' XmlIgnore keeps the serializer from reading it; every read runs a new database query, and by
   ''' default at most 20 records are returned.
   ''' </summary>
   <XmlIgnore>
   Public ReadOnly Property RecentFileList(Optional showAll As Boolean = False) As List(Of FILE_RECORD)
      Get
         Return LoadRecentModelList(GlobalSettings.SoftwareID, showAll)
      End Get
   End Property

   ''' <summary>
   ''' Builds the recent-file list for one application from the manager database, keeping the order
   ''' in which GetRecentModelFiles returns rows.
   ''' </summary>
   Private Function LoadRecentModelList(appID As GlobalSettings.SYMENIA_SOFTWARE, Optional showAll As Boolean = False) As List(Of FILE_RECORD)
      ' The shared connection is created on first use and reused by later calls; it is not closed
      ' here.
      If (SVManagerDBFunctions.SQLite Is Nothing) Then
         SVManagerDBFunctions.SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
      End If

      ' Each application sees only its own file types; the manager sees all four, and any
      ' application not listed sees only ".SVM".
      Dim acceptedFileTypes() As String
      Select Case appID
         Case GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER
            acceptedFileTypes = {".SVP", ".SVT"}

         Case GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER
            acceptedFileTypes = {".SVM", ".SVP", ".SVT", ".SVTP"}

         Case GlobalSettings.SYMENIA_SOFTWARE.TAILINGSPLANNER
            acceptedFileTypes = {".SVTP"}

         Case Else
            acceptedFileTypes = {".SVM"}
      End Select

      Dim lIn As New List(Of FILE_RECORD)()
      Dim arrFileRecords As New List(Of String())
      ' Each row is read as path, model GUID, application ID and root folder; a GUID string that
      ' New Guid cannot parse throws and is not caught here.
      arrFileRecords.AddRange(SVManagerDBFunctions.GetRecentModelFiles(SVManagerDBFunctions.SQLite, acceptedFileTypes))
      If arrFileRecords IsNot Nothing Then
         For Each fileRecord As String() In arrFileRecords
            Dim nfr As New FILE_RECORD()
            nfr.filePathName = fileRecord(0)
            nfr.modelGUID = New Guid(fileRecord(1))
            nfr.appID = CInt(fileRecord(2))
            nfr.rootFolder = fileRecord(3)
            ' Tested before Add, so with showAll False the list stops at 20, e.g. 25 rows give 20
            ' records.
            If showAll = False AndAlso lIn.Count = 20 Then
               Exit For
            End If
            lIn.Add(nfr)
         Next
      End If
      Return lIn
   End Function

   ''' <summary>
   ''' An empty path adds nothing; otherwise a fresh connection is opened for this insert and closed
   ''' afterwards, separate from the shared one used for reading.
   ''' </summary>
   Public Sub AddOneFileRecord(appID As GlobalSettings.SYMENIA_SOFTWARE, strFilePath As String, rootFolder As String, modelGUID As Guid)
      If Not strFilePath = "" Then
         Dim nfr As New FILE_RECORD()
         nfr.appID = appID
         nfr.filePathName = strFilePath
         nfr.modelGUID = modelGUID
         ' An empty root folder is replaced by the current ProjectFilePath.
         If rootFolder = "" Then
            nfr.rootFolder = GlobalSettings.SYMENIA_Config.ProjectFilePath
         Else
            nfr.rootFolder = rootFolder
         End If
         Dim SQLite As SQLiteDBFunctions = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)

         SVManagerDBFunctions.InsertRecentModel(SQLite, nfr)

         If SQLite IsNot Nothing Then
            SQLite.Close()
         End If
      End If
   End Sub

#End Region

   ''' <summary>
   ''' Sets appID and returns True for the first recent file whose path matches ignoring case;
   ''' otherwise appID is left unchanged and False is returned.
   ''' </summary>
   Public Function GetOneFileRecordAppID(ByRef appID As GlobalSettings.SYMENIA_SOFTWARE, strFilePath As String) As Boolean
      Dim fr As SYMENIAGlobalConfig.FILE_RECORD
      ' RecentFileList(False) queries the database on each access and holds at most 20 entries, so
      ' files beyond the first 20 are not found.
      For i As Integer = 0 To RecentFileList(False).Count - 1
         fr = RecentFileList(False)(i)
         If fr.filePathName.ToLower() = strFilePath.ToLower() Then
            appID = fr.appID
            Return True
         End If
      Next
      Return False
   End Function

   ''' <summary>
   ''' Same lookup as GetOneFileRecordAppID, returning the stored root folder instead; rootFolder is
   ''' untouched when nothing matches.
   ''' </summary>
   Public Function GetOneFileRecordRootFolder(ByRef rootFolder As String, strFilePath As String) As Boolean
      Dim fr As SYMENIAGlobalConfig.FILE_RECORD
      For i As Integer = 0 To RecentFileList(False).Count - 1
         fr = RecentFileList(False)(i)
         If fr.filePathName.ToLower() = strFilePath.ToLower() Then
            rootFolder = fr.rootFolder
            Return True
         End If
      Next
      Return False
   End Function

#Region "FEATURE usages"

   ''' <summary>
   ''' The three overloads all go through RecordFeatureUsageFromManagerHelper, passing "" for each
   ''' key and value they do not take.
   ''' </summary>
   Public Sub RecordFeatureUsageFromManager(f As VendorCode.BENTLEY_FEATURE)
      RecordFeatureUsageFromManagerHelper(f)
   End Sub

   Public Sub RecordFeatureUsageFromManager(f As VendorCode.BENTLEY_FEATURE, key As String, value As String)
      RecordFeatureUsageFromManagerHelper(f, key, value)
   End Sub

   Public Sub RecordFeatureUsageFromManager(f As VendorCode.BENTLEY_FEATURE, key1 As String, value1 As String, key2 As String, value2 As String)
      RecordFeatureUsageFromManagerHelper(f, key1, value1, key2, value2)
   End Sub

   ''' <summary>
   ''' Stores a usage record in the local database with its own connection;
   ''' SubmitRecordedFeatureUsageFromManager later replays these records.
   ''' </summary>
   Private Sub RecordFeatureUsageFromManagerHelper(f As VendorCode.BENTLEY_FEATURE, Optional key1 As String = "", Optional value1 As String = "", Optional key2 As String = "", Optional value2 As String = "")
      Dim SQLite As SQLiteDBFunctions
      SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)

      SVManagerDBFunctions.InsertFeatureUsageRecord(SQLite, f, key1, value1, key2, value2)

      If SQLite IsNot Nothing Then
         SQLite.Close()
      End If
   End Sub

   ''' <summary>
   ''' Replays every stored usage record to the license manager, choosing the MarkFeature overload
   ''' by how many keys are set, then calls CleanFeatureUsageRecordTable.
   ''' </summary>
   Public Sub SubmitRecordedFeatureUsageFromManager(ByVal model As XMLFile)
      Dim SQLite As SQLiteDBFunctions
      SQLite = New SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
      Dim dt As DataTable = SVManagerDBFunctions.SelectFeatureUsageList(SQLite)

      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
         For Each dr As DataRow In dt.Rows
            ' Enum.Parse throws on a code name that is not a member of the feature enum, and that
            ' exception leaves this method before CleanFeatureUsageRecordTable and Close run.
            Dim f As VendorCode.BENTLEY_FEATURE = CType([Enum].Parse(GetType(VendorCode.BENTLEY_FEATURE), dr("FeatureCode").ToString()), VendorCode.BENTLEY_FEATURE)
            Dim key1 As String = dr("Key1").ToString()
            Dim value1 As String = dr("Value1").ToString()
            Dim key2 As String = dr("Key2").ToString()
            Dim value2 As String = dr("Value2").ToString()
            Dim logTime As Date = CDate(dr("LogTime"))

            ' An empty Key1 means the feature was recorded without sub-keys, so only the feature
            ' and its log time are passed.
            If (String.IsNullOrEmpty(key1)) Then
               SYMENIAAuthorization.LicenseManager.MarkFeature(model, f, logTime)
            Else
               Dim key As VendorCode.BENTLEY_FEATURE_SUBKEY = VendorCode.BENTLEY_FEATURE_SUBKEY.APPEARANCE_OPTION
               ' The initial APPEARANCE_OPTION is overwritten by TryParse; a Key1 or Key2 that is
               ' not a sub-key name causes the row to be skipped without any MarkFeature call.
               If ([Enum].TryParse(key1, key)) Then
                  If (String.IsNullOrEmpty(key2)) Then
                     SYMENIAAuthorization.LicenseManager.MarkFeature(model, f, key, value1, logTime)
                  Else
                     Dim key3 As VendorCode.BENTLEY_FEATURE_SUBKEY = VendorCode.BENTLEY_FEATURE_SUBKEY.APPEARANCE_OPTION
                     If ([Enum].TryParse(key2, key3)) Then
                        SYMENIAAuthorization.LicenseManager.MarkFeature(model, f, key, value1, key3, value2, logTime)
                     End If
                  End If
               End If
            End If
         Next
      End If

      ' Runs after every row has been visited, including rows skipped above.
      SVManagerDBFunctions.CleanFeatureUsageRecordTable(SQLite)
      If SQLite IsNot Nothing Then
         SQLite.Close()
      End If
   End Sub

#End Region

#Region "PROJECT FILE"

   ''' <summary>
   ''' XmlIgnore keeps the serializer from touching the property, so setting it there cannot trigger
   ''' folder creation.
   ''' </summary>
   <XmlIgnore>
   Public Property ProjectFilePath As String
      Get
         Return Me.strProjectFilePath
      End Get
      Set(value As String)
         Me.strProjectFilePath = value

         ' Called on each assignment after the field has been updated, so
         ' CreateDefaultProjectFolders runs with the new path already in place.
         Me.CreateDefaultProjectFolders()
      End Set
   End Property

#End Region

#Region "SAVE FILES / SETTINGS"

   ''' <summary>
   ''' Copies settings from the legacy XML file into the registry; it runs only while the legacy
   ''' file exists and REGKEY_PERSISTENCE is absent, and any error is swallowed.
   ''' </summary>
   Public Sub ReadConfigFile()
      Try
         If File.Exists(Me.strLegacyConfigFile) AndAlso
             RegistryKeyExists(REGKEY_PERSISTENCE) = False Then
            Dim d As New Xml.XmlDocument()
            d.Load(Me.strLegacyConfigFile)
            ' Only a last child named SYMENIAGlobalConfig is read; any other document leaves the
            ' registry untouched.
            If d.LastChild.Name = "SYMENIAGlobalConfig" Then
               ' Each known node is copied only when its registry value does not exist yet, so
               ' values already in the registry are never overwritten by the legacy file, and
               ' unknown nodes are ignored.
               For Each xn As Xml.XmlNode In d.LastChild.ChildNodes
                  'translate old values into registry key specific values
                  If xn.Name = REGKEY_SHOW_INCREASING_STAGES AndAlso RegistryKeyExists(REGKEY_SHOW_INCREASING_STAGES) = False Then
                     WriteRegistryKey(REGKEY_SHOW_INCREASING_STAGES, xn.InnerText)
                  ElseIf xn.Name = REGKEY_MIXED_NOT_RECOMMENDED_WITH_SATURATED_ONLY AndAlso RegistryKeyExists(REGKEY_MIXED_NOT_RECOMMENDED_WITH_SATURATED_ONLY) = False Then
                     WriteRegistryKey(REGKEY_MIXED_NOT_RECOMMENDED_WITH_SATURATED_ONLY, xn.InnerText)
                  ElseIf xn.Name = REGKEY_ORIGINAL_INPUT_FILE_HAS_BEEN_MODIFIED_RELINK_IT_NOW AndAlso RegistryKeyExists(REGKEY_ORIGINAL_INPUT_FILE_HAS_BEEN_MODIFIED_RELINK_IT_NOW) = False Then
                     WriteRegistryKey(REGKEY_ORIGINAL_INPUT_FILE_HAS_BEEN_MODIFIED_RELINK_IT_NOW, xn.InnerText)
                  ElseIf xn.Name = REGKEY_LOCAL_INPUT_FILE_HAS_BEEN_REMOVED AndAlso RegistryKeyExists(REGKEY_LOCAL_INPUT_FILE_HAS_BEEN_REMOVED) = False Then
                     WriteRegistryKey(REGKEY_LOCAL_INPUT_FILE_HAS_BEEN_REMOVED, xn.InnerText)
                  ElseIf xn.Name = REGKEY_DISPLAY_HISTORY_LIMIT_WARNING AndAlso RegistryKeyExists(REGKEY_DISPLAY_HISTORY_LIMIT_WARNING) = False Then
                     WriteRegistryKey(REGKEY_DISPLAY_HISTORY_LIMIT_WARNING, xn.InnerText)
                  ElseIf xn.Name = REGKEY_DISPLAY_FLEXPDE_LANROREN_AUTH_MATCH_WARNING AndAlso RegistryKeyExists(REGKEY_DISPLAY_FLEXPDE_LANROREN_AUTH_MATCH_WARNING) = False Then
                     WriteRegistryKey(REGKEY_DISPLAY_FLEXPDE_LANROREN_AUTH_MATCH_WARNING, xn.InnerText)
                  ElseIf xn.Name = REGKEY_SAVE_MODEL_BEFORE_ANALYSIS AndAlso RegistryKeyExists(REGKEY_SAVE_MODEL_BEFORE_ANALYSIS) = False Then
                     WriteRegistryKey(REGKEY_SAVE_MODEL_BEFORE_ANALYSIS, xn.InnerText)
                  ElseIf xn.Name = REGKEY_ACUMESH_DAT_MESSAGE AndAlso RegistryKeyExists(REGKEY_ACUMESH_DAT_MESSAGE) = False Then
                     WriteRegistryKey(REGKEY_ACUMESH_DAT_MESSAGE, xn.InnerText)
                  ElseIf xn.Name = REGKEY_FLEXPDE_RUNTIME_UPDATE AndAlso RegistryKeyExists(REGKEY_FLEXPDE_RUNTIME_UPDATE) = False Then
                     WriteRegistryKey(REGKEY_FLEXPDE_RUNTIME_UPDATE, xn.InnerText)
                  ElseIf xn.Name = REGKEY_FLEXPDE_NOTIFICATION AndAlso RegistryKeyExists(REGKEY_FLEXPDE_NOTIFICATION) = False Then
                     WriteRegistryKey(REGKEY_FLEXPDE_NOTIFICATION, xn.InnerText)
                  ElseIf xn.Name = "RunBatchAfterSaving" AndAlso RegistryKeyExists(REGKEY_RUN_BATCH_AFTER_SAVING) = False Then
                     ' This setting uses a fixed node name that differs from its registry key
                     ' constant, unlike the other entries, which use the constant for both.
                     WriteRegistryKey(REGKEY_RUN_BATCH_AFTER_SAVING, xn.InnerText)
                  ElseIf xn.Name = REGKEY_OPEN_CLIMATE_DATA_SUMMARY AndAlso RegistryKeyExists(REGKEY_OPEN_CLIMATE_DATA_SUMMARY) = False Then
                     WriteRegistryKey(REGKEY_OPEN_CLIMATE_DATA_SUMMARY, xn.InnerText)
                  ElseIf (xn.Name = REGKEY_DEFAULT_MAX_BC_LEGEND_ITEM) AndAlso RegistryKeyExists(REGKEY_DEFAULT_MAX_BC_LEGEND_ITEM) = False Then
                     WriteRegistryKey(REGKEY_DEFAULT_MAX_BC_LEGEND_ITEM, xn.InnerText)
                  End If
               Next
            End If
         End If
      Catch ex As Exception
      End Try
   End Sub

   Public Sub WriteConfigFile()
      '   DO NOT WRITE TO XML / LEGACY FORMAT

   End Sub

   ''' <summary>
   ''' Resets the user's settings by emptying the user registry key and deleting the legacy file;
   ''' errors are swallowed, so a failure partway leaves a partial reset.
   ''' </summary>
   Public Sub UseDefault()
      Try
         ' Opened writable because values and subkeys are deleted through it; when no key is
         ' found, only the legacy file step runs.
         Dim xmlKey As Microsoft.Win32.RegistryKey = FindUserRegistryKey(True)
         If (xmlKey IsNot Nothing) Then
            Dim propertyNames() As String = xmlKey.GetValueNames()
            For Each p As String In propertyNames
               xmlKey.DeleteValue(p)
            Next

            Dim subKeyNames() As String = xmlKey.GetSubKeyNames()
            For Each s As String In subKeyNames
               xmlKey.DeleteSubKeyTree(s)
            Next

            xmlKey.Close()
         End If

         ' Deleting the legacy file also keeps ReadConfigFile from copying its values back in.
         If File.Exists(Me.strLegacyConfigFile) Then
            File.Delete(Me.strLegacyConfigFile)
         End If
      Catch ex As Exception

      End Try
   End Sub

#End Region

   ''' <summary>
   ''' Returns a writable HKEY_CURRENT_USER Software key, or Nothing if neither spelling opens; the
   ''' caller owns the key and must close it.
   ''' </summary>
   Public Shared Function GetHKCU_SoftwareKey() As Microsoft.Win32.RegistryKey
      Dim regSoftwareKey As Microsoft.Win32.RegistryKey = Nothing
      regSoftwareKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
      If regSoftwareKey Is Nothing Then
         regSoftwareKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE", True)
      End If

      Return regSoftwareKey
   End Function

End Class
End Namespace
