' Models a piezometer: a vertical tube at a plan Position whose top sits at TopElevation and
' reaches Length downward, with timed readings in Samples stored as one of several ValueTypes.
' Readings become pore pressure or hydraulic head through the tube geometry and a UnitWeight that
' depends on ValueUnit. ElevationQueryCache turns them into a time-sorted list of water elevations
' that GetLerp interpolates. RebuildGeometryCache builds the mesh, bounding box and selection tree
' that both ray queries read, so it has to run again after position, length, radius or In2d
' change. ConvertToUnits rescales geometry and samples together, and MemberCopy backs Clone but
' leaves the elevation cache empty so it must be rebuilt.
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.GFX
Imports SYMENIA.CalroTec.Importers
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec.Extensions


Namespace SYMENIAEntities

<Serializable>
Public Class Piezometer
    Inherits RemoteInstrument
    Implements Extensions.CloneExtensions.IDeepCopy
    Public Const TypeName As String = "Piezometer"
    Public Const TypeNamePlural As String = "Piezometers"

    <Serializable>
    Public Enum ValueTypes
        ''' <summary>
        ''' Value is an elevation, the same as WaterLevel in every conversion below.
        ''' </summary>
        HydraulicHead
        PressureHead
        ''' <summary>
        ''' Pore water pressure, in the pressure unit implied by ValueUnit.
        ''' </summary>
        PWP
        WaterLevel
        ''' <summary>
        ''' Distance from the tube top down to the water.
        ''' </summary>
        Depth
    End Enum
    <Serializable>
    Public Structure UserSample
        Public time As Double
        Public value As Double
    End Structure
    Public Radius As Double = 1.0
    Public DiskRadiusMult As Double = 10
    ''' <summary>
    ''' NaN until set; RebuildGeometryCache builds no geometry while either coordinate is NaN.
    ''' </summary>
    Public Position As New Vector2d(Double.NaN, Double.NaN)
    Public TopElevation As Double = Double.NaN
    Public TopElevationTracksReference As Boolean = True 'Only valid if TopReferenceKey >= 0
    Public TopReferenceKey As Integer = -1
    Public ShowLabel As Boolean = True
    Public LabelFontKey As Integer = -1
    Public Length As Double = 0.0
    ''' <summary>
    ''' Appended in call order and not kept sorted; GetLastObservationTime and
    ''' GetLastObservationValue take the last entry as the latest, which holds only after
    ''' SortSamples.
    ''' </summary>
    Public Samples As New List(Of UserSample)
    Public ValueType As ValueTypes = ValueTypes.HydraulicHead
    Public ValueUnit As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
    'Cached stuff:
    <Xml.Serialization.XmlIgnoreAttribute> Public ElevationQuery As ElevationQueryCache = Nothing '  Cached query (time->Z)
    Public In2d As Boolean = False
    Public InSlice As Boolean = False   'True if currently on a slice.
    ''' <summary>
    ''' Set and cleared by RebuildGeometryCache together with internalBoundingBox and selectionTree.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute> Public MeshGfx As MeshIntermediateCache = Nothing
    <Xml.Serialization.XmlIgnoreAttribute> Public CurTimeWaterZ As Double?           'Cache of the current Z position of the water for the present time value
    <Xml.Serialization.XmlIgnoreAttribute> Public TimeValuesVisPoints As New List(Of (Double, Double)) 'If displaying present time value, this holds a list of X="{time} Y="{value}" points. 
    ''' <summary>
    ''' Non-Nothing only while the geometry is valid; both QueryRayTraceCache overloads report no
    ''' hit when it is Nothing.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute> Public selectionTree As CytaDex.GeometryTree = Nothing

    'Non-serialized but needed for UI table editing
    Public ReadOnly Property TopPosition As Vector3d
        Get
            ' Combines the plan position with the top elevation; the mesh is placed and the
            ' selection triangles are offset by this point.
            Return New Vector3d(Position.X, Position.Y, TopElevation)
        End Get
    End Property

    ''' <summary>
    ''' Leaves FillColor and Key at their defaults; Clone uses this constructor and then copies
    ''' members in.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(key As Integer)
        Me.Key = key
        Me.FillColor = Color.Blue
    End Sub

    ''' <summary>
    ''' Samples stay in insertion order; call SortSamples before relying on time order.
    ''' </summary>
    Public Sub AddSample(time As Double, value As Double)
        Samples.Add(New UserSample() With {.time = time, .value = value})
    End Sub

    Public Overrides Sub RebuildGeometryCache()
        MyBase.RebuildGeometryCache()        'This will also clear graphics
        ' Selection is switched off first and turned back on only if valid geometry gets built
        ' below.
        DisableAllSelection()

        ' Geometry is built only for a positive Length with finite top and plan coordinates;
        ' otherwise every cache is cleared in the Else branch.
        If Length > 0 AndAlso Position IsNot Nothing AndAlso Not Double.IsNaN(TopElevation) AndAlso Not Double.IsNaN(Position.X) AndAlso Not Double.IsNaN(Position.Y) Then
            ' Nine-segment cylinder running from the local origin down to -Length, so after
            ' translation it hangs from the tube top.
            Dim geom As Mesh = GeometryGenerator.MakeCylinder(Radius, -Length, 9)
            ' Adds a disc one and a half radii wide at the bottom end of the tube.
            GeometryGenerator.AppendDisc(geom, Radius * 1.5, -Length, 9)
            If In2d Then
                ' In 2D the mesh is squashed almost flat along Y, leaving a thin profile in the
                ' X/Z plane.
                General.ScaleMesh(geom, 1, 0.0001, 1)
            End If

            MeshGfx = General.MakeMeshIntermediateCacheAsync(geom, Nothing)
            ' A fresh identity matrix translated to TopPosition moves the local mesh, whose origin
            ' is the top, into world space.
            GeometryTransform = Matrix4d.Identity()
            GeometryTransform.SetTranslation(TopPosition)

            If In2d Then
                ' In 2D the Y range carries elevation and Z gets a thin band of Radius/1000,
                ' matching the axis swap the selection tree uses below.
                internalBoundingBox = New BoundingBox3d(Position.X - Radius, Position.X + Radius,
                                          TopElevation - Length, TopElevation,
                                          -Radius / 1000.0, Radius / 1000.0)
            Else
                internalBoundingBox = New BoundingBox3d(Position.X - Radius, Position.X + Radius,
                                          Position.Y - Radius, Position.Y + Radius,
                                          TopElevation - Length, TopElevation)
            End If

            Me.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True

            ' The mesh bounds are in local space and get offset by TopPosition to give the world
            ' box the tree is allocated for.
            Dim meshBb As ManagedGeometry.AABB3d = geom.CalcBounds()                                 'Recursively insert triangles and build an AABB tree
                Dim t As Vec3 = TopPosition.ToVec3()
                Dim worldBb As BoundingBox3d = New BoundingBox3d(meshBb.MinX + t.X, meshBb.MaxX + t.X, meshBb.MinY + t.Y, meshBb.MaxY + t.Y, meshBb.MinZ + t.Z, meshBb.MaxZ + t.Z)
                If Me.In2d Then
                    ' The 2D selection space stores elevation in Y, so the world box's Y and Z
                    ' limits trade places to cover the swapped triangles.
                    worldBb.MinY.SwapWith(worldBb.MinZ)
                    worldBb.MaxY.SwapWith(worldBb.MaxZ)
                End If
                EntityBase.ReallocateGeometryTree(Me.selectionTree, worldBb)        'Reallocate the geom cache

                ' Inds holds one index triple per triangle, hence Step 3; each vertex is offset
                ' into world space before insertion.
                For backI As Integer = 0 To geom.Inds.Count() - 1 Step 3
                    Dim a As Vec3 = geom.Points(geom.Inds(backI)) + t
                    Dim b As Vec3 = geom.Points(geom.Inds(backI + 1)) + t
                    Dim c As Vec3 = geom.Points(geom.Inds(backI + 2)) + t
                    If Me.In2d Then
                        ' Same Y/Z swap as the bounding box, so picking in 2D tests against
                        ' elevation on the Y axis.
                        a = New Vec3(a.X, a.Z, a.Y)
                        b = New Vec3(b.X, b.Z, b.Y)
                        c = New Vec3(c.X, c.Z, c.Y)
                    End If
                    Me.selectionTree.AddTriangle(0, a, b, c)
                Next
            ' End Using (AABB3d is a managed box, not IDisposable)
        Else
            MeshGfx = Nothing
            internalBoundingBox = Nothing
            selectionTree = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Needs numTimes of at least 2 as the span is split into numTimes-1 equal steps. Example: a
    ''' ten-day range with numTimes 3 gives start, start+5 days and end, returned as OLE Automation
    ''' dates.
    ''' </summary>
    Public Function GetAbsoluteTimesInRange(startDate As Date, endDate As Date, numTimes As Integer) As List(Of Double)
        Dim res As New List(Of Double)
        ' Integer tick division can drop a remainder, so the last value may land a few ticks
        ' before endDate.
        Dim diff As Long = (endDate - startDate).Ticks \ (numTimes - 1)
        For i As Integer = 0 To numTimes - 1
            Dim diff2 As New TimeSpan(i * diff)
            res.Add((startDate + diff2).ToOADate)
        Next
        Return res
    End Function

    ''' <summary>
    ''' Same even split as GetAbsoluteTimesInRange but on plain numbers, so the last value equals
    ''' endDate up to rounding; numTimes must be at least 2.
    ''' </summary>
    Public Function GetRelativeTimesInRange(startDate As Double, endDate As Double, numTimes As Integer) As List(Of Double)
        Dim res As New List(Of Double)
        Dim diff As Double = (endDate - startDate) / (numTimes - 1)
        For i As Integer = 0 To numTimes - 1
            res.Add(startDate + i * diff)
        Next
        Return res
    End Function


    Public Function BuildElevationQuery() As ElevationQueryCache
        ' Snapshots the present samples, geometry and time settings; later edits need another call
        ' before queries reflect them.
        ElevationQuery = New ElevationQueryCache(Samples, ValueType, TopElevation, Length, ReferenceDate, TimeSystem, TimeUnit, UnitWeight)
        Return ElevationQuery
    End Function

    ''' <summary> Calculates pore water pressure based on any type of value </summary>
    Public Function GetSamplePwp(sample As UserSample) As Double
        Select Case ValueType
            ' Example with Length 10 and a reading of 4 in metric units: (10-4)*9.81 = 58.86.
            Case ValueTypes.Depth : Return (Length - sample.value) * UnitWeight
            ' Water elevation minus the tube bottom (TopElevation-Length) gives the pressure head.
            ' Example: top 100, length 10, head 95 gives (95-100+10)*9.81 = 49.05.
            Case ValueTypes.HydraulicHead : Return (sample.value - TopElevation + Length) * UnitWeight
            Case ValueTypes.PressureHead : Return sample.value * UnitWeight
            Case ValueTypes.PWP : Return sample.value
            Case ValueTypes.WaterLevel : Return (sample.value - TopElevation + Length) * UnitWeight
            Case Else : Throw New Exception("Unknown piezometer value type")
        End Select
    End Function

    ''' <summary> Calculates hydraulic head for any type of piezometer value </summary>
    Public Function GetSampleHydraulicHead(sample As UserSample) As Double
        Select Case ValueType
            Case ValueTypes.HydraulicHead : Return sample.value
            ' The tube bottom elevation plus pressure head. Example: top 100, length 10, reading 5
            ' gives 95.
            Case ValueTypes.PressureHead : Return TopElevation - Length + sample.value
            Case ValueTypes.Depth : Return TopElevation - sample.value
            ' Pressure divided by UnitWeight gives pressure head, which is then added to the tube
            ' bottom elevation.
            Case ValueTypes.PWP : Return TopElevation - Length + sample.value / UnitWeight
            Case ValueTypes.WaterLevel : Return sample.value
            Case Else : Throw New Exception("Unknown piezometer value type")
        End Select
    End Function

    ''' <summary> Converts from a hydraulic head value to PWP </summary>
    Public Function GetPwpForHydraulicHead(head As Double) As Double
        ' Inverse of the PWP branch of GetSampleHydraulicHead for a given head value.
        Return (head - TopElevation + Length) * UnitWeight
    End Function

    ''' <summary>
    ''' Rescales the samples and the geometry together and then flips ValueUnit, so calling it again
    ''' with the same units does nothing.
    ''' </summary>
    Public Sub ConvertToUnits(newUnits As GeneralDEF.UNIT_TYPE)
        If ValueUnit <> newUnits Then
            Dim valueUnitPart As Double? = Nothing
            ' Multiplier for metric to imperial; it is inverted below when converting the other
            ' way.
            Dim distanceUnitPart As Double = 3.28084 'used for converting position, topElevation, and length directly

            ' PWP readings take their own multiplier; every other value type is a length and uses
            ' the distance multiplier.
            If ValueType = ValueTypes.PWP Then
                valueUnitPart = 20.89
            ElseIf ValueType = ValueTypes.Depth OrElse ValueType = ValueTypes.HydraulicHead OrElse ValueType = ValueTypes.PressureHead OrElse ValueType = ValueTypes.WaterLevel Then
                valueUnitPart = 3.28084
            End If

            If Not valueUnitPart.HasValue Then
                Throw New NotSupportedException($"Water data of type {ValueType} cannot currently be converted to {newUnits}")
            Else
                ' When converting from imperial both multipliers are inverted so a round trip
                ' restores the values, up to rounding.
                If ValueUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then : valueUnitPart = 1 / valueUnitPart : distanceUnitPart = 1 / distanceUnitPart : End If

                For i As Integer = 0 To Samples.Count - 1
                    ' Built as new structures because changing a field on a structure read out of
                    ' a List would only change a copy.
                    Samples(i) = New UserSample() With {.time = Samples(i).time, .value = Samples(i).value * valueUnitPart.Value}
                Next

                Position *= distanceUnitPart
                Radius *= distanceUnitPart
                Length *= distanceUnitPart
                ' A top elevation that follows a referenced entity is left alone here; only a
                ' free-standing one is scaled.
                If Not (TopElevationTracksReference AndAlso TopReferenceKey >= 0) Then TopElevation *= distanceUnitPart

                ' UnitWeight is read from ValueUnit, so after this line pressure conversions use
                ' the new unit's value.
                ValueUnit = newUnits
            End If
        End If
    End Sub

    ''' <summary>
    ''' With likelyAlreadySorted the list is first scanned and sorted only if some pair is out of
    ''' order; otherwise it is always sorted.
    ''' </summary>
    Public Sub SortSamples(Optional likelyAlreadySorted As Boolean = False)
        If Samples.Count >= 2 Then
            Dim isSorted As Boolean = False
            If likelyAlreadySorted Then
                For backI As Integer = 1 To Samples.Count - 1
                    If Samples(backI - 1).time > Samples(backI).time Then
                        ' Despite its name, isSorted ends up True when a sort is still needed.
                        isSorted = True
                        Exit For
                    End If
                Next
            Else : isSorted = True : End If

            ' List.Sort is not stable, so samples sharing a time may come out in any order.
            If isSorted Then Samples.Sort(Function(a As UserSample, b As UserSample) a.time.CompareTo(b.time))
        End If
    End Sub

#Region "Misc Entity Query"

    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, direction As Vec3, frustum As Mat4) As (Double, Integer, EntityBase)
        ' The hit distance comes from the selection tree, with primitive index 0 since the whole
        ' object is one selectable part; -1 means nothing can be picked.
        If config.selectionMode = GeneralDEF.SelectionMode.EntireObject AndAlso Me.selectionTree IsNot Nothing Then Return (Me.selectionTree.TraceRay(origin, direction).t, 0, Me)
        Return (-1, Nothing, Me)
    End Function

    Public Overrides Function QueryRayTraceCache(config As RayTraceQueryConfig, origin As Vec3, frustum As Mat4, onlyVisible As Boolean) As List(Of (Integer, Vec3, EntityBase))
        If config.selectionMode = GeneralDEF.SelectionMode.EntireObject AndAlso Me.selectionTree IsNot Nothing Then
            Dim res As CytaDex.GeometryTree.ManagedResult = Me.selectionTree.TraceFrustumSingle(origin, frustum)
            ' Only a non-negative t counts as a hit; a miss yields an empty list.
            If res.t >= 0 Then Return New List(Of (Integer, Vec3, EntityBase))({(0, res.hit, Me)})
        End If
        Return New List(Of (Integer, Vec3, EntityBase))()
    End Function
#End Region
#Region "Helper Functions"
    Private ReadOnly Property UnitWeight As Double
        Get
            ' Metric 9.81 versus imperial 62.428, chosen by ValueUnit and used by every
            ' pressure/head conversion.
            Return If(ValueUnit = GeneralDEF.UNIT_TYPE.METRIC, 9.81, 62.428)
        End Get
    End Property

#End Region
#Region "Remote Instruments Interface"

    Public Overrides Function GetLastObservationTime() As Double
        ' Takes the last list entry, which is the latest only when Samples is sorted; an empty
        ' list gives NaN.
        If Samples?.Count > 0 Then Return Samples.Last.time Else Return Double.NaN
    End Function

    Public Overrides Function GetLastObservationValue() As String
        If Samples?.Count > 0 Then
            Dim su As UserSample = Samples.Last
            ' Formatted with three decimals, in whatever unit and value type the samples use; an
            ' empty list yields an empty string.
            Return su.value.ToString("F3")
        Else : Return ""
        End If
    End Function

    Public Overrides Function GetExistingTimes() As HashSet(Of Double)
        ' Building a HashSet merges samples that share the same time.
        Return New HashSet(Of Double)(Samples.Select(Function(s) s.time))
    End Function

#End Region
#Region "Misc Extra"
    Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
        ' Records this entity under the key it takes its top elevation from, so the map goes from
        ' referenced key to the keys that depend on it.
        If Me.TopReferenceKey >= 0 Then
            If Not referencingMap.ContainsKey(Me.TopReferenceKey) Then
                referencingMap.Add(Me.TopReferenceKey, New List(Of Integer)({Me.Key}))
            Else
                referencingMap(Me.TopReferenceKey).Add(Me.Key)
            End If
        End If
        MyBase.UpdateReferencingMap(referencingMap)
    End Sub
#End Region
    'Implementation of Ientity.  The entity name and short name are not defined as properties in order to ensure the values are constant
    Public Overrides ReadOnly Property EntityTypeName As String
        Get
            Return TypeName
        End Get
    End Property
    Public Overrides ReadOnly Property EntityTypeNamePlural As String
        Get
            Return TypeNamePlural
        End Get
    End Property
    Public Function DeepCopy() As Object Implements Extensions.CloneExtensions.IDeepCopy.DeepCopy
        ' The deep copy is the same as Clone, which copies members through MemberCopy.
        Return Me.Clone()
    End Function
    Public Overrides Function Clone() As EntityBase
        Dim A As New Piezometer()
        A.MemberCopy(Me)
        Return A
    End Function

    Public Overrides Sub MemberCopy(entity As EntityBase)
        MyBase.MemberCopy(entity)
        'MemberCopy is primarily for cloning and not saving, so there's no need to generate a new key

        Dim A As Piezometer = DirectCast(entity, Piezometer)
        ' A new Vector2d keeps the copy from sharing the source's position object, so scaling one
        ' does not move the other.
        Me.Position = New Vector2d(A.Position)
        Me.TopElevation = A.TopElevation
        Me.TopElevationTracksReference = A.TopElevationTracksReference
        Me.TopReferenceKey = A.TopReferenceKey
        Me.Length = A.Length
        Me.ValueType = A.ValueType

        ' A new list holding copies of the sample structures, so editing either entity's samples
        ' leaves the other's untouched.
        Me.Samples = New List(Of UserSample)(A.Samples.Count)
        Me.Samples.AddRange(A.Samples)

        Me.Radius = A.Radius
        Me.DiskRadiusMult = A.DiskRadiusMult
        Me.LabelFontKey = A.LabelFontKey
        Me.ShowLabel = A.ShowLabel
        Me.ValueUnit = A.ValueUnit
        Me.In2d = A.In2d
        Me.InSlice = A.InSlice
        ' The mesh cache is assigned, not rebuilt, so it refers to the same object as the source.
        Me.MeshGfx = A.MeshGfx
        ' Cleared so the copy builds its own elevation cache through BuildElevationQuery.
        Me.ElevationQuery = Nothing
    End Sub

    Public Overrides Sub Validate()
        'Added 2020_05_20, 2020.1.7, V8511
        If Me.LabelFontKey = -1 Then Me.LabelFontKey = 185
        ' The label font default is set before the base validation runs.
        MyBase.Validate()
    End Sub

#Region "Importing/Exporting"
    ''' <summary>
    ''' One row per piezometer for CSV import; each field's attribute gives the column key and
    ''' description.
    ''' </summary>
    Public Class CsvProxy
        <CsvImportField("ID", FriendlyName:="ID", Description:="Unique Piezometer identifier")>
        Public Id As String
        <CsvImportField("PosX", FriendlyName:="Position X", Description:="Position X Coordinate")>
        Public X As Double
        <CsvImportField("PosY", FriendlyName:="Position Y", Description:="Position Y Coordinate")>
        Public Y As Double
        <CsvImportField("Depth", FriendlyName:="Measurement Depth", Description:="Depth of measurements below ground, or tube length")>
        Public Depth As Double
        ''' <summary>
        ''' Optional column; when it is absent TopElevation stays NaN and RebuildGeometryCache skips
        ''' geometry until a top is supplied.
        ''' </summary>
        <CsvImportField("TopZ", FriendlyName:="Ground Elevation", Description:="Elevation at ground level (top of tube). Omit if surface-referenced.", Required:=False)>
        Public TopElevation As Double = Double.NaN
    End Class
    ''' <summary>
    ''' One row per reading, linked to a piezometer row by the shared ID column.
    ''' </summary>
    Public Class ValueCsvProxy
        <CsvImportField("ID", FriendlyName:="ID", Description:="Unique Piezometer identifier")>
        Public id As String
        <CsvImportField("Time", FriendlyName:="Date/Time", Description:="Date/Time offset relative to reference date (if any)", AllowDateTime:=True)>
        Public time As Double
        <CsvImportField("Value", FriendlyName:="Value", Description:="Measured value of the previously-specified type")>
        Public value As Double
    End Class
#End Region
    ''' <summary>
    ''' Time-sorted water elevations built from a sample list, for fast lookup through GetLerp.
    ''' </summary>
    Public Class ElevationQueryCache
        Private Structure SampleElevation
            Public time As Double
            Public z As Double
        End Structure
        Private sortedData As New List(Of SampleElevation)
        ''' <summary>
        ''' Each sample is turned into an elevation with the same formulas as
        ''' GetSampleHydraulicHead, then into a time, and the result is sorted.
        ''' </summary>
        Public Sub New(data As List(Of UserSample), valueType As ValueTypes, topElevation As Double, length As Double, referenceDate As Date, timeSys As RemoteInstrument.TimeSystems, timeUnit As GeneralDEF.TimeUnits, unitWeight As Double)
            'Note, this enum doesn't currently support POROUS_PRESSURE
            For Each s In data
                ' Samples with a NaN time or value are skipped, so the cache can hold fewer
                ' entries than the input.
                If Not (Double.IsNaN(s.time) OrElse Double.IsNaN(s.value)) Then
                    Dim valueElev As Double
                    Select Case valueType
                        Case ValueTypes.HydraulicHead : valueElev = s.value
                        Case ValueTypes.PressureHead : valueElev = topElevation - length + s.value
                        Case ValueTypes.Depth : valueElev = topElevation - s.value
                        Case ValueTypes.PWP : valueElev = topElevation - length + s.value / unitWeight
                        Case ValueTypes.WaterLevel : valueElev = s.value
                        Case Else : Throw New Exception("Unknown piezometer value type")
                    End Select
                    Dim time As Double
                    ' In Hybrid time the stored offset is turned into a calendar date from the
                    ' reference date and stored as an OLE Automation date, so GetLerp needs times
                    ' in that same form.
                    If timeSys = RemoteInstrument.TimeSystems.Hybrid Then
                        Dim datetime As Date = GeneralDEF.UNITS.GetDate(s.time, timeUnit, referenceDate)
                        time = datetime.ToOADate
                    Else : time = s.time : End If

                    sortedData.Add(New SampleElevation() With {.time = time, .z = valueElev})
                End If
            Next
            ' The binary search in GetLerp depends on this ascending order.
            sortedData.Sort(Function(a As SampleElevation, b As SampleElevation) a.time.CompareTo(b.time))
        End Sub
        ''' <summary>
        ''' InBand is True when the time falls within the sampled range; InterpDistance is the gap
        ''' to the nearest sample used.
        ''' </summary>
        Public Structure LerpResult
            Public Z As Double
            Public InterpDistance As Double
            Public InBand As Boolean
        End Structure
        ''' <summary>
        ''' Times more than exactTolerance outside the range clamp to the first or last elevation
        ''' with InBand False; an empty cache returns NaN.
        ''' </summary>
        Public Function GetLerp(time As Double, Optional exactTolerance As Double = 0.0001) As LerpResult
            If sortedData.Count = 0 Then
                Return New LerpResult() With {.Z = Double.NaN, .InterpDistance = Double.NaN, .InBand = False}
            ElseIf time + exactTolerance < sortedData.First.time Then
                Return New LerpResult() With {.Z = sortedData.First.z, .InterpDistance = Math.Abs(time - sortedData.First.time), .InBand = False}
            ElseIf time - exactTolerance > sortedData.Last.time Then
                Return New LerpResult() With {.Z = sortedData.Last.z, .InterpDistance = Math.Abs(time - sortedData.Last.time), .InBand = False}
            ElseIf sortedData.Count = 1 AndAlso sortedData(0).time.IsWithinTolerance(time, exactTolerance) Then
                Return New LerpResult() With {.Z = sortedData.First.z, .InterpDistance = Math.Abs(time - sortedData.First.time), .InBand = True}
            Else
                '1) Use binary search to find the 2 points that straddle time or have a timevalue within a tolerance of time
                '2) Lerp between the values if elapsed time between values < tolerance path 1., else nearest neighbor
                Dim searchLowIndex As Integer = 0
                ' The upper bound stops one short of the end so that mid+1 below is always a valid
                ' index.
                Dim searchHighIndex As Integer = sortedData.Count - 2
                While searchLowIndex <= searchHighIndex
                    Dim mid As Integer = (searchLowIndex + searchHighIndex) \ 2
                    Dim sE1 As SampleElevation = sortedData(mid)
                    ' A sample within tolerance of the time returns its elevation directly with
                    ' zero distance.
                    If sE1.time.IsWithinTolerance(time, exactTolerance) Then
                        Return New LerpResult() With {.Z = sE1.z, .InterpDistance = 0, .InBand = True}
                    Else
                        Dim sE2 As SampleElevation = sortedData(mid + 1)
                        If sE2.time.IsWithinTolerance(time, exactTolerance) Then
                            Return New LerpResult() With {.Z = sE2.z, .InterpDistance = 0, .InBand = True}
                        ElseIf sE2.time < time Then
                            searchLowIndex = mid + 1
                        ElseIf sE1.time > time Then
                            searchHighIndex = mid - 1
                        Else
                            'Both sE1 and sE2 straddle time and are far enough apart that lerping makes sense
                            Dim factor As Double = (time - sE1.time) / (sE2.time - sE1.time)
                            ' Linear blend across the straddling pair. Example: samples (0, 10)
                            ' and (10, 20) at time 4 give factor 0.4, Z 14 and InterpDistance
                            ' min(6, 4) = 4.
                            Return New LerpResult() With {.Z = sE1.z + factor * (sE2.z - sE1.z), .InterpDistance = Math.Min(Math.Abs(time - sE2.time), Math.Abs(time - sE1.time)), .InBand = True}
                        End If
                    End If
                End While
                ' Reached only if the search ends without finding a straddling pair or a sample
                ' within tolerance.
                Throw New Exception("Logical bug in Piezometer elevation sampling")
            End If
        End Function
    End Class

End Class

End Namespace
