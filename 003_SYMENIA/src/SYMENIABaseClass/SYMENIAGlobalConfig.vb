Imports Microsoft.Win32
Imports System.IO
Imports System.Runtime.InteropServices
Imports SYMENIA.Model

Namespace SYMENIABaseClass

    <Serializable()>
    Partial Public Class SYMENIAGlobalConfig
#Region "Constants (Registry keys)"
#Region "Company, Product, Version"

        Private Const COMPANY As String = "Bentley"
        Private Const PRODUCT As String = "PRINOTEC LE"
        Private Const VERSION As String = "21"
        Private Const LANROREN_REGPATH As String = "SOFTWARE\" & COMPANY & "\" & PRODUCT & "\"

        ''' <summary>
        ''' If value is 1, then show the acucorp .dat file message ("the .dat file has been updated prompt").
        ''' </summary>
        ''' <remarks></remarks>
        Private Const REGKEY_ACUMESH_DAT_MESSAGE As String = "AcuMeshDATMessage"

#End Region
#Region "Product Registry Keys"
        ''' <summary>
        ''' Controls user ability to override the default license server names.
        ''' </summary>
        Private Const REGKEY_ADMIN_ALLOW_USER_LICENSE_OVERRIDE As String = "AllowUserLicenseOverride"

        Private Const OBSOLETE_REGKEY_ADVANCED_SYNC = "AdvancedSync"
        Private Const OBSOLETE_REGKEY_ALLOW_LOCAL_KEY_SERVER = "AllowLocalKeyServer"
        Private Const OBSOLETE_REGKEY_ALLOW_NETWORK_KEY_SERVER = "AllowNetworkKeyServer"
        Private Const REGKEY_DEFAULT_MAX_BC_LEGEND_ITEM As String = "DefaultMaxBCLegendItem"
        'PROJECT MANAGER UI REGISTRY KEYS
        Private Const REGKEY_DISPLAY_APPLICATION_OPTION As String = "displayApplicationOption"
        Private Const REGKEY_DISPLAY_APPLICATION_OPTIONS_V2 As String = "displayApplicationOptionsV2"
        Private Const REGKEY_DISPLAY_APPLICATION_OPTIONS_V3 As String = "displayApplicationOptionsV3"
        Private Const REGKEY_DISPLAY_FLEXPDE_LANROREN_AUTH_MATCH_WARNING As String = "DisplayFlexPDELanroRenAuthMatchWarning"
        Private Const REGKEY_DISPLAY_HISTORY_LIMIT_WARNING As String = "DisplayHistoryLimitWarning"
        Private Const REGKEY_DISPLAY_FEHM_IC_WARNING As String = "FehmICWarning"
        Private Const REGKEY_DISPLAY_MODEL_ORIGIN_OPTION As String = "displayModelOriginOption"
        Private Const REGKEY_DISPLAY_MODEL_ORIGIN_OPTIONS_V2 As String = "displayModelOriginOptionsV2"
        Private Const REGKEY_DISPLAY_MODEL_CATEGORY_OPTION As String = "displayModelCategoryOption"
        Private Const REGKEY_DISPLAY_MODEL_CATEGORY_OPTIONS_V2 As String = "displayModelCategoryOptionsV2"
        Private Const REGKEY_DISPLAY_MODEL_SYSTEM_OPTION As String = "displayModelSystemOption"
        Private Const REGKEY_DISPLAY_MODEL_SYSTEM_OPTIONS_V2 As String = "displayModelSystemOptionsV2"
        Private Const REGKEY_DISPLAY_MODEL_TYPE_OPTION As String = "displayModelTypeOption"
        Private Const REGKEY_DISPLAY_MODEL_TYPE_OPTIONs_V2 As String = "displayModelTypeOptionsV2"
        Private Const REGKEY_DISPLAY_MODEL_RECENT_OPTION As String = "displayModelRecentOption"
        Private Const REGKEY_DISPLAY_MODEL_SOLVER_OPTION As String = "displayModelSolverOption"
        Private Const REGKEY_DISPLAY_MODEL_SOLVER_OPTIONS_V2 As String = "displayModelSolverOptionsV2"
        Private Const REGKEY_DISPLAY_MODEL_SEARCH_OPTION As String = "displayModelSearchOption"
        Private Const REGKEY_DISPLAY_MULTIPLE_MODULES As String = "displayMultipleModules"
        Private Const REGKEY_DISPLAY_SORT_COLUMN As String = "displaySortColumn"
        Private Const REGKEY_DISPLAY_SORT_COLUMN_SECONDARY As String = "displaySortColumnSecondary"
        Private Const REGKEY_DISPLAY_SORT_ORDER As String = "displaySortOrder"
        Private Const REGKEY_FEHM_RUNTIME_UPDATE As String = "FEHMRuntimeUpdate"
        Private Const REGKEY_FEHM_SOLVER_PATH As String = "FEHMSolverPath"
        Private Const REGKEY_FEHM_VERSION As String = "FEHMVersion"
        Private Const REGKEY_FEHM_ENABLED As String = "FEHMEnabled"
        Private Const REGKEY_FLEXPDE_NOTIFICATION As String = "FlexPDENotification"
        Private Const REGKEY_FLEXPDE_PATH As String = "FlexPDEPath"
        Private Const REGKEY_FLEXPDE_RUNTIME_UPDATE As String = "FlexPDERuntimeUpdate"
        Private Const REGKEY_FLEXPDE_VERSION As String = "FlexPDEVersion"
        Private Const REGKEY_INSTALL_GUID As String = "InstallGUID"
        Private Const REGKEY_KEY_SERVER_NAME As String = "KeyServerName"
        Private Const REGKEY_KEY_SERVER_IP As String = "KeyServerIP"
        Private Const REGKEY_LAST_BATCH_PDE_FILE_LOCATION As String = "LastBatchPDEFileLocation"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_GRID As String = "LastImportFileTypeGrid"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_MESH As String = "LastImportFileTypeMesh"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_OBJECT As String = "LastImportFileTypeObject"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_POLYGON As String = "LastImportFileTypePolygon"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_POLYLINE As String = "LastImportFileTypePolyline"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_REGION As String = "LastImportFileTypeRegion"
        Private Const REGKEY_LAST_IMPORT_FILE_TYPE_SCATTER As String = "LastImportFileTypeScatter"
        Private Const REGKEY_LAST_PROJECT_LOCATION As String = "LastProjectLocation"
        Private Const REGKEY_LAST_ROOT_FOLDER_LOCATION As String = "LastRootFolderLocation"
        Private Const REGKEY_LAST_SYNC_DATE As String = "LastSyncDate"
        Private Const REGKEY_LOCAL_INPUT_FILE_HAS_BEEN_REMOVED As String = "LocalInputFileHasBeenRemoved"
        Private Const REGKEY_TIME_STEP_WARNING_MESSAGES As String = "TimeStepWarningMessages"
        Private Const REGKEY_ELEMENT_SHAPE_QUALITY_WARNING_MESSAGES As String = "ElementShapeQualityWarningMessages"
        Private REGKEY_MENU_SIZE As String = My.Application.Info.Title & ".MenuSize" 'MenuSVO5.MenuSize
        'SOLROTOR (multi-processor analysis)
        'case sensitive - capital M and A (though actually case insensitive)
        ''' <summary>
        ''' Max Threads for multi-processor analysis.
        ''' </summary>
        Private Const REGKEY_SOLROTOR_MAXTHREADS As String = "SOLROTORMaxThreads"
        Private Const REGKEY_MIXED_NOT_RECOMMENDED_WITH_SATURATED_ONLY As String = "MixedNotRecommendedWithSaturatedOnly"
        Private Const REGKEY_MIXED_WITH_SWCC_TOO_FEW_POINTS As String = "MixedWithSWCCTooFewPoints"
        'ProjectTreeGadget - for Project Manager model List
        Private Const REGKEY_MODEL_APP_VERSION_COLUMN_WIDTH As String = "modelAppVersionColumnWidth"
        Private Const REGKEY_MODEL_APPLICATIONS_COLUMN_WIDTH As String = "modelApplicationsColumnWidth"
        Private Const REGKEY_MODEL_CREATION_DATE_COLUMN_WIDTH As String = "modelCreationDateColumnWidth"
        Private Const REGKEY_MODEL_LAST_EDIT_COLUMN_WIDTH As String = "modelLastEditColumnWidth"
        Private Const REGKEY_MODEL_NAME_COLUMN_WIDTH As String = "modelNameColumnWidth"
        Private Const REGKEY_MODEL_ORIGIN_COLUMN_WIDTH As String = "modelOriginColumnWidth"
        Private Const REGKEY_MODEL_SYSTEM_COLUMN_WIDTH As String = "modelSystemColumnWidth"
        Private Const REGKEY_MODEL_TYPE_COLUMN_WIDTH As String = "modelTypeColumnWidth"
        Private Const REGKEY_MODEL_GROUPNAME_COLUMN_WIDTH As String = "modelGroupNameColumnWidth"
        Private Const REGKEY_MODEL_GROUPORDER_COLUMN_WIDTH As String = "modelGroupOrderColumnWidth"
        Private Const REGKEY_MODEL_PROJECTORDER_COLUMN_WIDTH As String = "modelProjectOrderColumnWidth"

        Private Const REGKEY_MODULE_LIST_DEFAULTS As String = "moduleListDefaults"
        Private Const REGKEY_OPEN_CLIMATE_DATA_SUMMARY As String = "OpenClimateDataSummary"
        Private Const REGKEY_ORIGINAL_INPUT_FILE_HAS_BEEN_MODIFIED_RELINK_IT_NOW As String = "OriginalInputFileHasBeenModifiedRelinkItNow"
        Private REGKEY_PERSISTENCE As String = My.Application.Info.Title & ".Persistence"
        Private Const REGKEY_PEST_PATH As String = "PESTPath"
        Private Const REGKEY_PASSWORD As String = "password"
        Private Const REGKEY_PROJECT_COUNT_COLUMN_WIDTH As String = "projectCountColumnWidth"
        Private Const REGKEY_PROJECT_ORDER_COLUMN_WIDTH As String = "projectOrderColumnWidth"
        ''' <summary>
        ''' Windows registry key name for last-used SV5 database path and filename value in HKEY_CURRENT_USER.
        ''' </summary>
        ''' <remarks>Stored without extension.</remarks>
        Private Const REGKEY_PROJECT_DATABASE_NAME As String = "ProjectDatabaseName"
        Private Const REGKEY_PROJECT_LIST_WIDTH As String = "projectListWidth"
        Private Const REGKEY_PROJECT_MANAGER_VIEW As String = "ProjectManagerView"
        Private Const REGKEY_PROJECT_NAME_COLUMN_WIDTH As String = "projectNameColumnWidth"
        Private Const REGKEY_PROJECT_SYNC_COLUMN_WIDTH As String = "projectSyncColumnWidth"
        Private Const REGKEY_QAQC As String = "QAQC"

        Private Const REGKEY_SOLVECOUPLEDMODEL As String = "SolveCoupledModel"

        Private Const REGKEY_RESOLVECOUPLEDMODEL As String = "ResolveCoupledModel"


        Private Const REGKEY_PROJECTORDERING As String = "ProjectOrdering"
        Private Const REGKEY_MODELORDERING As String = "ModelOrdering"
        Private Const REGKEY_MODELGROUPING As String = "ModelGrouping"
        Private Const REGKEY_QUIET_MODE As String = "QuietMode"
        Private Const REGKEY_ROOT_FOLDERS As String = "Recent_Opened_RootFolders"
        Private Const REGKEY_RUN_BATCH_AFTER_SAVING As String = "runBatchAfterSaving"
        Private Const REGKEY_SAVE_MODEL_BEFORE_ANALYSIS As String = "SaveModelBeforeAnalysis"
        Private Const REGKEY_DELETE_IOFILE_ON_ANALYSIS As String = "DeleteIOFileOnAnalyze"
        Private Const REGKEY_SELECTED_MODEL_IDS As String = "displaySelectedModelIDs"
        Private Const REGKEY_SELECTED_PROJECT_IDS As String = "displaySelectedProjectIDs"
        Private Const REGKEY_SENSEMETRICS_CONNECTIONS As String = "sensemetricsConnections"
        Private Const REGKEY_SHOW_UPDATES As String = "ShowUpdate"

        Private Const REGKEY_SHOW_INCREASING_STAGES As String = "ShowIncreasingStagesMsgBox"

        Private Const REGKEY_SITE_DEFINITIONS As String = "SiteDefinitions"

        Private Const REGKEY_SOLVER_DEFAULT As String = "theSolver"
        Private Const REGKEY_SVCLOUD_DOWNLOAD_PATH As String = "WebDownloadPath"
        Private Const REGKEY_SV4_IMPORT_PATH As String = "SV4ImportPath"
        ''' <summary>
        ''' Windows registry key name for last-used SV5 database path and filename value in HKEY_CURRENT_USER.
        ''' </summary>
        ''' <remarks>Stored without extension.</remarks>
        Private Const REGKEY_SV5_DATABASE_FILE_NAME As String = "SV5DatabaseFileName"

        Private Const REGKEY_SV5_SOIL_FILE_ROOTPATH As String = "SV5SoilFileRootPath"
        Private Const REGKEY_SV5_CLOUD_SYNC_TIME As String = "SV5SoilCloudSyncTime"

        Private Const REGKEY_SVCLOUD_ENABLE As String = "WebEnable"
        Private Const REGKEY_SVCLOUD_LOGIN_ENABLE As String = "WebLoginEnable"
        Private Const REGKEY_SVCLOUD_PROJECT_DOWNLOAD_USER_DEFINED_PATH As String = "WebProjectDownloadUserDefinedPath"
        Private Const REGKEY_SVCORE_RUNTIME_UPDATE As String = "SVCoreRuntimeUpdate"
        Private Const REGKEY_SYNC_SETTING As String = "SyncSetting"
        Private Const REGKEY_SYNC_TIME As String = "SyncTime"
        Private Const REGKEY_SYSTEM_ID_LAST As String = "nSystemID"
        'SET PREVIOUS UNIT ID (TIME)
        Private Const REGKEY_TIME_UNIT_ID_1DH_LAST As String = "nTimeUnit1DHID"
        Private Const REGKEY_TIME_UNIT_ID_1DV_LAST As String = "nTimeUnit1HVID"
        Private Const REGKEY_TIME_UNIT_ID_2D_LAST As String = "nTimeUnitID"
        Private Const REGKEY_TIME_UNIT_ID_AXI_LAST As String = "nTimeUnitAxiID"
        Private Const REGKEY_TIME_UNIT_ID_PLAN_LAST As String = "nTimeUnitPlanID"
        Private Const REGKEY_TIME_UNIT_ID_3D_LAST As String = "nTimeUnit3DID"

        Private Const REGKEY_LARGE_STRAIN_1D_LAST As String = "nLargeStrain1D"
        Private Const REGKEY_LARGE_STRAIN_2D_LAST As String = "nLargeStrain2D"
        Private Const REGKEY_LARGE_STRAIN_3D_LAST As String = "nLargeStrain3D"

        Private Const REGKEY_THUMBNAILS_GENERATE_FLAG As String = "ThumbnailsGenerateFLAG"
        Private REGKEY_TOOLBAR_SIZE As String = My.Application.Info.Title & ".ToolBarSize" 'MenuSVO5.ToolBarSize
        Private Const REGKEY_TYPE_ID_LAST As String = "nTypeID"
        Private Const REGKEY_UNIT_ID_LAST As String = "nUnitID"
        Private Const REGKEY_USE_CLASSIC_PROJECT_LIST_VIEW As String = "useClassicProjectListView"
        Private Const REGKEY_USER_LANGUAGE As String = "UserLanguage"

        ''' <summary>
        ''' currently unused (pre-2013)
        ''' </summary>
        Private Const REGKEY_USERNAME As String = "username" '-unused-
        Private Const REGKEY_WCS_LAST As String = "WCS"
        ''' <summary>
        ''' Boolean
        ''' </summary>
        Private Const REGKEY_GFX_IMMEDIATE_MODE As String = "GFXImmediateMode"
        ''' <summary>
        ''' Use graphics "anti-aliasing"/ multi-sampling-anti-aliasing? Boolean
        ''' </summary>
        Private Const REGKEY_GFX_MSAA As String = "GFXAntialiasing"
        ''' <summary>
        ''' GraphicsWindow.LightingModel. String
        ''' </summary>
        Private Const REGKEY_GFX_LIGHTING_MODEL As String = "GFXLightingModel"
        ''' <summary>
        ''' GraphicsWindow.ShadingModel String
        ''' </summary>
        Private Const REGKEY_GFX_SHADING_MODEL As String = "GFXShadingModel"
        ''' <summary>
        ''' Use graphics occlusion queries? Boolean
        ''' </summary>
        Private Const REGKEY_GFX_NO_OCCLUSION_QUERY As String = "GFXNoOcclusionQuery"
        ''' <summary>
        ''' Create SVDesigner Image instead of Model ?
        ''' </summary>
        Private Const REGKEY_SVD_SHOW_NEW_GEOMETRY As String = "SVDesignerShowNewGeometry"
        ''' <summary>
        ''' Last value of Create SVDesigner image instead of Model option. Boolean
        ''' </summary>
        Private Const REGKEY_SVD_LAST_CREATE_GEOMETRY As String = "SVDesignerLastCreateGeometry"
        ''' <summary>
        ''' Last value for Create Thumbnail" option. Boolean
        ''' </summary>
        Private Const REGKEY_SVD_LAST_CREATE_ARTWORK As String = "SVDesignerLastCreateArtwork"
        ''' <summary>
        ''' Last value for Create Thumbnail" option in LANROREN. Boolean
        ''' </summary>
        Private Const REGKEY_SVO_LAST_CREATE_ARTWORK As String = "LanroRenLastCreateArtwork"
        Private Const REGKEY_SVD_OPEN_MODEL_AFTER_CREATION As String = "SVDesignerOpenModelAfterCreation"
        Private Const REGKEY_SHOW_GLOBAL_OFFSETS As String = "ShowGlobalOffsets"
        Private Const REGKEY_SHOW_MODEL_PREVIEW As String = "ShowModelPreviewWindow"
        Private Const REGKEY_SHOW_OVERLAYS As String = "ShowOverlays"
        Private Const REGKEY_DOCK_MODEL_PREVIEW As String = "DockModelPreviewWindow"
        Private Const REGKEY_PROMPT_MANAGER_V3_WELCOME As String = "PromptManagerV3Welcome"
        ''' <summary>
        ''' Prompt user to migrate older versions of LanroRen data to current cloud version.
        ''' </summary>
        Private Const REGKEY_PROMPT_MIGRATE_LANROREN5 As String = "PromptToMigrateLANROREN5"
        Private Const REGKEY_PROMPT_MIGRATE_RENLELOR10 As String = "PromptToMigrateRENLELOR10"
        Private Const REGKEY_PROMPT_MIGRATE_PLAXISLE21 As String = "PromptToMigratePLAXISLE21"

        Private Const REGKEY_PROMPT_REMOVE_LEGACY_PUBLIC_MODELS As String = "PromptToRemoveLegacyPublicModels"
        Private Const REGKEY_RENLELOR10_DB_MIGRATED As String = "RENLELOR10DBMigrated"
        Private Const REGKEY_PLAXISLE21_DB_MIGRATED As String = "PLAXISLE21DBMigrated"
        ''' <summary>
        ''' Specifies the DB migration version of the public models.
        ''' </summary>
        Private Const REGKEY_PUBLIC_MODEL_VERSION As String = "PublicModelVersion"
        Private Const REGKEY_PROMPT_SYNCMODELS As String = "PromptToSyncModels"
        Private Const REGKEY_USAGE_GUID As String = "UsageGUID"
        Private Const REGKEY_SELECTED_SOIL_IDS As String = "displaySelectedSoilIDs"
        Private Const REGKEY_REGISTRATION_ALLOW_ANON_USAGE_TRACKING As String = "RegistrationAllowAnonymousUsageTracking"
        Private Const REGKEY_SEISMIC_SOLVER_PATH As String = "SeismicSolverPath"
        Private Const REGKEY_SEISMIC_VERSION As String = "SeismicVersion"
        Private Const REGKEY_AUTO_SAVE_INTERVAL As String = "AutoSaveInterval"
        Private Const REGKEY_ALLOW_ZOOM_RESET_ON_DOUBLE_CLICK As String = "AllowZoomResetOnDoubleClick"
        Private Const REGKEY_SHOW_SYNC_WINDOW As String = "ShowSynchronizationWindow"
        Private Const REGKEY_SYSTEM_PATCH_CHECK As String = "SystemPatchCheck"
        Private Const REGKEY_QUICKSTART_SIZING As String = "QuickStartSizing"
        Private Const REGKEY_QUICKSTART_HIDE_DISTRIBUTION As String = "QuickStartHideDistribution"

        'BEGIN Cloud
        ''CONNECT Edition Registry Keys
        Private Const REGKEY_CONNECT_PRINOTEC_LE As String = "CONNECT_PRINOTEC_LE"

        Private Const REGKEY_CONNECT_EVNERA As String = "CONNECT_EVNERA"
        Private Const REGKEY_CONNECT_SVFLUX As String = "CONNECT_SVFLUX"
        Private Const REGKEY_CONNECT_SVSOLID As String = "CONNECT_SVSOLID"
        Private Const REGKEY_CONNECT_SVSOILS As String = "CONNECT_SVSOILS"
        Private Const REGKEY_CONNECT_SVDESIGNER As String = "CONNECT_SVDESIGNER"
        Private Const REGKEY_CONNECT_SVENVIRO As String = "CONNECT_SVENVIRO"
        Private Const REGKEY_CONNECT_GEOTECH_SELECT As String = "CONNECT_GEOTECH_SELECT"

        Private Const REGKEY_ALLOW_LICENSE_ELEVATION As String = "CONNECT_ALLOW_LICENSE_ELEVATION"

        Private Const OBSOLETE_REGKEY_CONNECT_INCLUDE_EVNERA As String = "CONNECT_INCLUDE_EVNERA"
        Private Const OBSOLETE_REGKEY_CONNECT_INCLUDE_SVFLUX As String = "CONNECT_INCLUDE_SVFLUX"
        Private Const REGKEY_CONNECT_INCLUDE_SVSOLID As String = "CONNECT_INCLUDE_SVSOLID"
        Private Const REGKEY_CONNECT_INCLUDE_SVSOILS As String = "CONNECT_INCLUDE_SVSOILS"
        Private Const OBSOLETE_REGKEY_CONNECT_INCLUDE_SVDESIGNER As String = "CONNECT_INCLUDE_SVDESIGNER"
        Private Const OBSOLETE_REGKEY_CONNECT_INCLUDE_SVENVIRO As String = "CONNECT_INCLUDE_SVENVIRO"
        Private Const OBSOLETE_REGKEY_CONNECT_INCLUDE_GEOTECH_SELECT As String = "CONNECT_INCLUDE_GEOTECH_SELECT"
        Private Const REGKEY_CONNECT_SHOW_PM_DIALOG As String = "CONNECT_Show_PM_Dialog"
        Private Const REGKEY_CONNECT_SHOW_MODEL_DIALOG As String = "CONNECT_Show_Model_Dialog"
        Private Const REGKEY_CONNECT_SHOW_QUICKSTART As String = "CONNECT_Show_QuickStart"
        Private Const OBSOLETE_REGKEY_CONNECT_PRODUCT_SUITE As String = "CONNECT_PRODUCT_SUITE"

        ''Theming and page view
        Private Const REGKEY_USER_DEFINED_PAGEVIEW As String = "USER_DEFINED_PAGEVIEW"


        Private _obsoleteRegistryKeys() As String = {
    OBSOLETE_REGKEY_ADVANCED_SYNC,
    OBSOLETE_REGKEY_ALLOW_LOCAL_KEY_SERVER,
    OBSOLETE_REGKEY_ALLOW_NETWORK_KEY_SERVER,
    OBSOLETE_REGKEY_CONNECT_INCLUDE_GEOTECH_SELECT,
    OBSOLETE_REGKEY_CONNECT_INCLUDE_SVDESIGNER,
    OBSOLETE_REGKEY_CONNECT_INCLUDE_SVENVIRO,
    OBSOLETE_REGKEY_CONNECT_INCLUDE_SVFLUX,
    OBSOLETE_REGKEY_CONNECT_INCLUDE_EVNERA,
    REGKEY_CONNECT_INCLUDE_SVSOILS,
    REGKEY_CONNECT_INCLUDE_SVSOLID,
    OBSOLETE_REGKEY_CONNECT_PRODUCT_SUITE,
    REGKEY_CONNECT_SHOW_PM_DIALOG,
    REGKEY_CONNECT_SVENVIRO,
    REGKEY_CONNECT_SVFLUX,
    REGKEY_CONNECT_EVNERA,
    REGKEY_CONNECT_SVSOILS,
    REGKEY_CONNECT_SVSOLID,
    REGKEY_FEHM_VERSION,
    REGKEY_INSTALL_GUID,
    REGKEY_KEY_SERVER_IP,
    REGKEY_KEY_SERVER_NAME,
    REGKEY_LAST_SYNC_DATE,
    REGKEY_PROMPT_SYNCMODELS,
    REGKEY_REGISTRATION_ALLOW_ANON_USAGE_TRACKING,
    REGKEY_SHOW_SYNC_WINDOW, REGKEY_SVCLOUD_DOWNLOAD_PATH,
    REGKEY_SVCLOUD_ENABLE,
    REGKEY_SVCLOUD_LOGIN_ENABLE,
    REGKEY_SYNC_TIME,
    REGKEY_SYNC_SETTING,
    REGKEY_SYSTEM_PATCH_CHECK,
    REGKEY_USAGE_GUID
}
#End Region
#End Region
#Region "Member Variable Declarations"

        Private Const ALLOW_USER_LICENSE_OVERRIDE_DEFAULT As Boolean = True

        Private _legacyConfigFileName As String = "configs2009.ini"
        Private _ProjectPathName As String = ALL_PROJECTS_FOLDER
        Private strLegacyConfigFile As String
        Private strProjectFilePath As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\" + MODEL_BASE_FOLDER + "\" + _ProjectPathName + "\"

        Private Const SHARD_PATHW As UInteger = 3UI
        Private Const SW_SHOWMINIMIZED As Integer = 2
        Private Const SW_SHOW As Integer = 5
        Private Const SW_RESTORE As Integer = 9

        Private Declare Ansi Sub SHAddToRecentDocs Lib "shell32" (ByVal uFlags As UInteger, <MarshalAs(UnmanagedType.LPWStr)> ByVal pv As String)
        Private Declare Ansi Function GetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Integer
        Private Declare Ansi Function SetForegroundWindow Lib "user32" (ByVal hWnd As IntPtr) As Long
        Private Declare Ansi Function ShowWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Long

        'Database filename constants
        Public Shared DB_FILENAME As String = "PLAXISLE21.db3"

        Public Shared DB_FILENAME_RENLELOR10 As String = "RenleLor10.db3"
        Public Shared DB_FILENAME_SV5 As String = "LanroRen5.db3"

        'Common base model folder - Do Not Edit
        Public Shared MODEL_BASE_FOLDER As String = "PRINOTEC LE 21"

        Public Shared SVSOILS_DB_FILENAME As String = "Renlelor21DB.db3"
        Public Shared SVSOILS_DB_FILENAME_SV21 As String = "Renlelor21DB.db3"
        Public Shared SVSOILS_DB_FILENAME_SV10 As String = "SV10DB.db3"
        Public Shared SVSOILS_DB_FILENAME_SV5 As String = "SV5DB.db3"
        Public Shared SVSOILS_DISTR_DB_FILENAME As String = "DISTR_SVSDB21.db3"

        'Base model folder - user editable
        Public Shared ALL_PROJECTS_FOLDER As String = "All Projects"
        Public Shared MY_PROJECT_FOLDER_OLD As String = "My Project"
        Public Shared MY_PROJECT_FOLDER As String = "MyProject"
        Public Shared MIGRATE_FROM_LANROREN5 As String = "Migrate from LANROREN 5"
        Public Shared MIGRATE_FROM_RENLELOR10 As String = "Migrate from RENLELOR 10"
        Public Shared MIGRATE_FROM_PLAXISLE21 As String = "Migrate from PRINOTEC LE 21"


#End Region
#Region "Constructors"
        ''' <summary>
        ''' Initializes configuration object
        ''' </summary>
        Public Sub New()
            Try

                Try
                    SwitchV6ToV10()
                Catch ex As Exception
                    ''continue with the remaining setup
                End Try

                Dim NewHKCURegistry = NewHKCURegistryExists()

                'Used to construct old style file-based configs
                Dim lastName As String = Application.UserAppDataPath
                lastName = lastName.Substring(0, lastName.LastIndexOf("\"))
                strLegacyConfigFile = lastName + "\" + _legacyConfigFileName

                EnsureBaseFoldersExist()

                ''create default model folder , default project folder and My Project subfolder
                Try
                    CreateDefaultProjectFolders()
                Catch ex As Exception
                    ''continue with the remaining setup
                End Try

                ''set flexPDE path
                SetFlexPDEPath()

                SetFEHMPath()

                SetSEISMICPath()

                'Run migration patch to move user data to new OS specific folder
                'Migrate database to casing PRINOTEC LE 21
                Try
                If Not NewHKCURegistry Then
                    If PLAXISLECONNECTEditionV21Installed() AndAlso GlobalSettings.GetSoftwareVersionCode(GlobalSettings.SoftwareVersion) > 219999 Then ''PRINOTEC LE 21
                        MigratePLAXISLE21HKCURegistry()
                    Else
                        If RenleLorCONNECTEditionInstalled() Then
                            MigrateRENLELOR10HKCURegistry()
                        Else
                            ''set CONNECT_GEOTECH_SELECT AND SVDesigner keyname
                            CONNECT_GEOTECH_SELECT = VendorCode.BENTLEY_PRODUCT_ID.GEOTECHNICAL_SELECT
                            CONNECT_SVDESIGNER = VendorCode.BENTLEY_PRODUCT_ID.SVDESIGNER

                            MigrateLANROREN5HKCURegistry()
                        End If

                    End If
                End If
                Catch ex As Exception
                    ''continue with the remaining setup
                End Try

                ''clean up invalid registry entries from old versions
                FixInvalidRegistryKeys()

            Catch ex As Exception

            End Try
        End Sub



        Public Sub EnsureBaseFoldersExist()
            Try
                ''make sure the aps app folder is present
                ''instantiate directory if it doesn't exist.
                ''syntax is same for files
                If Not System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Me.ProjectDatabaseName)) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(Me.ProjectDatabaseName))
                End If
                If Not System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\" + SYMENIABaseClass.SYMENIAGlobalConfig.MODEL_BASE_FOLDER) Then
                    System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\" + SYMENIABaseClass.SYMENIAGlobalConfig.MODEL_BASE_FOLDER)
                End If

            Catch ex As Exception
                ''do nothing--this is an optimistic load only.
            End Try
        End Sub

        Private Sub CreateDefaultProjectFolders()
            If Not System.IO.Directory.Exists(strProjectFilePath) Then
                System.IO.Directory.CreateDirectory(strProjectFilePath)
            End If
            If Not System.IO.Directory.Exists(strProjectFilePath + MY_PROJECT_FOLDER + "\") AndAlso Not System.IO.Directory.Exists(strProjectFilePath + MY_PROJECT_FOLDER_OLD + "\") Then
                System.IO.Directory.CreateDirectory(strProjectFilePath + MY_PROJECT_FOLDER + "\")
            End If
        End Sub

        ''' <summary>
        ''' Update registry keys by replacing MigrateRenleLor6HKCURegistry() function to to individual file renames.
        '''  By default, associated .ini files will be copied alongside the DB_FILENAME database file.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SwitchV6ToV10()
            MigrateRenleLor6HKCURegistry()
            Dim strOldV6Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\" + "RenleLor 6"
            Dim strNewV10Folder As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\" + SYMENIAGlobalConfig.MODEL_BASE_FOLDER
            Dim soildb As String
            If Directory.Exists(strOldV6Folder) AndAlso Not Directory.Exists(strNewV10Folder) Then
                Directory.Move(strOldV6Folder, strNewV10Folder)
                File.Move(strNewV10Folder + "\SV6DB.db3", strNewV10Folder + "\" + SYMENIAGlobalConfig.SVSOILS_DB_FILENAME)
                If File.Exists(strNewV10Folder + "\SV6DB.cache") Then File.Move(strNewV10Folder + "\SV6DB.cache", strNewV10Folder + "\" + SYMENIAGlobalConfig.SVSOILS_DB_FILENAME.Replace("db3", "cache"))

                ''get the last-used RenleLor 6 database directory, if any exists.
                Dim destinationDir As String = Path.GetDirectoryName(ReadRegistryKeyProjectDatabaseName())
                ''copy database to existing or default db3 filename.
                For Each foundFile As String In Directory.EnumerateFiles(Path.GetDirectoryName(destinationDir),
                      "RenleLor6.db3", SearchOption.AllDirectories)

                    File.Copy(foundFile, destinationDir + "\" + SYMENIAGlobalConfig.DB_FILENAME)

                    'copy ini file of v6 to new db3 database filename (DB_FILENAME)
                    If File.Exists(foundFile.Replace("6.db3", "6.ini")) Then
                        File.Copy(foundFile.Replace("6.db3", "6.ini"), destinationDir + "\" + SYMENIAGlobalConfig.DB_FILENAME.Replace(".db3", ".ini"))
                    End If
                    If File.Exists(foundFile.Replace("6.db3", "6Cloud.ini")) Then
                        File.Copy(foundFile.Replace("6.db3", "6Cloud.ini"), destinationDir + "\" + SYMENIAGlobalConfig.DB_FILENAME.Replace(".db3", "Cloud.ini"))
                    End If
                Next
            End If

            ''handle legacy case of LanroRen5 database filename where the path persists in registry, but not the file.
            If Directory.Exists(strNewV10Folder) Then
                soildb = Me.SV5DatabaseFileName
                If Not File.Exists(soildb) Then

                    For Each foundFile As String In Directory.EnumerateFiles(Path.GetDirectoryName(soildb), "*DB.db3")

                        ''check the file against known default names in order of priority 
                        If Path.GetFileName(foundFile) = SVSOILS_DB_FILENAME Then
                            ''1: very common filenames (SynchroModelDb.db3, SV6DB.db3, SV10DB.db3, LanroRenDB.db3
                            ''in the ProgramData, OR AppData folder, or My Documents folder
                            Me.SV5DatabaseFileName = foundFile
                        ElseIf soildb.EndsWith(SVSOILS_DB_FILENAME) Then
                            ''1/2 we found the old legacy db3 file name but in a location where the new one (SVSOILS_DB_FILENAME) is expected
                            ''rename it.
                            File.Move(foundFile, soildb)
                            If File.Exists(foundFile.Replace(".db3", ".cache")) Then File.Move(foundFile.Replace(".db3", ".cache"), soildb.Replace(".db3", ".cache"))
                            Exit For

                        Else
                            ''make it get used instead and rename the found file to the DB_FILENAME constant.
                            Dim destpath As String = Path.Combine(Path.GetDirectoryName(soildb),
                                                                  SVSOILS_DB_FILENAME)
                            File.Move(foundFile, destpath)
                            ''also move the cache and ini files with them
                            If File.Exists(foundFile.Replace(".db3", ".cache")) Then File.Move(foundFile.Replace(".db3", ".cache"), destpath.Replace(".db3", ".cache"))

                            Me.SV5DatabaseFileName = destpath
                            Exit For
                        End If

                    Next

                End If
            End If

        End Sub

#End Region


    End Class

End Namespace
