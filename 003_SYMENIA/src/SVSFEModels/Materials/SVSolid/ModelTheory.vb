' Maps the MODEL_THEORY soil model types to display names and category labels and back. It also
' sorts them into groups (thaw strain, compression, elasto-plastic, needing the seepage solver,
' usable as keywords) and answers which types a project's applied soils use or may choose. Every
' member is Shared and stateless, and the project-level queries read the applied soils from the
' SYMENIAFrontEndModelSource on each call, so results follow its current state. The keyword lists
' chain Enum.GetValues, IsAvailableForKeyword, MaterialModelPresent and GetModelName or
' GetModelCategory. Unknown values in the lookups raise a modal error box rather than an
' exception.
Imports SYMENIA.SVSFEModels.Materials.SVFlux

Namespace SVSFEModels.Materials.SVSolid
<Serializable()>
Public Class ModelTheory

    ''' <summary>
    ''' Gives the display text for a model type. GetModelTheoryIndex holds the reverse table, so a
    ''' label changed here must be changed there too or the lookup back will fail.
    ''' </summary>
    Public Shared Function GetModelName(theID As MODEL_THEORY) As String
        Select Case theID
            Case MODEL_THEORY.NONE
                Return "None"
            Case MODEL_THEORY.LINEAR_ELASTIC
                Return "Linear Elastic"
            Case MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC
                Return "Anisotropic Linear Elastic"
            Case MODEL_THEORY.NON_LINEAR_ELASTIC
                Return "Two Slope Function Fit"
            Case MODEL_THEORY.HYPERBOLIC
                Return "Duncan-Chang Hyperbolic"
            Case MODEL_THEORY.DRUCKER_PRAGER
                Return "Drucker Prager"
            Case MODEL_THEORY.MOHR_COULOMB
                Return "Mohr Coulomb"
            Case MODEL_THEORY.VON_MISES
                Return "von Mises"
            Case MODEL_THEORY.POWER_FUNCTION
                Return "Power Function Fit"
            Case MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION
                Return "Thaw Strain Power Function Fit"
            Case MODEL_THEORY.LOG_FUNCTION
                Return "Logarithmic Function Fit"
            Case MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION
                Return "Thaw Strain Logarithmic Function Fit"
            Case MODEL_THEORY.WEIBULLFUNCTION
                Return "Weibull Function Fit"
            Case MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
                Return "Thaw Strain Weibull Function Fit"
            Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                Return "Extended Power Function Fit"
            Case MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                Return "Thaw Strain Extended Power Function Fit"
            Case MODEL_THEORY.NE_GITIRANA
                Return "Gitirana 3"
            Case MODEL_THEORY.NE_VU
                Return "Vu UNSAT-6"
            Case MODEL_THEORY.SIMPLECONSOLIDATION
                Return "Simple Consolidation"
            Case MODEL_THEORY.CAM_CLAY
                Return "Cam-Clay"
            Case MODEL_THEORY.Modified_CAM_CLAY
                Return "Modified Cam-Clay"
            Case MODEL_THEORY.Generalized_Hoek_Brown
                Return "Generalized Hoek Brown"
            Case MODEL_THEORY.Hoek_Brown
                Return "Hoek Brown"
            Case MODEL_THEORY.SolverResults_VoidRatiovsStress
                Return "Solver Results - Void Ratio"
            Case MODEL_THEORY.PELTATRA
                Return "Peltatra Fit"
            Case MODEL_THEORY.COMPRESSION
                Return "Compression Data"
            ' Shares its label with COMPRESSION, so GetModelTheoryIndex turns this name back into
            ' COMPRESSION.
            Case MODEL_THEORY.COMPRESSIONTHAWSTRAINDATA
                Return "Compression Data"
            Case MODEL_THEORY.ReboundData
                Return "Rebound Data"
            ' Any value not listed, such as an integer cast outside the enum, shows a blocking
            ' error box and returns an empty string. Callers get no exception, and passing that
            ' empty string to GetModelTheoryIndex raises a second box and yields NONE.
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetModelName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives the coarse group label used for the category keywords. This table is separate from
    ''' IsElastoPlaticMaterial: Hoek_Brown, PELTATRA and the thaw strain fits are labelled
    ''' Elasto-Plastic here but return False there, so the two cannot be used interchangeably.
    ''' </summary>
    Public Shared Function GetModelCategory(theModelTypeID As MODEL_THEORY) As String
        Select Case theModelTypeID
            Case MODEL_THEORY.NONE
                Return "Unassigned"
            Case MODEL_THEORY.LINEAR_ELASTIC
                Return "Elastic"
            Case MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC
                Return "Elastic"
            Case MODEL_THEORY.NON_LINEAR_ELASTIC
                Return "Elasto-Plastic"
            Case MODEL_THEORY.HYPERBOLIC
                Return "Non-Linear Elastic"
            Case MODEL_THEORY.DRUCKER_PRAGER
                Return "Elasto-Plastic"
            Case MODEL_THEORY.MOHR_COULOMB
                Return "Elasto-Plastic"
            Case MODEL_THEORY.VON_MISES
                Return "Elasto-Plastic"
            Case MODEL_THEORY.POWER_FUNCTION
                Return "Non-Linear Elastic"
            Case MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION
                Return "Elasto-Plastic"
            Case MODEL_THEORY.LOG_FUNCTION
                Return "Non-Linear Elastic"
            Case MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION
                Return "Elasto-Plastic"
            Case MODEL_THEORY.WEIBULLFUNCTION
                Return "Non-Linear Elastic"
            Case MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
                Return "Elasto-Plastic"
            Case MODEL_THEORY.EXTENDEDPOWERFUNCTION
                Return "Non-Linear Elastic"
            Case MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                Return "Elasto-Plastic"
            Case MODEL_THEORY.NE_GITIRANA
                Return "Consolidation"
            Case MODEL_THEORY.NE_VU
                Return "Consolidation"
            Case MODEL_THEORY.SIMPLECONSOLIDATION
                Return "Consolidation"
            Case MODEL_THEORY.CAM_CLAY
                Return "Elasto-Plastic"
            Case MODEL_THEORY.Modified_CAM_CLAY
                Return "Elasto-Plastic"
            Case MODEL_THEORY.Generalized_Hoek_Brown
                Return "Elasto-Plastic"
            Case MODEL_THEORY.Hoek_Brown
                Return "Elasto-Plastic"
            Case MODEL_THEORY.SolverResults_VoidRatiovsStress
                Return "Elasto-Plastic"
            Case MODEL_THEORY.PELTATRA
                Return "Elasto-Plastic"
            ' COMPRESSION shares the Unassigned label with NONE.
            Case MODEL_THEORY.COMPRESSION
                Return "Unassigned"
            Case MODEL_THEORY.COMPRESSIONTHAWSTRAINDATA
                Return "Elasto-Plastic"
            Case MODEL_THEORY.ReboundData
                Return "Elasto-Plastic"
            ' Unlisted values show an error box and return an empty string, as in GetModelName.
            Case Else
                MessageBox.Show("WrongModelTypeID", "GetModelCategory", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Only the four thaw strain function fits count; COMPRESSIONTHAWSTRAINDATA and every other
    ''' type return False.
    ''' </summary>
    Public Shared Function ModelContainsThawStrain(modelTheory As MODEL_THEORY) As Boolean

        If modelTheory = MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION OrElse
            modelTheory = MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION OrElse
            modelTheory = MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION OrElse
            modelTheory = MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds the distinct display names of keyword-eligible types used by at least one applied
    ''' soil. Enum.GetValues yields values sorted by numeric value, so the array follows the enum's
    ''' numbering, not the order soils were added. Each type triggers a full scan of the applied
    ''' soils in MaterialModelPresent, so work grows as types times soils. With no applied soils the
    ''' result is an empty array.
    ''' </summary>
    Public Shared Function MaterialModelKeywordsPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As String()
        Dim aList As New List(Of String)
        For Each aModelTheory As MODEL_THEORY In [Enum].GetValues(GetType(MODEL_THEORY))
            If IsAvailableForKeyword(aModelTheory) = True Then
                If MaterialModelPresent(svDataSource, aModelTheory) = True Then
                    ' Guards against two types sharing one label; none of the types
                    ' IsAvailableForKeyword accepts share a label in GetModelName.
                    If Not aList.Contains(GetModelName(aModelTheory)) Then
                        aList.Add(GetModelName(aModelTheory))
                    End If
                End If
            Else
                Continue For
            End If
        Next
        Return aList.ToArray
    End Function

    ''' <summary>
    ''' Same walk as MaterialModelKeywordsPresent but collects category labels. Many types map to
    ''' one label, so the Contains check is what keeps each label once: soils using MOHR_COULOMB and
    ''' CAM_CLAY both give Elasto-Plastic, and the result holds it a single time.
    ''' </summary>
    Public Shared Function MaterialCategoryKeywordsPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As String()
        Dim aList As New List(Of String)
        For Each aModelTheory As MODEL_THEORY In [Enum].GetValues(GetType(MODEL_THEORY))
            If IsAvailableForKeyword(aModelTheory) = True Then
                If MaterialModelPresent(svDataSource, aModelTheory) = True Then
                    If Not aList.Contains(GetModelCategory(aModelTheory)) Then
                        aList.Add(GetModelCategory(aModelTheory))
                    End If

                End If
            Else
                Continue For
            End If
        Next
        Return aList.ToArray
    End Function

    ''' <summary>
    ''' True for the types that GetModelName labels as function fits, consolidation or solver
    ''' results and that need the seepage solver; the thaw strain fits return False.
    ''' </summary>
    Public Shared Function ModelTheoryRequiresSVFlux(intMTheory As MODEL_THEORY) As Boolean
        Select Case intMTheory
            Case MODEL_THEORY.NE_GITIRANA, MODEL_THEORY.NE_VU,
                 MODEL_THEORY.SIMPLECONSOLIDATION, MODEL_THEORY.SolverResults_VoidRatiovsStress,
                 MODEL_THEORY.POWER_FUNCTION, MODEL_THEORY.LOG_FUNCTION,
                 MODEL_THEORY.WEIBULLFUNCTION, MODEL_THEORY.EXTENDEDPOWERFUNCTION
                ' PELTATRA, COMPRESSION, COMPRESSIONTHAWSTRAINDATA and ReboundData count as
                ' compression types in IsCompressionMaterial but still return False here.
                Return True

            Case Else
                Return False
        End Select
    End Function

    Public Shared Function IsCompressionMaterial(intMTheory As MODEL_THEORY) As Boolean
        ' Assigning the function name sets the result returned when no Case matches and control
        ' falls out of End Select.
        IsCompressionMaterial = False
        Select Case intMTheory
            ' A superset of the True cases in ModelTheoryRequiresSVFlux, adding Peltatra,
            ' compression, rebound and the four thaw strain fits.
            Case MODEL_THEORY.SIMPLECONSOLIDATION, MODEL_THEORY.NE_GITIRANA, MODEL_THEORY.NE_VU,
                 MODEL_THEORY.SolverResults_VoidRatiovsStress, MODEL_THEORY.PELTATRA, MODEL_THEORY.COMPRESSION,
                 MODEL_THEORY.COMPRESSIONTHAWSTRAINDATA, MODEL_THEORY.ReboundData,
                 MODEL_THEORY.POWER_FUNCTION, MODEL_THEORY.LOG_FUNCTION, MODEL_THEORY.WEIBULLFUNCTION, MODEL_THEORY.EXTENDEDPOWERFUNCTION,
                 MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION, MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION, MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION, MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
                Return True
        End Select
    End Function

    Public Shared Function IsElastoPlaticMaterial(intMTheory As MODEL_THEORY) As Boolean
        ' Same default-False pattern as IsCompressionMaterial.
        IsElastoPlaticMaterial = False
        Select Case intMTheory
            ' Five plasticity types only; Hoek_Brown and Generalized_Hoek_Brown are not in this
            ' set, so ElastoPlasticMaterialModelPresent ignores soils using them.
            Case MODEL_THEORY.VON_MISES, MODEL_THEORY.DRUCKER_PRAGER, MODEL_THEORY.MOHR_COULOMB,
                 MODEL_THEORY.CAM_CLAY, MODEL_THEORY.Modified_CAM_CLAY
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Picks the model type a soil starts with. Without SVFlux the answer is always LINEAR_ELASTIC.
    ''' With SVFlux, a soil whose seepage material type is UNSATURATED or UNSAT_CONSOLIDATION gets
    ''' NE_GITIRANA, and any other soil, or a call with aMaterial omitted, gets POWER_FUNCTION.
    ''' aMaterial.SoilSettings_SVFlux is read only when SVFlux is present and a material was passed.
    ''' </summary>
    Public Shared Function DefaultSoilModelType(svDataSource As SYMENIAFrontEndModelSource, Optional ByVal aMaterial As OneSoil = Nothing) As MODEL_THEORY
        If svDataSource.HasSVFlux Then
            If Not IsNothing(aMaterial) Then
                If aMaterial.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSATURATED OrElse
                aMaterial.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then
                    Return MODEL_THEORY.NE_GITIRANA
                End If
            End If
            Return MODEL_THEORY.POWER_FUNCTION
        Else
            Return MODEL_THEORY.LINEAR_ELASTIC
        End If
    End Function

    ''' <summary>
    ''' Returns True as soon as any applied soil uses a type other than LINEAR_ELASTIC. The loop
    ''' covers every enum value, NONE and ANISOTROPIC_LINEAR_ELASTIC included, so a soil still set
    ''' to NONE also makes this True. Each value rescans the applied soils; with none applied the
    ''' answer is False.
    ''' </summary>
    Public Shared Function ModelContainsNONLEMaterials(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim allModelTheoriesFromEnum As Array = [Enum].GetValues(GetType(MODEL_THEORY))
        For Each aModelTheory As MODEL_THEORY In allModelTheoriesFromEnum
            If aModelTheory = MODEL_THEORY.LINEAR_ELASTIC Then
                Continue For
            End If
            If MaterialModelPresent(svDataSource, aModelTheory) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Lists the types offered for selection, in insertion order. General consolidation projects
    ''' get linear elastic and the four non-thaw function fits. Other projects always get
    ''' LINEAR_ELASTIC, ANISOTROPIC_LINEAR_ELASTIC, HYPERBOLIC and MOHR_COULOMB, plus six more
    ''' without SSR: 10 entries without SSR, 4 with it. Unsaturated consolidation with developer
    ''' authorization appends three types, e.g. 10 + 3 = 13 for a non-consolidation project without
    ''' SSR.
    ''' </summary>
    Public Shared Function MaterialTypesAvailable(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of MODEL_THEORY)
        Dim materialTypesToReturn As New List(Of MODEL_THEORY)
        If svDataSource.HasGeneralConsolidation Then
            materialTypesToReturn.Add(MODEL_THEORY.LINEAR_ELASTIC)
            materialTypesToReturn.Add(MODEL_THEORY.POWER_FUNCTION)
            materialTypesToReturn.Add(MODEL_THEORY.LOG_FUNCTION)
            materialTypesToReturn.Add(MODEL_THEORY.WEIBULLFUNCTION)
            materialTypesToReturn.Add(MODEL_THEORY.EXTENDEDPOWERFUNCTION)
        Else
            materialTypesToReturn.Add(MODEL_THEORY.LINEAR_ELASTIC)
            materialTypesToReturn.Add(MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC)
            materialTypesToReturn.Add(MODEL_THEORY.HYPERBOLIC)
            ' HasSSR gates von Mises and Drucker-Prager here and the Cam-Clay and Hoek-Brown types
            ' below; Mohr Coulomb sits between the two checks so it stays in the list when SSR is
            ' present.
            If svDataSource.HasSSR() = False Then
                materialTypesToReturn.Add(MODEL_THEORY.VON_MISES)
                materialTypesToReturn.Add(MODEL_THEORY.DRUCKER_PRAGER)
            End If
            materialTypesToReturn.Add(MODEL_THEORY.MOHR_COULOMB)
            If svDataSource.HasSSR() = False Then
                materialTypesToReturn.Add(MODEL_THEORY.CAM_CLAY)
                materialTypesToReturn.Add(MODEL_THEORY.Modified_CAM_CLAY)
                materialTypesToReturn.Add(MODEL_THEORY.Hoek_Brown)
                materialTypesToReturn.Add(MODEL_THEORY.Generalized_Hoek_Brown)
            End If
        End If
        If svDataSource.HasUnsaturatedConsolidation Then
            ' Both conditions must hold; a project with unsaturated consolidation but no developer
            ' authorization gets none of these three.
            If SYMENIAAuthorization.LicenseManager.IsDeveloperAuthorized = True Then
                materialTypesToReturn.Add(MODEL_THEORY.SIMPLECONSOLIDATION)
                materialTypesToReturn.Add(MODEL_THEORY.NE_GITIRANA)
                materialTypesToReturn.Add(MODEL_THEORY.NE_VU)
            End If
        End If

        Return materialTypesToReturn
    End Function

    ''' <summary>
    ''' Linear scan of the soils from GetModelAppliedMaterials, stopping at the first match; an
    ''' empty list gives False. Callers that loop over every enum value repeat this scan once per
    ''' value.
    ''' </summary>
    Public Shared Function MaterialModelPresent(ByVal svDataSource As SYMENIAFrontEndModelSource, theModelTheory As MODEL_THEORY) As Boolean
        Dim allAPPLIEDSoils As IList(Of OneSoil) = svDataSource.GetModelAppliedMaterials()
        For Each anAppliedSoil As OneSoil In allAPPLIEDSoils
            If anAppliedSoil.SoilModelType = theModelTheory Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Same scan as MaterialModelPresent but tests each soil with IsElastoPlaticMaterial, so it
    ''' looks for that method's five types rather than the Elasto-Plastic category label.
    ''' </summary>
    Public Shared Function ElastoPlasticMaterialModelPresent(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
        Dim allAPPLIEDSoils As IList(Of OneSoil) = svDataSource.GetModelAppliedMaterials()
        For Each anAppliedSoil As OneSoil In allAPPLIEDSoils
            If IsElastoPlaticMaterial(anAppliedSoil.SoilModelType) Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Thaw strain, function fit, Peltatra, compression and rebound types return False and so never
    ''' show up in the keyword lists.
    ''' </summary>
    Public Shared Function IsAvailableForKeyword(intMTheory As MODEL_THEORY) As Boolean
        Select Case intMTheory
            Case MODEL_THEORY.LINEAR_ELASTIC, MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC,
                 MODEL_THEORY.HYPERBOLIC, MODEL_THEORY.VON_MISES,
                 MODEL_THEORY.DRUCKER_PRAGER, MODEL_THEORY.MOHR_COULOMB,
                 MODEL_THEORY.CAM_CLAY, MODEL_THEORY.Modified_CAM_CLAY,
                 MODEL_THEORY.Generalized_Hoek_Brown, MODEL_THEORY.Hoek_Brown,
                 MODEL_THEORY.SIMPLECONSOLIDATION, MODEL_THEORY.NE_GITIRANA,
                 MODEL_THEORY.NE_VU, MODEL_THEORY.SolverResults_VoidRatiovsStress

                Return True
            ' NONE and NON_LINEAR_ELASTIC also land here and so never appear in the keyword lists.
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Reverses GetModelName. The shared Compression Data label resolves to COMPRESSION, so
    ''' COMPRESSIONTHAWSTRAINDATA does not survive a round trip through its name.
    ''' </summary>
    Public Shared Function GetModelTheoryIndex(theModelName As String) As MODEL_THEORY
        Select Case theModelName
            Case "None"
                Return MODEL_THEORY.NONE
            Case "Linear Elastic"
                Return MODEL_THEORY.LINEAR_ELASTIC
            Case "Anisotropic Linear Elastic"
                Return MODEL_THEORY.ANISOTROPIC_LINEAR_ELASTIC
            Case "Two Slope Function Fit"
                Return MODEL_THEORY.NON_LINEAR_ELASTIC
            Case "Duncan-Chang Hyperbolic"
                Return MODEL_THEORY.HYPERBOLIC
            Case "Drucker Prager"
                Return MODEL_THEORY.DRUCKER_PRAGER
            Case "Mohr Coulomb"
                Return MODEL_THEORY.MOHR_COULOMB
            Case "von Mises"
                Return MODEL_THEORY.VON_MISES
            Case "Power Function Fit"
                Return MODEL_THEORY.POWER_FUNCTION
            Case "Thaw Strain Power Function Fit"
                Return MODEL_THEORY.POWER_THAWSTRAIN_FUNCTION
            Case "Logarithmic Function Fit"
                Return MODEL_THEORY.LOG_FUNCTION
            Case "Thaw Strain Logarithmic Function Fit"
                Return MODEL_THEORY.LOG_THAWSTRAIN_FUNCTION
            Case "Weibull Function Fit"
                Return MODEL_THEORY.WEIBULLFUNCTION
            Case "Thaw Strain Weibull Function Fit"
                Return MODEL_THEORY.WEIBULL_THAWSTRAIN_FUNCTION
            Case "Extended Power Function Fit"
                Return MODEL_THEORY.EXTENDEDPOWERFUNCTION
            Case "Thaw Strain Extended Power Function Fit"
                Return MODEL_THEORY.EXTENDED_POWERTHAWSTRAIN_FUNCTION
            Case "Gitirana 3"
                Return MODEL_THEORY.NE_GITIRANA
            Case "Vu UNSAT-6"
                Return MODEL_THEORY.NE_VU
            Case "Simple Consolidation"
                Return MODEL_THEORY.SIMPLECONSOLIDATION
            Case "Cam-Clay"
                Return MODEL_THEORY.CAM_CLAY
            Case "Modified Cam-Clay"
                Return MODEL_THEORY.Modified_CAM_CLAY
            Case "Generalized Hoek Brown"
                Return MODEL_THEORY.Generalized_Hoek_Brown
            Case "Hoek Brown"
                Return MODEL_THEORY.Hoek_Brown
            Case "Solver Results - Void Ratio"
                Return MODEL_THEORY.SolverResults_VoidRatiovsStress
            Case "Peltatra Fit"
                Return MODEL_THEORY.PELTATRA
            Case "Compression Data"
                Return MODEL_THEORY.COMPRESSION
            Case "Rebound Data"
                Return MODEL_THEORY.ReboundData
            ' An unknown name shows a blocking error box and returns NONE, the same value the
            ' "None" label gives, so a failed lookup cannot be told from an intended NONE by the
            ' result alone.
            Case Else
                MessageBox.Show("Wrong Model Name", "GetModelTheoryIndex", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return MODEL_THEORY.NONE
        End Select
    End Function

End Class

End Namespace
