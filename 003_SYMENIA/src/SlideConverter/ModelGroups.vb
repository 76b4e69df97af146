' Declares value-type records that hold model data as lists of strings or numbers: geometry,
' cells, materials, strength functions, pore pressures, anchors, loads, search settings and
' analysis options. Each record groups related lists side by side. Because these are structures,
' copying one copies only its list references, so both copies then read and change the same lists.
Imports SYMENIA.EvneRa.BackEnd
Namespace SlideConverter
''' <summary>
''' Types nested in a module are promoted to the enclosing namespace for name lookup, so
''' SlideConverter.SlopeLimit resolves without naming SlideBlocks.
''' </summary>
Public Module SlideBlocks
''' <summary>
''' Four X/Y points and a Boolean flag; in a structure, fields declared with Dim are Public, as in
''' the other Dim-declared records here.
''' </summary>
Public Structure SlopeLimit
    Dim X1 As Double
    Dim X2 As Double
    Dim Y1 As Double
    Dim Y2 As Double
    Dim X3 As Double
    Dim Y3 As Double
    Dim X4 As Double
    Dim Y4 As Double
    Dim secondaryLimit As Boolean
End Structure
''' <summary>
''' The eight lists follow, in order, the eight comma-separated tokens of the record format noted
''' below. The two vertex coordinates are held as Double, while every other token stays text.
''' </summary>
Public Structure GeometryInfos
    ' File should be in format = 1,0,1,1,1,1,1,-2
    Public MaterialType As List(Of String)
    ' "1"
    Public EndFlag As List(Of String)
    ' "0"
    Public Vertex_X As List(Of Double)
    ' "1"
    Public Vertex_Y As List(Of Double)
    ' "1"
    Public Disc_XY As List(Of Double)
    ' "1"
    Public ABI As List(Of String)
    ' "1"
    Public Visible As List(Of String)
    ' "1"
    Public VericeNumber As List(Of String)
    ' "-2"
End Structure
''' <summary>
''' List fields of a structure start as Nothing, so each list here and in the other records must be
''' created with New before the first Add.
''' </summary>
Public Structure Cells
    Public Numbers As List(Of String)
    Public Vertices As List(Of String)
    Public Materials As List(Of String)
End Structure
''' <summary>
''' The red, green, blue and hatch entries are kept as text, so anything that builds a colour from
''' them must parse each entry.
''' </summary>
Public Structure MaterialProperties
    Public MaterialNames As List(Of String)
    Public reds As List(Of String)
    Public greens As List(Of String)
    Public blues As List(Of String)
    Public hatchs As List(Of String)
End Structure
''' <summary>
''' funcData is a list of lists: each inner list needs its own New before entries go in, and inner
''' lists may differ in length.
''' </summary>
Public Structure strengthFunctions
    Dim funcNumbers As List(Of Integer)
    Dim funcTypes As List(Of Integer)
    Dim funcVertices As List(Of Integer)
    Dim funcNames As List(Of String)
    Dim funcData As List(Of List(Of String))
End Structure
''' <summary>
''' All thirty fields are string lists, so numeric entries stay as text until read. Any code that
''' walks them by one shared index must keep every list the same length, because nothing here
''' enforces it.
''' </summary>
Public Structure MaterialTypes
    Public SoilNames As List(Of String)
    Public Types As List(Of String)
    Public Waters As List(Of String)
    Public wtables As List(Of String)
    Public cs As List(Of String)
    Public phis As List(Of String)
    Public uws As List(Of String)
    Public hutypes As List(Of String)
    Public withrus As List(Of String)
    Public ctypes As List(Of String)
    Public dcs As List(Of String)
    Public pca As List(Of String)
    Public pcb As List(Of String)
    Public pcc As List(Of String)
    Public pcd As List(Of String)
    Public wav As List(Of String)
    Public funcNames As List(Of String)
    Public uwbwts As List(Of String)
    ''' <summary>
    ''' This field has the same name as the piezos structure below; inside MaterialTypes the name
    ''' refers to the field.
    ''' </summary>
    Public piezos As List(Of String)
    Public mbs As List(Of String)
    Public ss As List(Of String)
    Public aas As List(Of String)
    Public sigcs As List(Of String)
    Public cdatums As List(Of String)
    Public rd_undrained As List(Of String)
    Public rd_type As List(Of String)
    Public rd_cr As List(Of String)
    Public rd_phir As List(Of String)
    Public vsr_tsratios As List(Of String)
    Public vsr_tsmins As List(Of String)
End Structure
Public Structure porePressures
' Pore pressure data
    Public pointNumbers As List(Of Long)
    Public xs As List(Of Double)
    Public ys As List(Of Double)
    Public vs As List(Of Double)
End Structure
Public Structure drawdownLine
' Draw down line vertices
    Public Vertices As String 'Strings of lists where each list represents the polyline of drawdown starting from lefth
End Structure
''' <summary>
''' As in drawdownLine, the whole vertex set sits in one string, so splitting it into points is left
''' to the reader of the field.
''' </summary>
Public Structure waterTable
' User blocked surface croods
    Public Vertices As String
End Structure
''' <summary>
''' Every setting here is held as String, including numeric ones such as Tolerance, Maxiter and
''' Gammaw and check flags such as TensileCheck. An absent entry therefore stays Nothing rather than
''' failing a conversion, and every reader must convert and range-check the value itself.
''' </summary>
Public Structure ModelDescription
    Public Version As String
    Public Title As String 'Title.. A
    Public Methods As String 'Methods.. c as in cultists.. A
    Public Units As String 'Units.. m,e,c etc.. A
    Public Seismic As String 'Seismic.. 0.0.. A
    Public Seismicv As String 'Seismic V.. 0.0.. A
    Public Water As String 'Water method.. 0..A
    Public Direction As String 'Direction.. 'R
    Public Tolerance As String 'Tolerance
    Public Maxiter As String
    Public Malpha As String
    Public TensileCheck As String
    Public TensilePercentage As String
    Public CorpengCheck As String
    Public CorpengVal As String
    Public ApplySupportToInterslice As String
    ''' <summary>
    ''' Each check flag and the value it accompanies are separate strings, so a value may be present
    ''' while its check is off.
    ''' </summary>
    Public CheckMinLambda As String
    Public CheckMaxLambda As String
    Public MinLambda As String
    Public MaxLambda As String
    Public CheckDiscardBelowFs As String
    Public CheckDiscardAboveFs As String
    Public DiscardBelowFsVal As String
    Public DiscardAboveFsVal As String
    Public InitTrialFs As String
    Public MaxChangeFs As String
    Public MinFsIter As String
    Public CheckMinFsIter As String
    Public CheckMaxChangeFs As String

    Public Gammaw As String
    Public Mode As String 'In X version.. R((Should be 0)) 
    Public Search As String 'Search method .. NONE, ENTRY / EXIT, GRID, and RADIUS ..A (Entry Exit)
    Public Circularsearch As String 'TE/TBP/RA/BOT only..0

    Public Datamode As String 'In X version.. 1
    Public Nummaterials As String 'N materials.. 5
    Public Numanchors As String 'N anchors.. 2

    Public Discretized As String
    Public FeaMeshExists As String

    Public ProbabilityAnalysis As String
    Public SensitivityAnalysis As String
    Public RandomType As String
    Public RandomMethod As String
    Public RandomSeed As String

    Public WithRu As String
    Public SeismicStage2 As String
    Public Transient As String
    Public Steffensen As String
    Public Maxnegporepressure As String
    Public UseMaxnegporepressure As String
    Public DesignSelection As String
    Public SingleSource As String
    Public AdvancedOptions As String
    Public AdvancedOptionsType As String
    Public AdvancedOptionsRddMethod As String
    Public TimeUnits As String
    Public PermeabilityUnitsImperial As String
    Public PermeabilityUnitsMetric As String
    Public StrAnalysis As String
    Public StrAuthor As String
    Public StrDateCreated As String
    Public StrCompany As String
    Public StrComments1 As String
    Public StrComments2 As String
    Public StrComments3 As String
    Public StrComments4 As String
    Public StrComments5 As String
    Public UseDateForStages As String
    Public StageNames As String
    Public interp As String
End Structure
Public Structure blockSearch
    Public samples As String
    Public leftstart As String
    Public leftend As String
    Public rightstart As String
    Public rightend As String
    Public random As String
    Public convex As String
    Public optimize As String
    Public multiple_groups As String
End Structure
Public Structure maxCoverageSearch
    Public divisionsalong As String
    Public circlesperdiv As String
    Public iterations As String
    Public percentkept As String
    Public elevation As String
    Public depth As String
    Public composite As String
End Structure
''' <summary>
''' Unlike the neighbouring search records, these fields are Integer, so they default to 0 rather
''' than Nothing.
''' </summary>
Public Structure gridSearch
    Public rinc As Integer
    Public composite As Integer

    Public reverse_curvature As Integer
End Structure
Public Structure pathSearch
    Public samples As String
    Public length As String
    Public elevation As String
    Public depth As String
    Public upperangle As String
    Public lowerangle As String
    Public random As String
    Public convex As String
    Public optimize As String
End Structure
''' <summary>
''' composite and reverse_curvature are strings here but Integer in gridSearch, so moving a value
''' between the two records needs a conversion.
''' </summary>
Public Structure threePointSearch
    Public composite As String
    Public reverse_curvature As String
    Public samples As String
    Public elevation As String
    Public depth As String
    Public upperangle As String
    Public lowerangle As String
    Public random As String
    Public weightlower As String
End Structure
''' <summary>
''' The horizontal and vertical halves mirror each other: a distribution code, a standard deviation,
''' relative bounds and an Integer field each. corellation is likewise an Integer paired with the
''' Double corelationCoeff.
''' </summary>
Public Structure seismicRandomVar
    Public hDistribution As Integer
    Public hStdDeviation As Double
    Public hRelMin As Double
    Public hRelMax As Double
    Public isOnHor As Integer
    Public vDistribution As Integer
    Public vStdDeviation As Double
    Public vRelMin As Double
    Public vRelMax As Double
    Public isOnVer As Integer
    Public corellation As Integer
    Public corelationCoeff As Double

End Structure
''' <summary>
''' Numbers stay text while the X, Y and R values are Double.
''' </summary>
Public Structure Centers
    Public Numbers As List(Of String)
    Public Xs As List(Of Double)
    Public Ys As List(Of Double)
    Public Rs As List(Of Double)
End Structure
''' <summary>
''' A single Integer that defaults to 0; nothing here sets a lower bound.
''' </summary>
Public Structure slices
    Public nSlice As Integer
End Structure
Public Structure Vertices
    Public Numbers As List(Of String)
    Public Xs As List(Of Double)
    Public Ys As List(Of Double)
End Structure
''' <summary>
''' Each anchor's two endpoints are held as X1/Y1 and X2/Y2 lists, with group_ids and
''' index_in_groups as Integer lists beside them.
''' </summary>
Public Structure anchors
    Public Numbers As List(Of String)
    Public X1s As List(Of Double)
    Public Y1s As List(Of Double)
    Public X2s As List(Of Double)
    Public Y2s As List(Of Double)
    Public materials As List(Of String)
    Public group_ids As List(Of Integer)
    Public index_in_groups As List(Of Integer)
End Structure
''' <summary>
''' Twenty-five string lists. The flag lists sit beside the values they pair with, such as
''' shear_cap_flags with shear_caps, comp_cap_flags with comp_caps, and fo_flags with fo_angs, all
''' as text.
''' </summary>
Public Structure AnchorTypes
    Public AnchorNames As List(Of String)
    Public types As List(Of String)
    Public fas As List(Of String)
    Public sps As List(Of String)
    Public caps As List(Of String)
    Public pcs As List(Of String)
    Public bsts As List(Of String)
    Public bss As List(Of String)
    Public shear_cap_flags As List(Of String)
    Public shear_caps As List(Of String)
    Public comp_cap_flags As List(Of String)
    Public comp_caps As List(Of String)
    Public tss As List(Of String)
    Public fo_flags As List(Of String)
    Public fo_angs As List(Of String)
    Public anchs As List(Of String)
    Public po_types As List(Of String)
    Public po_adhs As List(Of String)
    Public po_frics As List(Of String)
    Public cov_percs As List(Of String)
    Public ss_mods As List(Of String)
    Public mpsss As List(Of String)
    Public mpforcedirections As List(Of String)
    Public bts As List(Of String)
    Public bls As List(Of String)
End Structure
Public Structure tensionCrackProperties
    Public type As String
    Public waterDepth As String
End Structure
''' <summary>
''' Same layout as tensionCrack, but the two are distinct types, so one cannot be assigned to the
''' other without copying fields.
''' </summary>
Public Structure slideSurfaces
    Public Numbers As List(Of String)
    Public vertices As List(Of String)
End Structure
Public Structure tensionCrack
    Public Numbers As List(Of String)
    Public vertices As List(Of String)
End Structure
Public Structure piezos
    Public Numbers As List(Of String)
    Public Vertices As List(Of String)
    Public Ids As List(Of String)
End Structure
''' <summary>
''' nxs and nys are Integer lists, while the corner coordinates are Double.
''' </summary>
Public Structure grids
    Public Numbers As List(Of String)
    Public X1s As List(Of Double)
    Public Y1s As List(Of Double)
    Public X2s As List(Of Double)
    Public Y2s As List(Of Double)
    Public nxs As List(Of Integer)
    Public nys As List(Of Integer)
End Structure
''' <summary>
''' By the rule below, a stored type of 20 ends in 0 and so uses both X1/Y1 and X2/Y2, while 21 ends
''' in 1, matching ftLine, and uses one point. Compare type Mod 10 with ForceType, not the whole
''' code.
''' </summary>
Public Structure forces
    ''' <summary>
    ''' Load type codes: a type ending in 0 is given by two points (distributed), otherwise by one point (line load).
    ''' </summary>
    Public Enum ForceType
        ftDistributed = 0
        ftLine = 1
    End Enum
    ''' <summary>
    ''' Numbers is an Integer list here, unlike the string Numbers lists of the other records.
    ''' </summary>
    Public Numbers As List(Of Integer)
    Public type As List(Of Integer)
    Public X1s As List(Of Double)
    Public Y1s As List(Of Double)
    Public X2s As List(Of Double)
    Public Y2s As List(Of Double)
    Public angle As List(Of Double)
    Public load As List(Of Double)
    Public load2 As List(Of Double)
    Public stage2 As List(Of Integer)
    Public design_standard_option As List(Of Integer)
End Structure
''' <summary>
''' num is a plain Integer that nothing here keeps equal to the lengths of the lists.
''' </summary>
Public Structure materialRandomVars
    Public num As Integer
    Public materialNumbers As List(Of Integer)
    Public materialProperties As List(Of Integer)
    Public distributionType As List(Of Integer)
    Public standardDeviations As List(Of Double)
    Public relativeMins As List(Of Double)
    Public relativeMaxs As List(Of Double)
End Structure
Public Structure probabilitySettings
    Public sampling_method As String
    Public number_of_samples As String
    Public analysis_type As String
End Structure

#Region "Slide3"

''' <summary>
''' Doubles hold tolerances, factors, distances and angles, while the Integer fields hold counts and
''' on/off choices. use_max_concave_angle and use_total_concave_angle sit beside the angles they
''' name.
''' </summary>
Public Structure optimizeSurfaces
    Public min_delta_fos As Double
    Public step_reduction_factor As Double
    Public max_iterations As Integer
    Public convex_surfaces_only As Integer
    Public which_surface As Integer
    Public less_than_fs As Double
    Public snap_distance As Double
    Public snap_distance_auto As Integer
    Public do_snap As Integer
    Public use_checks As Integer
    Public max_concave_angle As Double
    Public use_max_concave_angle As Integer
    Public total_concave_angle As Double
    Public use_total_concave_angle As Integer
End Structure

#End Region

End Module
End Namespace
