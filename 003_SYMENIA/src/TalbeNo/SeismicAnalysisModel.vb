' Builds a seismic analysis model from project controls, analysis controls, soil, file, body-force
' and 2D/3D mesh managers, then writes the external solver's text input files and launches the
' solver executable. The writer methods each delete and recreate one file, mostly under
' DynamicFileManager.FileDirectoryInput, and return False if writing throws. The general-controls
' writer calls Update first so the file manager reflects the current project controls. The three
' run methods build the same command line, and two of them keep the started process in the shared
' _process field. RunSeismicAnalysisWithTrace additionally polls that process and a result-file
' check until the solver exits.
Imports System.Threading

Namespace TalbeNo
   <Serializable> Public Class SeismicAnalysisModel
      Implements ISeismicAnalysisModel

      ''' <summary>
      ''' The constructor creates all seven component objects. Every wrapper, writer and run method
      ''' below uses them without checking for Nothing, so a setter that assigns Nothing makes those
      ''' calls throw.
      ''' </summary>
      Private m_symeniaDynamicProjectControls As SeismicProjectControls
      Private m_symeniaDynamicAnalysisControls As SeismicAnalysisControls
      Private m_symeniaDynamicSoilManager As SeismicSoilManager
      Private m_symeniaDynamicFileManager As SeismicFileManager
      Private m_symeniaDynamicBodyForce As SeismicBodyForce
      Private m_symeniaSeismicMeshDataManager As SeismicMeshDataManager
      Private m_symeniaSeismicMeshDataManager3D As SeismicMeshDataManager3D
      ''' <summary>
      ''' Extra solver arguments, appended directly after the closing quote of the project name on
      ''' the command line. There is no separating space, so a non-empty value must start with one.
      ''' </summary>
      Private m_symeniaSeismicAnalysisControls As String

      Public Sub New()
         m_symeniaDynamicProjectControls = New SeismicProjectControls
         m_symeniaDynamicSoilManager = New SeismicSoilManager
         m_symeniaDynamicAnalysisControls = New SeismicAnalysisControls
         m_symeniaDynamicFileManager = New SeismicFileManager
         m_symeniaDynamicBodyForce = New SeismicBodyForce
         m_symeniaSeismicMeshDataManager = New SeismicMeshDataManager
         m_symeniaSeismicMeshDataManager3D = New SeismicMeshDataManager3D
         ' Each run method overwrites this default from
         ' DynamicProjectControls.SeismicAnalysisControl before it builds the command line.
         m_symeniaSeismicAnalysisControls = " 1234"
      End Sub

#Region "Properties"
      Public Property DynamicProjectControls() As SeismicProjectControls Implements ISeismicAnalysisModel.DynamicProjectControls
         Get
            Return m_symeniaDynamicProjectControls
         End Get
         Set(ByVal Value As SeismicProjectControls)
            m_symeniaDynamicProjectControls = Value
         End Set
      End Property

      Public Property DynamicAnalysisControls() As SeismicAnalysisControls Implements ISeismicAnalysisModel.DynamicAnalysisControls
         Get
            Return m_symeniaDynamicAnalysisControls
         End Get
         Set(ByVal Value As SeismicAnalysisControls)
            m_symeniaDynamicAnalysisControls = Value
         End Set
      End Property

      ''' <summary>
      ''' XmlSerializer skips this property, so after an XML round trip the model keeps the new,
      ''' empty manager created by the constructor instead of the saved one.
      ''' </summary>
      <Xml.Serialization.XmlIgnore()>
      Public Property DynamicSoilManager() As SeismicSoilManager Implements ISeismicAnalysisModel.DynamicSoilManager
         Get
            Return m_symeniaDynamicSoilManager
         End Get
         Set(ByVal Value As SeismicSoilManager)
            m_symeniaDynamicSoilManager = Value
         End Set
      End Property

      ''' <summary>
      ''' Like the soil manager, this is skipped by XmlSerializer, so a deserialized model has the
      ''' fresh file manager from the constructor until Update or the setter gives it data.
      ''' </summary>
      <Xml.Serialization.XmlIgnore()>
      Public Property DynamicFileManager() As SeismicFileManager Implements ISeismicAnalysisModel.DynamicFileManager
         Get
            Return m_symeniaDynamicFileManager
         End Get
         Set(ByVal Value As SeismicFileManager)
            m_symeniaDynamicFileManager = Value
         End Set
      End Property

      Public Property DynamicBodyForce() As SeismicBodyForce Implements ISeismicAnalysisModel.DynamicBodyForce
         Get
            Return m_symeniaDynamicBodyForce
         End Get
         Set(ByVal Value As SeismicBodyForce)
            m_symeniaDynamicBodyForce = Value
         End Set
      End Property

      Public Property SeismicMeshDataManager() As SeismicMeshDataManager Implements ISeismicAnalysisModel.SeismicMeshDataManager
         Get
            Return m_symeniaSeismicMeshDataManager
         End Get
         Set(ByVal Value As SeismicMeshDataManager)
            m_symeniaSeismicMeshDataManager = Value
         End Set
      End Property

      Public Property SeismicMeshDataManager3D() As SeismicMeshDataManager3D Implements ISeismicAnalysisModel.SeismicMeshDataManager3D
         Get
            Return m_symeniaSeismicMeshDataManager3D
         End Get
         Set(ByVal Value As SeismicMeshDataManager3D)
            m_symeniaSeismicMeshDataManager3D = Value
         End Set
      End Property

      ''' <summary>
      ''' Setting this has no effect on a later run, because every run method first replaces the
      ''' field with DynamicProjectControls.SeismicAnalysisControl.
      ''' </summary>
      Public Property SeismicAnalysisModelControls As String Implements ISeismicAnalysisModel.SeismicAnalysisModelControls 'List of solver arguments
         Get
            Return m_symeniaSeismicAnalysisControls
         End Get
         Set(ByVal Value As String)
            m_symeniaSeismicAnalysisControls = Value
         End Set
      End Property
#End Region

#Region "Wrappers for SoilManager"
      'Materials
      Public Property SYMENIAMaterials() As List(Of SeismicOneSoil)
         Get
            ' This and the soil wrappers below forward to whatever object the DynamicSoilManager
            ' setter last assigned, not to a copy.
            Return m_symeniaDynamicSoilManager.SYMENIAMaterials
         End Get
         Set(ByVal Value As List(Of SeismicOneSoil))
            m_symeniaDynamicSoilManager.SYMENIAMaterials = Value
         End Set
      End Property

      Public Sub AddSoil(ByVal s As SeismicOneSoil)
         m_symeniaDynamicSoilManager.AddSoil(s)
      End Sub

      Public Sub RemoveSoil(ByVal s As SeismicOneSoil)
         m_symeniaDynamicSoilManager.RemoveSoil(s)
      End Sub

      Public Sub RemoveSoilByIndex(ByVal i As Integer)
         m_symeniaDynamicSoilManager.RemoveSoilByIndex(i)
      End Sub

      Public Sub ClearAllMaterials()
         m_symeniaDynamicSoilManager.ClearAllMaterials()
      End Sub
#End Region

#Region "Management of Files and Databases"

      ''' <summary>
      ''' Passes the current project controls to the file manager. WriteSeismicGeneralControls calls
      ''' this first, so the file names and directories it reads are refreshed; the other writers
      ''' use whatever state the file manager already holds.
      ''' </summary>
      Public Sub Update()
         m_symeniaDynamicFileManager.Update(DynamicProjectControls)
      End Sub
#End Region

#Region "Running of Seismic Analysis"

      <Obsolete("Don't use this routine any more.")>
      Public Function RunSeismicDataValidation() As Boolean Implements ISeismicAnalysisModel.RunSeismicDataValidation
         ' The argument string is taken from the project controls, and the shared field is
         ' overwritten as a side effect.
         m_symeniaSeismicAnalysisControls = DynamicProjectControls.SeismicAnalysisControl
         Dim bRtn As Boolean
         Dim solverName As String
         Dim projectPath As String
         Dim projectName As String
         solverName = DynamicProjectControls.SeismicExecutableSolver
         projectPath = DynamicProjectControls.ProjectPath
         projectName = DynamicProjectControls.ProjectName
         ' The path is joined with a literal backslash, so SeismicExecutablePath should not end
         ' with one. For example, "C:\Solvers" and "seis.exe" give "C:\Solvers\seis.exe".
         Dim strSolver As String = DynamicProjectControls.SeismicExecutablePath & "\" & solverName
         If System.IO.File.Exists(strSolver) Then
            Dim pidModel As New Process
            pidModel.EnableRaisingEvents = True
            pidModel.StartInfo.FileName = DynamicProjectControls.SeismicExecutablePath & "\" & solverName
            ' For example, path C:\Job, name Dam and controls " -v" produce the argument string
            ' "C:\Job" "Dam" -v. This variant passes ProjectPath, while the other run methods pass
            ' ProjectExecutePath.
            pidModel.StartInfo.Arguments = """" & projectPath & """" & " " & """" & projectName & """" & m_symeniaSeismicAnalysisControls
            pidModel.StartInfo.UseShellExecute = False
            pidModel.Start()
            ' The handle is released right after start, so this method neither waits for the
            ' solver nor learns how it ended. True only means the executable was found and
            ' started.
            pidModel.Dispose()
            bRtn = True
         Else
            MessageBox.Show(" Solver does not exist!")
            bRtn = False
         End If
         Return bRtn
      End Function

      Public Function RunSeismicAnalysis() As Boolean Implements ISeismicAnalysisModel.RunSeismicAnalysis
         ' Starts the solver and returns True as soon as it is launched, without waiting. The
         ' process stays in _process for a later cleanup.
         Dim bRtn As Boolean = True
         Dim solverName As String
         Dim projectPath As String
         Dim projectName As String
         solverName = DynamicProjectControls.SeismicExecutableSolver
         projectPath = DynamicProjectControls.ProjectExecutePath
         projectName = DynamicProjectControls.ProjectName
         m_symeniaSeismicAnalysisControls = DynamicProjectControls.SeismicAnalysisControl
         Dim strSolver As String = DynamicProjectControls.SeismicExecutablePath & "\" & solverName
         If System.IO.File.Exists(strSolver) Then
            ' Closes and disposes any process kept from an earlier run before the field is
            ' replaced, so the old handle is not left open.
            Call SVSeismicSolverCleanup()
            Me._process = New Process()
            Me._process.EnableRaisingEvents = True
            ' The working directory is the solver's own folder, so relative paths the solver opens
            ' are resolved there. The project location is passed explicitly in the arguments.
            Me._process.StartInfo.WorkingDirectory = DynamicProjectControls.SeismicExecutablePath
            Me._process.StartInfo.FileName = DynamicProjectControls.SeismicExecutablePath & "\" & solverName
            Me._process.StartInfo.Arguments = """" & projectPath & """" & " " & """" & projectName & """" & m_symeniaSeismicAnalysisControls
            Me._process.StartInfo.UseShellExecute = False
            Me._process.Start()
         Else
            MessageBox.Show(" Solver does not exist!")
            bRtn = False
         End If
         Return bRtn
      End Function

      Public Function RunSeismicAnalysisWithTrace() As Boolean Implements ISeismicAnalysisModel.RunSeismicAnalysisWithTrace
         Dim bRtn As Boolean
         Dim solverName As String
         Dim projectPath As String
         Dim projectName As String
         solverName = DynamicProjectControls.SeismicExecutableSolver
         projectPath = DynamicProjectControls.ProjectExecutePath
         projectName = DynamicProjectControls.ProjectName
         m_symeniaSeismicAnalysisControls = DynamicProjectControls.SeismicAnalysisControl

         Try
            ' A missing executable shows a message box and returns False at once, before the Try
            ' block's polling loop is reached.
            If System.IO.File.Exists(DynamicProjectControls.SeismicExecutablePath & "\" & solverName) Then
               Call SVSeismicSolverCleanup()
               Me._process = New Process()
               Me._process.EnableRaisingEvents = True
               Me._process.StartInfo.WorkingDirectory = DynamicProjectControls.SeismicExecutablePath
               Me._process.StartInfo.FileName = DynamicProjectControls.SeismicExecutablePath & "\" & solverName

               ' The project path and the project name are quoted in this call.
               Me._process.StartInfo.Arguments = """" & projectPath & """" & " " & """" & projectName & """" & m_symeniaSeismicAnalysisControls
               Me._process.StartInfo.UseShellExecute = False

               Me._process.Start()

            Else
               MessageBox.Show(" Solver does not exist!")
               Return False
            End If

            Dim bFlag As Boolean = False
            Dim bSolverHasExited As Boolean = False
            Dim bSolverIsFinished As Boolean = False


            While bFlag = False
               ' Polls every 500 ms. The loop has no timeout, so it runs for as long as the solver
               ' process stays alive.
               Thread.Sleep(500)
               ' Pumps pending UI messages so the window stays responsive during the wait. Other
               ' UI event handlers can run in the middle of this method while it does.
               Application.DoEvents()

               'Check state of solver
               bSolverHasExited = Me._process.HasExited
               ' The result-file check runs on every poll, even while the process is still
               ' running. Only its value from the final poll, taken after the exit was seen,
               ' becomes the return value.
               bSolverIsFinished = IsModelProcessFinished()

               ' A run counts as done only when the process has exited and the result-file check
               ' also passes. If the process exits without a finished result it is treated as
               ' canceled, its handle is cleaned up, and the method returns False.
               If bSolverHasExited AndAlso bSolverIsFinished Then
                  'Solver Done
                  bFlag = True
                  Call SVSeismicSolverCleanup()
               ElseIf bSolverHasExited = True AndAlso bSolverIsFinished = False Then
                  'Solver canceled
                  bFlag = True
                  Call SVSeismicSolverCleanup()

               ElseIf bSolverHasExited = False Then
                  'solver still running

               End If

            End While
            ' Flushes UI messages queued during the last sleep before the method returns.
            Application.DoEvents()
            ' True only if the last poll saw both an exited process and a finished result. An exit
            ' without a finished result returns False.
            bRtn = bSolverIsFinished
         Catch ex As Exception
            ' Any exception while starting or polling releases the process handle and reports
            ' failure instead of propagating.
            Call SVSeismicSolverCleanup()
            bRtn = False
         End Try

         Return bRtn
      End Function

      Private Function IsModelProcessFinished() As Boolean
         Dim bSolverIsFinished As Boolean = True
         ' The model file path is ProjectPath\ProjectName.svm. The execute path and the two enum
         ' values are passed along, so what counts as finished is decided entirely by
         ' CheckModelResultFile.
         bSolverIsFinished = SYMENIA.SYMENIAUtilities.Miscelllaneous.CheckModelResultFile(DynamicProjectControls.ProjectPath & "\" & DynamicProjectControls.ProjectName & ".svm", DynamicProjectControls.ProjectExecutePath, GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC, GlobalSettings.SOLVER.SEISMIC)

         Return bSolverIsFinished
      End Function

      ''' <summary>
      ''' Shared by RunSeismicAnalysis, RunSeismicAnalysisWithTrace and the cleanup routine. Only
      ''' those two run methods assign it.
      ''' </summary>
      Private _process As Process = Nothing

      Private Sub SVSeismicSolverCleanup()
         ' Close and Dispose are called, but the field is not reset to Nothing, so it still refers
         ' to the released process afterward.
         If Me._process Is Nothing = False Then
            Me._process.Close()
            Me._process.Dispose()
         End If
      End Sub

      Private Sub WriteSeismicSolverArguments(ByVal path As String, ByVal args As String)
         ' Replaces any existing "solver arguments.txt" in the given folder with the argument
         ' string written as a single line.
         Dim strFile As String = path & "\solver arguments.txt"
         If System.IO.File.Exists(strFile) Then System.IO.File.Delete(strFile)
         Dim writer As New System.IO.StreamWriter(strFile)
         writer.WriteLine(args)
         writer.Close()
      End Sub

      Public Function WriteSeismicGeneralControls(ByVal officeModel As Model.LanroRenModel) As Boolean Implements ISeismicAnalysisModel.WriteSeismicGeneralControls
         ' Refreshes the file manager from the project controls so the file names and directories
         ' read below are current.
         Call Update()
         Dim bRtn As Boolean

         Dim path As String = DynamicProjectControls.ProjectExecutePath
         Dim strProject As String = DynamicProjectControls.ProjectName
         Dim projectDate As String = DynamicProjectControls.ProjectDate.ToString
         ' FileDirectoryInput is concatenated directly with the file name, so it must already end
         ' with a path separator. For example, "C:\Job\in\" and project "Dam" give
         ' "C:\Job\in\Dam.temp".
         Dim strFilePath As String = DynamicFileManager.FileDirectoryInput & strProject & ".temp"
         If System.IO.File.Exists(strFilePath) Then
            System.IO.File.Delete(strFilePath)
         End If
         ' The StreamWriter is created outside the Try block, so a failure to open the file throws
         ' to the caller instead of returning False.
         Dim writer As New System.IO.StreamWriter(strFilePath, False)
         Dim msg As String = ""
         Try
            Dim i As Integer
            msg = "Seismic Project General Controls> " & strProject & " Date> " & projectDate
            writer.WriteLine(msg)
            msg = "Project> " & path & "\" & strProject
            writer.WriteLine(msg)
            msg = "Solver> " & DynamicProjectControls.SeismicExecutablePath & "\" & DynamicProjectControls.SeismicExecutableSolver
            writer.WriteLine(msg)
            msg = "Method> " & DynamicAnalysisControls.AnalysisMethod
            writer.WriteLine(msg)
            Dim damping As Double = DynamicAnalysisControls.DampingRatio
            ' Concatenating a Double with & formats it using the current culture. Under a
            ' comma-decimal culture, 0.05 is written as "0,05", unlike the InvariantCulture lines
            ' further down.
            msg = "DampingRatio> " & damping
            writer.WriteLine(msg)
            ' Added Aug 17, 2011
            Dim minMaxfrequency As Double = DynamicAnalysisControls.Minfrequency
            msg = "MinFrequency> " & minMaxfrequency
            writer.WriteLine(msg)
            ' Added Aug 19, 2011
            Dim maxfrequency As Double = DynamicAnalysisControls.Maxfrequency
            msg = "MaxFrequency> " & maxfrequency
            writer.WriteLine(msg)
            ' Added March 11,2017
            Dim gravityAcceleration As Double = officeModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.G0
            msg = "GravityAcceleration> " & gravityAcceleration
            writer.WriteLine(msg)
            ' Method-specific parameters are written only for the exact strings "Newmark" and
            ' "HHT-Alpha". Any other method name gets no extra lines.
            If DynamicAnalysisControls.AnalysisMethod = "Newmark" Then
               Dim alfa As Double = DynamicAnalysisControls.NewmarkAlfa
               Dim delta As Double = DynamicAnalysisControls.NewmarkDelta
               msg = "NewmarkAlfa> " & alfa
               writer.WriteLine(msg)
               msg = "NewmarkDelta> " & delta
               writer.WriteLine(msg)
            ElseIf DynamicAnalysisControls.AnalysisMethod = "HHT-Alpha" Then
               Dim hhtalpha As Double = DynamicAnalysisControls.HHTAlpha
               msg = "HHT-Alpha> " & hhtalpha
               writer.WriteLine(msg)
            End If
            ' Written under the key MinOutputTimeSteps, although the value is the seismic
            ' settings' TimeStepCount.
            Dim outputTimeSteps As Integer = officeModel.svFEModelDataSource.SVSeismicSettings.TimeStepCount
            msg = "MinOutputTimeSteps> " & outputTimeSteps
            writer.WriteLine(msg)

            ' A three-dimensional model points the solver at the 3D mesh file name, and every
            ' other system type uses the 2D one.
            If officeModel.svFEModelDataSource.SystemType = symenia.SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
               msg = "Mesh> " & DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameMesh3D
            Else
               msg = "Mesh> " & DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameMesh
            End If
            writer.WriteLine(msg)
            msg = "Soils> " & DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameDynamicSoilModels
            writer.WriteLine(msg)
            msg = "BodyForces> " & DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameDynamicBodyForce
            writer.WriteLine(msg)

            ' The count line is followed by one path per entry, so the solver can read exactly
            ' that many lines. A Nothing list omits the whole section, count line included.
            If DynamicFileManager.FilenameDynamicNodalForces Is Nothing = False Then
               msg = "ForceFunctions> " & DynamicFileManager.FilenameDynamicNodalForces.Count
               writer.WriteLine(msg)
               For i = 0 To DynamicFileManager.FilenameDynamicNodalForces.Count - 1
                  ' The index is appended after the extension. For example, entry 0 named "pulse"
                  ' in "C:\in\" becomes "C:\in\pulse.frc0".
                  msg = DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameDynamicNodalForces(i) & ".frc" & CStr(i)
                  writer.WriteLine(msg)
               Next
            End If

            If DynamicFileManager.FilenameDynamicResponse Is Nothing = False Then
               msg = "Response> " & DynamicFileManager.FilenameDynamicResponse.Count
               writer.WriteLine(msg)
               For i = 0 To DynamicFileManager.FilenameDynamicResponse.Count - 1
                  ' Response files are placed under the output directory rather than the input
                  ' one, again with the index after ".rsp".
                  msg = DynamicFileManager.FileDirectoryOutput & DynamicFileManager.FilenameDynamicResponse(i) & ".rsp" & CStr(i)
                  writer.WriteLine(msg)
               Next
            End If

            Dim sNodalIndex As Integer
            Dim sNodalX As Double
            Dim sNodalY As Double
            Dim sNodalZ As Double
            Dim nodalCentimation As String
            If DynamicFileManager.FilenameNodalHistories Is Nothing = False Then
               msg = "Histories> " & DynamicFileManager.FilenameNodalHistories.Count
               writer.WriteLine(msg)
               For i = 0 To DynamicFileManager.FilenameNodalHistories.Count - 1
                  sNodalIndex = DynamicFileManager.FilenameNodalHistories(i).Nodal_Index
                  sNodalX = DynamicFileManager.FilenameNodalHistories(i).Nodal_X
                  sNodalY = DynamicFileManager.FilenameNodalHistories(i).Nodal_Y
                  sNodalZ = DynamicFileManager.FilenameNodalHistories(i).Nodal_Z
                  ' Each history's output path is the output directory, plus the entry's
                  ' RenderFilename, plus ".txt".
                  nodalCentimation = DynamicFileManager.FileDirectoryOutput & DynamicFileManager.FilenameNodalHistories(i).RenderFilename & ".txt"
                  If officeModel.svFEModelDataSource.SystemType = symenia.SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                     ' InvariantCulture keeps '.' as the decimal separator. For example, node 12
                     ' at (1.5, 2) in a 2D model is written as "Nodal Index> 12, X> 1.5, Y>2,
                     ' Path>...".
                     msg = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Nodal Index> {0}, X> {1}, Y>{2}, Z>{3}, Path>{4}", sNodalIndex, sNodalX, sNodalY, sNodalZ, nodalCentimation)
                  Else
                     msg = String.Format(System.Globalization.CultureInfo.InvariantCulture, "Nodal Index> {0}, X> {1}, Y>{2}, Path>{3}", sNodalIndex, sNodalX, sNodalY, nodalCentimation)
                  End If

                  writer.WriteLine(msg)
               Next
            End If

            ' The ResultFile line is written only when a matching plot is found. If there is none,
            ' this prefix is never written and the file goes straight to EndOfFile.
            msg = "ResultFile> "
            If officeModel.svFEModelDataSource.OutputSettings.PlotSettingList IsNot Nothing AndAlso officeModel.svFEModelDataSource.OutputSettings.PlotSettingList.Count > 0 Then
               For i = 0 To officeModel.svFEModelDataSource.OutputSettings.PlotSettingList.Count - 1
                  Dim aPlot As symenia.SVSFEModels.GeneralDEF.PLOT_SETTINGS = officeModel.svFEModelDataSource.OutputSettings.PlotSettingList(i)
                  If aPlot IsNot Nothing Then
                     ' Only the first plot that is both an Output_File and an ACUMESH_FILE is
                     ' used, and Exit For stops the search so at most one ResultFile line appears.
                     If aPlot.PlotType = symenia.SVSFEModels.GeneralDEF.PLOT_TYPES.Output_File AndAlso aPlot.TypeIndex = symenia.SVSFEModels.GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then
                        msg = msg & aPlot.Title & ".dat"
                        writer.WriteLine(msg)
                        Exit For
                     End If
                  End If
               Next
            End If
            msg = "EndOfFile "
            writer.WriteLine(msg)
            ' The writer is closed on both paths, and any exception makes the method
            ' return False.
            writer.Close()
            bRtn = True
         Catch ex As Exception
            writer.Close()
            bRtn = False
         End Try
         Return bRtn
      End Function

      Public Function WriteSeismicSoilModels(ByVal officeModel As Model.LanroRenModel) As Boolean Implements ISeismicAnalysisModel.WriteSeismicSoilModels

         Dim strDesc As String = DynamicProjectControls.ProjectDescription
         Dim bRtn As Boolean
         Dim strProject As String = DynamicProjectControls.ProjectName
         Dim projectDate As String = DynamicProjectControls.ProjectDate.ToString
         ' Soil models go to FileDirectoryInput plus FilenameDynamicSoilModels, with the same
         ' trailing-separator requirement as the general-controls file.
         Dim strFilePath As String = DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameDynamicSoilModels
         If System.IO.File.Exists(strFilePath) Then
            System.IO.File.Delete(strFilePath)
         End If
         Dim writer As New System.IO.StreamWriter(strFilePath)
         Dim msg As String = ""
         Try
            ' TotalModels counts every material, including ones that the loop below writes no data
            ' line for.
            Dim numModels As Integer = DynamicSoilManager.SYMENIAMaterials.Count
            Dim i As Integer
            msg = "Dynamic Soil Models: " & strProject & " Date: " & projectDate
            writer.WriteLine(msg)
            msg = "TotalModels: " & numModels
            writer.WriteLine(msg)
            msg = "ModelName,  ModelType,  Parameters... "
            writer.WriteLine(msg)
            msg = "Parameters for LE:  Youngs' Modulus,  Poisson's Ratio,  Total Unit Weight,  Total Unit Mass"
            writer.WriteLine(msg)
            msg = "StartOfData"
            writer.WriteLine(msg)
            Dim aSoil As SeismicOneSoil
            For i = 0 To numModels - 1
               aSoil = DynamicSoilManager.SYMENIAMaterials(i)
               ' The line starts as "name, type, " and is written only if the type matches a case
               ' below.
               msg = aSoil.ModelName & ", " & aSoil.ModelType & ", "
               Dim g0 As Double = officeModel.svFEModelDataSource.GlobalModelSettings.ModelSettings.G0
               Dim unitType As symenia.SVSFEModels.GeneralDEF.UNIT_TYPE = officeModel.svFEModelDataSource.GetUnitType()
               ' Mass is unit weight times the factor for the model's unit system, divided by G0.
               ' For example, if the factor were 1, a weight of 19.62 with G0 = 9.81 gives a mass
               ' of 2. A G0 of zero makes the division yield infinity or NaN rather than throw.
               Dim mass As Double = aSoil.TotalUnitWeight * symenia.SVSFEModels.GeneralDEF.WeightToMassRefAcceleration(unitType) / g0
               ' Only models of type "LE" get a data line. Soils of any other type are counted
               ' above but have no parameters written.
               If aSoil.ModelType = "LE" Then
                  msg = msg & String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}, {1}, {2}, {3}", aSoil.YoungsModulus, aSoil.PoissonsRatio, aSoil.TotalUnitWeight, mass)
                  writer.WriteLine(msg)
               End If
            Next
            msg = "EndOfData"
            writer.WriteLine(msg)
            msg = "EndOfFile "
            writer.WriteLine(msg)
            writer.Close()
            bRtn = True
         Catch ex As Exception
            writer.Close()
            bRtn = False
         End Try
         Return bRtn
      End Function

      Public Function WriteSeismicMotionsAndMultipliers(ByVal officeModel As Model.LanroRenModel) As Boolean
         Dim path As String = DynamicProjectControls.ProjectExecutePath
         Dim strProject As String = DynamicProjectControls.ProjectName
         Dim projectDate As String = DynamicProjectControls.ProjectDate.ToString
         Dim bRtn As Boolean
         ' This is the same path that WriteSeismicBodyForce uses, and each method deletes the file
         ' first, so whichever of the two runs later decides its contents.
         Dim strFilePath As String = DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameDynamicBodyForce
         ' A missing model, data source or seismic settings object returns False without touching
         ' the existing file.
         If officeModel Is Nothing OrElse officeModel.svFEModelDataSource Is Nothing OrElse officeModel.svFEModelDataSource.SVSeismicSettings Is Nothing Then
            Return False
         Else
            ' If both the motion list and the multiplier list are absent or empty, nothing is
            ' written and the old file stays in place.
            If (officeModel.svFEModelDataSource.SVSeismicSettings.SeismicForceList Is Nothing OrElse officeModel.svFEModelDataSource.SVSeismicSettings.SeismicForceList.Count = 0) AndAlso
               (officeModel.svFEModelDataSource.SVSeismicSettings.SeismicMultiplierList Is Nothing OrElse officeModel.svFEModelDataSource.SVSeismicSettings.SeismicMultiplierList.Count = 0) Then
               Return False
            End If

            If System.IO.File.Exists(strFilePath) Then
               System.IO.File.Delete(strFilePath)
            End If
            Dim writer As New System.IO.StreamWriter(strFilePath)
            Try
               ' All motions are written before any multipliers. Nothing entries are skipped, so
               ' the blocks are in list order with gaps closed.
               If officeModel.svFEModelDataSource.SVSeismicSettings.SeismicForceList IsNot Nothing Then
                  For Each aMotion As symenia.SVSFEModels.SVSeismic.Model.SVSeismicForce In officeModel.svFEModelDataSource.SVSeismicSettings.SeismicForceList
                     If aMotion IsNot Nothing Then
                        Call WriteOneSeismicMotion(writer, aMotion)
                     End If
                  Next
               End If
               If officeModel.svFEModelDataSource.SVSeismicSettings.SeismicMultiplierList IsNot Nothing Then
                  For Each aMultiplier As symenia.SVSFEModels.SVSeismic.Model.SVSeismicForceMultiplier In officeModel.svFEModelDataSource.SVSeismicSettings.SeismicMultiplierList
                     If aMultiplier IsNot Nothing Then
                        Call WriteOneSeismicMultiplier(writer, aMultiplier)
                     End If
                  Next
               End If
               ' The single EndOfFile marker comes after all motion and multiplier blocks.
               writer.WriteLine("EndOfFile ")
               writer.Close()
               bRtn = True
            Catch ex As Exception
               writer.Close()
               bRtn = False
            End Try
         End If

         Return bRtn

      End Function

      Private Sub WriteOneSeismicMotion(ByVal objStreamWriter As IO.StreamWriter, ByVal aMotion As symenia.SVSFEModels.SVSeismic.Model.SVSeismicForce)
         Dim n As Integer
         Dim index As Integer
         Dim scale As Double
         Dim msg As String = ""
         Dim hdrStr = " Step,    Time,    Value "
         ' A motion whose Times or Values is Nothing is skipped silently, producing no block at
         ' all.
         If aMotion IsNot Nothing AndAlso aMotion.Times IsNot Nothing AndAlso aMotion.Values IsNot Nothing Then
            Try
               Dim total_time_steps = aMotion.Times.Count

               msg = "Motion Index: " & CStr(aMotion.Index) & " Multiplier index: " & CStr(aMotion.MultiplierIndex)
               objStreamWriter.WriteLine(msg)

               msg = "Duration,   Motion Units "
               objStreamWriter.WriteLine(msg)
               ' The unit coefficient is written in the header and is also applied to every value
               ' below.
               scale = aMotion.UnitCoefficient
               msg = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0},  {1}", aMotion.Duration, scale)
               objStreamWriter.WriteLine(msg)

               'Time Steps,   Dimensions,   Type
               msg = "Time Steps,   Dimensions,   Type "
               objStreamWriter.WriteLine(msg)
               'write the total time steps to the output file
               msg = CStr(total_time_steps) & ",  " & "2" & ",  " & aMotion.ForceType.ToString
               objStreamWriter.WriteLine(msg)
               objStreamWriter.WriteLine(hdrStr)

               'write all values
               For n = 0 To aMotion.Times.Count - 1
                  index = n + 1
                  ' Step numbers start at 1, and values are scaled. For example, step 0 with value
                  ' 0.2 and coefficient 9.81 is written as "1, t, 1.962". If Values holds fewer
                  ' items than Times, indexing throws.
                  msg = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}, {1}, {2}", index, aMotion.Times(n), aMotion.Values(n) * aMotion.UnitCoefficient)
                  objStreamWriter.WriteLine(msg)
               Next
               ' A blank line separates this block from the next motion or multiplier.
               msg = ""
               objStreamWriter.WriteLine(msg)
            Catch ex As Exception
               ' The exception goes back to WriteSeismicMotionsAndMultipliers, which closes the
               ' writer and returns False.
               Throw
            End Try
         End If
      End Sub

      Private Sub WriteOneSeismicMultiplier(ByVal objStreamWriter As IO.StreamWriter, ByVal aMultiplier As symenia.SVSFEModels.SVSeismic.Model.SVSeismicForceMultiplier)
         Dim n As Integer
         Dim index As Integer
         Dim scale As Single = 0.0!
         Dim msg As String = ""
         Dim hdrStr = " Step,    Time,    Value "
         ' As with motions, a multiplier missing its Times or Values list produces no block.
         If aMultiplier IsNot Nothing AndAlso aMultiplier.Times IsNot Nothing AndAlso aMultiplier.Values IsNot Nothing Then
            Try
               Dim total_time_steps As Integer = aMultiplier.Times.Count
               msg = "Multiplier index: " & CStr(aMultiplier.Index)
               objStreamWriter.WriteLine(msg)
               msg = "Duration,   Motion Units "
               objStreamWriter.WriteLine(msg)
               msg = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0},  {1}", aMultiplier.Time_Duration, scale)
               objStreamWriter.WriteLine(msg)
               'Time Steps,   Dimensions,   Type
               msg = "Time Steps,   Dimensions,   Type "
               objStreamWriter.WriteLine(msg)
               'write the total time steps to the output file
               msg = CStr(total_time_steps) & ",  " & "2" & ",  " & aMultiplier.ForceType.ToString
               objStreamWriter.WriteLine(msg)
               objStreamWriter.WriteLine(hdrStr)

               For n = 0 To aMultiplier.Times.Count - 1
                  index = n + 1
                  ' Multiplier values are written as stored, with no unit coefficient applied.
                  ' Values must have at least as many items as Times.
                  msg = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}, {1}, {2}", index, aMultiplier.Times(n), aMultiplier.Values(n))
                  objStreamWriter.WriteLine(msg)
               Next
               msg = ""
               objStreamWriter.WriteLine(msg)
            Catch ex As Exception
               Throw
            End Try
         End If


      End Sub

      Public Function WriteSeismicBodyForce() As Boolean Implements ISeismicAnalysisModel.WriteSeismicBodyForce
         Dim path As String = DynamicProjectControls.ProjectExecutePath
         Dim strProject As String = DynamicProjectControls.ProjectName
         Dim projectDate As String = DynamicProjectControls.ProjectDate.ToString
         Dim bRtn As Boolean
         ' Writes to the same input-directory path as the motions file, and deletes any existing
         ' file first.
         Dim strFilePath As String = DynamicFileManager.FileDirectoryInput & DynamicFileManager.FilenameDynamicBodyForce
         If System.IO.File.Exists(strFilePath) Then
            System.IO.File.Delete(strFilePath)
         End If
         ' The file is opened outside the Try block, so a failure to open it throws to the caller
         ' instead of returning False.
         Dim writer As New System.IO.StreamWriter(strFilePath)
         Try
            ' The file's layout is left entirely to the body-force object, which receives the open
            ' writer and the project date string.
            DynamicBodyForce.Write(writer, projectDate)
            writer.Close()
            bRtn = True
         Catch ex As Exception
            writer.Close()
            bRtn = False
         End Try
         Return bRtn

      End Function

      Public Enum EXIT_CODE
         UNKNOWN
         FAILURE
         SUCCESS
         ACUMESH
         SKIPPED
      End Enum

#End Region

   End Class

End Namespace
