' Reads material definitions from an XML document into a list of GSISoil objects, and answers
' questions about the document's unit system and time units. ExtractToGSISoils first reads each
' function list under /GSIData/Functions/Material into fields, noting any HydKSat value found in a
' function's Estimate text. It then walks each Material element, links it to those functions by
' ID, and copies seepage, hydraulic, contaminant, thermal, slope, sigma and stress-strain settings
' onto a new soil. The function lists, the HydKSat dictionary and the soil being built are fields
' shared by the helper methods, so the functions must be read before any material is handled.
' Unsupported options add text to the caller's warnings list, while parse errors are shown in a
' message box.
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels
Imports System.Drawing
Imports System.Xml
Imports SYMENIA.SYMENIAUtilities
Imports System.Windows.Forms

Namespace SVSGSIModels.Materials

Public Class GSISoilExtractor
    ''' <summary>
    ''' The document passed to the constructor; every XPath query in the class runs against it.
    ''' </summary>
    Private xDoc As XmlDocument
    ''' <summary>
    ''' The soil being filled by the material loop; ExtrThermalNodeAttribs writes to it directly, so
    ''' it must be set before that method runs.
    ''' </summary>
    Private currentGSISoil As GSISoil
    ''' <summary>
    ''' Created once in the constructor and never cleared, so soils from every call to
    ''' ExtractToGSISoils build up in this same list.
    ''' </summary>
    Private GSISoilList As List(Of GSISoil)
    Private numSoils As Integer = 0
    ''' <summary>
    ''' Each function list stays Nothing when the document has no nodes at its path, and GetFnIndex
    ''' then reports -1 for any ID looked up in it.
    ''' </summary>
    Private HydKFnLayerInfo As List(Of GSISoilFn)
    Private HydVolWCFnLayerInfo As List(Of GSISoilFn)
    Private AirKFnLayerInfo As List(Of GSISoilFn)
    Private ThermalKFnLayerInfo As List(Of GSISoilFn)
    Private ThermalKFnTempLayerInfo As List(Of GSISoilFn)
    Private ThermalUnfrWCFNLayerInfo As List(Of GSISoilFn)
    Private ThermalVolSpecHeatFnLayerInfo As List(Of GSISoilFn)
    Private ContaminantAdsorpFnLayerInfo As List(Of GSISoilFn)
    Private ContaminantDiffusionFnLayerInfo As List(Of GSISoilFn)
    Private StressStrainAnisoFNLayerInfo As List(Of GSISoilFn)
    ''' <summary>
    ''' Absolute XPath locations of each function type; ExtractSoilsFnsInfo pairs each path with the
    ''' list field it fills.
    ''' </summary>
    Const HydKFnsPath As String = "/GSIData/Functions/Material/Hydraulic/KFns/KFn"
    Const HydVolWCFnPath As String = "/GSIData/Functions/Material/Hydraulic/VolWCFns/VolWCFn"
    Const AirKFnPath As String = "/GSIData/Functions/Material/Air/KFns/KFn"
    Const ThermalKFnPath As String = "/GSIData/Functions/Material/Thermal/KFns/KFn"
    Const ThermalKFnTempPath As String = "/GSIData/Functions/Material/Thermal/KFnTemps/KFnTemp"
    Const ThermalUnfrWCFnPath As String = "/GSIData/Functions/Material/Thermal/UnfrozenWCFns/KFn"
    Const ThermalVolSpecHeatFnPath As String = "/GSIData/Functions/Material/Thermal/VolSpecHeatFns/KFn"
    Const AdsorpFnPath As String = "/GSIData/Functions/Material/Contaminant/AdsorpFns/AdsorpFn"
    Const DiffusionFnPath As String = "/GSIData/Functions/Material/Contaminant/DiffusionFns/DiffusionFn"
    Const AnisoFnPath As String = "/GSIData/Functions/Material/StressStrain/AnisoFns/AnisoFn"
    ''' <summary>
    ''' Element whose UnitSystem, Units and TimeUnits attributes are read by IsUnitMetric and
    ''' IsTimeUnitMatch.
    ''' </summary>
    Const UnitsInfoPath As String = "/GSIData/Coordinates/EngCoords"
    ''' <summary>
    ''' Element whose FileVersion attribute chooses how IsUnitMetric reads the unit system.
    ''' </summary>
    Const FileVersionPath = "/GSIData/FileInfo"

    Private soilsColors As List(Of Color)
    Private MV As List(Of Double) = New List(Of Double)
    ''' <summary>
    ''' Gets the HydKSat of each function whose Estimate text carries one, keyed by that function.
    ''' </summary>
    Private HydKSat As Dictionary(Of GSISoilFn, Double) = New Dictionary(Of GSISoilFn, Double)
    ''' <summary>
    ''' Constructor for the XML Extractor
    ''' </summary>
    ''' <param name="xmlDoc">The XML Document</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal xmlDoc As XmlDocument)
        ' Only stores the document; nothing is read until ExtractToGSISoils or a unit query is
        ' called.
        xDoc = xmlDoc
        GSISoilList = New List(Of GSISoil)()
    End Sub

    ''' <summary>
    ''' Extracts the data in the XML file to GSI Soil Objects
    ''' </summary>
    ''' <returns>The extracted soils, Nothing when the file has no materials</returns>
    ''' <remarks></remarks>
    Public Function ExtractToGSISoils(ByRef warnings As List(Of String)) As List(Of GSISoil)
        ' The caller must pass an existing list, because it is cleared here rather than replaced.
        warnings.Clear()
        Dim seepModel As String = ""
        Dim soilNodes As XmlNodeList = xDoc.SelectNodes("/GSIData/Materials/Material")
        ' The soil count sets the loop bound below; with zero materials no functions are read and
        ' the result is Nothing.
        numSoils = soilNodes.Count
        If soilNodes Is Nothing OrElse numSoils = 0 Then
            ExtractToGSISoils = Nothing
        Else
            'Get all the functions data and units info expect for multiVar fn
            ExtractSoilsFnsInfo()
            GetMVList()
            'Loop through all materials
            Try
                ' Each pass builds one soil from one Material element, in document order.
                For m = 0 To numSoils - 1
                    currentGSISoil = New GSISoil()
                    For Each [property] As XmlNode In soilNodes(m).ChildNodes
                        ' Runs again for every child element of the material, so the function
                        ' links, and with them HydKFn, are already in place when the Hydraulic
                        ' case below reads them, whatever order the children come in.
                        AssignFnsToSoilProperties(soilNodes(m), currentGSISoil)
                        Select Case [property].Name
                            'Set Seepage Model
                            Case "SeepModel"
                                seepModel = [property].InnerText
                                Select Case seepModel
                                    Case "SatUnsat"
                                        ' Only "SatUnsat" gives an unsaturated model; "Interface"
                                        ' leaves SeepModel as it is and adds a warning; any other
                                        ' text gives a saturated model.
                                        currentGSISoil.SeepModel = SYMENIA.SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE.UNSATURATED
                                    Case "Interface"
                                        warnings.Add("Interface not supported")
                                    Case Else
                                        currentGSISoil.SeepModel = SYMENIA.SVSFEModels.Materials.SVFlux.SEEP_MATERIAL_TYPE.SATURATED
                                End Select
                            Case "ID"
                                ' A non-numeric ID makes CInt throw, which the outer Catch
                                ' reports, ending the material loop.
                                currentGSISoil.ID = CInt([property].InnerText)
                            Case "Name"
                                currentGSISoil.Name = [property].InnerText
                            Case "Description"
                                ' Description is only a fallback name: if it comes before Name,
                                ' the later Name element overwrites it, and if it comes after, it
                                ' is ignored.
                                If String.IsNullOrEmpty(currentGSISoil.Name) Then
                                    currentGSISoil.Name = [property].InnerText
                                End If
                            Case "Color"
                                ' GetGSISoilColor gives three integers in red, green, blue order,
                                ' and FromArgb turns them into an opaque color.
                                Dim dColor As Integer() = GetGSISoilColor([property].InnerText)
                                currentGSISoil.Color = Color.FromArgb(dColor(0), dColor(1), dColor(2))
                            Case "Hydraulic"
                                'Check to see if there are any function that has Ksat as a property
                                'This is similar to Seep/W KinSat storage

                                'This part is different for GSI, we need to extract the Ksat from the KFns, therefore we look it up by
                                'the material's own K function
                                If currentGSISoil.HydKFn IsNot Nothing AndAlso HydKSat.ContainsKey(currentGSISoil.HydKFn) Then
                                    ' A KSat taken from the K function's Estimate text is applied
                                    ' first, so a non-empty KSat attribute read in the loop below
                                    ' replaces it.
                                    currentGSISoil.HdyKSat = HydKSat(currentGSISoil.HydKFn)
                                End If

                                For h = 0 To [property].Attributes.Count - 1
                                    ' Empty attribute values are skipped, so CDbl is never called
                                    ' on "" and the soil keeps its earlier value for that
                                    ' property.
                                    If [property].Attributes(h).Value = "" Then
                                        Continue For
                                    End If
                                    Select Case [property].Attributes(h).Name
                                        Case "KSat"
                                            currentGSISoil.HdyKSat = CDbl([property].Attributes(h).Value)
                                        Case "KRatio"
                                            currentGSISoil.KRatio = CDbl([property].Attributes(h).Value)
                                        Case "KDirection"
                                            currentGSISoil.KDirection = CDbl([property].Attributes(h).Value)
                                        Case "VolWC"
                                            currentGSISoil.SatVWC = CDbl([property].Attributes(h).Value)
                                    End Select
                                Next
                            Case "Contaminant"
                                ' Only values that pass Validator.ValidateNumber are converted;
                                ' any other value leaves the matching soil property unchanged.
                                For Each param As XmlAttribute In [property].Attributes
                                    Select Case param.Name
                                        Case "LongDisp"
                                            If Validator.ValidateNumber(param.Value) Then
                                                currentGSISoil.LongDisp = CDbl(param.Value)
                                            End If
                                        Case "TransDisp"
                                            If Validator.ValidateNumber(param.Value) Then
                                                currentGSISoil.TransDisp = CDbl(param.Value)
                                            End If
                                        Case "Decay"
                                            If Validator.ValidateNumber(param.Value) Then
                                                currentGSISoil.DecayHalfLife = CDbl(param.Value)
                                            End If
                                        Case "Density"
                                            If Validator.ValidateNumber(param.Value) Then
                                                currentGSISoil.DryDensity = CDbl(param.Value)
                                            End If
                                    End Select
                                Next
                            Case "Thermal"
                                ' Reads the thermal attributes into currentGSISoil, which is why
                                ' that field is set before the children are walked.
                                ExtrThermalNodeAttribs([property])
                            Case "SlopeModel"
                                ' The name is matched without regard to case; an unlisted name
                                ' leaves SlopeModel unchanged.
                                seepModel = [property].InnerText
                                Select Case UCase(seepModel)
                                    Case UCase("MohrCoulomb")
                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                                    Case UCase("Bedrock")
                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Bedrock
                                    Case UCase("AnisotropicStrength")
                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                                    Case UCase("HighStrength")
                                        ' HighStrength is stored as Mohr-Coulomb with cohesion
                                        ' 1000000 and a friction angle of 45.
                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                                        currentGSISoil.Cohension = 1000000
                                        currentGSISoil.phi = 45
                                    ' These options set no model and only add a warning, so the
                                    ' soil keeps whatever SlopeModel it had.
                                    Case UCase("AnisotropicFn")
                                        warnings.Add("Anisotropic function material parameters...failed")
                                    Case UCase("ShearNormalFn")
                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                                    Case UCase("SFnOverburden")
                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                                    Case UCase("MohrCoulombSpatial")
                                        warnings.Add("Mohr Coulomb Spatial material parameters...failed" & vbNewLine &
                                        "Spatial Variation settings...failed")
                                End Select
                            Case "SigmaModel"
                                ' Only the three listed theories are mapped, matched without
                                ' regard to case; any other text leaves SigmaModel unchanged.
                                seepModel = [property].InnerText
                                Select Case UCase(seepModel)
                                    Case UCase("TotalLinearElastic")
                                        currentGSISoil.SigmaModel = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.LINEAR_ELASTIC
                                    Case UCase("TotalElasticPlastic")
                                        currentGSISoil.SigmaModel = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.MOHR_COULOMB
                                    Case UCase("TotalNonlinearElastic")
                                        currentGSISoil.SigmaModel = SYMENIA.SVSFEModels.Materials.SVSolid.MODEL_THEORY.HYPERBOLIC
                                End Select
                            Case "StressStrain"
                                ' The attribute-only form has attributes and no child elements; it
                                ' defaults to Mohr-Coulomb and then lets a SlopeModel attribute
                                ' choose the model.
                                If [property].Attributes.Count > 0 AndAlso [property].ChildNodes.Count = 0 Then
                                    currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                                    For Each param As XmlAttribute In [property].Attributes
                                        Select Case param.Name
                                            Case "SlopeModel"
                                                'Process strength model here
                                                seepModel = param.InnerText
                                                Select Case UCase(seepModel)
                                                    Case UCase("MohrCoulomb")
                                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                                                    Case UCase("Bedrock")
                                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Bedrock
                                                    Case UCase("AnisotropicStrength")
                                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength
                                                    Case UCase("HighStrength")
                                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb
                                                        currentGSISoil.Cohension = 1000000
                                                        currentGSISoil.phi = 45
                                                    Case UCase("AnisotropicFn")
                                                        warnings.Add("Anisotropic function material parameters...failed")
                                                    Case UCase("ShearNormalFn")
                                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function
                                                    Case UCase("SFnOverburden")
                                                        currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio
                                                    Case UCase("MohrCoulombSpatial")
                                                        warnings.Add("Mohr Coulomb Spatial material parameters...failed" & vbNewLine &
                                                        "Spatial Variation settings...failed")
                                                End Select
                                            Case "UnitWeight"
                                                currentGSISoil.unitWeight = CDbl(param.InnerText)
                                            Case "Cohesion"
                                                currentGSISoil.Cohension = CDbl(param.InnerText)
                                            Case "Phi"
                                                currentGSISoil.phi = CDbl(param.InnerText)
                                            Case "TauSigmaRatio"
                                                currentGSISoil.TauSigmaRatio = CDbl(param.InnerText)
                                        End Select
                                    Next
                                End If
                                ' The blocks below read child elements only for the model already
                                ' chosen, either above or by a SlopeModel element that came
                                ' earlier in the material; a SlopeModel that comes later does not
                                ' affect this StressStrain element.
                                If currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Mohr_Coulomb Then
                                    For Each param As XmlNode In [property].ChildNodes
                                        Select Case param.Name
                                            Case "UnitWeight"
                                                currentGSISoil.unitWeight = CDbl(param.InnerText)
                                            ' The two names are aliases; if both appear, the one
                                            ' later in the document wins.
                                            Case "SlopeCohesion", "CohesionPrime"
                                                currentGSISoil.Cohension = CDbl(param.InnerText)
                                            Case "SlopePhi", "PhiPrime"
                                                currentGSISoil.phi = CDbl(param.InnerText)
                                        End Select
                                    Next
                                End If
                                ' The anisotropic model keeps separate horizontal and vertical
                                ' cohesion and friction values plus an angle.
                                If currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Anisotropic_Strength Then
                                    For Each param As XmlNode In [property].ChildNodes
                                        Select Case param.Name
                                            Case "UnitWeight"
                                                currentGSISoil.unitWeight = CDbl(param.InnerText)
                                            Case "CHorz"
                                                currentGSISoil.Cohesion1 = CDbl(param.InnerText)
                                            Case "CVert"
                                                currentGSISoil.Cohesion2 = CDbl(param.InnerText)
                                            Case "PhiHorz"
                                                currentGSISoil.FrictionAngle1 = CDbl(param.InnerText)
                                            Case "PhiVert"
                                                currentGSISoil.FrictionAngle2 = CDbl(param.InnerText)
                                            Case "Angle"
                                                currentGSISoil.Angle = CDbl(param.InnerText)
                                        End Select
                                    Next
                                End If

                                If currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                                    For Each param As XmlNode In [property].ChildNodes
                                        Select Case param.Name
                                            Case "UnitWeight"
                                                currentGSISoil.unitWeight = CDbl(param.InnerText)
                                            Case "SlopeCohesion", "CohesionPrime"
                                                currentGSISoil.Cohension = CDbl(param.InnerText)
                                            Case "SlopePhi", "PhiPrime"
                                                currentGSISoil.phi = CDbl(param.InnerText)
                                        End Select
                                    Next
                                End If

                                ' Same model as the block above, walked a second time only to warn
                                ' about strength functions numbered 1 to 3; other numbers pass
                                ' silently.
                                If currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Shear_Normal_Function Then
                                    For Each param As XmlNode In [property].ChildNodes
                                        Select Case param.Name
                                            Case "StrengthFnNum"
                                                If param.InnerText = 1 Then
                                                    warnings.Add("Generalized Hoek-Brown material parameters...failed")
                                                ElseIf param.InnerText = 2 Then
                                                    warnings.Add("Barton and Choubey material parameters...failed")
                                                ElseIf param.InnerText = 3 Then
                                                    warnings.Add("Power Curve material parameters...failed")
                                                End If
                                        End Select
                                    Next
                                End If

                                ' The vertical stress ratio model adds a minimum strength and a
                                ' tau/sigma ratio to the usual strength values.
                                If currentGSISoil.SlopeModel = MATERIAL_STRENGTH_INDEX.Vertical_Stress_Ratio Then
                                    For Each param As XmlNode In [property].ChildNodes
                                        Select Case param.Name
                                            Case "UnitWeight"
                                                currentGSISoil.unitWeight = CDbl(param.InnerText)
                                            Case "MinShansepStrength"
                                                currentGSISoil.MinStrength = CDbl(param.InnerText)
                                            Case "SlopeCohesion", "CohesionPrime"
                                                currentGSISoil.Cohension = CDbl(param.InnerText)
                                            Case "SlopePhi", "PhiPrime"
                                                currentGSISoil.phi = CDbl(param.InnerText)
                                            Case "TauSigmaRatio"
                                                currentGSISoil.TauSigmaRatio = CDbl(param.InnerText)
                                        End Select
                                    Next
                                End If
                        End Select
                    Next

                    ' A soil with no Color element gets brown; a color read from the file, even
                    ' black, is never empty, so it is kept.
                    If currentGSISoil.Color.IsEmpty Then
                        currentGSISoil.Color = Color.FromKnownColor(KnownColor.Brown)
                    End If
                    ' The scratch text is cleared so nothing carries over to the next material.
                    seepModel = ""
                    GSISoilList.Add(currentGSISoil)
                Next
            Catch ex As Exception
                ' One failing material ends the loop; soils finished before it stay in the list,
                ' but the one being built is not added.
                MessageBox.Show(ex.ToString, "Extract To GSI Soils Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            ' Returns the shared field, so it also holds soils from any earlier call on this
            ' extractor.
            ExtractToGSISoils = GSISoilList
        End If
    End Function

    ''' <summary>
    ''' Must run before any material is read, since AssignFnsToSoilProperties and the HydKSat lookup
    ''' use the lists and dictionary it fills.
    ''' </summary>
    Private Sub ExtractSoilsFnsInfo()
        xmlFNsToGSISoilFNs(HydKFnsPath, HydKFnLayerInfo)
        xmlFNsToGSISoilFNs(HydVolWCFnPath, HydVolWCFnLayerInfo)
        xmlFNsToGSISoilFNs(AirKFnPath, AirKFnLayerInfo)
        xmlFNsToGSISoilFNs(ThermalKFnPath, ThermalKFnLayerInfo)
        xmlFNsToGSISoilFNs(ThermalKFnTempPath, ThermalKFnTempLayerInfo)
        xmlFNsToGSISoilFNs(ThermalUnfrWCFnPath, ThermalUnfrWCFNLayerInfo)
        xmlFNsToGSISoilFNs(ThermalVolSpecHeatFnPath, ThermalVolSpecHeatFnLayerInfo)
        xmlFNsToGSISoilFNs(AdsorpFnPath, ContaminantAdsorpFnLayerInfo)
        xmlFNsToGSISoilFNs(DiffusionFnPath, ContaminantDiffusionFnLayerInfo)
        xmlFNsToGSISoilFNs(AnisoFnPath, StressStrainAnisoFNLayerInfo)
    End Sub

    ''' <summary>
    ''' Extracts a GSISoil function into the target soilFn object
    ''' </summary>
    ''' <param name="inNodeSet">The Node containing information for the soil function</param>
    ''' <param name="targetSoilFn">The output soil fn object</param>
    ''' <remarks>This method generates a single GSISoilFn and can be reused for user selected soilFn export and SeepW interconnect</remarks>
    Private Sub xmlSetToGSISoilFn(ByVal inNodeSet As XmlNode, ByRef targetSoilFn As GSISoilFn)
        Dim fnId As Integer = 0
        Dim fnName As String = ""
        Dim PointXs As New List(Of Double)
        Dim PointYs As New List(Of Double)
        ' Child elements are matched by name, so their order does not matter; unknown names are
        ' ignored.
        For I = 0 To inNodeSet.ChildNodes.Count - 1
            Select Case inNodeSet.ChildNodes.Item(I).Name
                Case "ID"
                    ' The text becomes an Integer by implicit conversion, so a non-numeric ID
                    ' throws into the caller's Catch.
                    fnId = inNodeSet.ChildNodes.Item(I).InnerText
                    targetSoilFn.ID = fnId
                Case "Name"
                    fnName = inNodeSet.ChildNodes.Item(I).InnerText
                    targetSoilFn.Name = fnName
                Case "Points"
                    ' Each point element gives x in its first attribute and y in its second; a
                    ' point with either value empty is dropped from both lists, so the lists stay
                    ' the same length.
                    For Each soilFnData As XmlNode In inNodeSet.ChildNodes.Item(I).ChildNodes
                        If Not (soilFnData.Attributes.Item(0).Value = "" OrElse soilFnData.Attributes.Item(1).Value = "") Then
                            PointXs.Add(CDbl(soilFnData.Attributes.Item(0).Value))
                            PointYs.Add(CDbl(soilFnData.Attributes.Item(1).Value))
                        End If
                    Next
                    targetSoilFn.PointXs = PointXs
                    targetSoilFn.PointYs = PointYs
                Case "Estimate"
                    ' Expects text of the form Name(key=value,...): for
                    ' "Est(EstMethod=Fit,HydKSat=2)" the bracket positions are 3 and 27, so
                    ' Substring(4, 23) leaves "EstMethod=Fit,HydKSat=2", which is then split on
                    ' commas.
                    Dim estimator As String = inNodeSet.ChildNodes.Item(I).InnerText
                    estimator = estimator.Substring(estimator.IndexOf("(") + 1, estimator.IndexOf(")") - estimator.IndexOf("(") - 1)
                    Dim estimatorData() As String = estimator.Split(",".ToCharArray)
                    For j = 0 To estimatorData.Length - 1
                        ' Keyed by this function object, which AssignFnsToSoilProperties later
                        ' stores as a soil's HydKFn, so the material loop finds the value through
                        ' that same object.
                        If estimatorData(j).Contains("HydKSat") Then 'Get the HydKsat from estimator data, and add to the current Fn data
                            ' Takes everything after the first "=", so "HydKSat=0.001" keeps 0.001 for this function.
                            HydKSat(targetSoilFn) = CDbl(estimatorData(j).Substring(estimatorData(j).IndexOf("=") + 1, estimatorData(j).Length - estimatorData(j).IndexOf("=") - 1))
                        End If
                        If estimatorData(j).Contains("EstMethod") Then
                            ' Takes the text after the first "=", up to any second "=", so
                            ' "EstMethod=Fit" gives "Fit".
                            targetSoilFn.EstMethod = estimatorData(j).Split("=".ToCharArray)(1)
                        End If
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' ByRef lets the new list be stored in the field passed in; when no node matches, the field is
    ''' left untouched.
    ''' </summary>
    Private Sub xmlFNsToGSISoilFNs(ByVal keyPath As String, ByRef soilFnList As List(Of GSISoilFn))
        Try
            Dim soilFns As XmlNodeList = xDoc.SelectNodes(keyPath)
            ' With no matching nodes the list is not created, and GetFnIndex treats the resulting
            ' Nothing as "no function".
            If soilFns.Count = 0 Then
                Exit Sub
            End If
            soilFnList = New List(Of GSISoilFn)()
            ' Functions keep document order, so an index returned by GetFnIndex points to the same
            ' function in this list.
            For K = 0 To soilFns.Count - 1
                Dim kFn As New GSISoilFn()
                xmlSetToGSISoilFn(soilFns.Item(K), kFn)
                soilFnList.Add(kFn)
            Next
        Catch ex As Exception
            ' An error in any function drops the rest of this list only; the other function types
            ' are still read.
            MessageBox.Show(ex.ToString, "Extract soil Fns Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub GetMVList()
    End Sub

    Private Function GetGSISoilColor(ByVal RGB As String) As Integer()
        ' "RGB=(10,20,30)" loses its prefix, then its brackets, giving "10,20,30" and the array
        ' {10, 20, 30}.
        RGB = RGB.Replace("RGB=", "")
        RGB = RGB.TrimStart("(")
        RGB = RGB.TrimEnd(")")
        Dim sColors() As String = RGB.Split(",".ToCharArray)
        ' The text must have at least three numeric parts; otherwise indexing or CInt throws into
        ' the material loop's Catch.
        Dim returnColor As Integer() = {CInt(sColors(0)), CInt(sColors(1)), CInt(sColors(2))}
        GetGSISoilColor = returnColor
    End Function

    ''' <summary>
    ''' Links the material to the functions read by ExtractSoilsFnsInfo. The Hydraulic, Air and
    ''' Thermal elements name their functions by ID in *FnNum attributes; the soil keeps the
    ''' function's index in its list, or -1 when no function has that ID.
    ''' </summary>
    Private Sub AssignFnsToSoilProperties(ByVal MaterialNode As XmlNode, ByRef targetSoil As GSISoil)
        ' The key joins element and attribute names, so "Hydraulic/KFnNum" and "Air/KFnNum" stay
        ' apart even though the attribute name is the same.
        For Each [property] As XmlNode In MaterialNode.ChildNodes
            ' Text and comment nodes have no attribute collection, so they are skipped before the
            ' inner loop.
            If [property].Attributes Is Nothing Then Continue For
            For Each param As XmlAttribute In [property].Attributes
                Select Case [property].Name & "/" & param.Name
                    Case "Hydraulic/KFnNum"
                        ' The index is always stored, -1 included, but the function object is set
                        ' only when a match exists.
                        targetSoil.Hydraulic(0) = GetFnIndex(HydKFnLayerInfo, param.Value)
                        If targetSoil.Hydraulic(0) > -1 Then targetSoil.HydKFn = HydKFnLayerInfo(targetSoil.Hydraulic(0))
                    Case "Hydraulic/VolWCFnNum"
                        targetSoil.Hydraulic(1) = GetFnIndex(HydVolWCFnLayerInfo, param.Value)
                        If targetSoil.Hydraulic(1) > -1 Then targetSoil.HydVolWCFn = HydVolWCFnLayerInfo(targetSoil.Hydraulic(1))
                    Case "Air/KFnNum"
                        targetSoil.Air = GetFnIndex(AirKFnLayerInfo, param.Value)
                        If targetSoil.Air > -1 Then targetSoil.AirKFn = AirKFnLayerInfo(targetSoil.Air)
                    Case "Thermal/KFnNum"
                        ' For the first three thermal functions only the list index is kept, not
                        ' the function object.
                        targetSoil.Thermal(0) = GetFnIndex(ThermalKFnLayerInfo, param.Value)
                    Case "Thermal/UnfrozenWCFnNum"
                        targetSoil.Thermal(1) = GetFnIndex(ThermalUnfrWCFNLayerInfo, param.Value)
                    Case "Thermal/VolSpecHeatFnNum"
                        targetSoil.Thermal(2) = GetFnIndex(ThermalVolSpecHeatFnLayerInfo, param.Value)
                    Case "Thermal/KFnTempNum"
                        targetSoil.KFnTempNum = GetFnIndex(ThermalKFnTempLayerInfo, param.Value)
                        If targetSoil.KFnTempNum > -1 Then targetSoil.KFnTemp = ThermalKFnTempLayerInfo(targetSoil.KFnTempNum)
                End Select
            Next
        Next
    End Sub

    Private Function GetFnIndex(ByVal soilFnList As List(Of GSISoilFn), ByVal fnNum As String) As Integer
        ' A missing list or a value that fails ValidateNumber gives -1 before CInt is tried.
        If soilFnList Is Nothing OrElse Not Validator.ValidateNumber(fnNum) Then Return -1
        ' FindIndex returns the first function whose ID matches, or -1 when none does; with
        ' duplicate IDs the earlier one wins.
        Return soilFnList.FindIndex(Function(fn) fn.ID = CInt(fnNum))
    End Function

    Public Function IsUnitMetric() As Boolean
        ' The FileInfo element and its FileVersion attribute must exist; nothing here guards
        ' against either being missing.
        Dim fileVerNode As XmlNode = xDoc.SelectSingleNode(FileVersionPath)
        ' Only the part before the first dot is used, so "9.1.2" gives 9 and "8.15" gives 8.
        Dim fileVersion = fileVerNode.Attributes("FileVersion").Value.Split(New String() {"."}, StringSplitOptions.RemoveEmptyEntries)
        If CInt(fileVersion(0)) >= 9 Then
            Dim unitsInfoNode As XmlNode = xDoc.SelectSingleNode(UnitsInfoPath)
            ' From major version 9 on, a missing units element, a missing or empty UnitSystem and
            ' any value not starting with "I" all count as metric.
            If unitsInfoNode Is Nothing Then Return True
            For I = 0 To unitsInfoNode.Attributes.Count - 1
                If unitsInfoNode.Attributes.Item(I).Name = "UnitSystem" Then
                    If unitsInfoNode.Attributes.Item(I).Value <> "" Then
                        ' Only the first letter is checked, without regard to case, so "Imperial"
                        ' and "imp" both give False.
                        If unitsInfoNode.Attributes.Item(I).Value.ToUpper.StartsWith("I") Then
                            Return False
                        Else
                            Return True
                        End If
                    End If
                    ' Once UnitSystem has been found, its empty value ends the search and falls
                    ' through to True.
                    Exit For
                End If
            Next
            Return True
        Else
            Dim unitsInfoNode As XmlNode = xDoc.SelectSingleNode(UnitsInfoPath)
            ' Before version 9, metric needs a Units attribute equal to "M" in any case; a missing
            ' node, a missing attribute or an empty value all give False.
            If unitsInfoNode Is Nothing Then Return False
            For I = 0 To unitsInfoNode.Attributes.Count - 1
                If unitsInfoNode.Attributes.Item(I).Name = "Units" Then
                    If unitsInfoNode.Attributes.Item(I).Value <> "" Then
                        If unitsInfoNode.Attributes.Item(I).Value.ToUpper = "M" Then
                            Return True
                        Else
                            Return False
                        End If
                    End If
                    Exit For
                End If
            Next
            Return False
        End If
    End Function

    Public Function IsTimeUnitMatch(nTimeUnit As String) As Boolean
        Dim unitsInfoNode As XmlNode = xDoc.SelectSingleNode(UnitsInfoPath)
        Dim timeUnit As String
        ' A document without the units element never matches.
        If unitsInfoNode Is Nothing Then Return False
        For I = 0 To unitsInfoNode.Attributes.Count - 1
            If unitsInfoNode.Attributes.Item(I).Name = "TimeUnits" Then
                If unitsInfoNode.Attributes.Item(I).Value <> "" Then
                    timeUnit = unitsInfoNode.Attributes.Item(I).Value
                    ' Singular and plural names in any case map to the codes "s", "min", "hr",
                    ' "day" and "yr"; the code passed in must match exactly, so "Days" with "day"
                    ' is True and "Days" with "hr" is False.
                    If (timeUnit.ToUpper = "SECONDS" OrElse timeUnit.ToUpper = "SECOND") Then
                        If nTimeUnit = "s" Then
                            Return True
                        End If
                    End If
                    If (timeUnit.ToUpper = "MINUTES" OrElse timeUnit.ToUpper = "MINUTE") Then
                        If nTimeUnit = "min" Then
                            Return True
                        End If
                    End If
                    If (timeUnit.ToUpper = "HOURS" OrElse timeUnit.ToUpper = "HOUR") Then
                        If nTimeUnit = "hr" Then
                            Return True
                        End If
                    End If
                    If (timeUnit.ToUpper = "DAYS" OrElse timeUnit.ToUpper = "DAY") Then
                        If nTimeUnit = "day" Then
                            Return True
                        End If
                    End If
                    If (timeUnit.ToUpper = "YEARS" OrElse timeUnit.ToUpper = "YEAR") Then
                        If nTimeUnit = "yr" Then
                            Return True
                        End If
                    End If
                    ' A recognised unit with a different code, or an unrecognised unit name, gives
                    ' False.
                    Return False
                End If
                ' An empty TimeUnits value ends the search and counts as a match.
                Exit For
            End If
        Next
        ' Also reached when no TimeUnits attribute exists, so a file that gives no time unit is
        ' treated as matching any code.
        Return True
    End Function

    Private Sub ExtrThermalNodeAttribs(ByVal inProperty As XmlNode)
        For Each child As XmlAttribute In inProperty.Attributes

            ' Values that fail ValidateNonNegativeNumber are skipped, leaving the soil's earlier
            ' value for that property.
            If Not Validator.ValidateNonNegativeNumber(child.Value) Then
                Continue For
            End If
            Select Case child.Name
                Case "KUnfrozen"
                    currentGSISoil.KUnfrozen = CDbl(child.Value)
                Case "KFrozen"
                    currentGSISoil.KFrozen = CDbl(child.Value)
                Case "UnfrozenSpecHeat"
                    currentGSISoil.UnfrozenSpecHeat = CDbl(child.Value)
                Case "FrozenSpecHeat"
                    currentGSISoil.FrozenSpecHeat = CDbl(child.Value)
            End Select
        Next
    End Sub

End Class
End Namespace
