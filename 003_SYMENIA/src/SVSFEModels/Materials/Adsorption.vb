' Holds per-soil material settings: a record of how saturated conductivity relates to void ratio,
' a helper that moves that record to and from the database, and a set of adsorption settings.
' ConductivityvsVoidRatio writes itself by reflecting over its own public properties into a
' REPLACE INTO statement. In cloud mode it only returns that text; otherwise it runs the statement
' and then saves its Taylor estimation. kVoidHelper runs the full save and load: it creates
' missing objects, loads the row, copies the fit method into the flux settings and rebuilds the
' lab data points. Both data classes accept visitors and copy themselves through MemberCopy.
Option Strict On
Option Compare Binary
Option Explicit On
Imports SYMENIA.SYMENIAUtilities
Imports System.ComponentModel
Imports System.Reflection

Namespace SVSFEModels.Materials


    ''' <summary>
    ''' A class used to describe the Conductivity vs Void Ratio settings for a soil material.
    ''' </summary>
    <Serializable()>
    Public Class ConductivityvsVoidRatio
        Implements AcceptsVisitors
        ' CONDUCTIVITYVSVR COLUMN NAMES
        ' SoilGUID
        ' kVoid_Test_Method
        ' kVoid_Lab_Name
        ' kVoid_Lab_Location
        ' kVoid_Lab_Notes
        ' kVoid_Test_Date
        ' kVoid_Fit_Method


        Private _SoilGUID As Guid                                       'index
        ''' <summary>
        ''' Soil_ID is a public String property, so SaveInDB writes it as a Soil_ID column alongside
        ''' the kVoid fields.
        ''' </summary>
        Private _Soil_Id As String = ""

        Private _kVoid_Test_Method As String = ""
        Private _kVoid_Lab_Name As String = ""
        Private _kVoid_Lab_Location As String = ""
        Private _kVoid_Lab_Notes As String = ""
        ''' <summary>
        ''' Left unset, this is Date.MinValue, which SaveInDB writes as '0001-01-01'.
        ''' </summary>
        Private _kVoid_Test_Date As Date
        ''' <summary>
        ''' Stored as its integer value by SaveInDB, and cast back from an integer by LoadFromDB.
        ''' </summary>
        Private _kVoid_Fit_Method As SVFlux.Permeability.SEEP_SATURATED_K_METHOD = 0

        ''' <summary>
        ''' Created eagerly so LoadFromDB and SaveInDB can use it at once. MemberCopy does not
        ''' assign it, so a copy keeps the new instance made by this initializer.
        ''' </summary>
        Private _Taylor_Estimation As SVFlux.SOIL_CONSOLIDATION_TAYLOR = New SVFlux.SOIL_CONSOLIDATION_TAYLOR()

        ''' <summary>
        ''' Empty Constructor for the ConductivityvsVoidRatio Class
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' This constructor takes in a Soil GUID and a Soil ID and constructs a Conductivity settings object
        ''' </summary>
        Public Sub New(sGUID As Guid, sID As String)
            ' LoadFromDB looks up the row by this GUID, so it must be set before loading.
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub

        ''' <summary>
        ''' Makes a copy of the object
        ''' </summary>
        Public Sub New(s As ConductivityvsVoidRatio)
            ' Field initializers run before this call, so the copy starts from defaults and then
            ' takes the source's values.
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' CType throws if obj is another type. A Nothing argument fails on the first field access.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim aCSVR As ConductivityvsVoidRatio = CType(obj, ConductivityvsVoidRatio)

            _SoilGUID = aCSVR._SoilGUID
            _Soil_Id = aCSVR._Soil_Id
            _kVoid_Fit_Method = aCSVR._kVoid_Fit_Method
            _kVoid_Lab_Location = aCSVR._kVoid_Lab_Location
            _kVoid_Lab_Name = aCSVR._kVoid_Lab_Name
            _kVoid_Lab_Notes = aCSVR._kVoid_Lab_Notes
            _kVoid_Test_Date = aCSVR._kVoid_Test_Date
            _kVoid_Test_Method = aCSVR._kVoid_Test_Method
        End Sub

        ''' <summary>
        ''' Saves the current kVoid Properties to the save file (RenleLor Database)
        ''' </summary>
        Public Function SaveInDB(ByRef SqlOutput As String, isSVCloud As Boolean) As Boolean
            Dim insertStr As String = ""
            Dim columnStr As String = ""
            Dim valuesStr As String = ""
            ' Target table for the kVoid row.
            Dim dbTableName As String = "SV5_kVoid"

            Dim timestring As String = ""
            ' Only the calendar date is written; the time of day is dropped.
            Const usForm As String = "yyyy-MM-dd"

            ' Key is the property name, which becomes the column name, so property names must
            ' match the table's columns. Value is the SQL literal text for that column.
            Dim propertiesDic As New Dictionary(Of String, String)
            Try
                Dim t As Type = GetType(ConductivityvsVoidRatio)
                ' The statement's column set comes from the class's public properties. Renaming or
                ' adding a property of a handled type changes the SQL.
                Dim propertiesArr As PropertyInfo() = t.GetProperties

                For Each aProperty As PropertyInfo In propertiesArr
                    If aProperty.PropertyType.Equals(GetType(System.Guid)) Then
                        ' GUID formatting depends on whether the target is the cloud store.
                        propertiesDic.Add(aProperty.Name, Miscelllaneous.ConvertGUIDToSql(CType(aProperty.GetValue(Me, Nothing), System.Guid), isSVCloud))
                    ElseIf aProperty.PropertyType.Equals(GetType(System.Double)) Then
                        ' Double values go through the shared numeric formatter, not the current
                        ' culture's ToString.
                        propertiesDic.Add(aProperty.Name, Miscelllaneous.ConvertDoubleToString(CDbl(aProperty.GetValue(Me, Nothing))))
                    ElseIf aProperty.PropertyType.Equals(GetType(System.DateTime)) Then
                        Dim dateTime As Date = CDate(aProperty.GetValue(Me, Nothing))
                        timestring = dateTime.ToString(usForm)
                        ' Dates are quoted as text literals.
                        propertiesDic.Add(aProperty.Name, "'" & timestring & "'")
                    ElseIf aProperty.PropertyType.Equals(GetType(System.String)) Then
                        ' Strings are escaped for the chosen target, then wrapped in single
                        ' quotes. A property holding Nothing throws on ToString, and the Catch
                        ' turns that into False.
                        propertiesDic.Add(aProperty.Name, "'" & Miscelllaneous.ConvertEscapeSequences(isSVCloud, aProperty.GetValue(Me, Nothing).ToString) & "'")
                    Else
                        If aProperty.PropertyType.Equals(GetType(Boolean)) Then     ' handle booleans.
                            ' VB's CInt turns True into -1 and False into 0, so those are the
                            ' stored values.
                            propertiesDic.Add(aProperty.Name, CInt(aProperty.GetValue(Me, Nothing)).ToString)
                        ElseIf aProperty.PropertyType.Equals(GetType(SVFlux.Permeability.SEEP_SATURATED_K_METHOD)) Then
                            ' The fit method is stored as its underlying integer. Properties of
                            ' any other type, such as Taylor_Estimation, get no entry and are left
                            ' out of the statement.
                            propertiesDic.Add(aProperty.Name, CInt(aProperty.GetValue(Me, Nothing)).ToString)
                        End If
                    End If
                Next
                insertStr = "REPLACE INTO " & dbTableName & " ("
                For Each pair As System.Collections.Generic.KeyValuePair(Of String, String) In propertiesDic
                    columnStr &= pair.Key & ","
                    valuesStr &= pair.Value & ","
                Next
                ' The trailing comma is trimmed from each list. Two entries A='x' and B=1 give
                ' "REPLACE INTO SV5_kVoid (A,B) VALUES ('x',1);". Columns and values come from one
                ' dictionary pass, so they stay aligned.
                insertStr &= columnStr.Substring(0, columnStr.Length - 1) & ") VALUES (" & valuesStr.Substring(0, valuesStr.Length - 1) & ");"

                If Not insertStr = "" Then
                    ' In cloud mode the caller receives the SQL text. Nothing is executed and the
                    ' Taylor estimation is not saved.
                    If isSVCloud Then
                        SqlOutput = insertStr
                        Return True
                    End If

                    ' The Taylor estimation is saved only after the main row is written, and its
                    ' own result is not checked.
                    If RenleLor5.DBController.Instance.DBModify(insertStr) Then
                        Me.Taylor_Estimation.SaveInDB(Me.SoilGUID)
                        Return True
                    End If
                End If
                Return False

            Catch ex As Exception
                ' Any error, including a reflection or formatting failure, is reported only as
                ' False.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Loads the kVoid values for this soil from the database
        ''' </summary>
        Public Sub LoadFromDB()
            Try
                ' The row is fetched by the current _SoilGUID.
                Dim tempTable As DataTable = RenleLor5.DBController.Instance.GetOnekVoid(_SoilGUID)
                If tempTable Is Nothing Then Exit Sub
                ' Only an exact single match is loaded. Zero or several rows leave every field as
                ' it was.
                If tempTable.Rows.Count = 1 Then

                    _kVoid_Test_Method = RenleLor5.DBController.convertDBString(tempTable.Rows(0)("kVoid_Test_Method"))
                    _kVoid_Lab_Name = RenleLor5.DBController.convertDBString(tempTable.Rows(0)("kVoid_Lab_Name"))
                    _kVoid_Lab_Location = RenleLor5.DBController.convertDBString(tempTable.Rows(0)("kVoid_Lab_Location"))
                    _kVoid_Lab_Notes = RenleLor5.DBController.convertDBString(tempTable.Rows(0)("kVoid_Lab_Notes"))
                    _kVoid_Test_Date = RenleLor5.DBController.convertDBDate(tempTable.Rows(0)("kVoid_Test_Date"))
                    ' This reverses SaveInDB's integer encoding of the enum.
                    _kVoid_Fit_Method = CType(RenleLor5.DBController.convertDBInteger(tempTable.Rows(0)("kVoid_Fit_Method")), SVFlux.Permeability.SEEP_SATURATED_K_METHOD)

                    ' Recreated if a caller set the property to Nothing. The Taylor object then
                    ' reads its own values from the same row.
                    If Me.Taylor_Estimation Is Nothing Then Me._Taylor_Estimation = New SVFlux.SOIL_CONSOLIDATION_TAYLOR()
                    Me.Taylor_Estimation.LoadFromDB(tempTable.Rows(0))
                End If
            Catch ex As Exception
            End Try
        End Sub

#Region "Public Properties"

        ''' <summary>
        ''' The GUID is the record's key in the table.
        ''' </summary>
        <Description("The Soil.GUID this SeepConsolidation object is intended to represent"), System.ComponentModel.DefaultValue(GetType(Guid), "")>
        Public Property SoilGUID() As Guid
            Get
                Return _SoilGUID
            End Get
            Set(ByVal Value As Guid)
                _SoilGUID = Value
            End Set
        End Property

        <Description("The Soil.ID this SeepConsolidation object was designed for."), System.ComponentModel.DefaultValue(GetType(String), "")>
        Public Property Soil_ID() As String
            Get
                Return _Soil_Id
            End Get
            Set(ByVal value As String)
                _Soil_Id = value
            End Set
        End Property

#End Region


#Region "kVoid Minimum Void Ratio"
        ''' <summary>
        ''' Hidden from property grids, but still public, so SaveInDB still writes it.
        ''' </summary>
        <Browsable(False)>
        Public Property kVoid_Test_Method() As String
            Get
                Return _kVoid_Test_Method
            End Get
            Set(value As String)
                _kVoid_Test_Method = value
            End Set
        End Property

        <Browsable(False)>
        Public Property kVoid_Lab_Name() As String
            Get
                Return _kVoid_Lab_Name
            End Get
            Set(value As String)
                _kVoid_Lab_Name = value
            End Set
        End Property

        <Browsable(False)>
        Public Property kVoid_Lab_Location() As String
            Get
                Return _kVoid_Lab_Location
            End Get
            Set(value As String)
                _kVoid_Lab_Location = value
            End Set
        End Property

        <Browsable(False)>
        Public Property kVoid_Lab_Notes() As String
            Get
                Return _kVoid_Lab_Notes
            End Get
            Set(value As String)
                _kVoid_Lab_Notes = value
            End Set
        End Property

        <Browsable(False)>
        Public Property kVoid_Test_Date() As Date
            Get
                Return _kVoid_Test_Date
            End Get
            Set(value As Date)
                _kVoid_Test_Date = value
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the kVoid Fit Method
        ''' </summary>
        <Browsable(False)>
        Public Property kVoid_Fit_Method() As SVFlux.Permeability.SEEP_SATURATED_K_METHOD
            Get
                Return _kVoid_Fit_Method
            End Get
            Set(value As SVFlux.Permeability.SEEP_SATURATED_K_METHOD)
                _kVoid_Fit_Method = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Estimation of Taylor Approximation for the CSVR curve
        ''' </summary>
        <Browsable(False)>
        Public Property Taylor_Estimation() As SVFlux.SOIL_CONSOLIDATION_TAYLOR
            Get
                Return _Taylor_Estimation
            End Get
            Set(value As SVFlux.SOIL_CONSOLIDATION_TAYLOR)
                _Taylor_Estimation = value
            End Set
        End Property

        ''' <summary>
        ''' Double dispatch: the visitor receives this object with its concrete type.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#Region "Shared Functions"
        ''' <summary>
        ''' Given a string return the enumeration Value
        ''' </summary>
        Public Shared Function GetEstimationType(ByVal theStringName As String) As CONDUCTIVITYVSVR_ESTIMATION
            ' Matching is exact and case-sensitive under Option Compare Binary. An unmatched
            ' string leaves the Select without a Return, so the function yields the enum's
            ' default, 0, which is EXPERIMENTAL.
            Select Case theStringName
                Case "Laboratory data"
                    Return CONDUCTIVITYVSVR_ESTIMATION.EXPERIMENTAL
                Case "User Input"
                    Return CONDUCTIVITYVSVR_ESTIMATION.USER_INPUT
                Case "Taylor Estimation"
                    Return CONDUCTIVITYVSVR_ESTIMATION.TAYLOR
            End Select
        End Function
        ''' <summary>
        ''' Given a enumeration value return the string name
        ''' </summary>
        Public Shared Function GetEstimationName(ByVal theID As CONDUCTIVITYVSVR_ESTIMATION) As String
            ' This is the inverse of GetEstimationType. Any value outside the three members shows
            ' an error box and returns an empty string.
            Select Case theID
                Case CONDUCTIVITYVSVR_ESTIMATION.EXPERIMENTAL
                    Return "Laboratory data"
                Case CONDUCTIVITYVSVR_ESTIMATION.USER_INPUT
                    Return "User Input"
                Case CONDUCTIVITYVSVR_ESTIMATION.TAYLOR
                    Return "Taylor Estimation"
                Case Else
                    MessageBox.Show("WrongEstimationTypeID", "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return ""
            End Select
        End Function

#End Region


#Region "Public Enumerations"
        ''' <summary>
        ''' The values are 0, 1 and 2 in declaration order.
        ''' </summary>
        <Serializable()>
        Public Enum CONDUCTIVITYVSVR_ESTIMATION
            ''' <summary>
            ''' Experimental
            ''' </summary>
            EXPERIMENTAL = 0
            ''' <summary>
            ''' USER_INPUT
            ''' </summary>
            USER_INPUT
            ''' <summary>
            ''' TAYLOR
            ''' </summary>
            TAYLOR
        End Enum

#End Region

    End Class


    Public Class kVoidHelper
        ''' <summary>
        ''' Saves in this order: the kVoid row (never the cloud path), then the consolidation
        ''' settings, then the lab data. Nothing or a missing kVoid returns False before any write.
        ''' </summary>
        Public Shared Function SaveOnekVoidRecord(ByVal aSoil As OneSoil) As Boolean
            If aSoil Is Nothing Then Return False
            If aSoil.kVoid Is Nothing Then Return False
            Try
                With aSoil.kVoid
                    Dim SQLreturn As String = ""
                    If .SaveInDB(SQLreturn, False) Then
                        If aSoil.SoilSettings_Seep_Consolidation IsNot Nothing Then aSoil.SoilSettings_Seep_Consolidation.SaveInDB(aSoil.SoilGUID)
                        ' If the consolidation settings are Nothing, this access throws and the
                        ' Catch returns False, even though the kVoid row was already written.
                        If aSoil.SoilSettings_Seep_Consolidation.SatKAsVrData IsNot Nothing Then
                            ' Lab data is replaced wholesale. The old rows are deleted, and new
                            ' rows are inserted only if the delete reports success.
                            If RenleLor5.DBController.Instance.DeletekVoidLabData(aSoil.SoilGUID) Then
                                RenleLor5.DBController.Instance.InsertkVoidLabData(aSoil)
                            End If
                        End If
                        ' True reflects only the kVoid row save. The consolidation and lab data
                        ' results are not checked.
                        Return True
                    End If
                End With
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fills a soil's kVoid, consolidation settings and lab data points from the database,
        ''' creating any missing holder objects first.
        ''' </summary>
        Public Shared Function GetOnekVoidRecord(ByVal aSoil As OneSoil) As Boolean
            Try
                If aSoil Is Nothing Then Return False
                ' An empty GUID is rejected, because every later lookup is keyed on it.
                If aSoil.SoilGUID = Nothing Then Return False
                If aSoil.SoilGUID = Guid.Empty Then Return False

                ' The soil's GUID and ID are used so that LoadFromDB finds the right row.
                If aSoil.kVoid Is Nothing Then aSoil.kVoid = New Materials.ConductivityvsVoidRatio(aSoil.SoilGUID, aSoil.SoilID)

                ' Created here because the rest of the method writes into it unconditionally.
                If aSoil.SoilSettings_Seep_Consolidation Is Nothing Then
                    aSoil.SoilSettings_Seep_Consolidation = New SVFlux.SOIL_SEEP_CONSOLIDATION
                End If

                'Consolidation Settings
                With aSoil.kVoid
                    .LoadFromDB()
                    ' Copies the loaded fit method into the flux settings, so both stay consistent
                    ' after a load.
                    aSoil.SoilSettings_SVFlux.SatConductivityMethod = .kVoid_Fit_Method
                End With
                'Consolidation Data
                Dim tempTable As DataTable = RenleLor5.DBController.Instance.GetOnekVoid(aSoil.SoilGUID)
                ' Exit Function without a Return value yields False.
                If tempTable Is Nothing Then Exit Function

                If tempTable.Rows.Count = 1 Then
                    aSoil.SoilSettings_Seep_Consolidation.LoadFromDB(tempTable.Rows(0))
                End If


                tempTable = RenleLor5.DBController.Instance.GetkVoidLabData(aSoil.SoilGUID)
                ' Cleared before refilling, so stale points never survive a reload. If the query
                ' returns Nothing, the list is simply left empty.
                aSoil.SoilSettings_Seep_Consolidation.SatKAsVrData.Clear()
                If Not (tempTable Is Nothing) Then
                    If tempTable.Rows.Count > 0 Then
                        For i As Integer = 0 To tempTable.Rows.Count - 1
                            ' Each row adds one point: the void ratio as the key and the
                            ' conductivity as the value, in row order.
                            aSoil.SoilSettings_Seep_Consolidation.AddSatKData(
                                RenleLor5.DBController.convertDBSingle(tempTable.Rows(i)("hydeeVoid_Ratio")),
                                RenleLor5.DBController.convertDBSingle(tempTable.Rows(i)("hydeeConductivity")))
                        Next
                    End If
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Retrieve Experimental Data from Lab data for Consolidation
        ''' </summary>
        ''' <param name="aConsolidation">Consolidation of a soil</param>
        ''' <param name="xvalues">void ratio</param>
        ''' <param name="yvalues">kx</param>
        Public Shared Sub GetkVoidExperimentalData(ByVal aConsolidation As SYMENIA.SVSFEModels.Materials.SVFlux.SOIL_SEEP_CONSOLIDATION,
                                             ByRef xvalues As List(Of Double), ByRef yvalues As List(Of Double))
            ' The lists are cleared first, so every early exit still leaves the caller with empty
            ' lists. Both must already exist, because they are only cleared, not replaced.
            xvalues.Clear()
            yvalues.Clear()

            If aConsolidation Is Nothing Then Exit Sub
            If aConsolidation.SatKAsVrData Is Nothing OrElse aConsolidation.SatKAsVrData.Count = 0 Then Exit Sub

            Dim kx As Double
            Dim Void As Double
            ' KeyValue holds the void ratio and VarValue holds the conductivity. Both lists grow
            ' together, so xvalues(i) pairs with yvalues(i).
            For Each aData As TimeSerialData In aConsolidation.SatKAsVrData
                Void = CDbl(aData.KeyValue)
                kx = CDbl(aData.VarValue)

                xvalues.Add(Void)
                yvalues.Add(kx)
            Next

        End Sub

    End Class

    ''' <summary>
    ''' Adsorption Class
    ''' </summary>
    <Serializable()>
    Public Class Adsorption
        Implements AcceptsVisitors


        Private _SoilGUID As Guid                   'index
        Private _Soil_Id As String = ""

        Private _Adsorption_Test_Method As String = ""
        Private _Adsorption_Technician As String = ""
        Private _Adsorption_Lab_Notes As String = ""
        ''' <summary>
        ''' Defaults to the moment the object is created.
        ''' </summary>
        Private _Adsorption_Test_Date As Date = Date.Now
        ''' <summary>
        ''' Linear is the default, matching the DefaultValue on Model_Type.
        ''' </summary>
        Private _Model_Type As ChemFlux.ChemModelSettings.ADSORPTION_METHOD = ChemFlux.ChemModelSettings.ADSORPTION_METHOD.Linear 'Linear, Langmuir, Freundlich, ConstSuc

        ''' <summary>
        ''' Affinity constant (L3/M)
        ''' </summary>
        Private _c As Double = 1 'affinity constant (L3/M)
        ''' <summary>
        ''' The initial temperature is 23.
        ''' </summary>
        Private _Adsorption_Temperature As Double = 23
        ''' <summary>
        ''' The initial constant suction is 1.
        ''' </summary>
        Private _ConstSuction As Double = 1

        Public Sub New()
        End Sub

        ''' <summary>
        ''' This constructor takes in a Soil GUID and a Soil ID and constructs an Adsorption settings object
        ''' </summary>
        Public Sub New(sGUID As Guid, sID As String)
            _SoilGUID = sGUID
            _Soil_Id = sID
        End Sub

        ''' <summary>
        ''' Makes a copy of the object
        ''' </summary>
        Public Sub New(s As Adsorption)
            MemberCopy(s)
        End Sub

        ''' <summary>
        ''' Copies every field except _ConstSuction, so an object built with the copy constructor
        ''' keeps ConstSuction at 1.
        ''' </summary>
        Public Sub MemberCopy(obj As Object)
            Dim aCSVR As Adsorption = CType(obj, Adsorption)

            _SoilGUID = aCSVR._SoilGUID
            _Soil_Id = aCSVR._Soil_Id
            _Adsorption_Test_Method = aCSVR._Adsorption_Test_Method
            _Adsorption_Technician = aCSVR._Adsorption_Technician
            _Adsorption_Lab_Notes = aCSVR._Adsorption_Lab_Notes
            _Adsorption_Test_Date = aCSVR._Adsorption_Test_Date
            _Model_Type = aCSVR._Model_Type
            _c = aCSVR._c
            _Adsorption_Temperature = aCSVR._Adsorption_Temperature
        End Sub

        ''' <summary>
        ''' Double dispatch: the visitor receives this object with its concrete type.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#Region "Public Properties"

        <Description("The Soil.GUID this AdsorptionSettings object is intended to represent"), System.ComponentModel.DefaultValue(GetType(Guid), "")>
        Public Property SoilGUID() As Guid
            Get
                Return _SoilGUID
            End Get
            Set(ByVal Value As Guid)
                _SoilGUID = Value
            End Set
        End Property

        <Description("The Soil.ID this AdsorptionSettings object was designed for."), System.ComponentModel.DefaultValue(GetType(String), "")>
        Public Property Soil_ID() As String
            Get
                Return _Soil_Id
            End Get
            Set(ByVal value As String)
                _Soil_Id = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the kVoid properties, the adsorption fields are shown in property grids.
        ''' </summary>
        <Browsable(True)>
        Public Property Adsorption_Test_Method() As String
            Get
                Return _Adsorption_Test_Method
            End Get
            Set(value As String)
                _Adsorption_Test_Method = value
            End Set
        End Property

        <Browsable(True)>
        Public Property Adsorption_Technician() As String
            Get
                Return _Adsorption_Technician
            End Get
            Set(value As String)
                _Adsorption_Technician = value
            End Set
        End Property

        <Browsable(True)>
        Public Property Adsorption_Lab_Notes() As String
            Get
                Return _Adsorption_Lab_Notes
            End Get
            Set(value As String)
                _Adsorption_Lab_Notes = value
            End Set
        End Property

        <Browsable(True)>
        Public Property Adsorption_Test_Date() As Date
            Get
                Return _Adsorption_Test_Date
            End Get
            Set(value As Date)
                _Adsorption_Test_Date = value
            End Set
        End Property

        <Browsable(True), DefaultValue(GetType(ChemFlux.ChemModelSettings.ADSORPTION_METHOD), "Linear")>
        Public Property Model_Type() As ChemFlux.ChemModelSettings.ADSORPTION_METHOD
            Get
                Return _Model_Type
            End Get
            Set(value As ChemFlux.ChemModelSettings.ADSORPTION_METHOD)
                _Model_Type = value
            End Set
        End Property

        <Browsable(True),
        Description("Affinity constant (L3/M)"),
        DefaultValue(GetType(Double), "1"),
        TypeConverter(GetType(DoubleToString)),
        [ReadOnly](False)>
        Public Property c() As Double
            Get
                Return _c
            End Get
            Set(ByVal value As Double)
                ' The value is stored first. Anything Validator.IsValidDouble rejects is then
                ' replaced by 0, so the field never keeps a rejected number.
                _c = value
                ' validating the value
                If Validator.IsValidDouble(_c) = False Then
                    _c = 0
                End If
            End Set
        End Property

        <Browsable(True),
        Description("Adsorption Temperature"),
        DefaultValue(GetType(Double), "1"),
        TypeConverter(GetType(DoubleToString)),
        [ReadOnly](False)>
        Public Property Adsorption_Temperature() As Double
            Get
                Return _Adsorption_Temperature
            End Get
            Set(ByVal value As Double)
                ' Same store-then-validate rule as c: a rejected value becomes 0.
                _Adsorption_Temperature = value
                ' validating the value
                If Validator.IsValidDouble(_Adsorption_Temperature) = False Then
                    _Adsorption_Temperature = 0
                End If
            End Set
        End Property

        ''' <summary>
        ''' ConstSuction
        ''' </summary>
        <Browsable(True), TypeConverter(GetType(DoubleToString)), [ReadOnly](False)>
        Public Property ConstSuction() As Double
            Get
                Return _ConstSuction
            End Get
            Set(ByVal value As Double)
                ' Same store-then-validate rule: a rejected value becomes 0.
                _ConstSuction = value
                ' validating the value
                If Validator.IsValidDouble(_ConstSuction) = False Then
                    _ConstSuction = 0
                End If
            End Set
        End Property

#End Region

    End Class

End Namespace
