' Holds process-wide Shared settings for a family of modeling applications: title constants, file
' extensions and the dialog filters built from them, language codes, online addresses, the
' application and solver enums, FlexPDE solver queries, and the rules that decide which solver and
' system type each application may use. The shared SoftwareID names the application the process is
' running as. SoftwareName, IsFrontEnd, IsBackEnd, IsLanroRen and GetApplicationList read it, and
' GetSoftwareName and GetBrandedSoftwareName swap it briefly to name another id.
' ReadFlexPDEVersionFromFile caches the first "FlexPDE" line of the solver's debug file, and the
' authorization, version, bitness and trial functions all parse that cached line, so it should run
' before them. System validation runs IsSolverValid, then IsSolverValidForSystem, then a
' per-module table, and GetSystemTypeList asks that chain once per system type.
Option Explicit On
Option Strict On
Option Compare Binary
Imports System.IO
Imports System.Text.RegularExpressions
<Assembly: Reflection.AssemblyFileVersion("21.1.0.0")>


Public Class GlobalSettings
    'Main software title.
    Public Const RENLELOR As String = "PRINOTEC LE"
    Public Const PRINOTEC2DLE As String = "PRINOTEC 2D LE"
    Public Const PRINOTEC3DLE As String = "PRINOTEC 3D LE"
    Public Const SVAIR As String = "SVAIR"
    Public Const SVCHEM As String = "SVCHEM"
    Public Const SVDESIGNER As String = "PRINOTEC Designer"
    Public Const SVENVIRO As String = "SVENVIRO"
    Public Const SVFLUX As String = "Groundwater"
    Public Const SVHEAT As String = "SVHEAT"
    Public Const SVSEISMIC As String = "Dynamics"
    Public Const EVNERA As String = "Slope Stability"
    Public Const SVSOILS As String = "RenleLor Soils"
    Public Const SVSOLID As String = "Stress"

    ''' <summary>
    ''' ApplicationHelpCHMFile starts the help file name with this, followed by the major version
    ''' and "Help.chm".
    ''' </summary>
    Public Const EXECUTABLESVDESIGNER As String = "PRINOTECDesigner"
    Public Const EXECUTABLERENLELOR As String = "PLAXISLE"
    Public Const RESULTS As String = "Output"
    Public Const SOFTWARE_BRANDING As String = "CONNECT Edition"

    ''' <summary>
    ''' Nothing until startup code assigns it, since it has no initializer. GetStandardFormFontSize
    ''' tests for Nothing, ApplicationHelpCHMFile catches the failure, and IsFlexPDE_64Bit and
    ''' GetFlexPDETrialRemaining read it inside a Try and fall back to False and -1.
    ''' IsFlexPDEAuthorized and its 1D/2D/3D variants, GetFlexPDEVersion,
    ''' ReadFlexPDEVersionFromFile, RunFlexPDETestFile and both FlexPDE ini methods read it outside
    ''' any Try, so they throw while it is unset.
    ''' </summary>
    Public Shared SYMENIA_Config As SYMENIABaseClass.SYMENIAGlobalConfig
    ''' <summary>
    ''' Created once, when the class is first used. ApplicationHelpCHMFile uses it to translate the
    ''' title of its error dialog.
    ''' </summary>
    Public Shared Language As New SYMENIAUtilities.Language
    ''' <summary>
    ''' Select Case compares these codes with SYMENIA_Config.UserLanguage. Option Compare Binary
    ''' makes that comparison case-sensitive, so "zh-cn" would not match LANGUAGE_ZH_CN and would
    ''' get the help file without a language folder.
    ''' </summary>
    Public Const LANGUAGE_EN_US As String = "en-US"
    Public Const LANGUAGE_ES_ES As String = "es-ES"
    Public Const LANGUAGE_FR_FR As String = "fr-FR"
    Public Const LANGUAGE_JA_JP As String = "ja-JP"
    Public Const LANGUAGE_PT_PT As String = "pt-PT"
    Public Const LANGUAGE_RU_RU As String = "ru-RU"
    Public Const LANGUAGE_ZH_CN As String = "zh-CN"

    Public Shared errCode As Integer  'can be used to show error. just declared as Static instance for a song 27-08-2018
    ''' <summary>
    ''' Built once from Application.StartupPath when the class initializes. DBConnectionString
    ''' passes it as the OLE DB system (workgroup) database for every connection string it builds.
    ''' </summary>
    Private Shared allDBGroupFilePathAndName As String = Application.StartupPath + "\db\SV200SYSTEM.mdw"
    ''' <summary>
    ''' DBConnectionString puts this user id and the password field below into every string it
    ''' returns. SQLitePassword also returns the password field, so changing it changes the password
    ''' for both database kinds at once.
    ''' </summary>
    Private Shared theUseID As String = "<DB_USER_ID>"
    Private Shared thePassword As String = "<DB_PASSWORD>"   'we are working on a 12.0 version database
    ''' <summary>
    ''' Backing field of IsSQLiteDatabaseFileEncrypted. It starts False and changes only through
    ''' that property's setter.
    ''' </summary>
    Private Shared sqliteEncripyted As Boolean = False '2022-04-07 13:15 Added for temp release

#Region "File Extension Types"
    ''' <summary>
    ''' Extensions are stored in lower case and without the dot, and every filter below adds the
    ''' "*." itself. The filters are built from these fields, so changing one here changes each
    ''' filter that uses it.
    ''' </summary>
    Public Shared FILEEXT_3DS As String = "3ds"
    Public Shared FILEEXT_ASC As String = "asc"
    Public Shared FILEEXT_AVI As String = "avi"
    Public Shared FILEEXT_BMP As String = "bmp"
    Public Shared FILEEXT_CLW As String = "clw"
    Public Shared FILEEXT_CSV As String = "csv"
    Public Shared FILEEXT_DAT As String = "dat"
    Public Shared FILEEXT_DEM As String = "dem"
    Public Shared FILEEXT_DTM As String = "dtm"
    Public Shared FILEEXT_DXF As String = "dxf"
    Public Shared FILEEXT_EMF As String = "emf"
    Public Shared FILEEXT_EPS As String = "eps"
    Public Shared FILEEXT_FPN As String = "fpn"
    Public Shared FILEEXT_GIF As String = "gif"
    Public Shared FILEEXT_GRD As String = "grd"
    Public Shared FILEEXT_GSZ As String = "gsz"
    Public Shared FILEEXT_IGES As String = "iges"
    Public Shared FILEEXT_JPEG As String = "jpeg"
    Public Shared FILEEXT_JPG As String = "jpg"
    Public Shared FILEEXT_NODE As String = "node"
    Public Shared FILEEXT_OBJ As String = "obj"
    Public Shared FILEEXT_PDF As String = "pdf"
    Public Shared FILEEXT_PNG As String = "png"
    Public Shared FILEEXT_POLY As String = "poly"
    Public Shared FILEEXT_RAR As String = "rar"
    Public Shared FILEEXT_SHP As String = "shp"
    Public Shared FILEEXT_SLI As String = "sli"
    Public Shared FILEEXT_SLIM As String = "slim"
    Public Shared FILEEXT_SMESH As String = "smesh"
    Public Shared FILEEXT_STL As String = "stl"
    Public Shared FILEEXT_SVA As String = "sva"
    Public Shared FILEEXT_SVAS As String = "svas"
    Public Shared FILEEXT_SVM As String = "svm"
    Public Shared FILEEXT_SVMP As String = "svmp"
    Public Shared FILEEXT_SVP As String = "svp"
    Public Shared FILEEXT_SYMENIA As String = "symenia"
    Public Shared FILEEXT_SVT As String = "svt"
    Public Shared FILEEXT_SVTP As String = "svtp"
    Public Shared FILEEXT_SVPL As String = "svpl"
    Public Shared FILEEXT_TBD As String = "tbd"
    Public Shared FILEEXT_TBI As String = "tbi"
    Public Shared FILEEXT_TBL As String = "tbl"
    Public Shared FILEEXT_TIF As String = "tif"
    Public Shared FILEEXT_TIFF As String = "tiff"
    Public Shared FILEEXT_TXT As String = "txt"
    Public Shared FILEEXT_XLS As String = "xls"
    Public Shared FILEEXT_XLSX As String = "xlsx"
    Public Shared FILEEXT_XML As String = "xml"
    Public Shared FILEEXT_XYZ As String = "xyz"
    Public Shared FILEEXT_ZIP As String = "zip"
#End Region

#Region "File Extension Filters"
    ''' <summary>
    ''' Each filter is the text the dialog shows, a "|", then the match patterns separated by ";",
    ''' as the .NET FileDialog.Filter property expects. Shared field initializers run top to bottom,
    ''' so the FILEEXT fields must stay declared above these. If they were moved below, they would
    ''' still be Nothing here, "+" would join them as empty text, and the patterns would shrink to
    ''' "*.".
    ''' </summary>
    Public Shared FILTER_3D_STUDIO As String = "3D Studio File (*." + FILEEXT_3DS + ")|*." + FILEEXT_3DS
    Public Shared FILTER_ACUMESH_DAT As String = "Results DAT File (*." + FILEEXT_DAT + ")|*." + FILEEXT_DAT
    Public Shared FILTER_ACUMESH_MODEL As String = "Results Model File (*." + FILEEXT_SVA + ")|*." + FILEEXT_SVA
    ''' <summary>
    ''' One dialog can offer several filters only if these description-and-pattern pairs are joined
    ''' with a further "|", because each constant holds exactly one pair.
    ''' </summary>
    Public Shared FILTER_ALL_FILES As String = "All Files (*.*)|*.*"
    ''' <summary>
    ''' The shown text and the pattern half list the same eight extensions. A new type has to go
    ''' into both halves, or the text and the files matched will differ.
    ''' </summary>
    Public Shared FILTER_ALL_IMPORT_FILES As String = "All Files (*." + FILEEXT_SVM + ";*." + FILEEXT_SVP + ";*." + FILEEXT_ZIP + ";*." + FILEEXT_RAR + ";*." + FILEEXT_CLW + ";*." + FILEEXT_SLI + ";*." + FILEEXT_SLIM + ";*." + FILEEXT_GSZ + ")|*." + FILEEXT_SVM + ";*." + FILEEXT_SVP + ";*." + FILEEXT_ZIP + ";*." + FILEEXT_RAR + ";*." + FILEEXT_CLW + ";*." + FILEEXT_SLI + ";*." + FILEEXT_SLIM + ";*." + FILEEXT_GSZ
    Public Shared FILTER_ALL_SVMODEL_FILES As String = "All Files (*." + FILEEXT_SVM + ";*." + FILEEXT_SVP + ";*." + FILEEXT_ZIP + ")|*." + FILEEXT_SVM + ";*." + FILEEXT_SVP + ";*." + FILEEXT_ZIP
    Public Shared FILTER_ALL_SVMODEL_TYPES As String = "All PRINOTEC LE Model Types (*." + FILEEXT_SVM + ";*." + FILEEXT_SVP + ")|*." + FILEEXT_SVM + ";*." + FILEEXT_SVP
    Public Shared FILTER_AUTOCAD_DXF As String = "AutoCAD DXF File (*." + FILEEXT_DXF + ")|*." + FILEEXT_DXF
    Public Shared FILTER_AVI As String = "AVI Files (*." + FILEEXT_AVI + ")|*." + FILEEXT_AVI
    Public Shared FILTER_BITMAP As String = "Bitmap (*." + FILEEXT_BMP + ")|*." + FILEEXT_BMP
    Public Shared FILTER_BOREHOLE_CSV As String = "Borehole CSV (*." + FILEEXT_CSV + ")|*." + FILEEXT_CSV
    Public Shared FILTER_CLARA_W As String = "CLARA-W (*." + FILEEXT_CLW + ")|*." + FILEEXT_CLW
    ''' <summary>
    ''' The shown text separates the extensions with commas, but the pattern half must use
    ''' semicolons. Only the half after "|" decides which files match.
    ''' </summary>
    Public Shared FILTER_CSV As String = "Comma Separated Values (*." + FILEEXT_CSV + ",*." + FILEEXT_TXT + ",*." + FILEEXT_XYZ + ")|*." + FILEEXT_CSV + ";*." + FILEEXT_TXT + ";*." + FILEEXT_XYZ
    Public Shared FILTER_DEM As String = "DEM File (USGS) (*." + FILEEXT_DEM + ")|*." + FILEEXT_DEM
    Public Shared FILTER_DTM As String = "DTM File (Surpac) (*." + FILEEXT_DTM + ")|*." + FILEEXT_DTM
    Public Shared FILTER_EMF As String = "Enhanced Metafile (*." + FILEEXT_EMF + ")|*." + FILEEXT_EMF
    Public Shared FILTER_EPS As String = "Encapsulated PostScript (*." + FILEEXT_EPS + ")|*." + FILEEXT_EPS
    ''' <summary>
    ''' The dat extension also appears in FILTER_ACUMESH_DAT, so both filters match the same .dat
    ''' files and the extension alone does not tell the formats apart.
    ''' </summary>
    Public Shared FILTER_ESRI_GRID As String = "Grid File (ESRI) (*." + FILEEXT_ASC + ",*." + FILEEXT_DAT + ",*." + FILEEXT_GRD + ")|*." + FILEEXT_ASC + ";*." + FILEEXT_DAT + ";*." + FILEEXT_GRD
    Public Shared FILTER_ESRI_SHP As String = "Shape file (ESRI) (*." + FILEEXT_SHP + ")|*." + FILEEXT_SHP
    Public Shared FILTER_FPN As String = "MIDAS GTS Neutral File (*." + FILEEXT_FPN + ")|*." + FILEEXT_FPN
    Public Shared FILTER_GIF As String = "GIF (*." + FILEEXT_GIF + ")|*." + FILEEXT_GIF
    ''' <summary>
    ''' This filter, FILTER_KSJ and FILTER_LAND_XML all match .xml, so a chosen .xml file can hold
    ''' any of these formats.
    ''' </summary>
    Public Shared FILTER_GSZ As String = "GeoStudio (*." + FILEEXT_XML + ",*." + FILEEXT_GSZ + ")|*." + FILEEXT_XML + ";*." + FILEEXT_GSZ
    Public Shared FILTER_IGES As String = "IGES (*." + FILEEXT_IGES + ")|*." + FILEEXT_IGES
    Public Shared FILTER_JPEG As String = "JPEG (*." + FILEEXT_JPEG + ",*." + FILEEXT_JPG + ")|*." + FILEEXT_JPEG + ";*." + FILEEXT_JPG
    Public Shared FILTER_KSJ As String = "JPGIS(GML) (*." + FILEEXT_XML + ")|*." + FILEEXT_XML
    Public Shared FILTER_LAND_XML As String = "LandXML (*." + FILEEXT_XML + ")|*." + FILEEXT_XML
    Public Shared FILTER_LIGHTWAVE_OBJ As String = "Wavefront OBJ (*." + FILEEXT_OBJ + ")|*." + FILEEXT_OBJ
    Public Shared FILTER_MICROSOFT_EXCEL As String = "Microsoft Excel File (*." + FILEEXT_XLS + ",*." + FILEEXT_XLSX + ")|*." + FILEEXT_XLS + ";*." + FILEEXT_XLSX
    Public Shared FILTER_POLY As String = "Polygon (*." + FILEEXT_POLY + ")|*." + FILEEXT_POLY
    Public Shared FILTER_PNG As String = "Portable Network Graphics (*." + FILEEXT_PNG + ")|*." + FILEEXT_PNG
    Public Shared FILTER_PDF As String = "Adobe PDF (*." + FILEEXT_PDF + ")|*." + FILEEXT_PDF
    Public Shared FILTER_RAR_ARCHIVE As String = "RAR Archives (*." + FILEEXT_RAR + ")|*." + FILEEXT_RAR
    Public Shared FILTER_SLI As String = "Slide File (*." + FILEEXT_SLI + ")|*." + FILEEXT_SLI
    Public Shared FILTER_SLI_ARCHIVE As String = "Slide Archive (*." + FILEEXT_SLIM + ")|*." + FILEEXT_SLIM
    Public Shared FILTER_STL As String = "Stereolithography (*." + FILEEXT_STL + ")|*." + FILEEXT_STL
    Public Shared FILTER_TALTETRO_MODEL As String = "TALTETRO File (*." + FILEEXT_SVPL + ")|*." + FILEEXT_SVPL
    Public Shared FILTER_SVSOILS_MATERIAL As String = "RenleLor Soils Material File (*." + FILEEXT_SYMENIA + ")|*." + FILEEXT_SYMENIA
    Public Shared FILTER_LANROREN_PROTO_MODEL As String = "PRINOTEC LE Model File (*." + FILEEXT_SVMP + ")|*." + FILEEXT_SVMP
    ''' <summary>
    ''' Gives "PRINOTEC LE Model File (*.svm,*.svmp)|*.svm;*.svmp".
    ''' </summary>
    Public Shared FILTER_LANROREN_MODEL_AND_PROTO As String = String.Format("{0} Model File (*.{1},*.{2})|*.{3};*.{4}", RENLELOR, FILEEXT_SVM, FILEEXT_SVMP, FILEEXT_SVM, FILEEXT_SVMP)
    Public Shared FILTER_LANROREN_MODEL As String = "PRINOTEC LE Model File (*." + FILEEXT_SVM + ")|*." + FILEEXT_SVM
    Public Shared FILTER_LANROREN_RESULTS As String = "PRINOTEC LE Results File (*." + FILEEXT_SVA + ")|*." + FILEEXT_SVA
    Public Shared FILTER_LANROREN_PROJECT As String = "Conceptual Model File (*." + FILEEXT_SVP + ")|*." + FILEEXT_SVP
    Public Shared FILTER_LANROREN_TEMPLATE As String = "PRINOTEC LE Template (*." + FILEEXT_SVT + ")|*." + FILEEXT_SVT
    Public Shared FILTER_TAILINGS_PROJECT As String = "Tailings Planner File (*." + FILEEXT_SVTP + ")|*." + FILEEXT_SVTP
    Public Shared FILTER_TABLE_FILE As String = "Table File (*." + FILEEXT_TBL + ",*." + FILEEXT_TBI + ",*." + FILEEXT_TBD + ")|*." + FILEEXT_TBL + ";*." + FILEEXT_TBI + ";*." + FILEEXT_TBD
    Public Shared FILTER_TEXT As String = "Text file (*." + FILEEXT_TXT + ")|*." + FILEEXT_TXT
    Public Shared FILTER_TIFF As String = "TIFF (*." + FILEEXT_TIF + ",*." + FILEEXT_TIFF + ")|*." + FILEEXT_TIF + ";*." + FILEEXT_TIFF
    Public Shared FILTER_VOLUME_MESH As String = "Volume Mesh (*." + FILEEXT_NODE + ",*." + FILEEXT_SMESH + ")|*." + FILEEXT_NODE + ";*." + FILEEXT_SMESH
    Public Shared FILTER_ZIP_ARCHIVE As String = "ZIP Archives (*." + FILEEXT_ZIP + ")|*." + FILEEXT_ZIP

#End Region

#Region "License Manager"
    ' FlexPDE Global values
    Private Shared FlexPDEVersionString As String = "Unknown version of FlexPDE"
    ''' <summary>
    ''' Bare file name. RunFlexPDETestFile looks for it in the folder of the running executable and
    ''' copies it to the temp folder before running the solver on the copy.
    ''' </summary>
    Private Shared FlexPDETestFile As String = "test-license.pde"

#End Region

    Public Shared strInitWaterNode As String = "InitWaterNode.txt"
    Public Shared strDeformedStaticPZ As String = "DeformedStaticPZ.txt"
    Public Shared strResultsTXTLastWrite As String = "ResultsTXTLastWrite.txt"

    Public Shared defaultThumbnailFilename As String = "thumbnail.png"
    Public Shared defaultThumbnailWidth As Integer = 240
    Public Shared defaultThumbnailHeight As Integer = 130

#Region "Manual URL"
    Public Shared renlelorv10UserManualURL As String = "https://www.vendor.example/manuals/v10/User_Manual.html"
#End Region

#Region "Products URL"
    Public Shared productsGESuiteURL As String = "https://www.vendor.example/products/lanroren-ge"
    Public Shared productsGTSuiteURL As String = "https://www.vendor.example/products/lanroren-gt"
    Public Shared productsWRSuiteURL As String = "https://www.vendor.example/products/lanroren-wr"
#End Region

#Region "Resources URL"
    Public Shared shortcourseURL As String = "https://www.vendor.example/resources/training-events/short-courses"
    Public Shared webinarURL As String = "https://www.vendor.example/resources/training-events/webinars"
    Public Shared researchURL As String = "https://www.vendor.example/resources/research"
    Public Shared trainingVideosURL As String = "https://www.vendor.example/resources/learning/videos"
#End Region

    ''' <summary>
    ''' Member values are explicit and have gaps, so reordering the members keeps their numbers.
    ''' GetSoftwareID returns NULL for an unknown name. SVSTRESS and both EVNERA_PLUS members have
    ''' no case in SoftwareName, so their title is empty.
    ''' </summary>
    <Serializable()>
    Public Enum SYMENIA_SOFTWARE
        [NULL] = -1
        ACUMESH = 0
        SVFLUX = 1
        CHEMFLUX = 2
        SVSOLID = 3
        SVHEAT = 4
        SVAIRFLOW = 9
        ACUMESH_BACKEND = 11
        LANROREN = 12
        EVNERA = 13
        RENLELOR = 15 ' LANROREN 5.0 UI
        SVDESIGNER = 16
        SVVOLMASSCALC = 17
        SVMANAGER = 18
        TAILINGSPLANNER = 19
        SVSOLVERCONTROLLER = 20
        SVSEISMIC = 21
        TALTETRO = 22
        SVSTRESS = 23
        EVNERA_PLUS_SVFLUX = 24
        EVNERA_PLUS_SVSTRESS = 25
    End Enum

    ''' <summary>
    ''' GetModuleSuiteName leaves out the acronym for NONE. Only FlexPDE, GP, FEHM and SEISMIC get
    ''' past IsSolverValidForSystem, and every other member, NONE included, fails that gate.
    ''' </summary>
    <Serializable()>
    Public Enum SOLVER
        NONE = -1
        FlexPDE = 0
        GP = 1
        FEHM = 2
        SEISMIC = 3
        FEMWATER = 4
        PRINOTEC = 7
        FEFLOW = 8
        FE = 9
        SVHEAT = 10
        SVHEATNL = 11
        MESH2D = 12
        SVSOLVER = 13
        OM = 14
        SVFEA = 15
        GEOTECHNICAL = 16
    End Enum

    ''' <summary>
    ''' The unit system numbers of GeneralDEF.UNIT_TYPE (METRIC = 1, IMPERIAL = 2).
    ''' </summary>
    <Serializable()>
    Public Enum UNITS_SYSTEM
        SI = 1
        USCS = 2
    End Enum

    Public Shared EnableLanguageLocalization As Boolean = False
    ''' <summary>
    ''' Holds the seven codes, with en-US first. ApplicationHelpCHMFile gives the other six their
    ''' own help subfolder named after the code, and en-US uses the Help folder itself.
    ''' </summary>
    Public Shared SYMENIALanguages As String() = New String() {
        LANGUAGE_EN_US,
        LANGUAGE_ZH_CN,
        LANGUAGE_RU_RU,
        LANGUAGE_JA_JP,
        LANGUAGE_FR_FR,
        LANGUAGE_ES_ES,
        LANGUAGE_PT_PT}


#Region "Online DB"
    ''' <summary>
    ''' Created once at class initialization and shared by the whole process.
    ''' </summary>
    Public Shared OnlineDBUser As New SYMENIAOnlineDB.OneDBUser
    Public Shared OnlineDBhomeURL As String = "http://www.vendor.example/svcloud5ex/"
    Public Shared infoWindowURL As String = "http://www.vendor.example/svo5/infowindow/"
    ''' <summary>
    ''' Built from OnlineDBhomeURL when the class initializes, so that field must stay declared
    ''' above this one. A later change to OnlineDBhomeURL does not change this value.
    ''' </summary>
    Public Shared ServerTimeURL As String = OnlineDBhomeURL & "time.php"
    ''' <summary>
    ''' The URL-lookup service that Miscelllaneous.OpenBUDDIURL asks for the product links.
    ''' </summary>
    Public Shared BUDDIServiceURL As String = "https://buddi.example/WebService/GetUrl"
#End Region

#Region "Global Flags"
    '20221107 Add limit threads flag and implement it in the solver controller with user caution message
    <Xml.Serialization.XmlIgnore()> Public Shared LimitThreads As Boolean = False
    <Xml.Serialization.XmlIgnore()> Public Shared ScreenshotMode As Boolean = False
#End Region
#Region "Software software version"

    Public Shared ReadOnly Property SoftwareVersion() As String
        Get
            Return Application.ProductVersion.TrimStart("0"c)
        End Get
    End Property

    Public Shared ReadOnly Property SoftwareVersionMajor() As String
        Get
            Return (Application.ProductVersion.Substring(0, Application.ProductVersion.IndexOf("."c)).TrimStart("0"c))
        End Get
    End Property

    Public Shared ReadOnly Property SoftwareVersionMajorAndUpdate() As String
        Get
            Dim iIndex As Integer = Application.ProductVersion.IndexOf("."c)
            Return Application.ProductVersion.Substring(0, Application.ProductVersion.IndexOf("."c, iIndex + 1)).TrimStart("0"c)
        End Get
    End Property

    Public Shared ReadOnly Property SoftwareVersionUpdate() As String
        Get
            Dim iIndex As Integer = Application.ProductVersion.IndexOf("."c)
            Return Application.ProductVersion.Substring(iIndex + 1, Application.ProductVersion.IndexOf("."c, iIndex + 1) - iIndex - 1).TrimStart("0"c)
        End Get
    End Property

    Public Shared ReadOnly Property SoftwareBrandingAndVersion() As String
        Get
            Return SOFTWARE_BRANDING + " v" + SoftwareVersion
        End Get
    End Property

    Public Shared Function GetSoftwareVersionCode(ByVal version As String) As Integer
        ' Only upper-case X is replaced, so in this branch "21.1.x" or any other letter makes CInt
        ' throw.
        If version.Length = 6 AndAlso version.Split("."c).Length = 3 Then
            Return CInt(version.Replace(".", "").Replace("X", "9"))
        Else
            Dim parts As String() = version.Split("."c)
            Dim iVersionCode As Integer = 0
            ' CInt throws on a major or minor part that is not a number. Only the third part goes
            ' through TryParse and is skipped when it does not parse, so "21.1.beta" gives 210100.
            If parts.Length > 0 Then
                iVersionCode += CInt(parts(0)) * 10000
            End If
            If parts.Length > 1 Then
                iVersionCode += CInt(parts(1)) * 100
            End If
            If parts.Length > 2 Then
                Dim iVerSub As Integer = 0
                If Integer.TryParse(parts(2), iVerSub) Then iVersionCode += iVerSub
            End If
            Return iVersionCode
        End If
    End Function

    ''' <summary>
    ''' Enum names and title constants do not line up. LANROREN gives the RENLELOR title "PRINOTEC
    ''' LE", and RENLELOR gives the SVSOILS title "RenleLor Soils". Both ACUMESH ids give "Output".
    ''' </summary>
    Public Shared ReadOnly Property SoftwareName() As String
        Get
            ' Reads the shared SoftwareID, so the answer changes whenever that property is set.
            ' GetSoftwareName relies on this to name ids other than the current one.
            Select Case SoftwareID
                Case SYMENIA_SOFTWARE.ACUMESH,
                    SYMENIA_SOFTWARE.ACUMESH_BACKEND
                    Return RESULTS
                Case SYMENIA_SOFTWARE.SVFLUX : Return SVFLUX
                Case SYMENIA_SOFTWARE.CHEMFLUX : Return SVCHEM
                Case SYMENIA_SOFTWARE.SVSOLID : Return SVSOLID
                Case SYMENIA_SOFTWARE.SVHEAT : Return SVHEAT
                Case SYMENIA_SOFTWARE.SVAIRFLOW : Return SVAIR
                Case SYMENIA_SOFTWARE.EVNERA : Return EVNERA
                Case SYMENIA_SOFTWARE.LANROREN : Return RENLELOR
                Case SYMENIA_SOFTWARE.RENLELOR : Return SVSOILS
                Case SYMENIA_SOFTWARE.SVDESIGNER : Return SVDESIGNER
                Case SYMENIA_SOFTWARE.SVVOLMASSCALC : Return "Geotechnical Volume-Mass Calculator"
                Case SYMENIA_SOFTWARE.SVMANAGER : Return "SVMANAGER"
                Case SYMENIA_SOFTWARE.TAILINGSPLANNER : Return "TAILINGSPLANNER"
                Case SYMENIA_SOFTWARE.SVSEISMIC : Return SVSEISMIC
                Case SYMENIA_SOFTWARE.SVSOLVERCONTROLLER : Return "PLAXISLEController"
                Case SYMENIA_SOFTWARE.TALTETRO : Return "TALTETRO"
            End Select

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The parameter only chooses among the three branded cases. For any other sID the result is
    ''' SoftwareName, the title of the current SoftwareID rather than of sID, which is why
    ''' GetBrandedSoftwareName sets SoftwareID to the wanted id first. The three branded cases all
    ''' build on the title GetSoftwareName gives for LANROREN, which is the RENLELOR constant.
    ''' </summary>
    Public Shared ReadOnly Property BrandedSoftwareName(ByVal sID As SYMENIA_SOFTWARE) As String
        Get
            Select Case sID
                Case SYMENIA_SOFTWARE.LANROREN : Return GetSoftwareName(SYMENIA_SOFTWARE.LANROREN) + " CONNECT Edition"
                Case SYMENIA_SOFTWARE.SVMANAGER : Return GetSoftwareName(SYMENIA_SOFTWARE.LANROREN) + " Manager"
                Case SYMENIA_SOFTWARE.SVSOLVERCONTROLLER : Return GetSoftwareName(SYMENIA_SOFTWARE.LANROREN) + " Solver Controller"
            End Select
            Return SoftwareName
        End Get
    End Property

    ''' <summary>
    ''' Keys are lower-case internal names, not the titles from SoftwareName, so "Groundwater" gives
    ''' NULL. "renlelor" maps to LANROREN and "svsoils" maps to RENLELOR. A null name throws on
    ''' ToLower.
    ''' </summary>
    Public Shared Function GetSoftwareID(strName As String) As SYMENIA_SOFTWARE
        ' ToLower makes the match case-insensitive, so "SVFlux" and "svflux" both give SVFLUX.
        ' Nothing is trimmed, so " svflux" with a leading space gives NULL.
        Select Case strName.ToLower()
            Case "acumesh" : Return SYMENIA_SOFTWARE.ACUMESH
            Case "svflux" : Return SYMENIA_SOFTWARE.SVFLUX
            Case "svchem", "chemflux" : Return SYMENIA_SOFTWARE.CHEMFLUX
            Case "svsolid" : Return SYMENIA_SOFTWARE.SVSOLID
            Case "svheat" : Return SYMENIA_SOFTWARE.SVHEAT
            Case "svair", "svairflow" : Return SYMENIA_SOFTWARE.SVAIRFLOW
            Case "evnera" : Return SYMENIA_SOFTWARE.EVNERA
            Case "lanroren", "lanroren 5", "renlelor", "renlelor connect edition" : Return SYMENIA_SOFTWARE.LANROREN
            Case "svsoils" : Return SYMENIA_SOFTWARE.RENLELOR
            Case "svdesigner" : Return SYMENIA_SOFTWARE.SVDESIGNER
            Case "geotechnical volume-mass calculator" : Return SYMENIA_SOFTWARE.SVVOLMASSCALC
            Case "svmanager" : Return SYMENIA_SOFTWARE.SVMANAGER
            Case "tailingsplanner" : Return SYMENIA_SOFTWARE.TAILINGSPLANNER
            Case "evnera - seismic", "evnera - svseismic" : Return SYMENIA_SOFTWARE.SVSEISMIC
            Case "taltetro" : Return SYMENIA_SOFTWARE.TALTETRO
        End Select
        Return SYMENIA_SOFTWARE.NULL
    End Function

    ''' <summary>
    ''' A plain wrapper over the private CURRENT_SOFTWARE field. Setting it changes SoftwareName and
    ''' the IsFrontEnd, IsBackEnd and IsLanroRen answers. It also decides whether
    ''' GetApplicationList, GetCompleteApplicationList and CompleteApplicationListContains include
    ''' the Designer entry.
    ''' </summary>
    Public Shared Property SoftwareID() As SYMENIA_SOFTWARE
        Get
            Return CURRENT_SOFTWARE
        End Get
        Set(value As SYMENIA_SOFTWARE)
            CURRENT_SOFTWARE = value
        End Set
    End Property

    ''' <summary>
    ''' Maps SYMENIA_Config.MenuSize to a font size, testing from the top: 12 or more gives 10.5, up
    ''' to 5 gives 4.5, up to 7 gives 6, up to 9 gives 8.25, and anything between 9 and 12 gives
    ''' 9.25. So a MenuSize of 8 gives 8.25 and 10 gives 9.25. With no config the size is 8.25. The
    ''' 12 test comes first, so the "&lt;=" bands only ever see values below 12.
    ''' </summary>
    Public Shared Function GetStandardFormFontSize() As Single
        If SYMENIA_Config Is Nothing Then Return 8.25F
        If SYMENIA_Config.MenuSize >= 12.0 Then Return 10.5F
        If SYMENIA_Config.MenuSize <= 5.0 Then Return 4.5F
        If SYMENIA_Config.MenuSize <= 7.0 Then Return 6
        If SYMENIA_Config.MenuSize <= 9.0 Then Return 8.25F
        Return 9.25F
    End Function

    ''' <summary>
    ''' True for exactly seven ids: CHEMFLUX, SVAIRFLOW, SVFLUX, SVHEAT, EVNERA, SVSOLID and
    ''' SVSEISMIC. The default id LANROREN, RENLELOR and SVDESIGNER give False.
    ''' </summary>
    Public Shared ReadOnly Property IsFrontEnd() As Boolean
        Get
            Return SoftwareID = SYMENIA_SOFTWARE.CHEMFLUX OrElse
            SoftwareID = SYMENIA_SOFTWARE.SVAIRFLOW OrElse
            SoftwareID = SYMENIA_SOFTWARE.SVFLUX OrElse
            SoftwareID = SYMENIA_SOFTWARE.SVHEAT OrElse
            SoftwareID = SYMENIA_SOFTWARE.EVNERA OrElse
            SoftwareID = SYMENIA_SOFTWARE.SVSOLID OrElse
            SoftwareID = SYMENIA_SOFTWARE.SVSEISMIC
        End Get
    End Property

    ''' <summary>
    ''' True only for the two ACUMESH ids. An id can be neither a front end nor a back end, LANROREN
    ''' for one.
    ''' </summary>
    Public Shared ReadOnly Property IsBackEnd() As Boolean
        Get
            Return (SoftwareID = SYMENIA_SOFTWARE.ACUMESH OrElse SoftwareID = SYMENIA_SOFTWARE.ACUMESH_BACKEND)
        End Get
    End Property

    ''' <summary>
    ''' Works by exclusion: only SVMANAGER, TAILINGSPLANNER, RENLELOR, SVDESIGNER and TALTETRO give
    ''' False. Every other id gives True, including NULL, ACUMESH and the default LANROREN, so a new
    ''' enum member counts here unless it is added to this list.
    ''' </summary>
    Public Shared ReadOnly Property IsLanroRen() As Boolean
        Get
            Return SoftwareID <> SYMENIA_SOFTWARE.SVMANAGER AndAlso SoftwareID <> SYMENIA_SOFTWARE.TAILINGSPLANNER AndAlso
            SoftwareID <> SYMENIA_SOFTWARE.RENLELOR AndAlso SoftwareID <> SYMENIA_SOFTWARE.SVDESIGNER AndAlso
            SoftwareID <> SYMENIA_SOFTWARE.TALTETRO
        End Get
    End Property

    ''' <summary>
    ''' "All" here means no filter: True only for Nothing or an empty list. Any entry at all makes
    ''' it False, whatever it holds, unlike IsSolverFilterAll, which also checks the entries.
    ''' </summary>
    Public Shared Function IsSoftwareFilterAll(ByVal filter As List(Of SVSFEModels.ApplicationSuite)) As Boolean
        If filter Is Nothing Then Return True
        If filter.Count = 0 Then Return True

        Return False
    End Function
    ''' <summary>
    ''' SoftwareName takes no argument, so this sets the shared SoftwareID to appID, reads the title
    ''' and puts the previous id back. Anything that reads SoftwareID between those two assignments
    ''' sees appID.
    ''' </summary>
    Public Shared Function GetSoftwareName(ByVal appID As SYMENIA_SOFTWARE) As String
        Dim currentSoftwareID As SYMENIA_SOFTWARE = SoftwareID
        SoftwareID = appID
        Dim sName As String = SoftwareName
        SoftwareID = currentSoftwareID
        Return sName
    End Function
    ''' <summary>
    ''' One module gives that module's title. Several modules give "Consolidation" only when SVFLUX
    ''' and SVSOLID are both present, and "" otherwise, and an empty list also gives "". A list that
    ''' is Nothing throws on Count.
    ''' </summary>
    Public Shared Function GetSoftwareName(ByVal aModuleList As List(Of SYMENIA_SOFTWARE)) As String
        Dim sSoftwareName As String = ""
        If aModuleList.Count = 1 Then
            sSoftwareName = GetSoftwareName(aModuleList(0))
        Else
            If aModuleList.Contains(SYMENIA_SOFTWARE.SVFLUX) AndAlso aModuleList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then
                sSoftwareName = "Consolidation"
            End If
        End If
        Return sSoftwareName
    End Function

    ''' <summary>
    ''' Adds a space and the solver's suite acronym unless the solver is NONE. {SVFLUX} with FlexPDE
    ''' gives the SVFLUX title, a space and the SVENVIRO constant, and with FEHM the result ends in
    ''' " WR". GP and every other solver without an acronym still add the space, so {SVFLUX} with GP
    ''' gives the title followed by a trailing space.
    ''' </summary>
    Public Shared Function GetModuleSuiteName(ByVal aModuleList As List(Of SYMENIA_SOFTWARE), ByVal theSolver As SOLVER) As String

        Dim sModuleName = GetSoftwareName(aModuleList)

        If theSolver <> SOLVER.NONE Then
            sModuleName &= " " & SolverSuiteAcronym(theSolver)
        End If
        Return sModuleName
    End Function

    ''' <summary>
    ''' Builds the name the same way for a single id. The name comes from GetSoftwareName(appID), so
    ''' it matches the list version called with a one-element list.
    ''' </summary>
    Public Shared Function GetModuleSuiteName(ByVal appID As SYMENIA_SOFTWARE, ByVal theSolver As SOLVER) As String

        Dim sModuleName = GetSoftwareName(appID)

        If theSolver <> SOLVER.NONE Then
            sModuleName &= " " & SolverSuiteAcronym(theSolver)
        End If
        Return sModuleName
    End Function

    ''' <summary>
    ''' BrandedSoftwareName falls back to the title of the current SoftwareID for ids other than
    ''' LANROREN, SVMANAGER and SVSOLVERCONTROLLER, so the id is swapped in before the call and
    ''' restored after it. For example, EVNERA gives its plain title, while SVMANAGER gives the
    ''' RENLELOR constant plus " Manager".
    ''' </summary>
    Public Shared Function GetBrandedSoftwareName(ByVal appID As SYMENIA_SOFTWARE) As String
        Dim currentSoftwareID As SYMENIA_SOFTWARE = SoftwareID
        SoftwareID = appID
        Dim sName As String = BrandedSoftwareName(SoftwareID)
        SoftwareID = currentSoftwareID
        Return sName
    End Function

    ''' <summary>
    ''' True for SVFLUX, CHEMFLUX, SVHEAT and SVAIRFLOW, the four single modules whose own
    ''' IsSolverValid branches accept FlexPDE as well as, or instead of, another solver. Any other
    ''' id gives False.
    ''' </summary>
    Public Shared Function GetModuleHasChoiceofFEMSolver(ByVal theModule As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
        If Not (theModule = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX OrElse
           theModule = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX OrElse
           theModule = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT OrElse
           theModule = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Until something sets SoftwareID it is LANROREN, which also makes GetApplicationList include
    ''' Designer.
    ''' </summary>
    Private Shared CURRENT_SOFTWARE As SYMENIA_SOFTWARE = SYMENIA_SOFTWARE.LANROREN

#End Region 'end of softwareVersion

#Region "Manual file"
    ''' <summary>
    ''' Builds the path as the startup folder, then "\Help\", then an optional language folder, then
    ''' EXECUTABLERENLELOR, the major version and "Help.chm". With a major version of "21" and
    ''' UserLanguage "fr-FR", the name sits in Help\fr-FR\ and carries 21 between the prefix and
    ''' "Help.chm". The path is returned whether or not the file exists.
    ''' </summary>
    Public Shared ReadOnly Property ApplicationHelpCHMFile() As String
        Get
            Try
                Dim helpFilename As String = EXECUTABLERENLELOR + SoftwareVersionMajor + "Help.chm"

                ' Only the six non-English codes add a folder. en-US and any unrecognized value
                ' leave the file at the root of the Help folder.
                Select Case GlobalSettings.SYMENIA_Config.UserLanguage
                    Case LANGUAGE_ZH_CN
                        helpFilename = "zh-CN\" + helpFilename
                    Case LANGUAGE_RU_RU
                        helpFilename = "ru-RU\" + helpFilename
                    Case LANGUAGE_JA_JP
                        helpFilename = "ja-JP\" + helpFilename
                    Case LANGUAGE_FR_FR
                        helpFilename = "fr-FR\" + helpFilename
                    Case LANGUAGE_ES_ES
                        helpFilename = "es-ES\" + helpFilename
                    Case LANGUAGE_PT_PT
                        helpFilename = "pt-PT\" + helpFilename
                End Select

                Dim helpFilePathAndFilename As String = Application.StartupPath + "\Help\" + helpFilename

                Return helpFilePathAndFilename
            Catch e As Exception
                MessageBox.Show(e.ToString(), Language.Translate("TR_LoadingManual", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' On any failure, e.g. SYMENIA_Config not set or a ProductVersion without a dot, a
                ' dialog is shown and a web address comes back in place of a file path. Callers
                ' must accept either.
                Return "http://www.parent-vendor.example/"
            End Try
        End Get
    End Property

#End Region

#Region "module"
    ''' <summary>
    ''' Joins the ACE 12.0 OLE DB provider, the given database path, the shared workgroup file and
    ''' the shared user id and password into one string. The path is inserted as given, and this
    ''' property neither checks nor opens the file.
    ''' </summary>
    Public Shared ReadOnly Property DBConnectionString(dbPathAndNameInfo As String) As String
        Get
            Return "Provider='Microsoft.ACE.OLEDB.12.0';Data Source=" + dbPathAndNameInfo + ";" + "Jet OLEDB:System Database=" + allDBGroupFilePathAndName + ";User Id=" + theUseID + ";Password=" + thePassword + ""
        End Get
    End Property

    ''' <summary>
    ''' Returns the same shared field that DBConnectionString uses as its password.
    ''' </summary>
    Public Shared ReadOnly Property SQLitePassword As String  ' We will use this method to get the global password of the SQLIte database
        Get
            Return thePassword
        End Get
    End Property

    ''' <summary>
    ''' A plain shared flag, False until something sets it. The value lasts for the whole process,
    ''' so setting it for one database affects every later read.
    ''' </summary>
    Public Shared Property IsSQLiteDatabaseFileEncrypted() As Boolean
        'This method is used to open file dialogs to save and open database files
        Get
            Return sqliteEncripyted
        End Get
        Set(value As Boolean)
            sqliteEncripyted = value
        End Set
    End Property
#End Region

#Region "FlexPDE License Management"
    ''' <summary>
    ''' Depends on the cached line from ReadFlexPDEVersionFromFile. Versions below 6 always pass.
    ''' Otherwise the line must match the pattern and its edition text must contain "Professional".
    ''' Before ReadFlexPDEVersionFromFile runs, the field still holds its initial text, which ends
    ''' with "FlexPDE" and no following space, so the pattern fails and version 6 or later is
    ''' refused.
    ''' </summary>
    Public Shared Function IsFlexPDEAuthorized() As Boolean
        If SYMENIA_Config.FlexPDE_Version < 6 Then Return True 'always return true for FlexPDE 5

        ' Matches "FlexPDE " and then captures in group 1 the longest run of non-digits that still
        ' leaves a space and a digit or dot after it. So "FlexPDE Professional 7.10" gives the
        ' group "Professional", and edition text that contains a digit ends the group just before
        ' that digit.
        Dim reg As New Regex("FlexPDE ([^0-9]*) [0-9\.]+")
        Dim m As Match = reg.Match(FlexPDEVersionString)

        If m.Success AndAlso m.Groups(1).Value.Contains("Professional") Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Runs the same check as IsFlexPDEAuthorized plus a dimension test. For version 6 the line
    ''' must contain " 1D " with a space on each side, and for versions above 6 the Professional
    ''' check alone is enough. Versions below 6 pass outright.
    ''' </summary>
    Public Shared Function IsFlexPDE1DAuthorized() As Boolean
        If SYMENIA_Config.FlexPDE_Version < 6 Then Return True 'always return true for FlexPDE 5

        Dim reg As New Regex("FlexPDE ([^0-9]*) [0-9\.]+")
        Dim m As Match = reg.Match(FlexPDEVersionString)

        If m.Success AndAlso m.Groups(1).Value.Contains("Professional") Then
            If FlexPDEVersionString.Contains(" 1D ") OrElse SYMENIA_Config.FlexPDE_Version > 6 Then 'FlexPDE7 removed dimension output for clarity
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Works like the 1D check but looks for " 2D ". Because spaces are required on both sides,
    ''' "2D" at the very end of the line does not count.
    ''' </summary>
    Public Shared Function IsFlexPDE2DAuthorized() As Boolean
        If SYMENIA_Config.FlexPDE_Version < 6 Then Return True 'always return true for FlexPDE 5

        Dim reg As New Regex("FlexPDE ([^0-9]*) [0-9\.]+")
        Dim m As Match = reg.Match(FlexPDEVersionString)

        If m.Success AndAlso m.Groups(1).Value.Contains("Professional") Then
            If FlexPDEVersionString.Contains(" 2D ") OrElse SYMENIA_Config.FlexPDE_Version > 6 Then 'FlexPDE7 removed dimension output for clarity
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Works like the 1D and 2D checks but looks for " 3D ". The three methods differ only in that
    ''' text.
    ''' </summary>
    Public Shared Function IsFlexPDE3DAuthorized() As Boolean
        If SYMENIA_Config.FlexPDE_Version < 6 Then Return True 'always return true for FlexPDE 5

        Dim reg As New Regex("FlexPDE ([^0-9]*) [0-9\.]+")
        Dim m As Match = reg.Match(FlexPDEVersionString)

        If m.Success AndAlso m.Groups(1).Value.Contains("Professional") Then
            If FlexPDEVersionString.Contains(" 3D ") OrElse SYMENIA_Config.FlexPDE_Version > 6 Then 'FlexPDE7 removed dimension output for clarity
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Starts from the configured major number as text, such as "7", and replaces it with the
    ''' version parsed from the cached line when the pattern matches. Parsing errors are swallowed
    ''' and leave that default, but the config read before the Try is not covered.
    ''' </summary>
    Public Shared Function GetFlexPDEVersion() As String
        ' Group 1 is the first run of digits and dots after the non-digit text, so "FlexPDE
        ' Professional 7.10" gives "7.10".
        Dim reg As New Regex("FlexPDE [^0-9]* ([0-9\.]+)")
        Dim m As Match
        Dim version As String = SYMENIA_Config.FlexPDE_Version.ToString()
        Try
            Select Case SYMENIA_Config.FlexPDE_Version 'NOTE:  FlexPDE 6 uses XX.Y.Z, all other versions use X.Y.Z format
                Case 5
                    m = reg.Match(FlexPDEVersionString)
                    If m.Success Then
                        ' For version 5 the first two characters are kept and the dots are removed
                        ' from the rest, so "5.0.21" becomes "5." plus "021", that is "5.021". A
                        ' group shorter than two characters makes Substring throw, and the
                        ' configured number is returned instead.
                        version = m.Groups(1).Value.Substring(0, 2) + m.Groups(1).Value.Substring(2).Replace(".", "")
                    End If
                Case Else
                    m = reg.Match(FlexPDEVersionString)
                    If m.Success Then
                        version = m.Groups(1).Value
                    End If
            End Select
        Catch ex As Exception

        End Try
        Return version
    End Function

    ''' <summary>
    ''' Version 5 gives False and version 7 gives True without reading the line. Other versions
    ''' parse the suffix after "/W". A missing config is caught and also gives False.
    ''' </summary>
    Public Shared Function IsFlexPDE_64Bit() As Boolean
        ' The suffix is "/W" followed by a 3 or 6 and then a 2 or 4. So "FlexPDE Professional
        ' 6.50/W64" captures "64" and gives True, and "/W32" gives False.
        Dim reg As New Regex("FlexPDE [^0-9]* [0-9\.]+/W([36][24])")
        Dim is64bit As Boolean = False

        Try
            Select Case SYMENIA_Config.FlexPDE_Version 'NOTE:  FlexPDE 6 uses XX.Y.Z, all other versions use X.Y.Z format
                Case 5 'FlexPDE Ver 5 does not have a 32/64 bit string.
                    'Do nothing, 32 bit is assumed.
                Case 7 'FlexPDE Ver 7 only makes 64-bit versions.  Therefore, 64 bit output is implied.  
                    '      To save time, no string exists in the FlexPDE_version output.
                    is64bit = True
                Case Else
                    Dim m As Match = reg.Match(FlexPDEVersionString)
                    If m.Success Then
                        is64bit = (m.Groups(1).Value = "64")
                    End If
            End Select
        Catch ex As Exception

        End Try

        Return is64bit
    End Function

    ''' <summary>
    ''' -1 covers every case where no day count is found: a line that does not match, such as a
    ''' non-trial edition, an empty line, or any exception.
    ''' </summary>
    Public Shared Function GetFlexPDETrialRemaining() As Integer
        ' Version 5 expects "Version" after "Professional", and versions 6 and 7 expect "Trial".
        ' Next come a token without spaces, a space, a digit and D, a space, any single character,
        ' and the day count. So "FlexPDE Professional Trial 6.50 2D (30 days" gives 30.
        Dim reg5 As New Regex("FlexPDE Professional Version [^\s]+ [0-9]D .([0-9]+) day")
        Dim reg6 As New Regex("FlexPDE Professional Trial [^\s]+ [0-9]D .([0-9]+) day")
        Dim reg7 As New Regex("FlexPDE Professional Trial [^\s]+ [0-9]D .([0-9]+) day")
        Dim m As Match
        Dim days As Integer = -1

        Try
            Select Case SYMENIA_Config.FlexPDE_Version 'FlexPDE6/7 uses similar strings FlexPDE version strings. FlexPDE5 uses a different string.
                Case 5
                    m = reg5.Match(FlexPDEVersionString)
                    If m.Success Then
                        days = CInt(m.Groups(1).Value)
                    End If
                Case 7
                    ' In VB string comparison Nothing and "" are equal, so this test skips both an
                    ' unset line and an empty one.
                    If FlexPDEVersionString <> Nothing Then
                        m = reg7.Match(FlexPDEVersionString)
                        If m.Success Then
                            days = CInt(m.Groups(1).Value)
                        End If
                    End If
                Case Else
                    If FlexPDEVersionString <> Nothing Then
                        m = reg6.Match(FlexPDEVersionString)
                        If m.Success Then
                            days = CInt(m.Groups(1).Value)
                        End If
                    End If
            End Select
        Catch ex As Exception

        End Try
        Return days
    End Function

    ''' <summary>
    ''' Returns the cached line. Until ReadFlexPDEVersionFromFile runs it holds the initial "Unknown
    ''' version" text, and after a run that finds no matching line it holds the "Unknown minor
    ''' version" default.
    ''' </summary>
    Public Shared Function GetFlexPDEVersionString() As String
        Return FlexPDEVersionString
    End Function

    ''' <summary>
    ''' Version 7 uses FlexPDE7user\FlexPDE7_debug.txt under the user's Documents folder. Every
    ''' other version, 5 included, uses flexpde6user\flexpde6.dbg there.
    ''' </summary>
    Private Shared Function GetFlexPDEDebugFileName(ByVal intFlexPDEVersion As Integer) As String

        Dim strFlexPDEFile As String = ""
        If intFlexPDEVersion = 7 Then
            strFlexPDEFile = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\FlexPDE7user\FlexPDE7_debug.txt"
        Else
            strFlexPDEFile = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\flexpde6user\flexpde6.dbg"
        End If
        Return strFlexPDEFile
    End Function

    Public Shared Sub ReadFlexPDEVersionFromFile()
        ' SYMENIA_Config is read outside the Try, so it must be set before this is called.
        ' Failures inside the Try are swallowed and leave the default string in place.
        Dim flexPDEversion As Integer = SYMENIA_Config.FlexPDE_Version
        ' The version chooses the debug file, and just below, the cached string is reset to a
        ' default built from the version. For version 7 that default reads "Unknown minor version
        ' of FlexPDE7 (7.xx)". The reset happens before any file work, so a failed read never
        ' leaves a line from an earlier call in place.
        Dim dbgFile As String = GetFlexPDEDebugFileName(flexPDEversion)

        Dim DbgFilecopy As String = ""

        'Default the version string.
        FlexPDEVersionString = "Unknown minor version of FlexPDE" + flexPDEversion.ToString + " (" + flexPDEversion.ToString + ".xx)"
        Dim fs As FileStream = Nothing
        Dim sR As StreamReader = Nothing
        Try
            ' When the debug file is missing, the test model run is meant to make the solver write
            ' it. The second File.Exists check below handles the case where it still does not
            ' appear.
            If Not File.Exists(dbgFile) Then
                'Run a test model to create a FlexPDE debug file.
                RunFlexPDETestFile()
            End If

            If File.Exists(dbgFile) Then
                'Copy the flexpde6.dbg file to a temp location so we can open it to read.
                'This is because we found some cases that the matlab solver solution has been open to read.
                DbgFilecopy = Path.GetTempFileName
                ' Path.GetTempFileName has already created an empty file at that path, so the copy
                ' must be allowed to overwrite.
                File.Copy(dbgFile, DbgFilecopy, True)
                fs = New FileStream(DbgFilecopy, FileMode.Open, FileAccess.Read)
                sR = New StreamReader(fs)
                Dim bFound As Boolean = False
                ' Keeps only the first line that starts with "FlexPDE" and stops reading there.
                ' StartsWith is case-sensitive, so a line starting with "flexpde" is passed over.
                While Not bFound AndAlso Not sR.EndOfStream
                    Dim Line As String = sR.ReadLine()
                    If Line.StartsWith("FlexPDE") Then
                        FlexPDEVersionString = Line
                        bFound = True
                    End If
                End While
            End If
        Catch ex As Exception
        Finally
            If sR IsNot Nothing Then
                sR.Close()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If
            ' The temp copy is deleted even when reading failed. The check for an empty name skips
            ' deletion when the debug file never existed and no copy was made.
            If Not DbgFilecopy = "" AndAlso File.Exists(DbgFilecopy) Then
                File.Delete(DbgFilecopy)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Launches the FlexPDE solver with the test file.  This is needed since FlexPDE 7 requires the
    ''' executable exist in the same folder for debug files to be printed.
    ''' </summary>
    Private Shared Sub RunFlexPDETestFile()

        ' get the path for the test file and save as hidden file
        Dim strFlexPDEFile As String = GetFlexPDEDebugFileName(SYMENIA_Config.FlexPDE_Version)
        ' The .pde test file must sit beside the running executable. If it is missing, File.Copy
        ' throws, and since this method has no Catch the exception reaches the caller's Try.
        Dim sTestFile As String = Path.GetDirectoryName(Application.ExecutablePath) + "\" + FlexPDETestFile
        ' Stays empty if GetTempFileName fails, so the cleanup in Finally finds nothing to delete.
        Dim sHiddenTempFile As String = ""

        Try

            ' Copy the solver test file to a local temp location so we can run it from the local location (0.146 operation in FlexPDE requires file and use current directory)
            sHiddenTempFile = Path.GetTempFileName()
            ' Path.GetTempFileName creates an empty .tmp file. This line keeps its folder and base
            ' name but changes the extension to .pde, so the .tmp file stays on disk until Finally
            ' removes it through the "tmp" replacement.
            sHiddenTempFile = Path.GetDirectoryName(sHiddenTempFile) + "\" + Path.GetFileNameWithoutExtension(sHiddenTempFile) + ".pde"

            ' Copy the flexpde .pde test file to the temporary hidden file, overwrite existing
            File.Copy(sTestFile, sHiddenTempFile, True)

            ' Start the FlexPDE solver as a hidden process
            If File.Exists(SYMENIA_Config.FlexPDE_Solver_Path) AndAlso File.Exists(sHiddenTempFile) Then
                Using aFlexPDEProc As New Process()
                    aFlexPDEProc.StartInfo.WorkingDirectory = Path.GetDirectoryName(sHiddenTempFile)
                    aFlexPDEProc.StartInfo.FileName = SYMENIA_Config.FlexPDE_Solver_Path
                    ' Passes /S and the quoted path of the copy. The quotes keep a temp path that
                    ' contains spaces together as one argument. The working directory is the temp
                    ' folder, so the solver writes its side files next to the copy.
                    aFlexPDEProc.StartInfo.Arguments = " /S """ & sHiddenTempFile & """"

                    aFlexPDEProc.Start()
                    ' Waits up to 10000 ms, that is 10 seconds, then carries on whether or not the
                    ' solver has exited. Disposing the Process object at End Using does not end
                    ' the solver process.
                    aFlexPDEProc.WaitForExit(10000)
                End Using
            End If

        Finally
            '7.0AU2 requires the executable be run from the \MODEL folder for debug output to be generated.
            '      This is being deprecated in 7.0.  Debug is being writting to the work directory in 7.0
            '      Then delete the temporary filename and the associated results files
            If File.Exists(sHiddenTempFile) Then File.Delete(sHiddenTempFile)
            ' Each Replace maps the .pde name to a side file with the same base name, so a copy
            ' named tmpA1B2.pde leads to tmpA1B2.tmp, .dbg, .log, .pg6, .pg7, _debug.txt and
            ' _log.txt. The .tmp file is the empty one GetTempFileName created.
            If File.Exists(sHiddenTempFile.Replace("pde", "tmp")) Then File.Delete(sHiddenTempFile.Replace("pde", "tmp"))
            If File.Exists(sHiddenTempFile.Replace("pde", "dbg")) Then File.Delete(sHiddenTempFile.Replace("pde", "dbg"))
            If File.Exists(sHiddenTempFile.Replace("pde", "log")) Then File.Delete(sHiddenTempFile.Replace("pde", "log"))
            If File.Exists(sHiddenTempFile.Replace("pde", "pg6")) Then File.Delete(sHiddenTempFile.Replace("pde", "pg6"))
            If File.Exists(sHiddenTempFile.Replace(".pde", "_debug.txt")) Then File.Delete(sHiddenTempFile.Replace(".pde", "_debug.txt"))
            If File.Exists(sHiddenTempFile.Replace(".pde", "_log.txt")) Then File.Delete(sHiddenTempFile.Replace(".pde", "_log.txt"))
            If File.Exists(sHiddenTempFile.Replace("pde", "pg7")) Then File.Delete(sHiddenTempFile.Replace("pde", "pg7"))
        End Try

    End Sub

    ''' <summary>
    ''' Sets all four ByRef outputs to defaults first: consolidate True, order 3, update check True
    ''' and 1 thread. Callers get these for any version other than 7 and whenever the file is
    ''' missing. Each setting in the file is a line that starts with its bracketed key followed by
    ''' the value, so "[THREADS] 4" sets 4 threads.
    ''' </summary>
    Public Shared Sub ReadFlexPDEINIFile(ByRef blnCONSOLIDATE_OUTPUT As Boolean, ByRef intDEFAULTORDER As Integer, ByRef blnUPDATECHECK As Boolean, ByRef intTHREADS As Integer)
        'Default the output
        blnCONSOLIDATE_OUTPUT = True
        intDEFAULTORDER = 3
        blnUPDATECHECK = True
        intTHREADS = 1

        If SYMENIA_Config.FlexPDE_Version = 7 Then
            'Read the ini file's desired settings.

            'This file holds the user's specified configuration.
            Dim iniFile As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\FlexPDE7user\flexpde7.ini"
            Dim iniCopy As String = ""

            Dim fs As FileStream = Nothing, sR As StreamReader = Nothing
            Try
                If Not File.Exists(iniFile) Then
                    'Run a test model to create a FlexPDE debug file.
                    RunFlexPDETestFile()
                End If

                If File.Exists(iniFile) Then
                    'Copy the ini file to a temp location so we can open it to read.
                    'This is because we found some cases that the matlab solver solution has been open to read.
                    iniCopy = Path.GetTempFileName
                    File.Copy(iniFile, iniCopy, True)
                    fs = New FileStream(iniCopy, FileMode.Open, FileAccess.Read)
                    sR = New StreamReader(fs)
                    ' Keys may appear in any order. Every line is read to the end, so a repeated
                    ' key overwrites the earlier value.
                    While Not sR.EndOfStream
                        Dim Line As String = sR.ReadLine()
                        If Line.StartsWith("[CONSOLIDATE_OUTPUT]") Then
                            Line = Line.Replace("[CONSOLIDATE_OUTPUT]", "")
                            ' Only 0 turns the flag off, and any other number leaves it True. A
                            ' non-numeric value makes CInt throw, the Catch swallows it and the
                            ' loop ends, so keys later in the file keep their defaults while
                            ' values already read stay set.
                            If CInt(Line.Trim()) = 0 Then blnCONSOLIDATE_OUTPUT = False
                        ElseIf Line.StartsWith("[THREADS]") Then
                            Line = Line.Replace("[THREADS]", "")
                            ' IsNumeric guards THREADS and DEFAULTORDER, so a bad value there is
                            ' skipped instead of ending the read. IsNumeric also accepts a value
                            ' such as "2.6", which CInt rounds to 3.
                            If IsNumeric(Line.Trim()) Then
                                intTHREADS = CInt(Line.Trim())
                            End If
                        ElseIf Line.StartsWith("[DEFAULTORDER]") Then
                            Line = Line.Replace("[DEFAULTORDER]", "")
                            If IsNumeric(Line.Trim()) Then
                                intDEFAULTORDER = CInt(Line.Trim())
                            End If
                        ElseIf Line.StartsWith("[UPDATECHECK]") Then
                            Line = Line.Replace("[UPDATECHECK]", "")
                            If CInt(Line.Trim()) = 0 Then blnUPDATECHECK = False
                        End If
                    End While
                End If
            Catch ex As Exception
            Finally
                If sR IsNot Nothing Then
                    sR.Close()
                End If
                If fs IsNot Nothing Then
                    fs.Close()
                End If
                ' iniCopy is still empty when the ini file never existed, and then there is no
                ' copy to delete.
                If iniCopy <> "" Then
                    File.Delete(iniCopy)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only version 7 is touched. Each flag asks for one change, made by exact text replacement:
    ''' "[CONSOLIDATE_OUTPUT] 1" becomes 0, "[DEFAULTORDER] 3" or "1" becomes 2, and "[UPDATECHECK]
    ''' 1" becomes 0. A value written with other spacing, such as two spaces after the key, is not
    ''' matched and stays as it is.
    ''' </summary>
    Public Shared Sub WriteFlexPDEINIFile(ByVal blnSetCONSOLIDATE_OUTPUT As Boolean, ByVal blnSetDEFAULTORDER As Boolean, ByVal blnSetUPDATECHECK As Boolean)
        'We hard-set the configurations so that it is uniform between all copies of FlexPDE run by the workstation.
        'If the user modifies the INI in FlexPDE, then this will cause a debug file mismatch/error.
        If SYMENIA_Config.FlexPDE_Version = 7 Then
            'This file holds the user's specified configuration.
            Dim iniFile As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\FlexPDE7user\flexpde7.ini"
            Try
                Dim bModified As Boolean = False
                ' ReadAllText throws when the ini file is missing, the Catch swallows it, and
                ' nothing is written. Unlike ReadFlexPDEINIFile, this method never runs the test
                ' model to create the file.
                Dim text As String = File.ReadAllText(iniFile)

                'Set the output consolidation off.
                If blnSetCONSOLIDATE_OUTPUT AndAlso text.Contains("[CONSOLIDATE_OUTPUT] 1") Then
                    text = text.Replace("[CONSOLIDATE_OUTPUT] 1", "[CONSOLIDATE_OUTPUT] 0")
                    bModified = True
                End If

                'Set the defaultorder to linear.
                If blnSetDEFAULTORDER Then
                    ' Both 3 and 1 become 2, and a value that is already 2, or any other value, is
                    ' left alone. Replace changes every occurrence, so a second "[DEFAULTORDER] 3"
                    ' line would change as well.
                    If text.Contains("[DEFAULTORDER] 3") Then
                        text = text.Replace("[DEFAULTORDER] 3", "[DEFAULTORDER] 2")
                        bModified = True
                    ElseIf text.Contains("[DEFAULTORDER] 1") Then
                        text = text.Replace("[DEFAULTORDER] 1", "[DEFAULTORDER] 2")
                        bModified = True
                    End If
                End If

                'Set the updatecheck off.
                If blnSetUPDATECHECK AndAlso text.Contains("[UPDATECHECK] 1") Then
                    text = text.Replace("[UPDATECHECK] 1", "[UPDATECHECK] 0")
                    bModified = True
                End If

                'We save if a change was made.
                If bModified Then
                    ' The file is rewritten only when a replacement happened, so a file that
                    ' already has the wanted values is not written again.
                    File.WriteAllText(iniFile, text)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "Solver"

    ''' <summary>
    ''' Display names for the four solvers that IsSolverValidForSystem accepts. Every other solver
    ''' gives "".
    ''' </summary>
    Public Shared Function SolverName(ByVal theSolver As SOLVER) As String
        Select Case theSolver
            Case SOLVER.FlexPDE : Return "FlexPDE"
            Case SOLVER.GP : Return "SVCore"
            Case SOLVER.FEHM : Return "FEHM"
            Case SOLVER.SEISMIC : Return "SVSeismic"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Only GP and SEISMIC have a name here. These names are the SVFLUX and SVSEISMIC title
    ''' constants, not the strings SolverName returns.
    ''' </summary>
    Public Shared Function NewSolverName(ByVal thesolver As SOLVER) As String
        Select Case thesolver
            Case SOLVER.GP : Return SVFLUX
            Case SOLVER.SEISMIC : Return SVSEISMIC
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' FlexPDE gives the SVENVIRO constant and FEHM gives "WR". GP and every other solver give "",
    ''' which GetModuleSuiteName still appends after a space.
    ''' </summary>
    Public Shared Function SolverSuiteAcronym(ByVal theSolver As SOLVER) As String
        Select Case theSolver
            Case SOLVER.FlexPDE : Return SVENVIRO
            Case SOLVER.GP : Return ""
            Case SOLVER.FEHM : Return "WR"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Asks each entry of GetApplicationList. That list always contains the EVNERA entry, and
    ''' IsSolverValid accepts every solver for it, so this returns True for every solver, NONE
    ''' included.
    ''' </summary>
    Public Shared Function IsSolverValid(ByVal theSolver As SOLVER) As Boolean

        Dim appList As List(Of List(Of SYMENIA_SOFTWARE)) = GetApplicationList()

        For i = 0 To appList.Count - 1
            If IsSolverValid(appList(i), theSolver) Then
                Return True
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Wraps the single module in a one-element list so the list rules apply. A one-element list
    ''' never reaches the SVFLUX-and-SVSOLID branch.
    ''' </summary>
    Public Shared Function IsSolverValid(ByVal theModule As SYMENIA_SOFTWARE, ByVal theSolver As SOLVER) As Boolean
        Dim mList As New List(Of SYMENIA_SOFTWARE)
        mList.Add(theModule)
        Return IsSolverValid(mList, theSolver)
    End Function

    Public Shared Function IsSolverValid(ByVal ModuleList As List(Of SYMENIA_SOFTWARE), ByVal theSolver As SOLVER) As Boolean

        ' The first matching module decides, so the order of these tests is the rule. The
        ' SVFLUX-and-SVSOLID pair must stay ahead of the single SVFLUX and SVSOLID tests.
        ' Designer, RENLELOR, Slope, SVSEISMIC and TALTETRO accept every solver, NONE included. An
        ' empty list returns False.
        If ModuleList.Contains(SYMENIA_SOFTWARE.SVDESIGNER) Then
            Return True
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.RENLELOR) Then
            Return True
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.EVNERA) Then
            Return True
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVFLUX) AndAlso ModuleList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then  'for consolidate 20200710
            If theSolver = SOLVER.FlexPDE Then
                Return False
            ElseIf theSolver = SOLVER.GP Then
                Return True
            ElseIf theSolver = SOLVER.FEHM Then
                Return False
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVFLUX) Then

            'added to keep track of solver being used by the Groundwater module.
            If theSolver = SOLVER.FlexPDE Then
                Return True
            ElseIf theSolver = SOLVER.GP Then
                Return True
            ElseIf theSolver = SOLVER.FEHM Then
                Return False
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVHEAT) Then

            If theSolver = SOLVER.FlexPDE Then
                Return True
            ElseIf theSolver = SOLVER.GP Then
                Return False
            ElseIf theSolver = SOLVER.FEHM Then
                Return False
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVAIRFLOW) Then

            If theSolver = SOLVER.FlexPDE Then
                Return True
            ElseIf theSolver = SOLVER.GP Then
                Return False
            ElseIf theSolver = SOLVER.FEHM Then
                Return False
            Else
                Return False
            End If

        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.CHEMFLUX) Then

            If theSolver = SOLVER.FlexPDE Then
                Return True
            ElseIf theSolver = SOLVER.GP Then
                Return False
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then

            If theSolver = SOLVER.FlexPDE Then
                Return False   'consolidation do not need solid solver.  It will use SVFLUX solver GP
            ElseIf theSolver = SOLVER.GP Then
                Return True
            ElseIf theSolver = SOLVER.FEHM Then
                Return False
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVSEISMIC) Then
            Return True
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.TALTETRO) Then
            Return True
        End If

        ' Reached by an empty list or by a list holding only ids that no branch tests, such as
        ' ACUMESH, LANROREN or NULL.
        Return False

    End Function


    ''' <summary>
    ''' Wraps the single module in a list as well, so the consolidation rows, which need two
    ''' modules, are never used from this overload.
    ''' </summary>
    Public Shared Function IsSystemValid(ByVal theModule As SYMENIA_SOFTWARE, ByVal theSolver As SOLVER, ByVal SystemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE) As Boolean
        Dim mList As New List(Of SYMENIA_SOFTWARE)
        mList.Add(theModule)
        Return IsSystemValid(mList, theSolver, SystemType)
    End Function

    ''' <summary>
    ''' There are three gates, in order. First the module must accept the solver. Next the solver
    ''' must support the system type, unless the list holds Designer, RENLELOR, Slope or TALTETRO.
    ''' Last comes the module's own table. Any pairing a table does not list falls through to the
    ''' final False.
    ''' </summary>
    Public Shared Function IsSystemValid(ByVal ModuleList As List(Of SYMENIA_SOFTWARE), ByVal theSolver As SOLVER, ByVal SystemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE) As Boolean

        ' Worked example: {SVFLUX} with FlexPDE and PLAN_2D passes the first gate, passes the
        ' second because FlexPDE accepts every system type, and the SVFLUX table returns True.
        ' {SVFLUX} with GP and ONE_DIMENSION_H passes the first gate, but IsSolverValidForSystem
        ' refuses GP for horizontal 1D, so the table is never read.
        If Not IsSolverValid(ModuleList, theSolver) Then Return False
        ' SVSEISMIC is not in this exemption. Unlike in IsSolverValid, it therefore needs a solver
        ' that IsSolverValidForSystem accepts, so {SVSEISMIC} with NONE fails here.
        If Not ModuleList.Contains(SYMENIA_SOFTWARE.SVDESIGNER) AndAlso
            Not ModuleList.Contains(SYMENIA_SOFTWARE.RENLELOR) AndAlso
            Not ModuleList.Contains(SYMENIA_SOFTWARE.EVNERA) AndAlso
            Not ModuleList.Contains(SYMENIA_SOFTWARE.TALTETRO) AndAlso
            Not IsSolverValidForSystem(theSolver, SystemType) Then Return False 'if it's a non flexPDE solver validate that the solver can do the system type here.

        ' SVDESIGNER allows only 3D, EVNERA allows 2D and 3D, and RENLELOR accepts every system
        ' type.
        If ModuleList.Contains(SYMENIA_SOFTWARE.SVDESIGNER) Then
            If SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.RENLELOR) Then
            Return True 'renlelor is not tied to any specific solver to keep old work available to the user
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.EVNERA) Then
            If SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVFLUX) AndAlso ModuleList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then  'for consolidate 20200710

            ' The first gate lets only GP through for this pair. So GetSystemTypeList for {SVFLUX,
            ' SVSOLID} with GP yields ONE_DIMENSION_V and THREE_DIMMENSION and nothing else.
            If theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False 'H consolidation view not finished yet so we need to block it
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            End If

        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVFLUX) Then

            ' added to keep track of solver being used by the Groundwater module.
            If theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            End If

        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVHEAT) Then

            ' Combined with the first gate, SVHEAT works only with FlexPDE, and then for all six
            ' system types.
            If theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            End If

        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVAIRFLOW) Then

            ' Combined with the first gate, SVAIRFLOW works only with FlexPDE, and then for all
            ' six system types.
            If theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True

            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return False

            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return False
            End If

        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.CHEMFLUX) Then

            ' Combined with the first gate, CHEMFLUX works only with FlexPDE, for every system
            ' type except AXISMMETRIC.
            If theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return True
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.FlexPDE AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVSOLID) Then

            ' Combined with the first gate, SVSOLID alone works only with GP, for 2D and 3D.
            ' Vertical 1D passes IsSolverValidForSystem but is refused here.
            If theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.GP AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                Return False
            ElseIf theSolver = SOLVER.FEHM AndAlso SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.SVSEISMIC) Then

            ' By this point the solver has passed the second gate, so FlexPDE, GP, FEHM or SEISMIC
            ' with 2D or 3D gives True. GP with vertical 1D passes that gate but is refused here.
            If SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                Return True
            ElseIf SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Return True
            Else
                Return False
            End If
        ElseIf ModuleList.Contains(SYMENIA_SOFTWARE.TALTETRO) Then
            ' TALTETRO is offered for 2D only, and only when
            ' SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() returns True.
            If (SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) AndAlso SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized() Then
                Return True
            ElseIf (SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                Return False
            Else
                Return False
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' An empty Case or Then branch means "accepted" and falls through to the final True, and only
    ''' an explicit Return False refuses. FlexPDE accepts every type. GP accepts vertical 1D, 2D and
    ''' 3D. FEHM accepts 2D, 3D, axisymmetric and plan. SEISMIC accepts 2D and 3D. Any other solver,
    ''' NONE included, is refused.
    ''' </summary>
    Public Shared Function IsSolverValidForSystem(ByVal theSolver As SOLVER, ByVal SystemType As SVSFEModels.GeneralDEF.SYSTEM_TYPE) As Boolean

        Select Case theSolver
            Case SOLVER.FlexPDE
            Case SOLVER.GP
                If SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V OrElse
                    SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse
                    SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                Else
                    Return False
                End If
            ' The outer Case accepts 2D and 3D, the inner If accepts axisymmetric and plan, and
            ' both 1D types reach Return False.
            Case SOLVER.FEHM
                Select Case SystemType
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    Case Else
                        If SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse
                            SystemType = SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
                        Else
                            Return False
                        End If
                End Select
            Case SOLVER.SEISMIC
                Select Case SystemType
                    Case SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION, SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Nothing or an empty list means no filtering. Otherwise the list must contain all four
    ''' solvers named by SolverName, compared as their Integer values 0 to 3. Extra values do not
    ''' matter, so {0, 1, 2, 3, 12} counts as all.
    ''' </summary>
    Public Shared Function IsSolverFilterAll(ByVal filter As List(Of Integer)) As Boolean
        If filter Is Nothing Then Return True
        If filter.Count = 0 Then Return True

        Dim isFilterAll As Boolean = True
        Return isFilterAll And
            filter.Contains(GlobalSettings.SOLVER.FlexPDE) And
            filter.Contains(GlobalSettings.SOLVER.GP) And
            filter.Contains(GlobalSettings.SOLVER.FEHM) And
            filter.Contains(GlobalSettings.SOLVER.SEISMIC)
    End Function

    ''' <summary>
    ''' Tries the six system types in a fixed order (horizontal 1D, vertical 1D, 2D, 3D,
    ''' axisymmetric, plan), and the list keeps that order. {SVFLUX} with GP gives ONE_DIMENSION_V,
    ''' TWO_DIMMENSION and THREE_DIMMENSION. A solver the modules refuse gives an empty list. For a
    ''' list with TALTETRO the license check runs only for the 2D test.
    ''' </summary>
    Public Shared Function GetSystemTypeList(ByVal ModuleList As List(Of SYMENIA_SOFTWARE), ByVal theSolver As SOLVER) As List(Of SVSFEModels.GeneralDEF.SYSTEM_TYPE)
        Dim stList As New List(Of SVSFEModels.GeneralDEF.SYSTEM_TYPE)

        If IsSystemValid(ModuleList, theSolver, SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H) Then

            stList.Add(SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H)

        End If

        If IsSystemValid(ModuleList, theSolver, SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then

            stList.Add(SVSFEModels.GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V)

        End If

        If IsSystemValid(ModuleList, theSolver, SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then

            stList.Add(SVSFEModels.GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION)

        End If

        If IsSystemValid(ModuleList, theSolver, SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then

            stList.Add(SVSFEModels.GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION)

        End If

        If IsSystemValid(ModuleList, theSolver, SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then

            stList.Add(SVSFEModels.GeneralDEF.SYSTEM_TYPE.AXISMMETRIC)

        End If

        If IsSystemValid(ModuleList, theSolver, SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D) Then

            stList.Add(SVSFEModels.GeneralDEF.SYSTEM_TYPE.PLAN_2D)

        End If

        Return stList

    End Function

#End Region

    ''' <summary>
    ''' The result depends on SoftwareID: SVDESIGNER is found only when SoftwareID is LANROREN or
    ''' SVMANAGER, because only then does GetApplicationList include it.
    ''' </summary>
    Public Shared Function CompleteApplicationListContains(ByVal softwareID As SYMENIA_SOFTWARE) As Boolean
        For Each aAppList As List(Of GlobalSettings.SYMENIA_SOFTWARE) In GlobalSettings.GetCompleteApplicationList()
            ' Only single-module entries count. SVSOLID is found through its own entry, not
            ' through the consolidation pair. RENLELOR is found through the entry that
            ' GetCompleteApplicationList adds.
            If aAppList.Contains(softwareID) AndAlso aAppList.Count = 1 Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Function GetCompleteApplicationList() As List(Of List(Of SYMENIA_SOFTWARE))

        ' GetApplicationList builds a new list on every call, so the RENLELOR entry added here
        ' never shows up in its later results.
        Dim appList As List(Of List(Of SYMENIA_SOFTWARE)) = GetApplicationList()
        Dim mList As List(Of SYMENIA_SOFTWARE) = Nothing
        ' add renlelor (soils database application)
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.RENLELOR)
        appList.Add(mList)
        ' The RENLELOR entry comes last, after every entry from GetApplicationList.
        Return appList

    End Function

    ''' <summary>
    ''' The result depends on the shared SoftwareID: Designer is listed only when SoftwareID is
    ''' LANROREN or SVMANAGER. Each entry is a list of modules that make up one application.
    ''' </summary>
    Public Shared Function GetApplicationList() As List(Of List(Of SYMENIA_SOFTWARE))

        Dim appList As New List(Of List(Of SYMENIA_SOFTWARE))
        Dim mList As List(Of SYMENIA_SOFTWARE) = Nothing
        ' add Designer

        If SoftwareID = SYMENIA_SOFTWARE.LANROREN OrElse SoftwareID = SYMENIA_SOFTWARE.SVMANAGER Then
            mList = New List(Of SYMENIA_SOFTWARE)
            mList.Add(SYMENIA_SOFTWARE.SVDESIGNER)
            appList.Add(mList)
        End If

        ' add slope
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.EVNERA)
        appList.Add(mList)

        ' add stress only
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.SVSOLID)
        appList.Add(mList)

        ' for consolidation
        mList = New List(Of SYMENIA_SOFTWARE)
        ' This is the only two-module entry. GetSoftwareName names it "Consolidation",
        ' IsSolverValid gives it its own GP-only branch, and CompleteApplicationListContains skips
        ' it.
        mList.Add(SYMENIA_SOFTWARE.SVFLUX)
        mList.Add(SYMENIA_SOFTWARE.SVSOLID)
        appList.Add(mList)

        ' add fluid flux for Groundwater flow only
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.SVFLUX)
        appList.Add(mList)

        ' add Chem Flux for chem only
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.CHEMFLUX)
        appList.Add(mList)

        ' add heat for heat only
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.SVHEAT)
        appList.Add(mList)

        ' add airflow for air only
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.SVAIRFLOW)
        appList.Add(mList)

        ' add seismic
        mList = New List(Of SYMENIA_SOFTWARE)
        mList.Add(SYMENIA_SOFTWARE.SVSEISMIC)
        appList.Add(mList)

        ' add pile/downdrag
        mList = New List(Of SYMENIA_SOFTWARE)
        ' The TALTETRO entry is always listed, but IsSystemValid admits it only for 2D and only
        ' when the license check passes.
        mList.Add(SYMENIA_SOFTWARE.TALTETRO)
        appList.Add(mList)

        Return appList

    End Function

End Class
