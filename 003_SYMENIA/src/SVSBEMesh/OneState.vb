Imports System
Imports System.Collections.Generic

Namespace SVSBEMesh
	''' <summary>
	''' This class represents the all of the transient and/or geometry data for a single time/stage.
	''' It creates a list of Zone objects.
	''' </summary>
	<[Serializable]>
	Public Class OneState
		Inherits List(Of SYMENIA.CalroTec.Geometry.Zoned)

		''' <summary>
		''' Constructor to make a state.
		''' </summary>
		Public Sub New()
			MyBase.New()

		End Sub

		' for transient, Transient = true
		Private _transient As Boolean = False
		Public Property Transient() As Boolean
			Get
				Return _transient
			End Get
			Set(ByVal Value As Boolean)
				_transient = Value
			End Set
		End Property

		' for transient, teh time is not nan
		Private _time As Double = Double.NaN
		''' <summary>
		''' NaN means no time has been set, which is the normal case for a non-transient state.
		''' </summary>
		Public Property Time() As Double
			Get
				Return _time
			End Get
			Set(ByVal Value As Double)
				_time = Value
			End Set
		End Property

		' total or max time, for normalization and statistics
		Private _timeTotal As Double = Double.NaN
		Public Property TimeTotal() As Double
			Get
				Return _timeTotal
			End Get
			Set(ByVal Value As Double)
				_timeTotal = Value
			End Set
		End Property

		' our units for time
		Private _timeUnit As String = Nothing
		Public Property TimeUnit() As String
			Get
				Return _timeUnit
			End Get
			Set(ByVal Value As String)
				_timeUnit = Value
			End Set
		End Property

		' for non-transient, Stage = 0 + layer number
		Private _stage As Integer = -1
		''' <summary>
		''' -1 means no stage has been set.
		''' </summary>
		Public Property Stage() As Integer
			Get
				Return _stage
			End Get
			Set(ByVal Value As Integer)
				_stage = Value
			End Set
		End Property

		' total or max stage, for normalization and statistics
		Private _stageTotal As Integer = 0
		Public Property StageTotal() As Integer
			Get
				Return _stageTotal
			End Get
			Set(ByVal Value As Integer)
				_stageTotal = Value
			End Set
		End Property

		' name or description, typically a formatted form of the time and/or layer
		Private _friendlyDescription As String = ""
		''' <summary>
		''' The friendly name for this state
		''' </summary>
		''' <value>The friendly name for this state</value>
		''' <returns>The friendly name for this state</returns>
		Public Property FriendlyDescription() As String
			Get
				Return _friendlyDescription
			End Get
			Set(ByVal Value As String)
				If _friendlyDescription = Value Then Return
				_friendlyDescription = Value
			End Set
		End Property

		' selection status (to render and/or export or not), basically a filter
		Private _selected As Boolean = True
		''' <summary>
		''' Defaults to True, so new states are included until they are filtered out.
		''' </summary>
		Public Property Selected() As Boolean
			Get
				Return _selected
			End Get
			Set(ByVal Value As Boolean)
				_selected = Value
			End Set
		End Property

		' variable range data -- min and max for each variable
		Private _variableMin() As Double
		Private _variableMax() As Double

		''' <summary>
		''' The internal array itself is returned, so changing its elements changes this state's
		''' held range. It is Nothing until RecalculateMaxMin has run on a non-empty state.
		''' </summary>
		Public ReadOnly Property VariableMin() As Double()
			Get
				Return _variableMin
			End Get
		End Property

		Public ReadOnly Property VariableMax() As Double()
			Get
				Return _variableMax
			End Get
		End Property

		' reset the held max and min
		Public Sub RecalculateMaxMin()
			Dim varCount As Integer
			Dim i As Integer
			Dim j As Integer

			' An empty state clears both arrays, so VariableMin and VariableMax must be checked
			' for Nothing.
			If Me.Count = 0 Then
				_variableMin = Nothing
				_variableMax = Nothing
				Return
			End If

			' get variable count
			' NOTE: this should be consistant throughout the state
			varCount = Me(0).Variables.Count

			' re-dimension the arrays
			ReDim _variableMin(0 To varCount - 1)
			ReDim _variableMax(0 To varCount - 1)

			' Each variable is seeded from zone 0 and then folded over zones 1 to Count-1. Every
			' zone must have at least as many VariableMinimums and VariableMaximums entries as
			' zone 0 has variables, or the indexing throws. Math.Min and Math.Max return NaN if
			' either input is NaN, so one NaN in any zone carries into the held range.
			For i = 0 To varCount - 1
				' initialize
				_variableMin(i) = Me(0).VariableMinimums(i)
				_variableMax(i) = Me(0).VariableMaximums(i)

				' check the rest
				For j = 1 To Me.Count - 1
					_variableMin(i) = Math.Min(_variableMin(i), Me(j).VariableMinimums(i))
					_variableMax(i) = Math.Max(_variableMax(i), Me(j).VariableMaximums(i))
				Next
			Next
		End Sub

		''' <summary>
		''' This is for faster search on stages through the cache lookup method.  Since these
		''' caused problems when serializing, we will allow them to be regenerated as needed
		''' instead of deserialized. Re-serialization initialized to null
		''' on restoration of saved file.
		''' </summary>
		<NonSerialized()> Public VariableLookupCache2D() As CytaDex.ElevationCache

		''' <summary>
		''' This is for faster 3D interpolation on stages through the cache lookup method.
		''' Since these caused problems when serializing, we will allow them to be regenerated as needed
		''' instead of deserialized. Re-serialization initialized to null
		''' on restoration of saved file.
		''' </summary>
		<NonSerialized()> Public VariableLookupCache3D() As CytaDex.TetrahedronLerpCache

		''' <summary>
		''' Like the two caches above, this is not serialized and is Nothing after a saved state is
		''' restored.
		''' </summary>
		<NonSerialized()> Public VariableBlockLookupCache3D As SYMENIA.Model.BlockModel.PolyhedralModel(Of Double())

	End Class
End Namespace
