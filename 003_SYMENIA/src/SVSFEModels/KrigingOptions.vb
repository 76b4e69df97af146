' Holds the settings for one kriging run (an integer key, a name, X, Y and optional Z coordinate
' lists, and the interpolation, drift, point-selection and variogram choices with their numeric
' parameters) and turns them into a SVCommon.Algorithms.Krigingd through CreateKrigingObject.
' Every property setter that changes a value raises one shared unsaved flag. Callers read that
' flag with NeedsSaving and clear it with MarkAsSaved once the object is persisted. For XML, the
' scalar settings become attributes, while the three coordinate lists are written and read as
' strings through XMLGridX, XMLGridY and XMLGridZ. MemberCopy makes deep copies of the lists for
' the copy constructors, and KrigingOptionsComparer sorts instances by Key.
Imports System.Xml.Serialization
Imports Newtonsoft.Json
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Utilities.Conversion
Namespace SVSFEModels
	<Serializable()> Public Class KrigingOptions

		''' <summary>
		''' Starts True, so a new or copied object reports that it needs saving. It is left out of
		''' binary serialization, and field initializers do not run when BinaryFormatter restores an
		''' object, so a binary-deserialized instance reads False until a setter changes something.
		''' </summary>
		<NonSerialized()> Private _notSaved As Boolean = True

		''' <summary>
		''' -1 is the key of an object built without one, so KrigingOptionsComparer sorts such
		''' objects ahead of any non-negative key.
		''' </summary>
		Private _key As Int32 = -1
		Private _name As String = ""

		''' <summary>
		''' X and Y must be set before CreateKrigingObject or Round is called. Z may stay Nothing,
		''' and that is exactly what Is3DKriging and Is4DKriging test.
		''' </summary>
		Private _gridX As List(Of Double) = Nothing
		Private _gridY As List(Of Double) = Nothing
		Private _gridZ As List(Of Double) = Nothing
		''' <summary>
		''' These defaults match the values CreateKrigingObject forces for KRIGGING_2 and
		''' NEAREST_NEIGHBOR: no drift, zero value 0.0, range 0.3 and sill 1.0.
		''' </summary>
		Private _interpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD = GeneralDEF.GRID_INTERPOLATION_METHOD.KRIGGING_2
		Private _driftType As GeneralDEF.KRIGGING_DRIFT = GeneralDEF.KRIGGING_DRIFT.NO_DRIFT
		Private _pointSelection As GeneralDEF.KRIGGING_POINT_SELECTION = GeneralDEF.KRIGGING_POINT_SELECTION.NEAREST_N
		Private _variogram As GeneralDEF.KRIGGING_VARIOGRAM = GeneralDEF.KRIGGING_VARIOGRAM.SPHERICAL
		Private _range As Double = 0.3
		Private _zeroValue As Double = 0.0
		Private _sill As Double = 1.0
		Private _powerSlope As Double = 1.0
		Private _powerExponent As Double = 1.0
		Private _numPoints As Int32 = 6
		Private _pointRadius As Double = 1.0
		Private _radiusElevScale As Double = 1.0

		Public Sub New()
		End Sub

		Public Sub New(ByVal key As Int32, ByVal name As String)
			_key = key
			_name = name
		End Sub

		''' <summary>
		''' The list arguments are stored as given, not copied, so later edits to the caller's lists
		''' change this object without raising the unsaved flag.
		''' </summary>
		Public Sub New(ByVal key As Int32, ByVal name As String, ByVal gridX As List(Of Double), ByVal gridY As List(Of Double))
			_key = key
			_name = name
			_gridX = gridX
			_gridY = gridY
		End Sub

		Public Sub New(ByVal key As Int32, ByVal name As String, ByVal gridX As List(Of Double), ByVal gridY As List(Of Double), ByVal gridZ As List(Of Double))
			_key = key
			_name = name
			_gridX = gridX
			_gridY = gridY
			_gridZ = gridZ
		End Sub

		Public Sub New(ByVal key As Int32, ByVal name As String, ByVal gridX As List(Of Double), ByVal gridY As List(Of Double),
		  ByVal interpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD, ByVal driftType As GeneralDEF.KRIGGING_DRIFT)
			_key = key
			_name = name
			_gridX = gridX
			_gridY = gridY
			_interpolationMethod = interpolationMethod
			_driftType = driftType
		End Sub

		Public Sub New(ByVal key As Int32, ByVal name As String, ByVal gridX As List(Of Double), ByVal gridY As List(Of Double), ByVal gridZ As List(Of Double),
		  ByVal interpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD, ByVal driftType As GeneralDEF.KRIGGING_DRIFT)
			_key = key
			_name = name
			_gridX = gridX
			_gridY = gridY
			_gridZ = gridZ
			_interpolationMethod = interpolationMethod
			_driftType = driftType
		End Sub

		''' <summary>
		''' Sill, variogram and the two power parameters are not taken here and keep their field
		''' defaults.
		''' </summary>
		Public Sub New(ByVal key As Int32, ByVal name As String, ByVal gridX As List(Of Double), ByVal gridY As List(Of Double),
		  ByVal interpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD, ByVal driftType As GeneralDEF.KRIGGING_DRIFT,
		  ByVal pointSelection As GeneralDEF.KRIGGING_POINT_SELECTION, ByVal range As Double, ByVal zeroValue As Double, ByVal numPoints As Int32,
		  ByVal pointRadius As Double, ByVal radiusElevScale As Double)
			_key = key
			_name = name
			_gridX = gridX
			_gridY = gridY
			_interpolationMethod = interpolationMethod
			_driftType = driftType
			_pointSelection = pointSelection
			_range = range
			_zeroValue = zeroValue
			_numPoints = numPoints
			_pointRadius = pointRadius
			_radiusElevScale = radiusElevScale
		End Sub

		Public Sub New(ByVal key As Int32, ByVal name As String, ByVal gridX As List(Of Double), ByVal gridY As List(Of Double), ByVal gridZ As List(Of Double),
		  ByVal interpolationMethod As GeneralDEF.GRID_INTERPOLATION_METHOD, ByVal driftType As GeneralDEF.KRIGGING_DRIFT,
		  ByVal pointSelection As GeneralDEF.KRIGGING_POINT_SELECTION, ByVal range As Double, ByVal zeroValue As Double, ByVal numPoints As Int32,
		  ByVal pointRadius As Double, ByVal radiusElevScale As Double)
			_key = key
			_name = name
			_gridX = gridX
			_gridY = gridY
			_gridZ = gridZ
			_interpolationMethod = interpolationMethod
			_driftType = driftType
			_pointSelection = pointSelection
			_range = range
			_zeroValue = zeroValue
			_numPoints = numPoints
			_pointRadius = pointRadius
			_radiusElevScale = radiusElevScale
		End Sub

		''' <summary>
		''' Deep-copies every setting of n through MemberCopy. _notSaved keeps its initial True
		''' because MemberCopy does not touch it.
		''' </summary>
		Public Sub New(n As KrigingOptions)
			' copy constructor
			MemberCopy(n)
		End Sub

		''' <summary>
		''' Key is applied after MemberCopy so that it replaces the key copied from n; for example,
		''' copying an object with Key 4 using key 9 gives Key 9 and every other setting from n.
		''' </summary>
		Public Sub New(ByVal key As Int32, ByVal n As KrigingOptions)
			' copy constructor
			MemberCopy(n)
			_key = key
		End Sub

		<XmlAttribute()> Public Property Key() As Int32
			Get
				Return _key
			End Get
			Set(ByVal value As Int32)
				' Scalar setters raise the unsaved flag only when the value really changes, so
				' assigning the same value leaves a saved object marked as saved.
				If Not _key = value Then
					_key = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property Name() As String
			Get
				Return _name
			End Get
			Set(ByVal value As String)
				If Not _name = value Then
					_name = value
					_notSaved = True
				End If
			End Set
		End Property

		''' <summary>
		''' GridX is kept out of XML, and its data travels through XMLGridX instead. This setter
		''' marks the object unsaved even when the same list is assigned again.
		''' </summary>
		<XmlIgnore()> Public Property GridX() As List(Of Double)
			Get
				Return _gridX
			End Get
			Set(ByVal value As List(Of Double))
				_gridX = value
				_notSaved = True
			End Set
		End Property
		''' <summary>
		''' String form of _gridX for XmlSerializer, built with Array1DToString and parsed back with
		''' StringToList1D_Double. Reading replaces the list with the parsed one and marks the
		''' object unsaved.
		''' </summary>
		<XmlElement("GridX")> Public Property XMLGridX() As String
			Get
				Return Array1DToString(_gridX, -1)
			End Get
			Set(ByVal value As String)
				_gridX = StringToList1D_Double(value)
				_notSaved = True
			End Set
		End Property

		<XmlIgnore()> Public Property GridY() As List(Of Double)
			Get
				Return _gridY
			End Get
			Set(ByVal value As List(Of Double))
				_gridY = value
				_notSaved = True
			End Set
		End Property
		''' <summary>
		''' Same string round trip as XMLGridX, applied to _gridY.
		''' </summary>
		<XmlElement("GridY")> Public Property XMLGridY() As String
			Get
				Return Array1DToString(_gridY, -1)
			End Get
			Set(ByVal value As String)
				_gridY = StringToList1D_Double(value)
				_notSaved = True
			End Set
		End Property

		<XmlIgnore()> Public Property GridZ() As List(Of Double)
			Get
				Return _gridZ
			End Get
			Set(ByVal value As List(Of Double))
				_gridZ = value
				_notSaved = True
			End Set
		End Property
		''' <summary>
		''' Same string round trip as XMLGridX, applied to the optional _gridZ.
		''' </summary>
		<XmlElement("GridZ")> Public Property XMLGridZ() As String
			Get
				Return Array1DToString(_gridZ, -1)
			End Get
			Set(ByVal value As String)
				_gridZ = StringToList1D_Double(value)
				_notSaved = True
			End Set
		End Property

		<XmlAttribute()> Public Property InterpolationMethod() As GeneralDEF.GRID_INTERPOLATION_METHOD
			Get
				Return _interpolationMethod
			End Get
			Set(ByVal value As GeneralDEF.GRID_INTERPOLATION_METHOD)
				If Not _interpolationMethod = value Then
					_interpolationMethod = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property DriftType() As GeneralDEF.KRIGGING_DRIFT
			Get
				Return _driftType
			End Get
			Set(ByVal value As GeneralDEF.KRIGGING_DRIFT)
				If Not _driftType = value Then
					_driftType = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property Variogram() As GeneralDEF.KRIGGING_VARIOGRAM
			Get
				Return _variogram
			End Get
			Set(ByVal value As GeneralDEF.KRIGGING_VARIOGRAM)
				If Not _variogram = value Then
					_variogram = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property PointSelection() As GeneralDEF.KRIGGING_POINT_SELECTION
			Get
				Return _pointSelection
			End Get
			Set(ByVal value As GeneralDEF.KRIGGING_POINT_SELECTION)
				If Not _pointSelection = value Then
					_pointSelection = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property Range() As Double
			Get
				Return _range
			End Get
			Set(ByVal value As Double)
				If Not _range = value Then
					_range = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property ZeroValue() As Double
			Get
				Return _zeroValue
			End Get
			Set(ByVal value As Double)
				If Not _zeroValue = value Then
					_zeroValue = value
					_notSaved = True
				End If
			End Set
		End Property
		<XmlAttribute()> Public Property Sill() As Double
			Get
				Return _sill
			End Get
			Set(ByVal value As Double)
				If Not _sill = value Then
					_sill = value
					_notSaved = True
				End If
			End Set
		End Property
		<XmlAttribute()> Public Property PowerSlope() As Double
			Get
				Return _powerSlope
			End Get
			Set(ByVal value As Double)
				If Not _powerSlope = value Then
					_powerSlope = value
					_notSaved = True
				End If
			End Set
		End Property
		<XmlAttribute()> Public Property PowerExponent() As Double
			Get
				Return _powerExponent
			End Get
			Set(ByVal value As Double)
				If Not _powerExponent = value Then
					_powerExponent = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property NumPoints() As Int32
			Get
				Return _numPoints
			End Get
			Set(ByVal value As Int32)
				If Not _numPoints = value Then
					_numPoints = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property PointRadius() As Double
			Get
				Return _pointRadius
			End Get
			Set(ByVal value As Double)
				If Not _pointRadius = value Then
					_pointRadius = value
					_notSaved = True
				End If
			End Set
		End Property

		<XmlAttribute()> Public Property RadiusElevScale() As Double
			Get
				Return _radiusElevScale
			End Get
			Set(ByVal value As Double)
				If Not _radiusElevScale = value Then
					_radiusElevScale = value
					_notSaved = True
				End If
			End Set
		End Property

		''' <summary>
		''' True exactly when no Z list is held, and Is4DKriging always returns the opposite.
		''' </summary>
		Public Function Is3DKriging() As Boolean
			If _gridZ Is Nothing Then
				Return True
			Else
				Return False
			End If
		End Function

		Public Function Is4DKriging() As Boolean
			If _gridZ Is Nothing Then
				Return False
			Else
				Return True
			End If
		End Function

		''' <summary>
		''' Passes the X and Y lists as arrays to the Krigingd constructor, copies the method, point
		''' count, selection, range, zero value, drift, sill, variogram and power settings onto it,
		''' then assigns the X array to Grid.X. _gridX and _gridY must not be Nothing, because
		''' ToArray is called on both.
		''' </summary>
		Public Function CreateKrigingObject(ByVal scatter As SVCommon.Geometry.Polygon3d) As SVCommon.Algorithms.Krigingd
			Dim krigeObj = New SVCommon.Algorithms.Krigingd(scatter, Me._gridX.ToArray, Me._gridY.ToArray)
			krigeObj.GridInterpolationMethod = Me._interpolationMethod
			krigeObj.NumPoints = Me._numPoints
			krigeObj.PointSelection = Me._pointSelection
			krigeObj.Range = Me._range
			krigeObj.ZeroValue = Me._zeroValue
			krigeObj.Drift = Me._driftType
			krigeObj.Sill = Me._sill
			krigeObj.Variogram = Me._variogram
			krigeObj.PowerSlope = Me._powerSlope
			krigeObj.PowerExponent = Me._powerExponent
			krigeObj.Grid.X = Me._gridX.ToArray

			' For KRIGGING_2 and NEAREST_NEIGHBOR, the stored drift, zero value, range and sill
			' are overridden with fixed values. For example, an object with Range 0.8 and Sill 2.5
			' still yields a Krigingd with Range 0.3 and Sill 1.0, while any other method keeps
			' the stored values.
			If krigeObj.GridInterpolationMethod = GeneralDEF.GRID_INTERPOLATION_METHOD.KRIGGING_2 OrElse krigeObj.GridInterpolationMethod = GeneralDEF.GRID_INTERPOLATION_METHOD.NEAREST_NEIGHBOR Then
				krigeObj.Drift = GeneralDEF.KRIGGING_DRIFT.NO_DRIFT
				krigeObj.ZeroValue = 0.0
				krigeObj.Range = 0.3
				krigeObj.Sill = 1.0

			End If
			Return krigeObj

		End Function

		''' <summary>
		''' Rounds the grid coordinates, range and zero value in place, without raising the unsaved
		''' flag. Math.Round rounds halves to even by default, so 0.125 to two places becomes 0.12,
		''' and decimalPlaces outside 0 to 15 makes it throw. Only _gridZ may be Nothing here.
		''' </summary>
		Public Sub Round(decimalPlaces As Integer)
			For i As Integer = 0 To _gridX.Count - 1
				_gridX(i) = Math.Round(_gridX(i), decimalPlaces)
			Next

			For i As Integer = 0 To _gridY.Count - 1
				_gridY(i) = Math.Round(_gridY(i), decimalPlaces)
			Next

			If _gridZ IsNot Nothing Then
				For i = 0 To _gridZ.Count - 1
					_gridZ(i) = Math.Round(_gridZ(i), decimalPlaces)
				Next
			End If

			_range = Math.Round(_range, decimalPlaces)
			_zeroValue = Math.Round(_zeroValue, decimalPlaces)
		End Sub

		Public Overridable Function NeedsSaving() As Boolean
			Return _notSaved
		End Function

		Public Overridable Sub MarkAsSaved()
			_notSaved = False
		End Sub

		Public Overridable Sub MemberCopy(obj As Object)
			' Skipping a self-copy is needed because each list is cleared before the source list
			' is read, so copying an object onto itself would lose its grids.
			If Not Object.ReferenceEquals(Me, obj) Then
				' obj must be a non-null KrigingOptions: any other type makes DirectCast throw,
				' and Nothing fails on the first field read.
				Dim m As KrigingOptions = DirectCast(obj, KrigingOptions)
				_key = m._key
				_name = m._name
				' Each list is rebuilt as a new List so the copy shares no list with its source. A
				' source list that is Nothing stays Nothing.
				_gridX = Nothing
				If Not m._gridX Is Nothing Then
					_gridX = New List(Of Double)
					_gridX.AddRange(m._gridX)
				End If
				_gridY = Nothing
				If Not m._gridY Is Nothing Then
					_gridY = New List(Of Double)
					_gridY.AddRange(m._gridY)
				End If
				_gridZ = Nothing
				If Not m._gridZ Is Nothing Then
					_gridZ = New List(Of Double)
					_gridZ.AddRange(m._gridZ)
				End If
				_interpolationMethod = m._interpolationMethod
				_driftType = m._driftType
				_pointSelection = m._pointSelection
				_variogram = m._variogram
				_range = m._range
				_zeroValue = m._zeroValue
				_sill = m._sill
				_powerSlope = m._powerSlope
				_powerExponent = m._powerExponent
				_numPoints = m._numPoints
				_pointRadius = m._pointRadius
				_radiusElevScale = m._radiusElevScale
			End If
		End Sub

		Public Overridable Sub Validate()
			' Nothing yet
		End Sub


	End Class

	''' <summary>
	''' Orders options by Key, ascending. The non-generic overload casts its arguments and delegates
	''' to the generic one, so both must be KrigingOptions instances and neither may be Nothing.
	''' </summary>
	Public Class KrigingOptionsComparer : Implements IComparer, IComparer(Of KrigingOptions)

		Public Function Compare(ByVal a As Object, ByVal b As Object) As Integer Implements IComparer.Compare
			Dim optionsA As KrigingOptions = DirectCast(a, KrigingOptions)
			Dim optionsB As KrigingOptions = DirectCast(b, KrigingOptions)
			Return Compare(optionsA, optionsB)
		End Function

		Public Function Compare(ByVal a As KrigingOptions, ByVal b As KrigingOptions) As Integer Implements IComparer(Of KrigingOptions).Compare
			Return a.Key.CompareTo(b.Key)
		End Function

	End Class

End Namespace
