' Defines the graph enums and record structures and gathers node results into x/y value lists for
' plotting. GetNodesInfo picks the result zone for a state, region and layer. GetNodesInfoValues
' then walks that zone's nodes and calls GetNodesInfoOneValue once for x and once for y. That call
' either reads a stored result column or computes a secondary variable from primary columns.
' Get_SRFVSMTD_FromDAT and Get_FOSymeniaTrial_FromDAT walk every FEA state and take the numeric
' FOSName of its first zone as the y value. Both first require a "totd" column, found by
' Check_SRFVSMTD_FromDAT_vIndex.
Imports SYMENIA.Model
Imports SYMENIA.SVSBEMesh

Namespace SVSFEModels


    Partial Public Class SYMENIAGraphRoutines
        ''' <summary>
        ''' Each member has an explicit value, so reordering members does not change the integers
        ''' they stand for.
        ''' </summary>
        Public Enum COUPLEDGRAPHVAR
            SATURATION = 0
            VWC = 1
            GWC = 2
            SUCTION = 3
            NETMEANSTRESS = 4
            VOIDRATIO = 5
            HYDRAULICCONDUCTIVITY = 6
        End Enum

        ''' <summary>
        ''' The values are not contiguous: the plain kinds run 0 to 9 and the solver-result kinds
        ''' start at 20, so SolverResults_VHC is 22, not 13.
        ''' </summary>
        Public Enum HEAT_GRAPH_TYPE
            None = 0
            ThermalConductivityData = 1
            UnfrozenSaturationData = 2
            UnfrozenSaturationm2iData = 3
            UnfrozenWaterContentData = 4
            ThermalConductivity = 5
            UnfrozenSaturation = 6
            UnfrozenSaturationm2i = 7
            UnfrozenWaterContent = 8
            VHC = 9
            SolverResults_ThermalConductivity = 20
            SolverResults_UnfrozenSaturation = 21
            SolverResults_VHC = 22
            SolverResults_UnfrozenWaterContent = 23
        End Enum

        ''' <summary>
        ''' Graph_ID is the key that aa_Graph_Series and aa_Graph_points repeat to refer back to the
        ''' graph they belong to.
        ''' </summary>
        Public Structure aa_Graph

            Dim Graph_ID As Integer
            Dim Description As String
            Dim Title As String
            Dim Title_Size As Integer
            Dim Footnote As String

            Dim X_Label As String
            Dim X_Label_Size As Integer
            Dim X_Major_Grid_Pen_Style As Integer
            Dim X_Minor_Grid_Pen_Style As Integer
            Dim X_Scale_Automatic As Boolean
            Dim X_Scale_Minimum As Single
            Dim X_Scale_Maximum As Single
            Dim X_Major_Divisions As Byte
            Dim X_Minor_Divisions As Byte
            Dim X_Label_Format As String
            Dim X_Label_Units As String

            Dim Y_Label As String
            Dim Y_Label_Size As Integer
            Dim Y_Major_Grid_Pen_Style As Integer
            Dim Y_Minor_Grid_Pen_Style As Integer
            Dim Y_Scale_Automatic As Boolean
            Dim Y_Scale_Minimum As Single
            Dim Y_Scale_Maximum As Single
            Dim Y_Major_Divisions As Byte
            Dim Y_Minor_Divisions As Byte
            Dim Y_Label_Format As String
            Dim Y_Label_Units As String

            Dim Z_Label As String
            Dim Z_Label_Size As Integer
            Dim Legend As Boolean
            Dim Legend_Placement As Integer
            Dim X_Log As Boolean
            Dim Y_Log As Boolean
            Dim Uniform_Axis As Boolean
        End Structure

        ''' <summary>
        ''' A series belongs to one graph through Graph_ID and is itself referred to by points
        ''' through Series_ID.
        ''' </summary>
        Public Structure aa_Graph_Series
            Dim Series_ID As Integer
            Dim Graph_ID As Integer
            Dim Legend As String
            Dim Line_Type As Integer
            Dim Symbol_Type As Integer
            Dim Color_Type As Integer
            Dim Label As String
            Dim Label_Location As Integer
        End Structure

        ''' <summary>
        ''' Each point repeats both Series_ID and Graph_ID, so a point can be matched to its graph
        ''' without first looking up its series.
        ''' </summary>
        Public Structure aa_Graph_points
            Dim Point_ID As Integer
            Dim Series_ID As Integer
            Dim Graph_ID As Integer
            Dim X As Single
            Dim Y As Single
        End Structure

        ''' <summary>
        ''' Builds the saturated conductivity versus void ratio graph only when the conductivity
        ''' result variables for the model's system type exist. Otherwise it returns without
        ''' touching theGraphSource or RSquared.
        ''' </summary>
        Public Shared Sub iniGraphConsolidation_kPositive(ByVal theModel As LanroRenModel, ByVal currentStateNumber As Integer, ByVal currentTimestep As Integer, ByVal currentRegionIndex As Integer,
                               ByVal strLayer As String, ByVal currentSoil As Materials.OneSoil, ByVal intStage As Integer,
                               ByRef theGraphSource As SYMENIAGraphSource, ByRef RSquared As String)
            ' General system types need "kx", vertical one-dimensional models need "ky", and
            ' axisymmetric models need both "kr" and "vr". Each check uses the model's
            ' large-strain, total-stress and centrifuge flags together with the mesh's variable
            ' names.
            If (theModel.svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso theModel.svFEModelDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kx", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) _
            OrElse (theModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "ky", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) OrElse
               (theModel.svFEModelDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.AXISMMETRIC AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "kr", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False)) AndAlso Variables.CheckAvailableVariable(theModel.svFEModelDataSource.SystemType, theModel.svFEModelDataSource.HasLargeStrain(), theModel.svFEModelDataSource.HasTotalStressAnalysis(), theModel.svFEModelDataSource.HasCentrifugeAnalysis(), "vr", theModel.svBEModelDataSource.svBEMeshDataSource.VariableNamesList(False))) Then
                ' The list holds the solver-results method first, then the soil's own saturated
                ' conductivity method. Empty x and y lists are passed on to Graph_ksatvsVoidRatio
                ' with it.
                Dim RequiredSolverdercedVariableList = New List(Of Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD)
                RequiredSolverdercedVariableList.Add(Materials.SVFlux.Permeability.SEEP_SATURATED_K_METHOD.SolverResults_ksatvsVoidRatio)
                RequiredSolverdercedVariableList.Add(currentSoil.SoilSettings_SVFlux.SatConductivityMethod)

                Graph_ksatvsVoidRatio(currentSoil, theGraphSource, RequiredSolverdercedVariableList, False, theModel, intStage, RSquared, currentTimestep, currentStateNumber, currentRegionIndex, strLayer, New List(Of Double), New List(Of Double))
            End If
        End Sub


        ''' <summary>
        ''' Returns the first zone, in the state's collection order, whose RegionLayerName contains
        ''' the name of the region at currentRegionIndex. Three-dimensional models also require the
        ''' layer name to be contained. Transient problems pick the state by currentTimestep, all
        ''' others by currentStateNumber.
        ''' </summary>
        Public Shared Function GetNodesInfo(svDataSource As SYMENIAFrontEndModelSource, currentTimestep As Integer, currentStateNumber As Integer, currentRegionIndex As Integer, currentLayerName As String) As SVCommon.Geometry.Zoned
            Dim currentRegionName As String = ""
            If svDataSource IsNot Nothing Then
                Dim currentState As SYMENIAEntities.AcuMeshFEAState
                If svDataSource.TransientProblem Then
                    currentState = CType(svDataSource.FEAStates(currentTimestep), SYMENIAEntities.AcuMeshFEAState)
                Else
                    currentState = CType(svDataSource.FEAStates(currentStateNumber), SYMENIAEntities.AcuMeshFEAState)
                End If
                If currentState IsNot Nothing Then
                    ' Without a region list no region name can be resolved, so the search ends
                    ' here with Nothing.
                    If IsNothing(svDataSource.RegionInfoList) Then
                        Return Nothing
                    End If
                    ' currentRegionIndex must be a valid position in RegionInfoList; it is used
                    ' without a range check.
                    currentRegionName = CType(svDataSource.RegionInfoList(currentRegionIndex), OneRegion).RegionName
                    For a As Integer = 0 To currentState.Collection.Count - 1
                        Dim z1 As SVCommon.Geometry.Zoned = CType(currentState.Collection(a), SYMENIAEntities.ZoneNode).Zone
                        'check to see what region the current soil belongs
                        'and get all the zones from current state that belong to the region
                        If z1.RegionLayerName.Contains(currentRegionName) Then
                            'As a check here to decide whether the state is with the correct region and layer
                            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                                ' Outside three dimensions a region matches on its name alone, so
                                ' the layer argument is ignored.
                                Return z1
                            ElseIf z1.RegionLayerName.Contains(currentLayerName) Then
                                ' In three dimensions both names are checked by substring, so a
                                ' zone matches if its combined name contains each one anywhere.
                                Return z1
                            End If
                        End If
                    Next
                End If
            End If
            ' Nothing is returned for a null data source, a null state or when no zone matches;
            ' callers must check for it.
            Return Nothing

        End Function

        ''' <summary>
        ''' Appends one x and one y value for every node index of the zone that is not in h. The
        ''' lists are added to, never cleared, so earlier contents stay in front.
        ''' </summary>
        Public Shared Sub GetNodesInfoValues(h As HashSet(Of Integer), zone As SVCommon.Geometry.Zoned, strVariables As List(Of String), numCustomVariableNames As Integer, theSystemType As GeneralDEF.SYSTEM_TYPE, theUnitType As GeneralDEF.UNIT_TYPE, hasLargeStrain As Boolean, gww As Single, hasTotalStressAnalysis As Boolean, hasCentrifugeAnalysis As Boolean, xVar As String, yVar As String, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double))
            'Remove custom variables from list
            Dim strPrimaryVars = New List(Of String)(strVariables)
            ' Custom variable names must be the last entries of strVariables. With 10 names and 2
            ' custom ones, only the first 8 remain. A count of 0 removes nothing, and a count
            ' larger than the list throws.
            strPrimaryVars.RemoveRange(strPrimaryVars.Count - numCustomVariableNames, numCustomVariableNames)


            '--------- X-Axis Setup ------------------------------------------------------
            'Get primary variable for the current secondary variable
            Dim xPrimaryVarList As List(Of String) = SecondaryVariableCalculations.GetPrimaryVarsBySecondaryVarName(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis, xVar)
            'Get index map for primary variable list
            Dim xVariableIndexLookupTable As Dictionary(Of String, Integer) = SecondaryVariableCalculations.BuildVariableIndexLookupTable(xPrimaryVarList)

            '--------- Y-Axis Setup ------------------------------------------------------
            'Get primary variable for the current secondary variable
            Dim yPrimaryVarList As List(Of String) = SecondaryVariableCalculations.GetPrimaryVarsBySecondaryVarName(theSystemType, hasLargeStrain, hasTotalStressAnalysis, hasCentrifugeAnalysis, yVar)
            'Get index map for primary variable list 
            Dim yVariableIndexLookupTable As Dictionary(Of String, Integer) = SecondaryVariableCalculations.BuildVariableIndexLookupTable(yPrimaryVarList)

            ' The x and y values are added together inside the same test, so both lists stay the
            ' same length and index k of each refers to the same node.
            For index = 0 To zone.NodeCount - 1 Step 1
                If Not (h.Contains(index)) Then
                    x_values.Add(GetNodesInfoOneValue(index, zone, xVariableIndexLookupTable, xPrimaryVarList, strPrimaryVars, xVar, theSystemType, theUnitType, hasLargeStrain, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis))
                    y_values.Add(GetNodesInfoOneValue(index, zone, yVariableIndexLookupTable, yPrimaryVarList, strPrimaryVars, yVar, theSystemType, theUnitType, hasLargeStrain, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis))
                End If
            Next

        End Sub

        ''' <summary>
        ''' Returns the value of varName at node i. A stored column whose name matches
        ''' case-insensitively is read directly. Otherwise the value is derived from the primary
        ''' variables listed in svPrimaryVarList.
        ''' </summary>
        Public Shared Function GetNodesInfoOneValue(i As Integer, zone As SVCommon.Geometry.Zoned, variableIndexLookupTable As Dictionary(Of String, Integer), svPrimaryVarList As List(Of String), svVarsinDAT As List(Of String), varName As String, theSystemType As GeneralDEF.SYSTEM_TYPE, theUnitType As GeneralDEF.UNIT_TYPE, hasLargeStrain As Boolean, gww As Single, hasTotalStressAnalysis As Boolean, hasCentrifugeAnalysis As Boolean) As Double
            'Need to consider multimaterial models
            Dim intVariable As Integer = -1
            ' Both this test and the IndexOf searches below compare names case-insensitively, so
            ' "Kx" and "kx" find the same column.
            If Not (Variables.VarListToLower(svVarsinDAT).Contains(varName.ToLower)) Then
                Dim arryVarValues As New List(Of Double)
                ' Values are collected in the order of svPrimaryVarList, and names absent from the
                ' results take zero so positions still line up. The lookup table built from the
                ' same list gives each name's position.
                For Each varItem In svPrimaryVarList
                    ' intVariable is the column of this primary name in the node data, which is a
                    ' different index from its slot in the lookup table.
                    intVariable = Variables.VarListToLower(svVarsinDAT).IndexOf(varItem.ToLower)
                    If intVariable >= 0 Then
                        arryVarValues.Add(zone.Datum(i, intVariable))
                    Else
                        arryVarValues.Add(0.0)
                    End If
                Next

                ' The array's order matches svPrimaryVarList, which is the order the lookup table
                ' was built from, so the calculation finds each input by name.
                Return SecondaryVariableCalculations.CalculateSecondaryVarValue(varName, variableIndexLookupTable, arryVarValues.ToArray, theSystemType, theUnitType, hasLargeStrain, gww, hasTotalStressAnalysis, hasCentrifugeAnalysis)
            Else
                'if the data was sent back to fortran for insertion into the model variable list
                intVariable = Variables.VarListToLower(svVarsinDAT).IndexOf(varName.ToLower)
                ' This branch is reached only after the name was found in the list, so this index
                ' is normally non-negative.
                If intVariable >= 0 Then
                    Return zone.Datum(i, intVariable)
                Else
                    Return 0.0 'variable was not found in the result set
                End If
            End If
        End Function

        ''' <summary>
        ''' Collects the zone's outline node indices only for the GP and FEHM solvers on models that
        ''' are not vertical one-dimensional. Every other case gets an empty set. The HashSet drops
        ''' any index that appears more than once.
        ''' </summary>
        Private Shared Function Get_BoundaryNodeHashSet(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal soilZone As SVCommon.Geometry.Zoned) As HashSet(Of Integer)
            Dim BoundaryNodeHashSet As New HashSet(Of Integer)
            If svDataSource.CurrentSolver() = GlobalSettings.SOLVER.GP OrElse svDataSource.CurrentSolver() = GlobalSettings.SOLVER.FEHM Then
                If (svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.ONE_DIMENSION_V) Then
                    For Each item As Integer In soilZone.GLOutlineIndices
                        BoundaryNodeHashSet.Add(item)
                    Next
                End If
            End If

            Return BoundaryNodeHashSet
        End Function

        ''' <summary>
        ''' Returns the position of the exact name "totd" in the mesh variable names, or -1 when the
        ''' mesh or its data source is missing or the name is absent.
        ''' </summary>
        Public Shared Function Check_SRFVSMTD_FromDAT_vIndex(ByVal theModel As LanroRenModel) As Integer
            Dim Index As Integer = -1

            If theModel.svBEModelDataSource IsNot Nothing AndAlso theModel.svBEModelDataSource.svBEMeshDataSource IsNot Nothing Then
                If theModel.svBEModelDataSource.svBEMeshDataSource.VariableNames.Contains("totd") = True Then
                    Index = theModel.svBEModelDataSource.svBEMeshDataSource.VariableNames.IndexOf("totd")
                End If
            End If

            Return Index
        End Function


        ''' <summary>
        ''' Fills one pair of values per state. x is the state's VariableMax entry for the "totd"
        ''' column and y is the first zone's FOSName read as a number. It returns False only when
        ''' there is no "totd" column.
        ''' </summary>
        Public Shared Function Get_SRFVSMTD_FromDAT(ByVal theModel As LanroRenModel, ByRef xValues1 As List(Of Double), ByRef yValues1 As List(Of Double)) As Boolean
            Dim Index As Integer
            Dim State As SYMENIAEntities.AcuMeshFEAState

            Index = Check_SRFVSMTD_FromDAT_vIndex(theModel)

            If Index = -1 Then
                Return False 'Output of these function doesn't contain variable description, this means that for old analysis graph can't be generated. This should be handled inside javascript
            Else
                ' With no states the function still returns True, leaving both lists as they were.
                If theModel.svFEModelDataSource.FEAStates IsNot Nothing AndAlso theModel.svFEModelDataSource.FEAStates.Count > 0 Then
                    For k As Integer = 0 To theModel.svFEModelDataSource.FEAStates.Count - 1
                        State = CType(theModel.svFEModelDataSource.FEAStates(k), SYMENIAEntities.AcuMeshFEAState)

                        'Now first place for each zone, for each zone we have a data structure - see zoneNode - boundary condition and flux/seepage velocity
                        If State.Collection(0) IsNot Nothing Then
                            ' A FOSName that is not numeric is recorded as 0, so the y list stays
                            ' paired with the x value added just after.
                            If IsNumeric(CType(State.Collection(0), SYMENIAEntities.ZoneNode).Zone.FOSName) Then
                                yValues1.Add(CDbl(CType(State.Collection(0), SYMENIAEntities.ZoneNode).Zone.FOSName))
                            Else
                                yValues1.Add(0)
                            End If
                            ' Index is the "totd" column found above, so VariableMax is read for
                            ' the same variable in every state.
                            xValues1.Add(State.VariableMax(Index))


                        End If

                    Next
                End If

            End If
            Return True

        End Function

        ''' <summary>
        ''' Works like Get_SRFVSMTD_FromDAT, except x is the state's position in FEAStates. Both
        ''' lists are ArrayLists that receive Doubles. The "totd" column is required here even
        ''' though its values are not read.
        ''' </summary>
        Public Shared Function Get_FOSymeniaTrial_FromDAT(ByVal theModel As LanroRenModel, ByRef xValues1 As ArrayList, ByRef yValues1 As ArrayList) As Boolean
            Dim State As SYMENIAEntities.AcuMeshFEAState

            If Check_SRFVSMTD_FromDAT_vIndex(theModel) = -1 Then
                Return False 'Output of these function doesn't contain variable description, this means that for old analysis graph can't be generated. This should be handled inside javascript
            Else
                If theModel.svFEModelDataSource.FEAStates IsNot Nothing AndAlso theModel.svFEModelDataSource.FEAStates.Count > 0 Then
                    For k As Integer = 0 To theModel.svFEModelDataSource.FEAStates.Count - 1
                        State = CType(theModel.svFEModelDataSource.FEAStates(k), SYMENIAEntities.AcuMeshFEAState)

                        'Now first place for each zone, for each zone we have a data structure - see zoneNode - boundary condition and flux/seepage velocity
                        If State.Collection(0) IsNot Nothing Then
                            If IsNumeric(CType(State.Collection(0), SYMENIAEntities.ZoneNode).Zone.FOSName) Then
                                yValues1.Add(CDbl(CType(State.Collection(0), SYMENIAEntities.ZoneNode).Zone.FOSName))
                            Else
                                yValues1.Add(0.0)
                            End If
                            ' k is converted to Double so the x list holds the same type as the y
                            ' list. State 3 adds 3.0.
                            xValues1.Add(CDbl(k))
                        End If

                    Next
                End If

            End If
            Return True

        End Function

        ''' <summary>
        ''' Defaults shared across all graphs: the fields are Shared, so changing one affects every
        ''' later use in the process.
        ''' </summary>
        <Serializable()> Public Class GRAPH_PROPERTIES

            ''' <summary>
            ''' Stored as a Byte, so this count cannot exceed 255.
            ''' </summary>
            Public Shared CurveFit_Points As Byte = 50
            Public Shared Digitized_Points As Integer = 300

            ''' <summary>
            ''' The suction axis defaults to the range 0.01 to 1,000,000 on a log scale; a log axis
            ''' needs a positive minimum.
            ''' </summary>
            Public Shared Suction_Min As Single = 0.01
            Public Shared Suction_Max As Single = 1000000
            Public Shared Suction_Log As Boolean = True

            ''' <summary>
            ''' Suction_negMin is the counterpart lower limit for negative suction values, mirroring
            ''' Suction_Max.
            ''' </summary>
            Public Shared Suction_negMin As Single = -1000000
        End Class

    End Class


End Namespace
