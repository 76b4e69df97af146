' Holds two serializable settings objects for a climate boundary. One stores osmotic suction as a
' constant, an expression or a time series; the other stores physical crust parameters. For
' osmotic suction, CurrentMethod decides which value Validate checks. It also gates the time
' series: ReadData only fills it, WriteData only writes it and ToTimeDataList only copies it out
' when the method is Linear_Time_Data. Each class has a ConvertUnit that rescales stored values
' when the unit system or time unit changes. The Boolean-returning methods here either return True
' or throw.
Imports System.IO
Imports SYMENIA.SYMENIAUtilities
Imports System.Xml.Serialization
Namespace SVSFEModels.ClimateBC
	''' <summary>
	''' Contain data on osmotic suction
	''' </summary>
	''' <remarks></remarks>
	<Serializable> _
	Public Class OsmoticProperties


#Region "Declarations"

		Private Const MAX_OSMOTIC_SUCTION_LIMIT As Double = 1.0E+06

		''' <summary>
		'''  Using constant osmotic suction value
		''' </summary>
		''' <remarks></remarks>
		Private _curMethod As OSMOTIC_METHOD = OSMOTIC_METHOD.Constant

		''' <summary>
		''' Nullable so an unset constant is not mistaken for zero. Validate reports a missing value
		''' when it has none, and ConvertUnit leaves an unset value unset.
		''' </summary>
		Private _osmoticConstant As Double?
		Private _osmoticExpression As String

		Private _osmoticData As List(Of SYMENIAUtilities.TimeSerialData) = Nothing

#End Region

#Region "Constructors"

		Public Sub New()

		End Sub

#End Region

#Region "Properties"


		Public Property CurrentMethod As OSMOTIC_METHOD
			Set(value As OSMOTIC_METHOD)
				_curMethod = value
			End Set
			Get
				Return _curMethod
			End Get
		End Property

		Public Property OsmoticConstant As Double?
			Set(value As Double?)
				_osmoticConstant = value
			End Set
			Get
				Return _osmoticConstant
			End Get
		End Property


		Public Property OsmoticExpression As String
			Set(value As String)
				_osmoticExpression = value
			End Set
			Get
				Return _osmoticExpression
			End Get
		End Property

		''' <summary>
		''' use to store osmotic suction data when data vary with time
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property OsmoticData As List(Of SYMENIAUtilities.TimeSerialData)
			Get
				' Lazy creation means this getter never returns Nothing. Assigning Nothing through
				' the setter just yields a fresh empty list on the next read.
				If _osmoticData Is Nothing Then
					_osmoticData = New List(Of SYMENIAUtilities.TimeSerialData)
				End If
				Return _osmoticData
			End Get
			Set(value As List(Of SYMENIAUtilities.TimeSerialData))
				_osmoticData = value
			End Set
		End Property

#End Region

#Region "Methods"

		Public Sub AddOsmoticData(time As Single, osmoticSuc As Single)
			Dim timeData As SYMENIAUtilities.TimeSerialData = New SYMENIAUtilities.TimeSerialData(CDbl(time), CDbl(osmoticSuc))
			' Duplicate detection uses List.Contains, so it depends on how TimeSerialData defines
			' equality. A match throws instead of being silently ignored.
			If Not Me.OsmoticData.Contains(timeData) Then
				Me.OsmoticData.Add(timeData)
			Else
				Throw New ClimateException("DuplicatedDataForOsmoticSuctionAtTime:" & CStr(time))
			End If
		End Sub

		Public Sub ClearOsmoticData()
			Me.OsmoticData.Clear()
		End Sub

		''' <summary>
		''' Appends to the caller's lists rather than replacing them, so the duplicate check also
		''' covers times already present. For example, if timeList already holds 0.0 and the series
		''' has time 0, it throws. Items added before the throw stay in the lists. For methods other
		''' than Linear_Time_Data, both lists are left untouched and True is returned.
		''' </summary>
		Public Function ToTimeDataList(timeList As IList(Of Double), osmoticList As IList(Of Double)) As Boolean
			If timeList Is Nothing Then
				Throw New ClimateException("The argument timeList cannot be null.")
			End If
			If osmoticList Is Nothing Then
				Throw New ClimateException("The argument osmoticList cannot be null.")
			End If
			For Each dataItem As SYMENIAUtilities.TimeSerialData In Me.OsmoticData
				If Me.CurrentMethod = OSMOTIC_METHOD.Linear_Time_Data Then
					If Not timeList.Contains(dataItem.KeyValue) Then
						timeList.Add(dataItem.KeyValue)
						osmoticList.Add(dataItem.VarValue)
					Else
						Throw New System.Data.InvalidExpressionException("Duplicated data found for time serial osmotic data for time = " & CStr(dataItem.KeyValue))
					End If
				End If
			Next
			Return True
		End Function


		''' <summary>
		'''
		''' </summary>
		''' <param name="fileFullName"></param>
		''' <param name="isAppended"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function ReadData(ByVal fileFullName As String, ByVal isAppended As Boolean) As Boolean
			Dim sr As StreamReader = Nothing
			Dim readLine As String
			Dim dataArray() As String
			Dim delimitList As New List(Of String)

			' implicitly depends on the locale
			'		separator				:charactor/string
			'		us						: space, comma, tab
			'		fr-FR, es-ES et fi-FI   : space, semi-colon, tab
			If Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "," Then
				delimitList.Add(" ")
				delimitList.Add(vbTab)
				delimitList.Add(";")
				delimitList.Add("|")
			Else
				delimitList.Add(" ")
				delimitList.Add(vbTab)
				delimitList.Add(",")
				delimitList.Add(";")
				delimitList.Add("|")
			End If
			' With a comma decimal separator, comma is not a delimiter. So under fr-FR the line
			' "0;1,5" splits into "0" and "1,5", not three tokens.
			Dim delimits As String() = delimitList.ToArray

			Try
				sr = New StreamReader(fileFullName)
				Dim lineNumber As Integer = 0
				Dim skipData As Boolean = False

				' Clearing happens after the StreamReader opens, so a file that cannot be opened
				' leaves existing data intact. A failure partway through the file leaves the
				' points read so far in place.
				If Not isAppended Then
					ClearOsmoticData()
				End If

				While Not sr.EndOfStream
					readLine = sr.ReadLine().Trim()
					lineNumber += 1
					dataArray = readLine.Split(delimits, StringSplitOptions.RemoveEmptyEntries)
					For i As Integer = 0 To dataArray.Length - 1
						If Not SYMENIAUtilities.Validator.ValidateNumber(dataArray(i)) Then
							If lineNumber > 1 Then
								Throw New IO.InvalidDataException("Data file contains invalid data {" & readLine & "}")
							Else
								skipData = True
							End If
						Else
							skipData = False
						End If
					Next
					' Only the first two values of a line are used. An empty line is skipped; a line
					' with one value makes the whole read fail.
					If Not skipData AndAlso dataArray.Length > 0 Then
						' Under other methods the file is still parsed and checked, but nothing is
						' stored. If isAppended was False, the series has already been cleared.
						' Example: "1.5,0.2" in an en-US culture adds time 1.5 and suction 0.2,
						' passed through Single before being stored as Double.
						If Me.CurrentMethod = OSMOTIC_METHOD.Linear_Time_Data Then
							' time ~ osmotic suction
							AddOsmoticData(CSng(dataArray(0)), CSng(dataArray(1)))
						End If
					End If

				End While

			Catch ex As Exception
				' Every failure is replaced by a plain Exception with a translated message and the
				' file path, without the inner exception attached. This includes the invalid-data
				' exception, a line with a single value and a duplicate time.
				Throw New Exception(GlobalSettings.Language.Translate("FailedToReadDataFromFile", Nothing, Nothing, Nothing, Nothing, Nothing) & ": " & fileFullName)
			Finally
				If sr IsNot Nothing Then
					sr.Close()
				End If
			End Try
			Return True
		End Function

		''' <summary>
		''' write osmotic suction Data
		''' </summary>
		''' <param name="fileFullName"></param>
		''' <remarks></remarks>
		Public Sub WriteData(svDataSource As SYMENIAFrontEndModelSource, ByVal fileFullName As String)
			Dim sw As StreamWriter = Nothing
			Dim unitLength As String
			Dim timeDataText As String

			' Builds the pressure unit label for the header from the model's current unit type and
			' time unit.
			unitLength = GeneralDEF.UNITS.GetUnits(GlobalSettings.SoftwareID, svDataSource.GlobalModelSettings.UnitType, svDataSource.GlobalModelSettings.UnitS.time, _
																						"pressure", "")

			Try
				' Always overwrites. Under methods other than Linear_Time_Data the file is created
				' but nothing is written to it.
				sw = New StreamWriter(fileFullName, False)
				If Me.CurrentMethod = OSMOTIC_METHOD.Linear_Time_Data Then
					timeDataText = "time(" & svDataSource.GlobalModelSettings.UnitS.time & ") osmotic(" & unitLength & ")"
					' The header tokens contain no plain numbers, so ReadData treats this first
					' line as a header and skips it.
					sw.WriteLine(timeDataText)
					For Each snowData As SYMENIAUtilities.TimeSerialData In Me.OsmoticData
						timeDataText = snowData.KeyValue & ", " & snowData.VarValue
						sw.WriteLine(timeDataText)
					Next
				End If
			Catch ex As Exception
				Throw New Exception(GlobalSettings.Language.Translate("FailedToWriteSnowDataToFile", Nothing, Nothing, Nothing, Nothing, Nothing) & ": " & fileFullName)
			Finally
				If sw IsNot Nothing Then
					sw.Close()
				End If
			End Try
		End Sub


		''' <summary>
		'''
		''' </summary>
		''' <param name="oldUnit"></param>
		''' <param name="oldTimeUnit"></param>
		''' <param name="newUnit"></param>
		''' <param name="newTimeUnit"></param>
		''' <remarks></remarks>
		Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, _
													ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
			' The direction flag passed to ConvertUnits is taken from the old unit system only.
			Dim toImperial As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
			' only Pressure
			If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
				' The constant is rescaled only when the unit system changes. A change of time
				' unit alone leaves it as is.
				If oldUnit <> newUnit AndAlso Me.OsmoticConstant.HasValue Then
					Me.OsmoticConstant = CDbl(GeneralDEF.UNITS.ConvertUnits("pressure", toImperial, CSng(Me.OsmoticConstant.Value)))
				End If

				' The expression is not evaluated; it is wrapped and scaled by the factor for 1.0.
				' For example, "10+t" becomes "(10+t)*k", where k is the converted value of 1.
				' Each conversion adds another wrapping layer.
				If oldUnit <> newUnit AndAlso Not Me.OsmoticExpression Is Nothing AndAlso Me.OsmoticExpression.Trim.Length > 0 Then
					' multiplied by the unit
					Me.OsmoticExpression = "(" & Me.OsmoticExpression & ")" & "*" & CStr(GeneralDEF.UNITS.ConvertUnits("pressure", toImperial, 1.0F))
				End If

				' Series points are converted even when only the time unit changed, since each
				' point carries a time as well as a pressure.
				For Each dataItem As SYMENIAUtilities.TimeSerialData In Me.OsmoticData
					dataItem.ConvertUnitWithTime(oldUnit, oldTimeUnit, newUnit, newTimeUnit, "pressure")
				Next
			End If
		End Sub  'ConvertUnit

		''' <summary>
		''' Validate the current value of initial condition
		''' </summary>
		''' <returns>
		''' A <see cref="System.Boolean"/>
		''' </returns>
		Public Function Validate(climateBC As Climate.CBC) As Boolean
			Dim cbcName = climateBC.CBCName


			' Each method checks only its own stored value; values kept for the other methods are
			' ignored.
			If Me.CurrentMethod = OSMOTIC_METHOD.Constant Then
				If Not Me.OsmoticConstant.HasValue Then
					Throw New ClimateException(GlobalSettings.Language.Translate("MissingConstantOsmotic", Nothing, Nothing, Nothing, Nothing, Nothing))
				ElseIf Me.OsmoticConstant.Value < 0 Then
					Throw New ClimateException(GlobalSettings.Language.Translate("TR_Error{param1}ValueMustBeNonNegative", "Osmotic Suction", Nothing, Nothing, Nothing, Nothing))
				End If
			ElseIf Me.CurrentMethod = OSMOTIC_METHOD.Expression Then
				If Me.OsmoticExpression Is Nothing Then
					Throw New ClimateException(GlobalSettings.Language.Translate("MissingExpressionForOsmotic", Nothing, Nothing, Nothing, Nothing, Nothing))
				Else
					' The expression is range-checked only when it parses as a plain number. "-5"
					' is rejected here, but "-5*t" passes.
					If SYMENIAUtilities.Validator.ValidateNumber(Me.OsmoticExpression) AndAlso CSng(Me.OsmoticExpression) < 0 Then
						Throw New ClimateException(GlobalSettings.Language.Translate("TR_Error{param1}ValueMustBeNonNegative", "Osmotic Suction", Nothing, Nothing, Nothing, Nothing))
					End If
				End If

			ElseIf Me.CurrentMethod = OSMOTIC_METHOD.Linear_Time_Data Then
				' A linear time series needs at least two points, so one point is reported as
				' missing data.
				If OsmoticData.Count < 2 Then
					Throw New ClimateException(GlobalSettings.Language.Translate("MissingOsmoticData", Nothing, Nothing, Nothing, Nothing, Nothing))
				End If
			Else
				' Any method value outside the three handled ones is rejected with its numeric
				' code.
				Throw New ClimateException("InvalidOsmoticMethod: " & CInt(Me.CurrentMethod))
			End If
			Return True
		End Function


#End Region

	End Class

	''' <summary>
	''' Contain data on the physical crust
	''' </summary>
	''' <remarks></remarks>
	<Serializable> _
	Public Class PhysicalCrustProperties


#Region "Declarations"

		Public Const MIN_PRECIPITATION As Single = 0.0005F

		Private _preciThreshold As Single?
		''' <summary>
		''' Start time defaults to 0 and coverage to 100. The precipitation threshold and completion
		''' time start unset, so ConvertUnit skips them until they are given values.
		''' </summary>
		Private _crustStartTime As Single? = 0.0F
		Private _crustCompleteTime As Single?
		Private _crustCoverage As Single? = 100.0F

#End Region

#Region "Constructors"

		Public Sub New()

		End Sub

#End Region

#Region "Properties"

		Public Property MinPreciResolvedCrust As Single?
			Set(value As Single?)
				_preciThreshold = value
			End Set
			Get
				Return _preciThreshold
			End Get
		End Property


		Public Property CrustStartTime As Single?
			Set(value As Single?)
				_crustStartTime = value
			End Set
			Get
				Return _crustStartTime
			End Get
		End Property


		Public Property CrustCompleteTime As Single?
			Set(value As Single?)
				_crustCompleteTime = value
			End Set
			Get
				Return _crustCompleteTime
			End Get
		End Property


		Public Property CrustCoverage As Single?
			Set(value As Single?)
				_crustCoverage = value
			End Set
			Get
				Return _crustCoverage
			End Get
		End Property

#End Region

#Region "Methods"

		''' <summary>
		''' Changes in unit
		''' </summary>
		''' <param name="oldUnit"></param>
		''' <param name="oldTimeUnit"></param>
		''' <param name="newUnit"></param>
		''' <param name="newTimeUnit"></param>
		''' <remarks></remarks>
		Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, _
													ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
			' The precipitation threshold is converted as a velocity using both unit system and
			' time unit. The start and completion times follow the time unit only. Coverage is
			' never converted.
			If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
				If Me.MinPreciResolvedCrust.HasValue Then
					Me.MinPreciResolvedCrust = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.MinPreciResolvedCrust.Value, "", "")
				End If
				If Me.CrustStartTime.HasValue Then
					Me.CrustStartTime = GeneralDEF.UNITS.ConvertTime(oldTimeUnit, newTimeUnit, Me.CrustStartTime.Value)
				End If
				If Me.CrustCompleteTime.HasValue Then
					Me.CrustCompleteTime = GeneralDEF.UNITS.ConvertTime(oldTimeUnit, newTimeUnit, Me.CrustCompleteTime.Value)
				End If
			End If
		End Sub  'ConvertUnit

		''' <summary>
		''' Validate the current value of the crust properties
		''' </summary>
		''' <returns>
		''' A <see cref="System.Boolean"/>
		''' </returns>
		Public Function Validate(climateBC As Climate.CBC) As Boolean
			' No crust value is checked, and True is always returned. CBCName is read first, so
			' climateBC must not be Nothing.
			Dim cbcName = climateBC.CBCName
			Return True
		End Function

#End Region

	End Class


End Namespace
