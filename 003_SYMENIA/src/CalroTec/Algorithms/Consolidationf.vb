' Simulates material placed in layers over a bottom grid and the settling of those layers over
' successive time steps. Reset builds the first step and must run before NextTimeStep, because
' NextTimeStep always starts from the last stored step. Each step clones the previous step's
' surfaces. While added volumes remain, it appends a layer whose flat top holds the cumulative
' volume, then lowers layer tops by age-indexed percentages. Per-layer volumes and polygons are
' recomputed for every step and read back through the Result accessors by step index.
Imports System.IO
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms

    Public Class Consolidationf

        ''' <summary>
        ''' One snapshot of the layered surfaces, with the per-layer polygons and volumes computed
        ''' from them.
        ''' </summary>
        Private Class TimeStep
            ''' <summary>
            ''' Index 0 is the bottom surface and each later surface is the top of one layer, so
            ''' layer i lies between surfaces i and i+1.
            ''' </summary>
            Public Surfaces As GridfCollection = New GridfCollection
            Public Polygons As List(Of List(Of Polygon3f)) = New List(Of List(Of Polygon3f))
            Public Volumes As List(Of Single) = New List(Of Single)
            ''' <summary>
            ''' Initialized from Surfaces, so it has to be initialized again after any surface is
            ''' edited or replaced, before volumes are read.
            ''' </summary>
            Public VolCalc As Volumesf = New Volumesf
            Private _basePolygon As Polygon2f = New Polygon2f

            ''' <summary>
            ''' Starts the first step with clones of the bottom and top grids, so settling never
            ''' edits the caller's grids.
            ''' </summary>
            Public Sub New(topSurface As Gridf, bottomSurface As Gridf, decimalPlaces As Integer)

                ' Initialize surface and polygon collections.

                Surfaces.Clear()
                Surfaces.Add(CType(bottomSurface.Clone, Gridf))
                Surfaces.Add(CType(topSurface.Clone, Gridf))
                Polygons.Clear()
                Volumes.Clear()
                VolCalc.Initialize(Surfaces, decimalPlaces)

                ' Determine the common polygon area for both surfaces.

                _basePolygon.Add(New Vector2f(bottomSurface.X(0), bottomSurface.Y(0)))
                _basePolygon.Add(New Vector2f(bottomSurface.X(0), bottomSurface.Y(bottomSurface.NY - 1)))
                _basePolygon.Add(New Vector2f(bottomSurface.X(bottomSurface.NX - 1), bottomSurface.Y(bottomSurface.NY - 1)))
                _basePolygon.Add(New Vector2f(bottomSurface.X(bottomSurface.NX - 1), bottomSurface.Y(0)))

            End Sub

            ''' <summary>
            ''' Copies the previous step's surfaces and appends a clone of the top grid as a
            ''' placeholder slot, which the fill methods replace with the new layer's top.
            ''' </summary>
            Public Sub New(prev As TimeStep, topSurface As Gridf, decimalPlaces As Integer)

                ' Initialize surface and polygon collections.

                Surfaces = CType(prev.Surfaces.Clone, GridfCollection)
                Surfaces.Add(CType(topSurface.Clone, Gridf))
                Polygons.Clear()
                Volumes.Clear()
                VolCalc.Initialize(Surfaces, decimalPlaces)
                _basePolygon = CType(prev._basePolygon.Clone, Polygon2f)

            End Sub

            ''' <summary>
            ''' Copies the previous step's surfaces without a new slot, for steps that only settle
            ''' existing layers.
            ''' </summary>
            Public Sub New(prev As TimeStep, decimalPlaces As Integer)

                ' Initialize surface and polygon collections.

                Surfaces = CType(prev.Surfaces.Clone, GridfCollection)
                Polygons.Clear()
                Volumes.Clear()
                VolCalc.Initialize(Surfaces, decimalPlaces)
                _basePolygon = CType(prev._basePolygon.Clone, Polygon2f)

            End Sub

            Public Function BasePolygon() As Polygon2f

                Return _basePolygon

            End Function

            ''' <summary>
            ''' Bisects for the elevation whose ElevationToSurface volume against surface 0 equals
            ''' v. It searches between the bottom's lowest and the last surface's highest Z and
            ''' assumes volume grows with elevation.
            ''' </summary>
            Public Function FindElevationForVolume(v As Double) As Single

                Dim hMin As Single, hMax As Single
                Dim hStop As Single

                hMax = Surfaces(Surfaces.Count - 1).MaximumZ
                hMin = Surfaces(0).MinimumZ
                ' The loop stops once the bracket is one hundredth of its start width; for Z from
                ' 100 to 120 that is 0.2, reached after 7 halvings (20/128 ≈ 0.16).
                hStop = (hMax - hMin) / 100

                Do Until (hMax - hMin) <= hStop

                    Dim hTest As Single = (hMax + hMin) / 2
                    Dim volume As Single = VolCalc.ElevationToSurface(hTest, 0, _basePolygon, 0, Nothing).Volume

                    If volume > v Then
                        hMax = hTest
                    ElseIf volume < v Then
                        hMin = hTest
                    Else
                        ' An exact match collapses the bracket to zero width, which ends the loop
                        ' with hTest as the result.
                        hMax = hTest
                        hMin = hTest
                    End If

                Loop

                Return (hMax + hMin) / 2

            End Function

            ''' <summary>
            ''' Rebuilds one polygon list and one volume per adjacent surface pair, so Count - 1
            ''' entries.
            ''' </summary>
            Public Sub CalculateLayerData()

                ' Calculate the polygons and volume for each layer.

                Polygons.Clear()
                Volumes.Clear()
                ' The lists are created first so that Polygons(lid) exists and can be passed to
                ' TwoSurfaces as its output list.
                For lid As Integer = 0 To Surfaces.Count - 2
                    Polygons.Add(New List(Of Polygon3f))
                    Volumes.Add(0)
                Next
                For lid As Integer = 0 To Surfaces.Count - 2
                    Volumes(lid) += VolCalc.TwoSurfaces(lid + 1, lid, _basePolygon, 0, Polygons(lid)).Volume
                Next

            End Sub


        End Class

        ''' <summary>
        ''' Any value other than BOWL_WITH_FLAT_SIDES is filled by AddVolumeAsFlatSurface.
        ''' </summary>
        Public Enum FILLING_METHOD
            EVEN_HEIGHT = 0
            BOWL_WITH_FLAT_SIDES
        End Enum

        Private _isValid As Boolean = False
        ''' <summary>
        ''' The entry at index n is step n; layer k (between surfaces k-1 and k) is added at step
        ''' k-1.
        ''' </summary>
        Private _timeSteps As List(Of TimeStep) = New List(Of TimeStep)
        Private _bottomSurface As Gridf = Nothing
        Private _topSurface As Gridf = Nothing
        Private _volumesAdded As List(Of Single) = Nothing
        Private _consolidationPercentages As List(Of Single) = Nothing
        Private _fillingMethod As FILLING_METHOD = FILLING_METHOD.EVEN_HEIGHT
        Private _bottomElevation As Single = 0.0!
        Private _topElevation As Single = 0.0!
        Private _nSurfaces As Integer = -1
        Private _nTimeSteps As Integer = -1
        Private _decimalPlaces As Integer = 0

        ''' <summary>
        ''' Percentages are indexed by layer age, so with 3 added volumes and 4 percentages there
        ''' are 3 + 4 - 1 = 6 steps, and the last layer, added at step 2, reaches age 3 at step 5.
        ''' </summary>
        Public Sub New(topSurface As Gridf, bottomSurface As Gridf, volumesAdded As List(Of Single), consolidationPercentages As List(Of Single), fillingMethod As FILLING_METHOD, decimalPlaces As Integer)
            _bottomSurface = bottomSurface
            _topSurface = topSurface
            _volumesAdded = volumesAdded
            _consolidationPercentages = consolidationPercentages
            _fillingMethod = fillingMethod
            _nSurfaces = volumesAdded.Count + 1
            _nTimeSteps = volumesAdded.Count + consolidationPercentages.Count - 1
            _decimalPlaces = decimalPlaces
            _bottomElevation = _bottomSurface.MinimumZ
            _topElevation = _topSurface.MaximumZ
        End Sub

        Public Function Count() As Integer
            Return _timeSteps.Count
        End Function

        ''' <summary>
        ''' Returns the step's own collection, not a copy; ResultPolygons and ResultVolumes behave
        ''' the same way.
        ''' </summary>
        Public Function ResultSurfaces(index As Integer) As GridfCollection
            If index < 0 OrElse index >= _timeSteps.Count Then
                Throw New InvalidDataException("Index is outside valid range of 0 to " & CType(_timeSteps.Count - 1, String))
            End If
            Return _timeSteps(index).Surfaces
        End Function

        Public Function ResultPolygons(index As Integer) As List(Of List(Of Polygon3f))
            If index < 0 OrElse index >= _timeSteps.Count Then
                Throw New InvalidDataException("Index is outside valid range of 0 to " & CType(_timeSteps.Count - 1, String))
            End If
            Return _timeSteps(index).Polygons
        End Function

        Public Function ResultVolumes(index As Integer) As List(Of Single)
            If index < 0 OrElse index >= _timeSteps.Count Then
                Throw New InvalidDataException("Index is outside valid range of 0 to " & CType(_timeSteps.Count - 1, String))
            End If
            Return _timeSteps(index).Volumes
        End Function

        ''' <summary>
        ''' Builds step 0 from the original grids: it fills to the level matching the first added
        ''' volume, then settles that layer by the first percentage.
        ''' </summary>
        Public Sub Reset()

            _isValid = False
            Dim ts0 As New TimeStep(_topSurface, _bottomSurface, _decimalPlaces)
            AddVolumeAsFlatSurface(ts0)
            For x As Integer = 0 To ts0.Surfaces(0).NX - 1
                For y As Integer = 0 To ts0.Surfaces(0).NY - 1
                    ' The thickness of the new layer; cells where it is zero or negative were not
                    ' filled and are left alone.
                    Dim da As Single = ts0.Surfaces(ts0.Surfaces.Count - 1).Z(x, y) - ts0.Surfaces(ts0.Surfaces.Count - 2).Z(x, y)
                    If da <= 0 Then
                        Continue For
                    End If
                    ' For example, a 3.0 thick cell at 20% drops by 0.6 to 2.4.
                    Dim vc As Single = da * _consolidationPercentages.Item(0) / 100
                    ts0.Surfaces(ts0.Surfaces.Count - 1).Z(x, y) -= vc
                Next
            Next
            ' Surfaces were edited in place, so the calculator is initialized again before layer
            ' data is computed.
            ts0.VolCalc.Initialize(ts0.Surfaces, _decimalPlaces)
            ts0.CalculateLayerData()
            ' The list is cleared only after filling, because AddVolumeAsFlatSurface reads
            ' _timeSteps.Count as the index of the volume to add.
            _timeSteps.Clear()
            _timeSteps.Add(ts0)
            _isValid = True

        End Sub

        Private Sub AddVolumeAsBowlWithFlatSides(tsX As TimeStep)

            ' Calculate the previous volume.

            Dim vp As Single = 0
            For Each vc As Single In _timeSteps(_timeSteps.Count - 1).Volumes
                vp += vc
            Next
            ' The target volume is cumulative: the settled volume of all earlier layers plus the
            ' next added volume, all measured up from surface 0.
            Dim vxa As Single = vp + _volumesAdded.Item(_timeSteps.Count)

            Dim hMin As Single = tsX.FindElevationForVolume(vxa)

            ' Add the new flat surface.

            tsX.Surfaces(tsX.Surfaces.Count - 1) = New Gridf(tsX.Surfaces(tsX.Surfaces.Count - 2))

            ' Fill all cells that are less than the new surface.

            For x As Integer = 0 To tsX.Surfaces(0).NX - 1
                For y As Integer = 0 To tsX.Surfaces(0).NY - 1
                    If tsX.Surfaces(tsX.Surfaces.Count - 1).Z(x, y) < hMin Then
                        tsX.Surfaces(tsX.Surfaces.Count - 1).Z(x, y) = hMin
                    End If
                Next
            Next

            Throw New Exception("not done yet")

        End Sub

        ''' <summary>
        ''' Places the next added volume as a level surface. It finds the elevation holding the
        ''' cumulative volume, then takes the previous top and raises only the cells below that
        ''' level, so higher ground stays as it was.
        ''' </summary>
        Private Sub AddVolumeAsFlatSurface(tsX As TimeStep)

            ' Calculate the previous volume.

            Dim vp As Single = 0
            If _timeSteps.Count > 0 Then
                For Each vc As Single In _timeSteps(_timeSteps.Count - 1).Volumes
                    vp += vc
                Next
            End If
            ' With no steps stored, vp stays 0 and the first added volume is used alone.
            Dim vxa As Single = vp + _volumesAdded.Item(_timeSteps.Count)

            Dim hMin As Single = tsX.FindElevationForVolume(vxa)

            ' Add the new flat surface.

            tsX.Surfaces(tsX.Surfaces.Count - 1) = New Gridf(tsX.Surfaces(tsX.Surfaces.Count - 2))

            ' Fill all cells that are less than the new surface.

            For x As Integer = 0 To tsX.Surfaces(0).NX - 1
                For y As Integer = 0 To tsX.Surfaces(0).NY - 1
                    If tsX.Surfaces(tsX.Surfaces.Count - 1).Z(x, y) < hMin Then
                        tsX.Surfaces(tsX.Surfaces.Count - 1).Z(x, y) = hMin
                    End If
                Next
            Next

        End Sub

        ''' <summary>
        ''' Returns False, leaving the results unchanged, once the step count derived in the
        ''' constructor is reached; otherwise it builds, settles and stores one more step and
        ''' returns True.
        ''' </summary>
        Public Function NextTimeStep() As Boolean

            ' Determine if we need a new time step instance.

            If _timeSteps.Count >= _nTimeSteps Then
                Return False
            End If

            _isValid = False

            Dim tsX As TimeStep = Nothing

            ' Steps with a new layer come first, one per added volume; later steps only settle.
            If _timeSteps.Count < _volumesAdded.Count Then

                ' Create a new time step instance and add a new surface for the new material.

                tsX = New TimeStep(_timeSteps(_timeSteps.Count - 1), _topSurface, _decimalPlaces)
                Select Case _fillingMethod
                    Case FILLING_METHOD.BOWL_WITH_FLAT_SIDES
                        AddVolumeAsBowlWithFlatSides(tsX)
                    Case Else
                        AddVolumeAsFlatSurface(tsX)
                End Select

            Else

                ' Create a new time step instance without adding new material.

                tsX = New TimeStep(_timeSteps(_timeSteps.Count - 1), _decimalPlaces)

            End If

            ' Consolidate the top layer.

            For x As Integer = 0 To tsX.Surfaces(0).NX - 1
                For y As Integer = 0 To tsX.Surfaces(0).NY - 1
                    Dim daTop As Single = tsX.Surfaces(tsX.Surfaces.Count - 1).Z(x, y) - tsX.Surfaces(tsX.Surfaces.Count - 2).Z(x, y)
                    ' Only a layer added in this step settles by percentage 0; in settle-only
                    ' steps the top layer is handled by the loop below like the other layers.
                    If daTop <= 0 OrElse _timeSteps.Count >= _volumesAdded.Count Then
                        Continue For
                    End If
                    ' A newly added top layer settles by percentage 0. For example, a 2.0 thick cell
                    ' at 10% drops by 0.2.
                    Dim vcTop As Single = daTop * _consolidationPercentages.Item(0) / 100
                    tsX.Surfaces(tsX.Surfaces.Count - 1).Z(x, y) -= vcTop
                Next
            Next

            ' Eat away at the previous consolidation layers (the top layer too when no material was added).

            For issX As Integer = tsX.Surfaces.Count - If(_timeSteps.Count < _volumesAdded.Count, 2, 1) To 1 Step -1
                For x As Integer = 0 To tsX.Surfaces(0).NX - 1
                    For y As Integer = 0 To tsX.Surfaces(0).NY - 1
                        Dim da As Single = tsX.Surfaces(issX).Z(x, y) - tsX.Surfaces(issX - 1).Z(x, y)
                        ' The index is the layer's age in steps: at step 3, surface 2 (added at
                        ' step 1) uses percentage 2. Ages of 0 or beyond the list are skipped, so
                        ' a layer stops settling after its last percentage.
                        If da <= 0 OrElse _timeSteps.Count - issX + 1 <= 0 OrElse _timeSteps.Count - issX + 1 >= _consolidationPercentages.Count Then
                            Continue For
                        End If
                        Dim vc As Single = da * _consolidationPercentages.Item(_timeSteps.Count - issX + 1) / 100
                        ' The surface and every surface above it drop by the same amount, so the
                        ' overlying layers keep their thickness and only this layer thins.
                        For zsX As Integer = issX To tsX.Surfaces.Count - 1
                            tsX.Surfaces(zsX).Z(x, y) -= vc
                        Next
                    Next
                Next
            Next

            ' Calculate the new time step.

            tsX.VolCalc.Initialize(tsX.Surfaces, _decimalPlaces)
            tsX.CalculateLayerData()
            _timeSteps.Add(tsX)
            _isValid = True

            Return True

        End Function

    End Class

End Namespace
