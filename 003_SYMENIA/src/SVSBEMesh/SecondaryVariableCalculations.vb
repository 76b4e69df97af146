Imports SYMENIA.SVSFEModels

Namespace SVSBEMesh

''' <summary>
''' Holds only Shared members and is used without instances; every public lookup reads the two name
''' collections, which the runtime fills through the Shared Sub New on first access to the class.
''' </summary>
Public Class SecondaryVariableCalculations

    ' Define constants
    Private Const ROW_WATER_SI As Double = 1000.0
    Private Const ROW_WATER_FPS As Double = 62.4
    Private Const GAMMA_WATER_SI As Double = 9.807
    Private Const GAMMA_WATER_FPS As Double = 62.4
    ''' <summary>
    ''' GRAVITY_SI is applied by TotalUnitWeight together with ROW_WATER_SI; the non-metric branch
    ''' there returns its input unchanged.
    ''' </summary>
    Private Const GRAVITY_SI As Double = 9.807
    Private Const GRAVITY_FPS As Double = 32.2

    'Secondary Variable Name Enumeration
    Public Enum SECONDARYVARIABLES
        ''' <summary>
        ''' Members start at 0 and count up in declaration order. NUMSECONDARYVARIABLES is declared
        ''' last and has no entry in either map, which is why the lookups return it to mean that no
        ''' member matched. A new member needs an entry in secondaryVariableMap, a Case in
        ''' GetSecondaryVariable and a Case in Calculate; without them its name resolves to the
        ''' sentinel or its value evaluates to 0.
        ''' </summary>
        XI = 0
        YI
        ZI
        XM
        YM
        ZM
        PUS
        QUS
        PUSEFF
        PUK
        QUK
        PUKEFF
        SAVE
        SAVEEFF
        TOTD
        XY_DISP
        YZ_DISP
        ZX_DISP
        SX
        SY
        SZ
        SXEFF
        SYEFF
        SZEFF
        S1
        S2
        S3
        THET
        STMAX
        S1EFF
        S2EFF
        S3EFF
        E1
        E2
        E3
        EVOL
        EDEV
        STHET
        THETX1
        THETY1
        THETZ1
        THETX2
        THETY2
        THETZ2
        THETX3
        THETY3
        THETZ3
        UW
        MOB
        H
        FLUXX
        FLUXY
        FLUXZ
        FLUXR
        FLUX
        VX
        VY
        VZ
        VRAD
        VAVG
        GRADIENT
        GS
        GWC
        N
        PD
        PM
        PT
        UWT
        VAC
        YU
        LOGKX
        LOGKY
        LOGKZ
        LOGKR
        ''' <summary>
        ''' Sentinel returned by GetSecondaryVariableType and GetSecondaryVariable for an unmatched
        ''' name; GetSecondaryVar maps it to Nothing, MapSecondaryToPrimaryVars has no entry for it
        ''' so GetPrimaryVarsBySecondaryVarType returns an empty list, and Calculate sends it to
        ''' Case Else and returns 0.
        ''' </summary>
        NUMSECONDARYVARIABLES
    End Enum

    ''' <summary>
    ''' Maps every member except the sentinel to one lowercase name; GetSecondaryVar reads it
    ''' forwards and GetSecondaryVariableType scans its values in reverse, so each name has to be
    ''' unique and lowercase for the reverse scan to find exactly one match.
    ''' </summary>
    Private Shared secondaryVariableMap As Dictionary(Of SECONDARYVARIABLES, String)

    'Effective Stress Variable List
    Private Shared effstressVariableMap As List(Of SECONDARYVARIABLES)

    ' The unit of the mesh that should be read from a file
    Private Shared unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC

    ''' <summary>
    ''' Runs once, before the first access to any Shared member, and fills both collections;
    ''' afterwards they are only read, so all later calls share the same instances.
    ''' </summary>
    Shared Sub New()
        'Populate secondary variable name
        secondaryVariableMap = New Dictionary(Of SECONDARYVARIABLES, String)
        ' Dictionary.Add throws ArgumentException on a repeated key, so adding a member twice
        ' would make the static constructor fail and every later access to the class raise
        ' TypeInitializationException. These strings must stay identical to the Case labels in
        ' GetSecondaryVariable so that GetSecondaryVariableType and GetSecondaryVariable give the
        ' same member for the same name.
        secondaryVariableMap.Add(SECONDARYVARIABLES.XI, "x")
        secondaryVariableMap.Add(SECONDARYVARIABLES.YI, "y")
        secondaryVariableMap.Add(SECONDARYVARIABLES.ZI, "z")
        secondaryVariableMap.Add(SECONDARYVARIABLES.XM, "xm")
        secondaryVariableMap.Add(SECONDARYVARIABLES.YM, "ym")
        secondaryVariableMap.Add(SECONDARYVARIABLES.ZM, "zm")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PUS, "pus")
        secondaryVariableMap.Add(SECONDARYVARIABLES.QUS, "qus")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PUSEFF, "puseff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PUK, "puk")
        secondaryVariableMap.Add(SECONDARYVARIABLES.QUK, "quk")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PUKEFF, "pukeff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SAVE, "save")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SAVEEFF, "saveeff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.TOTD, "totd")
        ' The three paired-displacement names contain a comma; both lookups compare the whole
        ' string, so u,v must be passed exactly as written, apart from letter case.
        secondaryVariableMap.Add(SECONDARYVARIABLES.XY_DISP, "u,v")
        secondaryVariableMap.Add(SECONDARYVARIABLES.YZ_DISP, "v,w")
        secondaryVariableMap.Add(SECONDARYVARIABLES.ZX_DISP, "w,u")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SX, "sx")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SY, "sy")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SZ, "sz")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SXEFF, "sxeff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SYEFF, "syeff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.SZEFF, "szeff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.S1, "s1")
        secondaryVariableMap.Add(SECONDARYVARIABLES.S2, "s2")
        secondaryVariableMap.Add(SECONDARYVARIABLES.S3, "s3")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THET, "thet")
        secondaryVariableMap.Add(SECONDARYVARIABLES.STMAX, "stmax")
        ' STHET is inserted after STMAX rather than in enum order; insertion order has no effect
        ' on either lookup because the names are unique.
        secondaryVariableMap.Add(SECONDARYVARIABLES.STHET, "sthet")
        secondaryVariableMap.Add(SECONDARYVARIABLES.S1EFF, "s1eff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.S2EFF, "s2eff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.S3EFF, "s3eff")
        secondaryVariableMap.Add(SECONDARYVARIABLES.E1, "e1")
        secondaryVariableMap.Add(SECONDARYVARIABLES.E2, "e2")
        secondaryVariableMap.Add(SECONDARYVARIABLES.E3, "e3")
        secondaryVariableMap.Add(SECONDARYVARIABLES.EVOL, "evol")
        secondaryVariableMap.Add(SECONDARYVARIABLES.EDEV, "edev")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETX1, "thetx1")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETY1, "thety1")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETZ1, "thetz1")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETX2, "thetx2")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETY2, "thety2")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETZ2, "thetz2")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETX3, "thetx3")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETY3, "thety3")
        secondaryVariableMap.Add(SECONDARYVARIABLES.THETZ3, "thetz3")
        secondaryVariableMap.Add(SECONDARYVARIABLES.UW, "uw")
        secondaryVariableMap.Add(SECONDARYVARIABLES.MOB, "mob")
        secondaryVariableMap.Add(SECONDARYVARIABLES.H, "h")
        secondaryVariableMap.Add(SECONDARYVARIABLES.FLUXX, "fluxx")
        secondaryVariableMap.Add(SECONDARYVARIABLES.FLUXY, "fluxy")
        secondaryVariableMap.Add(SECONDARYVARIABLES.FLUXZ, "fluxz")
        secondaryVariableMap.Add(SECONDARYVARIABLES.FLUXR, "fluxr")
        secondaryVariableMap.Add(SECONDARYVARIABLES.FLUX, "flux")
        secondaryVariableMap.Add(SECONDARYVARIABLES.VX, "vx")
        secondaryVariableMap.Add(SECONDARYVARIABLES.VY, "vy")
        secondaryVariableMap.Add(SECONDARYVARIABLES.VZ, "vz")
        secondaryVariableMap.Add(SECONDARYVARIABLES.VRAD, "vrad")
        secondaryVariableMap.Add(SECONDARYVARIABLES.VAVG, "vavg")
        secondaryVariableMap.Add(SECONDARYVARIABLES.GRADIENT, "gradient")
        secondaryVariableMap.Add(SECONDARYVARIABLES.GS, "gs")
        secondaryVariableMap.Add(SECONDARYVARIABLES.GWC, "gwc")
        secondaryVariableMap.Add(SECONDARYVARIABLES.N, "n")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PD, "pd")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PM, "pm")
        secondaryVariableMap.Add(SECONDARYVARIABLES.PT, "pt")
        secondaryVariableMap.Add(SECONDARYVARIABLES.UWT, "uwt")
        secondaryVariableMap.Add(SECONDARYVARIABLES.VAC, "vac")
        secondaryVariableMap.Add(SECONDARYVARIABLES.YU, "yu")
        ' These names include the base-10 prefix and parentheses; GetSecondaryVariableType
        ' lowercases its argument before comparing, so LOG10(KX) still resolves to LOGKX, but
        ' extra spaces do not match.
        secondaryVariableMap.Add(SECONDARYVARIABLES.LOGKX, "log10(kx)")
        secondaryVariableMap.Add(SECONDARYVARIABLES.LOGKY, "log10(ky)")
        secondaryVariableMap.Add(SECONDARYVARIABLES.LOGKZ, "log10(kz)")
        secondaryVariableMap.Add(SECONDARYVARIABLES.LOGKR, "log10(kr)")


        'List of Effective Stress Variables
        effstressVariableMap = New List(Of SECONDARYVARIABLES)
        ' Runs after the list is created because MapEffectiveStressVariables appends to the
        ' existing instance and would throw NullReferenceException on a Nothing field.
        MapEffectiveStressVariables()
    End Sub

    ''' <summary>
    ''' Lists the nine EFF members that StressValue treats as effective. Membership alone decides
    ''' the uw shift: a member is reduced by uw in total stress analysis and returned as is in
    ''' effective analysis, while every other member is returned as is in total stress analysis and
    ''' increased by uw in effective analysis. An effective variable left out of this list would
    ''' therefore be shifted by +uw in effective analysis.
    ''' </summary>
    Private Shared Sub MapEffectiveStressVariables()
        effstressVariableMap.Add(SECONDARYVARIABLES.SXEFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.SYEFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.SZEFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.PUSEFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.PUKEFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.S1EFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.S2EFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.S3EFF)
        effstressVariableMap.Add(SECONDARYVARIABLES.SAVEEFF)
    End Sub

    ''' <summary>
    ''' Builds a new dictionary on every call that lists, for each secondary variable available in
    ''' the given configuration, the names of the primary values it is computed from. A variable
    ''' absent from the result has no entry for that system type or flag combination, and
    ''' GetPrimaryVarsBySecondaryVarType turns that into an empty list. Calculate does its own
    ''' lookups and does not consult this map, so the two have to be changed together when a
    ''' formula's inputs change.
    ''' </summary>
    Public Shared Function MapSecondaryToPrimaryVars(ByVal theSystemType As GeneralDEF.SYSTEM_TYPE,
                                                     ByVal hasLargeStrain As Boolean,
                                                     ByVal hasTotalStressAnalysis As Boolean,
                                                     ByVal hasCentrifugeAnalysis As Boolean) As Dictionary(Of SECONDARYVARIABLES, String())


        'Total Stress Case
        ' In Total stress analysis situation
        ' s1 = s1prime + uw
        ' s2 = s2prime + uw
        ' s3 = s3prime + uw
        ' The pore water pressure uw is a function of the piezometric head hp
        ' Therefore, it is possible to compute the principle stress in terms of primary unknown variables
        ' Instead of putting effective principle stress into definition
        ' We put the total principle stress and pore pressure uw into the definition
        ' Similarly, we put total p,q, mean stress sav and octahedral shear stress tauoct into definition

        Dim var2ndTo1stMap = New Dictionary(Of SECONDARYVARIABLES, String())

        'Output
        var2ndTo1stMap.Add(SECONDARYVARIABLES.XI, New String() {"xm", "u"})
        ' The XI/YI/ZI and XM/YM/ZM entries mirror Calculate, which returns xm minus u for XI and
        ' x plus u for XM; for x = 2 and u = 0.1, XM is 2.1, and XI computed back from xm = 2.1 is
        ' 2.0.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.YI, New String() {"ym", "v"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.ZI, New String() {"zm", "w"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.XM, New String() {"x", "u"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.YM, New String() {"y", "v"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.ZM, New String() {"z", "w"})
        ' Each log entry depends on a single conductivity name because Calculate applies
        ' Math.Log10 to that one value.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.LOGKX, New String() {"kx"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.LOGKY, New String() {"ky"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.LOGKZ, New String() {"kz"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.LOGKR, New String() {"kr"})
        ' TOTD has two inputs in 2D and three in 3D; AXISMMETRIC and the one-dimensional types get
        ' no entry, matching Calculate, which returns 0 for TOTD in those cases.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.TOTD, New String() {"u", "v"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.TOTD, New String() {"u", "v", "w"})
        End If
        'Output - 3D
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            ' The three paired-displacement magnitudes exist only in 3D; Calculate returns 0 for
            ' them in every other system type.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.XY_DISP, New String() {"u", "v"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.YZ_DISP, New String() {"v", "w"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.ZX_DISP, New String() {"w", "u"})
        End If

        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' E1 and E3 list three strain components in 2D and six in 3D, while E2 is added only
            ' for 3D because Calculate has no 2D branch for it.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.E1, New String() {"ex", "ey", "exy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.E1, New String() {"ex", "ey", "ez", "exy", "eyz", "exz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.E2, New String() {"ex", "ey", "ez", "exy", "eyz", "exz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.E3, New String() {"ex", "ey", "exy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.E3, New String() {"ex", "ey", "ez", "exy", "eyz", "exz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' EVOL in 2D also lists exy because Calculate evaluates e1_2D and e3_2D and adds them,
            ' and both read exy even though its terms cancel in the sum; 3D sums the three normal
            ' strains directly.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.EVOL, New String() {"ex", "ey", "exy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.EVOL, New String() {"ex", "ey", "ez"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.EDEV, New String() {"ex", "ey", "exy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.EDEV, New String() {"ex", "ey", "ez", "exy", "eyz", "exz"})
        End If
        ' Directional flux entries are added for every system type, including the r-named ones
        ' that only some models provide; Calculate returns 0 when any listed name is missing.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUXX, New String() {"kx", "gradx"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUXY, New String() {"ky", "grady"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUXZ, New String() {"kz", "gradz"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUXR, New String() {"kr", "gradr"})
        ' FLUX uses x/y names in 2D, r/z names in AXISMMETRIC and x/y/z names in 3D; the
        ' one-dimensional types get no entry.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUX, New String() {"kx", "ky", "gradx", "grady"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUX, New String() {"kr", "kz", "gradr", "gradz"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.FLUX, New String() {"kx", "ky", "kz", "gradx", "grady", "gradz"})
        End If
        ' Velocity entries add vwc because Calculate divides the directional flux by it.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.VX, New String() {"kx", "gradx", "vwc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.VY, New String() {"ky", "grady", "vwc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.VZ, New String() {"kz", "gradz", "vwc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.VRAD, New String() {"kr", "gradr", "vwc"})
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.VAVG, New String() {"kx", "ky", "gradx", "grady", "vwc"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.VAVG, New String() {"kr", "kz", "gradr", "gradz", "vwc"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.VAVG, New String() {"kx", "ky", "kz", "gradx", "grady", "gradz", "vwc"})
        End If
        ' GRADIENT follows the same per-system split as FLUX and leaves out the one-dimensional
        ' types.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.GRADIENT, New String() {"gradx", "grady"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.GRADIENT, New String() {"gradr", "gradz"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.GRADIENT, New String() {"gradx", "grady", "gradz"})
        End If
        ' The soil-state entries depend only on vr, sc, sat and vwc and are the same for every
        ' system type and flag.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.GS, New String() {"vr", "sc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.GWC, New String() {"vr", "sat", "sc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.N, New String() {"vr"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PD, New String() {"vr", "sc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PM, New String() {"vr", "sc"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PT, New String() {"vr", "sc", "sat"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.UWT, New String() {"vr", "sc", "sat"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.VAC, New String() {"vr", "vwc"})
        ' YU depends on ym under large strain and on y otherwise, the same name Calculate reads.
        If (hasLargeStrain) Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.YU, New String() {"ym"})
        Else
            var2ndTo1stMap.Add(SECONDARYVARIABLES.YU, New String() {"y"})
        End If

        ' pore water pressure related variables
        If Not hasCentrifugeAnalysis Then
            ' UW and H are listed against hp, so they are skipped in centrifuge analysis, where
            ' Calc_uw reads uw directly instead.
            MapSecondaryToPrimaryVars_NONCentrifugeCase(theSystemType, hasLargeStrain, var2ndTo1stMap)
        End If

        ' Stress related variables
        If hasTotalStressAnalysis Then
            ' Exactly one stress group is added: the total stress helper, or an effective Part1
            ' variant followed by Part2. The branches must stay exclusive because the total stress
            ' helper and Part2 both add PUSEFF, PUKEFF, SAVE, SAVEEFF, the principal EFF members,
            ' THET, STMAX, STHET, the direction members and MOB, and Dictionary.Add would throw on
            ' the second insert.
            MapSecondaryToPrimaryVars_TotalStressCase(theSystemType, var2ndTo1stMap)
        Else
            If Not hasCentrifugeAnalysis Then
                ' Non-centrifuge effective analysis lists hp as the source of uw for the shifted
                ' stress outputs.
                MapSecondaryToPrimaryVars_EffectiveStressCase_Part1(theSystemType, var2ndTo1stMap)
            Else
                ' Centrifuge effective analysis lists uw in place of hp, since Calc_uw reads uw
                ' directly in that mode.
                MapSecondaryToPrimaryVars_EffectiveStressCase_Part1_CentrifugeCase(theSystemType, var2ndTo1stMap)
            End If
            ' Part2 adds the EFF and angle-type entries and is shared by both effective variants.
            MapSecondaryToPrimaryVars_EffectiveStressCase_Part2(theSystemType, var2ndTo1stMap)
        End If

        Return var2ndTo1stMap
    End Function

    ' mapping secondary variables only when it is NOT centrifuge case
    Private Shared Sub MapSecondaryToPrimaryVars_NONCentrifugeCase(theSystemType As GeneralDEF.SYSTEM_TYPE, hasLargeStrain As Boolean, ByRef var2ndTo1stMap As Dictionary(Of SECONDARYVARIABLES, String()))
        ' only when GW Flow is simulated
        var2ndTo1stMap.Add(SECONDARYVARIABLES.UW, New String() {"hp"})

        ' H combines hp with the vertical coordinate: z or zm for AXISMMETRIC and 3D, y or ym for
        ' 2D and ONE_DIMENSION_V, with the m form chosen under large strain; ONE_DIMENSION_H gets
        ' no H entry, and Calculate has no H branch for it either.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            If hasLargeStrain Then
                var2ndTo1stMap.Add(SECONDARYVARIABLES.H, New String() {"hp", "zm"})
            Else
                var2ndTo1stMap.Add(SECONDARYVARIABLES.H, New String() {"hp", "z"})
            End If
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            If hasLargeStrain Then
                var2ndTo1stMap.Add(SECONDARYVARIABLES.H, New String() {"hp", "ym"})
            Else
                var2ndTo1stMap.Add(SECONDARYVARIABLES.H, New String() {"hp", "y"})
            End If
        End If
    End Sub

    'Effective stress case for Centrifuge Analysis
    Private Shared Sub MapSecondaryToPrimaryVars_EffectiveStressCase_Part1_CentrifugeCase(theSystemType As GeneralDEF.SYSTEM_TYPE, ByRef var2ndTo1stMap As Dictionary(Of SECONDARYVARIABLES, String()))
        ' In Effective Stress Analysis for behind wall elements
        ' uw = uw effective + uwsigma
        ' s1 = s1prime + uw
        ' The pore water pressure uw is a function of the piezometric head hp
        ' Therefore, it is possible to compute the principle stress in terms of primary unknown variables
        ' Instead of putting effective principle stress into definition
        ' We put the total principle stress and pore pressure uw into the definition
        ' Similarly, we put total p,q, mean stress sav and octahedral shear stress tauoct into definition

        'Highlighted Warning !
        'This special effective stress calculation (effstress.f) occured for MSEW wall (behind the wall).

        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' PUS and the principal stresses list uw beside the effective components because
            ' Calculate passes them through StressValue, which adds uw in effective analysis; 2D
            ' lists only sxy for shear, 3D lists all three shear names.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUS, New String() {"uw", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUS, New String() {"uw", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUS, New String() {"uw", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUS, New String() {"uw", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If

        ' PUK is added for every system type with three normal components, since Calculate's PUK
        ' branch has no system-type test and puk averages all three.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PUK, New String() {"uw", "sxeff", "syeff", "szeff"})
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUK, New String() {"uw", "sxeff", "syeff", "szeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUK, New String() {"uw", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If

        ' stress & uw related variables
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SX, New String() {"sxeff", "uw"})
        ' SX, SY and SZ each need only their effective component plus uw, because Calculate reads
        ' that one component and StressValue adds uw.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SY, New String() {"syeff", "uw"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SZ, New String() {"szeff", "uw"})

        ' S1 has one-dimensional variants, syeff for ONE_DIMENSION_V and sxeff for
        ' ONE_DIMENSION_H, while S2 and S3 have none.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"uw", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"uw", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"uw", "syeff"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"uw", "sxeff"})
        End If
        ' S2 exists only in 3D because a 2D state yields just the two in-plane principal values
        ' from s1_2D and s3_2D.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S2, New String() {"uw", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3, New String() {"uw", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3, New String() {"uw", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
    End Sub

    'Effective stress case for non-Centrifuge Analysis
    Private Shared Sub MapSecondaryToPrimaryVars_EffectiveStressCase_Part1(theSystemType As GeneralDEF.SYSTEM_TYPE, ByRef var2ndTo1stMap As Dictionary(Of SECONDARYVARIABLES, String()))
        ' In Effective Stress Analysis
        ' s1 = s1prime + uw
        ' The pore water pressure uw is a function of the piezometric head hp
        ' Therefore, it is possible to compute the principle stress in terms of primary unknown variables
        ' Instead of putting effective principle stress into definition
        ' We put the total principle stress and pore pressure uw into the definition
        ' Similarly, we put total p,q, mean stress sav and octahedral shear stress tauoct into definition

        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' Same layout as the centrifuge variant with hp in place of uw, since Calc_uw computes
            ' uw as hp times gww outside centrifuge analysis.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUS, New String() {"hp", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUS, New String() {"hp", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUS, New String() {"hp", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUS, New String() {"hp", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        ' PUK is again added for every system type, with hp and the three effective normal
        ' components.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PUK, New String() {"hp", "sxeff", "syeff", "szeff"})
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUK, New String() {"hp", "sxeff", "syeff", "szeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUK, New String() {"hp", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If

        ' stress & uw related variables
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SX, New String() {"sxeff", "hp"})
        ' Each total normal component is listed with hp because StressValue adds hp times gww to
        ' the stored effective value.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SY, New String() {"syeff", "hp"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SZ, New String() {"szeff", "hp"})

        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"hp", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"hp", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            ' The one-dimensional S1 entries pick the single normal component for that direction;
            ' Calculate itself handles only ONE_DIMENSION_V for S1 and returns 0 for
            ' ONE_DIMENSION_H.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"hp", "syeff"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"hp", "sxeff"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S2, New String() {"hp", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3, New String() {"hp", "sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3, New String() {"hp", "sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
    End Sub

    'Effective stress case part 2 for both ceasing Centrifuge Analysis and non centrifuge case
    Private Shared Sub MapSecondaryToPrimaryVars_EffectiveStressCase_Part2(theSystemType As GeneralDEF.SYSTEM_TYPE, ByRef var2ndTo1stMap As Dictionary(Of SECONDARYVARIABLES, String()))
        ' Adds the EFF entries together with the angle, direction, STMAX and MOB entries, all
        ' listed against effective components; it runs after Part1 or its centrifuge variant and
        ' never together with the total stress helper.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUSEFF, New String() {"sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUSEFF, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        ' PUKEFF uses all three normal components for every system type, while SAVE and SAVEEFF
        ' use only sxeff and syeff because saverage averages two values.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PUKEFF, New String() {"sxeff", "syeff", "szeff"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SAVE, New String() {"sxeff", "syeff"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SAVEEFF, New String() {"sxeff", "syeff"})
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' THET and STHET are 2D only, matching Calculate, which returns 0 for them in other
            ' system types.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THET, New String() {"sxeff", "syeff", "sxy"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.STMAX, New String() {"sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.STMAX, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.STHET, New String() {"sxeff", "syeff", "sxy"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1EFF, New String() {"sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1EFF, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S2EFF, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3EFF, New String() {"sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3EFF, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        ' The nine direction entries exist only in 3D and each needs the full six-component state,
        ' because PSDirectionCosine_3D builds its vector from all of them.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETX1, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETY1, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETZ1, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETX2, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETY2, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETZ2, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETX3, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETY3, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETZ3, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
        ' MOB needs the full state because Calculate derives it from the largest and smallest
        ' principal values.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.MOB, New String() {"sxeff", "syeff", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.MOB, New String() {"sxeff", "syeff", "szeff", "sxy", "syz", "sxz"})
        End If
    End Sub

    'Total Stress Case
    ' In Total stress analysis situation
    ' s1 = s1prime + uw
    ' s2 = s2prime + uw
    ' s3 = s3prime + uw
    ' The pore water pressure uw is a function of the piezometric head hp
    ' Therefore, it is possible to compute the principle stress in terms of primary unknown variables
    ' Instead of putting effective principle stress into definition
    ' We put the total principle stress and pore pressure uw into the definition
    ' Similarly, we put total p,q, mean stress sav and octahedral shear stress tauoct into definition


    Private Shared Sub MapSecondaryToPrimaryVars_TotalStressCase(theSystemType As GeneralDEF.SYSTEM_TYPE, ByRef var2ndTo1stMap As Dictionary(Of SECONDARYVARIABLES, String()))

        ' In total stress analysis the stored components are sx, sy, sz and the shears, so total
        ' outputs need only those, while the EFF outputs also list hp because StressValue
        ' subtracts hp times gww from them.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUS, New String() {"sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUS, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUS, New String() {"sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUS, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If

        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' PUSEFF carries hp because it is the PUS formula shifted by uw in StressValue.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUSEFF, New String() {"hp", "sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.PUSEFF, New String() {"hp", "sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If

        ' PUK and QUK use the total normal components directly; QUK in 2D still lists sz because
        ' quk2D takes all three normal components.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PUK, New String() {"sx", "sy", "sz"})
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUK, New String() {"sx", "sy", "sz", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.QUK, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If

        ' SAVE lists hp here as well; in total stress analysis StressValue returns SAVE unchanged
        ' and shifts only SAVEEFF.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.PUKEFF, New String() {"hp", "sx", "sy", "sz"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SAVE, New String() {"hp", "sx", "sy"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SAVEEFF, New String() {"hp", "sx", "sy"})
        ' SXEFF, SYEFF and SZEFF each need one total component and hp, since Calculate reads sx,
        ' sy or sz and StressValue subtracts uw.
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SXEFF, New String() {"sx", "hp"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SYEFF, New String() {"sy", "hp"})
        var2ndTo1stMap.Add(SECONDARYVARIABLES.SZEFF, New String() {"sz", "hp"})

        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
            ' Only ONE_DIMENSION_V gets a one-dimensional S1 entry here, and S1EFF has no
            ' one-dimensional entry in this helper.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1, New String() {"sy"})
        End If

        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S2, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3, New String() {"sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THET, New String() {"sx", "sy", "sxy"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.STMAX, New String() {"sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.STMAX, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.STHET, New String() {"sx", "sy", "sxy"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            ' The effective principal values list hp beside the stress components because
            ' StressValue subtracts uw from the computed principal value.
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1EFF, New String() {"hp", "sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S1EFF, New String() {"hp", "sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S2EFF, New String() {"hp", "sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3EFF, New String() {"hp", "sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.S3EFF, New String() {"hp", "sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        ' The direction entries need no hp: in total stress analysis Calculate asks
        ' principlestress for S1, S2 or S3, which StressValue returns unshifted.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETX1, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETY1, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETZ1, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETX2, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETY2, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETZ2, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETX3, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETY3, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If
        If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.THETZ3, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If

        ' MOB is computed from the total principal values without StressValue, so no hp is listed.
        If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            var2ndTo1stMap.Add(SECONDARYVARIABLES.MOB, New String() {"sx", "sy", "sxy"})
        ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then 'Also 3D
            var2ndTo1stMap.Add(SECONDARYVARIABLES.MOB, New String() {"sx", "sy", "sz", "sxy", "syz", "sxz"})
        End If

    End Sub


    ''' <summary>
    ''' Returns the lowercase name for a member, or Nothing for a value with no map entry, such as
    ''' the sentinel or an integer cast to the enum outside its range.
    ''' </summary>
    Public Shared Function GetSecondaryVar(ByVal secondVarType As SECONDARYVARIABLES) As String

        If Not secondaryVariableMap.ContainsKey(secondVarType) Then
            Return Nothing
        Else
            Return secondaryVariableMap(secondVarType)
        End If

    End Function

    ''' <summary>
    ''' Reverse lookup by linear scan over the map values: the argument is lowercased but not
    ''' trimmed, so a name with surrounding spaces does not match, and a Nothing argument throws
    ''' NullReferenceException at ToLower.
    ''' </summary>
    Public Shared Function GetSecondaryVariableType(ByVal secondVarName As String) As SECONDARYVARIABLES

        For Each item As SECONDARYVARIABLES In secondaryVariableMap.Keys
            If secondaryVariableMap(item) = secondVarName.ToLower() Then
                Return item
            End If
        Next

        ' The sentinel signals no match; Calculate returns 0 for it and
        ' GetPrimaryVarsBySecondaryVarType returns an empty list.
        Return SECONDARYVARIABLES.NUMSECONDARYVARIABLES

    End Function

    ''' <summary>
    ''' Resolves the name with GetSecondaryVariableType and delegates, so an unknown name gives an
    ''' empty list rather than an exception.
    ''' </summary>
    Public Shared Function GetPrimaryVarsBySecondaryVarName(ByVal theSystemType As GeneralDEF.SYSTEM_TYPE, ByVal hasLargeStrain As Boolean, ByVal hasTotalStressAnalysis As Boolean, ByVal hasCentrifugeAnalysis As Boolean, ByVal secondaryVarName As String) As List(Of String)

        Return (GetPrimaryVarsBySecondaryVarType(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis, GetSecondaryVariableType(secondaryVarName)))

    End Function

    ''' <summary>
    ''' Rebuilds the whole dependency dictionary on each call and copies one entry out, so the
    ''' caller receives a new list it can modify without affecting later calls.
    ''' </summary>
    Public Shared Function GetPrimaryVarsBySecondaryVarType(ByVal theSystemType As GeneralDEF.SYSTEM_TYPE, ByVal hasLargeStrain As Boolean, ByVal hasTotalStressAnalysis As Boolean, ByVal hasCentrifugeAnalysis As Boolean, ByVal secondaryVarType As SECONDARYVARIABLES) As List(Of String)

        Dim primaryVarList = New List(Of String)

        Dim depComponentDictionary = MapSecondaryToPrimaryVars(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis)
        If (depComponentDictionary.ContainsKey(secondaryVarType)) Then
            Dim theList = depComponentDictionary(secondaryVarType)
            ' An absent key skips this loop and leaves the list empty instead of throwing
            ' KeyNotFoundException.
            For Each prmVar As String In theList
                primaryVarList.Add(prmVar)
            Next
        End If

        Return primaryVarList

    End Function

    ''' <summary>
    ''' Select-based counterpart of GetSecondaryVariableType: it lowercases the input and returns
    ''' the matching member or the sentinel. Its labels must stay in step with secondaryVariableMap,
    ''' or the two lookups disagree for the same name.
    ''' </summary>
    Public Shared Function GetSecondaryVariable(ByVal strVar As String) As SECONDARYVARIABLES

        Select Case strVar.ToLower()
            Case "x" : Return SECONDARYVARIABLES.XI
            Case "y" : Return SECONDARYVARIABLES.YI
            Case "z" : Return SECONDARYVARIABLES.ZI
            Case "xm" : Return SECONDARYVARIABLES.XM
            Case "ym" : Return SECONDARYVARIABLES.YM
            Case "zm" : Return SECONDARYVARIABLES.ZM
            Case "pus" : Return SECONDARYVARIABLES.PUS
            Case "qus" : Return SECONDARYVARIABLES.QUS
            Case "puseff" : Return SECONDARYVARIABLES.PUSEFF
            Case "puk" : Return SECONDARYVARIABLES.PUK
            Case "quk" : Return SECONDARYVARIABLES.QUK
            Case "pukeff" : Return SECONDARYVARIABLES.PUKEFF
            Case "save" : Return SECONDARYVARIABLES.SAVE
            Case "saveeff" : Return SECONDARYVARIABLES.SAVEEFF
            Case "totd" : Return SECONDARYVARIABLES.TOTD
            Case "u,v" : Return SECONDARYVARIABLES.XY_DISP
            Case "v,w" : Return SECONDARYVARIABLES.YZ_DISP
            Case "w,u" : Return SECONDARYVARIABLES.ZX_DISP
            Case "sx" : Return SECONDARYVARIABLES.SX
            Case "sy" : Return SECONDARYVARIABLES.SY
            Case "sz" : Return SECONDARYVARIABLES.SZ
            Case "sxeff" : Return SECONDARYVARIABLES.SXEFF
            Case "syeff" : Return SECONDARYVARIABLES.SYEFF
            Case "szeff" : Return SECONDARYVARIABLES.SZEFF
            Case "s1" : Return SECONDARYVARIABLES.S1
            Case "s2" : Return SECONDARYVARIABLES.S2
            Case "s3" : Return SECONDARYVARIABLES.S3
            Case "thet" : Return SECONDARYVARIABLES.THET
            Case "stmax" : Return SECONDARYVARIABLES.STMAX
            Case "sthet" : Return SECONDARYVARIABLES.STHET
            Case "s1eff" : Return SECONDARYVARIABLES.S1EFF
            Case "s2eff" : Return SECONDARYVARIABLES.S2EFF
            Case "s3eff" : Return SECONDARYVARIABLES.S3EFF
            Case "e1" : Return SECONDARYVARIABLES.E1
            Case "e2" : Return SECONDARYVARIABLES.E2
            Case "e3" : Return SECONDARYVARIABLES.E3
            Case "evol" : Return SECONDARYVARIABLES.EVOL
            Case "edev" : Return SECONDARYVARIABLES.EDEV
            Case "thetx1" : Return SECONDARYVARIABLES.THETX1
            Case "thety1" : Return SECONDARYVARIABLES.THETY1
            Case "thetz1" : Return SECONDARYVARIABLES.THETZ1
            Case "thetx2" : Return SECONDARYVARIABLES.THETX2
            Case "thety2" : Return SECONDARYVARIABLES.THETY2
            Case "thetz2" : Return SECONDARYVARIABLES.THETZ2
            Case "thetx3" : Return SECONDARYVARIABLES.THETX3
            Case "thety3" : Return SECONDARYVARIABLES.THETY3
            Case "thetz3" : Return SECONDARYVARIABLES.THETZ3
            Case "uw" : Return SECONDARYVARIABLES.UW
            Case "mob" : Return SECONDARYVARIABLES.MOB
            Case "h" : Return SECONDARYVARIABLES.H
            Case "fluxx" : Return SECONDARYVARIABLES.FLUXX
            Case "fluxy" : Return SECONDARYVARIABLES.FLUXY
            Case "fluxz" : Return SECONDARYVARIABLES.FLUXZ
            Case "fluxr" : Return SECONDARYVARIABLES.FLUXR
            Case "flux" : Return SECONDARYVARIABLES.FLUX
            Case "vx" : Return SECONDARYVARIABLES.VX
            Case "vy" : Return SECONDARYVARIABLES.VY
            Case "vz" : Return SECONDARYVARIABLES.VZ
            Case "vrad" : Return SECONDARYVARIABLES.VRAD
            Case "vavg" : Return SECONDARYVARIABLES.VAVG
            Case "gradient" : Return SECONDARYVARIABLES.GRADIENT
            Case "gs" : Return SECONDARYVARIABLES.GS
            Case "gwc" : Return SECONDARYVARIABLES.GWC
            Case "n" : Return SECONDARYVARIABLES.N
            Case "pd" : Return SECONDARYVARIABLES.PD
            Case "pm" : Return SECONDARYVARIABLES.PM
            Case "pt" : Return SECONDARYVARIABLES.PT
            Case "uwt" : Return SECONDARYVARIABLES.UWT
            Case "vac" : Return SECONDARYVARIABLES.VAC
            Case "yu" : Return SECONDARYVARIABLES.YU
            Case "log10(kx)" : Return SECONDARYVARIABLES.LOGKX
            Case "log10(ky)" : Return SECONDARYVARIABLES.LOGKY
            Case "log10(kz)" : Return SECONDARYVARIABLES.LOGKZ
            Case "log10(kr)" : Return SECONDARYVARIABLES.LOGKR
            ' Unmatched names give the sentinel, which Calculate turns into 0.
            Case Else : Return SECONDARYVARIABLES.NUMSECONDARYVARIABLES
        End Select

    End Function

    ''' <summary>
    ''' Resolves the text name through GetSecondaryVariableType and calls Calculate with the same
    ''' arguments, so a misspelt name yields 0 rather than an error.
    ''' </summary>
    Public Shared Function CalculateSecondaryVarValue(ByVal secondaryVarName As String,
                                                      ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                                      ByVal primaryVarValueList As Double(),
                                                      ByVal theSystemType As GeneralDEF.SYSTEM_TYPE,
                                                      ByVal theUnitType As GeneralDEF.UNIT_TYPE,
                                                      ByVal hasLargeStrain As Boolean,
                                                      ByVal gww As Single,
                                                      ByVal hasTotalStressAnalysis As Boolean,
                                                      ByVal hasCentrifugeAnalysis As Boolean) As Double

        Return (Calculate(GetSecondaryVariableType(secondaryVarName), variableIndexLookupTable, primaryVarValueList, theSystemType, theUnitType, hasLargeStrain, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis))


    End Function

    ''' <summary>
    ''' Converts between total and effective forms by set membership: an EFF member in total stress
    ''' analysis returns theValue minus uw, a non-EFF member in effective analysis returns theValue
    ''' plus uw, and the other two cases return theValue unchanged. Example, effective analysis, SX
    ''' with stored sxeff = -100, hp = 5 and gww = 9.807: uw = 49.035 and the result is -50.965.
    ''' Calc_uw is called only in the two shifting branches, so only those can throw for a missing
    ''' hp or uw.
    ''' </summary>
    Public Shared Function StressValue(ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                       ByVal sourceVariables As Double(),
                                       ByVal theVariable As SECONDARYVARIABLES,
                                       ByVal theValue As Double,
                                       ByVal gww As Single,
                                       ByVal hasTotalStressAnalysis As Boolean,
                                       ByVal hasCentrifugeAnalysis As Boolean) As Double

        ' both total stress analysis and effective stress analysis
        ' stress related secondary variables

        ' effective secondary variables
        If effstressVariableMap.Contains(theVariable) Then
            ' In total stress analysis the computed value comes from total components, so the
            ' effective form is obtained by removing uw.
            If hasTotalStressAnalysis Then '  effective secondary variable for the case of total stress analysis
                'Calculate uw
                Dim uw = Calc_uw(variableIndexLookupTable, sourceVariables, gww, hasCentrifugeAnalysis)

                ' total output for total stress analysis
                Return theValue - uw
            Else ' effective secondary variable for the case of effective stress analysis
                ' only effective output for effective stress analysis
                Return theValue
            End If
        Else
            ' total secondary variables
            If hasTotalStressAnalysis Then
                ' total output for total stress analysis
                ' total stress analysis can have only effective secondary variables
                ' the only way total stress variables can be available for the case of total stress analysis is that they are stored in the primary variables
                ' so it is pointless to even reach here
                ' this is here just in case I am wrong about the above
                Return theValue
            Else
                'Calculate uw
                Dim uw = Calc_uw(variableIndexLookupTable, sourceVariables, gww, hasCentrifugeAnalysis)
                ' total output for effective stress analysis
                Return theValue + uw
            End If
        End If


    End Function

    ''' <summary>
    ''' Builds the name-to-index table that every Calculate lookup uses. Each name is stored both as
    ''' given and in lowercase, because this Dictionary uses the default case-sensitive comparer and
    ''' Calculate always asks for lowercase names. The index comes from GetVariableIndex, a
    ''' case-insensitive search that returns the first match, so names differing only in case
    ''' resolve to the earliest position: for the list Sx, sx both keys map to 0.
    ''' </summary>
    Public Shared Function BuildVariableIndexLookupTable(ByVal theVariableNames As List(Of String)) As Dictionary(Of String, Integer)

        Dim variableIndexLookupTable = New Dictionary(Of String, Integer)

        For i = 0 To theVariableNames.Count - 1
            Dim idxVar = GetVariableIndex(theVariableNames(i), theVariableNames)
            ' The ContainsKey guards keep the first index for a repeated name, since Add would
            ' throw on the second occurrence.
            If Not variableIndexLookupTable.ContainsKey(theVariableNames(i)) Then
                variableIndexLookupTable.Add(theVariableNames(i), idxVar)
            End If

            If Not variableIndexLookupTable.ContainsKey(theVariableNames(i).ToLower()) Then
                variableIndexLookupTable.Add(theVariableNames(i).ToLower(), idxVar)
            End If
        Next

        Return variableIndexLookupTable

    End Function

    ''' <summary>
    ''' Returns the index for a name, or -1. On a miss it inserts the name with -1 into the caller's
    ''' table, so the table passed to Calculate is modified and later misses for the same name are
    ''' answered by TryGetValue directly. A table therefore belongs to one variable list: if a name
    ''' is added to that list later, the table has to be rebuilt, because the cached -1 would keep
    ''' reporting the name as absent.
    ''' </summary>
    Private Shared Function TryVariableIndexLookup(ByVal variable As String, ByVal variableIndexLookupTable As Dictionary(Of String, Integer)) As Integer

        Dim idx = -1

        If (variableIndexLookupTable.TryGetValue(variable, idx)) Then
            Return (idx)
        End If

        variableIndexLookupTable.Add(variable, -1)
        Return (-1)

    End Function

    ''''The public function, calculate, takes the user-selected value to calculate for the given element value.
    Public Shared Function Calculate(ByVal theVariable As SECONDARYVARIABLES,
                                     ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                     ByVal sourceVariables As Double(),
                                     ByVal theSystemType As GeneralDEF.SYSTEM_TYPE,
                                     ByVal theUnitType As GeneralDEF.UNIT_TYPE,
                                     ByVal hasLargeStrain As Boolean,
                                     ByVal gww As Single,
                                     ByVal hasTotalStressAnalysis As Boolean,
                                     ByVal hasCentrifugeAnalysis As Boolean) As Double

        ' Stores the caller's unit in the shared field before any branch runs, because DryDensity,
        ' BulkDensity, TotalDensity and TotalUnitWeight read that field instead of taking a
        ' parameter; calling those helpers directly uses whatever unit the last Calculate call
        ' set, METRIC until the first call.
        unitType = theUnitType

        ' These start at 0.0 and are passed ByRef to the stress readers, which leave a component
        ' untouched when its name is absent; that is how a missing sz or shear term ends up as 0
        ' in the formulas.
        Dim sxeff As Double = 0.0
        Dim syeff As Double = 0.0
        Dim szeff As Double = 0.0
        Dim txy As Double = 0.0
        Dim tyz As Double = 0.0
        Dim tzx As Double = 0.0

        Select Case theVariable
            Case SECONDARYVARIABLES.XI

                ' Coordinates are derived in both directions, XI subtracting u from xm and XM
                ' adding u to x, so each branch needs both names and returns 0 if either is absent
                ' rather than a partial value.
                Dim xmIdx = TryVariableIndexLookup("xm", variableIndexLookupTable)

                Dim uIdx = TryVariableIndexLookup("u", variableIndexLookupTable)
                If (xmIdx = -1 OrElse uIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(xmIdx) - sourceVariables(uIdx))
                End If
            Case SECONDARYVARIABLES.YI

                Dim ymIdx = TryVariableIndexLookup("ym", variableIndexLookupTable)

                Dim vIdx = TryVariableIndexLookup("v", variableIndexLookupTable)
                If (ymIdx = -1 OrElse vIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(ymIdx) - sourceVariables(vIdx))
                End If

            Case SECONDARYVARIABLES.ZI

                Dim zmIdx = TryVariableIndexLookup("zm", variableIndexLookupTable)

                Dim wIdx = TryVariableIndexLookup("w", variableIndexLookupTable)
                If (zmIdx = -1 OrElse wIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(zmIdx) - sourceVariables(wIdx))
                End If
            Case SECONDARYVARIABLES.XM

                Dim xIdx = TryVariableIndexLookup("x", variableIndexLookupTable)

                Dim uIdx = TryVariableIndexLookup("u", variableIndexLookupTable)
                If (xIdx = -1 OrElse uIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(xIdx) + sourceVariables(uIdx))
                End If

            Case SECONDARYVARIABLES.YM

                Dim yIdx = TryVariableIndexLookup("y", variableIndexLookupTable)

                Dim vIdx = TryVariableIndexLookup("v", variableIndexLookupTable)
                If (yIdx = -1 OrElse vIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(yIdx) + sourceVariables(vIdx))
                End If
            Case SECONDARYVARIABLES.ZM

                Dim zIdx = TryVariableIndexLookup("z", variableIndexLookupTable)

                Dim wIdx = TryVariableIndexLookup("w", variableIndexLookupTable)
                If (zIdx = -1 OrElse wIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(zIdx) + sourceVariables(wIdx))
                End If
            Case SECONDARYVARIABLES.YU

                Dim yuIdx = -1

                ' YU returns the stored vertical coordinate itself, reading ym under large strain
                ' and y otherwise, with no arithmetic applied.
                If (hasLargeStrain) Then
                    yuIdx = TryVariableIndexLookup("ym", variableIndexLookupTable)
                Else
                    yuIdx = TryVariableIndexLookup("y", variableIndexLookupTable)
                End If

                If (yuIdx = -1) Then
                    Return (0.0)
                Else
                    Return (sourceVariables(yuIdx))
                End If
            Case SECONDARYVARIABLES.QUS
                ' QUS is half the spread of the in-plane principal values. With sxeff = 30, syeff
                ' = 10 and txy = 10, s1_2D gives 34.142 and s3_2D gives 5.858, so QUS = 14.142. It
                ' is returned without StressValue; adding the same uw to both principal values
                ' would not change their difference.
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Dim sh1 = s1_2D(sxeff, syeff, txy)
                        Dim sh3 = s3_2D(sxeff, syeff, txy)
                        Return qus(sh1, sh3)
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Dim sh1 = s1_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                        Dim sh3 = s3_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                        Return qus(sh1, sh3)
                    End If
                Else
                    Return (0)
                End If
            ' PUS and PUSEFF share one formula, the mean of the largest and smallest principal
            ' values (20 for sxeff = 30, syeff = 10, txy = 10), and differ only in how StressValue
            ' shifts the result by uw for the current analysis type.
            Case SECONDARYVARIABLES.PUS, SECONDARYVARIABLES.PUSEFF
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        Dim sh1 = s1_2D(sxeff, syeff, txy)
                        Dim sh3 = s3_2D(sxeff, syeff, txy)

                        Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, pus(sh1, sh3), gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        Dim sh1 = s1_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                        Dim sh3 = s3_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                        Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, pus(sh1, sh3), gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.QUK
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        ' quk2D receives szeff, which stays 0 when no sz name is present; with sx
                        ' = 30, sy = 10, sz = 5 and txy = 10 the result is sqrt(525 + 300) =
                        ' 28.723.
                        Return quk2D(sxeff, syeff, szeff, txy)
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Return quk3D(sxeff, syeff, szeff, txy, tyz, tzx)
                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.PUK, SECONDARYVARIABLES.PUKEFF
                ' PUK and PUKEFF use Get_DirectionalStress, which for system types other than 3D,
                ' 2D and ONE_DIMENSION_V accepts missing components and leaves them at 0, so puk
                ' still divides by three.
                If Not Get_DirectionalStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff) Then
                    Return (0.0)
                Else
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, puk(sxeff, syeff, szeff), gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                End If
            Case SECONDARYVARIABLES.SAVE, SECONDARYVARIABLES.SAVEEFF
                If Not Get_DirectionalStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff) Then
                    Return (0.0)
                Else
                    ' saverage averages only the x and y components; szeff is read but does not
                    ' enter the result.
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, saverage(sxeff, syeff), gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                End If
            ' TOTD is the length of the displacement vector: u = 3 and v = 4 give 5 in 2D, and
            ' adding w = 12 gives 13 in 3D.
            Case SECONDARYVARIABLES.TOTD
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim uIdx = TryVariableIndexLookup("u", variableIndexLookupTable)
                    Dim vIdx = TryVariableIndexLookup("v", variableIndexLookupTable)

                    If (uIdx = -1 OrElse vIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (totd2D(sourceVariables(uIdx), sourceVariables(vIdx)))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim uIdx = TryVariableIndexLookup("u", variableIndexLookupTable)
                    Dim vIdx = TryVariableIndexLookup("v", variableIndexLookupTable)
                    Dim wIdx = TryVariableIndexLookup("w", variableIndexLookupTable)
                    If (uIdx = -1 OrElse vIdx = -1 OrElse wIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (totd3D(sourceVariables(uIdx), sourceVariables(vIdx), sourceVariables(wIdx)))
                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.XY_DISP
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim uIdx = TryVariableIndexLookup("u", variableIndexLookupTable)
                    Dim vIdx = TryVariableIndexLookup("v", variableIndexLookupTable)
                    If (uIdx = -1 OrElse vIdx = -1) Then
                        Return (0.0)
                    Else
                        ' The paired magnitudes reuse totd2D on two of the three components;
                        ' argument order does not matter because the squares are summed.
                        Return (totd2D(sourceVariables(uIdx), sourceVariables(vIdx)))
                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.YZ_DISP
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim vIdx = TryVariableIndexLookup("v", variableIndexLookupTable)
                    Dim wIdx = TryVariableIndexLookup("w", variableIndexLookupTable)
                    If (vIdx = -1 OrElse wIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (totd2D(sourceVariables(vIdx), sourceVariables(wIdx)))
                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.ZX_DISP
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim uIdx = TryVariableIndexLookup("u", variableIndexLookupTable)
                    Dim wIdx = TryVariableIndexLookup("w", variableIndexLookupTable)
                    If (uIdx = -1 OrElse wIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (totd2D(sourceVariables(uIdx), sourceVariables(wIdx)))
                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.SX, SECONDARYVARIABLES.SXEFF

                Dim sxIdx = -1

                ' SX and SXEFF read the one stored x component, sx in total stress analysis and
                ' sxeff otherwise, and leave the conversion to StressValue, so the same branch
                ' yields total or effective output depending on the member requested.
                If (hasTotalStressAnalysis) Then
                    sxIdx = TryVariableIndexLookup("sx", variableIndexLookupTable)
                Else
                    sxIdx = TryVariableIndexLookup("sxeff", variableIndexLookupTable)
                End If

                If (sxIdx = -1) Then
                    Return (0)
                Else
                    sxeff = sourceVariables(sxIdx)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, sxeff, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                End If
            Case SECONDARYVARIABLES.SY, SECONDARYVARIABLES.SYEFF

                Dim syIdx = -1

                If (hasTotalStressAnalysis) Then
                    syIdx = TryVariableIndexLookup("sy", variableIndexLookupTable)
                Else
                    syIdx = TryVariableIndexLookup("syeff", variableIndexLookupTable)
                End If

                If (syIdx = -1) Then
                    Return (0)
                Else
                    syeff = sourceVariables(syIdx)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, syeff, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                End If
            Case SECONDARYVARIABLES.SZ, SECONDARYVARIABLES.SZEFF

                Dim szIdx = -1

                If (hasTotalStressAnalysis) Then
                    szIdx = TryVariableIndexLookup("sz", variableIndexLookupTable)
                Else
                    szIdx = TryVariableIndexLookup("szeff", variableIndexLookupTable)
                End If

                If (szIdx = -1) Then
                    Return (0)
                Else
                    szeff = sourceVariables(szIdx)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, szeff, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                End If
            ' All six principal members share this branch and principlestress chooses the formula
            ' from the member. The component readers must succeed first, so a missing required
            ' component returns 0 before StressValue gets the chance to throw for a missing hp.
            Case SECONDARYVARIABLES.S1, SECONDARYVARIABLES.S2, SECONDARYVARIABLES.S3, SECONDARYVARIABLES.S1EFF, SECONDARYVARIABLES.S2EFF, SECONDARYVARIABLES.S3EFF
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        ' In 2D the out-of-plane normal and the two extra shears are passed as
                        ' literal 0, so an sz or syz stored in a 2D model does not enter the
                        ' principal values.
                        Return principlestress(variableIndexLookupTable, sourceVariables, theVariable, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, 0.0, txy, 0.0, 0.0)
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        Return principlestress(variableIndexLookupTable, sourceVariables, theVariable, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        ' ONE_DIMENSION_V keeps only syeff, so S1 becomes that stress shifted by
                        ' StressValue while S2 and S3 get 0 from principlestress.
                        Return principlestress(variableIndexLookupTable, sourceVariables, theVariable, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, 0.0, syeff, 0.0, 0.0, 0.0, 0.0)
                    End If
                Else
                    Return (0)
                End If
            ' THET is a 2D-only angle in degrees from thet; sxeff = 30, syeff = 10 and txy = 10
            ' give 22.5.
            Case SECONDARYVARIABLES.THET
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Return (thet(sxeff, syeff, txy))

                    End If
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.STMAX
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Dim sh1 = s1_2D(sxeff, syeff, txy)
                        Dim sh3 = s3_2D(sxeff, syeff, txy)

                        ' Half the spread of principal values, equal to the radius used in s1_2D,
                        ' so 30, 10, 10 gives 14.142; the 3D branch uses the largest and smallest
                        ' of the three sorted roots.
                        Return ((sh1 - sh3) / 2)

                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Dim sh1 = s1_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                        Dim sh3 = s3_3D(sxeff, syeff, szeff, txy, tyz, tzx)

                        Return ((sh1 - sh3) / 2)

                    End If
                Else
                    Return (0)
                End If
            ' STHET reads strains ex, ey and exy rather than stresses and is defined only in 2D.
            Case SECONDARYVARIABLES.STHET
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse exyIdx = -1) Then
                        Return (0.0)
                    Else
                        Return sthet(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(exyIdx))
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.E1
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse exyIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim ex = sourceVariables(exIdx)
                        Dim ey = sourceVariables(eyIdx)
                        Dim exy = sourceVariables(exyIdx)
                        ' The 2D principal strain needs all three strain names; if any is missing
                        ' the branch returns 0 without computing partial terms.
                        Return (e1_2D(ex, ey, exy))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim ezIdx = TryVariableIndexLookup("ez", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)
                    Dim eyzIdx = TryVariableIndexLookup("eyz", variableIndexLookupTable)
                    Dim exzIdx = TryVariableIndexLookup("exz", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse ezIdx = -1 OrElse exyIdx = -1 OrElse eyzIdx = -1 OrElse exzIdx = -1) Then
                        Return (0.0)
                    Else
                        ' 3D principal strains reuse the stress eigenvalue solver, dividing each
                        ' shear strain by two first, the same halving that e1_2D and e3_2D apply
                        ' to exy.
                        Return (s1_3D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(ezIdx), sourceVariables(exyIdx) / 2.0, sourceVariables(eyzIdx) / 2.0, sourceVariables(exzIdx) / 2.0))
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.E2
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim ezIdx = TryVariableIndexLookup("ez", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)
                    Dim eyzIdx = TryVariableIndexLookup("eyz", variableIndexLookupTable)
                    Dim exzIdx = TryVariableIndexLookup("exz", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse ezIdx = -1 OrElse exyIdx = -1 OrElse eyzIdx = -1 OrElse exzIdx = -1) Then
                        Return (0.0)
                    Else
                        ' E2 has no 2D branch and returns 0 outside 3D.
                        Return (s2_3D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(ezIdx), sourceVariables(exyIdx) / 2.0, sourceVariables(eyzIdx) / 2.0, sourceVariables(exzIdx) / 2.0))
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.E3
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse exyIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (e3_2D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(exyIdx)))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim ezIdx = TryVariableIndexLookup("ez", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)
                    Dim eyzIdx = TryVariableIndexLookup("eyz", variableIndexLookupTable)
                    Dim exzIdx = TryVariableIndexLookup("exz", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse ezIdx = -1 OrElse exyIdx = -1 OrElse eyzIdx = -1 OrElse exzIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (s3_3D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(ezIdx), sourceVariables(exyIdx) / 2.0, sourceVariables(eyzIdx) / 2.0, sourceVariables(exzIdx) / 2.0))
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.EVOL
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse exyIdx = -1) Then
                        Return (0.0)
                    Else
                        ' EVOL in 2D goes through e1_2D and e3_2D rather than adding ex and ey
                        ' directly, so it still requires exy to be present even though the result
                        ' does not depend on it.
                        Dim e1val = e1_2D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(exyIdx))
                        Dim e3val = e3_2D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(exyIdx))
                        Return (evol_2D(e1val, e3val))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim ezIdx = TryVariableIndexLookup("ez", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse ezIdx = -1) Then
                        Return (0.0)
                    Else
                        ' In 3D the volume strain is the plain sum of the three normal strains;
                        ' shear strains are not looked up.
                        Return evol_3D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(ezIdx))
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.EDEV
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse exyIdx = -1) Then
                        Return (0.0)
                    Else
                        ' edev_2D and edev_3D take the shear strains undivided, unlike the
                        ' principal strain calls, and weight their squares by 1.5 internally.
                        Return (edev_2D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(exyIdx)))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim exIdx = TryVariableIndexLookup("ex", variableIndexLookupTable)
                    Dim eyIdx = TryVariableIndexLookup("ey", variableIndexLookupTable)
                    Dim ezIdx = TryVariableIndexLookup("ez", variableIndexLookupTable)
                    Dim exyIdx = TryVariableIndexLookup("exy", variableIndexLookupTable)
                    Dim eyzIdx = TryVariableIndexLookup("eyz", variableIndexLookupTable)
                    Dim exzIdx = TryVariableIndexLookup("exz", variableIndexLookupTable)

                    If (exIdx = -1 OrElse eyIdx = -1 OrElse ezIdx = -1 OrElse exyIdx = -1 OrElse eyzIdx = -1 OrElse exzIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (edev_3D(sourceVariables(exIdx), sourceVariables(eyIdx), sourceVariables(ezIdx), sourceVariables(exyIdx), sourceVariables(eyzIdx), sourceVariables(exzIdx)))
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.THETX1, SECONDARYVARIABLES.THETY1, SECONDARYVARIABLES.THETZ1
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        Dim sh1 As Double

                        ' The principal value is requested as S1 in total stress analysis and
                        ' S1EFF otherwise; in both pairings StressValue returns it unshifted, so
                        ' sh1 is an eigenvalue of exactly the state that PSDirectionCosine_3D
                        ' receives. Requesting the other member would add or subtract uw, and the
                        ' cofactor vector would no longer belong to a principal value.
                        If hasTotalStressAnalysis Then
                            sh1 = principlestress(variableIndexLookupTable, sourceVariables, SECONDARYVARIABLES.S1, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                        Else
                            sh1 = principlestress(variableIndexLookupTable, sourceVariables, SECONDARYVARIABLES.S1EFF, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                        End If

                        ' The member name is lowercased and cut to five characters, so THETX1
                        ' becomes thetx, THETY1 thety and THETZ1 thetz, the three strings
                        ' PSDirectionCosine_3D accepts; renaming these members would break that
                        ' match.
                        Return PSDirectionCosine_3D("s1", theVariable.ToString().ToLower().Substring(0, 5), sh1, sxeff, syeff, szeff, txy, tyz, tzx)
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.THETX2, SECONDARYVARIABLES.THETY2, SECONDARYVARIABLES.THETZ2
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        Dim sh2 As Double

                        If hasTotalStressAnalysis Then
                            sh2 = principlestress(variableIndexLookupTable, sourceVariables, SECONDARYVARIABLES.S2, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                        Else
                            sh2 = principlestress(variableIndexLookupTable, sourceVariables, SECONDARYVARIABLES.S2EFF, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                        End If

                        ' The same five-character cut selects the component for the second
                        ' principal direction.
                        Return PSDirectionCosine_3D("s2", theVariable.ToString().ToLower().Substring(0, 5), sh2, sxeff, syeff, szeff, txy, tyz, tzx)
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.THETX3, SECONDARYVARIABLES.THETY3, SECONDARYVARIABLES.THETZ3
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0.0)
                    Else
                        Dim sh3 As Double

                        If hasTotalStressAnalysis Then
                            sh3 = principlestress(variableIndexLookupTable, sourceVariables, SECONDARYVARIABLES.S3, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                        Else
                            sh3 = principlestress(variableIndexLookupTable, sourceVariables, SECONDARYVARIABLES.S3EFF, theSystemType, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis, sxeff, syeff, szeff, txy, tzx, tyz)
                        End If

                        Return PSDirectionCosine_3D("s3", theVariable.ToString().ToLower().Substring(0, 5), sh3, sxeff, syeff, szeff, txy, tyz, tzx)
                    End If
                Else
                    Return (0.0)
                End If
            Case SECONDARYVARIABLES.UW
                ' UW calls Calc_uw directly without a system-type test, so a missing hp, or a
                ' missing uw in centrifuge analysis, raises InvalidOperationException instead of
                ' returning 0 as the other branches do.
                Return Calc_uw(variableIndexLookupTable, sourceVariables, gww, hasCentrifugeAnalysis)
            Case SECONDARYVARIABLES.MOB
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Dim sh1 = s1_2D(sxeff, syeff, txy)
                        Dim sh3 = s3_2D(sxeff, syeff, txy)

                        ' MobStrength divides half the spread by the geometric mean of s1 and s3;
                        ' s1 = 40 and s3 = 10 give 0.5 * 30 / 20 = 0.75.
                        Return (MobStrength(sh1, sh3))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    If Not Get_DirectionalAndShearStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff, txy, tzx, tyz) Then
                        Return (0)
                    Else
                        Dim sh1 = s1_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                        Dim sh3 = s3_3D(sxeff, syeff, szeff, txy, tyz, tzx)

                        Return (MobStrength(sh1, sh3))
                    End If
                Else
                    Return (0)
                End If
            ' H adds hp to the vertical coordinate, z or zm for AXISMMETRIC and 3D and y or ym for
            ' 2D and ONE_DIMENSION_V; hp = 3 and y = 12 give 15.
            Case SECONDARYVARIABLES.H
                If theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC OrElse theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim hpIdx = TryVariableIndexLookup("hp", variableIndexLookupTable)

                    Dim zyIdx = -1

                    If (hasLargeStrain) Then
                        zyIdx = TryVariableIndexLookup("zm", variableIndexLookupTable)
                    Else
                        zyIdx = TryVariableIndexLookup("z", variableIndexLookupTable)
                    End If

                    If (hpIdx = -1 OrElse zyIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (sourceVariables(hpIdx) + sourceVariables(zyIdx))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION OrElse theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    Dim hpIdx = TryVariableIndexLookup("hp", variableIndexLookupTable)

                    Dim zyIdx = -1

                    If (hasLargeStrain) Then
                        zyIdx = TryVariableIndexLookup("ym", variableIndexLookupTable)
                    Else
                        zyIdx = TryVariableIndexLookup("y", variableIndexLookupTable)
                    End If

                    If (hpIdx = -1 OrElse zyIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (sourceVariables(hpIdx) + sourceVariables(zyIdx))
                    End If
                End If
            Case SECONDARYVARIABLES.FLUXX

                Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)
                Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)

                If (kxIdx = -1 OrElse gradxIdx = -1) Then
                    Return (0.0)
                Else
                    Dim kx = sourceVariables(kxIdx)
                    Dim gradx = sourceVariables(gradxIdx)
                    ' Directional flux is the negated product of conductivity and gradient, so kx
                    ' = 1e-5 and gradx = 0.5 give -5e-6.
                    Return -kx * gradx
                End If
            Case SECONDARYVARIABLES.FLUXY

                Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)
                Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)

                If (kyIdx = -1 OrElse gradyIdx = -1) Then
                    Return (0.0)
                Else
                    Dim ky = sourceVariables(kyIdx)
                    Dim grady = sourceVariables(gradyIdx)
                    Return -ky * grady
                End If
            Case SECONDARYVARIABLES.FLUXZ

                Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)
                Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)

                If (kzIdx = -1 OrElse gradzIdx = -1) Then
                    Return (0.0)
                Else
                    Dim kz = sourceVariables(kzIdx)
                    Dim gradz = sourceVariables(gradzIdx)
                    Return -kz * gradz
                End If
            Case SECONDARYVARIABLES.FLUXR

                Dim krIdx = TryVariableIndexLookup("kr", variableIndexLookupTable)
                Dim gradrIdx = TryVariableIndexLookup("gradr", variableIndexLookupTable)

                If (krIdx = -1 OrElse gradrIdx = -1) Then
                    Return (0.0)
                Else
                    Dim kr = sourceVariables(krIdx)
                    Dim gradr = sourceVariables(gradrIdx)
                    Return -kr * gradr
                End If

            Case SECONDARYVARIABLES.LOGKX

                Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)

                If (kxIdx = -1) Then
                    Return (0.0)
                Else
                    ' Math.Log10 returns negative infinity for 0 and NaN for a negative value, and
                    ' these are returned as they are; only a missing name gives 0.
                    Return Math.Log10(sourceVariables(kxIdx))
                End If

            Case SECONDARYVARIABLES.LOGKY

                Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)

                If (kyIdx = -1) Then
                    Return (0.0)
                Else
                    Return Math.Log10(sourceVariables(kyIdx))
                End If

            Case SECONDARYVARIABLES.LOGKZ

                Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)

                If (kzIdx = -1) Then
                    Return (0.0)
                Else
                    Return Math.Log10(sourceVariables(kzIdx))
                End If

            Case SECONDARYVARIABLES.LOGKR

                Dim krIdx = TryVariableIndexLookup("kr", variableIndexLookupTable)

                If (krIdx = -1) Then
                    Return (0.0)
                Else
                    Return Math.Log10(sourceVariables(krIdx))
                End If

            Case SECONDARYVARIABLES.FLUX

                ' FLUX is the unsigned magnitude of the component fluxes, unlike the signed FLUXX
                ' to FLUXR; kx = 2, gradx = 3, ky = 4 and grady = 1 give sqrt(36 + 16) = 7.211.
                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then

                    Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)
                    Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)
                    Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                    Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)

                    If (kxIdx = -1 OrElse kyIdx = -1 OrElse gradxIdx = -1 OrElse gradyIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (flux_2D(sourceVariables(kxIdx), sourceVariables(gradxIdx), sourceVariables(kyIdx), sourceVariables(gradyIdx)))
                    End If

                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then

                    Dim krIdx = TryVariableIndexLookup("kr", variableIndexLookupTable)
                    Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)
                    Dim gradrIdx = TryVariableIndexLookup("gradr", variableIndexLookupTable)
                    Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)

                    If (krIdx = -1 OrElse kzIdx = -1 OrElse gradrIdx = -1 OrElse gradzIdx = -1) Then
                        Return (0.0)
                    Else
                        ' AXISMMETRIC feeds the r and z names into the same two-component flux_2D.
                        Return (flux_2D(sourceVariables(krIdx), sourceVariables(gradrIdx), sourceVariables(kzIdx), sourceVariables(gradzIdx)))
                    End If

                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                    Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)
                    Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)
                    Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)
                    Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                    Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)
                    Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)

                    If (kxIdx = -1 OrElse kyIdx = -1 OrElse kzIdx = -1 OrElse gradxIdx = -1 OrElse gradyIdx = -1 OrElse gradzIdx = -1) Then
                        Return (0.0)
                    Else
                        Return (flux_3D(sourceVariables(kxIdx), sourceVariables(gradxIdx), sourceVariables(kyIdx), sourceVariables(gradyIdx), sourceVariables(kzIdx), sourceVariables(gradzIdx)))
                    End If

                End If
            Case SECONDARYVARIABLES.VX

                Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)
                Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                If (kxIdx = -1 OrElse gradxIdx = -1 OrElse vwcIdx = -1) Then
                    Return (0.0)
                Else
                    Dim kx = sourceVariables(kxIdx)
                    Dim gradx = sourceVariables(gradxIdx)
                    Dim vwc = sourceVariables(vwcIdx)
                    ' Each directional velocity is the signed flux divided by vwc; vwc = 0 yields
                    ' infinity or NaN, because Double division does not throw.
                    Return (-kx * gradx / vwc)
                End If
            Case SECONDARYVARIABLES.VY

                Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)
                Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)
                Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                If (kyIdx = -1 OrElse gradyIdx = -1 OrElse vwcIdx = -1) Then
                    Return (0.0)
                Else
                    Dim ky = sourceVariables(kyIdx)
                    Dim grady = sourceVariables(gradyIdx)
                    Dim vwc = sourceVariables(vwcIdx)
                    Return (-ky * grady / vwc)
                End If
            Case SECONDARYVARIABLES.VZ

                Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)
                Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)
                Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                If (kzIdx = -1 OrElse gradzIdx = -1 OrElse vwcIdx = -1) Then
                    Return (0.0)
                Else
                    Dim kz = sourceVariables(kzIdx)
                    Dim gradz = sourceVariables(gradzIdx)
                    Dim vwc = sourceVariables(vwcIdx)
                    Return (-kz * gradz / vwc)
                End If
            Case SECONDARYVARIABLES.VRAD

                Dim krIdx = TryVariableIndexLookup("kr", variableIndexLookupTable)
                Dim gradrIdx = TryVariableIndexLookup("gradr", variableIndexLookupTable)
                Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                If (krIdx = -1 OrElse gradrIdx = -1 OrElse vwcIdx = -1) Then
                    Return (0.0)
                Else
                    Dim kr = sourceVariables(krIdx)
                    Dim gradr = sourceVariables(gradrIdx)
                    Dim vwc = sourceVariables(vwcIdx)
                    Return (-kr * gradr / vwc)
                End If
            Case SECONDARYVARIABLES.VAVG

                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then

                    Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)
                    Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)
                    Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                    Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)
                    Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                    If (kxIdx = -1 OrElse kyIdx = -1 OrElse gradxIdx = -1 OrElse gradyIdx = -1 Or vwcIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim kx = sourceVariables(kxIdx)
                        Dim ky = sourceVariables(kyIdx)
                        Dim gradx = sourceVariables(gradxIdx)
                        Dim grady = sourceVariables(gradyIdx)
                        Dim vwc = sourceVariables(vwcIdx)
                        ' VAVG divides the unsigned FLUX magnitude by vwc, so for positive vwc it
                        ' is never negative, unlike VX to VRAD.
                        Return (flux_2D(kx, gradx, ky, grady) / vwc)
                    End If

                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then

                    Dim krIdx = TryVariableIndexLookup("kr", variableIndexLookupTable)
                    Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)
                    Dim gradrIdx = TryVariableIndexLookup("gradr", variableIndexLookupTable)
                    Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)
                    Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                    If (krIdx = -1 OrElse kzIdx = -1 OrElse gradrIdx = -1 OrElse gradzIdx = -1 Or vwcIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim kr = sourceVariables(krIdx)
                        Dim kz = sourceVariables(kzIdx)
                        Dim gradr = sourceVariables(gradrIdx)
                        Dim gradz = sourceVariables(gradzIdx)
                        Dim vwc = sourceVariables(vwcIdx)
                        Return (flux_2D(kr, gradr, kz, gradz) / vwc)
                    End If

                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                    Dim kxIdx = TryVariableIndexLookup("kx", variableIndexLookupTable)
                    Dim kyIdx = TryVariableIndexLookup("ky", variableIndexLookupTable)
                    Dim kzIdx = TryVariableIndexLookup("kz", variableIndexLookupTable)
                    Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                    Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)
                    Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)
                    Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                    If (kxIdx = -1 OrElse kyIdx = -1 OrElse kzIdx = -1 OrElse gradxIdx = -1 OrElse gradyIdx = -1 OrElse gradzIdx = -1 OrElse vwcIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim kx = sourceVariables(kxIdx)
                        Dim ky = sourceVariables(kyIdx)
                        Dim kz = sourceVariables(kzIdx)
                        Dim gradx = sourceVariables(gradxIdx)
                        Dim grady = sourceVariables(gradyIdx)
                        Dim gradz = sourceVariables(gradzIdx)
                        Dim vwc = sourceVariables(vwcIdx)
                        Return (flux_3D(kx, gradx, ky, grady, kz, gradz) / vwc)
                    End If

                End If
            Case SECONDARYVARIABLES.GRADIENT

                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                    Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)

                    If (gradxIdx = -1 OrElse gradyIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim gradx = sourceVariables(gradxIdx)
                        Dim grady = sourceVariables(gradyIdx)
                        ' GRADIENT is the length of the gradient vector; gradx = 3 and grady = 4
                        ' give 5.
                        Return (Math.Sqrt(Math.Pow(gradx, 2) + Math.Pow(grady, 2)))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC Then
                    Dim gradrIdx = TryVariableIndexLookup("gradr", variableIndexLookupTable)
                    Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)

                    If (gradrIdx = -1 OrElse gradzIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim gradr = sourceVariables(gradrIdx)
                        Dim gradz = sourceVariables(gradzIdx)
                        Return (Math.Sqrt(Math.Pow(gradr, 2) + Math.Pow(gradz, 2)))
                    End If
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then  'Also 3D
                    Dim gradxIdx = TryVariableIndexLookup("gradx", variableIndexLookupTable)
                    Dim gradyIdx = TryVariableIndexLookup("grady", variableIndexLookupTable)
                    Dim gradzIdx = TryVariableIndexLookup("gradz", variableIndexLookupTable)
                    If (gradxIdx = -1 OrElse gradyIdx = -1 OrElse gradzIdx = -1) Then
                        Return (0.0)
                    Else
                        Dim gradx = sourceVariables(gradxIdx)
                        Dim grady = sourceVariables(gradyIdx)
                        Dim gradz = sourceVariables(gradzIdx)
                        Return (Math.Sqrt(Math.Pow(gradx, 2) + Math.Pow(grady, 2) + Math.Pow(gradz, 2)))
                    End If
                End If
            Case SECONDARYVARIABLES.GS
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim scIdx = TryVariableIndexLookup("sc", variableIndexLookupTable)

                If (vrIdx = -1 OrElse scIdx = -1) Then
                    Return (0.0)
                Else
                    ' GS passes vr as e to SpecifyGravity.
                    Return SpecifyGravity(sourceVariables(vrIdx), sourceVariables(scIdx))
                End If
            Case SECONDARYVARIABLES.GWC
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim satIdx = TryVariableIndexLookup("sat", variableIndexLookupTable)
                Dim scIdx = TryVariableIndexLookup("sc", variableIndexLookupTable)

                If (vrIdx = -1 OrElse satIdx = -1 OrElse scIdx = -1) Then
                    Return (0.0)
                Else
                    ' Argument order differs from the lookup order: GravimetricWaterContent takes
                    ' sat first, then vr, then sc.
                    Return GravimetricWaterContent(sourceVariables(satIdx), sourceVariables(vrIdx), sourceVariables(scIdx))
                End If
            Case SECONDARYVARIABLES.N
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)

                If (vrIdx = -1) Then
                    Return (0.0)
                Else
                    ' Porosity needs only vr; vr = 0.6 gives 0.375.
                    Return Porosity(sourceVariables(vrIdx))
                End If
            Case SECONDARYVARIABLES.PD
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim scIdx = TryVariableIndexLookup("sc", variableIndexLookupTable)

                If (vrIdx = -1 OrElse scIdx = -1) Then
                    Return (0.0)
                Else
                    ' The density branches pass vr and sc to helpers that read the shared unitType
                    ' set at the top of this function.
                    Return DryDensity(sourceVariables(vrIdx), sourceVariables(scIdx))
                End If
            Case SECONDARYVARIABLES.PM
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim scIdx = TryVariableIndexLookup("sc", variableIndexLookupTable)

                If (vrIdx = -1 OrElse scIdx = -1) Then
                    Return (0.0)
                Else
                    Return BulkDensity(sourceVariables(vrIdx), sourceVariables(scIdx))
                End If
            Case SECONDARYVARIABLES.PT
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim scIdx = TryVariableIndexLookup("sc", variableIndexLookupTable)
                Dim satIdx = TryVariableIndexLookup("sat", variableIndexLookupTable)

                If (vrIdx = -1 OrElse scIdx = -1 OrElse satIdx = -1) Then
                    Return (0.0)
                Else
                    Return TotalDensity(sourceVariables(vrIdx), sourceVariables(scIdx), sourceVariables(satIdx))
                End If
            Case SECONDARYVARIABLES.UWT
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim scIdx = TryVariableIndexLookup("sc", variableIndexLookupTable)
                Dim satIdx = TryVariableIndexLookup("sat", variableIndexLookupTable)

                If (vrIdx = -1 OrElse scIdx = -1 OrElse satIdx = -1) Then
                    Return (0.0)
                Else
                    ' UWT converts the total density: metric values are scaled by GRAVITY_SI /
                    ' ROW_WATER_SI, other units return the density itself.
                    Return TotalUnitWeight(TotalDensity(sourceVariables(vrIdx), sourceVariables(scIdx), sourceVariables(satIdx)))
                End If
            Case SECONDARYVARIABLES.VAC
                Dim vrIdx = TryVariableIndexLookup("vr", variableIndexLookupTable)
                Dim vwcIdx = TryVariableIndexLookup("vwc", variableIndexLookupTable)

                If (vrIdx = -1 OrElse vwcIdx = -1) Then
                    Return (0.0)
                Else
                    ' VAC is porosity minus vwc, so vr = 0.6 and vwc = 0.2 give 0.375 - 0.2 =
                    ' 0.175.
                    Return VolumetricAirContent(Porosity(sourceVariables(vrIdx)), sourceVariables(vwcIdx))
                End If
            ' Every declared member except the sentinel has its own Case, so only the sentinel or
            ' a cast value outside the enum reaches this and returns 0.
            Case Else
                Return (0)
        End Select

    End Function

    ''' <summary>
    ''' In centrifuge analysis the stored uw is returned as is; otherwise hp is multiplied by gww,
    ''' so hp = 5 and gww = 9.807 give 49.035. Unlike the Calculate branches, a missing name throws
    ''' InvalidOperationException rather than yielding 0, so any caller of StressValue or of the UW
    ''' case has to expect that exception.
    ''' </summary>
    Private Shared Function Calc_uw(ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                    ByVal sourceVariables As Double(),
                                    ByVal gww As Single,
                                    ByVal hasCentrifugeAnalysis As Boolean) As Double

        If hasCentrifugeAnalysis Then
            Dim uwIdx = TryVariableIndexLookup("uw", variableIndexLookupTable)
            If (uwIdx <> -1) Then
                Return (sourceVariables(uwIdx))
            Else
                Throw New InvalidOperationException("Missing primary variable uw for centrifuge analysis")
            End If
        Else
            Dim hpIdx = TryVariableIndexLookup("hp", variableIndexLookupTable)
            If (hpIdx <> -1) Then
                Return (sourceVariables(hpIdx) * gww)
            Else
                Throw New InvalidOperationException("Missing primary variable hp to calculate pore water pressure uw")
            End If
        End If

    End Function

    ''' <summary>
    ''' Case-insensitive linear search that returns the first position whose trimmed list entry
    ''' equals strVarName, or -1 when the list is Nothing or holds no match; the True argument of
    ''' String.Compare makes the comparison ignore case.
    ''' </summary>
    Private Shared Function GetVariableIndex(ByVal strVarName As String, ByVal theVariableNames As List(Of String)) As Integer

        Dim varIndex As Integer

        If IsNothing(theVariableNames) Then
            Return (-1)
        Else
            For varIndex = 0 To theVariableNames.Count - 1
                If String.Compare(Trim(theVariableNames(varIndex)), strVarName, True) = 0 Then
                    Return (varIndex)
                End If
            Next
            Return (-1)
        End If

    End Function

    ' Calculates stress values
    Private Shared Function Get_DirectionalAndShearStress(ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                                          ByVal sourceVariables As Double(),
                                                          ByVal theSystemType As GeneralDEF.SYSTEM_TYPE,
                                                          ByVal hasTotalStressAnalysis As Boolean,
                                                          ByRef sxeff As Double,
                                                          ByRef syeff As Double,
                                                          ByRef szeff As Double,
                                                          ByRef txy As Double,
                                                          ByRef tzx As Double,
                                                          ByRef tyz As Double) As Boolean

        ' Reads the normal components first and returns False early if they are incomplete, then
        ' adds the shear terms. The ByRef order is txy, tzx, tyz, unlike the txy, tyz, tzx order
        ' of s1_3D and quk3D; the calls in Calculate pass their locals in matching positions, and
        ' swapping them would mix the yz and zx shears.
        If Not Get_DirectionalStress(variableIndexLookupTable, sourceVariables, theSystemType, hasTotalStressAnalysis, sxeff, syeff, szeff) Then
            Return (False)
        End If

        Dim sxyIdx = TryVariableIndexLookup("sxy", variableIndexLookupTable)
        Dim syzIdx = TryVariableIndexLookup("syz", variableIndexLookupTable)
        Dim sxzIdx = TryVariableIndexLookup("sxz", variableIndexLookupTable)

        ' 3D requires all three shear names and 2D requires sxy; other system types accept missing
        ' shears and keep the caller's value, which Calculate initialises to 0.
        If (theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso (sxyIdx = -1 OrElse syzIdx = -1 OrElse sxzIdx = -1)) OrElse (theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso sxyIdx = -1) Then
            Return (False)
        End If

        ' Shear components found beyond the required set are still copied, so a 2D model that also
        ' stores syz or sxz hands them back; the 2D branches of Calculate either ignore them or
        ' pass 0 in their place.
        If (sxyIdx <> -1) Then
            txy = sourceVariables(sxyIdx)
        End If

        If (syzIdx <> -1) Then
            tyz = sourceVariables(syzIdx)
        End If

        If (sxzIdx <> -1) Then
            tzx = sourceVariables(sxzIdx)
        End If

        Return (True)

    End Function

    ' Calculates stress values
    Private Shared Function Get_DirectionalStress(ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                                  ByVal sourceVariables As Double(),
                                                  ByVal theSystemType As GeneralDEF.SYSTEM_TYPE,
                                                  ByVal hasTotalStressAnalysis As Boolean,
                                                  ByRef sxeff As Double,
                                                  ByRef syeff As Double,
                                                  ByRef szeff As Double) As Boolean

        ' Chooses the stored component names by analysis type, sx, sy, sz for total stress and
        ' sxeff, syeff, szeff otherwise, so the later formulas work on whichever form was saved
        ' and StressValue converts the result.
        Dim sxIdx As Integer = -1
        Dim syIdx As Integer = -1
        Dim szIdx As Integer = -1

        If hasTotalStressAnalysis Then
            sxIdx = TryVariableIndexLookup("sx", variableIndexLookupTable)
            syIdx = TryVariableIndexLookup("sy", variableIndexLookupTable)
            szIdx = TryVariableIndexLookup("sz", variableIndexLookupTable)
        Else
            sxIdx = TryVariableIndexLookup("sxeff", variableIndexLookupTable)
            syIdx = TryVariableIndexLookup("syeff", variableIndexLookupTable)
            szIdx = TryVariableIndexLookup("szeff", variableIndexLookupTable)
        End If

        ' Required names by system type: all three in 3D, sx and sy in 2D, only sy in
        ' ONE_DIMENSION_V; AXISMMETRIC and ONE_DIMENSION_H have no requirement, so this check
        ' never fails for them and absent components keep the caller's value.
        If (theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso (sxIdx = -1 OrElse syIdx = -1 OrElse szIdx = -1)) OrElse ((theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION AndAlso (sxIdx = -1 OrElse syIdx = -1)) OrElse (theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso syIdx = -1)) Then
            Return (False)
        End If

        ' Each found component overwrites the caller's variable even beyond the required set, so a
        ' 2D model that stores sz passes it on to quk2D.
        If (sxIdx <> -1) Then
            sxeff = sourceVariables(sxIdx)
        End If

        If (syIdx <> -1) Then
            syeff = sourceVariables(syIdx)
        End If

        If (szIdx <> -1) Then
            szeff = sourceVariables(szIdx)
        End If

        Return (True)

    End Function

    ''' <summary>
    ''' Mean of the largest and smallest principal values: s1 = 34.142 and s3 = 5.858 give 20.
    ''' </summary>
    Public Shared Function pus(ByVal s1 As Double, ByVal s3 As Double) As Double

        Dim mean_pus As Double
        mean_pus = (s1 + s3) / 2

        Return mean_pus

    End Function

    ''' <summary>
    ''' Half the difference of the same pair: s1 = 34.142 and s3 = 5.858 give 14.142.
    ''' </summary>
    Public Shared Function qus(ByVal s1 As Double, ByVal s3 As Double) As Double

        Dim mean_qus As Double
        mean_qus = (s1 - s3) / 2

        Return mean_qus

    End Function

    ''' <summary>
    ''' Mean of the three normal components, (30 + 10 + 5) / 3 = 15; this equals the mean of the
    ''' three principal values, because the sum of the diagonal terms does not change under
    ''' rotation.
    ''' </summary>
    Public Shared Function puk(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double) As Double

        Dim mean_puk As Double
        mean_puk = (sx + sy + sz) / 3

        Return mean_puk

    End Function

    ''' <summary>
    ''' Same form as quk3D with tyz and tzx taken as 0; it still uses sz, so a 2D caller without an
    ''' sz name feeds 0 there.
    ''' </summary>
    Public Shared Function quk2D(ByVal sx As Double, ByVal sy As Double, sz As Double, ByVal txy As Double) As Double

        Dim quk_sh As Double
        quk_sh = Math.Sqrt(((sx - sy) ^ 2 + (sy - sz) ^ 2 + (sz - sx) ^ 2) / 2 + 3 * txy ^ 2)

        Return quk_sh

    End Function

    ''' <summary>
    ''' Square root of half the sum of squared normal differences plus three times the squared
    ''' shears; the diagonal state 30, 20, 10 gives sqrt((100 + 100 + 400) / 2) = 17.321.
    ''' </summary>
    Public Shared Function quk3D(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Dim quk_sh As Double
        quk_sh = Math.Sqrt(((sx - sy) ^ 2 + (sy - sz) ^ 2 + (sz - sx) ^ 2) / 2 + 3 * (txy ^ 2 + tyz ^ 2 + tzx ^ 2))

        Return quk_sh

    End Function

    ''' <summary>
    ''' Averages two normal components only, (30 + 10) / 2 = 20.
    ''' </summary>
    Public Shared Function saverage(ByVal sx As Double, ByVal sy As Double) As Double

        Dim sav_s As Double

        sav_s = (sx + sy) / 2

        Return (sav_s)

    End Function

    ''' <summary>
    ''' Euclidean length of two components; the paired-displacement branches use it as well as 2D
    ''' TOTD.
    ''' </summary>
    Private Shared Function totd2D(ByVal u As Double, ByVal v As Double) As Double

        Dim totd_sh As Double
        totd_sh = Math.Sqrt(u ^ 2 + v ^ 2)

        Return totd_sh

    End Function

    ''' <summary>
    ''' Euclidean length of three components: 3, 4 and 12 give 13.
    ''' </summary>
    Private Shared Function totd3D(ByVal u As Double, ByVal v As Double, ByVal w As Double) As Double

        Dim totd_sh As Double
        totd_sh = Math.Sqrt(u ^ 2 + v ^ 2 + w ^ 2)

        Return totd_sh

    End Function

    ''' <summary>
    ''' Computes the requested principal value from the given components and passes it through
    ''' StressValue, so S1 and S1EFF differ only by the uw shift. Shears arrive as txy, tzx, tyz and
    ''' are reordered into the txy, tyz, tzx order that s1_3D and its siblings expect. Members other
    ''' than the six principal ones match no Case and return the Double default 0.
    ''' </summary>
    Private Shared Function principlestress(ByVal variableIndexLookupTable As Dictionary(Of String, Integer),
                                            ByVal sourceVariables As Double(),
                                            ByVal theVariable As SECONDARYVARIABLES,
                                            ByVal theSystemType As GeneralDEF.SYSTEM_TYPE,
                                            ByVal gww As Single,
                                            ByVal hasTotalStressAnalysis As Boolean,
                                            ByVal hasCentrifugeAnalysis As Boolean,
                                            ByVal sxeff As Double,
                                            ByVal syeff As Double,
                                            ByVal szeff As Double,
                                            ByVal txy As Double,
                                            ByVal tzx As Double,
                                            ByVal tyz As Double) As Double

        Select Case theVariable
            Case SECONDARYVARIABLES.S1, SECONDARYVARIABLES.S1EFF

                Dim principleStressValue As Double

                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    principleStressValue = s1_2D(sxeff, syeff, txy)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, principleStressValue, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    principleStressValue = s1_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, principleStressValue, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V Then
                    ' ONE_DIMENSION_V has a single principal value, syeff itself; S2 and S3 return
                    ' 0 for that system type.
                    principleStressValue = syeff
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, principleStressValue, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                Else
                    Return (0)
                End If

            Case SECONDARYVARIABLES.S2, SECONDARYVARIABLES.S2EFF
                If theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    Dim principleStressValue As Double
                    principleStressValue = s2_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, principleStressValue, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                Else
                    Return (0)
                End If
            Case SECONDARYVARIABLES.S3, SECONDARYVARIABLES.S3EFF

                Dim principleStressValue As Double

                If theSystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
                    principleStressValue = s3_2D(sxeff, syeff, txy)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, principleStressValue, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)

                ElseIf theSystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    principleStressValue = s3_3D(sxeff, syeff, szeff, txy, tyz, tzx)
                    Return StressValue(variableIndexLookupTable, sourceVariables, theVariable, principleStressValue, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
                Else
                    Return (0)
                End If
        End Select

    End Function

    ''' <summary>
    ''' Mohr circle maximum: centre (sx + sy) / 2 plus radius sqrt(((sx - sy) / 2)^2 + txy^2), so sx
    ''' = 30, sy = 10, txy = 10 give 20 + 14.142 = 34.142.
    ''' </summary>
    Private Shared Function s1_2D(ByVal sx As Double, ByVal sy As Double, ByVal txy As Double) As Double

        Dim sh1 As Double
        sh1 = ((sx + sy) / 2) + Math.Sqrt(((sx - sy) / 2) ^ 2 + txy ^ 2)

        Return sh1

    End Function

    ''' <summary>
    ''' Centre minus the same radius, 5.858 for that state; s1_2D plus s3_2D always equals sx + sy.
    ''' </summary>
    Private Shared Function s3_2D(ByVal sx As Double, ByVal sy As Double, ByVal txy As Double) As Double

        Dim sh3 As Double
        sh3 = ((sx + sy) / 2) - Math.Sqrt(((sx - sy) / 2) ^ 2 + txy ^ 2)

        Return sh3

    End Function

    ''' <summary>
    ''' Half the arctangent of 2 txy / (sx - sy), converted to degrees; the VB / operator is
    ''' floating division, so 1 / 2 is 0.5. Math.Atan returns a value between -90 and 90 degrees, so
    ''' the result lies between -45 and 45; sx = 30, sy = 10 and txy = 10 give atan(1) = 45 and a
    ''' result of 22.5.
    ''' </summary>
    Private Shared Function thet(ByVal sx As Double, ByVal sy As Double, ByVal txy As Double) As Double

        Dim theta As Double

        ' Nearly equal normal stresses would make the ratio grow without bound, so a difference
        ' below 1e-6 returns 0 whatever txy is.
        If Math.Abs(sy - sx) < 0.000001 Then
            theta = 0.0
        Else
            theta = ((180 / Math.PI) * (1 / 2 * Math.Atan((2 * txy) / (sx - sy))))
        End If
        theta = theta
        Return theta

    End Function

    ''' <summary>
    ''' Radius of the 2D stress circle: 30, 10, 10 gives 14.142, the same as (s1 - s3) / 2.
    ''' </summary>
    Private Shared Function stmax(ByVal sx As Double, ByVal sy As Double, ByVal txy As Double) As Double

        Dim st_max As Double
        st_max = Math.Sqrt(((sy - sx) / 2) ^ 2 + txy ^ 2)

        Return st_max

    End Function

    ''' <summary>
    ''' Largest 2D principal strain with exy halved inside the radius: ex = 0.002, ey = 0 and exy =
    ''' 0.002 give 0.001 + sqrt(0.001^2 + 0.001^2) = 0.0024142.
    ''' </summary>
    Private Shared Function e1_2D(ByVal ex As Double, ByVal ey As Double, ByVal exy As Double) As Double

        Dim eh1 As Double
        eh1 = (ex + ey) / 2 + Math.Sqrt(((ex - ey) / 2) ^ 2 + (exy / 2) ^ 2)

        Return eh1

    End Function

    ''' <summary>
    ''' Smallest 2D principal strain, centre minus radius: -0.0004142 for the same strains.
    ''' </summary>
    Private Shared Function e3_2D(ByVal ex As Double, ByVal ey As Double, ByVal exy As Double) As Double

        Dim eh3 As Double
        eh3 = (ex + ey) / 2 - Math.Sqrt(((ex - ey) / 2) ^ 2 + (exy / 2) ^ 2)

        Return eh3

    End Function

    ''' <summary>
    ''' Sum of the normal strains; the 3D EVOL branch passes only those three values.
    ''' </summary>
    Private Shared Function evol_3D(ByVal ex As Double, ByVal ey As Double, ByVal ez As Double) As Double

        Dim ev_sh As Double
        ev_sh = ex + ey + ez

        Return ev_sh

    End Function

    ''' <summary>
    ''' Sum of the two in-plane principal strains, which always equals ex + ey because the radius
    ''' terms cancel: 0.0024142 + (-0.0004142) = 0.002.
    ''' </summary>
    Private Shared Function evol_2D(ByVal e1 As Double, ByVal e3 As Double) As Double

        Dim ev_sh As Double

        ev_sh = e1 + e3

        Return ev_sh

    End Function

    ''' <summary>
    ''' Degrees from half the arctangent of (ex - ey) / 2 times exy; with ex = 0.002, ey = 0 and exy
    ''' = 0.002 the argument is 0.000002, giving about 0.0000573 degrees. No zero guard is needed
    ''' here because Math.Atan accepts any finite argument.
    ''' </summary>
    Private Shared Function sthet(ByVal ex As Double, ByVal ey As Double, ByVal exy As Double) As Double

        Dim sh_theta As Double
        sh_theta = (180 / Math.PI) * (1 / 2 * Math.Atan((-(ey - ex) / 2) * exy))

        Return sh_theta

    End Function

    ''' <summary>
    ''' First stress invariant, 60 for the diagonal state 30, 20, 10.
    ''' </summary>
    Private Shared Function ii1(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double) As Double

        Dim stressI1 As Double
        stressI1 = sx + sy + sz

        Return stressI1

    End Function

    ''' <summary>
    ''' Second invariant: 30*20 + 20*10 + 10*30 = 1100 for that state with no shear.
    ''' </summary>
    Private Shared Function ii2(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Dim stressI2 As Double
        stressI2 = sx * sy + sy * sz + sz * sx - txy * txy - tyz * tyz - tzx * tzx

        Return stressI2

    End Function

    ''' <summary>
    ''' Third invariant, the determinant of the symmetric stress matrix: 30*20*10 = 6000 for that
    ''' state.
    ''' </summary>
    Private Shared Function ii3(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Dim stressI3 As Double

        stressI3 = sx * sy * sz - sx * tyz * tyz - sy * tzx * tzx - sz * txy * txy + 2 * txy * tyz * tzx

        Return stressI3

    End Function

    ''' <summary>
    ''' PrincipleStress_3D sorts its roots ascending, so index 2 is the maximum, 1 the middle and 0
    ''' the minimum.
    ''' </summary>
    Private Shared Function s1_3D(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Return PrincipleStress_3D(sx, sy, sz, txy, tyz, tzx, 2)

    End Function

    Private Shared Function s2_3D(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Return PrincipleStress_3D(sx, sy, sz, txy, tyz, tzx, 1)

    End Function

    Private Shared Function s3_3D(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Return PrincipleStress_3D(sx, sy, sz, txy, tyz, tzx, 0)

    End Function

    ''' <summary>
    ''' Solves the cubic for the principal values by the trigonometric method: with the invariants
    ''' p, q and r it forms value = (3q - p^2) / 9 and an angle a, then takes p/3 minus 2
    ''' sqrt(-value) times the cosine of a/3, (a + 2 pi)/3 and (a + 4 pi)/3. For 30, 20, 10 with no
    ''' shear, value = -33.333 and a = pi/2, and the roots come out as 10, 30 and 20, sorted to 10,
    ''' 20, 30.
    ''' </summary>
    Private Shared Function PrincipleStress_3D(ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double, ByVal rootIndex As Integer) As Double

        ' If sx, sy and sz are all exactly zero, every root index returns 0 without looking at the
        ' shears.
        If (sx = 0 AndAlso sy = 0 AndAlso sz = 0) Then
            Return (0)
        End If

        Dim value As Double
        Dim p As Double
        Dim q As Double
        Dim r As Double
        Dim a As Double

        Dim root(3) As Double
        ' The ReDim shrinks the array to exactly three slots; a fourth slot would hold an extra 0
        ' that Array.Sort would place among the roots, shifting every index.
        ReDim root(2)

        ' Making a3-p*a-q=0;  find a solutions and identify the max, middle, and min
        '
        ' http://en.wikipedia.org/wiki/Cubic_function
        ' Basic Equation (3-dimensional principal stress): sa3 - ii1*sa2 + ii2*sa + ii3 = 0
        p = ii1(sx, sy, sz)
        q = ii2(sx, sy, sz, txy, tyz, tzx)
        r = ii3(sx, sy, sz, txy, tyz, tzx)
        value = (3 * q - p * p) / 9
        ' When value is 0 the divisor is 0, when value is positive Math.Sqrt of a negative gives
        ' NaN, and when rounding pushes the argument outside [-1, 1] Math.Acos returns NaN; all of
        ' these are caught by the test below.
        a = Math.Acos((9 * p * q - 27 * r - 2 * p ^ 3) / 54 / Math.Sqrt(-(value ^ 3)))
        ' Sometimes above "a" is not a number
        ' In this case, we assign the directional stresses to the roots.
        If Double.IsNaN(a) OrElse Double.IsInfinity(a) Then
            ' Falls back to the normal components, which is exact for an equal-normal state with
            ' no shear: sx = sy = sz = 50 gives p = 150, q = 7500, value = 0, and all three roots
            ' become 50.
            root(0) = sx
            root(1) = sy
            root(2) = sz
        Else
            root(0) = p / 3 - 2 * Math.Sqrt(-value) * Math.Cos(a / 3)
            root(1) = p / 3 - 2 * Math.Sqrt(-value) * Math.Cos((a + 2 * Math.PI) / 3)
            root(2) = p / 3 - 2 * Math.Sqrt(-value) * Math.Cos((a + 4 * Math.PI) / 3)
        End If
        ' Sorting ascending makes rootIndex 0, 1 and 2 the minimum, middle and maximum, whichever
        ' cosine term produced each.
        Array.Sort(root)

        Return root(rootIndex)
    End Function

    ''' <summary>
    ''' Returns one component of the unit vector along the requested principal axis. For the
    ''' principal value psval, each Case takes one row of cofactors of [[sx-psval, txy, tzx], [txy,
    ''' sy-psval, tyz], [tzx, tyz, sz-psval]], row one for s1, two for s2 and three for s3, which is
    ''' parallel to that axis, and divides by its length D. For the diagonal state 30, 20, 10 and
    ''' psval = 30, A = 200 and B = C = 0, so thetx = 1; the sign is not fixed, since psval = 20
    ''' with the s2 row gives thety = -1.
    ''' </summary>
    Private Shared Function PSDirectionCosine_3D(ByVal ps As String, ByVal directioncos As String, ByVal psval As Double, ByVal sx As Double, ByVal sy As Double, ByVal sz As Double, ByVal txy As Double, ByVal tyz As Double, ByVal tzx As Double) As Double

        Dim psdircos As Double
        Dim A As Double
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim nx As Double
        Dim ny As Double
        Dim nz As Double

        Select Case ps

            Case "s1"
                nx = psval
                A = (sy - nx) * (sz - nx) - tyz * tyz
                B = -(txy * (sz - nx) - tyz * tzx)
                C = txy * tyz - tzx * (sy - nx)
                ' D is 0 when the chosen cofactor row vanishes, as happens when two principal
                ' values are equal, and A / D then gives NaN in Double arithmetic rather than an
                ' exception.
                D = Math.Sqrt(A * A + B * B + C * C)
                If directioncos.Trim.ToLower = "thetx" Then
                    psdircos = A / D
                ElseIf directioncos.Trim.ToLower = "thety" Then
                    psdircos = B / D
                ElseIf directioncos.Trim.ToLower = "thetz" Then
                    psdircos = C / D
                Else
                    ' Every call in this class passes thetx, thety or thetz, so Calculate does not
                    ' reach this message; if it were reached, psdircos would still hold its
                    ' default 0, which is what the Case returns.
                    MsgBox("The input of string for direction cosine is different than thetx or thety or thetz. Correct the input and rerun.")
                End If

                Return psdircos

            Case "s2"
                ny = psval
                A = -(txy * (sz - ny) - tyz * tzx)
                B = (sx - ny) * (sz - ny) - tzx * tzx
                C = -((sx - ny) * tyz - tzx * txy)
                D = Math.Sqrt(A * A + B * B + C * C)
                If directioncos.Trim.ToLower = "thetx" Then
                    psdircos = A / D
                ElseIf directioncos.Trim.ToLower = "thety" Then
                    psdircos = B / D
                ElseIf directioncos.Trim.ToLower = "thetz" Then
                    psdircos = C / D
                Else
                    MsgBox("The input of string for direction cosine is different than thetx or thety or thetz. Correct the input and rerun.")
                End If

                Return psdircos

            Case "s3"
                nz = psval
                A = txy * tyz - tzx * (sy - nz)
                B = -(tyz * (sx - nz) - tzx * txy)
                C = (sx - nz) * (sy - nz) - txy * txy
                D = Math.Sqrt(A * A + B * B + C * C)
                If directioncos.Trim.ToLower = "thetx" Then
                    psdircos = A / D
                ElseIf directioncos.Trim.ToLower = "thety" Then
                    psdircos = B / D
                ElseIf directioncos.Trim.ToLower = "thetz" Then
                    psdircos = C / D
                Else
                    MsgBox("The input of string for direction cosine is different than thetx or thety or thetz. Correct the input and rerun.")
                End If

                Return psdircos

            Case Else
                ' An unmatched ps shows a message box and leaves the Select, returning the Double
                ' default 0; Calculate passes only s1, s2 or s3.
                MsgBox("Wrong input of string for principal stress to compute the direction cosine")
        End Select

    End Function

    ''' <summary>
    ''' Half the principal spread over sqrt(s1 * s3); when s1 and s3 have opposite signs the product
    ''' is negative and Math.Sqrt returns NaN, and when either is 0 the division gives infinity or
    ''' NaN.
    ''' </summary>
    Public Shared Function MobStrength(ByVal s1 As Double, ByVal s3 As Double) As Double

        Return 0.5 * (s1 - s3) / Math.Sqrt(s1 * s3)

    End Function

    ''' <summary>
    ''' Example ex = 0.002, ey = 0, exy = 0: 0.4714 * sqrt(0.000004 + 0.000004) = 0.001333.
    ''' </summary>
    Public Shared Function edev_2D(ByVal ex As Double, ByVal ey As Double, ByVal exy As Double) As Double

        Return Math.Sqrt(2) / 3 * Math.Sqrt((ex - ey) ^ 2 + ex ^ 2 + ey ^ 2 + 1.5 * exy ^ 2)

    End Function

    ''' <summary>
    ''' edev_2D equals this function with ez, eyz and ezx set to 0, because (ey - 0)^2 + (0 - ex)^2
    ''' reduces to the ey^2 + ex^2 terms used there.
    ''' </summary>
    Public Shared Function edev_3D(ByVal ex As Double, ByVal ey As Double, ByVal ez As Double,
                                  ByVal exy As Double, ByVal eyz As Double, ByVal ezx As Double) As Double

        Return Math.Sqrt(2) / 3 * Math.Sqrt((ex - ey) ^ 2 + (ey - ez) ^ 2 + (ez - ex) ^ 2 + 1.5 * (exy ^ 2 + eyz ^ 2 + ezx ^ 2))

    End Function

    ''' <summary>
    ''' Looks up inputVar case-insensitively; when it is absent it shows an error box naming both
    ''' variables and returns 0, otherwise it returns the value at that position. The index is
    ''' searched twice, once for the check and once for the read.
    ''' </summary>
    Public Shared Function GetVariable(ByVal inputVar As String, ByVal calcVar As String, ByVal theVariableNames As List(Of String), ByVal sourceVariables As List(Of Double)) As Double

        If GetVariableIndex(inputVar, theVariableNames) = -1 Then
            MessageBox.Show("The variable " & inputVar & " is not available to compute " & calcVar & ".", "Results Custom Variable Computation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return (0)
        End If

        Return (sourceVariables(GetVariableIndex(inputVar, theVariableNames)))

    End Function

    ''' <summary>
    ''' Unsigned magnitude of two flux components; squaring drops the signs of the gradients.
    ''' </summary>
    Public Shared Function flux_2D(ByVal kx As Double, ByVal gradx As Double, ByVal ky As Double, ByVal grady As Double) As Double

        Return Math.Sqrt((kx * gradx) ^ 2 + (ky * grady) ^ 2)

    End Function

    ''' <summary>
    ''' Three-component version: products of 1, 2 and 2 give sqrt(1 + 4 + 4) = 3.
    ''' </summary>
    Public Shared Function flux_3D(ByVal kx As Double, ByVal gradx As Double, ByVal ky As Double, ByVal grady As Double, ByVal kz As Double, ByVal gradz As Double) As Double

        Return Math.Sqrt((kx * gradx) ^ 2 + (ky * grady) ^ 2 + (kz * gradz) ^ 2)

    End Function

    ''' <summary>
    ''' vwc * (1 + e) / e: e = 0.6 and vwc = 0.2 give 0.2 * 1.6 / 0.6 = 0.5333, while e = 0 divides
    ''' by zero and gives infinity or NaN.
    ''' </summary>
    Public Shared Function DegOfSaturation(ByVal e As Double, ByVal vwc As Double) As Double

        Return vwc * (1 + e) / e

    End Function

    ''' <summary>
    ''' Returns e * sc / (100 - sc): e = 0.6 and sc = 40 give 0.6 * 40 / 60 = 0.4, and sc = 100
    ''' divides by zero; every density helper here obtains G through this function.
    ''' </summary>
    Public Shared Function SpecifyGravity(ByVal e As Double, ByVal sc As Double) As Double

        Return e * sc / (100 - sc)

    End Function

    ''' <summary>
    ''' S * e / G with G from SpecifyGravity, which reduces to S * (100 - sc) / sc, so for nonzero e
    ''' the result does not depend on e: S = 0.5, e = 0.6 and sc = 40 give 0.5 * 0.6 / 0.4 = 0.75. e
    ''' = 0 makes G = 0 and the result 0 / 0 = NaN.
    ''' </summary>
    Public Shared Function GravimetricWaterContent(ByVal S As Double, ByVal e As Double, ByVal sc As Double) As Double

        Dim G As Double

        G = SpecifyGravity(e, sc)

        Return S * e / G

    End Function

    ''' <summary>
    ''' e / (1 + e): e = 0.6 gives 0.375.
    ''' </summary>
    Public Shared Function Porosity(ByVal e As Double) As Double

        Return e / (1 + e)

    End Function

    ''' <summary>
    ''' Reads the shared unitType rather than a parameter; G = 0.4 from e = 0.6 and sc = 40 gives
    ''' the metric result 1000 * 0.4 / 1.6 = 250.
    ''' </summary>
    Public Shared Function DryDensity(ByVal e As Double, ByVal sc As Double) As Double

        Dim G As Double
        Dim dryDensityValue As Double

        G = SpecifyGravity(e, sc)

        ' Any unit other than METRIC takes the FPS constant, because the test compares with METRIC
        ' only.
        If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
            dryDensityValue = (ROW_WATER_SI * G) / (1 + e)
        Else
            dryDensityValue = (ROW_WATER_FPS * G) / (1 + e)
        End If

        Return dryDensityValue

    End Function

    ''' <summary>
    ''' (G + e) / (1 + e) times the water constant, the same as TotalDensity with S = 1: e = 0.6 and
    ''' sc = 40 give 1000 * 1.0 / 1.6 = 625 in metric.
    ''' </summary>
    Public Shared Function BulkDensity(ByVal e As Double, ByVal sc As Double) As Double

        Dim G As Double
        Dim bulkDensityValue As Double

        G = SpecifyGravity(e, sc)

        If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
            bulkDensityValue = (ROW_WATER_SI * (G + e)) / (1 + e)
        Else
            bulkDensityValue = (ROW_WATER_FPS * (G + e)) / (1 + e)
        End If

        Return bulkDensityValue

    End Function

    ''' <summary>
    ''' (G + e * S) / (1 + e) times the water constant: e = 0.6, sc = 40 and S = 0.5 give 1000 * 0.7
    ''' / 1.6 = 437.5 in metric. The argument order is e, sc, S, which the PT and UWT branches of
    ''' Calculate follow.
    ''' </summary>
    Public Shared Function TotalDensity(ByVal e As Double, ByVal sc As Double, ByVal S As Double) As Double

        Dim G As Double
        Dim totalDensityValue As Double

        G = SpecifyGravity(e, sc)

        If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
            totalDensityValue = (ROW_WATER_SI * (G + e * S)) / (1 + e)
        Else
            totalDensityValue = (ROW_WATER_FPS * (G + e * S)) / (1 + e)
        End If

        Return totalDensityValue

    End Function

    ''' <summary>
    ''' Metric input is scaled by GRAVITY_SI / ROW_WATER_SI, so 437.5 becomes 4.2906; other units
    ''' return the input unchanged.
    ''' </summary>
    Public Shared Function TotalUnitWeight(ByVal row_total As Double) As Double

        If unitType = GeneralDEF.UNIT_TYPE.METRIC Then
            Return row_total * GRAVITY_SI / ROW_WATER_SI
        Else
            Return row_total
        End If

    End Function

    ''' <summary>
    ''' n minus vwc, with n taken from Porosity in the VAC branch of Calculate.
    ''' </summary>
    Public Shared Function VolumetricAirContent(ByVal n As Double, ByVal vwc As Double) As Double

        Return n - vwc

    End Function

    ''' <summary>
    ''' hp0 = 2, ue = 19.614 and gww = 9.807 give 4; gww = 0 makes the division give infinity or
    ''' NaN.
    ''' </summary>
    Public Shared Function CalculateHPFromInitHPandUE(ue As Double, gww As Single, hp0 As Double) As Double
        'hp = hp0 + ue/gww
        'hp0 is hpinitial given by the user or hpic(formerly) from forscript to get it to advance analysis - I think, Newton Raphson method does not work for the first iteration of a new loading stage
        'hp is calculated based on the given ue and hp0 and used as the intial guess to proceed with the analysis.

        Return (hp0 + ue / gww)

    End Function

    ''' <summary>
    ''' Returns uw at elevation Elev for a water surface at staticwtElev, plus ue. With alpha = 0
    ''' the factor Ng is constant over the column; otherwise the column from staticwtElev down to
    ''' Elev is summed in slices whose factor varies linearly with elevation.
    ''' </summary>
    Public Shared Function CalculateUWFromCentrifuge(Elev As Double, staticwtElev As Double, ue As Double, gww As Single, Ng As Double, Optional alpha As Double = 0, Optional BaseElev As Double = 0) As Double

        Dim rowwater As Double
        Dim UW As Double
        Dim uo As Double
        Dim rho_j As Double


        ' alpha = 0 selects the closed form below; any nonzero alpha, positive or negative, goes
        ' through the slicing loop.
        If alpha <> 0 Then 'for variable gravity calculation
            Dim converged As Boolean = False
            Dim elev_inum As Double
            Dim TempElev As Double
            Dim LayerThick As Double
            Dim uo_j As Double

            ' The first pass has LayerThick = 0, so it adds nothing and only sets up the first
            ' slice; if Elev is at or above staticwtElev the loop ends there and the result is
            ' just ue.
            TempElev = staticwtElev
            LayerThick = 0
            rho_j = 0
            uo_j = 0

            elev_inum = TempElev

            ' Each pass adds the slice prepared by the previous pass, then prepares the next.
            ' Trace with staticwtElev = 10, BaseElev = 0, Elev = 9.5, Ng = 50, alpha = 1, gww = 1:
            ' slices of 0.2 ending at 9.8, 9.6 and 9.4 add 8.04, 8.08 and 8.12, then a slice of
            ' -0.1 adds -4.05, so uo = 20.19 over a net thickness of 0.5.
            While (Not converged)

                'Compute variable gravity
                'alpha = (Ngsurf - Ng)/(groundElev - BaseElev)
                'alpha is a vertical-gravity gradient, Ngsurf is the value of N at the top surface of the model.
                'Assume a linear distribution of N over the model.

                rho_j = Ng - alpha * (elev_inum - BaseElev)

                ' rho_j is evaluated at elev_inum, the lower edge of the slice being added, so
                ' each slice uses the factor at its bottom elevation.
                uo_j = rho_j * gww * LayerThick

                ' uo is a local Double with no initializer, which VB sets to 0, so the sum starts
                ' from zero on every call.
                uo += uo_j

                ' The stop test uses TempElev, the top of the slice just added, so after the
                ' slices pass below Elev one more pass runs; its slice has negative thickness and
                ' removes the overshoot, making the thicknesses sum to staticwtElev - Elev.
                If TempElev <= Elev Then
                    'calculation is done
                    converged = True
                Else
                    TempElev = elev_inum

                    'Layer Elevation
                    If TempElev - Elev < 0.001 Then
                        ' Once the remaining depth TempElev - Elev is under 0.001, or negative
                        ' after an overshoot, the next slice is exactly that remainder, so the
                        ' final bottom lands on Elev.
                        LayerThick = TempElev - Elev
                    ElseIf staticwtElev - BaseElev < 0.1 Then
                        ' When the water surface is less than 0.1 above BaseElev, slices are a
                        ' fixed 0.001 thick.
                        LayerThick = 0.001
                    Else
                        ' Otherwise each slice is 2 percent of the height from BaseElev to the
                        ' water surface, so a column reaching all the way down to BaseElev would
                        ' take 50 slices.
                        LayerThick = 0.02 * (staticwtElev - BaseElev)

                    End If

                    ' elev_inum becomes the bottom of the next slice, and the factor for that
                    ' slice is evaluated at this elevation on the next pass.
                    elev_inum = TempElev - LayerThick

                End If

            End While

            'End make column depth & compute static pore water pressure at each slice midpoint---------------------
            UW = uo + ue

        Else

            rho_j = Ng 'if alpha=0, rho_j becomes the same as Ng or rhosurf
            ' With no gradient the sum reduces to Ng * gww * (staticwtElev - Elev) + ue: Ng = 50,
            ' gww = 9.807, staticwtElev = 10, Elev = 8 and ue = 0 give 980.7; an Elev above the
            ' water surface makes the first term negative.
            UW = rho_j * gww * (staticwtElev - Elev) + ue

        End If

        rowwater = UW / (rho_j * gww)

        Return UW


    End Function

End Class

End Namespace
