Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SYMENIAAuthorization
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.View

Namespace Model
    <Serializable(), XmlRoot("SVSXMLProject")>
    Public Class LanroRenProject
        Inherits XMLFile

#Region "Data Members"
        Private Const HASH_VERSION As Integer = 3
        ''' <summary>
        ''' Caps how many folded characters go into the hash input. The builder starts with one
        ''' character for the XML declaration and each line adds exactly one more, so at most 49,999
        ''' content lines are hashed and any lines beyond that are ignored on both load and save.
        ''' </summary>
        Private Const HASH_MAX_LENGTH As Integer = 50000
        ''' <summary>
        ''' Shared by every instance and reused by both the load-time check and the save-time hash
        ''' computation, each of which empties it with Remove before appending. The capacity is
        ''' HASH_MAX_LENGTH + 10, so the folding loops, which stop at HASH_MAX_LENGTH characters,
        ''' never need to grow it.
        ''' </summary>
        Private Shared _myStringBuilder As New System.Text.StringBuilder(HASH_MAX_LENGTH + 10)

        ''' <summary>
        ''' Starts True, so a newly built project reports NeedsSaving until MarkAsSaved runs. The
        ''' string and enum setters set it only when the value actually changes.
        ''' </summary>
        Private _notSaved As Boolean = True
        Private _onlineModelID As String = ""
        Private _userID As String = ""
        ''' <summary>
        ''' Written to and read from XML as LanroRenVersion. Validate restamps it with the running
        ''' software version, and on save it is copied into _sourceVersion.
        ''' </summary>
        Private _officeVersion As String = GlobalSettings.SoftwareVersion
        ''' <summary>
        ''' Holds the version text found in the loaded file's LanroRenVersion element. It is passed,
        ''' as a version code, to SYMENIAValidate and appears in the newer-version warning.
        ''' </summary>
        Private _sourceVersion As String = GlobalSettings.SoftwareVersion
        Private _applicationID As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
        Private _projectDataSource As SYMENIAConceptualModelSource = Nothing
        Private _viewTemplate As LanroRenTemplate = Nothing
        ''' <summary>
        ''' Cleared only for the duration of UpgradeAndWriteFile, so XMLProjectDataSource returns
        ''' Nothing and the serializer leaves out the SYMENIA_Project element when a template file
        ''' is written. The Finally block there sets it back to True.
        ''' </summary>
        Private _serializeDataSource As Boolean = True
        ''' <summary>
        ''' Mirror of _serializeDataSource for the SYMENIA_View_Template element. It is cleared when
        ''' a project file is saved, because the template travels inside the data source instead.
        ''' </summary>
        Private _serializeViewTemplate As Boolean = True
        ''' <summary>
        ''' Persisted as Model_Hash4. UpgradeAndWriteFile clears it and then, for distribution
        ''' models only, fills it with a hash computed over the serialized project.
        ''' </summary>
        Private _modelHash As String = ""
#End Region

#Region "Constructors"

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor to build instances during
        ''' deserialization.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(ByVal appID As GlobalSettings.SYMENIA_SOFTWARE)
            Me._applicationID = appID
        End Sub

        ''' <summary>
        ''' Delegates to MemberCopy, so it throws FormatException when the source has neither a data
        ''' source nor a view template.
        ''' </summary>
        Public Sub New(ByVal m As LanroRenProject)
            MemberCopy(m)
        End Sub

#End Region

#Region "Interfaces"

        Public Property SVOnlineModelID() As String
            Get
                Return Me._onlineModelID
            End Get
            Set(ByVal Value As String)
                If Me._onlineModelID <> Value Then
                    Me._onlineModelID = Value
                    Me._notSaved = True
                End If
            End Set
        End Property

        Public Property SVUserID() As String
            Get
                Return Me._userID
            End Get
            Set(ByVal Value As String)
                If Me._userID <> Value Then
                    Me._userID = Value
                    Me._notSaved = True
                End If
            End Set
        End Property

        Public Property LanroRenVersion() As String
            Get
                Return Me._officeVersion
            End Get
            Set(ByVal Value As String)
                If Me._officeVersion <> Value Then
                    Me._officeVersion = Value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Not serialized. It changes only when a file is loaded (from the LanroRenVersion text),
        ''' when the project is saved, or after Read.
        ''' </summary>
        <XmlIgnore()>
        Public ReadOnly Property SourceVersion() As String
            Get
                Return Me._sourceVersion
            End Get
        End Property

        Public Property ApplicationID() As GlobalSettings.SYMENIA_SOFTWARE
            Get
                Return Me._applicationID
            End Get
            Set(ByVal Value As GlobalSettings.SYMENIA_SOFTWARE)
                If Me._applicationID <> Value Then
                    Me._applicationID = Value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' Application-facing accessor. Unlike the string setters, it marks the project dirty on
        ''' every assignment, even when the same instance is assigned again. Serialization goes
        ''' through XMLProjectDataSource instead.
        ''' </summary>
        <XmlIgnore()>
        Public Property svProjectDataSource() As SYMENIAConceptualModelSource
            Get
                Return Me._projectDataSource
            End Get
            Set(ByVal Value As SYMENIAConceptualModelSource)
                Me._projectDataSource = Value
                Me._notSaved = True
            End Set
        End Property

        <XmlIgnore()>
        Public Property viewTemplate() As LanroRenTemplate
            Get
                Return Me._viewTemplate
            End Get
            Set(ByVal Value As LanroRenTemplate)
                Me._viewTemplate = Value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Serialization-facing twin of svProjectDataSource. The getter hides the data source while
        ''' _serializeDataSource is False, so the element is omitted from the output. The setter
        ''' does not touch _notSaved, so deserializing does not flag the project as changed.
        ''' </summary>
        <XmlElement("SYMENIA_Project")>
        Public Property XMLProjectDataSource() As SYMENIAConceptualModelSource
            Get
                If Me._serializeDataSource Then
                    Return Me._projectDataSource
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As SYMENIAConceptualModelSource)
                Me._projectDataSource = Value
            End Set
        End Property

        ''' <summary>
        ''' Serialization-facing twin of viewTemplate, gated by _serializeViewTemplate in the same
        ''' way. Its setter also leaves _notSaved alone.
        ''' </summary>
        <XmlElement("SYMENIA_View_Template")>
        Public Property XMLViewTemplate() As LanroRenTemplate
            Get
                If Me._serializeViewTemplate Then
                    Return Me._viewTemplate
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As LanroRenTemplate)
                Me._viewTemplate = Value
            End Set
        End Property

        ''' <summary>
        ''' Element name carries the hash scheme. The loader also accepts an older Model_Hash3
        ''' element, but saving writes only this one.
        ''' </summary>
        Public Property Model_Hash4() As String
            Get
                Return Me._modelHash
            End Get
            Set(ByVal Value As String)
                If Me._modelHash <> Value Then
                    Me._modelHash = Value
                    Me._notSaved = True
                End If
            End Set
        End Property

#End Region

#Region "Methods"

        Private Sub UnknownNodeHandler(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
        End Sub

        Private Sub UnknownElementHandler(ByVal sender As Object, ByVal e As XmlElementEventArgs)
            Dim element As XmlElement
            element = e.Element
        End Sub

        Private Sub UnknownAttributeHandler(ByVal sender As Object, ByVal e As XmlAttributeEventArgs)
            Dim attr As XmlAttribute
            attr = e.Attr
        End Sub

        ''' <summary>
        ''' Goes through MemberCopy, so the clone shares the same data source reference as the
        ''' original, while the template is passed to a new LanroRenTemplate.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Return New LanroRenProject(Me)
        End Function

        ''' <summary>
        ''' Probes the file with an XPathNavigator to learn its version, whether it is a
        ''' distribution model and which hash was saved. It then verifies that hash and finally
        ''' chooses between an XSLT upgrade and direct deserialization. Every rejection surfaces as
        ''' a FormatException.
        ''' </summary>
        Protected Overrides Function LoadAndUpgradeFile(ByVal fileName As String, Optional ByVal stream As Stream = Nothing) As Object
            Dim ms As MemoryStream = Nothing
            Try
                Dim DistributionModel As Boolean
                Dim isSVP As Boolean
                Dim isSVT As Boolean
                Dim needsVersionConversion As Boolean
                Dim xslt As XslCompiledTransform
                Dim xpathDoc As XPathDocument
                Dim navigator As XPathNavigator
                Dim XMLFileVersion As Integer = 0
                Dim isModelFileAuthentic As Boolean = False
                Dim isDistributionModel As Boolean = False
                Dim savedHash As String = ""

                ' Extensions are matched with StartsWith, so any extension that begins with the
                ' SVP or SVT extension counts, in any letter case.
                isSVP = Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVP)
                isSVT = Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVT)
                xpathDoc = Nothing
                Try
                    ' Any parse failure of the raw XML is rethrown as a FormatException, with the
                    ' original exception kept as the inner exception.
                    xpathDoc = New XPathDocument(fileName)
                Catch ex As Exception
                    Throw New FormatException(String.Format("{0} is in an unrecognized file format", fileName), ex)
                End Try
                navigator = xpathDoc.CreateNavigator()

                XMLFileVersion = 0
                DistributionModel = False
                isDistributionModel = False
                savedHash = ""

                ' The navigator starts at the document root. Every successful MoveToChild below is
                ' paired with a MoveToParent, so the cursor returns to SVSXMLProject before the
                ' next probe, and a failed return is treated as malformed XML.
                If navigator.MoveToChild("SVSXMLProject", "") Then
                    If navigator.MoveToChild("LanroRenVersion", "") Then
                        ' An empty version element leaves XMLFileVersion at 0. That is below 5034,
                        ' so a project file with no version is routed to the oldest stylesheet.
                        If navigator.Value.Length > 0 Then
                            XMLFileVersion = GlobalSettings.GetSoftwareVersionCode(navigator.Value)
                            Me._sourceVersion = navigator.Value.ToString
                        End If
                        If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                    If navigator.MoveToChild("SYMENIA_Project", "") Then
                        If navigator.MoveToChild("DisplayViews", "") Then
                            ' Only checks that the display-view structure can be entered and left
                            ' again. No value is read from it.
                            If navigator.MoveToChild("SYMENIADisplayView", "") AndAlso Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                            If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If

                        If navigator.MoveToChild("DistributionModel", "") Then
                            ' Only the exact text "true" sets the flag. Values such as "True" or
                            ' "1" leave the file treated as a normal model.
                            If navigator.Value = "true" Then DistributionModel = True
                            If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                        If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                    ' A stored hash is looked for only in distribution models. When both elements
                    ' exist, Model_Hash4 is read second and wins.
                    If DistributionModel AndAlso navigator.MoveToChild("Model_Hash3", "") Then
                        savedHash = navigator.Value
                        If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                    If DistributionModel AndAlso navigator.MoveToChild("Model_Hash4", "") Then
                        savedHash = navigator.Value
                        If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                    ' Leaves the navigator on the document root, so OuterXml below covers the
                    ' whole document and the direct-deserialization path starts from the top.
                    If Not navigator.MoveToParent Then Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                Else
                    Throw New FormatException(String.Format("{0} is in an unrecognized file format - cannot open", fileName))
                End If

                ' No stored hash means there is nothing to verify. A distribution model without
                ' one then fails the authenticity test below.
                If savedHash <> "" Then
                    _myStringBuilder.Remove(0, _myStringBuilder.Length)
                    ' The declaration is folded as a fixed string, not read from the file, so load
                    ' and save always start from the same first character.
                    Dim tp As Char = " "c
                    For Each c In "<?xml version=""1.0""?>"
                        ' Each string is reduced to one character by XOR-ing its UTF-16 code
                        ' units, starting from a space. For example, "ab" gives 0x20 xor 0x61 =
                        ' 0x41, then 0x41 xor 0x62 = 0x23 ('#'). An empty line stays as a space.
                        tp = Convert.ToChar(Convert.ToUInt16(tp) Xor Convert.ToUInt16(c))
                    Next
                    _myStringBuilder.Append(tp)
                    ' Lines come from the navigator's own rendering of the document, the same
                    ' rendering the save path uses.
                    Dim sr As New StringReader(navigator.OuterXml)

                    'Read in one line at a time until we get to the Model_Hash line which is not included in the hash calculation
                    While sr.Peek() <> -1 AndAlso _myStringBuilder.Length < HASH_MAX_LENGTH
                        ' Trimming makes indentation irrelevant to the folded value.
                        Dim s As String = sr.ReadLine().Trim
                        ' Stops at the first hash element, so that line and everything after it
                        ' are left out. Storing the hash therefore cannot change the text it was
                        ' computed over.
                        If s.StartsWith("<Model_Hash") Then
                            'Exclude the Model_Hash line from the calculation
                            Exit While
                        End If
                        tp = " "c
                        For Each c In s
                            tp = Convert.ToChar(Convert.ToUInt16(tp) Xor Convert.ToUInt16(c))
                        Next
                        _myStringBuilder.Append(tp)
                    End While

                    ' The folded string, one character per line, is checked against the saved hash
                    ' using the named algorithm. A mismatch leaves isModelFileAuthentic False.
                    isModelFileAuthentic = SYMENIA.SYMENIAUtilities.SYMENIASecurityEncript.VerifyHash(_myStringBuilder.ToString, "SHA1CSP", savedHash)
                End If

                Dim serializer As XmlSerializer = XMLFile.GetXmlSerializer(Me.[GetType]())

                ' A distribution model that fails the check is rejected with a FormatException.
                ' The exception is a developer-authorized user, who gets a warning and a direct
                ' load that skips all stylesheet upgrades, whatever the file's version.
                If Not isModelFileAuthentic AndAlso DistributionModel Then
                    If LicenseManager.IsDeveloperAuthorized Then
                        MessageBox.Show(String.Format("{0}" & " distribution model file {1} has an invalid checksum and needs to be re-saved", GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN), fileName), "Invalid checksum", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return TransformAndDeserialize(fileName, XMLFileVersion, navigator, serializer)
                    End If
                    Throw New FormatException(String.Format("{0}" & " model file {1} has been hacked, please use a valid model file from Fabrikam Geo", GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN), fileName))
                End If

                needsVersionConversion = False
                xslt = New XslCompiledTransform()

                ' Only project files are compared against the running version. Again, only
                ' developer-authorized users may open a newer file, and they bypass the stylesheet
                ' upgrades.
                If (isSVP AndAlso (XMLFileVersion > GlobalSettings.GetSoftwareVersionCode(GlobalSettings.SoftwareVersion))) Then
                    If LicenseManager.IsDeveloperAuthorized Then
                        MessageBox.Show(GlobalSettings.Language.Translate("TR_TheModel{param1}WasCreatedInVersion{param2}WhichIsGreaterThanTheVersionCurrentlyInUse{param3}", fileName, _sourceVersion, GlobalSettings.SoftwareVersion, Nothing, Nothing), "Version Mismatch", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Return TransformAndDeserialize(fileName, XMLFileVersion, navigator, serializer)
                    End If
                    Throw New FormatException(GlobalSettings.Language.Translate("TR_TheModel{param1}WasCreatedInVersion{param2}WhichIsGreaterThanTheVersionCurrentlyInUse{param3}", fileName, _sourceVersion, GlobalSettings.SoftwareVersion, Nothing, Nothing))
                End If
                ' Project files older than 5034 use the first stylesheet, and the exact version
                ' codes 5307 and 5400 to 5404 each have their own stylesheet. Every other project
                ' file, and every template file, is deserialized directly. For example, a project
                ' file at 5300 takes the final branch.
                If (isSVP AndAlso XMLFileVersion < 5034) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2a, serializer)
                ElseIf (isSVP AndAlso XMLFileVersion = 5307) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2b, serializer)
                ElseIf (isSVP AndAlso XMLFileVersion = 5400) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2c, serializer)
                ElseIf (isSVP AndAlso XMLFileVersion = 5401) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2d, serializer)
                ElseIf (isSVP AndAlso XMLFileVersion = 5402) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2e, serializer)
                ElseIf (isSVP AndAlso XMLFileVersion = 5403) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2f, serializer)
                ElseIf (isSVP AndAlso XMLFileVersion = 5404) Then
                    Return Me.TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2g, serializer)
                Else
                    Return Me.TransformAndDeserialize(fileName, XMLFileVersion, navigator, serializer)
                End If

            Finally
                If Not ms Is Nothing Then
                    ms.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Direct path: deserializes the already-parsed document and applies the fix-ups that are
        ''' tied to the file's version and location.
        ''' </summary>
        Private Function TransformAndDeserialize(ByVal fileName As String, ByVal version As Integer, ByVal navigator As XPathNavigator, ByVal xs As XmlSerializer) As Object
            ' Rewinds to the root so ReadSubtree hands the serializer the complete document,
            ' wherever the navigator was left.
            navigator.MoveToRoot()

            Dim obj As Object = xs.Deserialize(navigator.ReadSubtree())

            'Set the UnitID for SYMENIAProjects created before v5208, were always in METRIC before. Later accessible via the PROJECT_MENU
            Dim project = DirectCast(obj, LanroRenProject)

            If project._projectDataSource Is Nothing = False Then
                ' Files older than 5208 carry no unit setting. A nonzero configured default unit
                ' means imperial, and a missing config or a zero default means metric. The
                ' stylesheet path does not apply this rule.
                If version < 5208 Then
                    If Not GlobalSettings.SYMENIA_Config Is Nothing AndAlso GlobalSettings.SYMENIA_Config.UnitIDDefault <> 0 Then
                        project._projectDataSource.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL
                    Else
                        project._projectDataSource.UnitType = GeneralDEF.UNIT_TYPE.METRIC
                    End If
                End If

                ' Reverses the relative-path conversion done on save, resolving the paths against
                ' the location of the file that was just read.
                project._projectDataSource.ConvertRelativePathsToAbsolutePaths(fileName)

                ' A creation year before 1971 is treated as unset, for example a default date with
                ' year 1. Both dates are then taken from the file system instead.
                If project._projectDataSource.CreationDate.Year < 1971 Then
                    project._projectDataSource.CreationDate = System.IO.File.GetCreationTime(fileName)
                    project._projectDataSource.LastModifiedDate = System.IO.File.GetLastWriteTime(fileName)
                End If
            End If
            project = Nothing

            Return obj
        End Function

        ''' <summary>
        ''' Upgrade path: applies a stylesheet held as a string resource, writes the result to
        ''' memory and deserializes that output. Only the paths are fixed up afterwards; units and
        ''' dates are left alone.
        ''' </summary>
        Private Function TransformAndDeserialize(ByVal fileName As String, ByVal originalFile As XPathDocument, ByVal stylesheet As String, ByVal xs As XmlSerializer) As Object
            Dim ms As MemoryStream = Nothing
            Dim sr As StreamReader
            Dim sw As StreamWriter
            Try
                Dim t As New XslCompiledTransform
                t.Load(New XmlTextReader(New StringReader(stylesheet)))
                ms = New MemoryStream()
                t.Transform(originalFile, Nothing, ms)
                ms.Position = 0
                If LicenseManager.IsDeveloperAuthorized Then
                    ' Write transformed file to Local_Low to pick up for debugging
                    Dim localLowPathPrefix As String = Application.UserAppDataPath
                    ' Strips the last two folder names from the per-user application data path.
                    ' The debug copy is written into a folder under that parent, and only if that
                    ' folder already exists.
                    localLowPathPrefix = localLowPathPrefix.Substring(0, localLowPathPrefix.LastIndexOf("\"c))
                    localLowPathPrefix = localLowPathPrefix.Substring(0, localLowPathPrefix.LastIndexOf("\"c))
                    Dim transformedPath As String = localLowPathPrefix & "\PRINOTEC LE CONNECT Edition\Transformed_" & Path.GetFileName(fileName)
                    If Directory.Exists(Path.GetDirectoryName(transformedPath)) Then
                        sr = New StreamReader(ms)
                        sw = New StreamWriter(transformedPath)
                        Do Until sr.EndOfStream
                            sw.WriteLine(sr.ReadLine())
                        Loop
                        sw.Flush()
                        sw.Close()
                        ' The copy loop has read the stream to its end, so it must be rewound or
                        ' the deserializer would see no data.
                        ms.Position = 0
                    End If
                End If
                Dim obj As Object = xs.Deserialize(ms)

                'Convert the relative model paths to absolute paths
                Dim project As LanroRenProject = DirectCast(obj, LanroRenProject)
                If project._projectDataSource Is Nothing = False Then
                    project._projectDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
                End If
                project = Nothing

                Return obj
            Finally
                If Not ms Is Nothing Then
                    ms.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Saves the project: it makes paths relative, chooses what to serialize from the file
        ''' extension, hashes distribution models, writes the file and then restores the in-memory
        ''' state in Finally. The data source and view template are used without null checks here
        ''' and in Finally, so the project must have both before saving.
        ''' </summary>
        Protected Overrides Sub UpgradeAndWriteFile(ByVal fileName As String)
            Dim ms As MemoryStream = Nothing
            Dim tempViewTemplate As LanroRenTemplate = Nothing

            Try
                ' After a save, the project counts as coming from the version that wrote it.
                Me._sourceVersion = Me._officeVersion
                Me._projectDataSource.ConvertAbsolutePathsToRelativePaths(fileName)
                ' Cleared first, so a save that is not a distribution model writes an empty hash
                ' rather than a stale one.
                Me._modelHash = ""

                ' Works on a copy with report templates hidden. For a project file, the copy
                ' becomes the data source's CustomViewTemplate and the separate template element
                ' is suppressed. For a template file, the data source is suppressed and the live
                ' template hides its default and custom parts.
                tempViewTemplate = New LanroRenTemplate(Me._viewTemplate)
                tempViewTemplate.HideReportTemplates()

                ' Copy the modified property template to the datasource, so it gets saved in the project/template file
                If Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVP) Then
                    Me._projectDataSource.CustomViewTemplate = tempViewTemplate
                    Me._serializeViewTemplate = False
                ElseIf Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                    Me._serializeDataSource = False
                    Me._viewTemplate.HideDefaultTemplates()
                    Me._viewTemplate.HideCustomTemplates()
                End If

                Dim serializer As XmlSerializer = XMLFile.GetXmlSerializer(Me.[GetType]())
                If Not (Me._projectDataSource Is Nothing) AndAlso Me._projectDataSource.DistributionModel Then
                    ms = New MemoryStream()
                    ' Serializes to memory first, so the hash is computed over exactly what the
                    ' serializer produces, read back through an XPathDocument navigator just as
                    ' the loader does.
                    serializer.Serialize(ms, Me)
                    ms.Position = 0
                    Dim navigator = (New XPathDocument(ms)).CreateNavigator()

                    _myStringBuilder.Remove(0, _myStringBuilder.Length)
                    Dim tp As Char = " "c
                    For Each c In "<?xml version=""1.0""?>"
                        tp = Convert.ToChar(Convert.ToUInt16(tp) Xor Convert.ToUInt16(c))
                    Next
                    _myStringBuilder.Append(tp)
                    Dim sr As New StringReader(navigator.OuterXml)

                    'Read in one line at a time until we get to the Model_Hash line which is not included in the hash calculation
                    While sr.Peek() <> -1 AndAlso _myStringBuilder.Length < HASH_MAX_LENGTH
                        Dim s As String = sr.ReadLine().Trim
                        If s.StartsWith("<Model_Hash") Then
                            'Exclude the Model_Hash line from the calculation
                            Exit While
                        End If
                        tp = " "c
                        For Each c In s
                            tp = Convert.ToChar(Convert.ToUInt16(tp) Xor Convert.ToUInt16(c))
                        Next
                        _myStringBuilder.Append(tp)
                    End While

                    ' The hash lands in Model_Hash4, and the second serialization below writes it
                    ' out. Because the folding stopped at the hash line, the value does not feed
                    ' back into itself.
                    Me._modelHash = SYMENIA.SYMENIAUtilities.SYMENIASecurityEncript.ComputeHash(_myStringBuilder.ToString, "SHA1CSP", Nothing)
                End If

                Using writer As XmlWriter = XmlWriter.Create(fileName)
                    serializer.Serialize(writer, Me)
                End Using

            Finally
                If Not ms Is Nothing Then
                    ms.Close()
                End If

                ' Restored even if writing fails, so later serialization, such as the in-memory
                ' pass above, includes both elements again.
                Me._serializeDataSource = True
                Me._serializeViewTemplate = True

                If (Not tempViewTemplate Is Nothing) Then
                    ' Merges the saved copy back into the live template after the hide calls
                    ' above.
                    Me._viewTemplate.MergeBackEndViewTemplate(tempViewTemplate)
                End If

                Me._viewTemplate.Validate()

                ' The custom template was attached only for the write, so it is detached again.
                Me._projectDataSource.CustomViewTemplate = Nothing

                ' Puts paths back in absolute form for continued in-memory use after the save.
                Me._projectDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
            End Try
        End Sub

        ''' <summary>
        ''' Ensures that projectFolder and projectFolder\modelID both exist, then returns the second
        ''' path through strFilePath. For example, "C:\P" and "M1" give "C:\P\M1". The result is
        ''' always True, and directory errors propagate as exceptions.
        ''' </summary>
        Public Shared Function CreateFileDirectory(ByRef strFilePath As String, ByVal projectFolder As String, ByVal modelID As String) As Boolean

            strFilePath = ""

            Dim dirName As String = projectFolder
            If Not System.IO.Directory.Exists(dirName) Then System.IO.Directory.CreateDirectory(dirName)

            dirName = dirName & "\" & modelID
            If Not System.IO.Directory.Exists(dirName) Then
                System.IO.Directory.CreateDirectory(dirName)
            End If

            strFilePath = dirName

            Return True
        End Function

        ''' <summary>
        ''' Dirty if the base class, the data source, the view template or this object's own flag
        ''' says so, checked in that order with the first hit returning.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean

            If MyBase.NeedsSaving() Then
                Return True
            End If

            If Not Me._projectDataSource Is Nothing Then
                ' The data source is queried under its read lock. The Finally releases the lock
                ' even when the Return inside the Try exits early.
                Me._projectDataSource.RWLock.EnterReadLock()
                Try
                    If (Not Me._projectDataSource Is Nothing AndAlso Me._projectDataSource.NeedsSaving()) Then
                        Return True
                    End If
                Finally
                    Me._projectDataSource.RWLock.ExitReadLock()
                End Try
            End If

            If Not Me._viewTemplate Is Nothing Then
                ' The template is queried while holding a lock on the template instance itself.
                SyncLock Me._viewTemplate
                    If (Not Me._viewTemplate Is Nothing AndAlso Me._viewTemplate.NeedsSaving()) Then
                        Return True
                    End If
                End SyncLock
            End If

            Return (Me._notSaved)
        End Function

        ''' <summary>
        ''' Clears the dirty state on the base class, both children and this object, so NeedsSaving
        ''' returns False until the next change.
        ''' </summary>
        Public Overrides Sub MarkAsSaved()
            MyBase.MarkAsSaved()

            If Not Me._projectDataSource Is Nothing Then
                Me._projectDataSource.MarkAsSaved()
            End If

            If Not Me._viewTemplate Is Nothing Then
                Me._viewTemplate.MarkAsSaved()
            End If

            Me._notSaved = False
        End Sub

        ''' <summary>
        ''' Accepts three shapes of source. A source with only a view template copies just that
        ''' template and leaves the other fields as they are. A source with a data source copies the
        ''' identifiers, version, application ID, hash and the data source reference, and it copies
        ''' the template or creates a new one. A source with neither is rejected as corrupt.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If ReferenceEquals(Me, obj) Then
                Return
            End If
            MyBase.MemberCopy(obj)
            Dim project As LanroRenProject = DirectCast(obj, LanroRenProject)

            ' The template-only shape matches what a template-file save writes, since that save
            ' suppresses the data source.
            If project._projectDataSource Is Nothing AndAlso Not project._viewTemplate Is Nothing Then
                Me._viewTemplate = New LanroRenTemplate(project._viewTemplate)
            ElseIf Not project._projectDataSource Is Nothing Then
                Me._onlineModelID = project._onlineModelID
                Me._userID = project._userID
                Me._officeVersion = project._officeVersion
                Me._applicationID = project._applicationID
                Me._projectDataSource = project._projectDataSource
                If project._viewTemplate Is Nothing Then
                    Me._viewTemplate = New LanroRenTemplate()
                Else
                    Me._viewTemplate = New LanroRenTemplate(project._viewTemplate)
                End If
                Me._modelHash = project._modelHash
            Else
                Throw New FormatException("Badly formed file, possibly corrupt")
            End If
        End Sub

        ''' <summary>
        ''' Restamps the office version with the running software version and maps the LANROREN
        ''' application ID to SVDESIGNER. It then validates the children, passing the template and
        ''' the code of SourceVersion to SYMENIAValidate.
        ''' </summary>
        Public Overrides Sub Validate()
            MyBase.Validate()
            Me._officeVersion = GlobalSettings.SoftwareVersion
            If Me._applicationID = GlobalSettings.SYMENIA_SOFTWARE.LANROREN Then Me._applicationID = GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER

            If Not Me._projectDataSource Is Nothing Then Me._projectDataSource.Validate()

            If Not Me._viewTemplate Is Nothing Then
                Me._viewTemplate.Validate()
                If Not Me._projectDataSource Is Nothing Then Me._projectDataSource.SYMENIAValidate(Me._viewTemplate, GlobalSettings.GetSoftwareVersionCode(SourceVersion))
            End If
        End Sub

        ''' <summary>
        ''' For template files, snapshots the current template into the data source's
        ''' CustomViewTemplate before the two-argument Read runs, with report and default templates
        ''' hidden. Afterwards the snapshot is merged into whatever template was loaded.
        ''' svProjectDataSource must be set, because it is dereferenced without a check.
        ''' </summary>
        Public Overloads Sub Read(ByVal fileName As String)
            If Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                ' remember the template that has come from the model
                Dim tempViewTemplate As New LanroRenTemplate(Me._viewTemplate)
                tempViewTemplate.HideReportTemplates()
                tempViewTemplate.HideDefaultTemplates()
                Me.svProjectDataSource.CustomViewTemplate = tempViewTemplate
            End If

            Read(fileName, Nothing)

            ' Copies the current LanroRenVersion value into SourceVersion once reading is done.
            Me._sourceVersion = Me._officeVersion
            Me.svProjectDataSource.CheckModelGUIDIdentical(fileName)

            If Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVP) OrElse Path.GetExtension(fileName).ToLower.StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                If Not Me.svProjectDataSource.CustomViewTemplate Is Nothing AndAlso Not Me._viewTemplate Is Nothing Then
                    ' Merges the template carried in CustomViewTemplate, whether it was taken from
                    ' the snapshot or arrived inside a project file's data source.
                    ' CustomViewTemplate is then cleared so it does not linger on the data source.
                    Me._viewTemplate.MergeBackEndViewTemplate(Me.svProjectDataSource.CustomViewTemplate)
                    Me.svProjectDataSource.CustomViewTemplate = Nothing
                End If
            End If
        End Sub

#End Region

    End Class
End Namespace
