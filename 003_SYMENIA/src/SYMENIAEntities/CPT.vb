' Represents a piezocone penetrometer sounding as a drawable entity. It holds a plan position, a
' top elevation and a list of depth/value samples, and it stores the value kind (PWP, hydraulic
' head or pressure head) and the unit system with them. RebuildGeometryCache turns the position,
' top elevation and deepest sample into a downward cylinder mesh, a bounding box and a selection
' triangle tree, and it clears all three when the data is incomplete. GetSamplePwp,
' GetSampleHydraulicHead and GetValues all derive values from the same TopElevation and samples.
' ConvertToUnits rescales the samples, position, radius and, unless it is referenced, the top
' elevation in place.
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.CalroTec.Extensions
Imports System.Drawing
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.CalroTec

Namespace SYMENIAEntities

    <Serializable()>
    Public Class CPT
        Inherits FilledEntity
        Implements SVCommon.Geometry.IVec3ValueData
        Implements SVCommon.Extensions.CloneExtensions.IDeepCopy


#Region "Fields"
        ''' <summary>
        ''' Cylinder radius used for the drawn mesh and the bounding box; ConvertToUnits scales it
        ''' along with the other lengths.
        ''' </summary>
        Public Radius As Double = 0.75
        Public RadiusMult As Double = 5
        Public DataGraphicOrientationAngle As Double = 0
        ''' <summary>
        ''' Position and TopElevation start as NaN, which makes RebuildGeometryCache clear the
        ''' geometry until both are set.
        ''' </summary>
        Public Position As New Vec2(Double.NaN, Double.NaN)
        Public TopElevation As Double = Double.NaN
        Public In2d As Boolean = False
        Public InSlice As Boolean = False

        ''' <summary>
        ''' When this is true and TopReferenceKey is 0 or more, TopElevation follows a referenced
        ''' entity: UpdateReferencingMap registers the link and ConvertToUnits leaves TopElevation
        ''' unscaled. A key of -1 means there is no reference.
        ''' </summary>
        Public TopElevationTracksReference As Boolean = True
        Public TopReferenceKey As Int32 = -1

        Public ShowLabel As Boolean = True
        ''' <summary>
        ''' -1 means unset; Validate replaces it with a default key.
        ''' </summary>
        Public LabelFontKey As Int32 = -1

        ''' <summary>
        ''' Depth of the last sample, or 0 when there are no samples. It is the deepest depth only
        ''' when samples are in ascending depth order, as SortSamples leaves them. A value of 0 or
        ''' less suppresses geometry.
        ''' </summary>
        Public ReadOnly Property Length As Double
            Get
                If Samples.Count > 0 Then
                    Return Samples.Last.depth
                Else
                    Return 0
                End If
            End Get
        End Property

        ' Note - pwp should only have a depth such that lower depths are different extents
        <Serializable()>
        Public Structure CptSample
            ''' <summary>
            ''' Depth is measured downward from TopElevation, so a sample sits at elevation
            ''' TopElevation - depth; value is read according to ValueType and ValueUnit.
            ''' </summary>
            <Xml.Serialization.XmlAttribute>
            Public depth As Double
            <Xml.Serialization.XmlAttribute>
            Public value As Double
        End Structure

        ''' <summary>
        ''' Decides how sample values are read: GetSamplePwp and GetSampleHydraulicHead convert
        ''' between these kinds, and ConvertToUnits picks its value factor from it.
        ''' </summary>
        Public Enum CptValueType
            PWP
            HydraulicHead
            PressureHead
        End Enum

        Public Class CsvProxy
            Implements SVCommon.Importers.IEntityFromProxy


            <SVCommon.Importers.CsvImportField("ID", FriendlyName:="ID", Description:="Unique CPT Identifier")>
            Public Id As String
            <SVCommon.Importers.CsvImportField("PosX", FriendlyName:="Position X", Description:="Position X Coordinate")>
            Public X As Double
            <SVCommon.Importers.CsvImportField("PosY", FriendlyName:="Position Y", Description:="Position Y Coordinate")>
            Public Y As Double
            ''' <summary>
            ''' Stays NaN when the column is absent, and Make uses that to set
            ''' TopElevationTracksReference.
            ''' </summary>
            <SVCommon.Importers.CsvImportField("TopZ", Required:=False, FriendlyName:="Ground Elevation", Description:="Elevation at ground level (top of tube). Omit if surface-referenced.")>
            Public TopElevation As Double = Double.NaN

            ''' <summary>
            ''' A new CPT has no samples yet, so Length is 0 here and RebuildGeometryCache takes its
            ''' reset branch. MeshGfx, the bounds and the tree stay empty until samples are added
            ''' and the cache is rebuilt.
            ''' </summary>
            Public Function Make(key As Integer) As EntityBase Implements SVCommon.Importers.IEntityFromProxy.Make
                Dim zOut As New CPT(key) With {.Position = New Vec2(X, Y), .Name = Id, .TopElevationTracksReference = TopElevation.IsNaN(), .TopElevation = TopElevation}
                zOut.Validate()
                zOut.RebuildGeometryCache()
                Return zOut
            End Function
        End Class


        ''' <summary>
        ''' Holds one imported depth/value row with its id; it does not implement IEntityFromProxy,
        ''' so it builds no entity itself.
        ''' </summary>
        Public Class SampleCsvProxy
            <SVCommon.Importers.CsvImportField("ID", FriendlyName:="ID", Description:="Unique Piezometer identifier")>
            Public id As String
            <SVCommon.Importers.CsvImportField("Depth", FriendlyName:="Depth", Description:="Depth of measurement")>
            Public depth As Double
            <SVCommon.Importers.CsvImportField("Value", FriendlyName:="Value", Description:="Measured PWP")>
            Public value As Double
        End Class


        Public ReadOnly Property TopPosition As Vec3
            Get
                Return New Vec3(Position.X, Position.Y, TopElevation)
            End Get
        End Property

        ''' <summary>
        ''' Kept in insertion order, because AddSample appends without sorting; call SortSamples
        ''' before relying on Length.
        ''' </summary>
        Public Samples As New List(Of CptSample)

        Public Sub AddSample(depth As Double, value As Double)
            Samples.Add(New CptSample() With {.depth = depth, .value = value})
        End Sub

        Public ValueType As CptValueType = CptValueType.PWP
        Public ValueUnit As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC

#End Region

#Region "Functions"
        <Xml.Serialization.XmlIgnore>
        Public MeshGfx As GFX.MeshIntermediateCache = Nothing

        ''' <summary>
        ''' Rebuilds the cylinder, the bounding box and the selection tree from Position,
        ''' TopElevation, Radius and Length; call it after changing any of these or the samples.
        ''' </summary>
        Public Overrides Sub RebuildGeometryCache()

            ' Add geometries to mesh and vol objects.
            MyBase.RebuildGeometryCache()
            DisableAllSelection()

            ' Check if we have data. If not, reset cylinder and bounding box.
            If Me.Length > 0 AndAlso Not Double.IsNaN(Me.TopElevation) AndAlso Not Double.IsNaN(Me.Position.X) AndAlso Not Double.IsNaN(Me.Position.Y) Then

                ' Generate cylinder mesh and a set of tris for selection.
                Dim cyl As Mesh = GeometryGenerator.MakeCylinder(Radius, -Me.Length, 9)

                ' Add the end caps.
                GeometryGenerator.AppendDisc(cyl, Radius, -Me.Length, 9)


                ' Transform the geometry so the C2DS models are scaled properly.
                If In2d Then
                    ' Flattens the mesh along Y before its bounds are taken, so the selection box
                    ' below also uses the flattened extent.
                    General.ScaleMesh(cyl, 1, 1.0 / 10000, 1)
                End If

                ' Set the meshes.
                MeshGfx = General.MakeMeshIntermediateCacheAsync(cyl, Nothing)

                ' Set critical bounds information.
                Me.GeometryTransform = Matrix4d.Identity
                ' The mesh is built at the origin and runs down to -Length, and this translation
                ' moves its top to TopPosition. For example, TopElevation 100 and Length 12 give a
                ' cylinder from elevation 100 down to 88.
                Me.GeometryTransform.SetTranslation(New Vector3d(Me.TopPosition))
                If Me.In2d Then
                    ' In 2D the elevation range goes on Y and Z becomes a thin slab of
                    ' ±Radius/1000, which matches the Y/Z swap applied to the selection triangles.
                    Me.internalBoundingBox = New BoundingBox3d(Me.Position.X - Radius, Me.Position.X + Radius, Me.TopElevation - Me.Length, Me.TopElevation, -Radius / 1000, Radius / 1000)
                Else
                    Me.internalBoundingBox = New BoundingBox3d(Me.Position.X - Radius, Me.Position.X + Radius, Me.Position.Y - Radius, Me.Position.Y + Radius, Me.TopElevation - Me.Length, Me.TopElevation)
                End If
                Me.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True

                ' Add triangle soup for the selection to work.
                Dim bounds As ManagedGeometry.AABB3d = cyl.CalcBounds
                Dim tPos As Vec3 = Me.TopPosition
                ' Selection geometry is kept in world coordinates rather than going through
                ' GeometryTransform, so the mesh-local bounds are offset by the top position here
                ' and each vertex is offset in the loop.
                Dim aabb As New BoundingBox3d(bounds.MinX + tPos.X, bounds.MaxX + tPos.X, bounds.MinY + tPos.Y, bounds.MaxY + tPos.Y, bounds.MinZ + tPos.Z, bounds.MaxZ + tPos.Z)
                If Me.In2d Then
                    ' Moves elevation onto Y in 2D, the same remapping the loop applies to each
                    ' vertex.
                    aabb.MinY.SwapWith(aabb.MinZ)
                    aabb.MaxY.SwapWith(aabb.MaxZ)
                End If
                ReallocateGeometryTree(Me.objectTree, aabb)
                ' Inds holds three indices per triangle, hence Step 3; every triangle gets the
                ' same id, so a hit selects the whole CPT.
                For tInd As Integer = 0 To cyl.Inds.Count - 1 Step 3
                    Dim v1 As Vec3 = cyl.Points(cyl.Inds(tInd)) + tPos
                    Dim v2 As Vec3 = cyl.Points(cyl.Inds(tInd + 1)) + tPos
                    Dim v3 As Vec3 = cyl.Points(cyl.Inds(tInd + 2)) + tPos

                    If Me.In2d Then
                        v1 = New Vec3(v1.X, v1.Z, v1.Y)
                        v2 = New Vec3(v2.X, v2.Z, v2.Y)
                        v3 = New Vec3(v3.X, v3.Z, v3.Y)
                    End If

                    Me.objectTree.AddTriangle(UInt64.MinValue, v1, v2, v3)
                Next

            Else
                ' Reset the mesh and bounds information so we aren't trying to draw an invalid cylinder.
                Me.MeshGfx = Nothing
                ' Reached when Length is zero or negative, or when the top elevation or either
                ' position coordinate is NaN.
                Me.internalBoundingBox = Nothing
                Me.objectTree = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Replaces the list with a new one in ascending depth order; OrderBy is stable, so samples
        ''' at equal depths keep their relative order.
        ''' </summary>
        Public Sub SortSamples()
            Samples = Samples.OrderBy(Function(s) s.depth).ToList
        End Sub

        ''' <summary>
        ''' Returns one scatter point per sample, in list order, at (X, Y, TopElevation - depth)
        ''' with the raw sample value; with no samples the array is empty.
        ''' </summary>
        Public Function GetValues() As SVCommon.Geometry.ValueScatter() Implements SVCommon.Geometry.IVec3ValueData.GetValues
            Dim out(Samples.Count - 1) As SVCommon.Geometry.ValueScatter

            For ix = 0 To Samples.Count - 1
                Dim pt As New Vec3(Position.X, Position.Y, TopElevation - Samples(ix).depth)
                out(ix) = New SVCommon.Geometry.ValueScatter() With {
                    .Point = pt,
                    .Value = Samples(ix).value
                    }
            Next

            Return out
        End Function

        ''' <summary>
        ''' Converts a sample to pore water pressure via UnitWeight. Example in metric with
        ''' TopElevation 100: a hydraulic head of 95 at depth 10 gives 95 - 100 + 10 = 5 of pressure
        ''' head, and 5 × 9.81 = 49.05.
        ''' </summary>
        Public Function GetSamplePwp(sample As CptSample) As Double
            Select Case ValueType
                Case CptValueType.HydraulicHead
                    Return (sample.value - TopElevation + sample.depth) * UnitWeight
                Case CptValueType.PWP
                    Return sample.value
                Case CptValueType.PressureHead
                    Return sample.value * UnitWeight
                Case Else
                    Throw New Exception("Unknown CPT value type")
            End Select
        End Function

        ''' <summary>
        ''' Does the inverse of GetSamplePwp: the sample elevation (TopElevation - depth) plus the
        ''' pressure head. With TopElevation 100, depth 10 and a PWP of 49.05 in metric, this gives
        ''' 90 + 49.05 / 9.81 = 95.
        ''' </summary>
        Public Function GetSampleHydraulicHead(sample As CptSample) As Double
            Select Case ValueType
                Case CptValueType.HydraulicHead
                    Return sample.value
                Case CptValueType.PWP
                    Return (TopElevation - sample.depth) + sample.value / UnitWeight
                Case CptValueType.PressureHead
                    Return TopElevation - sample.depth + sample.value
                Case Else
                    Throw New Exception("Unknown CPT value type")
            End Select
        End Function

        ''' <summary>
        ''' Given a new unit type, convert the data samples into the new units, and update the current unit setting of this CPT.
        ''' </summary>
        ''' <param name="newUnits"></param>
        Public Sub ConvertToUnits(newUnits As GeneralDEF.UNIT_TYPE)
            If Me.ValueUnit = newUnits Then
                Return    ' Already done
            End If

            ' Both factors act as multipliers when ValueUnit is not IMPERIAL, and they are
            ' inverted below when it is. For example, going from metric to imperial, depth 2
            ' becomes 2 × 3.28084 = 6.56168.
            Dim PwpUnitFactor? As Double = Nothing    ' Number that converts from value measure to PWP meausre in the new units
            Dim UnitFactor As Double = 3.28084D       ' Number that converts from the smaller units to the larger units (feet->meters), not including PWP values
            If Me.ValueType = CptValueType.PWP Then
                PwpUnitFactor = 20.89
            ElseIf Me.ValueType = CptValueType.HydraulicHead OrElse Me.ValueType = CptValueType.PressureHead Then
                PwpUnitFactor = 3.28084D
            End If

            ' Reached only for a ValueType outside the three cases handled above.
            If PwpUnitFactor Is Nothing Then
                Throw New NotSupportedException($"Water data of type {Me.ValueType} cannot currently be converted to {newUnits}")
            End If

            ' If we are going from imperial to metric we are actually dividing by the unitFactor.
            If Me.ValueUnit = GeneralDEF.UNIT_TYPE.IMPERIAL Then
                If PwpUnitFactor Is Nothing Then
                    PwpUnitFactor = Nothing
                Else
                    PwpUnitFactor = 1 / PwpUnitFactor
                End If
                UnitFactor = 1 / UnitFactor
            End If

            ' Perform the conversions on the samples.
            For ix = 0 To Samples.Count - 1
                ' Each element is replaced because CptSample is a structure. Depth takes the
                ' length factor and value takes the value-type factor.
                Samples(ix) = New CptSample With {.depth = Samples(ix).depth * UnitFactor, .value = Samples(ix).value * PwpUnitFactor.Value}
            Next

            ' Convert the position too.
            Position *= UnitFactor

            ' Also convert the radius (for representation)
            Radius *= UnitFactor

            ' Finally if we keep reference we must convert as it is also absolute.
            If Not (Me.TopElevationTracksReference AndAlso Me.TopReferenceKey >= 0) Then
                TopElevation *= UnitFactor
            End If

            ' Set last so that UnitWeight uses the new units afterwards, and a second call with
            ' the same units returns early.
            Me.ValueUnit = newUnits
        End Sub

        Private ReadOnly Property UnitWeight As Double
            Get
                ' Picks the constant by ValueUnit: 9.81 for METRIC and 62.428 otherwise.
                Return If(Me.ValueUnit = GeneralDEF.UNIT_TYPE.METRIC, 9.81, 62.428)
            End Get
        End Property


        Public Overrides Sub Validate()
            ' -1 marks an unset label font, which is given a default key before the base
            ' validation runs.
            If Me.LabelFontKey = -1 Then
                LabelFontKey = 185
            End If
            MyBase.Validate()
        End Sub

        ''' <summary>
        ''' Files this CPT's key under the entity its top elevation comes from and creates the list
        ''' on first use; calling it twice appends the key twice.
        ''' </summary>
        Public Overrides Sub UpdateReferencingMap(referencingMap As Dictionary(Of Integer, List(Of Integer)))
            If Me.TopReferenceKey >= 0 Then
                If Not referencingMap.ContainsKey(Me.TopReferenceKey) Then
                    referencingMap.Add(Me.TopReferenceKey, New List(Of Integer) From {Me.Key})
                Else
                    referencingMap(Me.TopReferenceKey).Add(Me.Key)
                End If
            End If
            MyBase.UpdateReferencingMap(referencingMap)
        End Sub
#End Region

        Public Sub New()
            ' Default ctor required for XML serialization.
        End Sub

        ''' <summary>
        ''' Sets the drawing defaults only; samples stay empty, and position and top elevation stay
        ''' NaN.
        ''' </summary>
        Public Sub New(key As Integer)
            MyBase.New(key, "Piezocone Penetrometer")

            Me.LineKey = 143
            Me.ShowLines = False
            Me.UsePaletteColor = False

            Me.FillColor = Color.Brown
            Me.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
        End Sub


        ''' <summary>
        ''' Samples goes into a new list, so later adds or removes on either entity do not affect
        ''' the other, and the CptSample structures are copied by value. MeshGfx is taken from the
        ''' source rather than rebuilt.
        ''' </summary>
        Public Overrides Sub MemberCopy(entity As EntityBase)
            MyBase.MemberCopy(entity)

            Dim aSource = DirectCast(entity, CPT)
            Position = aSource.Position
            TopElevation = aSource.TopElevation
            TopElevationTracksReference = aSource.TopElevationTracksReference
            TopReferenceKey = aSource.TopReferenceKey
            Samples = New List(Of CptSample)(aSource.Samples.Count)
            Samples.AddRange(aSource.Samples)
            Radius = aSource.Radius
            RadiusMult = aSource.RadiusMult
            LabelFontKey = aSource.LabelFontKey
            ShowLabel = aSource.ShowLabel
            ValueUnit = aSource.ValueUnit
            ValueType = aSource.ValueType
            DataGraphicOrientationAngle = aSource.DataGraphicOrientationAngle
            In2d = aSource.In2d
            InSlice = aSource.InSlice
            MeshGfx = aSource.MeshGfx
        End Sub

        ''' <summary>
        ''' Builds the copy through the parameterless constructor, so everything it holds comes from
        ''' MemberCopy.
        ''' </summary>
        Public Overrides Function Clone() As EntityBase
            Dim nObj As New CPT
            nObj.MemberCopy(Me)

            Return nObj
        End Function

        Public Function DeepCopy() As Object Implements SVCommon.Extensions.CloneExtensions.IDeepCopy.DeepCopy
            Return Clone()
        End Function

        Public Overrides ReadOnly Property EntityTypeName As String
            Get
                Return TypeName
            End Get
        End Property
        Public Const TypeName As String = "Piezocone Penetrometer"

        Public Overrides ReadOnly Property EntityTypeNamePlural As String
            Get
                Return TypeNamePlural
            End Get
        End Property
        Public Const TypeNamePlural As String = "Piezocone Penetrometers"
    End Class
End Namespace
