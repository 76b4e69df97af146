Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels.SVAirFlow
''' <summary>
''' Holds only shared state and shared methods, with no instance members of its own, so callers use
''' it through the class name.
''' </summary>
Public Class AirFlowVariables
    ''' <summary>
    ''' Describes one plottable variable as a set of public fields. Its validity methods read only
    ''' these fields and the model source passed in, so a descriptor gives the same answers as long
    ''' as its fields are left alone. The defaults matter: an entry is valid for transient models
    ''' unless Transient is cleared, and is valid for steady-state models only when SteadyState is
    ''' set.
    ''' </summary>
    Public Class OneSVAirFlowVariable
        ''' <summary>
        ''' Numeric id matched by GetOneVariable(Integer). It is not unique in the table: 45, 46,
        ''' 47, 48, 49, 61, 62 and 65 each appear twice, and the integer lookup returns the first
        ''' entry in registration order.
        ''' </summary>
        Public Variable_Index As Integer
        ''' <summary>
        ''' Grouping label stored as literal English text, unlike Description, which passes through
        ''' translation; returned by GetVariableCategory.
        ''' </summary>
        Public Category As String = ""
        Public Description As String = ""
        ''' <summary>
        ''' Name used as the lookup key after lower-casing, and the text callers pass to every
        ''' name-based getter. It has no default, so each entry must set it before being added,
        ''' because the constructor calls ToLower on it. Pair names such as "fluxax,fluxay" are
        ''' single keys, not lists that the getters split.
        ''' </summary>
        Public Variable_Viewed As String
        ''' <summary>
        ''' System-type flags read by IsValid_ForSystem. One_DX answers ONE_DIMENSION_H, One_DY
        ''' answers ONE_DIMENSION_V, Two_D answers TWO_DIMMENSION, Plan answers PLAN_2D,
        ''' Axisymmetric answers AXISMMETRIC and Three_D answers THREE_DIMMENSION. All of them start
        ''' False, so an entry that sets none of them is rejected for all six of these system types.
        ''' </summary>
        Public One_DX As Boolean = False
        Public One_DY As Boolean = False
        Public Two_D As Boolean = False
        Public Plan As Boolean = False
        Public Axisymmetric As Boolean = False
        Public Three_D As Boolean = False
        ''' <summary>
        ''' Transient starts True and SteadyState starts False. Every entry is therefore shown for
        ''' transient models unless Transient is cleared, and only entries that set SteadyState are
        ''' shown for steady-state models. IsValid_ForTransient reads exactly one of the two.
        ''' </summary>
        Public Transient As Boolean = True
        Public SteadyState As Boolean = False
        ''' <summary>
        ''' Plot-kind flags read by IsValid_ForPlotTypeIndex. Contour, Elevation, Vector, Surface
        ''' and Grid each answer one PLOT_INDEX directly. In this table Vector is set only on the
        ''' two-component names, and Grid is never set.
        ''' </summary>
        Public Contour As Boolean = False
        Public Elevation As Boolean = False
        Public Vector As Boolean = False
        Public Surface As Boolean = False
        Public Grid As Boolean = False
        ''' <summary>
        ''' AcuMesh, Table and Transfer can only reject: when True, they let the request fall
        ''' through to the final Return True of IsValid_ForPlotTypeIndex.
        ''' </summary>
        Public AcuMesh As Boolean = False
        Public Table As Boolean = False
        Public Transfer As Boolean = False
        ''' <summary>
        ''' Report and History are necessary but not sufficient. After either passes, AreaVolume and
        ''' AreaVolumeONLY decide based on the requested PLOT_TYPES value.
        ''' </summary>
        Public Report As Boolean = False
        Public History As Boolean = False
        ''' <summary>
        ''' Passed through GetVariableRESOLVE; no check in this class depends on it.
        ''' </summary>
        Public RESOLVE As Boolean = False
        Public Threshold As Boolean = False
        ''' <summary>
        ''' Read back through GetVariableNeedsCT and GetVariableNeedsGs; the filtering methods here
        ''' ignore both.
        ''' </summary>
        Public Need_CT As Boolean = False
        Public Need_Gs As Boolean = False
        ''' <summary>
        ''' AreaVolume admits the entry to Volume_Area report or history plots, and AreaVolumeONLY
        ''' removes it from every other report or history plot type. An entry with both set appears
        ''' under those two plot indexes only for Volume_Area. An entry with neither set appears
        ''' there only for other plot types.
        ''' </summary>
        Public AreaVolume As Boolean = False
        Public AreaVolumeONLY As Boolean = False
        ''' <summary>
        ''' Free-text unit category. Values in the table include "stress", "Length", "length",
        ''' "velocity", "fluxperarea", "massflux" and "none", so letter case is not uniform.
        ''' </summary>
        Public UnitType As String = ""
        ''' <summary>
        ''' Name maps to the matching variable in another geometry.
        ''' CreateAsAxisymmetric/CreateAsAxiVar point a 2D name to its axisymmetric form (kax to
        ''' kar). CreateAs2DFromAxi/CreateAs2DFromAxiVar point back (kar to kax).
        ''' CreateAs3D/CreateAs3DVar point a y-named variable to its z-named form (kay to kaz). The
        ''' name strings stay empty on entries that do not set them, and the getters return them as
        ''' stored.
        ''' </summary>
        Public CreateAsAxisymmetric As Boolean = False
        Public CreateAsAxiVar As String = ""
        Public CreateAs3D As Boolean = False
        Public CreateAs3DVar As String = ""
        Public CreateAs2DFromAxi As Boolean = False
        Public CreateAs2DFromAxiVar As String = ""
        ''' <summary>
        ''' Set only on ua0 and ha0; read by GetVariableIsInitial.
        ''' </summary>
        Public IsInitial As Boolean = False
        ''' <summary>
        ''' FlexPDE and SVCore default to True and no entry registered here changes them. Fehm
        ''' defaults to False and is switched on for a subset, such as ua, ha, Te and the
        ''' permeability and flux entries.
        ''' </summary>
        Public FlexPDE As Boolean = True
        Public SVCore As Boolean = True
        Public Fehm As Boolean = False

        ''' <summary>
        ''' Answers whether the entry fits the model as a whole, regardless of plot kind: the system
        ''' type must be one the entry supports, and then the time mode must match. Both checks read
        ''' SystemType and TransientProblem directly from the source, so it must not be Nothing.
        ''' IsValid_ForPlotTypeIndex calls this first, so every plot query inherits both rules.
        ''' </summary>
        Public Function IsValid_ForModelSettings(svDataSource As SYMENIAFrontEndModelSource) As Boolean
            ' Tests the geometry first, so the time-mode check below runs only for supported
            ' system types; this order does not change the Boolean result.
            If IsValid_ForSystem(svDataSource.SystemType) = False Then
                Return False
            End If

            ' Reached only when the system check passed. For example, kar in an axisymmetric
            ' steady-state model passes here because it sets SteadyState, while ua0 in the same
            ' model fails because its SteadyState stays False.
            If IsValid_ForTransient(svDataSource.TransientProblem) = False Then
                Return False
            End If

            Return True

        End Function
        ''' <summary>
        ''' Maps each recognised system type to one flag and rejects the entry when that flag is
        ''' False.
        ''' </summary>
        Private Function IsValid_ForSystem(theSystem As SYSTEM_TYPE) As Boolean
            ' A system type not named in these cases falls past End Select and returns True. A new
            ' SYSTEM_TYPE member would therefore admit every entry until a case for it is added.
            Select Case theSystem
                Case SYSTEM_TYPE.AXISMMETRIC
                    If Axisymmetric = False Then
                        Return False
                    End If

                ' The vertical one-dimensional type reads One_DY and the horizontal type reads
                ' One_DX. Swapping them would show kay-style entries in horizontal models and
                ' kax-style entries in vertical ones.
                Case SYSTEM_TYPE.ONE_DIMENSION_V
                    If One_DY = False Then
                        Return False
                    End If

                Case SYSTEM_TYPE.ONE_DIMENSION_H
                    If One_DX = False Then
                        Return False
                    End If

                Case SYSTEM_TYPE.PLAN_2D
                    If Plan = False Then
                        Return False
                    End If

                Case SYSTEM_TYPE.THREE_DIMMENSION
                    If Three_D = False Then
                        Return False
                    End If

                Case SYSTEM_TYPE.TWO_DIMMENSION
                    If Two_D = False Then
                        Return False
                    End If

            End Select

            Return True

        End Function
        ''' <summary>
        ''' Returns the flag for the model's time mode rather than combining the two flags. An entry
        ''' with both flags set passes either way, while one with only Transient set (the default)
        ''' is hidden from steady-state models.
        ''' </summary>
        Private Function IsValid_ForTransient(blnTransient As Boolean) As Boolean

            ' TransientProblem True selects the Transient flag.
            If blnTransient = True Then
                Return Transient
            End If

            ' Otherwise the model is steady-state and only SteadyState counts.
            Return SteadyState

        End Function
        ''' <summary>
        ''' Decides whether an entry may be listed for one plot index and plot type. Model settings
        ''' are checked first; the Select then either returns a flag directly or, for the
        ''' file-output groups, falls through to the final True. Example: meshspacing asked for
        ''' REPORT with a type other than Volume_Area passes Report, skips the AreaVolume branch and
        ''' returns Not AreaVolumeONLY, which is True. Asked with Volume_Area, it returns
        ''' AreaVolume, which is False.
        ''' </summary>
        Public Function IsValid_ForPlotTypeIndex(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As PLOT_INDEX, thePlotType As PLOT_TYPES) As Boolean
            ' Failing the model check rejects the entry for every plot index, so an entry unsuited
            ' to the geometry or time mode never reaches the plot flags.
            If IsValid_ForModelSettings(svDataSource) = False Then
                Return False
            End If
            Select Case theTypeIndex
                ' These five indexes ignore thePlotType and return their single flag.
                Case PLOT_INDEX.CONTOUR
                    Return Contour

                Case PLOT_INDEX.ELEVATION
                    Return Elevation

                Case PLOT_INDEX.VECTOR
                    Return Vector

                Case PLOT_INDEX.SURFACE
                    Return Surface

                ' No entry in this table sets Grid, so this case yields False for every registered
                ' variable.
                Case PLOT_INDEX.GRID_MESH
                    Return Grid

                ' For the Area entry, REPORT with Volume_Area finds Report True and then returns
                ' AreaVolume, which is True. REPORT with any other type returns Not
                ' AreaVolumeONLY, which is False.
                Case PLOT_INDEX.REPORT
                    If Report = False Then
                        Return False
                    End If

                    If thePlotType = PLOT_TYPES.Volume_Area Then
                        Return AreaVolume
                    End If

                    Return Not AreaVolumeONLY

                ' Same rules as REPORT. Most field entries, such as ua and kax, set History but
                ' neither area flag, so they appear in history plots of every type except
                ' Volume_Area.
                Case PLOT_INDEX.HISTORY
                    If History = False Then
                        Return False
                    End If

                    If thePlotType = PLOT_TYPES.Volume_Area Then
                        Return AreaVolume
                    End If

                    Return Not AreaVolumeONLY

                ' Cases from here on only reject; entries that pass leave the Select and reach the
                ' final Return True.
                Case PLOT_INDEX.ACUMESH_FILE
                    If AcuMesh = False Then
                        Return False
                    End If

                Case PLOT_INDEX.TABLE_FILE
                    If Table = False Then
                        Return False
                    End If

                ' TRANSFER_FILE, SVHEAT_VWC and PRIMARY_IC share the one Transfer flag, so setting
                ' Transfer admits an entry to all three together.
                Case PLOT_INDEX.TRANSFER_FILE, PLOT_INDEX.SVHEAT_VWC, PLOT_INDEX.PRIMARY_IC
                    If Transfer = False Then
                        Return False
                    End If

                ' Any plot index not listed, including members added to PLOT_INDEX later, admits
                ' nothing.
                Case Else
                    Return False
            End Select

            ' Reached only from the AcuMesh, Table and Transfer groups after their flag test
            ' passed.
            Return True


        End Function
    End Class
    ''' <summary>
    ''' Stores every descriptor in registration order; the plot filter and the integer lookup scan
    ''' it. Items are untyped and both loops cast them with CType, so any other type placed here
    ''' would throw InvalidCastException there.
    ''' </summary>
    Private Shared _AirFlowVariableList As New ArrayList
    ''' <summary>
    ''' Name index over the same objects as the list, keyed by lower-cased Variable_Viewed. Every
    ''' name getter relies on the constructor adding each entry to both collections.
    ''' </summary>
    Private Shared _AirFlowVarDictionary As New Dictionary(Of String, OneSVAirFlowVariable)
    ''' <summary>
    ''' Returns the shared list object itself, so anything a caller adds or removes changes what
    ''' GetPlotVarDictionary and GetOneVariable(Integer) see, without updating the dictionary.
    ''' </summary>
    Public Shared ReadOnly Property VariableList As ArrayList
        Get
            Return _AirFlowVariableList
        End Get

    End Property
    ''' <summary>
    ''' Returns the shared dictionary itself. Its keys are lower case, so callers indexing it
    ''' directly must lower-case their name, as the getters here do.
    ''' </summary>
    Public Shared Function GetVarDictionary() As Dictionary(Of String, OneSVAirFlowVariable)
        Return _AirFlowVarDictionary
    End Function
    ''' <summary>
    ''' Builds a new name-sorted dictionary of the entries valid for this model, plot index and plot
    ''' type, so callers can list them in key order. Example: for an axisymmetric transient model
    ''' and CONTOUR, kar and ua0 are included, while kax is dropped because its Axisymmetric flag is
    ''' False. In the steady-state version of that model ua0 drops out as well. When nothing
    ''' qualifies, an empty dictionary is returned.
    ''' </summary>
    Public Shared Function GetPlotVarDictionary(svDataSource As SYMENIAFrontEndModelSource, theTypeIndex As PLOT_INDEX, thePlotType As PLOT_TYPES) As SortedDictionary(Of String, OneSVAirFlowVariable)
        ' Ordered by the lower-cased key with the default String comparer, not by Variable_Index
        ' or registration order.
        Dim GVDic As New SortedDictionary(Of String, OneSVAirFlowVariable)

        Dim theVar As OneSVAirFlowVariable
        ' Iterates in registration order; for an empty list the loop body never runs and the empty
        ' dictionary is returned.
        For i As Integer = 0 To VariableList.Count - 1
            theVar = CType(VariableList(i), OneSVAirFlowVariable)
            If theVar.IsValid_ForPlotTypeIndex(svDataSource, theTypeIndex, thePlotType) = True Then
                ' Add throws on a duplicate key. That cannot happen here, because the constructor
                ' already required unique lower-case names when it filled the shared dictionary.
                GVDic.Add(theVar.Variable_Viewed.ToLower, theVar)
            End If
        Next i

        Return GVDic

    End Function
    ''' <summary>
    ''' Case-insensitive because the argument is lower-cased; the argument must not be Nothing,
    ''' since ToLower is called on it. Returns Nothing for an unregistered name, so callers must
    ''' test the result before reading its fields.
    ''' </summary>
    Public Shared Function GetOneVariable(strVariableViewed As String) As OneSVAirFlowVariable

        ' Checking ContainsKey first keeps the indexer from throwing KeyNotFoundException on
        ' unknown names; every getter below uses the same guard.
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Scans in registration order and returns the first entry whose Variable_Index matches.
    ''' Because indices repeat, some entries cannot be reached this way: 45 returns ua0norm, never
    ''' gradax, and 61 returns va, never meshspacing. Returns Nothing when no entry matches, for
    ''' example for 27, which no entry uses.
    ''' </summary>
    Public Shared Function GetOneVariable(intVariableID As Integer) As OneSVAirFlowVariable

        For i As Integer = 0 To VariableList.Count - 1
            Dim theVariable As OneSVAirFlowVariable
            theVariable = CType(VariableList(i), OneSVAirFlowVariable)
            ' First match wins; later entries with the same index are never examined.
            If theVariable.Variable_Index = intVariableID Then
                Return theVariable
            End If
        Next i

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the translated text captured when the constructor ran, or an empty string for an
    ''' unknown name.
    ''' </summary>
    Public Shared Function GetVariableDescription(strVariableViewed As String) As String
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).Description
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Returns the literal category text, such as "Air Pressure", or an empty string for an unknown
    ''' name.
    ''' </summary>
    Public Shared Function GetVariableCategory(strVariableViewed As String) As String
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).Category
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Unknown names give an empty string; every registered entry sets a unit type.
    ''' </summary>
    Public Shared Function GetVariableUnitType(strVariableViewed As String) As String
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).UnitType
        End If
        Return ""

    End Function
    ''' <summary>
    ''' False both for unregistered names and for every registered entry other than ua0 and ha0.
    ''' </summary>
    Public Shared Function GetVariableIsInitial(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).IsInitial
        End If
        Return False
    End Function

    ''' <summary>
    ''' RESOLVE is set on ua, ha, Te and the single-component permeability, flux, velocity,
    ''' mass-flux and gradient entries, but not on their log10, magnitude or pair forms. Unknown
    ''' names give False.
    ''' </summary>
    Public Shared Function GetVariableRESOLVE(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).RESOLVE
        End If
        Return False
    End Function
    ''' <summary>
    ''' True for 2D-side names that have an axisymmetric counterpart, such as kax, kay, fluxax, vay
    ''' and the 2D and 3D pair names; False for unknown names.
    ''' </summary>
    Public Shared Function GetVariableCreateAsAxisymmetric(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).CreateAsAxisymmetric
        End If
        Return False
    End Function
    ''' <summary>
    ''' Unlike the Boolean getters, an unknown name comes back unchanged, in its original casing, so
    ''' a caller can translate names without checking first. A registered name with no axisymmetric
    ''' map returns its empty CreateAsAxiVar instead. Example: "KAX" returns "kar", an unregistered
    ''' "abc" returns "abc", and "ua" returns an empty string.
    ''' </summary>
    Public Shared Function GetVariableCreateAsAxiVar(strVariableViewed As String) As String
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).CreateAsAxiVar
        End If
        Return strVariableViewed
    End Function

    ''' <summary>
    ''' True only for kay, fluxay, vay, qy and graday; each maps to the matching z name.
    ''' </summary>
    Public Shared Function GetVariableCreateAs3D(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).CreateAs3D
        End If
        Return False

    End Function
    ''' <summary>
    ''' Same fallback as GetVariableCreateAsAxiVar: unknown names return unchanged, and registered
    ''' names without a 3D map return an empty string. Example: "kay" gives "kaz", while "kax" gives
    ''' an empty string.
    ''' </summary>
    Public Shared Function GetVariableCreateAs3DVar(strVariableViewed As String) As String
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).CreateAs3DVar
        End If
        Return strVariableViewed

    End Function

    ''' <summary>
    ''' True for axisymmetric-side names such as kar, kaz and "fluxar,fluxaz", and also for va and
    ''' "vax,vay", which set the flag too; False for unknown names.
    ''' </summary>
    Public Shared Function GetVariableCreateAs2DFromAxi(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).CreateAs2DFromAxi
        End If
        Return False

    End Function
    ''' <summary>
    ''' Example: "kaz" gives "kay" and "qr,qz" gives "qx,qy". Unknown names return unchanged, and
    ''' registered names without this map return an empty string.
    ''' </summary>
    Public Shared Function GetVariableCreateAs2DFromAxiVar(strVariableViewed As String) As String
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).CreateAs2DFromAxiVar
        End If
        Return strVariableViewed

    End Function
    ''' <summary>
    ''' True only for gwc, Gs, uwt, pt and pd; False for every other name, including unknown ones.
    ''' </summary>
    Public Shared Function GetVariableNeedsGs(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).Need_Gs
        End If
        Return False
    End Function

    ''' <summary>
    ''' True for ha0, ha, hadiff, Te, the velocity and mass-flux entries, and pma; False for unknown
    ''' names.
    ''' </summary>
    Public Shared Function GetVariableNeedsCT(strVariableViewed As String) As Boolean
        If _AirFlowVarDictionary.ContainsKey(strVariableViewed.ToLower) Then
            Return _AirFlowVarDictionary(strVariableViewed.ToLower).Need_CT
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs once, before the first use of any shared member, and fills both collections. Each block
    ''' creates a new descriptor, sets only the fields that differ from the defaults, then appends
    ''' it to the list and inserts it into the dictionary. Registration order decides the results of
    ''' GetOneVariable(Integer). A repeated lower-case name would make Dictionary.Add throw
    ''' ArgumentException, which aborts type initialisation and makes every later use of the class
    ''' throw TypeInitializationException.
    ''' </summary>
    Shared Sub New()

        ' Descriptions go through GlobalSettings.Language.Translate here, so each Description
        ' holds whatever translation was current when the type was first used.
        Dim OneAirFlowVar As OneSVAirFlowVariable = New OneSVAirFlowVariable()

        ' ua0 (index 1) is offered in all six system types but only for transient models, since
        ' SteadyState stays False. It is one of only two entries with IsInitial set.
        OneAirFlowVar.Variable_Index = 1
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("InitialPoreAirPressure")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "ua0"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"
        OneAirFlowVar.IsInitial = True

        ' Both collections must receive the entry. Leaving it out of the list hides it from plot
        ' filtering and integer lookup; leaving it out of the dictionary hides it from every name
        ' getter.
        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        ' A new instance is required before fields are set: both collections hold references, so
        ' reusing the previous object would overwrite the entry just registered.
        OneAirFlowVar = New OneSVAirFlowVariable()


        ' ua is like ua0 but is also valid for steady-state models and sets RESOLVE, Threshold and
        ' Fehm; it is the only entry with Threshold set.
        OneAirFlowVar.Variable_Index = 2
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("PoreAirPressure")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "ua"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Threshold = True
        OneAirFlowVar.UnitType = "stress"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' uadiff: all six systems, transient only, with the standard field, file and history
        ' plots.
        OneAirFlowVar.Variable_Index = 3
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("uaDifference")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "uadiff"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' ua0norm shares index 45 with gradax further down; because it is registered first, it is
        ' the entry GetOneVariable(45) returns. Transient only.
        OneAirFlowVar.Variable_Index = 45
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("InitialNormalizedAirPressure")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "ua0norm"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' uanorm: index 46 is reused by gradar later. Unlike ua0norm, it is also valid in
        ' steady-state models.
        OneAirFlowVar.Variable_Index = 46
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("NormalizedAirPressure")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "uanorm"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' patm: index 47 also appears on graday. Offered for both time modes in all six system
        ' types.
        OneAirFlowVar.Variable_Index = 47
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_AtmosphericPressure", Nothing)
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "patm"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' uabsnorm: all six systems, both time modes, with the standard field, file and history
        ' plots.
        OneAirFlowVar.Variable_Index = 68
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("NormalizedAbsoluteAirPressure")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "uabsnorm"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)


        OneAirFlowVar = New OneSVAirFlowVariable()

        ' ha0: a transient-only initial value with Need_CT and unit type "Length"; its IsInitial
        ' flag makes GetVariableIsInitial report True.
        OneAirFlowVar.Variable_Index = 4
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("InitialPneumaticHead")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "ha0"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.UnitType = "Length"
        OneAirFlowVar.IsInitial = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' ha: valid for both time modes in all six systems, with RESOLVE, Need_CT and Fehm set.
        OneAirFlowVar.Variable_Index = 5
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("PneumaticHead")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "ha"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.UnitType = "Length"
        OneAirFlowVar.Fehm = True
        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' hadiff: transient only, with Need_CT, in all six systems.
        OneAirFlowVar.Variable_Index = 6
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("PneumaticHeadDifference")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "hadiff"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.UnitType = "Length"
        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Registered as "Sa" but stored under "sa", so any casing resolves to it, while "Sat"
        ' below stays a separate key.
        OneAirFlowVar.Variable_Index = 7
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_DegreeOfSaturationOfAir")
        OneAirFlowVar.Category = "Degree Of Saturation"
        OneAirFlowVar.Variable_Viewed = "Sa"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "none"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()


        ' Te, stored as "te": both time modes, with RESOLVE and Need_CT set.
        OneAirFlowVar.Variable_Index = 8
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("Temperature")
        OneAirFlowVar.Category = "Temperature"
        OneAirFlowVar.Variable_Viewed = "Te"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.UnitType = "temperature"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Te0 sets no system or plot flags, so IsValid_ForPlotTypeIndex rejects it for every plot
        ' index and it never appears in GetPlotVarDictionary. It can still be reached through the
        ' name getters; for example, GetVariableUnitType("Te0") gives "temperature".
        OneAirFlowVar.Variable_Index = 69
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("Initial Temperature")
        OneAirFlowVar.Category = "Temperature"
        OneAirFlowVar.Variable_Viewed = "Te0"
        OneAirFlowVar.UnitType = "temperature"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)


        OneAirFlowVar = New OneSVAirFlowVariable()

        ' kax is offered for horizontal 1D, 2D, plan and 3D models, but not for vertical 1D or
        ' axisymmetric ones. In axisymmetric models, callers are pointed to kar through
        ' CreateAsAxiVar.
        OneAirFlowVar.Variable_Index = 9
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "kax"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "kar"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' log10(kax) mirrors kax, including a key with parentheses, but leaves RESOLVE False; its
        ' axisymmetric counterpart is log10(kar).
        OneAirFlowVar.Variable_Index = 10
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("logXAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "log10(kax)"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "log10(kar)"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' kar: axisymmetric only. Its CreateAs2DFromAxiVar points back to kax, completing the pair
        ' with kax's CreateAsAxiVar.
        OneAirFlowVar.Variable_Index = 11
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "kar"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "kax"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' log10(kar): axisymmetric only, mapping back to log10(kax).
        OneAirFlowVar.Variable_Index = 12
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("logRAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "log10(kar)"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "log10(kax)"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' kay: vertical 1D, 2D, plan and 3D. It is the only permeability entry with both a 3D map
        ' and an axisymmetric map, and both point to kaz.
        OneAirFlowVar.Variable_Index = 13
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "kay"
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs3D = True
        OneAirFlowVar.CreateAs3DVar = "kaz"
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "kaz"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' log10(kay) maps to log10(kaz) for axisymmetric models but has no 3D map, so
        ' GetVariableCreateAs3D returns False for it.
        OneAirFlowVar.Variable_Index = 14
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("logYAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "log10(kay)"
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "log10(kaz)"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()
        ' kaz: axisymmetric and 3D only; maps back to kay when axisymmetric output is converted to
        ' 2D.
        OneAirFlowVar.Variable_Index = 15
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("ZAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "kaz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "kay"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' log10(kaz): axisymmetric and 3D, mapping back to log10(kay).
        OneAirFlowVar.Variable_Index = 16
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("logZAirPermeability")
        OneAirFlowVar.Category = "Air Permeability"
        OneAirFlowVar.Variable_Viewed = "log10(kaz)"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "log10(kay)"
        OneAirFlowVar.UnitType = "velocity"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' fluxax follows the kax pattern: horizontal 1D, 2D, plan and 3D, with RESOLVE set and
        ' fluxar as its axisymmetric form.
        OneAirFlowVar.Variable_Index = 17
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxax"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "fluxar"
        OneAirFlowVar.UnitType = "fluxperarea"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' fluxar: axisymmetric only, mapping back to fluxax.
        OneAirFlowVar.Variable_Index = 18
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxar"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "fluxax"
        OneAirFlowVar.UnitType = "fluxperarea"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' fluxay follows the kay pattern, with both the 3D map and the axisymmetric map pointing
        ' to fluxaz.
        OneAirFlowVar.Variable_Index = 19
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxay"
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs3D = True
        OneAirFlowVar.CreateAs3DVar = "fluxaz"
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "fluxaz"
        OneAirFlowVar.UnitType = "fluxperarea"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' fluxaz: axisymmetric and 3D, mapping back to fluxay.
        OneAirFlowVar.Variable_Index = 20
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("ZAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxaz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "fluxay"
        OneAirFlowVar.UnitType = "fluxperarea"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' fluxa: 2D, plan and 3D only, so it is absent from 1D and axisymmetric models; it has no
        ' RESOLVE and no name maps.
        OneAirFlowVar.Variable_Index = 21
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("AirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxa"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "fluxperarea"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Two-component key used only for VECTOR plots. It sets no Contour, Surface, table, file
        ' or History flag, so every other plot index rejects it.
        OneAirFlowVar.Variable_Index = 22
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XYAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxax,fluxay"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "fluxar,fluxaz"
        OneAirFlowVar.UnitType = "fluxperarea"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()


        ' Axisymmetric vector pair; its CreateAs2DFromAxiVar gives the 2D pair "fluxax,fluxay".
        OneAirFlowVar.Variable_Index = 23
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RZAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxar,fluxaz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "fluxax,fluxay"
        OneAirFlowVar.UnitType = "fluxperarea"
        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only vector pair; for axisymmetric models it maps to the same "fluxar,fluxaz" as the
        ' other flux pairs.
        OneAirFlowVar.Variable_Index = 24
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XZAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxax,fluxaz"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "fluxar,fluxaz"
        OneAirFlowVar.UnitType = "fluxperarea"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only vector pair, also mapping to "fluxar,fluxaz".
        OneAirFlowVar.Variable_Index = 25
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YZAirFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "fluxay,fluxaz"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "fluxar,fluxaz"
        OneAirFlowVar.UnitType = "fluxperarea"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vax follows the kax pattern and adds Need_CT, with var as its axisymmetric form; Fehm
        ' stays False on the velocity entries.
        OneAirFlowVar.Variable_Index = 57
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "vax"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "var"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' var: axisymmetric only, mapping back to vax.
        OneAirFlowVar.Variable_Index = 58
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "var"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "vax"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vay follows the kay pattern and adds Need_CT; its 3D and axisymmetric maps both give
        ' vaz.
        OneAirFlowVar.Variable_Index = 59
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "vay"
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs3D = True
        OneAirFlowVar.CreateAs3DVar = "vaz"
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "vaz"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vaz: axisymmetric and 3D, mapping back to vay.
        OneAirFlowVar.Variable_Index = 60
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("ZAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "vaz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "vay"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' va: 2D, plan and 3D with the standard plots. Index 61 is reused by meshspacing, and
        ' GetOneVariable(61) returns this entry.
        OneAirFlowVar.Variable_Index = 61
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("AirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "va"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "vay"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vax,vay: a vector pair for 2D, plan and 3D, with "var,vaz" as its axisymmetric form.
        ' Index 62 is also used by pma, and this entry is the one GetOneVariable(62) returns.
        OneAirFlowVar.Variable_Index = 62
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XYAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "vax,vay"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "vay"
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "var,vaz"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Axisymmetric vector pair mapping back to "vax,vay".
        OneAirFlowVar.Variable_Index = 63
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RZAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "var,vaz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "vax,vay"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only vector pair with axisymmetric form "var,vaz".
        OneAirFlowVar.Variable_Index = 64
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XZAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "vax,vaz"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "var,vaz"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only vector pair. Index 65 is shared with Sinka, and this earlier entry is the one
        ' GetOneVariable(65) returns.
        OneAirFlowVar.Variable_Index = 65
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YZAirVelocity")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "vay,vaz"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "var,vaz"
        OneAirFlowVar.UnitType = "velocity"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)


        OneAirFlowVar = New OneSVAirFlowVariable()

        ' qx follows the kax pattern with Need_CT, unit "massflux" and axisymmetric form qr. Index
        ' 48 repeats on gradaz, which GetOneVariable(48) therefore never returns.
        OneAirFlowVar.Variable_Index = 48
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qx"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "qr"
        OneAirFlowVar.UnitType = "massflux"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' qr: axisymmetric only, mapping back to qx; index 49 also belongs to gradienta.
        OneAirFlowVar.Variable_Index = 49
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qr"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "qx"
        OneAirFlowVar.UnitType = "massflux"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' qy follows the kay pattern; its 3D and axisymmetric maps both give qz.
        OneAirFlowVar.Variable_Index = 50
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qy"
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs3D = True
        OneAirFlowVar.CreateAs3DVar = "qz"
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "qz"
        OneAirFlowVar.UnitType = "massflux"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' qz: axisymmetric and 3D, mapping back to qy.
        OneAirFlowVar.Variable_Index = 51
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("ZMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "qy"
        OneAirFlowVar.UnitType = "massflux"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' q: 2D, plan and 3D only, with Need_CT and no name maps.
        OneAirFlowVar.Variable_Index = 52
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("MassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "q"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.UnitType = "massflux"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Mass-flux vector pair for 2D, plan and 3D, with axisymmetric form "qr,qz".
        OneAirFlowVar.Variable_Index = 53
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XYMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qx,qy"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "qr,qz"
        OneAirFlowVar.UnitType = "massflux"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Axisymmetric mass-flux pair mapping back to "qx,qy".
        OneAirFlowVar.Variable_Index = 54
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("RZMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qr,qz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "qx,qy"
        OneAirFlowVar.UnitType = "massflux"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only pair with axisymmetric form "qr,qz".
        OneAirFlowVar.Variable_Index = 55
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("XZMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qx,qz"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "qr,qz"
        OneAirFlowVar.UnitType = "massflux"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)


        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only pair, also mapping to "qr,qz".
        OneAirFlowVar.Variable_Index = 56
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("YZMassFlux")
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "qy,qz"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Vector = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "qr,qz"
        OneAirFlowVar.UnitType = "massflux"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)


        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vwc: all six systems, both time modes, standard plots, unit "none".
        OneAirFlowVar.Variable_Index = 26
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_VolumetricWaterContent", Nothing)
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "vwc"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "none"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' gwc has the same availability as vwc but sets Need_Gs, so GetVariableNeedsGs reports
        ' True for it.
        OneAirFlowVar.Variable_Index = 28
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("GravimetricWaterContent")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "gwc"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_Gs = True
        OneAirFlowVar.UnitType = "none"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vac: same availability as vwc, without Need_Gs.
        OneAirFlowVar.Variable_Index = 29
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("Volumetric Air Content")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "vac"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "none"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Registered as "Gs" and stored as "gs"; it sets Need_Gs.
        OneAirFlowVar.Variable_Index = 30
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("SpecificGravity")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "Gs"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_Gs = True
        OneAirFlowVar.UnitType = "none"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' vr: all six systems, both time modes, unit "none".
        OneAirFlowVar.Variable_Index = 31
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_VoidRatio", Nothing)
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "vr"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "none"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        OneAirFlowVar.Variable_Index = 32
        ' uwt: sets Need_Gs, with unit "unitweight".
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_TotalUnitWeight", Nothing)
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "uwt"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_Gs = True
        OneAirFlowVar.UnitType = "unitweight"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' pt: sets Need_Gs and Fehm, with unit "density".
        OneAirFlowVar.Variable_Index = 33
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TotalDensity")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "pt"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_Gs = True
        OneAirFlowVar.UnitType = "density"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' pd: sets Need_Gs with unit "density"; Fehm stays False.
        OneAirFlowVar.Variable_Index = 34
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("DryDensity1")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "pd"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_Gs = True
        OneAirFlowVar.UnitType = "density"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Stored as "sat", a separate key from "sa" registered earlier, so the two names never
        ' collide despite their shared prefix.
        OneAirFlowVar.Variable_Index = 35
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("DegreeAirSaturation")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "Sat"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "none"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' n: a single-letter key; lookups match it exactly after lower-casing, so "N" also
        ' resolves here.
        OneAirFlowVar.Variable_Index = 36
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("Porosity")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "n"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "none"
        OneAirFlowVar.Fehm = True

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Area: every system type except 3D. It is offered only for REPORT and HISTORY, and,
        ' because both AreaVolume and AreaVolumeONLY are set, only when the plot type is
        ' Volume_Area.
        OneAirFlowVar.Variable_Index = 37
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("Area")
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "Area"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only area entry. Its key contains spaces and parentheses and is matched as the whole
        ' lower-cased string "extrusion sa (layer above)".
        OneAirFlowVar.Variable_Index = 38
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceAreaAbove")
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "Extrusion SA (layer above)"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Same flags as the layer-above entry: 3D only, Volume_Area report and history only.
        OneAirFlowVar.Variable_Index = 39
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("ExtrusionSurfaceArea")
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "Extrusion SA (layer below)"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only Volume_Area entry keyed "xy plane sa (layer above)".
        OneAirFlowVar.Variable_Index = 70
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaAbove", Nothing)
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "XY Plane SA (layer above)"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' 3D-only Volume_Area entry; index 71 is the highest in the table.
        OneAirFlowVar.Variable_Index = 71
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_XYPlaneSurfaceAreaBelow", Nothing)
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "XY Plane SA (layer below)"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Sidewall area: 3D only, Volume_Area report and history only.
        OneAirFlowVar.Variable_Index = 40
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("SidewallSurfaceArea")
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "Sidewall Surface Area"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Bounding area: same flags as the sidewall entry.
        OneAirFlowVar.Variable_Index = 41
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("BoundingSurfaceArea")
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "Bounding Surface Area"
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "area"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()


        ' Volume: unlike Area it is also valid in 3D; reported only under Volume_Area.
        OneAirFlowVar.Variable_Index = 42
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("Volume")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "Volume"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "Volume"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Volume Water: all six systems, Volume_Area report and history only, unit "Volume".
        OneAirFlowVar.Variable_Index = 43
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("VolumeWater")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "Volume Water"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "Volume"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Volume Air: same flags as Volume Water.
        OneAirFlowVar.Variable_Index = 44
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("VolumeAir")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "Volume Air"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "Volume"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()


        ' gradax follows the kax pattern with unit "gradient". Its index 45 duplicates ua0norm's,
        ' so it can be reached by name but not through GetOneVariable(45).
        OneAirFlowVar.Variable_Index = 45
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_XAirPressureGradient", Nothing)
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "gradax"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "gradar"
        OneAirFlowVar.UnitType = "gradient"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' gradar: axisymmetric only, mapping back to gradax; index 46 duplicates uanorm's.
        OneAirFlowVar.Variable_Index = 46
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_RAirPressureGradient", Nothing)
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "gradar"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "gradax"
        OneAirFlowVar.UnitType = "gradient"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' graday follows the kay pattern, with 3D and axisymmetric maps to gradaz; index 47
        ' duplicates patm's.
        OneAirFlowVar.Variable_Index = 47
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_YAirPressureGradient", Nothing)
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "graday"
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs3D = True
        OneAirFlowVar.CreateAs3DVar = "gradaz"
        OneAirFlowVar.CreateAsAxisymmetric = True
        OneAirFlowVar.CreateAsAxiVar = "gradaz"
        OneAirFlowVar.UnitType = "gradient"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' gradaz: axisymmetric and 3D, mapping back to graday.
        OneAirFlowVar.Variable_Index = 48
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_ZAirPressureGradient", Nothing)
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "gradaz"
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.RESOLVE = True
        OneAirFlowVar.CreateAs2DFromAxi = True
        OneAirFlowVar.CreateAs2DFromAxiVar = "graday"
        OneAirFlowVar.UnitType = "gradient"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()
        ' gradienta: 2D, plan and 3D only, with no name maps.
        OneAirFlowVar.Variable_Index = 49
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_AirPressureGradient", Nothing)
        OneAirFlowVar.Category = "Air Flow"
        OneAirFlowVar.Variable_Viewed = "gradienta"
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "gradient"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' meshspacing: all six systems, with Report set but neither area flag, so REPORT and
        ' HISTORY list it for every plot type except Volume_Area. Its unit is "length" in lower
        ' case, unlike the "Length" used by ha.
        OneAirFlowVar.Variable_Index = 61
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("MeshSpacing")
        OneAirFlowVar.Category = "Geometry"
        OneAirFlowVar.Variable_Viewed = "meshspacing"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "length"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' pma: same plot set as meshspacing, plus Need_CT. Index 62 duplicates the "vax,vay"
        ' entry, which GetOneVariable(62) returns instead.
        OneAirFlowVar.Variable_Index = 62
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("AirDensity")
        OneAirFlowVar.Category = "Volume-Mass"
        OneAirFlowVar.Variable_Viewed = "pma"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.Need_CT = True
        OneAirFlowVar.UnitType = "density"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()

        ' Sinka: standard field plots in all six systems and both time modes, while the two area
        ' flags limit its report and history appearances to Volume_Area.
        OneAirFlowVar.Variable_Index = 65
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_AirSink", Nothing)
        OneAirFlowVar.Category = "Air Sink"
        OneAirFlowVar.Variable_Viewed = "Sinka"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "airsink"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

        OneAirFlowVar = New OneSVAirFlowVariable()


        ' TSinka: same plot flags as Sinka, but SteadyState stays False, so steady-state models
        ' never list it; unit "Volume".
        OneAirFlowVar.Variable_Index = 66
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("TR_CumulativeAirSink", Nothing)
        OneAirFlowVar.Category = "Air Sink"
        OneAirFlowVar.Variable_Viewed = "TSinka"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.Report = True
        OneAirFlowVar.History = True
        OneAirFlowVar.AreaVolume = True
        OneAirFlowVar.AreaVolumeONLY = True
        OneAirFlowVar.UnitType = "Volume"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)


        OneAirFlowVar = New OneSVAirFlowVariable()
        ' uabs: the last entry; all six systems, both time modes, standard plots, unit "stress".
        ' Entries added after this one must follow the same sequence: create, set fields, add to
        ' the list, add to the dictionary.
        OneAirFlowVar.Variable_Index = 67
        OneAirFlowVar.Description = GlobalSettings.Language.Translate("AbsolutePoreGasPressure")
        OneAirFlowVar.Category = "Air Pressure"
        OneAirFlowVar.Variable_Viewed = "uabs"
        OneAirFlowVar.One_DX = True
        OneAirFlowVar.One_DY = True
        OneAirFlowVar.Two_D = True
        OneAirFlowVar.Plan = True
        OneAirFlowVar.Axisymmetric = True
        OneAirFlowVar.Three_D = True
        OneAirFlowVar.SteadyState = True
        OneAirFlowVar.Contour = True
        OneAirFlowVar.Elevation = True
        OneAirFlowVar.Surface = True
        OneAirFlowVar.AcuMesh = True
        OneAirFlowVar.Table = True
        OneAirFlowVar.Transfer = True
        OneAirFlowVar.History = True
        OneAirFlowVar.UnitType = "stress"

        _AirFlowVariableList.Add(OneAirFlowVar)
        _AirFlowVarDictionary.Add(OneAirFlowVar.Variable_Viewed.ToLower(), OneAirFlowVar)

    End Sub
End Class

End Namespace
