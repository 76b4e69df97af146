' Parses blocks of text lines from a slide input file into SlideBlocks structures: material random
' variables, seismic random variables, and anchor or support type definitions. Each Get method
' takes the lines of one block and returns a filled structure, reading fields either by comma
' position or through readClause with a key name. GetAnchorTypes does two jobs at once: it fills
' the parallel string lists of SlideBlocks.AnchorTypes, and it rebuilds the class-level
' convertedSupportTypes list with one Slope_DEF.SUPPORT_PROPERTIES per input line. Values the
' target model cannot represent are reported through MakeLog rather than raised as errors, and
' parsing continues.
Imports DotSpatial.Projections
Imports DotSpatial.Projections.ProjectionInfo
Imports ExcelDataReader
Imports LZ4
Imports NLog
Imports SYMENIA.SVSFEModels.EvneRa.Common

Namespace SlideConverter

    Partial Public Class ImportSlideFile


        ''' <summary>
        ''' Expects a header line first and one comma-separated row per material random variable
        ''' after it; each row fills one entry in each of the six parallel lists, so index k in
        ''' every list describes the same row.
        ''' </summary>
        Private Function GetMaterialRandomVars(ByVal lines As List(Of String)) As SlideBlocks.materialRandomVars
            ' Starting from Nothing leaves every field at its default, so each list must be
            ' created before the loop below can add to it.
            Dim m_rndVars As SlideBlocks.materialRandomVars = Nothing
            With m_rndVars
                .materialNumbers = New List(Of Integer)
                .materialProperties = New List(Of Integer)
                .distributionType = New List(Of Integer)
                .standardDeviations = New List(Of Double)
                .relativeMins = New List(Of Double)
                .relativeMaxs = New List(Of Double)


                ' num is taken from the header line only; the number of rows actually read comes
                ' from the length of lines, and the two are never compared.
                .num = readClause(lines(0), "num")
                Dim item As String()

                For j = 0 To lines.Count - 2
                    ' For example, the row "1,2,0,0.1,0.5,1.5" gives material 1, property 2,
                    ' distribution type 0, standard deviation 0.1, relative minimum 0.5 and
                    ' relative maximum 1.5. Fields after the sixth are ignored.
                    item = lines(j + 1).Split(",")
                    ' Each string field is converted implicitly to the list's element type, so a
                    ' non-numeric field throws InvalidCastException, and a row with fewer than six
                    ' fields throws IndexOutOfRangeException.
                    .materialNumbers.Add(item(0))
                    .materialProperties.Add(item(1))
                    .distributionType.Add(item(2))
                    .standardDeviations.Add(item(3))
                    .relativeMins.Add(item(4))
                    .relativeMaxs.Add(item(5))
                Next
            End With
            ' All six lists end with lines.Count - 1 entries, one per data row.
            Return m_rndVars
        End Function
        Private Function GetSeismicRandomVars(ByVal lines As List(Of String)) As SlideBlocks.seismicRandomVar
            Dim m_seismicRndVars As SlideBlocks.seismicRandomVar
            ' The first four comma fields of the horizontal line are, in order, distribution,
            ' standard deviation, relative minimum and relative maximum.
            Dim item As String() = lines(0).Split(",")

            m_seismicRndVars.hDistribution = item(0)
            m_seismicRndVars.hStdDeviation = item(1)
            m_seismicRndVars.hRelMin = item(2)
            m_seismicRndVars.hRelMax = item(3)
            ' is_on is read from the same horizontal line with readClause, so that line carries
            ' both the positional fields and a keyed clause.
            m_seismicRndVars.isOnHor = readClause(lines(0), "is_on")

            ' The same array is reused for the vertical line, which has the same four-field layout
            ' as the horizontal one plus its own is_on clause.
            item = lines(1).Split(",")
            m_seismicRndVars.vDistribution = item(0)
            m_seismicRndVars.vStdDeviation = item(1)
            m_seismicRndVars.vRelMin = item(2)
            m_seismicRndVars.vRelMax = item(3)
            m_seismicRndVars.isOnVer = readClause(lines(1), "is_on")

            ' Only the first two fields of the correlation line are read: the correlation setting
            ' and its coefficient.
            item = lines(2).Split(",")
            m_seismicRndVars.corellation = item(0)
            m_seismicRndVars.corelationCoeff = item(1)

            Return m_seismicRndVars
        End Function
        ''' <summary>
        ''' Treats each line as one support definition of the form name = specs, where the specs are
        ''' read by key through readClause. The type clause selects a branch: "2" grouted tieback,
        ''' "3" soil nail, "4" geotextile, "6" micro pile, and anything else is padded only. Each
        ''' branch records its raw clause strings in the returned block and also maps them onto a
        ''' new Slope_DEF support object that is appended to convertedSupportTypes.
        ''' </summary>
        Private Function GetAnchorTypes(ByVal lines As List(Of String)) As SlideBlocks.AnchorTypes
            ' Holds 25 parallel string lists, all indexed by line number, so that a caller can
            ' read every clause of support j at index j whatever its type.
            Dim m_AnchorTypes As SlideBlocks.AnchorTypes = Nothing
            With m_AnchorTypes
                .AnchorNames = New List(Of String)
                .types = New List(Of String)
                .bss = New List(Of String)
                .bsts = New List(Of String)
                .caps = New List(Of String)
                .comp_caps = New List(Of String)
                .comp_cap_flags = New List(Of String)
                .fas = New List(Of String)
                .pcs = New List(Of String)
                .shear_cap_flags = New List(Of String)
                .shear_caps = New List(Of String)
                .sps = New List(Of String)
                .tss = New List(Of String)
                .fo_flags = New List(Of String)
                .fo_angs = New List(Of String)
                .anchs = New List(Of String)
                .po_types = New List(Of String)
                .po_adhs = New List(Of String)
                .po_frics = New List(Of String)
                .cov_percs = New List(Of String)
                .ss_mods = New List(Of String)
                .mpsss = New List(Of String)
                .mpforcedirections = New List(Of String)
                .bts = New List(Of String)
                .bls = New List(Of String)


                Dim item As String()
                ' "=" separates the support name from its specification text in each line.
                Dim rules As String() = {"="}
                Dim subrules As String() = {":"}
                Dim modrules As String() = {" "}
                ' The shared list is emptied first, so after the loop it holds only this block's
                ' supports and each support's position matches its supportPropertyID.
                convertedSupportTypes.Clear

                ' Every branch of the Select below adds exactly one entry to each of the 25 lists,
                ' either a parsed clause or "". This keeps every list at j entries on entry to
                ' iteration j, so .fas(j) and similar reads right after an Add always return the
                ' value just added for this line.
                For j = 0 To lines.Count - 1
                    Dim convSupport As New Slope_DEF.SUPPORT_PROPERTIES
                    ' The ID is the zero-based line index, which equals the object's index in
                    ' convertedSupportTypes once it is added at the end of the iteration.
                    convSupport.supportPropertyID = j

                    ' A line without "=" produces a single element, so the read of item(1) below
                    ' throws IndexOutOfRangeException. An "=" inside the specs would split them
                    ' further, and only the part before that second "=" is kept in item(1).
                    item = lines(j).Split(rules, StringSplitOptions.None)
                    ' Names are trimmed and lower-cased before storage, so names that differ only
                    ' in case or surrounding spaces end up equal.
                    Dim currentReinfName As String = item(0).Trim.ToLower
                    Dim currentsSpecs As String = item(1).Trim
                    .AnchorNames.Add(currentReinfName.Trim)
                    .types.Add(readClause(lines(j), "type"))
                    ' GetLast is called on the types list, which has just received this line's
                    ' type clause, so the case is chosen by the current line's type.
                    Select Case GetLast(Of String)(.types)
                        Case "2"
                            convSupport.supportType = Slope_DEF.SUPPORT_TYPE.GROUTED_TIEBACK

                            convSupport.groutedTieback = New Slope_DEF.SUPPORT_PROPERTIES_GROUTED_TIEBACK

                            .fas.Add(readClause(lines(j), "fa"))
                            ' "0" maps to ACTIVE and "1" to PASSIVE, on both the general
                            ' forceApplication and the tieback's own option; any other value is
                            ' only logged, and both stay at their defaults.
                            Select Case .fas(j)
                                Case "0" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.ACTIVE    'This stuff is crossing anchor specific
                                    convSupport.groutedTieback.forceAppOption = Slope_DEF.FORCE_APPLICATION.ACTIVE      'This stuff is reinforcement specific
                                Case "1" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.PASSIVE        'This stuff is crossing anchor specific
                                    convSupport.groutedTieback.forceAppOption = Slope_DEF.FORCE_APPLICATION.PASSIVE      'This stuff is reinforcement specific
                                Case Else
                                    MakeLog("Unknown anchor force application type for anchor number" & j + 1 & ".")
                            End Select

                            .sps.Add(readClause(lines(j), "sp"))
                            ' The spacing and capacity clauses are stored as strings in the block
                            ' and assigned straight to the model fields, so their conversion
                            ' follows the field types.
                            convSupport.groutedTieback.spacing = .sps(j)

                            .caps.Add(readClause(lines(j), "cap"))
                            convSupport.groutedTieback.tensileCapacity = .caps(j)
                            .pcs.Add(readClause(lines(j), "pc"))
                            convSupport.groutedTieback.plateCapacity = .pcs(j)

                            .bsts.Add(readClause(lines(j), "bst"))
                            ' A bond strength type of "1" is only logged; in every case the single
                            ' bs value read next becomes the bond strength.
                            Select Case .bsts(j)
                                Case "1"
                                    MakeLog("Material dependent values of bounding strength not supported. Will use base bounding strength for all crossing soils.")
                                Case "0"

                                Case Else
                                    MakeLog("Unknown bounding strength type for anchor number " & j + 1 & ".")
                            End Select
                            .bss.Add(readClause(lines(j), "bs"))
                            convSupport.groutedTieback.bondStrength = .bss(j)

                            .bts.Add(readClause(lines(j), "bt"))
                            .bls.Add(readClause(lines(j), "bl"))
                            ' bt chooses how bl is read. For example, bt "1" with bl "50" sets
                            ' PERCENT_OF_LENGTH and percentOfLength 50, while bt "0" with bl "50"
                            ' sets LENGTH and bondLength 50.
                            Select Case .bts(j)
                                Case "0"
                                    convSupport.groutedTieback.bondLengthOption = Slope_DEF.BOND_LENGTH.LENGTH
                                    convSupport.groutedTieback.bondLength = .bls(j)
                                Case "1"
                                    convSupport.groutedTieback.bondLengthOption = Slope_DEF.BOND_LENGTH.PERCENT_OF_LENGTH
                                    convSupport.groutedTieback.percentOfLength = .bls(j)
                                ' An unrecognized bt is logged and handled like "0", so bl is
                                ' still used as an absolute length.
                                Case Else
                                    MakeLog("Unknown bond length type for anchor number " & j + 1 & ". Will use Length option for the bond length.")
                                    convSupport.groutedTieback.bondLengthOption = Slope_DEF.BOND_LENGTH.LENGTH
                                    convSupport.groutedTieback.bondLength = .bls(j)
                            End Select

                            .shear_cap_flags.Add(readClause(lines(j), "shear_cap_flag"))
                            ' Any flag other than "0" is only logged; the tieback model gets no
                            ' shear capacity whatever the flag says.
                            Select Case .shear_cap_flags(j)
                                Case "0"

                                Case Else
                                    MakeLog("Shear capacity not available for Grouted Tiebacks.")
                            End Select
                            .comp_cap_flags.Add(readClause(lines(j), "comp_cap_flag"))
                            Select Case .comp_cap_flags(j)
                                Case "0"

                                Case Else
                                    MakeLog("Compression capacity not available for Grouted Tiebacks.")
                            End Select
                            ' comp_cap and shear_cap are kept in the block for completeness but
                            ' are never copied onto convSupport.
                            .comp_caps.Add(readClause(lines(j), "comp_cap"))
                            .shear_caps.Add(readClause(lines(j), "shear_cap"))

                            ' Clauses that tiebacks do not use get "" so that every list keeps one
                            ' entry per line.
                            .tss.Add("")
                            .fo_flags.Add("")
                            .fo_angs.Add("")
                            .anchs.Add("")
                            .po_types.Add("")
                            .po_adhs.Add("")
                            .po_frics.Add("")
                            .cov_percs.Add("")
                            .ss_mods.Add("")
                            .mpsss.Add("")
                            .mpforcedirections.Add("")
                        ' Soil nails read the same clauses as grouted tiebacks apart from bt and
                        ' bl, which they have no fields for.
                        Case "3"
                            convSupport.supportType = Slope_DEF.SUPPORT_TYPE.SOIL_NAIL

                            convSupport.soilNail = New Slope_DEF.SUPPORT_PROPERTIES_SOIL_NAIL

                            .fas.Add(readClause(lines(j), "fa"))
                            Select Case .fas(j)
                                Case "0" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.ACTIVE    'This stuff is crossing anchor specific
                                    convSupport.soilNail.forceAppOption = Slope_DEF.FORCE_APPLICATION.ACTIVE      'This stuff is reinforcement specific
                                Case "1" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.PASSIVE        'This stuff is crossing anchor specific
                                    convSupport.soilNail.forceAppOption = Slope_DEF.FORCE_APPLICATION.PASSIVE      'This stuff is reinforcement specific
                                Case Else
                                    MakeLog("Unknown anchor force application type for anchor number" & j + 1 & ".")
                            End Select

                            .sps.Add(readClause(lines(j), "sp"))
                            convSupport.soilNail.spacing = .sps(j)

                            .caps.Add(readClause(lines(j), "cap"))
                            convSupport.soilNail.tensileCapacity = .caps(j)
                            .pcs.Add(readClause(lines(j), "pc"))
                            convSupport.soilNail.plateCapacity = .pcs(j)

                            .bsts.Add(readClause(lines(j), "bst"))
                            ' As for tiebacks, a bst of "1" is only logged, and bs is used as the
                            ' bond strength whatever the type.
                            Select Case .bsts(j)
                                Case "1"
                                    MakeLog("Material dependent values of bounding strength not supported. Will use base bounding strength for all crossing soils.")
                                Case "0"

                                Case Else
                                    MakeLog("Unknown bounding strength type for anchor number" & j + 1 & ".")
                            End Select
                            .bss.Add(readClause(lines(j), "bs"))
                            convSupport.soilNail.bondStrength = .bss(j)


                            .shear_cap_flags.Add(readClause(lines(j), "shear_cap_flag"))
                            ' Nonzero shear and compression flags are only logged; soil nails have
                            ' no fields for either capacity.
                            Select Case .shear_cap_flags(j)
                                Case "0"

                                Case Else
                                    MakeLog("Shear capacity not available for Soil Nails.")
                            End Select
                            .comp_cap_flags.Add(readClause(lines(j), "comp_cap_flag"))
                            Select Case .comp_cap_flags(j)
                                Case "0"

                                Case Else
                                    MakeLog("Compression capacity not available for Soil Nails.")
                            End Select
                            .comp_caps.Add(readClause(lines(j), "comp_cap"))
                            .shear_caps.Add(readClause(lines(j), "shear_cap"))

                            .tss.Add("")
                            .fo_flags.Add("")
                            .fo_angs.Add("")
                            .anchs.Add("")
                            .po_types.Add("")
                            .po_adhs.Add("")
                            .po_frics.Add("")
                            .cov_percs.Add("")
                            .ss_mods.Add("")

                            ' bt and bl are padded rather than read, since soil nails carry no
                            ' bond length option.
                            .bts.Add("")
                            .bls.Add("")

                            .mpsss.Add("")
                            .mpforcedirections.Add("")
                        ' Geotextiles use a separate set of clauses (ts, fo_flag, fo_ang, anch,
                        ' po_*, cov_perc, ss_mod) and leave the anchor-style clauses empty.
                        Case "4"
                            convSupport.supportType = Slope_DEF.SUPPORT_TYPE.GEOTEXTILE

                            convSupport.geotextile = New Slope_DEF.SUPPORT_PROPERTIES_GEOTEXTILE

                            .fas.Add(readClause(lines(j), "fa"))
                            Select Case .fas(j)
                                Case "0" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.ACTIVE    'This stuff is crossing anchor specific
                                    convSupport.geotextile.forceAppOption = Slope_DEF.FORCE_APPLICATION.ACTIVE      'This stuff is reinforcement specific
                                Case "1" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.PASSIVE        'This stuff is crossing anchor specific
                                    convSupport.geotextile.forceAppOption = Slope_DEF.FORCE_APPLICATION.PASSIVE      'This stuff is reinforcement specific
                                Case Else
                                    MakeLog("Unknown anchor force application type for anchor number" & j + 1 & ".")
                            End Select

                            .tss.Add(readClause(lines(j), "ts"))
                            convSupport.geotextile.tensileStrength = .tss(j)

                            .fo_flags.Add(readClause(lines(j), "fo_flag"))
                            ' Codes "1" to "4" pick the force orientation; any other value is
                            ' logged and falls back to PARALLEL_TO_REINFORCEMENT.
                            Select Case .fo_flags(j)
                                Case "1"
                                    convSupport.geotextile.force_orientation = Slope_DEF.FORCE_ORIENTATION_OPTION.PARALLEL_TO_REINFORCEMENT
                                Case "2"
                                    convSupport.geotextile.force_orientation = Slope_DEF.FORCE_ORIENTATION_OPTION.TANGENT_TO_SLIP_SURFACE
                                Case "3"
                                    convSupport.geotextile.force_orientation = Slope_DEF.FORCE_ORIENTATION_OPTION.BISECTOR_OF_PARALLEL_AND_TANGENT
                                Case "4"
                                    convSupport.geotextile.force_orientation = Slope_DEF.FORCE_ORIENTATION_OPTION.USER_DEFINED_ANGLE
                                Case Else
                                    MakeLog("Force orientation option not recognized for anchor number" & j + 1 & ". Will use ""Parallel to Reinforcement"" option.")
                                    convSupport.geotextile.force_orientation = Slope_DEF.FORCE_ORIENTATION_OPTION.PARALLEL_TO_REINFORCEMENT
                            End Select

                            ' The angle is read and assigned for every geotextile, not only when
                            ' fo_flag is "4".
                            .fo_angs.Add(readClause(lines(j), "fo_ang"))
                            convSupport.geotextile.angle = .fo_angs(j)

                            .anchs.Add(readClause(lines(j), "anch"))
                            ' There is no Case Else here, so an unmatched anch value leaves
                            ' anchorage at its default and nothing is logged.
                            Select Case .anchs(j)
                                Case "1"
                                    convSupport.geotextile.anchorage = Slope_DEF.ANCHORAGE.NONE
                                Case "2"
                                    convSupport.geotextile.anchorage = Slope_DEF.ANCHORAGE.SLOPE_FACE
                                Case "3"
                                    convSupport.geotextile.anchorage = Slope_DEF.ANCHORAGE.EMBEDDED_END
                                Case "4"
                                    convSupport.geotextile.anchorage = Slope_DEF.ANCHORAGE.BOTH_ENDS
                            End Select

                            .po_types.Add(readClause(lines(j), "po_type"))
                            ' A pullout type of "1" is only logged; po_adh and po_fric are used as
                            ' the base values in every case.
                            Select Case .po_types(j)
                                Case "1"
                                    MakeLog("Material dependent values of pullout strength not supported. Will use base bounding strength for all crossing soils.")
                                Case "0"

                                Case Else
                                    MakeLog("Unknown pullout strength type for anchor number" & j + 1 & ".")
                            End Select
                            .po_adhs.Add(readClause(lines(j), "po_adh"))
                            convSupport.geotextile.adhesion = .po_adhs(j)

                            .po_frics.Add(readClause(lines(j), "po_fric"))
                            convSupport.geotextile.frictionAngle = .po_frics(j)

                            .cov_percs.Add(readClause(lines(j), "cov_perc"))
                            ' cov_perc is passed through unchanged as the strip coverage, with no
                            ' scaling applied.
                            convSupport.geotextile.stripCoverage = .cov_percs(j)

                            .ss_mods.Add(readClause(lines(j), "ss_mod"))
                            ' "1" selects the linear model and "2" the hyperbolic one; anything
                            ' else is logged and treated as linear.
                            Select Case .ss_mods(j)
                                Case "1"
                                    convSupport.geotextile.shearStrengthModel = Slope_DEF.SHEAR_LENGTH_MODEL.LINEAR
                                Case "2"
                                    convSupport.geotextile.shearStrengthModel = Slope_DEF.SHEAR_LENGTH_MODEL.HYPERBOLIC
                                Case Else
                                    MakeLog("Unknown shear strength model for anchor number" & j + 1 & ". Will use Linear Model.")
                                    convSupport.geotextile.shearStrengthModel = Slope_DEF.SHEAR_LENGTH_MODEL.LINEAR
                            End Select

                            ' The tieback, nail and micro pile clauses are padded so that the
                            ' lists stay the same length.
                            .bss.Add("")
                            .bsts.Add("")
                            .caps.Add("")
                            .comp_caps.Add("")
                            .comp_cap_flags.Add("")
                            .pcs.Add("")
                            .shear_cap_flags.Add("")
                            .shear_caps.Add("")
                            .sps.Add("")
                            .bts.Add("")
                            .bls.Add("")
                            .mpsss.Add("")
                            .mpforcedirections.Add("")
                        ' Micro piles read only fa, sp, mpss and mpforcedirection, and pad every
                        ' other list.
                        Case "6"
                            convSupport.supportType = Slope_DEF.SUPPORT_TYPE.MICRO_PILE

                            convSupport.microPile = New Slope_DEF.SUPPORT_PROPERTIES_MICRO_PILE

                            .fas.Add(readClause(lines(j), "fa"))
                            Select Case .fas(j)
                                Case "0" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.ACTIVE    'This stuff is crossing anchor specific
                                    convSupport.microPile.forceAppOption = Slope_DEF.FORCE_APPLICATION.ACTIVE      'This stuff is reinforcement specific
                                Case "1" 'This stuff is crossing anchor specific
                                    convSupport.forceApplication = Slope_DEF.FORCE_APPLICATION.PASSIVE        'This stuff is crossing anchor specific
                                    convSupport.microPile.forceAppOption = Slope_DEF.FORCE_APPLICATION.PASSIVE      'This stuff is reinforcement specific
                                Case Else
                                    MakeLog("Unknown anchor force application type for anchor number " & j + 1 & ".")
                            End Select

                            .sps.Add(readClause(lines(j), "sp"))
                            convSupport.microPile.spacing = .sps(j)

                            ' mpss becomes the pile shear strength, converted implicitly to that
                            ' field's type.
                            .mpsss.Add(readClause(lines(j), "mpss"))
                            convSupport.microPile.pileShearStrength = .mpsss(j)

                            .mpforcedirections.Add(readClause(lines(j), "mpforcedirection"))
                            ' "1" is only logged, while any value other than "0" or "1" passes
                            ' without a message; nothing is set on the pile in any case.
                            Select Case .mpforcedirections(j)
                                Case "0"

                                Case "1"
                                    MakeLog("Micropiles force direction could only be applied parallel to the surface. Midropile nomber: " & j + 1 & ".")
                            End Select

                            .tss.Add("")
                            .fo_flags.Add("")
                            .fo_angs.Add("")
                            .anchs.Add("")
                            .po_types.Add("")
                            .po_adhs.Add("")
                            .po_frics.Add("")
                            .cov_percs.Add("")
                            .ss_mods.Add("")
                            .bss.Add("")
                            .bsts.Add("")
                            .caps.Add("")
                            .comp_caps.Add("")
                            .comp_cap_flags.Add("")
                            .pcs.Add("")
                            .shear_cap_flags.Add("")
                            .shear_caps.Add("")
                            .bts.Add("")
                            .bls.Add("")
                        ' For an unrecognized type, every list except AnchorNames and types gets
                        ' "". The support object is still added below, carrying only its
                        ' supportPropertyID and no type-specific part, so the IDs stay in step
                        ' with the line numbers.
                        Case Else
                            .fas.Add("")
                            .sps.Add("")
                            .mpsss.Add("")
                            .mpforcedirections.Add("")
                            .tss.Add("")
                            .fo_flags.Add("")
                            .fo_angs.Add("")
                            .anchs.Add("")
                            .po_types.Add("")
                            .po_adhs.Add("")
                            .po_frics.Add("")
                            .cov_percs.Add("")
                            .ss_mods.Add("")
                            .bss.Add("")
                            .bsts.Add("")
                            .caps.Add("")
                            .comp_caps.Add("")
                            .comp_cap_flags.Add("")
                            .pcs.Add("")
                            .shear_cap_flags.Add("")
                            .shear_caps.Add("")

                            .bts.Add("")
                            .bls.Add("")
                    End Select

                    ' Added once per line whatever its type, so convertedSupportTypes ends with
                    ' lines.Count entries in line order.
                    convertedSupportTypes.Add(convSupport)
                Next
            End With
            ' Every list in the returned block has exactly lines.Count entries.
            Return m_AnchorTypes
        End Function

    End Class
End Namespace
