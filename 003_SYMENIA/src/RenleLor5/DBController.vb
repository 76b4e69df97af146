Imports System.Data.SQLite
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.Materials

Namespace RenleLor5
''' <summary>
''' The soils database (SV5 schema): one shared connection that opens or creates the database
''' file, and runs the statements SQLprovider builds.
''' </summary>
Public Class DBController

    ''' <summary>
    ''' The one shared controller. It is rebuilt whenever the resolved database path differs from
    ''' the path it was built for.
    ''' </summary>
    Private Shared _instance As DBController = Nothing
    ''' <summary>
    ''' Guards the check-and-replace of _instance, so concurrent first accesses create one
    ''' controller and a path change closes and replaces it once.
    ''' </summary>
    Private Shared ReadOnly _lock As New Object

    ''' <summary>
    ''' Database file; when empty the configured SV5 database file is used
    ''' </summary>
    Public Shared Property DatabaseFile As String = ""

    ''' <summary>
    ''' Wrapper around the open database connection. Every statement in this class goes through it,
    ''' and DBSelectWith borrows its SQLconnect directly.
    ''' </summary>
    Private ReadOnly _db As SQLiteDBFunctions
    ''' <summary>
    ''' The path this controller was constructed with. Instance compares it with the currently
    ''' resolved path to decide whether the controller can be reused.
    ''' </summary>
    Public ReadOnly Property FilePath As String

    ''' <summary>
    ''' Private, so only Instance creates controllers. The schema step runs before the connection
    ''' wrapper is built, so the tables exist or have been patched before any statement runs.
    ''' </summary>
    Private Sub New(dbFile As String)
        FilePath = dbFile
        Dim errs As New List(Of String)
        ' creates the missing SV5 tables and patches older files
        SQLiteDDL.CreateSV5Tables(dbFile, errs)
        ' Schema problems are collected rather than thrown, and each one is only logged as a
        ' warning. Construction then continues and the connection opens even if some tables could
        ' not be created.
        For Each e As String In errs
            NLog.LogManager.GetCurrentClassLogger.Warn(e)
        Next
        _db = New SQLiteDBFunctions(dbFile, False)
    End Sub

    ''' <summary>
    ''' Resolves the path on every access: a non-empty DatabaseFile wins, otherwise the configured
    ''' SV5 file is used. For example, with DatabaseFile "" the configured file is opened; after
    ''' DatabaseFile is set to another path, the next access closes that controller and opens one on
    ''' the new path. Fetch Instance each time rather than keeping it, since a path change closes
    ''' the earlier controller.
    ''' </summary>
    Public Shared ReadOnly Property Instance As DBController
        Get
            SyncLock _lock
                Dim dbFile As String = DatabaseFile
                If dbFile = "" Then dbFile = GlobalSettings.SYMENIA_Config.SV5DatabaseFileName
                If _instance Is Nothing OrElse _instance.FilePath <> dbFile Then
                    ' The old controller is closed before the new one is built, so only one
                    ' connection is left open by this property.
                    If _instance IsNot Nothing Then _instance.Close()
                    _instance = New DBController(dbFile)
                End If
                Return _instance
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Any exception from closing the connection is swallowed, so Close can be called during a path
    ''' switch without interrupting it.
    ''' </summary>
    Public Sub Close()
        Try
            _db.Close()
        Catch
        End Try
    End Sub

#Region "Statements"
    Public Function DBModify(sql As String) As Boolean
        Return _db.DBModify(sql)
    End Function

    Public Function DBSelect(sql As String) As DataTable
        Return _db.DBSelectWithDataTable(sql)
    End Function

    Private Function DBSelectWith(sql As String, ParamArray values() As Object) As DataTable
        Try
            Using cmd As New SQLiteCommand(sql, _db.SQLconnect)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Dim dt As New DataTable
                Using da As New SQLiteDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            End Using
        Catch ex As Exception
            NLog.LogManager.GetCurrentClassLogger.Error(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs every statement even after one fails and reports True only if all succeeded. Statements
    ''' run one by one with no enclosing transaction here, so earlier successes stay applied. An
    ''' empty sequence gives True.
    ''' </summary>
    Private Function ModifyAll(sqls As IEnumerable(Of String)) As Boolean
        Dim ok As Boolean = True
        For Each sql As String In sqls
            ' DBModify is evaluated before AndAlso, so a previous failure never skips later
            ' statements. For results True, False, True, ok ends False and all three statements
            ' ran.
            ok = DBModify(sql) AndAlso ok
        Next
        Return ok
    End Function

    ''' <summary>
    ''' Pairs the two lists by index into one insert statement per point through the given builder,
    ''' always passing False as the builder's last argument.
    ''' </summary>
    Private Shared Function Points(sGUID As Guid, sID As String, xs As List(Of Double), ys As List(Of Double), make As Func(Of Guid, String, Double, Double, Boolean, String)) As List(Of String)
        Dim sqls As New List(Of String)
        ' A missing list gives no statements, so the insert methods that use this helper report
        ' True without touching the database.
        If xs Is Nothing OrElse ys Is Nothing Then Return sqls
        ' Stops at the shorter list: with 3 x values and 2 y values, only 2 statements are built
        ' and the extra x value is dropped.
        For i As Integer = 0 To Math.Min(xs.Count, ys.Count) - 1
            sqls.Add(make(sGUID, sID, xs(i), ys(i), False))
        Next
        Return sqls
    End Function
#End Region

#Region "Soil, project, classification, grain size, volume mass"
    Public Function addSoilSample(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.insertSoilSample(aSoil, False))
    End Function

    Public Function GetSoilSampleInfo(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.SoilSampleInfo(sGUID))
    End Function

    Public Function GetSoilProject(prjGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.SoilProjectInfo(prjGUID, False))
    End Function

    Public Function GetOneProject(soilGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getOneProject(soilGUID))
    End Function

    Public Function InsertClassification(aClassification As Classification) As Boolean
        Return DBModify(SQLprovider.insertClassification(aClassification, False, ""))
    End Function

    Public Function GetClassification(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getClassification(sGUID))
    End Function

    Public Function GetBitumen(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getBitumen(sGUID))
    End Function

    Public Function GetTexture() As DataTable
        Return DBSelect(SQLprovider.getTexture())
    End Function

    Public Function GetSoilLocation(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getSoilGISLocation(sGUID))
    End Function

    Public Function ReplaceGSDistribution(gsd As GrainsizeDistribution) As Boolean
        Return DBModify(SQLprovider.insertGSDistribution(gsd))
    End Function

    ''' <summary>
    ''' The grain size summary row statement, with the key written for the local or the cloud database
    ''' </summary>
    Public Function getReplaceGSDisSQL(gsd As GrainsizeDistribution, isSVCloud As Boolean) As String
        ' The builder writes the soil key in the local form. For the cloud form, every occurrence
        ' of that exact local text is swapped for the cloud text, so this relies on
        ' insertGSDistribution emitting the key exactly as ConvertGUIDToSql(…, False) does.
        Dim sql As String = SQLprovider.insertGSDistribution(gsd)
        If isSVCloud Then sql = sql.Replace(Miscelllaneous.ConvertGUIDToSql(gsd.SoilGUID, False), Miscelllaneous.ConvertGUIDToSql(gsd.SoilGUID, True))
        Return sql
    End Function

    Public Function GetGSdistribution(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getGrainsize(sGUID))
    End Function

    Public Function GetGSDataset(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getGrainsizeData(sGUID, False))
    End Function

    Public Function DeleteGSDataSet(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeleteGSdataSet(sGUID, False))
    End Function

    Public Function ReplaceGSDataset(dataset As List(Of GrainsizeData)) As Boolean
        ' A missing dataset counts as success and nothing is written.
        If dataset Is Nothing Then Return True
        Return ModifyAll(dataset.Select(Function(d) SQLprovider.ReplaceGSdata(d, False)))
    End Function

    Public Function InsertVolumeMess(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.insertVolumeMass(aSoil, False))
    End Function

    Public Function GetVolumeMess(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.getVolumeMass(sGUID))
    End Function

    Public Function GetGuptaRegression() As DataTable
        Return DBSelect(SQLprovider.getGuptaRegression())
    End Function
#End Region

#Region "SWCC and permeability"
    Public Function countSWCCLabData(sGUID As Guid) As DataTable
        ' The key is bound as the 16 bytes of Guid.ToByteArray, so it only matches rows whose
        ' SoilGUID is stored as that byte blob.
        Return DBSelectWith("SELECT count(SoilGUID) as Count FROM SV5_SWCC_Tempe WHERE SoilGUID = @p0;", sGUID.ToByteArray())
    End Function

    Public Function countKsatLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.countKsatPoint(sGUID))
    End Function

    ''' <summary>
    ''' The unsaturated permeability row, with the laboratory ksat (kept with the saturated
    ''' permeability) that its callers read beside it.
    ''' </summary>
    Public Function GetUnSaturatedPermeability(sGUID As Guid) As DataTable
        ' Reads the unsaturated row first, then the lab ksat from the saturated permeability table
        ' for the same soil.
        Dim dt As DataTable = DBSelect(SQLprovider.GetUnSaturatedPermeability(sGUID))
        Dim k As DataTable = DBSelectWith("SELECT Laboratory_ksat FROM SV5_Permeability_k WHERE SoilGUID = @p0;", sGUID.ToByteArray())
        ' The merge is skipped, and dt returned as read, when either query gave Nothing or the
        ' unsaturated query already supplies a Laboratory_ksat column.
        If dt IsNot Nothing AndAlso k IsNot Nothing AndAlso Not dt.Columns.Contains("Laboratory_ksat") Then
            dt.Columns.Add("Laboratory_ksat", GetType(Object))
            For Each row As DataRow In dt.Rows
                ' The first ksat row is copied into every unsaturated row. With no ksat row, each
                ' gets DBNull; any further ksat rows are ignored.
                row("Laboratory_ksat") = If(k.Rows.Count > 0, k.Rows(0)(0), DBNull.Value)
            Next
        End If
        Return dt
    End Function
#End Region

#Region "Compression, rebound, kVoid, shrinkage"
    Public Function GetOneCompression(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneCompression(sGUID))
    End Function

    Public Function UpdateCompressionTwoSlope(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.UpdateTwoSlope(aSoil, False))
    End Function

    Public Function UpdateCompressionPeltatra(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.UpdatePeltatra(aSoil, False))
    End Function

    Public Function UpdateCompressionWeibull(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.UpdateWeibull(aSoil, False))
    End Function

    Public Function UpdateCompressionPower(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.UpdatePower(aSoil, False))
    End Function

    Public Function GetCompressionLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetCompressionLabData(sGUID, False))
    End Function

    Public Function DeleteCompressionLabData(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeleteCompressionLabDataSet(sGUID, False))
    End Function

    Public Function InsertCompressionLabData(aSoil As OneSoil) As Boolean
        ' Each point pairs a net normal stress with its void ratio at the same index.
        Return ModifyAll(Points(aSoil.SoilGUID, aSoil.SoilID, aSoil.SoilData.ComtNet_Normal_Stress, aSoil.SoilData.ComtVoid_Ratio, AddressOf SQLprovider.InsertCompressionLabData))
    End Function

    Public Function GetReboundLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetReboundLabData(sGUID, False))
    End Function

    Public Function DeleteReboundLabData(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeleteReboundLabDataSet(sGUID, False))
    End Function

    Public Function InsertReboundLabData(aSoil As OneSoil) As Boolean
        ' Same pairing as compression, taken from the rebound lists.
        Return ModifyAll(Points(aSoil.SoilGUID, aSoil.SoilID, aSoil.SoilData.RebtNet_Normal_Stress, aSoil.SoilData.RebtVoid_Ratio, AddressOf SQLprovider.InsertReboundLabData))
    End Function

    Public Function GetOnekVoid(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOnekVoid(sGUID))
    End Function

    Public Function GetkVoidLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetkVoidLabData(sGUID, False))
    End Function

    Public Function DeletekVoidLabData(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeletekVoidLabDataSet(sGUID, False))
    End Function

    Public Function InsertkVoidLabData(aSoil As OneSoil) As Boolean
        Dim data As List(Of TimeSerialData) = aSoil.SoilSettings_Seep_Consolidation.SatKAsVrData
        ' No k-versus-void series means nothing to write, which is reported as success.
        If data Is Nothing Then Return True
        ' Each series point becomes one row: KeyValue goes in as the first value and VarValue as
        ' the second.
        Return ModifyAll(data.Select(Function(d) SQLprovider.InsertkVoidLabData(aSoil.SoilGUID, aSoil.SoilID, d.KeyValue, d.VarValue, False)))
    End Function

    Public Function GetOneShrinkage(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneShrinkage(sGUID))
    End Function

    Public Function GetShrinageLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetShrinkageLabData(sGUID, False))
    End Function

    Public Function DeleteShrinkageLabData(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeleteShrinkageLabDataSet(sGUID, False))
    End Function

    Public Function InsertShrinkageLabData(aSoil As OneSoil) As Boolean
        ' Pairs gravimetric water content with void ratio by index, up to the shorter list.
        Return ModifyAll(Points(aSoil.SoilGUID, aSoil.SoilID, aSoil.SoilData.shreGWC, aSoil.SoilData.shreVoid_Ratio, AddressOf SQLprovider.InsertShrinkageLabData))
    End Function
#End Region

#Region "Thermal, unfrozen water"
    Public Function GetOneThermal(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneThermal(sGUID))
    End Function

    Public Function GetThermalLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetThermalLabData(sGUID, False))
    End Function

    Public Function GetOneUnfrozen(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneUnfrozen(sGUID))
    End Function

    Public Function GetUnfrozenCoolingLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetUnfrozenCoolingLabData(sGUID, False))
    End Function

    Public Function GetUnfrozenWarmingLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetUnfrozenWarmingLabData(sGUID, False))
    End Function
#End Region

#Region "Shear strength"
    Public Function GetOneShearStrength(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneShearStrength(sGUID))
    End Function

    Public Function ReplaceOneShearStrength(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.ReplaceOneShearStrength(aSoil, False))
    End Function

    Public Function GetOneDirectShear(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneDirectShear(sGUID))
    End Function

    Public Function GetDirectShearLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetDirectShearLabData(sGUID, False))
    End Function

    Public Function GetOneShearTriaxial(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneShearTriaxial(sGUID))
    End Function

    Public Function GetShearTriaxialLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetShearTriaxialLabData(sGUID, False))
    End Function
#End Region

#Region "Adsorption, diffusion"
    Public Function GetOneAdsorption(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneAdsorption(sGUID))
    End Function

    Public Function ReplaceOneAdsorption(aSoil As OneSoil) As Boolean
        Return DBModify(SQLprovider.ReplaceOneAdsorption(aSoil, False))
    End Function

    Public Function GetAdsorptionLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetAdsorptionLabData(sGUID, False))
    End Function

    Public Function DeleteAdsorptionLabData(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeleteAdsorptionLabDataSet(sGUID, False))
    End Function

    Public Function InsertAdsorptionLabData(aSoil As OneSoil) As Boolean
        Dim d As Soil_Data = aSoil.SoilData
        Dim sqls As New List(Of String)
        ' Rows are built only up to the shortest of the three lists. For example, 5
        ' concentrations, 4 suctions and 6 sorbed values give 4 rows.
        For i As Integer = 0 To Math.Min(d.adsConcentration.Count, Math.Min(d.adsSuction.Count, d.adsSoluteSorbed.Count)) - 1
            sqls.Add(SQLprovider.InsertAdsorptionLabData(aSoil.SoilGUID, aSoil.SoilID, d.adsConcentration(i), d.adsSuction(i), d.adsSoluteSorbed(i), False))
        Next
        Return ModifyAll(sqls)
    End Function

    Public Function GetOneDiffusion(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetOneDiffusion(sGUID))
    End Function

    Public Function GetDiffusionLabData(sGUID As Guid) As DataTable
        Return DBSelect(SQLprovider.GetDiffusionLabData(sGUID, False))
    End Function

    Public Function DeleteDiffusionLabData(sGUID As Guid) As Boolean
        Return DBModify(SQLprovider.DeleteDiffusionLabDataSet(sGUID, False))
    End Function

    Public Function InsertDiffusionLabData(aSoil As OneSoil) As Boolean
        ' Pairs each suction with the diffusion value at the same index.
        Return ModifyAll(Points(aSoil.SoilGUID, aSoil.SoilID, aSoil.SoilData.difeSuction, aSoil.SoilData.difeDe, AddressOf SQLprovider.InsertDiffusionLabData))
    End Function
#End Region

#Region "SQL builders"
    ''' <summary>
    ''' UPDATE of one soil's row: values holds SQL literals by column, the SoilGUID entry is the key
    ''' </summary>
    Public Shared Function UpdateSQLCreator(table As String, values As Dictionary(Of String, String)) As String
        ' Values are pasted in as given, so each must already be a valid SQL literal. The SoilGUID
        ' entry must be present, or the dictionary lookup below throws.
        Dim sets As New List(Of String)
        For Each kv As KeyValuePair(Of String, String) In values
            ' The key column is left out of the SET list so it is only used in WHERE. For example,
            ' {"A": "1", "SoilGUID": "g"} gives "UPDATE T SET A = 1 WHERE SoilGUID = g;".
            If kv.Key <> "SoilGUID" Then sets.Add(kv.Key & " = " & kv.Value)
        Next
        Return "UPDATE " & table & " SET " & String.Join(", ", sets) & " WHERE SoilGUID = " & values("SoilGUID") & ";"
    End Function

    ''' <summary>
    ''' REPLACE of one row: values holds SQL literals by column
    ''' </summary>
    Public Shared Function ReplaceSQLCreator(table As String, values As Dictionary(Of String, String)) As String
        ' A Dictionary enumerates Keys and Values in the same order, so each column lines up with
        ' its value. As in UpdateSQLCreator, values must already be SQL literals.
        Return "REPLACE INTO " & table & " (" & String.Join(",", values.Keys) & ") VALUES (" & String.Join(",", values.Values) & ");"
    End Function
#End Region

#Region "Value conversion (NULL gives the empty value)"
    ''' <summary>
    ''' Besides Nothing and DBNull, text that is empty or only whitespace counts as null for every
    ''' converter below except convertDBString.
    ''' </summary>
    Private Shared Function IsNull(o As Object) As Boolean
        Return o Is Nothing OrElse IsDBNull(o) OrElse (TypeOf o Is String AndAlso CStr(o).Trim() = "")
    End Function

    Public Shared Function convertDBDouble(o As Object) As Double
        ' Null is reported with the Double.MinValue sentinel rather than 0, so callers can tell a
        ' missing value from a stored zero.
        If IsNull(o) Then Return Double.MinValue
        Return convertDBNumberAsDouble(o)
    End Function

    Public Shared Function convertDBDoubleToNullable(o As Object) As Double?
        ' Null maps to an empty Nullable here, while unparseable text still comes back as
        ' Double.MinValue from convertDBNumberAsDouble.
        If IsNull(o) Then Return Nothing
        Return convertDBNumberAsDouble(o)
    End Function

    ''' <summary>
    ''' A number stored as a number or as text (either decimal separator)
    ''' </summary>
    Public Shared Function convertDBNumberAsDouble(o As Object) As Double
        If IsNull(o) Then Return Double.MinValue
        If TypeOf o Is String Then
            Dim d As Double
            ' A comma is turned into a dot before parsing with the invariant culture, so "1,5"
            ' reads as 1.5. Text that still fails, such as "1,234.5" becoming "1.234.5", gives the
            ' same Double.MinValue as null.
            If Double.TryParse(CStr(o).Replace(",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
            Return Double.MinValue
        End If
        Return Convert.ToDouble(o, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Shared Function convertDBSingle(o As Object) As Single
        ' Null gives the Single.MinValue sentinel, mirroring convertDBDouble.
        If IsNull(o) Then Return Single.MinValue
        Return CSng(convertDBNumberAsDouble(o))
    End Function

    Public Shared Function convertDBInteger(o As Object) As Integer
        ' Null gives 0, not a sentinel, so a missing integer cannot be told apart from a stored 0.
        If IsNull(o) Then Return 0
        ' CInt rounds to even, so 2.5 gives 2 and 3.5 gives 4.
        Return CInt(convertDBNumberAsDouble(o))
    End Function

    Public Shared Function convertDBString(o As Object) As String
        ' Only Nothing and DBNull give "". Whitespace text is returned unchanged, unlike the other
        ' converters.
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

    Public Shared Function convertDBBoolean(o As Object) As Boolean
        If IsNull(o) Then Return False
        If TypeOf o Is Boolean Then Return CBool(o)
        If TypeOf o Is String Then
            Dim b As Boolean
            ' "True" or "false" in any letter case parse here. Text such as "1" fails this parse
            ' and falls through to the numeric test, giving True.
            If Boolean.TryParse(CStr(o), b) Then Return b
        End If
        ' Numbers and numeric text are True when non-zero, so 0 and "0" give False.
        Return convertDBNumberAsDouble(o) <> 0
    End Function

    Public Shared Function convertDBDate(o As Object) As Date
        If IsNull(o) Then Return Date.MinValue
        If TypeOf o Is Date Then Return CDate(o)
        Dim d As Date
        ' Text dates are parsed with the invariant culture; anything unparseable gives the same
        ' Date.MinValue as null.
        If Date.TryParse(o.ToString(), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d) Then Return d
        Return Date.MinValue
    End Function

    Public Shared Function convertDBGUID(o As Object) As Guid
        If IsNull(o) Then Return Guid.Empty
        If TypeOf o Is Guid Then Return CType(o, Guid)
        ' A 16-byte blob is rebuilt with the Guid byte constructor, the inverse of the ToByteArray
        ' binding used in the queries above. Blobs of any other length fall through to the text
        ' parse and end as Guid.Empty.
        If TypeOf o Is Byte() AndAlso CType(o, Byte()).Length = 16 Then Return New Guid(CType(o, Byte()))
        Dim g As Guid
        ' Text in any format Guid.TryParse accepts is read here; everything else gives Guid.Empty,
        ' the same as null.
        If Guid.TryParse(o.ToString(), g) Then Return g
        Return Guid.Empty
    End Function
#End Region

End Class
End Namespace
