' Builds contour lines, filled contour triangles and iso-surfaces by wrapping calls to
' ContouringCalculator in small accumulator classes. Each accumulator is constructed with its
' target ContourLinesd and/or ContourFilld collections and a settings object, which it clones. The
' constructor prepares the collections. Callers then feed geometry one segment, triangle, cube or
' tetrahedron at a time, and Finish sorts the results. The contour accumulators overwrite the
' color map's ColorLevels on their settings clone with the line or fill level set before each
' calculation and write the saved levels back in Finish, so Finish belongs after the last Add
' call. Shared helpers turn settings into Single or Double level arrays and hand out the shared
' case tables.
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels

Namespace CalroTec.Algorithms
    Partial Public Class Contouring

        ''' <summary>
        ''' Returns the ContouringTables field itself, so a caller writing into the array changes it
        ''' for every other user.
        ''' </summary>
        Public Shared Function caseTabLine() As Byte(,,)
            Return ContouringTables.caseTabLine
        End Function

        ''' <summary>
        ''' Same as caseTabLine, for the flood table; the returned reference is the shared one.
        ''' </summary>
        Public Shared Function caseTabFlood() As Byte(,,)
            Return ContouringTables.caseTabFlood
        End Function

        ''' <summary>
        ''' Line levels are taken from settings.ContourLevels; ContourValuesSingle does the
        ''' rounding.
        ''' </summary>
        Public Shared Function LineContourValuesSingle(ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings) As Single()
            Return ContourValuesSingle(True, settings)
        End Function

        ''' <summary>
        ''' Fill levels are taken from the color map's ColorLevels rather than from ContourLevels.
        ''' </summary>
        Public Shared Function FillContourValuesSingle(ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings) As Single()
            Return ContourValuesSingle(False, settings)
        End Function

        ''' <summary>
        ''' Double counterpart of ContourValuesSingle: it returns the level array as the settings
        ''' expose it, with no rounding and no narrowing to Single.
        ''' </summary>
        Private Shared Function ContourValuesDouble(ByVal useLineNotFill As Boolean, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings) As Double()
            If useLineNotFill Then
                Return settings.ContourLevels
            Else
                Return settings.GetColorMap.ColorLevels
            End If
        End Function

        Public Shared Function LineContourValuesDouble(ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings) As Double()
            Return ContourValuesDouble(True, settings)
        End Function

        Public Shared Function FillContourValuesDouble(ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings) As Double()
            Return ContourValuesDouble(False, settings)
        End Function

        ''' <summary>
        ''' Narrows each level to Single after rounding it to 6 significant digits, e.g. 12.3456789
        ''' becomes 12.3457. An empty level array gives an empty result, because New Single(-1) {}
        ''' has zero length.
        ''' </summary>
        Private Shared Function ContourValuesSingle(ByVal useLineNotFill As Boolean, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings) As Single()
            If useLineNotFill Then
                ' The bound in VB array creation is the last index, so the result has exactly as
                ' many elements as ContourLevels.
                Dim lineContourValues = New Single(settings.ContourLevels.Length - 1) {}
                For i = 0 To lineContourValues.Length - 1
                    lineContourValues(i) = CSng(Miscellaneous.RoundSignificantDigits(settings.ContourLevels(i), 6))
                Next
                Return lineContourValues
            Else
                Dim fillContourValues = New Single(settings.GetColorMap.ColorLevels.Length - 1) {}
                For i = 0 To fillContourValues.Length - 1
                    fillContourValues(i) = CSng(Miscellaneous.RoundSignificantDigits(settings.GetColorMap.ColorLevels(i), 6))
                Next
                Return fillContourValues
            End If
        End Function

        ''' <summary>
        ''' Converts the levels without the 6-digit rounding applied by the overload for
        ''' SYMENIAContourSettings.
        ''' </summary>
        Public Shared Function LineContourValuesSingle(ByVal settings As SYMENIA.EvneRa.BackEnd.FoSContourSettings) As Single()
            Return settings.ContourLevels.ToSingleArray
        End Function

        ''' <summary>
        ''' Accumulates 2D contour lines and fills from Single-precision geometry. Calls must come
        ''' in order: construct, then any mix of AddLineSegment and AddFillTriangle, then Finish.
        ''' Line and fill calculations need different level sets in the color map, so each Add call
        ''' installs the set it needs when the other one is in place.
        ''' </summary>
        Public Class Contour2DFromSingleData
            Private _lines As ContourLinesd = Nothing
            Private _fill As ContourFilld = Nothing
            Private _settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings = Nothing
            Private _lineContourValues As Single() = Nothing
            Private _fillContourValues As Single() = Nothing
            ''' <summary>
            ''' Snapshot of the clone's ColorLevels taken in the constructor and narrowed to Single.
            ''' Finish writes it back.
            ''' </summary>
            Private _originalLevels As Single() = Nothing
            ''' <summary>
            ''' True means the line levels are installed in the color map. It starts False, so the
            ''' first AddLineSegment always installs the line levels. A fill call made before any
            ''' line call leaves the snapshot levels in place instead of _fillContourValues.
            ''' </summary>
            Private _colorMapAsLines As Boolean = False

            ''' <summary>
            ''' Derives both level sets from settings, each rounded to 6 significant digits and
            ''' narrowed to Single.
            ''' </summary>
            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                Me.New(lines, fill, settings, LineContourValuesSingle(settings), FillContourValuesSingle(settings))
            End Sub

            ''' <summary>
            ''' Either collection may be Nothing; the matching Add methods then return at once.
            ''' lineContourValues may also be Nothing, and every line entry then gets the value 0.
            ''' </summary>
            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal lineContourValues As Single(), ByVal fillContourValues As Single())
                'store the arguments
                _lines = lines
                _fill = fill
                ' All later changes to ColorLevels go through this clone, read via
                ' _settings.GetColorMap.
                _settings = CType(settings.Clone, SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                _lineContourValues = lineContourValues
                _fillContourValues = fillContourValues

                'save the original levels
                Dim colorMap = _settings.GetColorMap
                ' Levels are narrowed to Single here, so Finish restores them at Single precision:
                ' an original 0.1 comes back as about 0.10000000149.
                _originalLevels = New Single(colorMap.ColorLevels.Length - 1) {}
                For i = 0 To colorMap.ColorLevels.Length - 1
                    _originalLevels(i) = CSng(colorMap.ColorLevels(i))
                Next
                colorMap = Nothing

                'set up the lines
                If Not _lines Is Nothing Then
                    'set the flags and add entries
                    _lines.Is3D = False
                    ' Padding: entries are appended until the collection holds 256. idx counts the
                    ' new entries from 0. With 3 levels and an empty collection, entries 0 to 2
                    ' get the levels and entries 3 to 255 get 0. If the collection already held
                    ' entries, the new ones are still numbered from 0, whatever their position.
                    Dim idx = -1
                    While _lines.Length < 256
                        idx += 1
                        Dim contourValue As Double = 0
                        ' Values from the three-argument constructor are already rounded, so
                        ' rounding them again to 6 digits gives the same 6-digit value.
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = Miscellaneous.RoundSignificantDigits(lineContourValues(idx), 6)
                        _lines.Add(New ContourLined(_lines.Is3D, contourValue))
                    End While
                    'reset all the contour lines and make sure the values
                    'match what we want to calculate
                    idx = -1
                    ' This pass aligns every entry, old or new, with its own position: entry i is
                    ' reset to level i, or to 0 once i passes the end of lineContourValues. A
                    ' collection that already held more than 256 entries is not trimmed, and its
                    ' surplus entries are reset the same way.
                    For Each contourLines As ContourLined In _lines
                        idx += 1
                        Dim contourValue As Double = 0
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = Miscellaneous.RoundSignificantDigits(lineContourValues(idx), 6)
                        contourLines.Reset(contourValue)
                    Next
                End If

                'set up the fill
                If Not _fill Is Nothing Then
                    'set the flags
                    _fill.Is3D = False
                    ' The fill collection gets no per-level entries, only the 3D flag and Reset.
                    _fill.Reset()
                End If
            End Sub

            ''' <summary>
            ''' Does nothing when no line collection was supplied. Otherwise it installs the line
            ''' levels into the color map, on the first line call or the first one after a fill
            ''' call, and passes the segment to the 2D line calculator together with _lines and the
            ''' Single levels.
            ''' </summary>
            Public Sub AddLineSegment(ByVal regionNumber As Integer, ByVal pointXY As Single(,), ByVal pointValues As Single())
                If _lines Is Nothing Then Return
                If _colorMapAsLines = False Then
                    _settings.GetColorMap.ColorLevels = _lineContourValues.ToDoubleArray
                    _colorMapAsLines = True
                End If
                ContouringCalculator.CalculateContourLine2D_Segment(_lines, _settings, _lineContourValues, regionNumber, pointXY, pointValues)
            End Sub

            Public Sub AddLineSegment(ByVal regionNumber As Integer, ByVal pointXY As Double(,), ByVal pointValues As Double())
                If _lines Is Nothing Then Return
                If _colorMapAsLines = False Then
                    _settings.GetColorMap.ColorLevels = _lineContourValues.ToDoubleArray
                    _colorMapAsLines = True
                End If
                ContouringCalculator.CalculateContourLine2D_Segment(_lines, _settings, _lineContourValues.ToDoubleArray, regionNumber, pointXY, pointValues)
            End Sub

            ''' <summary>
            ''' Switches the color map back to the fill levels only when the line levels are
            ''' installed. It then passes the triangle with its single averageValue to the
            ''' calculator.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXY As Single(,), ByVal averageValue As Single)
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood2D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXY, averageValue)
            End Sub

            ''' <summary>
            ''' Same swap as the averageValue overload; here the triangle is described by
            ''' pointValues instead of a single average.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXY As Single(,), ByVal pointValues As Single())
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood2D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXY, pointValues)
            End Sub

            ''' <summary>
            ''' Double-geometry overload. Like the Double AddLineSegment, it widens
            ''' _fillContourValues on every call.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXY As Double(,), ByVal pointValues As Double())
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood2D_Triangle(_fill, _settings, _fillContourValues.ToDoubleArray, regionNumber, regionColor, pointXY, pointValues)
            End Sub

            ''' <summary>
            ''' Call once after the last Add call. It sorts the lines without a progress callback
            ''' and writes the constructor's snapshot back into the clone's ColorLevels, whichever
            ''' level set was installed last. The fill keeps the order in which triangles were
            ''' added.
            ''' </summary>
            Public Sub Finish()
                'sort the lines
                If Not _lines Is Nothing Then
                    _lines.SortContourLines(Nothing)
                End If
                'nothing to do for the fill
                If Not _fill Is Nothing Then
                End If
                'restore the original levels
                _settings.GetColorMap.ColorLevels = _originalLevels.ToDoubleArray
            End Sub
        End Class

        ''' <summary>
        ''' Double-precision twin of Contour2DFromSingleData. The level arrays and the snapshot stay
        ''' Double, and rounding to 6 significant digits happens only when levels are copied into
        ''' the color map, not in the values passed to the calculator.
        ''' </summary>
        Public Class Contour2DFromDoubleData
            Private _lines As ContourLinesd = Nothing
            Private _fill As ContourFilld = Nothing
            Private _settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings = Nothing
            Private _lineContourValues As Double() = Nothing
            Private _fillContourValues As Double() = Nothing
            Private _originalLevels As Double() = Nothing
            Private _colorMapAsLines As Boolean = False

            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                ' Levels are taken from the settings as they are, without rounding.
                Me.New(lines, fill, settings, LineContourValuesDouble(settings), FillContourValuesDouble(settings))
            End Sub

            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal lineContourValues As Double(), ByVal fillContourValues As Double())
                'store the arguments
                _lines = lines
                _fill = fill
                _settings = CType(settings.Clone, SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                _lineContourValues = lineContourValues
                _fillContourValues = fillContourValues

                'save the original levels
                Dim colorMap = _settings.GetColorMap
                ' The snapshot keeps full Double precision, so Finish restores exactly the values
                ' read here.
                _originalLevels = New Double(colorMap.ColorLevels.Length - 1) {}
                For i = 0 To colorMap.ColorLevels.Length - 1
                    _originalLevels(i) = colorMap.ColorLevels(i)
                Next
                colorMap = Nothing

                'set up the lines
                If Not _lines Is Nothing Then
                    'set the flags and add entries
                    _lines.Is3D = False
                    Dim idx = -1
                    While _lines.Length < 256
                        idx += 1
                        Dim contourValue As Double = 0
                        ' Unlike the Single class, values are used unrounded, so line entries
                        ' carry the exact level values.
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = lineContourValues(idx)
                        _lines.Add(New ContourLined(_lines.Is3D, contourValue))
                    End While
                    'reset all the contour lines and make sure the values
                    'match what we want to calculate
                    idx = -1
                    For Each contourLines As ContourLined In _lines
                        idx += 1
                        Dim contourValue As Double = 0
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = lineContourValues(idx)
                        contourLines.Reset(contourValue)
                    Next
                End If

                'set up the fill
                If Not _fill Is Nothing Then
                    'set the flags
                    _fill.Is3D = False
                    _fill.Reset()
                End If
            End Sub

            ''' <summary>
            ''' Accepts only Double geometry. When switching to lines, each level is narrowed to
            ''' Single and then rounded to 6 significant digits before it goes into the color map,
            ''' e.g. 0.123456789 becomes 0.123457. The calculator still receives the unrounded
            ''' _lineContourValues.
            ''' </summary>
            Public Sub AddLineSegment(ByVal regionNumber As Integer, ByVal pointXY As Double(,), ByVal pointValues As Double())
                If _lines Is Nothing Then Return
                If _colorMapAsLines = False Then
                    ' A new array is built for the color map, so the rounding never changes
                    ' _lineContourValues itself.
                    Dim newLineContourValues = New Double(_lineContourValues.Length - 1) {}
                    For i = 0 To newLineContourValues.Length - 1
                        newLineContourValues(i) = Miscellaneous.RoundSignificantDigits(CSng(_lineContourValues(i)), 6)
                    Next
                    _settings.GetColorMap.ColorLevels = newLineContourValues
                    _colorMapAsLines = True
                End If
                ContouringCalculator.CalculateContourLine2D_Segment(_lines, _settings, _lineContourValues, regionNumber, pointXY, pointValues)
            End Sub

            ''' <summary>
            ''' Switching back to the fill levels applies the same narrowing and rounding to a new
            ''' array. The calculator again gets the unrounded _fillContourValues, together with the
            ''' single averageValue.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXY As Double(,), ByVal averageValue As Double)
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    Dim newFillContourValues = New Double(_fillContourValues.Length - 1) {}
                    For i = 0 To newFillContourValues.Length - 1
                        newFillContourValues(i) = Miscellaneous.RoundSignificantDigits(CSng(_fillContourValues(i)), 6)
                    Next
                    _settings.GetColorMap.ColorLevels = newFillContourValues
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood2D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXY, averageValue)
            End Sub

            ''' <summary>
            ''' Per-point overload with the same swap logic as the averageValue overload.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXY As Double(,), ByVal pointValues As Double())
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    Dim newFillContourValues = New Double(_fillContourValues.Length - 1) {}
                    For i = 0 To newFillContourValues.Length - 1
                        newFillContourValues(i) = Miscellaneous.RoundSignificantDigits(CSng(_fillContourValues(i)), 6)
                    Next
                    _settings.GetColorMap.ColorLevels = newFillContourValues
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood2D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXY, pointValues)
            End Sub

            ''' <summary>
            ''' Restores the saved levels by assigning the _originalLevels array itself, so the
            ''' color map ends up holding that array reference at full Double precision.
            ''' </summary>
            Public Sub Finish()
                'sort the lines
                If Not _lines Is Nothing Then
                    _lines.SortContourLines(Nothing)
                End If
                'nothing to do for the fill
                If Not _fill Is Nothing Then
                End If
                'restore the original levels
                _settings.GetColorMap.ColorLevels = _originalLevels
            End Sub
        End Class

        ''' <summary>
        ''' 3D Single-data accumulator, set up like Contour2DFromSingleData. Both collections get
        ''' Is3D True, the 3D calculator entry points are used, and Finish also sorts the fill
        ''' triangles.
        ''' </summary>
        Public Class Contour3DFromSingleData
            Private _lines As ContourLinesd = Nothing
            Private _fill As ContourFilld = Nothing
            Private _settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings = Nothing
            Private _lineContourValues As Single() = Nothing
            Private _fillContourValues As Single() = Nothing
            Private _originalLevels As Single() = Nothing
            Private _colorMapAsLines As Boolean = False

            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                Me.New(lines, fill, settings, LineContourValuesSingle(settings), FillContourValuesSingle(settings))
            End Sub

            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal lineContourValues As Single(), ByVal fillContourValues As Single())
                'store the arguments
                _lines = lines
                _fill = fill
                _settings = CType(settings.Clone, SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                _lineContourValues = lineContourValues
                _fillContourValues = fillContourValues

                'save the original levels
                Dim colorMap = _settings.GetColorMap
                _originalLevels = New Single(colorMap.ColorLevels.Length - 1) {}
                For i = 0 To colorMap.ColorLevels.Length - 1
                    _originalLevels(i) = CSng(colorMap.ColorLevels(i))
                Next
                colorMap = Nothing

                'set up the lines
                If Not _lines Is Nothing Then
                    'set the flags and add entries
                    _lines.Is3D = True
                    ' Is3D was just set True, so every ContourLined created below is built as 3D
                    ' through _lines.Is3D.
                    Dim idx = -1
                    While _lines.Length < 256
                        idx += 1
                        Dim contourValue As Double = 0
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = Miscellaneous.RoundSignificantDigits(lineContourValues(idx), 6)
                        _lines.Add(New ContourLined(_lines.Is3D, contourValue))
                    End While
                    'reset all the contour lines and make sure the values
                    'match what we want to calculate
                    idx = -1
                    For Each contourLines As ContourLined In _lines
                        idx += 1
                        Dim contourValue As Double = 0
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = Miscellaneous.RoundSignificantDigits(lineContourValues(idx), 6)
                        contourLines.Reset(contourValue)
                    Next
                End If

                'set up the fill
                If Not _fill Is Nothing Then
                    'set the flags
                    _fill.Is3D = True
                    _fill.Reset()
                End If
            End Sub

            ''' <summary>
            ''' Points come as XYZ rows and go to the 3D segment calculator. The lazy switch to line
            ''' levels works as in the 2D classes.
            ''' </summary>
            Public Sub AddLineSegment(ByVal regionNumber As Integer, ByVal pointXYZ As Single(,), ByVal pointValues As Single())
                If _lines Is Nothing Then Return
                If _colorMapAsLines = False Then
                    _settings.GetColorMap.ColorLevels = _lineContourValues.ToDoubleArray
                    _colorMapAsLines = True
                End If
                ContouringCalculator.CalculateContourLine3D_Segment(_lines, _settings, _lineContourValues, regionNumber, pointXYZ, pointValues)
            End Sub

            ''' <summary>
            ''' Double geometry with Single levels: the levels are widened on every call for the
            ''' calculator.
            ''' </summary>
            Public Sub AddLineSegment(ByVal regionNumber As Integer, ByVal pointXYZ As Double(,), ByVal pointValues As Double())
                If _lines Is Nothing Then Return
                If _colorMapAsLines = False Then
                    _settings.GetColorMap.ColorLevels = _lineContourValues.ToDoubleArray
                    _colorMapAsLines = True
                End If
                ContouringCalculator.CalculateContourLine3D_Segment(_lines, _settings, _lineContourValues.ToDoubleArray, regionNumber, pointXYZ, pointValues)
            End Sub

            ''' <summary>
            ''' The four fill overloads cover Single or Double geometry with either one averageValue
            ''' or pointValues. Each switches back to the fill levels only when the line levels are
            ''' installed, and the Double ones widen _fillContourValues on every call.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Single(,), ByVal averageValue As Single)
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood3D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXYZ, averageValue)
            End Sub

            ''' <summary>
            ''' Double geometry with one averageValue.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Double(,), ByVal averageValue As Double)
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood3D_Triangle(_fill, _settings, _fillContourValues.ToDoubleArray, regionNumber, regionColor, pointXYZ, averageValue)
            End Sub

            ''' <summary>
            ''' Single geometry with pointValues; the Single levels go to the calculator as they
            ''' are.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Single(,), ByVal pointValues As Single())
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood3D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXYZ, pointValues)
            End Sub

            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Double(,), ByVal pointValues As Double())
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    _settings.GetColorMap.ColorLevels = _fillContourValues.ToDoubleArray
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood3D_Triangle(_fill, _settings, _fillContourValues.ToDoubleArray, regionNumber, regionColor, pointXYZ, pointValues)
            End Sub

            ''' <summary>
            ''' Besides sorting the lines, it sorts the fill triangles with
            ''' ContourFillTriangledByColorComparer, which the 2D classes do not do. It then
            ''' restores the Single snapshot widened to Double.
            ''' </summary>
            Public Sub Finish()
                'sort the lines
                If Not _lines Is Nothing Then
                    _lines.SortContourLines(Nothing)
                End If
                'sort the fill
                If Not _fill Is Nothing Then
                    _fill.Sort(New ContourFillTriangledByColorComparer)
                End If
                'restore the original levels
                _settings.GetColorMap.ColorLevels = _originalLevels.ToDoubleArray
            End Sub
        End Class

        ''' <summary>
        ''' 3D Double-data accumulator. It combines the Double level handling of
        ''' Contour2DFromDoubleData with the 3D setup, calculators and fill sort of
        ''' Contour3DFromSingleData, and its Finish can also report progress.
        ''' </summary>
        Public Class Contour3DFromDoubleData
            Private _lines As ContourLinesd = Nothing
            Private _fill As ContourFilld = Nothing
            Private _settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings = Nothing
            Private _lineContourValues As Double() = Nothing
            Private _fillContourValues As Double() = Nothing
            Private _originalLevels As Double() = Nothing
            Private _colorMapAsLines As Boolean = False

            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                Me.New(lines, fill, settings, LineContourValuesDouble(settings), FillContourValuesDouble(settings))
            End Sub

            Public Sub New(ByVal lines As ContourLinesd, ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal lineContourValues As Double(), ByVal fillContourValues As Double())
                'store the arguments
                _lines = lines
                _fill = fill
                _settings = CType(settings.Clone, SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                _lineContourValues = lineContourValues
                _fillContourValues = fillContourValues

                'save the original levels
                Dim colorMap = _settings.GetColorMap
                _originalLevels = New Double(colorMap.ColorLevels.Length - 1) {}
                For i = 0 To colorMap.ColorLevels.Length - 1
                    _originalLevels(i) = colorMap.ColorLevels(i)
                Next
                colorMap = Nothing

                'set up the lines
                If Not _lines Is Nothing Then
                    'set the flags and add entries
                    _lines.Is3D = True
                    Dim idx = -1
                    While _lines.Length < 256
                        idx += 1
                        Dim contourValue As Double = 0
                        ' Line entries receive the exact unrounded levels, as in the 2D Double
                        ' class.
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = lineContourValues(idx)
                        _lines.Add(New ContourLined(_lines.Is3D, contourValue))
                    End While
                    'reset all the contour lines and make sure the values
                    'match what we want to calculate
                    idx = -1
                    For Each contourLines As ContourLined In _lines
                        idx += 1
                        Dim contourValue As Double = 0
                        If lineContourValues IsNot Nothing AndAlso idx < lineContourValues.Length Then contourValue = lineContourValues(idx)
                        contourLines.Reset(contourValue)
                    Next
                End If

                'set up the fill
                If Not _fill Is Nothing Then
                    'set the flags
                    _fill.Is3D = True
                    _fill.Reset()
                End If
            End Sub

            ''' <summary>
            ''' As in the 2D Double class, the color map gets narrowed, 6-digit-rounded copies while
            ''' the calculator gets the unrounded levels.
            ''' </summary>
            Public Sub AddLineSegment(ByVal regionNumber As Integer, ByVal pointXYZ As Double(,), ByVal pointValues As Double())
                If _lines Is Nothing Then Return
                If _colorMapAsLines = False Then
                    Dim newLineContourValues = New Double(_lineContourValues.Length - 1) {}
                    For i = 0 To newLineContourValues.Length - 1
                        newLineContourValues(i) = Miscellaneous.RoundSignificantDigits(CSng(_lineContourValues(i)), 6)
                    Next
                    _settings.GetColorMap.ColorLevels = newLineContourValues
                    _colorMapAsLines = True
                End If
                ContouringCalculator.CalculateContourLine3D_Segment(_lines, _settings, _lineContourValues, regionNumber, pointXYZ, pointValues)
            End Sub

            ''' <summary>
            ''' Switching back to the fill levels uses a rounded copy; the calculator receives the
            ''' raw levels and averageValue.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Double(,), ByVal averageValue As Double)
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    Dim newFillContourValues = New Double(_fillContourValues.Length - 1) {}
                    For i = 0 To newFillContourValues.Length - 1
                        newFillContourValues(i) = Miscellaneous.RoundSignificantDigits(CSng(_fillContourValues(i)), 6)
                    Next
                    _settings.GetColorMap.ColorLevels = newFillContourValues
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood3D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXYZ, averageValue)
            End Sub

            ''' <summary>
            ''' Per-point variant of the overload above, with identical swap logic.
            ''' </summary>
            Public Sub AddFillTriangle(ByVal regionNumber As Integer, ByVal regionColor As Byte(), ByVal pointXYZ As Double(,), ByVal pointValues As Double())
                If _fill Is Nothing Then Return
                If _colorMapAsLines Then
                    Dim newFillContourValues = New Double(_fillContourValues.Length - 1) {}
                    For i = 0 To newFillContourValues.Length - 1
                        newFillContourValues(i) = Miscellaneous.RoundSignificantDigits(CSng(_fillContourValues(i)), 6)
                    Next
                    _settings.GetColorMap.ColorLevels = newFillContourValues
                    _colorMapAsLines = False
                End If
                ContouringCalculator.CalculateContourFlood3D_Triangle(_fill, _settings, _fillContourValues, regionNumber, regionColor, pointXYZ, pointValues)
            End Sub

            ''' <summary>
            ''' cpc is optional. When it is given, line sorting reports into the sub-range 0 to 90
            ''' pushed on it, and the PopRange after the sort keeps Push and Pop paired. The fill
            ''' sort and the level restore run after the pop, outside that range. With cpc Nothing,
            ''' SortContourLines receives Nothing, as in the other classes.
            ''' </summary>
            Public Sub Finish(Optional ByVal cpc As SYMENIA.SYMENIAUtilities.Miscelllaneous.CalculationProgressCallback = Nothing)
                'sort the lines
                If Not _lines Is Nothing Then
                    If cpc IsNot Nothing Then
                        cpc.PushRange(0, 90)
                    End If
                    _lines.SortContourLines(cpc)
                    If cpc IsNot Nothing Then
                        cpc.PopRange()
                    End If
                End If
                'sort the fill
                If Not _fill Is Nothing Then
                    _fill.Sort(New ContourFillTriangledByColorComparer)
                End If
                'restore the original levels
                _settings.GetColorMap.ColorLevels = _originalLevels
            End Sub
        End Class

        ''' <summary>
        ''' Builds iso-surface geometry into a ContourFilld from a variable grid, one cube per
        ''' AddCube call. The grid's coordinate and value lists are read from the VARIABLE_GRID
        ''' once, at construction. Unlike the contour classes, it never changes the color map and
        ''' keeps no snapshot of levels.
        ''' </summary>
        Public Class IsoSurfaceFromVariableGrid
            Private _fill As ContourFilld = Nothing
            Private _settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings = Nothing
            Private _fillContourValues As Single() = Nothing
            Private _gridX As ArrayList = Nothing
            Private _gridY As ArrayList = Nothing
            Private _gridZ As ArrayList = Nothing
            Private _dataValueList As ArrayList = Nothing
            ''' <summary>
            ''' _deltaX, _deltaY and _deltaZ are passed unchanged to every cube calculation.
            ''' </summary>
            Private _deltaX As Single = 0
            Private _deltaY As Single = 0
            Private _deltaZ As Single = 0

            Public Sub New(ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal variableGrid As SYMENIAInitialConditions.VARIABLE_GRID, ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single)
                ' Uses the fill levels rounded to 6 significant digits and narrowed to Single.
                Me.New(fill, settings, FillContourValuesSingle(settings), variableGrid, deltaX, deltaY, deltaZ)
            End Sub

            Public Sub New(ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal fillContourValues As Single(), ByVal variableGrid As SYMENIAInitialConditions.VARIABLE_GRID, ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single)
                'store the arguments
                _fill = fill
                _settings = CType(settings.Clone, SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                _fillContourValues = fillContourValues
                ' Only these four lists are read from variableGrid; nothing else from it is kept.
                _gridX = variableGrid.gridX
                _gridY = variableGrid.gridY
                _gridZ = variableGrid.gridZ
                _dataValueList = variableGrid.dataValueList
                _deltaX = deltaX
                _deltaY = deltaY
                _deltaZ = deltaZ

                'set up the fill
                If Not _fill Is Nothing Then
                    'set the flags
                    _fill.Is3D = True
                    _fill.Reset()
                End If
            End Sub

            ''' <summary>
            ''' Does nothing without a fill collection. Otherwise xIndex, yIndex and zIndex go to
            ''' CalculateIsoSurface_Cube together with the stored grid lists, deltas, levels and
            ''' _fill.
            ''' </summary>
            Public Sub AddCube(ByVal regionNumber As Integer, ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer)
                If _fill Is Nothing Then Return
                ContouringCalculator.CalculateIsoSurface_Cube(_fill, _settings, _fillContourValues, _deltaX, _deltaY, _deltaZ, regionNumber, _gridX, _gridY, _gridZ, _dataValueList, xIndex, yIndex, zIndex)
            End Sub

            ''' <summary>
            ''' Performs no work: the settings clone is never altered, so there is nothing to
            ''' restore, and the fill is not sorted.
            ''' </summary>
            Public Sub Finish()
                'nothing to do
                If Not _fill Is Nothing Then
                End If
            End Sub
        End Class

        ''' <summary>
        ''' Iso-surface builder for tetrahedra. The indices and deltas given at construction stay
        ''' fixed for the object's lifetime. Each AddTetrahedron call supplies nodesInfo,
        ''' cellNodeIDs and the cellIndex and faceIndex to process.
        ''' </summary>
        Public Class IsoSurfaceFromLegacyAcuMeshData
            Private _fill As ContourFilld = Nothing
            Private _settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings = Nothing
            Private _fillContourValues As Single() = Nothing
            Private _deltaX As Single = 0
            Private _deltaY As Single = 0
            Private _deltaZ As Single = 0
            ''' <summary>
            ''' The -1 defaults are always overwritten, because both constructors end in the one
            ''' that assigns all four indices.
            ''' </summary>
            Private _variableIndex As Integer = -1
            Private _xIndex As Integer = -1
            Private _yIndex As Integer = -1
            Private _zIndex As Integer = -1

            Public Sub New(ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single, ByVal variableIndex As Integer, ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer)
                Me.New(fill, settings, FillContourValuesSingle(settings), deltaX, deltaY, deltaZ, variableIndex, xIndex, yIndex, zIndex)
            End Sub

            Public Sub New(ByVal fill As ContourFilld, ByVal settings As SYMENIA.SYMENIABaseClass.SYMENIAContourSettings, ByVal fillContourValues As Single(), ByVal deltaX As Single, ByVal deltaY As Single, ByVal deltaZ As Single, ByVal variableIndex As Integer, ByVal xIndex As Integer, ByVal yIndex As Integer, ByVal zIndex As Integer)
                'store the arguments
                _fill = fill
                _settings = CType(settings.Clone, SYMENIA.SYMENIABaseClass.SYMENIAContourSettings)
                _fillContourValues = fillContourValues
                _deltaX = deltaX
                _deltaY = deltaY
                _deltaZ = deltaZ
                _variableIndex = variableIndex
                _xIndex = xIndex
                _yIndex = yIndex
                _zIndex = zIndex

                'set up the fill
                If Not _fill Is Nothing Then
                    'set the flags
                    _fill.Is3D = True
                    _fill.Reset()
                End If
            End Sub

            ''' <summary>
            ''' Does nothing without a fill collection. Otherwise every construction-time index and
            ''' delta is forwarded with each call, and cellIndex, faceIndex and useAllFaces pass
            ''' through to CalculateIsoSurface_Tetrahedron unchanged.
            ''' </summary>
            Public Sub AddTetrahedron(ByVal regionNumber As Integer, ByVal nodesInfo As Single(,), ByVal cellNodeIDs As Integer(,), ByVal cellIndex As Integer, ByVal faceIndex As Integer, ByVal useAllFaces As Boolean)
                If _fill Is Nothing Then Return
                ContouringCalculator.CalculateIsoSurface_Tetrahedron(_fill, _settings, _fillContourValues, _deltaX, _deltaY, _deltaZ, regionNumber, nodesInfo, _variableIndex, _xIndex, _yIndex, _zIndex, cellNodeIDs, cellIndex, faceIndex, useAllFaces)
            End Sub

            ''' <summary>
            ''' Performs no work: the settings clone is never altered, so nothing needs restoring.
            ''' </summary>
            Public Sub Finish()
                'nothing to do
                If Not _fill Is Nothing Then
                End If
            End Sub
        End Class

        Partial Private Class ContouringTables
            ''' <summary>
            ''' Shared storage for the case tables. caseTabLine and caseTabFlood are handed out by
            ''' the accessors at the top of Contouring. caseCubeTetrahedra has no accessor in this
            ''' class and, being in a private nested class, is reachable only from code inside
            ''' Contouring.
            ''' </summary>
            Public Shared caseTabLine As Byte(,,)
            Public Shared caseTabFlood As Byte(,,)
            Public Shared caseCubeTetrahedra As Byte(,,,)
        End Class
    End Class
End Namespace
