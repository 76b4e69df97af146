' Adds behaviour to the nested OneModel record: copying its fields, asking which solver modules it
' uses, building display names and strings, saving it to a SQLite database, deleting its files,
' parsing its license strings and finding its project folder. Most queries read two sources
' together: ApplicationID, the model's main module, and ModelProcessDetailsList, an untyped
' ArrayList of SYMENIA_SOFTWARE values that lists every coupled process. Database and file
' operations catch their own exceptions, show them in a message box and return False. The file
' also declares the filter enums for model category, origin, system, type and recency, a link
' structure, and comparers that sort models by ModelID and projects by ProjectID.
Imports System.IO
Imports System.Linq
Imports System.Collections.Generic
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAOnlineDB
Imports SYMENIA.SVSFEModels
Imports SYMENIA.AuthorizationManager
Imports SYMENIA.SYMENIAAuthorization
Imports System.Runtime.CompilerServices
Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels
Partial Public Class SYMENIAProjectAndModel
    Implements ICloneable



    Partial Public Class OneModel
        Implements ICloneable

        ''' <summary>
        ''' These element names are what stored XML uses. Items are declared as SYMENIA_SOFTWARE so
        ''' the serializer can write and read the untyped ArrayList.
        ''' </summary>
        ' <XmlArray("ModelProcess_List")>
        ' <XmlArrayItem("ModelProcessList", GetType(GlobalSettings.SYMENIA_SOFTWARE))>
        ' Public ModelProcessDetailsList As ArrayList
        ''' <summary>
        ''' XmlIgnore fields are not written to or read from XML, so they must be set after loading.
        ''' </summary>
        ' <XmlIgnore>
        ' Public ModelProjectSequence As Integer
        ' <XmlIgnore>
        ' Public ModelGroupGUID As Guid
        ' <XmlIgnore>
        ' Public ModelUnitType As GeneralDEF.UNIT_TYPE
        ' <XmlIgnore>
        ' Public ModelTimeUnit As String

        ''' <summary>
        ''' Only update OneModel values
        ''' GUIDs are supposed to be the same when this function is called
        ''' </summary>
        Private Sub MemberCopy(obj As Object)
            ' The parameter is Object, so the caller must pass a OneModel; the implicit conversion
            ' throws an InvalidCastException for any other type, and a Nothing argument fails on
            ' the first field read.
            Dim tartget As SYMENIAProjectAndModel.OneModel = obj

            ModelID = tartget.ModelID
            ProjectID = tartget.ProjectID
            ModelGUID = tartget.ModelGUID
            ApplicationID = tartget.ApplicationID
            ModelOrigin = tartget.ModelOrigin
            ModelSystem = tartget.ModelSystem
            ' The process list is rebuilt as a new ArrayList rather than shared by reference, so
            ' later edits to one model's list do not reach the other. Each item is cast to
            ' SYMENIA_SOFTWARE so the boxed values match the Contains checks in
            ' GetModelModuleSuiteNames.
            ModelProcessDetailsList = Nothing
            If (tartget.ModelProcessDetailsList IsNot Nothing) Then
                ModelProcessDetailsList = New ArrayList
                For Each [enum] As Object In tartget.ModelProcessDetailsList
                    ModelProcessDetailsList.Add(CType([enum], GlobalSettings.SYMENIA_SOFTWARE))
                Next
            End If
            ModelUnitType = tartget.ModelUnitType
            ModelTimeUnit = tartget.ModelTimeUnit

            ' Every field from here on is assigned directly, so string and other reference values
            ' end up shared between the two models.
            IsTransient = tartget.IsTransient
            FilePathAndName = tartget.FilePathAndName
            ForVerification = tartget.ForVerification
            NumVerificationGraphs = tartget.NumVerificationGraphs
            NumVerResults_ExternalData = tartget.NumVerResults_ExternalData
            NumVerResults_Flux = tartget.NumVerResults_Flux
            NumVerResults_BoundaryFlux = tartget.NumVerResults_BoundaryFlux
            NumVerResults_SurfaceFlux = tartget.NumVerResults_SurfaceFlux
            NumVerResults_Well = tartget.NumVerResults_Well
            NumVerResults_Tunnel = tartget.NumVerResults_Tunnel
            NumVerResults_PointHistory = tartget.NumVerResults_PointHistory
            NumVerResults_Range = tartget.NumVerResults_Range
            NumVerResults_PointHistory_Primary = tartget.NumVerResults_PointHistory_Primary
            NumVerResults_Range_Primary = tartget.NumVerResults_Range_Primary
            NumVerResults_PZHistory = tartget.NumVerResults_PZHistory
            NumVerResults_ClimateHistory = tartget.NumVerResults_ClimateHistory
            NumVerResults_Review = tartget.NumVerResults_Review
            MaterialPropertyVerificationApplicable = tartget.MaterialPropertyVerificationApplicable
            TutorialManual = tartget.TutorialManual
            VerificationManual = tartget.VerificationManual
            ExampleManual = tartget.ExampleManual
            FEMVerificationReference = tartget.FEMVerificationReference
            SLOPEVerificationReference = tartget.SLOPEVerificationReference
            NotValidFlexPDEStudent = tartget.NotValidFlexPDEStudent
            DistributionModel = tartget.DistributionModel
            Description = tartget.Description
            Title = tartget.Title
            Keywords = tartget.Keywords
            Features = tartget.Features
            CreateDate = tartget.CreateDate
            Solver = tartget.Solver
            Runtime = tartget.Runtime
            SlopeRuntime = tartget.SlopeRuntime
            SlopeMinFOS = tartget.SlopeMinFOS
            SlopeMinFOSType = tartget.SlopeMinFOSType
            ICReference = tartget.ICReference
            GSELicense = tartget.GSELicense
            AdvancedLicense = tartget.AdvancedLicense
            AppVersion = tartget.AppVersion
            DateExecuted = tartget.DateExecuted
            ModifyDate = tartget.ModifyDate
            Sync = tartget.Sync
            SyncUrl = tartget.SyncUrl
            SVOnlineModelID = tartget.SVOnlineModelID
            SVUserID = tartget.SVUserID
            Runtime = tartget.Runtime
            ModelMinAuthorLevel = tartget.ModelMinAuthorLevel

            ' The group GUID and project sequence are copied as well, so the copy keeps the same
            ' place in its project group.
            ModelGroupGUID = tartget.ModelGroupGUID
            ModelProjectSequence = tartget.ModelProjectSequence
        End Sub

        ''' <summary>
        ''' A model counts as a given module if that module is its ApplicationID or appears anywhere
        ''' in its process list; a Nothing list leaves only the ApplicationID check.
        ''' </summary>
        Public Function IsType(softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
            If (ApplicationID = softwareID) Then
                Return True
            Else
                If (ModelProcessDetailsList IsNot Nothing) Then
                    For i As Integer = 0 To ModelProcessDetailsList.Count - 1
                        If (CType(ModelProcessDetailsList(i), GlobalSettings.SYMENIA_SOFTWARE) = softwareID) Then
                            Return True
                        End If
                    Next
                End If
                Return False
            End If ' ApplicationID = softwareID
        End Function

        ''' <summary>
        ''' A model counts as coupled only when its process list has two or more entries; a single
        ''' entry, an empty list or Nothing returns False.
        ''' </summary>
        Public Function IsCoupled() As Boolean
            If (ModelProcessDetailsList IsNot Nothing AndAlso ModelProcessDetailsList.Count > 1) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns a typed copy of the process list in the same order. ModelProcessDetailsList must
        ''' be set, because it is read without a null check.
        ''' </summary>
        Public Function ModelProcessDetailsTypeList() As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
            Dim typeList As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE) = New Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
            For i As Integer = 0 To ModelProcessDetailsList.Count - 1
                typeList.Add(CType(ModelProcessDetailsList(i), GlobalSettings.SYMENIA_SOFTWARE))
            Next
            Return typeList
        End Function

        Public Function GetModelTitle() As String
            ' A Title that is Nothing, empty or only whitespace falls back to ModelID, so a model
            ' always shows some label.
            If (Title Is Nothing OrElse Title.Trim = "") Then
                Return ModelID
            Else
                Return Title
            End If
        End Function


        ''' <summary>
        ''' Saves through the connection chosen inside SVManagerDBFunctions. An exception is shown
        ''' to the user and turned into False, so callers only see the Boolean result.
        ''' </summary>
        Public Overloads Function SaveInDB() As Boolean
            Try
                Return SVManagerDBFunctions.InsertOneModel(Me)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function
        <Obsolete>
        Public Overloads Function SaveInDB(SQLite As SYMENIAUtilities.SQLiteDBFunctions, projectGuid As Guid) As Boolean
            Try
                If (SQLite Is Nothing) Then Return False
                Return SVManagerDBFunctions.InsertOneModel(SQLite, Me, projectGuid)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        Public Overloads Function SaveInDB(SQLite As SYMENIAUtilities.SQLiteDBFunctions) As Boolean
            Try
                If (SQLite Is Nothing) Then Return False
                ' Looks up the owning project by this model's GUID and file path. Only the first
                ' row is used, and its second column must hold the project GUID text.
                Dim projectInfoList As List(Of String()) = SVManagerDBFunctions.GetOneProjectInfo(Me.ModelGUID, Me.FilePathAndName, SQLite)
                If (projectInfoList IsNot Nothing AndAlso projectInfoList.Count >= 1) Then
                    Dim projectInfo As String() = projectInfoList(0)
                    ' A badly formed GUID string makes New Guid throw, and the Catch below turns
                    ' that into a message box and False.
                    Dim projectGUID As Guid = New Guid(projectInfo(1))
                    ' For a Guid, Nothing is Guid.Empty, so the insert runs only when a non-empty
                    ' project GUID was found.
                    If (projectGUID <> Nothing OrElse projectGUID <> Guid.Empty) Then
                        Return SVManagerDBFunctions.InsertOneModel(SQLite, Me, projectGUID)
                    End If
                End If
                Return False
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Removes a model by deleting its file and optionally its containing directory.
        ''' </summary>
        ''' <param name="alsoRemoveDirectory">Indicates whether or not to remove the containing directory.</param>
        ''' <returns></returns>
        Public Function RemoveModelFiles(alsoRemoveDirectory As Boolean) As Boolean
            ' A blank path returns False. A path whose file no longer exists skips every delete
            ' and still returns True.
            If (Me.FilePathAndName Is Nothing OrElse Me.FilePathAndName.Trim = "") Then Return False
            Try
                If (File.Exists(Me.FilePathAndName)) Then
                    ' Removing the directory deletes the whole model folder, including the .svt
                    ' companion and the thumbnail, so no separate file deletes are needed in this
                    ' branch.
                    If (alsoRemoveDirectory) Then
                        Dim modelDirectory As String = Path.GetDirectoryName(Me.FilePathAndName)
                        ' Deletes go to the Recycle Bin, and a dialog is shown only when a delete
                        ' fails.
                        My.Computer.FileSystem.DeleteDirectory(modelDirectory, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                    Else
                        My.Computer.FileSystem.DeleteFile(Me.FilePathAndName, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                        ' Replace swaps every ".svm" in the full path, not only the extension. If
                        ' the path has no ".svm", the name stays the same, the file was already
                        ' deleted, and File.Exists skips the step.
                        Dim svtFilename As String = Me.FilePathAndName.Replace(".svm", ".svt")
                        If (File.Exists(svtFilename)) Then
                            My.Computer.FileSystem.DeleteFile(svtFilename, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                        End If
                        ' Delete thumbnail images potentially produced by the Report/Screenshot functions.
                        Dim thumbnailfilename As String = Path.GetDirectoryName(Me.FilePathAndName) & "\" & GlobalSettings.defaultThumbnailFilename
                        If (File.Exists(thumbnailfilename)) Then
                            My.Computer.FileSystem.DeleteFile(thumbnailfilename, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                        End If
                    End If
                End If
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "Delete model files ", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the hyphen-connected list of the SYMENIA solvers, if a model is coupled.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetModelModuleSuiteNames() As String
            ' Builds a hyphen-joined name from the model's modules. For example, with a process
            ' list of SVSOLID, SVFLUX and one other module X, the SVFLUX+SVSOLID pair is named
            ' once through GetModuleSuiteName, and then X is added, giving "<pair name>-<X name>".
            Dim result As String = ""
            Dim IsGW As Boolean = False
            Dim selectedSolver As GlobalSettings.SOLVER = GlobalSettings.SOLVER.NONE
            Dim modelType As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
            Dim modelProcessList As Generic.List(Of Integer) = New Generic.List(Of Integer)
            If (ModelProcessDetailsList IsNot Nothing AndAlso ModelProcessDetailsList.Count > 0) Then
                ' ArrayList.Contains compares boxed values, and an enum box only equals a box of
                ' the same enum type. Entries must therefore be SYMENIA_SOFTWARE values, not plain
                ' integers, which is why MemberCopy casts each item.
                IsGW = ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) AndAlso ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID)
                For i As Integer = 0 To ModelProcessDetailsList.Count - 1
                    ' When both SVFLUX and SVSOLID are present, they are left out here because the
                    ' combined name written below already covers them. Every other entry is kept
                    ' as its integer value.
                    If (Not (IsGW) OrElse (CType(ModelProcessDetailsList(i), GlobalSettings.SYMENIA_SOFTWARE) <> GlobalSettings.SYMENIA_SOFTWARE.SVFLUX AndAlso CType(ModelProcessDetailsList(i), GlobalSettings.SYMENIA_SOFTWARE) <> GlobalSettings.SYMENIA_SOFTWARE.SVSOLID)) Then
                        modelProcessList.Add(CType(ModelProcessDetailsList(i), Integer))
                    End If
                Next
                ' Sorting by numeric enum value keeps the name the same however the process list
                ' is ordered.
                modelProcessList.Sort()
            Else
                ' A model with no or an empty process list is named after its ApplicationID alone.
                modelProcessList.Add(ApplicationID)
            End If

            If (IsGW) Then
                Dim dualOrCouple As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE) = New Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
                dualOrCouple.AddRange({GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, GlobalSettings.SYMENIA_SOFTWARE.SVSOLID})
                ' The pair name is built with the model's Solver, and it always comes before the
                ' other module names.
                Dim gwSoftware As String = GlobalSettings.GetModuleSuiteName(dualOrCouple, Me.Solver)
                result &= gwSoftware & "-"
            End If

            For i As Integer = 0 To modelProcessList.Count - 1
                modelType = CType(modelProcessList(i), GlobalSettings.SYMENIA_SOFTWARE)
                Dim nonDualOrCouple As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE) = New Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE) From {modelType}
                ' The model's Solver goes into a module's name only for modules that offer a
                ' choice of FEM solver; for the others, NONE is passed.
                If (GlobalSettings.GetModuleHasChoiceofFEMSolver(modelType)) Then
                    selectedSolver = Me.Solver
                Else
                    selectedSolver = GlobalSettings.SOLVER.NONE
                End If
                Dim softwareName As String = GlobalSettings.GetModuleSuiteName(nonDualOrCouple, selectedSolver)
                result &= softwareName & "-"
            Next
            ' Each step above appends a trailing hyphen, and the result always holds at least one
            ' part, either the pair name or one module name. Dropping the last character therefore
            ' removes exactly that hyphen.
            Return result.Substring(0, result.Length - 1)
        End Function

        ''' <summary>
        ''' This get a list of required licenses for a given model.
        ''' </summary>
        ''' <returns>List of required licenses.</returns>
        Public Function GetGSELicenseList() As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
            ' The license text has three forms. Nothing or empty returns Nothing. "0" returns an
            ' empty list, meaning no license is required. Otherwise it is a comma-separated list
            ' of integer module values, so "3,5" gives two entries.
            Dim licenseList As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE) = New Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
            If (Me.GSELicense = Nothing OrElse Me.GSELicense = "") Then Return Nothing
            If (Me.GSELicense = "0") Then Return licenseList
            Dim guidList As String() = Me.GSELicense.Split(","c)
            If (guidList IsNot Nothing) Then
                For Each licenseValue As String In guidList
                    ' A part that is not numeric makes CInt throw, and nothing here catches it, so
                    ' the exception reaches the caller.
                    licenseList.Add(CType(CInt(licenseValue), GlobalSettings.SYMENIA_SOFTWARE))
                Next
            End If
            Return licenseList
        End Function

        ''' <summary>
        ''' This get a list of required Advanced licenses for a given model.
        ''' </summary>
        ''' <returns>List of required Advanced licenses.</returns>
        Public Function GetAdvancedLicenseList() As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
            ' Uses the same format as GetGSELicenseList, applied to AdvancedLicense: Nothing for
            ' an empty value, an empty list for "0", and otherwise comma-separated integer module
            ' values.
            Dim licenseList As Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE) = New Generic.List(Of GlobalSettings.SYMENIA_SOFTWARE)
            If (Me.AdvancedLicense = Nothing OrElse Me.AdvancedLicense = "") Then Return Nothing
            If (Me.AdvancedLicense = "0") Then Return licenseList
            Dim guidList As String() = Me.AdvancedLicense.Split(","c)
            If (guidList IsNot Nothing) Then
                For Each licenseValue As String In guidList
                    licenseList.Add(CType(CInt(licenseValue), GlobalSettings.SYMENIA_SOFTWARE))
                Next
            End If
            Return licenseList
        End Function

        ''' <summary>
        ''' Gets the top-level folder that contains a model's symenia file. An attempt is made to isolate the folder from
        ''' sub folders that follows the model name.
        ''' </summary>
        ''' <param name="FilePathAndName">The model's full path and filename.</param>
        ''' <returns>The top-level folder containing the model file.</returns>
        Public Shared Function GetModelParentFolder(FilePathAndName As String) As String
            ' An empty or Nothing path gives an empty string, not Nothing.
            If (String.IsNullOrEmpty(FilePathAndName)) Then Return ""
            Dim filenameWithoutExtension As String = Path.GetFileNameWithoutExtension(FilePathAndName)
            Dim directoryName As String = Path.GetDirectoryName(FilePathAndName)
            Dim parameterTimeHistoryDirectory As String = Path.GetDirectoryName(directoryName) & Path.DirectorySeparatorChar
            ' Goes up one extra level when the model sits in a folder named after itself,
            ' comparing names without regard to case. For example, C:\P\ModelA\ModelA.svm gives
            ' C:\P, while C:\P\Runs\ModelA.svm gives C:\P\Runs.
            If (directoryName.Replace(parameterTimeHistoryDirectory, "").ToLower = filenameWithoutExtension.ToLower) Then
                Return Path.GetDirectoryName(directoryName)
            Else
                Return directoryName
            End If
        End Function

        ''' <summary>
        ''' Builds on GetModelParentFolder and then searches that folder's path, from the deepest
        ''' folder upward, for the nearest folder named exactly ProjectID, with case counted.
        ''' </summary>
        Public Shared Function GetModelParentFolderV2(ProjectID As String, FilePathAndName As String) As String
            Dim rawParent As String = GetModelParentFolder(FilePathAndName)
            Dim pathRoot As String = Path.GetPathRoot(rawParent)
            ' pathRoot.Count() is the character length of the root, so the root, for example
            ' "C:\", is cut off before the remaining folders are split on either separator.
            Dim parentFolders As String() = rawParent.Substring(pathRoot.Count()).Split(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar)

            For i As Integer = parentFolders.Length - 1 To 0 Step -1
                If (parentFolders(i) = ProjectID) Then
                    ' For example, with rawParent C:\Data\P1\Sub and ProjectID P1, the parts are
                    ' Data, P1 and Sub. The match is at index 1, so the result is "C:\" plus
                    ' Data\P1. If no folder matches, rawParent is returned unchanged.
                    Return pathRoot & Path.Combine(parentFolders.Take(i + 1).ToArray)
                End If
            Next
            Return rawParent
        End Function

        Public Function DistributionModelToString() As String
            If (DistributionModel) Then
                Return "Yes"
            Else
                Return "No"
            End If
        End Function

        Public Function GSELicenseToString() As String
            ' Reports "Required" for any non-empty license text, including "0", which
            ' GetGSELicenseList reads as needing no license.
            If (Not String.IsNullOrEmpty(Me.GSELicense)) Then
                Return "Required"
            End If
            Return ""
        End Function

        Public Function RuntimeAsSecondsToString() As String
            If (Me.Runtime > 0) Then
                ' Runtime is multiplied by 60, so it is read as minutes; 1.5 gives "90". CInt
                ' rounds, so 0.01 gives "1". Zero or a negative Runtime gives an empty string.
                Return CInt(Me.Runtime * 60.0).ToString()
            End If
            Return ""
        End Function

        Public Function SlopeRuntimeAsSecondsToString() As String
            ' Uses the same minutes-to-seconds rule on SlopeRuntime; 2.25 gives "135".
            If (Me.SlopeRuntime > 0) Then
                Return CInt(Me.SlopeRuntime * 60.0).ToString()
            End If
            Return ""
        End Function


        ''' <summary>
        ''' Indicates whether or not a user is authorized to open a model based on the user's licenses
        ''' and the solvers used by the model.
        ''' </summary>
        ''' <param name="EnableENVIRO"></param>
        ''' <returns>True if the user is authorized to open the model, or False if not.</returns>
        Public Function IsPLAXISLE(Optional EnableENVIRO As Boolean = False) As Boolean
            ' The checks run in a fixed order. Developer authorization or EnableENVIRO allow the
            ' model first. Next, an FEHM solver or a Solver equal to the enum's zero value denies
            ' it. After that, only models whose ApplicationID is SVSOLID are checked further.
            If LicenseManager.IsDeveloperAuthorized Then
                ' Allow anything for developers.
                Return True
            End If
            If EnableENVIRO Then
                Return True
            End If
            If Solver = GlobalSettings.SOLVER.FEHM OrElse Solver = Nothing Then
                Return False
            End If
            If ApplicationID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                ' SVSolid models are only allowed when coupled with SVFlux.
                If ModelProcessDetailsTypeList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) AndAlso ModelProcessDetailsTypeList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function


    End Class

    <Serializable>
    Public Enum [MODEL_CATEGORY]
        ALL = 0
        TUTORIAL = 1
        VERIFICATION = 2
        EXAMPLE = 3
        DISTRIBUTION = 4
        MYMODEL = 5
    End Enum

    <Serializable>
    Public Enum [MODEL_ORIGIN]
        ALL = 0
        DEMO = 1
        STUDENT = 2
        FULL = 4
        CLASSROOM = 5
        PROFESSIONAL = 6
        MINING = 7
        GSE = 8
    End Enum

    <Serializable>
    Public Enum [MODEL_SYSTEM]
        ALL = 0
        ONED_VERTICAL = 1
        ONED_HORIZONTAL = 2
        TWOD = 3
        THREED = 4
        AXISYMMETRIC = 5
        PLAN = 6
    End Enum

    <Serializable>
    Public Enum [MODEL_TYPE]
        ALL = 0
        [STEADYSTATE] = 1
        [TRANSIENT] = 2
    End Enum

    <Serializable>
    Public Enum [MODEL_RECENT]
        ALL = 0
        [RECENTMODEL] = 1
    End Enum

    ''' <summary>
    ''' Links a model link object to a target object's GUID and display name. As a structure, it is
    ''' copied whenever it is assigned.
    ''' </summary>
    Public Structure OneModelLink
        Public aLink As SYMENIA.SVSFEModels.SYMENIAModelLink
        Public ObjGUID As Guid
        Public ObjName As String
    End Structure

    ''' <summary>
    ''' Implements both the generic and non-generic comparers, so one instance can sort a List(Of
    ''' OneModel) or an untyped ArrayList of models.
    ''' </summary>
    Public Class OneModelComparer
        Implements IComparer(Of OneModel), IComparer

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            ' The non-generic form casts both arguments and delegates, so any item that is not a
            ' OneModel throws an InvalidCastException.
            Dim a As OneModel = CType(x, OneModel)
            Dim b As OneModel = CType(y, OneModel)
            Return Compare(a, b)
        End Function

        Public Function Compare(x As SYMENIAProjectAndModel.OneModel, y As SYMENIAProjectAndModel.OneModel) As Integer Implements IComparer(Of OneModel).Compare
            ' Orders models by ModelID using String.CompareTo, which is culture-sensitive. A
            ' Nothing ModelID on the left-hand model throws.
            Return x.ModelID.CompareTo(y.ModelID)
        End Function
    End Class

    <Obsolete>
    Public Class OneProjectComparer
        Implements IComparer(Of SYMENIAProjectAndModel.OneProject), IComparer

        ''' <summary>
        ''' Casts both arguments to OneProject and delegates to the typed overload, so an ArrayList
        ''' of projects sorts by the same ProjectID rule.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            Dim a As OneProject = CType(x, OneProject)
            Dim b As OneProject = CType(y, OneProject)
            Return Compare(a, b)
        End Function

        Public Function Compare(x As SYMENIAProjectAndModel.OneProject, y As SYMENIAProjectAndModel.OneProject) As Integer Implements IComparer(Of OneProject).Compare
            ' Orders projects by ProjectID using String.CompareTo, which is culture-sensitive. A
            ' Nothing ProjectID on the left-hand project throws.
            Return x.ProjectID.CompareTo(y.ProjectID)
        End Function
    End Class
End Class
End Namespace
