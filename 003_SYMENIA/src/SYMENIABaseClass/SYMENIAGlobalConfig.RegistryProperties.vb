Imports System.IO
Imports Microsoft.Win32
Imports System.Xml
Imports SYMENIA.SYMENIAEntities

Namespace SYMENIABaseClass
Partial Public Class SYMENIAGlobalConfig

#Region " Properties "

    ''' <summary>
    ''' Each property in this region carries XmlIgnore, so XmlSerializer skips it and the value is
    ''' kept only through the registry helpers. Every Get calls a reader and every Set calls a
    ''' writer, and no field in these accessors holds the value between calls. This getter uses the
    ''' generic ReadRegistryKey with USER_WITH_ADMIN_DEFAULT behavior and Nothing as the third
    ''' argument, the same call shape used below for the other plain string settings.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property displayModelSearchOption() As String
        Get
            Return ReadRegistryKey(REGKEY_DISPLAY_MODEL_SEARCH_OPTION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            ' The string reaches WriteRegistryKey unchanged, with no ToString call, so whatever
            ' the caller assigns, Nothing included, is handed straight to the writer.
            WriteRegistryKey(REGKEY_DISPLAY_MODEL_SEARCH_OPTION, Value)
        End Set
    End Property

    ''' <summary>
    ''' The column-width properties from here through modelAppVersionColumnWidth share one pattern.
    ''' A dedicated reader per key returns the Integer, and the setter stores Value.ToString, the
    ''' decimal text of the width; for example, a width of 150 is stored as "150".
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property projectNameColumnWidth() As Integer
        Get
            ' The Integer comes from a dedicated reader rather than from ReadRegistryKey, so
            ' whatever happens when the key is missing or unreadable is decided in that reader,
            ' not in this property.
            Return ReadRegistryKeyProjectNameColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            ' The width is written as text, and only ReadRegistryKeyProjectNameColumnWidth turns
            ' it back into a number. Any change to the stored format here must be matched in that
            ' reader, or the column width will not round-trip.
            WriteRegistryKey(REGKEY_PROJECT_NAME_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property projectCountColumnWidth() As Integer
        Get
            Return ReadRegistryKeyProjectCountColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_PROJECT_COUNT_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Each width has its own REGKEY constant, so resizing one column never overwrites another
    ''' column's stored width.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property projectOrderColumnWidth() As Integer
        Get
            Return ReadRegistryKeyProjectOrderColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_PROJECT_ORDER_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property projectSyncColumnWidth() As Integer
        Get
            Return ReadRegistryKeyProjectSyncColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_PROJECT_SYNC_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelNameColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelNameColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_NAME_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelSystemColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelSystemColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_SYSTEM_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelTypeColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelTypeColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_TYPE_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The reader and key names here are spelled GroupName and GROUPNAME; the REGKEY constant, not
    ''' the property name, decides where the value is stored.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property modelGroupNameColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelGroupNameColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_GROUPNAME_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelGroupOrderColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelGroupOrderColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_GROUPORDER_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelProjectOrderColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelProjectOrderColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_PROJECTORDER_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelApplicationsColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelApplicationsColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_APPLICATIONS_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelOriginColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelOriginColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_ORIGIN_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelLastEditColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelLastEditColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_LAST_EDIT_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelCreationDateColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelCreationDateColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_CREATION_DATE_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property modelAppVersionColumnWidth() As Integer
        Get
            Return ReadRegistryKeyModelAppVersionColumnWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_MODEL_APP_VERSION_COLUMN_WIDTH, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The same Integer-as-text pattern holds the width of the list itself rather than of a column
    ''' inside it.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property projectListWidth() As Integer
        Get
            Return ReadRegistryKeyProjectListWidth()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_PROJECT_LIST_WIDTH, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The Boolean properties from here on store Value.ToString, which yields "True" or "False".
    ''' The matching reader must accept those words for the flag to come back unchanged.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property useClassicProjectListView() As Boolean
        Get
            Return ReadRegistryKeyUseClassicProjectListView()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_USE_CLASSIC_PROJECT_LIST_VIEW, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property showModelPreview() As Boolean
        Get
            Return ReadRegistryKeyShowModelPreview()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_SHOW_MODEL_PREVIEW, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property dockModelPreview() As Boolean
        Get
            Return ReadRegistryKeyDockModelPreview()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_DOCK_MODEL_PREVIEW, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Each of these flags is stored under its own key, and reading one never touches another, so
    ''' they can be switched independently. A value read back depends only on the last assignment to
    ''' the same property.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ShowIncreasingStagesMsgBox() As Boolean
        Get
            Return ReadRegistryKeyShowIncreasingStagesMsgBox()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_SHOW_INCREASING_STAGES, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property MixedNotRecommendedWithSaturatedOnly() As Boolean
        Get
            Return ReadRegistryKeyMixedNotRecommendedWithSaturatedOnly()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_MIXED_NOT_RECOMMENDED_WITH_SATURATED_ONLY, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' As with the other flags, the setter hands Boolean.ToString text to the shared
    ''' WriteRegistryKey, while the getter goes through its own dedicated reader.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property MixedWithSWCCTooFewPoints() As Boolean
        Get
            Return ReadRegistryKeyMixedWithSWCCTooFewPoints()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_MIXED_WITH_SWCC_TOO_FEW_POINTS, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property OriginalInputFileHasBeenModifiedRelinkItNow() As Boolean
        Get
            Return ReadRegistryKeyOriginalInputFileHasBeenModifiedRelinkItNow()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_ORIGINAL_INPUT_FILE_HAS_BEEN_MODIFIED_RELINK_IT_NOW, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LocalInputFileHasBeenRemoved() As Boolean
        Get
            Return ReadRegistryKeyLocalInputFileHasBeenRemoved()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_LOCAL_INPUT_FILE_HAS_BEEN_REMOVED, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property TimeStepWarningMessages() As Boolean
        Get
            Return ReadRegistryKeyTimeStepWarningMessages()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_TIME_STEP_WARNING_MESSAGES, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property ElementShapeQualityWarningMessages() As Boolean
        Get
            Return ReadRegistryKeyElementShapeQualityWarningMessages()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_ELEMENT_SHAPE_QUALITY_WARNING_MESSAGES, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property DisplayHistoryLimitWarning() As Boolean
        Get
            Return ReadRegistryKeyDisplayHistoryLimitWarning()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_DISPLAY_HISTORY_LIMIT_WARNING, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property DisplayFlexPDELanroRenAuthMatchWarning() As Boolean
        Get
            Return ReadRegistryKeyDisplayFlexPDELanroRenAuthMatchWarning()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_DISPLAY_FLEXPDE_LANROREN_AUTH_MATCH_WARNING, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The property name, the reader name and the key REGKEY_DISPLAY_FEHM_IC_WARNING do not match
    ''' word for word. The key is what links the getter and setter to the stored value, so renaming
    ''' the property leaves stored values readable.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property FehmICWarning() As Boolean
        Get
            Return ReadRegistryKeyFehmICWarning()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_DISPLAY_FEHM_IC_WARNING, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Unlike displayModelSearchOption, this string is read through a dedicated reader, but it is
    ''' written unchanged through the shared WriteRegistryKey.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property UserLanguage() As String
        Get
            Return ReadRegistryKeyUserLanguage()
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_USER_LANGUAGE, Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SaveModelBeforeAnalysis() As Boolean
        Get
            Return ReadRegistryKeySaveModelBeforeAnalysis()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_SAVE_MODEL_BEFORE_ANALYSIS, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the flag only; nothing in this accessor acts on analysis files.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property DeleteIOFileOnAnalysis() As Boolean
        Get
            Return ReadRegistryKeyDeleteIOFileOnAnalysis()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_DELETE_IOFILE_ON_ANALYSIS, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property AcuMeshDATMessage() As Boolean
        Get
            Return ReadRegistryKeyAcuMeshDATMessage()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_ACUMESH_DAT_MESSAGE, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property FlexPDENotification() As Boolean
        Get
            Return ReadRegistryKeyFlexPDENotification()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_FLEXPDE_NOTIFICATION, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property FlexPDERuntimeUpdate() As Boolean
        Get
            Return ReadRegistryKeyFlexPDERuntimeUpdate()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_FLEXPDE_RUNTIME_UPDATE, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property FEHMRuntimeUpdate() As Boolean
        Get
            Return ReadRegistryKeyFEHMRuntimeUpdate()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_FEHM_RUNTIME_UPDATE, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SVCoreRuntimeUpdate() As Boolean
        Get
            Return ReadRegistryKeySVCoreRuntimeUpdate()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_SVCORE_RUNTIME_UPDATE, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property RunBatchAfterSaving() As Boolean
        Get
            Return ReadRegistryKeyRunBatchAfterSaving()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_RUN_BATCH_AFTER_SAVING, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property OpenClimateDataSummary() As Boolean
        Get
            Return ReadRegistryKeyOpenClimateDataSummary()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_OPEN_CLIMATE_DATA_SUMMARY, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' An Integer count stored as its decimal text; the dedicated reader is responsible for turning
    ''' it back into a number.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property DefaultMaxBCLegendItem() As Integer
        Get
            Return ReadRegistryKeyDefaultMaxBCLegendItem()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_DEFAULT_MAX_BC_LEGEND_ITEM, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Calling ToString on an enum value writes the member's name rather than its number, so the
    ''' stored text for ProjectManagerView names the view. A value with no matching member is
    ''' written as its number, and renaming a member leaves old names in the registry that the
    ''' reader must still cope with.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ProjectManagerView() As PROJECT_MANAGER_VIEW
        Get
            Return ReadRegistryKeyProjectManagerView()
        End Get
        Set(ByVal Value As PROJECT_MANAGER_VIEW)
            WriteRegistryKey(REGKEY_PROJECT_MANAGER_VIEW, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' This getter uses the same generic call shape as displayModelSearchOption, with no folder
    ''' fallback.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LastBatchPDEFileLocation() As String
        Get
            Return ReadRegistryKey(REGKEY_LAST_BATCH_PDE_FILE_LOCATION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_LAST_BATCH_PDE_FILE_LOCATION, Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastProjectLocation() As String
        Get
            ' When ProjectFilePath exists, the loop body returns on its first pass. Only the first
            ' subdirectory yielded by EnumerateDirectories is used, and its full path is passed to
            ' ReadRegistryKey as the third argument in place of Nothing. The order comes from the
            ' file system; for example, if folders A and B exist and A is yielded first, A's path
            ' is the one passed.
            If Directory.Exists(ProjectFilePath) Then
                For Each folderName As String In Directory.EnumerateDirectories(ProjectFilePath)
                    Return ReadRegistryKey(REGKEY_LAST_PROJECT_LOCATION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, folderName)
                Next
            End If
            ' Reached when ProjectFilePath does not exist or has no subdirectories. The call then
            ' matches the other string properties, with Nothing as the third argument.
            Return ReadRegistryKey(REGKEY_LAST_PROJECT_LOCATION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            ' The setter never consults ProjectFilePath and stores Value directly, so the
            ' folder-based third argument applies only to reads.
            WriteRegistryKey(REGKEY_LAST_PROJECT_LOCATION, Value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike LastProjectLocation, this getter has no folder lookup and always passes Nothing as
    ''' the third argument.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LastRootFolderLocation() As String
        Get
            Return ReadRegistryKey(REGKEY_LAST_ROOT_FOLDER_LOCATION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_LAST_ROOT_FOLDER_LOCATION, Value)
        End Set
    End Property

    ''' <summary>
    ''' For a Single, Value.ToString formats with the current culture, so 1.5 is stored as "1.5"
    ''' under a culture that uses a decimal point and as "1,5" under one that uses a comma.
    ''' ReadRegistryKeyMenuSize has to parse with a matching culture for the value to round-trip.
    ''' The same holds for ToolBarSize below.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property MenuSize() As Single
        Get
            Return ReadRegistryKeyMenuSize()
        End Get
        Set(ByVal Value As Single)
            WriteRegistryKey(REGKEY_MENU_SIZE, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The thread count is stored as decimal text, like the widths, and converted back by its own
    ''' reader.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SOLROTORMaxThreads() As Integer
        Get
            Return ReadRegistryKeySOLROTORMaxThreads()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_SOLROTOR_MAXTHREADS, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property ToolBarSize() As Single
        Get
            Return ReadRegistryKeyToolbarSize()
        End Get
        Set(ByVal Value As Single)
            WriteRegistryKey(REGKEY_TOOLBAR_SIZE, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' LastImportFileTypeObject and the six properties after it keep one GEOMETRY_FILE_TYPE per
    ''' kind of geometry, each under its own key. All of them store the enum member name produced by
    ''' ToString.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypeObject() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypeObject()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_OBJECT, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypeGrid() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypeGrid()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_GRID, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypeMesh() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypeMesh()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_MESH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypePolygon() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypePolygon()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_POLYGON, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypePolyline() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypePolyline()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_POLYLINE, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypeRegion() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypeRegion()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_REGION, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property LastImportFileTypeScatter() As GeometryNode.GEOMETRY_FILE_TYPE
        Get
            Return ReadRegistryKeyLastImportFileTypeScatter()
        End Get
        Set(ByVal Value As GeometryNode.GEOMETRY_FILE_TYPE)
            WriteRegistryKey(REGKEY_LAST_IMPORT_FILE_TYPE_SCATTER, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The property, its reader (ReadRegistryKeyThumbnailFlagEnable) and its key
    ''' (REGKEY_THUMBNAILS_GENERATE_FLAG) use three different names; the key alone ties Get and Set
    ''' together.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ThumbnailsFLAG() As Boolean
        Get
            Return ReadRegistryKeyThumbnailFlagEnable()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_THUMBNAILS_GENERATE_FLAG, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Arrays cannot use the ToString pattern, because Integer().ToString returns the type name
    ''' "System.Int32[]" rather than the elements. A dedicated reader and writer pair therefore
    ''' handles the encoding. Changing an element of the returned array is stored only if the array
    ''' is assigned back, since only the setter calls WriteRegistryKeyQuickStartSizing.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property QuickStartSizing() As Integer()
        Get
            Return ReadRegistryKeyQuickStartSizing()
        End Get
        Set(ByVal Value() As Integer)
            WriteRegistryKeyQuickStartSizing(Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property QuickStartHideDistribution() As Boolean
        Get
            Return ReadRegistryKeyQuickStartHideDistribution()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_QUICKSTART_HIDE_DISTRIBUTION, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The prompt and migration flags that follow are independent Booleans using the "True"/"False"
    ''' text pattern. Each has its own key and dedicated reader.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property PromptManagerV3Welcome() As Boolean
        Get
            Return ReadRegistryKeyPromptManagerV3Welcome()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_PROMPT_MANAGER_V3_WELCOME, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property PromptToMigrateLANROREN5() As Boolean
        Get
            Return ReadRegistryKeyPromptToMigrateLANROREN5()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_PROMPT_MIGRATE_LANROREN5, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property PromptToMigrateRENLELOR10() As Boolean
        Get
            Return ReadRegistryKeyPromptToMigrateRENLELOR10()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_PROMPT_MIGRATE_RENLELOR10, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property PromptToMigratePLAXISLE21() As Boolean
        Get
            Return ReadRegistryKeyPromptToMigratePLAXISLE21()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_PROMPT_MIGRATE_PLAXISLE21, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property PromptToRemoveLegacyPublicModels() As Boolean
        Get
            Return ReadRegistryKeyPromptToRemoveLegacyPublicModels()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_PROMPT_REMOVE_LEGACY_PUBLIC_MODELS, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The reader is spelled ReadRegistryKeyRenleLor10DBMigrated, while the key is
    ''' REGKEY_RENLELOR10_DB_MIGRATED; the key fixes the stored location.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property RENLELOR10DBMigrated() As Boolean
        Get
            Return ReadRegistryKeyRenleLor10DBMigrated()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_RENLELOR10_DB_MIGRATED, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property PLAXISLE21DBMigrated() As Boolean
        Get
            Return ReadRegistryKeyPLAXISLE21DBMigrated()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_PLAXISLE21_DB_MIGRATED, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' An Integer stored as decimal text, read back through ReadRegistryKeyPublicModelVersion.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property PublicModelVersion() As Integer
        Get
            Return ReadRegistryKeyPublicModelVersion()
        End Get
        Set(ByVal Value As Integer)
            WriteRegistryKey(REGKEY_PUBLIC_MODEL_VERSION, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property PublicFolderPath() As String
        Get
            ' Starts from the all-users Documents folder returned for
            ' Environment.SpecialFolder.CommonDocuments. Nothing here reads the registry; the
            ' result depends only on which folders exist.
            Dim folderPath As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonDocuments)
            ' The COMPANY level, and then the "Geotechnical" level, are each entered only if they
            ' exist. The search below runs in the deepest of these folders that is present; if
            ' neither exists, it runs directly in CommonDocuments.
            If Directory.Exists(Path.Combine(folderPath, COMPANY)) Then folderPath = Path.Combine(folderPath, COMPANY)
            If Directory.Exists(Path.Combine(folderPath, "Geotechnical")) Then folderPath = Path.Combine(folderPath, "Geotechnical")
            ' The pattern matches every subfolder whose name contains "PRINOTEC LE", and
            ' EnumerateDirectories yields full paths. Count walks the enumeration once, and the
            ' indexing or the loop below walks it again.
            Dim PRINOTEC_LE As IEnumerable(Of String) = Directory.EnumerateDirectories(folderPath, "*PRINOTEC LE*")
            If PRINOTEC_LE.Count = 1 Then
                ' With exactly one match, that folder is taken whatever its version. Because the
                ' element is already a rooted full path, Path.Combine returns it unchanged instead
                ' of joining it to folderPath.
                folderPath = Path.Combine(folderPath, PRINOTEC_LE(0))
            Else
                ' With zero or several matches, the loop looks for a folder named for the branded
                ' LANROREN software and the current major version. With zero matches the loop body
                ' never runs, and folderPath stays at the parent folder.
                For Each pLE In PRINOTEC_LE
                    If pLE.Contains(GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN)) Then
                        ' The version must end the name or be followed by a space. With major
                        ' version 12, "... V12" and "... V12 x" match but "... V121" does not, so
                        ' one major version is not mistaken for another that starts with the same
                        ' digits.
                        If pLE.EndsWith(" V" & GlobalSettings.SoftwareVersionMajor) _
                        OrElse pLE.Contains(" V" & GlobalSettings.SoftwareVersionMajor & " ") Then
                            folderPath = Path.Combine(folderPath, pLE)
                            ' The first qualifying folder in enumeration order wins. If none
                            ' qualifies, the parent folder reached above is returned, so the
                            ' result is never Nothing.
                            Exit For
                        End If
                    End If
                Next
            End If
            Return folderPath
        End Get
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SVCloudProjectDownloadUserDefinedPath() As String
        Get
            Return ReadRegistryKey(REGKEY_SVCLOUD_PROJECT_DOWNLOAD_USER_DEFINED_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_SVCLOUD_PROJECT_DOWNLOAD_USER_DEFINED_PATH, Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property Username() As String
        Get
            Return ReadRegistryKey(REGKEY_USERNAME, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_USERNAME, Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property Password() As String
        Get
            Return ReadRegistryKey(REGKEY_PASSWORD, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_PASSWORD, Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public ReadOnly Property PublicModelResultPath As String
        Get
            ' Application.LocalUserAppDataPath is the Windows Forms per-user data path, ending in
            ' company, product and product-version folders. Reading it creates that folder if it
            ' is missing.
            Dim appDataPath As String = Application.LocalUserAppDataPath
            appDataPath = appDataPath.Substring(0, appDataPath.LastIndexOf("\"))
            ' The dropped folder is replaced with SoftwareVersionMajorAndUpdate. Builds that share
            ' this value therefore share one result folder, even when their full product versions
            ' differ.
            Return Path.Combine(appDataPath, GlobalSettings.SoftwareVersionMajorAndUpdate)
        End Get
    End Property

    ''' <summary>
    ''' The getter and setter both use the SV4 import path key and reader, whatever the property's
    ''' own name. Calling Value.ToString on a String returns the same text but throws
    ''' NullReferenceException when Value is Nothing, so this setter, the SV5 setters and PEST_Path
    ''' all need a non-null argument.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property RenleLorImportPath() As String
        Get
            Return ReadRegistryKeySV4ImportPath()
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_SV4_IMPORT_PATH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SV5DatabaseFileName() As String
        Get
            Return ReadRegistryKeySV5DatabaseFileName()
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_SV5_DATABASE_FILE_NAME, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SV5SoilFileRootPath() As String
        Get
            Return ReadRegistryKeySV5SoilFileRootPath()
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_SV5_SOIL_FILE_ROOTPATH, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The sync time is handled as a plain string here. Any parsing into a date or time belongs to
    ''' the callers or to ReadRegistryKeySV5SoilCloudSyncTime, not to this property.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SV5SoilCloudSyncTime() As String
        Get
            Return ReadRegistryKeySV5SoilCloudSyncTime()
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_SV5_CLOUD_SYNC_TIME, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Read through the generic ReadRegistryKey with Nothing as the third argument, while the write
    ''' goes through ToString as described above.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property PEST_Path() As String
        Get
            Return ReadRegistryKey(REGKEY_PEST_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, Nothing)
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_PEST_PATH, Value.ToString)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property FEHM_Solver_Path() As String
        Get
            Return ReadRegistryKeyFEHMSolverPath()
        End Get
        Set(ByVal Value As String)
            ' The setter writes two keys, first the path unchanged under REGKEY_FEHM_SOLVER_PATH
            ' and then a value under REGKEY_FEHM_VERSION. The getter reads back only the path,
            ' through ReadRegistryKeyFEHMSolverPath.
            WriteRegistryKey(REGKEY_FEHM_SOLVER_PATH, Value)
            ' Grab just the version number if it is there
            Dim pos As Integer = -1
            If pos <> -1 AndAlso Value.Length > pos + 6 Then
                WriteRegistryKey(REGKEY_FEHM_VERSION, CInt(Value.Substring(pos + 6, 1)).ToString)
            Else
                'Assume default version is 3
                WriteRegistryKey(REGKEY_FEHM_VERSION, "3")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Boolean stored as "True" or "False" under its own key. Nothing in this accessor checks it
    ''' against FEHM_Solver_Path.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property FEHM_Enabled() As Boolean
        Get
            Return ReadRegistryKeyFEHMEnabled()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKey(REGKEY_FEHM_ENABLED, Value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' The list is stored by a dedicated writer. Calling Add or Remove on the returned List reaches
    ''' the registry only when the property is assigned again, because only the setter calls
    ''' WriteRegistryKeyModuleListDefaults.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ModuleListDefaults() As List(Of GlobalSettings.SYMENIA_SOFTWARE)
        Get
            Return ReadRegistryKeyModuleListDefaults()
        End Get
        Set(ByVal Value As List(Of GlobalSettings.SYMENIA_SOFTWARE))
            WriteRegistryKeyModuleListDefaults(Value)
        End Set
    End Property

    ''' <summary>
    ''' The solver enum is stored as its member name through ToString, the same as
    ''' ProjectManagerView and the import file types.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SolverDefault() As GlobalSettings.SOLVER
        Get
            Return ReadRegistryKeySolverDefault()
        End Get
        Set(value As GlobalSettings.SOLVER)
            WriteRegistryKey(REGKEY_SOLVER_DEFAULT, value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' ID arrays use dedicated reader and writer pairs rather than ToString, for the same reason as
    ''' QuickStartSizing. The two methods of each pair must agree on how the elements are joined and
    ''' split.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SelectedProjectIDs() As String()
        Get
            Return ReadRegistryKeySelectedProjectIDs()
        End Get
        Set(ByVal Value() As String)
            WriteRegistryKeySelectedProjectIDs(Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SelectedSoilIDs() As String()
        Get
            Return ReadRegistryKeySelectedSoilIDs()
        End Get
        Set(ByVal Value() As String)
            WriteRegistryKeySelectedSoilIDs(Value)
        End Set
    End Property

    ''' <summary>
    ''' MODEL_RECORD entries are more than plain strings, so their stored form is defined entirely
    ''' by the WriteRegistryKeySelectedModelIDs and ReadRegistryKeySelectedModelIDs pair. Edits to
    ''' the returned list are stored only when the list is assigned back.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SelectedModelIDs() As List(Of MODEL_RECORD)
        Get
            Return ReadRegistryKeySelectedModelIDs()
        End Get
        Set(ByVal Value As List(Of MODEL_RECORD))
            WriteRegistryKeySelectedModelIDs(Value)
        End Set
    End Property

    ''' <summary>
    ''' Each dictionary of string keys and values is saved by its own writer and rebuilt by its own
    ''' reader. Adding an entry to the returned dictionary has no stored effect until the property
    ''' is set.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property SensemetricsConnections() As Dictionary(Of String, String)
        Get
            Return ReadRegistryKeySensemetricsConnections()
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            WriteRegistryKeySensemetricsConnections(Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SiteDefinitions() As Dictionary(Of String, String)
        Get
            Return ReadRegistryKeySiteDefinitions()
        End Get
        Set(ByVal Value As Dictionary(Of String, String))
            WriteRegistryKeySiteDefinitions(Value)
        End Set
    End Property

    ''' <summary>
    ''' The folder list follows the same array pattern, with its encoding held by
    ''' ReadRegistryKeyRootFolders and WriteRegistryKeyRootFolders.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property RootFolders() As String()
        Get
            Return ReadRegistryKeyRootFolders()
        End Get
        Set(ByVal Value() As String)
            WriteRegistryKeyRootFolders(Value)
        End Set
    End Property

    ''' <summary>
    ''' A dedicated reader supplies the name, while the setter passes Value unchanged to the shared
    ''' WriteRegistryKey.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ProjectDatabaseName() As String
        Get
            Return ReadRegistryKeyProjectDatabaseName()
        End Get
        Set(ByVal Value As String)
            WriteRegistryKey(REGKEY_PROJECT_DATABASE_NAME, Value)
        End Set
    End Property

    ''' <summary>
    ''' This property and the four after it use dedicated methods in both directions, unlike the
    ''' other Booleans, which pass ToString text to WriteRegistryKey. Their stored form is set in
    ''' writers such as WriteRegistryKeyQAQC rather than by Boolean.ToString.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property QAQC() As Boolean
        Get
            Return ReadRegistryKeyQAQC()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKeyQAQC(Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property SolveCoupledModel() As Boolean
        Get
            Return ReadRegistryKeySolveCoupledModel()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKeySolveCoupledModel(Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property ResolveCoupledModel() As Boolean
        Get
            Return ReadRegistryKeyResolveCoupledModel()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKeyResolveCoupledModel(Value)
        End Set
    End Property

    ''' <summary>
    ''' Together with ModelOrdering below, this follows the same dedicated reader and writer
    ''' pattern, so each flag's stored format lives in its own pair of methods.
    ''' </summary>
    <Xml.Serialization.XmlIgnore>
    Public Property ProjectOrdering() As Boolean
        Get
            Return ReadRegistryKeyProjectOrdering()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKeyProjectOrdering(Value)
        End Set
    End Property

    <Xml.Serialization.XmlIgnore>
    Public Property ModelOrdering() As Boolean
        Get
            Return ReadRegistryKeyModelOrdering()
        End Get
        Set(ByVal Value As Boolean)
            WriteRegistryKeyModelOrdering(Value)
        End Set
    End Property

#End Region

End Class
End Namespace
