' Models the unfrozen water content settings of one soil: test details, a chosen fit method and a
' parameter, plus three sub-objects holding a Black PTF estimate, a cooling-curve fit and a
' warming-curve fit. Copies are deep, because each MemberCopy rebuilds the sub-objects through
' their copy constructors, so a copy shares no mutable parts with its source. Each sub-object
' reads its own DataRow in LoadFromDB and writes itself through SQLprovider and DBController in
' SaveInDB, keyed by a GUID the caller passes in. The Double setters in all four classes follow
' one rule: NaN or negative infinity is replaced with Double.MinValue. Each class implements
' AcceptsVisitors so that a Visitor is dispatched to the concrete type.
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials
    ''' <summary>
    ''' <para>Holds a set of techniques that are used to find a simulation for 
    ''' unfrozen water content.</para> 
    ''' </summary>
    <Serializable()> Public Class UnfrozenWaterContent
        Implements AcceptsVisitors
        ''' <summary>
        ''' Records where a curve's data came from; cooling and warming fits default to
        ''' EXPERIMENTAL. The members take the default numbering 0 to 3, which LoadFromDB reads back
        ''' from integer columns, so reordering or inserting members changes the meaning of rows
        ''' already stored.
        ''' </summary>
        <Serializable()> Public Enum UNFROZEN_SOURCE
            EXPERIMENTAL
            USER_INPUT
            BLACK_COOLING_PTF
            BLACK_WARMING_PTF
        End Enum

#Region "private member data"
        Private _SoilGUID As Guid
        Private _Soil_Id As String = ""
        Private _Unfrozen_Test_Method As String = ""
        Private _Unfrozen_Technician As String = ""
        Private _Unfrozen_Lab_Notes As String = ""
        ''' <summary>
        ''' Evaluated when the object is constructed, so a new instance is stamped with its creation
        ''' time; copies keep the source's date instead.
        ''' </summary>
        Private _Unfrozen_Test_Date As Date = DateTime.Now
        Private _Unfrozen_Fit_Method As SVHeat.SFCC_METHOD = SVHeat.SFCC_METHOD.None
        ''' <summary>
        ''' Starts at 1.0 rather than NaN, unlike the Double fields of the sub-objects.
        ''' </summary>
        Private _Unfrozen_Parameter As Double = 1.0
        ''' <summary>
        ''' Each instance creates its own sub-objects, so they are not Nothing after construction
        ''' unless a property setter later assigns Nothing.
        ''' </summary>
        Private _Unfrozen_Black_PTF As UnfrozenWaterBlack = New UnfrozenWaterBlack
        Private _Unfrozen_Cooling_Fit As UnfrozenWaterCoolingFit = New UnfrozenWaterCoolingFit
        Private _Unfrozen_Warming_Fit As UnfrozenWaterWarmingFit = New UnfrozenWaterWarmingFit
#End Region

#Region "public member functions "
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Sets only the soil key and identifier; every other field keeps its initializer value.
        ''' </summary>
        Public Sub New(sGUID As Guid, sID As String)
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub
        ''' <summary>
        ''' Field initializers run first, then MemberCopy overwrites every field, including
        ''' replacing the freshly created sub-objects.
        ''' </summary>
        Public Sub New(s As UnfrozenWaterContent)
            MemberCopy(s)
        End Sub
        ''' <summary>
        ''' Accepts Object but assigns it to an UnfrozenWaterContent, so passing another type fails
        ''' with an InvalidCastException, and passing Nothing fails with a NullReferenceException at
        ''' the first field read.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim src As UnfrozenWaterContent = obj
            _SoilGUID = src._SoilGUID
            _Soil_Id = src._Soil_Id
            _Unfrozen_Test_Method = src._Unfrozen_Test_Method
            _Unfrozen_Lab_Notes = src._Unfrozen_Lab_Notes
            _Unfrozen_Technician = src._Unfrozen_Technician
            _Unfrozen_Test_Date = src._Unfrozen_Test_Date
            _Unfrozen_Fit_Method = src._Unfrozen_Fit_Method
            _Unfrozen_Parameter = src._Unfrozen_Parameter
            ' The sub-objects are cloned rather than shared, so later edits to this object's fits
            ' leave the source untouched; the fields above are values or immutable strings and
            ' need no cloning.
            _Unfrozen_Black_PTF = New UnfrozenWaterBlack(src._Unfrozen_Black_PTF)
            _Unfrozen_Cooling_Fit = New UnfrozenWaterCoolingFit(src._Unfrozen_Cooling_Fit)
            _Unfrozen_Warming_Fit = New UnfrozenWaterWarmingFit(src._Unfrozen_Warming_Fit)
        End Sub
#End Region

#Region "Public Properties"

        Public Property SoilGUID As Guid
            Get
                Return _SoilGUID
            End Get
            Set(value As Guid)
                _SoilGUID = value
            End Set
        End Property
        Public Property Soil_ID As String
            Get
                Return _Soil_Id
            End Get
            Set(value As String)
                _Soil_Id = value
            End Set
        End Property
        Public Property Unfrozen_Test_Method As String
            Get
                Return _Unfrozen_Test_Method
            End Get
            Set(value As String)
                _Unfrozen_Test_Method = value
            End Set
        End Property

        Public Property Unfrozen_Technician As String
            Get
                Return _Unfrozen_Technician
            End Get
            Set(value As String)
                _Unfrozen_Technician = value
            End Set
        End Property

        Public Property Unfrozen_Lab_Notes As String
            Get
                Return _Unfrozen_Lab_Notes
            End Get
            Set(value As String)
                _Unfrozen_Lab_Notes = value
            End Set
        End Property

        Public Property Unfrozen_Test_Date As Date
            Get
                Return _Unfrozen_Test_Date
            End Get
            Set(value As Date)
                _Unfrozen_Test_Date = value
            End Set
        End Property

        Public Property Unfrozen_Fit_Method As SVHeat.SFCC_METHOD
            Get
                Return _Unfrozen_Fit_Method
            End Get
            Set(value As SVHeat.SFCC_METHOD)
                _Unfrozen_Fit_Method = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores the given reference as is, so unlike MemberCopy it shares the object
        ''' with the caller; the cooling and warming fit properties behave the same way.
        ''' </summary>
        Public Property Unfrozen_Black_PTF As UnfrozenWaterBlack
            Get
                Return _Unfrozen_Black_PTF
            End Get
            Set(value As UnfrozenWaterBlack)
                _Unfrozen_Black_PTF = value
            End Set
        End Property

        Public Property Unfrozen_Cooling_Fit As UnfrozenWaterCoolingFit
            Get
                Return _Unfrozen_Cooling_Fit
            End Get
            Set(value As UnfrozenWaterCoolingFit)
                _Unfrozen_Cooling_Fit = value
            End Set
        End Property

        Public Property Unfrozen_Warming_Fit As UnfrozenWaterWarmingFit
            Get
                Return _Unfrozen_Warming_Fit
            End Get
            Set(value As UnfrozenWaterWarmingFit)
                _Unfrozen_Warming_Fit = value
            End Set
        End Property

        ''' <summary>
        ''' Worked example: assigning Double.NaN stores Double.MinValue (about -1.7977E+308), while
        ''' assigning -5.0 or Double.PositiveInfinity stores the value unchanged.
        ''' </summary>
        Public Property Unfrozen_Parameter As Double
            Get
                Return _Unfrozen_Parameter
            End Get
            Set(value As Double)
                _Unfrozen_Parameter = value
                ' The raw value is written first and overwritten only when invalid, so after this
                ' setter runs the field never holds NaN or negative infinity.
                If (Not IsDoubleValueValid(value)) Then
                    _Unfrozen_Parameter = Double.MinValue
                End If
            End Set
        End Property

        ''' <summary>
        ''' Double.MinValue is the most negative finite double, so d &lt; Double.MinValue is true
        ''' only for negative infinity. The function therefore rejects NaN and negative infinity and
        ''' accepts every finite value and positive infinity; each class below repeats the same
        ''' check.
        ''' </summary>
        Public Function IsDoubleValueValid(d As Double) As Boolean
            Return Not Double.IsNaN(d) AndAlso Not d < Double.MinValue
        End Function

        ''' <summary>
        ''' Double dispatch: passing Me lets the visitor choose its overload for this concrete type.
        ''' </summary>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Black PTF settings for one soil: which SWCC method is used, whether the cooling and warming
    ''' curves were estimated, and the error of each estimate.
    ''' </summary>
    <Serializable()> Public Class UnfrozenWaterBlack
        Implements AcceptsVisitors

#Region "private member data"
        ''' <summary>
        ''' Defaults to None; it is stored and saved as given, with no check against the cooling or
        ''' warming flags.
        ''' </summary>
        Private _Unfrozen_Fit_Type As SVFlux.SWCC.SWCC_METHOD = SVFlux.SWCC.SWCC_METHOD.None
        Private _Unfrozen_Estimated_Cooling As Boolean = False
        Private _Unfrozen_Estimated_Warming As Boolean = False
        ''' <summary>
        ''' The error fields start as NaN, and only assignment through the properties turns an
        ''' invalid value into Double.MinValue, so a fresh object reports NaN until the value is
        ''' set.
        ''' </summary>
        Private _Unfrozen_Estimated_Cooling_Error As Double = Double.NaN
        Private _Unfrozen_Estimated_Warming_Error As Double = Double.NaN
#End Region

#Region "Public member data"
        Public Sub New()
        End Sub
        Public Sub New(s As UnfrozenWaterBlack)
            MemberCopy(s)
        End Sub
        ''' <summary>
        ''' Reads some values through properties and others through fields; both give the same
        ''' stored values because the getters are plain. A wrong type or Nothing throws, as in the
        ''' parent's MemberCopy.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim src As UnfrozenWaterBlack = obj
            _Unfrozen_Fit_Type = src.Unfrozen_Fit_Type
            _Unfrozen_Estimated_Cooling = src.Unfrozen_Estimated_Cooling
            _Unfrozen_Estimated_Warming = src.Unfrozen_Estimated_Warming
            _Unfrozen_Estimated_Cooling_Error = src._Unfrozen_Estimated_Cooling_Error
            _Unfrozen_Estimated_Warming_Error = src._Unfrozen_Estimated_Warming_Error
        End Sub

        ''' <summary>
        ''' A Nothing row leaves the object unchanged. Columns are looked up by name, so a missing
        ''' column makes Item throw, and any fields assigned before that point keep their new
        ''' values.
        ''' </summary>
        Public Sub LoadFromDB(ByVal oneRow As DataRow)
            If oneRow IsNot Nothing Then
                ' The integer from the row is converted implicitly to the enum, so an integer that
                ' matches no member is still stored.
                _Unfrozen_Fit_Type = DBController.convertDBInteger(oneRow.Item("Unfrozen_Fit_Type"))

                ' Fields are assigned directly, bypassing the setters, so the Double.MinValue
                ' substitution is not applied to loaded values.
                _Unfrozen_Estimated_Cooling = DBController.convertDBBoolean(oneRow.Item("Unfrozen_Estimated_Cooling"))
                _Unfrozen_Estimated_Cooling_Error = DBController.convertDBDouble(oneRow.Item("Unfrozen_Estimated_Cooling_Error"))

                _Unfrozen_Estimated_Warming = DBController.convertDBBoolean(oneRow.Item("Unfrozen_Estimated_Warming"))
                _Unfrozen_Estimated_Warming_Error = DBController.convertDBDouble(oneRow.Item("Unfrozen_Estimated_Warming_Error"))
            End If
        End Sub

        ''' <summary>
        ''' Writes the current values for the soil identified by sGUID, which the caller supplies
        ''' because this object does not hold it. Returns the DBModify result, or False when no
        ''' query text is produced or when anything throws, since the exception is caught and
        ''' discarded.
        ''' </summary>
        Public Function SaveInDB(sGUID As Guid) As Boolean
            Try
                Dim query As String = SQLprovider.UpdateBlackPTF(sGUID, Unfrozen_Fit_Type, Unfrozen_Estimated_Cooling, Unfrozen_Estimated_Cooling_Error,
                                                            Unfrozen_Estimated_Warming, Unfrozen_Estimated_Warming_Error, False)
                If query <> "" Then
                    Return DBController.Instance.DBModify(query)
                End If
                Return False
            Catch ex As Exception

            End Try
            ' Reached only after a caught exception, because both paths inside the Try return.
            Return False
        End Function

        Public Function IsDoubleValueValid(d As Double) As Boolean
            Return Not Double.IsNaN(d) AndAlso Not d < Double.MinValue
        End Function
#End Region

#Region "Public Properties"
        Public Property Unfrozen_Fit_Type As SVFlux.SWCC.SWCC_METHOD
            Get
                Return _Unfrozen_Fit_Type
            End Get
            Set(value As SVFlux.SWCC.SWCC_METHOD)
                _Unfrozen_Fit_Type = value
            End Set
        End Property

        Public Property Unfrozen_Estimated_Cooling As Boolean
            Get
                Return _Unfrozen_Estimated_Cooling
            End Get
            Set(value As Boolean)
                _Unfrozen_Estimated_Cooling = value
            End Set
        End Property

        Public Property Unfrozen_Estimated_Warming As Boolean
            Get
                Return _Unfrozen_Estimated_Warming
            End Get
            Set(value As Boolean)
                _Unfrozen_Estimated_Warming = value
            End Set
        End Property

        ''' <summary>
        ''' Worked example: Double.NegativeInfinity is less than Double.MinValue, so it fails the
        ''' check and the field becomes Double.MinValue.
        ''' </summary>
        Public Property Unfrozen_Estimated_Cooling_Error As Double
            Get
                Return _Unfrozen_Estimated_Cooling_Error
            End Get
            Set(value As Double)
                _Unfrozen_Estimated_Cooling_Error = value
                If (Not IsDoubleValueValid(value)) Then
                    _Unfrozen_Estimated_Cooling_Error = Double.MinValue
                End If
            End Set
        End Property
        Public Property Unfrozen_Estimated_Warming_Error As Double
            Get
                Return _Unfrozen_Estimated_Warming_Error
            End Get
            Set(value As Double)
                _Unfrozen_Estimated_Warming_Error = value
                If (Not IsDoubleValueValid(value)) Then
                    _Unfrozen_Estimated_Warming_Error = Double.MinValue
                End If
            End Set
        End Property

        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Holds the cooling-curve fit: parameters afc, nfc and mfc, where the data came from, whether
    ''' the fit was done and its error. It is loaded, saved and copied the same way as the Black PTF
    ''' settings.
    ''' </summary>
    <Serializable()> Public Class UnfrozenWaterCoolingFit
        Implements AcceptsVisitors

#Region "private member data"
        Private _Cooling_Data_Source As UnfrozenWaterContent.UNFROZEN_SOURCE = UnfrozenWaterContent.UNFROZEN_SOURCE.EXPERIMENTAL
        ''' <summary>
        ''' All three parameters start as NaN and keep that value until set through a property or
        ''' loaded from a row.
        ''' </summary>
        Private _afc As Double = Double.NaN
        Private _nfc As Double = Double.NaN
        Private _mfc As Double = Double.NaN
        Private _Cooling_Fit As Boolean = False
        Private _Cooling_Fit_Error As Double = Double.NaN

#End Region

#Region "Public member data"
        Public Sub New()
        End Sub
        Public Sub New(s As UnfrozenWaterCoolingFit)
            MemberCopy(s)
        End Sub
        ''' <summary>
        ''' nfc is read from the field and the others through properties, which give identical
        ''' values. A source of the wrong type or Nothing makes this throw.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim src As UnfrozenWaterCoolingFit = obj
            _Cooling_Data_Source = src.Cooling_Data_Source
            _afc = src.afc
            _nfc = src._nfc
            _mfc = src.mfc
            _Cooling_Fit = src.Cooling_Fit
            _Cooling_Fit_Error = src._Cooling_Fit_Error
        End Sub
        Public Sub LoadFromDB(ByVal oneRow As DataRow)
            If oneRow IsNot Nothing Then
                ' Unlike the other columns here, the data source is assigned through its property;
                ' that setter does no check, so the effect is the same as a field assignment. The
                ' integer is converted implicitly to UNFROZEN_SOURCE.
                Me.Cooling_Data_Source = DBController.convertDBInteger(oneRow.Item("Cooling_Data_Source"))
                _afc = DBController.convertDBDouble(oneRow.Item("afc"))
                _nfc = DBController.convertDBDouble(oneRow.Item("nfc"))
                _mfc = DBController.convertDBDouble(oneRow.Item("mfc"))
                _Cooling_Fit = DBController.convertDBBoolean(oneRow.Item("Cooling_Fit"))
                _Cooling_Fit_Error = DBController.convertDBDouble(oneRow.Item("Cooling_Fit_Error"))
            End If
        End Sub

        ''' <summary>
        ''' Follows the same contract as the Black PTF save: False for an empty query or any caught
        ''' exception, otherwise the DBModify result.
        ''' </summary>
        Public Function SaveInDB(sGUID As Guid) As Boolean
            Try
                Dim query As String = SQLprovider.UpdateCoolingFit(sGUID, Cooling_Data_Source, afc, nfc, mfc, Cooling_Fit, Cooling_Fit_Error, False)
                If query <> "" Then
                    Return DBController.Instance.DBModify(query)
                End If
                Return False
            Catch ex As Exception

            End Try
            Return False
        End Function
        Public Function IsDoubleValueValid(d As Double) As Boolean
            Return Not Double.IsNaN(d) AndAlso Not d < Double.MinValue
        End Function
#End Region

#Region "Public Properties"
        Public Property Cooling_Data_Source As UnfrozenWaterContent.UNFROZEN_SOURCE
            Get
                Return _Cooling_Data_Source
            End Get
            Set(value As UnfrozenWaterContent.UNFROZEN_SOURCE)
                _Cooling_Data_Source = value
            End Set
        End Property

        ''' <summary>
        ''' Setting afc, nfc, mfc or Cooling_Fit_Error to NaN stores Double.MinValue; values loaded
        ''' from the database skip this step.
        ''' </summary>
        Public Property afc As Double
            Get
                Return _afc
            End Get
            Set(value As Double)
                _afc = value
                If (Not IsDoubleValueValid(value)) Then
                    _afc = Double.MinValue
                End If
            End Set
        End Property

        Public Property nfc As Double
            Get
                Return _nfc
            End Get
            Set(value As Double)
                _nfc = value
                If (Not IsDoubleValueValid(value)) Then
                    _nfc = Double.MinValue
                End If
            End Set
        End Property
        Public Property mfc As Double
            Get
                Return _mfc
            End Get
            Set(value As Double)
                _mfc = value
                If (Not IsDoubleValueValid(value)) Then
                    _mfc = Double.MinValue
                End If
            End Set
        End Property

        Public Property Cooling_Fit_Error As Double
            Get
                Return _Cooling_Fit_Error
            End Get
            Set(value As Double)
                _Cooling_Fit_Error = value
                If (Not IsDoubleValueValid(value)) Then
                    _Cooling_Fit_Error = Double.MinValue
                End If
            End Set
        End Property

        ''' <summary>
        ''' Stored on its own; nothing here ties Cooling_Fit to whether afc, nfc and mfc hold valid
        ''' numbers.
        ''' </summary>
        Public Property Cooling_Fit As Boolean
            Get
                Return _Cooling_Fit
            End Get
            Set(value As Boolean)
                _Cooling_Fit = value
            End Set
        End Property
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
#End Region
    End Class

    ''' <summary>
    ''' Warming-curve counterpart of the cooling fit, with parameters afw, nfw and mfw; each member
    ''' mirrors its cooling counterpart.
    ''' </summary>
    <Serializable()> Public Class UnfrozenWaterWarmingFit
        Implements AcceptsVisitors

#Region "private member data"
        ''' <summary>
        ''' Defaults to EXPERIMENTAL, matching the cooling fit.
        ''' </summary>
        Private _Warming_Data_Source As UnfrozenWaterContent.UNFROZEN_SOURCE = UnfrozenWaterContent.UNFROZEN_SOURCE.EXPERIMENTAL
        Private _afw As Double = Double.NaN
        Private _nfw As Double = Double.NaN
        Private _mfw As Double = Double.NaN
        Private _Warming_Fit As Boolean = False
        Private _Warming_Fit_Error As Double = Double.NaN

#End Region

#Region "Public member data"
        Public Sub New()
        End Sub
        Public Sub New(s As UnfrozenWaterWarmingFit)
            MemberCopy(s)
        End Sub
        Public Sub MemberCopy(obj As Object)
            Dim src As UnfrozenWaterWarmingFit = obj
            _Warming_Data_Source = src.Warming_Data_Source
            _afw = src.afw
            _nfw = src._nfw
            _mfw = src.mfw
            _Warming_Fit = src.Warming_Fit
            _Warming_Fit_Error = src._Warming_Fit_Error
        End Sub
        ''' <summary>
        ''' A Nothing row leaves every field unchanged, and loaded doubles bypass the property
        ''' setters.
        ''' </summary>
        Public Sub LoadFromDB(ByVal oneRow As DataRow)
            If oneRow IsNot Nothing Then
                ' Here the data source is written to the field directly, while the cooling fit
                ' assigns it through the property; because that setter is plain, both give the
                ' same result.
                _Warming_Data_Source = DBController.convertDBInteger(oneRow.Item("Warming_Data_Source"))
                _afw = DBController.convertDBDouble(oneRow.Item("afw"))
                _nfw = DBController.convertDBDouble(oneRow.Item("nfw"))
                _mfw = DBController.convertDBDouble(oneRow.Item("mfw"))
                _Warming_Fit = DBController.convertDBBoolean(oneRow.Item("Warming_Fit"))
                _Warming_Fit_Error = DBController.convertDBDouble(oneRow.Item("Warming_Fit_Error"))
            End If
        End Sub
        ''' <summary>
        ''' Returns False both for an empty query and for a caught exception, so the result alone
        ''' does not tell a caller which of the two happened.
        ''' </summary>
        Public Function SaveInDB(sGUID As Guid) As Boolean
            Try
                Dim query As String = SQLprovider.UpdateWarmingFit(sGUID, Warming_Data_Source, afw, nfw, mfw, Warming_Fit, Warming_Fit_Error, False)
                If query <> "" Then
                    Return DBController.Instance.DBModify(query)
                End If
                Return False
            Catch ex As Exception

            End Try
            Return False
        End Function
        Public Function IsDoubleValueValid(d As Double) As Boolean
            Return Not Double.IsNaN(d) AndAlso Not d < Double.MinValue
        End Function
#End Region

#Region "Public Properties"
        Public Property Warming_Data_Source As UnfrozenWaterContent.UNFROZEN_SOURCE
            Get
                Return _Warming_Data_Source
            End Get
            Set(value As UnfrozenWaterContent.UNFROZEN_SOURCE)
                _Warming_Data_Source = value
            End Set
        End Property

        ''' <summary>
        ''' Worked example: setting afw to 0.0 keeps 0.0, since only NaN and negative infinity are
        ''' replaced.
        ''' </summary>
        Public Property afw As Double
            Get
                Return _afw
            End Get
            Set(value As Double)
                _afw = value
                If (Not IsDoubleValueValid(value)) Then
                    _afw = Double.MinValue
                End If
            End Set
        End Property

        Public Property nfw As Double
            Get
                Return _nfw
            End Get
            Set(value As Double)
                _nfw = value
                If (Not IsDoubleValueValid(value)) Then
                    _nfw = Double.MinValue
                End If
            End Set
        End Property

        Public Property mfw As Double
            Get
                Return _mfw
            End Get
            Set(value As Double)
                _mfw = value
                If (Not IsDoubleValueValid(value)) Then
                    _mfw = Double.MinValue
                End If
            End Set
        End Property

        Public Property Warming_Fit_Error As Double
            Get
                Return _Warming_Fit_Error
            End Get
            Set(value As Double)
                _Warming_Fit_Error = value
                If (Not IsDoubleValueValid(value)) Then
                    _Warming_Fit_Error = Double.MinValue
                End If
            End Set
        End Property

        Public Property Warming_Fit As Boolean
            Get
                Return _Warming_Fit
            End Get
            Set(value As Boolean)
                _Warming_Fit = value
            End Set
        End Property

        ''' <summary>
        ''' Passes this warming fit to the visitor's overload for UnfrozenWaterWarmingFit.
        ''' </summary>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region
    End Class

End Namespace
