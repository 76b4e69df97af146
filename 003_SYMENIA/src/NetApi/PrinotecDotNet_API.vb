' Moves a slope model between SYMENIA data and a running Prinotec input server, in both
' directions, through a PlxProxyServer and a late-bound global object. The export side builds a
' project from polygons, soil and support materials, loads, water levels, anchors and geogrids,
' then meshes, saves and calculates it. The import side reads a project back into a
' SYMENIAFrontEndModelSource as soils, regions, water table, loads and supports. A SessionNew
' overload must run first: it creates the proxy, lets ConfigureAPI pick material key names by
' server major version, and binds _gInput, which every other method calls. Failures mostly come
' back as False, Nothing or text lines built from message texts the host supplies through the
' properties.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.Remoting.Contexts

Imports Prinotec

Imports Prinotec.Point
Imports Prinotec.IO
Imports Prinotec.DoorsController

Imports Bentley.Interop.Licensing

Imports CytaDexRedux

Imports NLog

Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.SYMENIAInitialConditions
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common.MATERIAL_DEFINITION
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_MATERIAL_DEF
Imports SYMENIA.Model
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions

Imports System.Globalization

Namespace NetApi
Public Class PrinotecDotNet_API

#Region "Global variables"

    ''' <summary>
    ''' Proxy to the Prinotec server, replaced by each SessionNew call; AddComment and
    ''' CreateNurbsSurface send raw command text through it, and session setup reads its Is2d and
    ''' MajorVersion.
    ''' </summary>
    Private _sInput As PlxProxyServer
    ''' <summary>
    ''' Late-bound global object of the open project, taken from _sInput.GlobalObject once a session
    ''' succeeds; every model call goes through it, so until a SessionNew overload binds it those
    ''' calls throw on Nothing.
    ''' </summary>
    Private _gInput As Object

    ''' <summary>
    ''' True when the server takes the Material X key set; ConfigureAPI resets it on every session,
    ''' and it also decides whether materials are matched by Identification or by MaterialName.
    ''' </summary>
    Private _materialXSupport As Boolean = True

    ''' <summary>
    ''' Connection settings read by SessionNew when it builds the proxy; changes take effect at the
    ''' next SessionNew.
    ''' </summary>
    Public Host As String = "localhost"
    Public Port As Integer = 10000
    Public Password As String = ""

    ' Material parameters for Material X keywords
    Private Const MATX_IDENTIFICATION As String = "Identification"
    Private Const MATX_COMMENTS As String = "Comments"
    ''' <summary>
    ''' Copied into C_USER_DEFINED for Material X servers; legacy servers get 100 instead (see
    ''' ConfigureAPI).
    ''' </summary>
    Private Const MATX_16_USER_DEFINED As Integer = 16
    ''' <summary>
    ''' SoilModel numbers of the materials created from LE soils (2 is what CreateRenleLorMaterials
    ''' reads as Mohr-Coulomb).
    ''' </summary>
    Private Const SOILMODEL_MOHR_COULOMB As Integer = 2
    ''' <summary>
    ''' Sent as SoilModel for both Hoek-Brown strength indices; CreateRenleLorMaterials maps only
    ''' model 2 back to a strength index, so a Hoek-Brown material read back keeps the strength
    ''' index of a new OneSoil.
    ''' </summary>
    Private Const SOILMODEL_HOEK_BROWN As Integer = 10
    ''' <summary>
    ''' Material X key names; the methods send the C_ copies, and ConfigureAPI gives the K0 keys and
    ''' K0nc the same spelling on both server generations.
    ''' </summary>
    Private Const MATX_K0_METHOD As String = "K0Determination"
    Private Const MATX_K0_X As String = "K0Primary"
    Private Const MATX_K0_Z As String = "K0Secondary"

    Private Const MATX_Y_REF As String = "verticalRef"
    ''' <summary>
    ''' On legacy servers nuUr becomes plain nu, and the HS keys switch to lower case (powerm,
    ''' pref).
    ''' </summary>
    Private Const MATX_NU_UR As String = "nuUr"
    Private Const MATX_HS_POWER_M As String = "powerM"
    Private Const MATX_HS_P_REF As String = "pRef"
    Private Const MATX_HS_K0_NC As String = "K0nc"

    ''' <summary>
    ''' Hoek-Brown keys; CreatePrinotecSoilMaterial sends them through C_SIGMA_CI, C_MI and C_GSI,
    ''' which become long descriptive names on servers before major version 22.
    ''' </summary>
    Private Const MATX_SIGMA_CI As String = "AbsSigmaCI"
    Private Const MATX_M_I As String = "mi"
    Private Const MATX_GSI As String = "GSI"

    Private Const MATX_MCC_LAMBDA As String = "lambda"
    Private Const MATX_MCC_KAPPA As String = "kappa"
    Private Const MATX_MCC_MC_SL As String = "M"

    Private Const MATX_UD_DLL_FILE As String = "DllFile"
    Private Const MATX_UD_MODEL_IN_DLL As String = "ModelInDll"
    Private Const MATX_UD_C_INTER As String = "CInter"

    ''' <summary>
    ''' Structure material keys; Material X takes words here, while legacy servers get the strings
    ''' "1" and "0" under the keys Elasticity and BeamType.
    ''' </summary>
    Private Const MATX_STRUCT_MAT_TYPE As String = "MaterialType"
    Private Const MATX_STRUCT_MAT_TYPE_EP As String = "Elastoplastic"

    Private Const MATX_STRUCT_MAT_CS_BTYPE As String = "CrossSectionType"
    Private Const MATX_STRUCT_MAT_CS_BTYPE_PRE As String = "Predefined"

    ''' <summary>
    ''' Beam skin-traction keys, mapped to Tstart and Tend on legacy servers.
    ''' </summary>
    Private Const MATX_BEAM_TSKIN_START_MAX As String = "TSkinStartMax"
    Private Const MATX_BEAM_TSKIN_END_MAX As String = "TSkinEndMax"

    ' Material parameters for Material keywords
    Private C_IDENTIFICATION As String = MATX_IDENTIFICATION
    ''' <summary>
    ''' These fields start as the Material X names and ConfigureAPI overwrites the whole set on
    ''' every SessionNew, so their values before a session are only defaults.
    ''' </summary>
    Private C_COMMENTS As String = MATX_COMMENTS
    Private C_USER_DEFINED As Integer = MATX_16_USER_DEFINED
    Private C_K0_METHOD As String = MATX_K0_METHOD
    Private C_K0_X As String = MATX_K0_X
    Private C_K0_Z As String = MATX_K0_Z

    Private C_Y_REF As String = MATX_Y_REF
    Private C_NU_UR As String = MATX_NU_UR
    Private C_HS_POWER_M As String = MATX_HS_POWER_M
    Private C_HS_P_REF As String = MATX_HS_P_REF
    Private C_HS_K0_NC As String = MATX_HS_K0_NC

    Private C_SIGMA_CI As String = MATX_SIGMA_CI
    Private C_MI As String = MATX_M_I
    Private C_GSI As String = MATX_GSI

    Private C_MCC_LAMBDA As String = MATX_MCC_LAMBDA
    Private C_MCC_KAPPA As String = MATX_MCC_KAPPA
    Private C_MCC_MC_SL As String = MATX_MCC_MC_SL

    Private C_UD_DLL_FILE As String = MATX_UD_DLL_FILE
    Private C_UD_MODEL_IN_DLL As String = MATX_UD_MODEL_IN_DLL
    Private C_UD_C_INTER As String = MATX_UD_C_INTER

    Private C_STRUCT_MAT_TYPE As String = MATX_STRUCT_MAT_TYPE
    Private C_STRUCT_MAT_TYPE_EP As String = MATX_STRUCT_MAT_TYPE_EP
    Private C_STRUCT_MAT_CS_BTYPE As String = MATX_STRUCT_MAT_CS_BTYPE
    Private C_STRUCT_MAT_CS_BTYPE_PRE As String = MATX_STRUCT_MAT_CS_BTYPE_PRE

    Private C_BEAM_TSKIN_START_MAX As String = MATX_BEAM_TSKIN_START_MAX
    Private C_BEAM_TSKIN_END_MAX As String = MATX_BEAM_TSKIN_END_MAX

    ''' <summary>
    ''' Message texts stay empty until the host sets them through the properties below; they become
    ''' MessageBox text or parts of lines in results lists, so an unset one leaves its part blank,
    ''' e.g. with ErrorString and ConversionNotCopied unset a failed soil Sand gives ":  - Sand - "
    ''' followed by the exception message.
    ''' </summary>
    Private _projectNotEmpty As String = String.Empty
    Private _timeUnitNotSupported As String = String.Empty
    Private _warning As String = String.Empty
    Private _error As String = String.Empty
    Private _info As String = String.Empty
    Private _conversionComplete As String = String.Empty
    Private _notCopied As String = String.Empty
    Private _soilModelNotSupported As String = String.Empty
    Private _notAllParametersIncluded As String = String.Empty
    Private _notAllParametersIncludedUnsaturated As String = String.Empty
    Private _totalStressApproachUndrained As String = String.Empty
    Private _totalStressApproachUndrainedTopLayer As String = String.Empty
    Private _totalStressApproachSHANSEP As String = String.Empty
    Private _conversionDuncanChang As String = String.Empty
    Private _conversionModifiedCamClay As String = String.Empty
    Private _conversionCamClay As String = String.Empty
    Private _conversionFrictionalUndrained As String = String.Empty
    Private _conversionHoekBrown As String = String.Empty
    Private _conversionDruckerPrager As String = String.Empty
    Private _createGeogridError As String = String.Empty
    Private _createN2NAnchorError As String = String.Empty
    Private _createEmbeddedBeamError As String = String.Empty
    Private _createGeogridMatError As String = String.Empty
    Private _createN2NAnchorMatError As String = String.Empty
    Private _createEmbeddedBeamMatError As String = String.Empty
    Private _differentMaterialAboveWT As String = String.Empty
#End Region

#Region "Properties"
    ''' <summary>
    ''' Body of the Yes/No box SessionNew shows when the open project already holds geometry and
    ''' quietMode is False.
    ''' </summary>
    Public Property PRINOTECProjectNotEmpty As String
        Get
            Return _projectNotEmpty
        End Get
        Set(value As String)
            _projectNotEmpty = value
        End Set
    End Property

    ''' <summary>
    ''' Must contain the placeholder &lt;TIMEUNIT&gt;, which SetPrinotecModelUnits replaces with the
    ''' unit it rejected.
    ''' </summary>
    Public Property TimeUnitNotSupported As String
        Get
            Return _timeUnitNotSupported
        End Get
        Set(value As String)
            _timeUnitNotSupported = value
        End Set
    End Property

    ''' <summary>
    ''' Caption of that Yes/No box.
    ''' </summary>
    Public Property WarningString As String
        Get
            Return _warning
        End Get
        Set(value As String)
            _warning = value
        End Set
    End Property

    ''' <summary>
    ''' Upper-cased as the prefix of every error line, so "Error" yields lines that start "ERROR: "
    ''' followed by the specific text, a name and the exception message.
    ''' </summary>
    Public Property ErrorString As String
        Get
            Return _error
        End Get
        Set(value As String)
            _error = value
        End Set
    End Property

    ''' <summary>
    ''' Upper-cased as the prefix of the note lines CreatePrinotecSoilMaterial adds for soils it had
    ''' to convert.
    ''' </summary>
    Public Property InfoString As String
        Get
            Return _info
        End Get
        Set(value As String)
            _info = value
        End Set
    End Property

    Public Property ConversionComplete As String
        Get
            Return _conversionComplete
        End Get
        Set(value As String)
            _conversionComplete = value
        End Set
    End Property

    ''' <summary>
    ''' Error text used when the soilmat call throws; the soil name and exception message follow it.
    ''' </summary>
    Public Property ConversionNotCopied As String
        Get
            Return _notCopied
        End Get
        Set(value As String)
            _notCopied = value
        End Set
    End Property

    ''' <summary>
    ''' Note for strength models with no branch of their own in CreatePrinotecSoilMaterial, which
    ''' fall back to Mohr-Coulomb from the general cohesion and friction angle.
    ''' </summary>
    Public Property ConversionNoAlternativeForModel As String
        Get
            Return _soilModelNotSupported
        End Get
        Set(value As String)
            _soilModelNotSupported = value
        End Set
    End Property

    Public Property ConversionNotAllParametersIncluded As String
        Get
            Return _notAllParametersIncluded
        End Get
        Set(value As String)
            _notAllParametersIncluded = value
        End Set
    End Property

    ''' <summary>
    ''' Note for the unsaturated strength models, which keep only the general cohesion and friction
    ''' angle.
    ''' </summary>
    Public Property ConversionNotAllParametersIncludedUnsaturated As String
        Get
            Return _notAllParametersIncludedUnsaturated
        End Get
        Set(value As String)
            _notAllParametersIncludedUnsaturated = value
        End Set
    End Property

    ''' <summary>
    ''' Note for Undrained_Strength soils, whose general cohesion becomes cref with phi 0.
    ''' </summary>
    Public Property ConversionTotalStressApproachUndrained As String
        Get
            Return _totalStressApproachUndrained
        End Get
        Set(value As String)
            _totalStressApproachUndrained = value
        End Set
    End Property

    ''' <summary>
    ''' Note for depth-dependent undrained strength, which keeps only the top value Topc and drops
    ''' any increase with depth.
    ''' </summary>
    Public Property ConversionTotalStressApproachUndrainedTopLayer As String
        Get
            Return _totalStressApproachUndrainedTopLayer
        End Get
        Set(value As String)
            _totalStressApproachUndrainedTopLayer = value
        End Set
    End Property

    ''' <summary>
    ''' Note for SHANSEP soils, converted like plain undrained strength.
    ''' </summary>
    Public Property ConversionTotalStressApproachSHANSEP As String
        Get
            Return _totalStressApproachSHANSEP
        End Get
        Set(value As String)
            _totalStressApproachSHANSEP = value
        End Set
    End Property

    Public Property ConversionDuncanChang As String
        Get
            Return _conversionDuncanChang
        End Get
        Set(value As String)
            _conversionDuncanChang = value
        End Set
    End Property

    Public Property ConversionModifiedCamClay As String
        Get
            Return _conversionModifiedCamClay
        End Get
        Set(value As String)
            _conversionModifiedCamClay = value
        End Set
    End Property

    Public Property ConversionCamClay As String
        Get
            Return _conversionCamClay
        End Get
        Set(value As String)
            _conversionCamClay = value
        End Set
    End Property

    ''' <summary>
    ''' Note for Frictional_Undrained soils, sent as Mohr-Coulomb with their own c and Phi.
    ''' </summary>
    Public Property ConversionFrictionalUndrained As String
        Get
            Return _conversionFrictionalUndrained
        End Get
        Set(value As String)
            _conversionFrictionalUndrained = value
        End Set
    End Property

    ''' <summary>
    ''' Note used for both Hoek-Brown strength indices.
    ''' </summary>
    Public Property ConversionHoekBrown As String
        Get
            Return _conversionHoekBrown
        End Get
        Set(value As String)
            _conversionHoekBrown = value
        End Set
    End Property

    Public Property ConversionDruckerPrager As String
        Get
            Return _conversionDruckerPrager
        End Get
        Set(value As String)
            _conversionDruckerPrager = value
        End Set
    End Property

    ''' <summary>
    ''' Geogrid creation error; the placeholder SUPPORTNAME in angle brackets is replaced by the
    ''' support name before the line is added.
    ''' </summary>
    Public Property ConversionGeogrid As String
        Get
            Return _createGeogridError
        End Get
        Set(value As String)
            _createGeogridError = value
        End Set
    End Property

    ''' <summary>
    ''' Node-to-node anchor creation error, with the same SUPPORTNAME placeholder.
    ''' </summary>
    Public Property ConversionN2NAnchor As String
        Get
            Return _createN2NAnchorError
        End Get
        Set(value As String)
            _createN2NAnchorError = value
        End Set
    End Property

    ''' <summary>
    ''' Embedded beam creation error, with the same SUPPORTNAME placeholder.
    ''' </summary>
    Public Property ConversionEmbeddedBeam As String
        Get
            Return _createEmbeddedBeamError
        End Get
        Set(value As String)
            _createEmbeddedBeamError = value
        End Set
    End Property

    ''' <summary>
    ''' Support material errors; CreatePrinotecSupportMaterial replaces the same placeholder and
    ''' picks this text for geotextiles, the N2N one for end anchors and soil nails.
    ''' </summary>
    Public Property ConversionGeogridMat As String
        Get
            Return _createGeogridMatError
        End Get
        Set(value As String)
            _createGeogridMatError = value
        End Set
    End Property

    Public Property ConversionN2NAnchorMat As String
        Get
            Return _createN2NAnchorMatError
        End Get
        Set(value As String)
            _createN2NAnchorMatError = value
        End Set
    End Property

    Public Property ConversionEmbeddedBeamMat As String
        Get
            Return _createEmbeddedBeamMatError
        End Get
        Set(value As String)
            _createEmbeddedBeamMatError = value
        End Set
    End Property

    Public Property DifferentMaterialAboveWT As String
        Get
            Return _differentMaterialAboveWT
        End Get
        Set(value As String)
            _differentMaterialAboveWT = value
        End Set
    End Property

#End Region

#Region "Session Management"

    ''' <summary>
    ''' Opens a fresh project with no project ID association.
    ''' </summary>
    Public Function SessionNew(systemType As GeneralDEF.SYSTEM_TYPE, quietMode As Boolean) As String
        Return SessionNew(systemType, quietMode, Guid.Empty)
    End Function

    ''' <summary>
    ''' Connects, optionally asks before discarding existing content, creates a new project and
    ''' checks it is 2D when TWO_DIMMENSION is requested. Returns "OK", "ABORT", "FAIL" or whatever
    ''' other text New answers.
    ''' </summary>
    Public Function SessionNew(systemType As GeneralDEF.SYSTEM_TYPE, quietMode As Boolean, projectID As Guid) As String
        ' Default result, returned if anything throws before New answers, including failure to
        ' reach the server.
        Dim msg As String = "FAIL"
        Try
            _sInput = New PlxProxyServer(Host, Port, Password)
            _sInput.EnableLogging(Nothing, True)

            ' Must run before any material call, because it picks the key names and the
            ' Identification or MaterialName matching for this server.
            ConfigureAPI()

            ' Read before New, so the counts describe the project currently open on the server.
            Dim globalObject As Object = _sInput.GlobalObject

            If Not quietMode Then
                ' Any point, line, polygon or soil polygon counts as content; the user may then
                ' keep it, and No returns "ABORT" without creating a new project.
                If globalObject.Points.Count > 0 OrElse globalObject.Lines.Count > 0 OrElse globalObject.Polygons.Count > 0 OrElse globalObject.SoilPolygons.Count > 0 Then
                    If MessageBox.Show(_projectNotEmpty, _warning, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Return "ABORT"
                End If
            End If

            ' The text New returns is passed back as it is; only "OK" goes on to bind _gInput and
            ' the project ID.
            msg = _sInput.[New]()

            If msg = "OK" Then
                ' The global object is read again after New so later calls address the new
                ' project.
                _gInput = _sInput.GlobalObject
                If systemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    ' _gInput is already bound here, so a "FAIL" from this check still leaves it
                    ' pointing at the new project, and the project ID is then not associated.
                    If _sInput.Is2d = False Then
                        Return "FAIL"
                    End If
                End If

                AssociateProjectID(projectID)

            End If
            Return msg
        Catch
            Return msg
        End Try
    End Function

    ''' <summary>
    ''' Attaches to the project already open without creating one, with no project ID association.
    ''' </summary>
    Public Function SessionNew() As String
        Return SessionNew(Guid.Empty)
    End Function

    ''' <summary>
    ''' Attaches to the open project and keeps its content; returns "OK", "3D" for a non-2D server,
    ''' or "FAIL" on any exception.
    ''' </summary>
    Public Function SessionNew(projectID As Guid) As String

        Try
            _sInput = New PlxProxyServer(Host, Port, Password)
            _sInput.EnableLogging(Nothing, True)

            ConfigureAPI()

            ' "3D" is returned before _gInput is assigned, so _gInput keeps whatever an earlier
            ' session bound.
            If _sInput.Is2d = False Then
                Return "3D"
            End If

            _gInput = _sInput.GlobalObject

            AssociateProjectID(projectID)

            Return "OK"

        Catch
            Return "FAIL"
        End Try
    End Function

    ''' <summary>
    ''' Guid.Empty means no association; failures are ignored so a session still opens when the
    ''' project rejects the ID.
    ''' </summary>
    Private Sub AssociateProjectID(projectID As Guid)
        Try
            If Not projectID = Guid.Empty Then
                _gInput.Project.AssociatedProjectID = projectID.ToString()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Decides the key set from the server's major version: below 22 the legacy names are used. If
    ''' MajorVersion cannot be read or converted the Material X set stays. Example: MajorVersion 21
    ''' gives C_IDENTIFICATION "MaterialName" and C_USER_DEFINED 100.
    ''' </summary>
    Private Sub ConfigureAPI()
        _materialXSupport = True

        Try
            If CInt(_sInput.MajorVersion) < 22 Then
                _materialXSupport = False
            End If
        Catch ex As Exception

        End Try

        If _materialXSupport Then
            C_IDENTIFICATION = MATX_IDENTIFICATION
            C_COMMENTS = MATX_COMMENTS
            C_USER_DEFINED = MATX_16_USER_DEFINED
            C_K0_METHOD = MATX_K0_METHOD
            C_K0_X = MATX_K0_X
            C_K0_Z = MATX_K0_Z

            C_Y_REF = MATX_Y_REF
            C_NU_UR = MATX_NU_UR
            C_HS_POWER_M = MATX_HS_POWER_M
            C_HS_P_REF = MATX_HS_P_REF
            C_HS_K0_NC = MATX_HS_K0_NC

            C_SIGMA_CI = MATX_SIGMA_CI
            C_MI = MATX_M_I
            C_GSI = MATX_GSI

            C_MCC_LAMBDA = MATX_MCC_LAMBDA
            C_MCC_KAPPA = MATX_MCC_KAPPA
            C_MCC_MC_SL = MATX_MCC_MC_SL

            C_UD_DLL_FILE = MATX_UD_DLL_FILE
            C_UD_MODEL_IN_DLL = MATX_UD_MODEL_IN_DLL
            C_UD_C_INTER = MATX_UD_C_INTER

            C_STRUCT_MAT_TYPE = MATX_STRUCT_MAT_TYPE
            C_STRUCT_MAT_TYPE_EP = MATX_STRUCT_MAT_TYPE_EP
            C_STRUCT_MAT_CS_BTYPE = MATX_STRUCT_MAT_CS_BTYPE
            C_STRUCT_MAT_CS_BTYPE_PRE = MATX_STRUCT_MAT_CS_BTYPE_PRE

            C_BEAM_TSKIN_START_MAX = MATX_BEAM_TSKIN_START_MAX
            C_BEAM_TSKIN_END_MAX = MATX_BEAM_TSKIN_END_MAX
        Else
            C_IDENTIFICATION = "MaterialName"
            C_COMMENTS = MATX_COMMENTS
            C_USER_DEFINED = 100
            C_K0_METHOD = MATX_K0_METHOD
            C_K0_X = MATX_K0_X
            C_K0_Z = MATX_K0_Z

            C_Y_REF = "verticalref"
            C_NU_UR = "nu"
            C_HS_POWER_M = "powerm"
            C_HS_P_REF = "pref"

            C_HS_K0_NC = MATX_HS_K0_NC

            C_SIGMA_CI = "UnconfinedCompressiveStrength"
            C_MI = "HoekBrownParameter"
            C_GSI = "GeologicalStrengthIndex"

            C_MCC_LAMBDA = "lambdaModified"
            C_MCC_KAPPA = "kappaModified"
            C_MCC_MC_SL = "M"

            C_UD_DLL_FILE = "UserDLLName"
            C_UD_MODEL_IN_DLL = "UserModel"
            C_UD_C_INTER = "cref"

            C_STRUCT_MAT_TYPE = "Elasticity"
            C_STRUCT_MAT_TYPE_EP = "1"
            C_STRUCT_MAT_CS_BTYPE = "BeamType"
            C_STRUCT_MAT_CS_BTYPE_PRE = "0"

            C_BEAM_TSKIN_START_MAX = "Tstart"
            C_BEAM_TSKIN_END_MAX = "Tend"
        End If

    End Sub

    ''' <summary>
    ''' Darkens or lightens a color by a factor between -1 and 1 while keeping alpha.
    ''' </summary>
    Public Function ChangeColorBrightness(color As Color, correctionFactor As Single) As Color
        Dim red As Single = CSng(color.R)
        Dim green As Single = CSng(color.G)
        Dim blue As Single = CSng(color.B)

        ' Negative factors scale each channel toward 0: factor -0.5 turns red 200 into 100, and -1
        ' gives black.
        If correctionFactor < 0 Then
            correctionFactor = 1 + correctionFactor
            red *= correctionFactor
            green *= correctionFactor
            blue *= correctionFactor
        Else
            ' Positive factors move each channel toward 255 by that fraction: factor 0.5 turns 100
            ' into 177.5, which CInt rounds to 178, and 1 gives white.
            red = (255 - red) * correctionFactor + red
            green = (255 - green) * correctionFactor + green
            blue = (255 - blue) * correctionFactor + blue
        End If

        ' Factors outside -1 to 1 push channels outside 0 to 255, and Color.FromArgb then throws;
        ' 1.5 applied to 100 gives 332.5.
        Return Color.FromArgb(color.A, CInt(red), CInt(green), CInt(blue))
    End Function

    ''' <summary>
    ''' Sends the text behind the ##~ prefix as a raw command; any failure is ignored so a comment
    ''' never interrupts the caller.
    ''' </summary>
    Public Sub AddComment(text As String)
        Try
            _sInput.CallAndHandleCommands("##~ " + text)
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "Settings"
    ''' <summary>
    ''' Sets length and force for METRIC (m, kN) or IMPERIAL (ft, lbf); any other UNIT_TYPE leaves
    ''' them as they are.
    ''' </summary>
    Public Function SetPrinotecModelUnits(unitType As GeneralDEF.UNIT_TYPE, unitTime As String) As String
        Select Case unitType
            Case UNIT_TYPE.METRIC
                _gInput.Project.UnitLength.StrValue = "m"
                _gInput.project.UnitForce.StrValue = "kN"
            Case UNIT_TYPE.IMPERIAL
                _gInput.Project.UnitLength.StrValue = "ft"
                _gInput.project.UnitForce.StrValue = "lbf"
        End Select

        ' Length and force are already written when a time unit is rejected, so a rejected call
        ' still changes them. Example: "week" returns ErrorString upper-cased, ": ", then
        ' TimeUnitNotSupported with its placeholder replaced by week.
        Select Case unitTime
            Case "s", "min", "day"
                _gInput.Project.UnitTime.StrValue = unitTime
            ' "hr" is the only unit renamed, to "h"; s, min and day pass through unchanged.
            Case "hr"
                _gInput.Project.UnitTime.StrValue = "h"
            Case Else
                Dim newmsg = _timeUnitNotSupported.Replace("<TIMEUNIT>", unitTime)
                Return _error.ToUpper() + ": " + newmsg
        End Select

        Return "OK"

    End Function

#End Region

#Region "Geometry"

    ''' <summary>
    ''' Switches to structures mode, optionally resets the soil contour to the box, then sends each
    ''' non-empty polygon. Returns False on any exception; polygons sent before it stay in the
    ''' project.
    ''' </summary>
    Public Function CreatePrinotecPolygons(polys As IEnumerable(Of Polygon2d), Optional bbox As BoundingBox2d = Nothing) As Boolean
        Try
            _gInput.gotostructures()

            ' Like every numeric call in this class, the sends run inside the
            ' InvariantCulture.AsCurrentCulture() scope.
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                If bbox IsNot Nothing Then
                    ' The corners go in the order MinX, MinY, MaxX, MaxY.
                    _gInput.SoilContour.initializerectangular(bbox.MinX, bbox.MinY, bbox.MaxX, bbox.MaxY)
                End If
                Dim pidList As New List(Of String)
                Dim pidToNameMaterialMap As New Dictionary(Of String, String)

                For Each p In polys
                    ' Empty polygons are skipped rather than sent.
                    If p.Count > 0 Then
                        _gInput.polygon(p)
                    End If
                Next

            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loops from 1 to numRetries - 1, so the default 3 allows two SetMaterial attempts, and a
    ''' value of 1 or less makes none and returns False.
    ''' </summary>
    Public Function SetMaterialWithRetry(idx As Integer, soilName As String, Optional numRetries As Integer = 3) As Boolean
        For i As Integer = 1 To numRetries - 1
            If SetMaterial(idx, soilName) Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Assigns the first material whose name matches to Soils(idx), comparing Identification on
    ''' Material X servers and MaterialName on legacy ones. Returns False both when nothing matches
    ''' and when any call throws.
    ''' </summary>
    Public Function SetMaterial(idx As Integer, soilName As String) As Boolean
        Try
            If _materialXSupport Then
                For i As Integer = 0 To _gInput.Materials.count - 1
                    Dim soil = _gInput.Materials(i)
                    If soil.Identification = soilName Then
                        _gInput.Soils(idx).Material = soil
                        Return True
                    End If
                Next
            Else
                For i As Integer = 0 To _gInput.Materials.count - 1
                    Dim soil = _gInput.Materials(i)
                    If soil.MaterialName = soilName Then
                        _gInput.Soils(idx).Material = soil
                        Return True
                    End If
                Next
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' success starts False and GetExistingMaterial sets it only on a match, so an absent name uses
    ''' every attempt and ends with Nothing; with the default 3 that is two full scans.
    ''' </summary>
    Public Function GetExistingMaterialWithRetry(materialName As String, ByRef blnPreExisting As Boolean, Optional numRetries As Integer = 3) As Object
        Dim existingMaterial As Object = Nothing
        Dim success As Boolean = False
        For i As Integer = 1 To numRetries - 1
            existingMaterial = GetExistingMaterial(materialName, blnPreExisting, success)
            If success AndAlso existingMaterial IsNot Nothing Then Return existingMaterial
        Next

        Return existingMaterial
    End Function

    ''' <summary>
    ''' Scans Materials in order and returns the first with the given name, setting both flags True.
    ''' No match returns Nothing with blnPreExisting False and blnSuccess left as the caller passed
    ''' it; an exception sets blnSuccess False.
    ''' </summary>
    Public Function GetExistingMaterial(materialName As String, ByRef blnPreExisting As Boolean, ByRef blnSuccess As Boolean) As Object
        blnPreExisting = False

        Try
            If _materialXSupport Then
                For i As Integer = 0 To _gInput.Materials.count - 1
                    Dim matli As Object = _gInput.Materials(i)
                    If matli.Identification = materialName Then
                        blnPreExisting = True
                        blnSuccess = True
                        Return matli
                    End If
                Next
            Else
                For i As Integer = 0 To _gInput.Materials.count - 1
                    Dim matli As Object = _gInput.Materials(i)
                    If matli.MaterialName = materialName Then
                        blnPreExisting = True
                        blnSuccess = True
                        Return matli
                    End If
                Next
            End If

        Catch ex As Exception
            blnSuccess = False
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Creates the PRINOTEC soil material for an LE soil, named after the soil, unless a material of
    ''' that name already exists. Strength models with no PRINOTEC counterpart become Mohr-Coulomb
    ''' from the soil's general cohesion and friction angle, with a line in results.
    ''' </summary>
    Public Function CreatePrinotecSoilMaterial(soil As OneSoil, ByRef results As List(Of String)) As Object
        ' An existing material of the same name is reused as it is, even if its parameters differ
        ' from this soil, and no note is added.
        Dim blnPreExisting As Boolean = False
        Dim existing = GetExistingMaterialWithRetry(soil.SoilName, blnPreExisting)
        If existing IsNot Nothing Then Return existing

        Dim general = soil.SoilSettings_General
        ' Arguments are flat key/value pairs. Comments carries the strength index as text, and
        ' Colour carries CustomColor in its Win32 form, which CreateRenleLorMaterials converts
        ' back.
        Dim args As New List(Of Object) From {C_IDENTIFICATION, soil.SoilName, C_COMMENTS, soil.MaterialStrengthIndex.ToString(),
                                              "gammaUnsat", general.UnitWeight, "Colour", ColorTranslator.ToWin32(soil.CustomColor)}
        Dim strength = If(soil.aSlopeSoil Is Nothing, Nothing, soil.aSlopeSoil.MaterialStrength)
        Dim note As String = Nothing
        ' Without a Slope_Soil or its MaterialStrength the selection runs on Non_Strength instead
        ' of the soil's own index.
        Select Case If(strength Is Nothing, Constant.MATERIAL_STRENGTH_INDEX.Non_Strength, soil.MaterialStrengthIndex)
            Case Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                ' Plain Mohr-Coulomb leaves note Nothing, so it adds no line to results.
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", strength.MorhCoulomb.c, "phi", strength.MorhCoulomb.Phai})
            Case Constant.MATERIAL_STRENGTH_INDEX.Frictional_Undrained
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", strength.FrictionalUndrained.c, "phi", strength.FrictionalUndrained.Phi})
                note = _conversionFrictionalUndrained
            Case Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength
                ' Total stress approach: the undrained strength as cohesion, no friction.
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", general.Cohesion, "phi", 0.0})
                note = _totalStressApproachUndrained
            Case Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                ' The strength at the top of the layer, no increase with depth.
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", strength.DepthDependent.Topc, "phi", 0.0})
                note = _totalStressApproachUndrainedTopLayer
            Case Constant.MATERIAL_STRENGTH_INDEX.SHANSEP
                ' SHANSEP keeps only the general cohesion, like plain undrained strength.
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", general.Cohesion, "phi", 0.0})
                note = _totalStressApproachSHANSEP
            Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model
                ' Hoek-Brown values go under the version-dependent keys C_SIGMA_CI, C_MI and
                ' C_GSI.
                args.AddRange({"SoilModel", SOILMODEL_HOEK_BROWN, C_SIGMA_CI, strength.HoekBrown.UCS, C_MI, strength.HoekBrown.mi, C_GSI, strength.HoekBrown.GSI})
                note = _conversionHoekBrown
            Case Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Gen
                args.AddRange({"SoilModel", SOILMODEL_HOEK_BROWN, C_SIGMA_CI, strength.HoekBrown_Gen.UCS, C_MI, strength.HoekBrown_Gen.mi, C_GSI, strength.HoekBrown_Gen.GSI})
                note = _conversionHoekBrown
            ' The range covers every index value from Unsaturated_Soil_Phib up to
            ' Unsaturated_Soil_Vilar, plus the three listed singly.
            Case Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Phib To Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Vilar,
                 Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Khalili, Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_Soil_Bao,
                 Constant.MATERIAL_STRENGTH_INDEX.Unsaturated_User_Defined
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", general.Cohesion, "phi", general.FrictionAngle})
                note = _notAllParametersIncludedUnsaturated
            ' Every remaining index becomes Mohr-Coulomb from the general cohesion and friction
            ' angle.
            Case Else
                args.AddRange({"SoilModel", SOILMODEL_MOHR_COULOMB, "cref", general.Cohesion, "phi", general.FrictionAngle})
                note = _soilModelNotSupported
        End Select

        Try
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                ' A command that makes one object returns that object itself.
                Dim material = _gInput.soilmat(args)
                ' Example: InfoString "Info" and a Hoek-Brown soil Rock give "INFO: " followed by
                ' the Hoek-Brown note, " - " and Rock.
                If note IsNot Nothing Then results.Add(_info.ToUpper() + ": " + note + " - " + soil.SoilName)
                Return material
            End Using
        Catch ex As Exception
            ' A failure is reported for this soil alone and Nothing is returned, so the caller can
            ' go on to the next soil.
            results.Add(_error.ToUpper() + ": " + _notCopied + " - " + soil.SoilName + " - " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the PRINOTEC structure material for an LE support property, named after it, unless
    ''' one of that name exists: end anchors and soil nails become anchor materials, geotextiles
    ''' geogrid materials. Other support types return Nothing.
    ''' </summary>
    Public Function CreatePrinotecSupportMaterial(support As SUPPORT_PROPERTIES, ByRef results As List(Of String)) As Object
        ' The name check runs before the type check, so an existing material with this name is
        ' returned even for a support type that would otherwise give Nothing.
        Dim blnPreExisting As Boolean = False
        Dim existing = GetExistingMaterialWithRetry(support.supportName, blnPreExisting)
        If existing IsNot Nothing Then Return existing

        Dim command As String
        Dim matError As String
        ' Each support material starts with its name and C_STRUCT_MAT_TYPE set to
        ' C_STRUCT_MAT_TYPE_EP, i.e. Elastoplastic on Material X servers and Elasticity "1" on
        ' legacy ones.
        Dim args As New List(Of Object) From {C_IDENTIFICATION, support.supportName, C_STRUCT_MAT_TYPE, C_STRUCT_MAT_TYPE_EP}
        Select Case support.supportType
            Case Slope_DEF.SUPPORT_TYPE.END_ANCHORED
                ' End anchors and soil nails both become anchor materials with capacity as
                ' FMaxTens and spacing as Lspacing, the keys CreateRenleLorSupportProperty reads
                ' back.
                command = "anchormat"
                matError = _createN2NAnchorMatError
                args.AddRange({"FMaxTens", support.endAnchored.capacity, "Lspacing", support.endAnchored.spacing})
            Case Slope_DEF.SUPPORT_TYPE.SOIL_NAIL
                command = "anchormat"
                matError = _createN2NAnchorMatError
                args.AddRange({"FMaxTens", support.soilNail.tensileCapacity, "Lspacing", support.soilNail.spacing})
            Case Slope_DEF.SUPPORT_TYPE.GEOTEXTILE
                command = "geogridmat"
                matError = _createGeogridMatError
                ' Tensile strength goes in as EA1, which CreateRenleLorSupportProperty reads back
                ' as tensileStrength.
                args.AddRange({"EA1", support.geotextile.tensileStrength})
            Case Else
                Return Nothing
        End Select

        Try
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                ' CallByName invokes the chosen command by name on the late-bound object, so
                ' anchormat and geogridmat share this one call and its error handling.
                Return CallByName(_gInput, command, CallType.Method, args)
            End Using
        Catch ex As Exception
            results.Add(_error.ToUpper() + ": " + matError.Replace("<SUPPORTNAME>", support.supportName) + " - " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Sends all points in a single call; False on any exception.
    ''' </summary>
    Public Function CreatePoints(points As IList(Of Vector3d)) As Boolean

        Try
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                _gInput.Point(points)
            End Using
            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Sends Fy before Fx by key; exceptions are ignored, so the caller gets no sign that the load
    ''' was not created.
    ''' </summary>
    Public Sub CreatePointLoad(actingPoint As SIMPLE_2D_POINT_D, Fy As Double, Fx As Double)
        Try
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                _gInput.pointload(actingPoint, "Fy", Fy, "Fx", Fx)
            End Using

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' distribution True sends Uniform and False sends Linear; each component goes under its own
    ''' key, start before end. Exceptions are ignored as in CreatePointLoad.
    ''' </summary>
    Public Sub CreateLineLoad(startPoint As SIMPLE_2D_POINT_D, endPoint As SIMPLE_2D_POINT_D, qx_Start As Double, qy_Start As Double, qx_End As Double, qy_End As Double, distribution As Boolean)
        Try
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                _gInput.lineload(startPoint, endPoint, "qx_start", qx_Start, "qy_start", qy_Start, "qx_end", qx_End, "qy_end", qy_End, "distribution", If(distribution, "Uniform", "Linear"))
            End Using

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds a nurbssurface command as text and sends it through the proxy; False on any
    ''' exception.
    ''' </summary>
    Public Function CreateNurbsSurface(points As IList(Of Vector3d), nx As Integer, ny As Integer, bb As BoundingBox2d, minDegree As Integer, maxDegree As Integer, continuity As String) As Boolean
        Try

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                Dim pointstring = PointsToString(points)
                ' String interpolation formats numbers with the thread's current culture, which is
                ' why the text is built inside the Using. Example: box 0,0 to 10,5, nx 4, ny 3,
                ' degrees 1 and 3, continuity C1 and one point (0, 0, 1) give nurbssurface (0 0 0)
                ' (10 5 0) 4 3 1 3 "C1" (0, 0, 1).
                _sInput.CallAndHandleCommands($"nurbssurface ({bb.MinX} {bb.MinY} 0) ({bb.MaxX} {bb.MaxY} 0) {nx} {ny} {minDegree} {maxDegree} ""{continuity}"" {PointsToString(points)}")
            End Using
            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Goes to flow mode, then to stages, creates a water level from the polyline and names it by
    ''' blnFinalWt; False on any exception.
    ''' </summary>
    Public Function SetPrinotecWaterTable(line As Polygon2d, blnFinalWt As Boolean) As Boolean
        Try
            _gInput.gotoflow()
            _gInput.gotostages()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                Dim waterLine = _gInput.waterlevel(line)
                If blnFinalWt Then
                    waterLine.Name = "Final_WaterTable"
                Else
                    waterLine.Name = "Initial_WaterTable"
                End If

            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other creators this has no Try, so exceptions reach the caller; otherwise it
    ''' returns True, boxed as Object since no return type is declared.
    ''' </summary>
    Public Function CreatePrinotecEndAnchor(startPt As SIMPLE_2D_POINT_D, dX As Double, dY As Double, Optional material As Object = Nothing)
        ' Mode 1 is treated as already being in structures; any other mode switches there first.
        If _gInput.Project.Mode <> 1 Then _gInput.gotoStructures()

        Using (CultureInfo.InvariantCulture.AsCurrentCulture())
            Dim s = _gInput.fixedEndAnchor(startPt)
            ' The element at index 1 of the returned result gets direction and material; material
            ' is assigned even when it is Nothing.
            s(1).Direction_x = dX
            s(1).Direction_y = dY
            s(1).Material = material
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Names the element at index 3 of the result after the support and attaches material only when
    ''' one is given; returns the whole result, or Nothing after adding an error line.
    ''' </summary>
    Public Function CreatePrinotecGeoGrid(supportName As String, ByRef results As List(Of String), startPt As SIMPLE_2D_POINT_D, endPt As SIMPLE_2D_POINT_D, Optional material As Object = Nothing)
        Try
            If _gInput.Project.Mode <> 1 Then _gInput.gotoStructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                Dim s = _gInput.geoGrid(startPt, endPt)
                s(3).Name = supportName
                If material IsNot Nothing Then s(3).Material = material
                Return s
            End Using

        Catch ex As Exception
            Dim newMsg = _createGeogridError.Replace("<SUPPORTNAME>", supportName)
            results.Add(_error.ToUpper() + ": " + newMsg + " - " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Same steps as CreatePrinotecGeoGrid for a node-to-node anchor, reporting with the N2N anchor
    ''' error text.
    ''' </summary>
    Public Function CreatePrinotecNodeToNodeAnchor(supportName As String, ByRef results As List(Of String), startPt As SIMPLE_2D_POINT_D, endPt As SIMPLE_2D_POINT_D, Optional material As Object = Nothing)
        Try
            If _gInput.Project.Mode <> 1 Then _gInput.gotoStructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                Dim s = _gInput.n2nanchor(startPt, endPt)
                s(3).Name = supportName
                If material IsNot Nothing Then s(3).Material = material
                Return s
            End Using

        Catch ex As Exception
            Dim newMsg = _createN2NAnchorError.Replace("<SUPPORTNAME>", supportName)
            results.Add(_error.ToUpper() + ": " + newMsg + " - " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Creates an embedded beam between the points, names and equips the element at index 3, and
    ''' returns the whole result, or Nothing after adding an error line.
    ''' </summary>
    Public Function CreatePrinotecEmbeddedAnchor(supportName As String, ByRef results As List(Of String), startPt As SIMPLE_2D_POINT_D, endPt As SIMPLE_2D_POINT_D, connection As AnchorConnection, Optional material As Object = Nothing, Optional percentBonded As Double = 100.0) As Object
        Try
            If _gInput.Project.Mode <> 1 Then _gInput.gotoStructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                Dim s = _gInput.embeddedbeam(startPt, endPt)
                ' The name gets a _bonded suffix, so support Nail1 becomes Nail1_bonded.
                s(3).Name = supportName & "_bonded"
                If material IsNot Nothing Then s(3).Material = material
                ' Below full bonding the beam becomes a grout body and connection is not applied;
                ' at 100 or more the connection member's name (Free, Hinged or Rigid) is set.
                ' Example: percentBonded 60 gives Grout Body.
                If percentBonded < 100.0 Then
                    s(3).Behaviour = "Grout Body"
                Else
                    s(3).Connection = connection.ToString
                End If
                Return s
            End Using

        Catch ex As Exception
            Dim newMsg = _createEmbeddedBeamError.Replace("<SUPPORTNAME>", supportName)
            results.Add(_error.ToUpper() + ": " + newMsg + " - " + ex.Message)
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True, or False when the connection call throws; both boxed as Object.
    ''' </summary>
    Public Function ConnectAnchors(anchor1 As Object, anchor2 As Object)
        Try
            _gInput.connection(anchor1, anchor2)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Same mode steps as SetPrinotecWaterTable; piezoNumber "2" names the level PiezometricLine_2.
    ''' </summary>
    Public Function SetPrinotecPiezometricLine(line As Polygon2d, piezoNumber As String) As Boolean
        Try
            _gInput.gotoflow()
            _gInput.gotostages()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                Dim waterLine = _gInput.waterlevel(line)
                waterLine.Name = "PiezometricLine_" & piezoNumber
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Switches to mesh mode and meshes with the fixed argument 0.033. No Try: exceptions reach the
    ''' caller, otherwise the result is True.
    ''' </summary>
    Public Function SetupForAnalysis() As Boolean
        _gInput.GoToMesh()

        Using (CultureInfo.InvariantCulture.AsCurrentCulture())
            _gInput.Mesh(0.033)
        End Using

        Return True
    End Function

#End Region

#Region "Calculation"

    ''' <summary>
    ''' Sets the title, turns backslashes in projectPath into forward slashes and appends modelName
    ''' with no separator, so projectPath must end with one. Example: out\models\ and slope1 give
    ''' out/models/slope1. The title stays changed even when Save throws and False is returned.
    ''' </summary>
    Public Function SaveProject(projectPath As String, modelName As String) As Boolean
        Try
            _gInput.Project.Title = modelName
            projectPath = projectPath.Replace("\", "/") & modelName
            _gInput.Save(projectPath)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Switches to mesh mode, then calculates; False if either call throws.
    ''' </summary>
    Public Function Calculate() As Boolean
        Try
            _gInput.GoToMesh()
            _gInput.calculate()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Renlelor Geometry"

    ''' <summary>
    ''' Maps the project's length unit: mm, cm, m or km gives METRIC; in, ft or yd gives IMPERIAL;
    ''' anything else leaves UnitType unchanged.
    ''' </summary>
    Public Sub SetRenleLorUnitType(ds As SYMENIAFrontEndModelSource)
        Dim unitLength = _gInput.Project.UnitLength.strValue

        If unitLength = "mm" OrElse unitLength = "cm" OrElse unitLength = "m" OrElse unitLength = "km" Then
            ds.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.METRIC
        ElseIf unitLength = "in" OrElse unitLength = "ft" OrElse unitLength = "yd" Then
            ds.GlobalModelSettings.UnitType = GeneralDEF.UNIT_TYPE.IMPERIAL
        End If

    End Sub
    ''' <summary>
    ''' Only a model type of exactly planestrain counts as supported.
    ''' </summary>
    Public Function CheckPrinotecModelTypeSupported() As Boolean
        If _gInput.Project.ModelType.StrValue = "planestrain" Then
            Return True
        Else
            Return False
        End If


    End Function

    ''' <summary>
    ''' Appends one OneSoil to SoilInfoList for each soil material of the open project, with name,
    ''' unit weight, friction, cohesion and colour, and Mohr-Coulomb strength when the model is 2.
    ''' </summary>
    Public Function CreateRenleLorMaterials(datasource As SYMENIAFrontEndModelSource) As List(Of String)
        Dim errors As New List(Of String)
        Dim validSoil As String = ""

        Try
            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                ' Switches to soil mode before the materials are read.
                _gInput.gotoSoil()

                Dim numSoils As Integer
                If _materialXSupport Then
                    numSoils = _gInput.Materials.count
                Else
                    numSoils = _gInput.Materials.count
                End If
                For i = 0 To numSoils - 1
                    Dim curMaterial As Object
                    If _materialXSupport Then
                        curMaterial = _gInput.Materials(i)
                    Else
                        curMaterial = _gInput.Materials(i)
                    End If
                    ' Only soil materials are converted; other material types in the list are
                    ' skipped.
                    If curMaterial.PlxType = "SoilMat" Then
                        Dim material As New SVSFEModels.Materials.OneSoil(datasource)
                        ' Each soil gets a fresh unique index from the datasource and an empty
                        ' Slope_Soil to hold its strength.
                        material.SoilIndex = datasource.GetUniqueIndexID()
                        material.aSlopeSoil = New Slope_Soil


                        If _materialXSupport Then
                            validSoil = curMaterial.Identification.Value
                        Else
                            validSoil = curMaterial.MaterialName.Value
                        End If
                        material.SoilName = validSoil
                        material.SoilSettings_General.UnitWeight = curMaterial.gammaUnsat.value
                        material.SoilSettings_General.FrictionAngle = curMaterial.phi.value
                        material.SoilSettings_General.Cohesion = curMaterial.cref.value
                        ' Only SoilModel 2 gets a strength index and initialized strength; every
                        ' other model keeps the defaults of a new OneSoil beyond name, unit
                        ' weight, friction, cohesion and colour.
                        If curMaterial.SoilModel.Value = SOILMODEL_MOHR_COULOMB Then
                            material.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                            ' InitializeMaterial runs before c and Phai are written, so the values
                            ' just read take precedence over anything it sets.
                            MaterialStrength.InitializeMaterial(material, datasource.GlobalModelSettings.UnitType)
                            material.aSlopeSoil.MaterialStrength.MorhCoulomb.c = material.SoilSettings_General.Cohesion
                            material.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = material.SoilSettings_General.FrictionAngle
                        End If
                        material.FillColorName = SOIL_COLOR.CUSTOM_COLOR
                        ' The stored Win32 colour value is converted back with ColorTranslator,
                        ' the reverse of the conversion in CreatePrinotecSoilMaterial.
                        material.CustomColor = ColorTranslator.FromWin32(curMaterial.Colour.Value)
                        datasource.SoilInfoList.Add(material)

                    End If
                Next
            End Using
            Return errors
        Catch ex As Exception
            ' The first failure ends the loop; soils added before it stay in SoilInfoList, and
            ' validSoil holds the name last read, which belongs to the previous soil if the
            ' failure came before the name.
            errors.Add("Error:CreateRenleLorMaterials " & validSoil & ": " & ex.Message)
            Return errors
        End Try

    End Function


    ''' <summary>
    ''' Rebuilds regions in absolute coordinates from structure polygons, then from soil polygons.
    ''' numRegions rises by one per region without being reset, so it counts on from the caller's
    ''' value. The first failure ends the method with one error line and keeps regions already
    ''' added.
    ''' </summary>
    Public Function CreateRenleLorRegions(datasource As SYMENIAFrontEndModelSource, ByRef numRegions As Integer) As List(Of String)
        Dim errors As New List(Of String)
        Try
            'set the region
            _gInput.gotoStructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())

                ' Structure polygons come first, so their regions precede soil polygon regions in
                ' RegionInfoList.
                For i As Integer = 0 To _gInput.polygons.Count - 1
                    Dim polygon As Object = _gInput.polygons(i)
                    Dim theRegion As OneRegion = New OneRegion
                    theRegion.RegionName = polygon.Name.Value
                    'fill in all the vertices for the region
                    Dim thePoly As OneRegionPolygon
                    thePoly = New OneRegionPolygon(datasource)
                    Dim pointsObj = polygon.Points
                    ' Point coordinates are relative to the polygon's x and y; a polygon at (10,
                    ' 5) with a point (2, 3) gives a vertex at (12, 8).
                    Dim offsetXObj = polygon.x.value
                    Dim offsetYObj = polygon.y.value
                    For j As Integer = 0 To polygon.Points.count - 1
                        Dim modx = polygon.Points(j)
                        Dim x = modx.x.value + offsetXObj
                        Dim y = modx.y.value + offsetYObj
                        Dim myPoint = New OneRegionPoint()
                        myPoint.X = x
                        myPoint.Y = y
                        thePoly.AppendPoint(datasource, myPoint)

                    Next

                    theRegion.PolygonList.Add(thePoly)
                    datasource.RegionInfoList.Add(theRegion)
                    numRegions += 1
                Next

                ' Soil polygons are read from their Lines rather than their Points.
                For i As Integer = 0 To _gInput.soilpolygons.Count - 1
                    Dim polygon As Object = _gInput.soilpolygons(i)
                    Dim theRegion As OneRegion = New OneRegion
                    theRegion.RegionName = polygon.Name.Value
                    'fill in all the vertices for the region
                    Dim thePoly As OneRegionPolygon
                    thePoly = New OneRegionPolygon(datasource)
                    Dim pointsObj = polygon.Lines
                    Dim offsetXObj = polygon.x.value
                    Dim offsetYObj = polygon.y.value

                    ' The first line adds its First and Second points, each later line its Second,
                    ' and the last line is not read; a closed ring of four lines thus gives four
                    ' vertices.
                    For j = 0 To polygon.Lines.count - 2
                        Dim myPoint = New OneRegionPoint()
                        Dim modx = polygon.Lines(j)
                        If j = 0 Then
                            Dim x1 = modx.First.x.value + offsetXObj
                            Dim y1 = modx.First.y.value + offsetYObj
                            myPoint.X = x1
                            myPoint.Y = y1
                            thePoly.AppendPoint(datasource, myPoint)
                        End If
                        Dim x2 = modx.Second.x.value + offsetXObj
                        Dim y2 = modx.Second.y.value + offsetYObj
                        myPoint.X = x2
                        myPoint.Y = y2
                        thePoly.AppendPoint(datasource, myPoint)

                    Next

                    theRegion.PolygonList.Add(thePoly)
                    datasource.RegionInfoList.Add(theRegion)
                    numRegions += 1
                Next


            End Using
            Return errors
        Catch ex As Exception
            errors.Add("Error:CreateRenleLorRegions: " & ex.Message)
            Return errors
        End Try
    End Function

    ''' <summary>
    ''' Run this after CreateRenleLorRegions and CreateRenleLorMaterials, because regions are
    ''' matched by the names those methods stored and materials are looked up by name. Every region
    ''' with the matching name gets the index; a soil whose region name finds no match is ignored.
    ''' </summary>
    Public Function AssignMaterialsToRegions(datasource As SYMENIAFrontEndModelSource) As List(Of String)
        Dim errors As New List(Of String)
        Try

            _gInput.gotoSoil()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                For i As Integer = 0 To _gInput.Soils.count - 1
                    Dim soil As Object = _gInput.Soils(i)
                    Dim matName As String
                    If _materialXSupport Then
                        ' Material X servers name the material in Identification and legacy ones
                        ' in MaterialName, the same field CreateRenleLorMaterials used for the
                        ' soil names.
                        matName = soil.Material.Identification.Value
                    Else
                        matName = soil.Material.MaterialName.Value
                    End If
                    Dim regionName As String = ""
                    ' A soil layer takes the name of its first generated soil polygon and a
                    ' polygon its own name; any other parent leaves regionName empty, which only a
                    ' region with an empty name would match.
                    If soil.Parent.Value.PlxType = "Soillayer" Then
                        Dim polys As Object = soil.Parent.GeneratedSoilPolygons
                        For j As Integer = 0 To polys.Count - 1
                            regionName = polys(j).Name.Value
                            Exit For
                        Next j
                    ElseIf soil.Parent.Value.PlxType = "Polygon" Then
                        regionName = soil.Parent.Name.Value
                    End If

                    For k As Integer = 0 To datasource.RegionInfoList.Count - 1
                        Dim thisRegion As OneRegion = CType(datasource.RegionInfoList(k), OneRegion)
                        If thisRegion.RegionName = regionName Then
                            thisRegion.RegionSoilIndex = datasource.GetMaterialIndex(matName)
                        End If
                    Next

                Next
            End Using
            Return errors
        Catch ex As Exception
            errors.Add("Error:AssignMaterialsToRegions: " & ex.Message)
            Return errors
        End Try
    End Function

    ''' <summary>
    ''' Imports only the first user water level, as the single water table; with none, the
    ''' datasource is left as it was. Region piezometric settings are stamped on the regions present
    ''' at that moment.
    ''' </summary>
    Public Function CreateRenleLorWaterTable(model As SYMENIA.Model.LanroRenModel) As List(Of String)
        Dim errors As New List(Of String)
        Try
            Dim wt2dPoints As New List(Of SIMPLE_2D_POINT_D)

            Dim datasource As SYMENIAFrontEndModelSource = model.svFEModelDataSource

            ' Water levels are read in flow mode.
            _gInput.gotoflow()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                'check the global value first
                Dim globalWl = _gInput.Water.GlobalWaterLevel.Value

                'now for the local water level points
                If _gInput.UserWaterLevels.Count > 0 Then
                    Dim waterObj = _gInput.UserWaterLevels(0)
                    Dim offsetXObj = waterObj.x.Value
                    Dim offsetYObj = waterObj.y.Value
                    Dim parentObj = waterObj.Parent.Value
                    For i As Integer = 0 To waterObj.Points.count - 1
                        Dim modx = waterObj.Points(i)
                        ' Points are made absolute by adding the level's x and y, as for regions.
                        wt2dPoints.Add(New SIMPLE_2D_POINT_D(CDbl(modx.x.Value) + offsetXObj, CDbl(modx.y.Value) + offsetYObj))
                    Next

                    If datasource.WaterTable2DInfoList Is Nothing Then
                        ' The list is created on demand, so water tables already in it are kept
                        ' and this one is appended.
                        datasource.WaterTable2DInfoList = New ArrayList()
                    End If

                    Dim waterTable2D As OneFeature = New OneFeature(datasource, SVSFEModels.GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE)

                    ' Rows 0 and 1 of the 3-by-n array take X and Y, and row 2 stays 0; three
                    ' points give a 3 by 3 array.
                    Dim aWaterPoints(2, wt2dPoints.Count - 1) As Double
                    For nCount As Integer = 0 To wt2dPoints.Count - 1
                        aWaterPoints(0, nCount) = wt2dPoints(nCount).X
                        aWaterPoints(1, nCount) = wt2dPoints(nCount).Y
                    Next
                    waterTable2D.AddOnePolyline(model, wt2dPoints.Count, aWaterPoints)
                    datasource.WaterTable2DInfoList.Add(waterTable2D)
                    ' Pore-water pressure initial conditions switch to water surfaces, and every
                    ' region then points at water table number 1.
                    datasource.InitialCondition(IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1).ICType = INITIAL_CONDITION_TYPES.WATER_SURFACES

                    For i As Integer = 0 To datasource.RegionInfoList.Count - 1
                        CType(datasource.RegionInfoList(i), OneRegion).WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE
                        CType(datasource.RegionInfoList(i), OneRegion).WaterPiezoNumber = 1
                    Next

                End If

            End Using
            Return errors
        Catch ex As Exception
            errors.Add("Error: CreateRenleLorWaterTable: " & ex.Message)
            Return errors
        End Try
    End Function


#End Region

#Region "Slope Features"

    ''' <summary>
    ''' Appends each Prinotec point load to LineLoadList as a permanent LineLoad with magnitude,
    ''' orientation and a signed angle from the positive x axis.
    ''' </summary>
    Public Function CreateRenleLorSlopePointLoads(datasource As SYMENIAFrontEndModelSource) As List(Of String)
        Dim errors As New List(Of String)
        Try

            _gInput.gotostructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                For i As Integer = 0 To _gInput.PointLoads.Count - 1
                    Dim Fx As Double = _gInput.PointLoads(i).Fx.VAlue
                    Dim Fy As Double = _gInput.PointLoads(i).Fy.VAlue
                    Dim loc = _gInput.PointLoads(i).Parent

                    Dim pointMagnitude As Double
                    Dim pointAngle As Double = 90
                    Dim thisPointLoad As SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad
                    If datasource.slpSlope2D.LineLoadList Is Nothing Then
                        datasource.slpSlope2D.LineLoadList = New System.Collections.Generic.List(Of SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad)
                    End If


                    ' Example: Fx -3 and Fy -4 give magnitude 5 and a base angle of 53.13, turned
                    ' below into -126.87.
                    pointMagnitude = Math.Sqrt((Fx * Fx) + (Fy * Fy))
                    ' Atan2 of the absolute components gives 0 to 90 degrees; Fx 0 keeps 90, which
                    ' selects Vertical. pointAngle is declared inside the loop, so it restarts at
                    ' 90 for each load.
                    If Fx <> 0 Then
                        pointAngle = Math.Atan2(Math.Abs(Fy), Math.Abs(Fx)) * 180 / Math.PI
                    End If

                    thisPointLoad = New SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad
                    thisPointLoad.ActingPoint = New SIMPLE_2D_POINT_D(CDbl(loc.x.value), CDbl(loc.y.value))
                    thisPointLoad.Magnitude = pointMagnitude

                    ' Horizontal needs angle 0 and Fx positive; a leftward horizontal load (angle
                    ' 0, Fx negative) becomes Angle_from_Horizontal, and Fx 0 gives Vertical.
                    If pointAngle <> 90 Then
                        If pointAngle = 0 AndAlso Fx > 0 Then
                            thisPointLoad.Orientation = Constant.LOAD_ORIENTATION.Horizontal
                        ElseIf Fx <> 0 Then
                            thisPointLoad.Orientation = Constant.LOAD_ORIENTATION.Angle_from_Horizontal
                        End If
                    Else
                        thisPointLoad.Orientation = Constant.LOAD_ORIENTATION.Vertical
                    End If

                    ' Turns the 0 to 90 angle into a signed direction: loads pointing down get
                    ' negative angles, leftward ones go past 90. Examples: (3, 4) stays 53.13,
                    ' (-3, 4) gives 126.87, (-5, 0) gives 180 and (0, -10) gives -90.
                    If Fy < 0 Then
                        If Fx < 0 Then
                            pointAngle = -(180 - pointAngle)
                        Else
                            pointAngle = -(pointAngle)
                        End If
                    ElseIf Fy > 0 Then
                        If Fx < 0 Then
                            pointAngle = 180 - pointAngle
                        End If
                    Else
                        If Fx < 0 Then
                            pointAngle = pointAngle + 180
                        End If
                    End If

                    ' Every imported load is permanent, gets a fresh unique ID and is marked set.
                    thisPointLoad.LoadAction = SVSFEModels.EvneRa.Common.Eurocode7.LOAD_ACTION.PERMANENT
                    thisPointLoad.loadID = datasource.GetUniqueIndexID()
                    thisPointLoad.blnSet = True
                    thisPointLoad.Anglefrom = pointAngle

                    datasource.slpSlope2D.LineLoadList.Add(thisPointLoad)
                Next

            End Using
            Return errors
        Catch ex As Exception
            errors.Add("Error:CreateRenleLorSlopePointLoads: " & ex.Message)
            Return errors
        End Try
    End Function

    ''' <summary>
    ''' Appends each Prinotec line load to DistributedLoadList, taking direction from the start
    ''' components and reporting when the end direction differs.
    ''' </summary>
    Public Function CreateRenleLorSlopeDistributedLoads(datasource As SYMENIAFrontEndModelSource) As List(Of String)
        Dim errors As New List(Of String)
        Try
            _gInput.gotostructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())
                For i As Integer = 0 To _gInput.LineLoads.Count - 1
                    Dim Fx_S As Double
                    Dim Fy_S As Double
                    Dim Fx_E As Double
                    Dim Fy_E As Double

                    Dim startAngle As Double = 90
                    Dim endAngle As Double = 90

                    ' The load's parent line gives the two end points.
                    Dim loc = _gInput.LineLoads(i).Parent
                    Dim start = loc.First.value
                    Dim [end] = loc.Second.value
                    Dim startPt As New SIMPLE_2D_POINT_D(CDbl(start.x.value), CDbl(start.y.value))
                    Dim endPt As New SIMPLE_2D_POINT_D(CDbl([end].x.value), CDbl([end].y.value))

                    Dim qx = _gInput.LineLoads(i)

                    Fx_S = CDbl(qx.qx_start.value)
                    Fy_S = CDbl(qx.qy_start.value)

                    Fx_E = CDbl(qx.qx_end.value)
                    Fy_E = CDbl(qx.qy_end.value)

                    ' Start and end angles are found like point-load angles: 0 to 90 from absolute
                    ' components, and 90 when the x component is 0.
                    If Fx_S <> 0 Then
                        startAngle = Math.Atan2(Math.Abs(Fy_S), Math.Abs(Fx_S)) * 180 / Math.PI

                    End If
                    If Fx_E <> 0 Then
                        endAngle = Math.Atan2(Math.Abs(Fy_E), Math.Abs(Fx_E)) * 180 / Math.PI
                    End If

                    Dim name = qx.Name.value
                    Dim distribution = qx.Distribution.StrValue


                    If datasource.slpSlope2D.DistributedLoadList Is Nothing Then
                        datasource.slpSlope2D.DistributedLoadList = New List(Of SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad)
                    End If

                    Dim loadList = datasource.slpSlope2D.DistributedLoadList
                    Dim newLoad As New SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad()

                    newLoad.loadID = datasource.GetUniqueIndexID()
                    newLoad.ActingPoint_S = startPt
                    newLoad.ActingPoint_E = endPt
                    newLoad.blnSet = True

                    ' Only a distribution read as linear keeps q_end; any other distribution
                    ' repeats the start magnitude at the end.
                    newLoad.MagnitudeOfSP = qx.q_start.value
                    newLoad.MagnitudeOfEP = If(distribution = "linear", qx.q_end.value, newLoad.MagnitudeOfSP)

                    newLoad.LoadAction = SVSFEModels.EvneRa.Common.Eurocode7.LOAD_ACTION.PERMANENT

                    If startAngle <> 90 Then
                        If startAngle = 0 AndAlso Fx_S > 0 Then
                            newLoad.Orientation = Constant.LOAD_ORIENTATION.Horizontal
                        ElseIf Fx_S <> 0 Then
                            newLoad.Orientation = Constant.LOAD_ORIENTATION.Angle_from_Horizontal
                        End If
                    Else
                        newLoad.Orientation = Constant.LOAD_ORIENTATION.Vertical
                    End If

                    ' Angles are compared to one decimal; a mismatch adds a line to errors, but
                    ' the load is still imported. 45.0 and 45.04 match, 45.0 and 45.1 do not.
                    If Math.Round(endAngle, 1) <> Math.Round(startAngle, 1) Then
                        errors.Add("End angle does not match start angle for Prinotec Line Load:" & name & ". Imported based on start angle.")
                    End If


                    ' Same quadrant turn as for point loads, using only the start components.
                    If Fy_S < 0 Then
                        If Fx_S < 0 Then
                            startAngle = -(180 - startAngle)
                        Else
                            startAngle = -(startAngle)
                        End If
                    ElseIf Fy_S > 0 Then
                        If Fx_S < 0 Then
                            startAngle = 180 - startAngle
                        End If
                    Else
                        If Fx_S < 0 Then
                            startAngle = startAngle + 180
                        End If
                    End If


                    ' LinesList takes the start point twice, then the end point twice.
                    If newLoad.LinesList Is Nothing Then newLoad.LinesList = New List(Of SIMPLE_2D_POINT_D)
                    newLoad.LinesList.Add(newLoad.ActingPoint_S)
                    newLoad.LinesList.Add(newLoad.ActingPoint_S)
                    newLoad.LinesList.Add(newLoad.ActingPoint_E)
                    newLoad.LinesList.Add(newLoad.ActingPoint_E)
                    newLoad.Anglefrom = startAngle

                    newLoad.Orientation = Constant.LOAD_ORIENTATION.Angle_from_Horizontal

                    ' True only for a distribution read as exactly uniform.
                    newLoad.blnConstantChecked = distribution = "uniform"


                    loadList.Add(newLoad)
                Next

            End Using
            Return errors
        Catch ex As Exception
            errors.Add("Error:CreateRenleLorSlopeDistributedLoads: " & ex.Message)
            Return errors
        End Try
    End Function

    ''' <summary>
    ''' Imports end anchors, geogrids and node-to-node anchors, in that order, each as a new support
    ''' property plus a SUPPORT placed on a region boundary.
    ''' </summary>
    Public Function CreateRenleLorSupports(ds As LanroRenModel) As List(Of String)
        Dim errors As New List(Of String)
        Try
            Dim sd = ds.svFEModelDataSource.slpSlope2D

            Dim support As SUPPORT_PROPERTIES = New SUPPORT_PROPERTIES()

            Dim supportAngle As Double = 90
            _gInput.gotostructures()

            Using (CultureInfo.InvariantCulture.AsCurrentCulture())

                'end anchored supports
                For i As Integer = 0 To _gInput.fixedendanchors.Count - 1
                    Dim s = _gInput.fixedendanchors(i)
                    Dim m = s.Material
                    Dim dX As Double = s.Direction_x.Value
                    Dim dY As Double = s.Direction_y.Value
                    Dim loc = s.Parent

                    ' Both lists are created on demand inside each loop, so supports are appended
                    ' to whatever the slope already held.
                    If sd.supportPropertyList Is Nothing Then
                        sd.supportPropertyList = New List(Of SUPPORT_PROPERTIES)
                    End If

                    ' Each support gets its own property even when several share one Prinotec
                    ' material; IDs run on from the list count, so two end anchors and a geogrid
                    ' get IDs 1, 2, 3 and names EndAnchor_1, EndAnchor_2, GeoTextile_1.
                    support = CreateRenleLorSupportProperty(Slope_DEF.SUPPORT_TYPE.END_ANCHORED, "EndAnchor_", i, m, sd.supportPropertyList.Count)
                    sd.supportPropertyList.Add(support)

                    If sd.SupportList Is Nothing Then
                        sd.SupportList = New List(Of SUPPORT)
                    End If

                    If dX <> 0 Then
                        supportAngle = Math.Atan2(Math.Abs(dY), Math.Abs(dX)) * 180 / Math.PI
                    End If

                    Dim locValue = s.Parent.value
                    ' The region comes from the anchor's start point; RegionID is one less than
                    ' the value PointOnRegionBoundary returns.
                    Dim idx = ds.svFEModelDataSource.PointOnRegionBoundary(locValue.x.value, locValue.y.value)


                    Dim newAnchor As New SUPPORT()
                    newAnchor.SupportID = ds.svFEModelDataSource.GetUniqueIndexID()
                    newAnchor.RegionID = idx - 1
                    newAnchor.PropertyID = support.supportPropertyID
                    ' Each imported support is placed as a single boundary reinforcement
                    ' (NumberofRF 1) and marked set and assigned.
                    newAnchor.SpaceIndex = REINFORCEMENT_SPACE.BOUNDARY
                    newAnchor.NumberofRF = 1
                    newAnchor.PointStart = New SIMPLE_2D_POINT_D(CDbl(loc.x.value), CDbl(loc.y.value))
                    ' The end is the start plus the direction vector: direction (2, -1) from (10,
                    ' 20) ends at (12, 19).
                    newAnchor.PointEnd = New SIMPLE_2D_POINT_D(newAnchor.PointStart.X + dX, newAnchor.PointStart.Y + dY)
                    If newAnchor.LinesList Is Nothing Then newAnchor.LinesList = New List(Of SIMPLE_2D_POINT_D)
                    newAnchor.LinesList.Add(newAnchor.PointStart)
                    newAnchor.LinesList.Add(newAnchor.PointEnd)

                    newAnchor.AngleFrom = supportAngle

                    newAnchor.blnSet = True
                    newAnchor.blnHaveBeenAssigned = True

                    sd.SupportList.Add(newAnchor)
                Next

                'geotextiles
                For i As Integer = 0 To _gInput.geogrids.count - 1
                    Dim s = _gInput.geogrids(i)
                    Dim m = s.Material
                    Dim loc = s.Parent
                    Dim begin = loc.First.value
                    Dim [end] = loc.Second.value

                    If sd.supportPropertyList Is Nothing Then
                        sd.supportPropertyList = New List(Of SUPPORT_PROPERTIES)
                    End If

                    support = CreateRenleLorSupportProperty(Slope_DEF.SUPPORT_TYPE.GEOTEXTILE, "GeoTextile_", i, m, sd.supportPropertyList.Count)
                    sd.supportPropertyList.Add(support)

                    If sd.SupportList Is Nothing Then
                        sd.SupportList = New List(Of SUPPORT)
                    End If

                    ' A geogrid's region is looked up from its first point.
                    Dim idx = ds.svFEModelDataSource.PointOnRegionBoundary(begin.x.value, begin.y.value)


                    'add the geotextile to the list
                    Dim geoText As New SUPPORT()
                    geoText.SupportID = ds.svFEModelDataSource.GetUniqueIndexID()
                    geoText.RegionID = idx - 1
                    geoText.PropertyID = support.supportPropertyID

                    geoText.SpaceIndex = REINFORCEMENT_SPACE.BOUNDARY
                    geoText.NumberofRF = 1
                    geoText.PointStart = New SIMPLE_2D_POINT_D(CDbl(begin.x.value), CDbl(begin.y.value))
                    geoText.PointEnd = New SIMPLE_2D_POINT_D(CDbl([end].x.value), CDbl([end].y.value))
                    If geoText.LinesList Is Nothing Then geoText.LinesList = New List(Of SIMPLE_2D_POINT_D)
                    geoText.LinesList.Add(geoText.PointStart)
                    geoText.LinesList.Add(geoText.PointEnd)

                    geoText.AngleFrom = supportAngle
                    geoText.blnSet = True
                    geoText.blnHaveBeenAssigned = True

                    sd.SupportList.Add(geoText)

                Next


                'node to node anchors
                For i As Integer = 0 To _gInput.NodeToNodeAnchors.count - 1
                    Dim s = _gInput.NodeToNodeAnchors(i)
                    Dim m = s.Material
                    Dim loc As Object = s.Parent

                    If sd.supportPropertyList Is Nothing Then
                        sd.supportPropertyList = New List(Of SUPPORT_PROPERTIES)
                    End If

                    Dim pt1 As Object = loc.First.value
                    Dim pt2 As Object = loc.Second.value

                    ' Node-to-node anchors come in as soil nails, matching
                    ' CreatePrinotecSupportMaterial, which sends soil nails out as anchor
                    ' materials.
                    support = CreateRenleLorSupportProperty(Slope_DEF.SUPPORT_TYPE.SOIL_NAIL, "SoilNail_", i, m, sd.supportPropertyList.Count)
                    sd.supportPropertyList.Add(support)

                    If sd.SupportList Is Nothing Then
                        sd.SupportList = New List(Of SUPPORT)
                    End If

                    Dim idx = ds.svFEModelDataSource.PointOnRegionBoundary(pt1.x.value, pt1.y.value)

                    Dim newNail As New SUPPORT()
                    newNail.SupportID = ds.svFEModelDataSource.GetUniqueIndexID()
                    newNail.RegionID = idx - 1
                    newNail.PropertyID = support.supportPropertyID
                    newNail.SpaceIndex = REINFORCEMENT_SPACE.BOUNDARY
                    newNail.NumberofRF = 1

                    newNail.PointStart = New SIMPLE_2D_POINT_D(CDbl(pt1.x.value), CDbl(pt1.y.value))
                    newNail.PointEnd = New SIMPLE_2D_POINT_D(CDbl(pt2.x.value), CDbl(pt2.y.value))
                    If newNail.LinesList Is Nothing Then newNail.LinesList = New List(Of SIMPLE_2D_POINT_D)
                    newNail.LinesList.Add(newNail.PointStart)
                    newNail.LinesList.Add(newNail.PointEnd)

                    newNail.AngleFrom = supportAngle
                    newNail.blnSet = True
                    newNail.blnHaveBeenAssigned = True

                    sd.SupportList.Add(newNail)
                Next
            End Using

            sd = Nothing

            Return errors
        Catch ex As Exception
            errors.Add("Error:CreateRenleLorSupports: " & ex.Message)
            Return errors
        End Try
    End Function
    ''' <summary>
    ''' Builds one SUPPORT_PROPERTIES named namePrefix plus the 1-based idx, with ID numSupportTypes
    ''' + 1, copying FMaxTens and Lspacing or EA1 from the late-bound material. A material of
    ''' Nothing makes those reads throw, which the calling method's Try turns into an error line.
    ''' Other types come back with default values.
    ''' </summary>
    Private Function CreateRenleLorSupportProperty(supportPropertyType As Slope_DEF.SUPPORT_TYPE, namePrefix As String, idx As Integer, material As Object, numSupportTypes As Integer) As SVSFEModels.EvneRa.Common.Slope_DEF.SUPPORT_PROPERTIES
        Dim support As New SUPPORT_PROPERTIES()

        Select Case supportPropertyType
            Case Slope_DEF.SUPPORT_TYPE.END_ANCHORED
                support.supportType = Slope_DEF.SUPPORT_TYPE.END_ANCHORED
                support.endAnchored = New SUPPORT_PROPERTIES_END_ANCHORED()
                support.supportName = namePrefix & (idx + 1).ToString()
                support.supportPropertyID = numSupportTypes + 1
                support.endAnchored.capacity = material.FMaxTens.value
                support.endAnchored.spacing = material.Lspacing.value
            Case Slope_DEF.SUPPORT_TYPE.GEOTEXTILE
                support.supportType = Slope_DEF.SUPPORT_TYPE.GEOTEXTILE
                support.geotextile = New SUPPORT_PROPERTIES_GEOTEXTILE()
                support.supportName = namePrefix & (idx + 1).ToString()
                support.supportPropertyID = numSupportTypes + 1
                support.geotextile.tensileStrength = material.EA1.value

            Case Slope_DEF.SUPPORT_TYPE.SOIL_NAIL
                support.supportType = Slope_DEF.SUPPORT_TYPE.SOIL_NAIL
                support.soilNail = New SUPPORT_PROPERTIES_SOIL_NAIL()
                support.supportName = namePrefix & (idx + 1).ToString()
                support.supportPropertyID = numSupportTypes + 1
                support.soilNail.tensileCapacity = material.FMaxTens.value
                support.soilNail.spacing = material.Lspacing.value
        End Select

        Return support
    End Function


    ''' <summary>
    ''' Joins X and Y with spaces, so (1, 2) and (3, 4) give "1 2 3 4"; numbers follow the current
    ''' culture.
    ''' </summary>
    Private Function PointsToString(points As IEnumerable(Of Vector2d)) As String
        Return String.Join(" ", points.Select(Function(p) $"{p.X} {p.Y}"))
    End Function

    ''' <summary>
    ''' Writes each point as (x, y, z), separated by spaces, for the nurbssurface command; numbers
    ''' follow the current culture.
    ''' </summary>
    Private Function PointsToString(points As IEnumerable(Of Vector3d)) As String
        Return String.Join(" ", points.Select(Function(p) $"({p.X}, {p.Y}, {p.Z})"))
    End Function

#End Region
    ''' <summary>
    ''' CreatePrinotecEmbeddedAnchor sends the member name as text, so renaming a member changes
    ''' what the server receives.
    ''' </summary>
    Public Enum AnchorConnection
        Free = 0
        Hinged = 1
        Rigid = 2
    End Enum
End Class
End Namespace
