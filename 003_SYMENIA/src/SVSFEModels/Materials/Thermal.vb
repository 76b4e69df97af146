Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Thermal conductivity record of one soil (table SV5_Thermal): test details, the Johansen
    ''' prediction and the modified Peltatra fit (at, nt, mt). SaveOneThermalInDB writes every
    ''' public property to the column of the same name, so the property names are the columns.
    ''' </summary>
    <Serializable()>
    Public Class Thermal
        Implements AcceptsVisitors

        ''' <summary>
        ''' Stored as an integer in Thermal_Fit_Method.
        ''' </summary>
        Public Enum THERMAL_METHOD
            ''' <summary>
            ''' NONE is the starting value of _Thermal_Fit_Method, so a new record has no method
            ''' chosen.
            ''' </summary>
            NONE = 0
            PELTATRA_FIT = 1
            JOHANSEN = 2
        End Enum

        ''' <summary>
        ''' Stored as an integer in Thermal_Data_Source (default 0). The fit code names the
        ''' laboratory data source USER, so USER and EXPERIMENTAL are the same value.
        ''' </summary>
        Public Enum PELTATRA_FIT_SOURCE
            EXPERIMENTAL = 0
            USER_INPUT = 1
            JOHANSEN = 2
            ''' <summary>
            ''' USER is an alias of EXPERIMENTAL: both are 0, so they compare equal, and a value
            ''' read back from the database cannot show which name was used.
            ''' </summary>
            USER = EXPERIMENTAL
        End Enum

        ''' <summary>
        ''' Only the two-argument constructor, the SoilGUID setter and MemberCopy assign this; the
        ''' parameterless constructor leaves it at the type's default.
        ''' </summary>
        Private _SoilGUID As Guid

        Private _Soil_Id As String = ""
        Private _Thermal_Test_Method As String = "Thermal test"
        Private _Thermal_Technician As String = ""
        Private _Thermal_Lab_Notes As String = ""
        ''' <summary>
        ''' Evaluated when the instance is constructed, so a new record carries the current date and
        ''' time of day. A copy made through MemberCopy keeps the source's date instead.
        ''' </summary>
        Private _Thermal_Test_Date As Date = Date.Now
        Private _Thermal_Fit_Method As THERMAL_METHOD = THERMAL_METHOD.NONE
        ''' <summary>
        ''' NaN marks an unmeasured value. Test it with Double.IsNaN, because NaN = NaN is False and
        ''' any arithmetic with it gives NaN.
        ''' </summary>
        Private _Quartz_Content As Double = Double.NaN
        Private _Quartz_test As Boolean = False
        ''' <summary>
        ''' The Johansen fit type reuses the SWCC_METHOD enum rather than THERMAL_METHOD.
        ''' </summary>
        Private _Johansen_Fit_Type As SVFlux.SWCC.SWCC_METHOD = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing
        Private _Johansen_Predicted As Boolean = False
        Private _Johansen_Error As Double = 0
        Private _Soil_State As String = "Natural"
        Private _Soil_Gradation As String = "Fine"
        ''' <summary>
        ''' at, nt and mt start as NaN and Thermal_Fit as False until a fit fills them; nothing in
        ''' this class keeps the flag and the three values consistent.
        ''' </summary>
        Private _at As Double = Double.NaN
        Private _nt As Double = Double.NaN
        Private _mt As Double = Double.NaN
        Private _Thermal_Fit As Boolean = False
        Private _Thermal_Data_Source As PELTATRA_FIT_SOURCE = PELTATRA_FIT_SOURCE.EXPERIMENTAL
        Private _Thermal_Fit_Error As Double = 0

        ''' <summary>
        ''' Leaves every field at its declared default, including an empty soil id.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Sets only the soil identity; all test, prediction and fit fields keep their defaults.
        ''' </summary>
        Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub

        ''' <summary>
        ''' Every field is a value type or an immutable String, so the copy shares no mutable state
        ''' with the source.
        ''' </summary>
        Public Sub New(ByVal s As Thermal)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Takes Object and casts with CType. A non-Thermal argument throws InvalidCastException.
        ''' Nothing casts to Nothing and then fails on the first field read. All 20 fields are
        ''' copied one by one, so a field added to the class must be added here too, or copies will
        ''' silently drop it.
        ''' </summary>
        Public Sub MemberCopy(ByVal obj As Object)
            Dim s As Thermal
            s = CType(obj, Thermal)
            _SoilGUID = s._SoilGUID
            _Soil_Id = s._Soil_Id
            _Thermal_Test_Method = s._Thermal_Test_Method
            _Thermal_Technician = s._Thermal_Technician
            _Thermal_Lab_Notes = s._Thermal_Lab_Notes
            _Thermal_Test_Date = s._Thermal_Test_Date
            _Thermal_Fit_Method = s._Thermal_Fit_Method
            _Quartz_Content = s._Quartz_Content
            _Quartz_test = s._Quartz_test
            _Johansen_Fit_Type = s._Johansen_Fit_Type
            _Johansen_Predicted = s._Johansen_Predicted
            _Johansen_Error = s._Johansen_Error
            _Soil_State = s._Soil_State
            _Soil_Gradation = s._Soil_Gradation
            _at = s._at
            _nt = s._nt
            _mt = s._mt
            _Thermal_Fit = s._Thermal_Fit
            _Thermal_Data_Source = s._Thermal_Data_Source
            _Thermal_Fit_Error = s._Thermal_Fit_Error
        End Sub

        Public Property SoilGUID As Guid
            Get
                Return _SoilGUID
            End Get
            Set(ByVal value As Guid)
                _SoilGUID = value
            End Set
        End Property

        ''' <summary>
        ''' The property is spelled Soil_ID while the field is _Soil_Id; other code that maps
        ''' properties by name sees Soil_ID.
        ''' </summary>
        Public Property Soil_ID As String
            Get
                Return _Soil_Id
            End Get
            Set(ByVal value As String)
                _Soil_Id = value
            End Set
        End Property

        Public Property Thermal_Test_Method As String
            Get
                Return _Thermal_Test_Method
            End Get
            Set(ByVal value As String)
                _Thermal_Test_Method = value
            End Set
        End Property

        Public Property Thermal_Technician As String
            Get
                Return _Thermal_Technician
            End Get
            Set(ByVal value As String)
                _Thermal_Technician = value
            End Set
        End Property

        Public Property Thermal_Lab_Notes As String
            Get
                Return _Thermal_Lab_Notes
            End Get
            Set(ByVal value As String)
                _Thermal_Lab_Notes = value
            End Set
        End Property

        ''' <summary>
        ''' No validation is done here; any Date, including one in the future, is accepted.
        ''' </summary>
        Public Property Thermal_Test_Date As Date
            Get
                Return _Thermal_Test_Date
            End Get
            Set(ByVal value As Date)
                _Thermal_Test_Date = value
            End Set
        End Property

        Public Property Thermal_Fit_Method As THERMAL_METHOD
            Get
                Return _Thermal_Fit_Method
            End Get
            Set(ByVal value As THERMAL_METHOD)
                _Thermal_Fit_Method = value
            End Set
        End Property

        ''' <summary>
        ''' The setter accepts any value, including NaN or a negative number, without checks.
        ''' </summary>
        Public Property Quartz_Content As Double
            Get
                Return _Quartz_Content
            End Get
            Set(ByVal value As Double)
                _Quartz_Content = value
            End Set
        End Property

        Public Property Quartz_test As Boolean
            Get
                Return _Quartz_test
            End Get
            Set(ByVal value As Boolean)
                _Quartz_test = value
            End Set
        End Property

        Public Property Johansen_Fit_Type As SVFlux.SWCC.SWCC_METHOD
            Get
                Return _Johansen_Fit_Type
            End Get
            Set(ByVal value As SVFlux.SWCC.SWCC_METHOD)
                _Johansen_Fit_Type = value
            End Set
        End Property

        Public Property Johansen_Predicted As Boolean
            Get
                Return _Johansen_Predicted
            End Get
            Set(ByVal value As Boolean)
                _Johansen_Predicted = value
            End Set
        End Property

        Public Property Johansen_Error As Double
            Get
                Return _Johansen_Error
            End Get
            Set(ByVal value As Double)
                _Johansen_Error = value
            End Set
        End Property

        Public Property Soil_State As String
            Get
                Return _Soil_State
            End Get
            Set(ByVal value As String)
                _Soil_State = value
            End Set
        End Property

        Public Property Soil_Gradation As String
            Get
                Return _Soil_Gradation
            End Get
            Set(ByVal value As String)
                _Soil_Gradation = value
            End Set
        End Property

        ''' <summary>
        ''' Like nt and mt, the setter stores the value unchecked, and a NaN written here stays NaN
        ''' until replaced.
        ''' </summary>
        Public Property at As Double
            Get
                Return _at
            End Get
            Set(ByVal value As Double)
                _at = value
            End Set
        End Property

        Public Property nt As Double
            Get
                Return _nt
            End Get
            Set(ByVal value As Double)
                _nt = value
            End Set
        End Property

        Public Property mt As Double
            Get
                Return _mt
            End Get
            Set(ByVal value As Double)
                _mt = value
            End Set
        End Property

        Public Property Thermal_Fit As Boolean
            Get
                Return _Thermal_Fit
            End Get
            Set(ByVal value As Boolean)
                _Thermal_Fit = value
            End Set
        End Property

        ''' <summary>
        ''' Setting USER stores EXPERIMENTAL, since both names are the value 0.
        ''' </summary>
        Public Property Thermal_Data_Source As PELTATRA_FIT_SOURCE
            Get
                Return _Thermal_Data_Source
            End Get
            Set(ByVal value As PELTATRA_FIT_SOURCE)
                _Thermal_Data_Source = value
            End Set
        End Property

        Public Property Thermal_Fit_Error As Double
            Get
                Return _Thermal_Fit_Error
            End Get
            Set(ByVal value As Double)
                _Thermal_Fit_Error = value
            End Set
        End Property

        ''' <summary>
        ''' Passes Me so the visitor receives this record typed as Thermal.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class
End Namespace
