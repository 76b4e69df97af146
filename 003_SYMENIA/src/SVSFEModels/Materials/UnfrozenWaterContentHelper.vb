' Translates unfrozen-water-content enums into display text and back, and moves a soil's
' unfrozen-water data between the database, through DBController, and its OneSoil object. The two
' lab-data loaders clear and refill parallel temperature/water-content lists on SoilData.
' LoadOneUnfrozenFromDB fills UnfrozenWaterContent and hands the same row to its Black PTF,
' cooling-fit and warming-fit sub-models. SaveOneUnfrozenInDB builds a REPLACE INTO statement by
' reflecting over UnfrozenWaterContent's properties. It then either runs that statement and saves
' each sub-model, or, in cloud mode, returns only the statement text. SpecificHeat is a separate
' serializable record of a soil's specific-heat test details that accepts visitors.
Imports System.Data.SQLite
Imports SYMENIA.SVSFEModels.Materials.SVHeat
Imports SYMENIA.SVSFEModels.Materials.UnfrozenWaterContent
Imports SYMENIA.RenleLor5

Namespace SVSFEModels.Materials

    ''' <summary>
    ''' Holds only Shared members and keeps no state of its own; every method works on the OneSoil
    ''' or value passed in.
    ''' </summary>
    Public Class UnfrozenWaterContentHelper

        Public Shared Function GetUnfrozenMethodTitle(ByVal UnfrozenMethod As SFCC_METHOD) As String

            ' Only the laboratory data methods are passed through the translator. Any other value not listed
            ' returns an empty string.
            Select Case UnfrozenMethod
                Case SFCC_METHOD.None
                    Return "None"
                Case SFCC_METHOD.LaboratoryData
                    ' The translated lab-data text gets " Cooling" appended, while the warming key
                    ' is returned as translated with nothing added.
                    Return GlobalSettings.Language.Translate("TR_LaboratoryData") + " Cooling"
                Case SFCC_METHOD.COOLING_FIT
                    Return "Cooling Fit"
                Case SFCC_METHOD.WARMING_FIT
                    Return "Warming Fit"
                Case SFCC_METHOD.LaboratoryDataWarming
                    Return GlobalSettings.Language.Translate("TR_LaboratoryDataWarming")
                Case Else
                    Return ""
            End Select

        End Function

        ''' <summary>
        ''' These exact strings are the ones GetEstimationType matches, so changing a name here
        ''' without changing it there stops that name from converting back.
        ''' </summary>
        Public Shared Function GetEstimationName(ByVal theID As UNFROZEN_SOURCE) As String
            Select Case theID
                Case UNFROZEN_SOURCE.EXPERIMENTAL
                    Return "Laboratory data"
                Case UNFROZEN_SOURCE.USER_INPUT
                    Return "User Input"
                Case UNFROZEN_SOURCE.BLACK_COOLING_PTF
                    Return "Black Cooling PTF"
                Case UNFROZEN_SOURCE.BLACK_WARMING_PTF
                    Return "Black Warming PTF"
                Case Else
                    ' An unknown source shows a modal error box before returning an empty string,
                    ' so the call waits for the user to dismiss it.
                    MessageBox.Show("WrongEstimationTypeID", "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    Return ""
            End Select
        End Function

        ''' <summary>
        ''' Inverse of GetEstimationName, matching on the exact text. A name with no Case falls out
        ''' of the Select, and the function returns the default value of UNFROZEN_SOURCE, the enum's
        ''' zero value.
        ''' </summary>
        Public Shared Function GetEstimationType(ByVal NAME As String) As UNFROZEN_SOURCE
            Select Case NAME
                Case "Laboratory data"
                    Return UNFROZEN_SOURCE.EXPERIMENTAL
                Case "User Input"
                    Return UNFROZEN_SOURCE.USER_INPUT
                Case "Black Cooling PTF"
                    Return UNFROZEN_SOURCE.BLACK_COOLING_PTF
                Case "Black Warming PTF"
                    Return UNFROZEN_SOURCE.BLACK_WARMING_PTF
            End Select
        End Function

#Region " DB options "

        ''' <summary>
        ''' Ensures SoilData and both lists exist, empties them, then refills them from the rows
        ''' stored for SoilGUID. The lists stay parallel: entry i of frocTemperature pairs with
        ''' entry i of frocUnfrozen_VWC, so 3 rows give 3 entries in each.
        ''' </summary>
        Public Shared Function GetUnfrozenCoolingLabData(aSoil As OneSoil) As Boolean
            If aSoil.SoilData Is Nothing Then
                aSoil.SoilData = New Soil_Data
            End If
            If aSoil.SoilData.frocTemperature Is Nothing Then
                aSoil.SoilData.frocTemperature = New List(Of Double)
            End If
            If aSoil.SoilData.frocUnfrozen_VWC Is Nothing Then
                aSoil.SoilData.frocUnfrozen_VWC = New List(Of Double)
            End If

            'clear the lists in case there are some old values there...
            aSoil.SoilData.frocTemperature.Clear()
            ' Clearing happens before the query, so the lists end up empty when the query returns
            ' Nothing or no rows.
            aSoil.SoilData.frocUnfrozen_VWC.Clear()

            Dim theTable As DataTable = SYMENIA.RenleLor5.DBController.Instance.GetUnfrozenCoolingLabData(aSoil.SoilGUID)
            If theTable IsNot Nothing Then
                If theTable.Rows.Count > 0 Then
                    For i = 0 To theTable.Rows.Count - 1
                        aSoil.SoilData.frocTemperature.Add(SYMENIA.RenleLor5.DBController.convertDBDouble(theTable.Rows(i).Item("frocTemperature")))
                        aSoil.SoilData.frocUnfrozen_VWC.Add(SYMENIA.RenleLor5.DBController.convertDBDouble(theTable.Rows(i).Item("frocUnfrozen_VWC")))
                    Next

                End If
            End If

            ' True means a table came back, even an empty one; False only when the query returned
            ' Nothing.
            Return theTable IsNot Nothing

        End Function

        ''' <summary>
        ''' Warming counterpart of GetUnfrozenCoolingLabData, with the same steps and return rule,
        ''' reading the frow columns into the frow lists.
        ''' </summary>
        Public Shared Function GetUnfrozenWarmingLabData(aSoil As OneSoil) As Boolean

            If aSoil.SoilData Is Nothing Then
                aSoil.SoilData = New Soil_Data
            End If
            If aSoil.SoilData.frowTemperature Is Nothing Then
                aSoil.SoilData.frowTemperature = New List(Of Double)
            End If
            If aSoil.SoilData.frowUnfrozen_VWC Is Nothing Then
                aSoil.SoilData.frowUnfrozen_VWC = New List(Of Double)
            End If

            'clear the lists in case there are some old values there...
            aSoil.SoilData.frowTemperature.Clear()
            aSoil.SoilData.frowUnfrozen_VWC.Clear()

            Dim theTable As DataTable = SYMENIA.RenleLor5.DBController.Instance.GetUnfrozenWarmingLabData(aSoil.SoilGUID)
            If theTable IsNot Nothing Then
                If theTable.Rows.Count > 0 Then
                    For i = 0 To theTable.Rows.Count - 1
                        aSoil.SoilData.frowTemperature.Add(SYMENIA.RenleLor5.DBController.convertDBDouble(theTable.Rows(i).Item("frowTemperature")))
                        aSoil.SoilData.frowUnfrozen_VWC.Add(SYMENIA.RenleLor5.DBController.convertDBDouble(theTable.Rows(i).Item("frowUnfrozen_VWC")))
                    Next
                End If
            End If

            Return theTable IsNot Nothing
        End Function

        Public Shared Function LoadOneUnfrozenFromDB(ByVal aSoil As OneSoil) As Boolean

            Try
                If aSoil Is Nothing Then
                    Return False
                End If

                If aSoil.UnfrozenWaterContent Is Nothing Then
                    ' This object is created before the query, so a soil can be left holding a new
                    ' default UnfrozenWaterContent even when the method returns False.
                    aSoil.UnfrozenWaterContent = New UnfrozenWaterContent(aSoil.SoilGUID, aSoil.SoilID)
                End If

                Dim theTable As DataTable = SYMENIA.RenleLor5.DBController.Instance.GetOneUnfrozen(aSoil.SoilGUID)
                If theTable Is Nothing Then Return False
                ' Exactly one row is required; zero or several rows for the GUID return False
                ' before any field is overwritten.
                If theTable.Rows.Count <> 1 Then Return False

                aSoil.UnfrozenWaterContent.Unfrozen_Test_Method = SYMENIA.RenleLor5.DBController.convertDBString(theTable.Rows(0).Item("Unfrozen_Test_Method"))
                aSoil.UnfrozenWaterContent.Unfrozen_Technician = SYMENIA.RenleLor5.DBController.convertDBString(theTable.Rows(0).Item("Unfrozen_Technician"))
                aSoil.UnfrozenWaterContent.Unfrozen_Lab_Notes = SYMENIA.RenleLor5.DBController.convertDBString(theTable.Rows(0).Item("Unfrozen_Lab_Notes"))
                aSoil.UnfrozenWaterContent.Unfrozen_Test_Date = SYMENIA.RenleLor5.DBController.convertDBDate(theTable.Rows(0).Item("Unfrozen_Test_Date"))

                aSoil.UnfrozenWaterContent.Unfrozen_Fit_Method = SYMENIA.RenleLor5.DBController.convertDBInteger(theTable.Rows(0).Item("Unfrozen_Fit_Method"))
                aSoil.UnfrozenWaterContent.Unfrozen_Parameter = SYMENIA.RenleLor5.DBController.convertDBDouble(theTable.Rows(0).Item("Unfrozen_Parameter"))

                If aSoil.UnfrozenWaterContent.Unfrozen_Black_PTF Is Nothing Then
                    aSoil.UnfrozenWaterContent.Unfrozen_Black_PTF = New UnfrozenWaterBlack
                End If
                ' All three sub-models are handed the same row to LoadFromDB, and each is created
                ' first if absent.
                aSoil.UnfrozenWaterContent.Unfrozen_Black_PTF.LoadFromDB(theTable.Rows(0))

                If aSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit Is Nothing Then
                    aSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit = New UnfrozenWaterCoolingFit
                End If
                aSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.LoadFromDB(theTable.Rows(0))

                If aSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit Is Nothing Then
                    aSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit = New UnfrozenWaterWarmingFit
                End If
                aSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.LoadFromDB(theTable.Rows(0))

                ' An exception jumps to the empty Catch and leaves the function without a Return,
                ' which yields the Boolean default False. Fields assigned before the exception
                ' keep their new values.
                Return True

            Catch ex As Exception
            End Try


        End Function

        ''' <summary>
        ''' Locally this runs the statement and, only if that succeeds, has each sub-model save
        ''' itself under SoilGUID. With isSVCloud it runs nothing and passes the statement back
        ''' through SqlOutput.
        ''' </summary>
        Public Shared Function SaveOneUnfrozenInDB(ByVal aSoil As OneSoil, isSVCloud As Boolean, ByRef SqlOutput As String) As Boolean

            If aSoil Is Nothing OrElse aSoil.UnfrozenWaterContent Is Nothing Then
                Return False
            End If

            'e.g REPLACE INTO table1 (column1, column 2,...) VALUES(value1, value2,...);

            Dim SqliteStatement = ""
            Dim FieldSegment = ""
            Dim ValueSegment = ""
            Dim tableName = "SV5_Unfrozen"
            Dim dateStr = ""

            Dim PropertyList As New Dictionary(Of String, String)

            Try

                'get the member variable that need to be saved to DB
                Dim props As System.Reflection.PropertyInfo() = GetType(UnfrozenWaterContent).GetProperties()

                ' Properties whose type is not tested below, such as the sub-model objects, are
                ' left out of the statement and are written by their own SaveInDB calls.
                For Each pi As System.Reflection.PropertyInfo In props
                    If pi.PropertyType.Equals(GetType(System.Guid)) Then
                        ' isSVCloud is passed on, so the GUID literal is formatted according to
                        ' the target mode.
                        PropertyList.Add(pi.Name, SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertGUIDToSql(CType(pi.GetValue(aSoil.UnfrozenWaterContent), System.Guid), isSVCloud))
                    ElseIf pi.PropertyType.Equals(GetType(Double)) Then
                        ' NaN is not a valid SQL literal, so a NaN value is written as Null.
                        PropertyList.Add(pi.Name, SYMENIA.SYMENIAUtilities.Miscelllaneous.ConvertDoubleToString(CType(pi.GetValue(aSoil.UnfrozenWaterContent), Double)).Replace("NaN", "Null"))
                    ElseIf pi.PropertyType.Equals(GetType(Date)) Then
                        Dim theDate As Date = CType(pi.GetValue(aSoil.UnfrozenWaterContent), Date)
                        ' Only the calendar date is written; the time of day is dropped.
                        dateStr = theDate.ToString("yyyy-MM-dd")
                        PropertyList.Add(pi.Name, "'" + dateStr + "'")
                    ElseIf pi.PropertyType.Equals(GetType(String)) Then
                        ' Embedded single quotes are doubled, so it's becomes 'it''s'. A String
                        ' property holding Nothing makes ToString throw, and the Catch then
                        ' returns False.
                        PropertyList.Add(pi.Name, "'" + pi.GetValue(aSoil.UnfrozenWaterContent).ToString.Replace("'", "''") + "'")
                    ElseIf pi.PropertyType.Equals(GetType(Boolean)) Then
                        ' VB's CInt maps True to -1 and False to 0, so a set flag is stored as -1.
                        PropertyList.Add(pi.Name, CInt(pi.GetValue(aSoil.UnfrozenWaterContent)).ToString)
                    ElseIf pi.PropertyType.Equals(GetType(SFCC_METHOD)) Then
                        ' The enum is written as its underlying integer value.
                        PropertyList.Add(pi.Name, CInt(pi.GetValue(aSoil.UnfrozenWaterContent)).ToString)
                    End If
                Next

                SqliteStatement = "REPLACE INTO " + tableName + " ("

                ' Keys and values are appended in the same pass, so the n-th column name always
                ' lines up with the n-th value whatever order the dictionary yields.
                For Each _kvp As KeyValuePair(Of String, String) In PropertyList
                    FieldSegment = FieldSegment + _kvp.Key + ","
                    ValueSegment = ValueSegment + _kvp.Value + ","
                Next

                ' Substring drops the trailing comma, turning "a,b," into "a,b". With no collected
                ' properties the length is 0, so Substring(0, -1) throws and the Catch returns
                ' False.
                SqliteStatement = SqliteStatement + FieldSegment.Substring(0, FieldSegment.Length - 1) + ") VALUES (" + ValueSegment.Substring(0, ValueSegment.Length - 1) + ");"
                If SqliteStatement <> "" Then
                    If isSVCloud Then
                        ' Cloud mode stops here: nothing is executed and the sub-models are not
                        ' saved, so the caller receives only the main statement text.
                        SqlOutput = SqliteStatement
                        Return True
                    Else
                        ' If DBModify reports failure, none of the sub-models is saved and
                        ' execution falls through to Return False.
                        If SYMENIA.RenleLor5.DBController.Instance.DBModify(SqliteStatement) Then
                            If aSoil.UnfrozenWaterContent.Unfrozen_Black_PTF IsNot Nothing Then
                                aSoil.UnfrozenWaterContent.Unfrozen_Black_PTF.SaveInDB(aSoil.SoilGUID)
                            End If

                            If aSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit IsNot Nothing Then
                                aSoil.UnfrozenWaterContent.Unfrozen_Cooling_Fit.SaveInDB(aSoil.SoilGUID)
                            End If

                            If aSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit IsNot Nothing Then
                                aSoil.UnfrozenWaterContent.Unfrozen_Warming_Fit.SaveInDB(aSoil.SoilGUID)
                            End If

                            Return True
                        End If
                    End If
                End If

                Return False

            Catch ex As Exception

                Return False

            End Try


        End Function

#End Region

    End Class

    ''' <summary>
    ''' Serializable holder for a soil's specific-heat test details, with a copy constructor and a
    ''' visitor hook.
    ''' </summary>
    <Serializable()>
    Public Class SpecificHeat
        Implements AcceptsVisitors

        Private _SoilGUID As Guid

        Private _Soil_Id As String = ""

        Private _Specific_Test_Method As String = ""

        Private _Specific_Technician As String = ""

        Private _Specific_Lab_Notes As String = ""

        ''' <summary>
        ''' Defaults to the moment the object is constructed rather than to an empty date.
        ''' </summary>
        Private _Specific_Test_Date As Date = Date.Now
        Private _Specific_Fit_type As SVFlux.SWCC.SWCC_METHOD = SVFlux.SWCC.SWCC_METHOD.PeltatraAndXing

        ''' <summary>
        ''' Holds Double.MinValue after the setter has been given NaN or negative infinity.
        ''' </summary>
        Private _SH_of_Soil As Double = 0

        Private _Specific_Test As Boolean = False

        Private _Specific_Predicted As Boolean = False

        Public Sub New()

        End Sub

        Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub

        Public Sub New(ByVal s As SpecificHeat)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Copies every field from obj, which must be a SpecificHeat, or CType throws
        ''' InvalidCastException; a Nothing argument makes the first field read throw.
        ''' </summary>
        Public Sub MemberCopy(ByVal obj As Object)
            Dim s As SpecificHeat
            s = CType(obj, SpecificHeat)
            _SoilGUID = s._SoilGUID
            _Soil_Id = s._Soil_Id
            _Specific_Test_Method = s._Specific_Test_Method
            _Specific_Lab_Notes = s._Specific_Lab_Notes
            _Specific_Technician = s._Specific_Technician
            _Specific_Test_Date = s._Specific_Test_Date
            _Specific_Fit_type = s._Specific_Fit_type


            _SH_of_Soil = s._SH_of_Soil

            _Specific_Test = s._Specific_Test
            _Specific_Predicted = s._Specific_Predicted
        End Sub

        Public Property SoilGUID As Guid
            Get
                Return _SoilGUID
            End Get
            Set(ByVal value As Guid)
                _SoilGUID = value
            End Set
        End Property

        Public Property Soil_ID As String
            Get
                Return _Soil_Id
            End Get
            Set(ByVal value As String)
                _Soil_Id = value
            End Set
        End Property

        Public Property Specific_Test_Method As String
            Get
                Return _Specific_Test_Method
            End Get
            Set(ByVal value As String)
                _Specific_Test_Method = value
            End Set
        End Property

        Public Property Specific_Technician As String
            Get
                Return _Specific_Technician
            End Get
            Set(ByVal value As String)
                _Specific_Technician = value
            End Set
        End Property

        Public Property Specific_Lab_Notes As String
            Get
                Return _Specific_Lab_Notes
            End Get
            Set(ByVal value As String)
                _Specific_Lab_Notes = value
            End Set
        End Property

        Public Property Specific_Test_Date As Date
            Get
                Return _Specific_Test_Date
            End Get
            Set(ByVal value As Date)
                _Specific_Test_Date = value
            End Set
        End Property

        Public Property Specific_Fit_Type As SVFlux.SWCC.SWCC_METHOD
            Get
                Return _Specific_Fit_type
            End Get
            Set(ByVal value As SVFlux.SWCC.SWCC_METHOD)
                _Specific_Fit_type = value
            End Set
        End Property


        Public Property SH_of_Soil As Double
            Get
                Return _SH_of_Soil
            End Get
            Set(ByVal value As Double)
                _SH_of_Soil = value
                ' The value is stored first and replaced only when invalid. Setting NaN or
                ' negative infinity leaves _SH_of_Soil at Double.MinValue, while 1.2 is kept as
                ' 1.2.
                If Not IsDoubleValueValid(value) Then
                    _SH_of_Soil = Double.MinValue
                End If
            End Set
        End Property

        Public Function IsDoubleValueValid(d As Double) As Boolean
            ' Every finite number and positive infinity pass the comparison, and only negative
            ' infinity fails it; NaN is rejected by the explicit IsNaN test.
            Return Not Double.IsNaN(d) AndAlso d >= Double.MinValue
        End Function

        Public Property Specific_Test As Boolean
            Get
                Return _Specific_Test
            End Get
            Set(ByVal value As Boolean)
                _Specific_Test = value
            End Set
        End Property

        Public Property Specific_Predicted As Boolean
            Get
                Return _Specific_Predicted
            End Get
            Set(ByVal value As Boolean)
                _Specific_Predicted = value
            End Set
        End Property

        ''' <summary>
        ''' Hands this object to visitor.Visit, so the operation performed is chosen by the visitor
        ''' rather than by SpecificHeat.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class

End Namespace
