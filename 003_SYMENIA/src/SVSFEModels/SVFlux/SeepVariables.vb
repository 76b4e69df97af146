Imports System.Windows.Forms
Imports System.Text

Namespace SVSFEModels.SVFlux
    ''' <summary>
    ''' Holds a shared catalogue of result variables for the seepage front end, together with three
    ''' small maps that translate primary-variable names between the front-end spelling and the
    ''' SVCore spelling. All state is shared, and the shared constructor builds it once. Name
    ''' lookups go through the lowercase-keyed dictionary, while index lookups and filtered plot
    ''' lists walk the ArrayList. The primary-variable functions run names through ConvertDimension
    ''' and ConvertDeformed. No member of this class removes entries, but VariableList and
    ''' GetVarDictionary hand out the live collections.
    ''' </summary>
    Public Class SeepVariables
        ''' <summary>
        ''' The catalogue, in insertion order. Every element is a OneSVFluxVariable, which is what
        ''' lets the loops below assign an element straight from Object to that type. GetOneVariable
        ''' by index and GetPlotVarDictionary walk this list, while name lookups use
        ''' _SeepVarDictionary.
        ''' </summary>
        Private Shared _SeepVariableList As New ArrayList
        ''' <summary>
        ''' Holds the same objects as _SeepVariableList, keyed by Variable_Viewed lowercased.
        ''' Because of the lowercasing, two viewed names that differ only in case cannot both be
        ''' registered: the second Add throws during type initialisation. Comma-joined vector names
        ''' such as "fluxx,fluxy" and summed names such as "fluxx+fluxvx" are ordinary keys here.
        ''' They are looked up as whole strings and never split or evaluated by this class.
        ''' </summary>
        Private Shared _SeepVarDictionary As New Dictionary(Of String, OneSVFluxVariable)

        ' dictionary to convert svflux primary variables to svcore  primary variables
        ' key: primary variable in Front End format
        ' value: primary variable in SVCore format
        Private Shared svfluxPrimaryVars As New Dictionary(Of String, String)

        ' dictionary to convert svsolid-water regular analysis primary variables to svcore  primary variables
        ' key: primary variable in Front End format
        ' value: primary variable in SVCore format
        Private Shared svsolidWaterRegularPrimaryVars As New Dictionary(Of String, String)

        ' dictionary to convert svsolid-water centrifuge primary variables to svcore  primary variables
        ' key: primary variable in Front End format
        ' value: primary variable in SVCore format
        Private Shared svsolidWaterCentrifugePrimaryVars As New Dictionary(Of String, String)

        ''' <summary>
        ''' Runs once, before the first use of any shared member. Anything that throws in here is
        ''' rethrown by the runtime as TypeInitializationException on that first use. That includes
        ''' a repeated key in one of the Dictionary.Add calls or a failure inside a Translate call
        ''' made while building the catalogue. Every later use of the class then fails the same way
        ''' for the life of the process. The translated descriptions are also computed only here, so
        ''' they stay in whatever language is active at that moment.
        ''' </summary>
        Shared Sub New()
            ' Visual Basic runs the shared field initialisers before this body, so all five
            ' collections already exist when the Add calls run. The two builders fill separate
            ' collections, so neither needs anything the other produces.
            MapSVFluxPrimaryVarsToSVCore()
            ' If the map builder throws, this line is never reached. By then the type has already
            ' failed to initialise, so no caller can see a half-built catalogue.
            GenerateSVFluxVariables()
        End Sub

        ''' <summary>
        ''' Returns a list of strings that contain a list of primary variables, those the front end can operate on
        ''' that match a given set of analysis critera (large strain , centrifuge)
        ''' </summary>
        ''' <param name="SystemType"> Geometrical dimension used in Auto mode for calculations </param>
        ''' <param name="HasLargeStrain"> the primary variables can change to have deformed coordinates </param>
        ''' <param name="hasCentrifugeAnalysis"> Solids-Water, centrifuge was used </param>
        ''' <returns></returns>
        Public Shared Function SVCorePrimaryVarList(SystemType As GeneralDEF.SYSTEM_TYPE,
                                                    HasLargeStrain As Boolean,
                                                    hasCentrifugeAnalysis As Boolean) As List(Of String)
            ' The result holds front-end names: one per key of svfluxPrimaryVars, plus every key
            ' of exactly one solid-water map. With the maps as built, that is 46 + 1 = 47 names
            ' whatever the flags. Example: an axisymmetric run with large strain turns "X" into
            ' "Y" and then "Ym", and turns "kx" into "ky" with no suffix. A 2D run without large
            ' strain keeps "X" as it is.
            Dim svfrontendPrimaryVarList As New List(Of String)
            ' add primary variables found in svfluxPrimaryVars
            For Each primaryVar In svfluxPrimaryVars.Keys
                ' correct for dimensions
                Dim svcoreVarCorr As String = ConvertDimension(SystemType, primaryVar)
                ' Is it deformedpressure or pressure FE.. not svcore
                Dim svfrontendvar = ConvertDeformed(HasLargeStrain, svcoreVarCorr)

                ' add to list

                svfrontendPrimaryVarList.Add(svfrontendvar)

            Next

            ' add primary variables found in svsolidWaterCentrifugePrimaryVars or svsolidWaterRegularPrimaryVars
            If hasCentrifugeAnalysis Then
                ' Centrifuge runs add "uw" and never "hp", so exactly one of the two solid-water
                ' maps contributes. These names skip the dimension swap and the large-strain
                ' suffix that the loop above applies.
                For Each primaryVar In svsolidWaterCentrifugePrimaryVars.Keys
                    ' With the single centrifuge key, the returned list ends with "uw", after the
                    ' 46 converted names.
                    svfrontendPrimaryVarList.Add(primaryVar)
                Next
            Else
                ' Non-centrifuge runs add "hp" here instead of "uw".
                For Each primaryVar In svsolidWaterRegularPrimaryVars.Keys
                    ' Here the single regular key makes "hp" the last element of the returned
                    ' list.
                    svfrontendPrimaryVarList.Add(primaryVar)
                Next
            End If
            ' A new list is built on every call, so callers may change it without touching the
            ' maps.
            Return svfrontendPrimaryVarList
        End Function

        '''<summary >
        ''' Given the primary variable in SVCore format and which analysis it was used (it is related to what dimension it was run as (SystemType),
        ''' if a large strain deformation was used, and if Solids-Water, Centrifuge analysis was run), convert it to the FrontEnd format.  
        ''' Example of an input from SVCore is flux_x, but this could be X. It affects the primary variables in the FrontEnd format, such as pressure(uw) or pressure(u).
        ''' pressure(uw) is used when large strain is not used, and pressure(u) when large strain is used.
        ''' This is not the same as using displacementm or large strain variables that are asked for
        ''' For instance, if displacementm was asked for, the definition file from SVCore would look for velocitym_x which is in the SVCore format.
        ''' </summary>
        ''' <param name="SystemType"> Geometrical dimension used in Auto mode for calculations </param>
        ''' <param name="HasLargeStrain"> the primary variables can change to have deformed coordinates </param>
        ''' <param name="hasCentrifugeAnalysis"> Solids-Water, centrifuge was used </param>
        ''' <param name="svcorePrimaryVar">a string that represents a primary variable in SVCore format</param>
        ''' <returns></returns>
        Public Shared Function GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(SystemType As GeneralDEF.SYSTEM_TYPE,
                                                                      HasLargeStrain As Boolean,
                                                                          hasCentrifugeAnalysis As Boolean,
                                                                         svcorePrimaryVar As String) As String

            ' is it in svfluxPrimaryVars
            ' get the equivalent svcore variable, and manipulate it
            Dim svfrontendvar As String = ConvertDimension(SystemType, svcorePrimaryVar)

            ' find it in PrimaryVars collection
            For Each primaryVarInFrontEndFormat In svfluxPrimaryVars.Keys
                ' This is a reverse lookup. The map is keyed by front-end name, so the SVCore name
                ' is matched against the values by a linear scan. The comparison ignores case on
                ' both sides, and the incoming name has already been through the axisymmetric
                ' swap. The first key whose value matches wins, so values must stay distinct
                ' ignoring case for the mapping to be one-to-one. Examples: "PR" gives
                ' "Precipitation Flux". In an axisymmetric run "fluxx" is swapped to "fluxy" and
                ' gives "fluxy". In a 2D large-strain run "x" matches key "X", which becomes "Xm".
                ' A Nothing argument throws NullReferenceException at the ToLower on
                ' svfrontendvar, or earlier inside ConvertDimension for axisymmetric runs.
                If svfluxPrimaryVars(primaryVarInFrontEndFormat).ToLower() = svfrontendvar.ToLower() Then
                    ' is it deformed variable?  (x  replaced by xm, etc)
                    Dim thefrontendvar As String = ConvertDeformed(HasLargeStrain, primaryVarInFrontEndFormat)
                    ' Only names found in svfluxPrimaryVars get the large-strain suffix. Names
                    ' resolved from the solid-water maps below are returned without it.
                    Return thefrontendvar
                End If
            Next

            ' is it in svsolidWaterCentrifugePrimaryVars
            If hasCentrifugeAnalysis = True Then
                ' find it in     svsolidWaterCentrifugePrimaryVars
                For Each primaryVarInFrontEndFormat In svsolidWaterCentrifugePrimaryVars.Keys
                    ' This is reached only when no value in svfluxPrimaryVars matched. A
                    ' centrifuge run can resolve only "uw" in this map, so "hp" from the solver
                    ' yields Nothing there. A non-centrifuge run can resolve only "hp", so "uw"
                    ' yields Nothing.
                    If svsolidWaterCentrifugePrimaryVars(primaryVarInFrontEndFormat).ToLower() = svfrontendvar.ToLower() Then
                        ' The key is returned, not the incoming text. So "UW" from the solver
                        ' comes back as the stored key "uw".
                        Return primaryVarInFrontEndFormat
                    End If
                Next
            Else
                ' find it in     svsolidWaterRegularPrimaryVars
                For Each primaryVarInFrontEndFormat In svsolidWaterRegularPrimaryVars.Keys
                    ' This is the same case-insensitive scan over the regular map. "HP" from the
                    ' solver returns the key "hp".
                    If svsolidWaterRegularPrimaryVars(primaryVarInFrontEndFormat).ToLower() = svfrontendvar.ToLower() Then
                        ' large strain deformation is not mapped to Gs, Re, degree of saturation
                        Return primaryVarInFrontEndFormat
                    End If
                Next
            End If

            ' No map held the name after the swap. Callers get Nothing, not an empty string, and
            ' must check for it before using the result.
            Return Nothing
        End Function

        ''' <summary>
        ''' convert the svcore primary variable as needed based on the dimension chosen to run the analysis.  
        ''' </summary>
        ''' <param name="SystemType"> Geometrical dimension requested </param>
        ''' <param name="svcoreVar"> input is a svcore vaariable</param>
        ''' <returns> output is a modified svcore variable, but dimension needed is corrected for </returns>
        ''' <remarks></remarks>

        Private Shared Function ConvertDimension(SystemType As GeneralDEF.SYSTEM_TYPE, svcoreVar As String) As String
            ' Axisymmetric runs exchange the first two axes: x with y, gradx with grady, kx with
            ' ky, fluxx with fluxy, matched ignoring case. Every other system type and every other
            ' name passes through unchanged, z names included. The swap is its own inverse, so the
            ' same pairs serve when it is applied to a front-end key in SVCorePrimaryVarList and
            ' to a solver name in the reverse lookup. The table fixes the casing of the result,
            ' not the input: "x" and "X" both become "Y", while "GRADX" becomes "grady". Both
            ' callers compare ignoring case, so this does not change their matches. The argument
            ' must not be Nothing here, because ToLower would throw.
            If (SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) Then
                ' The chain uses ElseIf, so once one branch assigns, no later branch runs. Without
                ' that, "x" would become "Y", and the next test would turn it back into "X".
                If svcoreVar.ToLower = "x" Then
                    ' The capital "Y" matches the spelling of the front-end key, so
                    ' SVCorePrimaryVarList adds exactly "Y" for the key "X".
                    svcoreVar = "Y"
                ElseIf svcoreVar.ToLower = "y" Then
                    ' The capital "X" matches the front-end key, which then becomes "Xm" in
                    ' ConvertDeformed when large strain is on.
                    svcoreVar = "X"
                ElseIf svcoreVar.ToLower = "gradx" Then
                    ' The lowercase result matches the "grady" key as spelled in
                    ' svfluxPrimaryVars.
                    svcoreVar = "grady"
                ElseIf svcoreVar.ToLower = "grady" Then
                    svcoreVar = "gradx"
                ElseIf svcoreVar.ToLower = "kx" Then
                    ' The conductivity components swap the same way, so "KX" from the solver is
                    ' looked up as "ky" and resolves to the key "ky".
                    svcoreVar = "ky"
                ElseIf svcoreVar.ToLower = "ky" Then
                    svcoreVar = "kx"
                ElseIf svcoreVar.ToLower = "fluxx" Then
                    ' The flux components follow the same pairing. "fluxx" and "fluxy" keep one
                    ' spelling on both sides of the map, so the swap gives a name that matches
                    ' directly.
                    svcoreVar = "fluxy"
                ElseIf svcoreVar.ToLower = "fluxy" Then
                    svcoreVar = "fluxx"
                End If
            End If
            ' For other system types and unlisted names, this returns the caller's own string
            ' unchanged. For example, "Z" in an axisymmetric run comes back as "Z".
            Return svcoreVar
        End Function

        'this is for Large Strain analysis.  Large strain analysis changes the primary variables
        Private Shared Function ConvertDeformed(HasLargeStrain As Boolean, svcoreVar As String) As String
            ' Large strain appends "m" to the bare coordinate names only, keeping the input's
            ' casing: "X" becomes "Xm", and "z" becomes "zm". Names such as "gradx" or "fluxx" are
            ' left alone. Without large strain every name passes through, and the same string is
            ' returned.
            If (HasLargeStrain = True) Then
                ' ToLower throws on Nothing, but it is reached only when HasLargeStrain is True.
                Select Case svcoreVar.ToLower()
                    ' Only these three names qualify. "gradx", "kx" and an already-suffixed "Xm"
                    ' all drop out unchanged, so a second call on "Xm" does not add another "m".
                    Case "x", "y", "z"
                        ' Inside this class only the keys "X", "Y" and "Z" can reach this line,
                        ' which gives "Xm", "Ym" and "Zm".
                        Return svcoreVar & "m"
                End Select
            End If
            ' Every name reaches this line when HasLargeStrain is False. That includes Nothing,
            ' which is returned as Nothing without any exception.
            Return svcoreVar
        End Function

        ''' <summary>
        ''' Keys are the names the front end uses, and values are the SVCore solver names. Most
        ''' pairs are the same string on both sides. The renamed ones, such as "Precipitation Flux"
        ''' to "PR", "TNP" to "SumNP", "Flux" to "NF" and "Runoff" to "RO", are where the two
        ''' directions of lookup give different strings. Keys here are compared case-sensitively by
        ''' the dictionary, but the reverse lookup lowercases the values. A new value must therefore
        ''' not equal an existing one ignoring case. A repeated key makes Add throw during type
        ''' initialisation.
        ''' </summary>
        Private Shared Sub MapSVFluxPrimaryVarsToSVCore()

            'SVFlux Primary Variable-->SVCore Primary Variable 
            svfluxPrimaryVars.Add("X", "X")
            ' "Y" maps to itself. In an axisymmetric run the reverse lookup first swaps the
            ' solver's "Y" to "X", so it resolves to the key "X".
            svfluxPrimaryVars.Add("Y", "Y")
            ' ConvertDimension never swaps "Z", so axisymmetric runs report it under its own name.
            ' Only large strain changes it, to "Zm".
            svfluxPrimaryVars.Add("Z", "Z")
            svfluxPrimaryVars.Add("AE", "AE")
            svfluxPrimaryVars.Add("PE", "PE")
            svfluxPrimaryVars.Add("AE Flux", "AE Flux")
            svfluxPrimaryVars.Add("PE Flux", "PE Flux")
            ' This is a renamed pair. The reverse lookup of solver "pr" matches the value ignoring
            ' case and returns "Precipitation Flux". SVCorePrimaryVarList lists the key, never
            ' "PR".
            svfluxPrimaryVars.Add("Precipitation Flux", "PR")
            svfluxPrimaryVars.Add("NP", "NP")
            svfluxPrimaryVars.Add("Qn", "Qn")
            svfluxPrimaryVars.Add("Qh", "Qh")
            svfluxPrimaryVars.Add("Qg", "Qg")
            ' The Sum-prefixed solver names pair with the "Cumulative" front-end keys. "SumPR"
            ' comes back as "Precipitation Cumulative".
            svfluxPrimaryVars.Add("Precipitation Cumulative", "SumPR")
            svfluxPrimaryVars.Add("AE Cumulative", "SumAE")
            ' "NP" maps to itself above, while "TNP" maps to "SumNP". So the solver names "NP" and
            ' "SumNP" resolve to two different keys.
            svfluxPrimaryVars.Add("TNP", "SumNP")
            svfluxPrimaryVars.Add("PE Cumulative", "SumPE")
            ' "SumRO" resolves to "Runoff Cumulative", and "RO" further down resolves to "Runoff".
            ' The two values differ, so each finds its own key.
            svfluxPrimaryVars.Add("Runoff Cumulative", "SumRO")
            ' "vr" is also a catalogue viewed name. The two collections are independent, so
            ' changing this map does not change catalogue lookups.
            svfluxPrimaryVars.Add("vr", "vr")
            ' The gradient, conductivity and flux components keep one spelling on both sides. That
            ' is what lets the single swap table in ConvertDimension serve both lookup directions.
            svfluxPrimaryVars.Add("gradx", "gradx")
            svfluxPrimaryVars.Add("grady", "grady")
            svfluxPrimaryVars.Add("gradz", "gradz")
            svfluxPrimaryVars.Add("kx", "kx")
            svfluxPrimaryVars.Add("ky", "ky")
            ' Each z component passes through ConvertDimension unchanged and matches itself in
            ' every system type.
            svfluxPrimaryVars.Add("kz", "kz")
            svfluxPrimaryVars.Add("sc", "sc")
            svfluxPrimaryVars.Add("vwc", "vwc")
            ' "Sat" matches the catalogue's "Sat" entry in spelling, but this map is searched only
            ' by the primary-variable functions.
            svfluxPrimaryVars.Add("Sat", "Sat")
            svfluxPrimaryVars.Add("fluxx", "fluxx")
            svfluxPrimaryVars.Add("fluxy", "fluxy")
            svfluxPrimaryVars.Add("fluxz", "fluxz")
            ' "IN" and "SumIN" are solver spellings. The reverse lookup of "in" returns
            ' "Infiltration Flux".
            svfluxPrimaryVars.Add("Infiltration Flux", "IN")
            svfluxPrimaryVars.Add("Infiltration Cumulative", "SumIN")
            svfluxPrimaryVars.Add("Runoff", "RO")
            ' "Flux" maps to "NF", and no value in the map equals "flux" ignoring case. So a
            ' solver string "flux" finds no match and the lookup returns Nothing.
            svfluxPrimaryVars.Add("Flux", "NF")
            ' "TNF" is the solver name here. Searching for "TNF" returns "Flux Cumulative".
            svfluxPrimaryVars.Add("Flux Cumulative", "TNF")
            ' "Precipitation", "PR" and "SumPR" are three distinct values ignoring case, which
            ' keeps the reverse lookup one-to-one for the precipitation names.
            svfluxPrimaryVars.Add("Precipitation", "Precipitation")
            svfluxPrimaryVars.Add("Wind", "Wind")
            ' "Re" is found in this map before the solid-water maps are searched, so its result
            ' always goes through ConvertDeformed, which leaves it unchanged.
            svfluxPrimaryVars.Add("Re", "Re")
            svfluxPrimaryVars.Add("rc", "rc")
            svfluxPrimaryVars.Add("eva", "eva")
            ' "Volume", "Volume Water" and "Vwdiff" are also catalogue viewed names. In the
            ' catalogue they are AreaVolumeONLY entries.
            svfluxPrimaryVars.Add("Volume", "Volume")
            svfluxPrimaryVars.Add("Volume Water", "Volume Water")
            svfluxPrimaryVars.Add("Vwdiff", "Vwdiff")
            svfluxPrimaryVars.Add("Maximum Storage", "Maximum Storage")
            ' Keys without spaces, such as "BalanceCumulative", are matched as whole strings,
            ' exactly like the spaced names above.
            svfluxPrimaryVars.Add("BalanceCumulative", "BalanceCumulative")
            svfluxPrimaryVars.Add("BalanceRate", "BalanceRate")


            ' these variables are NOT common to Solids-Water problems that are not a centrifuge analysis
            svsolidWaterRegularPrimaryVars.Add("hp", "hp")

            ' these variables are NOT common to Solids-Water problems that are a centrifuge analysis
            svsolidWaterCentrifugePrimaryVars.Add("uw", "uw")

        End Sub

        ''' <summary>
        ''' Every block below follows one pattern. It creates a fresh OneSVFluxVariable and sets
        ''' only the flags that differ from the field defaults. It then adds the object to the list
        ''' and to the dictionary under its lowercased Variable_Viewed. The New in each block
        ''' matters because the same local is reused: without it, two catalogue rows would be one
        ''' object sharing every flag. A new entry needs a viewed name that is unique ignoring case,
        ''' or the dictionary Add throws and the whole class fails to initialise. It must also go
        ''' into both collections, because index lookups and plot lists read the list while name
        ''' lookups read the dictionary. Flags left unset keep their defaults: Transient True, every
        ''' other Boolean False, and empty strings for the mapping names.
        ''' </summary>
        Private Shared Sub GenerateSVFluxVariables()

            ' One local is reused for every entry. The list and the dictionary keep the
            ' references, so the local only ever holds the entry being filled.
            Dim aSVFluxVariable As OneSVFluxVariable

            ' "uw0" sets SteadyState, unlike most other initial-state entries, so steady-state
            ' runs offer it too.
            aSVFluxVariable = New OneSVFluxVariable
            ' Variable_Index is the integer that GetOneVariable(Integer) searches for and that
            ' GetVariableIndexList copies out. Nothing here checks that it is unique.
            aSVFluxVariable.Variable_Index = 1
            aSVFluxVariable.Description = "Initial Pore-Water Pressure"
            ' Callers pass viewed names back in as lookup keys. The dictionary stores them
            ' lowercased, so changing only the case of a viewed name here does not change how it
            ' is found.
            aSVFluxVariable.Variable_Viewed = "uw0"
            ' Category is plain text returned by GetVariableCategory. No filter in this class
            ' reads it.
            aSVFluxVariable.Category = "Water Pressure"
            ' IsValid_ForSystem reads the six system flags one at a time, and an entry is hidden
            ' for any run type whose flag is left False.
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            ' "uw0" sets every plot flag except Vector and ChemFluxGrad. It is offered for every
            ' plot index except VECTOR, GRID_MESH and GRADIENT_FILE, and it is left out of
            ' Volume_Area reports because AreaVolume is False.
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' Need_h0 is carried by the initial and difference entries ("uw0", "uwdiff", "h0",
            ' "hdiff", "hp0", "hpdiff", "um0") and reported through GetVariableNeedsh0.
            aSVFluxVariable.Need_h0 = True
            ' UnitType strings are returned exactly as stored. No filter in this class reads them.
            aSVFluxVariable.UnitType = "stress"
            ' IsInitial is what GetVariableIsInitial returns. Per the field comment, these entries
            ' are valid for data entry and interpolation.
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            ' The key is lowercased, so "UW0", "uw0" and "Uw0" all find this entry.
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower(), aSVFluxVariable)

            ' Compared with "uw0", "uw" adds RESOLVE, Threshold and Fehm and drops Need_h0 and
            ' IsInitial.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 2
            aSVFluxVariable.Description = "Pore-Water Pressure"
            aSVFluxVariable.Category = "Water Pressure"
            aSVFluxVariable.Variable_Viewed = "uw"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' RESOLVE is read only by GetVariableRESOLVE. The plot filters ignore it.
            aSVFluxVariable.RESOLVE = True
            ' Threshold is set on "uw", "h" and "m2w" only, and no member of this class reads it
            ' back.
            aSVFluxVariable.Threshold = True
            aSVFluxVariable.UnitType = "stress"
            ' Fehm is a plain field here. No member of this class reads it.
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower(), aSVFluxVariable)

            ' The difference entries carry Need_h0 but neither IsInitial nor RESOLVE.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 3
            aSVFluxVariable.Description = "pwp Difference"
            aSVFluxVariable.Category = "Water Pressure"
            ' Like "uw0", "uwdiff" sets SteadyState, so steady-state runs offer the difference
            ' too.
            aSVFluxVariable.Variable_Viewed = "uwdiff"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_h0 = True
            aSVFluxVariable.UnitType = "stress"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower(), aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 4
            aSVFluxVariable.Description = "Initial Head"
            aSVFluxVariable.Category = "Water Pressure"
            ' "h0" follows "uw0" flag for flag but uses the length unit.
            ' GetVariableIsInitial("h0") is True, while "h" below gives False.
            aSVFluxVariable.Variable_Viewed = "h0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_h0 = True
            ' The capital "Length" here differs from the lowercase "length" on "hp" and
            ' "meshspacing".
            aSVFluxVariable.UnitType = "Length"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            ' ToLower written without parentheses is the same call in Visual Basic as ToLower().
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "h" matches "uw" in every flag and differs only in description and unit.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 5
            aSVFluxVariable.Description = "Head"
            aSVFluxVariable.Category = "Water Pressure"
            ' A single-letter viewed name. Because the key is lowercased, GetOneVariable("H")
            ' finds it too.
            aSVFluxVariable.Variable_Viewed = "h"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.Threshold = True
            aSVFluxVariable.UnitType = "Length"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "hdiff" matches "uwdiff" in every flag, with a length unit.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 6
            aSVFluxVariable.Description = "Head Difference"
            aSVFluxVariable.Category = "Water Pressure"
            ' The lowercased key "hdiff" is distinct from "h", "h0" and "hp", so prefix names do
            ' not clash in the dictionary.
            aSVFluxVariable.Variable_Viewed = "hdiff"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_h0 = True
            aSVFluxVariable.UnitType = "Length"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' Variable_Index values do not follow catalogue order: 130 sits between 6 and 7.
            ' GetVariableIndexList sorts before output, and GetOneVariable(Integer) returns the
            ' first entry in list order that carries the index.
            aSVFluxVariable.Variable_Index = 130
            aSVFluxVariable.Description = "Initial Pressure Head"
            aSVFluxVariable.Category = "Water Pressure"
            ' Index 130 is also given to "kVTr" further down. GetOneVariable(130) stops at this
            ' entry first and returns "hp0", so "kVTr" can be reached only by name.
            aSVFluxVariable.Variable_Viewed = "hp0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_h0 = True
            aSVFluxVariable.UnitType = "Length"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' "hp" sets neither RESOLVE nor Threshold, unlike "h" and "uw", so
            ' GetVariableRESOLVE("hp") is False.
            aSVFluxVariable.Variable_Index = 7
            aSVFluxVariable.Category = "Water Pressure"
            aSVFluxVariable.Description = "Pressure Head"
            aSVFluxVariable.Variable_Viewed = "hp"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "length"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' Index 131 is also given to "log10(kVTr)". GetOneVariable(131) returns this entry
            ' because it comes first in the list.
            aSVFluxVariable.Variable_Index = 131
            aSVFluxVariable.Description = "Pressure Head Difference"
            aSVFluxVariable.Category = "Water Pressure"
            aSVFluxVariable.Variable_Viewed = "hpdiff"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_h0 = True
            aSVFluxVariable.UnitType = "Length"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 8
            aSVFluxVariable.Description = "X Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            aSVFluxVariable.Variable_Viewed = "kx"
            ' "kx" has no Axisymmetric flag, so axisymmetric runs hide it. CreateAsAxiVar names
            ' "kr" as the entry used there, and "kr" points back with CreateAs2DFromAxiVar "kx".
            ' The same x-to-r pairing is used by the flux, diffusion coefficient, vapour flux and
            ' flow gradient entries below.
            aSVFluxVariable.One_DX = True
            ' Only One_DX is set among the 1D flags, so horizontal 1D runs offer the X component.
            ' Vertical 1D runs offer "ky" instead.
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            ' GetVariableCreateAsAxiVar("KX") returns "kr", which is itself a catalogue name that
            ' can be passed back to GetOneVariable.
            aSVFluxVariable.CreateAsAxiVar = "kr"
            aSVFluxVariable.UnitType = "velocity"
            ' This assigns the same value as the field default, so the entry would behave
            ' identically without the line.
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 9
            aSVFluxVariable.Description = "log X Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            ' "log10(kx)" copies the "kx" flags except RESOLVE, so GetVariableRESOLVE is False for
            ' the log form.
            aSVFluxVariable.Variable_Viewed = "log10(kx)"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            ' The log entry points to the log entry on the axisymmetric side, so the plain and log
            ' pairs stay parallel.
            aSVFluxVariable.CreateAsAxiVar = "log10(kr)"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' The only system flag set is Axisymmetric, so "kr" never appears in 1D, 2D, plan or
            ' 3D runs.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 10
            aSVFluxVariable.Description = "R Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            ' "kr" keeps SteadyState and RESOLVE like "kx", so steady-state and RESOLVE checks
            ' treat the R and X components alike.
            aSVFluxVariable.Variable_Viewed = "kr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            ' GetVariableCreateAs2DFromAxiVar("kr") gives "kx", and "kx" gives "kr" through
            ' CreateAsAxiVar, so the pair round-trips.
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "kx"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 11
            aSVFluxVariable.Description = "log R Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            ' This mirrors "kr" for the log form, with RESOLVE unset as on "log10(kx)".
            aSVFluxVariable.Variable_Viewed = "log10(kr)"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "log10(kx)"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 12
            aSVFluxVariable.Description = "Y Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            aSVFluxVariable.Variable_Viewed = "ky"
            ' "ky" names "kz" for both the 3D and the axisymmetric case. "kz" points back to "ky"
            ' only from the axisymmetric side, through CreateAs2DFromAxiVar. In the axisymmetric
            ' case Y is paired with z, just as X is paired with r.
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "kz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "kz"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 13
            aSVFluxVariable.Description = "log Y Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            aSVFluxVariable.Variable_Viewed = "log10(ky)"
            ' One_DY is the only 1D flag, so vertical 1D runs show the log Y conductivity and
            ' horizontal ones show the log X form.
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "log10(kz)"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "log10(kz)"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 14
            aSVFluxVariable.Description = "Z Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            ' "kz" has no CreateAs3DVar, so GetVariableCreateAs3DVar("kz") returns an empty string
            ' rather than the name.
            aSVFluxVariable.Variable_Viewed = "kz"
            ' Axisymmetric and 3D only. 2D and plan runs never offer a z component.
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            ' The axisymmetric z component points back to the 2D Y component, the same way "kr"
            ' points back to "kx".
            aSVFluxVariable.CreateAs2DFromAxiVar = "ky"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' The viewed name is a literal key containing parentheses. "log10(kz)" is looked up as
            ' text and is not computed by this class.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 15
            aSVFluxVariable.Description = "log Z Hydraulic Conductivity"
            aSVFluxVariable.Category = "Hydraulic Conductivity"
            aSVFluxVariable.Variable_Viewed = "log10(kz)"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "log10(ky)"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 16
            aSVFluxVariable.Description = "X Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' "fluxx" has the same system and plot flags as "kx". Only Fehm differs, being True
            ' here.
            aSVFluxVariable.Variable_Viewed = "fluxx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            ' "fluxr" is defined below with Axisymmetric set, so the name returned for "fluxx" is
            ' itself offered in axisymmetric runs.
            aSVFluxVariable.CreateAsAxiVar = "fluxr"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 17
            aSVFluxVariable.Description = "R Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' Like "kr", "fluxr" keeps SteadyState and RESOLVE, matching its X partner.
            aSVFluxVariable.Variable_Viewed = "fluxr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxx"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 18
            aSVFluxVariable.Description = "Y Flux"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "fluxy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "fluxz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxz"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 19
            aSVFluxVariable.Description = "Z Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' In a 2D contour list "fluxx" and "fluxy" appear but "fluxz" does not. Both 3D and
            ' axisymmetric runs list "fluxz".
            aSVFluxVariable.Variable_Viewed = "fluxz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxy"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' Neither Report nor any 1D flag is set, so "flux" never appears in report output or
            ' in 1D runs, although history plots still offer it.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 20
            aSVFluxVariable.Description = "Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' The catalogue key "flux" is unrelated to the "Flux" key of svfluxPrimaryVars,
            ' because the two dictionaries are never consulted together.
            aSVFluxVariable.Variable_Viewed = "flux"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            ' Vector entries set Vector and, for water flow, SteadyState, but none of Contour,
            ' Elevation, Surface, AcuMesh, Table, Transfer, Report or History. They are therefore
            ' offered only for PLOT_INDEX.VECTOR. The viewed name is the two component names
            ' joined by a comma.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 21
            aSVFluxVariable.Description = "XY Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' The lookup text must match exactly apart from case. "fluxx, fluxy" with a space is a
            ' different key, and GetOneVariable returns Nothing for it.
            aSVFluxVariable.Variable_Viewed = "fluxx,fluxy"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            ' The axisymmetric target is itself a comma-joined key and is stored exactly as
            ' written.
            aSVFluxVariable.CreateAsAxiVar = "fluxr,fluxz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "fluxr,fluxz" is the axisymmetric vector. The 2D and 3D flux vectors all name it
            ' through CreateAsAxiVar.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 22
            aSVFluxVariable.Description = "RZ Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' "fluxr,fluxz" carries Axisymmetric only, so an axisymmetric VECTOR plot lists this
            ' flux vector and none of the XY, XZ or YZ forms.
            aSVFluxVariable.Variable_Viewed = "fluxr,fluxz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxx,fluxy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 23
            aSVFluxVariable.Description = "XZ Flux"
            aSVFluxVariable.Category = "Water Flow"
            ' In a 3D VECTOR plot all three of "fluxx,fluxy", "fluxx,fluxz" and "fluxy,fluxz" are
            ' offered, since each sets Three_D.
            aSVFluxVariable.Variable_Viewed = "fluxx,fluxz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            ' Three different 3D vectors share this one axisymmetric target. The mapping is
            ' many-to-one, and "fluxr,fluxz" maps back only to "fluxx,fluxy".
            aSVFluxVariable.CreateAsAxiVar = "fluxr,fluxz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 24
            aSVFluxVariable.Description = "YZ Flux"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "fluxy,fluxz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxr,fluxz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "vwc0" has no SteadyState flag, so steady-state runs hide it even though they offer
            ' "vwc".
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 25
            aSVFluxVariable.Description = "Initial VWC"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "vwc0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' "none" is stored as literal text, so GetVariableUnitType returns "none" for
            ' dimensionless entries, not an empty string.
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 26
            aSVFluxVariable.Description = "Volumetric Water Content"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "vwc"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            ' ChemFluxGrad is the flag the GRADIENT_FILE branch tests. In this catalogue it is set
            ' only on "vwc", "vx", "vy" and "vz".
            aSVFluxVariable.ChemFluxGrad = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 27
            aSVFluxVariable.Description = "VWC Difference"
            aSVFluxVariable.Category = "Volume-Mass"
            ' Unlike "uwdiff" and "hdiff", "vwcdiff" sets neither SteadyState nor Need_h0, so
            ' steady-state runs drop it.
            aSVFluxVariable.Variable_Viewed = "vwcdiff"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 28
            aSVFluxVariable.Description = "Initial Storage"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "m2w0" sets no SteadyState, and neither does "m2w" below, so both disappear from
            ' steady-state lists.
            aSVFluxVariable.Variable_Viewed = "m2w0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 29
            aSVFluxVariable.Description = "Storage"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "m2w" carries RESOLVE and Threshold but still lacks SteadyState, so it is hidden in
            ' steady-state runs despite being resolvable.
            aSVFluxVariable.Variable_Viewed = "m2w"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.Threshold = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' No entry is given index 30. The numbers jump from 29 to 31, so GetOneVariable(30)
            ' returns Nothing.
            aSVFluxVariable.Variable_Index = 31
            aSVFluxVariable.Description = "Gravimetric Water Content"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "gwc"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' Need_Gs and Need_SatVWC are only reported to callers through GetVariableNeedsGs and
            ' GetVariableNeedsSatVWC; the filters here do not use them.
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            ' AreaVolume without AreaVolumeONLY means the entry is offered in Volume_Area reports
            ' and histories and in every other report and history as well.
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 32
            aSVFluxVariable.Description = "Volumetric Air Content"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "vac" needs SatVWC but not Gs. GetVariableNeedsGs("vac") is False and
            ' GetVariableNeedsSatVWC("vac") is True.
            aSVFluxVariable.Variable_Viewed = "vac"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 33
            aSVFluxVariable.Description = "Specific Gravity"
            aSVFluxVariable.Category = "Volume-Mass"
            ' The viewed name is mixed case, but the key is "gs", so any casing finds it.
            aSVFluxVariable.Variable_Viewed = "Gs"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' "Gs" needs Gs but not SatVWC, the reverse of "vac".
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 34
            aSVFluxVariable.Description = "Void Ratio"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "vr" is offered in all six systems and in steady state. It has no AreaVolume, so
            ' Volume_Area reports leave it out.
            aSVFluxVariable.Variable_Viewed = "vr"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 35
            aSVFluxVariable.Description = "Total Unit Weight"
            aSVFluxVariable.Category = "Volume-Mass"
            ' AreaVolume is set here, so "uwt" appears both in Volume_Area reports and in ordinary
            ' ones.
            aSVFluxVariable.Variable_Viewed = "uwt"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "UnitWeight"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 36
            aSVFluxVariable.Description = "Total Density"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "pt"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "Density"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 37
            aSVFluxVariable.Description = "Dry Density"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "pd" lacks AreaVolume, unlike "pt" just above. Volume_Area reports therefore include
            ' total density but not dry density.
            aSVFluxVariable.Variable_Viewed = "pd"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.UnitType = "Density"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' Indices 164 and 165 break the run of small numbers, so GetVariableIndexList places
            ' them near the end of its sorted output.
            aSVFluxVariable.Variable_Index = 164
            aSVFluxVariable.Description = "Bulk Density"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "pm" has the same flags as "pd", including the missing AreaVolume.
            aSVFluxVariable.Variable_Viewed = "pm"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.UnitType = "Density"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 165
            aSVFluxVariable.Description = "Solids Content"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "sc"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            ' "%" is stored as a unit string and is shared with "RHs".
            aSVFluxVariable.UnitType = "%"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 38
            aSVFluxVariable.Description = "Degree of Saturation"
            aSVFluxVariable.Category = "Volume-Mass"
            ' The dictionary key is "sat", so GetOneVariable("SAT") finds this entry.
            aSVFluxVariable.Variable_Viewed = "Sat"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.Fehm = False
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 39
            aSVFluxVariable.Description = "Degree of Saturation of Air"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Sa" and "Sat" lowercase to the distinct keys "sa" and "sat". A new viewed name
            ' equal to either, ignoring case, would fail at the dictionary Add.
            aSVFluxVariable.Variable_Viewed = "Sa"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            ' Category is a single space, not an empty string, for this entry and "BalanceRate".
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 175
            aSVFluxVariable.Description = "Balance Cumulative"
            aSVFluxVariable.Category = " "
            ' WaterBalance is set only on the two balance entries, and nothing in this class reads
            ' or filters on it.
            aSVFluxVariable.Variable_Viewed = "BalanceCumulative"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.Fehm = False
            ' Fehm is set False explicitly here, the same as its default.
            aSVFluxVariable.WaterBalance = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 176
            aSVFluxVariable.Description = "Balance Rate"
            aSVFluxVariable.Category = " "
            aSVFluxVariable.Variable_Viewed = "BalanceRate"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.Fehm = False
            aSVFluxVariable.WaterBalance = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 40
            aSVFluxVariable.Description = "Porosity"
            aSVFluxVariable.Category = "Volume-Mass"
            ' The single-letter name "n" is its own lowercase form, so "N" finds this entry too.
            aSVFluxVariable.Variable_Viewed = "n"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 41
            aSVFluxVariable.Description = "Water Sink/Source"
            aSVFluxVariable.Category = "Sink"
            aSVFluxVariable.Variable_Viewed = "Sinkw"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' AreaVolumeONLY affects only the REPORT and HISTORY branches of the plot filter.
            ' "Sinkw" also sets Contour, Elevation, Surface, AcuMesh, Table and Transfer. It
            ' therefore still appears for those plot indices while being limited to Volume_Area in
            ' reports and histories.
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "flux"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 42
            aSVFluxVariable.Description = "Plant Limiting Factor"
            aSVFluxVariable.Category = "Sink"
            ' "PLF" has no AreaVolume, so unlike "Sinkw" it is left out of Volume_Area reports.
            aSVFluxVariable.Variable_Viewed = "PLF"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' Evaporation is what GetVariableNeedsEBC returns, and ET is what GetVariableNeedsET
            ' returns. The plant and transpiration entries set both.
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.ET = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 43
            aSVFluxVariable.Description = "Potential Root Uptake"
            aSVFluxVariable.Category = "Sink"
            ' "unitsink" is the unit for "PRU" and "Sroot" only.
            aSVFluxVariable.Variable_Viewed = "PRU"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.ET = True
            aSVFluxVariable.UnitType = "unitsink"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' No plot-kind flags and AreaVolumeONLY set. "Transpiration Sink" therefore appears
            ' only in Volume_Area reports and histories.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 44
            aSVFluxVariable.Description = "Transpiration Sink"
            aSVFluxVariable.Category = "Sink"
            ' The key is "transpiration sink", with the space kept.
            aSVFluxVariable.Variable_Viewed = "Transpiration Sink"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.ET = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "flux"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 45
            aSVFluxVariable.Description = "Diff. Coef. of vapour through material"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            ' "Dv" sets no CreateAs flag and, like every diffusion coefficient entry, no
            ' SteadyState, so steady-state runs never list it.
            aSVFluxVariable.Variable_Viewed = "Dv"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.UnitType = "Dv"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 46
            aSVFluxVariable.Description = "X Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            ' The diffusion components follow the x-to-r and y-to-z pairing of the conductivities.
            ' They carry Evaporation and leave out SteadyState and RESOLVE.
            aSVFluxVariable.Variable_Viewed = "Dmx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "Dmr"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 47
            aSVFluxVariable.Description = "log X Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(Dmx)"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "log10(Dmr)"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 48
            aSVFluxVariable.Description = "R Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            ' "Dmr" is offered in axisymmetric transient runs only and points back to "Dmx".
            aSVFluxVariable.Variable_Viewed = "Dmr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "Dmx"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 49
            aSVFluxVariable.Description = "log R Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(Dmr)"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "log10(Dmx)"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 50
            aSVFluxVariable.Description = "Y Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "Dmy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "Dmz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "Dmz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 51
            aSVFluxVariable.Description = "log Y Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(Dmy)"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "log10(Dmz)"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "log10(Dmz)"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 52
            aSVFluxVariable.Description = "Z Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            ' "Dmz" has no CreateAs3DVar, so the 3D getter returns an empty string for it.
            aSVFluxVariable.Variable_Viewed = "Dmz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "Dmy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 53
            aSVFluxVariable.Description = "log Z Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(Dmz)"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "log10(Dmy)"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 54
            aSVFluxVariable.Description = "X Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flux"
            ' The vapour flux components carry Fehm and Evaporation and have no SteadyState,
            ' unlike the water flux components.
            aSVFluxVariable.Variable_Viewed = "fluxvx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxvr"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 55
            aSVFluxVariable.Description = "R Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flux"
            aSVFluxVariable.Variable_Viewed = "fluxvr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxvx"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 56
            aSVFluxVariable.Description = "Y Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flux"
            aSVFluxVariable.Variable_Viewed = "fluxvy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "fluxvz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 57
            aSVFluxVariable.Description = "Z Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flux"
            aSVFluxVariable.Variable_Viewed = "fluxvz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxvy"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' Report is not set, so the summed water and vapour flux components appear in history
            ' plots and file outputs but not in reports.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 58
            aSVFluxVariable.Description = "X Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' The plus sign is part of the key text. This class never adds the two fluxes.
            aSVFluxVariable.Variable_Viewed = "fluxx+fluxvx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxr+fluxvr"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 59
            aSVFluxVariable.Description = "R Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' The R total flux is axisymmetric only and, like its X partner, has no Report flag.
            aSVFluxVariable.Variable_Viewed = "fluxr+fluxvr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxx+fluxvx"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 60
            aSVFluxVariable.Description = "Y Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxy+fluxvy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "fluxz+fluxvz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxz+fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 61
            aSVFluxVariable.Description = "Z Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxz+fluxvz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxy+fluxvy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 62
            aSVFluxVariable.Description = "XY Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' Vapour vectors set Evaporation but not SteadyState, so unlike the water flux vectors
            ' they are hidden in steady-state VECTOR plots.
            aSVFluxVariable.Variable_Viewed = "fluxvx,fluxvy"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxvr,fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 63
            ' The category here is "Vapour Flux", while the 2D and 3D vapour vectors use "Vapour
            ' Flow", so grouping by category separates them.
            aSVFluxVariable.Category = "Vapour Flux"
            aSVFluxVariable.Description = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxvr,fluxvz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxvx,fluxvy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 64
            aSVFluxVariable.Description = "XZ Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxvx,fluxvz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxvr,fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 65
            aSVFluxVariable.Description = "YZ Vapour Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxvy,fluxvz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxvr,fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 66
            aSVFluxVariable.Description = "XY Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' This is a vector of sums: the comma separates the components and the plus signs join
            ' the terms, all inside one literal key.
            aSVFluxVariable.Variable_Viewed = "fluxx+fluxvx,fluxy+fluxvy"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxr+fluxvr,fluxz+fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 67
            aSVFluxVariable.Description = "RZ Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxr+fluxvr,fluxz+fluxvz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxx+fluxvx,fluxy+fluxvy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 68
            aSVFluxVariable.Description = "XZ Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxx+fluxvx,fluxz+fluxvz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxr+fluxvr,fluxz+fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 69
            aSVFluxVariable.Description = "YZ Total Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxy+fluxvy,fluxz+fluxvz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxr+fluxvr,fluxz+fluxvz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 70
            aSVFluxVariable.Category = "Vapour Pressure"
            aSVFluxVariable.Description = "Relative Humidity"
            ' "RHs" has neither Report nor SteadyState. It appears only in transient contour,
            ' elevation, surface, AcuMesh, table, transfer and history lists.
            aSVFluxVariable.Variable_Viewed = "RHs"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.UnitType = "%"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 71
            aSVFluxVariable.Description = "Pore-air partial vapour pressure"
            aSVFluxVariable.Category = "Vapour Pressure"
            ' "uv" has the same flags as "RHs", with a stress unit.
            aSVFluxVariable.Variable_Viewed = "uv"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.UnitType = "stress"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' No 1D or 3D flags. Together with AreaVolumeONLY, this limits "Area" to Volume_Area
            ' reports and histories of 2D, plan and axisymmetric runs.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 72
            aSVFluxVariable.Description = "Area"
            aSVFluxVariable.Category = "Geometry"
            ' The key is "area". "Area" appears only in Volume_Area reports and histories of 2D,
            ' plan and axisymmetric runs.
            aSVFluxVariable.Variable_Viewed = "Area"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 73
            ' Translate runs only once, inside the shared constructor, so a later language change
            ' leaves this Description unchanged. Variable_Viewed stays fixed English text, so name
            ' lookups do not depend on the language.
            aSVFluxVariable.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceAreaAbove", Nothing, Nothing, Nothing, Nothing, Nothing)
            aSVFluxVariable.Category = "Geometry"
            ' The viewed name stays fixed English text whatever the translated description is. The
            ' entry is offered only in 3D Volume_Area reports and histories.
            aSVFluxVariable.Variable_Viewed = "Extrusion SA (layer above)"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 74
            ' As above, the description comes from Translate and is fixed at type initialisation.
            ' The viewed name "Extrusion SA (layer below)" is what lookups use.
            aSVFluxVariable.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceArea", Nothing, Nothing, Nothing, Nothing, Nothing)
            aSVFluxVariable.Category = "Geometry"
            aSVFluxVariable.Variable_Viewed = "Extrusion SA (layer below)"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            ' Indices 151 and 152 sit among entries numbered 73 to 76, so GetVariableIndexList
            ' sorts them well away from their neighbours here.
            aSVFluxVariable.Variable_Index = 151
            aSVFluxVariable.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaAbove", Nothing, Nothing, Nothing, Nothing, Nothing)
            aSVFluxVariable.Category = "Geometry"
            aSVFluxVariable.Variable_Viewed = "XY Plane SA (layer above)"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 152
            aSVFluxVariable.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaBelow", Nothing, Nothing, Nothing, Nothing, Nothing)
            aSVFluxVariable.Category = "Geometry"
            aSVFluxVariable.Variable_Viewed = "XY Plane SA (layer below)"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 75
            aSVFluxVariable.Description = "Sidewall Surface Area"
            aSVFluxVariable.Category = "Geometry"
            aSVFluxVariable.Variable_Viewed = "Sidewall Surface Area"
            ' The sidewall and bounding areas are 3D-only and limited to Volume_Area reports and
            ' histories, like the extrusion areas.
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 76
            aSVFluxVariable.Description = "Bounding Surface Area"
            aSVFluxVariable.Category = "Geometry"
            aSVFluxVariable.Variable_Viewed = "Bounding Surface Area"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "area"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 77
            aSVFluxVariable.Description = "Volume"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Volume" is offered in every system, but only in Volume_Area reports and histories.
            aSVFluxVariable.Variable_Viewed = "Volume"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 78
            aSVFluxVariable.Description = "Volume Water"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "Volume Water"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            ' Fehm and AreaVolumeONLY are independent flags. Fehm being True does not widen where
            ' this entry appears.
            aSVFluxVariable.Fehm = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' "Vw0" is an initial entry without SteadyState, while "Vwdiff" below sets
            ' SteadyState, so steady-state Volume_Area reports list the difference but not the
            ' initial volume.
            aSVFluxVariable.Variable_Index = 120
            aSVFluxVariable.Description = "Initial Volume Water"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "Vw0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Fehm = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 123
            aSVFluxVariable.Description = "Volume Water Difference"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Vwdiff" lowercases to "vwdiff", which is distinct from "vwcdiff".
            aSVFluxVariable.Variable_Viewed = "Vwdiff"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Fehm = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 79
            aSVFluxVariable.Description = "Volume Air"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Volume Air" has the same flags as "Volume", differing only in name and description.
            aSVFluxVariable.Variable_Viewed = "Volume Air"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "vx" has no Plan flag, so plan runs hide it, unlike "fluxx".
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 80
            aSVFluxVariable.Description = "X Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "vx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.ChemFluxGrad = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            ' The radial name is "vrad". "vr" is already the void-ratio viewed name, and a second
            ' "vr" would make the dictionary Add throw.
            aSVFluxVariable.CreateAsAxiVar = "vrad"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 102
            aSVFluxVariable.Description = "R Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            ' "vrad" keeps SteadyState, Report and History like "vx", and maps back to it.
            aSVFluxVariable.Variable_Viewed = "vrad"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "vx"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 81
            aSVFluxVariable.Description = "Y Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "vy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.ChemFluxGrad = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "vz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "vz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "vz" sets only Three_D among the system flags, so axisymmetric runs do not offer it
            ' directly, although "vy" names it through CreateAsAxiVar.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 82
            aSVFluxVariable.Description = "Z Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "vz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.ChemFluxGrad = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 103
            aSVFluxVariable.Description = "Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            ' "vavg" has neither Report nor any 1D or axisymmetric flag, so it appears only in 2D,
            ' plan and 3D non-report lists.
            aSVFluxVariable.Variable_Viewed = "vavg"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 104
            aSVFluxVariable.Description = "XY Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            ' Water velocity vectors keep SteadyState, as the water flux vectors do.
            aSVFluxVariable.Variable_Viewed = "vx,vy"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "vrad,vz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 105
            aSVFluxVariable.Description = "RZ Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            ' "vrad,vz" is the only velocity vector offered in axisymmetric runs.
            aSVFluxVariable.Variable_Viewed = "vrad,vz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "vx,vy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 106
            aSVFluxVariable.Description = "XZ Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "vx,vz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "vrad,vz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 107
            aSVFluxVariable.Description = "YZ Average Linear Velocity"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "vy,vz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "vrad,vz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' The unit is "Volume", and AreaVolumeONLY is set, so "Total Sink" appears only in
            ' Volume_Area reports and histories.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 83
            aSVFluxVariable.Description = "Total Sink"
            aSVFluxVariable.Category = "Sink"
            aSVFluxVariable.Variable_Viewed = "Total Sink"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 84
            aSVFluxVariable.Description = "Total Transpiration Sink"
            aSVFluxVariable.Category = "Sink"
            ' "Total Transpiration Sink" is like "Total Sink" plus the Evaporation and ET flags.
            aSVFluxVariable.Variable_Viewed = "Total Transpiration Sink"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.ET = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 85
            aSVFluxVariable.Description = "Initial Saturation"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Sat0" has AreaVolume without AreaVolumeONLY and no SteadyState. Transient runs list
            ' it in Volume_Area reports and in ordinary plots.
            aSVFluxVariable.Variable_Viewed = "Sat0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 86
            aSVFluxVariable.Description = "Initial Degree of Saturation of Air"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Sa0" has the same flags as "Sat0".
            aSVFluxVariable.Variable_Viewed = "Sa0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.IsInitial = True

            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 87
            aSVFluxVariable.Description = "Initial Volumetric Air Content"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "vac0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 88
            aSVFluxVariable.Description = "Initial Total Density"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "pt0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "Density"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 89
            aSVFluxVariable.Description = "Initial Total Unit Weight"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "uwt0" and "pt0" need both Gs and SatVWC, as their current-value entries do.
            aSVFluxVariable.Variable_Viewed = "uwt0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "UnitWeight"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 90
            aSVFluxVariable.Description = "Initial Gravimetric Water Content"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "gwc0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_Gs = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.UnitType = "none"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 91
            aSVFluxVariable.Description = "Maximum Storage"
            aSVFluxVariable.Category = "Volume-Mass"
            ' "Maximum Storage" is also a key of svfluxPrimaryVars, but that map and this
            ' catalogue are separate lookups.
            aSVFluxVariable.Variable_Viewed = "Maximum Storage"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_SatVWC = True
            aSVFluxVariable.AreaVolume = True
            aSVFluxVariable.AreaVolumeONLY = True
            aSVFluxVariable.UnitType = "Volume"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 92
            aSVFluxVariable.Description = "Unit Transpiration Sink"
            aSVFluxVariable.Category = "Sink"
            ' "Sroot" has the same flags as "PRU", including the unitsink unit.
            aSVFluxVariable.Variable_Viewed = "Sroot"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.ET = True
            aSVFluxVariable.UnitType = "unitsink"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 93
            aSVFluxVariable.Description = "X Flow Gradient"
            aSVFluxVariable.Category = "Water Flow"
            ' The gradient components follow the flux pattern, with RESOLVE set and the
            ' dimensionless unit "none".
            aSVFluxVariable.Variable_Viewed = "gradx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "gradr"
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 94
            aSVFluxVariable.Description = "R Flow Gradient"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "gradr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "gradx"
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 95
            aSVFluxVariable.Description = "Y Flow Gradient"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "grady"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "gradz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "gradz"
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 96
            aSVFluxVariable.Description = "Z Flow Gradient"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "gradz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "grady"
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 97
            aSVFluxVariable.Description = "Flow Gradient"
            aSVFluxVariable.Category = "Water Flow"
            ' Like "flux" and "vavg", "gradient" is limited to 2D, plan and 3D and has no Report
            ' flag.
            aSVFluxVariable.Variable_Viewed = "gradient"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "none"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "meshspacing" sets every plot flag except AcuMesh, so ACUMESH_FILE rejects it.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 125
            aSVFluxVariable.Description = "MeshSpacing"
            aSVFluxVariable.Category = "Geometry"
            ' The key is "meshspacing". The description "MeshSpacing" differs in case, but only
            ' the viewed name is used as a key.
            aSVFluxVariable.Variable_Viewed = "meshspacing"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "length"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "np" is offered only in vertical 1D runs, and only in reports and histories. Its key
            ' "np" is separate from the "NP" front-end name in svfluxPrimaryVars, since the two
            ' live in different dictionaries.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 126
            aSVFluxVariable.Description = "Net Percolation"
            aSVFluxVariable.Category = "Water Flow"
            aSVFluxVariable.Variable_Viewed = "np"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 128
            aSVFluxVariable.Description = "X Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            ' "kVT" is a unit string used only by the vapour thermal diffusion coefficient
            ' entries.
            aSVFluxVariable.Variable_Viewed = "kVTx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "kVTr"
            aSVFluxVariable.UnitType = "kVT"
            ' RequiredHeat is returned by GetVariableNeedsHeatCoupling; the plot filters do not
            ' consult it.
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 129
            aSVFluxVariable.Description = "log X Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(kVTx)"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "log10(kVTr)"
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' CreateAs2DFromAxi is set without CreateAs2DFromAxiVar, so
            ' GetVariableCreateAs2DFromAxiVar returns "" for "kVTr".
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 130
            aSVFluxVariable.Description = "R Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "kVTr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' GetOneVariable(131) returns "hpdiff", which comes earlier in the list, so this entry
            ' can be reached only by name.
            aSVFluxVariable.Variable_Index = 131
            aSVFluxVariable.Description = "log R Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(kVTr)"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "log10(kVTx)"
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 132
            aSVFluxVariable.Description = "Y Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "kVTy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            ' CreateAs3D is set without CreateAs3DVar, so GetVariableCreateAs3DVar returns "" for
            ' "kVTy" rather than a z name.
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 133
            aSVFluxVariable.Description = "log Y Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(kVTy)"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 134
            aSVFluxVariable.Description = "Z Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            ' "kVTz" sets CreateAs2DFromAxi with no target, so
            ' GetVariableCreateAs2DFromAxiVar("kVTz") returns an empty string.
            aSVFluxVariable.Variable_Viewed = "kVTz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            ' CreateAs3D stays False while CreateAs3DVar names the entry itself.
            ' GetVariableCreateAs3D("kVTz") is False, and GetVariableCreateAs3DVar("kVTz") returns
            ' "kVTz".
            aSVFluxVariable.CreateAs3DVar = "kVTz"
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 135
            aSVFluxVariable.Description = "log Z Vapor Thermal Diffusion Coefficient"
            aSVFluxVariable.Category = "Diffusion Coefficient"
            aSVFluxVariable.Variable_Viewed = "log10(kVTz)"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3DVar = "log10(kVTz)"
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.UnitType = "kVT"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 136
            aSVFluxVariable.Description = "X Vapour diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' The vapour diffusion flux components set Report but not RequiredHeat, unlike the
            ' thermal diffusion flux components further down.
            aSVFluxVariable.Variable_Viewed = "fluxdmx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxdmr"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 137
            aSVFluxVariable.Description = "R Vapour Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxdmx"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 138
            aSVFluxVariable.Description = "Y Vapour diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAs3DVar = "fluxdmz"
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxdmz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            ' Index 137 was given to "fluxdmr" just above, so GetOneVariable(137) returns
            ' "fluxdmr".
            aSVFluxVariable.Variable_Index = 137
            aSVFluxVariable.Description = "Z Vapour Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxdmy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            ' Index 138 is already used by "fluxdmy", so GetOneVariable(138) returns "fluxdmy" and
            ' never this vector.
            aSVFluxVariable.Variable_Index = 138
            aSVFluxVariable.Description = "XY Vapour Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmx,fluxdmy"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxdmr,fluxdmz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 139
            aSVFluxVariable.Description = "RZ Vapour Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmr,fluxdmz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxdmx,fluxdmy"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 140
            aSVFluxVariable.Description = "XZ Vapour Diffision Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmx,fluxdmz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxdmr,fluxdmz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 141
            aSVFluxVariable.Description = "YZ Vapour Diffision Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxdmy,fluxdmz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxdmr,fluxdmz"
            aSVFluxVariable.UnitType = "velocity"
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 142
            aSVFluxVariable.Description = "X Vapor Thermal Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' There is no Report flag, so the thermal diffusion flux components are missing from
            ' report lists but kept in history lists.
            aSVFluxVariable.Variable_Viewed = "fluxVTx"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.CreateAsAxiVar = "fluxVTr"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 143
            aSVFluxVariable.Description = "R Vapor Thermal Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxVTr"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.CreateAs2DFromAxiVar = "fluxVTx"
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 144
            aSVFluxVariable.Description = "Y Vapor Thermal Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxVTy"
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs3D = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 145
            aSVFluxVariable.Description = "Z Vapor Thermal Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxVTz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Evaporation = True
            ' CreateAs2DFromAxi is set without a target, so the 2D-from-axisymmetric name getter
            ' returns an empty string for "fluxVTz".
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' CreateAsAxisymmetric is set without CreateAsAxiVar, so the axisymmetric getter
            ' returns "" for this vector name.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 146
            aSVFluxVariable.Description = "XY Vapour Thermal Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxVTx,fluxVTy"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 147
            aSVFluxVariable.Description = "RZ Vapour Thermal Diffusion Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            ' The RZ thermal vector also has no target name, so GetVariableCreateAs2DFromAxiVar
            ' returns an empty string for it.
            aSVFluxVariable.Variable_Viewed = "fluxVTr,fluxVTz"
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAs2DFromAxi = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 148
            aSVFluxVariable.Description = "XZ Vapour Thermal Diffision Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxVTx,fluxVTz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 149
            aSVFluxVariable.Description = "YZ Vapour Thermal Diffision Flux"
            aSVFluxVariable.Category = "Vapour Flow"
            aSVFluxVariable.Variable_Viewed = "fluxVTy,fluxVTz"
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Vector = True
            aSVFluxVariable.Evaporation = True
            aSVFluxVariable.CreateAsAxisymmetric = True
            aSVFluxVariable.UnitType = "velocity"
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 162
            aSVFluxVariable.Description = "Storage without LUMP applied"
            aSVFluxVariable.Category = "Volume-Mass"
            aSVFluxVariable.Variable_Viewed = "m2wNOLUMP"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "none"
            ' IsValid_ForLumpm2w hides "m2wNOLUMP" unless the model's lumpM2W setting is on.
            aSVFluxVariable.RequiredLumpm2w = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

            ' "um0" and "um" use the unit "pressure", while "uw0" and "uw" use "stress". Callers
            ' grouping by unit see these as different types.
            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 161
            aSVFluxVariable.Description = "Initial Matric Suction"
            aSVFluxVariable.Category = "Water Pressure"
            aSVFluxVariable.Variable_Viewed = "um0"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.Need_h0 = True
            aSVFluxVariable.UnitType = "pressure"
            aSVFluxVariable.IsInitial = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 170
            aSVFluxVariable.Description = "Matric Suction"
            aSVFluxVariable.Category = "Water Pressure"
            ' "um" sets RESOLVE and SteadyState, while "um0" sets neither, so steady-state runs
            ' list only the current matric suction.
            aSVFluxVariable.Variable_Viewed = "um"
            aSVFluxVariable.One_DX = True
            aSVFluxVariable.One_DY = True
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Plan = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.Surface = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Table = True
            aSVFluxVariable.Transfer = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.RESOLVE = True
            aSVFluxVariable.UnitType = "pressure"
            aSVFluxVariable.Fehm = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)


            aSVFluxVariable = New OneSVFluxVariable
            aSVFluxVariable.Variable_Index = 171
            aSVFluxVariable.Description = "Absolute Vapour Pressure"
            aSVFluxVariable.Category = "Vapour Pressure"
            ' "uva" sets Two_D but not Plan or either 1D flag. It also lacks Surface, Table and
            ' Transfer, so it appears only in contour, elevation, AcuMesh, report and history
            ' outputs.
            aSVFluxVariable.Variable_Viewed = "uva"
            aSVFluxVariable.Two_D = True
            aSVFluxVariable.Axisymmetric = True
            aSVFluxVariable.Three_D = True
            aSVFluxVariable.SteadyState = True
            aSVFluxVariable.Contour = True
            aSVFluxVariable.Elevation = True
            aSVFluxVariable.AcuMesh = True
            aSVFluxVariable.Report = True
            aSVFluxVariable.History = True
            aSVFluxVariable.UnitType = "pressure"
            aSVFluxVariable.Fehm = True
            aSVFluxVariable.RequiredHeat = True
            _SeepVariableList.Add(aSVFluxVariable)
            _SeepVarDictionary.Add(aSVFluxVariable.Variable_Viewed.ToLower, aSVFluxVariable)

        End Sub

        ''' <summary>
        ''' Returns the shared ArrayList itself, not a copy. Adding, removing or reordering through
        ''' it changes the catalogue for every caller, and bypasses the dictionary, so the list and
        ''' the name lookups would then disagree.
        ''' </summary>
        Public Shared ReadOnly Property VariableList As ArrayList
            Get
                ' Every read returns the same list instance, including the loop bounds in the
                ' methods below.
                Return _SeepVariableList
            End Get
        End Property

        ''' <summary>
        ''' Returns the live dictionary, keyed by lowercased viewed name. Callers indexing it
        ''' directly must lowercase their key themselves; GetOneVariable does that for them.
        ''' </summary>
        Public Shared Function GetVarDictionary() As Dictionary(Of String, SeepVariables.OneSVFluxVariable)
            ' Writes through the returned dictionary change what GetOneVariable and every name
            ' getter find.
            Return _SeepVarDictionary
        End Function

        ''' <summary>
        ''' Builds a new SortedDictionary on each call, holding only the entries valid for this
        ''' model, plot index and plot type. Keys are the lowercased viewed names, so the result
        ''' comes back in alphabetical order of those names rather than catalogue order. Add cannot
        ''' meet a repeated key here, because _SeepVarDictionary already accepted the same
        ''' lowercased names without repeats.
        ''' </summary>
        Public Shared Function GetPlotVarDictionary(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES) As SortedDictionary(Of String, OneSVFluxVariable)
            ' The default string comparer of SortedDictionary compares using the current culture,
            ' so the key order follows that culture's collation of the lowercased names.
            Dim anSortedDictionary As New SortedDictionary(Of String, SeepVariables.OneSVFluxVariable)
            Dim aVariable As OneSVFluxVariable
            ' Visual Basic evaluates the upper bound once when the loop starts. An empty list
            ' gives a bound of -1, and the body never runs.
            For i As Integer = 0 To VariableList.Count - 1
                ' The ArrayList element is typed Object. Assigning it to OneSVFluxVariable is a
                ' runtime conversion, which succeeds because nothing else is ever added to the
                ' list.
                aVariable = VariableList(i)
                ' Every filter applies in turn: system type, then transient or steady state, then
                ' the LUMP setting, and last the plot-index flag. An entry can therefore be
                ' missing for reasons unrelated to the plot kind.
                If aVariable.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) Then
                    ' Key is lowercased, matching the catalogue dictionary, so the same string
                    ' works for later lookups in either.
                    anSortedDictionary.Add(aVariable.Variable_Viewed.ToLower, aVariable)
                End If
            Next i

            ' When no entry passes, the result is an empty dictionary, never Nothing.
            Return anSortedDictionary
        End Function

        ''' <summary>
        ''' Collects every Variable_Index, sorts them in ascending order, and puts them on the
        ''' clipboard as text, one per line. An index carried by more than one entry appears once
        ''' per entry. Nothing is returned to the caller.
        ''' </summary>
        Public Shared Sub GetVariableIndexList()
            ' With the catalogue as built, indices 130, 131, 137 and 138 each occur twice, so each
            ' appears on two lines of the output.
            Dim variableindexlist As New List(Of Integer)
            Dim aVariable As OneSVFluxVariable
            ' 1000 is only the starting capacity; the builder grows beyond it as lines are added.
            Dim theList As New System.Text.StringBuilder(1000)

            ' This walks the list in catalogue order, so the collected values start 1, 2, 3, 4, 5,
            ' 6, 130, 7 before sorting.
            For i As Integer = 0 To VariableList.Count - 1
                aVariable = VariableList(i)
                variableindexlist.Add(aVariable.Variable_Index)

            Next i

            ' Sorts the collected integers in place; the catalogue order is untouched.
            variableindexlist.Sort()

            ' The loop bound is the catalogue count, which equals the number of collected indices,
            ' so every sorted index is written once.
            For i As Integer = 0 To VariableList.Count - 1
                ' Each index is written as plain integer text, and a newline follows every line,
                ' the last one included.
                theList.Append(variableindexlist(i).ToString)
                ' On Windows, Environment.NewLine is a carriage return followed by a line feed.
                theList.Append(Environment.NewLine)
            Next i

            ' Windows Forms clipboard calls need the calling thread to be in a single-threaded
            ' apartment; from an MTA thread this throws ThreadStateException. This overload does
            ' not ask for the data to remain after the application exits.
            System.Windows.Forms.Clipboard.SetDataObject(theList.ToString)


        End Sub
        ''' <summary>
        ''' Case-insensitive lookup by lowercasing the argument, matching how the keys were stored.
        ''' An unknown name returns Nothing. A Nothing argument throws NullReferenceException at
        ''' ToLower, as in every name getter below. Keys and arguments are lowercased with the
        ''' current culture, so they match as long as the culture is unchanged between type
        ''' initialisation and the lookup.
        ''' </summary>
        Public Shared Function GetOneVariable(strVariableViewed As String) As OneSVFluxVariable


            ' ContainsKey guards the indexer, which would throw KeyNotFoundException for an
            ' unknown name. Both calls use the same lowercased key.
            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' The shared catalogue object itself is returned, so changing its fields changes
                ' the entry for every caller.
                Return _SeepVarDictionary(strVariableViewed.ToLower)
            Else
                ' Nothing here also covers names that differ from a key by anything other than
                ' case, such as an extra space.
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Linear scan in catalogue order. The first entry carrying the index is returned, and
        ''' Nothing is returned if none matches. Indices are not in order along the list (130 sits
        ''' between 6 and 7), so the first match is decided by position, not by value.
        ''' </summary>
        Public Shared Function GetOneVariable(intVariableID As Integer) As OneSVFluxVariable

            ' With the indices as built, GetOneVariable(137) returns "fluxdmr" and
            ' GetOneVariable(138) returns "fluxdmy", in each case the earlier of two entries.
            For i As Integer = 0 To VariableList.Count - 1
                ' The Object element is converted at run time, which succeeds because the list
                ' holds only OneSVFluxVariable objects.
                Dim aVariable As OneSVFluxVariable = VariableList(i)
                If aVariable.Variable_Index = intVariableID Then
                    Return aVariable
                End If
            Next i

            ' This is reached for any index no entry carries, such as 0 or 30.
            Return Nothing

        End Function

        ''' <summary>
        ''' An unknown name gives "" here, as in the category and unit getters, while the Boolean
        ''' getters below give False. A caller cannot tell an unknown name from a known entry whose
        ''' value is empty or False.
        ''' </summary>
        Public Shared Function GetVariableDescription(strVariableViewed As String) As String


            ' The translated geometry entries return their description in the language that was
            ' active when the type was initialised.
            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                Return _SeepVarDictionary(strVariableViewed.ToLower).Description
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Two entries ("BalanceCumulative", "BalanceRate") store a single space as their category,
        ''' so a known name can return " " rather than "".
        ''' </summary>
        Public Shared Function GetVariableCategory(strVariableViewed As String) As String


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "fluxvr,fluxvz" returns "Vapour Flux", while "fluxvx,fluxvy"
                ' returns "Vapour Flow".
                Return _SeepVarDictionary(strVariableViewed.ToLower).Category
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Unit strings are returned exactly as stored, and the catalogue uses mixed case: "Length"
        ''' and "length" both occur. Comparisons against them need to ignore case.
        ''' </summary>
        Public Shared Function GetVariableUnitType(strVariableViewed As String) As String


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "HP" returns "length" and "h" returns "Length".
                Return _SeepVarDictionary(strVariableViewed.ToLower).UnitType
            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' True for the initial-state entries ("uw0", "h0", "hp0", "vwc0", "m2w0", "Vw0", "Sat0",
        ''' "Sa0", "vac0", "pt0", "uwt0", "gwc0", "um0").
        ''' </summary>
        Public Shared Function GetVariableIsInitial(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "SAT0" returns True and "Sat" returns False.
                Return _SeepVarDictionary(strVariableViewed.ToLower).IsInitial
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns the RESOLVE flag. Among others, it is set on "uw", "h", the hydraulic
        ''' conductivity components, the flux components, "m2w" and "um".
        ''' </summary>
        Public Shared Function GetVariableRESOLVE(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "hp" returns False and "h" returns True.
                Return _SeepVarDictionary(strVariableViewed.ToLower).RESOLVE
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns False both for unknown names and for known entries that never set the flag.
        ''' "kVTy" returns True even though its target name is empty.
        ''' </summary>
        Public Shared Function GetVariableCreateAsAxisymmetric(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                Return _SeepVarDictionary(strVariableViewed.ToLower).CreateAsAxisymmetric
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Unlike the description, category and unit getters, an unknown name comes back unchanged
        ''' here, in the caller's own casing. A known name returns the stored CreateAsAxiVar, which
        ''' is "" for entries that never set it ("uw", for example), not the name itself. Callers
        ''' therefore need to handle both an echoed name and an empty string. Some entries also set
        ''' CreateAsAxisymmetric without a CreateAsAxiVar ("kVTy", "fluxVTy"), so those return "" as
        ''' well.
        ''' </summary>
        Public Shared Function GetVariableCreateAsAxiVar(strVariableViewed As String) As String


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "FLUXX" returns "fluxr", "uw" returns an empty string, and a name
                ' not in the catalogue comes back exactly as passed.
                Return _SeepVarDictionary(strVariableViewed.ToLower).CreateAsAxiVar
            Else
                Return strVariableViewed
            End If

        End Function

        ''' <summary>
        ''' CreateAs3D is True only on Y components such as "ky", "fluxy", "vy" and "fluxy+fluxvy".
        ''' The z entries and X entries return False.
        ''' </summary>
        Public Shared Function GetVariableCreateAs3D(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                Return _SeepVarDictionary(strVariableViewed.ToLower).CreateAs3D
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Same rule as the axisymmetric getter: unknown names are echoed back, and known names
        ''' return the stored value even when empty. "kVTy" and "log10(kVTy)" are known and have
        ''' CreateAs3D set, yet return "" here.
        ''' </summary>
        Public Shared Function GetVariableCreateAs3DVar(strVariableViewed As String) As String


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "ky" returns "kz", "fluxy+fluxvy" returns "fluxz+fluxvz", and "kx"
                ' returns an empty string.
                Return _SeepVarDictionary(strVariableViewed.ToLower).CreateAs3DVar
            Else
                Return strVariableViewed
            End If

        End Function

        ''' <summary>
        ''' True on the R and Z components that point back to a 2D name, and also on several thermal
        ''' entries that carry no target.
        ''' </summary>
        Public Shared Function GetVariableCreateAs2DFromAxi(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                Return _SeepVarDictionary(strVariableViewed.ToLower).CreateAs2DFromAxi
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Same rule again. "kVTr", "kVTz", "fluxVTz" and the "fluxVTr,fluxVTz" vector set
        ''' CreateAs2DFromAxi but have no target name, so they return "".
        ''' </summary>
        Public Shared Function GetVariableCreateAs2DFromAxiVar(strVariableViewed As String) As String


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "fluxz" returns "fluxy", "kr" returns "kx", and "uw" returns an
                ' empty string.
                Return _SeepVarDictionary(strVariableViewed.ToLower).CreateAs2DFromAxiVar
            Else
                Return strVariableViewed
            End If

        End Function

        ''' <summary>
        ''' The method name speaks of EBC, but the value returned is the Evaporation flag.
        ''' </summary>
        Public Shared Function GetVariableNeedsEBC(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "Dv" returns True and "uw" returns False.
                Return _SeepVarDictionary(strVariableViewed.ToLower).Evaporation
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns RequiredHeat, which is set on the vapour thermal diffusion entries and on "uva".
        ''' </summary>
        Public Shared Function GetVariableNeedsHeatCoupling(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "uva" returns True and "fluxdmx" returns False.
                Return _SeepVarDictionary(strVariableViewed.ToLower).RequiredHeat
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns the ET flag, which is set on the plant and transpiration entries: "PLF", "PRU",
        ''' "Transpiration Sink", "Total Transpiration Sink" and "Sroot".
        ''' </summary>
        Public Shared Function GetVariableNeedsET(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "PRU" returns True. "Dv" returns False because it sets Evaporation
                ' but not ET.
                Return _SeepVarDictionary(strVariableViewed.ToLower).ET
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns Need_Gs, which is set on the entries derived with specific gravity, such as
        ''' "gwc", "Gs", "uwt", "pt", "pd", "pm" and "sc".
        ''' </summary>
        Public Shared Function GetVariableNeedsGs(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "gwc" returns True and "vac" returns False.
                Return _SeepVarDictionary(strVariableViewed.ToLower).Need_Gs
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' True for, among others, "gwc", "vac", "vr", "Sat", "Sa", "n", "Maximum Storage" and both
        ''' balance entries. "Gs" returns False, since it needs Gs alone.
        ''' </summary>
        Public Shared Function GetVariableNeedsSatVWC(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                Return _SeepVarDictionary(strVariableViewed.ToLower).Need_SatVWC
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Returns Need_h0, which is set on the initial and difference entries of the water
        ''' pressure category.
        ''' </summary>
        Public Shared Function GetVariableNeedsh0(strVariableViewed As String) As Boolean


            If _SeepVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
                ' For example, "uw0" returns True and "uw" returns False.
                Return _SeepVarDictionary(strVariableViewed.ToLower).Need_h0
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' One row of the catalogue. It holds the entry's identity (index, viewed name,
        ''' description, category, unit) and which analysis systems and plot kinds it suits. It also
        ''' records which inputs it needs and how it maps between 2D, axisymmetric and 3D. Every
        ''' field is public and mutable, and the same object is shared by the list and the
        ''' dictionary, so a change through any reference is seen by every later lookup.
        ''' </summary>
        Public Class OneSVFluxVariable
            ''' <summary>
            ''' This defaults to 0 when a block leaves it unset. No entry uses 0, so
            ''' GetOneVariable(0) returns Nothing.
            ''' </summary>
            Public Variable_Index As Integer
            ''' <summary>
            ''' With these empty defaults, the description and category getters return "" rather
            ''' than Nothing for known entries unless a caller assigns Nothing.
            ''' </summary>
            Public Description As String = ""
            Public Category As String = ""
            ''' <summary>
            ''' This field has no initialiser, so a fresh object has Variable_Viewed set to Nothing.
            ''' The ToLower in the builder's dictionary Add would throw if a block left it unset.
            ''' </summary>
            Public Variable_Viewed As String
            ''' <summary>
            ''' All six system flags start False, so a new entry is hidden for every run type until
            ''' its block sets them.
            ''' </summary>
            Public One_DX As Boolean = False
            Public One_DY As Boolean = False
            Public Two_D As Boolean = False
            Public Plan As Boolean = False
            Public Axisymmetric As Boolean = False
            Public Three_D As Boolean = False
            ''' <summary>
            ''' Defaults to True, and no catalogue entry changes it. IsValid_ForTransient therefore
            ''' accepts every entry in a transient run, and only steady-state runs are filtered, on
            ''' SteadyState.
            ''' </summary>
            Public Transient As Boolean = True
            Public SteadyState As Boolean = False
            Public Contour As Boolean = False
            Public Elevation As Boolean = False
            ''' <summary>
            ''' Vector is set only on the comma-joined entries, so VECTOR plots list only those.
            ''' </summary>
            Public Vector As Boolean = False
            Public Surface As Boolean = False
            ''' <summary>
            ''' No catalogue entry sets Grid. GRID_MESH therefore rejects every entry, and
            ''' GetPlotVarDictionary returns an empty dictionary for it.
            ''' </summary>
            Public Grid As Boolean = False
            ''' <summary>
            ''' AcuMesh is set on every entry that has Contour, except "meshspacing".
            ''' </summary>
            Public AcuMesh As Boolean = False
            Public ChemFluxGrad As Boolean = False
            Public Table As Boolean = False
            Public Transfer As Boolean = False
            Public Report As Boolean = False
            Public History As Boolean = False
            Public RESOLVE As Boolean = False
            ''' <summary>
            ''' Threshold is never read by any member of this class.
            ''' </summary>
            Public Threshold As Boolean = False
            Public Need_Gs As Boolean = False
            Public Need_SatVWC As Boolean = False
            Public Evaporation As Boolean = False
            ''' <summary>
            ''' Only the two balance entries set WaterBalance, and nothing here reads it.
            ''' </summary>
            Public WaterBalance As Boolean = False
            Public ET As Boolean = False
            Public Need_h0 As Boolean = False
            Public AreaVolume As Boolean = False ' will this variable be included for Area Volume report
            Public AreaVolumeONLY As Boolean = False 'variable is reported for only Area Volume report
            Public UnitType As String = "" 'Density   length  Length   none  pressure  UnitWeight   velocity
            ''' <summary>
            ''' Set together with CreateAsAxiVar on the 2D and 3D components that have an
            ''' axisymmetric counterpart.
            ''' </summary>
            Public CreateAsAxisymmetric As Boolean = False
            'this is the variable to be used to create a variable in the Axisymmetric case
            Public CreateAsAxiVar As String = "" 'with a few listed above, this gets created with CreateAsAxyisymmetric is true
            ''' <summary>
            ''' CreateAs3D is set only on Y components. "kVTy", "log10(kVTy)" and "fluxVTy" set it
            ''' without a CreateAs3DVar.
            ''' </summary>
            Public CreateAs3D As Boolean = False
            'this is the variable to be used to create a variable in the 3-Dimensional case
            Public CreateAs3DVar As String = "" 'this applies to all variables.  If empty string, variable does not map in 3D
            ''' <summary>
            ''' The reverse of CreateAsAxisymmetric: set on r and z components that name their 2D
            ''' counterpart in CreateAs2DFromAxiVar.
            ''' </summary>
            Public CreateAs2DFromAxi As Boolean = False
            'this is the variable to be used to create a variable in the 2-D case from the axisysmmetric case
            Public CreateAs2DFromAxiVar As String = "" 'with a few listed above, this gets created with CreateAsAxyisymmetric is true
            Public IsInitial As Boolean = False 'variable is valid for data entry and  interpolation 
            Public RequiredHeat As Boolean = False 'variable requires a soil heat runs (i.e vapour thermal diffusion terms 
            Public RequiredLumpm2w As Boolean = False 'variable is only valid for volumetric water storage (m2w) when LUMP was ON during the SVHeat Run
            ''' <summary>
            ''' FlexPDE and SVCore default to True, no entry changes them, and nothing in this class
            ''' reads them.
            ''' </summary>
            Public FlexPDE As Boolean = True
            Public SVCore As Boolean = True
            ' this boolean is true if fehm outputs this as a primary variable and for CreateAs2DFromAxi (i.e pressure).
            ' this converts from cm(fehm) from head pressure
            Public Fehm As Boolean = False

            ''' <summary>
            ''' Three checks in a fixed order. The LUMP check runs last and is the only one that
            ''' reads svDataSource.GlobalModelSettings, and only for entries with RequiredLumpm2w.
            ''' svDataSource itself must not be Nothing, since SystemType is read first.
            ''' </summary>
            Public Function IsValid_ForModelSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean

                ' The ElseIf chain stops at the first failing check. The LUMP setting is therefore
                ' read only for entries that already suit the system and the transient mode.
                If Not IsValid_ForSystem(svDataSource.SystemType) Then
                    Return False
                ElseIf Not IsValid_ForTransient(svDataSource.TransientProblem) Then
                    Return False
                ElseIf Not IsValid_ForLumpm2w(svDataSource) Then
                    Return False
                Else
                    ' Reached only when all three checks pass.
                    Return True
                End If

            End Function

            ''' <summary>
            ''' Each SYSTEM_TYPE is tied to one flag. AXISMMETRIC uses Axisymmetric, ONE_DIMENSION_V
            ''' uses One_DY, ONE_DIMENSION_H uses One_DX, PLAN_2D uses Plan, THREE_DIMMENSION uses
            ''' Three_D and TWO_DIMMENSION uses Two_D. The vertical 1D run therefore shows the Y
            ''' components and the horizontal one the X components. A value outside these six is not
            ''' filtered: the Select has no Case Else, and control falls to the final Return True.
            ''' </summary>
            Private Function IsValid_ForSystem(theSystem As GeneralDEF.SYSTEM_TYPE) As Boolean
                Select Case theSystem
                    ' For example, "kx" fails here in an axisymmetric run, while "kr" passes.
                    Case GeneralDEF.SYSTEM_TYPE.AXISMMETRIC
                        If Not Axisymmetric Then
                            Return False
                        End If
                    ' In a vertical 1D run, "ky", "fluxy" and "np" pass, while "kx" and "flux"
                    ' fail.
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                        If Not One_DY Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                        If Not One_DX Then
                            Return False
                        End If
                    ' "vx" fails here, having no Plan flag, while "fluxx" passes.
                    Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                        If Not Plan Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                        If Not Three_D Then
                            Return False
                        End If
                    Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                        If Not Two_D Then
                            Return False
                        End If
                End Select

                Return True
            End Function

            Private Function IsValid_ForTransient(blnTransient As Boolean) As Boolean

                ' Transient is True for every entry as built, so in practice this rejects entries
                ' only in steady-state runs, by their SteadyState flag.
                If blnTransient Then
                    ' For example, a transient run accepts "vwc0" even though its SteadyState is
                    ' False.
                    Return Transient
                Else
                    ' A steady-state run rejects "vwc0" and "m2w" here but keeps "vwc".
                    Return SteadyState
                End If

            End Function

            ''' <summary>
            ''' Model settings are checked first, then the plot index. Contour, Elevation, Vector,
            ''' Surface and Grid return their flag directly. Report and History also consult
            ''' thePlotType; that is the only place it matters. AcuMesh, Table, Transfer and
            ''' Gradient only reject, then fall through to the final True.
            ''' </summary>
            Public Function IsValid_ForPlotTypeIndex(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As GeneralDEF.PLOT_INDEX, thePlotType As GeneralDEF.PLOT_TYPES) As Boolean

                ' Settings failures are decided before the plot index. For example, "kr" in a 2D
                ' run is rejected before its Contour flag is read.
                If Not IsValid_ForModelSettings(svDataSource) Then
                    Return False
                End If
                Select Case theTypeIndex

                    Case GeneralDEF.PLOT_INDEX.CONTOUR
                        ' The first five plot indices return their flag directly and never reach
                        ' the final Return True.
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
                        If Not Report Then
                            Return False
                        End If
                        ' Volume_Area plots take exactly the entries with AreaVolume set. Every
                        ' other plot type takes everything except AreaVolumeONLY entries. Example:
                        ' "Area" has both flags and so appears only in Volume_Area. "gwc" has
                        ' AreaVolume alone and appears in Volume_Area and in the other plot types.
                        ' "uw" has neither and appears in every plot type except Volume_Area.
                        If thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then

                            Return AreaVolume
                        Else

                            ' For example, "Area" is rejected from an ordinary report, and "gwc"
                            ' is accepted.
                            Return Not AreaVolumeONLY

                        End If
                    Case GeneralDEF.PLOT_INDEX.HISTORY
                        If Not History Then
                            Return False
                        End If
                        If thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then

                            ' This is the same rule as REPORT. For example, "Total Sink" appears
                            ' only in Volume_Area histories.
                            Return AreaVolume
                        Else


                            Return Not AreaVolumeONLY

                        End If

                    Case GeneralDEF.PLOT_INDEX.ACUMESH_FILE
                        ' When AcuMesh is set, control leaves the Select and reaches the final
                        ' Return True.
                        If Not AcuMesh Then
                            Return False
                        End If
                    Case GeneralDEF.PLOT_INDEX.TABLE_FILE
                        If Not Table Then
                            Return False
                        End If
                    ' SVHEAT_VWC and PRIMARY_IC have no flag of their own and are filtered by
                    ' Transfer.
                    Case GeneralDEF.PLOT_INDEX.TRANSFER_FILE, GeneralDEF.PLOT_INDEX.SVHEAT_VWC, GeneralDEF.PLOT_INDEX.PRIMARY_IC
                        ' For example, "Volume" fails for TRANSFER_FILE because it has no Transfer
                        ' flag, and the same holds for SVHEAT_VWC and PRIMARY_IC.
                        If Not Transfer Then
                            Return False
                        End If
                    Case GeneralDEF.PLOT_INDEX.GRADIENT_FILE
                        ' In a 2D run "vz" has already failed at IsValid_ForSystem, which leaves
                        ' "vwc", "vx" and "vy" for GRADIENT_FILE.
                        If Not ChemFluxGrad Then
                            Return False
                        End If
                    Case Else
                        ' An unknown plot index gives no variables rather than all of them.
                        Return False
                End Select

                ' Reached only from the four branches that merely reject, and only when their flag
                ' is set.
                Return True
            End Function

            ''' <summary>
            ''' Entries flagged RequiredLumpm2w are valid only when the model's lumpM2W setting is
            ''' on. Every other entry returns True without reading the settings.
            ''' </summary>
            Private Function IsValid_ForLumpm2w(svDataSource As SYMENIAFrontEndModelSource) As Boolean

                If RequiredLumpm2w Then
                    ' If GlobalModelSettings or ModelSettings is Nothing, this line throws
                    ' NullReferenceException. Only entries with RequiredLumpm2w reach it.
                    Return svDataSource.GlobalModelSettings.ModelSettings.lumpM2W
                Else
                    Return True
                End If

            End Function


        End Class

    End Class
End Namespace
