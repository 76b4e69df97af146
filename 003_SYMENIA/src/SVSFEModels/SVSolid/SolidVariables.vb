' Builds one shared catalogue of the solid-mechanics output variables a model can display, and
' answers which of them suit a given model and plot request. The shared constructor fills two
' views of the same entries: an ArrayList in registration order, and a dictionary keyed by the
' lower-cased Variable_Viewed name. It fills them by calling each GenerateVariables_ routine in a
' fixed order, and every lookup method reads one of those two collections. The nested
' OneSVSolidVariable carries one entry's flags and decides, through IsValid_ForPlotTypeIndex and
' the model checks it chains to, whether the entry may be offered for a system type, coupling
' state and plot kind. A separate set of small name maps converts between front-end primary
' variable names and solver names, with helpers that swap x/y names in 2D and append m to
' coordinates under large strain.
Imports SYMENIA.SVSFEModels.SVSolid

Namespace SVSFEModels.SVSolid
''' <summary>
''' Every member that holds data is Shared, so all callers and all instances see one catalogue. The
''' shared constructor builds it before any shared member is first used, and no method in this class
''' removes entries afterwards.
''' </summary>
Public Class SolidVariables

    ''' <summary>
    ''' One catalogue entry, made of identity fields, dimension flags, plot-kind flags,
    ''' model-requirement flags and solver flags. The generator routines build each entry field by
    ''' field, and any flag a routine leaves alone keeps the constructor default, which is False for
    ''' every Boolean except SVCore.
    ''' </summary>
    Public Class OneSVSolidVariable
        ''' <summary>
        ''' Display sort position. It is not unique: u and u0 share 10, and w, w0 and totd share 13.
        ''' foslocal, save and saveeff share 71, and Initial Mesh, su and Yu share 1. Entries whose
        ''' generator never assigns it, such as thet and the direction-cosine entries, keep -1.
        ''' </summary>
        Public ViewOrder As Integer
        ''' <summary>
        ''' Numeric id searched by GetOneVariable(Integer), which returns the first list entry that
        ''' matches. Entries that never assign it keep the Integer default of 0, so a search for 0
        ''' returns thet, the first such entry registered.
        ''' </summary>
        Public Variable_Index As Integer

        Public Category As String
        Public Description As String
        ''' <summary>
        ''' Name shown for the entry and, lower-cased, its registry key. It may be a single symbol
        ''' (sx), a comma pair used for vectors and mesh views (u,v), or a whole expression
        ''' (vr-vr0). Each lower-cased value must be distinct, or the dictionary Add in the
        ''' generators throws.
        ''' </summary>
        Public Variable_Viewed As String

        ''' <summary>
        ''' Read only by IsValid_ForSystem, and only for ONE_DIMENSION_V. The horizontal 1D and
        ''' PLAN_2D system types reject every entry whatever this flag holds.
        ''' </summary>
        Public One_DY As Boolean 'true if it is applicable for 1D (hydrostatic or ko) or 1D [vertical], false otherwise - added 6/14/06
        ''' <summary>
        ''' Read only for TWO_DIMMENSION. Three_D, below, is read only for THREE_DIMMENSION.
        ''' </summary>
        Public Two_D As Boolean 'true if it is applicable for 2D, false otherwise - added 7/10/06
        Public Three_D As Boolean 'true if it is applicable for 3D, false otherwise - added 7/10/06

        ''' <summary>
        ''' IsValid_ForPlotTypeIndex returns these five flags unchanged for the matching PLOT_INDEX
        ''' once the model checks pass. Grid answers GRID_MESH.
        ''' </summary>
        Public Contour As Boolean
        Public Elevation As Boolean
        Public Vector As Boolean
        Public Surface As Boolean
        Public Grid As Boolean

        ''' <summary>
        ''' AcuMesh, Table and Transfer can only reject their file indexes. When one is True,
        ''' control falls through to the final True. Transfer also gates SVHEAT_VWC, PRIMARY_IC and
        ''' SVFLUX_HEADFILE. Report and History gate REPORT and HISTORY before the Yu and
        ''' area/volume rules apply.
        ''' </summary>
        Public AcuMesh As Boolean
        Public Table As Boolean
        Public Transfer As Boolean
        Public Report As Boolean
        Public History As Boolean
        ''' <summary>
        ''' Marks entries that describe the starting state. GetVariableIsInitial reads it, and none
        ''' of the validity checks do.
        ''' </summary>
        Public InitialVar As Boolean
        ''' <summary>
        ''' For REPORT and HISTORY with plot type Volume_Area, this flag alone decides the result.
        ''' No generator here sets it, so every registered entry is refused for that plot type.
        ''' </summary>
        Public AreaVolume As Boolean
        ''' <summary>
        ''' When True, the entry is refused for every REPORT or HISTORY plot type other than
        ''' Volume_Area. No generator here sets it, so it stays False for all entries.
        ''' </summary>
        Public AreaVolumeONLY As Boolean
        ''' <summary>
        ''' Free-text unit category returned by GetVariableUnitType. The generators use Length,
        ''' stress, percent and none with mixed capitalisation, so compare these values with that in
        ''' mind.
        ''' </summary>
        Public UnitType As String


        'some info for provoty  variables
        Public CreateAs3D As Boolean
        ''' <summary>
        ''' Name of the companion entry paired with this one when CreateAs3D is set: v pairs with w,
        ''' sy with sz, syeff with szeff and Ym with Zm. It is read through
        ''' GetVariableCreateAs3DVar.
        ''' </summary>
        Public CreateAs3DVar As String
        ''' <summary>
        ''' When True, the entry passes IsValid_ForModelSettings only if the model reports SVFlux
        ''' coupling. Only ue0, m2s, m1w, b1w, b2w and su set it.
        ''' </summary>
        Public SVFluxNeeded As Boolean
        ''' <summary>
        ''' Only ue0 and ue set this. IsValid_ue lets them through only when the model has saturated
        ''' consolidation or Skempton parameters.
        ''' </summary>
        Public ueNeeded As Boolean 'true if ue is needed to compute this var. false otherwise.

        ''' <summary>
        ''' Set only on Initial Mesh and Deformed Mesh. GetVariableMesh3D reads it, and none of the
        ''' validity checks do.
        ''' </summary>
        Public Mesh3D As Boolean 'true if it is applicable for Deformed Mesh 3D, false otherwise 

        'Solver indicators (FlexPDE, SVCore, Fehm)
        Public FlexPDE As Boolean
        ''' <summary>
        ''' SVCore defaults to True, while FlexPDE and Fehm default to False. No generator here
        ''' changes any of the three, and no method in this class reads them.
        ''' </summary>
        Public SVCore As Boolean
        Public Fehm As Boolean

        ''' <summary>
        ''' Set only on Yu, and no method in this class reads it.
        ''' </summary>
        Public NoSolverCalculationRequired As Boolean

        ''' <summary>
        ''' Assigns every field, so a generator only has to set what differs. With these defaults an
        ''' entry is refused for every plot index, because all plot flags are False. It is also
        ''' refused for the vertical 1D, 2D and 3D system types until a dimension flag is set.
        ''' </summary>
        Public Sub New()
            ViewOrder = -1  'default solid variable order.

            Category = ""
            Description = ""
            Variable_Viewed = ""

            One_DY = False
            Two_D = False
            Three_D = False

            Contour = False
            Elevation = False
            Vector = False
            Surface = False
            Grid = False

            AcuMesh = False
            Table = False
            Transfer = False
            Report = False
            History = False
            InitialVar = False
            AreaVolume = False
            AreaVolumeONLY = False
            UnitType = ""

            CreateAs3D = False
            CreateAs3DVar = ""
            SVFluxNeeded = False
            ueNeeded = False
            Mesh3D = False

            FlexPDE = False
            SVCore = True
            Fehm = False
            NoSolverCalculationRequired = False
        End Sub

        ''' <summary>
        ''' Runs four checks in a fixed order and returns False at the first one that rejects:
        ''' system type, transient state, SVFlux coupling, then excess pore pressure support. All of
        ''' them read the model source passed in, and none of them change the entry. Example: ue on
        ''' a 2D model with neither saturated consolidation nor Skempton parameters passes the first
        ''' three checks and fails IsValid_ue.
        ''' </summary>
        Public Function IsValid_ForModelSettings(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean

            If IsValid_ForSystem(svDataSource.SystemType) = False Then Return False
            If Me.IsValid_ForTransient(svDataSource.TransientProblem) = False Then Return False
            If Me.IsValid_ForSVFluxCoupling(svDataSource.HasSVFlux()) = False Then Return False


            If Me.IsValid_ue(svDataSource) = False Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Maps each system type to the dimension flag it requires. The vertical 1D type reads
        ''' One_DY, horizontal 1D and PLAN_2D reject every entry outright, and 2D and 3D read Two_D
        ''' and Three_D. A system type that matches no Case falls through to Return True. Example:
        ''' sxy has Two_D and Three_D but not One_DY, so it passes for 2D and 3D and fails for
        ''' ONE_DIMENSION_V.
        ''' </summary>
        Private Function IsValid_ForSystem(ByVal theSystem As SYMENIA.SVSFEModels.GeneralDEF.SYSTEM_TYPE) As Boolean
            Select Case theSystem
                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V
                    If Me.One_DY = False Then Return False

                Case GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H
                    ' No entry can be offered for a horizontal 1D model, whatever its flags.
                    Return False

                Case GeneralDEF.SYSTEM_TYPE.PLAN_2D
                    Return False

                Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                    If Me.Three_D = False Then Return False

                Case GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION
                    If Me.Two_D = False Then Return False
            End Select

            Return True

        End Function

        Private Function IsValid_ForTransient(ByVal blnTransient As Boolean) As Boolean
            Dim blnValid As Boolean = True

            Return blnValid
        End Function

        ''' <summary>
        ''' With SVFlux coupling every entry passes. Without it the result is Not SVFluxNeeded, so
        ''' m2s fails while E passes.
        ''' </summary>
        Private Function IsValid_ForSVFluxCoupling(ByVal blnSVFlux As Boolean) As Boolean
            Dim blnIsValid As Boolean

            If blnSVFlux = True Then
                blnIsValid = True
            Else
                blnIsValid = Not Me.SVFluxNeeded
            End If

            Return blnIsValid
        End Function

        ''' <summary>
        ''' OrElse skips HasSkemptonParameters when HasSaturatedConsolidation is already True. With
        ''' neither feature present, only entries whose ueNeeded is False pass, so ue and ue0 are
        ''' refused and every other entry is accepted.
        ''' </summary>
        Private Function IsValid_ue(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim blnIsValid As Boolean

            If svDataSource.HasSaturatedConsolidation() = True OrElse svDataSource.HasSkemptonParameters() = True Then
                blnIsValid = True
            Else
                blnIsValid = Not Me.ueNeeded
            End If

            Return blnIsValid
        End Function

        ''' <summary>
        ''' The model checks run first, so an entry that does not fit the model is refused for every
        ''' plot index. The contour, elevation, vector, surface and grid cases return their flag
        ''' directly. REPORT and HISTORY add the Yu and area/volume rules. The file cases fall
        ''' through to True when their flag is set, and any other index returns False. thePlotType
        ''' affects only the REPORT and HISTORY branches.
        ''' </summary>
        Public Function IsValid_ForPlotTypeIndex(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTypeIndex As GeneralDEF.PLOT_INDEX, ByVal thePlotType As GeneralDEF.PLOT_TYPES) As Boolean
            If Me.IsValid_ForModelSettings(svDataSource) = False Then
                Return False
            End If

            Select Case theTypeIndex
                Case GeneralDEF.PLOT_INDEX.CONTOUR
                    Return Me.Contour
                Case GeneralDEF.PLOT_INDEX.ELEVATION
                    Return Me.Elevation
                Case GeneralDEF.PLOT_INDEX.VECTOR
                    Return Me.Vector
                Case GeneralDEF.PLOT_INDEX.SURFACE
                    Return Me.Surface
                Case GeneralDEF.PLOT_INDEX.GRID_MESH
                    Return Me.Grid
                Case SYMENIA.SVSFEModels.GeneralDEF.PLOT_INDEX.REPORT
                    If Me.Report = False Then Return False
                    ' Yu, compared case-insensitively, is allowed only for AtGroundSurface, and
                    ' any other plot type refuses it before the area/volume test. Example: Yu on a
                    ' ONE_DIMENSION_V model with AtGroundSurface reaches the Else and returns Not
                    ' AreaVolumeONLY, which is True.
                    If Me.Variable_Viewed.ToLower() = "yu" Then
                        If thePlotType <> GeneralDEF.PLOT_TYPES.AtGroundSurface Then Return False
                    End If

                    ' Volume_Area needs AreaVolume, and every other plot type passes unless
                    ' AreaVolumeONLY is set. With the flags generated here, Volume_Area refuses
                    ' every entry. Any other plot type accepts an entry whose Report flag is set,
                    ' as long as it passes the Yu rule.
                    If thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then
                        Return Me.AreaVolume
                    Else
                        Return Not Me.AreaVolumeONLY
                    End If

                Case SYMENIA.SVSFEModels.GeneralDEF.PLOT_INDEX.HISTORY
                    If Me.History = False Then Return False
                    ' Repeats the REPORT rules line for line, so a change made in one branch does
                    ' not reach the other.
                    If Me.Variable_Viewed.ToLower() = "yu" Then
                        If thePlotType <> GeneralDEF.PLOT_TYPES.AtGroundSurface Then Return False
                    End If

                    If thePlotType = GeneralDEF.PLOT_TYPES.Volume_Area Then
                        Return Me.AreaVolume
                    Else
                        Return Not Me.AreaVolumeONLY
                    End If

                ' The file cases only reject. An entry whose flag is set leaves the Select and
                ' reaches the final Return True.
                Case GeneralDEF.PLOT_INDEX.ACUMESH_FILE
                    If Me.AcuMesh = False Then Return False
                Case GeneralDEF.PLOT_INDEX.TABLE_FILE
                    If Me.Table = False Then Return False
                ' All four indexes share the Transfer flag, so an entry offered for transfer files
                ' is offered for the other three as well.
                Case GeneralDEF.PLOT_INDEX.TRANSFER_FILE, GeneralDEF.PLOT_INDEX.SVHEAT_VWC, GeneralDEF.PLOT_INDEX.PRIMARY_IC, GeneralDEF.PLOT_INDEX.SVFLUX_HEADFILE
                    If Me.Transfer = False Then Return False

                ' Any index without its own Case is refused for every entry.
                Case Else
                    Return False
            End Select

            Return True
        End Function
    End Class

    ''' <summary>
    ''' Every entry in registration order. GetOneVariable(Integer) and GetPlotVarDictionary walk it
    ''' in this order. It holds the same objects as _SolidVarDictionary, so a change to an entry's
    ''' fields is seen through both.
    ''' </summary>
    Private Shared _SolidVariableList As ArrayList = New ArrayList()
    ''' <summary>
    ''' Keyed by lower-cased Variable_Viewed. Callers may pass any case, because every lookup here
    ''' lower-cases its argument first. A duplicate key makes Add throw while the shared constructor
    ''' runs.
    ''' </summary>
    Private Shared _SolidVarDictionary As Generic.Dictionary(Of String, OneSVSolidVariable) = New Generic.Dictionary(Of String, OneSVSolidVariable)

    ''' <summary>
    ''' Creating an instance adds no state, because all data lives in Shared fields.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns the shared ArrayList itself rather than a copy. Adding or removing items through it
    ''' changes the catalogue for every caller and puts it out of step with _SolidVarDictionary.
    ''' </summary>
    Public Shared ReadOnly Property VariableList() As ArrayList
        Get
            Return _SolidVariableList
        End Get
    End Property

    ''' <summary>
    ''' Returns the shared dictionary itself. Its keys are lower-case, so look entries up with
    ''' ToLower() as the methods here do.
    ''' </summary>
    Public Shared Function GetVarDictionary() As Generic.Dictionary(Of String, OneSVSolidVariable)
        Return _SolidVarDictionary
    End Function

    ''' <summary>
    ''' Builds a new dictionary on each call. It holds the entries that pass
    ''' IsValid_ForPlotTypeIndex for this model, index and plot type, added in list order and keyed
    ''' by lower-cased name. Example: a 2D model with CONTOUR yields u, v, totd and sx, among
    ''' others. It leaves out w, which is 3D only, and thet, which has no Contour flag.
    ''' </summary>
    Public Shared Function GetPlotVarDictionary(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theTypeIndex As GeneralDEF.PLOT_INDEX, ByVal thePlotType As GeneralDEF.PLOT_TYPES) As Generic.Dictionary(Of String, OneSVSolidVariable)
        ' Assigning to the function name sets the return value. The loop fills that same
        ' dictionary, and End Function returns it.
        GetPlotVarDictionary = New Generic.Dictionary(Of String, OneSVSolidVariable)

        Dim oneVar As OneSVSolidVariable
        For intCount As Integer = 0 To SolidVariables.VariableList.Count - 1
            oneVar = CType(SolidVariables.VariableList.Item(intCount), OneSVSolidVariable)
            If oneVar.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then
                ' These keys cannot collide, because the catalogue keys are already unique under
                ' the same lower-casing.
                GetPlotVarDictionary.Add(oneVar.Variable_Viewed.ToLower(), oneVar)
            End If
        Next
    End Function

    ''' <summary>
    ''' Name lookup that ignores case, because the argument is lower-cased to match the stored keys;
    ''' "Deformed Mesh" finds the key deformed mesh. It returns Nothing for an unregistered name,
    ''' and a Nothing argument throws on ToLower() before the lookup happens.
    ''' </summary>
    Public Shared Function GetOneVariable(ByVal strVariableViewed As String) As OneSVSolidVariable

        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower())
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Linear search of the list in registration order. The first entry with a matching
    ''' Variable_Index wins, and Nothing is returned when none match. Unlike the name lookup, its
    ''' cost grows with the size of the catalogue.
    ''' </summary>
    Public Shared Function GetOneVariable(ByVal intVariableID As Integer) As OneSVSolidVariable
        Dim oneVar As OneSVSolidVariable
        For intCount As Integer = 0 To SolidVariables.VariableList.Count - 1
            oneVar = CType(SolidVariables.VariableList.Item(intCount), OneSVSolidVariable)
            If oneVar.Variable_Index = intVariableID Then
                Return oneVar
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the named entry's Description, or an empty string when the name is not registered.
    ''' </summary>
    Public Shared Function GetVariableDescription(ByVal strVariableViewed As String, ByVal System As GeneralDEF.SYSTEM_TYPE) As String
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Dim aVar As OneSVSolidVariable

            aVar = _SolidVarDictionary.Item(strVariableViewed.ToLower())
            If (Not IsNothing(aVar)) Then
                Return aVar.Description
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as GetVariableDescription, but returns Category. For the same name it gives the
    ''' same result as the one-argument overload below.
    ''' </summary>
    Public Shared Function GetVariableCategory(ByVal strVariableViewed As String, ByVal System As GeneralDEF.SYSTEM_TYPE) As String
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Dim aVar As OneSVSolidVariable

            aVar = _SolidVarDictionary.Item(strVariableViewed.ToLower())
            If (Not IsNothing(aVar)) Then
                Return aVar.Category
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns an empty string, not Nothing, for an unregistered name.
    ''' </summary>
    Public Shared Function GetVariableUnitType(ByVal strVariableViewed As String) As String
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower()).UnitType
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same result as the two-argument GetVariableCategory, without the system type argument.
    ''' </summary>
    Public Shared Function GetVariableCategory(ByVal strVariableViewed As String) As String
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower()).Category
        End If
        Return ""
    End Function


    'provinity variables
    Public Shared Function GetVariableCreateAs3D(ByVal strVariableViewed As String) As Boolean
        ' Returns False for an unregistered name. Only v0, v, sy0, sy, ey0, ey, syeff0, syeff and
        ' Ym return True.
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower()).CreateAs3D
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike the other getters, this returns an unregistered name unchanged. A registered entry
    ''' that never set CreateAs3DVar gives the constructor's empty string instead. Examples: v gives
    ''' w, u gives an empty string, and an unregistered xyz comes back as xyz.
    ''' </summary>
    Public Shared Function GetVariableCreateAs3DVar(ByVal strVariableViewed As String) As String
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower()).CreateAs3DVar
        End If
        Return strVariableViewed
    End Function

    ''' <summary>
    ''' Returns False for an unregistered name.
    ''' </summary>
    Public Shared Function GetVariableIsInitial(ByVal strVariableViewed As String) As Boolean
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower()).InitialVar
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True only for Initial Mesh and Deformed Mesh, in any case.
    ''' </summary>
    Public Shared Function GetVariableMesh3D(ByVal strVariableViewed As String) As Boolean
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return _SolidVarDictionary.Item(strVariableViewed.ToLower()).Mesh3D
        End If
        Return False
    End Function


    ''' <summary>
    ''' Reports only whether the lower-cased name is a key. It does not check whether the entry
    ''' suits any model or plot.
    ''' </summary>
    Public Shared Function varPresent(ByVal strVariableViewed As String) As Boolean
        If _SolidVarDictionary.ContainsKey(strVariableViewed.ToLower()) Then
            Return True
        End If

        Return False
    End Function

#Region "SVCore/FlexPDE Primary Variables"

    'Primary Variables used for SolidVariable Core.
    Private Shared svsolidPrimaryVars As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Keys are effective-stress front-end names. The values are the same solver names the total
    ''' map uses (sx, s1, S13, pus), so a reverse search must pick one of the two maps, and the
    ''' total-stress flag makes that choice.
    ''' </summary>
    Private Shared svsolidEFFECTIVEPrimaryVars As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Keys are total-stress front-end names. It is searched instead of the effective map whenever
    ''' hasTotalStressAnalysis is True.
    ''' </summary>
    Private Shared svsolidTOTALPrimaryVars As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Holds hp only. It is searched, and listed, when the analysis is not a centrifuge one.
    ''' </summary>
    Private Shared svsolidWaterRegularPrimaryVars As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Holds uw only. It is searched, and listed, when hasCentrifugeAnalysis is True.
    ''' </summary>
    Private Shared svsolidWaterCentrifugePrimaryVars As Generic.Dictionary(Of String, String) = New Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Runs once, before the first use of any shared member. Visual Basic runs the shared field
    ''' initialisers first, so every dictionary and the list exist before these calls. The call
    ''' order fixes list order, which decides which entry GetOneVariable(Integer) finds first when
    ''' indexes repeat. An exception from any Add escapes here, and later uses of the type then
    ''' throw TypeInitializationException.
    ''' </summary>
    Shared Sub New()

        ' The solver name maps do not read the catalogue and the generators do not read the maps,
        ' so this call could sit anywhere in the sequence.
        MapSVSolidPrimaryVarsToSVCore()

        GenerateVariables_initialdisplacement()
        GenerateVariables_Displacement()
        GenerateVariables_initialmesh()
        GenerateVariables_Mesh()

        GenerateVariables_initialtotalstress()
        GenerateVariables_initialshearstress()
        GenerateVariables_totalstress()
        GenerateVariables_shearstress()
        GenerateVariables_initialtotalsecondarystress()
        GenerateVariables_totalsecondarystress()
        GenerateVariables_initialstrain()
        GenerateVariables_strain()
        GenerateVariables_initialsecondarystrain()
        GenerateVariables_secondarystrain()
        GenerateVariables_initialvoidratio()
        GenerateVariables_voidratio()
        GenerateVariables_INCvoidratio()
        GenerateVariables_initialwater()
        GenerateVariables_CUMULATIVEwater()
        GenerateVariables_INCwater()


        GenerateVariables_initialeffectivestress()
        GenerateVariables_effectivestress()

        GenerateVariables_materialproperties()
        GenerateVariables_Deformation()

        GenerateVariables_UndrainedPeakShearStrength()
        GenerateVariables_UndeformedHeight()

    End Sub

    ''' <summary>
    ''' Fills the maps with front-end names as keys and solver names as values. Most pairs are
    ''' identical. The ones that differ are etmax, e1-e3 (case only), YldT, YldS, s1/s3, s1eff/s3eff
    ''' and the effective keys, whose values drop eff. Keys are matched case-sensitively by Add, but
    ''' the searches compare values case-insensitively.
    ''' </summary>
    Private Shared Sub MapSVSolidPrimaryVarsToSVCore()

        'Displacements
        svsolidPrimaryVars.Add("X", "X")
        ' X, Y and Z are the names ConvertDeformed extends to Xm, Ym and Zm under large strain. In
        ' 2D, ConvertDimension swaps X and Y before that.
        svsolidPrimaryVars.Add("Y", "Y")
        svsolidPrimaryVars.Add("Z", "Z")
        svsolidPrimaryVars.Add("u", "u")
        svsolidPrimaryVars.Add("v", "v")
        svsolidPrimaryVars.Add("w", "w")

        'Strains
        svsolidPrimaryVars.Add("ex", "ex")
        ' Strain names pass through ConvertDimension unchanged, so in 2D ex and ey are not swapped
        ' the way sx and sy are.
        svsolidPrimaryVars.Add("ey", "ey")
        svsolidPrimaryVars.Add("ez", "ez")
        svsolidPrimaryVars.Add("exy", "exy")
        svsolidPrimaryVars.Add("eyz", "eyz")
        svsolidPrimaryVars.Add("exz", "exz")

        'Strain Variables
        svsolidPrimaryVars.Add("e1", "e1")
        svsolidPrimaryVars.Add("e2", "e2")
        svsolidPrimaryVars.Add("e3", "e3")
        svsolidPrimaryVars.Add("evol", "evol")
        svsolidPrimaryVars.Add("epsvp", "epsvp")
        ' etmax goes to the solver as GOct, and the reverse search maps GOct, in any case, back to
        ' etmax.
        svsolidPrimaryVars.Add("etmax", "GOct")
        svsolidPrimaryVars.Add("e1-e3", "E1-E3")
        svsolidPrimaryVars.Add("edev", "edev")

        'For the Mohr-Coulomb and Drucker Prager Material Models.
        svsolidPrimaryVars.Add("Yld", "Yld")
        ' YldT and YldS go to the solver as bTF and bSF. The catalogue stores the front-end keys
        ' as yldt and ylds.
        svsolidPrimaryVars.Add("YldT", "bTF")
        svsolidPrimaryVars.Add("YldS", "bSF")

        'Void Ratio
        svsolidPrimaryVars.Add("vr", "vr")

        'Elasticity
        svsolidPrimaryVars.Add("E", "E")
        ' Roc and RST have no catalogue entry, so SVCorePrimaryVarList can list names that
        ' GetOneVariable does not find.
        svsolidPrimaryVars.Add("Roc", "Roc")
        svsolidPrimaryVars.Add("RST", "RST")

        'Excess Pore-Water Pressure
        svsolidPrimaryVars.Add("ue", "ue")

        'Water Variables (Normal)
        svsolidWaterRegularPrimaryVars.Add("hp", "hp")

        'Water Variables (Centrifuge)
        svsolidWaterCentrifugePrimaryVars.Add("uw", "uw")

        'Shear Stress Variables
        svsolidPrimaryVars.Add("sxy", "sxy")
        ' The shear stresses and qus sit in the map that is always searched, so they translate the
        ' same way under total and effective analyses.
        svsolidPrimaryVars.Add("syz", "syz")
        svsolidPrimaryVars.Add("sxz", "sxz")
        svsolidPrimaryVars.Add("qus", "qus")

        'Total Stress Variables
        svsolidTOTALPrimaryVars.Add("sx", "sx")
        ' In 2D, ConvertDimension swaps sx and sy on both the solver name and the listed key.
        svsolidTOTALPrimaryVars.Add("sy", "sy")
        svsolidTOTALPrimaryVars.Add("sz", "sz")
        svsolidTOTALPrimaryVars.Add("s1", "s1")
        svsolidTOTALPrimaryVars.Add("s2", "s2")
        svsolidTOTALPrimaryVars.Add("s3", "s3")
        ' s1/s3 becomes S13 on the solver side. The effective map also maps to S13, so the
        ' total-stress flag decides whether S13 comes back as s1/s3 or as s1eff/s3eff.
        svsolidTOTALPrimaryVars.Add("s1/s3", "S13")
        svsolidTOTALPrimaryVars.Add("pus", "pus")

        'Effective Variables
        svsolidEFFECTIVEPrimaryVars.Add("sxeff", "sx")
        ' Example, reverse search in a 2D effective analysis: the solver name sy is swapped to sx,
        ' no always-searched value equals sx, and this map returns the key sxeff.
        svsolidEFFECTIVEPrimaryVars.Add("syeff", "sy")
        svsolidEFFECTIVEPrimaryVars.Add("szeff", "sz")
        svsolidEFFECTIVEPrimaryVars.Add("s1eff", "s1")
        svsolidEFFECTIVEPrimaryVars.Add("s2eff", "s2")
        svsolidEFFECTIVEPrimaryVars.Add("s3eff", "s3")
        svsolidEFFECTIVEPrimaryVars.Add("s1eff/s3eff", "S13")

        ' puseff maps to pus, the same solver name as the total key pus, so pus reverse-translates
        ' to puseff only when the analysis is not total-stress.
        svsolidEFFECTIVEPrimaryVars.Add("puseff", "pus")

    End Sub

    ''' <summary>
    ''' Swaps the x and y names of coordinates, displacements, total normal stresses and effective
    ''' normal stresses, and only for TWO_DIMMENSION. Every other name and every other system type
    ''' passes through unchanged. The comparison ignores case, but the result uses the casing
    ''' written here: x becomes Y and U becomes v. Applying it twice restores the name up to case.
    ''' </summary>
    Private Shared Function ConvertDimension(ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal svcoreVar As String) As String
        'Asssume that the inputed var is an Y based variable.
        If SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' The ElseIf chain stops at the first match, so each name is swapped at most once per
            ' call.
            If svcoreVar.ToLower() = "x" Then
                svcoreVar = "Y"
            ElseIf svcoreVar.ToLower() = "y" Then
                svcoreVar = "X"
            ElseIf svcoreVar.ToLower() = "u" Then
                svcoreVar = "v"
            ElseIf svcoreVar.ToLower() = "v" Then
                svcoreVar = "u"

            ElseIf svcoreVar.ToLower() = "sxeff" Then
                svcoreVar = "syeff"
            ElseIf svcoreVar.ToLower() = "syeff" Then
                svcoreVar = "sxeff"

            ElseIf svcoreVar.ToLower() = "sx" Then
                svcoreVar = "sy"
            ElseIf svcoreVar.ToLower() = "sy" Then
                svcoreVar = "sx"

            End If
        End If
        Return svcoreVar
    End Function

    ''' <summary>
    ''' Under large strain, appends m to X, Y or Z in any case and keeps the input's case, so Y
    ''' becomes Ym and x becomes xm. Because registry keys are lower-cased, both of these still find
    ''' the deformed coordinate entries. Every other name, and every name when HasLargeStrain is
    ''' False, is returned as given.
    ''' </summary>
    Private Shared Function ConvertDeformed(ByVal HasLargeStrain As Boolean, ByVal svcoreVar As String) As String
        If HasLargeStrain = True Then
            If svcoreVar.ToLower = "x" OrElse svcoreVar.ToLower = "y" OrElse svcoreVar.ToLower = "z" Then
                Return svcoreVar + "m"
            End If
        End If

        Return svcoreVar
    End Function

    ''' <summary>
    ''' Turns a solver primary name back into its front-end name. The 2D swap is applied to the
    ''' solver name first. Then the maps are searched by value, ignoring case, in a fixed order: the
    ''' always-searched map, then the total or the effective map, then the centrifuge or the regular
    ''' water map. The first match returns its key. Only matches from the first map pass through
    ''' ConvertDeformed, and Nothing is returned when no map holds the name.
    ''' </summary>
    Public Shared Function GetSVCorePrimaryVariable_InFrontEndFormatFromSVCoreFormat(ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal hasTotalStressAnalysis As Boolean, ByVal HasLargeStrain As Boolean,
                                                                                     ByVal hasCentrifugeAnalysis As Boolean, ByVal svcorePrimaryVar As String) As String
        ' Example in 2D with large strain: X becomes Y, matches key Y in the first map, and
        ' returns Ym. In 3D the same X stays X and returns Xm.
        Dim searchVar As String = ConvertDimension(SystemType, svcorePrimaryVar)

        'Check all Primary Variables.
        For Each aKey In svsolidPrimaryVars.Keys
            ' The first map is searched before the stress maps. A solver name present in both
            ' would therefore resolve here, although the shown values do not overlap.
            If svsolidPrimaryVars.Item(aKey).ToLower() = searchVar.ToLower() Then
                Return ConvertDeformed(HasLargeStrain, aKey)
            End If
        Next

        ' Example: solver s1 returns s1 in a total analysis and s1eff otherwise, because only one
        ' of the two stress maps is searched.
        If hasTotalStressAnalysis = True Then
            For Each aKey In svsolidTOTALPrimaryVars.Keys
                If svsolidTOTALPrimaryVars.Item(aKey).ToLower() = searchVar.ToLower() Then
                    Return aKey
                End If
            Next
        Else
            For Each aKey In svsolidEFFECTIVEPrimaryVars.Keys
                If svsolidEFFECTIVEPrimaryVars.Item(aKey).ToLower() = searchVar.ToLower() Then
                    Return aKey
                End If
            Next
        End If

        ' Example: uw is found only when hasCentrifugeAnalysis is True. Otherwise only the regular
        ' map, holding hp, is searched, and uw falls through to Nothing.
        If hasCentrifugeAnalysis = True Then
            For Each aKey In svsolidWaterCentrifugePrimaryVars.Keys
                If svsolidWaterCentrifugePrimaryVars.Item(aKey).ToLower() = searchVar.ToLower() Then
                    Return aKey
                End If
            Next
        Else
            For Each aKey In svsolidWaterRegularPrimaryVars.Keys
                If svsolidWaterRegularPrimaryVars.Item(aKey).ToLower() = searchVar.ToLower() Then
                    Return aKey
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Lists the front-end names for the chosen analysis. First come all keys of the
    ''' always-searched map, swapped in 2D and then given the m suffix under large strain. Then come
    ''' the total or effective keys with only the 2D swap, then the single water key. Names follow
    ''' each dictionary's enumeration order. Unlike the reverse search, this applies
    ''' ConvertDimension to front-end keys, so sxeff and syeff also trade places in 2D.
    ''' </summary>
    Public Shared Function SVCorePrimaryVarList(ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal hasTotalStressAnalysis As Boolean, ByVal HasLargeStrain As Boolean,
                                                ByVal hasCentrifugeAnalysis As Boolean) As List(Of String)
        Dim varList As List(Of String) = New List(Of String)
        For Each aKey In svsolidPrimaryVars.Keys
            ' 2D with large strain: X→Y→Ym, Y→X→Xm, Z→Zm, u→v and v→u, while strain and yield
            ' names are unchanged. In 3D without large strain every key is listed as written.
            varList.Add(ConvertDeformed(HasLargeStrain, ConvertDimension(SystemType, aKey)))
        Next

        If hasTotalStressAnalysis = True Then
            For Each aKey In svsolidTOTALPrimaryVars.Keys
                ' In 2D, sx and sy trade places and s1/s3, pus and the principal stresses are
                ' listed unchanged. No suffix is applied here.
                varList.Add(ConvertDimension(SystemType, aKey))
            Next
        Else
            For Each aKey In svsolidEFFECTIVEPrimaryVars.Keys
                varList.Add(ConvertDimension(SystemType, aKey))
            Next
        End If

        If hasCentrifugeAnalysis = True Then
            For Each aKey In svsolidWaterCentrifugePrimaryVars.Keys
                ' Water keys are listed without the axis swap or the suffix.
                varList.Add(aKey)
            Next
        Else
            For Each aKey In svsolidWaterRegularPrimaryVars.Keys
                varList.Add(aKey)
            Next
        End If

        Return varList
    End Function
#End Region

#Region "GENERATE VARIABLES"

    'Generate the variables

    Private Shared Sub GenerateVariables_initialdisplacement()

        ' Each generator reuses one local. It builds a fresh entry, sets only what differs from
        ' the constructor defaults, then adds that same object to the list and, under its
        ' lower-cased name, to the dictionary. Initial displacements mark InitialVar so that
        ' GetVariableIsInitial can tell them from the current values.
        Dim tmpVar As OneSVSolidVariable

        ' u0 passes for 2D and 3D but not for vertical 1D. It offers contour, elevation and
        ' surface plots, every file index, report and history, but not vectors.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 10
        tmpVar.Variable_Index = 292
        tmpVar.Category = "Displacement"
        tmpVar.Description = "x initial displacement"
        tmpVar.Variable_Viewed = "u0"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        ' The list is added to first. A duplicate key would therefore leave this entry in the list
        ' while the dictionary Add throws.
        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' v0 is the only initial displacement valid for vertical 1D models. Its companion is w0,
        ' so GetVariableCreateAs3DVar("v0") returns w0.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 12
        tmpVar.Variable_Index = 294
        tmpVar.Category = "Displacement"
        tmpVar.Description = "y initial displacement"
        tmpVar.Variable_Viewed = "v0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "w0"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' w0 is 3D only and has no companion of its own, so GetVariableCreateAs3DVar("w0") returns
        ' an empty string.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 13
        tmpVar.Variable_Index = 295
        tmpVar.Category = "Displacement"
        tmpVar.Description = "z initial displacement"
        tmpVar.Variable_Viewed = "w0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Vector-only entry keyed u0,v0. It passes VECTOR for 2D and 3D and is refused for every
        ' other index, reports and files included, because those flags stay False.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 14
        tmpVar.Variable_Index = 296
        tmpVar.Category = "Displacement"
        tmpVar.Description = "xy initial displacement"
        tmpVar.Variable_Viewed = "u0,v0"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Vector = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' A 3D-only vector pair. 2D models never see it, because Two_D stays False.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 16
        tmpVar.Variable_Index = 298
        tmpVar.Category = "Displacement"
        tmpVar.Description = "xz initial displacement"
        tmpVar.Variable_Viewed = "u0,w0"

        tmpVar.Three_D = True

        tmpVar.Vector = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Completes the three initial vector pairs. Only u0,v0 is also valid in 2D.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 17
        tmpVar.Variable_Index = 299
        tmpVar.Category = "Displacement"
        tmpVar.Description = "yz initial displacement"
        tmpVar.Variable_Viewed = "v0,w0"

        tmpVar.Three_D = True

        tmpVar.Vector = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_Displacement()

        ' Current-state counterparts of the initial displacements. They carry the same plot and
        ' file flags without InitialVar, plus the scalar totd.
        Dim tmpVar As OneSVSolidVariable

        ' u is also a key in the always-searched solver map. In a 2D model, solver u
        ' reverse-translates to front-end v, and the other way round.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 10
        tmpVar.Variable_Index = 200
        tmpVar.Category = "Displacement"
        tmpVar.Description = "x displacement"
        tmpVar.Variable_Viewed = "u"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Like v0, v is the only displacement valid for vertical 1D. Its 3D companion is w.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 12
        tmpVar.Variable_Index = 202
        tmpVar.Category = "Displacement"
        tmpVar.Description = "y displacement"
        tmpVar.Variable_Viewed = "v"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "w"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' w is 3D only, and GetVariableCreateAs3DVar("w") returns an empty string.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 13
        tmpVar.Variable_Index = 203
        tmpVar.Category = "Displacement"
        tmpVar.Description = "z displacement"
        tmpVar.Variable_Viewed = "w"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' 2D and 3D vector entry. Only VECTOR accepts it.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 14
        tmpVar.Variable_Index = 204
        tmpVar.Category = "Displacement"
        tmpVar.Description = "xy displacement"
        tmpVar.Variable_Viewed = "u,v"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Vector = True

        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Keyed w,u with z first, unlike the initial pair u0,w0. The whole string is the key, so a
        ' lookup of u,w does not find this entry.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 16
        tmpVar.Variable_Index = 206
        tmpVar.Category = "Displacement"
        tmpVar.Description = "zx displacement"
        tmpVar.Variable_Viewed = "w,u"

        tmpVar.Three_D = True

        tmpVar.Vector = True

        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' Vector pair valid only for 3D models.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 17
        tmpVar.Variable_Index = 207
        tmpVar.Category = "Displacement"
        tmpVar.Description = "yz displacement"
        tmpVar.Variable_Viewed = "v,w"

        tmpVar.Three_D = True

        tmpVar.Vector = True
        tmpVar.UnitType = "Length"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' totd shares ViewOrder 13 with w and w0, and has the small Variable_Index 12. It is
        ' offered for 2D and 3D but not for vertical 1D.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 13
        tmpVar.Variable_Index = 12
        tmpVar.Category = "Displacement"
        tmpVar.Description = "total displacement"
        tmpVar.Variable_Viewed = "totd"

        tmpVar.Two_D = True
        tmpVar.Three_D = True
        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_initialmesh()

        ' Grid-only geometry entries. Each offers GRID_MESH and no other plot or file index.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' The key is the lower-cased phrase initial mesh, space included. It is valid for 2D and
        ' 3D, and Mesh3D makes GetVariableMesh3D return True for it.
        tmpVar.ViewOrder = 1
        tmpVar.Variable_Index = 1
        tmpVar.Category = "Geometry"
        tmpVar.Description = "Initial Mesh"
        tmpVar.Variable_Viewed = "Initial Mesh"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.Mesh3D = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' The coordinate-pair views are 3D only, so a 2D GRID_MESH request gets Initial Mesh and
        ' none of these.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 2
        tmpVar.Variable_Index = 2
        tmpVar.Category = "Geometry"
        tmpVar.Description = "xy Initial Mesh"
        tmpVar.Variable_Viewed = "x,y"

        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Keyed x,z. Same rules as x,y.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 3
        tmpVar.Variable_Index = 3
        tmpVar.Category = "Geometry"
        tmpVar.Description = "xz Initial Mesh"
        tmpVar.Variable_Viewed = "x,z"

        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Keyed y,z. Same rules as x,y.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 4
        tmpVar.Variable_Index = 4
        tmpVar.Category = "Geometry"
        tmpVar.Description = "yz Initial Mesh"
        tmpVar.Variable_Viewed = "y,z"

        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_Mesh()

        ' Deformed-mesh counterparts of the initial mesh entries, without InitialVar.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' Keyed deformed mesh. It is the second of only two entries with Mesh3D set.
        tmpVar.ViewOrder = 5
        tmpVar.Variable_Index = 226
        tmpVar.Category = "Geometry"
        tmpVar.Description = "Deformed Mesh"
        tmpVar.Variable_Viewed = "Deformed Mesh"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.Mesh3D = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' The key is the whole expression string, lower-cased to x+mz*u,y+mz*v. A name lookup must
        ' supply that exact text.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 6
        tmpVar.Variable_Index = 227
        tmpVar.Category = "Geometry"
        tmpVar.Description = "xy Deformed Mesh"
        tmpVar.Variable_Viewed = "x+Mz*u,y+Mz*v"

        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Keyed x+my*u,z+my*w. 3D only, like the other projections.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 7
        tmpVar.Variable_Index = 228
        tmpVar.Category = "Geometry"
        tmpVar.Description = "xz Deformed Mesh"
        tmpVar.Variable_Viewed = "x+My*u,z+My*w"

        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Keyed y+mx*v,z+mx*w. It is the last of the 3D-only grid projections.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 8
        tmpVar.Variable_Index = 229
        tmpVar.Category = "Geometry"
        tmpVar.Description = "yz Deformed Mesh"
        tmpVar.Variable_Viewed = "y+Mx*v,z+Mx*w"

        tmpVar.Three_D = True

        tmpVar.Grid = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_initialtotalstress()

        ' Initial total normal stresses. The x, y and z components carry all three dimension
        ' flags. The r and t components carry none, so every system type with a Case refuses them.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' sx0 is valid for vertical 1D, 2D and 3D and offers every scalar plot and file index.
        tmpVar.ViewOrder = 19
        tmpVar.Variable_Index = 90
        tmpVar.Category = "Stress"
        tmpVar.Description = "x initial total stress"
        tmpVar.Variable_Viewed = "sx0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sr0 sets no dimension flag, so IsValid_ForSystem refuses it for vertical 1D, 2D and 3D.
        ' A name lookup still finds it.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 20
        tmpVar.Variable_Index = 91
        tmpVar.Category = "Stress"
        tmpVar.Description = "r initial total stress"
        tmpVar.Variable_Viewed = "sr0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sy0 names sz0 as its companion for GetVariableCreateAs3DVar.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 21
        tmpVar.Variable_Index = 92
        tmpVar.Category = "Stress"
        tmpVar.Description = "y initial total stress"
        tmpVar.Variable_Viewed = "sy0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "sz0"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Unlike w0, sz0 carries all three dimension flags and is offered for vertical 1D and 2D
        ' models too.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 22
        tmpVar.Variable_Index = 93
        tmpVar.Category = "Stress"
        tmpVar.Description = "z initial total stress"
        tmpVar.Variable_Viewed = "sz0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"


        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' st0 has no dimension flag, like sr0.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 23
        tmpVar.Variable_Index = 94
        tmpVar.Category = "Stress"
        tmpVar.Description = "t initial total stress"
        tmpVar.Variable_Viewed = "st0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_initialshearstress()

        ' Initial shear stresses. xy is valid in 2D and 3D, the xz and yz components in 3D only,
        ' and rz in none of the listed system types.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' sxy0 is valid for 2D and 3D but not vertical 1D.
        tmpVar.ViewOrder = 24
        tmpVar.Variable_Index = 95
        tmpVar.Category = "Stress"
        tmpVar.Description = "xy initial shear stress"
        tmpVar.Variable_Viewed = "sxy0"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' srz0 has no dimension flag, so it never passes IsValid_ForSystem for a listed system
        ' type.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 25
        tmpVar.Variable_Index = 96
        tmpVar.Category = "Stress"
        tmpVar.Description = "rz initial shear stress"
        tmpVar.Variable_Viewed = "srz0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sxz0 is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 26
        tmpVar.Variable_Index = 97
        tmpVar.Category = "Stress"
        tmpVar.Description = "xz initial shear stress"
        tmpVar.Variable_Viewed = "sxz0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' syz0 is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 27
        tmpVar.Variable_Index = 98
        tmpVar.Category = "Stress"
        tmpVar.Description = "yz initial shear stress"
        tmpVar.Variable_Viewed = "syz0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_totalstress()

        ' Current total stresses with the same flags as their initial forms, minus InitialVar. sx,
        ' sy and sz are also keys in the total-stress solver map.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' In a 2D total analysis, solver sy reverse-translates to sx because ConvertDimension
        ' swaps the name before the search.
        tmpVar.ViewOrder = 29
        tmpVar.Variable_Index = 208
        tmpVar.Category = "Stress"
        tmpVar.Description = "x total stress"
        tmpVar.Variable_Viewed = "sx"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sr has no dimension flag and is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 30
        tmpVar.Variable_Index = 209
        tmpVar.Category = "Stress"
        tmpVar.Description = "r total stress"
        tmpVar.Variable_Viewed = "sr"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sy names sz as its companion for GetVariableCreateAs3DVar.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 31
        tmpVar.Variable_Index = 210
        tmpVar.Category = "Stress"
        tmpVar.Description = "y total stress"
        tmpVar.Variable_Viewed = "sy"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "sz"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sz is offered for vertical 1D, 2D and 3D, unlike the 3D-only displacement w.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 32
        tmpVar.Variable_Index = 211
        tmpVar.Category = "Stress"
        tmpVar.Description = "z total stress"
        tmpVar.Variable_Viewed = "sz"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' st has no dimension flag, like sr.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 33
        tmpVar.Variable_Index = 212
        tmpVar.Category = "Stress"
        tmpVar.Description = "t total stress"
        tmpVar.Variable_Viewed = "st"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_shearstress()

        ' Current shear stresses, with the same dimension pattern as the initial ones.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' sxy is in the always-searched solver map, so it translates the same way under total and
        ' effective analyses.
        tmpVar.ViewOrder = 34
        tmpVar.Variable_Index = 213
        tmpVar.Category = "Stress"
        tmpVar.Description = "xy stress"
        tmpVar.Variable_Viewed = "sxy"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' srz has no dimension flag and is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 35
        tmpVar.Variable_Index = 214
        tmpVar.Category = "Stress"
        tmpVar.Description = "rz stress"
        tmpVar.Variable_Viewed = "srz"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sxz is 3D only and is a key in the always-searched solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 36
        tmpVar.Variable_Index = 215
        tmpVar.Category = "Stress"
        tmpVar.Description = "xz stress"
        tmpVar.Variable_Viewed = "sxz"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' syz is 3D only and is a key in the always-searched solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 37
        tmpVar.Variable_Index = 216
        tmpVar.Category = "Stress"
        tmpVar.Description = "yz stress"
        tmpVar.Variable_Viewed = "syz"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Initial total secondary stress. s20, the intermediate principal stress, is 3D only.
    ''' </summary>
    Private Shared Sub GenerateVariables_initialtotalsecondarystress()

        ' Every entry here is a scalar with InitialVar set, offering every scalar plot and file
        ' index.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' stmax0 is valid for vertical 1D, 2D and 3D.
        tmpVar.ViewOrder = 39
        tmpVar.Variable_Index = 101
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial max stress"
        tmpVar.Variable_Viewed = "stmax0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s10 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 40
        tmpVar.Variable_Index = 102
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total max principal stress"
        tmpVar.Variable_Viewed = "s10"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s30 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 41
        tmpVar.Variable_Index = 103
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total min principal stress"
        tmpVar.Variable_Viewed = "s30"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 42
        tmpVar.Variable_Index = 104
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total int principle stress"
        tmpVar.Variable_Viewed = "s20"
        ' The intermediate principal stress exists only in 3D, as for s2, e20 and s2eff0.
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' ViewOrder and Variable_Index jump to 48 and 109 here, but sorting by ViewOrder still
        ' places the invariants after the principal stresses.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 48
        tmpVar.Variable_Index = 109
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total first invariant"
        tmpVar.Variable_Viewed = "i10"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' i20 carries the same flags as i10.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 49
        tmpVar.Variable_Index = 110
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total second invariant"
        tmpVar.Variable_Viewed = "i20"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' i30 carries the same flags as i10.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 50
        tmpVar.Variable_Index = 111
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total third invariant"
        tmpVar.Variable_Viewed = "i30"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' pus0 is not a solver map key. Only the current pus is in the total map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 52
        tmpVar.Variable_Index = 113
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total Lambe-Whitman p"
        tmpVar.Variable_Viewed = "pus0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' qus0 is valid for all three listed dimensions, and only the current qus is in a solver
        ' map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 53
        tmpVar.Variable_Index = 114
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial Lambe-Whitman q"
        tmpVar.Variable_Viewed = "qus0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' puk0 is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 54
        tmpVar.Variable_Index = 115
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial total British p"
        tmpVar.Variable_Viewed = "puk0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' quk0 is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 55
        tmpVar.Variable_Index = 116
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "initial British q"
        tmpVar.Variable_Viewed = "quk0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


    End Sub

    Private Shared Sub GenerateVariables_totalsecondarystress()

        ' Current secondary stresses. Most are valid everywhere, with these exceptions: s2 is 3D
        ' only, save is 2D only, and mob has no dimension flag.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' stmax is not in any solver map, while qus and the principal stresses are.
        tmpVar.ViewOrder = 57
        tmpVar.Variable_Index = 26
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "max shear stress"
        tmpVar.Variable_Viewed = "stmax"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s1 is a total-map key. Solver s1 returns s1 in a total analysis and s1eff otherwise.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 58
        tmpVar.Variable_Index = 27
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total max principal stress"
        tmpVar.Variable_Viewed = "s1"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s3 is a total-map key, like s1.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 59
        tmpVar.Variable_Index = 28
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total min principal stress"
        tmpVar.Variable_Viewed = "s3"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s2 is 3D only and is also a total-map key.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 60
        tmpVar.Variable_Index = 29
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total int principal stress"
        tmpVar.Variable_Viewed = "s2"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' i1 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 66
        tmpVar.Variable_Index = 34
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total first invariant"
        tmpVar.Variable_Viewed = "i1"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' i2 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 67
        tmpVar.Variable_Index = 35
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total second invariant"
        tmpVar.Variable_Viewed = "i2"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' i3 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 68
        tmpVar.Variable_Index = 36
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total third invariant"
        tmpVar.Variable_Viewed = "i3"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' mob sets no dimension flag, so it is refused for vertical 1D, 2D and 3D models although
        ' its plot flags are set.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 70
        tmpVar.Variable_Index = 54
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "mobilized shear strength"
        tmpVar.Variable_Viewed = "mob"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' foslocal shares ViewOrder 71 with save and has unit type none.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 71
        tmpVar.Variable_Index = 55
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "local factor of safety"
        tmpVar.Variable_Viewed = "foslocal"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' save is valid only for 2D models.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 71
        tmpVar.Variable_Index = 80
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "average stress"
        tmpVar.Variable_Viewed = "save"

        tmpVar.Two_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' pus is both a catalogue entry and a total-map key. In an effective analysis, solver pus
        ' translates to puseff instead.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 72
        tmpVar.Variable_Index = 56
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total stress p (Lambe & Whitman 1969)"
        tmpVar.Variable_Viewed = "pus"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' qus is in the always-searched map, so solver qus returns qus under both stress modes.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 73
        tmpVar.Variable_Index = 57
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "stress q (Lambe & Whitman 1969)"
        tmpVar.Variable_Viewed = "qus"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' puk is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 74
        tmpVar.Variable_Index = 58
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "total stress p (Schofield & Wroth 1968)"
        tmpVar.Variable_Viewed = "puk"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' quk is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 75
        tmpVar.Variable_Index = 59
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "stress q (Schofield & Wroth 1968)"
        tmpVar.Variable_Viewed = "quk"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Yld uses percent as its unit. Its solver name is Yld, in the always-searched map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 191
        tmpVar.Variable_Index = 265
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "Yielded Elements"
        tmpVar.Variable_Viewed = "Yld"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)
        '---------------------
        'Bit Field For Yld
        '---------------------

        tmpVar = New OneSVSolidVariable
        ' Stored under yldt. Its solver name is bTF, and its unit is none rather than the percent
        ' used by Yld.
        tmpVar.ViewOrder = 192
        tmpVar.Variable_Index = 266
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "Element Yielded in Tension"
        tmpVar.Variable_Viewed = "YldT"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Stored under ylds. Its solver name is bSF.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 193
        tmpVar.Variable_Index = 267
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "Element Yielded in Shear"
        tmpVar.Variable_Viewed = "YldS"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


    End Sub

    Private Shared Sub GenerateVariables_initialstrain()

        ' Initial strains, with the same dimension pattern as the initial stresses. UnitType is
        ' percent throughout.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' ex0 is valid for 2D and 3D but not vertical 1D, unlike sx0.
        tmpVar.ViewOrder = 77
        tmpVar.Variable_Index = 119
        tmpVar.Category = "Strain"
        tmpVar.Description = "x initial strain"
        tmpVar.Variable_Viewed = "ex0"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' er0 sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 78
        tmpVar.Variable_Index = 120
        tmpVar.Category = "Strain"
        tmpVar.Description = "r initial strain"
        tmpVar.Variable_Viewed = "er0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' ey0 is the strain valid for vertical 1D, and its companion is ez0.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 79
        tmpVar.Variable_Index = 121
        tmpVar.Category = "Strain"
        tmpVar.Description = "y initial strain"
        tmpVar.Variable_Viewed = "ey0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "ez0"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' ez0 is 3D only, unlike sz0, which is valid everywhere.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 80
        tmpVar.Variable_Index = 122
        tmpVar.Category = "Strain"
        tmpVar.Description = "z initial strain"
        tmpVar.Variable_Viewed = "ez0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' et0 sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 81
        tmpVar.Variable_Index = 123
        tmpVar.Category = "Strain"
        tmpVar.Description = "t initial strain"
        tmpVar.Variable_Viewed = "et0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' exy0 is valid for 2D and 3D.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 82
        tmpVar.Variable_Index = 124
        tmpVar.Category = "Strain"
        tmpVar.Description = "xy initial shear strain"
        tmpVar.Variable_Viewed = "exy0"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' erz0 sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 83
        tmpVar.Variable_Index = 125
        tmpVar.Category = "Strain"
        tmpVar.Description = "rz initial shear strain"
        tmpVar.Variable_Viewed = "erz0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' exz0 is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 84
        tmpVar.Variable_Index = 126
        tmpVar.Category = "Strain"
        tmpVar.Description = "xz initial shear strain"
        tmpVar.Variable_Viewed = "exz0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' eyz0 is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 85
        tmpVar.Variable_Index = 127
        tmpVar.Category = "Strain"
        tmpVar.Description = "yz initial shear strain"
        tmpVar.Variable_Viewed = "eyz0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_strain()

        ' Current strains, with the same flags as their initial forms minus InitialVar.
        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' ex is in the always-searched map. ConvertDimension does not swap ex and ey, so solver ex
        ' returns ex even in 2D.
        tmpVar.ViewOrder = 87
        tmpVar.Variable_Index = 217
        tmpVar.Category = "Strain"
        tmpVar.Description = "x strain"
        tmpVar.Variable_Viewed = "ex"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' er sets no dimension flag and is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 88
        tmpVar.Variable_Index = 218
        tmpVar.Category = "Strain"
        tmpVar.Description = "r strain"
        tmpVar.Variable_Viewed = "er"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' ey names ez as its companion and is the strain offered for vertical 1D.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 89
        tmpVar.Variable_Index = 219
        tmpVar.Category = "Strain"
        tmpVar.Description = "y strain"
        tmpVar.Variable_Viewed = "ey"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "ez"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' ez is 3D only and is a key in the always-searched map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 90
        tmpVar.Variable_Index = 220
        tmpVar.Category = "Strain"
        tmpVar.Description = "z strain"
        tmpVar.Variable_Viewed = "ez"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' et sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 91
        tmpVar.Variable_Index = 221
        tmpVar.Category = "Strain"
        tmpVar.Description = "t strain"
        tmpVar.Variable_Viewed = "et"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' exy is valid for 2D and 3D and is a key in the always-searched map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 92
        tmpVar.Variable_Index = 222
        tmpVar.Category = "Strain"
        tmpVar.Description = "xy shear strain"
        tmpVar.Variable_Viewed = "exy"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' erz sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 93
        tmpVar.Variable_Index = 223
        tmpVar.Category = "Strain"
        tmpVar.Description = "rz shear strain"
        tmpVar.Variable_Viewed = "erz"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' exz is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 94
        tmpVar.Variable_Index = 224
        tmpVar.Category = "Strain"
        tmpVar.Description = "xz shear strain"
        tmpVar.Variable_Viewed = "exz"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' eyz is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 95
        tmpVar.Variable_Index = 225
        tmpVar.Category = "Strain"
        tmpVar.Description = "yz shear strain"
        tmpVar.Variable_Viewed = "eyz"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_initialsecondarystrain()

        ' Initial secondary strains. All are valid for every listed dimension except e20, which is
        ' 3D only.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' etmax0 is not a solver map key. Only the current etmax is, under the solver name GOct.
        tmpVar.ViewOrder = 97
        tmpVar.Variable_Index = 130
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "initial max shear strain"
        tmpVar.Variable_Viewed = "etmax0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' e10 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 98
        tmpVar.Variable_Index = 131
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "initial max principal strain"
        tmpVar.Variable_Viewed = "e10"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' e30 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 99
        tmpVar.Variable_Index = 132
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "initial min principal strain"
        tmpVar.Variable_Viewed = "e30"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' e20 is 3D only, matching s20 and s2eff0.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 100
        tmpVar.Variable_Index = 133
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "initial int principal strain"
        tmpVar.Variable_Viewed = "e20"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' evol0 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 101
        tmpVar.Variable_Index = 134
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "initial volumetric strain"
        tmpVar.Variable_Viewed = "evol0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' edev0 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 102
        tmpVar.Variable_Index = 135
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "initial deviatoric strain"
        tmpVar.Variable_Viewed = "edev0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    Private Shared Sub GenerateVariables_secondarystrain()

        ' Current secondary strains. Every one is a key in the always-searched solver map, so each
        ' can be reverse-translated whatever the stress mode.
        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' epsvp passes to the solver unchanged.
        tmpVar.ViewOrder = 103
        tmpVar.Variable_Index = 46
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "max plastic shear strain"
        tmpVar.Variable_Viewed = "epsvp"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' etmax is reached from the solver name GOct.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 104
        tmpVar.Variable_Index = 47
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "max shear strain"
        tmpVar.Variable_Viewed = "etmax"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' e1 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 105
        tmpVar.Variable_Index = 48
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "max principal strain"
        tmpVar.Variable_Viewed = "e1"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' e3 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 106
        tmpVar.Variable_Index = 49
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "min principal strain"
        tmpVar.Variable_Viewed = "e3"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' e2 is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 107
        tmpVar.Variable_Index = 50
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "int principal strain"
        tmpVar.Variable_Viewed = "e2"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' evol is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 108
        tmpVar.Variable_Index = 51
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "volumetric strain"
        tmpVar.Variable_Viewed = "evol"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' edev is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 109
        tmpVar.Variable_Index = 52
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "deviatoric strain"
        tmpVar.Variable_Viewed = "edev"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' The key e1-e3 matches the primary map key. The solver name differs only in case, which
        ' the case-insensitive search ignores.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 110
        tmpVar.Variable_Index = 45
        tmpVar.Category = "Secondary Strain"
        tmpVar.Description = "principal strain difference"
        tmpVar.Variable_Viewed = "e1-e3"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "percent"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Registers a single entry, vr0.
    ''' </summary>
    Private Shared Sub GenerateVariables_initialvoidratio()
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' vr0 is valid everywhere, has unit type none, and is not in any solver map.
        tmpVar.ViewOrder = 114
        tmpVar.Variable_Index = 138
        tmpVar.Category = "Volume-Mass"
        tmpVar.Description = "Initial Void Ratio"
        tmpVar.Variable_Viewed = "vr0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Registers a single entry, vr.
    ''' </summary>
    Private Shared Sub GenerateVariables_voidratio()

        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' vr is a key in the always-searched map under the same solver name.
        tmpVar.ViewOrder = 116
        tmpVar.Variable_Index = 53
        tmpVar.Category = "Volume-Mass"
        tmpVar.Description = "Void Ratio"
        tmpVar.Variable_Viewed = "vr"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Registers a single entry, vr-vr0.
    ''' </summary>
    Private Shared Sub GenerateVariables_INCvoidratio()

        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' Shares ViewOrder 116 with vr. The key is the expression string vr-vr0.
        tmpVar.ViewOrder = 116
        tmpVar.Variable_Index = 242
        tmpVar.Category = "Volume-Mass"
        tmpVar.Description = "Incremental Void Ratio"
        tmpVar.Variable_Viewed = "vr-vr0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Initial water-pressure entries, all valid for vertical 1D, 2D and 3D.
    ''' </summary>
    Private Shared Sub GenerateVariables_initialwater()
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' uw0 is not a solver map key.
        tmpVar.ViewOrder = 118
        tmpVar.Variable_Index = 141
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Initial Pore-Water Pressure"
        tmpVar.Variable_Viewed = "uw0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' ue0 sets both SVFluxNeeded and ueNeeded. It passes IsValid_ForModelSettings only when
        ' the model has SVFlux coupling and also saturated consolidation or Skempton parameters.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 118
        tmpVar.Variable_Index = 410
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Initial Excess Pore Water Pressure"
        tmpVar.Variable_Viewed = "ue0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"
        tmpVar.SVFluxNeeded = True
        tmpVar.ueNeeded = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' h0 uses Length as its unit, unlike the pressure entries.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 119
        tmpVar.Variable_Index = 142
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Initial head"
        tmpVar.Variable_Viewed = "h0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' hp0 uses Length as its unit.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 120
        tmpVar.Variable_Index = 143
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Initial pressure head"
        tmpVar.Variable_Viewed = "hp0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' um0 uses stress as its unit.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 121
        tmpVar.Variable_Index = 144
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Initial suction"
        tmpVar.Variable_Viewed = "um0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Current water-pressure entries, all valid for vertical 1D, 2D and 3D.
    ''' </summary>
    Private Shared Sub GenerateVariables_CUMULATIVEwater()
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' uw is the centrifuge-map key. In a non-centrifuge analysis no solver name
        ' reverse-translates to it.
        tmpVar.ViewOrder = 123
        tmpVar.Variable_Index = 60
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Pore-Water Pressure"
        tmpVar.Variable_Viewed = "uw"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' ue needs only the excess-pore-pressure condition, not SVFlux. It shares ViewOrder 123
        ' with uw.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 123
        tmpVar.Variable_Index = 411
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Excess Pore-Water Pressure"
        tmpVar.Variable_Viewed = "ue"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.ueNeeded = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' h is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 124
        tmpVar.Variable_Index = 61
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "head"
        tmpVar.Variable_Viewed = "h"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' hp is the regular water-map key, reached from solver hp only when the analysis is not
        ' centrifuge.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 125
        tmpVar.Variable_Index = 62
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "pressure head"
        tmpVar.Variable_Viewed = "hp"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Incremental water entries keyed by expression strings.
    ''' </summary>
    Private Shared Sub GenerateVariables_INCwater()

        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' Keyed uw-uw0. It shares ViewOrder 123 with uw and ue.
        tmpVar.ViewOrder = 123
        tmpVar.Variable_Index = 231
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "Incremental Pore-Water Pressure"
        tmpVar.Variable_Viewed = "uw-uw0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' Keyed h-h0, with Length units.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 124
        tmpVar.Variable_Index = 232
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "incremental head"
        tmpVar.Variable_Viewed = "h-h0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Keyed hp-hp0, with Length units.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 126
        tmpVar.Variable_Index = 233
        tmpVar.Category = "Water Pressure"
        tmpVar.Description = "incremental pressure head"
        tmpVar.Variable_Viewed = "hp-hp0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    'generate effective stress
    Private Shared Sub GenerateVariables_initialeffectivestress()
        ' Initial effective stresses, with the same dimension pattern as the initial total
        ' stresses.
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' sxeff0 is valid for all three listed dimensions.
        tmpVar.ViewOrder = 127
        tmpVar.Variable_Index = 146
        tmpVar.Category = "Stress"
        tmpVar.Description = "x initial effective stress"
        tmpVar.Variable_Viewed = "sxeff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sreff0 sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 128
        tmpVar.Variable_Index = 147
        tmpVar.Category = "Stress"
        tmpVar.Description = "r initial effective stress"
        tmpVar.Variable_Viewed = "sreff0"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' syeff0 names szeff0 as its companion.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 129
        tmpVar.Variable_Index = 148
        tmpVar.Category = "Stress"
        tmpVar.Description = "y initial effective stress"
        tmpVar.Variable_Viewed = "syeff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "szeff0"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' szeff0 is valid for vertical 1D, 2D and 3D.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 130
        tmpVar.Variable_Index = 149
        tmpVar.Category = "Stress"
        tmpVar.Description = "z initial effective stress"
        tmpVar.Variable_Viewed = "szeff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s1eff0 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 135
        tmpVar.Variable_Index = 150
        tmpVar.Category = "Stress"
        tmpVar.Description = "initial effective max principal stress"
        tmpVar.Variable_Viewed = "s1eff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s3eff0 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 136
        tmpVar.Variable_Index = 151
        tmpVar.Category = "Stress"
        tmpVar.Description = "initial effective min principal stress"
        tmpVar.Variable_Viewed = "s3eff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s2eff0 is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 137
        tmpVar.Variable_Index = 152
        tmpVar.Category = "Stress"
        tmpVar.Description = "initial effective int principle stress"
        tmpVar.Variable_Viewed = "s2eff0"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' i1eff0 is valid for all three listed dimensions.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 139
        tmpVar.Variable_Index = 153
        tmpVar.Category = "Stress"
        tmpVar.Description = "initial effective first invariant"
        tmpVar.Variable_Viewed = "i1eff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' puseff0 is not a solver map key.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 140
        tmpVar.Variable_Index = 154
        tmpVar.Category = "Stress"
        tmpVar.Description = "initial effective Lambe-Whitman p"
        tmpVar.Variable_Viewed = "puseff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' pukeff0 is not a solver map key.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 141
        tmpVar.Variable_Index = 155
        tmpVar.Category = "Stress"
        tmpVar.Description = "initial effective British p"
        tmpVar.Variable_Viewed = "pukeff0"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.InitialVar = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Current effective stresses, then the angle and direction-cosine outputs, which set neither
    ''' ViewOrder nor Variable_Index.
    ''' </summary>
    Private Shared Sub GenerateVariables_effectivestress()

        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' sxeff is an effective-map key with solver name sx. In a 2D effective analysis, solver sy
        ' comes back as sxeff.
        tmpVar.ViewOrder = 143
        tmpVar.Variable_Index = 63
        tmpVar.Category = "Stress"
        tmpVar.Description = "x effective stress"
        tmpVar.Variable_Viewed = "sxeff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sreff sets no dimension flag.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 144
        tmpVar.Variable_Index = 64
        tmpVar.Category = "Stress"
        tmpVar.Description = "r effective stress"
        tmpVar.Variable_Viewed = "sreff"

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' syeff names szeff as its companion. In 2D, SVCorePrimaryVarList swaps it with sxeff.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 145
        tmpVar.Variable_Index = 65
        tmpVar.Category = "Stress"
        tmpVar.Description = "y effective stress"
        tmpVar.Variable_Viewed = "syeff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "szeff"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' szeff is an effective-map key whose solver name is sz.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 146
        tmpVar.Variable_Index = 66
        tmpVar.Category = "Stress"
        tmpVar.Description = "z effective stress"
        tmpVar.Variable_Viewed = "szeff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s1eff is reached from solver s1 only when the analysis is not total-stress.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 151
        tmpVar.Variable_Index = 67
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective max principal stress"
        tmpVar.Variable_Viewed = "s1eff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s3eff is reached from solver s3 only when the analysis is not total-stress.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 152
        tmpVar.Variable_Index = 68
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective min principal stress"
        tmpVar.Variable_Viewed = "s3eff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' s2eff is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 153
        tmpVar.Variable_Index = 69
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective int principal stress"
        tmpVar.Variable_Viewed = "s2eff"

        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' i1eff is not a solver map key.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 155
        tmpVar.Variable_Index = 70
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective first invariant"
        tmpVar.Variable_Viewed = "i1eff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' saveeff shares ViewOrder 71 and, like save, is valid only for 2D.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 71
        tmpVar.Variable_Index = 81
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective average stress"
        tmpVar.Variable_Viewed = "saveeff"

        tmpVar.Two_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' puseff is the effective-map key for solver pus.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 156
        tmpVar.Variable_Index = 71
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective stress p (Lambe and Whitman 1969)"
        tmpVar.Variable_Viewed = "puseff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' pukeff is not a solver map key.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 157
        tmpVar.Variable_Index = 72
        tmpVar.Category = "Stress"
        tmpVar.Description = "effective stress p (Schofield & Wroth 1968)"
        tmpVar.Variable_Viewed = "pukeff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' From here to the end of this routine, entries keep ViewOrder -1 and Variable_Index 0.
        ' thet is valid for 2D and offers elevation and surface plots but not contour.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "angle of s1 plane w.r.t. x-axis"
        tmpVar.Variable_Viewed = "thet"

        tmpVar.Two_D = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' sthet carries the same flags as thet.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "angle of max. shear stress plane w.r.t. x-axis"
        tmpVar.Variable_Viewed = "sthet"

        tmpVar.Two_D = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' The direction-cosine entries set no dimension flag, so GetPlotVarDictionary never
        ' returns them for a vertical 1D, 2D or 3D model. Name lookups still find them.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s1 w.r.t. x-axis"
        tmpVar.Variable_Viewed = "thetx1"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thety1 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s1 w.r.t. y-axis"
        tmpVar.Variable_Viewed = "thety1"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thetz1 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s1 w.r.t. z-axis"
        tmpVar.Variable_Viewed = "thetz1"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thetx2 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s2 w.r.t. x-axis"
        tmpVar.Variable_Viewed = "thetx2"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thety2 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s2 w.r.t. y-axis"
        tmpVar.Variable_Viewed = "thety2"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thetz2 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s2 w.r.t. z-axis"
        tmpVar.Variable_Viewed = "thetz2"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thetx3 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s3 w.r.t. x-axis"
        tmpVar.Variable_Viewed = "thetx3"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thety3 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s3 w.r.t. y-axis"
        tmpVar.Variable_Viewed = "thety3"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' thetz3 carries the same flags as thetx1.
        tmpVar = New OneSVSolidVariable
        tmpVar.Category = "Secondary Stress"
        tmpVar.Description = "dir cos of s3 w.r.t. z-axis"
        tmpVar.Variable_Viewed = "thetz3"

        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"


        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Material property entries. Some also need SVFlux coupling, and two carry no plot flags at
    ''' all.
    ''' </summary>
    Private Shared Sub GenerateVariables_materialproperties()

        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' Stored under the key e. Its solver name is E, in the always-searched map.
        tmpVar.ViewOrder = 159
        tmpVar.Variable_Index = 74
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Young's Modulus"
        tmpVar.Variable_Viewed = "E"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' nu is valid everywhere and has unit type none.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 160
        tmpVar.Variable_Index = 75
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Poisson's Ratio"
        tmpVar.Variable_Viewed = "nu"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' G is stored under the key g and is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 161
        tmpVar.Variable_Index = 76
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Shear Modulus"
        tmpVar.Variable_Viewed = "G"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' K is stored under the key k and is not in any solver map.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 162
        tmpVar.Variable_Index = 77
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Bulk Modulus"
        tmpVar.Variable_Viewed = "K"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        ' Hms is stored under the key hms.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 166
        tmpVar.Variable_Index = 85
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Modulus of Elasticity wrt Matric Suction"
        tmpVar.Variable_Viewed = "Hms"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' m1s does not need SVFlux coupling, unlike m2s.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 167
        tmpVar.Variable_Index = 86
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Coefficient of Volume Change wrt Net Normal Stress"
        tmpVar.Variable_Viewed = "m1s"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' m2s is refused whenever the model lacks SVFlux coupling.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 168
        tmpVar.Variable_Index = 87
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Coefficient of Volume Change wrt Matric Suction"
        tmpVar.Variable_Viewed = "m2s"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"
        tmpVar.SVFluxNeeded = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' sp has dimension flags but no plot or file flags, so IsValid_ForPlotTypeIndex returns
        ' False for it under every index. Only name lookups reach it.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 169
        tmpVar.Variable_Index = 78
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "preconsolidation pressure"
        tmpVar.Variable_Viewed = "sp"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' speff carries the same flags as sp and is likewise never offered for a plot.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 170
        tmpVar.Variable_Index = 73
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "effective preconsolidation pressure"
        tmpVar.Variable_Viewed = "speff"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.UnitType = "stress"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

        'water compressibility coefficients
        tmpVar = New OneSVSolidVariable
        ' m1w shares ViewOrder 168 with m2s and needs SVFlux coupling.
        tmpVar.ViewOrder = 168
        tmpVar.Variable_Index = 387
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "Coefficient of Water Volume Change wrt Net Normal Stress"
        tmpVar.Variable_Viewed = "m1w"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"
        tmpVar.SVFluxNeeded = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' b1w needs SVFlux coupling, and its Description repeats its name.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 168
        tmpVar.Variable_Index = 388
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "b1w"
        tmpVar.Variable_Viewed = "b1w"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"
        tmpVar.SVFluxNeeded = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' b2w needs SVFlux coupling, like b1w.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 168
        tmpVar.Variable_Index = 389
        tmpVar.Category = "Material Properties"
        tmpVar.Description = "b2w"
        tmpVar.Variable_Viewed = "b2w"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.Surface = True

        tmpVar.AcuMesh = True
        tmpVar.Table = True
        tmpVar.Transfer = True
        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "none"
        tmpVar.SVFluxNeeded = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Deformed coordinate entries, matching the names ConvertDeformed produces.
    ''' </summary>
    Private Shared Sub GenerateVariables_Deformation()
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' Xm offers contour, elevation, history, AcuMesh and report, but not surface, table or
        ' transfer. It is not valid for vertical 1D.
        tmpVar.ViewOrder = 401
        tmpVar.Variable_Index = 401
        tmpVar.Category = "Coordinate"
        tmpVar.Description = "X deformed coordinate"
        tmpVar.Variable_Viewed = "Xm"

        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.History = True

        tmpVar.AcuMesh = True
        tmpVar.Report = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Ym is the deformed coordinate valid for vertical 1D, and its companion is Zm.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 402
        tmpVar.Variable_Index = 402
        tmpVar.Category = "Coordinate"
        tmpVar.Description = "Y deformed coordinate"
        tmpVar.Variable_Viewed = "Ym"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.History = True

        tmpVar.AcuMesh = True
        tmpVar.Report = True
        tmpVar.UnitType = "Length"

        tmpVar.CreateAs3D = True
        tmpVar.CreateAs3DVar = "Zm"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)


        ' Zm is 3D only.
        tmpVar = New OneSVSolidVariable
        tmpVar.ViewOrder = 403
        tmpVar.Variable_Index = 403
        tmpVar.Category = "Coordinate"
        tmpVar.Description = "Z deformed coordinate"
        tmpVar.Variable_Viewed = "Zm"

        tmpVar.Contour = True
        tmpVar.Three_D = True
        tmpVar.Elevation = True
        tmpVar.History = True

        tmpVar.Report = True
        tmpVar.AcuMesh = True
        tmpVar.UnitType = "Length"

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)

    End Sub

    ''' <summary>
    ''' Registers a single entry, su.
    ''' </summary>
    Private Shared Sub GenerateVariables_UndrainedPeakShearStrength()
        Dim tmpVar As OneSVSolidVariable

        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' su shares ViewOrder 1 with Initial Mesh, and it is refused whenever the model lacks
        ' SVFlux coupling.
        tmpVar.ViewOrder = 1
        tmpVar.Variable_Index = 450
        tmpVar.Category = "Stress"
        tmpVar.Description = "undrained peak shear strength"
        tmpVar.Variable_Viewed = "su"

        tmpVar.One_DY = True
        tmpVar.Two_D = True
        tmpVar.Three_D = True

        tmpVar.Contour = True
        tmpVar.Elevation = True
        tmpVar.History = True

        tmpVar.AcuMesh = True
        tmpVar.Report = True
        tmpVar.UnitType = "stress"
        tmpVar.SVFluxNeeded = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)
    End Sub

    ''' <summary>
    ''' Registers a single entry, Yu.
    ''' </summary>
    Private Shared Sub GenerateVariables_UndeformedHeight()
        Dim tmpVar As OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        tmpVar = New OneSVSolidVariable
        ' Yu is valid only for vertical 1D. It offers only REPORT and HISTORY, and
        ' IsValid_ForPlotTypeIndex limits both to AtGroundSurface.
        tmpVar.ViewOrder = 1
        tmpVar.Variable_Index = 460
        tmpVar.Category = "Coordinate"
        tmpVar.Description = "undeformed height"
        tmpVar.Variable_Viewed = "Yu"

        tmpVar.One_DY = True

        tmpVar.Report = True
        tmpVar.History = True
        tmpVar.UnitType = "Length"
        tmpVar.NoSolverCalculationRequired = True

        SolidVariables.VariableList.Add(tmpVar)
        SolidVariables._SolidVarDictionary.Add(tmpVar.Variable_Viewed.ToLower(), tmpVar)
    End Sub


#End Region

End Class
End Namespace
