' Keeps lookup tables that map entity keys and region names to positions in the data source's
' RegionInfoList and in each region's PolygonList or CircleList, so regions, polygons and circles
' can be found without scanning. The Add methods fill the tables and counters, the retrieval
' properties resolve a key or name through them and then bounds-check against the live lists of
' the data source passed in, and Clear resets everything. Polygon and circle adds go through the
' keyed region add, so each polygon or circle key also maps to its region. The highest region ID
' seen seeds generated names of the form "R" plus a number.
Imports System.Xml.Serialization

Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSIO.NodeAndElementData.NodeAndElement
Imports SYMENIAUserInterface

Namespace SVSFEModels

    Partial Public Class SYMENIAFrontEndModelSource
        Inherits SYMENIADataSource

        'Legacy region information management.
        <Serializable>
        Protected Class OriginalRegionEntityCache
            ''' <summary>
            ''' Key to index in dataSource.RegionInfoList; the polygon and circle tables below share
            ''' these keys, and their values index into that region's own list.
            ''' </summary>
            Private _keysToRegions As New SortedDictionary(Of Integer, Integer)()
            Private _keysToPolygons As New SortedDictionary(Of Integer, Integer)()
            Private _keysToCircles As New SortedDictionary(Of Integer, Integer)()

            ''' <summary>
            ''' First key registered for each region name; later keys with the same name do not
            ''' replace it.
            ''' </summary>
            Private _regionNamesToKeys As New SortedDictionary(Of String, Integer)()
            Private _regionNamesToRegions As New SortedDictionary(Of String, Integer)()

            ''' <summary>
            ''' Highest of any region ID added and the number of distinct region names, starting at
            ''' 1; generated names begin one above it.
            ''' </summary>
            Private _maxRegionID As Integer = 1

            ''' <summary>
            ''' Counts rise only when a new name or key is first added, so a repeated add leaves
            ''' them unchanged.
            ''' </summary>
            Private _numRegions As Integer = 0
            Private _numPolygons As Integer = 0
            Private _numCircles As Integer = 0

#Region "Legacy Entity Retrieval Methods"

            ''' <summary>
            ''' Returns Nothing for an unknown key or an index no longer inside RegionInfoList, so a
            ''' stale table after the list shrinks gives Nothing rather than an exception.
            ''' </summary>
            Default Public ReadOnly Property RegionFromKey(dataSource As SYMENIAFrontEndModelSource, key As Integer) As OneRegion
                Get
                    Dim regionIndex As Integer = -1

                    If (_keysToRegions.TryGetValue(key, regionIndex) _
                            AndAlso (dataSource.RegionInfoList.Count > regionIndex)) Then

                        Return DirectCast(dataSource.RegionInfoList(regionIndex), OneRegion)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Same lookup as RegionFromKey but yields the index, with -1 for an unknown or
            ''' out-of-range key.
            ''' </summary>
            Public ReadOnly Property RegionIndexFromKey(dataSource As SYMENIAFrontEndModelSource, key As Integer) As Integer
                Get
                    Dim regionIndex As Integer = -1

                    If (_keysToRegions.TryGetValue(key, regionIndex) _
                            AndAlso (dataSource.RegionInfoList.Count > regionIndex)) Then

                        Return regionIndex
                    Else
                        Return -1
                    End If
                End Get
            End Property

            ''' <summary>
            ''' The key must be in both the region and polygon tables; the polygon index is looked
            ''' up inside that region's PolygonList, and both indexes are range-checked before use.
            ''' </summary>
            Public ReadOnly Property PolygonFromKey(dataSource As SYMENIAFrontEndModelSource, key As Integer) As OneRegionPolygon
                Get
                    Dim regionIndex As Integer = -1
                    Dim polygonIndex As Integer = -1

                    If (_keysToRegions.TryGetValue(key, regionIndex) _
                            AndAlso _keysToPolygons.TryGetValue(key, polygonIndex) _
                            AndAlso (dataSource.RegionInfoList.Count > regionIndex) _
                            AndAlso (DirectCast(dataSource.RegionInfoList(regionIndex), OneRegion).PolygonList.Count > polygonIndex)) Then

                        Return DirectCast(DirectCast(dataSource.RegionInfoList(regionIndex),
                                                     OneRegion).PolygonList(polygonIndex), OneRegionPolygon)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Mirrors PolygonFromKey, using the circle table and the region's CircleList.
            ''' </summary>
            Public ReadOnly Property CircleFromKey(dataSource As SYMENIAFrontEndModelSource, key As Integer) As OneRegionCircle
                Get
                    Dim regionIndex As Integer = -1
                    Dim circleIndex As Integer = -1

                    If (_keysToRegions.TryGetValue(key, regionIndex) _
                            AndAlso _keysToCircles.TryGetValue(key, circleIndex) _
                            AndAlso (dataSource.RegionInfoList.Count > regionIndex) _
                            AndAlso (DirectCast(dataSource.RegionInfoList(regionIndex), OneRegion).CircleList.Count > circleIndex)) Then

                        Return DirectCast(DirectCast(dataSource.RegionInfoList(regionIndex),
                                                     OneRegion).CircleList(circleIndex), OneRegionCircle)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Resolves the name to its first registered key, then lets the data source turn that
            ''' key into an entity.
            ''' </summary>
            Public ReadOnly Property EntityFromRegionName(dataSource As SYMENIAFrontEndModelSource, regionName As String) As EntityBase
                Get
                    Dim entityKey As Integer = -1

                    If (_regionNamesToKeys.TryGetValue(regionName, entityKey)) Then
                        Return dataSource.EntityFromKey(entityKey)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            ''' <summary>
            ''' Tries the name-to-key table first; only when the name has no key does it fall back
            ''' to the name-to-index table filled by the unkeyed AddRegion. A name with a key whose
            ''' region is out of range returns Nothing without trying the fallback.
            ''' </summary>
            Public ReadOnly Property RegionFromName(dataSource As SYMENIAFrontEndModelSource, regionName As String) As OneRegion
                Get
                    Dim entityKey As Integer = -1
                    Dim regionIndex As Integer = -1

                    If (_regionNamesToKeys.TryGetValue(regionName, entityKey)) Then
                        Return RegionFromKey(dataSource, entityKey)
                    ElseIf (_regionNamesToRegions.TryGetValue(regionName, regionIndex) _
                            AndAlso (dataSource.RegionInfoList.Count > regionIndex)) Then

                        Return DirectCast(dataSource.RegionInfoList(regionIndex), OneRegion)
                    Else
                        Return Nothing
                    End If
                End Get
            End Property

            Public ReadOnly Property MaxRegionID As Integer
                Get
                    Return _maxRegionID
                End Get
            End Property

            Public ReadOnly Property NumRegions As Integer
                Get
                    Return _numRegions
                End Get
            End Property

            Public ReadOnly Property NumPolygons As Integer
                Get
                    Return _numPolygons
                End Get
            End Property

            Public ReadOnly Property NumCircles As Integer
                Get
                    Return _numCircles
                End Get
            End Property

            ''' <summary>
            ''' Convenience wrapper asking for one name.
            ''' </summary>
            Public Function GetUniqueRegionName(dataSource As SYMENIAFrontEndModelSource) As String
                Return GetUniqueRegionNames(dataSource, 1)(0)
            End Function

            ''' <summary>
            ''' Candidates are "R" plus consecutive numbers starting above MaxRegionID; each is
            ''' rejected if any table, the data source's boundary names or
            ''' GeneralCode.Check_FSNamePresent already uses it. For example, with MaxRegionID 5,
            ''' quantity 2 and R6 taken, the result is R7 and R8 after one rejection.
            ''' </summary>
            Public Function GetUniqueRegionNames(dataSource As SYMENIAFrontEndModelSource, quantity As Integer) As String()
                Dim numNames As Integer = 0

                Dim names(quantity - 1) As String
                ' Generated names are not added to the tables here, so two calls without an
                ' AddRegion between them can return the same names.
                Dim newKey As Integer = _maxRegionID + 1
                ' Only rejected candidates use up this budget; accepted ones do not.
                Dim numAttempts As Integer = 799998

                While ((numAttempts > 0) AndAlso (numNames < quantity))
                    Dim regionName As String = "R" & newKey.ToString()

                    If (Not _regionNamesToKeys.ContainsKey(regionName) AndAlso
                        Not _regionNamesToRegions.ContainsKey(regionName) AndAlso
                        Not dataSource.IsBoundaryNameInUse(regionName) AndAlso
                        Not GeneralCode.Check_FSNamePresent(dataSource, regionName)) Then

                        names(numNames) = regionName
                        numNames = numNames + 1
                    Else
                        ' The number advances whether or not the candidate was accepted, so each
                        ' candidate is tried once.
                        numAttempts = numAttempts - 1
                    End If

                    newKey = newKey + 1
                End While

                ' Running out of attempts throws instead of returning a partly filled array.
                If (numAttempts <= 0) Then
                    Throw New Exception("Failed to generate a unique region name")
                Else
                    Return names
                End If
            End Function

#End Region

            ''' <summary>
            ''' Empties every table and returns the counters and MaxRegionID to their initial
            ''' values.
            ''' </summary>
            Public Sub Clear()
                _keysToRegions.Clear()
                _keysToPolygons.Clear()
                _keysToCircles.Clear()

                _regionNamesToKeys.Clear()
                _regionNamesToRegions.Clear()

                _maxRegionID = 1

                _numRegions = 0
                _numPolygons = 0
                _numCircles = 0
            End Sub

            ''' <summary>
            ''' Registers a region by name only; a name seen before keeps its original index and is
            ''' not counted again.
            ''' </summary>
            Public Sub AddRegion(regionIndex As Integer, regionID As Integer, regionName As String)
                Dim existingRegionIndex As Integer = -1

                If (Not _regionNamesToRegions.TryGetValue(regionName, existingRegionIndex)) Then
                    _regionNamesToRegions.Add(regionName, regionIndex)
                    _numRegions += 1
                Else
                    Dim oldRegionIndex As Integer = existingRegionIndex
                End If

                ' MaxRegionID becomes the largest of its old value, the distinct name count and
                ' regionID; for example, old 1, three names and regionID 2 give 3.
                _maxRegionID = Math.Max(Math.Max(_regionNamesToRegions.Count, _maxRegionID), regionID)
            End Sub

            ''' <summary>
            ''' Keyed add; runs the name-only add first so the name table, count and MaxRegionID are
            ''' updated even when the key itself is already known.
            ''' </summary>
            Public Sub AddRegion(key As Integer, regionIndex As Integer, regionID As Integer, regionName As String)
                AddRegion(regionIndex, regionID, regionName)

                Dim existingRegionIndex As Integer = -1

                ' A new key maps to the region index; the name gains this key only if it had none
                ' yet.
                If (Not _keysToRegions.TryGetValue(key, existingRegionIndex)) Then
                    _keysToRegions.Add(key, regionIndex)

                    Dim existingRegionKey As Integer = -1

                    If (Not _regionNamesToKeys.TryGetValue(regionName, existingRegionKey)) Then
                        _regionNamesToKeys.Add(regionName, key)
                    Else
                        Dim oldRegionKey As Integer = existingRegionKey
                    End If
                ElseIf (existingRegionIndex = regionIndex) Then
                    If (_regionNamesToKeys.ContainsKey(regionName)) Then
                        'Okay
                    Else
                        'Broken
                    End If
                Else
                    'Broken
                End If
            End Sub

            ''' <summary>
            ''' Registers the owning region under the same key first, since PolygonFromKey needs the
            ''' key in the region table as well.
            ''' </summary>
            Public Sub AddPolygon(key As Integer, regionIndex As Integer, regionID As Integer, regionName As String, polygonIndex As Integer)
                AddRegion(key, regionIndex, regionID, regionName)

                Dim existingPolygonIndex As Integer = -1

                ' The first polygon index stored for a key is kept and counted once; later adds
                ' with that key change nothing here.
                If (Not _keysToPolygons.TryGetValue(key, existingPolygonIndex)) Then
                    _keysToPolygons.Add(key, polygonIndex)
                    _numPolygons += 1
                Else
                    Dim oldPolygonIndex As Integer = existingPolygonIndex
                End If
            End Sub

            ''' <summary>
            ''' Same pattern as AddPolygon for circles: region under the key first, then the first
            ''' circle index stored for that key is kept and counted.
            ''' </summary>
            Public Sub AddCircle(key As Integer, regionIndex As Integer, regionID As Integer, regionName As String, circleIndex As Integer)
                AddRegion(key, regionIndex, regionID, regionName)

                Dim existingCircleIndex As Integer = -1

                If (Not _keysToCircles.TryGetValue(key, existingCircleIndex)) Then
                    _keysToCircles.Add(key, circleIndex)
                    _numCircles += 1
                Else
                    Dim oldCircleIndex As Integer = existingCircleIndex
                End If
            End Sub

        End Class

    End Class

End Namespace
