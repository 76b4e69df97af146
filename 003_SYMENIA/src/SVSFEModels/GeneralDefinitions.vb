' Nested settings classes hold per-plot options, project and PDF page details, and model-wide
' solver settings. PLOT_SETTINGS turns its time option and the data source's solver, stage list
' and model times into the list of times to plot, and picks per-package output variables for
' acumesh files. G_MODEL_SETTINGS pairs typed properties marked XmlIgnore with string "FromSVM"
' properties bound to XML elements. Both kinds write the same backing fields, and invalid values
' fall back to defaults. Unset numbers are held as -1, NaN or Single.MinValue, depending on the
' field.
Imports SYMENIA.SVSFEModels.OBJECTPropertyCls
Imports SYMENIA.SVSFEModels.porousMaterial
Imports System.Drawing
Imports SYMENIA.PLXDOTNETAPI.General
Imports SYMENIA.PLXDOTNETAPI.General.PlxFile
Imports SYMENIA.PLXDOTNETAPI.Solvers
Imports System.Xml.Serialization
Imports SYMENIA.GlobalSettings

Namespace SVSFEModels

Partial Public Class GeneralDEF
#Region "Nested Class define SYMENIA Model properties and settings"
	Partial Public Class PLOT_SETTINGS
		''' <summary>
		''' NONE is 0, so a field of this enum type that is never assigned reads as NONE.
		''' </summary>
		Public Enum PLOT_SOLVER_OPTIONS
			NONE = 0
			DISPLAY_AND_SAVE = 1
			DISPLAY = 2
			WRITETXTONLY = 3
			PLOTOFF = 4 'abstraction of plot marking. PLOT_SETTINGS considered for point entities only
		End Enum

    Public PlotSoftwareID As SYMENIA_SOFTWARE = SYMENIA_SOFTWARE.NULL 'Identifier of SYMENIA software package (SVFLUX, SVSOLID, SVHEAT, etc..)
    Public PlotType As PLOT_TYPES = PLOT_TYPES.Output_File
    Public TypeIndex As PLOT_INDEX = PLOT_INDEX.NONE 'contains entityIndex of the of SVExtentionPoint/SVExtentionRegion or outputfile index.
		Private _Variable As String = ""
		Public PlotSection As Boolean = True
		Public MonitorSection As Boolean = False 'monitor plot marking
		Public TimeOption As TIME_OPTIONS = TIME_OPTIONS.MODEL_STARTANDEND_TIMES
		Public MinMaxOption As MINMAX_OPTIONS = MINMAX_OPTIONS.MAXIMUM
		Public Plot_MinData As Single
		Public Plot_MaxData As Single
		Public Cycle As Integer = 1
		''' <summary>
		''' -1 marks StartTime, TimeIncrement and EndTime as not set; PlotTimeOutsideModelTimeRange
		''' tests StartTime and EndTime against -1 before using them.
		''' </summary>
		Public StartTime As Double = -1
		Public TimeIncrement As Double = -1
		Public EndTime As Double = -1
		Public IncludeStageTimes As Boolean = False
		Public IncludeAdvancedTime As Boolean = False
		Public ObservationPtsMarked() As Integer
    Public RegionID As Integer = -1 'field is redfined as a possible Region object index, where selected elements are stored in another file and not a historypoint file
		Public BoundaryID As Integer = -1 ' field is redefined as a possible boundary object index, where selected elements as a possible boundary sets are stored in another file and not a historypoint file
    Public p3DOption As SURFACE_3D_OPTIONS = SURFACE_3D_OPTIONS.plane
    Public Surface As Double = Double.MinValue
    Public OnSurface As Integer = -1 'fldDepth index
    Public OnLayer As Integer = -1 'fldDepth index
    Public ElevationPlotRangeOption As ELEVATIONPLOT_RANGE_OPTIONS = ELEVATIONPLOT_RANGE_OPTIONS.CUSTOM
    Public XGridLines As Integer = -1
    Public YGridLines As Integer = -1
    Public ZGridLines As Integer = -1
    Public _IncludeFile As Boolean = True 'include file option in output
    Public MaxDataLimit As Single = System.Single.MinValue
    Public MinDataLimit As Single = System.Single.MinValue
    Public IsDefault As Boolean = False

    Public ShowHistoryPoint As Boolean = True


    'boundary plot stuff (prec, evp, etc)
    'PointLocationStatus is used for point data based constitutive properties. 
    'Scalar terms such as saturation, degree of sat, and effective stress are constant throughout an element.
    'Therefore, they are specified to be at the center of the element. Given the scalar terms are one point per element,
    'There is no element extrapolation
    Public PointLocationStatus As POINTLOCATION_STATUS = POINTLOCATION_STATUS.FIXED
    Public StagedTopNodeInterpretation As STAGED_TOPNODE_INTERPRETATION = STAGED_TOPNODE_INTERPRETATION.SIMULATEDNODE

    'suction plot stuff
    Public SoilIndex As Integer = -1 'SVFLUX
    Public RightAnswer As Single = System.Single.MinValue
    Public Tolerance As Single = 8.0 'From SVSuction.cls (implied Constant)
    Public SELECTED As Boolean = False

    'stream/seep stuff
    Public ObservedHead As Single = System.Single.MinValue
    Public PestWeight As Single = 1.0
    Public PestObservedValue As Single = System.Single.MinValue

    'SVVAULTFlow multiplication factor
    Public MultiplicationFactor As Single = 1.0

    'Model Verification Option data in parts
    Public CalibrationOption As CALIBRATION_OPTIONS = CALIBRATION_OPTIONS.NONE

    Public VerificationOption As VERIFICATION_OPTIONS = VERIFICATION_OPTIONS.NONE

    ''' <summary>
    ''' The solver checks run before the time option is looked at. So a steady GP or FEHM run
    ''' returns stage or step indices, whatever TimeOption holds. A TimeOption outside both option
    ''' groups returns Nothing rather than an empty list, and callers must allow for that.
    ''' </summary>
    Public Function RequestedTimeList(SVDataSource As SYMENIAFrontEndModelSource) As List(Of Double)

      RequestedTimeList = New List(Of Double)

      If SVDataSource.CurrentSolver = SOLVER.GP AndAlso SVDataSource.TransientProblem = False Then
        ' With N stages this adds 0 through N inclusive, N+1 entries: 3 stages give 0,1,2,3. A
        ' missing or empty stage list returns an empty list.
        If Not IsNothing(SVDataSource.GlobalModelSettings.StageInfoList) AndAlso SVDataSource.GlobalModelSettings.StageInfoList.Count > 0 Then
          'plot all stages (also sp?)
          For i = 0 To SVDataSource.GlobalModelSettings.StageInfoList.Count
            RequestedTimeList.Add(i)
          Next
          RequestedTimeList.Sort()
        End If
        Return RequestedTimeList
      End If

      If SVDataSource.CurrentSolver = SOLVER.FEHM AndAlso SVDataSource.TransientProblem = False Then
        ' A steady FEHM run always yields exactly the two entries 0 and 1.
        For i = 0 To 1
          RequestedTimeList.Add(i)
        Next
        Return RequestedTimeList
      End If

      If HasStartIncEndTimesOption() Then
        Dim dStartTime As Double
        Dim dEndTime As Double
        ' With MODEL_STARTANDEND_TIMES only the start and end come from the model; the step below
        ' still uses this object's own TimeIncrement.
        If Me.TimeOption = TIME_OPTIONS.MODEL_STARTANDEND_TIMES Then
          dStartTime = SVDataSource.GlobalModelSettings.ModelSettings.StartTime
          dEndTime = SVDataSource.GlobalModelSettings.ModelSettings.EndTime
        ElseIf Me.TimeOption = TIME_OPTIONS.START_INCREMENT_END_TIMES Then
          dStartTime = Me.StartTime
          dEndTime = Me.EndTime
        End If

        Dim timeval As Double = dStartTime
        ' Each step is rounded to 4 decimals so repeated additions such as 0.1 do not drift,
        ' because the Contains checks below compare doubles exactly. An increment that rounds to
        ' zero or less adds only the start time. With start 0, end 10 and increment 3 the loop
        ' adds 0,3,6,9.
        While (timeval <= dEndTime)
          RequestedTimeList.Add(timeval)
          If (Math.Round(Me.TimeIncrement, 4) <= 0) Then
            Exit While
          End If
          timeval = Math.Round(timeval + Me.TimeIncrement, 4)
        End While

        ' The end time is appended when the steps miss it: in the example above 10 follows 9. The
        ' list stays ascending, because every looped value is at most the end.
        If (Not RequestedTimeList.Contains(dEndTime)) Then
          RequestedTimeList.Add(dEndTime)
        End If

        'include stage times
        If Me.IncludeStageTimes AndAlso Not IsNothing(SVDataSource.GlobalModelSettings.StageInfoList) AndAlso SVDataSource.GlobalModelSettings.StageInfoList.Count > 0 Then
          ' Stage times are cumulative from the start time, and only non-steady stages advance the
          ' clock. Stages of 5 (transient), 2 (steady) and 3 (transient) from 0 give 5, 5 again,
          ' then 8. The repeated 5 is skipped by Contains.
          Dim dblhistTime As Double = dStartTime

          For Each fromNode In SVDataSource.GlobalModelSettings.StageInfoList
            If (fromNode.bSteady = False) Then
              dblhistTime = Math.Round(dblhistTime + fromNode.Duration, 4)
            End If

            If Not RequestedTimeList.Contains(dblhistTime) Then
              RequestedTimeList.Add(dblhistTime)
            End If

          Next
          RequestedTimeList.Sort()
        End If

        If SVDataSource.CurrentSolver = SOLVER.GP AndAlso SVDataSource.TransientProblem Then
          ' Through the null-conditional chain, a missing settings object makes the test Nothing,
          ' which If treats as false, so critical times are merged only when pseudo-3D analysis is
          ' known to be on.
          If SVDataSource.GlobalModelSettings?.SolidModelSettings?.Pseudo3DAnalysis = True Then
            For Each critTime As Double In SVDataSource.GlobalModelSettings.ModelSettings.CriticalTimeSet
              If Not RequestedTimeList.Contains(critTime) Then
                RequestedTimeList.Add(critTime)
              End If
            Next
            RequestedTimeList.Sort()
          End If
        End If
      ElseIf HasSingleTimeOption() Then
				' A single-time option yields one entry: ONE_TIME uses this object's StartTime,
				' and the other two use the model's start or end.
				If Me.TimeOption = TIME_OPTIONS.ONE_TIME Then
					RequestedTimeList.Add(Me.StartTime)
				ElseIf Me.TimeOption = TIME_OPTIONS.MODEL_START Then
					RequestedTimeList.Add(SVDataSource.GlobalModelSettings.ModelSettings.StartTime)
				ElseIf Me.TimeOption = TIME_OPTIONS.MODEL_END Then
					RequestedTimeList.Add(SVDataSource.GlobalModelSettings.ModelSettings.EndTime)
				End If
			Else
        Return Nothing
      End If

    End Function


    ''' <summary>
    ''' Only when StartTime is set. It returns True if the plot starts after the model ends, or if a
    ''' set EndTime falls before the model starts. With model times 0 to 100, a plot start of 150
    ''' gives True; start 10 with EndTime -1 gives False.
    ''' </summary>
    Public Function PlotTimeOutsideModelTimeRange(dblModelStart As Double, dblModelEndTime As Double) As Boolean

      If Me.StartTime <> -1 Then
        If Me.StartTime > dblModelEndTime Then
          Return True
        End If

        If Me.EndTime <> -1 Then
          If Me.EndTime < dblModelStart Then
            Return True
          End If
        End If
      End If

      Return False

    End Function

    ''' <summary>
    ''' These two options send RequestedTimeList down its stepped-range path.
    ''' </summary>
    Public Function HasStartIncEndTimesOption() As Boolean

      If (Me.TimeOption = TIME_OPTIONS.MODEL_STARTANDEND_TIMES OrElse
          Me.TimeOption = TIME_OPTIONS.START_INCREMENT_END_TIMES) Then
        Return True
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' These three options give a one-entry list in RequestedTimeList. Any option outside this
    ''' group and the one above makes that method return Nothing.
    ''' </summary>
    Public Function HasSingleTimeOption() As Boolean

      If (Me.TimeOption = TIME_OPTIONS.ONE_TIME OrElse
           Me.TimeOption = TIME_OPTIONS.MODEL_START OrElse
           Me.TimeOption = TIME_OPTIONS.MODEL_END) Then
        Return True
      Else
        Return False
      End If

    End Function


    ''' <summary>
    ''' Any plot other than an acumesh output file gets an empty dictionary, not Nothing.
    ''' </summary>
    Public Function GetAcuMeshVarList(SVDataSource As SYMENIAFrontEndModelSource) As Dictionary(Of SYMENIA_SOFTWARE, List(Of String))

			'Gather the variables selected for acumesh file output and put in dictionary
			Dim OutputVarList As New Dictionary(Of SYMENIA_SOFTWARE, List(Of String))
			Dim VarList As List(Of String)

			' Each key is added at most once, so Dictionary.Add cannot meet a duplicate key here.
			If Me.TypeIndex = PLOT_INDEX.ACUMESH_FILE AndAlso Me.PlotType = PLOT_TYPES.Output_File Then

				'SVFlux
        If SVDataSource.HasSVFlux() AndAlso Not OutputVarListSVFlux Is Nothing Then
          VarList = New List(Of String)
          ' Split on commas turns "a,b" into two entries, and an empty string into a single empty
          ' entry, which is still added.
          VarList.AddRange(Me.OutputVarListSVFlux.Split(","c))
          OutputVarList.Add(SYMENIA_SOFTWARE.SVFLUX, VarList)
        End If
        If SVDataSource.HasSVSolid() AndAlso Not OutputVarListSVSolid Is Nothing Then
          VarList = New List(Of String)
          VarList.AddRange(Me.OutputVarListSVSolid.Split(","c))
          OutputVarList.Add(SYMENIA_SOFTWARE.SVSOLID, VarList)
        End If
        If SVDataSource.HasSVSeismic() AndAlso Not OutputVarListSVSeismic Is Nothing Then
          VarList = New List(Of String)
          VarList.AddRange(Me.OutputVarListSVSeismic.Split(","c))
          OutputVarList.Add(SYMENIA_SOFTWARE.SVSEISMIC, VarList)
        End If
        'SVHeat  
        If SVDataSource.HasSVHeat() AndAlso Not OutputVarListSVHeat Is Nothing Then
          VarList = New List(Of String)
          VarList.AddRange(Me.OutputVarListSVHeat.Split(","c))
          OutputVarList.Add(SYMENIA_SOFTWARE.SVHEAT, VarList)
        End If
        'SVAirFlow
        If SVDataSource.HasSVAirFlow() AndAlso Not OutputVarListSVAirFlow Is Nothing Then
          VarList = New List(Of String)
          VarList.AddRange(Me.OutputVarListSVAirFlow.Split(","c))
          OutputVarList.Add(SYMENIA_SOFTWARE.SVAIRFLOW, VarList)
        End If
        'ChemFlux 
        If SVDataSource.HasChemFlux() AndAlso Not OutputVarListChemFlux Is Nothing Then
          VarList = New List(Of String)
          VarList.AddRange(Me.OutputVarListChemFlux.Split(","c))
          OutputVarList.Add(SYMENIA_SOFTWARE.CHEMFLUX, VarList)
        End If

			End If

			Return OutputVarList

		End Function
		''' <summary>
		''' The two lists are cleared in place rather than replaced, so other holders of the same
		''' list objects see them emptied. ExternalVerificationData and the history window fields
		''' are left as they are.
		''' </summary>
		Public Sub RemoveVerificationData()
			If Not IsNothing(Me.VerificationTime) Then Me.VerificationTime.Clear()
			If Not IsNothing(Me.ObservedValueList) Then Me.ObservedValueList.Clear()
			VerificationOption = VERIFICATION_OPTIONS.NONE

		End Sub
    Public ExternalVerificationData As Boolean = False
    Public HISTORY_WINDOW_OPTION As HISTORY_WINDOW_OPTIONS = HISTORY_WINDOW_OPTIONS.NONE
    Public _HISTORY_WINDOW_TIME_INTERVAL As Single = -1
    Public _HISTORY_WINDOW_TIME1 As Single = -1
    Public _HISTORY_WINDOW_TIME2 As Single = -1
    Public _IsHistoryTimeSet As Boolean = False
		'End Model Verification Option

    Public _OutputVarListSVFlux As String = ""
    Public _OutputVarListChemFlux As String = ""
    Public _OutputVarListSVHeat As String = ""
    Public _OutputVarListSVAirFlow As String = ""
    Public _OutputVarListSVSolid As String = ""
    Public _OutputVarlistSVSeismic As String = ""

    ''' <summary>
    ''' Identity rests on six members only: Variable, Title, software, plot type, type index and
    ''' data set index. Two settings that differ in times, limits or flags still compare equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
      If Me Is obj Then
        Return True
      End If

      If obj IsNot Nothing AndAlso TypeOf obj Is PLOT_SETTINGS Then
        Dim other As PLOT_SETTINGS = CType(obj, PLOT_SETTINGS)

        Return (Me.Variable.Equals(other.Variable) AndAlso Me.Title = other.Title AndAlso
                Me.PlotSoftwareID = other.PlotSoftwareID AndAlso Me.PlotType = other.PlotType AndAlso
                Me.TypeIndex = other.TypeIndex AndAlso Me.DataSetIndex = other.DataSetIndex)
      Else
        Return False
      End If

    End Function

    ''' <summary>
    ''' The hash XORs the same members that Equals compares, so equal objects always hash alike. A
    ''' missing Variable or Title is skipped.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer

      Dim hash As Integer = GetType(PLOT_SETTINGS).GetHashCode()

      If Not Variable Is Nothing Then
        hash = hash Xor Variable.GetHashCode()
      End If
      If Not Title Is Nothing Then
        hash = hash Xor Title.GetHashCode()
      End If

      hash = hash Xor PlotSoftwareID.GetHashCode()
      hash = hash Xor PlotType.GetHashCode()
      hash = hash Xor TypeIndex.GetHashCode()
      hash = hash Xor DataSetIndex.GetHashCode()

      Return hash

    End Function

  End Class


  ''' <summary>
  ''' Clone builds a new object and copies the three string fields; strings are immutable, so
  ''' sharing them is enough.
  ''' </summary>
  <Serializable()>
	Public Class PROJECT_PROPERTIES
		Implements ICloneable
		Public ProjectName As String
		Public Project_Notes As String
		Public Project_Folder As String
		Public Sub New()

		End Sub

		Public Function Clone() As Object Implements ICloneable.Clone

			Dim clonedSettings As New PROJECT_PROPERTIES
			clonedSettings.MemberCopy(Me)
			Return clonedSettings

		End Function
		''' <summary>
		''' The cast throws InvalidCastException for any other type; Clone only passes Me.
		''' </summary>
		Private Sub MemberCopy(obj As Object)

			Dim incoming_PROJECT_PROPERTIES As PROJECT_PROPERTIES = CType(obj, PROJECT_PROPERTIES)

			Me.ProjectName = incoming_PROJECT_PROPERTIES.ProjectName
			Me.Project_Notes = incoming_PROJECT_PROPERTIES.Project_Notes
			Me.Project_Folder = incoming_PROJECT_PROPERTIES.Project_Folder

		End Sub
	End Class

	''' <summary>
	''' The second constructor copies another instance field by field; every field declared here is
	''' copied in memberCopy, and a new field needs a matching line there.
	''' </summary>
	<Serializable()> Public Class PDF_SETTINGS
		Public Font As String
		Public Title As String
		Public logo As String
		Public create_date As String
		Public Project_num As String
		Public Project_name As String
		Public File_num As String
		Public Figure_num As String
		Public paper_format As PDF_PAPER_FORMAT = PDF_PAPER_FORMAT.No_Frame
    Public paper_size As PDF_PAPER_SIZE = PDF_PAPER_SIZE.Screen
    Public paper_orientation As PDF_PAPER_ORIENTATAION = PDF_PAPER_ORIENTATAION.Landscape
    Public paper_frame As Single 'paper_size * 100 (integer) - replace .PDF_Frame. Reason: .PDF_Frame Should keep gmf.Fig1 or those marking pdf frame.
    Public margin_top As Integer = 10
    Public margin_left As Integer = 30
    Public margin_right As Integer = 10
    Public margin_bottom As Integer = 10
    Public paper_allpage As Boolean = False
    Public lanroren_logo As Boolean = True
    Public Drawn As String
    Public Job_num As String
    Public Checked As String
    Public Scale As String

    Public Sub New()
    End Sub
    Public Sub New(onePDFSettings As PDF_SETTINGS)
      memberCopy(onePDFSettings)
    End Sub

    Private Sub memberCopy(source As PDF_SETTINGS)

      Font = source.Font
      Title = source.Title
      logo = source.logo
      create_date = source.create_date
      Project_num = source.Project_num
      Project_name = source.Project_name
      File_num = source.File_num
      Figure_num = source.Figure_num

      paper_format = source.paper_format
      paper_size = source.paper_size
      paper_orientation = source.paper_orientation

      paper_frame = source.paper_frame
      margin_top = source.margin_top
      margin_left = source.margin_left
      margin_right = source.margin_right
      margin_bottom = source.margin_bottom
      paper_allpage = source.paper_allpage
      lanroren_logo = source.lanroren_logo
      Drawn = source.Drawn
      Job_num = source.Job_num
      Checked = source.Checked
      Scale = source.Scale

    End Sub
  End Class


	'see G_MODEL_SETTINGS.XML
	<Serializable()>
	Partial Public Class G_MODEL_SETTINGS
		Public Const DefaultCenter1DP As Double = 0.5
    Public Const DefaultWidth1DP As Double = 0.2
    ''' <summary>
    ''' Used for Halt when the stored value is empty, zero, negative or NaN.
    ''' </summary>
    Public Const DefaultHalt As Single = 0.000000000000000001

		Public Const DefaultlumpM2W As Boolean = False 'lump Mass to Water+Ice (false by default). version Su_PM3_2Ph_2021_v3.00 or later
		Public Const DefaultlumpDM As Boolean = True
		Public Const DefaultlumpKVT As Boolean = False
		Public Const DefaultlumpTHERMOSYPHON As Boolean = False
    Public Const DefaultlumpFTP As Boolean = False
    Public Const DefaultFlexPDEInitialTimeIncrement As Single = 1
    Public Const DefaultFlexPDEMaximumTimeStep As Single = 1

    'Flexpde valid parameter range
    Public Const METRIC_LATENT_FUSION As Single = 334000000
    Public Const METRIC_LATENT_VAPOR As Single = 2500000000 'kg  2.5 x 10^9 

    Public Title As String = ""
    Public Site As String
    Public Author As String
    Public Keywords As String
    Public Features As String
    Public createDate As Date
    Public modifyDate As Date
    Public ModelDate As Date 'changed to Date from String type
    Public StartTime As Double = 0
    ''' <summary>
    ''' With the default end of -1, AddCriticalTimeSet rejects every time above the default start of
    ''' 0, because a time must lie strictly below EndTime.
    ''' </summary>
    Public EndTime As Double = -1
    Public SVChemFehmStartTime As Double = 0
    Public SVChemFehmEndTime As Double = 0
    Public Pseudo3DConsolidationStartTime As Double = 0

    ''' <summary>
    ''' Read from the "TimeIncrement" XML element, this writes the backing field directly and skips
    ''' the check in InitialTimeIncrement, so a zero read from file stays until set through that
    ''' property.
    ''' </summary>
    <XmlElement("TimeIncrement")> Public Property TimeIncrementFromSVM As Single
      Get
        Return _InitialTimeIncrement
      End Get
      Set(value As Single)
        _InitialTimeIncrement = value
      End Set
    End Property

    Private _InitialTimeIncrement As Single = 1.0F
    ''' <summary>
    ''' The setter stores the value first and then validates it through the getter, so the order
    ''' matters. Zero, a negative or NaN reverts to 1.0: setting -5 leaves 1.0.
    ''' </summary>
    <XmlIgnore()> Public Property InitialTimeIncrement() As Single
      Get
        Return _InitialTimeIncrement
      End Get
      Set(ByVal value As Single)
        _InitialTimeIncrement = value

        If Not Me.IsInitialTimeIncrementValid Then
          _InitialTimeIncrement = 1.0F
        End If
      End Set
    End Property

    Function IsInitialTimeIncrementValid() As Boolean
      Return Me.InitialTimeIncrement > 0 AndAlso Not Single.IsNaN(Me.InitialTimeIncrement)
    End Function


    ''' <summary>
    ''' The "MaximumTime" element shares _MaximumTimeStep with MaximumTimeStep but, like
    ''' TimeIncrementFromSVM, writes it without validation.
    ''' </summary>
    <XmlElement("MaximumTime")> Public Property MaximumTimeFromSVM As Single
      Get
        Return _MaximumTimeStep
      End Get
      Set(value As Single)
        _MaximumTimeStep = value
      End Set
    End Property

    Private _MaximumTimeStep As Single = 1.0F
    <XmlIgnore()> Public Property MaximumTimeStep() As Single
      Get
        Return _MaximumTimeStep
      End Get
      Set(ByVal value As Single)
        _MaximumTimeStep = value
        If Not Me.IsMaximumTimeStepValid Then
          _MaximumTimeStep = 1.0F
        End If
      End Set
    End Property

    Function IsMaximumTimeStepValid() As Boolean
      Return Me.MaximumTimeStep > 0 AndAlso Not Single.IsNaN(Me.MaximumTimeStep)
    End Function

    Private _criticalTimeSet As List(Of Double)
    ''' <summary>
    ''' The list is made on first read, so a Nothing assigned through the setter becomes a new empty
    ''' list at the next get; the add, sort and copy helpers below rely on that.
    ''' </summary>
    <XmlArray("CriticalTimeSet")> <XmlArrayItem("CriticTime", GetType(Double))> Public Property CriticalTimeSet As List(Of Double)
      Get
        If _criticalTimeSet Is Nothing Then
          _criticalTimeSet = New List(Of Double)
        End If

        Return _criticalTimeSet
      End Get
      Set(ByVal value As List(Of Double))
        _criticalTimeSet = value
      End Set
    End Property
    'go with SVHGP 7.0.0
    Private _GWW As Single = Single.NaN
    Private _G0 As Single = Single.NaN
    Private _PW As Single = Single.NaN
    Public CentrifugeAnalysis As Boolean = False
    Private _N_Centrifuge As Double = 1
    Private _alpha_Centrifuge As Double = 0
    'Droplet parameters
    Private _islumplegacyvalid As Boolean = False

    ''' <summary>
    ''' The getter returns Nothing so XmlSerializer writes no "lump" element, which makes the
    ''' element read-only. A value read from file is parsed with CBool, which throws on text it
    ''' cannot convert, and sets the legacy flag.
    ''' </summary>
    <XmlElement("lump")> Public Property lumpFromSVM As String
      Get
        Return Nothing
      End Get
      Set(value As String)
        _lump = CBool(value)
        _islumplegacyvalid = True
      End Set
    End Property

    <XmlIgnore> Public Property IsLumpLegacyValid As Boolean
      Get
        Return _islumplegacyvalid
      End Get
      Set(ByVal value As Boolean)
        _islumplegacyvalid = value
      End Set
    End Property


    Private _lump As Boolean
    ''' <summary>
    ''' The stored flag is meaningful only while IsLumpLegacyValid is True; being read-only, it is
    ''' not written by XmlSerializer.
    ''' </summary>
    Public ReadOnly Property GetLumpLegacy As Boolean
      Get
        Return _lump
      End Get
    End Property

    Private _waterLf As Nullable(Of Single)
    Public Property WaterLf As Nullable(Of Single)
      Get
        Return _waterLf
      End Get
      Set(ByVal value As Nullable(Of Single))
        _waterLf = value
      End Set
    End Property

    Private _vaporLv As Nullable(Of Single)
    Public Property VaporLv As Nullable(Of Single)
      Get
        Return _vaporLv
      End Get
      Set(ByVal value As Nullable(Of Single))
        _vaporLv = value
      End Set
    End Property
    ''' <summary>
    ''' The initializer may name the constant declared below it, since constants are fixed at
    ''' compile time. The setter reverts to 0.01 for zero, negative or NaN widths, because NaN &gt;
    ''' 0 is false.
    ''' </summary>
    Private _TransitionWidthLf As Double = DefaultLfTransitionWidth
    Public Const DefaultLfTransitionWidth As Double = 0.01
    Public Property TransitionWidthLf As Double
      Get
        Return _TransitionWidthLf
      End Get
      Set(ByVal value As Double)
        _TransitionWidthLf = value
        If Not IsTransitionWidthLfValid() Then
          _TransitionWidthLf = DefaultLfTransitionWidth
        End If
      End Set
    End Property

    Function IsTransitionWidthLfValid() As Boolean
      Return TransitionWidthLf > 0
    End Function

    ''' <summary>
    ''' Same rule as TransitionWidthLf: a width that is not above zero falls back to 0.01.
    ''' </summary>
    Private _TransitionWidthLv As Double = DefaultLvTransitionWidth
    Public Const DefaultLvTransitionWidth As Double = 0.01
    Public Property TransitionWidthLv As Double
      Get
        Return _TransitionWidthLv
      End Get
      Set(ByVal value As Double)
        _TransitionWidthLv = value
        If Not IsTransitionWidthLvValid() Then
          _TransitionWidthLv = DefaultLvTransitionWidth
        End If
      End Set
    End Property

    Function IsTransitionWidthLvValid() As Boolean
      Return TransitionWidthLv > 0
    End Function

    ''' <summary>
    ''' Instance defaults match the Defaultlump constants above.
    ''' </summary>
    Public lumpM2W As Boolean = False
    Public lumpDM As Boolean = True
		Public lumpKVT As Boolean = False
		Public lumpTHERMOSYPHON As Boolean = False

    Public lumpFTP As Boolean = False
    Private _description As String = ""

    ''' <summary>
    ''' Line endings are normalized where Environment.NewLine is CR LF. "a" LF "b" becomes "a" CR LF
    ''' "b". A CR LF pair first becomes CR CR LF, then CR CR collapses to CR, so "a" CR LF "b" is
    ''' unchanged.
    ''' </summary>
    Public Property Description As String
      Get
        Return _description
      End Get
      Set(value As String)
        _description = value
        _description = _description.Replace(vbLf, System.Environment.NewLine)
        _description = _description.Replace(vbCr & vbCr, vbCr)
      End Set
    End Property

    Private _center1DP As Double = DefaultCenter1DP
    ''' <summary>
    ''' Setting the typed value clears IsCenter1DLegacyValid, so the flag is True only after a value
    ''' came from the "Center1D" element.
    ''' </summary>
    Public Property Center1DP() As Double
      Get
        Return Me._center1DP
      End Get
      Set(ByVal value As Double)
        Me._center1DP = value
        Me._isCenter1DLegacyValid = False
      End Set
    End Property

    ''' <summary>
    ''' Never written back, since the getter returns Nothing. Text that does not parse, or parses to
    ''' infinity or NaN, gives 0.5: "abc" gives 0.5, "0.3" gives 0.3. Either way the legacy flag is
    ''' set.
    ''' </summary>
    <XmlElement("Center1D")> Public Property Center1DFromSVM() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        If Not Double.TryParse(value, Me._center1DP) OrElse Double.IsInfinity(Me._center1DP) OrElse Double.IsNaN(Me._center1DP) Then
          Me._center1DP = DefaultCenter1DP
        End If

        Me._isCenter1DLegacyValid = True
      End Set
    End Property

    Private _isCenter1DLegacyValid As Boolean = False
    <XmlIgnore()> Public Property IsCenter1DLegacyValid() As Boolean
      Get
        Return Me._isCenter1DLegacyValid
      End Get
      Set(ByVal value As Boolean)
        Me._isCenter1DLegacyValid = value
      End Set
    End Property

    Private _width1DP As Double = DefaultWidth1DP
    ''' <summary>
    ''' As with Center1DP, a typed assignment clears the legacy flag.
    ''' </summary>
    Public Property Width1DP() As Double
      Get
        Return Me._width1DP
      End Get
      Set(ByVal value As Double)
        Me._width1DP = value
        Me._isWidth1DLegacyValid = False
      End Set
    End Property

    ''' <summary>
    ''' Same parsing as Center1DFromSVM with 0.2 as fallback: an unparsable or infinite "Width1D"
    ''' still marks the legacy flag valid.
    ''' </summary>
    <XmlElement("Width1D")> Public Property Width1DFromSVM() As String
      Get
        Return Nothing
      End Get
      Set(ByVal value As String)
        If Not Double.TryParse(value, Me._width1DP) OrElse Double.IsInfinity(Me._width1DP) OrElse Double.IsNaN(Me._width1DP) Then
          Me._width1DP = DefaultWidth1DP
        End If

        Me._isWidth1DLegacyValid = True
      End Set
    End Property

    Private _isWidth1DLegacyValid As Boolean = False
    <XmlIgnore()> Public Property IsWidth1DLegacyValid() As Boolean
      Get
        Return Me._isWidth1DLegacyValid
      End Get
      Set(ByVal value As Boolean)
        Me._isWidth1DLegacyValid = value
      End Set
    End Property

    Private _Halt As Single = DefaultHalt
    ''' <summary>
    ''' Zero, negative or NaN values revert to DefaultHalt.
    ''' </summary>
    <XmlIgnore()> Public Property Halt() As Single
      Get
        Return Me._Halt
      End Get
      Set(ByVal value As Single)
        Me._Halt = value
				If Not IsHaltValid() Then
					Me._Halt = DefaultHalt
				End If
			End Set
    End Property

    ''' <summary>
    ''' Unlike the other legacy elements, Halt is written back as text. An empty string gives the
    ''' default, and a value that parses but is not positive does too: "0" ends as the default. Text
    ''' that cannot convert to Single throws from CType.
    ''' </summary>
    <XmlElement("Halt")> Public Property HaltFromSVM() As String
      Get
        Return _Halt.ToString
      End Get
      Set(ByVal value As String)
        If value = "" Then
          Me._Halt = DefaultHalt
        Else
          Me._Halt = CType(value, Single)
        End If

        If Not IsHaltValid() Then
          Me._Halt = DefaultHalt
        End If

      End Set
    End Property

    Function IsHaltValid() As Boolean
      Return Me._Halt > 0 AndAlso Not Single.IsNaN(Me._Halt)
    End Function

    ''' <summary>
    ''' While G0 and PW are both valid, the getter recomputes and overwrites _GWW from them on every
    ''' read, so a value set here or read from the GWW element lasts only until the next read. In
    ''' metric units, G0 9.81 and PW 1000 give 9.81. While G0 or PW is unset, the stored value is returned.
    ''' </summary>
    <XmlIgnore()> Default Public Property GWW(ByVal unitType As UNIT_TYPE) As Single

      Get

        'GWW Legacy Handling via replacement value "GWW"
        If Not (IsG0Valid() AndAlso IsPWValid()) Then
          ' Keep the stored value.
        ElseIf unitType = UNIT_TYPE.METRIC Then
          'GWW (kN/m3) = [G0 (m/s2) * PW (kg/m3)]/1000
          _GWW = Me.G0 * Me.PW / 1000
        Else
          'Legacy Default G0 check
          If Not (Math.Abs(Me.G0 - 32.2) < 0.0001) Then
            ' For non-metric units the weight scales PW by G0 relative to 32.2: G0 16.1 and PW
            ' 62.4 give 31.2. When G0 is within 0.0001 of 32.2, the else branch returns PW itself.
            _GWW = CType((Me.G0 * Me.PW) / 32.2, Single)
          Else
            _GWW = Me.PW
          End If
        End If


        Return _GWW
      End Get
      Set(ByVal value As Single)
        ' An invalid assignment takes the package default water unit weight for the given unit
        ' type. While G0 and PW are valid, the next read overwrites it anyway.
        _GWW = value
        If Not IsGWWValid() Then
          _GWW = UNITS.GetDEFWaterUnitWeight(unitType)
        End If
      End Set
    End Property

    ''' <summary>
    ''' Written only while the stored value is valid. It returns the stored value, not the one the
    ''' indexed getter would compute. An empty element stores NaN, and CSng throws on text it cannot
    ''' convert.
    ''' </summary>
    <XmlElement("GWW")> Public Property GWWFromSVM() As String
      Get
        If Not IsGWWValid() Then Return Nothing
        Return _GWW.ToString
      End Get
      Set(ByVal value As String)
        If value = "" Then
          _GWW = Single.NaN 'since GWW is now an obsolete variable 
          Exit Property
        End If
        _GWW = CSng(value)
      End Set
    End Property

    Function IsGWWValid() As Boolean
      Return _GWW > 0 AndAlso Not Single.IsNaN(_GWW)
    End Function

    ''' <summary>
    ''' No check on assignment; callers test IsG0Valid, and the GWW getter computes only while both
    ''' G0 and PW pass.
    ''' </summary>
    <XmlIgnore()> Public Property G0() As Single
      Get
        Return _G0
      End Get
      Set(ByVal value As Single)
        _G0 = value
      End Set
    End Property

    ''' <summary>
    ''' An empty element leaves G0 unset as NaN; an invalid value is not written back.
    ''' </summary>
    <XmlElement("G0")> Public Property G0FromSVM() As String
      Get
        If Not IsG0Valid() Then Return Nothing
        Return _G0.ToString
      End Get
      Set(ByVal value As String)
        If value = "" Then
          _G0 = Single.NaN
          Exit Property
        End If
        _G0 = CSng(value)
      End Set
    End Property

    Function IsG0Valid() As Boolean
      Return _G0 > 0 AndAlso Not Single.IsNaN(_G0)
    End Function

    ''' <summary>
    ''' Like G0, assignments are not checked; IsPWValid decides whether the value is used.
    ''' </summary>
    <XmlIgnore()> Public Property PW() As Single
      Get
        Return _PW
      End Get
      Set(ByVal value As Single)
        _PW = value
      End Set
    End Property
    <XmlElement("PW")> Public Property PWFromSVM() As String
      Get
        If Not IsPWValid() Then Return Nothing
        Return _PW.ToString
      End Get
      Set(ByVal value As String)
        If value = "" Then
          _PW = Single.NaN
          Exit Property
        End If
        _PW = CSng(value)
      End Set
    End Property

    Function IsPWValid() As Boolean
      Return _PW > 0 AndAlso Not Single.IsNaN(_PW)
    End Function


    'Centrifuge
    <XmlIgnore()> Public Property N_Centrifuge() As Double
      Get
        If Not IsNValid() Then _N_Centrifuge = 1

        Return Me._N_Centrifuge
      End Get
      Set(ByVal value As Double)
        Me._N_Centrifuge = value

        If Not IsNValid() Then _N_Centrifuge = 1.0
      End Set
    End Property

    ''' <summary>
    ''' An invalid stored factor is written as "1". Text such as "0" parses and is stored as is,
    ''' until the next read of N_Centrifuge resets it to 1.
    ''' </summary>
    <XmlElement("N_Centrifuge")> Public Property NFromSVM() As String
      Get
        If Not IsNValid() Then Return "1"
        Return _N_Centrifuge.ToString
      End Get
      Set(ByVal value As String)
        If value = "" Then
          _N_Centrifuge = 1
          Exit Property
        End If
        _N_Centrifuge = CDbl(value)
      End Set
    End Property

    Function IsNValid() As Boolean
      Return _N_Centrifuge > 0 AndAlso Not Double.IsNaN(_N_Centrifuge)
    End Function

		Public is_x_scaling As Boolean = False
		Public is_y_scaling As Boolean = False
		Public is_z_scaling As Boolean = False
    Public Const Default_x_scale As Double = 10
    Public Const Default_y_scale As Double = 10
    Public Const Default_z_scale As Double = 10
    Private _x_scale As Double = Default_x_scale
		Private _y_scale As Double = Default_y_scale
		Private _z_scale As Double = Default_z_scale

		''' <summary>
		''' Only times strictly between StartTime and EndTime are kept: with 0 to 100, 0 and 100 are
		''' dropped and 50 is added. Duplicates are not checked, and the list is not sorted here.
		''' </summary>
		Public Sub AddCriticalTimeSet(criticalTime As Double)
			If criticalTime > Me.StartTime AndAlso criticalTime < Me.EndTime Then
				Me.CriticalTimeSet.Add(criticalTime)
			End If
		End Sub

		Public Sub ClearCriticalTimeSet()
			Me.CriticalTimeSet.Clear()
		End Sub

		Public Sub SortCriticalTimeSet()
			Me.CriticalTimeSet.Sort()
		End Sub

		''' <summary>
		''' Appends to the caller's list without clearing it first, so entries already there are
		''' kept.
		''' </summary>
		Public Sub CopyCriticalTimeSet(dataList As List(Of Double))
			For Each dataItem As Double In Me.CriticalTimeSet
				dataList.Add(dataItem)
			Next
		End Sub

		''' <summary>
		''' The lazy getter means this never meets a Nothing list.
		''' </summary>
		Public Function HasUserDefinedCriticalData() As Boolean
			Return Me.CriticalTimeSet.Count > 0
		End Function

		''' <summary>
		''' Zero, negative or NaN scales revert to 10. The scale values are kept whether or not the
		''' matching is_x_scaling flag is on.
		''' </summary>
		Public Property x_scale() As Double
			Get
				Return Me._x_scale
			End Get
			Set(ByVal value As Double)
				Me._x_scale = value
        If Not (Is_x_scaleValid()) Then
          Me._x_scale = Default_x_scale
        End If
      End Set
		End Property
		Public Property y_scale() As Double
			Get
				Return Me._y_scale
			End Get
			Set(ByVal value As Double)
				Me._y_scale = value
        If Not (Is_y_scaleValid()) Then
          Me._y_scale = Default_y_scale
        End If
      End Set
		End Property
		Public Property z_scale() As Double
			Get
				Return Me._z_scale
			End Get
			Set(ByVal value As Double)
				Me._z_scale = value
        If Not (Is_z_scaleValid()) Then
          Me._z_scale = Default_z_scale
        End If
      End Set
		End Property
    Function Is_x_scaleValid() As Boolean
      Return Me._x_scale > 0 AndAlso Not Double.IsNaN(Me._x_scale)
    End Function
    Function Is_y_scaleValid() As Boolean
      Return Me._y_scale > 0 AndAlso Not Double.IsNaN(Me._y_scale)
    End Function
    Function Is_z_scaleValid() As Boolean
      Return Me._z_scale > 0 AndAlso Not Double.IsNaN(Me._z_scale)
    End Function

    ''' <summary>
    ''' True when any one axis flag is on, whatever the scale values hold.
    ''' </summary>
    Public Function CoordinateScalingPresent() As Boolean

      Return (Me.is_x_scaling OrElse Me.is_y_scaling OrElse Me.is_z_scaling)

    End Function

    Public SuppressSoilWarnings As Boolean

    Public IncludeVS As Boolean = False

  End Class
#End Region

End Class
End Namespace
