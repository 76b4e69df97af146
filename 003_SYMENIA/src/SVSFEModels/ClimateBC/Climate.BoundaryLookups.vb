' Shared helpers on the Climate class report which climate boundary condition datasets in
' GlobalModelSettings.CBCList are in use and which climate inputs they need. Almost every query
' depends on Get_SingleAppliedCBCcount, which walks the model geometry and counts boundary entries
' that reference one dataset index. The GetBCIndexFor methods filter datasets by type and
' evaporation method into index lists without duplicates, and the Is methods reduce the same tests
' to yes or no. Check_ClimateVariable decides whether an output variable applies to a dataset.
' Delete_AllCBC clears datasets and resets the dominant index, and
' GetAppliedCBCForAirTemperatureWithSnowCover sets that index.
Imports System.IO
Imports SYMENIA.Model
Imports SVBModel
Imports SYMENIA.SVSFEModels.ClimateBC.Climate.EBC_VARIABLE

Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate

#Region "Climate-CBC Check Common Function"
        ''' <summary>
        ''' Returns the indices of datasets that need net radiation input. Each dataset from
        ''' GetAppliedCBCListWithSVFluxEvapORSVHeat is tested alone. If the model has no SVFlux, or
        ''' the dataset leaves out evaporation, only a rigorous thermal balance dataset qualifies.
        ''' Otherwise a rigorous or Wilson approximation type also qualifies, and so does a dataset
        ''' using Wilson-Penman actual evaporation or Penman or Thornthwaite potential evaporation.
        ''' For example, an SVFlux dataset with evaporation and Thornthwaite is listed, but a Wilson
        ''' approximation dataset in an SVHeat-only model is not.
        ''' </summary>
        Public Shared Function GetBCIndexForNetRadiation(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Integer)
            Dim bcList As New List(Of Integer)
            Dim lstAppliedCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
            For Each aCBC As CBC In lstAppliedCBC
                If (Not svDataSource.HasSVFlux OrElse Not aCBC.IncludeEvap) Then
                    'Only SVHEAT
                    If aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                Else
                    If (aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse aCBC.CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION OrElse aCBC.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Penman OrElse aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman OrElse aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Thornthwaite) AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        'Applied to Rigorous and Wilson approach and Penman equation climate boundary conditions
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
            Return bcList
        End Function

        Public Shared Function GetBCIndexForWind(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Integer)
            Dim bcList As New List(Of Integer)
            ' Uses the same selection rule as net radiation, but starts from the datasets returned
            ' by GetAppliedCBCListIncludeEvapOrPrec, so datasets included only for precipitation
            ' also reach the test.
            Dim lstAppliedCBC As IList(Of CBC) = GetAppliedCBCListIncludeEvapOrPrec(svDataSource)
            For Each aCBC As CBC In lstAppliedCBC
                If (Not svDataSource.HasSVFlux OrElse Not aCBC.IncludeEvap) Then
                    'Only SVHEAT
                    If aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                Else
                    If (aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse aCBC.CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION OrElse aCBC.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Penman OrElse aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman OrElse aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Thornthwaite) AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        'Applied to Rigorous and Wilson approach and Penman equation climate boundary conditions
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
            ' The list is empty when no dataset passes the test. Callers get a list, never
            ' Nothing.
            Return bcList
        End Function

        Public Shared Function GetBCIndexForCrust(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Integer)
            Dim bcList As New List(Of Integer)
            ' Crust uses the same input list and rule as wind. A change to one of them does not
            ' carry over to the other.
            Dim lstAppliedCBC As IList(Of CBC) = GetAppliedCBCListIncludeEvapOrPrec(svDataSource)
            For Each aCBC As CBC In lstAppliedCBC
                If (Not svDataSource.HasSVFlux OrElse Not aCBC.IncludeEvap) Then
                    'Only SVHEAT
                    If aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                Else
                    If (aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse aCBC.CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION OrElse aCBC.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Penman OrElse aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman OrElse aCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Thornthwaite) AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        'Applied to Rigorous and Wilson approach and Penman equation climate boundary conditions
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
            Return bcList
        End Function

        ''' <summary>
        ''' The humidity rule differs from the radiation rule. Without SVFlux only rigorous thermal
        ''' balance qualifies. With SVFlux, including evaporation is enough on its own, whatever the
        ''' dataset type.
        ''' </summary>
        Public Shared Function GetBCIndexForAirHumidity(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Integer)
            Dim bcList As New List(Of Integer)
            Dim lstAppliedCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
            For Each aCBC As CBC In lstAppliedCBC
                If (Not svDataSource.HasSVFlux) Then
                    'Only SVHEAT
                    If aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                Else
                    If (aCBC.IncludeEvap OrElse aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE) AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                End If
            Next
            Return bcList
        End Function

        ''' <summary>
        ''' Only SVFlux models can produce entries. The result is empty for SVHeat-only models, even
        ''' though the dataset list is still fetched first.
        ''' </summary>
        Public Shared Function GetBCIndexForEvaprationPressure(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of Integer)
            Dim bcList As New List(Of Integer)
            Dim lstAppliedCBC As IList(Of CBC) = GetAppliedCBCListWithSVFluxEvapORSVHeat(svDataSource)
            If svDataSource.HasSVFlux Then
                For Each aCBC As CBC In lstAppliedCBC
                    ' Recounts SVFlux usage for each dataset, so a dataset that is not assigned to
                    ' any SVFlux boundary is dropped here even if the source list held it.
                    Dim cnt = Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False)
                    If aCBC.IncludeEvap AndAlso cnt > 0 AndAlso Not bcList.Contains(aCBC.CBCIndex) Then
                        bcList.Add(aCBC.CBCIndex)
                    End If
                Next
            End If
            Return bcList
        End Function
        ''' <summary>
        ''' True when at least one dataset has snow cover switched on and is referenced by a
        ''' boundary.
        ''' </summary>
        Public Shared Function IsSnowCoverBCApplied(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Return (GetAppliedCBCListForSnowCover(svDataSource).Count > 0)
        End Function
        ''' <summary>
        ''' Builds the list in CBCList order. It keeps datasets whose snow cover is applied and
        ''' whose combined SVFlux and SVHeat boundary count is above zero. The count for each
        ''' software is taken only when the model has that software.
        ''' </summary>
        Public Shared Function GetAppliedCBCListForSnowCover(ByVal svDataSource As SYMENIAFrontEndModelSource) As List(Of CBC)
            Dim chosenSnowCoverBCList As New List(Of CBC)
            Dim aCBC As CBC
            Dim count1 As Integer = 0
            Dim count2 As Integer = 0

            For i As Integer = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1

                aCBC = CType(svDataSource.GlobalModelSettings.CBCList.Item(i), CBC)
                If aCBC.SnowCover.IsApplied Then
                    If svDataSource.HasSVFlux Then
                        count1 = Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False)
                    End If
                    If svDataSource.HasSVHeat Then
                        count2 = Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, aCBC.CBCIndex, False)
                    End If
                    ' Example: a dataset used on two SVHeat boundaries and none in SVFlux gives 0
                    ' + 2 = 2, so it is kept.
                    If (count1 + count2) > 0 Then
                        chosenSnowCoverBCList.Add(aCBC)
                    End If
                End If
            Next
            Return chosenSnowCoverBCList
        End Function
        ''' <summary>
        ''' Picks the first snow-cover dataset, in list order, whose CheckAllAirTemperature flag is
        ''' set. It also records that dataset as GlobalModelSettings.CBCDominant, so this call
        ''' changes state as well as querying it.
        ''' </summary>
        Public Shared Function GetAppliedCBCForAirTemperatureWithSnowCover(ByVal svDataSource As SYMENIAFrontEndModelSource) As CBC
            Dim lstAppliedCBcList As IList(Of CBC) = GetAppliedCBCListForSnowCover(svDataSource)
            For Each aCBC As CBC In lstAppliedCBcList
                ' Every entry from GetAppliedCBCListForSnowCover has snow cover applied, so this
                ' test always passes. The choice therefore rests only on CheckAllAirTemperature.
                If aCBC.IncludeEvap OrElse aCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse aCBC.CBCType = CBC_DATA_TYPE.WILSON_APPROXIMATION OrElse aCBC.SnowCover.IsApplied Then
                    If aCBC.CheckAllAirTemperature Then
                        svDataSource.GlobalModelSettings.CBCDominant = aCBC.CBCIndex
                        Return aCBC
                    End If
                End If
            Next
            ' When no dataset matches, CBCDominant is left as it was and Nothing is returned, so
            ' callers must check for Nothing.
            Return Nothing
        End Function
        ''' <summary>
        ''' True when any dataset used on an SVHeat boundary has at least one climate series
        ''' interpolated by a method that Check_SmallTimeIncrementRecommendedforInterpolationMethod
        ''' flags. It returns False at once for models without SVHeat or without a dataset list.
        ''' </summary>
        Public Shared Function IsAppliedCBCListForSVHeatSmallIncrement(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim theSmallIncrementTimeUnit As Boolean = False
            Dim idata As Integer = 0
            Dim ltest As New List(Of Integer)
            Dim theCBC As CBC
            If Not svDataSource.HasSVHeat Then
                Return False
            Else
                If svDataSource.GlobalModelSettings.CBCList Is Nothing Then
                    Return False
                Else
                    For idata = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                        theCBC = svDataSource.GlobalModelSettings.CBCList(idata)
                        ' The flag is reset for each dataset, so a flagged series on one dataset
                        ' cannot mark a later dataset that is not applied.
                        theSmallIncrementTimeUnit = False
                        ' Air temperature (CTType) is checked for every dataset type.
                        If Check_SmallTimeIncrementRecommendedforInterpolationMethod(theCBC.CTType) Then
                            theSmallIncrementTimeUnit = True
                        End If

                        ' Relative humidity (RHAType) counts only for rigorous thermal balance
                        ' datasets. The leading Not test skips further checks once the flag is
                        ' set.
                        If (Not theSmallIncrementTimeUnit) AndAlso (theCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE) AndAlso (Check_SmallTimeIncrementRecommendedforInterpolationMethod(theCBC.RHAType)) Then theSmallIncrementTimeUnit = True

                        ' Wind counts for rigorous thermal balance and thermosyphon datasets.
                        If (Not theSmallIncrementTimeUnit) AndAlso (theCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE OrElse theCBC.CBCType = CBC_DATA_TYPE.THERMOSYPHON) AndAlso (Check_SmallTimeIncrementRecommendedforInterpolationMethod(theCBC.WindType)) Then theSmallIncrementTimeUnit = True

                        ' Net radiation counts only when a rigorous dataset uses the Qn_Index
                        ' radiation option, because only then does it read the QNType series.
                        If (Not theSmallIncrementTimeUnit) AndAlso (theCBC.CBCType = CBC_DATA_TYPE.RIGOROUS_THERMAL_BALANCE) AndAlso (theCBC.EBCPenman.Rad_Option = RAD_OPTIONS.Qn_Index) AndAlso (Check_SmallTimeIncrementRecommendedforInterpolationMethod(theCBC.QNType)) Then theSmallIncrementTimeUnit = True

                        ' The usage count runs only when a series was flagged, which avoids
                        ' walking the whole geometry for datasets that cannot make the result
                        ' True.
                        If (theSmallIncrementTimeUnit AndAlso Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource, theCBC.CBCIndex, False) > 0) Then
                            Return True
                        End If
                    Next
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Flags step, cubic spline and the three Lagrange quadratic variants. Any other
        ''' interpolation method returns False.
        ''' </summary>
        Public Shared Function Check_SmallTimeIncrementRecommendedforInterpolationMethod(ByVal theIM As INTERPOLATION_METHOD) As Boolean
            Select Case (theIM)
                Case INTERPOLATION_METHOD.STEP_FUNCTION, INTERPOLATION_METHOD.CUBIC_SPLINE_FUNCTION, INTERPOLATION_METHOD.LAGRANGE_QUADRADIC_ALL_POINTS, INTERPOLATION_METHOD.LAGRANGE_QUADRADIC_INCLUDING_NEXT_POINT, INTERPOLATION_METHOD.LAGRANGE_QUADRADIC_INCLUDING_PREVIOUS_POINT
                    Return True
                Case Else
                    Return False
            End Select
        End Function
        ''' <summary>
        ''' Stops at the first dataset that includes evaporation and is referenced by at least one
        ''' SVFlux boundary. It returns False for SVHeat-only models or when the dataset list is
        ''' Nothing.
        ''' </summary>
        Public Shared Function IsAppliedCBCListForEvaporation(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim idata As Integer
            Dim lastAppliedCBC As New List(Of Integer)
            Dim theCBC As CBC

            If svDataSource.HasSVFlux AndAlso svDataSource.GlobalModelSettings.CBCList IsNot Nothing Then
                For idata = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                    theCBC = svDataSource.GlobalModelSettings.CBCList(idata)
                    If theCBC.IncludeEvap Then
                        If Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, theCBC.CBCIndex, False) > 0 Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function
        ''' <summary>
        ''' Same early-exit search as the evaporation check, but keyed on IncludePrec. This version
        ''' reads CBCList without first testing it for Nothing.
        ''' </summary>
        Public Shared Function IsAppliedCBCListForPrecipitation(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            Dim idata As Integer
            Dim lastAppliedCBC As New List(Of Integer)
            Dim theCBC As CBC

            If svDataSource.HasSVFlux Then
                For idata = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                    theCBC = svDataSource.GlobalModelSettings.CBCList(idata)
                    If theCBC.IncludePrec Then
                        If Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, theCBC.CBCIndex, False) > 0 Then
                            Return True
                        End If
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Removes every dataset from CBCList and clears each index from the model's boundary
        ''' references through Remove_CBCIndex_Reference, then resets the dominant dataset to 0.
        ''' </summary>
        Public Shared Sub Delete_AllCBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource)
            Dim theCBC As CBC
            Dim cbcIndexList As New ArrayList
            Dim idata As Integer
            Dim cnt As Integer = 0
            ' The indices are copied out first because DeleteOneCBC shrinks CBCList. Looping over
            ' the live list while deleting would move entries under the loop counter.
            For idata = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                theCBC = svDataSource.GlobalModelSettings.CBCList(idata)
                cbcIndexList.Add(theCBC.CBCIndex)
                cnt = cnt + 1
            Next

            For idata = 0 To cnt - 1
                ' Each index is removed from the list before its references are cleared. The
                ' ArrayList holds boxed integers, hence the CInt.
                DeleteOneCBC(svDataSource.GlobalModelSettings.CBCList, CInt(cbcIndexList.Item(idata)))
                Remove_CBCIndex_Reference(softwareID, svDataSource, CInt(cbcIndexList.Item(idata)))
            Next
            svDataSource.GlobalModelSettings.CBCDominant = 0
        End Sub
        ''' <summary>
        ''' Removes only the first entry with the given index. Returning straight after RemoveAt
        ''' means the loop never reads past the shortened list. False means nothing was removed.
        ''' </summary>
        Public Shared Function DeleteOneCBC(ByVal theCBCList As ArrayList, ByVal cbcIndex As Integer) As Boolean
            For iCount As Integer = 0 To theCBCList.Count - 1
                If CType(theCBCList.Item(iCount), CBC).CBCIndex = cbcIndex Then
                    theCBCList.RemoveAt(iCount)
                    Return True
                End If
            Next
            Return False
        End Function
        ''' <summary>
        ''' Looks up a dataset by its index. It returns Nothing when softwareID is not among the
        ''' model's processes, even if the index exists.
        ''' </summary>
        Public Shared Function GetOneCBC(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal cbcIndex As Integer) As CBC
            Dim aCBC As CBC
            If svDataSource.ModelProcessDetailsList.Contains(softwareID) Then
                For idata As Integer = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                    aCBC = CType(svDataSource.GlobalModelSettings.CBCList.Item(idata), CBC)
                    If aCBC.CBCIndex = cbcIndex Then
                        Return aCBC
                    End If
                Next
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the dataset and its position in the list through the ByRef arguments. On a miss
        ''' both arguments are left unchanged and the result is False.
        ''' </summary>
        Public Shared Function GetOneCBC(ByVal theCBCList As ArrayList, ByVal CBCIndex As Integer, ByRef theIndex As Integer, ByRef theCBC As CBC) As Boolean
            Dim aCBC As CBC
            For iCount As Integer = 0 To theCBCList.Count - 1
                aCBC = theCBCList.Item(iCount)
                If aCBC.CBCIndex = CBCIndex Then
                    theCBC = aCBC
                    theIndex = iCount
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Searches only when theIndex comes in as -1. Any other value returns False without a
        ''' search. The first dataset in list order with SVFlux usage above zero is returned, with
        ''' its list position. The count is always taken for SVFlux, whatever software the caller is
        ''' checking.
        ''' </summary>
        Public Shared Function GetOneGlobalCBC(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal theCBCList As ArrayList, ByRef theIndex As Integer, ByRef theCBC As CBC) As Boolean
            Dim iCount As Integer
            Dim aCBC As CBC
            Dim cnt As Integer

            If (theIndex = -1) Then
                For iCount = 0 To theCBCList.Count - 1
                    aCBC = theCBCList.Item(iCount)
                    cnt = Get_SingleAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, aCBC.CBCIndex, False)
                    If (cnt > 0) Then
                        theCBC = aCBC
                        theIndex = iCount
                        Return True
                    End If
                Next
            End If
            Return False
        End Function


        ''' <summary>
        ''' Same lookup as the three-argument overload, but without reporting the list position.
        ''' </summary>
        Public Shared Function GetOneCBC(ByVal theCBCList As ArrayList, ByVal CBCIndex As Integer, ByRef theCBC As CBC) As Boolean
            Dim aCBC As CBC
            For iCount As Integer = 0 To theCBCList.Count - 1
                aCBC = theCBCList.Item(iCount)
                If aCBC.CBCIndex = CBCIndex Then
                    theCBC = aCBC
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Decides whether a climate output variable can be offered. Per-boundary variables first
        ''' map the boundary index to a dataset index, and an unmapped boundary gives False. Global
        ''' variables pass intCBCIndex unassigned, which in VB is 0, so Check_ClimateVariable falls
        ''' back to the first dataset in use. Any other variable type gives False.
        ''' </summary>
        Public Shared Function Add_ClimateVariable(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intBNIndex As Integer, ByVal aVar As EBC_VARIABLE) As Boolean
            Dim intCBCIndex As Integer
            If (aVar.Type = EBC_VARIABLE_TYPE.PER_BOUNARY) Then 'Check for certain boundaries
                If Not Get_CBCIndexFromBNIndex(softwareID, svDataSource, intBNIndex, intCBCIndex) Then
                    Return False
                Else
                    Return Check_ClimateVariable(softwareID, svDataSource, intCBCIndex, aVar)
                End If
            ElseIf (aVar.Type = EBC_VARIABLE_TYPE.GLOBAL) Then 'For Global and all Boundaries
                Return Check_ClimateVariable(softwareID, svDataSource, intCBCIndex, aVar)
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns False at once when the variable is not marked for the requested software. A
        ''' softwareID that is neither SVFlux nor SVHeat skips this filter.
        ''' </summary>
        Public Shared Function Check_ClimateVariable(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intCBCIndex As Integer, ByVal aVar As EBC_VARIABLE) As Boolean
            Dim theCBC As CBC = Nothing
            If (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) Then
                If (aVar.ForSVFlux = False) Then Return False
            ElseIf (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
                If (aVar.ForSVHeat = False) Then Return False
            End If
            'Check for certain boundaries
            Dim theGlobalCBCIndex As Integer = -1
            ' theGlobalCBCIndex starts at -1 so that GetOneGlobalCBC actually searches. An index
            ' of 0 selects the first dataset in use (on SVHeat when checking SVHeat, otherwise on
            ' SVFlux) rather than a dataset numbered 0.
            If intCBCIndex = 0 Then
                If (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) Then
                    For Each aCBC As CBC In svDataSource.GlobalModelSettings.CBCList
                        If Get_SingleAppliedCBCcount(softwareID, svDataSource, aCBC.CBCIndex, False) > 0 Then
                            theCBC = aCBC
                            Exit For
                        End If
                    Next
                Else
                    GetOneGlobalCBC(svDataSource, svDataSource.GlobalModelSettings.CBCList, theGlobalCBCIndex, theCBC)
                End If
            Else
                ' A nonzero index is looked up directly. The position written back into
                ' theGlobalCBCIndex is not read afterwards.
                GetOneCBC(svDataSource.GlobalModelSettings.CBCList, intCBCIndex, theGlobalCBCIndex, theCBC)
            End If
            ' No dataset found, for example an index of 0 with nothing applied, means the variable
            ' is not offered.
            If theCBC Is Nothing Then Return False
            ' The tests run in order and the first unmet requirement returns False. For example,
            ' an evaporation variable on a dataset without IncludeEvap fails here even if it is
            ' also a Penman variable.
            If aVar.FBC AndAlso (Not theCBC.IncludePrec) Then
                Return False
            ElseIf aVar.Evaporation AndAlso (Not theCBC.IncludeEvap) Then
                Return False
            ElseIf aVar.Evapotranspiration AndAlso (Not theCBC.IncludeET) Then
                Return False
            ElseIf aVar.Penman AndAlso (Not theCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman) Then
                Return False
            ElseIf aVar.Thornthwaite AndAlso (Not theCBC.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Thornthwaite) Then
                Return False
            ElseIf ((aVar.Variable = "Runoff" AndAlso Not theCBC.ApplyRunoff) Or (aVar.Variable = "Runoff Cumulative" AndAlso Not theCBC.ApplyRunoff)) Then
                Return False
            ElseIf aVar.SnowCoverIncluded AndAlso (Not theCBC.SnowCover.IsApplied) Then
                Return False
            ElseIf (Not svDataSource.TransientProblem AndAlso Not aVar.AreaIntegral) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Used only under the GP solver. It warns and returns True when SVFlux or SVHeat has more
        ''' than one distinct dataset in use. One dataset assigned to many boundaries counts once,
        ''' so it raises no warning.
        ''' </summary>
        Public Shared Function GetGlobalAppliedCBCcount_GTMoreThan1(ByVal svDataSource As SYMENIAFrontEndModelSource) As Boolean
            If svDataSource.CurrentSolver = GlobalSettings.SOLVER.GP Then
                If (svDataSource.HasSVFlux AndAlso (GetGlobalAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource) > 1)) OrElse (svDataSource.HasSVHeat AndAlso (GetGlobalAppliedCBCcount(GlobalSettings.SYMENIA_SOFTWARE.SVHEAT, svDataSource) > 1)) Then
                    MessageBox.Show(GlobalSettings.Language.Translate("TR_Only1ClimateDatasetCanBeAppliedNoteThatItCanBeAppliedToMulitpleBoundaries"), GlobalSettings.Language.Translate("TR_ClimateAnalysis"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Counts datasets, not boundaries. Each dataset adds at most 1, however many boundaries
        ''' reference it. A Nothing list gives 0.
        ''' </summary>
        Public Shared Function GetGlobalAppliedCBCcount(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource) As Integer
            Dim count As Integer = 0

            If (svDataSource.GlobalModelSettings.CBCList Is Nothing) Then
                Return 0
            End If

            ' Global Values
            Dim aCBC As CBC
            For i As Integer = 0 To svDataSource.GlobalModelSettings.CBCList.Count - 1
                aCBC = CType(svDataSource.GlobalModelSettings.CBCList(i), CBC)
                If (Get_SingleAppliedCBCcount(softwareID, svDataSource, aCBC.CBCIndex, False) > 0) Then
                    count = count + 1
                End If
            Next
            Return count
        End Function

        ''' <summary>
        ''' Tallies boundary entries that reference intCBCIndex for one software. A dataset used on
        ''' three vertices returns 3, and a point with two matching entries counts twice, so callers
        ''' mostly test only for a result above zero. When blnCheckDefaultPlots is True, each match
        ''' is also passed to Check_DefaultClimatePlots with objSYMENIAModel.
        ''' </summary>
        Public Shared Function Get_SingleAppliedCBCcount(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal intCBCIndex As Integer, Optional ByVal blnCheckDefaultPlots As Boolean = False, Optional ByVal objSYMENIAModel As SYMENIA.Model.LanroRenModel = Nothing) As Integer
            Dim count As Integer = 0   'For each EBC_variable in the Value
            Dim iMatrix As Integer
            Dim theSurfaceInfo As OneSurface = Nothing
            Dim iVal As Integer
            Dim p2 As Integer
            Dim i As Integer
            Dim tmpList As ArrayList
            Dim aRegion As OneRegion
            Dim aFeature As OneFeature
            Dim aPolygon As OneRegionPolygon
            Dim aPoint As OneRegionPoint

            p2 = 1

            ' In AXISMMETRIC and ONE_DIMENSION_H only the first nVertex / 2 polygon
            ' vertices are scanned. CInt rounds halves to even, so 8 vertices scan 0..3, 7 give
            ' 3.5 and also scan 0..3, and 5 give 2.5 and scan only 0..1.
            If ((svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC) OrElse (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_H)) Then p2 = 2
            ' Three-dimensional models repeat the scan once per surface. Other models make a
            ' single pass with iMatrix = 0 and theSurfaceInfo left as Nothing.
            If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                iVal = svDataSource.SurfaceInfoList.Count
            Else
                iVal = 1
            End If

            For iMatrix = 0 To iVal - 1
                If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) Then
                    theSurfaceInfo = svDataSource.SurfaceInfoList.Item(iMatrix)
                End If

                For iCount1 As Integer = 0 To svDataSource.RegionInfoList.Count - 1
                    aRegion = CType(svDataSource.RegionInfoList.Item(iCount1), OneRegion)

                    'Check point boundary conditions for area region
                    If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION) AndAlso Not Check_SurfaceAndRegionLimited(svDataSource, iMatrix, iCount1, True) Then
                        'Check Area boundary condition
                        For Each aBCType As GeneralDEF.BC_FLUX_HEAT_CHEM In svDataSource.GetSurfaceBC(softwareID, theSurfaceInfo.SurfaceID, iCount1)
                            ' Area boundaries, which exist only in 3D, match only on a direct BC
                            ' type of 14 with an assigned dataset index (not -1). The Cauchy
                            ' second-type entry is not consulted here, unlike the point checks
                            ' below.
                            If (Not aBCType Is Nothing) Then
                                If aBCType.BCType = 14 AndAlso aBCType.Index_CBC <> -1 Then
                                    If intCBCIndex = aBCType.Index_CBC Then
                                        count = count + 1
                                        'Only check it if it is called from the DefaultClimate Plots menu.
                                        'Otherwise it will check input based on symenia files before the symenia file is saved.
                                        If (blnCheckDefaultPlots = True) Then Check_DefaultClimatePlots(objSYMENIAModel, SurfaceBNIndex(iMatrix, iCount1))
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' Regions limited for this surface skip the polygon and circle point scans,
                    ' but the area check above runs under its own limit test.
                    If Check_SurfaceAndRegionLimited(svDataSource, iMatrix, iCount1, False) Then Continue For

                    'Check point boundary conditions for sub areas- polygons
                    For iCount = 0 To aRegion.PolygonList.Count - 1    'Check each polygon
                        aPolygon = CType(aRegion.PolygonList.Item(iCount), OneRegionPolygon)
                        ' Uses the halved vertex count described above, so only the first part of
                        ' each polygon's vertices is read in axisymmetric and horizontal
                        ' one-dimensional models.
                        For i = 0 To CInt(aPolygon.nVertex / p2) - 1
                            aPoint = aPolygon.pVertex(i)
                            For Each aBCType As GeneralDEF.BC_FLUX_HEAT_CHEM In svDataSource.GetPointBC(softwareID, aPoint.Key, iMatrix)
                                If (Not aBCType Is Nothing) Then
                                    'For heat, check boundary condition 2nd type and Cauchy's boundary condition 2nd type
                                    If aBCType.BCType = 14 OrElse aBCType.CauchyBC.SecondTypeBCs.BCType = 14 Then
                                        If aBCType.Index_CBC <> -1 AndAlso intCBCIndex = aBCType.Index_CBC Then
                                            count = count + 1
                                            'Only check it if it is called from the DefaultClimate Plots menu.
                                            'Otherwise it will check input based on symenia files before the symenia file is saved.
                                            If (blnCheckDefaultPlots = True) Then Check_DefaultClimatePlots(objSYMENIAModel, aPoint.Key)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next

                    'Check point boundary conditions for sub areas- circles
                    For iCount = 0 To aRegion.CircleList.Count - 1    'Check each circle
                        ' Circles add only their centre point to the scan.
                        aPoint = CType(aRegion.CircleList.Item(iCount), OneRegionCircle).point0
                        For Each aBCType As GeneralDEF.BC_FLUX_HEAT_CHEM In svDataSource.GetPointBC(softwareID, aPoint.Key, iMatrix)
                            If (Not aBCType Is Nothing) Then
                                'For heat, check boundary condition 2nd type and Cauchy's boundary condition 2nd type
                                If aBCType.BCType = 14 OrElse aBCType.CauchyBC.SecondTypeBCs.BCType = 14 Then
                                    If aBCType.Index_CBC <> -1 AndAlso intCBCIndex = aBCType.Index_CBC Then
                                        count = count + 1
                                        'Only check it if it is called from the DefaultClimate Plots menu.
                                        'Otherwise it will check input based on symenia files before the symenia file is saved.
                                        If (blnCheckDefaultPlots = True) Then Check_DefaultClimatePlots(objSYMENIAModel, aPoint.Key)
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                'Check point boundary conditions for Internalboundary lines
                tmpList = svDataSource.GetSpecificFeatureList(GeneralDEF.FEATURE_TYPE.InternalBoundaryLine)  'internalboundaryline
                ' Internal boundary lines are scanned for each surface pass but outside the region
                ' loop. Every polyline vertex is read, with no halving by p2.
                For iCount = 0 To tmpList.Count - 1
                    aFeature = CType(tmpList(iCount), OneFeature)
                    'Check point boundary conditions for internal boundary lines
                    If Check_SurfaceAndFeatureLimited(svDataSource, iMatrix, aFeature, False, True) Then Continue For
                    'Check vertex for polygon
                    With aFeature.Polyline
                        For i = 0 To .nVertex - 1
                            aPoint = .pVertex(i)
                            For Each aBCType As GeneralDEF.BC_FLUX_HEAT_CHEM In svDataSource.GetPointBC(softwareID, aPoint.Key, iMatrix)
                                If (Not aBCType Is Nothing) Then
                                    'For heat, check boundary condition 2nd type and Cauchy's boundary condition 2nd type
                                    If aBCType.BCType = 14 OrElse aBCType.CauchyBC.SecondTypeBCs.BCType = 14 Then
                                        If aBCType.Index_CBC <> -1 AndAlso intCBCIndex = aBCType.Index_CBC Then
                                            count = count + 1
                                            'Only check it if it is called from the DefaultClimate Plots menu.
                                            'Otherwise it will check input based on symenia files before the symenia file is saved.
                                            If (blnCheckDefaultPlots = True) Then Check_DefaultClimatePlots(objSYMENIAModel, aPoint.Key)
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End With
                Next
            Next

            ' Now, if SVHeat, we need to check for any thermosyphon values that may be applied to tunnels, or wells
            If (Not svDataSource Is Nothing) AndAlso (softwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT) AndAlso (svDataSource.TransientProblem) Then
                Dim aTunnel As OneTunnel
                For i = 0 To svDataSource.TunnelInfoList.Count - 1
                    aTunnel = svDataSource.TunnelInfoList(i)
                    If (aTunnel.SVHeatSourceType = OneWellPump.SVHEAT_SOURCE_TYPE.THERMOSYPHON) AndAlso (aTunnel.ThermosyphonIndex = intCBCIndex) Then
                        count = count + 1
                    End If
                Next
                ' also check for wells
                Dim aWell As OneWellPump
                For i = 0 To svDataSource.WellPumpInfoList.Count - 1
                    aWell = svDataSource.WellPumpInfoList(i)
                    If (aWell.WellSVHeatSourceType = OneWellPump.SVHEAT_SOURCE_TYPE.THERMOSYPHON) AndAlso (aWell.ThermosyphonIndex = intCBCIndex) Then
                        count = count + 1
                    End If
                Next
            End If

            ' Zero means the dataset is referenced nowhere for this software. Most callers in this
            ' class treat zero as "not applied".
            Return count
        End Function
#End Region

    End Class


End Namespace
