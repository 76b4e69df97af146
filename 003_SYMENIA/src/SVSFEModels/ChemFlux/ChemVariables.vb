' Builds a fixed catalogue of plottable chemical-transport variables once per process and answers
' lookups about them for the rest of the program. The shared constructor runs the aqueous
' generator and then the gaseous one. Each definition is appended to an ordered list and also
' stored in a dictionary under its lowercased display name, so names must be unique when case is
' ignored. Each nested definition decides for itself whether it suits a model's system geometry
' and a requested plot index and plot type. The shared lookups either scan the list to build a
' sorted, filtered set for one plot, or go straight to the dictionary to read one attribute by
' name.
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels.ChemFlux
    ''' <summary>
    ''' Holds only shared state, so every caller sees the same catalogue, filled by the shared
    ''' constructor before any member is first used.
    ''' </summary>
    Public Class ChemVariables

        ''' <summary>
        ''' One catalogue entry: identity and labels, flags for the system geometries and output
        ''' kinds it supports, the conversion targets used when a model changes geometry, and the
        ''' physical processes or solute phase it needs. The generators set only the flags that
        ''' differ from the defaults below.
        ''' </summary>
        Public Class OneChemFluxVariable
            ''' <summary>
            ''' GetOneVariable(Integer) searches on this value. The values are not contiguous (54
            ''' sits between 8 and 9, and the gaseous set starts at 100), so it must not be used as
            ''' a list position.
            ''' </summary>
            Public Variable_Index As Integer ' index number for easier sorting ie 1,2,3
            ''' <summary>
            ''' A free-text grouping label such as "Concentration", "Contaminant Flow" or
            ''' "Geometry", returned as-is by GetVariableCategory.
            ''' </summary>
            Public Category As String = ""
            Public Description As String = ""
            ''' <summary>
            ''' Lowercased, this is the dictionary key. Vector entries hold two component names
            ''' joined by a comma, such as "vx,vy", and the whole string, comma included, is the
            ''' key.
            ''' </summary>
            Public Variable_Viewed As String  '-- this is also the reference name ---
            ''' <summary>
            ''' Checked by IsValid_ForSystem for SYSTEM_TYPE.ONE_DIMENSION_H.
            ''' </summary>
            Public One_DX As Boolean = False ' if can be used in 1D-x
            ''' <summary>
            ''' Checked by IsValid_ForSystem for SYSTEM_TYPE.ONE_DIMENSION_V.
            ''' </summary>
            Public One_DY As Boolean = False '  if can be used in 1D-y
            Public Two_D As Boolean = False '   if can be used in 2D system
            ''' <summary>
            ''' Checked by IsValid_ForSystem for SYSTEM_TYPE.PLAN_2D, which is separate from Two_D,
            ''' so an entry can be allowed in one and refused in the other.
            ''' </summary>
            Public Plan As Boolean = False
            Public Axisymmetric As Boolean = False '  if can be used in axisymmetric system
            ''' <summary>
            ''' Checked by IsValid_ForSystem for SYSTEM_TYPE.THREE_DIMMENSION.
            ''' </summary>
            Public Three_D As Boolean = False
            ''' <summary>
            ''' Returned directly by IsValid_ForPlotTypeIndex for PLOT_INDEX.CONTOUR, once the model
            ''' settings have passed.
            ''' </summary>
            Public Contour As Boolean = False
            Public Elevation As Boolean = False
            ''' <summary>
            ''' Set only on the comma-joined component pairs, which IsValid_ForPlotTypeIndex offers
            ''' for PLOT_INDEX.VECTOR.
            ''' </summary>
            Public Vector As Boolean = False
            Public Surface As Boolean = False
            ''' <summary>
            ''' Gates PLOT_INDEX.GRID_MESH, and no definition built in this class sets it.
            ''' </summary>
            Public Grid As Boolean = False
            ''' <summary>
            ''' Gates PLOT_INDEX.ACUMESH_FILE.
            ''' </summary>
            Public AcuMesh As Boolean = False
            ''' <summary>
            ''' Gates PLOT_INDEX.GRADIENT_FILE, and no definition built in this class sets it, so
            ''' that index is refused for every catalogue entry.
            ''' </summary>
            Public ChemFluxGrad As Boolean = False
            Public Table As Boolean = False
            ''' <summary>
            ''' A single flag that covers three plot indices: TRANSFER_FILE, SVHEAT_VWC and
            ''' PRIMARY_IC.
            ''' </summary>
            Public Transfer As Boolean = False
            ''' <summary>
            ''' Required for PLOT_INDEX.REPORT. The area/volume flags below then narrow it by plot
            ''' type.
            ''' </summary>
            Public Report As Boolean = False
            ''' <summary>
            ''' Required for PLOT_INDEX.HISTORY and narrowed by the area/volume flags in the same
            ''' way as Report.
            ''' </summary>
            Public History As Boolean = False
            Public RESOLVE As Boolean = False
            Public Threshold As Boolean = False
            ''' <summary>
            ''' For REPORT and HISTORY with plot type Volume_Area, this flag alone decides the
            ''' answer.
            ''' </summary>
            Public AreaVolume As Boolean = False
            ''' <summary>
            ''' When True, the entry is refused for REPORT and HISTORY with every plot type except
            ''' Volume_Area, which makes it usable only inside an area or volume box.
            ''' </summary>
            Public AreaVolumeONLY As Boolean = False
            Public UnitType As String = "" 'ie flow rate, velocity, , pressure ...

            ''' <summary>
            ''' Read through GetVariableCreateAsAxisymmetric. When set, CreateAsAxiVar gives the
            ''' replacement name.
            ''' </summary>
            Public CreateAsAxisymmetric As Boolean = False 'ie vx-vy -> vrad-vz  -- xy  ==> rz
            ''' <summary>
            ''' Read through GetVariableCreateAsAxiVar. It stays "" on entries that never set it,
            ''' and the getter then returns "" rather than the name passed in.
            ''' </summary>
            Public CreateAsAxiVar As String = ""  ' vx-> vrad ...
            ''' <summary>
            ''' Read through GetVariableCreateAs3D. In this catalogue only the Y components set it.
            ''' </summary>
            Public CreateAs3D As Boolean = False  ' vx-vy - vz ==> xyz        single variabe to Vector
            Public CreateAs3DVar As String = ""  ' vy -> vz
            Public CreateAs2DFromAxi As Boolean = False 'vx-vrad-vz ==>xz       
            Public CreateAs2DFromAxiVar As String = "" ' vz-> vy
            Public AdvectionRequired As Boolean = False  'if Advetion have to be present for this variable
            Public DispersionRequired As Boolean = False 'if Dispersion have to be present for this variable
            Public AdsorptionRequired As Boolean = False 'if Adsorbtion have to be present for this variable
            Public DecayRequired As Boolean = False        'if Decay have to be present for this variable
            Public DensityRequired As Boolean = False    'if denisty have to be present to calcuate variable 
            Public IsInitial As Boolean = False
            ''' <summary>
            ''' Defaults to True, so every definition counts as aqueous unless it clears this flag.
            ''' The gaseous generator clears it on each of its entries.
            ''' </summary>
            Public IsAqueousSolute As Boolean = True
            ''' <summary>
            ''' An entry with both phase flags set is offered whenever the model has either solute
            ''' phase.
            ''' </summary>
            Public IsGaseousSolute As Boolean = False
            Public IsGasDiffusionRequired As Boolean = False
            Public IsGasDecayRequired As Boolean = False
            Public IsGasAdvectionRequired As Boolean = False
            Public FlexPDE As Boolean = True
            Public SVCore As Boolean = True
            Public Fehm As Boolean = False

            ''' <summary>
            ''' Both checks must pass. The geometry test runs first and returns at once on failure,
            ''' so the transient test only runs for a geometry the entry supports.
            ''' </summary>
            Public Function IsValid_ForModelSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean
                If IsValid_ForSystem(svDataSource.SystemType) = False Then Return False
                If IsValid_ForTransient(svDataSource.TransientProblem) = False Then Return False
                Return True
            End Function

            ''' <summary>
            ''' Maps the model's system type to the matching geometry flag. A definition with only
            ''' Three_D set, asked about TWO_DIMMENSION, returns False here.
            ''' </summary>
            Private Function IsValid_ForSystem(theSystem As SYSTEM_TYPE) As Boolean
                ' Each case only returns early on a False flag. Execution then leaves the Select
                ' and reaches the final True.
                Select Case theSystem
                    Case SYSTEM_TYPE.AXISMMETRIC
                        If Axisymmetric = False Then Return False
                    Case SYSTEM_TYPE.ONE_DIMENSION_V
                        If One_DY = False Then Return False
                    Case SYSTEM_TYPE.ONE_DIMENSION_H
                        If One_DX = False Then Return False
                    Case SYSTEM_TYPE.PLAN_2D
                        If Plan = False Then Return False
                    Case SYSTEM_TYPE.THREE_DIMMENSION
                        If Three_D = False Then Return False
                    Case SYSTEM_TYPE.TWO_DIMMENSION
                        If Two_D = False Then Return False
                End Select

                ' Reached when the matching flag is set, and also for any SYSTEM_TYPE value not
                ' listed above, which is accepted without any flag check.
                Return True
            End Function

            ''' <summary>
            ''' The transient flag is accepted but not consulted, so this returns True for both
            ''' values and IsValid_ForModelSettings depends only on the geometry.
            ''' </summary>
            Private Function IsValid_ForTransient(ByVal blnTransient As Boolean) As Boolean
                Dim blnVariableIsValid As Boolean = True

                Return blnVariableIsValid
            End Function

            ''' <summary>
            ''' Decides whether the entry can appear for one plot index. The entry must first suit
            ''' the model's geometry, and then the output-kind flag for that index must be set. The
            ''' plot type is read only for REPORT and HISTORY.
            ''' </summary>
            Public Function IsValid_ForPlotTypeIndex(ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                     ByVal theTypeIndex As PLOT_INDEX,
                                                     ByVal thePlotType As PLOT_TYPES) As Boolean
                ' The model settings are checked before any plot flag, so an entry refused for the
                ' geometry never reaches the Select, whatever its output flags say.
                If IsValid_ForModelSettings(svDataSource) = False Then Return False

                ' The plot-style cases return their flag at once. The file-output cases only
                ' return early on False and otherwise fall through to the final True.
                Select Case theTypeIndex
                    Case PLOT_INDEX.CONTOUR
                        ' For example "c" has Contour set and "Area" does not, so on a model that
                        ' passes the geometry check, only "c" is offered for a contour plot.
                        Return Contour
                    Case PLOT_INDEX.ELEVATION
                        Return Elevation
                    Case PLOT_INDEX.VECTOR
                        Return Vector
                    Case PLOT_INDEX.SURFACE
                        Return Surface
                    Case PLOT_INDEX.GRID_MESH
                        Return Grid
                    Case PLOT_INDEX.REPORT
                        ' Report and History share the same three-way rule. Trace for "Mass C"
                        ' (AreaVolume True, AreaVolumeONLY False): Volume_Area gives True, and any
                        ' other plot type also gives True. "Area" (both flags True) gives True
                        ' only for Volume_Area. "c" (AreaVolume False) gives True only for the
                        ' other plot types.
                        If Report = False Then Return False
                        ' PLOT_TYPES matters only inside the REPORT and HISTORY cases.
                        If thePlotType = PLOT_TYPES.Volume_Area Then
                            Return AreaVolume ' thre has to be variable in the box for area and volume 
                        Else
                            ' A plain report or history excludes the area/volume-only geometry
                            ' entries, such as "Area" or "Volume".
                            Return (AreaVolumeONLY = False)
                        End If
                    Case PLOT_INDEX.HISTORY
                        If History = False Then Return False
                        If thePlotType = PLOT_TYPES.Volume_Area Then
                            Return AreaVolume ' thre has to be variable in the box for area and volume 
                        Else
                            Return (AreaVolumeONLY = False)
                        End If

                    ' From here on a set flag does not return. It drops out of the Select and
                    ' reaches the True at the end.
                    Case PLOT_INDEX.ACUMESH_FILE
                        If AcuMesh = False Then Return False
                    Case PLOT_INDEX.TABLE_FILE
                        If Table = False Then Return False
                    ' These three indices all read the same Transfer flag, so an entry with
                    ' Transfer set passes each of them.
                    Case PLOT_INDEX.TRANSFER_FILE,
                         PLOT_INDEX.SVHEAT_VWC,
                         PLOT_INDEX.PRIMARY_IC
                        If Transfer = False Then Return False

                    Case PLOT_INDEX.GRADIENT_FILE
                        If ChemFluxGrad = False Then Return False

                    ' Any plot index not listed, including a future enum value, is refused for
                    ' every entry.
                    Case Else
                        Return False
                End Select

                ' Reached only by the file-output cases whose flag was set.
                Return True
            End Function
        End Class

        ''' <summary>
        ''' Keeps definitions in insertion order: the aqueous generator's order followed by the
        ''' gaseous one's. That order drives the scans in GetPlotVarDictionary and
        ''' GetOneVariable(Integer), not Variable_Index.
        ''' </summary>
        Private Shared _ChemVariableList As New ArrayList
        ''' <summary>
        ''' Keyed by the lowercased Variable_Viewed, pointing at the same objects as the list.
        ''' Dictionary.Add throws on a repeated key, so a new definition whose name matches an
        ''' existing one, ignoring case, would make the shared constructor fail and leave the class
        ''' unusable.
        ''' </summary>
        Private Shared _ChemVarDictionary As New Dictionary(Of String, OneChemFluxVariable)

        ''' <summary>
        ''' Runs once before the first use of any shared member. The aqueous set is added before the
        ''' gaseous set, so aqueous entries come first in the list.
        ''' </summary>
        Shared Sub New()
            GenerateVariablesForAcuesousSolute()
            GenerateVariablesForGaseousSolute()
        End Sub

        ''' <summary>
        ''' Returns the shared list itself, not a copy. Anything a caller adds or removes here is
        ''' not mirrored in the dictionary used by the name lookups.
        ''' </summary>
        Public Shared ReadOnly Property VariableList As ArrayList
            Get
                Return _ChemVariableList
            End Get
        End Property


        ''' <summary>
        ''' Builds the set of variables a user may pick for one plot. Each entry must pass
        ''' IsValid_ForPlotTypeIndex and also belong to a solute phase the model actually has.
        ''' </summary>
        Public Shared Function GetPlotVarDictionary(ByVal svDataSource As SYMENIAFrontEndModelSource,
                                                     ByVal theTypeIndex As PLOT_INDEX,
                                                     ByVal thePlotType As PLOT_TYPES) _
                                                     As SortedDictionary(Of String, OneChemFluxVariable)
            ' A SortedDictionary keyed by lowercase name, so callers get the entries in
            ' alphabetical order of key (for example "advxflux" before "c"), not in catalogue or
            ' index order.
            Dim theVarDic As New SortedDictionary(Of String, OneChemFluxVariable)

            ' A linear scan of the whole list on every call. The result depends on the data source
            ' passed in, so it is rebuilt each time rather than cached.
            For i As Integer = 0 To VariableList.Count - 1
                ' ArrayList items are Object and are converted implicitly here. Any element that
                ' is not a OneChemFluxVariable would make the conversion throw.
                Dim oneVARIABLE As OneChemFluxVariable = VariableList(i)
                ' The geometry and plot-kind test runs before the phase test, so entries refused
                ' for the plot never query the data source about solutes.
                If oneVARIABLE.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then
                    ' An entry qualifies through either phase it belongs to. "vwc" has both flags
                    ' set, so it appears for an aqueous-only model, a gas-only model or a model
                    ' with both. "Cg" has only the gaseous flag, so it needs the gaseous phase.
                    If ((svDataSource.HasSVChemAqueousSolute() = True) AndAlso (oneVARIABLE.IsAqueousSolute = True)) OrElse
                       ((svDataSource.HasSVChemGaseousSolute() = True) AndAlso (oneVARIABLE.IsGaseousSolute = True)) Then


                        ' The catalogue keys are already unique, so this guard only matters if the
                        ' list is changed through VariableList. The first entry in list order then
                        ' wins.
                        If theVarDic.ContainsKey(oneVARIABLE.Variable_Viewed.ToLower()) = False Then
                            theVarDic.Add(oneVARIABLE.Variable_Viewed.ToLower(), oneVARIABLE)
                        End If
                    End If
                End If
            Next

            ' An empty dictionary, not Nothing, when the model has neither phase or no entry fits.
            Return theVarDic
        End Function


        ''' <summary>
        ''' Finds one definition by name, ignoring case, but only when the model has a solute phase
        ''' that the definition belongs to. Otherwise it returns Nothing, just as for an unknown
        ''' name.
        ''' </summary>
        Public Shared Function GetOneVariable(ByVal svDataSource As SYMENIAFrontEndModelSource,
                                              ByVal strVariableViewed As String) As OneChemFluxVariable
            ' The name is lowercased to match the form used at insertion, so "VX" and "vx" find
            ' the same entry. A Nothing argument throws here, because ToLower is called on it.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                ' "Cg" asked on an aqueous-only model exists in the dictionary but fails this
                ' test, so the caller gets Nothing.
                If ((theVariable.IsAqueousSolute = True) AndAlso (svDataSource.HasSVChemAqueousSolute() = True)) OrElse
                   ((theVariable.IsGaseousSolute = True) AndAlso (svDataSource.HasSVChemGaseousSolute() = True)) Then
                    Return theVariable
                End If

            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Searches by Variable_Index with no phase or geometry filter, and returns the first match
        ''' in list order. Each index in this catalogue is used once. An unknown index yields
        ''' Nothing.
        ''' </summary>
        Public Shared Function GetOneVariable(ByVal intVariableID As Integer) As OneChemFluxVariable
            For i As Integer = 0 To VariableList.Count - 1
                Dim theVariable As OneChemFluxVariable = VariableList(i)
                If theVariable.Variable_Index = intVariableID Then Return theVariable

            Next
            Return Nothing
        End Function

        '-------------------------------------------------------------------------------------------------------------------
        Public Shared Function GetVariableDescription(ByVal strVariableViewed As String) As String
            ' The same pattern is used by the getters below: lowercase the name, look it up, and
            ' fall back to a neutral value for unknown names instead of throwing. Unlike the name
            ' overload of GetOneVariable, none of these getters checks which solute phases the
            ' model has.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                ' For the entries built with GlobalSettings.Language.Translate, this is the text
                ' produced in the language active when the catalogue was built. It is not
                ' translated again later.
                Return theVariable.Description
            End If

            Return ""
        End Function

        Public Shared Function GetVariableCategory(ByVal strVariableViewed As String) As String
            ' Returns "" for an unknown name, which matches no category label used in this
            ' catalogue.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.Category
            End If

            Return ""
        End Function

        Public Shared Function GetVariableUnitType(ByVal strVariableViewed As String) As String
            ' Several entries never set UnitType (for example "Pe", "Cr", "DDx" and "Sidewall
            ' Surface Area"), so they return "" here, the same as an unknown name.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.UnitType
            End If

            Return ""
        End Function

        Public Shared Function GetVariableIsInitial(ByVal strVariableViewed As String) As Boolean
            ' True only for "c0", "Mass0" and "Cg0". An unknown name returns False, the same as a
            ' known non-initial entry.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.IsInitial
            End If

            Return False
        End Function


        Public Shared Function GetVariableRESOLVE(ByVal strVariableViewed As String) As Boolean
            ' An unknown name returns False. Among the entries, only single flux and velocity
            ' components set RESOLVE, never the comma-joined pairs.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.RESOLVE
            End If

            Return False
        End Function

        Public Shared Function GetVariableAdvectionRequired(ByVal strVariableViewed As String) As Boolean
            ' Velocity and advection entries set this flag, and so do the combined-flux entries.
            ' "AdvxFlux,AdvyFlux" and "CombxFlux,CombzFlux" leave it False, unlike the other pairs
            ' in their groups.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.AdvectionRequired
            End If

            Return False
        End Function

        Public Shared Function GetVariableDispersionRequired(ByVal strVariableViewed As String) As Boolean
            ' The combined-flux entries set this flag alongside AdvectionRequired.
            ' "DispxFlux,DispyFlux" and "CombxFlux,CombzFlux" leave it False.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.DispersionRequired
            End If

            Return False
        End Function

        Public Shared Function GetVariableAdsorptionRequired(ByVal strVariableViewed As String) As Boolean
            ' Only "Sorb" sets this flag.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.AdsorptionRequired
            End If

            Return False
        End Function

        Public Shared Function GetVariableDecayRequired(ByVal strVariableViewed As String) As Boolean
            ' Only the aqueous "Decay" entry sets this flag. The gaseous "gasRC" entry does not
            ' set it, and does not set IsGasDecayRequired either.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.DecayRequired
            End If

            Return False
        End Function

        Public Shared Function GetVariableDensityRequired(ByVal strVariableViewed As String) As Boolean
            ' No definition in this catalogue sets DensityRequired, so every name gets False here.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.DensityRequired
            End If

            Return False
        End Function

        Public Shared Function GetVariableCreateAsAxisymmetric(ByVal strVariableViewed As String) As Boolean
            ' Pairs with GetVariableCreateAsAxiVar. A caller should check this flag first, because
            ' the name getter cannot tell "no mapping" apart from an unknown name.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.CreateAsAxisymmetric
            End If

            Return False
        End Function

        ''' <summary>
        ''' For a known name this returns CreateAsAxiVar as stored, in its original case. Trace:
        ''' "VX" gives "vrad", and "AdvyFlux" gives "AdvzFlux". A known entry with no mapping, such
        ''' as "c", gives "".
        ''' </summary>
        Public Shared Function GetVariableCreateAsAxiVar(ByVal strVariableViewed As String) As String
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.CreateAsAxiVar
            End If

            ' Only an unknown name comes back unchanged, in the caller's original casing.
            Return strVariableViewed
        End Function

        Public Shared Function GetVariableCreateAs3D(ByVal strVariableViewed As String) As Boolean
            ' True only for the Y components "vy", "DispyFlux", "AdvyFlux" and "CombyFlux". Each
            ' of them maps to its Z counterpart.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.CreateAs3D
            End If

            Return False
        End Function

        Public Shared Function GetVariableCreateAs3DVar(ByVal strVariableViewed As String) As String
            ' "vy" gives "vz" and "DispyFlux" gives "DispzFlux". Known entries with no mapping
            ' give "", and unknown names come back unchanged.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.CreateAs3DVar
            End If

            Return strVariableViewed
        End Function

        Public Shared Function GetVariableCreateAs2DFromAxi(ByVal strVariableViewed As String) As Boolean
            ' In this catalogue only "vz" sets this flag.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.CreateAs2DFromAxi
            End If

            Return False
        End Function

        Public Shared Function GetVariableCreateAs2DFromAxiVar(ByVal strVariableViewed As String) As String
            ' "vz" gives "vy". All other known entries give "", and unknown names come back
            ' unchanged.
            If _ChemVarDictionary.ContainsKey(strVariableViewed.ToLower()) = True Then
                Dim theVariable As OneChemFluxVariable = _ChemVarDictionary.Item(strVariableViewed.ToLower())
                Return theVariable.CreateAs2DFromAxiVar
            End If

            Return strVariableViewed
        End Function

        ''' <summary>
        ''' Must run only once, from the shared constructor. A second call would add each entry to
        ''' the list and then throw on the dictionary Add, because the key is already present,
        ''' leaving a duplicate in the list.
        ''' </summary>
        Protected Shared Sub GenerateVariablesForAcuesousSolute()
            'NOTE: the dictionary key is a lower case of the variable name


            Dim oneDEF As OneChemFluxVariable = New OneChemFluxVariable

            ' Every entry follows the same steps: create a new object, set the fields that differ
            ' from the defaults, then add it to the list and to the dictionary under its
            ' lowercased name. Reusing one object for two names would put a single shared instance
            ' under both keys.
            oneDEF.Variable_Index = 1
            oneDEF.Description = "Concentration"
            oneDEF.Category = "Concentration"
            ' Key "c". "c0" and "cdiff" below are separate keys, because the match is on the whole
            ' string and not on a prefix.
            oneDEF.Variable_Viewed = "c"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            ' Threshold is set on this entry and on the numerical-diagnostic entries further down,
            ' but not on "c0" or "cdiff".
            oneDEF.Threshold = True
            oneDEF.UnitType = "Concentration"
            oneDEF.Fehm = True
            ' The list is filled before the dictionary. If Add throws on a duplicate key, the
            ' entry is already in the list.
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 2
            oneDEF.Description = "Initial Concentration"
            oneDEF.Category = "Concentration"
            oneDEF.Variable_Viewed = "c0"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.UnitType = "Concentration"
            ' IsInitial marks this entry for GetVariableIsInitial. Its plotting flags match "c",
            ' except that Threshold and Fehm stay False.
            oneDEF.IsInitial = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 3
            oneDEF.Description = "Concentration Difference"
            oneDEF.Category = "Concentration"
            oneDEF.Variable_Viewed = "cdiff"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.UnitType = "Concentration"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)


            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 4
            oneDEF.Description = "Volumetric Water Content"
            oneDEF.Category = "Volume-Mass"
            oneDEF.Variable_Viewed = "vwc"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            ' This line sets the flag to its default value. Together with the next line, the entry
            ' is offered for either solute phase.
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "none"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 5
            oneDEF.Description = "X Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' X component: enabled for ONE_DIMENSION_H and not for ONE_DIMENSION_V. The Y
            ' component below is the reverse.
            oneDEF.Variable_Viewed = "vx"
            oneDEF.One_DX = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAsAxisymmetric = True
            ' When the model is axisymmetric, a selected "vx" is swapped for "vrad", which is the
            ' entry allowed on that geometry.
            oneDEF.CreateAsAxiVar = "vrad"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 6
            oneDEF.Description = "Y Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' Not marked Axisymmetric, so it is refused on an axisymmetric model. It is instead
            ' converted to "vz" through CreateAsAxiVar.
            oneDEF.Variable_Viewed = "vy"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAs3D = True ' ie vx-vy - vz ==> xyz        single variabe to Vector
            ' In 3D the vertical component is "vz", so "vy" maps there. In an axisymmetric model
            ' it also maps to "vz".
            oneDEF.CreateAs3DVar = "vz"
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "vz"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 7
            oneDEF.Description = "Z Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' Enabled only for axisymmetric and 3D systems. When a 2D model is made from an
            ' axisymmetric one, it maps back to "vy".
            oneDEF.Variable_Viewed = "vz"
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAs2DFromAxi = True   'vx-vrad-vz ==>xz       
            oneDEF.CreateAs2DFromAxiVar = "vy"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 8
            oneDEF.Description = "R Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' The radial component is allowed only on axisymmetric systems, and it has no
            ' conversion flags of its own.
            oneDEF.Variable_Viewed = "vrad"
            oneDEF.Axisymmetric = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            ' Index 54 is listed here, between 8 and 9, so list order and index order differ.
            ' Nothing in this entry marks it as requiring advection.
            oneDEF.Variable_Index = 54
            oneDEF.Description = "Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "vavg"
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True

            oneDEF.UnitType = "velocity"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 9
            oneDEF.Description = "XY Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' A comma-joined pair for vector plots only: it sets Vector, with no Contour or Table
            ' flag. The key "vx,vy" is matched as one whole string.
            oneDEF.Variable_Viewed = "vx,vy"
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            ' Converting to axisymmetric maps the whole pair to the radial/vertical pair, which
            ' must itself exist as an entry ("vrad,vz" below).
            oneDEF.CreateAsAxiVar = "vrad,vz"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 10
            oneDEF.Description = "RZ Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' The target of the pair conversions above. Only Axisymmetric is set, so
            ' IsValid_ForSystem refuses it on every other listed geometry.
            oneDEF.Variable_Viewed = "vrad,vz"
            oneDEF.Axisymmetric = True
            oneDEF.Vector = True
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 11
            oneDEF.Description = "XZ Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            ' Only Three_D is set, so this pair is offered only in 3D, alongside "vy,vz".
            oneDEF.Variable_Viewed = "vx,vz"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "vrad,vz"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "velocity"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 12
            oneDEF.Description = "YZ Average Linear Velocity"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "vy,vz"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.UnitType = "velocity"
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "vrad,vz"
            oneDEF.AdvectionRequired = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)
            '------------------------------------- X Y Z DISPERSION Diffusion Flux---------------------------------------
            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 13
            oneDEF.Description = "X Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Mixed case is kept in Variable_Viewed, while the key is "dispxflux". Lookups with
            ' any casing find it.
            oneDEF.Variable_Viewed = "DispxFlux"
            oneDEF.One_DX = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True

            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAsAxisymmetric = True
            ' The value is "DisprFlux" in its stored case. A caller passing it back in finds
            ' "disprflux" through the lowercasing.
            oneDEF.CreateAsAxiVar = "DisprFlux"
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 14
            oneDEF.Description = "Y Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Like "vy", this Y component is not Axisymmetric and converts to the Z component for
            ' both 3D and axisymmetric models.
            oneDEF.Variable_Viewed = "DispyFlux"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAs3D = True
            oneDEF.CreateAs3DVar = "DispzFlux"
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "DispzFlux"
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 15
            oneDEF.Description = "Z Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "DispzFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 16
            oneDEF.Description = "R Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "DisprFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 17
            oneDEF.Description = "XY Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            ' This pair leaves DispersionRequired False, unlike its single components and the
            ' other dispersion pairs, so GetVariableDispersionRequired("DispxFlux,DispyFlux")
            ' returns False.
            oneDEF.Variable_Viewed = "DispxFlux,DispyFlux"
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            ' All three Cartesian dispersion pairs collapse to the same radial/vertical pair when
            ' converted to axisymmetric.
            oneDEF.CreateAsAxiVar = "DisprFlux,DispzFlux"
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 18
            oneDEF.Description = "RZ Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "DisprFlux,DispzFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Vector = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 19
            oneDEF.Description = "XZ Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "DispxFlux,DispzFlux"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "DisprFlux,DispzFlux"
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 20
            oneDEF.Description = "YZ Dispersion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "DispyFlux,DispzFlux"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "DisprFlux,DispzFlux"
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            '------------------------------------- X Y Z ADVECTION Diffusion Flux---------------------------------------
            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 21
            oneDEF.Description = "X Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            ' The advection group repeats the dispersion layout: X, Y, Z and R components, then
            ' four comma-joined pairs, each with AdvectionRequired instead of DispersionRequired.
            oneDEF.Variable_Viewed = "AdvxFlux"
            oneDEF.One_DX = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "AdvrFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 22
            oneDEF.Description = "Y Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            ' The Y component maps to "AdvzFlux" for both 3D and axisymmetric models.
            oneDEF.Variable_Viewed = "AdvyFlux"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAs3D = True
            oneDEF.CreateAs3DVar = "AdvzFlux"
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "AdvzFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 23
            oneDEF.Description = "Z Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "AdvzFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 24
            oneDEF.Description = "R Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Radial component: axisymmetric only, and the target of the "AdvxFlux" conversion.
            oneDEF.Variable_Viewed = "AdvrFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 25
            oneDEF.Description = "XY Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Unlike the other advection pairs, this one leaves AdvectionRequired False.
            oneDEF.Variable_Viewed = "AdvxFlux,AdvyFlux"
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "AdvrFlux,AdvzFlux"
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 26
            oneDEF.Description = "RZ Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "AdvrFlux,AdvzFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Vector = True
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 27
            oneDEF.Description = "XZ Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "AdvxFlux,AdvzFlux"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "AdvrFlux,AdvzFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 28
            oneDEF.Description = "YZ Advection Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "AdvyFlux,AdvzFlux"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "AdvrFlux,AdvzFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)


            '------------------------------------- X Y Z Combined  Diffusion Flux---------------------------------------
            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 29
            oneDEF.Description = "X Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Combined flux sets both AdvectionRequired and DispersionRequired, so callers
            ' checking either process flag find it on the single components.
            oneDEF.Variable_Viewed = "CombxFlux"
            oneDEF.One_DX = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "CombrFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 30
            oneDEF.Description = "Y Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Same Y-to-Z mapping as the velocity, dispersion and advection Y components.
            oneDEF.Variable_Viewed = "CombyFlux"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.CreateAs3D = True
            oneDEF.CreateAs3DVar = "CombzFlux"
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "CombzFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 31
            oneDEF.Description = "Z Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "CombzFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 32
            oneDEF.Description = "R Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "CombrFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 33
            oneDEF.Description = "XY Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Vector-only pair, with both process flags set.
            oneDEF.Variable_Viewed = "CombxFlux,CombyFlux"
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "CombrFlux,CombzFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 34
            oneDEF.Description = "RZ Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "CombrFlux,CombzFlux"
            oneDEF.Axisymmetric = True
            oneDEF.Vector = True
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 35
            oneDEF.Description = "XZ Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            ' This pair sets neither process flag, unlike "CombyFlux,CombzFlux", so both
            ' requirement getters return False for it.
            oneDEF.Variable_Viewed = "CombxFlux,CombzFlux"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "CombrFlux,CombzFlux"
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 36
            oneDEF.Description = "YZ Combined Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "CombyFlux,CombzFlux"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.CreateAsAxisymmetric = True
            oneDEF.CreateAsAxiVar = "CombrFlux,CombzFlux"
            oneDEF.AdvectionRequired = True
            oneDEF.DispersionRequired = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)
            '---------------------------------------------------------------------------------------------
            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 37
            oneDEF.Description = "Area"
            oneDEF.Category = "Geometry"
            ' Area is Report/History only, with AreaVolume and AreaVolumeONLY both set. Trace: a
            ' REPORT request with plot type Volume_Area returns True, and the same request with
            ' any other plot type returns False.
            oneDEF.Variable_Viewed = "Area"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "area"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 38
            oneDEF.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceAreaAbove", Nothing, Nothing, Nothing, Nothing, Nothing)
            oneDEF.Category = "Geometry"
            ' The key includes spaces and parentheses: "extrusion sa (layer above)". Callers must
            ' pass the same text, though case is ignored.
            oneDEF.Variable_Viewed = "Extrusion SA (layer above)"
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.UnitType = "area"
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 39
            ' Uses a different resource key from the entry above, so the two descriptions are
            ' translated separately.
            oneDEF.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceArea", Nothing, Nothing, Nothing, Nothing, Nothing)
            oneDEF.Category = "Geometry"
            ' IsGaseousSolute is left at its default False here, so with IsAqueousSolute at its
            ' default True, only models with an aqueous solute are offered this entry, unlike the
            ' "layer above" entry.
            oneDEF.Variable_Viewed = "Extrusion SA (layer below)"
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.UnitType = "area"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 40
            oneDEF.Description = "Sidewall Surface Area"
            oneDEF.Category = "Geometry"
            ' UnitType is not set, so GetVariableUnitType returns "" for this area entry.
            oneDEF.Variable_Viewed = "Sidewall Surface Area"
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 41
            oneDEF.Description = "Bounding Surface Area"
            oneDEF.Category = "Geometry"
            oneDEF.Variable_Viewed = "Bounding Surface Area"
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "area"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 42
            oneDEF.Description = "Volume"
            oneDEF.Category = "Volume-Mass"
            ' Allowed on every listed geometry, but only inside an area or volume box, because
            ' AreaVolumeONLY is set.
            oneDEF.Variable_Viewed = "Volume"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "Volume"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 43
            oneDEF.Description = "Volume Water"
            oneDEF.Category = "Volume-Mass"
            oneDEF.Variable_Viewed = "Volume Water"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "Volume"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 44
            oneDEF.Description = "Mass C"
            oneDEF.Category = "Volume-Mass"
            ' AreaVolume without AreaVolumeONLY, so per the trace in IsValid_ForPlotTypeIndex this
            ' mass appears in both plain and Volume_Area reports and histories.
            oneDEF.Variable_Viewed = "Mass C"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.UnitType = "mass"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 45
            oneDEF.Description = "Adsorption"
            oneDEF.Category = "Contaminant Transport"
            ' The only entry that sets AdsorptionRequired.
            oneDEF.Variable_Viewed = "Sorb"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AdsorptionRequired = True
            oneDEF.UnitType = "Adsorption"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            '======================================================================================================
            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 46
            oneDEF.Description = "Decay"
            oneDEF.Category = "Contaminant Transport"
            ' Reported as a rate: UnitType "inversetime". DecayRequired is read by
            ' GetVariableDecayRequired.
            oneDEF.Variable_Viewed = "Decay"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.DecayRequired = True
            oneDEF.UnitType = "inversetime"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 47
            oneDEF.Description = "Initial Mass"
            oneDEF.Category = "Volume-Mass"
            ' The initial counterpart of "Mass C", with IsInitial set so GetVariableIsInitial
            ' reports True for "mass0".
            oneDEF.Variable_Viewed = "Mass0"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.UnitType = "mass"
            oneDEF.IsInitial = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 48
            oneDEF.Description = "Mass Difference"
            oneDEF.Category = "Volume-Mass"
            oneDEF.Variable_Viewed = "Massdiff"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.UnitType = "mass"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)
            ''*************************************************************************************************
            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 56
            oneDEF.Description = "MeshSpacing"
            oneDEF.Category = "Geometry"
            ' Already lowercase, so the key equals the stored name. Both phase flags are set, so
            ' it is offered for any solute phase.
            oneDEF.Variable_Viewed = "meshspacing"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "length"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 57
            oneDEF.Description = "Peclet Number"
            oneDEF.Category = "Contaminant Transport"
            ' Threshold is set, but UnitType is not, so the unit getter returns "" for "pe".
            oneDEF.Variable_Viewed = "Pe"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 58
            oneDEF.Description = "x-Dispersion/Diffusion"
            oneDEF.Category = "Contaminant Transport"
            ' The dispersion/diffusion component entries follow the same per-axis pattern as the
            ' velocities: X is ONE_DIMENSION_H only, Y is ONE_DIMENSION_V only, Z is
            ' axisymmetric/3D and R is axisymmetric only. None of them carries conversion
            ' mappings.
            oneDEF.Variable_Viewed = "DDx"
            oneDEF.One_DX = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 59
            oneDEF.Description = "y-Dispersion/Diffusion"
            oneDEF.Category = "Contaminant Transport"
            oneDEF.Variable_Viewed = "DDy"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 60
            oneDEF.Description = "z-Dispersion/Diffusion"
            oneDEF.Category = "Contaminant Transport"
            oneDEF.Variable_Viewed = "DDz"
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)


            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 61
            oneDEF.Description = "Courant number"
            oneDEF.Category = "Contaminant Transport"
            ' Unlike the per-axis entries around it, this one carries both phase flags, so
            ' gas-only models are offered it too.
            oneDEF.Variable_Viewed = "Cr"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 62
            oneDEF.Description = "r-Dispersion/Diffusion"
            oneDEF.Category = "Contaminant Transport"
            ' Index 63 is not used, so this entry is followed directly by 64.
            oneDEF.Variable_Viewed = "DDr"
            oneDEF.Axisymmetric = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 64
            ' Another translated description, resolved once when the catalogue is built, like the
            ' extrusion entries.
            oneDEF.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaAbove", Nothing, Nothing, Nothing, Nothing, Nothing)
            oneDEF.Category = "Geometry"
            oneDEF.Variable_Viewed = "XY Plane SA (layer above)"
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "area"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 65
            oneDEF.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaBelow", Nothing, Nothing, Nothing, Nothing, Nothing)
            oneDEF.Category = "Geometry"
            ' The key is the literal "xy plane sa (layer below)". Unlike the extrusion "layer
            ' below" entry, this one sets the gaseous flag.
            oneDEF.Variable_Viewed = "XY Plane SA (layer below)"
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.AreaVolumeONLY = True
            oneDEF.UnitType = "area"
            oneDEF.IsAqueousSolute = True
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

        End Sub

        'Add Gaseous variables with names identical to those in the aqueous variable list as appropriate variables do not exist so should add new variables
        Protected Shared Sub GenerateVariablesForGaseousSolute()
            ' Must run after the aqueous generator and only once. Every name here must differ,
            ' ignoring case, from every aqueous name, or the dictionary Add throws and the shared
            ' constructor fails.
            Dim oneDEF As OneChemFluxVariable = New OneChemFluxVariable

            ' The prefix gives the keys "cg", "cg0" and "cgdiff", which differ from the aqueous
            ' "c", "c0" and "cdiff".
            Dim tr_Conc_Gas As String = "Cg"

            oneDEF.Variable_Index = 100
            oneDEF.Description = "Gas Concentration"
            oneDEF.Category = "Concentration"
            oneDEF.Variable_Viewed = tr_Conc_Gas
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            oneDEF.UnitType = "Concentration"
            ' Required because IsAqueousSolute defaults to True. Without this line the entry would
            ' also be offered to aqueous-only models.
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 101
            oneDEF.Description = "Initial Gas Concentration"
            oneDEF.Category = "Concentration"
            ' Builds "Cg0", with key "cg0", from the shared prefix, so changing the prefix renames
            ' all three concentration entries together.
            oneDEF.Variable_Viewed = tr_Conc_Gas & "0"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.UnitType = "Concentration"
            oneDEF.IsInitial = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 102
            ' Shares this description with aqueous index 3. That causes no clash, because only
            ' Variable_Viewed is used as a key.
            oneDEF.Description = "Concentration Difference"
            oneDEF.Category = "Concentration"
            oneDEF.Variable_Viewed = tr_Conc_Gas & "diff"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "Concentration"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 103
            oneDEF.Description = "X Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Marked Axisymmetric but without CreateAsAxiVar. For this name,
            ' GetVariableCreateAsAxiVar returns "", not a radial name.
            oneDEF.Variable_Viewed = "gasDiffFluxX"
            oneDEF.One_DX = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            ' Sets IsGasDiffusionRequired rather than DispersionRequired, so the aqueous
            ' requirement getters return False for the gas flux entries.
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 104
            oneDEF.Description = "Y Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "gasDiffFluxY"
            ' Same per-axis pattern as the aqueous fluxes, but with no 3D or axisymmetric
            ' conversion mappings.
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 105
            oneDEF.Description = "Z Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "gasDiffFluxZ"
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 106
            oneDEF.Description = "R Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "gasDiffFluxR"
            oneDEF.Axisymmetric = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.History = True
            oneDEF.RESOLVE = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            oneDEF.Fehm = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 107
            oneDEF.Description = "XY Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            ' Gas vector pairs carry no conversion mappings, so converting a model's geometry
            ' cannot redirect them to the "gasDiffFluxR,gasDiffFluxZ" pair.
            oneDEF.Variable_Viewed = "gasDiffFluxX,gasDiffFluxY"
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 108
            oneDEF.Description = "RZ Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "gasDiffFluxR,gasDiffFluxZ"
            oneDEF.Axisymmetric = True
            oneDEF.Vector = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 109
            oneDEF.Description = "XZ Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "gasDiffFluxX,gasDiffFluxZ"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 110
            oneDEF.Description = "YZ Gas Diffusion Flux"
            oneDEF.Category = "Contaminant Flow"
            oneDEF.Variable_Viewed = "gasDiffFluxY,gasDiffFluxZ"
            oneDEF.Three_D = True
            oneDEF.Vector = True
            oneDEF.IsGasDiffusionRequired = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "fluxperarea"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 111
            oneDEF.Description = "Gas Mass C"
            oneDEF.Category = "Volume-Mass"
            ' The gaseous counterpart of "Mass C", with the same report rule: shown both inside
            ' and outside an area or volume box.
            oneDEF.Variable_Viewed = "Gas Mass C"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Axisymmetric = True
            oneDEF.Three_D = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.AreaVolume = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            oneDEF.UnitType = "mass"
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)


            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 112
            oneDEF.Description = "Gas Diffusion Coefficient"
            oneDEF.Category = "Contaminant Flow"
            ' Axisymmetric is not set, so this coefficient is refused on axisymmetric models even
            ' though it is allowed on every other listed geometry.
            oneDEF.Variable_Viewed = "gasDe"
            oneDEF.One_DX = True
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 113
            oneDEF.Description = "Effective Porosity"
            oneDEF.Category = "Volume-Mass"
            ' One_DY is set but One_DX is not, so it is offered on ONE_DIMENSION_V and refused on
            ' ONE_DIMENSION_H.
            oneDEF.Variable_Viewed = "gasne"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

            oneDEF = New OneChemFluxVariable
            oneDEF.Variable_Index = 114
            oneDEF.Description = "Gas Decay"
            oneDEF.Category = "Contaminant Transport"
            ' The flags match "gasne": not Axisymmetric and not One_DX. No process-requirement
            ' flag is set.
            oneDEF.Variable_Viewed = "gasRC"
            oneDEF.One_DY = True
            oneDEF.Two_D = True
            oneDEF.Plan = True
            oneDEF.Three_D = True
            oneDEF.Contour = True
            oneDEF.Elevation = True
            oneDEF.Surface = True
            oneDEF.AcuMesh = True
            oneDEF.Table = True
            oneDEF.Transfer = True
            oneDEF.Report = True
            oneDEF.History = True
            oneDEF.Threshold = True
            oneDEF.IsAqueousSolute = False
            oneDEF.IsGaseousSolute = True
            _ChemVariableList.Add(oneDEF)
            _ChemVarDictionary.Add(oneDEF.Variable_Viewed.ToLower(), oneDEF)

        End Sub ' <-End GenerateVariablesForGaseousSolute sub. 

    End Class

End Namespace
