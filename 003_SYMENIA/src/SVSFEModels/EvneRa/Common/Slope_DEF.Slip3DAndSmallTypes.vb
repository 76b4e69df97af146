' Holds the saved settings and per-surface result records for the 3D slope analysis, plus small
' structures and enumerations shared across Slope_DEF. OneSlipSurface_3D stores one trial slip
' surface: its solve status, factor of safety and geometry, and the z-axis rotation used to build
' cross sections. Its methods move centre points between the original and rotated coordinate
' systems. FoS_Grid_3D keeps four-dimensional arrays of force and moment factors with slip surface
' indices; Initialize_FoS_Grid fills them with sentinels, and per-point scans then read each
' centre-grid point for its minimum or maximum. Several members reach XML only as strings through
' paired properties, so those text layouts and the XML names are part of the saved file format.
Imports System.Drawing
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model

Namespace SVSFEModels.EvneRa.Common
    Partial Public Class Slope_DEF

        '***********************************************************************************************************************************
        '       Sliding Mass Explosion Analysis
        '***********************************************************************************************************************************
        Partial Public Class Sliding_Mass_Explosion

            ''' <summary>
            ''' The Color reaches XML only through this string, converted both ways by the
            ''' SVSXMLHelper routines.
            ''' </summary>
            <Xml.Serialization.XmlElement("WireFrameColor")>
            Public Property XmlWireFrameColor As String
                Get
                    Return SYMENIAUtilities.SVSXMLHelper.SerializeColor(Me.WireFrameColor)
                End Get
                Set(value As String)
                    Me.WireFrameColor = SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
                    ' A stored colour with zero alpha is made fully opaque with the same RGB, as for the other colours.
                    If Me.WireFrameColor.A = 0 Then
                        Me.WireFrameColor = Color.FromArgb(255, WireFrameColor.R, WireFrameColor.G, WireFrameColor.B)
                    End If
                End Set
            End Property
        End Class
        '**********************************************************************************************************

        <Serializable()>
        Partial Public Class OneSlipSurface_3D

            ''' <summary>
            ''' Combinatorial enable flags are left out of XML. They start with every entry enabled
            ''' and are rebuilt by SetEnabledFlags.
            ''' </summary>
            <Xml.Serialization.XmlIgnore>
            Public EnabledWedges As SlipEnabledFlags = New SlipEnabledFlags(True)

            <Xml.Serialization.XmlIgnore>
            Public EnabledWeakSurfs As SlipEnabledFlags = New SlipEnabledFlags(True)

            ''' <summary>
            ''' -1 is both the starting value and the value SetEnabledFlags assigns when the surface
            ''' is not part of a combinatorial analysis.
            ''' </summary>
            <Xml.Serialization.XmlIgnore>
            Public EnabledBedding As Integer = -1

        End Class

        Partial Public Class OneSlipSurface_3D

            ''' <summary>
            ''' A SubIndex below zero marks a non-combinatorial surface. SetEnabledFlags reads it to
            ''' decide whether to derive the bedding, wedge and weak-surface flags, so SubIndex must
            ''' be set before that call.
            ''' </summary>
            <Xml.Serialization.XmlAttribute("Si")>
            Public SubIndex As Integer = -1

            ''' <summary>
            ''' The XML attribute strings on these fields are what saved files contain. A field can
            ''' be renamed freely, but changing its attribute string stops existing files from
            ''' filling it on load.
            ''' </summary>
            <Xml.Serialization.XmlAttribute("Stat")>
            Public slipSurfaceStatus As SlipSurface_Status


            ''' <summary>
            ''' SlipStatusString turns this value into its display text, so each SolveStatus member
            ''' shown there has a matching message.
            ''' </summary>
            <Xml.Serialization.XmlAttribute("S")>
            Public Status As SlidingMass3D.SolveStatus

            <Xml.Serialization.XmlAttribute("M")>
            Public MethodIndex As Constant.METHOD_INDEX

            ''' <summary>
            ''' FactorOfSafety and FOS_Lowest start at 0 and ValidFOS at False, so a record read
            ''' from XML without the V attribute keeps ValidFOS False.
            ''' </summary>
            <Xml.Serialization.XmlAttribute("Fs")>
            Public FactorOfSafety As Single = 0

            <Xml.Serialization.XmlAttribute("Fs_Lowest")>
            Public FOS_Lowest As Single = 0

            <Xml.Serialization.XmlAttribute("V")>
            Public ValidFOS As Boolean = False

            ''' <summary>
            ''' Backing field for IterationIndex. Because it starts at 0, a new record already
            ''' passes IsIterationIndexValid.
            ''' </summary>
            Private _IterationIndex As Integer = 0
            <Xml.Serialization.XmlAttribute("I")>
            Public Property IterationIndex As Integer
                Get
                    Return _IterationIndex
                End Get
                Set(value As Integer)
                    _IterationIndex = value
                End Set
            End Property

            ''' <summary>  Check if iteration index is valid </summary>
            ''' <returns> True if iteration index is valid; false if iteration index is invalid </returns>
            Public Function IsIterationIndexValid() As Boolean
                ' Zero counts as valid and only negative values fail. For example, 0 gives True
                ' and -1 gives False.
                If _IterationIndex >= 0 Then
                    Return True
                Else
                    Return False
                End If
            End Function

            <Xml.Serialization.XmlAttribute("D")>
            Public maxDepth As Single

            <Xml.Serialization.XmlAttribute("Vo")>
            Public Volume As Single

            ''' <summary>
            ''' alphaX starts at Math.PI narrowed to Single, about 3.1415927.
            ''' </summary>
            <Xml.Serialization.XmlAttribute("Ax")>
            Public alphaX As Single = Math.PI

            <Xml.Serialization.XmlElement("TCp")>
            Public topCenterPoint As SVCommon.Geometry.SIMPLE_3D_POINT_D

            <Xml.Serialization.XmlAttribute("Rx")>
            Public topRadius As Single = 0.0

            <Xml.Serialization.XmlAttribute("Ry")>
            Public topRadiusY As Single = 0.0

            ''' <summary>
            ''' Because centerPoint itself is ignored by XML, this property carries it as one
            ''' space-separated string of X, Y and Z, each rounded to three decimals. For example,
            ''' (12.34567, 5, -2.1) is written as 12.346 5 -2.1, so a reloaded centre loses any
            ''' finer precision.
            ''' </summary>
            <Xml.Serialization.XmlElement("CP")>
            Public Property XMLCenterPoints As String
                Get
                    Return Math.Round(centerPoint.X, 3).ToString + " " + Math.Round(centerPoint.Y, 3).ToString + " " + Math.Round(centerPoint.Z, 3).ToString
                End Get
                Set(value As String)
                    ' The setter trims the text, splits it on single spaces and expects three
                    ' numbers in X, Y, Z order. Doubled spaces create empty pieces that CDbl
                    ' cannot convert, and fewer than three pieces raises an index error.
                    Dim sVal As String() = Trim(value).Split(" "c)
                    centerPoint.X = CDbl(sVal(0))
                    centerPoint.Y = CDbl(sVal(1))
                    centerPoint.Z = CDbl(sVal(2))
                End Set
            End Property

            ''' <summary>
            ''' With no XML attribute, userComment is written as a child element named after the
            ''' field.
            ''' </summary>
            Public userComment As String = Nothing

            ''' <summary>
            ''' centerPoint is held in original, unrotated coordinates. GetRotatedCenter turns it by
            ''' +RotationAngle, the opposite direction from the ellipsoid and ground-centre methods.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public centerPoint As SVCommon.Geometry.SIMPLE_3D_POINT_D '  (X, Y, Z) coordinates of center point

            ''' <summary>
            ''' Ellipzoid may be Nothing; GetUnRotatedEllipsoidCenter and Round both check for that
            ''' before using it.
            ''' </summary>
            Public Ellipzoid As Ellipsoid

            ''' <summary>
            ''' WedgeList has no initial value, so it stays Nothing until it is assigned or read
            ''' from XML.
            ''' </summary>
            <Xml.Serialization.XmlArray("W")>
            Public WedgeList As List(Of Wedge)

            ''' <summary>
            ''' GetRotatedCenter and GetUnRotatedGroundCenter treat a zero or NaN angle as no
            ''' rotation and return the stored points unchanged.
            ''' </summary>
            <Xml.Serialization.XmlAttribute("Ra")>
            Public RotationAngle As Single

            '    RotationOrigin is the origin for rotation about the z axis that is
            '    needed to transform coordinates so that slip surface cross sections
            '    are found in all four lateral directions. The rotated coordinate 
            '    system is aligned along the principal axes of the ellipsoid, which
            '    can make the computation of entry and exit points more robust. The
            '    rotation angle (RotationAngle) gives the amount of rotation about
            '    the z axis used to define slip surface cross sections in the
            '    principal directions of the ellipsoid.
            '
            <Xml.Serialization.XmlIgnore()>
            Public RotationOrigin As SVCommon.Geometry.Vector2d = Nothing

            <Xml.Serialization.XmlAttribute("Sa")>
            Public SlidingAngle As Single

            <Xml.Serialization.XmlArray("OutL")>
            Public SurfaceOutline As List(Of SVCommon.Geometry.PointList) = Nothing

            '-------------------------------------------------------------------
            ' Get center point of ellipsoid in original unrotated coordinates
            '-------------------------------------------------------------------
            Public Function GetUnRotatedEllipsoidCenter() As SVCommon.Geometry.Vec3?

                ' With no ellipsoid, the result is an empty Nullable rather than a point, so
                ' callers must check HasValue.
                If Ellipzoid Is Nothing Then Return Nothing

                Dim xEll As Double, yEll As Double
                ' The ellipsoid centre is held in rotated coordinates, so it is turned back by
                ' -RotationAngle about RotationOrigin. This path calls RotateZ with the origin and
                ' angle as they stand, with no zero or NaN test. Z is copied because a rotation
                ' about the z axis leaves height unchanged.
                SYMENIAUtilities.Geometry.RotateZ(Ellipzoid.x0, Ellipzoid.y0, RotationOrigin, -RotationAngle, xEll, yEll)
                Return New SVCommon.Geometry.Vec3(xEll, yEll, Ellipzoid.z0)

            End Function

            '----------------------------------------------------------------
            ' Compute center of rotated coordinate system
            '----------------------------------------------------------------
            Public Function GetRotatedCenter() As SVCommon.Geometry.Vec3

                Dim xCenter As Double, yCenter As Double

                ' With no origin, a zero angle or a NaN angle there is no rotated frame to map
                ' into, so the stored centre is returned as is. The NaN test keeps a NaN angle
                ' from spreading into both coordinates.
                If RotationOrigin Is Nothing OrElse RotationAngle = 0 OrElse Extensions.MiscExtensions.IsNaN(RotationAngle) Then
                    Return New SVCommon.Geometry.Vec3(centerPoint.X, centerPoint.Y, centerPoint.Z)
                End If

                ' Rotating by +RotationAngle maps the original centre into the ellipsoid's
                ' principal-axis frame. Rotating by the same angle and origin in the opposite
                ' direction returns the starting point.
                SYMENIAUtilities.Geometry.RotateZ(centerPoint.X, centerPoint.Y, RotationOrigin, CDbl(RotationAngle), xCenter, yCenter)
                Return New SVCommon.Geometry.Vec3(xCenter, yCenter, centerPoint.Z)

            End Function

            '****************************************************************
            '    GetUnRotatedGroundCenter
            '
            '    Return coordinates of center of the surface ground boundary
            '    using the original coordinate system (not rotated).
            '****************************************************************
            Public Function GetUnRotatedGroundCenter() As SVCommon.Geometry.Vec3

                Dim xCenter As Double, yCenter As Double

                ' These are the same guards as in GetRotatedCenter, but the ground centre is
                ' stored rotated and is turned back by -RotationAngle. When a guard fails, the
                ' stored point is returned unchanged.
                If RotationOrigin IsNot Nothing AndAlso RotationAngle <> 0 AndAlso Not Extensions.MiscExtensions.IsNaN(RotationAngle) Then
                    SYMENIAUtilities.Geometry.RotateZ(topCenterPoint.X, topCenterPoint.Y, RotationOrigin, -RotationAngle, xCenter, yCenter)
                    Return New SVCommon.Geometry.Vec3(xCenter, yCenter, topCenterPoint.Z)
                Else
                    Return New SVCommon.Geometry.Vec3(topCenterPoint.X, topCenterPoint.Y, topCenterPoint.Z)
                End If

            End Function

            ''' <summary>
            ''' Rebuilds the three combinatorial enable fields from SubIndex and the counts of beds,
            ''' wedges and weak surfaces. The combinatorial mode affects only the wedge and
            ''' weak-surface flags; the bedding flag depends only on SubIndex and numBeds.
            ''' </summary>
            Public Sub SetEnabledFlags(numBeds As Integer, numWedges As Integer, numSurfaces As Integer, combinatorial As AnalysisSettings.CombinatorialSlipModes)
                If SubIndex < 0 Then '   If non-combinatorial analysis, ignore bedding, wedge, and weak surfaces
                    EnabledBedding = -1
                    ' New all-enabled flag objects are assigned rather than modifying the current
                    ' ones.
                    EnabledWedges = New SlipEnabledFlags(True)
                    EnabledWeakSurfs = New SlipEnabledFlags(True)
                Else
                    ' All three SlopeUtils calls receive the same SubIndex and bed count, so they
                    ' describe one combination.
                    EnabledBedding = S3D.SlopeUtils.EnabledBeddingFlag(SubIndex, numBeds)
                    EnabledWedges = S3D.SlopeUtils.EnabledWedgesFlags(SubIndex, numBeds, numWedges, combinatorial)
                    EnabledWeakSurfs = S3D.SlopeUtils.EnabledSurfacesFlags(SubIndex, numBeds, numWedges, numSurfaces, combinatorial)
                End If
            End Sub

            ''' <summary>
            ''' Applies RoundToGeoDec to each stored scalar result and to both stored points, and
            ''' rounds the ellipsoid when there is one. IterationIndex, SubIndex and the XML-ignored
            ''' RotationOrigin are not touched.
            ''' </summary>
            Public Sub Round()
                FactorOfSafety.RoundToGeoDec()
                maxDepth.RoundToGeoDec()
                Volume.RoundToGeoDec()
                alphaX.RoundToGeoDec()
                topRadius.RoundToGeoDec()
                topRadiusY.RoundToGeoDec()
                RotationAngle.RoundToGeoDec()
                SlidingAngle.RoundToGeoDec()
                centerPoint.RoundToGeoDec()
                topCenterPoint.RoundToGeoDec()
                ' Guarded because a record can have no ellipsoid.
                If Ellipzoid IsNot Nothing Then
                    Ellipzoid.Round()
                End If
                WedgeList.IsNullOrEmpty()
            End Sub

            ''' <summary>
            ''' Maps Status to its display message. Any value not listed falls to Unknown, so a new
            ''' SolveStatus member needs its own case to get a message.
            ''' </summary>
            Public Function SlipStatusString() As String
                Select Case Status
                    Case SlidingMass3D.SolveStatus.Aside : Return "No search line intersection"
                    Case SlidingMass3D.SolveStatus.BadEntryExit : Return "Bad entry or exit"
                    Case SlidingMass3D.SolveStatus.EntryBelowExit : Return "Entry below exit"
                    Case SlidingMass3D.SolveStatus.CenterLow : Return "Rotation center below entry"
                    Case SlidingMass3D.SolveStatus.Duplicate : Return "Duplicate"
                    Case SlidingMass3D.SolveStatus.Good : Return "Valid"
                    Case SlidingMass3D.SolveStatus.Invalid : Return "Invalid (other)"
                    Case SlidingMass3D.SolveStatus.Malpha : Return "M-alpha check failed"
                    Case SlidingMass3D.SolveStatus.MinColumns : Return "Insufficient number of columns"
                    Case SlidingMass3D.SolveStatus.MinDepth : Return "Too shallow"
                    Case SlidingMass3D.SolveStatus.MinVolume : Return "Too low volume"
                    Case SlidingMass3D.SolveStatus.MultiEntries : Return "Multiple ground intersections"
                    Case SlidingMass3D.SolveStatus.NoCols : Return "No columns"
                    Case SlidingMass3D.SolveStatus.NoConverge : Return "Failed to converge"
                    Case SlidingMass3D.SolveStatus.NoFos : Return "No FOS obtained"
                    Case SlidingMass3D.SolveStatus.OutOfBounds : Return "Extends beyond bounds"
                    Case SlidingMass3D.SolveStatus.OverIters : Return "Maximum convergence iterations"
                    Case SlidingMass3D.SolveStatus.PartialAug : Return "Partial augmenting surface intersection"
                    Case SlidingMass3D.SolveStatus.ThroughBot : Return "Through bottom"
                    Case SlidingMass3D.SolveStatus.TooBig : Return "Too many columns"
                    Case Else : Return "Unknown"
                End Select
            End Function

        End Class

        <Serializable()>
        Partial Public Class FoS_Grid_3D

            ''' <summary>
            ''' FoS_F and FoS_M are indexed by centre-grid X, Y and Z and by tangent-plane division.
            ''' SlipSurfaceIndex has the same shape and holds the surface index stored beside each
            ''' value.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public FoS_F(,,,) As Double

            ''' <summary>
            ''' The array reaches XML as a string through the Conversion helpers and is rebuilt on
            ''' read, so the text layout is fixed by Array4DToString and StringToArray4D_Double.
            ''' </summary>
            <Xml.Serialization.XmlElement("XML_FS_F")>
            Public Property XMLFs_F As String
                Get
                    Return SVCommon.Utilities.Conversion.Array4DToString(FoS_F, -1)
                End Get
                Set(value As String)
                    FoS_F = SVCommon.Utilities.Conversion.StringToArray4D_Double(value)
                End Set
            End Property

            <Xml.Serialization.XmlIgnore()>
            Public FoS_M(,,,) As Double

            <Xml.Serialization.XmlElement("XML_FS_M")>
            Public Property XMLFs_M As String
                Get
                    Return SVCommon.Utilities.Conversion.Array4DToString(FoS_M, -1)
                End Get
                Set(value As String)
                    FoS_M = SVCommon.Utilities.Conversion.StringToArray4D_Double(value)
                End Set
            End Property

            <Xml.Serialization.XmlIgnore()>
            Public SlipSurfaceIndex(,,,) As Integer

            <Xml.Serialization.XmlElement("SIndex")>
            Public Property XMLSlipSurfaceIndex As String
                Get
                    Return SVCommon.Utilities.Conversion.Array4DToString(SlipSurfaceIndex, -1)
                End Get
                Set(value As String)
                    ' The indices are read back with the Integer converter, so they are not turned
                    ' into doubles.
                    SlipSurfaceIndex = SVCommon.Utilities.Conversion.StringToArray4D_Integer(value)
                End Set
            End Property

            ''' <summary>
            ''' Allocates all three arrays only when both the centre grid and the tangent plane are
            ''' given. Otherwise the existing arrays are kept, and they may still be Nothing.
            ''' </summary>
            Public Sub Initialize_FoS_Grid(aCenterGrid As Grid_3D, aTanPlane As TanPlane)

                If aCenterGrid IsNot Nothing AndAlso aTanPlane IsNot Nothing Then
                    ' ReDim takes upper bounds, so each dimension gets one more slot than its
                    ' count; for example, PointNumX = 4 gives X indices 0 to 4. The loops fill
                    ' only 0 to count-1, and the extra slots keep the default 0.
                    ReDim FoS_F(aCenterGrid.PointNumX, aCenterGrid.PointNumY, aCenterGrid.PointNumZ, aTanPlane.DivNum)
                    ReDim FoS_M(aCenterGrid.PointNumX, aCenterGrid.PointNumY, aCenterGrid.PointNumZ, aTanPlane.DivNum)
                    ReDim SlipSurfaceIndex(aCenterGrid.PointNumX, aCenterGrid.PointNumY, aCenterGrid.PointNumZ, aTanPlane.DivNum)
                    Dim ix As Integer, iy As Integer, iz As Integer, ia As Integer
                    For ix = 0 To aCenterGrid.PointNumX - 1
                        For iy = 0 To aCenterGrid.PointNumY - 1
                            For iz = 0 To aCenterGrid.PointNumZ - 1
                                For ia = 0 To aTanPlane.DivNum - 1
                                    ' Every counted slot gets -999 and -1. Both are below zero,
                                    ' and the minimum searches accept only positive factors, so
                                    ' they skip cells that were never filled.
                                    FoS_F(ix, iy, iz, ia) = -999.0
                                    FoS_M(ix, iy, iz, ia) = -999.0
                                    SlipSurfaceIndex(ix, iy, iz, ia) = -1
                                Next
                            Next
                        Next
                    Next
                End If

            End Sub

            ''' <summary>
            ''' Scans the tangent-plane divisions at one centre-grid point of FoS_M. It returns the
            ''' smallest positive factor, or the largest value when blnDisp is True, each paired
            ''' with the SlipSurfaceIndex stored at the same position.
            ''' </summary>
            Public Function Get_CenterGridMinFoS_Moment_3D(ix As Integer, iy As Integer, iz As Integer, blnDisp As Boolean) As FoS_Rmin
                ' Return minimum FoS and the corresponding slip surface index for one center grid point
                Dim minFoS As Double = Double.MaxValue
                ' maxFoS starts at Double.MinValue, so the first scanned value, even a -999
                ' sentinel, becomes the maximum.
                Dim maxFoS As Double = Double.MinValue

                Dim i As Integer, minIndex As Integer, maxIndex As Integer

                ' Indices past the array bounds skip the scan. The result is then Double.MaxValue
                ' in minimum mode or Double.MinValue in maximum mode, with index 0 in both. A
                ' FoS_M of Nothing raises an exception here, so the grid must be initialised or
                ' loaded first.
                If FoS_M.GetUpperBound(0) >= ix AndAlso FoS_M.GetUpperBound(1) >= iy AndAlso FoS_M.GetUpperBound(2) >= iz Then
                    ' The loop stops at GetUpperBound(3) - 1. After Initialize_FoS_Grid this
                    ' equals DivNum - 1, the last filled division.
                    For i = 0 To FoS_M.GetUpperBound(3) - 1
                        ' Only values above zero compete for the minimum, and the strict
                        ' comparison keeps the earlier division on a tie. For example, -999, 1.4,
                        ' 1.2, 1.2 gives 1.2 from the third division.
                        If FoS_M(ix, iy, iz, i) > 0 AndAlso FoS_M(ix, iy, iz, i) < minFoS Then
                            minFoS = FoS_M(ix, iy, iz, i)
                            minIndex = SlipSurfaceIndex(ix, iy, iz, i)
                        End If

                        ' The maximum has no positivity filter. If every division still holds
                        ' -999, the maximum is -999 with index -1 from the first slot.
                        If FoS_M(ix, iy, iz, i) > maxFoS Then
                            maxFoS = FoS_M(ix, iy, iz, i)
                            maxIndex = SlipSurfaceIndex(ix, iy, iz, i)
                        End If
                    Next
                End If

                ' If no positive factor exists, the minimum stays Double.MaxValue and the index
                ' stays 0, which is also a legal surface index. That case can be told apart only
                ' by bjs, not by the index.
                If blnDisp Then
                    Get_CenterGridMinFoS_Moment_3D.bjs = maxFoS
                    Get_CenterGridMinFoS_Moment_3D.SlipSurfaceIndex = maxIndex
                Else
                    Get_CenterGridMinFoS_Moment_3D.bjs = minFoS
                    Get_CenterGridMinFoS_Moment_3D.SlipSurfaceIndex = minIndex
                End If

            End Function


            ''' <summary>
            ''' Runs the same scan as Get_CenterGridMinFoS_Moment_3D on FoS_F; the shared
            ''' SlipSurfaceIndex array supplies the index for both.
            ''' </summary>
            Public Function Get_CenterGridMinFoS_Force_3D(ix As Integer, iy As Integer, iz As Integer, blnDisp As Boolean) As FoS_Rmin
                ' Return minimum FoS and the corresponding slip surface index for one center grid point
                Dim minFoS As Double = Double.MaxValue
                Dim maxFoS As Double = Double.MinValue

                Dim i As Integer, minIndex As Integer, maxIndex As Integer

                ' Bounds are checked on FoS_F only. SlipSurfaceIndex is read at the same indices,
                ' so it must have the same shape, as Initialize_FoS_Grid gives it.
                If FoS_F.GetUpperBound(0) >= ix AndAlso FoS_F.GetUpperBound(1) >= iy AndAlso FoS_F.GetUpperBound(2) >= iz Then
                    For i = 0 To FoS_F.GetUpperBound(3) - 1
                        If FoS_F(ix, iy, iz, i) > 0 AndAlso FoS_F(ix, iy, iz, i) < minFoS Then
                            minFoS = FoS_F(ix, iy, iz, i)
                            minIndex = SlipSurfaceIndex(ix, iy, iz, i)
                        End If

                        If FoS_F(ix, iy, iz, i) > maxFoS Then
                            maxFoS = FoS_F(ix, iy, iz, i)
                            maxIndex = SlipSurfaceIndex(ix, iy, iz, i)
                        End If
                    Next
                End If

                ' With blnDisp True this returns the largest force factor; otherwise it returns
                ' the smallest positive one.
                If blnDisp Then
                    Get_CenterGridMinFoS_Force_3D.bjs = maxFoS
                    Get_CenterGridMinFoS_Force_3D.SlipSurfaceIndex = maxIndex
                Else
                    Get_CenterGridMinFoS_Force_3D.bjs = minFoS
                    Get_CenterGridMinFoS_Force_3D.SlipSurfaceIndex = minIndex
                End If

            End Function

        End Class

        <Serializable()>
        Partial Public Class Entry_Exit_3D
            ''' <summary> Enchanced entry and exit point range lines that simulate user drawing </summary>
            Public SlipSurfaceEntryLine As EntryExitRangeLine = New EntryExitRangeLine(398)
            Public SlipSurfaceExitLine As EntryExitRangeLine = New EntryExitRangeLine(397)

            ''' <summary> Range radius interval increment </summary>
            Public slipSurfaceRangeRadiusIncr As Integer = 3

            ''' <summary>
            ''' The three legacy aspect-ratio properties work in one direction. Each getter returns
            ''' Nothing, which XmlSerializer omits on write, so these elements are accepted when
            ''' present in a file but never written.
            ''' </summary>
            <Xml.Serialization.XmlElement("minAspectRatio")>
            Public Property XMLminAspectRatio As String
                Get
                    Return Nothing
                End Get
                Set(value As String)
                    ' CDbl converts using the current culture and raises an exception for text it
                    ' cannot convert, which stops the load.
                    minAspectRatioLegacy = CDbl(value)
                End Set
            End Property
            ''' <summary> Minimum aspect ratio </summary>
            Private minAspectRatioLegacy As Double = 1.0
            <Xml.Serialization.XmlElement("maxAspectRatio")>
            Public Property XMLmaxAspectRatio As String
                Get
                    Return Nothing
                End Get
                Set(value As String)
                    maxAspectRatioLegacy = CDbl(value)
                End Set
            End Property
            ''' <summary> Maximum aspect ratio </summary>
            Private maxAspectRatioLegacy As Double = 1.0
            <Xml.Serialization.XmlElement("aspectRatioNum")>
            Public Property XMLaspectRatioNum As String
                Get
                    Return Nothing
                End Get
                Set(value As String)
                    ' CInt rounds a fractional value to the nearest integer, with halves going to
                    ' the even neighbour, and raises an exception for non-numeric text.
                    aspectRatioNumLegacy = CInt(value)
                End Set
            End Property
            ''' <summary> Total number of aspect ratio increments </summary>
            Private aspectRatioNumLegacy As Integer = 1

            ''' <summary>
            ''' Builds AspectRatios from the legacy values only when the list is Nothing or empty,
            ''' so ratios already present are never replaced. With a count of 1 or less, the list
            ''' holds just the minimum.
            ''' </summary>
            Public Sub CalculateIncrements()
                If AspectRatios Is Nothing OrElse AspectRatios.Count = 0 Then
                    If aspectRatioNumLegacy <= 1 Then
                        AspectRatios = New List(Of Double) From {minAspectRatioLegacy}
                    Else
                        ' The list is pre-sized to the count and then filled with exactly that
                        ' many values.
                        AspectRatios = New List(Of Double)(aspectRatioNumLegacy)
                        For i As Integer = 0 To aspectRatioNumLegacy - 1
                            ' Spaces the ratios evenly with both ends included. For example, min
                            ' 1, max 3 and count 3 give a step of 1 and the list 1, 2, 3. In this
                            ' branch the divisor is at least 1, so it cannot be zero.
                            AspectRatios.Add(minAspectRatioLegacy + i * (maxAspectRatioLegacy - minAspectRatioLegacy) / (aspectRatioNumLegacy - 1))
                        Next
                    End If
                End If
                ' An empty or missing Curvatures gets a single 2.0, so the list always holds at
                ' least one value after this call.
                If Curvatures.IsNullOrEmpty Then
                    Curvatures = New List(Of Single) From {2.0F}
                End If
            End Sub

            ''' <summary> Minimum slip surface center Y-coordinate </summary>
            Public Ymin As Double = Double.MinValue
            ''' <summary> Maximum slip surface center Y-coordinate </summary>
            Public Ymax As Double = Double.MinValue
            ''' <summary> Total number of slip surface center Y-coordinate increments </summary>
            Public Ydiv As Integer = 1
            ''' <summary> List of aspect ratio increments </summary>
            Public AspectRatios As New List(Of Double)
            ''' <summary> List of curvature increments </summary>
            Public Curvatures As New List(Of Single)

        End Class

        ''' <summary>
        ''' Parameters for an additional slope search line used to generate entry/exit lines.  Used by <see cref="Entry_Exit_3D"></see>
        ''' Unlike the user defined line with load slide-> or crack slide-> keywords, this is used for defining bounds of a search region
        ''' </summary>
        <Serializable()>
        Partial Public Class Slope_Search_3D

            ''' <summary> Location of the left end point </summary>
            Public leftPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D = New SVCommon.Geometry.SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)

            ''' <summary> Location of the right end point </summary>
            Public rightPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D = New SVCommon.Geometry.SIMPLE_2D_POINT_D(Double.MinValue, Double.MinValue)

            ''' <summary> Minimum aspect ratio </summary>
            Public minAspectRatio As Double = 0.7

            ''' <summary> Maximum aspect ratio </summary>
            Public maxAspectRatio As Double = 3.0

            ''' <summary> Minimum Y-coordinate of the search surface centers </summary>
            Public Ymin As Double = Double.MinValue

            ''' <summary> Maximum Y-coordinate of the search surface centers </summary>
            Public Ymax As Double = Double.MinValue

            ''' <summary> Show search line </summary>
            Public Show As Boolean = True

            ''' <summary> Search line is selected in the UI </summary>
            <Xml.Serialization.XmlIgnore()>
            Public Selected As Boolean = False

            ''' <summary>
            ''' With no XML attribute, LineTemplate is saved as a child element. Its default equals
            ''' the number the entry range line is constructed with.
            ''' </summary>
            Public LineTemplate As Integer = 398

        End Class

        '******************************************************************************
        '       Sarma Analysis Non-Vertical Slices Settings
        '******************************************************************************
        <Serializable()>
        Partial Public Class Sarma_NonVertical_Slice_Settings
            Public SarmaSliceAngleOption As Constant.Sarma_Slice_Angle = Constant.Sarma_Slice_Angle.BISECTION
            Public blnUser_Specified_ShearParameters As Boolean = False     '' Default is FALSE
            ''' <summary>
            ''' c and phi start at 0 and SliceBoundaryList at Nothing, because none of them has an
            ''' initializer.
            ''' </summary>
            Public c As Double
            Public phi As Double
            <Xml.Serialization.XmlArray("SLICE_Boundary")>
            <Xml.Serialization.XmlArrayItem("B", GetType(SLICE_BOUNDARY))>
            Public SliceBoundaryList As List(Of SLICE_BOUNDARY)     '' Constains X-Ordinates List and corresponding percent thickness boundary list
        End Class

        '******************************************************************************
        '       Seismic -  Advanced Seismic Analysis: Cross Valley Spectral Analysis
        '******************************************************************************

        <Serializable()>
        Partial Public Class Advanced_Seismic_Analysis

            Public EnableKyCalculation As Boolean = False

            ''' <summary> Target factor of safety for Ky calculation </summary>
            Public TargetFoS As Double = 1.0
            ''' <summary> Enable permanent seismic displacement calculation </summary>
            Public EnableDisplacementCalculation As Boolean = False


            ''' <summary>
            ''' The time and acceleration lists begin empty rather than Nothing, so entries can be
            ''' added without a null check.
            ''' </summary>
            Public SeismicTimeList As New List(Of Double)
            Public SeismicAccerelationList As New List(Of Double)
            Public ResultsFilePath As String = String.Empty

            ''' <summary> Identifies the seismic record inputs </summary>
            ''' <value> Enumeration of input options </value>
            <Serializable()>
            Public Enum Options_Seismic_Record
                ''' <summary> SVSEISMIC Results file </summary>
                SVSEISMIC_Results
                ''' <summary> User Defined  </summary>
                User_Defined
            End Enum
            ''' <summary> Identifies Ground Motion Input Options </summary>
            Public recordInputOptions As Options_Seismic_Record = Options_Seismic_Record.User_Defined

        End Class
        <Serializable()>
        Public Enum SHEAR_LENGTH_MODEL
            HYPERBOLIC = 0
            LINEAR = 1
        End Enum

        <Serializable()>
        Public Structure Anchor
            Public ActingPoint As SVCommon.Geometry.SIMPLE_2D_POINT_D
        End Structure

        <Serializable()>
        Public Enum BOND_LENGTH
            PERCENT_OF_LENGTH = 0
            LENGTH = 1
        End Enum

        <Serializable()>
        Public Structure COLUMN_NUMBER
            Public PWPNumber As Integer
            Public WaterHeadNumber As Integer
            Public PAPNumber As Integer
            Public sxNumber As Integer
        End Structure

        <Serializable()>
        Public Structure Column_Indexes
            Public iStart As Integer
            Public iEnd As Integer
            Public ac As Double
        End Structure

        <Serializable()>
        Public Structure CorrelatedSet
            Public soilIndex1 As Integer
            Public soilIndex2 As Integer
            Public para1 As Constant.PROBABILITY_INDEX
            Public para2 As Constant.PROBABILITY_INDEX
            Public coeff As Double
        End Structure

        <Serializable()>
        Public Structure Crack4Point
            Public blnIsReversedCurvature As Boolean
            Public blnHasVerticalTop As Boolean
            Public blnLeftTopOnWT As Boolean
            Public blnRightTopOnWT As Boolean
            Public blnLeftTopOnNoStrengthMaterial As Boolean
            Public blnRightTopOnNoStrengthMaterial As Boolean
            Public ExitTop As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public LeftUpper As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public LeftLower As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public RightUpper As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public RightLower As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public SliceNumStart As Integer
            Public SliceNumEnd As Integer
            Public FOUND_Tension As Boolean
            Public leftNoStrengthMaterialRegionIndex As Integer
            Public RightNoStrengthMaterialRegionIndex As Integer
            Public leftUpperNoStrengthY As Double
            Public rightUpperNoStrengthY As Double
        End Structure

        <Serializable()>
        Public Structure ERROR_VALUE
            Public errMoment As String
            Public errForce As String
        End Structure


        ' Standard column properties
        <Serializable()>
        Public Enum ColumnGridLines
            None
            CriticalMass
            WholeSurface
        End Enum

        <Serializable()>
        Public Enum REINFORCEMENT_SPACE
            BOUNDARY
            HORIZONTAL
            VERTICAL
        End Enum

        <Serializable()>
        Public Enum FORCE_APPLICATION
            ACTIVE
            PASSIVE
        End Enum

        <Serializable()>
        Public Enum ANCHORAGE
            NONE
            SLOPE_FACE
            EMBEDDED_END
            BOTH_ENDS
        End Enum

        <Serializable()>
        Public Enum BlockSearch_Polyline_Settings
            ANY_SEGMENT
            END_SEGMENT
            END_POINT
        End Enum

        <Serializable()>
        Public Structure FoS_LOCAL
            Public F As Double
            Public M As Double
        End Structure

        ''' <summary>
        ''' The FoS_Grid_3D centre-grid searches fill only bjs and SlipSurfaceIndex; ix, iy and
        ''' Selected stay at their defaults unless the caller sets them.
        ''' </summary>
        <Serializable()>
        Public Structure FoS_Rmin
            Public bjs As Double
            Public SlipSurfaceIndex As Integer
            Public ix As Integer
            Public iy As Integer
            ''' <summary>
            ''' Selected is left out of XML, so a reloaded value always has it False.
            ''' </summary>
            <Xml.Serialization.XmlIgnore()>
            Public Selected As Boolean
        End Structure

        <Serializable()>
        Public Structure FofSdependentmoment
            Public yesTop As Double
            Public Nobot As Double
        End Structure

        <Serializable()>
        Public Structure Grid_Index
            Public iX As Integer
            Public iY As Integer
            Public iZ As Integer
            Public iR As Integer
        End Structure

        <Serializable()>
        Public Structure IntersectPoint
            Public point2() As OneRegionPoint
            Public Num As Integer
        End Structure

        <Serializable()>
        Public Structure LINE_2D
            Public ps As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public pe As SVCommon.Geometry.SIMPLE_2D_POINT_D
            Public blnSet As Boolean
        End Structure

        <Serializable()>
        Public Structure MinMaxY
            Public TopY As Double
            Public BottomY As Double
        End Structure

        <Serializable()>
        Public Structure Moving_Wedge
            Public Dip As Double
            Public DipDir As Double
            Public Discontinuity_Soil_Index As Integer
            Public showStrikeDip As Boolean
            Public strikeDipLocation As SVCommon.Geometry.Vector3d
            Public minX As Double
            Public maxX As Double
            Public Nx As Integer
            Public minY As Double
            Public maxY As Double
            Public Ny As Integer
            Public minZ As Double
            Public maxZ As Double
            Public Nz As Integer
        End Structure


        <Serializable()>
        Public Enum FORCE_ORIENTATION_OPTION
            PARALLEL_TO_REINFORCEMENT
            TANGENT_TO_SLIP_SURFACE
            BISECTOR_OF_PARALLEL_AND_TANGENT
            USER_DEFINED_ANGLE
        End Enum

        <Serializable()>
        Public Enum MICRO_PILE_FORCE_ORIENTATION
            TANGENT_TO_SLIP_SURFACE
            PERPENDICULAR_TO_PILE
        End Enum

        <Serializable()>
        Public Structure PEM_TORNADO_PERCENTIL
            Public MethodIndex As Integer
            Public SoilSelectedIndex As Integer
            Public ParameterSelectIndex As Integer
            Public ParameterYSelectIndex As Integer
            Public TornadoTypeIndex As Integer
            Public CurveSelectedIndex As Integer
            Public DistributedSelectedIndex As Integer
            Public pMin As Double
            Public pMiddle As Double
            Public pMax As Double
        End Structure

        <Serializable()>
        Public Structure PEM_VALUE
            Public ID1 As Integer
            Public ID2 As Integer
            <Xml.Serialization.XmlArray("Values")>
            <Xml.Serialization.XmlArrayItem("V", GetType(Double))>
            Public value() As Double
        End Structure

        <Serializable()>
        Public Structure PROBABILITY_MASS_INDEX
            Public MassNum_Ordinary As Integer
            Public MassNum_Bishop As Integer
            Public MassNum_Janbu As Integer
            Public MassNum_MP As Integer
            Public MassNum_GLE As Integer
            Public MassNum_Sarma As Integer
        End Structure

        ''' <summary>
        ''' Carries the same method, rotation angle, sliding angle and iteration index as
        ''' OneSlipSurface_3D, but holds the angles as Double rather than Single.
        ''' </summary>
        <Serializable()>
        Public Structure Rotation_FoS
            Public methodIndex As Constant.METHOD_INDEX
            Public rotationAngle As Double
            Public slidingAngle As Double
            Public iterationIndex As Integer
            Public MF_FOS As Slope_DEF.MF_FoS
        End Structure

        <Serializable()>
        Public Structure SAFE_RESULTS
            Public Alpha As Double
            Public tr As Double
            Public ts As Double
            Public Sr As Double
            Public Sa As Double
            Public slipUw As Double
            Public slipC As Double
            Public slipPhi As Double
            Public slipPhib As Double
            Public slipSx As Double
            Public slipSy As Double
            Public slipSxy As Double
        End Structure

        <Serializable()>
        Public Structure SLICE_MID_HEIGHT
            Public AboveWT As Double
            Public BelowWT As Double
        End Structure

        <Serializable()>
        Public Structure SPLINE_COEFFICIENT
            Public a(,) As Double
            Public b() As Double
            Public abn As Integer
        End Structure

        <Serializable()>
        Public Structure SUPPORT_FORCE
            Public x As Double
            Public y As Double
            Public z As Double
            Public len As Double
            Public f As Double
        End Structure

        <Serializable()>
        Public Structure SUPPORT_FORCE_INFO
            Public supportName As String
            Public supportForce() As SUPPORT_FORCE
        End Structure

    End Class

End Namespace
