' Holds the global chemical-transport options: which transport processes are on, how advection
' data is supplied, the FEHM Input region choices, the solute type, and the aqueous and gaseous
' fluid properties. Most members are plain serializable fields or pass-through properties. The
' GasDiffusion and fluid-material properties create their objects on first read, so callers never
' get Nothing from them. VWCPresent uses AdvectionControl to decide whether the linked advection
' file must be checked. The formula helpers build boundary-condition expression strings from the
' tunnel and well formulation types.
Imports System.Xml.Serialization
Imports SYMENIA.SYMENIAUtilities

Imports SYMENIA.SVSFEModels.Materials.SVFluid
Imports SYMENIA.SVSFEModels.SVFluid
Imports SYMENIA.SVSFEModels.SVSolid

Namespace SVSFEModels.ChemFlux

	''' <summary>
	''' General Chem Model Settings Class.
	''' General Chem Model Settings are Global Settings applicable to any Project and Model.
	'''
	''' </summary>
	<Serializable()> Public Class ChemModelSettings
		''' <summary>
		''' These are Shared and mutable, so one assignment changes the value seen by every
		''' instance. Shared fields are not part of any instance's serialized state.
		''' </summary>
		Public Shared BIG_TUNNEL As Double = 10000
		Public Shared BIG_WELL As Double = 10000


		''' <summary>
		''' AdvectionControl starts at Imported_from_SVFlux. VWCPresent inspects the advection file
		''' only for that value.
		''' </summary>
		<Serializable()> Public Enum ADVECTION_CONTROL
			Coupled_SVFlux = 0
			Imported_from_SVFlux = 1
			Constant_or_function = 2
		End Enum

		''' <summary>
		''' The values start at 1, so an unset zero would match no member. AdsMethod is therefore
		''' initialized to Linear explicitly.
		''' </summary>
		<Serializable()> Public Enum ADSORPTION_METHOD
			Linear = 1
			Freundlich = 2
			Langmuir = 3
			user_defined = 4
		End Enum

		<Serializable()> Public Enum FEHM_DISP_METHOD

			xyz = 0
			longitudinal_transverse = 1

		End Enum

		<Serializable()> Public Enum FEHM_DIFFUSION_METHOD

			CONSTANT = 0 'DFLM, DFVM
			FEHM_Millington_Quirk = 1 'Nufm_dfm_diff
			FEHM_Conca_Wright = 2
		End Enum

		''' <summary>
		''' Local Input Values:
		''' </summary>

		Public AdvectionControl As ChemModelSettings.ADVECTION_CONTROL = ChemModelSettings.ADVECTION_CONTROL.Imported_from_SVFlux

		'    Input File Info:
		Public Pmax As Double = -1 '  Maximum Pressure Head
		Public Cmax As Double = -1 '  Maximum Concentration
		Public AdsMethod As ADSORPTION_METHOD = ADSORPTION_METHOD.Linear

		Public IncludeIC As Boolean '    Yes: 1; No: 0
		Public xdiff As Boolean '  Dispersion in the X-direction: Yes: 1; No: 0
		Public ydiff As Boolean '  Dispersion in the Y-direction: Yes: 1; No: 0
		Public zdiff As Boolean '  Dispersion in the Z-direction: (Not used for Staggered scheme)
		Public d As Double '        Longitudinal Dispersitivity (L)
		Public e As Double '        Horizontal Transverse Dispersitivity (L)
		Public f As Double '        Vertical Transverse Dispersitivity (L)

		Public ImportedSVFluxProject As String
		Public ImportedProjectName As String
		Public ImportedSVFluxProblem As String
		Public ImportedSystem As GeneralDEF.SYSTEM_TYPE
		Public ImportedType As Integer
		Public ImportedDate As Date
		Public ImportedLength_Units As String
		Public ImportedTime_Units As String
		Public ImportedDescription As String

		'   FRONT Tracking Data:
		Public FRONT_Apply As Boolean = False
		Public FRONT_Criterion As String  ' Convergence requirement on the front criterion. (C-0.5)
		''' <summary>
		''' The constructor replaces this -1 with 0.1, so a newly constructed instance starts at
		''' 0.1.
		''' </summary>
		Public FRONT_Delta As Double = -1 '  Front Convergence criterion (Recommend typical input value as 0.1)


		''' <summary>
		''' VWCPresentInSpecifiedFile appends this name to Result_Files_Path. An empty name means no
		''' file is linked, and that check then returns False.
		''' </summary>
		Public AdvectionFile_New As String 'Name of the Advection File that is linked to Chem Transport Analysis
		''' <summary>
		''' VWCPresentInSpecifiedFile passes this, joined to Result_Files_Path, to NeedToReLink as
		''' the path of the original link.
		''' </summary>
		Public OriginalAdvectionFile_New As String 'Name of the Advection File that is linked to Chem Transport Analysis

		'-----Global Setting--------
		Public TunnelFormulationType As GeneralDEF.BC_WELL_TUNNEL = GeneralDEF.BC_WELL_TUNNEL.SQUARED
		''' <summary>
		''' GetWellFormula reads this when it is called, and SQUARED adds "^2" to the expression.
		''' TunnelFormulationType works the same way for GetTunnelFormula.
		''' </summary>
		Public WellFormulationType As GeneralDEF.BC_WELL_TUNNEL = GeneralDEF.BC_WELL_TUNNEL.SQUARED


		''' <summary>
		''' Dispersion and advection start enabled. Adsorption and decay start disabled through the
		''' Boolean default.
		''' </summary>
		Private _dispersion As Boolean = True
		Private _advection As Boolean = True
		Private _adsorption As Boolean
		Private _decay As Boolean
		Private _densityDependent As Boolean = False


		''' <summary>
		''' Holds the enum's zero value until New sets it to Aqueous.
		''' </summary>
		Private _soluteType As DISSOLVED_SOLUTE_TYPE

		Public Property SoluteType As DISSOLVED_SOLUTE_TYPE
			Get
				Return _soluteType
			End Get
			Set(value As DISSOLVED_SOLUTE_TYPE)
				_soluteType = value
			End Set
		End Property

		Public Property Dispersion() As Boolean
			Get
				Return _dispersion
			End Get

			Set(ByVal Value As Boolean)
				_dispersion = Value
			End Set
		End Property

		Public Property Advection() As Boolean
			Get
				Return _advection
			End Get

			Set(ByVal Value As Boolean)
				_advection = Value
			End Set
		End Property

		Public Property Adsorption() As Boolean
			Get
				Return _adsorption
			End Get

			Set(ByVal Value As Boolean)
				_adsorption = Value
			End Set
		End Property

		Public Property Decay() As Boolean
			Get
				Return _decay
			End Get

			Set(ByVal Value As Boolean)
				_decay = Value
			End Set
		End Property

		Public Property DensityDependent() As Boolean
			Get
				Return _densityDependent
			End Get
			Set(ByVal Value As Boolean)
				Me._densityDependent = Value
			End Set
		End Property

		''' <summary>
		''' Parameterless, as XmlSerializer requires. It sets the front criterion text, the 0.1
		''' front delta and the aqueous solute type before any deserialized values are applied.
		''' </summary>
		Public Sub New()
			FRONT_Criterion = "c-0.5"
			FRONT_Delta = 0.1
			_soluteType = DISSOLVED_SOLUTE_TYPE.Aqueous
		End Sub
#Region "FEHM Input"
		Private _FehmDispMethod As FEHM_DISP_METHOD = FEHM_DISP_METHOD.longitudinal_transverse
		Private _IncludeFehmReaction As Boolean = False
		Public FehmDiffLm As FEHM_DIFFUSION_METHOD = FEHM_DIFFUSION_METHOD.CONSTANT
		Public FehmDiffVm As FEHM_DIFFUSION_METHOD = FEHM_DIFFUSION_METHOD.CONSTANT

		''' <summary>
		''' Negative values are treated as invalid. The property setters store every negative as -1.
		''' </summary>
		Private _FehmDiffL As Double = 0.000000001
		Private _FehmDiffV As Double = 0.000000001
		Private _IncludeFehmGroup As Boolean = False
		Private _IncludeFehmCplx As Boolean = False

		Public Property FehmDispMethod() As FEHM_DISP_METHOD
			Get
				Return _FehmDispMethod
			End Get

			Set(ByVal Value As FEHM_DISP_METHOD)
				_FehmDispMethod = Value
			End Set
		End Property

		Public Property IncludeFehmReaction() As Boolean
			Get
				Return _IncludeFehmReaction
			End Get

			Set(ByVal Value As Boolean)
				_IncludeFehmReaction = Value
			End Set
		End Property

		''' <summary>
		''' A negative input collapses to -1, so any invalid value reads back as exactly -1. For
		''' example, setting -0.5 stores -1 and IsFehmDiffLValid returns False, while setting 0 is
		''' kept and is valid.
		''' </summary>
		Public Property FehmDiffL() As Double
			Get
				If _FehmDiffL < 0 Then
					Return -1
				Else
					Return _FehmDiffL
				End If
			End Get

			Set(ByVal Value As Double)
				If Value < 0 Then
					_FehmDiffL = -1
				Else
					_FehmDiffL = Value
				End If
			End Set
		End Property
		''' <summary>
		''' Uses the same negative test as the getter, so it is False exactly when the property
		''' reads -1.
		''' </summary>
		Public Function IsFehmDiffLValid() As Boolean
			If _FehmDiffL < 0 Then Return False
			Return True
		End Function
		''' <summary>
		''' Behaves the same as FehmDiffL: negatives are stored and returned as -1.
		''' </summary>
		Public Property FehmDiffV() As Double
			Get
				If _FehmDiffV < 0 Then
					Return -1
				Else
					Return _FehmDiffV
				End If
			End Get

			Set(ByVal Value As Double)
				If Value < 0 Then
					_FehmDiffV = -1
				Else
					_FehmDiffV = Value
				End If
			End Set
		End Property
		''' <summary>
		''' Equivalent to IsFehmDiffLValid, applied to the vapour value.
		''' </summary>
		Public Function IsFehmDiffVValid() As Boolean
			Return _FehmDiffV >= 0
		End Function

		Public Property IncludeFehmGroup() As Boolean
			Get
				Return _IncludeFehmGroup
			End Get

			Set(ByVal Value As Boolean)
				_IncludeFehmGroup = Value
			End Set
		End Property

		Public Property IncludeFehmCplx() As Boolean
			Get
				Return _IncludeFehmCplx
			End Get

			Set(ByVal Value As Boolean)
				_IncludeFehmCplx = Value
			End Set
		End Property

#End Region

		Private _gasDiffusion As GasDiffusion

		''' <summary>
		''' The getter creates a default GasDiffusion when none exists. Setting Nothing therefore
		''' yields a fresh default on the next read, and ConvertUnit relies on the getter never
		''' returning Nothing.
		''' </summary>
		Public Property GasDiffusion() As GasDiffusion
			Get
				If _gasDiffusion Is Nothing Then
					_gasDiffusion = New GasDiffusion
				End If
				Return _gasDiffusion
			End Get
			Set(ByVal Value As GasDiffusion)
				_gasDiffusion = Value
			End Set
		End Property


		''' <summary>
		''' Nullable, so "not entered" stays distinct from a weight of 0.
		''' </summary>
		Private _soluteMoleWeight As Double?
		Public Property SoluteMoleWeight As Double?
			Get
				Return _soluteMoleWeight
			End Get
			Set(ByVal Value As Double?)
				_soluteMoleWeight = Value
			End Set
		End Property


		Private _gasSoluteMoleWeight As Double?
		Public Property GasSoluteMoleWeight As Double?
			Get
				Return _gasSoluteMoleWeight
			End Get
			Set(ByVal Value As Double?)
				_gasSoluteMoleWeight = Value
			End Set
		End Property

		''' <summary>
		''' Has no backing field of its own. It reads and writes NormalDensity on
		''' AquFluidProperties, creating that material on first access, so both names show the same
		''' value.
		''' </summary>
		Public Property AquFluidDensity() As Single?
			Get
				Return AquFluidProperties.NormalDensity
			End Get

			Set(ByVal value As Single?)
				AquFluidProperties.NormalDensity = value
			End Set

		End Property

		Public Property GasFluidDensity() As Single?
			Get
				Return GasFluidProperties.NormalDensity
			End Get

			Set(ByVal value As Single?)
				GasFluidProperties.NormalDensity = value
			End Set

		End Property


		Private _gasFluidProp As Material_SVFluid
		''' <summary>
		''' ReadOnly with lazy creation, so callers can change the material's members but cannot
		''' replace the instance.
		''' </summary>
		Public ReadOnly Property GasFluidProperties() As Material_SVFluid
			Get
				If _gasFluidProp Is Nothing Then
					_gasFluidProp = New Material_SVFluid
				End If

				Return _gasFluidProp

			End Get

		End Property

		Private _aquFluidProp As Material_SVFluid
		Public ReadOnly Property AquFluidProperties() As Material_SVFluid
			Get
				If _aquFluidProp Is Nothing Then
					_aquFluidProp = New Material_SVFluid
				End If

				Return _aquFluidProp

			End Get

		End Property

		''' <summary>
		''' Only Imported_from_SVFlux checks a file. Coupled_SVFlux and Constant_or_function return
		''' True without any check.
		''' </summary>
		Public Function VWCPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean


			If AdvectionControl = ChemModelSettings.ADVECTION_CONTROL.Imported_from_SVFlux Then
				Return VWCPresentInSpecifiedFile(svDataSource)
			End If

			Return True

		End Function

		''' <summary>
		''' Reads the file names from svDataSource's global ChemModelSettings, not from this
		''' instance. An empty name returns False. A required relink returns False before the file
		''' is opened for the "vwc" variable check. Only a passing check returns True.
		''' </summary>
		Public Function VWCPresentInSpecifiedFile(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean


			If svDataSource.GlobalModelSettings.ChemModelSettings.AdvectionFile_New <> "" Then
				If GeneralCode.NeedToReLink(svDataSource, svDataSource.GlobalModelSettings.Result_Files_Path & svDataSource.GlobalModelSettings.ChemModelSettings.OriginalAdvectionFile_New, svDataSource.GlobalModelSettings.ChemModelSettings.AdvectionFile_New, "Advection File", "Model > Settings", False, False) = True Then
					Return False
				End If
				If GeneralCode.CheckInputFileVariableandUnitsTRNorTBL(svDataSource, svDataSource.GlobalModelSettings.Result_Files_Path & svDataSource.GlobalModelSettings.ChemModelSettings.AdvectionFile_New, "Advection (*.trn)|*.trn", "vwc", True, False) = True Then
					Return True
				End If

			End If

			Return False

		End Function

		''' <summary>
		''' Items are added in the order Aqueous, Gaseous, AqueousAndGaseous, and each label is the
		''' enum member's name.
		''' </summary>
		Public Shared Function GetDissolvedSoluteTypes() As SVOptions(Of DISSOLVED_SOLUTE_TYPE)
			Dim dissolvedSoluteTypes As New SVOptions(Of DISSOLVED_SOLUTE_TYPE)
			dissolvedSoluteTypes.Add(DISSOLVED_SOLUTE_TYPE.Aqueous, "Aqueous")
			dissolvedSoluteTypes.Add(DISSOLVED_SOLUTE_TYPE.Gaseous, "Gaseous")
			dissolvedSoluteTypes.Add(DISSOLVED_SOLUTE_TYPE.AqueousAndGaseous, "AqueousAndGaseous")
			Return dissolvedSoluteTypes
		End Function

		''' <summary>
		''' Converts only the GasDiffusion values. FehmDiffL, FehmDiffV and the dispersivities are
		''' left unchanged.
		''' </summary>
		Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
			GasDiffusion.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)

		End Sub

		''' <summary>
		''' Builds the expression as text, with "c" written literally. For "B" and "cw" with SQUARED
		''' the result is "-B*(c-cw)^2", or "B*(cw-c)^2" when inverted. Any other formulation type
		''' drops "^2", giving "-B*(c-cw)".
		''' </summary>
		Private Function GetGenericFormula(bigVariableName As String, concVariableName As String, formulationType As GeneralDEF.BC_WELL_TUNNEL, invertFormula As Boolean) As String
			Dim squareExponent As String = ""
			If formulationType = GeneralDEF.BC_WELL_TUNNEL.SQUARED Then
				squareExponent = "^2"
			End If

			If invertFormula Then
				Return bigVariableName & "*(" & concVariableName & "-c)" & squareExponent
			Else
				Return "-" & bigVariableName & "*(c-" & concVariableName & ")" & squareExponent
			End If
		End Function

		Public Function GetTunnelFormula(bigVariableName As String, concVariableName As String, Optional invertFormula As Boolean = False) As String
			Return GetGenericFormula(bigVariableName, concVariableName, TunnelFormulationType, invertFormula)
		End Function

		Public Function GetWellFormula(bigVariableName As String, concVariableName As String, Optional invertFormula As Boolean = False) As String
			Return GetGenericFormula(bigVariableName, concVariableName, WellFormulationType, invertFormula)
		End Function

		''' <summary>
		''' Returns False for AqueousAndGaseous, unlike HasAqueousSolute, which also accepts the
		''' combined type.
		''' </summary>
		Public Function IsAqueousSolute() As Boolean
			Return SoluteType = DISSOLVED_SOLUTE_TYPE.Aqueous
		End Function

		Public Function IsGaseousSolute() As Boolean
			Return SoluteType = DISSOLVED_SOLUTE_TYPE.Gaseous
		End Function

		Public Function HasAqueousSolute() As Boolean
			Return SoluteType = DISSOLVED_SOLUTE_TYPE.Aqueous OrElse SoluteType = DISSOLVED_SOLUTE_TYPE.AqueousAndGaseous
		End Function

		Public Function HasGaseousSolute() As Boolean
			Return SoluteType = DISSOLVED_SOLUTE_TYPE.Gaseous OrElse SoluteType = DISSOLVED_SOLUTE_TYPE.AqueousAndGaseous
		End Function

		''' <summary>
		''' Lists Longitudinal-Transverse first, which is the default in _FehmDispMethod, even
		''' though its enum value is 1.
		''' </summary>
		Public Shared Function GetFehmDispMethod() As SVOptions(Of ChemModelSettings.FEHM_DISP_METHOD)
			Dim FehmDispMethod As New SVOptions(Of ChemModelSettings.FEHM_DISP_METHOD)

			FehmDispMethod.Add(ChemModelSettings.FEHM_DISP_METHOD.longitudinal_transverse, "Longitudinal-Transverse")
			FehmDispMethod.Add(ChemModelSettings.FEHM_DISP_METHOD.xyz, "XYZ")
			Return FehmDispMethod
		End Function

		Public Shared Function GetFehmDiffMethod() As SVOptions(Of ChemModelSettings.FEHM_DIFFUSION_METHOD)
			Dim FehmDiffMethod As New SVOptions(Of ChemModelSettings.FEHM_DIFFUSION_METHOD)

			FehmDiffMethod.Add(ChemModelSettings.FEHM_DIFFUSION_METHOD.CONSTANT, "Constant")
			FehmDiffMethod.Add(ChemModelSettings.FEHM_DIFFUSION_METHOD.FEHM_Millington_Quirk, "Millington-Quirk")
			FehmDiffMethod.Add(ChemModelSettings.FEHM_DIFFUSION_METHOD.FEHM_Conca_Wright, "Conca-Wright")
			Return FehmDiffMethod
		End Function

		''' <summary>
		''' The cases are the FEHM_DISP_METHOD values, and any other value gives an empty title.
		''' </summary>
		Public Shared Function GetFehmDispMethodTitle(ByVal intMethod As Integer) As String

			Select Case intMethod
				Case FEHM_DISP_METHOD.xyz
					Return "XYZ"
				Case FEHM_DISP_METHOD.longitudinal_transverse
					Return "Longitudinal-Transverse"

			End Select
			Return ""
		End Function


	End Class

End Namespace
