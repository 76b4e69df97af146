' Two helpers for the back end. WeakSurface wraps a triangle mesh and answers elevation queries at
' an (x, y) point through an ElevationCache. The cache is not serialized, so RebuildGeometryCache
' must run after construction or deserialization and before GetInterpolatedElevation.
' TwoWayContourSettings keeps contour ranges for a list of two-way sensitivity results, one slot
' per result: a maximum and minimum FoS, a level count and a digit count. The fIndex property
' picks which slot the accessors and the NumContourLevels setter read and write. The XML
' properties flatten these arrays so they survive serialization.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SVSFEModels.EvneRa

Namespace EvneRa.BackEnd
    ''' <summary>
    ''' Only Mesh and BoundingBox are serialized; ElevationCache is rebuilt from Mesh on demand.
    ''' </summary>
    <Serializable()> Public Class WeakSurface
        Public Mesh As Geometry.Mesh
        Public BoundingBox As ManagedGeometry.AABB3d

        <Xml.Serialization.XmlIgnore> Public ElevationCache As CytaDex.ElevationCache

        Public Sub New()

        End Sub

        Public Sub New(ByVal mesh As Geometry.Mesh)
            Me.Mesh = mesh
        End Sub

        ''' <summary>
        ''' Recomputes the bounds and rebuilds the cache from scratch, so call it again after any
        ''' change to Mesh.Points or Mesh.Inds.
        ''' </summary>
        Public Sub RebuildGeometryCache()
            BoundingBox = Mesh.CalcBounds()
            ' The cache covers only the XY extent of the bounds, so its grid matches the mesh
            ' footprint.
            ElevationCache = New CytaDex.ElevationCache(BoundingBox.MinX, BoundingBox.MaxX, BoundingBox.MinY, BoundingBox.MaxY)

            ' Indices are read in triples. With 9 indices, i takes 0, 3 and 6, giving triangle ids
            ' 0, 1 and 2 from i \ 3. Trailing indices that do not form a full triple are skipped,
            ' and an empty index list adds nothing.
            For i As Integer = 0 To Mesh.Inds.Count - 3 Step 3
                Dim i_0 As Integer = Mesh.Inds(i + 0)
                Dim i_1 As Integer = Mesh.Inds(i + 1)
                Dim i_2 As Integer = Mesh.Inds(i + 2)
                ElevationCache.AddTriangle(Mesh.Points(i_0),
                                             Mesh.Points(i_1),
                                             Mesh.Points(i_2), i \ 3)
            Next

        End Sub

        ''' <summary>
        ''' Needs RebuildGeometryCache to have run first, because ElevationCache is Nothing until
        ''' then.
        ''' </summary>
        Public Function GetInterpolatedElevation(ByVal x As Double, ByVal y As Double) As Double
            Return ElevationCache.GetElevationAtPoint(x, y, 0.001, 0.0, 0)
        End Function


    End Class


    <Serializable()> Public Class TwoWayContourSettings
        Inherits SYMENIABaseClass.SYMENIAContourSettings

        Private levelMaxMin(,) As Double
        Private levelNumLevels() As Integer
        Private levelDigits() As Integer
        ''' <summary>
        ''' Selects the active row in the per-result arrays. Every accessor below reads through it
        ''' without a range check.
        ''' </summary>
        Private _fIndex As Integer = 0

        Public Sub New()
            ShowContourLabel = True
        End Sub


        ''' <summary>
        ''' Each entry of SensitivityResultsTwoWayList gets its own row. The arrays are sized with
        ''' Count as the upper bound.
        ''' </summary>
        Public Sub Initialize(ByVal SensitivityResultsTwoWayList As ArrayList, ByVal contourTemplate As SYMENIA.View.ContourTemplate)
            Me.GetColorMap().ReverseColorMap = contourTemplate.ReverseColorMap
            ReDim levelMaxMin(SensitivityResultsTwoWayList.Count, 1)
            ReDim levelNumLevels(SensitivityResultsTwoWayList.Count)
            ReDim levelDigits(SensitivityResultsTwoWayList.Count)
            Dim Rid, Cid, lid, i As Integer
            Dim aFS_2 As SVSFEModels.EvneRa.Common.Slope_DEF.Sensitivity_TwoWay_Results

            'Find Max Min for whole range of depth for each level
            For lid = 0 To SensitivityResultsTwoWayList.Count - 1
                ' Column 0 holds the maximum and column 1 the minimum. Seeding them with the
                ' opposite extremes lets the first FoS value replace both.
                levelMaxMin(lid, 0) = Double.MinValue
                levelMaxMin(lid, 1) = Double.MaxValue
                levelNumLevels(lid) = 10
                levelDigits(lid) = -1
            Next
            For lid = 0 To SensitivityResultsTwoWayList.Count - 1
                aFS_2 = CType(SensitivityResultsTwoWayList(lid), SVSFEModels.EvneRa.Common.Slope_DEF.Sensitivity_TwoWay_Results)
                ' The FoS grid is scanned over the upper bounds of Param1 (rows) and Param2
                ' (columns).
                Rid = UBound(aFS_2.Param1)
                Cid = UBound(aFS_2.Param2)
                For i = 0 To Rid
                    For j As Integer = 0 To Cid
                        If aFS_2.FoS(i, j) > levelMaxMin(lid, 0) Then levelMaxMin(lid, 0) = aFS_2.FoS(i, j)
                        If aFS_2.FoS(i, j) < levelMaxMin(lid, 1) Then levelMaxMin(lid, 1) = aFS_2.FoS(i, j)
                    Next
                Next
                ' The same slots are passed as both the input range and count and as the output
                ' arguments, so this row's stored values become whatever MakeNiceContourSettings
                ' leaves in them.
                MakeNiceContourSettings(levelMaxMin(lid, 1), levelMaxMin(lid, 0), levelNumLevels(lid), levelMaxMin(lid, 1), levelMaxMin(lid, 0), levelNumLevels(lid), levelDigits(lid))
            Next
            ShowOnlyMiddleContourLabel()
        End Sub

        Public Overrides Function Clone() As Object
            Dim coyCSettings As New TwoWayContourSettings
            coyCSettings.MemberCopy(Me)
            Return coyCSettings
        End Function
        ''' <summary>
        ''' Copies into a new array for each field instead of sharing references, so changing a
        ''' clone's levels never touches the source. A source array that is Nothing leaves Nothing
        ''' here, and copying an object onto itself does nothing.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If Not Object.ReferenceEquals(Me, obj) Then
                MyBase.MemberCopy(obj)
                Dim aTwoWayContourSettings As TwoWayContourSettings = CType(obj, TwoWayContourSettings)
                levelMaxMin = Nothing
                If Not aTwoWayContourSettings.levelMaxMin Is Nothing Then
                    ReDim levelMaxMin(aTwoWayContourSettings.levelMaxMin.GetLength(0) - 1, aTwoWayContourSettings.levelMaxMin.GetLength(1) - 1)
                    For i As Integer = 0 To aTwoWayContourSettings.levelMaxMin.GetLength(0) - 1
                        For j As Integer = 0 To aTwoWayContourSettings.levelMaxMin.GetLength(1) - 1
                            levelMaxMin(i, j) = aTwoWayContourSettings.levelMaxMin(i, j)
                        Next
                    Next
                End If
                levelNumLevels = Nothing
                If Not aTwoWayContourSettings.levelNumLevels Is Nothing Then
                    ReDim levelNumLevels(aTwoWayContourSettings.levelNumLevels.Length - 1)
                    For i As Integer = 0 To aTwoWayContourSettings.levelNumLevels.Length - 1
                        levelNumLevels(i) = aTwoWayContourSettings.levelNumLevels(i)
                    Next
                End If
                levelDigits = Nothing
                If Not aTwoWayContourSettings.levelDigits Is Nothing Then
                    ReDim levelDigits(aTwoWayContourSettings.levelDigits.Length - 1)
                    For i As Integer = 0 To aTwoWayContourSettings.levelDigits.Length - 1
                        levelDigits(i) = aTwoWayContourSettings.levelDigits(i)
                    Next
                End If
                _fIndex = aTwoWayContourSettings._fIndex
            End If
        End Sub

        Public Function MaxValue() As Double
            Return levelMaxMin(_fIndex, 0)
        End Function
        Public Function MinValue() As Double
            Return levelMaxMin(_fIndex, 1)
        End Function
        <Xml.Serialization.XmlIgnore()> Public Property NumContourLevels() As Integer
            Get
                Return levelNumLevels(_fIndex)
            End Get
            Set(value As Integer)
                ' Changing the count rebuilds the levels for the active row only and pushes them
                ' to the colour map. Setting the backing array alone would not update the display.
                levelNumLevels(_fIndex) = value
                Dim levels(1) As Double
                MakeNiceContourSettings(levelMaxMin(_fIndex, 1), levelMaxMin(_fIndex, 0), levelNumLevels(_fIndex), levels, levelDigits(_fIndex))
                SetColorMapContourLevels(levels)
            End Set
        End Property
        Public Function Digits() As Integer
            Return levelDigits(_fIndex)
        End Function

        ''' <summary>
        ''' For every contour level, only label column 1 stays enabled. Columns 0 and 2 are switched
        ''' off.
        ''' </summary>
        Public Sub ShowOnlyMiddleContourLabel()
            For i As Integer = 0 To Me.ContourLevels.Count - 1 'Max, Min and Zero level
                Me(i, 0) = False
                Me(i, 1) = True
                Me(i, 2) = False
            Next
        End Sub

        <Xml.Serialization.XmlIgnore()> Public Property fIndex() As Integer
            Get
                Return _fIndex
            End Get
            Set(value As Integer)
                _fIndex = value
            End Set
        End Property

#Region "External Access Routine"

        ''' <summary>
        ''' Flattens levelMaxMin row by row and adds two trailing entries: the last holds the row
        ''' upper bound and the one before it the column upper bound. For example, with bounds (3,
        ''' 1) there are 8 data values at indices 0 to 7, AID is 10, the array has 11 slots, index 8
        ''' stays 0, index 9 is 1 and index 10 is 3.
        ''' </summary>
        <Xml.Serialization.XmlArrayItem("Level_MaxMin")> <Xml.Serialization.XmlArray("Level_MaxMin_List")> _
        Public Property XMLLevelMaxMin() As Double()
            Get
                If Not levelMaxMin Is Nothing Then
                    Dim Rid, Cid, AID, i, j As Integer
                    Rid = UBound(levelMaxMin, 1)
                    Cid = UBound(levelMaxMin, 2)
                    AID = (Rid + 1) * (Cid + 1) + 2
                    Dim Array(AID) As Double
                    For i = 0 To Rid
                        For j = 0 To Cid
                            Array(i * (Cid + 1) + j) = levelMaxMin(i, j)
                        Next
                    Next
                    Array(UBound(Array, 1)) = UBound(levelMaxMin, 1)
                    Array(UBound(Array, 1) - 1) = UBound(levelMaxMin, 2)
                    Return Array
                Else
                    Return Nothing
                End If
            End Get
            Set(value As Double())
                Dim R, C, i, j As Integer
                ' Reads the bounds back from the two trailing entries written by the getter, then
                ' refills the array row by row with the same i * (C + 1) + j layout.
                R = CInt(value(UBound(value, 1)))
                C = CInt(value(UBound(value, 1) - 1))
                ReDim levelMaxMin(R, C)
                For i = 0 To R
                    For j = 0 To C
                        levelMaxMin(i, j) = value(i * (C + 1) + j)
                    Next
                Next
            End Set
        End Property


        ''' <summary>
        ''' Level counts and digit counts are stored as strings through the shared conversion
        ''' helpers. The setter replaces the whole array.
        ''' </summary>
        <Xml.Serialization.XmlElement("Num_Levels_List")> Public Property XMLNumLevels() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(levelNumLevels, -1)
            End Get
            Set(value As String)
                levelNumLevels = SVCommon.Utilities.Conversion.StringToArray1D_Integer(value)
            End Set
        End Property
        <Xml.Serialization.XmlElement("Num_Digits_List")> Public Property XMLDigits() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(levelDigits, -1)
            End Get
            Set(value As String)
                levelDigits = SVCommon.Utilities.Conversion.StringToArray1D_Integer(value)
            End Set
        End Property


#End Region

    End Class

End Namespace
