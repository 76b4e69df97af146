' Simulates a pile built up over a grid. Each time step lays the next added volume as a flat
' layer, whose elevation is found by bisection against the pile's volume. It then thins each
' layer's thickness at every grid node by a percentage chosen by the layer's age. Reset builds the
' first step from the bottom and top surfaces and must run before NextTimeStep. NextTimeStep
' derives each new step from the previous one until every volume is placed and every percentage
' has been applied. After each step the per-layer volumes and polygons are recomputed, and the
' Result accessors return them by step index.
Option Strict On
Option Explicit On

Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
Public Class Consolidationd
    Public Enum FILLING_METHOD
        EVEN_HEIGHT
        BOWL_WITH_FLAT_SIDES
    End Enum


    ''' <summary>
    ''' Inputs are stored as given, not copied. The surface count is one per added volume plus the
    ''' bottom surface.
    ''' </summary>
    Public Sub New(topSurface As Geometry.Gridd,
                   bottomSurface As Geometry.Gridd,
                   volumesAdded As List(Of Double),
                   consolidationPercentages As List(Of Double),
                   fillingMethod As FILLING_METHOD,
                   decimalPlaces As Integer)

        _bottomSurface = bottomSurface
        _topSurface = topSurface
        _volumesAdded = volumesAdded
        _consolidationPercentages = consolidationPercentages
        _fillingMethod = fillingMethod
        _nSurfaces = volumesAdded.Count + 1
        ' Steps continue after the last volume until each percentage is used. For example, 3
        ' volumes and 4 percentages give 3 + 4 - 1 = 6 steps.
        _nTimeSteps = volumesAdded.Count + consolidationPercentages.Count - 1
        _decimalPlaces = decimalPlaces

        _bottomElevation = _bottomSurface.MinimumZ
        _topElevation = _topSurface.MaximumZ

    End Sub

    ''' <summary>
    ''' Number of steps computed so far, including the one Reset makes.
    ''' </summary>
    Public Function Count() As Integer
        Return _timeSteps.Count
    End Function

    Public Function ResultSurfaces(index As Integer) As Geometry.GriddCollection
        ' Valid indices run from 0, the Reset step, to Count - 1. Anything else throws
        ' InvalidDataException.
        If index < 0 OrElse index >= _timeSteps.Count Then
            Throw New IO.InvalidDataException("Index is outside valid range of 0 to " & (_timeSteps.Count - 1))
        End If
        Return _timeSteps(index).Surfaces
    End Function

    Public Function ResultPolygons(index As Integer) As List(Of List(Of Geometry.Polygon3d))
        If index < 0 OrElse index >= _timeSteps.Count Then
            Throw New IO.InvalidDataException("Index is outside valid range of 0 to " & (_timeSteps.Count - 1))
        End If
        Return _timeSteps(index).Polygons
    End Function

    Public Function ResultVolumes(index As Integer) As List(Of Double)
        If index < 0 OrElse index >= _timeSteps.Count Then
            Throw New IO.InvalidDataException("Index is outside valid range of 0 to " & (_timeSteps.Count - 1))
        End If
        Return _timeSteps(index).Volumes
    End Function

    ''' <summary>
    ''' Discards any history and rebuilds step 0. The first volume is laid flat over the bottom
    ''' surface, then that new layer is thinned by the first percentage.
    ''' </summary>
    Public Sub Reset()
        _isValid = False
        Dim ts As New TimeStep(_topSurface, _bottomSurface, _decimalPlaces)
        'start from an empty history so the first volume is used
        _timeSteps.Clear()
        'add the first volume as a flat layer at the top of the the pile
        AddVolumeAsFlatSurface(ts)

        'add the consolidation to reflect the effect of the initial volume
        For i = 0 To ts.Surfaces(0).NX - 1
            For j = 0 To ts.Surfaces(0).NY - 1
                ' Thickness at this node between the new top surface and the one below. Nodes
                ' where the fill does not rise above the ground are left alone. For example, 2.0
                ' thick at 10 percent lowers the top by 0.2.
                Dim Z_thick As Double = ts.Surfaces(ts.Surfaces.Count - 1).Z(i, j) - ts.Surfaces(ts.Surfaces.Count - 2).Z(i, j)
                If Z_thick > 0 Then
                    Dim consolidated_thickness As Double = Z_thick * Me._consolidationPercentages(0) / 100
                    ts.Surfaces(ts.Surfaces.Count - 1).Z(i, j) -= consolidated_thickness
                End If
            Next j
        Next i

        ' The surfaces were edited after the constructor initialized the calculator, so it is
        ' initialized again before the layer volumes are measured.
        ts.VolCalc.Initialize(ts.Surfaces, _decimalPlaces)
        ts.CalculateLayerData()

        ' The history ends up holding exactly this one step.
        _timeSteps.Clear()
        _timeSteps.Add(ts)
        _isValid = True
    End Sub

    Private Sub AddVolumeAsBowlWithFlatSides(tsX As TimeStep)

        Dim cumulativeVolume As Double = 0
        For Each v As Double In _timeSteps(_timeSteps.Count - 1).Volumes
            cumulativeVolume += v
        Next

        Dim newElevation As Double = tsX.FindElevationForVolume(cumulativeVolume + _volumesAdded(_timeSteps.Count))

        tsX.Surfaces(tsX.Surfaces.Count - 1) = New Geometry.Gridd(tsX.Surfaces(tsX.Surfaces.Count - 2))
        For i = 0 To tsX.Surfaces(0).NX - 1
            For j = 0 To tsX.Surfaces(0).NY - 1
                If tsX.Surfaces(tsX.Surfaces.Count - 1).Z(i, j) < newElevation Then
                    tsX.Surfaces(tsX.Surfaces.Count - 1).Z(i, j) = newElevation
                End If
            Next j
        Next i

        Throw New Exception("not done yet")

    End Sub

    ''' <summary>
    ''' Sums the layer volumes of the latest step, which is zero while the history is empty as
    ''' during Reset. It adds the volume whose index equals the number of steps so far and finds the
    ''' flat elevation that holds that total. The placeholder top surface is then replaced by a copy
    ''' of the surface below, raised to that elevation wherever it lies lower. The new surface
    ''' therefore follows the old one wherever the old one is already higher.
    ''' </summary>
    Private Sub AddVolumeAsFlatSurface(tsX As TimeStep)
        Dim cumulativeVolume As Double = 0
        If _timeSteps.Count > 0 Then
            For Each v As Double In _timeSteps(_timeSteps.Count - 1).Volumes
                cumulativeVolume += v
            Next
        End If

        Dim newElevation As Double = tsX.FindElevationForVolume(cumulativeVolume + _volumesAdded(_timeSteps.Count))

        tsX.Surfaces(tsX.Surfaces.Count - 1) = New Geometry.Gridd(tsX.Surfaces(tsX.Surfaces.Count - 2))
        For i = 0 To tsX.Surfaces(0).NX - 1
            For j = 0 To tsX.Surfaces(0).NY - 1
                If tsX.Surfaces(tsX.Surfaces.Count - 1).Z(i, j) < newElevation Then
                    tsX.Surfaces(tsX.Surfaces.Count - 1).Z(i, j) = newElevation
                End If
            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Returns False once all steps exist. Reset must have run first, because the previous step is
    ''' read from the history.
    ''' </summary>
    Public Function NextTimeStep() As Boolean

        If _timeSteps.Count >= _nTimeSteps Then
            Return False
        End If

        _isValid = False

        Dim ts As TimeStep = Nothing
        ' While volumes remain, the step gets a new top surface and the next volume. After that,
        ' steps only consolidate the existing layers.
        If _timeSteps.Count < _volumesAdded.Count Then

            ts = New TimeStep(_timeSteps(_timeSteps.Count - 1), _topSurface, _decimalPlaces)

            'add the latest volume, then consolidate everything below
            Select Case _fillingMethod
                Case FILLING_METHOD.BOWL_WITH_FLAT_SIDES
                    AddVolumeAsBowlWithFlatSides(ts)
                Case Else
                    AddVolumeAsFlatSurface(ts)
            End Select

        Else
            ts = New TimeStep(_timeSteps(_timeSteps.Count - 1), _decimalPlaces)
        End If

        'add the consolidation to reflect the effect of the latest volume
        For i = 0 To ts.Surfaces(0).NX - 1
            For j = 0 To ts.Surfaces(0).NY - 1
                Dim Z_thick As Double = ts.Surfaces(ts.Surfaces.Count - 1).Z(i, j) - ts.Surfaces(ts.Surfaces.Count - 2).Z(i, j)
                ' Only a layer laid down in this step is thinned by the first percentage.
                If Z_thick > 0 AndAlso _timeSteps.Count < _volumesAdded.Count Then
                    Dim consolidated_thickness As Double = Z_thick * Me._consolidationPercentages(0) / 100
                    ts.Surfaces(ts.Surfaces.Count - 1).Z(i, j) -= consolidated_thickness
                End If
            Next j
        Next i

        'consolidate existing underlying sediment surfaces (the top layer too when no volume was added)
        For m = ts.Surfaces.Count - If(_timeSteps.Count < _volumesAdded.Count, 2, 1) To 1 Step -1

            'm = surface number I'm consolidating to get from m to m + 1

            For i = 0 To ts.Surfaces(0).NX - 1
                For j = 0 To ts.Surfaces(0).NY - 1
                    Dim Z_thick As Double = ts.Surfaces(m).Z(i, j) - ts.Surfaces(m - 1).Z(i, j)
                    ' The percentage index is the layer's age in steps, _timeSteps.Count - m + 1,
                    ' so the layer topped by surface m made k steps ago uses percentage k. For
                    ' example, right after Reset the history holds 1 step, the new step has 3
                    ' surfaces, m = 1 and index 1 is used. Layers older than the list of
                    ' percentages stop consolidating. When a volume was added, the loop starts
                    ' below the new top layer because that layer already used index 0.
                    If Z_thick > 0 AndAlso _timeSteps.Count - m + 1 > 0 AndAlso _timeSteps.Count - m + 1 < _consolidationPercentages.Count Then
                        Dim consolidated_thickness As Double = Z_thick * Me._consolidationPercentages(_timeSteps.Count - m + 1) / 100

                        'consolidate surface m and everything above it (a rigid layer)
                        For surf = m To ts.Surfaces.Count - 1
                            ' Lowering surface m and everything above it by the same amount keeps
                            ' every higher layer's thickness and thins only layer m.
                            ts.Surfaces(surf).Z(i, j) -= consolidated_thickness
                        Next surf
                    End If
                Next j
            Next i
        Next m

        ' Layer data is recomputed from the edited surfaces, then the step is appended so the next
        ' call builds on it.
        ts.VolCalc.Initialize(ts.Surfaces, _decimalPlaces)
        ts.CalculateLayerData()

        _timeSteps.Add(ts)
        _isValid = True
        Return True
    End Function

    ''' <summary>
    ''' One state of the pile. Surfaces is ordered bottom first, so layer i lies between surfaces i
    ''' and i + 1, and Volumes and Polygons hold one entry per layer.
    ''' </summary>
    Private Class TimeStep
        Public Sub New(topSurface As Geometry.Gridd, bottomSurface As Geometry.Gridd, decimalPlaces As Integer)


            Surfaces.Clear()
            Surfaces.Add(New Geometry.Gridd(bottomSurface))
            Surfaces.Add(New Geometry.Gridd(topSurface))

            Polygons.Clear()
            Volumes.Clear()
            VolCalc.Initialize(Surfaces, decimalPlaces)

            ' The measuring boundary is the rectangle spanned by the bottom grid's first and last
            ' X and Y coordinates, listed corner by corner.
            _basePolygon.Add(New Geometry.Vector2d(bottomSurface.X(0), bottomSurface.Y(0)))
            _basePolygon.Add(New Geometry.Vector2d(bottomSurface.X(0), bottomSurface.Y(bottomSurface.NY - 1)))
            _basePolygon.Add(New Geometry.Vector2d(bottomSurface.X(bottomSurface.NX - 1), bottomSurface.Y(bottomSurface.NY - 1)))
            _basePolygon.Add(New Geometry.Vector2d(bottomSurface.X(bottomSurface.NX - 1), bottomSurface.Y(0)))
        End Sub

        ''' <summary>
        ''' Copies the previous step's surfaces and appends a copy of the top surface as the slot
        ''' the fill routine overwrites.
        ''' </summary>
        Public Sub New(prev As TimeStep, topSurface As Geometry.Gridd, decimalPlaces As Integer)
            Surfaces = CType(prev.Surfaces.Clone, Geometry.GriddCollection)
            Surfaces.Add(New Geometry.Gridd(topSurface))
            Polygons.Clear()
            Volumes.Clear()
            VolCalc.Initialize(Surfaces, decimalPlaces)
            _basePolygon = CType(prev._basePolygon.Clone, Geometry.Polygon2d)
        End Sub

        ''' <summary>
        ''' Consolidation-only step: the same surfaces with no new layer.
        ''' </summary>
        Public Sub New(prev As TimeStep, decimalPlaces As Integer)
            Surfaces = CType(prev.Surfaces.Clone, Geometry.GriddCollection)
            Polygons.Clear()
            Volumes.Clear()
            VolCalc.Initialize(Surfaces, decimalPlaces)
            _basePolygon = CType(prev._basePolygon.Clone, Geometry.Polygon2d)
        End Sub

        Public Function BasePolygon() As Geometry.Polygon2d
            Return _basePolygon
        End Function

        ''' <summary>
        ''' Bisects between the lowest bottom elevation and the highest current top elevation. It
        ''' assumes the volume from surface 0 up to an elevation grows with that elevation. It stops
        ''' once the bracket is no wider than 1 percent of the starting range and returns the
        ''' bracket's midpoint. For example, a 20 unit range narrows 20, 10, 5, 2.5, 1.25, 0.625,
        ''' 0.3125, 0.15625 in 7 halvings. An exact volume match collapses the bracket at once.
        ''' </summary>
        Public Function FindElevationForVolume(v As Double) As Double
            Dim high As Double = Surfaces(Surfaces.Count - 1).MaximumZ
            Dim low As Double = Surfaces(0).MinimumZ
            Dim tolerance As Double = (high - low) / 100
            While high - low > tolerance
                Dim mid As Double = (high + low) / 2
                Dim checkVolume As Double = VolCalc.
                        ElevationToSurface(mid, 0, _basePolygon, 0, Nothing).
                        Volume
                If checkVolume > v Then
                    high = mid
                ElseIf checkVolume < v Then
                    low = mid
                Else
                    high = mid
                    low = mid
                End If
            End While
            Return (high + low) / 2
        End Function

        ''' <summary>
        ''' Volumes and polygons are rebuilt from scratch, one entry per adjacent surface pair.
        ''' VolCalc.TwoSurfaces measures surface i + 1 over surface i inside the base polygon and
        ''' fills that layer's polygon list.
        ''' </summary>
        Public Sub CalculateLayerData()
            Polygons.Clear()
            Volumes.Clear()
            For i = 0 To Surfaces.Count - 2
                Polygons.Add(New List(Of Geometry.Polygon3d))
                Volumes.Add(0)
            Next
            For i = 0 To Surfaces.Count - 2
                Volumes(i) += VolCalc.TwoSurfaces(i + 1, i, _basePolygon, 0, Polygons(i)).Volume
            Next
        End Sub


        Public Surfaces As New Geometry.GriddCollection
        Public Polygons As New List(Of List(Of Geometry.Polygon3d))
        Public Volumes As New List(Of Double)
        Public VolCalc As New Volumesd
        Private _basePolygon As New Geometry.Polygon2d

    End Class

    Private _isValid As Boolean = False
    ''' <summary>
    ''' Step history, where entry k is the pile after k calls to NextTimeStep following Reset.
    ''' </summary>
    Private _timeSteps As New List(Of TimeStep)
    Private _bottomSurface As Geometry.Gridd = Nothing
    Private _topSurface As Geometry.Gridd = Nothing
    Private _volumesAdded As List(Of Double) = Nothing
    Private _consolidationPercentages As List(Of Double) = Nothing
    Private _fillingMethod As FILLING_METHOD = FILLING_METHOD.EVEN_HEIGHT

    Private _bottomElevation As Double = 0
    Private _topElevation As Double = 0

    Private _nSurfaces As Integer = -1
    Private _nTimeSteps As Integer = -1
    Private _decimalPlaces As Integer = 0
End Class
End Namespace
