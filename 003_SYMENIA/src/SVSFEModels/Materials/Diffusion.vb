' Holds one soil's diffusion test record and the parameters of its fitted drying and wetting
' curves as a serializable, mutable data object. It can be built empty, keyed by a soil GUID and
' ID, or as a copy of another instance through MemberCopy. Every property is a plain get/set over
' a private field with no validation, so any value, including Double.MinValue, NaN or an empty
' string, is stored as given. Most Double fields start at Double.MinValue, while Cf, Ds and
' Diffusion_Wetting_Fit_Error start at 0.0. Accept passes the instance to a Visitor so that code
' outside the class can act on it.
Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Diffusion material model.
    ''' </summary>
    <Serializable()>
    Public Class Diffusion
        Implements AcceptsVisitors

        ''' <summary>
        ''' Every field keeps its initializer: strings empty, flags False, the test date set to the
        ''' moment of construction and the enum fields at their defaults.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Writes only the two identity fields. Every other member keeps the same defaults as the
        ''' parameterless constructor.
        ''' </summary>
        Public Sub New(sGUID As Guid, sID As String)
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub
        ''' <summary>
        ''' Field initializers run first, and then MemberCopy overwrites every copied member. If s
        ''' is Nothing, the first property read in MemberCopy throws a NullReferenceException.
        ''' </summary>
        Public Sub New(s As Diffusion)
            Me.MemberCopy(s)
        End Sub

        ''' <summary>
        ''' The explicit values fix the integer behind each member, so reordering the members does
        ''' not change the numbers that are stored or compared.
        ''' </summary>
        Public Enum FITTING_TYPE
            DRYING = 0
            WETTING = 1
        End Enum
        ''' <summary>
        ''' EXPERMENTAL is 0, which is the enum's zero value and also the initial value of
        ''' Diffusion_Drying_Source.
        ''' </summary>
        Public Enum DRYING_SOURCE
            EXPERMENTAL = 0
            USER_INPUT = 1
            LIM_AND_BARBOUR_PTF = 2
        End Enum

        ''' <summary>
        ''' CType throws an InvalidCastException for an object of another type, and a Nothing
        ''' argument fails on the first property read. Every copied member is a value type or an
        ''' immutable String, so the copy shares no mutable state with the source. A property added
        ''' to the class is not copied unless a line is added here; without it, the copy keeps that
        ''' property's default.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim inc As Diffusion = CType(obj, Diffusion)
            Me.SoilGUID = inc.SoilGUID
            Me.Soil_ID = inc.Soil_ID

            ' The setters only assign, so the order of these copies has no effect on the result.
            Me.Diffusion_Test_Method = inc.Diffusion_Test_Method
            Me.Diffusion_Technician = inc.Diffusion_Technician
            Me.Diffusion_Lab_Notes = inc.Diffusion_Lab_Notes
            Me.Diffusion_Test_Date = inc.Diffusion_Test_Date
            Me.Diffusion_Specimen_ID = inc.Diffusion_Specimen_ID

            Me.Diffusion_Fit_Type = inc.Diffusion_Fit_Type
            Me.Diffusion_Parameter = inc.Diffusion_Parameter
            Me.Cf = inc.Cf
            Me.Ds = inc.Ds


            Me.Diffusion_Test = inc.Diffusion_Test
            Me.Diffusion_Predicted = inc.Diffusion_Predicted
            Me.Diffusion_Error = inc.Diffusion_Error

            Me.add = inc.add
            Me.ndd = inc.ndd
            Me.mdd = inc.mdd

            Me.Diffusion_Drying_Fit = inc.Diffusion_Drying_Fit
            Me.Diffusion_Drying_Source = inc.Diffusion_Drying_Source
            Me.Diffusion_Drying_Fit_Error = inc.Diffusion_Drying_Fit_Error

            Me.adw = inc.adw
            Me.ndw = inc.ndw
            Me.mdw = inc.mdw

            Me.Diffusion_Wetting_Fit = inc.Diffusion_Wetting_Fit
            Me.Diffusion_Wetting_Fit_Error = inc.Diffusion_Wetting_Fit_Error

        End Sub
        Private _SoilGUID As Guid
        ''' <summary>
        ''' Unique identifier. 
        ''' </summary>
        Public Property SoilGUID As Guid
            Set(ByVal value As Guid)
                _SoilGUID = value
            End Set
            Get
                Return _SoilGUID
            End Get
        End Property

        Private _Soil_Id As String = ""
        Public Property Soil_ID() As String
            Set(ByVal value As String)
                _Soil_Id = value
            End Set
            Get
                Return _Soil_Id
            End Get
        End Property
        Private _Diffusion_Test_Method As String = ""
        Public Property Diffusion_Test_Method() As String
            Set(ByVal value As String)
                _Diffusion_Test_Method = value
            End Set
            Get
                Return _Diffusion_Test_Method
            End Get
        End Property
        Private _Diffusion_Technician As String = ""
        Public Property Diffusion_Technician() As String
            Set(ByVal value As String)
                _Diffusion_Technician = value
            End Set
            Get
                Return _Diffusion_Technician
            End Get
        End Property
        Private _Diffusion_Lab_Notes As String = ""
        Public Property Diffusion_Lab_Notes() As String
            Set(ByVal value As String)
                _Diffusion_Lab_Notes = value
            End Set
            Get
                Return _Diffusion_Lab_Notes
            End Get
        End Property
        Private _Diffusion_Specimen_ID As String = ""
        Public Property Diffusion_Specimen_ID() As String
            Set(ByVal value As String)
                _Diffusion_Specimen_ID = value
            End Set
            Get
                Return _Diffusion_Specimen_ID
            End Get
        End Property
        ''' <summary>
        ''' The fit type uses the SWCC_METHOD enum from SVFlux.SWCC, not this class's FITTING_TYPE,
        ''' and starts at None.
        ''' </summary>
        Private _Diffusion_Fit_Type As SVFlux.SWCC.SWCC_METHOD = SVFlux.SWCC.SWCC_METHOD.None
        Public Property Diffusion_Fit_Type() As SVFlux.SWCC.SWCC_METHOD
            Set(ByVal value As SVFlux.SWCC.SWCC_METHOD)
                _Diffusion_Fit_Type = value
            End Set
            Get
                Return _Diffusion_Fit_Type
            End Get
        End Property
        ''' <summary>
        ''' A new instance takes the local clock time when it is created. A copy or a deserialized
        ''' instance keeps the source's date instead.
        ''' </summary>
        Private _Diffusion_Test_Date As Date = Date.Now
        Public Property Diffusion_Test_Date() As Date
            Set(ByVal value As Date)
                _Diffusion_Test_Date = value
            End Set
            Get
                Return _Diffusion_Test_Date
            End Get
        End Property
        ''' <summary>
        ''' Double.MinValue is the initial value here and for Diffusion_Error, add, ndd, mdd, adw,
        ''' ndw, mdw and Diffusion_Drying_Fit_Error. A comparison against Double.MinValue therefore
        ''' tells whether one of these fields has been assigned since construction.
        ''' </summary>
        Private _Diffusion_Parameter As Double = Double.MinValue
        Public Property Diffusion_Parameter() As Double
            Set(ByVal value As Double)
                _Diffusion_Parameter = value
            End Set
            Get
                Return _Diffusion_Parameter
            End Get
        End Property
        ''' <summary>
        ''' Cf and Ds start at 0.0, not Double.MinValue. For these two fields, a freshly built
        ''' object cannot be told apart from one that was explicitly set to zero.
        ''' </summary>
        Private _Cf As Double = 0.0R
        Public Property Cf() As Double
            Set(ByVal value As Double)
                _Cf = value
            End Set
            Get
                Return _Cf
            End Get
        End Property
        Private _Ds As Double = 0.0R
        Public Property Ds() As Double
            Set(ByVal value As Double)
                _Ds = value
            End Set
            Get
                Return _Ds
            End Get
        End Property

        'Summary Description 
        Private _Diffusion_Test As Boolean = False
        ''' <summary>
        ''' This flag is independent of Diffusion_Predicted, so both flags can be True, or both
        ''' False, at the same time.
        ''' </summary>
        Public Property Diffusion_Test() As Boolean
            Set(ByVal value As Boolean)
                _Diffusion_Test = value
            End Set
            Get
                Return _Diffusion_Test
            End Get
        End Property
        Private _Diffusion_Predicted As Boolean = False
        Public Property Diffusion_Predicted() As Boolean
            Set(ByVal value As Boolean)
                _Diffusion_Predicted = value
            End Set
            Get
                Return _Diffusion_Predicted
            End Get
        End Property
        Private _Diffusion_Error As Double = Double.MinValue
        Public Property Diffusion_Error() As Double
            Set(ByVal value As Double)
                _Diffusion_Error = value
            End Set
            Get
                Return _Diffusion_Error
            End Get
        End Property


        Private _add As Double = Double.MinValue
        Public Property add() As Double
            Set(ByVal value As Double)
                _add = value
            End Set
            Get
                Return _add
            End Get
        End Property
        Private _ndd As Double = Double.MinValue
        Public Property ndd() As Double
            Set(ByVal value As Double)
                _ndd = value
            End Set
            Get
                Return _ndd
            End Get
        End Property
        Private _mdd As Double = Double.MinValue
        Public Property mdd() As Double
            Set(ByVal value As Double)
                _mdd = value
            End Set
            Get
                Return _mdd
            End Get
        End Property

        ''' <summary>
        ''' This flag, the source and the fit error are stored separately. Setting one does not
        ''' change the others.
        ''' </summary>
        Private _Diffusion_Drying_Fit As Boolean = False
        Public Property Diffusion_Drying_Fit() As Boolean
            Set(ByVal value As Boolean)
                _Diffusion_Drying_Fit = value
            End Set
            Get
                Return _Diffusion_Drying_Fit
            End Get
        End Property

        ''' <summary>
        ''' Holds one of the three DRYING_SOURCE values. Because there is no validation, an
        ''' out-of-range integer cast to the enum is also accepted.
        ''' </summary>
        Private _Diffusion_Drying_Source As DRYING_SOURCE = DRYING_SOURCE.EXPERMENTAL
        Public Property Diffusion_Drying_Source() As DRYING_SOURCE
            Set(ByVal value As DRYING_SOURCE)
                _Diffusion_Drying_Source = value
            End Set
            Get
                Return _Diffusion_Drying_Source
            End Get
        End Property

        Private _Diffusion_Drying_Fit_Error As Double = Double.MinValue
        Public Property Diffusion_Drying_Fit_Error() As Double
            Set(ByVal value As Double)
                _Diffusion_Drying_Fit_Error = value
            End Set
            Get
                Return _Diffusion_Drying_Fit_Error
            End Get
        End Property

        Private _adw As Double = Double.MinValue
        Public Property adw() As Double
            Set(ByVal value As Double)
                _adw = value
            End Set
            Get
                Return _adw
            End Get
        End Property
        Private _ndw As Double = Double.MinValue
        Public Property ndw() As Double
            Set(ByVal value As Double)
                _ndw = value
            End Set
            Get
                Return _ndw
            End Get
        End Property
        Private _mdw As Double = Double.MinValue
        Public Property mdw() As Double
            Set(ByVal value As Double)
                _mdw = value
            End Set
            Get
                Return _mdw
            End Get
        End Property

        Private _Diffusion_Wetting_Fit As Boolean = False
        Public Property Diffusion_Wetting_Fit() As Boolean
            Set(ByVal value As Boolean)
                _Diffusion_Wetting_Fit = value
            End Set
            Get
                Return _Diffusion_Wetting_Fit
            End Get
        End Property

        ''' <summary>
        ''' Starts at 0.0, unlike Diffusion_Drying_Fit_Error, which starts at Double.MinValue. A
        ''' Double.MinValue check therefore cannot detect an unassigned wetting error.
        ''' </summary>
        Private _Diffusion_Wetting_Fit_Error As Double = 0.0R
        Public Property Diffusion_Wetting_Fit_Error() As Double
            Set(ByVal value As Double)
                _Diffusion_Wetting_Fit_Error = value
            End Set
            Get
                Return _Diffusion_Wetting_Fit_Error
            End Get
        End Property
        ''' <summary>
        ''' Me is typed as Diffusion here, so the Visit overload for this type is chosen at compile
        ''' time, and the visitor receives this instance itself rather than a copy.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class
End Namespace
