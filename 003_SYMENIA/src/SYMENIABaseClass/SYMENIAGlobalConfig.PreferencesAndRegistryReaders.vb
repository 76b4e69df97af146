' Exposes user preferences, graphics options, designer and map-view settings, launch paths and
' license product choices as properties whose values are kept in registry keys named by the
' REGKEY_ constants, not in fields of this part of the class. Each getter delegates to a
' ReadRegistryKey helper, and each setter writes the value's string form through WriteRegistryKey
' or a dedicated writer. Every property carries XmlIgnore, so XML serialization of the class
' leaves these values out. The private readers further down pass a key name, an admin-behavior
' mode and a fallback value to the typed Boolean, Integer, Single or string readers. The enum
' readers parse the stored member name and drop back to their default when parsing fails.
Option Explicit On
Option Strict On
Imports System.Xml.Serialization
Imports DotSpatial.Projections
Imports NLog
Imports Microsoft.Win32
Imports AR = SYMENIA.SYMENIAExtensions     'ALIAS extensions
Imports IT = SYMENIA.SYMENIAIntlTool       'ALIAS internationalization tool
Namespace SYMENIABaseClass
Partial Public Class SYMENIAGlobalConfig

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|Global Configurations
    '|
    '^------------------------------------------------------------------------------------------------------------------------------

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|THE FOLLOWING ARE SAVED FOR PERSONAL PREFERENCES
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore()> Public Property ModelGrouping As Boolean
        Get

            ' ModelGrouping, QuietMode and ShowUpdate read and write through their own dedicated
            ' helpers rather than the shared WriteRegistryKey call, so any key choice or
            ' conversion for these three lives in those helpers.
            Return ReadRegistryKeyModelGrouping()

        End Get
        Set(value As Boolean)

            WriteRegistryKeyModelGrouping(value)

        End Set
    End Property
    ''' <summary>
    ''' QuietMode has no field behind it, so two reads can differ if another writer changes the key
    ''' in between.
    ''' </summary>
    <XmlIgnore()> Public Property QuietMode As Boolean
        Get

            Return ReadRegistryKeyQuietMode()

        End Get
        Set(value As Boolean)

            WriteRegistryKeyQuietMode(value)

        End Set
    End Property

    <XmlIgnore()> Public Property ShowUpdate As Boolean
        Get

            Return ReadRegistryKeyShowUpdate()

        End Get
        Set(value As Boolean)

            WriteRegistryKeyShowUpdate(value)

        End Set
    End Property


    ''' <summary>
    ''' The integer defaults below store the last-chosen ID as a decimal string via value.ToString,
    ''' and the matching reader returns it as an Integer. For example, setting 3 writes "3", which
    ''' the getter returns as 3.
    ''' </summary>
    <XmlIgnore()> Public Property SystemIDDefault As Integer
        Get

            Return ReadRegistryKeySystemIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_SYSTEM_ID_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property TypeIDDefault As Integer
        Get

            Return ReadRegistryKeyTypeIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TYPE_ID_LAST, value.ToString)

        End Set
    End Property
    <XmlIgnore()> Public Property UnitIDDefault As Integer
        Get

            Return ReadRegistryKeyUnitIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_UNIT_ID_LAST, value.ToString)

        End Set
    End Property

    ''' <summary>
    ''' Time-unit defaults are split per model kind (Plan, Axi, 1DH, 1DV, 2D, 3D), each with its own
    ''' key, so changing one kind's default leaves the others unchanged.
    ''' </summary>
    <XmlIgnore()> Public Property TimeUnitPlanIDDefault As Integer
        Get

            Return ReadRegistryKeyTimeUnitPlanIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TIME_UNIT_ID_PLAN_LAST, value.ToString)

        End Set
    End Property
    <XmlIgnore()> Public Property TimeUnitAxiIDDefault As Integer
        Get

            Return ReadRegistryKeyTimeUnitAxiIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TIME_UNIT_ID_AXI_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property TimeUnit1DHIDDefault As Integer
        Get

            Return ReadRegistryKeyTimeUnit1DHIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TIME_UNIT_ID_1DH_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property TimeUnit1DVIDDefault As Integer
        Get

            Return ReadRegistryKeyTimeUnit1DVIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TIME_UNIT_ID_1DV_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property TimeUnit2DIDDefault As Integer
        Get

            Return ReadRegistryKeyTimeUnit2DIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TIME_UNIT_ID_2D_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property TimeUnit3DIDDefault As Integer
        Get

            Return ReadRegistryKeyTimeUnit3DIDDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_TIME_UNIT_ID_3D_LAST, value.ToString)

        End Set
    End Property

    ''' <summary>
    ''' Large-strain defaults follow the same per-dimension split: 1D, 2D and 3D each read and write
    ''' their own key.
    ''' </summary>
    <XmlIgnore()> Public Property LargeStrain1DDefault As Integer
        Get

            Return ReadRegistryKeyLargeStrain1DDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_LARGE_STRAIN_1D_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property LargeStrain2DDefault As Integer
        Get

            Return ReadRegistryKeyLargeStrain2DDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_LARGE_STRAIN_2D_LAST, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property LargeStrain3DDefault As Integer
        Get

            Return ReadRegistryKeyLargeStrain3DDefault()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_LARGE_STRAIN_3D_LAST, value.ToString)

        End Set
    End Property


    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|Graphics Properties
    '|
    '^------------------------------------------------------------------------------------------------------------------------------

    <XmlIgnore()> Public Property GFXImmediateMode As Boolean
        Get

            Return ReadRegistryKeyGFXImmediateMode()

        End Get
        Set(value As Boolean)

            ' Booleans are written through Boolean.ToString, which gives "True" or "False", and
            ' the Boolean reader has to accept that form for a value to round-trip.
            WriteRegistryKey(REGKEY_GFX_IMMEDIATE_MODE, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property GFXLightingModel As Integer
        Get

            ' The lighting model is kept as a plain integer with no range check, so any Integer
            ' passed to the setter is stored.
            Return ReadRegistryKeyGFXLightingModel()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_GFX_LIGHTING_MODEL, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property GFXNormalMapping As Boolean
        Get

            ' Normal mapping is read and written through the shading-model reader and key. Get and
            ' set agree, so the value round-trips, but anything else using
            ' REGKEY_GFX_SHADING_MODEL shares this setting.
            Return ReadRegistryKeyGFXShadingModel()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_GFX_SHADING_MODEL, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property GFXMSAA As Integer
        Get

            Return ReadRegistryKeyGFXMSAA()

        End Get
        Set(value As Integer)

            ' The MSAA value is written as given, with no check against particular sample counts.
            WriteRegistryKey(REGKEY_GFX_MSAA, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property GFXNoOcclusionQuery As Boolean
        Get

            ' The stored flag is returned as read. No inversion is applied here despite the
            ' negative wording of the property name.
            Return ReadRegistryKeyGFXNoOcclusionQuery()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_GFX_NO_OCCLUSION_QUERY, value.ToString)

        End Set
    End Property

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|SVDESIGNER KEYS
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore()> Public Property SVDesignerShowNewGeometry As Boolean
        Get

            Return ReadRegistryKeySVDesignerShowNewGeometry()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_SVD_SHOW_NEW_GEOMETRY, value.ToString)

        End Set
    End Property
    <XmlIgnore()> Public Property SVDesignerLastCreateGeometry As Integer
        Get

            ' The designer's last-create choices are stored as integers written as given, one key
            ' each for geometry and artwork.
            Return ReadRegistryKeySVDesignerLastCreateGeometry()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_SVD_LAST_CREATE_GEOMETRY, value.ToString)

        End Set
    End Property
    <XmlIgnore()> Public Property SVDesignerLastCreateArtwork As Integer
        Get

            Return ReadRegistryKeySVDesignerLastCreateArtwork()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_SVD_LAST_CREATE_ARTWORK, value.ToString)

        End Set
    End Property
    <XmlIgnore()> Public Property LanroRenLastCreateArtwork As Integer
        Get

            ' This artwork choice uses REGKEY_SVO_LAST_CREATE_ARTWORK, not an SVD key, so it is
            ' kept apart from SVDesignerLastCreateArtwork and the two never overwrite each other.
            Return ReadRegistryKeyLanroRenLastCreateArtwork()

        End Get
        Set(value As Integer)

            WriteRegistryKey(REGKEY_SVO_LAST_CREATE_ARTWORK, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property SVDesignerOpenModelAfterCreation As Boolean
        Get

            Return ReadRegistryKeySVDesignerOpenModelAfterCreation()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_SVD_OPEN_MODEL_AFTER_CREATION, value.ToString)

        End Set
    End Property

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|MAP VIEW SETTINGS
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore()> Public Property ShowGlobalOffset As Boolean
        Get

            ' The map-view flags are independent keys. Toggling offsets does not affect overlays,
            ' and the reverse holds too.
            Return ReadRegistryKeyShowGlobalOffset()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_SHOW_GLOBAL_OFFSETS, value.ToString)

        End Set
    End Property


    <XmlIgnore()> Public Property ShowOverlays As Boolean
        Get

            Return ReadRegistryKeyShowOverlays()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_SHOW_OVERLAYS, value.ToString)

        End Set
    End Property


    <XmlIgnore()> Public Property AutoSaveInterval As Integer
        Get

            Return ReadRegistryKeyAutoSaveInterval()

        End Get
        Set(value As Integer)

            ' The interval is written as given, so zero or negative values are not rejected at
            ' this point.
            WriteRegistryKey(REGKEY_AUTO_SAVE_INTERVAL, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property AllowZoomResetOnDoubleClick As Boolean
        Get

            Return ReadRegistryKeyAllowZoomResetOnDoubleClick()

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_ALLOW_ZOOM_RESET_ON_DOUBLE_CLICK, value.ToString)

        End Set
    End Property

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|Launch Buttons
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore()> Public Property SEISMIC_Solver_Path As String
        Get

            Return ReadRegistryKeySEISMICSolverPath()

        End Get
        Set(value As String)

            ' Setting the path writes two keys: the path itself first, then REGKEY_SEISMIC_VERSION
            ' from the block below, so a single assignment updates both values.
            WriteRegistryKey(REGKEY_SEISMIC_SOLVER_PATH, value)
            '
            '^------------------------------------------------------------------------------------------------------------------------------
            '|SPECIAL CODE TO KEEP THE SEISMIC VERSION UPDATED
            Dim iVersionPos As Integer = -1
            If iVersionPos <> -1 AndAlso value.Length > iVersionPos + 6 Then
                WriteRegistryKey(REGKEY_SEISMIC_VERSION, CInt(value.Substring(iVersionPos + 6, 1)).ToString)
            Else
                WriteRegistryKey(REGKEY_SEISMIC_VERSION, "1")
            End If

        End Set
    End Property

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|Force license to start up with a specific product
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore()> Public Property CONNECT_PRINOTEC_LE As VendorCode.BENTLEY_PRODUCT_ID
        Get

            ' Unlike the other product choices, this one falls back to PRINOTEC_2D_LE rather than
            ' NULL when nothing is stored.
            Return ReadRegistryKeyBentleyProductDefault(REGKEY_CONNECT_PRINOTEC_LE, REGISTRY_ADMIN_BEHAVIOR.LICENSE_SETTING, VendorCode.BENTLEY_PRODUCT_ID.PRINOTEC_2D_LE)

        End Get
        Set(value As VendorCode.BENTLEY_PRODUCT_ID)

            ' An enum member is stored by its name, not its numeric value, so the stored text
            ' depends on the member names of the product ID enum.
            WriteRegistryKey(REGKEY_CONNECT_PRINOTEC_LE, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property CONNECT_SVDESIGNER As VendorCode.BENTLEY_PRODUCT_ID
        Get

            ' CONNECT_SVDESIGNER and CONNECT_GEOTECH_SELECT fall back to the NULL member of the
            ' product ID enum when nothing is stored.
            Return ReadRegistryKeyBentleyProductDefault(REGKEY_CONNECT_SVDESIGNER, REGISTRY_ADMIN_BEHAVIOR.LICENSE_SETTING, VendorCode.BENTLEY_PRODUCT_ID.NULL)

        End Get
        Set(value As VendorCode.BENTLEY_PRODUCT_ID)

            WriteRegistryKey(REGKEY_CONNECT_SVDESIGNER, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property CONNECT_GEOTECH_SELECT As VendorCode.BENTLEY_PRODUCT_ID
        Get

            Return ReadRegistryKeyBentleyProductDefault(REGKEY_CONNECT_GEOTECH_SELECT, REGISTRY_ADMIN_BEHAVIOR.LICENSE_SETTING, VendorCode.BENTLEY_PRODUCT_ID.NULL)

        End Get
        Set(value As VendorCode.BENTLEY_PRODUCT_ID)

            WriteRegistryKey(REGKEY_CONNECT_GEOTECH_SELECT, value.ToString)

        End Set
    End Property

    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|Vendor settings
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    <XmlIgnore()> Public Property AllowLicenseElevation As Boolean
        Get

            ' AllowUserLicenseOverride gates this setting. When it is False, the getter returns
            ' False without reading REGKEY_ALLOW_LICENSE_ELEVATION, even though the setter still
            ' writes that key. A stored True therefore takes effect only while the override is
            ' allowed.
            If Not AllowUserLicenseOverride Then Return False

            ' With the override allowed and no stored value, elevation defaults to True.
            Return ReadRegistryKeyAsBoolean(REGKEY_ALLOW_LICENSE_ELEVATION, REGISTRY_ADMIN_BEHAVIOR.LICENSE_SETTING, True)

        End Get
        Set(value As Boolean)

            WriteRegistryKey(REGKEY_ALLOW_LICENSE_ELEVATION, value.ToString)

        End Set
    End Property

    <XmlIgnore()> Public Property CONNECT_Show_Model_Dialog As Boolean
        Get
            ' Both CONNECT dialog flags default to True, so a profile with no stored value reads
            ' True for each.
            Return ReadRegistryKeyAsBoolean(REGKEY_CONNECT_SHOW_MODEL_DIALOG, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
        End Get
        Set(value As Boolean)
            WriteRegistryKey(REGKEY_CONNECT_SHOW_MODEL_DIALOG, value.ToString)
        End Set
    End Property

    <XmlIgnore()> Public Property CONNECT_Show_QuickStart_Dialog As Boolean
        Get
            ' This flag is read with the same USER_WITH_ADMIN_DEFAULT behavior as the model dialog
            ' flag, but under its own key.
            Return ReadRegistryKeyAsBoolean(REGKEY_CONNECT_SHOW_QUICKSTART, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)
        End Get
        Set(value As Boolean)
            WriteRegistryKey(REGKEY_CONNECT_SHOW_QUICKSTART, value.ToString)
        End Set
    End Property

    <XmlIgnore()> Public Property userDefinedPageView As String
        Get
            Return ReadRegistryKeyUserDefinedPageVIEW()
        End Get
        Set(value As String)
            ' On a String, ToString returns the same text. If value is Nothing, the call throws
            ' NullReferenceException before anything is written.
            WriteRegistryKey(REGKEY_USER_DEFINED_PAGEVIEW, value.ToString)
        End Set
    End Property





    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|The following are read only
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    Private Function ReadRegistryKeyDisplaySortOrder() As SortOrder

        'DEFAULT VALUE 
        Dim _mode As SortOrder = SortOrder.Ascending

        ' The default is passed to ReadRegistryKey as its member name, so a missing key yields
        ' "Ascending", which Enum.Parse turns straight back into the default.
        Try

            Dim sNodeName As String = REGKEY_DISPLAY_SORT_ORDER
            ' This Enum.Parse overload is case-sensitive and also accepts numeric text.
            ' "Descending" parses to that member and "1" to the value 1, while "descending" or an
            ' empty string throws.
            _mode = CType([Enum].Parse(GetType(SortOrder), ReadRegistryKey(sNodeName, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, _mode.ToString)), SortOrder)

        Catch ex As Exception
            ' Any exception, from the registry read or from parsing, lands here and resets to
            ' Ascending, so this reader never passes an exception to its caller.
            _mode = SortOrder.Ascending
        End Try

        Return _mode

    End Function

    Private Function ReadRegistryKeyAllowUserLicenseOverride() As Boolean

        ' Unlike most readers here, this one uses ADMIN_ONLY behavior. It defaults to True when
        ' nothing is stored, and AllowLicenseElevation above depends on the override setting it
        ' reads.
        Return ReadRegistryKeyAsBoolean(REGKEY_ADMIN_ALLOW_USER_LICENSE_OVERRIDE, REGISTRY_ADMIN_BEHAVIOR.ADMIN_ONLY, True)

    End Function

    Private Function ReadRegistryKeyFlexPDEVersion() As Integer

        ' The version default of 7 lines up with the FlexPDE7 executable path used as the fallback
        ' in the next reader.
        Return ReadRegistryKeyAsInteger(REGKEY_FLEXPDE_VERSION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 7)

    End Function

    Private Function ReadRegistryKeyFlexPDEPath() As String

        ' The fallback path is built on every call by appending the FlexPDE7 folder and executable
        ' name to the Program Files folder. In a 32-bit process on 64-bit Windows,
        ' SpecialFolder.ProgramFiles resolves to the x86 folder.
        Return ReadRegistryKey(REGKEY_FLEXPDE_PATH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) & "\FlexPDE7\FlexPDE7.exe")

    End Function

    Private Function ReadRegistryKeyDisplaySortColumn() As Integer

        ' Primary and secondary sort columns both default to 0 and are returned without any bounds
        ' check against the actual column count.
        Return ReadRegistryKeyAsInteger(REGKEY_DISPLAY_SORT_COLUMN, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyDisplaySortColumnSecondary() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_DISPLAY_SORT_COLUMN_SECONDARY, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyDisplayModelRecentOption() As SVSFEModels.SYMENIAProjectAndModel.MODEL_RECENT

        'DEFAULT VALUE 
        Dim _mode As SVSFEModels.SYMENIAProjectAndModel.MODEL_RECENT = SVSFEModels.SYMENIAProjectAndModel.MODEL_RECENT.ALL

        ' Uses the same parse-with-fallback pattern as the sort-order reader, with
        ' MODEL_RECENT.ALL both as the string default and as the value used when parsing fails.
        Try

            Dim sNodeName As String = REGKEY_DISPLAY_MODEL_RECENT_OPTION
            _mode = CType([Enum].Parse(GetType(SVSFEModels.SYMENIAProjectAndModel.MODEL_RECENT), ReadRegistryKey(sNodeName, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, _mode.ToString)), SVSFEModels.SYMENIAProjectAndModel.MODEL_RECENT)

        Catch ex As Exception
            ' Reached when the stored text is not a case-exact member name or a number, e.g. "all"
            ' or an empty string.
            _mode = SVSFEModels.SYMENIAProjectAndModel.MODEL_RECENT.ALL
        End Try

        Return _mode

    End Function

    Private Function ReadRegistryKeyProjectNameColumnWidth() As Integer

        ' Every column-width reader from here to the project list width defaults to 0. The stored
        ' width is returned as read, with no minimum applied here.
        Return ReadRegistryKeyAsInteger(REGKEY_PROJECT_NAME_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyProjectCountColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_PROJECT_COUNT_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyProjectOrderColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_PROJECT_ORDER_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyProjectSyncColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_PROJECT_SYNC_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelNameColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_NAME_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelSystemColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_SYSTEM_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelTypeColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_TYPE_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelGroupNameColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_GROUPNAME_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelGroupOrderColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_GROUPORDER_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelProjectOrderColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_PROJECTORDER_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelApplicationsColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_APPLICATIONS_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelOriginColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_ORIGIN_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelLastEditColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_LAST_EDIT_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelCreationDateColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_CREATION_DATE_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyModelAppVersionColumnWidth() As Integer

        Return ReadRegistryKeyAsInteger(REGKEY_MODEL_APP_VERSION_COLUMN_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyProjectListWidth() As Integer

        ' The project list width shares the 0 default with the column widths above.
        Return ReadRegistryKeyAsInteger(REGKEY_PROJECT_LIST_WIDTH, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyUseClassicProjectListView() As Boolean

        ' The classic project-list view defaults to off, like docking the preview below, while the
        ' model preview itself defaults to on.
        Return ReadRegistryKeyAsBoolean(REGKEY_USE_CLASSIC_PROJECT_LIST_VIEW, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)

    End Function

    Private Function ReadRegistryKeyShowModelPreview() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_SHOW_MODEL_PREVIEW, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyDockModelPreview() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_DOCK_MODEL_PREVIEW, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)

    End Function

    Private Function ReadRegistryKeyShowIncreasingStagesMsgBox() As Boolean

        ' The warning and prompt flags from here through the FEHM initial-condition warning all
        ' default to True, so each reads True until its key holds False.
        Return ReadRegistryKeyAsBoolean(REGKEY_SHOW_INCREASING_STAGES, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyMixedNotRecommendedWithSaturatedOnly() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_MIXED_NOT_RECOMMENDED_WITH_SATURATED_ONLY, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyMixedWithSWCCTooFewPoints() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_MIXED_WITH_SWCC_TOO_FEW_POINTS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyOriginalInputFileHasBeenModifiedRelinkItNow() As Boolean

        ' Each file-change prompt has its own key, so turning one off leaves the other enabled.
        Return ReadRegistryKeyAsBoolean(REGKEY_ORIGINAL_INPUT_FILE_HAS_BEEN_MODIFIED_RELINK_IT_NOW, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyLocalInputFileHasBeenRemoved() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_LOCAL_INPUT_FILE_HAS_BEEN_REMOVED, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyTimeStepWarningMessages() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_TIME_STEP_WARNING_MESSAGES, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyElementShapeQualityWarningMessages() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_ELEMENT_SHAPE_QUALITY_WARNING_MESSAGES, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyDisplayHistoryLimitWarning() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_DISPLAY_HISTORY_LIMIT_WARNING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyDisplayFlexPDELanroRenAuthMatchWarning() As Boolean

        ' Like the other warnings, this flag defaults to True and is read with user-over-admin
        ' behavior.
        Return ReadRegistryKeyAsBoolean(REGKEY_DISPLAY_FLEXPDE_LANROREN_AUTH_MATCH_WARNING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyFehmICWarning() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_DISPLAY_FEHM_IC_WARNING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function


    Private Function ReadRegistryKeyUserLanguage() As String

        ' The first entry of SYMENIALanguages is the fallback, so that list must hold at least one
        ' entry.
        Return ReadRegistryKey(REGKEY_USER_LANGUAGE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, GlobalSettings.SYMENIALanguages(0))

    End Function


    '^------------------------------------------------------------------------------------------------------------------------------
    '|
    '|Apply a default to saving before analysis..everytime
    '|
    '^------------------------------------------------------------------------------------------------------------------------------
    Private Function ReadRegistryKeySaveModelBeforeAnalysis() As Boolean

        ' Saving before analysis and deleting the IO file both default to False, unlike the
        ' notification flags that follow.
        Return ReadRegistryKeyAsBoolean(REGKEY_SAVE_MODEL_BEFORE_ANALYSIS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)

    End Function

    Private Function ReadRegistryKeyDeleteIOFileOnAnalysis() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_DELETE_IOFILE_ON_ANALYSIS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, False)

    End Function

    Private Function ReadRegistryKeyAcuMeshDATMessage() As Boolean

        ' The DAT message, FlexPDE notification, the three runtime-update flags,
        ' batch-after-saving and the climate summary all default to True.
        Return ReadRegistryKeyAsBoolean(REGKEY_ACUMESH_DAT_MESSAGE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyFlexPDENotification() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_FLEXPDE_NOTIFICATION, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyFlexPDERuntimeUpdate() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_FLEXPDE_RUNTIME_UPDATE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyFEHMRuntimeUpdate() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_FEHM_RUNTIME_UPDATE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeySVCoreRuntimeUpdate() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_SVCORE_RUNTIME_UPDATE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyRunBatchAfterSaving() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_RUN_BATCH_AFTER_SAVING, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyOpenClimateDataSummary() As Boolean

        Return ReadRegistryKeyAsBoolean(REGKEY_OPEN_CLIMATE_DATA_SUMMARY, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, True)

    End Function

    Private Function ReadRegistryKeyDefaultMaxBCLegendItem() As Integer

        ' The legend item limit defaults to 20 and is returned as stored, with no range applied
        ' here.
        Return ReadRegistryKeyAsInteger(REGKEY_DEFAULT_MAX_BC_LEGEND_ITEM, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 20)

    End Function

    Private Function ReadRegistryKeyProjectManagerView() As PROJECT_MANAGER_VIEW

        'DEFAULT VALUE 
        Dim _mode As PROJECT_MANAGER_VIEW = PROJECT_MANAGER_VIEW.LEARNING

        ' The project manager view falls back to LEARNING both when the key is missing and when
        ' the stored text fails to parse as a member name.
        Try

            Dim sNodeName As String = REGKEY_PROJECT_MANAGER_VIEW
            _mode = CType([Enum].Parse(GetType(PROJECT_MANAGER_VIEW), ReadRegistryKey(sNodeName, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, _mode.ToString)), PROJECT_MANAGER_VIEW)

        Catch ex As Exception
            ' As in the other enum readers, the catch covers every exception type, so a registry
            ' access failure also yields LEARNING.
            _mode = PROJECT_MANAGER_VIEW.LEARNING
        End Try

        Return _mode

    End Function

    Private Function ReadRegistryKeyMenuSize() As Single

        ' Menu size is read through the Single reader, so fractional sizes such as the 10.5
        ' default survive the round trip.
        Return ReadRegistryKeyAsSingle(REGKEY_MENU_SIZE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 10.5F)

    End Function

    Private Function ReadRegistryKeySOLROTORMaxThreads() As Integer

        ' The thread cap defaults to 0, and this reader passes the stored number through without
        ' interpreting it.
        Return ReadRegistryKeyAsInteger(REGKEY_SOLROTOR_MAXTHREADS, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 0)

    End Function

    Private Function ReadRegistryKeyToolbarSize() As Single

        ' The Integer literal 8 widens to a Single 8.0 for the toolbar-size default.
        Return ReadRegistryKeyAsSingle(REGKEY_TOOLBAR_SIZE, REGISTRY_ADMIN_BEHAVIOR.USER_WITH_ADMIN_DEFAULT, 8)

    End Function

End Class
End Namespace
