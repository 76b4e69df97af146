' Extends SYMENIAProjectAndModel with a lookup of distribution folders and nests the serializable
' records for projects, project path mappings, model groups and models. A OneProject keeps its
' models as OneModel entries in an untyped ArrayList. It fills its identity and properties from
' SQLite rows through SVManagerDBFunctions, deep-copies models and properties when cloned, and
' deletes a model's folder from disk when the model is removed. GetDistributionProjectNames reads
' ModelDic, so that dictionary must already be populated. IsProjectFolder recognises a project by
' the folder layout and file extensions beneath a given path.
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAOnlineDB
Imports SYMENIA.Model
Namespace SVSFEModels
Partial Public Class SYMENIAProjectAndModel
    Implements System.ICloneable
    ''' <summary>
    ''' This is not written to XML, so it must be filled in code before GetDistributionProjectNames
    ''' runs.
    ''' </summary>
    ' <Xml.Serialization.XmlIgnore>
    ' Public Dim ModelDic As Dictionary(Of Guid, OneModel)

    Public Function GetDistributionProjectNames() As List(Of String)
        ' Any exception in the scan is swallowed by the empty Catch, and the names collected up to
        ' that point are returned, so an unreadable folder yields a partial or empty list.
        Dim fes = New List(Of String)
        Try
            ' Only the immediate subfolders of PublicModels under the configured public folder are
            ' examined; deeper levels are ignored.
            Dim distrFolder = IO.Path.Combine(GlobalSettings.SYMENIA_Config.PublicFolderPath, "PublicModels")
            If IO.Directory.Exists(distrFolder) Then
                For Each folder As String In IO.Directory.GetDirectories(distrFolder)
                    ' Only the last path segment is used, e.g. "C:\Pub\PublicModels\Demo" gives
                    ' "Demo".
                    Dim cfl = IO.Path.GetFileName(folder)
                    ' The predicate is a prefix match: IndexOf = 0 means ProjectID starts with the
                    ' folder name, so folder "Demo" matches both "Demo" and "DemoSlope".
                    Dim cfm As Func(Of KeyValuePair(Of Guid, OneModel), Boolean) = (
                                        Function(kvp)
                                            Dim m = kvp.Value
                                            ' Models with no ProjectID are skipped here, because
                                            ' IndexOf would otherwise throw on Nothing.
                                            Return (IsNothing(m.ProjectID) = False AndAlso m.ProjectID.IndexOf(cfl) = 0)
                                        End Function)
                    ' A folder is added once if at least one model matches, however many match.
                    If ModelDic.Where(cfm).Count > 0 Then
                        fes.Add(cfl)
                    End If
                Next

            End If
        Catch ex As Exception

        End Try
        Return fes
    End Function

    ''' <summary>
    ''' Project record persisted to XML and SQLite; its models live in ModelList and must be cast to
    ''' OneModel on every access.
    ''' </summary>
    <Serializable>
    Public Class OneProject
        Implements System.ICloneable
        ''' <summary>
        ''' String identifier of the project.
        ''' </summary>
        Public ProjectID As String
        ''' <summary>
        ''' ID in model server
        ''' </summary>
        Public ProjectGUID As Guid
        ''' <summary>
        ''' ID on the cloud
        ''' </summary>
        Public OnlineProjectId As Integer = -1
        ''' <summary>
        ''' Sync state; loading from the database always resets it to NO.
        ''' </summary>
        Public ProjectSync As OneDBSync.SYNC_TYPE = OneDBSync.SYNC_TYPE.NO
        ''' <summary>
        ''' The bound 1 gives two elements, indexes 0 and 1; the database loaders write only index
        ''' 0, as "True" or "False".
        ''' </summary>
        Public ProjectSyncInfo(1) As String

        ''' <summary>
        ''' This is used to store the path settings from saved model import path
        ''' </summary>
        Public AdditionalModelLst As List(Of String())

        ''' <summary>
        ''' Holds the project name, folder and notes filled by the database loaders; Clone
        ''' deep-copies it.
        ''' </summary>
        Public ProjectProperties As GeneralDEF.PROJECT_PROPERTIES
        ''' <summary>
        ''' XmlArrayItem supplies the element type the serializer cannot infer from an ArrayList:
        ''' the list is written as Model_Lists with one Model element per OneModel.
        ''' </summary>
        <Xml.Serialization.XmlArray("Model_Lists")>
        <Xml.Serialization.XmlArrayItem("Model", GetType(OneModel))>
        Public ModelList As ArrayList

        ''' <summary>
        ''' New projects default to the USER group.
        ''' </summary>
        Public ProjectGroup As PROJECT_GROUP = PROJECT_GROUP.USER

        Public ProjectGUID_CLOUD As Guid
        Public NeedScan As String = ""

        ''' <summary>
        ''' Excluded from XML; it is filled only from the sequence column when loading from the
        ''' database.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ProjectSequence As Integer = -1
        <Serializable>
        Public Enum PROJECT_GROUP
            NONE
            USER
            DISTRIBUTION
            MIXED
        End Enum

        ''' <summary>
        ''' Builds a fresh instance and lets MemberCopy fill it from this one.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim oP As New OneProject
            oP.MemberCopy(Me)
            Return oP
        End Function
        ''' <summary>
        ''' ProjectGroup, ProjectGUID_CLOUD and NeedScan are not copied, so the clone keeps their
        ''' defaults: USER, the empty GUID and "".
        ''' </summary>
        Private Sub MemberCopy(ByVal obj As Object)
            Dim that As OneProject = DirectCast(obj, OneProject)
            Me.ProjectID = that.ProjectID
            Me.ProjectGUID = that.ProjectGUID
            Me.OnlineProjectId = that.OnlineProjectId
            Me.ProjectSync = that.ProjectSync

            ' The field is reset first, so a source without properties leaves the clone with
            ' Nothing instead of a stale value.
            Me.ProjectProperties = Nothing
            If that.ProjectProperties IsNot Nothing Then
                Me.ProjectProperties = DirectCast(that.ProjectProperties.Clone, GeneralDEF.PROJECT_PROPERTIES)
            End If
            Me.ModelList = Nothing
            If that.ModelList IsNot Nothing Then
                ' Each entry is cast to OneModel and replaced by its own Clone result; an entry of
                ' any other type raises InvalidCastException.
                Me.ModelList = New ArrayList
                For Each aModel In that.ModelList
                    Me.ModelList.Add(DirectCast(aModel, OneModel).Clone)
                Next
            End If
            ' The list is new, but the String() arrays inside it are the same instances, so
            ' editing an inner array shows in both projects. A source list of Nothing leaves the
            ' clone's list at Nothing.
            If that.AdditionalModelLst IsNot Nothing Then
                Me.AdditionalModelLst = New List(Of String())
                For Each s In that.AdditionalModelLst
                    Me.AdditionalModelLst.Add(s)
                Next
            End If
            ' This assigns the array reference, so the clone and the source share one
            ' ProjectSyncInfo array and a write to index 0 of either shows in both.
            Me.ProjectSyncInfo = that.ProjectSyncInfo

            Me.ProjectSequence = that.ProjectSequence
        End Sub

        ''' <summary>
        ''' Returns False without a connection; an exception raised during the insert is shown in an
        ''' error dialog and also returns False.
        ''' </summary>
        Public Function SaveInDB(SQLite As SYMENIAUtilities.SQLiteDBFunctions) As Boolean
            Try
                If SQLite Is Nothing Then Return False
                Return SVManagerDBFunctions.InsertOneProject(SQLite, Me)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Linear scan by GUID. ModelList must not be Nothing, or reading Count throws
        ''' NullReferenceException.
        ''' </summary>
        Public Function IsModelExisting(ModelGUID As Guid) As Boolean
            For i As Integer = 0 To ModelList.Count - 1
                If DirectCast(ModelList(i), OneModel).ModelGUID = ModelGUID Then Return True
            Next
            Return False
        End Function
        ''' <summary>
        ''' Same scan, keyed on the string ModelID.
        ''' </summary>
        Public Function IsModelExisting(ModelID As String) As Boolean
            For i As Integer = 0 To ModelList.Count - 1
                If DirectCast(ModelList(i), OneModel).ModelID = ModelID Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Returns the first model whose ModelID matches, or Nothing; ModelList must be set.
        ''' </summary>
        Public Function GetOneModel(ModelID As String) As OneModel
            Dim om As OneModel = Nothing
            For i As Integer = 0 To ModelList.Count - 1
                om = DirectCast(ModelList(i), OneModel)
                If om.ModelID = ModelID Then Return om
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' GUID variant of the lookup; it returns the first match.
        ''' </summary>
        Public Function GetOneModel(ModelGUID As Guid) As OneModel
            Dim om As OneModel = Nothing
            For i As Integer = 0 To ModelList.Count - 1
                om = DirectCast(ModelList(i), OneModel)
                If om.ModelGUID = ModelGUID Then Return om
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Removes the first model with this GUID. A CLOUD-synced model is refused with False, and
        ''' a GUID with no match also returns False.
        ''' </summary>
        Public Function RemoveOneModel(ModelGUID As Guid) As Boolean
            If ModelList Is Nothing = False Then
                Dim om As OneModel = Nothing
                For i As Integer = 0 To ModelList.Count - 1
                    om = DirectCast(ModelList(i), OneModel)
                    If om.ModelGUID = ModelGUID Then
                        'cloud model cannot be deleted
                        If om.Sync = OneDBSync.SYNC_TYPE.CLOUD Then
                            Return False
                        End If

                        If IO.File.Exists(om.FilePathAndName) Then
                            Dim modelf = IO.Path.GetDirectoryName(om.FilePathAndName)
                            ' The whole directory containing the model file goes to the Recycle
                            ' Bin, e.g. "D:\P\2D\Model\M1\M1.svm" removes "D:\P\2D\Model\M1" and
                            ' every file inside it.
                            My.Computer.FileSystem.DeleteDirectory(modelf, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        End If
                        ' The thumbnail sits in the same directory, so it is normally removed
                        ' along with the folder. This separate delete only acts when the model
                        ' file was absent and the folder was left in place.
                        Dim thumbFN = IO.Path.GetDirectoryName(om.FilePathAndName) & "\" & GlobalSettings.defaultThumbnailFilename
                        If IO.File.Exists(thumbFN) Then
                            IO.File.Delete(thumbFN)
                        End If
                        ' The method returns right after removing the model, so the For loop never
                        ' runs over the shortened list.
                        ModelList.Remove(om)
                        Return True
                    End If
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' Delegates entirely to SVManagerDBFunctions and does not touch ModelList.
        ''' </summary>
        Public Function RemoveOneModelFromDB(ModelGUID As Guid, modelPath As String, SQLite As SYMENIAUtilities.SQLiteDBFunctions) As Boolean
            Return SVManagerDBFunctions.DeleteOneModel(ModelGUID, modelPath, SQLite)
        End Function
        ''' <summary>
        ''' Succeeds only if exactly one row comes back. The row columns are 1 GUID, 2 name, 3
        ''' folder, 4 notes, 5 a Boolean-convertible flag and 6 sequence. ModelList is reset to
        ''' empty, and no models are loaded here.
        ''' </summary>
        Public Function GetOneProjectFromDB(projectID As String, SQLite As SYMENIAUtilities.SQLiteDBFunctions) As Boolean
            Try
                If SQLite Is Nothing Then Return False
                Dim infoList = SVManagerDBFunctions.GetOneProjectInfo(projectID, SQLite)
                If infoList IsNot Nothing AndAlso infoList.Count = 1 Then
                    Dim s = infoList(0)
                    ProjectProperties = New GeneralDEF.PROJECT_PROPERTIES
                    ModelList = New ArrayList
                    ' A malformed GUID string throws FormatException, which the Catch reports and
                    ' turns into False. By then ProjectProperties and ModelList have already been
                    ' replaced.
                    ProjectGUID = New Guid(s(1))
                    Me.ProjectID = projectID
                    ProjectProperties.ProjectName = s(2)
                    ProjectProperties.Project_Folder = s(3)
                    ProjectProperties.Project_Notes = s(4)
                    ProjectSync = OneDBSync.SYNC_TYPE.NO
                    ' CBool accepts text such as "True" or "1", and the stored value is
                    ' normalised, e.g. "1" becomes "True".
                    ProjectSyncInfo(0) = CBool(s(5)).ToString
                    Dim i As Integer
                    ' A non-integer sequence leaves ProjectSequence at its previous value, which
                    ' is -1 on a new object.
                    If Integer.TryParse(s(6), i) Then ProjectSequence = i
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Looks up the project by a model's GUID and path, accepting one or more rows and using
        ''' the first. Unlike the ID overload, ProjectID is read from column 0.
        ''' </summary>
        Public Function GetOneProjectFromDB(modelGUID As Guid, modelPath As String, SQLite As SYMENIAUtilities.SQLiteDBFunctions) As Boolean
            Try
                If SQLite Is Nothing Then Return False
                Dim infoList = SVManagerDBFunctions.GetOneProjectInfo(modelGUID, modelPath, SQLite)
                If infoList IsNot Nothing AndAlso infoList.Count >= 1 Then
                    Dim s = infoList(0)
                    ProjectProperties = New GeneralDEF.PROJECT_PROPERTIES
                    ModelList = New ArrayList
                    ProjectGUID = New Guid(s(1))
                    ProjectID = s(0)
                    ProjectProperties.ProjectName = s(2)
                    ProjectProperties.Project_Folder = s(3)
                    ProjectProperties.Project_Notes = s(4)
                    ProjectSync = OneDBSync.SYNC_TYPE.NO
                    ProjectSyncInfo(0) = CBool(s(5)).ToString
                    Dim i As Integer
                    If Integer.TryParse(s(6), i) Then ProjectSequence = i
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Model", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Check if a folder is project folder
        ''' </summary>
        ''' <param name="folder"></param>
        ''' <returns></returns>
        Public Shared Function IsProjectFolder(folder As String) As Boolean
            ' A folder counts as a project if a subfolder named after a system type holds a
            ' model-type folder, and that folder holds a folder X containing X.svm. A subfolder Y
            ' containing Y.svp also counts. A folder that does not exist makes GetDirectories
            ' throw.
            For Each f1 In IO.Directory.GetDirectories(folder)
                ' The system-type names are compared with exact case, while the deeper folder and
                ' file checks are upper-cased and ignore case.
                If IO.Path.GetFileName(f1) = GeneralCode.GetSytemTypeStr(GeneralDEF.SYSTEM_TYPE.AXISMMETRIC, False, Nothing) OrElse
                    IO.Path.GetFileName(f1) = GeneralCode.GetSytemTypeStr(GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H, False, Nothing) OrElse
                    IO.Path.GetFileName(f1) = GeneralCode.GetSytemTypeStr(GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V, False, Nothing) OrElse
                    IO.Path.GetFileName(f1) = GeneralCode.GetSytemTypeStr(GeneralDEF.SYSTEM_TYPE.PLAN_2D, False, Nothing) OrElse
                    IO.Path.GetFileName(f1) = GeneralCode.GetSytemTypeStr(GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION, False, Nothing) OrElse
                    IO.Path.GetFileName(f1) = GeneralCode.GetSytemTypeStr(GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, False, Nothing) Then
                    For Each f2 In IO.Directory.GetDirectories(f1)
                        ' The two accepted model-type folder names come from GetModelType with the
                        ' first Boolean False and then True.
                        If IO.Path.GetFileName(f2).ToUpper = GeneralCode.GetModelType(False, True, Nothing).ToUpper OrElse
                        IO.Path.GetFileName(f2).ToUpper = GeneralCode.GetModelType(True, True, Nothing).ToUpper Then
                            For Each f3 In IO.Directory.GetDirectories(f2)
                                For Each f4 In IO.Directory.GetFiles(f3)
                                    ' For example, "Proj\<system>\<modeltype>\Dam\DAM.SVM"
                                    ' matches, since the extension and the base name are compared
                                    ' in upper case.
                                    If IO.Path.GetExtension(f4).ToUpper = ".SVM" AndAlso IO.Path.GetFileNameWithoutExtension(f4).ToUpper = IO.Path.GetFileName(f3).ToUpper Then Return True
                                Next
                            Next
                        End If
                    Next
                End If
                ' This check runs for every subfolder, whether or not it is a system-type folder;
                ' for example "Proj\Alpha\Alpha.svp" returns True.
                For Each f2 In IO.Directory.GetFiles(f1)
                    If IO.Path.GetExtension(f2).ToUpper = ".SVP" AndAlso IO.Path.GetFileNameWithoutExtension(f2).ToUpper = IO.Path.GetFileName(f1).ToUpper Then Return True
                Next
            Next
            Return False
        End Function
    End Class


    ''' <summary>
    ''' Maps a project ID to a list of paths. Unlike the other records, its SaveInDB passes no
    ''' SQLite connection.
    ''' </summary>
    <Serializable>
    Public Class OneProjectPathMapping
        Public ProjectID As String = ""
        Public ProjectPathList As New List(Of String)
        ''' <summary>
        ''' False by default; nothing in this class sets it.
        ''' </summary>
        Public IsEmpty As Boolean = False
        Public Function SaveInDB() As Boolean
            Try
                Return SVManagerDBFunctions.InsertOneProjectMapping(Me)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Project Mapping", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Model group record tied to a project by GUID and ID. ModelGroupOrder stays at -1 until an
    ''' order is assigned.
    ''' </summary>
    <Serializable>
    Public Class OneModelGroup
        Implements System.ICloneable
        Public ModelGroupGUID As Guid
        Public ModelGroupProjectGUID As Guid
        Public ModelGroupName As String
        Public ModelGroupOrder As Integer = -1
        Public ModelGroupProjectID As String

        ''' <summary>
        ''' Returns False without a connection; insert exceptions are shown in a dialog and return
        ''' False.
        ''' </summary>
        Public Function SaveInDB(SQLite As SYMENIAUtilities.SQLiteDBFunctions, projectGUID As Guid) As Boolean
            Try
                If SQLite Is Nothing Then Return False
                Return SVManagerDBFunctions.InsertOneModelGroup(SQLite, Me)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "ProjectManager Insert Group", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        Public Function Clone() As Object Implements System.ICloneable.Clone
            Dim oP As New OneModelGroup
            oP.MemberCopy(Me)
            Return oP
        End Function
        ''' <summary>
        ''' All five fields are GUIDs, Integers or Strings, so the copy shares no mutable state with
        ''' the source.
        ''' </summary>
        Private Sub MemberCopy(ByVal obj As Object)
            Dim that As OneModelGroup = DirectCast(obj, OneModelGroup)
            Me.ModelGroupGUID = that.ModelGroupGUID
            Me.ModelGroupProjectGUID = that.ModelGroupProjectGUID
            Me.ModelGroupName = that.ModelGroupName
            Me.ModelGroupOrder = that.ModelGroupOrder
            Me.ModelGroupProjectID = that.ModelGroupProjectID
        End Sub
    End Class
    <Serializable>
    Partial Public Class OneModel
        Implements System.ICloneable
        ''' <summary>
        ''' Values of the project manager's solution-type filter (SYMENIA_Config.displayModelTypeOptionsV2).
        ''' </summary>
        Public Enum MODEL_SOLUTION_TYPE As Integer
            ''' <summary>
            ''' The integer values are fixed explicitly, so the values stored by the filter keep
            ''' their meaning.
            ''' </summary>
            STEADY = 0
            TRANSIENT = 1
        End Enum

        ''' <summary>
        ''' Values of the project manager's material-system filter (a list of integers).
        ''' </summary>
        Public Enum MODEL_SYSTEM As Integer
            ''' <summary>
            ''' The filter stores these as plain integers, so renumbering would change what saved
            ''' filters select.
            ''' </summary>
            USERDEFINED = 0
            PLAXISDESIGN = 1
            VONMISES = 2
            DRUCKERPRAGER = 3
            HOEKBROWN = 4
            HOEKBROWN_SUS = 5
        End Enum

        Public ModelID As String 'One unique ID generated by the system
        Public ProjectID As String
        Public ModelGUID As Guid 'ID in model server
        Public Title As String 'Name in the view
        Public ApplicationID As GlobalSettings.SYMENIA_SOFTWARE
        ''' <summary>
        ''' Defaults to ALL until set.
        ''' </summary>
        Public ModelOrigin As MODEL_ORIGIN = MODEL_ORIGIN.ALL
        ''' <summary>
        ''' New models default to a two-dimensional system.
        ''' </summary>
        Public ModelSystem As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
        ''' <summary>
        ''' The items of this ArrayList are serialized as SYMENIA_SOFTWARE values under these names.
        ''' </summary>
        <Xml.Serialization.XmlArray("ModelProcess_List")>
        <Xml.Serialization.XmlArrayItem("ModelProcessList", GetType(GlobalSettings.SYMENIA_SOFTWARE))>
        Public ModelProcessDetailsList As ArrayList
        ''' <summary>
        ''' False unless set; the solution-type enum above is separate and does not change it.
        ''' </summary>
        Public IsTransient As Boolean = False

        Public FilePathAndName As String

        ''' <summary>
        ''' Verification counters all start at zero and are plain counts.
        ''' </summary>
        Public ForVerification As Boolean = False
        Public NumVerificationGraphs As Integer = 0
        Public NumVerResults_ExternalData As Integer = 0
        Public NumVerResults_Flux As Integer = 0
        Public NumVerResults_BoundaryFlux As Integer = 0
        Public NumVerResults_SurfaceFlux As Integer = 0
        Public NumVerResults_Well As Integer = 0
        Public NumVerResults_Tunnel As Integer = 0
        Public NumVerResults_PointHistory As Integer = 0
        Public NumVerResults_Range As Integer = 0
        Public NumVerResults_PointHistory_Primary As Integer = 0
        Public NumVerResults_Range_Primary As Integer = 0
        Public NumVerResults_PZHistory As Integer = 0
        Public NumVerResults_ClimateHistory As Integer = 0
        Public NumVerResults_Review As Integer = 0

        Public MaterialPropertyVerificationApplicable As Boolean = False
        Public TutorialManual As Boolean = False
        Public VerificationManual As Boolean = False
        Public ExampleManual As Boolean = False
        Public NotValidFlexPDEStudent As Boolean = False
        Public DistributionModel As Boolean = False

        Public FEMVerificationReference As GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX = GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX.None
        Public SLOPEVerificationReference As Integer = -1

        Public Description As String = ""
        Public Keywords As String = ""
        Public Features As String = ""
        Public CreateDate As Date
        Public Solver As GlobalSettings.SOLVER = GlobalSettings.SOLVER.FlexPDE
        Public Runtime As Double
        Public SlopeRuntime As Double

        Public SlopeMinFOS As String = ""
        Public SlopeMinFOSType As String = ""
        Public AppVersion As String = ""
        Public DateExecuted As Date
        Public ModifyDate As Date

        ''' <summary>
        ''' Defaults to NEWMODEL. A CLOUD value makes RemoveOneModel refuse to delete the model.
        ''' </summary>
        Public Sync As OneDBSync.SYNC_TYPE = OneDBSync.SYNC_TYPE.NEWMODEL
        Public SyncUrl As String = ""
        ''' <summary>
        ''' Excluded from XML, so after loading from XML it is -1 until set in code.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public OnlineModelId As Integer = -1
        Public SVOnlineModelID As String = ""
        Public SVUserID As String = ""
        Public ModelMinAuthorLevel As String = ""
        ''' <summary>
        ''' Defaults to True until set.
        ''' </summary>
        Public LocalGUIDSameAsCloudGUID As Boolean = True

        ''' <summary>
        ''' Project sequence and group fields are excluded from XML and keep their defaults after
        ''' loading until code assigns them.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ModelProjectSequence As Integer = -1
        <Xml.Serialization.XmlIgnore>
        Public ModelGroupGUID As Guid
        <Xml.Serialization.XmlIgnore>
        Public ModelGroupSequence As Integer = -1
        Public ICReference As String = ""
        <Xml.Serialization.XmlIgnore>
        Public ModelUnitType As GeneralDEF.UNIT_TYPE
        <Xml.Serialization.XmlIgnore>
        Public ModelTimeUnit As String = ""

        Public GSELicense As String = ""
        Public AdvancedLicense As String = ""

        ''' <summary>
        ''' Neither dictionary is serialized, and both stay Nothing until assigned, so callers must
        ''' check before use.
        ''' </summary>
        <Xml.Serialization.XmlIgnore>
        Public ModelLinkInfoList As Dictionary(Of Guid, SYMENIAModelLink)
        <Xml.Serialization.XmlIgnore>
        Public MaterialInfoList As Dictionary(Of Guid, List(Of String))

        ''' <summary>
        ''' A public parameterless constructor is required by XmlSerializer to rebuild instances.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Delegates to Populate with NEWMODEL as the sync state.
        ''' </summary>
        Public Sub New(model As LanroRenModel, filePathAndName As String)
            Populate(model, filePathAndName, OneDBSync.SYNC_TYPE.NEWMODEL)
        End Sub
        ''' <summary>
        ''' Same as the previous overload, but the caller supplies the sync state.
        ''' </summary>
        Public Sub New(model As LanroRenModel, filePathAndName As String, sync As OneDBSync.SYNC_TYPE)
            Populate(model, filePathAndName, sync)
        End Sub
        ''' <summary>
        ''' Builds the record from a project object rather than a model through the Populate
        ''' overload that takes one.
        ''' </summary>
        Public Sub New(project As LanroRenProject, filePathAndName As String)
            Populate(project, filePathAndName)
        End Sub

    End Class
End Class
End Namespace
