' Reads the material definitions of an imported slope file, one text line per material, into a
' SlideBlocks.MaterialTypes record of parallel string lists, and builds a matching OneSoil for
' each line in the class field convertedSoilArray. GetMaterialTypes clears that field first. For
' each line it then pulls out an optional uwbwt clause, splits the soil name from its settings at
' "=", and branches on the strength type number. Depending on the type, values are read by
' position between colons or looked up by label through readClause. Fields a type does not use get
' an empty string, so list index i stays tied to line i. Unknown type numbers raise
' NotSupportedException, while features the target soil model lacks are only reported through
' MakeLog.
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials
Imports DotSpatial.Projections
Imports Prinotec.Geometry

Namespace SlideConverter
Partial Public Class ImportSlideFile

    ''' <summary>
    ''' Returns the raw text of every field, while the converted soils go to convertedSoilArray in
    ''' the same order as lines, so both must be read after the same call. The lines list is changed
    ''' in place: any "uwbwt: value" text is cut out of its entry. md is used only at the end, where
    ''' the advanced option pair decides whether stg2 and bbar are read. A line without "=", or with
    ''' fewer colon sections than its type expects, fails with an index exception rather than a
    ''' logged message.
    ''' </summary>
    Private Function GetMaterialTypes(lines As List(Of String), md As SlideBlocks.ModelDescription) As SlideBlocks.MaterialTypes
        ' mt is created here, filled only by appending inside the loop, and returned at the end.
        Dim mt As New SlideBlocks.MaterialTypes

        ' The thirty lists start empty. The branches below add one entry per line to each of them,
        ' using an empty string for a field the type does not use, which lets later code look a
        ' field up by the line index i.
        mt.SoilNames = New List(Of String)
        mt.Types = New List(Of String)
        mt.Waters = New List(Of String)
        mt.wtables = New List(Of String)
        mt.cs = New List(Of String)
        mt.phis = New List(Of String)
        mt.uws = New List(Of String)
        mt.hutypes = New List(Of String)
        mt.withrus = New List(Of String)
        mt.ctypes = New List(Of String)
        mt.dcs = New List(Of String)
        mt.pca = New List(Of String)
        mt.pcb = New List(Of String)
        mt.pcc = New List(Of String)
        mt.pcd = New List(Of String)
        mt.wav = New List(Of String)
        mt.funcNames = New List(Of String)
        mt.uwbwts = New List(Of String)
        mt.piezos = New List(Of String)
        mt.mbs = New List(Of String)
        mt.ss = New List(Of String)
        mt.aas = New List(Of String)
        mt.sigcs = New List(Of String)
        mt.cdatums = New List(Of String)
        mt.rd_undrained = New List(Of String)
        mt.rd_type = New List(Of String)
        mt.rd_cr = New List(Of String)
        mt.rd_phir = New List(Of String)
        mt.vsr_tsratios = New List(Of String)
        mt.vsr_tsmins = New List(Of String)

        ' These are the separators for the three split levels. "=" parts the soil name from its
        ' settings, ":" cuts the settings into sections, and " " separates the tokens inside a
        ' section. Each colon section starts with the value of the preceding label and ends with
        ' the next label. For example, "type: 0 water: 1 wtable: 2" splits at ":" into "type", " 0
        ' water", " 1 wtable" and " 2". Section 1 token 0 is then the type "0", section 2 gives
        ' the value "1" and the label "wtable", and section 3 gives "2".
        Dim clauseBreaker1() As String = {"="}
        Dim clauseBreaker2() As String = {":"}
        Dim clauseBreaker3() As String = {" "}

        ' The field is emptied so a repeated import does not keep soils from an earlier call.
        ' Afterwards convertedSoilArray(i) pairs with entry i of the lists in mt.
        convertedSoilArray.Clear()
        Dim convertedSoil As SYMENIA.SVSFEModels.Materials.OneSoil
        For i = 0 To lines.Count - 1
            ' A new soil and Slope_Soil are made for each line, so no setting carries over from
            ' the previous material. Flags a branch leaves unset keep the defaults of these new
            ' objects.
            convertedSoil = New SYMENIA.SVSFEModels.Materials.OneSoil
            convertedSoil.aSlopeSoil = New SYMENIA.SVSFEModels.EvneRa.Common.Slope_Soil
            ' The optional unit-weight-below clause is handled before any positional split,
            ' because it would otherwise shift the colon sections the type branches count on.
            If lines(i).Contains("uwbwt:") Then
                ' This takes the first space-delimited token after "uwbwt:". For example, "...
                ' uwbwt: 19.5 water: 1" gives "19.5".
                mt.uwbwts.Add(lines(i).Split(New String() {"uwbwt:"}, StringSplitOptions.RemoveEmptyEntries)(1).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)(0))
                ' Removes "uwbwt: " plus the value from the caller's list entry, so lines(i), and
                ' the sinfo taken from it below, no longer hold this clause. The match needs
                ' exactly one space after the colon.
                lines(i) = lines(i).Replace("uwbwt: " & GetLast(mt.uwbwts), "")
                convertedSoil.aSlopeSoil.blnUnitWeightAbove = True
            Else
                ' An empty entry keeps uwbwts aligned with the other lists for materials without
                ' the clause, and the flag stays False so the swap after the Select Case is
                ' skipped.
                mt.uwbwts.Add("")
                convertedSoil.aSlopeSoil.blnUnitWeightAbove = False
            End If
            ' The name is lowercased and trimmed, so names that differ only in case or padding end
            ' up equal in SoilNames. Nothing in this method checks for duplicate names.
            Dim sname As String = lines(i).Split(clauseBreaker1, StringSplitOptions.None)(0).Trim().ToLower
            ' Only the text between the first and second "=" is kept as the settings. A line
            ' without "=" throws IndexOutOfRangeException here.
            Dim sinfo As String = lines(i).Split(clauseBreaker1, StringSplitOptions.None)(1).Trim()
            mt.SoilNames.Add(sname.Trim())
            ' Section 1 token 0 is the strength type number. It is kept as a string and matched as
            ' text in the Select Case below.
            mt.Types.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(1).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))


            ' Each supported type sets MaterialStrengthIndex, reads its own fields and appends
            ' empty strings to the lists it does not use. Type numbers not listed here, such as
            ' "4" or "8", reach Case Else and throw.
            Select Case GetLast(mt.Types)
                Case "0"
                    '// ----------------------------
                    '// Mohr-Coulomb
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Mohr_Coulomb

                    ' Section 2 starts with the water value. CDbl below turns it into a number, so
                    ' a non-numeric value throws InvalidCastException.
                    mt.Waters.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    ' Any value other than exactly 1 only produces a log message. The value itself
                    ' is never copied to the soil.
                    If CDbl(GetLast(mt.Waters)) <> 1.0 Then
                        MakeLog("Hu coefficient less than one not available, all Hu values will be set to 1.0 .")
                    End If

                    ' The second token of section 2 is the label of the next clause. It says
                    ' whether section 3 holds a water table number or a piezo reference. Any other
                    ' label adds to neither list.
                    Dim wlchloc As String = sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(1)
                    Select Case wlchloc
                        Case "wtable"
                            mt.wtables.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            ' Indexing by i works because wtables already holds one entry for each
                            ' earlier line. A value of "0" turns the water surface grid off, and
                            ' any other text turns it on.
                            If mt.wtables(i) = "0" Then
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = False
                            Else
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = True
                            End If
                            ' The water table and piezo lists each get one entry per line, with
                            ' the one not used left empty.
                            mt.piezos.Add("")
                        ' With a piezo reference, blnWaterSurfaceGridON is not set and keeps the
                        ' default of the new Slope_Soil.
                        Case "piezo"
                            mt.wtables.Add("")
                            mt.piezos.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    End Select

                    ' From here on, the Mohr-Coulomb fields are looked up by label through
                    ' readClause instead of by colon section position.
                    mt.cs.Add(readClause(sinfo, "c"))
                    ' Cohesion and friction angle are written both to the Mohr-Coulomb strength
                    ' and to the general soil settings. The string values are converted implicitly
                    ' on assignment.
                    convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = GetLast(mt.cs)
                    convertedSoil.SoilSettings_General.Cohesion = GetLast(mt.cs)

                    mt.phis.Add(readClause(sinfo, "phi"))
                    convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.Phai = GetLast(mt.phis)
                    convertedSoil.SoilSettings_General.FrictionAngle = GetLast(mt.phis)

                    ' The unit weight read here may be moved to UnitWeightAbove after the Select
                    ' Case, when a uwbwt clause was found.
                    mt.uws.Add(readClause(sinfo, "uw"))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                    ' Only hutype "0" passes silently. Any other value logs that automatic Hu is
                    ' unavailable, and the entry is still stored.
                    mt.hutypes.Add(readClause(sinfo, "hutype"))
                    If GetLast(mt.hutypes) <> "0" Then
                        MakeLog("Automatic Hu coefficient not available, all Hu values will be set to 1.0 .")
                    End If

                    ' withru becomes the soil's Ru value.
                    mt.withrus.Add(readClause(sinfo, "withru"))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                    ' The rapid drawdown clauses are optional. Without rd_undrained, the four rd
                    ' lists get empty entries in the Else branch and blnApplyRapidDD is left at
                    ' its default.
                    If sinfo.Contains("rd_undrained") Then
                        mt.rd_undrained.Add(readClause(sinfo, "rd_undrained"))
                        ' Any rd_undrained text other than "0" switches rapid drawdown on. For
                        ' example, "1" gives True and "0" gives False.
                        If mt.rd_undrained(i) <> "0" Then
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.blnApplyRapidDD = True
                        Else
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.blnApplyRapidDD = False
                        End If

                        ' A non-zero rd_type clears the flag set from rd_undrained and logs the
                        ' soil name. A type of zero keeps the flag from rd_undrained and reads
                        ' rd_cr and rd_phir.
                        mt.rd_type.Add(readClause(sinfo, "rd_type"))
                        If mt.rd_type(i) <> "0" Then
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.blnApplyRapidDD = False
                            MakeLog("Rapid Drawdown Shear strength envelope type not supported, could not apply RDD to material """ & mt.SoilNames(i) & """.")
                            mt.rd_cr.Add("")
                            mt.rd_phir.Add("")
                        Else
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.blnApplyRapidDD = mt.rd_undrained(i) <> "0"

                            mt.rd_cr.Add(readClause(sinfo, "rd_cr"))
                            ' CSng converts rd_cr and rd_phir into cT and PhaiT, so non-numeric
                            ' text throws InvalidCastException. Here, rd_cr(i) and rd_phir(i) are
                            ' the entries just added for this line.
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.cT = CSng(mt.rd_cr(i))

                            mt.rd_phir.Add(readClause(sinfo, "rd_phir"))
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.PhaiT = CSng(mt.rd_phir(i))
                        End If
                    Else
                        ' Keeps the four rd lists one entry per line when the material has no
                        ' rapid drawdown clause.
                        mt.rd_undrained.Add("")
                        mt.rd_type.Add("")
                        mt.rd_cr.Add("")
                        mt.rd_phir.Add("")
                    End If

                    '//automatic placeholders for mohr-coulomb

                    mt.ctypes.Add("")
                    ' Mohr-Coulomb uses none of these fields, so each list gets an empty entry to
                    ' stay aligned with line i.
                    mt.dcs.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.wav.Add("")
                    mt.funcNames.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' Section 2 of an undrained material holds the strength subtype. The subtype
                ' selects between constant strength and two depth-dependent forms.
                Case "1"
                    '// ----------------------------
                    '// Undrained
                    '// ----------------------------
                    mt.ctypes.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))

                    ' Subtype "0" is constant undrained strength. "1" is depth-dependent from the
                    ' top of the layer, and "2" is depth-dependent from a given datum. Any other
                    ' subtype throws.
                    Select Case GetLast(mt.ctypes)
                        '//undrained strength
                        Case "0"
                            convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Undrained_Strength

                            ' Constant strength is read by position: c from section 3, uw from
                            ' section 4 and withru from section 5. The same c also goes to
                            ' FrictionalUndrained, the Mohr-Coulomb c and the general cohesion.
                            mt.cs.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            convertedSoil.aSlopeSoil.MaterialStrength.FrictionalUndrained.c = GetLast(mt.cs)
                            convertedSoil.SoilSettings_General.Cohesion = GetLast(mt.cs)
                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = GetLast(mt.cs)

                            '//undrained analysis in SLIDE assigns a dummy phi, but phi will not be terriered, because this type of analysis will set FrictionAngle to 0, and apply only undrained strength
                            '//the undrained analysis will have no meaning if phi is set other than 0, therefore reading is terminated. Terrier will also applies ccut value, but not terried here.

                            mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(4).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                            ' The Ru value comes from section 5, after the unit weight in section
                            ' 4.
                            mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(5).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)
                            '//no ddf option applies in undrained

                            mt.dcs.Add("")

                            ' No depth ratio or datum applies to constant strength, so dcs and
                            ' cdatums get empty entries.
                            mt.cdatums.Add("")


                        '//depth dependent case

                        Case "1"
                            ' FromTopofLayer True measures depth from the top of the layer, so no
                            ' datum is read and cdatums gets an empty entry further down.
                            convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.FromTopofLayer = True

                            ' The ccut cap is optional and is detected by the exact text " ccut: "
                            ' with a space on both sides. Without it, MaxCu defaults to 10000.
                            ' With it, the value is converted by CSng.
                            If sinfo.Contains(" ccut: ") = False Then
                                convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.MaxCu = 10000
                            Else
                                convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.MaxCu = CSng(readClause(sinfo, "ccut"))
                            End If

                            '//get c & special converted to Terrier data
                            mt.cs.Add(readClause(sinfo, "c"))
                            ' c goes to Topc of the depth-dependent strength, and also to the
                            ' general cohesion and the Mohr-Coulomb c. Unlike subtype "0", the
                            ' fields here are read by label.
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.Topc = GetLast(mt.cs)
                            convertedSoil.SoilSettings_General.Cohesion = GetLast(mt.cs)

                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = GetLast(mt.cs)

                            ' dc is stored as the depth-dependent Ratio.
                            mt.dcs.Add(readClause(sinfo, "dc"))
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.Ratio = GetLast(mt.dcs)

                            '// no cdatum

                            mt.uws.Add(readClause(sinfo, "uw"))
                            convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                            mt.withrus.Add(readClause(sinfo, "withru"))
                            convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                            ' The cdatum entry is empty because this subtype measures depth from
                            ' the top of the layer.
                            mt.cdatums.Add("")

                        '//undrained strength is not slope variable, sould not be sensed. -- hu, hutype, waters, uw, withru, dcs, pco, wtables, piezos, c, phi
                        '//relate to depth

                        '//DDS depth dependent function
                        Case "2"
                            convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength
                            ' With FromTopofLayer False, depth is counted from the cdatum y value
                            ' read below instead of from the layer top.
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.FromTopofLayer = False

                            If sinfo.Contains(" ccut: ") = False Then
                                convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.MaxCu = 10000
                            Else
                                convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.MaxCu = CSng(readClause(sinfo, "ccut"))
                            End If

                            '//get c & special converted to Terrier data
                            mt.cs.Add(readClause(sinfo, "c"))
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.Topc = GetLast(mt.cs)
                            convertedSoil.SoilSettings_General.Cohesion = GetLast(mt.cs)

                            convertedSoil.aSlopeSoil.MaterialStrength.MorhCoulomb.c = GetLast(mt.cs)

                            mt.dcs.Add(readClause(sinfo, "dc"))
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.Ratio = GetLast(mt.dcs)

                            '//cdatum stores the y coordinate for the top of the soil layer
                            mt.cdatums.Add(readClause(sinfo, "cdatum"))
                            ' DatumY receives the cdatum text through implicit conversion. For
                            ' example, cdatum 25 sets DatumY to 25.
                            convertedSoil.aSlopeSoil.MaterialStrength.DepthDependent.DatumY = GetLast(mt.cdatums)

                            mt.uws.Add(readClause(sinfo, "uw"))
                            convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                            mt.withrus.Add(readClause(sinfo, "withru"))
                            convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                        '//undrained strength is not slope variable, sould not be sensed. -- hu, hutype, waters, uw, withru, dcs, pco, wtables, piezos, c, phi
                        '//relates to depth
                        Case Else
                            ' The exception carries the unsupported subtype text. Nothing in this
                            ' method catches it, so it ends the whole material import.
                            Throw New NotSupportedException("SLIDE undrained strength type " & GetLast(mt.ctypes) & " not yet supported.")
                    End Select

                    '//automatic placeholders for undrained
                    mt.Waters.Add("")
                    ' The undrained branch uses no water, friction, function or rapid drawdown
                    ' fields, so these entries are empty for all three subtypes.
                    mt.wtables.Add("")
                    mt.phis.Add("")
                    mt.hutypes.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.wav.Add("")
                    mt.funcNames.Add("")
                    mt.piezos.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' For a non-strength material, only the unit weight is read, from section 2.
                Case "2"
                    '// ----------------------------
                    '// Non-Strength
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Non_Strength

                    ' Section 2 token 0 is the unit weight here, because this type has no water
                    ' clauses before it.
                    mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)


                    ' All other fields get empty entries, and no strength values are written to
                    ' the soil.
                    mt.cs.Add("")
                    mt.ctypes.Add("")
                    mt.withrus.Add("")
                    mt.dcs.Add("")
                    mt.hutypes.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.phis.Add("")
                    mt.Waters.Add("")
                    mt.wav.Add("")
                    mt.wtables.Add("")
                    mt.funcNames.Add("")
                    mt.piezos.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' For bedrock, only withru is read, from section 3, and section 2 is skipped.
                ' Neither unit weight nor strength is set on the soil, so uws gets an empty entry.
                Case "3"
                    '// ----------------------------
                    '// Bedrock
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Bedrock

                    ' The Ru value is the first token of section 3.
                    mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)


                    mt.cs.Add("")
                    mt.uws.Add("")
                    mt.ctypes.Add("")
                    mt.dcs.Add("")
                    mt.hutypes.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.phis.Add("")
                    mt.Waters.Add("")
                    mt.wav.Add("")
                    mt.wtables.Add("")
                    mt.funcNames.Add("")
                    mt.piezos.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' Shear-normal function materials read water, water location, uw, hutype and
                ' withru by position from sections 2 to 6, and the function name by its label
                ' text.
                Case "5"
                    '// ----------------------------
                    '// Shear Normal Function
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Shear_Normal_Function

                    mt.Waters.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    ' The string is compared with 1.0 directly, which converts it to a number. A
                    ' non-numeric value therefore throws, as it does in the Mohr-Coulomb branch.
                    If GetLast(mt.Waters) <> 1.0 Then
                        MakeLog("Hu coefficient less than one not available, all Hu values will be set to 1.0 .")
                    End If

                    Dim wlchloc As String = sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(1)
                    Select Case wlchloc
                        Case "wtable"
                            mt.wtables.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            If mt.wtables(i) = "0" Then
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = False
                            Else
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = True
                            End If
                            mt.piezos.Add("")
                        Case "piezo"
                            mt.wtables.Add("")
                            mt.piezos.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    End Select

                    ' Section 4 holds the unit weight, because section 3 was taken by the water
                    ' table or piezo value.
                    mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(4).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                    mt.hutypes.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(5).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.hutypes) <> "0" Then
                        MakeLog("Automatic Hu coefficient not available, all Hu values will be set to 1.0 .")
                    End If

                    mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(6).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                    ' The function name is all the text after the first "name: " up to any later
                    ' "name: ", spaces included. A line without "name: " throws
                    ' IndexOutOfRangeException. The name is kept only in funcNames, and no
                    ' function data is set on the soil here.
                    mt.funcNames.Add(sinfo.Split(New String() {"name: "}, StringSplitOptions.None)(1))

                    mt.cs.Add("")
                    mt.ctypes.Add("")
                    mt.dcs.Add("")
                    mt.phis.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.wav.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' Anisotropic function materials use the same section layout as the shear-normal
                ' case: water in 2, water location in 3, uw in 4, hutype in 5, withru in 6, and
                ' the name after "name: ".
                Case "6"
                    '// ----------------------------
                    '// Anisotropic Function
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Anisotropic_Function

                    ' A water value other than 1 is logged and not applied, as in the other types.
                    mt.Waters.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.Waters) <> 1.0 Then
                        MakeLog("Hu coefficient less than one not available, all Hu values will be set to 1.0 .")
                    End If
                    Dim wlchloc As String = sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(1)
                    Select Case wlchloc
                        Case "wtable"
                            mt.wtables.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            If mt.wtables(i) = "0" Then
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = False
                            Else
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = True
                            End If
                            mt.piezos.Add("")
                        Case "piezo"
                            mt.wtables.Add("")
                            mt.piezos.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    End Select
                    mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(4).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)


                    mt.hutypes.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(5).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.hutypes) <> "0" Then
                        MakeLog("Automatic Hu coefficient not available, all Hu values will be set to 1.0 .")
                    End If

                    mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(6).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                    ' As in the shear-normal case, the name stays in funcNames only.
                    mt.funcNames.Add(sinfo.Split(New String() {"name: "}, StringSplitOptions.None)(1))

                    mt.cs.Add("")
                    mt.ctypes.Add("")
                    mt.dcs.Add("")
                    mt.phis.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.wav.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' Vertical stress ratio materials put the ratio in section 4, between the water
                ' location and uw. That moves uw to section 5, hutype to 6, the minimum strength
                ' to 7 and withru to 8.
                Case "9"
                    '// ----------------------------
                    '// Vertical Stress Ratio
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio

                    ' Section 2 again starts with the water value, followed by the water location
                    ' label.
                    mt.Waters.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.Waters) <> 1.0 Then
                        MakeLog("Hu coefficient less than one not available, all Hu values will be set to 1.0 .")
                    End If
                    Dim wlchloc As String = sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(1)
                    Select Case wlchloc
                        Case "wtable"
                            mt.wtables.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            If mt.wtables(i) = "0" Then
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = False
                            Else
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = True
                            End If
                            mt.piezos.Add("")
                        Case "piezo"
                            mt.wtables.Add("")
                            mt.piezos.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    End Select

                    ' This is the only branch that fills vsr_tsratios and vsr_tsmins. Both values
                    ' go to VerticalStressRatio.
                    mt.vsr_tsratios.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(4).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio.Ratio = GetLast(mt.vsr_tsratios)

                    mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(5).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                    mt.hutypes.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(6).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.hutypes) <> "0" Then
                        MakeLog("Automatic Hu coefficient not available, all Hu values will be set to 1.0 .")
                    End If

                    ' The minimum strength sits between hutype and withru, so withru is one
                    ' section later than in the function types.
                    mt.vsr_tsmins.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(7).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.VerticalStressRatio.sngMinStrength = GetLast(mt.vsr_tsmins)

                    mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(8).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)
                    mt.cs.Add("")
                    mt.ctypes.Add("")
                    mt.dcs.Add("")
                    mt.phis.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.wav.Add("")
                    mt.funcNames.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")

                ' Power curve materials read a, b, c and d from sections 4 to 7, waviness from 8,
                ' uw from 9, hutype from 10 and withru from 11.
                Case "11"
                    '// ----------------------------
                    '// Power Curve
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Power_Curve_2

                    ' Water and water location are read from sections 2 and 3, as in the other
                    ' positional types.
                    mt.Waters.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.Waters) <> 1.0 Then
                        MakeLog("Hu coefficient less than one not available, all Hu values will be set to 1.0 .")
                    End If
                    Dim wlchloc As String = sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(1)
                    Select Case wlchloc
                        Case "wtable"
                            mt.wtables.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            If mt.wtables(i) = "0" Then
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = False
                            Else
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = True
                            End If
                            mt.piezos.Add("")
                        Case "piezo"
                            mt.wtables.Add("")
                            mt.piezos.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    End Select
                    ' a, b, c and d go to PowerCurve_2 by implicit conversion, in section order.
                    mt.pca.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(4).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.a = GetLast(mt.pca)

                    mt.pcb.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(5).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.b = GetLast(mt.pcb)

                    mt.pcc.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(6).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.c = GetLast(mt.pcc)
                    ' The curve's c also becomes the general cohesion, the only cohesion value
                    ' this type provides.
                    convertedSoil.SoilSettings_General.Cohesion = GetLast(mt.pcc)

                    mt.pcd.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(7).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.PowerCurve_2.d = GetLast(mt.pcd)


                    ' Waviness is stored in wav but never applied to the soil. The test is on
                    ' text, so any value other than "0", including "0.0", logs that waviness will
                    ' be treated as zero.
                    mt.wav.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(8).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.wav) <> "0" Then
                        MakeLog("Waviness not available in Power Curve strength type formulation. Waviness will be set to zero.")
                    End If

                    mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(9).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                    mt.hutypes.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(10).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.hutypes) <> "0" Then
                        MakeLog("Automatic Hu coefficient not available, all Hu values will be set to 1.0 .")
                    End If

                    mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(11).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                    mt.cs.Add("")
                    mt.ctypes.Add("")
                    mt.dcs.Add("")
                    mt.phis.Add("")
                    mt.funcNames.Add("")
                    mt.mbs.Add("")
                    mt.ss.Add("")
                    mt.aas.Add("")
                    mt.sigcs.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                ' Hoek-Brown materials read mb, s, the value stored as D and sigc from sections 4
                ' to 7, then uw from 8, hutype from 9 and withru from 10.
                Case "7"
                    '// ----------------------------
                    '// Hoek-Brown
                    '// ----------------------------
                    convertedSoil.MaterialStrengthIndex = Constant.MATERIAL_STRENGTH_INDEX.Hoek_Brown_Model

                    ' Water and water location are handled as in the other positional types before
                    ' the Hoek-Brown parameters.
                    mt.Waters.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.Waters) <> 1.0 Then
                        MakeLog("Hu coefficient less than one not available, all Hu values will be set to 1.0 .")
                    End If
                    Dim wlchloc As String = sinfo.Split(clauseBreaker2, StringSplitOptions.None)(2).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(1)
                    Select Case wlchloc
                        Case "wtable"
                            mt.wtables.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                            If mt.wtables(i) = "0" Then
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = False
                            Else
                                convertedSoil.aSlopeSoil.blnWaterSurfaceGridON = True
                            End If
                            mt.piezos.Add("")
                        Case "piezo"
                            mt.wtables.Add("")
                            mt.piezos.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(3).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    End Select
                    ' mb and s are the first tokens of sections 4 and 5.
                    mt.mbs.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(4).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.HoekBrown.mb = GetLast(mt.mbs)

                    mt.ss.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(5).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.HoekBrown.s = GetLast(mt.ss)

                    mt.aas.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(6).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    ' The aas entry is written to HoekBrown.D, and sigcs to UCS.
                    convertedSoil.aSlopeSoil.MaterialStrength.HoekBrown.D = GetLast(mt.aas)

                    mt.sigcs.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(7).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.MaterialStrength.HoekBrown.UCS = GetLast(mt.sigcs)

                    mt.uws.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(8).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uws)

                    mt.hutypes.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(9).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    If GetLast(mt.hutypes) <> "0" Then
                        MakeLog("Automatic Hu coefficient not available, all Hu values will be set to 1.0 .")
                    End If

                    mt.withrus.Add(sinfo.Split(clauseBreaker2, StringSplitOptions.None)(10).Split(clauseBreaker3, StringSplitOptions.RemoveEmptyEntries)(0))
                    convertedSoil.aSlopeSoil.RuValue = GetLast(mt.withrus)

                    mt.ctypes.Add("")
                    mt.dcs.Add("")
                    mt.pca.Add("")
                    mt.pcb.Add("")
                    mt.pcc.Add("")
                    mt.pcd.Add("")
                    mt.wav.Add("")
                    mt.funcNames.Add("")
                    mt.cs.Add("")
                    mt.phis.Add("")
                    mt.cdatums.Add("")
                    mt.rd_undrained.Add("")
                    mt.rd_type.Add("")
                    mt.rd_cr.Add("")
                    mt.rd_phir.Add("")
                    mt.vsr_tsratios.Add("")
                    mt.vsr_tsmins.Add("")

                Case Else
                    ' Uses mt.Types(i), which is the type text just added, since Types grows by
                    ' one entry per line. The throw ends the loop, leaving convertedSoilArray
                    ' holding only the soils of earlier lines.
                    Throw New NotSupportedException("SLIDE Material type index# " & mt.Types(i) & " not yet supported.")
            End Select

            ' When a uwbwt clause was present, the type's unit weight becomes the weight above,
            ' and the uwbwt value replaces the general unit weight. For example, uw 18 with uwbwt
            ' 20 gives UnitWeightAbove 18 and UnitWeight 20.
            If convertedSoil.aSlopeSoil.blnUnitWeightAbove Then
                convertedSoil.aSlopeSoil.UnitWeightAbove = convertedSoil.SoilSettings_General.UnitWeight
                convertedSoil.SoilSettings_General.UnitWeight = GetLast(mt.uwbwts)
            End If


            ' The stg2 and bbar clauses are read only when the model description enables advanced
            ' options of type "1". Both are looked up in the whole line, not in sinfo.
            If md.AdvancedOptions = "yes" And md.AdvancedOptionsType = "1" Then
                ' stg2 "0" leaves Bbar out of the piezo values, and any other text adds it.
                If readClause(lines(i), "stg2") = "0" Then
                    convertedSoil.aSlopeSoil.AddBbarToPiezValue = False
                Else
                    convertedSoil.aSlopeSoil.AddBbarToPiezValue = True
                End If
                ' bbar is converted with CSng, so non-numeric text throws InvalidCastException.
                convertedSoil.aSlopeSoil.BbarValue = CSng(readClause(lines(i), "bbar"))
            End If
            ' A soil is added only after its line has parsed completely, so convertedSoilArray(i)
            ' matches lines(i) and entry i of the lists in mt.
            convertedSoilArray.Add(convertedSoil)
        Next

        ' mt holds the raw text of every field, including fields that were only logged and not
        ' applied, such as waviness and Hu values.
        Return mt
    End Function

End Class
End Namespace
