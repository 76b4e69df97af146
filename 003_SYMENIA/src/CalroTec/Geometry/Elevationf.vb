Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Algorithms.Miscellaneous
Imports SYMENIA.SVSFEModels

Namespace CalroTec.Geometry
    ''' <summary>
    ''' Holds an X/Y point plus one elevation per stacked surface, indexed by surface ID. Every
    ''' setter that changes a value sets _notSaved, except ID.
    ''' </summary>
    <Serializable()>
    <XmlRoot("Elevation")>
    Public Class Elevationf
        Implements ICloneable, AcceptsVisitors

#Region " Members "

        ' The Constants
        Private Const INVALID_KEY As Integer = -1

        ' The member variables
        Private _notSaved As Boolean = True
        Private _id As Integer = 0
        Private _key As Integer = INVALID_KEY
        ''' <summary>
        ''' _nE is kept equal to the length of _e. Zero means _e is Nothing, and the E accessors
        ''' then throw IndexOutOfRangeException.
        ''' </summary>
        Private _nE As Integer = 0

        Private _x As Single = 0
        Private _y As Single = 0

        Private _e As Single() = Nothing

        'Variables related to region 
        Private _isRegionPoint As Boolean = False
        ''' <summary>
        ''' -1 is the default region ID while IsRegionPoint is False.
        ''' </summary>
        Private _regionPointID As Integer = -1

#End Region ' Members

#Region " Constructors "
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal nE As Integer)
            Me._nE = nE
            ' Sizes _e to nE zero-filled entries, or leaves it Nothing when nE is 0.
            ReAllocateArrays()
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer, ByVal nE As Integer)
            Me._key = key
            Me._nE = nE
            ReAllocateArrays()
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal p As Vector2f, ByVal nE As Integer)
            Me._x = p.X
            Me._y = p.Y
            Me._nE = nE
            ReAllocateArrays()
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer, ByVal p As Vector2f, ByVal nE As Integer)
            Me._key = key
            Me._x = p.X
            Me._y = p.Y
            Me._nE = nE
            ReAllocateArrays()
        End Sub

        ''' <summary>
        ''' Clone Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal e As Elevationf)
            ' MemberCopy copies the elevation array element by element, so the new point shares no
            ' array with e.
            MemberCopy(e)
        End Sub

        ''' <summary>
        ''' Clone with Key Constructor
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal key As Integer, ByVal e As Elevationf)
            ' The key must be assigned after MemberCopy, which overwrites _key with the source's
            ' key.
            MemberCopy(e)
            Me._key = key
        End Sub

#End Region ' Constructors

#Region " Singles "

        ''' <summary>
        ''' The default string conversion
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            ' Three decimals by default, e.g. "12.346, 8.000".
            Return Me.ToString("F3")
        End Function

        ''' <summary>
        ''' Returns a fully parsed string
        ''' </summary>
        ''' <param name="format">The format to re-curse</param>
        ''' <returns>A string</returns>
        ''' <remarks></remarks>
        Public Overloads Function ToString(ByVal format As String) As String
            Dim temp As String = ""
            Dim re As Single
            If Me._e IsNot Nothing Then
                For Each re In Me._e
                    If Not String.IsNullOrEmpty(temp) Then
                        temp &= ", "
                    End If
                    temp &= re.ToString(format)
                Next re
            End If


            ' The region suffix appears only for region points, e.g. "1.000, 2.000 {RID: 7}".
            If Me._isRegionPoint Then
                temp &= " {RID: " & Me._regionPointID & "}"
            End If

            Return temp
        End Function

#End Region ' Convert

#Region " Properites "

        ''' <summary>
        ''' Get the Database ID (Auto-Generated)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore()>
        Public Property ID() As Integer
            Get
                Return Me._id
            End Get
            Set(ByVal value As Integer)
                ' Unlike the other setters, changing ID does not set _notSaved.
                If Me._id = value Then Return
                Me._id = value
            End Set
        End Property

        ''' <summary>
        ''' Get/Set the key
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore()>
        Public Property Key() As Integer
            Get
                Return Me._key
            End Get
            Set(value As Integer)
                If Me._key = value Then Return
                Me._key = value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' An invalid key is written as a missing Key attribute, since XmlSerializer omits
        ''' attributes whose value is Nothing.
        ''' </summary>
        <XmlAttribute("Key")>
        Public Property XMLKey() As String
            Get
                If Me._key = INVALID_KEY Then Return Nothing
                Return Me._key.ToString()
            End Get
            Set(value As String)
                ' Text that does not parse as an integer, including a missing attribute, resets
                ' the key to INVALID_KEY.
                Dim i As Integer = INVALID_KEY
                If Integer.TryParse(value, i) Then
                    If Me._key <> i Then
                        Me._key = i
                        Me._notSaved = True
                    End If
                ElseIf Me._key <> INVALID_KEY Then
                    Me._key = INVALID_KEY
                    Me._notSaved = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' get/set NE
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlAttribute()>
        Public Property NE() As Integer
            Get
                Return Me._nE
            End Get
            Set(ByVal value As Integer)
                If Me._nE = value Then Return
                Me._nE = value
                ' ReDim Preserve keeps existing values at the lower indices. Growing pads with
                ' zeros, shrinking drops the tail, and 0 discards the array.
                Me.ReAllocateArrays()
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Returns the X coordinate
        ''' </summary>
        ''' <value>value is set to the x to return.</value>
        ''' <returns>The x value.</returns>
        ''' <remarks></remarks>
        <XmlAttribute()>
        Public Property X() As Single
            Get
                Return Me._x
            End Get
            Set(ByVal value As Single)
                If Me._x = value Then Return
                Me._x = value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Returns the Y coordinate
        ''' </summary>
        ''' <value>value is set to the y to return.</value>
        ''' <returns>The y value.</returns>
        ''' <remarks></remarks>
        <XmlAttribute()>
        Public Property Y() As Single
            Get
                Return Me._y
            End Get
            Set(ByVal value As Single)
                If Me._y = value Then Return
                Me._y = value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Get/set the elevations
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Elevations() As String
            Get
                Return Utilities.Conversion.Array1DToString(Me._e, -1)
            End Get
            Set(ByVal value As String)
                Dim v As Single() = Utilities.Conversion.StringToArray1D_Single(value)

                ' An unparseable or empty string leaves the point with no elevations.
                If v Is Nothing Then
                    Me._nE = 0
                Else
                    Me._nE = v.Length
                End If
                Me.ReAllocateArrays()
                ' _e becomes the parsed array itself, and _nE follows its length.
                Me._e = v

                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Returns a specific elevation
        ''' </summary>
        ''' <value>value is set to the elevation value to set.</value>
        ''' <returns>The current elevation value.</returns>
        ''' <remarks></remarks>
        <XmlIgnore()>
        Public Property E(ByVal item As Integer) As Single
            Get
                If Me._e Is Nothing Then Throw New IndexOutOfRangeException("No elevation data to read!")
                Return Me._e(item)
            End Get
            Set(ByVal value As Single)
                If Me._e Is Nothing Then Throw New IndexOutOfRangeException("No elevation array to write to!")
                ' Writing an identical value does not mark the point as unsaved.
                If Me._e(item) = value Then Return
                Me._e(item) = value
                Me._notSaved = True
            End Set
        End Property


        <XmlIgnore()>
        Public Property E() As Single()
            Get
                If Me._e Is Nothing Then Throw New IndexOutOfRangeException("No elevation data to read!")
                ' This is the internal array, not a copy; writes through it do not set _notSaved.
                Return Me._e
            End Get
            Set(ByVal value As Single())
                ' The values are copied, so later changes to the caller's array do not reach this
                ' point.
                If value Is Nothing Then
                    Me._nE = 0
                Else
                    Me._nE = value.Length
                End If
                Me.ReAllocateArrays()

                If value IsNot Nothing Then
                    For i As Integer = 0 To value.Length - 1
                        Me._e(i) = value(i)
                    Next i
                End If

                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Get the horz point
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlIgnore()>
        Public ReadOnly Property Point() As Vector2f
            Get
                Return New Vector2f(Me._x, Me._y)
            End Get
        End Property

        ''' <summary>
        ''' Returns a specific 3D point
        ''' </summary>
        ''' <value>value is set to the elevation value to set.</value>
        ''' <returns>The current elevation value.</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property Point(ByVal item As Integer) As Vector3f
            Get
                If Me._e Is Nothing Then Throw New IndexOutOfRangeException("No elevation data to read!")
                Return New Vector3f(Me._x, Me._y, Me._e(item))
            End Get
        End Property

#Region " RegionIntegration Properites "

        ''' <summary>
        ''' Adding new function which will tell if a point is there for a Regional Polygon or not 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlAttribute()>
        Public Property IsRegionPoint() As Boolean
            Get
                Return Me._isRegionPoint
            End Get
            Set(value As Boolean)
                If Me._isRegionPoint = value Then Return
                Me._isRegionPoint = value
                Me._notSaved = True
            End Set
        End Property

        ''' <summary>
        ''' Adding new function which will tell the Regional Polygon ID to which this point Belongs To.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <XmlAttribute()>
        Public Property RegionPointID() As Integer
            Get
                Return Me._regionPointID
            End Get
            Set(value As Integer)
                If Me._regionPointID = value Then Return
                Me._regionPointID = value
                Me._notSaved = True
            End Set
        End Property
#End Region

#End Region ' Properties

#Region " Methods "

        ''' <summary>
        ''' Implements the clone function.
        ''' </summary>
        ''' <returns>Return the object as a Elevationf object.</returns>
        ''' <remarks></remarks>
        Public Function Clone() As Object Implements ICloneable.Clone
            Return New Elevationf(Me)
        End Function

        ''' <summary>
        ''' Accept a visitor
        ''' </summary>
        ''' <param name="visitor">The visitor to process</param>
        ''' <remarks></remarks>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub

        ''' <summary>
        ''' Enviornmental Function
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub ReAllocateArrays()
            If Me._nE = 0 Then
                Me._e = Nothing
            Else
                ReDim Preserve Me._e(0 To Me._nE - 1)
            End If
        End Sub

        ''' <summary>
        ''' Will round a value to the desired number of decimal places
        ''' </summary>
        ''' <param name="decimalPlaces">The number of places to round a value.</param>
        ''' <remarks></remarks>
        Public Sub Round(ByVal decimalPlaces As Integer)
            If Me._e Is Nothing Then Return
            For i As Integer = 0 To Me._e.Length - 1
                ' Rounding is done in Double with Math.Round's default to-even midpoint rule, e.g.
                ' 2.345 with 2 places gives 2.34 or 2.35 depending on its binary value. Round and
                ' Range never set _notSaved.
                Me._e(i) = CSng(Math.Round(CDbl(Me._e(i)), decimalPlaces))
            Next
        End Sub

        ''' <summary>
        ''' Will "clamp" a values to be between a min and max value.
        ''' </summary>
        ''' <param name="minimum">The minimum value</param>
        ''' <param name="maximum">The maximum value</param>
        ''' <remarks></remarks>
        Public Sub Range(ByVal minimum As Single, ByVal maximum As Single)
            If Me._e Is Nothing Then Return
            For i As Integer = 0 To Me._e.Length - 1
                ' e.g. Range(0, 10) turns -5 into 0 and 12 into 10. If minimum exceeds maximum,
                ' every value becomes minimum.
                Me._e(i) = Math.Max(minimum, Math.Min(Me._e(i), maximum))
            Next
        End Sub

        ''' <summary>
        ''' Will set the elevation based on the information from the point
        ''' </summary>
        ''' <param name="surfaces"></param>
        ''' <remarks></remarks>
        Public Sub SetElevations(ByVal surfaces As GridfCollection, ByVal qts As List(Of LooseQuadtree(Of Polygon3d)))
            ' Each surface writes _e(g.ID), so every g.ID must lie in 0..NE-1. Fallbacks copy
            ' _e(g.ID - 1), so surfaces are expected in ascending ID order. qts is indexed by the
            ' ID of each mesh surface.
            For Each g As Gridf In surfaces
                Dim s As Gridf = Nothing
                Dim adjustment As Single = 0
                Select Case g.SurfaceOption
                    Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.CONSTANT
                        Me._e(g.ID) = g.SurfaceConstant
                    Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH
                        s = g
                    Case GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA
                        s = g
                    Case Else
                        Me._e(g.ID) = 0
                End Select


                Dim surfaceDataFromQuadTreeFound As Boolean = False
                Dim xID As Integer
                Dim yID As Integer

                If s IsNot Nothing AndAlso s.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.DATA Then

                    ' Finds the first grid column interval containing X, with bounds inclusive; on
                    ' a shared boundary the lower index wins. Coordinates are assumed ascending.
                    For j As Integer = 0 To s.NX - 2
                        If (Me._x >= s.X(j) AndAlso Me._x <= s.X(j + 1)) Then
                            surfaceDataFromQuadTreeFound = True
                            xID = j
                            Exit For
                        End If
                    Next j

                    'Does the look-for-Y for the earlier xID.

                    If surfaceDataFromQuadTreeFound Then
                        ' Reset so that a hit requires both an X and a Y interval.
                        surfaceDataFromQuadTreeFound = False
                        For k As Integer = 0 To s.NY - 2
                            If (Me._y >= s.Y(k) AndAlso Me._y <= s.Y(k + 1)) Then
                                surfaceDataFromQuadTreeFound = True
                                yID = k

                                Exit For
                            End If
                        Next k
                    End If

                    If surfaceDataFromQuadTreeFound Then
                        ' Interpolates over the cell corners in the order (j,k), (j+1,k),
                        ' (j+1,k+1), (j,k+1).
                        Me._e(g.ID) = s.Point(xID, yID).GetZValueFromRectangle(New Vector2f(Me._x, Me._y), s.Point(xID + 1, yID), s.Point(xID + 1, yID + 1), s.Point(xID, yID + 1))

                        Me._e(g.ID) += adjustment
                    Else
                        ' Outside the grid, the surface copies the one below it. The bottom
                        ' surface takes the mean scatter Z, e.g. 10, 12, 14 gives 12. With no
                        ' scatter, it keeps its current value.
                        If g.ID > 0 Then
                            Me._e(g.ID) = Me._e(g.ID - 1)
                        ElseIf s.Scatter.Count > 0 Then
                            Dim count As Integer = 0
                            Me._e(g.ID) = 0
                            For Each ssv As Vector3f In s.Scatter
                                Me._e(g.ID) += ssv.Z
                                count += 1
                            Next
                            Me._e(g.ID) /= count
                        End If


                    End If
                ElseIf s IsNot Nothing AndAlso s.SurfaceOption = GeneralDEF.SURFACE_DEFINITION_OPTIONS.MESH Then
                    ' A mesh surface is sampled only when its current value is NaN; any existing
                    ' number is kept, so callers mark values to fill with NaN.
                    If Single.IsNaN(Me._e(g.ID)) = True Then

                        Dim dist As Double
                        Me._e(g.ID) = CSng(GetTheElevationFromQuadTree(qts(s.ID), CDbl(Me.Point.X), CDbl(Me.Point.Y), dist))

                        ' The hit is accepted only within 1E-06 of the mesh and when it is not
                        ' NaN. Otherwise the value comes from the surface below, or 0 for the
                        ' bottom surface.
                        If dist < General.POW10M(6) AndAlso Single.IsNaN(Me._e(g.ID)) = False Then

                            Me._e(g.ID) += adjustment
                        Else
                            If g.ID > 0 Then
                                Me._e(g.ID) = Me._e(g.ID - 1)
                            Else
                                Me._e(g.ID) = 0
                            End If

                        End If

                    Else
                        Me._e(g.ID) = Me._e(g.ID)
                    End If

                Else
                    Me._e(g.ID) = Me._e(g.ID)
                End If


            Next g
        End Sub

        ''' <summary>
        ''' Determines if the key is valid.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function IsKeyValid() As Boolean
            Return Not (Me._key = INVALID_KEY)
        End Function

        Public Overridable Function NeedsSaving() As Boolean
            Return Me._notSaved
        End Function

        Public Overridable Sub MarkAsSaved()
            Me._notSaved = False
        End Sub

        ''' <summary>
        ''' Will be used to assign member variables
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <remarks></remarks>
        Public Overridable Sub MemberCopy(ByVal obj As Object)
            If Object.ReferenceEquals(Me, obj) Then Return
            Dim e As Elevationf = CType(obj, Elevationf)

            Me._id = e._id
            Me._key = e._key
            Me._nE = e._nE

            Me._x = e._x
            Me._y = e._y

            Me._e = Nothing
            If e._e IsNot Nothing Then
                ReDim Me._e(0 To e._e.Length - 1)
                For i As Integer = 0 To e._e.Length - 1
                    Me._e(i) = e._e(i)
                Next i
            End If

            Me._isRegionPoint = e._isRegionPoint
            Me._regionPointID = e._regionPointID

        End Sub

        Public Sub Validate()

        End Sub

#End Region
    End Class

End Namespace
