' Interpolates scattered XYZ points onto a rectangular XY grid by kriging, with an optional linear
' or quadratic drift, storing one estimated Z per grid node. A caller sets the grid lines, scatter
' and variogram settings through the constructors and properties, then calls Initialize once to
' build shifted copies of the scatter and grid and a kd-tree over the scatter. Next comes
' CalculateOnePoint for each node (i, j), and finally FinalizeCalculation moves the grid lines
' back to their original coordinates. CalculateOnePoint picks the neighbours for a node, and
' CalculateSinglePoint derives a nugget, sill and range from them, solves the kriging system built
' with CalculateVariogram, and weights the neighbours' Z values. Property setters flag the object
' unsaved until MarkAsSaved is called, and MemberCopy serves both the copy constructor and Clone.
Option Explicit On
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports CytaDex
Imports SYMENIA.CalroTec.Utilities
Imports System.Xml.Serialization

Namespace CalroTec.Algorithms

  <Serializable()>
  Public Class Krigingd : Implements ICloneable

#Region "Variable declaration"

    ''' <summary>
    ''' Starts True so a newly built object reports that it needs saving; every property setter
    ''' except ID sets it again, and only MarkAsSaved clears it.
    ''' </summary>
    Private _notSaved As Boolean = True

    ' Criterion properties
    Private _id As Integer = 0
    Private _gridInterpolationMethod As GRID_INTERPOLATION_METHOD = GRID_INTERPOLATION_METHOD.KRIGGING_1
    ''' <summary>
    ''' Mapped to a polynomial drift order in CalculateOnePoint: LINEAR gives 1, QUADRATIC gives 2,
    ''' anything else 0.
    ''' </summary>
    Private _driftType As KRIGGING_DRIFT = KRIGGING_DRIFT.NO_DRIFT
    ' Global variables of the class will follow below:
    Private _variogram As KRIGGING_VARIOGRAM = KRIGGING_VARIOGRAM.SPHERICAL
    ''' <summary>
    ''' Decides which scatter points CalculateOnePoint hands to CalculateSinglePoint: the whole
    ''' scatter, the nearest neighbours, or an octant-sized neighbour set.
    ''' </summary>
    Private _pointSelection As KRIGGING_POINT_SELECTION = KRIGGING_POINT_SELECTION.NEAREST_N
    ''' <summary>
    ''' Not a distance: CalculateSinglePoint multiplies it by the XY distance between the first and
    ''' last selected points to get the variogram range a, so 0.3 with points 100 apart gives a =
    ''' 30.
    ''' </summary>
    Private _range As Double = 0.3
    ''' <summary>
    ''' Nugget ratio: the nugget c0 is the selection's variance times this factor, so 0 gives no
    ''' nugget.
    ''' </summary>
    Private _zeroValue As Double = 0
    Private _sill As Double = 1
    ''' <summary>
    ''' Used only by the POWER variogram, as the slope and exponent applied to h in place of c1 and
    ''' a.
    ''' </summary>
    Private _powerSlope As Double = 1
    Private _powerExponent As Double = 1
    ''' <summary>
    ''' Neighbour count for NEAREST_N; OCTANT integer-divides it by 8 to get a count per octant.
    ''' </summary>
    Private _numPoints As Integer = 6
    Private _scatter As New Polygon3d
    ' New in version 2.6.0.1:
    Private _nX As Integer = 0
    Private _nY As Integer = 0
    Private _valueX() As Double = Nothing
    Private _valueY() As Double = Nothing
    Private _c0 As Double = 0
    Private _c1 As Double = 0
    Private _a As Double = 0
    Private _v As Double(,) = Nothing
    ''' <summary>
    ''' Receives the computed Z values; between Initialize and FinalizeCalculation its X and Y lines
    ''' are held shifted by _offsetbb's minimum.
    ''' </summary>
    Private _grid As New Gridd                                       'G1 (M_WH+1) volume grids in XY dimension
    ''' <summary>
    ''' Bounding box of the grid built in Initialize; its minimum X, Y and Z are the shift that
    ''' RemoveLargeOffsets subtracts and adds back.
    ''' </summary>
    Private _offsetbb As BoundingBox3d
    ''' <summary>
    ''' kd-tree over the shifted scatter, answering the neighbour searches in CalculateOnePoint.
    ''' </summary>
    Private _scatterData As DoubleKDTree2D
    ''' <summary>
    ''' Sorted, shifted scatter copy, used as the selection when every point is chosen.
    ''' </summary>
    Private _scatterShifted As Polygon3d

#End Region

#Region "Constructors and finalizers"

    ' Initializes a new instance of the class.
    Public Sub New()

    End Sub

    ' Initializes a new instance of the class when number of grid points
    ' is supplied.
    Public Sub New(ByVal scatter As Polygon3d, ByVal nX As Integer, ByVal nY As Integer)
      ' First do checks
      If nX < 2 Then
        Throw New IndexOutOfRangeException("At least two grid X lines are required!")
      End If
      If nY < 2 Then
        Throw New IndexOutOfRangeException("At least two grid Y lines are required!")
      End If
      If scatter.Count < 3 Then
        Throw New IndexOutOfRangeException("At least three scatter points are required!")
      End If
      ' The arrays are zero-filled and this overload sets no grid line values, so every grid line
      ' is 0 until X and Y are assigned.
      _nX = nX
      _nY = nY
      ReAllocateArrays()
      ' The scatter is stored as a clone rather than as the caller's reference.
      _scatter = scatter.Clone
    End Sub

    ' Initializes a new instance of the class when the grid lines
    ' are supplied.
    Public Sub New(ByVal scatter As Polygon3d, ByVal gridX() As Double, ByVal gridY() As Double)
      ' First do checks
      If gridX Is Nothing Then
        Throw New ArgumentNullException("gridX parameter cannot be Nothing!")
      End If
      If gridY Is Nothing Then
        Throw New ArgumentNullException("gridY parameter cannot be Nothing!")
      End If
      If gridX.Length < 2 Then
        Throw New IndexOutOfRangeException("At least two grid X lines are required!")
      End If
      If gridY.Length < 2 Then
        Throw New IndexOutOfRangeException("At least two grid Y lines are required!")
      End If
      If scatter.Count < 3 Then
        Throw New IndexOutOfRangeException("At least three scatter points are required!")
      End If
      _nX = gridX.Length
      _nY = gridY.Length
      ' ReAllocateArrays sizes the arrays from _nX and _nY, which must be set first; values are
      ' then copied element by element so the caller's arrays stay independent.
      ReAllocateArrays()
      ' Next, copy the grid data
      With Me
        For i As Integer = 0 To ._nX - 1
          ._valueX(i) = gridX(i)
        Next i
        For i As Integer = 0 To ._nY - 1
          ._valueY(i) = gridY(i)
        Next i
      End With
      _scatter = scatter.Clone
    End Sub

    ' Initializes a new instance of the class when a grid
    ' is supplied.
    Public Sub New(ByVal scatter As Polygon3d, ByVal p As Gridd)
      ' First do checks
      If p.NX < 2 Then
        Throw New IndexOutOfRangeException("At least two grid X lines are required!")
      End If
      If p.NY < 2 Then
        Throw New IndexOutOfRangeException("At least two grid Y lines are required!")
      End If
      If scatter.Count < 3 Then
        Throw New IndexOutOfRangeException("At least three scatter points are required!")
      End If
      ' Only the grid line positions are taken from p; its Z values are not copied.
      _nX = p.NX
      _nY = p.NY
      ReAllocateArrays()
      ' Next, copy the grid data
      With Me
        For i As Integer = 0 To ._nX - 1
          ._valueX(i) = p.X(i)
        Next i
        For i As Integer = 0 To ._nY - 1
          ._valueY(i) = p.Y(i)
        Next i
      End With
      _scatter = scatter.Clone
    End Sub

    ' Initializes a new instance of the class from the original class.
    Public Sub New(ByVal k As Krigingd)
      ' Follows MemberCopy's rules, so the new instance has no kd-tree or shifted data until
      ' Initialize runs.
      MemberCopy(k)
    End Sub

#End Region

#Region "Properties"

    <XmlIgnore()>
    Public Property ID() As Integer
      Get
        Return _id
      End Get
      Set(ByVal Value As Integer)
        ' Unlike the other setters, changing ID leaves the saved flag untouched.
        If _id <> Value Then
          _id = Value
        End If
      End Set
    End Property

    <XmlAttribute()>
    Public Property GridInterpolationMethod() As GRID_INTERPOLATION_METHOD
      Get
        Return _gridInterpolationMethod
      End Get
      Set(ByVal Value As GRID_INTERPOLATION_METHOD)
        If _gridInterpolationMethod <> Value Then
          _gridInterpolationMethod = Value
          _notSaved = True
        End If
      End Set
    End Property

    <XmlAttribute()>
    Public Property Drift() As KRIGGING_DRIFT
      Get
        Return _driftType
      End Get
      Set(ByVal Value As KRIGGING_DRIFT)
        If _driftType <> Value Then
          _driftType = Value
          _notSaved = True
        End If
      End Set
    End Property

    <XmlAttribute()>
    Public Property Variogram() As KRIGGING_VARIOGRAM
      Get
        Return _variogram
      End Get
      Set(ByVal Value As KRIGGING_VARIOGRAM)
        If _variogram <> Value Then
          _variogram = Value
          _notSaved = True
        End If
      End Set
    End Property

    <XmlAttribute()>
    Public Property PointSelection() As KRIGGING_POINT_SELECTION
      Get
        Return _pointSelection
      End Get
      Set(ByVal Value As KRIGGING_POINT_SELECTION)
        If _pointSelection <> Value Then
          _pointSelection = Value
          _notSaved = True
        End If
      End Set
    End Property

    Public Property Range() As Double
      Get
        Return _range
      End Get
      Set(ByVal Value As Double)
        If _range <> Value Then
          _range = Value
          _notSaved = True
        End If
      End Set
    End Property

    Public Property ZeroValue() As Double
      Get
        Return _zeroValue
      End Get
      Set(ByVal Value As Double)
        If _zeroValue <> Value Then
          _zeroValue = Value
          _notSaved = True
        End If
      End Set
    End Property
    Public Property Sill() As Double
      Get
        Return _sill
      End Get
      Set(ByVal Value As Double)
        If _sill <> Value Then
          _sill = Value
          _notSaved = True
        End If
      End Set
    End Property
    Public Property PowerSlope() As Double
      Get
        Return _powerSlope
      End Get
      Set(ByVal Value As Double)
        If _powerSlope <> Value Then
          _powerSlope = Value
          _notSaved = True
        End If
      End Set
    End Property
    Public Property PowerExponent() As Double
      Get
        Return _powerExponent
      End Get
      Set(ByVal Value As Double)
        If _powerExponent <> Value Then
          _powerExponent = Value
          _notSaved = True
        End If
      End Set
    End Property
    Public Property NumPoints() As Integer
      Get
        Return _numPoints
      End Get
      Set(ByVal Value As Integer)
        If _numPoints <> Value Then
          _numPoints = Value
          _notSaved = True
        End If
      End Set
    End Property

    Public Property Scatter() As Polygon3d
      Get
        Return _scatter
      End Get
      Set(ByVal Value As Polygon3d)
        ' The getter hands out the internal polygon but the setter stores a clone; passing Nothing
        ' fails on the Clone call.
        _scatter = Value.Clone
        _notSaved = True
      End Set
    End Property

    <XmlAttribute()>
    Public Property NX() As Integer
      Get
        Return _nX
      End Get
      Set(ByVal Value As Integer)
        If _nX <> Value Then
          _nX = Value
          ' ReDim Preserve keeps existing grid line values up to the new length and fills added
          ' lines with 0; a count of 0 drops the array.
          ReAllocateArrays()
          _notSaved = True
        End If
      End Set
    End Property

    <XmlAttribute()>
    Public Property NY() As Integer
      Get
        Return _nY
      End Get
      Set(ByVal Value As Integer)
        If _nY <> Value Then
          _nY = Value
          ReAllocateArrays()
          _notSaved = True
        End If
      End Set
    End Property

    Public Property Grid_Xs() As String
      Get
        ' Text form of the X grid lines; the array-typed X properties carry XmlIgnore, so this is
        ' the X data XML serialization sees.
        Return Conversion.Array1DToString(_valueX, -1)
      End Get
      Set(ByVal value As String)
        Dim tDbl As Double() = Conversion.StringToArray1D_Double(value)
        If tDbl Is Nothing Then
          _nX = 0
        Else
          _nX = tDbl.Length
        End If
        ReAllocateArrays()
        ' The parsed array itself becomes the backing store once ReAllocateArrays has run, so a
        ' Nothing parse leaves no X lines.
        _valueX = tDbl
        _notSaved = True
      End Set
    End Property

    <XmlIgnore()>
    Public Property X(ByVal item As Integer) As Double
      Get
        If _valueX Is Nothing Then Throw New IndexOutOfRangeException("No X data to read!")
        ' An item outside 0 to NX-1 throws from the array access itself.
        Return _valueX(item)
      End Get
      Set(ByVal Value As Double)
        If _valueX Is Nothing Then Throw New IndexOutOfRangeException("No X array to write to!")
        If _valueX(item) <> Value Then
          _valueX(item) = Value
          _notSaved = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public Property X() As Double()
      Get
        If _valueX Is Nothing Then Throw New IndexOutOfRangeException("No X data to read!")
        ' Returns the internal array, so writes through it change the grid lines without marking
        ' the object unsaved.
        Return _valueX
      End Get
      Set(ByVal Value As Double())
        If Value Is Nothing Then
          _nX = 0
        Else
          _nX = Value.Length
        End If
        ' Values are copied into the reallocated array instead of keeping the caller's reference;
        ' Nothing empties the X lines.
        ReAllocateArrays()
        With Me
          If Value IsNot Nothing Then
            For i As Integer = 0 To Value.Length - 1
              ._valueX(i) = Value(i)
            Next i
          End If
          ._notSaved = True
        End With
      End Set
    End Property

    Public Property Grid_Ys() As String
      Get
        Return Conversion.Array1DToString(_valueY, -1)
      End Get
      Set(ByVal value As String)
        Dim tDbl As Double() = Conversion.StringToArray1D_Double(value)
        If tDbl Is Nothing Then
          _nY = 0
        Else
          _nY = tDbl.Length
        End If
        ' Same rules as Grid_Xs, applied to the Y lines.
        ReAllocateArrays()
        _valueY = tDbl
        _notSaved = True
      End Set
    End Property

    Public Property Y(ByVal item As Integer) As Double
      Get
        If _valueY Is Nothing Then Throw New IndexOutOfRangeException("No Y data to read!")
        Return _valueY(item)
      End Get
      Set(ByVal Value As Double)
        If _valueY Is Nothing Then Throw New IndexOutOfRangeException("No Y array to write!")
        If _valueY(item) <> Value Then
          _valueY(item) = Value
          _notSaved = True
        End If
      End Set
    End Property

    <XmlIgnore()>
    Public Property Y() As Double()
      Get
        If _valueY Is Nothing Then Throw New IndexOutOfRangeException("No Y data to read!")
        ' Like X(), exposes the internal array, so external writes skip the saved flag.
        Return _valueY
      End Get
      Set(ByVal Value As Double())
        If Value Is Nothing Then
          _nY = 0
        Else
          _nY = Value.Length
        End If
        ReAllocateArrays()
        With Me
          If Value IsNot Nothing Then
            For i As Integer = 0 To Value.Length - 1
              ._valueY(i) = Value(i)
            Next i
          End If
          ._notSaved = True
        End With
      End Set
    End Property

    <XmlIgnore()>
    Public ReadOnly Property Grid() As Gridd
      Get
        ' Before Initialize this is the default or copied grid, not one sized from NX and NY.
        Return _grid
      End Get
    End Property

#End Region

#Region "Public methods and functions"

    ' A simple direct implementation of the IMSL function it was based on.
    ' h is the distance between scatter points.
    Public Function CalculateVariogram(ByVal h As Double, ByVal c0 As Double, ByVal c1 As Double, _
                                       ByVal a As Double) As Double
      ' c0 is the nugget, c1 the partial sill and a the range; every model except POWER gives c0
      ' at h = 0 and tends toward c0 + c1 as h grows.
      Select Case _variogram
        Case KRIGGING_VARIOGRAM.EXPONENTIAL
          Return c0 + c1 * (1.0# - Math.Exp(-h / a))
        Case KRIGGING_VARIOGRAM.GAUSSIAN
          Return c0 + c1 * (1.0# - Math.Exp(-Math.Pow((h / a), 2)))
        Case KRIGGING_VARIOGRAM.WAVE
          ' sin(h/a)/(h/a) tends to 1 as h goes to 0, so a zero distance gives the nugget c0.
          If h = 0 Then Return c0
          Return c0 + c1 * (1.0# - (Math.Sin(h / a)) / (h / a))
        Case KRIGGING_VARIOGRAM.QUADRATIC
          Dim r As Double = Math.Pow((h / a), 2)
          ' Rational form: at h = a, r = 1 and the value is c0 + c1/2, reaching c0 + c1 only in
          ' the limit.
          Return c0 + c1 * (r / (1.0# + r))
        Case KRIGGING_VARIOGRAM.CIRCULAR
          ' Beyond the range the circular model is flat at the full sill; at h = a the formula
          ' below also gives 1, so the two branches meet.
          If h > a Then
            Return c0 + c1
          Else
            Dim r As Double = h / a
            Dim s As Double = 1.0# - (2 / Math.PI) * Math.Acos(r) + (2 / Math.PI) * (r) * Math.Sqrt(1 - Math.Pow(r, 2))
            Return c0 + c1 * s
          End If
        Case KRIGGING_VARIOGRAM.POWER
          ' Ignores c1 and a, so the variance-based sill and range have no effect on the power
          ' model.
          Return c0 + _powerSlope * Math.Pow(h, _powerExponent)
        Case Else
          ' Default branch, which covers SPHERICAL: c0 + c1·(1.5·h/a − 0.5·(h/a)³) up to a, so h =
          ' a/2 gives c0 + 0.6875·c1, then the full sill beyond a.
          Dim r As Double = IIf(h > a, c0 + c1, c0 + c1 * (h / (2 * a)) * (3 - ((h * h) / (a * a))))
          Return r
      End Select
    End Function

    ' Calculate Kriggind Gridding grid point using the provided Z values array.
    Public Function CalculateSinglePoint(ByVal gridPoint As Vector2d, ByVal selection As Polygon3d, ByVal order As Integer) As Double
      ' Now do the actual job:
      Dim numScatterData As Integer = selection.Count
      ' Requires a non-empty selection: the first point seeds the running mean, and an empty
      ' selection throws here.
      Dim z_avg As Double = selection(0).Z
      Dim c0, c1, a As Double
      c0 = 0 : c1 = 0 : a = 0
      With Me
        ' First calculate c0, c1 and a from the selected data points
        For i As Integer = 1 To numScatterData - 1
          ' Incremental update: z_i is the mean of the first i+1 values and c0 becomes their
          ' population variance; for Z values 1 and 3, i = 1 gives z_i = 2 and c0 = 0 + 4/2 − 1 =
          ' 1.
          Dim z_i As Double = (selection(i).Z + z_avg * i) / (i + 1)
          c0 = c0 * (i / (i + 1)) + 1.0# / (i + 1) * (selection(i).Z - z_avg) ^ 2 - (z_avg - z_i) ^ 2
          z_avg = (selection(i).Z + z_avg * i) / (i + 1)
        Next i
        ' The range a scales the XY distance between the first and last points of the selection,
        ' so the selection's order fixes a.
        a = ._range * selection(0).DistanceXYTo(selection(selection.Count - 1))
        ' The partial sill takes the full variance, and the nugget becomes that variance times
        ' ZeroValue.
        c1 = c0
        c0 = c0 * ._zeroValue
        ' A single point gives a = 0 above, so a is set to 1 to keep the variogram from dividing
        ' by zero.
        If selection.Count = 1 Then
          a = 1 : c0 = 0
        End If

        ' Now calculate intermediate helper variogram values:
        Dim graphs As Integer = numScatterData + CInt(order * (order + 3) / 2)
        Dim v(graphs, graphs) As Double
        Dim w(graphs) As Double
        For i As Integer = 0 To numScatterData - 1
          ' The right-hand side holds the variogram from each selected point to the grid node; the
          ' matrix holds point-to-point variograms with a 0 diagonal.
          w(i) = .CalculateVariogram(selection(i).DistanceXYTo(gridPoint.X, gridPoint.Y), c0, c1, a)
          For j As Integer = 0 To numScatterData - 1
            If i <> j Then
              Dim r As Double = selection(i).DistanceXYTo(selection(j))
              v(i, j) = .CalculateVariogram(r, c0, c1, a)
            Else
              v(i, j) = 0
            End If
          Next j
        Next i
        ' Row and column n force the weights to sum to 1 through a Lagrange multiplier.
        w(numScatterData) = 1
        For i As Integer = 0 To numScatterData - 1
          v(i, numScatterData) = 1
          v(numScatterData, i) = 1
        Next i
        ' Now set up drifts
        Dim pos As Integer = numScatterData + 1
        ' Monomials x^(q−p)·y^p fill the drift rows and columns for the points and the right-hand
        ' side for the node; pos starts at n+1 and advances q+1 per degree, so order 2 uses n+1 to
        ' n+5.
        For q As Integer = 1 To order
          For p As Integer = 0 To q
            For i As Integer = 0 To numScatterData - 1
              v(i, pos + p) = Math.Pow(selection(i).X, q - p) * Math.Pow(selection(i).Y, p)
              v(pos + p, i) = v(i, pos + p)
            Next i
            w(pos + p) = Math.Pow(gridPoint.X, q - p) * Math.Pow(gridPoint.Y, p)
          Next p
          pos = pos + (q + 1)
        Next q
        ' The lower-right constraint block, where Lagrange and drift rows meet each other, must be
        ' zero for the kriging system.
        For i As Integer = numScatterData To graphs
          For j As Integer = numScatterData To graphs
            v(i, j) = 0.0#
          Next j
        Next i

        ' Solve the system of linear equation to get the Gamma weights
        Dim ipvt(graphs) As Integer
        Dim sum As Double = 0
        ' MatLUd factorizes v with pivots in ipvt and MatLUSolved solves against w, whose first n
        ' entries are then read as the point weights; a False from either takes the averaging
        ' branch.
        If LinearAlgebra.MatLUd(v, ipvt) AndAlso LinearAlgebra.MatLUSolved(v, ipvt, w) Then
          ' Negative weights are lifted: wmax is the size of the most negative weight (0 if none)
          ' and is added to each weight before renormalizing, so 0.6, 0.5, −0.1 become 0.7, 0.6,
          ' 0, then 0.538 and 0.462 after dividing by 1.3.
          Dim wmax As Double = 0
          For k As Integer = 0 To numScatterData - 1
            If -w(k) > wmax Then wmax = -w(k)
          Next k
          Dim s As Double = 0
          For k As Integer = 0 To numScatterData - 1
            w(k) += wmax
            s += w(k)
          Next k
          For k As Integer = 0 To numScatterData - 1
            sum += w(k) / s * selection(k).Z
          Next k
        Else
          ' If for any reasons a matrix is singular, return the average of the scatted data in order to execute the interpolation
          ' Usually this is the best solution rather than showing an exception to the user.
          For ln As Integer = 0 To numScatterData - 1
            sum += selection(ln).Z / numScatterData
          Next ln
        End If
        Return sum

      End With

    End Function

    ' Do any initialization needs on the interface and calculations here
    Public Sub Initialize()
      ' Must run before any CalculateOnePoint call, since it sets up _offsetbb, _scatterShifted,
      ' _scatterData and the working grid.
      If _scatter.Count = 0 Then
        Throw New IndexOutOfRangeException("The scatter data contains no points!")
      End If
      Dim scatterSorted As Polygon3d = _scatter.Clone
      Dim bb As New BoundingBox3d(scatterSorted)
      ' The sort target is the bounding box's width and height taken as a point; ALL selection
      ' passes on this order, so the range a comes from its first and last points.
      scatterSorted.SortByDistanceXYTo(New Vector3d(bb.MaxX - bb.MinX, bb.MaxY - bb.MinY, 0))
      ' Added in v2.6.0.1
      _grid = New Gridd(_nX, _nY)
      _grid.X = _valueX
      _grid.Y = _valueY
      ' The offset comes from the grid, not the scatter, so scatter points are moved relative to
      ' the grid's minimum corner; a grid starting at X 500000 turns a point at 500250 into 250.
      _offsetbb = New BoundingBox3d(_grid)
      RemoveLargeOffsets(scatterSorted, True)
      RemoveLargeOffsets(_grid, True)
      _scatterShifted = scatterSorted
      ' Calculate here the kd-tree of the scatter points:
      _scatterData = New DoubleKDTree2D()
      For i As Integer = 0 To scatterSorted.Count - 1
        _scatterData.InsertNode(scatterSorted(i).X, scatterSorted(i).Y, scatterSorted(i).Z)
      Next i
    End Sub

    ' Finish the calculation of the grid
    Public Function FinalizeCalculation() As Boolean
      ' Add the offset back to the grid
      RemoveLargeOffsets(_grid, False)
      ' The grid's X and Y lines are back in original coordinates now, so a second call would
      ' shift them again; the function reports False in every case.
      Return False
    End Function

    ' Calculate APS for specific grid point
    Public Sub CalculateOnePoint(ByVal i As Integer, ByVal j As Integer)
      ' i indexes the grid's X lines and j its Y lines, both read in shifted coordinates, so
      ' Initialize must have run.
      Dim p As New Vector2d(_grid.X(i), _grid.Y(j))
      Dim drift As Integer = 0
      Select Case _driftType
        Case KRIGGING_DRIFT.LINEAR
          drift = 1
        Case KRIGGING_DRIFT.QUADRATIC
          drift = 2
      End Select
      Select Case _pointSelection
        Case KRIGGING_POINT_SELECTION.ALL
          _grid.Z(i, j) = CalculateSinglePoint(p, _scatterShifted, drift)
        Case KRIGGING_POINT_SELECTION.NEAREST_N
          ' The result is read as flat x, y, z triplets; one neighbour is requested when the
          ' interpolation method is NEAREST_NEIGHBOR, otherwise NumPoints.
          Dim data As List(Of Double) = _scatterData.FindKNearest(_grid.X(i), _grid.Y(j), CInt(IIf(_gridInterpolationMethod = GRID_INTERPOLATION_METHOD.NEAREST_NEIGHBOR, 1, _numPoints)))
          Dim selection As New Polygon3d
          ' Walking the triplets from the end adds them to the selection in reverse of the
          ' returned order.
          For li As Integer = data.Count - 3 To 0 Step -3
            selection.Add(New Vector3d(data(li), data(li + 1), data(li + 2)))
          Next li
          _grid.Z(i, j) = CalculateSinglePoint(p, selection, drift)
        Case KRIGGING_POINT_SELECTION.OCTANT
          ' If user requires less than 8 points per octant, then set it to 1:
          Dim NPoints As Integer = _numPoints \ 8
          If NPoints = 0 Then NPoints = 1
          ' With NumPoints 20, NPoints is 2 and 16 neighbours are requested; with the default 6,
          ' NPoints is 1 and 8 are requested.
          Dim data As List(Of Double) = _scatterData.FindKNearest(_grid.X(i), _grid.Y(j), 8 * NPoints)
          Dim search As New Polygon3d
          For li As Integer = data.Count - 3 To 0 Step -3
            search.Add(New Vector3d(data(li), data(li + 1), data(li + 2)))
          Next li
          ' Sort by quadrant, get NPoints in each quadrant, then interpolate for
          ' that bin.  (There is probably a very slick way to do this, but ...)
          Dim Quad1 As Integer
          Dim Quad2 As Integer
          Dim Quad3 As Integer
          Dim Quad4 As Integer
          Dim Quad5 As Integer
          Dim Quad6 As Integer
          Dim Quad7 As Integer
          Dim Quad8 As Integer
          Dim NoQuad As Integer
          Dim selection As New Polygon3d
          ' Quad1 to Quad4 take points upper-right, upper-left, lower-left and lower-right of the
          ' node, and Quad5 to Quad8 repeat the same tests; every branch adds the point, and the
          ' loop stops at 8·NPoints points.
          For li As Integer = 0 To search.Count - 1
            If selection.Count = 8 * NPoints Then Exit For
            If Quad1 < NPoints AndAlso search(li).X >= _grid.X(i) AndAlso search(li).Y >= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad1 += 1
            ElseIf Quad2 < NPoints AndAlso search(li).X <= _grid.X(i) AndAlso search(li).Y >= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad2 += 1
            ElseIf Quad3 < NPoints AndAlso search(li).X <= _grid.X(i) AndAlso search(li).Y <= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad3 += 1
            ElseIf Quad4 < NPoints AndAlso search(li).X >= _grid.X(i) AndAlso search(li).Y <= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad4 += 1
            ElseIf Quad5 < NPoints AndAlso search(li).X >= _grid.X(i) AndAlso search(li).Y >= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad5 += 1
            ElseIf Quad6 < NPoints AndAlso search(li).X <= _grid.X(i) AndAlso search(li).Y >= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad6 += 1
            ElseIf Quad7 < NPoints AndAlso search(li).X <= _grid.X(i) AndAlso search(li).Y <= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad7 += 1
            ElseIf Quad8 < NPoints AndAlso search(li).X >= _grid.X(i) AndAlso search(li).Y <= _grid.Y(j) Then
              selection.Add(New Vector3d(search(li)))
              Quad8 += 1
              ' In case we break from the first two cases and still waiting for more points, just
              ' put the points in an 'other' category
            Else
              selection.Add(New Vector3d(search(li)))
              NoQuad += 1
            End If
          Next li
          Quad1 = 0 : Quad2 = 0 : Quad3 = 0 : Quad4 = 0 : Quad5 = 0 : Quad6 = 0
          Quad7 = 0 : Quad8 = 0 : NoQuad = 0
          ' Points go in search order, so the range a comes from the first and last kept
          ' neighbours.
          _grid.Z(i, j) = CalculateSinglePoint(p, selection, drift)
      End Select
    End Sub

    Public Function Clone() As Object Implements System.ICloneable.Clone
      ' Goes through MemberCopy, so it shares that method's rules on which members are copied and
      ' which are shared.
      Return New Krigingd(Me)
    End Function
#End Region

#Region "Private methods and functions"

    ''' <summary>
    ''' Keeps the X and Y arrays in step with _nX and _nY: a count of 0 sets the array to Nothing,
    ''' otherwise ReDim Preserve resizes it, keeping values that still fit and zero-filling new
    ''' ones.
    ''' </summary>
    Private Sub ReAllocateArrays()
      If _nX = 0 Then
        _valueX = Nothing
      Else
        ReDim Preserve _valueX(_nX - 1)
      End If
      If _nY = 0 Then
        _valueY = Nothing
      Else
        ReDim Preserve _valueY(_nY - 1)
      End If
    End Sub

#End Region

#Region "Implementation of methods in IXSerialization Interface"
    Public Overridable Function NeedsSaving() As Boolean
      Return _notSaved
    End Function

    ''' <summary>
    ''' The only member that clears the unsaved flag.
    ''' </summary>
    Public Overridable Sub MarkAsSaved()
      _notSaved = False
    End Sub

    Public Overridable Sub MemberCopy(ByVal obj As Object)
      ' Copying from itself would wipe _valueX and _valueY before reading them, so self-copy
      ' returns at once.
      If Object.ReferenceEquals(Me, obj) Then
        Return
      End If
      ' Any object other than a Krigingd fails this cast.
      Dim ps As Krigingd = CType(obj, Krigingd)

      _id = ps._id
      _gridInterpolationMethod = ps._gridInterpolationMethod
      _driftType = ps._driftType
      _variogram = ps._variogram
      _pointSelection = ps._pointSelection
      _range = ps._range
      _zeroValue = ps._zeroValue
      _sill = ps._sill
      _powerSlope = ps._powerSlope
      _powerExponent = ps._powerExponent
      _numPoints = ps._numPoints
      ' The scatter polygon, and _v below, are shared by reference with the source rather than
      ' cloned, so edits to one scatter show in the other.
      _scatter = ps._scatter
      _nX = ps._nX
      _nY = ps._nY
      ' Grid lines get fresh arrays, so the copy's X and Y values are independent.
      _valueX = Nothing
      If Not ps._valueX Is Nothing Then
        ReDim _valueX(ps._valueX.Length - 1)
        For i As Integer = 0 To ps._valueX.Length - 1
          _valueX(i) = ps._valueX(i)
        Next i
      End If
      _valueY = Nothing
      If Not ps._valueY Is Nothing Then
        ReDim _valueY(ps._valueY.Length - 1)
        For i As Integer = 0 To ps._valueY.Length - 1
          _valueY(i) = ps._valueY(i)
        Next i
      End If
      _c0 = ps._c0
      _c1 = ps._c1
      _a = ps._a
      _v = ps._v
      ' _notSaved, _offsetbb, _scatterData and _scatterShifted are not copied, so the copy needs
      ' Initialize before CalculateOnePoint.
      _grid = New Gridd(ps._grid)

    End Sub

    Public Sub Validate()
      ' do nothing for now.
    End Sub

#End Region

#Region "Private methods and functions"
    ''' <summary>
    ''' Shifts every point in place by the grid bounding box minimum, including Z: it subtracts when
    ''' toOrigin is True and adds back otherwise, and it needs _offsetbb from Initialize.
    ''' </summary>
    Private Sub RemoveLargeOffsets(ByRef data As Polygon3d, ByVal toOrigin As Boolean)
      ' Offset Data In case of large coordinates:
      If toOrigin Then
        For i As Integer = 0 To data.Count - 1
          data(i).X = data(i).X - _offsetbb.MinX
          data(i).Y = data(i).Y - _offsetbb.MinY
          data(i).Z = data(i).Z - _offsetbb.MinZ
        Next
      Else
        For i As Integer = 0 To data.Count - 1
          data(i).X = data(i).X + _offsetbb.MinX
          data(i).Y = data(i).Y + _offsetbb.MinY
          data(i).Z = data(i).Z + _offsetbb.MinZ
        Next
      End If
    End Sub

    ''' <summary>
    ''' The grid version moves only the X and Y lines and leaves the computed Z values untouched in
    ''' both directions.
    ''' </summary>
    Private Sub RemoveLargeOffsets(ByRef Data As Gridd, ByVal toOrigin As Boolean)
      ' Offset Data In case of large coordinates:
      If toOrigin Then
        For i As Integer = 0 To Data.X.Length - 1
          Data.X(i) = Data.X(i) - _offsetbb.MinX
        Next
        For i As Integer = 0 To Data.Y.Length - 1
          Data.Y(i) = Data.Y(i) - _offsetbb.MinY
        Next
      Else
        For i As Integer = 0 To Data.X.Length - 1
          Data.X(i) = Data.X(i) + _offsetbb.MinX
        Next
        For i As Integer = 0 To Data.Y.Length - 1
          Data.Y(i) = Data.Y(i) + _offsetbb.MinY
        Next
      End If
    End Sub
#End Region

  End Class

End Namespace
