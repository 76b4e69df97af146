Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAFormsObjects
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAModels
Imports SYMENIA.StateSYMENIA
Imports SYMENIA.View
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec
Imports SYMENIA.SYMENIAInterfaces
Imports SYMENIA.SYMENIAAuthorization
Imports System.Text

Namespace Model
    <XmlRoot("SVSXMLTailingsPlannerProject"), Serializable()> Public Class TailingsPlannerProject
        Inherits SVCommon.Utilities.XMLFile

        Private Const HASH_VERSION As Integer = 3
        Private Const HASH_MAX_LENGTH As Integer = 50000

        ''' <summary>
        ''' One builder is shared by all instances. It is sized for HASH_MAX_LENGTH so it does not
        ''' grow while filling.
        ''' </summary>
        Private Shared _myStringBuilder As New StringBuilder(HASH_MAX_LENGTH + 10)

        Sub New()
            _modelHash = ""
        End Sub


        Sub New(ByVal applicationID As GlobalSettings.SYMENIA_SOFTWARE)
            _modelHash = ""
            _applicationID = applicationID
        End Sub

        Public Sub New(ByVal m As TailingsPlannerProject)
            MyBase.New()
            _modelHash = ""
            Me.MemberCopy(m)
        End Sub

        ''' <summary>
        ''' Starts True, so a new or just-deserialized project reports unsaved changes until
        ''' MarkAsSaved runs.
        ''' </summary>
        Private _notSaved As Boolean = True 'this variable is local to the class and tells if any part of the model has been changed since the last save (or load)

        Private _onlineModelID As String = ""
        Property SVOnlineModelID() As String
            Get
                Return _onlineModelID
            End Get
            Set(ByVal Value As String)
                If _onlineModelID <> Value Then
                    _onlineModelID = Value
                    _notSaved = True
                End If
            End Set
        End Property

        Private _userID As String = ""
        Property SVUserID() As String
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

        Private _officeVersion As String = GlobalSettings.SoftwareVersion
        Property LanroRenVersion() As String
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

        'tells which symenia application was used to create it
        Private _applicationID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
        Property ApplicationID() As GlobalSettings.SYMENIA_SOFTWARE
            Get
                Return _applicationID
            End Get
            Set(ByVal value As GlobalSettings.SYMENIA_SOFTWARE)
                If _applicationID <> value Then
                    _applicationID = value
                    _notSaved = True
                End If
            End Set
        End Property

        Private _projectDataSource As SVSFEModels.SYMENIATailingsPlannerSource = Nothing
        <XmlIgnore()> Property svProjectDataSource() As SVSFEModels.SYMENIATailingsPlannerSource
            Get
                Return _projectDataSource
            End Get
            Set(ByVal value As SVSFEModels.SYMENIATailingsPlannerSource)
                ' Unlike the string properties, this setter marks the project changed even when
                ' the same value is assigned.
                _projectDataSource = value
                _notSaved = True
            End Set
        End Property

        Private _viewTemplate As LanroRenTemplate = Nothing
        <XmlIgnore()> Property viewTemplate() As LanroRenTemplate
            Get
                Return _viewTemplate
            End Get
            Set(ByVal value As LanroRenTemplate)
                _viewTemplate = value
                _notSaved = True
            End Set
        End Property

        Private _serializeDataSource As Boolean = True 'a boolean used to check if the _projectDataSource should be serialized since, in the case of SVI, presentation view, because the report already has its own datasource

        ''' <summary>
        ''' The serializer assigns through this setter on load, which leaves _notSaved untouched.
        ''' </summary>
        <XmlElement("SYMENIA_Tailings_Planner")> Property XMLProjectDataSource() As SVSFEModels.SYMENIATailingsPlannerSource
            Get
                ' Returning Nothing makes XmlSerializer omit the element from the written file.
                If _serializeDataSource Then
                    Return _projectDataSource
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As SVSFEModels.SYMENIATailingsPlannerSource)
                _projectDataSource = value
            End Set
        End Property

        Private _serializeViewTemplate As Boolean = True 'a boolean used to check if the _viewTemplate should be serialized since, in the case of SVI and SVD we need to break up the file between app specific stuff
        <XmlElement("SYMENIA_View_Template")> Property XMLViewTemplate() As LanroRenTemplate
            Get
                If _serializeViewTemplate Then
                    Return _viewTemplate
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As LanroRenTemplate)
                _viewTemplate = value
            End Set
        End Property

        Private Sub UnknownNodeHandler(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
        End Sub

        Private Sub UnknownElementHandler(ByVal sender As Object, ByVal e As XmlElementEventArgs)
            Dim element = e.Element
        End Sub

        Private Sub UnknownAttributeHandler(ByVal sender As Object, ByVal e As XmlAttributeEventArgs)
            Dim attr = e.Attr
        End Sub

        Private _modelHash As String

        Property Model_Hash4() As String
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

#Region "Clone"
        ''' <summary>
        ''' Clones the object, and returns a reference to the clone.
        ''' </summary>
        ''' <returns>The clone object.</returns>
        ''' <remarks>As per .NET pattern, the user must cast the returned object to the correct type --
        ''' in this case, TypeOf TailingsPlannerProject.</remarks>
        Public Overrides Function Clone() As Object
            ' The clone shares the data source with this project, because MemberCopy copies it by
            ' reference.
            Return New TailingsPlannerProject(Me)
        End Function

#End Region

#Region "IO"
        Protected Overrides Function LoadAndUpgradeFile(ByVal fileName As String, Optional stream As Stream = Nothing) As Object
            'load up the file into the model - possibly performing upgrades depending on version

            Dim ms As MemoryStream = Nothing
            Try

                Dim sviProjectFile As Boolean = Path.GetExtension(fileName).ToLower().StartsWith(("." & GlobalSettings.FILEEXT_SVTP))
                Dim sviViewFile As Boolean = Path.GetExtension(fileName).ToLower().StartsWith(("." & GlobalSettings.FILEEXT_SVT))

                'load the xml from file
                Dim xmlDoc As XPath.XPathDocument = Nothing
                Try
                    xmlDoc = New XPath.XPathDocument(fileName)
                Catch ex As Exception
                    ' Any parse failure is rethrown as FormatException with the original as the
                    ' inner exception.
                    Throw New FormatException($"{fileName} is in an unrecognized file format", ex)
                End Try
                Dim xpn = xmlDoc.CreateNavigator

                'Start processing a bunch of checks
                Dim loadAppVer As Integer = 0 'capture the software version for further checks

                'Check 1 - must be SVDProject file
                Dim encriptedHashFromFile As String = ""
                ' Each successful MoveToChild is paired with a MoveToParent so the navigator ends
                ' back where it started. Missing optional children are tolerated. Only a missing
                ' root element fails with "cannot open".
                If xpn.MoveToChild("SVSXMLTailingsPlannerProject", "") Then 'open the node with the original SVD object
                    'should be a software version
                    If xpn.MoveToChild("LanroRenVersion", "") Then
                        ' An empty version string leaves loadAppVer at 0.
                        If xpn.Value.Length > 0 Then loadAppVer = GlobalSettings.GetSoftwareVersionCode(xpn.Value)
                        If Not xpn.MoveToParent Then
                            Throw New FormatException($"{fileName} is in an unrecognized file format - XML error")
                        End If
                    End If
                    If xpn.MoveToChild("SYMENIA_Tailings_Planner", "") Then
                        If xpn.MoveToChild("DisplayViews", "") Then
                            If xpn.MoveToChild("SYMENIADisplayView", "") Then
                                If Not xpn.MoveToParent Then
                                    Throw New FormatException($"{fileName} is in an unrecognized file format - XML error")
                                End If
                            End If
                            If Not xpn.MoveToParent Then
                                Throw New FormatException($"{fileName} is in an unrecognized file format - XML error")
                            End If
                        End If
                        If Not xpn.MoveToParent Then
                            Throw New FormatException($"{fileName} is in an unrecognized file format - XML error")
                        End If
                    End If
                    If Not xpn.MoveToParent Then
                        Throw New FormatException($"{fileName} is in an unrecognized file format - XML error")
                    End If
                Else
                    Throw New FormatException($"{fileName} is in an unrecognized file format - cannot open")
                End If

                'VERIFICATION FIRST - extract the app version and check that the hash is valid
                'from versions 5.4.0 we have hash
                'any changes will not be passed on through the upgrading
                If encriptedHashFromFile <> "" Then
                    'build a SYMENIA format to compute the hash
                    _myStringBuilder.Remove(0, _myStringBuilder.Length)
                    Dim hash As Char = Chr(32)
                    For Each chrr As Char In "<?xml version=""1.0""?>"
                        hash = Convert.ToChar(Convert.ToUInt16(hash) Xor Convert.ToUInt16(chrr))
                    Next
                    _myStringBuilder.Append(hash)

                    'add the file from the stream
                    Dim oneS As String
                    Dim reader = New StringReader(xpn.OuterXml)
                    While reader.Peek <> -1 AndAlso _myStringBuilder.Length < HASH_MAX_LENGTH
                        oneS = reader.ReadLine.Trim
                        If oneS.StartsWith("<Model_Hash") Then Exit While
                        hash = Chr(32)
                        For Each chrr As Char In oneS
                            hash = Convert.ToChar(Convert.ToUInt16(hash) Xor Convert.ToUInt16(chrr))
                        Next
                        _myStringBuilder.Append(hash)
                    End While

                    'verify the hash
                    SYMENIA.SYMENIAUtilities.SYMENIASecurityEncript.VerifyHash(_myStringBuilder.ToString, "MD5", encriptedHashFromFile)
                End If

                Dim xs As XmlSerializer = GetXmlSerializer(Me.GetType)
                Dim xmlt As New Xsl.XslCompiledTransform

                ' Only project files older than version code 5004 go through the stylesheet. When
                ' LanroRenVersion is missing or empty, loadAppVer stays 0, so such a project file
                ' is always transformed.
                If sviProjectFile AndAlso (loadAppVer < 5004) Then 'doing conversion through the XSL only if SVD version is before 5.4.0
                    'old SVI project units were all SI. If we simpliy switch the flag we'll get a project in meters, not feet. To avoid this change we need to convert
                    'We only need to uptade the Grade Alignments Length and Points

                    Return TransformAndDeserialize(fileName, xmlDoc, My.Resources.TailingsPlannerProjectV2a, xs)
                Else
                    'reset the navigator to the root of the file
                    xpn.MoveToRoot()
                    ' MoveToRoot first, so ReadSubtree hands the whole document to the serializer,
                    ' not the last node visited.
                    Dim projectObj = CType(xs.Deserialize(xpn.ReadSubtree), TailingsPlannerProject)

                    'this is a global switch that tells the file mover what to change when a project is moved
                    If Not projectObj._projectDataSource Is Nothing Then
                        ' Paths are stored relative to the file and resolved here against the name
                        ' of the file just loaded.
                        projectObj._projectDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
                    End If

                    Return projectObj
                End If
            Finally
                If Not ms Is Nothing Then ms.Close()
            End Try
        End Function

        Private Function TransformAndDeserialize(ByVal fileName As String, ByVal originalFile As XPath.XPathDocument, ByVal stylesheet As String, ByVal xs As XmlSerializer) As Object
            Dim ms As MemoryStream = Nothing
            Try
                'Transform the file 
                Dim xslTrans As New Xsl.XslCompiledTransform
                ' The stylesheet argument is the stylesheet text itself, not a path.
                xslTrans.Load(New XmlTextReader(New StringReader(stylesheet)))
                'Transform the file to a temporary memory stream
                ms = New MemoryStream
                xslTrans.Transform(originalFile, Nothing, ms)
                ' Transform leaves the position at the end. Without the reset, Deserialize would
                ' read nothing.
                ms.Position = 0   'reset the stream

                'DEBUG - check the ms stream content
                'Display file in Notepad to check if due to an error in the XSLT
                If LicenseManager.IsDeveloperAuthorized AndAlso Directory.Exists("C:\temp\") Then
                    Dim sr As New StreamReader(ms)
                    Dim sw As New StreamWriter("C:\temp\temp2.txt")
                    Do While sr.EndOfStream = False
                        sw.WriteLine(sr.ReadLine)
                    Loop
                    sw.Flush()
                    sw.Close()
                    ' The copy loop above read the stream to the end, so it is rewound again
                    ' before deserializing.
                    ms.Position = 0   'reset the stream
                End If

                'Deserialize the transform file into the object
                Dim projectObj = CType(xs.Deserialize(ms), TailingsPlannerProject)

                'this is a global switch that tells the file mover what to change when a project is moved
                If Not projectObj._projectDataSource Is Nothing Then
                    projectObj._projectDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
                End If

                Return projectObj
            Finally
                If Not ms Is Nothing Then ms.Close()
            End Try
        End Function

        ''' <summary>
        ''' Requires _projectDataSource and _viewTemplate to be set, since both are used without a
        ''' check. Paths go relative before serializing and back to absolute in the Finally block,
        ''' so the in-memory model keeps absolute paths even when the write throws.
        ''' </summary>
        Protected Overrides Sub UpgradeAndWriteFile(ByVal fileName As String)
            Dim ms As MemoryStream = Nothing
            Dim backEndViewTemplate As LanroRenTemplate = Nothing
            Try
                'update the file names in data source before writing
                _projectDataSource.ConvertAbsolutePathsToRelativePaths(fileName)

                'reset the hash
                _modelHash = ""

                'now see if we need to extract and merge the back end ViewTemplate
                backEndViewTemplate = New LanroRenTemplate(_viewTemplate)
                backEndViewTemplate.HideReportTemplates()

                'prepare the file for writing based on FILEEXT
                If Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVTP) Then
                    ' For project files, the back-end template travels inside the data source and
                    ' the top-level template element is skipped.
                    _projectDataSource.CustomViewTemplate = backEndViewTemplate
                    _serializeViewTemplate = False
                ElseIf Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                    ' For view files, the data source is skipped and only the report templates of
                    ' _viewTemplate are written.
                    _serializeDataSource = False
                    _viewTemplate.HideDefaultTemplates()
                    _viewTemplate.HideCustomTemplates()
                End If

                Dim xs As XmlSerializer = GetXmlSerializer(Me.GetType)
                'serialize the file but exclude the data source if this is an SVI project
                Dim origName = fileName
                Dim mySettings As New XmlWriterSettings
                mySettings.Indent = True
                ' Indent with empty IndentChars puts every element on its own line with no leading
                ' whitespace.
                mySettings.IndentChars = ""
                mySettings.NewLineChars = vbNewLine

                Using writer As XmlWriter = XmlWriter.Create(origName, mySettings)
                    xs.Serialize(writer, Me)
                End Using
            Finally
                If Not ms Is Nothing Then ms.Close()

                'in case we are saving as SVI project previous steps put serialization of some objects in an unserializable mode.
                'This cleans up
                _serializeDataSource = True
                _serializeViewTemplate = True

                'now put back the _backEndView after hiding all the custom templates
                If Not backEndViewTemplate Is Nothing Then _viewTemplate.MergeBackEndViewTemplate(backEndViewTemplate)

                'now validate the _viewTemplate to make sure all the used templates are in place
                _viewTemplate.Validate()

                'reset the switch that tells if we are writing an SVI file and update the file names in data source
                _projectDataSource.CustomViewTemplate = Nothing
                _projectDataSource.ConvertRelativePathsToAbsolutePaths(fileName)

            End Try
        End Sub
#End Region


        ''' <summary>
        ''' A Return inside either Try still releases the lock through Finally. _notSaved is the
        ''' fallback when neither child reports a change.
        ''' </summary>
        Overrides Function NeedsSaving() As Boolean
            If MyBase.NeedsSaving Then Return True
            'see if any part of the model down the line needs saving.
            'do a read lock on the _projectData since the user can access it as part of different threads
            If Not _projectDataSource Is Nothing Then
                _projectDataSource.RWLock.EnterReadLock()
                Try
                    If _projectDataSource.NeedsSaving Then
                        Return True
                    End If
                Finally
                    _projectDataSource.RWLock.ExitReadLock()
                End Try
            End If
            If Not _viewTemplate Is Nothing Then
                ' The template is locked with Monitor rather than a reader lock. Any code that
                ' changes it must lock the same object for this check to be consistent.
                Monitor.Enter(_viewTemplate) ' the individual templates are being accessed by an RWLock in the BarDefinitions
                Try
                    If _viewTemplate.NeedsSaving Then
                        Return True
                    End If
                Finally
                    Monitor.Exit(_viewTemplate)
                End Try
            End If

            'there are sufficient numbers of cases where the above do not pick up a change to the model, so if
            'the model is not saved reliably, we need _notSaved to detect it
            Return _notSaved
        End Function

        ''' <summary>
        ''' Children are cleared first. _notSaved is cleared last, so NeedsSaving reports false only
        ''' after every part is marked.
        ''' </summary>
        Overrides Sub MarkAsSaved() 'after a save, this marks the model as unchanged
            MyBase.MarkAsSaved()
            If Not _projectDataSource Is Nothing Then _projectDataSource.MarkAsSaved()
            If Not _viewTemplate Is Nothing Then _viewTemplate.MarkAsSaved()
            _notSaved = False
        End Sub

        ''' <summary>
        ''' Copying onto itself is a no-op. The data source is shared by reference, while the view
        ''' template gets a new copy. _notSaved is not copied, so a fresh copy starts as needing a
        ''' save.
        ''' </summary>
        Overrides Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                Dim m As TailingsPlannerProject = CType(obj, TailingsPlannerProject)
                If m._projectDataSource Is Nothing AndAlso Not m._viewTemplate Is Nothing Then
                    _viewTemplate = New LanroRenTemplate(m._viewTemplate)
                Else
                    If Not m._projectDataSource Is Nothing Then
                        _onlineModelID = m._onlineModelID
                        _userID = m._userID
                        _officeVersion = m._officeVersion
                        _applicationID = m._applicationID
                        _projectDataSource = m._projectDataSource
                        If m._viewTemplate Is Nothing Then
                            ' A missing template is replaced by a base template, so the copy
                            ' always has one.
                            _viewTemplate = New LanroRenTemplate() ' initialize to base view template  
                        Else
                            _viewTemplate = New LanroRenTemplate(m._viewTemplate)
                        End If
                        _modelHash = m._modelHash
                    Else
                        ' A source with neither a data source nor a usable template is treated as
                        ' a corrupt file.
                        Throw New FormatException("Badly formed file, possibly corrupt")
                    End If
                End If
            End If
        End Sub

        Overrides Sub Validate()
            'this function is used to validate the project and check for missing values.
            MyBase.Validate()
            ' This writes the field directly. The version is stamped without marking the project
            ' as changed.
            _officeVersion = GlobalSettings.SoftwareVersion
            If Not _projectDataSource Is Nothing Then _projectDataSource.Validate()
            If Not _viewTemplate Is Nothing Then
                _viewTemplate.Validate()
                If Not _projectDataSource Is Nothing Then _projectDataSource.SYMENIAValidate_TemplateIndexIDs(_viewTemplate)
            End If

            'this is to fix the transformation on the Group Item linekey
            If _projectDataSource IsNot Nothing AndAlso _viewTemplate IsNot Nothing Then
                ' Only direct children of each grouping entity are checked. Nested groups are not
                ' visited.
                For Each itm As SYMENIAEntities.EntityBase In svProjectDataSource.UserEntities
                    If TypeOf itm Is SYMENIAEntities.GroupingEntity Then
                        For Each gb As EntityBase In CType(itm, SYMENIAEntities.GroupingEntity).Collection
                            If TypeOf gb Is SYMENIAEntities.GeometryNode Then
                                ' LineKey 125 is rewritten to 143 on geometry nodes and filled
                                ' entities only.
                                If CType(gb, SYMENIAEntities.GeometryNode).LineKey = 125 Then CType(gb, SYMENIAEntities.GeometryNode).LineKey = 143
                            ElseIf TypeOf gb Is SYMENIAEntities.FilledEntity Then
                                If CType(gb, SYMENIAEntities.FilledEntity).LineKey = 125 Then CType(gb, SYMENIAEntities.FilledEntity).LineKey = 143
                            End If
                        Next
                    End If
                Next
            End If

        End Sub

        ''the original read function won't known customViewTemplate, so it doesn't acknowledge that we may be reading an SVI project embedded into an SVI view file. Below we make sure
        ''that the customviewTemplate is set before calling the original Read function. To reset the state of _viewemplate we reset te customTemplate to Nothing
        Public Overloads Sub Read(ByVal fileName As String)
            ' For view files, the data source must already exist. Its CustomViewTemplate is set to
            ' the current template, minus report and default templates, before the read, so the
            ' base read can find the back-end template.
            If Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                'SVI view file - means that to find the _backEnd _viewTemplate we need to put first the view Template in the customTemplate as if ow we open an SVI file
                Dim customView As New LanroRenTemplate(_viewTemplate)
                customView.HideReportTemplates()
                customView.HideDefaultTemplates()
                svProjectDataSource.CustomViewTemplate = customView
            End If

            Read(fileName, Nothing)

            'if CustomViewTemplate is not in the project - this is a flag to stop saving the data source
            'but if it is just a problem of the way we stored data (view Template in data source)
            If Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVTP) OrElse Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                ' After reading either file type, a back-end template carried in the data source
                ' is merged into _viewTemplate and cleared. This keeps CustomViewTemplate empty
                ' between saves.
                If Not svProjectDataSource.CustomViewTemplate Is Nothing AndAlso Not _viewTemplate Is Nothing Then
                    _viewTemplate.MergeBackEndViewTemplate(svProjectDataSource.CustomViewTemplate)
                    svProjectDataSource.CustomViewTemplate = Nothing
                End If
            End If

            Return
        End Sub

    End Class


End Namespace
