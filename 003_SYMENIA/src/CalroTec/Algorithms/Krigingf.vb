#Region "Imports"

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Utilities
Imports SYMENIA.SVSFEModels.GeneralDEF

#End Region

Namespace CalroTec.Algorithms

    ''' <summary>
    ''' Kriging interpolator for scattered XYZ data onto a rectangular grid. The call order is
    ''' Initialize, then CalculateOnePoint for each grid node, then FinalizeCalculation exactly
    ''' once. A second FinalizeCalculation would add the offset to the grid lines again.
    ''' </summary>
    <Serializable()>
    <Obsolete()>
    Public Class Krigingf
        Implements ICloneable

        ''' <summary>Krigging Method 1: Kriggin for rainfall interpolation (slow) </summary>
        '''
#Region "Members"

        ''' <summary>
        ''' NonSerialized fields skip their initializers on binary deserialization, so a
        ''' deserialized instance starts with _notSaved = False and _id = 0.
        ''' </summary>
        <NonSerialized()>
        Private _notSaved As Boolean = True
        <NonSerialized()>
        Private _id As Integer = 0

        ''' <summary>What method for grid interpolation</summary>
        Private _gridInterpolationMethod As GRID_INTERPOLATION_METHOD = GRID_INTERPOLATION_METHOD.KRIGGING_1

        ''' <summary>Use a drift</summary>
        Private _driftType As KRIGGING_DRIFT = KRIGGING_DRIFT.NO_DRIFT

        ''' <summary>What kind of variogram to use</summary>
        Private _variogram As KRIGGING_VARIOGRAM = KRIGGING_VARIOGRAM.SPHERICAL

        ''' <summary>Points to select from this method</summary>
        Private _pointSelection As KRIGGING_POINT_SELECTION = KRIGGING_POINT_SELECTION.NEAREST_N

        ''' <summary>Range Factor of the Variogram</summary>
        Private _range As Single = 0.3F

        ''' <summary>Zero Value Factor of the Variogram</summary>
        Private _zeroValue As Single = 0.0F

        ''' <summary>Sill Factor of the Variogram</summary>
        Private _sill As Single = 1.0F

        ''' <summary>Proportinality constant of the power expression</summary>
        Private _powerSlope As Single = 1.0F

        ''' <summary>Power of the power expression</summary>
        Private _powerExponent As Single = 1.0F

        ''' <summary>Number of Points specifies the number of points to be taken into account into the calculation of the point value</summary>
        Private _numPoints As Integer = 6

        ''' <summary>The scatter points to calculate from</summary>
        Private _scatter As New Polygon3f

        ''' <summary> number of grid points in X-dir.</summary>
        Private _nX As Integer = 0

        ''' <summary> number of grid points in Y-dir.</summary>
        Private _nY As Integer = 0

        ''' <summary> array of x-grid positions</summary>
        Private _valueX() As Single = Nothing

        ''' <summary> array of y-grid positions</summary>
        Private _valueY() As Single = Nothing

        ''' <summary>Values of the variogram</summary>
        Private _c0 As Single = 0.0F, _c1 As Single = 0.0F, _a As Single = 0.0F

        ''' <summary>grid of Kriging</summary>
        Private _v(,) As Single = Nothing

        ''' <summary>The grid to be computed</summary>
        Private _grid As New Gridf

        ''' <summary>Boudning box (for internal use)</summary>
        Private _offsetbb As BoundingBox3f

        ''' <summary>
        ''' KD-tree over the offset-shifted scatter XY, with the shifted Z as node value. It exists
        ''' only after Initialize, and MemberCopy does not carry it over.
        ''' </summary>
        Private _scatterData As KDNode(Of Single)
        Private _scatterShifted As Polygon3f

#End Region       'Members


        ''' <summary> Constructor </summary>
        Public Sub New()
        End Sub

        ''' <summary>Constructor</summary>
        ''' <param name="scatter">The scatter data</param>
        ''' <param name="nX">The number of grid points in X-dir.</param>
        ''' <param name="nY">The number of grid points in Y-dir.</param>
        Public Sub New(scatter As Polygon3f, nX As Integer, nY As Integer)
            'Prefill values if unnecessary
            If nX < 2 Then
                ' All three sizing constructors need at least two lines per axis and three scatter
                ' points. A count failure is reported as IndexOutOfRangeException, not
                ' ArgumentException.
                Throw New IndexOutOfRangeException("At least two grid X lines are required!")
            End If
            If nY < 2 Then
                Throw New IndexOutOfRangeException("At least two grid Y lines are required!")
            End If
            If scatter.Count < 3 Then
                Throw New IndexOutOfRangeException("At least three scatter points are required!")
            End If

            Me._nX = nX
            Me._nY = nY
            ReAllocateArrays()
            ' The scatter is cloned, so later edits to the caller's polygon do not reach this
            ' instance.
            Me._scatter = CType(scatter.Clone, Polygon3f)
        End Sub

        ''' <summary>Constructor</summary>
        ''' <param name="scatter">The scatter points</param>
        ''' <param name="gridX">The grid points in the X-direction</param>
        ''' <param name="gridY">The grid points in the Y-direction</param>
        Public Sub New(scatter As Polygon3f, gridX() As Single, gridY() As Single)
            'Prefill values if unnecessary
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

            Me._nX = gridX.Length
            Me._nY = gridY.Length
            ReAllocateArrays()

            For i As Integer = 0 To Me._nX - 1
                Me._valueX(i) = gridX(i)
            Next
            For j As Integer = 0 To Me._nY - 1
                Me._valueY(j) = gridY(j)
            Next
            Me._scatter = CType(scatter.Clone, Polygon3f)
        End Sub

        ''' <summary>Constructor - Clone</summary>
        ''' <param name="scatter">The scatter data</param>
        ''' <param name="p">The grid</param>
        Public Sub New(scatter As Polygon3f, p As Gridf)
            'Prefill values if unnecessary
            If p.NX < 2 Then
                Throw New IndexOutOfRangeException("At least two grid X lines are required!")
            End If
            If p.NY < 2 Then
                Throw New IndexOutOfRangeException("At least two grid Y lines are required!")
            End If
            If scatter.Count < 3 Then
                Throw New IndexOutOfRangeException("At least three scatter points are required!")
            End If

            Me._nX = p.NX
            Me._nY = p.NY
            ' Only the line positions of p are taken; its Z values are ignored.
            ReAllocateArrays()

            For i As Integer = 0 To Me._nX - 1
                Me._valueX(i) = p.X(i)
            Next
            For j As Integer = 0 To Me._nY - 1
                Me._valueY(j) = p.Y(j)
            Next
            Me._scatter = CType(scatter.Clone, Polygon3f)
        End Sub

        ''' <summary>Constructor - Clone</summary>
        ''' <param name="k">The other object</param>
        Public Sub New(k As Krigingf)
            ' Copies settings, grid lines and the result grid, but not the offset box or the
            ' KD-tree, so Initialize must run on the copy before CalculateOnePoint.
            Me.MemberCopy(k)
        End Sub

        <Xml.Serialization.XmlIgnore()>
        Public Property ID As Integer    'ID set holder
            Get
                Return Me._id
            End Get
            Set(value As Integer)
                ' Unlike the other setters, changing the ID does not mark the object as unsaved.
                If Me._id <> value Then
                    Me._id = value
                End If
            End Set
        End Property


#Region "Properties"

        <Xml.Serialization.XmlAttribute()>
        Public Property GridInterpolationMethod As GRID_INTERPOLATION_METHOD
            Get
                Return Me._gridInterpolationMethod
            End Get
            Set(value As GRID_INTERPOLATION_METHOD)
                If Me._gridInterpolationMethod <> value Then
                    Me._gridInterpolationMethod = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Use a drift</summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property Drift As KRIGGING_DRIFT
            Get
                Return Me._driftType
            End Get
            Set(value As KRIGGING_DRIFT)
                If Me._driftType <> value Then
                    Me._driftType = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>What kind of variogram to use</summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property Variogram As KRIGGING_VARIOGRAM
            Get
                Return Me._variogram
            End Get
            Set(value As KRIGGING_VARIOGRAM)
                If Me._variogram <> value Then
                    Me._variogram = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Points to select from this method</summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property PointSelection As KRIGGING_POINT_SELECTION
            Get
                Return Me._pointSelection
            End Get
            Set(value As KRIGGING_POINT_SELECTION)
                If Me._pointSelection <> value Then
                    Me._pointSelection = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Range Factor of the Variogram</summary>
        Public Property Range As Single
            Get
                Return Me._range
            End Get
            Set(value As Single)
                If Me._range <> value Then
                    Me._range = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Zero Value Factor of the Variogram</summary>
        Public Property ZeroValue As Single
            Get
                Return Me._zeroValue
            End Get
            Set(value As Single)
                If Me._zeroValue <> value Then
                    Me._zeroValue = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Sill Factor of the Variogram</summary>
        Public Property Sill As Single
            Get
                Return Me._sill
            End Get
            Set(value As Single)
                If Me._sill <> value Then
                    Me._sill = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Proportinality constant of the power expression</summary>
        Public Property PowerSlope As Single
            Get
                Return Me._powerSlope
            End Get
            Set(value As Single)
                If Me._powerSlope <> value Then
                    Me._powerSlope = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Power of the power expression</summary>
        Public Property PowerExponent As Single
            Get
                Return Me._powerExponent
            End Get
            Set(value As Single)
                If Me._powerExponent <> value Then
                    Me._powerExponent = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>Number of Points specifies the number of points to be taken into account into the calculation of the point value</summary>
        Public Property NumPoints As Integer
            Get
                Return Me._numPoints
            End Get
            Set(value As Integer)
                If Me._numPoints <> value Then
                    Me._numPoints = value
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>The scatter points to calculate from</summary>
        Public Property Scatter As Polygon3f
            Get
                Return Me._scatter
            End Get
            Set(value As Polygon3f)
                ' Replaces the reference with a clone rather than mutating the old polygon, so
                ' instances that share a scatter through MemberCopy are not affected.
                Me._scatter = CType(value.Clone, Polygon3f)
                Me._notSaved = True
            End Set
        End Property

        ''' <summary> number of grid points in X-dir.</summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property NX As Integer
            Get
                Return Me._nX
            End Get
            Set(value As Integer)
                If Me._nX <> value Then
                    Me._nX = value
                    ' ReDim Preserve keeps the leading positions and zero-fills any new ones. A
                    ' count of 0 sets the array to Nothing.
                    ReAllocateArrays()
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary> number of grid points in Y-dir.</summary>
        <Xml.Serialization.XmlAttribute()>
        Public Property NY As Integer
            Get
                Return Me._nY
            End Get
            Set(value As Integer)
                If Me._nY <> value Then
                    Me._nY = value
                    ReAllocateArrays()
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary> the X values for the grid</summary>
        Public Property Grid_Xs As String
            Get
                Return Utilities.Conversion.Array1DToString(Me._valueX, -1)
            End Get
            Set(value As String)
                Dim temp() As Single = Utilities.Conversion.StringToArray1D_Single(value)
                If temp Is Nothing Then
                    Me._nX = 0
                Else
                    Me._nX = temp.Length
                End If
                ' Keeps _valueX consistent with _nX first. It is then replaced wholesale by the
                ' parsed array.
                ReAllocateArrays()
                Me._valueX = temp
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>Array of X Grid</summary>
        ''' <param name="item">The X-data</param>
        <Xml.Serialization.XmlIgnore()>
        Public Property X(ByVal item As Integer) As Single
            Get
                If Me._valueX Is Nothing Then Throw New IndexOutOfRangeException("No X data to read!")
                Return Me._valueX(item)
            End Get
            Set(ByVal value As Single)
                If Me._valueX Is Nothing Then Throw New IndexOutOfRangeException("No X array to write to!")
                If Me._valueX(item) <> value Then
                    Me._valueX(item) = value
                    Me._notSaved = True
                End If
            End Set
        End Property                      'X-Grid

        ''' <summary>Array of X Grid</summary>
        ''' <value>The X-data</value>
        <Xml.Serialization.XmlIgnore()>
        Public Property X() As Single()
            Get
                If Me._valueX Is Nothing Then Throw New IndexOutOfRangeException("No X data to read!")
                Return Me._valueX
            End Get
            Set(ByVal value As Single())
                If value Is Nothing Then
                    Me._nX = 0
                Else
                    Me._nX = value.Length
                End If
                ReAllocateArrays()
                For i As Integer = 0 To Me._nX - 1
                    Me._valueX(i) = value(i)
                Next
                Me._notSaved = True
            End Set
        End Property              'X-Grid entire

        ''' <summary> the Y values for the grid</summary>
        Public Property Grid_Ys As String
            Get
                Return Utilities.Conversion.Array1DToString(Me._valueY, -1)
            End Get
            Set(value As String)
                Dim temp() As Single = Utilities.Conversion.StringToArray1D_Single(value)
                If temp Is Nothing Then
                    Me._nY = 0
                Else
                    Me._nY = temp.Length
                End If
                ReAllocateArrays()
                Me._valueY = temp
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>Array of Y Grid</summary>
        ''' <param name="item">The index of the Y-data.</param>
        <Xml.Serialization.XmlIgnore()>
        Public Property Y(ByVal item As Integer) As Single
            Get
                If Me._valueY Is Nothing Then Throw New IndexOutOfRangeException("No Y data to read!")
                Return Me._valueY(item)
            End Get
            Set(ByVal value As Single)
                If Me._valueY Is Nothing Then Throw New IndexOutOfRangeException("No Y array to write!")
                If Me._valueY(item) <> value Then
                    Me._valueY(item) = value
                    Me._notSaved = True
                End If
            End Set
        End Property           'Y-Grid

        ''' <summary>Array of Y Grid</summary>
        ''' <value>The Y-data.</value>
        <Xml.Serialization.XmlIgnore()>
        Public Property Y() As Single()
            Get
                If Me._valueY Is Nothing Then Throw New IndexOutOfRangeException("No Y data to read!")
                Return Me._valueY
            End Get
            Set(ByVal value As Single())
                If value Is Nothing Then
                    Me._nY = 0
                Else
                    Me._nY = value.Length
                End If
                ReAllocateArrays()
                For i As Integer = 0 To Me._nY - 1
                    Me._valueY(i) = value(i)
                Next
                Me._notSaved = True
            End Set
        End Property           'Y-Grid entire

        ''' <summary>The kriged grid.</summary>
        <Xml.Serialization.XmlIgnore()>
        Public ReadOnly Property Grid As Gridf
            Get
                Return Me._grid
            End Get
        End Property

#End Region               'Properties

#Region "Methods"

        ''' <summary>Calculate the variogram (semi-variogram) value based on the provided parameters, the distance and the current variogram model</summary>
        ''' <param name="h">Distance between the points for which the variogram is to be calculated</param>
        ''' <param name="c0">The zero value</param>
        ''' <param name="c1">The sill value</param>
        ''' <param name="a">Range value</param>
        ''' <returns>The variogram function.</returns>
        Public Function CalculateVariogram(h As Single, c0 As Single, c1 As Single, a As Single) As Single

            Select Case Me._variogram
                Case KRIGGING_VARIOGRAM.EXPONENTIAL 'Exponential
                    ' Model families with a sill: the nugget is c0, the sill is c0 + c1 and the
                    ' range is a. The caller sets a from the point distances.
                    Return CSng(c0 + c1 * (1.0 - Math.Exp(-h / a)))
                Case KRIGGING_VARIOGRAM.GAUSSIAN    'Gaussian
                    Return CSng(c0 + c1 * (1.0 - Math.Exp(-(h / a) ^ 2.0)))
                Case KRIGGING_VARIOGRAM.WAVE        'Wave
                    ' sin(h/a)/(h/a) tends to 1 as h goes to 0, so a zero distance gives the
                    ' nugget c0.
                    If h = 0 Then Return c0
                    Return CSng(c0 + c1 * (1.0 - Math.Sin(h / a) / (h / a)))
                Case KRIGGING_VARIOGRAM.QUADRATIC   'Quadratic
                    Dim help_1 As Double = (h / a) ^ 2.0
                    Return CSng(c0 + c1 * (help_1 / (1.0 + help_1)))
                Case KRIGGING_VARIOGRAM.CIRCULAR    'Circular
                    ' Beyond the range the circular model is flat. This early return also keeps
                    ' h/a within 1, the domain of Acos.
                    If h > a Then Return c0 + c1
                    Dim help_1 As Single = h / a
                    Dim circ As Double = 1.0 - (2.0 / Math.PI) * Math.Acos(help_1) + (2.0 / Math.PI) * help_1 * Math.Sqrt(1.0 - help_1 ^ 2)
                    Return CSng(c0 + c1 * circ)
                Case KRIGGING_VARIOGRAM.POWER       'Power
                    ' The power model has no sill. It ignores c1 and a and uses PowerSlope and
                    ' PowerExponent instead.
                    Return CSng(c0 + Me._powerSlope * h ^ Me._powerExponent)
                Case Else                           'Spherikal
                    ' Spherical, and the fallback for any other model value. The expression equals
                    ' c0 + c1*(1.5h/a - 0.5h³/a³) and reaches c0 + c1 exactly at h = a. Example:
                    ' c0 = 0, c1 = 1, a = 30, h = 15 gives 0.25*2.75 = 0.6875.
                    Return CSng(IIf(h > a, c0 + c1, c0 + c1 * (h / (2.0F * a)) * (3.0F - (h * h) / (a * a))))
            End Select

        End Function

        ''' <summary>CalculateSinglePoint returns the kriged value of the chosen grid point.</summary>
        ''' <param name="gridPoint">The grid point for which the kriged value is to be computed.</param>
        ''' <param name="selection">The selection of points that are taken for this calculation.</param>
        ''' <param name="order">The order of the polynomial drift, only for the point selection method: all.</param>
        ''' <returns>The kriged value.</returns>
        Public Function CalculateSinglePoint(ByVal gridPoint As Vector2f, selection As Polygon3f, order As Integer) As Single

            Dim count As Integer = selection.Count
            Dim mean As Single = selection(0).Z
            Dim var As Single = 0.0F, help As Single = 0.0F
            Dim c0 As Single, c1 As Single, a As Single
            Dim nTotal As Integer, vTotal(,) As Single, qTotal() As Single, iColumn As Integer, indexTotal() As Integer
            Dim myKriggedValue As Single = 0.0F

            'Here we compute the variance of the selection points
            'We do not count the gridpoint in here!
            For i As Integer = 1 To count - 1
                ' Running population variance that divides by count, not count - 1; help is the
                ' updated mean. Example: Z = 2, 4 gives help = 3 and var = 0.5*4 - 1 = 1.
                help = (selection(i).Z + mean * i) / (i + 1)
                var *= CSng(i / (i + 1))
                var += CSng((1.0 / (i + 1) * (selection(i).Z - mean) ^ 2.0 - (mean - help) ^ 2.0))
                mean = (selection(i).Z + mean * i) / (i + 1)
            Next

            'Initialize a, c0, c1
            '(Formula 2.87" for 2D correlated datasets
            'Look at the di[imension of the variogram in 3D data and exclude Z-differences
            'calculate the maximum distance of any neighbor to the first point use that for the range
            a = Me._range * selection(0).DistanceXYTo(selection(selection.Count - 1))
            ' The nugget is ZeroValue times the sample variance, and the partial sill is the
            ' variance itself.
            c0 = var * Me._zeroValue
            c1 = var
            ' With one point the variance is 0 and the distance is 0. Setting a = 1 keeps h/a
            ' finite, and the result is that point's Z.
            If selection.Count = 1 Then 'We have no selection of only one point, so no variance is found
                a = 1.0F
                c0 = 0.0F
            End If

            'allocation of needed dims for the kriggin system
            nTotal = count + CInt(order * (order + 3) / 2.0) 'Number of lines and columns
            ReDim vTotal(nTotal, nTotal), qTotal(nTotal), indexTotal(nTotal)

            'Setting up the kriggin system
            'Fitting in the variogram of the points
            For i As Integer = 0 To count - 1
                qTotal(i) = CalculateVariogram(selection(i).DistanceXYTo(gridPoint.X, gridPoint.Y), c0, c1, a) 'Distance of the selected sample point to the current grid point
                For iColumn = 0 To count - 1            'distance of all selected sample points to the current grid point
                    ' The diagonal is set to 0 directly instead of via the variogram. gamma(0) is
                    ' 0 even when a nugget is present.
                    If i <> iColumn Then 'distance is greater zero
                        help = selection(i).DistanceXYTo(selection(iColumn))
                        vTotal(i, iColumn) = CalculateVariogram(help, c0, c1, a)
                    Else 'distance is zero!
                        vTotal(i, iColumn) = 0.0F
                    End If
                Next
            Next

            'Fitting additional Drift coefficients as described by Olivera for the variogram (different formulation, but same effect)
            qTotal(count) = 1.0F
            For i As Integer = 0 To count - 1
                vTotal(i, count) = 1.0F
                vTotal(count, i) = 1.0F
            Next

            'Setting up the normal equations with Drift extension
            iColumn = count + 1 'index of variables that follow in the normal equations
            For i = 1 To order
                For m As Integer = 0 To i
                    For k As Integer = 0 To count - 1
                        vTotal(k, iColumn + m) = CSng(selection(k).X ^ (i - m) * selection(k).Y ^ m)
                        vTotal(iColumn + m, k) = vTotal(k, iColumn + m)     'Symmeterize
                    Next
                    qTotal(iColumn + m) = CSng(gridPoint.X ^ (i - m) * gridPoint.Y ^ m) 'This is the right hand side, different for every grid point!
                Next
                ' Skips past the i+1 monomials of degree i. For order 2 the columns are
                ' count+1..count+2, then count+3..count+5.
                iColumn += i + 1
            Next

            ' The constraint block at the lower right, including (count, count), must stay zero
            ' for the Lagrange formulation.
            For i = count To nTotal
                For j As Integer = count To nTotal
                    vTotal(i, j) = 0.0F
                Next
            Next
            'Normal equation system is set up

            'Solve the equation system on the error minimizing problem through LU decomposition
            'resulting decomposition in vTotal
            Dim success As Boolean = LinearAlgebra.MatLUf(vTotal, indexTotal)

            ' After solving, qTotal(0..count-1) holds the weights and the remaining entries hold
            ' the Lagrange multipliers, which are not used.
            If success Then
                'Solve the error minimizing system to get the weight factors in the matrix S (Z in orig. Isaack...)
                success = LinearAlgebra.MatLUSolvef(vTotal, indexTotal, qTotal)
            End If

            If success Then
                Dim minValue As Single = 0.0F
                For i As Integer = 0 To count - 1
                    ' minValue ends as the magnitude of the most negative weight, or 0 if none is
                    ' negative.
                    If qTotal(i) < -minValue Then minValue = -qTotal(i)
                Next 'i loop

                'If any negative values, add Min to all to make them all positive
                Dim sumArea As Single = 0.0F
                ' Shifting and renormalizing makes the result a convex combination, so it stays
                ' within the sample Z range. Example: weights 0.7, 0.5, -0.2 shift to 0.9, 0.7, 0,
                ' which sum to 1.6, giving 0.5625, 0.4375, 0.
                For i As Integer = 0 To count - 1
                    qTotal(i) += minValue
                    sumArea += qTotal(i)
                Next 'i loop

                'Normalize the result
                For i As Integer = 0 To count - 1
                    myKriggedValue += CSng(qTotal(i) / sumArea * selection(i).Z)
                Next 'i loop
            Else
                'Equation system not solvable, so use only mean value
                For i As Integer = 0 To count - 1
                    ' Fallback when factorization or solving fails: the arithmetic mean of the
                    ' selected Z values.
                    myKriggedValue += selection(i).Z / count
                Next 'i loop
            End If

            Return myKriggedValue
        End Function

        ''' <summary>Initialize prepares the framework of the Krigging.</summary>
        ''' <remarks>First test is, if grid delivers memory. If not allocate it.
        ''' Then if all grid lines are defined or can be defined automatically, do the initial kriggin,
        ''' that is, set up the frame and call first kriggin with all data points.</remarks>
        Public Sub Initialize()
            ' An empty scatter cannot seed the KD-tree root.
            If Me._scatter.Count = 0 Then
                Throw New IndexOutOfRangeException("The scatter data contains no points!")
            End If

            ' Works on a clone, so the offset shift below does not alter _scatter.
            Dim scatterSorted As Polygon3f = CType(Me._scatter.Clone, Polygon3f)
            'Puffer of bbox for grid. We have none, but we need the border points into the KD-tree
            'Therefore, we have to extent the bbox by the border of the grid @it way back
            'Perform the Krigging with the provided points
            'Get a bounding box
            Dim scatterBBox As New BoundingBox3f(CType(scatterSorted, IList(Of Vector3f)))
            'Sort all scatter points with respect to distance from left bottom corner to right top corner for the search algorithm
            scatterSorted.SortByDistanceXYTo(New Vector3f(scatterBBox.MaxX - scatterBBox.MinX, scatterBBox.MaxY - scatterBBox.MinY, 0.0F))

            Me._grid = New Gridf(Me._nX, Me._nY)
            ' The grid takes its lines from the configured X and Y arrays. Z is filled later node
            ' by node.
            Me._grid.X = Me._valueX
            Me._grid.Y = Me._valueY

            'Setup the offset box for faster calculation close to the origin (avoiding large offsets in data)
            Me._offsetbb = New BoundingBox3f(Me._grid)
            RemoveLargeOffsets(scatterSorted, True)
            RemoveLargeOffsets(Me._grid, True)
            Me._scatterShifted = scatterSorted

            'Initialize the search tree with push_back scatter points
            Me._scatterData = New KDNode(Of Single)({scatterSorted(0).X, scatterSorted(0).Y}, scatterSorted(0).Z, 0.0005)
            For i As Integer = 1 To scatterSorted.Count - 1
                Me._scatterData.InsertNode({scatterSorted(i).X, scatterSorted(i).Y}, scatterSorted(i).Z)
            Next

        End Sub

        ''' <summary>Return the offsets in the grid.</summary>
        Public Function FinalizeCalculation() As Boolean
            ' Restores only the grid X and Y lines. Z values stay as computed.
            RemoveLargeOffsets(Me._grid, False)
        End Function

        ''' <summary>Calculate the values of the grid for one grid point.</summary>
        ''' <param name="i">The index of the X-dimension of the grid.</param>
        ''' <param name="j">The index of the Y-dimension of the grid.</param>
        Public Sub CalculateOnePoint(ByVal i As Integer, ByVal j As Integer)
            'a) Select the scatter points with respect to the Gridpoint
            'b) Calculate the kriggin interpolation at the grid point
            'c) Write the result into the grid as Z value
            Dim gridPoint As New Vector2f(Me._grid.X(i), Me._grid.Y(j))
            ' Drift order used in the kriging system. It applies to every point-selection mode,
            ' not only ALL.
            Dim order As Integer

            Select Case Me._driftType
                Case KRIGGING_DRIFT.LINEAR
                    order = 1
                Case KRIGGING_DRIFT.QUADRATIC
                    order = 2
                Case Else
                    order = 0
            End Select

            Select Case Me._pointSelection
                Case KRIGGING_POINT_SELECTION.ALL
                    'Kriggin with all scatterpoints
                    'Get the interpolated value
                    Me._grid.Z(i, j) = CalculateSinglePoint(gridPoint, Me._scatterShifted, order)
                Case KRIGGING_POINT_SELECTION.NEAREST_N
                    'Kriggin with the nearest n scatterpoints
                    'Compile the polygon of K-nearest neighbors (looking at the KD-Tree)

                    'set number for neirest neighbors
                    Dim nearestneighbors As List(Of KDNode(Of Single).KDNodeData) = Me._scatterData.FindNearestK(CInt(IIf(Me._gridInterpolationMethod = GRID_INTERPOLATION_METHOD.NEAREST_NEIGHBOR, 1, Me._numPoints)), {Me._grid.X(i), Me._grid.Y(j)})
                    ' Reversing changes which neighbors come first and last, and that sets the
                    ' running mean seed and the range a.
                    nearestneighbors.Reverse()
                    'Make the polygon from this neirest neighbors
                    Dim polysel As New Polygon3f
                    For Each help As KDNode(Of Single).KDNodeData In nearestneighbors
                        polysel.Add(New Vector3f(CSng(help.position(0)), CSng(help.position(1)), help.value))
                    Next
                    Me._grid.Z(i, j) = CalculateSinglePoint(gridPoint, polysel, order)
                Case KRIGGING_POINT_SELECTION.OCTANT
                    'Kriggin with nearest n scatterpoints per octant (8 independent search directions)

                    'set numbers per octant
                    Dim numPoints As Integer = _numPoints \ 8
                    If numPoints = 0 Then numPoints = 1
                    Dim nearestneighbors As List(Of KDNode(Of Single).KDNodeData) = Me._scatterData.FindNearestK(8 * numPoints, {Me._grid.X(i), Me._grid.Y(j)})
                    nearestneighbors.Reverse()

                    'Make the polygon from this neirest neighbors
                    Dim tempsort As New Polygon3f
                    For Each help As KDNode(Of Single).KDNodeData In nearestneighbors
                        tempsort.Add(New Vector3f(CSng(help.position(0)), CSng(help.position(1)), help.value))
                    Next

                    'Sort indizes per octants (from 0 to total number of elements out of nearestneighbors)
                    'Sort to these lists
                    Dim polysel As New Polygon3f
                    Dim nQuad1 As Integer = 0
                    Dim nQuad2 As Integer = 0
                    Dim nQuad3 As Integer = 0
                    Dim nQuad4 As Integer = 0
                    Dim nQuad5 As Integer = 0
                    Dim nQuad6 As Integer = 0
                    Dim nQuad7 As Integer = 0
                    Dim nQuad8 As Integer = 0
                    Dim nQuad9 As Integer = 0
                    For iNN = 0 To tempsort.Count - 1
                        ' The stop matches the number fetched, so at most 8*numPoints points are
                        ' kept.
                        If polysel.Count = 8 * numPoints Then Exit For 'Break, when we have enough points!
                        ' Branches 1-4 test the quadrants NE, NW, SW and SE relative to the grid
                        ' node. Branches 5-8 repeat the same tests, so each quadrant can take up
                        ' to 2*numPoints. A point lying on a grid line passes more than one test,
                        ' and only the first branch with room counts it.
                        If nQuad1 < numPoints AndAlso tempsort(iNN).X >= Me._grid.X(i) AndAlso tempsort(iNN).Y >= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad1 += 1
                        ElseIf nQuad2 < numPoints AndAlso tempsort(iNN).X <= Me._grid.X(i) AndAlso tempsort(iNN).Y >= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad2 += 1
                        ElseIf nQuad3 < numPoints AndAlso tempsort(iNN).X <= Me._grid.X(i) AndAlso tempsort(iNN).Y <= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad3 += 1
                        ElseIf nQuad4 < numPoints AndAlso tempsort(iNN).X >= Me._grid.X(i) AndAlso tempsort(iNN).Y <= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad4 += 1
                        ElseIf nQuad5 < numPoints AndAlso tempsort(iNN).X >= Me._grid.X(i) AndAlso tempsort(iNN).Y >= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad5 += 1
                        ElseIf nQuad6 < numPoints AndAlso tempsort(iNN).X <= Me._grid.X(i) AndAlso tempsort(iNN).Y >= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad6 += 1
                        ElseIf nQuad7 < numPoints AndAlso tempsort(iNN).X <= Me._grid.X(i) AndAlso tempsort(iNN).Y <= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad7 += 1
                        ElseIf nQuad8 < numPoints AndAlso tempsort(iNN).X >= Me._grid.X(i) AndAlso tempsort(iNN).Y <= Me._grid.Y(j) Then
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad8 += 1
                        Else
                            ' Points that pass no capped branch are still added, so the counters
                            ' only decide which branch takes a point.
                            polysel.Add(New Vector3f(tempsort(iNN)))
                            nQuad9 += 1 'Beyond, just for repair
                        End If
                    Next

                    'Reset quadrant numbers
                    nQuad1 = 0
                    nQuad2 = 0
                    nQuad3 = 0
                    nQuad4 = 0
                    nQuad5 = 0
                    nQuad6 = 0
                    nQuad7 = 0
                    nQuad8 = 0
                    nQuad9 = 0

                    Me._grid.Z(i, j) = CalculateSinglePoint(gridPoint, polysel, order)

                Case Else
                    'This is never executed because we set it inside the availible ranges!
            End Select
        End Sub

        ''' <summary>Clone</summary>
        ''' <returns>The object itself.</returns>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Krigingf(Me)
        End Function

        ''' <summary>Sets the correct array lengths.</summary>
        Private Sub ReAllocateArrays()
            ' A length of zero means no grid lines, represented as Nothing rather than an empty
            ' array.
            If Me._nX = 0 Then
                Me._valueX = Nothing
            Else
                ReDim Preserve Me._valueX(Me._nX - 1)
            End If
            If Me._nY = 0 Then
                Me._valueY = Nothing
            Else
                ReDim Preserve Me._valueY(Me._nY - 1)
            End If
        End Sub

#End Region               'Methods

#Region "ISaveLoad"

        Public Overridable Function NeedsSaving() As Boolean
            Return Me._notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            Me._notSaved = False
        End Sub

        ''' <summary>
        ''' Assigning an instance to itself is a no-op. _scatter and _v are shared with the source
        ''' rather than copied, while the grid-line arrays and the grid are copied. _notSaved is not
        ''' copied.
        ''' </summary>
        Public Overridable Sub MemberCopy(obj As Object)
            If Not Object.ReferenceEquals(Me, obj) Then
                Dim p As Krigingf = CType(obj, Krigingf)

                Me._id = p._id
                Me._gridInterpolationMethod = p._gridInterpolationMethod
                Me._driftType = p._driftType
                Me._variogram = p._variogram
                Me._pointSelection = p._pointSelection
                Me._range = p._range
                Me._zeroValue = p._zeroValue
                Me._sill = p._sill
                Me._powerSlope = p._powerSlope
                Me._powerExponent = p._powerExponent
                Me._numPoints = p._numPoints
                Me._scatter = p._scatter
                Me._nX = p._nX
                Me._nY = p._nY
                Me._valueX = Nothing
                If p._valueX IsNot Nothing Then
                    ReDim Me._valueX(p._valueX.Length - 1)
                    For i As Integer = 0 To p._valueX.Length - 1
                        Me._valueX(i) = p._valueX(i)
                    Next
                End If
                Me._valueY = Nothing
                If p._valueY IsNot Nothing Then
                    ReDim Me._valueY(p._valueY.Length - 1)
                    For i As Integer = 0 To p._valueY.Length - 1
                        Me._valueY(i) = p._valueY(i)
                    Next
                End If
                Me._c0 = p._c0
                Me._c1 = p._c1
                Me._a = p._a
                Me._v = p._v
                Me._grid = New Gridf(p._grid)
            End If
        End Sub

#End Region               'Saving loading

        ''' <summary>Valisdate integry and consistency of all members of the structure.</summary>
        Public Sub Validate()
        End Sub

        ''' <summary>Removes the coordinate system offsets</summary>
        Private Sub RemoveLargeOffsets(ByRef data As Polygon3f, toOrigin As Boolean)
            ' Subtracts the grid's minimum corner, including MinZ from Z. Passing False adds the
            ' same amounts back, so both calls must see the same _offsetbb.
            If toOrigin Then
                For i As Integer = 0 To data.Count - 1
                    data(i).X -= Me._offsetbb.MinX
                    data(i).Y -= Me._offsetbb.MinY
                    data(i).Z -= Me._offsetbb.MinZ
                Next
            Else
                For i As Integer = 0 To data.Count - 1
                    data(i).X += Me._offsetbb.MinX
                    data(i).Y += Me._offsetbb.MinY
                    data(i).Z += Me._offsetbb.MinZ
                Next
            End If
        End Sub

        ''' <summary>Removes the coordinate system offsets from a data set</summary>
        Private Sub RemoveLargeOffsets(ByRef Data As Gridf, toOrigin As Boolean)
            ' Only the grid lines are shifted. Grid Z values are left untouched.
            If toOrigin Then
                For i As Integer = 0 To Data.X.Length - 1
                    Data.X(i) -= Me._offsetbb.MinX
                Next

                For j As Integer = 0 To Data.Y.Length - 1
                    Data.Y(j) -= Me._offsetbb.MinY
                Next
            Else
                For i As Integer = 0 To Data.X.Length - 1
                    Data.X(i) += Me._offsetbb.MinX
                Next

                For j As Integer = 0 To Data.Y.Length - 1
                    Data.Y(j) += Me._offsetbb.MinY
                Next
            End If
        End Sub
    End Class

End Namespace
