' Serves as the abstract base for a one-dimensional min/max contour report. It collects the
' at-point plot variables and their units from a model, keeps the user's choices of variable,
' elevation, time window, date period and histogram interval count, and filters per-variable node
' information by the chosen time window. The model constructor sets the defaults, creates empty
' collections and then calls GetCommon; the node elevation table, frame times and per-variable
' maps start empty here, and derived classes implement LoadData. The option getters also set
' default selections as a side effect, so GetOptionsForStartFrameTime has to run before
' GetOptionsForEndFrameTime, because the end list is filtered by the selected start.
Imports System.IO
Imports SYMENIA.Model
Imports SYMENIA.SYMENIAUtilities

Namespace SVSBEMesh
#Region "Min and Max 1D Contour"
    <Serializable()>
    Public MustInherit Class MinMax1DContour

        ''' <summary>
        ''' Both constructors set these to 0.001 and 0.1.
        ''' </summary>
        Protected ELEV_ERR_TOLERENCE As Single
        Protected DEFAULT_Y_INTERVAL As Single
        ''' <summary>
        ''' Maps an integer node key to that node's initial elevation (Y); GetInitialElevationCoord
        ''' returns the values in the order the keys are enumerated.
        ''' </summary>
        Protected intialNodeCoordTable As Dictionary(Of Integer, Single)
        Protected variableNames As List(Of String)
        ''' <summary>
        ''' Maps a variable name to its list of node information; GetVarNodeInfoList looks it up by
        ''' SelectedVarName.
        ''' </summary>
        Protected varNodeInfoMap As Dictionary(Of String, List(Of MinMaxNodeInfo))
        ''' <summary>
        ''' Maps a variable name to an array that GetGlobalMinMaxVarValue returns for the selected
        ''' variable.
        ''' </summary>
        Protected globalMinMaxVarValue As Dictionary(Of String, Double())

        ''' <summary>
        ''' The bound of 2 gives three elements; the model constructor sets index 0 to
        ''' Single.MaxValue and index 1 to Single.MinValue, which is an inverted range.
        ''' </summary>
        Protected globalMinMaxY(2) As Single
        Protected selElevation As Single
        Protected selVarName As String
        Protected selDatePeriod As ReportUtils.DatePeriodType = ReportUtils.DatePeriodType.daily
        Protected selStartTime, selEndTime As Double
        Protected histogramIntervalCount As Integer
        Protected enabledAnimation As Boolean

        Protected availFrameTime As List(Of Double)

        Protected varUnitType As Dictionary(Of String, String)
        Protected varUnit As Dictionary(Of String, String)
        Protected timeUnit As String
        Protected lengthUnit As String
        Protected projectModelFilepath As String
        Protected HasLargeStrain As Boolean

        Protected MustOverride Sub LoadData()

        ''' <summary>
        ''' Sets only the two constants and leaves every collection as Nothing, so a derived class
        ''' has to create them before any Get method enumerates them.
        ''' </summary>
        Public Sub New()
            ELEV_ERR_TOLERENCE = 0.001
            DEFAULT_Y_INTERVAL = 0.1
        End Sub
        ''' <summary>
        ''' Any exception raised during setup, including a missing data source or a failure in
        ''' GetCommon, is shown in a message box and then swallowed, so the object can come back
        ''' only partly initialized.
        ''' </summary>
        Public Sub New(ByVal objSYMENIAModel As LanroRenModel)
            ELEV_ERR_TOLERENCE = 0.001
            DEFAULT_Y_INTERVAL = 0.1
            Try
                'Get the project file path
                Dim tmpDirInfo As New DirectoryInfo(objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.FileFullName)
                Me.projectModelFilepath = tmpDirInfo.Parent.FullName

                'Initialization
                selDatePeriod = ReportUtils.DatePeriodType.daily
                histogramIntervalCount = 10
                Me.intialNodeCoordTable = New Dictionary(Of Integer, Single)

                Me.variableNames = New List(Of String)
                Me.varUnitType = New Dictionary(Of String, String)
                Me.varUnit = New Dictionary(Of String, String)
                Me.availFrameTime = New List(Of Double)
                Me.globalMinMaxY(0) = Single.MaxValue
                Me.globalMinMaxY(1) = Single.MinValue

                Me.varNodeInfoMap = New Dictionary(Of String, List(Of MinMaxNodeInfo))
                Me.globalMinMaxVarValue = New Dictionary(Of String, Double())

                'Get common information
                Me.GetCommon(objSYMENIAModel)
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "MinMax1DContour", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try

        End Sub

        ''' <summary>
        ''' Picks the first variable that matches, in a fixed priority order. For example, flux and
        ''' solid together with "vr" present give "vr"; flux without "uw" but heat with "Te" gives
        ''' "Te". If nothing matches and the name is still Nothing or empty (VB treats Nothing = ""
        ''' as True), the first available variable is used. A name set earlier and not matched is
        ''' kept.
        ''' </summary>
        Protected Sub SetDefaultVarName(ByVal svDataSource As SVSFEModels.SYMENIAFrontEndModelSource)
            If svDataSource.HasSVFlux AndAlso svDataSource.HasSVSolid AndAlso variableNames.Contains("vr") Then
                Me.selVarName = "vr"
            ElseIf svDataSource.HasSVFlux AndAlso variableNames.Contains("uw") Then
                Me.selVarName = "uw"
            ElseIf svDataSource.HasSVHeat AndAlso variableNames.Contains("Te") Then
                Me.selVarName = "Te"
            ElseIf svDataSource.HasSVAirFlow AndAlso variableNames.Contains("ua") Then
                Me.selVarName = "ua"
            ElseIf svDataSource.HasChemFlux AndAlso variableNames.Contains("C") Then
                Me.selVarName = "C"
            ElseIf svDataSource.HasSVSolid AndAlso variableNames.Contains("totd") Then
                Me.selVarName = "totd"
            End If
            If Me.selVarName = "" AndAlso variableNames.Count > 0 Then
                Me.selVarName = variableNames(0)
            End If
        End Sub

        ''' <summary>
        ''' Returns at once if there are no global model settings, which leaves the time and length
        ''' units and the variable list empty. Only AtPoint plot settings that have a plot group are
        ''' used. A variable name is added only the first time it appears, so its unit type and unit
        ''' come from the first matching setting.
        ''' </summary>
        Private Sub GetCommon(ByVal objSYMENIAModel As LanroRenModel)
            If objSYMENIAModel.svFEModelDataSource.GlobalModelSettings Is Nothing Then
                Exit Sub
            End If


            Me.timeUnit = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time
            Me.HasLargeStrain = objSYMENIAModel.svFEModelDataSource.HasLargeStrain

            'Get available variable list
            Dim tmpPlotSettings As SVSFEModels.GeneralDEF.PLOT_SETTINGS
            Dim tmpSelPlotType As SVSFEModels.GeneralDEF.PLOT_TYPES = SVSFEModels.GeneralDEF.PLOT_TYPES.AtPoint
            Dim tmpPlotSettingList As ArrayList = objSYMENIAModel.svFEModelDataSource.OutputSettings.PlotSettingList
            Dim tmpFluxSectionVarList As ArrayList = objSYMENIAModel.svFEModelDataSource.OutputSettings.FluxSectionVariableList

            For i As Integer = 0 To tmpPlotSettingList.Count - 1
                tmpPlotSettings = CType(tmpPlotSettingList(i), SVSFEModels.GeneralDEF.PLOT_SETTINGS)
                If tmpPlotSettings.PlotType = tmpSelPlotType AndAlso tmpPlotSettings.PlotGroup IsNot Nothing AndAlso Not Me.variableNames.Contains(tmpPlotSettings.Variable) Then
                    Me.variableNames.Add(tmpPlotSettings.Variable)

                    ' This local variable has the same name as the field; Me.varUnitType on the
                    ' next line refers to the field dictionary.
                    Dim varUnitType As String = SVSFEModels.SYMENIAOutputSettings.Get_VarUnitType(tmpPlotSettings.PlotSoftwareID, tmpFluxSectionVarList, tmpPlotSettings)
                    Me.varUnitType.Add(tmpPlotSettings.Variable, varUnitType)

                    Dim varUnit As String = SVSFEModels.GeneralDEF.UNITS.GetUnits(tmpPlotSettings.PlotSoftwareID, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, varUnitType, "")
                    Me.varUnit.Add(tmpPlotSettings.Variable, varUnit)
                End If
            Next

            ' The length unit is looked up with the NULL software id and the unit type "length".
            Me.lengthUnit = SVSFEModels.GeneralDEF.UNITS.GetUnits(GlobalSettings.SYMENIA_SOFTWARE.NULL, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType, objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitS.time, "length", "")

        End Sub

        ''' <summary>
        ''' Lists every variable except the coordinates X, Y and Z, and marks the currently selected
        ''' one as the chosen option.
        ''' </summary>
        Public Function GetOptionsForAvailVarName() As SYMENIA.SYMENIAUtilities.SVOptions(Of String)
            Dim objOptions As New SYMENIA.SYMENIAUtilities.SVOptions(Of String)()

            For Each varName As String In Me.variableNames
                If varName = "X" OrElse varName = "Y" OrElse varName = "Z" Then
                    Continue For
                End If

                If varName = Me.selVarName Then
                    objOptions.Add(varName, varName, True)
                Else
                    objOptions.Add(varName, varName)
                End If
            Next

            Return objOptions
        End Function

        ''' <summary>
        ''' Reverses the elevation list and selects its first element, which is the last elevation
        ''' in key order. For example, elevations 0, 5, 10 become 10, 5, 0 and 10 is selected. An
        ''' empty node table makes valueList(0) throw.
        ''' </summary>
        Public Function GetOptionsForAvailElevation() As SVOptions(Of Single)
            Dim objOptions As New SVOptions(Of Single)()

            Dim valueList As List(Of Single) = Me.GetInitialElevationCoord()
            valueList.Reverse()
            Me.selElevation = valueList(0)

            For Each value As Single In valueList
                If value = Me.selElevation Then
                    objOptions.Add(value, CStr(value), True)
                Else
                    objOptions.Add(value, CStr(value))
                End If
            Next

            Return objOptions
        End Function

        ''' <summary>
        ''' Selects the first frame time as the start as a side effect; an empty frame list makes
        ''' the index throw.
        ''' </summary>
        Public Function GetOptionsForStartFrameTime() As SYMENIA.SYMENIAUtilities.SVOptions(Of Double)
            Me.selStartTime = Me.availFrameTime(0)

            Dim objOptions As New SYMENIA.SYMENIAUtilities.SVOptions(Of Double)()

            For Each time As Double In Me.availFrameTime
                If time = Me.selStartTime Then
                    objOptions.Add(time, CStr(time), True)
                Else
                    objOptions.Add(time, CStr(time))
                End If
            Next

            Return objOptions
        End Function

        ''' <summary>
        ''' Selects the last frame time as the end and lists only the times at or after the selected
        ''' start. For example, frames 0, 1, 2, 3 with start 1 give the options 1, 2, 3 with 3
        ''' selected.
        ''' </summary>
        Public Function GetOptionsForEndFrameTime() As SYMENIA.SYMENIAUtilities.SVOptions(Of Double)
            Me.selEndTime = Me.availFrameTime(Me.availFrameTime.Count - 1)

            Dim objOptions As New SYMENIA.SYMENIAUtilities.SVOptions(Of Double)()

            For Each time As Double In Me.availFrameTime
                If time >= Me.selStartTime Then
                    If time = Me.selEndTime Then
                        objOptions.Add(time, CStr(time), True)
                    Else
                        objOptions.Add(time, CStr(time))
                    End If
                End If
            Next

            Return objOptions
        End Function

        ''' <summary>
        ''' Builds a new list each time, so the reversal done in GetOptionsForAvailElevation leaves
        ''' the table's order unchanged.
        ''' </summary>
        Public Function GetInitialElevationCoord() As List(Of Single)
            Dim listY As New List(Of Single)
            For Each key As Integer In Me.intialNodeCoordTable.Keys
                listY.Add(Me.intialNodeCoordTable(key))
            Next
            Return listY
        End Function

        ''' <summary>
        ''' Returns an empty list when there is no selected variable, no frame times or no entry for
        ''' the variable. When the window spans the first to the last frame, the stored list itself
        ''' is returned, not a copy. Otherwise each node is trimmed with GetFrameNodeInfo; for
        ''' example, start 2 and end 5 over frames 0 to 10 gives trimmed copies, while a start at or
        ''' after the end gives an empty list.
        ''' </summary>
        Public Function GetVarNodeInfoList() As List(Of MinMaxNodeInfo)
            If (Me.SelectedVarName Is Nothing) OrElse (Me.availFrameTime.Count = 0) OrElse (Not Me.varNodeInfoMap.ContainsKey(Me.SelectedVarName)) Then
                Return New List(Of MinMaxNodeInfo)
            End If

            Dim currListAtSelVar As List(Of MinMaxNodeInfo) = Me.varNodeInfoMap(Me.SelectedVarName)
            If (Me.selStartTime = availFrameTime(0)) AndAlso (Me.selEndTime = availFrameTime(availFrameTime.Count - 1)) Then
                Return currListAtSelVar
            End If

            Dim newList As New List(Of MinMaxNodeInfo)
            If Me.selStartTime < Me.selEndTime Then
                For Each nodeInfo As MinMaxNodeInfo In currListAtSelVar
                    newList.Add(nodeInfo.GetFrameNodeInfo(Me.selStartTime, Me.selEndTime))
                Next
            End If
            Return newList
        End Function

        ''' <summary>
        ''' Matches by exact equality between a node's Y coordinate and the selected elevation, and
        ''' returns Nothing when no node matches or the filtered list is empty.
        ''' </summary>
        Public Function GetSelectNodeInfo() As MinMaxNodeInfo
            Dim infoList As List(Of MinMaxNodeInfo) = Me.GetVarNodeInfoList()

            If infoList.Count > 0 Then
                For Each nodeInfo As MinMaxNodeInfo In infoList
                    If nodeInfo.NodeCoordinateY = selElevation Then
                        Return nodeInfo
                    End If
                Next
            End If
            Return Nothing
        End Function

        Public Function GetVariableNames() As List(Of String)
            Return Me.variableNames
        End Function

        Public Function getGlobalMinMaxY() As Single()
            Return Me.globalMinMaxY
        End Function

        ''' <summary>
        ''' When the variable is not selected or has no entry, both elements of the returned array
        ''' are Double.MinValue.
        ''' </summary>
        Public Function GetGlobalMinMaxVarValue() As Double()
            If Me.SelectedVarName IsNot Nothing AndAlso Me.globalMinMaxVarValue.ContainsKey(Me.SelectedVarName) Then
                Return Me.globalMinMaxVarValue(Me.SelectedVarName)
            Else
                Return New Double() {Double.MinValue, Double.MinValue}
            End If
        End Function

        Public Function GetAvailableDatePeriods() As List(Of String)
            Return ReportUtils.GetAvailableDatePeriod(Me.timeUnit)
        End Function

        ''' <summary>
        ''' Both ends are inclusive: with frames 0, 1, 2, 3, startTime 1 and endTime 2 return 1 and
        ''' 2.
        ''' </summary>
        Public Function GetAvailableTime(ByVal startTime As Double, ByVal endTime As Double) As List(Of Double)
            Dim newTimeList As New List(Of Double)
            For Each time As Double In Me.availFrameTime
                If (time >= startTime) AndAlso (time <= endTime) Then
                    newTimeList.Add(time)
                End If
            Next
            Return newTimeList
        End Function

        Public Function GetAvailableFrameTime() As List(Of Double)
            Return Me.availFrameTime
        End Function

        Public Function GetModelVarUnit() As String
            If Me.selVarName IsNot Nothing AndAlso Me.varUnit.ContainsKey(Me.selVarName) Then
                Return Me.varUnit(Me.selVarName)
            Else
                Return ""
            End If
        End Function

        Public Function GetModelLengthUnit() As String
            Return Me.lengthUnit
        End Function

        ''' <summary>
        ''' Tries the description lookups in the order flux, heat, air flow, chemistry and solid,
        ''' and each later one runs only while the result is still Nothing or empty. It throws only
        ''' when the final result is Nothing. An empty string from the last module that applies is
        ''' returned as it is.
        ''' </summary>
        Public Function GetVarDescription(ByVal svDataSource As SVSFEModels.SYMENIAFrontEndModelSource) As String
            If (Me.selVarName Is Nothing) OrElse (Me.selVarName.Length = 0) Then
                Return ""
            End If

            Dim varDescription As String = Nothing
            If svDataSource.HasSVFlux Then
                varDescription = Me.GetSVSeapageVarDescription
            End If
            If (varDescription Is Nothing) OrElse (varDescription.Length = 0) Then
                If svDataSource.HasSVHeat Then
                    varDescription = Me.GetSVHeatVarDescription
                End If
            End If
            If (varDescription Is Nothing) OrElse (varDescription.Length = 0) Then
                If svDataSource.HasSVAirFlow Then
                    varDescription = Me.GetSVAirFlowVarDescription
                End If
            End If
            If (varDescription Is Nothing) OrElse (varDescription.Length = 0) Then
                If svDataSource.HasChemFlux Then
                    varDescription = Me.GetSVChemFluxVarDescription
                End If
            End If
            If (varDescription Is Nothing) OrElse (varDescription.Length = 0) Then
                If svDataSource.HasSVSolid Then
                    varDescription = Me.GetSVSolidVarDescription(svDataSource)
                End If
            End If
            If varDescription IsNot Nothing Then
                Return varDescription
            Else
                Throw New Exception("Cannot get variable description, because the variable " + Me.SelectedVarName + " is not found in the current model")
            End If
        End Function

        ''' <summary>
        ''' Any exception from the lookup is swallowed and turned into Nothing, which lets
        ''' GetVarDescription move on to the next module; the other four helpers do the same.
        ''' </summary>
        Private Function GetSVSeapageVarDescription() As String
            Try
                Return SVSFEModels.SVFlux.SeepVariables.GetVariableDescription(Me.SelectedVarName)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Private Function GetSVHeatVarDescription() As String
            Try
                Return SVSFEModels.SVHeat.HeatVariables.GetVariableDescription(Me.SelectedVarName)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Private Function GetSVAirFlowVarDescription() As String
            Try
                Return SVSFEModels.SVAirFlow.AirFlowVariables.GetVariableDescription(Me.SelectedVarName)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Private Function GetSVChemFluxVarDescription() As String
            Try
                Return SVSFEModels.ChemFlux.ChemVariables.GetVariableDescription(Me.SelectedVarName)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

        Private Function GetSVSolidVarDescription(ByVal svDataSource As SVSFEModels.SYMENIAFrontEndModelSource) As String
            Try
                Return SVSFEModels.SVSolid.SolidVariables.GetVariableDescription(Me.SelectedVarName, svDataSource.SystemType)
            Catch ex As Exception
            End Try
            Return Nothing
        End Function

#Region "Properties"
        Public Property SelectedElevation() As Single
            Get
                Return Me.selElevation
            End Get
            Set(ByVal value As Single)
                Me.selElevation = value
            End Set
        End Property

        Public Property SelectedDatePeriod() As ReportUtils.DatePeriodType
            Get
                Return Me.selDatePeriod
            End Get
            Set(ByVal value As ReportUtils.DatePeriodType)
                Me.selDatePeriod = value
            End Set
        End Property

        ''' <summary>
        ''' The setter does not check the name against the variable list; GetVarNodeInfoList and
        ''' GetGlobalMinMaxVarValue fall back when the name has no entry.
        ''' </summary>
        Public Property SelectedVarName() As String
            Get
                Return Me.selVarName
            End Get
            Set(ByVal value As String)
                Me.selVarName = value
            End Set
        End Property

        Public Property HistoGramnterval() As Integer
            Get
                Return Me.histogramIntervalCount
            End Get
            Set(ByVal value As Integer)
                Me.histogramIntervalCount = value
            End Set
        End Property

        Public Property AnimationEnabled() As Boolean
            Get
                Return Me.enabledAnimation
            End Get
            Set(ByVal value As Boolean)
                Me.enabledAnimation = value
            End Set
        End Property

        ''' <summary>
        ''' The start and end setters do not check their order; GetVarNodeInfoList returns an empty
        ''' list when the start is not before the end.
        ''' </summary>
        Public Property SelectedStartTime() As Double
            Get
                Return Me.selStartTime
            End Get
            Set(ByVal value As Double)
                Me.selStartTime = value
            End Set
        End Property

        Public Property SelectedEndTime() As Double
            Get
                Return Me.selEndTime
            End Get
            Set(ByVal value As Double)
                Me.selEndTime = value
            End Set
        End Property

        ''' <summary>
        ''' GetAvailableDatePeriods uses this unit to decide which date periods are offered.
        ''' </summary>
        Public Property ModelTimeUnit() As String
            Get
                Return Me.timeUnit
            End Get
            Set(ByVal value As String)
                Me.timeUnit = value
            End Set
        End Property
#End Region
    End Class
#End Region
End Namespace
