' Builds two static catalogs of model variables, both filled once by their type initializers
' before first use. VariablesProbability keeps four VARIABLE_PROBABILITY records in an ArrayList
' and finds them by integer ID with a linear scan. It also rebuilds each soil's stage-value lists
' to hold one entry per probability sample. WellVariables keys four WELL_VARIABLES records by
' variable name in a Dictionary. Callers filter these records by software for history plots, or
' resolve a record's unit text through the model's unit settings.
Namespace SVSFEModels

    ''' <summary>
    ''' Class for stageable variables in probability analysis
    ''' </summary>
    <Serializable()> _
    Public Class VariablesProbability

        ''' <summary>
        ''' The Boolean flags are set per record in AddProbabilityVariables. Since this is a
        ''' structure, every record read back from the list is a copy.
        ''' </summary>
        <Serializable()> _
        Public Structure VARIABLE_PROBABILITY
            Public variableID As Integer
            Public softwareID As GlobalSettings.SYMENIA_SOFTWARE
            Public variableName As String
            Public description As String
            Public available As Boolean

            Public MC As Boolean
            Public UN As Boolean
            Public UND As Boolean
            Public NO As Boolean
            Public BED As Boolean
            Public ANIS As Boolean
            Public ANIF As Boolean
            Public BI As Boolean
            Public VSR As Boolean
            Public FU As Boolean
            Public SNSF As Boolean
            Public HB As Boolean
            Public UNSPhib As Boolean
            Public UNSNonLinear As Boolean

        End Structure

        ''' <summary>
        ''' The list holds boxed structures, so editing a record obtained from it changes only the
        ''' local copy, not the stored entry.
        ''' </summary>
        Private Shared _ProbabilityVariableList As ArrayList

        ''' <summary>
        ''' Probability variables
        ''' </summary>
        Public Shared ReadOnly Property ProbabilityVariableList() As ArrayList

            Get
                Return _ProbabilityVariableList
            End Get
        End Property


        ''' <summary>
        ''' The shared constructor runs once, before the first access to any shared member, so the
        ''' list is always populated before ProbabilityVariableList or GetOneProperbilityVariable
        ''' reads it.
        ''' </summary>
        Shared Sub New()
            _ProbabilityVariableList = New ArrayList
            AddProbabilityVariables()
        End Sub


        ''' <summary>
        ''' One local structure is reused for all four records. Each Add boxes a copy, so later
        ''' assignments do not alter entries already added. Every block reassigns every field
        ''' because a field left out would silently keep the previous record's value.
        ''' </summary>
        Private Shared Sub AddProbabilityVariables()
            Dim aVariable_Probability As VARIABLE_PROBABILITY
            'ID
            aVariable_Probability.variableID = 1

            'SoftwareID
            aVariable_Probability.softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA

            'Variable name 
            aVariable_Probability.variableName = "r"

            'Description 
            aVariable_Probability.description = "TR_UnitWeight"

            ' Record 1 is the only unavailable entry, and all its flags are False.
            aVariable_Probability.available = False

            aVariable_Probability.ANIF = False
            aVariable_Probability.ANIS = False

            aVariable_Probability.BED = False
            aVariable_Probability.BI = False
            aVariable_Probability.FU = False
            aVariable_Probability.HB = False

            aVariable_Probability.MC = False
            aVariable_Probability.NO = False

            aVariable_Probability.SNSF = False
            aVariable_Probability.UN = False
            aVariable_Probability.UND = False

            aVariable_Probability.UNSPhib = False
            aVariable_Probability.UNSNonLinear = False

            aVariable_Probability.VSR = False
            _ProbabilityVariableList.Add(aVariable_Probability)

            aVariable_Probability.variableID = 2
            aVariable_Probability.softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA
            aVariable_Probability.variableName = "c"
            aVariable_Probability.description = "TR_Cohesion"
            aVariable_Probability.available = True

            aVariable_Probability.ANIF = False
            aVariable_Probability.ANIS = False

            aVariable_Probability.BED = False
            aVariable_Probability.BI = False
            aVariable_Probability.FU = False
            aVariable_Probability.HB = False

            ' Record 2 is the only one with both MC and UND set.
            aVariable_Probability.MC = True
            aVariable_Probability.NO = False

            aVariable_Probability.SNSF = False
            aVariable_Probability.UN = False
            aVariable_Probability.UND = True

            aVariable_Probability.UNSPhib = False
            aVariable_Probability.UNSNonLinear = False

            aVariable_Probability.VSR = False
            _ProbabilityVariableList.Add(aVariable_Probability)

            aVariable_Probability.variableID = 3
            aVariable_Probability.softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA
            aVariable_Probability.variableName = "Phi"
            aVariable_Probability.description = "TR_InternalFrictionAngle"
            aVariable_Probability.available = True

            aVariable_Probability.ANIF = False
            aVariable_Probability.ANIS = False

            aVariable_Probability.BED = False
            aVariable_Probability.BI = False
            aVariable_Probability.FU = False
            aVariable_Probability.HB = False

            ' Record 3 sets MC alone.
            aVariable_Probability.MC = True
            aVariable_Probability.NO = False

            aVariable_Probability.SNSF = False
            aVariable_Probability.UN = False
            aVariable_Probability.UND = False

            aVariable_Probability.UNSPhib = False
            aVariable_Probability.UNSNonLinear = False

            aVariable_Probability.VSR = False
            _ProbabilityVariableList.Add(aVariable_Probability)

            aVariable_Probability.variableID = 4
            aVariable_Probability.softwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA
            aVariable_Probability.variableName = "Phib"
            aVariable_Probability.description = "TR_FrictionAngleforUnsaturatedMaterial"
            aVariable_Probability.available = True

            aVariable_Probability.ANIF = False
            aVariable_Probability.ANIS = False

            aVariable_Probability.BED = False
            aVariable_Probability.BI = False
            aVariable_Probability.FU = False
            aVariable_Probability.HB = False

            ' Record 4 is available, yet every flag is False.
            aVariable_Probability.MC = False
            aVariable_Probability.NO = False

            aVariable_Probability.SNSF = False
            aVariable_Probability.UN = False
            aVariable_Probability.UND = False

            aVariable_Probability.UNSPhib = False
            aVariable_Probability.UNSNonLinear = False

            aVariable_Probability.VSR = False
            _ProbabilityVariableList.Add(aVariable_Probability)

        End Sub

        ''' <summary>
        ''' The scan returns the first record whose ID matches. For an unknown ID, such as 0, it
        ''' returns a default structure with variableID 0, Nothing strings and all flags False; no
        ''' built record uses ID 0, so callers can tell this case apart.
        ''' </summary>
        Public Shared Function GetOneProperbilityVariable(ByVal variableID As Integer) As VARIABLE_PROBABILITY
            For i As Integer = 0 To _ProbabilityVariableList.Count - 1
                Dim aVariableProbability As VARIABLE_PROBABILITY = _ProbabilityVariableList(i)
                If aVariableProbability.variableID = variableID Then
                    Return aVariableProbability
                End If
            Next
            Dim temp As New VARIABLE_PROBABILITY
            Return temp
        End Function

        ''' <summary>
        ''' Existing stage values on the soil are discarded. Each stage variable gets a new list of
        ''' NumberOFSamples entries numbered 1 to N, for example stages 1, 2 and 3 when N is 3. A
        ''' sample count of zero or less leaves each list empty.
        ''' </summary>
        Public Shared Function AddStageValues_Probability(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal aSoil As Materials.OneSoil) As Boolean
            For i As Integer = 0 To aSoil.StageVariableList.Count - 1
                Dim aStageVaribale As VariablesStageable.STAGE_VARIABLES = CType(aSoil.StageVariableList(i), VariablesStageable.STAGE_VARIABLES)
                aStageVaribale.stageValueList = New ArrayList
                Dim aStageValue As VariablesStageable.STAGE_VALUE
                For j As Integer = 1 To svDataSource.GlobalModelSettings.SlopeAnalysisSettings.ProbabilityAndSensitivitySettings.NumberOFSamples
                    ' Only the stage number is assigned. Each sample is labelled with its 1-based
                    ' index.
                    aStageValue.stage = j
                    aStageVaribale.stageValueList.Add(aStageValue)
                Next
                ' Writing the record back at index i keeps the change even when STAGE_VARIABLES is
                ' a value type, because the CType above would then have produced a copy.
                aSoil.StageVariableList(i) = aStageVaribale
            Next


            ' True is the only value returned.
            Return True
        End Function

    End Class

    <Serializable()> _
    Public Class WellVariables

        ''' <summary>
        ''' These shared names serve both as each entry's Variable and as its dictionary key.
        ''' Reassigning one after type initialization would break lookups by the new name.
        ''' </summary>
        Public Shared VAR_WELL_TEMPERATURE As String = "WellTe"
        Public Shared VAR_WELL_MEAN_TEMPERATURE As String = "WellMeanTe"
        Public Shared VAR_WELL_HEAT_QIO As String = "WellHeatQio"
        Public Shared VAR_WELL_HEAT_TQIO As String = "WellHeatTQio"
        ''' <summary>
        ''' No table entry uses this name, so GetWellVariable returns the default structure for it
        ''' and GetVarUnit returns "".
        ''' </summary>
        Public Shared VAR_WELL_HEAT_STORE_PERFORMANCE As String = "HeatStorePerformance"

        ''' <summary>
        ''' VariableID and Title2 are left Nothing in every entry the shared constructor builds.
        ''' </summary>
        Public Structure WELL_VARIABLES

            Public softwareID As GlobalSettings.SYMENIA_SOFTWARE
            Public Available As Boolean
            Public VariableID As String
            Public Variable As String
            Public Description As String
            Public Title1 As String
            Public Title2 As String
            Public HasUnits As Boolean
            Public UnitType As String
            Public Report As Boolean
            Public History As Boolean
            Public Contour As Boolean
            Public Elevation As Boolean
            Public Vector As Boolean
            Public AcuMesh As Boolean

        End Structure

        ''' <summary>
        ''' The field initializer creates the dictionary before the shared constructor body fills
        ''' it. Lookups use the default case-sensitive string comparer.
        ''' </summary>
        Private Shared _WellVarTable As New Generic.Dictionary(Of String, WELL_VARIABLES)

        ''' <summary>
        ''' Each entry starts from New, so no values carry over between entries. A duplicate key
        ''' would make Add throw ArgumentException. All four entries belong to SVHEAT and are marked
        ''' available.
        ''' </summary>
        Shared Sub New()
            Dim aWellVar As WELL_VARIABLES

            aWellVar = New WELL_VARIABLES
            aWellVar.Variable = VAR_WELL_TEMPERATURE
            aWellVar.Description = "Well Temperature"
            aWellVar.Title1 = "Well Temperature"
            aWellVar.HasUnits = True
            aWellVar.UnitType = "temperature"
            aWellVar.Available = True
            aWellVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
            ' This is the only entry with Report and History both False, so the well temperature
            ' never appears in a history-plot list.
            aWellVar.Report = False
            aWellVar.History = False
            aWellVar.Contour = True
            aWellVar.Elevation = True
            aWellVar.Vector = False
            aWellVar.AcuMesh = True
            _WellVarTable.Add(VAR_WELL_TEMPERATURE, aWellVar)

            aWellVar = New WELL_VARIABLES
            aWellVar.Variable = VAR_WELL_MEAN_TEMPERATURE
            aWellVar.Description = "Well Mean Temperature"
            aWellVar.Title1 = "Well Mean Temperature"
            aWellVar.HasUnits = True
            aWellVar.UnitType = "temperature"
            aWellVar.Available = True
            aWellVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
            aWellVar.Report = True
            aWellVar.History = True
            aWellVar.Contour = True
            aWellVar.Elevation = True
            aWellVar.Vector = False
            aWellVar.AcuMesh = True
            _WellVarTable.Add(VAR_WELL_MEAN_TEMPERATURE, aWellVar)

            aWellVar = New WELL_VARIABLES
            aWellVar.Variable = VAR_WELL_HEAT_QIO
            aWellVar.Description = "Well Heat Rate"
            aWellVar.Title1 = "Well Heat Rate"
            aWellVar.HasUnits = True
            aWellVar.UnitType = "flux"
            aWellVar.Available = True
            aWellVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
            aWellVar.Report = True
            aWellVar.History = True
            aWellVar.Contour = True
            aWellVar.Elevation = True
            aWellVar.Vector = False
            aWellVar.AcuMesh = True
            _WellVarTable.Add(VAR_WELL_HEAT_QIO, aWellVar)

            aWellVar = New WELL_VARIABLES
            aWellVar.Variable = VAR_WELL_HEAT_TQIO
            aWellVar.Description = "Well Cumulative Heat Rate"
            aWellVar.Title1 = "Well Cumulative Heat Rate"
            aWellVar.HasUnits = True
            aWellVar.UnitType = "energy"
            aWellVar.Available = True
            aWellVar.softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
            aWellVar.Report = True
            aWellVar.History = True
            aWellVar.Contour = True
            aWellVar.Elevation = True
            aWellVar.Vector = False
            aWellVar.AcuMesh = True
            _WellVarTable.Add(VAR_WELL_HEAT_TQIO, aWellVar)

        End Sub

        Private Shared ReadOnly Property WellVarTable() As Generic.Dictionary(Of String, WELL_VARIABLES)
            Get
                Return _WellVarTable
            End Get
        End Property

        ''' <summary>
        ''' For SVHEAT this yields WellMeanTe, WellHeatQio and WellHeatTQio in dictionary
        ''' enumeration order. Any other software yields an empty list.
        ''' </summary>
        Public Shared Function GetVarNamesForHistoryPlot(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Generic.List(Of String)
            Dim varList As New Generic.List(Of String)
            For Each wellVar As WELL_VARIABLES In WellVarTable.Values()
                If wellVar.History = True And wellVar.softwareID = softwareID Then
                    varList.Add(wellVar.Variable)
                End If
            Next
            Return varList
        End Function

        ''' <summary>
        ''' A missing key returns Nothing, which for a structure means the default value with
        ''' Variable left Nothing. GetVarUnit relies on that Variable check.
        ''' </summary>
        Public Shared Function GetWellVariable(ByVal varName As String) As WELL_VARIABLES
            If _WellVarTable.ContainsKey(varName) Then
                Return _WellVarTable.Item(varName)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' An unknown name gives "". Otherwise the unit text comes from the global software ID, the
        ''' model's unit system and time unit, and the entry's quantity, for example "flux" for
        ''' WellHeatQio. The entry's own softwareID is not consulted.
        ''' </summary>
        Public Shared Function GetVarUnit(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal varName As String) As String
            Dim wellVar As WELL_VARIABLES = GetWellVariable(varName)
            If wellVar.Variable Is Nothing Then
                Return ""
            Else
                Return GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, wellVar.UnitType)
            End If
        End Function

    End Class

End Namespace
