Imports SYMENIA.SYMENIAUtilities

Namespace SVSFEModels.Materials
''' <summary>
''' Maps shrinkage method and source enums to display text, moves one soil's shrinkage records
''' between the database and the in-memory OneSoil, and turns those records into point lists for a
''' void-ratio versus gravimetric-water-content chart. GetShrinkageLabData fills the paired
''' SoilData.shreGWC and shreVoid_Ratio lists, and LoadOneShrinkageFromDB fills aSoil.Shrinkage and
''' its Peltatra estimation and hyperbolic fit objects from a single row. SaveOneShrinkageInDB
''' reflects over Shrinkage's public properties to build one REPLACE INTO statement; it either
''' returns that text for the cloud path or runs it and then lets the two sub-objects save
''' themselves. Digi_Shrink_Total reads the state those loaders put on the OneSoil, and per graph
''' type copies measured points, samples a fitted curve through Digi_Shrink, or draws a straight
''' reference line.
''' </summary>
Public Class ShrinkageHelper
    Public Const MIN_PLOT = 0
    Public Const MAX_PLOT As Single = 0.5

    ''' <summary>
    ''' Any enum value without a case here, including the saturation and shrinkage-limit graph
    ''' types, gets an empty title.
    ''' </summary>
    Public Shared Function GetShrinkageMethodTitle(ByVal ShrinkageMethod As Shrinkage.SHRINKAGE_TYPE) As String
        Select Case ShrinkageMethod
            Case Shrinkage.SHRINKAGE_TYPE.EXPERIMENTAL
                Return "Shrinkage Data"
            Case Shrinkage.SHRINKAGE_TYPE.PELTATRA_AND_XING
                Return "Peltatra and Xing PTF"
            Case Shrinkage.SHRINKAGE_TYPE.HYPERBOLIC
                Return "Hyperbolic Fit"
            Case Shrinkage.SHRINKAGE_TYPE.NONE
                Return "None"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Only the two sources listed have names; any other value shows a modal error box before
    ''' returning an empty string.
    ''' </summary>
    Public Shared Function GetEstimationName(ByVal theID As Shrinkage.SHRINKAGE_SOURCE) As String
        Select Case theID
            Case Shrinkage.SHRINKAGE_SOURCE.EXPERIMENTAL
                Return "Laboratory data"
            Case Shrinkage.SHRINKAGE_SOURCE.USER_INPUT
                Return "User Input"
            Case Else
                MessageBox.Show("WrongEstimationTypeID", "GetEstimationName", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Reverses GetEstimationName with exact, case-sensitive matches; any other text leaves the
    ''' Select without a Return, so the function yields the enum's zero value.
    ''' </summary>
    Public Shared Function GetEstimationType(ByVal NAME As String) As Shrinkage.SHRINKAGE_SOURCE
        Select Case NAME
            Case "Laboratory data"
                Return Shrinkage.SHRINKAGE_SOURCE.EXPERIMENTAL
            Case "User Input"
                Return Shrinkage.SHRINKAGE_SOURCE.USER_INPUT
        End Select
    End Function

#Region "DB Operations"
    ''' <summary>
    ''' Returns True whenever the query gives back a table, even one with no rows, and False only
    ''' when it gives back Nothing.
    ''' </summary>
    Public Shared Function GetShrinkageLabData(ByVal aSoil As OneSoil) As Boolean
        If aSoil.SoilData Is Nothing Then
            aSoil.SoilData = New Soil_Data()
        End If

        If aSoil.SoilData.shreGWC Is Nothing Then aSoil.SoilData.shreGWC = New List(Of Double)
        If aSoil.SoilData.shreVoid_Ratio Is Nothing Then aSoil.SoilData.shreVoid_Ratio = New List(Of Double)

        ' Clearing before the query means a reload replaces earlier points rather than appending,
        ' and a failed query leaves both lists empty.
        aSoil.SoilData.shreGWC.Clear()
        aSoil.SoilData.shreVoid_Ratio.Clear()

        Dim data1 As DataTable = RenleLor5.DBController.Instance.GetShrinageLabData(aSoil.SoilGUID)

        If Not data1 Is Nothing Then
            If data1.Rows.Count > 0 Then
                For intCount As Integer = 0 To data1.Rows.Count - 1
                    ' Each row adds to both lists, so index i of shreGWC always pairs with index i
                    ' of shreVoid_Ratio; Digi_Shrink_Total relies on this pairing.
                    aSoil.SoilData.shreGWC.Add(RenleLor5.DBController.convertDBDouble(data1.Rows(intCount).Item("shreGravimetric_Water_Content")))
                    aSoil.SoilData.shreVoid_Ratio.Add(RenleLor5.DBController.convertDBDouble(data1.Rows(intCount).Item("shreVoid_Ratio")))
                Next
            End If
        End If
        Return Not data1 Is Nothing
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row is found; no table, zero or several rows fall through
    ''' to the implicit False, and any exception is swallowed and also gives False.
    ''' </summary>
    Public Shared Function LoadOneShrinkageFromDB(ByVal aSoil As OneSoil) As Boolean
        Try
            If aSoil Is Nothing Then
                Return False
            End If

            If aSoil.Shrinkage Is Nothing Then
                ' The Shrinkage object is created before the query, so a soil can come back with
                ' an empty Shrinkage attached even when the load returns False.
                aSoil.Shrinkage = New Shrinkage(aSoil.SoilGUID, aSoil.SoilID)
            End If

            Dim data1 As DataTable = RenleLor5.DBController.Instance.GetOneShrinkage(aSoil.SoilGUID)

            If data1 Is Nothing Then
                Exit Function
            End If

            ' With zero or more than one row, every field keeps its previous value.
            If data1.Rows.Count = 1 Then
                aSoil.Shrinkage.Shrinkage_Test_Method = RenleLor5.DBController.convertDBString(data1.Rows(0).Item("Shrinkage_Test_Method"))
                aSoil.Shrinkage.Shrinkage_Technician = RenleLor5.DBController.convertDBString(data1.Rows(0).Item("Shrinkage_Technician"))
                aSoil.Shrinkage.Shrinkage_Lab_Notes = RenleLor5.DBController.convertDBString(data1.Rows(0).Item("Shrinkage_Lab_Notes"))
                aSoil.Shrinkage.Shrinkage_Test_Date = RenleLor5.DBController.convertDBDate(data1.Rows(0).Item("Shrinkage_Test_Date"))
                aSoil.Shrinkage.Shrinkage_Fit_Method = RenleLor5.DBController.convertDBInteger(data1.Rows(0).Item("Shrinkage_Fit_Method"))

                If aSoil.Shrinkage.Shrinkage_Peltatra_Estimation Is Nothing Then
                    aSoil.Shrinkage.Shrinkage_Peltatra_Estimation = New Shrinkage_Estimation_Peltatra()
                End If
                ' The estimation and fit objects read their own columns from the same row that
                ' supplied the fields above.
                aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.LoadFromDB(data1.Rows(0))

                If aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing Then
                    aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit = New Shrinkage_Fit_Hyperbolic()
                End If
                aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.LoadFromDB(data1.Rows(0))
                Return True
            End If
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Column names are the Shrinkage property names, and only Guid, Double, DateTime, String,
    ''' Boolean and SHRINKAGE_TYPE properties are written, so other property types are skipped here.
    ''' In cloud mode the SQL text is returned through SqlOutput without being run, and the
    ''' sub-objects are not saved on that path.
    ''' </summary>
    Public Shared Function SaveOneShrinkageInDB(ByVal aSoil As OneSoil, ByRef SqlOutput As String, isSVCloud As Boolean) As Boolean
        If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing Then Return False
        Dim sSQLStatement As String = ""
        Dim sFieldNamesList As String = ""
        Dim sFieldValuesList As String = ""
        Dim tableName = "SV5_Shrinkage"
        Dim formatedDateTime As String = ""

        Dim NameValuePairs As New Dictionary(Of String, String)
        Try
            ' iterate through each public property of the fields class for Shrinkage
            For Each propInfo As Reflection.PropertyInfo In GetType(Shrinkage).GetProperties()
                'This block is executed for each public property of the Fields class

                If propInfo.PropertyType.Equals(GetType(Guid)) Then
                    ' The GUID literal depends on isSVCloud, so the same soil produces different
                    ' SQL text for each target.
                    NameValuePairs.Add(propInfo.Name, Miscelllaneous.ConvertGUIDToSql(CType(propInfo.GetValue(aSoil.Shrinkage, Nothing), Guid), isSVCloud))
                ElseIf propInfo.PropertyType.Equals(GetType(Double)) Then
                    ' Any "NaN" in the converted text becomes Null, so a NaN double is written as
                    ' SQL NULL instead of an invalid literal.
                    NameValuePairs.Add(propInfo.Name, Miscelllaneous.ConvertDoubleToString(CType(propInfo.GetValue(aSoil.Shrinkage, Nothing), Double)).Replace("NaN", "Null"))
                ElseIf propInfo.PropertyType.Equals(GetType(DateTime)) Then
                    Dim tst_dt As DateTime = CDate(propInfo.GetValue(aSoil.Shrinkage, Nothing))
                    ' Only the date part is kept; any time of day on the property is dropped.
                    formatedDateTime = tst_dt.ToString("yyyy-MM-dd")
                    NameValuePairs.Add(propInfo.Name, "'" + formatedDateTime + "'")
                ElseIf propInfo.PropertyType.Equals(GetType(String)) Then
                    ' A property holding Nothing makes ToString throw, and the Catch below turns
                    ' that into a False return.
                    NameValuePairs.Add(propInfo.Name, "'" + Miscelllaneous.ConvertEscapeSequences(isSVCloud, propInfo.GetValue(aSoil.Shrinkage, Nothing).ToString()) + "'")
                ElseIf propInfo.PropertyType.Equals(GetType(Boolean)) Then
                    ' CInt(True) is -1 in Visual Basic, so a True flag is stored as -1 and False
                    ' as 0.
                    NameValuePairs.Add(propInfo.Name, CInt(propInfo.GetValue(aSoil.Shrinkage, Nothing)).ToString())
                ElseIf propInfo.PropertyType.Equals(GetType(Shrinkage.SHRINKAGE_TYPE)) Then
                    ' The enum is stored as its integer value, which LoadOneShrinkageFromDB reads
                    ' back with convertDBInteger for Shrinkage_Fit_Method.
                    NameValuePairs.Add(propInfo.Name, CInt(propInfo.GetValue(aSoil.Shrinkage, Nothing)).ToString())

                End If

            Next

            ' construct SQL query based on collected date from above code
            sSQLStatement = "REPLACE INTO " & tableName & " ("
            ' Names and values come from the same pair, so the column list and the value list
            ' always line up with each other.
            For Each pair In NameValuePairs
                sFieldNamesList = sFieldNamesList & pair.Key & ","
                sFieldValuesList = sFieldValuesList & pair.Value & ","
            Next
            ' Each Substring drops the trailing comma, turning "a,b," into "a,b"; if no property
            ' matched, Length - 1 is -1 and Substring throws, which gives False.
            sSQLStatement = sSQLStatement & sFieldNamesList.Substring(0, sFieldNamesList.Length - 1) & ") " & "VALUES (" & sFieldValuesList.Substring(0, sFieldValuesList.Length - 1) & ");"


            If sSQLStatement <> "" Then
                If isSVCloud Then
                    SqlOutput = sSQLStatement
                    Return True
                Else
                    ' The sub-objects are saved only after the main row has been written, and
                    ' their own results do not affect the True returned.
                    If RenleLor5.DBController.Instance.DBModify(sSQLStatement) Then

                        If aSoil.Shrinkage.Shrinkage_Peltatra_Estimation IsNot Nothing Then
                            aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.SaveInDB(aSoil.SoilGUID)
                        End If
                        If aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit IsNot Nothing Then
                            aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.SaveInDB(aSoil.SoilGUID)
                        End If

                        Return True
                    End If

                End If
            End If
            ' Reached when the local DBModify reports failure.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Shrinkage Data Digitizing"
    ''' <summary>
    ''' Samples the curve from w = 0 up to p = evoid / Gs, raised to at least 0.59, in steps of p /
    ''' nPoints. Each step stores w as a percentage in xary and genu_sh(w, a, c, S, Gs) in yary, and
    ''' the function returns the number of points added. For example, evoid 1.2 and Gs 2.7 give p =
    ''' 0.444, which is raised to 0.59; with 50 steps dp is 0.0118. The loop usually adds 51 points,
    ''' or 52 if rounding leaves the 50th step just below p. With nPoints 0, dp is infinity, so only
    ''' the points at 0 and p are added.
    ''' </summary>
    Public Shared Function Digi_Shrink(ByVal nPoints As Integer, ByVal a As Double, ByVal B As Double, ByVal c As Double, ByVal S As Double, ByVal Gs As Double, ByVal evoid As Double, ByRef xary As List(Of Double), ByVal yary As List(Of Double)) As Integer
        Digi_Shrink = 0
        Dim p As Double
        Dim w As Double
        Dim i As Integer
        Dim y As Double
        p = evoid / Gs
        ' The floor keeps the sampled range at least 0 to 59 % water content, however small the
        ' ratio is.
        If p < 0.59 Then p = 0.59
        w = 0
        Dim dp As Double = (p - w) / nPoints
        ' With either list missing, nothing is sampled and 0 is returned.
        If xary Is Nothing OrElse yary Is Nothing Then
            Digi_Shrink = 0
            Exit Function
        End If
        w = w
        i = 0
        Do While w <= p
            'w(i) is the gwc and can be converted back to volume or particle content, etc.
            y = GeneralCode.genu_sh(w, a, c, S, Gs)
            Call xary.Add(w * 100)
            Call yary.Add(y)
            i = i + 1
            ' Stopping once w equals p adds the endpoint exactly once.
            If w = p Then Exit Do
            w = w + dp
            ' Clamping lands the last sample exactly on p, even when dp does not divide the range
            ' evenly.
            If w > p Then w = p
        Loop
        Digi_Shrink = i

    End Function

    ''' <summary>
    ''' Returns False when a required object or value is missing; otherwise it returns True with the
    ''' lists filled. The axis labels are set before the graph type is checked, and sLegend is set
    ''' only by the cases below. A graph type with no case here, such as NONE, returns True with
    ''' empty lists and sLegend left as the caller passed it.
    ''' </summary>
    Public Shared Function Digi_Shrink_Total(ByVal aSoil As OneSoil, ByVal graphType As Shrinkage.SHRINKAGE_TYPE, ByRef x_values As List(Of Double), ByRef y_values As List(Of Double), ByRef sLegend As String, ByRef XLabel As String, ByRef YLabel As String) As Boolean
        Dim Digiedsize As Integer

        If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing Then Return False

        XLabel = GlobalSettings.Language.Translate("TR_GravimetricWaterContent", Nothing, Nothing, Nothing, Nothing, Nothing) + " (%)" 'Percent rather than decimal
        YLabel = GlobalSettings.Language.Translate("TR_VoidRatio", Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The lists are ByRef, so a caller can pass Nothing and receive a new list; otherwise the
        ' caller's own list is cleared and reused.
        If x_values Is Nothing Then x_values = New List(Of Double) Else x_values.Clear()
        If y_values Is Nothing Then y_values = New List(Of Double) Else y_values.Clear()
        Select Case graphType
            Case Shrinkage.SHRINKAGE_TYPE.EXPERIMENTAL
                If aSoil.SoilData Is Nothing OrElse aSoil.SoilData.shreGWC Is Nothing OrElse aSoil.SoilData.shreVoid_Ratio Is Nothing Then Return False

                ' Walks by the GWC count and indexes the void-ratio list with the same i, which
                ' relies on GetShrinkageLabData having filled both lists together.
                For i As Integer = 0 To aSoil.SoilData.shreGWC.Count - 1
                    x_values.Add(aSoil.SoilData.shreGWC(i) * 100.0)
                    y_values.Add(aSoil.SoilData.shreVoid_Ratio(i))
                Next
                sLegend = "Experimental data"

            Case Shrinkage.SHRINKAGE_TYPE.HYPERBOLIC
                If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing OrElse aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing Then Return False
                ' Double.MinValue marks an unset coefficient, and the curve is drawn only when all
                ' three fit coefficients are set.
                If aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Ash > Double.MinValue AndAlso aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Bsh > Double.MinValue AndAlso aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Csh > Double.MinValue Then

                    Dim VolumeMass_GWC, VolumeMass_Void_Ratio As Double?
                    Dim Void_Ratio, BULK_UNIT_WEIGHT As Double
                    Dim Gravimetric_Water_Content, VolumeMass_Gravimetric_Water_Content, alphash As Double?
                    Dim U1, Specific_Gravity As Double

                    ' Of the values this call returns, only VolumeMass_GWC, Specific_Gravity and
                    ' BULK_UNIT_WEIGHT are used below. VolumeMass_GWC.Value needs the call to have
                    ' given it a value.
                    If Not VolumeMassCalculator.Get_VolumeMass_Shrink(aSoil, VolumeMass_GWC, VolumeMass_Void_Ratio, Void_Ratio, BULK_UNIT_WEIGHT, Gravimetric_Water_Content, VolumeMass_Gravimetric_Water_Content, alphash, U1, Specific_Gravity) Then Return False

                    Digiedsize = Digi_Shrink(50, aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Ash, aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Bsh, aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Csh, VolumeMass_GWC.Value, Specific_Gravity, BULK_UNIT_WEIGHT, x_values, y_values)
                Else
                    Return False
                End If
                sLegend = "Hyperbolic fit"

            Case Shrinkage.SHRINKAGE_TYPE.PELTATRA_AND_XING
                ' The hyperbolic fit object must also exist here, even though only the Peltatra
                ' estimates feed the curve.
                If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing OrElse aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing OrElse aSoil.Shrinkage.Shrinkage_Peltatra_Estimation Is Nothing Then Return False
                If aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_ash > Double.MinValue AndAlso aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_bsh > Double.MinValue AndAlso aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_csh > Double.MinValue Then

                    Dim VolumeMass_GWC, VolumeMass_Void_Ratio As Double?
                    Dim Void_Ratio, BULK_UNIT_WEIGHT As Double
                    Dim Gravimetric_Water_Content, VolumeMass_Gravimetric_Water_Content, alphash As Double?
                    Dim U1, Specific_Gravity As Double

                    If Not VolumeMassCalculator.Get_VolumeMass_Shrink(aSoil, VolumeMass_GWC, VolumeMass_Void_Ratio, Void_Ratio, BULK_UNIT_WEIGHT, Gravimetric_Water_Content, VolumeMass_Gravimetric_Water_Content, alphash, U1, Specific_Gravity) Then Return False

                    Digiedsize = Digi_Shrink(50, aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_ash, aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_bsh, aSoil.Shrinkage.Shrinkage_Peltatra_Estimation.Estimated_csh, VolumeMass_GWC.Value, Specific_Gravity, BULK_UNIT_WEIGHT, x_values, y_values)
                Else
                    Return False
                End If
                sLegend = "Peltatra PTF"

            ' Each saturation case draws a line from the origin using e = w·Gs / Sr, with w =
            ' VoidRatio / SpecificGravity raised to at least 0.6. For example, VoidRatio 1.2 and
            ' Gs 2.65 give w = 0.453, which is raised to 0.6; the end point is then (60, 1.59) at
            ' 100 % and (60, 1.9875) at 80 %.
            Case Shrinkage.SHRINKAGE_TYPE.SATURATION_100
                If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then
                    Dim xwgc2, xPos2 As Double
                    xwgc2 = aSoil.SoilSettings_General.VoidRatio / aSoil.SoilSettings_General.SpecificGravity
                    If xwgc2 < 0.6 Then xwgc2 = 0.6
                    xPos2 = (xwgc2 * aSoil.SoilSettings_General.SpecificGravity) / 1.0
                    ' Draw_Line fills the two lists with the end points; if it fails, the whole
                    ' call returns False.
                    If Miscelllaneous.Draw_Line(0, 0, xwgc2 * 100, xPos2, x_values, y_values) Then Digiedsize = 2 Else Return False

                    sLegend = "100% saturation"
                Else
                    Return False
                End If
            Case Shrinkage.SHRINKAGE_TYPE.SATURATION_80
                If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then
                    Dim xwgc2, xPos2 As Double
                    xwgc2 = aSoil.SoilSettings_General.VoidRatio / aSoil.SoilSettings_General.SpecificGravity
                    If xwgc2 < 0.6 Then xwgc2 = 0.6
                    ' Dividing by 0.8 raises the line's end point, since a lower saturation gives
                    ' a larger void ratio at the same water content.
                    xPos2 = (xwgc2 * aSoil.SoilSettings_General.SpecificGravity) / 0.8
                    If Miscelllaneous.Draw_Line(0, 0, xwgc2 * 100, xPos2, x_values, y_values) Then Digiedsize = 2 Else Return False

                    sLegend = "80% saturation"
                Else
                    Return False
                End If
            Case Shrinkage.SHRINKAGE_TYPE.SATURATION_60
                If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then
                    Dim xwgc2, xPos2 As Double
                    xwgc2 = aSoil.SoilSettings_General.VoidRatio / aSoil.SoilSettings_General.SpecificGravity
                    If xwgc2 < 0.6 Then xwgc2 = 0.6
                    xPos2 = (xwgc2 * aSoil.SoilSettings_General.SpecificGravity) / 0.6
                    If Miscelllaneous.Draw_Line(0, 0, xwgc2 * 100, xPos2, x_values, y_values) Then Digiedsize = 2 Else Return False

                    sLegend = "60% saturation"
                Else
                    Return False
                End If
            Case Shrinkage.SHRINKAGE_TYPE.SATURATION_40
                If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then
                    Dim xwgc2, xPos2 As Double
                    xwgc2 = aSoil.SoilSettings_General.VoidRatio / aSoil.SoilSettings_General.SpecificGravity
                    If xwgc2 < 0.6 Then xwgc2 = 0.6
                    xPos2 = (xwgc2 * aSoil.SoilSettings_General.SpecificGravity) / 0.4
                    If Miscelllaneous.Draw_Line(0, 0, xwgc2 * 100, xPos2, x_values, y_values) Then Digiedsize = 2 Else Return False

                    sLegend = "40% saturation"
                Else
                    Return False
                End If
            Case Shrinkage.SHRINKAGE_TYPE.SATURATION_20
                If VolumeMassCalculator.VolumeMessCalcValidated(aSoil) Then
                    Dim xwgc2, xPos2 As Double
                    xwgc2 = aSoil.SoilSettings_General.VoidRatio / aSoil.SoilSettings_General.SpecificGravity
                    If xwgc2 < 0.6 Then xwgc2 = 0.6
                    xPos2 = (xwgc2 * aSoil.SoilSettings_General.SpecificGravity) / 0.2
                    If Miscelllaneous.Draw_Line(0, 0, xwgc2 * 100, xPos2, x_values, y_values) Then Digiedsize = 2 Else Return False

                    sLegend = "20% saturation"
                Else
                    Return False
                End If
            Case Shrinkage.SHRINKAGE_TYPE.SHRINKAGE_LIMIT
                If aSoil Is Nothing OrElse aSoil.Shrinkage Is Nothing OrElse aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit Is Nothing Then Return False
                ' Shrinkage limits that are invalid, zero or negative are not drawn.
                If Not aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.IsDoubleValueValid(aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Limit) OrElse aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Limit <= 0 Then Return False

                ' Draws a vertical line at the shrinkage limit in percent, from a void ratio of 0
                ' up to a fixed top.
                x_values.Add(aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Limit * 100)
                y_values.Add(0)
                x_values.Add(aSoil.Shrinkage.Shrinkage_Hyperbolic_Fit.Shrinkage_Limit * 100)
                ' The top is 1.5, unless the first measured void ratio is above 1.5, in which case
                ' it is 10 % above that value. For example, a limit of 0.12 and a first void ratio
                ' of 2.0 give a line from (12, 0) to (12, 2.2).
                If aSoil.SoilData IsNot Nothing AndAlso aSoil.SoilData.shreVoid_Ratio IsNot Nothing AndAlso aSoil.SoilData.shreVoid_Ratio.Count > 0 AndAlso aSoil.SoilData.shreVoid_Ratio(0) > 1.5 Then
                    y_values.Add(aSoil.SoilData.shreVoid_Ratio(0) * 1.1)
                Else
                    y_values.Add(1.5)
                End If
                sLegend = "Shrinkage Limit"

        End Select

        ' Also reached when no case matched, so True alone does not mean any points were added.
        Return True

    End Function
#End Region

End Class
End Namespace
