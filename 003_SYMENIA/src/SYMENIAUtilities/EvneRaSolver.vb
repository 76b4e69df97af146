' Launches an external solver executable from the application folder and tracks one run at a time
' through shared static state. The private ExecuteEvneRaSolver records the model ID, writes an
' unsaved model to a temp .svm file, stamps the output file's write time, and starts the process
' with the input path, output path and an option code. Callers either block in the public
' functions, which wait and decode the exit code, or poll IsEvneRaSolverFinished. That method also
' counts fresh output plus a fresh runtime file as finished while the solver stays open.
' EvneRaSolverCleanup must run after each run, or IsEvneRaSolverRunning keeps refusing new starts.
Imports System.IO
Imports System.Threading

Namespace SYMENIAUtilities
Public Class EvneRaSolver
    ''' <summary>
    ''' The file is looked up in the output file's folder. WriteRuntimeFile writes it, and
    ''' IsEvneRaSolverFinished reads one integer from its first line and divides it by 60.
    ''' </summary>
    Public Const RUNTIME_FILE As String = "slope-runtime.txt"
    Private Shared _inputModelID As String = ""
    Private Shared _tempFileName As String = ""
    Private Shared _tempFileNameSVM As String = ""
    ''' <summary>
    ''' Its StartInfo.FileName doubles as the "run tracked" flag: it is set when a solver starts and
    ''' emptied by EvneRaSolverCleanup.
    ''' </summary>
    Private Shared _process As New Process()
    Private Shared _svaToTrack As String = ""
    ''' <summary>
    ''' Holds the output file's last write time when the run started, or this 1971 default if no
    ''' output existed, so any file written later qualifies.
    ''' </summary>
    Private Shared _svaDateStampStart As Date = New Date(1971, 1, 1, 1, 1, 1)
    Public Shared WritenRunTime As Boolean = False
    ''' <summary>
    ''' Passed to the solver as the third command-line argument, as the integer 0, 1 or 2.
    ''' </summary>
    Public Enum ENTER_CODE
        NO_OPTIONS
        AUTO_EXIT
        AUTO_UPDATE_AND_EXIT
    End Enum
    ''' <summary>
    ''' The status is the last decimal digit of the process exit code, cast in declaration order
    ''' from UNKNOWN = 0 to OK_OPEN = 5. IsEvneRaSolverFinished also reports OK_OPEN when results
    ''' appear while the solver is still open.
    ''' </summary>
    Public Enum EXIT_CODE
        UNKNOWN
        FAILURE
        SUCCESS
        ACUMESH
        SKIPPED
        OK_OPEN
    End Enum
    ''' <summary>
    ''' Starts a run without waiting for it, and the caller then polls IsEvneRaSolverFinished. With
    ''' isSavedOnDisk False the model is first written to a temp file.
    ''' </summary>
    Public Shared Sub ExecuteEvneRaSolver(objSYMENIAModel As SYMENIA.Model.LanroRenModel, isSavedOnDisk As Boolean, inputFileName As String, outputFileName As String, mre As Object)
        ExecuteEvneRaSolver(objSYMENIAModel, isSavedOnDisk, inputFileName, outputFileName, ENTER_CODE.NO_OPTIONS, mre, False)
    End Sub

    Public Shared Sub StopTrackingEvneRaSolver()
        EvneRaSolverCleanup()
    End Sub

    ''' <summary>
    ''' Any status not listed falls through to "None".
    ''' </summary>
    Public Shared Function SolverStatusStringValue(status As SVSOLVER_TASK_STATUS) As String
        Select Case status
            Case SVSOLVER_TASK_STATUS.IN_QUEUE : Return "Queued"
            Case SVSOLVER_TASK_STATUS.NONE : Return "None"
            Case SVSOLVER_TASK_STATUS.PROCESSING : Return "Processing..."
            Case SVSOLVER_TASK_STATUS.SUCCESS : Return "Success"
            Case SVSOLVER_TASK_STATUS.TASK_ERROR : Return "Error(s) encountered"
            Case SVSOLVER_TASK_STATUS.USER_PENDING : Return "Pending"
            Case SVSOLVER_TASK_STATUS.USER_STOPPED : Return "Stopped by user"
            Case Else : Return "None"
        End Select
    End Function

    ''' <summary>
    ''' A run counts as open while a started process has not been cleaned up. Otherwise it counts as
    ''' open if the window lookup finds the current model ID in brackets, which also catches a
    ''' solver opened outside this class.
    ''' </summary>
    Public Shared Function IsEvneRaSolverRunning() As Boolean
        If Not String.IsNullOrEmpty(_process.StartInfo.FileName) Then Return True
        If String.IsNullOrEmpty(_inputModelID) Then Return False
        If GlobalSettings.SYMENIA_Config.FindEvneRaWindow("[" & _inputModelID & "]") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Makes up to 11 attempts (retries 10 down to 0), 200 ms apart, on any exception such as a
    ''' locked file, and returns silently after the last one. FileMode.Create replaces earlier
    ''' contents.
    ''' </summary>
    Public Shared Sub WriteRuntimeFile(path As String, runtime As Integer)
        Dim retries As Integer = 10
        While retries >= 0
            Try
                Using slopeRuntime As New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.Write)
                    Using writer As New StreamWriter(slopeRuntime)
                        writer.WriteLine(runtime)
                        Exit While
                    End Using
                End Using
            Catch e As Exception
                Thread.Sleep(200)
                retries -= 1
            End Try
        End While
    End Sub

    Public Shared Function IsEvneRaSolverFinished(ByRef exitCode As EXIT_CODE, ByRef totalRunTime As Double) As Boolean
        If Not IsEvneRaSolverRunning() Then Throw New InvalidOperationException("Solver is not running!")
        If _process.HasExited Then
            ' The exit code is runtime * 10 + status digit. For example, 12342 gives runtime 1234
            ' and status 2 (SUCCESS), and totalRunTime = Round(1234 / 60, 3) = 20.567.
            Dim runtime As Integer = _process.ExitCode \ 10
            Dim [exit] As Integer = _process.ExitCode Mod 10
            totalRunTime = Math.Round(runtime / 60, 3)
            exitCode = CType([exit], EXIT_CODE)
            ' Clearing the tracking here lets the next ExecuteEvneRaSolver start.
            EvneRaSolverCleanup()
            Return True
        Else
            Dim runtime As Integer = 0
            Dim runtimePath As String = Path.GetDirectoryName(_svaToTrack) & "\" & EvneRaSolver.RUNTIME_FILE
            ' Both files must be newer than the start stamp, so results left by an earlier run are
            ' not taken for this one.
            If File.Exists(_svaToTrack) AndAlso File.GetLastWriteTime(_svaToTrack) > _svaDateStampStart AndAlso
               File.Exists(runtimePath) AndAlso File.GetLastWriteTime(runtimePath) > _svaDateStampStart Then
                Dim retries As Integer = 10
                While retries >= 0
                    Try
                        Using slopeRuntime As New FileStream(runtimePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                            Using reader As New StreamReader(slopeRuntime)
                                ' A failed parse uses up an attempt without sleeping, while an
                                ' exception sleeps 200 ms. On OK_OPEN the run stays tracked,
                                ' because cleanup is not called.
                                If Integer.TryParse(reader.ReadLine(), runtime) AndAlso totalRunTime > -1 Then
                                    totalRunTime = Math.Round(runtime / 60, 3)
                                    exitCode = EXIT_CODE.OK_OPEN
                                    Return True
                                End If
                                retries -= 1
                            End Using
                        End Using
                    Catch e As Exception
                        Thread.Sleep(200)
                        retries -= 1
                    End Try
                End While
            Else
                Return False
            End If
            ' All attempts failed, so the run is reported as not finished yet.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Blocks until the solver exits. No model is passed, so the non-SOLROTOR executable is always used.
    ''' Any exception, including a missing executable, becomes FAILURE, and tracking is cleared
    ''' either way.
    ''' </summary>
    Public Shared Function ExecuteEvneRaSolver(inputFileName As String, outputFileName As String, options As ENTER_CODE, mre As AutoResetEvent, ByRef totalRunTime As Double) As EXIT_CODE
        Try
            ExecuteEvneRaSolver(Nothing, True, inputFileName, outputFileName, options, mre, False)
            ' The private start returns without starting when a solver was already open, and its
            ' cleanup has emptied FileName, so that case ends here as FAILURE.
            If String.IsNullOrEmpty(_process.StartInfo.FileName) Then Return EXIT_CODE.FAILURE
            ' Blocks the calling thread, with no timeout, until the solver exits.
            _process.WaitForExit()
            Dim runtime As Integer = _process.ExitCode \ 10
            Dim [exit] As Integer = _process.ExitCode Mod 10
            totalRunTime = Math.Round(runtime / 60, 3)
            Return CType([exit], EXIT_CODE)
        Catch e As Exception
            Return EXIT_CODE.FAILURE
        Finally
            EvneRaSolverCleanup()
        End Try
    End Function

    ''' <summary>
    ''' Same as above, but isSolrotor picks the SOLROTOR executable and the window can be hidden.
    ''' </summary>
    Public Shared Function ExecuteEvneRaSolver(inputFileName As String, outputFileName As String, options As ENTER_CODE, mre As AutoResetEvent, isSolrotor As Boolean, ByRef totalRunTime As Double, Optional ByVal blnShowSlopeSolverDialog As Boolean = True) As EXIT_CODE
        Try
            ' Passing blnShowSlopeSolverDialog as False starts the solver with a hidden window.
            ExecuteEvneRaSolver(Nothing, True, inputFileName, outputFileName, options, mre, isSolrotor, blnShowSlopeSolverDialog)
            If String.IsNullOrEmpty(_process.StartInfo.FileName) Then Return EXIT_CODE.FAILURE
            _process.WaitForExit()
            Dim runtime As Integer = _process.ExitCode \ 10
            Dim [exit] As Integer = _process.ExitCode Mod 10
            totalRunTime = Math.Round(runtime / 60, 3)
            Return CType([exit], EXIT_CODE)
        Catch e As Exception
            Return EXIT_CODE.FAILURE
        Finally
            EvneRaSolverCleanup()
        End Try
    End Function

    ''' <summary>
    ''' The model ID is set first because the window lookup in IsEvneRaSolverRunning searches for
    ''' it.
    ''' </summary>
    Private Shared Sub ExecuteEvneRaSolver(objSYMENIAModel As SYMENIA.Model.LanroRenModel, isSavedOnDisk As Boolean, inputFileName As String, outputFileName As String,
                                            options As ENTER_CODE, mre As Object, isSolrotor As Boolean, Optional ByVal blnShowSlopeSolver As Boolean = True)
        If objSYMENIAModel IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource IsNot Nothing Then
            _inputModelID = objSYMENIAModel.svFEModelDataSource.ModelID
        Else
            _inputModelID = Path.GetFileNameWithoutExtension(inputFileName)
        End If

        ' This cleanup also wipes the ID just set and empties FileName, which tells the blocking
        ' callers that nothing started.
        If IsEvneRaSolverRunning() Then
            EvneRaSolverCleanup()
            MessageBox.Show("Solver is already open for this model, please close it first!", GlobalSettings.Language.Translate(GlobalSettings.SoftwareName), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ' GetTempFileName creates an empty file. The .svm path built from it is the one written
        ' and handed to the solver, and cleanup deletes both.
        _tempFileName = Path.GetTempFileName()
        _tempFileNameSVM = _tempFileName & "." & GlobalSettings.FILEEXT_SVM
        If objSYMENIAModel IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource IsNot Nothing Then
            objSYMENIAModel.svFEModelDataSource.DateExecuted = Date.Now
            ' SOLROTOR master models and pseudo-3D analyses always go to the SOLROTOR solver, whatever the
            ' caller passed.
            If objSYMENIAModel.svFEModelDataSource.IsSOLROTORMaster OrElse objSYMENIAModel.svFEModelDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis Then isSolrotor = True
            If Not isSavedOnDisk Then
                ' Locking mre during the write keeps other code that locks the same object from
                ' touching the model mid-write.
                If mre IsNot Nothing Then Monitor.Enter(mre)
                Try
                    objSYMENIAModel.Write(_tempFileNameSVM)
                Finally
                    If mre IsNot Nothing Then Monitor.Exit(mre)
                End Try
            End If
        End If
        _svaToTrack = outputFileName
        If File.Exists(outputFileName) Then
            ' The stamp is taken before the start, so IsEvneRaSolverFinished only accepts output
            ' written afterwards.
            _svaDateStampStart = File.GetLastWriteTime(outputFileName)
        Else
            _svaDateStampStart = New Date(1971, 1, 1, 1, 1, 1)
        End If
        ' The executable must sit in the application's own folder; otherwise the Else branch
        ' throws.
        Dim solver As String = If(isSolrotor, "SOLROTORSolver.exe", "PLAXISLESlopeStability.exe")
        If File.Exists(Path.GetDirectoryName(Application.ExecutablePath) & "\" & solver) Then
            ' Each run gets a fresh Process, so HasExited and ExitCode refer to this run.
            _process.Dispose()
            _process = New Process()
            _process.StartInfo.FileName = Path.GetDirectoryName(Application.ExecutablePath) & "\" & solver
            If isSavedOnDisk Then
                ' The arguments take the form "in.svm" "out.sva" 1, which requests AUTO_EXIT. A
                ' model written to temp passes the temp .svm path instead.
                _process.StartInfo.Arguments = """" & inputFileName & """ """ & outputFileName & """ " & CInt(options)
            Else
                _process.StartInfo.Arguments = """" & _tempFileNameSVM & """ """ & outputFileName & """ " & CInt(options)
            End If
            If objSYMENIAModel IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource?.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis Then
                _process.StartInfo.Arguments &= " -tmp"
            End If
            If Not blnShowSlopeSolver Then
                _process.StartInfo.CreateNoWindow = True
                _process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                Miscelllaneous.EnsureProcessCanRunThroughSymlink(_process)
            Else
                _process.StartInfo.UseShellExecute = False
            End If
            _process.Start()
            ' Resets the flag for the new run.
            WritenRunTime = False
        Else
            EvneRaSolverCleanup()
            ' The blocking overloads turn this exception into FAILURE; the void overload passes it
            ' to its caller.
            Throw New Exception("Solver does not exist: " & solver)
        End If
    End Sub

    ''' <summary>
    ''' Resets these fields and deletes the temp files where possible; the process, the output path
    ''' and the start stamp stay as they are.
    ''' </summary>
    Private Shared Sub EvneRaSolverCleanup()
        Try
            ' If the first delete throws, the second is skipped, but the fields below are still
            ' reset.
            If _tempFileName <> "" Then File.Delete(_tempFileName)
            If _tempFileNameSVM <> "" Then File.Delete(_tempFileNameSVM)
        Catch
        End Try
        _process.StartInfo.FileName = ""
        _inputModelID = ""
        _tempFileName = ""
        _tempFileNameSVM = ""
    End Sub
End Class
End Namespace
