' Builds one fixed, process-wide catalogue of the variables a heat model can show. It also answers
' which of those variables fit a given model setup and plot request. The shared constructor first
' fills the primary-variable name map. It then creates one OneSVHeatVariable per variable and adds
' each to an ArrayList, which keeps creation order, and to a dictionary keyed by its lower-cased
' Variable_Viewed name. Plot filtering walks the list, asks each entry through
' IsValid_ForPlotTypeIndex whether its dimension, time-mode and plot flags allow it, and returns a
' sorted dictionary; the other shared getters read one field from the dictionary, and two helpers
' move primary-variable names such as X, Y, Z and Te between solver and front-end form.
Imports System.Xml.Serialization

Namespace SVSFEModels.SVHeat

    ''' <summary>
    ''' Holds only shared members. Its state is created once, when the type is first used, and
    ''' nothing in this class rebuilds it afterwards.
    ''' </summary>
    Public Class HeatVariables


        ''' <summary>
        ''' One catalogue entry. Its Boolean fields are independent switches: one group says which
        ''' system types the variable exists in, one pair says transient or steady state, and the
        ''' rest say which plot and output kinds accept it. IsValid_ForPlotTypeIndex combines them.
        ''' All fields are public and writable, so any code holding an entry from the shared
        ''' catalogue can change what every later filter sees.
        ''' </summary>
        Public Class OneSVHeatVariable

            ''' <summary>
            ''' Numeric id searched by GetOneVariable(Integer). The ids in the catalogue are unique
            ''' but do not follow creation order: 1, then 100 for the initial temperature, then 2
            ''' onward with gaps, and 64 and 65 are created between 39 and 40.
            ''' </summary>
            Public Variable_Index As Integer
            ''' <summary>
            ''' Grouping label returned by GetVariableCategory. The catalogue uses Temperature,
            ''' Volume-Mass, Conductivity, Heat Flow, Geometry and Stored energy.
            ''' </summary>
            Public Category As String = ""

            Public Description As String = ""
            ''' <summary>
            ''' Solver-side name of the variable. Lower-cased, it becomes the key in the shared
            ''' dictionary and in the plot dictionaries, so two entries whose names differ only in
            ''' case cannot both be registered. Vector entries use comma-joined pairs such as
            ''' "fluxtx,fluxty".
            ''' </summary>
            Public Variable_Viewed As String

            ''' <summary>
            ''' System-type switches read by IsValid_ForSystem: One_DX for ONE_DIMENSION_H, One_DY
            ''' for ONE_DIMENSION_V, and Two_D, Plan, Axisymmetric and Three_D for their matching
            ''' types.
            ''' </summary>
            Public One_DX As Boolean = False
            Public One_DY As Boolean = False
            Public Two_D As Boolean = False
            Public Plan As Boolean = False
            Public Axisymmetric As Boolean = False
            Public Three_D As Boolean = False
            ''' <summary>
            ''' Transient starts True and no entry below clears it, so every catalogue variable
            ''' passes in transient models. SteadyState starts False and is set on every entry
            ''' except air temperature.
            ''' </summary>
            Public Transient As Boolean = True
            Public SteadyState As Boolean = False

            ''' <summary>
            ''' Plot-kind switches, each checked directly by one case in IsValid_ForPlotTypeIndex.
            ''' Vector is set only on the four flux pair entries.
            ''' </summary>
            Public Contour As Boolean = False
            Public Elevation As Boolean = False
            Public Vector As Boolean = False
            Public Surface As Boolean = False
            Public Grid As Boolean = False
            Public AcuMesh As Boolean = False
            Public ChemFluxGrad As Boolean = False

            ''' <summary>
            ''' Output switches. IsValid_ForPlotTypeIndex reads Table, Transfer, Report and History,
            ''' and GetVariableRESOLVE reads RESOLVE.
            ''' </summary>
            Public Table As Boolean = False
            Public Transfer As Boolean = False
            Public Report As Boolean = False
            Public History As Boolean = False
            Public RESOLVE As Boolean = False
            Public Threshold As Boolean = False

            ''' <summary>
            ''' Refinements applied after the Report or History gate. AreaVolume admits the variable
            ''' for Volume_Area plot types, Energy admits it for Energy plot types, and
            ''' AreaVolumeONLY shuts it out of every other plot type.
            ''' </summary>
            Public AreaVolume As Boolean = False
            Public AreaVolumeONLY As Boolean = False
            Public Energy As Boolean = False

            ''' <summary>
            ''' Unit category label returned by GetVariableUnitType as written, for example
            ''' "temperature", "conductivity", "fluxperarea" or "Volume".
            ''' </summary>
            Public UnitType As String = ""

            ''' <summary>
            ''' Alternate names used when a variable is carried into another system type:
            ''' CreateAsAxiVar for an axisymmetric model, CreateAs3DVar for a 3D model, and
            ''' CreateAs2DFromAxiVar going from axisymmetric back to 2D. Each name is set only on
            ''' entries whose matching Boolean is True; elsewhere it keeps its initial value.
            ''' </summary>
            Public CreateAsAxisymmetric As Boolean = False
            Public CreateAsAxiVar As String = ""

            Public CreateAs3D As Boolean = False
            Public CreateAs3DVar As String = ""

            Public CreateAs2DFromAxi As Boolean = False
            Public CreateAs2DFromAxiVar As String = ""

            '+++++++++++++
            Public IsInitial As Boolean = False
            ''' <summary>
            ''' Source and mode markers. In this catalogue IsInitial is set only for "Te0", Climate
            ''' only for air temperature, and Fehm only for temperature. FlexPDE and SVCore keep
            ''' their True defaults on every entry.
            ''' </summary>
            Public Climate As Boolean = False
            Public FlexPDE As Boolean = True
            Public SVCore As Boolean = True
            Public Fehm As Boolean = False


            ''' <summary>
            ''' Combines the system-type check and the time-mode check for the model described by
            ''' svDataSource. Both must pass. IsValid_ForPlotTypeIndex calls this before it looks at
            ''' any plot flag.
            ''' </summary>
            Public Function IsValid_ForModelSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean

                If (Me.IsValid_ForSystem(svDataSource.SystemType) = False) Then
                    Return False
                End If

                If (Me.IsValid_ForTransient(svDataSource.TransientProblem) = False) Then
                    Return False
                End If

                Return True

            End Function

            ''' <summary>
            ''' Returns False only when the model's system type is one of the six listed and the
            ''' matching switch is off. A system type not named in the Select Case falls through to
            ''' True, so it admits every variable.
            ''' </summary>
            Private Function IsValid_ForSystem(theSystem As GeneralDEF.SYSTEM_TYPE) As Boolean

                Select Case theSystem
                    Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                        If (Axisymmetric = False) Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                        If (One_DY = False) Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                        If (One_DX = False) Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                        If (Plan = False) Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                        If (Three_D = False) Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                        If (Two_D = False) Then
                            Return False
                        End If
                End Select
                Return True

            End Function

            ''' <summary>
            ''' Picks the flag matching the model's time mode. For example, air temperature leaves
            ''' SteadyState False, so it returns False for a steady-state model and True for a
            ''' transient one.
            ''' </summary>
            Private Function IsValid_ForTransient(blnTransient As Boolean) As Boolean

                If (blnTransient = True) Then
                    Return Transient
                Else
                    Return SteadyState
                End If

            End Function

            ''' <summary>
            ''' Decides whether this variable can appear for one plot index and plot type. Model fit
            ''' is checked first, then the plot index selects the flag to return. Example: "Area" in
            ''' a 2D model, asked for REPORT with plot type Volume_Area, passes the Report gate and
            ''' returns AreaVolume, which is True. The same request with any plot type other than
            ''' Energy or Volume_Area returns Not AreaVolumeONLY, which is False.
            ''' </summary>
            Public Function IsValid_ForPlotTypeIndex(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX,
                                                     thePlotType As GeneralDEF.PLOT_TYPES) As Boolean

                If (Me.IsValid_ForModelSettings(svDataSource) = False) Then
                    Return False
                End If

                ' Every case returns directly. The plain indices map one-to-one onto a flag and
                ' ignore thePlotType; only REPORT and HISTORY look at the plot type.
                Select Case theTypeIndex
                    ' plot data type
                    Case GeneralDEF.PLOT_INDEX.CONTOUR
                        Return Contour
                    Case GeneralDEF.PLOT_INDEX.ELEVATION
                        Return Elevation
                    Case GeneralDEF.PLOT_INDEX.VECTOR
                        Return Vector
                    Case GeneralDEF.PLOT_INDEX.SURFACE
                        Return Surface
                    Case GeneralDEF.PLOT_INDEX.GRID_MESH
                        Return Grid
                    Case GeneralDEF.PLOT_INDEX.REPORT
                        ' Report gates everything in this case, then the plot type picks the
                        ' refinement. Temperature asked for an Energy report returns its Energy
                        ' flag, which is False. Asked for an ordinary report, it returns Not
                        ' AreaVolumeONLY, which is True.
                        If (Report = False) Then Return False
                        If (thePlotType = GeneralDEF.PLOT_TYPES.Energy) Then
                            Return Energy
                        End If
                        If (thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area) Then
                            Return AreaVolume
                        Else
                            Return Not (AreaVolumeONLY)
                        End If
                    Case GeneralDEF.PLOT_INDEX.HISTORY
                        ' HISTORY repeats the REPORT rule with History as the gate. Air
                        ' temperature sets History but not Report, so it can appear here but not
                        ' in reports.
                        If (History = False) Then Return False
                        If (thePlotType = GeneralDEF.PLOT_TYPES.Energy) Then
                            Return Energy
                        End If
                        If (thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area) Then
                            Return AreaVolume
                        Else
                            Return Not (AreaVolumeONLY)
                        End If
                    Case GeneralDEF.PLOT_INDEX.ACUMESH_FILE
                        Return AcuMesh
                    Case GeneralDEF.PLOT_INDEX.TABLE_FILE
                        Return Table
                    ' Three indices share the Transfer flag, so that one switch admits a variable
                    ' to all three.
                    Case GeneralDEF.PLOT_INDEX.TRANSFER_FILE, GeneralDEF.PLOT_INDEX.SVHEAT_VWC, GeneralDEF.PLOT_INDEX.PRIMARY_IC
                        Return Transfer
                End Select
                ' Reached only for a plot index not listed above, because every listed case
                ' returns.
                Return False

            End Function

        End Class

        ''' <summary>
        ''' Name constants reused below as Variable_Viewed values and as CreateAs targets. Lookups
        ''' lower-case their argument, so varUSAT ("USAT") finds the entry registered as "usat".
        ''' </summary>
        <XmlIgnore>
        Public Const varTemperature As String = "Te"
        <XmlIgnore>
        Public Const varCelsiusTemperature As String = "TeC"
        <XmlIgnore>
        Public Const varKelvinTemperature As String = "TeK"
        <XmlIgnore>
        Public Const varAirTemperature As String = "Ta"
        <XmlIgnore>
        Public Const varCelsiusAirTemperature As String = "TaC"
        <XmlIgnore>
        Public Const varSurfaceTemperature As String = "Ts"
        <XmlIgnore>
        Public Const varSurfaceKelvinTemperature As String = "TsK"
        <XmlIgnore>
        Public Const varC As String = "C"
        <XmlIgnore>
        Public Const varCp As String = "Cp"
        <XmlIgnore>
        Public Const varUSAT As String = "USAT"
        <XmlIgnore>
        Public Const varUVWC As String = "UVWC"
        <XmlIgnore>
        Public Const varICE As String = "Ice"
        <XmlIgnore>
        Public Const varThermalCond_x As String = "ktx"
        <XmlIgnore>
        Public Const varThermalCond_y As String = "kty"
        <XmlIgnore>
        Public Const varThermalCond_z As String = "ktz"
        <XmlIgnore>
        Public Const varThermalCond_r As String = "ktr"
        <XmlIgnore>
        Public Const varHydroKReducedFactor As String = "hydroK_ReducedFactor"

        ''' <summary>
        ''' Exposes the shared ArrayList itself, in creation order, so items must be cast to
        ''' OneSVHeatVariable. A caller that adds or removes items changes the list for every later
        ''' reader and puts it out of step with the dictionary used by the name lookups.
        ''' </summary>
        Public Shared ReadOnly Property VariableList() As ArrayList
            Get
                Return _HeatVariableList
            End Get
        End Property

        ''' <summary>
        ''' Both collections receive each entry in GenerateSVHeatVariables and hold the same
        ''' objects. The list gives order and search by index, and the dictionary gives lookup by
        ''' lower-cased name.
        ''' </summary>
        Private Shared _HeatVariableList As New ArrayList
        Private Shared _heatVarDictionary As New Dictionary(Of String, OneSVHeatVariable)

        ''' <summary>
        ''' Maps a front-end primary-variable name to a solver name. Only the two primary-variable
        ''' helpers below read it.
        ''' </summary>
        Private Shared svheatPrimarVarsMap As New Dictionary(Of String, String)

        ''' <summary>
        ''' Runs once, before the first use of any shared member. The map fill does not depend on
        ''' the catalogue. The catalogue build calls GlobalSettings.Language.Translate, so that
        ''' service must be usable when this type is first touched. An exception here makes the type
        ''' fail to initialize for the rest of the process.
        ''' </summary>
        Shared Sub New()
            MapSVHeatPrimaryVarsToSVCore()
            GenerateSVHeatVariables()
        End Sub

        Private Shared Sub MapSVHeatPrimaryVarsToSVCore()

            ' Each entry maps a name to itself, so the search in
            ' GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat only changes case. The X/Y
            ' swap and the large-strain suffix come from ConvertDimension and ConvertDeformed, not
            ' from this map.
            svheatPrimarVarsMap.Add("X", "X") ' need to convert between 2D and 3D 
            svheatPrimarVarsMap.Add("Y", "Y") ' need to convert between 2D and 3D 
            svheatPrimarVarsMap.Add("Z", "Z") ' need to convert between 2D and 3D 
            ' Temperature uses the same constant on both sides, and neither converter alters it,
            ' so "Te" passes through unchanged in every system type and strain setting.
            svheatPrimarVarsMap.Add(HeatVariables.varTemperature, HeatVariables.varTemperature)

        End Sub

        Private Shared Function ConvertDimension(SystemType As GeneralDEF.SYSTEM_TYPE, svcoreVar As String) As String

            ' Only ONE_DIMENSION_V (enum value 0) swaps the X and Y names. Every other type
            ' returns the name untouched. The test ignores case but writes the result in upper
            ' case, so "x" becomes "Y". The swap undoes itself, so the same call serves both
            ' directions of the mapping.
            If (SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                If (svcoreVar.ToLower = "x") Then
                    svcoreVar = "Y"
                ElseIf (svcoreVar.ToLower = "y") Then
                    svcoreVar = "X"
                End If
            End If

            Return svcoreVar
        End Function

        Private Shared Function ConvertDeformed(HasLargeStrain As Boolean, svcoreVar As String) As String

            ' svCore varialbes for large strain are noted by an "m" at the end of the variable. 
            ' for example X and Xm. The X will be set to the saved value and the Xm will be the large strain location. 

            If (HasLargeStrain) Then
                ' Only the three coordinate names gain the suffix. They are matched without regard
                ' to case, but the caller's case is kept: "x" becomes "xm", and "Te" comes back
                ' unchanged even with large strain.
                If (svcoreVar.ToLower = "x") OrElse (svcoreVar.ToLower = "y") OrElse (svcoreVar.ToLower = "z") Then
                    Return svcoreVar & "m"
                End If
            End If

            Return svcoreVar
        End Function

        ''' <summary>
        ''' Turns a solver primary-variable name into its front-end name. The name first goes
        ''' through ConvertDimension and is then matched case-insensitively against the map's solver
        ''' names. The matching front-end key then gets the large-strain suffix. Example:
        ''' ONE_DIMENSION_V with large strain and input "x" gives "Y", which matches key "Y" and
        ''' returns "Ym". A name with no map entry, including one already ending in "m" such as
        ''' "Xm", returns Nothing, so callers must handle Nothing.
        ''' </summary>
        Public Shared Function GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(SystemType As GeneralDEF.SYSTEM_TYPE, HasLargeStrain As Boolean, svcorePrimaryVar As String) As String

            Dim varConverted = ConvertDimension(SystemType, svcorePrimaryVar)

            For Each feVar In svheatPrimarVarsMap.Keys
                If (svheatPrimarVarsMap(feVar).ToLower = varConverted.ToLower) Then
                    Return ConvertDeformed(HasLargeStrain, feVar)
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Builds the solver-side list of primary variables for a model, the reverse of the
        ''' function above. Each map key goes through ConvertDimension and then ConvertDeformed.
        ''' Example: ONE_DIMENSION_V with large strain turns the keys X, Y, Z and Te into Ym, Xm, Zm
        ''' and Te. Any other system type without large strain leaves them as X, Y, Z and Te.
        ''' </summary>
        Public Shared Function SVCorePrimaryVarList(SystemType As GeneralDEF.SYSTEM_TYPE, HasLargeStrain As Boolean) As List(Of String)

            Dim varList As New List(Of String)

            For Each svcoreVar In svheatPrimarVarsMap.Keys
                Dim varconverted = ConvertDimension(SystemType, svcoreVar)
                varList.Add(ConvertDeformed(HasLargeStrain, varconverted))
            Next

            Return varList

        End Function

        ''' <summary>
        ''' Creates every catalogue entry in a fixed order, reusing one local variable. Each block
        ''' assigns a new object, sets only the fields that differ from the defaults, and adds it to
        ''' both the list and the dictionary. Dictionary.Add throws on a repeated key, so a new
        ''' entry whose lower-cased Variable_Viewed matches an existing one stops the shared
        ''' constructor. The order set here is the order of VariableList and of
        ''' GetOneVariable(Integer) searches.
        ''' </summary>
        Private Shared Sub GenerateSVHeatVariables()
            '-----------------------------------------'
            Dim svheat_var As New OneSVHeatVariable
            ' Temperature is the broadest entry. It covers all six system types and sets Contour,
            ' Elevation, Surface, AcuMesh, Table, Transfer, Report and History. It is also the
            ' only entry with Threshold and Fehm set.
            svheat_var.Variable_Index = 1
            svheat_var.Description = "Temperature"
            svheat_var.Category = "Temperature"
            svheat_var.Variable_Viewed = varTemperature
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.Threshold = True
            svheat_var.UnitType = "temperature"
            svheat_var.Fehm = True
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' Initial Temperature
            svheat_var = New OneSVHeatVariable
            ' Id 100 breaks the numeric sequence. This entry sets only system types, SteadyState
            ' and IsInitial, with no plot flag, so IsValid_ForPlotTypeIndex rejects it for every
            ' plot index. It can still be reached by name or by id.
            svheat_var.Variable_Index = 100
            svheat_var.Description = "Initial Temperature"
            svheat_var.Category = "Temperature"
            svheat_var.Variable_Viewed = "Te0"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.IsInitial = True
            svheat_var.UnitType = "temperature"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' Volumetric heat capacity
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 2
            svheat_var.Description = "Volumetric Heat Capacity"
            svheat_var.Category = "Volume-Mass"
            ' Registered as the literal "C", the same text as varC, under key "c". It stays
            ' distinct from varCp, whose key is "cp".
            svheat_var.Variable_Viewed = "C"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.UnitType = "VHC"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' x-conductivity
            svheat_var = New OneSVHeatVariable
            ' X conductivity exists in 1D horizontal, 2D, plan and 3D models but not in
            ' axisymmetric ones. CreateAsAxiVar names ktr as its axisymmetric counterpart, and the
            ' ktr entry points back to ktx through CreateAs2DFromAxiVar.
            svheat_var.Variable_Index = 3
            svheat_var.Description = "X Conductivity"
            svheat_var.Category = "Conductivity"
            svheat_var.Variable_Viewed = varThermalCond_x
            svheat_var.One_DX = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = varThermalCond_r
            svheat_var.UnitType = "conductivity"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' log10(x-conductivity)
            svheat_var = New OneSVHeatVariable
            ' The log entries build their names by wrapping the conductivity constant, giving keys
            ' such as "log10(ktx)". Their CreateAs targets are wrapped the same way, so the
            ' pairing with the r, y and z log entries matches the plain one. Unlike the plain
            ' conductivities, they leave RESOLVE off.
            svheat_var.Variable_Index = 4
            svheat_var.Description = "log X Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = "log10(" + HeatVariables.varThermalCond_x + ")"
            svheat_var.One_DX = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "log10(" + varThermalCond_r + ")"
            svheat_var.UnitType = "conductivity"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' R-conductivity
            svheat_var = New OneSVHeatVariable
            ' R conductivity exists only in axisymmetric models, because Axisymmetric is its only
            ' system switch.
            svheat_var.Variable_Index = 5
            svheat_var.Description = "R Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = varThermalCond_r
            svheat_var.Axisymmetric = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = varThermalCond_x
            svheat_var.UnitType = "conductivity"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' log10(r-conductivity)
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 6
            svheat_var.Description = "log R Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = "log10(" + varThermalCond_r + ")"
            svheat_var.Axisymmetric = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "log10(" + varThermalCond_x + ")"
            svheat_var.UnitType = "conductivity"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'y-conductivity
            svheat_var = New OneSVHeatVariable
            ' Y conductivity maps to ktz both when carried into 3D and when carried into
            ' axisymmetric models. It is absent from 1D horizontal models. The ktz entry maps back
            ' to kty for 2D.
            svheat_var.Variable_Index = 7
            svheat_var.Description = "Y Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = varThermalCond_y
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs3D = True
            svheat_var.CreateAs3DVar = varThermalCond_z
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = varThermalCond_z
            svheat_var.UnitType = "conductivity"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'log10(y-conductivity)
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 8
            svheat_var.Description = "log Y Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = "log10(" + varThermalCond_y + ")"
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.CreateAs3D = True
            svheat_var.CreateAs3DVar = "log10(" + varThermalCond_z + ")"
            svheat_var.CreateAsAxisymmetric = True

            svheat_var.CreateAsAxiVar = "log10(" + varThermalCond_z + ")"

            svheat_var.UnitType = "conductivity"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' z-conductivity 
            svheat_var = New OneSVHeatVariable
            ' Z conductivity covers axisymmetric and 3D models only.
            svheat_var.Variable_Index = 9
            svheat_var.Description = "Z Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = varThermalCond_z
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = varThermalCond_y
            svheat_var.UnitType = "conductivity"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            '   log10(z-conductivity)
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 10
            svheat_var.Description = "log Z Conductivity"
            svheat_var.Category = "Conductivity"

            svheat_var.Variable_Viewed = "log10(" + varThermalCond_z + ")"
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "log10(" + varThermalCond_y + ")"
            svheat_var.UnitType = "conductivity"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            '   X-heat flux
            svheat_var = New OneSVHeatVariable
            ' The flux entries follow the conductivity pattern. fluxtx pairs with fluxtr, fluxty
            ' pairs with fluxtz for both 3D and axisymmetric, and the r and z entries point back
            ' to fluxtx and fluxty.
            svheat_var.Variable_Index = 11
            svheat_var.Description = "X Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxtx"
            svheat_var.One_DX = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "fluxtr"
            svheat_var.UnitType = "fluxperarea"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            '   R-heat flux
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 12
            svheat_var.Description = "R Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxtr"
            svheat_var.Axisymmetric = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "fluxtx"
            svheat_var.UnitType = "fluxperarea"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Y-heat flux
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 13
            svheat_var.Description = "Y Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxty"
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs3D = True
            svheat_var.CreateAs3DVar = "fluxtz"
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "fluxtz"  ' "fluxty" with FEHM2D, fluxtz with FEHM3D
            svheat_var.UnitType = "fluxperarea"
            svheat_var.Fehm = False

            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)

            '...............
            ' Z-heat flux
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 14
            svheat_var.Description = "Z Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxtz"
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "fluxty"
            svheat_var.UnitType = "fluxperarea"
            svheat_var.Fehm = False

            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' total heat flux
            svheat_var = New OneSVHeatVariable
            ' The total flux covers 2D, plan and 3D only, so neither 1D nor axisymmetric models
            ' list it. It has no CreateAs mapping.
            svheat_var.Variable_Index = 15
            svheat_var.Description = "Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxt"
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "fluxperarea"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'water content (fraction)
            svheat_var = New OneSVHeatVariable
            ' The water content entries span all six system types. vwc and uvwc leave RESOLVE off,
            ' while usat and m2i set it.
            svheat_var.Variable_Index = 16
            svheat_var.Description = "Volumetric Water Content"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "vwc"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "none"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'water saturation
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 17
            svheat_var.Description = "Unfrozen Saturation"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "usat"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.UnitType = "none"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' water content
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 18
            svheat_var.Description = "Unfrozen Water Content"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "uvwc"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "none"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' derivative of ice curve for heat flow model
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 19
            svheat_var.Description = "Derivative of Usat Curve"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "m2i"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.UnitType = "none"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' X-Y heat flux
            svheat_var = New OneSVHeatVariable
            ' Vector is the only plot flag on the four pair entries. A VECTOR request therefore
            ' lists the XY pair for 2D and plan models, the XY, XZ and YZ pairs for 3D, the RZ
            ' pair for axisymmetric models, and nothing for 1D models.
            svheat_var.Variable_Index = 21
            svheat_var.Description = "XY Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxtx,fluxty"
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Vector = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "fluxtr,fluxtz"
            svheat_var.UnitType = "fluxperarea"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' R-Z heat flux (only for axisymmetric systems)
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 22
            svheat_var.Description = "RZ Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxtr,fluxtz"
            svheat_var.Axisymmetric = True
            svheat_var.SteadyState = True
            svheat_var.Vector = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "fluxtx,fluxty"
            svheat_var.UnitType = "fluxperarea"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' X-Z heat flux (only for 3D systems)
            svheat_var = New OneSVHeatVariable
            ' The XZ and YZ pairs are 3D-only. Together with the XY pair, all three name
            ' "fluxtr,fluxtz" as their axisymmetric form.
            svheat_var.Variable_Index = 23
            svheat_var.Description = "XZ Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxtx,fluxtz"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Vector = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "fluxtr,fluxtz"
            svheat_var.UnitType = "fluxperarea"

            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'y-z heat flux (only for 3D systems)
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 24
            svheat_var.Description = "YZ Flux"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "fluxty,fluxtz"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Vector = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "fluxtr,fluxtz"
            svheat_var.UnitType = "fluxperarea"
            '...............

            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Area

            svheat_var = New OneSVHeatVariable
            ' The geometry and volume entries are report and history quantities only. With
            ' AreaVolume and AreaVolumeONLY both set, they appear for Volume_Area plot types and
            ' for no other plot type in those two indices. Area has no Three_D switch, so a 3D
            ' model lists the 3D-only area entries below and not this one.
            svheat_var.Variable_Index = 37
            svheat_var.Description = "Area"
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "Area"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............

            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............

            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 38
            ' The description is fetched once from GlobalSettings.Language.Translate while the
            ' catalogue is built. The Variable_Viewed key remains a fixed string, so name lookups
            ' do not depend on the translation.
            svheat_var.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceAreaAbove", Nothing, Nothing, Nothing, Nothing, Nothing)
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "Extrusion SA (layer above)"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............


            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 39
            svheat_var.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceArea", Nothing, Nothing, Nothing, Nothing, Nothing)
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "Extrusion SA (layer below)"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............

            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............

            svheat_var = New OneSVHeatVariable
            ' Ids 64 and 65 are created between 39 and 40. Creation order is what VariableList and
            ' GetOneVariable(Integer) follow, while the plot dictionaries sort by name instead.
            svheat_var.Variable_Index = 64
            svheat_var.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaAbove", Nothing, Nothing, Nothing, Nothing, Nothing)
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "XY Plane SA (layer above)"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............

            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............

            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 65
            svheat_var.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaBelow", Nothing, Nothing, Nothing, Nothing, Nothing)
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "XY Plane SA (layer below)"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............

            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............

            ' Sidewall Surface Area 
            svheat_var = New OneSVHeatVariable
            ' Like the extrusion and plane areas, the sidewall and bounding areas set only Three_D
            ' among the system switches.
            svheat_var.Variable_Index = 40
            svheat_var.Description = "Sidewall Surface Area"
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "Sidewall Surface Area"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............

            ' bounding surface area
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 41
            svheat_var.Description = "Bounding Surface Area"
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "Bounding Surface Area"
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "area"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Volume
            svheat_var = New OneSVHeatVariable
            ' The four volume entries cover every system type, unlike most area entries. Their
            ' unit type is "Volume" with a capital V, and GetVariableUnitType returns it exactly
            ' as written.
            svheat_var.Variable_Index = 42
            svheat_var.Description = "Volume"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "Volume"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "Volume"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Volume Water
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 43
            svheat_var.Description = "Volume Water"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "Volume Water"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "Volume"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Volume Unfrozen
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 44
            svheat_var.Description = "Volume Unfrozen"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "Volume Unfrozen"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "Volume"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Volume Frozen
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 45
            svheat_var.Description = "Volume Frozen"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "Volume Frozen"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.AreaVolume = True
            svheat_var.AreaVolumeONLY = True
            svheat_var.UnitType = "Volume"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'x-thermal gradient
            svheat_var = New OneSVHeatVariable
            ' The gradient entries repeat the flux direction pattern with gradtx/gradtr and
            ' gradty/gradtz. The combined gradientt, like fluxt, is limited to 2D, plan and 3D.
            svheat_var.Variable_Index = 46
            svheat_var.Description = "X Temperature Gradient"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "gradtx"
            svheat_var.One_DX = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "gradtr"
            svheat_var.UnitType = "gradient"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'r-thermal gradient
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 47
            svheat_var.Description = "R Temperature Gradient"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "gradtr"
            svheat_var.Axisymmetric = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "gradtx"
            svheat_var.UnitType = "gradient"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' y-thermal gradient
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 48
            svheat_var.Description = "Y Temperature Gradient"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "gradty"
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs3D = True
            svheat_var.CreateAs3DVar = "gradtz"
            svheat_var.CreateAsAxisymmetric = True
            svheat_var.CreateAsAxiVar = "gradtz"
            svheat_var.UnitType = "gradient"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' z-thermal gradient
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 49
            svheat_var.Description = "Z Temperature Gradient"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "gradtz"
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.RESOLVE = True
            svheat_var.CreateAs2DFromAxi = True
            svheat_var.CreateAs2DFromAxiVar = "gradty"
            svheat_var.UnitType = "gradient"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'thermal gradient
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 50
            svheat_var.Description = "Temperature Gradient"
            svheat_var.Category = "Heat Flow"

            svheat_var.Variable_Viewed = "gradientt"
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "gradient"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' MeshSpacing
            svheat_var = New OneSVHeatVariable
            ' Mesh spacing sets Contour, Elevation, Surface, Table, Transfer, Report and History
            ' but not AcuMesh. It can be plotted and tabulated but is not offered for
            ' ACUMESH_FILE.
            svheat_var.Variable_Index = 55
            svheat_var.Description = "MeshSpacing"
            svheat_var.Category = "Geometry"

            svheat_var.Variable_Viewed = "meshspacing"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "length"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............

            ' Ice formation
            svheat_var = New OneSVHeatVariable
            ' Registered as "ice", which is also the lower-cased form of varICE ("Ice"), so both
            ' spellings find this entry.
            svheat_var.Variable_Index = 56
            svheat_var.Description = "Ice Content"
            svheat_var.Category = "Volume-Mass"

            svheat_var.Variable_Viewed = "ice"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "none"
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            'Apparent heat capacity
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 57
            svheat_var.Description = "Apparent Volumetric Heat Capacity"
            svheat_var.Category = "Volume-Mass"

            ' Registered through varCp under key "cp". It shares the "VHC" unit type with C but
            ' leaves RESOLVE off.
            svheat_var.Variable_Viewed = varCp
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "VHC"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            '   Tef
            '...............
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 58
            svheat_var.Description = "Phase change starting temperature"
            svheat_var.Category = "Temperature"

            ' The phase change temperatures share the temperature unit type and all plot flags of
            ' temperature, but not Threshold.
            svheat_var.Variable_Viewed = "Tef"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "temperature"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            '   Tep
            '...............
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 59
            svheat_var.Description = "Phase change end temperature"
            svheat_var.Category = "Temperature"

            svheat_var.Variable_Viewed = "Tep"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.Surface = True
            svheat_var.AcuMesh = True
            svheat_var.Table = True
            svheat_var.Transfer = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "temperature"
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............'
            ' Stored energy
            svheat_var = New OneSVHeatVariable
            ' The three stored-energy entries are the only ones with Energy set, so they alone
            ' pass Energy plot types in reports and histories. For plot types other than Energy
            ' and Volume_Area they pass too, because AreaVolumeONLY stays False. They omit
            ' Surface, Table and Transfer.
            svheat_var.Variable_Index = 60
            svheat_var.Description = "Stored energy"
            svheat_var.Category = "Stored energy"
            svheat_var.Variable_Viewed = "storedenergy"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.AcuMesh = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "energy"
            svheat_var.Energy = True
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' Initial Stored energy
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 61
            svheat_var.Description = "Initial stored energy"
            svheat_var.Category = "Stored energy"
            svheat_var.Variable_Viewed = "storedenergy0"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.AcuMesh = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "energy"
            svheat_var.Energy = True
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' Total Energy Storage
            svheat_var = New OneSVHeatVariable
            svheat_var.Variable_Index = 62
            svheat_var.Description = "Total energy storage"
            svheat_var.Category = "Stored energy"
            svheat_var.Variable_Viewed = "totalenergy"
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.SteadyState = True
            svheat_var.Contour = True
            svheat_var.Elevation = True
            svheat_var.AcuMesh = True
            svheat_var.Report = True
            svheat_var.History = True
            svheat_var.UnitType = "energy"
            svheat_var.Energy = True
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............
            ' Air Temperature
            svheat_var = New OneSVHeatVariable
            ' Air temperature is the only entry without SteadyState, so steady-state models never
            ' list it. Its only plot flags are AcuMesh and History. Climate is set and Fehm stays
            ' off.
            svheat_var.Variable_Index = 63
            svheat_var.Description = "Air Temperature"
            svheat_var.Category = "Temperature"

            svheat_var.Variable_Viewed = varAirTemperature
            svheat_var.One_DX = True
            svheat_var.One_DY = True
            svheat_var.Two_D = True
            svheat_var.Plan = True
            svheat_var.Axisymmetric = True
            svheat_var.Three_D = True
            svheat_var.AcuMesh = True
            svheat_var.History = True
            svheat_var.UnitType = "temperature"
            svheat_var.Climate = True
            svheat_var.Fehm = False
            '...............
            _HeatVariableList.Add(svheat_var)
            _heatVarDictionary.Add(svheat_var.Variable_Viewed.ToLower, svheat_var)
            '...............


        End Sub

        ''' <summary>
        ''' Returns the shared dictionary itself, keyed by lower-cased Variable_Viewed. Changes made
        ''' through it affect every other lookup in this class.
        ''' </summary>
        Public Shared Function GetVarDictionary() As Dictionary(Of String, OneSVHeatVariable)

            Return _heatVarDictionary

        End Function

        ''' <summary>
        ''' Filters the catalogue for one model and plot request. Entries are tested in list order,
        ''' but the result is keyed by lower-cased name and kept sorted by key. Add meets no
        ''' repeated key as long as the list holds only the entries built at initialization, whose
        ''' names the shared dictionary already accepted as unique. Example: a transient 3D model
        ''' asking for VECTOR gets the three pair entries XY, XZ and YZ.
        ''' </summary>
        Public Shared Function GetPlotVarDictionary(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES) As SortedDictionary(Of String, OneSVHeatVariable)

            Dim varDictionary As New SortedDictionary(Of String, OneSVHeatVariable) ' need sorted order...

            For iVar As Integer = 0 To VariableList.Count - 1

                ' CType throws if an object other than OneSVHeatVariable has been put into the
                ' shared list.
                Dim oneSVHeatVar = CType(VariableList(iVar), OneSVHeatVariable)
                If (oneSVHeatVar.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True) Then
                    ' Adding by lower-cased name matches the keys of the shared dictionary, so a
                    ' key from this result can be passed straight to the name getters.
                    varDictionary.Add(oneSVHeatVar.Variable_Viewed.ToLower, oneSVHeatVar)
                End If

            Next

            Return varDictionary

        End Function

        ''' <summary>
        ''' Case-insensitive name lookup that returns Nothing for an unknown name. The argument must
        ''' not be Nothing, because ToLower is called on it. Example: "Te", "TE" and "te" all return
        ''' the temperature entry.
        ''' </summary>
        Public Shared Function GetOneVariable(strVariableViewed As String) As OneSVHeatVariable

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower)
            End If
            Return Nothing

        End Function

        ''' <summary>
        ''' Linear search of the list by Variable_Index that returns the first match, or Nothing.
        ''' Ids in the catalogue are unique, so the first match is the only one unless entries have
        ''' been added to the list.
        ''' </summary>
        Public Shared Function GetOneVariable(intVariableID As Integer) As OneSVHeatVariable

            For iVar As Integer = 0 To VariableList.Count - 1
                Dim oneSVHeatVar = CType(VariableList(iVar), OneSVHeatVariable)
                If (oneSVHeatVar.Variable_Index = intVariableID) Then
                    Return oneSVHeatVar
                End If
            Next
            Return Nothing

        End Function


        ''' <summary>
        ''' The getters from here on share one pattern: look up the lower-cased name and return one
        ''' field, or a fallback for an unknown name. For Boolean fields the fallback is False, so
        ''' an unknown name and a known entry whose flag is False give the same answer;
        ''' GetOneVariable tells them apart.
        ''' </summary>
        Public Shared Function GetVariableDescription(strVariableViewed As String) As String

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).Description
            End If
            Return ""

        End Function

        Public Shared Function GetVariableCategory(strVariableViewed As String) As String

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).Category
            End If
            Return ""

        End Function

        ''' <summary>
        ''' Known entries return their unit type exactly as stored, so "Volume" keeps its capital
        ''' while the others are lower case.
        ''' </summary>
        Public Shared Function GetVariableUnitType(strVariableViewed As String) As String

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).UnitType
            End If
            Return ""

        End Function


        ''' <summary>
        ''' True only for "Te0" in this catalogue.
        ''' </summary>
        Public Shared Function GetVariableIsInitial(strVariableViewed As String) As Boolean

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).IsInitial
            End If
            Return False

        End Function


        ''' <summary>
        ''' True for C, usat, m2i and the directional conductivity, flux and gradient entries, for
        ''' example ktx, fluxtr and gradtz. It is False for temperature, the log conductivities, the
        ''' totals, the pairs and the geometry entries.
        ''' </summary>
        Public Shared Function GetVariableRESOLVE(strVariableViewed As String) As Boolean

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).RESOLVE
            End If
            Return False

        End Function

        ''' <summary>
        ''' Tells whether CreateAsAxiVar applies. Read it before the name getter, because that
        ''' getter cannot signal that a mapping is missing.
        ''' </summary>
        Public Shared Function GetVariableCreateAsAxisymmetric(strVariableViewed As String) As Boolean

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).CreateAsAxisymmetric
            End If
            Return False

        End Function

        ''' <summary>
        ''' Unlike the other text getters, an unknown name falls back to the argument itself, as
        ''' passed and not lower-cased. A known entry without a mapping returns its initial field
        ''' value instead. Examples: "ktx" gives "ktr", "kty" gives "ktz", "Te" gives the unset
        ''' field, and an unregistered name comes back unchanged.
        ''' </summary>
        Public Shared Function GetVariableCreateAsAxiVar(strVariableViewed As String) As String

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).CreateAsAxiVar
            End If
            Return strVariableViewed

        End Function

        ''' <summary>
        ''' True only for kty, log10(kty), fluxty and gradty, the entries that name a z counterpart
        ''' for 3D.
        ''' </summary>
        Public Shared Function GetVariableCreateAs3D(strVariableViewed As String) As Boolean

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).CreateAs3D
            End If
            Return False

        End Function

        ''' <summary>
        ''' Same fallback rule as GetVariableCreateAsAxiVar. For example, "fluxty" gives "fluxtz",
        ''' and an unknown name is echoed back as passed.
        ''' </summary>
        Public Shared Function GetVariableCreateAs3DVar(strVariableViewed As String) As String

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).CreateAs3DVar
            End If
            Return strVariableViewed

        End Function


        ''' <summary>
        ''' True for the r and z entries and the RZ pair, which are the axisymmetric side of the
        ''' mappings.
        ''' </summary>
        Public Shared Function GetVariableCreateAs2DFromAxi(strVariableViewed As String) As Boolean

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).CreateAs2DFromAxi
            End If
            Return False

        End Function

        ''' <summary>
        ''' Maps axisymmetric names back to 2D ones with the same fallback rule. "ktz" gives "kty",
        ''' "fluxtr,fluxtz" gives "fluxtx,fluxty", and an unknown name comes back unchanged.
        ''' </summary>
        Public Shared Function GetVariableCreateAs2DFromAxiVar(strVariableViewed As String) As String

            If (_heatVarDictionary.ContainsKey(strVariableViewed.ToLower)) Then
                Return _heatVarDictionary(strVariableViewed.ToLower).CreateAs2DFromAxiVar
            End If
            Return strVariableViewed

        End Function


    End Class

End Namespace
