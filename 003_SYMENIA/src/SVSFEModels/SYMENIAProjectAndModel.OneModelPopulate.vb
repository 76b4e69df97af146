' Builds one model catalogue entry (OneModel) from one of three sources: an in-memory model, an
' in-memory project, or an XML file read through an XPathNavigator. The XML overload picks the
' .SVM model layout or the .SVP project layout by file extension. It walks the document by pairing
' each successful MoveToChild with a MoveToParent, so that every sibling lookup starts from the
' same parent element. Soil entries fill MaterialInfoList, and soils and reference-link initial
' conditions fill ModelLinkInfoList, both keyed by GUID in one shared key space. Clone makes a new
' entry and fills it through MemberCopy.
Option Strict On
Option Explicit On

Imports SYMENIA.Utility
Imports SYMENIA.SYMENIAOnlineDB
Imports Microsoft.VisualBasic

Imports System.IO
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.Generation

Namespace SVSFEModels
Partial Public Class SYMENIAProjectAndModel
    Implements ICloneable

    Partial Public Class OneModel
        Implements ICloneable

        ''' <summary>
        ''' Serialized as a ModelProcess_List element whose items are ModelProcessList elements,
        ''' each holding an SYMENIA_SOFTWARE name.
        ''' </summary>
        ' <XmlArray("ModelProcess_List")> <XmlArrayItem("ModelProcessList", Type:=GetType(GlobalSettings.SYMENIA_SOFTWARE))> Public ModelProcessDetailsList As ArrayList

        ''' <summary>
        ''' This and the other XmlIgnore fields are not written when the entry is serialized. A
        ''' deserialized entry holds their initializer values: -1, "" or the enum default.
        ''' </summary>
        ' <XmlIgnore()> Public OnlineModelId As Integer = -1

        ' <XmlIgnore()> Public ModelProjectSequence As Integer = -1
        ' <XmlIgnore()> Public ModelGroupSequence As Integer = -1


        ' <XmlIgnore()> Public ModelUnitType As GeneralDEF.UNIT_TYPE
        ' <XmlIgnore()> Public ModelTimeUnit As String = ""

        ''' <summary>
        ''' XmlSerializer cannot serialize Dictionary types, so these must stay XmlIgnore for the
        ''' serializer to be built. After deserialization they are Nothing.
        ''' </summary>
        ' <XmlIgnore()> Public ModelLinkInfoList As Dictionary(Of Guid, SYMENIAModelLink)
        ' <XmlIgnore()> Public MaterialInfoList As Dictionary(Of Guid, List(Of String))

        'constructor
        Public Sub New(ByVal navigator As XPathNavigator, ByVal filePathAndName As String)
            ' Delegates to the XML overload. If the file name ends in neither .SVM nor .SVP, that
            ' overload assigns nothing, and the entry keeps its field initializers.
            Populate(navigator, filePathAndName)
        End Sub

#Region "Populate"
        ''' <summary>
        ''' Copies catalogue metadata from the model's data source and from the model itself, then
        ''' builds the GUID-keyed material and link dictionaries. Sync is set only by this overload
        ''' and defaults to NEWMODEL. ModelID is taken as stored, whereas the project overload and
        ''' the .SVP branch derive it from the file name.
        ''' </summary>
        Public Sub Populate(ByVal model As lanroRenModel, ByVal filePathAndName As String, Optional ByVal sync As OneDBSync.SYNC_TYPE = OneDBSync.SYNC_TYPE.NEWMODEL)

            Me.ModelID = model.svFEModelDataSource.ModelID
            Me.ProjectID = model.svFEModelDataSource.ProjectID
            Me.ModelGUID = model.svFEModelDataSource.ModelGUID
            Me.FilePathAndName = filePathAndName
            Me.ModelSystem = model.svFEModelDataSource.SystemType
            Me.ModelOrigin = model.svFEModelDataSource.ModelOrigin

            ' Unit type and time unit come from getter methods on the data source. The XML path
            ' reads them from Model_Configurations/UnitType and UnitS/time.
            Me.ModelUnitType = model.svFEModelDataSource.GetUnitType()
            Me.ModelTimeUnit = model.svFEModelDataSource.GetTimeUnit()

            Me.TutorialManual = model.svFEModelDataSource.TutorialManual
            Me.VerificationManual = model.svFEModelDataSource.VerificationManual
            Me.ExampleManual = model.svFEModelDataSource.ExampleManual
            Me.DistributionModel = model.svFEModelDataSource.DistributionModel

            Me.Description = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.Description
            Me.GSELicense = model.svFEModelDataSource.GSELicense
            Me.AdvancedLicense = model.svFEModelDataSource.AdvancedLicense

            ' When the model has no slope analysis settings, SLOPEVerificationReference keeps
            ' whatever value the entry already held.
            If model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing Then
                Me.SLOPEVerificationReference = model.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.FoSReferenceSoftwareNameID
            End If
            Me.FEMVerificationReference = model.svFEModelDataSource.FEMVerificationReference

            Me.Title = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.Title
            Me.Keywords = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.Keywords
            Me.Features = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.Features
            ' Solver and ApplicationID come from the model object rather than from its data
            ' source. The XML path reads both as siblings of the front-end model element.
            Me.Solver = model.SelectedSolver
            Me.CreateDate = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.createDate

            Me.ModifyDate = model.svFEModelDataSource.GlobalModelSettings.ModelSettings.modifyDate
            Me.NotValidFlexPDEStudent = model.svFEModelDataSource.NotValidFlexPDEStudent
            Me.IsTransient = model.svFEModelDataSource.TransientProblem
            ' The ArrayList(ICollection) constructor copies the elements into a new list. Later
            ' changes to the model's process list therefore do not change this entry's list,
            ' although the element objects themselves are shared.
            Me.ModelProcessDetailsList = New ArrayList(model.svFEModelDataSource.ModelProcessDetailsList)
            Me.ApplicationID = model.ApplicationID

            Me.ForVerification = model.svFEModelDataSource.ForVerification
            ' The helper receives both the model and this entry to set the verification result
            ' counts. The project overload and the .SVP branch instead zero those counts with
            ' ResetVerificationResultsStatistics.
            SYMENIAOutputSettings.GetVerificationResultsStatistics(model, Me)
            Me.MaterialPropertyVerificationApplicable = model.svFEModelDataSource.IsMaterialPropertyVerificationValid()

            ' Slope run time, minimum FoS and its type are read from the EvneRa-prefixed data
            ' source members. The XML path reads elements of the same names.
            Me.Runtime = model.svFEModelDataSource.TotalRunTime
            Me.SlopeRuntime = model.svFEModelDataSource.EvneRaTotalRunTime
            Me.SlopeMinFOS = model.svFEModelDataSource.EvneRaMinFOS
            Me.SlopeMinFOSType = model.svFEModelDataSource.EvneRaMinFOSType

            Me.ICReference = model.svFEModelDataSource.ICReference

            Me.AppVersion = model.SourceVersion
            Me.DateExecuted = model.svFEModelDataSource.DateExecuted

            Me.SVOnlineModelID = model.SVOnlineModelID
            Me.SVUserID = model.SVUserID

            Me.Sync = sync

            ' Both dictionaries are replaced only when SoilInfoList exists. Otherwise they keep
            ' their earlier contents, which are Nothing for a new entry.
            If model.svFEModelDataSource.SoilInfoList IsNot Nothing Then
                Me.MaterialInfoList = New Dictionary(Of Guid, List(Of String))
                Me.ModelLinkInfoList = New Dictionary(Of Guid, SYMENIAModelLink)

                For Each soil As OneSoil In model.svFEModelDataSource.SoilInfoList
                    ' For a duplicate GUID, the first soil wins. For example, if soils "A" and "B"
                    ' share GUID G, MaterialInfoList(G) is {"A", A's hash}. Index 0 of each list
                    ' holds the name and index 1 holds the material hash.
                    If Me.MaterialInfoList.ContainsKey(soil.SoilGUID) = False Then
                        Me.MaterialInfoList.Add(soil.SoilGUID, New List(Of String) From {soil.SoilName, soil.MaterialHASH})
                    End If
                    ' Only non-original soils get a link, and the link is cloned so the entry does
                    ' not share the soil's link object. Dictionary.Add throws ArgumentException on
                    ' a repeated key, unlike the ContainsKey-guarded material add above.
                    If soil.IsOriginal = False Then
                        Me.ModelLinkInfoList.Add(soil.SoilGUID, CType(soil.LinkInfo.Clone(), SYMENIAModelLink))
                    End If
                Next
            End If
            'InitialCondition
            If model.svFEModelDataSource.InitialConditionSettings IsNot Nothing AndAlso model.svFEModelDataSource.InitialConditionSettings.InitialConditionList IsNot Nothing Then

                ' The dictionary is created here only when no soil list made it first.
                ' Initial-condition links then go into the same dictionary as soil links, so a
                ' reference GUID equal to a soil GUID makes Add throw.
                If Me.ModelLinkInfoList Is Nothing Then
                    Me.ModelLinkInfoList = New Dictionary(Of Guid, SYMENIAModelLink)
                End If
                For Each ic As SYMENIAInitialConditions.INITIAL_CONDITIONS In model.svFEModelDataSource.InitialConditionSettings.InitialConditionList
                    If ic IsNot Nothing Then
                        ' A link is recorded only for REFERENCE_LINK conditions whose linking
                        ' object exists and is enabled. It is keyed by ICReferenceGUID and stored
                        ' as a clone.
                        If ic.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                            If ic.ICReferenceLinking IsNot Nothing AndAlso ic.ICReferenceLinking.Enable Then
                                Me.ModelLinkInfoList.Add(ic.ICReferenceGUID, CType(ic.ICReferenceLinking.Clone(), SYMENIAModelLink))
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Fills the entry from a project object. Most fields are fixed defaults, because a project
        ''' carries no solver, run, licence or verification data. This overload leaves
        ''' MaterialInfoList, ModelLinkInfoList, the unit fields, Sync and the verification
        ''' references untouched.
        ''' </summary>
        Public Sub Populate(ByVal project As lanroRenProject, ByVal filePathAndName As String)
            ' ModelID is the bare file name, for example "Dam.svp" gives "Dam".
            Me.ModelID = IO.Path.GetFileNameWithoutExtension(filePathAndName)
            Me.ModelGUID = project.svProjectDataSource.ModelGUID
            Me.ProjectID = project.svProjectDataSource.ProjectID
            Me.FilePathAndName = filePathAndName
            Me.ModelSystem = project.svProjectDataSource.SystemType
            ' Project entries are always marked PROFESSIONAL, whatever their content.
            Me.ModelOrigin = MODEL_ORIGIN.PROFESSIONAL

            Me.TutorialManual = project.svProjectDataSource.TutorialManual
            Me.VerificationManual = project.svProjectDataSource.VerificationManual
            Me.ExampleManual = project.svProjectDataSource.ExampleManual
            Me.DistributionModel = project.svProjectDataSource.DistributionModel

            Me.Description = project.svProjectDataSource.Description
            Me.Title = project.svProjectDataSource.Title
            Me.Keywords = ""
            Me.Features = ""
            Me.Solver = GlobalSettings.SOLVER.NONE

            Me.CreateDate = project.svProjectDataSource.CreationDate
            Me.ModifyDate = project.svProjectDataSource.LastModifiedDate
            Me.NotValidFlexPDEStudent = False
            Me.IsTransient = False
            ' A project's process list holds only SVDESIGNER. That is the same value the .SVP
            ' branch of the XML overload uses.
            Me.ModelProcessDetailsList = New ArrayList() From {GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER}
            Me.ApplicationID = project.ApplicationID

            Me.ForVerification = False
            ' Zeroes all verification counters, because a project has no verification results to
            ' count.
            Me.ResetVerificationResultsStatistics()

            Me.MaterialPropertyVerificationApplicable = False
            Me.Runtime = 0.0

            Me.SlopeRuntime = 0.0
            Me.SlopeMinFOS = ""
            Me.ICReference = ""
            Me.AppVersion = project.SourceVersion
            ' DateExecuted is the time this method runs, not a value stored in the project.
            Me.DateExecuted = Now

            ' Licence fields are stored as the string "0", matching the text form that the XML
            ' overload reads for models.
            Me.GSELicense = "0"
            Me.AdvancedLicense = "0"


        End Sub

        ''' <summary>
        ''' Reads catalogue fields from a saved file's XML. The navigator is expected at the
        ''' document root, and the method returns it there by MoveToRoot. Elements that are missing
        ''' leave their fields unchanged, while malformed enum, GUID, Boolean, number or date text
        ''' makes the parse or conversion throw.
        ''' </summary>
        Public Sub Populate(ByVal navigator As XPathNavigator, ByVal filePathAndName As String)
            Dim tempNavigator As XPathNavigator
            ' The match is case-insensitive, so "model.svm" and "MODEL.SVM" both take this branch.
            ' Any other extension takes neither branch and leaves the navigator unmoved.
            If filePathAndName.ToUpper().EndsWith(".SVM", StringComparison.OrdinalIgnoreCase) Then
                Me.FilePathAndName = filePathAndName

                ' If the SVSXMLModel root is absent, only FilePathAndName is set before the
                ' navigator is sent back to the root.
                If navigator.MoveToChild("SVSXMLModel", "") Then
                    ' MoveToChild returns False and stays put when the element is missing, so
                    ' MoveToParent is called only after a successful move. This keeps each
                    ' following lookup on the same parent.
                    If navigator.MoveToChild("LanroRenVersion", "") Then
                        Me.AppVersion = navigator.Value
                        navigator.MoveToParent()
                    End If
                    If navigator.MoveToChild("SelectedSolver", "") Then
                        ' Enum.Parse throws on a name that is not a member of the enum. Only
                        ' FEMVerificationReference and ICType use TryParse with a fallback.
                        Me.Solver = CType([Enum].Parse(GetType(GlobalSettings.SOLVER), navigator.Value), GlobalSettings.SOLVER)
                        navigator.MoveToParent()
                    End If
                    If navigator.MoveToChild("ApplicationID", "") Then
                        Me.ApplicationID = CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE), navigator.Value), GlobalSettings.SYMENIA_SOFTWARE)
                        navigator.MoveToParent()
                    End If
                    ' Fields inside SYMENIA_Front_End_Model are read in a fixed order.
                    ' ModelProcessDetailsList must come before
                    ' MaterialPropertyVerificationApplicable and the slope run time fallback,
                    ' because both depend on it.
                    If navigator.MoveToChild("SYMENIA_Front_End_Model", "") Then
                        If navigator.MoveToChild("SystemType", "") Then
                            Me.ModelSystem = CType([Enum].Parse(GetType(GeneralDEF.SYSTEM_TYPE), navigator.Value), GeneralDEF.SYSTEM_TYPE)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("TransientProblem", "") Then
                            ' CBool accepts "True"/"False" in any letter case, and numeric text,
                            ' where zero gives False.
                            Me.IsTransient = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("Model_ID", "") Then
                            Me.ModelID = navigator.Value
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("ModelGUID", "") Then
                            ' Guid.Parse throws FormatException on text that is not a GUID.
                            Me.ModelGUID = Guid.Parse(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("Model_Origin", "") Then
                            Me.ModelOrigin = CType([Enum].Parse(GetType(MODEL_ORIGIN), navigator.Value), MODEL_ORIGIN)
                            navigator.MoveToParent()
                        End If


                        If navigator.MoveToChild("TutorialManual", "") Then
                            Me.TutorialManual = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("VerificationManual", "") Then
                            Me.VerificationManual = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("ExampleManual", "") Then
                            Me.ExampleManual = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("DistributionModel", "") Then
                            Me.DistributionModel = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        ' Licence values are kept as raw text, without conversion.
                        If navigator.MoveToChild("GSELicense", "") Then
                            Me.GSELicense = navigator.Value
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("AdvancedLicense", "") Then
                            Me.AdvancedLicense = navigator.Value
                            navigator.MoveToParent()
                        End If
                        ' MoveToParent at the end of this block runs whenever the element was
                        ' entered, even if it is empty. An empty list element leaves
                        ' ModelProcessDetailsList at its earlier value.
                        If navigator.MoveToChild("ModelProcessDetails_List", "") Then
                            If navigator.HasChildren = True Then
                                Me.ModelProcessDetailsList = New ArrayList()
                                ' SelectChildren returns its own iterator and does not move the
                                ' navigator, so no MoveToParent is needed per item. Each element's
                                ' text must name a member of SYMENIA_SOFTWARE, or Enum.Parse
                                ' throws.
                                For Each tempNavigator In navigator.SelectChildren(XPathNodeType.Element)
                                    Me.ModelProcessDetailsList.Add(CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE), tempNavigator.Value), GlobalSettings.SYMENIA_SOFTWARE))
                                Next
                            End If
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("FEMVerificationReference", "") Then
                            ' TryParse writes straight into the field. Any unreadable or unknown
                            ' value is then set to None, so a bad reference never throws.
                            If [Enum].TryParse(Of GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX)(navigator.Value, Me.FEMVerificationReference) = False Then
                                Me.FEMVerificationReference = GeneralDEF.FEM_REFERENCE_SOFTWARE_INDEX.None
                            End If

                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("NotValidFlexPDEStudent", "") Then
                            Me.NotValidFlexPDEStudent = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        If navigator.MoveToChild("ForVerification", "") Then
                            Me.ForVerification = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        ' Derived from the process list just read, so it reflects only what the
                        ' file lists. If no list was read, the earlier value of
                        ' ModelProcessDetailsList is passed.
                        Me.MaterialPropertyVerificationApplicable = SYMENIAFrontEndModelSource.IsMaterialPropertyVerificationValid(Me.ModelProcessDetailsList)
                        ' The run time element to read depends on Solver, which was read earlier
                        ' from SelectedSolver. For example, when Solver is FEHM, only
                        ' FEHMTotalRunTime is read and FlexPDETotalRunTime is ignored. Any other
                        ' solver leaves Runtime unchanged.
                        Select Case Solver
                            Case GlobalSettings.SOLVER.FlexPDE
                                If navigator.MoveToChild("FlexPDETotalRunTime", "") Then
                                    Runtime = CDbl(navigator.Value)
                                    navigator.MoveToParent()
                                End If
                            Case GlobalSettings.SOLVER.FEHM
                                If navigator.MoveToChild("FEHMTotalRunTime", "") Then
                                    Runtime = CDbl(navigator.Value)
                                    navigator.MoveToParent()
                                End If
                            Case GlobalSettings.SOLVER.GP
                                If navigator.MoveToChild("GPTotalRunTime", "") Then
                                    Runtime = CDbl(navigator.Value)
                                    navigator.MoveToParent()
                                End If
                        End Select

                        ' Read before the fallback below, which tests this value for -1.
                        If navigator.MoveToChild("EvneRaTotalRunTime", "") Then
                            SlopeRuntime = CDbl(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        ' A stored slope run time of exactly -1, together with EVNERA in the
                        ' process list, means the slope run time is taken from FlexPDETotalRunTime
                        ' instead. This needs ModelProcessDetailsList, so it must follow the
                        ' process list read.
                        If SlopeRuntime = -1 AndAlso Me.ModelProcessDetailsTypeList().Contains(GlobalSettings.SYMENIA_SOFTWARE.EVNERA) Then
                            ' For example, with EvneRaTotalRunTime = -1, EVNERA listed and
                            ' FlexPDETotalRunTime = 42.5, SlopeRuntime becomes 42.5. If
                            ' FlexPDETotalRunTime is absent, it stays -1.
                            If navigator.MoveToChild("FlexPDETotalRunTime", "") Then
                                SlopeRuntime = CDbl(navigator.Value)
                                navigator.MoveToParent()
                            End If
                        End If
                        If navigator.MoveToChild("EvneRaMinFOS", "") Then
                            SlopeMinFOS = navigator.Value
                            navigator.MoveToParent()
                        End If
                        ' Stored as text, as it is in the model overload.
                        If navigator.MoveToChild("EvneRaMinFOSType", "") Then
                            SlopeMinFOSType = navigator.Value
                            navigator.MoveToParent()
                        End If


                        If navigator.MoveToChild("ICReference", "") Then
                            ICReference = navigator.Value
                            navigator.MoveToParent()
                        End If


                        ' ProjectID is read from the front-end model element. The model overload
                        ' takes it from the data source.
                        If navigator.MoveToChild("ProjectID", "") Then
                            ProjectID = navigator.Value.ToString()
                            navigator.MoveToParent()
                        End If

                        If navigator.MoveToChild("DateExecuted", "") Then
                            DateExecuted = CDate(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        ' Nested blocks each undo their own descent. The steps up out of UnitS,
                        ' ModelSettings and EvneRa_Analysis_Settings return to
                        ' Model_Configurations, and the final MoveToParent returns to
                        ' SYMENIA_Front_End_Model.
                        If navigator.MoveToChild("Model_Configurations", "") Then
                            If navigator.MoveToChild("UnitType", "") Then
                                Me.ModelUnitType = CType([Enum].Parse(GetType(GeneralDEF.UNIT_TYPE), navigator.Value), GeneralDEF.UNIT_TYPE)
                                navigator.MoveToParent()
                            End If
                            ' The time unit is two levels down, at UnitS/time, so two steps up are
                            ' needed.
                            If navigator.MoveToChild("UnitS", "") Then
                                If navigator.MoveToChild("time", "") Then
                                    Me.ModelTimeUnit = navigator.Value
                                    navigator.MoveToParent()
                                End If
                                navigator.MoveToParent()
                            End If


                            If navigator.MoveToChild("ModelSettings", "") Then
                                If navigator.MoveToChild("Title", "") Then
                                    Title = navigator.Value
                                    navigator.MoveToParent()
                                End If
                                If navigator.MoveToChild("Keywords", "") Then
                                    Keywords = navigator.Value
                                    navigator.MoveToParent()
                                End If
                                If navigator.MoveToChild("Features", "") Then
                                    Features = navigator.Value
                                    navigator.MoveToParent()
                                End If
                                If navigator.MoveToChild("createDate", "") Then
                                    CreateDate = CDate(navigator.Value)
                                    navigator.MoveToParent()
                                End If
                                If navigator.MoveToChild("modifyDate", "") Then
                                    ModifyDate = CDate(navigator.Value)
                                    navigator.MoveToParent()
                                End If
                                If navigator.MoveToChild("Description", "") Then
                                    Description = navigator.Value
                                    navigator.MoveToParent()
                                End If
                                navigator.MoveToParent()
                            End If

                            If navigator.MoveToChild("EvneRa_Analysis_Settings", "") Then
                                If navigator.MoveToChild("FoSReferenceSoftwareNameID", "") Then
                                    ' CInt throws on text that is not numeric.
                                    SLOPEVerificationReference = CInt(navigator.Value)
                                    navigator.MoveToParent()
                                End If
                                navigator.MoveToParent()
                            End If
                            navigator.MoveToParent()
                        End If

                        ' soilGUID, soilName and materialHash are declared outside the loop, so a
                        ' soil that lacks one of those elements reuses the previous soil's value.
                        ' For example, if soil 2 has no SoilGUID, it is treated as soil 1's GUID,
                        ' and ContainsKey stops it from being added.
                        If navigator.MoveToChild("Soils", "") Then
                            If navigator.HasChildren = True Then
                                Dim soilGUID As Guid = Nothing
                                Dim soilName As String = ""
                                Dim materialHash As String = ""
                                If Me.MaterialInfoList Is Nothing Then
                                    Me.MaterialInfoList = New Dictionary(Of Guid, List(Of String))
                                End If
                                ' Moves onto the first soil element. Each iteration reads that
                                ' soil's children and returns to it, and MoveToNext then steps to
                                ' the next sibling. When MoveToNext returns False, the navigator
                                ' stays on the last soil.
                                navigator.MoveToFirstChild()
                                Do
                                    If navigator.MoveToChild("SoilName", "") Then
                                        soilName = navigator.Value.ToString()
                                        navigator.MoveToParent()
                                    End If
                                    If navigator.MoveToChild("SoilGUID", "") Then
                                        ' New Guid(String) throws FormatException on malformed
                                        ' text.
                                        soilGUID = New Guid(navigator.Value)
                                        navigator.MoveToParent()
                                    End If
                                    ' Here the presence of a LinkInfo element decides whether a
                                    ' link is recorded. The model overload instead tests the
                                    ' soil's IsOriginal flag.
                                    If navigator.MoveToChild("LinkInfo", "") Then
                                        If Me.ModelLinkInfoList Is Nothing Then
                                            Me.ModelLinkInfoList = New Dictionary(Of Guid, SYMENIAModelLink)
                                        End If

                                        ' Link fields whose elements are missing keep the values
                                        ' set by SYMENIAModelLink's parameterless constructor.
                                        Dim modelLinkInfo As New SYMENIAModelLink()
                                        If navigator.MoveToChild("ParentModelGUID", "") Then
                                            modelLinkInfo.ParentModelGUID = New Guid(navigator.Value)
                                            navigator.MoveToParent()
                                        End If
                                        If navigator.MoveToChild("ParentObjectGUID", "") Then
                                            modelLinkInfo.ParentObjectGUID = New Guid(navigator.Value)
                                            navigator.MoveToParent()
                                        End If
                                        If navigator.MoveToChild("ModelLinkType", "") Then
                                            ' Enum.Parse throws when the text is not a LinkType
                                            ' member.
                                            modelLinkInfo.ModelLinkType = CType([Enum].Parse(GetType(SYMENIAModelLink.LinkType), navigator.Value), SYMENIAModelLink.LinkType)
                                            navigator.MoveToParent()
                                        End If
                                        If navigator.MoveToChild("Enable", "") Then
                                            modelLinkInfo.Enable = CBool(navigator.Value)
                                            navigator.MoveToParent()
                                        End If
                                        If navigator.MoveToChild("ParentObjectHASH", "") Then
                                            modelLinkInfo.ParentObjectHASH = navigator.Value
                                            navigator.MoveToParent()
                                        End If


                                        ' Add throws ArgumentException if this soil GUID is
                                        ' already a key.
                                        Me.ModelLinkInfoList.Add(soilGUID, modelLinkInfo)
                                        ' Leaves LinkInfo and returns to the current soil element
                                        ' before MaterialHASH is probed.
                                        navigator.MoveToParent()
                                    End If
                                    If navigator.MoveToChild("MaterialHASH", "") Then
                                        materialHash = navigator.Value
                                        navigator.MoveToParent()
                                    End If
                                    'add to materialInfo
                                    If Me.MaterialInfoList.ContainsKey(soilGUID) = False Then
                                        Me.MaterialInfoList.Add(soilGUID, New List(Of String) From {soilName, materialHash})
                                    End If
                                Loop While navigator.MoveToNext()

                            End If
                            ' When Soils had children, the loop left the navigator on the last
                            ' soil, so this step lands on Soils.
                            navigator.MoveToParent()
                        End If
                        'svFEModelDataSource
                        navigator.MoveToParent()

                        ' In the case above, the two steps up leave the navigator on
                        ' SYMENIA_Front_End_Model, where the initial-condition settings are looked
                        ' up.
                        If navigator.MoveToChild("Initial_Condition_Settings", "") Then
                            If navigator.HasChildren Then
                                If navigator.MoveToChild("Initial_Condition_List", "") Then
                                    If navigator.HasChildren = True Then
                                        ' icType and ICReferenceGUID are declared outside the
                                        ' loop, so a condition that lacks those elements carries
                                        ' over the previous condition's values.
                                        Dim icType As SYMENIAInitialConditions.INITIAL_CONDITION_TYPES = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE
                                        Dim ICReferenceGUID As Guid

                                        If Me.ModelLinkInfoList Is Nothing Then
                                            Me.ModelLinkInfoList = New Dictionary(Of Guid, SYMENIAModelLink)
                                        End If
                                        ' Steps onto the first condition. The loop then walks
                                        ' siblings with MoveToNext and ends on the last condition.
                                        navigator.MoveToFirstChild()
                                        Do
                                            If navigator.MoveToChild("ICType", "") Then
                                                ' An unknown type becomes NONE, so that condition
                                                ' adds no link.
                                                If [Enum].TryParse(Of SYMENIAInitialConditions.INITIAL_CONDITION_TYPES)(navigator.Value, icType) = False Then
                                                    icType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE
                                                End If
                                                navigator.MoveToParent()
                                            End If
                                            If navigator.MoveToChild("ICReferenceGUID", "") Then
                                                ICReferenceGUID = New Guid(navigator.Value)
                                                navigator.MoveToParent()
                                            End If

                                            ' Only REFERENCE_LINK conditions that have an
                                            ' ICReferenceLinking element produce a link. Enable is
                                            ' read into the link rather than used to decide
                                            ' whether to add it, unlike the model overload.
                                            If icType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK Then
                                                If navigator.MoveToChild("ICReferenceLinking", "") Then
                                                    If Me.ModelLinkInfoList Is Nothing Then
                                                        Me.ModelLinkInfoList = New Dictionary(Of Guid, SYMENIAModelLink)
                                                    End If
                                                    Dim modelLinkInfo As New SYMENIAModelLink()
                                                    If navigator.MoveToChild("ParentModelGUID", "") Then
                                                        modelLinkInfo.ParentModelGUID = New Guid(navigator.Value)
                                                        navigator.MoveToParent()
                                                    End If
                                                    If navigator.MoveToChild("ParentObjectGUID", "") Then
                                                        modelLinkInfo.ParentObjectGUID = New Guid(navigator.Value)
                                                        navigator.MoveToParent()
                                                    End If
                                                    If navigator.MoveToChild("ModelLinkType", "") Then
                                                        modelLinkInfo.ModelLinkType = CType([Enum].Parse(GetType(SYMENIAModelLink.LinkType), navigator.Value), SYMENIAModelLink.LinkType)
                                                        navigator.MoveToParent()
                                                    End If
                                                    If navigator.MoveToChild("Enable", "") Then
                                                        modelLinkInfo.Enable = CBool(navigator.Value)
                                                        navigator.MoveToParent()
                                                    End If
                                                    If navigator.MoveToChild("ParentObjectHASH", "") Then
                                                        modelLinkInfo.ParentObjectHASH = navigator.Value
                                                        navigator.MoveToParent()
                                                    End If

                                                    ' Keyed by ICReferenceGUID in the same dictionary as
                                                    ' soil links, so a GUID already added for a soil or
                                                    ' an earlier condition makes Add throw.
                                                    Me.ModelLinkInfoList.Add(ICReferenceGUID, modelLinkInfo)
                                                    navigator.MoveToParent()
                                                End If
                                            End If
                                        Loop While navigator.MoveToNext()
                                    End If
                                    ' The loop ended on the last condition, so this step returns
                                    ' to Initial_Condition_List.
                                    navigator.MoveToParent()
                                End If
                            End If
                            navigator.MoveToParent()
                        End If

                        navigator.MoveToParent()
                    End If
                End If

                ' Returns the navigator to the document root however deep the walk ended, so the
                ' caller gets it back at a known position.
                navigator.MoveToRoot()
            ElseIf filePathAndName.ToUpper().EndsWith(".SVP", StringComparison.OrdinalIgnoreCase) Then
                Me.FilePathAndName = filePathAndName
                ' ModelID always comes from the file name, because this layout has no Model_ID
                ' element to read.
                Me.ModelID = IO.Path.GetFileNameWithoutExtension(filePathAndName)
                Me.ModelOrigin = MODEL_ORIGIN.PROFESSIONAL
                Me.Keywords = ""
                Me.Features = ""
                Me.Solver = GlobalSettings.SOLVER.NONE
                Me.ModelProcessDetailsList = New ArrayList() From {GlobalSettings.SYMENIA_SOFTWARE.SVDESIGNER}
                Me.NotValidFlexPDEStudent = False
                Me.IsTransient = False
                Me.ForVerification = False
                Me.MaterialPropertyVerificationApplicable = False
                Me.Runtime = 0.0
                Me.SlopeRuntime = 0.0
                Me.SlopeMinFOS = ""
                Me.ICReference = ""
                Me.GSELicense = "0"
                Me.AdvancedLicense = "0"
                Me.DateExecuted = Now
                ' Zeroes all twelve verification counters, as the project overload does.
                ResetVerificationResultsStatistics()

                ' The project layout keeps its fields under SVSXMLProject/SYMENIA_Project. Fewer
                ' fields are read here than in the model layout, with no material, link, unit or
                ' run-time data.
                If navigator.MoveToChild("SVSXMLProject", "") Then
                    If navigator.MoveToChild("LanroRenVersion", "") Then
                        Me.AppVersion = navigator.Value
                        navigator.MoveToParent()
                    End If
                    If navigator.MoveToChild("ApplicationID", "") Then
                        Me.ApplicationID = CType([Enum].Parse(GetType(GlobalSettings.SYMENIA_SOFTWARE), navigator.Value), GlobalSettings.SYMENIA_SOFTWARE)
                        navigator.MoveToParent()
                    End If
                    If navigator.MoveToChild("SYMENIA_Project", "") Then
                        If navigator.MoveToChild("SystemType", "") Then
                            Me.ModelSystem = CType([Enum].Parse(GetType(GeneralDEF.SYSTEM_TYPE), navigator.Value), GeneralDEF.SYSTEM_TYPE)
                            navigator.MoveToParent()
                        End If

                        If navigator.MoveToChild("ModelGUID", "") Then
                            Me.ModelGUID = Guid.Parse(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        If navigator.MoveToChild("ProjectID", "") Then
                            ProjectID = navigator.Value.ToString()
                            navigator.MoveToParent()
                        End If


                        If navigator.MoveToChild("TutorialManual", "") Then
                            Me.TutorialManual = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("VerificationManual", "") Then
                            Me.VerificationManual = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("ExampleManual", "") Then
                            Me.ExampleManual = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("DistributionModel", "") Then
                            Me.DistributionModel = CBool(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        If navigator.MoveToChild("Description", "") Then
                            Me.Description = navigator.Value
                            navigator.MoveToParent()
                        End If
                        If navigator.MoveToChild("Title", "") Then
                            Me.Title = navigator.Value
                            navigator.MoveToParent()
                        End If

                        ' The project layout uses CreationDate and LastModifiedDate where the
                        ' model layout uses createDate and modifyDate.
                        If navigator.MoveToChild("CreationDate", "") Then
                            CreateDate = CDate(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        If navigator.MoveToChild("LastModifiedDate", "") Then
                            ModifyDate = CDate(navigator.Value)
                            navigator.MoveToParent()
                        End If

                        ' This leaves SYMENIA_Project but not SVSXMLProject. MoveToRoot below
                        ' restores the root position.
                        navigator.MoveToParent()
                    End If
                End If

                navigator.MoveToRoot()
            End If

        End Sub

        ''' <summary>
        ''' Sets all twelve verification result counters to zero. It is used by both project-based
        ''' fill paths, where no verification results exist.
        ''' </summary>
        Friend Sub ResetVerificationResultsStatistics()
            Me.NumVerResults_Flux = 0
            Me.NumVerResults_BoundaryFlux = 0
            Me.NumVerResults_SurfaceFlux = 0
            Me.NumVerResults_Well = 0
            Me.NumVerResults_Tunnel = 0

            Me.NumVerResults_PointHistory = 0
            Me.NumVerResults_Range = 0
            Me.NumVerResults_PointHistory_Primary = 0
            Me.NumVerResults_Range_Primary = 0
            Me.NumVerResults_PZHistory = 0
            Me.NumVerResults_ClimateHistory = 0
            Me.NumVerResults_Review = 0

        End Sub

#End Region
        ''' <summary>
        ''' Builds a new entry with the parameterless constructor and fills it from this one through
        ''' MemberCopy. How deep the copy goes is decided by MemberCopy.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim myClone As SYMENIAProjectAndModel.OneModel = New SYMENIAProjectAndModel.OneModel()
            myClone.MemberCopy(Me)
            Return myClone
        End Function
    End Class

End Class
End Namespace
