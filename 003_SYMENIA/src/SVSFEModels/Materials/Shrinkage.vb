' Three serializable classes hold a soil's shrinkage data. Shrinkage keeps the test record and the
' chosen fit type, and owns one Shrinkage_Estimation_Peltatra and one Shrinkage_Fit_Hyperbolic.
' The two child classes load themselves from a DataRow with LoadFromDB and save themselves through
' an update string from SQLprovider, which DBController runs; Shrinkage itself contains no
' database code. Copying always goes through MemberCopy, and Shrinkage rebuilds both children when
' it copies. All three classes accept visitors by passing themselves to visitor.Visit. Numeric
' fields start as NaN, but the property setters never store NaN.
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials
    ''' <summary>
    ''' Shrinkage data for one soil, identified by SoilGUID and Soil_ID. It holds the test details,
    ''' the chosen fit type, the Peltatra estimation inputs and the hyperbolic fit.
    ''' </summary>
    <Serializable()> Public Class Shrinkage
        Implements AcceptsVisitors

#Region "Enum"
        ''' <summary>
        ''' The members have explicit numbers, so reordering them does not change any member's
        ''' value. NONE is what a new Shrinkage starts with.
        ''' </summary>
        <Serializable()> Public Enum SHRINKAGE_TYPE
            NONE = 0
            EXPERIMENTAL = 1
            PELTATRA_AND_XING = 2
            HYPERBOLIC = 3
            SATURATION_100 = 4
            SATURATION_80 = 5
            SATURATION_60 = 6
            SATURATION_40 = 7
            SATURATION_20 = 8

            SHRINKAGE_LIMIT = 9
        End Enum

        ''' <summary>
        ''' Shrinkage_Fit_Hyperbolic.LoadFromDB fills this from an integer column, so these numbers
        ''' must match the stored integers.
        ''' </summary>
        <Serializable()> Public Enum SHRINKAGE_SOURCE
            EXPERIMENTAL = 0
            USER_INPUT = 1
        End Enum
#End Region

#Region "Private Members"
        Private _SoilGUID As Guid = Guid.Empty
        Private _SoilID As String = ""
        Private _Shrinkage_Test_Method As String = ""
        Private _Shrinkage_Technician As String = ""
        Private _Shrinkage_Lab_Notes As String = ""
        ''' <summary>
        ''' A new Shrinkage takes the current time as its test date. MemberCopy replaces it with the
        ''' source's date.
        ''' </summary>
        Private _Shrinkage_Test_Date As DateTime = DateTime.Now
        Private _Shrinkage_Fit_Method As SHRINKAGE_TYPE = Shrinkage.SHRINKAGE_TYPE.NONE
        ''' <summary>
        ''' Both children are created up front, so the properties return objects rather than Nothing
        ''' unless a caller assigns Nothing.
        ''' </summary>
        Private _Shrinkage_Peltatra_Estimation As SYMENIA.SVSFEModels.Materials.Shrinkage_Estimation_Peltatra = New SYMENIA.SVSFEModels.Materials.Shrinkage_Estimation_Peltatra
        Private _Shrinkage_Hyperbolic_Fit As SYMENIA.SVSFEModels.Materials.Shrinkage_Fit_Hyperbolic = New SYMENIA.SVSFEModels.Materials.Shrinkage_Fit_Hyperbolic
#End Region


#Region "Constructors"
        Public Sub New()
        End Sub


        ''' <summary>
        ''' Every field not set here keeps its initialiser value: an empty test method, NONE as the
        ''' fit type, the current time as the date, and new child objects.
        ''' </summary>
        Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
            MyBase.New()
            _SoilGUID = sGUID
            _SoilID = sID
        End Sub


        ''' <summary>
        ''' s must not be Nothing, because MemberCopy reads its fields directly.
        ''' </summary>
        Public Sub New(ByVal s As Shrinkage)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' obj is converted to Shrinkage implicitly. Passing another type throws an
        ''' InvalidCastException, and passing Nothing fails at the first field read.
        ''' </summary>
        Public Sub MemberCopy(ByVal obj As Object)
            Dim s As Shrinkage = obj
            Me._SoilGUID = s._SoilGUID
            Me._SoilID = s._SoilID
            Me._Shrinkage_Test_Method = s._Shrinkage_Test_Method
            Me._Shrinkage_Lab_Notes = s._Shrinkage_Lab_Notes
            Me._Shrinkage_Technician = s._Shrinkage_Technician
            Me._Shrinkage_Test_Date = s._Shrinkage_Test_Date
            Me._Shrinkage_Fit_Method = s._Shrinkage_Fit_Method

            ' The children are rebuilt through their copy constructors instead of being shared, so
            ' later edits to the copy's fit or estimation leave the source unchanged. The scalar
            ' fields above need no such step because Guid, DateTime and the enum are value types
            ' and strings are immutable.
            Me._Shrinkage_Peltatra_Estimation = New SYMENIA.SVSFEModels.Materials.Shrinkage_Estimation_Peltatra(s._Shrinkage_Peltatra_Estimation)
            Me._Shrinkage_Hyperbolic_Fit = New SYMENIA.SVSFEModels.Materials.Shrinkage_Fit_Hyperbolic(s._Shrinkage_Hyperbolic_Fit)

        End Sub
#End Region


#Region "Public Property"
        Public Property SoilGUID() As Guid
            Get
                Return _SoilGUID
            End Get
            Set(ByVal value As Guid)
                _SoilGUID = value
            End Set
        End Property


        Public Property Soil_ID() As String
            Get
                Return _SoilID
            End Get
            Set(ByVal value As String)
                _SoilID = value
            End Set
        End Property


        Public Property Shrinkage_Test_Method() As String
            Get
                Return _Shrinkage_Test_Method
            End Get
            Set(ByVal value As String)
                _Shrinkage_Test_Method = value
            End Set
        End Property

        Public Property Shrinkage_Technician() As String
            Get
                Return _Shrinkage_Technician
            End Get
            Set(ByVal value As String)
                _Shrinkage_Technician = value
            End Set
        End Property

        Public Property Shrinkage_Lab_Notes() As String
            Get
                Return _Shrinkage_Lab_Notes
            End Get
            Set(ByVal value As String)
                _Shrinkage_Lab_Notes = value
            End Set
        End Property


        Public Property Shrinkage_Test_Date() As DateTime
            Get
                Return _Shrinkage_Test_Date
            End Get
            Set(ByVal value As DateTime)
                _Shrinkage_Test_Date = value
            End Set
        End Property

        'This is used to display the selected shrinkage type for this soil
        'It tells you how this soil calculated shrinkage
        Public Property Shrinkage_Fit_Method() As SHRINKAGE_TYPE
            Get
                Return _Shrinkage_Fit_Method
            End Get
            Set(ByVal value As SHRINKAGE_TYPE)
                _Shrinkage_Fit_Method = value
            End Set
        End Property


        ''' <summary>
        ''' This is the peltatra and xing estimation data, the user input, so basically, 
        ''' for the peltatra estimation type, this is where the info will be FOR THE ESTIMATION,
        ''' not the actual curve.
        ''' </summary>
        Public Property Shrinkage_Peltatra_Estimation() As SYMENIA.SVSFEModels.Materials.Shrinkage_Estimation_Peltatra
            Get
                Return _Shrinkage_Peltatra_Estimation
            End Get
            Set(ByVal value As SYMENIA.SVSFEModels.Materials.Shrinkage_Estimation_Peltatra)
                ' The setter keeps the given object itself. Later edits made through the caller's
                ' reference therefore show up in this Shrinkage too.
                _Shrinkage_Peltatra_Estimation = value
            End Set
        End Property


        Public Property Shrinkage_Hyperbolic_Fit() As SYMENIA.SVSFEModels.Materials.Shrinkage_Fit_Hyperbolic
            Get
                Return _Shrinkage_Hyperbolic_Fit
            End Get
            Set(ByVal value As SYMENIA.SVSFEModels.Materials.Shrinkage_Fit_Hyperbolic)
                _Shrinkage_Hyperbolic_Fit = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Only this object is passed to the visitor, not its two children. A visitor that needs
        ''' them must reach them through the properties.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

    End Class

    ''' <summary>
    ''' Peltatra and Xing estimation inputs. Every numeric field starts as NaN, meaning never set.
    ''' </summary>
    <Serializable()> Public Class Shrinkage_Estimation_Peltatra
        Implements AcceptsVisitors

#Region "Private Members"
        Private _estimated_ash As Double = Double.NaN
        Private _estimated_bsh As Double = Double.NaN
        Private _estimated_csh As Double = Double.NaN
        Private _estimated_shrinkage_limit As Double = Double.NaN
        Private _estimated_air_entry_value As Double = Double.NaN
        ''' <summary>
        ''' This is the one field that does not start as NaN. It stays False until it is loaded or
        ''' set.
        ''' </summary>
        Private _shrinkage_estimated As Boolean = False
        Private _shrinkage_estimated_error As Double = Double.NaN
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Copies every field value from s. s must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal s As Shrinkage_Estimation_Peltatra)
            MemberCopy(s)
        End Sub

        Public Sub MemberCopy(ByVal obj As Object)
            Dim s As Shrinkage_Estimation_Peltatra = obj
            Me._estimated_air_entry_value = s._estimated_air_entry_value
            Me._estimated_ash = s._estimated_ash
            Me._estimated_bsh = s._estimated_bsh
            Me._estimated_csh = s._estimated_csh
            Me._estimated_shrinkage_limit = s._estimated_shrinkage_limit
            Me._shrinkage_estimated = s._shrinkage_estimated
            Me._shrinkage_estimated_error = s._shrinkage_estimated_error

        End Sub

#End Region
        ''' <summary>
        ''' A Nothing row leaves all fields as they were. Values go straight to the fields and
        ''' bypass the setters, so the NaN-to-MinValue replacement is not applied to loaded values.
        ''' Each named column must exist in the row, or Item throws an ArgumentException.
        ''' </summary>
        Public Sub LoadFromDB(ByVal oneRow As DataRow)
            If oneRow Is Nothing Then
                Exit Sub
            End If

            _estimated_air_entry_value = RenleLor5.DBController.convertDBDouble(oneRow.Item("Estimated_Air_Entry_Value"))
            _estimated_ash = RenleLor5.DBController.convertDBDouble(oneRow.Item("Estimated_ash"))
            _estimated_bsh = RenleLor5.DBController.convertDBDouble(oneRow.Item("Estimated_bsh"))
            _estimated_csh = RenleLor5.DBController.convertDBDouble(oneRow.Item("Estimated_csh"))
            _estimated_shrinkage_limit = RenleLor5.DBController.convertDBDouble(oneRow.Item("Estimated_Shrinkage_Limit"))
            _shrinkage_estimated = RenleLor5.DBController.convertDBBoolean(oneRow.Item("Shrinkage_Estimated"))
            _shrinkage_estimated_error = RenleLor5.DBController.convertDBDouble(oneRow.Item("Shrinkage_Estimated_Error"))

        End Sub

        Public Function SaveInDB(ByVal sGUID As System.Guid) As Boolean
            Try
                Dim sqlStr As String
                ' The argument order must match the UpdatePeltatraPTF parameters. Note that the
                ' air entry value comes after the shrinkage limit here.
                sqlStr = RenleLor5.SQLprovider.UpdatePeltatraPTF(sGUID, Me.Estimated_ash, Me.Estimated_bsh, Me.Estimated_csh, Me.Estimated_Shrinkage_Limit, Me.Estimated_air_entry_value, Me.Shrinkage_Estimated_Error, Me.Shrinkage_Estimated, False)
                ' An empty SQL string means there is nothing to run and is reported as False.
                ' Otherwise DBModify's result is returned.
                If (sqlStr <> "") Then
                    Return RenleLor5.DBController.Instance.DBModify(sqlStr)
                Else
                    Return False
                End If
            Catch ex As Exception
                ' Any exception while building or running the update is caught and reported only
                ' as False. Callers learn of a failure only from the return value.
                Return False
            End Try

        End Function

#Region "Public Property"
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

        ''' <summary>
        ''' Rejects NaN and negative infinity, which is the only Double below Double.MinValue.
        ''' Positive infinity and all finite values pass. Example: NaN gives False,
        ''' Double.NegativeInfinity gives False, and 1.5 gives True.
        ''' </summary>
        Public Function IsDoubleValueValid(ByVal d As Double) As Boolean
            If Double.IsNaN(d) Then
                Return False
            End If

            If d < Double.MinValue Then
                Return False
            End If

            Return True
        End Function

        Public Property Estimated_air_entry_value() As Double
            Get
                Return _estimated_air_entry_value
            End Get
            Set(ByVal value As Double)
                ' The value is stored first and overwritten if it is invalid. Example: setting
                ' Double.NaN and reading back gives Double.MinValue (-1.7976931348623157E+308),
                ' not NaN, so a cleared value reads differently from a never-set one.
                _estimated_air_entry_value = value
                If Not IsDoubleValueValid(value) Then
                    _estimated_air_entry_value = Double.MinValue
                End If
            End Set
        End Property

        Public Property Estimated_ash() As Double
            Get
                Return _estimated_ash
            End Get
            Set(ByVal value As Double)
                ' Uses the same store-then-replace rule as the air entry value. The bsh, csh,
                ' shrinkage limit and error setters below follow it too.
                _estimated_ash = value
                If Not IsDoubleValueValid(value) Then
                    _estimated_ash = Double.MinValue
                End If
            End Set
        End Property
        Public Property Estimated_bsh() As Double
            Get
                Return _estimated_bsh
            End Get
            Set(ByVal value As Double)
                _estimated_bsh = value
                If Not IsDoubleValueValid(value) Then
                    _estimated_bsh = Double.MinValue
                End If
            End Set
        End Property
        Public Property Estimated_csh() As Double
            Get
                Return _estimated_csh
            End Get
            Set(ByVal value As Double)
                _estimated_csh = value
                If Not IsDoubleValueValid(value) Then
                    _estimated_csh = Double.MinValue
                End If
            End Set
        End Property
        Public Property Estimated_Shrinkage_Limit() As Double
            Get
                Return _estimated_shrinkage_limit
            End Get
            Set(ByVal value As Double)
                _estimated_shrinkage_limit = value
                If Not IsDoubleValueValid(value) Then
                    _estimated_shrinkage_limit = Double.MinValue
                End If
            End Set
        End Property

        ''' <summary>
        ''' No setter for the numeric values changes this flag. It is saved and loaded alongside
        ''' them but is never derived from them.
        ''' </summary>
        Public Property Shrinkage_Estimated() As Boolean
            Get
                Return _shrinkage_estimated
            End Get
            Set(ByVal value As Boolean)
                _shrinkage_estimated = value
            End Set
        End Property

        Public Property Shrinkage_Estimated_Error() As Double
            Get
                Return _shrinkage_estimated_error
            End Get
            Set(ByVal value As Double)
                _shrinkage_estimated_error = value
                If Not IsDoubleValueValid(value) Then
                    _shrinkage_estimated_error = Double.MinValue
                End If
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Holds the hyperbolic fit values for a soil: the ash, bsh and csh coefficients, a shrinkage
    ''' limit, a true air entry value, a fit flag, an error and a Shrinkage_Source. It uses the same
    ''' NaN defaults, validation and DB pattern as the Peltatra estimation class.
    ''' </summary>
    <Serializable()> Public Class Shrinkage_Fit_Hyperbolic
        Implements AcceptsVisitors

#Region "Private Members"
        Private _ash As Double = Double.NaN
        Private _bsh As Double = Double.NaN
        Private _csh As Double = Double.NaN
        Private _shrinkage_limit As Double = Double.NaN
        Private _true_air_entry_value As Double = Double.NaN
        Private _shrinkage_fit As Boolean = False
        Private _shrinkage_error As Double = Double.NaN
        ''' <summary>
        ''' Defaults to EXPERIMENTAL, which is the enum's zero value.
        ''' </summary>
        Private _shrinkage_source As Shrinkage.SHRINKAGE_SOURCE = Shrinkage.SHRINKAGE_SOURCE.EXPERIMENTAL
#End Region

#Region "Constructors"
        Public Sub New()
            MyBase.New()
        End Sub


        ''' <summary>
        ''' Copies all eight fields from s, including the source. s must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal s As Shrinkage_Fit_Hyperbolic)
            MemberCopy(s)
        End Sub

        Public Sub MemberCopy(ByVal obj As Object)
            Dim s As Shrinkage_Fit_Hyperbolic = obj
            Me._true_air_entry_value = s._true_air_entry_value
            Me._ash = s._ash
            Me._bsh = s._bsh
            Me._csh = s._csh
            Me._shrinkage_limit = s._shrinkage_limit
            Me._shrinkage_fit = s._shrinkage_fit
            Me._shrinkage_error = s._shrinkage_error
            Me._shrinkage_source = s._shrinkage_source
        End Sub

#End Region

        ''' <summary>
        ''' Follows the same rules as the Peltatra load: a Nothing row changes nothing and the
        ''' setters are bypassed. The column names here have no "Estimated" prefix.
        ''' </summary>
        Public Sub LoadFromDB(ByVal oneRow As DataRow)
            If oneRow Is Nothing Then
                Exit Sub
            End If
            _true_air_entry_value = RenleLor5.DBController.convertDBDouble(oneRow.Item("True_Air_Entry_Value"))
            _ash = RenleLor5.DBController.convertDBDouble(oneRow.Item("ash"))
            _bsh = RenleLor5.DBController.convertDBDouble(oneRow.Item("bsh"))

            _csh = RenleLor5.DBController.convertDBDouble(oneRow.Item("csh"))
            _shrinkage_limit = RenleLor5.DBController.convertDBDouble(oneRow.Item("Shrinkage_Limit"))
            _shrinkage_fit = RenleLor5.DBController.convertDBBoolean(oneRow.Item("Shrinkage_Fit"))

            ' The column is named Shrinkage_Fit_Error, but it fills the field exposed as
            ' Shrinkage_Error.
            _shrinkage_error = RenleLor5.DBController.convertDBDouble(oneRow.Item("Shrinkage_Fit_Error"))
            ' The integer is converted to the enum implicitly with no range check. A stored value
            ' other than 0 or 1 is kept as an unnamed SHRINKAGE_SOURCE value.
            _shrinkage_source = RenleLor5.DBController.convertDBInteger(oneRow.Item("Shrinkage_Source"))
        End Sub


        'Update the database
        Public Function SaveInDB(ByVal sGUID As System.Guid) As Boolean
            Try
                Dim sqlStr As String

                ' Unlike the Peltatra save, this call also passes Shrinkage_Source. The argument
                ' order must match the UpdateHyperbolicFit parameters.
                sqlStr = RenleLor5.SQLprovider.UpdateHyperbolicFit(sGUID, Me.Ash, Me.Bsh, Me.Csh, Me.Shrinkage_Limit, Me.True_air_entry_value, Me.Shrinkage_Error, Me.Shrinkage_Source, Me.Shrinkage_Fit, False)
                If (sqlStr <> "") Then
                    Return RenleLor5.DBController.Instance.DBModify(sqlStr)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same check as in the Peltatra class: NaN and negative infinity return False, and
        ''' everything else returns True.
        ''' </summary>
        Public Function IsDoubleValueValid(ByVal d As Double) As Boolean
            If Double.IsNaN(d) Then
                Return False
            End If

            If d < Double.MinValue Then
                Return False
            End If

            Return True
        End Function

#Region "Public Properties"

        ''' <summary>
        ''' Each numeric setter in this region stores the value and then replaces an invalid one
        ''' with Double.MinValue. A NaN assigned here therefore reads back as Double.MinValue.
        ''' </summary>
        Public Property True_air_entry_value() As Double
            Get
                Return _true_air_entry_value
            End Get
            Set(ByVal value As Double)
                _true_air_entry_value = value
                If Not IsDoubleValueValid(value) Then
                    _true_air_entry_value = Double.MinValue
                End If
            End Set
        End Property

        Public Property Ash() As Double
            Get
                Return _ash
            End Get
            Set(ByVal value As Double)
                _ash = value
                If Not IsDoubleValueValid(value) Then
                    _ash = Double.MinValue
                End If
            End Set
        End Property

        Public Property Bsh() As Double
            Get
                Return _bsh
            End Get
            Set(ByVal value As Double)
                _bsh = value
                If Not IsDoubleValueValid(value) Then
                    _bsh = Double.MinValue
                End If
            End Set
        End Property

        Public Property Csh() As Double
            Get
                Return _csh
            End Get
            Set(ByVal value As Double)
                _csh = value
                If Not IsDoubleValueValid(value) Then
                    _csh = Double.MinValue
                End If
            End Set
        End Property

        Public Property Shrinkage_Limit() As Double
            Get
                Return _shrinkage_limit
            End Get
            Set(ByVal value As Double)
                _shrinkage_limit = value
                If Not IsDoubleValueValid(value) Then
                    _shrinkage_limit = Double.MinValue
                End If
            End Set
        End Property

        Public Property Shrinkage_Fit() As Boolean
            Get
                Return _shrinkage_fit
            End Get
            Set(ByVal value As Boolean)
                _shrinkage_fit = value
            End Set
        End Property

        ''' <summary>
        ''' Accepts any SHRINKAGE_SOURCE value without validation, named or not.
        ''' </summary>
        Public Property Shrinkage_Source() As Shrinkage.SHRINKAGE_SOURCE
            Get
                Return _shrinkage_source
            End Get
            Set(ByVal value As Shrinkage.SHRINKAGE_SOURCE)
                _shrinkage_source = value
            End Set
        End Property

        Public Property Shrinkage_Error() As Double
            Get
                Return _shrinkage_error
            End Get
            Set(ByVal value As Double)
                _shrinkage_error = value
                If Not IsDoubleValueValid(value) Then
                    _shrinkage_error = Double.MinValue
                End If
            End Set
        End Property

#End Region

#Region "Standard Methods"
        ''' <summary>
        ''' Visits only this fit object.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region

    End Class

End Namespace
