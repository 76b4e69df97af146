Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.View
Imports SYMENIA.SVSFEModels.Materials
Imports System.ComponentModel
Imports SYMENIA.SYMENIAUtilities
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Model
<Serializable()> <XmlRoot("SVSXMLModel")> Public Class LanroRenModel : Inherits XMLFile

    Private Const HASH_VERSION As Integer = 4
    ''' <summary>
    ''' Caps how many characters the checksum signature may hold. Because the fold adds one
    ''' character per XML line, this limits how many lines of a file feed the checksum. It also
    ''' sizes the shared builder.
    ''' </summary>
    Private Const HASH_MAX_LENGTH As Integer = 50000
    ''' <summary>
    ''' One builder serves every instance, for the checksum on both load and save. Each use clears
    ''' it with Remove before appending, so content from an earlier file never enters a new
    ''' signature.
    ''' </summary>
    Private Shared _myStringBuilder As New StringBuilder(HASH_MAX_LENGTH + 10)

    ''' <summary>
    ''' Dirty flag. Property setters set it when they change a value, and only MarkAsSaved clears
    ''' it. It starts True, so a newly constructed model reports that it needs saving.
    ''' </summary>
    Dim _notSaved As Boolean = True

    Private _onlineModelID As String = ""
    Private _userID As String = ""
    ''' <summary>
    ''' Serialized as LanroRenVersion. Validate overwrites it with the running software version, so
    ''' a model that is validated and saved is stamped with the current version, not the one it was
    ''' loaded from.
    ''' </summary>
    Private _officeVersion As String = GlobalSettings.SoftwareVersion

    ''' <summary>
    ''' Version string of the file as loaded; it is kept out of the XML. LoadAndUpgradeFile fills it
    ''' from the version elements, and Read and UpgradeAndWriteFile reset it from _officeVersion.
    ''' Validate and the save path turn it into a numeric code for SYMENIAValidate.
    ''' </summary>
    Private _sourceVersion As String = GlobalSettings.SoftwareVersion
    Private _applicationID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
    Private _modelDataSource As SYMENIAFrontEndModelSource = Nothing
    Private _acuMeshDataSource As SYMENIAAcuMeshDataSource = Nothing
    Private _viewTemplate As LanroRenTemplate = Nothing
    Private _modelHash As String = ""
    Private _selectedSolver As GlobalSettings.SOLVER = GlobalSettings.SOLVER.FlexPDE
    ''' <summary>
    ''' Folder of the last model file read, ending in a backslash. Read sets it, and Validate copies
    ''' it into the front end's Source_Files_Path and then clears it, so it is handed over once.
    ''' </summary>
    Private _sourceFilesPath As String = ""

    Public Overloads Property SVOnlineModelID() As String
        Get
            Return _onlineModelID
        End Get

        Set(ByVal Value As String)
            ' Comparing first means that writing the same value back leaves the model marked as
            ' saved. The other scalar setters follow the same pattern.
            If _onlineModelID <> Value Then
                _onlineModelID = Value
                _notSaved = True
            End If
        End Set
    End Property

    Public Overloads Property SVUserID() As String
        Get
            Return _userID
        End Get
        Set(ByVal Value As String)
            If _userID <> Value Then
                _userID = Value
                _notSaved = True
            End If
        End Set
    End Property

    Public Overloads Property LanroRenVersion() As String
        Get
            Return _officeVersion
        End Get
        Set(ByVal Value As String)
            If _officeVersion <> Value Then
                _officeVersion = Value
                _notSaved = True
            End If
        End Set
    End Property

    <XmlIgnore()> Public ReadOnly Property SourceVersion() As String
        Get
            Return _sourceVersion
        End Get
    End Property

    Public Overloads Property ApplicationID() As GlobalSettings.SYMENIA_SOFTWARE
        Get
            Return _applicationID
        End Get
        Set(ByVal Value As GlobalSettings.SYMENIA_SOFTWARE)
            If _applicationID <> Value Then
                _applicationID = Value
                _notSaved = True
            End If
        End Set
    End Property

    Public Property SelectedSolver() As GlobalSettings.SOLVER
        Get
            Return _selectedSolver
        End Get
        Set(ByVal Value As GlobalSettings.SOLVER)
            If _selectedSolver <> Value Then
                _selectedSolver = Value
                ' Force re-computation of the keyword instance list
                _notSaved = True
                ' The null check lets the solver be set before a front end exists. The
                ' svFEModelDataSource setter pushes the stored solver when a front end is attached
                ' later.
                If _modelDataSource IsNot Nothing Then
                    _modelDataSource.SetCurrentSolver(_selectedSolver)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' When True, LoadAndUpgradeFile accepts files from a newer software version without a prompt.
    ''' Validate also passes the flag to the front end as ModelImporterIsRunning, so it must be set
    ''' before reading.
    ''' </summary>
    Private _modelImporter As Boolean = False
    ''' <summary>
    ''' LoadAndUpgradeFile sets this for distribution files below version code 3000 that pass the
    ''' checksum. Read then clears the distribution and manual flags on the front end.
    ''' </summary>
    Private _removeDistributionFlags As Boolean = False
    <XmlIgnore()> Public Property ModelImporter() As Boolean
        Get
            Return _modelImporter
        End Get
        Set(ByVal Value As Boolean)
            _modelImporter = Value
        End Set
    End Property

    ''' <summary>
    ''' Picks the solver log extension. For FlexPDE with both a name and a folder it checks the
    ''' disk: folder "out\" and name "run" test "out\run_log.txt", returning "_log.txt" if that file
    ''' exists and ".log" otherwise. The folder is joined directly to the name, so it needs its
    ''' trailing separator. Without both arguments, FlexPDE gets "_log.txt" only when the configured
    ''' FlexPDE version is 7. FEHM gets ".out" and every other solver gets ".log".
    ''' </summary>
    Public Function SolverLOGextension(Optional ByVal fileName As String = Nothing, Optional ByVal inputFolderPath As String = Nothing) As String
        If SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso fileName IsNot Nothing AndAlso inputFolderPath IsNot Nothing Then
            If File.Exists(inputFolderPath & fileName & "_log.txt") Then
                Return "_log.txt"
            Else
                Return ".log"
            End If
        ElseIf SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso GlobalSettings.SYMENIA_Config.FlexPDE_Version = 7 Then
            Return "_log.txt"
        Else
            If SelectedSolver = GlobalSettings.SOLVER.FEHM Then
                Return ".out"
            Else
                Return ".log"
            End If
        End If
    End Function

    ''' <summary>
    ''' Assigning a front end always marks the model unsaved, even when the same reference is
    ''' assigned again. It also hands the new front end the stored solver, so its keyword state
    ''' matches SelectedSolver. XmlSerializer goes through this setter when loading.
    ''' </summary>
    <XmlElement("SYMENIA_Front_End_Model")> Public Property svFEModelDataSource() As SYMENIAFrontEndModelSource
        Get
            Return _modelDataSource
        End Get
        Set(ByVal Value As SYMENIAFrontEndModelSource)
            _modelDataSource = Value
            _notSaved = True
            ' Force re-computation of the keyword instance list
            If _modelDataSource IsNot Nothing Then
                _modelDataSource.SetCurrentSolver(_selectedSolver)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the scalar properties, this setter and the viewTemplate setter mark the model unsaved
    ''' on every assignment, without comparing values.
    ''' </summary>
    <XmlElement("SYMENIA_Back_End_Model")> Public Property svBEModelDataSource() As SYMENIAAcuMeshDataSource
        Get
            Return _acuMeshDataSource
        End Get
        Set(ByVal Value As SYMENIAAcuMeshDataSource)
            _acuMeshDataSource = Value
            _notSaved = True
        End Set
    End Property

    <XmlElement("SYMENIA_View_Template")> Public Property viewTemplate() As LanroRenTemplate
        Get
            Return _viewTemplate
        End Get
        Set(ByVal Value As LanroRenTemplate)
            _viewTemplate = Value
            _notSaved = True
        End Set
    End Property

    ''' <summary>
    ''' Holds the checksum written for distribution models. UpgradeAndWriteFile blanks it before
    ''' each save and fills it only for a distribution front end. LoadAndUpgradeFile reads the
    ''' element directly from the XML to verify it.
    ''' </summary>
    Public Property Model_Hash4() As String
        Get
            Return _modelHash
        End Get
        Set(ByVal Value As String)
            If _modelHash <> Value Then
                _modelHash = Value
                _notSaved = True
            End If
        End Set
    End Property

    Private Sub UnknownNodeHandler(sender As Object, e As XmlNodeEventArgs)
    End Sub

    Private Sub UnknownElementHandler(sender As Object, e As XmlElementEventArgs)
        Dim unknownElement As XmlElement = e.Element
    End Sub

    Private Sub UnknownAttributeHandler(sender As Object, e As XmlAttributeEventArgs)
        Dim unknownAttribute As XmlAttribute = e.Attr
    End Sub

    ''' <summary>
    ''' Back-end and NULL software IDs are judged by the back-end source alone, and every other ID
    ''' by the front end alone. A model holding only a front end therefore counts as empty for the
    ''' back end.
    ''' </summary>
    Public Function IsEmptyModel(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
            Return (svBEModelDataSource Is Nothing)
        End If
        Return (svFEModelDataSource Is Nothing)
    End Function

    ''' <summary>
    ''' Reports geometry when any region has at least one circle or a polygon with at least one
    ''' vertex. No regions, or regions with only empty polygons, give False. The cast assumes every
    ''' PolygonList entry is a OneRegionPolygon.
    ''' </summary>
    Public Function ModelContainsGeometry() As Boolean
        If svFEModelDataSource Is Nothing Then Return False
        For iSubRegion As Integer = 0 To svFEModelDataSource.RegionInfoList.Count - 1
            Dim oSubRegion As OneRegion = svFEModelDataSource.RegionInfoList(iSubRegion)
            If oSubRegion.CircleList.Count > 0 Then Return True
            For iPolygon As Integer = 0 To oSubRegion.PolygonList.Count - 1
                If CType(oSubRegion.PolygonList(iPolygon), OneRegionPolygon).nVertex > 0 Then Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Back-end and NULL IDs check sources in this order: the slope back end's system type (if
    ''' SlopeBackEnd is set and its source exists), then the mesh back end's, then the front end's.
    ''' Other IDs use the front end only. With no source available the result is SYSTEM_TYPE.NULL.
    ''' </summary>
    Public Function GetSystemType(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As GeneralDEF.SYSTEM_TYPE
        If softwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then
            If svBEModelDataSource IsNot Nothing Then
                If svBEModelDataSource.SlopeBackEnd AndAlso svBEModelDataSource.svBESlopeDataSource IsNot Nothing Then
                    Return svBEModelDataSource.svBESlopeDataSource.SystemType
                End If
                If svBEModelDataSource.svBEMeshDataSource IsNot Nothing Then
                    Return svBEModelDataSource.svBEMeshDataSource.SystemType()
                End If
                If svFEModelDataSource IsNot Nothing Then
                    Return svFEModelDataSource.SystemType
                End If
            Else
                If svFEModelDataSource IsNot Nothing Then
                    Return svFEModelDataSource.SystemType
                End If
            End If
        Else
            If svFEModelDataSource IsNot Nothing Then
                Return svFEModelDataSource.SystemType
            End If
        End If
        Return SVSFEModels.GeneralDEF.SYSTEM_TYPE.NULL
    End Function

    ''' <summary>
    ''' Default indexed property, so model(id) reads the view. The view comes from the front end
    ''' only and falls back to XYZ when there is none. XmlIgnore keeps it out of the file.
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Default Public ReadOnly Property CurrentView(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As GeneralDEF.VIEW_MODE
        Get
            If svFEModelDataSource Is Nothing Then Return GeneralDEF.VIEW_MODE.XYZ
            Return svFEModelDataSource.CurrentView()
        End Get
    End Property

    ReadOnly Property Is2DView(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
        Get
            If svFEModelDataSource IsNot Nothing Then Return svFEModelDataSource.Is2DView
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The X, Y and Z scales fall back to 1.0 without a front end, so callers can multiply by them
    ''' unconditionally.
    ''' </summary>
    Public Function ScaleX() As Double
        If svFEModelDataSource Is Nothing Then Return 1.0
        Return svFEModelDataSource.Scaling.X
    End Function

    Public Function ScaleY() As Double
        If svFEModelDataSource Is Nothing Then Return 1.0
        Return svFEModelDataSource.Scaling.Y
    End Function

    Public Function ScaleZ() As Double
        If svFEModelDataSource Is Nothing Then Return 1.0
        Return svFEModelDataSource.Scaling.Z
    End Function

    ''' <summary>
    ''' Chooses which axis scale is used horizontally. The branch depends on the global
    ''' GlobalSettings.SoftwareID, not on an argument. Outside the back-end and NULL modes it
    ''' delegates to the front end. In those modes only 3D slope and 3D mesh models can pick a scale
    ''' other than X, and every unmatched path ends at ScaleX.
    ''' </summary>
    Public Function GetCurrentHorizontalScale() As Double

        If svFEModelDataSource Is Nothing Then Return ScaleX()

        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND OrElse _
                GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then

            If svBEModelDataSource IsNot Nothing Then
                ' For a slope back end, a 2D cut of a 3D model viewed as YZ_2D uses the Y scale,
                ' and every other slope case keeps X. This branch always returns, so the mesh
                ' branch below runs only when SlopeBackEnd is False.
                If svBEModelDataSource.SlopeBackEnd Then
                    If svBEModelDataSource.svBESlopeDataSource Is Nothing Then Return ScaleX()
                    If svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Return ScaleX()
                    ' 3D Slope model
                    If svFEModelDataSource.Is2DView AndAlso svFEModelDataSource IsNot Nothing AndAlso svFEModelDataSource.dataSource3DTo2D IsNot Nothing Then
                        Select Case svFEModelDataSource.CurrentView()
                            Case GeneralDEF.VIEW_MODE.YZ_2D
                                Return ScaleY()
                            Case Else
                                Return ScaleX()
                        End Select
                    Else
                        Return ScaleX()
                    End If
                End If

                ' On a 3D mesh, XZ and YZ slices return the Z scale. GetCurrentVerticalScale
                ' returns ScaleX for an XZ slice, so the two methods must be changed together.
                If svBEModelDataSource.svBEMeshDataSource IsNot Nothing Then
                    If svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Return ScaleX()
                    ' 3D Mesh model
                    Dim viewType As SYMENIADataSource.DisplayView = svFEModelDataSource.CurrentDisplayView()

                    Select Case viewType
                        Case SYMENIADataSource.DisplayView.XZSlice, SYMENIADataSource.DisplayView.YZSlice
                            Return ScaleZ()
                        Case Else
                            Return ScaleX()
                    End Select
                End If
            End If
        ElseIf svFEModelDataSource IsNot Nothing Then
            Return svFEModelDataSource.GetCurrentHorizontalScale()
        End If

        ' Let's do something that makes sense
        Return ScaleX()
    End Function

    ''' <summary>
    ''' Mirrors GetCurrentHorizontalScale with Y as the default. 2D cuts of a 3D slope model viewed
    ''' as YZ_2D, XZ_2D or SD_2D use the Z scale, and an XZ slice of a 3D mesh uses the X scale. All
    ''' other cases, including a missing front end, return ScaleY.
    ''' </summary>
    Public Function GetCurrentVerticalScale() As Double
        If svFEModelDataSource Is Nothing Then Return ScaleY()

        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND OrElse _
                GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL Then

            If svBEModelDataSource IsNot Nothing Then
                If svBEModelDataSource.SlopeBackEnd Then
                    If svBEModelDataSource.svBESlopeDataSource Is Nothing Then Return ScaleY()
                    If svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Return ScaleY()
                    ' 3D Slope model
                    If svFEModelDataSource.Is2DView AndAlso svFEModelDataSource IsNot Nothing AndAlso svFEModelDataSource.dataSource3DTo2D IsNot Nothing Then
                        Dim viewType As GeneralDEF.VIEW_MODE = svFEModelDataSource.CurrentView()
                        Select Case viewType
                            Case GeneralDEF.VIEW_MODE.YZ_2D, GeneralDEF.VIEW_MODE.XZ_2D, GeneralDEF.VIEW_MODE.SD_2D
                                Return ScaleZ()
                            Case Else
                                Return ScaleY()
                        End Select
                    Else
                        Return ScaleY()
                    End If
                End If

                If svBEModelDataSource.svBEMeshDataSource IsNot Nothing Then
                    If svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then Return ScaleY()
                    ' 3D Mesh model
                    Dim viewType As SYMENIADataSource.DisplayView = svFEModelDataSource.CurrentDisplayView()

                    Select Case viewType
                        Case SYMENIADataSource.DisplayView.XZSlice
                            Return ScaleX()
                        Case Else
                            Return ScaleY()
                    End Select
                End If
            End If
        ElseIf svFEModelDataSource IsNot Nothing Then
            Return svFEModelDataSource.GetCurrentVerticalScale()
        End If

        ' Let's do something that makes sense
        Return ScaleY()
    End Function

    ''' <summary>
    ''' Parameterless constructor required by XmlSerializer. All fields keep their declared
    ''' defaults, including the FlexPDE solver and a NULL application ID.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal applicationID As GlobalSettings.SYMENIA_SOFTWARE)
        MyBase.New()
        _applicationID = applicationID
    End Sub

    ''' <summary>
    ''' The overloads differ by enum type, so passing a SOLVER selects this one and leaves the
    ''' application ID at NULL.
    ''' </summary>
    Public Sub New(ByVal SelectedSolver As GlobalSettings.SOLVER)
        MyBase.New()
        _selectedSolver = SelectedSolver
    End Sub

    Public Sub New(ByVal applicationID As GlobalSettings.SYMENIA_SOFTWARE, ByVal SelectedSolver As GlobalSettings.SOLVER)
        MyBase.New()
        _applicationID = applicationID
        _selectedSolver = SelectedSolver
    End Sub

    ''' <summary>
    ''' Copy constructor routed through MemberCopy. In most cases the data sources end up shared by
    ''' reference with m, while the view template is rebuilt through the LanroRenTemplate
    ''' constructor. Callers who need independent data must copy the sources first.
    ''' </summary>
    Public Sub New(m As LanroRenModel)
        MyBase.New()
        MemberCopy(m)
    End Sub

    ''' <summary>
    ''' Returns a model that shares its front-end and back-end sources with this one, not an
    ''' independent deep copy.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Return New LanroRenModel(Me)
    End Function

    ''' <summary>
    ''' Used when no stylesheet is needed. It deserializes straight from the document already parsed
    ''' by LoadAndUpgradeFile, then resolves paths on the result. MoveToRoot makes the subtree start
    ''' at the document node wherever the caller left the navigator.
    ''' </summary>
    Private Function TransformAndDeserialize(ByVal fileName As String, ByVal version As Integer, _
       ByVal navigator As XPathNavigator, ByVal xs As XmlSerializer) As Object
        ' Unwind the stream
        navigator.MoveToRoot()
        Dim o As Object = xs.Deserialize(navigator.ReadSubtree)
        Dim m As LanroRenModel = CType(o, LanroRenModel)
        If m.svFEModelDataSource IsNot Nothing Then
            If m.svFEModelDataSource.SVSeismicFrontEndModel IsNot Nothing AndAlso _
                    m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel IsNot Nothing AndAlso _
                    m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls IsNot Nothing Then

                ' A seismic dynamic project path is stored either empty or with a ".\" prefix, and
                ' both forms are resolved against the model file's folder. For file "proj\a.ext",
                ' an empty path becomes "proj", and ".\dyn" becomes "proj" & "\dyn" = "proj\dyn",
                ' because Substring(1) drops only the dot. UpgradeAndWriteFile writes these same
                ' two forms.
                If String.IsNullOrEmpty(m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath) Then
                    m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName)
                Else
                    ' In versions prior to 5300, we used ".\" to refer to current directory
                    If m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath.StartsWith(".\") Then
                        m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName) & _
                                                                                                                                m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath.Substring(1)
                    End If
                End If
            End If
            ' Runs after the project path step, so the front end's relative paths are also
            ' resolved against the file being loaded. The save path converts them back to relative
            ' before writing.
            m.svFEModelDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
        End If
        m = Nothing
        Return o
    End Function

    ''' <summary>
    ''' Upgrade path. It applies an XSLT stylesheet, passed as a string, to the original document
    ''' and deserializes the transformed XML. It then resolves paths exactly as the other overload
    ''' does. The memory stream is closed in Finally even if the transform or deserialization
    ''' throws.
    ''' </summary>
    Private Function TransformAndDeserialize(ByVal fileName As String, ByVal originalFile As XPathDocument, _
       ByVal stylesheet As String, ByVal xs As XmlSerializer) As Object
        Dim ms As MemoryStream = Nothing
        Try
            Dim xslt As XslCompiledTransform = New XslCompiledTransform()
            xslt.Load(New XmlTextReader(New StringReader(stylesheet)))
            ms = New MemoryStream()
            xslt.Transform(originalFile, Nothing, ms)
            ' Rewind after the transform, so both the optional copy and the serializer read from
            ' the start.
            ms.Position = 0

            ' Developers can put a Transformed_*.SVM(A) file in the data folder
            ' if they would prefer that all users use a newly transformed file
            If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                Dim foldername As String = Application.UserAppDataPath
                foldername = foldername.Substring(0, foldername.LastIndexOf("\"))
                foldername = foldername.Substring(0, foldername.LastIndexOf("\"))
                Dim newGuid As Guid = Guid.NewGuid()
                Dim shortGuid As String = newGuid.ToString("n").Substring(0, 8)
                Dim transformedFileName As String = String.Format("{0}\{1} {2}\Transformed_{3}_{4}{5}", foldername, "PRINOTEC LE",
                    "CONNECT Edition", Path.GetFileNameWithoutExtension(fileName), shortGuid, Path.GetExtension(fileName))
                ' The copy is written only when that folder already exists; nothing is created.
                ' Afterwards the stream is rewound again, because the reader has consumed it and
                ' the serializer would otherwise see no data.
                If Directory.Exists(Path.GetDirectoryName(transformedFileName)) Then
                    Dim msreader As New StreamReader(ms)
                    Dim msstreamwriter As New StreamWriter(transformedFileName)
                    While Not msreader.EndOfStream
                        msstreamwriter.WriteLine(msreader.ReadLine)
                    End While
                    msstreamwriter.Flush()
                    msstreamwriter.Close()
                    ms.Position = 0
                End If
            End If

            ' The serializer reads the transformed XML, not the original file, so everything after
            ' this sees the upgraded layout.
            Dim o As Object = xs.Deserialize(ms)
            Dim m As LanroRenModel = CType(o, LanroRenModel)
            If m.svFEModelDataSource IsNot Nothing Then
                If m.svFEModelDataSource.SVSeismicFrontEndModel IsNot Nothing AndAlso _
                        m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel IsNot Nothing AndAlso _
                        m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls IsNot Nothing Then

                    If String.IsNullOrEmpty(m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath) Then
                        m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName)
                    Else
                        ' In versions prior to 5300, we used ".\" to refer to current directory
                        If m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath.StartsWith(".\") Then
                            m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName) & _
                                                                                                                                    m.svFEModelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath.Substring(1)
                        End If
                    End If
                End If
                m.svFEModelDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
            End If
            m = Nothing
            Return o
        Finally
            If ms IsNot Nothing Then
                ms.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Classifies the file by extension and parses it once into an XPathDocument. It scans a few
    ''' elements under SVSXMLModel for version and flags, verifies the distribution checksum and
    ''' rejects unsupported files. It then deserializes either directly or through exactly one XSLT
    ''' upgrade picked by version. The first branch that returns ends the load, so the order of the
    ''' checks decides which rule wins.
    ''' </summary>
    Protected Overrides Function LoadAndUpgradeFile(ByVal fileName As String, _
       Optional ByVal stream As Stream = Nothing) As Object

        ' Extensions are lower-cased and matched with StartsWith, so an extension that merely
        ' begins with one of the configured constants counts as that kind. A file matching none of
        ' the three skips every version gate and is deserialized directly.
        Dim FileIsLanroRenModel As Boolean = Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVM)
        Dim FileIsLanroRenBackEnd As Boolean = Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVA)
        Dim FileIsLanroRenTemplate As Boolean = Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVT)

        Dim document As XPathDocument = Nothing

        ' Parses from the stream when one is given, otherwise from the path. Any parse failure is
        ' rethrown as a FormatException with the original as its inner exception.
        Try
            If stream IsNot Nothing Then
                document = New XPathDocument(stream)
            Else
                document = New XPathDocument(fileName)
            End If
        Catch e As Exception
            Throw New FormatException(
               String.Format("{0} is in an unrecognized file format", fileName), e)
        End Try

        ' Create a navigator to read the tree structure
        Dim navigator As XPathNavigator = document.CreateNavigator()
        Dim foundVersionInfo As Boolean = False
        ' Stays 0 when no version element is found. A model file with no version therefore fails
        ' the minimum-version check, and a template file with no version takes the V2b stylesheet.
        Dim version As Integer = 0
        ' Let's assume that the file was saved recently
        Dim fHashMatch As Boolean = False

        Dim oneEqualLess32 As Boolean = False

        Dim fIs2006Model As Boolean = False
        Dim SkipBackEndCheck As Boolean = False

        Dim Model_Hash_stored As String = ""
        Dim fOfficeModelIsDistribution As Boolean = False

        ' Does this model contain a FlexPDE mesh and solve settings?
        Dim hasFlexPDESettings As Boolean = False

        ' Does this model contain a V2014 style AxisX element?
        Dim has2014XYZ As Boolean = False

        ' Each probe uses MoveToChild, which finds the first child element of that name wherever
        ' it sits among its siblings. It is paired with MoveToParent, so the navigator is back on
        ' SVSXMLModel before the next probe, and a failed return is treated as a malformed file.
        If navigator.MoveToChild("SVSXMLModel", "") = True Then
            ' Look for the LanroRenVersion element
            If navigator.MoveToChild("LanroRenVersion", "") = True Then
                Dim officeVersionString As String = navigator.Value
                If officeVersionString.Length > 0 Then
                    foundVersionInfo = True
                    ' Numeric code from LanroRenVersion. A value starting with "1." marks a legacy
                    ' model, which also pre-sets the match flag so no hash element is examined
                    ' later.
                    version = GlobalSettings.GetSoftwareVersionCode(officeVersionString)
                    ' Force this soil element data type to be assigned
                    oneEqualLess32 = True
                    _sourceVersion = officeVersionString.ToString()
                    If _sourceVersion.StartsWith("1.") Then
                        fIs2006Model = True
                        fHashMatch = True
                    End If
                End If
                If Not navigator.MoveToParent() Then
                    Throw New FormatException(
                       String.Format("{0} is in an unrecognized file format - XML error", fileName))
                End If
            End If

            ' Look for the ApplicationVersion element
            If navigator.MoveToChild("ApplicationVersion", "") = True Then
                Dim officeVersionString As String = navigator.Value
                ' ApplicationVersion counts only when LanroRenVersion gave nothing. Mod binds
                ' tighter than +, so the code is 1000 plus the last three digits: "2.5" becomes
                ' "25", giving 1000 + 25 = 1025, and the source version reads "1.0.25". "X" counts
                ' as 9, and any other non-digit makes CInt throw. Every file with this element is
                ' treated as legacy.
                If officeVersionString.Length > 0 AndAlso foundVersionInfo = False Then
                    foundVersionInfo = True
                    version = 1000 + CInt(officeVersionString.Replace(".", "").Replace("X", "9")) Mod 1000
                    If officeVersionString.Length > 3 Then
                        _sourceVersion = String.Format("{0}.{1}", version \ 1000, officeVersionString.Substring(officeVersionString.Length - 4, 4))
                    Else
                        _sourceVersion = String.Format("{0}.{1}.{2}", version \ 1000, (version Mod 1000) \ 100, version Mod 100)
                    End If
                    fIs2006Model = True
                    fHashMatch = True
                End If
                If Not navigator.MoveToParent() Then
                    Throw New FormatException(
                       String.Format("{0} is in an unrecognized file format - XML error", fileName))
                End If
            End If

            If navigator.MoveToChild("SYMENIA_Front_End_Model", "") Then
                If navigator.MoveToChild("Model_Configurations", "") Then
                    ' Look for a FlexPDE
                    If navigator.MoveToChild("FlexPDEMeshSettings", "") Then
                        hasFlexPDESettings = True
                        If Not navigator.MoveToParent() Then
                            Throw New FormatException(
                              String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                    If navigator.MoveToChild("SVSolid_Model_Settings", "") Then
                        If navigator.MoveToChild("CurrentConsolidationFormulation", "") Then
                            ' A consolidation formulation other than "GENERAL" stops the load
                            ' outright, before any checksum or version handling.
                            If navigator.Value <> "GENERAL" Then
                                Throw New FormatException(String.Format("The consolidation formulation is this model is obsolete. Model cannot be imported."))
                            End If
                            If Not navigator.MoveToParent() Then
                                Throw New FormatException(
                                  String.Format("{0} is in an unrecognized file format - XML error", fileName))
                            End If
                        End If
                        If Not navigator.MoveToParent() Then
                            Throw New FormatException(
                              String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                    If Not navigator.MoveToParent() Then
                        Throw New FormatException(
                          String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                End If

                If navigator.MoveToChild("DistributionModel", "") Then
                    ' Only the exact text "true" marks a distribution file. Only such files have
                    ' their checksum elements examined below.
                    If navigator.Value = "true" Then
                        fOfficeModelIsDistribution = True
                    End If
                    If Not navigator.MoveToParent() Then
                        Throw New FormatException(
                           String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                End If

                ' Look for the Model_Origin element
                If fIs2006Model AndAlso navigator.MoveToChild("Model_Origin", "") = True Then
                    ' The DEMO origin is checked only for legacy models. It blocks the load unless
                    ' the developer license check passes.
                    If (navigator.Value = "DEMO") AndAlso SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() = False Then
                        Throw New FormatException("LanroRen 2006 DEMO models cannot be imported, please obtain a replacement model from Bentley Systems")
                    End If
                    If Not navigator.MoveToParent() Then
                        Throw New FormatException(
                           String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                End If

                If navigator.MoveToChild("AxisXinfo", "") Then
                    ' Presence of AxisXinfo matters only for model files at version code 2999,
                    ' where it selects the V2a stylesheet below.
                    has2014XYZ = True
                    If Not navigator.MoveToParent() Then
                        Throw New FormatException(
                           String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                End If

                If Not navigator.MoveToParent() Then
                    Throw New FormatException(
                       String.Format("{0} is in an unrecognized file format - XML error", fileName))
                End If
            End If

            If navigator.MoveToChild("SYMENIA_Back_End_Model", "") Then

                If navigator.MoveToChild("SystemType", "") Then
                    If Not navigator.MoveToParent() Then
                        Throw New FormatException(
                                            String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                Else
                    SkipBackEndCheck = True
                End If

                If Not navigator.MoveToParent() Then
                    Throw New FormatException(
                                        String.Format("{0} is in an unrecognized file format - XML error", fileName))
                End If
            End If

            ' Look for the Model_Hash element
            If Not fIs2006Model AndAlso navigator.MoveToChild("Model_Hash", "") = True Then
                ' We need to know that the element existed in case we want to 
                ' warn the user that the model has been tampered with
                fHashMatch = True
                If Not navigator.MoveToParent() Then
                    Throw New FormatException(
                       String.Format("{0} is in an unrecognized file format - XML error", fileName))
                End If
            End If

            ' Model_Hash2 and Model_Hash3 only set the presence flag. Only Model_Hash4 carries a
            ' value that is actually verified.
            If Not fIs2006Model Then
                If fOfficeModelIsDistribution Then
                    If navigator.MoveToChild("Model_Hash2", "") = True Then
                        ' We need to know that the element existed in case we want to 
                        ' warn the user that the model has been tampered with
                        fHashMatch = True
                        If Not navigator.MoveToParent() Then
                            Throw New FormatException(
                           String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                End If
            End If

            If Not fIs2006Model Then
                If fOfficeModelIsDistribution Then
                    If navigator.MoveToChild("Model_Hash3", "") = True Then
                        ' We need to know that the element existed in case we want to
                        ' warn the user that the model has been tampered with
                        fHashMatch = True
                        If Not navigator.MoveToParent() Then
                            Throw New FormatException(
                           String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                End If
            End If

            If Not fIs2006Model Then
                If fOfficeModelIsDistribution Then
                    ' This version introduced a public software version
                    If navigator.MoveToChild("Model_Hash4", "") = True Then
                        ' The stored checksum text. It is read only for non-legacy distribution
                        ' files, and a non-empty value triggers the recomputation below.
                        Model_Hash_stored = navigator.Value
                        If Not navigator.MoveToParent() Then
                            Throw New FormatException(
                           String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                End If
            End If

            ' Go back up to the root element
            If Not navigator.MoveToParent() Then
                Throw New FormatException(
                   String.Format("{0} is in an unrecognized file format - XML error", fileName))
            End If
        Else
            Throw New FormatException(
               String.Format("{0} is in an unrecognized file format - cannot open", fileName))
        End If

        ' Recomputes the signature exactly as UpgradeAndWriteFile does when saving a distribution
        ' model, then compares it with the stored value. A mismatch overrides any presence flag
        ' set above.
        If Not Model_Hash_stored = "" Then
            _myStringBuilder.Remove(0, _myStringBuilder.Length)
            Dim signature As Char = " "

            ' The first signature character is a space XOR-folded with every character of the XML
            ' declaration text.
            Dim sourceString As String = "<?xml version=""1.0""?>"
            For Each c As Char In sourceString
                signature = Convert.ToChar(Convert.ToUInt16(signature) Xor Convert.ToUInt16(c))
            Next
            _myStringBuilder.Append(signature)

            ' The navigator is back on the document root, so OuterXml covers the whole file. Each
            ' trimmed line folds to one character seeded with a space, so indentation is ignored:
            ' "ab" gives 32 Xor 97 = 65, then 65 Xor 98 = 35, which is "#". Reading stops at the
            ' first line starting with "<Model_Hash", so the stored hash never feeds its own
            ' signature, or once HASH_MAX_LENGTH characters are collected.
            Dim sr2 As New StringReader(navigator.OuterXml)
            Do While sr2.Peek() <> -1 AndAlso _myStringBuilder.Length < HASH_MAX_LENGTH
                Dim line As String = sr2.ReadLine().Trim
                If line.StartsWith("<Model_Hash") Then
                    Exit Do
                End If
                signature = " "
                For Each c As Char In line
                    signature = Convert.ToChar(Convert.ToUInt16(signature) Xor Convert.ToUInt16(c))
                Next
                _myStringBuilder.Append(signature)
            Loop

            ' Compares a hash of the folded signature, computed with the named provider, against
            ' the stored value.
            fHashMatch = SYMENIA.SYMENIAUtilities.SYMENIASecurityEncript.VerifyHash(_myStringBuilder.ToString(), "SHA1CSP", Model_Hash_stored)
        End If

        ' One serializer for this type, shared by every deserialization path below.
        Dim xs As XmlSerializer = GetXmlSerializer(Me.GetType())

        ' A distribution file whose checksum fails is loaded only for developer-authorized users,
        ' after a warning, and then without any stylesheet upgrade. Everyone else gets a
        ' FormatException. Non-distribution files never reach this check.
        If Not fHashMatch AndAlso fOfficeModelIsDistribution Then
            If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() = True Then
                MessageBox.Show(String.Format(GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) & " distribution model file {0} has an invalid checksum and needs to be re-saved", fileName), "Invalid checksum", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return TransformAndDeserialize(fileName, version, navigator, xs)
            Else
                Throw New FormatException(String.Format(GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) & " model file {0} has been hacked, please use a valid model file from Bentley Systems", fileName))
            End If
        Else
            ' Valid distribution files below version code 3000 have their distribution markings
            ' cleared later by Read.
            If fOfficeModelIsDistribution Then
                If version < 3000 Then
                    _removeDistributionFlags = True
                Else
                    _removeDistributionFlags = False
                End If
            End If
        End If

        ' Legacy files, marked by a "1." version or by ApplicationVersion, cannot be loaded as
        ' model or back-end files. Template files are not affected.
        If FileIsLanroRenModel OrElse FileIsLanroRenBackEnd Then
            If fIs2006Model Then
                Throw New FormatException("LanroRen 2006 models must be converted to LanroRen 2009 format before they can be imported")
            End If
        End If

        ' Minimum versions are code 2199 for model files and 2099 for back-end files. Template
        ' files have no minimum here.
        If FileIsLanroRenModel AndAlso version < 2199 Then
            Throw New FormatException("Please download a recent version of LanroRen 2009 and re-scan your model folders before attempting an import")
        ElseIf FileIsLanroRenBackEnd AndAlso version < 2099 Then
            Throw New FormatException("Older Results .SVA files cannot be imported; please download a newer version of LanroRen 2009 and re-save the SVA file before attempting an import")
        End If

        ' Files newer than the running software are deserialized without any stylesheet when the
        ' importer flag is set, or after a warning for developers; otherwise they are rejected.
        ' Template files skip this gate.
        If FileIsLanroRenModel OrElse FileIsLanroRenBackEnd Then
            If version > GlobalSettings.GetSoftwareVersionCode(GlobalSettings.SoftwareVersion) Then
                If _modelImporter = True Then
                    Return TransformAndDeserialize(fileName, version, navigator, xs)
                Else
                    If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_TheModel{param1}WasCreatedInVersion{param2}WhichIsGreaterThanTheVersionCurrentlyInUse{param3}", fileName, _sourceVersion, GlobalSettings.SoftwareVersion, Nothing, Nothing),
                                        "Version Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return TransformAndDeserialize(fileName, version, navigator, xs)
                    Else
                        Throw New FormatException(GlobalSettings.Language.Translate("TR_TheModel{param1}WasCreatedInVersion{param2}WhichIsGreaterThanTheVersionCurrentlyInUse{param3}", fileName, _sourceVersion, GlobalSettings.SoftwareVersion, Nothing, Nothing))
                    End If
                End If

            End If

        End If

        If FileIsLanroRenModel OrElse FileIsLanroRenBackEnd Then
            ' Is this model from the 2008 version, and is it a FemOffice 3D model
            ' that needs to be converted to an FLAC/FEHM model?
            If version < 2999 OrElse (version = 2999 AndAlso Not hasFlexPDESettings) Then
                ' Files at or below 2999 without FlexPDE mesh settings take the V2 stylesheets.
                ' Model files also have duplicate index IDs repaired, which assumes the
                ' transformed result has a front end.
                If FileIsLanroRenModel Then
                    Dim o As Object = TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2, xs)
                    If TypeOf (o) Is LanroRenModel Then
                        DirectCast(o, LanroRenModel).svFEModelDataSource.ValidateAndFixDuplicateIndexIDs()
                    End If
                    Return o
                ElseIf FileIsLanroRenBackEnd Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenBackEndV2, xs)
                Else
                    Throw New FormatException(
                       String.Format("{0} is in an unrecognized file format - cannot open", fileName))
                End If
            End If
        End If

        ' Is this model from the 2009B1 Update #1 version, and is it
        ' a SVT file with a V2014 XYZ file that needs to be converted 
        ' to a V2013 XYZ file?
        If FileIsLanroRenModel AndAlso version = 2999 AndAlso has2014XYZ = True Then
            Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2a, xs)
        ElseIf FileIsLanroRenTemplate AndAlso version = 2999 Then
            Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2a, xs)
        Else
            ' Exactly one stylesheet is applied: the first whose threshold the version falls
            ' below. Code 5100 passes the 5028 and 5053 tests and takes V2d. Code 5200 exactly
            ' takes V2d2 before the 5210 test, and 5205 takes V2e.
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5028 Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2b, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5053 Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2c, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5107 Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2d, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5110 Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2d1, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version = 5200 Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2d2, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5210 Then
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2e, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5213 Then
                    ' Versions 1.4.1.3 adds a FlexPDEVersion field to the Global Settings
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2f, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5301 Then
                    ' V1.5.3.1 added a peopleSoft ID and a new scale origin element
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2g, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5302 Then
                    ' V1.5.3.2 introduces numpu4
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2h, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 5405 Then
                    ' V1.5.4.3 fixes a bug introduced in LanroRen 2009 
                    ' when a default FlexPDE script was saved using a prior version
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2i, xs)
                End If
            End If
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 100400 Then
                    ' V1.10.4up2.0 adds a Hash2 (for future use)
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2j, xs)
                End If
            End If
            ' Model and template files at 210100 or above fall through to the back-end chain.
            ' Since they are not back-end files, they reach the direct deserialization at the end.
            If FileIsLanroRenModel OrElse FileIsLanroRenTemplate Then
                If version < 210100 Then
                    ' V2.1.0 adds a Hash3
                    Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenModelV2k, xs)
                End If
            End If
            ' Back-end files that passed the gates above get one of three stylesheets by version,
            ' or, from 5213 on, direct deserialization.
            If FileIsLanroRenBackEnd AndAlso version < 5203 Then
                Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenBackEndV2a, xs)
            ElseIf FileIsLanroRenBackEnd AndAlso version < 5206 Then
                ' Version 5206 introduces a Report_Summary class
                Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenBackEndV2b, xs)
            ElseIf FileIsLanroRenBackEnd AndAlso version < 5213 Then
                ' Version 5213 introduces a FlexPDEVersion field to Report_Summary
                Return TransformAndDeserialize(fileName, document, My.Resources.LanroRenBackEndV2c, xs)
            Else
                Return TransformAndDeserialize(fileName, version, navigator, xs)
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes only the part of the model that belongs to the target extension. It temporarily nulls
    ''' or replaces the fields the serializer would otherwise include, serializes, and restores
    ''' everything in Finally; the three saved references make that restore possible. Finally also
    ''' turns paths back to absolute, so the in-memory model looks as it did after loading.
    ''' </summary>
    Protected Overrides Sub UpgradeAndWriteFile(ByVal fileName As String)
        Dim ms As MemoryStream = Nothing
        Dim savedFEModel As SYMENIAFrontEndModelSource = _modelDataSource
        Dim savedBEModel As SYMENIAAcuMeshDataSource = _acuMeshDataSource
        Dim savedViewTemplate As LanroRenTemplate = _viewTemplate
        Dim customBackEndTemplate As LanroRenTemplate = Nothing
        Try
            ' The saved file takes its version from _officeVersion. The Finally block uses
            ' _sourceVersion for SYMENIAValidate.
            _sourceVersion = _officeVersion

            ' Save the FEModel as relative paths since FlexPDE Studio 2.3 does not support absolute paths
            If _modelDataSource IsNot Nothing Then
                _modelDataSource.ConvertAbsolutePathsToRelativePaths(fileName)
            End If
            If _modelDataSource IsNot Nothing AndAlso _modelDataSource.SVSeismicFrontEndModel IsNot Nothing AndAlso _
                    _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel IsNot Nothing AndAlso _
                    _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls IsNot Nothing AndAlso _
                    Not String.IsNullOrEmpty(_modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath) Then
                ' Writes the seismic project path relative, with a ".\" prefix, when
                ' Relative_File_Path gives a different form. It is blanked when it equals the
                ' model's own folder. The load path and the Finally block turn both forms back
                ' into absolute paths.
                Dim relativeProjectPath As String = Miscelllaneous.Relative_File_Path(Path.GetDirectoryName(fileName), _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath)
                If _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath <> relativeProjectPath Then
                    _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = ".\" & relativeProjectPath
                ElseIf _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName) Then
                    _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = ""
                End If
            End If

            If _modelDataSource IsNot Nothing Then
                _modelDataSource.GlobalModelSettings.RebuildFeatureKeywordList(_modelDataSource)
            End If

            ' Cleared so a non-distribution save writes an empty Model_Hash4, and a distribution
            ' save starts from a blank value before the checksum pass.
            _modelHash = ""

            ' The custom template is a new template built from the live view template with report
            ' templates hidden. It travels inside whichever data source is saved and is merged
            ' back into the view template in Finally.
            customBackEndTemplate = New LanroRenTemplate(_viewTemplate)
            customBackEndTemplate.HideReportTemplates()

            ' Model files keep only the front end, which must exist. Back-end custom templates are
            ' hidden in the copy, filtered by the back end's IsSpecialBackEndTemplate when a back
            ' end exists. Defaults are hidden and the copy is attached to the front end. The back
            ' end and view template are nulled so they are not serialized.
            If Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVM) Then
                If _acuMeshDataSource Is Nothing Then
                    _modelDataSource.HideBackEndCustomTemplates(customBackEndTemplate, Nothing)
                Else
                    ' Version 1.6.0.0B3 (Build 2000) when this code was revised to only
                    ' hide custom templates not used by either the FEModel or the BEModel
                    _modelDataSource.HideBackEndCustomTemplates(customBackEndTemplate, AddressOf _acuMeshDataSource.IsSpecialBackEndTemplate)
                End If

                _modelDataSource.HideDefaults()
                _modelDataSource.CustomViewTemplate = customBackEndTemplate
                _acuMeshDataSource = Nothing
                _viewTemplate = Nothing
            ElseIf Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVA) Then
                If _modelDataSource IsNot Nothing Then

                    ' LanroRenBackEnd (SVA) files always hide all model custom templates
                    If _acuMeshDataSource Is Nothing Then
                        _modelDataSource.HideFrontEndCustomTemplates(customBackEndTemplate, Nothing)
                    Else
                        ' Version 1.6.0.0B3 (Build 2000) when this code was revised to only
                        ' hide custom templates not used by either the FEModel or the BEModel
                        _modelDataSource.HideFrontEndCustomTemplates(customBackEndTemplate, AddressOf _acuMeshDataSource.IsSpecialBackEndTemplate)
                    End If
                End If
                _acuMeshDataSource.CustomViewTemplate = customBackEndTemplate

                ' _modelDataSource.FEAStates have already been saved as _acuMeshDataSource.FEAStates here,
                ' If svBEMeshDataSource exists, the saving of ZoneNode data is delegated to svBEMeshDataSource._feaStates.
                ' SetZoneSerializationState tells svBEMeshDataSource a Zone has 
                '     Historical data : Increase/Decrease Elevation, Toggle Interior Face
                '     Annotation : Zone gets linked to the associated MeshEntity
                If _acuMeshDataSource.svBEMeshDataSource IsNot Nothing AndAlso _modelDataSource IsNot Nothing Then
                    _acuMeshDataSource.svBEMeshDataSource.UserEntities = _modelDataSource.ExternalUserEntities1
                    SetZoneSerializationState(True)
                End If
                ' If the slope back end has no user entities, it takes ExternalUserEntities2
                ' itself; otherwise that list is appended to its own. Finally detaches both
                ' back-end lists after the write, and Read moves them back.
                If _acuMeshDataSource.svBESlopeDataSource IsNot Nothing AndAlso _modelDataSource IsNot Nothing Then
                    If _acuMeshDataSource.svBESlopeDataSource.UserEntities Is Nothing OrElse _acuMeshDataSource.svBESlopeDataSource.UserEntities.Count = 0 Then
                        _acuMeshDataSource.svBESlopeDataSource.UserEntities = _modelDataSource.ExternalUserEntities2
                    ElseIf _modelDataSource IsNot Nothing AndAlso _modelDataSource.ExternalUserEntities2 IsNot Nothing Then
                        _acuMeshDataSource.svBESlopeDataSource.UserEntities.AddRange(_modelDataSource.ExternalUserEntities2)
                    End If
                End If
                _modelDataSource = Nothing
                _viewTemplate = Nothing
            ElseIf Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVT) Then
                _modelDataSource = Nothing
                _acuMeshDataSource = Nothing
                _viewTemplate.HideDefaultTemplates()
                _viewTemplate.HideCustomTemplates()
            End If

            Dim xs As XmlSerializer = GetXmlSerializer(Me.GetType())

            ' Checksum only for a distribution front end. The model is serialized once into memory
            ' and its lines are folded the same way LoadAndUpgradeFile does. The hash is stored in
            ' _modelHash, and the second serialization to the file then carries it in Model_Hash4.
            If _modelDataSource IsNot Nothing AndAlso _modelDataSource.DistributionModel Then
                ms = New MemoryStream()
                ' Create another MemoryStream just for the feModel and VTable
                xs.Serialize(ms, Me)
                ms.Position = 0
                Dim m As XPathNavigator = New XPathDocument(ms).CreateNavigator()
                _myStringBuilder.Remove(0, _myStringBuilder.Length)
                Dim signature As Char = " "

                Dim sourceString As String = "<?xml version=""1.0""?>"
                For Each c As Char In sourceString
                    signature = Convert.ToChar(Convert.ToUInt16(signature) Xor Convert.ToUInt16(c))
                Next
                _myStringBuilder.Append(signature)

                Dim sr2 As New StringReader(m.OuterXml)
                Do While sr2.Peek() <> -1 AndAlso _myStringBuilder.Length < HASH_MAX_LENGTH
                    Dim line As String = sr2.ReadLine().Trim
                    If line.StartsWith("<Model_Hash") Then
                        Exit Do
                    End If
                    signature = " "
                    For Each c As Char In line
                        signature = Convert.ToChar(Convert.ToUInt16(signature) Xor Convert.ToUInt16(c))
                    Next
                    _myStringBuilder.Append(signature)
                Loop

                _modelHash = SYMENIA.SYMENIAUtilities.SYMENIASecurityEncript.ComputeHash(_myStringBuilder.ToString, "SHA1CSP", Nothing)
            End If

            ' Open the file for writing
            Dim fs As String = fileName
            ' Each element goes on its own CRLF-terminated line with empty indentation. The loader
            ' trims every line before folding, so indentation never affects the checksum.
            Dim settings As New XmlWriterSettings
            settings.Indent = True
            settings.IndentChars = ""
            settings.NewLineChars = vbCrLf

            ' The Using block opens and closes the file. Fields nulled above for this extension
            ' are left out of the output.
            Using xw As XmlWriter = xmlwriter.Create(fs, settings)
                xs.Serialize(xw, Me)
            End Using
        Finally
            If ms IsNot Nothing Then
                ms.Close()
            End If

            ' Restores the original references whatever happened during the write, including an
            ' exception from the serializer.
            _modelDataSource = savedFEModel
            _acuMeshDataSource = savedBEModel

            ' After a back-end save, zone nodes become serializable again and the user-entity
            ' lists lent to the back-end sources are detached. The lists themselves remain in the
            ' front end's external collections.
            If Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVA) Then
                If _acuMeshDataSource.svBEMeshDataSource IsNot Nothing Then
                    If _modelDataSource IsNot Nothing Then SetZoneSerializationState(False)
                    _acuMeshDataSource.svBEMeshDataSource.UserEntities = Nothing
                End If
                If _acuMeshDataSource.svBESlopeDataSource IsNot Nothing Then
                    _acuMeshDataSource.svBESlopeDataSource.UserEntities = Nothing
                End If
            End If

            _viewTemplate = savedViewTemplate

            ' Merges the custom template, which may have had templates hidden, back into the
            ' restored view template before validation.
            If customBackEndTemplate IsNot Nothing Then
                _viewTemplate.MergeBackEndViewTemplate(customBackEndTemplate)
            End If
            _viewTemplate.Validate()
            If _modelDataSource IsNot Nothing Then
                _modelDataSource.CustomViewTemplate = Nothing
                _modelDataSource.Validate()
                ' Validates against the code of the version just written, which is _officeVersion
                ' at the time of the save.
                _modelDataSource.SYMENIAValidate(_viewTemplate, GlobalSettings.GetSoftwareVersionCode(_sourceVersion))
            End If
            If _acuMeshDataSource IsNot Nothing Then
                _acuMeshDataSource.CustomViewTemplate = Nothing
            End If

            ' Resolves the seismic project path as on load, so the in-memory model keeps absolute
            ' paths after saving.
            If _modelDataSource IsNot Nothing AndAlso _modelDataSource.SVSeismicFrontEndModel IsNot Nothing AndAlso _
                                _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel IsNot Nothing AndAlso _
                                _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls IsNot Nothing Then

                If String.IsNullOrEmpty(_modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath) Then
                    _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName)
                Else
                    ' In versions prior to 5300, we used ".\" to refer to current directory
                    If _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath.StartsWith(".\") Then
                        _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath = Path.GetDirectoryName(fileName) & _
                                                                                                                                _modelDataSource.SVSeismicFrontEndModel.SeismicAnalysisModel.DynamicProjectControls.ProjectPath.Substring(1)
                    End If
                End If
            End If
            If _modelDataSource IsNot Nothing Then
                ' Undoes the relative-path conversion done before writing.
                _modelDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
            End If

        End Try
    End Sub

    ' Move this method to SVSBEAcuMeshDataSource once we design a solution
    ' for saving ZoneNode to SVSFEAnalysisState.Collection when Zone is ZoneNode.
    Private Sub SetZoneSerializationState(ByVal doNotSerialize As Boolean)
        ' Sets DoNotSerializeZone on every zone node in every FEA state of the front end. The
        ' typed For Each variables cast each entry, so every state must be an AcuMeshFEAState and
        ' every item a ZoneNode, or an InvalidCastException is thrown. A Nothing list does
        ' nothing.
        Dim feaStates As List(Of SYMENIAEntities.EntityBase) = _modelDataSource.FEAStates
        If feaStates IsNot Nothing Then
            For Each feaState As SYMENIAEntities.AcuMeshFEAState In feaStates
                For Each entity As SYMENIAEntities.ZoneNode In feaState.Collection
                    entity.DoNotSerializeZone = doNotSerialize
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads any of the three file kinds through the base class, then redistributes data the writer
    ''' packed into the saved part. Custom templates return to the view template, and back-end user
    ''' entities and artwork return to the front end's external lists. It also fills in defaults the
    ''' file may lack.
    ''' </summary>
    Public Overloads Sub Read(ByVal modelFileName As String)
        Dim customBackEndTemplate As LanroRenTemplate = Nothing
        ' For a template file, the current view template's custom templates are captured before
        ' MyBase.Read runs, with report and standard templates hidden. They are attached to the
        ' front end afterwards, so the block below merges them into the newly read view template.
        ' A front end must exist after reading.
        If Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVT) Then
            customBackEndTemplate = New LanroRenTemplate(_viewTemplate)
            ' If we are reading a .SVT file, hide all our custom report templates
            customBackEndTemplate.HideReportTemplates()
            ' If we are reading a .SVT file, hide all our standard templates
            customBackEndTemplate.HideDefaultTemplates()
        End If

        If Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVM) Then
            ' Recorded only for model files and handed to the front end by Validate.
            _sourceFilesPath = Path.GetDirectoryName(modelFileName) & "\"
        End If

        MyBase.Read(modelFileName, Nothing)
        ' Takes the source version from the version string held after the base read.
        _sourceVersion = _officeVersion

        If Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVT) Then
            _modelDataSource.CustomViewTemplate = customBackEndTemplate
        End If

        ' If an existing model data source is not empty, then give it new GUIDs corresponding to 
        ' the file being read from disk.
        If svFEModelDataSource IsNot Nothing AndAlso svFEModelDataSource.ModelID <> [String].Empty Then
            svFEModelDataSource.CheckModelGUIDIdentical(modelFileName)
            svFEModelDataSource.CheckProjectID(modelFileName)
        End If

        ' Under the seismic software ID the solver is forced to SEISMIC through the property, so
        ' the front end is informed and the model becomes unsaved.
        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC AndAlso SelectedSolver <> GlobalSettings.SOLVER.SEISMIC Then
            SelectedSolver = GlobalSettings.SOLVER.SEISMIC
        End If

        If _modelDataSource IsNot Nothing AndAlso _modelDataSource.GlobalModelSettings IsNot Nothing _
           AndAlso String.IsNullOrEmpty(_modelDataSource.GlobalModelSettings.Result_Files_Path) Then
            ' Defaults the result folder to the model file's own folder, with a trailing
            ' backslash, when the file left it empty.
            _modelDataSource.GlobalModelSettings.Result_Files_Path = Path.GetDirectoryName(modelFileName) & "\"
        End If

        If _removeDistributionFlags Then
            ' Clearing these markings assumes a front end exists.
            _modelDataSource.DistributionModel = False
            _modelDataSource.NotValidFlexPDEStudent = False
            _modelDataSource.TutorialManual = False
            _modelDataSource.VerificationManual = False
            _modelDataSource.ExampleManual = False
        End If

        If Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVM) _
        OrElse Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVT) Then
            ' Move any custom templates saved in the FEModelDataSource from the FEModelDataSource to the
            ' OfficeModel and remove the custom template from the FEModelDataSource
            If _modelDataSource.CustomViewTemplate IsNot Nothing AndAlso _viewTemplate IsNot Nothing Then
                _viewTemplate.MergeBackEndViewTemplate(_modelDataSource.CustomViewTemplate)
                _modelDataSource.CustomViewTemplate = Nothing
            End If
        End If

        If Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVA) Then
            ' UpgradeAndWriteFile lent these user entities to the back-end sources. They return to
            ' the front end's external lists only when non-empty and a front end exists, and the
            ' back-end references are then cleared.
            If _acuMeshDataSource.svBEMeshDataSource IsNot Nothing AndAlso _acuMeshDataSource.svBEMeshDataSource.UserEntities IsNot Nothing _
            AndAlso _acuMeshDataSource.svBEMeshDataSource.UserEntities.Count > 0 AndAlso _modelDataSource IsNot Nothing Then
                _modelDataSource.ExternalUserEntities1 = _acuMeshDataSource.svBEMeshDataSource.UserEntities
                _acuMeshDataSource.svBEMeshDataSource.UserEntities = Nothing
            End If

            If _acuMeshDataSource.svBESlopeDataSource IsNot Nothing AndAlso _acuMeshDataSource.svBESlopeDataSource.UserEntities IsNot Nothing _
            AndAlso _acuMeshDataSource.svBESlopeDataSource.UserEntities.Count > 0 AndAlso _modelDataSource IsNot Nothing Then
                _modelDataSource.ExternalUserEntities2 = _acuMeshDataSource.svBESlopeDataSource.UserEntities
                _acuMeshDataSource.svBESlopeDataSource.UserEntities = Nothing
            End If

            ' Runs after those lists are set, because it appends to them.
            MoveArtworkToCorrectCollection()

            ' Move any custom templates saved in the BEModelDataSource from the BEModelDataSource to the
            ' OfficeModel and remove the custom template from the BEModelDataSource
            If _acuMeshDataSource.CustomViewTemplate IsNot Nothing AndAlso _viewTemplate IsNot Nothing Then
                ' Mirrors the model-file case: a template carried by the back end merges into the
                ' view template and is removed from the back end.
                _viewTemplate.MergeBackEndViewTemplate(_acuMeshDataSource.CustomViewTemplate)
                _acuMeshDataSource.CustomViewTemplate = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the model, then the companion template file whose name swaps the model extension for
    ''' the template extension, case-insensitively. A missing template file is skipped without
    ''' error. Reading the template second lets its custom templates merge into the model just read.
    ''' </summary>
    Public Overloads Sub ReadWithTemplate(ByVal modelFileName As String)
        Read(modelFileName)
        Dim modelTemplateName As String = Regex.Replace(modelFileName, Regex.Escape("." + GlobalSettings.FILEEXT_SVM), "." + GlobalSettings.FILEEXT_SVT, RegexOptions.IgnoreCase)
        If System.IO.File.Exists(modelTemplateName) Then
            Read(modelTemplateName)
        End If
    End Sub

    ''' <summary>
    ''' Points Result_Files_Path at the target folder, then writes the model and, for model or
    ''' back-end files, a companion template file. Write runs twice on the same instance, which
    ''' relies on UpgradeAndWriteFile restoring the model in between.
    ''' </summary>
    Public Overloads Sub WriteWithTemplate(ByVal modelFileName As String)
        If _modelDataSource IsNot Nothing AndAlso _modelDataSource.GlobalModelSettings IsNot Nothing Then
            _modelDataSource.GlobalModelSettings.Result_Files_Path = Path.GetDirectoryName(modelFileName) & "\"
        End If

        Write(modelFileName)

        Dim modelFileNameBase As String = Path.GetDirectoryName(modelFileName) & Path.DirectorySeparatorChar & _
      Path.GetFileNameWithoutExtension(modelFileName)
        If Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVM) Then
            Dim templateFileName As String = modelFileNameBase + "." + GlobalSettings.FILEEXT_SVT
            Write(templateFileName)
        ElseIf Path.GetExtension(modelFileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVA) Then
            Dim templateFileName As String = modelFileNameBase + "." + GlobalSettings.FILEEXT_SVT
            Write(templateFileName)
        End If
    End Sub


    ''' <summary>
    ''' Builds and creates ProjectFolder\&lt;system type text&gt;\&lt;model type
    ''' text&gt;\&lt;modelID&gt;, creating each missing level in turn. Trailing backslashes on
    ''' ProjectFolder are trimmed first to avoid a doubled separator. strFilePath is cleared first
    ''' and set only at the end, the result is True whenever the method completes, and directory
    ''' errors propagate as exceptions.
    ''' </summary>
    Public Shared Function CreateFileDirectory(ByRef strFilePath As String, ByVal ProjectFolder As String, ByVal SystemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE, ByVal TransientProblem As Boolean, ByVal modelID As String) As Boolean

        strFilePath = ""
        Dim SelectFilePath As String
        SelectFilePath = ProjectFolder.TrimEnd("\"c)

        If Not System.IO.Directory.Exists(SelectFilePath) Then
            System.IO.Directory.CreateDirectory(SelectFilePath)
        End If

        SelectFilePath = SelectFilePath & "\" & SVSFEModels.GeneralCode.GetSytemTypeStr(SystemType, False, Nothing)
        If Not System.IO.Directory.Exists(SelectFilePath) Then
            System.IO.Directory.CreateDirectory(SelectFilePath)
        End If

        '2. Check the Model Type folder (IsTransientAnalysis)
        SelectFilePath = SelectFilePath & "\" & SVSFEModels.GeneralCode.GetModelType(TransientProblem, True, Nothing)
        If Not System.IO.Directory.Exists(SelectFilePath) Then
            System.IO.Directory.CreateDirectory(SelectFilePath)
        End If


        '5. Check the Model ID folder
        SelectFilePath = SelectFilePath & "\" & modelID
        If Not System.IO.Directory.Exists(SelectFilePath) Then
            System.IO.Directory.CreateDirectory(SelectFilePath)
        End If

        strFilePath = SelectFilePath
        Return True

    End Function

    ''' <summary>
    ''' Same as CreateFileDirectory, but with only the model ID level and without trimming
    ''' ProjectFolder.
    ''' </summary>
    Public Shared Function CreateFileDirectoryModel(ByRef strFilePath As String, ByVal ProjectFolder As String, ByVal modelID As String) As Boolean

        strFilePath = ""
        Dim SelectFilePath As String
        SelectFilePath = ProjectFolder

        If Not System.IO.Directory.Exists(SelectFilePath) Then
            System.IO.Directory.CreateDirectory(SelectFilePath)
        End If

        '5. Check the Model ID folder
        SelectFilePath = SelectFilePath & "\" & modelID
        If Not System.IO.Directory.Exists(SelectFilePath) Then
            System.IO.Directory.CreateDirectory(SelectFilePath)
        End If

        strFilePath = SelectFilePath
        Return True

    End Function

    ''' <summary>
    ''' Only a slope back end in back-end mode combines extents; all other cases return the front
    ''' end's extents, so a front end is needed either way. With AutoWorldCoordinates, the slope box
    ''' is clamped to the front-end box widened by its deltas, then united with it.
    ''' BoundingBoxIncludeInvisible chooses the geometric box over the visible one.
    ''' </summary>
    Public Function GetModelExtents() As Double()
        If GlobalSettings.IsBackEnd AndAlso _acuMeshDataSource IsNot Nothing AndAlso _acuMeshDataSource.SlopeBackEnd AndAlso _acuMeshDataSource.svBESlopeDataSource IsNot Nothing Then
            Dim feExtent As New BoundingBox3d(_modelDataSource.GetModelExtents)
            If _modelDataSource.AutoWorldCoordinates Then
                Dim beExtent As New BoundingBox3d
                If _modelDataSource.BoundingBoxIncludeInvisible Then
                    beExtent.Combine(_acuMeshDataSource.svBESlopeDataSource.ModelGeometricBoundingBox)
                Else
                    beExtent.Combine(_acuMeshDataSource.svBESlopeDataSource.ModelVisibilityBoundingBox)
                End If
                ' In 3D, Z may not fall below MinZ but may reach one DeltaZ above MaxZ, and X and
                ' Y may extend one delta past each side. With front-end X from 0 to 100 and DeltaX
                ' 100, a slope MinX of -250 becomes -100. In 2D, Y is bounded by MinY below and
                ' MaxY + DeltaY above, and X is handled as in 3D.
                If _modelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If beExtent.MinZ < feExtent.MinZ Then
                        beExtent.MinZ = feExtent.MinZ
                    End If
                    If beExtent.MaxZ > feExtent.MaxZ + feExtent.DeltaZ Then
                        beExtent.MaxZ = feExtent.MaxZ + feExtent.DeltaZ
                    End If
                    If beExtent.MinY < feExtent.MinY - feExtent.DeltaY Then
                        beExtent.MinY = feExtent.MinY - feExtent.DeltaY
                    End If
                    If beExtent.MaxY > feExtent.MaxY + feExtent.DeltaY Then
                        beExtent.MaxY = feExtent.MaxY + feExtent.DeltaY
                    End If
                    If beExtent.MinX < feExtent.MinX - feExtent.DeltaX Then
                        beExtent.MinX = feExtent.MinX - feExtent.DeltaX
                    End If
                    If beExtent.MaxX > feExtent.MaxX + feExtent.DeltaX Then
                        beExtent.MaxX = feExtent.MaxX + feExtent.DeltaX
                    End If
                Else
                    If beExtent.MinY < feExtent.MinY Then
                        beExtent.MinY = feExtent.MinY
                    End If
                    If beExtent.MaxY > feExtent.MaxY + feExtent.DeltaY Then
                        beExtent.MaxY = feExtent.MaxY + feExtent.DeltaY
                    End If
                    If beExtent.MinX < feExtent.MinX - feExtent.DeltaX Then
                        beExtent.MinX = feExtent.MinX - feExtent.DeltaX
                    End If
                    If beExtent.MaxX > feExtent.MaxX + feExtent.DeltaX Then
                        beExtent.MaxX = feExtent.MaxX + feExtent.DeltaX
                    End If
                End If
                feExtent.Combine(beExtent)
            End If
            Return feExtent.Values
        Else
            Return _modelDataSource.GetModelExtents().Values
        End If
    End Function

    Public Overrides Function NeedsSaving() As Boolean
        ' True if either the base class or this class's own flag reports pending changes.
        If MyBase.NeedsSaving() Then Return True
        Return _notSaved
    End Function

    Public Overrides Sub MarkAsSaved()
        MyBase.MarkAsSaved()
        ' Clears the local flag after the base class clears its own state.
        _notSaved = False
    End Sub

    ''' <summary>
    ''' Copies from another model unless it is this same instance, and what moves depends on the
    ''' source. A back-end-only source replaces just the back end and merges its template into this
    ''' one, creating it if needed. A template-only source replaces just the view template. Any
    ''' other source replaces every serialized field, sharing data sources by reference and building
    ''' a new view template. The dirty flag is untouched.
    ''' </summary>
    Public Overrides Sub MemberCopy(ByVal obj As Object)
        If Not [Object].ReferenceEquals(Me, obj) Then
            MyBase.MemberCopy(obj)
            Dim m As LanroRenModel = CType(obj, LanroRenModel)
            If m._modelDataSource Is Nothing AndAlso m._acuMeshDataSource IsNot Nothing Then
                ' Let's assume that we are using the Simple Analysis mode 
                ' in LanroRen 2006
                _acuMeshDataSource = m._acuMeshDataSource
                If m._viewTemplate IsNot Nothing Then
                    If _viewTemplate Is Nothing Then
                        _viewTemplate = New LanroRenTemplate
                    End If
                    _viewTemplate.MergeBackEndViewTemplate(m._viewTemplate)
                End If
            ElseIf m._modelDataSource Is Nothing AndAlso m._acuMeshDataSource Is Nothing _
              AndAlso m._viewTemplate IsNot Nothing Then
                _viewTemplate = New LanroRenTemplate(m._viewTemplate)
            ElseIf m._modelDataSource IsNot Nothing AndAlso m._acuMeshDataSource Is Nothing Then
                _onlineModelID = m._onlineModelID
                _userID = m._userID
                _officeVersion = m._officeVersion
                _applicationID = m._applicationID
                _selectedSolver = m._selectedSolver
                ' Pointer copy so that m should be cloned first.
                _modelDataSource = m._modelDataSource
                _acuMeshDataSource = m._acuMeshDataSource
                If m._viewTemplate Is Nothing Then
                    _viewTemplate = New LanroRenTemplate
                Else
                    _viewTemplate = New LanroRenTemplate(m._viewTemplate)
                End If

                _modelHash = m._modelHash
            Else
                _onlineModelID = m._onlineModelID
                _userID = m._userID
                _officeVersion = m._officeVersion
                _applicationID = m._applicationID
                _selectedSolver = m._selectedSolver
                ' Pointer copy so that m should be cloned first.
                _modelDataSource = m._modelDataSource
                _acuMeshDataSource = m._acuMeshDataSource
                If m._viewTemplate Is Nothing Then
                    _viewTemplate = New LanroRenTemplate
                Else
                    _viewTemplate = New LanroRenTemplate(m._viewTemplate)
                End If

                _modelHash = m._modelHash
            End If
        End If
    End Sub

    ''' <summary>
    ''' Brings the model to current state. It stamps the running version, gives the front end a GUID
    ''' if it lacks one, validates each part and repairs the soils. Validation that needs the view
    ''' template runs only when one exists.
    ''' </summary>
    Public Overrides Sub Validate()
        MyBase.Validate()
        _officeVersion = GlobalSettings.SoftwareVersion
        If _modelDataSource IsNot Nothing Then
            ' Passed on before front-end validation so that validation can tell an import is in
            ' progress.
            _modelDataSource.ModelImporterIsRunning = _modelImporter
            If _modelDataSource.ModelGUID = Nothing OrElse _modelDataSource.ModelGUID = Guid.Empty Then
                _modelDataSource.ModelGUID = Guid.NewGuid()
            End If
            _modelDataSource.Validate()
        End If
        If _viewTemplate IsNot Nothing Then
            _viewTemplate.Validate()
            If _modelDataSource IsNot Nothing Then
                ' A front end with HasEvneRa that is not coupled gets the NONE solver. Assigning
                ' the field bypasses the property, so this does not mark the model unsaved.
                If _modelDataSource.HasEvneRa AndAlso Not _modelDataSource.IsCoupledModel Then
                    _selectedSolver = GlobalSettings.SOLVER.NONE
                    _modelDataSource.SetCurrentSolver(GlobalSettings.SOLVER.NONE)
                End If
                ' Copy the old value of the source files path to this (Office) model so that
                ' all units get the same except the FemSetup units
                If _modelDataSource.GlobalModelSettings IsNot Nothing AndAlso Not String.IsNullOrEmpty(_sourceFilesPath) Then
                    _modelDataSource.GlobalModelSettings.Source_Files_Path = _sourceFilesPath
                    _sourceFilesPath = ""
                End If
                ' Validates with the code of the loaded file's version, so the checks can treat
                ' files from older versions differently.
                _modelDataSource.SYMENIAValidate(_viewTemplate, GlobalSettings.GetSoftwareVersionCode(_sourceVersion))
                _modelDataSource.SYMENIAValidate_TemplateIndexIDs(_viewTemplate)
            End If
        End If
        If _acuMeshDataSource IsNot Nothing Then
            ' The back end validates with a reference to the whole model, so it can see the front
            ' end and the template.
            _acuMeshDataSource.SYMENIAValidate(Me)
        End If

        ' Each soil gets the model's unit type, a GUID if it has none, a new GUID if its GUID was
        ' already seen, and a material hash if missing. For soils holding A, A and an empty GUID,
        ' the first keeps A. The second gets a new GUID plus UpdateSoilGUID, and the third gets a
        ' new GUID from the empty-GUID step.
        If _modelDataSource IsNot Nothing AndAlso _modelDataSource.SoilInfoList IsNot Nothing AndAlso _modelDataSource.SoilInfoList.Count > 0 Then
            Dim currentSoil As OneSoil = Nothing
            Dim utilizedID As New List(Of Guid)

            For iSoilIndex As Integer = 0 To _modelDataSource.SoilInfoList.Count - 1
                currentSoil = _modelDataSource.SoilInfoList(iSoilIndex)

                If currentSoil.SoilUnit <> _modelDataSource.GetUnitType() Then
                    currentSoil.SoilUnit = _modelDataSource.GetUnitType()
                End If

                If (currentSoil.SoilGUID = Nothing OrElse currentSoil.SoilGUID = Guid.Empty) Then
                    currentSoil.SoilGUID = Guid.NewGuid()
                End If

                If utilizedID.Contains(currentSoil.SoilGUID) Then
                    currentSoil.SoilGUID = Guid.NewGuid()
                    currentSoil.UpdateSoilGUID()
                    utilizedID.Add(currentSoil.SoilGUID)
                Else
                    utilizedID.Add(currentSoil.SoilGUID)
                End If
                If String.IsNullOrEmpty(currentSoil.MaterialHASH) Then
                    currentSoil.GenerateMaterialHASH()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Moves artwork belonging to the back end out of the front end's UserEntities into
    ''' ExternalUserEntities2 when HasEvneRa is set, otherwise into ExternalUserEntities1. Both
    ''' lists must exist.
    ''' </summary>
    Private Sub MoveArtworkToCorrectCollection()
        If _modelDataSource IsNot Nothing Then
            Dim ArtCanvasList As New List(Of Integer)
            ' Iterating backwards stops RemoveAt from shifting entries not yet visited. Canvases
            ' whose SoftwareID is NULL or the back end are moved, and their keys recorded.
            For i As Integer = _modelDataSource.UserEntities.Count - 1 To 0 Step -1
                If TypeOf _modelDataSource.UserEntities(i) Is SYMENIAEntities.ArtCanvas Then
                    Dim canvas As SYMENIAEntities.ArtCanvas = DirectCast(_modelDataSource.UserEntities(i), SYMENIAEntities.ArtCanvas)
                    If canvas.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.NULL OrElse canvas.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND Then
                        ' Move it to the backend (this canvas belongs in the backend)
                        If _modelDataSource.HasEvneRa Then
                            _modelDataSource.ExternalUserEntities2.Add(_modelDataSource.UserEntities(i))
                        Else
                            _modelDataSource.ExternalUserEntities1.Add(_modelDataSource.UserEntities(i))
                        End If
                        _modelDataSource.UserEntities.RemoveAt(i)
                        ArtCanvasList.Add(canvas.Key)
                    End If
                End If
            Next

            ' A second pass, run once every canvas key is known, moves the art entities drawn on
            ' those canvases wherever they sit in the list.
            For i As Integer = _modelDataSource.UserEntities.Count - 1 To 0 Step -1
                If TypeOf _modelDataSource.UserEntities(i) Is SYMENIAEntities.ArtEntityBase AndAlso _
                   ArtCanvasList.Contains(DirectCast(_modelDataSource.UserEntities(i), SYMENIAEntities.ArtEntityBase).CanvasKey) Then
                    If _modelDataSource.HasEvneRa Then
                        _modelDataSource.ExternalUserEntities2.Add(_modelDataSource.UserEntities(i))
                    Else
                        _modelDataSource.ExternalUserEntities1.Add(_modelDataSource.UserEntities(i))
                    End If
                    _modelDataSource.UserEntities.RemoveAt(i)
                End If
            Next
        End If
    End Sub

End Class
End Namespace
