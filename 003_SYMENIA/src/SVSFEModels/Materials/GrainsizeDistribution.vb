Imports SYMENIA.RenleLor5
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.View

Namespace SVSFEModels.Materials

    ''' <summary>
    ''' Defines the Grainsize Distribution Object, its properties and utilities.
    ''' </summary>

    <Serializable()>
    Public Class GrainsizeDistribution
        Implements AcceptsVisitors

#Region "Constants"

        ''' <summary>
        ''' getDataGroup splits hydrometer from sieve points with its own literal 0.075 rather than
        ''' this constant, so changing the value here does not move that split.
        ''' </summary>
        Public Const HYD_SPLIT As Single = 0.075 ' Hydrometer grain size split (mm)
        Public Const GA_START As Single = 1.26 ' Starting value input form for ga parameter
        Public Const GN_START As Single = 3.8 ' Starting value input form for gn parameter
        ''' <summary>
        ''' As a worked point, with m = 0.8 the Fred curve at D = a equals 1/ln(e + 1)^0.8 ≈
        ''' 1/1.3133^0.8 ≈ 0.804, whatever n is, because (a/D)^n is 1 there.
        ''' </summary>
        Public Const GM_START As Single = 0.8 ' Starting value input form for gm parameter
        Public Const MIN_EXPGRAINPTS As Single = 3 ' Minimum # of experimental grain size data points
        Public Const GRAIN_INDEX As Integer = 1 ' Positional index of grain-size data set in observed data matrices and parameter arrays
        Public Const MAX_GRAINSIZE_GRAPHS As Integer = 5 ' Maximum # of grain-size distribution graphs per sheet
        Public Const EPS1 As Single = 0.0001! ' Convergence criterion 1
        Public Const EPS2 As Single = 0.0001! ' Convergence criterion 2
        Public Const SIGDIFF As Single = 0.000001! ' Difference allowed between total error bimodal movement
        ''' <summary>
        ''' Both graph builders pass this value as the second argument of AddSeriesDefinition for
        ''' every fitted-curve series, so a change here also reaches those calls.
        ''' </summary>
        Public Const MAX_ITERATIONS As Integer = 400

#End Region

#Region "Private Members"

        ''' <summary>
        ''' Only the three-argument constructor assigns this; the parameterless and copy
        ''' constructors keep the metric default, since MemberCopy does not copy it. ClearFit reads
        ''' it to choose between the metric and imperial defaults for hrgr, hrbi and
        ''' Smallest_Particle_Size, whereas initialValues uses its own argument and the graph code
        ''' uses the soil's unit.
        ''' </summary>
        Private _UnitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC 'default to Metric
        Private _SoilGUID As System.Guid
        Private _Soil_Id As String ' The sample identificaiton text
        Private _Test_Date As Date ' The date soil was tested
        Private _Test_Standard As String ' Standard code/ASTM test numbers
        Private _Test_Method As String ' wet seive, dry sieve, hydrometer, combined
        Private _Lab_Name As String ' lab performing the test
        Private _Lab_Location As String ' location of the lab
        Private _Lab_Notes As String ' notes about the lab test or context
        ''' <summary>
        ''' The code compares this with the full words "Measured" and "Estimated"; the constructors
        ''' start it at "Measured". The graph builders and Get_Grain_Experimental use it to choose
        ''' which points of GSDataset form the data series.
        ''' </summary>
        Private _DataType As String ' source of the data (M-measured or E-estimated)
        ''' <summary>
        ''' getDataGroup writes "None", "Hydrometer Data", "Sieve Data" or "Mixed Data" here from
        ''' the measured points alone. RemoveSelectedSeiveData writes an empty string after removing
        ''' measured points, which the next getDataGroup call replaces.
        ''' </summary>
        Private _DataGroup As String ' Helps keep track of how the Grainsize data is composed.
        Private _TotalWeight As Double ' Total weight of the soil. This is required to be summed for each Sieve data entry 
        ''' <summary>
        ''' Holds every point for the sample in one list, told apart by each item's DataType:
        ''' "Measured" points, and estimated points tagged with a texture-standard name that the
        ''' graph builders match against the soil's TextureStandard. Most methods that walk it read
        ''' Count without a null check, so it must stay non-null; every constructor creates it.
        ''' </summary>
        Private _GSDataset As List(Of GrainsizeData) ' contains the diameter, value 
        ''' <summary>
        ''' Both graph builders call ToLower on this and match "bimodal" or "unimodal", so it must
        ''' be non-null before graphing. The parameterless constructor leaves it unset until
        ''' initialValues, a copy or a load assigns it. Any other text draws no fitted curve.
        ''' </summary>
        Private _Grainsize_Stats As String ' keeps track of whether the distribution is unimodal or bimodal based
        Private _Unimodal_Fit As Boolean ' Set to true if an unimodal fit was performed
        Private _agr As Double ' Convergence parameter a
        Private _ngr As Double ' Convergence parameter n
        Private _mgr As Double ' Convergence parameter m
        Private _hrgr As Double ' Residual parameter for unimodal
        Private _Unimodal_Error As Double ' Error between best fit and data
        ''' <summary>
        ''' Stored as Double though it counts iterations. loadDBValues does not read it, so after a
        ''' database load it keeps its earlier value.
        ''' </summary>
        Private _UfitIter As Double ' The number of iterations required for the fit
        ''' <summary>
        ''' The graph builders pass this as sGs, the reference diameter in GSCorr's denominator. At
        ''' this diameter the correction is 1 − 1^7 = 0 for any nonzero hr, so the fitted curves
        ''' fall to zero here.
        ''' </summary>
        Private _Smallest_Particle_Size As Double
        Private _Bimodal_Fit As Boolean ' Set to true if a bimodal fit was made
        Private _abi As Double ' Convergence parameter a of first curve bimodal
        Private _nbi As Double ' Convergence parameter n of first curve bimodal
        Private _mbi As Double ' Convergence parameter m of first curve bimodal
        Private _jbi As Double ' Convergence parameter a of second curve bimodal
        Private _kbi As Double ' Convergence parameter n of second curve bimodal
        Private _lbi As Double ' Convergence parameter m of second curve bimodal
        ''' <summary>
        ''' Passed as W to Digi_Bimodal and genu_bi, which weight the abi, nbi, mbi curve by W and
        ''' the jbi, kbi, lbi curve by 1 − W; a value of 0.3 gives the first curve 30% of the total.
        ''' IsBimodalValidated requires it to be a valid number.
        ''' </summary>
        Private _Bimodal_Split As Double ' Percent passing at split point.
        ''' <summary>
        ''' Passed as hr to GSCorr when the bimodal curve is drawn. It must be nonzero, because
        ''' GSCorr divides log(1 + hr/ms) by log(1 + hr/sGs) and a zero hr makes that 0/0.
        ''' </summary>
        Private _hrbi As Double ' Residual parameter between bimodal data
        Private _Bimodal_Error As Double ' Error between best fit and bimodal data
        Private _BfitIter As Double ' The number of iterations for a bimodal fit
        Private _USDA_Percent_Clay As Double ' Percentage of clay based on the USDA soil standard
        Private _USDA_Percent_Silt As Double ' Percentage of silt based on the USDA soil standard
        Private _USDA_Percent_Sand As Double ' Percentage of sand based on the USDA soil standard
        Private _USDA_Percent_Coarse As Double ' Percentage of coarse based on the USDA soil standard
        ''' <summary>
        ''' Not refreshed when a fraction changes through its property; call
        ''' CalculateUSDAPercentageTotal after changing any of the four. The same holds for the USCS
        ''' and AASHTO totals below.
        ''' </summary>
        Private _USDAPercentTotal As Double ' Total of all the USDA percentage fields
        Private _USCS_Percent_Clay As Double ' Percentage of clay based on the USCS soil standard
        Private _USCS_Percent_Silt As Double ' Percentage of silt based on the USCS soil standard
        Private _USCS_Percent_Sand As Double ' Percentage of sand based on the USCS soil standard
        Private _USCS_Percent_Coarse As Double ' Percentage of coarse based on the USCS soil standard
        Private _USCSPercentTotal As Double ' Total of all the USCS percentage fields
        Private _AASHTO_Percent_Clay As Double ' Percentage of clay based on the AASHTO soil standard
        Private _AASHTO_Percent_Silt As Double ' Percentage of silt based on the AASHTO soil standard
        Private _AASHTO_Percent_Sand As Double ' Percentage of sand based on the AASHTO soil standard
        Private _AASHTO_Percent_Coarse As Double ' Percentage of coarse based on the AASHTO soil standard
        Private _AASHTOPercentTotal As Double ' Total of all the AASHTO percentage fields.
        Private _Percent_Organic As Double ' Percent organic of the soil
        Private _D5 As Double ' Diameter for 5% passing
        Private _D10 As Double ' Diameter for 10% passing
        Private _D16 As Double ' Diameter for 16% passing
        Private _D20 As Double ' Diameter for 20% passing
        Private _D25 As Double ' Diameter for 25% passing
        Private _D30 As Double ' Diameter for 30% passing
        Private _D50 As Double ' Diameter for 50% passing
        Private _D60 As Double ' Diameter for 60% passing
        Private _D75 As Double ' Diameter for 75% passing
        Private _D84 As Double ' Diameter for 84% passing
        Private _D95 As Double ' Diameter for 95% passing
        Private _Modes As Double ' mode or the value with the greatest deviation on the z axis
        Private _Median As Double ' median or 50% value
        Private _Graphic_Mean As Double
        Private _Phi_Quartile_Skewness As Double 'from form view
        Private _Graphic_Skewness As Double
        Private _Inclusive_Graphic_Skewness As Double
        Private _Kurtosis As Double
        Private _Graphic_Standard_Deviation As Double
        Private _Inclusive_Graphic_Standard_Deviation As Double
        Private _Cc As Double ' coefficient of concavity
        Private _Cu As Double ' coefficient of uniformity
        Private _Effective_Grain_Diameter As Double
        Private _Sorting_Index As Double

#End Region

#Region " Public Shared Members"
        ''' <summary>
        ''' Lower limit, in millimetres, for the first diameter the digitizers sample; it is scaled
        ''' by 0.03937 for imperial units. It is shared and writable rather than constant, so a
        ''' change affects every later digitizing in the process.
        ''' </summary>
        Public Shared MINPLOTSIZE As Double = 0.000001

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Sets the strings, the point list and the organic percent, but not the unit-dependent fit
        ''' defaults, Grainsize_Stats or DataGroup. Callers that graph an instance built this way
        ''' need initialValues or a database load first.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            Me.Soil_Id = ""
            Me.Test_Standard = ""
            Me.Test_Method = ""
            Me.Lab_Name = ""
            Me.Lab_Location = ""
            Me.Lab_Notes = ""
            Me.DataType = "Measured"
            Me.TotalWeight = 0.0#
            Me.GSDataset = New List(Of GrainsizeData)
            Me.Percent_Organic = 0.0#

        End Sub

        ''' <summary>
        ''' The generic defaults run first, and initialValues then overwrites DataType,
        ''' Test_Standard and Test_Method and sets the fit defaults for the given unit; its Boolean
        ''' result is ignored. _UnitType is stored before that call so that later ClearFit calls use
        ''' the same unit.
        ''' </summary>
        Public Sub New(ByVal sGUID As System.Guid, ByVal sID As String, ByVal unitType As GeneralDEF.UNIT_TYPE)
            MyBase.New()

            Me.Soil_Id = ""
            Me.Test_Standard = ""
            Me.Test_Method = ""
            Me.Lab_Name = ""
            Me.Lab_Location = ""
            Me.Lab_Notes = ""
            Me.DataType = "Measured"
            Me.TotalWeight = 0.0#
            Me.GSDataset = New List(Of GrainsizeData)
            Me.Percent_Organic = 0.0#

            Me.SoilGUID = sGUID
            Me.Soil_Id = sID
            _UnitType = unitType
            initialValues(unitType)

        End Sub

        ''' <summary>
        ''' Starts from the same defaults as the parameterless constructor and then overwrites the
        ''' fields from orgGZD through MemberCopy. _UnitType is not among them, so ClearFit treats
        ''' the copy as metric whatever the source's unit.
        ''' </summary>
        Public Sub New(ByVal orgGZD As GrainsizeDistribution)
            MyBase.New()

            Me.Soil_Id = ""
            Me.Test_Standard = ""
            Me.Test_Method = ""
            Me.Lab_Name = ""
            Me.Lab_Location = ""
            Me.Lab_Notes = ""
            Me.DataType = "Measured"
            Me.TotalWeight = 0.0#
            Me.GSDataset = New List(Of GrainsizeData)
            Me.Percent_Organic = 0.0#

            MemberCopy(orgGZD)

        End Sub

        ''' <summary>
        ''' Takes Object and casts with CType. A non-GrainsizeDistribution argument raises
        ''' InvalidCastException, and Nothing fails on the first property read. Each public property
        ''' is copied through its setter, and GSDataset receives the source's contents rather than
        ''' its list.
        ''' </summary>
        Private Sub MemberCopy(ByVal obj As Object)


            Dim temp As GrainsizeDistribution = CType(obj, GrainsizeDistribution)
            Me.SoilGUID = temp.SoilGUID
            Me.Soil_Id = temp.Soil_Id
            Me.Test_Date = temp.Test_Date
            Me.Test_Standard = temp.Test_Standard
            Me.Test_Method = temp.Test_Method
            Me.Lab_Name = temp.Lab_Name
            Me.Lab_Location = temp.Lab_Location
            Me.Lab_Notes = temp.Lab_Notes
            Me.DataType = temp.DataType
            Me.DataGroup = temp.DataGroup
            Me.TotalWeight = temp.TotalWeight

            ' The list here is kept and refilled rather than replaced by temp's list. Later
            ' additions or removals on either object therefore leave the other's list unchanged.
            ' Clear comes first so that the result holds exactly temp's points.
            If Me.GSDataset Is Nothing Then
                Me.GSDataset = New List(Of GrainsizeData)
            End If
            Me.GSDataset.Clear()
            Me.GSDataset.AddRange(temp.GSDataset)

            Me.Grainsize_Stats = temp.Grainsize_Stats
            Me.Unimodal_Fit = temp.Unimodal_Fit
            Me.agr = temp.agr
            Me.ngr = temp.ngr
            Me.mgr = temp.mgr
            Me.hrgr = temp.hrgr
            Me.Unimodal_Error = temp.Unimodal_Error
            Me.UfitIter = temp.UfitIter
            Me.Smallest_Particle_Size = temp.Smallest_Particle_Size
            Me.Bimodal_Fit = temp.Bimodal_Fit()
            Me.abi = temp.abi
            Me.nbi = temp.nbi
            Me.mbi = temp.mbi
            Me.jbi = temp.jbi
            Me.kbi = temp.kbi
            Me.lbi = temp.lbi
            Me.Bimodal_Split = temp.Bimodal_Split
            Me.hrbi = temp.hrbi
            Me.Bimodal_Error = temp.Bimodal_Error
            Me.BfitIter = temp.BfitIter
            Me.USDA_Percent_Clay = temp.USDA_Percent_Clay
            Me.USDA_Percent_Silt = temp.USDA_Percent_Silt
            Me.USDA_Percent_Sand = temp.USDA_Percent_Sand
            Me.USDA_Percent_Coarse = temp.USDA_Percent_Coarse
            Me.USDAPercentTotal = temp.USDAPercentTotal
            Me.USCS_Percent_Clay = temp.USCS_Percent_Clay
            Me.USCS_Percent_Silt = temp.USCS_Percent_Silt
            Me.USCS_Percent_Sand = temp.USCS_Percent_Sand
            Me.USCS_Percent_Coarse = temp.USCS_Percent_Coarse
            Me.USCSPercentTotal = temp.USCSPercentTotal
            Me.AASHTO_Percent_Clay = temp.AASHTO_Percent_Clay
            Me.AASHTO_Percent_Silt = temp.AASHTO_Percent_Silt
            Me.AASHTO_Percent_Sand = temp.AASHTO_Percent_Sand
            Me.AASHTO_Percent_Coarse = temp.AASHTO_Percent_Coarse
            Me.AASHTOPercentTotal = temp.AASHTOPercentTotal
            Me.Percent_Organic = temp.Percent_Organic
            Me.D5 = temp.D5
            Me.D10 = temp.D10
            Me.D16 = temp.D16
            Me.D20 = temp.D20
            Me.D25 = temp.D25
            Me.D30 = temp.D30
            Me.D50 = temp.D50
            Me.D60 = temp.D60
            Me.D75 = temp.D75
            Me.D84 = temp.D84
            Me.D95 = temp.D95
            Me.Modes = temp.Modes
            Me.Median = temp.Median
            Me.Graphic_Mean = temp.Graphic_Mean
            Me.Phi_Quartile_Skewness = temp.Phi_Quartile_Skewness
            Me.Graphic_Skewness = temp.Graphic_Skewness
            Me.Inclusive_Graphic_Skewness = temp.Inclusive_Graphic_Skewness
            Me.Kurtosis = temp.Kurtosis
            Me.Graphic_Standard_Deviation = temp.Graphic_Standard_Deviation
            Me.Inclusive_Graphic_Standard_Deviation = temp.Inclusive_Graphic_Standard_Deviation
            Me.Cc = temp.Cc
            Me.Cu = temp.Cu
            Me.Effective_Grain_Diameter = temp.Effective_Grain_Diameter
            Me.Sorting_Index = temp.Sorting_Index

        End Sub

#End Region

#Region "Properties"

        Public Property SoilGUID() As System.Guid
            Get
                Return Me._SoilGUID
            End Get
            Set(ByVal value As System.Guid)
                Me._SoilGUID = value
            End Set
        End Property

        Public Property Soil_Id() As String
            Get
                Return Me._Soil_Id
            End Get
            Set(ByVal value As String)
                Me._Soil_Id = value
            End Set
        End Property

        Public Property Test_Date() As Date
            Get
                Return Me._Test_Date
            End Get
            Set(ByVal value As Date)
                Me._Test_Date = value
            End Set
        End Property

        Public Property Test_Standard() As String
            Get
                Return Me._Test_Standard
            End Get
            Set(ByVal value As String)
                Me._Test_Standard = value
            End Set
        End Property

        Public Property Test_Method() As String
            Get
                Return Me._Test_Method
            End Get
            Set(ByVal value As String)
                Me._Test_Method = value
            End Set
        End Property

        Public Property Lab_Name() As String
            Get
                Return Me._Lab_Name
            End Get
            Set(ByVal value As String)
                Me._Lab_Name = value
            End Set
        End Property

        Public Property Lab_Location() As String
            Get
                Return Me._Lab_Location
            End Get
            Set(ByVal value As String)
                Me._Lab_Location = value
            End Set
        End Property

        Public Property Lab_Notes() As String
            Get
                Return Me._Lab_Notes
            End Get
            Set(ByVal value As String)
                Me._Lab_Notes = value
            End Set
        End Property

        Public Property DataType() As String
            Get
                Return Me._DataType
            End Get
            Set(ByVal value As String)
                Me._DataType = value
            End Set
        End Property

        Public Property DataGroup() As String
            Get
                Return Me._DataGroup
            End Get
            Set(ByVal value As String)
                Me._DataGroup = value
            End Set
        End Property

        Public Property TotalWeight() As Double
            Get
                Return Me._TotalWeight
            End Get
            Set(ByVal value As Double)
                Me._TotalWeight = value
            End Set
        End Property

        ''' <summary>
        ''' Setting this swaps the whole list object. A Nothing here makes the Count reads in
        ''' getGSDatasetCount, getGSDataIndex, RemoveSelectedSeiveData and RemoveOneMeasuredGSData
        ''' throw, while GetMeasuredGrainsizeData and Get_Grain_Experimental check for it.
        ''' </summary>
        Public Property GSDataset() As List(Of GrainsizeData)
            Get
                Return Me._GSDataset
            End Get
            Set(ByVal value As List(Of GrainsizeData))
                Me._GSDataset = value
            End Set
        End Property

        Public Property Grainsize_Stats() As String
            Get
                Return Me._Grainsize_Stats
            End Get
            Set(ByVal value As String)
                Me._Grainsize_Stats = value
            End Set
        End Property

        Public Property Unimodal_Fit() As Boolean
            Get
                Return Me._Unimodal_Fit
            End Get
            Set(ByVal value As Boolean)
                Me._Unimodal_Fit = value
            End Set
        End Property

        Public Property agr() As Double
            Get
                Return Me._agr
            End Get
            Set(ByVal value As Double)
                Me._agr = value
            End Set
        End Property

        Public Property ngr() As Double
            Get
                Return Me._ngr
            End Get
            Set(ByVal value As Double)
                Me._ngr = value
            End Set
        End Property

        Public Property mgr() As Double
            Get
                Return Me._mgr
            End Get
            Set(ByVal value As Double)
                Me._mgr = value
            End Set
        End Property

        Public Property hrgr() As Double
            Get
                Return Me._hrgr
            End Get
            Set(ByVal value As Double)
                Me._hrgr = value
            End Set
        End Property

        Public Property Unimodal_Error() As Double
            Get
                Return Me._Unimodal_Error
            End Get
            Set(ByVal value As Double)
                Me._Unimodal_Error = value
            End Set
        End Property

        Public Property UfitIter() As Double
            Get
                Return Me._UfitIter
            End Get
            Set(ByVal value As Double)
                Me._UfitIter = value
            End Set
        End Property

        Public Property Smallest_Particle_Size() As Double
            Get
                Return Me._Smallest_Particle_Size
            End Get
            Set(ByVal value As Double)
                Me._Smallest_Particle_Size = value
            End Set
        End Property

        Public Property Bimodal_Fit() As Boolean
            Get
                Return Me._Bimodal_Fit
            End Get
            Set(ByVal value As Boolean)
                Me._Bimodal_Fit = value
            End Set
        End Property

        Public Property abi() As Double
            Get
                Return Me._abi
            End Get
            Set(ByVal value As Double)
                Me._abi = value
            End Set
        End Property

        Public Property nbi() As Double
            Get
                Return Me._nbi
            End Get
            Set(ByVal value As Double)
                Me._nbi = value
            End Set
        End Property

        Public Property mbi() As Double
            Get
                Return Me._mbi
            End Get
            Set(ByVal value As Double)
                Me._mbi = value
            End Set
        End Property

        Public Property jbi() As Double
            Get
                Return Me._jbi
            End Get
            Set(ByVal value As Double)
                Me._jbi = value
            End Set
        End Property

        Public Property kbi() As Double
            Get
                Return Me._kbi
            End Get
            Set(ByVal value As Double)
                Me._kbi = value
            End Set
        End Property

        Public Property lbi() As Double
            Get
                Return Me._lbi
            End Get
            Set(ByVal value As Double)
                Me._lbi = value
            End Set
        End Property

        Public Property Bimodal_Split() As Double
            Get
                Return Me._Bimodal_Split
            End Get
            Set(ByVal value As Double)
                Me._Bimodal_Split = value
            End Set
        End Property

        Public Property hrbi() As Double
            Get
                Return Me._hrbi
            End Get
            Set(ByVal value As Double)
                Me._hrbi = value
            End Set
        End Property

        Public Property Bimodal_Error() As Double
            Get
                Return Me._Bimodal_Error
            End Get
            Set(ByVal value As Double)
                Me._Bimodal_Error = value
            End Set
        End Property

        Public Property BfitIter() As Double
            Get
                Return Me._BfitIter
            End Get
            Set(ByVal value As Double)
                Me._BfitIter = value
            End Set
        End Property

        Public Property USDA_Percent_Clay() As Double
            Get
                Return Me._USDA_Percent_Clay
            End Get
            Set(ByVal value As Double)
                Me._USDA_Percent_Clay = value
            End Set
        End Property

        Public Property USDA_Percent_Silt() As Double
            Get
                Return Me._USDA_Percent_Silt
            End Get
            Set(ByVal value As Double)
                Me._USDA_Percent_Silt = value
            End Set
        End Property

        Public Property USDA_Percent_Sand() As Double
            Get
                Return Me._USDA_Percent_Sand
            End Get
            Set(ByVal value As Double)
                Me._USDA_Percent_Sand = value
            End Set
        End Property

        Public Property USDA_Percent_Coarse() As Double
            Get
                Return Me._USDA_Percent_Coarse
            End Get
            Set(ByVal value As Double)
                Me._USDA_Percent_Coarse = value
            End Set
        End Property


        Public Property USDAPercentTotal() As Double
            Get
                Return Me._USDAPercentTotal
            End Get
            Set(ByVal value As Double)
                Me._USDAPercentTotal = value
            End Set
        End Property

        Public Property USCS_Percent_Clay() As Double
            Get
                Return Me._USCS_Percent_Clay
            End Get
            Set(ByVal value As Double)
                Me._USCS_Percent_Clay = value
            End Set
        End Property

        Public Property USCS_Percent_Silt() As Double
            Get
                Return Me._USCS_Percent_Silt
            End Get
            Set(ByVal value As Double)
                Me._USCS_Percent_Silt = value
            End Set
        End Property

        Public Property USCS_Percent_Sand() As Double
            Get
                Return Me._USCS_Percent_Sand
            End Get
            Set(ByVal value As Double)
                Me._USCS_Percent_Sand = value
            End Set
        End Property

        Public Property USCS_Percent_Coarse() As Double
            Get
                Return Me._USCS_Percent_Coarse
            End Get
            Set(ByVal value As Double)
                Me._USCS_Percent_Coarse = value
            End Set
        End Property

        Public Property USCSPercentTotal() As Double
            Get
                Return Me._USCSPercentTotal
            End Get
            Set(ByVal value As Double)
                Me._USCSPercentTotal = value
            End Set
        End Property

        Public Property AASHTO_Percent_Clay() As Double
            Get
                Return Me._AASHTO_Percent_Clay
            End Get
            Set(ByVal value As Double)
                Me._AASHTO_Percent_Clay = value
            End Set
        End Property
        Public Property AASHTO_Percent_Silt() As Double
            Get
                Return Me._AASHTO_Percent_Silt
            End Get
            Set(ByVal value As Double)
                Me._AASHTO_Percent_Silt = value
            End Set
        End Property

        Public Property AASHTO_Percent_Sand() As Double
            Get
                Return Me._AASHTO_Percent_Sand
            End Get
            Set(ByVal value As Double)
                Me._AASHTO_Percent_Sand = value
            End Set
        End Property

        Public Property AASHTO_Percent_Coarse() As Double
            Get
                Return Me._AASHTO_Percent_Coarse
            End Get
            Set(ByVal value As Double)
                Me._AASHTO_Percent_Coarse = value
            End Set
        End Property

        Public Property AASHTOPercentTotal() As Double
            Get
                Return Me._AASHTOPercentTotal
            End Get
            Set(ByVal value As Double)
                Me._AASHTOPercentTotal = value
            End Set
        End Property

        Public Property Percent_Organic() As Double
            Get
                Return Me._Percent_Organic
            End Get
            Set(ByVal value As Double)
                Me._Percent_Organic = value
            End Set
        End Property

        Public Property D5() As Double
            Get
                Return Me._D5
            End Get
            Set(ByVal value As Double)
                Me._D5 = value
            End Set
        End Property

        Public Property D10() As Double
            Get
                Return Me._D10
            End Get
            Set(ByVal value As Double)
                Me._D10 = value
            End Set
        End Property

        Public Property D16() As Double
            Get
                Return Me._D16
            End Get
            Set(ByVal value As Double)
                Me._D16 = value
            End Set
        End Property

        Public Property D20() As Double
            Get
                Return Me._D20
            End Get
            Set(ByVal value As Double)
                Me._D20 = value
            End Set
        End Property

        Public Property D25() As Double
            Get
                Return Me._D25
            End Get
            Set(ByVal value As Double)
                Me._D25 = value
            End Set
        End Property

        Public Property D30() As Double
            Get
                Return Me._D30
            End Get
            Set(ByVal value As Double)
                Me._D30 = value
            End Set
        End Property

        Public Property D50() As Double
            Get
                Return Me._D50
            End Get
            Set(ByVal value As Double)
                Me._D50 = value
            End Set
        End Property

        Public Property D60() As Double
            Get
                Return Me._D60
            End Get
            Set(ByVal value As Double)
                Me._D60 = value
            End Set
        End Property

        Public Property D75() As Double
            Get
                Return Me._D75
            End Get
            Set(ByVal value As Double)
                Me._D75 = value
            End Set
        End Property

        Public Property D84() As Double
            Get
                Return Me._D84
            End Get
            Set(ByVal value As Double)
                Me._D84 = value
            End Set
        End Property

        Public Property D95() As Double
            Get
                Return Me._D95
            End Get
            Set(ByVal value As Double)
                Me._D95 = value
            End Set
        End Property

        Public Property Modes() As Double
            Get
                Return Me._Modes
            End Get
            Set(ByVal value As Double)
                Me._Modes = value
            End Set
        End Property

        Public Property Median() As Double
            Get
                Return Me._Median
            End Get
            Set(ByVal value As Double)
                Me._Median = value
            End Set
        End Property

        Public Property Graphic_Mean() As Double
            Get
                Return Me._Graphic_Mean
            End Get
            Set(ByVal value As Double)
                Me._Graphic_Mean = value
            End Set
        End Property


        Public Property Phi_Quartile_Skewness() As Double
            Get
                Return Me._Phi_Quartile_Skewness
            End Get
            Set(ByVal value As Double)
                Me._Phi_Quartile_Skewness = value
            End Set
        End Property

        Public Property Graphic_Skewness() As Double
            Get
                Return Me._Graphic_Skewness
            End Get
            Set(ByVal value As Double)
                Me._Graphic_Skewness = value
            End Set
        End Property


        Public Property Inclusive_Graphic_Skewness() As Double
            Get
                Return Me._Inclusive_Graphic_Skewness
            End Get
            Set(ByVal value As Double)
                Me._Inclusive_Graphic_Skewness = value
            End Set
        End Property

        Public Property Kurtosis() As Double
            Get
                Return Me._Kurtosis
            End Get
            Set(ByVal value As Double)
                Me._Kurtosis = value
            End Set
        End Property

        Public Property Graphic_Standard_Deviation() As Double
            Get
                Return Me._Graphic_Standard_Deviation
            End Get
            Set(ByVal value As Double)
                Me._Graphic_Standard_Deviation = value
            End Set
        End Property

        Public Property Inclusive_Graphic_Standard_Deviation() As Double
            Get
                Return Me._Inclusive_Graphic_Standard_Deviation
            End Get
            Set(ByVal value As Double)
                Me._Inclusive_Graphic_Standard_Deviation = value
            End Set
        End Property

        Public Property Cc() As Double
            Get
                Return Me._Cc
            End Get
            Set(ByVal value As Double)
                Me._Cc = value
            End Set
        End Property


        Public Property Cu() As Double
            Get
                Return Me._Cu
            End Get
            Set(ByVal value As Double)
                Me._Cu = value
            End Set
        End Property

        Public Property Effective_Grain_Diameter() As Double
            Get
                Return Me._Effective_Grain_Diameter
            End Get
            Set(ByVal value As Double)
                Me._Effective_Grain_Diameter = value
            End Set
        End Property

        Public Property Sorting_Index() As Double
            Get
                Return Me._Sorting_Index
            End Get
            Set(ByVal value As Double)
                Me._Sorting_Index = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Resets the test metadata and the fit-related defaults for a new sample; Test_Date takes
        ''' the current local time. Returns True once every assignment has run. Any exception is
        ''' swallowed and reported only as False, and fields assigned before the failure keep their
        ''' new values.
        ''' </summary>
        Public Function initialValues(ByVal unitType As GeneralDEF.UNIT_TYPE) As Boolean

            Try

                Me.Test_Date = Date.Now
                Me.DataType = "Measured"
                Me.DataGroup = "None"
                Me.Grainsize_Stats = "Unimodal"
                Me.Unimodal_Fit = False
                Me.Bimodal_Fit = False
                Me.Test_Standard = "ASTM D422-54T"
                Me.Test_Method = "Dry Sieve"
                ' The imperial value is the metric 0.00001 times 0.03937, the factor the
                ' digitizers use to scale millimetres to inches. CSng narrows the chosen value to
                ' Single before it is stored in the Double property, so the stored number is the
                ' nearest Single rather than the exact literal.
                Me.Smallest_Particle_Size = CSng(IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.0000003937))
                ' hrgr and hrbi start equal to Smallest_Particle_Size. GSCorr needs a nonzero hr,
                ' and with this choice the correction reaches zero exactly at the smallest
                ' particle size.
                Me.hrgr = CSng(IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.0000003937))
                Me.hrbi = CSng(IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.0000003937))
                Me.Percent_Organic = 0

                Return True

            Catch ex As Exception
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Classifies the measured points by diameter and stores the result. Only points whose
        ''' DataType equals "Measured" exactly, case included, count; estimated ones are ignored.
        ''' Example: measured diameters 0.002 then 0.5 move the group from "None" to "Hydrometer
        ''' Data" and then to "Mixed Data", which returns at once. An empty list or a list with no
        ''' measured points leaves "None". Any exception, such as a point with a Nothing DataType,
        ''' is caught, and the group reached so far is returned.
        ''' </summary>
        Public Function getDataGroup() As String

            ' This function will set the grainsize distribution data group and returns the string value.

            Try

                ' Resetting first keeps an earlier classification from surviving after the points
                ' have changed.
                Me.DataGroup = "None"

                If Me.GSDataset.Count > 0 Then

                    For Each aGS As GrainsizeData In Me.GSDataset

                        If aGS.DataType.Equals("Measured") Then
                            ' Diameters below 0.075 count as hydrometer points; 0.075 itself and
                            ' anything larger count as sieve points.
                            If aGS.ParticleDiameter < 0.075 Then

                                Select Case Me.DataGroup

                                    Case "None", ""
                                        Me.DataGroup = "Hydrometer Data"

                                    ' Once both kinds have been seen, no later point can change
                                    ' the result, so the loop stops early.
                                    Case "Sieve Data"
                                        Me.DataGroup = "Mixed Data"
                                        Return Me.DataGroup

                                End Select

                            Else

                                Select Case Me.DataGroup

                                    Case "None", ""
                                        Me.DataGroup = "Sieve Data"

                                    Case "Hydrometer Data"
                                        Me.DataGroup = "Mixed Data"
                                        Return Me.DataGroup

                                End Select

                            End If
                        End If

                    Next

                End If

            Catch ex As Exception
            End Try

            Return Me.DataGroup

        End Function

        ''' <summary>
        ''' Reloads the point list for SoilGUID, which must already be set. The list is cleared only
        ''' when the query returns rows, so an empty result keeps the points already held; DataGroup
        ''' is recomputed either way. Returns False on any exception, which can leave the list
        ''' cleared and only partly refilled.
        ''' </summary>
        Public Function loadDBGSDataset() As Boolean

            Try

                Dim temp As DataTable = DBController.Instance.GetGSDataset(Me.SoilGUID)

                If temp IsNot Nothing AndAlso temp.Rows.Count > 0 Then

                    Me.GSDataset.Clear()

                    Dim GRData As GrainsizeData

                    For i As Integer = 0 To temp.Rows.Count - 1

                        ' Each new point is tagged with this distribution's current SoilGUID and
                        ' Soil_Id.
                        GRData = New GrainsizeData(Me.SoilGUID, Me.Soil_Id)
                        ' Each row must carry all six named columns. DataRow throws
                        ' ArgumentException for an unknown column name, and the Catch turns that
                        ' into False.
                        GRData.SieveNo = DBController.convertDBString(temp.Rows(i).Item("Sieve_No"))
                        GRData.ParticleDiameter = DBController.convertDBSingle(temp.Rows(i).Item("Particle_Diameter"))
                        GRData.PercentPassing = DBController.convertDBSingle(temp.Rows(i).Item("Percent_Passing"))
                        GRData.WeightRetained = DBController.convertDBSingle(temp.Rows(i).Item("Weight_Retained"))
                        GRData.CumulativeWeight = DBController.convertDBSingle(temp.Rows(i).Item("Cumulative_Weight"))
                        GRData.DataType = DBController.convertDBString(temp.Rows(i).Item("DataType"))

                        Me.GSDataset.Add(GRData)

                    Next

                End If

                ' getDataGroup already stores its result in DataGroup; this assignment writes the
                ' same value back.
                Me.DataGroup = Me.getDataGroup

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Reads the first row returned for SoilGUID into the scalar fields. Returns 0 when a row
        ''' was read, 1 when no row exists with the fields unchanged, and 2 on any exception, in
        ''' which case fields assigned before the failure keep their new values. UfitIter, BfitIter
        ''' and DataGroup are not read and keep their previous values; loadDBGSDataset loads the
        ''' points separately.
        ''' </summary>
        Public Function loadDBValues() As Integer

            Try

                Dim temp As DataTable = DBController.Instance.GetGSdistribution(Me.SoilGUID)

                If temp IsNot Nothing AndAlso temp.Rows.Count > 0 Then

                    ' Soil_Id is overwritten from the row, replacing any id given at construction.
                    Me.Soil_Id = DBController.convertDBString(temp.Rows(0).Item("Soil_Id"))
                    Me.Test_Date = DBController.convertDBDate(temp.Rows(0).Item("Test_Date"))
                    Me.Test_Standard = DBController.convertDBString(temp.Rows(0).Item("Test_Standard"))
                    Me.Test_Method = DBController.convertDBString(temp.Rows(0).Item("Test_Method"))
                    Me.Lab_Name = DBController.convertDBString(temp.Rows(0).Item("Lab_Name"))
                    Me.Lab_Location = DBController.convertDBString(temp.Rows(0).Item("Lab_Location"))
                    Me.Lab_Notes = DBController.convertDBString(temp.Rows(0).Item("Lab_Notes"))
                    Me.DataType = DBController.convertDBString(temp.Rows(0).Item("DataType"))

                    Me.TotalWeight = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("TotalWeight"))

                    Me.Grainsize_Stats = DBController.convertDBString(temp.Rows(0).Item("Grainsize_Stats"))

                    ' The fit flags are read as stored. The graph builders choose curves from
                    ' Grainsize_Stats and the validators, not from these flags.
                    Me.Unimodal_Fit = DBController.convertDBBoolean(temp.Rows(0).Item("Unimodal_Fit"))
                    Me.agr = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("agr"))
                    Me.ngr = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("ngr"))
                    Me.mgr = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("mgr"))
                    Me.hrgr = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("hrgr"))
                    Me.Unimodal_Error = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Unimodal_Error"))
                    Me.Smallest_Particle_Size = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Smallest_Particle_Size"))

                    Me.Bimodal_Fit = DBController.convertDBBoolean(temp.Rows(0).Item("Bimodal_Fit"))
                    Me.abi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("abi"))
                    Me.nbi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("nbi"))
                    Me.mbi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("mbi"))
                    Me.jbi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("jbi"))
                    Me.kbi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("kbi"))
                    Me.lbi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("lbi"))
                    Me.Bimodal_Split = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Bimodal_Split"))
                    Me.hrbi = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("hrbi"))
                    Me.Bimodal_Error = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Bimodal_Error"))

                    Me.USDA_Percent_Clay = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USDA_Percent_Clay"))
                    Me.USDA_Percent_Silt = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USDA_Percent_Silt"))
                    Me.USDA_Percent_Sand = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USDA_Percent_Sand"))
                    Me.USDA_Percent_Coarse = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USDA_Percent_Coarse"))
                    ' The total is recomputed from the four fractions just read rather than taken
                    ' from storage. If any fraction is invalid, the total keeps whatever it held
                    ' before.
                    Me.CalculateUSDAPercentageTotal()

                    Me.USCS_Percent_Clay = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USCS_Percent_Clay"))
                    Me.USCS_Percent_Silt = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USCS_Percent_Silt"))
                    Me.USCS_Percent_Sand = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USCS_Percent_Sand"))
                    Me.USCS_Percent_Coarse = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("USCS_Percent_Coarse"))
                    Me.CalculateUSCSPercentageTotal()

                    Me.AASHTO_Percent_Clay = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("AASHTO_Percent_Clay"))
                    Me.AASHTO_Percent_Silt = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("AASHTO_Percent_Silt"))
                    Me.AASHTO_Percent_Sand = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("AASHTO_Percent_Sand"))
                    Me.AASHTO_Percent_Coarse = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("AASHTO_Percent_Coarse"))
                    Me.CalculateAASHTOPercentageTotal()

                    Me.Percent_Organic = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Percent_Organic"))
                    ' The organic percentage is the only field replaced by zero when invalid;
                    ' every other field keeps the converted value as it came back.
                    If Not Validator.IsValidDouble(Me.Percent_Organic) Then
                        Me.Percent_Organic = 0.0#
                    End If

                    Me.D5 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D5"))
                    Me.D10 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D10"))
                    Me.D16 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D16"))
                    Me.D20 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D20"))
                    Me.D25 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D25"))
                    Me.D30 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D30"))
                    Me.D50 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D50"))
                    Me.D60 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D60"))
                    Me.D75 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D75"))
                    Me.D84 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D84"))
                    Me.D95 = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("D95"))


                    Me.Modes = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Modes"))
                    Me.Median = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Median"))
                    Me.Graphic_Mean = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Graphic_Mean"))
                    Me.Phi_Quartile_Skewness = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Phi_Quartile_Skewness"))
                    Me.Graphic_Skewness = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Graphic_Skewness"))
                    Me.Inclusive_Graphic_Skewness = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Inclusive_Graphic_Skewness"))
                    Me.Kurtosis = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Kurtosis"))
                    Me.Graphic_Standard_Deviation = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Graphic_Standard_Deviation"))
                    Me.Inclusive_Graphic_Standard_Deviation = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Inclusive_Graphic_Standard_Deviation"))
                    Me.Cc = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Cc"))
                    Me.Cu = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Cu"))
                    Me.Effective_Grain_Diameter = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Effective_Grain_Diameter"))
                    Me.Sorting_Index = DBController.convertDBNumberAsDouble(temp.Rows(0).Item("Sorting_Index"))

                    Return 0

                Else
                    Return 1
                End If

            Catch ex As Exception
                Return 2
            End Try

        End Function

        ''' <summary>
        ''' Resets the fit, all percentages, and all diameters and statistics. Metadata,
        ''' Grainsize_Stats, DataGroup and the point list are left untouched. The three steps write
        ''' disjoint fields, so their order does not matter.
        ''' </summary>
        Public Sub ClearAllData()
            ClearFit()
            ClearPercentage()
            ClearDiameterAndStat()

        End Sub

        ''' <summary>
        ''' Zeroes every fit parameter, error and iteration count, and clears both fit flags. hrgr,
        ''' hrbi and Smallest_Particle_Size go back to the unit defaults used by initialValues
        ''' rather than to zero: GSCorr needs a nonzero hr, and a non-positive sGs makes it return
        ''' 0. The unit comes from _UnitType, which is metric unless the three-argument constructor
        ''' set it.
        ''' </summary>
        Public Sub ClearFit()

            Me.Unimodal_Fit = False
            Me.agr = 0
            Me.ngr = 0
            Me.mgr = 0
            Me.hrgr = CSng(IIf(_UnitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.0000003937))
            Me.Unimodal_Error = 0
            Me.UfitIter = 0
            Me.Smallest_Particle_Size = CSng(IIf(_UnitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.0000003937))

            Me.Bimodal_Fit = False
            Me.abi = 0
            Me.nbi = 0
            Me.mbi = 0
            Me.hrbi = CSng(IIf(_UnitType = GeneralDEF.UNIT_TYPE.METRIC, 0.00001, 0.0000003937))
            Me.jbi = 0
            Me.kbi = 0
            Me.lbi = 0
            Me.Bimodal_Split = 0
            Me.Bimodal_Error = 0
            Me.BfitIter = 0

        End Sub

        ''' <summary>
        ''' Percent_Organic is cleared here as well, because all three percentage validators check
        ''' it alongside their own fractions.
        ''' </summary>
        Public Sub ClearPercentage()

            Me.USDA_Percent_Clay = 0
            Me.USDA_Percent_Silt = 0
            Me.USDA_Percent_Sand = 0
            Me.USDA_Percent_Coarse = 0
            Me.USDAPercentTotal = 0

            Me.USCS_Percent_Clay = 0
            Me.USCS_Percent_Silt = 0
            Me.USCS_Percent_Sand = 0
            Me.USCS_Percent_Coarse = 0
            Me.USCSPercentTotal = 0
            Me.Percent_Organic = 0

            Me.AASHTO_Percent_Clay = 0
            Me.AASHTO_Percent_Silt = 0
            Me.AASHTO_Percent_Sand = 0
            Me.AASHTO_Percent_Coarse = 0
            Me.AASHTOPercentTotal = 0

        End Sub

        ''' <summary>
        ''' Zeroes the eleven characteristic diameters and the thirteen derived statistics.
        ''' Coef_Curvature and Coef_Uniform return 0 for zero diameters, so coefficients recomputed
        ''' from cleared diameters also come out 0.
        ''' </summary>
        Public Sub ClearDiameterAndStat()
            Me.D5 = 0
            Me.D10 = 0
            Me.D16 = 0
            Me.D20 = 0
            Me.D25 = 0
            Me.D30 = 0
            Me.D50 = 0
            Me.D60 = 0
            Me.D75 = 0
            Me.D84 = 0
            Me.D95 = 0

            Me.Modes = 0
            Me.Median = 0
            Me.Graphic_Mean = 0
            Me.Phi_Quartile_Skewness = 0
            Me.Graphic_Skewness = 0
            Me.Inclusive_Graphic_Skewness = 0
            Me.Kurtosis = 0
            Me.Graphic_Standard_Deviation = 0
            Me.Inclusive_Graphic_Standard_Deviation = 0
            Me.Cc = 0
            Me.Cu = 0
            Me.Effective_Grain_Diameter = 0
            Me.Sorting_Index = 0
        End Sub

        ''' <summary>
        ''' Fills xValues and yValues with paired diameter and passing values. Both lists must be
        ''' non-null. They are cleared only when aGrainsize and its point list exist; otherwise they
        ''' are returned as passed. A "Measured" distribution yields only measured points, while any
        ''' other distribution yields every non-measured point, whatever estimate standard it came
        ''' from.
        ''' </summary>
        Public Shared Sub Get_Grain_Experimental(ByVal aGrainsize As GrainsizeDistribution, ByRef xValues As List(Of Double), ByRef yValues As List(Of Double), ByVal sort As String)

            ' This method will get the x, y observed data points of the distribution's data type. If sort = IN,
            ' sort in increasing order, If sort = DE, sort in decreasing order, otherwise return data as recorded

            If aGrainsize IsNot Nothing Then
                If aGrainsize.GSDataset IsNot Nothing Then

                    xValues.Clear()
                    yValues.Clear()

                    If aGrainsize.DataType = "Measured" Then
                        For Each aGSData As GrainsizeData In aGrainsize.GSDataset
                            If aGSData.DataType = "Measured" Then
                                xValues.Add(aGSData.ParticleDiameter)
                                yValues.Add(aGSData.PercentPassing)
                            End If
                        Next
                    Else
                        For Each aGSData As GrainsizeData In aGrainsize.GSDataset
                            If aGSData.DataType <> "Measured" Then
                                xValues.Add(aGSData.ParticleDiameter)
                                yValues.Add(aGSData.PercentPassing)
                            End If
                        Next
                    End If
                    ' Sort codes are matched exactly, so "in" or "De" keeps the recorded order.
                    ' Both lists go to the sort together with the range 0 to Count − 1; with no
                    ' points that range is 0 to −1.
                    If sort = "IN" Then
                        Algorithms.QuickSortIncreasing_ForDoubleList(xValues, yValues, 0, xValues.Count - 1)
                    ElseIf sort = "DE" Then
                        Algorithms.QuickSortDecreasing_ForDoubleList(xValues, yValues, 0, xValues.Count - 1)
                    End If

                End If
            End If

        End Sub

        ''' <summary>
        ''' Computes R² for the bimodal curve as one minus the residual sum of squares over the
        ''' total sum of squares. Example: with Ntot = 0.18 and residuals 0.05, 0 and −0.05, M1 =
        ''' 0.005 and G = 1 − 0.005/0.18 ≈ 0.972. With nPoints of 0 or 1 the calculation is skipped
        ''' and 0 is returned. wc and ms are paired by index and must each hold at least nPoints
        ''' values.
        ''' </summary>
        Public Shared Function Recalc_Bimodal_Error(ByVal nPoints As Integer, ByVal wc As List(Of Double), ByVal ms As List(Of Double), _
                                                    ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal aj As Double, _
                                                    ByVal nK As Double, ByVal ml As Double, ByVal hr As Double, _
                                                    ByVal sGs As Double, ByVal W As Double) As Double

            ' This function will calculate and return the value of the goodness-of-fit statistic R2 for the bimodal
            ' grain size curve. This will be the R2 of the best fit curve only, not the initial experimental
            ' data reading errors.

            ' INPUTS: nPoints - Actual number of points to analyze with goodness-of-fit statistic
            'wc() - Array of experimental values corresponding to datum in ms()
            'ms() - Array of experimental grain diameter values
            'a, etc. - Bimodal grainsize parameters
            'hr - Residual parameter of the distribution
            'sGs - Arithmatic mean of all grain diameters making up a soil



            Dim Ntot As Double
            Dim M1 As Double
            Dim pk As Integer
            Dim G As Double

            ' If Ntot comes back as 0, the Double division below yields infinity or NaN instead of
            ' raising an error.
            If nPoints > 1 Then

                ' Calculate denomenator of equation G.14 from main reference, ie the total sum of the squares
                ' for "m" measured grain-size observed data points
                Ntot = GeneralCode.CalcSStot(wc, -1)

                ' Referring to equation G.14, successively calculate numerator of fraction for all
                ' experimental data values

                M1 = 0.0#
                For pk = 0 To nPoints - 1
                    ' Each residual compares wc directly with genu_bi, whose values run up to 1.
                    ' wc must therefore use the same fractional scale as stored PercentPassing,
                    ' not percent.
                    M1 = M1 + (wc(pk) - genu_bi(ms(pk), W, a, N, m, aj, nK, ml, hr, sGs)) ^ 2
                Next pk

                ' CSng rounds the statistic to Single precision before it is returned as Double.
                G = CSng(1 - M1 / Ntot)

            End If

            Return G

        End Function

        ''' <summary>
        ''' Sums the four fractions only when all of them pass IsValidDouble; otherwise the stored
        ''' total is left as it was, not zeroed. Example: 20 + 30 + 45 + 5 gives 100.
        ''' </summary>
        Public Sub CalculateUSDAPercentageTotal()

            If Validator.IsValidDouble(Me.USDA_Percent_Clay) And _
                    Validator.IsValidDouble(Me.USDA_Percent_Silt) And _
                    Validator.IsValidDouble(Me.USDA_Percent_Sand) And _
                    Validator.IsValidDouble(Me.USDA_Percent_Coarse) Then

                Me.USDAPercentTotal = Me.USDA_Percent_Clay + Me.USDA_Percent_Silt + Me.USDA_Percent_Sand + Me.USDA_Percent_Coarse

            End If

        End Sub

        ''' <summary>
        ''' Follows the same rule as the USDA total, applied to the four USCS fractions.
        ''' </summary>
        Public Sub CalculateUSCSPercentageTotal()

            If Validator.IsValidDouble(Me.USCS_Percent_Clay) And _
                    Validator.IsValidDouble(Me.USCS_Percent_Silt) And _
                    Validator.IsValidDouble(Me.USCS_Percent_Sand) And _
                    Validator.IsValidDouble(Me.USCS_Percent_Coarse) Then

                Me.USCSPercentTotal = Me.USCS_Percent_Clay + Me.USCS_Percent_Silt + Me.USCS_Percent_Sand + Me.USCS_Percent_Coarse

            End If

        End Sub

        ''' <summary>
        ''' Follows the same rule again, for the four AASHTO fractions.
        ''' </summary>
        Public Sub CalculateAASHTOPercentageTotal()

            If Validator.IsValidDouble(Me.AASHTO_Percent_Clay) And _
                    Validator.IsValidDouble(Me.AASHTO_Percent_Silt) And _
                    Validator.IsValidDouble(Me.AASHTO_Percent_Sand) And _
                    Validator.IsValidDouble(Me.AASHTO_Percent_Coarse) Then

                Me.AASHTOPercentTotal = Me.AASHTO_Percent_Clay + Me.AASHTO_Percent_Silt + Me.AASHTO_Percent_Sand + Me.AASHTO_Percent_Coarse

            End If

        End Sub

        ''' <summary>
        ''' Formats value with the composite format f, so "{0:F2}" turns 12.345 into "12.35". Values
        ''' that IsValidDouble rejects become an empty string instead.
        ''' </summary>
        Public Function ToText(ByVal value As Double, ByVal f As String) As String
            If Validator.IsValidDouble(value) Then
                Return String.Format(f, value)
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Uses the default Double ToString, which follows the current culture; rejected values
        ''' become an empty string.
        ''' </summary>
        Public Function ToText(ByVal value As Double) As String
            If Validator.IsValidDouble(value) Then
                Return value.ToString
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Turns Nothing into an empty string and returns any other string unchanged.
        ''' </summary>
        Public Function ToText(ByVal s As String) As String
            If s IsNot Nothing Then
                Return s
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' True only when all eight bimodal parameters and Smallest_Particle_Size pass
        ''' IsValidDouble. The graph builders digitize the bimodal curve only when this holds.
        ''' </summary>
        Public Function IsBimodalValidated() As Boolean
            If Not Validator.IsValidDouble(Me.abi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.nbi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.mbi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.jbi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.kbi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.lbi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Bimodal_Split) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.hrbi) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Smallest_Particle_Size) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Checks agr, ngr, mgr, hrgr and Smallest_Particle_Size the same way; the graph builders
        ''' require it before digitizing the unimodal curve.
        ''' </summary>
        Public Function IsUnimodalValidated() As Boolean
            If Not Validator.IsValidDouble(Me.agr) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.ngr) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.mgr) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.hrgr) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Smallest_Particle_Size) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Percent_Organic is checked by this validator and the other two percentage validators, so
        ''' one bad organic value fails all three.
        ''' </summary>
        Public Function IsUSDAPercentageValidated() As Boolean
            If Not Validator.IsValidDouble(Me.USDA_Percent_Clay) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.USDA_Percent_Coarse) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.USDA_Percent_Sand) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.USDA_Percent_Silt) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Percent_Organic) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Function IsUSCSPercentageValidated() As Boolean
            If Not Validator.IsValidDouble(Me.USCS_Percent_Clay) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.USCS_Percent_Coarse) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.USCS_Percent_Sand) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.USCS_Percent_Silt) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Percent_Organic) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Function IsAASHTOPercentageValidated() As Boolean
            If Not Validator.IsValidDouble(Me.AASHTO_Percent_Clay) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.AASHTO_Percent_Coarse) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.AASHTO_Percent_Sand) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.AASHTO_Percent_Silt) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Percent_Organic) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Each of the eleven diameters must pass IsValidDouble; the first failing one ends the
        ''' check.
        ''' </summary>
        Public Function IsDiameterValidated() As Boolean
            If Not Validator.IsValidDouble(Me.D5) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D10) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D16) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D20) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D25) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D30) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D50) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D60) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D75) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D84) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.D95) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Checks the thirteen statistics, including Cc and Cu, in the same stop-at-first-failure
        ''' way.
        ''' </summary>
        Public Function IsStatValidated() As Boolean
            If Not Validator.IsValidDouble(Me.Modes) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Median) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Graphic_Mean) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Phi_Quartile_Skewness) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Graphic_Skewness) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Inclusive_Graphic_Skewness) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Kurtosis) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Graphic_Standard_Deviation) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Inclusive_Graphic_Standard_Deviation) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Cc) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Cu) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Effective_Grain_Diameter) Then
                Return False
            ElseIf Not Validator.IsValidDouble(Me.Sorting_Index) Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Chains the section checks and stops at the first failure. IsAASHTOPercentageValidated is
        ''' not in the chain, so the AASHTO fractions do not affect this result; Percent_Organic is
        ''' still checked through the USCS and USDA checks.
        ''' </summary>
        Public Function Validated() As Boolean

            If Not Me.IsBimodalValidated() Then
                Return False
            ElseIf Not Me.IsUnimodalValidated() Then
                Return False
            ElseIf Not Me.IsUSCSPercentageValidated() Then
                Return False
            ElseIf Not Me.IsUSDAPercentageValidated() Then
                Return False
            ElseIf Not Me.IsDiameterValidated() Then
                Return False
            ElseIf Not Me.IsStatValidated() Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Drops every point whose DataType equals dType exactly. Removing measured points sets
        ''' DataGroup to an empty string instead of recomputing it. Removing any other type leaves
        ''' DataGroup as it was.
        ''' </summary>
        Public Sub RemoveSelectedSeiveData(ByVal dType As String)

            If Me.GSDataset.Count = 0 Then Exit Sub

            Dim tmp As New List(Of GrainsizeData)

            For Each aGSED As GrainsizeData In Me.GSDataset
                If aGSED.DataType <> dType Then
                    tmp.Add(aGSED)
                End If
            Next

            ' Clears and refills the existing list object instead of assigning a new one, so any
            ' caller holding the GSDataset reference sees the reduced set.
            Me.GSDataset.Clear()
            Me.GSDataset.AddRange(tmp)

            If dType.Equals("Measured") Then
                Me.DataGroup = ""
            End If

        End Sub

        ''' <summary>
        ''' Counts points whose DataType equals dType exactly, case included; an empty list returns
        ''' 0 before the loop runs.
        ''' </summary>
        Public Function getGSDatasetCount(ByVal dType As String) As Integer
            Dim temp As Integer
            Dim count As Integer

            If Me.GSDataset.Count = 0 Then

                Return 0

            Else

                count = 0
                For Each aGSED As GrainsizeData In Me.GSDataset
                    If aGSED.DataType.Equals(dType) Then
                        count = count + 1
                    End If
                Next

                temp = count
                Return temp

            End If

        End Function

        ''' <summary>
        ''' Returns the zero-based position of the first point matching both values, or −1. Both
        ''' sides are rounded to eight decimals first, so numbers that differ only beyond that, such
        ''' as 0.0750000003 and 0.075, still match. Points of every DataType are searched.
        ''' </summary>
        Public Function getGSDataIndex(ByVal theDiameter As Double, ByVal thePassing As Double) As Integer
            Dim count As Integer

            count = 0

            If Me.GSDataset.Count = 0 Then
                Return -1
            End If

            For Each aData As GrainsizeData In Me.GSDataset
                If System.Math.Round(aData.ParticleDiameter, 8).CompareTo(System.Math.Round(theDiameter, 8)) = 0 Then
                    If System.Math.Round(aData.PercentPassing, 8).CompareTo(System.Math.Round(thePassing, 8)) = 0 Then
                        Return count
                    End If
                End If
                count = count + 1
            Next

            Return -1

        End Function

        ''' <summary>
        ''' Removes every measured point whose diameter and passing both equal the arguments
        ''' exactly, with no rounding, so duplicates all go at once. A value that getGSDataIndex
        ''' matches after rounding may therefore stay. Non-measured points are always kept, and
        ''' DataGroup is recomputed afterwards.
        ''' </summary>
        Public Sub RemoveOneMeasuredGSData(ByVal theDiameter As Double, ByVal thePassing As Double)
            If Me.GSDataset.Count = 0 Then
                Exit Sub
            End If
            Dim tmp As New List(Of GrainsizeData)

            For Each aData As GrainsizeData In Me.GSDataset
                If aData.DataType.Equals("Measured") Then
                    ' A point survives when either value differs; only a match on both removes it.
                    If aData.ParticleDiameter.CompareTo(theDiameter) <> 0 Or _
                       aData.PercentPassing.CompareTo(thePassing) <> 0 Then
                        tmp.Add(aData)
                    End If
                Else
                    tmp.Add(aData)
                End If
            Next

            Me.GSDataset.Clear()
            Me.GSDataset.AddRange(tmp)
            Me.DataGroup = Me.getDataGroup

        End Sub

        ''' <summary>
        ''' Returns a new list of the points whose DataType reads "MEASURED" in any letter case.
        ''' getDataGroup and the removal methods instead require an exact "Measured". A Nothing
        ''' point list gives an empty list.
        ''' </summary>
        Public Function GetMeasuredGrainsizeData() As List(Of GrainsizeData)
            Dim result As New List(Of GrainsizeData)

            If Me.GSDataset Is Nothing Then Return result

            For Each aGSD As GrainsizeData In Me.GSDataset
                If aGSD.DataType.ToUpper = "MEASURED" Then
                    result.Add(aGSD)
                End If
            Next

            Return result
        End Function

#End Region

#Region " Public Shared Methods and Functions "

        ''' <summary>
        ''' Adds up to two series to theChartData: the fitted curve chosen by Grainsize_Stats and
        ''' the stored data points. It then fixes the axes for a plot with log diameter against
        ''' linear percent. Returns False at once for a missing soil, soil data or distribution.
        ''' Otherwise it returns whether theChartData holds any series, which also counts series it
        ''' held before the call.
        ''' </summary>
        Public Shared Function GenerateGrainSizeGraph(ByVal aSoil As OneSoil, ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal theChartData As SYMENIAGraphDataD, ByVal theChartTemplate As SYMENIA.View.SYMENIAGraphTemplate) As Boolean

            ' Generates a grain-size distribution plot based on a Soil object

            If aSoil Is Nothing Then
                Return False
            End If
            If aSoil.SoilData Is Nothing Then
                Return False
            End If

            If aSoil.GrainsizeDistribution Is Nothing Then
                Return False
            End If

            Dim xx As New List(Of Double)
            Dim yy As New List(Of Double)

            theChartTemplate.Title = "Grain-size distribution"
            If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                theChartTemplate.SetLabelAndUnitsX("Particle size", "inch")
            Else
                theChartTemplate.SetLabelAndUnitsX("Particle size", "mm")
            End If

            theChartTemplate.SetLabelAndUnitsY("Percent passing", "%")

            ' Grainsize_Stats must be non-null here because ToLower is called on it. Text other
            ' than "bimodal" or "unimodal" skips the fitted curve, leaving only the data.
            If aSoil.GrainsizeDistribution.Grainsize_Stats.ToLower = "bimodal" Then

                If aSoil.GrainsizeDistribution.IsBimodalValidated Then
                    Digi_Bimodal(aSoil.GrainsizeDistribution.Bimodal_Split, aSoil.GrainsizeDistribution.abi, aSoil.GrainsizeDistribution.nbi, aSoil.GrainsizeDistribution.mbi, aSoil.GrainsizeDistribution.jbi, aSoil.GrainsizeDistribution.kbi, aSoil.GrainsizeDistribution.lbi, aSoil.GrainsizeDistribution.hrbi, aSoil.GrainsizeDistribution.Smallest_Particle_Size, xx, yy, aSoil.SoilUnit)
                End If
                ' A curve with two or fewer sampled points is not added. When validation failed
                ' the lists stay empty, and this test drops the curve.
                If xx.Count > 2 AndAlso yy.Count > 2 Then
                    ' genu_bi values are fractions, so each is scaled to percent to match the
                    ' 0–100 Y axis; 0.45 plots as 45.
                    For i As Integer = 0 To yy.Count - 1
                        yy(i) = yy(i) * 100
                    Next
                    theChartTemplate.AddSeriesDefinition(171, MAX_ITERATIONS, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                    theChartTemplate.AddSeriesLabel("Bimodal", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                    theChartData.AddASeries(xx, yy)
                End If

            ElseIf aSoil.GrainsizeDistribution.Grainsize_Stats.ToLower = "unimodal" Then

                xx = New List(Of Double)
                yy = New List(Of Double)

                If aSoil.GrainsizeDistribution.IsUnimodalValidated Then
                    ' An nMax of 1 leaves genu_g's values unscaled before the percent conversion
                    ' below.
                    Digi_Grainsize(1, aSoil.GrainsizeDistribution.agr, aSoil.GrainsizeDistribution.ngr, aSoil.GrainsizeDistribution.mgr, aSoil.GrainsizeDistribution.hrgr, aSoil.GrainsizeDistribution.Smallest_Particle_Size, xx, yy, aSoil.SoilUnit)
                End If

                If xx.Count > 2 AndAlso yy.Count > 2 Then
                    For i As Integer = 0 To yy.Count - 1
                        yy(i) = yy(i) * 100
                    Next
                    theChartTemplate.AddSeriesDefinition(171, MAX_ITERATIONS, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                    theChartTemplate.AddSeriesLabel("Unimodal", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                    theChartData.AddASeries(xx, yy)
                End If

            End If

            ' New lists keep the data points separate from the curve lists already passed to
            ' AddASeries.
            xx = New List(Of Double)
            yy = New List(Of Double)
            Dim adata As String = "Data"

            ' A measured distribution plots its "Measured" points. An estimated one plots the
            ' points tagged with the soil's TextureStandard, so estimates under other standards
            ' are left out. Any other DataType plots nothing. PercentPassing is stored as a
            ' fraction and scaled by 100.
            For Each aGS As GrainsizeData In aSoil.GrainsizeDistribution.GSDataset
                If aSoil.GrainsizeDistribution.DataType = "Measured" Then
                    If aGS.DataType = aSoil.GrainsizeDistribution.DataType Then
                        xx.Add(aGS.ParticleDiameter)
                        yy.Add(aGS.PercentPassing * 100)
                    End If
                ElseIf aSoil.GrainsizeDistribution.DataType = "Estimated" Then
                    If aGS.DataType = aSoil.TextureStandard Then
                        xx.Add(aGS.ParticleDiameter)
                        yy.Add(aGS.PercentPassing * 100)
                    End If
                End If
            Next
            ' The legend reads "Data - " followed by the standard name for estimates, or by the
            ' DataType for anything else, for example "Data - Measured".
            If aSoil.GrainsizeDistribution.DataType = "Estimated" Then
                adata = adata + " - " + aSoil.TextureStandard
            Else
                adata = adata + " - " + aSoil.GrainsizeDistribution.DataType
            End If

            ' Like the curves, the data series needs at least three points, so a test with only
            ' two measured points draws no data.
            If xx.Count > 2 AndAlso yy.Count > 2 Then
                theChartTemplate.AddSeriesDefinition(171, 126, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theChartTemplate.AddSeriesLabel(adata, SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                theChartData.AddASeries(xx, yy)
            End If

            ' Y is fixed at 0–100 percent. Imperial plots also fix X at 0.000001–100 inch, while
            ' metric plots let the chart choose X. X is logarithmic, and the digitizers start at a
            ' positive plot floor, so every curve diameter is positive.
            theChartTemplate.AutomaticY = False
            theChartTemplate.MinY = 0
            theChartTemplate.MaxY = 100
            If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                theChartTemplate.AutomaticX = False
                theChartTemplate.MinX = 0.000001
                theChartTemplate.MaxX = 100
            Else
                theChartTemplate.AutomaticX = True
            End If

            theChartTemplate.logX = True
            theChartTemplate.logY = False
            theChartTemplate.ShowXMinorGridDefault = True
            theChartTemplate.ShowYMinorGridDefault = False

            Return theChartData.SeriesCount > 0

        End Function

        ''' <summary>
        ''' Builds the same two series as GenerateGrainSizeGraph but with the axes swapped. Each
        ''' series is added as (percent, diameter), so passing runs along a linear 0–100 X axis and
        ''' diameter along a logarithmic Y axis. Guards, filtering, legends and the return rule
        ''' match GenerateGrainSizeGraph.
        ''' </summary>
        Public Shared Function GenerateGrainSizeGraphFiner(ByVal aSoil As OneSoil, ByVal theModel As SYMENIA.Model.LanroRenModel, ByVal theChartData As SYMENIAGraphDataD, ByVal theChartTemplate As SYMENIA.View.SYMENIAGraphTemplate) As Boolean

            ' Generates a grain-size distribution plot based on a Soil object

            If aSoil Is Nothing Then
                Return False
            End If
            If aSoil.SoilData Is Nothing Then
                Return False
            End If

            If aSoil.GrainsizeDistribution Is Nothing Then
                Return False
            End If
            Dim xx As New List(Of Double)
            Dim yy As New List(Of Double)

            theChartTemplate.Title = "Grain-size distribution Finer"
            If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                ' The labels move with the axes: the diameter unit goes on Y and the percent label
                ' on X.
                theChartTemplate.SetLabelAndUnitsY("Particle size", "inch")
            Else
                theChartTemplate.SetLabelAndUnitsY("Particle size", "mm")
            End If

            theChartTemplate.SetLabelAndUnitsX("Finer passing", "%")


            If aSoil.GrainsizeDistribution.Grainsize_Stats.ToLower = "bimodal" Then

                If aSoil.GrainsizeDistribution.IsBimodalValidated Then
                    Digi_Bimodal(aSoil.GrainsizeDistribution.Bimodal_Split, aSoil.GrainsizeDistribution.abi, aSoil.GrainsizeDistribution.nbi, aSoil.GrainsizeDistribution.mbi, aSoil.GrainsizeDistribution.jbi, aSoil.GrainsizeDistribution.kbi, aSoil.GrainsizeDistribution.lbi, aSoil.GrainsizeDistribution.hrbi, aSoil.GrainsizeDistribution.Smallest_Particle_Size, xx, yy, aSoil.SoilUnit)
                End If

                If xx.Count > 2 AndAlso yy.Count > 2 Then
                    For i As Integer = 0 To yy.Count - 1
                        yy(i) = yy(i) * 100
                    Next

                    theChartTemplate.AddSeriesDefinition(171, MAX_ITERATIONS, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                    theChartTemplate.AddSeriesLabel("Bimodal", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                    ' Passing (yy, xx) puts the percent values on X and the diameters on Y.
                    theChartData.AddASeries(yy, xx)
                End If

            ElseIf aSoil.GrainsizeDistribution.Grainsize_Stats.ToLower = "unimodal" Then

                xx = New List(Of Double)
                yy = New List(Of Double)

                If aSoil.GrainsizeDistribution.IsUnimodalValidated Then
                    Digi_Grainsize(1, aSoil.GrainsizeDistribution.agr, aSoil.GrainsizeDistribution.ngr, aSoil.GrainsizeDistribution.mgr, aSoil.GrainsizeDistribution.hrgr, aSoil.GrainsizeDistribution.Smallest_Particle_Size, xx, yy, aSoil.SoilUnit)
                End If

                If xx.Count > 2 AndAlso yy.Count > 2 Then
                    For i As Integer = 0 To yy.Count - 1
                        yy(i) = yy(i) * 100
                    Next
                    theChartTemplate.AddSeriesDefinition(171, MAX_ITERATIONS, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                    theChartTemplate.AddSeriesLabel("Unimodal", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                    theChartData.AddASeries(yy, xx)
                End If

            End If

            xx = New List(Of Double)
            yy = New List(Of Double)
            Dim adata As String = "Data"

            For Each aGS As GrainsizeData In aSoil.GrainsizeDistribution.GSDataset
                If aSoil.GrainsizeDistribution.DataType = "Measured" Then
                    If aGS.DataType = aSoil.GrainsizeDistribution.DataType Then
                        xx.Add(aGS.ParticleDiameter)
                        yy.Add(aGS.PercentPassing * 100)
                    End If
                ElseIf aSoil.GrainsizeDistribution.DataType = "Estimated" Then
                    If aGS.DataType = aSoil.TextureStandard Then
                        xx.Add(aGS.ParticleDiameter)
                        yy.Add(aGS.PercentPassing * 100)
                    End If
                End If
            Next
            If aSoil.GrainsizeDistribution.DataType = "Estimated" Then
                adata = adata + " - " + aSoil.TextureStandard
            Else
                adata = adata + " - " + aSoil.GrainsizeDistribution.DataType
            End If

            If xx.Count > 2 AndAlso yy.Count > 2 Then
                theChartTemplate.AddSeriesDefinition(171, 126, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theChartTemplate.AddSeriesLabel(adata, SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)
                theChartData.AddASeries(yy, xx)
            End If

            ' The axis limits mirror the other builder with X and Y exchanged: X is fixed to
            ' 0–100, and imperial plots also fix Y to 0.000001–100 inch.
            theChartTemplate.AutomaticX = False
            theChartTemplate.MinX = 0
            theChartTemplate.MaxX = 100
            If aSoil.SoilUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                theChartTemplate.AutomaticY = False
                theChartTemplate.MinY = 0.000001
                theChartTemplate.MaxY = 100
            Else
                theChartTemplate.AutomaticY = True
            End If

            theChartTemplate.logY = True
            theChartTemplate.logX = False
            theChartTemplate.ShowYMinorGridDefault = True
            theChartTemplate.ShowXMinorGridDefault = False

            Return theChartData.SeriesCount > 0

        End Function

        ''' <summary>
        ''' Samples genu_g times nMax across the graph's diameter range and returns the number of
        ''' points, which equals the final xary.Count. Log-stepping example: dmin 0.001, dmax 10 and
        ''' nint 4 give dstep = ln(10000)/4 ≈ 2.303, sampling 0.001, 0.01, 0.1, 1 and 10, five
        ''' points in all. The last sample is forced to dmax exactly, so the upper end is always
        ''' included. A rounding shortfall just below dmax adds one extra point.
        ''' </summary>
        Public Shared Function Digi_Grainsize(ByVal nMax As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal sGs As Double, ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer

            ' Forms horizontal coordinates for digitized curve of rel. cum. weight retained of np1 data points inclusive
            ' over range 0 < or = dout < or = max. Returns the number of digitized points.

            Dim nint As Integer, i As Integer
            Dim dmin As Double, dmax As Double, rcwr As Double = 0.0#, temp As Double
            Dim linInterval As Boolean, dstep As Double = 0.0#

            nint = 0

            ' Find maximum and minimum grain sizes for digitizing

            SV5_Graph_Properties.Get_GraphMinMax(dmin, dmax, linInterval, nint)

            Dim dminPlot As Double = MINPLOTSIZE ' Smallest diameter plotted

            ' The limits from Get_GraphMinMax are scaled to inches here together with the plot
            ' floor, so both digitizers sample the same physical range in either unit.
            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                dmin = dmin * 0.03937 '1/25.4
                dmax = dmax * 0.03937
                dminPlot = MINPLOTSIZE * 0.03937
            End If

            ' Calculate upper and lower bounds for digitizing the parent curve of rel.cum.wt.retained

            xary.Clear()
            yary.Clear()

            ' When linInterval is True, steps are equal in log diameter. Log stepping needs dmin
            ' and dmax to be positive for dstep to be finite.
            If linInterval = True Then
                dstep = (Math.Log(dmax) - Math.Log(dmin)) / nint
            Else
                dstep = (dmax - dmin) / nint
            End If

            ' If dmin is below the plot floor the start is raised, but dstep is still based on
            ' dmin, so fewer than nint + 1 points are produced.
            temp = dmin

            'Updated to use minimum plot size.
            If temp < dminPlot Then
                temp = dminPlot
            End If

            While temp <= dmax

                ' i starts at zero as an Integer local and counts one per sample.
                i = i + 1
                rcwr = genu_g(temp, a, N, m, hr, sGs) * nMax
                ' GSCorr turns negative below Smallest_Particle_Size, so those samples are clamped
                ' to zero instead of being plotted below the axis.
                If rcwr < 0 Then rcwr = 0

                xary.Add(temp)
                yary.Add(rcwr)

                ' Equality is reached only after the clamp below sets temp to dmax, so this ends
                ' the loop right after the upper end is sampled.
                If temp = dmax Then Exit While

                If linInterval = True Then
                    ' Evenly distribute output points in ARITHMETIC space with REGARD to diameter
                    temp = Math.Exp(Math.Log(temp) + dstep)
                Else
                    ' Evenly distribute output points in ARITHMETIC space with NO REGARD to diameter
                    temp = temp + dstep
                End If

                If temp > dmax Then temp = dmax

            End While

            Return i

        End Function

        ''' <summary>
        ''' Samples genu_bi the same way Digi_Grainsize samples genu_g, with no nMax scale. Unlike
        ''' Digi_Grainsize, it does not clear xary and yary first, so callers must pass empty lists;
        ''' the graph builders pass freshly created ones. Returns the number of points appended.
        ''' </summary>
        Public Shared Function Digi_Bimodal(ByVal W As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal j As Double, ByVal K As Double, ByVal l As Double, ByVal hr As Double, ByVal sGs As Double, ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer


            Dim aY As Double

            Dim dmin As Double, dmax As Double '  Max and min grain size for the curve
            Dim linInterval As Boolean ' Logaritmc or linear interval over grain-size
            Dim nint As Integer ' Number of intervals for digitizing the distribution
            Dim dstep As Double ' increment between nint values
            Dim acwr As Double ' cumulative weight retained percent

            SV5_Graph_Properties.Get_GraphMinMax(dmin, dmax, linInterval, nint)

            Dim dminPlot As Double = MINPLOTSIZE ' Smallest diameter plotted

            If unitType = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                dmin = dmin * 0.03937
                dmax = dmax * 0.03937
                dminPlot = MINPLOTSIZE * 0.03937
            End If


            If linInterval = True Then
                dstep = (Math.Log(dmax) - Math.Log(dmin)) / nint
            Else
                dstep = (dmax - dmin) / nint
            End If

            aY = dmin
            If aY < dminPlot Then
                aY = dminPlot
            End If

            Dim jj As Integer = 0
            While aY <= dmax
                acwr = genu_bi(aY, W, a, N, m, j, K, l, hr, sGs)
                ' Negative values from GSCorr below the smallest particle size are clamped to
                ' zero, as in Digi_Grainsize.
                If acwr < 0 Then acwr = 0

                xary.Add(aY)
                yary.Add(acwr)

                jj = jj + 1

                If aY = dmax Then Exit While

                If linInterval = True Then
                    aY = Math.Exp(Math.Log(aY) + dstep)
                Else
                    aY = aY + dstep
                End If

                If aY > dmax Then aY = dmax
            End While

            Return jj

        End Function

        ''' <summary>
        ''' pa_g, pn_g and pm_g each return −dum1·dum2·dum3 with dum1 = −1/ln(e + (a/ms)^N)^m, so
        ''' the result carries +Fred(ms, a, N, m) as a factor. dum2 is the GSCorr factor written
        ''' inline, since (x/y)^7 equals x^7/y^7; for pa_g and pn_g it also holds m·(a/ms)^N. Here
        ''' dum3 = N/(a·(e + x)·ln(e + x)) with x = (a/ms)^N, so a zero a divides by zero.
        ''' </summary>
        Public Shared Function pa_g(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of partial derivative of fit of grain-size distribution with respect to parameter "a"

            ' INPUTS: ms = arbitrary input grain diameter(mm)
            ' a, N, m = Best fit parameters
            Dim dum1 As Double
            Dim dum2 As Double
            Dim dum3 As Double

            ' Only ms is guarded. sGs is not checked here as it is in GSCorr, so sGs = 0 divides
            ' by ln(1) = 0 in dum2.
            If ms > 0# Then

                dum1 = -1.0# / Math.Log((2.71828182846 + (a / ms) ^ N)) ^ m
                dum2 = (1.0# - (Math.Log(1.0# + (hr / ms)) ^ 7) / (Math.Log(1.0# + (hr / sGs)) ^ 7)) * m * (a / ms) ^ N
                dum3 = N / (a * ((2.71828182846 + (a / ms) ^ N) * Math.Log(2.71828182846 + (a / ms) ^ N)))
                Return -dum1 * dum2 * dum3

            Else

                Return 0.0#

            End If

        End Function

        ''' <summary>
        ''' Built like pa_g, except that dum3 = ln(a/ms)/((e + x)·ln(e + x)). a/ms must be positive,
        ''' because the log of a zero or negative ratio gives −infinity or NaN.
        ''' </summary>
        Public Shared Function pn_g(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of partial derivative of fit with respect to parameter "N"

            ' INPUTS: ms = arbitrary input grain diameter(mm)
            ' a, N, m = Best fit parameters
            Dim dum1 As Double
            Dim dum2 As Double
            Dim dum3 As Double

            If ms > 0# Then

                dum1 = -1.0# / Math.Log(2.71828182846 + (a / ms) ^ N) ^ m
                dum2 = (1.0# - (Math.Log(1.0# + (hr / ms)) ^ 7#) / (Math.Log(1.0# + hr / sGs) ^ 7#)) * m * (a / ms) ^ N
                dum3 = Math.Log(a / ms) / ((2.71828182846 + (a / ms) ^ N) * Math.Log(2.71828182846 + (a / ms) ^ N))
                Return -dum1 * dum2 * dum3
            Else
                Return 0.0#
            End If

        End Function


        ''' <summary>
        ''' Here dum2 is the bare correction factor without m·(a/ms)^N, and dum3 = ln(ln(e + x)).
        ''' For positive a, x &gt; 0, so ln(e + x) &gt; 1 and dum3 is positive.
        ''' </summary>
        Public Shared Function pm_g(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of partial derivative of fit of grain-size distribution with respect to parameter "m"

            ' INPUTS: ms = arbitrary input grain diameter(mm)
            ' a, N, m = Best fit parameters
            Dim dum1 As Double
            Dim dum2 As Double
            Dim dum3 As Double

            If ms > 0# Then

                dum1 = -1.0# / Math.Log(2.71828182846 + (a / ms) ^ N) ^ m
                dum2 = 1.0# - (Math.Log(1.0# + hr / ms) ^ 7.0#) / (Math.Log(1.0# + hr / sGs) ^ 7.0#)
                dum3 = Math.Log(Math.Log(2.71828182846 + (a / ms) ^ N))
                Return -dum1 * dum2 * dum3

            Else

                Return 0.0#

            End If

        End Function

        ''' <summary>
        ''' Evaluates the unimodal curve as Fred × GSCorr. Example: at ms = a with m = 0.8, Fred ≈
        ''' 0.804. With hr and sGs at 0.00001 and ms = 1 the correction is about 1, so the result is
        ''' about 0.804.
        ''' </summary>
        Public Shared Function genu_g(ByVal ms As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of experimental unimodal grain-size distribution at any grain
            ' diameter D

            '   INPUTS: ms = arbitrary grain diameter(mm)
            ' a, N, m = best fit parameters
            ' hr = Residual of distribution
            ' sGs = Arithmatic average of all measured grain diameters 

            Dim m1 As Double
            Dim hred As Double

            m1 = Fred(ms, a, N, m)
            hred = GSCorr(ms, hr, sGs)
            Return m1 * hred

        End Function

        ''' <summary>
        ''' Mixes two Fred curves by W and applies one shared GSCorr factor. Example: W = 0.6, Fred
        ''' values 0.9 and 0.3 and a correction of 1 give 0.6·0.9 + 0.4·0.3 = 0.66. W outside 0–1 is
        ''' not rejected and gives one curve a negative weight.
        ''' </summary>
        Public Shared Function genu_bi(ByVal ms As Double, ByVal W As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal j As Double, ByVal K As Double, ByVal l As Double, ByVal hr As Double, ByVal sGs As Double) As Double

            ' Returns value of experimental overall normalized bimodal grain-size distribution at any grain
            ' diameter D

            ' INPUT: ms = arbitrary grain diameter(mm)
            ' hr = Residual of distribution at the corrosponding ms
            ' sGs = Arithmatic average of all measured grain diameters

            Return (W * Fred(ms, a, N, m) + (1.0# - W) * Fred(ms, j, K, l)) * GSCorr(ms, hr, sGs)

        End Function

        ''' <summary>
        ''' For positive a, N and m the value rises from 0 toward 1 as D grows. As D → ∞, (a/D)^N →
        ''' 0 and ln(e) = 1, so the value tends to 1. As D → 0 the log grows without bound, so the
        ''' value tends to 0. Non-positive D returns 0 directly, and the If operator evaluates only
        ''' the chosen branch, so a/D is never formed for D = 0.
        ''' </summary>
        Public Shared Function Fred(ByVal D As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double) As Double

            ' Computes function defining individual grainsize distribution "Freq" represents the relative cumulative
            ' weight retained distribution, The van Genuchten - Peltatra equation		
            Return If(D > 0.0#, 1.0# / Math.Log(2.718281828 + (a / D) ^ N) ^ m, 0.0#)

        End Function

        ''' <summary>
        ''' Like pk_bi and pj_bi, it builds temp with a leading −W and returns −temp. The result is
        ''' therefore W·vanG(D, j, K, l)·ln(1 + (j/D)^K)·GSCorr(D, hr, sGs). D must be positive,
        ''' since j/D is formed without a guard.
        ''' </summary>
        Public Shared Function pl_bi(ByVal D As Double, ByVal W As Double, ByVal j As Double, ByVal K As Double, ByVal l As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of partial derivative of fit of bimodal grain-size distribution with respect to parameter "l"

            'INPUTS: D = The grain-size data
            ' W = The relative weight of the small-grained curve
            ' j = Scale parameter for the large-grained distribution
            ' k = Exponent parameter for the large-grained distribution
            ' l = Exponent parameter for the large-grained distribution
            Dim temp As Double

            temp = -W * vanG(D, j, K, l) * Math.Log(1.0# + (j / D) ^ K) * GSCorr(D, hr, sGs)
            Return -temp

        End Function

        ''' <summary>
        ''' Returns W·vanG(D, j, K, l)·(j/D)^K·ln(j/D)/(1 + (j/D)^K)·GSCorr(D, hr, sGs). j/D must be
        ''' positive for ln(j/D) to be finite; at D = j the log term, and so the result, is 0.
        ''' </summary>
        Public Shared Function pk_bi(ByVal D As Double, ByVal W As Double, ByVal j As Double, ByVal K As Double, ByVal l As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of partial derivative of fit of bimodal grain-size distribution with respect to parameter "k"
            ' INPUTS: D = The grain-size distribution
            ' W = The relative weight of the small-grained curve
            ' j = Scale parameter for the large-grained distribution
            ' k = Exponent parameter for the large-grained distribution
            ' l = Exponent parameter for the large-grained distribution
            Dim temp As Double
            temp = -W * vanG(D, j, K, l) * (j / D) ^ K * Math.Log(j / D) / (1.0# + (j / D) ^ K) * GSCorr(D, hr, sGs)
            Return -temp
        End Function


        ''' <summary>
        ''' Returns W·vanG(D, j, K, l)·(j/D)^K·K/(j·(1 + (j/D)^K))·GSCorr(D, hr, sGs); j = 0 divides
        ''' by zero.
        ''' </summary>
        Public Shared Function pj_bi(ByVal D As Double, ByVal W As Double, ByVal j As Double, ByVal K As Double, ByVal l As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Returns value of partial derivative of fit of bimodal grain size distribution with respect to
            ' grain-size parameter "j" 

            'INPUTS: D = The grain-size distribution
            ' W = The relative weight of the small-grained curve
            ' j = Scale parameter for the large-grained distribution
            ' k = Exponent parameter for the large-grained distribution
            ' l = Exponent parameter for the large-grained distribution
            Dim temp As Double

            temp = -W * vanG(D, j, K, l) * (j / D) ^ K * K / (j * (1.0# + (j / D) ^ K)) * GSCorr(D, hr, sGs)
            Return -temp

        End Function


        ''' <summary>
        ''' Example with hr = sGs = 0.00001: at ms = 1 the ratio is about 0.0000144 and its seventh
        ''' power is negligible, so the factor is about 1. At ms = sGs the ratio is 1 and the factor
        ''' is 0. Below sGs the ratio exceeds 1 and the factor goes negative. hr = 0 gives 0/0 and
        ''' so NaN. Non-positive ms or sGs returns 0.
        ''' </summary>
        Public Shared Function GSCorr(ByVal ms As Double, ByVal hr As Double, ByVal sGs As Double) As Double

            ' Calculates a correction factor to the small particle distribution cause the van Genuchten-Fredund h =
            ' 1 at grain diameters less than 2000 mm.  

            Return If((ms > 0.0#) And (sGs > 0.0#), 1.0# - (Math.Log(1.0# + hr / ms) / Math.Log(1.0# + hr / sGs)) ^ 7.0#, 0.0#)
        End Function

        ''' <summary>
        ''' D is not guarded. At D = a the value is 1/2^m, for example about 0.707 for m = 0.5. Only
        ''' the three bimodal partial functions call it.
        ''' </summary>
        Public Shared Function vanG(ByVal D As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double) As Double

            'Computes the van Genuchten function 1 / (1 + (a / D)^N)^m

            Return 1.0# / (1.0# + (a / D) ^ N) ^ m
        End Function


        ''' <summary>
        ''' Runs an inverse search on genu_g. Starting at the caller's fMin, it multiplies the
        ''' diameter by e^0.05 ≈ 1.051 on each pass until the curve first exceeds fPP, then
        ''' interpolates linearly between the last two diameters. fPP must use genu_g's 0–1 scale.
        ''' Example: values 0.45 at 0.1 and 0.55 at 0.105 with fPP = 0.5 give 0.1 + 0.05·0.005/0.1 =
        ''' 0.1025. If fPP is never exceeded it returns 100; a start of 0.001 reaches 100 in about
        ''' 230 steps, well under the 1000-pass limit.
        ''' </summary>
        Public Shared Function dPeltatra(ByVal fMin As Double, ByVal fPP As Double, ByVal a_param As Double, ByVal n_param As Double, ByVal m_param As Double, ByVal hr_param As Double, ByVal sGs As Double) As Double


            Dim ix As Integer
            Dim fLogPast As Double
            Dim fPrime As Double, fPrimePast As Double

            ' Find grain size, dNow, that corresponds to a particular fC - fR value using the
            ' a, n, m parameters from a fit of Peltatra's equation to grain-size data

            ix = 0

            ' A start of zero never moves, because exp(log 0 + 0.05) is 0, so the loop runs 1000
            ' passes and returns 0.
            While (fMin <= 100.0#) And (ix < 1000)

                fPrime = CSng(genu_g(fMin, a_param, n_param, m_param, hr_param, sGs))
                ' The comparison is strict, so a value exactly equal to fPP keeps stepping. If the
                ' very first evaluation already exceeds fPP, fLogPast and fPrimePast are still 0,
                ' and the result becomes fPP·fMin/fPrime.
                If fPrime > fPP Then

                    fMin = fLogPast + (fPP - fPrimePast) * (fMin - fLogPast) / (fPrime - fPrimePast)
                    Exit While

                Else

                    ix = ix + 1
                    fLogPast = fMin
                    fPrimePast = fPrime

                    If fMin = 100.0# Then
                        Exit While
                    Else
                        ' CSng rounds each new diameter, like each curve value above, to Single
                        ' precision, so both the steps and the comparisons carry Single rounding.
                        fMin = CSng(Math.Exp(Math.Log(fMin) + 0.05))
                        If fMin > 100.0# Then
                            fMin = 100.0#
                        End If
                    End If

                End If

            End While

            Return fMin

        End Function


        ''' <summary>
        ''' Same search as dPeltatra, applied to the bimodal curve. It always starts at 0.00001,
        ''' whatever the units, since there is no start argument.
        ''' </summary>
        Public Shared Function DBimodal(ByVal fPP As Double, ByVal W As Double, ByVal abi As Double, ByVal nbi As Double, ByVal mbi As Double, ByVal jbi As Double, ByVal kbi As Double, ByVal lbi As Double, ByVal hr As Double, ByVal sGs As Double) As Double


            ' Steps up from 0.00001 by the same factor e^0.05, so reaching 100 takes about 322
            ' steps. fPP is compared with genu_bi's fractional values, so it must use that 0–1
            ' scale, not percent.
            Dim ix As Integer
            Dim fMinPast As Double, fMinNow As Double = 0.00001
            Dim fPresent As Double, fPrimePast As Double

            ' Find grain size, dNow, that corresponds to a particular fC - fR value using the
            ' bimodal parameters from a fit of Peltatra's equation to grain-size data

            ix = 0

            While (fMinNow <= 100.0#) And (ix < 1000)

                fPresent = CSng(genu_bi(fMinNow, W, abi, nbi, mbi, jbi, kbi, lbi, hr, sGs))
                If fPresent > fPP Then

                    ' As in dPeltatra, a match on the first evaluation interpolates from the zero
                    ' starting values and returns fPP times 0.00001 divided by fPresent.
                    fMinNow = fMinPast + (fPP - fPrimePast) * (fMinNow - fMinPast) / (fPresent - fPrimePast)
                    Exit While

                Else

                    ix = ix + 1
                    fMinPast = fMinNow
                    fPrimePast = fPresent

                    If fMinNow = 100.0# Then
                        Exit While
                    Else
                        fMinNow = CSng(Math.Exp(Math.Log(fMinNow) + 0.05))
                        If fMinNow > 100.0# Then
                            fMinNow = 100.0#
                        End If
                    End If

                End If

            End While

            Return fMinNow

        End Function

        ''' <summary>
        ''' Returns D30²/(D10·D60), for example 0.3²/(0.1·0.6) = 1.5. Any zero diameter, or a
        ''' negative D10 or D60, gives 0; a negative D30 is squared and still gives a positive
        ''' result.
        ''' </summary>
        Public Shared Function Coef_Curvature(ByVal D10 As Double, ByVal D30 As Double, ByVal D60 As Double) As Double

            ' Returns the coefficient of curvature for a distribution obeying form of van Genucthen's m-parameter distribution

            Dim temp As Double

            If D10 <> 0.0# And D30 <> 0.0# And D60 <> 0.0# Then
                If D10 > 0.0# And D60 > 0.0# Then
                    temp = D30 ^ 2.0# / (D10 * D60)
                Else
                    temp = 0.0#
                End If
            Else
                temp = 0.0#
            End If

            Return temp

        End Function


        ''' <summary>
        ''' Returns D60/D10, for example 0.6/0.1 = 6. A zero in either, or a negative D10, gives 0;
        ''' a negative D60 with a positive D10 passes through as a negative ratio.
        ''' </summary>
        Public Shared Function Coef_Uniform(ByVal D10 As Double, ByVal D60 As Double) As Double

            ' Returns the coefficient of uniformity for a distribution obeying form of van Genucthen's m-parameter distribution

            Dim temp As Double

            If D10 <> 0.0# And D60 <> 0.0# Then
                If D10 > 0.0# Then
                    temp = D60 / D10
                Else
                    temp = 0.0#
                End If
            Else
                temp = 0.0#
            End If

            Return temp

        End Function

#End Region

        ''' <summary>
        ''' Hands this instance to the visitor's Visit method, so whatever the visitor does for a
        ''' grain-size distribution runs against this object.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub


    End Class

End Namespace
