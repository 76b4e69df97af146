' Routes questions about a named output variable to a module table (SolidVariables, SeepVariables,
' ChemVariables, HeatVariables, AirFlowVariables, SeismicVariables), chosen by a software ID or by
' the first process in the model's list whose table knows the name; category, description and unit
' lookups answer coordinate and initial-stress names themselves. Check_aVariable layers model
' requirements on those lookups, and GetPlotSelectionVariables runs each table entry through it, a
' solver flag and CheckVariableSelectionType to build parallel name, description and unit lists.
' Other members map solver primary names, derive secondary names from a DAT list, fill custom
' column slots and pair vector components.
Imports SYMENIA.Model
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SVSFEModels.SVCoreOutput
Imports SYMENIA.SVSFEModels.SVFlux
Imports SYMENIA.SVSFEModels.SVHeat
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.SVSFEModels.SVAirFlow
Imports SYMENIA.SVSFEModels.SVSeismic
Imports SYMENIA.SVSFEModels.ChemFlux

Namespace SVSFEModels
	''' <summary>
	''' Every member is Shared and the class has no fields, so calls share no state. Each
	''' module-dispatching method keeps its own If or Select chain over SYMENIA_SOFTWARE, and the
	''' set of modules differs from method to method, so a new module has to be added separately to
	''' each chain that should know it.
	''' </summary>
	Public Class Variables
		''' <summary>
		''' Chooses which results a variable list is built for. IsTypeIndexValidForSelectionType
		''' accepts only ACUMESH_FILE for FrontEnd_DAT and Custom_BackEnd and a fixed set of graph
		''' and report indices for FrontEnd_GraphReport, and CheckVariableSelectionType applies a
		''' different availability test for each value.
		''' </summary>
		Public Enum VARIABLE_SELECTION_TYPE
			FrontEnd_GraphReport = 0
			FrontEnd_DAT = 1
			Custom_BackEnd = 2
		End Enum

		''' <summary>
		''' Named pairings of vector components. Members have no explicit values, so Advanced is 0
		''' and the rest follow in declaration order. GetSelectedVariableCombination maps a u, v, w
		''' selection to a member, GetVariableCombinationIndicies maps a member back to positions in
		''' a name list, and GetVariableCombinationVariable gives the single name shown for it;
		''' Advanced stands for any selection that matches no fixed pattern.
		''' </summary>
		Enum VARIABLECOMBINATIONS
			Advanced
			SVFlux_Flux
			SVFlux_Velocity
			ChemFlux_Disp
			ChemFlux_Adv
			ChemFlux_Comb
			ChemFlux_Velocity
			ChemFlux_GasDiff
			ChemFlux_GasAdv
			ChemFlux_GasComb
			SVHeat_Flux
			SVAirFlow_Flux
			SVAirFlow_Velocity
			SVAirFlow_Mass
		End Enum

#Region "New General Variable Code 2015.09.08"

#Region "Shared Get Functions"

#Region "Get Exists"
		''' <summary>
		''' True when the module's variable table knows strVariable. A module with no branch here,
		''' EVNERA for example, is never looked up and yields True. ChemFlux needs the model source
		''' because its lookup takes it.
		''' </summary>
		Shared Function GetVariableExists(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As Boolean
			' Each branch can only set False, and only when the module's GetOneVariable returns
			' Nothing; a successful lookup falls through to the True at the end. Only whether an
			' entry exists matters here, none of its fields.
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				If IsNothing(SeepVariables.GetOneVariable(strVariable)) Then GetVariableExists = False : Exit Function
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				If IsNothing(ChemVariables.GetOneVariable(svDataSource, strVariable)) Then GetVariableExists = False : Exit Function
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				If IsNothing(HeatVariables.GetOneVariable(strVariable)) Then GetVariableExists = False : Exit Function
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				If IsNothing(AirFlowVariables.GetOneVariable(strVariable)) Then GetVariableExists = False : Exit Function
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
				If IsNothing(SolidVariables.GetOneVariable(strVariable)) Then GetVariableExists = False : Exit Function
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				If IsNothing(SeismicVariables.GetOneVariable(strVariable)) Then GetVariableExists = False : Exit Function
			End If
			' Also reached for SYMENIA_SOFTWARE.NULL and any other value without a branch, so this
			' method never rejects an unrecognised software ID, and
			' GetModelProcessDetailsListVariableExistsIn keeps such entries for every name.
			GetVariableExists = True
		End Function

		''' <summary>
		''' Keeps the entries of the model's ModelProcessDetailsList, in their original order, whose
		''' variable table knows strVariable. The callers below use element 0, so the order of that
		''' list decides which module answers when several know the same name. An empty process list
		''' gives an empty result, and a module listed twice would appear twice.
		''' </summary>
		Public Shared Function GetModelProcessDetailsListVariableExistsIn(svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As List(Of GlobalSettings.SYMENIA_SOFTWARE)
			Dim theModelProcessDetailsListVariableExistsIn As New List(Of GlobalSettings.SYMENIA_SOFTWARE)

			Dim aSoftwareId As GlobalSettings.SYMENIA_SOFTWARE = GlobalSettings.SYMENIA_SOFTWARE.NULL
			For i As Integer = 0 To svDataSource.ModelProcessDetailsList.Count - 1
				aSoftwareId = svDataSource.ModelProcessDetailsList(i)
				' Because GetVariableExists returns True for modules without a lookup branch, such
				' an entry passes for any name; when EVNERA precedes the other modules in the list
				' it becomes element 0 for every name, and the solid table then answers.
				If GetVariableExists(aSoftwareId, svDataSource, strVariable) Then
					theModelProcessDetailsListVariableExistsIn.Add(aSoftwareId)
				End If
			Next

			Return theModelProcessDetailsListVariableExistsIn
		End Function
#End Region

#Region "Get Category"
		''' <summary>
		''' Resolves the category through the first process that knows the name. Example: in a model
		''' whose only process is SVHEAT, a name HeatVariables.GetOneVariable returns Nothing for
		''' leaves the list empty, NULL is used, and the result is an empty string unless the name
		''' is one of the fixed coordinate or initial-stress names.
		''' </summary>
		Shared Function GetVariableCategory(svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As String
			Dim ProcessList As List(Of GlobalSettings.SYMENIA_SOFTWARE) = GetModelProcessDetailsListVariableExistsIn(svDataSource, strVariable)
			' Padding with NULL keeps ProcessList(0) from throwing on an empty list and steers the
			' private overload to its fixed names and then to its empty-string fallback.
			If ProcessList.Count = 0 Then
				ProcessList.Add(GlobalSettings.SYMENIA_SOFTWARE.NULL)
			End If
			' Only the system type is passed, so solid settings never affect the category.
			Return GetVariableCategory(ProcessList(0), svDataSource.SystemType, strVariable)
		End Function

		''' <summary>
		''' Coordinate, offset, deformed-coordinate and initial stress names are matched
		''' case-insensitively and categorised before the module is looked at, so they get the same
		''' category in every module. EVNERA uses the SVSolid table.
		''' </summary>
		Private Shared Function GetVariableCategory(softwareID As GlobalSettings.SYMENIA_SOFTWARE, System As GeneralDEF.SYSTEM_TYPE, strVariable As String, Optional theSolidModelSettings As SVSolid.SolidModelSettings = Nothing) As String
			Dim theCategory As String = ""

			' The fixed names are tested before softwareID, so no module table can give them
			' another category. Example: 'XM' lowercases to 'xm' and returns Geometry whatever the
			' module. A Nothing strVariable would throw on the first ToLower call.
			If strVariable.ToLower() = "x" Then
				GetVariableCategory = theCategory & "Geometry"
			ElseIf strVariable.ToLower() = "y" Then
				GetVariableCategory = theCategory & "Geometry"
			ElseIf strVariable.ToLower() = "z" Then
				GetVariableCategory = theCategory & "Geometry"
			ElseIf strVariable.ToLower() = "r" Then
				GetVariableCategory = theCategory & "Geometry"
			ElseIf strVariable.ToLower() = "xoffset" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "yoffset" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "zoffset" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "roffset" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "xm" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "ym" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "zm" Then
				GetVariableCategory = "Geometry"
			ElseIf strVariable.ToLower() = "initial total stress" Then
				GetVariableCategory = "Stress"
			ElseIf strVariable.ToLower() = "initial effective stress" Then
				GetVariableCategory = "Stress"
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
				GetVariableCategory = SYMENIA.SVSFEModels.SVSolid.SolidVariables.GetVariableCategory(strVariable, System)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				GetVariableCategory = SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCategory(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				GetVariableCategory = SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCategory(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				GetVariableCategory = SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCategory(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				GetVariableCategory = SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCategory(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				GetVariableCategory = SYMENIA.SVSFEModels.SVSeismic.SeismicVariables.GetVariableCategory(strVariable)
			Else
				GetVariableCategory = ""
			End If
		End Function

		''' <summary>
		''' Sort order for a category shown with this variable: the first process that knows the
		''' name, or NULL when none does, is passed with the category to GetCategorySortOrder. With
		''' NULL, the two module-dependent categories there yield 0 and every other category gets
		''' its fixed number.
		''' </summary>
		Shared Function GetVariableCategorySortOrder(svDataSource As SYMENIAFrontEndModelSource, category As String, variable As String) As Integer
			Dim ProcessList As List(Of GlobalSettings.SYMENIA_SOFTWARE) = GetModelProcessDetailsListVariableExistsIn(svDataSource, variable)
			' The NULL padding guarantees at least one element, so the loop below runs and returns
			' on its first pass.
			If ProcessList.Count = 0 Then
				ProcessList.Add(GlobalSettings.SYMENIA_SOFTWARE.NULL)
			End If
			For i As Integer = 0 To ProcessList.Count - 1 'This loop exists here so that if the categories differ we can get the content in the next modelProcess
				Return GetCategorySortOrder(category, ProcessList(0))
			Next
		End Function
#End Region

#Region "Get Description"
		''' <summary>
		''' Description through the first process that knows the name. No solid settings are passed,
		''' so this route never adds the 'Deformed ' prefix; the overload taking a software ID is
		''' the one that applies the large-strain wording.
		''' </summary>
		Shared Function GetVariableDescription(svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As String
			Dim ProcessList As List(Of GlobalSettings.SYMENIA_SOFTWARE) = GetModelProcessDetailsListVariableExistsIn(svDataSource, strVariable)
			If ProcessList.Count = 0 Then
				ProcessList.Add(GlobalSettings.SYMENIA_SOFTWARE.NULL)
			End If

			Return GetVariableDescription(ProcessList(0), svDataSource.SystemType, strVariable)
		End Function

		''' <summary>
		''' The caller picks the module. Solid settings are forwarded only when SVSOLID is in the
		''' process list, and the prefix then depends on their LargeStrain flag. Example: SVSOLID
		''' present, LargeStrain True, THREE_DIMMENSION and 'x' give 'Deformed X Coordinate'; the
		''' same call in a model without SVSOLID gives 'X Coordinate'.
		''' </summary>
		Public Shared Function GetVariableDescription(PlotSoftwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As String
			Dim theSolidModelSettings As SVSolid.SolidModelSettings = Nothing
			If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then
				theSolidModelSettings = svDataSource.GlobalModelSettings.SolidModelSettings
			End If
			Return GetVariableDescription(PlotSoftwareID, svDataSource.SystemType, strVariable, theSolidModelSettings)
		End Function

		''' <summary>
		''' "Deformed " is prepended only to x, y, z and r. The offset and m-suffixed names have
		''' fixed texts, and module descriptions are returned unchanged. For x, 3D and PLAN_2D say X
		''' and other system types say Horizontal. For y, 3D and PLAN_2D say Y and the others say
		''' Vertical.
		''' </summary>
		Private Shared Function GetVariableDescription(softwareID As GlobalSettings.SYMENIA_SOFTWARE, System As GeneralDEF.SYSTEM_TYPE, strVariable As String, Optional theSolidModelSettings As SVSolid.SolidModelSettings = Nothing) As String
			Dim theDescription As String = ""
			' Nested so LargeStrain is read only when settings were supplied; with Nothing, or
			' with LargeStrain False, the prefix stays empty.
			If Not IsNothing(theSolidModelSettings) Then
				If theSolidModelSettings.LargeStrain = True Then
					theDescription = "Deformed "
				End If
			End If
			If strVariable.ToLower() = "x" Then
				If System = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse System = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
					GetVariableDescription = theDescription & "X Coordinate"
				Else
					GetVariableDescription = theDescription & "Horizontal Coordinate"
				End If
			ElseIf strVariable.ToLower() = "y" Then
				If System = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse System = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
					GetVariableDescription = theDescription & "Y Coordinate"
				Else
					GetVariableDescription = theDescription & "Vertical Coordinate"
				End If
			ElseIf strVariable.ToLower() = "z" Then
				' 'z' is described as Vertical for every system type and 'r' as Radial; neither
				' branch looks at the system type.
				GetVariableDescription = theDescription & "Vertical Coordinate"
			ElseIf strVariable.ToLower() = "r" Then
				GetVariableDescription = theDescription & "Radial Coordinate"
			ElseIf strVariable.ToLower() = "xoffset" Then
				' Offset names never take the prefix, even under large strain; their X/Horizontal
				' and Y/Vertical wording follows the same system-type rule as the plain
				' coordinates.
				If System = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse System = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
					GetVariableDescription = "X Coordinate Offset"
				Else
					GetVariableDescription = "Horizontal Coordinate Offset"
				End If
			ElseIf strVariable.ToLower() = "yoffset" Then
				If System = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse System = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
					GetVariableDescription = "Y Coordinate Offset"
				Else
					GetVariableDescription = "Vertical Coordinate Offset"
				End If
			ElseIf strVariable.ToLower() = "zoffset" Then
				GetVariableDescription = "Vertical Coordinate Offset"
			ElseIf strVariable.ToLower() = "roffset" Then
				GetVariableDescription = "Radial Coordinate Offset"
			ElseIf strVariable.ToLower() = "xm" Then
				' The m-suffixed names always say Deformed, whatever the solid settings, so 'xm'
				' under small strain in a TWO_DIMMENSION model still reads 'Deformed Horizontal
				' Coordinate'.
				If System = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse System = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
					GetVariableDescription = "Deformed X Coordinate"
				Else
					GetVariableDescription = "Deformed Horizontal Coordinate"
				End If
			ElseIf strVariable.ToLower() = "ym" Then
				If System = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse System = GeneralDEF.SYSTEM_TYPE.PLAN_2D Then
					GetVariableDescription = "Deformed Y Coordinate"
				Else
					GetVariableDescription = "Deformed Vertical Coordinate"
				End If
			ElseIf strVariable.ToLower() = "zm" Then
				GetVariableDescription = "Deformed Vertical Coordinate"
			ElseIf strVariable.ToLower() = "initial total stress" Then
				GetVariableDescription = "Initial Total Stress"
			ElseIf strVariable.ToLower() = "initial effective stress" Then
				GetVariableDescription = "Initial Effective Stress"
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
				GetVariableDescription = SYMENIA.SVSFEModels.SVSolid.SolidVariables.GetVariableDescription(strVariable, System)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				GetVariableDescription = SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableDescription(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				GetVariableDescription = SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableDescription(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				GetVariableDescription = SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableDescription(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				GetVariableDescription = SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableDescription(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				GetVariableDescription = SYMENIA.SVSFEModels.SVSeismic.SeismicVariables.GetVariableDescription(strVariable, System)
			Else
				GetVariableDescription = ""
			End If
		End Function
#End Region

#Region "Get Units"
		''' <summary>
		''' Unit type through the first process that knows the name, falling back to NULL, which
		''' still yields the fixed unit types for coordinate, data-summary and initial-stress names
		''' and an empty string for anything else.
		''' </summary>
		Shared Function GetVariableUnitType(svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As String
			Dim ProcessList As List(Of GlobalSettings.SYMENIA_SOFTWARE) = GetModelProcessDetailsListVariableExistsIn(svDataSource, strVariable)
			If ProcessList.Count = 0 Then
				ProcessList.Add(GlobalSettings.SYMENIA_SOFTWARE.NULL)
			End If
			Return GetVariableUnitType(ProcessList(0), strVariable)
		End Function

		Shared Function GetVariableUnitType(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As String
			' Coordinates are decided by GetVariableIsCoordinate, so all eleven coordinate, offset
			' and m-suffixed names are 'length' in every module.
			If GetVariableIsCoordinate(strVariable) = True Then
				GetVariableUnitType = "length"
			ElseIf strVariable.ToLower() = "DataSummary".ToLower Then
				GetVariableUnitType = "volume"
			ElseIf strVariable.ToLower() = "DataSummaryRate".ToLower Then
				GetVariableUnitType = "flux"
			ElseIf strVariable.ToLower() = "initial total stress" Then
				GetVariableUnitType = "stress"
			ElseIf strVariable.ToLower() = "initial effective stress" Then
				GetVariableUnitType = "stress"
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
				GetVariableUnitType = SYMENIA.SVSFEModels.SVSolid.SolidVariables.GetVariableUnitType(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				GetVariableUnitType = SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableUnitType(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				GetVariableUnitType = SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableUnitType(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				GetVariableUnitType = SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableUnitType(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				GetVariableUnitType = SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableUnitType(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				GetVariableUnitType = SYMENIA.SVSFEModels.SVSeismic.SeismicVariables.GetVariableUnitType(strVariable)
			Else
				GetVariableUnitType = ""
			End If
		End Function

#End Region

#Region "Get Is Coordinate"
		''' <summary>
		''' Case-insensitive match against exactly eleven names: x, y, z, r, their offset forms, and
		''' xm, ym, zm. Initial stresses are not coordinates. strVariable must not be Nothing, since
		''' ToLower is called on it.
		''' </summary>
		Public Shared Function GetVariableIsCoordinate(strVariable As String) As Boolean
			If strVariable.ToLower() = "x" OrElse strVariable.ToLower() = "y" OrElse strVariable.ToLower() = "z" OrElse strVariable.ToLower() = "r" OrElse
			strVariable.ToLower() = "xoffset" OrElse strVariable.ToLower() = "yoffset" OrElse strVariable.ToLower() = "zoffset" OrElse strVariable.ToLower() = "roffset" OrElse
			strVariable.ToLower() = "xm" OrElse strVariable.ToLower() = "ym" OrElse strVariable.ToLower() = "zm" Then
				GetVariableIsCoordinate = True
			Else
				GetVariableIsCoordinate = False
			End If
		End Function
#End Region

#Region "Get Is Initial"
		''' <summary>
		''' The two fixed names are compared with exact case and count as initial for every module,
		''' NULL included. After that only the six listed modules consult a table; EVNERA and any
		''' other value give False. CheckVariableSelectionType uses this to drop names from FlexPDE
		''' history plots.
		''' </summary>
		Shared Function GetVariableIsInitial(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As Boolean
			If strVariable = "Model Properties" OrElse strVariable = "Plot Variable Legend" Then Return True
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableIsInitial(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableIsInitial(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableIsInitial(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableIsInitial(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
				Return SYMENIA.SVSFEModels.SVSolid.SolidVariables.GetVariableIsInitial(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				Return SYMENIA.SVSFEModels.SVSeismic.SeismicVariables.GetVariableIsInitial(strVariable)
			Else
				Return False
			End If
		End Function
#End Region

#Region "Get Is Resolve"
		''' <summary>
		''' Only the flux, chemical, heat and air-flow tables are asked; SVSOLID, SVSEISMIC, EVNERA
		''' and NULL all give False.
		''' </summary>
		Shared Function GetVariableRESOLVE(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableRESOLVE(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableRESOLVE(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableRESOLVE(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableRESOLVE(strVariable)
			Else
				Return False
			End If
		End Function
#End Region

#Region "Get Create As Axisymmetric"
		''' <summary>
		''' Same four-module set as GetVariableRESOLVE; every other module answers False.
		''' </summary>
		Shared Function GetVariableCreateAsAxisymmetric(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCreateAsAxisymmetric(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCreateAsAxisymmetric(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCreateAsAxisymmetric(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCreateAsAxisymmetric(strVariable)
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Companion of GetVariableCreateAsAxisymmetric over the same four modules. For any other
		''' module the name comes back unchanged, so a caller gets a usable name even where the
		''' Boolean is False.
		''' </summary>
		Shared Function GetVariableCreateAsAxiVar(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As String
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCreateAsAxiVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCreateAsAxiVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCreateAsAxiVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCreateAsAxiVar(strVariable)
			Else
				Return strVariable
			End If
		End Function
#End Region

#Region "Get Create As 3D"
		''' <summary>
		''' Unlike the axisymmetric pair, solid (with EVNERA) and seismic also answer here. Other
		''' modules give False.
		''' </summary>
		Shared Function GetVariableCreateAs3D(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
				Return SYMENIA.SVSFEModels.SVSolid.SolidVariables.GetVariableCreateAs3D(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCreateAs3D(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCreateAs3D(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCreateAs3D(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCreateAs3D(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				Return SYMENIA.SVSFEModels.SVSeismic.SeismicVariables.GetVariableCreateAs3D(strVariable)
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Same module set as GetVariableCreateAs3D, with SVSOLID and EVNERA sharing
		''' SolidVariables. Unhandled modules return strVariable unchanged.
		''' </summary>
		Shared Function GetVariableCreateAs3DVar(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As String
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID OrElse softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
				Return SYMENIA.SVSFEModels.SVSolid.SolidVariables.GetVariableCreateAs3DVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCreateAs3DVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCreateAs3DVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCreateAs3DVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCreateAs3DVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				Return SYMENIA.SVSFEModels.SVSeismic.SeismicVariables.GetVariableCreateAs3DVar(strVariable)
			Else
				Return strVariable
			End If
		End Function
#End Region

#Region "Get Create As 2D From Axi"
		''' <summary>
		''' Flux, chemical, heat and air-flow only, like the axisymmetric pair; other modules give
		''' False.
		''' </summary>
		Shared Function GetVariableCreateAs2DFromAxi(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCreateAs2DFromAxi(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCreateAs2DFromAxi(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCreateAs2DFromAxi(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCreateAs2DFromAxi(strVariable)
			Else
				Return False
			End If
		End Function

		''' <summary>
		''' Same four modules; every other module returns strVariable unchanged.
		''' </summary>
		Shared Function GetVariableCreateAs2DFromAxiVar(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As String
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Return SYMENIA.SVSFEModels.SVFlux.SeepVariables.GetVariableCreateAs2DFromAxiVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Return SYMENIA.SVSFEModels.ChemFlux.ChemVariables.GetVariableCreateAs2DFromAxiVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Return SYMENIA.SVSFEModels.SVHeat.HeatVariables.GetVariableCreateAs2DFromAxiVar(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Return SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableCreateAs2DFromAxiVar(strVariable)
			Else
				Return strVariable
			End If
		End Function
#End Region

#Region "Get Printed"
		''' <summary>
		''' Returns strVariable exactly as passed, for every softwareID. The branches look the name
		''' up in the matching table first; SVSOLID and EVNERA have no branch.
		''' </summary>
		Shared Function GetVariablePrinted(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As String
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Dim tempVariable = SeepVariables.GetOneVariable(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Dim tempVariable = ChemVariables.GetOneVariable(svDataSource, strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Dim tempVariable = HeatVariables.GetOneVariable(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Dim tempVariable = AirFlowVariables.GetOneVariable(strVariable)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				Dim tempVariable = SeismicVariables.GetOneVariable(strVariable)
			End If

			Return strVariable

		End Function
#End Region

#Region "Get Variable Index"
		''' <summary>
		''' Index of the variable in the table of the first module that knows it, or -1. That module
		''' was chosen because its GetOneVariable returned a value for this name inside
		''' GetVariableExists, so the lookup here is not Nothing for the five listed modules.
		''' SVSEISMIC, EVNERA and NULL all give -1.
		''' </summary>
		Shared Function GetVariableIndex(svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As Integer
			' Uses the same first-process choice as the category and description lookups, so the
			' index and the other answers for one name come from the same table.
			Dim ProcessList As List(Of GlobalSettings.SYMENIA_SOFTWARE) = GetModelProcessDetailsListVariableExistsIn(svDataSource, strVariable)
			If ProcessList.Count = 0 Then
				ProcessList.Add(GlobalSettings.SYMENIA_SOFTWARE.NULL)
			End If

			Dim aVariable As Integer

			Select Case ProcessList(0)
				Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
					aVariable = AirFlowVariables.GetOneVariable(strVariable).Variable_Index
				Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
					aVariable = ChemVariables.GetOneVariable(svDataSource, strVariable).Variable_Index
				Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
					aVariable = SeepVariables.GetOneVariable(strVariable).Variable_Index
				Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
					aVariable = HeatVariables.GetOneVariable(strVariable).Variable_Index
				Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
					aVariable = SolidVariables.GetOneVariable(strVariable).Variable_Index
				Case Else
					aVariable = -1
			End Select
			Return aVariable

		End Function
#End Region

#End Region

#Region "IsValid"

		''' <summary>
		''' Delegates to the variable entry's own IsValid_ForModelSettings with the whole data
		''' source. A name unknown to the chosen table gives False before any delegation, and so do
		''' SVSEISMIC, EVNERA and NULL.
		''' </summary>
		Shared Function IsValid_ForModelSettings(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVariable As String) As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
				Dim aVariable = SolidVariables.GetOneVariable(strVariable)
				If IsNothing(aVariable) Then Return False
				Return aVariable.IsValid_ForModelSettings(svDataSource)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Dim aVariable = SeepVariables.GetOneVariable(strVariable)
				If IsNothing(aVariable) Then Return False
				Return aVariable.IsValid_ForModelSettings(svDataSource)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Dim aVariable = ChemVariables.GetOneVariable(svDataSource, strVariable)
				If IsNothing(aVariable) Then Return False
				Return aVariable.IsValid_ForModelSettings(svDataSource)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Dim aVariable = HeatVariables.GetOneVariable(strVariable)
				If IsNothing(aVariable) Then Return False
				Return aVariable.IsValid_ForModelSettings(svDataSource)
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Dim aVariable = AirFlowVariables.GetOneVariable(strVariable)
				If IsNothing(aVariable) Then Return False
				Return aVariable.IsValid_ForModelSettings(svDataSource)
			Else
				Return False 'don't know how to handle this software so return false
			End If
		End Function

		''' <summary>
		''' Only a True from the entry's own plot-type check returns True. An unknown name, a False
		''' from the entry, or a module without a branch (EVNERA, NULL) all fall through to the
		''' optional message and False. Unlike IsValid_ForModelSettings, SVSEISMIC is checked here.
		''' </summary>
		Shared Function IsValid_ForPlotTypeIndex(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES,
												 strVariable As String, Optional blnMsg As Boolean = False, Optional strTitle As String = "", Optional strHeader As String = "") As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
				Dim aVariable = SolidVariables.GetOneVariable(strVariable)
				If Not IsNothing(aVariable) Then
					If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then Return True
				End If
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
				Dim aVariable = SeepVariables.GetOneVariable(strVariable)
				If Not IsNothing(aVariable) Then
					If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then Return True
				End If
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
				Dim aVariable = ChemVariables.GetOneVariable(svDataSource, strVariable)
				If Not IsNothing(aVariable) Then
					If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then Return True
				End If
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
				Dim aVariable = HeatVariables.GetOneVariable(strVariable)
				If Not IsNothing(aVariable) Then
					If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then Return True
				End If
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
				Dim aVariable = AirFlowVariables.GetOneVariable(strVariable)
				If Not IsNothing(aVariable) Then
					If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then Return True
				End If
			ElseIf softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC Then
				Dim aVariable = SeismicVariables.GetOneVariable(strVariable)
				If Not IsNothing(aVariable) Then
					If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then Return True
				End If
			End If
			If blnMsg = True Then
				' strTitle fills the second placeholder of the translated text and strHeader is
				' prefixed, with a space, to the translated caption; most checks in
				' Check_aVariable build their caption the same way.
				MessageBox.Show(GlobalSettings.Language.Translate("TheVariable'{param1}'IsNotAvailableForThisModel{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
			Return False
		End Function

		''' <summary>
		''' Log scaling is refused for the listed plot indices and allowed for every other
		''' PLOT_INDEX value, including any member not named here.
		''' </summary>
		Shared Function IsLogScaleValid_ForTypeIndex(theTypeIndex As GeneralDEF.PLOT_INDEX) As Boolean
			Select Case theTypeIndex

				Case GeneralDEF.PLOT_INDEX.ACUMESH_FILE, GeneralDEF.PLOT_INDEX.TABLE_FILE, GeneralDEF.PLOT_INDEX.TRANSFER_FILE
					IsLogScaleValid_ForTypeIndex = False

				Case GeneralDEF.PLOT_INDEX.GRADIENT_FILE
					IsLogScaleValid_ForTypeIndex = False

				Case GeneralDEF.PLOT_INDEX.SVHEAT_VWC
					IsLogScaleValid_ForTypeIndex = False

				Case GeneralDEF.PLOT_INDEX.PRIMARY_IC
					IsLogScaleValid_ForTypeIndex = False

				Case GeneralDEF.PLOT_INDEX.VECTOR
					IsLogScaleValid_ForTypeIndex = False

				Case GeneralDEF.PLOT_INDEX.GRID_MESH
					IsLogScaleValid_ForTypeIndex = False

				Case GeneralDEF.PLOT_INDEX.REPORT
					IsLogScaleValid_ForTypeIndex = False

				Case Else
					IsLogScaleValid_ForTypeIndex = True
			End Select

		End Function

		''' <summary>
		''' Only SVSOLID entries carry this answer; a name unknown to SolidVariables and every other
		''' module give False.
		''' </summary>
		Shared Function IsValid_ForNoSolverCalculationRequired(softwareID As GlobalSettings.SYMENIA_SOFTWARE, strVariable As String) As Boolean
			If softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
				Dim aVariable = SolidVariables.GetOneVariable(strVariable)
				If IsNothing(aVariable) Then Return False
				Return aVariable.NoSolverCalculationRequired
			Else
				Return False
			End If
		End Function

#End Region

		''' <summary>
		''' Runs the module's requirement checks for one name. blnMsg shows one message box per
		''' failed requirement. With blnWarning False the first failure returns False; with
		''' blnWarning True every failure only warns and the function always ends with True.
		''' GetPlotSelectionVariables calls it with both flags False, so there the checks act as
		''' silent filters.
		''' </summary>
		Shared Function Check_aVariable(softwareID As GlobalSettings.SYMENIA_SOFTWARE, svDataSource As SYMENIAFrontEndModelSource, strVariable As String, blnMsg As Boolean, blnWarning As Boolean, strTitle As String, strHeader As String) As Boolean

			' Existence is tested first through GetVariableExists with the given module, so
			' modules without a lookup branch pass. With blnWarning True an unknown name still
			' goes on to the module's checks below.
			If GetVariableExists(softwareID, svDataSource, strVariable) = False Then
				If blnMsg = True Then
					MessageBox.Show(GlobalSettings.Language.Translate("TheVariable'{param1}'IsNotAValid{param2}Variable{param3}", strVariable, GlobalSettings.GetSoftwareName(softwareID), strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				End If
				If blnWarning = False Then Return False
			End If

			' SVSEISMIC, EVNERA and NULL have no Case, so for them only the existence test above
			' applies.
			Select Case softwareID
				Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
					' 'vwc' and 'm2w' are compared lowercased and both require every soil assigned
					' to a region to have an SWCC, checked through GeneralCode.
					If strVariable.ToLower() = "vwc" Then
						If GeneralCode.Check_AllRegionSoilsHaveSWCC(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "an SWCC", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					If strVariable.ToLower() = "m2w" Then
						If GeneralCode.Check_AllRegionSoilsHaveSWCC(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "an SWCC", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					' The Needs flags from SeepVariables decide which requirements apply, and one
					' name may trigger several checks in turn. With blnMsg and blnWarning both
					' True, each failed check shows its own box, so a user can see several boxes
					' for one variable.
					If SeepVariables.GetVariableNeedsSatVWC(strVariable) = True Then
						' Fails when any of the three GeneralCode checks (SWCC on all region
						' soils, saturated VWC, VR) returns False; OrElse stops at the first
						' False.
						If GeneralCode.Check_AllRegionSoilsHaveSWCC(svDataSource) = False OrElse GeneralCode.Check_SatVWCPresent(svDataSource) = False OrElse GeneralCode.Check_VRPresent(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "an SWCC and saturated vwc", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If SeepVariables.GetVariableNeedsEBC(strVariable) = True Then
						' Climate presence is asked with the flag pattern False, True, False; the
						' transpiration check below asks with False, False, True.
						If GeneralCode.Check_ClimateSVFLUXPresent(svDataSource, False, True, False) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("AnEvaporativeBoundaryConditionMustBeSpecifiedInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						Else
							' Reached only when the climate check above passed, so a model without
							' the evaporative boundary never reaches the HasSVHeat test, even with
							' blnWarning True.
							If SeepVariables.GetVariableNeedsHeatCoupling(strVariable) Then
								If Not svDataSource.HasSVHeat Then
									If blnMsg = True Then
										MessageBox.Show(GlobalSettings.Language.Translate("TR_OnlyAvailableForEvaporativeModelCoupledWithHeatInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
									End If
									If blnWarning = False Then Return False
								End If
							End If
						End If
					End If
					If SeepVariables.GetVariableNeedsET(strVariable) = True Then
						If GeneralCode.Check_ClimateSVFLUXPresent(svDataSource, False, False, True) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("AnBoundaryConditionWithTranspirationMustBeSpecifiedInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If SeepVariables.GetVariableNeedsGs(strVariable) = True Then
						' Same SWCC and saturated VWC tests as the NeedsSatVWC check, with Gs
						' presence in place of VR.
						If GeneralCode.Check_AllRegionSoilsHaveSWCC(svDataSource) = False OrElse GeneralCode.Check_SatVWCPresent(svDataSource) = False OrElse GeneralCode.Check_GsPresent(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "an SWCC and saturated vwc", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If SeepVariables.GetVariableNeedsh0(strVariable) = True Then
						' Fails only when the SVFlux head initial condition has both scope None
						' and type NONE; setting either one is enough to pass. Example: scope None
						' with any type other than NONE passes.
						If svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head).ICScope = SYMENIAInitialConditions.IC_SCOPE.None AndAlso svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head).ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_TheinitialHeadOptionMustNotBeNoneInOrderToOutputVariable{param1}{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable.ToLower() = "sinkw" Then
						' 'sinkw' is compared lowercased and passes only when
						' OneSinkSource.Check_SinkSourceApplied returns True for SVFLUX.
						If OneSinkSource.Check_SinkSourceApplied(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_NoSinkSourceApplied{param1}{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable.ToLower() = "m2wnolump" Then
						' 'm2wnolump' requires the lumpM2W model setting to be True.
						If svDataSource.GlobalModelSettings.ModelSettings.lumpM2W = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_NoLumpApplied{param1}{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

				Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
					' These ChemFlux tests use Contains on the raw name, so they are substring
					' matches and case-sensitive. Example: 'advxflux' contains 'vx' and so needs
					' Advection, while 'dispxflux' does not; a name containing 'sorb' in lower
					' case skips the adsorption test.
					If strVariable.Contains("vx") OrElse strVariable.Contains("vy") OrElse strVariable.Contains("vz") Then
						If svDataSource.GlobalModelSettings.ChemModelSettings.Advection = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("AdvectionMustBeSelectedAsAProcessInTheModelToOutputTheAdvectionParameters{param1}", strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable.Contains("Sorb") Then
						If svDataSource.GlobalModelSettings.ChemModelSettings.Adsorption = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("AdsorptionMustBeSelectedAsAProcessInTheModelToOutputTheAdsorptionVariableSorb{param1}", strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					' Each process flag is tested independently, so a name containing both 'Sorb'
					' and 'Decay' needs both processes selected.
					If strVariable.Contains("Decay") Then
						If svDataSource.GlobalModelSettings.ChemModelSettings.Decay = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("DecayMustBeSelectedAsAProcessInTheModelToOutputTheAdsorptionVariableDecay{param1}", strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

				Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
					' 'uvwc' and 'usat' are compared lowercased in these first two tests; the
					' later SVHEAT tests compare names exactly as given.
					If strVariable.ToLower() = "uvwc" Then
						If GeneralCode.Heat_CheckVWCPresent(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("VolumetricWaterContentHasNotBeenProvidedInTheModel{param1}", strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					If strVariable.ToLower() = "usat" Then
						If GeneralCode.Check_AllRegionSoilsHaveUSAT(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "USAT curve", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					' Requirements per name across the tests below: 'usat' needs USAT curves and
					' VHC on all region soils; 'm2i' and 'uvwc' need VWC, USAT and VHC; 'C' needs
					' VHC; 'Ta' needs a climate boundary. Each requirement is a separate test with
					' its own message.
					If strVariable = "usat" Then
						If GeneralCode.Check_AllRegionSoilsHaveVHC(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "VHC", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					If strVariable = "m2i" Then
						If GeneralCode.Heat_CheckVWCPresent(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "vwc", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable = "m2i" Then
						If GeneralCode.Check_AllRegionSoilsHaveUSAT(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "USAT", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					If strVariable = "m2i" Then
						If GeneralCode.Check_AllRegionSoilsHaveVHC(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "VHC", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable = "uvwc" Then
						If GeneralCode.Heat_CheckVWCPresent(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "vwc", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable = "uvwc" Then
						If GeneralCode.Check_AllRegionSoilsHaveUSAT(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "USAT", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable = "uvwc" Then
						If GeneralCode.Check_AllRegionSoilsHaveVHC(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "VHC", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable = "C" Then
						If GeneralCode.Check_AllRegionSoilsHaveVHC(svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "VHC", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					If strVariable = "Ta" Then
						' 'Ta' passes when GetAppliedCBCListWithSVFluxEvapORSVHeat returns at
						' least one entry.
						If ClimateBC.Climate.GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource).Count < 1 Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_ABoundaryConditionWithGlobalTemperatureMustBeSpecifiedInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If


				Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW

					' Applies to any air-flow name flagged NeedsCT, and only when no temperature
					' source exists: the air-flow temperature initial condition has scope None and
					' type NONE and the model has no SVHeat. Its message uses the Information icon
					' and its own caption, ignoring strTitle and strHeader.
					If svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVAirFlow_Temperature).ICScope = SYMENIAInitialConditions.IC_SCOPE.None AndAlso svDataSource.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVAirFlow_Temperature).ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.NONE AndAlso
						svDataSource.HasSVHeat = False AndAlso SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableNeedsCT(strVariable) = True Then
						If blnMsg = True Then
							MessageBox.Show(GlobalSettings.Language.Translate("TheVariable{param1}RequiresTheTemperatureToBeProvidedToBeOutput", strVariable), GlobalSettings.Language.Translate("VariableRequirements"), MessageBoxButtons.OK, MessageBoxIcon.Information)
						End If
						If blnWarning = False Then Return False
					End If


					' Check_AirGsPresent is evaluated first, for every air-flow name, and the
					' NeedsGs flag is asked only when it returns False.
					If GeneralCode.Check_AirGsPresent(svDataSource) = False AndAlso SYMENIA.SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableNeedsGs(strVariable) = True Then
						If blnMsg = True Then
							MessageBox.Show(GlobalSettings.Language.Translate("TR_AllMaterialsInTheModelThatAreAssignedToARegionMustHave{param1}InOrderToOutput{param2}{param3}", "specific gravity", strVariable, strVariable), GlobalSettings.Language.Translate("VariableRequirements"), MessageBoxButtons.OK, MessageBoxIcon.Information)
						End If
						If blnWarning = False Then Return False
					End If

					If strVariable = "uanorm" OrElse strVariable = "ua0norm" OrElse strVariable = "patm" Then
						' An atmospheric pressure equal to Single.MinValue is treated as not
						' provided; the three names above are compared with exact case.
						If svDataSource.GlobalModelSettings.AirFlowModelSettings.FluidMaterialProperties.AtmPressure = Single.MinValue Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("AtmosphericPresssureMustBeProvidedInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If
					' 'sinka' and 'tsinka' are compared lowercased and pass only when
					' OneSinkSource.Check_SinkSourceApplied returns True for SVAIRFLOW.
					If strVariable.ToLower() = "sinka" OrElse strVariable.ToLower() = "tsinka" Then
						If OneSinkSource.Check_SinkSourceApplied(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, svDataSource) = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_NoSinkSourceApplied{param1}{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

				Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
					' This group and the 'Hms', 'm1s', 'm2s' group below are both gated on
					' HasSVFlux, each with its own message; names are compared with exact case.
					If strVariable = "m1w" OrElse strVariable = "b1w" OrElse strVariable = "b2w" Then
						If svDataSource.HasSVFlux() = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_CouplingWithSVFluxRequiredInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable = "Hms" OrElse strVariable = "m1s" OrElse strVariable = "m2s" Then
						If svDataSource.HasSVFlux = False Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TheUnsaturatedMaterialModelMustBeSpecifiedAsOneOfTheRegionMaterialsInOrderToOutputVariable'{param1}'{param2}", strVariable, strTitle), strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

					If strVariable.ToLower() = "yld" OrElse strVariable.ToLower() = "yldt" OrElse strVariable.ToLower() = "ylds" Then
						' The yield names need an elasto-plastic material model and a non-SSR
						' analysis. The two tests are independent, so with blnWarning True a model
						' failing both shows two boxes.
						If Not SYMENIA.SVSFEModels.Materials.SVSolid.ModelTheory.ElastoPlasticMaterialModelPresent(svDataSource) Then
							If blnMsg = True Then
								MessageBox.Show("An Elastic Plastic material model must be specified as one of the region materials in order to output variable: '" & strVariable & "'!" & strTitle, strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
						If svDataSource.HasSSR Then
							If blnMsg = True Then
								MessageBox.Show(GlobalSettings.Language.Translate("TR_ThisVariableIsNotAvailableForAnSSRAnalysis") & ": '" & strVariable & "'!" & strTitle, strHeader & " " & GlobalSettings.Language.Translate("TR_CheckVariables"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
							End If
							If blnWarning = False Then Return False
						End If
					End If

			End Select

			Return True

		End Function
#End Region

#Region "Variables From SVCore"
		''' <summary>
		''' DAT and Custom_BackEnd selections accept only ACUMESH_FILE; graph and report selections
		''' accept the nine data-summary, elevation, history, report and balance-summary indices.
		''' Any other pairing gives False.
		''' </summary>
		Shared Function IsTypeIndexValidForSelectionType(theTypeIndex As GeneralDEF.PLOT_INDEX, theVariableSelectionType As VARIABLE_SELECTION_TYPE) As Boolean
			If theVariableSelectionType = VARIABLE_SELECTION_TYPE.FrontEnd_DAT Then
				If theTypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then Return True
			ElseIf theVariableSelectionType = VARIABLE_SELECTION_TYPE.FrontEnd_GraphReport Then
				If theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS OrElse
			   theTypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION OrElse theTypeIndex = GeneralDEF.PLOT_INDEX.HISTORY OrElse theTypeIndex = GeneralDEF.PLOT_INDEX.REPORT OrElse
			   theTypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_GRAPH OrElse theTypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_CUMULATIVE_REPORT OrElse
			   theTypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_GRAPH OrElse theTypeIndex = GeneralDEF.PLOT_INDEX.BALANCESUMMARY_INSTANTANEOUS_REPORT Then
					Return True
				End If
			ElseIf theVariableSelectionType = VARIABLE_SELECTION_TYPE.Custom_BackEnd Then
				If theTypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Final availability test used by GetPlotSelectionVariables. The rule depends on selection
		''' type and solver, and a combination not handled below passes with True. Example:
		''' FrontEnd_DAT with a solver other than GP always passes, and FrontEnd_GraphReport with
		''' FEHM passes every Volume_Area plot.
		''' </summary>
		Shared Function CheckVariableSelectionType(thesoftwareID As GlobalSettings.SYMENIA_SOFTWARE, objSYMENIAModel As LanroRenModel, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES, theVariableSelectionType As VARIABLE_SELECTION_TYPE, strVar As String) As Boolean
			If theVariableSelectionType = VARIABLE_SELECTION_TYPE.FrontEnd_DAT Then
				' For DAT output the name itself must be among the GP-solver variables for this
				' results type; no expansion to primary variables is done here.
				If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
					If Not SVCoreVariableIsValidForResultsType(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType, strVar) Then Return False
				End If

			ElseIf theVariableSelectionType = VARIABLE_SELECTION_TYPE.FrontEnd_GraphReport Then
				If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
					' Graph and report selections expand the name to the primary variables it is
					' built from. A primary name yields itself, a derivable secondary name yields
					' its primaries, and a name that is neither yields an empty list and is
					' rejected; every primary must then be available for the results type.
					Dim theVarsList As IList(Of String) = GetSVCorePrimaryVarList(objSYMENIAModel.svFEModelDataSource, strVar)
					If theVarsList.Count = 0 Then Return False
					For Each var In theVarsList
						If Not SVCoreVariableIsValidForResultsType(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType, var) Then Return False
					Next

				ElseIf objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM Then
					If Not thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then
						' Exact-case membership in the variables of every ACUMESH_FILE output-file
						' plot of the model.
						If GetAcuMeshAllVariables(objSYMENIAModel.svFEModelDataSource).Contains(strVar) Then
							Return True
						Else
							Return False
						End If
					End If
				ElseIf objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FlexPDE Then
					' With FlexPDE, history plots leave out the variables GetVariableIsInitial
					' flags.
					If theTypeIndex = GeneralDEF.PLOT_INDEX.HISTORY AndAlso GetVariableIsInitial(thesoftwareID, strVar) Then Return False
				End If

			ElseIf theVariableSelectionType = VARIABLE_SELECTION_TYPE.Custom_BackEnd Then
				' Without back-end mesh data nothing can be offered for custom slots, so False is
				' returned instead of reading through Nothing.
				If objSYMENIAModel.svBEModelDataSource Is Nothing OrElse objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource Is Nothing Then Return False
				Dim varsFromDATList = New List(Of String)
				' Copied into a new List because the secondary-variable check takes List(Of
				' String).
				For Each aVar In objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNames
					varsFromDATList.Add(aVar)
				Next
				' Only secondary names pass: a name already in the DAT list is rejected, and any
				' other name passes only when all of its primaries are in the list. Custom slots
				' therefore offer derived values, never columns the DAT already holds.
				If Not CheckAvailableSecondaryVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, strVar, varsFromDATList) Then Return False
			End If

			Return True

		End Function

		''' <summary>
		''' Fills theVars, and theDescs and theUnits when given, with the module's plot variables
		''' that pass four filters in turn: the table's own dictionary for this plot, a silent
		''' strict Check_aVariable, the entry's flag for the selected solver, and
		''' CheckVariableSelectionType. The lists are appended to, never cleared, and grow together,
		''' so index i names one variable in all three. theVars must not be Nothing.
		''' </summary>
		Shared Sub GetPlotSelectionVariables(thesoftwareID As GlobalSettings.SYMENIA_SOFTWARE, objSYMENIAModel As LanroRenModel, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES, theVariableSelectionType As VARIABLE_SELECTION_TYPE, ByRef theVars As List(Of String), Optional ByRef theDescs As List(Of String) = Nothing, Optional ByRef theUnits As List(Of String) = Nothing)

			' EVNERA and NULL have no Case and add nothing.
			Select Case thesoftwareID
				Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
					Dim theIndicesDict As New SortedDictionary(Of String, ChemVariables.OneChemFluxVariable)
					theIndicesDict = ChemVariables.GetPlotVarDictionary(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType)

					' A SortedDictionary is enumerated in key order, so entries for the chemical,
					' air-flow, flux and heat modules arrive sorted; the solid and seismic
					' branches use Dictionary, whose enumeration order the type does not promise.
					For Each aVariable In theIndicesDict.Values
						If Check_aVariable(thesoftwareID, objSYMENIAModel.svFEModelDataSource, aVariable.Variable_Viewed, False, False, "", "") Then
							' Each variable carries one flag per solver: Fehm for FEHM, SVCore for
							' GP and FlexPDE for FlexPDE. Any other solver adds nothing.
							If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aVariable.Fehm = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso aVariable.SVCore = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso aVariable.FlexPDE = True) Then
								If CheckVariableSelectionType(thesoftwareID, objSYMENIAModel, theTypeIndex, thePlotType, theVariableSelectionType, aVariable.Variable_Viewed) Then
									theVars.Add(aVariable.Variable_Viewed)
									If Not IsNothing(theDescs) Then theDescs.Add(aVariable.Description)
									' Units come from GeneralDEF.UNITS.GetUnits with the model's
									' unit system, its time unit and the entry's UnitType, so the
									' same entry can show different units in different models.
									If Not IsNothing(theUnits) Then theUnits.Add(GeneralDEF.UNITS.GetUnits(thesoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, aVariable.UnitType))
								End If
							End If
						End If
					Next

				Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
					Dim theIndicesDict As New SortedDictionary(Of String, AirFlowVariables.OneSVAirFlowVariable)
					theIndicesDict = AirFlowVariables.GetPlotVarDictionary(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType)

					For Each aVariable In theIndicesDict.Values
						If Check_aVariable(thesoftwareID, objSYMENIAModel.svFEModelDataSource, aVariable.Variable_Viewed, False, False, "", "") Then
							If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aVariable.Fehm = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso aVariable.SVCore = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso aVariable.FlexPDE = True) Then
								If CheckVariableSelectionType(thesoftwareID, objSYMENIAModel, theTypeIndex, thePlotType, theVariableSelectionType, aVariable.Variable_Viewed) Then
									theVars.Add(aVariable.Variable_Viewed)
									If Not IsNothing(theDescs) Then theDescs.Add(aVariable.Description)
									If Not IsNothing(theUnits) Then theUnits.Add(GeneralDEF.UNITS.GetUnits(thesoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, aVariable.UnitType))
								End If
							End If
						End If
					Next

				Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
					Dim theIndicesDict As New SortedDictionary(Of String, SeepVariables.OneSVFluxVariable)
					theIndicesDict = SeepVariables.GetPlotVarDictionary(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType)

					For Each aVariable In theIndicesDict.Values
						If Check_aVariable(thesoftwareID, objSYMENIAModel.svFEModelDataSource, aVariable.Variable_Viewed, False, False, "", "") Then
							If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aVariable.Fehm = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso aVariable.SVCore = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso aVariable.FlexPDE = True) Then
								If CheckVariableSelectionType(thesoftwareID, objSYMENIAModel, theTypeIndex, thePlotType, theVariableSelectionType, aVariable.Variable_Viewed) Then
									' Extra flux filter: entries marked RequiredHeat are offered
									' only when the model also has SVHeat.
									If objSYMENIAModel.svFEModelDataSource.HasSVHeat OrElse aVariable.RequiredHeat = False Then
										theVars.Add(aVariable.Variable_Viewed)
										If Not IsNothing(theDescs) Then theDescs.Add(aVariable.Description)
										If Not IsNothing(theUnits) Then theUnits.Add(GeneralDEF.UNITS.GetUnits(thesoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, aVariable.UnitType))
									End If
								End If
							End If
						End If
					Next

				Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
					Dim theIndicesDict As New SortedDictionary(Of String, HeatVariables.OneSVHeatVariable)
					theIndicesDict = HeatVariables.GetPlotVarDictionary(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType)

					For Each aVariable In theIndicesDict.Values
						If Check_aVariable(thesoftwareID, objSYMENIAModel.svFEModelDataSource, aVariable.Variable_Viewed, False, False, "", "") Then
							If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aVariable.Fehm = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso aVariable.SVCore = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso aVariable.FlexPDE = True) Then
								If CheckVariableSelectionType(thesoftwareID, objSYMENIAModel, theTypeIndex, thePlotType, theVariableSelectionType, aVariable.Variable_Viewed) Then
									theVars.Add(aVariable.Variable_Viewed)
									If Not IsNothing(theDescs) Then theDescs.Add(aVariable.Description)
									If Not IsNothing(theUnits) Then theUnits.Add(GeneralDEF.UNITS.GetUnits(thesoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, aVariable.UnitType))
								End If
							End If
						End If
					Next

				Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
					Dim theIndicesDict As New Dictionary(Of String, SolidVariables.OneSVSolidVariable)
					theIndicesDict = SolidVariables.GetPlotVarDictionary(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType)

					For Each aVariable In theIndicesDict.Values
						If Check_aVariable(thesoftwareID, objSYMENIAModel.svFEModelDataSource, aVariable.Variable_Viewed, False, False, "", "") Then
							If (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM AndAlso aVariable.Fehm = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP AndAlso aVariable.SVCore = True) OrElse (objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FlexPDE AndAlso aVariable.FlexPDE = True) Then
								If CheckVariableSelectionType(thesoftwareID, objSYMENIAModel, theTypeIndex, thePlotType, theVariableSelectionType, aVariable.Variable_Viewed) Then
									theVars.Add(aVariable.Variable_Viewed)
									If Not IsNothing(theDescs) Then theDescs.Add(aVariable.Description)
									If Not IsNothing(theUnits) Then theUnits.Add(GeneralDEF.UNITS.GetUnits(thesoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, aVariable.UnitType))
								End If
							End If
						End If
					Next

				Case GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC
					Dim theIndicesDict As New Dictionary(Of String, SeismicVariables.OneSVSeismicVariable)
					theIndicesDict = SeismicVariables.GetPlotVarDictionary(objSYMENIAModel.svFEModelDataSource, theTypeIndex, thePlotType)

					For Each aVariable In theIndicesDict.Values
						If Check_aVariable(thesoftwareID, objSYMENIAModel.svFEModelDataSource, aVariable.Variable_Viewed, False, False, "", "") Then
							' Seismic entries skip both the solver flags and
							' CheckVariableSelectionType; only their SeismicCore flag is tested,
							' so theVariableSelectionType has no effect on this module.
							If aVariable.SeismicCore = True Then
								theVars.Add(aVariable.Variable_Viewed)
								If Not IsNothing(theDescs) Then theDescs.Add(aVariable.Description)
								If Not IsNothing(theUnits) Then theUnits.Add(GeneralDEF.UNITS.GetUnits(thesoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, aVariable.UnitType))
							End If
						End If
					Next

			End Select

		End Sub

		''' <summary>
		''' Union of the GP-solver primary names of the solid, flux and heat modules present, in
		''' that order. A name already in the list is skipped, so the first module to list it fixes
		''' its position; Contains is case-sensitive, so names differing only in case are both kept.
		''' Chemical, air-flow and seismic modules contribute nothing.
		''' </summary>
		Shared Function GetSVCorePrimaryVariableList(svDataSource As SYMENIAFrontEndModelSource) As List(Of String)

			Dim svCoreVariables As New List(Of String)

			If svDataSource.HasSVSolid Then
				' Each module's list depends on a different set of model switches: solid takes
				' total stress, large strain and centrifuge; flux takes large strain and
				' centrifuge; heat takes only large strain.
				Dim aList = SolidVariables.SVCorePrimaryVarList(svDataSource.SystemType, svDataSource.HasTotalStressAnalysis, svDataSource.HasLargeStrain, svDataSource.HasCentrifugeAnalysis)
				For i = 0 To aList.Count - 1
					If Not svCoreVariables.Contains(aList(i)) Then svCoreVariables.Add(aList(i))
				Next
			End If
			If svDataSource.HasSVFlux Then
				Dim aList = SeepVariables.SVCorePrimaryVarList(svDataSource.SystemType, svDataSource.HasLargeStrain, svDataSource.HasCentrifugeAnalysis)
				For i = 0 To aList.Count - 1
					If Not svCoreVariables.Contains(aList(i)) Then svCoreVariables.Add(aList(i))
				Next
			End If
			If svDataSource.HasSVHeat Then
				Dim aList = HeatVariables.SVCorePrimaryVarList(svDataSource.SystemType, svDataSource.HasLargeStrain)
				For i = 0 To aList.Count - 1
					If Not svCoreVariables.Contains(aList(i)) Then svCoreVariables.Add(aList(i))
				Next
			End If

			Return svCoreVariables
		End Function

		''' <summary>
		''' Translates one GP-solver name into its front-end form, asking solid, flux and heat in
		''' that order and returning the first non-Nothing answer. Nothing means no present module
		''' maps the name.
		''' </summary>
		Shared Function GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(svDataSource As SYMENIAFrontEndModelSource, svcorePrimaryVarName As String) As String
			Dim theFEVarName As String = Nothing
			If svDataSource.HasSVSolid Then
				theFEVarName = SolidVariables.GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(svDataSource.SystemType, svDataSource.HasTotalStressAnalysis, svDataSource.HasLargeStrain, svDataSource.HasCentrifugeAnalysis, svcorePrimaryVarName)
				If Not IsNothing(theFEVarName) Then Return theFEVarName
			End If
			If svDataSource.HasSVFlux Then
				theFEVarName = SeepVariables.GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(svDataSource.SystemType, svDataSource.HasLargeStrain, svDataSource.HasCentrifugeAnalysis, svcorePrimaryVarName)
				If Not IsNothing(theFEVarName) Then Return theFEVarName
			End If
			If svDataSource.HasSVHeat Then
				theFEVarName = HeatVariables.GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(svDataSource.SystemType, svDataSource.HasLargeStrain, svcorePrimaryVarName)
				If Not IsNothing(theFEVarName) Then Return theFEVarName
			End If
			Return Nothing
		End Function

		''' <summary>
		''' Rewrites the list elements in place, and only when the current solver is GP. With a
		''' centrifuge analysis 'hp' becomes 'uw' before any module is asked; other names are
		''' replaced only when a mapping exists. Example: centrifuge on and {'hp', 'q'} with no
		''' mapping for 'q' becomes {'uw', 'q'}.
		''' </summary>
		Shared Sub ConvertSVCorePrimaryVariables_ToFrontEndFormatFromSVCoreFormat(svDataSource As SYMENIAFrontEndModelSource, ByRef strVariables As List(Of String))
			If svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
				Dim theFEVarName As String = ""
				For i = 0 To strVariables.Count - 1
					If svDataSource.HasCentrifugeAnalysis AndAlso strVariables(i) = "hp" Then '101210 G10
						strVariables(i) = "uw"
					Else
						theFEVarName = GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(svDataSource, strVariables(i))
						If theFEVarName IsNot Nothing Then strVariables(i) = theFEVarName
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Chooses the GP-solver list that matches the plot and tests the name against it
		''' case-insensitively. AcuMesh output files use the post-processing list; point,
		''' ground-surface, Plot-type elevation and piezometer plots use the node list; Evaporation
		''' plots with a data-summary index use the climate list; Volume_Area and Balance plots use
		''' the water-balance list. Any other combination, or a Nothing name, gives False.
		''' </summary>
		Shared Function SVCoreVariableIsValidForResultsType(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES, theVar As String) As Boolean
			If Not IsNothing(theVar) Then
				If thePlotType = GeneralDEF.PLOT_TYPES.Output_File AndAlso theTypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE Then
					If VarListToLower(AcuMeshPlot.svcorePostVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
				Else
					Select Case thePlotType
						Case GeneralDEF.PLOT_TYPES.AtPoint, GeneralDEF.PLOT_TYPES.AtGroundSurface
							If VarListToLower(NodePlot.svcoreAvailableNodeVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
						Case Else
							If thePlotType = GeneralDEF.PLOT_TYPES.Plot AndAlso theTypeIndex = GeneralDEF.PLOT_INDEX.ELEVATION Then
								If VarListToLower(NodePlot.svcoreAvailableNodeVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
							ElseIf thePlotType = GeneralDEF.PLOT_TYPES.Piezometer Then
								If VarListToLower(NodePlot.svcoreAvailableNodeVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
							Else
								If thePlotType = GeneralDEF.PLOT_TYPES.Evaporation Then
									If theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_CUMULATIVE OrElse theTypeIndex = GeneralDEF.PLOT_INDEX.DATASUMMARY_INSTANTANEOUS Then
										If VarListToLower(ClimatePlot.svcoreClimateAvailVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
									End If
								End If
								If thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then
									If VarListToLower(WaterBalancePlot.svcoreAvailableWaterBalanceVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
								ElseIf thePlotType = GeneralDEF.PLOT_TYPES.Balance Then
									If VarListToLower(WaterBalancePlot.svcoreAvailableWaterBalanceVars(svDataSource)).Contains(theVar.ToLower()) Then Return True
								End If

							End If
					End Select
				End If
			End If
			Return False
		End Function

		''' <summary>
		''' True only when every name is in the GP-solver node list, compared case-insensitively. A
		''' Nothing or empty list gives False rather than a vacuous True.
		''' </summary>
		Shared Function IsVariableCalculatedAtSVCoreNode(svDataSource As SYMENIAFrontEndModelSource, theVarList As IList(Of String)) As Boolean
			If IsNothing(theVarList) OrElse theVarList.Count = 0 Then Return False
			Dim lowerSVCoreNodeVariableNames = VarListToLower(NodePlot.svcoreAvailableNodeVars(svDataSource))
			For Each var In theVarList
				If Not lowerSVCoreNodeVariableNames.Contains(var.ToLower()) Then Return False
			Next
			Return True
		End Function

		''' <summary>
		''' Convenience overload that expands the plot's own Variable.
		''' </summary>
		Shared Function GetSVCorePrimaryVarList(aPlot As GeneralDEF.PLOT_SETTINGS, svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
			Return GetSVCorePrimaryVarList(svDataSource, aPlot.Variable)
		End Function

		Shared Function GetSVCorePrimaryVarList(svDataSource As SYMENIAFrontEndModelSource, svVarName As String) As List(Of String)
			Dim theSVCorePrimaryVarList As New List(Of String)
			' A name that is itself primary, in any case, is returned as given, keeping the
			' caller's spelling; otherwise the primaries come from SecondaryVariableCalculations,
			' and a name with none yields an empty list.
			If VarListToLower(GetSVCorePrimaryVariableList(svDataSource)).Contains(svVarName.ToLower()) Then
				theSVCorePrimaryVarList.Add(svVarName)
			Else
				Dim VarList As List(Of String)
				' The model's system type and its large-strain, total-stress and centrifuge
				' switches are passed, so the same name can expand to different primaries in
				' different models.
				VarList = SecondaryVariableCalculations.GetPrimaryVarsBySecondaryVarName(svDataSource.SystemType, svDataSource.HasLargeStrain, svDataSource.HasTotalStressAnalysis, svDataSource.HasCentrifugeAnalysis, svVarName)
				If VarList.Count > 0 Then
					theSVCorePrimaryVarList.AddRange(VarList)
				End If
			End If
			Return theSVCorePrimaryVarList
		End Function

		''' <summary>
		''' Merges the Custom_BackEnd choices for one module into the caller's lists. Names already
		''' in theVars, by exact case, are skipped together with their description and unit, so the
		''' three lists stay aligned. theDescs must be supplied; theUnits is filled only when given,
		''' although units are always computed for the temporary list.
		''' </summary>
		Shared Sub GetVarsForCustomVariableSlots(softwareID As GlobalSettings.SYMENIA_SOFTWARE, objSYMENIAModel As LanroRenModel, ByRef theVars As List(Of String), ByRef theDescs As List(Of String), Optional ByRef theUnits As List(Of String) = Nothing)
			'Used in Custom_BackEnd VarSel
			Dim tempVars As New List(Of String)
			Dim tempDescs As New List(Of String)
			Dim tempUnits As New List(Of String)
			' Fixed to the AcuMesh output-file plot and the Custom_BackEnd selection, so
			' CheckVariableSelectionType lets through only names derivable from the back-end
			' mesh's DAT variables.
			GetPlotSelectionVariables(softwareID, objSYMENIAModel, GeneralDEF.PLOT_INDEX.ACUMESH_FILE, GeneralDEF.PLOT_TYPES.Output_File, VARIABLE_SELECTION_TYPE.Custom_BackEnd, tempVars, tempDescs, tempUnits)
			If tempVars.Count > 0 Then
				For i As Integer = 0 To tempVars.Count - 1
					If Not theVars.Contains(tempVars(i)) Then
						theVars.Add(tempVars(i))
						theDescs.Add(tempDescs(i))
						If Not theUnits Is Nothing Then theUnits.Add(tempUnits(i))
					End If
				Next

			End If

		End Sub

		''' <summary>
		''' Calls the per-module overload for the flux, solid, heat, air-flow and chemical modules
		''' present, in that order. Because duplicates are skipped, a name offered by two modules
		''' keeps the description and unit of the earlier one. Seismic models contribute nothing
		''' here.
		''' </summary>
		Shared Sub GetVarsForCustomVariableSlots(objSYMENIAModel As LanroRenModel, ByRef theVars As List(Of String), ByRef theDescs As List(Of String), Optional ByRef theUnits As List(Of String) = Nothing)
			'Used in Custom_BackEnd VarSel
			If objSYMENIAModel.svFEModelDataSource.HasSVFlux Then GetVarsForCustomVariableSlots(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, objSYMENIAModel, theVars, theDescs, theUnits)
			If objSYMENIAModel.svFEModelDataSource.HasSVSolid Then GetVarsForCustomVariableSlots(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID, objSYMENIAModel, theVars, theDescs, theUnits)
			If objSYMENIAModel.svFEModelDataSource.HasSVHeat Then GetVarsForCustomVariableSlots(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, objSYMENIAModel, theVars, theDescs, theUnits)
			If objSYMENIAModel.svFEModelDataSource.HasSVAirFlow Then GetVarsForCustomVariableSlots(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, objSYMENIAModel, theVars, theDescs, theUnits)
			If objSYMENIAModel.svFEModelDataSource.HasChemFlux Then GetVarsForCustomVariableSlots(GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX, objSYMENIAModel, theVars, theDescs, theUnits)
		End Sub

		''' <summary>
		''' A name is available when it is in the DAT list, compared case-insensitively, or when all
		''' of its primaries are. Unlike CheckAvailableSecondaryVariable, a name already in the DAT
		''' counts as available.
		''' </summary>
		Shared Function CheckAvailableVariable(theSystemType As GeneralDEF.SYSTEM_TYPE, hasLargeStrain As Boolean, hasTotalStressAnalysis As Boolean, hasCentrifugeAnalysis As Boolean,
												aVar As String, svVarsFromDAT As List(Of String)) As Boolean
			If VarListToLower(svVarsFromDAT).Contains(aVar.ToLower()) Then
				Return True
			Else
				Dim thePrimaryVars = SecondaryVariableCalculations.GetPrimaryVarsBySecondaryVarName(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis, aVar)
				If CheckPrimaryVars(svVarsFromDAT, thePrimaryVars) Then Return True
				Return False
			End If
		End Function

		Shared Function CheckAvailableSecondaryVariable(theSystemType As GeneralDEF.SYSTEM_TYPE, hasLargeStrain As Boolean, hasTotalStressAnalysis As Boolean, hasCentrifugeAnalysis As Boolean,
														 aVar As String, svVarsFromDAT As List(Of String)) As Boolean
			'This function will be called for a variable that is not one of primary in DAT.
			If svVarsFromDAT.Contains(aVar) Then Return False
			' The DAT membership test above is exact-case. A name with no primaries is never
			' derivable, because CheckPrimaryVars rejects an empty list.
			Dim thePrimaryVars = SecondaryVariableCalculations.GetPrimaryVarsBySecondaryVarName(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis, aVar)
			If CheckPrimaryVars(svVarsFromDAT, thePrimaryVars) Then Return True
			Return False
		End Function

		''' <summary>
		''' Keeps the names of theVars that can be derived but are not themselves in the DAT list,
		''' in first-appearance order, dropping exact-case duplicates. An empty input gives an empty
		''' list.
		''' </summary>
		Shared Function GetAvailableSecondaryVariables(theSystemType As GeneralDEF.SYSTEM_TYPE, hasLargeStrain As Boolean, hasTotalStressAnalysis As Boolean, hasCentrifugeAnalysis As Boolean,
														theVars As List(Of String), svVarsFromDAT As List(Of String)) As List(Of String)
			Dim theAvailableSecondaryVariables As New List(Of String)
			'Loop over theVars and check if a var can be calculated using svVarsFromDAT:
			For Each aVar In theVars
				If CheckAvailableSecondaryVariable(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis, aVar, svVarsFromDAT) = True AndAlso Not theAvailableSecondaryVariables.Contains(aVar) Then theAvailableSecondaryVariables.Add(aVar)
			Next
			Return theAvailableSecondaryVariables
		End Function

		''' <summary>
		''' Concatenates the variable lists of every ACUMESH_FILE output-file plot, for every module
		''' key the plot returns, so the result does not record which module a name came from.
		''' Duplicates across plots or modules are kept; GetAcuMeshPlotVarsNotinDAT removes them
		''' through GetAvailableSecondaryVariables. PlotSettingList must not be Nothing here.
		''' </summary>
		Shared Function GetAcuMeshAllVariables(svDataSource As SYMENIAFrontEndModelSource) As List(Of String)
			Dim theAcuMeshAllVariables As New List(Of String)
			For Each aPlot As GeneralDEF.PLOT_SETTINGS In svDataSource.OutputSettings.PlotSettingList
				If aPlot.TypeIndex = GeneralDEF.PLOT_INDEX.ACUMESH_FILE AndAlso aPlot.PlotType = GeneralDEF.PLOT_TYPES.Output_File Then
					Dim thePlotVarsList As Dictionary(Of GlobalSettings.SYMENIA_SOFTWARE, List(Of String)) = aPlot.GetAcuMeshVarList(svDataSource)
					For Each key In thePlotVarsList.Keys
						theAcuMeshAllVariables.AddRange(thePlotVarsList(key))
					Next
				End If
			Next
			Return theAcuMeshAllVariables
		End Function

		Shared Function GetAcuMeshPlotVarsNotinDAT(svDataSource As SYMENIAFrontEndModelSource, svVarsFromDAT As List(Of String)) As List(Of String)
			Dim plotVarsNotinDAT As New List(Of String)
			' This guard keeps GetAcuMeshAllVariables from enumerating a Nothing plot list;
			' without plot settings the result is empty.
			If svDataSource.OutputSettings.PlotSettingList IsNot Nothing Then
				Dim allAcuMeshVars = GetAcuMeshAllVariables(svDataSource)
				plotVarsNotinDAT = GetAvailableSecondaryVariables(svDataSource.SystemType, svDataSource.HasLargeStrain, svDataSource.HasTotalStressAnalysis, svDataSource.HasCentrifugeAnalysis, allAcuMeshVars, svVarsFromDAT)
			End If
			Return plotVarsNotinDAT
		End Function

		''' <summary>
		''' True only when the primary list is non-empty and each of its names appears in the first
		''' list, both sides lowercased. Example: primaries {'sx', 'SY'} against {'SX', 'sy', 'uw'}
		''' give True; adding 'sz' to the primaries gives False. A Nothing first list gives False.
		''' </summary>
		Shared Function CheckPrimaryVars(svPrimaryVarsFromSVCoreAcuMesh As List(Of String), svPrimaryVars As List(Of String)) As Boolean
			If svPrimaryVarsFromSVCoreAcuMesh Is Nothing OrElse svPrimaryVars.Count = 0 Then Return False
			Dim theLowerSvPrimaryVars As List(Of String) = VarListToLower(svPrimaryVars)
			Dim theLowerSvPrimaryVarsFromSVCoreAcuMesh As List(Of String) = VarListToLower(svPrimaryVarsFromSVCoreAcuMesh)
			For Each var In theLowerSvPrimaryVars
				If Not theLowerSvPrimaryVarsFromSVCoreAcuMesh.Contains(var) Then Return False
			Next
			Return True
		End Function

		''' <summary>
		''' Returns a new lowercased copy and leaves the input untouched; a Nothing input gives an
		''' empty list, so callers can pass lists that may be missing.
		''' </summary>
		Shared Function VarListToLower(theList As List(Of String)) As List(Of String)
			Dim theLowerList As New List(Of String)
			If IsNothing(theList) Then Return theLowerList
			For Each str As String In theList
				theLowerList.Add(str.ToLower)
			Next
			Return theLowerList
		End Function
#End Region

#Region "Custom Column Variables"
#Region "Get Custom Variables"

		''' <summary>
		''' Builds the names for numCustomVariableNames custom columns. Requested names are kept
		''' only if they can be derived from the DAT list without being in it. When none survive and
		''' the call is not for initial conditions, the derivable AcuMesh plot variables come first,
		''' then the derivable defaults not already chosen. The result is then padded with empty
		''' strings or cut to exactly numCustomVariableNames entries.
		''' </summary>
		Shared Function GetCustomVariables(svDataSource As SYMENIAFrontEndModelSource, theCurrentCustomVariableNames As List(Of String), numCustomVariableNames As Integer, svVarsFromDAT As List(Of String), Optional blnReadDATForIC As Boolean = False) As List(Of String)
			Dim theRequestedCustomVariableNames As New List(Of String)
			Dim theCurrentCustomVariableNames2 As New List(Of String)
			' The caller's list is assigned by reference, not copied; it is only read afterwards,
			' because GetAvailableSecondaryVariables returns a new list.
			If Not IsNothing(theCurrentCustomVariableNames) Then theRequestedCustomVariableNames = theCurrentCustomVariableNames

			theCurrentCustomVariableNames2 = GetAvailableSecondaryVariables(svDataSource.SystemType, svDataSource.HasLargeStrain, svDataSource.HasTotalStressAnalysis, svDataSource.HasCentrifugeAnalysis, theRequestedCustomVariableNames, svVarsFromDAT)

			If blnReadDATForIC = False Then 'If True (In Initial Conditions section) do not use additional AcuMesh variables
				' Defaults are used only when no requested name survives. Example: requested 's1'
				' plus an underivable name, with 's1' derivable, keeps just 's1', so no AcuMesh or
				' default names are added.
				If theCurrentCustomVariableNames2.Count = 0 Then
					Dim theAcuMeshPlotVars = GetAcuMeshPlotVarsNotinDAT(svDataSource, svVarsFromDAT)
					theCurrentCustomVariableNames2.AddRange(theAcuMeshPlotVars)

					Dim theDefaultCustomVariables = GetDefaultCustomVariables(svDataSource, svVarsFromDAT)
					For i = 0 To theDefaultCustomVariables.Count - 1
						' Defaults are appended after the AcuMesh names and skip exact-case
						' duplicates, so AcuMesh choices take the first columns.
						If Not theCurrentCustomVariableNames2.Contains(theDefaultCustomVariables(i)) Then theCurrentCustomVariableNames2.Add(theDefaultCustomVariables(i))
					Next
				End If
			End If

			' The For bound is evaluated once, before any blanks are added, so exactly
			' numCustomVariableNames minus Count blanks are appended. Example: one name and five
			' slots runs i from 0 to 3 and gives {'s1', '', '', '', ''}.
			If theCurrentCustomVariableNames2.Count < numCustomVariableNames Then '101210 G10
				For i = 0 To numCustomVariableNames - theCurrentCustomVariableNames2.Count - 1
					theCurrentCustomVariableNames2.Add("")
				Next
			ElseIf theCurrentCustomVariableNames2.Count > numCustomVariableNames Then
				' Keeps the first numCustomVariableNames entries. Zero empties the list, and a
				' negative numCustomVariableNames makes RemoveRange throw.
				theCurrentCustomVariableNames2.RemoveRange(numCustomVariableNames, theCurrentCustomVariableNames2.Count - numCustomVariableNames)
			End If
			Return theCurrentCustomVariableNames2
		End Function

		''' <summary>
		''' Candidate default columns by module and system type, filtered at the end so only names
		''' derivable from the DAT list, and not in it, remain. The filter also drops duplicates
		''' such as 'h', which the flux block and the total-stress solid block both add.
		''' </summary>
		Shared Function GetDefaultCustomVariables(svDataSource As SYMENIAFrontEndModelSource, svVarsFromDAT As List(Of String)) As List(Of String)
			Dim theDefaultCustomVariables As New List(Of String)
			If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
				' Any system type not named below, including TWO_DIMMENSION and PLAN_2D, gets the
				' x and y components.
				theDefaultCustomVariables.AddRange({"h", "uw", "Sat", "n"})
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
					theDefaultCustomVariables.AddRange({"fluxx", "fluxy", "fluxz", "vx", "vy", "vz"})
				ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
					theDefaultCustomVariables.AddRange({"fluxr", "fluxz", "vrad", "vz"})
				ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
					theDefaultCustomVariables.AddRange({"fluxx", "vx"})
				ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
					theDefaultCustomVariables.AddRange({"fluxy", "vy"})
				Else
					theDefaultCustomVariables.AddRange({"fluxx", "fluxy", "vx", "vy"})
				End If
			End If
			If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSEISMIC) Then
				' Seismic displacement components are always offered; the Vx, Vy, Ax, Ay names
				' only for TWO_DIMMENSION.
				theDefaultCustomVariables.AddRange({"Ux", "Uy"})
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
					theDefaultCustomVariables.AddRange({"Vx", "Vy", "Ax", "Ay"})
				End If
			End If
			If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVSOLID) Then
				' Large strain offers X, Y, Z; small strain offers Xm, Ym, Zm. In a 1D vertical
				' model only the Y form is added.
				If svDataSource.GlobalModelSettings.SolidModelSettings.LargeStrain = True Then
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						theDefaultCustomVariables.AddRange({"X", "Y", "Z"})
					ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
						theDefaultCustomVariables.AddRange({"Y"})
					Else
						theDefaultCustomVariables.AddRange({"X", "Y"})
					End If
				Else
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						theDefaultCustomVariables.AddRange({"Xm", "Ym", "Zm"})
					ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
						theDefaultCustomVariables.AddRange({"Ym"})
					Else
						theDefaultCustomVariables.AddRange({"Xm", "Ym"})
					End If
				End If

				' 'uw' is added here only for solid models without SVFLUX, since the flux block
				' already adds it otherwise.
				If svDataSource.ModelProcessDetailsList.Contains(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) = False Then
					theDefaultCustomVariables.Add("uw")
				End If

				If Not svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then theDefaultCustomVariables.Add("totd")
				' Effective and total analyses add different stress lists by system type; any
				' other STRESS_ANALYSIS_TYPE adds no stress names.
				If svDataSource.GlobalModelSettings.SolidModelSettings.StressAnalysisType = SYMENIA.SVSFEModels.SVSolid.SolidModelSettings.STRESS_ANALYSIS_TYPE.EFFECTIVE Then
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						theDefaultCustomVariables.AddRange({"s1eff", "s3eff", "pukeff", "quk"})
						theDefaultCustomVariables.AddRange({"sx", "sy", "sz", "s1", "s3", "puk"})
					ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
						theDefaultCustomVariables.AddRange({"pukeff", "quk"})
						theDefaultCustomVariables.AddRange({"sx", "sy", "sz", "puk"})
					Else
						theDefaultCustomVariables.AddRange({"s1eff", "s3eff", "thet", "pukeff", "quk", "saveeff"})
						theDefaultCustomVariables.AddRange({"sx", "sy", "sz", "s1", "s3", "puk", "save"})
					End If
				ElseIf svDataSource.GlobalModelSettings.SolidModelSettings.StressAnalysisType = SYMENIA.SVSFEModels.SVSolid.SolidModelSettings.STRESS_ANALYSIS_TYPE.TOTAL Then
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						theDefaultCustomVariables.AddRange({"s1", "s3", "puk", "quk"})
						theDefaultCustomVariables.AddRange({"sxeff", "syeff", "szeff", "s1eff", "s3eff", "pukeff", "h"})
					ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
						theDefaultCustomVariables.AddRange({"puk", "quk"})
						theDefaultCustomVariables.AddRange({"syeff", "pukeff", "h"})
					Else
						theDefaultCustomVariables.AddRange({"s1", "s3", "thet", "puk", "quk", "save"})
						theDefaultCustomVariables.AddRange({"sxeff", "syeff", "szeff", "s1eff", "s3eff", "pukeff", "h"})
					End If
				End If
			End If

			' Filtering last means a default listed above never reaches the columns unless it is
			' derivable from the DAT variables and absent from them.
			Return GetAvailableSecondaryVariables(svDataSource.SystemType, svDataSource.HasLargeStrain, svDataSource.HasTotalStressAnalysis, svDataSource.HasCentrifugeAnalysis, theDefaultCustomVariables, svVarsFromDAT)
		End Function

#End Region
#End Region

#Region "Add Plot"
#Region "Variable Combinations"
		''' <summary>
		''' Gives the single variable name that stands for a combination. SVFlux_Velocity and
		''' ChemFlux_Velocity both give 'vavg', Advanced gives 'Advanced', and a value outside the
		''' enumeration gives an empty string.
		''' </summary>
		Shared Function GetVariableCombinationVariable(theVariableCombination As VARIABLECOMBINATIONS) As String
			Select Case theVariableCombination
				Case VARIABLECOMBINATIONS.SVFlux_Flux
					Return "flux"
				Case VARIABLECOMBINATIONS.SVFlux_Velocity
					Return "vavg"
				Case VARIABLECOMBINATIONS.ChemFlux_Disp
					Return "SVCHEM_Disp"
				Case VARIABLECOMBINATIONS.ChemFlux_Adv
					Return "SVCHEM_Adv"
				Case VARIABLECOMBINATIONS.ChemFlux_Comb
					Return "SVCHEM_Comb"
				Case VARIABLECOMBINATIONS.ChemFlux_Velocity
					Return "vavg"
				Case VARIABLECOMBINATIONS.ChemFlux_GasDiff
					Return "SVCHEM_GasDiff"
				Case VARIABLECOMBINATIONS.ChemFlux_GasAdv
					Return "SVCHEM_GasAdv"
				Case VARIABLECOMBINATIONS.ChemFlux_GasComb
					Return "SVCHEM_GasComb"
				Case VARIABLECOMBINATIONS.SVHeat_Flux
					Return "fluxt"
				Case VARIABLECOMBINATIONS.SVAirFlow_Flux
					Return "fluxa"
				Case VARIABLECOMBINATIONS.SVAirFlow_Velocity
					Return "va"
				Case VARIABLECOMBINATIONS.SVAirFlow_Mass
					Return "q"
				Case VARIABLECOMBINATIONS.Advanced
					Return "Advanced"
				Case Else
					Return ""
			End Select
		End Function

		''' <summary>
		''' Recognises a u, v, w selection as a fixed combination. Tests run in a fixed order and
		''' the first match wins. In VB AndAlso binds tighter than OrElse, so each row of a test is
		''' its own system-type clause: 3D needs all three names, 1D vertical looks only at v, 1D
		''' horizontal only at u, the rest at u and v.
		''' </summary>
		Shared Function GetSelectedVariableCombination(svDataSource As SYMENIAFrontEndModelSource, uIndex As Integer, vIndex As Integer, wIndex As Integer, variableNames As List(Of String)) As VARIABLECOMBINATIONS

			Dim uVar As String = ""
			' Indices outside variableNames leave an empty name, which matches nothing. Names are
			' lowercased so the comparisons below are case-insensitive. Example: 'FluxX' at uIndex
			' and 'fluxy' at vIndex in a 2D flux model give SVFlux_Flux; wIndex is not looked at.
			If uIndex > -1 AndAlso uIndex <= variableNames.Count - 1 Then uVar = variableNames(uIndex).ToLower
			Dim vVar As String = ""
			If vIndex > -1 AndAlso vIndex <= variableNames.Count - 1 Then vVar = variableNames(vIndex).ToLower
			Dim wVar As String = ""
			If wIndex > -1 AndAlso wIndex <= variableNames.Count - 1 Then wVar = variableNames(wIndex).ToLower

			If svDataSource.HasSVFlux OrElse svDataSource.HasSVSolid Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "fluxx" AndAlso vVar = "fluxy" AndAlso wVar = "fluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "fluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "fluxx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "fluxr" AndAlso vVar = "fluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "fluxx" AndAlso vVar = "fluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "fluxx" AndAlso vVar = "fluxy" Then
					Return VARIABLECOMBINATIONS.SVFlux_Flux
				End If
			End If

			' Velocity tests for flux or solid models come before the ChemFlux velocity test with
			' the same names, so a model with SVFlux or SVSolid and ChemFlux gets SVFlux_Velocity
			' for vx, vy; ChemFlux_Velocity is returned only when neither of those two modules is
			' present.
			If svDataSource.HasSVFlux OrElse svDataSource.HasSVSolid Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "vx" AndAlso vVar = "vy" AndAlso wVar = "vz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "vy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "vx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "vr" AndAlso vVar = "vz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "vx" AndAlso vVar = "vy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "vx" AndAlso vVar = "vy" Then
					Return VARIABLECOMBINATIONS.SVFlux_Velocity
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "dispxflux" AndAlso vVar = "dispyflux" AndAlso wVar = "dispzflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "dispyflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "dispxflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "disprflux" AndAlso vVar = "dispzflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "dispxflux" AndAlso vVar = "dispyflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "dispxflux" AndAlso vVar = "dispyflux" Then
					Return VARIABLECOMBINATIONS.ChemFlux_Disp
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "advxflux" AndAlso vVar = "advyflux" AndAlso wVar = "advzflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "advyflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "advxflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "advrflux" AndAlso vVar = "advzflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "advxflux" AndAlso vVar = "advyflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "advxflux" AndAlso vVar = "advyflux" Then
					Return VARIABLECOMBINATIONS.ChemFlux_Adv
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "combxflux" AndAlso vVar = "combyflux" AndAlso wVar = "combzflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "combyflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "combxflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "combrflux" AndAlso vVar = "combzflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "combxflux" AndAlso vVar = "combyflux" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "combxflux" AndAlso vVar = "combyflux" Then
					Return VARIABLECOMBINATIONS.ChemFlux_Comb
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "gasdifffluxx" AndAlso vVar = "gasdifffluxy" AndAlso wVar = "gasdifffluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "gasdifffluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "gasdifffluxx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "gasdifffluxr" AndAlso vVar = "gasdifffluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "gasdifffluxx" AndAlso vVar = "gasdifffluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "gasdifffluxx" AndAlso vVar = "gasdifffluxy" Then
					Return VARIABLECOMBINATIONS.ChemFlux_GasDiff
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "gasadvfluxx" AndAlso vVar = "gasadvfluxy" AndAlso wVar = "gasadvfluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "gasadvfluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "gasadvfluxx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "gasadvfluxr" AndAlso vVar = "gasadvfluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "gasadvfluxx" AndAlso vVar = "gasadvfluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "gasadvfluxx" AndAlso vVar = "gasadvfluxy" Then
					Return VARIABLECOMBINATIONS.ChemFlux_GasAdv
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "gascombfluxx" AndAlso vVar = "gascombfluxy" AndAlso wVar = "gascombfluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "gascombfluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "gascombfluxx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "gascombfluxr" AndAlso vVar = "gascombfluxz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "gascombfluxx" AndAlso vVar = "gascombfluxy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "gascombfluxx" AndAlso vVar = "gascombfluxy" Then
					Return VARIABLECOMBINATIONS.ChemFlux_GasComb
				End If
			End If

			If svDataSource.HasChemFlux Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "vx" AndAlso vVar = "vy" AndAlso wVar = "vz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "vy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "vx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "vr" AndAlso vVar = "vz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "vx" AndAlso vVar = "vy" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "vx" AndAlso vVar = "vy" Then
					Return VARIABLECOMBINATIONS.ChemFlux_Velocity
				End If
			End If

			' Heat and air-flow patterns use their own name families (fluxt, fluxa, va and q
			' prefixes), so they do not collide with the flux and chemical tests above.
			If svDataSource.HasSVHeat Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "fluxtx" AndAlso vVar = "fluxty" AndAlso wVar = "fluxtz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "fluxty" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "fluxtx" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "fluxtr" AndAlso vVar = "fluxtz" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "fluxtx" AndAlso vVar = "fluxty" OrElse
						svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "fluxtx" AndAlso vVar = "fluxty" Then
					Return VARIABLECOMBINATIONS.SVHeat_Flux
				End If
			End If

			If svDataSource.HasSVAirFlow Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "fluxax" AndAlso vVar = "fluxay" AndAlso wVar = "fluxaz" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "fluxay" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "fluxax" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "fluxar" AndAlso vVar = "fluxaz" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "fluxax" AndAlso vVar = "fluxay" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "fluxax" AndAlso vVar = "fluxay" Then
					Return VARIABLECOMBINATIONS.SVAirFlow_Flux
				End If
			End If

			If svDataSource.HasSVAirFlow Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "vax" AndAlso vVar = "vay" AndAlso wVar = "vaz" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "vay" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "vax" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "var" AndAlso vVar = "vaz" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "vax" AndAlso vVar = "vay" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "vax" AndAlso vVar = "vay" Then
					Return VARIABLECOMBINATIONS.SVAirFlow_Velocity
				End If
			End If

			If svDataSource.HasSVAirFlow Then
				' When no test matches, including when the model lacks the module a pattern
				' belongs to, control falls through to Advanced.
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso uVar = "qx" AndAlso vVar = "qy" AndAlso wVar = "qz" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso vVar = "qy" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H AndAlso uVar = "qx" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso uVar = "qr" AndAlso vVar = "qz" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.PLAN_2D AndAlso uVar = "qx" AndAlso vVar = "qy" OrElse
					svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso uVar = "qx" AndAlso vVar = "qy" Then
					Return VARIABLECOMBINATIONS.SVAirFlow_Mass
				End If
			End If

			'Return a combination of variables from the custom Variable Names List:
			Return VARIABLECOMBINATIONS.Advanced


		End Function

		''' <summary>
		''' Reverse of GetSelectedVariableCombination: writes the positions of the combination's
		''' component names into the ByRef indices, using IndexOf on a lowercased copy (first
		''' occurrence, -1 when absent) and -1 for axes the system type lacks. True means the
		''' combination belongs to a module present in the model, not that the names were found.
		''' Example: 2D flux model, {'h', 'VX', 'vy'} and SVFlux_Velocity give u=1, v=2, w=-1 and
		''' True.
		''' </summary>
		Shared Function GetVariableCombinationIndicies(svDataSource As SYMENIAFrontEndModelSource, theVariableCombination As VARIABLECOMBINATIONS, ByRef uIndex As Integer, ByRef vIndex As Integer, ByRef wIndex As Integer, variableNames As List(Of String)) As Boolean

			'Put all of the variable names into a lower case list:
			Dim varsLowerList As New List(Of String)
			' A lowercased copy lets IndexOf match the lowercase names below whatever the case in
			' variableNames, while the positions still refer to variableNames itself.
			For i As Integer = 0 To variableNames.Count - 1
				varsLowerList.Add(variableNames(i).ToLower)
			Next

			If svDataSource.HasSVFlux OrElse svDataSource.HasSVSolid Then
				If theVariableCombination = VARIABLECOMBINATIONS.SVFlux_Flux Then
					' If SystemType is none of the six handled values, no Case runs, the indices
					' keep what the caller passed in, and True is still returned.
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("fluxx")
							vIndex = varsLowerList.IndexOf("fluxy")
							wIndex = varsLowerList.IndexOf("fluxz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("fluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("fluxx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("fluxr")
							vIndex = varsLowerList.IndexOf("fluxz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("fluxx")
							vIndex = varsLowerList.IndexOf("fluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("fluxx")
							vIndex = varsLowerList.IndexOf("fluxy")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			If svDataSource.HasSVFlux OrElse svDataSource.HasSVSolid Then
				If theVariableCombination = VARIABLECOMBINATIONS.SVFlux_Velocity Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = varsLowerList.IndexOf("vz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("vr")
							vIndex = varsLowerList.IndexOf("vz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			' The chemical combinations share one module test and are told apart by an ElseIf
			' chain on the requested value; ChemFlux_Velocity uses the same vx, vy, vz names as
			' SVFlux_Velocity.
			If svDataSource.HasChemFlux Then
				If theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_Disp Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("dispxflux")
							vIndex = varsLowerList.IndexOf("dispyflux")
							wIndex = varsLowerList.IndexOf("dispzflux")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("dispyflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("dispxflux")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("disprflux")
							vIndex = varsLowerList.IndexOf("dispzflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("dispxflux")
							vIndex = varsLowerList.IndexOf("dispyflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("dispxflux")
							vIndex = varsLowerList.IndexOf("dispyflux")
							wIndex = -1
					End Select
					Return True
				ElseIf theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_Adv Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("advxflux")
							vIndex = varsLowerList.IndexOf("advyflux")
							wIndex = varsLowerList.IndexOf("advzflux")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("advyflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("advxflux")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("advrflux")
							vIndex = varsLowerList.IndexOf("advzflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("advxflux")
							vIndex = varsLowerList.IndexOf("advyflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("advxflux")
							vIndex = varsLowerList.IndexOf("advyflux")
							wIndex = -1
					End Select
					Return True
				ElseIf theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_Comb Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("combxflux")
							vIndex = varsLowerList.IndexOf("combyflux")
							wIndex = varsLowerList.IndexOf("combzflux")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("combyflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("combxflux")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("combrflux")
							vIndex = varsLowerList.IndexOf("combzflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("combxflux")
							vIndex = varsLowerList.IndexOf("combyflux")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("combxflux")
							vIndex = varsLowerList.IndexOf("combyflux")
							wIndex = -1
					End Select
					Return True
				ElseIf theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_GasDiff Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("gasdifffluxx")
							vIndex = varsLowerList.IndexOf("gasdifffluxy")
							wIndex = varsLowerList.IndexOf("gasdifffluxz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("gasdifffluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("gasdifffluxx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("gasdifffluxr")
							vIndex = varsLowerList.IndexOf("gasdifffluxz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("gasdifffluxx")
							vIndex = varsLowerList.IndexOf("gasdifffluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("gasdifffluxx")
							vIndex = varsLowerList.IndexOf("gasdifffluxy")
							wIndex = -1
					End Select
					Return True
				ElseIf theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_GasAdv Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("gasadvfluxx")
							vIndex = varsLowerList.IndexOf("gasadvfluxy")
							wIndex = varsLowerList.IndexOf("gasadvfluxz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("gasadvfluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("gasadvfluxx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("gasadvfluxr")
							vIndex = varsLowerList.IndexOf("gasadvfluxz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("gasadvfluxx")
							vIndex = varsLowerList.IndexOf("gasadvfluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("gasadvfluxx")
							vIndex = varsLowerList.IndexOf("gasadvfluxy")
							wIndex = -1
					End Select
					Return True
				ElseIf theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_GasComb Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("gascombfluxx")
							vIndex = varsLowerList.IndexOf("gascombfluxy")
							wIndex = varsLowerList.IndexOf("gascombfluxz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("gascombfluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("gascombfluxx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("gascombfluxr")
							vIndex = varsLowerList.IndexOf("gascombfluxz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("gascombfluxx")
							vIndex = varsLowerList.IndexOf("gascombfluxy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("gascombfluxx")
							vIndex = varsLowerList.IndexOf("gascombfluxy")
							wIndex = -1
					End Select
					Return True
				ElseIf theVariableCombination = VARIABLECOMBINATIONS.ChemFlux_Velocity Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = varsLowerList.IndexOf("vz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("vr")
							vIndex = varsLowerList.IndexOf("vz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("vx")
							vIndex = varsLowerList.IndexOf("vy")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			If svDataSource.HasSVHeat Then
				If theVariableCombination = VARIABLECOMBINATIONS.SVHeat_Flux Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("fluxtx")
							vIndex = varsLowerList.IndexOf("fluxty")
							wIndex = varsLowerList.IndexOf("fluxtz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("fluxty")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("fluxtx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("fluxtr")
							vIndex = varsLowerList.IndexOf("fluxtz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("fluxtx")
							vIndex = varsLowerList.IndexOf("fluxty")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("fluxtx")
							vIndex = varsLowerList.IndexOf("fluxty")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			If svDataSource.HasSVAirFlow Then
				If theVariableCombination = VARIABLECOMBINATIONS.SVAirFlow_Flux Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("fluxax")
							vIndex = varsLowerList.IndexOf("fluxay")
							wIndex = varsLowerList.IndexOf("fluxaz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("fluxay")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("fluxax")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("fluxar")
							vIndex = varsLowerList.IndexOf("fluxaz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("fluxax")
							vIndex = varsLowerList.IndexOf("fluxay")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("fluxax")
							vIndex = varsLowerList.IndexOf("fluxay")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			If svDataSource.HasSVAirFlow Then
				If theVariableCombination = VARIABLECOMBINATIONS.SVAirFlow_Velocity Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("vax")
							vIndex = varsLowerList.IndexOf("vay")
							wIndex = varsLowerList.IndexOf("vaz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("vay")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("vax")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("var")
							vIndex = varsLowerList.IndexOf("vaz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("vax")
							vIndex = varsLowerList.IndexOf("vay")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("vax")
							vIndex = varsLowerList.IndexOf("vay")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			If svDataSource.HasSVAirFlow Then
				If theVariableCombination = VARIABLECOMBINATIONS.SVAirFlow_Mass Then
					Select Case svDataSource.SystemType
						Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
							uIndex = varsLowerList.IndexOf("qx")
							vIndex = varsLowerList.IndexOf("qy")
							wIndex = varsLowerList.IndexOf("qz")
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
							uIndex = -1
							vIndex = varsLowerList.IndexOf("qy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
							uIndex = varsLowerList.IndexOf("qx")
							vIndex = -1
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
							uIndex = varsLowerList.IndexOf("qr")
							vIndex = varsLowerList.IndexOf("qz")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
							uIndex = varsLowerList.IndexOf("qx")
							vIndex = varsLowerList.IndexOf("qy")
							wIndex = -1
						Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
							uIndex = varsLowerList.IndexOf("qx")
							vIndex = varsLowerList.IndexOf("qy")
							wIndex = -1
					End Select
					Return True
				End If
			End If

			' Advanced, a combination of a module the model lacks, or any unhandled value ends
			' here with all three indices cleared and False.
			uIndex = -1
			vIndex = -1
			wIndex = -1
			Return False

		End Function

#End Region
#End Region

		''' <summary>
		''' Return all of the variables that are required for calculating the material properties
		''' </summary>
		Shared Function Missing_AcuMeshVariablesForMaterialVerification(objSYMENIAModel As LanroRenModel) As List(Of String)
			' Holds only names that CheckAvailableVariable can neither find nor derive from the
			' back-end mesh's VariableNamesList(False); an empty result means nothing is missing.
			' The back-end model and its mesh data are read without a Nothing check, so they must
			' be loaded before this is called.
			Dim theVariables As New List(Of String)

			' Checks depend on the module mix: flux with solid, flux without solid, and heat
			' without flux. A model with neither flux nor heat returns an empty list.
			If objSYMENIAModel.svFEModelDataSource.HasSVFlux AndAlso objSYMENIAModel.svFEModelDataSource.HasSVSolid Then
				'Need to check that axisymetric has values for parameters in the body data (all the same configuration parameters as flux), otherwise there will be calculated vr, vz

				If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "vr", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("vr")

				' The effective stress name comes from GetVerificationEffStressVar and is reported
				' as returned. 'vr' above is checked for every system type.
				If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, objSYMENIAModel.svFEModelDataSource.GetVerificationEffStressVar, objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add(objSYMENIAModel.svFEModelDataSource.GetVerificationEffStressVar)

				' Exactly one conductivity name is checked: 'ky' in 1D vertical models, 'kx' in
				' all others, axisymmetric included.
				If Not objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "kx", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("kx")
				End If
				If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "ky", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("ky")
				End If
			Else
				If objSYMENIAModel.svFEModelDataSource.HasSVFlux Then
					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "uw", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("uw")
					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "vwc", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("vwc")

					' Flux-only conductivity: 'ky' in 1D vertical, 'kr' in axisymmetric, 'kx' for
					' every other system type.
					If Not objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso Not objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
						If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "kx", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("kx")
					End If
					If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
						If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "ky", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("ky")
					End If
					If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
						If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "kr", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("kr")
					End If
				ElseIf objSYMENIAModel.svFEModelDataSource.HasSVHeat Then

					' Heat conductivity follows the same pattern with 'kty', 'ktr' and 'ktx'. This
					' branch is reached only when SVFLUX is absent, so coupled flux and heat
					' models are checked for the flux names alone.
					If Not objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso Not objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
						If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "ktx", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("ktx")
					End If
					If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
						If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "kty", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("kty")
					End If
					If objSYMENIAModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
						If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "ktr", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("ktr")
					End If
					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "te", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("Te")
					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "c", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("c")

					If CheckAvailableVariable(objSYMENIAModel.svFEModelDataSource.SystemType, objSYMENIAModel.svFEModelDataSource.HasLargeStrain, objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis, objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis, "uvwc", objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) = False Then theVariables.Add("uvwc")
				End If
			End If

			Return theVariables
		End Function

#Region "Capture or Print Legend"

#Region "Get Sort Order for categories"

		''' <summary>
		''' Fixed sort key for a category name, matched with exact case. Numbers fall in bands: 1 to
		''' 8, 10 to 14, 20 to 27, 30 to 33, 50 to 53, then 59, 60, 90 and 91; unknown categories
		''' get 100 and sort last. 'Water Pressure' and 'Volume-Mass' depend on the module, and a
		''' module without a branch there reaches End Select without a Return, so the function
		''' yields Integer's default 0 and sorts first.
		''' </summary>
		Public Shared Function GetCategorySortOrder(category As String, softwareId As GlobalSettings.SYMENIA_SOFTWARE) As Integer
			Select Case category
				Case "Water Pressure"
					' 'Water Pressure' is 1 for SVFLUX and 24 for SVSOLID, placing it between
					' Secondary Stress and Strain in the solid band.
					If softwareId = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
						Return 1
					ElseIf softwareId = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
						Return 24
					End If
				Case "Volume-Mass"
					' 'Volume-Mass' lands inside each module's band: 2 for SVFLUX, 11 for
					' SVAIRFLOW, 21 for SVSOLID, 31 for SVHEAT, 51 for CHEMFLUX and 59 for EVNERA.
					' Example: NULL or SVSEISMIC gives 0.
					If softwareId = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then
						Return 2
					ElseIf softwareId = GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX Then
						Return 51
					ElseIf softwareId = GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW Then
						Return 11
					ElseIf softwareId = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
						Return 31
					ElseIf softwareId = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
						Return 21
					ElseIf softwareId = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
						Return 59
					End If
				Case "Water Flow"
					Return 3
				Case "Hydraulic Conductivity"
					Return 4
				Case "Vapour Pressure"
					Return 5
				Case "Vapour Flow"
					Return 6
				Case "Diffusion Coefficient"
					Return 7
				Case "Sink"
					Return 8
				Case "Air Pressure"
					Return 10
				Case "Air Flow"
					Return 12
				Case "Air Permeability"
					Return 13
				Case "Air Sink"
					Return 14
				Case "Displacement"
					Return 20
				Case "Stress"
					Return 22
				Case "Secondary Stress"
					Return 23
				Case "Strain"
					Return 25
				Case "Secondary Strain"
					Return 26
				Case "Material Properties"
					Return 27
				Case "Temperature"
					Return 30
				Case "Heat Flow"
					Return 32
				Case "Conductivity"
					Return 33
				Case "Concentration"
					Return 50
				Case "Contaminant Flow"
					Return 52
				Case "Contaminant Transport"
					Return 53
				Case "Geometry"
					Return 60
				Case "Acceleration"
					Return 90
				Case "Velocity"
					Return 91
				Case Else
					Return 100
			End Select
		End Function

#End Region

#End Region

	End Class

End Namespace
