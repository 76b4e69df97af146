' Holds one soil's compression test record, keyed by a soil GUID: lab and test description
' strings, a test date, measured Double values, a fit method, and two nested estimation objects.
' SaveInDB writes the record as one REPLACE INTO row and then saves the classic and verysoft
' estimations. The row's columns are taken from the public property names by reflection.
' LoadFromDB reads one row by SoilGUID and passes that same row to both estimations.
' Get_Compression_ExperimentalData copies measured stress and void-ratio pairs from a OneSoil, and
' Digi_Compression and Digi_TwoSlope sample model curves across stress limits supplied by
' SV5_Graph_Properties.
Option Strict On
Imports SYMENIA.SVSFEModels.Materials.SVSolid
Imports SYMENIA.SYMENIAUtilities


Namespace SVSFEModels.Materials

    ''' <summary>
    ''' Compression class for Cavs
    ''' </summary>
    <System.Serializable()> Public Class Compression : Implements AcceptsVisitors
        Public Const MIN_COMPPTS As Integer = 4
        Public Const MIN_REBPPTS As Integer = 2

        ' strings
        Private _SoilGUID As Guid

        ''' <summary>
        ''' The parent soil GUID
        ''' </summary>
        ''' <value>The soil GUID.</value>
        Property SoilGUID() As Guid
            Get
                Return _SoilGUID
            End Get
            Set(value As Guid)
                _SoilGUID = value
            End Set
        End Property

        ''' <summary>
        ''' Written by SaveInDB as the Soil_ID column but not read back by LoadFromDB, so a loaded
        ''' object keeps whatever value it had before the load.
        ''' </summary>
        Private _Soil_Id As String = ""

        ''' <summary>
        ''' Gets or sets the soil note ID
        ''' </summary>
        ''' <value>The soil ID.</value>
        Property Soil_ID() As String
            Get
                Return _Soil_Id
            End Get
            Set(value As String)
                _Soil_Id = value
            End Set
        End Property

        ''' <summary>
        ''' Test information
        ''' </summary>
        Private _Compression_Test_Method As String = ""
        ''' <summary>
        ''' Like every public String property, this is saved by SaveInDB as a quoted, escaped value
        ''' in the column with the property's exact name, and LoadFromDB reads it by that same name;
        ''' renaming the property changes the column SaveInDB writes.
        ''' </summary>
        Property Compression_Test_Method As String
            Get
                Return _Compression_Test_Method
            End Get
            Set(value As String)
                _Compression_Test_Method = value
            End Set
        End Property

        Private _Compression_Lab_Name As String = ""
        Property Compression_Lab_Name() As String
            Get
                Return _Compression_Lab_Name
            End Get
            Set(value As String)
                _Compression_Lab_Name = value
            End Set
        End Property

        Private _Compression_Lab_Location As String = ""
        Property Compression_Lab_Location() As String
            Get
                Return _Compression_Lab_Location
            End Get
            Set(value As String)
                _Compression_Lab_Location = value
            End Set
        End Property

        Private _Compression_Lab_Notes As String = ""
        Property Compression_Lab_Notes() As String
            Get
                Return _Compression_Lab_Notes
            End Get
            Set(value As String)
                _Compression_Lab_Notes = value
            End Set
        End Property

        ''' <summary>
        ''' Defaults to the moment of construction; SaveInDB writes only the yyyy-MM-dd part, so the
        ''' time of day is lost on a save and load round trip.
        ''' </summary>
        Private _Compression_Test_Date As DateTime = DateTime.Now
        Property Compression_Test_Date() As Date
            Get
                Return _Compression_Test_Date
            End Get
            Set(value As Date)
                _Compression_Test_Date = value
            End Set
        End Property

        Private _Compression_Test As String = ""
        Property Compression_Test() As String
            Get
                Return _Compression_Test
            End Get
            Set(value As String)
                _Compression_Test = value
            End Set
        End Property

        Private _Compression_History As String = ""
        Property Compression_History() As String
            Get
                Return _Compression_History
            End Get
            Set(value As String)
                _Compression_History = value
            End Set
        End Property

        ' doubles
        Private _Overburden_Pressure As Double = Double.NaN
        Property Overburden_Pressure() As Double
            Get
                Return _Overburden_Pressure
            End Get
            Set(value As Double)
                _Overburden_Pressure = value
                ' A NaN assignment is replaced with Double.MinValue, so once a setter has run the
                ' getter does not return NaN. The field holds NaN only while never set, or when
                ' filled directly by LoadFromDB or MemberCopy. Every Double property of this class
                ' follows this pattern.
                If Not IsOverburden_PressureValid() Then _Overburden_Pressure = Double.MinValue
            End Set
        End Property

        ''' <summary>
        ''' Returns False for NaN and for negative infinity, the only value that compares below
        ''' Double.MinValue; every other value, Double.MinValue itself included, counts as valid.
        ''' </summary>
        Function IsOverburden_PressureValid() As Boolean
            If Double.IsNaN(_Overburden_Pressure) = True Then Return False
            If _Overburden_Pressure < Double.MinValue Then Return False
            Return True
        End Function

        Private _Percent_Collapse As Double = Double.NaN
        Property Percent_Collapse() As Double
            Get
                Return _Percent_Collapse
            End Get
            Set(value As Double)
                _Percent_Collapse = value
                If Not IsPercent_CollapseValid() Then _Percent_Collapse = Double.MinValue
            End Set
        End Property

        Function IsPercent_CollapseValid() As Boolean
            If Double.IsNaN(_Percent_Collapse) = True Then Return False
            If _Percent_Collapse < Double.MinValue Then Return False
            Return True
        End Function

        Private _Water_Added As Double = Double.NaN
        Property Water_Added() As Double
            Get
                Return _Water_Added
            End Get
            Set(value As Double)
                _Water_Added = value
                If Not IsWater_AddedValid() Then _Water_Added = Double.MinValue
            End Set
        End Property

        Function IsWater_AddedValid() As Boolean
            If Double.IsNaN(_Water_Added) = True Then Return False
            If _Water_Added < Double.MinValue Then Return False
            Return True
        End Function

        Private _Collapse_During_Swell As Double = Double.NaN
        Property Collapse_During_Swell() As Double
            Get
                Return _Collapse_During_Swell
            End Get
            Set(value As Double)
                _Collapse_During_Swell = value
                If Not IsCollapse_During_SwellValid() Then _Collapse_During_Swell = Double.MinValue
            End Set
        End Property

        Function IsCollapse_During_SwellValid() As Boolean
            If Double.IsNaN(_Collapse_During_Swell) = True Then Return False
            If _Collapse_During_Swell < Double.MinValue Then Return False
            Return True
        End Function

        Private _Compression_Water_Content_Before As Double = Double.NaN
        Property Compression_Water_Content_Before() As Double
            Get
                Return _Compression_Water_Content_Before
            End Get
            Set(value As Double)
                _Compression_Water_Content_Before = value
                If Not IsCompression_Water_Content_BeforeValid() Then _Compression_Water_Content_Before = Double.MinValue
            End Set
        End Property

        Function IsCompression_Water_Content_BeforeValid() As Boolean
            If Double.IsNaN(_Compression_Water_Content_Before) = True Then Return False
            If _Compression_Water_Content_Before < Double.MinValue Then Return False
            Return True
        End Function

        Private _Compression_Water_Content_After As Double = Double.NaN
        Property Compression_Water_Content_After() As Double
            Get
                Return _Compression_Water_Content_After
            End Get
            Set(value As Double)
                _Compression_Water_Content_After = value
                If Not IsCompression_Water_Content_AfterValid() Then _Compression_Water_Content_After = Double.MinValue
            End Set
        End Property

        Function IsCompression_Water_Content_AfterValid() As Boolean
            If Double.IsNaN(_Compression_Water_Content_After) = True Then Return False
            If _Compression_Water_Content_After < Double.MinValue Then Return False
            Return True
        End Function

        Private _Compression_Dry_Density As Double = Double.NaN
        Property Compression_Dry_Density() As Double
            Get
                Return _Compression_Dry_Density
            End Get
            Set(value As Double)
                _Compression_Dry_Density = value
                If Not IsCompression_Dry_DensityValid() Then _Compression_Dry_Density = Double.MinValue
            End Set
        End Property

        Function IsCompression_Dry_DensityValid() As Boolean
            If Double.IsNaN(_Compression_Dry_Density) = True Then Return False
            If _Compression_Dry_Density < Double.MinValue Then Return False
            Return True
        End Function

        Private _Void_Ratio_1kPa As Double = Double.NaN
        Property Void_Ratio_1kPa() As Double
            Get
                Return _Void_Ratio_1kPa
            End Get
            Set(value As Double)
                _Void_Ratio_1kPa = value
                If Not IsVoidRatio1kPaValid() Then _Void_Ratio_1kPa = Double.MinValue
            End Set
        End Property

        Function IsVoidRatio1kPaValid() As Boolean
            If Double.IsNaN(_Void_Ratio_1kPa) = True Then Return False
            If _Void_Ratio_1kPa < Double.MinValue Then Return False
            Return True
        End Function

        'enums
        Private _Compression_Fit_Method As MODEL_THEORY = MODEL_THEORY.NONE
        ''' <summary>
        ''' Stored by SaveInDB as the enum's integer value and rebuilt in LoadFromDB by casting that
        ''' integer back, so the numeric values of MODEL_THEORY members must stay stable.
        ''' </summary>
        Property Compression_Fit_Method() As MODEL_THEORY
            Get
                Return _Compression_Fit_Method
            End Get
            Set(value As MODEL_THEORY)
                _Compression_Fit_Method = value
            End Set
        End Property

        ''' <summary>
        ''' Created on construction so SaveInDB can call into it without a null check; LoadFromDB
        ''' still recreates it if it was set to Nothing. Its own values are not picked up by the
        ''' reflection loop in SaveInDB, because its type matches none of the handled types.
        ''' </summary>
        Private _Compression_Verysoft_Estimation As New Compression_Estimation_Verysoft
        Property Compression_Verysoft_Estimation As Compression_Estimation_Verysoft
            Get
                Return _Compression_Verysoft_Estimation
            End Get
            Set(value As Compression_Estimation_Verysoft)
                _Compression_Verysoft_Estimation = value
            End Set
        End Property

        Private _Compression_Classic_Estimation As New Compression_Estimation_Classic
        Property Compression_Classic_Estimation As Compression_Estimation_Classic
            Get
                Return _Compression_Classic_Estimation
            End Get
            Set(value As Compression_Estimation_Classic)
                _Compression_Classic_Estimation = value
            End Set
        End Property

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Compression"/> class.
        ''' </summary>
        Sub New()

        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Compression"/> class.
        ''' </summary>
        ''' <param name="sGUID">The s unique identifier.</param>
        Sub New(sGUID As Guid, sID As String)
            ' SoilGUID is the key LoadFromDB queries with and the key both estimation saves use,
            ' so it must be set before either call.
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub

        ''' <summary>
        ''' Initializes a new instance of the <see cref="Compression"/> class.
        ''' </summary>
        ''' <param name="s">The s.</param>
        Sub New(ByVal s As Compression)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Members the copy.
        ''' </summary>
        ''' <param name="obj">The object.</param>
        Sub MemberCopy(obj As Object)
            ' DirectCast throws InvalidCastException if obj is not a Compression. Fields are
            ' copied directly, bypassing the setters, so NaN values survive the copy unchanged.
            Dim s As Compression = DirectCast(obj, Compression)
            _SoilGUID = s._SoilGUID
            _Soil_Id = s._Soil_Id
            _Compression_Test_Method = s._Compression_Test_Method
            _Compression_Lab_Name = s._Compression_Lab_Name
            _Compression_Lab_Location = s._Compression_Lab_Location
            _Compression_Lab_Notes = s._Compression_Lab_Notes
            _Compression_Test_Date = s._Compression_Test_Date
            _Compression_Test = s._Compression_Test
            _Compression_History = s._Compression_History
            _Compression_Fit_Method = s._Compression_Fit_Method
            _Overburden_Pressure = s._Overburden_Pressure
            _Percent_Collapse = s._Percent_Collapse
            _Water_Added = s._Water_Added
            _Collapse_During_Swell = s._Collapse_During_Swell
            _Compression_Water_Content_Before = s._Compression_Water_Content_Before
            _Compression_Water_Content_After = s._Compression_Water_Content_After
            _Compression_Dry_Density = s._Compression_Dry_Density
            _Void_Ratio_1kPa = s._Void_Ratio_1kPa
            ' The estimations are cloned through their copy constructors rather than shared, so
            ' editing the copy's estimations leaves the source's untouched.
            _Compression_Verysoft_Estimation = New Compression_Estimation_Verysoft(s._Compression_Verysoft_Estimation)
            _Compression_Classic_Estimation = New Compression_Estimation_Classic(s._Compression_Classic_Estimation)

        End Sub

        ' Database
        ''' <summary>
        ''' Initially save the Compression data in Compression table of database.
        ''' </summary>
        ''' <returns>System.Boolean.</returns>
        Public Function SaveInDB(ByRef SqlOutput As String, isSVCloud As Boolean) As Boolean
            Try
                Dim sql As String = ""

                Dim SqlFieldsString As String = ""
                Dim SqlValuesString As String = ""
                Dim ValueString As String = ""
                Dim db_tableName As String = "SV5_Compression"
                Dim Load_date As String = ""

                Dim componentList As New Dictionary(Of String, String)

                ' Every public property of Compression is visited, and only Guid, Double,
                ' DateTime, String, Boolean and MODEL_THEORY types become column and value pairs;
                ' other property types are skipped. The dictionary key is the property name, which
                ' is also the SQL column name.
                For Each PropInfo In GetType(Compression).GetProperties()
                    If PropInfo.PropertyType.Equals(GetType(System.Guid)) Then
                        ' The Guid literal depends on isSVCloud, as does the string escaping
                        ' below, so one object can yield different SQL for the two targets.
                        componentList.Add(PropInfo.Name, Miscelllaneous.ConvertGUIDToSql(CType(PropInfo.GetValue(Me, Nothing), System.Guid), isSVCloud))
                    ElseIf PropInfo.PropertyType.Equals(GetType(System.Double)) Then
                        ' Fields never set still hold NaN; replacing the text NaN with Null stores
                        ' them as SQL nulls.
                        componentList.Add(PropInfo.Name, Miscelllaneous.ConvertDoubleToString(CDbl(PropInfo.GetValue(Me, Nothing))).Replace("NaN", "Null"))
                    ElseIf PropInfo.PropertyType.Equals(GetType(System.DateTime)) Then
                        Dim dt As Date = CDate(PropInfo.GetValue(Me, Nothing))
                        Load_date = dt.ToString("yyyy-MM-dd")
                        componentList.Add(PropInfo.Name, "'" & Load_date & "'")
                    ElseIf PropInfo.PropertyType.Equals(GetType(System.String)) Then
                        componentList.Add(PropInfo.Name, "'" & Miscelllaneous.ConvertEscapeSequences(isSVCloud, PropInfo.GetValue(Me, Nothing).ToString()) & "'")
                    ElseIf PropInfo.PropertyType.Equals(GetType(System.Boolean)) Then
                        componentList.Add(PropInfo.Name, CInt(PropInfo.GetValue(Me, Nothing)).ToString)
                    ElseIf PropInfo.PropertyType.Equals(GetType(MODEL_THEORY)) Then
                        componentList.Add(PropInfo.Name, CInt(PropInfo.GetValue(Me, Nothing)).ToString)
                    End If
                Next PropInfo

                ' REPLACE INTO replaces a row that conflicts on a unique key instead of failing,
                ' so saving the same soil again overwrites its row.
                sql = "REPLACE INTO " & db_tableName & " ("

                ' Fields and values are built in one pass over the same dictionary, so the n-th
                ' column always lines up with the n-th value whatever order GetProperties
                ' returned.
                For Each pair In componentList
                    SqlFieldsString = SqlFieldsString & pair.Key & ","
                    SqlValuesString = SqlValuesString & pair.Value & ","
                Next

                ' Substring drops the trailing comma from each list; for example fields "A,B,"
                ' become "A,B".
                sql = sql & SqlFieldsString.Substring(0, SqlFieldsString.Length - 1) & ") VALUES (" & SqlValuesString.Substring(0, SqlValuesString.Length - 1) & ");"

                If sql <> "" Then
                    ' In cloud mode nothing is executed: the statement is handed back through
                    ' SqlOutput and True is returned without saving either estimation.
                    If isSVCloud Then
                        SqlOutput = sql
                        Return True
                    Else
                        If SYMENIA.RenleLor5.DBController.Instance.DBModify(sql) = True Then
                            ' The estimation saves run only after the main row succeeds. Both
                            ' must succeed for the return value to be True.
                            Dim classicSaved As Boolean = Me.Compression_Classic_Estimation.SaveInDB(Me.SoilGUID)
                            ' Both saves are stored in variables before being combined, so the
                            ' verysoft save still runs when the classic save fails.
                            Dim verysoftSaved As Boolean = Me.Compression_Verysoft_Estimation.SaveInDB(Me.SoilGUID)
                            Return classicSaved AndAlso verysoftSaved
                        End If
                    End If
                Else
                    Return False
                End If

                ' Reached when the main row fails to save; the estimations are then not saved.
                Return False

            Catch ex As Exception

                ' Any exception from reflection, conversion or the database ends in False;
                ' SqlOutput keeps its incoming value because it is assigned only just before the
                ' cloud return.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Load soils from DB. Project/Site/Boring table for compression Data
        ''' </summary>
#Disable Warning IDE0060 ' Remove unused parameter
        ''' <summary>
        ''' Reads the row for the current SoilGUID and overwrites the test fields with it; SoilGUID
        ''' and Soil_ID themselves are not changed.
        ''' </summary>
        Sub LoadFromDB()
#Enable Warning IDE0060 ' Remove unused parameter
            ' An exception part-way through is swallowed and leaves the fields assigned so far in
            ' place, so callers get no signal of a failed or partial load.
            Try
                Dim dt As DataTable = SYMENIA.RenleLor5.DBController.Instance.GetOneCompression(_SoilGUID)

                If dt Is Nothing Then Exit Sub

                ' Zero or several matching rows leave the object unchanged; only exactly one row
                ' is applied.
                If dt.Rows.Count = 1 Then ' we should only get one
                    ' These column names must match the property names, since SaveInDB derives its
                    ' columns from those names.
                    _Compression_Test_Method = SYMENIA.RenleLor5.DBController.convertDBString(dt.Rows(0)("Compression_Test_Method"))
                    _Compression_Lab_Name = SYMENIA.RenleLor5.DBController.convertDBString(dt.Rows(0)("Compression_Lab_Name"))
                    _Compression_Lab_Location = SYMENIA.RenleLor5.DBController.convertDBString(dt.Rows(0)("Compression_Lab_Location"))
                    _Compression_Lab_Notes = SYMENIA.RenleLor5.DBController.convertDBString(dt.Rows(0)("Compression_Lab_Notes"))
                    _Compression_Test_Date = SYMENIA.RenleLor5.DBController.convertDBDate(dt.Rows(0)("Compression_Test_Date"))
                    _Compression_Test = SYMENIA.RenleLor5.DBController.convertDBString(dt.Rows(0)("Compression_Test"))
                    _Compression_History = SYMENIA.RenleLor5.DBController.convertDBString(dt.Rows(0)("Compression_History"))
                    _Compression_Fit_Method = CType(SYMENIA.RenleLor5.DBController.convertDBInteger(dt.Rows(0)("Compression_Fit_Method")), MODEL_THEORY)
                    ' Doubles are assigned to the fields directly, so the setters' NaN-to-MinValue
                    ' replacement does not apply to loaded values.
                    _Overburden_Pressure = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Overburden_Pressure")))
                    _Percent_Collapse = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Percent_Collapse")))
                    _Water_Added = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Water_Added")))
                    _Collapse_During_Swell = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Collapse_During_Swell")))
                    _Compression_Water_Content_Before = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Compression_Water_Content_Before")))
                    _Compression_Water_Content_After = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Compression_Water_Content_After")))
                    _Compression_Dry_Density = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Compression_Dry_Density")))
                    _Void_Ratio_1kPa = SYMENIA.RenleLor5.DBController.convertDBDouble((dt.Rows(0)("Void_Ratio_1kPa")))
                    ' Both estimations read their own columns from this same row, so the query
                    ' must return the verysoft and classic columns as well as the compression
                    ' ones.
                    If Me.Compression_Verysoft_Estimation Is Nothing Then Me.Compression_Verysoft_Estimation = New Compression_Estimation_Verysoft
                    Me.Compression_Verysoft_Estimation.LoadFromDB(dt.Rows(0))

                    If Me.Compression_Classic_Estimation Is Nothing Then Me.Compression_Classic_Estimation = New Compression_Estimation_Classic
                    Me.Compression_Classic_Estimation.LoadFromDB(dt.Rows(0))

                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Gets the type of estimation.
        ''' </summary>
        ''' <param name="theStringName">Name of the string.</param>
        ''' <returns>COMPRESSION_ESTIMATION.</returns>
        Public Shared Function GetEstimationType(ByVal theStringName As String) As COMPRESSION_ESTIMATION
            ' Matches the display strings returned by GetEstimationName. A string matching no case
            ' makes the function end without a Return, so it yields the enum default,
            ' EXPERIMENTAL.
            Select Case theStringName
                Case "Laboratory data"
                    Return COMPRESSION_ESTIMATION.EXPERIMENTAL
                Case "User Input"
                    Return COMPRESSION_ESTIMATION.USER_INPUT
                Case "Classic Estimation"
                    Return COMPRESSION_ESTIMATION.CLASSIC
                Case "Verysoft Estimation"
                    Return COMPRESSION_ESTIMATION.VERYSOFT
            End Select
        End Function


        ''' <summary>
        ''' 
        '''  After a "Compression_Estimation" instance is created, you can use this function to Get the name of the input on the combo box.
        ''' </summary>
        ''' <param name="theID">The identifier.</param>
        ''' <returns>System.String.</returns>
        ''' <remarks>Only uses the Estimation type which is contained inside the instance. If no input data selected at all, this function will show error Message!
        '''Need to make sure if the enum type matches (after adding new estimation type)</remarks>
        Public Shared Function GetEstimationName(ByVal theID As COMPRESSION_ESTIMATION) As String
            ' Inverse of GetEstimationType; the two must list the same strings for a name to map
            ' back to its value.
            Select Case theID
                Case COMPRESSION_ESTIMATION.EXPERIMENTAL
                    Return "Laboratory data"
                Case COMPRESSION_ESTIMATION.USER_INPUT
                    Return "User Input"
                Case COMPRESSION_ESTIMATION.CLASSIC
                    Return "Classic Estimation"
                Case COMPRESSION_ESTIMATION.VERYSOFT
                    Return "Verysoft Estimation"
                Case Else
                    ' An unknown value shows a modal error box, which blocks the caller until
                    ' dismissed, and then returns an empty string.
                    System.Windows.Forms.MessageBox.Show("WrongEstimationTypeID", "GetEstimationName", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Return ""
            End Select
        End Function


        ''' <summary>
        ''' Get the values of the compression test data from the one soil object.
        ''' </summary>
        ''' <param name="xValues">The x value.</param>
        ''' <param name="yValues">The y value.</param>
        ''' <param name="oneSoil">one soil object</param>
        Public Sub Get_Compression_ExperimentalData(ByRef xValues As List(Of Double), ByRef yValues As List(Of Double), ByVal oneSoil As OneSoil)
            ' Both lists are ByRef, so a Nothing argument is replaced with a new list the caller
            ' receives; a non-null list is cleared first, so earlier contents are discarded.
            Try
                ' prepare data
                If xValues Is Nothing Then
                    xValues = New List(Of Double)
                Else
                    xValues.Clear()
                End If

                If yValues Is Nothing Then
                    yValues = New List(Of Double)
                Else
                    yValues.Clear()
                End If

                ' make reference use the missing or experimental value
                If Not oneSoil Is Nothing Then ' we have a good soil
                    ' now get and sort the values

                    ' get data
                    If Not oneSoil.SoilData Is Nothing Then
                        ' Stresses go to xValues and void ratios to yValues in source order, so
                        ' point i pairs the i-th stress with the i-th void ratio.
                        If Not oneSoil.SoilData.ComtNet_Normal_Stress Is Nothing Then
                            xValues.AddRange(oneSoil.SoilData.ComtNet_Normal_Stress)
                        End If

                        ' After filling, the lists are sorted over the full index range of xValues
                        ' with yValues passed in the same call; with no soil or no SoilData both
                        ' lists stay empty.
                        If Not oneSoil.SoilData.ComtVoid_Ratio Is Nothing Then
                            yValues.AddRange(oneSoil.SoilData.ComtVoid_Ratio)
                        End If

                        ' sort
                        Algorithms.QuickSortIncreasing_ForDoubleList(xValues, yValues, 0, xValues.Count - 1)
                    End If

                End If

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Digis the compression data
        ''' </summary>
        ''' <param name="eo">The eo.</param>
        ''' <param name="a">a.</param>
        ''' <param name="N">The n.</param>
        ''' <param name="m">The m.</param>
        ''' <param name="hr">The hr.</param>
        ''' <param name="xary">The xary.</param>
        ''' <param name="yary">The yary.</param>
        ''' <param name="unitType">Type of the unit.</param>
        ''' <returns>System.Int32.</returns>
        Public Function Digi_Compression(ByVal eo As Double, ByVal a As Double, ByVal N As Double, ByVal m As Double, ByVal hr As Double, ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer
            ' Samples the genu_c curve, multiplied by eo, at stresses from xmin to xmax and
            ' appends each point. The lists are neither created nor cleared here, so callers must
            ' pass non-null lists and clear them for a fresh curve. Returns the number of points
            ' added, or 0 when the graph limits are unavailable.
            Dim xval, yval, xmin, xmax, xdelta As Double
            Dim islog As Boolean
            Dim maxnum As Integer

            ' make sure the limits are set for this screen
            If SV5_Graph_Properties.Get_NormalMinMax(unitType, xmin, xmax, islog, maxnum) = False Then
                Return 0
            End If

            ' On a log axis the step is taken in natural-log space, so points are spaced by a
            ' constant ratio: xmin 1, xmax 1000, maxnum 3 give a step of ln 10 and points 1, 10,
            ' 100, 1000. This needs xmin above zero.
            If islog = True Then
                xdelta = (Math.Log(xmax) - Math.Log(xmin)) / maxnum
            Else
                ' Linear step: xmin 0, xmax 100, maxnum 4 give a step of 25 and points 0, 25, 50,
                ' 75, 100.
                xdelta = (xmax - xmin) / maxnum
            End If

            ' now create compression
            xval = xmin
            Dim pointCount As Integer = 0
            ' When xmin is not above xmax, the first point is at xmin and the last exactly at
            ' xmax, normally maxnum + 1 points in all; rounding can add one more just short of
            ' xmax.
            Do While xval <= xmax
                yval = GeneralCode.genu_c(xval, a, N, m, hr, unitType) * eo
                xary.Add(xval)
                yary.Add(yval)
                pointCount += 1

                ' step the xval
                If xval = xmax Then Exit Do

                If islog = True Then
                    xval = Math.Exp(Math.Log(xval) + xdelta)
                Else
                    xval = xval + xdelta
                End If

                ' Clamping the last step makes the final point land on xmax, and the equality test
                ' above then ends the loop; otherwise rounding could step past xmax and leave out
                ' the end point.
                If xval > xmax Then xval = xmax

            Loop

            ' return success
            Return pointCount

        End Function


        ''' <summary>
        ''' Samples a genu_Two curve, keeps only points with a non-negative value at stresses at or
        ''' above a cut-off, and shifts their stresses down by fShift decades. Unlike
        ''' Digi_Compression it resets both lists first. Returns the number of points kept, not the
        ''' number of samples taken.
        ''' </summary>
        Public Function Digi_TwoSlope(ByVal eo As Double, ByVal Cc As Double, ByVal Cs As Double, ByVal PP As Double, ByVal PS As Double, ByVal fMaxStress As Double, ByRef xary As List(Of Double), ByRef yary As List(Of Double), ByRef fShift As Double, ByVal unitType As GeneralDEF.UNIT_TYPE) As Integer

            ' check for null xary and yary
            If xary Is Nothing Then
                xary = New List(Of Double)
            Else
                xary.Clear()
            End If

            If yary Is Nothing Then
                yary = New List(Of Double)
            Else
                yary.Clear()
            End If

            Dim xval As Double
            Dim yval As Double

            Dim xmin As Double
            Dim xmax As Double
            Dim xdelta As Double
            Dim xcut As Double

            Dim islog As Boolean
            Dim maxnum As Integer
            ' make sure the limits are set for this screen
            If SV5_Graph_Properties.Get_NormalMinMax(unitType, xmin, xmax, islog, maxnum) = False Then
                ' Without graph limits no curve is built; the lists have already been emptied at
                ' this point.
                Return 0
            End If

            If islog = True Then
                xdelta = (Math.Log(xmax) - Math.Log(xmin)) / maxnum
            Else
                xdelta = (xmax - xmin) / maxnum
            End If

            ' The step was computed from the full graph range before this cap, so limiting xmax to
            ' fMaxStress shortens the curve without making the spacing finer. If fMaxStress is
            ' below xmin the loop never runs and 0 is returned.
            If fMaxStress < xmax Then
                xmax = fMaxStress
            End If

            ' xcut is xmin times 10 to the power fShift; with xmin 1 and fShift 0.5 it is about
            ' 3.162.
            xcut = 10 ^ (Math.Log10(xmin) + fShift)

            ' now create compression
            xval = xmin
            Dim pointCount As Integer = 0
            Do While xval <= xmax
                yval = GeneralCode.genu_Two(xval, eo, Cc, Cs, PP, PS)

                ' Samples below xcut are dropped, so after the shift below no stored stress falls
                ' below xmin.
                If yval >= 0 And xval >= xcut Then
                    ' The stored stress is xval divided by 10 to the power fShift; with fShift 0.5
                    ' a sample at 10 is stored at about 3.162. fShift is only read here, although
                    ' it is passed ByRef.
                    xary.Add(10 ^ (Math.Log10(xval) - fShift))
                    yary.Add(yval)
                    pointCount += 1
                End If

                ' step the xval
                If xval = xmax Then Exit Do

                If islog = True Then
                    xval = Math.Exp(Math.Log(xval) + xdelta)
                Else
                    xval = xval + xdelta
                End If

                ' Same end-point clamp as in Digi_Compression, applied to the capped xmax.
                If xval > xmax Then xval = xmax

            Loop

            ' return success
            Return pointCount

        End Function

        ''' <summary>
        ''' Accepts the specified visitor.
        ''' </summary>
        ''' <param name="visitor">The visitor.</param>
        Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
            ' Visits only this object; the nested estimations are not passed to the visitor here.
            visitor.Visit(Me)
        End Sub

#Region "subClasses"

        ''' <summary>
        ''' Verysoft Estimation class for Compresstion
        ''' </summary>
        <Serializable>
        Public Class Compression_Estimation_Verysoft
            Implements AcceptsVisitors
            '' doubles
            Private _new_solid_content_P As Double = Double.NaN
            ''' <summary>
            ''' Starts as NaN. LoadFromDB assigns through this setter, so a NaN read from the row
            ''' would be stored as Double.MinValue.
            ''' </summary>
            Property New_Solid_Content_P() As Double
                Get
                    Return _new_solid_content_P
                End Get
                Set(value As Double)
                    _new_solid_content_P = value
                    If Not IsNew_solid_contentValid() Then _new_solid_content_P = Double.MinValue
                End Set
            End Property

            Function IsNew_solid_contentValid() As Boolean
                If Double.IsNaN(_new_solid_content_P) = True Then Return False
                If _new_solid_content_P < Double.MinValue Then Return False
                Return True
            End Function

            ' integers
            Private _merge_point As Integer = 0
            ''' <summary>
            ''' Index into the measured stress list where the verysoft adjustment stops;
            ''' VerysoftEstimation uses it only when it lies from 1 to the point count minus 1.
            ''' </summary>
            Property Merge_Point() As Integer
                Get
                    Return _merge_point
                End Get
                Set(value As Integer)
                    _merge_point = value
                End Set
            End Property

            ' boolean
            Private _Verysoft_Predicted As Boolean = False
            ''' <summary>
            ''' Set by VerysoftEstimation to report whether its last run produced an adjusted curve;
            ''' saved and loaded with the other two values.
            ''' </summary>
            Property Verysoft_Predicted() As Boolean
                Get
                    Return _Verysoft_Predicted
                End Get
                Set(value As Boolean)
                    _Verysoft_Predicted = value
                End Set
            End Property

            Sub New()

            End Sub

            Sub New(ByVal s As Compression_Estimation_Verysoft)
                MemberCopy(s)
            End Sub

            ''' <summary>
            ''' DirectCast throws if obj is not this type; all three fields are value types and are
            ''' copied as they are.
            ''' </summary>
            Sub MemberCopy(ByVal obj As Object)
                Dim s As Compression_Estimation_Verysoft = DirectCast(obj, Compression_Estimation_Verysoft)
                _new_solid_content_P = s._new_solid_content_P
                _merge_point = s._merge_point
                _Verysoft_Predicted = s._Verysoft_Predicted
            End Sub

            ''' <summary>
            ''' Builds an adjusted void-ratio curve from the soil's measured stress and void-ratio
            ''' lists and returns True only when the curve was produced. xValues and yValues are
            ''' touched only on that path, so on failure the caller's lists keep their previous
            ''' contents.
            ''' </summary>
            Public Function VerysoftEstimation(ByVal aSoil As OneSoil, ByRef xValues As List(Of Double), ByRef yValues As List(Of Double)) As Boolean
#Disable Warning IDE0059 ' Unnecessary assignment of a value
                Dim LoadStress As Double
#Enable Warning IDE0059 ' Unnecessary assignment of a value
                Dim DuMax As Double
                Dim Du As Double
                Dim Ecomp As Double

                Try
                    ' These early returns come before the flag reset below, so the predicted flag
                    ' keeps its previous value.
                    If aSoil Is Nothing Then Return False
                    If aSoil.SoilData Is Nothing OrElse
                        aSoil.SoilData.ComtNet_Normal_Stress Is Nothing OrElse
                        aSoil.SoilData.ComtVoid_Ratio Is Nothing Then Return False

                    If aSoil.SoilSettings_SVSolid Is Nothing Then Return False
                    If aSoil.SoilSettings_General Is Nothing Then Return False

                    ' Reset here so that any failure from this point on leaves the flag False.
                    _Verysoft_Predicted = False
                    ' newVoid is the relative change from the first measured void ratio e0 to
                    ' SpecificGravity × (1 / New_Solid_Content_P − 1). Example: specific gravity
                    ' 2.7, solid content 0.5 and e0 1.8 give 2.7 × 1 = 2.7 and newVoid = (2.7 −
                    ' 1.8) / 1.8 = 0.5. An empty void-ratio list throws at index 0, and the method
                    ' returns False.
                    Dim newVoid As Double

                    ' calculate after solid content load first

                    newVoid = (aSoil.SoilSettings_General.SpecificGravity * ((1 / _new_solid_content_P) - 1) - aSoil.SoilData.ComtVoid_Ratio(0)) / aSoil.SoilData.ComtVoid_Ratio(0)

                    ' Needs at least five measured stresses and a merge point strictly inside the
                    ' list; otherwise no curve is built and False is returned.
                    If aSoil.SoilData.ComtNet_Normal_Stress.Count > 4 AndAlso
                        (Merge_Point > 0 AndAlso Merge_Point < aSoil.SoilData.ComtNet_Normal_Stress.Count) Then


                        If xValues Is Nothing Then
                            xValues = New List(Of Double)
                        Else
                            xValues.Clear()
                        End If

                        If yValues Is Nothing Then
                            yValues = New List(Of Double)
                        Else
                            yValues.Clear()
                        End If

                        ' LoadStress is the stress at the merge point. DuMax is the natural log of
                        ' its ratio to the first stress and scales the weight below to 1 at the
                        ' first point, falling toward 0 as the stress nears LoadStress.
                        LoadStress = aSoil.SoilData.ComtNet_Normal_Stress(Merge_Point)
                        DuMax = Math.Log(LoadStress / aSoil.SoilData.ComtNet_Normal_Stress(0))


                        For i As Integer = 0 To aSoil.SoilData.ComtNet_Normal_Stress.Count - 1
                            If i < Merge_Point Then
                                xValues.Add(aSoil.SoilData.ComtNet_Normal_Stress(i))
                                ' Du is 1 at i = 0 and shrinks toward the merge point; in the
                                ' example above the first point becomes 1.8 × (1 + 1 × 0.5) = 2.7,
                                ' the value newVoid was derived from.
                                Du = Math.Log(LoadStress / aSoil.SoilData.ComtNet_Normal_Stress(i)) / DuMax
                                Ecomp = aSoil.SoilData.ComtVoid_Ratio(i) * (1 + Du * newVoid)
                                yValues.Add(Ecomp)
                            Else
                                ' From the merge point on, measured pairs are copied unchanged, so
                                ' the adjusted curve joins the measured one there.
                                xValues.Add(aSoil.SoilData.ComtNet_Normal_Stress(i))
                                yValues.Add(aSoil.SoilData.ComtVoid_Ratio(i))
                            End If
                        Next

                        _Verysoft_Predicted = True
                    End If

                    Return _Verysoft_Predicted
                Catch ex As Exception
                    ' Any exception, such as an index past the end of a void-ratio list shorter
                    ' than the stress list, returns False.
                    Return False
                End Try
            End Function

            ''' <summary>
            ''' Save the Verysoft Estimation data in Verysoft table of database. For one soil one data
            ''' </summary>
            ''' <param name="sGUID">The soil GUID.</param>
            ''' <returns>System.Boolean.</returns>
            Public Function SaveInDB(ByVal sGUID As Guid) As Boolean

                Try
                    Dim sql As String
                    ' SQLprovider builds the statement from the soil GUID and the three values; an
                    ' empty statement counts as a failed save.
                    sql = RenleLor5.SQLprovider.UpdatePerysoftEstimation(sGUID, Me.New_Solid_Content_P, Me.Merge_Point, Me.Verysoft_Predicted)
                    If sql <> "" Then
                        Return RenleLor5.DBController.Instance.DBModify(sql)
                    Else
                        Return False
                    End If
                Catch ex As Exception
                    Return False
                End Try

            End Function

            ''' <summary>
            ''' Loads this instance of verysoft estiamtion From the DB
            ''' </summary>
            Public Sub LoadFromDB(ByVal oneRow As DataRow) 'load from the boring rows
                ' A Nothing row leaves the current values in place. Values go through the property
                ' setters, so New_Solid_Content_P gets the NaN replacement.
                If Not oneRow Is Nothing Then
                    ' Column names such as New_Soild_Content_P and Perysoft_Predicted are used
                    ' exactly as spelled and must match the table.
                    Me.New_Solid_Content_P = RenleLor5.DBController.convertDBDouble(oneRow("New_Soild_Content_P"))
                    Me.Merge_Point = RenleLor5.DBController.convertDBInteger(oneRow("Merge_Point"))
                    Me.Verysoft_Predicted = RenleLor5.DBController.convertDBBoolean(oneRow("Perysoft_Predicted"))
                End If
            End Sub

            Public Sub Accept(visitor As Visitor) Implements AcceptsVisitors.Accept
                visitor.Visit(Me)
            End Sub

        End Class

#End Region

        ''' <summary>
        ''' Types of compression estimation.
        ''' </summary>
        <Serializable()> Public Enum COMPRESSION_ESTIMATION
            ''' <summary>
            ''' Members take the implicit values 0 to 3 in declaration order, so EXPERIMENTAL is
            ''' also the default value. GetEstimationType and GetEstimationName must be updated
            ''' together when a member is added.
            ''' </summary>
            EXPERIMENTAL
            USER_INPUT
            VERYSOFT
            CLASSIC
        End Enum


    End Class

End Namespace
