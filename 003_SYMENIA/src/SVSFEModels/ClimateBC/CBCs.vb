' Builds the point lists that interpolate the n-factor over time, turning step-function tables
' into pairs of points around each change, and it converts units for the snow cover, crust and
' thermosyphon settings. Many properties here return Nothing from Get and only act in Set, so they
' serve as input hooks that map incoming values onto current fields. For example, the evaporation
' type string sets the flag that decides whether actual-evaporation records overwrite the
' potential list. CloneContainerSet snapshots every section of a CBC through its Clone methods,
' and SetFromCloneSet writes them back in the same order. ClimateCrust holds crust settings and
' creates its physical and osmotic parts on first access.
Imports SYMENIA.Utilities
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.Model

Namespace SVSFEModels.ClimateBC
Partial Public Class Climate
  Partial Public Class CBC

    ''' <summary>
    ''' Returns the largest time in the n-factor table by sorting the collected x values and taking
    ''' the last one, or 0 when the table cannot be read.
    ''' </summary>
    Public Function GetMaxTimeNFactor() As Double
      Dim x_values As New ArrayList
      Dim y_values As New ArrayList
      If ReadNFactorTableData(x_values, y_values) Then
        If SYMENIAUtilities.Algorithms.BubbleSort(x_values.Count, x_values) Then
          Return x_values.Item(x_values.Count - 1)
        End If
      Else
        Return 0
      End If
    End Function

    ''' <summary>
    ''' Fills the parallel lists with one or two points per distinct record and stops with False at
    ''' the first record that fails, leaving the lists partly filled. When a repeat flag is set, the
    ''' walk runs over the virtual (repeated) index range rather than just the stored records.
    ''' </summary>
    Public Function ReadNFactorTableData(ByRef x_values As ArrayList, ByRef y_values As ArrayList) As Boolean
      If Me.NFACTORDataList.Count < 2 Then Return False

      Dim maxIndex As Integer
      Dim Flagnewmethod As Boolean = False
      If RepeatAllClimateData Or RepeatNFactorData Then
        maxIndex = GetMaxVirtualNFactorIndex(True)
        Flagnewmethod = True
      Else
        maxIndex = Me.NFACTORDataList.Count - 1
      End If
      ' Starts below any real time so that the first record is not taken for a duplicate of an
      ' earlier one.
      Dim preTime As Double = -1

      For i As Integer = 0 To maxIndex
        If Not ReadSingleNFactorTableRecord(i, x_values, y_values, preTime, Flagnewmethod) Then Return False
      Next i

      Return True

    End Function


    ''' <summary>
    ''' Appends the interpolation points for record i and advances preTime, which carries the last
    ''' accepted time between calls. It returns True for skipped duplicates so that the caller's
    ''' loop continues.
    ''' </summary>
    Private Function ReadSingleNFactorTableRecord(ByVal i As Integer, ByRef x_values As ArrayList, ByRef y_values As ArrayList, Optional ByRef preTime As Double = 0, Optional ByVal flagRepeat As Boolean = False) As Boolean
      Dim nfac_data As NFACTOR_DATA
      Dim nfac_dataNext As NFACTOR_DATA
      Dim Deltatime As Double
      If Me.NFACTORDataList.Count = 0 Then
        Return False
      End If

      ' The bound comes from the class's own repeat flags, whatever flagRepeat says.
      Dim maxNFactorIndex As Integer = GetMaxVirtualNFactorIndex(True)
      If i > maxNFactorIndex Then
        Return False
      End If

      nfac_data = Me.ReadVirtualNFactorTableRecord(i, True, flagRepeat)

      ' Skips a record that repeats the time already taken.
      If preTime = nfac_data.Time Then Return True
      nfac_dataNext = Me.ReadVirtualNFactorTableRecord(i + 1, True, flagRepeat)

      ' Of a run of equal times only the last record is kept. With times 0, 5, 5 and 10, index 1
      ' is skipped because its next record also has time 5, and index 2 is accepted.
      If nfac_dataNext.Time = nfac_data.Time Then Return True
      preTime = nfac_data.Time
      ' Linear and spline tables use the records as they stand, one point each.
      If NFactorType = INTERPOLATION_METHOD.LINEAR OrElse NFactorType = INTERPOLATION_METHOD.SPLINE Then
        x_values.Add(nfac_data.Time)
        y_values.Add(nfac_data.nfactor)

      ElseIf NFactorType = INTERPOLATION_METHOD.STEP_FUNCTION Then
        ' The first step point goes in unchanged because there is no earlier value to jump from.
        If i = 0 Then 'firt record
          x_values.Add(nfac_data.Time)
          y_values.Add(nfac_data.nfactor)
        ElseIf i = maxNFactorIndex Then
          ' For the last record, nfac_dataNext holds the earlier record from
          ' ReadPreviousDistinctRecord, not the following one.
          nfac_dataNext = ReadPreviousDistinctRecord(Of NFACTOR_DATA)(i, Me.NFACTORDataList, flagRepeat)
          Deltatime = (nfac_data.Time - nfac_dataNext.Time) / 10 / 2  '/10 IS USED TO MOVE POINT 1 DECIMAL PLACE TO THE RIGHT AND /2 IS FOR THE MID INCREMENT OF VALUES
          ' Example: earlier record at time 10 with n-factor 0.5 and last at 20 with 0.9 give a
          ' delta of 10/20 = 0.5, which adds (19.5, 0.5) and (20, 0.7), so the table ends half way
          ' up the final jump.
          x_values.Add(nfac_data.Time - Deltatime)
          x_values.Add(nfac_data.Time)
          y_values.Add(nfac_dataNext.nfactor)
          y_values.Add(nfac_dataNext.nfactor + (nfac_data.nfactor - nfac_dataNext.nfactor) / 2)
        Else
          ' For an inner record the step becomes a short ramp from the earlier record's value to
          ' this one's, centred on this record's time.
          nfac_dataNext = ReadPreviousDistinctRecord(Of NFACTOR_DATA)(i, Me.NFACTORDataList, flagRepeat)

          Dim nfac_dataAfter As NFACTOR_DATA = Me.ReadVirtualNFactorTableRecord(i + 1, True, flagRepeat)

          ' The narrower of the two neighbouring gaps sets the ramp width, so both inserted points
          ' stay inside the intervals. Example: times 10, 20 and 24 give gaps of 10 and 4, so the
          ' delta is 4/20 = 0.2 and the points are (19.8, earlier value) and (20.2, this value).
          If nfac_data.Time - nfac_dataNext.Time < nfac_dataAfter.Time - nfac_data.Time Then
            Deltatime = (nfac_data.Time - nfac_dataNext.Time) / 10 / 2  '/10 IS USED TO MOVE POINT 1 DECIMAL PLACE TO THE RIGHT AND /2 IS FOR THE MID INCREMENT OF VALUES
          Else
            Deltatime = (nfac_dataAfter.Time - nfac_data.Time) / 10 / 2
          End If

          x_values.Add(nfac_data.Time - Deltatime)
          x_values.Add(nfac_data.Time + Deltatime)
          y_values.Add(nfac_dataNext.nfactor)
          y_values.Add(nfac_data.nfactor)
        End If

      End If


      Return True
    End Function
    ''' <summary>
    ''' Reads entry i of the n-factor table through the shared generic reader, which handles the
    ''' virtual and repeated indexing.
    ''' </summary>
    Public Function ReadVirtualNFactorTableRecord(ByVal i As Integer, Optional ByVal flagNewMethod As Boolean = False, Optional ByVal flagRepeat As Boolean = False) As NFACTOR_DATA
      Return ReadVirtualTableRecord(Of NFACTOR_DATA)(i, Me.NFACTORDataList, flagNewMethod, flagRepeat)
    End Function

    ''' <summary>
    ''' Repetition is on when either the all-climate or the n-factor repeat flag is set.
    ''' </summary>
    Public Function GetMaxVirtualNFactorIndex(Optional ByVal flagNewMethod As Boolean = False) As Integer
      Return GetMaxVirtualTableIndex(Of NFACTOR_DATA)((Me.RepeatAllClimateData Or Me.RepeatNFactorData), Me.NFACTORDataList, flagNewMethod)
    End Function

    ''' <summary>
    ''' Collects all the materials that match the CBC index in the list of materials that are applied to the model.
    ''' </summary>
    ''' <param name="svDataSource"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAppliedCBCMaterialList(ByVal svDataSource As SYMENIAFrontEndModelSource) As IList(Of SVSFEModels.Materials.OneSoil)

      ' Result list of the applied materials that belong to this CBC.
      Dim matList As List(Of SYMENIA.SVSFEModels.Materials.OneSoil)
      Dim appMatList As IList(Of SYMENIA.SVSFEModels.Materials.OneSoil) = svDataSource.GetModelAppliedMaterials
      Dim matArray As ArrayList = New ArrayList

      ' Collects into matArray the soil indices that the SVFLUX application ties to this CBC's
      ' index.
      Get_AppliedCBCMaterialArray(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, svDataSource, Me.CBCIndex, matArray)
      matList = New List(Of SVSFEModels.Materials.OneSoil)
      ' Filters the model's applied materials by soil index, so the result keeps the model's order
      ' and holds only materials that are applied.
      For Each asoil As SVSFEModels.Materials.OneSoil In appMatList
        If matArray.Contains(asoil.SoilIndex) = True Then
          matList.Add(asoil)
        End If
      Next
      Return matList

    End Function


    ''' <summary>
    ''' Passes the conversion to each part that owns unit-bearing values; only the snow cover gets
    ''' the data source.
    ''' </summary>
    Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String, Optional ByVal svDataSource As SYMENIAFrontEndModelSource = Nothing)

      Me.SnowCover.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit, svDataSource)
      Me.Crust.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
      Me.ThermoSyphonProp.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
    End Sub
    ''' <summary>
    ''' Makes a name unique to this boundary, for example "CT" with CBCIndex 3 gives "CT_3".
    ''' </summary>
    Public Function GetBCVarName(varName As String) As String
      Return varName & "_" & Me.CBCIndex
    End Function

    ''' <summary>
    ''' The setter copies the limits, then picks the performance method from the option. A numeric
    ''' UserPerf becomes a constant, and any other text, including Nothing, becomes an expression.
    ''' Options other than the two handled leave the method unchanged.
    ''' </summary>
    Public Property CBCThermosyphon As Climate.CBC_THERMOSYPHON
      Get
        Return Nothing
      End Get
      Set(value As Climate.CBC_THERMOSYPHON)
        Me.ThermoSyphonProp.MaxAirTemperature = value.MaxAirT
        Me.ThermoSyphonProp.MinTemperatureDiff = value.MinDiff
        If value.Performance = Climate.HEAT_REMOVAL_OPTIONS.USER_DEFINED_CONSTANT_OR_EQUATION Then
          If value.UserPerf IsNot Nothing AndAlso SYMENIAUtilities.Validator.ValidateNumber(value.UserPerf) Then
            Me.ThermoSyphonProp.PerformanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.Constant
            Me.ThermoSyphonProp.PerformanceConstant = value.UserPerf
          Else
            Me.ThermoSyphonProp.PerformanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.Expression
            Me.ThermoSyphonProp.PerformanceExpression = value.UserPerf
          End If
        ElseIf value.Performance = Climate.HEAT_REMOVAL_OPTIONS.ARTIC_FOUNDATIONS_METHOD Then
          Me.ThermoSyphonProp.PerformanceMethod = THERMOSYPHON_PERFORMANCE_METHOD.ArticFoundationsInc
          Me.ThermoSyphonProp.RadiatorSize = value.RadSize
        End If


      End Set
    End Property
    ''' <summary>
    ''' Maps a type name to a potential and actual evaporation method pair. The two "Actual_" names
    ''' also set the Old flags that the actual-data list setter checks. Unrecognised names change
    ''' nothing.
    ''' </summary>
    Public Property EBCType As String

      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        If value = "Actual_Constant_Expression" Then
          Me.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.EqualsPE
          Me.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Expression
          Me.OldAEExp = True
        ElseIf value = "Actual_Data" Then
          Me.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.EqualsPE
          Me.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Data
          Me.OldAEData = True
        ElseIf value = "Potential_Constant_Expression" Then
          Me.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Expression
          Me.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Limiting_Equation
        ElseIf value = "Potential_Data" Then
          Me.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Data
          Me.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Limiting_Equation
        ElseIf value = "Potential_Penman" Then
          Me.CurrentPotentialEvapMethod = POTENTIAL_EVAP_METHOD.Potential_Penman
          Me.CurrentActualEvapMethod = ACTUAL_EVAP_METHOD.Wilson_Limiting_Equation
        End If
      End Set
    End Property

#Region "Old Verson EBC Actual Evap Data"

    ''' <summary>
    ''' Each actual record becomes a potential record with AE copied into PE. The existing potential
    ''' list is replaced only when OldAEData is set or the list is empty, so the result depends on
    ''' whether EBCType was set before this property.
    ''' </summary>
    <Xml.Serialization.XmlArray("EBC_Actual_Data_List"), Xml.Serialization.XmlArrayItem("EBC_Actual_Data", GetType(Climate.EBC_Actual_DATA))> Public Property EBC_Actual_Data_List() As EBC_Actual_DATA()

      Get 'NOly for reader
        Return Nothing
      End Get
      Set(ByVal value As EBC_Actual_DATA())
        If value.Length > 0 Then
          If Me.OldAEData OrElse Me.EBCPotentialDataList.Count = 0 Then
            Me.EBCPotentialDataList = New ArrayList
            Dim potentialData As Climate.EBC_Potential_DATA
            Dim actualData As EBC_Actual_DATA
            For i As Integer = 0 To value.Length - 1
              potentialData = New Climate.EBC_Potential_DATA
              actualData = value(i)
              potentialData.Time = actualData.Time
              potentialData.PE = actualData.AE
              Me.EBCPotentialDataList.Add(potentialData)
            Next
          End If
        End If
      End Set
    End Property

#End Region

    ''' <summary>
    ''' Serialised as an XML array whose elements are written as EBC_Potential_DATA items.
    ''' </summary>
    <Xml.Serialization.XmlArray("EBC_Potential_Data_List"), Xml.Serialization.XmlArrayItem("EBC_Potential_Data", GetType(Climate.EBC_Potential_DATA))> Public EBCPotentialDataList As ArrayList

    ''' <summary>
    ''' Stores into the private field only, and the getter still returns Nothing.
    ''' </summary>
    Public Property EBCActualSimple As Climate.EBC_Actual_Simple
      Get
        Return Nothing
      End Get
      Set(ByVal value As Climate.EBC_Actual_Simple)
        _EBCActualSimple = value
      End Set
    End Property


    ''' <summary>
    ''' The crust setters below convert text with CSng or CBool, which follow the current culture
    ''' and throw InvalidCastException on text that is not a number.
    ''' </summary>
    Public Property crustStartTime() As String
      Get
        Return Nothing
      End Get
      Set(ByVal Value As String)
        ' Sets the start time of the physical crust.
        Me.Crust.PhysicalCrust.CrustStartTime = CSng(Value)
      End Set
    End Property

    Public Property crustCompleteTime() As String
      Get
        Return Nothing
      End Get
      Set(ByVal Value As String)
        ' Sets the time at which the physical crust is complete.
        Me.Crust.PhysicalCrust.CrustCompleteTime = CSng(Value)
      End Set
    End Property

    Public Property crustCoverage() As String
      Get
        Return Nothing

      End Get
      Set(ByVal Value As String)
        ' Sets the physical crust's coverage value.
        Me.Crust.PhysicalCrust.CrustCoverage = CSng(Value)
      End Set
    End Property
    Public Property CrustApply() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        ' CBool accepts "True" or "False", and numeric text where any non-zero value becomes True.
        Me.Crust.IsApplied = CBool(value)
      End Set
    End Property
    Public Property OsmoticSuction() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        ' Osmotic suction is stored as the osmotic crust's constant.
        Me.Crust.OsmoticCrust.OsmoticConstant = CSng(value)
      End Set
    End Property

    ''' <summary>
    ''' Backing field for EBCActualSimple, written only by its setter.
    ''' </summary>
    Private _EBCActualSimple As Climate.EBC_Actual_Simple

#Region "Climate Crusts"


    ''' <summary>
    ''' Copies only the crust method and the minimum precipitation from the incoming crust, and
    ''' ignores its other settings.
    ''' </summary>
    Public Property CurrentCrust() As ClimateCrust
      Get
        Return Nothing
      End Get
      Set(ByVal value As ClimateCrust)
        Me._crust.CrustMethod = value.CrustMethod
        Me._crust.PhysicalCrust.MinPreciResolvedCrust = value.PhysicalCrust.MinPreciResolvedCrust

      End Set
    End Property
#End Region

#Region "CBCContainer"

    ''' <summary>
    ''' Crust instance that CurrentCrust writes into.
    ''' </summary>
    Private _crust As ClimateCrust


    ''' <summary>
    ''' Holds the general settings of one CBC for the clone set.
    ''' </summary>
    Public Class MiscContainer
      Public CBCIndex As Integer
      Public CBCName As String
      Public RepeatAllClimateData As Boolean
      Public AEOffTWidth As Single
      Public CBCType As CBC_DATA_TYPE
      Public EvapOffDuringPrec As Boolean
      ''' <summary>
      ''' Sized to three entries by the constructor.
      ''' </summary>
      Public TimeAtDailyMaxMinValue() As Single ' incase daily data is provided for precipitation & PE
      Public Latitude, Longitude As Integer
      Public MaxSnowT As Single
      Public MinRainT As Single
      Public StartDate As DateTime
      Public ThermosyphonProp As ThermosyphonProperties


      ''' <summary>
      ''' ReDim with upper bound 2 gives indices 0 to 2.
      ''' </summary>
      Public Sub New()
        ReDim TimeAtDailyMaxMinValue(2)
      End Sub

    End Class

    ''' <summary>
    ''' Holds the precipitation and runoff settings of a CBC, together with its data lists.
    ''' </summary>
    Public Class FBCContainer
      Public IncludePrec As Boolean
      Public FBCType As INTERPOLATION_METHOD
      Public FBCSimple As FBC_SIMPLE
      Public CorrectionOption As FBC_CORRECTION_OPTIONS
      Public DIType As FBC_DIType
      Public Tolerance As Single
      Public IStart, IEnd, DailyTolerance, TDiscretization, PrecSTEPTolerance As Single
      'runoff
      Public ApplyRunoff As Boolean
      Public RCF As Integer
      Public TransitionWidth, PondHeight As Double
      Public ROCorrectionOption As RO_CORRECTION_OPTIONS
      Public ROGradientDepth As Double

      Public DataList, DailyDataList As ArrayList
      Public RepeatData As Boolean
      Public RepeatDailyData As Boolean
    End Class

    Public Class CrustContainer
      Public Crust As ClimateCrust
      Public Sub New()

      End Sub

    End Class

    Public Class CTContainer
      Public CTType As INTERPOLATION_METHOD
      Public ApplyCTOffset As Boolean
      Public MaxCTOffset As Single
      Public MinCTOffset As Single
      Public CTSimple As CT_SIMPLE
      Public CTDataList As ArrayList
      Public CTMinMaxDataList As ArrayList
      Public RepeatCTData As Boolean
      Public RepeatCTMinMaxData As Boolean

    End Class

    Public Class RHAContainer
      Public RHAType As INTERPOLATION_METHOD
      Public ApplyRHOffset As Boolean
      Public MaxRHOffset As Single
      Public MinRHOffset As Single
      Public Suction_Cutoff As Single
      Public RHASimple As RHA_SIMPLE
      Public RHADataList As ArrayList
      Public RHAMinMaxDataList As ArrayList
      Public RepeatRHAData As Boolean
      Public RepeatRHAMinMaxData As Boolean

    End Class

    Public Class WindContainer
      Public WindType As INTERPOLATION_METHOD
      Public ApplyWindOffset As Boolean
      Public WindScale1 As Single
      Public WindScale2 As Single
      Public WindSimple As Wind_SIMPLE
      Public WindDataList As ArrayList
      Public WindMinMaxDataList As ArrayList
      Public RepeatWindData As Boolean
      Public RepeatWindMinMaxData As Boolean

    End Class

    Public Class ThornthwaiteContainer
      Public ThornthwaiteScale1 As Single
      Public ThornthwaiteScale2 As Single
      Public ThornthwaiteScale3 As Single
      Public ThornthwaiteScale4 As Single
      Public RepeatThornthwaiteData As Boolean
      Public ThornthwaiteSimple As THORNTHWAITE_DATA
      Public ThornthwaiteDataList As ArrayList

    End Class

    Public Class QNContainer
      Public QNType As INTERPOLATION_METHOD
      Public ApplyQNOffset As Boolean
      Public QNScale1 As Single
      Public QNScale2 As Single
      Public QNSimple As QN_SIMPLE
      Public QNDataList As ArrayList
      Public QNDetailedDataList As ArrayList
      Public RepeatQNData As Boolean
      Public RepeatQNDetailedData As Boolean

    End Class

    Public Class EBCContainer
      Public IncludeEvap As Boolean
      Public CurrentActualEvapMethod As ACTUAL_EVAP_METHOD
      Public CurrentPotentialEvapMethod As POTENTIAL_EVAP_METHOD
      Public PEConstant As Single
      Public OldAEData, OldAEExp As Boolean

      Public SmoothPEWeight As Single
      Public RepeatEBCPotentialData As Boolean
      Public EBCPotentialDataList As ArrayList
      Public EBCPenman As EBC_Penman
      Public EBCPotentialSimple As EBC_Potential_Simple
      Public EBCActualSimple As EBC_Actual_Simple
      Public PETransition As Single
    End Class

    Public Class ETContainer
      Public IncludeET As Boolean
      Public LAIFunctionType As DATA_SOURCE_TYPE
      Public LAIType As LAI_OPTIONS
      Public StartET As Single
      Public EndET As Single
      Public IntervalET As Single
      Public LAIExpression As String
      Public LAIConstant As Single
      Public IncludeDeadLAI As Boolean
      Public DeadLAIFunctionType As DATA_SOURCE_TYPE
      Public DeadLAIExpression As String
      Public PLFType As DATA_SOURCE_TYPE
      Public WiltingPoint As Single
      Public LimitingPoint As Single
      Public PLFExpression As String
      Public PLFConstant As Single
      Public RootDepthMethod As ROOT_DEPTH_METHOD ' INT.EQ.1 USED TRIANGULAR 
      Public RootDepthType As DATA_SOURCE_TYPE '1.PRE-DEFINED FUNCTION; 2 CONSTANT OR EXPRESSION; 3 DATA 
      Public RootDepthExpression As String
      Public RootDepthConstant As Single
      Public RootTopType As DATA_SOURCE_TYPE
      Public RootTopExpression As String
      Public RootTopConstant As Single

      Public EBCDeadLAIDataList, EBCLAIDataList, EBCPLFDataList As ArrayList
      Public EBCRootDepthDataList, EBCRootTopDataList As ArrayList
      Public RepeatEBCLAIData As Boolean
      Public RepeatRootDepthData As Boolean
      Public RepeatRootTopData As Boolean
    End Class


    ''' <summary>
    ''' Holds the n-factor settings, including the table that the reading methods above walk.
    ''' </summary>
    Public Class NFactorContainer
      Public NFactor As Single
      Public SmoothWeight As Single
      Public NFACTORType As INTERPOLATION_METHOD
      Public NFactorExpression As String
      Public NFACTORDataList As ArrayList
      Public RepeatNFactorData As Boolean
      Public NFACTOR_LIMIT As NFACTORLIMIT_LIST
      Public NFACTOR_AIR_TRIGGER_VALUE As Single
      Public NFACTOR_TRANS_WIDTH As Single
    End Class

    <Serializable()> Public Enum NFACTORLIMIT_LIST
      NONE
      LARGER_THAN
      SMALLER_THAN
    End Enum

    Public Class SnowCoverContainer
      Public SnowCover As Snow.SnowCover
    End Class


    Public Class ConvectionBCContainer
      Public ConvectionBC As Boundary.ConvectionBoundary
      Public ConvectionApplied As Boolean

    End Class

    Public Class RadiationBCContainer
      Public RadiationBC As Boundary.RadiationBoundary
      Public RadiationApplied As Boolean
    End Class

    ''' <summary>
    ''' Captures every section of a CBC so that SetFromCloneSet can restore them later.
    ''' </summary>
    Public Class CloneContainerSet
      Public miscContainer As MiscContainer
      Public fbcContainer As FBCContainer
      Public crustContainer As CrustContainer
      Public ctContainer As CTContainer
      Public rhaContainer As RHAContainer
      Public windContainer As WindContainer
      Public qnContainer As QNContainer
      Public ebcContainer As EBCContainer
      Public etContainer As ETContainer
      Public nFactorContainer As NFactorContainer
      Public convectionBCContainer As ConvectionBCContainer
      Public snowCoverContainer As SnowCoverContainer
      Public radiationBCContainer As RadiationBCContainer
      Public thornthwaiteContainer As ThornthwaiteContainer

      Public modelSettings As SVSFEModelSettings

      ''' <summary>
      ''' Each Clone method of the given CBC fills one container.
      ''' </summary>
      Public Sub New(ByVal cbc As CBC)

        miscContainer = cbc.CloneMisc()
        fbcContainer = cbc.CloneFBC()
        crustContainer = cbc.CloneCrust()
        ctContainer = cbc.CloneCT()
        rhaContainer = cbc.CloneRHA()
        windContainer = cbc.CloneWind()
        qnContainer = cbc.CloneQN()
        ebcContainer = cbc.CloneEBC()
        etContainer = cbc.CloneET()
        nFactorContainer = cbc.CloneNFactor()
        convectionBCContainer = cbc.CloneConvectionBC()
        snowCoverContainer = cbc.CloneSnowCover()
        radiationBCContainer = cbc.CloneRadiationBC()

        thornthwaiteContainer = cbc.Clonethornthwaite()
        ' Read from the backing field, while SetFromCloneSet writes back through the ModelSettings
        ' property.
        modelSettings = cbc._modelSettings
      End Sub
    End Class

    ''' <summary>
    ''' Restores the sections in the same order as the capture, with the model settings last.
    ''' </summary>
    Public Sub SetFromCloneSet(ByVal cloneSet As CBC.CloneContainerSet)

      SetMisc(cloneSet.miscContainer)
      SetFBC(cloneSet.fbcContainer)
      SetCrust(cloneSet.crustContainer)
      SetCT(cloneSet.ctContainer)
      SetRHA(cloneSet.rhaContainer)
      SetWind(cloneSet.windContainer)
      SetQN(cloneSet.qnContainer)
      SetEBC(cloneSet.ebcContainer)
      SetET(cloneSet.etContainer)
      SetNFactor(cloneSet.nFactorContainer)
      SetConvectionBC(cloneSet.convectionBCContainer)
      SetSnowCover(cloneSet.snowCoverContainer)
      SetRadiationBC(cloneSet.radiationBCContainer)
      SetThornthwaite(cloneSet.thornthwaiteContainer)
      ModelSettings = cloneSet.modelSettings

    End Sub

#End Region

  End Class

End Class

<Serializable()>
Public Class ClimateCrust
  ''' <summary>
  ''' A new crust starts with the osmotic method.
  ''' </summary>
  Private _crustMethod As CrustType = CrustType.Osmotic
  Private _isApplied As Boolean
  Private _physicalCrust As PhysicalCrustProperties
  Private _osmoticCrust As OsmoticProperties
  ''' <summary>
  ''' Whether the crust is applied at all, set from text through CrustApply.
  ''' </summary>
  Public Property IsApplied As Boolean
    Get
      Return _isApplied
    End Get
    Set(value As Boolean)
      _isApplied = value
    End Set
  End Property
  Public Property CrustMethod() As CrustType
    Get
      Return _crustMethod
    End Get
    Set(ByVal value As CrustType)
      _crustMethod = value
    End Set
  End Property

  ''' <summary>
  ''' The getter creates the object when it is empty, so it never returns Nothing, even after
  ''' Nothing is assigned.
  ''' </summary>
  Public Property PhysicalCrust As PhysicalCrustProperties
    Get
      If _physicalCrust Is Nothing Then
        _physicalCrust = New PhysicalCrustProperties()
      End If
      Return _physicalCrust
    End Get
    Set(value As PhysicalCrustProperties)
      _physicalCrust = value
    End Set
  End Property

  ''' <summary>
  ''' Created on first read in the same way as PhysicalCrust.
  ''' </summary>
  Public Property OsmoticCrust As OsmoticProperties
    Get
      If _osmoticCrust Is Nothing Then
        _osmoticCrust = New OsmoticProperties()
      End If
      Return _osmoticCrust
    End Get
    Set(value As OsmoticProperties)
      _osmoticCrust = value
    End Set
  End Property

  ''' <summary>
  ''' Pairs each crust type with its display key.
  ''' </summary>
  Public Shared Function GetCrustOptions() As SVOptions(Of CrustType)
    Return New SVOptions(Of CrustType) From {
      {CrustType.Osmotic, "OsmoticCrust"},
      {CrustType.Physical, "PhysicalCrust"}
    }
  End Function

  ''' <summary>
  ''' The expression option is offered only when the model's application is SVHEAT. Constant and
  ''' linear time data are always listed.
  ''' </summary>
  Public Shared Function GetOsmoticOptions(ByVal theModel As LanroRenModel) As SVOptions(Of OSMOTIC_METHOD)
    Dim retOptList As New SVOptions(Of OSMOTIC_METHOD)
    retOptList.Add(OSMOTIC_METHOD.Constant, "TR_Constant")
    retOptList.Add(OSMOTIC_METHOD.Linear_Time_Data, "DataLinear")
    If theModel.ApplicationID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
      retOptList.Add(OSMOTIC_METHOD.Expression, "TR_Expression")
    End If
    Return retOptList
  End Function

  ''' <summary>
  ''' Does nothing when both units already match. Otherwise it converts both crust kinds, which
  ''' creates any part that is still empty.
  ''' </summary>
  Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
    If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
      Me.OsmoticCrust.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
      Me.PhysicalCrust.ConvertUnit(oldUnit, oldTimeUnit, newUnit, newTimeUnit)
    End If
  End Sub

  ''' <summary>
  ''' Validates the physical crust only for the Physical method; every other method value validates
  ''' the osmotic crust.
  ''' </summary>
  Public Function Validate(climateBC As Climate.CBC) As Boolean
    If CrustMethod = CrustType.Physical Then
      Return PhysicalCrust.Validate(climateBC)
    End If
    Return OsmoticCrust.Validate(climateBC)
  End Function

  ''' <summary>
  ''' Writes the same threshold that CurrentCrust copies, converted with CSng.
  ''' </summary>
  Public Property PrecipitationThreshold() As String
    Get
      Return Nothing
    End Get
    Set(ByVal Value As String)
      Me.PhysicalCrust.MinPreciResolvedCrust = CSng(Value)
    End Set
  End Property

End Class

End Namespace
