Imports System.Reflection
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous


Namespace SVSFEModels.EvneRa.Common
    ''' <summary>
    ''' Holds the lab record of one triaxial shear test for a soil, keyed by the soil's GUID and ID.
    ''' Every numeric field uses Double.MinValue to mean "no value", and every string field starts
    ''' as an empty string. It takes part in the Materials visitor scheme through Accept.
    ''' </summary>
    <Serializable()>
    Public Class ShearTriaxial
        Implements SYMENIA.SVSFEModels.Materials.AcceptsVisitors

#Region "Triaxial test data - Explore this potential"

        ' Lab Data section
        ' Linked to SoilID (not Soil_Model_Name) and an activated test number
        Private _SoilGUID As Guid = Guid.Empty
        Private _SoilID As String = ""
        Private _Triaxial_Test_Method As String = ""
        Private _Triaxial_Technician As String = ""
        Private _Triaxial_Lab_Notes As String = ""
        ''' <summary>
        ''' DateTime.Now is read when each instance is built, so a record whose date is never set
        ''' carries its creation time rather than an empty date.
        ''' </summary>
        Private _Triaxial_Test_Date As DateTime = DateTime.Now       'may be a problem
        ''' <summary>
        ''' Double.MinValue marks a numeric result that has not been entered. The Double property
        ''' setters below write this same marker back whenever they receive NaN or negative
        ''' infinity.
        ''' </summary>
        Private _Triaxial_Effective_Angle As Double = Double.MinValue
        Private _Triaxial_Effective_Cohesion As Double = Double.MinValue
        Private _Triaxial_Specimen_Height As Double = Double.MinValue
        Private _Triaxial_Specimen_Diameter As Double = Double.MinValue
        Private _Triaxial_Failure_Mode As String = ""
        Private _Triaxial_Error As Double = Double.MinValue
        Private _Triaxial_Unsat_Error As Double = Double.MinValue
        Private _Triaxial_Water_Content_Before As Double = Double.MinValue
        Private _Triaxial_Water_Content_After As Double = Double.MinValue
        Private _Triaxial_Dry_Density As Double = Double.MinValue
        Private _Shear_Parameter As Double = Double.MinValue
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Leaves every field at its initial value: an empty GUID, empty strings, Double.MinValue
        ''' for numbers and the construction time as the test date.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Links a new, otherwise empty record to a soil; the lab fields stay at their "no value"
        ''' defaults.
        ''' </summary>
        Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
            _SoilGUID = sGUID
            _SoilID = sID
        End Sub

        ''' <summary>
        ''' Carries only the soil identity and Shear_Parameter over from a direct shear record. All
        ''' the Triaxial_* fields keep their defaults, so the triaxial results are not copied from
        ''' the shear box.
        ''' </summary>
        Public Sub New(ByVal s As DirectShear)
            _SoilGUID = s.SoilGUID
            _SoilID = s.Soil_ID
            _Shear_Parameter = s.Shear_Parameter
        End Sub
        ''' <summary>
        ''' Overwrites every field of this instance with the values read through the properties of
        ''' another ShearTriaxial. The cast throws InvalidCastException for any other type, and
        ''' passing Nothing fails at the first property read. Values that were stored as sentinels
        ''' come across unchanged, because each value is already valid or Double.MinValue.
        ''' </summary>
        Public Sub MemberCopy(ByVal obj As Object)
            Dim soil = CType(obj, ShearTriaxial)
            _SoilGUID = soil.SoilGUID
            _SoilID = soil.Soil_ID
            _Triaxial_Test_Method = soil.Triaxial_Test_Method
            _Triaxial_Technician = soil.Triaxial_Technician
            _Triaxial_Lab_Notes = soil.Triaxial_Lab_Notes
            _Triaxial_Test_Date = soil.Triaxial_Test_Date
            _Triaxial_Effective_Angle = soil.Triaxial_Effective_Angle
            _Triaxial_Effective_Cohesion = soil.Triaxial_Effective_Cohesion
            _Triaxial_Specimen_Height = soil.Triaxial_Specimen_Height
            _Triaxial_Specimen_Diameter = soil.Triaxial_Specimen_Diameter
            _Triaxial_Failure_Mode = soil.Triaxial_Failure_Mode
            _Triaxial_Error = soil.Triaxial_Error
            _Triaxial_Unsat_Error = soil.Triaxial_Unsat_Error
            _Triaxial_Water_Content_Before = soil.Triaxial_Water_Content_Before
            _Triaxial_Water_Content_After = soil.Triaxial_Water_Content_After
            _Triaxial_Dry_Density = soil.Triaxial_Dry_Density
            _Shear_Parameter = soil.Shear_Parameter


        End Sub
#End Region

#Region "Properties"
        ''' <summary>
        ''' Don't like having this, but at the moment it's required for linking Slope-W ans SV5's databases
        ''' </summary>
        ''' <value>The Soil GUID</value>
        ''' <returns>The Soil GUID</returns>
        Public Property SoilGUID() As Guid
            Get
                Return _SoilGUID
            End Get
            Set(value As Guid)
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
        Public Property Triaxial_Test_Method() As String
            Get
                Return _Triaxial_Test_Method
            End Get
            Set(ByVal value As String)
                _Triaxial_Test_Method = value
            End Set
        End Property
        Public Property Triaxial_Technician() As String
            Get
                Return _Triaxial_Technician
            End Get
            Set(ByVal value As String)
                _Triaxial_Technician = value
            End Set
        End Property

        Public Property Triaxial_Lab_Notes() As String
            Get
                Return _Triaxial_Lab_Notes
            End Get
            Set(ByVal value As String)
                _Triaxial_Lab_Notes = value
            End Set
        End Property
        Public Property Triaxial_Test_Date() As Date
            Get
                Return _Triaxial_Test_Date
            End Get
            Set(ByVal value As Date)
                _Triaxial_Test_Date = value
            End Set
        End Property
        ''' <summary>
        ''' Returns False only for NaN and negative infinity, since every finite double and positive
        ''' infinity is &gt;= Double.MinValue. For example, 12.5 passes, Double.NaN fails, and
        ''' Double.NegativeInfinity fails.
        ''' </summary>
        Public Function IsDoubleValueValid(ByVal d As Double) As Boolean
            Return (Not Double.IsNaN(d)) AndAlso d >= Double.MinValue
        End Function

        Public Property Triaxial_Effective_Angle() As Double
            Get
                Return _Triaxial_Effective_Angle
            End Get
            Set(ByVal value As Double)
                ' The value is stored first and then replaced by Double.MinValue if it is invalid.
                ' Setting NaN therefore leaves the property reading Double.MinValue, the same as a
                ' value never entered. All the Double setters below follow this pattern.
                _Triaxial_Effective_Angle = value
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Effective_Angle = Double.MinValue     ' need to assign zero or blank when writing to Excel or database
                End If
            End Set
        End Property
        Public Property Triaxial_Effective_Cohesion() As Double
            Get
                Return _Triaxial_Effective_Cohesion
            End Get
            Set(ByVal value As Double)
                _Triaxial_Effective_Cohesion = value
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Effective_Cohesion = Double.MinValue     ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Specimen_Height() As Double
            Get
                Return _Triaxial_Specimen_Height
            End Get
            Set(ByVal value As Double)
                _Triaxial_Specimen_Height = value
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Specimen_Height = Double.MinValue     ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Specimen_Diameter() As Double
            Get
                Return _Triaxial_Specimen_Diameter
            End Get
            Set(ByVal value As Double)
                _Triaxial_Specimen_Diameter = value
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Specimen_Diameter = Double.MinValue      ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Shear_Parameter() As Double
            Get
                Return _Shear_Parameter
            End Get
            Set(ByVal value As Double)
                ' CDbl on a value that is already a Double returns it unchanged. The validity
                ' check that follows is what decides the stored value.
                _Shear_Parameter = CDbl(value)
                If Not IsDoubleValueValid(value) Then
                    _Shear_Parameter = Double.MinValue      ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Failure_Mode() As String
            Get
                Return _Triaxial_Failure_Mode
            End Get
            Set(ByVal value As String)
                _Triaxial_Failure_Mode = value
            End Set
        End Property
        Public Property Triaxial_Error() As Double
            Get
                Return _Triaxial_Error
            End Get
            Set(ByVal value As Double)
                _Triaxial_Error = CDbl(value)
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Error = Double.MinValue        ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Unsat_Error() As Double
            Get
                Return _Triaxial_Unsat_Error
            End Get
            Set(ByVal value As Double)
                _Triaxial_Unsat_Error = CDbl(value)
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Unsat_Error = Double.MinValue      ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Water_Content_Before() As Double
            Get
                Return _Triaxial_Water_Content_Before
            End Get
            Set(ByVal value As Double)
                _Triaxial_Water_Content_Before = CDbl(value)
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Water_Content_Before = Double.MinValue  ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Water_Content_After() As Double
            Get
                Return _Triaxial_Water_Content_After
            End Get
            Set(ByVal value As Double)
                _Triaxial_Water_Content_After = CDbl(value)
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Water_Content_After = Double.MinValue ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property
        Public Property Triaxial_Dry_Density() As Double
            Get
                Return _Triaxial_Dry_Density
            End Get
            Set(ByVal value As Double)
                _Triaxial_Dry_Density = CDbl(value)
                If Not IsDoubleValueValid(value) Then
                    _Triaxial_Dry_Density = Double.MinValue ' need to assign zero or blank when writing to Excel
                End If
            End Set
        End Property

        ''' <summary>
        ''' Double dispatch: the visitor's Visit overload for ShearTriaxial runs with this record,
        ''' so each visitor decides what to do with triaxial data.
        ''' </summary>
        Public Sub Accept(ByVal visitor As SYMENIA.SVSFEModels.Materials.Visitor) Implements SYMENIA.SVSFEModels.Materials.AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' One measured point of a direct shear test: the stresses, pore pressures, void ratio and
    ''' displacements for one specimen reading. GetDirectShearLabData fills these fields from the
    ''' database columns of the same names.
    ''' </summary>
    <Serializable()>
    Public Class DirectShear_Experimental
        Public Shear_Box_Specimen_ID As String
        Public Normal_Stress As Double
        Public Shear_Stress As Double
        Public Pore_Air_Pressure As Double
        Public Pore_Water_Pressure As Double
        Public Shear_Void_Ratio As Double

        Public Shear_Displacement As Double
        Public Vertical_Displacement As Double
        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' One measured point of a triaxial test, holding the major and minor principal stresses and
    ''' the pore pressures of a specimen. Unlike the direct shear points, no loader for it appears
    ''' here.
    ''' </summary>
    <Serializable()>
    Public Class ShearTriaxial_Experimental
        Public Triaxial_Specimen_ID As String
        Public Sigma_1 As Double
        Public Sigma_3 As Double
        Public Pore_Air_Pressure As Double
        Public Pore_Water_Pressure As Double
        Public Triaxial_Void_Ratio As Double

        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Shared routines that move direct shear data between a OneSoil and the database through
    ''' RenleLor5.DBController. One routine loads the raw points, one loads the summary record, and
    ''' one builds or runs the save statement.
    ''' </summary>
    Public Class DirectShearHelper
#Region "Entity Support"
        ''' <summary>
        ''' Rebuilds the soil's list of direct shear points from the lab data table found by
        ''' SoilGUID. It returns True whenever the query returns a table, even one with no rows. It
        ''' returns False only when the table is Nothing.
        ''' </summary>
        Public Shared Function GetDirectShearLabData(ByVal aSoil As OneSoil) As Boolean

            ' Creates the containers on demand, so callers may pass a soil that has never held lab
            ' data.
            If aSoil.SoilData Is Nothing Then aSoil.SoilData = New Soil_Data
            If aSoil.SoilData.directShearData Is Nothing Then aSoil.SoilData.directShearData = New List(Of DirectShear_Experimental)
            ' The list is emptied before the query runs. Repeated calls therefore never pile up
            ' duplicate points, and a failed query still leaves the list empty rather than stale.
            aSoil.SoilData.directShearData.Clear()

            ' Each column is passed through the convertDB* helpers rather than cast directly, so
            ' these helpers decide how database nulls turn into strings and doubles.
            Dim dt As DataTable = RenleLor5.DBController.Instance.GetDirectShearLabData(aSoil.SoilGUID)
            ' A Nothing table or one with zero rows skips the loop. The return value below tells
            ' these two cases apart.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For row = 0 To dt.Rows.Count - 1
                    Dim Direct_Shear_Data = New DirectShear_Experimental
                    Direct_Shear_Data.Shear_Box_Specimen_ID = RenleLor5.DBController.convertDBString(dt.Rows(row).Item("Shear_Box_Specimen_ID"))
                    Direct_Shear_Data.Normal_Stress = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Normal_Stress"))
                    Direct_Shear_Data.Shear_Stress = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Shear_Stress"))
                    Direct_Shear_Data.Pore_Air_Pressure = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Pore_Air_Pressure"))
                    Direct_Shear_Data.Pore_Water_Pressure = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Pore_Water_Pressure"))
                    Direct_Shear_Data.Shear_Void_Ratio = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Shear_Void_Ratio"))
                    Direct_Shear_Data.Shear_Displacement = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Shear_Displacement"))
                    Direct_Shear_Data.Vertical_Displacement = RenleLor5.DBController.convertDBDouble(dt.Rows(row).Item("Vertical_Displacement"))

                    aSoil.SoilData.directShearData.Add(Direct_Shear_Data)
                Next
            End If
            ' A True result with an empty list means the soil has no stored points.
            Return dt IsNot Nothing
        End Function
#End Region


        ''' <summary>
        ''' Fills the soil's ShearBox summary from the single matching row of the shear box table.
        ''' It returns True only when exactly one row is found and every column converts.
        ''' </summary>
        Public Shared Function LoadOneDirectShearFromDB(ByVal aSoil As OneSoil) As Boolean
            Try
                If aSoil Is Nothing Then
                    Return False
                ElseIf aSoil.aSlopeSoil Is Nothing Then
                    Return False
                End If
                ' The ShearBox is created before the query, so after this point it exists even if
                ' the load later fails.
                If aSoil.aSlopeSoil.ShearBox Is Nothing Then
                    aSoil.aSlopeSoil.ShearBox = New DirectShear(aSoil.SoilGUID, aSoil.SoilID)
                End If
                Dim dt As DataTable = RenleLor5.DBController.Instance.GetOneDirectShear(aSoil.SoilGUID)
                ' A Nothing table returns False at once. Zero rows, or more than one row, skip
                ' both branches and reach the end of the function, where a Boolean function with
                ' no Return yields False.
                If dt Is Nothing Then
                    Return False        ' Error

                ElseIf dt.Rows.Count = 1 Then
                    ' Each column is assigned one at a time. If a conversion throws partway
                    ' through, the fields set before it keep their new values, while the Catch
                    ' reports False.
                    aSoil.aSlopeSoil.ShearBox.Shear_Test_Method = RenleLor5.DBController.convertDBString(dt.Rows(0).Item("Shear_Test_Method"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Technician = RenleLor5.DBController.convertDBString(dt.Rows(0).Item("Shear_Technician"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Lab_Notes = RenleLor5.DBController.convertDBString(dt.Rows(0).Item("Shear_Lab_Notes"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Test_Date = RenleLor5.DBController.convertDBDate(dt.Rows(0).Item("Shear_Test_Date"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Effective_Angle = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Effective_Angle"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Effective_Cohesion = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Effective_Cohesion"))
                    aSoil.aSlopeSoil.ShearBox.Direct_Shear_Area = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Direct_Shear_Area"))
                    aSoil.aSlopeSoil.ShearBox.Direct_Shear_Specimen_Height = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Direct_Shear_Specimen_Height"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Parameter = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Parameter"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Predicted = RenleLor5.DBController.convertDBBoolean(dt.Rows(0).Item("Shear_Predicted"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Error"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Unsat_Error = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Unsat_Error"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Water_Content_Before = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Water_Content_Before"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Water_Content_After = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Water_Content_After"))
                    aSoil.aSlopeSoil.ShearBox.Shear_Dry_Density = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Shear_Dry_Density"))
                    aSoil.aSlopeSoil.ShearBox.Ultimate_Shear = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Ultimate_Shear"))
                    aSoil.aSlopeSoil.ShearBox.Residual_Shear = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Residual_Shear"))
                    Return True
                End If

            Catch ex As Exception
                ' Any exception, such as a missing column name, is swallowed, and the caller sees
                ' only False.
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Builds one REPLACE INTO statement from every public Guid, Double, Date, String and
        ''' Boolean property of the soil's DirectShear. When isSVCloud is True, the SQL is handed
        ''' back through SqlOutput and not run. Otherwise it is executed locally, and the result
        ''' reports whether DBModify succeeded.
        ''' </summary>
        Public Shared Function SaveOneDirectShearInDB(ByVal aSoil As OneSoil, ByRef SqlOutput As String, ByVal isSVCloud As Boolean) As Boolean
            If (aSoil Is Nothing OrElse aSoil.aSlopeSoil Is Nothing OrElse aSoil.aSlopeSoil.ShearBox Is Nothing) Then Return False

            ' A shear box with no GUID takes its identity from the owning soil, so the saved row
            ' links back to that soil. Comparing a Guid with Nothing compares it with its default,
            ' Guid.Empty.
            If aSoil.aSlopeSoil.ShearBox.SoilGUID = Nothing OrElse aSoil.aSlopeSoil.ShearBox.SoilGUID = Guid.Empty Then
                aSoil.aSlopeSoil.ShearBox.SoilGUID = aSoil.SoilGUID
                aSoil.aSlopeSoil.ShearBox.Soil_ID = aSoil.SoilID
            End If

            Dim sql As String = ""
            Dim Fields As String = ""
            Dim Values As String = ""
            Dim TableName As String = "SV5_Shear_Box"
            Dim sDate As String = ""

            Dim d2 As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Try
                ' Column names are the property names themselves, so the table columns must match
                ' the DirectShear property names. Properties of any other type are skipped without
                ' notice.
                Dim props As PropertyInfo() = GetType(DirectShear).GetProperties()
                For Each fld As PropertyInfo In props
                    ' Each value is turned into a ready-to-use SQL literal here. The join loop
                    ' below then only concatenates the literals.
                    If fld.PropertyType.Equals(GetType(Guid)) Then
                        d2.Add(fld.Name, ConvertGUIDToSql(CType(fld.GetValue(aSoil.aSlopeSoil.ShearBox, Nothing), Guid), isSVCloud))
                    ElseIf fld.PropertyType.Equals(GetType(Double)) Then
                        ' Any "NaN" text in the converted number is replaced with Null, so that a
                        ' missing value is written as SQL NULL.
                        d2.Add(fld.Name, ConvertDoubleToString(CType(fld.GetValue(aSoil.aSlopeSoil.ShearBox, Nothing), Double)).Replace("NaN", "Null"))
                    ElseIf fld.PropertyType.Equals(GetType(Date)) Then
                        Dim d3 As Date = CDate(fld.GetValue(aSoil.aSlopeSoil.ShearBox, Nothing))
                        ' Only the calendar day is written. The time of day in the test date is
                        ' dropped.
                        sDate = d3.ToString("yyyy-MM-dd")
                        d2.Add(fld.Name, "'" & sDate & "'")
                    ElseIf fld.PropertyType.Equals(GetType(String)) Then
                        ' The string is wrapped in single quotes after ConvertEscapeSequences,
                        ' which is told whether the target is the cloud database. A property
                        ' holding Nothing throws on ToString, and the Catch turns that into False.
                        d2.Add(fld.Name, "'" & ConvertEscapeSequences(isSVCloud, fld.GetValue(aSoil.aSlopeSoil.ShearBox, Nothing).ToString) & "'")
                    ElseIf fld.PropertyType.Equals(GetType(Boolean)) Then
                        ' CInt of a VB Boolean gives -1 for True and 0 for False. For example,
                        ' Shear_Predicted = True is written as -1.
                        d2.Add(fld.Name, CInt(fld.GetValue(aSoil.aSlopeSoil.ShearBox, Nothing)).ToString())
                    End If
                Next
                ' REPLACE INTO inserts the row, or replaces an existing row that has the same key,
                ' so the same call serves both a first save and an update.
                sql = "REPLACE INTO " & TableName & " ("
                For Each kvp In d2
                    Fields &= kvp.Key & ","
                    Values &= kvp.Value & ","
                Next
                ' Names and values come from the same dictionary loop, so they stay in matching
                ' order. Substring removes the trailing comma. For example, entries {SoilGUID: g,
                ' Shear_Error: 0.5} give "REPLACE INTO SV5_Shear_Box (SoilGUID,Shear_Error) VALUES
                ' (g,0.5);". An empty dictionary makes Substring throw, and the method then
                ' returns False.
                sql &= Fields.Substring(0, Fields.Length - 1) & ") VALUES (" & Values.Substring(0, Values.Length - 1) & ");"
                If sql <> "" Then
                    ' The cloud path only produces the SQL and reports True. Running it is left to
                    ' the caller that receives SqlOutput.
                    If isSVCloud Then
                        SqlOutput = sql
                        Return True
                    Else
                        ' For the local database, True is returned only when DBModify reports
                        ' success.
                        If RenleLor5.DBController.Instance.DBModify(sql) Then Return True
                    End If
                End If
                ' Reached when the local DBModify call fails.
                Return False            ' error modifying database

            Catch ex As Exception
                ' Any error while reading properties or building the SQL gives False. In that case
                ' SqlOutput is left as the caller passed it.
                Return False
            End Try
        End Function

    End Class

End Namespace
