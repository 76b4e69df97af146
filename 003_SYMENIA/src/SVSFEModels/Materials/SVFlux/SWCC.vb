Imports System.Drawing

Namespace SVSFEModels.Materials.SVFlux

    ''' <summary>
    ''' Container type that keeps no instance data. The nested parameter classes can use its Private
    ''' constant MINLIMIT because types declared inside a class may use that class's private
    ''' members.
    ''' </summary>
    <Serializable()> _
    Public Class SWCC

        ''' <summary>
        ''' A Const value is substituted into each caller at compile time, so a change here reaches
        ''' code in other assemblies only after that code is rebuilt.
        ''' </summary>
        Public Const Defaultvwc_min As Double = 0.0001
        ''' <summary>
        ''' Shared lower bound for every IsXxxValid check below. A value at or below -1.0E+30 is
        ''' rejected, so Double.MinValue and negative infinity fail, while -9.9E+29, zero and
        ''' positive infinity pass. NaN is caught by a separate IsNaN test in each check: NaN &lt;=
        ''' MINLIMIT is False, so its negation alone would accept NaN.
        ''' </summary>
        Const MINLIMIT As Double = -1.0E+30

        ''' <summary>
        ''' Two-valued setting held in SEEP_SOIL_FX.zapata_grainsize, which defaults to Fine (0).
        ''' The D60 and wPI table lookups in that class pick rows by string only and do not consult
        ''' it.
        ''' </summary>
        <Serializable()> _
        Public Enum ZAPATA_GRAINSIZE
            Fine = 0
            Coarse = 1
        End Enum

        ''' <summary>
        ''' enumeration of the soil-water characteristic curve types
        ''' </summary>
        ''' <remarks></remarks>
        <Serializable()> _
    Public Enum SWCC_METHOD
            ''' <summary>
            ''' None is 0: the default of any SWCC_METHOD variable and the fallback of
            ''' GetSWCCMethodFromName for unknown text. Members carry explicit numbers that are not
            ''' in declaration order; for example Linear (23) is declared before
            ''' SolverResults_PositiveSuction (20), and the numbers jump from 25 to 87 and from 87
            ''' to 91. GetSWCCMethodTitle compares these numbers through an Integer, and
            ''' Enum.GetValues lists members by number. Renumbering a member therefore changes which
            ''' title an integer maps to and the order of generated keywords.
            ''' </summary>
            None = 0
            LaboratoryData = 1
            PeltatraAndXing = 2
            vanGenuchten = 3
            vanGenuchtenAndMualem = 4
            Gardner = 5
            BrooksAndCorey = 6
            ConstantExpression = 7
            GitiranaAndPeltatra = 8
            ''' <summary>
            ''' InterpolatedLaboratoryData can produce a keyword, since IsAvailableForKeyword
            ''' accepts it, but SWCCMethodsAvailable does not add it to any list it builds.
            ''' </summary>
            InterpolatedLaboratoryData = 9
            Peltatra2PointMethod = 10
            PeltatraBimodal = 11
            Vu = 12
            'FEHM soil modes
            Constant_FEHM = 13      'thermal liquid capillary pressure, FEHM constant model
            Linear_FEHM = 14        'thermal liquid capillary pressure, FEHM linear model
            LinearMinRlp_FEHM = 15  'thermal liquid capillary pressure, FEHM linear with min rel perm model
            Corey_FEHM = 16         'thermal liquid capillary pressure, FEHM corey model
            vanGenuchten_FEHM = 17  'thermal liquid capillary pressure, FEHM van genuchten model
            vanGenuchtenBimodal_FEHM = 18   'thermal liquid capillary pressure, FEHM van genuchten bimodal model
            ''' <summary>
            ''' Burdine (19) is another member that IsAvailableForKeyword accepts, with the title
            ''' "Burdine Fit", and that SWCCMethodsAvailable does not offer.
            ''' </summary>
            Burdine = 19
            'gui properties
            Linear = 23
            ''' <summary>
            ''' Linear and Cubic_Spline have titles ("Linear Interpolation Fit" and "Cubic Spline
            ''' Fit") and convert back from them. They are not among the methods
            ''' SWCCMethodsAvailable returns.
            ''' </summary>
            Cubic_Spline = 24
            ''' <summary>
            ''' GetSWCCMethodTitle gives SolverResults_PositiveSuction the title "Solver Results -
            ''' SWCC Negative" and SolverResults_NegativeSuction the title "Solver Results - SWCC
            ''' Positive". GetSWCCMethodFromName maps those titles back to the same members, so each
            ''' member round-trips. Edit both functions together, or the round trip breaks.
            ''' </summary>
            SolverResults_PositiveSuction = 20
            SolverResults_NegativeSuction = 21
            ''' <summary>
            ''' Fit_NegativeSuction is titled "SWCC Positive Fit", and GetSWCCMethodFromName turns
            ''' that title back into Fit_NegativeSuction.
            ''' </summary>
            Fit_NegativeSuction = 22
            ''' <summary>
            ''' Peltatra equation with hr and the zero-water suction as fixed parameters; used for the
            ''' sub-curves of the bimodal fit.
            ''' </summary>
            PEF = 25
            ''' <summary>
            ''' LaboratoryDataGWC (99) and LaboratoryDataSatruation (98) share the title "Data" with
            ''' LaboratoryData. Converting "Data" back gives LaboratoryData unless labDataSource is
            ''' "GWC" or "Saturation", so that extra argument must travel with the title for these
            ''' two members to survive a round trip.
            ''' </summary>
            LaboratoryDataGWC = 99
            LaboratoryDataSatruation = 98
            ''' <summary>
            ''' The three AEV_Vertical members, the three AEV_Construction members and PEF all reach
            ''' Case Else in GetSWCCMethodTitle, which returns an empty string for them.
            ''' </summary>
            AEV_Vertical = 97
            AEV_Vertical_GWC = 96
            AEV_Vertical_SATURATION = 95
            ''' <summary>
            ''' NONEIC_FEHM (94) is titled "Saturated VWC (IC=NONE)" and converts back from that
            ''' title. It is not among the FEHM members SWCCMethodsAvailable offers.
            ''' </summary>
            NONEIC_FEHM = 94
            'soil construction
            AEV_Construction_VWC = 93
            AEV_Construction_GWC = 92
            AEV_Construction_SATURATION = 91
            ''' <summary>
            ''' Evap_Construction (87) is the only soil-construction member with a title,
            ''' "Evaporation Parameters Control". GetSWCCMethodFromName has no case for that text,
            ''' so the title converts back to None, not to Evap_Construction.
            ''' </summary>
            Evap_Construction = 87
        End Enum


        ''' <summary>
        ''' Nothing to initialise: the outer class's working members are Shared or nested types, so
        ''' an SWCC instance carries no state.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Parameter set holding two curve parameters, ab and nb, plus the fit error, residual
        ''' values, AEV, two VWC fit values, a suction cut-off, a point count and a write option.
        ''' SEEP_SOIL_BC, SEEP_SOIL_G, SEEP_SOIL_GF, SEEP_SOIL_VG and SEEP_SOIL_VGM repeat this
        ''' layout with their own parameter names. Every numeric property follows one rule: store
        ''' the value, test it with the matching IsXxxValid function, and replace it with NaN if the
        ''' test fails.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_B
            Implements AcceptsVisitors

            ''' <summary>
            ''' The constructor copies this metric value into Suction_Cutoff. Nothing in this class
            ''' applies the _IMPERIAL constant, so an imperial cut-off exists only if a caller
            ''' assigns Suction_Cutoff itself.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836 '0.0001 and 100psi cm^2/N


            ''' <summary>
            ''' Every Default constant is NaN, the same as the backing-field initializers. Assigning
            ''' one through its property therefore stores NaN, and the matching IsXxxValid returns
            ''' False; the result is never zero.
            ''' </summary>
            Public Const Defaultab As Double = Double.NaN
            Public Const Defaultnb As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN


            ''' <summary>
            ''' Public field defaulting to WRITEOPTION.DATA. Unlike the Write_Option property of
            ''' SEEP_SOIL_VU it is not normalized, so any WRITEOPTION value stays as assigned.
            ''' </summary>
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA


            ''' <summary>
            ''' Backing fields start as NaN so an unset parameter can be told apart from a real
            ''' zero. Read them through the IsXxxValid functions before use: NaN compares False with
            ''' every number and passes silently through arithmetic, turning every result into NaN.
            ''' </summary>
            Private _ab As Double = Double.NaN
            Private _nb As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN 'added fit for GUI
            Private _VWC_RSS As Double = Double.NaN

            ''' <summary>
            ''' Starts as EXPERIMENTAL. The Source setter stores any enum value and has none of the
            ''' validation the numeric properties use.
            ''' </summary>
            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
            Public swcc_fit As Boolean
            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0 here, while SEEP_SOIL_BC starts its
            ''' Max_Slope at NaN. Code that uses NaN to mean "unset" sees the two classes
            ''' differently. No class in this file has a validity check for Max_Slope.
            ''' </summary>
            Public Max_Slope As Double
            ''' <summary>
            ''' The Double.MinValue initializer is below MINLIMIT and would fail
            ''' IsSuction_CutoffValid. Field initializers run before the constructor body, though,
            ''' and the constructor writes 0.1, so a newly constructed instance reports a valid
            ''' cut-off.
            ''' </summary>
            Public Suction_Cutoff As Double = Double.MinValue
            ''' <summary>
            ''' Point count, 300 by default. Nothing here limits it, so zero or a negative count is
            ''' stored as given.
            ''' </summary>
            Public DataPoints As Integer = 300


            ''' <summary>
            ''' Changes only Suction_Cutoff; every other member keeps its initializer. A new
            ''' instance therefore has all curve parameters NaN, and IsabValid, IsnbValid and the
            ''' like return False until values are assigned.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            ''' <summary>
            ''' The setter writes the field first and then calls IsabValid, which reads the new
            ''' value back through the getter; the check takes no argument, so this order is
            ''' required. For example, -5.0 or positive infinity is kept, while NaN, -1.0E+30 or
            ''' Double.MinValue leaves ab as NaN and raises no exception.
            ''' </summary>
            Public Property ab() As Double
                Get
                    Return _ab
                End Get
                Set(ByVal Value As Double)
                    _ab = Value
                    If Not IsabValid() Then
                        _ab = Double.NaN
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Passes only for a value that is not NaN and is strictly above -1.0E+30; -1.0E+30
            ''' itself fails and -9.99E+29 passes. Both halves are needed, because Not (NaN &lt;=
            ''' MINLIMIT) evaluates to True.
            ''' </summary>
            Public Function IsabValid() As Boolean
                Return Not ab <= MINLIMIT AndAlso Not Double.IsNaN(ab)
            End Function

            Public Property nb() As Double
                Get
                    Return _nb
                End Get
                Set(ByVal Value As Double)
                    _nb = Value
                    If Not IsnbValid() Then
                        _nb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnbValid() As Boolean
                Return Not nb <= MINLIMIT AndAlso Not Double.IsNaN(nb)
            End Function

            ''' <summary>
            ''' Inside the class this name must be written [error] because Error is a Visual Basic
            ''' keyword. After a dot, as in soil.error, no brackets are needed.
            ''' </summary>
            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Reads the backing field _error directly while the other checks read their property.
            ''' The result is the same because the getter returns the field unchanged.
            ''' </summary>
            Public Function IserrorValid() As Boolean
                Return Not _error <= MINLIMIT AndAlso Not Double.IsNaN(_error)
            End Function

            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function

            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function

            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            ''' <summary>
            ''' The setter validates through IsAEV_VWCValid, which tests _VWC_RSS, while VWC_AEV has
            ''' its own IsVWC_AEVValid. The two values are therefore judged independently, and an
            ''' invalid VWC_AEV does not reset VWC_RSS.
            ''' </summary>
            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function
            ''' <summary>
            ''' Suction_Cutoff is a public field, not a guarded property, so an invalid value
            ''' written to it is kept as written. This function is the only judge of that value: it
            ''' returns False for NaN and for anything at or below MINLIMIT, including the
            ''' Double.MinValue initializer.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            ''' <summary>
            ''' This setter has no validation, so any SWCC_ESTIMATION value is stored, including a
            ''' number with no named member, which Visual Basic allows through a conversion.
            ''' </summary>
            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' The Visit overload is chosen from the compile-time type of Me, here SEEP_SOIL_B.
            ''' That is why every nested class repeats this identical body. If Accept moved into a
            ''' common base class, every class would call the base-typed overload instead.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Same layout as SEEP_SOIL_B, with ac and nc as the curve parameters and an added
        ''' Wilting_point. One difference matters to code that tests for NaN: Max_Slope starts at
        ''' NaN here, not at 0.0.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_BC
            Implements AcceptsVisitors

            ''' <summary>
            ''' Same cut-off constants as the other suction-based classes; the constructor applies
            ''' only the metric one.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836
            Public Const DefaultWilting_point As Double = Double.NaN
            Public Const Defaultac As Double = Double.NaN
            Public Const Defaultnc As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN

            ''' <summary>
            ''' Wilting_point uses the same NaN start and check as the curve parameters, so no range
            ''' such as 0 to 1 is enforced: 1.5 or -0.2 is stored as given.
            ''' </summary>
            Private _Wilting_point As Double = Double.NaN
            Private _ac As Double = Double.NaN
            Private _nc As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN 'added fit for GUI
            Private _VWC_RSS As Double = Double.NaN

            Public swcc_fit As Boolean

            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL

            ''' <summary>
            ''' Starts at NaN, unlike Max_Slope in SEEP_SOIL_B, SEEP_SOIL_FX, SEEP_SOIL_FB,
            ''' SEEP_SOIL_G, SEEP_SOIL_GF, SEEP_SOIL_LINEAR, SEEP_SOIL_VG and SEEP_SOIL_VGM, which
            ''' have no initializer and start at 0.0.
            ''' </summary>
            Public Max_Slope As Double = Double.NaN


            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Public DataPoints As Integer = 300

            ''' <summary>
            ''' As in SEEP_SOIL_B, this replaces the Double.MinValue initializer with 0.1 and leaves
            ''' every curve parameter NaN.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            Public Property Wilting_point() As Double
                Get
                    Return _Wilting_point
                End Get
                Set(ByVal Value As Double)
                    ' Stores first, then resets to NaN if IsWilting_pointValid fails; for example
                    ' 0.0 or 2.0 is kept and -1.0E+31 becomes NaN.
                    _Wilting_point = Value
                    If Not IsWilting_pointValid() Then
                        _Wilting_point = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsWilting_pointValid() As Boolean
                Return Not Wilting_point <= MINLIMIT AndAlso Not Double.IsNaN(Wilting_point)
            End Function

            Public Property ac() As Double
                Get
                    Return _ac
                End Get
                Set(ByVal Value As Double)
                    ' No sign check beyond MINLIMIT, so a negative ac is kept; the same holds for
                    ' nc below.
                    _ac = Value
                    If Not IsacValid() Then
                        _ac = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsacValid() As Boolean
                Return Not ac <= MINLIMIT AndAlso Not Double.IsNaN(ac)
            End Function

            Public Property nc() As Double
                Get
                    Return _nc
                End Get
                Set(ByVal Value As Double)
                    _nc = Value
                    If Not IsncValid() Then
                        _nc = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsncValid() As Boolean
                Return Not nc <= MINLIMIT AndAlso Not Double.IsNaN(nc)
            End Function
            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Reads the [error] property rather than the field, as SEEP_SOIL_B's version does not;
            ''' both give the same result.
            ''' </summary>
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function
            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function
            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function
            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function
            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    ' As in SEEP_SOIL_B, VWC_RSS is validated by IsAEV_VWCValid, which tests
                    ' _VWC_RSS itself.
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' Suction_Cutoff is again a plain public field, so this check is the only place its
            ''' value is judged.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_BC overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Four guarded values and a Write_Option; there is no Sub New, Source, Suction_Cutoff,
        ''' DataPoints or fit flag. The compiler-supplied parameterless constructor only runs the
        ''' field initializers, so every value starts as NaN and all four checks return False until
        ''' assigned.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_CONSTANT_FEHM
            Implements AcceptsVisitors

            ''' <summary>
            ''' The Default constants equal the initializers; no code in this class applies them.
            ''' </summary>
            Public Const DefaultLiqRelPerm As Double = Double.NaN
            Public Const DefaultVapRelPerm As Double = Double.NaN
            Public Const DefaultCapPresZeroSat As Double = Double.NaN
            Public Const DefaultSatCapPresZero As Double = Double.NaN

            Private _LiqRelPerm As Double = Double.NaN
            Private _VapRelPerm As Double = Double.NaN
            Private _CapPresZeroSat As Double = Double.NaN
            Private _SatCapPresZero As Double = Double.NaN

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            ''' <summary>
            ''' The setter stores into _LiqRelPerm and resets to NaN on failure. No 0 to 1 bound is
            ''' applied, so 1.7 or -0.5 is kept.
            ''' </summary>
            Public Property Liq_Rel_Perm() As Double
                Get
                    Return _LiqRelPerm
                End Get
                Set(ByVal Value As Double)
                    _LiqRelPerm = Value
                    If Not IsLiqRelPermValid() Then
                        _LiqRelPerm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsLiqRelPermValid() As Boolean
                Return Not Liq_Rel_Perm <= MINLIMIT AndAlso Not Double.IsNaN(Liq_Rel_Perm)
            End Function

            ''' <summary>
            ''' Same rule as Liq_Rel_Perm, with its own field _VapRelPerm and check
            ''' IsVapRelPermValid.
            ''' </summary>
            Public Property Vapor_Rel_Perm() As Double
                Get
                    Return _VapRelPerm
                End Get
                Set(ByVal Value As Double)
                    _VapRelPerm = Value
                    If Not IsVapRelPermValid() Then
                        _VapRelPerm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVapRelPermValid() As Boolean
                Return Not Vapor_Rel_Perm <= MINLIMIT AndAlso Not Double.IsNaN(Vapor_Rel_Perm)
            End Function

            ''' <summary>
            ''' Cap_Pres_Zero_Sat and Sat_Cap_Pres_GoesToZero are separate values whose backing
            ''' fields, _CapPresZeroSat and _SatCapPresZero, differ only in word order. When
            ''' editing, keep each property paired with its own field and check.
            ''' </summary>
            Public Property Cap_Pres_Zero_Sat() As Double
                Get
                    Return _CapPresZeroSat
                End Get
                Set(ByVal Value As Double)
                    _CapPresZeroSat = Value
                    If Not IsCapPresZeroSatValid() Then
                        _CapPresZeroSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCapPresZeroSatValid() As Boolean
                Return Not Cap_Pres_Zero_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Cap_Pres_Zero_Sat)
            End Function

            Public Property Sat_Cap_Pres_GoesToZero() As Double
                Get
                    Return _SatCapPresZero
                End Get
                Set(ByVal Value As Double)
                    _SatCapPresZero = Value
                    If Not IsSatCapPresZeroValid() Then
                        _SatCapPresZero = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsSatCapPresZeroValid() As Boolean
                Return Not Sat_Cap_Pres_GoesToZero <= MINLIMIT AndAlso Not Double.IsNaN(Sat_Cap_Pres_GoesToZero)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_CONSTANT_FEHM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Same four-slot shape as SEEP_SOIL_CONSTANT_FEHM, with Res_Liq_Sat and Res_Vap_Sat in
        ''' place of the two permeability values, and again no explicit constructor. The vapor
        ''' property here is named Res_Vap_Sat, while the two linear classes use Res_Vapor_Sat.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_COREY_FEHM
            Implements AcceptsVisitors
            Public Const DefaultResLiqSat As Double = Double.NaN
            Public Const DefaultResVapSat As Double = Double.NaN
            Public Const DefaultCapPresZeroSat As Double = Double.NaN
            Public Const DefaultSatCapPresZero As Double = Double.NaN

            Private _ResLiqSat As Double = Double.NaN
            Private _ResVapSat As Double = Double.NaN
            Private _CapPresZeroSat As Double = Double.NaN
            Private _SatCapPresZero As Double = Double.NaN

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            ''' <summary>
            ''' Values outside 0 to 1 are kept as given; only NaN and values at or below -1.0E+30
            ''' become NaN.
            ''' </summary>
            Public Property Res_Liq_Sat() As Double
                Get
                    Return _ResLiqSat
                End Get
                Set(ByVal Value As Double)
                    _ResLiqSat = Value
                    If Not IsResLiqSatValid() Then
                        _ResLiqSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResLiqSatValid() As Boolean
                Return Not Res_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Liq_Sat)
            End Function

            Public Property Res_Vap_Sat() As Double
                Get
                    Return _ResVapSat
                End Get
                Set(ByVal Value As Double)
                    _ResVapSat = Value
                    If Not IsResVapSatValid() Then
                        _ResVapSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResVapSatValid() As Boolean
                Return Not Res_Vap_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Vap_Sat)
            End Function

            ''' <summary>
            ''' Same pairing as in the constant class: _CapPresZeroSat backs Cap_Pres_Zero_Sat and
            ''' _SatCapPresZero backs Sat_Cap_Pres_GoesToZero.
            ''' </summary>
            Public Property Cap_Pres_Zero_Sat() As Double
                Get
                    Return _CapPresZeroSat
                End Get
                Set(ByVal Value As Double)
                    _CapPresZeroSat = Value
                    If Not IsCapPresZeroSatValid() Then
                        _CapPresZeroSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCapPresZeroSatValid() As Boolean
                Return Not Cap_Pres_Zero_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Cap_Pres_Zero_Sat)
            End Function

            Public Property Sat_Cap_Pres_GoesToZero() As Double
                Get
                    Return _SatCapPresZero
                End Get
                Set(ByVal Value As Double)
                    _SatCapPresZero = Value
                    If Not IsSatCapPresZeroValid() Then
                        _SatCapPresZero = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsSatCapPresZeroValid() As Boolean
                Return Not Sat_Cap_Pres_GoesToZero <= MINLIMIT AndAlso Not Double.IsNaN(Sat_Cap_Pres_GoesToZero)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_COREY_FEHM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Peltatra and Xing soil-water characteristic curve
        ''' </summary>
        ''' <remarks>
        ''' Properties of the Peltatra and Xing soil-water characteristic curve.
        ''' </remarks>
        <Serializable()> _
        Public Class SEEP_SOIL_FX
            Implements AcceptsVisitors


            ''' <summary>
            ''' Besides the guarded parameters af, nf, mf and hr, this class carries the inputs for
            ''' three estimation routes (D10, D60 and wPI) and the two lookup tables two of those
            ''' routes read. Every route writes af, nf, mf and hr on the instance passed to it,
            ''' through the same NaN-resetting setters.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836 '0.0001 and 100psi cm^2/N
            Public Const DefaultWilting_point As Double = Double.NaN
            Public Const Defaultaf As Double = Double.NaN
            Public Const Defaultnf As Double = Double.NaN
            Public Const Defaultmf As Double = Double.NaN
            Public Const Defaulthr As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN

            ''' <summary>
            ''' Backing fields start as NaN; only the three estimation routes or a caller's
            ''' assignments fill them.
            ''' </summary>
            Private _Wilting_point As Double = Double.NaN
            Private _af As Double = Double.NaN
            Private _nf As Double = Double.NaN
            Private _mf As Double = Double.NaN
            Private _hr As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN
            Private _VWC_RSS As Double = Double.NaN
            Private _Source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
            ''' <summary>
            ''' D60 is held as text because Set_Zapata_Curve_D60 matches it as a string. The default
            ''' "0.1" selects the last row of ary_D60; a numerically equal string such as ".1" or
            ''' "0.10" matches no case and throws FormatException.
            ''' </summary>
            Public D60 As String = "0.1"    'grain size for Zapata data type
            ''' <summary>
            ''' D10 is a Single, unlike the string inputs D60 and wPI, because the D10 route
            ''' computes with it rather than matching it. The Single widens to Double in that
            ''' arithmetic, so the default 0.1 enters as about 0.100000001.
            ''' </summary>
            Public D10 As Single = 0.1
            ''' <summary>
            ''' Default "0.1" selects row 0 of ary_wPI in Set_Zapata_Curve_wPI; like D60 it must
            ''' match a case string character for character.
            ''' </summary>
            Public wPI As String = "0.1"
            Public zapata_grainsize As SWCC.ZAPATA_GRAINSIZE = SWCC.ZAPATA_GRAINSIZE.Fine
            Public swcc_fit As Boolean
            ''' <summary>
            ''' The two estimation flags beside swcc_fit are plain fields; none of the three
            ''' estimation routes in this class reads or sets them.
            ''' </summary>
            Public zapata_estimation As Boolean
            Public torres_estimation As Boolean
            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0 here.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA  'Enum WRITEOPTION {Data=0,Equation=1}
            ''' <summary>
            ''' Point count, 300 by default, with no bound applied.
            ''' </summary>
            Public DataPoints As Integer = 300


            ''' <summary>
            ''' Ten rows of four columns. Set_Zapata_Curve_D60 copies column 0 to af, 1 to nf, 2 to
            ''' mf and 3 to hr, taking row 0 for "1.0" down to row 9 for "0.1", so the row order
            ''' must stay matched to the Case order in that method.
            ''' </summary>
            Private ary_D60(,) As Double = New Double(,) {{0.8656625, 5.914006, 0.8874964, 1.831641}, {0.9386968, 6.393977, 0.8305816, 1.952628}, {1.027078, 6.946872, 0.7657271, 2.069443},
        {1.128676, 6.86385, 0.733902, 2.336148}, {1.264434, 5.614987, 0.7699345, 2.925718}, {1.506011, 5.953092, 0.736384, 3.401355}, {1.716737, 7.266864, 0.6035697, 3.735064},
        {2.15488, 6.162981, 0.6016544, 5.216422}, {2.951368, 7.467176, 0.467491, 7.083632}, {4.951237, 7.374655, 0.3658419, 57.8246}}

            ''' <summary>
            ''' Nine rows in the same column layout as ary_D60: row 0 serves "0.1" and rows 1 to 8
            ''' serve "3", "5", "10", "15", "20", "30", "40" and "50". Both tables are ordinary
            ''' instance fields of a Serializable class, so they are carried with every serialized
            ''' instance.
            ''' </summary>
            Private ary_wPI(,) As Double = New Double(,) {{12.77194, 1.619194, 0.5652311, 869.0624}, {25.26755, 1.327618, 0.6220932, 1821.499},
        {36.4423, 1.238574, 0.6563572, 2410.08}, {65.78999, 1.138676, 0.6922386, 4135.713}, {112.5473, 1.096601, 0.6996636, 6887.165}, {190.1521, 1.020098, 0.7283366, 10909.78},
        {396.5774, 0.998645, 0.6752841, 22678.02}, {941.8076, 0.9127211, 0.7283149, 75583.92}, {1941.829, 0.8265494, 0.7767816, 175970.2}}


            ''' <summary>
            ''' Constructor. Set the suction cut-off to its default value.
            ''' </summary>
            ''' <remarks>
            ''' Set the suction cut-off to its default value.
            ''' </remarks>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            ''' <summary>
            ''' Get the Wilting Point.
            ''' </summary>
            ''' <remarks>
            ''' Get the soil Wilting Point.
            ''' </remarks>
            Public Property Wilting_point() As Double
                Get
                    Return _Wilting_point
                End Get
                Set(ByVal Value As Double)
                    ' The doc comment says only "Get", but this property also has a setter, which
                    ' follows the same rule: values at or below -1.0E+30 or NaN become NaN.
                    _Wilting_point = Value
                    If Not IsWilting_pointValid() Then
                        _Wilting_point = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsWilting_pointValid() As Boolean
                Return Not Wilting_point <= MINLIMIT AndAlso Not Double.IsNaN(Wilting_point)
            End Function

            ''' <summary>
            ''' Fit value for parameter of the Peltatra and Xing soil-water charateristic curve method...
            ''' </summary>
            ''' <remarks>
            ''' Get or Set parameter of the Peltatra and Xing soil-water charateristic curve method...
            ''' </remarks>
            Public Property af() As Double
                Get
                    Return _af
                End Get
                Set(ByVal Value As Double)
                    ' All three estimation routes assign through this setter. If the D10 route
                    ' computes NaN, for example because D10 itself is NaN, af ends up as NaN with
                    ' no exception.
                    _af = Value
                    If Not IsafValid() Then
                        _af = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsafValid() As Boolean
                Return Not af <= MINLIMIT AndAlso Not Double.IsNaN(af)
            End Function

            ''' <summary>
            ''' Fit value for the exponent of the ratio of pure water to pore-water for the Peltatra and Xing soil-water characteristic curve...
            ''' </summary>
            ''' <remarks>
            ''' Get or Set the exponent of the ratio of pure water to pore-water for the Peltatra and Xing soil-water characteristic curve...
            ''' </remarks>
            Public Property nf() As Double
                Get
                    Return _nf
                End Get
                Set(ByVal Value As Double)
                    ' When the D10 route produces an invalid af, the nf it computes from that af
                    ' is also NaN and is stored as NaN here.
                    _nf = Value
                    If Not IsnfValid() Then
                        _nf = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnfValid() As Boolean
                Return Not nf <= MINLIMIT AndAlso Not Double.IsNaN(nf)
            End Function

            ''' <summary>
            ''' Fit value for the exponent for the Peltatra and Xing soil-water characteristic curve...
            ''' </summary>
            ''' <remarks>
            ''' Get or Set the exponent for the Peltatra and Xing soil-water characteristic curve...
            ''' </remarks>
            Public Property mf() As Double
                Get
                    Return _mf
                End Get
                Set(ByVal Value As Double)
                    ' Written together with af, nf and hr by every estimation route; a route never
                    ' sets only some of the four.
                    _mf = Value
                    If Not IsmfValid() Then
                        _mf = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsmfValid() As Boolean
                Return Not mf <= MINLIMIT AndAlso Not Double.IsNaN(mf)
            End Function

            ''' <summary>
            ''' Fit value used to provide smooth continuous first derivative...
            ''' </summary>
            ''' <remarks></remarks>
            Public Property hr() As Double
                Get
                    Return _hr
                End Get
                Set(ByVal Value As Double)
                    ' hr is set to the fixed 100 by the D10 route and to column 3 of the chosen
                    ' table row by the D60 and wPI routes.
                    _hr = Value
                    If Not IshrValid() Then
                        _hr = Double.NaN
                    End If
                End Set
            End Property
            Public Function IshrValid() As Boolean
                Return Not hr <= MINLIMIT AndAlso Not Double.IsNaN(hr)
            End Function

            ''' <summary>
            ''' Minimum value that is obtained for all of the fitting parameters using the suggested bounds method...
            ''' </summary>
            ''' <remarks></remarks>
            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function

            ''' <summary>
            ''' Fit value for the residual volumetric water content for the soil...
            ''' </summary>
            ''' <remarks></remarks>
            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function

            ''' <summary>
            ''' Fit value for the volumetric water content at the air-entry value...
            ''' </summary>
            ''' <remarks></remarks>
            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    ' Validated by IsVWC_AEVValid and independent of VWC_RSS, which has its own
                    ' check.
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function

            ''' <summary>
            ''' Fit value for the residual suction for the soil...
            ''' </summary>
            ''' <remarks></remarks>
            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            ''' <summary>
            ''' Fit value for the air-entry-value for the soil...
            ''' </summary>
            ''' <remarks></remarks>
            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    ' As in the other classes, VWC_RSS is checked by IsAEV_VWCValid, which tests
                    ' _VWC_RSS.
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _Source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _Source = value
                End Set
            End Property

            ''' <summary>
            ''' Suction_Cutoff is a public field, so only this check judges it; the constructor's
            ''' 0.1 passes.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            'zapata functions
            Public Sub Set_Torres_D10(ByRef theSWCC As SWCC.SEEP_SOIL_FX)
                ' Works on theSWCC, not on Me; ByRef only lets the method replace the caller's
                ' variable, which it does not do. Below 0.02 af is fixed at 1.28. At or above 0.02
                ' the quadratic is used: 0.02 gives -0.38688 + 4.368 - 2.7 = 1.28112, nearly the
                ' fixed value. A NaN D10 fails the < test, takes the quadratic and yields NaN.
                If theSWCC.D10 < 0.02 Then
                    theSWCC.af = 1.28
                Else
                    ' Worked value: D10 = 0.05 gives -967.2 * 0.0025 + 218.4 * 0.05 - 2.7 = -2.418
                    ' + 10.92 - 2.7 = 5.802, and the default D10 of 0.1 gives -9.672 + 21.84 - 2.7
                    ' = 9.468.
                    theSWCC.af = -967.2 * Math.Pow(theSWCC.D10, 2) + 218.4 * theSWCC.D10 - 2.7
                End If
                ' nf is 10 raised to a cubic in af. For af = 1.28 the exponent is -0.01573 +
                ' 0.18563 - 0.45786 + 0.3061, about 0.01815, so nf is about 1.043. Because af is
                ' read back through the property, an af already reset to NaN makes nf NaN as well.
                theSWCC.nf = Math.Pow(10, (-0.0075 * Math.Pow(theSWCC.af, 3)) + (0.1133 * (Math.Pow(theSWCC.af, 2)) - (0.3577 * theSWCC.af) + 0.3061))
                ' mf is a cubic in af; for af = 1.28 it is 0.01216 - 0.15286 + 0.52083 + 0.3481,
                ' about 0.728.
                theSWCC.mf = ((0.0058 * Math.Pow(theSWCC.af, 3)) - (0.0933 * Math.Pow(theSWCC.af, 2))) + (0.4069 * theSWCC.af) + 0.3481
                ' Fixed at 100 whatever D10 is, so even a NaN D10 leaves a valid hr beside NaN af,
                ' nf and mf.
                theSWCC.hr = 100
            End Sub

            Public Sub Set_Zapata_Curve_D60(ByRef theSWCC As SWCC.SEEP_SOIL_FX)
                ' Reads the table from Me but writes to theSWCC, so x.Set_Zapata_Curve_D60(y) uses
                ' x's table; since the tables are set only by their initializers, every instance
                ' holds the same numbers. An unrecognised string throws in Case Else before any
                ' assignment, so theSWCC keeps its previous af, nf, mf and hr.
                Select Case theSWCC.D60
                    ' The ten accepted strings run from "1.0" down to "0.1" in steps of 0.1 and
                    ' map to rows 0 to 9. "1" without the decimal point does not match "1.0".
                    Case "1.0"
                        theSWCC.af = ary_D60(0, 0)
                        theSWCC.nf = ary_D60(0, 1)
                        theSWCC.mf = ary_D60(0, 2)
                        theSWCC.hr = ary_D60(0, 3)
                    Case "0.9"
                        theSWCC.af = ary_D60(1, 0)
                        theSWCC.nf = ary_D60(1, 1)
                        theSWCC.mf = ary_D60(1, 2)
                        theSWCC.hr = ary_D60(1, 3)
                    Case "0.8"
                        theSWCC.af = ary_D60(2, 0)
                        theSWCC.nf = ary_D60(2, 1)
                        theSWCC.mf = ary_D60(2, 2)
                        theSWCC.hr = ary_D60(2, 3)
                    Case "0.7"
                        theSWCC.af = ary_D60(3, 0)
                        theSWCC.nf = ary_D60(3, 1)
                        theSWCC.mf = ary_D60(3, 2)
                        theSWCC.hr = ary_D60(3, 3)
                    Case "0.6"
                        theSWCC.af = ary_D60(4, 0)
                        theSWCC.nf = ary_D60(4, 1)
                        theSWCC.mf = ary_D60(4, 2)
                        theSWCC.hr = ary_D60(4, 3)
                    Case "0.5"
                        theSWCC.af = ary_D60(5, 0)
                        theSWCC.nf = ary_D60(5, 1)
                        theSWCC.mf = ary_D60(5, 2)
                        theSWCC.hr = ary_D60(5, 3)
                    Case "0.4"
                        theSWCC.af = ary_D60(6, 0)
                        theSWCC.nf = ary_D60(6, 1)
                        theSWCC.mf = ary_D60(6, 2)
                        theSWCC.hr = ary_D60(6, 3)
                    Case "0.3"
                        theSWCC.af = ary_D60(7, 0)
                        theSWCC.nf = ary_D60(7, 1)
                        theSWCC.mf = ary_D60(7, 2)
                        theSWCC.hr = ary_D60(7, 3)
                    Case "0.2"
                        theSWCC.af = ary_D60(8, 0)
                        theSWCC.nf = ary_D60(8, 1)
                        theSWCC.mf = ary_D60(8, 2)
                        theSWCC.hr = ary_D60(8, 3)
                    Case "0.1"
                        theSWCC.af = ary_D60(9, 0)
                        theSWCC.nf = ary_D60(9, 1)
                        theSWCC.mf = ary_D60(9, 2)
                        theSWCC.hr = ary_D60(9, 3)
                    Case Else
                        ' The message carries the rejected text, so a caller catching
                        ' FormatException can report which D60 string failed.
                        Throw New FormatException("Invalid D60 value " & theSWCC.D60)
                End Select
            End Sub

            Public Sub Set_Zapata_Curve_wPI(ByRef theSWCC As SWCC.SEEP_SOIL_FX)
                ' Same pattern for wPI, with nine accepted strings; only "0.1" has a decimal
                ' point, so "5.0" or "10.0" throws instead of selecting a row.
                Select Case theSWCC.wPI
                    Case "0.1"
                        theSWCC.af = ary_wPI(0, 0)
                        theSWCC.nf = ary_wPI(0, 1)
                        theSWCC.mf = ary_wPI(0, 2)
                        theSWCC.hr = ary_wPI(0, 3)
                    Case "3"
                        theSWCC.af = ary_wPI(1, 0)
                        theSWCC.nf = ary_wPI(1, 1)
                        theSWCC.mf = ary_wPI(1, 2)
                        theSWCC.hr = ary_wPI(1, 3)
                    Case "5"
                        theSWCC.af = ary_wPI(2, 0)
                        theSWCC.nf = ary_wPI(2, 1)
                        theSWCC.mf = ary_wPI(2, 2)
                        theSWCC.hr = ary_wPI(2, 3)
                    Case "10"
                        theSWCC.af = ary_wPI(3, 0)
                        theSWCC.nf = ary_wPI(3, 1)
                        theSWCC.mf = ary_wPI(3, 2)
                        theSWCC.hr = ary_wPI(3, 3)
                    Case "15"
                        theSWCC.af = ary_wPI(4, 0)
                        theSWCC.nf = ary_wPI(4, 1)
                        theSWCC.mf = ary_wPI(4, 2)
                        theSWCC.hr = ary_wPI(4, 3)
                    Case "20"
                        theSWCC.af = ary_wPI(5, 0)
                        theSWCC.nf = ary_wPI(5, 1)
                        theSWCC.mf = ary_wPI(5, 2)
                        theSWCC.hr = ary_wPI(5, 3)
                    Case "30"
                        theSWCC.af = ary_wPI(6, 0)
                        theSWCC.nf = ary_wPI(6, 1)
                        theSWCC.mf = ary_wPI(6, 2)
                        theSWCC.hr = ary_wPI(6, 3)
                    Case "40"
                        theSWCC.af = ary_wPI(7, 0)
                        theSWCC.nf = ary_wPI(7, 1)
                        theSWCC.mf = ary_wPI(7, 2)
                        theSWCC.hr = ary_wPI(7, 3)
                    Case "50"
                        theSWCC.af = ary_wPI(8, 0)
                        theSWCC.nf = ary_wPI(8, 1)
                        theSWCC.mf = ary_wPI(8, 2)
                        theSWCC.hr = ary_wPI(8, 3)
                    Case Else
                        ' Thrown before any field changes, so theSWCC keeps its earlier four
                        ' values.
                        Throw New FormatException("Invalid wPI value " & theSWCC.wPI)
                End Select
            End Sub

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_FX overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Parameter set with six curve parameters (afb, nfb, mfb, jfb, kfb and lfb) plus FBS,
        ''' Wilting_point, error, Residual_VWC and AEV. Unlike SEEP_SOIL_B it has no
        ''' Residual_Suction, VWC_AEV or VWC_RSS members.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_FB
            Implements AcceptsVisitors

            ''' <summary>
            ''' The constructor applies the metric cut-off; the imperial value is left for callers
            ''' to assign.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836 '0.0001 and 100psi cm^2/N
            Public Const DefaultWilting_point As Double = Double.NaN
            ''' <summary>
            ''' All curve-parameter defaults are NaN, matching the backing fields.
            ''' </summary>
            Public Const Defaultafb As Double = Double.NaN
            Public Const Defaultnfb As Double = Double.NaN
            Public Const Defaultmfb As Double = Double.NaN
            Public Const Defaultjfb As Double = Double.NaN
            Public Const Defaultkfb As Double = Double.NaN
            Public Const Defaultlfb As Double = Double.NaN
            Public Const DefaultFBS As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN


            Private _Wilting_point As Double = Double.NaN
            Private _afb As Double = Double.NaN
            Private _nfb As Double = Double.NaN
            Private _mfb As Double = Double.NaN
            Private _jfb As Double = Double.NaN
            Private _kfb As Double = Double.NaN
            Private _lfb As Double = Double.NaN
            ''' <summary>
            ''' FBS starts as NaN like the curve parameters and is checked by IsFBSValid under the
            ''' same rule.
            ''' </summary>
            Private _FBS As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Public swcc_fit As Boolean
            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            ''' <summary>
            ''' Point count, 300 by default, unbounded.
            ''' </summary>
            Public DataPoints As Integer = 300
            ''' <summary>
            ''' Constructor. Set the suction cut-off to its default value.
            ''' </summary>
            ''' <remarks>
            ''' Set the suction cut-off to its default value.
            ''' </remarks>
            Public Sub New()
                ' The Double.MinValue initializer has already run; this replaces it with 0.1, so
                ' IsSuction_CutoffValid is True on a new instance.
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub


            ''' <summary>
            ''' Get the Wilting Point.
            ''' </summary>
            ''' <remarks>
            ''' Get the soil Wilting Point.
            ''' </remarks>
            Public Property Wilting_point() As Double
                Get
                    Return _Wilting_point
                End Get
                Set(ByVal Value As Double)
                    _Wilting_point = Value
                    If Not IsWilting_pointValid() Then
                        _Wilting_point = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsWilting_pointValid() As Boolean
                Return Not Wilting_point <= MINLIMIT AndAlso Not Double.IsNaN(Wilting_point)
            End Function

            Public Property afb() As Double
                Get
                    Return _afb
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check: NaN or values at or below -1.0E+30 become NaN; for example
                    ' 0.0 is kept.
                    _afb = Value
                    If Not IsafbValid() Then
                        _afb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsafbValid() As Boolean
                Return Not afb <= MINLIMIT AndAlso Not Double.IsNaN(afb)
            End Function

            Public Property nfb() As Double
                Get
                    Return _nfb
                End Get
                Set(ByVal Value As Double)
                    ' The six curve parameters are independent; no setter checks one against
                    ' another, so any combination of valid numbers is accepted.
                    _nfb = Value
                    If Not IsnfbValid() Then
                        _nfb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnfbValid() As Boolean
                Return Not nfb <= MINLIMIT AndAlso Not Double.IsNaN(nfb)
            End Function

            Public Property mfb() As Double
                Get
                    Return _mfb
                End Get
                Set(ByVal Value As Double)
                    _mfb = Value
                    If Not IsmfbValid() Then
                        _mfb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsmfbValid() As Boolean
                Return Not mfb <= MINLIMIT AndAlso Not Double.IsNaN(mfb)
            End Function

            Public Property jfb() As Double
                Get
                    Return _jfb
                End Get
                Set(ByVal Value As Double)
                    _jfb = Value
                    If Not IsjfbValid() Then
                        _jfb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsjfbValid() As Boolean
                Return Not jfb <= MINLIMIT AndAlso Not Double.IsNaN(jfb)
            End Function
            Public Property kfb() As Double
                Get
                    Return _kfb
                End Get
                Set(ByVal Value As Double)
                    _kfb = Value
                    If Not IskfbValid() Then
                        _kfb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IskfbValid() As Boolean
                Return Not kfb <= MINLIMIT AndAlso Not Double.IsNaN(kfb)
            End Function

            Public Property lfb() As Double
                Get
                    Return _lfb
                End Get
                Set(ByVal Value As Double)
                    _lfb = Value
                    If Not IslfbValid() Then
                        _lfb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IslfbValid() As Boolean
                Return Not lfb <= MINLIMIT AndAlso Not Double.IsNaN(lfb)
            End Function

            Public Property FBS() As Double
                Get
                    Return _FBS
                End Get
                Set(ByVal Value As Double)
                    ' FBS has no range beyond MINLIMIT, so a negative value is kept.
                    _FBS = Value
                    If Not IsFBSValid() Then
                        _FBS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsFBSValid() As Boolean
                Return Not FBS <= MINLIMIT AndAlso Not Double.IsNaN(FBS)
            End Function

            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    ' The [error] setter and IserrorValid follow the same rule as the curve
                    ' parameters.
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function

            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function


            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' This class's AEV is not among those IsAEVVaild and
                    ' Check_AEVGreaterThanSaturationSuction read.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    ' No validation on Source; any enum value is stored.
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' Suction_Cutoff is a public field, so an invalid value is kept and only this check
            ''' reveals it.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_FB overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Same layout as SEEP_SOIL_B, with ag and ng as the curve parameters. Its AEV and
        ''' Suction_Cutoff are read by IsAEVVaild and Check_AEVGreaterThanSaturationSuction when the
        ''' soil's active method is Gardner.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_G
            Implements AcceptsVisitors

            ''' <summary>
            ''' Metric cut-off applied by the constructor; the imperial constant is not.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836

            ''' <summary>
            ''' Defaults are NaN, the same as the backing fields.
            ''' </summary>
            Public Const Defaultag As Double = Double.NaN
            Public Const Defaultng As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN

            ''' <summary>
            ''' Fields start as NaN; the IsXxxValid checks return False until assignment.
            ''' </summary>
            Private _ag As Double = Double.NaN
            Private _ng As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN 'added fit for GUI
            Private _VWC_RSS As Double = Double.NaN

            Public swcc_fit As Boolean
            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Public DataPoints As Integer = 300

            ''' <summary>
            ''' Overwrites the Double.MinValue initializer with 0.1; all else keeps its initializer.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            Public Property ag() As Double
                Get
                    Return _ag
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check: NaN or -1.0E+30 and below become NaN; for example 2.5 or
                    ' -3.0 is kept.
                    _ag = Value
                    If Not IsagValid() Then
                        _ag = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsagValid() As Boolean
                Return Not ag <= MINLIMIT AndAlso Not Double.IsNaN(ag)
            End Function

            Public Property ng() As Double
                Get
                    Return _ng
                End Get
                Set(ByVal Value As Double)
                    ' Same rule for ng, through IsngValid.
                    _ng = Value
                    If Not IsngValid() Then
                        _ng = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsngValid() As Boolean
                Return Not ng <= MINLIMIT AndAlso Not Double.IsNaN(ng)
            End Function

            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function


            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function

            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    ' VWC_AEV is checked on its own; VWC_RSS uses IsAEV_VWCValid.
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function

            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' When Gardner is the active method, the AEV stored here is compared with
                    ' Suction_Cutoff and with 0.1 by Check_AEVGreaterThanSaturationSuction.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    ' As elsewhere, the VWC_RSS setter relies on IsAEV_VWCValid, which tests
                    ' _VWC_RSS.
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function

            ''' <summary>
            ''' Judges the public field Suction_Cutoff, which has no setter of its own.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_G overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Parameter set with four curve parameters (Yb, agg, Yres and Sres) plus the common
        ''' Wilting_point, error, residual, AEV and VWC fit members. Its AEV is read by the shared
        ''' AEV checks when the active method is GitiranaAndPeltatra.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_GF
            Implements AcceptsVisitors

            ''' <summary>
            ''' Only the metric cut-off is applied by the constructor.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836
            Public Const DefaultWilting_point As Double = Double.NaN
            ''' <summary>
            ''' Defaults for the four curve parameters are NaN, matching the backing fields.
            ''' </summary>
            Public Const DefaultYb As Double = Double.NaN
            Public Const Defaultagg As Double = Double.NaN
            Public Const DefaultYres As Double = Double.NaN
            Public Const DefaultSres As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN

            Private _Wilting_point As Double = Double.NaN
            ''' <summary>
            ''' Backing fields start as NaN; the four checks return False until values are assigned.
            ''' </summary>
            Private _Yb As Double = Double.NaN
            Private _agg As Double = Double.NaN
            Private _Yres As Double = Double.NaN
            Private _Sres As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN 'added fit for GUI
            Private _VWC_RSS As Double = Double.NaN

            Public swcc_fit As Boolean

            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL

            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Public DataPoints As Integer = 300

            ''' <summary>
            ''' Overwrites the Double.MinValue initializer with 0.1.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            Public Property Wilting_point() As Double
                Get
                    Return _Wilting_point
                End Get
                Set(ByVal Value As Double)
                    _Wilting_point = Value
                    If Not IsWilting_pointValid() Then
                        _Wilting_point = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsWilting_pointValid() As Boolean
                Return Not Wilting_point <= MINLIMIT AndAlso Not Double.IsNaN(Wilting_point)
            End Function

            Public Property Yb() As Double
                Get
                    Return _Yb
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check: NaN or -1.0E+30 and below become NaN; otherwise the value
                    ' is kept unchanged.
                    _Yb = Value
                    If Not IsYbValid() Then
                        _Yb = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsYbValid() As Boolean
                Return Not Yb <= MINLIMIT AndAlso Not Double.IsNaN(Yb)
            End Function

            Public Property agg() As Double
                Get
                    Return _agg
                End Get
                Set(ByVal Value As Double)
                    ' No relation between agg and the other curve parameters is checked here.
                    _agg = Value
                    If Not IsaggValid() Then
                        _agg = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsaggValid() As Boolean
                Return Not agg <= MINLIMIT AndAlso Not Double.IsNaN(agg)
            End Function

            Public Property Yres() As Double
                Get
                    Return _Yres
                End Get
                Set(ByVal Value As Double)
                    ' Yres and Sres are guarded separately; nothing compares either with Yb or
                    ' with the residual values.
                    _Yres = Value
                    If Not IsYresValid() Then
                        _Yres = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsYresValid() As Boolean
                Return Not Yres <= MINLIMIT AndAlso Not Double.IsNaN(Yres)
            End Function

            Public Property Sres() As Double
                Get
                    Return _Sres
                End Get
                Set(ByVal Value As Double)
                    _Sres = Value
                    If Not IsSresValid() Then
                        _Sres = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsSresValid() As Boolean
                Return Not Sres <= MINLIMIT AndAlso Not Double.IsNaN(Sres)
            End Function

            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function

            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function

            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function

            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' Compared with Suction_Cutoff and with 0.1 by
                    ' Check_AEVGreaterThanSaturationSuction when this class's method is active.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    ' VWC_RSS is validated through IsAEV_VWCValid, which tests _VWC_RSS.
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' Judges the public field Suction_Cutoff, which is not guarded on assignment.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_GF overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Smallest suction-based set: only Wilting_point, error, Residual_VWC and AEV are guarded,
        ''' plus the common fit flag, source, Max_Slope, cut-off, write option and point count. It
        ''' has no curve parameters of its own.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_LINEAR
            Implements AcceptsVisitors
            ''' <summary>
            ''' Metric cut-off applied by the constructor; the imperial constant is not used here.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836 '0.0001 and 100psi cm^2/N
            Public Const DefaultWilting_point As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN
            ''' <summary>
            ''' The four backing fields start as NaN; only the constructor's cut-off is set on
            ''' construction.
            ''' </summary>
            Private _Wilting_point As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _AEV As Double = Double.NaN


            Public swcc_fit As Boolean
            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Public DataPoints As Integer = 300

            ''' <summary>
            ''' Overwrites the Double.MinValue initializer with 0.1.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            Public Property Wilting_point() As Double
                Get
                    Return _Wilting_point
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check: NaN or -1.0E+30 and below become NaN.
                    _Wilting_point = Value
                    If Not IsWilting_pointValid() Then
                        _Wilting_point = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsWilting_pointValid() As Boolean
                Return Not Wilting_point <= MINLIMIT AndAlso Not Double.IsNaN(Wilting_point)
            End Function

            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    ' The [error] value is guarded by the same rule as the other numbers.
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function

            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    ' No bound is applied beyond MINLIMIT, so a residual above 1 is stored.
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function


            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' This AEV is not among those the shared AEV checks read.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' Judges the public field Suction_Cutoff.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_LINEAR overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Guarded residual and maximum saturations for liquid and vapor plus the two
        ''' capillary-pressure values, with no constructor or cut-off. Only the maximum saturations
        ''' default to 1.0 rather than NaN.
        ''' </summary>
        <Serializable()> _
Public Class SEEP_SOIL_LIN_FEHM
            Implements AcceptsVisitors

            Public Const DefaultResLiqSat As Double = Double.NaN
            Public Const DefaultResVapSat As Double = Double.NaN
            ''' <summary>
            ''' These two defaults are 1.0, not NaN, and the matching setters fall back to 1.0 on
            ''' invalid input.
            ''' </summary>
            Public Const DefaultMaxLiqSat As Double = 1.0
            Public Const DefaultMaxVaporSat As Double = 1.0
            Public Const DefaultCapPresZeroSat As Double = Double.NaN
            Public Const DefaultSatCapPresZero As Double = Double.NaN

            Private _ResLiqSat As Double = Double.NaN
            Private _ResVapSat As Double = Double.NaN
            ''' <summary>
            ''' Starts at 1.0, so IsMaxLiqSatValid is True on a new instance and, because of the
            ''' setter's fallback, after every assignment through the property.
            ''' </summary>
            Private _MaxLiqSat As Double = 1.0
            Private _MaxVaporSat As Double = 1.0
            Private _CapPresZeroSat As Double = Double.NaN
            Private _SatCapPresZero As Double = Double.NaN

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Public Property Res_Liq_Sat() As Double
                Get
                    Return _ResLiqSat
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with a NaN fallback; values outside 0 to 1 are kept.
                    _ResLiqSat = Value
                    If Not IsResLiqSatValid() Then
                        _ResLiqSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResLiqSatValid() As Boolean
                Return Not Res_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Liq_Sat)
            End Function
            Public Property Res_Vapor_Sat() As Double
                Get
                    Return _ResVapSat
                End Get
                Set(ByVal Value As Double)
                    ' The vapor residual here is named Res_Vapor_Sat, while the Corey class uses
                    ' Res_Vap_Sat.
                    _ResVapSat = Value
                    If Not IsResVapSatValid() Then
                        _ResVapSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResVapSatValid() As Boolean
                Return Not Res_Vapor_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Vapor_Sat)
            End Function
            Public Property Max_Liq_Sat() As Double
                Get
                    Return _MaxLiqSat
                End Get
                Set(ByVal Value As Double)
                    ' Example: assigning NaN or -2.0E+30 leaves 1.0, not NaN, and 1.4 is kept
                    ' because no upper bound is applied.
                    _MaxLiqSat = Value
                    If Not IsMaxLiqSatValid() Then
                        _MaxLiqSat = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxLiqSatValid() As Boolean
                Return Not Max_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Max_Liq_Sat)
            End Function
            Public Property Max_Vapor_Sat() As Double
                Get
                    Return _MaxVaporSat
                End Get
                Set(ByVal Value As Double)
                    ' Same 1.0 fallback as Max_Liq_Sat.
                    _MaxVaporSat = Value
                    If Not IsMaxVaporSatValid() Then
                        _MaxVaporSat = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxVaporSatValid() As Boolean
                Return Not Max_Vapor_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Max_Vapor_Sat)
            End Function

            Public Property Cap_Pres_Zero_Sat() As Double
                Get
                    Return _CapPresZeroSat
                End Get
                Set(ByVal Value As Double)
                    ' _CapPresZeroSat backs this property; _SatCapPresZero backs
                    ' Sat_Cap_Pres_GoesToZero.
                    _CapPresZeroSat = Value
                    If Not IsCapPresZeroSatValid() Then
                        _CapPresZeroSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCapPresZeroSatValid() As Boolean
                Return Not Cap_Pres_Zero_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Cap_Pres_Zero_Sat)
            End Function

            Public Property Sat_Cap_Pres_GoesToZero() As Double
                Get
                    Return _SatCapPresZero
                End Get
                Set(ByVal Value As Double)
                    _SatCapPresZero = Value
                    If Not IsSatCapPresZeroValid() Then
                        _SatCapPresZero = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsSatCapPresZeroValid() As Boolean
                Return Not Sat_Cap_Pres_GoesToZero <= MINLIMIT AndAlso Not Double.IsNaN(Sat_Cap_Pres_GoesToZero)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_LIN_FEHM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Same members as SEEP_SOIL_LIN_FEHM plus minimum liquid and vapor permeabilities, again
        ''' with no constructor or cut-off.
        ''' </summary>
        <Serializable()> _
Public Class SEEP_SOIL_LIN_MIN_RLP_FEHM
            Implements AcceptsVisitors
            Public Const DefaultResLiqSat As Double = Double.NaN
            Public Const DefaultResVapSat As Double = Double.NaN
            ''' <summary>
            ''' Maximum saturations default to 1.0 and fall back to 1.0 on invalid input; every
            ''' other default is NaN.
            ''' </summary>
            Public Const DefaultMaxLiqSat As Double = 1.0
            Public Const DefaultMaxVaporSat As Double = 1.0
            Public Const DefaultMinLiqPerm As Double = Double.NaN
            Public Const DefaultMinVapPerm As Double = Double.NaN
            Public Const DefaultCapPresZeroSat As Double = Double.NaN
            Public Const DefaultSatCapPresZero As Double = Double.NaN

            Private _ResLiqSat As Double = Double.NaN
            Private _ResVapSat As Double = Double.NaN
            Private _MaxLiqSat As Double = 1.0
            Private _MaxVaporSat As Double = 1.0
            ''' <summary>
            ''' The two minimum permeabilities start as NaN, so their checks return False until
            ''' assigned.
            ''' </summary>
            Private _MinLiqPerm As Double = Double.NaN
            Private _MinVapPerm As Double = Double.NaN
            Private _CapPresZeroSat As Double = Double.NaN
            Private _SatCapPresZero As Double = Double.NaN
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Public Property Res_Liq_Sat() As Double
                Get
                    Return _ResLiqSat
                End Get
                Set(ByVal Value As Double)
                    _ResLiqSat = Value
                    If Not IsResLiqSatValid() Then
                        _ResLiqSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResLiqSatValid() As Boolean
                Return Not Res_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Liq_Sat)
            End Function
            Public Property Res_Vapor_Sat() As Double
                Get
                    Return _ResVapSat
                End Get
                Set(ByVal Value As Double)
                    _ResVapSat = Value
                    If Not IsResVapSatValid() Then
                        _ResVapSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResVapSatValid() As Boolean
                Return Not Res_Vapor_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Vapor_Sat)
            End Function
            Public Property Max_Liq_Sat() As Double
                Get
                    Return _MaxLiqSat
                End Get
                Set(ByVal Value As Double)
                    ' Invalid input such as NaN resets to 1.0, keeping IsMaxLiqSatValid True.
                    _MaxLiqSat = Value
                    If Not IsMaxLiqSatValid() Then
                        _MaxLiqSat = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxLiqSatValid() As Boolean
                Return Not Max_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Max_Liq_Sat)
            End Function
            Public Property Max_Vapor_Sat() As Double
                Get
                    Return _MaxVaporSat
                End Get
                Set(ByVal Value As Double)
                    ' Same 1.0 fallback for the vapor maximum.
                    _MaxVaporSat = Value
                    If Not IsMaxVaporSatValid() Then
                        _MaxVaporSat = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxVaporSatValid() As Boolean
                Return Not Max_Vapor_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Max_Vapor_Sat)
            End Function
            Public Property Min_Liq_Perm() As Double
                Get
                    Return _MinLiqPerm
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with NaN fallback; no bound relates this minimum to any
                    ' maximum.
                    _MinLiqPerm = Value
                    If Not IsMinLiqPermValid() Then
                        _MinLiqPerm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsMinLiqPermValid() As Boolean
                Return Not Min_Liq_Perm <= MINLIMIT AndAlso Not Double.IsNaN(Min_Liq_Perm)
            End Function
            Public Property Min_Vapor_Perm() As Double
                Get
                    Return _MinVapPerm
                End Get
                Set(ByVal Value As Double)
                    ' Same rule for the vapor minimum, checked by IsMinVapPermValid.
                    _MinVapPerm = Value
                    If Not IsMinVapPermValid() Then
                        _MinVapPerm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsMinVapPermValid() As Boolean
                Return Not Min_Vapor_Perm <= MINLIMIT AndAlso Not Double.IsNaN(Min_Vapor_Perm)
            End Function

            Public Property Cap_Pres_Zero_Sat() As Double
                Get
                    Return _CapPresZeroSat
                End Get
                Set(ByVal Value As Double)
                    _CapPresZeroSat = Value
                    If Not IsCapPresZeroSatValid() Then
                        _CapPresZeroSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCapPresZeroSatValid() As Boolean
                Return Not Cap_Pres_Zero_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Cap_Pres_Zero_Sat)
            End Function

            Public Property Sat_Cap_Pres_GoesToZero() As Double
                Get
                    Return _SatCapPresZero
                End Get
                Set(ByVal Value As Double)
                    _SatCapPresZero = Value
                    If Not IsSatCapPresZeroValid() Then
                        _SatCapPresZero = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsSatCapPresZeroValid() As Boolean
                Return Not Sat_Cap_Pres_GoesToZero <= MINLIMIT AndAlso Not Double.IsNaN(Sat_Cap_Pres_GoesToZero)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_LIN_MIN_RLP_FEHM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Parameter set with three curve parameters (avg, nvg and mvg), three guarded percentages,
        ''' a separate cut-off saturation value and the common residual, AEV and VWC fit members.
        ''' Its AEV is read by the shared AEV checks when vanGenuchten is the active method.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_VG
            Implements AcceptsVisitors

            ''' <summary>
            ''' The constructor applies the metric cut-off only.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836 '0.0001 and 100psi cm^2/N
            Public Const Defaultavg As Double = Double.NaN
            Public Const Defaultnvg As Double = Double.NaN
            Public Const Defaultmvg As Double = Double.NaN
            Public Const DefaultPercent_Clay As Double = Double.NaN
            Public Const DefaultPercent_Sand As Double = Double.NaN
            Public Const DefaultPercent_Organic As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN
            ''' <summary>
            ''' The cut-off saturation default is NaN, like the others.
            ''' </summary>
            Public Const DefaultCutoffSaturation_Fehm As Double = Double.NaN

            Private _avg As Double = Double.NaN
            Private _nvg As Double = Double.NaN
            Private _mvg As Double = Double.NaN
            ''' <summary>
            ''' The percentage fields start as NaN and are checked only against MINLIMIT, so 150 or
            ''' -10 is stored.
            ''' </summary>
            Private _Percent_Clay As Double = Double.NaN
            Private _Percent_Sand As Double = Double.NaN
            Private _Percent_Organic As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN 'added fit for GUI
            Private _VWC_RSS As Double = Double.NaN
            ''' <summary>
            ''' Separate from Suction_Cutoff: this value is a guarded property starting as NaN,
            ''' while Suction_Cutoff is a public field set to 0.1.
            ''' </summary>
            Private _Cutoff_Saturation_Fehm As Double = Double.NaN
            Public swcc_fit As Boolean
            ''' <summary>
            ''' The two Boolean flags beside swcc_fit default to False and have no logic in this
            ''' class.
            ''' </summary>
            Public IncludeRWCinFit As Boolean
            Public vereecken_estimation As Boolean

            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL

            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Public DataPoints As Integer = 300

            ''' <summary>
            ''' Overwrites the Double.MinValue initializer with 0.1.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            Public Property avg() As Double
                Get
                    Return _avg
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check: NaN or -1.0E+30 and below become NaN.
                    _avg = Value
                    If Not IsavgValid() Then
                        _avg = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsavgValid() As Boolean
                Return Not avg <= MINLIMIT AndAlso Not Double.IsNaN(avg)
            End Function

            Public Property nvg() As Double
                Get
                    Return _nvg
                End Get
                Set(ByVal Value As Double)
                    ' No relation between nvg and mvg is enforced; each is validated alone.
                    _nvg = Value
                    If Not IsnvgValid() Then
                        _nvg = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnvgValid() As Boolean
                Return Not nvg <= MINLIMIT AndAlso Not Double.IsNaN(nvg)
            End Function

            Public Property mvg() As Double
                Get
                    Return _mvg
                End Get
                Set(ByVal Value As Double)
                    _mvg = Value
                    If Not IsmvgValid() Then
                        _mvg = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsmvgValid() As Boolean
                Return Not mvg <= MINLIMIT AndAlso Not Double.IsNaN(mvg)
            End Function

            Public Property Percent_Clay() As Double
                Get
                    Return _Percent_Clay
                End Get
                Set(ByVal Value As Double)
                    ' No check that the three percentages add up to 100 or stay within 0 to 100.
                    _Percent_Clay = Value
                    If Not IsPercent_ClayValid() Then
                        _Percent_Clay = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsPercent_ClayValid() As Boolean
                Return Not Percent_Clay <= MINLIMIT AndAlso Not Double.IsNaN(Percent_Clay)
            End Function

            Public Property Percent_Sand() As Double
                Get
                    Return _Percent_Sand
                End Get
                Set(ByVal Value As Double)
                    _Percent_Sand = Value
                    If Not IsPercent_SandValid() Then
                        _Percent_Sand = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsPercent_SandValid() As Boolean
                Return Not Percent_Sand <= MINLIMIT AndAlso Not Double.IsNaN(Percent_Sand)
            End Function

            Public Property Percent_Organic() As Double
                Get
                    Return _Percent_Organic
                End Get
                Set(ByVal Value As Double)
                    _Percent_Organic = Value
                    If Not IsPercent_OrganicValid() Then
                        _Percent_Organic = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsPercent_OrganicValid() As Boolean
                Return Not Percent_Organic <= MINLIMIT AndAlso Not Double.IsNaN(Percent_Organic)
            End Function

            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function


            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function

            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function

            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' Compared with Suction_Cutoff and with 0.1 by
                    ' Check_AEVGreaterThanSaturationSuction when this class's method is active.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    ' As elsewhere, IsAEV_VWCValid tests _VWC_RSS.
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function

            Public Property Cutoff_Saturation_Fehm() As Double
                Get
                    Return _Cutoff_Saturation_Fehm
                End Get
                Set(ByVal Value As Double)
                    ' Guarded like the curve parameters; NaN or -1.0E+30 and below become NaN.
                    _Cutoff_Saturation_Fehm = Value
                    If Not IsCutoff_Saturation_FehmValid() Then
                        _Cutoff_Saturation_Fehm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCutoff_Saturation_FehmValid() As Boolean
                Return Not Cutoff_Saturation_Fehm <= MINLIMIT AndAlso Not Double.IsNaN(Cutoff_Saturation_Fehm)
            End Function
            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property


            ''' <summary>
            ''' Judges the public field Suction_Cutoff, not Cutoff_Saturation_Fehm.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_VG overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Same layout as SEEP_SOIL_B, with am and nm as the curve parameters. Its AEV is read by
        ''' the shared AEV checks when vanGenuchtenAndMualem is the active method.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_VGM
            Implements AcceptsVisitors

            ''' <summary>
            ''' Metric cut-off applied by the constructor; the imperial constant is not.
            ''' </summary>
            Public Const DefaultSuctionCutOff_METRIC As Double = 0.1
            Public Const DefaultSuctionCutOff_IMPERIAL As Double = 2.0885000228881836
            ''' <summary>
            ''' Defaults are NaN, the same as the backing fields.
            ''' </summary>
            Public Const Defaultam As Double = Double.NaN
            Public Const Defaultnm As Double = Double.NaN
            Public Const Defaulterror As Double = Double.NaN
            Public Const DefaultResidual_VWC As Double = Double.NaN
            Public Const DefaultResidual_Suction As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN

            ''' <summary>
            ''' Fields start as NaN, so all checks but IsSuction_CutoffValid return False on a new
            ''' instance.
            ''' </summary>
            Private _am As Double = Double.NaN
            Private _nm As Double = Double.NaN
            Private _error As Double = Double.NaN
            Private _Residual_VWC As Double = Double.NaN
            Private _Residual_Suction As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _VWC_AEV As Double = Double.NaN
            Private _VWC_RSS As Double = Double.NaN
            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.EXPERIMENTAL
            Public swcc_fit As Boolean
            ''' <summary>
            ''' No initializer, so Max_Slope starts at 0.0.
            ''' </summary>
            Public Max_Slope As Double
            Public Suction_Cutoff As Double = Double.MinValue
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Public DataPoints As Integer = 300

            ''' <summary>
            ''' Overwrites the Double.MinValue initializer with 0.1.
            ''' </summary>
            Public Sub New()
                Suction_Cutoff = DefaultSuctionCutOff_METRIC
            End Sub

            Public Property am() As Double
                Get
                    Return _am
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check: NaN or -1.0E+30 and below become NaN.
                    _am = Value
                    If Not IsamValid() Then
                        _am = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsamValid() As Boolean
                Return Not am <= MINLIMIT AndAlso Not Double.IsNaN(am)
            End Function

            Public Property nm() As Double
                Get
                    Return _nm
                End Get
                Set(ByVal Value As Double)
                    ' Same rule for nm; no relation to am is checked.
                    _nm = Value
                    If Not IsnmValid() Then
                        _nm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnmValid() As Boolean
                Return Not nm <= MINLIMIT AndAlso Not Double.IsNaN(nm)
            End Function

            Public Property [error]() As Double
                Get
                    Return _error
                End Get
                Set(ByVal Value As Double)
                    _error = Value
                    If Not IserrorValid() Then
                        _error = Double.NaN
                    End If
                End Set
            End Property
            Public Function IserrorValid() As Boolean
                Return Not [error] <= MINLIMIT AndAlso Not Double.IsNaN([error])
            End Function

            Public Property Residual_VWC() As Double
                Get
                    Return _Residual_VWC
                End Get
                Set(ByVal Value As Double)
                    _Residual_VWC = Value
                    If Not IsResidual_VWCValid() Then
                        _Residual_VWC = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_VWCValid() As Boolean
                Return Not Residual_VWC <= MINLIMIT AndAlso Not Double.IsNaN(Residual_VWC)
            End Function

            Public Property VWC_AEV() As Double
                Get
                    Return _VWC_AEV
                End Get
                Set(ByVal Value As Double)
                    _VWC_AEV = Value
                    If Not IsVWC_AEVValid() Then
                        _VWC_AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsVWC_AEVValid() As Boolean
                Return Not VWC_AEV <= MINLIMIT AndAlso Not Double.IsNaN(VWC_AEV)
            End Function

            Public Property Residual_Suction() As Double
                Get
                    Return _Residual_Suction
                End Get
                Set(ByVal Value As Double)
                    _Residual_Suction = Value
                    If Not IsResidual_SuctionValid() Then
                        _Residual_Suction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidual_SuctionValid() As Boolean
                Return Not Residual_Suction <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Suction)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' Compared with Suction_Cutoff and with 0.1 by
                    ' Check_AEVGreaterThanSaturationSuction when this class's method is active.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property VWC_RSS() As Double
                Get
                    Return _VWC_RSS
                End Get
                Set(ByVal Value As Double)
                    ' VWC_RSS is again validated by IsAEV_VWCValid, which tests _VWC_RSS.
                    _VWC_RSS = Value
                    If Not IsAEV_VWCValid() Then
                        _VWC_RSS = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEV_VWCValid() As Boolean
                Return Not _VWC_RSS <= MINLIMIT AndAlso Not Double.IsNaN(_VWC_RSS)
            End Function

            ''' <summary>
            ''' Judges the public field Suction_Cutoff.
            ''' </summary>
            Public Function IsSuction_CutoffValid() As Boolean
                Return Not Suction_Cutoff <= MINLIMIT AndAlso Not Double.IsNaN(Suction_Cutoff)
            End Function

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    _source = value
                End Set
            End Property

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_VGM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Residual and maximum liquid saturation, avg, nvg, a low-saturation fitting parameter and
        ''' a cut-off saturation, with no constructor, suction cut-off or Source. The maximum
        ''' saturation defaults and falls back to 1.0; everything else to NaN.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_VG_FEHM
            Implements AcceptsVisitors
            Public Const DefaultResLiqSat As Double = Double.NaN
            ''' <summary>
            ''' Only the maximum liquid saturation defaults to 1.0.
            ''' </summary>
            Public Const DefaultMaxLiqSat As Double = 1.0
            Public Const Defaultavg As Double = Double.NaN
            Public Const Defaultnvg As Double = Double.NaN
            Public Const DefaultLowSatFittingParm As Double = Double.NaN
            Public Const DefaultCutoffSat As Double = Double.NaN

            Private _ResLiqSat As Double = Double.NaN
            ''' <summary>
            ''' Starts at 1.0, so IsMaxLiqSatValid is True on a new instance.
            ''' </summary>
            Private _MaxLiqSat As Double = 1.0
            Private _avg As Double = Double.NaN
            Private _nvg As Double = Double.NaN
            Private _LowSatFittingParm As Double = Double.NaN
            Private _CutoffSat As Double = Double.NaN
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            Public Property Res_Liq_Sat() As Double
                Get
                    Return _ResLiqSat
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with NaN fallback; no 0 to 1 bound.
                    _ResLiqSat = Value
                    If Not IsResLiqSatValid() Then
                        _ResLiqSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResLiqSatValid() As Boolean
                Return Not Res_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Res_Liq_Sat)
            End Function
            Public Property Max_Liq_Sat() As Double
                Get
                    Return _MaxLiqSat
                End Get
                Set(ByVal Value As Double)
                    ' Example: NaN resets to 1.0 and 0.9 is kept; nothing compares it with
                    ' Res_Liq_Sat.
                    _MaxLiqSat = Value
                    If Not IsMaxLiqSatValid() Then
                        _MaxLiqSat = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxLiqSatValid() As Boolean
                Return Not Max_Liq_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Max_Liq_Sat)
            End Function
            Public Property avg() As Double
                Get
                    Return _avg
                End Get
                Set(ByVal Value As Double)
                    ' Same name as SEEP_SOIL_VG's avg but a separate field; nothing copies values
                    ' between the two classes.
                    _avg = Value
                    If Not IsavgValid() Then
                        _avg = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsavgValid() As Boolean
                Return Not avg <= MINLIMIT AndAlso Not Double.IsNaN(avg)
            End Function
            Public Property nvg() As Double
                Get
                    Return _nvg
                End Get
                Set(ByVal Value As Double)
                    _nvg = Value
                    If Not IsnvgValid() Then
                        _nvg = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnvgValid() As Boolean
                Return Not nvg <= MINLIMIT AndAlso Not Double.IsNaN(nvg)
            End Function


            Public Property Low_Sat_Fitting_Parm() As Double
                Get
                    Return _LowSatFittingParm
                End Get
                Set(ByVal Value As Double)
                    ' Guarded like the others, with NaN fallback.
                    _LowSatFittingParm = Value
                    If Not IsLowSatFittingParmValid() Then
                        _LowSatFittingParm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsLowSatFittingParmValid() As Boolean
                Return Not Low_Sat_Fitting_Parm <= MINLIMIT AndAlso Not Double.IsNaN(Low_Sat_Fitting_Parm)
            End Function

            Public Property Cutoff_Sat() As Double
                Get
                    Return _CutoffSat
                End Get
                Set(ByVal Value As Double)
                    ' Separate from any suction cut-off; starts as NaN and is checked by
                    ' IsCutoffSatValid.
                    _CutoffSat = Value
                    If Not IsCutoffSatValid() Then
                        _CutoffSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCutoffSatValid() As Boolean
                Return Not Cutoff_Sat <= MINLIMIT AndAlso Not Double.IsNaN(Cutoff_Sat)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_VG_FEHM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Two parallel sets of six guarded values, one with the _Matrix suffix and one with
        ''' _Fracture, plus fracture permeability, matrix saturated permeability and fracture volume
        ''' fraction. There is no constructor. The two maximum saturations default and fall back to
        ''' 1.0; every other value uses NaN.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_VGB_FEHM
            Implements AcceptsVisitors

            'Matrix
            Public Const DefaultResidualSatMatrix As Double = Double.NaN 'Matrix
            ''' <summary>
            ''' Matrix maximum saturation defaults to 1.0 and, through its setter, never holds NaN.
            ''' </summary>
            Public Const DefaultMaxLiqSatMatrix As Double = 1.0 'Matrix
            Public Const DefaultavgbMatrix As Double = Double.NaN 'Matrix
            Public Const DefaultnvgbMatrix As Double = Double.NaN 'Matrix
            Public Const DefaultLowSatFittingParmMatrix As Double = Double.NaN 'Matrix
            Public Const DefaultCutoffSatMatrix As Double = Double.NaN 'Matrix

            'Fracture
            Public Const DefaultResidualSatFracture As Double = Double.NaN 'Fracture
            ''' <summary>
            ''' Same 1.0 default and fallback for the fracture maximum.
            ''' </summary>
            Public Const DefaultMaxLiqSatFracture As Double = 1.0 'Fracture
            Public Const DefaultavgbFracture As Double = Double.NaN 'Fracture
            Public Const DefaultnvgbFracture As Double = Double.NaN 'Fracture
            Public Const DefaultLowSatFittingParmFracture As Double = Double.NaN 'Fracture
            Public Const DefaultCutoffSatFracture As Double = Double.NaN 'Fracture

            ''' <summary>
            ''' The two permeabilities start as NaN; zero and negative values pass their checks.
            ''' </summary>
            Public Const DefaultFracturePerm As Double = Double.NaN
            Public Const DefaultMatrixSatPerm As Double = Double.NaN

            ''' <summary>
            ''' Starts as NaN; no 0 to 1 bound is applied when it is set.
            ''' </summary>
            Public Const DefaultFractureVolumeFraction As Double = Double.NaN

            'Matrix
            Private _ResidualSat_Matrix As Double = Double.NaN 'Matrix
            ''' <summary>
            ''' Starts at 1.0, so IsMaxLiqSatMatrixValid is True on a new instance.
            ''' </summary>
            Private _MaxLiqSatMatrix As Double = 1.0 'Matrix
            Private _avgb_Matrix As Double = Double.NaN 'Matrix
            Private _nvgb_Matrix As Double = Double.NaN 'Matrix
            Private _LowSatFittingParm_Matrix As Double = Double.NaN 'Matrix
            Private _CutoffSat_Matrix As Double = Double.NaN 'Matrix

            'Fracture
            Private _ResidualSat_Fracture As Double = Double.NaN 'Fracture
            ''' <summary>
            ''' Starts at 1.0, so IsMaxLiqSatFractureValid is True on a new instance.
            ''' </summary>
            Private _MaxLiqSatFracture As Double = 1.0 'Fracture
            Private _avgb_Fracture As Double = Double.NaN 'Fracture
            Private _nvgb_Fracture As Double = Double.NaN 'Fracture
            Private _LowSatFittingParm_Fracture As Double = Double.NaN 'Fracture
            Private _CutoffSat_Fracture As Double = Double.NaN 'Fracture

            Private _FracturePerm As Double = Double.NaN
            Private _MatrixSaturatedPerm As Double = Double.NaN

            Private _FractureVolumeFraction As Double = Double.NaN

            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA

            'Matrix
            Public Property Residual_Sat_Matrix() As Double
                Get
                    Return _ResidualSat_Matrix
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with NaN fallback, the same as each _Matrix and _Fracture
                    ' value except the two maxima.
                    _ResidualSat_Matrix = Value
                    If Not IsResidualSatMatrixValid() Then
                        _ResidualSat_Matrix = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidualSatMatrixValid() As Boolean
                Return Not Residual_Sat_Matrix <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Sat_Matrix)
            End Function
            Public Property Max_Liq_Sat_Matrix() As Double
                Get
                    Return _MaxLiqSatMatrix
                End Get
                Set(ByVal Value As Double)
                    ' Example: NaN or -1.0E+31 resets to 1.0; 0.8 is kept.
                    _MaxLiqSatMatrix = Value
                    If Not IsMaxLiqSatMatrixValid() Then
                        _MaxLiqSatMatrix = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxLiqSatMatrixValid() As Boolean
                Return Not Max_Liq_Sat_Matrix <= MINLIMIT AndAlso Not Double.IsNaN(Max_Liq_Sat_Matrix)
            End Function
            Public Property avgb_Matrix() As Double
                Get
                    Return _avgb_Matrix
                End Get
                Set(ByVal Value As Double)
                    ' Matrix and fracture values are independent; nothing checks one set against
                    ' the other.
                    _avgb_Matrix = Value
                    If Not IsavgbMatrixValid() Then
                        _avgb_Matrix = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsavgbMatrixValid() As Boolean
                Return Not avgb_Matrix <= MINLIMIT AndAlso Not Double.IsNaN(avgb_Matrix)
            End Function
            Public Property nvgb_Matrix() As Double
                Get
                    Return _nvgb_Matrix
                End Get
                Set(ByVal Value As Double)
                    _nvgb_Matrix = Value
                    If Not IsnvgbMatrixValid() Then
                        _nvgb_Matrix = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnvgbMatrixValid() As Boolean
                Return Not nvgb_Matrix <= MINLIMIT AndAlso Not Double.IsNaN(nvgb_Matrix)
            End Function


            Public Property Low_Sat_Fitting_Parm_Matrix() As Double
                Get
                    Return _LowSatFittingParm_Matrix
                End Get
                Set(ByVal Value As Double)
                    _LowSatFittingParm_Matrix = Value
                    If Not IsLowSatFittingParmMatrixValid() Then
                        _LowSatFittingParm_Matrix = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsLowSatFittingParmMatrixValid() As Boolean
                Return Not Low_Sat_Fitting_Parm_Matrix <= MINLIMIT AndAlso Not Double.IsNaN(Low_Sat_Fitting_Parm_Matrix)
            End Function

            Public Property Cutoff_Sat_Matrix() As Double
                Get
                    Return _CutoffSat_Matrix
                End Get
                Set(ByVal Value As Double)
                    _CutoffSat_Matrix = Value
                    If Not IsCutoffSatMatrixValid() Then
                        _CutoffSat_Matrix = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCutoffSatMatrixValid() As Boolean
                Return Not Cutoff_Sat_Matrix <= MINLIMIT AndAlso Not Double.IsNaN(Cutoff_Sat_Matrix)
            End Function
            'Fracture
            Public Property Residual_Sat_Fracture() As Double
                Get
                    Return _ResidualSat_Fracture
                End Get
                Set(ByVal Value As Double)
                    _ResidualSat_Fracture = Value
                    If Not IsResidualSatFractureValid() Then
                        _ResidualSat_Fracture = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidualSatFractureValid() As Boolean
                Return Not Residual_Sat_Fracture <= MINLIMIT AndAlso Not Double.IsNaN(Residual_Sat_Fracture)
            End Function
            Public Property Max_Liq_Sat_Fracture() As Double
                Get
                    Return _MaxLiqSatFracture
                End Get
                Set(ByVal Value As Double)
                    ' Invalid input resets to 1.0, mirroring the matrix maximum.
                    _MaxLiqSatFracture = Value
                    If Not IsMaxLiqSatFractureValid() Then
                        _MaxLiqSatFracture = 1.0
                    End If
                End Set
            End Property
            Public Function IsMaxLiqSatFractureValid() As Boolean
                Return Not Max_Liq_Sat_Fracture <= MINLIMIT AndAlso Not Double.IsNaN(Max_Liq_Sat_Fracture)
            End Function
            Public Property avgb_Fracture() As Double
                Get
                    Return _avgb_Fracture
                End Get
                Set(ByVal Value As Double)
                    _avgb_Fracture = Value
                    If Not IsavgbFractureValid() Then
                        _avgb_Fracture = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsavgbFractureValid() As Boolean
                Return Not avgb_Fracture <= MINLIMIT AndAlso Not Double.IsNaN(avgb_Fracture)
            End Function
            Public Property nvgb_Fracture() As Double
                Get
                    Return _nvgb_Fracture
                End Get
                Set(ByVal Value As Double)
                    _nvgb_Fracture = Value
                    If Not IsnvgbFractureValid() Then
                        _nvgb_Fracture = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnvgbFractureValid() As Boolean
                Return Not nvgb_Fracture <= MINLIMIT AndAlso Not Double.IsNaN(nvgb_Fracture)
            End Function


            Public Property Low_Sat_Fitting_Parm_Fracture() As Double
                Get
                    Return _LowSatFittingParm_Fracture
                End Get
                Set(ByVal Value As Double)
                    _LowSatFittingParm_Fracture = Value
                    If Not IsLowSatFittingParmFractureValid() Then
                        _LowSatFittingParm_Fracture = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsLowSatFittingParmFractureValid() As Boolean
                Return Not Low_Sat_Fitting_Parm_Fracture <= MINLIMIT AndAlso Not Double.IsNaN(Low_Sat_Fitting_Parm_Fracture)
            End Function

            Public Property Cutoff_Sat_Fracture() As Double
                Get
                    Return _CutoffSat_Fracture
                End Get
                Set(ByVal Value As Double)
                    _CutoffSat_Fracture = Value
                    If Not IsCutoffSatFractureValid() Then
                        _CutoffSat_Fracture = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsCutoffSatFractureValid() As Boolean
                Return Not Cutoff_Sat_Fracture <= MINLIMIT AndAlso Not Double.IsNaN(Cutoff_Sat_Fracture)
            End Function

            Public Property Fracture_Perm() As Double
                Get
                    Return _FracturePerm
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with NaN fallback; no relation to Matrix_Saturated_Perm is
                    ' enforced.
                    _FracturePerm = Value
                    If Not IsFracturePermValid() Then
                        _FracturePerm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsFracturePermValid() As Boolean
                Return Not Fracture_Perm <= MINLIMIT AndAlso Not Double.IsNaN(Fracture_Perm)
            End Function

            Public Property Matrix_Saturated_Perm() As Double
                Get
                    Return _MatrixSaturatedPerm
                End Get
                Set(ByVal Value As Double)
                    ' Same rule, checked by IsMatrixSaturatedPermValid.
                    _MatrixSaturatedPerm = Value
                    If Not IsMatrixSaturatedPermValid() Then
                        _MatrixSaturatedPerm = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsMatrixSaturatedPermValid() As Boolean
                Return Not Matrix_Saturated_Perm <= MINLIMIT AndAlso Not Double.IsNaN(Matrix_Saturated_Perm)
            End Function

            Public Property Fracture_Volume_Fraction() As Double
                Get
                    Return _FractureVolumeFraction
                End Get
                Set(ByVal Value As Double)
                    ' Example: 0.05 or 1.5 is kept and NaN stays NaN; no range check limits it to
                    ' 0 to 1.
                    _FractureVolumeFraction = Value
                    If Not IsFractureVolumeFractionValid() Then
                        _FractureVolumeFraction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsFractureVolumeFractionValid() As Boolean
                Return Not Fracture_Volume_Fraction <= MINLIMIT AndAlso Not Double.IsNaN(Fracture_Volume_Fraction)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_VGB_FEHM overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Two-point parameter set: guarded residual saturation, AEV and residual suction, plus two
        ''' unguarded public fields (SatSuction and AEVSaturation) that have validity checks of
        ''' their own. It has no Suction_Cutoff or fit members, and Source starts as USER_INPUT
        ''' rather than EXPERIMENTAL.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_F2PMethod
            Implements AcceptsVisitors

            ''' <summary>
            ''' Defaults are NaN, matching the three guarded backing fields.
            ''' </summary>
            Public Const DefaultResidualSat As Double = Double.NaN
            Public Const DefaultAEV As Double = Double.NaN
            Public Const DefaultResidualSuction As Double = Double.NaN

            Private _ResidualSat As Double = Double.NaN
            Private _AEV As Double = Double.NaN
            Private _ResidualSuction As Double = Double.NaN
            ''' <summary>
            ''' The 0.01 initializer is overwritten by the constructor, so a new instance holds 0.1.
            ''' Changing this initializer alone has no visible effect.
            ''' </summary>
            Public SatSuction As Double = 0.01
            ''' <summary>
            ''' Public field with no setter logic; IsAEVSaturationValid is the only check on it.
            ''' </summary>
            Public AEVSaturation As Double = 0.98
            Public Write_Option As WRITEOPTION = WRITEOPTION.DATA
            Public DataPoints As Integer = 300
            ''' <summary>
            ''' USER_INPUT, unlike the EXPERIMENTAL default of the suction-based classes.
            ''' </summary>
            Private _source As SWCCEstimation.SWCC_ESTIMATION = SWCCEstimation.SWCC_ESTIMATION.USER_INPUT

            Public Sub New()
                ' Sets SatSuction to 0.1 after the initializer has set 0.01; the other fields keep
                ' their initializers.
                SatSuction = 0.1
            End Sub

            Public Property Source() As SWCCEstimation.SWCC_ESTIMATION
                Get
                    Return _source
                End Get
                Set(ByVal value As SWCCEstimation.SWCC_ESTIMATION)
                    ' No validation on Source; any enum value is stored.
                    _source = value
                End Set
            End Property

            Public Property ResidualSat() As Double
                Get
                    Return _ResidualSat
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with NaN fallback; no 0 to 1 bound is applied.
                    _ResidualSat = Value
                    If Not IsResidualSatValid() Then
                        _ResidualSat = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidualSatValid() As Boolean
                Return Not ResidualSat <= MINLIMIT AndAlso Not Double.IsNaN(ResidualSat)
            End Function

            Public Property AEV() As Double
                Get
                    Return _AEV
                End Get
                Set(ByVal Value As Double)
                    ' This class's AEV is not among those the shared AEV checks read.
                    _AEV = Value
                    If Not IsAEVValid() Then
                        _AEV = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsAEVValid() As Boolean
                Return Not AEV <= MINLIMIT AndAlso Not Double.IsNaN(AEV)
            End Function

            Public Property ResidualSuction() As Double
                Get
                    Return _ResidualSuction
                End Get
                Set(ByVal Value As Double)
                    ' Residual suction is not compared with AEV or SatSuction here.
                    _ResidualSuction = Value
                    If Not IsResidualSuctionValid() Then
                        _ResidualSuction = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsResidualSuctionValid() As Boolean
                Return Not ResidualSuction <= MINLIMIT AndAlso Not Double.IsNaN(ResidualSuction)
            End Function

            ''' <summary>
            ''' SatSuction is a public field, so an invalid value is kept and only this check
            ''' reports it.
            ''' </summary>
            Public Function IsSatSuctionValid() As Boolean
                Return Not SatSuction <= MINLIMIT AndAlso Not Double.IsNaN(SatSuction)
            End Function

            ''' <summary>
            ''' AEVSaturation is likewise unguarded; this check rejects only NaN and values at or
            ''' below MINLIMIT.
            ''' </summary>
            Public Function IsAEVSaturationValid() As Boolean
                Return Not AEVSaturation <= MINLIMIT AndAlso Not Double.IsNaN(AEVSaturation)
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_F2PMethod overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

        ''' <summary>
        ''' Six guarded parameters (avu to nvu), a public suction cut-off, a point count and a
        ''' normalized write option, with no Source or fit members. Get_6Parameters hands all six
        ''' out in one call, but only when every one is valid.
        ''' </summary>
        <Serializable()> _
        Public Class SEEP_SOIL_VU
            Implements AcceptsVisitors

            ''' <summary>
            ''' All six defaults are NaN, matching the backing fields.
            ''' </summary>
            Public Const Defaultavu As Double = Double.NaN
            Public Const Defaultbvu As Double = Double.NaN
            Public Const Defaultcvu As Double = Double.NaN
            Public Const Defaultdvu As Double = Double.NaN
            Public Const Defaultmvu As Double = Double.NaN
            Public Const Defaultnvu As Double = Double.NaN

            Private _avu As Double = Double.NaN
            Private _bvu As Double = Double.NaN
            Private _cvu As Double = Double.NaN
            Private _dvu As Double = Double.NaN
            Private _mvu As Double = Double.NaN
            Private _nvu As Double = Double.NaN
            ''' <summary>
            ''' Set to 0.1 by the constructor. This class has no IsSuction_CutoffValid, so nothing
            ''' here judges the value.
            ''' </summary>
            Public Suction_Cutoff As Double = Double.MinValue
            ''' <summary>
            ''' Defaults to EQUATION, unlike the DATA default of every other class.
            ''' </summary>
            Private _Write_Option As WRITEOPTION = WRITEOPTION.EQUATION
            Public DataPoints As Integer = 300

            Public Property Write_Option() As WRITEOPTION
                Get
                    ' The getter normalizes as well as the setter, so a stored value other than
                    ' DATA is rewritten to EQUATION on first read.
                    If _Write_Option <> WRITEOPTION.DATA Then
                        _Write_Option = WRITEOPTION.EQUATION
                    End If
                    Return _Write_Option
                End Get
                Set(ByVal value As WRITEOPTION)
                    ' Example: DATA is stored as DATA, and any other WRITEOPTION value, including
                    ' a number with no named member, is stored as EQUATION.
                    _Write_Option = value
                    If _Write_Option <> WRITEOPTION.DATA Then
                        _Write_Option = WRITEOPTION.EQUATION
                    End If
                End Set
            End Property

            Public Sub New()
                ' Uses the literal 0.1 rather than a named constant; the result matches the other
                ' classes' metric default.
                Suction_Cutoff = 0.1
            End Sub

            Public Property avu() As Double
                Get
                    Return _avu
                End Get
                Set(ByVal Value As Double)
                    ' Store-then-check with NaN fallback, the same for all six parameters.
                    _avu = Value
                    If Not IsavuValid() Then
                        _avu = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsavuValid() As Boolean
                Return Not avu <= MINLIMIT AndAlso Not Double.IsNaN(avu)
            End Function

            Public Property bvu() As Double
                Get
                    Return _bvu
                End Get
                Set(ByVal Value As Double)
                    _bvu = Value
                    If Not IsbvuValid() Then
                        _bvu = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsbvuValid() As Boolean
                Return Not bvu <= MINLIMIT AndAlso Not Double.IsNaN(bvu)
            End Function

            Public Property cvu() As Double
                Get
                    Return _cvu
                End Get
                Set(ByVal Value As Double)
                    _cvu = Value
                    If Not IscvuValid() Then
                        _cvu = Double.NaN
                    End If
                End Set
            End Property
            Public Function IscvuValid() As Boolean
                Return Not cvu <= MINLIMIT AndAlso Not Double.IsNaN(cvu)
            End Function

            Public Property dvu() As Double
                Get
                    Return _dvu
                End Get
                Set(ByVal Value As Double)
                    _dvu = Value
                    If Not IsdvuValid() Then
                        _dvu = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsdvuValid() As Boolean
                Return Not dvu <= MINLIMIT AndAlso Not Double.IsNaN(dvu)
            End Function

            Public Property mvu() As Double
                Get
                    Return _mvu
                End Get
                Set(ByVal Value As Double)
                    _mvu = Value
                    If Not IsmvuValid() Then
                        _mvu = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsmvuValid() As Boolean
                Return Not mvu <= MINLIMIT AndAlso Not Double.IsNaN(mvu)
            End Function

            Public Property nvu() As Double
                Get
                    Return _nvu
                End Get
                Set(ByVal Value As Double)
                    _nvu = Value
                    If Not IsnvuValid() Then
                        _nvu = Double.NaN
                    End If
                End Set
            End Property
            Public Function IsnvuValid() As Boolean
                Return Not nvu <= MINLIMIT AndAlso Not Double.IsNaN(nvu)
            End Function

            Public Function Get_6Parameters(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double, ByRef m As Double, ByRef n As Double) As Boolean
                ' OrElse stops at the first invalid parameter, and the method returns before
                ' writing any output. On False the six ByRef arguments keep whatever the caller
                ' put in them, so callers must test the result before using them. Example: with
                ' only mvu NaN the result is False and a to n are untouched.
                If Not IsavuValid() OrElse Not IsbvuValid() OrElse Not IscvuValid() OrElse Not IsdvuValid() OrElse Not IsmvuValid() OrElse Not IsnvuValid() Then
                    Return False
                End If
                ' Reached only when all six pass their checks, so every value written here is
                ' non-NaN and above MINLIMIT.
                a = avu
                b = bvu
                c = cvu
                d = dvu
                m = mvu
                n = nvu
                Return True
            End Function

            ''' <summary>
            ''' Resolves to the SEEP_SOIL_VU overload of Visit.
            ''' </summary>
            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class


        Public Shared Function SWCCMethodsAvailable(objSYMENIAModel As SYMENIA.Model.LanroRenModel, currentSoil As OneSoil) As List(Of SWCC.SWCC_METHOD)
            ' A new list is built on each call, so the caller may change it freely; list order is
            ' the order of the Add calls below.
            Dim lstMethods As New List(Of SWCC.SWCC_METHOD)

            ' SVHEAT short-circuits everything else: the same eight methods come back whatever the
            ' solver or material. Neither argument is read on this path, so both may be Nothing
            ' here.
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVHEAT Then
                lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                lstMethods.Add(SWCC.SWCC_METHOD.Peltatra2PointMethod)
                lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)

                ' Returns early so the solver and material branches below never run for SVHEAT.
                Return lstMethods
            End If

            ' Reading MaterialType dereferences currentSoil and its SoilSettings_SVFlux, so both
            ' must be set for any other software ID. UNSAT_CONSOLIDATION takes the first branch,
            ' where GP and SVSOLVER also offer Vu; every other material type takes the Else
            ' branch, which never offers Vu.
            If currentSoil.SoilSettings_SVFlux.MaterialType = SEEP_MATERIAL_TYPE.UNSAT_CONSOLIDATION Then

                'GP solver...
                If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
                    ' GP with this material type: ten methods, the SVSOLVER list below minus
                    ' Peltatra2PointMethod.
                    lstMethods.Add(SWCC.SWCC_METHOD.LaboratoryData)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                    lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                    lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                    lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)
                    lstMethods.Add(SWCC.SWCC_METHOD.Vu)
                    lstMethods.Add(SWCC.SWCC_METHOD.ConstantExpression)
                ElseIf objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.SVSOLVER Then
                    ' SVSOLVER: eleven methods, the longest list outside the FEHM dual-porosity
                    ' case.
                    lstMethods.Add(SWCC.SWCC_METHOD.LaboratoryData)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                    lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                    lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                    lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                    lstMethods.Add(SWCC.SWCC_METHOD.Peltatra2PointMethod)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)
                    lstMethods.Add(SWCC.SWCC_METHOD.Vu)
                    lstMethods.Add(SWCC.SWCC_METHOD.ConstantExpression)
                ElseIf objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM Then
                    ' FEHM starts with its five solver-specific models plus plain vanGenuchten,
                    ' six in all; with neither dual-porosity flag set, that is the whole list.
                    lstMethods.Add(SWCC.SWCC_METHOD.Constant_FEHM)
                    lstMethods.Add(SWCC.SWCC_METHOD.Linear_FEHM)
                    lstMethods.Add(SWCC.SWCC_METHOD.LinearMinRlp_FEHM)
                    lstMethods.Add(SWCC.SWCC_METHOD.Corey_FEHM)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten_FEHM)

                    ' OrElse skips ApplyDualPorosity when ApplyDPDP is True. Either flag adds nine
                    ' methods, giving fifteen, and only this case offers vanGenuchtenBimodal_FEHM.
                    If (objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.FluxModelSettings.ApplyDPDP OrElse objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.FluxModelSettings.ApplyDualPorosity) Then
                        lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenBimodal_FEHM)
                        lstMethods.Add(SWCC.SWCC_METHOD.LaboratoryData)
                        lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                        lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                        lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                        lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                        lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                        lstMethods.Add(SWCC.SWCC_METHOD.Peltatra2PointMethod)
                        lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)
                    End If
                End If
            Else
                ' In the Else branch, GP differs from SVSOLVER only by lacking
                ' Peltatra2PointMethod. FEHM here gets neither ConstantExpression nor any
                ' FEHM-specific model.
                If objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.GP Then
                    ' Else branch, GP: nine methods.
                    lstMethods.Add(SWCC.SWCC_METHOD.LaboratoryData)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                    lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                    lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                    lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)
                    lstMethods.Add(SWCC.SWCC_METHOD.ConstantExpression)
                ElseIf objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.SVSOLVER Then
                    ' Else branch, SVSOLVER: ten methods.
                    lstMethods.Add(SWCC.SWCC_METHOD.LaboratoryData)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                    lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                    lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                    lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                    lstMethods.Add(SWCC.SWCC_METHOD.Peltatra2PointMethod)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)
                    lstMethods.Add(SWCC.SWCC_METHOD.ConstantExpression)
                ElseIf objSYMENIAModel.SelectedSolver = GlobalSettings.SOLVER.FEHM Then
                    ' Else branch, FEHM: nine methods. These are the nine the dual-porosity case
                    ' adds, with vanGenuchtenBimodal_FEHM swapped for plain vanGenuchten.
                    lstMethods.Add(SWCC.SWCC_METHOD.LaboratoryData)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraAndXing)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchten)
                    lstMethods.Add(SWCC.SWCC_METHOD.vanGenuchtenAndMualem)
                    lstMethods.Add(SWCC.SWCC_METHOD.Gardner)
                    lstMethods.Add(SWCC.SWCC_METHOD.BrooksAndCorey)
                    lstMethods.Add(SWCC.SWCC_METHOD.GitiranaAndPeltatra)
                    lstMethods.Add(SWCC.SWCC_METHOD.Peltatra2PointMethod)
                    lstMethods.Add(SWCC.SWCC_METHOD.PeltatraBimodal)
                End If

            End If
            ' A solver other than GP, SVSOLVER or FEHM matches no branch, so the list comes back
            ' empty rather than Nothing.
            Return lstMethods
        End Function

        Public Shared Function SWCCMethodKeywordsPresent(svDataSource As SYMENIAFrontEndModelSource) As String()
            ' Titles are gathered in enum-number order; the list is converted to an array on
            ' return.
            Dim lstKeywords As New List(Of String)

            ' Enum.GetValues returns members sorted by value, not by declaration. Keywords
            ' therefore come out in numeric order, for example "Peltatra and Xing Fit" (2) before
            ' "Burdine Fit" (19). Each member triggers a fresh GetModelAppliedMaterials call, so
            ' the work is the number of enum members times the number of applied materials.
            For Each eSWCCMethod As SWCC.SWCC_METHOD In System.Enum.GetValues(GetType(SWCC.SWCC_METHOD))
                ' Because AndAlso short-circuits, MaterialModelPresent, and with it
                ' GetModelAppliedMaterials, runs only for the eleven members IsAvailableForKeyword
                ' accepts. The Contains test guards against repeated titles, but those eleven
                ' members all have distinct titles, so with the current tables it never drops one.
                If IsAvailableForKeyword(eSWCCMethod) AndAlso MaterialModelPresent(svDataSource, eSWCCMethod) AndAlso Not lstKeywords.Contains(SWCC.GetSWCCMethodTitle(eSWCCMethod)) Then
                    lstKeywords.Add(SWCC.GetSWCCMethodTitle(eSWCCMethod))
                End If
            Next

            ' Returns an empty array, not Nothing, when no applied material uses an accepted
            ' method.
            Return lstKeywords.ToArray
        End Function

        Public Shared Function MaterialModelPresent(svDataSource As SYMENIAFrontEndModelSource, SWCCMethod As SWCC.SWCC_METHOD) As Boolean
            ' Fetched anew on every call. The loop returns at the first material whose swccMethod
            ' matches, and an empty list gives False.
            Dim lstAppliedMaterials As IList(Of OneSoil) = svDataSource.GetModelAppliedMaterials()

            For Each m As OneSoil In lstAppliedMaterials
                If m.SoilSettings_SVFlux.swccMethod = SWCCMethod Then
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Decides which methods can produce keyword text; the result feeds the keyword filter in
        ''' SWCCMethodKeywordsPresent.
        ''' </summary>
        Public Shared Function IsAvailableForKeyword(SWCCMethod As SWCC.SWCC_METHOD) As Boolean
            'available SWCC methods for keyword generation
            Select Case SWCCMethod
                ' Eleven members pass. LaboratoryData and its GWC and saturation variants, Vu,
                ' every FEHM member and the GUI-only members do not, so soils using them never
                ' contribute a keyword.
                Case SWCC.SWCC_METHOD.PeltatraAndXing,
                     SWCC.SWCC_METHOD.vanGenuchten,
                     SWCC.SWCC_METHOD.vanGenuchtenAndMualem,
                     SWCC.SWCC_METHOD.Gardner,
                     SWCC.SWCC_METHOD.BrooksAndCorey,
                     SWCC.SWCC_METHOD.ConstantExpression,
                     SWCC.SWCC_METHOD.GitiranaAndPeltatra,
                     SWCC.SWCC_METHOD.InterpolatedLaboratoryData,
                     SWCC.SWCC_METHOD.Peltatra2PointMethod,
                     SWCC.SWCC_METHOD.PeltatraBimodal,
                     SWCC.SWCC_METHOD.Burdine
                    Return True
            End Select


            ' Reached by every member not listed above, and by any number with no named member.
            Return False
        End Function

        Public Shared ReadOnly Property GetSWCCMethodTitle(ByVal swccMethod As Integer) As String
            Get
                ' Takes an Integer; an SWCC_METHOD argument widens to Integer implicitly, and each
                ' Case compares against a member's number. Example: 5 returns "Gardner Fit", while
                ' 50 or any other unlisted number returns an empty string.
                Select Case swccMethod
                    Case SWCC.SWCC_METHOD.None
                        Return "None"
                    ' Three members share "Data", so this title alone cannot tell them apart when
                    ' converted back.
                    Case SWCC.SWCC_METHOD.LaboratoryData, SWCC.SWCC_METHOD.LaboratoryDataGWC, SWCC.SWCC_METHOD.LaboratoryDataSatruation
                        Return "Data"
                    Case SWCC.SWCC_METHOD.Evap_Construction
                        Return "Evaporation Parameters Control"
                    Case SWCC.SWCC_METHOD.InterpolatedLaboratoryData
                        Return "Interpolated Data"
                    Case SWCC.SWCC_METHOD.PeltatraAndXing
                        Return "Peltatra and Xing Fit"
                    Case SWCC.SWCC_METHOD.Gardner
                        Return "Gardner Fit"
                    Case SWCC.SWCC_METHOD.vanGenuchten
                        Return "van Genuchten Fit"
                    Case SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                        Return "van Genuchten and Mualem Fit"
                    Case SWCC.SWCC_METHOD.BrooksAndCorey
                        Return "Brooks and Corey Fit"
                    Case SWCC.SWCC_METHOD.GitiranaAndPeltatra
                        Return "Gitirana and Peltatra Fit"
                    Case SWCC.SWCC_METHOD.Peltatra2PointMethod
                        Return "Peltatra 2-Point Fit"
                    Case SWCC.SWCC_METHOD.PeltatraBimodal
                        Return "Peltatra Bimodal Fit"
                    Case SWCC.SWCC_METHOD.ConstantExpression
                        Return "Constant/Expression"
                    Case SWCC.SWCC_METHOD.Vu
                        Return "Vu Unsaturated Equation"
                    Case SWCC.SWCC_METHOD.Constant_FEHM
                        Return "Constant Fit (FEHM)"
                    Case SWCC.SWCC_METHOD.Linear_FEHM
                        Return "Linear Fit (FEHM)"
                    Case SWCC.SWCC_METHOD.LinearMinRlp_FEHM
                        Return "Linear Minimum Relative Permeability Fit (FEHM)"
                    Case SWCC.SWCC_METHOD.Corey_FEHM
                        Return "Corey Fit (FEHM)"
                    Case SWCC.SWCC_METHOD.vanGenuchten_FEHM
                        Return "van Genuchten Fit (FEHM)"
                    Case SWCC.SWCC_METHOD.vanGenuchtenBimodal_FEHM
                        Return "van Genuchten Bimodal Fit (FEHM)"
                    Case SWCC.SWCC_METHOD.Burdine
                        Return "Burdine Fit"
                    Case SWCC.SWCC_METHOD.SolverResults_PositiveSuction
                        Return "Solver Results - SWCC Negative"
                    Case SWCC.SWCC_METHOD.SolverResults_NegativeSuction
                        Return "Solver Results - SWCC Positive"
                    Case SWCC.SWCC_METHOD.Fit_NegativeSuction
                        Return "SWCC Positive Fit"
                    Case SWCC.SWCC_METHOD.NONEIC_FEHM
                        Return "Saturated VWC (IC=NONE)"
                    Case SWCC.SWCC_METHOD.Linear
                        Return "Linear Interpolation Fit"
                    Case SWCC.SWCC_METHOD.Cubic_Spline
                        Return "Cubic Spline Fit"
                    ' Covers PEF, the AEV_Vertical and AEV_Construction members and any number
                    ' outside the enum.
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public Shared ReadOnly Property GetSWCCMethodFromName(ByVal swccMethod As String, Optional ByVal labDataSource As String = "") As SWCC.SWCC_METHOD
            Get
                ' Inverse of GetSWCCMethodTitle for every title it produces except "Evaporation
                ' Parameters Control", which reaches Case Else. Any unknown text, including an
                ' empty string, yields None, not an exception.
                Select Case swccMethod
                    Case "None"
                        Return SWCC.SWCC_METHOD.None
                    Case "Data"
                        ' labDataSource matters only for "Data"; for example ("Data", "GWC") gives
                        ' LaboratoryDataGWC. Any labDataSource other than "", "GWC" or
                        ' "Saturation" leaves this If without a Return. The getter then ends and
                        ' yields the type's default value, 0, which is None.
                        If labDataSource = "" Then
                            Return SWCC.SWCC_METHOD.LaboratoryData
                        ElseIf labDataSource = "GWC" Then
                            Return SWCC.SWCC_METHOD.LaboratoryDataGWC
                        ElseIf labDataSource = "Saturation" Then
                            Return SWCC.SWCC_METHOD.LaboratoryDataSatruation
                        End If
                    Case "Interpolated Data"
                        Return SWCC.SWCC_METHOD.InterpolatedLaboratoryData
                    Case "Peltatra and Xing Fit"
                        Return SWCC.SWCC_METHOD.PeltatraAndXing
                    Case "Gardner Fit"
                        Return SWCC.SWCC_METHOD.Gardner
                    Case "van Genuchten Fit"
                        Return SWCC.SWCC_METHOD.vanGenuchten
                    Case "van Genuchten and Mualem Fit"
                        Return SWCC.SWCC_METHOD.vanGenuchtenAndMualem
                    Case "Brooks and Corey Fit"
                        Return SWCC.SWCC_METHOD.BrooksAndCorey
                    Case "Gitirana and Peltatra Fit"
                        Return SWCC.SWCC_METHOD.GitiranaAndPeltatra
                    Case "Peltatra 2-Point Fit"
                        Return SWCC.SWCC_METHOD.Peltatra2PointMethod
                    Case "Peltatra Bimodal Fit"
                        Return SWCC.SWCC_METHOD.PeltatraBimodal
                    Case "Constant/Expression"
                        Return SWCC.SWCC_METHOD.ConstantExpression
                    Case "Vu Unsaturated Equation"
                        Return SWCC.SWCC_METHOD.Vu
                    Case "Constant Fit (FEHM)"
                        Return SWCC.SWCC_METHOD.Constant_FEHM
                    Case "Linear Fit (FEHM)"
                        Return SWCC.SWCC_METHOD.Linear_FEHM
                    Case "Linear Minimum Relative Permeability Fit (FEHM)"
                        Return SWCC.SWCC_METHOD.LinearMinRlp_FEHM
                    Case "Corey Fit (FEHM)"
                        Return SWCC.SWCC_METHOD.Corey_FEHM
                    Case "van Genuchten Fit (FEHM)"
                        Return SWCC.SWCC_METHOD.vanGenuchten_FEHM
                    Case "van Genuchten Bimodal Fit (FEHM)"
                        Return SWCC.SWCC_METHOD.vanGenuchtenBimodal_FEHM
                    Case "Burdine Fit"
                        Return SWCC.SWCC_METHOD.Burdine
                    Case "Solver Results - SWCC Negative"
                        Return SWCC.SWCC_METHOD.SolverResults_PositiveSuction
                    Case "Solver Results - SWCC Positive"
                        Return SWCC.SWCC_METHOD.SolverResults_NegativeSuction
                    Case "SWCC Positive Fit"
                        Return SWCC.SWCC_METHOD.Fit_NegativeSuction
                    Case "Saturated VWC (IC=NONE)"
                        Return SWCC.SWCC_METHOD.NONEIC_FEHM
                    Case "Linear Interpolation Fit"
                        Return SWCC.SWCC_METHOD.Linear
                    Case "Cubic Spline Fit"
                        Return SWCC.SWCC_METHOD.Cubic_Spline
                    ' The same None that "None" itself returns, so a caller cannot tell unknown
                    ' text from an explicit "None".
                    Case Else
                        Return SWCC.SWCC_METHOD.None
                End Select
            End Get
        End Property

        Public Shared Sub ResidualVWCPercentWarning(ByVal Theta_s As Double, ByVal tr As Double)
            ' Warns when the residual value exceeds 15 percent of the saturated value. Example:
            ' Theta_s 0.4 with tr 0.08 gives 0.2 and shows the message; tr 0.04 gives 0.1 and
            ' shows nothing. With Theta_s 0, a positive tr gives infinity and warns, while tr 0
            ' gives NaN, which compares False and shows nothing.
            If (tr / Theta_s > 0.15) Then
                ' Modal box with translated text, so the call blocks until the user closes it and
                ' must run where a message box can be shown.
                MessageBox.Show(GlobalSettings.Language.Translate("TR_ItIsSuggestedThatTheValueForTheResidualVWCBeLessThan15OfTheSaturatedVWC", Nothing, Nothing, Nothing, Nothing, Nothing), "SWCC", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Sub

        ''' <summary>
        ''' Reads AEV only from the parameter object that matches the soil's active method, so a
        ''' valid AEV held by another object on the soil does not count. Any method outside these
        ''' six, including Peltatra2PointMethod and PeltatraBimodal, returns False.
        ''' </summary>
        Public Shared Function IsAEVVaild(aSoil As OneSoil) As Boolean
            ' Each branch returns at once, so only the parameter object for the active method is
            ' read. If that object is Nothing, reading it raises a NullReferenceException.
            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing Then
                Return aSoil.SeepSoilFX.IsAEVValid
            ElseIf aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchten Then
                Return aSoil.SeepSoilVG.IsAEVValid
            ElseIf aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchtenAndMualem Then
                Return aSoil.SeepSoilVGM.IsAEVValid
            ElseIf aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Gardner Then
                Return aSoil.SeepSoilG.IsAEVValid
            ElseIf aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.BrooksAndCorey Then
                Return aSoil.SeepSoilBC.IsAEVValid
            ElseIf aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.GitiranaAndPeltatra Then
                Return aSoil.SeepSoilGF.IsAEVValid
            End If

            Return False
        End Function

        ''' <summary>
        ''' Warns about a doubtful AEV for six methods only: Peltatra and Xing, van Genuchten, van
        ''' Genuchten and Mualem, Gardner, Brooks and Corey, and Gitirana and Peltatra. Any other
        ''' active method shows nothing. Both warnings are modal message boxes, so this must run
        ''' where a message box may be shown.
        ''' </summary>
        Public Shared Sub Check_AEVGreaterThanSaturationSuction(ByVal aSoil As OneSoil)
            ' One flag serves both phases. The six blocks in each phase test different values of
            ' swccMethod, which holds only one value, so at most one block can set the flag.
            Dim bCheck As Boolean = False
            ' First phase: flags a cut-off strictly greater than AEV, with both values passing
            ' their checks. Example: cut-off 0.1 with AEV 0.08 warns; AEV 0.1 does not, since
            ' equal values fail the strict test. A NaN AEV fails IsAEVValid, so no warning is
            ' shown.
            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing AndAlso
                aSoil.SeepSoilFX.IsSuction_CutoffValid AndAlso
                aSoil.SeepSoilFX.IsAEVValid AndAlso
                aSoil.SeepSoilFX.Suction_Cutoff > aSoil.SeepSoilFX.AEV Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchten AndAlso
           aSoil.SeepSoilVG.IsSuction_CutoffValid AndAlso
           aSoil.SeepSoilVG.IsAEVValid AndAlso
           aSoil.SeepSoilVG.Suction_Cutoff > aSoil.SeepSoilVG.AEV Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchtenAndMualem AndAlso
                     aSoil.SeepSoilVGM.IsSuction_CutoffValid AndAlso
                     aSoil.SeepSoilVGM.IsAEVValid AndAlso
                     aSoil.SeepSoilVGM.Suction_Cutoff > aSoil.SeepSoilVGM.AEV Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Gardner AndAlso
                     aSoil.SeepSoilG.IsSuction_CutoffValid AndAlso
                     aSoil.SeepSoilG.IsAEVValid AndAlso
                     aSoil.SeepSoilG.Suction_Cutoff > aSoil.SeepSoilG.AEV Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.BrooksAndCorey AndAlso
                     aSoil.SeepSoilBC.IsSuction_CutoffValid AndAlso
                     aSoil.SeepSoilBC.IsAEVValid AndAlso
                     aSoil.SeepSoilBC.Suction_Cutoff > aSoil.SeepSoilBC.AEV Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.GitiranaAndPeltatra AndAlso
                   aSoil.SeepSoilGF.IsSuction_CutoffValid AndAlso
                   aSoil.SeepSoilGF.IsAEVValid AndAlso
                   aSoil.SeepSoilGF.Suction_Cutoff > aSoil.SeepSoilGF.AEV Then bCheck = True

            ' Any one matching block from the first phase is enough to show the first message.
            If bCheck Then
                MessageBox.Show(GlobalSettings.Language.Translate("TR_TheAEVLessThanTheSaturationSuction", Nothing, Nothing, Nothing, Nothing, Nothing), "SWCC", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Ends the call after the first warning, so the flag is still False when the
                ' second phase starts and at most one message appears per call.
                Return
            End If

            'check for AEV now at 0.1
            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.PeltatraAndXing AndAlso
                aSoil.SeepSoilFX.IsSuction_CutoffValid AndAlso
                aSoil.SeepSoilFX.IsAEVValid AndAlso
                Math.Abs(aSoil.SeepSoilFX.AEV - 0.1) < 0.01 Then bCheck = True

            ' Second phase, written out for each of the six methods: it flags an AEV within 0.01
            ' of 0.1, strictly between 0.09 and 0.11. It still requires a valid cut-off, though
            ' the cut-off plays no part in the test. With the default cut-off of 0.1, an AEV of
            ' 0.095 was already caught by the first phase, so this message only appears for AEV
            ' from 0.1 up to, but not including, 0.11.
            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchten AndAlso
           aSoil.SeepSoilVG.IsSuction_CutoffValid AndAlso
           aSoil.SeepSoilVG.IsAEVValid AndAlso
           Math.Abs(aSoil.SeepSoilVG.AEV - 0.1) < 0.01 Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.vanGenuchtenAndMualem AndAlso
                     aSoil.SeepSoilVGM.IsSuction_CutoffValid AndAlso
                     aSoil.SeepSoilVGM.IsAEVValid AndAlso
                     Math.Abs(aSoil.SeepSoilVGM.AEV - 0.1) < 0.01 Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.Gardner AndAlso
                     aSoil.SeepSoilG.IsSuction_CutoffValid AndAlso
                     aSoil.SeepSoilG.IsAEVValid AndAlso
                     Math.Abs(aSoil.SeepSoilG.AEV - 0.1) < 0.01 Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.BrooksAndCorey AndAlso
                     aSoil.SeepSoilBC.IsSuction_CutoffValid AndAlso
                     aSoil.SeepSoilBC.IsAEVValid AndAlso
                     Math.Abs(aSoil.SeepSoilBC.AEV - 0.1) < 0.01 Then bCheck = True

            If aSoil.SoilSettings_SVFlux.swccMethod = SWCC.SWCC_METHOD.GitiranaAndPeltatra AndAlso
                   aSoil.SeepSoilGF.IsSuction_CutoffValid AndAlso
                   aSoil.SeepSoilGF.IsAEVValid AndAlso
                   Math.Abs(aSoil.SeepSoilGF.AEV - 0.1) < 0.01 Then bCheck = True

            ' Shown only when the first phase did not warn, since that phase returns early.
            If bCheck Then
                MessageBox.Show(GlobalSettings.Language.Translate("TR_TheAEVCloseTo0.1", Nothing, Nothing, Nothing, Nothing, Nothing), "SWCC", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Sub


    End Class

End Namespace
