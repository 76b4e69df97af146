Imports System.Xml.Serialization
Imports SVG
Imports SYMENIA.Definitions.SVDEFINITIONS
Imports SYMENIA.GlobalDefinitions.SVPofsLib.BasicModelType
Imports SYMENIA.GlobalSettings
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.PlxGeometry.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVPOFSMeshEngine
Imports System.IO
Imports CONSTITUTIVEPROPERTY = SYMENIA.GlobalDefinitions.SVPofsLib.BasicModelType.CONSTITUTIVEPROPERTY
Imports SYMENIA.CalroTec
Imports SYMENIA.SVCalcsEngine

Namespace SVSFEModels
Partial Public Class GeneralDEF

#Region "Classes"
    Partial Public Class BC_SEISMIC
        Implements ICloneable

#Region "Get and Set Value Functions"
        'Store a value inside the data structure
        ' WriteOnly Property BCConstant(ByVal theSystemType As SYSTEM_TYPE, ByVal isSegment As Boolean, ByVal axis As Integer,
                             ' Optional isLine As Boolean = False) As String

            ' Set(ByVal value As String)
                ' A segment flag takes precedence over isLine, so a call with both set writes the
                ' _S constants. An empty value is ignored and the stored constant is kept. A
                ' constant is stored only when ConstantRequired agrees for this system type, kind
                ' and axis. Axes are 0, 1 and 2 for X, Y and Z, and any other axis throws even
                ' when the value is empty.
                ' If isSegment Then
                    'X axis
                    ' If axis = 0 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_X_S = value
                        ' End If
                        'Y axis
                    ' ElseIf axis = 1 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_Y_S = value
                        ' End If
                        'Z axis
                    ' ElseIf axis = 2 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_Z_S = value
                        ' End If
                    ' Else
                        ' Throw New ArgumentException("Invalid segment axis " & axis & "!")
                    ' End If
                ' ElseIf isLine Then
                    'X axis
                    ' If axis = 0 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_X_L = value
                        ' End If
                        'Y axis
                    ' ElseIf axis = 1 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_Y_L = value
                        ' End If
                        'Z axis
                    ' ElseIf axis = 2 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_Z_L = value
                        ' End If
                    ' Else
                        ' Throw New ArgumentException("Invalid line segment axis " & axis & "!")
                    ' End If
                ' Else
                    'X axis
                    ' If axis = 0 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_X_P = value
                        ' End If
                        'Y axis
                    ' ElseIf axis = 1 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_Y_P = value
                        ' End If
                        'Z axis
                    ' ElseIf axis = 2 Then
                        ' If ConstantRequired(theSystemType, isSegment, axis, isLine) AndAlso value <> "" Then
                            ' BCConstant_Z_P = value
                        ' End If
                    ' Else
                        ' Throw New ArgumentException("Invalid point axis " & axis & "!")
                    ' End If
                ' End If
            ' End Set
        ' End Property

#End Region
    End Class

    ''' <summary>
    ''' Class for all the information needed for the SV Groundwater Modeling program
    ''' THIS CLASS is basically the old Section 1 of the v# file
    ''' IF ANYTHING ISADDED THE CLASS MUST ALSO BE CLONED IN SVPOFSLIB
    ''' </summary>
    ''' <remarks></remarks>
    <SerializableAttribute()>
    Public Class SELECT_DATA
        Public Const DefaultSAVETsc As Boolean = True
#Region "Variables TS"
        Public ThresholdorRange As Integer = 0
#End Region

#Region "Constructors"

        Public Sub New()
            _resolveVars = New List(Of ResolveVar)

        End Sub

#End Region

#Region "Select Variables"
        Public ALIGN_MESH As Boolean = False

        Public ASPECT As Single = 2

        Public AUTOHIST As Boolean = False

        Public AUTOSTAGE As Boolean = True

        Public BLACK As Boolean = False

        Public CHANGELIM As Single = 0.5

        Public CONTOURGRID As Integer = 51

        Public CONTOURS As Integer = 15

        Public CURVEGRID As Boolean = True

        Public ELEVATIONGRID As Integer = 401

        Public ERRLIM As Single = 0.002


        Public FEATUREPLOT As Boolean = False

        Public FIXDT As Boolean = False

        Public FONT As Integer = 2

        Public GRAY As Boolean = False

        Public GRIDARC As Single = 30

        Public GRIDLIMIT As Integer = 8

        Public HARDMONITOR As Boolean = False

        Public INITGRIDLIMIT As Integer = 5

        Public ITERATE As Integer = 4000

        Public LOGLIMIT As Integer = 15

        Public MERGEDIST As Single = 0

        Public AUTOMERGEDIST As Boolean = True

        Public IsAUTOMERGEDISTSet As Boolean = False

        Public SURFACETAG As Boolean = True

        Public MESH_SPACING As String = ""

        ''' <summary>
        ''' Depricated for MESH_SPACING
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property MESH_SPACE() As Single
            Set(ByVal value As Single)
                ' -1 clears the spacing. The marker value is skipped so that reading back an
                ' unparsable spacing and assigning it again keeps the original text instead of
                ' overwriting it.
                If value = -1 Then
                    MESH_SPACING = ""
                ElseIf value = -1.234568E+09F Then
                    'This is a staged variable that has a mesh spacing of -1.234568E+09, which denotes an increment of -1234568000 which is not allowed!
                Else
                    MESH_SPACING = value
                End If
            End Set
            Get
                ' Empty text reads as -1. Text that does not convert to Single reads as
                ' -1.234568E+09, which the setter ignores. For example, " 2.5 " is trimmed and
                ' read as 2.5, while "abc" reads as the marker.
                MESH_SPACE = -1
                Try
                    If MESH_SPACING = "" Then
                        MESH_SPACE = -1
                    Else
                        MESH_SPACE = CSng(Trim(MESH_SPACING))
                    End If
                Catch ex As Exception
                    MESH_SPACE = -1.234568E+09F
                End Try
            End Get
        End Property

        Public NEWTON As Integer = 40

        Public NGRID As Integer = -1 'This is now depricated to minimize issues with aWatersheds!


        Public NODELIMIT As Integer = -1 'This is now depricated to minimize issues with aWatersheds!


        Public CELL_LIMIT As Integer = -1 'This is now depricated to minimize issues with aWatersheds!


        Public NOMINMAX As Boolean = False

        Public NOTAGS As Boolean = False

        Public NOTIFY_DONE As Boolean = False

        Public NOTIPS As Boolean = False

        Public OVERSHOOT As Single = 0.0001

        Public PAINTED As Boolean = False

        Public Const DefaultPAINTGRID As MESH_PAINT_OPTIONS = MESH_PAINT_OPTIONS.PAINTBYMATERIAL

        Private _PAINTGRID As MESH_PAINT_OPTIONS = DefaultPAINTGRID

        ''' <summary>
        ''' PAINTGRID is stored as text so older files holding a Boolean still load. "true" or
        ''' "false" in any case maps to PAINTBYMATERIAL or NONE. Any other text goes through
        ''' Get_MeshPaintOption.
        ''' </summary>
        <XmlElement("PAINTGRID")>
        Public Property PAINTGRIDFromSVM As String
            Get
                Return _PAINTGRID.ToString()
            End Get
            Set(value As String)
                If value.ToLower() = "false" Then
                    _PAINTGRID = MESH_PAINT_OPTIONS.NONE
                ElseIf value.ToLower() = "true" Then
                    _PAINTGRID = MESH_PAINT_OPTIONS.PAINTBYMATERIAL

                Else
                    _PAINTGRID = Get_MeshPaintOption(value)
                End If
            End Set
        End Property
        ''' <summary>
        ''' Not serialized, because the same value is already written as text through
        ''' PAINTGRIDFromSVM.
        ''' </summary>
        <XmlIgnore>
        Public Property PAINTGRID As MESH_PAINT_OPTIONS
            Get
                Return _PAINTGRID
            End Get
            Set(value As MESH_PAINT_OPTIONS)
                _PAINTGRID = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing, so XmlSerializer omits this element when saving and it is
        ''' only ever read. Only "true" has an effect, and it overrides PAINTGRID. Whichever of
        ''' PAINTGRID and PAINTREGIONS is read last decides the paint option.
        ''' </summary>
        <XmlElement("PAINTREGIONS")>
        Public Property PAINTREGIONSFromSVM As String
            Get
                Return Nothing
            End Get
            Set(value As String)
                If value.ToLower() = "true" Then
                    _PAINTGRID = MESH_PAINT_OPTIONS.PAINTBYREGION
                End If
            End Set
        End Property

        ''' <summary>
        ''' The match is exact and case-sensitive, so "paintbyregion" or any unknown text becomes
        ''' NONE.
        ''' </summary>
        Private Shared Function Get_MeshPaintOption(ByVal strMeshPaintOption As String) As MESH_PAINT_OPTIONS
            If strMeshPaintOption = "PAINTBYMATERIAL" Then
                Return MESH_PAINT_OPTIONS.PAINTBYMATERIAL
            ElseIf strMeshPaintOption = "PAINTBYREGION" Then
                Return MESH_PAINT_OPTIONS.PAINTBYREGION
            Else
                Return MESH_PAINT_OPTIONS.NONE
            End If
        End Function

        ''' <summary>
        ''' These are display labels only. Any value other than the two paint options shows as
        ''' "Off".
        ''' </summary>
        Public Shared Function Get_MeshPaintName(ByVal theMeshPaintOption As MESH_PAINT_OPTIONS) As String
            Select Case theMeshPaintOption
                Case MESH_PAINT_OPTIONS.PAINTBYMATERIAL
                    Return "By Materials"
                Case MESH_PAINT_OPTIONS.PAINTBYREGION
                    Return "By Regions"
                Case Else
                    Return "Off"
            End Select
        End Function

        Public PLOTINTEGRATE As Boolean = True

        Public PREFER_SPEED As Boolean = True

        Public PREFER_STABILITY As Boolean = False

        Public PRINTMERGE As Boolean = False

        Public REGRID As Boolean = True

        Public REINITIALIZE As Boolean = False

        Public SENSITIVITY As Single = 0.5

        Public Separation As Boolean = True

        Public sglRMax As Single = -1

        Public sglRMin As Single = 0.001

        Public SMOOTHINIT As Boolean = False

        Public STAGEGRID As Boolean = False

        Public STAGES As Integer = 1

        Public STEEPNESS As Single = 0.5

        Public SURFACEGRID As Integer = 51

        Public SAVETsc As Boolean = True

        Public TERRLIM As Single = 0.002

        Public TEXTSIZE As Integer = 35

        Public THERMAL_COLORS As Boolean = True


        Public VECTORGRID As Integer = 41

        Public VIEWPOINT As Integer = 30

        Public VIEWPOINTX As Integer = -1

        Public VIEWPOINTY As Integer = -1

        Public VIEWPOINTANGLE As Integer = 30

        Public XERRLIM As Single = 0.002

        Public SuctionCutoffOption As SUCTION_CUTOFF_OPTIONS = SUCTION_CUTOFF_OPTIONS.SHARP
        Public HISTORY_LIMIT As Single = 100000

        Public XSWITCH As Boolean = False

        Public QSWITCH As Boolean = False

        Public SSWITCH As Boolean = False


        Public SSPreConditioningDisplay As Boolean = False


        Public HISTORY_WINDOW_OPTION As HISTORY_WINDOW_OPTIONS = HISTORY_WINDOW_OPTIONS.NONE
#End Region

#Region "Resolve Variables"
        Private _HISTORY_WINDOW_TIME_INTERVAL As Double = -1

        ''' <summary>
        ''' Zero and negative intervals are all stored and returned as -1, so -1 is the single "not
        ''' set" value. For example, 0 is stored as -1.
        ''' </summary>
        Public Property HISTORY_WINDOW_TIME_INTERVAL() As Double
            Get
                If _HISTORY_WINDOW_TIME_INTERVAL <= 0 Then
                    Return -1
                Else
                    Return _HISTORY_WINDOW_TIME_INTERVAL
                End If
            End Get
            Set(ByVal value As Double)
                If value <= 0 Then
                    _HISTORY_WINDOW_TIME_INTERVAL = -1
                Else
                    _HISTORY_WINDOW_TIME_INTERVAL = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Callers should check this before using the interval, because the getter returns -1
        ''' rather than failing when no interval is set.
        ''' </summary>
        Public Function IsHISTORY_WINDOW_TIME_INTERVALValid() As Boolean
            Return _HISTORY_WINDOW_TIME_INTERVAL > 0
        End Function

        Private _resolve As String = ""
        Private _isRESOLVElegacyvalid As Boolean = False

        ''' <summary>
        ''' RESOLVE becomes depricated, but we need to make sure that SupportFunctions
        ''' still compile correctly. So we keep this here!
        ''' </summary>
        <XmlElement("RESOLVE")>
        Public Property RESOLVEFromSVM() As String
            Get
                Return Nothing
            End Get
            Set(ByVal v As String)
                _resolve = v
                _isRESOLVElegacyvalid = True
            End Set
        End Property

        <XmlIgnore>
        Public Property IsRESOLVELegacyValid() As Boolean
            Get
                Return _isRESOLVElegacyvalid
            End Get
            Set(ByVal v As Boolean)
                _isRESOLVElegacyvalid = v
            End Set
        End Property

        Public ReadOnly Property GetRESOLVELegacy() As String
            Get
                Return _resolve
            End Get
        End Property

        Private _resolveVars As List(Of ResolveVar)

        <XmlArray("ResolveVars")>
        <XmlArrayItem("ResolvVar", GetType(ResolveVar))>
        Public Property ResolveVariables() As List(Of ResolveVar)
            Get
                Return _resolveVars
            End Get
            Set(ByVal v As List(Of ResolveVar))
                _resolveVars = v
            End Set
        End Property

        ''' <summary>
        ''' Entries are keyed by ApplicationID, so this method keeps at most one entry per
        ''' application. A Nothing argument is ignored.
        ''' </summary>
        Public Sub UpdateResolveVar(rv As ResolveVar)
            If rv IsNot Nothing Then
                'Update old value or add value if it does not exist
                Dim foundResolveVar = GetResolveVariable(rv.ApplicationID)
                ' A new entry is added only when its clc is non-empty, so an empty update never
                ' creates an entry.
                If foundResolveVar Is Nothing AndAlso rv.clc.Length > 0 Then
                    ResolveVariables.Add(rv)
                ElseIf rv.clc.Length = 0 Then
                    'This is he empty case.
                    ResolveVariables.Remove(foundResolveVar)
                Else
                    ' The existing object is updated in place, so references to it already held
                    ' elsewhere see the new clc.
                    foundResolveVar.clc = rv.clc
                End If

            End If

        End Sub

        Public Sub RemoveResolveVar(appId As SYMENIA_SOFTWARE)
            Dim foundResolveVar = GetResolveVariable(appId)
            If foundResolveVar IsNot Nothing Then
                ResolveVariables.Remove(foundResolveVar)
            End If
        End Sub

        ''' <summary>
        ''' This is a linear search returning the first entry with a matching ApplicationID, or
        ''' Nothing when none matches.
        ''' </summary>
        Public Function GetResolveVariable(appID As SYMENIA_SOFTWARE) As ResolveVar

            For Each rv As ResolveVar In ResolveVariables
                If appID = rv.ApplicationID Then
                    Return rv
                End If
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Valid thread counts are 1 to 4 inclusive. Neither THREADS setter enforces this, so
        ''' callers must check before use.
        ''' </summary>
        Public Function IsTHREADSValid() As Boolean
            If _THREADS < 1 OrElse _THREADS > 4 Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' One thread is the default.
        ''' </summary>
        Private _THREADS As Integer = 1 'default to 1 thread, which makes the multithreading disabled.
        <XmlIgnore>
        Public Property THREADS() As Integer
            Get
                Return _THREADS
            End Get
            Set(ByVal v As Integer)
                _THREADS = v
            End Set
        End Property

        ''' <summary>
        ''' CInt rounds fractional text half to even, so "2.5" becomes 2 and "3.5" becomes 4. Text
        ''' that is not numeric throws while the file is read.
        ''' </summary>
        <XmlElement("THREADS")>
        Public Property THREADSFromSVM() As String
            Get
                Return _THREADS.ToString()
            End Get
            Set(ByVal value As String)
                _THREADS = CInt(value)
            End Set
        End Property
#End Region

    End Class


    ''' <summary>
    ''' Class for following information
    ''' Represents section 2 in v#.dat file.
    ''' </summary>
    ''' <remarks></remarks>
    <SerializableAttribute()>
    Public Class VARIABLES_THRESHHOLD

        Public SoftwareID As SYMENIA_SOFTWARE = SYMENIA_SOFTWARE.NULL
        Public VariableID As Integer
        Public Include As Boolean = True
        Public Threshold As Single = 0.001
    End Class


    ''' <summary>
    ''' Class that serves as a container for custom definitions that the user wants to
    ''' write into the v# file.
    ''' </summary>
    <SerializableAttribute()>
    Public Class CUSTOM_DEFINITIONS
        Public Location As DEFINITIONS_LOCATION = DEFINITIONS_LOCATION.definitions_end
        Public WriteDef As Boolean = False
        Public CustomDef As String = ""
        Public USSummaryWriteDef As Boolean = False
        Public USSummaryCustomDef As String = ""
    End Class

    <SerializableAttribute()>
    Partial Public Class PLOT_SETTINGS
        Public PlotIndex As Integer
        Public DataSetIndex As Integer
        Public Title As String
#Region "Options Variables TS"

        Public Surface_Coordinate As String
        Public OnEquation As String
        Public OnSurfaceEquation As String

        Private _p2DX As Double?
        Private _p2DY As Double?
        Private _p2DWidth As Double?
        Private _p2DHeight As Double?

        'ElevationPlot Range Variables X1, Y1, X2, Y2, Z1, Z2
        Public X1, Y1, X2, Y2, Z1, Z2 As Double?
        Public PlotGroup As String

        'Pest Variables

        ''' <summary>
        ''' Items must be Single to match the declared XmlArrayItem type. An item of any other type
        ''' makes serialization fail.
        ''' </summary>
        <XmlArray("Time")>
        <XmlArrayItem("T", GetType(Single))>
        Public CalibrationTime As ArrayList
        <XmlArray("Observed_Head_List")>
        <XmlArrayItem("H", GetType(Single))>
        Public ObservedHeadList As ArrayList

        ''' <summary>
        ''' Verification times are saved as one text element, and the list itself is excluded from
        ''' XML.
        ''' </summary>
        <XmlElement("Times1")>
        Public Property XMLVerificationTimesList() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(VerificationTime, -1)
            End Get
            Set(ByVal value As String)
                VerificationTime = SVCommon.Utilities.Conversion.StringToArrayList1D_Double(value)
            End Set
        End Property

        <XmlIgnore>
        Public VerificationTime As ArrayList

        ''' <summary>
        ''' Observed values are saved as one text element, and the list itself is excluded from XML.
        ''' </summary>
        <XmlElement("Observed_Values_List")>
        Public Property XMLObservedValuesList() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(ObservedValueList, -1)
            End Get
            Set(ByVal value As String)
                ObservedValueList = SVCommon.Utilities.Conversion.StringToArrayList1D_Double(value)
            End Set
        End Property
        <XmlIgnore>
        Public ObservedValueList As ArrayList

#End Region

#Region "Point Monitor TS"
        <XmlArray("History_Points_List")>
        <XmlArrayItem("History_Point", GetType(SIMPLE_3D_POINT_D))>
        Public HistoryPointsList As List(Of SIMPLE_3D_POINT_D)

        ''' <summary>
        ''' This has the same rule as the project-wide interval: zero or negative is stored and
        ''' returned as -1.
        ''' </summary>
        Public Property HISTORY_WINDOW_TIME_INTERVAL() As Single
            Get
                If _HISTORY_WINDOW_TIME_INTERVAL <= 0 Then
                    Return -1
                Else
                    Return _HISTORY_WINDOW_TIME_INTERVAL
                End If
            End Get
            Set(ByVal value As Single)
                If value <= 0 Then
                    _HISTORY_WINDOW_TIME_INTERVAL = -1
                Else
                    _HISTORY_WINDOW_TIME_INTERVAL = value
                End If
            End Set
        End Property

        Public Function IsHISTORY_WINDOW_TIME_INTERVALValid() As Boolean
            Return _HISTORY_WINDOW_TIME_INTERVAL > 0
        End Function


        ''' <summary>
        ''' Any negative start time is stored as -1. Zero is kept and counts as valid.
        ''' </summary>
        Public Property HISTORY_WINDOW_TIME1() As Single
            Get
                If _HISTORY_WINDOW_TIME1 < 0 Then
                    Return -1
                Else
                    Return _HISTORY_WINDOW_TIME1
                End If
            End Get
            Set(ByVal value As Single)
                If value < 0 Then
                    _HISTORY_WINDOW_TIME1 = -1
                Else
                    _HISTORY_WINDOW_TIME1 = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' A start time of 0 is valid, so only -1 means unset.
        ''' </summary>
        Public Function IsHISTORY_WINDOW_TIME1Valid() As Boolean
            Return _HISTORY_WINDOW_TIME1 >= 0
        End Function

        ''' <summary>
        ''' Any negative end time is stored as -1.
        ''' </summary>
        Public Property HISTORY_WINDOW_TIME2() As Single
            Get
                If _HISTORY_WINDOW_TIME2 < 0 Then
                    Return -1
                Else
                    Return _HISTORY_WINDOW_TIME2
                End If
            End Get
            Set(ByVal value As Single)
                If value < 0 Then
                    _HISTORY_WINDOW_TIME2 = -1
                Else
                    _HISTORY_WINDOW_TIME2 = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike the start time, an end time of 0 counts as not valid even though 0 is stored as
        ''' given.
        ''' </summary>
        Public Function IsHISTORY_WINDOW_TIME2Valid() As Boolean
            Return _HISTORY_WINDOW_TIME2 > 0
        End Function


#End Region

#Region "Parts of Variable TS"


        'WriteOutPutFile True = PLOTOFF False = PLOTON
        Public Property IncludeFile() As Boolean
            Get
                If PlotSection = True AndAlso MonitorSection = False Then
                    'This is a plot we all need to write to spreadsheet for SVSolid variables.
                    'User cannot turn this off.
                    Return True
                Else
                    Return _IncludeFile
                End If
            End Get
            Set(ByVal value As Boolean)
                ' The stored value depends on the two flags at the moment of assignment. The
                ' getter re-applies the same rule, so the result is consistent either way.
                If PlotSection = True AndAlso MonitorSection = False Then
                    'This is a plot we all need to write to spreadsheet for SVSolid variables.
                    'User cannot turn this off.
                    _IncludeFile = True
                Else
                    _IncludeFile = value
                End If

            End Set
        End Property

        ''' <summary>
        ''' This is an alias for PlotSection and is not serialized, so the flag is saved only once.
        ''' </summary>
        <XmlIgnore>
        Public Property WriteOutputFile() As Boolean
            Get
                Return Me.PlotSection
            End Get
            Set(value As Boolean)
                Me.PlotSection = value
            End Set
        End Property
        ''' <summary>
        ''' Derived from the two flags and not serialized. Plot plus monitor gives DISPLAY_AND_SAVE,
        ''' plot only gives WRITETXTONLY, monitor only gives DISPLAY, and neither gives PLOTOFF.
        ''' </summary>
        <XmlIgnore>
        Public Property PlotSolverOption() As PLOT_SOLVER_OPTIONS
            Get
                If PlotSection = True AndAlso MonitorSection = True Then
                    Return PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
                ElseIf PlotSection = True AndAlso MonitorSection = False Then
                    Return PLOT_SOLVER_OPTIONS.WRITETXTONLY
                ElseIf PlotSection = False AndAlso MonitorSection = True Then
                    Return PLOT_SOLVER_OPTIONS.DISPLAY
                Else
                    Return PLOT_SOLVER_OPTIONS.PLOTOFF
                End If
            End Get
            Set(ByVal value As PLOT_SOLVER_OPTIONS)
                Select Case value
                    Case PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE
                        PlotSection = True
                        MonitorSection = True
                    Case PLOT_SOLVER_OPTIONS.DISPLAY
                        PlotSection = False
                        MonitorSection = True
                    Case PLOT_SOLVER_OPTIONS.WRITETXTONLY
                        PlotSection = True
                        MonitorSection = False
                    ' Any unrecognised option turns both flags off, which reads back as PLOTOFF.
                    Case Else
                        PlotSection = False
                        MonitorSection = False
                End Select
            End Set
        End Property

        ''' <summary>
        ''' These are display labels for the four states of PlotSolverOption.
        ''' </summary>
        Public Shared ReadOnly Property Get_PlotSolverOptionString(ByVal aPlot As PLOT_SETTINGS) As String
            Get
                If aPlot.PlotSolverOption = PLOT_SOLVER_OPTIONS.DISPLAY_AND_SAVE Then
                    Return "Display and Save PG6"
                ElseIf aPlot.PlotSolverOption = PLOT_SOLVER_OPTIONS.WRITETXTONLY Then
                    Return "Write TXT Only"
                ElseIf aPlot.PlotSolverOption = PLOT_SOLVER_OPTIONS.DISPLAY Then
                    Return "Display"
                Else
                    Return "Plot Off"
                End If
            End Get
        End Property

        ''' <summary>
        ''' The flag is stored as given. Nothing in this class sets it from the history times.
        ''' </summary>
        Public Property IsHistoryTimeSet() As Boolean

            Get
                Return _IsHistoryTimeSet
            End Get
            Set(ByVal value As Boolean)
                _IsHistoryTimeSet = value
            End Set
        End Property

        ''' <summary>
        ''' This saves the selection for Variables for the next time we edit a file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property OutputVarListSVFlux() As String
            Get
                Return _OutputVarListSVFlux
            End Get
            Set(ByVal value As String)
                _OutputVarListSVFlux = value
            End Set
        End Property

        ''' <summary>
        ''' This saves the selection for Variables for the next time we edit a file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property OutputVarListChemFlux() As String
            Get
                Return _OutputVarListChemFlux
            End Get
            Set(ByVal value As String)
                _OutputVarListChemFlux = value
            End Set
        End Property
        ''' <summary>
        ''' This saves the selection for Variables for the next time we edit a file.
        ''' </summary>
        ''' <remarks></remarks>

        Public Property OutputVarListSVHeat() As String
            Get
                Return _OutputVarListSVHeat
            End Get
            Set(ByVal value As String)
                _OutputVarListSVHeat = value
            End Set
        End Property
        ''' <summary>
        ''' This saves the selection for Variables for the next time we edit a file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property OutputVarListSVAirFlow() As String
            Get
                Return _OutputVarListSVAirFlow
            End Get
            Set(ByVal value As String)
                _OutputVarListSVAirFlow = value
            End Set
        End Property
        ''' <summary>
        ''' This saves the selection for Variables for the next time we edit a file.
        ''' </summary>
        ''' <remarks></remarks>

        Public Property OutputVarListSVSolid() As String
            Get
                Return _OutputVarListSVSolid
            End Get
            Set(ByVal value As String)
                _OutputVarListSVSolid = value
            End Set
        End Property
        ''' <summary>
        ''' This saves the selection for Variables for the next time we edit a file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property OutputVarListSVSeismic() As String
            Get
                Return _OutputVarListSVSeismic
            End Get
            Set(ByVal value As String)
                _OutputVarListSVSeismic = value
            End Set
        End Property


#End Region

#Region "Get And Set functions TS"

        Public Property Variable() As String

            Get
                Return _Variable
            End Get

            Set(ByVal value As String)
                ' PlotType and PlotSoftwareID must already be set when Variable is assigned. If
                ' they are not, the value lands in _Variable instead of the per-software list.
                If PlotType = PLOT_TYPES.Output_File AndAlso value <> "" Then
                    'Special Case as multiple variables are possible
                    Select Case PlotSoftwareID
                        Case SYMENIA_SOFTWARE.SVFLUX
                            OutputVarListSVFlux = value
                        Case SYMENIA_SOFTWARE.CHEMFLUX
                            OutputVarListChemFlux = value
                        Case SYMENIA_SOFTWARE.SVHEAT
                            OutputVarListSVHeat = value
                        Case SYMENIA_SOFTWARE.SVAIRFLOW
                            OutputVarListSVAirFlow = value
                        Case SYMENIA_SOFTWARE.SVSOLID
                            OutputVarListSVSolid = value
                        Case SYMENIA_SOFTWARE.SVSEISMIC
                            OutputVarListSVSeismic = value
                        ' An unrecognised software ID copies the same list to all six products.
                        Case Else
                            OutputVarListSVFlux = value
                            OutputVarListChemFlux = value
                            OutputVarListSVHeat = value
                            OutputVarListSVAirFlow = value
                            OutputVarListSVSolid = value
                            OutputVarListSVSeismic = value
                    End Select
                    ' For output-file items the list is kept per software, so Variable reads back
                    ' as "" after a non-empty assignment.
                    _Variable = ""
                Else
                    'There may be multiple Variables that need to be specified for this plot item.
                    _Variable = value
                End If
            End Set

        End Property

        Public Property p2DX() As Nullable(Of Double)
            Get
                Return _p2DX
            End Get
            Set(value As Double?)
                _p2DX = value
            End Set
        End Property

        Public Property p2DY() As Nullable(Of Double)
            Get
                Return _p2DY
            End Get
            Set(value As Double?)
                _p2DY = value
            End Set
        End Property


        ''' <summary>
        ''' A missing, zero or negative height is stored as Nothing, so a non-Nothing height is
        ''' always positive. For example, 0 becomes Nothing.
        ''' </summary>
        Public Property p2DHeight() As Nullable(Of Double)
            Get
                Return _p2DHeight
            End Get
            Set(value As Double?)
                _p2DHeight = value
                If Not Isp2DHeightValid() Then
                    _p2DHeight = Nothing
                End If
            End Set
        End Property

        Public Function Isp2DHeightValid() As Boolean
            Return _p2DHeight IsNot Nothing AndAlso _p2DHeight.Value > 0
        End Function

        ''' <summary>
        ''' A missing, zero or negative width is stored as Nothing, so a non-Nothing width is always
        ''' positive.
        ''' </summary>
        Public Property p2DWidth() As Nullable(Of Double)
            Get
                Return _p2DWidth
            End Get
            Set(value As Double?)
                _p2DWidth = value
                If Not Isp2DWidthValid() Then
                    _p2DWidth = Nothing
                End If
            End Set
        End Property

        Public Function Isp2DWidthValid() As Boolean
            Return _p2DWidth IsNot Nothing AndAlso _p2DWidth.Value > 0
        End Function
        Public Property IsWellVar() As Boolean
#End Region

    End Class

#End Region

End Class
End Namespace
