Imports SYMENIA.SYMENIAUtilities
Imports System.Xml.Serialization
Namespace SVSFEModels.ClimateBC
	''' <summary>
	''' Supports class. PrecipitationEvent contains flux in depth over a time. In addition, if calculated with other software
	''' like HYDRUS, start time and duration are also provided.
	''' </summary>
	''' <remarks>Separate single PrecipitationEvent to support class</remarks>
	<Serializable> _
	Public Class PrecipitationEvent
		Implements IComparable(Of PrecipitationEvent)
		Implements Climate.ClimateNDTimeSeriesElement


#Region "Attributes"

		''' <summary>
		''' Time index
		''' </summary>
		''' <remarks></remarks>
		Private _time As Double?

		''' <summary>
		''' Flux: this can be varies over time but the same for any elevation points
		''' </summary>
		Private _flux As Double?


		''' <summary>
		''' Start of precipation event at the time
		''' </summary>
		''' <remarks></remarks>
		Private _startHour As Double?

		''' <summary>
		''' Duration of the precipitation event at the time
		''' </summary>
		''' <remarks></remarks>
		Private _duration As Double?

#End Region

#Region "Constructor"

		Public Sub New()

		End Sub

		Public Sub New(ByVal time As Double, ByVal amount As Double)
			_time = time
			_flux = amount
		End Sub


		Public Sub New(ByVal time As Double, ByVal amount As Double, ByVal start As Double, ByVal duration As Double)
			_time = time
			_flux = amount
			_startHour = start
			_duration = duration
		End Sub

		''' <summary>
		''' All four fields are nullable value types, so the copy shares nothing with the source.
		''' </summary>
		Public Sub New(ByVal obj As PrecipitationEvent)
			_time = obj._time
			_flux = obj._flux
			_startHour = obj._startHour
			_duration = obj._duration
		End Sub
#End Region

#Region "Properties"

		Public Property Time As Double?
			Set(value As Double?)
				_time = value
			End Set
			Get
				Return _time
			End Get
		End Property


		''' <summary>
		'''
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property ElementTime As Double? Implements Climate.ClimateNDTimeSeriesElement.ElementTime
			Set(value As Double?)
				' ElementTime and Time share one field, so setting either changes both.
				Time = value
			End Set
			Get
				Return Time
			End Get
		End Property

		Public Property Flux As Double?
			Set(value As Double?)
				_flux = value
			End Set
			Get
				Return _flux
			End Get
		End Property

		''' <summary>
		''' 	Start and duration are calculated using other software like Hydrus
		''' </summary>
		Public Property Start As Double?
			Set(value As Double?)
				_startHour = value
			End Set
			Get
				Return _startHour
			End Get
		End Property


		Public Property Duration As Double?
			Set(value As Double?)
				_duration = value
			End Set
			Get
				Return _duration
			End Get
		End Property

#End Region

#Region "IComparable<PrecipiationEvent>"
		''' <summary>
		''' Compare this precipitation event with another one
		''' </summary>
		''' <param name="other"></param>
		''' <returns></returns>
		Public Function CompareTo(ByVal other As PrecipitationEvent) As Integer Implements IComparable(Of PrecipitationEvent).CompareTo
			' Nothing sorts before any event.
			If other Is Nothing Then
				Return 1
			End If

			' An event without a time compares as less than any event with a time, and equal to
			' another event without a time.
			If Me.Time.Equals(other.Time) Then
				Return 0
			ElseIf Me.Time.HasValue AndAlso (Not other.Time.HasValue OrElse Me.Time.Value > other.Time.Value) Then
				Return 1
			Else
				Return -1
			End If

		End Function
#End Region

#Region "Methods"



		''' <summary>
		''' Get the string represented in two items: time and total precipitation
		''' </summary>
		''' <returns></returns>
		Public Function ToStringArray() As String()
			' Both entries stay empty unless time and flux are both set. Flux is written with four
			' decimals, so 0.5 gives "0.5000".
			Dim result As String() = {"", ""}
			If Me.Time.HasValue AndAlso Me.Flux.HasValue Then
				result(0) = CStr(Me.Time.Value)
				result(1) = String.Format("{0:F4}", Me.Flux.Value)
			End If
			Return result
		End Function


		Public Overrides Function Equals(obj As Object) As Boolean
			If Me Is obj Then
				Return True
			End If

			If obj IsNot Nothing AndAlso TypeOf obj Is PrecipitationEvent Then
				Dim precipEvent As PrecipitationEvent = CType(obj, PrecipitationEvent)
				' Equality depends on time alone. Flux, start and duration are ignored, so
				' Contains finds any event with the same time.
				Return Me.Time.Equals(precipEvent.Time)
			End If

			Return False
		End Function

		Public Overrides Function GetHashCode() As Integer
			Return GetType(PrecipitationEvent).GetHashCode() Xor
						Me.Time.GetHashCode()
		End Function

#End Region


		''' <summary>
		''' Changes in unit
		''' Give changed in the unit: flux
		''' </summary>
		''' <param name="oldUnit"></param>
		''' <param name="newUnit"></param>
		Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, _
										ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
			' Nothing changes when both the unit system and the time unit match. Time, start and
			' duration are converted as time, and flux as velocity.
			If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
				If Me.Time.HasValue Then
					Me.Time = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "time", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.Time.Value, "", "")
				End If
				If Me.Flux.HasValue Then
					Me.Flux = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "velocity", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.Flux.Value, "", "")
				End If
				If Start.HasValue Then
					Start = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "time", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Start.Value, "", "")
				End If
				If Duration.HasValue Then
					Duration = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "time", oldUnit, newUnit, oldTimeUnit, newTimeUnit, Duration.Value, "", "")
				End If
			End If
		End Sub


	End Class


End Namespace
