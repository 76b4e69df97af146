' TalteTroProject---------------------------------------------------------------
'   SYMENIA XML Format class structure


#Region "Imports"

Imports System
Imports System.Xml.Serialization
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.Windows.Forms
Imports System.IO
Imports System.Threading
Imports System.Text.RegularExpressions

Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.GlobalSettings

#End Region

Namespace Model

    ''' <summary>
    ''' Represents a project document that serializes to XML under the root SVSXMLPile, holding pile
    ''' model data, a view template and identifying strings, and tracking unsaved changes through
    ''' _notSaved together with the dirty state of its two children. Loading runs through
    ''' LoadAndUpgradeFile, which reads the stored version with an XPath navigator and then either
    ''' transforms older files with an embedded stylesheet or deserializes them directly, fixing up
    ''' paths and dates afterwards. Saving runs through UpgradeAndWriteFile, which picks which parts
    ''' to write from the file extension, computes a model hash for distribution models, writes the
    ''' file, and then restores the in-memory state in a Finally block. Read, ReadWithTemplate and
    ''' WriteWithTemplate pair a model file with a sibling template file that shares its base name.
    ''' </summary>
    <Serializable(), XmlRoot("SVSXMLPile")> Public Class TalteTroProject
        Inherits SVCommon.Utilities.XMLFile

#Region "Declarations"
        ' Backward compatibility
        Private Const HASH_VERSION As Integer = 3
        ''' <summary>
        ''' Caps the folded hash input. Each input line adds one character, and the loops stop
        ''' adding once the builder reaches this length, so at most this many characters are hashed.
        ''' </summary>
        Private Const HASH_MAX_LENGTH As Integer = 50000
        ''' <summary>
        ''' Shared by every instance. Each hash calculation clears it first with Remove(0, Length),
        ''' so its content only matters within a single load or save call.
        ''' </summary>
        Private Shared _myStringBuilder As System.Text.StringBuilder = New System.Text.StringBuilder(HASH_MAX_LENGTH + 10)
        ''' <summary>
        ''' Starts True, so a newly built project reports that it needs saving until MarkAsSaved
        ''' runs. The setters below set it again only when a value actually changes.
        ''' </summary>
        Private _notSaved As Boolean = True
#End Region

#Region "Constructors"
        Public Sub New()
            ' required by XmlSerializer
        End Sub
        ''' <summary>
        ''' Assigns the field directly and bypasses the setter. _notSaved keeps its initial True
        ''' value anyway.
        ''' </summary>
        Public Sub New(ByVal applicationID As SYMENIA_SOFTWARE)
            _applicationID = applicationID
        End Sub

        Public Sub New(ByVal s As TalteTroProject)
            ' Goes through MemberCopy, so a source that has neither pile data nor a view template
            ' raises FormatException.
            MemberCopy(s)
        End Sub
#End Region

#Region "Properties"
        ' User Data is used to identify the user outputs
        Public Property SVUserID() As String
            Get
                Return _userID
            End Get
            Set(ByVal Value As String)
                ' VB string comparison treats Nothing as equal to "". Setting Nothing while the
                ' field holds "" therefore does not mark the project as unsaved.
                If _userID <> Value Then
                    _userID = Value
                    _notSaved = True
                End If
            End Set
        End Property
        Private _userID As String = ""

        ' SV Office Version
        Public Property LanroRenVersion() As String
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
        ''' <summary>
        ''' Initialised to the running software version. Validate overwrites it with that version
        ''' again.
        ''' </summary>
        Private _officeVersion As String = GlobalSettings.SoftwareVersion

        ''' <summary>
        ''' Holds the version the file was written with. LoadAndUpgradeFile fills it from the
        ''' LanroRenVersion element, UpgradeAndWriteFile resets it to _officeVersion, and Validate
        ''' passes its version code on to the pile validation. The property is XmlIgnore, so this
        ''' value is never written out.
        ''' </summary>
        Private _sourceVersion As String = GlobalSettings.SoftwareVersion
        <XmlIgnoreAttribute()> Public ReadOnly Property SourceVersion() As String
            Get
                Return _sourceVersion
            End Get
        End Property

        ' What application is being serialized
        Public Property ApplicationID() As GlobalSettings.SYMENIA_SOFTWARE
            Get
                Return _applicationID
            End Get
            Set(ByVal Value As SYMENIA_SOFTWARE)
                If (_applicationID <> Value) Then
                    _applicationID = Value
                    _notSaved = True
                End If
            End Set
        End Property
        Private _applicationID As SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL

        ' Item Data is used to contain the Item Data 
        <XmlIgnore()> Public Property talteTroDataSource() As SYMENIA.SVSFEModels.SYMENIAPileModelSource
            Get
                Return _pileDataSource
            End Get
            Set(ByVal Value As SYMENIA.SVSFEModels.SYMENIAPileModelSource)
                ' Unlike the string setters, there is no equality check here, so assigning even
                ' the same object marks the project unsaved.
                _pileDataSource = Value
                _notSaved = True
            End Set
        End Property
        Private _pileDataSource As SYMENIA.SVSFEModels.SYMENIAPileModelSource = Nothing

        <XmlIgnore()>
        Public Property viewTemplate() As SYMENIA.View.LanroRenTemplate
            Get
                Return _viewTemplate
            End Get
            Set(value As SYMENIA.View.LanroRenTemplate)
                _viewTemplate = value
                _notSaved = True
            End Set
        End Property
        Private _viewTemplate As SYMENIA.View.LanroRenTemplate = Nothing

#End Region

#Region "XML Properties"

        ''' <summary>
        ''' Serializer-facing view of the same field as talteTroDataSource. When
        ''' _serializeDataSource is False the getter returns Nothing, so XmlSerializer omits the
        ''' SYMENIA_Pile element. The setter does not touch _notSaved, so deserializing does not
        ''' mark the object dirty.
        ''' </summary>
        <XmlElement("SYMENIA_Pile")> Public Property XMLPileDataSource() As SYMENIA.SVSFEModels.SYMENIAPileModelSource
            Get
                If _serializeDataSource Then
                    Return _pileDataSource
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As SYMENIA.SVSFEModels.SYMENIAPileModelSource)
                _pileDataSource = Value
            End Set
        End Property
        ''' <summary>
        ''' These two flags are cleared only inside UpgradeAndWriteFile, and its Finally block sets
        ''' them back to True.
        ''' </summary>
        Private _serializeDataSource As Boolean = True

        ''' <summary>
        ''' Works like XMLPileDataSource, but for the view template and the _serializeViewTemplate
        ''' flag.
        ''' </summary>
        <XmlElement("SYMENIA_View_Template")> Public Property XMLViewTemplate() As SYMENIA.View.LanroRenTemplate
            Get
                If _serializeViewTemplate Then
                    Return _viewTemplate
                Else
                    Return Nothing
                End If
            End Get
            Set(value As SYMENIA.View.LanroRenTemplate)
                _viewTemplate = value
            End Set
        End Property
        Private _serializeViewTemplate As Boolean = True

        ' Model Hash
        Public Property Model_Hash4() As String
            Get
                ' Holds the stored hash. The hash loops stop at the first line starting with
                ' "<Model_Hash", and "<Model_Hash4" matches that prefix, so this element and any
                ' content after it are never part of the hashed text.
                Return _modelHash
            End Get
            Set(ByVal Value As String)
                If _modelHash <> Value Then
                    _modelHash = Value
                    _notSaved = True
                End If
            End Set
        End Property
        Private _modelHash As String = ""

#End Region

#Region "Unknown Handlers"
        Private Sub UnknownNodeHandler(ByVal sender As Object, ByVal e As XmlNodeEventArgs)
        End Sub 'UnknownNodeHandler

        Private Sub UnknownElementHandler(ByVal sender As Object, ByVal e As XmlElementEventArgs)
            Dim unknownElement As XmlElement = e.Element
        End Sub 'UnknownElementHandler

        Private Sub UnknownAttributeHandler(ByVal sender As Object, ByVal e As XmlAttributeEventArgs)
            Dim unknownAttribute As XmlAttribute = e.Attr
        End Sub 'UnknownAttributeHandler

#End Region

#Region "Overrides"
        ''' <summary>
        ''' Builds the clone through the copy constructor, so MemberCopy rules apply. The pile data
        ''' source is shared by reference, while the view template is passed to a LanroRenTemplate
        ''' constructor.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Return New TalteTroProject(Me)
        End Function 'Clone
#End Region

#Region "Load/Save"
        Protected Overrides Function LoadAndUpgradeFile(ByVal fileName As String, Optional ByVal stream As System.IO.Stream = Nothing) As Object
            Dim strmMemoryStream As MemoryStream = Nothing
            Try
                ' Both checks use StartsWith on the lowercased extension, so any extension that
                ' begins with the configured one also counts as a match.
                Dim isSVPLFile As Boolean = Path.GetExtension(fileName).ToLower.StartsWith("." + GlobalSettings.FILEEXT_SVPL)
                Dim isSVTFile As Boolean = Path.GetExtension(fileName).ToLower.StartsWith("." + GlobalSettings.FILEEXT_SVT)

                ' Read XML
                Dim xpathNav As XPathNavigator
                Dim xpathDoc As XPathDocument = Nothing
                Try
                    ' A parse failure is rethrown as FormatException, with the original exception
                    ' kept as the inner exception.
                    xpathDoc = New XPathDocument(fileName)
                Catch e As Exception
                    Throw New FormatException(String.Format("{0} is in an unrecognized file format", fileName), e)
                End Try
                xpathNav = xpathDoc.CreateNavigator()
                Dim versionCode As Integer = 0
                Dim hashOK As Boolean = False
                Dim checksumError As Boolean = False
                Dim hash As String = ""

                ' The root must be SVSXMLPile with an empty namespace. Each MoveToChild is paired
                ' with a MoveToParent to step back, and the final MoveToParent returns to the
                ' document node, so later OuterXml and MoveToRoot calls cover the whole document.
                If xpathNav.MoveToChild("SVSXMLPile", "") Then
                    If xpathNav.MoveToChild("LanroRenVersion", "") Then
                        If xpathNav.Value.Length > 0 Then
                            ' versionCode stays 0 when the element is missing or empty. For
                            ' example, an SVPL file without a version gives 0, which is below 5034
                            ' and so takes the stylesheet path.
                            versionCode = GlobalSettings.GetSoftwareVersionCode(xpathNav.Value)
                            _sourceVersion = xpathNav.Value.ToString
                        End If
                        If Not xpathNav.MoveToParent() Then
                            Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                    If xpathNav.MoveToChild("SYMENIA_Pile", "") Then
                        If Not xpathNav.MoveToParent() Then
                            Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                        End If
                    End If
                    If Not xpathNav.MoveToParent() Then
                        Throw New FormatException(String.Format("{0} is in an unrecognized file format - XML error", fileName))
                    End If
                Else
                    Throw New FormatException(String.Format("{0} is in an unrecognized file format - cannot open", fileName))
                End If
                ' Rebuilds the same folded string that UpgradeAndWriteFile hashes and checks it
                ' against hash with the same algorithm name. Both sides must fold identically for
                ' verification to succeed.
                If Not hash = "" Then
                    _myStringBuilder.Remove(0, _myStringBuilder.Length)
                    ' Add the XmlHeader info to allow hash check
                    Dim keyOuter As Char = " "c
                    Dim header As String = "<?xml version=""1.0""?>"
                    For Each ch As Char In header
                        keyOuter = Convert.ToChar(Convert.ToUInt16(keyOuter) Xor Convert.ToUInt16(ch))
                    Next
                    _myStringBuilder.Append(keyOuter)
                    Dim xstrReader As New System.IO.StringReader(xpathNav.OuterXml)
                    ' The loop stops at the end of the text, at HASH_MAX_LENGTH, or at the
                    ' Model_Hash line, whichever comes first.
                    While (xstrReader.Peek <> -1 AndAlso (_myStringBuilder.Length < HASH_MAX_LENGTH))
                        Dim x As String = xstrReader.ReadLine().Trim()
                        If (x.StartsWith("<Model_Hash")) Then Exit While
                        Dim key As Char = " "c
                        For Each ch As Char In x
                            key = Convert.ToChar(Convert.ToUInt16(key) Xor Convert.ToUInt16(ch))
                        Next
                        _myStringBuilder.Append(key)
                    End While
                    hashOK = SYMENIAUtilities.SYMENIASecurityEncript.VerifyHash(_myStringBuilder.ToString, "SHA1CSP", hash)
                End If

                Dim x2 As XmlSerializer = XMLFile.GetXmlSerializer(Me.GetType())
                ' When the hash does not verify and a checksum error is flagged,
                ' developer-authorised users get a warning and the file is deserialized without
                ' transformation; everyone else gets a FormatException.
                If Not hashOK Then
                    If checksumError Then
                        If SYMENIA.SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                            MessageBox.Show(String.Format(GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) + " distribution model file {0} has an invalid checksum and needs to be re-saved", fileName), _
                                "Invalid checksum", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return TransformAndDeserialize(fileName, versionCode, xpathNav, x2)
                        Else
                            Throw New FormatException(String.Format(GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) + " model file {0} has been hacked, please use a valid model file from Northwind Engineering", fileName))
                        End If
                    End If
                End If

                Dim xslt As New XslCompiledTransform()
                ' Older SVPL files are transformed as a whole document by the embedded stylesheet
                ' before deserializing. All other files are deserialized as they are.
                If isSVPLFile AndAlso versionCode < 5034 Then
                    Return TransformAndDeserialize(fileName, xpathDoc, My.Resources.LanroRenProjectV2a, x2)
                End If
                Return TransformAndDeserialize(fileName, versionCode, xpathNav, x2)

            Finally
                If strmMemoryStream IsNot Nothing Then
                    strmMemoryStream.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Rewinds the navigator to the root and deserializes from its subtree reader. Relative
        ''' paths in the pile data are then resolved against the file's location.
        ''' </summary>
        Private Function TransformAndDeserialize(ByVal fileName As String, ByVal version As Integer, ByVal navigator As XPathNavigator, ByVal xs As XmlSerializer) As Object
            navigator.MoveToRoot()
            Dim retObject As Object = xs.Deserialize(navigator.ReadSubtree)
            Dim f As TalteTroProject = DirectCast(retObject, TalteTroProject)
            If Not f._pileDataSource Is Nothing Then
                f._pileDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
                ' A creation year before 1971 is treated as unset. For example, a default DateTime
                ' has year 1, which is below 1971, so both dates are replaced by the file system's
                ' creation and last-write times.
                If f._pileDataSource.CreationDate.Year < 1971 Then
                    f._pileDataSource.CreationDate = File.GetCreationTime(fileName)
                    f._pileDataSource.LastModifiedDate = File.GetLastWriteTime(fileName)
                End If
            End If
            f = Nothing

            Return retObject
        End Function

        ''' <summary>
        ''' Compiles the stylesheet from the string, writes the transformed document into memory,
        ''' and deserializes from that stream. This overload resolves paths but does not repair the
        ''' dates.
        ''' </summary>
        Private Function TransformAndDeserialize(ByVal fileName As String, ByVal originalFile As XPathDocument, ByVal stylesheet As String, ByVal xs As XmlSerializer) As Object
            Dim strmMemoryStream As MemoryStream = Nothing
            Try
                ' Do the transformation
                Dim xslt As New XslCompiledTransform()
                xslt.Load(New XmlTextReader(New StringReader(stylesheet)))
                strmMemoryStream = New MemoryStream()
                xslt.Transform(originalFile, Nothing, strmMemoryStream)
                ' Transform leaves the stream positioned at its end, so it must be rewound before
                ' anything reads it.
                strmMemoryStream.Position = 0

                If SYMENIA.SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized Then
                    Dim mypath As String = Application.UserAppDataPath
                    mypath = mypath.Substring(0, mypath.LastIndexOf("\"))
                    mypath = mypath.Substring(0, mypath.LastIndexOf("\"))
                    mypath = mypath + "\LanroRen" + "\" + "Transformed_" + Path.GetFileName(fileName)

                    Dim Transreader As New StreamReader(strmMemoryStream)
                    Dim Transwriter As New StreamWriter(mypath)
                    While Not Transreader.EndOfStream
                        Transwriter.WriteLine(Transreader.ReadLine)
                    End While
                    Transwriter.Flush()
                    Transwriter.Close()
                    ' Copying the stream to the dump file consumed it, so it is rewound again
                    ' before deserializing.
                    strmMemoryStream.Position = 0
                End If

                Dim retObject As Object = xs.Deserialize(strmMemoryStream)
                Dim f As TalteTroProject = DirectCast(retObject, TalteTroProject)
                If Not f._pileDataSource Is Nothing Then
                    f._pileDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
                End If
                f = Nothing
                Return retObject
            Finally
                ' Runs on success and failure alike, so the memory stream is always closed.
                If strmMemoryStream IsNot Nothing Then
                    strmMemoryStream.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Writes one file. The pile data's paths and templates are changed temporarily for the
        ''' write, and the Finally block undoes those changes even if serialization throws.
        ''' </summary>
        Protected Overrides Sub UpgradeAndWriteFile(ByVal fileName As String)
            Dim strmMemoryStream As MemoryStream = Nothing
            ' We save the view template separately, so remove it from the main file
            Dim viewTemplateCopy As SYMENIA.View.LanroRenTemplate = Nothing
            Try
                ' The written LanroRenVersion and the source version now agree. Next, paths are
                ' made relative to the target file, and the Finally block converts them back to
                ' absolute.
                _sourceVersion = _officeVersion
                ' Save file
                _pileDataSource.ConvertAbsolutePathsToRelativePaths(fileName)

                ' Reset the modelHash
                _modelHash = ""

                ' Make a copy of the view template and delete the stuff we don't want to show
                ' Keeps and custom templates
                viewTemplateCopy = New SYMENIA.View.LanroRenTemplate(_viewTemplate)
                ' Only the copy loses its report templates. The Finally block merges the copy back
                ' into the live template.
                viewTemplateCopy.HideReportTemplates()

                ' For SVP files, the template copy travels inside the pile data and the top-level
                ' template element is dropped. For SVT files, the pile data is dropped and the
                ' live template itself hides its default and custom templates before writing.
                If Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVP) Then
                    _pileDataSource.CustomViewTemplate = viewTemplateCopy
                    _serializeViewTemplate = False
                ElseIf Path.GetExtension(fileName).ToLower().StartsWith("." + GlobalSettings.FILEEXT_SVT) Then
                    _serializeDataSource = False
                    _viewTemplate.HideDefaultTemplates()
                    _viewTemplate.HideCustomTemplates()
                End If

                Dim xSer As XmlSerializer = XMLFile.GetXmlSerializer(Me.GetType())

                ' Distribution models are serialized twice. The first pass goes to memory, only to
                ' compute the hash, and the second pass goes to the file carrying that hash in
                ' Model_Hash4.
                If Not (_pileDataSource Is Nothing) AndAlso _pileDataSource.DistributionModel Then
                    strmMemoryStream = New MemoryStream()
                    xSer.Serialize(strmMemoryStream, Me)
                    strmMemoryStream.Position = 0

                    ' Create a navigator to extract the string between the Xml Declaration e.g.'<?Xml version= "1.0" encoding="utf-16"?>
                    ' Model_Hash and checksum element
                    Dim xpathDoc As XPathDocument = New XPathDocument(strmMemoryStream)
                    Dim xpathNav As XPathNavigator = xpathDoc.CreateNavigator()
                    _myStringBuilder.Remove(0, _myStringBuilder.Length)
                    ' Add the XmlHeader info to allow hash check
                    Dim keyOuter As Char = " "c
                    Dim header As String = "<?xml version=""1.0""?>"
                    For Each ch As Char In header
                        ' Folds a string into one character by XOR-ing the UTF-16 codes, starting
                        ' from a space. For example, "ab" gives 0x20 xor 0x61 = 0x41, then 0x41
                        ' xor 0x62 = 0x23, which is '#'. The fixed header literal stands in for
                        ' the declaration, and the load path uses the same literal.
                        keyOuter = Convert.ToChar(Convert.ToUInt16(keyOuter) Xor Convert.ToUInt16(ch))
                    Next
                    _myStringBuilder.Append(keyOuter)
                    Dim xstrReader As New System.IO.StringReader(xpathNav.OuterXml)
                    While (xstrReader.Peek <> -1 AndAlso (_myStringBuilder.Length < HASH_MAX_LENGTH))
                        ' Each line is trimmed before folding, so indentation does not affect its
                        ' character.
                        Dim x As String = xstrReader.ReadLine().Trim()
                        If (x.StartsWith("<Model_Hash")) Then Exit While
                        Dim key As Char = " "c
                        For Each ch As Char In x
                            key = Convert.ToChar(Convert.ToUInt16(key) Xor Convert.ToUInt16(ch))
                        Next
                        _myStringBuilder.Append(key)
                    End While
                    ' The hash is stored in _modelHash before the second serialization, so the
                    ' file on disk carries it.
                    _modelHash = SYMENIAUtilities.SYMENIASecurityEncript.ComputeHash(_myStringBuilder.ToString, "SHA1CSP", Nothing)
                End If
                ' Indent with empty IndentChars puts each element on its own line with no leading
                ' whitespace. Using flushes and disposes the writer.
                Dim writer As XmlWriter = XmlWriter.Create(fileName, New XmlWriterSettings() With {
                    .Indent = True,
                    .IndentChars = "",
                    .NewLineChars = vbNewLine
                })
                Using writer
                    xSer.Serialize(writer, Me)
                End Using
            Finally
                If strmMemoryStream IsNot Nothing Then
                    strmMemoryStream.Close()
                End If
                ' Restores both flags so later serializations such as Clone or another save
                ' include both parts again.
                _serializeDataSource = True
                _serializeViewTemplate = True
                ' Copy back the hidden templates and validate
                If Not viewTemplateCopy Is Nothing Then
                    _viewTemplate.MergeBackEndViewTemplate(viewTemplateCopy)
                End If
                _viewTemplate.Validate()
                ' Clears the copy that the SVP branch embedded, so it does not stay attached to
                ' the in-memory pile data.
                _pileDataSource.CustomViewTemplate = Nothing

                _pileDataSource.ConvertRelativePathsToAbsolutePaths(fileName)
            End Try

        End Sub
        ''' <summary>
        ''' Creates the project folder and its modelID subfolder, joined with a backslash. For
        ''' example, "P" and "M" give "P\M", which is returned through strFilePath. Only True is
        ''' returned; if a directory call throws, strFilePath is left as "".
        ''' </summary>
        Public Shared Function CreateFileDirectory(ByRef strFilePath As String, ByVal projectFolder As String, ByVal modelID As String) As Boolean
            strFilePath = ""
            Dim strFolderName As String = projectFolder
            If Not (Directory.Exists(strFolderName)) Then
                Directory.CreateDirectory(strFolderName)
            End If
            strFolderName = strFolderName + "\" + modelID
            If Not (Directory.Exists(strFolderName)) Then
                Directory.CreateDirectory(strFolderName)
            End If
            strFilePath = strFolderName
            Return True
        End Function
#End Region
    
#Region "Utilities"
        ''' <summary>
        ''' Returns True if the base object, the pile data (read under its read lock), the view
        ''' template (under a Monitor on the template object) or this object's own flag reports a
        ''' change. A Return inside Try still runs Finally, so the locks are always released.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean
            If MyBase.NeedsSaving() Then Return True
            If Not (_pileDataSource Is Nothing) Then
                _pileDataSource.RWLock.EnterReadLock()
                Try
                    If _pileDataSource.NeedsSaving() Then Return True
                Finally
                    _pileDataSource.RWLock.ExitReadLock()
                End Try
            End If
            If Not (_viewTemplate Is Nothing) Then
                Monitor.Enter(_viewTemplate)
                Try
                    If _viewTemplate.NeedsSaving Then Return True
                Finally
                    Monitor.Exit(_viewTemplate)
                End Try
            End If
            Return _notSaved
        End Function

        ''' <summary>
        ''' Clears the base state, both children and the local flag, so NeedsSaving reports False
        ''' until something changes again.
        ''' </summary>
        Public Overrides Sub MarkAsSaved()
            MyBase.MarkAsSaved()
            If Not (_pileDataSource Is Nothing) Then
                _pileDataSource.MarkAsSaved()
            End If
            If Not _viewTemplate Is Nothing Then
                _viewTemplate.MarkAsSaved()
            End If
            _notSaved = False
        End Sub

        ''' <summary>
        ''' The ReferenceEquals guard skips copying onto itself. With pile data missing but a
        ''' template present, only the template is copied. With pile data present, the identifiers
        ''' and hash are copied, the pile reference is shared, and a missing template becomes a new
        ''' default one. With both missing, a FormatException is thrown. _notSaved and
        ''' _sourceVersion are not copied.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If Not ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                Dim f As TalteTroProject = DirectCast(obj, TalteTroProject)
                If f._pileDataSource Is Nothing AndAlso Not f._viewTemplate Is Nothing Then
                    ' User wants the default full template
                    _viewTemplate = New SYMENIA.View.LanroRenTemplate(f._viewTemplate)
                Else
                    If Not f._pileDataSource Is Nothing Then
                        _userID = f._userID
                        _officeVersion = f._officeVersion
                        _applicationID = f._applicationID
                        _pileDataSource = f._pileDataSource
                        If f._viewTemplate Is Nothing Then
                            ' User wants the default full template
                            _viewTemplate = New SYMENIA.View.LanroRenTemplate
                        Else
                            _viewTemplate = New SYMENIA.View.LanroRenTemplate(f._viewTemplate)
                        End If
                        _modelHash = f._modelHash
                    Else
                        Throw New FormatException("Badly formed file, possibly corrupt")
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Forces the current software version and maps the LANROREN application id to TALTETRO.
        ''' Validation against the template is skipped when there is no template.
        ''' </summary>
        Public Overrides Sub Validate()
            MyBase.Validate()
            _officeVersion = GlobalSettings.SoftwareVersion
            If _applicationID = SYMENIA_SOFTWARE.LANROREN Then _applicationID = SYMENIA_SOFTWARE.TALTETRO
            If Not (_pileDataSource Is Nothing) Then
                ' This upgrades the pile data for any new input parameters
                _pileDataSource.SYMENIAValidate_SVPILEGENERAL()
            End If
            If Not (_viewTemplate Is Nothing) Then
                _viewTemplate.Validate()
                ' This needs to be done after the viewTemplate Is validated
                If Not (_pileDataSource Is Nothing) Then _pileDataSource.SYMENIAValidate(_viewTemplate, GlobalSettings.GetSoftwareVersionCode(Me.SourceVersion))
            End If
        End Sub

        ''' <summary>
        ''' Needs talteTroDataSource to be set. For SVT files, a copy of the current template with
        ''' report and default templates hidden is stashed in the pile data before reading. For SVP
        ''' and SVT files, whatever custom template ends up in the pile data after reading is merged
        ''' into _viewTemplate and then cleared.
        ''' </summary>
        Public Overloads Sub Read(ByVal fileName As String)
            If Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                Dim vt As View.LanroRenTemplate = New View.LanroRenTemplate(_viewTemplate)
                vt.HideReportTemplates()
                vt.HideDefaultTemplates()
                Me.talteTroDataSource.CustomViewTemplate = vt
            End If
            Me.Read(fileName, Nothing)
            Me.talteTroDataSource.CheckModelGUIDIdentical(fileName)
            If Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVP) OrElse Path.GetExtension(fileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVT) Then
                If Not (Me.talteTroDataSource.CustomViewTemplate Is Nothing) AndAlso Not (_viewTemplate Is Nothing) Then
                    _viewTemplate.MergeBackEndViewTemplate(Me.talteTroDataSource.CustomViewTemplate)
                    Me.talteTroDataSource.CustomViewTemplate = Nothing
                End If
            End If
        End Sub
        Public Overloads Sub ReadWithTemplate(ByVal modelFileName As String)
            Me.Read(modelFileName)
            ' Case-insensitively replaces each occurrence of "." plus the SVPL extension with "."
            ' plus the SVT extension to find the sibling template file.
            Dim modelTemplateName As String = Regex.Replace(modelFileName, Regex.Escape("." & GlobalSettings.FILEEXT_SVPL), "." & GlobalSettings.FILEEXT_SVT, RegexOptions.IgnoreCase)
            If File.Exists(modelTemplateName) Then
                Me.Read(modelTemplateName)
            End If
        End Sub
        ' Use this when writing out a Model File
        Public Overloads Sub WriteWithTemplate(ByVal modelFileName As String)
            Me.Write(modelFileName)
            ' Combines the directory, a separator and the base name. For example, D\m.x becomes
            ' D\m, and the template extension is appended only when the model file has the SVPL
            ' extension.
            Dim tmplFilename As String =
                System.IO.Path.GetDirectoryName(modelFileName) + IO.Path.DirectorySeparatorChar + IO.Path.GetFileNameWithoutExtension(modelFileName)
            If Path.GetExtension(modelFileName).ToLower().StartsWith("." & GlobalSettings.FILEEXT_SVPL) Then
                tmplFilename = tmplFilename & "." & GlobalSettings.FILEEXT_SVT
                Me.Write(tmplFilename)
            End If
        End Sub
#End Region
    
    End Class
End Namespace
